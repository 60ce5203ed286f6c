' Holds a list of orbital equations that is read from and written to one XML file. LoadXML and
' Save pass the stored path to XMLTools, along with private callbacks. The callbacks rebuild or
' write the list one OrbitalEquation element at a time, without property value overrides. Two
' shared, lazily created lists are each built once per process: a built-in list and a user list.
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Public Class OrbitalEquationArray
    Inherits ArrayList

    ''' <summary>
    ''' Raised only after XMLTools.Save returns, so a save that throws raises no event.
    ''' </summary>
    Public Event Saved(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Const ElementName As String = "OrbitalEquationArray"

    ' -------- data
    Private m_Path As String

    ' -------- constructed
    Public Sub New(ByVal path As String)
        m_Path = path
    End Sub

    Public Sub LoadXML(Optional ByVal stream As System.IO.Stream = Nothing)
        XMLTools.Load(ElementName, m_Path, stream, AddressOf Load)
    End Sub

    Private Sub Load(ByVal xtr As XmlTextReaderEx)
        Load(xtr, False)
    End Sub

    Private Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
        ' Clearing first means a reload replaces the contents instead of appending to them.
        Me.Clear()
        ' The reader must already sit on the array element. Each child must be an OrbitalEquation
        ' element, and the first end element ends the loop. An empty array element therefore
        ' leaves the list empty.
        If (xtr.IsElement(ElementName)) Then
            While (xtr.Read)
                If (xtr.IsElement("OrbitalEquation")) Then
                    Dim oe As New OrbitalEquation
                    oe.Load(xtr, includePropertyValueOverrides)
                    Me.Add(oe)
                ElseIf (xtr.IsEndElement()) Then
                    Exit While
                Else
                    Throw New Exception("bad file format")
                End If
            End While
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    Public Sub Save()
        XMLTools.Save(ElementName, m_Path, AddressOf Save)
        RaiseEvent Saved(Me, New System.EventArgs)
    End Sub

    Private Sub Save(ByVal xtw As XmlTextWriterEx)
        Save(xtw, False)
    End Sub

    Private Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
        xtw.WriteStartElement(ElementName)
        Dim i As Integer
        For i = 0 To Me.Count - 1
            ' Item casts every entry to OrbitalEquation, so each element is expected to be one.
            Me.Item(i).Save(xtw, includePropertyValueOverrides)
        Next
        xtw.WriteEndElement()
    End Sub

    ' ------- properties
    Default Public Shadows Property Item(ByVal index As Integer) As OrbitalEquation
        Get
            Return CType(MyBase.Item(index), OrbitalEquation)
        End Get
        Set(ByVal Value As OrbitalEquation)
            MyBase.Item(index) = Value
        End Set
    End Property

    Public Function LookupIndex(ByVal obj As OrbitalEquation) As Integer
        Dim i As Integer
        For i = 0 To Me.Count - 1
            ' Matches by Id, not by reference, so an edited copy of an equation still finds its
            ' slot. Returns the first match, or -1 if none.
            If (obj.Id.Equals(Item(i).Id)) Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function LookupEquationByTitle(ByVal title As String) As OrbitalEquation
        Dim i As Integer
        For i = 0 To Me.Count - 1
            Dim oe As OrbitalEquation = Item(i)
            ' Returns the first equation whose title matches, or Nothing if none does.
            If (CommonTools.StringMatch(oe.Title, title)) Then
                Return oe
            End If
        Next
        Return Nothing
    End Function

    Public Function Path() As String
        Return m_Path
    End Function

    ' ---------- built in instances
    Private Shared m_BuiltInEquations As OrbitalEquationArray
    Public Shared Function BuiltInEquations() As OrbitalEquationArray
        If (m_BuiltInEquations Is Nothing) Then
            Dim path As String = ProductInfo.MyProgram("BuiltIn Orbital Equations.xml")
            m_BuiltInEquations = New OrbitalEquationArray(path)
            ' Contents come from the embedded resource stream, while the program path is still
            ' kept for Save.
            m_BuiltInEquations.LoadXML(Resource.GetResourceStream("BuiltIn Orbital Equations.xml"))
            Fractal.ValidateBuiltinObjects(New OrbitalEquation.ObjectAccessor(m_BuiltInEquations))
        End If
        Return m_BuiltInEquations
    End Function

    Private Shared m_MyEquations As OrbitalEquationArray
    Public Shared Function MyEquations() As OrbitalEquationArray
        If (m_MyEquations Is Nothing) Then
            Dim path As String = ProductInfo.MyProgram("My Orbital Equations.xml")
            m_MyEquations = New OrbitalEquationArray(path)
            ' Passes no stream, so XMLTools.Load gets only the path.
            m_MyEquations.LoadXML()
            Fractal.ValidateMyObjects(New OrbitalEquation.ObjectAccessor(m_MyEquations))
        End If
        Return m_MyEquations
    End Function

End Class

End Namespace
