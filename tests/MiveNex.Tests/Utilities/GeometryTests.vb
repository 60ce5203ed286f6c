Imports MiveNex.Geometry
Imports Xunit

Public Class GeometryTests
  Private Const Eps As Double = 0.000000001

  ''' <summary>
  ''' Compares to 9 decimal places.
  ''' </summary>
  Private Shared Sub Near(x As Double, y As Double, p As PointR)
    Assert.Equal(x, p.X, 9)
    Assert.Equal(y, p.Y, 9)
  End Sub

  <Fact>
  Public Sub RectangleIOrdersCornersAndClips()
    ' Corners (10, 2) and (0, 8) are reordered into origin (0, 2) and corner (10, 8). Contains
    ' includes the corner itself. Clipping moves (-5, 20) to (0, 8).
    Dim r As New RectangleI(New PointI(10, 2), New PointI(0, 8))
    Assert.Equal(0, r.Origin.X) : Assert.Equal(8, r.Corner.Y)
    Assert.True(r.Size.Equals(New PointI(10, 6)))
    Assert.True(r.Contains(10, 8)) : Assert.False(r.Contains(11, 5))
    Dim p As New PointI(-5, 20)
    r.Clip(p)
    Assert.True(p.Equals(New PointI(0, 8)))
    ' This rectangle spans x 5..20 and y 1..5, and its overlap with x 0..10, y 2..8 is (5, 2) to
    ' (10, 5).
    Dim s As New RectangleI(5, 5, 20, 1)
    r.Clip(s)
    Assert.True(s.Origin.Equals(New PointI(5, 2)) AndAlso s.Corner.Equals(New PointI(10, 5)))
  End Sub

  <Fact>
  Public Sub PointRMovesInPlace()
    ' Trace: (2, 0) turned a quarter about (1, 0) gives (1, 1). Scaling the offset (0, 1) by 3
    ' about (1, 0) gives (1, 3). The point at 0.5 between (1, 0) and (4, 2) is (2.5, 1).
    Dim p As New PointR(2, 0)
    p.RotateAbout(New PointR(1, 0), Math.PI / 2)
    Near(1, 1, p)
    p.ScaleAbout(New PointR(1, 0), 3)
    Near(1, 3, p)
    Near(2.5, 1, PointR.VectorPoint(New PointR(1, 0), New PointR(4, 2), 0.5))
  End Sub

  <Fact>
  Public Sub CircleThroughThreePoints()
    ' All three points lie 2 from (1, 1). Three points on one line give radius 0.
    Dim c As New Circle(New PointR(3, 1), New PointR(1, 3), New PointR(-1, 1))
    Near(1, 1, c.Center)
    Assert.Equal(2, c.Radius, 9)
    Assert.Equal(0.0, New Circle(New PointR(0, 0), New PointR(1, 1), New PointR(2, 2)).Radius)
  End Sub

  <Fact>
  Public Sub AffineTransformationAppliesStepsInOrder()
    ' Trace from Reset: scaling gives (2, 3), the quarter turn gives (-3, 2) and the translation
    ' gives (-2, 2), so each step acts on the result of the one before.
    Dim t As AffineTransformation
    t.Reset()
    t.Scale(2, 3)
    t.Rotate(Math.PI / 2)
    t.Translate(1, 0)
    Dim x As Double = 1, y As Double = 1
    t.TranformPoint(x, y)
    Assert.Equal(-2, x, 9) : Assert.Equal(2, y, 9)
  End Sub

  <Fact>
  Public Sub XYSpaceMapsDataToScreen()
    Dim s As New XYSpace
    ' Data x 0..10 maps to screen 0..100, and data y 0..5 maps to screen 50..0 with y flipped.
    ' Data (10, 5) maps to (100, 0), and the offset moves it to (103, 4), while y 0 maps to 50 + 4
    ' = 54.
    s.Reset(0, 10, 0, 5, 0, 100, 50, 0)
    s.ResetScreenOffset(3, 4)
    Near(103, 4, s.DataPointToScreenPoint(New PointR(10, 5)))
    Assert.Equal(54, s.YScreen(0), 9)
    ' After this Reset no offset applies: the flat y range 2..2 maps to 7, and x 5 maps to 50.
    s.Reset(0, 10, 2, 2, 0, 100, 7, 7)
    Near(50, 7, s.DataPointToScreenPoint(New PointR(5, 2)))
  End Sub

  ''' <summary>
  ''' Each inner array is one Theory case holding a single curve.
  ''' </summary>
  Public Shared ReadOnly Property Curves As IEnumerable(Of Object())
    Get
      Return New Object()() {
        New Object() {New Epicycloid(5, 2, 3)}, New Object() {New Hypocycloid(5, 2, 1)},
        New Object() {New Rose(2, 3, 1)}, New Object() {New Oscillator(1, 2, 3, 2, 0.5)},
        New Object() {New Gear(6, 1, 10)}, New Object() {New EpicycloidParallel(5, 1, 1, 0.2)},
        New Object() {New HypocycloidParallel(3, 1, 1, 0.1)}, New Object() {New RoseParallel(3, 1, 1, 0.1)}}
    End Get
  End Property

  <Theory>
  <MemberData(NameOf(Curves))>
  Public Sub ClosedCurveEndsWhereItStarts(curve As ParametricCurve)
    ' With 101 samples, p(0) and p(100) are the two ends of the parameter range. p(50) must lie
    ' elsewhere, so a curve that never moves fails.
    Dim p() As PointR = curve.GenerateCurve(101)
    Assert.Equal(101, p.Length)
    Assert.True(p(0).DistanceTo(p(100)) < 0.000001)
    Assert.True(p(0).DistanceTo(p(50)) > 0.01)
  End Sub

  <Fact>
  Public Sub CuspsAndPetalsLieWhereTheirParametersPutThem()
    ' Five cusps on the unit circle, one every 2 pi / 5; the outer radius is halfway between.
    Dim epi As New Epicycloid(5, 1, 1), hypo As New Hypocycloid(5, 1, 1)
    For k As Integer = 0 To 4
      Assert.Equal(1, epi.CurvePoint(2 * Math.PI * k / 5).DistanceTo(New PointR), 9)
      Assert.Equal(1, hypo.CurvePoint(2 * Math.PI * k / 5).DistanceTo(New PointR), 9)
      Assert.Equal(epi.OuterRadius, epi.CurvePoint(2 * Math.PI * (k + 0.5) / 5).DistanceTo(New PointR), 9)
    Next
    ' The epicycloid's outer radius is 1.4, while the hypocycloid's is 1, which is the cusp circle
    ' itself.
    Assert.Equal(1.4, epi.OuterRadius, 9) : Assert.Equal(1, hypo.OuterRadius, 9)
    ' A three-petal rose reaches its radius at 0 and pi / 3 and passes the centre at pi / 6.
    Dim rose As New Rose(3, 1, 2)
    Near(2, 0, rose.CurvePoint(0))
    Assert.Equal(2, rose.CurvePoint(Math.PI / 3).DistanceTo(New PointR), 9)
    Assert.Equal(0, rose.CurvePoint(Math.PI / 6).DistanceTo(New PointR), 9)
    Assert.Equal(1 + Math.Tanh(10) / 10, New Gear(6, 1, 10).CurvePoint(Math.PI / 12).DistanceTo(New PointR), 9)
    ' This Oscillator is built from two points and a number rather than five numbers.
    Near(Math.Cos(0.5), 0, New Oscillator(New PointR(1, 2), New PointR(3, 2), 0.5).CurvePoint(0))
  End Sub

  <Fact>
  Public Sub ParallelCurveIsOffsetOutwardsAlongTheNormal()
    Dim c As New OscillatorParallel(1, 1, 1, 1, 0, 0.5)
    ' All 9 points lie 1.5 from the origin to 6 places.
    For Each p As PointR In c.GenerateCurve(9)
      Assert.Equal(1.5, p.DistanceTo(New PointR), 6)
    Next
    ' 1.6 is the 1.4 outer radius of Epicycloid(5, 1, 1) plus the 0.2 last argument.
    Assert.Equal(1.6, New EpicycloidParallel(5, 1, 1, 0.2).OuterRadius, 9)
  End Sub
End Class
