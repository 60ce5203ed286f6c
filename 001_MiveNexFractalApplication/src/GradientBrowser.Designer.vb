<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GradientBrowser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GradientBrowser))
        Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.MenuNew = New System.Windows.Forms.MenuItem
        Me.MenuOpen = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuRename = New System.Windows.Forms.MenuItem
        Me.MenuExport = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuClose = New System.Windows.Forms.MenuItem
        Me.MenuEdit = New System.Windows.Forms.MenuItem
        Me.MenuUndo = New System.Windows.Forms.MenuItem
        Me.MenuRedo = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuCut = New System.Windows.Forms.MenuItem
        Me.MenuCopy = New System.Windows.Forms.MenuItem
        Me.MenuPaste = New System.Windows.Forms.MenuItem
        Me.MenuDelete = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuSelectAll = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuMoveUp = New System.Windows.Forms.MenuItem
        Me.MenuMoveDown = New System.Windows.Forms.MenuItem
        Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.tbToolbar = New System.Windows.Forms.ToolBar
        Me.tbNew = New System.Windows.Forms.ToolBarButton
        Me.tbOpen = New System.Windows.Forms.ToolBarButton
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton
        Me.tbRename = New System.Windows.Forms.ToolBarButton
        Me.tbSep2 = New System.Windows.Forms.ToolBarButton
        Me.tbCut = New System.Windows.Forms.ToolBarButton
        Me.tbCopy = New System.Windows.Forms.ToolBarButton
        Me.tbPaste = New System.Windows.Forms.ToolBarButton
        Me.tbDelete = New System.Windows.Forms.ToolBarButton
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton
        Me.tbMoveUp = New System.Windows.Forms.ToolBarButton
        Me.tbMoveDown = New System.Windows.Forms.ToolBarButton
        Me.tbSep4 = New System.Windows.Forms.ToolBarButton
        Me.tbUndo = New System.Windows.Forms.ToolBarButton
        Me.tbRedo = New System.Windows.Forms.ToolBarButton
        Me.tbSep5 = New System.Windows.Forms.ToolBarButton
        Me.tbExport = New System.Windows.Forms.ToolBarButton
        Me.tbSep6 = New System.Windows.Forms.ToolBarButton
        Me.tbOpenDocumentation = New System.Windows.Forms.ToolBarButton
        Me.lstObjs = New MiveNex.Utilities.ListBoxEx
        Me.picImage = New MiveNex.ImageTools.PictureBoxEx
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.MenuOpenDocumentation = New System.Windows.Forms.MenuItem
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile, Me.MenuEdit, Me.MenuHelp})
        '
        'MenuFile
        '
        Me.MenuFile.Index = 0
        Me.MenuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuNew, Me.MenuOpen, Me.MenuItem5, Me.MenuRename, Me.MenuExport, Me.MenuItem8, Me.MenuClose})
        Me.MenuFile.Text = "File"
        '
        'MenuNew
        '
        Me.MenuNew.Index = 0
        Me.MenuNew.Text = "New"
        '
        'MenuOpen
        '
        Me.MenuOpen.Index = 1
        Me.MenuOpen.Text = "Open..."
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.Text = "-"
        '
        'MenuRename
        '
        Me.MenuRename.Index = 3
        Me.MenuRename.Text = "Rename..."
        '
        'MenuExport
        '
        Me.MenuExport.Index = 4
        Me.MenuExport.Text = "Export..."
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 5
        Me.MenuItem8.Text = "-"
        '
        'MenuClose
        '
        Me.MenuClose.Index = 6
        Me.MenuClose.Text = "Close"
        '
        'MenuEdit
        '
        Me.MenuEdit.Index = 1
        Me.MenuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuUndo, Me.MenuRedo, Me.MenuItem4, Me.MenuCut, Me.MenuCopy, Me.MenuPaste, Me.MenuDelete, Me.MenuItem11, Me.MenuSelectAll, Me.MenuItem2, Me.MenuMoveUp, Me.MenuMoveDown})
        Me.MenuEdit.Text = "Edit"
        '
        'MenuUndo
        '
        Me.MenuUndo.Index = 0
        Me.MenuUndo.Text = "Undo"
        '
        'MenuRedo
        '
        Me.MenuRedo.Index = 1
        Me.MenuRedo.Text = "Redo"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 2
        Me.MenuItem4.Text = "-"
        '
        'MenuCut
        '
        Me.MenuCut.Index = 3
        Me.MenuCut.Text = "Cu&t"
        '
        'MenuCopy
        '
        Me.MenuCopy.Index = 4
        Me.MenuCopy.Text = "&Copy"
        '
        'MenuPaste
        '
        Me.MenuPaste.Index = 5
        Me.MenuPaste.Text = "&Paste"
        '
        'MenuDelete
        '
        Me.MenuDelete.Index = 6
        Me.MenuDelete.Text = "&Delete"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 7
        Me.MenuItem11.Text = "-"
        '
        'MenuSelectAll
        '
        Me.MenuSelectAll.Index = 8
        Me.MenuSelectAll.Text = "Select All"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 9
        Me.MenuItem2.Text = "-"
        '
        'MenuMoveUp
        '
        Me.MenuMoveUp.Index = 10
        Me.MenuMoveUp.Text = "Move &Up"
        '
        'MenuMoveDown
        '
        Me.MenuMoveDown.Index = 11
        Me.MenuMoveDown.Text = "&Move Down"
        '
        'ilsToolbar
        '
        Me.ilsToolbar.ImageStream = CType(resources.GetObject("ilsToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsToolbar.TransparentColor = System.Drawing.Color.Magenta
        Me.ilsToolbar.Images.SetKeyName(0, "")
        Me.ilsToolbar.Images.SetKeyName(1, "")
        Me.ilsToolbar.Images.SetKeyName(2, "")
        Me.ilsToolbar.Images.SetKeyName(3, "")
        Me.ilsToolbar.Images.SetKeyName(4, "")
        Me.ilsToolbar.Images.SetKeyName(5, "")
        Me.ilsToolbar.Images.SetKeyName(6, "")
        Me.ilsToolbar.Images.SetKeyName(7, "")
        Me.ilsToolbar.Images.SetKeyName(8, "")
        Me.ilsToolbar.Images.SetKeyName(9, "")
        Me.ilsToolbar.Images.SetKeyName(10, "")
        Me.ilsToolbar.Images.SetKeyName(11, "")
        Me.ilsToolbar.Images.SetKeyName(12, "")
        '
        'tbToolbar
        '
        Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbToolbar.AutoSize = False
        Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbNew, Me.tbOpen, Me.tbSep1, Me.tbRename, Me.tbSep2, Me.tbCut, Me.tbCopy, Me.tbPaste, Me.tbDelete, Me.tbSep3, Me.tbMoveUp, Me.tbMoveDown, Me.tbSep4, Me.tbUndo, Me.tbRedo, Me.tbSep5, Me.tbExport, Me.tbSep6, Me.tbOpenDocumentation})
        Me.tbToolbar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.tbToolbar.DropDownArrows = True
        Me.tbToolbar.ImageList = Me.ilsToolbar
        Me.tbToolbar.Location = New System.Drawing.Point(8, 0)
        Me.tbToolbar.Name = "tbToolbar"
        Me.tbToolbar.ShowToolTips = True
        Me.tbToolbar.Size = New System.Drawing.Size(592, 25)
        Me.tbToolbar.TabIndex = 1
        '
        'tbNew
        '
        Me.tbNew.ImageIndex = 0
        Me.tbNew.Name = "tbNew"
        Me.tbNew.ToolTipText = "New"
        '
        'tbOpen
        '
        Me.tbOpen.ImageIndex = 1
        Me.tbOpen.Name = "tbOpen"
        Me.tbOpen.ToolTipText = "Open Gradient"
        '
        'tbSep1
        '
        Me.tbSep1.Name = "tbSep1"
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbRename
        '
        Me.tbRename.ImageIndex = 2
        Me.tbRename.Name = "tbRename"
        Me.tbRename.ToolTipText = "Rename"
        '
        'tbSep2
        '
        Me.tbSep2.Name = "tbSep2"
        Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCut
        '
        Me.tbCut.ImageIndex = 3
        Me.tbCut.Name = "tbCut"
        Me.tbCut.ToolTipText = "Cut"
        '
        'tbCopy
        '
        Me.tbCopy.ImageIndex = 4
        Me.tbCopy.Name = "tbCopy"
        Me.tbCopy.ToolTipText = "Copy"
        '
        'tbPaste
        '
        Me.tbPaste.ImageIndex = 5
        Me.tbPaste.Name = "tbPaste"
        Me.tbPaste.ToolTipText = "Paste"
        '
        'tbDelete
        '
        Me.tbDelete.ImageIndex = 6
        Me.tbDelete.Name = "tbDelete"
        Me.tbDelete.ToolTipText = "Delete"
        '
        'tbSep3
        '
        Me.tbSep3.Name = "tbSep3"
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbMoveUp
        '
        Me.tbMoveUp.ImageIndex = 7
        Me.tbMoveUp.Name = "tbMoveUp"
        Me.tbMoveUp.ToolTipText = "Move Selection Up"
        '
        'tbMoveDown
        '
        Me.tbMoveDown.ImageIndex = 8
        Me.tbMoveDown.Name = "tbMoveDown"
        Me.tbMoveDown.ToolTipText = "Move Selection Down"
        '
        'tbSep4
        '
        Me.tbSep4.Name = "tbSep4"
        Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbUndo
        '
        Me.tbUndo.ImageIndex = 9
        Me.tbUndo.Name = "tbUndo"
        Me.tbUndo.ToolTipText = "Undo"
        '
        'tbRedo
        '
        Me.tbRedo.ImageIndex = 10
        Me.tbRedo.Name = "tbRedo"
        Me.tbRedo.ToolTipText = "Redo"
        '
        'tbSep5
        '
        Me.tbSep5.Name = "tbSep5"
        Me.tbSep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbExport
        '
        Me.tbExport.ImageIndex = 11
        Me.tbExport.Name = "tbExport"
        Me.tbExport.ToolTipText = "Export to File"
        '
        'tbSep6
        '
        Me.tbSep6.Name = "tbSep6"
        Me.tbSep6.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbOpenDocumentation
        '
        Me.tbOpenDocumentation.ImageIndex = 12
        Me.tbOpenDocumentation.Name = "tbOpenDocumentation"
        Me.tbOpenDocumentation.ToolTipText = "Open Documentation"
        '
        'lstObjs
        '
        Me.lstObjs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstObjs.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstObjs.Location = New System.Drawing.Point(8, 25)
        Me.lstObjs.Name = "lstObjs"
        Me.lstObjs.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstObjs.Size = New System.Drawing.Size(592, 173)
        Me.lstObjs.TabIndex = 0
        '
        'picImage
        '
        Me.picImage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picImage.Location = New System.Drawing.Point(8, 200)
        Me.picImage.Name = "picImage"
        Me.picImage.Size = New System.Drawing.Size(592, 48)
        Me.picImage.TabIndex = 24
        Me.picImage.TabStop = False
        '
        'MenuHelp
        '
        Me.MenuHelp.Index = 2
        Me.MenuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuOpenDocumentation})
        Me.MenuHelp.Text = "Help"
        '
        'MenuOpenDocumentation
        '
        Me.MenuOpenDocumentation.Index = 0
        Me.MenuOpenDocumentation.Text = "Open Documentation..."
        '
        'GradientBrowser
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(608, 257)
        Me.Controls.Add(Me.picImage)
        Me.Controls.Add(Me.lstObjs)
        Me.Controls.Add(Me.tbToolbar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu
        Me.Name = "GradientBrowser"
        Me.Padding = New System.Windows.Forms.Padding(8, 0, 8, 8)
        Me.Text = "GradientBrowser"
        CType(Me.picImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRename As System.Windows.Forms.MenuItem
    Friend WithEvents MenuExport As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuClose As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCut As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMoveUp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMoveDown As System.Windows.Forms.MenuItem
    Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
    Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents tbNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbRename As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCut As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbExport As System.Windows.Forms.ToolBarButton
    Friend WithEvents lstObjs As MiveNex.Utilities.ListBoxEx
    Friend WithEvents tbMoveDown As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMoveUp As System.Windows.Forms.ToolBarButton
    Friend WithEvents picImage As MiveNex.ImageTools.PictureBoxEx
    Friend WithEvents MenuSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents tbUndo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbRedo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuUndo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRedo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbOpenDocumentation As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOpenDocumentation As System.Windows.Forms.MenuItem
    Friend WithEvents tbOpen As System.Windows.Forms.ToolBarButton
End Class
