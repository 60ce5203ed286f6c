' Models an orbit trap drawn from oscillator curves, with public fields that hold the oscillator
' parameters. Load and Save persist each field as an XML attribute under a fixed element name,
' passing its default. Copy, Equals and Clone cover the base CurveOrbitTrap state plus these
' fields, and Editor supplies a properties node. Solidify calls Initialize and then builds the
' curves. Curves oscillators are generated with their K value spread evenly from CurveK0 to
' CurveK1. Each one is then added either whole or, when PointStep is not 1, split into strided
' sub-curves.
Option Explicit On 
Option Strict On
Option Infer Off
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.MathTools
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Interfaces

Namespace MiveNex.FractalTools
Public Class OscillatorOrbitTrap
    Inherits CurveOrbitTrap

    Private Const Default_Points As Integer = 200
    Private Const Default_PointStep As Integer = 1
    ''' <summary>
    ''' Shared rather than Const because PointF is a structure. Assigning it to a field copies the
    ''' value, so changing an instance's Amplitude never alters the default.
    ''' </summary>
    Private Shared Default_Amplitude As New PointF(Single.Epsilon, Single.Epsilon)
    Private Shared Default_Frequency As New PointF(1.0!, 1.0!)
    Private Const Default_PhaseDiff As Single = 0.0!
    Private Const Default_Curves As Integer = 1
    Private Const Default_CurveK0 As Single = 0.0!
    Private Const Default_CurveK1 As Single = 0.0!
    Private Const Default_MergeMode As MergeModes = MergeModes.Blend

    Public Points As Integer = Default_Points
    Public PointStep As Integer = Default_PointStep
    Public Amplitude As PointF = Default_Amplitude
    Public Frequency As PointF = Default_Frequency
    Public PhaseDiff As Single = Default_PhaseDiff
    Public Curves As Integer = Default_Curves
    Public CurveK0 As Single = Default_CurveK0
    Public CurveK1 As Single = Default_CurveK1
    Public MergeMode As MergeModes = Default_MergeMode
    ''' <summary>
    ''' The same name is checked by Load and written by Save, so the two stay matched.
    ''' </summary>
    Public Const ElementName As String = "OscillatorOrbitTrap"

    Public Sub New()
        MyBase.New("Oscillator")
    End Sub

    Public Overrides ReadOnly Property XMLElementName() As String
        Get
            Return ElementName
        End Get
    End Property

    ''' <summary>
    ''' Throws if the reader is not on this element. Any attribute that is absent falls back to its
    ''' default.
    ''' </summary>
    Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            Me.LoadCurveAttributes(xtr)

            Me.Points = xtr.LoadAttribute("Points", Default_Points)
            Me.PointStep = xtr.LoadAttribute("PointStep", Default_PointStep)
            ' Amplitude and Frequency are fields, so their X and Y members can be set directly on
            ' the structure.
            Amplitude.X = xtr.LoadAttribute("Amplitude.X", Default_Amplitude.X)
            Amplitude.Y = xtr.LoadAttribute("Amplitude.Y", Default_Amplitude.Y)
            Frequency.X = xtr.LoadAttribute("Frequency.X", Default_Frequency.X)
            Frequency.Y = xtr.LoadAttribute("Frequency.Y", Default_Frequency.Y)
            Me.PhaseDiff = xtr.LoadAttribute("PhaseDiff", Default_PhaseDiff)
            Me.Curves = xtr.LoadAttribute("Curves", Default_Curves)
            Me.CurveK0 = xtr.LoadAttribute("CurveK0", Default_CurveK0)
            Me.CurveK1 = xtr.LoadAttribute("CurveK1", Default_CurveK1)
            ' The enum is read through the type-based overload and cast. Save writes it as the
            ' enum member name.
            Me.MergeMode = CType(xtr.LoadAttribute("MergeMode", GetType(MergeModes), CObj(Default_MergeMode)), MergeModes)
        Else
            Throw New System.Exception("bad file format")
        End If
    End Sub
    Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        Me.SaveCurveAttributes(xtw)
        xtw.SaveAttribute("Points", Me.Points, Default_Points)
        xtw.SaveAttribute("PointStep", Me.PointStep, Default_PointStep)
        xtw.SaveAttribute("Amplitude.X", Me.Amplitude.X, Default_Amplitude.X)
        xtw.SaveAttribute("Amplitude.Y", Me.Amplitude.Y, Default_Amplitude.Y)
        xtw.SaveAttribute("Frequency.X", Me.Frequency.X, Default_Frequency.X)
        xtw.SaveAttribute("Frequency.Y", Me.Frequency.Y, Default_Frequency.Y)
        xtw.SaveAttribute("PhaseDiff", Me.PhaseDiff, Default_PhaseDiff)
        xtw.SaveAttribute("Curves", Me.Curves, Default_Curves)
        xtw.SaveAttribute("CurveK0", Me.CurveK0, Default_CurveK0)
        xtw.SaveAttribute("CurveK1", Me.CurveK1, Default_CurveK1)
        xtw.SaveAttribute("MergeMode", CType(Me.MergeMode, System.Enum).ToString, CType(Default_MergeMode, System.Enum).ToString)
        xtw.WriteEndElement()
    End Sub

    Public Overrides Function ToString() As String
        Return Me.LongTrapName
    End Function
    ''' <summary>
    ''' Base state is copied first, then each field. The PointF members are copied by value.
    ''' </summary>
    Public Sub Copy(ByVal source As OscillatorOrbitTrap)
        MyBase.Copy(CType(source, CurveOrbitTrap))

        Me.Points = source.Points
        Me.PointStep = source.PointStep
        Me.Amplitude = source.Amplitude
        Me.Frequency = source.Frequency
        Me.PhaseDiff = source.PhaseDiff
        Me.Curves = source.Curves
        Me.CurveK0 = source.CurveK0
        Me.CurveK1 = source.CurveK1
        Me.MergeMode = source.MergeMode
    End Sub
    ''' <summary>
    ''' Any target that is not an OscillatorOrbitTrap gives False. PhaseDiff is compared with
    ''' Single.Equals, which, unlike &lt;&gt;, treats two NaN values as equal.
    ''' </summary>
    Public Overrides Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean

        If TypeOf target Is OscillatorOrbitTrap Then
            Dim m As OscillatorOrbitTrap = CType(target, OscillatorOrbitTrap)

            If Not MyBase.Equals(CType(m, CurveOrbitTrap)) OrElse _
                Me.Points <> m.Points OrElse _
                Me.PointStep <> m.PointStep OrElse _
                Not Me.Amplitude.Equals(m.Amplitude) OrElse _
                Not Me.Frequency.Equals(m.Frequency) OrElse _
                Not Me.PhaseDiff.Equals(m.PhaseDiff) OrElse _
                Me.Curves <> m.Curves OrElse _
                Me.CurveK0 <> m.CurveK0 OrElse _
                Me.CurveK1 <> m.CurveK1 OrElse _
                Me.MergeMode <> m.MergeMode Then

                Return False
            End If

            Return True
        Else
            Return False
        End If

    End Function
    Public Overrides Overloads Function Clone() As CurveOrbitTrap
        Dim target As New OscillatorOrbitTrap
        target.Copy(Me)
        Return target
    End Function

    ''' <summary>
    ''' The Fractal argument is not used; the node wraps this trap.
    ''' </summary>
    Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
        Return New OscillatorOrbitTrapEditorNode(Me)
    End Function
    ''' <summary>
    ''' A leaf node with no children that builds an OscillatorOrbitTrapEditor on this trap.
    ''' Releasing the editor disposes its control.
    ''' </summary>
    Friend Class OscillatorOrbitTrapEditorNode
        Implements IPropertiesEditorNode

        Private m_Trap As OscillatorOrbitTrap
        Public Sub New(ByVal trap As OscillatorOrbitTrap)
            m_Trap = trap
        End Sub

        Private Function ChildrenIPropertiesEditorNode() As MiveNex.Utilities.IPropertiesEditorNode() Implements MiveNex.Utilities.IPropertiesEditorNode.Children
            Return Nothing
        End Function

        Private Function CreateEditorIPropertiesEditorNode(ByVal container As MiveNex.Utilities.IPropertiesEditorContainer) As MiveNex.Utilities.IPropertiesEditor Implements MiveNex.Utilities.IPropertiesEditorNode.CreateEditor
            Return New OscillatorOrbitTrapEditor(Me.LabelIPropertiesEditorNode(), Me.m_Trap)
        End Function

        Private Function LabelIPropertiesEditorNode() As String Implements MiveNex.Utilities.IPropertiesEditorNode.Label
            Return Me.m_Trap.LongTrapName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements MiveNex.Utilities.IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function
        Public Function HelpPath() As String Implements MiveNex.Utilities.IPropertiesEditorNode.HelpPath
            Return "proppage\otmosc.htm"
        End Function
        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements MiveNex.Utilities.IPropertiesEditorNode.ReleaseEditor
            editor.Control.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Initialize runs before the curves are added, and GenerateCurves relies on that order.
    ''' </summary>
    Public Overrides Sub Solidify(ByVal f As Fractal)
        Me.Initialize()

        Me.GenerateCurves()
    End Sub
    ''' <summary>
    ''' Example: Curves=3, K0=0, K1=1 gives deltaK=0.5 and K values 0, 0.5 and 1. K=0 uses the plain
    ''' Oscillator, the others OscillatorParallel. With Curves=1 only K0 is used, and with
    ''' Curves&lt;=0 the loop does not run.
    ''' </summary>
    Private Sub GenerateCurves()
        Dim deltaK As Double
        If Me.Curves = 1 Then
            deltaK = 0.0
        Else
            deltaK = (Me.CurveK1 - Me.CurveK0) / (Me.Curves - 1)
        End If

        Dim i As Integer
        For i = 0 To Me.Curves - 1
            Dim curveK As Double
            Dim osc As Oscillator
            Dim parallelCurve As OscillatorParallel
            Dim p0 As PointR()

            curveK = Me.CurveK0 + deltaK * i
            If curveK = 0 Then
                osc = New Oscillator(CType(Me.Amplitude.X, Double), CType(Me.Amplitude.Y, Double), CType(Me.Frequency.X, Double), CType(Me.Frequency.Y, Double), CType(Me.PhaseDiff, Double))
                ' Points+1 samples are generated, but only Points of them are handed on.
                p0 = osc.GenerateCurve(Me.Points + 1)
            Else
                parallelCurve = New OscillatorParallel(CType(Me.Amplitude.X, Double), CType(Me.Amplitude.Y, Double), CType(Me.Frequency.X, Double), CType(Me.Frequency.Y, Double), CType(Me.PhaseDiff, Double), curveK)
                p0 = parallelCurve.GenerateCurve(Me.Points + 1)
            End If

            If Me.PointStep = 1 Then
                Dim scaleindex As Integer = 0

                ' Picks the merge index for each curve: Blend gives 0, NewAbove gives i, and
                ' NewBelow counts down. With Curves=3, curve 0 gets index 2 under NewBelow.
                Select Case Me.MergeMode
                    Case MergeModes.Blend
                    Case MergeModes.NewAbove
                        scaleindex = i
                    Case MergeModes.NewBelow
                        scaleindex = Me.Curves - i - 1
                End Select

                Me.AddCurve(p0, Me.Points, True, CornerStyles.Round, 1.0, 0.0, ComplexConstants.ComplexZero, scaleindex, i, -1)
            Else
                Me.GenerateCurves(p0, 1.0!, i)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Walks the curve in steps of PointStep modulo Points, and emits a sub-curve each time the
    ''' walk returns to 0. Example: Points=6, PointStep=2 gives indexes 0,2,4, then 1,3,5 as two
    ''' curves. Points=5, PointStep=2 gives a single curve of 0,2,4,1,3. The index i4+i1 stays at
    ''' most Points-1.
    ''' </summary>
    Private Sub GenerateCurves(ByVal p0 As PointR(), ByVal scale As Single, ByVal index As Integer)

        Dim i, i2, mergeindex, i1, i4 As Integer
        Dim oscpts(0 To Me.Points - 1) As PointR
        i4 = 0 : i1 = 0 : i2 = 0 : mergeindex = 0

        ' Uses the same merge-index rule as the unsplit path. Every sub-curve of one oscillator
        ' shares its index.
        Select Case Me.MergeMode
            Case MergeModes.Blend
            Case MergeModes.NewAbove
                mergeindex = index
            Case MergeModes.NewBelow
                mergeindex = Me.Curves - index - 1
        End Select

        For i = 0 To Me.Points - 1
            oscpts(i2) = p0(i4 + i1)
            i2 += 1
            i4 = (i4 + Me.PointStep) Mod Me.Points
            ' Reaching 0 again means one cycle of the stride is done. The buffer is emitted and
            ' refilled from the start, shifted by one sample.
            If i4 = 0 Then
                Me.AddCurve(oscpts, i2, True, CornerStyles.Round, CType(scale, Double), 0.0, ComplexConstants.ComplexZero, mergeindex, index, -1)
                i2 = 0
                i1 += 1
            End If
        Next i
    End Sub

End Class
End Namespace
