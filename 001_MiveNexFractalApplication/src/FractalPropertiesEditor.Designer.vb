Partial Class FractalPropertiesEditor
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If m_Fractal IsNot Nothing Then
      m_Fractal = Nothing
      m_CurrentNode = Nothing
      ReleaseCurrentEditor()
    End If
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
  Friend WithEvents tvw As System.Windows.Forms.TreeView
  Friend WithEvents splitter As System.Windows.Forms.Splitter
  Friend WithEvents tbPreviewFractal As System.Windows.Forms.ToolBarButton
  Friend WithEvents panel As System.Windows.Forms.Panel
  Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
  Friend WithEvents ilsTreeview As System.Windows.Forms.ImageList
  Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
  Friend WithEvents tbSave As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbCodeView As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbOpenDocumentation As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbResetProperties As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbRefreshPropertyPages As System.Windows.Forms.ToolBarButton
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FractalPropertiesEditor))
    Me.tvw = New System.Windows.Forms.TreeView()
    Me.ilsTreeview = New System.Windows.Forms.ImageList(Me.components)
    Me.splitter = New System.Windows.Forms.Splitter()
    Me.tbToolbar = New System.Windows.Forms.ToolBar()
    Me.tbSave = New System.Windows.Forms.ToolBarButton()
    Me.tbSep1 = New System.Windows.Forms.ToolBarButton()
    Me.tbCodeView = New System.Windows.Forms.ToolBarButton()
    Me.tbRefreshPropertyPages = New System.Windows.Forms.ToolBarButton()
    Me.tbSep2 = New System.Windows.Forms.ToolBarButton()
    Me.tbPreviewFractal = New System.Windows.Forms.ToolBarButton()
    Me.tbSep3 = New System.Windows.Forms.ToolBarButton()
    Me.tbOpenDocumentation = New System.Windows.Forms.ToolBarButton()
    Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
    Me.panel = New System.Windows.Forms.Panel()
    Me.tbSep4 = New System.Windows.Forms.ToolBarButton()
    Me.tbResetProperties = New System.Windows.Forms.ToolBarButton()
    Me.SuspendLayout()
    '
    'tvw
    '
    Me.tvw.Dock = System.Windows.Forms.DockStyle.Left
    Me.tvw.HideSelection = False
    Me.tvw.HotTracking = True
    Me.tvw.ImageIndex = 1
    Me.tvw.ImageList = Me.ilsTreeview
    Me.tvw.ItemHeight = 20
    Me.tvw.Location = New System.Drawing.Point(0, 0)
    Me.tvw.Name = "tvw"
    Me.tvw.SelectedImageIndex = 0
    Me.tvw.ShowLines = False
    Me.tvw.ShowPlusMinus = False
    Me.tvw.ShowRootLines = False
    Me.tvw.Size = New System.Drawing.Size(184, 558)
    Me.tvw.TabIndex = 0
    '
    'ilsTreeview
    '
    Me.ilsTreeview.ImageStream = CType(resources.GetObject("ilsTreeview.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.ilsTreeview.TransparentColor = System.Drawing.Color.White
    Me.ilsTreeview.Images.SetKeyName(0, "")
    Me.ilsTreeview.Images.SetKeyName(1, "")
    '
    'splitter
    '
    Me.splitter.Location = New System.Drawing.Point(184, 0)
    Me.splitter.Name = "splitter"
    Me.splitter.Size = New System.Drawing.Size(4, 558)
    Me.splitter.TabIndex = 1
    Me.splitter.TabStop = False
    '
    'tbToolbar
    '
    Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
    Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbSave, Me.tbSep1, Me.tbCodeView, Me.tbRefreshPropertyPages, Me.tbSep2, Me.tbPreviewFractal, Me.tbSep3, Me.tbResetProperties, Me.tbSep4, Me.tbOpenDocumentation})
    Me.tbToolbar.Divider = False
    Me.tbToolbar.DropDownArrows = True
    Me.tbToolbar.ImageList = Me.ilsToolbar
    Me.tbToolbar.Location = New System.Drawing.Point(188, 0)
    Me.tbToolbar.Name = "tbToolbar"
    Me.tbToolbar.ShowToolTips = True
    Me.tbToolbar.Size = New System.Drawing.Size(600, 26)
    Me.tbToolbar.TabIndex = 2
    '
    'tbSave
    '
    Me.tbSave.ImageIndex = 0
    Me.tbSave.Name = "tbSave"
    Me.tbSave.ToolTipText = "Save Program"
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
    'tbRefreshPropertyPages
    '
    Me.tbRefreshPropertyPages.ImageIndex = 2
    Me.tbRefreshPropertyPages.Name = "tbRefreshPropertyPages"
    Me.tbRefreshPropertyPages.ToolTipText = "Refresh Properties Pages"
    '
    'tbSep2
    '
    Me.tbSep2.Name = "tbSep2"
    Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
    '
    'tbPreviewFractal
    '
    Me.tbPreviewFractal.ImageIndex = 3
    Me.tbPreviewFractal.Name = "tbPreviewFractal"
    Me.tbPreviewFractal.ToolTipText = "Preview Fractal"
    '
    'tbSep3
    '
    Me.tbSep3.Name = "tbSep3"
    Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
    '
    'tbOpenDocumentation
    '
    Me.tbOpenDocumentation.ImageIndex = 5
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
    '
    'panel
    '
    Me.panel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.panel.Location = New System.Drawing.Point(188, 26)
    Me.panel.Margin = New System.Windows.Forms.Padding(0)
    Me.panel.Name = "panel"
    Me.panel.Size = New System.Drawing.Size(600, 532)
    Me.panel.TabIndex = 1
    '
    'tbSep4
    '
    Me.tbSep4.Name = "tbSep4"
    Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
    '
    'tbResetProperties
    '
    Me.tbResetProperties.ImageIndex = 4
    Me.tbResetProperties.Name = "tbResetProperties"
    Me.tbResetProperties.ToolTipText = "Reset Properties"
    '
    'FractalPropertiesEditor
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(788, 558)
    Me.Controls.Add(Me.panel)
    Me.Controls.Add(Me.tbToolbar)
    Me.Controls.Add(Me.splitter)
    Me.Controls.Add(Me.tvw)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FractalPropertiesEditor"
    Me.Text = "Fractal Properties"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
