' Holds the state and shared defaults of a single fractal, plus the lookup lists and helpers that
' go with it. Each instance gets an increasing ID from Initialize and keeps a list of property
' editors, which AddPropertiesEditor fills. Release empties that list again and drops the orbit,
' trap, root and image data. The instance reports changes through events rather than calling other
' code itself. The shared functions supply fixed descriptor lists for choices such as processing
' mode, magnitude expression, reference points, solid guessing and oversampling. DistanceMetric
' turns a complex value into a scalar under a chosen metric and power.
Imports System.Security.Permissions
Imports MiveNex.Utilities
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.LSystemTools

Namespace MiveNex.FractalTools

<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:="002400000480000094000000060200000024000052534131000400000100010055CAFD11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")> _
Partial Public Class Fractal

    ''' <summary>
    ''' DegreeToRadian is pi / 180, so 90 degrees times it gives pi / 2.
    ''' </summary>
    Private Const DegreeToRadian As Double = 0.017453292519943295
    Private Const DefaultViewportSize As Double = 4.0
    Private Const DefaultImageWidth As Integer = 600
    Private Const DefaultImageHeight As Integer = 450
    Private Const DefaultMagnification As Double = 1.0
    ''' <summary>
    ''' Equals DefaultViewportSize / DefaultImageHeight, that is 4.0 / 450. The 600-pixel default
    ''' width therefore spans 600 * 0.00888… ≈ 5.333 units.
    ''' </summary>
    Private Const DefaultPixelSize As Double = 0.008888888888888889

    Private Const Default_Type As FractalType = FractalType.Classic
    ''' <summary>
    ''' Structure- or class-typed defaults can't be Const in Visual Basic, so they are Shared fields
    ''' filled once by the shared constructor.
    ''' </summary>
    Private Shared Default_ViewCenter As PointR
    Private Const Default_ViewAngle As Double = 0.0
    Private Shared Default_PixelSize As Double
    Private Shared Default_Pixels As PointI
    ''' <summary>
    ''' Classic processing defaults to activating controllers while orbit-trap processing is off.
    ''' The orbit-trap dwell limits all start at 1.
    ''' </summary>
    Private Const Default_ClassicProcessing As ProcessingMode = ProcessingMode.ActivateControllers
    Private Const Default_OrbitTrapProcessing As ProcessingMode = ProcessingMode.None
    Private Const Default_ClassicMinDwell As Short = 1
    Private Const Default_ClassicMaxDwell As Short = 100
    Private Const Default_OrbitTrapMinDwell As Short = 1
    Private Const Default_OrbitTrapMaxDwell As Short = 1
    Private Const Default_OrbitTrapModDwell As Short = 1
    Public Const Default_MagnitudeBailout As Double = 256.0
    Public Const Default_MagnitudeEpsilon As Double = 0.00001
    Private Const Default_MagnitudeValueExpression As MagnitudeValueExpressionMap = MagnitudeValueExpressionMap.X2addY2
    ''' <summary>
    ''' The text spells out the same x² + y² sum as Default_MagnitudeValueExpression.
    ''' </summary>
    Private Const Default_MagnitudeInstructions As String = "magnitude = z.x^2 + z.y^2"
    Private Const Default_MagnitudeReferencePoint As MagnitudeReferencePointMap = MagnitudeReferencePointMap.Origin
    Private Const Default_AngleReferencePoint As AngleReferencePointMap = AngleReferencePointMap.Origin
    Private Const Default_ApplyCosSmoothingToMagnitude As Boolean = False
    Private Const Default_SmoothOrbitAngle As Boolean = False
    Private Const Default_MinCount As Short = 1
    Private Const Default_MaxCount As Short = 1
    Private Const Default_OrbitBufferSize As Short = 8
    Private Const Default_RootDetectionActive As Boolean = False
    Private Const Default_RootDetectionEpsilon As Single = 0.1F
    Private Const Default_RootDetectionThreshold As Single = 0.001F
    Private Const Default_RootDetectionMaxRoots As Integer = 1024
    Private Const Default_CycleDetectionActive As Boolean = True
    Private Const Default_CycleFactor As Single = 0.5F
    Private Const Default_CycleMax As Short = 16
    Private Const Default_SolidGuessing As SolidGuessingMode = SolidGuessingMode.Box4x4
    Private Const Default_AverageGuessedSamples As Boolean = True
    Private Const Default_OverSampling As OverSamplingMode = OverSamplingMode.None
    Private Const Default_AntiAliasingMethod As AntiAliasingFilter.MethodType = AntiAliasingFilter.MethodType.Average4
    Private Const Default_FilterImage As Boolean = False
    Private Const Default_FilterWeight As ImageGaussianFilter.WeightType = ImageGaussianFilter.WeightType.Weight5x5
    Private Const Default_FilterPower As Single = 1.0F
    Private Const Default_BackgroundVisible As Boolean = False
    Private Const Default_BackColor As String = "000000FF"
    Private Const Default_EmbossImage As Boolean = False
    Private Const Default_EmbossMonochrome As Boolean = False
    Private Const Default_EmbossGrayscale As ImageRGB.GrayscaleMethod = ImageRGB.GrayscaleMethod.Luminance
    Private Const Default_EmbossDirection As ImageEmbossingFilter.DirectionType = ImageEmbossingFilter.DirectionType.Southwest
    Private Const Default_EmbossWeight As ImageEmbossingFilter.WeightType = ImageEmbossingFilter.WeightType.Normal
    Private Const Default_EmbossPower As Single = 1.0F
    Private Const Default_EmbossColor As String = "808080"
    Private Const Default_BorderWidth As Integer = 3
    Private Const Default_BorderColor As String = "FFFFFF"
    Private Const Default_StripBorder As Boolean = False
    Private Const Default_FractalNotes As String = ""

    Public Const ElementName As String = "Fractal"

    ''' <summary>
    ''' Shared by all instances and starts at 0, so the first Initialize call hands out ID 1. IDs
    ''' only grow and are never reused within a process.
    ''' </summary>
    Private Shared NextFractalId As Integer
    ''' <summary>
    ''' Created once in the shared constructor and reused by every instance instead of being made
    ''' per drawing.
    ''' </summary>
    Private Shared wm_BlackBrush As System.Drawing.SolidBrush
    Private Shared wm_WhiteBrush As System.Drawing.SolidBrush

    ''' <summary>
    ''' The default view is centred on the origin, DefaultViewportSize units high over the default
    ''' image size.
    ''' </summary>
    Shared Sub New()
        ' Runs once, before the first use of the type, so the Shared defaults above are set before
        ' any instance reads them.
        Default_ViewCenter = New PointR(0.0, 0.0)
        Default_PixelSize = DefaultPixelSize
        Default_Pixels = New PointI(DefaultImageWidth, DefaultImageHeight)
        wm_BlackBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        wm_WhiteBrush = New System.Drawing.SolidBrush(System.Drawing.Color.White)
    End Sub

    Public FractalId As Integer
    Public Path As String
    Public Controller As ITaskController
    Public IsValid As Boolean
    Public IsFractalChanged As Boolean
    Public IsMarked As Boolean
    Public PartialFractalMagnification As Double
    Public Orbit As OrbitPointInfo()
    Public Trapped As SamplePoint()
    Public TrappedIndex As Integer
    Friend Roots As RootInfo()
    Friend RootsFound As Integer
    Friend RootCount As Integer
    Friend CurrentPixel As ComplexNumber
    Friend CurrentSample As SamplePoint
    Friend CurrentOrbitalSample As OrbitalSample
    Friend PointsProcessed As Integer
    Friend MinDwell As Short
    Friend MaxDwell As Short
    Friend OTMinDwell As Short
    Friend OTMaxDwell As Short
    Friend OTModDwell As Short
    Friend ComputeOrbitTrapImageOnTheFly As Boolean
    Friend PowerFactor As Double
    Friend LimitFactor As Double
    Friend ScaleFactor As Double
    Friend SamplePointSize As Double
    Friend Samples As PointI
    Friend Sample As SamplePoint(,)
    Friend OrbitalSample As OrbitalSample(,)
    Friend OrbitalSymmetryIndexMax As Short

    Private m_Editors As IPropertiesEditorNode()
    Private m_SampledImage As ImageRGB(,)
    Private m_FractalImage As System.Drawing.Image
    Private m_OrbitTransformationRequired As Boolean
    Private m_TriangleMetricRequired As Boolean
    Private m_ProgramErrorCount As Integer

    ''' <summary>
    ''' Each call takes a new ID, so calling it twice on one instance changes that instance's
    ''' FractalId.
    ''' </summary>
    Private Sub Initialize(ByVal fractalPath As String)
        Me.Path = fractalPath

        'Assign ID
        NextFractalId = NextFractalId + 1
        Me.FractalId = NextFractalId
    End Sub

    ''' <summary>
    ''' Tears down the instance's editors and large buffers. Each editor's control is disposed
    ''' before the list is cleared so no control is left undisposed once its editor is dropped.
    ''' </summary>
    Public Sub Release()
        ' An empty editor list skips the loop and the clear, but the data below is still released.
        If Me.m_PropertyEditors.Count > 0 Then
            For I As Integer = 0 To Me.m_PropertyEditors.Count - 1
                ' The cast throws if an item in the list isn't an IPropertiesEditor.
                Dim editor As IPropertiesEditor = CType(Me.m_PropertyEditors.Item(I), IPropertiesEditor)
                editor.Control.Dispose()
            Next
            Me.m_PropertyEditors.Clear()
        End If

        Me.ClearSampleData()
        ' Only references are dropped here. The image, orbit, trap and root arrays become
        ' collectable once nothing else holds them.
        Me.m_FractalImage = Nothing
        Me.Orbit = Nothing
        Me.Trapped = Nothing
        Me.Roots = Nothing
    End Sub

    ''' <summary>
    ''' The index is the value AddPropertiesEditor returned. An index outside the list makes the
    ''' list's Item accessor throw.
    ''' </summary>
    Public Function GetPropertiesEditor(ByVal index As Integer) As IPropertiesEditor
        Return CType(Me.m_PropertyEditors.Item(index), IPropertiesEditor)
    End Function

    ''' <summary>
    ''' Returns the position the new editor takes, namely the count before adding. On an empty list
    ''' the first editor gets 0 and the next gets 1.
    ''' </summary>
    Public Function AddPropertiesEditor(ByVal editor As IPropertiesEditor) As Integer
        Dim e As Integer = Me.m_PropertyEditors.Count
        Me.m_PropertyEditors.Add(editor)
        Return e
    End Function


    ''' <summary>
    ''' Writes each bundled example file only if it is missing, so repeated calls leave the user's
    ''' copies as they are.
    ''' </summary>
    Public Shared Sub SetupDataFiles()
        CreateDataFile("Examples.ifs")
        CreateDataFile("Examples2.ifs")
        CreateDataFile("Examples.l")
        CreateDataFile("Examples.sa")
        CreateDataFile("Examples.fz")
        CreateDataFile("Examples.wp")
        ProductInfo.AddString("Benoit B. Mandelbrot")
    End Sub

    ''' <summary>
    ''' Reads the embedded resource with the same name as the file and writes it to the path
    ''' ProductInfo.MyFile resolves.
    ''' </summary>
    Private Shared Sub CreateDataFile(ByVal name As String)

        Dim filename As String = ProductInfo.MyFile(name)
        'Let's not over-write our existing example files.
        If Not CommonTools.FileExists(filename) Then
            CommonTools.CreateFile(filename, Resource.GetResourceContent(name))
        End If
    End Sub

    Public Event CheckModifiedFlag As CheckModifiedFlagEventHandler
    ''' <summary>
    ''' Raises the event synchronously with empty EventArgs. With no handlers attached nothing
    ''' happens.
    ''' </summary>
    Public Sub CheckModified()
        RaiseEvent CheckModifiedFlag(Me, New System.EventArgs)
    End Sub

    Public Event ResetProperties As ResetPropertiesEventHandler
    ''' <summary>
    ''' Has no effect of its own: the handlers decide what resetting means.
    ''' </summary>
    Public Sub ResetWorkingProperties()
        RaiseEvent ResetProperties(Me, New System.EventArgs)
    End Sub

    Public Event FractalChanged As FractalChangedEventHandler
    ''' <summary>
    ''' Private, so only code inside the class can announce a change.
    ''' </summary>
    Private Sub NotifyFractalChanged()
        RaiseEvent FractalChanged(Me, New System.EventArgs)
    End Sub

    Public Event InfoChanged As InfoChangedEventHandler

    Public Shared Function ProcessingModeDescriptors() As String()
        ' A Static local is built once and the same array is returned on every call. A caller that
        ' changes an element changes it for all later callers.
        Static list As String() = {"<Disabled>", "Generate Data", "Activate Controllers"}
        Return list
    End Function

    Public Shared Function IsValidMagnitudeValueExpression(ByVal i As Integer) As Boolean
        ' Accepts 0 up to and including the value of XmulY. Negative values are rejected.
        If i < 0 OrElse i > MagnitudeValueExpressionMap.XmulY Then Return False
        Return True
    End Function

    Public Shared Function MagnitudeValueExpressionMapDescriptors() As String()
        ' One array shared across calls, like the other Static descriptor lists. The last entry,
        ' "Magnitude Expression", follows the "| x * y |" entry.
        Static list As String() = {"x^2 + y^2", "x^2", "y^2", _
            "Min( x^2, y^2 )", "Max( x^2, y^2 )", "Min( |x|, |y| )", _
            "Max( |x|, |y| )", "( |x| + |y| )^2", "( |x| - |y| )^2", _
            "| |x| + |y| |", "| |x| - |y| |", "| |x^3| + |y^3| |", _
            "| |x^3| - |y^3| |", "| x^2 - y^2 |", "| x * y |", _
            "Magnitude Expression"}
        Return list
    End Function

    ''' <summary>
    ''' First reduces z to a non-negative base value chosen by metricType, then raises it to power.
    ''' For z = 3 + 4i, X2addY2 gives 9 + 16 = 25, and power 0.5 turns that into 5.
    ''' </summary>
    Public Shared Function DistanceMetric(ByVal metricType As DistanceMetricTypes, ByVal power As Double, ByVal z As ComplexNumber) As Double
        Dim x, y, sum As Double
        Dim distance As Double
        ' A metricType not listed in the cases leaves distance at 0 before the power step.
        Select Case metricType
            Case Fractal.DistanceMetricTypes.X2addY2
                distance = z.R * z.R + z.I * z.I
            Case Fractal.DistanceMetricTypes.X2
                distance = z.R * z.R
            Case Fractal.DistanceMetricTypes.Y2
                distance = z.I * z.I
            Case Fractal.DistanceMetricTypes.MinX2Y2
                x = z.R * z.R
                y = z.I * z.I
                distance = If(x < y, x, y)
            Case Fractal.DistanceMetricTypes.MaxX2Y2
                x = z.R * z.R
                y = z.I * z.I
                distance = If(x > y, x, y)
            ' Both parts are made non-negative first. For z = -3 + 2i this gives x = 3 and y = 2,
            ' so the result is 2.
            Case Fractal.DistanceMetricTypes.MinAbsXAbsY
                x = z.R
                y = z.I
                If x < 0 Then x = -x
                If y < 0 Then y = -y
                distance = If(x < y, x, y)
            Case Fractal.DistanceMetricTypes.MaxAbsXAbsY
                x = z.R
                y = z.I
                If x < 0 Then x = -x
                If y < 0 Then y = -y
                distance = If(x > y, x, y)
            Case Fractal.DistanceMetricTypes.AbsXaddAbsY2
                x = z.R
                y = z.I
                If x < 0 Then x = -x
                If y < 0 Then y = -y
                sum = x + y
                distance = sum * sum
            ' Squaring the difference makes the sign irrelevant. For z = 1 - 4i, (1 - 4)² = 9.
            Case Fractal.DistanceMetricTypes.AbsXsubAbsY2
                x = z.R
                y = z.I
                If x < 0 Then x = -x
                If y < 0 Then y = -y
                sum = x - y
                distance = sum * sum
            Case Fractal.DistanceMetricTypes.AbsXaddAbsY
                x = z.R
                y = z.I
                If x < 0 Then x = -x
                If y < 0 Then y = -y
                sum = x + y
                If sum < 0 Then sum = -sum
                distance = sum
            Case Fractal.DistanceMetricTypes.AbsXsubAbsY
                x = z.R
                y = z.I
                If x < 0 Then x = -x
                If y < 0 Then y = -y
                sum = x - y
                If sum < 0 Then sum = -sum
                distance = sum
            Case Fractal.DistanceMetricTypes.AbsX3addAbsY3
                x = z.R
                y = z.I
                If x < 0 Then x = -x
                If y < 0 Then y = -y
                distance = x * x * x + y * y * y
            Case Fractal.DistanceMetricTypes.AbsX3subAbsY3
                x = z.R
                y = z.I
                If x < 0 Then x = -x
                If y < 0 Then y = -y
                ' The difference of cubes can be negative, so it is folded to its absolute value.
                ' For z = 1 + 2i, |1 - 8| = 7.
                sum = x * x * x - y * y * y
                If sum < 0 Then sum = -sum
                distance = sum
            Case Fractal.DistanceMetricTypes.X2subY2
                sum = z.R * z.R - z.I * z.I
                If sum < 0 Then sum = -sum
                distance = sum
            Case Fractal.DistanceMetricTypes.XmulY
                sum = z.R * z.I
                If sum < 0 Then sum = -sum
                distance = sum
        End Select

        ' Select Case on a Double matches only exact values. Powers 1, 2, 3 and 0.5 use direct
        ' arithmetic, and every other power, such as 1.5, falls through to Math.Pow.
        Select Case power
            ' A power of 1 keeps the base value unchanged.
            Case 1
            Case 2
                distance = distance * distance
            Case 3
                distance = distance * distance * distance
            Case 0.5
                distance = Math.Sqrt(distance)
            Case Else
                ' With distance 0 and a negative power, Math.Pow returns positive infinity.
                distance = Math.Pow(distance, power)
        End Select
        Return distance
    End Function

    Public Shared Function IsValidMagnitudeReferencePoint(ByVal i As Integer) As Boolean
        ' The valid range runs from 0 to the value of PreviousAngleCurrentMagnitude inclusive,
        ' matching the four descriptor entries below when the enum starts at 0.
        If i < 0 OrElse i > MagnitudeReferencePointMap.PreviousAngleCurrentMagnitude Then Return False
        Return True
    End Function

    Public Shared Function MagnitudeReferencePointMapDescriptors() As String()
        Static list As String() = {"Origin", "Previous Orbit Point", "Previous Magnitude, Current Angle", "Previous Angle, Current Magnitude"}
        Return list
    End Function

    Public Shared Function IsValidAngleReferencePoint(ByVal i As Integer) As Boolean
        ' Accepts 0 through the value of SecondPreviousOrbitPoint inclusive.
        If i < 0 OrElse i > AngleReferencePointMap.SecondPreviousOrbitPoint Then Return False
        Return True
    End Function

    Public Shared Function AngleReferencePointMapDescriptors() As String()
        Static list As String() = {"Origin", "Previous Orbit Point", "Second Previous Orbit Point"}
        Return list
    End Function

    Public Shared Function SolidGuessingModeDescriptors() As SolidGuessingModeDescriptor()
        ' The number in each descriptor matches the box side in its label: 1 for none, then 2, 4
        ' and 8. Default_SolidGuessing picks the 4x4 box.
        Static list As SolidGuessingModeDescriptor() = {New SolidGuessingModeDescriptor("<None>", 1), _
            New SolidGuessingModeDescriptor("2x2 Box", 2), New SolidGuessingModeDescriptor("4x4 Box", 4), _
            New SolidGuessingModeDescriptor("8x8 Box", 8)}
        Return list
    End Function

    Public Shared Function OverSamplingModeDescriptors() As OverSamplingModeDescriptor()
        ' The number in each descriptor is the per-side factor in its label, so "3x3 Oversampling"
        ' carries 3. Default_OverSampling picks none.
        Static list As OverSamplingModeDescriptor() = {New OverSamplingModeDescriptor("<None>", 1), _
            New OverSamplingModeDescriptor("2x2 Oversampling", 2), New OverSamplingModeDescriptor("3x3 Oversampling", 3), _
            New OverSamplingModeDescriptor("4x4 Oversampling", 4)}
        Return list
    End Function

End Class

End Namespace
