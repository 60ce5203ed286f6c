Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SampleDataNormalizationEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gbNormalization As System.Windows.Forms.GroupBox
    Friend WithEvents lblApplyHistogramEqualization As System.Windows.Forms.Label
    Friend WithEvents chkApplyHistogramEqualization As System.Windows.Forms.CheckBox
    Friend WithEvents cboTransferFunction As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblExcludeZero As System.Windows.Forms.Label
    Friend WithEvents sdrPower As MiveNex.Utilities.TrackBarEx
    Friend WithEvents cboRegion As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblPower As System.Windows.Forms.Label
    Friend WithEvents chkExcludeZero As System.Windows.Forms.CheckBox
    Friend WithEvents txtMinCutoffValue As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblMinCutoffValue As System.Windows.Forms.Label
    Friend WithEvents lblMaxCutoffValue As System.Windows.Forms.Label
    Friend WithEvents txtMaxCutoffValue As MiveNex.Utilities.NumericTextBox
    Friend WithEvents chkMinCutoffValue As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaxCutoffValue As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinCutoffIsPercentile As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaxCutoffIsPercentile As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbNormalization = New System.Windows.Forms.GroupBox
        Me.chkMaxCutoffIsPercentile = New System.Windows.Forms.CheckBox
        Me.chkMinCutoffIsPercentile = New System.Windows.Forms.CheckBox
        Me.chkMaxCutoffValue = New System.Windows.Forms.CheckBox
        Me.lblMaxCutoffValue = New System.Windows.Forms.Label
        Me.chkMinCutoffValue = New System.Windows.Forms.CheckBox
        Me.lblMinCutoffValue = New System.Windows.Forms.Label
        Me.chkExcludeZero = New System.Windows.Forms.CheckBox
        Me.cboMethod = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboRegion = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.sdrPower = New MiveNex.Utilities.TrackBarEx
        Me.txtMinCutoffValue = New MiveNex.Utilities.NumericTextBox
        Me.lblExcludeZero = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboTransferFunction = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkApplyHistogramEqualization = New System.Windows.Forms.CheckBox
        Me.lblApplyHistogramEqualization = New System.Windows.Forms.Label
        Me.txtMaxCutoffValue = New MiveNex.Utilities.NumericTextBox
        Me.lblPower = New System.Windows.Forms.Label
        Me.pic = New System.Windows.Forms.PictureBox
        Me.gbNormalization.SuspendLayout()
        CType(Me.sdrPower, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbNormalization
        '
        Me.gbNormalization.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbNormalization.Controls.Add(Me.chkMaxCutoffIsPercentile)
        Me.gbNormalization.Controls.Add(Me.chkMinCutoffIsPercentile)
        Me.gbNormalization.Controls.Add(Me.chkMaxCutoffValue)
        Me.gbNormalization.Controls.Add(Me.lblMaxCutoffValue)
        Me.gbNormalization.Controls.Add(Me.chkMinCutoffValue)
        Me.gbNormalization.Controls.Add(Me.lblMinCutoffValue)
        Me.gbNormalization.Controls.Add(Me.chkExcludeZero)
        Me.gbNormalization.Controls.Add(Me.cboMethod)
        Me.gbNormalization.Controls.Add(Me.Label3)
        Me.gbNormalization.Controls.Add(Me.cboRegion)
        Me.gbNormalization.Controls.Add(Me.Label2)
        Me.gbNormalization.Controls.Add(Me.sdrPower)
        Me.gbNormalization.Controls.Add(Me.txtMinCutoffValue)
        Me.gbNormalization.Controls.Add(Me.lblExcludeZero)
        Me.gbNormalization.Controls.Add(Me.Label13)
        Me.gbNormalization.Controls.Add(Me.Label12)
        Me.gbNormalization.Controls.Add(Me.Label11)
        Me.gbNormalization.Controls.Add(Me.Label8)
        Me.gbNormalization.Controls.Add(Me.Label7)
        Me.gbNormalization.Controls.Add(Me.Label4)
        Me.gbNormalization.Controls.Add(Me.cboTransferFunction)
        Me.gbNormalization.Controls.Add(Me.Label1)
        Me.gbNormalization.Controls.Add(Me.chkApplyHistogramEqualization)
        Me.gbNormalization.Controls.Add(Me.lblApplyHistogramEqualization)
        Me.gbNormalization.Controls.Add(Me.txtMaxCutoffValue)
        Me.gbNormalization.Controls.Add(Me.lblPower)
        Me.gbNormalization.Controls.Add(Me.pic)
        Me.gbNormalization.Location = New System.Drawing.Point(0, 0)
        Me.gbNormalization.Name = "gbNormalization"
        Me.gbNormalization.Size = New System.Drawing.Size(576, 528)
        Me.gbNormalization.TabIndex = 0
        Me.gbNormalization.TabStop = False
        Me.gbNormalization.Text = "Normalization"
        '
        'chkMaxCutoffIsPercentile
        '
        Me.chkMaxCutoffIsPercentile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMaxCutoffIsPercentile.AutoEllipsis = True
        Me.chkMaxCutoffIsPercentile.Location = New System.Drawing.Point(280, 128)
        Me.chkMaxCutoffIsPercentile.Name = "chkMaxCutoffIsPercentile"
        Me.chkMaxCutoffIsPercentile.Size = New System.Drawing.Size(288, 21)
        Me.chkMaxCutoffIsPercentile.TabIndex = 7
        Me.chkMaxCutoffIsPercentile.Text = "Use percentile (0 - 100)"
        '
        'chkMinCutoffIsPercentile
        '
        Me.chkMinCutoffIsPercentile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMinCutoffIsPercentile.AutoEllipsis = True
        Me.chkMinCutoffIsPercentile.Location = New System.Drawing.Point(280, 96)
        Me.chkMinCutoffIsPercentile.Name = "chkMinCutoffIsPercentile"
        Me.chkMinCutoffIsPercentile.Size = New System.Drawing.Size(288, 21)
        Me.chkMinCutoffIsPercentile.TabIndex = 4
        Me.chkMinCutoffIsPercentile.Text = "Use percentile (0 - 100)"
        '
        'chkMaxCutoffValue
        '
        Me.chkMaxCutoffValue.Location = New System.Drawing.Point(168, 128)
        Me.chkMaxCutoffValue.Name = "chkMaxCutoffValue"
        Me.chkMaxCutoffValue.Size = New System.Drawing.Size(24, 21)
        Me.chkMaxCutoffValue.TabIndex = 5
        '
        'lblMaxCutoffValue
        '
        Me.lblMaxCutoffValue.AutoEllipsis = True
        Me.lblMaxCutoffValue.Location = New System.Drawing.Point(8, 128)
        Me.lblMaxCutoffValue.Name = "lblMaxCutoffValue"
        Me.lblMaxCutoffValue.Size = New System.Drawing.Size(152, 21)
        Me.lblMaxCutoffValue.TabIndex = 99
        Me.lblMaxCutoffValue.Text = "Max Cutoff Value:"
        Me.lblMaxCutoffValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkMinCutoffValue
        '
        Me.chkMinCutoffValue.Location = New System.Drawing.Point(168, 96)
        Me.chkMinCutoffValue.Name = "chkMinCutoffValue"
        Me.chkMinCutoffValue.Size = New System.Drawing.Size(24, 21)
        Me.chkMinCutoffValue.TabIndex = 2
        '
        'lblMinCutoffValue
        '
        Me.lblMinCutoffValue.AutoEllipsis = True
        Me.lblMinCutoffValue.Location = New System.Drawing.Point(8, 96)
        Me.lblMinCutoffValue.Name = "lblMinCutoffValue"
        Me.lblMinCutoffValue.Size = New System.Drawing.Size(152, 21)
        Me.lblMinCutoffValue.TabIndex = 96
        Me.lblMinCutoffValue.Text = "Min Cutoff Value:"
        Me.lblMinCutoffValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkExcludeZero
        '
        Me.chkExcludeZero.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExcludeZero.AutoEllipsis = True
        Me.chkExcludeZero.Location = New System.Drawing.Point(168, 160)
        Me.chkExcludeZero.Name = "chkExcludeZero"
        Me.chkExcludeZero.Size = New System.Drawing.Size(400, 21)
        Me.chkExcludeZero.TabIndex = 8
        Me.chkExcludeZero.Text = "Exclude data value zero"
        '
        'cboMethod
        '
        Me.cboMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMethod.Location = New System.Drawing.Point(168, 24)
        Me.cboMethod.Name = "cboMethod"
        Me.cboMethod.Size = New System.Drawing.Size(272, 21)
        Me.cboMethod.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 87
        Me.Label3.Text = "Method:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboRegion
        '
        Me.cboRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRegion.Location = New System.Drawing.Point(168, 56)
        Me.cboRegion.Name = "cboRegion"
        Me.cboRegion.Size = New System.Drawing.Size(272, 21)
        Me.cboRegion.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 85
        Me.Label2.Text = "Region:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'sdrPower
        '
        Me.sdrPower.AutoSize = False
        Me.sdrPower.LargeChange = 4
        Me.sdrPower.Location = New System.Drawing.Point(168, 256)
        Me.sdrPower.Maximum = 100
        Me.sdrPower.Name = "sdrPower"
        Me.sdrPower.Size = New System.Drawing.Size(400, 21)
        Me.sdrPower.TabIndex = 11
        Me.sdrPower.TickFrequency = 4
        '
        'txtMinCutoffValue
        '
        Me.txtMinCutoffValue.AllowMaxValue = False
        Me.txtMinCutoffValue.AllowMinValue = False
        Me.txtMinCutoffValue.DefaultValue = 0
        Me.txtMinCutoffValue.Location = New System.Drawing.Point(192, 96)
        Me.txtMinCutoffValue.Name = "txtMinCutoffValue"
        Me.txtMinCutoffValue.Size = New System.Drawing.Size(80, 21)
        Me.txtMinCutoffValue.TabIndex = 3
        Me.txtMinCutoffValue.Text = "0"
        Me.txtMinCutoffValue.Value = 0
        '
        'lblExcludeZero
        '
        Me.lblExcludeZero.AutoEllipsis = True
        Me.lblExcludeZero.Location = New System.Drawing.Point(8, 160)
        Me.lblExcludeZero.Name = "lblExcludeZero"
        Me.lblExcludeZero.Size = New System.Drawing.Size(152, 21)
        Me.lblExcludeZero.TabIndex = 81
        Me.lblExcludeZero.Text = "Exclude Zero:"
        Me.lblExcludeZero.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(216, 496)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(40, 24)
        Me.Label13.TabIndex = 80
        Me.Label13.Text = "0"
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(368, 496)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(40, 24)
        Me.Label12.TabIndex = 79
        Me.Label12.Text = "1"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label11
        '
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(168, 464)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(40, 24)
        Me.Label11.TabIndex = 78
        Me.Label11.Text = "0"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(168, 296)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 24)
        Me.Label8.TabIndex = 77
        Me.Label8.Text = "1"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(264, 496)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(96, 24)
        Me.Label7.TabIndex = 76
        Me.Label7.Text = "x"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(168, 328)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 128)
        Me.Label4.TabIndex = 75
        Me.Label4.Text = "f(x)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboTransferFunction
        '
        Me.cboTransferFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTransferFunction.Location = New System.Drawing.Point(168, 224)
        Me.cboTransferFunction.Name = "cboTransferFunction"
        Me.cboTransferFunction.Size = New System.Drawing.Size(272, 21)
        Me.cboTransferFunction.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 224)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 73
        Me.Label1.Text = "Transfer Function:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkApplyHistogramEqualization
        '
        Me.chkApplyHistogramEqualization.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkApplyHistogramEqualization.AutoEllipsis = True
        Me.chkApplyHistogramEqualization.Location = New System.Drawing.Point(168, 192)
        Me.chkApplyHistogramEqualization.Name = "chkApplyHistogramEqualization"
        Me.chkApplyHistogramEqualization.Size = New System.Drawing.Size(400, 21)
        Me.chkApplyHistogramEqualization.TabIndex = 9
        Me.chkApplyHistogramEqualization.Text = "Apply histogram equalization"
        '
        'lblApplyHistogramEqualization
        '
        Me.lblApplyHistogramEqualization.AutoEllipsis = True
        Me.lblApplyHistogramEqualization.Location = New System.Drawing.Point(8, 192)
        Me.lblApplyHistogramEqualization.Name = "lblApplyHistogramEqualization"
        Me.lblApplyHistogramEqualization.Size = New System.Drawing.Size(152, 21)
        Me.lblApplyHistogramEqualization.TabIndex = 71
        Me.lblApplyHistogramEqualization.Text = "Apply Equalization:"
        Me.lblApplyHistogramEqualization.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxCutoffValue
        '
        Me.txtMaxCutoffValue.AllowMaxValue = False
        Me.txtMaxCutoffValue.AllowMinValue = False
        Me.txtMaxCutoffValue.DefaultValue = 0
        Me.txtMaxCutoffValue.Location = New System.Drawing.Point(192, 128)
        Me.txtMaxCutoffValue.Name = "txtMaxCutoffValue"
        Me.txtMaxCutoffValue.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxCutoffValue.TabIndex = 6
        Me.txtMaxCutoffValue.Text = "0"
        Me.txtMaxCutoffValue.Value = 0
        '
        'lblPower
        '
        Me.lblPower.AutoEllipsis = True
        Me.lblPower.Location = New System.Drawing.Point(8, 256)
        Me.lblPower.Name = "lblPower"
        Me.lblPower.Size = New System.Drawing.Size(152, 21)
        Me.lblPower.TabIndex = 17
        Me.lblPower.Text = "Power:"
        Me.lblPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pic
        '
        Me.pic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic.Location = New System.Drawing.Point(216, 296)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(196, 196)
        Me.pic.TabIndex = 14
        Me.pic.TabStop = False
        '
        'SampleDataNormalizationEditor
        '
        Me.Controls.Add(Me.gbNormalization)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SampleDataNormalizationEditor"
        Me.Size = New System.Drawing.Size(576, 531)
        Me.gbNormalization.ResumeLayout(False)
        Me.gbNormalization.PerformLayout()
        CType(Me.sdrPower, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
