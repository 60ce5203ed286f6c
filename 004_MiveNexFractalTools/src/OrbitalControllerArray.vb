' A typed ArrayList of OrbitalController objects that reads and writes itself as one XML element
' holding child controller elements, either through the path given at construction or through a
' supplied stream. Copy, Clone and the single-item constructor store Clone(True) copies of each
' controller rather than the caller's objects. Solidify snapshots the list into a fixed Friend
' array with its count and a Fractal reference, so it has to be run again after the list changes.
' Two lazily created shared instances hold the built-in controllers and the user's own
' controllers. A nested node class exposes the array to a properties editor tree.
Imports MiveNex.FractalTools
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports System.Xml
Imports System.IO
Imports MiveNex
Namespace MiveNex.FractalTools
Public Class OrbitalControllerArray
    Inherits ArrayList

    Public Event Saved(ByVal sender As Object, ByVal e As EventArgs)
    Public Const ElementName As String = "OrbitalControllerArray"
    Private m_Path As String

    ' Used by Solidify.
    Friend Controller() As OrbitalController
    Friend ControllerCount As Integer
    Friend Fractal As Fractal

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores a clone, so later edits to the caller's controller do not reach this array.
    ''' </summary>
    Public Sub New(ByVal item As OrbitalController)
        MyBase.New()
        Me.Add(item.Clone(True))
    End Sub

    Public Sub New(ByVal path As String)
        m_Path = path
    End Sub

    Public Sub LoadXML(Optional ByVal stream As Stream = Nothing)
        XMLTools.Load(ElementName, m_Path, stream, AddressOf Me.Load)
    End Sub

    Private Sub Load(ByVal xtr As XmlTextReaderEx)
        Load(xtr, False)
    End Sub

    ''' <summary>
    ''' Clear runs first, so a load replaces the contents instead of appending to them. The reader
    ''' must sit on the array's start element. Each child OrbitalController element becomes a new
    ''' controller. The first end element stops the loop, and any other node aborts the load with an
    ''' exception.
    ''' </summary>
    Public Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
        Clear()
        If xtr.IsElement(ElementName) Then
            Do While xtr.Read()
                If xtr.IsElement("OrbitalController") Then
                    Dim controller As New OrbitalController
                    controller.Load(xtr, includePropertyValueOverrides)
                    Me.Add(controller)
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

    Public Sub Save()
        ' The CType selects the private one-argument Save overload as the delegate for XMLTools.
        ' Saved is raised only after XMLTools.Save returns.
        XMLTools.Save(ElementName, m_Path, CType(AddressOf Save, XMLTools.SaveElement))
        RaiseEvent Saved(Me, New EventArgs())
    End Sub

    Private Sub Save(ByVal xtw As XmlTextWriterEx)
        Save(xtw, False)
    End Sub

    Public Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
        xtw.WriteStartElement(ElementName)
        Dim i As Integer
        For i = 0 To Me.Count - 1
            Me.Item(i).Save(xtw, includePropertyValueOverrides)
        Next
        xtw.WriteEndElement()
    End Sub

    Public Sub Copy(ByVal source As OrbitalControllerArray)
        Dim i As Integer
        Me.Clear()
        For i = 0 To source.Count - 1
            Me.Add(source(i).Clone(True))
        Next
    End Sub

    ''' <summary>
    ''' Compares position by position, so arrays holding the same controllers in a different order
    ''' are unequal.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As OrbitalControllerArray) As Boolean
        If Me.Count <> target.Count Then Return False
        Dim i As Integer
        For i = 0 To target.Count - 1
            If Not Me.Item(i).Equals(target(i), True) Then Return False
        Next
        Return True
    End Function

    Public Function Clone() As OrbitalControllerArray
        Dim copyOfArray As New OrbitalControllerArray
        copyOfArray.Copy(Me)
        Return copyOfArray
    End Function

    Default Public Overloads Property Item(ByVal index As Integer) As OrbitalController
        Get
            Return CType(MyBase.Item(index), OrbitalController)
        End Get
        Set(ByVal Value As OrbitalController)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Matches on Id rather than on object identity. It returns the first match, or -1 when no
    ''' element has that Id.
    ''' </summary>
    Public Overloads Function LookupIndex(ByVal obj As OrbitalController) As Integer
        Dim i As Integer
        For i = 0 To Me.Count - 1
            If obj.Id.Equals(Me.Item(i).Id) Then Return i
        Next
        Return -1
    End Function

    Public Function Path() As String
        Return m_Path
    End Function

    Public Sub SyncProperties(ByVal f As Fractal)
        Dim i As Integer
        For i = 0 To Me.Count - 1
            Item(i).SyncProperties(f)
        Next
    End Sub

    ''' <summary>
    ''' For an empty list, ControllerCount is 0 and ReDim to -1 yields a zero-length array, so the
    ''' loop is skipped. The Controller entries are the list's own objects, so solidifying them also
    ''' changes the items in the list.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal)
        Me.Fractal = f
        Me.ControllerCount = Me.Count
        ReDim Me.Controller(Me.ControllerCount - 1)
        Dim i As Integer
        For i = 0 To Me.ControllerCount - 1
            Me.Controller(i) = Me.Item(i)
            With Me.Controller(i)
                .Solidify(f)
            End With
        Next
    End Sub

    Private Shared m_BuiltInControllers As OrbitalControllerArray
    ''' <summary>
    ''' Built on first call only: the data comes from the embedded resource stream, while the file
    ''' path is kept for later saves. Validation runs once, right after that load.
    ''' </summary>
    Public Shared Function BuiltInControllers() As OrbitalControllerArray
        If m_BuiltInControllers Is Nothing Then
            Dim fileName As String = ProductInfo.MyProgram("BuiltIn Orbital Controllers.xml")
            m_BuiltInControllers = New OrbitalControllerArray(fileName)
            m_BuiltInControllers.LoadXML(Resource.GetResourceStream("BuiltIn Orbital Controllers.xml"))
            Fractal.ValidateBuiltinObjects(New OrbitalController.ObjectAccessor(m_BuiltInControllers))
        End If
        Return m_BuiltInControllers
    End Function

    Private Shared m_MyControllers As OrbitalControllerArray
    ''' <summary>
    ''' Built on first call only: LoadXML gets no stream, so the data is read through the file path.
    ''' Validation runs once, right after that load.
    ''' </summary>
    Public Shared Function MyControllers() As OrbitalControllerArray
        If m_MyControllers Is Nothing Then
            Dim fileName As String = ProductInfo.MyProgram("My Orbital Controllers.xml")
            m_MyControllers = New OrbitalControllerArray(fileName)
            m_MyControllers.LoadXML()
            Fractal.ValidateMyObjects(New OrbitalController.ObjectAccessor(m_MyControllers))
        End If
        Return m_MyControllers
    End Function

