Public Class Resource

#Region " Class Methods "
  ''' <summary>
  ''' Reads the whole resource as text. A missing resource makes the StreamReader constructor throw.
  ''' </summary>
  Public Shared Function GetResourceContent(ByVal filename As String) As String
    Dim stream As IO.Stream = Resource.GetResourceStream(filename)

    Dim reader As New IO.StreamReader(stream)
    Dim strResourceContent As String = reader.ReadToEnd()
    reader.Close()

    Return strResourceContent
  End Function
  ''' <summary>
  ''' The resource name is "MiveNex." plus the assembly name plus filename. Returns Nothing when no
  ''' resource has that name.
  ''' </summary>
  Public Shared Function GetResourceStream(ByVal filename As String) As IO.Stream
    Dim assy As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
    Dim strAsmPath As String = "MiveNex." & assy.GetName().Name & "." & filename
    Dim stream As IO.Stream = assy.GetManifestResourceStream(strAsmPath)
    Return stream
  End Function
#End Region

End Class
