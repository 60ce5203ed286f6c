<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenerateImageSet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GenerateImageSet))
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.lblImageFormat = New System.Windows.Forms.Label
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.txtFolder = New System.Windows.Forms.TextBox
        Me.lblFolder = New System.Windows.Forms.Label
        Me.cboImageFormat = New System.Windows.Forms.ComboBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkShutdown = New System.Windows.Forms.CheckBox
        Me.lblSizeDesc = New System.Windows.Forms.Label
        Me.txtSize = New MiveNex.Utilities.NumericTextBox
        Me.lblSize = New System.Windows.Forms.Label
        Me.cboConstraint = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.chkOverrideOversampling = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblOversampling = New System.Windows.Forms.Label
        Me.cboOversampling = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(536, 364)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(96, 24)
        Me.cmdHelp.TabIndex = 6
        Me.cmdHelp.Text = "Help"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(432, 364)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(328, 364)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 24)
        Me.cmdOk.TabIndex = 4
        Me.cmdOk.Text = "Ok"
        '
        'lblImageFormat
        '
        Me.lblImageFormat.AutoEllipsis = True
        Me.lblImageFormat.Location = New System.Drawing.Point(8, 168)
        Me.lblImageFormat.Name = "lblImageFormat"
        Me.lblImageFormat.Size = New System.Drawing.Size(152, 21)
        Me.lblImageFormat.TabIndex = 70
        Me.lblImageFormat.Text = "Image Format:"
        Me.lblImageFormat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowse.Location = New System.Drawing.Point(592, 136)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(40, 24)
        Me.cmdBrowse.TabIndex = 69
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtFolder
        '
        Me.txtFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFolder.Location = New System.Drawing.Point(168, 138)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.ReadOnly = True
        Me.txtFolder.Size = New System.Drawing.Size(424, 21)
        Me.txtFolder.TabIndex = 68
        '
        'lblFolder
        '
        Me.lblFolder.AutoEllipsis = True
        Me.lblFolder.Location = New System.Drawing.Point(8, 136)
        Me.lblFolder.Name = "lblFolder"
        Me.lblFolder.Size = New System.Drawing.Size(152, 21)
        Me.lblFolder.TabIndex = 67
        Me.lblFolder.Text = "Folder:"
        Me.lblFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboImageFormat
        '
        Me.cboImageFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboImageFormat.Location = New System.Drawing.Point(168, 168)
        Me.cboImageFormat.Name = "cboImageFormat"
        Me.cboImageFormat.Size = New System.Drawing.Size(272, 21)
        Me.cboImageFormat.TabIndex = 72
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(8, 8)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(624, 120)
        Me.TextBox1.TabIndex = 73
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 328)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Shut Down Computer:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkShutdown
        '
        Me.chkShutdown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShutdown.AutoEllipsis = True
        Me.chkShutdown.Location = New System.Drawing.Point(168, 328)
        Me.chkShutdown.Name = "chkShutdown"
        Me.chkShutdown.Size = New System.Drawing.Size(464, 21)
        Me.chkShutdown.TabIndex = 75
        Me.chkShutdown.Text = "Shut down the computer when this command completes"
        '
        'lblSizeDesc
        '
        Me.lblSizeDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSizeDesc.AutoEllipsis = True
        Me.lblSizeDesc.Location = New System.Drawing.Point(256, 232)
        Me.lblSizeDesc.Name = "lblSizeDesc"
        Me.lblSizeDesc.Size = New System.Drawing.Size(376, 21)
        Me.lblSizeDesc.TabIndex = 80
        Me.lblSizeDesc.Text = "Size of smallest/largest dimension of image in pixels"
        Me.lblSizeDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSize
        '
        Me.txtSize.DefaultValue = 600.0!
        Me.txtSize.IntegerValue = True
        Me.txtSize.Location = New System.Drawing.Point(168, 232)
        Me.txtSize.MaxValue = 8000.0!
        Me.txtSize.MinValue = 8.0!
        Me.txtSize.Name = "txtSize"
        Me.txtSize.Size = New System.Drawing.Size(80, 21)
        Me.txtSize.TabIndex = 78
        Me.txtSize.Text = "600"
        Me.txtSize.Value = 600.0!
        '
        'lblSize
        '
        Me.lblSize.AutoEllipsis = True
        Me.lblSize.Location = New System.Drawing.Point(8, 232)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(152, 21)
        Me.lblSize.TabIndex = 79
        Me.lblSize.Text = "Size:"
        Me.lblSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboConstraint
        '
        Me.cboConstraint.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboConstraint.Location = New System.Drawing.Point(168, 200)
        Me.cboConstraint.Name = "cboConstraint"
        Me.cboConstraint.Size = New System.Drawing.Size(272, 21)
        Me.cboConstraint.TabIndex = 82
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 200)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 81
        Me.Label5.Text = "Image Size:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkOverrideOversampling
        '
        Me.chkOverrideOversampling.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkOverrideOversampling.AutoEllipsis = True
        Me.chkOverrideOversampling.Location = New System.Drawing.Point(168, 264)
        Me.chkOverrideOversampling.Name = "chkOverrideOversampling"
        Me.chkOverrideOversampling.Size = New System.Drawing.Size(464, 21)
        Me.chkOverrideOversampling.TabIndex = 84
        Me.chkOverrideOversampling.Text = "Override image generation oversampling as specified below"
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 264)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 83
        Me.Label2.Text = "Override Oversampling:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOversampling
        '
        Me.lblOversampling.AutoEllipsis = True
        Me.lblOversampling.Location = New System.Drawing.Point(8, 296)
        Me.lblOversampling.Name = "lblOversampling"
        Me.lblOversampling.Size = New System.Drawing.Size(152, 21)
        Me.lblOversampling.TabIndex = 86
        Me.lblOversampling.Text = "Oversampling:"
        Me.lblOversampling.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOversampling
        '
        Me.cboOversampling.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOversampling.Location = New System.Drawing.Point(168, 296)
        Me.cboOversampling.Name = "cboOversampling"
        Me.cboOversampling.Size = New System.Drawing.Size(272, 21)
        Me.cboOversampling.TabIndex = 85
        '
        'GenerateImageSet
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(643, 400)
        Me.Controls.Add(Me.lblOversampling)
        Me.Controls.Add(Me.cboOversampling)
        Me.Controls.Add(Me.chkOverrideOversampling)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cboConstraint)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblSizeDesc)
        Me.Controls.Add(Me.txtSize)
        Me.Controls.Add(Me.lblSize)
        Me.Controls.Add(Me.chkShutdown)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.cboImageFormat)
        Me.Controls.Add(Me.lblImageFormat)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtFolder)
        Me.Controls.Add(Me.lblFolder)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(800, 436)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(659, 436)
        Me.Name = "GenerateImageSet"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Generate Image Set"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lblImageFormat As System.Windows.Forms.Label
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblFolder As System.Windows.Forms.Label
    Friend WithEvents cboImageFormat As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkShutdown As System.Windows.Forms.CheckBox
    Friend WithEvents lblSizeDesc As System.Windows.Forms.Label
    Friend WithEvents txtSize As Utilities.NumericTextBox
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents cboConstraint As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkOverrideOversampling As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblOversampling As System.Windows.Forms.Label
    Friend WithEvents cboOversampling As System.Windows.Forms.ComboBox
End Class
