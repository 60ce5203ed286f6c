' Presents a window that lists the objects supplied by an IObjectAccessor and shows an editing
' control for the one selected object, with cut, copy, paste, undo, indent, comment, print and
' export commands. Toolbar buttons, menu items and keys all route to one HandleCommand routine per
' command, which acts on the instructions editor while it holds focus and on the object list
' otherwise, then refreshes through UpdateEnabled or UpdateControl. Object controls are cached by
' object id and kept only while their editor has undo or redo history. m_Frozen is set around each
' programmatic change so list, editor and accessor events raised meanwhile are ignored, and
' UpdateData writes edits back through the accessor and saves them.
Imports MiveNex.Utilities
Imports MiveNex.FractalTools
Imports System.Drawing.Printing
Public Class ObjectBrowser

    ''' <summary>
    ''' InitializeComponent must run before anything touches panel or lstObjs. Reset then loads the
    ''' accessor's objects and builds the first control.
    ''' </summary>
    Public Sub New(ByVal accessor As IObjectAccessor)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_MinimumSizeCodeView = New Size(panel.ClientSize.Width - 2 * Pad, panel.ClientSize.Height - 2 * Pad)
        Reset(accessor)

    End Sub

#Region " Members "

    ''' <summary>
    ''' Margin in pixels kept on every side of the hosted control, so 2 * Pad is subtracted from
    ''' each panel dimension.
    ''' </summary>
    Private Const Pad As Integer = 8
    ''' <summary>
    ''' The control characters that Ctrl+X, C, V, Z and Y produce in KeyPress.
    ''' </summary>
    Private Enum KeyEnum
        ctrlC = 3
        ctrlV = 22
        ctrlX = 24
        ctrlY = 25
        ctrlZ = 26
    End Enum
    Private Shared m_MinimumSizeCodeView As Size
    Private WithEvents m_Accessor As IObjectAccessor
    Private WithEvents m_Clipboard As ObjectClipboard
    Private WithEvents m_Instructions As RichTextBoxEx
    ''' <summary>
    ''' Object controls keyed by the object's Guid, so switching back to an edited object reuses its
    ''' control and its undo history; 1000 is only the initial capacity.
    ''' </summary>
    Private m_ObjectControls As Hashtable = New Hashtable(1000)
    ''' <summary>
    ''' The control now shown in the panel, or Nothing when zero or several list items are selected.
    ''' </summary>
    Private m_ObjectControl As IObjectControl
    ''' <summary>
    ''' True when the accessor's object list is the very same instance as its built-in list; editing
    ''' commands and UpdateData then return early.
    ''' </summary>
    Private m_ReadOnly As Boolean
    Private m_Title As String
    Private m_CodeViewActive As Boolean = False
    ''' <summary>
    ''' Starts True so events raised while the designer builds the form are ignored until Reset
    ''' finishes.
    ''' </summary>
    Private m_Frozen As Boolean = True

#End Region

#Region " Focus "
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' Moving focus to the list on each resize makes InstructionsActive report False
        ' afterwards, so shared commands target the list until the editor is focused again.
        lstObjs.Focus()
        MyBase.OnResize(e)
    End Sub
#End Region

