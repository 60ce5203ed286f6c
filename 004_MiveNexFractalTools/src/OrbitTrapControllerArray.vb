' A typed ArrayList of OrbitTrapController objects that reads and writes itself as an XML element,
' copies and compares element by element, and can be frozen into a plain array for rendering.
' LoadXML and Save hand the private one-argument Load and Save overloads to XMLTools as callbacks;
' those overloads pass False for property value overrides. Two shared collections, built-in and
' user, are each loaded on first request and kept for the life of the process. A nested editor
' node exposes an orbit trap's master controller and its controllers to the properties editor.
Imports System.Xml
Imports System.Xml.Serialization
Imports MiveNex.LSystemTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class OrbitTrapControllerArray

	Inherits System.Collections.ArrayList
	Public Const ElementName As String = "OrbitTrapControllerArray"


#Region "fields and properties"
	Private m_Path As String
	''' <summary>
	''' Filled only by Solidify; it holds the same controller objects as the list at that moment.
	''' </summary>
	Friend Controller() As OrbitTrapController
	Friend ControllerCount As Integer
	Friend Fractal As Fractal
#End Region

#Region "constructors"
	Public Sub New()
	End Sub
	''' <summary>
	''' Stores a clone, so later changes to the caller's controller do not reach this array.
	''' </summary>
	Public Sub New(ByVal item As OrbitTrapController)
		MyBase.New()
		Add(item.Clone(True))
	End Sub
	Public Sub New(ByVal path As String)
		m_Path = path
	End Sub
#End Region

