<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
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
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblLine1 As System.Windows.Forms.Label
    Friend WithEvents lblLine2 As System.Windows.Forms.Label
    Friend WithEvents lblLine3 As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblLicensedTo As System.Windows.Forms.Label
    Friend WithEvents lblUserEmail As System.Windows.Forms.Label
    Friend WithEvents lblLine4 As System.Windows.Forms.Label
    Friend WithEvents tmrLoad As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutDialog))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblLine1 = New System.Windows.Forms.Label
        Me.lblLine2 = New System.Windows.Forms.Label
        Me.lblLine3 = New System.Windows.Forms.Label
        Me.tmrLoad = New System.Windows.Forms.Timer(Me.components)
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblLicensedTo = New System.Windows.Forms.Label
        Me.lblUserEmail = New System.Windows.Forms.Label
        Me.lblLine4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdOK.ForeColor = System.Drawing.Color.Black
        Me.cmdOK.Location = New System.Drawing.Point(664, 560)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(128, 32)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "Ok"
        Me.cmdOK.UseVisualStyleBackColor = False
        Me.cmdOK.Visible = False
        '
        'lblLine1
        '
        Me.lblLine1.AutoEllipsis = True
        Me.lblLine1.BackColor = System.Drawing.Color.Transparent
        Me.lblLine1.ForeColor = System.Drawing.Color.White
        Me.lblLine1.Location = New System.Drawing.Point(456, 80)
        Me.lblLine1.Name = "lblLine1"
        Me.lblLine1.Size = New System.Drawing.Size(312, 24)
        Me.lblLine1.TabIndex = 2
        Me.lblLine1.Text = "Copyright © 2004-2010 Britetro, LLC"
        Me.lblLine1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblLine1.Visible = False
        '
        'lblLine2
        '
        Me.lblLine2.AutoEllipsis = True
        Me.lblLine2.BackColor = System.Drawing.Color.Transparent
        Me.lblLine2.ForeColor = System.Drawing.Color.White
        Me.lblLine2.Location = New System.Drawing.Point(456, 108)
        Me.lblLine2.Name = "lblLine2"
        Me.lblLine2.Size = New System.Drawing.Size(312, 24)
        Me.lblLine2.TabIndex = 3
        Me.lblLine2.Text = "All rights reserved"
        Me.lblLine2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblLine2.Visible = False
        '
        'lblLine3
        '
        Me.lblLine3.AutoEllipsis = True
        Me.lblLine3.BackColor = System.Drawing.Color.Transparent
        Me.lblLine3.ForeColor = System.Drawing.Color.White
        Me.lblLine3.Location = New System.Drawing.Point(456, 136)
        Me.lblLine3.Name = "lblLine3"
        Me.lblLine3.Size = New System.Drawing.Size(312, 24)
        Me.lblLine3.TabIndex = 4
        Me.lblLine3.Text = "Version 1.0"
        Me.lblLine3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblLine3.Visible = False
        '
        'tmrLoad
        '
        Me.tmrLoad.Interval = 1
        '
        'lblUserName
        '
        Me.lblUserName.AutoEllipsis = True
        Me.lblUserName.BackColor = System.Drawing.Color.Transparent
        Me.lblUserName.ForeColor = System.Drawing.Color.White
        Me.lblUserName.Location = New System.Drawing.Point(48, 136)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(400, 24)
        Me.lblUserName.TabIndex = 6
        Me.lblUserName.Text = "User Name"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUserName.Visible = False
        '
        'lblLicensedTo
        '
        Me.lblLicensedTo.AutoEllipsis = True
        Me.lblLicensedTo.BackColor = System.Drawing.Color.Transparent
        Me.lblLicensedTo.ForeColor = System.Drawing.Color.White
        Me.lblLicensedTo.Location = New System.Drawing.Point(24, 108)
        Me.lblLicensedTo.Name = "lblLicensedTo"
        Me.lblLicensedTo.Size = New System.Drawing.Size(400, 24)
        Me.lblLicensedTo.TabIndex = 7
        Me.lblLicensedTo.Text = "Licensed to:"
        Me.lblLicensedTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLicensedTo.Visible = False
        '
        'lblUserEmail
        '
        Me.lblUserEmail.AutoEllipsis = True
        Me.lblUserEmail.BackColor = System.Drawing.Color.Transparent
        Me.lblUserEmail.ForeColor = System.Drawing.Color.White
        Me.lblUserEmail.Location = New System.Drawing.Point(48, 166)
        Me.lblUserEmail.Name = "lblUserEmail"
        Me.lblUserEmail.Size = New System.Drawing.Size(400, 24)
        Me.lblUserEmail.TabIndex = 8
        Me.lblUserEmail.Text = "User Email"
        Me.lblUserEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUserEmail.Visible = False
        '
        'lblLine4
        '
        Me.lblLine4.AutoEllipsis = True
        Me.lblLine4.BackColor = System.Drawing.Color.Transparent
        Me.lblLine4.ForeColor = System.Drawing.Color.White
        Me.lblLine4.Location = New System.Drawing.Point(456, 166)
        Me.lblLine4.Name = "lblLine4"
        Me.lblLine4.Size = New System.Drawing.Size(312, 24)
        Me.lblLine4.TabIndex = 9
        Me.lblLine4.Text = "Documentation Version 1.0"
        Me.lblLine4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblLine4.Visible = False
        '
        'AboutDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(802, 600)
        Me.Controls.Add(Me.lblLine4)
        Me.Controls.Add(Me.lblUserEmail)
        Me.Controls.Add(Me.lblLicensedTo)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.lblLine3)
        Me.Controls.Add(Me.lblLine2)
        Me.Controls.Add(Me.lblLine1)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MiveNex"
        Me.ResumeLayout(False)

    End Sub

End Class