#Region " Reset "
    ''' <summary>
    ''' Loads the accessor's state into the window; called once from the constructor, and must
    ''' finish with UpdateControl since the freeze suppresses the selection event that would
    ''' otherwise build the control.
    ''' </summary>
    Private Sub Reset(ByVal accessor As IObjectAccessor)
        m_Frozen = True ' avoid events during this initialization

        m_Accessor = accessor
        With m_Accessor

            ' establish read-only state...automatically treat acceses to built-in Objects as read-only
            m_ReadOnly = (.Objects() Is .BuiltInObjects())
            m_Clipboard = .Clipboard()
            lstObjs.ObjectClipboard = m_Clipboard
            ' Count is used as a Boolean here: any nonzero count is True, so an empty accessor
            ' leaves nothing selected and the panel shows the empty box.
            If .Objects.Count Then
                lstObjs.Items.AddRange(.Objects.ToArray)
                ' Clearing undo after the load keeps the initial fill from being an undoable step.
                lstObjs.ClearUndo()
                lstObjs.SelectedIndex = 0
            End If

            ' change form title if this browser is open to a read-only object class
            If m_ReadOnly Then
                m_Title = .Name() & " [read-only]"
            Else
                m_Title = .Name()
            End If
            Text = m_Title

        End With

        m_Frozen = False
        UpdateControl()
    End Sub

    Public Function Accessor() As IObjectAccessor
        Return m_Accessor
    End Function
#End Region

#Region " Update "
    ''' <summary>
    ''' Flushes the shown control's pending edits into its object, hands the whole current list to
    ''' the accessor and saves. Runs on deactivate, close, rename and find-dialog replacements.
    ''' </summary>
    Private Sub UpdateData()
        If m_ReadOnly Then Return ' to speed performance during form closed, etc.
        If m_Frozen Then Return

        ' Freezing here also makes the ObjectsSaved event raised by this save return at its guard
        ' instead of refreshing the list.
        m_Frozen = True ' avoid events during this update
        If Not m_ObjectControl Is Nothing Then
            m_ObjectControl.UpdateData() ' update program instructions, if necessary
        End If
        m_Accessor.ResetObjects(lstObjs.Items) ' update objects, if necessary
        m_Accessor.SaveToFile()

        m_Frozen = False
    End Sub

    ''' <summary>
    ''' Sets every edit command's enabled state for whichever target has focus, then copies each
    ''' menu state to its toolbar twin so both always agree.
    ''' </summary>
    Private Sub UpdateEnabled()
        If m_Frozen Then Return ' avoid '.Has' calls below during this update

        ' Editor branch: indent, comment and find exist only here, and moving items is disabled
        ' because it applies only to the list.
        If InstructionsActive() Then
            MenuCut.Enabled = Not m_ReadOnly AndAlso m_Instructions.CanCut
            MenuCopy.Enabled = m_Instructions.CanCopy
            MenuPaste.Enabled = Not m_ReadOnly AndAlso m_Instructions.CanPaste
            MenuDelete.Enabled = Not m_ReadOnly AndAlso m_Instructions.CanDelete
            MenuSelectAll.Enabled = True
            MenuMoveUp.Enabled = False
            MenuMoveDown.Enabled = False
            MenuUndo.Enabled = m_Instructions.CanUndo
            MenuRedo.Enabled = m_Instructions.CanRedo
            MenuFind.Enabled = m_Instructions.CanFind
            MenuIncreaseIndent.Enabled = Not m_ReadOnly AndAlso m_Instructions.CanIndent
            MenuDecreaseIndent.Enabled = Not m_ReadOnly AndAlso m_Instructions.CanUnindent
            MenuCommentBlock.Enabled = Not m_ReadOnly AndAlso m_Instructions.CanComment
            MenuUncommentBlock.Enabled = Not m_ReadOnly AndAlso m_Instructions.CanUncomment

            statusPanel.Text = "Editing program instructions"
        Else
            ' List branch: edits depend on the list's selection and the shared clipboard, and
            ' editor-only commands are disabled.
            MenuCut.Enabled = Not m_ReadOnly AndAlso lstObjs.CanCutItems()
            MenuCopy.Enabled = lstObjs.CanCopyItems()
            MenuPaste.Enabled = Not m_ReadOnly AndAlso lstObjs.CanPasteItems()
            MenuDelete.Enabled = Not m_ReadOnly AndAlso lstObjs.CanDeleteItems()
            MenuSelectAll.Enabled = True
            MenuMoveUp.Enabled = Not m_ReadOnly AndAlso lstObjs.CanMoveItemsUp()
            MenuMoveDown.Enabled = Not m_ReadOnly AndAlso lstObjs.CanMoveItemsDown()
            MenuUndo.Enabled = Not m_ReadOnly AndAlso lstObjs.CanUndo()
            MenuRedo.Enabled = Not m_ReadOnly AndAlso lstObjs.CanRedo()
            MenuFind.Enabled = False
            MenuIncreaseIndent.Enabled = False
            MenuDecreaseIndent.Enabled = False
            MenuCommentBlock.Enabled = False
            MenuUncommentBlock.Enabled = False

            statusPanel.Text = "Editing program list"
        End If

        MenuNew.Enabled = Not m_ReadOnly
        ' Code view, rename and printing all need a shown control; export does not, since it can
        ' take the whole list.
        MenuCodeView.Enabled = Not m_ObjectControl Is Nothing
        MenuRename.Enabled = Not m_ReadOnly AndAlso Not m_ObjectControl Is Nothing
        MenuExport.Enabled = True
        MenuPageSetup.Enabled = Not m_ObjectControl Is Nothing
        MenuPrintPreview.Enabled = Not m_ObjectControl Is Nothing
        MenuPrint.Enabled = Not m_ObjectControl Is Nothing

        tbNew.Enabled = MenuNew.Enabled
        tbCodeView.Enabled = MenuCodeView.Enabled
        tbRename.Enabled = MenuRename.Enabled
        tbCut.Enabled = MenuCut.Enabled
        tbCopy.Enabled = MenuCopy.Enabled
        tbPaste.Enabled = MenuPaste.Enabled
        tbDelete.Enabled = MenuDelete.Enabled
        tbMoveUp.Enabled = MenuMoveUp.Enabled
        tbMoveDown.Enabled = MenuMoveDown.Enabled
        tbUndo.Enabled = MenuUndo.Enabled
        tbRedo.Enabled = MenuRedo.Enabled
        tbFind.Enabled = MenuFind.Enabled
        tbIncreaseIndent.Enabled = MenuIncreaseIndent.Enabled
        tbDecreaseIndent.Enabled = MenuDecreaseIndent.Enabled
        tbCommentBlock.Enabled = MenuCommentBlock.Enabled
        tbUncommentBlock.Enabled = MenuUncommentBlock.Enabled
        tbExport.Enabled = MenuExport.Enabled
    End Sub

    ''' <summary>
    ''' The editor counts as active only while it or a child holds keyboard focus; this decides the
    ''' target of every shared command.
    ''' </summary>
    Private Function InstructionsActive() As Boolean
        If m_Instructions Is Nothing OrElse Not m_Instructions.ContainsFocus Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the panel for the current selection: flushes and possibly discards the old control,
    ''' finds or creates a control for a single selected object, then sizes it and refreshes command
    ''' states.
    ''' </summary>
    Private Sub UpdateControl()
        If m_Frozen Then Return ' to avoid attempting list selection event or '.Has' calls below(via UpdateEnabled())

        ' The old control is taken off the panel before it may be disposed below.
        panel.Controls.Clear()

        ' handle case in which current object control is empty of content and no longer needed
        If Not m_ObjectControl Is Nothing Then
            ' Edits are flushed first so nothing is lost if the control is discarded next.
            m_ObjectControl.UpdateData()
            ' A control whose editor has no undo or redo history holds nothing worth keeping, so
            ' it leaves the cache and is disposed; switching back to that object rebuilds the
            ' control from the object.
            If Not m_Instructions.CanUndo AndAlso Not m_Instructions.CanRedo Then
                m_Instructions = Nothing
                m_ObjectControls.Remove(m_ObjectControl.ObjectId())
                m_ObjectControl.Control.Dispose()
            End If
        End If

        If lstObjs.CountSelected = 1 Then
            ' a single object is selected, activate it

            Dim o As Object = lstObjs.SelectedItem
            Dim id As Guid = m_Accessor.ObjectId(o)
            ' A cached control is reused only if it still matches the object, as checked below.
            If m_ObjectControls.Contains(id) Then
                m_ObjectControl = m_ObjectControls(id)
            Else
                m_ObjectControl = Nothing
            End If

            ' A control is created when none is cached for this id or when the cached one no
            ' longer matches the object.
            If m_ObjectControl Is Nothing OrElse Not m_ObjectControl.ObjectMatch(o) Then
                ' we must update if either:
                '       our current object control is for a different object, or
                '       our current object control is collapsed, and thus must be recreated

                ' delete current object control if we still have one
                If Not m_ObjectControl Is Nothing Then
                    ' The stale entry is removed by the selected object's id before the new
                    ' control is added under its own id, so the cache keeps one control per id.
                    m_ObjectControls.Remove(id)
                    m_ObjectControl.Control.Dispose()
                End If

                ' create new object control
                m_ObjectControl = m_Accessor.CreateControl()
                m_ObjectControl.Reset(o, m_ReadOnly)
                m_ObjectControls.Add(m_ObjectControl.ObjectId(), m_ObjectControl)
            End If
            ' The view mode is applied on every activation because a cached control may have been
            ' built under the other mode.
            m_ObjectControl.CodeView(m_CodeViewActive)

            m_ObjectControl.Control.Location = New Point(Pad, Pad)
            ' Rebinding the WithEvents field moves the UpdateEnabled and TextChangedByFindDialog
            ' handlers to the new editor.
            m_Instructions = m_ObjectControl.Instructions()
            ' Scrolling is offered only in the normal view; in code view the control is given a
            ' fixed size instead.
            panel.AutoScroll = Not m_CodeViewActive
            panel.Controls.Add(m_ObjectControl.Control())
        Else
            ' nothing or something other than a single object is selected, so no object is active
            panel.AutoScroll = False
            ' With no single object the panel shows the blank group box and editor commands lose
            ' their target.
            panel.Controls.Add(EmptyGroupbox())
            m_ObjectControl = Nothing
            m_Instructions = Nothing
        End If

        ResizeControl()
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Sizes the shown control to at least the panel's inner area. Example: panel client 400x300
    ''' gives limits 384x284; a natural size of 500x200 becomes 500x284, so the width overflows and
    ''' AutoScroll scrolls it.
    ''' </summary>
    Private Sub ResizeControl()
        If Not m_ObjectControl Is Nothing Then
            Dim maxheight As Integer = panel.ClientSize.Height - 2 * Pad
            Dim maxwidth As Integer = panel.ClientSize.Width - 2 * Pad
            Dim size As Size
            If m_CodeViewActive Then
                size = m_MinimumSizeCodeView
            Else
                size = m_ObjectControl.ControlSize()
            End If
            ' Each dimension only grows to fill the panel, never shrinks below the starting size,
            ' so a larger control keeps its full extent.
            If maxheight > size.Height Then size.Height = maxheight
            If maxwidth > size.Width Then size.Width = maxwidth
            m_ObjectControl.Control.Size = size

        End If
    End Sub

    Private Function EmptyGroupbox() As GroupBox
        ' Note: as an easy way to erase the Panel's background, this function returns a
        '           GroupBox of the appropriate dimensions with invisible borders.
        ' Initialize the member instance of this GroupBox only once.

        If m_EmptyGroupbox Is Nothing Then
            m_EmptyGroupbox = New GroupBox
            ' Anchoring to all four sides lets later panel resizes stretch the box without another
            ' call.
            m_EmptyGroupbox.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        End If

        ' Resize working box to match the Panel here.
        ' Note: this function must be called for the GroupBox bounds to be accurate as 
        ' the panel's ClientSize is unreliable as accessed during initialization.
        Dim size As Size = panel.ClientSize
        m_EmptyGroupbox.SetBounds(Pad, Pad, size.Width - 2 * Pad, size.Height - 2 * Pad)
        Return m_EmptyGroupbox

    End Function
    ''' <summary>
    ''' Created on first use by EmptyGroupbox and reused for every empty selection.
    ''' </summary>
    Private m_EmptyGroupbox As GroupBox
