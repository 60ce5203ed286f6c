Imports System.Drawing
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports MiveNex.FractalTools
Imports Xunit

''' <summary>
''' Renders through Fractal.GenerateFractalImage as the program does, on small images, in a Home
''' folder holding the example data files; the user is unregistered.
''' </summary>
<Collection("FractalTools")>
Public Class RenderTests

  ''' <summary>Cancel Display: the task stops at its first progress report.</summary>
  Private Class CancelledTask
    Inherits Task
    Implements ITaskController
    Public Overloads Sub Update(ByVal percentDone As Double) Implements ITaskController.Update
      Throw New TaskCancelledException("cancelled")
    End Sub
  End Class

  Private Shared Function NewFractal(ByVal type As Fractal.FractalType, ByVal x As Integer, ByVal y As Integer) As Fractal
    ProductInfo.ResetProductHome(TestHome.Folder)
    Fractal.SetupDataFiles()
    ComplexExpr.ComplexExprMacros.BuiltInMacros()
    Dim f As New Fractal
    f.Type = type
    f.Resize(New PointI(x, y))
    Return f
  End Function

  Private Shared Function Render(ByVal f As Fractal) As Bitmap
    f.GenerateFractalImage(New Task, Nothing, False)
    Assert.True(f.IsValid, DebugOutput.Text())
    Return CType(f.FractalImage(), Bitmap)
  End Function

  Private Shared Function Marked(ByVal b As Bitmap, ByVal back As Color, ByVal x0 As Integer, ByVal x1 As Integer, ByVal y0 As Integer, ByVal y1 As Integer) As Boolean
    For y As Integer = y0 To y1
      For x As Integer = x0 To x1
        If b.GetPixel(x, y) <> back Then Return True
      Next
    Next
    Return False
  End Function

  <Fact>
  Public Sub ZoomInCentresOnTheClickedPointAndHomeResets()
    Dim f As Fractal = NewFractal(Fractal.FractalType.Classic, 100, 80)
    f.ViewAngle = 0.3
    Dim p As PointR = f.ImagePointToFractalPoint(70, 20)
    Dim size As Double = f.PixelSize
    f.ZoomIn(New PointI(70, 20), 0, 0.5)
    Assert.Equal(p.X, f.ViewCenter.X, 9)
    Assert.Equal(p.Y, f.ViewCenter.Y, 9)
    Assert.Equal(size / 2, f.PixelSize, 12)
    f.ZoomOut(New PointI(50, 40), 0, 0.5)
    Assert.Equal(size, f.PixelSize, 12)
    f.ZoomReset()
    Assert.Equal(0.0, f.ViewCenter.X)
    Assert.Equal(0.0, f.ViewAngle)
    Assert.Equal(1.0, f.Magnification, 9)
  End Sub

  Private Shared Function LSystemImage(ByVal rotation As LSystemProperties.RotationType) As Bitmap
    Dim f As Fractal = NewFractal(Fractal.FractalType.LSystem, 100, 80)
    f.BackColor = ImageRGB.FromHexString("808080FF")
    f.LSystem = New LSystemTools.LSystem("Koch", "Angle 6" & vbCrLf & "Axiom F" & vbCrLf & "F=F+F--F+F")
    f.LSystemProperties.Rotation = rotation
    Dim b As Bitmap = Render(f)
    Assert.True(f.IsMarked)
    Return b
  End Function

  <Fact>
  Public Sub LSystemDrawsItsStrokesUnderTheWatermark()
    ' A Koch curve at order 2 is a bumped stroke across the middle, upright when turned by a
    ' quarter. The watermark crosses the middle, so only the ends are looked at.
    Dim flat As Bitmap = LSystemImage(LSystemProperties.RotationType.Angle0)
    Dim upright As Bitmap = LSystemImage(LSystemProperties.RotationType.Angle90)
    Dim back As Color = Color.FromArgb(128, 128, 128)
    Assert.True(Marked(flat, back, 10, 14, 20, 58))
    Assert.False(Marked(upright, back, 10, 14, 20, 58))
    Assert.True(Marked(upright, back, 30, 70, 10, 14))
    Assert.False(Marked(flat, back, 30, 70, 10, 14))
  End Sub

  ''' <summary>
  ''' 100 x 80 pixels of 0.05 with the origin at pixel (26, 26), away from the watermark.
  ''' </summary>
  Private Shared Function OffCentre(ByVal type As Fractal.FractalType) As Fractal
    Dim f As Fractal = NewFractal(type, 100, 80)
    f.ViewCenter = New PointR(1.2, -0.7)
    f.BackColor = ImageRGB.FromHexString("808080FF")
    Return f
  End Function

  <Theory>
  <InlineData("None")> <InlineData("Julia")> <InlineData("SolidGuessingOff")> <InlineData("SolidGuessing8x8")>
  <InlineData("RootDetection")> <InlineData("NoCycleDetection")> <InlineData("MagnitudeExpression")> <InlineData("PreviousPointReference")>
  Public Sub ClassicColoursTheSetApartFromTheEscapingPoints(ByVal fractalOption As String)
    ' Mandelbrot: the main cardioid holds 0, -0.25 and -0.1+0.2i; the Julia set of c = 0 is the
    ' unit disc. -0.9-0.9i escapes from both.
    Dim f As Fractal = OffCentre(Fractal.FractalType.Classic)
    Select Case fractalOption
      Case "Julia" : f.FractalEquation.IsJulia = True
      Case "SolidGuessingOff" : f.SolidGuessing = Fractal.SolidGuessingMode.None
      Case "SolidGuessing8x8" : f.SolidGuessing = Fractal.SolidGuessingMode.Box8x8
      Case "RootDetection" : f.RootDetectionActive = True
      Case "NoCycleDetection" : f.CycleDetectionActive = False
      Case "MagnitudeExpression" : f.MagnitudeValueExpression = Fractal.MagnitudeValueExpressionMap.MagnitudeExpression
      Case "PreviousPointReference"
        f.MagnitudeReferencePoint = Fractal.MagnitudeReferencePointMap.PreviousOrbitPoint
        f.AngleReferencePoint = Fractal.AngleReferencePointMap.SecondPreviousOrbitPoint
    End Select
    Dim b As Bitmap = Render(f)
    Dim inside As Color = b.GetPixel(26, 26)
    Assert.Equal(inside, b.GetPixel(21, 26))
    Assert.Equal(inside, b.GetPixel(24, 22))
    Assert.NotEqual(inside, b.GetPixel(8, 44))
  End Sub

  <Theory>
  <InlineData(AlternateValueInfo.AlternateMap.Instructions)>
  <InlineData(AlternateValueInfo.AlternateMap.TransformedValueMinimum)>
  Public Sub AlternateValueColoursThePointsItIsMappedTo(ByVal map As AlternateValueInfo.AlternateMap)
    Dim byDwell As Bitmap = Render(OffCentre(Fractal.FractalType.Classic))
    Dim f As Fractal = OffCentre(Fractal.FractalType.Classic)
    f.Alternate1.Mapping = map
    f.Alternate1.TransformationArray(0).Copy(TransformationArray.BuiltInTransformations()(1))
    f.Classic.ControllerArray(0).Instructions.Reset("color:" & vbLf & "  color = Gradient.Color(0, Sample.Alternate1Value)")
    Dim b As Bitmap = Render(f)
    Assert.NotEqual(byDwell.GetPixel(8, 44), b.GetPixel(8, 44))
    ' Unmapped, the value is 0 at every point.
    f.Alternate1.Mapping = AlternateValueInfo.AlternateMap.None
    b = Render(f)
    Assert.Equal(b.GetPixel(8, 44), b.GetPixel(12, 50))
  End Sub

  <Fact>
  Public Sub OrbitalDrawsTheSierpinskiTriangleWithItsHole()
    ' The default orbital equation plays the chaos game on the triangle with corners i and
    ' ±0.866-0.5i: points gather near its corners and never fall in the middle third.
    Dim f As Fractal = OffCentre(Fractal.FractalType.Orbital)
    f.MaxCount = 20
    Dim b As Bitmap = Render(f)
    Dim back As Color = Color.FromArgb(128, 128, 128)
    Assert.True(Marked(b, back, 24, 28, 6, 10))
    Assert.False(Marked(b, back, 23, 29, 23, 29))
  End Sub

  <Fact>
  Public Sub SymmetryCountAboveTheArraySizeKeepsToTheArray()
    Dim f As Fractal = NewFractal(Fractal.FractalType.Orbital, 40, 30)
    f.MaxCount = 20
    f.Orbital.SymmetryTransformation.Instructions.Reset("global:" & vbLf & "  SymmetryTransformationInfo symmetryArray[1]" & vbLf & "transform:" & vbLf & "  symmetryArray[0].z = z" & vbLf & "  symmetryCount = 2")
    Render(f)
  End Sub

  <Theory>
  <InlineData(0)> <InlineData(1)> <InlineData(2)> <InlineData(3)> <InlineData(4)> <InlineData(5)> <InlineData(6)>
  <InlineData(7)> <InlineData(8)> <InlineData(9)> <InlineData(10)> <InlineData(11)> <InlineData(12)> <InlineData(13)>
  <InlineData(14)> <InlineData(15)> <InlineData(16)> <InlineData(17)> <InlineData(18)> <InlineData(19)> <InlineData(20)>
  Public Sub EachTrapKindColoursTheMandelbrotSet(ByVal kind As Integer)
    Dim plain As Bitmap = Render(NewFractal(Fractal.FractalType.Classic, 60, 48))
    Dim f As Fractal = NewFractal(Fractal.FractalType.Classic, 60, 48)
    f.OrbitTrapProcessing = Fractal.ProcessingMode.ActivateControllers
    f.OrbitTrapMaxDwell = 100
    f.OrbitTrap.OrbitTrapArray.Clear()
    f.OrbitTrap.OrbitTrapArray.Add(New OrbitTrapArray.OrbitTrapItem(OrbitTrapArray.TrapDescriptors()(kind).Clone()))
    Dim b As Bitmap = Render(f)
    Dim differ As Boolean = False
    For y As Integer = 0 To 47
      For x As Integer = 0 To 59
        If b.GetPixel(x, y) <> plain.GetPixel(x, y) Then differ = True
      Next
    Next
    Assert.True(differ)
  End Sub

  ''' <summary>
  ''' The generalized mean x/(R+x)-x/(R-x), undone at the end, gives equal values back, both for
  ''' trap values and for blended values.
  ''' </summary>
  <Fact>
  Public Sub GeneralizedMeanOfEqualValuesIsThatValue()
    Dim valueBlend As New OrbitTrapValueBlend
    valueBlend.Blend = OrbitTrapValueBlend.BlendType.GeneralizedMean4
    valueBlend.BlendArgR = 1
    Dim trapped(1) As SamplePoint
    trapped(0).TrapValue = 0.5F
    trapped(1).TrapValue = 0.5F
    Dim i As Integer = valueBlend.Apply(trapped, 2)
    Assert.Equal(0.5, trapped(i).TrapValue, 5)
    Dim values() As ComplexNumber = {New ComplexNumber(1, 0), New ComplexNumber(1, 0)}
    Assert.Equal(1.0, Blend.Apply(Blend.BlendType.GeneralizedMean4, 2, True, values, 2), 12)
  End Sub

  ''' <summary>
  ''' Hermite polynomials: H2(z) = 4z² - 2 and H3(z) = 8z³ - 12z, so at z = 1 they give 2 and -4.
  ''' </summary>
  <Fact>
  Public Sub HermitePolynomialsFollowTheirRecurrence()
    Dim z As New ComplexNumber(1, 0)
    Assert.Equal(2.0, PolynomialFunction.Evaluate(PolynomialFunction.FunctionType.Hermite, False, 2, z, z).R, 9)
    Assert.Equal(-4.0, PolynomialFunction.Evaluate(PolynomialFunction.FunctionType.Hermite, False, 3, z, z).R, 9)
  End Sub

  <Fact>
  Public Sub PointInformationAndOrbitFollowTheEquation()
    Dim m As Fractal = NewFractal(Fractal.FractalType.Classic, 60, 48)
    Render(m)
    m.AddSamplePointInfo(30, 24)
    Assert.Contains("Location in complex plane = (0, 0)", m.Info())
    Assert.Contains("Dwell = " & (m.ClassicMaxDwell + 1), m.Info())
    ' Show Orbit: a one-pixel partial copy traces z -> z^2 + c from 0.
    Dim f As Fractal = m.Clone
    f.Pixels = New PointI(1, 1)
    f.ViewCenter = New PointR(0.3, 0.5)
    f.InitializePartialFractal(m)
    f.GenerateOrbit(New Task)
    Assert.Equal(0.3, f.Orbit(1).Point.R, 12)
    Assert.Equal(0.14, f.Orbit(2).Point.R, 12)
    Assert.Equal(0.8, f.Orbit(2).Point.I, 12)
  End Sub

  <Fact>
  Public Sub CancelledRenderKeepsTheSettingsAndLeavesABlankImage()
    Dim f As Fractal = NewFractal(Fractal.FractalType.Classic, 60, 48)
    f.GenerateFractalImage(New CancelledTask, Nothing, False)
    Assert.False(f.IsValid)
    Assert.Equal(60, f.FractalImage().Width)
    Assert.Equal(Fractal.FractalType.Classic, f.Type)
  End Sub

  <Fact>
  Public Sub PostFiltersKeepThePixelSize()
    ' Oversampled samples are anti-aliased back to the pixel size, then embossed, sharpened and
    ' framed by a wider border.
    Dim plain As Bitmap = Render(NewFractal(Fractal.FractalType.Classic, 60, 48))
    Dim f As Fractal = NewFractal(Fractal.FractalType.Classic, 60, 48)
    f.OverSampling = Fractal.OverSamplingMode.Sample2x2
    f.EmbossImage = True
    f.FilterImage = True
    f.BorderWidth = 6
    Dim b As Bitmap = Render(f)
    Assert.Equal(60, b.Width)
    Assert.Equal(48, b.Height)
    Assert.Equal(b.GetPixel(1, 1), b.GetPixel(5, 30))
    Assert.NotEqual(plain.GetPixel(5, 30), b.GetPixel(5, 30))
  End Sub

  <Fact>
  Public Sub DataInformationHistogramCountsEverySample()
    Dim f As Fractal = NewFractal(Fractal.FractalType.Classic, 60, 48)
    Render(f)
    Dim h As New NormalizationHistogram
    h.Size = New Size(200, 80)
    h.Reset(f.ActiveNormalizers()(0), SampleDataNormalizer.Region.Outside, TransferFunction.TransferFunctionType.Linear, 1.0F, Double.MinValue, Double.MaxValue, False)
    Assert.True(h.MinValue < h.MaxValue)
    Assert.Equal(200, h.Image.Width)
    ' The curve is cumulative: it starts above 0 and reaches every sample at the last column.
    Assert.True(h.PointAtX(0).Y > 0)
    Assert.Equal(1.0, h.PointAtX(199).Y, 9)
    Assert.Equal(Color.FromArgb(128, 128, 128), CType(h.Image, Bitmap).GetPixel(0, 79))
  End Sub

End Class
