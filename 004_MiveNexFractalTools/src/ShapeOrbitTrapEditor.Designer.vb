Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShapeOrbitTrapEditor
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
        Me.lblPeakAtHole = New System.Windows.Forms.Label
        Me.chkPeakAtHole = New System.Windows.Forms.CheckBox
        Me.lblHoleDetails = New System.Windows.Forms.Label
        Me.txtHole = New MiveNex.Utilities.NumericTextBox
        Me.lblHole = New System.Windows.Forms.Label
        Me.txtCenter = New MiveNex.FractalTools.ComplexExprTextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblCountDetails = New System.Windows.Forms.Label
        Me.txtCount = New MiveNex.Utilities.NumericTextBox
        Me.lblCount = New System.Windows.Forms.Label
        Me.lblRadialSpacingDetails = New System.Windows.Forms.Label
        Me.txtRadialSpacing = New MiveNex.Utilities.NumericTextBox
        Me.lblRadialSpacing = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.chkSolid = New System.Windows.Forms.CheckBox
        Me.lblLineWidthDetails = New System.Windows.Forms.Label
        Me.txtLineWidth = New MiveNex.Utilities.NumericTextBox
        Me.lblLineWidth = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtAngle = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboDirective = New System.Windows.Forms.ComboBox
        Me.gbShape2 = New System.Windows.Forms.GroupBox
        Me.shape2 = New MiveNex.FractalTools.ShapeTransformationEditor
        Me.gbShape1 = New System.Windows.Forms.GroupBox
        Me.shape1 = New MiveNex.FractalTools.ShapeTransformationEditor
        Me.gbMain.SuspendLayout()
        Me.gbShape2.SuspendLayout()
        Me.gbShape1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.lblPeakAtHole)
        Me.gbMain.Controls.Add(Me.chkPeakAtHole)
        Me.gbMain.Controls.Add(Me.lblHoleDetails)
        Me.gbMain.Controls.Add(Me.txtHole)
        Me.gbMain.Controls.Add(Me.lblHole)
        Me.gbMain.Controls.Add(Me.txtCenter)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.lblCountDetails)
        Me.gbMain.Controls.Add(Me.txtCount)
        Me.gbMain.Controls.Add(Me.lblCount)
        Me.gbMain.Controls.Add(Me.lblRadialSpacingDetails)
        Me.gbMain.Controls.Add(Me.txtRadialSpacing)
        Me.gbMain.Controls.Add(Me.lblRadialSpacing)
        Me.gbMain.Controls.Add(Me.Label13)
        Me.gbMain.Controls.Add(Me.chkSolid)
        Me.gbMain.Controls.Add(Me.lblLineWidthDetails)
        Me.gbMain.Controls.Add(Me.txtLineWidth)
        Me.gbMain.Controls.Add(Me.lblLineWidth)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.txtAngle)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.Label9)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.cboDirective)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 312)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Shape Orbit Trap"
        '
        'lblPeakAtHole
        '
        Me.lblPeakAtHole.AutoEllipsis = True
        Me.lblPeakAtHole.Location = New System.Drawing.Point(8, 152)
        Me.lblPeakAtHole.Name = "lblPeakAtHole"
        Me.lblPeakAtHole.Size = New System.Drawing.Size(152, 21)
        Me.lblPeakAtHole.TabIndex = 126
        Me.lblPeakAtHole.Text = "Peak At Hole:"
        Me.lblPeakAtHole.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkPeakAtHole
        '
        Me.chkPeakAtHole.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPeakAtHole.AutoEllipsis = True
        Me.chkPeakAtHole.Location = New System.Drawing.Point(168, 152)
        Me.chkPeakAtHole.Name = "chkPeakAtHole"
        Me.chkPeakAtHole.Size = New System.Drawing.Size(400, 21)
        Me.chkPeakAtHole.TabIndex = 4
        Me.chkPeakAtHole.Text = "Trap peak is located on the edge adjacent to the hole"
        '
        'lblHoleDetails
        '
        Me.lblHoleDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHoleDetails.AutoEllipsis = True
        Me.lblHoleDetails.Location = New System.Drawing.Point(256, 184)
        Me.lblHoleDetails.Name = "lblHoleDetails"
        Me.lblHoleDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblHoleDetails.TabIndex = 124
        Me.lblHoleDetails.Text = "Size of hole as a percent of trap size (0-1)"
        Me.lblHoleDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtHole
        '
        Me.txtHole.AllowMaxValue = False
        Me.txtHole.DefaultValue = 0.0!
        Me.txtHole.Location = New System.Drawing.Point(168, 184)
        Me.txtHole.MaxValue = 1.0!
        Me.txtHole.MinValue = 0.0!
        Me.txtHole.Name = "txtHole"
        Me.txtHole.Size = New System.Drawing.Size(80, 21)
        Me.txtHole.TabIndex = 5
        Me.txtHole.Text = "0"
        Me.txtHole.Value = 0.0!
        '
        'lblHole
        '
        Me.lblHole.AutoEllipsis = True
        Me.lblHole.Location = New System.Drawing.Point(8, 184)
        Me.lblHole.Name = "lblHole"
        Me.lblHole.Size = New System.Drawing.Size(152, 21)
        Me.lblHole.TabIndex = 122
        Me.lblHole.Text = "Hole:"
        Me.lblHole.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCenter
        '
        Me.txtCenter.Location = New System.Drawing.Point(168, 56)
        Me.txtCenter.Name = "txtCenter"
        Me.txtCenter.Size = New System.Drawing.Size(224, 21)
        Me.txtCenter.TabIndex = 1
        Me.txtCenter.Value = Nothing
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(400, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(168, 21)
        Me.Label4.TabIndex = 120
        Me.Label4.Text = "Trap center"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCountDetails
        '
        Me.lblCountDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCountDetails.AutoEllipsis = True
        Me.lblCountDetails.Location = New System.Drawing.Point(256, 216)
        Me.lblCountDetails.Name = "lblCountDetails"
        Me.lblCountDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblCountDetails.TabIndex = 77
        Me.lblCountDetails.Text = "Number of shapes to generate (> 0) "
        Me.lblCountDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCount
        '
        Me.txtCount.DefaultValue = 1.0!
        Me.txtCount.IntegerValue = True
        Me.txtCount.Location = New System.Drawing.Point(168, 216)
        Me.txtCount.MinValue = 1.0!
        Me.txtCount.Name = "txtCount"
        Me.txtCount.Size = New System.Drawing.Size(80, 21)
        Me.txtCount.TabIndex = 6
        Me.txtCount.Text = "1"
        Me.txtCount.Value = 1.0!
        '
        'lblCount
        '
        Me.lblCount.AutoEllipsis = True
        Me.lblCount.Location = New System.Drawing.Point(8, 216)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(152, 21)
        Me.lblCount.TabIndex = 75
        Me.lblCount.Text = "Count:"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRadialSpacingDetails
        '
        Me.lblRadialSpacingDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRadialSpacingDetails.AutoEllipsis = True
        Me.lblRadialSpacingDetails.Location = New System.Drawing.Point(256, 248)
        Me.lblRadialSpacingDetails.Name = "lblRadialSpacingDetails"
        Me.lblRadialSpacingDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblRadialSpacingDetails.TabIndex = 74
        Me.lblRadialSpacingDetails.Text = "Radial space between shapes (> 0)"
        Me.lblRadialSpacingDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRadialSpacing
        '
        Me.txtRadialSpacing.AllowMinValue = False
        Me.txtRadialSpacing.DefaultValue = 0.25!
        Me.txtRadialSpacing.Location = New System.Drawing.Point(168, 248)
        Me.txtRadialSpacing.MinValue = 0.0!
        Me.txtRadialSpacing.Name = "txtRadialSpacing"
        Me.txtRadialSpacing.Size = New System.Drawing.Size(80, 21)
        Me.txtRadialSpacing.TabIndex = 7
        Me.txtRadialSpacing.Text = "0.25"
        Me.txtRadialSpacing.Value = 0.25!
        '
        'lblRadialSpacing
        '
        Me.lblRadialSpacing.AutoEllipsis = True
        Me.lblRadialSpacing.Location = New System.Drawing.Point(8, 248)
        Me.lblRadialSpacing.Name = "lblRadialSpacing"
        Me.lblRadialSpacing.Size = New System.Drawing.Size(152, 21)
        Me.lblRadialSpacing.TabIndex = 72
        Me.lblRadialSpacing.Text = "Radial Spacing:"
        Me.lblRadialSpacing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(8, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 21)
        Me.Label13.TabIndex = 50
        Me.Label13.Text = "Solid:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSolid
        '
        Me.chkSolid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSolid.AutoEllipsis = True
        Me.chkSolid.Location = New System.Drawing.Point(168, 120)
        Me.chkSolid.Name = "chkSolid"
        Me.chkSolid.Size = New System.Drawing.Size(400, 21)
        Me.chkSolid.TabIndex = 3
        Me.chkSolid.Text = "Display shape as solid figure"
        '
        'lblLineWidthDetails
        '
        Me.lblLineWidthDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLineWidthDetails.AutoEllipsis = True
        Me.lblLineWidthDetails.Location = New System.Drawing.Point(256, 280)
        Me.lblLineWidthDetails.Name = "lblLineWidthDetails"
        Me.lblLineWidthDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblLineWidthDetails.TabIndex = 43
        Me.lblLineWidthDetails.Text = "Extent of trap on either side of curve (> 0)"
        Me.lblLineWidthDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLineWidth
        '
        Me.txtLineWidth.AllowMinValue = False
        Me.txtLineWidth.DefaultValue = 0.1!
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 280)
        Me.txtLineWidth.MinValue = 0.0!
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 8
        Me.txtLineWidth.Text = "0.1"
        Me.txtLineWidth.Value = 0.1!
        '
        'lblLineWidth
        '
        Me.lblLineWidth.AutoEllipsis = True
        Me.lblLineWidth.Location = New System.Drawing.Point(8, 280)
        Me.lblLineWidth.Name = "lblLineWidth"
        Me.lblLineWidth.Size = New System.Drawing.Size(152, 21)
        Me.lblLineWidth.TabIndex = 31
        Me.lblLineWidth.Text = "Line Width:"
        Me.lblLineWidth.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 21)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Trap angle"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Angle:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 56)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "Center:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboDirective
        '
        Me.cboDirective.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirective.Location = New System.Drawing.Point(168, 24)
        Me.cboDirective.Name = "cboDirective"
        Me.cboDirective.Size = New System.Drawing.Size(272, 21)
        Me.cboDirective.TabIndex = 0
        '
        'gbShape2
        '
        Me.gbShape2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbShape2.Controls.Add(Me.shape2)
        Me.gbShape2.Location = New System.Drawing.Point(0, 424)
        Me.gbShape2.Name = "gbShape2"
        Me.gbShape2.Size = New System.Drawing.Size(576, 96)
        Me.gbShape2.TabIndex = 2
        Me.gbShape2.TabStop = False
        Me.gbShape2.Text = "Shape 2"
        '
        'shape2
        '
        Me.shape2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.shape2.Location = New System.Drawing.Point(24, 24)
        Me.shape2.Name = "shape2"
        Me.shape2.Size = New System.Drawing.Size(544, 64)
        Me.shape2.TabIndex = 0
        '
        'gbShape1
        '
        Me.gbShape1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbShape1.Controls.Add(Me.shape1)
        Me.gbShape1.Location = New System.Drawing.Point(0, 320)
        Me.gbShape1.Name = "gbShape1"
        Me.gbShape1.Size = New System.Drawing.Size(576, 96)
        Me.gbShape1.TabIndex = 1
        Me.gbShape1.TabStop = False
        Me.gbShape1.Text = "Shape 1"
        '
        'shape1
        '
        Me.shape1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.shape1.Location = New System.Drawing.Point(24, 24)
        Me.shape1.Name = "shape1"
        Me.shape1.Size = New System.Drawing.Size(544, 64)
        Me.shape1.TabIndex = 0
        '
        'ShapeOrbitTrapEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.gbShape2)
        Me.Controls.Add(Me.gbShape1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ShapeOrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 530)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.gbShape2.ResumeLayout(False)
        Me.gbShape1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboDirective As System.Windows.Forms.ComboBox
    Friend WithEvents gbShape2 As System.Windows.Forms.GroupBox
    Friend WithEvents shape2 As MiveNex.FractalTools.ShapeTransformationEditor
    Friend WithEvents gbShape1 As System.Windows.Forms.GroupBox
    Friend WithEvents shape1 As MiveNex.FractalTools.ShapeTransformationEditor
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblLineWidth As System.Windows.Forms.Label
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblLineWidthDetails As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkSolid As System.Windows.Forms.CheckBox
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents lblRadialSpacingDetails As System.Windows.Forms.Label
    Friend WithEvents lblRadialSpacing As System.Windows.Forms.Label
    Friend WithEvents lblCountDetails As System.Windows.Forms.Label
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents txtCount As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtRadialSpacing As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtCenter As MiveNex.FractalTools.ComplexExprTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblHoleDetails As System.Windows.Forms.Label
    Friend WithEvents lblHole As System.Windows.Forms.Label
    Friend WithEvents txtHole As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblPeakAtHole As System.Windows.Forms.Label
    Friend WithEvents chkPeakAtHole As System.Windows.Forms.CheckBox
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox
End Class
End Namespace
