' A user control that edits a list of gradients bound to a GradientArray. The list is owner-drawn,
' with a preview swatch beside each title, and a larger preview shows the one selected gradient.
' Reset binds the array and Copy loads its items into the list. After commands, selection changes
' and clipboard changes, UpdateEnabled writes the list back into the bound array, sets toolbar
' button states and redraws the preview. The m_Frozen flag suppresses that write-back and the
' Changed event while the list is being repopulated or refreshed.
Imports MiveNex.Utilities
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools
Public Class GradientListControl
    Inherits UserControl

#Region "Constants"

    Const GradientBoxSize As Integer = 128 'width of the gradient box to the left of the gradient title
    ''' <summary>
    ''' Gap in pixels between the swatch and the title text in each list item.
    ''' </summary>
    Const GradientBoxPadding As Integer = 4

#End Region

#Region "Initialization"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Initialize()
    End Sub

#End Region

#Region "Properties"

    Public Event Changed()

#End Region

#Region "Fields"

    ''' <summary>
    ''' Handed to the list in Copy. WithEvents lets its ContentsChanged event re-run UpdateEnabled,
    ''' so the Paste button follows the clipboard contents.
    ''' </summary>
    Dim WithEvents m_Clipboard As ObjectClipboard = Gradient.Clipboard
    ''' <summary>
    ''' Assigned as the control's Font in Initialize and released by DisposeFonts.
    ''' </summary>
    Dim m_Font As New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

    ''' <summary>
    ''' Set only by Reset. UpdateData() writes into it, so Reset rather than Copy alone must come
    ''' first, because Copy ends by calling UpdateEnabled.
    ''' </summary>
    Dim m_GradientArray As GradientArray

    ''' <summary>
    ''' Chooses which collection the browser toolbar button opens; the two View menu handlers set
    ''' it.
    ''' </summary>
    Dim m_BuiltinGradientsActive As Boolean = True

    ''' <summary>
    ''' Starts True, so UpdateEnabled and HandleChange do nothing until Copy finishes its first
    ''' load.
    ''' </summary>
    Dim m_Frozen As Boolean = True

#End Region

