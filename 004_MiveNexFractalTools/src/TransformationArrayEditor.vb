' A user control that edits a TransformationArray as a list in lstTransforms, driven by toolbar
' buttons, keys and a clipboard shared by every editor instance. Reset loads the array into the
' list. Each command sets m_Frozen, changes the list, clears the flag, and then calls
' UpdateEnabled. UpdateEnabled copies the list back into the array through UpdateData and
' refreshes the buttons. UpdateChildren then asks the container to update its properties. While
' m_Frozen is True, neither the write-back nor the container request happens, so a half-finished
' list change is never copied into the array.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Public Class TransformationArrayEditor
    Implements IPropertiesEditor

    Public Sub New(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal transArray As TransformationArray)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Reset(container, label, transArray)
    End Sub

    ''' <summary>
    ''' Clears the control's Font before disposing the old font object, so the control no longer
    ''' holds a disposed font; any exception is swallowed.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            Dim a As System.Drawing.Font = Me.Font
            Me.Font = Nothing
            a.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shared, so cut or copied items in one editor are visible to the list boxes of all other
    ''' editors.
    ''' </summary>
    Private Shared m_ObjectClipboard As New ObjectClipboard
    ''' <summary>
    ''' A per-instance WithEvents reference to the shared clipboard, so that this instance receives
    ''' ContentsChanged.
    ''' </summary>
    Private WithEvents m_Clipboard As ObjectClipboard = m_ObjectClipboard

    Private m_Container As IPropertiesEditorContainer
    Private m_TransformationArray As TransformationArray
    Private m_CurrentTransform As Transformation
    ''' <summary>
    ''' Holds -1 whenever the selection is not exactly one item, in step with m_CurrentTransform
    ''' being Nothing.
    ''' </summary>
    Private m_CurrentIndex As Integer
    ''' <summary>
    ''' Captured once in Reset and reported through IPropertiesEditor.ControlSize.
    ''' </summary>
    Private m_ControlSize As Size

    ''' <summary>
    ''' Starts True, so events raised while the constructor runs cannot write a partly loaded list
    ''' into the array or notify the container.
    ''' </summary>
    Private m_Frozen As Boolean = True

    ''' <summary>
    ''' The clipboard is attached before the items are loaded, and undo is cleared afterwards, so
    ''' the initial load cannot be undone.
    ''' </summary>
    Private Sub Reset(ByVal container As IPropertiesEditorContainer, ByVal label As String, ByVal transArray As TransformationArray)
        m_Frozen = True
        m_ControlSize = Me.Size
        m_Container = container
        m_TransformationArray = transArray
        lstTransforms.ObjectClipboard = m_Clipboard
        lstTransforms.Items.AddRange(m_TransformationArray.ToArray)
        lstTransforms.ClearUndo()
        ' This raises SelectedIndexChanged and so UpdateEnabled, but the flag is still set, so
        ' UpdateData skips the write-back.
        lstTransforms.SelectedIndex = 0
        m_Frozen = False
        ' Now unfrozen, so this writes the loaded list back into the array and sets the first
        ' button states.
        Me.UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Refreshes the displayed items without writing back during the refresh, then syncs the array
    ''' and buttons.
    ''' </summary>
    Public Sub UpdateForDisplay()
        m_Frozen = True
        lstTransforms.UpdateAll()
        m_Frozen = False
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Rebuilds the array wholesale from the list, keeping list order; it is a no-op while frozen.
    ''' </summary>
    Private Sub UpdateData()
        If Not m_Frozen Then
            m_TransformationArray.Clear()
            m_TransformationArray.AddRange(lstTransforms.Items)
        End If
    End Sub

    ''' <summary>
    ''' Writes the data back first, then derives every button from the list's capabilities, then
    ''' records the single selected transform, if there is one.
    ''' </summary>
    Private Sub UpdateEnabled()
        UpdateData()
        tbCut.Enabled = lstTransforms.CanCutItems
        tbCopy.Enabled = lstTransforms.CanCopyItems
        tbPaste.Enabled = lstTransforms.CanPasteItems
        tbDelete.Enabled = lstTransforms.CanDeleteItems
        tbMoveUp.Enabled = lstTransforms.CanMoveItemsUp
        tbMoveDown.Enabled = lstTransforms.CanMoveItemsDown
        tbUndo.Enabled = lstTransforms.CanUndo
        tbRedo.Enabled = lstTransforms.CanRedo
        If lstTransforms.CountSelected = 1 Then
            m_CurrentTransform = CType(lstTransforms.SelectedItem, Transformation)
            m_CurrentIndex = lstTransforms.SelectedIndex
        Else
            m_CurrentTransform = Nothing
            m_CurrentIndex = -1
        End If
    End Sub

    Private Sub UpdateChildren()
        If Not m_Frozen Then
            m_Container.ServiceRequest(IPropertiesEditorContainer.ServiceRequestType.UpdateProperties)
        End If
    End Sub

    ''' <summary>
    ''' Picks the first built-in transformation for the array's type and returns a clone, so the
    ''' list never holds the built-in instance itself.
    ''' </summary>
    Private Function DefaultItem() As Object
        Dim transform As Transformation = Nothing
        Select Case m_TransformationArray.Type
            Case Transformation.TransformationType.Basic
                transform = TransformationArray.BuiltInTransformations()(0)
            Case Transformation.TransformationType.Symmetry
                transform = TransformationArray.BuiltInSymmetryTransformations()(0)
        End Select
        Return transform.Clone(True)
    End Function

    ''' <summary>
    ''' Same pattern as every command below: freeze, change the list, unfreeze, write back and
    ''' refresh with UpdateEnabled, then notify the container.
    ''' </summary>
    Private Sub HandleCommand_New()
        m_Frozen = True
        lstTransforms.AddItem(DefaultItem)
        m_Frozen = False
        UpdateEnabled()
        UpdateChildren()
    End Sub

    Private Sub HandleCommand_Cut()
        If lstTransforms.CanCutItems Then
            m_Frozen = True
            ' When SelectionFull is True, ReplaceItems substitutes a fresh default item instead of
            ' removing the selection, so the list does not end up empty; Delete makes the same
            ' call with False.
            If lstTransforms.SelectionFull Then
                lstTransforms.ReplaceItems(DefaultItem, True)
            Else
                lstTransforms.CutItems()
            End If
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Copy()
        If lstTransforms.CanCopyItems Then
            m_Frozen = True
            lstTransforms.CopyItems()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Paste()
        If lstTransforms.CanPasteItems Then
            m_Frozen = True
            lstTransforms.PasteItems()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Delete()
        If lstTransforms.CanDeleteItems Then
            m_Frozen = True
            ' Same full-selection handling as Cut, but with the flag set to False.
            If lstTransforms.SelectionFull Then
                lstTransforms.ReplaceItems(DefaultItem, False)
            Else
                lstTransforms.DeleteItems()
            End If
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_MoveUp()
        If lstTransforms.CanMoveItemsUp Then
            m_Frozen = True
            lstTransforms.MoveItemsUp()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_MoveDown()
        If lstTransforms.CanMoveItemsDown Then
            m_Frozen = True
            lstTransforms.MoveItemsDown()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Undo()
        If lstTransforms.CanUndo Then
            m_Frozen = True
            lstTransforms.Undo()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    Private Sub HandleCommand_Redo()
        If lstTransforms.CanRedo Then
            m_Frozen = True
            lstTransforms.Redo()
            m_Frozen = False
            UpdateEnabled()
            UpdateChildren()
        End If
    End Sub

    ''' <summary>
    ''' Select Case True runs the first case whose button identity matches; clicks on other buttons
    ''' do nothing.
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

    Private Sub lstTransforms_UpdateTooltip(ByVal sender As Object, ByVal e As ListBoxEx.UpdateTooltipEventArgs) _
    Handles lstTransforms.UpdateTooltip
        ' The tooltip text is fixed; the event arguments are not read.
        Me.ToolTip.SetToolTip(Me.lstTransforms, "Transformations")
    End Sub

    Private Sub lstTransforms_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lstTransforms.SelectedIndexChanged
        UpdateEnabled()
    End Sub

    Private Sub lstTransforms_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles lstTransforms.MouseDown
        ' A click below the last item gives a negative index and clears the selection.
        Dim index As Integer = lstTransforms.IndexFromPoint(e.X, e.Y)
        If index < 0 Then lstTransforms.ClearSelected()
    End Sub

    Private Sub lstTransforms_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles lstTransforms.KeyDown
        Select Case e.KeyCode
            Case Keys.Delete : HandleCommand_Delete()
        End Select
    End Sub

    Private Sub lstTransforms_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles lstTransforms.KeyPress
        Select Case e.KeyChar
            ' KeyPress reports Ctrl+letter as a control character equal to the letter code minus
            ' 64, for example X (88) gives 24; e.Handled stops the list box from processing the
            ' key further.
            Case Chr(ConsoleKey.X - 64) : HandleCommand_Cut() : e.Handled = True ' control-X 
            Case Chr(ConsoleKey.C - 64) : HandleCommand_Copy() : e.Handled = True ' control-C 
            Case Chr(ConsoleKey.V - 64) : HandleCommand_Paste() : e.Handled = True ' control-V 
            Case Chr(ConsoleKey.Z - 64) : HandleCommand_Undo() : e.Handled = True ' control-Z 
            Case Chr(ConsoleKey.Y - 64) : HandleCommand_Redo() : e.Handled = True ' control-Y 
        End Select
    End Sub

    ''' <summary>
    ''' A clipboard change in any editor re-evaluates this editor's Paste and other buttons.
    ''' </summary>
    Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles m_Clipboard.ContentsChanged
        UpdateEnabled()
    End Sub
    ''' <summary>
    ''' Setting the WithEvents field to Nothing detaches the handler from the shared clipboard,
    ''' which lives on after this control.
    ''' </summary>
    Private Sub TransformationArrayEditor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Detaches ContentsChanged from the shared clipboard once this editor is gone.
        m_Clipboard = Nothing
    End Sub

#Region " IPropertiesEditor Implementation "

    ''' <summary>
    ''' The editor hosts itself as the container's control.
    ''' </summary>
    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' Lets the container force a write-back; this does nothing while a command holds m_Frozen.
    ''' </summary>
    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    ''' <summary>
    ''' The body is empty, so commands sent by the container have no effect; editing goes only
    ''' through the toolbar and keys.
    ''' </summary>
    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) _
            Implements IPropertiesEditor.HandleCommand
    End Sub

#End Region

End Class

End Namespace
