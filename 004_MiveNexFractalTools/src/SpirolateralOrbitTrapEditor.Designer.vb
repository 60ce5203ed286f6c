Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpirolateralOrbitTrapEditor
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.chkAlternateAngle = New System.Windows.Forms.CheckBox
        Me.lblAlternateAngle = New System.Windows.Forms.Label
        Me.cboCornerStyle = New System.Windows.Forms.ComboBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.txtStepSizes = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.txtReverseSteps = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtStepAngle = New MiveNex.Utilities.NumericTextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtSteps = New MiveNex.Utilities.NumericTextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtCenter = New MiveNex.FractalTools.ComplexExprTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtRadius = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtAngle = New MiveNex.Utilities.NumericTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtLineWidth = New MiveNex.Utilities.NumericTextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label7)
        Me.gbMain.Controls.Add(Me.Label26)
        Me.gbMain.Controls.Add(Me.chkAlternateAngle)
        Me.gbMain.Controls.Add(Me.lblAlternateAngle)
        Me.gbMain.Controls.Add(Me.cboCornerStyle)
        Me.gbMain.Controls.Add(Me.Label13)
        Me.gbMain.Controls.Add(Me.Label8)
        Me.gbMain.Controls.Add(Me.Label23)
        Me.gbMain.Controls.Add(Me.txtStepSizes)
        Me.gbMain.Controls.Add(Me.Label22)
        Me.gbMain.Controls.Add(Me.Label21)
        Me.gbMain.Controls.Add(Me.txtReverseSteps)
        Me.gbMain.Controls.Add(Me.Label19)
        Me.gbMain.Controls.Add(Me.txtStepAngle)
        Me.gbMain.Controls.Add(Me.Label20)
        Me.gbMain.Controls.Add(Me.Label15)
        Me.gbMain.Controls.Add(Me.txtSteps)
        Me.gbMain.Controls.Add(Me.Label16)
        Me.gbMain.Controls.Add(Me.txtCenter)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.txtRadius)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.Label11)
        Me.gbMain.Controls.Add(Me.txtAngle)
        Me.gbMain.Controls.Add(Me.Label12)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.txtLineWidth)
        Me.gbMain.Controls.Add(Me.Label6)
        Me.gbMain.Controls.Add(Me.Label9)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 408)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Spirolateral Orbit Trap"
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoEllipsis = True
        Me.Label7.BackColor = System.Drawing.Color.Cornsilk
        Me.Label7.Location = New System.Drawing.Point(168, 312)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(400, 21)
        Me.Label7.TabIndex = 189
        Me.Label7.Text = "Trap Options"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label26
        '
        Me.Label26.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label26.AutoEllipsis = True
        Me.Label26.BackColor = System.Drawing.Color.Cornsilk
        Me.Label26.Location = New System.Drawing.Point(168, 152)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(400, 21)
        Me.Label26.TabIndex = 188
        Me.Label26.Text = "Polygon Generation Options"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAlternateAngle
        '
        Me.chkAlternateAngle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAlternateAngle.AutoEllipsis = True
        Me.chkAlternateAngle.Location = New System.Drawing.Point(168, 344)
        Me.chkAlternateAngle.Name = "chkAlternateAngle"
        Me.chkAlternateAngle.Size = New System.Drawing.Size(400, 21)
        Me.chkAlternateAngle.TabIndex = 8
        Me.chkAlternateAngle.Text = "Use alternate angle calculation"
        '
        'lblAlternateAngle
        '
        Me.lblAlternateAngle.AutoEllipsis = True
        Me.lblAlternateAngle.Location = New System.Drawing.Point(8, 344)
        Me.lblAlternateAngle.Name = "lblAlternateAngle"
        Me.lblAlternateAngle.Size = New System.Drawing.Size(152, 21)
        Me.lblAlternateAngle.TabIndex = 186
        Me.lblAlternateAngle.Text = "Alternate Angle:"
        Me.lblAlternateAngle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboCornerStyle
        '
        Me.cboCornerStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCornerStyle.Location = New System.Drawing.Point(168, 120)
        Me.cboCornerStyle.Name = "cboCornerStyle"
        Me.cboCornerStyle.Size = New System.Drawing.Size(272, 21)
        Me.cboCornerStyle.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(8, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 21)
        Me.Label13.TabIndex = 159
        Me.Label13.Text = "Corner Style:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(400, 248)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(168, 21)
        Me.Label8.TabIndex = 144
        Me.Label8.Text = "Sizes per step"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label23
        '
        Me.Label23.AutoEllipsis = True
        Me.Label23.Location = New System.Drawing.Point(8, 248)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(152, 21)
        Me.Label23.TabIndex = 143
        Me.Label23.Text = "Step Sizes:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStepSizes
        '
        Me.txtStepSizes.Location = New System.Drawing.Point(168, 248)
        Me.txtStepSizes.Name = "txtStepSizes"
        Me.txtStepSizes.Size = New System.Drawing.Size(224, 21)
        Me.txtStepSizes.TabIndex = 6
        '
        'Label22
        '
        Me.Label22.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(400, 280)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(168, 21)
        Me.Label22.TabIndex = 139
        Me.Label22.Text = "Steps to reverse"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label21
        '
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(8, 280)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(152, 21)
        Me.Label21.TabIndex = 138
        Me.Label21.Text = "Reverse Steps:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReverseSteps
        '
        Me.txtReverseSteps.Location = New System.Drawing.Point(168, 280)
        Me.txtReverseSteps.Name = "txtReverseSteps"
        Me.txtReverseSteps.Size = New System.Drawing.Size(224, 21)
        Me.txtReverseSteps.TabIndex = 7
        '
        'Label19
        '
        Me.Label19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label19.AutoEllipsis = True
        Me.Label19.Location = New System.Drawing.Point(256, 184)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(312, 21)
        Me.Label19.TabIndex = 136
        Me.Label19.Text = "Angle for turn at each step"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStepAngle
        '
        Me.txtStepAngle.AllowMaxValue = False
        Me.txtStepAngle.AllowMinValue = False
        Me.txtStepAngle.DefaultValue = 45.0!
        Me.txtStepAngle.Location = New System.Drawing.Point(168, 184)
        Me.txtStepAngle.MaxValue = 360.0!
        Me.txtStepAngle.MinValue = -360.0!
        Me.txtStepAngle.Name = "txtStepAngle"
        Me.txtStepAngle.Size = New System.Drawing.Size(80, 21)
        Me.txtStepAngle.TabIndex = 4
        Me.txtStepAngle.Text = "45"
        Me.txtStepAngle.Value = 45.0!
        '
        'Label20
        '
        Me.Label20.AutoEllipsis = True
        Me.Label20.Location = New System.Drawing.Point(8, 184)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(152, 21)
        Me.Label20.TabIndex = 134
        Me.Label20.Text = "Step Angle:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label15.AutoEllipsis = True
        Me.Label15.Location = New System.Drawing.Point(256, 216)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(312, 21)
        Me.Label15.TabIndex = 130
        Me.Label15.Text = "Steps per iteration"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSteps
        '
        Me.txtSteps.DefaultValue = 2.0!
        Me.txtSteps.IntegerValue = True
        Me.txtSteps.Location = New System.Drawing.Point(168, 216)
        Me.txtSteps.MinValue = 1.0!
        Me.txtSteps.Name = "txtSteps"
        Me.txtSteps.Size = New System.Drawing.Size(80, 21)
        Me.txtSteps.TabIndex = 5
        Me.txtSteps.Text = "2"
        Me.txtSteps.Value = 2.0!
        '
        'Label16
        '
        Me.Label16.AutoEllipsis = True
        Me.Label16.Location = New System.Drawing.Point(8, 216)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(152, 21)
        Me.Label16.TabIndex = 128
        Me.Label16.Text = "Steps:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCenter
        '
        Me.txtCenter.Location = New System.Drawing.Point(168, 24)
        Me.txtCenter.Name = "txtCenter"
        Me.txtCenter.Size = New System.Drawing.Size(224, 21)
        Me.txtCenter.TabIndex = 0
        Me.txtCenter.Value = Nothing
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(400, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(168, 21)
        Me.Label2.TabIndex = 120
        Me.Label2.Text = "Trap center"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 21)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "Trap scale factor (> 0)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRadius
        '
        Me.txtRadius.AllowMinValue = False
        Me.txtRadius.DefaultValue = 1.0!
        Me.txtRadius.Location = New System.Drawing.Point(168, 56)
        Me.txtRadius.MinValue = 0.0!
        Me.txtRadius.Name = "txtRadius"
        Me.txtRadius.Size = New System.Drawing.Size(80, 21)
        Me.txtRadius.TabIndex = 1
        Me.txtRadius.Text = "1"
        Me.txtRadius.Value = 1.0!
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Scale:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(256, 88)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(312, 21)
        Me.Label11.TabIndex = 46
        Me.Label11.Text = "Trap angle"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAngle
        '
        Me.txtAngle.DefaultValue = 0.0!
        Me.txtAngle.Location = New System.Drawing.Point(168, 88)
        Me.txtAngle.MaxValue = 360.0!
        Me.txtAngle.MinValue = -360.0!
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.Size = New System.Drawing.Size(80, 21)
        Me.txtAngle.TabIndex = 2
        Me.txtAngle.Text = "0"
        Me.txtAngle.Value = 0.0!
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(8, 88)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(152, 21)
        Me.Label12.TabIndex = 44
        Me.Label12.Text = "Angle:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(256, 376)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(312, 21)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "Extent of trap on either side of curve (> 0)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLineWidth
        '
        Me.txtLineWidth.AllowMinValue = False
        Me.txtLineWidth.DefaultValue = 0.025!
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 376)
        Me.txtLineWidth.MinValue = 0.0!
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 9
        Me.txtLineWidth.Text = "0.025"
        Me.txtLineWidth.Value = 0.025!
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 376)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 21)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "Line Width:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "Center:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SpirolateralOrbitTrapEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SpirolateralOrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 418)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents txtCenter As MiveNex.FractalTools.ComplexExprTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRadius As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtSteps As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtStepSizes As System.Windows.Forms.TextBox
    Friend WithEvents txtStepAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtReverseSteps As System.Windows.Forms.TextBox
    Friend WithEvents cboCornerStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkAlternateAngle As System.Windows.Forms.CheckBox
    Friend WithEvents lblAlternateAngle As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox
End Class
End Namespace
