' A window that lists the gradients of one GradientArray as owner-drawn rows beside a large
' preview, and writes edits back to that array. The constructor calls Reset, which fills lstObjs
' and decides whether the array is read-only. Every command from the toolbar, menus, keys or list
' events sets m_Frozen while it changes the list, then calls UpdateControl or UpdateEnabled to
' redraw the preview and set which commands are enabled. UpdateControl, UpdateEnabled and
' UpdateData all do nothing while m_Frozen is True, so events raised in the middle of a change are
' ignored. The list is copied into the array and saved in UpdateData, which runs after a rename
' and when the form deactivates or closes; Export writes a separate new file.
Imports MiveNex.ImageTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities

''' <summary>
''' Lets the user view and edit a list of gradients and export selected gradients to a new file.
''' </summary>
Public Class GradientBrowser
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Initialize must come after InitializeComponent because it reads the list's font, and Reset
  ''' must come last because it fills the list and turns the freeze off.
  ''' </summary>
  Public Sub New(ByVal array As GradientArray)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    Initialize()
    Reset(array)
  End Sub

#Region " Private Members "

  ''' <summary>
  ''' This is the clipboard shared through Gradient.Clipboard. WithEvents lets ContentsChanged
  ''' refresh paste enablement, and setting the field to Nothing on close detaches that handler.
  ''' </summary>
  Private WithEvents m_Clipboard As ObjectClipboard = Gradient.Clipboard
  Private m_GradientArray As GradientArray
  ''' <summary>
  ''' This is the gradient shown in the preview. It is Nothing unless exactly one item is selected,
  ''' and Rename relies on that.
  ''' </summary>
  Private m_Gradient As Gradient
  Private m_ReadOnly As Boolean
  Private m_Title As String
  ''' <summary>
  ''' It starts True so that events raised by InitializeComponent and by Reset, before the list is
  ''' ready, do nothing. Reset clears it at the end.
  ''' </summary>
  Private m_Frozen As Boolean = True

#End Region

#Region " Private Members - Control Members"

  ''' <summary>
  ''' This is the swatch width in pixels at the left of each row. The label starts 4 pixels after
  ''' it, at X + 132.
  ''' </summary>
  Private Const GradientBoxSize As Integer = 128
  Private Const GradientBoxPadding As Integer = 4

#End Region

  Private Sub Initialize()
    ' Each row is one font height plus 2, so the swatch in DrawGradientItem, inset by 1 pixel top
    ' and bottom, is exactly one font height tall. For example, a 13-pixel font gives 15-pixel
    ' rows and 13-pixel swatches.
    lstObjs.ItemHeight = lstObjs.Font.Height + 2
  End Sub

  Private Sub Reset(ByVal array As GradientArray)
    'Store gradient array
    m_Frozen = True
    m_GradientArray = array
    ' A read-only array is never written by UpdateData, and every editing command is both disabled
    ' and guarded.
    m_ReadOnly = m_GradientArray Is GradientArray.BuiltInGradients _
       OrElse m_GradientArray.IsUFGradientFile
    lstObjs.ObjectClipboard = m_Clipboard
    'Set the list component's items
    If m_GradientArray.Count Then
      lstObjs.Items.AddRange(m_GradientArray.ToArray)
      ' Clears the list's undo history after the initial load.
      lstObjs.ClearUndo()
      ' The SelectedIndexChanged this raises is ignored because the form is still frozen. The
      ' UpdateControl call at the end draws the preview instead.
      lstObjs.SelectedIndex = 0
    End If
    If m_ReadOnly Then
      m_Title = m_GradientArray.Name & " [read-only]"
    Else
      m_Title = m_GradientArray.Name
    End If
    Text = m_Title
    'Done
    m_Frozen = False
    UpdateControl()
  End Sub

  Public Function Gradients() As GradientArray
    'Returns the gradient vector managed by the control.
    Return m_GradientArray
  End Function

  ''' <summary>
  ''' Replaces the array's contents with the list items in their current order and saves them. It
  ''' does nothing if the array is read-only or if a handler is mid-change. Freezing during the
  ''' rewrite keeps list events from re-entering.
  ''' </summary>
  Private Sub UpdateData()
    'Update the gradient array with any changes
    If Not m_ReadOnly AndAlso Not m_Frozen Then
      m_Frozen = True
      m_GradientArray.Clear()
      m_GradientArray.AddRange(lstObjs.Items)
      m_GradientArray.Save()
      m_Frozen = False
    End If
  End Sub

  Private Sub UpdateEnabled()
    If Not m_Frozen Then
      MenuNew.Enabled = Not m_ReadOnly
      ' Opening needs exactly one selected gradient, matching the guard in HandleCommand_Open.
      MenuOpen.Enabled = Not m_ReadOnly AndAlso lstObjs.CountSelected = 1
      MenuRename.Enabled = Not m_ReadOnly AndAlso m_Gradient IsNot Nothing
      MenuCut.Enabled = Not m_ReadOnly AndAlso lstObjs.CanCutItems
      MenuCopy.Enabled = lstObjs.CanCopyItems
      MenuPaste.Enabled = Not m_ReadOnly AndAlso lstObjs.CanPasteItems
      MenuDelete.Enabled = Not m_ReadOnly AndAlso lstObjs.CanDeleteItems
      MenuSelectAll.Enabled = True
      MenuMoveUp.Enabled = Not m_ReadOnly AndAlso lstObjs.CanMoveItemsUp
      MenuMoveDown.Enabled = Not m_ReadOnly AndAlso lstObjs.CanMoveItemsDown
      MenuUndo.Enabled = Not m_ReadOnly AndAlso lstObjs.CanUndo
      MenuRedo.Enabled = Not m_ReadOnly AndAlso lstObjs.CanRedo
      MenuExport.Enabled = True

      ' Each toolbar button mirrors its menu item, so the menu values must be set first.
      tbNew.Enabled = MenuNew.Enabled
      tbOpen.Enabled = MenuOpen.Enabled
      tbRename.Enabled = MenuRename.Enabled
      tbCut.Enabled = MenuCut.Enabled
      tbCopy.Enabled = MenuCopy.Enabled
      tbPaste.Enabled = MenuPaste.Enabled
      tbDelete.Enabled = MenuDelete.Enabled
      tbMoveUp.Enabled = MenuMoveUp.Enabled
      tbMoveDown.Enabled = MenuMoveDown.Enabled
      tbUndo.Enabled = MenuUndo.Enabled
      tbRedo.Enabled = MenuRedo.Enabled
      tbExport.Enabled = MenuExport.Enabled

      ' Clicking the preview opens the editor, so the preview is enabled only when Open would be.
      picImage.Enabled = Not m_ReadOnly AndAlso lstObjs.CountSelected = 1
    End If
  End Sub

  Private Sub UpdateControl()
    'Updates the image built from the current object type
    If Not m_Frozen Then
      'Update preview
      If lstObjs.CountSelected = 1 Then
        ' The selected Gradient object is resized to the picture's size and its image is rebuilt
        ' on every selection or size change. DrawGradientItem resizes the same object to swatch
        ' size, so Image always reflects whichever ran last, and both call ResetImage before
        ' reading it.
        Dim sz As PointI = picImage.ImageSize
        m_Gradient = CType(lstObjs.SelectedItem, Gradient)
        m_Gradient.Resize(sz.X, sz.Y)
        m_Gradient.ResetImage()
        picImage.ResetImageData(m_Gradient.Image)
      Else
        m_Gradient = Nothing
        ' The DirectCast gives Nothing a type so the ImageRGB(,) overload of ResetImageData is
        ' chosen.
        picImage.ResetImageData(DirectCast(Nothing, ImageTools.ImageRGB(,)))
      End If
      'Update other controls
      UpdateEnabled()
    End If
  End Sub

  Private Sub DrawGradientItem(ByVal label As String, ByVal grd As Gradient, ByVal e As System.Windows.Forms.DrawItemEventArgs)
    'Draws a single item to a graphics component. e.Bounds specifies the total size of
    'this item. Draws this item with the specified graphics element.
    Dim g As Graphics = e.Graphics
    With e.Bounds
      ' The swatch is 128 pixels wide and inset by 1 pixel. A 15-pixel row gives a swatch at (X+1,
      ' Y+1) of size 128 by 13.
      Dim rImage As New Rectangle(.X + 1, .Y + 1, GradientBoxSize, .Height - 2)
      Dim brText As Brush

      ' Selected rows get the highlight background and white text; others get the window
      ' background and black text.
      If ((e.State And DrawItemState.Selected) <> DrawItemState.None) Then
        g.FillRectangle(SystemBrushes.Highlight, e.Bounds)
        brText = Brushes.White
      Else
        g.FillRectangle(SystemBrushes.Window, e.Bounds)
        brText = Brushes.Black
      End If

      grd.Resize(rImage.Width, rImage.Height)
      grd.ResetImage()
      ' If CreateBitmap returns Nothing, only the background is painted, with no swatch and no
      ' label.
      Dim bmp As Bitmap = ImageRGB.CreateBitmap(grd.Image, False)
      If bmp IsNot Nothing Then
        g.DrawImageUnscaled(bmp, rImage.X, rImage.Y)
        g.DrawString(label, e.Font, brText, .X + GradientBoxSize + 4, .Y)
        ' A new bitmap is made for every row paint, so it is disposed right away.
        bmp.Dispose()
      End If
    End With
  End Sub

