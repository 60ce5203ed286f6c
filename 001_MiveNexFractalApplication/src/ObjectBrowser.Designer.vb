Partial Class ObjectBrowser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
    Friend WithEvents lstObjs As MiveNex.Utilities.ListBoxEx
    Friend WithEvents splitter As System.Windows.Forms.Splitter
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents tbNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCut As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMoveUp As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMoveDown As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCodeView As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbFind As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbIncreaseIndent As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDecreaseIndent As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCommentBlock As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbUncommentBlock As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbUndo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbRedo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbRename As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbExport As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuUndo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRedo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCut As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMoveUp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMoveDown As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFind As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuIncreaseIndent As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCommentBlock As System.Windows.Forms.MenuItem
    Friend WithEvents MenuUncommentBlock As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDecreaseIndent As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRename As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuClose As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCodeView As System.Windows.Forms.MenuItem
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuExport As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep8 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep9 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPageSetup As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPrintPreview As System.Windows.Forms.MenuItem
    Friend WithEvents statusBar As MiveNex.Utilities.StatusBarEx
    Friend WithEvents statusPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents progressPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents tbSep10 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbOpenDocumentation As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuOpenDocumentation As System.Windows.Forms.MenuItem
    Friend WithEvents panel As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ObjectBrowser))
        Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.MenuNew = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuCodeView = New System.Windows.Forms.MenuItem
        Me.MenuRename = New System.Windows.Forms.MenuItem
        Me.MenuExport = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuPageSetup = New System.Windows.Forms.MenuItem
        Me.MenuPrintPreview = New System.Windows.Forms.MenuItem
        Me.MenuPrint = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuClose = New System.Windows.Forms.MenuItem
        Me.MenuEdit = New System.Windows.Forms.MenuItem
        Me.MenuUndo = New System.Windows.Forms.MenuItem
        Me.MenuRedo = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuCut = New System.Windows.Forms.MenuItem
        Me.MenuCopy = New System.Windows.Forms.MenuItem
        Me.MenuPaste = New System.Windows.Forms.MenuItem
        Me.MenuDelete = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuSelectAll = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuMoveUp = New System.Windows.Forms.MenuItem
        Me.MenuMoveDown = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuFind = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuIncreaseIndent = New System.Windows.Forms.MenuItem
        Me.MenuDecreaseIndent = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuCommentBlock = New System.Windows.Forms.MenuItem
        Me.MenuUncommentBlock = New System.Windows.Forms.MenuItem
        Me.tbToolbar = New System.Windows.Forms.ToolBar
        Me.tbNew = New System.Windows.Forms.ToolBarButton
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton
        Me.tbCodeView = New System.Windows.Forms.ToolBarButton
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
        Me.tbSep6 = New System.Windows.Forms.ToolBarButton
        Me.tbFind = New System.Windows.Forms.ToolBarButton
        Me.tbSep7 = New System.Windows.Forms.ToolBarButton
        Me.tbIncreaseIndent = New System.Windows.Forms.ToolBarButton
        Me.tbDecreaseIndent = New System.Windows.Forms.ToolBarButton
        Me.tbSep8 = New System.Windows.Forms.ToolBarButton
        Me.tbCommentBlock = New System.Windows.Forms.ToolBarButton
        Me.tbUncommentBlock = New System.Windows.Forms.ToolBarButton
        Me.tbSep9 = New System.Windows.Forms.ToolBarButton
        Me.tbExport = New System.Windows.Forms.ToolBarButton
        Me.tbSep10 = New System.Windows.Forms.ToolBarButton
        Me.tbOpenDocumentation = New System.Windows.Forms.ToolBarButton
        Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.lstObjs = New MiveNex.Utilities.ListBoxEx
        Me.splitter = New System.Windows.Forms.Splitter
        Me.statusBar = New MiveNex.Utilities.StatusBarEx
        Me.statusPanel = New System.Windows.Forms.StatusBarPanel
        Me.progressPanel = New System.Windows.Forms.StatusBarPanel
        Me.panel = New System.Windows.Forms.Panel
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.MenuOpenDocumentation = New System.Windows.Forms.MenuItem
        CType(Me.statusPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.progressPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile, Me.MenuEdit, Me.MenuHelp})
        '
        'MenuFile
        '
        Me.MenuFile.Index = 0
        Me.MenuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuNew, Me.MenuItem5, Me.MenuCodeView, Me.MenuRename, Me.MenuExport, Me.MenuItem8, Me.MenuPageSetup, Me.MenuPrintPreview, Me.MenuPrint, Me.MenuItem10, Me.MenuClose})
        Me.MenuFile.Text = "File"
        '
        'MenuNew
        '
        Me.MenuNew.Index = 0
        Me.MenuNew.Text = "New"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "-"
        '
        'MenuCodeView
        '
        Me.MenuCodeView.Index = 2
        Me.MenuCodeView.Text = "Code View"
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
        'MenuPageSetup
        '
        Me.MenuPageSetup.Index = 6
        Me.MenuPageSetup.Text = "Page Setup..."
        '
        'MenuPrintPreview
        '
        Me.MenuPrintPreview.Index = 7
        Me.MenuPrintPreview.Text = "Print Preview..."
        '
        'MenuPrint
        '
        Me.MenuPrint.Index = 8
        Me.MenuPrint.Text = "Print..."
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 9
        Me.MenuItem10.Text = "-"
        '
        'MenuClose
        '
        Me.MenuClose.Index = 10
        Me.MenuClose.Text = "Close"
        '
        'MenuEdit
        '
        Me.MenuEdit.Index = 1
        Me.MenuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuUndo, Me.MenuRedo, Me.MenuItem6, Me.MenuCut, Me.MenuCopy, Me.MenuPaste, Me.MenuDelete, Me.MenuItem1, Me.MenuSelectAll, Me.MenuItem11, Me.MenuMoveUp, Me.MenuMoveDown, Me.MenuItem2, Me.MenuFind, Me.MenuItem4, Me.MenuIncreaseIndent, Me.MenuDecreaseIndent, Me.MenuItem7, Me.MenuCommentBlock, Me.MenuUncommentBlock})
        Me.MenuEdit.Text = "Edit"
        '
        'MenuUndo
        '
        Me.MenuUndo.Index = 0
        Me.MenuUndo.Text = "&Undo"
        '
        'MenuRedo
        '
        Me.MenuRedo.Index = 1
        Me.MenuRedo.Text = "&Redo"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 2
        Me.MenuItem6.Text = "-"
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
        'MenuItem1
        '
        Me.MenuItem1.Index = 7
        Me.MenuItem1.Text = "-"
        '
        'MenuSelectAll
        '
        Me.MenuSelectAll.Index = 8
        Me.MenuSelectAll.Text = "Select All"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 9
        Me.MenuItem11.Text = "-"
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
        'MenuItem2
        '
        Me.MenuItem2.Index = 12
        Me.MenuItem2.Text = "-"
        '
        'MenuFind
        '
        Me.MenuFind.Index = 13
        Me.MenuFind.Text = "&Find and Replace..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 14
        Me.MenuItem4.Text = "-"
        '
        'MenuIncreaseIndent
        '
        Me.MenuIncreaseIndent.Index = 15
        Me.MenuIncreaseIndent.Text = "Increase Indent"
        '
        'MenuDecreaseIndent
        '
        Me.MenuDecreaseIndent.Index = 16
        Me.MenuDecreaseIndent.Text = "Decrease Indent"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 17
        Me.MenuItem7.Text = "-"
        '
        'MenuCommentBlock
        '
        Me.MenuCommentBlock.Index = 18
        Me.MenuCommentBlock.Text = "Comment Block"
        '
        'MenuUncommentBlock
        '
        Me.MenuUncommentBlock.Index = 19
        Me.MenuUncommentBlock.Text = "Uncomment Block"
        '
        'tbToolbar
        '
        Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbToolbar.AutoSize = False
        Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbNew, Me.tbSep1, Me.tbCodeView, Me.tbRename, Me.tbSep2, Me.tbCut, Me.tbCopy, Me.tbPaste, Me.tbDelete, Me.tbSep3, Me.tbMoveUp, Me.tbMoveDown, Me.tbSep4, Me.tbUndo, Me.tbRedo, Me.tbSep6, Me.tbFind, Me.tbSep7, Me.tbIncreaseIndent, Me.tbDecreaseIndent, Me.tbSep8, Me.tbCommentBlock, Me.tbUncommentBlock, Me.tbSep9, Me.tbExport, Me.tbSep10, Me.tbOpenDocumentation})
        Me.tbToolbar.ButtonSize = New System.Drawing.Size(23, 22)
        Me.tbToolbar.DropDownArrows = True
        Me.tbToolbar.ImageList = Me.ilsToolbar
        Me.tbToolbar.Location = New System.Drawing.Point(0, 0)
        Me.tbToolbar.Name = "tbToolbar"
        Me.tbToolbar.ShowToolTips = True
        Me.tbToolbar.Size = New System.Drawing.Size(624, 25)
        Me.tbToolbar.TabIndex = 0
        '
        'tbNew
        '
        Me.tbNew.ImageIndex = 0
        Me.tbNew.Name = "tbNew"
        Me.tbNew.ToolTipText = "New"
        '
        'tbSep1
        '
        Me.tbSep1.Name = "tbSep1"
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCodeView
        '
        Me.tbCodeView.ImageIndex = 1
        Me.tbCodeView.Name = "tbCodeView"
        Me.tbCodeView.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbCodeView.ToolTipText = "Toggle Code View"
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
        'tbSep6
        '
        Me.tbSep6.Name = "tbSep6"
        Me.tbSep6.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbFind
        '
        Me.tbFind.ImageIndex = 11
        Me.tbFind.Name = "tbFind"
        Me.tbFind.ToolTipText = "Find"
        '
        'tbSep7
        '
        Me.tbSep7.Name = "tbSep7"
        Me.tbSep7.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbIncreaseIndent
        '
        Me.tbIncreaseIndent.ImageIndex = 12
        Me.tbIncreaseIndent.Name = "tbIncreaseIndent"
        Me.tbIncreaseIndent.ToolTipText = "Increase Indent"
        '
        'tbDecreaseIndent
        '
        Me.tbDecreaseIndent.ImageIndex = 13
        Me.tbDecreaseIndent.Name = "tbDecreaseIndent"
        Me.tbDecreaseIndent.ToolTipText = "Decrease Indent"
        '
        'tbSep8
        '
        Me.tbSep8.Name = "tbSep8"
        Me.tbSep8.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCommentBlock
        '
        Me.tbCommentBlock.ImageIndex = 14
        Me.tbCommentBlock.Name = "tbCommentBlock"
        Me.tbCommentBlock.ToolTipText = "Comment Block"
        '
        'tbUncommentBlock
        '
        Me.tbUncommentBlock.ImageIndex = 15
        Me.tbUncommentBlock.Name = "tbUncommentBlock"
        Me.tbUncommentBlock.ToolTipText = "Uncomment Block"
        '
        'tbSep9
        '
        Me.tbSep9.Name = "tbSep9"
        Me.tbSep9.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbExport
        '
        Me.tbExport.ImageIndex = 16
        Me.tbExport.Name = "tbExport"
        Me.tbExport.ToolTipText = "Export to File"
        '
        'tbSep10
        '
        Me.tbSep10.Name = "tbSep10"
        Me.tbSep10.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbOpenDocumentation
        '
        Me.tbOpenDocumentation.ImageIndex = 17
        Me.tbOpenDocumentation.Name = "tbOpenDocumentation"
        Me.tbOpenDocumentation.ToolTipText = "Open Documentation"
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
        Me.ilsToolbar.Images.SetKeyName(14, "")
        Me.ilsToolbar.Images.SetKeyName(15, "")
        Me.ilsToolbar.Images.SetKeyName(16, "")
        Me.ilsToolbar.Images.SetKeyName(17, "")
        '
        'lstObjs
        '
        Me.lstObjs.Dock = System.Windows.Forms.DockStyle.Top
        Me.lstObjs.Location = New System.Drawing.Point(0, 25)
        Me.lstObjs.Name = "lstObjs"
        Me.lstObjs.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstObjs.Size = New System.Drawing.Size(624, 95)
        Me.lstObjs.TabIndex = 0
        '
        'splitter
        '
        Me.splitter.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitter.Location = New System.Drawing.Point(0, 120)
        Me.splitter.Name = "splitter"
        Me.splitter.Size = New System.Drawing.Size(624, 3)
        Me.splitter.TabIndex = 22
        Me.splitter.TabStop = False
        '
        'statusBar
        '
        Me.statusBar.Location = New System.Drawing.Point(0, 521)
        Me.statusBar.Name = "statusBar"
        Me.statusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.statusPanel, Me.progressPanel})
        Me.statusBar.ProgressBarPanelIndex = 1
        Me.statusBar.ShowPanels = True
        Me.statusBar.Size = New System.Drawing.Size(624, 24)
        Me.statusBar.TabIndex = 34
        '
        'statusPanel
        '
        Me.statusPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.statusPanel.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.statusPanel.Name = "statusPanel"
        Me.statusPanel.Width = 407
        '
        'progressPanel
        '
        Me.progressPanel.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.progressPanel.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.progressPanel.Name = "progressPanel"
        Me.progressPanel.Style = System.Windows.Forms.StatusBarPanelStyle.OwnerDraw
        Me.progressPanel.Width = 200
        '
        'panel
        '
        Me.panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel.Location = New System.Drawing.Point(0, 123)
        Me.panel.Name = "panel"
        Me.panel.Size = New System.Drawing.Size(624, 398)
        Me.panel.TabIndex = 35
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
        'ObjectBrowser
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(624, 545)
        Me.Controls.Add(Me.panel)
        Me.Controls.Add(Me.statusBar)
        Me.Controls.Add(Me.splitter)
        Me.Controls.Add(Me.lstObjs)
        Me.Controls.Add(Me.tbToolbar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu
        Me.Name = "ObjectBrowser"
        Me.Text = "Object Browser"
        CType(Me.statusPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.progressPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
