Imports MiveNex.ImageTools
Imports MiveNex.Utilities

Partial Public Class FractalPreview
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

  Friend WithEvents statusBar As StatusBarEx
  Friend WithEvents statusPanel As System.Windows.Forms.StatusBarPanel
  Friend WithEvents progressPanel As System.Windows.Forms.StatusBarPanel
  Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
  Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
  Friend WithEvents tbZoomIn As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbZoomOut As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbReset As System.Windows.Forms.ToolBarButton
  Friend WithEvents tmrOpen As System.Windows.Forms.Timer
  Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbGrow As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbShrink As System.Windows.Forms.ToolBarButton
  Friend WithEvents picFractal As PictureBoxEx
  Friend WithEvents tbStop As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbOpenDocumentation As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbSave As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
  Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FractalPreview))
    Me.statusBar = New StatusBarEx()
    Me.statusPanel = New System.Windows.Forms.StatusBarPanel()
    Me.progressPanel = New System.Windows.Forms.StatusBarPanel()
    Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
    Me.tbToolbar = New System.Windows.Forms.ToolBar()
    Me.tbSave = New System.Windows.Forms.ToolBarButton()
    Me.tbSep1 = New System.Windows.Forms.ToolBarButton()
    Me.tbZoomIn = New System.Windows.Forms.ToolBarButton()
    Me.tbZoomOut = New System.Windows.Forms.ToolBarButton()
    Me.tbReset = New System.Windows.Forms.ToolBarButton()
    Me.tbSep2 = New System.Windows.Forms.ToolBarButton()
    Me.tbGrow = New System.Windows.Forms.ToolBarButton()
    Me.tbShrink = New System.Windows.Forms.ToolBarButton()
    Me.tbSep3 = New System.Windows.Forms.ToolBarButton()
    Me.tbStop = New System.Windows.Forms.ToolBarButton()
    Me.tbSep4 = New System.Windows.Forms.ToolBarButton()
    Me.tbOpenDocumentation = New System.Windows.Forms.ToolBarButton()
    Me.tmrOpen = New System.Windows.Forms.Timer(Me.components)
    Me.picFractal = New PictureBoxEx()
    CType(Me.statusPanel, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.progressPanel, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.picFractal, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'statusBar
    '
    Me.statusBar.Location = New System.Drawing.Point(0, 286)
    Me.statusBar.Name = "statusBar"
    Me.statusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.statusPanel, Me.progressPanel})
    Me.statusBar.ProgressBarPanelIndex = 1
    Me.statusBar.ShowPanels = True
    Me.statusBar.Size = New System.Drawing.Size(264, 24)
    Me.statusBar.TabIndex = 1
    '
    'statusPanel
    '
    Me.statusPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
    Me.statusPanel.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
    Me.statusPanel.Name = "statusPanel"
    Me.statusPanel.Width = 147
    '
    'progressPanel
    '
    Me.progressPanel.Alignment = System.Windows.Forms.HorizontalAlignment.Right
    Me.progressPanel.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
    Me.progressPanel.Name = "progressPanel"
    Me.progressPanel.Style = System.Windows.Forms.StatusBarPanelStyle.OwnerDraw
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
    '
    'tbToolbar
    '
    Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
    Me.tbToolbar.AutoSize = False
    Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbSave, Me.tbSep1, Me.tbZoomIn, Me.tbZoomOut, Me.tbReset, Me.tbSep2, Me.tbGrow, Me.tbShrink, Me.tbSep3, Me.tbStop, Me.tbSep4, Me.tbOpenDocumentation})
    Me.tbToolbar.DropDownArrows = True
    Me.tbToolbar.ImageList = Me.ilsToolbar
    Me.tbToolbar.Location = New System.Drawing.Point(0, 0)
    Me.tbToolbar.Name = "tbToolbar"
    Me.tbToolbar.ShowToolTips = True
    Me.tbToolbar.Size = New System.Drawing.Size(264, 25)
    Me.tbToolbar.TabIndex = 0
    '
    'tbSave
    '
    Me.tbSave.ImageIndex = 0
    Me.tbSave.Name = "tbSave"
    Me.tbSave.ToolTipText = "Save"
    '
    'tbSep1
    '
    Me.tbSep1.Name = "tbSep1"
    Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
    '
    'tbZoomIn
    '
    Me.tbZoomIn.ImageIndex = 1
    Me.tbZoomIn.Name = "tbZoomIn"
    Me.tbZoomIn.ToolTipText = "Zoom In"
    '
    'tbZoomOut
    '
    Me.tbZoomOut.ImageIndex = 2
    Me.tbZoomOut.Name = "tbZoomOut"
    Me.tbZoomOut.ToolTipText = "Zoom Out"
    '
    'tbReset
    '
    Me.tbReset.ImageIndex = 3
    Me.tbReset.Name = "tbReset"
    Me.tbReset.ToolTipText = "Reset"
    '
    'tbSep2
    '
    Me.tbSep2.Name = "tbSep2"
    Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
    '
    'tbGrow
    '
    Me.tbGrow.ImageIndex = 4
    Me.tbGrow.Name = "tbGrow"
    Me.tbGrow.ToolTipText = "Increase Window Size"
    '
    'tbShrink
    '
    Me.tbShrink.ImageIndex = 5
    Me.tbShrink.Name = "tbShrink"
    Me.tbShrink.ToolTipText = "Decrease Window Size"
    '
    'tbSep3
    '
    Me.tbSep3.Name = "tbSep3"
    Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
    '
    'tbStop
    '
    Me.tbStop.ImageIndex = 6
    Me.tbStop.Name = "tbStop"
    Me.tbStop.ToolTipText = "Stop"
    '
    'tbSep4
    '
    Me.tbSep4.Name = "tbSep4"
    Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
    '
    'tbOpenDocumentation
    '
    Me.tbOpenDocumentation.ImageIndex = 7
    Me.tbOpenDocumentation.Name = "tbOpenDocumentation"
    Me.tbOpenDocumentation.ToolTipText = "Open Documentation"
    '
    'tmrOpen
    '
    Me.tmrOpen.Interval = 1
    '
    'picFractal
    '
    Me.picFractal.BackColor = System.Drawing.Color.Silver
    Me.picFractal.BackgroundImage = CType(resources.GetObject("picFractal.BackgroundImage"), System.Drawing.Image)
    Me.picFractal.Location = New System.Drawing.Point(0, 24)
    Me.picFractal.Name = "picFractal"
    Me.picFractal.Size = New System.Drawing.Size(224, 208)
    Me.picFractal.TabIndex = 8
    Me.picFractal.TabStop = False
    '
    'FractalPreview
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(264, 310)
    Me.Controls.Add(Me.picFractal)
    Me.Controls.Add(Me.tbToolbar)
    Me.Controls.Add(Me.statusBar)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FractalPreview"
    Me.Text = "Fractal Preview"
    CType(Me.statusPanel, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.progressPanel, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.picFractal, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub

End Class
