Partial Class MacroEditor
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents tbCut As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbUndo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbRedo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbFind As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbIncreaseIndent As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDecreaseIndent As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCommentBlock As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbUncommentBlock As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbExport As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents Sep5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents txtInstructions As MiveNex.Utilities.RichTextBoxEx
    Friend WithEvents tbCompile As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCut As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MenuUndo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRedo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFind As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCommentBlock As System.Windows.Forms.MenuItem
    Friend WithEvents MenuUncommentBlock As System.Windows.Forms.MenuItem
    Friend WithEvents MenuIncreaseIndent As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDecreaseIndent As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCompile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuExport As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuClose As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPageSetup As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPrintPreview As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbOpenDocumentation As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOpenDocumentation As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MacroEditor))
        Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.MenuCompile = New System.Windows.Forms.MenuItem
        Me.MenuExport = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuPageSetup = New System.Windows.Forms.MenuItem
        Me.MenuPrintPreview = New System.Windows.Forms.MenuItem
        Me.MenuPrint = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuClose = New System.Windows.Forms.MenuItem
        Me.MenuEdit = New System.Windows.Forms.MenuItem
        Me.MenuUndo = New System.Windows.Forms.MenuItem
        Me.MenuRedo = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuCut = New System.Windows.Forms.MenuItem
        Me.MenuCopy = New System.Windows.Forms.MenuItem
        Me.MenuPaste = New System.Windows.Forms.MenuItem
        Me.MenuDelete = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuSelectAll = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuFind = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuIncreaseIndent = New System.Windows.Forms.MenuItem
        Me.MenuDecreaseIndent = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuCommentBlock = New System.Windows.Forms.MenuItem
        Me.MenuUncommentBlock = New System.Windows.Forms.MenuItem
        Me.tbToolbar = New System.Windows.Forms.ToolBar
        Me.tbCut = New System.Windows.Forms.ToolBarButton
        Me.tbCopy = New System.Windows.Forms.ToolBarButton
        Me.tbPaste = New System.Windows.Forms.ToolBarButton
        Me.tbDelete = New System.Windows.Forms.ToolBarButton
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton
        Me.tbUndo = New System.Windows.Forms.ToolBarButton
        Me.tbRedo = New System.Windows.Forms.ToolBarButton
        Me.tbSep2 = New System.Windows.Forms.ToolBarButton
        Me.tbFind = New System.Windows.Forms.ToolBarButton
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton
        Me.tbIncreaseIndent = New System.Windows.Forms.ToolBarButton
        Me.tbDecreaseIndent = New System.Windows.Forms.ToolBarButton
        Me.tbSep4 = New System.Windows.Forms.ToolBarButton
        Me.tbCommentBlock = New System.Windows.Forms.ToolBarButton
        Me.tbUncommentBlock = New System.Windows.Forms.ToolBarButton
        Me.Sep5 = New System.Windows.Forms.ToolBarButton
        Me.tbCompile = New System.Windows.Forms.ToolBarButton
        Me.tbExport = New System.Windows.Forms.ToolBarButton
        Me.tbSep6 = New System.Windows.Forms.ToolBarButton
        Me.tbOpenDocumentation = New System.Windows.Forms.ToolBarButton
        Me.txtInstructions = New MiveNex.Utilities.RichTextBoxEx
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.MenuOpenDocumentation = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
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
        Me.ilsToolbar.Images.SetKeyName(13, "")
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile, Me.MenuEdit, Me.MenuHelp})
        '
        'MenuFile
        '
        Me.MenuFile.Index = 0
        Me.MenuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuCompile, Me.MenuExport, Me.MenuItem3, Me.MenuPageSetup, Me.MenuPrintPreview, Me.MenuPrint, Me.MenuItem4, Me.MenuClose})
        Me.MenuFile.Text = "File"
        '
        'MenuCompile
        '
        Me.MenuCompile.Index = 0
        Me.MenuCompile.Text = "Compile"
        '
        'MenuExport
        '
        Me.MenuExport.Index = 1
        Me.MenuExport.Text = "Export..."
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.Text = "-"
        '
        'MenuPageSetup
        '
        Me.MenuPageSetup.Index = 3
        Me.MenuPageSetup.Text = "Page Setup..."
        '
        'MenuPrintPreview
        '
        Me.MenuPrintPreview.Index = 4
        Me.MenuPrintPreview.Text = "Print Preview..."
        '
        'MenuPrint
        '
        Me.MenuPrint.Index = 5
        Me.MenuPrint.Text = "Print..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 6
        Me.MenuItem4.Text = "-"
        '
        'MenuClose
        '
        Me.MenuClose.Index = 7
        Me.MenuClose.Text = "Close"
        '
        'MenuEdit
        '
        Me.MenuEdit.Index = 1
        Me.MenuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuUndo, Me.MenuRedo, Me.MenuItem9, Me.MenuCut, Me.MenuCopy, Me.MenuPaste, Me.MenuDelete, Me.MenuItem10, Me.MenuSelectAll, Me.MenuItem2, Me.MenuFind, Me.MenuItem12, Me.MenuIncreaseIndent, Me.MenuDecreaseIndent, Me.MenuItem5, Me.MenuCommentBlock, Me.MenuUncommentBlock})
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
        'MenuItem9
        '
        Me.MenuItem9.Index = 2
        Me.MenuItem9.Text = "-"
        '
        'MenuCut
        '
        Me.MenuCut.Index = 3
        Me.MenuCut.Text = "Cut"
        '
        'MenuCopy
        '
        Me.MenuCopy.Index = 4
        Me.MenuCopy.Text = "Copy"
        '
        'MenuPaste
        '
        Me.MenuPaste.Index = 5
        Me.MenuPaste.Text = "Paste"
        '
        'MenuDelete
        '
        Me.MenuDelete.Index = 6
        Me.MenuDelete.Text = "Delete"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 7
        Me.MenuItem10.Text = "-"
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
        'MenuFind
        '
        Me.MenuFind.Index = 10
        Me.MenuFind.Text = "Find and Replace..."
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 11
        Me.MenuItem12.Text = "-"
        '
        'MenuIncreaseIndent
        '
        Me.MenuIncreaseIndent.Index = 12
        Me.MenuIncreaseIndent.Text = "Increase Indent"
        '
        'MenuDecreaseIndent
        '
        Me.MenuDecreaseIndent.Index = 13
        Me.MenuDecreaseIndent.Text = "Decrease Indent"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 14
        Me.MenuItem5.Text = "-"
        '
        'MenuCommentBlock
        '
        Me.MenuCommentBlock.Index = 15
        Me.MenuCommentBlock.Text = "Comment Block"
        '
        'MenuUncommentBlock
        '
        Me.MenuUncommentBlock.Index = 16
        Me.MenuUncommentBlock.Text = "Uncomment Block"
        '
        'tbToolbar
        '
        Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbToolbar.AutoSize = False
        Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbCut, Me.tbCopy, Me.tbPaste, Me.tbDelete, Me.tbSep1, Me.tbUndo, Me.tbRedo, Me.tbSep2, Me.tbFind, Me.tbSep3, Me.tbIncreaseIndent, Me.tbDecreaseIndent, Me.tbSep4, Me.tbCommentBlock, Me.tbUncommentBlock, Me.Sep5, Me.tbCompile, Me.tbExport, Me.tbSep6, Me.tbOpenDocumentation})
        Me.tbToolbar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.tbToolbar.DropDownArrows = True
        Me.tbToolbar.ImageList = Me.ilsToolbar
        Me.tbToolbar.Location = New System.Drawing.Point(8, 0)
        Me.tbToolbar.Name = "tbToolbar"
        Me.tbToolbar.ShowToolTips = True
        Me.tbToolbar.Size = New System.Drawing.Size(592, 25)
        Me.tbToolbar.TabIndex = 1
        '
        'tbCut
        '
        Me.tbCut.ImageIndex = 0
        Me.tbCut.Name = "tbCut"
        Me.tbCut.ToolTipText = "Cut"
        '
        'tbCopy
        '
        Me.tbCopy.ImageIndex = 1
        Me.tbCopy.Name = "tbCopy"
        Me.tbCopy.ToolTipText = "Copy"
        '
        'tbPaste
        '
        Me.tbPaste.ImageIndex = 2
        Me.tbPaste.Name = "tbPaste"
        Me.tbPaste.ToolTipText = "Paste"
        '
        'tbDelete
        '
        Me.tbDelete.ImageIndex = 3
        Me.tbDelete.Name = "tbDelete"
        Me.tbDelete.ToolTipText = "Delete"
        '
        'tbSep1
        '
        Me.tbSep1.Name = "tbSep1"
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbUndo
        '
        Me.tbUndo.ImageIndex = 4
        Me.tbUndo.Name = "tbUndo"
        Me.tbUndo.ToolTipText = "Undo"
        '
        'tbRedo
        '
        Me.tbRedo.ImageIndex = 5
        Me.tbRedo.Name = "tbRedo"
        Me.tbRedo.ToolTipText = "Redo"
        '
        'tbSep2
        '
        Me.tbSep2.Name = "tbSep2"
        Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbFind
        '
        Me.tbFind.ImageIndex = 6
        Me.tbFind.Name = "tbFind"
        Me.tbFind.ToolTipText = "Find"
        '
        'tbSep3
        '
        Me.tbSep3.Name = "tbSep3"
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbIncreaseIndent
        '
        Me.tbIncreaseIndent.ImageIndex = 7
        Me.tbIncreaseIndent.Name = "tbIncreaseIndent"
        Me.tbIncreaseIndent.ToolTipText = "Increase Indent"
        '
        'tbDecreaseIndent
        '
        Me.tbDecreaseIndent.ImageIndex = 8
        Me.tbDecreaseIndent.Name = "tbDecreaseIndent"
        Me.tbDecreaseIndent.ToolTipText = "Decrease Indent"
        '
        'tbSep4
        '
        Me.tbSep4.Name = "tbSep4"
        Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCommentBlock
        '
        Me.tbCommentBlock.ImageIndex = 9
        Me.tbCommentBlock.Name = "tbCommentBlock"
        Me.tbCommentBlock.ToolTipText = "Comment Block"
        '
        'tbUncommentBlock
        '
        Me.tbUncommentBlock.ImageIndex = 10
        Me.tbUncommentBlock.Name = "tbUncommentBlock"
        Me.tbUncommentBlock.ToolTipText = "Uncomment Block"
        '
        'Sep5
        '
        Me.Sep5.Name = "Sep5"
        Me.Sep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCompile
        '
        Me.tbCompile.ImageIndex = 11
        Me.tbCompile.Name = "tbCompile"
        Me.tbCompile.ToolTipText = "Compile"
        '
        'tbExport
        '
        Me.tbExport.ImageIndex = 12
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
        Me.tbOpenDocumentation.ImageIndex = 13
        Me.tbOpenDocumentation.Name = "tbOpenDocumentation"
        Me.tbOpenDocumentation.ToolTipText = "Open Documentation"
        '
        'txtInstructions
        '
        Me.txtInstructions.AcceptsTab = True
        Me.txtInstructions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtInstructions.Font = New System.Drawing.Font("Lucida Console", 9.0!)
        Me.txtInstructions.HideSelection = False
        Me.txtInstructions.Location = New System.Drawing.Point(8, 25)
        Me.txtInstructions.Name = "txtInstructions"
        Me.txtInstructions.Size = New System.Drawing.Size(592, 472)
        Me.txtInstructions.TabIndex = 0
        Me.txtInstructions.Text = ""
        Me.txtInstructions.WordWrap = False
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
        'MacroEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(608, 505)
        Me.Controls.Add(Me.txtInstructions)
        Me.Controls.Add(Me.tbToolbar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu
        Me.Name = "MacroEditor"
        Me.Padding = New System.Windows.Forms.Padding(8, 0, 8, 8)
        Me.Text = "MacroEditor"
        Me.ResumeLayout(False)

    End Sub

End Class
