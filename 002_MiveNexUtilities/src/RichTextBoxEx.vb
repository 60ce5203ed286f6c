Imports System.ComponentModel
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
'
' RichTextBoxEx
'
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Partial Public Class RichTextBoxEx
    Inherits RichTextBox

    '
    '***************************************************************************************
    '  Constructor
    '***************************************************************************************
    '
    Public Sub New()
        InitializeComponent()
        Initialize()
    End Sub

    '
    '***************************************************************************************
    '  DisposeFonts - Dispose of the font cache.
    '***************************************************************************************
    '
    Private Sub DisposeFonts()
        Try
            If Not m_Font Is Nothing Then
                ' The control's Font is cleared before the cached font is disposed, so the control
                ' is no longer using it.
                Font = Nothing

                m_Font.Dispose()
                m_Font = Nothing
            End If
        Catch e As Exception
            ' ignore
        End Try
    End Sub

    '
    '***************************************************************************************
    '  Public delegates and events.
    '***************************************************************************************
    '
    Delegate Sub UpdateEnabledEventHandler(ByVal sender As Object, _
        ByVal e As EventArgs)
    ''' <summary>
    ''' Raised on selection, text, focus-enter and focus-leave changes so the host can re-query the
    ''' Can* methods.
    ''' </summary>
    Public Event UpdateEnabled As UpdateEnabledEventHandler
    Delegate Sub TextChangedByFindDialogEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event TextChangedByFindDialog As TextChangedByFindDialogEventHandler

    '
    '***************************************************************************************
    '  WithEvents fields
    '***************************************************************************************
    '
    Private WithEvents owner As Form
    Private WithEvents findDialog As FindReplaceText
    Private WithEvents popupMenu As New ContextMenu()

    '
    '***************************************************************************************
    ' Initialize - Generic initialization
    '***************************************************************************************
    '
    Private Sub Initialize()
        ' m_Font is created by its field declaration before this runs. The same object is disposed
        ' in DisposeFonts, which Dispose calls.
        Font = m_Font

        '
        '  Normally if we hide the selection a text box will draw it
        ' in gray instead of the hightlight color.  We never want to
        ' hide the selection.
        '
        HideSelection = False

        '
        ' Make sure the tab key gets processed.
        '
        AcceptsTab = True

        '
        ' Turn off word wrap
        '
        WordWrap = False

        ' 
        ' Turn off auto word selection.
        '
        TurnOffAutoWordSelection()

        '
        ' Tell the control to handle double and single clicks.
        '
        SetStyle( _
            ControlStyles.StandardClick Or _
            ControlStyles.StandardDoubleClick, _
            True _
        )

        '
        ' Construct our own pop-up menu to improve on the look of the stock RichTextBox menu.
        ' Also, put some common keyboard shortcuts into the menu.
        '
        popupMenu.MenuItems.AddRange(New MenuItem() {undoMenuItem, redoMenuItem, _
                                     sep1MenuItem, _
                                        cutMenuItem, copyMenuItem, pasteMenuItem, deleteMenuItem, _
                                     sep2MenuItem, _
                                        selectAllMenuItem, clearAllMenuItem, _
                                     sep3MenuItem, _
                                        replaceMenuItem, _
                                     sep4MenuItem, _
                                        indentMenuItem, unindentMenuItem, _
                                     sep5MenuItem, _
                                        commentMenuItem, uncommentMenuItem})

        '
        '  Assign our menu to the text box.
        '
        ContextMenu = popupMenu
    End Sub

    '
    '***************************************************************************************
    '* Handle* methods are used to implement the behavior of each of the methods exposed
    ' by the context menu.
    '***************************************************************************************
    '
    Public Sub HandleUndo()
        ' The Handle* methods do no ReadOnly or selection checks of their own. The matching Can*
        ' methods report whether each action applies.
        Restore(m_Undo, m_Redo)
    End Sub

    Public Sub HandleRedo()
        Restore(m_Redo, m_Undo)
    End Sub

    Public Sub HandleCut()
        TakeState()
        Cut()
    End Sub

    Public Sub HandleCopy()
        Copy()
    End Sub

    Public Sub HandlePaste()
        DoPaste()
    End Sub

    Public Sub HandleDelete()
        SelectedText = ""
    End Sub

    Public Sub HandleSelectAll()
        SelectAll()
    End Sub

    Public Sub HandleClearAll()
        SelectAll()
        SelectedText = ""
    End Sub

    Public Sub HandleFind()
        ShowFindDialog()
    End Sub

    Public Sub HandleIndent()
        ProcessIndentRequest(False)
    End Sub

    Public Sub HandleUnindent()
        ProcessIndentRequest(True)
    End Sub

    Public Sub HandleComment()
        ProcessCommentRequest(False)
    End Sub

    Public Sub HandleUncomment()
        ProcessCommentRequest(True)
    End Sub

    '
    '***************************************************************************************
    ' Can* methods are used to see if a given menu item should be enabled
    '***************************************************************************************
    '
    Public Function [CanUndo]() As Boolean
        ' Undo and redo are reported unavailable in read-only mode even when the control has
        ' history.
        If Me.ReadOnly Then
            Return False
        End If

        Return m_Undo.Count <> 0
    End Function

    Public Function [CanRedo]() As Boolean
        If Me.ReadOnly Then
            Return False
        End If

        Return m_Redo.Count <> 0
    End Function


    Public Function CanCut() As Boolean
        If Me.ReadOnly Then
            Return False
        End If

        Return (SelectionLength <> 0)
    End Function

    Public Function CanCopy() As Boolean
        Return (SelectionLength <> 0)
    End Function

    Public Function CanPaste() As Boolean
        If Me.ReadOnly Then
            Return False
        End If

        Return Clipboard.ContainsData(DataFormats.Text)
    End Function

    Public Function CanDelete() As Boolean
        If Me.ReadOnly Then
            Return False
        End If

        Return (SelectionLength <> 0)
    End Function

    Public Function CanSelectAll() As Boolean
        Return True
    End Function

    Public Function CanFind() As Boolean
        Return True
    End Function

    Public Function CanIndent() As Boolean
        If Me.ReadOnly Then
            Return False
        End If

        Return BlockSelected()
    End Function

    Public Function CanUnindent() As Boolean
        If Me.ReadOnly Then
            Return False
        End If

        Return BlockSelected()
    End Function

    Public Function CanComment() As Boolean
        If Me.ReadOnly Then
            Return False
        End If

        Return BlockSelected()
    End Function

    Public Function CanUncomment() As Boolean
        If Me.ReadOnly Then
            Return False
        End If

        Return BlockSelected()
    End Function

    '
    '***************************************************************************************
    '  EnableMenuItems - Enable or disable the various menu items based on the
    ' state of our control.
    '***************************************************************************************
    '
    Private Sub EnableMenuItems()
        If Me.ReadOnly Then
            undoMenuItem.Enabled = False
            redoMenuItem.Enabled = False
            cutMenuItem.Enabled = False
            copyMenuItem.Enabled = (SelectionLength <> 0)
            pasteMenuItem.Enabled = False
            deleteMenuItem.Enabled = False
            selectAllMenuItem.Enabled = True
            clearAllMenuItem.Enabled = False
            ' In read-only mode the same item still opens the dialog but is labelled for find
            ' only.
            replaceMenuItem.Text = "&Find..."
            replaceMenuItem.Enabled = True
            indentMenuItem.Enabled = False
            unindentMenuItem.Enabled = False
            commentMenuItem.Enabled = False
            uncommentMenuItem.Enabled = False
        Else
            undoMenuItem.Enabled = CanUndo()
            redoMenuItem.Enabled = CanRedo()
            cutMenuItem.Enabled = (SelectionLength <> 0)
            copyMenuItem.Enabled = (SelectionLength <> 0)
            pasteMenuItem.Enabled = Clipboard.ContainsData(DataFormats.Text)
            deleteMenuItem.Enabled = (SelectionLength <> 0)
            selectAllMenuItem.Enabled = True
            clearAllMenuItem.Enabled = True
            replaceMenuItem.Text = "&Find and Replace..."
            replaceMenuItem.Enabled = True

            Dim blockOperations As Boolean = BlockSelected()
            indentMenuItem.Enabled = blockOperations
            unindentMenuItem.Enabled = blockOperations
            commentMenuItem.Enabled = blockOperations
            uncommentMenuItem.Enabled = blockOperations
        End If
    End Sub

    '
    '***************************************************************************************
    '  BlockSelected - Returns true if a 'block' of text (more than just a
    ' word or two, probably multiple lines) is selected.  This is useful
    ' to determine if various block operations should be permitted (indent,
    ' unindent, comment, uncomment, ...)
    '***************************************************************************************
    '
    Public Function BlockSelected() As Boolean
        Dim start As Integer = SelectionStart
        Dim length As Integer = SelectionLength
        Dim startLine As Integer = GetLineFromCharIndex(start)
        ' The line is taken from the character just past the selection, so a selection ending
        ' exactly at the start of the next line already counts as a block. An empty selection is
        ' never a block.
        Dim endLine As Integer = GetLineFromCharIndex(start + length)

        Return (startLine <> endLine)
    End Function

    '
    '***************************************************************************************
    '  ClipboardText - Retrieve the text stored in the clipboard.
    '***************************************************************************************
    '
    Private Function ClipboardText() As String
        Dim obj As IDataObject

        obj = Clipboard.GetDataObject()
        If obj Is Nothing OrElse Not obj.GetDataPresent(DataFormats.Text) Then
            Return ""
        End If

        Return CType(obj.GetData(DataFormats.Text), String)
    End Function

    '
    '***************************************************************************************
    '  DoPaste - Replace the current selection with the text stored on the
    ' clipboard.  This method works similiar to the standard paste operation
    ' except that it always replaces the text (much nicer IMHO).
    '***************************************************************************************
    '
    Private Sub DoPaste()
        Dim text As String

        text = ClipboardText()
        ' An empty or non-text clipboard leaves the selection unchanged.
        If text.Length <> 0 Then
            SelectedText = text
        End If
    End Sub

    '
    '***************************************************************************************
    '  Find - Selects the match, as the find dialog expects; Mono's RichTextBox only returns it.
    '***************************************************************************************
    '
    Public Shadows Function Find(ByVal str As String, ByVal start As Integer, ByVal [end] As Integer, _
        ByVal options As RichTextBoxFinds) As Integer
        Dim pos As Integer = MyBase.Find(str, start, [end], options)
        If pos >= 0 Then [Select](pos, str.Length)
        Return pos
    End Function

    '
    '***************************************************************************************
    '  ShowFindDialog - Create and show the find dialog.
    '***************************************************************************************
    '
    Private Sub ShowFindDialog()
        Dim x, y As Integer

        If findDialog Is Nothing Then
            findDialog = New FindReplaceText(Me)

            ' FindForm returns the form containing this control, so the control must be on a form
            ' before the find dialog is first shown. As an owned form the dialog stays above its
            ' owner.
            owner = FindForm()
            owner.AddOwnedForm(findDialog)

            ' Centres the dialog over the owning form using integer division. Example: owner at X
            ' 100 and width 800 with a dialog width of 400 gives x = 100 + 200 = 300.
            x = owner.Location.X + (owner.Size.Width - findDialog.Size.Width) \ 2
            y = owner.Location.Y + (owner.Size.Height - findDialog.Size.Height) \ 2

            ' Manual must be set before Show so the computed location is not replaced by the
            ' default placement.
            findDialog.StartPosition = FormStartPosition.Manual
            findDialog.SetDesktopLocation(x, y)
            findDialog.Show()
        Else
            ' Only one dialog exists at a time. A repeat request reuses it and resets its search
            ' text.
            findDialog.ResetSearchText()
            findDialog.Focus()
        End If
    End Sub

    '
    '***************************************************************************************
    '  CloseFindDialog - Closes and disposes any active find dialog.
    '***************************************************************************************
    '
    Private Sub CloseFindDialog()
        If Not findDialog Is Nothing Then
            Dim dialog As FindReplaceText = findDialog
            dialog.Close()
            dialog.Dispose()
            findDialog = Nothing

            ' Clearing owner also detaches its VisibleChanged handler, since owner is declared
            ' WithEvents.
            owner = Nothing
        End If
    End Sub

    '
    '***************************************************************************************
    '  LineText - Return the text of the specified line.
    '***************************************************************************************
    '
    Private Function LineText(ByVal index As Integer) As String
        ' Lines holds logical lines. Indices from GetLineFromCharIndex and EM_LINEINDEX match them
        ' because word wrap is turned off in Initialize.
        Return Lines(index)
    End Function

    '
    '***************************************************************************************
    '  CountLeadingSpacesOnLine - Returns the number of leading spaces in the
    ' specified line.
    '***************************************************************************************
    '
    Private Function CountLeadingSpacesOnLine(ByVal index As Integer) As Integer
        Dim str As String
        Dim i As Integer

        ' A negative index skips the block and returns the Integer default 0.
        If index >= 0 Then
            str = LineText(index)

            i = 0

            While (i < str.Length) AndAlso (str.Chars(i) = " "c)
                i = i + 1
            End While

            Return i
        End If
    End Function

    '
    '***************************************************************************************
    '  CountLeadingSpacesOnPreviousLine - Returns the number of leading spaces in the
    ' previous line (based on the current selection).
    '***************************************************************************************
    '
    Private Function CountLeadingSpacesOnPreviousLine() As Integer
        ' On the first line this passes -1, which yields 0.
        Return CountLeadingSpacesOnLine(GetLineFromCharIndex(SelectionStart) - 1)
    End Function

    '
    '***************************************************************************************
    '  ProcessBackspace - Processes a backspace request.  If no text is selected
    ' we examine the cursor position.  If the character preceeding the cursor is
    ' a " " character, we search back to either the first non-" " character or we find
    ' SpacesToIndent " " characters.
    '***************************************************************************************
    '
    Private Sub ProcessBackspace()
        If SelectionLength = 0 Then
            Dim start As Integer = SelectionStart
            Dim line As Integer
            Dim offset As Integer
            Dim count As Integer

            If start > 0 Then
                line = GetLineFromCharIndex(start)
                offset = start - GetLineStart(line)
                count = 1

                ' Backspace tries to remove a whole indent only when the caret sits on an indent
                ' stop; elsewhere it removes one character. Example with SpacesToIndent 4: caret
                ' at column 8 after eight spaces removes 4, at column 6 removes 1.
                If (offset <> 0) AndAlso (offset Mod GlobalState.SpacesToIndent = 0) Then
                    Dim str As String
                    Dim i As Integer

                    str = LineText(line)
                    i = 0
                    offset = offset - 1

                    ' Walks back over at most SpacesToIndent spaces and stops at the first
                    ' non-space or at the line start.
                    While offset >= 0 AndAlso i < GlobalState.SpacesToIndent AndAlso str.Chars(offset) = " "c
                        i = i + 1
                        offset = offset - 1
                    End While

                    ' count stays 1 when no space precedes the caret. An ordinary character is
                    ' then deleted, or at column 0 the line break before the caret.
                    If count < i Then
                        count = i
                    End If
                End If

                ' Turns the characters to delete into a selection, so the single SelectedText
                ' assignment below handles both this case and an existing selection.
                Me.Select(start - count, count)
            End If
        End If

        ' Delete the selection or newly selected " "character(s).
        SelectedText = ""
    End Sub

    '
    '***************************************************************************************
    '  ProcessTabKey - The user pressed the tab key, we want SpacesToIndent " "
    ' characters instead.  If the SHIFT key is down then unindent the block.
    '***************************************************************************************
    '
    Private Sub ProcessTabKey(ByVal shift As Boolean)
        ' A multi-line selection is indented or unindented as a block. Only when that returns
        ' False is the key applied at the caret.
        If Not ProcessIndentRequest(shift) Then
            Dim start As Integer = SelectionStart
            Dim line As Integer = GetLineFromCharIndex(start)
            Dim lineOffset As Integer = start - GetLineStart(line)

            If shift Then
                If lineOffset <> 0 Then
                    Dim str As String
                    Dim count As Integer
                    Dim i As Integer

                    str = LineText(line)

                    ' Shift-tab removes spaces back to the previous indent stop. Example with
                    ' SpacesToIndent 4: column 6 removes up to 2 spaces, column 8 up to 4. Only
                    ' spaces directly before the caret are removed; any other character stops the
                    ' walk.
                    count = lineOffset Mod GlobalState.SpacesToIndent
                    i = 0

                    If count = 0 Then
                        count = GlobalState.SpacesToIndent
                    End If

                    lineOffset = lineOffset - 1

                    While lineOffset >= 0 AndAlso i < count AndAlso str.Chars(lineOffset) = " "c
                        i = i + 1
                        lineOffset = lineOffset - 1
                    End While

                    If i <> 0 Then
                        Me.Select(start - i, i)
                        SelectedText = ""
                    End If
                End If
            Else
                ' Inserts spaces up to the next indent stop, replacing any single-line selection.
                ' Example with SpacesToIndent 4: column 6 gets 2 spaces, column 8 gets 4.
                ' SpacesToIndent must be greater than zero here and in the Mod operations above.
                SelectedText = Space(GlobalState.SpacesToIndent - (lineOffset Mod GlobalState.SpacesToIndent))
            End If
        End If
    End Sub

    '
    '***************************************************************************************
    '  ProcessIndentRequest - Either add or remove indentation ("    ") strings
    ' from the current selection.  These spaces are used instead of tab characters as
    ' otherwise some printers may not always indent properly.
    '***************************************************************************************
    '
    Private Function ProcessIndentRequest(ByVal unindent As Boolean) As Boolean
        ' The indent unit is SpacesToIndent spaces, so block indent and the tab key share one
        ' width.
        Return AddRemoveString(Space(GlobalState.SpacesToIndent), unindent)
    End Function

    '
    '***************************************************************************************
    '  ProcessCommentRequest - Either add or remove comment characters ("'") from the
    ' current selection.
    '***************************************************************************************
    '
    Private Function ProcessCommentRequest(ByVal uncomment As Boolean) As Boolean
        ' Commenting prefixes each line with a single quote, the Visual Basic comment mark.
        Return AddRemoveString("'", uncomment)
    End Function

    '
    '***************************************************************************************
    '  AddRemoveString - If no block is selected then nothing is done.  Otherwise,
    ' add/remove the string to/from all of the lines spanned by the selection.
    '***************************************************************************************
    '
    Private Function AddRemoveString(ByVal str As String, ByVal [remove] As Boolean) As Boolean
        Dim length As Integer = str.Length
        Dim start As Integer = SelectionStart
        ' Lengths are taken from the selected text: Mono's SelectionLength counts a line break twice.
        Dim count As Integer = SelectedText.Length

        '
        '  Determine which line contains the start of the selection and which
        ' line contains the character just past the last selected character.
        ' (endLine represents the last line that should be affected and we're
        ' going to use GetLineStart() which needs a character index.)
        '
        Dim startLine As Integer = GetLineFromCharIndex(start)
        Dim endLine As Integer = GetLineFromCharIndex(start + count)

        If startLine <> endLine Then
            Dim i As Integer
            Dim last As Integer

            ' The block is one undo step, back to the selection the user made.
            TakeState()

            '
            '  Select the entire first line and all of the remaining text to
            ' be examined.
            '
            start = GetLineStart(startLine)
            ' SelectionStart and SelectedText still describe the user's selection here, so
            ' count runs from the start of the first line to the original selection end. This must
            ' happen before the Select call below, which moves them.
            count = SelectionStart + SelectedText.Length - start
            Me.Select(start, count)

            '
            '  Process each selected line.
            '
            Dim extra As Boolean = ((GetLineStart(endLine) - start) <> count)

            ' extra is True when the selection ends partway into endLine, so that line is
            ' processed too. When it ends exactly at the start of endLine, that line is left
            ' alone. Example: with lines "ab" and "cd", selecting from 0 through the line break
            ' gives count 3 and GetLineStart(1) - 0 = 3, so only the first line changes.
            Dim next_ As Integer
            Dim selection As String = SelectedText
            Dim newText As String = ""
            Dim line As String
            last = 0

            For i = startLine To endLine
                If i = endLine Then
                    If extra = False Then
                        Exit For
                    End If

                    ' On a partial last line the slice stops at the selection end. Text after it
                    ' on that line is not part of the replaced selection and stays unchanged.
                    next_ = selection.Length
                Else
                    ' Offsets are relative to start, so they index directly into the selection
                    ' string.
                    next_ = GetLineStart(i + 1) - start
                End If

                line = selection.Substring(last, next_ - last)

                If [remove] Then
                    If line.StartsWith(str) Then
                        ' Unindent and uncomment strip the string only where a line begins with
                        ' all of it. A line with fewer leading spaces than one indent is left
                        ' unchanged.
                        newText = newText + line.Substring(length)
                        count = count - length
                    Else
                        newText = newText + line
                    End If
                Else
                    line = selection.Substring(last, next_ - last)
                    ' The string is inserted at column 0 of every processed line, blank lines
                    ' included, so comment marks go before any existing indentation.
                    newText = newText + str + line
                    count = count + length
                End If

                last = next_
            Next i

            SelectedText = newText
            ' count was adjusted by the string length for every changed line, so the new selection
            ' covers exactly the rewritten block. A repeated indent or comment then acts on the
            ' same lines. Example: indenting three lines with 4 spaces grows count by 12.
            Me.Select(start, count)

            ' Only a multi-line selection reaches here. Otherwise the function falls through and
            ' returns False, and ProcessTabKey relies on that to handle a plain tab at the caret.
            Return True
        End If
    End Function
    '
    '***************************************************************************************
    '  Private attributes - general control attributes.
    '
    '***************************************************************************************
    '
    Private m_Font As New Font("Lucida Console", 9.0)
    Private findDialogActive As Boolean = False
    Private findDialogChangedText As Boolean = False
    Private undoMenuItem As New MenuItem("&Undo", AddressOf undo_Click)
    Private redoMenuItem As New MenuItem("&Redo", AddressOf redo_Click)
    Private sep1MenuItem As New MenuItem("-")
    Private cutMenuItem As New MenuItem("Cu&t", AddressOf cut_Click)
    Private copyMenuItem As New MenuItem("&Copy", AddressOf copy_Click)
    Private pasteMenuItem As New MenuItem("&Paste", AddressOf paste_Click)
    Private deleteMenuItem As New MenuItem("&Delete", AddressOf delete_Click)
    Private sep2MenuItem As New MenuItem("-")
    Private selectAllMenuItem As New MenuItem("Select &All", AddressOf selectAll_Click)
    Private clearAllMenuItem As New MenuItem("Clear &All", AddressOf clearAll_Click)
    Private sep3MenuItem As New MenuItem("-")
    Private replaceMenuItem As New MenuItem("&Find and Replace...", AddressOf replace_Click)
    Private sep4MenuItem As New MenuItem("-")
    Private indentMenuItem As New MenuItem("Increase Indent", AddressOf indent_Click)
    Private unindentMenuItem As New MenuItem("Decrease Indent", AddressOf unindent_Click)
    Private sep5MenuItem As New MenuItem("-")
    Private commentMenuItem As New MenuItem("Comment Block", AddressOf comment_Click)
    Private uncommentMenuItem As New MenuItem("Uncomment Block", AddressOf uncomment_Click)

    '
    '***************************************************************************************
    '  Event handlers
    '***************************************************************************************
    '
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        '
        '  If we're read only, just ignore this completely...
        '
        If Me.ReadOnly Then
            MyBase.OnKeyPress(e)
            Exit Sub
        End If

        '
        ' Check to see if we got a TAB (or BACKSPACE) key press.  In this special case we
        ' simply ignore the event.
        '
        If e.KeyChar = ControlChars.Tab OrElse e.KeyChar = ControlChars.Back Then
            ' Setting Handled in OnKeyDown does not stop the character from arriving as a key
            ' press, so it is dropped here. Otherwise a literal tab would follow the spaces
            ' inserted by ProcessTabKey, and Mono would delete again after ProcessBackspace.
            e.Handled = True
            Exit Sub
        End If

        ' The base call comes first so that, for Enter, the line break is already inserted before
        ' the previous line's indent is measured below. The caret is then on the new line.
        MyBase.OnKeyPress(e)

        '
        ' Check to see if we got a CR key press.  If so, simulate the way
        ' that visual studio retains the indent of the previous line when it
        ' generates a newline.
        '
        If e.KeyChar = ControlChars.Cr Then
            Dim indent As Integer

            ' The previous line here is the one just split by Enter. Only spaces count, so a
            ' tab-indented line gives no indent.
            indent = CountLeadingSpacesOnPreviousLine()
            If indent <> 0 Then
                ' We're about to generate a newline, lets add
                ' indentation spaces to the current line (retain the
                ' indentation level of the previous line).
                SelectedText = Space(indent)
            End If
        End If
    End Sub

    '
    '***************************************************************************************
    '  Handle the KeyDown event to deal with read only state and to modify the
    ' way that the various multi-key hot keys work (for readonly text, ctrl-f, to control
    ' behavior of the ENTER, BACKSPACE, and TAB keys, SHIFT-TAB, etc.).
    '***************************************************************************************
    '
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' In read-only mode only Ctrl+F is handled here. Every other key falls through to the base
        ' control.
        If Me.ReadOnly Then
            '
            '  The following keys are defined when ReadOnly is true:
            '
            '       ctrl-f - Find
            '
            If e.KeyCode = Keys.F AndAlso e.Modifiers = Keys.Control Then
                HandleFind()
                e.Handled = True
                Exit Sub
            End If
        Else
            '
            '  The following keys are defined when ReadOnly is false:
            '
            '       ctrl-v - Paste
            '       ctrl-f - Find (OR find and replace)
            '
            '   To control the behavior of TAB, SHIFT-TAB, BACKSPACE, and ENTER we've
            ' subclassed the following events.  The OnKeyDown and OnKeyPress events are used to
            ' assist with logic (standard behaviors, see bc documentation for more
            ' details).
            '
            If e.KeyCode = Keys.V AndAlso e.Modifiers = Keys.Control Then
                ' Ctrl+V goes through DoPaste, so only the clipboard's plain text is inserted.
                HandlePaste()
                e.Handled = True
                Exit Sub
            ElseIf e.KeyCode = Keys.F AndAlso e.Modifiers = Keys.Control Then
                HandleFind()
                e.Handled = True
                Exit Sub
            ElseIf e.KeyCode = Keys.Tab Then
                ' Only Shift on its own counts as unindent. Ctrl+Shift+Tab and other combinations
                ' indent.
                ProcessTabKey(e.Modifiers = Keys.Shift)
                e.Handled = True
                Exit Sub
            ElseIf e.KeyCode = Keys.Back Then
                ProcessBackspace()
                e.Handled = True
                Exit Sub
            ElseIf e.KeyCode = Keys.Z AndAlso e.Modifiers = Keys.Control Then
                ' Ctrl+Z uses this control's history, as Edit > Undo does, not Mono's.
                If CanUndo() Then
                    HandleUndo()
                End If
                e.Handled = True
                Exit Sub
            ElseIf (e.KeyCode = Keys.E AndAlso e.Modifiers = Keys.Control) OrElse _
                 (e.KeyCode = Keys.J AndAlso e.Modifiers = Keys.Control) OrElse _
                 (e.KeyCode = Keys.L AndAlso e.Modifiers = Keys.Control) OrElse _
                 (e.KeyCode = Keys.R AndAlso e.Modifiers = Keys.Control) OrElse _
                 (e.KeyCode = Keys.B AndAlso e.Modifiers = Keys.Control) OrElse _
                 (e.KeyCode = Keys.I AndAlso e.Modifiers = Keys.Control) OrElse _
                 (e.KeyCode = Keys.U AndAlso e.Modifiers = Keys.Control) OrElse _
                 (e.KeyCode = Keys.L AndAlso e.Modifiers = (Keys.Control Or Keys.Shift)) OrElse _
                 (e.KeyCode = Keys.N AndAlso e.Modifiers = (Keys.Control Or Keys.Shift)) Then
                ' These shortcuts are swallowed so they never reach the base RichTextBox key
                ' handling.
                e.Handled = True
                Exit Sub
            End If
        End If

        '
        '  Fall thru for the standard key processing.
        '
        MyBase.OnKeyDown(e)
    End Sub

    '
    '***************************************************************************************
    '  OnLinkClicked - Open the clicked link.
    '***************************************************************************************
    '
    Protected Overrides Sub OnLinkClicked(ByVal e As LinkClickedEventArgs)
        CommonTools.OpenURL(e.LinkText)
    End Sub


    '
    '***************************************************************************************
    '  Undo history - Mono's own undo does not give the text back, so each step keeps the
    ' text, selection start and selection length to go back (or forward) to.
    '***************************************************************************************
    '
    Private m_Undo As New Stack(Of Object())
    Private m_Redo As New Stack(Of Object())
    Private m_State As Object() = {"", 0, 0}    ' the text now and the selection before the next change
    Private m_Taken As Boolean                  ' the selection of the action under way is taken
    Private m_Typing As Boolean                 ' the last step is a typed run the next character joins

    Private Sub TakeState()
        ' The first call of an action keeps the user's selection, not the one the action selects.
        If Not m_Taken Then
            ' A caret moved since the last typed character starts a new step.
            m_Typing = m_Typing AndAlso SelectionStart = CInt(m_State(1)) AndAlso SelectedText.Length = 0
            m_State = {m_State(0), SelectionStart, SelectedText.Length}
            m_Taken = True
        End If
    End Sub

    Private Sub Restore(ByVal from As Stack(Of Object()), ByVal [to] As Stack(Of Object()))
        Dim state As Object() = from.Pop()

        [to].Push({Text, SelectionStart, SelectedText.Length})
        m_State = state ' so OnTextChanged finds no change to keep
        m_Typing = False
        MyBase.Text = CStr(state(0))
        [Select](CInt(state(1)), CInt(state(2)))
    End Sub

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            ' Text set by the host (a macro or an object loaded) is no step to undo, as on Windows.
            MyBase.Text = value
            m_Undo.Clear()
            m_Redo.Clear()
        End Set
    End Property

    Public Overrides Property SelectedText() As String
        Get
            Return MyBase.SelectedText
        End Get
        Set(ByVal value As String)
            TakeState()
            MyBase.SelectedText = value
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' A key (WM_KEYDOWN, WM_CHAR) takes the selection before Mono changes the text: Mono raises
        ' SelectionChanged only after the change.
        If m.Msg = &H100 OrElse m.Msg = &H102 Then TakeState()
        MyBase.WndProc(m)
        m_Taken = False
    End Sub

    '
    '***************************************************************************************
    '  Pass change related events thru to our parent
    '***************************************************************************************
    '
    Protected Overrides Sub OnSelectionChanged(ByVal e As EventArgs)
        MyBase.OnSelectionChanged(e)
        RaiseEvent UpdateEnabled(Me, New EventArgs)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ' Mono raises TextChanged also where nothing changed, so the text is compared.
        Dim newText As String = Text
        If newText <> CStr(m_State(0)) Then
            ' One character typed at the caret (or over the selection) joins the typed run before it.
            Dim typed As Boolean = SelectionStart = CInt(m_State(1)) + 1 AndAlso _
                newText.Length = CStr(m_State(0)).Length - CInt(m_State(2)) + 1
            If Not (typed AndAlso m_Typing) Then
                m_Undo.Push(m_State)
            End If
            m_Typing = typed
            m_Redo.Clear()
        End If
        m_State = {newText, SelectionStart, SelectedText.Length}
        m_Taken = False

        MyBase.OnTextChanged(e)
        RaiseEvent UpdateEnabled(Me, New System.EventArgs)

        ' Only changes made while the find dialog is active are flagged. findDialogActive is set
        ' when the dialog activates and cleared when it deactivates or closes.
        If findDialogActive Then
            findDialogChangedText = True
        End If
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        RaiseEvent UpdateEnabled(Me, New System.EventArgs)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        MyBase.OnLeave(e)
        RaiseEvent UpdateEnabled(Me, New System.EventArgs)
    End Sub

    '
    '***************************************************************************************
    '  Close the find dialog when we or our owner change visibility
    '***************************************************************************************
    '
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        ' Any visibility change of the control, showing as well as hiding, closes the dialog.
        CloseFindDialog()
    End Sub

    Private Sub owner_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) _
      Handles owner.VisibleChanged
        CloseFindDialog()
    End Sub

    '
    '***************************************************************************************
    '  popupMenu_Popup - Adjust the state of the control based on the current state.
    '***************************************************************************************
    '
    Private Sub popupMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) _
     Handles popupMenu.Popup
        ' Menu item state is recomputed each time the menu opens rather than tracked while
        ' editing.
        EnableMenuItems()
    End Sub

    '
    '***************************************************************************************
    ' undo_click
    '***************************************************************************************
    '
    Private Sub undo_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleUndo()
    End Sub

    Private Sub redo_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleRedo()
    End Sub

    Private Sub cut_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleCut()
    End Sub

    Private Sub copy_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleCopy()
    End Sub

    Private Sub paste_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandlePaste()
    End Sub

    Private Sub delete_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleDelete()
    End Sub

    Private Sub selectAll_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleSelectAll()
    End Sub

    Private Sub clearAll_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleClearAll()
    End Sub

    Private Sub replace_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleFind()
    End Sub

    Private Sub indent_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleIndent()
    End Sub

    Private Sub unindent_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleUnindent()
    End Sub

    Private Sub comment_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleComment()
    End Sub

    Private Sub uncomment_Click(ByVal sender As Object, ByVal e As EventArgs)
        HandleUncomment()
    End Sub

    Private Sub findDialog_Closing(ByVal sender As Object, _
                                   ByVal e As CancelEventArgs) Handles findDialog.Closing
        HandleFindDeactivate()
        ' Clearing these fields makes the next ShowFindDialog create and position a fresh dialog.
        ' HandleFindDeactivate runs first so any pending change notification is raised before the
        ' dialog goes.
        findDialog = Nothing

        owner = Nothing
    End Sub

    Private Sub findDialog_Activated(ByVal sender As Object, ByVal e As EventArgs) _
      Handles findDialog.Activated
        findDialogActive = True
    End Sub

    Private Sub findDialog_Deactivate(ByVal sender As Object, ByVal e As EventArgs) _
      Handles findDialog.Deactivate
        HandleFindDeactivate()
    End Sub

    ''' <summary>
    ''' Text changes made while the find dialog is active are collected and reported once, as
    ''' TextChangedByFindDialog, when the dialog deactivates or closes. UpdateEnabled is still
    ''' raised for each change.
    ''' </summary>
    Private Sub HandleFindDeactivate()
        If findDialogChangedText Then
            RaiseEvent TextChangedByFindDialog(Me, New EventArgs)
        End If

        findDialogChangedText = False
        findDialogActive = False
    End Sub

    '
    '***************************************************************************************
    '  RichTextEx Win32 API declarations and wrappers.
    '***************************************************************************************
    '
    Private Const ECO_AUTOWORDSELECTION As Integer = &H1
    Private Const ECO_AUTOVSCROLL As Integer = &H40
    Private Const ECO_AUTOHSCROLL As Integer = &H80
    Private Const ECO_NOHIDESEL As Integer = &H100
    Private Const ECO_READONLY As Integer = &H800
    Private Const ECO_WANTRETURN As Integer = &H1000
    Private Const ECO_SAVESEL As Integer = &H8000
    Private Const ECO_SELECTIONBAR As Integer = &H1000000 '[win98]
    Private Const ECO_VERTICAL As Integer = &H400000

    Private Const ECOOP_SET As Integer = &H1
    Private Const ECOOP_OR As Integer = &H2
    Private Const ECOOP_AND As Integer = &H3
    Private Const ECOOP_XOR As Integer = &H4


    Private Const WM_USER As Integer = &H400
    Private Const EM_SETOPTIONS As Integer = (WM_USER + 77)
    Private Const EM_GETOPTIONS As Integer = (WM_USER + 78)
    Private Const EM_LINELENGTH As Integer = &HC1
    Private Const EM_GETLINE As Integer = &HC4
    Private Const EM_GETLINECOUNT As Integer = &HBA
    Private Const EM_LINEFROMCHAR As Integer = &HC9
    Private Const EM_LINEINDEX As Integer = &HBB
    Private Const EM_GETFIRSTVISIBLELINE As Integer = &HCE
    Private Const EM_LINESCROLL As Integer = &HB6
    Private Const EM_POSFROMCHAR As Integer = &HD6
    Private Const EM_GETSEL As Integer = &HB0
    Private Const EM_SETSEL As Integer = &HB1
    Private Const EM_CANUNDO As Integer = &HC6
    Private Const EM_SETTEXTEX As Integer = (WM_USER + 97)
    Private Const EM_GETTEXTEX As Integer = (WM_USER + 94)
    Private Const EM_GETSELTEXT As Integer = (WM_USER + 62)
    Private Const EM_REPLACESEL As Integer = &HC2
    Private Const EM_STREAMOUT As Integer = (WM_USER + 74)
    Private Const EM_STREAMIN As Integer = (WM_USER + 73)
    Private Const EM_SCROLLCARET As Integer = &HB7
    Private Const EM_FINDTEXTEX As Integer = (WM_USER + 79)
    Private Const EM_CHARFROMPOS As Integer = &HD7
    Private Const EM_GETRECT As Integer = &HB2
    Private Const EM_SETRECT As Integer = &HB3

    '
    '***************************************************************************************
    '  TurnOffAutoWordSelection - The Rich Text Control has a feature to auto-select
    ' an entire word when it gets focus.  Turn this off.
    '***************************************************************************************
    '
    Public Function TurnOffAutoWordSelection() As Integer
        '
        '  Unfortunetly there are no managed methods for dealing with editor options.
        '   Grab the handle to our window and send EM_SETOPTIONS, toggling
        '  ECO_AUTOWORDSELECTION off.
        '
        Dim msg As Message = Message.Create(Handle, EM_SETOPTIONS, New IntPtr(ECOOP_XOR), New IntPtr(ECO_AUTOWORDSELECTION))
        ' The message goes straight to the base window procedure. Reading Handle creates the
        ' native window if it does not exist yet, so this also works from the constructor.
        ' ECOOP_XOR flips the flag, so a second call would turn auto word selection back on.
        MyBase.WndProc(msg)
        Return msg.Result.ToInt32()
    End Function

    '
    '***************************************************************************************
    '  GetLine - Returns the line in which the requested character index is found.
    '***************************************************************************************
    '
    Public Function GetLine(ByVal charindex As Integer) As Integer
        '
        '  Use EM_LINEFROMCHAR to determine which line this character is in.
        '   Grab the handle to our window and send EM_LINEFROMCHAR, passing
        ' the character index.
        '
        Dim msg As Message = Message.Create(Handle, EM_LINEFROMCHAR, New IntPtr(charindex), New IntPtr(0))
        MyBase.WndProc(msg)
        Return msg.Result.ToInt32()
    End Function

    '
    '***************************************************************************************
    '  GetLineStart - Returns the character index in which the specified line is found.
    ' (Actually returns the character index of the first character in the line.)
    '***************************************************************************************
    '
    Public Function GetLineStart(ByVal line As Integer) As Integer
        '
        '  The managed call gives what EM_LINEINDEX gives (-1 past the last line); Mono's
        ' window procedure answers no EM_ message.
        '
        Return GetFirstCharIndexFromLine(line)
    End Function

    '
    '***************************************************************************************
    '  GetLineLength - Returns length of the given line
    '***************************************************************************************
    '
    Public Function GetLineLength(ByVal line As Integer) As Integer
        '
        '   Use EM_LINELENGTH to determine the length of the line.
        '   Grab the handle to our window and send EM_LINELENGTH, passing the line
        ' number.
        '
        Dim msg As Message = Message.Create(Handle, EM_LINELENGTH, New IntPtr(line), New IntPtr(0))
        MyBase.WndProc(msg)
        Return msg.Result.ToInt32()
    End Function

    '
    '***************************************************************************************
    '  GetLineCount - Returns the number of lines in the current text.
    '***************************************************************************************
    '
    Public Function GetLineCount() As Integer
        '
        '  Use EM_GETLINECOUNT to determine the number of lines.
        '   Grab the handle to our window and send EM_GETLINECOUNT. The parameters
        ' are ignored for this message.
        '
        Dim msg As Message = Message.Create(Handle, EM_GETLINECOUNT, New IntPtr(0), New IntPtr(0))
        MyBase.WndProc(msg)
        Return msg.Result.ToInt32()
    End Function

    '
    '***************************************************************************************
    '  GetCurrentLineStart - Returns the character index of the first character on
    ' the current line.
    '***************************************************************************************
    '
    Public Function GetCurrentLineStart() As Integer
        '
        '  Use EM_LINEINDEX to determine the character index for the first character
        ' in the line.
        '   Grab the handle to our window and send EM_LINEINDEX, passing -1
        ' (line of the caret).
        '
        Dim msg As Message = Message.Create(Handle, EM_LINEINDEX, New IntPtr(-1), New IntPtr(0))
        MyBase.WndProc(msg)
        Return msg.Result.ToInt32()
    End Function

    '
    '***************************************************************************************
    '  GetCurrentLine - Returns the current line number.
    '***************************************************************************************
    '
    Public Function GetCurrentLine() As Integer
        '
        '  Use EM_LINEFROMCHAR to determine which line this character is in.
        '   Grab the handle to our window and send EM_LINEFROMCHAR, passing
        ' -1 as the character index (line of the caret).
        '
        Dim msg As Message = Message.Create(Handle, EM_LINEFROMCHAR, New IntPtr(-1), New IntPtr(0))
        MyBase.WndProc(msg)
        Return msg.Result.ToInt32()
    End Function

    '
    '***************************************************************************************
    '  GetFirstVisibleLine - Returns the Line index of the first visible line.
    '***************************************************************************************
    '
    Public Function GetFirstVisibleLine() As Integer
        '
        '   Use EM_GETFIRSTVISIBLELINE to obtain the first visible line.
        '
        Dim msg As Message = Message.Create(Handle, EM_GETFIRSTVISIBLELINE, New IntPtr(0), New IntPtr(0))
        MyBase.WndProc(msg)
        Return msg.Result.ToInt32()
    End Function

    '
    '***************************************************************************************
    '  GetLastVisibleLine - Returns the Line index of the last fully visible line.
    '***************************************************************************************
    '
    Public Function GetLastVisibleLine() As Integer
        ' Samples the left edge two pixels above the bottom of the control and converts the
        ' nearest character to a line index.
        Return GetLine(GetCharIndexFromPosition(New Point(0, Height - 2)))
    End Function
End Class
