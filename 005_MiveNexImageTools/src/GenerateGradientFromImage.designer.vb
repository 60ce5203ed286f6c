<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenerateGradientFromImage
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
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.txtImage = New System.Windows.Forms.TextBox
        Me.lblImage = New System.Windows.Forms.Label
        Me.lblCountDesc = New System.Windows.Forms.Label
        Me.txtCount = New MiveNex.Utilities.NumericTextBox
        Me.lblCount = New System.Windows.Forms.Label
        Me.chkUniformSpacing = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblMinimumDistanceDesc = New System.Windows.Forms.Label
        Me.txtMinimumDistance = New MiveNex.Utilities.NumericTextBox
        Me.lblMinimumDistance = New System.Windows.Forms.Label
        Me.lblMaximumDistanceDesc = New System.Windows.Forms.Label
        Me.txtMaximumDistance = New MiveNex.Utilities.NumericTextBox
        Me.lblMaximumDistance = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtAmplitude = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtXFrequency = New MiveNex.Utilities.NumericTextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtYFrequency = New MiveNex.Utilities.NumericTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtPhaseShift = New MiveNex.Utilities.NumericTextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.picGradient = New MiveNex.ImageTools.PictureBoxEx
        Me.cmdApply = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        CType(Me.picGradient, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(536, 376)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(96, 24)
        Me.cmdHelp.TabIndex = 6
        Me.cmdHelp.Text = "Help"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(328, 376)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(224, 376)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 24)
        Me.cmdOk.TabIndex = 4
        Me.cmdOk.Text = "Ok"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowse.Location = New System.Drawing.Point(592, 14)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(40, 24)
        Me.cmdBrowse.TabIndex = 69
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtImage
        '
        Me.txtImage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImage.Location = New System.Drawing.Point(168, 16)
        Me.txtImage.Name = "txtImage"
        Me.txtImage.ReadOnly = True
        Me.txtImage.Size = New System.Drawing.Size(424, 21)
        Me.txtImage.TabIndex = 68
        '
        'lblImage
        '
        Me.lblImage.AutoEllipsis = True
        Me.lblImage.Location = New System.Drawing.Point(8, 14)
        Me.lblImage.Name = "lblImage"
        Me.lblImage.Size = New System.Drawing.Size(152, 21)
        Me.lblImage.TabIndex = 67
        Me.lblImage.Text = "Image:"
        Me.lblImage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCountDesc
        '
        Me.lblCountDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCountDesc.AutoEllipsis = True
        Me.lblCountDesc.Location = New System.Drawing.Point(256, 80)
        Me.lblCountDesc.Name = "lblCountDesc"
        Me.lblCountDesc.Size = New System.Drawing.Size(376, 21)
        Me.lblCountDesc.TabIndex = 80
        Me.lblCountDesc.Text = "Number of gradient control points (2 - 200)"
        Me.lblCountDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCount
        '
        Me.txtCount.DefaultValue = 50
        Me.txtCount.IntegerValue = True
        Me.txtCount.Location = New System.Drawing.Point(168, 80)
        Me.txtCount.MaxValue = 200
        Me.txtCount.MinValue = 2
        Me.txtCount.Name = "txtCount"
        Me.txtCount.Size = New System.Drawing.Size(80, 21)
        Me.txtCount.TabIndex = 78
        Me.txtCount.Text = "50"
        Me.txtCount.Value = 50
        '
        'lblCount
        '
        Me.lblCount.AutoEllipsis = True
        Me.lblCount.Location = New System.Drawing.Point(8, 80)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(152, 21)
        Me.lblCount.TabIndex = 79
        Me.lblCount.Text = "Count:"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkUniformSpacing
        '
        Me.chkUniformSpacing.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkUniformSpacing.AutoEllipsis = True
        Me.chkUniformSpacing.Location = New System.Drawing.Point(168, 48)
        Me.chkUniformSpacing.Name = "chkUniformSpacing"
        Me.chkUniformSpacing.Size = New System.Drawing.Size(464, 21)
        Me.chkUniformSpacing.TabIndex = 84
        Me.chkUniformSpacing.Text = "Create gradient control points with uniform spacing"
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 83
        Me.Label2.Text = "Uniform Spacing:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMinimumDistanceDesc
        '
        Me.lblMinimumDistanceDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMinimumDistanceDesc.AutoEllipsis = True
        Me.lblMinimumDistanceDesc.Location = New System.Drawing.Point(256, 112)
        Me.lblMinimumDistanceDesc.Name = "lblMinimumDistanceDesc"
        Me.lblMinimumDistanceDesc.Size = New System.Drawing.Size(376, 21)
        Me.lblMinimumDistanceDesc.TabIndex = 89
        Me.lblMinimumDistanceDesc.Text = "Minimum distance between gradient control points (2 - 100)"
        Me.lblMinimumDistanceDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMinimumDistance
        '
        Me.txtMinimumDistance.DefaultValue = 4
        Me.txtMinimumDistance.IntegerValue = True
        Me.txtMinimumDistance.Location = New System.Drawing.Point(168, 112)
        Me.txtMinimumDistance.MaxValue = 100
        Me.txtMinimumDistance.MinValue = 2
        Me.txtMinimumDistance.Name = "txtMinimumDistance"
        Me.txtMinimumDistance.Size = New System.Drawing.Size(80, 21)
        Me.txtMinimumDistance.TabIndex = 87
        Me.txtMinimumDistance.Text = "4"
        Me.txtMinimumDistance.Value = 4
        '
        'lblMinimumDistance
        '
        Me.lblMinimumDistance.AutoEllipsis = True
        Me.lblMinimumDistance.Location = New System.Drawing.Point(8, 112)
        Me.lblMinimumDistance.Name = "lblMinimumDistance"
        Me.lblMinimumDistance.Size = New System.Drawing.Size(152, 21)
        Me.lblMinimumDistance.TabIndex = 88
        Me.lblMinimumDistance.Text = "Minimum Distance:"
        Me.lblMinimumDistance.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMaximumDistanceDesc
        '
        Me.lblMaximumDistanceDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMaximumDistanceDesc.AutoEllipsis = True
        Me.lblMaximumDistanceDesc.Location = New System.Drawing.Point(256, 144)
        Me.lblMaximumDistanceDesc.Name = "lblMaximumDistanceDesc"
        Me.lblMaximumDistanceDesc.Size = New System.Drawing.Size(376, 21)
        Me.lblMaximumDistanceDesc.TabIndex = 92
        Me.lblMaximumDistanceDesc.Text = "Maximum distance between gradient control points (2 - 100)"
        Me.lblMaximumDistanceDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaximumDistance
        '
        Me.txtMaximumDistance.DefaultValue = 16
        Me.txtMaximumDistance.IntegerValue = True
        Me.txtMaximumDistance.Location = New System.Drawing.Point(168, 144)
        Me.txtMaximumDistance.MaxValue = 100
        Me.txtMaximumDistance.MinValue = 2
        Me.txtMaximumDistance.Name = "txtMaximumDistance"
        Me.txtMaximumDistance.Size = New System.Drawing.Size(80, 21)
        Me.txtMaximumDistance.TabIndex = 90
        Me.txtMaximumDistance.Text = "16"
        Me.txtMaximumDistance.Value = 16
        '
        'lblMaximumDistance
        '
        Me.lblMaximumDistance.AutoEllipsis = True
        Me.lblMaximumDistance.Location = New System.Drawing.Point(8, 144)
        Me.lblMaximumDistance.Name = "lblMaximumDistance"
        Me.lblMaximumDistance.Size = New System.Drawing.Size(152, 21)
        Me.lblMaximumDistance.TabIndex = 91
        Me.lblMaximumDistance.Text = "Maximum Distance:"
        Me.lblMaximumDistance.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 176)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(376, 21)
        Me.Label1.TabIndex = 95
        Me.Label1.Text = "Amplitude of curve used to sample image (0 - 1)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAmplitude
        '
        Me.txtAmplitude.AllowMinValue = False
        Me.txtAmplitude.DefaultValue = 0.8!
        Me.txtAmplitude.Location = New System.Drawing.Point(168, 176)
        Me.txtAmplitude.MaxValue = 1
        Me.txtAmplitude.MinValue = 0
        Me.txtAmplitude.Name = "txtAmplitude"
        Me.txtAmplitude.Size = New System.Drawing.Size(80, 21)
        Me.txtAmplitude.TabIndex = 93
        Me.txtAmplitude.Text = "0.8"
        Me.txtAmplitude.Value = 0.8!
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 176)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 94
        Me.Label3.Text = "Amplitude:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(256, 208)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(376, 21)
        Me.Label4.TabIndex = 98
        Me.Label4.Text = "Frequency in X of curve used to sample image (1 - 8)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtXFrequency
        '
        Me.txtXFrequency.DefaultValue = 1
        Me.txtXFrequency.IntegerValue = True
        Me.txtXFrequency.Location = New System.Drawing.Point(168, 208)
        Me.txtXFrequency.MaxValue = 8
        Me.txtXFrequency.MinValue = 1
        Me.txtXFrequency.Name = "txtXFrequency"
        Me.txtXFrequency.Size = New System.Drawing.Size(80, 21)
        Me.txtXFrequency.TabIndex = 96
        Me.txtXFrequency.Text = "1"
        Me.txtXFrequency.Value = 1
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 208)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 97
        Me.Label5.Text = "X Frequency:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(256, 240)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(376, 21)
        Me.Label6.TabIndex = 101
        Me.Label6.Text = "Frequency in Y of curve used to sample image (1 - 8)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtYFrequency
        '
        Me.txtYFrequency.DefaultValue = 1
        Me.txtYFrequency.IntegerValue = True
        Me.txtYFrequency.Location = New System.Drawing.Point(168, 240)
        Me.txtYFrequency.MaxValue = 8
        Me.txtYFrequency.MinValue = 1
        Me.txtYFrequency.Name = "txtYFrequency"
        Me.txtYFrequency.Size = New System.Drawing.Size(80, 21)
        Me.txtYFrequency.TabIndex = 99
        Me.txtYFrequency.Text = "1"
        Me.txtYFrequency.Value = 1
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 240)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 100
        Me.Label7.Text = "Y Frequency:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(256, 272)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(376, 21)
        Me.Label8.TabIndex = 104
        Me.Label8.Text = "Phase shift (in degrees) of curve used to sample image"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPhaseShift
        '
        Me.txtPhaseShift.DefaultValue = 90
        Me.txtPhaseShift.IntegerValue = True
        Me.txtPhaseShift.Location = New System.Drawing.Point(168, 272)
        Me.txtPhaseShift.MaxValue = 360
        Me.txtPhaseShift.MinValue = -360
        Me.txtPhaseShift.Name = "txtPhaseShift"
        Me.txtPhaseShift.Size = New System.Drawing.Size(80, 21)
        Me.txtPhaseShift.TabIndex = 102
        Me.txtPhaseShift.Text = "90"
        Me.txtPhaseShift.Value = 90
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 272)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 103
        Me.Label9.Text = "Phase Shift:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picGradient
        '
        Me.picGradient.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picGradient.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picGradient.Location = New System.Drawing.Point(168, 304)
        Me.picGradient.Name = "picGradient"
        Me.picGradient.Size = New System.Drawing.Size(464, 56)
        Me.picGradient.TabIndex = 105
        Me.picGradient.TabStop = False
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Location = New System.Drawing.Point(432, 376)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(96, 24)
        Me.cmdApply.TabIndex = 106
        Me.cmdApply.Text = "Apply"
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 304)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 107
        Me.Label10.Text = "Gradient Preview:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GenerateGradientFromImage
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(643, 409)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.picGradient)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtPhaseShift)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtYFrequency)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtXFrequency)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtAmplitude)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblMaximumDistanceDesc)
        Me.Controls.Add(Me.txtMaximumDistance)
        Me.Controls.Add(Me.lblMaximumDistance)
        Me.Controls.Add(Me.lblMinimumDistanceDesc)
        Me.Controls.Add(Me.txtMinimumDistance)
        Me.Controls.Add(Me.lblMinimumDistance)
        Me.Controls.Add(Me.chkUniformSpacing)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblCountDesc)
        Me.Controls.Add(Me.txtCount)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtImage)
        Me.Controls.Add(Me.lblImage)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(800, 445)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(659, 445)
        Me.Name = "GenerateGradientFromImage"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Generate Gradient From Image"
        CType(Me.picGradient, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtImage As System.Windows.Forms.TextBox
    Friend WithEvents lblImage As System.Windows.Forms.Label
    Friend WithEvents lblCountDesc As System.Windows.Forms.Label
    Friend WithEvents txtCount As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents chkUniformSpacing As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblMinimumDistanceDesc As System.Windows.Forms.Label
    Friend WithEvents txtMinimumDistance As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblMinimumDistance As System.Windows.Forms.Label
    Friend WithEvents lblMaximumDistanceDesc As System.Windows.Forms.Label
    Friend WithEvents txtMaximumDistance As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblMaximumDistance As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtAmplitude As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtXFrequency As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtYFrequency As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtPhaseShift As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents picGradient As MiveNex.ImageTools.PictureBoxEx
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
End Class
