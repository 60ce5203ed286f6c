Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MiveNex.FractalApplication
Imports MiveNex.FractalTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' The main window's File and View menus and the mouse tools, clicked as a user clicks them, on
''' the generator that StartUp opens (the one already running, or a new one on a fresh Home).
''' </summary>
<Collection("FractalTools")>
Public Class ViewTests
  Implements IClassFixture(Of ViewTests.Closer)

  ''' <summary>
  ''' Ends the program after the class, as closing its last window does, so later classes start their own.
  ''' </summary>
  Public Class Closer
    Implements IDisposable
    ''' <summary>
    ''' Runs once after every test in the class has finished, and acts only while a generator window
    ''' is still open. Clearing PromptForSave first means closing windows that hold unsaved changes
    ''' cannot stop on a save question.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      If Application.OpenForms.OfType(Of FractalGenerator)().Any() Then
        GlobalState.PromptForSave = False
        [Call](Nothing, "CloseAllGenerators")
        EndProgram()
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Folder shared by every test in the class. Generator sets it to a new temp folder whenever it
  ''' has to start the program itself; otherwise, while it is still Nothing, it takes the product
  ''' home already in use.
  ''' </summary>
  Private Shared Home As String

  ''' <summary>
  ''' Clicks a menu item or toolbar button of the window by its designer name.
  ''' </summary>
  Private Shared Sub Click(ByVal f As Form, ByVal name As String)
    ' Controls are found by their field name on the form. A MenuItem clicks itself, but a
    ' ToolBarButton has no click method, so its ToolBar's OnButtonClick is invoked with the button
    ' instead. Any other item type fails the cast.
    Dim item As Object = Fld(f, name)
    If TypeOf item Is MenuItem Then
      CType(item, MenuItem).PerformClick()
    Else
      Dim bar As ToolBar = CType(item, ToolBarButton).Parent
      [Call](bar, "OnButtonClick", New ToolBarButtonClickEventArgs(CType(item, ToolBarButton)))
    End If
  End Sub

  ''' <summary>
  ''' Answers the next modal window of the kind from the message loop.
  ''' </summary>
  Private Shared Function WhenShown(ByVal kind As String, ByVal answer As Action(Of Form, String)) As Timer
    ' The Windows Forms timer ticks on the UI thread, so it only fires while messages are being
    ' pumped, for example by the modal loop of the dialog it waits for. It must therefore be
    ' started before the click that opens that dialog.
    Dim t As New Timer With {.Interval = 100}
    AddHandler t.Tick, Sub()
                         ' Takes the newest open form that is modal, visible, not yet answered and
                         ' of the named type. The DialogResult check keeps a dialog that was
                         ' answered but has not closed yet from being answered twice.
                         Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso x.DialogResult = DialogResult.None AndAlso x.GetType().Name = kind)
                         If f Is Nothing Then Return
                         ' The timer is stopped before the answer runs, so each WhenShown call
                         ' answers at most one dialog, even if answering opens another dialog of
                         ' the same kind.
                         t.Stop()
                         ' When the form's type has a private msgbox_text field, its value is
                         ' passed to the answer; for any other form the window caption is passed.
                         Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                         answer(f, If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                       End Sub
    t.Start()
    ' The timer is returned so a caller can stop it if the dialog never appears, as the properties
    ' walk does.
    Return t
  End Function

  ''' <summary>
  ''' Returns the first open generator. When none exists, it starts the program through
  ''' StartUp.InitializeApplication with a /home argument and waits until the first fractal is
  ''' valid. Every call points the product home at Home and clears NotifyOnCompletion, so all tests
  ''' share one folder whichever test runs first.
  ''' </summary>
  Private Shared Function Generator() As FractalGenerator
    Dim g As FractalGenerator = Application.OpenForms.OfType(Of FractalGenerator)().FirstOrDefault()
    If g Is Nothing Then
      ' The GUID in N format is 32 hex digits with no dashes, which makes the folder name unique
      ' for each start.
      Home = Path.Combine(Path.GetTempPath(), "MiveNexView" & Guid.NewGuid().ToString("N"))
      Dim startUp As Type = GetType(FractalGenerator).Assembly.GetType("MiveNex.FractalApplication.StartUp")
      ' StartUp is reached through reflection with Flags. Its arguments are passed as a single
      ' String() holding the /home switch.
      startUp.GetMethod("InitializeApplication", Flags).Invoke(Nothing, New Object() {New String() {"/home:" & Home}})
      ' Single throws unless exactly one generator is open after the start.
      g = Application.OpenForms.OfType(Of FractalGenerator)().Single()
      Pump(Function() g.Fractal.IsValid)
    ElseIf Home Is Nothing Then
      Home = ProductInfo.Home
    End If
    ProductInfo.ResetProductHome(Home)
    GlobalState.NotifyOnCompletion = False
    Return g
  End Function

  ''' <summary>
  ''' Answers the next file dialog with the path (and the filter, counted from 1, when given).
  ''' </summary>
  Private Shared Sub WhenAsked(ByVal file As String, Optional ByVal filter As Integer = 0)
    WhenShown("DialogForm", Sub(f, t)
                              ' The shown form is a DialogForm, and its owner field holds the
                              ' FileDialog whose controls are filled in.
                              Dim d As FileDialog = Fld(f, "owner")
                              StopThumbnails(d)
                              ' The filter is counted from 1, so 0 leaves the current filter in
                              ' place; for example, filter 3 selects combo index 2.
                              If filter > 0 Then
                                CType(Fld(d, "fileTypeComboBox"), ComboBox).SelectedIndex = filter - 1
                                StopThumbnails(d)
                              End If
                              CType(Fld(d, "fileNameComboBox"), ComboBox).Text = file
                              CType(Fld(d, "openSaveButton"), Button).PerformClick()
                            End Sub)
  End Sub

  ''' <summary>
  ''' Arms an answer for the next dialog of the kind and returns a reader for the text that dialog
  ''' showed. The reader returns Nothing until the dialog has been answered, so it must be called
  ''' only after the click that opened the dialog has returned.
  ''' </summary>
  Private Shared Function Said(ByVal kind As String, ByVal answer As DialogResult) As Func(Of String)
    Dim text As String = Nothing
    WhenShown(kind, Sub(f, t)
                      text = t
                      ' Setting DialogResult on a modal form closes it and ends its ShowDialog
                      ' with that result.
                      f.DialogResult = answer
                    End Sub)
    Return Function() text
  End Function

  Private Shared Function Generators() As List(Of FractalGenerator)
    Return Application.OpenForms.OfType(Of FractalGenerator)().ToList()
  End Function

  ''' <summary>
  ''' Turning off the save prompt keeps the closes from waiting on a question. Generators returns a
  ''' separate list, so closing forms does not change the collection being walked.
  ''' </summary>
  Private Shared Sub CloseOthers(ByVal g As FractalGenerator)
    GlobalState.PromptForSave = False
    For Each other As FractalGenerator In Generators().Where(Function(x) x IsNot g)
      other.Close()
    Next
  End Sub

  <Fact>
  Public Sub DisplayCompileAllNewWindowAndCancel()
    Dim g As FractalGenerator = Generator()
    Dim f As New Fractal
    ' Resetting to a default Fractal gives the test the same starting point whatever earlier tests
    ' left in the window.
    g.Reset(f, "")
    ' The asserts run straight after the click, so they expect compiling and rendering to be
    ' finished when the menu handler returns.
    Click(g, "menuToolsCompileAll")
    Assert.True(g.Fractal.IsValid, DebugOutput.Text())
    Assert.True(g.Fractal.IsMarked)
    ' The new window is the last entry in OpenForms. Its fractal is waited for with Pump before it
    ' is compared with this one.
    Click(g, "tbGenerateNew")
    Dim other As FractalGenerator = Generators().Last()
    Assert.NotSame(g, other)
    Pump(Function() other.Fractal.IsValid)
    Assert.True(other.Fractal.Equals(g.Fractal))
    CloseOthers(g)
    ' A large render, stopped from the toolbar while it runs.
    g.Fractal.Pixels = New PointI(1600, 1200)
    g.Reset(g.Fractal.Clone(), "")
    Dim question As Func(Of String) = Nothing
    Dim t As New Timer With {.Interval = 300}
    ' The tick can only run while the render pumps messages. It arms the Yes answer before
    ' pressing Stop, because Stop raises the cancel question.
    AddHandler t.Tick, Sub()
                         t.Stop()
                         question = Said("MessageBoxForm", DialogResult.Yes)
                         Click(g, "tbStop")
                       End Sub
    t.Start()
    Click(g, "menuToolsGo")
    ' question() is read only after Go returns, by which time the cancel dialog has been answered.
    Assert.StartsWith("Are you sure you want to cancel", question())
    Assert.False(g.Fractal.IsValid)
    Assert.Equal("Ready", CType(Fld(g, "statusPanel"), StatusBarPanel).Text)
    ' A default fractal is rendered again, so the window holds a valid image for the tests that
    ' follow.
    g.Reset(New Fractal, "")
    Click(g, "menuToolsGo")
  End Sub

  <Fact>
  Public Sub NewWindowAndOpenOfEachFileKind()
    Dim g As FractalGenerator = Generator()
    ' The count is taken before the click because windows from earlier tests may still be open.
    Dim n As Integer = Generators().Count
    Click(g, "menuFileNew")
    Assert.Equal(n + 1, Generators().Count)
    CloseOthers(g)
    ' A fractal file opened into a new window.
    Dim fractalFile As String = Path.Combine(Home, "open.xml")
    ' 0.25 is saved and then this window is set back to 0, so finding 0.25 afterwards proves the
    ' value came from the file.
    g.Fractal.ViewAngle = 0.25
    g.AutoSave(fractalFile)
    g.Fractal.ViewAngle = 0
    WhenAsked(fractalFile)
    ' Answering No to the question makes the file open in a new window, which is the last
    ' generator in the list.
    Dim question As Func(Of String) = Said("MessageBoxForm", DialogResult.No)
    [Call](g, "HandleCommand_Open")
    Assert.StartsWith("This file contains fractal properties.", question())
    Assert.Equal(0.25, Generators().Last().Fractal.ViewAngle)
    CloseOthers(g)
    ' Or into this window, which shows it at once.
    WhenAsked(fractalFile)
    ' Answering Yes loads the file into this window, and IsValid straight afterwards shows that it
    ' was rendered during the command.
    Said("MessageBoxForm", DialogResult.Yes)
    [Call](g, "HandleCommand_Open")
    Assert.Equal(0.25, g.Fractal.ViewAngle)
    Assert.True(g.Fractal.IsValid)
    g.Fractal.ViewAngle = 0
    ' Macros, gradients (.xml and .ugr) and each object collection, from copies of their files.
    Dim macros As String = Path.Combine(Home, "m.xml")
    ' A file holding only an empty Macros element must still open in a MacroEditor that carries
    ' its path.
    File.WriteAllText(macros, "<Macros/>")
    WhenAsked(macros)
    [Call](g, "HandleCommand_Open")
    Assert.Contains(Application.OpenForms.OfType(Of MacroEditor)(), Function(e) e.Macros().Path = macros)
    Dim gradients As String = Path.Combine(Home, "g.xml")
    ' Saving the built-in gradients gives the file at least one entry, which the Count > 0 check
    ' relies on.
    ImageTools.GradientArray.BuiltInGradients.Save(gradients)
    WhenAsked(gradients)
    [Call](g, "HandleCommand_Open")
    Assert.Contains(Application.OpenForms.OfType(Of GradientBrowser)(), Function(b) b.Gradients().Path = gradients AndAlso b.Gradients().Count > 0)
    Dim ugr As String = Path.Combine(Home, "g.ugr")
    ' The .ugr text holds one named block with two nodes, so the browser must show exactly one
    ' gradient.
    File.WriteAllText(ugr, "blue {" & vbLf & "gradient:" & vbLf & " numnodes=2" & vbLf & " index=0 color=16711680" & vbLf & " index=399 color=255" & vbLf & "}" & vbLf)
    WhenAsked(ugr)
    [Call](g, "HandleCommand_Open")
    Assert.Contains(Application.OpenForms.OfType(Of GradientBrowser)(), Function(b) b.Gradients().Path = ugr AndAlso b.Gradients().Count = 1)
    ' m_MyBrowsers is a shared array on FractalGenerator. Each browser's file is saved, copied
    ' under a copy- prefix and opened again, so every collection kind goes through the Open
    ' command from a new path.
    For Each b As Object In CType(GetType(FractalGenerator).GetField("m_MyBrowsers", Flags).GetValue(Nothing), Array)
      Dim accessor As IObjectAccessor = CType(Fld(b, "m_Accessor"), IObjectAccessor)
      accessor.SaveToFile()
      Dim copy As String = Path.Combine(Home, "copy-" & Path.GetFileName(accessor.Path()))
      File.Copy(accessor.Path(), copy, True)
      WhenAsked(copy)
      [Call](g, "HandleCommand_Open")
      Assert.Contains(Application.OpenForms.OfType(Of ObjectBrowser)(), Function(o) o.Accessor().Path() = copy)
    Next
    ' A file that is not XML gets its message in the Error/Debug window.
    Dim bad As String = Path.Combine(Home, "bad.xml")
    File.WriteAllText(bad, "not xml")
    WhenAsked(bad)
    [Call](g, "HandleCommand_Open")
    ' No dialog is armed for this load, so the failure is checked only through the message in the
    ' debug text.
    Assert.Contains(String.Format("An error occurred while loading XML file '{0}'", bad), DebugOutput.Text())
  End Sub

  <Fact>
  Public Sub SavePropertiesAndImagesAndResetToDefaults()
    Dim g As FractalGenerator = Generator()
    g.Fractal.ViewAngle = 0.5
    ' Reset with a clone and Go give a valid render whose properties are then saved.
    g.Reset(g.Fractal.Clone(), "")
    Click(g, "menuToolsGo")
    Dim saved As String = Path.Combine(Home, "props.xml")
    WhenAsked(saved)
    Click(g, "menuFileSave")
    ' After saving, the caption takes the file's name without its extension.
    Assert.Equal("props - MiveNex", g.Text)
    Dim back As New Fractal
    ' Loading the file into a new Fractal and comparing it with Equals checks that the save kept
    ' every compared property.
    XMLTools.Load("Fractal", saved, Nothing, AddressOf back.Load)
    Assert.True(back.Equals(g.Fractal))
    ' Every offered image format, with Auto Save writing the properties beside each image.
    GlobalState.AutoSave = True
    Dim encoders() As Imaging.ImageCodecInfo = CommonTools.MyEncoders()
    For i As Integer = 1 To encoders.Length
      ' The extension comes from the codec's first pattern: "*.BMP;*.DIB" gives "*.BMP",
      ' Substring(2) drops "*.", and the result is "bmp", making image1.bmp. The index i is also
      ' passed as the 1-based filter, so the dialog's filters must be listed in MyEncoders order.
      Dim image As String = Path.Combine(Home, "image" & i & "." & encoders(i - 1).FilenameExtension.Split(";"c)(0).Substring(2).ToLower())
      WhenAsked(image, i)
      Click(g, "tbSaveImage")
      ' Image.FromFile keeps the file open until the image is disposed, hence the Using block.
      ' RawFormat.Guid must equal the codec's FormatID.
      Using b As Drawing.Image = Drawing.Image.FromFile(image)
        Assert.Equal(encoders(i - 1).FormatID, b.RawFormat.Guid)
      End Using
      Assert.True(File.Exists(Path.ChangeExtension(image, "xml")), image)
    Next
    GlobalState.AutoSave = False
    ' Reset must bring ViewAngle back to its default of 0 and leave the fractal rendered.
    Click(g, "menuFileReset")
    Assert.Equal(0, g.Fractal.ViewAngle)
    Assert.True(g.Fractal.IsValid)
  End Sub

  <Fact>
  Public Sub ResizeZoomInOutAndHome()
    Dim g As FractalGenerator = Generator()
    g.Reset(New Fractal, "")
    Click(g, "menuToolsGo")
    Dim size As Double = g.Fractal.PixelSize
    ' The resize dialog is a FractalViewport. It contains a nested control named viewport, whose X
    ' size box is set to 300 before OK is pressed.
    WhenShown("FractalViewport", Sub(f, t)
                                   Dim v As Control = f.Controls.Find("viewport", True).Single()
                                   CType(Fld(v, "txtImageSizeX"), Control).Text = "300"
                                   CType(Fld(f, "cmdOk"), Button).PerformClick()
                                 End Sub)
    Click(g, "menuViewResize")
    ' Both the stored size and the rendered image width must be 300, so resizing also renders the
    ' fractal.
    Assert.Equal(300, g.Fractal.Pixels.X)
    Assert.Equal(300, g.Fractal.FractalImage.Width)
    ' The baseline is taken after the resize, because PixelSize can change with the image size.
    size = g.Fractal.PixelSize
    ' Zooming in and then rendering must make each pixel cover less of the plane.
    Click(g, "tbZoomIn")
    Click(g, "tbGo")
    Assert.True(g.Fractal.PixelSize < size)
    ' Two zoom-outs, each rendered, must end with a pixel size larger than the baseline.
    Click(g, "menuViewZoomOut")
    Click(g, "menuToolsGo")
    Click(g, "menuViewZoomOut")
    Click(g, "menuToolsGo")
    Assert.True(g.Fractal.PixelSize > size)
    ' Home must restore the view that the resize left, matching the baseline to 9 decimal places.
    Click(g, "tbHome")
    Assert.Equal(size, g.Fractal.PixelSize, 9)
  End Sub

  <Fact>
  Public Sub MouseToolsGiveSamplePreviewJuliaOrbitAndPoint()
    Dim g As FractalGenerator = Generator()
    g.Reset(New Fractal, "")
    Click(g, "menuToolsGo")
    Dim pic As Control = CType(Fld(g, "picFractal"), Control)
    Dim info As FractalInformation = CType(Fld(g, "m_FractalInformation"), FractalInformation)
    Dim text As Control = info.Controls.OfType(Of Control)().First(Function(c) TypeOf c Is TextBoxBase)
    ' A single left press at image pixel (100, 120) is reused for every tool. OnMouseDown is
    ' invoked directly on the picture box.
    Dim mouse As New MouseEventArgs(MouseButtons.Left, 1, 100, 120, 0)
    [Call](pic, "OnMouseDown", mouse)
    ' With no tool chosen, a press reports the image location in the first text box of the
    ' information window.
    Assert.Contains("Location in image = (100, 120)", text.Text)
    ' With Preview Julia chosen, the same press must open exactly one FractalPreview whose fractal
    ' is a Julia equation.
    Click(g, "tbPreviewJulia")
    [Call](pic, "OnMouseDown", mouse)
    Dim preview As FractalPreview = Application.OpenForms.OfType(Of FractalPreview)().Single()
    Dim julia As Fractal = CType(Fld(preview, "m_Preview"), Fractal)
    Assert.True(julia.FractalEquation.IsJulia)
    ' The orbit of the point is drawn over the image.
    Click(g, "menuToolsShowOrbit")
    ' The fractal point 0.3 + 0.6i is turned into image coordinates and rounded by CInt, so the
    ' press lands on that point.
    Dim inside As PointR = g.Fractal.FractalPointToImagePoint(0.3, 0.6)
    [Call](pic, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, CInt(inside.X), CInt(inside.Y), 0))
    ' A nonzero orbit count, plus at least one pixel where the drawn picture box differs from the
    ' fractal image, shows the orbit is painted over the image.
    Assert.True(CInt(Fld(g, "m_OrbitCount")) > 0)
    Dim shown As New Bitmap(pic.Width, pic.Height)
    pic.DrawToBitmap(shown, New Rectangle(0, 0, pic.Width, pic.Height))
    Dim image As Bitmap = CType(g.Fractal.FractalImage, Bitmap)
    ' i runs over width times height, giving column i Mod width and row i \ width. For example,
    ' with width 300, i = 601 gives pixel (1, 2).
    Assert.Contains(Enumerable.Range(0, image.Width * image.Height), Function(i) shown.GetPixel(i Mod image.Width, i \ image.Width) <> image.GetPixel(i Mod image.Width, i \ image.Width))
    Click(g, "tbGetPoint")
    [Call](pic, "OnMouseDown", mouse)
    Dim p As PointR = g.Fractal.ImagePointToFractalPoint(100, 120)
    ' Expects text such as 0.5+1.25i, or 0.5-1.25i when the imaginary part is negative; Math.Abs
    ' keeps the sign from being printed twice.
    Assert.Equal(String.Format("{0}{1}{2}i", p.X, If(p.Y < 0, "-", "+"), Math.Abs(p.Y)), Clipboard.GetText())
    Click(g, "tbGetPoint")
  End Sub

  <Theory>
  <InlineData(Fractal.FractalType.Classic)>
  <InlineData(Fractal.FractalType.Orbital)>
  <InlineData(Fractal.FractalType.LSystem)>
  Public Sub PropertiesWindowOpensEachEditorOfTheKind(ByVal type As Fractal.FractalType)
    Dim g As FractalGenerator = Generator()
    ' For the classic type, one clone of every trap descriptor is added, along with 2x2
    ' oversampling, emboss, filter and a 6-pixel border, so the final render goes through all of
    ' these settings.
    Dim f As New Fractal With {.Type = type}
    If type = Fractal.FractalType.Classic Then
      ' One orbit trap of every kind, oversampled, with the post filters and a border.
      f.OrbitTrapProcessing = Fractal.ProcessingMode.ActivateControllers
      For Each trap As IOrbitTrap In OrbitTrapArray.TrapDescriptors()
        f.OrbitTrap.OrbitTrapArray.Add(New OrbitTrapArray.OrbitTrapItem(trap.Clone()))
      Next
      f.OverSampling = Fractal.OverSamplingMode.Sample2x2
      f.EmbossImage = True
      f.FilterImage = True
      f.BorderWidth = 6
    End If
    g.Reset(f, "")
    ' PATH is searched from the front, so a program in the stubs folder is found before others of
    ' the same name. MIVENEX_STUB_LOG names Home, where browser-requests.log is read later.
    Environment.SetEnvironmentVariable("MIVENEX_STUB_LOG", Home)
    Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(GetType(ViewTests).Assembly.Location, "../../../../../../stubs")) & ":" & Environment.GetEnvironmentVariable("PATH"))
    Click(g, "menuViewPropertiesWindow")
    Dim editor As FractalPropertiesEditor = CType(Fld(g, "m_FractalPropertiesEditor"), FractalPropertiesEditor)
    Dim tree As TreeView = CType(Fld(editor, "tvw"), TreeView)
    ' Walks the tree depth first, parents before children. Selecting a node and then calling
    ' DoEvents lets the editor show that node's page before its kind is checked.
    Dim visit As Action(Of TreeNode) = Sub(n)
                                         tree.SelectedNode = n
                                         Application.DoEvents()
                                         Dim node As IPropertiesEditorNode = CType(n.Tag, IPropertiesEditorNode)
                                         ' Instruction editors are switched to code view and
                                         ' saved, and the save must raise a SaveDialog that is
                                         ' answered with Save As. The timer is stopped afterwards
                                         ' so it cannot answer a later dialog; then code view is
                                         ' toggled back and the pages are refreshed.
                                         If node.IsInstructionsEditor() Then
                                           Click(editor, "tbCodeView")
                                           Dim asked As Boolean = False
                                           Dim t As Timer = WhenShown("SaveDialog", Sub(d, title)
                                                                                      asked = True
                                                                                      CType(Fld(d, "cmdSaveAs"), Button).PerformClick()
                                                                                    End Sub)
                                           Click(editor, "tbSave")
                                           t.Stop()
                                           Assert.True(asked, n.Text)
                                           Click(editor, "tbCodeView")
                                           Click(editor, "tbRefreshPropertyPages")
                                         End If
                                         ' Only top-level nodes open their documentation. The help
                                         ' path, with backslashes turned into slashes, must appear
                                         ' either in the log file or in the text of the answered
                                         ' message box.
                                         If n.Parent Is Nothing Then
                                           Dim said As String = ""
                                           Dim t As Timer = WhenShown("MessageBoxForm", Sub(m, text)
                                                                                          said = text
                                                                                          m.DialogResult = DialogResult.OK
                                                                                        End Sub)
                                           Click(editor, "tbOpenDocumentation")
                                           t.Stop()
                                           Dim log As String = Path.Combine(Home, "browser-requests.log")
                                           ' The stand-in browser runs on its own, so its log line may come a little later.
                                           Pump(Function() (If(File.Exists(log), File.ReadAllText(log), "") & said).Contains(node.HelpPath().Replace("\", "/")), 10)
                                         End If
                                         For Each c As TreeNode In n.Nodes
                                           visit(c)
                                         Next
                                       End Sub
    For Each n As TreeNode In tree.Nodes
      visit(n)
    Next
    ' GetNodeCount(True) counts nodes at every depth, so more than one node shows the tree was
    ' filled for the kind.
    Assert.True(tree.GetNodeCount(True) > 1)
    Click(editor, "tbPreviewFractal")
    Dim preview As FractalPreview = Application.OpenForms.OfType(Of FractalPreview)().Single()
    ' The preview renders on its own, so it is waited on before checking that it kept the
    ' fractal's type.
    Pump(Function() CType(Fld(preview, "m_Preview"), Fractal).IsValid)
    Assert.Equal(type, CType(Fld(preview, "m_Preview"), Fractal).Type)
    Click(g, "menuToolsGo")
    Assert.True(g.Fractal.IsValid, DebugOutput.Text())
    Assert.True(g.Fractal.IsMarked)
    ' Checks that the main render produced an image of the requested width.
    Assert.Equal(g.Fractal.Pixels.X, g.Fractal.FractalImage.Width)
  End Sub

  <Fact>
  Public Sub PropertiesEditsAreResetOnRequest()
    Dim g As FractalGenerator = Generator()
    g.Reset(New Fractal, "")
    Dim editor As FractalPropertiesEditor = CType(Fld(g, "m_FractalPropertiesEditor"), FractalPropertiesEditor)
    ' Edits are made on m_Working, the fractal the editor works on, and not on g.Fractal.
    Dim working As Fractal = CType(Fld(g, "m_Working"), Fractal)
    working.ViewAngle = 1
    Dim question As Func(Of String) = Said("MessageBoxForm", DialogResult.Yes)
    Click(editor, "tbResetProperties")
    Assert.StartsWith("This action will reset the fractal properties", question())
    ' The field is read again rather than using the working variable, so the check also holds if
    ' the reset replaced the object.
    Assert.Equal(0, CType(Fld(g, "m_Working"), Fractal).ViewAngle)
  End Sub

  <Fact>
  Public Sub DataInformationAndDebugWindowsShowTheRender()
    Dim g As FractalGenerator = Generator()
    g.Reset(New Fractal, "")
    Click(g, "menuToolsGo")
    Click(g, "menuViewDataWindow")
    Click(g, "menuViewInformationWinodw")
    Click(g, "menuViewDebugWindow")
    Dim data As FractalDataInformation = CType(Fld(g, "m_FractalDataInformation"), FractalDataInformation)
    Assert.True(data.Visible)
    ' Each data type and scale redraws the histogram; a cutoff at the median narrows its range.
    Dim range As Label = CType(Fld(data, "lblRange"), Label)
    ' Each box runs from its last entry down to index 0, so every index is selected once and every
    ' box ends on its first entry before the full range is read.
    For Each name As String In {"cboType", "cboScale", "cboRegion"}
      Dim box As ComboBox = CType(Fld(data, name), ComboBox)
      For i As Integer = box.Items.Count - 1 To 0 Step -1
        box.SelectedIndex = i
      Next
    Next
    Dim full As String = range.Text
    ' Percentile mode is set before the value 50 and the enable box, so the cutoff takes effect as
    ' the median when it is switched on.
    CType(Fld(data, "chkMaxCutoffIsPercentile"), CheckBox).Checked = True
    CType(Fld(data, "txtMaxCutoffValue"), NumericTextBox).Value = 50
    CType(Fld(data, "chkMaxCutoffValue"), CheckBox).Checked = True
    Assert.NotEqual(full, range.Text)
    ' The first word of the range, its lower bound, must stay the same while the rest of the text
    ' changes.
    Assert.StartsWith(full.Split(" "c)(0) & " to ", range.Text)
    Dim info As FractalInformation = CType(Fld(g, "m_FractalInformation"), FractalInformation)
    ' After a render, the information window's text reports the total processing time.
    Assert.Contains("Total time to process", info.Controls.OfType(Of Control)().First(Function(c) TypeOf c Is TextBoxBase).Text)
    Assert.True(Application.OpenForms.OfType(Of FractalDebug)().Single().Visible)
  End Sub

End Class
