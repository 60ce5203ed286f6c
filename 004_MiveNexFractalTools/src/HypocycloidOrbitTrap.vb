' Builds an orbit trap from one or more hypocycloid curves and stores its settings as one XML
' element. Load and Save read and write each attribute against the same default constants that
' initialise the fields. Solidify calls Initialize and then GenerateCurves, which samples each
' curve and passes its points to AddCurve. When PointStep is 1 a curve is added whole; otherwise
' the overload taking an array splits its samples into stepped sub-curves. Editor returns a leaf
' node that creates the property page for these same fields.
Imports MiveNex.Utilities
Imports MiveNex.Geometry
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities.Fractals
Imports MiveNex.FractalTools.OtmEditors

Namespace MiveNex.FractalTools

	Public Class HypocycloidOrbitTrap

		Inherits CurveOrbitTrap

		''' <summary>
		''' Each default is used in three places (the field initialiser, the Load fallback and the
		''' Save call), so changing one here changes all three together.
		''' </summary>
		Private Const Default_Points As Integer = 200
		Private Const Default_PointStep As Integer = 1
		Private Const Default_Cusps As Integer = 5
		Private Const Default_Revolutions As Integer = 2
		Private Const Default_Delta As Single = 3
		Private Const Default_Radius As Single = 1
		Private Const Default_Curves As Integer = 1
		Private Const Default_CurveK0 As Single = 0
		Private Const Default_CurveK1 As Single = 0
		Private Const Default_MergeMode As CurveTrap.MergeModes = CurveTrap.MergeModes.Blend

		Public Points As Integer = Default_Points
		Public PointStep As Integer = Default_PointStep
		Public Cusps As Integer = Default_Cusps
		Public Revolutions As Integer = Default_Revolutions
		Public Delta As Single = Default_Delta
		Public Radius As Single = Default_Radius
		Public Curves As Integer = Default_Curves
		Public CurveK0 As Single = Default_CurveK0
		Public CurveK1 As Single = Default_CurveK1
		Public MergeMode As CurveTrap.MergeModes = Default_MergeMode

		Public Const ElementName As String = "HypocycloidOrbitTrap"

		Public Sub New()

			MyBase.New("Hypocycloid")
		End Sub

		Public Overrides ReadOnly Property XMLElementName() As String
			Get
				Return ElementName
			End Get
		End Property

		Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
			' The reader must already be on this trap's own element; any other element throws
			' instead of leaving the fields half loaded.
			If xtr.IsElement(ElementName) Then
				LoadCurveAttributes(xtr)
				Points = xtr.LoadAttribute("Points", Default_Points)
				PointStep = xtr.LoadAttribute("PointStep", Default_PointStep)
				Cusps = xtr.LoadAttribute("Cusps", Default_Cusps)
				Revolutions = xtr.LoadAttribute("Revolutions", Default_Revolutions)
				Delta = xtr.LoadAttribute("Delta", Default_Delta)
				Radius = xtr.LoadAttribute("Radius", Default_Radius)
				Curves = xtr.LoadAttribute("Curves", Default_Curves)
				CurveK0 = xtr.LoadAttribute("CurveK0", Default_CurveK0)
				CurveK1 = xtr.LoadAttribute("CurveK1", Default_CurveK1)
				' MergeMode is stored as the enum member name, as Save writes it with ToString,
				' and is parsed back by enum type here.
				MergeMode = CType(xtr.LoadAttribute("MergeMode", GetType(CurveTrap.MergeModes), Default_MergeMode), CurveTrap.MergeModes)
			Else
				Throw New Exception("bad file format")
			End If
		End Sub

		Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
			xtw.WriteStartElement(ElementName)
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
			xtw.SaveAttribute("MergeMode", MergeMode.ToString, Default_MergeMode.ToString)
			xtw.WriteEndElement()
		End Sub

		Public Overrides Function ToString() As String
			Return LongTrapName
		End Function

		Public Overloads Sub Copy(ByVal source As HypocycloidOrbitTrap)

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

		''' <summary>
		''' Only another HypocycloidOrbitTrap can match; the inherited curve settings are checked
		''' first, then every field, with Single values compared exactly.
		''' </summary>
		Public Overloads Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
			If TypeOf target Is HypocycloidOrbitTrap Then
				Dim source As HypocycloidOrbitTrap = CType(target, HypocycloidOrbitTrap)
				If Equals(CType(source, CurveOrbitTrap)) = False Then Return False
				If Points <> source.Points Then Return False
				If PointStep <> source.PointStep Then Return False
				If Cusps <> source.Cusps Then Return False
				If Revolutions <> source.Revolutions Then Return False
				If Delta <> source.Delta Then Return False
				If Radius <> source.Radius Then Return False
				If Curves <> source.Curves Then Return False
				If CurveK0 <> source.CurveK0 Then Return False
				If CurveK1 <> source.CurveK1 Then Return False
				If MergeMode <> source.MergeMode Then Return False
				Return True
			End If
			Return False
		End Function

		''' <summary>
		''' The new instance starts with defaults, and Copy then overwrites the base state and every
		''' field with this trap's values.
		''' </summary>
		Public Overrides Function Clone() As CurveOrbitTrap
			Dim c As HypocycloidOrbitTrap = New HypocycloidOrbitTrap()
			c.Copy(Me)
			Return c
		End Function

		Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
			Return New HypocycloidOrbitTrapEditorNode(Me)
		End Function

		''' <summary>
		''' This is a leaf node: Children returns Nothing, and the label and editor title both come
		''' from LongTrapName.
		''' </summary>
		Friend Class HypocycloidOrbitTrapEditorNode
			Implements IPropertiesEditorNode
			Private m_Trap As HypocycloidOrbitTrap

			Public Sub New(ByVal trap As HypocycloidOrbitTrap)

				m_Trap = trap
			End Sub

			Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
				Return Nothing
			End Function

			Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
				Return New HypocycloidOrbitTrapEditor(Label, m_Trap)
			End Function

			Private Function Label() As String Implements IPropertiesEditorNode.Label
				Return m_Trap.LongTrapName
			End Function

			Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
				Return False
			End Function

			Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
				Return "proppage\otmhyp.htm"
			End Function

			Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
				' The node disposes the editor's control itself when the editor is released.
				editor.Control.Dispose()
			End Sub
		End Class

		Public Overrides Sub Solidify(ByVal f As Fractal)

			' Initialize runs before any curve is added through AddCurve.
			Initialize()
			GenerateCurves()
		End Sub

		Private Sub GenerateCurves()

			Dim deltaK As Double
			' With one curve the step stays 0, which avoids dividing by zero; otherwise K is
			' spread evenly from CurveK0 to CurveK1, e.g. 3 curves from 0 to 1 give K = 0, 0.5, 1.
			If Curves = 1 Then
				deltaK = 0
			Else
				deltaK = (CurveK1 - CurveK0) / (Curves - 1)
			End If

			Dim c As Integer
			For c = 0 To Curves - 1
				Dim curveK As Double = CurveK0 + deltaK * c
				Dim curvePoints() As PointR
				Dim scale As Single
				' A K of exactly 0 uses the plain hypocycloid; any other K uses the parallel curve
				' at that K. In both cases scale maps the curve's OuterRadius onto Radius.
				If curveK = 0 Then
					Dim curve As Hypocycloid = New Hypocycloid(Cusps, Revolutions, Delta)
					scale = CSng(Radius / curve.OuterRadius)
					' Points + 1 samples are generated, but only the first Points are passed on as
					' the curve.
					curvePoints = curve.GenerateCurve(Points + 1)
				Else
					Dim parallelCurve As HypocycloidParallel = New HypocycloidParallel(Cusps, Revolutions, Delta, curveK)
					scale = CSng(Radius / parallelCurve.OuterRadius)
					curvePoints = parallelCurve.GenerateCurve(Points + 1)
				End If
				If PointStep = 1 Then
					Dim index As Integer = 0
					' Blend puts every curve at merge index 0, NewAbove uses the loop order and
					' NewBelow reverses it, e.g. 3 curves give 2, 1, 0.
					Select Case MergeMode
						Case CurveTrap.MergeModes.Blend
						Case CurveTrap.MergeModes.NewAbove
							index = c
						Case CurveTrap.MergeModes.NewBelow
							index = Curves - c - 1
					End Select
					AddCurve(curvePoints, Points, True, CurveTrap.CornerStyles.Round, scale, 0, ComplexConstants.ComplexZero, index, c, -1)
				Else
					GenerateCurves(curvePoints, scale, c)
				End If
			Next
		End Sub

		''' <summary>
		''' Walks the samples in strides of PointStep modulo Points and emits a sub-curve each time
		''' the offset wraps back to 0, shifting the start by one. With Points = 6 and PointStep =
		''' 2, this emits samples 0, 2, 4 and then 1, 3, 5. With Points = 5 and PointStep = 2, it
		''' emits a single curve 0, 2, 4, 1, 3.
		''' </summary>
		Private Sub GenerateCurves(ByVal p0() As PointR, ByVal scale As Single, ByVal index As Integer)

			Dim n As Integer
			Dim off As Integer
			Dim offStep As Integer
			Dim pointsFilled As Integer
			' A sub-curve never holds more than Points samples, and the buffer is refilled from
			' index 0 after each emit.
			Dim p1(Points - 1) As PointR
			off = 0
			offStep = 0
			n = 0
			pointsFilled = 0
			Dim mergeIndex As Integer = 0
			Select Case MergeMode
				Case CurveTrap.MergeModes.Blend
				Case CurveTrap.MergeModes.NewAbove
					mergeIndex = index
				Case CurveTrap.MergeModes.NewBelow
					mergeIndex = Curves - index - 1
			End Select

			Dim i As Integer
			For i = 0 To Points - 1
				' off + offStep stays below Points, because the offset wraps after Points /
				' gcd(Points, PointStep) steps, so offStep stays below that gcd.
				p1(n) = p0(off + offStep)
				n = n + 1
				off = (off + PointStep) Mod Points
				If off = 0 Then
					AddCurve(p1, n, True, CurveTrap.CornerStyles.Round, scale, 0, ComplexConstants.ComplexZero, mergeIndex, index, -1)
					n = 0
					offStep = offStep + 1
				End If
			Next
		End Sub

	End Class

End Namespace
