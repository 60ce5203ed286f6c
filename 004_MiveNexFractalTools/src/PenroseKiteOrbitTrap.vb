Option Strict On
Option Explicit On 

Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities.ComplexUtils

Namespace MiveNex.FractalTools

''' ------------------------------------------------------------------------------------------
''' <summary>
''' Class representing an orbit trap based on a Penrose kite tiling.
''' </summary>
''' ------------------------------------------------------------------------------------------
Public Class PenroseKiteOrbitTrap
	Inherits CurveOrbitTrap

'=================================================================================================
' State information
'=================================================================================================

	Private Const Default_Depth As Integer = 3						'Default depth of recursion
	''' <summary>
	''' Recursion depth used by Solidify. Depth 1 gives one kite, and each further level triples the
	''' kite count.
	''' </summary>
	Public Depth As Integer											'Depth of recursion
	
'=================================================================================================
' Shared information common to all instances of this class
'=================================================================================================

	Public Const ElementName As String = "PenroseKiteOrbitTrap"
	''' <summary>
	''' Golden ratio constants. Phi2 = Phi + 1, RecipPhi = Phi - 1, and RecipPhi + RecipPhi2 = 1
	''' (0.618... + 0.382...).
	''' </summary>
	Private Const Phi As Double = 1.618033988749895
	Private Const Phi2 As Double = 2.618033988749895
	Private Const RecipPhi As Double = 0.6180339887498948
	Private Const RecipPhi2 As Double = 0.38196601125010515

'=================================================================================================
' Instance methods
'=================================================================================================

	''' -------------------------------------------------------------------------------------------
	''' <summary>
	''' Default constructor
	''' </summary>
	''' -------------------------------------------------------------------------------------------
	Public Sub New() 
		MyBase.New("Penrose Kite")
		Depth = Default_Depth
	End Sub

	''' -------------------------------------------------------------------------------------------
	''' <summary> Returns the name of the orbit trap class used in storing files </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property XMLElementName() As String
		Get
			Return ElementName 
		End Get
	End Property

	''' -------------------------------------------------------------------------------------------
	''' <summary> Load the orbit trap from a file. </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
		' Any other element name stops the load with an exception instead of being skipped.
		If xtr.IsElement(ElementName) Then
			LoadCurveAttributes(xtr)
	 		' A file with no Depth attribute loads with Default_Depth.
	 		Depth = xtr.LoadAttribute("Depth", Default_Depth)
		Else
			Throw New Exception("bad file format")
		End If
	End Sub

	''' -------------------------------------------------------------------------------------------
	''' <summary> Save the orbit trap to a file. </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
		xtw.WriteStartElement(ElementName)
		SaveCurveAttributes(xtw)
		xtw.SaveAttribute("Depth", Depth, Default_Depth)
		xtw.WriteEndElement()
	End Sub
	
	''' -------------------------------------------------------------------------------------------
	''' <summary> Return a string representing this orbit trap </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overrides Function ToString() As String
		Return LongTrapName
	End Function 

	''' -------------------------------------------------------------------------------------------
	''' <summary> Copy this trap from a given source. </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overloads Sub Copy(ByVal source As PenroseKiteOrbitTrap)
		' Base fields are copied first, then Depth, the only field this class adds.
		MyBase.Copy(source)
		Depth = source.Depth
	End Sub

	''' -------------------------------------------------------------------------------------------
	''' <summary> Test for equality between two orbit traps </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overrides Function Equals(target As IOrbitTrap) As Boolean
		' Nothing and traps of any other type compare unequal.
		If TypeOf target Is PenroseKiteOrbitTrap Then
			Dim otpk As PenroseKiteOrbitTrap = DirectCast(target, PenroseKiteOrbitTrap)
			' The shared curve settings are compared through the CurveOrbitTrap overload, then
			' Depth.
			If Not (Equals(DirectCast(otpk, CurveOrbitTrap)) AndAlso Depth = otpk.Depth) Then Return False
			Return True
		Else
			Return False
		End If
	End Function
	
	''' -------------------------------------------------------------------------------------------
	''' <summary> Return a copy of this orbit trap </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overrides Function Clone() As CurveOrbitTrap
		' The new trap starts at Default_Depth. Copy then overwrites every field, Depth included.
		Dim t As New PenroseKiteOrbitTrap()
		t.Copy(Me)	
		Return t
	End Function

	''' -------------------------------------------------------------------------------------------
	''' <summary> Return an editor for this orbit trap </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overrides Function Editor(f As Fractal) As IPropertiesEditorNode
		Return New PenroseKiteOrbitTrapEditorNode(Me)
	End Function

	''' -------------------------------------------------------------------------------------------
	''' <summary> Convert an orbit trap from dynamic to static representation </summary>
	''' -------------------------------------------------------------------------------------------
	Public Overrides Sub Solidify(ByVal f As Fractal) 

		Dim kite As PointR() = BaseKite()
		
		Initialize()
		' Depth 1 maps to level 0, a single kite. Depth 3 gives 3^2 = 9 kites and Depth 5 gives
		' 81. Recursion stops only when level is exactly zero, so Depth must be at least 1.
		GenerateKites(kite, Depth - 1)
		
	End Sub

	''' -------------------------------------------------------------------------------------------
	''' <summary> Create Penrose tiles from a given base. </summary>
	''' -------------------------------------------------------------------------------------------
	Private Sub GenerateKites(ByVal base() As PointR, ByVal level As Integer)

		' Only leaf kites become curves, and intermediate levels add nothing. base must hold four
		' vertices, indices 0 to 3.
		If level = 0 Then
			AddCurve(base, 4, True, CornerStyles.Round, 1.0, 0.0, ComplexConstants.ComplexZero, 0, 0, -1) 
		Else
			Dim Child1(3) As PointR
			Dim Child2(3) As PointR
			Dim Child3(3) As PointR
			Child1(0) = base(0)
			' Child1 keeps vertex 0. Each of its other three vertices pairs a base vertex with
			' base(0) at ratio RecipPhi.
			Child1(1) = PointR.VectorPoint(base(1), base(0), RecipPhi)
			Child1(2) = PointR.VectorPoint(base(2), base(0), RecipPhi)
			Child1(3) = PointR.VectorPoint(base(3), base(0), RecipPhi)
			GenerateKites(Child1, level - 1)
			' Child2 and Child3 mirror each other. Both start at base(2) and share the point
			' Child1(2) uses. Their third vertex uses RecipPhi2, and they end at base(1) and
			' base(3) respectively.
			Child2(0) = base(2)
			Child2(1) = PointR.VectorPoint(base(2), base(0), RecipPhi)
			Child2(2) = PointR.VectorPoint(base(1), base(0), RecipPhi2)
			Child2(3) = base(1)
			GenerateKites(Child2, level - 1)

			Child3(0) = base(2)
			Child3(1) = PointR.VectorPoint(base(2), base(0), RecipPhi)
			Child3(2) = PointR.VectorPoint(base(3), base(0), RecipPhi2)
			Child3(3) = base(3)
			GenerateKites(Child3, level - 1)
		End If
	End Sub

	''' -------------------------------------------------------------------------------------------
	''' <summary>
	''' The kite with long edges 1: vertex 0 is the 72 degree tip and vertex 2 the 144 degree
	''' corner, both on the x axis about the origin; vertices 1 and 3 are the side corners.
	''' </summary>
	''' -------------------------------------------------------------------------------------------
	Private Function BaseKite() As PointR()
		Dim kite(3) As PointR
		Dim a As Double = Math.PI / 5
		kite(0) = New PointR(-0.5, 0.0)
		kite(1) = New PointR(Math.Cos(a) - 0.5, Math.Sin(a))
		kite(2) = New PointR(0.5, 0.0)
		kite(3) = New PointR(Math.Cos(a) - 0.5, -Math.Sin(a))
		Return kite
	End Function

	Friend Class PenroseKiteOrbitTrapEditorNode
		Implements IPropertiesEditorNode

		Private m_Trap As PenroseKiteOrbitTrap
		Sub New(trap As PenroseKiteOrbitTrap)
			m_Trap = trap
		End Sub

		Private Function Children() As MiveNex.Utilities.IPropertiesEditorNode() Implements MiveNex.Utilities.IPropertiesEditorNode.Children
			' No child nodes, so this trap is a leaf in the properties tree.
			Return Nothing
		End Function

		Private Function CreateEditor(container As MiveNex.Utilities.IPropertiesEditorContainer) As MiveNex.Utilities.IPropertiesEditor Implements MiveNex.Utilities.IPropertiesEditorNode.CreateEditor
			Return New PenroseKiteOrbitTrapEditor(Label(), m_Trap)
		End Function

		Private Function Label() As String Implements MiveNex.Utilities.IPropertiesEditorNode.Label
			Return m_Trap.LongTrapName
		End Function

		Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
			Return False
		End Function

		Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
			Return "proppage\otmpk.htm"
		End Function

		Public Sub ReleaseEditor(editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
			' Releasing disposes the control that CreateEditor's editor returned.
			editor.Control().Dispose()
		End Sub
	End Class
End Class
End Namespace
