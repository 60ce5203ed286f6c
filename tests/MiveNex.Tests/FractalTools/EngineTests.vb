Imports System.Text
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.FractalTools
Imports Xunit

''' <summary>
''' The geometry the traps and transformations rest on.
''' </summary>
Public Class EngineTests

  <Theory>
  <InlineData(4, 5)>
  <InlineData(7, 3)>
  Public Sub HyperbolicTilingFoldsTheDiscIntoTheCentralPolygon(ByVal p As Integer, ByVal q As Integer)
    ' {4,5} and {7,3} both satisfy 1/p + 1/q < 1/2 (0.45 and about 0.476), the condition for a
    ' regular tiling of the hyperbolic disc.
    Dim h As New HyperbolicTiling
    Assert.True(h.Initialize(p, q, 0.01, False, Nothing))
    For y As Integer = -8 To 8
      For x As Integer = -8 To 8
        ' Sample points form a 0.1 grid kept within radius 0.8 (x² + y² ≤ 64), all inside the unit
        ' disc. The message shows the grid point and z as it stands after Apply.
        If x * x + y * y > 64 Then Continue For
        Dim z As New ComplexNumber(x / 10.0, y / 10.0)
        Assert.True(h.Apply(z, False))
        Assert.True(h.IsInCentralPolygon(z), String.Format("({0}, {1}) -> ({2}, {3})", x, y, z.R, z.I))
      Next
    Next
  End Sub

  <Fact>
  Public Sub ShapeTrapKeepsItsBlendedShapesThroughSaveAndLoad()
    Dim t As New ShapeOrbitTrap
    With t.ShapeTransformationSet
      ' Two different shapes under MinDelta give the blended name checked after loading.
      .Directive = ShapeTransformationSet.ProcessingDirective.MinDelta
      .Shape(0).Type = ShapeTransformation.ShapeType.Star1A
      .Shape(0).ArgN = 5
      .Shape(1).Type = ShapeTransformation.ShapeType.Ellipse
      .Shape(1).ArgS = 0.5
    End With
    Dim sb As New StringBuilder
    Dim w As New XmlTextWriterEx(sb)
    t.Save(w)
    w.Close()
    Dim r As New XmlTextReaderEx(sb.ToString())
    r.MoveToContent()
    Dim u As New ShapeOrbitTrap
    u.Load(r)
    Assert.True(t.Equals(u))
    Assert.Equal("Shape: Star 1A / Ellipse blend", u.LongTrapName)
    ' Both sets are solidified before ComputeShapeDelta, so the deltas of the saved and the loaded
    ' trap are taken in the same state.
    t.ShapeTransformationSet.Solidify()
    u.ShapeTransformationSet.Solidify()
    Assert.Equal(t.ShapeTransformationSet.ComputeShapeDelta(3, 0.3, 0.4), u.ShapeTransformationSet.ComputeShapeDelta(3, 0.3, 0.4))
  End Sub

  <Fact>
  Public Sub RealPowersBeyondTheIntegerRangeAreComputed()
    ' (2i)^9 = 2^9 · i^9 = 512i, so the real part must come out exactly 0 and the imaginary part
    ' exactly 512.
    Dim z As ComplexNumber = ComplexNumber.Power(New ComplexNumber(0, 2), 9.0)
    Assert.Equal(0.0, z.R)
    Assert.Equal(512.0, z.I)
    ' 3,000,000,000 lies above Int32's maximum of 2,147,483,647. Both the real and the complex
    ' exponent overloads must still give 1 for a base of 1.
    z = ComplexNumber.Power(New ComplexNumber(1, 0), 3000000000.0)
    Assert.Equal(1.0, z.R)
    z = ComplexNumber.Power(New ComplexNumber(1, 0), New ComplexNumber(3000000000.0, 0))
    Assert.Equal(1.0, z.R)
  End Sub

  <Fact>
  Public Sub OrbitalRendersWhenZoomedFarIn()
    ' Most orbit points then lie billions of samples away and are counted out of bounds.
    Dim f As New Fractal
    f.Type = Fractal.FractalType.Orbital
    ' A 40×30 image and 20 iterations keep the render small. DebugOutput's text becomes the
    ' failure message.
    f.Resize(New PointI(40, 30))
    f.MaxCount = 20
    f.Magnification = 10000000000.0
    f.GenerateFractalImage(New Task, Nothing, False)
    Assert.True(f.IsValid, DebugOutput.Text())
  End Sub

End Class
