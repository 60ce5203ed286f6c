Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IsogonalPolygonOrbitTrapEditor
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
        Me.cboMergeMode = New System.Windows.Forms.ComboBox
        Me.lblMergeMode = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.chkAlternateAngle = New System.Windows.Forms.CheckBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.cboCornerStyle = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cboVertexCount = New System.Windows.Forms.ComboBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.txtShapeCount = New MiveNex.Utilities.NumericTextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.lblDescriptionC1 = New System.Windows.Forms.Label
        Me.txtC1 = New MiveNex.Utilities.NumericTextBox
        Me.lblC1 = New System.Windows.Forms.Label
        Me.lblDescriptionC0 = New System.Windows.Forms.Label
        Me.txtC0 = New MiveNex.Utilities.NumericTextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblDescriptionB = New System.Windows.Forms.Label
        Me.txtB = New MiveNex.Utilities.NumericTextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtRadius = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtCenter = New MiveNex.FractalTools.ComplexExprTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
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
        Me.gbMain.Controls.Add(Me.cboMergeMode)
        Me.gbMain.Controls.Add(Me.lblMergeMode)
        Me.gbMain.Controls.Add(Me.Label7)
        Me.gbMain.Controls.Add(Me.Label26)
        Me.gbMain.Controls.Add(Me.chkAlternateAngle)
        Me.gbMain.Controls.Add(Me.Label14)
        Me.gbMain.Controls.Add(Me.cboCornerStyle)
        Me.gbMain.Controls.Add(Me.Label5)
        Me.gbMain.Controls.Add(Me.cboVertexCount)
        Me.gbMain.Controls.Add(Me.Label21)
        Me.gbMain.Controls.Add(Me.txtShapeCount)
        Me.gbMain.Controls.Add(Me.Label22)
        Me.gbMain.Controls.Add(Me.lblDescriptionC1)
        Me.gbMain.Controls.Add(Me.txtC1)
        Me.gbMain.Controls.Add(Me.lblC1)
        Me.gbMain.Controls.Add(Me.lblDescriptionC0)
        Me.gbMain.Controls.Add(Me.txtC0)
        Me.gbMain.Controls.Add(Me.Label10)
        Me.gbMain.Controls.Add(Me.lblDescriptionB)
        Me.gbMain.Controls.Add(Me.txtB)
        Me.gbMain.Controls.Add(Me.Label17)
        Me.gbMain.Controls.Add(Me.Label15)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.txtRadius)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.txtCenter)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.Label13)
        Me.gbMain.Controls.Add(Me.Label11)
        Me.gbMain.Controls.Add(Me.txtAngle)
        Me.gbMain.Controls.Add(Me.Label12)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.txtLineWidth)
        Me.gbMain.Controls.Add(Me.Label6)
        Me.gbMain.Controls.Add(Me.Label9)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 472)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Isogonal Polygon Orbit Trap"
        '
        'cboMergeMode
        '
        Me.cboMergeMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMergeMode.Location = New System.Drawing.Point(168, 344)
        Me.cboMergeMode.Name = "cboMergeMode"
        Me.cboMergeMode.Size = New System.Drawing.Size(272, 21)
        Me.cboMergeMode.TabIndex = 190
        '
        'lblMergeMode
        '
        Me.lblMergeMode.AutoEllipsis = True
        Me.lblMergeMode.Location = New System.Drawing.Point(8, 344)
        Me.lblMergeMode.Name = "lblMergeMode"
        Me.lblMergeMode.Size = New System.Drawing.Size(152, 21)
        Me.lblMergeMode.TabIndex = 191
        Me.lblMergeMode.Text = "Merge Mode:"
        Me.lblMergeMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoEllipsis = True
        Me.Label7.BackColor = System.Drawing.Color.Cornsilk
        Me.Label7.Location = New System.Drawing.Point(168, 216)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(400, 21)
        Me.Label7.TabIndex = 189
        Me.Label7.Text = "Shape Options"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label26
        '
        Me.Label26.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label26.AutoEllipsis = True
        Me.Label26.BackColor = System.Drawing.Color.Cornsilk
        Me.Label26.Location = New System.Drawing.Point(168, 376)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(400, 21)
        Me.Label26.TabIndex = 188
        Me.Label26.Text = "Trap Options"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAlternateAngle
        '
        Me.chkAlternateAngle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAlternateAngle.AutoEllipsis = True
        Me.chkAlternateAngle.Location = New System.Drawing.Point(168, 408)
        Me.chkAlternateAngle.Name = "chkAlternateAngle"
        Me.chkAlternateAngle.Size = New System.Drawing.Size(400, 21)
        Me.chkAlternateAngle.TabIndex = 9
        Me.chkAlternateAngle.Text = "Use alternate angle calculation"
        '
        'Label14
        '
        Me.Label14.AutoEllipsis = True
        Me.Label14.Location = New System.Drawing.Point(8, 408)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(152, 21)
        Me.Label14.TabIndex = 186
        Me.Label14.Text = "Alternate Angle:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboCornerStyle
        '
        Me.cboCornerStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCornerStyle.Location = New System.Drawing.Point(168, 120)
        Me.cboCornerStyle.Name = "cboCornerStyle"
        Me.cboCornerStyle.Size = New System.Drawing.Size(272, 21)
        Me.cboCornerStyle.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(256, 152)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(312, 21)
        Me.Label5.TabIndex = 157
        Me.Label5.Text = "Number of verticies"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboVertexCount
        '
        Me.cboVertexCount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVertexCount.Location = New System.Drawing.Point(168, 152)
        Me.cboVertexCount.Name = "cboVertexCount"
        Me.cboVertexCount.Size = New System.Drawing.Size(80, 21)
        Me.cboVertexCount.TabIndex = 4
        '
        'Label21
        '
        Me.Label21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(256, 248)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(312, 21)
        Me.Label21.TabIndex = 155
        Me.Label21.Text = "Number of shapes to generate (1 - 255)"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtShapeCount
        '
        Me.txtShapeCount.DefaultValue = 1.0!
        Me.txtShapeCount.IntegerValue = True
        Me.txtShapeCount.Location = New System.Drawing.Point(168, 248)
        Me.txtShapeCount.MaxValue = 255.0!
        Me.txtShapeCount.MinValue = 1.0!
        Me.txtShapeCount.Name = "txtShapeCount"
        Me.txtShapeCount.Size = New System.Drawing.Size(80, 21)
        Me.txtShapeCount.TabIndex = 6
        Me.txtShapeCount.Text = "1"
        Me.txtShapeCount.Value = 1.0!
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(8, 248)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 21)
        Me.Label22.TabIndex = 153
        Me.Label22.Text = "Shape Count:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDescriptionC1
        '
        Me.lblDescriptionC1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescriptionC1.AutoEllipsis = True
        Me.lblDescriptionC1.Location = New System.Drawing.Point(256, 312)
        Me.lblDescriptionC1.Name = "lblDescriptionC1"
        Me.lblDescriptionC1.Size = New System.Drawing.Size(312, 21)
        Me.lblDescriptionC1.TabIndex = 152
        Me.lblDescriptionC1.Text = "Shape of last polygon (0 <= shape <= N/4)"
        Me.lblDescriptionC1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtC1
        '
        Me.txtC1.AllowMaxValue = False
        Me.txtC1.AllowMinValue = False
        Me.txtC1.DefaultValue = 0.0!
        Me.txtC1.Location = New System.Drawing.Point(168, 312)
        Me.txtC1.MinValue = 0.0!
        Me.txtC1.Name = "txtC1"
        Me.txtC1.Size = New System.Drawing.Size(80, 21)
        Me.txtC1.TabIndex = 8
        Me.txtC1.Text = "0"
        Me.txtC1.Value = 0.0!
        '
        'lblC1
        '
        Me.lblC1.AutoEllipsis = True
        Me.lblC1.Location = New System.Drawing.Point(8, 312)
        Me.lblC1.Name = "lblC1"
        Me.lblC1.Size = New System.Drawing.Size(152, 21)
        Me.lblC1.TabIndex = 150
        Me.lblC1.Text = "Ending Shape:"
        Me.lblC1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDescriptionC0
        '
        Me.lblDescriptionC0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescriptionC0.AutoEllipsis = True
        Me.lblDescriptionC0.Location = New System.Drawing.Point(256, 280)
        Me.lblDescriptionC0.Name = "lblDescriptionC0"
        Me.lblDescriptionC0.Size = New System.Drawing.Size(312, 21)
        Me.lblDescriptionC0.TabIndex = 149
        Me.lblDescriptionC0.Text = "Shape of first polygon (0 <= shape <= N/4)"
        Me.lblDescriptionC0.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtC0
        '
        Me.txtC0.AllowMaxValue = False
        Me.txtC0.AllowMinValue = False
        Me.txtC0.DefaultValue = 0.0!
        Me.txtC0.Location = New System.Drawing.Point(168, 280)
        Me.txtC0.MinValue = 0.0!
        Me.txtC0.Name = "txtC0"
        Me.txtC0.Size = New System.Drawing.Size(80, 21)
        Me.txtC0.TabIndex = 7
        Me.txtC0.Text = "0"
        Me.txtC0.Value = 0.0!
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 280)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 147
        Me.Label10.Text = "Starting Shape:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDescriptionB
        '
        Me.lblDescriptionB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescriptionB.AutoEllipsis = True
        Me.lblDescriptionB.Location = New System.Drawing.Point(256, 184)
        Me.lblDescriptionB.Name = "lblDescriptionB"
        Me.lblDescriptionB.Size = New System.Drawing.Size(312, 21)
        Me.lblDescriptionB.TabIndex = 146
        Me.lblDescriptionB.Text = "Which set to use (1 <= index <= MAX)"
        Me.lblDescriptionB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtB
        '
        Me.txtB.DefaultValue = 1.0!
        Me.txtB.IntegerValue = True
        Me.txtB.Location = New System.Drawing.Point(168, 184)
        Me.txtB.MaxValue = 255.0!
        Me.txtB.MinValue = 1.0!
        Me.txtB.Name = "txtB"
        Me.txtB.Size = New System.Drawing.Size(80, 21)
        Me.txtB.TabIndex = 5
        Me.txtB.Text = "1"
        Me.txtB.Value = 1.0!
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(8, 184)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 21)
        Me.Label17.TabIndex = 144
        Me.Label17.Text = "Polygon Set Index:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.AutoEllipsis = True
        Me.Label15.Location = New System.Drawing.Point(8, 152)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(152, 21)
        Me.Label15.TabIndex = 141
        Me.Label15.Text = "Vertex Count:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 21)
        Me.Label1.TabIndex = 140
        Me.Label1.Text = "Trap radius (> 0)"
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
        Me.Label3.TabIndex = 138
        Me.Label3.Text = "Raidus:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(8, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 21)
        Me.Label13.TabIndex = 48
        Me.Label13.Text = "Corner Style:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.Label4.Location = New System.Drawing.Point(256, 440)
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
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 440)
        Me.txtLineWidth.MinValue = 0.0!
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 10
        Me.txtLineWidth.Text = "0.025"
        Me.txtLineWidth.Value = 0.025!
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 440)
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
        'IsogonalPolygonOrbitTrapEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "IsogonalPolygonOrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 481)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents txtCenter As MiveNex.FractalTools.ComplexExprTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRadius As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtB As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtC0 As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblDescriptionC0 As System.Windows.Forms.Label
    Friend WithEvents lblDescriptionB As System.Windows.Forms.Label
    Friend WithEvents lblC1 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtC1 As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtShapeCount As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblDescriptionC1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboVertexCount As System.Windows.Forms.ComboBox
    Friend WithEvents cboCornerStyle As System.Windows.Forms.ComboBox
    Friend WithEvents chkAlternateAngle As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboMergeMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblMergeMode As System.Windows.Forms.Label
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox
End Class
End Namespace
