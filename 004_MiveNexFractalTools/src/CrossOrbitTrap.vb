' An orbit trap shaped as two perpendicular lines through Center, rotated by Angle degrees, that
' scores each orbit point against the nearer line. Solidify must run before Apply whenever Angle
' is nonzero, because Apply uses the cosine and sine it caches. In Hyper mode the score is the
' product of the rotated offsets; otherwise it is the signed distance to the nearer line. A
' positive Radius limits the arms, and past an arm's end the distance to that end is used. Load,
' Save, Copy and Equals cover the five public settings.
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports System.Math

Namespace MiveNex.FractalTools
Public Class CrossOrbitTrap
	Implements ICloneable, IOrbitTrap

	''' <summary>
	''' The same defaults initialise the fields and are passed to LoadAttribute and SaveAttribute.
	''' </summary>
	Private Const Default_Center As String = "0"
	Private Const Default_Radius As Single = 0
	Private Const Default_Angle As Single = 0
	Private Const Default_Hyper As Boolean = True
	Private Const Default_LineWidth As Single = 0.01

	''' <summary>
	''' Center is an expression; Apply reads its evaluated Data.
	''' </summary>
	Public Center As New ComplexValue(Default_Center)
	Public Radius As Single = Default_Radius
	Public Angle As Single = Default_Angle
	Public Hyper As Boolean = Default_Hyper
	Public LineWidth As Single = Default_LineWidth

	Public Const ElementName As String = "CrossOrbitTrap"

	Public ReadOnly Property XMLElementName() As String Implements IOrbitTrap.XMLElementName
		Get
			Return ElementName
		End Get
	End Property

	Public Sub Load(ByVal xtr As XmlTextReaderEx) Implements IOrbitTrap.Load
		If xtr.IsElement(ElementName) Then
			' Reset re-evaluates the loaded expression, so Center.Data is current after Load.
			Center.Reset(xtr.LoadAttribute("Center", Default_Center))
			Radius = xtr.LoadAttribute("Radius", Default_Radius)
			Angle = xtr.LoadAttribute("Angle", Default_Angle)
			Hyper = xtr.LoadAttribute("Hyper", Default_Hyper)
			LineWidth = xtr.LoadAttribute("LineWidth", Default_LineWidth)
		Else
			Throw New Exception("bad file format")
		End If
	End Sub

	Public Sub Save(ByVal xtw As XmlTextWriterEx) Implements IOrbitTrap.Save
		xtw.WriteStartElement(ElementName)
		xtw.SaveAttribute("Center", Center.Expr, Default_Center)
		xtw.SaveAttribute("Radius", Radius, Default_Radius)
		xtw.SaveAttribute("Angle", Angle, Default_Angle)
		xtw.SaveAttribute("Hyper", Hyper, Default_Hyper)
		xtw.SaveAttribute("LineWidth", LineWidth, Default_LineWidth)
		xtw.WriteEndElement()
	End Sub

	Public Sub Copy(ByVal source As CrossOrbitTrap)
		Center.Copy(source.Center)
		Radius = source.Radius
		Angle = source.Angle
		Hyper = source.Hyper
		LineWidth = source.LineWidth
	End Sub

	Public Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean Implements IOrbitTrap.Equals
		If TypeOf target Is CrossOrbitTrap Then
			Dim tot As CrossOrbitTrap = CType(target, CrossOrbitTrap)
			' Center is compared by expression text, not by evaluated value.
			If Not Center.Equals(tot.Center) OrElse _
			   Radius <> tot.Radius OrElse _
			   Angle <> tot.Angle OrElse _
			   Hyper <> tot.Hyper OrElse _
			   LineWidth <> tot.LineWidth Then Return False
			Return True
		Else
			Return False
		End If
	End Function

	Public Function Clone() As CrossOrbitTrap
		' Copy transfers only the public settings, not the cached cosine and sine, so a clone
		' needs Solidify before Apply when Angle is nonzero.
		Dim cot As New CrossOrbitTrap
		cot.Copy(Me)
		Return cot
	End Function

	Private Function ICLoneable_Clone() As Object Implements System.ICloneable.Clone
		Return Clone()
	End Function

	Private Function ICloneableOrbitTrap_Clone() As IOrbitTrap Implements IOrbitTrap.Clone
		Return Clone()
	End Function

	Public Function Editor(ByVal f As MiveNex.FractalTools.Fractal) As MiveNex.Utilities.IPropertiesEditorNode Implements IOrbitTrap.Editor
		Return New CrossOrbitTrapEditorNode(Me)
	End Function

	Public ReadOnly Property TrapName() As String Implements IOrbitTrap.TrapName
		Get
			Return "Cross"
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

	Private m_CosAngle As Double
	Private m_SinAngle As Double
	Public Sub Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray) Implements IOrbitTrap.Solidify
		' Converts degrees to radians; for example, Angle 90 caches a cosine of about 0 and a sine
		' of 1.
		Dim radian_angle As Double = CDbl(Angle) * PI / 180.0
		m_CosAngle = Cos(radian_angle)
		m_SinAngle = Sin(radian_angle)
	End Sub

	Public Sub SyncProperties(ByVal f As Fractal) Implements IOrbitTrap.SyncProperties
	End Sub

	Public Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint) Implements IOrbitTrap.Apply
		Dim trapAngle As Double
		Dim trapValue As Double
		If Hyper Then
			Dim newR As Double = (z.R - Center.Data.R)
			Dim newI As Double = (z.I - Center.Data.I)
			' Rotates the offset by minus Angle. With Angle 90, an offset of (1,0) becomes (0,-1).
			' At Angle 0 the rotation is skipped, so the cached values are not needed.
			If Angle <> 0 Then
				Dim tempV As Double = newR * m_CosAngle + newI * m_SinAngle
				newI = newI * m_CosAngle - newR * m_SinAngle
				newR = tempV
			End If
			' The angle is taken before absolute values are applied, so it keeps the full -π to π
			' range.
			trapAngle = Math.Atan2(newI, newR)
			Dim signV As Integer
			Dim prod As Double = newR * newI
			' signV is +1 in the first and third quadrants and -1 in the second and fourth; a zero
			' product counts as +1.
			If prod < 0 Then signV = -1 Else signV = 1
			If newR < 0 Then newR = -newR
			If newI < 0 Then newI = -newI
			' TrapIndex 0 means |x| < |y|, i.e. the point is nearer the line x = 0. Ties go to
			' index 1.
			If newR < newI Then
				p.TrapIndex = 0
			Else
				p.TrapIndex = 1
			End If
			' Inside the square where both coordinates are at most Radius, or when Radius is not
			' positive, the score is the raw product. Outside it, the score is the distance to the
			' end of the nearer arm, signed by quadrant. Example: Radius 1, offset (0.2, 3) gives
			' sqrt(0.04 + 4) ≈ 2.01.
			If Radius > 0 Then
				If newR > Radius OrElse newI > Radius Then
					If newR < newI Then
						trapValue = Math.Sqrt(newR * newR + (newI - Radius) * (newI - Radius)) * signV
					Else
						trapValue = Math.Sqrt(newI * newI + (newR - Radius) * (newR - Radius)) * signV
					End If
				Else
					trapValue = prod
				End If
			Else
				trapValue = prod
			End If
		Else
			Dim newR As Double = (z.R - Center.Data.R)
			Dim newI As Double = (z.I - Center.Data.I)
			If Angle <> 0 Then
				Dim tempV As Double = newR * m_CosAngle + newI * m_SinAngle
				newI = newI * m_CosAngle - newR * m_SinAngle
				newR = tempV
			End If
			trapAngle = Math.Atan2(newI, newR)
			' Without Hyper, the score is the smaller absolute coordinate, made negative in the
			' second and fourth quadrants. Example: an offset of (-0.3, 2) takes this branch and
			' scores -0.3 with TrapIndex 0.
			If newR < 0 Then
				If newI < 0 Then
					newR = -newR
					newI = -newI
					If newR < newI Then
						' Beyond Radius along the arm, the distance to the arm's end replaces the
						' distance to the line.
						If Radius > 0 AndAlso newI > Radius Then
							trapValue = Math.Sqrt(newR * newR + (newI - Radius) * (newI - Radius))
						Else
							trapValue = newR
						End If
						p.TrapIndex = 0
					Else
						If Radius > 0 AndAlso newR > Radius Then
							trapValue = Math.Sqrt(newI * newI + (newR - Radius) * (newR - Radius))
						Else
							trapValue = newI
						End If
						p.TrapIndex = 1
					End If
				Else
					newR = -newR
					If newR < newI Then
						If Radius > 0 AndAlso newI > Radius Then
							trapValue = -Math.Sqrt(newR * newR + (newI - Radius) * (newI - Radius))
						Else
							trapValue = -newR
						End If
						p.TrapIndex = 0
					Else
						If Radius > 0 AndAlso newR > Radius Then
							trapValue = -Math.Sqrt(newI * newI + (newR - Radius) * (newR - Radius))
						Else
							trapValue = -newI
						End If
						p.TrapIndex = 1
					End If
				End If
			Else
				If newI < 0 Then
					newI = -newI
					If newR < newI Then
						If Radius > 0 AndAlso newI > Radius Then
							trapValue = -Math.Sqrt(newR * newR + (newI - Radius) * (newI - Radius))
						Else
							trapValue = -newR
						End If
						p.TrapIndex = 0
					Else
						If Radius > 0 AndAlso newR > Radius Then
							trapValue = -Math.Sqrt(newI * newI + (newR - Radius) * (newR - Radius))
						Else
							trapValue = -newI
						End If
						p.TrapIndex = 1
					End If
				Else
					If newR < newI Then
						If Radius > 0 AndAlso newI > Radius Then
							trapValue = Math.Sqrt(newR * newR + (newI - Radius) * (newI - Radius))
						Else
							trapValue = newR
						End If
						p.TrapIndex = 0
					Else
						If Radius > 0 AndAlso newR > Radius Then
							trapValue = Math.Sqrt(newI * newI + (newR - Radius) * (newR - Radius))
						Else
							trapValue = newI
						End If
						p.TrapIndex = 1
					End If
				End If
			End If
		End If
		' Dividing by LineWidth makes 1 mean one line width away. A LineWidth of 0 gives an
		' infinity or NaN rather than an exception.
		trapValue /= LineWidth
		p.TrapValue = trapValue
		' Atan2's range of -π to π times this factor spans about -32767 to 32767, which fits the
		' Short.
		p.TrapAngle = CShort(trapAngle * 10430.060040584269)
		' This trap never reports a delta.
		p.TrapDelta = 0
	End Sub

	''' <summary>
	''' This trap does all its work in the single-point Apply; this overload leaves trapped and
	''' trappedCount untouched.
	''' </summary>
	Public Sub Apply(ByVal z As ComplexNumber, ByVal p As SamplePoint, ByRef trapped() As SamplePoint, ByRef trappedCount As Integer) Implements IOrbitTrap.Apply
	End Sub

	Public ReadOnly Property IsCompositeOrbitTrap() As Boolean Implements IOrbitTrap.IsCompositeOrbitTrap
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property TrappedArrayCount() As Integer Implements IOrbitTrap.TrappedArrayCount
		Get
			Return 1
		End Get
	End Property

#Region "CrossOrbitTrapEditorNode"
	Friend Class CrossOrbitTrapEditorNode
		Implements IPropertiesEditorNode
		Private m_Trap As CrossOrbitTrap
		Public Sub New(ByVal trap As CrossOrbitTrap)
			m_Trap = trap
		End Sub

		Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
			' The node has no children, so it is a leaf in the editor tree.
			Return Nothing
		End Function

		Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
			' The editor receives the node's label text along with the trap it edits.
			Return New CrossOrbitTrapEditor(Label, m_Trap)
		End Function

		Private Function Label() As String Implements IPropertiesEditorNode.Label
			Return m_Trap.LongTrapName
		End Function

		Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
			Return False
		End Function

		Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
			Return "proppage\otmcrs.htm"
		End Function

		Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
			editor.Control().Dispose()
		End Sub
	End Class
#End Region
End Class
End Namespace
