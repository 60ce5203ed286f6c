''' <summary>
''' Collects ILSystemCommand items in a growable list. Solidfy copies them into the fixed Command
''' array and sets CommandCount, so items added later are left out until Solidfy runs again.
''' </summary>
Public Class LSystemCommands
    Inherits ArrayList

    'Encapsulates a sequence of L-System commands.

    Public CommandCount As Integer

    Public Command() As ILSystemCommand

    Public Sub Solidfy()
        'Make compact, immutable version
        CommandCount = Count
        ReDim Command(CommandCount - 1)
        Array.Copy(ToArray(), Command, CommandCount)
    End Sub

    Public Sub Append(ByVal cmds As LSystemCommands)

        Dim i As Integer
        For i = 0 To cmds.Count - 1
            Add(cmds(i))
        Next

    End Sub

End Class
