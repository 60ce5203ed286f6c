Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
 Partial Class OrbitTrapEditor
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
        Me.Label23 = New System.Windows.Forms.Label
        Me.chkPerformOrbitOpacityProcessing = New System.Windows.Forms.CheckBox
        Me.cboDirective = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblDwellPatternDetails = New System.Windows.Forms.Label
        Me.lblPatternNDetails = New System.Windows.Forms.Label
        Me.txtPatternN = New MiveNex.Utilities.NumericTextBox
        Me.lblPatternN = New System.Windows.Forms.Label
        Me.lblBlendMatchingPoints = New System.Windows.Forms.Label
        Me.chkBlendMatchingPoints = New System.Windows.Forms.CheckBox
        Me.cboDwellPattern = New System.Windows.Forms.ComboBox
        Me.lblDwellPattern = New System.Windows.Forms.Label
        Me.cboMatchCriteria = New System.Windows.Forms.ComboBox
        Me.lblMatchCriteria = New System.Windows.Forms.Label
        Me.gbNormalization = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtMaxTrapIndex = New MiveNex.Utilities.NumericTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtMaxTrapDelta = New MiveNex.Utilities.NumericTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtMaxTrapCount = New MiveNex.Utilities.NumericTextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.gbMatchCriteria = New System.Windows.Forms.GroupBox
        Me.gbDwellPattern = New System.Windows.Forms.GroupBox
        Me.chkReversePattern = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPatternRotate = New MiveNex.Utilities.NumericTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.gbMain.SuspendLayout()
        Me.gbNormalization.SuspendLayout()
        Me.gbMatchCriteria.SuspendLayout()
        Me.gbDwellPattern.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label23)
        Me.gbMain.Controls.Add(Me.chkPerformOrbitOpacityProcessing)
        Me.gbMain.Controls.Add(Me.cboDirective)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 88)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Orbit Trap"
        '
        'Label23
        '
        Me.Label23.AutoEllipsis = True
        Me.Label23.Location = New System.Drawing.Point(8, 24)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(152, 21)
        Me.Label23.TabIndex = 80
        Me.Label23.Text = "Orbit Opacity On:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkPerformOrbitOpacityProcessing
        '
        Me.chkPerformOrbitOpacityProcessing.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPerformOrbitOpacityProcessing.AutoEllipsis = True
        Me.chkPerformOrbitOpacityProcessing.Location = New System.Drawing.Point(168, 24)
        Me.chkPerformOrbitOpacityProcessing.Name = "chkPerformOrbitOpacityProcessing"
        Me.chkPerformOrbitOpacityProcessing.Size = New System.Drawing.Size(400, 21)
        Me.chkPerformOrbitOpacityProcessing.TabIndex = 0
        Me.chkPerformOrbitOpacityProcessing.Text = "Perform opacity processing during orbit generation (slow)"
        '
        'cboDirective
        '
        Me.cboDirective.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirective.Location = New System.Drawing.Point(168, 56)
        Me.cboDirective.Name = "cboDirective"
        Me.cboDirective.Size = New System.Drawing.Size(272, 21)
        Me.cboDirective.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Method:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDwellPatternDetails
        '
        Me.lblDwellPatternDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDwellPatternDetails.AutoEllipsis = True
        Me.lblDwellPatternDetails.Location = New System.Drawing.Point(448, 24)
        Me.lblDwellPatternDetails.Name = "lblDwellPatternDetails"
        Me.lblDwellPatternDetails.Size = New System.Drawing.Size(120, 21)
        Me.lblDwellPatternDetails.TabIndex = 90
        Me.lblDwellPatternDetails.Text = "(N = 4 shown)"
        Me.lblDwellPatternDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPatternNDetails
        '
        Me.lblPatternNDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPatternNDetails.AutoEllipsis = True
        Me.lblPatternNDetails.Location = New System.Drawing.Point(256, 56)
        Me.lblPatternNDetails.Name = "lblPatternNDetails"
        Me.lblPatternNDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblPatternNDetails.TabIndex = 89
        Me.lblPatternNDetails.Text = "Determines the size of the pattern (2-16)"
        Me.lblPatternNDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPatternN
        '
        Me.txtPatternN.DefaultValue = 4.0!
        Me.txtPatternN.IntegerValue = True
        Me.txtPatternN.Location = New System.Drawing.Point(168, 56)
        Me.txtPatternN.MaxValue = 16.0!
        Me.txtPatternN.MinValue = 2.0!
        Me.txtPatternN.Name = "txtPatternN"
        Me.txtPatternN.Size = New System.Drawing.Size(80, 21)
        Me.txtPatternN.TabIndex = 87
        Me.txtPatternN.Text = "4"
        Me.txtPatternN.Value = 4.0!
        '
        'lblPatternN
        '
        Me.lblPatternN.AutoEllipsis = True
        Me.lblPatternN.Location = New System.Drawing.Point(8, 56)
        Me.lblPatternN.Name = "lblPatternN"
        Me.lblPatternN.Size = New System.Drawing.Size(152, 21)
        Me.lblPatternN.TabIndex = 88
        Me.lblPatternN.Text = "N:"
        Me.lblPatternN.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBlendMatchingPoints
        '
        Me.lblBlendMatchingPoints.AutoEllipsis = True
        Me.lblBlendMatchingPoints.Location = New System.Drawing.Point(8, 56)
        Me.lblBlendMatchingPoints.Name = "lblBlendMatchingPoints"
        Me.lblBlendMatchingPoints.Size = New System.Drawing.Size(152, 21)
        Me.lblBlendMatchingPoints.TabIndex = 86
        Me.lblBlendMatchingPoints.Text = "Blend If Equal:"
        Me.lblBlendMatchingPoints.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkBlendMatchingPoints
        '
        Me.chkBlendMatchingPoints.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBlendMatchingPoints.AutoEllipsis = True
        Me.chkBlendMatchingPoints.Location = New System.Drawing.Point(168, 56)
        Me.chkBlendMatchingPoints.Name = "chkBlendMatchingPoints"
        Me.chkBlendMatchingPoints.Size = New System.Drawing.Size(400, 21)
        Me.chkBlendMatchingPoints.TabIndex = 85
        Me.chkBlendMatchingPoints.Text = "Blend matching points if multiple points match criteria"
        '
        'cboDwellPattern
        '
        Me.cboDwellPattern.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDwellPattern.Location = New System.Drawing.Point(168, 24)
        Me.cboDwellPattern.Name = "cboDwellPattern"
        Me.cboDwellPattern.Size = New System.Drawing.Size(272, 21)
        Me.cboDwellPattern.TabIndex = 83
        '
        'lblDwellPattern
        '
        Me.lblDwellPattern.AutoEllipsis = True
        Me.lblDwellPattern.Location = New System.Drawing.Point(8, 24)
        Me.lblDwellPattern.Name = "lblDwellPattern"
        Me.lblDwellPattern.Size = New System.Drawing.Size(152, 21)
        Me.lblDwellPattern.TabIndex = 84
        Me.lblDwellPattern.Text = "Pattern:"
        Me.lblDwellPattern.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboMatchCriteria
        '
        Me.cboMatchCriteria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMatchCriteria.Location = New System.Drawing.Point(168, 24)
        Me.cboMatchCriteria.Name = "cboMatchCriteria"
        Me.cboMatchCriteria.Size = New System.Drawing.Size(272, 21)
        Me.cboMatchCriteria.TabIndex = 81
        '
        'lblMatchCriteria
        '
        Me.lblMatchCriteria.AutoEllipsis = True
        Me.lblMatchCriteria.Location = New System.Drawing.Point(8, 24)
        Me.lblMatchCriteria.Name = "lblMatchCriteria"
        Me.lblMatchCriteria.Size = New System.Drawing.Size(152, 21)
        Me.lblMatchCriteria.TabIndex = 82
        Me.lblMatchCriteria.Text = "Criteria:"
        Me.lblMatchCriteria.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbNormalization
        '
        Me.gbNormalization.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbNormalization.Controls.Add(Me.Label6)
        Me.gbNormalization.Controls.Add(Me.txtMaxTrapIndex)
        Me.gbNormalization.Controls.Add(Me.Label7)
        Me.gbNormalization.Controls.Add(Me.Label11)
        Me.gbNormalization.Controls.Add(Me.txtMaxTrapDelta)
        Me.gbNormalization.Controls.Add(Me.Label12)
        Me.gbNormalization.Controls.Add(Me.Label9)
        Me.gbNormalization.Controls.Add(Me.txtMaxTrapCount)
        Me.gbNormalization.Controls.Add(Me.Label10)
        Me.gbNormalization.Location = New System.Drawing.Point(0, 352)
        Me.gbNormalization.Name = "gbNormalization"
        Me.gbNormalization.Size = New System.Drawing.Size(576, 120)
        Me.gbNormalization.TabIndex = 1
        Me.gbNormalization.TabStop = False
        Me.gbNormalization.Text = "Normalization"
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(256, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 21)
        Me.Label6.TabIndex = 72
        Me.Label6.Text = "Maximum index of trapped points"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxTrapIndex
        '
        Me.txtMaxTrapIndex.DefaultValue = 8.0!
        Me.txtMaxTrapIndex.IntegerValue = True
        Me.txtMaxTrapIndex.Location = New System.Drawing.Point(168, 56)
        Me.txtMaxTrapIndex.MaxValue = 32767.0!
        Me.txtMaxTrapIndex.MinValue = 0.0!
        Me.txtMaxTrapIndex.Name = "txtMaxTrapIndex"
        Me.txtMaxTrapIndex.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxTrapIndex.TabIndex = 1
        Me.txtMaxTrapIndex.Text = "8"
        Me.txtMaxTrapIndex.Value = 8.0!
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 70
        Me.Label7.Text = "Max Trap Index:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(256, 88)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(312, 21)
        Me.Label11.TabIndex = 69
        Me.Label11.Text = "Maximum delta of trapped points"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxTrapDelta
        '
        Me.txtMaxTrapDelta.DefaultValue = 8.0!
        Me.txtMaxTrapDelta.IntegerValue = True
        Me.txtMaxTrapDelta.Location = New System.Drawing.Point(168, 88)
        Me.txtMaxTrapDelta.MaxValue = 32767.0!
        Me.txtMaxTrapDelta.MinValue = 0.0!
        Me.txtMaxTrapDelta.Name = "txtMaxTrapDelta"
        Me.txtMaxTrapDelta.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxTrapDelta.TabIndex = 2
        Me.txtMaxTrapDelta.Text = "8"
        Me.txtMaxTrapDelta.Value = 8.0!
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(8, 88)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(152, 21)
        Me.Label12.TabIndex = 67
        Me.Label12.Text = "Max Trap Delta:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(256, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(312, 21)
        Me.Label9.TabIndex = 66
        Me.Label9.Text = "Maximum count of trapped points"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxTrapCount
        '
        Me.txtMaxTrapCount.DefaultValue = 8.0!
        Me.txtMaxTrapCount.IntegerValue = True
        Me.txtMaxTrapCount.Location = New System.Drawing.Point(168, 24)
        Me.txtMaxTrapCount.MaxValue = 32767.0!
        Me.txtMaxTrapCount.MinValue = 1.0!
        Me.txtMaxTrapCount.Name = "txtMaxTrapCount"
        Me.txtMaxTrapCount.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxTrapCount.TabIndex = 0
        Me.txtMaxTrapCount.Text = "8"
        Me.txtMaxTrapCount.Value = 8.0!
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 64
        Me.Label10.Text = "Max Trap Count:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbMatchCriteria
        '
        Me.gbMatchCriteria.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMatchCriteria.Controls.Add(Me.cboMatchCriteria)
        Me.gbMatchCriteria.Controls.Add(Me.lblMatchCriteria)
        Me.gbMatchCriteria.Controls.Add(Me.chkBlendMatchingPoints)
        Me.gbMatchCriteria.Controls.Add(Me.lblBlendMatchingPoints)
        Me.gbMatchCriteria.Location = New System.Drawing.Point(0, 96)
        Me.gbMatchCriteria.Name = "gbMatchCriteria"
        Me.gbMatchCriteria.Size = New System.Drawing.Size(576, 88)
        Me.gbMatchCriteria.TabIndex = 2
        Me.gbMatchCriteria.TabStop = False
        Me.gbMatchCriteria.Text = "Match Criteria"
        '
        'gbDwellPattern
        '
        Me.gbDwellPattern.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDwellPattern.Controls.Add(Me.chkReversePattern)
        Me.gbDwellPattern.Controls.Add(Me.Label4)
        Me.gbDwellPattern.Controls.Add(Me.Label1)
        Me.gbDwellPattern.Controls.Add(Me.txtPatternRotate)
        Me.gbDwellPattern.Controls.Add(Me.Label2)
        Me.gbDwellPattern.Controls.Add(Me.lblDwellPatternDetails)
        Me.gbDwellPattern.Controls.Add(Me.cboDwellPattern)
        Me.gbDwellPattern.Controls.Add(Me.lblPatternNDetails)
        Me.gbDwellPattern.Controls.Add(Me.lblDwellPattern)
        Me.gbDwellPattern.Controls.Add(Me.txtPatternN)
        Me.gbDwellPattern.Controls.Add(Me.lblPatternN)
        Me.gbDwellPattern.Location = New System.Drawing.Point(0, 192)
        Me.gbDwellPattern.Name = "gbDwellPattern"
        Me.gbDwellPattern.Size = New System.Drawing.Size(576, 152)
        Me.gbDwellPattern.TabIndex = 3
        Me.gbDwellPattern.TabStop = False
        Me.gbDwellPattern.Text = "Dwell Pattern"
        '
        'chkReversePattern
        '
        Me.chkReversePattern.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkReversePattern.AutoEllipsis = True
        Me.chkReversePattern.Location = New System.Drawing.Point(168, 120)
        Me.chkReversePattern.Name = "chkReversePattern"
        Me.chkReversePattern.Size = New System.Drawing.Size(400, 21)
        Me.chkReversePattern.TabIndex = 94
        Me.chkReversePattern.Text = "Reverse pattern values"
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(8, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 21)
        Me.Label4.TabIndex = 95
        Me.Label4.Text = "Reverse:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 21)
        Me.Label1.TabIndex = 93
        Me.Label1.Text = "Rotate pattern values left"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPatternRotate
        '
        Me.txtPatternRotate.DefaultValue = 0.0!
        Me.txtPatternRotate.IntegerValue = True
        Me.txtPatternRotate.Location = New System.Drawing.Point(168, 88)
        Me.txtPatternRotate.MaxValue = 32.0!
        Me.txtPatternRotate.MinValue = 0.0!
        Me.txtPatternRotate.Name = "txtPatternRotate"
        Me.txtPatternRotate.Size = New System.Drawing.Size(80, 21)
        Me.txtPatternRotate.TabIndex = 91
        Me.txtPatternRotate.Text = "0"
        Me.txtPatternRotate.Value = 0.0!
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 92
        Me.Label2.Text = "Rotate:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OrbitTrapEditor
        '
        Me.Controls.Add(Me.gbDwellPattern)
        Me.Controls.Add(Me.gbMatchCriteria)
        Me.Controls.Add(Me.gbNormalization)
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "OrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 479)
        Me.gbMain.ResumeLayout(False)
        Me.gbNormalization.ResumeLayout(False)
        Me.gbNormalization.PerformLayout()
        Me.gbMatchCriteria.ResumeLayout(False)
        Me.gbDwellPattern.ResumeLayout(False)
        Me.gbDwellPattern.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboDirective As System.Windows.Forms.ComboBox
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtMaxTrapCount As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents chkPerformOrbitOpacityProcessing As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents gbNormalization As System.Windows.Forms.GroupBox
    Friend WithEvents txtMaxTrapIndex As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblPatternNDetails As System.Windows.Forms.Label
    Friend WithEvents txtPatternN As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblPatternN As System.Windows.Forms.Label
    Friend WithEvents lblBlendMatchingPoints As System.Windows.Forms.Label
    Friend WithEvents chkBlendMatchingPoints As System.Windows.Forms.CheckBox
    Friend WithEvents cboDwellPattern As System.Windows.Forms.ComboBox
    Friend WithEvents lblDwellPattern As System.Windows.Forms.Label
    Friend WithEvents cboMatchCriteria As System.Windows.Forms.ComboBox
    Friend WithEvents lblMatchCriteria As System.Windows.Forms.Label
    Friend WithEvents lblDwellPatternDetails As System.Windows.Forms.Label
    Friend WithEvents gbMatchCriteria As System.Windows.Forms.GroupBox
    Friend WithEvents gbDwellPattern As System.Windows.Forms.GroupBox
    Friend WithEvents chkReversePattern As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPatternRotate As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMaxTrapDelta As MiveNex.Utilities.NumericTextBox
End Class
End Namespace
