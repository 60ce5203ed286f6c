Imports System.Windows.Forms
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' Classes in the "WinForms" collection run one after another, never side by side.
''' </summary>
<Collection("WinForms")>
Public Class NumericTextBoxTests
  ' Limits 0..10, default 5: out-of-range or unreadable text falls back to the default.
  <Theory>
  <InlineData("7", True, False, 7.0)>
  <InlineData("12", True, False, 5.0)>
  <InlineData("-1", True, False, 5.0)>
  <InlineData("0", True, False, 0.0)>
  <InlineData("0", False, False, 5.0)>
  <InlineData("abc", True, False, 5.0)>
  <InlineData("2.5", True, True, 5.0)>
  <InlineData("3", True, True, 3.0)>
  Public Sub RangeChecks(text As String, allowMin As Boolean, isInteger As Boolean, expected As Double)
    ' Both the single and the double box get the same limits, so one set of cases checks both. 0
    ' passes only when AllowMinValue is set, and 2.5 fails when IntegerValue is set. 12 and -1 are
    ' out of range, so those cases fall back to 5.
    Dim s As New NumericTextBox With {.DefaultValue = 5, .MinValue = 0, .MaxValue = 10, .AllowMinValue = allowMin, .IntegerValue = isInteger}
    Dim d As New NumericTextBoxD With {.DefaultValue = 5, .MinValue = 0, .MaxValue = 10, .AllowMinValue = allowMin, .IntegerValue = isInteger}
    s.Text = text
    d.Text = text
    Assert.Equal(CSng(expected), s.Value)
    Assert.Equal(expected, d.Value)
  End Sub

  <Fact>
  Public Sub UnreadableTextIsReplacedByTheDefault()
    Dim d As New NumericTextBoxD With {.DefaultValue = 1.5}
    ' Besides the value, the text itself is rewritten as the default's current-culture string.
    d.Text = "x"
    Assert.Equal(1.5, d.Value)
    Assert.Equal((1.5).ToString, d.Text)
  End Sub
End Class

<Collection("WinForms")>
Public Class ListBoxExTests
  ''' <summary>
  ''' Clone lets each paste insert a fresh copy, and ToString supplies the name that Names joins.
  ''' </summary>
  Private Class Item
    Implements ICloneable
    Public Name As String
    Public Sub New(name As String)
      Me.Name = name
    End Sub
    Public Function Clone() As Object Implements ICloneable.Clone
      Return New Item(Name)
    End Function
    Public Overrides Function ToString() As String
      Return Name
    End Function
  End Class

  Private Shared Function Names(l As ListBoxEx) As String
    Return String.Join(",", l.Items.Cast(Of Object).Select(Function(o) o.ToString()))
  End Function

  <Fact>
  Public Sub CutPasteMoveUndoRedo()
    ' Trace: a,b,c, then cutting b leaves a,c. Two pastes before index 0 give b,b,a,c, and moving
    ' index 3 up gives b,b,c,a. One undo brings back b,b,a,c and two more give a,c. Redo gives
    ' b,a,c.
    Dim l As New ListBoxEx
    For Each n As String In {"a", "b", "c"}
      l.AddItem(New Item(n))
    Next
    ' SetSelected adds to the selection, so the selection is cleared first and only the chosen
    ' index stays selected.
    l.ClearSelected()
    l.SetSelected(1, True)
    l.CutItems()
    Assert.Equal("a,c", Names(l))
    Assert.True(l.CanPasteItems)
    l.ClearSelected()
    l.SetSelected(0, True)
    l.PasteItems()
    l.PasteItems()
    Assert.Equal("b,b,a,c", Names(l))
    Assert.NotSame(l.Items(0), l.Items(1))  ' each paste is a clone
    l.ClearSelected()
    l.SetSelected(3, True)
    l.MoveItemsUp()
    Assert.Equal("b,b,c,a", Names(l))
    l.Undo()                                ' the move is one step
    Assert.Equal("b,b,a,c", Names(l))
    l.Undo()
    l.Undo()
    Assert.Equal("a,c", Names(l))
    l.Redo()
    Assert.Equal("b,a,c", Names(l))
    l.AddItem(New Item("d"))                ' a new update clears redo
    Assert.False(l.CanRedo)
  End Sub
