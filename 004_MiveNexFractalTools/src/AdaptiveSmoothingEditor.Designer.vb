Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdaptiveSmoothingEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents normalizationEditor As Global.MiveNex.FractalTools.OrbitalSampleNormalizationEditor
    Friend WithEvents lblWeight As System.Windows.Forms.Label
    Friend WithEvents lblPower As System.Windows.Forms.Label
    Friend WithEvents cboWeight As System.Windows.Forms.ComboBox
    Friend WithEvents chkActive As System.Windows.Forms.CheckBox
    Friend WithEvents txtPower As Global.MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents lblPowerDetails As System.Windows.Forms.Label
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.normalizationEditor = New Global.MiveNex.FractalTools.OrbitalSampleNormalizationEditor
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.lblType = New System.Windows.Forms.Label
        Me.cboType = New System.Windows.Forms.ComboBox
        Me.lblWeight = New System.Windows.Forms.Label
        Me.lblPower = New System.Windows.Forms.Label
        Me.cboWeight = New System.Windows.Forms.ComboBox
        Me.chkActive = New System.Windows.Forms.CheckBox
        Me.txtPower = New Global.MiveNex.Utilities.NumericTextBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.lblPowerDetails = New System.Windows.Forms.Label
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'normalizationEditor
        '
        Me.normalizationEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.normalizationEditor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.normalizationEditor.Location = New System.Drawing.Point(0, 160)
        Me.normalizationEditor.Name = "normalizationEditor"
        Me.normalizationEditor.Size = New System.Drawing.Size(576, 424)
        Me.normalizationEditor.TabIndex = 1
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.lblType)
        Me.gbMain.Controls.Add(Me.cboType)
        Me.gbMain.Controls.Add(Me.lblWeight)
        Me.gbMain.Controls.Add(Me.lblPower)
        Me.gbMain.Controls.Add(Me.cboWeight)
        Me.gbMain.Controls.Add(Me.chkActive)
        Me.gbMain.Controls.Add(Me.txtPower)
        Me.gbMain.Controls.Add(Me.Label38)
        Me.gbMain.Controls.Add(Me.lblPowerDetails)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 152)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Adaptive Smoothing"
        '
        'lblType
        '
        Me.lblType.AutoEllipsis = True
        Me.lblType.Location = New System.Drawing.Point(8, 56)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(152, 21)
        Me.lblType.TabIndex = 71
        Me.lblType.Text = "Type:"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(168, 56)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(272, 21)
        Me.cboType.TabIndex = 1
        '
        'lblWeight
        '
        Me.lblWeight.AutoEllipsis = True
        Me.lblWeight.Location = New System.Drawing.Point(8, 88)
        Me.lblWeight.Name = "lblWeight"
        Me.lblWeight.Size = New System.Drawing.Size(152, 21)
        Me.lblWeight.TabIndex = 69
        Me.lblWeight.Text = "Maximum Weight:"
        Me.lblWeight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPower
        '
        Me.lblPower.AutoEllipsis = True
        Me.lblPower.Location = New System.Drawing.Point(8, 120)
        Me.lblPower.Name = "lblPower"
        Me.lblPower.Size = New System.Drawing.Size(152, 21)
        Me.lblPower.TabIndex = 68
        Me.lblPower.Text = "Power:"
        Me.lblPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboWeight
        '
        Me.cboWeight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWeight.Location = New System.Drawing.Point(168, 88)
        Me.cboWeight.Name = "cboWeight"
        Me.cboWeight.Size = New System.Drawing.Size(272, 21)
        Me.cboWeight.TabIndex = 2
        '
        'chkActive
        '
        Me.chkActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkActive.AutoEllipsis = True
        Me.chkActive.Location = New System.Drawing.Point(168, 24)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(400, 21)
        Me.chkActive.TabIndex = 0
        Me.chkActive.Text = "Apply adaptive  smoothing based on normalized Count"
        '
        'txtPower
        '
        Me.txtPower.DefaultValue = 1.0!
        Me.txtPower.Location = New System.Drawing.Point(168, 120)
        Me.txtPower.MaxValue = 2.0!
        Me.txtPower.MinValue = 0.5!
        Me.txtPower.Name = "txtPower"
        Me.txtPower.Size = New System.Drawing.Size(80, 21)
        Me.txtPower.TabIndex = 3
        Me.txtPower.Text = "1"
        Me.txtPower.Value = 1.0!
        '
        'Label38
        '
        Me.Label38.AutoEllipsis = True
        Me.Label38.Location = New System.Drawing.Point(8, 24)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(152, 21)
        Me.Label38.TabIndex = 64
        Me.Label38.Text = "Active:"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPowerDetails
        '
        Me.lblPowerDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPowerDetails.AutoEllipsis = True
        Me.lblPowerDetails.Location = New System.Drawing.Point(256, 120)
        Me.lblPowerDetails.Name = "lblPowerDetails"
        Me.lblPowerDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblPowerDetails.TabIndex = 66
        Me.lblPowerDetails.Text = "0.5 (less smooth) to 2 (more smooth)"
        Me.lblPowerDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AdaptiveSmoothingEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.normalizationEditor)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "AdaptiveSmoothingEditor"
        Me.Size = New System.Drawing.Size(576, 592)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
