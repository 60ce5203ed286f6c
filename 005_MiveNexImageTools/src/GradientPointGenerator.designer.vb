<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GradientPointGenerator
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gbGeneral As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblCenterLocation As System.Windows.Forms.Label
    Friend WithEvents cboGradientStyle As System.Windows.Forms.ComboBox
    Friend WithEvents numCenterLocation As Utilities.NumericUpDownEx
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents numCount As Utilities.NumericUpDownEx
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblShadowLightnessAdjustment As System.Windows.Forms.Label
    Friend WithEvents lblShadowSaturationAdjustment As System.Windows.Forms.Label
    Friend WithEvents numShadowLightnessAdjustment As Utilities.NumericUpDownEx
    Friend WithEvents numShadowSaturationAdjustment As Utilities.NumericUpDownEx
    Friend WithEvents lblShadowHueAdjustmentDetails As System.Windows.Forms.Label
    Friend WithEvents lblShadowHueAdjustment As System.Windows.Forms.Label
    Friend WithEvents numShadowHueAdjustment As Utilities.NumericUpDownEx
    Friend WithEvents lblCenterLocationDetails As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblShadowSaturationAdjustmentDetails As System.Windows.Forms.Label
    Friend WithEvents lblShadowLightnessAdjustmentDetails As System.Windows.Forms.Label
    Friend WithEvents lblHighlight As System.Windows.Forms.Label
    Friend WithEvents chkHighlight As System.Windows.Forms.CheckBox
    Friend WithEvents lblHighlightWidthDetails As System.Windows.Forms.Label
    Friend WithEvents numHighlightWidth As Utilities.NumericUpDownEx
    Friend WithEvents lblHighlightWidth As System.Windows.Forms.Label
    Friend WithEvents lblHighlightPowerDetails As System.Windows.Forms.Label
    Friend WithEvents numHighlightPower As Utilities.NumericUpDownEx
    Friend WithEvents lblHighlightPower As System.Windows.Forms.Label
    Friend WithEvents chkCenterReflection As System.Windows.Forms.CheckBox
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents lblCenterReflection As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbGeneral = New System.Windows.Forms.GroupBox()
        Me.chkCenterReflection = New System.Windows.Forms.CheckBox()
        Me.lblCenterReflection = New System.Windows.Forms.Label()
        Me.lblHighlight = New System.Windows.Forms.Label()
        Me.chkHighlight = New System.Windows.Forms.CheckBox()
        Me.lblHighlightWidthDetails = New System.Windows.Forms.Label()
        Me.numHighlightWidth = New MiveNex.Utilities.NumericUpDownEx()
        Me.lblHighlightWidth = New System.Windows.Forms.Label()
        Me.lblHighlightPowerDetails = New System.Windows.Forms.Label()
        Me.numHighlightPower = New MiveNex.Utilities.NumericUpDownEx()
        Me.lblHighlightPower = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblCenterLocationDetails = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numCount = New MiveNex.Utilities.NumericUpDownEx()
        Me.cboGradientStyle = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCenterLocation = New System.Windows.Forms.Label()
        Me.numCenterLocation = New MiveNex.Utilities.NumericUpDownEx()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblShadowLightnessAdjustmentDetails = New System.Windows.Forms.Label()
        Me.lblShadowSaturationAdjustmentDetails = New System.Windows.Forms.Label()
        Me.lblShadowHueAdjustmentDetails = New System.Windows.Forms.Label()
        Me.lblShadowHueAdjustment = New System.Windows.Forms.Label()
        Me.numShadowHueAdjustment = New MiveNex.Utilities.NumericUpDownEx()
        Me.lblShadowLightnessAdjustment = New System.Windows.Forms.Label()
        Me.lblShadowSaturationAdjustment = New System.Windows.Forms.Label()
        Me.numShadowLightnessAdjustment = New MiveNex.Utilities.NumericUpDownEx()
        Me.numShadowSaturationAdjustment = New MiveNex.Utilities.NumericUpDownEx()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.gbGeneral.SuspendLayout()
        CType(Me.numHighlightWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHighlightPower, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCenterLocation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numShadowHueAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numShadowLightnessAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numShadowSaturationAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbGeneral
        '
        Me.gbGeneral.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbGeneral.Controls.Add(Me.chkCenterReflection)
        Me.gbGeneral.Controls.Add(Me.lblCenterReflection)
        Me.gbGeneral.Controls.Add(Me.lblHighlight)
        Me.gbGeneral.Controls.Add(Me.chkHighlight)
        Me.gbGeneral.Controls.Add(Me.lblHighlightWidthDetails)
        Me.gbGeneral.Controls.Add(Me.numHighlightWidth)
        Me.gbGeneral.Controls.Add(Me.lblHighlightWidth)
        Me.gbGeneral.Controls.Add(Me.lblHighlightPowerDetails)
        Me.gbGeneral.Controls.Add(Me.numHighlightPower)
        Me.gbGeneral.Controls.Add(Me.lblHighlightPower)
        Me.gbGeneral.Controls.Add(Me.Label7)
        Me.gbGeneral.Controls.Add(Me.lblCenterLocationDetails)
        Me.gbGeneral.Controls.Add(Me.Label2)
        Me.gbGeneral.Controls.Add(Me.numCount)
        Me.gbGeneral.Controls.Add(Me.cboGradientStyle)
        Me.gbGeneral.Controls.Add(Me.Label1)
        Me.gbGeneral.Controls.Add(Me.lblCenterLocation)
        Me.gbGeneral.Controls.Add(Me.numCenterLocation)
        Me.gbGeneral.Location = New System.Drawing.Point(8, 8)
        Me.gbGeneral.Name = "gbGeneral"
        Me.gbGeneral.Size = New System.Drawing.Size(536, 248)
        Me.gbGeneral.TabIndex = 0
        Me.gbGeneral.TabStop = False
        Me.gbGeneral.Text = "General"
        '
        'chkCenterReflection
        '
        Me.chkCenterReflection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCenterReflection.AutoEllipsis = True
        Me.chkCenterReflection.Location = New System.Drawing.Point(168, 120)
        Me.chkCenterReflection.Name = "chkCenterReflection"
        Me.chkCenterReflection.Size = New System.Drawing.Size(360, 21)
        Me.chkCenterReflection.TabIndex = 3
        Me.chkCenterReflection.Text = "Reflect alternate items about center"
        '
        'lblCenterReflection
        '
        Me.lblCenterReflection.AutoEllipsis = True
        Me.lblCenterReflection.Location = New System.Drawing.Point(8, 120)
        Me.lblCenterReflection.Name = "lblCenterReflection"
        Me.lblCenterReflection.Size = New System.Drawing.Size(152, 21)
        Me.lblCenterReflection.TabIndex = 34
        Me.lblCenterReflection.Text = "Center Reflection:"
        Me.lblCenterReflection.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblHighlight
        '
        Me.lblHighlight.AutoEllipsis = True
        Me.lblHighlight.Location = New System.Drawing.Point(8, 152)
        Me.lblHighlight.Name = "lblHighlight"
        Me.lblHighlight.Size = New System.Drawing.Size(152, 21)
        Me.lblHighlight.TabIndex = 29
        Me.lblHighlight.Text = "Highlight:"
        Me.lblHighlight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkHighlight
        '
        Me.chkHighlight.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkHighlight.AutoEllipsis = True
        Me.chkHighlight.Location = New System.Drawing.Point(168, 152)
        Me.chkHighlight.Name = "chkHighlight"
        Me.chkHighlight.Size = New System.Drawing.Size(360, 21)
        Me.chkHighlight.TabIndex = 4
        Me.chkHighlight.Text = "Display peak highlights"
        '
        'lblHighlightWidthDetails
        '
        Me.lblHighlightWidthDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHighlightWidthDetails.AutoEllipsis = True
        Me.lblHighlightWidthDetails.Location = New System.Drawing.Point(256, 184)
        Me.lblHighlightWidthDetails.Name = "lblHighlightWidthDetails"
        Me.lblHighlightWidthDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblHighlightWidthDetails.TabIndex = 27
        Me.lblHighlightWidthDetails.Text = "% of item width (1 to 99)"
        Me.lblHighlightWidthDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'numHighlightWidth
        '
        Me.numHighlightWidth.Location = New System.Drawing.Point(168, 184)
        Me.numHighlightWidth.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.numHighlightWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numHighlightWidth.Name = "numHighlightWidth"
        Me.numHighlightWidth.Size = New System.Drawing.Size(80, 21)
        Me.numHighlightWidth.TabIndex = 5
        Me.numHighlightWidth.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'lblHighlightWidth
        '
        Me.lblHighlightWidth.AutoEllipsis = True
        Me.lblHighlightWidth.Location = New System.Drawing.Point(8, 184)
        Me.lblHighlightWidth.Name = "lblHighlightWidth"
        Me.lblHighlightWidth.Size = New System.Drawing.Size(152, 21)
        Me.lblHighlightWidth.TabIndex = 26
        Me.lblHighlightWidth.Text = "Highlight Width:"
        Me.lblHighlightWidth.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblHighlightPowerDetails
        '
        Me.lblHighlightPowerDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHighlightPowerDetails.AutoEllipsis = True
        Me.lblHighlightPowerDetails.Location = New System.Drawing.Point(256, 216)
        Me.lblHighlightPowerDetails.Name = "lblHighlightPowerDetails"
        Me.lblHighlightPowerDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblHighlightPowerDetails.TabIndex = 24
        Me.lblHighlightPowerDetails.Text = "(0 to 100)"
        Me.lblHighlightPowerDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'numHighlightPower
        '
        Me.numHighlightPower.Location = New System.Drawing.Point(168, 216)
        Me.numHighlightPower.Name = "numHighlightPower"
        Me.numHighlightPower.Size = New System.Drawing.Size(80, 21)
        Me.numHighlightPower.TabIndex = 6
        Me.numHighlightPower.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'lblHighlightPower
        '
        Me.lblHighlightPower.AutoEllipsis = True
        Me.lblHighlightPower.Location = New System.Drawing.Point(8, 216)
        Me.lblHighlightPower.Name = "lblHighlightPower"
        Me.lblHighlightPower.Size = New System.Drawing.Size(152, 21)
        Me.lblHighlightPower.TabIndex = 23
        Me.lblHighlightPower.Text = "Highlight Power:"
        Me.lblHighlightPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(256, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(272, 21)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Number of colors (1 to 20)"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCenterLocationDetails
        '
        Me.lblCenterLocationDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCenterLocationDetails.AutoEllipsis = True
        Me.lblCenterLocationDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblCenterLocationDetails.Name = "lblCenterLocationDetails"
        Me.lblCenterLocationDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblCenterLocationDetails.TabIndex = 14
        Me.lblCenterLocationDetails.Text = "% of item width (1 to 99)"
        Me.lblCenterLocationDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Count:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numCount
        '
        Me.numCount.Location = New System.Drawing.Point(168, 56)
        Me.numCount.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.numCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCount.Name = "numCount"
        Me.numCount.Size = New System.Drawing.Size(80, 21)
        Me.numCount.TabIndex = 1
        Me.numCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cboGradientStyle
        '
        Me.cboGradientStyle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboGradientStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGradientStyle.Location = New System.Drawing.Point(168, 24)
        Me.cboGradientStyle.Name = "cboGradientStyle"
        Me.cboGradientStyle.Size = New System.Drawing.Size(360, 21)
        Me.cboGradientStyle.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Gradient Style:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCenterLocation
        '
        Me.lblCenterLocation.AutoEllipsis = True
        Me.lblCenterLocation.Location = New System.Drawing.Point(8, 88)
        Me.lblCenterLocation.Name = "lblCenterLocation"
        Me.lblCenterLocation.Size = New System.Drawing.Size(152, 21)
        Me.lblCenterLocation.TabIndex = 3
        Me.lblCenterLocation.Text = "Center Location:"
        Me.lblCenterLocation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numCenterLocation
        '
        Me.numCenterLocation.Location = New System.Drawing.Point(168, 88)
        Me.numCenterLocation.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.numCenterLocation.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCenterLocation.Name = "numCenterLocation"
        Me.numCenterLocation.Size = New System.Drawing.Size(80, 21)
        Me.numCenterLocation.TabIndex = 2
        Me.numCenterLocation.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(344, 392)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(240, 392)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 24)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "Ok"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblShadowLightnessAdjustmentDetails)
        Me.GroupBox1.Controls.Add(Me.lblShadowSaturationAdjustmentDetails)
        Me.GroupBox1.Controls.Add(Me.lblShadowHueAdjustmentDetails)
        Me.GroupBox1.Controls.Add(Me.lblShadowHueAdjustment)
        Me.GroupBox1.Controls.Add(Me.numShadowHueAdjustment)
        Me.GroupBox1.Controls.Add(Me.lblShadowLightnessAdjustment)
        Me.GroupBox1.Controls.Add(Me.lblShadowSaturationAdjustment)
        Me.GroupBox1.Controls.Add(Me.numShadowLightnessAdjustment)
        Me.GroupBox1.Controls.Add(Me.numShadowSaturationAdjustment)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 264)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(536, 120)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Shadow Adjustment"
        '
        'lblShadowLightnessAdjustmentDetails
        '
        Me.lblShadowLightnessAdjustmentDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShadowLightnessAdjustmentDetails.AutoEllipsis = True
        Me.lblShadowLightnessAdjustmentDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblShadowLightnessAdjustmentDetails.Name = "lblShadowLightnessAdjustmentDetails"
        Me.lblShadowLightnessAdjustmentDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblShadowLightnessAdjustmentDetails.TabIndex = 23
        Me.lblShadowLightnessAdjustmentDetails.Text = "(0 to 100)"
        Me.lblShadowLightnessAdjustmentDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblShadowSaturationAdjustmentDetails
        '
        Me.lblShadowSaturationAdjustmentDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShadowSaturationAdjustmentDetails.AutoEllipsis = True
        Me.lblShadowSaturationAdjustmentDetails.Location = New System.Drawing.Point(256, 56)
        Me.lblShadowSaturationAdjustmentDetails.Name = "lblShadowSaturationAdjustmentDetails"
        Me.lblShadowSaturationAdjustmentDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblShadowSaturationAdjustmentDetails.TabIndex = 22
        Me.lblShadowSaturationAdjustmentDetails.Text = "(0 to 100)"
        Me.lblShadowSaturationAdjustmentDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblShadowHueAdjustmentDetails
        '
        Me.lblShadowHueAdjustmentDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShadowHueAdjustmentDetails.AutoEllipsis = True
        Me.lblShadowHueAdjustmentDetails.Location = New System.Drawing.Point(256, 24)
        Me.lblShadowHueAdjustmentDetails.Name = "lblShadowHueAdjustmentDetails"
        Me.lblShadowHueAdjustmentDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblShadowHueAdjustmentDetails.TabIndex = 21
        Me.lblShadowHueAdjustmentDetails.Text = "Delta (-179 to 180)"
        Me.lblShadowHueAdjustmentDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblShadowHueAdjustment
        '
        Me.lblShadowHueAdjustment.AutoEllipsis = True
        Me.lblShadowHueAdjustment.Location = New System.Drawing.Point(8, 24)
        Me.lblShadowHueAdjustment.Name = "lblShadowHueAdjustment"
        Me.lblShadowHueAdjustment.Size = New System.Drawing.Size(152, 21)
        Me.lblShadowHueAdjustment.TabIndex = 20
        Me.lblShadowHueAdjustment.Text = "Hue:"
        Me.lblShadowHueAdjustment.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numShadowHueAdjustment
        '
        Me.numShadowHueAdjustment.Location = New System.Drawing.Point(168, 24)
        Me.numShadowHueAdjustment.Maximum = New Decimal(New Integer() {181, 0, 0, 0})
        Me.numShadowHueAdjustment.Minimum = New Decimal(New Integer() {180, 0, 0, -2147483648})
        Me.numShadowHueAdjustment.Name = "numShadowHueAdjustment"
        Me.numShadowHueAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.numShadowHueAdjustment.TabIndex = 0
        Me.numShadowHueAdjustment.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'lblShadowLightnessAdjustment
        '
        Me.lblShadowLightnessAdjustment.AutoEllipsis = True
        Me.lblShadowLightnessAdjustment.Location = New System.Drawing.Point(8, 88)
        Me.lblShadowLightnessAdjustment.Name = "lblShadowLightnessAdjustment"
        Me.lblShadowLightnessAdjustment.Size = New System.Drawing.Size(152, 21)
        Me.lblShadowLightnessAdjustment.TabIndex = 11
        Me.lblShadowLightnessAdjustment.Text = "Lightness:"
        Me.lblShadowLightnessAdjustment.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblShadowSaturationAdjustment
        '
        Me.lblShadowSaturationAdjustment.AutoEllipsis = True
        Me.lblShadowSaturationAdjustment.Location = New System.Drawing.Point(8, 56)
        Me.lblShadowSaturationAdjustment.Name = "lblShadowSaturationAdjustment"
        Me.lblShadowSaturationAdjustment.Size = New System.Drawing.Size(152, 21)
        Me.lblShadowSaturationAdjustment.TabIndex = 10
        Me.lblShadowSaturationAdjustment.Text = "Saturation:"
        Me.lblShadowSaturationAdjustment.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numShadowLightnessAdjustment
        '
        Me.numShadowLightnessAdjustment.Location = New System.Drawing.Point(168, 88)
        Me.numShadowLightnessAdjustment.Name = "numShadowLightnessAdjustment"
        Me.numShadowLightnessAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.numShadowLightnessAdjustment.TabIndex = 2
        Me.numShadowLightnessAdjustment.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numShadowSaturationAdjustment
        '
        Me.numShadowSaturationAdjustment.Location = New System.Drawing.Point(168, 56)
        Me.numShadowSaturationAdjustment.Name = "numShadowSaturationAdjustment"
        Me.numShadowSaturationAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.numShadowSaturationAdjustment.TabIndex = 1
        Me.numShadowSaturationAdjustment.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(448, 392)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(96, 24)
        Me.cmdHelp.TabIndex = 4
        Me.cmdHelp.Text = "Help"
        '
        'GradientPointGenerator
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(554, 424)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.gbGeneral)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GradientPointGenerator"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Gradient"
        Me.gbGeneral.ResumeLayout(False)
        CType(Me.numHighlightWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHighlightPower, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCenterLocation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.numShadowHueAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numShadowLightnessAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numShadowSaturationAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
