Imports MiveNex.Utilities
Partial Class GradientPointAdjustor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Me.gbHighlightShadow = New System.Windows.Forms.GroupBox
        Me.cmdResetColors = New System.Windows.Forms.Button
        Me.Label22 = New System.Windows.Forms.Label
        Me.cboGradientStyle = New System.Windows.Forms.ComboBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.chkCenterReflection = New System.Windows.Forms.CheckBox
        Me.lblCenterReflection = New System.Windows.Forms.Label
        Me.lblHighlight = New System.Windows.Forms.Label
        Me.chkHighlight = New System.Windows.Forms.CheckBox
        Me.lblHighlightWidthDetails = New System.Windows.Forms.Label
        Me.numHighlightWidth = New MiveNex.Utilities.NumericUpDownEx
        Me.lblHighlightWidth = New System.Windows.Forms.Label
        Me.lblHighlightPowerDetails = New System.Windows.Forms.Label
        Me.numHighlightPower = New MiveNex.Utilities.NumericUpDownEx
        Me.lblHighlightPower = New System.Windows.Forms.Label
        Me.lblCenterLocationDetails = New System.Windows.Forms.Label
        Me.numCenterLocation = New MiveNex.Utilities.NumericUpDownEx
        Me.lblCenterLocation = New System.Windows.Forms.Label
        Me.gbColor = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.numBaseLightnessAdjustment = New MiveNex.Utilities.NumericUpDownEx
        Me.numBaseSaturationAdjustment = New MiveNex.Utilities.NumericUpDownEx
        Me.numBaseHueAdjustment = New MiveNex.Utilities.NumericUpDownEx
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblShadowLightnessAdjustmentDetails = New System.Windows.Forms.Label
        Me.lblShadowSaturationAdjustmentDetails = New System.Windows.Forms.Label
        Me.lblShadowHueAdjustmentDetails = New System.Windows.Forms.Label
        Me.lblShadowHueAdjustment = New System.Windows.Forms.Label
        Me.numShadowHueAdjustment = New MiveNex.Utilities.NumericUpDownEx
        Me.lblShadowLightnessAdjustment = New System.Windows.Forms.Label
        Me.lblShadowSaturationAdjustment = New System.Windows.Forms.Label
        Me.numShadowLightnessAdjustment = New MiveNex.Utilities.NumericUpDownEx
        Me.numShadowSaturationAdjustment = New MiveNex.Utilities.NumericUpDownEx
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.gbHighlightShadow.SuspendLayout()
        CType(Me.numHighlightWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHighlightPower, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCenterLocation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbColor.SuspendLayout()
        CType(Me.numBaseLightnessAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBaseSaturationAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBaseHueAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numShadowHueAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numShadowLightnessAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numShadowSaturationAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbHighlightShadow
        '
        Me.gbHighlightShadow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbHighlightShadow.Controls.Add(Me.cmdResetColors)
        Me.gbHighlightShadow.Controls.Add(Me.Label22)
        Me.gbHighlightShadow.Controls.Add(Me.cboGradientStyle)
        Me.gbHighlightShadow.Controls.Add(Me.Label21)
        Me.gbHighlightShadow.Controls.Add(Me.chkCenterReflection)
        Me.gbHighlightShadow.Controls.Add(Me.lblCenterReflection)
        Me.gbHighlightShadow.Controls.Add(Me.lblHighlight)
        Me.gbHighlightShadow.Controls.Add(Me.chkHighlight)
        Me.gbHighlightShadow.Controls.Add(Me.lblHighlightWidthDetails)
        Me.gbHighlightShadow.Controls.Add(Me.numHighlightWidth)
        Me.gbHighlightShadow.Controls.Add(Me.lblHighlightWidth)
        Me.gbHighlightShadow.Controls.Add(Me.lblHighlightPowerDetails)
        Me.gbHighlightShadow.Controls.Add(Me.numHighlightPower)
        Me.gbHighlightShadow.Controls.Add(Me.lblHighlightPower)
        Me.gbHighlightShadow.Controls.Add(Me.lblCenterLocationDetails)
        Me.gbHighlightShadow.Controls.Add(Me.numCenterLocation)
        Me.gbHighlightShadow.Controls.Add(Me.lblCenterLocation)
        Me.gbHighlightShadow.Location = New System.Drawing.Point(8, 8)
        Me.gbHighlightShadow.Name = "gbHighlightShadow"
        Me.gbHighlightShadow.Size = New System.Drawing.Size(536, 248)
        Me.gbHighlightShadow.TabIndex = 0
        Me.gbHighlightShadow.TabStop = False
        Me.gbHighlightShadow.Text = "General"
        '
        'cmdResetColors
        '
        Me.cmdResetColors.Location = New System.Drawing.Point(168, 56)
        Me.cmdResetColors.Name = "cmdResetColors"
        Me.cmdResetColors.Size = New System.Drawing.Size(128, 24)
        Me.cmdResetColors.TabIndex = 1
        Me.cmdResetColors.Text = "Reset Colors"
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(8, 56)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 24)
        Me.Label22.TabIndex = 36
        Me.Label22.Text = "Colors:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'Label21
        '
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(8, 24)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(152, 24)
        Me.Label21.TabIndex = 34
        Me.Label21.Text = "Gradient Style:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.lblCenterReflection.Size = New System.Drawing.Size(152, 24)
        Me.lblCenterReflection.TabIndex = 32
        Me.lblCenterReflection.Text = "Center Reflection:"
        Me.lblCenterReflection.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblHighlight
        '
        Me.lblHighlight.AutoEllipsis = True
        Me.lblHighlight.Location = New System.Drawing.Point(8, 152)
        Me.lblHighlight.Name = "lblHighlight"
        Me.lblHighlight.Size = New System.Drawing.Size(152, 24)
        Me.lblHighlight.TabIndex = 21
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
        Me.lblHighlightWidthDetails.TabIndex = 19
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
        Me.lblHighlightWidth.Size = New System.Drawing.Size(152, 24)
        Me.lblHighlightWidth.TabIndex = 18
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
        Me.lblHighlightPowerDetails.TabIndex = 16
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
        Me.lblHighlightPower.Size = New System.Drawing.Size(152, 24)
        Me.lblHighlightPower.TabIndex = 15
        Me.lblHighlightPower.Text = "Highlight Power:"
        Me.lblHighlightPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCenterLocationDetails
        '
        Me.lblCenterLocationDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCenterLocationDetails.AutoEllipsis = True
        Me.lblCenterLocationDetails.Location = New System.Drawing.Point(272, 88)
        Me.lblCenterLocationDetails.Name = "lblCenterLocationDetails"
        Me.lblCenterLocationDetails.Size = New System.Drawing.Size(256, 21)
        Me.lblCenterLocationDetails.TabIndex = 13
        Me.lblCenterLocationDetails.Text = "% of item width (1 to 99)"
        Me.lblCenterLocationDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        'lblCenterLocation
        '
        Me.lblCenterLocation.AutoEllipsis = True
        Me.lblCenterLocation.Location = New System.Drawing.Point(8, 88)
        Me.lblCenterLocation.Name = "lblCenterLocation"
        Me.lblCenterLocation.Size = New System.Drawing.Size(152, 24)
        Me.lblCenterLocation.TabIndex = 3
        Me.lblCenterLocation.Text = "Center Location:"
        Me.lblCenterLocation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbColor
        '
        Me.gbColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbColor.Controls.Add(Me.Label3)
        Me.gbColor.Controls.Add(Me.Label10)
        Me.gbColor.Controls.Add(Me.Label11)
        Me.gbColor.Controls.Add(Me.Label12)
        Me.gbColor.Controls.Add(Me.Label13)
        Me.gbColor.Controls.Add(Me.Label14)
        Me.gbColor.Controls.Add(Me.numBaseLightnessAdjustment)
        Me.gbColor.Controls.Add(Me.numBaseSaturationAdjustment)
        Me.gbColor.Controls.Add(Me.numBaseHueAdjustment)
        Me.gbColor.Location = New System.Drawing.Point(8, 264)
        Me.gbColor.Name = "gbColor"
        Me.gbColor.Size = New System.Drawing.Size(536, 120)
        Me.gbColor.TabIndex = 1
        Me.gbColor.TabStop = False
        Me.gbColor.Text = "Base Point Adjustment"
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(256, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(272, 21)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Delta (-179 to 180)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(256, 88)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(272, 21)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "% change (-100 to 100)"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(256, 56)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(272, 21)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "% change (-100 to 100)"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(8, 88)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(152, 21)
        Me.Label12.TabIndex = 11
        Me.Label12.Text = "Lightness:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(8, 56)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 21)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Saturation:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.AutoEllipsis = True
        Me.Label14.Location = New System.Drawing.Point(8, 24)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(152, 21)
        Me.Label14.TabIndex = 9
        Me.Label14.Text = "Hue:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numBaseLightnessAdjustment
        '
        Me.numBaseLightnessAdjustment.Location = New System.Drawing.Point(168, 88)
        Me.numBaseLightnessAdjustment.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.numBaseLightnessAdjustment.Name = "numBaseLightnessAdjustment"
        Me.numBaseLightnessAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.numBaseLightnessAdjustment.TabIndex = 2
        Me.numBaseLightnessAdjustment.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numBaseSaturationAdjustment
        '
        Me.numBaseSaturationAdjustment.Location = New System.Drawing.Point(168, 56)
        Me.numBaseSaturationAdjustment.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.numBaseSaturationAdjustment.Name = "numBaseSaturationAdjustment"
        Me.numBaseSaturationAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.numBaseSaturationAdjustment.TabIndex = 1
        Me.numBaseSaturationAdjustment.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numBaseHueAdjustment
        '
        Me.numBaseHueAdjustment.Location = New System.Drawing.Point(168, 24)
        Me.numBaseHueAdjustment.Maximum = New Decimal(New Integer() {181, 0, 0, 0})
        Me.numBaseHueAdjustment.Minimum = New Decimal(New Integer() {180, 0, 0, -2147483648})
        Me.numBaseHueAdjustment.Name = "numBaseHueAdjustment"
        Me.numBaseHueAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.numBaseHueAdjustment.TabIndex = 0
        Me.numBaseHueAdjustment.Value = New Decimal(New Integer() {0, 0, 0, 0})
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
        Me.GroupBox1.Location = New System.Drawing.Point(8, 392)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(536, 120)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Shadow Adjustment"
        '
        'lblShadowLightnessAdjustmentDetails
        '
        Me.lblShadowLightnessAdjustmentDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShadowLightnessAdjustmentDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblShadowLightnessAdjustmentDetails.Name = "lblShadowLightnessAdjustmentDetails"
        Me.lblShadowLightnessAdjustmentDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblShadowLightnessAdjustmentDetails.TabIndex = 20
        Me.lblShadowLightnessAdjustmentDetails.Text = "(0 to 100)"
        Me.lblShadowLightnessAdjustmentDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblShadowSaturationAdjustmentDetails
        '
        Me.lblShadowSaturationAdjustmentDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShadowSaturationAdjustmentDetails.Location = New System.Drawing.Point(256, 56)
        Me.lblShadowSaturationAdjustmentDetails.Name = "lblShadowSaturationAdjustmentDetails"
        Me.lblShadowSaturationAdjustmentDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblShadowSaturationAdjustmentDetails.TabIndex = 19
        Me.lblShadowSaturationAdjustmentDetails.Text = "(0 to 100)"
        Me.lblShadowSaturationAdjustmentDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblShadowHueAdjustmentDetails
        '
        Me.lblShadowHueAdjustmentDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblShadowHueAdjustmentDetails.Location = New System.Drawing.Point(256, 24)
        Me.lblShadowHueAdjustmentDetails.Name = "lblShadowHueAdjustmentDetails"
        Me.lblShadowHueAdjustmentDetails.Size = New System.Drawing.Size(272, 21)
        Me.lblShadowHueAdjustmentDetails.TabIndex = 18
        Me.lblShadowHueAdjustmentDetails.Text = "Delta (-179 to 180)"
        Me.lblShadowHueAdjustmentDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblShadowHueAdjustment
        '
        Me.lblShadowHueAdjustment.Location = New System.Drawing.Point(8, 24)
        Me.lblShadowHueAdjustment.Name = "lblShadowHueAdjustment"
        Me.lblShadowHueAdjustment.Size = New System.Drawing.Size(152, 21)
        Me.lblShadowHueAdjustment.TabIndex = 17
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
        Me.lblShadowLightnessAdjustment.Location = New System.Drawing.Point(8, 88)
        Me.lblShadowLightnessAdjustment.Name = "lblShadowLightnessAdjustment"
        Me.lblShadowLightnessAdjustment.Size = New System.Drawing.Size(152, 21)
        Me.lblShadowLightnessAdjustment.TabIndex = 11
        Me.lblShadowLightnessAdjustment.Text = "Lightness:"
        Me.lblShadowLightnessAdjustment.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblShadowSaturationAdjustment
        '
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
        Me.cmdHelp.Location = New System.Drawing.Point(448, 521)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(96, 24)
        Me.cmdHelp.TabIndex = 4
        Me.cmdHelp.Text = "Help"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(344, 520)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(96, 24)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        '
        'GradientPointAdjustor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(554, 553)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbColor)
        Me.Controls.Add(Me.gbHighlightShadow)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GradientPointAdjustor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Adjust Gradient"
        Me.gbHighlightShadow.ResumeLayout(False)
        CType(Me.numHighlightWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHighlightPower, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCenterLocation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbColor.ResumeLayout(False)
        CType(Me.numBaseLightnessAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBaseSaturationAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBaseHueAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.numShadowHueAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numShadowLightnessAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numShadowSaturationAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbHighlightShadow As System.Windows.Forms.GroupBox
    Friend WithEvents numCenterLocation As NumericUpDownEx
    Friend WithEvents lblCenterLocation As System.Windows.Forms.Label
    Friend WithEvents gbColor As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents numBaseLightnessAdjustment As NumericUpDownEx
    Friend WithEvents numBaseSaturationAdjustment As NumericUpDownEx
    Friend WithEvents numBaseHueAdjustment As NumericUpDownEx
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblShadowLightnessAdjustment As System.Windows.Forms.Label
    Friend WithEvents lblShadowSaturationAdjustment As System.Windows.Forms.Label
    Friend WithEvents numShadowLightnessAdjustment As NumericUpDownEx
    Friend WithEvents numShadowSaturationAdjustment As NumericUpDownEx
    Friend WithEvents lblCenterLocationDetails As System.Windows.Forms.Label
    Friend WithEvents lblShadowHueAdjustmentDetails As System.Windows.Forms.Label
    Friend WithEvents lblShadowHueAdjustment As System.Windows.Forms.Label
    Friend WithEvents numShadowHueAdjustment As NumericUpDownEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblShadowSaturationAdjustmentDetails As System.Windows.Forms.Label
    Friend WithEvents lblShadowLightnessAdjustmentDetails As System.Windows.Forms.Label
    Friend WithEvents lblHighlightPowerDetails As System.Windows.Forms.Label
    Friend WithEvents lblHighlightPower As System.Windows.Forms.Label
    Friend WithEvents lblHighlightWidthDetails As System.Windows.Forms.Label
    Friend WithEvents lblHighlightWidth As System.Windows.Forms.Label
    Friend WithEvents lblHighlight As System.Windows.Forms.Label
    Friend WithEvents numHighlightWidth As NumericUpDownEx
    Friend WithEvents chkHighlight As System.Windows.Forms.CheckBox
    Friend WithEvents numHighlightPower As NumericUpDownEx
    Friend WithEvents lblCenterReflection As System.Windows.Forms.Label
    Friend WithEvents chkCenterReflection As System.Windows.Forms.CheckBox
    Friend WithEvents cboGradientStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdResetColors As System.Windows.Forms.Button
End Class
