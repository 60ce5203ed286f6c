Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' Shared helpers for the test classes below: Gray builds small gray images from a formula, Reds
''' turns one row into a string for comparison, and Member, Raise and Mouse drive forms through
''' reflection without real user input.
''' </summary>
Friend Module ImageToolsHelpers
  ''' <summary>A rows x cols gray image whose value at (r, c) is f(r, c).</summary>
  Friend Function Gray(rows As Integer, cols As Integer, f As Func(Of Integer, Integer, Integer)) As ImageRGB(,)
    ' VB array bounds are upper bounds, so rows - 1 and cols - 1 give exactly rows x cols pixels;
    ' the first index is the row (y) and the second the column (x).
    Dim im(rows - 1, cols - 1) As ImageRGB
    For r As Integer = 0 To rows - 1
      For c As Integer = 0 To cols - 1
        ' CByte throws OverflowException outside 0..255, so f must stay in range; for example
        ' 200*r + 100*c - 50*r*c at (1, 1) gives 250, which fits.
        Dim v As Byte = CByte(f(r, c))
        im(r, c) = New ImageRGB(v, v, v)
      Next
    Next
    Return im
  End Function

  Friend Function Reds(im As ImageRGB(,), r As Integer) As String
    ' Joins the Red channel of every column in row r, for example "255,40,80,255", so a whole row
    ' can be checked with one string comparison.
    Return String.Join(",", Enumerable.Range(0, im.GetLength(1)).Select(Function(c) im(r, c).Red.ToString()))
  End Function

  ''' <summary>A control the form designer declares as Friend WithEvents.</summary>
  Friend Function Member(Of T)(o As Object, name As String) As T
    ' VB exposes a WithEvents member as a property, so GetProperty finds it; Friend maps to
    ' NonPublic, and IgnoreCase tolerates casing differences. A wrong name makes GetProperty
    ' return Nothing, and GetValue then throws.
    Return CType(o.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(o, Nothing), T)
  End Function

  Friend Sub Raise(c As Control, method As String, e As EventArgs)
    ' Invokes a protected On... method declared on Control, such as OnMouseDown, which raises the
    ' event as real input would. The lookup is on Control, so only names Control declares work;
    ' overrides in the derived control still run because Invoke dispatches virtually.
    GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
  End Sub

  Friend Function Mouse(x As Integer, y As Integer) As MouseEventArgs
    ' A single left click with no wheel movement, at client coordinates x, y.
    Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
  End Function
End Module

Public Class ColorTests
  <Theory>
  <InlineData("FF0000", 0.0, 1.0, 0.5)>
  <InlineData("00FF00", 120.0, 1.0, 0.5)>
  <InlineData("0000FF", 240.0, 1.0, 0.5)>
  <InlineData("FFFF00", 60.0, 1.0, 0.5)>
  <InlineData("804020", 20.0, 0.6, 0.3137)>
  <InlineData("808080", 0.0, 0.0, 0.502)>
  Public Sub HslRoundTrip(hex As String, hue As Double, sat As Double, light As Double)
    ' Hue is in degrees and saturation and lightness are 0..1. For 804020 = (128, 64, 32): L =
    ' (128 + 32) / 2 / 255 = 0.3137, S = 96 / 160 = 0.6, and the hue with red highest is 60 * (64
    ' - 32) / 96 = 20.
    Dim c As ColorHSL = ColorHSL.FromHexString(hex)
    Assert.Equal(hue, c.Hue, 1)
    Assert.Equal(sat, c.Saturation, 2)
    Assert.Equal(light, c.Lightness, 2)
    Assert.Equal(hex, ColorHSL.FromHSL(c.Hue, c.Saturation, c.Lightness).ToHexString())
    ' A hue of hue + 360 must give the same colour, so FromHSL wraps hue modulo 360.
    Assert.Equal(hex, ColorHSL.FromHSL(c.Hue + 360, c.Saturation, c.Lightness).ToHexString())
  End Sub

  <Theory>
  <InlineData("FF8000", 30.1, 1.0, 1.0)>
  <InlineData("408080", 180.0, 0.5, 0.502)>
  <InlineData("000000", 0.0, 0.0, 0.0)>
  Public Sub HsvRoundTrip(hex As String, hue As Double, sat As Double, value As Double)
    ' For FF8000, V = 1, S = 1 and hue = 60 * 128 / 255 = 30.1; for 408080, S = (128 - 64) / 128 =
    ' 0.5 and V = 128 / 255 = 0.502.
    Dim c As ColorHSV = ColorHSV.FromImageRGB(ImageRGB.FromHexString(hex))
    Assert.Equal(hue, c.Hue, 1)
    Assert.Equal(sat, c.Saturation, 2)
    Assert.Equal(value, c.Value, 2)
    Dim d As New ColorHSV
    d.ResetHSV(c.Hue, c.Saturation, c.Value)
    Assert.Equal(hex, New ImageRGB(d).ToHexString())
  End Sub

  <Fact>
  Public Sub ResetClampsAndGradientPointKeepsOpacityInChannelZero()
    ' Channels outside 0..1 are clamped: 1.5 gives FF, -0.2 gives 00, and 0.5 * 255 = 127.5 comes
    ' out as 80.
    Dim c As ColorHSL = ColorHSL.FromRGB(1.5F, -0.2F, 0.5F)
    Assert.Equal("FF0080", c.ToHexString())
    Dim p As New GradientPoint(0.5F, ColorHSL.FromHexString("400000"))
    ' The opacity equals the first colour channel of 400000, 0x40 = 64, over 255.
    Assert.Equal(64 / 255.0F, p.Opacity, 4)
  End Sub

  <Fact>
  Public Sub ColorListsNamedAndSaved()
    Dim builtIn As ColorList = ColorList.BuiltInColors()
    Assert.False(builtIn.ContainsKey("Transparent"))
    Assert.Equal(builtIn.IndexOfKey("Red"), builtIn.LookupColorIndex(ColorHSL.FromHexString("FF0000")))
    ' The "N" format gives 32 hex digits without hyphens, so each run writes its own file.
    Dim file As String = Path.Combine(Path.GetTempPath(), "MiveNexColors" & Guid.NewGuid().ToString("N") & ".xml")
    Dim mine As New ColorList(file)
    mine.Add("Mine", ColorHSL.FromHexString("123456"))
    mine.Save()
    Dim back As New ColorList(file)
    ' A second list on the same path is filled only through XMLTools.Load with back.Load as the
    ' element callback, so it proves the saved file round-trips.
    Assert.True(XMLTools.Load(ColorList.ElementName, file, Nothing, AddressOf back.Load))
    Assert.Equal(0, back.LookupColorIndex(ColorHSL.FromHexString("123456")))
    ' A colour one step away in blue gives -1, so the lookup needs an exact match.
    Assert.Equal(-1, back.LookupColorIndex(ColorHSL.FromHexString("123457")))
  End Sub
End Class

Public Class ImageRGBTests
  <Fact>
  Public Sub Conversions()
    ' One pixel with alpha 4 and one with alpha 128 check that CreateBitmap and LoadImage with
    ' True keep the alpha channel, which ToHexString(True) includes.
    Dim im(,) As ImageRGB = {{New ImageRGB(255, 0, 0), New ImageRGB(1, 2, 3, 4)}, {New ImageRGB(10, 20, 30), New ImageRGB(0, 0, 255, 128)}}
    Dim back(,) As ImageRGB = ImageRGB.LoadImage(ImageRGB.CreateBitmap(im, True), True)
    Assert.Equal(im.Cast(Of ImageRGB).Select(Function(c) c.ToHexString(True)), back.Cast(Of ImageRGB).Select(Function(c) c.ToHexString(True)))
    Dim text(1, 1) As ImageRGB
    ' ImageDataString writes the image as text and LoadImageData reads it into an array of the
    ' same size; pixel (1, 0) is (10, 20, 30), which is 0A141E.
    ImageRGB.LoadImageData(text, ImageRGB.ImageDataString(im))
    Assert.Equal("0A141E", text(1, 0).ToHexString())
    ImageRGB.ConvertToGrayscale(ImageRGB.GrayscaleMethod.Luminance, im)
    ' Luminance turns pure red into 0x36 = 54, about 0.21 of 255, in all three channels.
    Assert.Equal("363636", im(0, 0).ToHexString())
  End Sub

  <Theory>
  <InlineData(0.0, 0.0, False, 0)>
  <InlineData(1.0, 0.0, False, 100)>
  <InlineData(0.0, 1.0, False, 200)>
  <InlineData(2.0, 2.0, False, 250)>
  <InlineData(0.5, 0.5, True, 138)>
  Public Sub ColorAtPoint(x As Double, y As Double, interpolate As Boolean, expected As Integer)
    ' Pixels are (0,0)=0, (0,1)=100, (1,0)=200 and (1,1)=250. x = 1, y = 0 gives 100, so x picks
    ' the column; (2, 2) gives 250, so points past the edge clamp; interpolating at (0.5, 0.5)
    ' averages all four: 550 / 4 = 137.5, which comes out as 138.
    Dim im(,) As ImageRGB = Gray(2, 2, Function(r, c) 200 * r + 100 * c - 50 * r * c)
    Assert.Equal(expected, CInt(ImageRGB.ColorAtPoint(im, x, y, interpolate).Red))
  End Sub

  <Fact>
  Public Sub TexturesTileBilinearlyAndAreCached()
    Dim file As String = Path.Combine(Path.GetTempPath(), "MiveNexTexture" & Guid.NewGuid().ToString("N") & ".png")
    ImageRGB.CreateBitmap(Gray(2, 2, Function(r, c) 255 * c)).Save(file, Imaging.ImageFormat.Png)
    Dim t As Texture = Texture.Load(file)
    ' Texture.Load and TextureCache.LoadImage hand back the same image instance for the same file.
    Assert.Same(t.m_Image, TextureCache.LoadImage(file))
    Assert.Equal(128, CInt(t.ImageRgb(0.25, 0.0).Red))
    ' Coordinates wrap over the tile: -0.25 lands between the white column and the black one after
    ' it and gives the same 128 as 0.25.
    Assert.Equal(128, CInt(t.ImageRgb(-0.25, 0.0).Red))
    TextureCache.Clear()
    ' After Clear, the cache reads the file again and returns a new instance.
    Assert.NotSame(t.m_Image, TextureCache.LoadImage(file))
  End Sub
End Class

Public Class GradientTests
  ''' <summary>Red of the table at x = 0, 1/8, 1/4, 3/8 and 1/2, between black at 0 and white at 0.5.</summary>
  Private Shared Function Table(smooth As Boolean, cyclic As Boolean, count As Integer) As String
    ' Black at 0 and white at 0.5. Solidify(count) fills ColorArray with count entries, and index
    ' i * (count - 1) \ 8 picks positions 0 to 1/2 in eighths: indices 0..4 for count 9, and 0,
    ' 50, ..., 200 for count 401.
    Dim g As New Gradient
    g.ColorController.AddControlPoint(0, 0, 0, 0)
    g.ColorController.AddControlPoint(0.5F, 1, 1, 1)
    g.ColorController.Smooth = smooth
    g.ColorController.Cyclic = cyclic
    g.Solidify(count)
    Return String.Join(",", Enumerable.Range(0, 5).Select(Function(i) g.ColorArray(i * (count - 1) \ 8).Red.ToString()))
  End Function

  ' Smooth segments are Bezier curves with flat ends: at a quarter of a segment 42 instead of 64.
  <Theory>
  <InlineData(False, True, 9, "0,64,128,191,255")>
  <InlineData(False, False, 9, "0,64,128,191,255")>
  <InlineData(True, True, 401, "0,42,127,212,255")>
  Public Sub ColorAtPosition(smooth As Boolean, cyclic As Boolean, count As Integer, expected As String)
    ' Linear segments give 255 / 4 = 63.75, which comes out as 64, at a quarter of the way; up to
    ' 0.5 the cyclic setting makes no difference.
    Assert.Equal(expected, Table(smooth, cyclic, count))
  End Sub

  <Theory>
  <InlineData(True, "255,128,0")>
  <InlineData(False, "255,255,255")>
  Public Sub CyclicWrapsToTheFirstPoint(cyclic As Boolean, expected As String)
    Dim g As New Gradient
    g.ColorController.AddControlPoint(0, 0, 0, 0)
    g.ColorController.AddControlPoint(0.5F, 1, 1, 1)
    g.ColorController.Cyclic = cyclic
    ' Five entries sit at 0, 0.25, 0.5, 0.75 and 1. Cyclic runs from white at 0.5 back to black at
    ' 1, giving 128 and then 0; non-cyclic holds white past the last point.
    g.Solidify(5)
    Assert.Equal(expected, String.Join(",", g.ColorArray.Skip(2).Select(Function(c) c.Red.ToString())))
  End Sub

  <Theory>
  <InlineData(GradientDescriptor.GradientStyle.Linear, False, 3)>
  <InlineData(GradientDescriptor.GradientStyle.RampUp, False, 6)>
  <InlineData(GradientDescriptor.GradientStyle.RampDown, True, 9)>
  <InlineData(GradientDescriptor.GradientStyle.CenterUp, False, 9)>
  <InlineData(GradientDescriptor.GradientStyle.CenterDown, True, 15)>
  Public Sub Generators(style As GradientDescriptor.GradientStyle, highlight As Boolean, points As Integer)
    Dim c As New GradientController
    With c.Descriptor
      .Style = style
      .Count = 3
      .Highlight = highlight
      .Colors(0) = Color.Red : .Colors(1) = Color.Lime : .Colors(2) = Color.Blue
      ' Three colours yield 3, 6, 9, 9 or 15 control points depending on the style and the
      ' highlight flag, and generating them turns the descriptor on.
      .GenerateControlPoints()
    End With
    Assert.Equal(points, c.ControlPointCount)
    Assert.True(c.DescriptorEnabled)
  End Sub

  <Fact>
  Public Sub RotationMovesPointsCyclically()
    Dim g As Gradient = Gradient.DefaultGradient()
    g.ColorController.RotateControlPoints(0.3F)
    ' Every position moves by 0.3 modulo 1 and the points are read in position order; the lowest,
    ' at 0.05, is red. Rounding to 4 places absorbs Single error.
    Assert.Equal({0.05, 0.3, 0.55, 0.8}, Enumerable.Range(0, 4).Select(Function(i) Math.Round(g.ColorController(i).X, 4)).ToArray())
    Assert.Equal(Color.Red.ToArgb, g.ColorController(0).Color.ToArgb)
  End Sub

  <Fact>
  Public Sub XmlRoundTripAndBuiltIns()
    Dim builtIn As GradientArray = GradientArray.BuiltInGradients()
    ' The built-in titles come in a fixed order; the added default gradient repeats one of them,
    ' so saving and loading must keep duplicates.
    Assert.Equal({"Default", "Fire", "Grayscale", "Ocean", "Rainbow", "Fading Gold"}, builtIn.Cast(Of Gradient).Select(Function(g) g.Title).ToArray())
    Dim file As String = Path.Combine(Path.GetTempPath(), "MiveNexGradients" & Guid.NewGuid().ToString("N") & ".xml")
    Dim a As GradientArray = builtIn.Clone()
    a.Add(Gradient.DefaultGradient())
    a.Save(file)
    Dim b As New GradientArray(file)
    b.LoadXML()
    Assert.True(a.Equals(b))
    Assert.True(b.IsOpacityDefined())
  End Sub

  <Fact>
  Public Sub UltraFractalImport()
    Dim file As String = Path.Combine(Path.GetTempPath(), "MiveNex" & Guid.NewGuid().ToString("N") & ".ugr")
    ' A semicolon starts a comment. color=255 becomes FF0000 and 16711680 (0xFF0000) becomes
    ' 0000FF, so red is in the low byte; index 200 becomes X = 200 / 399, so indices run from 0 to
    ' 399.
    IO.File.WriteAllText(file, "Two { ; comment" & vbLf & "gradient:" & vbLf & " title=""Two"" smooth=yes" & vbLf & _
      " numnodes=2 index=0 color=255" & vbLf & " index=200 color=16711680" & vbLf & "opacity:" & vbLf & " numnodes=1 index=0 opacity=64" & vbLf & "}" & vbLf)
    Dim a As New GradientArray(file)
    a.LoadUFGradient()
    Assert.Equal(1, a.Count)
    With a(0).ColorController
      Assert.True(.Smooth)
      Assert.Equal({"FF0000", "0000FF"}, { .Point(0).ColorHSL.ToHexString(), .Point(1).ColorHSL.ToHexString()})
      Assert.Equal(200 / 399.0F, .Point(1).X, 5)
    End With
    ' The opacity value 64 on the 0..255 scale becomes 64 / 255.
    Assert.Equal(64 / 255.0F, a(0).OpacityController(0).Opacity, 4)
  End Sub

  <Fact>
  Public Sub UltraFractalOpacityWithoutNumnodesStartsAtTheFirstNode()
    Dim file As String = Path.Combine(Path.GetTempPath(), "MiveNex" & Guid.NewGuid().ToString("N") & ".ugr")
    ' With no numnodes line, each index line still adds a node, starting with the first one.
    IO.File.WriteAllText(file, "One {" & vbLf & "gradient:" & vbLf & " index=0 color=255" & vbLf & " index=399 color=16711680" & vbLf & _
      "opacity:" & vbLf & " index=0 opacity=64" & vbLf & " index=399 opacity=255" & vbLf & "}" & vbLf)
    Dim a As New GradientArray(file)
    a.LoadUFGradient()
    With a(0).OpacityController
      Assert.Equal(2, .ControlPointCount)
      Assert.Equal(64 / 255.0F, .Point(0).Opacity, 4)
    End With
  End Sub