#End Region

#Region " Commands "
    ''' <summary>
    ''' Appends a fresh object from the accessor. ItemsChanging has no freeze guard, so duplicate
    ''' ids are still renamed during the add; the freeze only stops selection events until
    ''' UpdateControl runs.
    ''' </summary>
    Private Sub HandleCommand_New()
        If m_ReadOnly Then Return

        m_Frozen = True
        lstObjs.AddItem(m_Accessor.CreateObject)
        m_Frozen = False

        UpdateControl()
    End Sub

    ''' <summary>
    ''' Toggles between code view and normal view and rebuilds the panel in the new mode.
    ''' </summary>
    Private Sub HandleCommand_CodeView()
        If m_ObjectControl Is Nothing Then Return
        If m_Frozen Then Return

        m_Frozen = True
        m_CodeViewActive = Not m_CodeViewActive
        ' Each indicator is written only when it differs from the new mode, so whichever one
        ' already shows it is left alone; the freeze ignores any event these writes raise.
        If tbCodeView.Pushed <> m_CodeViewActive Then tbCodeView.Pushed = m_CodeViewActive
        If MenuCodeView.Checked <> m_CodeViewActive Then MenuCodeView.Checked = m_CodeViewActive
        m_Frozen = False

        UpdateControl()
    End Sub

    ''' <summary>
    ''' Asks for a new title for the shown object; on OK the title is set on the control, the list
    ''' entry is redrawn and the change is saved through UpdateData.
    ''' </summary>
    Private Sub HandleCommand_Rename()
        If m_ReadOnly OrElse m_ObjectControl Is Nothing Then Return

        ' open rename window and update if necessary
        Dim d As RenameDialog = New RenameDialog(m_ObjectControl.Title)
        If d.ShowDialog(Me) = DialogResult.OK Then
            m_ObjectControl.Title = d.Title
            m_Frozen = True
            ' Redraws the selected entry so the list shows the new title; frozen so the redraw
            ' does not rebuild the panel.
            lstObjs.UpdateSelectedItem()
            m_Frozen = False
            UpdateData()
        End If
        d.Dispose()

    End Sub

    ''' <summary>
    ''' Editor cuts only change command states; list cuts remove items and so change the selection,
    ''' which needs UpdateControl.
    ''' </summary>
    Private Sub HandleCommand_Cut()
        If m_ReadOnly Then Return

        If InstructionsActive() Then
            If Not m_Instructions.CanCut Then Return

            m_Frozen = True
            m_Instructions.HandleCut()
            m_Frozen = False

            UpdateEnabled()
        Else
            If Not lstObjs.CanCutItems Then Return

            m_Frozen = True
            lstObjs.CutItems()
            m_Frozen = False

            UpdateControl()
        End If

    End Sub

    ''' <summary>
    ''' Copying changes neither the list nor the selection, so both paths only refresh command
    ''' states; no read-only check, so built-in objects can be copied out.
    ''' </summary>
    Private Sub HandleCommand_Copy()
        If InstructionsActive() Then
            If Not m_Instructions.CanCopy Then Return

            m_Frozen = True
            m_Instructions.HandleCopy()
            m_Frozen = False

            UpdateEnabled()
        Else
            If Not lstObjs.CanCopyItems Then Return

            m_Frozen = True
            lstObjs.CopyItems()
            m_Frozen = False

            UpdateEnabled()
        End If
    End Sub

    ''' <summary>
    ''' List pastes add items, which raise ItemsChanging and get any duplicate ids renamed, then
    ''' UpdateControl shows the new selection.
    ''' </summary>
    Private Sub HandleCommand_Paste()
        If m_ReadOnly Then Return

        If InstructionsActive() Then
            If Not m_Instructions.CanPaste Then Return

            m_Frozen = True
            m_Instructions.HandlePaste()
            m_Frozen = False

            UpdateEnabled()
        Else
            If Not lstObjs.CanPasteItems() Then Return

            m_Frozen = True
            lstObjs.PasteItems()
            m_Frozen = False

            UpdateControl()
        End If

    End Sub

    ''' <summary>
    ''' Reached from the menu, toolbar and the list's Delete key; list deletions change the
    ''' selection, so the panel is rebuilt.
    ''' </summary>
    Private Sub HandleCommand_Delete()
        If m_ReadOnly Then Return

        If InstructionsActive() Then
            If Not m_Instructions.CanDelete Then Return

            m_Frozen = True
            m_Instructions.HandleDelete()
            m_Frozen = False

            UpdateEnabled()
        Else
            If Not lstObjs.CanDeleteItems Then Return

            m_Frozen = True
            lstObjs.DeleteItems()
            m_Frozen = False

            UpdateControl()
        End If

    End Sub

    ''' <summary>
    ''' In the list, selecting all of three items leaves three selected, so UpdateControl shows the
    ''' empty box; with one item that item's control is shown.
    ''' </summary>
    Private Sub HandleCommand_SelectAll()
        If InstructionsActive() Then
            m_Frozen = True
            m_Instructions.SelectAll()
            m_Frozen = False

            UpdateEnabled()
        Else
            m_Frozen = True
            lstObjs.SelectAll()
            m_Frozen = False

            UpdateControl()
        End If

    End Sub

    ''' <summary>
    ''' Reordering keeps the same objects selected, so only command states are refreshed; blocked
    ''' while the editor has focus.
    ''' </summary>
    Private Sub HandleCommand_MoveUp()
        If InstructionsActive() OrElse m_ReadOnly OrElse Not lstObjs.CanMoveItemsUp Then Return

        m_Frozen = True
        lstObjs.MoveItemsUp()
        m_Frozen = False

        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_MoveDown()
        If InstructionsActive() OrElse m_ReadOnly OrElse Not lstObjs.CanMoveItemsDown Then Return

        m_Frozen = True
        lstObjs.MoveItemsDown()
        m_Frozen = False

        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' List undo can add or remove items and change the selection, hence UpdateControl; editor undo
    ''' only changes button states.
    ''' </summary>
    Private Sub HandleCommand_Undo()
        If m_ReadOnly Then Return

        If InstructionsActive() Then
            If Not m_Instructions.CanUndo() Then Return

            m_Frozen = True
            m_Instructions.HandleUndo()
            m_Frozen = False

            UpdateEnabled()
        Else
            If Not lstObjs.CanUndo Then Return

            m_Frozen = True
            lstObjs.Undo()
            m_Frozen = False

            UpdateControl()
        End If

    End Sub

    Private Sub HandleCommand_Redo()
        If m_ReadOnly Then Return

        If InstructionsActive() Then
            If Not m_Instructions.CanRedo() Then Return

            m_Frozen = True
            m_Instructions.HandleRedo()
            m_Frozen = False

            UpdateEnabled()
        Else
            If Not lstObjs.CanRedo Then Return

            m_Frozen = True
            lstObjs.Redo()
            m_Frozen = False

            UpdateControl()
        End If
    End Sub

    ''' <summary>
    ''' Find works only in the editor and, having no read-only check, stays available for built-in
    ''' objects.
    ''' </summary>
    Private Sub HandleCommand_Find()
        If Not InstructionsActive() OrElse Not m_Instructions.CanFind Then Return

        m_Frozen = True
        m_Instructions.HandleFind()
        m_Frozen = False

        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Indent, unindent, comment and uncomment share one pattern: editor-only, refused when
    ''' read-only, and each checks the editor's matching Can property first.
    ''' </summary>
    Private Sub HandleCommand_IncreaseIndent()
        If m_ReadOnly OrElse Not InstructionsActive() OrElse Not m_Instructions.CanIndent Then Return

        m_Frozen = True
        m_Instructions.HandleIndent()
        m_Frozen = False

        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_DecreaseIndent()
        If m_ReadOnly OrElse Not InstructionsActive() OrElse Not m_Instructions.CanUnindent Then Return

        m_Frozen = True
        m_Instructions.HandleUnindent()
        m_Frozen = False

        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_CommentBlock()
        If m_ReadOnly OrElse Not InstructionsActive() OrElse Not m_Instructions.CanComment Then Return

        m_Frozen = True
        m_Instructions.HandleComment()
        m_Frozen = False

        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_UncommentBlock()
        If m_ReadOnly OrElse Not InstructionsActive() OrElse Not m_Instructions.CanUncomment Then Return

        m_Frozen = True
        m_Instructions.HandleUncomment()
        m_Frozen = False

        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Writes the selected items, or every item when nothing is selected, to a file chosen by the
    ''' user; any failure, including from the dialog, is shown as an error message.
    ''' </summary>
    Private Sub HandleCommand_Export()
        ' get default file string
        Dim filename As String = ""

        Dim e As System.Collections.ICollection
        Dim title As String
        Try
            If lstObjs.SelectionEmpty() Then
                title = "Export All Items"
                e = lstObjs.Items
            Else
                title = "Export Selected Items"
                e = lstObjs.SelectedItems()
            End If

            ' get filename
            If GlobalState.SaveFile(title, filename, "") Then
                ' The name as left by SaveFile is turned into a full path before saving.
                filename = GlobalState.FullPathToMyFile(filename)

                ' save current Objects file and update enabled
                m_Frozen = True
                ' The freeze makes any ObjectsSaved event from this save return early, and Finally
                ' clears it even when saving throws.
                Try
                    m_Accessor.SaveToFile(filename, e)
                Finally
                    m_Frozen = False
                End Try

            End If

        Catch ex As Exception
            MiveNex.Utilities.CommonTools.ShowError(ex.Message)
        End Try

    End Sub

    Private Sub HandleCommand_PageSetup()
        ' Note: MSDN article KB311499 claims a bug with PageSetupDialog 
        ' that can cause an infinite loop when invalid printer settings are loaded. The 
        ' suggested work-around, wrapping the call in a try...catch block, is employed
        ' here. Microsoft is aware of the problem but has not issued a fix for it as the
        ' bug occurs deep within the .NET framework and is not reproduceable by current 
        ' development tools.

        Dim d As PageSetupDialog = New PageSetupDialog()

        Try
            With d
                ' With Document set, the dialog applies its choices to MyPrintDocument's page
                ' settings.
                .Document = MyPrintDocument
                .ShowDialog(Me) ' OK to ignore return value
            End With

        Catch ex As Exception
            MiveNex.Utilities.CommonTools.ShowError(ex.Message)
        Finally
            d.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Shows a preview of the shown object's instructions text.
    ''' </summary>
    Private Sub HandleCommand_PrintPreview()
        Dim d As PrintPreviewDialog = New PrintPreviewDialog()
        ' Mono's preview prints through a status-dialog controller already on the document (as its Print
        ' dialog leaves one) and leaves its own on it: it gets none, and the old one is put back after.
        Dim Controller As PrintController = MyPrintDocument.PrintController
        MyPrintDocument.PrintController = Nothing

        Try
            ' The editor text is copied onto the print document before the dialog renders it; this
            ' relies on the editor being a RichTextBox and on a control being shown, which the
            ' menu's enabled state ensures.
            MyPrintDocument.Text = CType(m_Instructions, System.Windows.Forms.RichTextBox).Text

            With d
                .Document = MyPrintDocument
                .Icon = Icon
                .UseAntiAlias = True
                .ShowDialog(Me) ' OK to ignore return value
            End With

        Catch ex As Exception
            MiveNex.Utilities.CommonTools.ShowError(ex.Message)
        Finally
            ' Restored in Finally so the document keeps its controller even when the preview
            ' fails.
            MyPrintDocument.PrintController = Controller
            d.Dispose()
        End Try

    End Sub

    Private Sub HandleCommand_Print()
        Dim d As PrintDialog = New PrintDialog()

        Try
            ' Same text handoff as in preview; printing happens only when the user confirms the
            ' dialog.
            MyPrintDocument.Text = CType(m_Instructions, System.Windows.Forms.RichTextBox).Text

            With d
                .Document = MyPrintDocument
                If .ShowDialog(Me) = DialogResult.OK Then
                    ' The wait cursor covers the print call and is reset in Finally even if
                    ' printing throws.
                    Me.Cursor = Cursors.WaitCursor
                    Try
                        MyPrintDocument.Print()
                    Finally
                        Me.Cursor = Cursors.Default
                    End Try
                End If
            End With

        Catch ex As Exception
            MiveNex.Utilities.CommonTools.ShowError(ex.Message)
        Finally
            d.Dispose()
        End Try

    End Sub

    Private Sub HandleCommand_OpenDocumentation()
        CommonTools.OpenDocumentation("appwin\progbr.htm")
    End Sub
#End Region

#Region " Toolbar Handlers "
    ''' <summary>
    ''' Select Case True runs the first case whose button identity test is True, mapping each
    ''' toolbar button to the same handler as its menu item.
    ''' </summary>
    Private Sub tbToolbar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
        Select Case True
            Case e.Button Is tbNew
                HandleCommand_New()
            Case e.Button Is tbCodeView
                HandleCommand_CodeView()
            Case e.Button Is tbRename
                HandleCommand_Rename()
            Case e.Button Is tbCut
                HandleCommand_Cut()
            Case e.Button Is tbCopy
                HandleCommand_Copy()
            Case e.Button Is tbPaste
                HandleCommand_Paste()
            Case e.Button Is tbDelete
                HandleCommand_Delete()
            Case e.Button Is tbMoveUp
                HandleCommand_MoveUp()
            Case e.Button Is tbMoveDown
                HandleCommand_MoveDown()
            Case e.Button Is tbUndo
                HandleCommand_Undo()
            Case e.Button Is tbRedo
                HandleCommand_Redo()
            Case e.Button Is tbFind
                HandleCommand_Find()
            Case e.Button Is tbIncreaseIndent
                HandleCommand_IncreaseIndent()
            Case e.Button Is tbDecreaseIndent
                HandleCommand_DecreaseIndent()
            Case e.Button Is tbCommentBlock
                HandleCommand_CommentBlock()
            Case e.Button Is tbUncommentBlock
                HandleCommand_UncommentBlock()
            Case e.Button Is tbExport
                HandleCommand_Export()
            Case e.Button Is tbOpenDocumentation
                HandleCommand_OpenDocumentation()
        End Select
    End Sub
#End Region

#Region " Menu Handlers "
    Private Sub MenuUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUndo.Click
        HandleCommand_Undo()
    End Sub

    Private Sub MenuRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRedo.Click
        HandleCommand_Redo()
    End Sub

    Private Sub MenuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCut.Click
        HandleCommand_Cut()
    End Sub

    Private Sub MenuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCopy.Click
        HandleCommand_Copy()
    End Sub

    Private Sub MenuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPaste.Click
        HandleCommand_Paste()
    End Sub

    Private Sub MenuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        HandleCommand_Delete()
    End Sub

    Private Sub MenuSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSelectAll.Click
        HandleCommand_SelectAll()
    End Sub

    Private Sub MenuMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMoveUp.Click
        HandleCommand_MoveUp()
    End Sub

    Private Sub MenuMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMoveDown.Click
        HandleCommand_MoveDown()
    End Sub

    Private Sub MenuFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFind.Click
        HandleCommand_Find()
    End Sub

    Private Sub MenuIncreaseIndent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIncreaseIndent.Click
        HandleCommand_IncreaseIndent()
    End Sub

    Private Sub MenuDecreaseIndent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDecreaseIndent.Click
        HandleCommand_DecreaseIndent()
    End Sub

    Private Sub MenuCommentBlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCommentBlock.Click
        HandleCommand_CommentBlock()
    End Sub

    Private Sub MenuUncommentBlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUncommentBlock.Click
        HandleCommand_UncommentBlock()
    End Sub

    Private Sub MenuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNew.Click
        HandleCommand_New()
    End Sub

    Private Sub MenuRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRename.Click
        HandleCommand_Rename()
    End Sub

    Private Sub MenuCodeView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCodeView.Click
        HandleCommand_CodeView()
    End Sub

    Private Sub MenuExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExport.Click
        HandleCommand_Export()
    End Sub

    Private Sub MenuPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPageSetup.Click
        HandleCommand_PageSetup()
    End Sub

    Private Sub MenuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPrintPreview.Click
        HandleCommand_PrintPreview()
    End Sub

    Private Sub MenuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPrint.Click
        HandleCommand_Print()
    End Sub

    Private Sub MenuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        Close()
    End Sub

    Private Sub MenuOpenDocumentation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpenDocumentation.Click
        HandleCommand_OpenDocumentation()
    End Sub
#End Region

#Region " lstObjs "
    ''' <summary>
    ''' Each selection change rebuilds the panel, unless a frozen command is in progress, in which
    ''' case that command calls UpdateControl itself.
    ''' </summary>
    Private Sub lstObjs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObjs.SelectedIndexChanged
        UpdateControl()
    End Sub

    Private Sub lstObjs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstObjs.MouseDown
        ' IndexFromPoint returns a negative index for a click below the last item, which clears
        ' the selection and so empties the panel.
        Dim index As Integer = lstObjs.IndexFromPoint(e.X, e.Y)
        If index < 0 Then lstObjs.ClearSelected()
    End Sub

    Private Sub lstObjs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstObjs.KeyDown
        Select Case e.KeyCode
            Case Keys.Delete
                HandleCommand_Delete()
        End Select
    End Sub

    ''' <summary>
    ''' Ctrl key combinations reach KeyPress as control characters; marking them handled stops the
    ''' list's own handling after the command runs.
    ''' </summary>
    Private Sub lstObjs_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstObjs.KeyPress
        Select Case e.KeyChar
            Case ChrW(KeyEnum.ctrlX)
                HandleCommand_Cut()
                e.Handled = True
            Case ChrW(KeyEnum.ctrlC)
                HandleCommand_Copy()
                e.Handled = True
            Case ChrW(KeyEnum.ctrlV)
                HandleCommand_Paste()
                e.Handled = True
            Case ChrW(KeyEnum.ctrlZ)
                HandleCommand_Undo()
                e.Handled = True
            Case ChrW(KeyEnum.ctrlY)
                HandleCommand_Redo()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Runs before items are added: any incoming object whose id equals that of a listed object or
    ''' a built-in object gets a new id and a " (Copy)" title. Example: pasting a copied "Spiral"
    ''' back into its own list yields "Spiral (Copy)".
    ''' </summary>
    Private Sub lstObjs_ItemsChanging(ByVal sender As Object, ByVal e As MiveNex.Utilities.ListBoxEx.ItemsChangingEventArgs) Handles lstObjs.ItemsChanging
        Dim builtIns As ArrayList = m_Accessor.BuiltInObjects()

        If e.Update.Type = ListBoxEx.ListUpdate.UpdateType.AddItems Then
            Dim i As Integer, j As Integer

            ' handle any duplicate ids caused by this addition
            Dim count As Integer = lstObjs.Items.Count
            ' The existing items are copied into an array first, so each incoming id is compared
            ' against the list as it was before the addition.
            If Not count = 0 Then
                Dim listed(count - 1) As Object
                lstObjs.Items.CopyTo(listed, 0)

                Dim id As Guid
                For i = 0 To CType(e.Update.Items, Object()).Length - 1
                    id = m_Accessor.ObjectId(CType(e.Update.Items, Object())(i))

                    For j = 0 To count - 1
                        If m_Accessor.ObjectId(listed(j)).Equals(id) Then
                            ResetObject(CType(e.Update.Items, Object())(i))
                            Exit For
                        End If
                    Next j
                Next i
            End If

            ' handle any duplicate ids caused by this addition
            count = builtIns.Count
            ' Incoming objects are also checked against the built-ins, so a pasted built-in never
            ' shares its id.
            If Not count = 0 Then

                Dim id As Guid
                For i = 0 To CType(e.Update.Items, Object()).Length - 1
                    id = m_Accessor.ObjectId(CType(e.Update.Items, Object())(i))

                    For j = 0 To count - 1
                        If m_Accessor.ObjectId(builtIns(j)).Equals(id) Then
                            ResetObject(CType(e.Update.Items, Object())(i))
                            Exit For
                        End If
                    Next j
                Next i
            End If

        End If
    End Sub

    ''' <summary>
    ''' Gives the object a new id and a " (Copy)" title; the title is read before the id is reset.
    ''' </summary>
    Private Sub ResetObject(ByVal obj As Object)

        ' revert to safe name if overriding a built-in Object with the same name
        Dim name As String = m_Accessor.ObjectTitle(obj)
        m_Accessor.ResetObjectId(obj)
        m_Accessor.ResetObjectTitle(obj, name & " (Copy)")
    End Sub
#End Region

#Region " m_Accessor "
    ''' <summary>
    ''' Raised when the accessor saves, including saves made outside this window. If the accessor
    ''' now has more objects, the extra ones are taken to be appended at the end; otherwise the whole
    ''' list is refreshed.
    ''' </summary>
    Private Sub m_Accessor_ObjectsSaved() Handles m_Accessor.ObjectsSaved
        If m_Frozen Then Return ' '.Count generates infinite loop during this update

        With m_Accessor
            ' Example: 3 items listed and 5 objects in the accessor adds objects 3 and 4.
            If .Objects.Count > lstObjs.Items.Count Then
                ' if Objects were appended, just add them
                m_Frozen = True
                ' Every object past the listed count is added, so an outside save that appended
                ' several objects at once lists them all.
                For i As Integer = lstObjs.Items.Count To .Objects.Count - 1
                    lstObjs.Items.Add(.Objects.Item(i))
                Next i
                m_Frozen = False
            Else
                ' in other cases of saving data, refresh everything (I'm lazy)
                m_Frozen = True
                lstObjs.UpdateAll()
                m_Frozen = False
                If Not m_ObjectControl Is Nothing Then
                    ' Clearing the field makes UpdateControl skip writing the shown control's
                    ' edits back over the newly saved objects; the control is then looked up again
                    ' by id.
                    m_ObjectControl = Nothing
                    UpdateControl()
                End If
            End If
        End With
    End Sub
