<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShutdownPrompt
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.lblSecondsDesc = New System.Windows.Forms.Label
        Me.lblSecondsCaption = New System.Windows.Forms.Label
        Me.lblSeconds = New System.Windows.Forms.Label
        Me.ShutdownTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(472, 88)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(368, 88)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 24)
        Me.cmdOk.TabIndex = 4
        Me.cmdOk.Text = "Ok"
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(8, 8)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(560, 40)
        Me.TextBox1.TabIndex = 73
        Me.TextBox1.Text = "Shut down computer. Click Ok to continue or click Cancel to abort the shutdown pr" & _
            "ocedure."
        '
        'lblSecondsDesc
        '
        Me.lblSecondsDesc.AutoEllipsis = True
        Me.lblSecondsDesc.Location = New System.Drawing.Point(248, 56)
        Me.lblSecondsDesc.Name = "lblSecondsDesc"
        Me.lblSecondsDesc.Size = New System.Drawing.Size(120, 21)
        Me.lblSecondsDesc.TabIndex = 70
        Me.lblSecondsDesc.Text = "seconds"
        Me.lblSecondsDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSecondsCaption
        '
        Me.lblSecondsCaption.AutoEllipsis = True
        Me.lblSecondsCaption.Location = New System.Drawing.Point(0, 56)
        Me.lblSecondsCaption.Name = "lblSecondsCaption"
        Me.lblSecondsCaption.Size = New System.Drawing.Size(208, 21)
        Me.lblSecondsCaption.TabIndex = 67
        Me.lblSecondsCaption.Text = "Shut down the computer in:"
        Me.lblSecondsCaption.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSeconds
        '
        Me.lblSeconds.AutoEllipsis = True
        Me.lblSeconds.Location = New System.Drawing.Point(208, 56)
        Me.lblSeconds.Name = "lblSeconds"
        Me.lblSeconds.Size = New System.Drawing.Size(40, 21)
        Me.lblSeconds.TabIndex = 74
        Me.lblSeconds.Text = "30"
        Me.lblSeconds.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ShutdownTimer
        '
        Me.ShutdownTimer.Interval = 1000
        '
        'ShutdownPrompt
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(575, 120)
        Me.Controls.Add(Me.lblSeconds)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.lblSecondsDesc)
        Me.Controls.Add(Me.lblSecondsCaption)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ShutdownPrompt"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Shut Down Computer"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lblSecondsDesc As System.Windows.Forms.Label
    Friend WithEvents lblSecondsCaption As System.Windows.Forms.Label
    Friend WithEvents lblSeconds As System.Windows.Forms.Label
    Friend WithEvents ShutdownTimer As System.Windows.Forms.Timer
End Class