End Class

Public Class FilterTests
  ''' <summary>
  ''' One shared Task serves as the progress controller for every Apply call.
  ''' </summary>
  Private Shared ReadOnly Ctl As New Task

  <Fact>
  Public Sub Gaussian()
    Dim r(,) As ImageRGB = New ImageGaussianFilter(ImageGaussianFilter.WeightType.Weight3x3).Apply(Ctl, Gray(5, 5, Function(y, x) If(x = 2 AndAlso y = 2, 255, 0)))
    ' The filter on a single 255 spike reproduces its 1-2-1 kernel over 16: 255 / 16 gives 16, 255
    ' * 2 / 16 gives 32 and 255 * 4 / 16 gives 64.
    Assert.Equal("0,16,32,16,0", Reds(r, 1))
    Assert.Equal("0,32,64,32,0", Reds(r, 2))
  End Sub

  <Fact>
  Public Sub EmbossingMonochromeAndColor()
    Dim flat As ImageRGB(,) = Gray(7, 7, Function(y, x) 90)
    Dim mono As New ImageEmbossingFilter(ImageRGB.GrayscaleMethod.Luminance, ImageEmbossingFilter.DirectionType.Southwest, ImageEmbossingFilter.WeightType.Light, 1, ImageRGB.FromHexString("C04040"))
    ' A flat field has no slope, so the tinted filter returns exactly its colour C04040.
    Assert.Equal("C04040", mono.Apply(Ctl, flat)(3, 3).ToHexString())
    Dim plain As New ImageEmbossingFilter(ImageRGB.GrayscaleMethod.Lightness, ImageEmbossingFilter.DirectionType.North, ImageEmbossingFilter.WeightType.Light, 1)
    Dim edge As ImageRGB(,) = plain.Apply(Ctl, Gray(7, 7, Function(y, x) If(y < 3, 0, 200)))
    ' Row 2 borders the black-to-200 edge, while row 5 has only 200 around it, so the two must
    ' differ.
    Assert.NotEqual(edge(2, 3).Red, edge(5, 3).Red)
  End Sub

  <Fact>
  Public Sub BorderAverageMedianMerge()
    Dim im As ImageRGB(,) = Gray(4, 4, Function(y, x) 40 * x)
    ' The border is drawn in place over the outer ring, one pixel wide, and leaves the inside
    ' values 40 and 80 as they were.
    Call New ImageBorder(1, ImageRGB.FromHexString("FFFFFF")).Apply(im)
    Assert.Equal("255,255,255,255", Reds(im, 0))
    Assert.Equal("255,40,80,255", Reds(im, 1))
    Dim avg As ImageRGB(,) = New ImageAverageFilter(2).Apply(Ctl, Gray(2, 4, Function(y, x) 10 * x + y))
    ' Two-by-two blocks of 10x + y average to 5.5 and 25.5, which come out as 5 and 25.
    Assert.Equal("5,25", Reds(avg, 0))
    Dim med As ImageRGB(,) = New ImageHybridMedianFilter().Apply(Ctl, Gray(5, 5, Function(y, x) If(x = 2 AndAlso y = 2, 255, 50)))
    ' The single 255 spike is replaced by the surrounding 50.
    Assert.Equal(50, CInt(med(2, 2).Red))
    Dim merged As ImageRGB(,) = New ImageMergeFilter(0.25F, 0.75F).Apply(Ctl, Gray(1, 1, Function(y, x) 100), Gray(1, 1, Function(y, x) 200))
    ' 0.25 * 100 + 0.75 * 200 = 175.
    Assert.Equal(175, CInt(merged(0, 0).Red))
  End Sub

  <Fact>
  Public Sub ConvolutionWithOwnKernel()
    Dim f As New ImageConvolutionFilter(New Single(,) {{0, 0, 0}, {0, 0, 1}, {0, 0, 0}})
    ' The lone 1 to the right of centre copies each pixel's right neighbour, so x = 1 and x = 2
    ' get 20 and 30, and both edge columns come out 0.
    Assert.Equal("0,20,30,0", Reds(f.Apply(Ctl, Gray(3, 4, Function(y, x) 10 * x)), 1))
    ' A 2 x 2 kernel is rejected with ArgumentException.
    Assert.Throws(Of ArgumentException)(Sub() f.Reset(New Single(,) {{1, 0}, {0, 1}}))
  End Sub

  <Theory>
  <InlineData(AntiAliasingFilter.MethodType.None, "0,80")>
  <InlineData(AntiAliasingFilter.MethodType.Average, "20,100")>
  <InlineData(AntiAliasingFilter.MethodType.Average4, "30,90")>
  Public Sub AntiAliasing(method As AntiAliasingFilter.MethodType, expected As String)
    ' Columns hold 0, 40, 80 and 120 and the factor is 2, so the result is 2 x 2. None keeps the
    ' first column of each block (0 and 80), and Average gives (0 + 40) / 2 = 20 and (80 + 120) /
    ' 2 = 100.
    Dim r As ImageRGB(,) = New AntiAliasingFilter(method, 2, New ImageRGB(0, 0, 0)).Apply(Ctl, Gray(4, 4, Function(y, x) 40 * x), False)
    Assert.Equal(expected, Reds(r, 0))
    Assert.Equal(expected, Reds(r, 1))
  End Sub

  <Fact>
  Public Sub AntiAliasingWeighsColoursByAlpha()
    Dim im(1, 3) As ImageRGB
    im(0, 0) = New ImageRGB(200, 0, 0, 255) : im(1, 1) = New ImageRGB(100, 0, 0, 255) : im(0, 1) = New ImageRGB(0, 0, 255, 0)
    Dim back As New ImageRGB(1, 2, 3, 0)
    ' Colours are weighted by alpha. The first block has two opaque pixels with red 200 and 100,
    ' giving red 150 = 0x96, and alpha (255 + 255 + 0 + 0) / 4, which is 0x80.
    Dim r As ImageRGB(,) = New AntiAliasingFilter(AntiAliasingFilter.MethodType.Average, 2, back).Apply(Ctl, im, True)
    Assert.Equal("96000080", r(0, 0).ToHexString(True))
    ' A block whose pixels are all fully transparent takes the back colour.
    Assert.Equal(back.Value, r(0, 1).Value)
  End Sub

  <Fact>
  Public Sub SharpenRaisesEdgeContrast()
    Dim im As ImageRGB(,) = Gray(5, 6, Function(y, x) If(x < 3, 100, 200))
    Call New ImageSharpenFilter(ImageGaussianFilter.WeightType.Weight3x3, 1).Apply(Ctl, im)
    ' Beside the 100 to 200 step, values overshoot to 75 and 225, while the first row is left as
    ' it was.
    Assert.Equal("100,100,75,225,200,200", Reds(im, 2))
    Assert.Equal("100,100,100,200,200,200", Reds(im, 0))
  End Sub

  <Fact>
  Public Sub PerlinNoise()
    Dim n As New PerlinNoise With {.Amplitude0 = 1, .Frequency0 = 1, .AmplitudeFactor = 0.5, .FrequencyFactor = 2, .Octaves = 3}
    ' With frequencies 1, 2 and 4, integer points stay on the lattice for every octave, where the
    ' noise is 0.
    Assert.Equal(0.0, n.Sum2D(3, -2))
    Assert.Equal(0.0, n.Sum3D(1, 2, 3))
    Assert.NotEqual(0.0, n.Sum2D(0.3, 0.7))
    ' The 3D sum at z = 0 equals the 2D sum, and two fresh instances agree, so results do not vary
    ' by instance.
    Assert.Equal(n.Sum3D(0.3, 0.7, 0.0), n.Sum2D(0.3, 0.7))
    Assert.True(n.SumAbs3D(0.3, 0.7, 0.2) > Math.Abs(n.Sum3D(0.3, 0.7, 0.2)) - 0.000001)
    Assert.Equal(New PerlinNoise().Sum2D(1.25, 2.5), New PerlinNoise().Sum2D(1.25, 2.5))
  End Sub
End Class

''' <summary>
''' xUnit runs the tests of one collection one after another, which keeps these form tests from
''' running in parallel.
''' </summary>
<Collection("WinForms")>
Public Class ImageToolsFormTests
  <Fact>
  Public Sub GradientEditorEditReachesTheGradient()
    Using ed As New GradientEditor(Gradient.DefaultGradient())
      ed.Show()
      ' After Select All, setting red to 255 changes every point: the first becomes FF00FF, white
      ' stays FFFFFF, and the title gains a trailing *.
      Member(Of MenuItem)(ed, "menuEditSelectAll").PerformClick()
      Member(Of NumericUpDown)(ed, "numRed").Value = 255
      Assert.Equal("FF00FF", ed.WorkingGradient().ColorController(0).ColorHSL.ToHexString())
      Assert.Equal("FFFFFF", ed.WorkingGradient().ColorController(1).ColorHSL.ToHexString())
      Assert.EndsWith("*", ed.Text)
    End Using
    Using gen As New GradientPointGenerator(New GradientController), adj As New GradientPointAdjustor(Gradient.DefaultGradient().ColorController)
      ' These dialogs are only shown and closed, which checks that they open without throwing.
      gen.Show() : adj.Show()
    End Using
  End Sub

  <Fact>
  Public Sub GradientBoxAddsAndDragsPoints()
    Using f As New Form, box As New GradientBox
      box.SetBounds(0, 0, 104, 54)
      f.Controls.Add(box)
      f.Show()
      Dim g As Gradient = Gradient.DefaultGradient()
      g.Resize(box.ClientSize.Width, box.ClientSize.Height)
      g.ResetImage()
      box.Initialize(g, 1, False)
      g.EditorMouseInteractionMode = Gradient.MouseInteractionMode.AddingPoints
      ' In adding mode, a click adds a point, so the default gradient goes to 5 points; at y = 0
      ' the point's channel 1 is 1 and X is 12 / 99.
      Raise(box, "OnMouseDown", Mouse(12, 0))
      Assert.Equal(5, g.ColorController.ControlPointCount)
      Dim p As GradientPoint = g.ColorController.LookupCurrentControlPoint()
      Assert.Equal(1.0F, p(1))
      Assert.Equal(12 / 99.0F, p.X, 4)
      g.EditorMouseInteractionMode = Gradient.MouseInteractionMode.SelectingOrAdjustingPoints
      ' In selecting mode, pressing on the point and dragging it to the bottom row sets channel 1
      ' to 0.
      Raise(box, "OnMouseDown", Mouse(12, 0))
      Raise(box, "OnMouseMove", Mouse(12, 49))
      Raise(box, "OnMouseMove", Mouse(12, 49))
      Raise(box, "OnMouseUp", Mouse(12, 49))
      Assert.Equal(0.0F, p(1))
    End Using
  End Sub

  <Fact>
  Public Sub ColorBrowserFieldsAndWheel()
    Dim d() As Color = {Color.Red}
    Using b As New ColorBrowser(1, d)
      b.Show()
      Member(Of NumericUpDown)(b, "numGreen").Value = 255
      Dim wheel As PictureBox = Member(Of PictureBox)(b, "picWheel")
      ' Setting green to 255 on red gives yellow, and OK writes it back into d(0).
      Member(Of Button)(b, "cmdOk").PerformClick()
      Assert.Equal(Color.Yellow.ToArgb, d(0).ToArgb)
    End Using
    Using b As New ColorBrowser(1, d)
      b.Show()
      Dim wheel As PictureBox = Member(Of PictureBox)(b, "picWheel")
      ' A click at the centre of the wheel picks 808080.
      Raise(wheel, "OnMouseDown", Mouse(wheel.Width \ 2, wheel.Height \ 2))
      Raise(wheel, "OnMouseUp", Mouse(wheel.Width \ 2, wheel.Height \ 2))
      Member(Of Button)(b, "cmdOk").PerformClick()
      Assert.Equal("808080", New ImageRGB(d(0)).ToHexString())
    End Using
  End Sub

  <Fact>
  Public Sub PointGeneratorOkTakesTheColoursFromTheColourBrowser()
    Dim g As Gradient = Gradient.DefaultGradient()
    Using gen As New GradientPointGenerator(g.ColorController)
      gen.Show()
      Member(Of NumericUpDown)(gen, "numCount").Value = 1
      ' The second lambda sets the colour browser to pure green and confirms it; afterwards a
      ' point with 00FF00 must be in the gradient.
      BrowserTests.Answer(Sub() Member(Of Button)(gen, "cmdOk").PerformClick(),
                          Sub(cb)
                            Member(Of NumericUpDown)(cb, "numRed").Value = 0
                            Member(Of NumericUpDown)(cb, "numGreen").Value = 255
                            Member(Of NumericUpDown)(cb, "numBlue").Value = 0
                            Member(Of Button)(cb, "cmdOk").PerformClick()
                          End Sub)
      Assert.Equal(DialogResult.OK, gen.DialogResult)
      Dim colours As IEnumerable(Of String) = Enumerable.Range(0, g.ColorController.ControlPointCount).Select(Function(i) New ImageRGB(g.ColorController(i).Color).ToHexString())
      Assert.Contains("00FF00", colours)
    End Using
  End Sub

  <Fact>
  Public Sub ColourBrowserAddsTheColourToMyColorsByName()
    Dim d() As Color = {Color.Red}, name As String = "Yellow " & Guid.NewGuid().ToString("N")
    Using b As New ColorBrowser(1, d)
      b.Show()
      Member(Of NumericUpDown)(b, "numGreen").Value = 255
      BrowserTests.Answer(Sub() Member(Of Button)(b, "cmdAddToMyColors").PerformClick(),
                          Sub(f)
                            Member(Of TextBox)(f, "txtName").Text = name
                            Member(Of Button)(f, "cmdOK").PerformClick()
                          End Sub)
      Assert.Equal(name, Member(Of ComboBox)(b, "cboMyColors").Text)
    End Using
    ' My Colors is read back from the file it was loaded from (Home may have moved since).
    Dim file As String = GetType(ColorList).GetField("m_Path", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(ColorList.MyColors())
    Dim back As New ColorList(file)
    Assert.True(XMLTools.Load(ColorList.ElementName, file, Nothing, AddressOf back.Load))
    Assert.Equal(Color.Yellow.ToArgb(), CType(back.GetByIndex(back.IndexOfKey(name)), ColorHSL).Color.ToArgb())
  End Sub

  <Fact>
  Public Sub EyedropperSamplesTheScreen()
    Dim d() As Color = {Color.Orange, Color.Blue, Color.Green}
    Using b As New ColorBrowser(3, d)
      b.Show()
      ' Pumping messages for about 200 ms lets the form paint before the screen is sampled.
      For i As Integer = 1 To 20
        Application.DoEvents()
        Threading.Thread.Sleep(10)
      Next
      Member(Of Button)(b, "cmdEyedropper").PerformClick()
      Assert.True(ColorSampler.Active())
      ' The middle selector box, blue, in the selected colours group.
      Raise(b, "OnMouseDown", Mouse(45, 509))
      Assert.False(ColorSampler.Active())
      ' Loose bounds accept any strongly blue pixel where the box is drawn.
      Assert.True(Member(Of NumericUpDown)(b, "numBlue").Value > 200 AndAlso Member(Of NumericUpDown)(b, "numRed").Value < 60)
    End Using
  End Sub

  <Fact>
  Public Sub ZoomBoxSizesFromItsHandles()
    Using f As New Form, pic As New PictureBoxEx
      pic.SetBounds(0, 0, 200, 100)
      f.Controls.Add(pic)
      f.Show()
      pic.Image = New Bitmap(200, 100)
      pic.ShowZoomBox()
      pic.Refresh()
      ' The box starts at half size: 100 x 50, centred at (100, 50), spanning 50..150 by 25..75,
      ' so (150, 75) is its lower-right handle.
      Assert.Equal(0.5, pic.ZoomBoxScale)
      Raise(pic, "OnMouseDown", Mouse(150, 75))
      Raise(pic, "OnMouseMove", Mouse(170, 75))
      Raise(pic, "OnMouseUp", Mouse(170, 75))
      ' Dragging that handle 20 to the right keeps the opposite corner at (50, 25): the width
      ' becomes 120 = 0.6 * 200, the height 60, and the centre (110, 55).
      Assert.Equal(0.6, pic.ZoomBoxScale, 3)
      Assert.True(pic.ZoomBoxCenter.Equals(New Geometry.PointI(110, 55)))
    End Using
  End Sub

  <Fact>
  Public Sub GradientFromImage()
    Dim file As String = Path.Combine(Path.GetTempPath(), "MiveNexGfi" & Guid.NewGuid().ToString("N") & ".png")
    ImageRGB.CreateBitmap(Gray(20, 20, Function(y, x) If(x < 10, 0, 255))).Save(file, Imaging.ImageFormat.Png)
    GlobalState.GFI_ImagePath = file
    GlobalState.GFI_UniformSpacing = True
    GlobalState.GFI_Count = 7
    Using dlg As New GenerateGradientFromImage(Gradient.DefaultGradient())
      With dlg.Gradient().ColorController
        ' With uniform spacing, 7 points are sampled from a half-black, half-white image, so each
        ' is black or white.
        Assert.Equal(7, .ControlPointCount)
        Assert.All(Enumerable.Range(0, 7), Sub(i) Assert.Contains(.Point(i).ColorHSL.ToHexString(), {"000000", "FFFFFF"}))
      End With
    End Using
  End Sub

  <Fact>
  Public Sub GradientFromImageTakesAMinimumAboveTheMaximum()
    Dim file As String = Path.Combine(Path.GetTempPath(), "MiveNexGfi" & Guid.NewGuid().ToString("N") & ".png")
    ImageRGB.CreateBitmap(Gray(20, 20, Function(y, x) 128)).Save(file, Imaging.ImageFormat.Png)
    ' GlobalState is shared across tests, so the values changed here are saved and restored in
    ' Finally.
    Dim oldMin As Integer = GlobalState.GFI_MinimumDistance, oldMax As Integer = GlobalState.GFI_MaximumDistance, oldUniform As Boolean = GlobalState.GFI_UniformSpacing
    GlobalState.GFI_ImagePath = file
    GlobalState.GFI_UniformSpacing = False
    GlobalState.GFI_MinimumDistance = 50
    GlobalState.GFI_MaximumDistance = 10
    Try
      Using dlg As New GenerateGradientFromImage(Gradient.DefaultGradient())
        ' A minimum distance above the maximum still yields between 8 and 40 points.
        Assert.InRange(dlg.Gradient().ColorController.ControlPointCount, 8, 40)
      End Using
    Finally
      GlobalState.GFI_MinimumDistance = oldMin
      GlobalState.GFI_MaximumDistance = oldMax
      GlobalState.GFI_UniformSpacing = oldUniform
    End Try
  End Sub
End Class
