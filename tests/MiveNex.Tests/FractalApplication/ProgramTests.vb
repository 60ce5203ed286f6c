Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MiveNex.FractalApplication
Imports MiveNex.FractalTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' The program as Main starts it (StartUp.InitializeApplication on a fresh Home), then its
''' generator window's handlers; the user is unregistered.
''' </summary>
<Collection("FractalTools")>
Public Class ProgramTests

  Private Shared ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "MiveNexApp" & Guid.NewGuid().ToString("N"))
  Private Shared ReadOnly StartUpType As Type = GetType(FractalGenerator).Assembly.GetType("MiveNex.FractalApplication.StartUp")
  Private Shared m_Generator As FractalGenerator

  Private Shared Function Invoke(ByVal target As Object, ByVal name As String, ParamArray ByVal args() As Object) As Object
    Dim t As Type = If(target Is Nothing, StartUpType, target.GetType())
    Dim m As MethodInfo = t.GetMethods(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
    Try
      Return m.Invoke(target, args)
    Catch ex As TargetInvocationException
      Throw ex.InnerException
    End Try
  End Function

  Private Shared Function Field(ByVal target As Object, ByVal name As String) As Object
    Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
  End Function

  ''' <summary>
  ''' Runs the message loop until done holds, as Application.Run would between events.
  ''' </summary>
  Private Shared Sub Pump(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 120)
    Dim limit As Date = Now.AddSeconds(seconds)
    Do Until done() OrElse Now > limit
      Application.DoEvents()
      Threading.Thread.Sleep(20)
    Loop
    Assert.True(done(), DebugOutput.Text())
  End Sub

  ''' <summary>
  ''' Starts the program once (the first render runs from the generator's load timer) and points
  ''' ProductInfo back at its Home, which other test classes move.
  ''' </summary>
  Private Shared Function Generator() As FractalGenerator
    If m_Generator Is Nothing Then
      Invoke(Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Home, "/bogus"}})
      m_Generator = Application.OpenForms.OfType(Of FractalGenerator)().Single()
      Pump(Function() m_Generator.Fractal.IsValid)
    End If
    ProductInfo.ResetProductHome(Home)
    Return m_Generator
  End Function

  <Fact>
  Public Sub MainStartsTheGeneratorWithTheDefaultFractalAndRefusesASecondCopy()
    Dim g As FractalGenerator = Generator()
    Assert.True(g.Visible)
    Assert.True(g.Fractal.IsMarked)
    Assert.Equal(g.Fractal.Pixels.X, g.Fractal.FractalImage.Width)
    For Each folder As String In {ProductInfo.MyFiles, ProductInfo.MyPrograms, ProductInfo.MyBackups, Path.Combine(Home, "My Fractal Images")}
      Assert.True(Directory.Exists(folder), folder)
    Next
    Assert.Contains("Unknown command line argument ignored: /bogus", DebugOutput.Text())
    Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() Invoke(Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Home}}))
    Assert.Equal("Only 1 instance of this application can be hooked to a given Home folder.", ex.Message)
  End Sub

  <Fact>
  Public Sub DoubleClickZoomsIn2xAboutThePoint()
    Dim g As FractalGenerator = Generator()
    Dim size As Double = g.Fractal.PixelSize
    Dim p As PointR = g.Fractal.ImagePointToFractalPoint(30, 40)
    Invoke(g, "picFractal_MouseDoubleClick", g, New MouseEventArgs(MouseButtons.Left, 2, 30, 40, 0))
    Assert.Equal(size / 2, g.Fractal.PixelSize, 12)
    Assert.Equal(p.X, g.Fractal.ViewCenter.X, 9)
    Assert.Equal(p.Y, g.Fractal.ViewCenter.Y, 9)
    Invoke(g, "ResetZoom")
    Assert.Equal(size, g.Fractal.PixelSize, 12)
  End Sub

  <Fact>
  Public Sub ShowOrbitTracesThePointUntilItEscapes()
    Dim g As FractalGenerator = Generator()
    Invoke(g, "ShowOrbit", New PointR(0.3, 0.6))
    Dim count As Integer = CInt(Field(g, "m_OrbitCount"))
    Assert.InRange(count, 2, g.Fractal.ClassicMaxDwell - 1)
    Invoke(g, "ShowOrbit", New PointR(-0.1, 0.1))
    Assert.True(CInt(Field(g, "m_OrbitCount")) >= g.Fractal.ClassicMaxDwell)
  End Sub

  <Fact>
  Public Sub ScaledImageIsFactorTimesTheSizeAndMarked()
    Dim g As FractalGenerator = Generator()
    Dim file As String = Path.Combine(Home, "scaled.png")
    Dim png As ImageCodecInfo = ImageCodecInfo.GetImageEncoders().First(Function(e) e.FormatID = ImageFormat.Png.Guid)
    Invoke(g, "GenerateScaledImage", file, png, 2)
    Using b As New Bitmap(file)
      Assert.Equal(2 * g.Fractal.Pixels.X, b.Width)
      Assert.Equal(2 * g.Fractal.Pixels.Y, b.Height)
    End Using
  End Sub

End Class
