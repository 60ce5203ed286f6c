<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegisterProduct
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegisterProduct))
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.txtRegisteredUser = New System.Windows.Forms.TextBox
        Me.lblRegisteredUser = New System.Windows.Forms.Label
        Me.txtRegistrationID = New System.Windows.Forms.TextBox
        Me.lblRegistrationID = New System.Windows.Forms.Label
        Me.txtLicenseKey = New System.Windows.Forms.TextBox
        Me.lblLicenseKey = New System.Windows.Forms.Label
        Me.txtRegisteredUserEmail = New System.Windows.Forms.TextBox
        Me.lblRegisteredUserEmail = New System.Windows.Forms.Label
        Me.cmdLoad = New System.Windows.Forms.Button
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(424, 136)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(320, 136)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 24)
        Me.cmdOk.TabIndex = 5
        Me.cmdOk.Text = "Ok"
        '
        'txtRegisteredUser
        '
        Me.txtRegisteredUser.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRegisteredUser.Location = New System.Drawing.Point(168, 8)
        Me.txtRegisteredUser.Name = "txtRegisteredUser"
        Me.txtRegisteredUser.Size = New System.Drawing.Size(456, 19)
        Me.txtRegisteredUser.TabIndex = 0
        '
        'lblRegisteredUser
        '
        Me.lblRegisteredUser.AutoEllipsis = True
        Me.lblRegisteredUser.Location = New System.Drawing.Point(8, 8)
        Me.lblRegisteredUser.Name = "lblRegisteredUser"
        Me.lblRegisteredUser.Size = New System.Drawing.Size(152, 21)
        Me.lblRegisteredUser.TabIndex = 63
        Me.lblRegisteredUser.Text = "Registered User:"
        Me.lblRegisteredUser.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRegistrationID
        '
        Me.txtRegistrationID.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRegistrationID.Location = New System.Drawing.Point(168, 72)
        Me.txtRegistrationID.Name = "txtRegistrationID"
        Me.txtRegistrationID.Size = New System.Drawing.Size(456, 19)
        Me.txtRegistrationID.TabIndex = 2
        Me.txtRegistrationID.Text = "00000000-00000000-00000000-00000000"
        '
        'lblRegistrationID
        '
        Me.lblRegistrationID.AutoEllipsis = True
        Me.lblRegistrationID.Location = New System.Drawing.Point(8, 72)
        Me.lblRegistrationID.Name = "lblRegistrationID"
        Me.lblRegistrationID.Size = New System.Drawing.Size(152, 21)
        Me.lblRegistrationID.TabIndex = 65
        Me.lblRegistrationID.Text = "Registration ID:"
        Me.lblRegistrationID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLicenseKey
        '
        Me.txtLicenseKey.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLicenseKey.Location = New System.Drawing.Point(168, 104)
        Me.txtLicenseKey.Name = "txtLicenseKey"
        Me.txtLicenseKey.Size = New System.Drawing.Size(456, 19)
        Me.txtLicenseKey.TabIndex = 3
        Me.txtLicenseKey.Text = "00000000-00000000-00000000-00000000"
        '
        'lblLicenseKey
        '
        Me.lblLicenseKey.AutoEllipsis = True
        Me.lblLicenseKey.Location = New System.Drawing.Point(8, 104)
        Me.lblLicenseKey.Name = "lblLicenseKey"
        Me.lblLicenseKey.Size = New System.Drawing.Size(152, 21)
        Me.lblLicenseKey.TabIndex = 67
        Me.lblLicenseKey.Text = "License Key:"
        Me.lblLicenseKey.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRegisteredUserEmail
        '
        Me.txtRegisteredUserEmail.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRegisteredUserEmail.Location = New System.Drawing.Point(168, 40)
        Me.txtRegisteredUserEmail.Name = "txtRegisteredUserEmail"
        Me.txtRegisteredUserEmail.Size = New System.Drawing.Size(456, 19)
        Me.txtRegisteredUserEmail.TabIndex = 1
        '
        'lblRegisteredUserEmail
        '
        Me.lblRegisteredUserEmail.AutoEllipsis = True
        Me.lblRegisteredUserEmail.Location = New System.Drawing.Point(8, 40)
        Me.lblRegisteredUserEmail.Name = "lblRegisteredUserEmail"
        Me.lblRegisteredUserEmail.Size = New System.Drawing.Size(152, 21)
        Me.lblRegisteredUserEmail.TabIndex = 69
        Me.lblRegisteredUserEmail.Text = "Email Address:"
        Me.lblRegisteredUserEmail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdLoad
        '
        Me.cmdLoad.Location = New System.Drawing.Point(16, 136)
        Me.cmdLoad.Name = "cmdLoad"
        Me.cmdLoad.Size = New System.Drawing.Size(200, 24)
        Me.cmdLoad.TabIndex = 4
        Me.cmdLoad.Text = "Load From Clipboard"
        '
        'cmdHelp
        '
        Me.cmdHelp.Location = New System.Drawing.Point(528, 136)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(96, 24)
        Me.cmdHelp.TabIndex = 70
        Me.cmdHelp.Text = "Help"
        '
        'RegisterProduct
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(634, 168)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdLoad)
        Me.Controls.Add(Me.txtRegisteredUserEmail)
        Me.Controls.Add(Me.lblRegisteredUserEmail)
        Me.Controls.Add(Me.txtLicenseKey)
        Me.Controls.Add(Me.lblLicenseKey)
        Me.Controls.Add(Me.txtRegistrationID)
        Me.Controls.Add(Me.lblRegistrationID)
        Me.Controls.Add(Me.txtRegisteredUser)
        Me.Controls.Add(Me.lblRegisteredUser)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegisterProduct"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Register Product"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents txtRegisteredUser As System.Windows.Forms.TextBox
    Friend WithEvents lblRegisteredUser As System.Windows.Forms.Label
    Friend WithEvents txtRegistrationID As System.Windows.Forms.TextBox
    Friend WithEvents lblRegistrationID As System.Windows.Forms.Label
    Friend WithEvents txtLicenseKey As System.Windows.Forms.TextBox
    Friend WithEvents lblLicenseKey As System.Windows.Forms.Label
    Friend WithEvents txtRegisteredUserEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblRegisteredUserEmail As System.Windows.Forms.Label
    Friend WithEvents cmdLoad As System.Windows.Forms.Button
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
End Class
