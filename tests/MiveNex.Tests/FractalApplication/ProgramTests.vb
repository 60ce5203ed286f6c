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

  ''' <summary>
  ''' Not ReadOnly: Generator sets it on every call from the running program's global state path.
  ''' </summary>
  Private Shared Home As String

  ''' <summary>
  ''' The running program's generator, or the program started as Main starts it (the first render runs
  ''' from the generator's load timer). ProductInfo, which other test classes move, is pointed back at
  ''' the program's Home, the folder of its global state file.
  ''' </summary>
  Private Shared Function Generator() As FractalGenerator
    ' The program is started once and then reused by later tests, since a second start on the same
    ' Home is refused.
    Dim g As FractalGenerator = Application.OpenForms.OfType(Of FractalGenerator)().FirstOrDefault()
    If g Is Nothing Then
      ' InitializeApplication takes one argument, a string array like Main's args, giving a fresh
      ' Home.
      [Call](Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Path.Combine(Path.GetTempPath(), "MiveNexApp" & Guid.NewGuid().ToString("N"))}})
      g = Application.OpenForms.OfType(Of FractalGenerator)().Single()
      ' Waits for the first render, which runs from the load timer.
      Pump(Function() g.Fractal.IsValid)
    End If
    ' Home is taken from the folder of the program's global state file, so it is right even when
    ' the program was started by another test class.
    Home = Path.GetDirectoryName(CStr(Fld(StartUpType.GetField("appGlobalState", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), "m_Path")))
    ProductInfo.ResetProductHome(Home)
    Return g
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
    ' A second start on the same Home throws; the unknown "/bogus" argument is still logged.
    Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() [Call](Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Home, "/bogus"}}))
    Assert.Equal("Only 1 instance of this application can be hooked to a given Home folder.", ex.Message)
    Assert.Contains("Unknown command line argument ignored: /bogus", DebugOutput.Text())
  End Sub

  <Fact>
  Public Sub ASecondProcessOnTheSameHomeIsRefused()
    ' The program in this process is closed first, so the refusal can only come from the other
    ' process.
    CloseProgram()
    Dim other As String = Path.Combine(Path.GetTempPath(), "MiveNexApp" & Guid.NewGuid().ToString("N"))
    Dim first As Process = Process.Start("mono", String.Format("""{0}"" ""/home:{1}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MiveNex.exe"), other))
    Try
      Pump(Function() Directory.Exists(other))   ' the first copy makes its Home once it holds the lock
      Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() [Call](Nothing, "InitializeApplication", New Object() {New String() {"/home:" & other}}))
      Assert.Equal("Only 1 instance of this application can be hooked to a given Home folder.", ex.Message)
    Finally
      ' Killed in Finally, so the other process never outlives the test.
      first.Kill()
    End Try
  End Sub

  <Fact>
  Public Sub DoubleClickZoomsIn2xAboutThePoint()
    Dim g As FractalGenerator = Generator()
    Dim size As Double = g.Fractal.PixelSize
    Dim p As PointR = g.Fractal.ImagePointToFractalPoint(30, 40)
    [Call](g, "picFractal_MouseDoubleClick", g, New MouseEventArgs(MouseButtons.Left, 2, 30, 40, 0))
    ' Pixel size halves, and the fractal point under pixel (30, 40) becomes the view centre,
    ' within 12 and 9 decimal places.
    Assert.Equal(size / 2, g.Fractal.PixelSize, 12)
    Assert.Equal(p.X, g.Fractal.ViewCenter.X, 9)
    Assert.Equal(p.Y, g.Fractal.ViewCenter.Y, 9)
    ' ResetZoom brings the pixel size back to its value before the double click.
    [Call](g, "ResetZoom")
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
    ' A new fractal of the given type replaces the current one, and Go draws it directly instead
    ' of waiting for a timer.
    g.Reset(f, "")
    [Call](g, "Go", False)
    Assert.True(g.Fractal.IsValid, DebugOutput.Text())
    Assert.True(g.Fractal.IsMarked)
    Assert.Equal(type, g.Fractal.Type)
  End Sub

  <Fact>
  Public Sub ClosingTheLastWindowSavesStateAndBacksUpMyPrograms()
    Dim g As FractalGenerator = Generator()
    ' A file in My Programs gives the backup something to copy; Single then requires exactly one
    ' copy anywhere under My Backups.
    File.WriteAllText(Path.Combine(ProductInfo.MyPrograms, "p.xml"), "<Fractal/>")
    CloseProgram()
    Assert.True(g.IsDisposed)
    Assert.True(File.Exists(Path.Combine(Home, "My Global State.xml")))
    Assert.Single(Directory.GetFiles(ProductInfo.MyBackups, "p.xml", SearchOption.AllDirectories))
  End Sub

  <Fact>
  Public Sub StartWithMyMacrosNotCompilingShowsTheMessageAndStaysOpen()
    ' Closed first, so the start below is a fresh program that must load My Macros.
    CloseProgram()
    Dim my As ComplexExpr.ComplexExprMacros = ComplexExpr.ComplexExprMacros.MyMacros()
    Dim source As String = my.Source
    ' My Macros gets unbalanced source and is marked invalid; DebugOutput is cleared so Pump waits
    ' for this start's own message.
    my.Reset("half(x) = (x/2")
    my.IsValid = False
    DebugOutput.Clear()
    Try
      [Call](Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Path.Combine(Path.GetTempPath(), "MiveNexApp" & Guid.NewGuid().ToString("N"))}})
      Dim g As FractalGenerator = Application.OpenForms.OfType(Of FractalGenerator)().Single()
      Pump(Function() DebugOutput.Text().Contains("My Macros must compile error free prior to use."))
      Application.DoEvents()
      Assert.False(g.IsDisposed)
      Assert.False(g.Fractal.IsValid)
    Finally
      my.Reset(source)
      ComplexExpr.CompileMacros(my)
      CloseProgram()
    End Try
  End Sub

  <Fact>
  Public Sub ObjectBrowsersOpenEachCollectionWithEditorsAndSaveNewObjects()
    Dim g As FractalGenerator = Generator()
    For Each kind As String In {"m_BuiltInBrowsers", "m_MyBrowsers"}
      For Each b As Object In CType(GetType(FractalGenerator).GetField(kind, BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), Array)
        ' Each browser entry's click handler is run with the entry as sender; the browser it opens
        ' is the last open ObjectBrowser.
        [Call](b, "BrowseClick", b, EventArgs.Empty)
        Dim ob As ObjectBrowser = Application.OpenForms.OfType(Of ObjectBrowser)().Last()
        Dim list As ListBox = CType(ob.Controls.Find("lstObjs", True).Single(), ListBox)
        ' Only user collections get a new object, so their browsers have something to save.
        If kind = "m_MyBrowsers" Then [Call](ob, "HandleCommand_New")
        For i As Integer = 0 To list.Items.Count - 1
          list.ClearSelected()
          list.SelectedIndex = i
          ' CodeView twice for each item switches that item's editor to code and back.
          [Call](ob, "HandleCommand_CodeView")
          [Call](ob, "HandleCommand_CodeView")
        Next
        Dim accessor As IObjectAccessor = ob.Accessor()
        ob.Close()
        Assert.True(ob.IsDisposed)
        ' Closing a user browser leaves its file at the accessor's path.
        If kind = "m_MyBrowsers" Then Assert.True(File.Exists(accessor.Path()), accessor.Path())
      Next
    Next
  End Sub

End Class
