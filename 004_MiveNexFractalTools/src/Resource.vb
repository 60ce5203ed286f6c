Imports System.IO
Imports System.Reflection

Namespace MiveNex.FractalTools
    Public Class Resource
        Public Shared Function GetResourceContent(ByVal filename As String) As String
            Dim stream As Stream
            stream = GetResourceStream(filename)
            Dim reader As New StreamReader(stream)
            GetResourceContent = reader.ReadToEnd()
            ' Closing the reader also closes the resource stream.
            reader.Close()
        End Function

        Public Shared Function GetResourceStream(ByVal filename As String) As Stream
            Dim executingAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
            ' The name is "MiveNex.", the assembly name, then the file: "Tools" and "a.txt" give
            ' "MiveNex.Tools.a.txt". Nothing comes back if no resource matches.
            Dim path As String = "MiveNex." + executingAssembly.GetName().Name + "." + filename
            GetResourceStream = executingAssembly.GetManifestResourceStream(path)
        End Function
    End Class
End Namespace
