' A typed ArrayList of OrbitTrapMasterController items tied to one XML file path. It reads and
' writes the list as an ElementName element with one child per controller. It copies and compares
' lists item by item, and Solidify snapshots the items into a plain array prepared against a
' Fractal. Two shared lists are created on first request: the built-in controllers, read from an
' embedded resource, and the user's own, read from their path.
Option Strict On
Option Explicit On
Imports MiveNex.Utilities.XMLTools
Imports System.Xml
Imports System.IO
Imports MiveNex.Utilities
Namespace MiveNex.FractalTools
Public Class OrbitTrapMasterControllerArray : Inherits ArrayList

    Public Event Saved(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Const ElementName As String = "OrbitTrapMasterControllerArray"

#Region " New "

    ''' <summary>
    ''' The path handed to XMLTools by LoadXML and Save.
    ''' </summary>
    Private m_Path As String

    Public Sub New(ByVal path As String)
        m_Path = path
    End Sub

#End Region

#Region " Persistence "

    ''' <summary>
    ''' Always loads without property value overrides, through the private Load callback.
    ''' </summary>
    Public Sub LoadXML(Optional ByVal stream As System.IO.Stream = Nothing)
        XMLTools.Load("Orbit Trap Master Controller Array", m_Path, stream, AddressOf Load)
    End Sub

    Private Sub Load(ByVal xtr As XmlTextReaderEx)
        Load(xtr, False)
    End Sub

    ''' <summary>
    ''' Existing items are cleared first, so a load replaces the contents. The reader must sit on
    ''' the root element. Each child must be an OrbitTrapMasterController element; the first end
    ''' element stops the loop, and any other node throws "bad file format".
    ''' </summary>
    Public Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
        Clear()
        If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
        While xtr.Read
            If xtr.IsElement("OrbitTrapMasterController") Then
                Dim obj As New OrbitTrapMasterController
                obj.Load(xtr, includePropertyValueOverrides)
                Me.Add(obj)
            ElseIf xtr.IsEndElement() Then
                Exit While
            Else
                Throw New Exception("bad file format")
            End If
        End While
    End Sub

    ''' <summary>
    ''' Saved is raised only after XMLTools.Save returns, so a save that throws raises no event.
    ''' </summary>
    Public Sub Save()
        XMLTools.Save(ElementName, m_Path, AddressOf Save)
        RaiseEvent Saved(Me, New System.EventArgs)
    End Sub

    Private Sub Save(ByVal xtw As XmlTextWriterEx)
        Save(xtw, False)
    End Sub

    Public Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
        xtw.WriteStartElement(ElementName)
        For i As Integer = 0 To Count - 1
            Me.Item(i).Save(xtw, includePropertyValueOverrides)
        Next
        xtw.WriteEndElement()
    End Sub

#End Region

#Region " Copy & Compare "

    Public Sub Copy(ByVal source As OrbitTrapMasterControllerArray)
        Clear()
        For i As Integer = 0 To source.Count - 1
            ' Adds Clone(True) of each source item, keeping the source order.
            Add(source(i).Clone(True))
        Next
    End Sub

    ''' <summary>
    ''' The comparison depends on order: items are compared pairwise with Equals(..., True), and a
    ''' count mismatch returns False at once. Two empty lists compare equal.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As OrbitTrapMasterControllerArray) As Boolean
        If Count <> target.Count Then Return False
        For i As Integer = 0 To target.Count - 1
            If Not Me(i).Equals(target(i), True) Then Return False
        Next
        Return True
    End Function

#End Region

#Region " Item "

    ''' <summary>
    ''' Shadows the untyped indexer. The CType throws InvalidCastException if a non-controller was
    ''' added through the base ArrayList members.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As OrbitTrapMasterController
        Get
            Return CType(MyBase.Item(index), OrbitTrapMasterController)
        End Get
        Set(ByVal Value As OrbitTrapMasterController)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Matches on Id rather than reference and returns the first such index, or -1 if none matches.
    ''' </summary>
    Public Function LookupIndex(ByVal obj As OrbitTrapMasterController) As Integer
        For i As Integer = 0 To Count - 1
            If obj.Id.Equals(Me(i).Id) Then Return i
        Next
        Return -1
    End Function

    Public Function Path() As String
        Return m_Path
    End Function

#End Region

#Region " Solidify "

    ' members exposed for efficient access
    Friend Controller() As OrbitTrapMasterController
    Friend ControllerCount As Integer

    ''' <summary>
    ''' The Controller array holds the same item references, sized to Count; with 0 items, ReDim to
    ''' -1 gives an empty array. Items added later are left out until Solidify runs again.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal)
        ControllerCount = Count
        ReDim Controller(ControllerCount - 1)
        For i As Integer = 0 To ControllerCount - 1
            Controller(i) = Me(i)
            With Controller(i)
                .Solidify(f)
            End With
        Next
    End Sub

#End Region

#Region " Shared Library "

    Private Shared m_BuiltInControllers As OrbitTrapMasterControllerArray
    Private Shared m_MyControllers As OrbitTrapMasterControllerArray

    ''' <summary>
    ''' Created and validated once. The data comes from the embedded resource stream, but m_Path is
    ''' set to the program path, so Save writes there.
    ''' </summary>
    Public Shared Function BuiltInControllers() As OrbitTrapMasterControllerArray
        If m_BuiltInControllers Is Nothing Then
            Dim path As String = ProductInfo.MyProgram("BuiltIn Orbit Trap Master Controllers.xml")
            m_BuiltInControllers = New OrbitTrapMasterControllerArray(path)
            m_BuiltInControllers.LoadXML(Resource.GetResourceStream("BuiltIn Orbit Trap Master Controllers.xml"))
            Fractal.ValidateBuiltinObjects(New OrbitTrapMasterController.ObjectAccessor(m_BuiltInControllers))
        End If
        Return m_BuiltInControllers
    End Function

    ''' <summary>
    ''' Passing no stream makes LoadXML read from the path built above.
    ''' </summary>
    Public Shared Function MyControllers() As OrbitTrapMasterControllerArray
        If m_MyControllers Is Nothing Then
            Dim path As String = ProductInfo.MyProgram("My Orbit Trap Master Controllers.xml")
            m_MyControllers = New OrbitTrapMasterControllerArray(path)
            m_MyControllers.LoadXML()
            Fractal.ValidateMyObjects(New OrbitTrapMasterController.ObjectAccessor(m_MyControllers))
        End If
        Return m_MyControllers
    End Function

#End Region

End Class
End Namespace
