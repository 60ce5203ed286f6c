' Edits an OrbitTrapControllerArray through a list box with a toolbar for new, cut, copy, paste,
' delete, reorder, undo and redo. The list box items are the working copy. Each command changes
' the list while m_Frozen is set, then UpdateEnabled copies the items back into the array and
' refreshes the toolbar buttons, and UpdateChildren tells the container that the image data
' changed. Keyboard and mouse events on the list go to the same command handlers as the toolbar.
' One ObjectClipboard is shared by every instance, so its ContentsChanged event lets paste
' availability follow copies made in any editor.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Public Class OrbitTrapControllerArrayEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

    ''' <summary>
    ''' Reset runs after InitializeComponent because it reads the designed Size and fills
    ''' lstControllers, which must already exist.
    ''' </summary>
    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal c As OrbitTrapControllerArray)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Reset(container, label, c)
    End Sub

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The current font is detached from the control before it is disposed, and any exception from
    ''' either step is swallowed.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            Dim f As Font = Me.Font : Me.Font = Nothing
            f.Dispose()
        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region " Static members "

    ''' <summary>
    ''' Shared across all instances of this editor, so items cut or copied in one editor can be
    ''' pasted in another.
    ''' </summary>
    Private Shared m_ObjectClipboard As New ObjectClipboard()

#End Region


#Region " Private members "

    Private m_Container As IPropertiesEditorContainer
    Private m_Controllers As OrbitTrapControllerArray
    ''' <summary>
    ''' Captured in Reset from the size at that moment and reported unchanged through
    ''' IPropertiesEditor.ControlSize.
    ''' </summary>
    Private m_ControlSize As Size

    Private WithEvents m_Clipboard As ObjectClipboard = m_ObjectClipboard
    ''' <summary>
    ''' While True, UpdateEnabled and UpdateChildren do nothing. It starts True so that events
    ''' raised while the list is being loaded do not write a half-filled list back into
    ''' m_Controllers.
    ''' </summary>
    Private m_Frozen As Boolean = True

#End Region


#Region " Private functions - Initialization "

    ''' <summary>
    ''' Loads the array into the list and clears the undo history so the initial fill cannot be
    ''' undone. Setting SelectedIndex to 0 assumes c holds at least one controller.
    ''' </summary>
    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal c As OrbitTrapControllerArray)
        m_Frozen = True

        Me.m_ControlSize = Me.Size
        Me.m_Container = container
        Me.m_Controllers = c

        ' The list performs its cut, copy and paste through the shared clipboard, so paste
        ' availability is shared too.
        lstControllers.ObjectClipboard = Me.m_Clipboard
        lstControllers.Items.AddRange(Me.m_Controllers.ToArray())
        lstControllers.ClearUndo()

        lstControllers.SelectedIndex = 0

        m_Frozen = False
        UpdateEnabled()
    End Sub

#End Region


#Region " Public functions "

    ''' <summary>
    ''' Redraws every item with updates suppressed, then resyncs and refreshes the buttons a single
    ''' time.
    ''' </summary>
    Public Sub UpdateForDisplay()
        m_Frozen = True
        lstControllers.UpdateAll()
        m_Frozen = False
        UpdateEnabled()
    End Sub

#End Region