#End Region

#Region " panel "
    ''' <summary>
    ''' Keeps the shown control filling the panel as the window resizes.
    ''' </summary>
    Private Sub panel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles panel.Resize
        ResizeControl()
    End Sub
#End Region

#Region " m_Clipboard "
    ''' <summary>
    ''' Paste availability depends on the shared clipboard, which other windows can change too.
    ''' </summary>
    Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Clipboard.ContentsChanged
        UpdateEnabled()
    End Sub
#End Region

#Region " m_Instructions "
    Private Sub m_Instructions_UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Instructions.UpdateEnabled
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' A find-dialog replacement changes the text without the usual edit path, so it is saved right
    ''' away.
    ''' </summary>
    Private Sub m_Instructions_TextChangedByFindDialog(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Instructions.TextChangedByFindDialog
        UpdateData()
    End Sub
#End Region

#Region " ObjectBrowser "
    ''' <summary>
    ''' Refreshes command states on return, since the clipboard or saved data may have changed in
    ''' other windows.
    ''' </summary>
    Private Sub ObjectBrowser_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        UpdateEnabled()
    End Sub

    Private Sub ObjectBrowser_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Saving on deactivate lets other windows using the accessor see this window's edits.
        UpdateData()
    End Sub

    Private Sub ObjectBrowser_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Data is saved first because UpdateData still needs the shown control, which is disposed
        ' below.
        UpdateData()

        If Not m_ObjectControls.Count = 0 Then
            For Each entry As DictionaryEntry In m_ObjectControls
                m_ObjectControl = entry.Value
                m_ObjectControl.Control.Dispose()
            Next
            m_ObjectControls.Clear()
        End If

        ' Setting the WithEvents fields to Nothing also detaches their handlers from the accessor,
        ' clipboard and editor.
        m_Accessor = Nothing
        m_Clipboard = Nothing
        m_Instructions = Nothing
        m_ObjectControl = Nothing

        ' Left frozen so any event arriving after close returns at its guard.
        m_Frozen = True
    End Sub
#End Region

End Class
