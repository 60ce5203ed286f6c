' Lets the user edit a ClassicControllerArray as a list, adding, cutting, copying, pasting,
' deleting, reordering, undoing and redoing entries from toolbar buttons or keys. Each command
' handler sets m_Frozen around the list operation and then clears it. It then calls UpdateEnabled,
' which writes the list's items back into the array and refreshes the toolbar, and UpdateChildren,
' which asks the container to redraw. m_Frozen starts True, so no syncing or container call
' happens until Reset has filled the list. One ObjectClipboard is Shared by every instance, so a
' copy in one editor raises ContentsChanged in all of them.
Option Strict On
Option Explicit On

Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
    ''' <summary>
    ''' The host drives it through IPropertiesEditor: Control hands back this control, ControlSize
    ''' gives the size captured at construction, and UpdateData pushes the list contents into the
    ''' array.
    ''' </summary>
    Public Class ClassicControllerArrayEditor
        Inherits UserControl
        Implements IPropertiesEditor

#Region " Constructors "

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.New
        '
        '*******************************************************************************
        Public Sub New(ByVal container As IPropertiesEditorContainer, _
          ByVal label As String, ByVal c As ClassicControllerArray)
            ' InitializeComponent must run before Reset, because Reset reads Me.Size and fills
            ' lstControllers, and both come from the designer setup.
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            Reset(container, label, c)

        End Sub

#End Region

#Region " Implementation "

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.m_ObjectClipboard
        '
        '*******************************************************************************
        Private Shared m_ObjectClipboard As New ObjectClipboard

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.m_Clipboard
        '
        '*******************************************************************************
        Private WithEvents m_Clipboard As ObjectClipboard = m_ObjectClipboard

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.m_Container
        '
        '*******************************************************************************
        Private m_Container As IPropertiesEditorContainer

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.m_Controllers
        '
        '*******************************************************************************
        Private m_Controllers As ClassicControllerArray

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.m_ControlSize
        '
        '*******************************************************************************
        Private m_ControlSize As Size

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.m_Frozen
        '
        '*******************************************************************************
        Private m_Frozen As Boolean = True

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.DisposeFonts
        '
        '*******************************************************************************
        Private Sub DisposeFonts()
            ' Any exception while swapping out or disposing the font is swallowed, so this method
            ' never throws.
            Try
                Dim f As Font = Me.Font
                ' The control's font reference is cleared before Dispose runs, so the control is
                ' not left holding a disposed font.
                Me.Font = Nothing
                f.Dispose()
            Catch ex As Exception
            End Try
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.Reset
        '
        '*******************************************************************************
        Private Sub Reset(ByVal container As IPropertiesEditorContainer, _
          ByVal label As String, ByVal c As ClassicControllerArray)
            ' Freezing here keeps list events raised while items are added and selected from
            ' reaching UpdateEnabled against a half-built list.
            m_Frozen = True
            ' store params
            m_ControlSize = Me.Size
            m_Container = container
            ' The array is kept by reference, and UpdateData later rewrites this same object, so
            ' the caller's array sees every edit.
            m_Controllers = c
            '
            ' set up the list
            '
            lstControllers.ObjectClipboard = m_Clipboard

            ' The list gets the array's items as a snapshot array; from here on the list is the
            ' working copy and the array is overwritten from it.
            lstControllers.Items.AddRange(m_Controllers.ToArray)
            ' Adding the initial items must not count as an undoable step, otherwise the first
            ' Undo would empty the list.
            lstControllers.ClearUndo()
            lstControllers.SelectedIndex = 0

            ' Unfreezing before UpdateEnabled lets that call sync the array and set the buttons
            ' once, with the list complete.
            m_Frozen = False
            UpdateEnabled()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.UpdateForDisplay
        '
        '*******************************************************************************
        Public Sub UpdateForDisplay()
            ' UpdateAll may raise list events; freezing keeps them from triggering a sync per
            ' item.
            m_Frozen = True
            lstControllers.UpdateAll()
            m_Frozen = False
            ' After the refresh, a single UpdateEnabled writes the list back to the array and
            ' resets the button states. UpdateChildren is not called, because the container itself
            ' asked for this redisplay.
            UpdateEnabled()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.UpdateData
        '
        '*******************************************************************************
        Private Sub UpdateData()
            ' The array is cleared and refilled from the list in order, so after this call it
            ' matches the list item for item, including order changes made by the move commands.
            m_Controllers.Clear()
            m_Controllers.AddRange(lstControllers.Items)
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.UpdateEnabled
        '
        '*******************************************************************************
        Private Sub UpdateEnabled()
            ' While frozen, both the data sync and the button update are skipped; callers unfreeze
            ' and call again once their list change is finished.
            If m_Frozen Then Exit Sub
            ' UpdateEnabled runs on every selection change and clipboard change, so the array is
            ' rewritten each time and not only after edits.
            UpdateData()
            tbCut.Enabled = lstControllers.CanCutItems
            tbCopy.Enabled = lstControllers.CanCopyItems
            ' Paste depends on the shared clipboard, so this state can change when another editor
            ' instance copies; m_Clipboard_ContentsChanged re-runs this method for that case.
            tbPaste.Enabled = lstControllers.CanPasteItems
            tbDelete.Enabled = lstControllers.CanDeleteItems
            tbMoveUp.Enabled = lstControllers.CanMoveItemsUp
            tbMoveDown.Enabled = lstControllers.CanMoveItemsDown
            tbUndo.Enabled = lstControllers.CanUndo
            tbRedo.Enabled = lstControllers.CanRedo
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.UpdateChildren
        '
        '*******************************************************************************
        Private Sub UpdateChildren()
            ' This keeps the container from being notified during Reset or inside a command,
            ' before the array has been synced.
            If m_Frozen Then Exit Sub
            ' UpdateChildren always runs after UpdateEnabled in the command handlers, so the
            ' container redraws from an array already rewritten from the list.
            m_Container.ServiceRequest( _
              IPropertiesEditorContainer.ServiceRequestType.UpdateDisplay)
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.DefaultItem
        '
        '*******************************************************************************
        Private Function DefaultItem() As Object
            ' Every new or replacement entry starts as a clone of the first built-in controller,
            ' so the built-in entry itself is never put into the editable list. Each call makes a
            ' separate clone.
            Return ClassicControllerArray.BuiltInControllers.Item(0). _
              Clone(True)
        End Function

#Region " Command Handlers "

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_New
        '
        '*******************************************************************************
        Private Sub HandleCommand_New()
            ' New takes no guard because adding is always allowed. The freeze, operation,
            ' unfreeze, UpdateEnabled, UpdateChildren sequence here is repeated by every command
            ' handler below.
            m_Frozen = True
            lstControllers.AddItem(DefaultItem)
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_Cut
        '
        '*******************************************************************************
        Private Sub HandleCommand_Cut()
            ' The guard repeats the toolbar check, because keyboard shortcuts reach this handler
            ' even when the button is disabled.
            If Not lstControllers.CanCutItems() Then Exit Sub
            m_Frozen = True
            ' When every item is selected, the selection is replaced by a fresh default controller
            ' instead of being removed. This passes True, while the Delete path passes False, and
            ' that Boolean is the only difference between the two calls.
            If lstControllers.SelectionFull Then
                lstControllers.ReplaceItems(DefaultItem, True)
            Else
                lstControllers.CutItems()
            End If
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_Copy
        '
        '*******************************************************************************
        Private Sub HandleCommand_Copy()
            ' Copy changes only the shared clipboard, not the list. It still goes through the full
            ' sequence, so the Paste button turns on and the container is notified.
            If Not lstControllers.CanCopyItems() Then Exit Sub
            m_Frozen = True
            lstControllers.CopyItems()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_Paste
        '
        '*******************************************************************************
        Private Sub HandleCommand_Paste()
            If Not lstControllers.CanPasteItems() Then Exit Sub
            m_Frozen = True
            ' The pasted items go into the list only; the array picks them up in UpdateEnabled
            ' after the freeze is lifted.
            lstControllers.PasteItems()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_Delete
        '
        '*******************************************************************************
        Private Sub HandleCommand_Delete()
            If Not lstControllers.CanDeleteItems Then Exit Sub
            m_Frozen = True
            ' Deleting everything follows the same full-selection rule as Cut: the selection is
            ' replaced by a default controller, and False is passed where Cut passes True.
            If lstControllers.SelectionFull Then
                lstControllers.ReplaceItems(DefaultItem, False)
            Else
                lstControllers.DeleteItems()
            End If
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_MoveUp
        '
        '*******************************************************************************
        Private Sub HandleCommand_MoveUp()
            If Not lstControllers.CanMoveItemsUp() Then Exit Sub
            m_Frozen = True
            ' Moving reorders the list; UpdateEnabled then rewrites the array in the new order, so
            ' position in the array follows position in the list.
            lstControllers.MoveItemsUp()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_MoveDown
        '
        '*******************************************************************************
        Private Sub HandleCommand_MoveDown()
            If Not lstControllers.CanMoveItemsDown() Then Exit Sub
            m_Frozen = True
            lstControllers.MoveItemsDown()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub


        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_Undo
        '
        '*******************************************************************************
        Private Sub HandleCommand_Undo()
            ' Undo and Redo run on the list's own history, which Reset clears, so nothing before
            ' the editor opened can be undone.
            If Not lstControllers.CanUndo() Then Exit Sub
            m_Frozen = True
            ' Undo changes the list only; the array is rewritten from it afterwards like for any
            ' other edit.
            lstControllers.Undo()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub


        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand_Redo
        '
        '*******************************************************************************
        Private Sub HandleCommand_Redo()
            If Not lstControllers.CanRedo Then Exit Sub
            m_Frozen = True
            lstControllers.Redo()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End Sub

#End Region

#End Region

#Region " Event Handlers "

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.tbToolbar_ButtonClick
        '
        '*******************************************************************************
        Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
            ' Select Case True compares each case in order, and the clicked button is matched by
            ' reference, not by text; a button not listed here does nothing.
            Select Case True
                Case e.Button Is tbNew
                    HandleCommand_New()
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
            End Select
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.lstControllers_UpdateTooltip
        '
        '*******************************************************************************
        Private Sub lstControllers_UpdateTooltip(ByVal sender As Object, _
          ByVal e As Utilities.ListBoxEx.UpdateTooltipEventArgs) _
          Handles lstControllers.UpdateTooltip
            ' The tooltip text is the same whatever item the mouse is over.
            ToolTip.SetToolTip(lstControllers, "Classic Controllers")
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.lstControllers_SelectedIndexChanged
        '
        '*******************************************************************************
        Private Sub lstControllers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstControllers.SelectedIndexChanged
            ' A change of selection changes which move, cut, copy and delete actions apply, so the
            ' buttons are refreshed here.
            UpdateEnabled()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.lstControllers_MouseDown
        '
        '*******************************************************************************
        Private Sub lstControllers_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstControllers.MouseDown
            ' A negative index means the click landed on no item, such as the empty area below the
            ' last entry.
            Dim index As Integer = lstControllers.IndexFromPoint(e.X, e.Y)
            ' Clearing the selection leads, through SelectedIndexChanged, to UpdateEnabled, which
            ' turns off the buttons that need a selection.
            If index < 0 Then lstControllers.ClearSelected()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.lstControllers_KeyDown
        '
        '*******************************************************************************
        Private Sub lstControllers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstControllers.KeyDown
            ' The Delete key gives no character in KeyPress, so it is handled here in KeyDown
            ' instead.
            Select Case e.KeyCode
                Case Keys.Delete
                    HandleCommand_Delete()
            End Select
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.lstControllers_KeyPress
        '
        '*******************************************************************************
        Private Sub lstControllers_KeyPress(ByVal sender As Object, _
          ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstControllers.KeyPress
            ' Ctrl plus a letter arrives as the character code of that letter's position in the
            ' alphabet, for example Ctrl+X as 24 and Ctrl+C as 3.
            Select Case e.KeyChar
                Case ChrW(24)   ' cut
                    HandleCommand_Cut()
                    ' Marking the key handled stops the list from acting on the same shortcut a
                    ' second time.
                    e.Handled = True
                Case ChrW(3)    ' copy
                    HandleCommand_Copy()
                    e.Handled = True
                Case ChrW(22)   ' paste
                    HandleCommand_Paste()
                    e.Handled = True

                ' Ctrl+Z, code 26, matches the undo toolbar button; Ctrl+Y, code 25, below matches
                ' redo.
                Case ChrW(26)   ' undo
                    HandleCommand_Undo()
                    e.Handled = True
                Case ChrW(25)   ' redo
                    HandleCommand_Redo()
                    e.Handled = True
            End Select
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.m_Clipboard_ContentsChanged
        '
        '*******************************************************************************
        Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, _
          ByVal e As System.EventArgs) Handles m_Clipboard.ContentsChanged
            ' Because the clipboard is Shared, copying or cutting in any instance raises this
            ' event in every live editor, so each one refreshes its Paste button.
            UpdateEnabled()
        End Sub
        ''' <summary>
        ''' The Shared clipboard lives as long as the class, so this editor would stay reachable
        ''' through the event handler until m_Clipboard is cleared.
        ''' </summary>
        Private Sub ClassicControllerArrayEditor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
            ' Detaches ContentsChanged from the shared clipboard once this editor is gone.
            m_Clipboard = Nothing
        End Sub

#End Region

#Region " IPropertiesEditor Implementation "

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.Control
        '
        '*******************************************************************************
        Private Function Control() As System.Windows.Forms.Control _
          Implements Utilities.IPropertiesEditor.Control
            ' The host places this same instance in its layout; no wrapper control is created.
            Return Me
        End Function

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.ControlSize
        '
        '*******************************************************************************
        Private Function ControlSize() As System.Drawing.Size _
          Implements Utilities.IPropertiesEditor.ControlSize
            ' This returns the size recorded in Reset, not the current Size, so resizing the
            ' control later does not change what the host is told.
            Return m_ControlSize
        End Function

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.UpdateData
        '
        '*******************************************************************************
        Private Sub IPropertiesEditor_UpdateData() _
          Implements Utilities.IPropertiesEditor.UpdateData
            ' The host can force a sync at any time; this is the same UpdateData that
            ' UpdateEnabled calls, so it also runs while m_Frozen is set.
            UpdateData()
        End Sub

        '*******************************************************************************
        '
        ' ClassicControllerArrayEditor.HandleCommand
        '
        '*******************************************************************************
        Private Sub HandleCommand(ByVal command As Utilities.IPropertiesEditor.CommandType) _
          Implements Utilities.IPropertiesEditor.HandleCommand
        End Sub

#End Region

    End Class
End Namespace
