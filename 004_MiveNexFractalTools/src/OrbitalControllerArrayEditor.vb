' A Windows Forms control that edits an OrbitalControllerArray as a list of items, with a toolbar,
' the Delete key and Ctrl key presses all routed to HandleCommand_* methods. Each command sets
' m_Frozen, runs one list operation, clears the flag, then calls UpdateEnabled, which copies the
' list back into the array and refreshes the buttons, and UpdateChildren, which asks the container
' for a View request. While m_Frozen is True both of those return at once, so list events raised
' during an operation neither write back a half-changed list nor request a view.
Imports MiveNex.Utilities
Namespace MiveNex.FractalTools
Public Class OrbitalControllerArrayEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor
    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal c As OrbitalControllerArray)
        MyBase.New()
        ' Set before InitializeComponent so list events raised during setup leave UpdateEnabled at
        ' once, while m_Controllers is still Nothing.
        m_Frozen = True
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        Reset(container, label, c)
    End Sub
    ''' <summary>
    ''' Clears Me.Font before disposing the old font object, and swallows any exception raised along
    ''' the way.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            Dim oldFont As Font = Me.Font
            Me.Font = Nothing
            oldFont.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shared by every editor instance, so items cut or copied in one editor can be pasted into
    ''' another.
    ''' </summary>
    Private Shared m_ObjectClipboard As New ObjectClipboard
    ''' <summary>
    ''' Each instance holds the shared clipboard through a WithEvents field, so every live editor
    ''' receives ContentsChanged.
    ''' </summary>
    Private WithEvents m_Clipboard As ObjectClipboard = m_ObjectClipboard
    Private m_Container As IPropertiesEditorContainer
    Private m_Controllers As OrbitalControllerArray
    ''' <summary>
    ''' Captured in Reset as the size left by InitializeComponent, and reported through
    ''' IPropertiesEditor.ControlSize.
    ''' </summary>
    Private m_ControlSize As Size
    Private m_Frozen As Boolean
    ''' <summary>
    ''' Loads the array into the list while frozen, so the fill and the selection of item 0 do not
    ''' trigger a write-back through UpdateEnabled.
    ''' </summary>
    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal c As OrbitalControllerArray)
        m_Frozen = True
        m_ControlSize = Me.Size
        m_Container = container
        m_Controllers = c
        lstControllers.ObjectClipboard = m_Clipboard
        lstControllers.Items.AddRange(m_Controllers.ToArray)
        ' Clearing undo here keeps the initial fill from becoming an undoable step.
        lstControllers.ClearUndo()
        lstControllers.SelectedIndex = 0
        m_Frozen = False
        UpdateEnabled()
    End Sub
    ''' <summary>
    ''' Refreshes how the items are displayed, frozen so events raised by the refresh do not rewrite
    ''' the array midway.
    ''' </summary>
    Public Sub UpdateForDisplay()
        m_Frozen = True
        lstControllers.UpdateAll()
        m_Frozen = False
        UpdateEnabled()
    End Sub
    ''' <summary>
    ''' Rebuilds the contents of the same array object in list order, so anything holding
    ''' m_Controllers sees the edits.
    ''' </summary>
    Private Sub UpdateData()
        m_Controllers.Clear()
        m_Controllers.AddRange(lstControllers.Items)
    End Sub
    ''' <summary>
    ''' Also writes the list back into the array, so every selection change or clipboard change
    ''' resynchronizes the data.
    ''' </summary>
    Private Sub UpdateEnabled()
        If m_Frozen Then Exit Sub
        UpdateData()
        'updates all states of commands on toolbars/menu
        tbCut.Enabled = lstControllers.CanCutItems
        tbCopy.Enabled = lstControllers.CanCopyItems
        tbPaste.Enabled = lstControllers.CanPasteItems
        tbDelete.Enabled = lstControllers.CanDeleteItems
        tbMoveUp.Enabled = lstControllers.CanMoveItemsUp
        tbMoveDown.Enabled = lstControllers.CanMoveItemsDown
        tbUndo.Enabled = lstControllers.CanUndo
        tbRedo.Enabled = lstControllers.CanRedo
    End Sub
    Private Sub UpdateChildren()
        If m_Frozen Then Exit Sub
        m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.View)
    End Sub
    ''' <summary>
    ''' Returns Clone(True) of the first built-in controller rather than that entry itself.
    ''' </summary>
    Private Function DefaultItem() As Object
        Dim rResult As Object = OrbitalControllerArray.BuiltInControllers(0).Clone(True)
        Return rResult
    End Function
    Private Sub HandleCommand_New()
        m_Frozen = True
        lstControllers.AddItem(DefaultItem)
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    ''' <summary>
    ''' With the whole list selected, the items are replaced by one default item rather than
    ''' removed, so cutting never leaves the list empty. HandleCommand_Delete takes the same path,
    ''' but passes False instead of True.
    ''' </summary>
    Private Sub HandleCommand_Cut()
        If lstControllers.CanCutItems = False Then Exit Sub
        m_Frozen = True
        If lstControllers.SelectionFull Then
            lstControllers.ReplaceItems(DefaultItem, True)
        Else
            lstControllers.CutItems()
        End If
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub HandleCommand_Copy()
        If lstControllers.CanCopyItems = False Then Exit Sub
        m_Frozen = True
        lstControllers.CopyItems()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub HandleCommand_Paste()
        If lstControllers.CanPasteItems = False Then Exit Sub
        m_Frozen = True
        lstControllers.PasteItems()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub HandleCommand_Delete()
        If lstControllers.CanDeleteItems = False Then Exit Sub
        m_Frozen = True
        If lstControllers.SelectionFull Then
            lstControllers.ReplaceItems(DefaultItem, False)
        Else
            lstControllers.DeleteItems()
        End If
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub HandleCommand_MoveUp()
        If lstControllers.CanMoveItemsUp = False Then Exit Sub
        m_Frozen = True
        lstControllers.MoveItemsUp()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub HandleCommand_MoveDown()
        If lstControllers.CanMoveItemsDown = False Then Exit Sub
        m_Frozen = True
        lstControllers.MoveItemsDown()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub HandleCommand_Undo()
        If lstControllers.CanUndo = False Then Exit Sub
        m_Frozen = True
        lstControllers.Undo()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    Private Sub HandleCommand_Redo()
        If lstControllers.CanRedo = False Then Exit Sub
        m_Frozen = True
        lstControllers.Redo()
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub
    ''' <summary>
    ''' Select Case True runs the first Case whose test is true, and each test compares button
    ''' references with Is.
    ''' </summary>
    Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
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
    Private Sub lstControllers_UpdateTooltip(ByVal sender As Object, ByVal e As Utilities.ListBoxEx.UpdateTooltipEventArgs) Handles lstControllers.UpdateTooltip
        ToolTip.SetToolTip(lstControllers, "Orbital Controllers")
    End Sub
    Private Sub lstControllers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstControllers.SelectedIndexChanged
        UpdateEnabled()
    End Sub
    ''' <summary>
    ''' IndexFromPoint returns a negative index over empty space, so a click below the items clears
    ''' the selection.
    ''' </summary>
    Private Sub lstControllers_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstControllers.MouseDown
        Dim newIndex As Integer = lstControllers.IndexFromPoint(e.X, e.Y)
        If newIndex < 0 Then lstControllers.ClearSelected()
    End Sub
    Private Sub lstControllers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstControllers.KeyDown
        Select Case e.KeyCode
            Case Keys.Delete
                HandleCommand_Delete()
        End Select
    End Sub
    ''' <summary>
    ''' Characters 24, 3, 22, 26 and 25 are the control characters typed by Ctrl+X, Ctrl+C, Ctrl+V,
    ''' Ctrl+Z and Ctrl+Y. Setting Handled stops the list box from processing them further.
    ''' </summary>
    Private Sub lstControllers_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstControllers.KeyPress
        Select Case e.KeyChar
            Case ChrW(24)
                HandleCommand_Cut()
                e.Handled = True
            Case ChrW(3)
                HandleCommand_Copy()
                e.Handled = True
            Case ChrW(22)
                HandleCommand_Paste()
                e.Handled = True
            Case ChrW(26)
                HandleCommand_Undo()
                e.Handled = True
            Case ChrW(25)
                HandleCommand_Redo()
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' A cut or copy in any editor changes the shared clipboard, so every open editor re-evaluates
    ''' its Paste button here.
    ''' </summary>
    Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Clipboard.ContentsChanged
        UpdateEnabled()
    End Sub
    Private Sub OrbitalControllerArrayEditor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Detaches ContentsChanged from the shared clipboard once this editor is gone.
        m_Clipboard = Nothing
    End Sub
    Private Function ControlI() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function
    Private Function ControlSizeI() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function
    Private Sub UpdateDataI() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub
    ''' <summary>
    ''' Commands sent by the container are not acted on; this editor takes its commands from its own
    ''' toolbar and key handlers.
    ''' </summary>
    Private Sub HandleCommandI(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub
End Class
End Namespace
