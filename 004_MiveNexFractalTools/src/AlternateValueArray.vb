' Keeps a list of alternate values tied to one XML file path. It loads through XMLTools using this
' class's reader callback, saves the same way, and raises Saved afterwards. Three shared lists
' exist: the two built-in sets and the user's own set. Each is created, loaded and validated by
' the fractal on first request and returned as the same instance afterwards. The built-in sets
' read their content from an embedded resource stream, while the user set reads from its path.
Imports System.IO
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Public Class AlternateValueArray
    Inherits ArrayList

    Public Const ElementName As String = "AlternateValueArray"

    Public Sub New(ByVal path As String)
        m_Path = path
    End Sub

    Private m_Path As String

    Public Function Path() As String
        Return m_Path
    End Function

    Public Sub LoadXML(Optional ByVal stream As Stream = Nothing)
        XMLTools.Load(ElementName, m_Path, stream, AddressOf Load)
    End Sub

    ''' <summary>
    ''' Callback for XMLTools.Load. Property value overrides are never included on this path.
    ''' </summary>
    Private Overloads Sub Load(ByVal xtr As XmlTextReaderEx)
        Load(xtr, False)
    End Sub

    Private Overloads Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
        Dim av As AlternateValue
        ' Cleared first, so loading replaces the current contents rather than appending to them.
        Clear()
        If xtr.IsElement(ElementName) Then
            ' Each AlternateValue.Load stops on its own closing element, so the next Read reaches
            ' the following sibling or the array's end element. Anything else is treated as a
            ' format error.
            Do While xtr.Read()
                If xtr.IsElement(AlternateValue.ElementName) Then
                    av = New AlternateValue
                    av.Load(xtr, includePropertyValueOverrides)
                    Add(av)
                ElseIf xtr.IsEndElement() Then
                    Exit Do
                Else
                    Throw New Exception("bad file format")
                End If
            Loop
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    Public Event Saved(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Overloads Sub Save()
        XMLTools.Save(ElementName, m_Path, AddressOf Save)
        ' Raised only after XMLTools.Save returns. If it throws, no Saved event is raised.
        RaiseEvent Saved(Me, New System.EventArgs)
    End Sub

    Private Overloads Sub Save(ByVal xtw As XmlTextWriterEx)
        Save(xtw, False)
    End Sub

    Private Overloads Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
        Dim i As Integer

        xtw.WriteStartElement(ElementName)
        For i = 0 To Count - 1
            DirectCast(Me(i), AlternateValue).Save(xtw, includePropertyValueOverrides)
        Next
        xtw.WriteEndElement()
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As AlternateValue
        Get
            ' Each entry is cast, so an entry that is not an AlternateValue throws
            ' InvalidCastException here.
            Item = DirectCast(MyBase.Item(index), AlternateValue)
        End Get
        Set(ByVal Value As AlternateValue)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Function LookupIndex(ByVal obj As AlternateValue) As Integer
        Dim i As Integer

        For i = 0 To Count - 1
            ' Matches by Id, not by reference, so a clone or copy with the same Id is found.
            ' Returns -1 when no entry matches.
            If obj.Id.Equals(Item(i).Id) Then Return i
        Next
        Return -1
    End Function


    '****************************************************************************************************************
    '****************************************************************************************************************
    '*********************************************** Static Variables And Methods ***********************************
    Private Shared m_BuiltInAlternateValues As AlternateValueArray
    Private Shared m_BuiltInAlternateValueProperties As AlternateValueArray
    Private Shared m_MyAlternateValues As AlternateValueArray

    Public Shared Function BuiltInAlternateValues() As AlternateValueArray
        ' Created, loaded and validated only on the first call. The same instance is returned
        ' afterwards.
        If m_BuiltInAlternateValues Is Nothing Then
            Dim Path As String = ProductInfo.MyProgram("BuiltIn Alternate Values.xml")
            m_BuiltInAlternateValues = New AlternateValueArray(Path)
            ' Content comes from the embedded resource, while Path only records where Save would
            ' write.
            m_BuiltInAlternateValues.LoadXML(Resource.GetResourceStream("BuiltIn Alternate Values.xml"))
            Fractal.ValidateBuiltinObjects(New AlternateValue.ObjectAccessor(m_BuiltInAlternateValues))
        End If
        Return m_BuiltInAlternateValues
    End Function

    Public Shared Function BuiltInAlternateValueProperties() As AlternateValueArray
        If m_BuiltInAlternateValueProperties Is Nothing Then
            Dim Path As String = ProductInfo.MyProgram("BuiltIn Alternate Value Properties.xml")
            m_BuiltInAlternateValueProperties = New AlternateValueArray(Path)
            m_BuiltInAlternateValueProperties.LoadXML(Resource.GetResourceStream("BuiltIn Alternate Value Properties.xml"))
            Fractal.ValidateBuiltinObjects(New AlternateValue.ObjectAccessor(m_BuiltInAlternateValueProperties))
        End If
        Return m_BuiltInAlternateValueProperties
    End Function

    Public Shared Function MyAlternateValues() As AlternateValueArray
        If m_MyAlternateValues Is Nothing Then
            Dim Path As String = ProductInfo.MyProgram("My Alternate Values.xml")
            m_MyAlternateValues = New AlternateValueArray(Path)
            ' No stream is passed, so XMLTools.Load gets only the file path.
            m_MyAlternateValues.LoadXML()
            ' User objects go through ValidateMyObjects rather than the built-in validation.
            Fractal.ValidateMyObjects(New AlternateValue.ObjectAccessor(m_MyAlternateValues))
        End If
        Return m_MyAlternateValues
    End Function

End Class
End Namespace
