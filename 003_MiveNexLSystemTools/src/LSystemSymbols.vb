''' <summary>
''' Maps each letter to the command sequence produced for it.
''' </summary>
Public Class LSystemSymbols

    'Holds the command sequences for each symbol in an L-System production

    Public Commands(NoSymbol) As LSystemCommands 'One for each letter 'a' to 'z', plus NoSymbol

    ''' <summary>
    ''' Characters other than letters all share this slot.
    ''' </summary>
    Public Const NoSymbol As Integer = 26

    Public Sub Solidfy()
        'Make compact, immutable version
        Dim sym As Integer
        ' Slots with no command sequence are skipped.
        For sym = 0 To Commands.Length - 1
            If Commands(sym) IsNot Nothing Then Commands(sym).Solidfy()
        Next
    End Sub

    Public Shared Function Index(ByVal sym As Char) As Integer
        ' Case is ignored, e.g. 'B' and 'b' both give 1; characters outside 'a' to 'z' give
        ' NoSymbol.
        Dim n As Integer = Asc(Char.ToLower(sym)) - Asc("a"c)
        If n >= 0 AndAlso n < NoSymbol Then
            Return n
        Else
            Return NoSymbol
        End If
    End Function

End Class
