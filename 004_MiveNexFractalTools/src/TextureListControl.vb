' A user control for editing a list of textures held in a TextureArray. Reset stores the array,
' and Copy loads its items into lstTextures. After that, toolbar buttons, keys and the shared
' texture clipboard drive cut, copy, paste, delete, reorder, undo, redo, load and repair on that
' list. After each command UpdateEnabled writes the list back into the stored array, refreshes the
' buttons and previews a single selected texture. The m_Frozen flag suppresses that work and the
' Changed event while the list is being refilled, and a texture cache clear writes the list back
' and reloads it.
Option Strict On

Imports MiveNex.Utilities
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools

Public Class TextureListControl
	Inherits System.Windows.Forms.UserControl

    Public Event Changed()

	''' <summary>
	''' Held WithEvents so that clipboard content changes can re-run UpdateEnabled, which enables or
	''' disables Paste.
	''' </summary>
	Private WithEvents m_Clipboard As ObjectClipboard = Texture.Clipboard

	Private m_Font As New Font("Tahoma", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

	Private m_TextureArray As TextureArray
	''' <summary>
	''' Starts True, so UpdateEnabled and HandleChange do nothing until Copy has filled the list for
	''' the first time.
	''' </summary>
	Private m_Frozen As Boolean = True

	Public Sub New()
		MyBase.New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Initialize()
	End Sub

#Region "Fonts"

	Private Sub DisposeFonts()
		Try
			If Not (m_Font Is Nothing) Then
				Me.Font = Nothing 'this may NOT be disposed (it's the parent's)
				m_Font.Dispose()
				m_Font = Nothing
			End If
		Catch ex As Exception
		End Try
	End Sub

#End Region

	Private Sub Initialize()
		' Child controls inherit this font, so lstTextures measures its items with it below.
		Me.Font = m_Font

		' Each row is the font height plus two pixels of padding; for example, a 13-pixel font
		' gives 15-pixel rows.
		lstTextures.ItemHeight = lstTextures.Font.Height + 2

		AddHandler TextureCache.Cleared, AddressOf ReloadList
	End Sub
	''' <summary>
	''' Removes the handler added in Initialize and detaches ContentsChanged from the shared
	''' clipboard, or the event sources keep calling into a disposed control.
	''' </summary>
	Private Sub Terminate()
		RemoveHandler TextureCache.Cleared, AddressOf ReloadList
		m_Clipboard = Nothing
	End Sub

	Public Sub Reset(ByVal t As TextureArray)
		' This is the array that every later UpdateData() call writes the list contents back into.
		m_TextureArray = t
		Copy(m_TextureArray)
	End Sub
	Private Sub ReloadList()
		If (m_TextureArray Is Nothing) Then Return
		' Pushes the current list contents into the stored array before reloading from that same
		' array, so edits made since the last reload are kept.
		Me.UpdateData(m_TextureArray)
		Copy(m_TextureArray)
	End Sub
	Public Sub Copy(ByVal t As TextureArray)
		' Freezing covers the Clear and AddRange below, so the item-change events they cause do
		' not raise Changed or write a half-filled list back into the array.
		m_Frozen = True
		t.Solidify()

		lstTextures.Items.Clear()
		lstTextures.ObjectClipboard = m_Clipboard

		lstTextures.Items.AddRange(t.ToArray())
		' Clears the undo history so that Undo cannot step back past the freshly loaded contents.
		lstTextures.ClearUndo()

		If (lstTextures.Count() > 0) Then lstTextures.SelectedIndex = 0
		m_Frozen = False
		' Runs after unfreezing, so the enabled state and preview reflect the new list and the
		' stored array is synced at once.
		UpdateEnabled()
	End Sub
	Public Sub UpdateData()
		Me.UpdateData(m_TextureArray)
	End Sub
	Public Sub UpdateData(ByVal obj As TextureArray)
		' Replaces the array's contents wholesale with the list items in their current order.
		obj.Clear()
		obj.AddRange(lstTextures.Items)
	End Sub

	Private Sub UpdateEnabled()
		If (Not m_Frozen) Then
			' Syncing here keeps the stored array in step with the list after every command and
			' every selection change.
			UpdateData()
			tbCut.Enabled = lstTextures.CanCutItems()
			tbCopy.Enabled = lstTextures.CanCopyItems()
			tbPaste.Enabled = lstTextures.CanPasteItems()
			tbDelete.Enabled = lstTextures.CanDeleteItems()
			tbMoveUp.Enabled = lstTextures.CanMoveItemsUp()
			tbMoveDown.Enabled = lstTextures.CanMoveItemsDown()
			tbUndo.Enabled = lstTextures.CanUndo()
			tbRedo.Enabled = lstTextures.CanRedo()

			If (lstTextures.CountSelected = 1) Then
				Dim t As Texture = CType(lstTextures.SelectedItem, Texture)
				picTexture.Image = t.ImagePreview(picTexture.ImageSize.X, picTexture.ImageSize.Y)
				' Repair is offered only when exactly one texture is selected and that texture
				' reports m_Ok as false.
				tbRepair.Enabled = Not t.m_Ok
			Else
				picTexture.Image = Nothing
				tbRepair.Enabled = False
			End If
		End If
	End Sub
	Private Sub HandleChange()
		If (Not m_Frozen) Then
			RaiseEvent Changed()
		End If
	End Sub

	Private Sub DrawTextureItem(ByVal label As String, ByVal e As DrawItemEventArgs)
		Dim g As Graphics = e.Graphics
		Dim r As Rectangle = e.Bounds
		Dim b As Brush
		' The highlight background with white text marks selected rows, and the window background
		' with black text marks all others.
		Dim selected As Boolean = ((e.State And DrawItemState.Selected) <> 0)
		If (selected) Then
			g.FillRectangle(SystemBrushes.Highlight, r)
			b = Brushes.White
		Else
			g.FillRectangle(SystemBrushes.Window, r)
			b = Brushes.Black
		End If
		g.DrawString(label, e.Font, b, r.X, r.Y)
	End Sub

#Region "Commands: New"

	Private Sub HandleCommand_New()
		Dim open As New OpenFileDialog
		open.Filter = "Bitmap Files(*.BMP)|*.bmp|JPEG (*.JPG;*.JPEG;*.JPE;*.JFIF)|*.jpg;*.jpeg;*.jpe;*.jfif|GIF (*.GIF)|*.gif |TIFF (*.TIF;*.TIFF)|*.tif;*.tiff|PNG (*.PNG)|*.png|ICO (*.ICO)|*.ico|All Picture Files|*.Bmp;*.gif;*.jpg;*.jpeg;*.jpe;*.jfif;*.tif;*.tiff;*.png;*.ico|All Files |*.*"
		' The filter index is 1-based, and the seventh pair in the filter string is "All Picture
		' Files".
		open.FilterIndex = 7
		open.Title = "Open Textures"
		open.Multiselect = True
		open.RestoreDirectory = True
		open.InitialDirectory = GlobalState.TextureFolder

		If (open.ShowDialog() = DialogResult.OK) Then
			Dim first As Boolean = True
			For Each file As String In open.FileNames
				Dim obj As Texture = Texture.Load(file)
				' Files that Texture.Load returns Nothing for are skipped without notice.
				If Not obj Is Nothing Then lstTextures.AddItem(obj)
				If (first) Then
					' Only the first chosen file sets the remembered folder, even when that file
					' failed to load.
					Dim dir As String = CommonTools.Directory(file)
					If (Not dir Is Nothing) Then GlobalState.TextureFolder = dir
					first = False
				End If
			Next
			UpdateEnabled()
			' Changed is raised here even when no file loaded.
			HandleChange()
		End If
		open.Dispose()
	End Sub

#End Region 'Commands: New
#Region "Commands: Cut/Copy/Paste/Delete/Undo/Redo"

	Private Sub HandleCommand_Cut()
		If (lstTextures.CanCutItems()) Then
			lstTextures.CutItems()
			' Changed is not raised directly here; it comes through the ItemsChanging handler when
			' the list alters its items.
			UpdateEnabled()
		End If
	End Sub
	Private Sub HandleCommand_Copy()
		If (lstTextures.CanCopyItems()) Then
			lstTextures.CopyItems()
			UpdateEnabled()
		End If
	End Sub
	Private Sub HandleCommand_Paste()
		If (lstTextures.CanPasteItems()) Then
			lstTextures.PasteItems()
			UpdateEnabled()
		End If
	End Sub
	Private Sub HandleCommand_Delete()
		If (lstTextures.CanDeleteItems()) Then
			lstTextures.DeleteItems()
			UpdateEnabled()
		End If
	End Sub
	Private Sub HandleCommand_MoveUp()
		If (lstTextures.CanMoveItemsUp()) Then
			lstTextures.MoveItemsUp()
			UpdateEnabled()
		End If
	End Sub
	Private Sub HandleCommand_MoveDown()
		If (lstTextures.CanMoveItemsDown()) Then
			lstTextures.MoveItemsDown()
			UpdateEnabled()
		End If
	End Sub
	Private Sub HandleCommand_Undo()
		If (lstTextures.CanUndo()) Then
			lstTextures.Undo()
			UpdateEnabled()
		End If
	End Sub
	Private Sub HandleCommand_Redo()
		If (lstTextures.CanRedo()) Then
			lstTextures.Redo()
			UpdateEnabled()
		End If
	End Sub

#End Region 'Commands: Cut/Copy/Paste/Delete/Undo/Redo
#Region "Commands: Repair"

	Private Sub HandleCommand_Repair()
		Dim open As New OpenFileDialog
		open.Filter = "Bitmap Files(*.BMP)|*.bmp|JPEG (*.JPG;*.JPEG;*.JPE;*.JFIF)|*.jpg;*.jpeg;*.jpe;*.jfif|GIF(*.GIF)|*.gif |TIFF (*.TIF;*.TIFF)|*.tif;*.tiff|PNG (*.PNG)|*.png|ICO (*.ICO)|*.ico|All Picture Files|*.Bmp;*.gif;*.jpg;*.jpeg;*.jpe;*.jfif;*.tif;*.tiff;*.png;*.ico|All Files |*.*"
		open.FilterIndex = 7
		open.Title = "Repair Texture"
		open.Multiselect = False
		open.RestoreDirectory = True
		open.InitialDirectory = GlobalState.TextureFolder

		If (open.ShowDialog() = DialogResult.OK) Then
			Dim file As String = open.FileName
			Dim obj As Texture = Texture.Load(file)
			If (Not obj Is Nothing) Then
				' Unlike New, the remembered folder is updated only when the file loads
				' successfully.
				Dim dir As String = CommonTools.Directory(file)
				If (Not dir Is Nothing) Then GlobalState.TextureFolder = dir

				lstTextures.ReplaceItems(obj, False)
				UpdateEnabled()
				HandleChange()
			End If
		End If
		open.Dispose()
	End Sub

#End Region 'Commands: Repair
#Region "Commands: Help"

	Private Sub HandleCommand_OpenDocumentation()
		MiveNex.Utilities.CommonTools.OpenDocumentation("topics\tlc.htm")
	End Sub

#End Region 'Commands: Help
#Region "Handlers"

	Private Sub tbToolbar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
		Dim flag As Boolean = True
		' Because flag is True, each test holds only when the clicked button is that one, and the
		' first match runs.
		If (flag = (e.Button Is tbNew)) Then
			HandleCommand_New()
		ElseIf (flag = (e.Button Is tbCut)) Then
			HandleCommand_Cut()
		ElseIf (flag = (e.Button Is tbCopy)) Then
			HandleCommand_Copy()
		ElseIf (flag = (e.Button Is tbPaste)) Then
			HandleCommand_Paste()
		ElseIf (flag = (e.Button Is tbDelete)) Then
			HandleCommand_Delete()
		ElseIf (flag = (e.Button Is tbMoveUp)) Then
			HandleCommand_MoveUp()
		ElseIf (flag = (e.Button Is tbMoveDown)) Then
			HandleCommand_MoveDown()
		ElseIf (flag = (e.Button Is tbUndo)) Then
			HandleCommand_Undo()
		ElseIf (flag = (e.Button Is tbRedo)) Then
			HandleCommand_Redo()
		ElseIf (flag = (e.Button Is tbRepair)) Then
			HandleCommand_Repair()
		ElseIf (flag = (e.Button Is tbOpenDocumentation)) Then
			HandleCommand_OpenDocumentation()
		End If

	End Sub

	Private Sub lstTextures_UpdateTooltip(ByVal sender As Object, ByVal e As MiveNex.Utilities.ListBoxEx.UpdateTooltipEventArgs) Handles lstTextures.UpdateTooltip
		Dim t As Texture = CType(e.Item, Texture)
		If (t Is Nothing) Then
			' Used when the event carries no item.
			ToolTip.SetToolTip(lstTextures, "Textures")
		Else
			ToolTip.SetToolTip(lstTextures, t.m_Path)
		End If
	End Sub
	Private Sub lstTextures_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstTextures.DrawItem
		' Index is negative when there is no item to draw, so nothing is painted.
		If (e.Index >= 0) Then
			Dim t As Texture = CType(lstTextures.Items(e.Index), Texture)
			Me.DrawTextureItem(t.ToString, e)
		End If
	End Sub
	Private Sub lstTextures_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTextures.Resize
		Dim width As Integer
		Dim height As Integer
		Dim right As Integer
		Dim top As Integer

		With lstTextures
			right = .Location.X + .Size.Width
			top = .Location.Y

			' The preview fills the space right of the list at the list's height; for example, a
			' list at X 0 and 150 wide in a 400-wide control gives a preview at X 150 and 250
			' wide.
			width = Me.Size.Width - right
			height = .Size.Height

			picTexture.Bounds = New Rectangle(right, top, width, height)
		End With
	End Sub
	Private Sub lstTextures_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTextures.SelectedIndexChanged
		UpdateEnabled()
	End Sub
	Private Sub lstTextures_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTextures.MouseDown
		Dim index As Integer = lstTextures.IndexFromPoint(e.X, e.Y)
		If (index < 0) Then
			' Clicking below the last item clears the selection, which fires SelectedIndexChanged,
			' and UpdateEnabled then removes the preview.
			lstTextures.ClearSelected()
		End If
	End Sub
	Private Sub lstTextures_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstTextures.KeyDown
		Select Case e.KeyCode
			Case Keys.Delete
				HandleCommand_Delete()
		End Select
	End Sub
	Private Sub lstTextures_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstTextures.KeyPress
		Dim c As Char = e.KeyChar
		' Each control character maps to one command and is marked handled so the list box does
		' not process it further.
		Select Case c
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
	Private Sub lstTextures_ItemsChanging(ByVal sender As Object, ByVal e As MiveNex.Utilities.ListBoxEx.ItemsChangingEventArgs) Handles lstTextures.ItemsChanging
		HandleChange()
	End Sub
	Private Sub m_Clipboard_ContentsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Clipboard.ContentsChanged
		UpdateEnabled()
	End Sub

#End Region 'Handlers

End Class

End Namespace