#Region " Private functions - Updating "

    ''' <summary>
    ''' Rebuilds the array from the list items in their display order. The list is the source of
    ''' truth, and a change to the list reaches the array only when this runs.
    ''' </summary>
    Private Sub UpdateData()
        m_Controllers.Clear()
        m_Controllers.AddRange(lstControllers.Items)
    End Sub


    ''' <summary>
    ''' Skipped while frozen. Otherwise it syncs the array first, so the button states and the data
    ''' agree.
    ''' </summary>
    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            UpdateData()

            tbCut.Enabled = lstControllers.CanCutItems
            tbCopy.Enabled = lstControllers.CanCopyItems()
            tbPaste.Enabled = lstControllers.CanPasteItems
            tbDelete.Enabled = lstControllers.CanDeleteItems
            tbMoveUp.Enabled = lstControllers.CanMoveItemsUp()
            tbMoveDown.Enabled = lstControllers.CanMoveItemsDown()
            tbUndo.Enabled = lstControllers.CanUndo()
            tbRedo.Enabled = lstControllers.CanRedo()
        End If
    End Sub

    ''' <summary>
    ''' Asks the container to treat the image data as changed; this is also suppressed while frozen.
    ''' </summary>
    Private Sub UpdateChildren()
        If Not m_Frozen Then
            Me.m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.ImageDataChanged)
        End If
    End Sub

#End Region


#Region " Command handlers "

    ''' <summary>
    ''' New items, and replacements for a fully selected list, come from Clone on the first built-in
    ''' controller.
    ''' </summary>
    Private Function DefaultItem() As Object
        Return OrbitTrapControllerArray.BuiltInControllers()(0).Clone(True)
    End Function

    ''' <summary>
    ''' Each command freezes updates around the list change, then unfreezes and calls UpdateEnabled
    ''' before UpdateChildren. This order rewrites the array from the list before the container is
    ''' notified.
    ''' </summary>
    Private Sub HandleCommand_New()
        m_Frozen = True
        lstControllers.AddItem(DefaultItem())
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub

    Private Sub HandleCommand_Cut()
        If lstControllers.CanCutItems Then
            m_Frozen = True
            ' When SelectionFull is true, the selection is replaced by a default item instead of
            ' being cut. Here ReplaceItems gets True, while Delete passes False.
            If lstControllers.SelectionFull() Then lstControllers.ReplaceItems(DefaultItem(), True) Else lstControllers.CutItems()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Copy()
        If lstControllers.CanCopyItems() Then
            m_Frozen = True
            lstControllers.CopyItems()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Paste()
        If lstControllers.CanPasteItems Then
            m_Frozen = True
            lstControllers.PasteItems()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Delete()
        If lstControllers.CanDeleteItems Then
            m_Frozen = True
            ' Same replacement rule as Cut when every item is selected, but with False passed to
            ' ReplaceItems.
            If lstControllers.SelectionFull() Then lstControllers.ReplaceItems(DefaultItem(), False) Else lstControllers.DeleteItems()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_MoveUp()
        If lstControllers.CanMoveItemsUp Then
            m_Frozen = True
            lstControllers.MoveItemsUp()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_MoveDown()
        If lstControllers.CanMoveItemsDown Then
            m_Frozen = True
            lstControllers.MoveItemsDown()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Undo()
        If lstControllers.CanUndo Then
            m_Frozen = True
            lstControllers.Undo()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Redo()
        If lstControllers.CanRedo Then
            m_Frozen = True
            lstControllers.Redo()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

#End Region


#Region " Private Event Handlers "

    ''' <summary>
    ''' Select Case True compares the clicked button by reference against each toolbar button; a
    ''' button that matches none of them does nothing.
    ''' </summary>
    Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
        Select Case True
            Case e.Button Is tbNew : HandleCommand_New()
            Case e.Button Is tbCut : HandleCommand_Cut()
            Case e.Button Is tbCopy : HandleCommand_Copy()
            Case e.Button Is tbPaste : HandleCommand_Paste()
            Case e.Button Is tbDelete : HandleCommand_Delete()
            Case e.Button Is tbMoveUp : HandleCommand_MoveUp()
            Case e.Button Is tbMoveDown : HandleCommand_MoveDown()
            Case e.Button Is tbUndo : HandleCommand_Undo()
            Case e.Button Is tbRedo : HandleCommand_Redo()
        End Select
    End Sub

    Private Sub lstControllers_UpdateTooltip(ByVal sender As Object, ByVal e As ListBoxEx.UpdateTooltipEventArgs) Handles lstControllers.UpdateTooltip
        ToolTip.SetToolTip(lstControllers, "Orbit Trap Controllers")
    End Sub

    Private Sub lstControllers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstControllers.SelectedIndexChanged
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' A click outside any item gives a negative index and clears the selection, which raises
    ''' SelectedIndexChanged and so refreshes the buttons.
    ''' </summary>
    Private Sub lstControllers_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstControllers.MouseDown
        Dim i As Integer = lstControllers.IndexFromPoint(e.X, e.Y)
        If i < 0 Then lstControllers.ClearSelected()
    End Sub

    Private Sub lstControllers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstControllers.KeyDown
        Select Case e.KeyCode
            Case Keys.Delete : HandleCommand_Delete()
        End Select
    End Sub

    ''' <summary>
    ''' Each listed control character runs the matching command and is marked handled, so the list
    ''' box does not also process it. Other characters pass through unchanged.
    ''' </summary>
    Private Sub lstControllers_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstControllers.KeyPress
        Select Case e.KeyChar
            Case Chr(&H18) : HandleCommand_Cut() : e.Handled = True
            Case Chr(&H3) : HandleCommand_Copy() : e.Handled = True
            Case Chr(&H16) : HandleCommand_Paste() : e.Handled = True
            Case Chr(&H1A) : HandleCommand_Undo() : e.Handled = True
            Case Chr(&H19) : HandleCommand_Redo() : e.Handled = True
        End Select
    End Sub

    Private Sub cboType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Raised when the shared clipboard changes, possibly from another editor, so the Paste button
    ''' follows the new contents.
    ''' </summary>
    Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Clipboard.ContentsChanged
        UpdateEnabled()
    End Sub

    Private Sub OrbitTrapControllerArrayEditor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Detaches ContentsChanged from the shared clipboard once this editor is gone.
        m_Clipboard = Nothing
    End Sub

#End Region


#Region " IPropertiesEditor implementation "

    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub

#End Region

End Class

End Namespace