#Region "Methods"


    ''' <summary>
    ''' Any exception during disposal is swallowed.
    ''' </summary>
    Private Sub DisposeFonts()
        Try
            If m_Font IsNot Nothing Then
                ' The control's Font is detached first, so it does not keep referring to the font
                ' being disposed.
                Font = Nothing
                m_Font.Dispose()
                m_Font = Nothing
            End If
        Catch e As Exception
        End Try
    End Sub

    Private Sub Initialize()
        Font = m_Font
        ' One pixel above and below the text leaves room for the swatch inset in DrawGradientItem.
        ' For example, a font height of 13 gives 15-pixel items with 13-pixel-high swatches.
        lstGradients.ItemHeight = lstGradients.Font.Height + 2
    End Sub

    Public Sub Reset(ByVal g As GradientArray)
        m_GradientArray = g
        Me.Copy(m_GradientArray)
    End Sub

    ''' <summary>
    ''' Loads the items of g without changing the bound array. Freezing stops the Clear and AddRange
    ''' from raising Changed, and clearing undo keeps the load itself from being undone.
    ''' </summary>
    Public Sub Copy(ByVal g As GradientArray)
        m_Frozen = True
        lstGradients.Items.Clear()
        lstGradients.ObjectClipboard = m_Clipboard
        lstGradients.Items.AddRange(g.ToArray)
        lstGradients.ClearUndo()

        ' An empty array leaves nothing selected, so the preview is cleared in UpdateEnabled.
        If lstGradients.Count > 0 Then lstGradients.SelectedIndex = 0
        m_Frozen = False
        UpdateEnabled()

    End Sub

    Public Sub UpdateData()
        UpdateData(m_GradientArray)

    End Sub

    ''' <summary>
    ''' Replaces the contents of obj with the list items in display order; clearing first makes
    ''' items removed from the list disappear from obj as well.
    ''' </summary>
    Public Sub UpdateData(ByVal obj As GradientArray)

        obj.Clear()
        obj.AddRange(lstGradients.Items)

    End Sub

    ''' <summary>
    ''' Rename needs exactly one selected item. The other buttons mirror the list's own Can...
    ''' checks.
    ''' </summary>
    Private Sub UpdateEnabled()
        If m_Frozen Then Exit Sub
        UpdateData()
        Dim count As Integer = lstGradients.CountSelected

        tbRename.Enabled = (count = 1)

        tbCut.Enabled = lstGradients.CanCutItems
        tbCopy.Enabled = lstGradients.CanCopyItems
        tbPaste.Enabled = lstGradients.CanPasteItems
        tbDelete.Enabled = lstGradients.CanDeleteItems

        tbMoveUp.Enabled = lstGradients.CanMoveItemsUp
        tbMoveDown.Enabled = lstGradients.CanMoveItemsDown

        tbUndo.Enabled = lstGradients.CanUndo
        tbRedo.Enabled = lstGradients.CanRedo

        UpdateGradientControl()
    End Sub

    Private Sub HandleChange()
        If m_Frozen Then Exit Sub
        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' Returns Nothing for zero or several selected items, so preview and editing work only on a
    ''' single selection.
    ''' </summary>
    Private Function SelectedGradient() As Gradient
        If lstGradients.CountSelected <> 1 Then Return Nothing

        Return CType(lstGradients.SelectedItem, Gradient)

    End Function

    ''' <summary>
    ''' DrawGradientItem resizes the same Gradient to swatch size, so it is resized to the picture
    ''' box's image size before every preview.
    ''' </summary>
    Private Sub UpdateGradientControl()
        Dim grd As Gradient = SelectedGradient()
        If grd IsNot Nothing Then
            grd.Resize(picGradient.ImageSize.X, picGradient.ImageSize.Y)
            grd.ResetImage()
            picGradient.ResetImageData(grd.Image)
        Else
            picGradient.ResetImageData(Nothing)
        End If
    End Sub

    Private Sub DrawGradientItem(ByVal label As String, ByVal grd As Gradient, ByVal e As DrawItemEventArgs)
        Dim g As Graphics = e.Graphics
        Dim rc As Rectangle = e.Bounds
        ' Swatch rectangle inset by 1 pixel. Bounds at (0,30) with height 15 give a swatch at
        ' (1,31) sized 128 by 13.
        Dim rg As New Rectangle(rc.X + 1, rc.Y + 1, GradientBoxSize, rc.Height - 2)

        Dim BrushText As Brush

        If (e.State And DrawItemState.Selected) <> 0 Then
            g.FillRectangle(SystemBrushes.Highlight, rc)
            BrushText = Brushes.White

        Else
            g.FillRectangle(SystemBrushes.Window, rc)
            BrushText = Brushes.Black

        End If

        ' This changes the shared Gradient object's size, so the preview must resize it again.
        grd.Resize(rg.Width, rg.Height)
        grd.ResetImage()
        Dim bmp As Bitmap
        bmp = ImageRGB.CreateBitmap(grd.Image, False)
        If bmp IsNot Nothing Then
            g.DrawImageUnscaled(bmp, rg.X, rg.Y)

            ' The title starts 132 pixels right of the item's left edge and is drawn only when a
            ' bitmap was created.
            g.DrawString(label, e.Font, BrushText, rc.X + GradientBoxSize + GradientBoxPadding, rc.Y)

            bmp.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' The editor works on the selected gradient. With SaveAs, its working copy is added as a new
    ''' item. Otherwise the edits are copied into the existing object in place, which the list does
    ''' not see as an item change, so it is repainted and Changed is raised by hand.
    ''' </summary>
    Private Sub EditGradient()
        Dim grd As Gradient = SelectedGradient()

        If grd IsNot Nothing Then
            Dim dlg As New GradientEditor(grd, True)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                If dlg.SaveAs() Then
                    lstGradients.AddItem(dlg.WorkingGradient())
                    UpdateEnabled()
                Else
                    grd.Copy(dlg.WorkingGradient)
                    lstGradients.Invalidate()
                    UpdateGradientControl()
                    HandleChange()

                End If

            End If
            dlg.Dispose()
        End If

    End Sub

#End Region

#Region "Command Handlers"

    Private Sub HandleCommand_New()
        lstGradients.AddItem(New Gradient("My Gradient"))
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Freezing around UpdateSelectedItem keeps that refresh from running UpdateEnabled or raising
    ''' Changed; the data is then written back and Changed is raised once.
    ''' </summary>
    Private Sub HandleCommand_Rename()
        If lstGradients.CountSelected <> 1 Then Exit Sub
        Dim c As Gradient = CType(lstGradients.SelectedItem, Gradient)

        Dim dlg As New RenameDialog(c.Title)
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            c.Title = dlg.Title

            m_Frozen = True
            lstGradients.UpdateSelectedItem()
            m_Frozen = False
            UpdateData()
            HandleChange()

        End If
        dlg.Dispose()
    End Sub

    Private Sub HandleCommand_Cut()
        ' Each handler rechecks its condition because the keyboard paths reach it even when the
        ' toolbar button is disabled.
        If Not lstGradients.CanCutItems Then Exit Sub
        lstGradients.CutItems()
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_Copy()
        If Not lstGradients.CanCopyItems Then Exit Sub
        lstGradients.CopyItems()
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_Paste()
        If Not lstGradients.CanPasteItems Then Exit Sub
        lstGradients.PasteItems()
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_Delete()
        If Not lstGradients.CanDeleteItems Then Exit Sub
        lstGradients.DeleteItems()
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_MoveUp()
        If Not lstGradients.CanMoveItemsUp Then Exit Sub
        lstGradients.MoveItemsUp()
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_MoveDown()
        If Not lstGradients.CanMoveItemsDown Then Exit Sub
        lstGradients.MoveItemsDown()
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_Undo()
        If Not lstGradients.CanUndo Then Exit Sub
        lstGradients.Undo()
        UpdateEnabled()
    End Sub

    Private Sub HandleCommand_Redo()
        If Not lstGradients.CanRedo Then Exit Sub
        lstGradients.Redo()
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Opens whichever collection was last chosen from the View menu, or the built-in gradients by
    ''' default.
    ''' </summary>
    Private Sub HandleCommand_OpenBrowser()
        If m_BuiltinGradientsActive = True Then
            GradientArray.BuiltInGradients.OpenBrowser()

        Else
            GradientArray.MyGradients.OpenBrowser()

        End If
    End Sub

    Private Sub HandleCommand_OpenDocumentation()
        CommonTools.OpenDocumentation("topics\glc.htm")
    End Sub
