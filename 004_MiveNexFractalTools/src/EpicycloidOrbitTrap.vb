' Builds an orbit trap out of one or more epicycloids, or curves parallel to them, and hands their
' sampled points to the CurveOrbitTrap base through AddCurve. The settings are public fields that
' start at the defaults below. Load, Save, Copy, Equals and Clone all cover the same field set.
' Solidify runs Initialize and then GenerateCurves, which picks a parallel offset for each curve.
' When PointStep is 1 it adds each curve whole; otherwise the overload splits the curve into
' interleaved subcurves. The nested editor node works on this same instance.
Imports System.Xml
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

	Public Class EpicycloidOrbitTrap
		Inherits CurveOrbitTrap

		' *************************************************************
		' **** defaults
		' *************************************************************
		Private Const Default_Points As Integer = 200
		''' <summary>
		''' A PointStep of 1 adds each curve whole; any other value sends it through the stepping
		''' overload of GenerateCurves.
		''' </summary>
		Private Const Default_PointStep As Integer = 1
		Private Const Default_Cusps As Integer = 5
		Private Const Default_Revolutions As Integer = 2
		Private Const Default_Delta As Single = 3
		Private Const Default_Radius As Single = 1
		Private Const Default_Curves As Integer = 1
		Private Const Default_CurveK0 As Single = 0
		Private Const Default_CurveK1 As Single = 0
		Private Const Default_MergeMode As MergeModes = MergeModes.Blend

		' *************************************************************
		' **** public data
		' *************************************************************
		Public Points As Integer
		Public PointStep As Integer
		Public Cusps As Integer
		Public Revolutions As Integer
		Public Delta As Single
		Public Radius As Single
		''' <summary>
		''' Number of curves to build, with their parallel offsets spread evenly from CurveK0 to
		''' CurveK1.
		''' </summary>
		Public Curves As Integer
		Public CurveK0 As Single		' parallel curve parameter
		Public CurveK1 As Single		' parallel curve parameter
		''' <summary>
		''' Selects the layer index handed to AddCurve for each generated curve.
		''' </summary>
		Public MergeMode As MergeModes

		Public Const ElementName As String = "EpicycloidOrbitTrap"

		' *************************************************************
		' **** constructor
		' *************************************************************
		Public Sub New()
			' The base class gets the short trap name.
			MyBase.New("Epicycloid")

			Points = Default_Points
			PointStep = Default_PointStep
			Cusps = Default_Cusps
			Revolutions = Default_Revolutions
			Delta = Default_Delta
			Radius = Default_Radius
			Curves = Default_Curves
			CurveK0 = Default_CurveK0
			CurveK1 = Default_CurveK1
			MergeMode = Default_MergeMode
		End Sub

		' *************************************************************
		' **** read and write to XML
		' *************************************************************
		Public Overrides ReadOnly Property XMLElementName() As String
			Get
				Return ElementName
			End Get
		End Property
		Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
			' The reader must be on this element, or Load throws; base curve attributes are read
			' before this trap's own.
			If xtr.IsElement(ElementName) Then
				LoadCurveAttributes(xtr)
				' Each read passes the matching default, in the same order and with the same names
				' that Save writes.
				Points = xtr.LoadAttribute("Points", Default_Points)
				PointStep = xtr.LoadAttribute("PointStep", Default_PointStep)
				Cusps = xtr.LoadAttribute("Cusps", Default_Cusps)
				Revolutions = xtr.LoadAttribute("Revolutions", Default_Revolutions)
				Delta = xtr.LoadAttribute("Delta", Default_Delta)
				Radius = xtr.LoadAttribute("Radius", Default_Radius)
				Curves = xtr.LoadAttribute("Curves", Default_Curves)
				CurveK0 = xtr.LoadAttribute("CurveK0", Default_CurveK0)
				CurveK1 = xtr.LoadAttribute("CurveK1", Default_CurveK1)
				' MergeMode is read by enum type, matching the name string that Save writes.
				MergeMode = xtr.LoadAttribute("MergeMode", GetType(MergeModes), Default_MergeMode)
			Else
				Throw New Exception("bad file format")
			End If
		End Sub
		Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
			xtw.WriteStartElement(ElementName)
			' Base attributes go first, mirroring Load, so a saved trap reads back field for
			' field.
			SaveCurveAttributes(xtw)
			xtw.SaveAttribute("Points", Points, Default_Points)
			xtw.SaveAttribute("PointStep", PointStep, Default_PointStep)
			xtw.SaveAttribute("Cusps", Cusps, Default_Cusps)
			xtw.SaveAttribute("Revolutions", Revolutions, Default_Revolutions)
			xtw.SaveAttribute("Delta", Delta, Default_Delta)
			xtw.SaveAttribute("Radius", Radius, Default_Radius)
			xtw.SaveAttribute("Curves", Curves, Default_Curves)
			xtw.SaveAttribute("CurveK0", CurveK0, Default_CurveK0)
			xtw.SaveAttribute("CurveK1", CurveK1, Default_CurveK1)
			' The enum is written as its name and compared against the default's name.
			xtw.SaveAttribute("MergeMode", MergeMode.ToString, Default_MergeMode.ToString)
			xtw.WriteEndElement()
		End Sub

		' *************************************************************
		' **** ToString()
		' *************************************************************
		Public Overrides Function ToString() As String
			Return LongTrapName
		End Function

		' *************************************************************
		' **** copy, equals, clone
		' *************************************************************
		Public Overloads Sub Copy(ByVal source As EpicycloidOrbitTrap)
			' The base Copy brings over the shared curve settings before the epicycloid fields.
			MyBase.Copy(source)

			Points = source.Points
			PointStep = source.PointStep
			Cusps = source.Cusps
			Revolutions = source.Revolutions
			Delta = source.Delta
			Radius = source.Radius
			Curves = source.Curves
			CurveK0 = source.CurveK0
			CurveK1 = source.CurveK1
			MergeMode = source.MergeMode
		End Sub
		Public Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
			If TypeOf target Is EpicycloidOrbitTrap Then
				With CType(target, EpicycloidOrbitTrap)
					' Both the base curve state and every epicycloid field must match; Single
					' fields such as Delta are compared exactly.
					Return Equals(CType(target, CurveOrbitTrap)) AndAlso Points = .Points AndAlso PointStep = .PointStep AndAlso Cusps = .Cusps AndAlso Revolutions = .Revolutions AndAlso Delta = .Delta AndAlso Radius = .Radius AndAlso Curves = .Curves AndAlso CurveK0 = .CurveK0 AndAlso CurveK1 = .CurveK1 AndAlso MergeMode = .MergeMode
				End With
			End If
			' A trap of any other type is never equal.
			Return False
		End Function
		Public Overrides Function Clone() As CurveOrbitTrap
			Dim trap As New EpicycloidOrbitTrap
			' Starts from a default instance, then copies every field from this trap.
			trap.Copy(Me)
			Return trap
		End Function

		' *************************************************************
		' **** editor
		' *************************************************************
		Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
			Return New EpicycloidOrbitTrapEditorNode(Me)
		End Function
		Friend Class EpicycloidOrbitTrapEditorNode
			Implements IPropertiesEditorNode

			''' <summary>
			''' The trap being edited; the editor is built on this instance itself, not on a copy.
			''' </summary>
			Private m_Trap As EpicycloidOrbitTrap
			Public Sub New(ByVal trap As EpicycloidOrbitTrap)
				m_Trap = trap
			End Sub
			Private Function Subnodes() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
				' The node has no child nodes.
				Return Nothing
			End Function
			Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
				Return New EpicycloidOrbitTrapEditor(Label, m_Trap)
			End Function
			Private Function Label() As String Implements IPropertiesEditorNode.Label
				Return m_Trap.LongTrapName
			End Function
			Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
				Return False
			End Function
			Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
				Return "proppage\otmepi.htm"
			End Function

			Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
				' Releasing an editor disposes its control.
				editor.Control.Dispose()
			End Sub
		End Class

		' *************************************************************
		' **** solidify
		' *************************************************************
		Public Overrides Sub Solidify(ByVal f As Fractal)
			' Initialize on the base runs before GenerateCurves makes any AddCurve call.
			Initialize()
			GenerateCurves()
		End Sub

		' *************************************************************
		' **** generate the curves
		' *************************************************************
		Private Sub GenerateCurves()
			Dim dk As Double

			' *************************************************************
			' **** spacing
			' *************************************************************
			If Curves = 1 Then
				dk = 0
			Else
				dk = (CurveK1 - CurveK0) / (Curves - 1)
			End If

			' *************************************************************
			' **** generate each requested curve
			' *************************************************************
			For k As Integer = 0 To Curves - 1
				Dim k2 As Double = CurveK0 + dk * CDbl(k)

				Dim p0() As PointR
				Dim scale As Single

				' *************************************************************
				' **** shortcut if the curve is an epicycloid
				' *************************************************************
				If k2 = 0 Then
					Dim epi As New Epicycloid(Cusps, Revolutions, Delta)
					' Scaling sets the curve's outer radius to Radius. For example, OuterRadius 4
					' with Radius 1 gives a scale of 0.25.
					scale = Radius / epi.OuterRadius
					' Asks for Points + 1 samples, while AddCurve below is told to use Points of
					' them.
					p0 = epi.GenerateCurve(Points + 1)
				Else
					Dim parallelCurve As New EpicycloidParallel(Cusps, Revolutions, Delta, k2)
					scale = Radius / parallelCurve.OuterRadius
					p0 = parallelCurve.GenerateCurve(Points + 1)
				End If

				' *************************************************************
				' **** simple interleaving: add all points to the same curve
				' *************************************************************
				If PointStep = 1 Then
					Dim index As Integer = 0

					' Blend keeps index 0, so every curve gets the same layer. NewAbove uses k.
					' NewBelow reverses the order: with Curves = 3, k = 0 maps to 2.
					Select Case MergeMode
						Case MergeModes.Blend
						Case MergeModes.NewAbove
							index = k
						Case MergeModes.NewBelow
							index = Curves - k - 1
					End Select

					AddCurve(p0, Points, True, CornerStyles.Round, scale, 0, ComplexConstants.ComplexZero, index, k, -1)
				Else
					GenerateCurves(p0, scale, k)
				End If
			Next
		End Sub

		' *************************************************************
		' **** generate the curves if points/curve > 1
		' *************************************************************
		Private Sub GenerateCurves(ByVal p0() As PointR, ByVal scale As Single, ByVal index As Integer)
			Dim k As Integer
			' Reusable buffer for one subcurve; pindex counts the samples it holds.
			Dim p() As PointR = New PointR(Points - 1) {}
			Dim pointoffset As Integer = 0
			Dim curveoffset As Integer = 0
			Dim pindex As Integer = 0
			Dim cindex As Integer = 0

			' Picks the layer with the same MergeMode mapping as the single-step path, using the
			' curve number passed in as index.
			Select Case MergeMode
				Case MergeModes.Blend
				Case MergeModes.NewAbove
					cindex = index
				Case MergeModes.NewBelow
					cindex = Curves - index - 1
			End Select

			' pointoffset steps by PointStep modulo Points, and each return to 0 closes a
			' subcurve. With g = gcd(Points, PointStep), this gives g subcurves of Points / g
			' samples, and the loop ends exactly at a wrap, so every sample is used. Example:
			' Points = 6, PointStep = 2 takes p0(0), p0(2), p0(4), then p0(1), p0(3), p0(5). With
			' Points = 5, PointStep = 2 there is one curve, in the order 0, 2, 4, 1, 3.
			For k = 0 To Points - 1
				p(pindex) = p0(pointoffset + curveoffset)
				pindex += 1
				pointoffset = (pointoffset + PointStep) Mod Points
				If pointoffset = 0 Then
					AddCurve(p, pindex, True, CornerStyles.Round, scale, 0, ComplexConstants.ComplexZero, cindex, index, -1)
					pindex = 0
					' Shifts the next subcurve by one sample, so the subcurves interleave rather
					' than repeat.
					curveoffset += 1
				End If
			Next
		End Sub

	End Class

End Namespace
