Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MiveNex.FractalApplication
Imports MiveNex.FractalTools
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' The generator's File > Register Product, Tools and Help menus, driven through its handlers and
''' the dialogs they open, answered as a user answers them; the outside programs are stubs/ on PATH.
''' </summary>
<Collection("FractalTools")>
Public Class ToolsTests

  Private Shared Home As String
  ''' <summary>
  ''' One log folder for each run; it is passed to the outside programs through MIVENEX_STUB_LOG.
  ''' </summary>
  Private Shared ReadOnly StubLog As String = Path.Combine(Path.GetTempPath(), "MiveNexStubs" & Guid.NewGuid().ToString("N"))

  ''' <summary>
  ''' Answers the next modal window of the kind from the message loop: answer gets the form and its
  ''' text (the message, for a message box).
  ''' </summary>
  Private Shared Sub WhenShown(ByVal kind As String, ByVal answer As Action(Of Form, String))
    ' Unlike Answer, this returns at once. The timer keeps polling through the message loop until
    ' a matching modal window opens, then answers it once.
    Dim t As New Timer With {.Interval = 100}
    AddHandler t.Tick, Sub()
                         ' The last open form that is modal, visible and still unanswered, with
                         ' DialogResult None, and whose type name, without namespace, is kind.
                         Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso x.DialogResult = DialogResult.None AndAlso x.GetType().Name = kind)
                         If f Is Nothing Then Return
                         t.Stop()
                         ' A message box keeps its message in the non-public field msgbox_text;
                         ' any other form passes its title instead.
                         Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                         answer(f, If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                       End Sub
    t.Start()
  End Sub

  ''' <summary>Answers the next message box with OK and returns its text through said.</summary>
  Private Shared Sub MessageOk(ByVal said As List(Of String))
    ' Setting DialogResult to OK closes the modal message box.
    WhenShown("MessageBoxForm", Sub(f, text)
                                  said.Add(text)
                                  f.DialogResult = DialogResult.OK
                                End Sub)
  End Sub

  ''' <summary>
  ''' The program's running generator, or one started on a fresh Home (a second program in the process
  ''' would leave the first one's debug window listening), with the stand-ins first on PATH.
  ''' </summary>
  Private Shared Function Generator() As FractalGenerator
    Directory.CreateDirectory(StubLog)
    Environment.SetEnvironmentVariable("MIVENEX_STUB_LOG", StubLog)
    ' The outside programs' folder sits five levels above the test binaries.
    Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs"))
    ' They go first on PATH so they are found before any real program; the StartsWith check keeps
    ' repeated calls from adding them again.
    If Not Environment.GetEnvironmentVariable("PATH").StartsWith(stubs) Then Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    Dim g As FractalGenerator = Application.OpenForms.OfType(Of FractalGenerator)().FirstOrDefault()
    If g Is Nothing Then
      Home = Path.Combine(Path.GetTempPath(), "MiveNexTools" & Guid.NewGuid().ToString("N"))
      [Call](Nothing, "InitializeApplication", New Object() {New String() {"/home:" & Home}})
      g = Application.OpenForms.OfType(Of FractalGenerator)().Single()
    ElseIf Home Is Nothing Then
      Home = ProductInfo.Home
    End If
    ProductInfo.ResetProductHome(Home)
    ' Every test starts only once the current fractal is rendered.
    Pump(Function() g.Fractal IsNot Nothing AndAlso g.Fractal.IsValid)
    Return g
  End Function

  Private Shared Function Click(ByVal f As Form, ByVal button As String) As Form
    ' The button is found by name anywhere in the form, and Single requires exactly one; the form
    ' is returned so calls can be chained.
    CType(f.Controls.Find(button, True).Single(), Button).PerformClick()
    Return f
  End Function

  Private Shared Function StubRequests(ByVal name As String, ByVal waitFor As String) As String
    ' The stand-in runs on its own, so its log is read once it holds what is waited for.
    Dim p As String = Path.Combine(StubLog, name)
    ' The outside program runs on its own, so this polls until its log holds waitFor; the log is
    ' returned whole.
    Pump(Function() File.Exists(p) AndAlso File.ReadAllText(p).Contains(waitFor), 10)
    Return File.ReadAllText(p)
  End Function

  ''' <summary>
  ''' The first data set holds all four lines, with two spaces after "Registered User:", yet loads
  ''' the name "Someone" and is refused as invalid. The second lacks two lines, so nothing loads,
  ''' the name stays "Unregistered" and it is refused as incomplete.
  ''' </summary>
  <Theory>
  <InlineData("Registered User:  Someone" & vbCrLf & "Email Address: a@b.example" & vbCrLf & "Registration ID: 1-2-3-4" & vbCrLf & "License Key: 5-6-7-8", "Someone", "The licensing information is not valid.")>
  <InlineData("Registered User: Someone" & vbLf & "License Key: 5-6-7-8", "Unregistered", "The Clipboard does not contain complete licensing information.")>
  Public Sub RegisterProductLoadsTheClipboardAndRefusesAWrongKey(ByVal clip As String, ByVal user As String, ByVal message As String)
    Dim g As FractalGenerator = Generator()
    Clipboard.SetText(clip)
    Dim said As New List(Of String), loaded As String = Nothing
    WhenShown("RegisterProduct", Sub(d, t)
                                   ' The message answer is armed before Load, since Load may show
                                   ' the message itself. When it does not, OK checks the loaded
                                   ' values and shows it instead; either way one armed answer
                                   ' takes the one message.
                                   MessageOk(said)
                                   Click(d, "cmdLoad")
                                   loaded = d.Controls.Find("txtRegisteredUser", True).Single().Text
                                   ' Loaded values are checked with OK, which the same answer takes.
                                   If said.Count = 0 Then Click(d, "cmdOk")
                                   Click(d, "cmdCancel")
                                 End Sub)
    [Call](g, "HandleCommand_RegisterProduct")
    Assert.Equal(user, loaded)
    ' Exactly one message was shown, and it is the expected one.
    Assert.Equal({message}, said)
    Assert.True(g.Fractal.IsMarked)
  End Sub

  <Fact>
  Public Sub PreviewZoomsGrowsStopsSavesAndOpensANewWindow()
    Dim g As FractalGenerator = Generator()
    ' Previews are saved into My Files, where the check below looks.
    GlobalState.PreviewFolder = ProductInfo.MyFiles
    [Call](g, "PreviewFractal")
    Dim preview As FractalPreview = Application.OpenForms.OfType(Of FractalPreview)().Single()
    Pump(Function() CType(Fld(preview, "m_Preview"), Fractal).IsValid)
    ' Presses a toolbar button through the preview's click handler, using the ToolBarButton held
    ' in the named field.
    Dim press As Action(Of String) = Sub(b) [Call](preview, "tbToolbar_ButtonClick", preview, New ToolBarButtonClickEventArgs(CType(Fld(preview, b), ToolBarButton)))
    Dim magnification As Double = CType(Fld(preview, "m_Preview"), Fractal).Magnification
    press("tbZoomIn")
    ' Zooming in multiplies the magnification by 4/3; a magnification of 1.5 becomes 2.
    Assert.Equal(magnification * 4 / 3, CType(Fld(preview, "m_Preview"), Fractal).Magnification, 9)
    Dim width As Integer = CType(Fld(preview, "m_Preview"), Fractal).Pixels.X
    ' Grow then Shrink return to the first width, and the picture and the window's client area
    ' follow the image.
    press("tbGrow")
    Assert.True(CType(Fld(preview, "m_Preview"), Fractal).Pixels.X > width)
    press("tbShrink")
    Assert.Equal(width, CType(Fld(preview, "m_Preview"), Fractal).Pixels.X)
    Assert.Equal(width, preview.Controls.Find("picFractal", True).Single().Width)
    Assert.Equal(width, preview.ClientSize.Width)   ' the window shrinks with the image
    press("tbSave")
    Assert.NotEmpty(Directory.GetFiles(ProductInfo.MyFiles, "New Fractal *.xml"))
    Dim generators As Integer = Application.OpenForms.OfType(Of FractalGenerator)().Count()
    ' Clicking the picture opens one new generator showing the preview's fractal at its zoomed
    ' magnification.
    [Call](preview, "picFractal_Click", preview, EventArgs.Empty)
    Dim opened As FractalGenerator = Application.OpenForms.OfType(Of FractalGenerator)().Last()
    Assert.Equal(generators + 1, Application.OpenForms.OfType(Of FractalGenerator)().Count())
    Assert.Equal(magnification * 4 / 3, opened.Fractal.Magnification, 9)
    opened.Close()
    ' After Stop, zooming out changes the view without rendering it, so the preview is not valid
    ' and Save is disabled.
    press("tbStop")
    press("tbZoomOut")
    Assert.False(CType(Fld(preview, "m_Preview"), Fractal).IsValid)
    Assert.False(CType(Fld(preview, "tbSave"), ToolBarButton).Enabled)
    preview.Close()
  End Sub

  <Fact>
  Public Sub ScaledImageIsSavedAtTheChosenFactor()
    Dim g As FractalGenerator = Generator()
    Dim scaled As String = Path.Combine(Home, "scaled.png")
    Dim size As Drawing.Size = g.Fractal.FractalImage.Size
    Dim frame As MiveNex.ImageTools.ImageRGB = g.Fractal.BorderColor
    ' An opaque green frame, compared below with Color.Lime.
    g.Fractal.BorderColor = MiveNex.ImageTools.ImageRGB.FromHexString("00FF00FF")
    ' The filter index is one-based, hence the + 1 on the PNG encoder's position in MyEncoders.
    GlobalState.ImageFilterIndex = Array.FindIndex(CommonTools.MyEncoders(), Function(e) e.FormatID = Imaging.ImageFormat.Png.Guid) + 1
    ' Answers the save dialog. The scale dialog's answer is armed inside it, before Save is
    ' pressed, since that dialog opens only after the save dialog is answered.
    WhenShown("DialogForm", Sub(d, t)
                              Dim save As Object = d.GetType().GetField("owner", Flags).GetValue(d)
                              StopThumbnails(save)
                              WhenShown("GenerateScaledImage", Sub(p, pt)
                                                                 ' The second entry of the list is the factor 3
                                                                 ' checked below.
                                                                 CType(p.Controls.Find("cboScaleFactor", True).Single(), ComboBox).SelectedIndex = 1
                                                                 Click(p, "cmdOk")
                                                               End Sub)
                              CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(save), ComboBox).Text = scaled
                              CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(save), Button).PerformClick()
                            End Sub)
    [Call](g, "menuToolsGenerateScaledImage_Click", g, EventArgs.Empty)
    Assert.Equal(3, GlobalState.ImageScaleFactor)
    Using b As New Bitmap(scaled)
      ' Each side is three times as long. For a 200 by 150 image the file is 600 by 450, and the
      ' checks read (1, 150) on the left edge and (200, 75) on the seam between the first two cell
      ' columns.
      Assert.Equal(New Drawing.Size(3 * size.Width, 3 * size.Height), b.Size)
      ' The frame goes round the whole image, not round each cell.
      Assert.Equal(Drawing.Color.Lime.ToArgb(), b.GetPixel(1, size.Height).ToArgb())
      Assert.NotEqual(Drawing.Color.Lime.ToArgb(), b.GetPixel(size.Width, size.Height \ 2).ToArgb())
    End Using
    ' The frame colour and a scale factor of 2 are put back for later tests.
    g.Fractal.BorderColor = frame
    GlobalState.ImageScaleFactor = 2
  End Sub

  <Fact>
  Public Sub ImageSetRendersTheFolderAndAsksTheOSToShutDown()
    Dim g As FractalGenerator = Generator()
    Dim folder As String = Path.Combine(Home, "set")
    Directory.CreateDirectory(folder)
    ' AutoSave writes one.png together with one.xml; a copy of one.xml becomes a second fractal.
    ' other.xml is not a fractal file and must give no image, and one.png is deleted so both
    ' images come from the set.
    g.AutoSave(Path.Combine(folder, "one.png"))
    Dim width As Integer = g.Fractal.Pixels.X
    File.Copy(Path.Combine(folder, "one.xml"), Path.Combine(folder, "two.xml"))
    File.WriteAllText(Path.Combine(folder, "other.xml"), "<Other/>")
    File.Delete(Path.Combine(folder, "one.png"))
    GlobalState.ImageFilterIndex = Array.FindIndex(CommonTools.MyEncoders(), Function(e) e.FormatID = Imaging.ImageFormat.Png.Guid) + 1
    Dim seconds As New List(Of String)
    WhenShown("GenerateImageSet", Sub(d, t)
                                    d.Controls.Find("txtFolder", True).Single().Text = folder
                                    CType(d.Controls.Find("chkShutdown", True).Single(), CheckBox).Checked = True
                                    ' Armed inside the set dialog's answer: the shutdown prompt
                                    ' appears only after the set is rendered. Its first seconds
                                    ' label is recorded and the countdown is cut to 2.
                                    WhenShown("ShutdownPrompt", Sub(p, pt)
                                                                  seconds.Add(p.Controls.Find("lblSeconds", True).Single().Text)
                                                                  p.GetType().GetField("SecondsRemaining", Flags).SetValue(p, 2)
                                                                End Sub)
                                    Click(d, "cmdOk")
                                  End Sub)
    [Call](g, "HandleCommand_GenerateImageSet")
    ' Exactly one.png and two.png, compared in sorted order.
    Assert.Equal({"one.png", "two.png"}, Directory.GetFiles(folder, "*.png").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    Using b As New Bitmap(Path.Combine(folder, "two.png"))
      Assert.Equal(width, b.Width)
    End Using
    Assert.Equal(folder, GlobalState.BatchFolder)
    ' The prompt was shown once, starting from 30 seconds.
    Assert.Equal({"30"}, seconds)
    Assert.Contains("shutdown -s -f -t 15", StubRequests("shutdown-requests.log", "shutdown"))
    ' Shutting down closes the generator, so the program is ended and the next test starts a fresh
    ' one.
    Assert.True(g.IsDisposed)
    EndProgram()
  End Sub

  <Theory>
  <InlineData(FractalGenerator.ImageSizeConstraint.ResetSmallestDimension)>
  <InlineData(FractalGenerator.ImageSizeConstraint.ResetLargestDimension)>
  Public Sub ImageSetGivesTheConstrainedSideTheSize(ByVal constraint As FractalGenerator.ImageSizeConstraint)
    Dim g As FractalGenerator = Generator()
    Dim folder As String = Path.Combine(Home, "size" & CInt(constraint))
    Directory.CreateDirectory(folder)
    g.AutoSave(Path.Combine(folder, "one.png"))
    File.Delete(Path.Combine(folder, "one.png"))
    Dim p As Geometry.PointI = g.Fractal.Pixels
    Dim png As Imaging.ImageCodecInfo = CommonTools.MyEncoders().First(Function(e) e.FormatID = Imaging.ImageFormat.Png.Guid)
    ' Called directly with the dialog's choices: a size of 100 pixels and the given constraint.
    [Call](g, "GenerateImageSet", folder, png, constraint, 100, False, Fractal.OverSamplingMode.None)
    ' The width takes the size when it is the constrained side. For 300 by 200 pixels,
    ' ResetLargestDimension gives 100 by 67 and ResetSmallestDimension gives 150 by 100; a square
    ' gives 100 by 100.
    Dim xGetsSize As Boolean = If(constraint = FractalGenerator.ImageSizeConstraint.ResetLargestDimension, p.X > p.Y, p.X < p.Y)
    Using b As New Bitmap(Path.Combine(folder, "one.png"))
      Assert.Equal(If(xGetsSize, New Size(100, CInt(100 * p.Y / p.X)), New Size(CInt(100 * p.X / p.Y), 100)), b.Size)
    End Using
  End Sub

  <Theory>
  <InlineData("missing", "The folder ({0}) does not exist.")>
  <InlineData("empty", "The folder ({0}) contains no fractal properties files.")>
  Public Sub ImageSetReportsAFolderItCannotUse(ByVal name As String, ByVal message As String)
    Dim g As FractalGenerator = Generator()
    Dim folder As String = Path.Combine(Home, name)
    If name = "empty" Then Directory.CreateDirectory(folder)
    Dim said As New List(Of String)
    MessageOk(said)
    ' The missing folder is never created, while the empty one exists with no fractal files; each
    ' gives one message that names the folder.
    [Call](g, "GenerateImageSet", folder, CommonTools.MyEncoders()(0), FractalGenerator.ImageSizeConstraint.None, 600, False, Fractal.OverSamplingMode.None)
    Assert.Equal({String.Format(message, folder)}, said)
  End Sub

  <Fact>
  Public Sub ToolsClearCachesAndBackUpMyPrograms()
    Dim g As FractalGenerator = Generator()
    ' Rendering first so there is sample data to clear.
    [Call](g, "Go", False)
    Assert.True(g.Fractal.SamplesOk)
    [Call](g, "menuToolsClearSampleData_Click", g, EventArgs.Empty)
    Assert.False(g.Fractal.SamplesOk)
    Dim texture As String = Path.Combine(Home, "texture.png")
    Using b As New Bitmap(4, 4)
      b.Save(texture, Imaging.ImageFormat.Png)
    End Using
    Dim cached As Object = ImageTools.TextureCache.LoadImage(texture)
    ' The cache returns the same image object for the same file until it is cleared, and a new one
    ' after.
    Assert.Same(cached, ImageTools.TextureCache.LoadImage(texture))
    [Call](g, "menuToolsClearTextureCache_Click", g, EventArgs.Empty)
    Assert.NotSame(cached, ImageTools.TextureCache.LoadImage(texture))
    File.WriteAllText(Path.Combine(ProductInfo.MyPrograms, "tools.xml"), "<Fractal/>")
    Dim before As Integer = Directory.GetFiles(ProductInfo.MyBackups, "tools.xml", SearchOption.AllDirectories).Length
    Threading.Thread.Sleep(1100)
    [Call](g, "menuToolsBackupMyPrograms_Click", g, EventArgs.Empty)
    ' The backup adds exactly one more copy of tools.xml under My Backups.
    Assert.Equal(before + 1, Directory.GetFiles(ProductInfo.MyBackups, "tools.xml", SearchOption.AllDirectories).Length)
  End Sub

  <Fact>
  Public Sub OptionsAreSavedAndUsedByThePreview()
    Dim g As FractalGenerator = Generator()
    Dim folder As String = Path.Combine(Home, "previews")
    Directory.CreateDirectory(folder)
    Dim png As Integer = Array.FindIndex(CommonTools.MyEncoders(), Function(e) e.FormatID = Imaging.ImageFormat.Png.Guid)
    WhenShown("FractalOptions", Sub(d, t)
                                  d.Controls.Find("txtPreviewFolder", True).Single().Text = folder
                                  CType(d.Controls.Find("cboImageFormat", True).Single(), ComboBox).SelectedIndex = png
                                  ' Set through CObj, so Value is resolved at run time on whatever
                                  ' control type holds the indent.
                                  CObj(d.Controls.Find("txtSpacesToIndent", True).Single()).Value = 4
                                  Click(d, "cmdOk")
                                End Sub)
    [Call](g, "menuToolsOptions_Click", g, EventArgs.Empty)
    ' Options are saved, then the shared values are changed and loaded back; getting 4 and the
    ' folder again shows the OK button stored them in the global state.
    Dim state As New GlobalState
    state.Save()
    GlobalState.SpacesToIndent = 2 : GlobalState.PreviewFolder = ProductInfo.MyFiles
    state.LoadXML()
    Assert.Equal(4, GlobalState.SpacesToIndent)
    Assert.Equal(folder, GlobalState.PreviewFolder)
    [Call](g, "PreviewFractal")
    Dim preview As FractalPreview = Application.OpenForms.OfType(Of FractalPreview)().Last()
    Pump(Function() CType(Fld(preview, "m_Preview"), Fractal).IsValid)
    ' The preview is saved into the chosen folder, in the chosen PNG format.
    [Call](preview, "tbToolbar_ButtonClick", preview, New ToolBarButtonClickEventArgs(CType(Fld(preview, "tbSave"), ToolBarButton)))
    Assert.Single(Directory.GetFiles(folder, "New Fractal *.png"))
    preview.Close()
    ' The shared options are put back for later tests.
    GlobalState.PreviewFolder = ProductInfo.MyFiles : GlobalState.SpacesToIndent = 2
  End Sub

  <Fact>
  Public Sub HelpPagesOpenInTheBrowserAndAboutShowsTheUnregisteredUser()
    Dim g As FractalGenerator = Generator()
    For Each item As String In {"OpenDocumentation", "OpenSitemap", "Tutorials", "Examples"}
      ' Handler names are built as menuHelp + item + _Click; each opens a page in the outside
      ' browser.
      [Call](g, "menuHelp" & item & "_Click", g, EventArgs.Empty)
    Next
    ' Waits for the last page asked for, then checks that all four paths are in the log.
    Dim log As String = StubRequests("browser-requests.log", "examples.htm")
    For Each page As String In {"/appwin/frwin.htm", "/sitemap.htm", "/tutorial/intro.htm", "/tutorial/examples/examples.htm"}
      Assert.Contains(page, log)
    Next
    Dim shown As String = Nothing
    WhenShown("AboutDialog", Sub(d, t)
                               ' Waits inside the answer until the user name label is shown, then
                               ' reads it together with the version line.
                               Pump(Function() d.Controls.Find("lblUserName", True).Single().Visible, 10)
                               shown = d.Controls.Find("lblUserName", True).Single().Text & "|" & d.Controls.Find("lblLine3", True).Single().Text
                               Click(d, "cmdOK")
                             End Sub)
    [Call](g, "menuHelpAboutMiveNex_Click", g, EventArgs.Empty)
    ' The user is unregistered, and the third line shows the product version.
    Assert.Equal("Unregistered|Version " & ProductInfo.Version, shown)
  End Sub

End Class
