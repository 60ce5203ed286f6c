Imports System.Reflection
Imports System.IO

Public Class Resource

    ''' <summary>
    ''' Closing the reader also closes the resource stream.
    ''' </summary>
    Public Shared Function GetResourceContent(ByVal filename As String) As String

        'Get resource stream
        Dim stream As Stream = GetResourceStream(filename)

        'Read resource content from stream
        Dim myStreamReader As New StreamReader(stream)
        Dim content As String = myStreamReader.ReadToEnd()
        myStreamReader.Close()
        Return content

    End Function

    Public Shared Function GetResourceStream(ByVal filename As String) As Stream

        'Generate resource path name
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        ' The name is "MiveNex." plus the assembly name plus the file name, so the
        ' embedded file must sit under that prefix.
        Dim path As String = "MiveNex." & asm.GetName.Name & "." & filename

        ' Returns Nothing when no embedded resource has that name.
        Return asm.GetManifestResourceStream(path)

    End Function

End Class
