Partial Class FractalViewport
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  Friend WithEvents cmdCancel As System.Windows.Forms.Button
  Friend WithEvents cmdOk As System.Windows.Forms.Button
  Friend WithEvents viewport As MiveNex.FractalTools.FractalViewportEditor
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.cmdOk = New System.Windows.Forms.Button()
    Me.viewport = New MiveNex.FractalTools.FractalViewportEditor()
    Me.SuspendLayout()
    '
    'cmdCancel
    '
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.Location = New System.Drawing.Point(512, 168)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
    Me.cmdCancel.TabIndex = 2
    Me.cmdCancel.Text = "Cancel"
    '
    'cmdOk
    '
    Me.cmdOk.Location = New System.Drawing.Point(408, 168)
    Me.cmdOk.Name = "cmdOk"
    Me.cmdOk.Size = New System.Drawing.Size(96, 24)
    Me.cmdOk.TabIndex = 1
    Me.cmdOk.Text = "Ok"
    '
    'viewport
    '
    Me.viewport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.viewport.Location = New System.Drawing.Point(8, 8)
    Me.viewport.Name = "viewport"
    Me.viewport.Size = New System.Drawing.Size(600, 152)
    Me.viewport.TabIndex = 0
    '
    'FractalViewport
    '
    Me.AcceptButton = Me.cmdOk
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.CancelButton = Me.cmdCancel
    Me.ClientSize = New System.Drawing.Size(618, 200)
    Me.Controls.Add(Me.viewport)
    Me.Controls.Add(Me.cmdCancel)
    Me.Controls.Add(Me.cmdOk)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "FractalViewport"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Set Image Viewport"
    Me.ResumeLayout(False)

  End Sub

End Class
