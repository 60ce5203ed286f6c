Imports MiveNex.Utilities
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools
Partial Class GradientListControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            DisposeFonts()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
    Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents tbNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCut As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMoveUp As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMoveDown As System.Windows.Forms.ToolBarButton
    Friend WithEvents lstGradients As MiveNex.Utilities.ListBoxEx
    Friend WithEvents picGradient As MiveNex.ImageTools.PictureBoxEx
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbOpenBrowser As System.Windows.Forms.ToolBarButton
    Friend WithEvents OpenBrowserMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuViewBuiltinGradients As System.Windows.Forms.MenuItem
    Friend WithEvents MenuViewMyGradients As System.Windows.Forms.MenuItem
    Friend WithEvents tbRename As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbUndo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbRedo As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents tbSep5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbOpenDocumentation As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GradientListControl))
        Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.tbToolbar = New System.Windows.Forms.ToolBar
        Me.tbNew = New System.Windows.Forms.ToolBarButton
        Me.tbRename = New System.Windows.Forms.ToolBarButton
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton
        Me.tbCut = New System.Windows.Forms.ToolBarButton
        Me.tbCopy = New System.Windows.Forms.ToolBarButton
        Me.tbPaste = New System.Windows.Forms.ToolBarButton
        Me.tbDelete = New System.Windows.Forms.ToolBarButton
        Me.tbSep2 = New System.Windows.Forms.ToolBarButton
        Me.tbMoveUp = New System.Windows.Forms.ToolBarButton
        Me.tbMoveDown = New System.Windows.Forms.ToolBarButton
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton
        Me.tbUndo = New System.Windows.Forms.ToolBarButton
        Me.tbRedo = New System.Windows.Forms.ToolBarButton
        Me.tbSep4 = New System.Windows.Forms.ToolBarButton
        Me.tbOpenBrowser = New System.Windows.Forms.ToolBarButton
        Me.OpenBrowserMenu = New System.Windows.Forms.ContextMenu
        Me.MenuViewBuiltinGradients = New System.Windows.Forms.MenuItem
        Me.MenuViewMyGradients = New System.Windows.Forms.MenuItem
        Me.lstGradients = New MiveNex.Utilities.ListBoxEx
        Me.picGradient = New MiveNex.ImageTools.PictureBoxEx
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbSep5 = New System.Windows.Forms.ToolBarButton
        Me.tbOpenDocumentation = New System.Windows.Forms.ToolBarButton
        CType(Me.picGradient, System.ComponentModel.ISupportInitialize).BeginInit()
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
        '
        'tbToolbar
        '
        Me.tbToolbar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbToolbar.AutoSize = False
        Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbNew, Me.tbRename, Me.tbSep1, Me.tbCut, Me.tbCopy, Me.tbPaste, Me.tbDelete, Me.tbSep2, Me.tbMoveUp, Me.tbMoveDown, Me.tbSep3, Me.tbUndo, Me.tbRedo, Me.tbSep4, Me.tbOpenBrowser, Me.tbSep5, Me.tbOpenDocumentation})
        Me.tbToolbar.Dock = System.Windows.Forms.DockStyle.None
        Me.tbToolbar.DropDownArrows = True
        Me.tbToolbar.ImageList = Me.ilsToolbar
        Me.tbToolbar.Location = New System.Drawing.Point(0, 0)
        Me.tbToolbar.Name = "tbToolbar"
        Me.tbToolbar.ShowToolTips = True
        Me.tbToolbar.Size = New System.Drawing.Size(576, 24)
        Me.tbToolbar.TabIndex = 1
        '
        'tbNew
        '
        Me.tbNew.ImageIndex = 0
        Me.tbNew.Name = "tbNew"
        Me.tbNew.ToolTipText = "New"
        '
        'tbRename
        '
        Me.tbRename.ImageIndex = 1
        Me.tbRename.Name = "tbRename"
        Me.tbRename.ToolTipText = "Rename"
        '
        'tbSep1
        '
        Me.tbSep1.Name = "tbSep1"
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCut
        '
        Me.tbCut.ImageIndex = 2
        Me.tbCut.Name = "tbCut"
        Me.tbCut.ToolTipText = "Cut"
        '
        'tbCopy
        '
        Me.tbCopy.ImageIndex = 3
        Me.tbCopy.Name = "tbCopy"
        Me.tbCopy.ToolTipText = "Copy"
        '
        'tbPaste
        '
        Me.tbPaste.ImageIndex = 4
        Me.tbPaste.Name = "tbPaste"
        Me.tbPaste.ToolTipText = "Paste"
        '
        'tbDelete
        '
        Me.tbDelete.ImageIndex = 5
        Me.tbDelete.Name = "tbDelete"
        Me.tbDelete.ToolTipText = "Delete"
        '
        'tbSep2
        '
        Me.tbSep2.Name = "tbSep2"
        Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbMoveUp
        '
        Me.tbMoveUp.ImageIndex = 6
        Me.tbMoveUp.Name = "tbMoveUp"
        Me.tbMoveUp.ToolTipText = "Move Selection Up"
        '
        'tbMoveDown
        '
        Me.tbMoveDown.ImageIndex = 7
        Me.tbMoveDown.Name = "tbMoveDown"
        Me.tbMoveDown.ToolTipText = "Move Selection Down"
        '
        'tbSep3
        '
        Me.tbSep3.Name = "tbSep3"
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbUndo
        '
        Me.tbUndo.ImageIndex = 8
        Me.tbUndo.Name = "tbUndo"
        Me.tbUndo.ToolTipText = "Undo"
        '
        'tbRedo
        '
        Me.tbRedo.ImageIndex = 9
        Me.tbRedo.Name = "tbRedo"
        Me.tbRedo.ToolTipText = "Redo"
        '
        'tbSep4
        '
        Me.tbSep4.Name = "tbSep4"
        Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbOpenBrowser
        '
        Me.tbOpenBrowser.DropDownMenu = Me.OpenBrowserMenu
        Me.tbOpenBrowser.ImageIndex = 10
        Me.tbOpenBrowser.Name = "tbOpenBrowser"
        Me.tbOpenBrowser.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbOpenBrowser.ToolTipText = "Open Gradient Browser"
        '
        'OpenBrowserMenu
        '
        Me.OpenBrowserMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuViewBuiltinGradients, Me.MenuViewMyGradients})
        '
        'MenuViewBuiltinGradients
        '
        Me.MenuViewBuiltinGradients.Index = 0
        Me.MenuViewBuiltinGradients.Text = "View Builtin Gradients"
        '
        'MenuViewMyGradients
        '
        Me.MenuViewMyGradients.Index = 1
        Me.MenuViewMyGradients.Text = "View My Gradients"
        '
        'lstGradients
        '
        Me.lstGradients.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstGradients.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstGradients.Location = New System.Drawing.Point(0, 24)
        Me.lstGradients.Name = "lstGradients"
        Me.lstGradients.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstGradients.Size = New System.Drawing.Size(576, 108)
        Me.lstGradients.TabIndex = 0
        '
        'picGradient
        '
        Me.picGradient.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picGradient.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picGradient.Location = New System.Drawing.Point(0, 136)
        Me.picGradient.Name = "picGradient"
        Me.picGradient.Size = New System.Drawing.Size(576, 21)
        Me.picGradient.TabIndex = 31
        Me.picGradient.TabStop = False
        '
        'tbSep5
        '
        Me.tbSep5.Name = "tbSep5"
        Me.tbSep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbOpenDocumentation
        '
        Me.tbOpenDocumentation.ImageIndex = 11
        Me.tbOpenDocumentation.Name = "tbOpenDocumentation"
        Me.tbOpenDocumentation.ToolTipText = "Open Documentation"
        '
        'GradientListControl
        '
        Me.Controls.Add(Me.tbToolbar)
        Me.Controls.Add(Me.lstGradients)
        Me.Controls.Add(Me.picGradient)
        Me.Name = "GradientListControl"
        Me.Size = New System.Drawing.Size(576, 159)
        CType(Me.picGradient, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
