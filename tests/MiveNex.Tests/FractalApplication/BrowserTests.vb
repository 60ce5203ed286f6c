Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MiveNex.FractalApplication
Imports MiveNex.FractalTools
Imports ComplexExprMacros = MiveNex.FractalTools.ComplexExpr.ComplexExprMacros
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' The macro editor, gradient browser and object browser as the Open menus start them (StartUp's
''' OpenNew* calls), driven through their own command handlers; modal dialogs are answered as a
''' user would answer them.
''' </summary>
<Collection("FractalTools")>
Public Class BrowserTests

  ''' <summary>
  ''' Shared, so every test in this class works under the same temp folder for one run; the GUID
  ''' suffix keeps it apart from folders left by earlier runs.
  ''' </summary>
  Private Shared ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "MiveNexBrowsers" & Guid.NewGuid().ToString("N"))

  ''' <summary>
  ''' xUnit makes a new instance for each test, so this runs before every test. The product home is
  ''' pointed back at Home first, whatever another test class moved it to, so the calls after it
  ''' work against Home.
  ''' </summary>
  Public Sub New()
    ProductInfo.ResetProductHome(Home)
    ProductInfo.CreateProductHome()
    FractalTools.Fractal.SetupDataFiles()
    ComplexExpr.Key()
  End Sub

  ''' <summary>
  ''' Walks the control tree depth first, giving each child and then all of its descendants; the
  ''' root itself is not included. For a form holding a panel with a button, it yields the panel,
  ''' then the button.
  ''' </summary>
  Private Shared Function All(ByVal c As Control) As IEnumerable(Of Control)
    Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
  End Function

  ''' <summary>
  ''' Runs action; the first window it opens is handed to answer, which must close it.
  ''' </summary>
  Friend Shared Sub Answer(ByVal action As Action, ByVal answer As Action(Of Form))
    ' Forms already open are recorded first, so only a window that action opens can count as its
    ' answer.
    Dim before As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
    ' A Windows Forms timer ticks on the UI thread only while messages are pumped, which is what
    ' the modal dialog opened by action does. err carries a failure in answer out to the test
    ' thread, where it is rethrown once action has returned.
    Dim err As Exception = Nothing, t As New Timer With {.Interval = 100}
    ' Mono's "Printing" status windows of earlier print jobs can show up late: they are never the answer.
    AddHandler t.Tick, Sub()
                         ' Takes the first visible new form that is not a Printing window, falling
                         ' back to the active form when no such form is open yet.
                         Dim f As Form = If(Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso Not before.Contains(x) AndAlso x.Text <> "Printing"), Form.ActiveForm)
                         ' The fallback is checked again, so an old form or a Printing window only
                         ' makes the tick wait another 100 ms.
                         If f Is Nothing OrElse before.Contains(f) OrElse f.Text = "Printing" Then Return
                         ' Stopped before answering, so only the first window is answered even if
                         ' answer pumps messages or opens windows of its own.
                         t.Stop()
                         Try
                           answer(f)
                         Catch ex As Exception
                           ' The window is closed on failure so the modal call inside action
                           ' returns and the test ends with the error instead of waiting forever.
                           err = ex : f.Close()
                         End Try
                       End Sub
    t.Start()
    Try
      action()
    Finally
      ' The timer is disposed whether action returns or throws, so it cannot answer a dialog that
      ' a later test opens.
      t.Dispose()
    End Try
    ' If action opened no window, answer never ran, err stays Nothing and Answer returns without
    ' complaint.
    If err IsNot Nothing Then Throw err
  End Sub

  ''' <summary>Types a full path into a save dialog and presses Save.</summary>
  Private Shared Sub SaveAs(ByVal f As Form, ByVal file As String)
    StopThumbnails(Fld(f, "owner"))
    ' The exact type test skips ComboBox subclasses, and skipping text with "*" passes over the
    ' file type filter, leaving the first plain combo box, which takes the file name.
    All(f).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("*")).Text = file
    ' The caption may carry a mnemonic ampersand, as in "&Save", so it is removed before
    ' comparing.
    All(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
  End Sub

  Private Shared Sub Ok(ByVal f As Form)
    CType(Fld(f, "cmdOk"), Button).PerformClick()
  End Sub

  Private Shared Sub Rename(ByVal f As Form, ByVal title As String)
    CType(Fld(f, "txtName"), TextBox).Text = title
    CType(Fld(f, "cmdOK"), Button).PerformClick()
  End Sub

  ''' <summary>The pages PrintDoc (print and print preview) gives text on pages of the given margin height.</summary>
  Private Shared Function Pages(ByVal text As String, ByVal height As Integer) As Integer
    ' Runs PrintDoc's print events by hand on a bitmap's Graphics, with no printer. Margin and
    ' page bounds are the same 100 by height rectangle, so height alone decides how many lines fit
    ' on a page.
    Dim doc As New PrintDoc(text), n As Integer
    Using bmp As New Bitmap(100, 100), g As Graphics = Graphics.FromImage(bmp)
      Dim e As New Printing.PrintPageEventArgs(g, New Rectangle(0, 0, 100, height), New Rectangle(0, 0, 100, height), Nothing)
      ' Begin, the pages, then End: the order PrintDocument.Print raises these events in.
      [Call](doc, "OnBeginPrint", New Printing.PrintEventArgs())
      Do
        ' HasMorePages is cleared before each page, so the loop ends on the first page that does
        ' not set it; n counts the pages printed.
        n += 1 : e.HasMorePages = False
        [Call](doc, "OnPrintPage", e)
      Loop While e.HasMorePages
      [Call](doc, "OnEndPrint", New Printing.PrintEventArgs())
    End Using
    Return n
  End Function

  ''' <summary>
  ''' Print Preview (pages counted), then Print answered with OK on the default printer: the CUPS PDF
  ''' queue that .ci/run sets up writes the job into the user's PDF folder.
  ''' </summary>
  Private Shared Sub PreviewAndPrint(ByVal browser As Form, ByVal pages As Integer)
    ' Page Setup is answered with its OK button, found by exact caption, before the preview and
    ' the print.
    Answer(Sub() [Call](browser, "HandleCommand_PageSetup"), Sub(f) All(f).OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick())
    Answer(Sub() [Call](browser, "HandleCommand_PrintPreview"),
           Sub(f)
             ' Pending messages are run first, so the preview has laid out its pages before
             ' page_infos is counted.
             Application.DoEvents()
             Assert.Equal(pages, CType(Fld(All(f).OfType(Of PrintPreviewControl)().Single(), "page_infos"), Array).Length)
             f.Close()
           End Sub)
    Dim pdfs As New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF"))
    ' The cutoff is a second before the Print command, so only a PDF written by this job passes
    ' the test below.
    Dim since As Date = Date.Now.AddSeconds(-1)
    Answer(Sub() [Call](browser, "HandleCommand_Print"), Sub(f) All(f).OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick())
    ' Printing finishes after the dialog returns, so the folder is polled up to 100 times, 200 ms
    ' apart, about 20 seconds in all; a zero-length file has been created but not yet written.
    For i As Integer = 1 To 100
      pdfs.Refresh()
      If pdfs.Exists AndAlso pdfs.GetFiles("*.pdf").Any(Function(x) x.LastWriteTime > since AndAlso x.Length > 0) Then Return
      Threading.Thread.Sleep(200)
    Next
    ' The debug output is added to the failure message to show what went wrong.
    Assert.Fail("nothing printed into " & pdfs.FullName & " " & DebugOutput.Text())
  End Sub

  ''' <summary>Opens My Macros in a macro editor, as the Open menu does.</summary>
  Private Shared Function OpenMyMacros() As MacroEditor
    ' Called with Nothing as its target, as a shared method. The editor is then found as the form
    ' holding that very macros instance, and Single fails if two editors show My Macros.
    [Call](Nothing, "OpenNewMacroEditor", ComplexExprMacros.MyMacros())
    Return Application.OpenForms.OfType(Of MacroEditor)().Single(Function(x) x.Macros() Is ComplexExprMacros.MyMacros())
  End Function

  <Fact>
  Public Sub MacroEditorCompilesExportsPrintsAndSavesOnClose()
    Dim ed As MacroEditor = OpenMyMacros(), my As ComplexExprMacros = ed.Macros()
    Dim txt As RichTextBoxEx = Fld(ed, "txtInstructions")
    ' A valid macro compiles, and the title is then just the macros' name with no suffix.
    txt.Text = "twice(x) = 2*x"
    [Call](ed, "HandleCommand_Compile")
    Assert.True(my.IsValid, DebugOutput.Text())
    Assert.Equal(my.Name, ed.Text)
    ' Only the text changes here, with no command, yet the title already ends in "[not compiled]".
    txt.Text = "half(x) = (x/2"
    Assert.EndsWith("[not compiled]", ed.Text)
    [Call](ed, "HandleCommand_Compile")
    Assert.False(my.IsValid)
    ' The compile error is reported through DebugOutput, not a dialog.
    Assert.Contains("Missing closing parenthesis", DebugOutput.Text())

    Dim file As String = Path.Combine(Home, "exported macros.xml")
    ' The export is taken while the text still fails to compile; reading the file back shows the
    ' export writes the source as typed.
    Answer(Sub() [Call](ed, "HandleCommand_Export"), Sub(f) SaveAs(f, file))
    Dim back As New ComplexExprMacros(file, ComplexExprMacros.MacroType.LocalMacros)
    back.LoadXML()
    Assert.Equal(txt.Text, back.Source)

    ' 200 short lines fill three pages at the default page setup.
    txt.Text = String.Join(vbLf, Enumerable.Repeat("x = 1", 200))
    PreviewAndPrint(ed, 3)
    ' A valid macro is put back before closing. Closing saves to my.Path, and reading that file
    ' back shows the editor's text was written with no Save command.
    txt.Text = "twice(x) = 2*x"
    [Call](Nothing, "CloseAllMacroEditors")
    back = New ComplexExprMacros(my.Path, ComplexExprMacros.MacroType.LocalMacros)
    back.LoadXML()
    Assert.Equal("twice(x) = 2*x", back.Source)
  End Sub

  <Fact>
  Public Sub MacroEditorFindReplacesAndSaves()
    Dim ed As MacroEditor = OpenMyMacros(), my As ComplexExprMacros = ed.Macros()
    Dim txt As RichTextBoxEx = Fld(ed, "txtInstructions")
    txt.Text = "a(x) = x" & vbLf & "b(x) = x*x"
    ' Find opens a non-modal window owned by the editor, so it is taken from OwnedForms and driven
    ' directly instead of through Answer.
    [Call](ed, "HandleCommand_Find")
    Dim find As Form = ed.OwnedForms.OfType(Of FindReplaceText)().Single()
    CType(Fld(find, "txtFind"), TextBox).Text = "x"
    CType(Fld(find, "txtReplace"), TextBox).Text = "y"
    ' Replace All opens one more window, which is answered by just closing it.
    Answer(Sub() CType(Fld(find, "cmdReplaceAll"), Button).PerformClick(), Sub(f) f.Close())
    find.Close()
    ' Carriage returns are removed so the check does not depend on how the text box stores line
    ' ends; each of the five x's becomes y.
    Assert.Equal("a(y) = y" & vbLf & "b(y) = y*y", txt.Text.Replace(vbCr, ""))
    [Call](Nothing, "CloseAllMacroEditors")
    Dim back As New ComplexExprMacros(my.Path, ComplexExprMacros.MacroType.LocalMacros)
    back.LoadXML()
    ' The file saved on close holds the replaced text, again compared without carriage returns.
    Assert.Equal(txt.Text.Replace(vbCr, ""), back.Source.Replace(vbCr, ""))
  End Sub

  <Fact>
  Public Sub BuiltInMacrosAreReadOnly()
    [Call](Nothing, "OpenNewMacroEditor", ComplexExprMacros.BuiltInMacros())
    Dim ed As MacroEditor = Application.OpenForms.OfType(Of MacroEditor)().Single(Function(x) x.Macros() Is ComplexExprMacros.BuiltInMacros())
    ' The built-in set shows three signs of being read-only: the title suffix, a locked text box
    ' and a disabled Compile menu.
    Assert.EndsWith("[read-only]", ed.Text)
    Assert.True(CType(Fld(ed, "txtInstructions"), RichTextBoxEx).ReadOnly)
    Assert.False(CType(Fld(ed, "MenuCompile"), MenuItem).Enabled)
    [Call](Nothing, "CloseAllMacroEditors")
  End Sub

  <Fact>
  Public Sub MacroEditorEditCommandMarksCompiledMacrosUncompiled()
    Dim ed As MacroEditor = OpenMyMacros(), my As ComplexExprMacros = ed.Macros()
    Dim txt As RichTextBoxEx = Fld(ed, "txtInstructions")
    txt.Text = "twice(x) = 2*x" & vbLf & "half(x) = x/2"
    [Call](ed, "HandleCommand_Compile")
    Assert.True(my.IsValid, DebugOutput.Text())
    ' Selects just the four characters "half". Delete is run through the editor's own command, not
    ' by setting Text, and must still mark the compiled macros as uncompiled and enable Compile
    ' again.
    txt.Select(txt.Text.IndexOf("half"), 4)
    [Call](ed, "HandleCommand_Delete")
    Assert.False(my.IsValid)
    Assert.EndsWith("[not compiled]", ed.Text)
    Assert.True(CType(Fld(ed, "MenuCompile"), MenuItem).Enabled)
    ' A valid, compiled My Macros is left behind, since later tests load it.
    txt.Text = "twice(x) = 2*x"
    [Call](ed, "HandleCommand_Compile")
    [Call](Nothing, "CloseAllMacroEditors")
  End Sub

  ''' <summary>
  ''' Ten lines fit on a page of height 1000. That 200 lines need exactly three pages means one page
  ''' holds between 67 and 99 lines.
  ''' </summary>
  <Theory>
  <InlineData(10, 1000, 1)>
  <InlineData(200, 1000, 3)>
  Public Sub PrintingSplitsTheTextIntoPages(ByVal lines As Integer, ByVal height As Integer, ByVal expected As Integer)
    Assert.Equal(expected, Pages(String.Join(vbLf, Enumerable.Repeat("x = 1", lines)), height))
  End Sub

  <Fact>
  Public Sub PrintingKeepsLinesInsideTheMarginAndPrintsNoBlankPage()
    Dim height As Integer
    ' Height is measured from ten lines of 9-point Lucida Console on a bitmap's Graphics and
    ' rounded up.
    Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp), f As New Font("Lucida Console", 9.0!)
      height = CInt(Math.Ceiling(10 * f.GetHeight(g)))   ' ten lines fit, an eleventh would pass the margin
    End Using
    Dim doc As New PrintDoc(String.Join(vbLf, Enumerable.Repeat("x = 1", 11)))
    [Call](doc, "OnBeginPrint", New Printing.PrintEventArgs())
    Dim more As Boolean = True, pages As Integer
    Do While more
      pages += 1
      ' Each page bitmap is 40 pixels taller than the margin, so ink printed below the margin
      ' would land where the second check can see it.
      Using page As New Bitmap(100, height + 40), g As Graphics = Graphics.FromImage(page)
        g.Clear(Color.White)
        Dim e As New Printing.PrintPageEventArgs(g, New Rectangle(0, 0, 100, height), New Rectangle(0, 0, 100, height + 40), Nothing)
        [Call](doc, "OnPrintPage", e)
        more = e.HasMorePages
        ' A row range counts as inked when any of its 100 pixels has a red value below 128 on the
        ' white page; rows y0 up to y1 - 1 are checked.
        Dim inked = Function(y0 As Integer, y1 As Integer) Enumerable.Range(y0, y1 - y0).Any(Function(y) Enumerable.Range(0, 100).Any(Function(x) page.GetPixel(x, y).R < 128))
        ' Every page, the last one included, must carry ink above the margin.
        Assert.True(inked(0, height), "page " & pages & " is blank")
        Assert.False(inked(height, height + 40), "page " & pages & " runs past the bottom margin")
      End Using
    Loop
    [Call](doc, "OnEndPrint", New Printing.PrintEventArgs())
    ' With room for ten lines, eleven give a full page and then a page with one line, and no
    ' third, blank page.
    Assert.Equal(2, pages)
  End Sub

  <Fact>
  Public Sub GradientBrowserEditsListAndGradientAndSavesOnClose()
    ' The built-in list is read-only: New adds nothing, so the count stays builtIn.Count.
    Dim builtIn As GradientArray = GradientArray.BuiltInGradients()
    [Call](Nothing, "OpenNewGradientBrowser", builtIn)
    Dim gb As GradientBrowser = Application.OpenForms.OfType(Of GradientBrowser)().Single(Function(x) x.Gradients() Is builtIn)
    Dim lst As ListBoxEx = Fld(gb, "lstObjs")
    Assert.EndsWith("[read-only]", gb.Text)
    [Call](gb, "HandleCommand_New")
    Assert.Equal(builtIn.Count, lst.Items.Count)
    ' Copy takes the selected built-in gradient, which later shows up as the first one, and holds
    ' it until Paste in the other browser.
    [Call](gb, "HandleCommand_Copy")
    [Call](Nothing, "CloseAllGradientBrowsers")

    Dim my As GradientArray = GradientArray.MyGradients()
    Dim n As Integer = my.Count
    [Call](Nothing, "OpenNewGradientBrowser", my)
    gb = Application.OpenForms.OfType(Of GradientBrowser)().Single(Function(x) x.Gradients() Is my)
    lst = Fld(gb, "lstObjs")
    [Call](gb, "HandleCommand_New")
    [Call](gb, "HandleCommand_Paste")
    ' New and Paste each add one gradient, giving n + 2, and the pasted copy sits at index n with
    ' " (Copy)" added to its title.
    Assert.Equal(n + 2, lst.Items.Count)
    Assert.Equal(CType(builtIn(0), Gradient).Title & " (Copy)", CType(lst.Items(n), Gradient).Title)
    ' Undo takes back only the paste, leaving n + 1, and Redo brings it back.
    [Call](gb, "HandleCommand_Undo")
    Assert.Equal(n + 1, lst.Items.Count)
    [Call](gb, "HandleCommand_Redo")
    Assert.Equal(n + 2, lst.Items.Count)
    ' The selection is cleared first, so Rename acts on index n alone.
    lst.ClearSelected()
    lst.SelectedIndex = n
    Answer(Sub() [Call](gb, "HandleCommand_Rename"), Sub(f) Rename(f, "Sunset"))
    Assert.Equal("Sunset", CType(lst.SelectedItem, Gradient).Title)
    ' The editor: points made grey, then all take a named colour from the colour browser.
    Answer(Sub() [Call](gb, "HandleCommand_Open"),
           Sub(ge)
             [Call](ge, "HandleCommand_ConvertToGrayscale")
             [Call](ge, "HandleCommand_SelectAll")
             ' Nested inside the editor's answer: the colour browser opens while the gradient
             ' editor is itself modal.
             Answer(Sub() [Call](ge, "ChooseCurrentControlPointColor"),
                    Sub(cb)
                      Dim names As ComboBox = Fld(cb, "cboColors")
                      names.SelectedIndex = names.Items.IndexOf("Red")
                      Ok(cb)
                    End Sub)
             ' Saving in the editor writes the changed gradient back into the browser's list,
             ' which is checked below.
             [Call](ge, "HandleCommand_Save")
           End Sub)
    Dim grd As Gradient = lst.Items(n)
    ' Samples the middle of a 256-step gradient. Green equal to blue with red well above both
    ' shows that the grey points took the red colour.
    grd.Solidify(256)
    Dim r, g, b As Single
    grd.GetRGB(128, r, g, b)
    Assert.True(r > g + 0.5 AndAlso g = b, String.Format("{0} {1} {2}", r, g, b))

    Dim file As String = Path.Combine(Home, "exported gradients.xml")
    ' The renamed gradient, still selected, is the first one in the exported file.
    Answer(Sub() [Call](gb, "HandleCommand_Export"), Sub(f) SaveAs(f, file))
    Dim back As New GradientArray(file)
    back.LoadXML()
    Assert.Equal("Sunset", CType(back(0), Gradient).Title)
    [Call](Nothing, "CloseAllGradientBrowsers")
    ' Closing the browser saved My Gradients, so the file holds all n + 2 gradients.
    back = New GradientArray(my.Path)
    back.LoadXML()
    Assert.Equal(n + 2, back.Count)
  End Sub

  Private Shared Function Accessor(ByVal field As String, ByVal index As Integer) As IObjectAccessor
    ' Reads a shared array field of FractalGenerator, m_MyBrowsers or m_BuiltInBrowsers, and takes
    ' m_Accessor from the element at index.
    Dim browsers As Array = GetType(FractalGenerator).GetField(field, Flags).GetValue(Nothing)
    Return Fld(browsers.GetValue(index), "m_Accessor")
  End Function

  ''' <summary>
  ''' Each index runs the same steps on one entry of m_MyBrowsers.
  ''' </summary>
  <Theory>
  <InlineData(0)> <InlineData(1)> <InlineData(2)> <InlineData(3)> <InlineData(4)> <InlineData(5)>
  <InlineData(6)> <InlineData(7)> <InlineData(8)> <InlineData(9)> <InlineData(10)> <InlineData(11)>
  Public Sub ObjectBrowserCreatesEditsRenamesAndSavesOnClose(ByVal index As Integer)
    Dim acc As IObjectAccessor = Accessor("m_MyBrowsers", index)
    Dim n As Integer = acc.Objects().Count
    [Call](Nothing, "OpenNewObjectBrowser", acc)
    Dim ob As ObjectBrowser = Application.OpenForms.OfType(Of ObjectBrowser)().Single(Function(x) x.Accessor() Is acc)
    [Call](ob, "HandleCommand_New")
    Dim ctl As IObjectControl = Fld(ob, "m_ObjectControl")
    ' New puts its editing control into the panel as the panel's first control.
    Assert.Same(ctl.Control(), CType(Fld(ob, "panel"), Panel).Controls(0))
    ' CodeView toggles: the first call shows the object's code, which must not be empty, and the
    ' second switches back.
    [Call](ob, "HandleCommand_CodeView")
    Assert.NotEqual("", ctl.Instructions().Text)
    [Call](ob, "HandleCommand_CodeView")
    Dim title As String = "Renamed " & index
    Answer(Sub() [Call](ob, "HandleCommand_Rename"), Sub(f) Rename(f, title))
    ' The title is read back through the accessor from the item selected in the list.
    Assert.Equal(title, acc.ObjectTitle(CType(Fld(ob, "lstObjs"), ListBoxEx).SelectedItem))
    [Call](Nothing, "CloseAllObjectBrowsers")
    ' After closing there is one more object, and the saved file holds its new title.
    Assert.Equal(n + 1, acc.Objects().Count)
    Assert.Contains(title, IO.File.ReadAllText(acc.Path()))
  End Sub

  <Fact>
  Public Sub ObjectBrowserListsAndKeepsEveryObjectSavedElsewhere()
    Dim acc As IObjectAccessor = Accessor("m_MyBrowsers", 0)
    [Call](Nothing, "OpenNewObjectBrowser", acc)
    Dim ob As ObjectBrowser = Application.OpenForms.OfType(Of ObjectBrowser)().Single(Function(x) x.Accessor() Is acc)
    Dim n As Integer = acc.Objects().Count
    ' Another window appends two objects to the same list and saves it.
    acc.Objects().Add(acc.CreateObject())
    acc.Objects().Add(acc.CreateObject())
    acc.SaveToFile()
    ' The list picks up objects saved to the file by another holder of the same accessor, with no
    ' command given.
    Assert.Equal(n + 2, CType(Fld(ob, "lstObjs"), ListBoxEx).Items.Count)
    [Call](Nothing, "CloseAllObjectBrowsers")
    ' Closing the browser keeps both objects the other window added.
    Assert.Equal(n + 2, acc.Objects().Count)
  End Sub

  <Fact>
  Public Sub ObjectBrowserExportsAndKeepsBuiltInsReadOnly()
    Dim acc As IObjectAccessor = Accessor("m_BuiltInBrowsers", 3)
    [Call](Nothing, "OpenNewObjectBrowser", acc)
    Dim ob As ObjectBrowser = Application.OpenForms.OfType(Of ObjectBrowser)().Single(Function(x) x.Accessor() Is acc)
    Assert.EndsWith("[read-only]", ob.Text)
    [Call](ob, "HandleCommand_New")
    Dim lst As ListBoxEx = Fld(ob, "lstObjs")
    ' The built-in list is read-only, so New leaves it at the built-in count.
    Assert.Equal(acc.BuiltInObjects().Count, lst.Items.Count)
    Dim file As String = Path.Combine(Home, "exported equation.xml")
    Answer(Sub() [Call](ob, "HandleCommand_Export"), Sub(f) SaveAs(f, file))
    ' The export holds the selected object, found by its title.
    Assert.Contains(acc.ObjectTitle(lst.SelectedItem), IO.File.ReadAllText(file))
    ' Switched to code view before printing; that code fits on one page.
    [Call](ob, "HandleCommand_CodeView")
    PreviewAndPrint(ob, 1)
    [Call](Nothing, "CloseAllObjectBrowsers")
  End Sub

End Class
