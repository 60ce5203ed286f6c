Imports MiveNex.Utilities

''' <summary>
''' Named colours sorted by name, each value a ColorHSL. BuiltInColors holds the named web colours
''' and MyColors the user's own list, kept in "My Colors.xml" in My Programs.
''' </summary>
Public Class ColorList
    Inherits SortedList

    Public Const ElementName As String = "ColorList"
    Private m_Path As String

    Public Sub New(ByVal path As String)
        m_Path = path
    End Sub

    Private Shared m_BuiltInColors As ColorList
    Public Shared Function BuiltInColors() As ColorList
        If m_BuiltInColors Is Nothing Then
            m_BuiltInColors = New ColorList("")
            For Each name As String In [Enum].GetNames(GetType(KnownColor))
                ' System colours follow the desktop theme and Transparent has no colour to show.
                Dim c As Color = Color.FromName(name)
                If Not c.IsSystemColor AndAlso c.A = 255 Then m_BuiltInColors(name) = ColorHSL.FromColor(c)
            Next
        End If
        Return m_BuiltInColors
    End Function

    Private Shared m_MyColors As ColorList
    Public Shared Function MyColors() As ColorList
        If m_MyColors Is Nothing Then
            m_MyColors = New ColorList(ProductInfo.MyProgram("My Colors.xml"))
            XMLTools.Load(ElementName, m_MyColors.m_Path, Nothing, AddressOf m_MyColors.Load)
        End If
        Return m_MyColors
    End Function

    Public Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
        If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
        Clear()
        If xtr.IsEmptyElement Then Return
        While xtr.Read() AndAlso Not xtr.IsEndElement()
            If Not xtr.IsElement("Color") Then Throw New Exception("bad file format")
            Me(xtr.GetAttribute("Name")) = ColorHSL.FromHexString(xtr.GetAttribute("Value"))
        End While
    End Sub

    Public Sub Save()
        XMLTools.Save(ElementName, m_Path, AddressOf Save)
    End Sub

    Public Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        For i As Integer = 0 To Count - 1
            xtw.WriteStartElement("Color")
            xtw.WriteAttributeString("Name", CStr(GetKey(i)))
            xtw.WriteAttributeString("Value", DirectCast(GetByIndex(i), ColorHSL).ToHexString())
            xtw.WriteEndElement()
        Next
        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Index of the first colour with the same RGB value, or -1 when there is none.
    ''' </summary>
    Public Function LookupColorIndex(ByVal c As ColorHSL) As Integer
        For i As Integer = 0 To Count - 1
            If DirectCast(GetByIndex(i), ColorHSL).ToArgb() = c.ToArgb() Then Return i
        Next
        Return -1
    End Function

End Class