End Class

<Collection("WinForms")>
Public Class RichTextBoxExTests
  ''' <summary>
  ''' The dialog's text boxes are filled by control name. The non-public cmdReplace_Click handler is
  ''' invoked through reflection, as a button press would do.
  ''' </summary>
  Private Class Finder
    Inherits FindReplaceText
    Public Sub New(rtb As RichTextBoxEx, find As String, replace As String)
      MyBase.New(rtb)
      Controls.Find("txtFind", True)(0).Text = find
      Controls.Find("txtReplace", True)(0).Text = replace
    End Sub
    Public Function FindNext() As Integer
      Return Find()
    End Function
    Public Sub Replace()
      Dim b As Button = CType(Controls.Find("cmdReplace", True)(0), Button)
      GetType(FindReplaceText).GetMethod("cmdReplace_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Me, {b, EventArgs.Empty})
    End Sub
  End Class

  <Fact>
  Public Sub FindSelectsAndReplaceSwapsTheMatch()
    ' The first "cat" starts at 2. After the replace, "a dog and a Cat" has its next match at 12
    ' because case is ignored. A further search from there finds nothing and returns -1.
    Dim rtb As New RichTextBoxEx With {.Text = "a cat and a Cat"}
    rtb.Select(0, 0)
    Dim f As New Finder(rtb, "cat", "dog")
    Assert.Equal(2, f.FindNext())
    Assert.Equal("cat", rtb.SelectedText)
    f.Replace()
    Assert.Equal("a dog and a Cat", rtb.Text)
    Assert.Equal(12, rtb.SelectionStart)    ' the next match (case ignored) is selected
    Assert.Equal(-1, f.FindNext())
  End Sub

  <Fact>
  Public Sub HidingTheTextBoxClosesItsFindDialog()
    ' The box must sit on a shown form for HandleFind to open a dialog owned by that form. Single
    ' requires exactly one such dialog.
    Dim f As New Form
    Dim rtb As New RichTextBoxEx
    f.Controls.Add(rtb)
    f.Show()
    rtb.HandleFind()
    Dim find As Form = f.OwnedForms.OfType(Of FindReplaceText)().Single()
    rtb.Visible = False
    Assert.True(find.IsDisposed)
    f.Close()
  End Sub

  <Fact>
  Public Sub BackspaceTakesAWholeIndentAndIndentShiftsEachSelectedLine()
    ' With SpacesToIndent 2, offset 6 lies after "a", the line break and four spaces, which is
    ' right before "b". One Backspace removes 2 spaces, and indent and unindent add or remove 2 on
    ' each selected line. WndProc is protected, so it is reached by reflection.
    GlobalState.SpacesToIndent = 2
    Dim rtb As New RichTextBoxEx With {.Text = "a" & vbLf & "    b" & vbLf & "c"}
    Dim wndProc As Reflection.MethodInfo = GetType(RichTextBoxEx).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    rtb.Select(6, 0)
    ' A Backspace key stroke: key down, then the character.
    For Each msg As Integer In {&H100, &H102}
      wndProc.Invoke(rtb, {Message.Create(rtb.Handle, msg, New IntPtr(Keys.Back), IntPtr.Zero)})
    Next
    Assert.Equal("a" & vbLf & "  b" & vbLf & "c", rtb.Text)
    rtb.Select(0, rtb.TextLength)
    rtb.HandleIndent()
    Assert.Equal("  a" & vbLf & "    b" & vbLf & "  c", rtb.Text)
    rtb.Select(0, rtb.TextLength)
    rtb.HandleUnindent()
    Assert.Equal("a" & vbLf & "  b" & vbLf & "c", rtb.Text)
  End Sub

  <Fact>
  Public Sub UndoGivesBackTheTextBeforeABlockCommentAndBeforeTyping()
    Dim rtb As New RichTextBoxEx With {.Text = "a" & vbLf & "b"}
    Dim wndProc As Reflection.MethodInfo = GetType(RichTextBoxEx).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    Assert.False(rtb.CanUndo())             ' text set by the host is no step
    rtb.Select(1, 0)
    For Each c As Char In "xy"
      ' For letters the virtual-key code equals the upper-case character, and WM_CHAR carries the
      ' typed character itself.
      wndProc.Invoke(rtb, {Message.Create(rtb.Handle, &H100, New IntPtr(AscW(Char.ToUpper(c))), IntPtr.Zero)})
      wndProc.Invoke(rtb, {Message.Create(rtb.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
    Next
    ' Selection (2, 3) is "y", the line break and "b", which touches both lines, so each line gets
    ' a leading quote.
    rtb.Select(2, 3)
    rtb.HandleComment()
    Assert.Equal("'axy" & vbLf & "'b", rtb.Text)
    rtb.HandleUndo()                        ' the block is one step, its selection comes back
    Assert.Equal("axy" & vbLf & "b", rtb.Text)
    Assert.Equal("y" & vbLf & "b", rtb.SelectedText)
    rtb.HandleUndo()                        ' so is the typed run
    Assert.Equal("a" & vbLf & "b", rtb.Text)
    Assert.Equal(1, rtb.SelectionStart)
    Assert.False(rtb.CanUndo())
    rtb.HandleRedo()
    rtb.HandleRedo()
    Assert.Equal("'axy" & vbLf & "'b", rtb.Text)
  End Sub
End Class

<Collection("WinForms")>
Public Class NameDialogTests
  Private Shared Function Run(f As Form, name As String, accept As Boolean) As DialogResult
    ' The Shown handler fills txtName and clicks the accept or cancel button, so ShowDialog
    ' returns without anyone at the keyboard.
    AddHandler f.Shown, Sub()
                          f.Controls.Find("txtName", True)(0).Text = name
                          CType(If(accept, f.AcceptButton, f.CancelButton), Button).PerformClick()
                        End Sub
    Return f.ShowDialog()
  End Function

  <Fact>
  Public Sub RenameGivesTheTrimmedNameOnlyOnOK()
    ' On OK the title is the trimmed text, and Cancel leaves it as it was.
    Dim d As New RenameDialog(" Old ")
    Assert.Equal(DialogResult.OK, Run(d, " New name ", True))
    Assert.Equal("New name", d.Title)
    d = New RenameDialog("Old")
    Assert.Equal(DialogResult.Cancel, Run(d, "New", False))
    Assert.Equal("Old", d.Title)
  End Sub

  <Fact>
  Public Sub SaveGivesTheNameAndSaveAs()
    Dim d As New SaveDialog("Old", True)
    ' Entering the existing name, once trimmed, keeps SaveAs False.
    Assert.Equal(DialogResult.OK, Run(d, " Old ", True))
    Assert.Equal("Old", d.Title)
    Assert.False(d.SaveAs)
    d = New SaveDialog("Old", False)
    Assert.Equal(DialogResult.Cancel, Run(d, "New", False))
    Assert.Equal("Old", d.Title)
  End Sub
End Class

<Collection("WinForms")>
Public Class RecordSelectorTests
  <Fact>
  Public Sub ShowsTheRecordAndEnablesMoves()
    ' Record 2 fills the number box and enables previous and delete. -1 empties the box and
    ' disables delete and first.
    Dim r As New RecordSelector
    Dim c As Func(Of String, Control) = Function(n) r.Controls.Find(n, True)(0)
    Assert.Equal(6, CType(c("cmdDelete"), Button).ImageList.Images.Count)
    r.UpdateCurrentRecord(2)
    Assert.Equal("2", c("txtRecordNumber").Text)
    Assert.True(c("cmdMovePrev").Enabled AndAlso c("cmdDelete").Enabled)
    Assert.False(c("cmdMoveNext").Enabled)   ' no total is ever set, so nothing follows
    r.UpdateCurrentRecord(-1)
    Assert.Equal("", c("txtRecordNumber").Text)
    Assert.False(c("cmdDelete").Enabled OrElse c("cmdMoveFirst").Enabled)
  End Sub
End Class
