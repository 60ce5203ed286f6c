Namespace MiveNex.FractalTools
Partial Class OrbitalSampleNormalizationEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents gbNormalization As System.Windows.Forms.GroupBox
    Friend WithEvents sdrPower As MiveNex.Utilities.TrackBarEx
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboTransferFunction As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkApplyHistogramEqualization As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents lblPower As System.Windows.Forms.Label
    Friend WithEvents chkMaxCutoffValue As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkMinCutoffValue As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtMinCutoffValue As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtMaxCutoffValue As MiveNex.Utilities.NumericTextBox
    Friend WithEvents chkMaxCutoffIsPercentile As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinCutoffIsPercentile As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbNormalization = New System.Windows.Forms.GroupBox
        Me.chkMaxCutoffIsPercentile = New System.Windows.Forms.CheckBox
        Me.chkMinCutoffIsPercentile = New System.Windows.Forms.CheckBox
        Me.chkMaxCutoffValue = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.chkMinCutoffValue = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtMinCutoffValue = New MiveNex.Utilities.NumericTextBox
        Me.txtMaxCutoffValue = New MiveNex.Utilities.NumericTextBox
        Me.sdrPower = New MiveNex.Utilities.TrackBarEx
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboTransferFunction = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkApplyHistogramEqualization = New System.Windows.Forms.CheckBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblPower = New System.Windows.Forms.Label
        Me.pic = New System.Windows.Forms.PictureBox
        Me.gbNormalization.SuspendLayout()
        CType(Me.sdrPower, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbNormalization
        '
        Me.gbNormalization.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbNormalization.Controls.Add(Me.chkMaxCutoffIsPercentile)
        Me.gbNormalization.Controls.Add(Me.chkMinCutoffIsPercentile)
        Me.gbNormalization.Controls.Add(Me.chkMaxCutoffValue)
        Me.gbNormalization.Controls.Add(Me.Label10)
        Me.gbNormalization.Controls.Add(Me.chkMinCutoffValue)
        Me.gbNormalization.Controls.Add(Me.Label9)
        Me.gbNormalization.Controls.Add(Me.txtMinCutoffValue)
        Me.gbNormalization.Controls.Add(Me.txtMaxCutoffValue)
        Me.gbNormalization.Controls.Add(Me.sdrPower)
        Me.gbNormalization.Controls.Add(Me.Label13)
        Me.gbNormalization.Controls.Add(Me.Label12)
        Me.gbNormalization.Controls.Add(Me.Label11)
        Me.gbNormalization.Controls.Add(Me.Label8)
        Me.gbNormalization.Controls.Add(Me.Label7)
        Me.gbNormalization.Controls.Add(Me.Label4)
        Me.gbNormalization.Controls.Add(Me.cboTransferFunction)
        Me.gbNormalization.Controls.Add(Me.Label1)
        Me.gbNormalization.Controls.Add(Me.chkApplyHistogramEqualization)
        Me.gbNormalization.Controls.Add(Me.Label14)
        Me.gbNormalization.Controls.Add(Me.lblPower)
        Me.gbNormalization.Controls.Add(Me.pic)
        Me.gbNormalization.Location = New System.Drawing.Point(0, 0)
        Me.gbNormalization.Name = "gbNormalization"
        Me.gbNormalization.Size = New System.Drawing.Size(576, 424)
        Me.gbNormalization.TabIndex = 0
        Me.gbNormalization.TabStop = False
        Me.gbNormalization.Text = "Normalization"
        '
        'chkMaxCutoffIsPercentile
        '
        Me.chkMaxCutoffIsPercentile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMaxCutoffIsPercentile.AutoEllipsis = True
        Me.chkMaxCutoffIsPercentile.Location = New System.Drawing.Point(280, 56)
        Me.chkMaxCutoffIsPercentile.Name = "chkMaxCutoffIsPercentile"
        Me.chkMaxCutoffIsPercentile.Size = New System.Drawing.Size(288, 21)
        Me.chkMaxCutoffIsPercentile.TabIndex = 5
        Me.chkMaxCutoffIsPercentile.Text = "Use percentile (0 - 100)"
        '
        'chkMinCutoffIsPercentile
        '
        Me.chkMinCutoffIsPercentile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMinCutoffIsPercentile.AutoEllipsis = True
        Me.chkMinCutoffIsPercentile.Location = New System.Drawing.Point(280, 24)
        Me.chkMinCutoffIsPercentile.Name = "chkMinCutoffIsPercentile"
        Me.chkMinCutoffIsPercentile.Size = New System.Drawing.Size(288, 21)
        Me.chkMinCutoffIsPercentile.TabIndex = 2
        Me.chkMinCutoffIsPercentile.Text = "Use percentile (0 - 100)"
        '
        'chkMaxCutoffValue
        '
        Me.chkMaxCutoffValue.Location = New System.Drawing.Point(168, 56)
        Me.chkMaxCutoffValue.Name = "chkMaxCutoffValue"
        Me.chkMaxCutoffValue.Size = New System.Drawing.Size(24, 21)
        Me.chkMaxCutoffValue.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 56)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 105
        Me.Label10.Text = "Max Cutoff Value:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkMinCutoffValue
        '
        Me.chkMinCutoffValue.Location = New System.Drawing.Point(168, 24)
        Me.chkMinCutoffValue.Name = "chkMinCutoffValue"
        Me.chkMinCutoffValue.Size = New System.Drawing.Size(24, 21)
        Me.chkMinCutoffValue.TabIndex = 0
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 103
        Me.Label9.Text = "Min Cutoff Value:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinCutoffValue
        '
        Me.txtMinCutoffValue.AllowMaxValue = False
        Me.txtMinCutoffValue.AllowMinValue = False
        Me.txtMinCutoffValue.DefaultValue = 0.0!
        Me.txtMinCutoffValue.Location = New System.Drawing.Point(192, 24)
        Me.txtMinCutoffValue.Name = "txtMinCutoffValue"
        Me.txtMinCutoffValue.Size = New System.Drawing.Size(80, 21)
        Me.txtMinCutoffValue.TabIndex = 1
        Me.txtMinCutoffValue.Text = "0"
        Me.txtMinCutoffValue.Value = 0.0!
        '
        'txtMaxCutoffValue
        '
        Me.txtMaxCutoffValue.AllowMaxValue = False
        Me.txtMaxCutoffValue.AllowMinValue = False
        Me.txtMaxCutoffValue.DefaultValue = 0.0!
        Me.txtMaxCutoffValue.Location = New System.Drawing.Point(192, 56)
        Me.txtMaxCutoffValue.Name = "txtMaxCutoffValue"
        Me.txtMaxCutoffValue.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxCutoffValue.TabIndex = 4
        Me.txtMaxCutoffValue.Text = "0"
        Me.txtMaxCutoffValue.Value = 0.0!
        '
        'sdrPower
        '
        Me.sdrPower.AutoSize = False
        Me.sdrPower.LargeChange = 4
        Me.sdrPower.Location = New System.Drawing.Point(168, 152)
        Me.sdrPower.Maximum = 100
        Me.sdrPower.Name = "sdrPower"
        Me.sdrPower.Size = New System.Drawing.Size(400, 21)
        Me.sdrPower.TabIndex = 8
        Me.sdrPower.TickFrequency = 4
        '
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(216, 392)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(40, 24)
        Me.Label13.TabIndex = 80
        Me.Label13.Text = "0"
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(368, 392)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(40, 24)
        Me.Label12.TabIndex = 79
        Me.Label12.Text = "1"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label11
        '
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(168, 360)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(40, 24)
        Me.Label11.TabIndex = 78
        Me.Label11.Text = "0"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(168, 192)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 24)
        Me.Label8.TabIndex = 77
        Me.Label8.Text = "1"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(264, 392)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(96, 24)
        Me.Label7.TabIndex = 76
        Me.Label7.Text = "x"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(168, 224)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 128)
        Me.Label4.TabIndex = 75
        Me.Label4.Text = "f(x)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboTransferFunction
        '
        Me.cboTransferFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTransferFunction.Location = New System.Drawing.Point(168, 120)
        Me.cboTransferFunction.Name = "cboTransferFunction"
        Me.cboTransferFunction.Size = New System.Drawing.Size(272, 21)
        Me.cboTransferFunction.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 73
        Me.Label1.Text = "Transfer Function:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkApplyHistogramEqualization
        '
        Me.chkApplyHistogramEqualization.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkApplyHistogramEqualization.AutoEllipsis = True
        Me.chkApplyHistogramEqualization.Location = New System.Drawing.Point(168, 88)
        Me.chkApplyHistogramEqualization.Name = "chkApplyHistogramEqualization"
        Me.chkApplyHistogramEqualization.Size = New System.Drawing.Size(400, 21)
        Me.chkApplyHistogramEqualization.TabIndex = 6
        Me.chkApplyHistogramEqualization.Text = "Apply histogram equalization"
        '
        'Label14
        '
        Me.Label14.AutoEllipsis = True
        Me.Label14.Location = New System.Drawing.Point(8, 88)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(152, 21)
        Me.Label14.TabIndex = 71
        Me.Label14.Text = "Apply Equalization:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPower
        '
        Me.lblPower.AutoEllipsis = True
        Me.lblPower.Location = New System.Drawing.Point(8, 152)
        Me.lblPower.Name = "lblPower"
        Me.lblPower.Size = New System.Drawing.Size(152, 21)
        Me.lblPower.TabIndex = 17
        Me.lblPower.Text = "Power:"
        Me.lblPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pic
        '
        Me.pic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic.Location = New System.Drawing.Point(216, 192)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(196, 196)
        Me.pic.TabIndex = 14
        Me.pic.TabStop = False
        '
        'OrbitalSampleNormalizationEditor
        '
        Me.Controls.Add(Me.gbNormalization)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "OrbitalSampleNormalizationEditor"
        Me.Size = New System.Drawing.Size(576, 425)
        Me.gbNormalization.ResumeLayout(False)
        Me.gbNormalization.PerformLayout()
        CType(Me.sdrPower, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
