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

  Private Shared Home As String
  Private Shared ReadOnly StartUpType As Type = GetType(FractalGenerator).Assembly.GetType("MiveNex.FractalApplication.StartUp")

  Private Shared Function Invoke(ByVal target As Object, ByVal name As String, ParamArray ByVal args() As Object) As Object
    Dim t As Type = If(target Is Nothing, StartUpType, target.GetType())
    Dim m As MethodInfo = t.GetMethods(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
    Try
      Return m.Invoke(target, args)
    Catch ex As TargetInvocationException
      Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
      Throw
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
  ''' The running program's generator, or the program started as Main starts it (the first render runs
  ''' from the generator's load timer). ProductInfo, which other test classes move, is pointed back at
  ''' the program's Home, the folder of its global state file.
  ''' </summary>
  Private Shared Function Generator() As FractalGenerator
    Dim g As FractalGenerator = Application.OpenForms.OfType(Of FractalGenerator)().FirstOrDefault()
    If g Is Nothing Then
      Invoke(Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Path.Combine(Path.GetTempPath(), "MiveNexApp" & Guid.NewGuid().ToString("N"))}})
      g = Application.OpenForms.OfType(Of FractalGenerator)().Single()
      Pump(Function() g.Fractal.IsValid)
    End If
    Home = Path.GetDirectoryName(CStr(Field(StartUpType.GetField("appGlobalState", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), "m_Path")))
    ProductInfo.ResetProductHome(Home)
    Return g
  End Function

  ''' <summary>
  ''' After the last window closed the program ends its message loop when idle; the test host's loop
  ''' goes on, so that request is withdrawn and the next test can start the program again.
  ''' </summary>
  Private Shared Sub EndProgram()
    Dim exitWhenIdle As MethodInfo = StartUpType.GetMethod("ExitWhenIdle", BindingFlags.Static Or BindingFlags.NonPublic)
    RemoveHandler Application.Idle, CType([Delegate].CreateDelegate(GetType(EventHandler), exitWhenIdle), EventHandler)
    ' The ended program's debug window stops listening, so the next start can hook a new one.
    Dim debug As Object = StartUpType.GetField("debugging", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
    debug.GetType().GetProperty("m_DebugOutput", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(debug, Nothing)
  End Sub

  <Fact>
  Public Sub MainStartsTheGeneratorWithTheDefaultFractalAndRefusesASecondCopy()
    Dim g As FractalGenerator = Generator()
    Assert.True(g.Visible)
    Assert.True(g.Fractal.IsMarked)
    Assert.Equal(g.Fractal.Pixels.X, g.Fractal.FractalImage.Width)
    For Each folder As String In {ProductInfo.MyFiles, ProductInfo.MyPrograms, ProductInfo.MyBackups, Path.Combine(Home, "My Fractal Images")}
      Assert.True(Directory.Exists(folder), folder)
    Next
    Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() Invoke(Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Home, "/bogus"}}))
    Assert.Equal("Only 1 instance of this application can be hooked to a given Home folder.", ex.Message)
    Assert.Contains("Unknown command line argument ignored: /bogus", DebugOutput.Text())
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

  <Theory>
  <InlineData(Fractal.FractalType.Orbital)>
  <InlineData(Fractal.FractalType.LSystem)>
  <InlineData(Fractal.FractalType.Classic)>
  Public Sub DisplayFractalRendersEachKindMarked(ByVal type As Fractal.FractalType)
    Dim g As FractalGenerator = Generator()
    Dim f As New Fractal
    f.Type = type
    g.Reset(f, "")
    Invoke(g, "Go", False)
    Assert.True(g.Fractal.IsValid, DebugOutput.Text())
    Assert.True(g.Fractal.IsMarked)
    Assert.Equal(type, g.Fractal.Type)
  End Sub

  <Fact>
  Public Sub ClosingTheLastWindowSavesStateAndBacksUpMyPrograms()
    Dim g As FractalGenerator = Generator()
    File.WriteAllText(Path.Combine(ProductInfo.MyPrograms, "p.xml"), "<Fractal/>")
    Invoke(Nothing, "CloseAllGenerators")
    EndProgram()
    Assert.True(g.IsDisposed)
    Assert.True(File.Exists(Path.Combine(Home, "My Global State.xml")))
    Assert.Single(Directory.GetFiles(ProductInfo.MyBackups, "p.xml", SearchOption.AllDirectories))
  End Sub

  <Fact>
  Public Sub StartWithMyMacrosNotCompilingShowsTheMessageAndStaysOpen()
    If Application.OpenForms.OfType(Of FractalGenerator)().Any() Then
      Invoke(Nothing, "CloseAllGenerators")
      EndProgram()
    End If
    Dim my As ComplexExpr.ComplexExprMacros = ComplexExpr.ComplexExprMacros.MyMacros()
    Dim source As String = my.Source
    my.Reset("half(x) = (x/2")
    my.IsValid = False
    DebugOutput.Clear()
    Try
      Invoke(Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Path.Combine(Path.GetTempPath(), "MiveNexApp" & Guid.NewGuid().ToString("N"))}})
      Dim g As FractalGenerator = Application.OpenForms.OfType(Of FractalGenerator)().Single()
      Pump(Function() DebugOutput.Text().Contains("My Macros must compile error free prior to use."))
      Application.DoEvents()
      Assert.False(g.IsDisposed)
      Assert.False(g.Fractal.IsValid)
    Finally
      my.Reset(source)
      ComplexExpr.CompileMacros(my)
      Invoke(Nothing, "CloseAllGenerators")
      EndProgram()
    End Try
  End Sub

  <Fact>
  Public Sub ObjectBrowsersOpenEachCollectionWithEditorsAndSaveNewObjects()
    Dim g As FractalGenerator = Generator()
    For Each kind As String In {"m_BuiltInBrowsers", "m_MyBrowsers"}
      For Each b As Object In CType(GetType(FractalGenerator).GetField(kind, BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), Array)
        Invoke(b, "BrowseClick", b, EventArgs.Empty)
        Dim ob As ObjectBrowser = Application.OpenForms.OfType(Of ObjectBrowser)().Last()
        Dim list As ListBox = CType(ob.Controls.Find("lstObjs", True).Single(), ListBox)
        If kind = "m_MyBrowsers" Then Invoke(ob, "HandleCommand_New")
        For i As Integer = 0 To list.Items.Count - 1
          list.ClearSelected()
          list.SelectedIndex = i
          Invoke(ob, "HandleCommand_CodeView")
          Invoke(ob, "HandleCommand_CodeView")
        Next
        Dim accessor As IObjectAccessor = ob.Accessor()
        ob.Close()
        Assert.True(ob.IsDisposed)
        If kind = "m_MyBrowsers" Then Assert.True(File.Exists(accessor.Path()), accessor.Path())
      Next
    Next
  End Sub

End Class
