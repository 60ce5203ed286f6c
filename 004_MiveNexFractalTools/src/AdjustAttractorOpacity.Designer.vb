Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Class AdjustAttractorOpacity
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents panel As System.Windows.Forms.Panel
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents gbox As System.Windows.Forms.GroupBox
    Friend WithEvents txtCount As NumericTextBox
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents lblCountDetails As System.Windows.Forms.Label
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.panel = New System.Windows.Forms.Panel
        Me.gbox = New System.Windows.Forms.GroupBox
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtCount = New MiveNex.Utilities.NumericTextBox
        Me.lblCount = New System.Windows.Forms.Label
        Me.lblCountDetails = New System.Windows.Forms.Label
        Me.panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(230, 392)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(126, 392)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 24)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "Ok"
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(334, 392)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(96, 24)
        Me.cmdHelp.TabIndex = 4
        Me.cmdHelp.Text = "Help"
        '
        'panel
        '
        Me.panel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panel.AutoScroll = True
        Me.panel.Controls.Add(Me.gbox)
        Me.panel.Location = New System.Drawing.Point(0, 48)
        Me.panel.Name = "panel"
        Me.panel.Size = New System.Drawing.Size(440, 336)
        Me.panel.TabIndex = 1
        '
        'gbox
        '
        Me.gbox.Location = New System.Drawing.Point(8, 8)
        Me.gbox.Name = "gbox"
        Me.gbox.Size = New System.Drawing.Size(408, 320)
        Me.gbox.TabIndex = 0
        Me.gbox.TabStop = False
        Me.gbox.Text = "Attractor Opacity Adjustment"
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 16000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'txtCount
        '
        Me.txtCount.DefaultValue = 0.0!
        Me.txtCount.IntegerValue = True
        Me.txtCount.Location = New System.Drawing.Point(104, 16)
        Me.txtCount.MaxValue = 256
        Me.txtCount.MinValue = 0
        Me.txtCount.Name = "txtCount"
        Me.txtCount.Size = New System.Drawing.Size(80, 21)
        Me.txtCount.TabIndex = 0
        Me.txtCount.Text = "0"
        Me.txtCount.Value = 0
        '
        'lblCount
        '
        Me.lblCount.AutoEllipsis = True
        Me.lblCount.Location = New System.Drawing.Point(8, 16)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(88, 21)
        Me.lblCount.TabIndex = 47
        Me.lblCount.Text = "Count:"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCountDetails
        '
        Me.lblCountDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCountDetails.AutoEllipsis = True
        Me.lblCountDetails.Location = New System.Drawing.Point(192, 16)
        Me.lblCountDetails.Name = "lblCountDetails"
        Me.lblCountDetails.Size = New System.Drawing.Size(240, 21)
        Me.lblCountDetails.TabIndex = 48
        Me.lblCountDetails.Text = "Number of attractors (0-256)"
        Me.lblCountDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AdjustAttractorOpacity
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(440, 424)
        Me.Controls.Add(Me.txtCount)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.lblCountDetails)
        Me.Controls.Add(Me.panel)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(456, 1000)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(456, 200)
        Me.Name = "AdjustAttractorOpacity"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Adjust Attractor Opacity"
        Me.panel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
