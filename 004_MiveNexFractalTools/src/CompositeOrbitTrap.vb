' An orbit trap that wraps a nested OrbitTrapArray and hands persistence, copying, equality,
' solidifying, property sync and multi-point trapping to it. It reports itself as composite. Its
' single-point Apply does nothing, so all of its output comes from the overload that fills a
' trapped array. Its editor node shows the inner array and that array's three transformations as
' child nodes.
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Public Class CompositeOrbitTrap
	Implements ICloneable, IOrbitTrap
	Public OrbitTrapArray As New OrbitTrapArray

	Public Sub New()
		' A new composite starts with one default trap already in its array.
		Me.OrbitTrapArray.Add(OrbitTrapArray.DefaultOrbitTrap())
	End Sub

	Public Const ElementName As String = "CompositeOrbitTrap"

	Public ReadOnly Property XMLElementName() As String Implements IOrbitTrap.XMLElementName
		Get
			Return ElementName
		End Get
	End Property

	Public Sub Load(ByVal xtr As XmlTextReaderEx) Implements IOrbitTrap.Load
		' The reader must be on the CompositeOrbitTrap element. The Read calls before and after
		' OrbitTrapArray.Load move the reader into the wrapper and on past the nested content.
		If xtr.IsElement(ElementName) Then
			xtr.Read()
			OrbitTrapArray.Load(xtr)
			xtr.Read()
		Else
			' Any other element is rejected before anything is loaded.
			Throw New Exception("bad file format")
		End If
	End Sub

	Public Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx) Implements IOrbitTrap.Save
		xtw.WriteStartElement(ElementName)
		OrbitTrapArray.Save(xtw)
		xtw.WriteEndElement()
	End Sub

	Public Sub Copy(ByVal source As CompositeOrbitTrap)
		OrbitTrapArray.Copy(source.OrbitTrapArray)
	End Sub

	''' <summary>
	''' Only another CompositeOrbitTrap with an equal inner array matches; any other trap type
	''' returns False.
	''' </summary>
	Public Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean Implements IOrbitTrap.Equals
		If TypeOf target Is CompositeOrbitTrap Then
			Dim cot As CompositeOrbitTrap = CType(target, CompositeOrbitTrap)
			Return OrbitTrapArray.Equals(cot.OrbitTrapArray)
		Else
			Return False
		End If
	End Function

	Public Function Clone() As CompositeOrbitTrap
		' The fresh composite first holds its default trap, then Copy overwrites its array from
		' this one.
		Dim ot As New CompositeOrbitTrap
		ot.Copy(Me)
		Return ot
	End Function

	Private Function ICLoneable_Clone() As Object Implements System.ICloneable.Clone
		Return Clone()
	End Function

	Private Function ICloneableOrbitTrap_Clone() As IOrbitTrap Implements IOrbitTrap.Clone
		Return Clone()
	End Function

	Public Sub Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray) Implements IOrbitTrap.Solidify
		' The inner array is solidified with the owning array's IsAlternateValue flag passed
		' through.
		OrbitTrapArray.Solidify(f, True, owner.IsAlternateValue)
	End Sub

	Public Sub SyncProperties(ByVal f As Fractal) Implements IOrbitTrap.SyncProperties
		OrbitTrapArray.SyncProperties(f)
	End Sub

	Public Function Editor(ByVal f As MiveNex.FractalTools.Fractal) As MiveNex.Utilities.IPropertiesEditorNode Implements IOrbitTrap.Editor
		Return New CompositeOrbitTrapEditorNode(f, Me)
	End Function

	Public ReadOnly Property TrapName() As String Implements IOrbitTrap.TrapName
		Get
			Return "Composite"
		End Get
	End Property

	Public ReadOnly Property LongTrapName() As String Implements IOrbitTrap.LongTrapName
		Get
			Return TrapName
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return LongTrapName
	End Function

	''' <summary>
	''' Deliberately empty: a composite yields results only through the trapped-array overload
	''' below.
	''' </summary>
	Public Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint) Implements IOrbitTrap.Apply
	End Sub

	Public Sub Apply(ByVal z As ComplexNumber, ByVal p As SamplePoint, ByRef trapped() As SamplePoint, ByRef trappedCount As Integer) Implements IOrbitTrap.Apply
		OrbitTrapArray.Apply(z, p, trapped, trappedCount)
	End Sub

	Public ReadOnly Property IsCompositeOrbitTrap() As Boolean Implements IOrbitTrap.IsCompositeOrbitTrap
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property TrappedArrayCount() As Integer Implements IOrbitTrap.TrappedArrayCount
		Get
			' The count is whatever the inner array reports, not a fixed 1 as in simple traps.
			Return OrbitTrapArray.TrappedArrayCount
		End Get
	End Property

#Region "Composite Editor Node"
	Friend Class CompositeOrbitTrapEditorNode
		Implements IPropertiesEditorNode
		Private m_Fractal As Fractal
		Private m_Trap As CompositeOrbitTrap

		Public Sub New(ByVal fractal As Fractal, ByVal trap As CompositeOrbitTrap)
			m_Fractal = fractal
			m_Trap = trap
		End Sub

		''' <summary>
		''' The children appear in this order: the trap array, Transformation 1, the symmetry
		''' transformation, then Transformation 2. All of them edit the same inner array held by
		''' this trap.
		''' </summary>
		Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
			Dim list As New ArrayList
			list.Add(New OrbitTrapArray.OrbitTrapArrayEditorNode(m_Fractal, m_Trap.OrbitTrapArray, True))
			list.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_Trap.OrbitTrapArray.TransformationArray1, "Transformation 1"))
			list.Add(New Transformation.TransformationEditorNode(m_Fractal, m_Trap.OrbitTrapArray.SymmetryTransformation, "Symmetry Transformation"))
			list.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_Trap.OrbitTrapArray.TransformationArray2, "Transformation 2"))
			Return CommonTools.EditorNodeArray(list)
		End Function

		Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
			Return New CompositeOrbitTrapEditor(m_Trap)
		End Function

		Private Function Label() As String Implements IPropertiesEditorNode.Label
			Return m_Trap.LongTrapName
		End Function

		Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
			Return False
		End Function

		Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
			Return "proppage\composite.htm"
		End Function

		Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
			' Releasing disposes the editor's control, so an editor cannot be reused after
			' release.
			editor.Control().Dispose()
		End Sub
	End Class
#End Region

End Class
End Namespace