#Region " Properties Editor "

    Friend Class OrbitalControllerArrayEditorNode
        Implements IPropertiesEditorNode
        Public Sub New(ByVal f As Fractal, ByVal orbital As Orbital)
            m_Fractal = f
            m_Orbital = orbital
        End Sub

        ''' <summary>
        ''' The master controller node always comes first, followed by one node per controller in
        ''' array order.
        ''' </summary>
        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Dim list As New ArrayList
            list.Add(New OrbitalMasterController.OrbitalMasterControllerEditorNode(m_Fractal, m_Orbital.MasterController))
            Dim i As Integer
            For i = 0 To m_Orbital.ControllerArray.Count - 1
                list.Add(New OrbitalController.OrbitalControllerEditorNode(m_Fractal, m_Orbital.ControllerArray.Item(i)))
            Next
            Return CommonTools.EditorNodeArray(list)
        End Function

        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            ' When m_Key is -1, no editor has been registered yet. The first call creates an
            ' editor and registers it with the fractal, keeping the returned key. Later calls
            ' fetch that same editor and refresh it instead of building a new one.
            If m_Key < 0 Then
                Dim editor As New OrbitalControllerArrayEditor(container, Label, m_Orbital.ControllerArray)
                m_Key = m_Fractal.AddPropertiesEditor(editor)
                Return editor
            Else
                Dim editor As OrbitalControllerArrayEditor = CType(m_Fractal.GetPropertiesEditor(m_Key), OrbitalControllerArrayEditor)
                editor.UpdateForDisplay()
                Return editor
            End If
        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return "Controllers"
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\ctrs.htm"
        End Function

        ''' <summary>
        ''' Starts at -1 to mean that no editor is registered yet.
        ''' </summary>
        Private m_Key As Integer = -1
        Private m_Fractal As Fractal
        Private m_Orbital As Orbital

        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
        End Sub
    End Class

#End Region

End Class
End Namespace
