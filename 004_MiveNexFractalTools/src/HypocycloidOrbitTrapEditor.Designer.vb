Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HypocycloidOrbitTrapEditor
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
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.chkAlternateAngle = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.txtCurves = New MiveNex.Utilities.NumericTextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.lblK1Details = New System.Windows.Forms.Label
        Me.txtK1 = New MiveNex.Utilities.NumericTextBox
        Me.lblK1 = New System.Windows.Forms.Label
        Me.lblDescriptionC = New System.Windows.Forms.Label
        Me.txtK0 = New MiveNex.Utilities.NumericTextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtPointStep = New MiveNex.Utilities.NumericTextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtCenter = New MiveNex.FractalTools.ComplexExprTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtDelta = New MiveNex.Utilities.NumericTextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtPoints = New MiveNex.Utilities.NumericTextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtRevolutions = New MiveNex.Utilities.NumericTextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtCusps = New MiveNex.Utilities.NumericTextBox
        Me.Label15 = New System.Windows.Forms.Label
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
        Me.gbMain.Controls.Add(Me.cboMergeMode)
        Me.gbMain.Controls.Add(Me.lblMergeMode)
        Me.gbMain.Controls.Add(Me.Label26)
        Me.gbMain.Controls.Add(Me.Label25)
        Me.gbMain.Controls.Add(Me.Label24)
        Me.gbMain.Controls.Add(Me.chkAlternateAngle)
        Me.gbMain.Controls.Add(Me.Label5)
        Me.gbMain.Controls.Add(Me.Label21)
        Me.gbMain.Controls.Add(Me.txtCurves)
        Me.gbMain.Controls.Add(Me.Label22)
        Me.gbMain.Controls.Add(Me.lblK1Details)
        Me.gbMain.Controls.Add(Me.txtK1)
        Me.gbMain.Controls.Add(Me.lblK1)
        Me.gbMain.Controls.Add(Me.lblDescriptionC)
        Me.gbMain.Controls.Add(Me.txtK0)
        Me.gbMain.Controls.Add(Me.Label23)
        Me.gbMain.Controls.Add(Me.Label7)
        Me.gbMain.Controls.Add(Me.txtPointStep)
        Me.gbMain.Controls.Add(Me.Label8)
        Me.gbMain.Controls.Add(Me.txtCenter)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.Label19)
        Me.gbMain.Controls.Add(Me.txtDelta)
        Me.gbMain.Controls.Add(Me.Label20)
        Me.gbMain.Controls.Add(Me.Label13)
        Me.gbMain.Controls.Add(Me.txtPoints)
        Me.gbMain.Controls.Add(Me.Label18)
        Me.gbMain.Controls.Add(Me.Label16)
        Me.gbMain.Controls.Add(Me.txtRevolutions)
        Me.gbMain.Controls.Add(Me.Label17)
        Me.gbMain.Controls.Add(Me.Label14)
        Me.gbMain.Controls.Add(Me.txtCusps)
        Me.gbMain.Controls.Add(Me.Label15)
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
        Me.gbMain.Size = New System.Drawing.Size(576, 568)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Hypocycloid Orbit Trap"
        '
        'cboMergeMode
        '
        Me.cboMergeMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMergeMode.Location = New System.Drawing.Point(168, 440)
        Me.cboMergeMode.Name = "cboMergeMode"
        Me.cboMergeMode.Size = New System.Drawing.Size(272, 21)
        Me.cboMergeMode.TabIndex = 194
        '
        'lblMergeMode
        '
        Me.lblMergeMode.AutoEllipsis = True
        Me.lblMergeMode.Location = New System.Drawing.Point(8, 440)
        Me.lblMergeMode.Name = "lblMergeMode"
        Me.lblMergeMode.Size = New System.Drawing.Size(152, 21)
        Me.lblMergeMode.TabIndex = 195
        Me.lblMergeMode.Text = "Merge Mode:"
        Me.lblMergeMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label26
        '
        Me.Label26.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label26.AutoEllipsis = True
        Me.Label26.BackColor = System.Drawing.Color.Cornsilk
        Me.Label26.Location = New System.Drawing.Point(168, 472)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(400, 21)
        Me.Label26.TabIndex = 189
        Me.Label26.Text = "Trap Options"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label25
        '
        Me.Label25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label25.AutoEllipsis = True
        Me.Label25.BackColor = System.Drawing.Color.Cornsilk
        Me.Label25.Location = New System.Drawing.Point(168, 312)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(400, 21)
        Me.Label25.TabIndex = 188
        Me.Label25.Text = "Parallel Curve Options"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label24
        '
        Me.Label24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label24.AutoEllipsis = True
        Me.Label24.BackColor = System.Drawing.Color.Cornsilk
        Me.Label24.Location = New System.Drawing.Point(168, 216)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(400, 21)
        Me.Label24.TabIndex = 187
        Me.Label24.Text = "Polygon Options"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAlternateAngle
        '
        Me.chkAlternateAngle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAlternateAngle.AutoEllipsis = True
        Me.chkAlternateAngle.Location = New System.Drawing.Point(168, 504)
        Me.chkAlternateAngle.Name = "chkAlternateAngle"
        Me.chkAlternateAngle.Size = New System.Drawing.Size(400, 21)
        Me.chkAlternateAngle.TabIndex = 11
        Me.chkAlternateAngle.Text = "Use alternate angle calculation"
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 504)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 186
        Me.Label5.Text = "Alternate Angle:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(256, 344)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(312, 21)
        Me.Label21.TabIndex = 182
        Me.Label21.Text = "Number of curves to generate (1 - 255)"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCurves
        '
        Me.txtCurves.DefaultValue = 1.0!
        Me.txtCurves.IntegerValue = True
        Me.txtCurves.Location = New System.Drawing.Point(168, 344)
        Me.txtCurves.MaxValue = 255.0!
        Me.txtCurves.MinValue = 1.0!
        Me.txtCurves.Name = "txtCurves"
        Me.txtCurves.Size = New System.Drawing.Size(80, 21)
        Me.txtCurves.TabIndex = 8
        Me.txtCurves.Text = "1"
        Me.txtCurves.Value = 1.0!
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(8, 344)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 21)
        Me.Label22.TabIndex = 180
        Me.Label22.Text = "Curve Count:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblK1Details
        '
        Me.lblK1Details.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblK1Details.AutoEllipsis = True
        Me.lblK1Details.Location = New System.Drawing.Point(256, 408)
        Me.lblK1Details.Name = "lblK1Details"
        Me.lblK1Details.Size = New System.Drawing.Size(312, 21)
        Me.lblK1Details.TabIndex = 179
        Me.lblK1Details.Text = "Offset of last curve in set"
        Me.lblK1Details.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtK1
        '
        Me.txtK1.AllowMaxValue = False
        Me.txtK1.AllowMinValue = False
        Me.txtK1.DefaultValue = 0.0!
        Me.txtK1.Location = New System.Drawing.Point(168, 408)
        Me.txtK1.Name = "txtK1"
        Me.txtK1.Size = New System.Drawing.Size(80, 21)
        Me.txtK1.TabIndex = 10
        Me.txtK1.Text = "0"
        Me.txtK1.Value = 0.0!
        '
        'lblK1
        '
        Me.lblK1.AutoEllipsis = True
        Me.lblK1.Location = New System.Drawing.Point(8, 408)
        Me.lblK1.Name = "lblK1"
        Me.lblK1.Size = New System.Drawing.Size(152, 21)
        Me.lblK1.TabIndex = 177
        Me.lblK1.Text = "Ending Offset:"
        Me.lblK1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDescriptionC
        '
        Me.lblDescriptionC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescriptionC.AutoEllipsis = True
        Me.lblDescriptionC.Location = New System.Drawing.Point(256, 376)
        Me.lblDescriptionC.Name = "lblDescriptionC"
        Me.lblDescriptionC.Size = New System.Drawing.Size(312, 21)
        Me.lblDescriptionC.TabIndex = 176
        Me.lblDescriptionC.Text = "Offset of first curve in set"
        Me.lblDescriptionC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtK0
        '
        Me.txtK0.AllowMaxValue = False
        Me.txtK0.AllowMinValue = False
        Me.txtK0.DefaultValue = 0.0!
        Me.txtK0.Location = New System.Drawing.Point(168, 376)
        Me.txtK0.Name = "txtK0"
        Me.txtK0.Size = New System.Drawing.Size(80, 21)
        Me.txtK0.TabIndex = 9
        Me.txtK0.Text = "0"
        Me.txtK0.Value = 0.0!
        '
        'Label23
        '
        Me.Label23.AutoEllipsis = True
        Me.Label23.Location = New System.Drawing.Point(8, 376)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(152, 21)
        Me.Label23.TabIndex = 174
        Me.Label23.Text = "Starting Offset:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(256, 280)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(312, 21)
        Me.Label7.TabIndex = 128
        Me.Label7.Text = "Use 1 - normal polygon, > 1 - star polygon"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPointStep
        '
        Me.txtPointStep.DefaultValue = 1.0!
        Me.txtPointStep.IntegerValue = True
        Me.txtPointStep.Location = New System.Drawing.Point(168, 280)
        Me.txtPointStep.MaxValue = 4000.0!
        Me.txtPointStep.MinValue = 1.0!
        Me.txtPointStep.Name = "txtPointStep"
        Me.txtPointStep.Size = New System.Drawing.Size(80, 21)
        Me.txtPointStep.TabIndex = 7
        Me.txtPointStep.Text = "1"
        Me.txtPointStep.Value = 1.0!
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(8, 280)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 21)
        Me.Label8.TabIndex = 126
        Me.Label8.Text = "Point Step:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'Label19
        '
        Me.Label19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label19.AutoEllipsis = True
        Me.Label19.Location = New System.Drawing.Point(256, 184)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(312, 21)
        Me.Label19.TabIndex = 63
        Me.Label19.Text = "Size of loop (1 - no loop, > 1 - size of loop)"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDelta
        '
        Me.txtDelta.DefaultValue = 1.0!
        Me.txtDelta.Location = New System.Drawing.Point(168, 184)
        Me.txtDelta.MinValue = 1.0!
        Me.txtDelta.Name = "txtDelta"
        Me.txtDelta.Size = New System.Drawing.Size(80, 21)
        Me.txtDelta.TabIndex = 5
        Me.txtDelta.Text = "1"
        Me.txtDelta.Value = 1.0!
        '
        'Label20
        '
        Me.Label20.AutoEllipsis = True
        Me.Label20.Location = New System.Drawing.Point(8, 184)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(152, 21)
        Me.Label20.TabIndex = 61
        Me.Label20.Text = "Delta:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(256, 248)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(312, 21)
        Me.Label13.TabIndex = 60
        Me.Label13.Text = "Number of points used to form curve (4 - 4000)"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPoints
        '
        Me.txtPoints.DefaultValue = 200.0!
        Me.txtPoints.IntegerValue = True
        Me.txtPoints.Location = New System.Drawing.Point(168, 248)
        Me.txtPoints.MaxValue = 4000.0!
        Me.txtPoints.MinValue = 4.0!
        Me.txtPoints.Name = "txtPoints"
        Me.txtPoints.Size = New System.Drawing.Size(80, 21)
        Me.txtPoints.TabIndex = 6
        Me.txtPoints.Text = "200"
        Me.txtPoints.Value = 200.0!
        '
        'Label18
        '
        Me.Label18.AutoEllipsis = True
        Me.Label18.Location = New System.Drawing.Point(8, 248)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(152, 21)
        Me.Label18.TabIndex = 58
        Me.Label18.Text = "Point Count:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoEllipsis = True
        Me.Label16.Location = New System.Drawing.Point(256, 152)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(312, 21)
        Me.Label16.TabIndex = 57
        Me.Label16.Text = "Number of revolutions (1 - 255)"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRevolutions
        '
        Me.txtRevolutions.DefaultValue = 1.0!
        Me.txtRevolutions.IntegerValue = True
        Me.txtRevolutions.Location = New System.Drawing.Point(168, 152)
        Me.txtRevolutions.MaxValue = 255.0!
        Me.txtRevolutions.MinValue = 1.0!
        Me.txtRevolutions.Name = "txtRevolutions"
        Me.txtRevolutions.Size = New System.Drawing.Size(80, 21)
        Me.txtRevolutions.TabIndex = 4
        Me.txtRevolutions.Text = "1"
        Me.txtRevolutions.Value = 1.0!
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(8, 152)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 21)
        Me.Label17.TabIndex = 55
        Me.Label17.Text = "Revolutions:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label14.AutoEllipsis = True
        Me.Label14.Location = New System.Drawing.Point(256, 120)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(312, 21)
        Me.Label14.TabIndex = 54
        Me.Label14.Text = "Number of cusps (1 - 255)"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCusps
        '
        Me.txtCusps.DefaultValue = 3.0!
        Me.txtCusps.IntegerValue = True
        Me.txtCusps.Location = New System.Drawing.Point(168, 120)
        Me.txtCusps.MaxValue = 255.0!
        Me.txtCusps.MinValue = 1.0!
        Me.txtCusps.Name = "txtCusps"
        Me.txtCusps.Size = New System.Drawing.Size(80, 21)
        Me.txtCusps.TabIndex = 3
        Me.txtCusps.Text = "3"
        Me.txtCusps.Value = 3.0!
        '
        'Label15
        '
        Me.Label15.AutoEllipsis = True
        Me.Label15.Location = New System.Drawing.Point(8, 120)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(152, 21)
        Me.Label15.TabIndex = 52
        Me.Label15.Text = "Cusps:"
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
        Me.Label1.TabIndex = 51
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
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Raidus:"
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
        Me.Label4.Location = New System.Drawing.Point(256, 536)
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
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 536)
        Me.txtLineWidth.MinValue = 0.0!
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 12
        Me.txtLineWidth.Text = "0.025"
        Me.txtLineWidth.Value = 0.025!
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 536)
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
        'HypocycloidOrbitTrapEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "HypocycloidOrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 579)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtDelta As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtPoints As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtRevolutions As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtCusps As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRadius As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents txtCenter As ComplexExprTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPointStep As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtCurves As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblK1Details As System.Windows.Forms.Label
    Friend WithEvents txtK1 As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblK1 As System.Windows.Forms.Label
    Friend WithEvents lblDescriptionC As System.Windows.Forms.Label
    Friend WithEvents txtK0 As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents chkAlternateAngle As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents cboMergeMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblMergeMode As System.Windows.Forms.Label
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox
End Class
End Namespace