#End Region

#Region "Event Handlers"

    Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
        ' Select Case True picks the branch whose button is the clicked one by reference identity.
        Select Case True
            Case e.Button Is tbNew
                HandleCommand_New()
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
            Case e.Button Is tbOpenBrowser
                HandleCommand_OpenBrowser()
            Case e.Button Is tbOpenDocumentation
                HandleCommand_OpenDocumentation()
        End Select
    End Sub

    Private Sub lstGradients_UpdateTooltip(ByVal sender As Object, ByVal e As ListBoxEx.UpdateTooltipEventArgs) Handles lstGradients.UpdateTooltip
        ' Fixed text regardless of which item is under the pointer.
        ToolTip.SetToolTip(lstGradients, "Gradients")

    End Sub

    Private Sub lstGradients_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) Handles lstGradients.DrawItem
        ' A negative index means there is no item to draw.
        If e.Index < 0 Then Exit Sub
        Dim grd As Gradient = CType(lstGradients.Items.Item(e.Index), Gradient)
        DrawGradientItem(grd.Title, grd, e)

    End Sub

    Private Sub lstGradients_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstGradients.SelectedIndexChanged
        UpdateEnabled()
    End Sub

    Private Sub lstGradients_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lstGradients.DoubleClick
        EditGradient()
    End Sub

    Private Sub lstGradients_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lstGradients.MouseDown
        Dim itm As Integer = lstGradients.IndexFromPoint(e.X, e.Y)
        ' Clicking empty space below the last item clears the selection.
        If itm < 0 Then
            lstGradients.ClearSelected()
        End If
    End Sub

    Private Sub lstGradients_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lstGradients.KeyDown
        Select Case e.KeyCode
            Case Keys.Delete
                HandleCommand_Delete()
        End Select
    End Sub

    Private Sub lstGradients_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles lstGradients.KeyPress
        ' Control characters for Ctrl+X, Ctrl+C, Ctrl+V, Ctrl+Z and Ctrl+Y. Setting Handled keeps
        ' the list from processing the key further.
        Select Case e.KeyChar
            Case ChrW(24) 'cut
                HandleCommand_Cut()
                e.Handled = True
            Case ChrW(3) 'copy
                HandleCommand_Copy()
                e.Handled = True
            Case ChrW(22) 'paste
                HandleCommand_Paste()
                e.Handled = True
            Case ChrW(26) 'undo
                HandleCommand_Undo()
                e.Handled = True
            Case ChrW(25) 'redo
                HandleCommand_Redo()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Item changes made through the list report Changed here, except while frozen.
    ''' </summary>
    Private Sub lstGradients_ItemsChanging(ByVal sender As Object, ByVal e As ListBoxEx.ItemsChangingEventArgs) Handles lstGradients.ItemsChanging
        HandleChange()
    End Sub

    Private Sub picGradient_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picGradient.Click
        EditGradient()
    End Sub

    Private Sub picGradient_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles picGradient.Resize
        ' Regenerates the preview image at the picture box's new size.
        UpdateGradientControl()
    End Sub

    Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Clipboard.ContentsChanged
        UpdateEnabled()
    End Sub
    Private Sub GradientListControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Detaches ContentsChanged from the shared clipboard once this control is gone.
        m_Clipboard = Nothing
    End Sub

    Private Sub MenuViewBuiltinGradients_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuViewBuiltinGradients.Click
        GradientArray.BuiltInGradients.OpenBrowser()
        ' The flag is stored after opening, so the toolbar browser button reopens the same
        ' collection.
        m_BuiltinGradientsActive = True
    End Sub

    Private Sub MenuViewMyGradients_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuViewMyGradients.Click
        GradientArray.MyGradients.OpenBrowser()
        m_BuiltinGradientsActive = False
    End Sub
#End Region


End Class
End Namespace