#Region "loading and saving"
	Public Sub LoadXML(Optional ByVal stream As System.IO.Stream = Nothing)
		XMLTools.Load(ElementName, m_Path, stream, AddressOf Load)
	End Sub

	Private Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
		Load(xtr, False)
	End Sub
	''' <summary>
	''' Any previous contents are discarded first. The reader must be on this array's start element.
	''' Each OrbitTrapController child is loaded and appended in file order, and the first end
	''' element stops the loop. Any other node raises "bad file format", as does starting on a
	''' different element.
	''' </summary>
	Public Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx, _
	 ByVal includePropertyValueOverrides As Boolean)
		Me.Clear()
		If (xtr.IsElement(ElementName)) Then
			While (xtr.Read())
				If (xtr.IsElement("OrbitTrapController")) Then
					Dim newOrbitTrapController As New OrbitTrapController()
					newOrbitTrapController.Load(xtr, includePropertyValueOverrides)
					Add(newOrbitTrapController)
				ElseIf xtr.IsEndElement() Then
					Exit While
				Else
					Throw New System.Exception("bad file format")
				End If
			End While
		Else
			Throw New System.Exception("bad file format")
		End If
	End Sub

	''' <summary>
	''' Saved is raised only after XMLTools.Save returns, so an exception there suppresses the
	''' event.
	''' </summary>
	Public Sub Save()
		XMLTools.Save(ElementName, m_Path, AddressOf Save)
		RaiseEvent Saved(Me, New EventArgs)
	End Sub

	Private Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
		Save(xtw, False)
	End Sub
	Public Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx, _
	 ByVal includePropertyValueOverrides As Boolean)
		xtw.WriteStartElement(ElementName)
		Dim Index As Integer
		For Index = 0 To Count - 1
			Me.Item(Index).Save(xtw, includePropertyValueOverrides)
		Next
		xtw.WriteEndElement()
	End Sub

	Public Event Saved(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region "copy and compare"
	''' <summary>
	''' Clears before copying, and each source item is cloned, so the two arrays share no controller
	''' objects.
	''' </summary>
	Public Sub Copy(ByVal source As OrbitTrapControllerArray)
		Me.Clear()
		Dim Index As Integer
		For Index = 0 To source.Count - 1
			Me.Add(source.Item(Index).Clone(True))
		Next
	End Sub
	''' <summary>
	''' Compares by position, so the same controllers in a different order count as unequal.
	''' </summary>
	Public Function Equals(ByVal target As OrbitTrapControllerArray) As Boolean
		If Not (Count = target.Count) Then
			Return False
		End If
		Dim Index As Integer
		For Index = 0 To target.Count - 1
			If Not (Me.Item(Index).Equals(target.Item(Index), True)) Then
				Return False
			End If
		Next
		Return True
	End Function
	Public Function Clone() As OrbitTrapControllerArray
		Dim nucleusArray As New OrbitTrapControllerArray()
		nucleusArray.Copy(Me)
		Return nucleusArray
	End Function
#End Region

	Default Public Property Item(ByVal index As Integer) As OrbitTrapController
		Get
			Return CType(MyBase.Item(index), OrbitTrapController)
		End Get
		Set(ByVal Value As OrbitTrapController)
			MyBase.Item(index) = Value
		End Set
	End Property

	''' <summary>
	''' Matches on Id rather than reference, so a clone of a stored controller is found at its
	''' original's index. Returns -1 when no Id matches.
	''' </summary>
	Public Function LookupIndex(ByVal obj As OrbitTrapController) As Integer
		Dim i As Integer
		For i = 0 To Count - 1
			If (obj.Id.Equals(Item(i).Id)) Then
				Return i
			End If
		Next
		Return -1
	End Function
	Public Function Path() As String
		Return m_Path
	End Function
	Public Sub SyncProperties(ByVal f As Fractal)
		Dim Index As Integer
		For Index = 0 To Count - 1
			Me.Item(Index).SyncProperties(f)
		Next
	End Sub
	''' <summary>
	''' Snapshots the current list into Controller and ControllerCount, then solidifies each
	''' controller against f. An empty list gives an empty array, because ReDim to an upper bound of
	''' -1 yields zero elements.
	''' </summary>
	Public Sub Solidify(ByVal f As Fractal)
		Fractal = f
		ControllerCount = Count
		ReDim Controller(0 To ControllerCount - 1)
		Dim Index As Integer
		For Index = 0 To ControllerCount - 1
			Controller(Index) = Me.Item(Index)
			With Controller(Index)
				.Solidify(f)
			End With
		Next
	End Sub

	Private Shared m_BuiltInControllers As OrbitTrapControllerArray
	Private Shared m_MyControllers As OrbitTrapControllerArray

	''' <summary>
	''' Reads the XML from the embedded resource stream, not from the file at path. The path is kept
	''' only as the target for a later Save.
	''' </summary>
	Public Shared Function BuiltInControllers() As OrbitTrapControllerArray
		If (m_BuiltInControllers Is Nothing) Then
			Dim path As String = ProductInfo.MyProgram("BuiltIn Orbit Trap Controllers.xml")
			m_BuiltInControllers = New OrbitTrapControllerArray(path)
			m_BuiltInControllers.LoadXML((Resource.GetResourceStream("BuiltIn Orbit Trap Controllers.xml")))
			Fractal.ValidateBuiltinObjects(New OrbitTrapController.ObjectAccessor(m_BuiltInControllers))
		End If
		Return m_BuiltInControllers
	End Function
	''' <summary>
	''' Unlike the built-in set, this loads from the file at path, since no stream is passed.
	''' </summary>
	Public Shared Function MyControllers() As OrbitTrapControllerArray
		If (m_MyControllers Is Nothing) Then
			Dim path As String = ProductInfo.MyProgram("My Orbit Trap Controllers.xml")
			m_MyControllers = New OrbitTrapControllerArray(path)
			m_MyControllers.LoadXML()
			Fractal.ValidateMyObjects(New OrbitTrapController.ObjectAccessor(m_MyControllers))
		End If
		Return m_MyControllers
	End Function

	Friend Class OrbitTrapControllerArrayEditorNode
		Implements IPropertiesEditorNode
		Private m_Fractal As Fractal
		Private m_OrbitTrap As OrbitTrap
		Private m_Key As Integer = -1
		Public Sub New( _
		 ByVal f As Fractal, _
		 ByVal ot As OrbitTrap)
			m_Fractal = f
			m_OrbitTrap = ot
		End Sub

		''' <summary>
		''' The master controller node always comes first, followed by one node per controller in
		''' list order.
		''' </summary>
		Private Function ChildNodes() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
			Dim children As New ArrayList()
			children.Add(New OrbitTrapMasterController.OrbitTrapMasterControllerEditorNode(m_Fractal, m_OrbitTrap.MasterController))
			Dim Index As Integer
			For Index = 0 To m_OrbitTrap.ControllerArray.Count - 1
				children.Add(New OrbitTrapController.OrbitTrapControllerEditorNode(m_Fractal, m_OrbitTrap.ControllerArray.Item(Index)))
			Next
			Return CommonTools.EditorNodeArray(children)
		End Function

		Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
			Dim editor As OrbitTrapControllerArrayEditor
			' A key of -1 means no editor has been registered yet. The first call creates one and
			' stores the key the fractal returns; later calls reuse that editor and refresh its
			' display.
			If m_Key < 0 Then
				editor = New OrbitTrapControllerArrayEditor(container, Label(), m_OrbitTrap.ControllerArray)
				m_Key = m_Fractal.AddPropertiesEditor(editor)
			Else
				editor = CType(m_Fractal.GetPropertiesEditor(m_Key), OrbitTrapControllerArrayEditor)
				editor.UpdateForDisplay()
			End If
			Return editor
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

		Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
		End Sub
	End Class

End Class
End Namespace