#Region " Private Members - Command Handlers "

  Private Sub HandleCommand_New()
    If Not m_ReadOnly Then
      m_Frozen = True
      lstObjs.AddItem(New Gradient("New Gradient"))
      m_Frozen = False
      UpdateControl()
    End If
  End Sub

  Private Sub HandleCommand_Open()
    If Not m_ReadOnly AndAlso lstObjs.CountSelected = 1 Then
      Dim grd As Gradient = CType(lstObjs.SelectedItem, Gradient)
      ' If the editor returns OK, SaveAs adds the edited copy as a new item; otherwise the edits
      ' are copied into the existing gradient, and Invalidate repaints its row.
      Dim ge As New GradientEditor(grd, True), dr As DialogResult
      dr = ge.ShowDialog(Me)
      If dr = DialogResult.OK Then
        If ge.SaveAs Then
          m_Frozen = True
          lstObjs.AddItem(ge.WorkingGradient)
          m_Frozen = False
          UpdateControl()
        Else
          grd.Copy(ge.WorkingGradient)
          lstObjs.Invalidate()
          UpdateControl()
        End If
      End If
      ge.Dispose()
    End If
  End Sub

  Private Sub HandleCommand_Rename()
    If Not m_ReadOnly AndAlso m_Gradient IsNot Nothing Then
      ' The new title is written straight to the shared Gradient, the row is refreshed, and
      ' UpdateData saves it at once.
      Dim rd As New RenameDialog(m_Gradient.Title)
      If (rd.ShowDialog(Me) = DialogResult.OK) Then
        m_Gradient.Title = rd.Title
        m_Frozen = True
        lstObjs.UpdateSelectedItem()
        m_Frozen = False
        UpdateData()
      End If
      rd.Dispose()
    End If
  End Sub

  Private Sub HandleCommand_Cut()
    If Not m_ReadOnly AndAlso lstObjs.CanCutItems Then
      m_Frozen = True
      lstObjs.CutItems()
      m_Frozen = False
      UpdateControl()
    End If
  End Sub

  ''' <summary>
  ''' Copying changes neither the items nor the selection, so only enablement is refreshed; paste
  ''' enablement also follows the clipboard event.
  ''' </summary>
  Private Sub HandleCommand_Copy()
    If lstObjs.CanCopyItems Then
      m_Frozen = True
      lstObjs.CopyItems()
      m_Frozen = False
      UpdateEnabled()
    End If
  End Sub

  Private Sub HandleCommand_Paste()
    If Not m_ReadOnly AndAlso lstObjs.CanPasteItems Then
      m_Frozen = True
      lstObjs.PasteItems()
      m_Frozen = False
      UpdateControl()
    End If
  End Sub

  Private Sub HandleCommand_Delete()
    If Not m_ReadOnly AndAlso lstObjs.CanDeleteItems Then
      m_Frozen = True
      lstObjs.DeleteItems()
      m_Frozen = False
      UpdateControl()
    End If
  End Sub

  Private Sub HandleCommand_SelectAll()
    m_Frozen = True
    lstObjs.SelectAll()
    m_Frozen = False
    UpdateControl()
  End Sub

  ''' <summary>
  ''' Moving keeps the same single selection, so the preview is left alone and only enablement is
  ''' refreshed.
  ''' </summary>
  Private Sub HandleCommand_MoveUp()
    If Not m_ReadOnly AndAlso lstObjs.CanMoveItemsUp Then
      m_Frozen = True
      lstObjs.MoveItemsUp()
      m_Frozen = False
      UpdateEnabled()
    End If
  End Sub

  Private Sub HandleCommand_MoveDown()
    If Not m_ReadOnly AndAlso lstObjs.CanMoveItemsDown Then
      m_Frozen = True
      lstObjs.MoveItemsDown()
      m_Frozen = False
      UpdateEnabled()
    End If
  End Sub

  Private Sub HandleCommand_Undo()
    If Not m_ReadOnly AndAlso lstObjs.CanUndo() Then
      m_Frozen = True
      lstObjs.Undo()
      m_Frozen = False
      UpdateControl()
    End If
  End Sub

  Private Sub HandleCommand_Redo()
    If Not m_ReadOnly AndAlso lstObjs.CanRedo() Then
      m_Frozen = True
      lstObjs.Redo()
      m_Frozen = False
      UpdateControl()
    End If
  End Sub

  ''' <summary>
  ''' With nothing selected, every item is exported. The chosen name is made a full path and written
  ''' as a new GradientArray. Any exception, from the dialog or from the save, is shown as a message
  ''' and leaves the list unchanged.
  ''' </summary>
  Private Sub HandleCommand_Export()
    'lets user select a location for exported gradients
    Dim objs As ICollection
    Dim fn As String = ""
    Try
      Dim s As String
      If lstObjs.SelectionEmpty Then
        s = "Export All Items"
        objs = lstObjs.Items
      Else
        s = "Export Selected Items"
        objs = lstObjs.SelectedItems
      End If
      If GlobalState.SaveFile(s, fn, "") Then
        fn = GlobalState.FullPathToMyFile(fn)
        m_Frozen = True
        Try
          Dim ga As New GradientArray(fn)
          ga.AddRange(objs)
          ga.Save()
        Finally
          m_Frozen = False
        End Try
      End If
    Catch ex As Exception
      CommonTools.ShowError(ex.Message)
    End Try
  End Sub

  Private Sub HandleCommand_OpenDocumentation()
    CommonTools.OpenDocumentation("appwin\grdbr.htm")
  End Sub

#End Region

#Region " Private Members - Control Events "

  Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
    ' Select Case True runs the first case whose button matches the clicked one by reference.
    Select Case True
      Case e.Button Is tbNew : HandleCommand_New()
      Case e.Button Is tbOpen : HandleCommand_Open()
      Case e.Button Is tbRename : HandleCommand_Rename()
      Case e.Button Is tbCut : HandleCommand_Cut()
      Case e.Button Is tbCopy : HandleCommand_Copy()
      Case e.Button Is tbPaste : HandleCommand_Paste()
      Case e.Button Is tbDelete : HandleCommand_Delete()
      Case e.Button Is tbMoveUp : HandleCommand_MoveUp()
      Case e.Button Is tbMoveDown : HandleCommand_MoveDown()
      Case e.Button Is tbUndo : HandleCommand_Undo()
      Case e.Button Is tbRedo : HandleCommand_Redo()
      Case e.Button Is tbExport : HandleCommand_Export()
      Case e.Button Is tbOpenDocumentation : HandleCommand_OpenDocumentation()
    End Select
  End Sub

  Private Sub MenuUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuUndo.Click
    HandleCommand_Undo()
  End Sub

  Private Sub MenuRedo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRedo.Click
    HandleCommand_Redo()
  End Sub

  Private Sub MenuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCut.Click
    HandleCommand_Cut()
  End Sub

  Private Sub MenuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCopy.Click
    HandleCommand_Copy()
  End Sub

  Private Sub MenuPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPaste.Click
    HandleCommand_Paste()
  End Sub

  Private Sub MenuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
    HandleCommand_Delete()
  End Sub

  Private Sub MenuSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuSelectAll.Click
    HandleCommand_SelectAll()
  End Sub

  Private Sub MenuMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMoveUp.Click
    HandleCommand_MoveUp()
  End Sub

  Private Sub MenuMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMoveDown.Click
    HandleCommand_MoveDown()
  End Sub

  Private Sub MenuNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNew.Click
    HandleCommand_New()
  End Sub

  Private Sub MenuOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuOpen.Click
    HandleCommand_Open()
  End Sub

  Private Sub MenuRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRename.Click
    HandleCommand_Rename()
  End Sub

  Private Sub MenuExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuExport.Click
    HandleCommand_Export()
  End Sub

  Private Sub MenuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuClose.Click
    Close()
  End Sub

  Private Sub MenuOpenDocumentation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuOpenDocumentation.Click
    HandleCommand_OpenDocumentation()
  End Sub

  Private Sub lstObjs_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstObjs.DrawItem
    ' Index is -1 when the list is empty, and there is nothing to draw then.
    If e.Index >= 0 Then
      With CType(lstObjs.Items.Item(e.Index), Gradient)
        DrawGradientItem(.Title, CType(lstObjs.Items.Item(e.Index), Gradient), e)
      End With
    End If
  End Sub

  Private Sub lstObjs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObjs.SelectedIndexChanged
    UpdateControl()
  End Sub

  Private Sub lstObjs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObjs.DoubleClick
    If lstObjs.CountSelected = 1 Then
      HandleCommand_Open()
    End If
  End Sub

  Private Sub lstObjs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstObjs.MouseDown
    ' Clicking below the last item gives a negative index, which clears the selection.
    Dim Index As Integer = lstObjs.IndexFromPoint(e.X, e.Y)
    If Index < 0 Then
      lstObjs.ClearSelected()
    End If
  End Sub

  Private Sub lstObjs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstObjs.KeyDown
    Select Case e.KeyCode
      Case Keys.Delete : HandleCommand_Delete()
    End Select
  End Sub

  Private Sub lstObjs_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstObjs.KeyPress
    Select Case e.KeyChar
      ' Ctrl plus a letter arrives as a control character numbered from 1 for A. For X that is 88
      ' - 65 + 1 = 24. Handled stops the list from processing the key any further.
      Case Chr(Keys.X - Keys.A + 1) : HandleCommand_Cut() : e.Handled = True
      Case Chr(Keys.C - Keys.A + 1) : HandleCommand_Copy() : e.Handled = True
      Case Chr(Keys.V - Keys.A + 1) : HandleCommand_Paste() : e.Handled = True
      Case Chr(Keys.Z - Keys.A + 1) : HandleCommand_Undo() : e.Handled = True
      Case Chr(Keys.Y - Keys.A + 1) : HandleCommand_Redo() : e.Handled = True
    End Select
  End Sub

  Private Sub lstObjs_ItemsChanging(ByVal sender As Object, ByVal e As MiveNex.Utilities.ListBoxEx.ItemsChangingEventArgs) Handles lstObjs.ItemsChanging
    Dim builtIn = GradientArray.BuiltInGradients()
    ' For updates of type 0, the titles of the incoming gradients are changed in place before they
    ' join the list.
    If e.Update.Type = 0 Then

      'add "(Copy)" to titles that already exist in this gradient list
      Dim oldCount As Integer = lstObjs.Items.Count
      ' The existing items are snapshotted so incoming titles are compared only with items already
      ' present, not with each other.
      If oldCount Then
        Dim arrItemsOld(oldCount - 1) As Object
        lstObjs.Items.CopyTo(arrItemsOld, 0)
        Dim idx2 As Integer, grd1 As Gradient, grd2 As Gradient

        ' Titles are compared case-insensitively, and " (Copy)" is appended at most once per item.
        ' For example, pasting "sunset" into a list holding "Sunset" gives "sunset (Copy)".
        For idx1 = 0 To e.Update.Items.Length - 1
          grd1 = CType(e.Update.Items(idx1), Gradient)
          For idx2 = 0 To oldCount - 1
            grd2 = CType(arrItemsOld(idx2), Gradient)
            If String.Compare(grd2.Title, grd1.Title, True) = 0 Then
              grd1.Title &= " (Copy)"
              Exit For
            End If
          Next idx2
        Next idx1

      End If

      'add "(Copy)" to titles that exist in the built-in gradients
      oldCount = builtIn.Count
      ' This second pass runs on titles that may already carry a suffix from the first pass. An
      ' item renamed "X (Copy)" is matched against built-in titles under that new name.
      If oldCount Then
        Dim idx2 As Integer, grd1 As Gradient
        For idx1 = 0 To e.Update.Items.Length - 1
          grd1 = CType(e.Update.Items(idx1), Gradient)
          For idx2 = 0 To oldCount - 1
            If String.Compare(builtIn(idx2).Title, grd1.Title, True) = 0 Then
              grd1.Title &= " (Copy)"
              Exit For
            End If
          Next idx2
        Next idx1
      End If

    End If
  End Sub

  Private Sub picImage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles picImage.Resize
    ' The preview is not rebuilt while the window is minimized. It is rebuilt when the picture is
    ' resized again on restore.
    If WindowState <> FormWindowState.Minimized Then
      UpdateControl()
    End If
  End Sub

  Private Sub picImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picImage.Click
    If lstObjs.CountSelected = 1 Then
      HandleCommand_Open()
    End If
  End Sub

  ''' <summary>
  ''' The clipboard is shared through Gradient.Clipboard, so a copy or cut in another window that
  ''' uses it also updates paste enablement here.
  ''' </summary>
  Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Clipboard.ContentsChanged
    UpdateEnabled()
  End Sub

  ''' <summary>
  ''' Enablement is rechecked each time this window gets focus, in case the clipboard changed while
  ''' another window had it.
  ''' </summary>
  Private Sub GradientBrowser_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
    UpdateEnabled()
  End Sub

  ''' <summary>
  ''' Edits are saved to the array whenever this window loses focus.
  ''' </summary>
  Private Sub GradientBrowser_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
    UpdateData()
  End Sub

  ''' <summary>
  ''' The data is saved before the freeze, because UpdateData does nothing once m_Frozen is True.
  ''' The freeze then makes any later events do nothing.
  ''' </summary>
  Private Sub GradientBrowser_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
    UpdateData()
    m_Clipboard = Nothing
    m_Frozen = True
  End Sub

#End Region

End Class
