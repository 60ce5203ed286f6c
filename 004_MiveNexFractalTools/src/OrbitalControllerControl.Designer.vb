Namespace MiveNex.FractalTools
Partial Class OrbitalControllerControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Me.DisposeFonts()
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gradientList As MiveNex.FractalTools.GradientListControl

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gradientList = New MiveNex.FractalTools.GradientListControl
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.lblBlendColors = New System.Windows.Forms.Label
        Me.chkBlendColors = New System.Windows.Forms.CheckBox
        Me.cboDepthLightnessBlend = New System.Windows.Forms.ComboBox
        Me.lblDepthLightnessBlend = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.chkTransformationArrayActive = New System.Windows.Forms.CheckBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.chkApplyOpacity = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.chkAdjustDepth = New System.Windows.Forms.CheckBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.chkForceExecution = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.chkAdjustLightness = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtOpacityFactor = New MiveNex.Utilities.NumericTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtMaxLightness = New MiveNex.Utilities.NumericTextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMinLightness = New MiveNex.Utilities.NumericTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtGamma = New MiveNex.Utilities.NumericTextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtContrast = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtBrightness = New MiveNex.Utilities.NumericTextBox
        Me.gbInstructions = New System.Windows.Forms.GroupBox
        Me.txtInstructions = New MiveNex.Utilities.RichTextBoxEx
        Me.gbColorAdjustment = New System.Windows.Forms.GroupBox
        Me.Label52 = New System.Windows.Forms.Label
        Me.chkContrastLuminance = New System.Windows.Forms.CheckBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.Label40 = New System.Windows.Forms.Label
        Me.txtContrastCenter = New MiveNex.Utilities.NumericTextBox
        Me.gbLightnessAdjustment = New System.Windows.Forms.GroupBox
        Me.lightnessProcessor = New MiveNex.FractalTools.TransferProcessorControl
        Me.Label4 = New System.Windows.Forms.Label
        Me.chkScaleLightness = New System.Windows.Forms.CheckBox
        Me.textureList = New MiveNex.FractalTools.TextureListControl
        Me.gbDepthAdjustment = New System.Windows.Forms.GroupBox
        Me.depthProcessor = New MiveNex.FractalTools.TransferProcessorControl
        Me.Label17 = New System.Windows.Forms.Label
        Me.chkScaleDepth = New System.Windows.Forms.CheckBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtMaxDepth = New MiveNex.Utilities.NumericTextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.txtMinDepth = New MiveNex.Utilities.NumericTextBox
        Me.gbColorSpaceAdjustment = New System.Windows.Forms.GroupBox
        Me.Label45 = New System.Windows.Forms.Label
        Me.Label49 = New System.Windows.Forms.Label
        Me.txtContrastAdjustmentCenter = New MiveNex.Utilities.NumericTextBox
        Me.Label50 = New System.Windows.Forms.Label
        Me.Label51 = New System.Windows.Forms.Label
        Me.txtContrastAdjustment = New MiveNex.Utilities.NumericTextBox
        Me.cboColorSpace = New System.Windows.Forms.ComboBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtLightnessAdjustment = New MiveNex.Utilities.NumericTextBox
        Me.txtSaturationAdjustment = New MiveNex.Utilities.NumericTextBox
        Me.txtHueAdjustment = New MiveNex.Utilities.NumericTextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.lblLightness = New System.Windows.Forms.Label
        Me.Label42 = New System.Windows.Forms.Label
        Me.Label43 = New System.Windows.Forms.Label
        Me.cboOpacityMapping = New System.Windows.Forms.ComboBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.lblInvertOpacity = New System.Windows.Forms.Label
        Me.chkInvertOpacity = New System.Windows.Forms.CheckBox
        Me.gbOpacityMapping = New System.Windows.Forms.GroupBox
        Me.cmdAdjustAttractorOpacity = New System.Windows.Forms.Button
        Me.Label29 = New System.Windows.Forms.Label
        Me.gbMain.SuspendLayout()
        Me.gbInstructions.SuspendLayout()
        Me.gbColorAdjustment.SuspendLayout()
        Me.gbLightnessAdjustment.SuspendLayout()
        Me.gbDepthAdjustment.SuspendLayout()
        Me.gbColorSpaceAdjustment.SuspendLayout()
        Me.gbOpacityMapping.SuspendLayout()
        Me.SuspendLayout()
        '
        'gradientList
        '
        Me.gradientList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gradientList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gradientList.Location = New System.Drawing.Point(0, 0)
        Me.gradientList.Name = "gradientList"
        Me.gradientList.Size = New System.Drawing.Size(576, 160)
        Me.gradientList.TabIndex = 0
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.lblBlendColors)
        Me.gbMain.Controls.Add(Me.chkBlendColors)
        Me.gbMain.Controls.Add(Me.cboDepthLightnessBlend)
        Me.gbMain.Controls.Add(Me.lblDepthLightnessBlend)
        Me.gbMain.Controls.Add(Me.Label28)
        Me.gbMain.Controls.Add(Me.chkTransformationArrayActive)
        Me.gbMain.Controls.Add(Me.Label27)
        Me.gbMain.Controls.Add(Me.chkApplyOpacity)
        Me.gbMain.Controls.Add(Me.Label10)
        Me.gbMain.Controls.Add(Me.chkAdjustDepth)
        Me.gbMain.Controls.Add(Me.Label15)
        Me.gbMain.Controls.Add(Me.chkForceExecution)
        Me.gbMain.Controls.Add(Me.Label5)
        Me.gbMain.Controls.Add(Me.chkAdjustLightness)
        Me.gbMain.Location = New System.Drawing.Point(0, 312)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 248)
        Me.gbMain.TabIndex = 2
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Properties"
        '
        'lblBlendColors
        '
        Me.lblBlendColors.AutoEllipsis = True
        Me.lblBlendColors.Location = New System.Drawing.Point(8, 56)
        Me.lblBlendColors.Name = "lblBlendColors"
        Me.lblBlendColors.Size = New System.Drawing.Size(152, 21)
        Me.lblBlendColors.TabIndex = 134
        Me.lblBlendColors.Text = "Blend Colors:"
        Me.lblBlendColors.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkBlendColors
        '
        Me.chkBlendColors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBlendColors.AutoEllipsis = True
        Me.chkBlendColors.Location = New System.Drawing.Point(168, 56)
        Me.chkBlendColors.Name = "chkBlendColors"
        Me.chkBlendColors.Size = New System.Drawing.Size(400, 21)
        Me.chkBlendColors.TabIndex = 1
        Me.chkBlendColors.Text = "Blend colors rather than data values"
        '
        'cboDepthLightnessBlend
        '
        Me.cboDepthLightnessBlend.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDepthLightnessBlend.Location = New System.Drawing.Point(168, 152)
        Me.cboDepthLightnessBlend.Name = "cboDepthLightnessBlend"
        Me.cboDepthLightnessBlend.Size = New System.Drawing.Size(272, 21)
        Me.cboDepthLightnessBlend.TabIndex = 4
        '
        'lblDepthLightnessBlend
        '
        Me.lblDepthLightnessBlend.AutoEllipsis = True
        Me.lblDepthLightnessBlend.Location = New System.Drawing.Point(8, 152)
        Me.lblDepthLightnessBlend.Name = "lblDepthLightnessBlend"
        Me.lblDepthLightnessBlend.Size = New System.Drawing.Size(152, 21)
        Me.lblDepthLightnessBlend.TabIndex = 131
        Me.lblDepthLightnessBlend.Text = "Depth/Lightness:"
        Me.lblDepthLightnessBlend.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label28
        '
        Me.Label28.AutoEllipsis = True
        Me.Label28.Location = New System.Drawing.Point(8, 184)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(152, 21)
        Me.Label28.TabIndex = 129
        Me.Label28.Text = "Add Trans Array:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkTransformationArrayActive
        '
        Me.chkTransformationArrayActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTransformationArrayActive.AutoEllipsis = True
        Me.chkTransformationArrayActive.Location = New System.Drawing.Point(168, 184)
        Me.chkTransformationArrayActive.Name = "chkTransformationArrayActive"
        Me.chkTransformationArrayActive.Size = New System.Drawing.Size(400, 21)
        Me.chkTransformationArrayActive.TabIndex = 5
        Me.chkTransformationArrayActive.Text = "Check to access Transformations in this program"
        '
        'Label27
        '
        Me.Label27.AutoEllipsis = True
        Me.Label27.Location = New System.Drawing.Point(8, 24)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(152, 21)
        Me.Label27.TabIndex = 127
        Me.Label27.Text = "Apply Opacity:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkApplyOpacity
        '
        Me.chkApplyOpacity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkApplyOpacity.AutoEllipsis = True
        Me.chkApplyOpacity.Location = New System.Drawing.Point(168, 24)
        Me.chkApplyOpacity.Name = "chkApplyOpacity"
        Me.chkApplyOpacity.Size = New System.Drawing.Size(400, 21)
        Me.chkApplyOpacity.TabIndex = 0
        Me.chkApplyOpacity.Text = "Include contributions from previous orbit points"
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 88)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 125
        Me.Label10.Text = "Adjust Depth:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAdjustDepth
        '
        Me.chkAdjustDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAdjustDepth.AutoEllipsis = True
        Me.chkAdjustDepth.Location = New System.Drawing.Point(168, 88)
        Me.chkAdjustDepth.Name = "chkAdjustDepth"
        Me.chkAdjustDepth.Size = New System.Drawing.Size(400, 21)
        Me.chkAdjustDepth.TabIndex = 2
        Me.chkAdjustDepth.Text = "Adjust depth of each sample based on density"
        '
        'Label15
        '
        Me.Label15.AutoEllipsis = True
        Me.Label15.Location = New System.Drawing.Point(8, 216)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(152, 21)
        Me.Label15.TabIndex = 123
        Me.Label15.Text = "Force Execution:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkForceExecution
        '
        Me.chkForceExecution.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkForceExecution.AutoEllipsis = True
        Me.chkForceExecution.Location = New System.Drawing.Point(168, 216)
        Me.chkForceExecution.Name = "chkForceExecution"
        Me.chkForceExecution.Size = New System.Drawing.Size(400, 21)
        Me.chkForceExecution.TabIndex = 6
        Me.chkForceExecution.Text = "Check to force these instructions to execute"
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 71
        Me.Label5.Text = "Adjust Lightness:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAdjustLightness
        '
        Me.chkAdjustLightness.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAdjustLightness.AutoEllipsis = True
        Me.chkAdjustLightness.Location = New System.Drawing.Point(168, 120)
        Me.chkAdjustLightness.Name = "chkAdjustLightness"
        Me.chkAdjustLightness.Size = New System.Drawing.Size(400, 21)
        Me.chkAdjustLightness.TabIndex = 3
        Me.chkAdjustLightness.Text = "Adjust lightness of each sample based on density"
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(256, 88)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(312, 21)
        Me.Label11.TabIndex = 88
        Me.Label11.Text = "Factor applied to opacity value (0-1)"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOpacityFactor
        '
        Me.txtOpacityFactor.AllowMinValue = False
        Me.txtOpacityFactor.DefaultValue = 0.5!
        Me.txtOpacityFactor.Location = New System.Drawing.Point(168, 88)
        Me.txtOpacityFactor.MaxValue = 1.0!
        Me.txtOpacityFactor.MinValue = 0.0!
        Me.txtOpacityFactor.Name = "txtOpacityFactor"
        Me.txtOpacityFactor.Size = New System.Drawing.Size(80, 21)
        Me.txtOpacityFactor.TabIndex = 2
        Me.txtOpacityFactor.Text = "0.5"
        Me.txtOpacityFactor.Value = 0.5!
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(8, 88)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(152, 21)
        Me.Label12.TabIndex = 86
        Me.Label12.Text = "Opacity Factor:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(256, 88)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(312, 21)
        Me.Label8.TabIndex = 82
        Me.Label8.Text = "Lightness mapped to maximum value  (0-1)"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxLightness
        '
        Me.txtMaxLightness.DefaultValue = 0.85!
        Me.txtMaxLightness.Location = New System.Drawing.Point(168, 88)
        Me.txtMaxLightness.MaxValue = 1.0!
        Me.txtMaxLightness.MinValue = 0.0!
        Me.txtMaxLightness.Name = "txtMaxLightness"
        Me.txtMaxLightness.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxLightness.TabIndex = 2
        Me.txtMaxLightness.Text = "0.85"
        Me.txtMaxLightness.Value = 0.85!
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 88)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 80
        Me.Label9.Text = "Max Lightness:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 21)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Lightness mapped to minimum value  (0-1)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMinLightness
        '
        Me.txtMinLightness.DefaultValue = 0.4!
        Me.txtMinLightness.Location = New System.Drawing.Point(168, 56)
        Me.txtMinLightness.MaxValue = 1.0!
        Me.txtMinLightness.MinValue = 0.0!
        Me.txtMinLightness.Name = "txtMinLightness"
        Me.txtMinLightness.Size = New System.Drawing.Size(80, 21)
        Me.txtMinLightness.TabIndex = 1
        Me.txtMinLightness.Text = "0.4"
        Me.txtMinLightness.Value = 0.4!
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 72
        Me.Label2.Text = "Min Lightness:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGamma
        '
        Me.txtGamma.DefaultValue = 1.0!
        Me.txtGamma.Location = New System.Drawing.Point(168, 152)
        Me.txtGamma.MaxValue = 8.0!
        Me.txtGamma.MinValue = 0.2!
        Me.txtGamma.Name = "txtGamma"
        Me.txtGamma.Size = New System.Drawing.Size(80, 21)
        Me.txtGamma.TabIndex = 4
        Me.txtGamma.Text = "1"
        Me.txtGamma.Value = 1.0!
        '
        'Label14
        '
        Me.Label14.AutoEllipsis = True
        Me.Label14.Location = New System.Drawing.Point(8, 24)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(152, 21)
        Me.Label14.TabIndex = 97
        Me.Label14.Text = "Brightness:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(256, 152)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 21)
        Me.Label6.TabIndex = 77
        Me.Label6.Text = "Power factor applied to color value (0.2 to 8)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtContrast
        '
        Me.txtContrast.DefaultValue = 2.0!
        Me.txtContrast.Location = New System.Drawing.Point(168, 56)
        Me.txtContrast.MaxValue = 8.0!
        Me.txtContrast.MinValue = 0.2!
        Me.txtContrast.Name = "txtContrast"
        Me.txtContrast.Size = New System.Drawing.Size(80, 21)
        Me.txtContrast.TabIndex = 1
        Me.txtContrast.Text = "2"
        Me.txtContrast.Value = 2.0!
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(256, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 21)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "Scale factor applied to color value (0.2 to 8)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(256, 24)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(312, 21)
        Me.Label13.TabIndex = 99
        Me.Label13.Text = "Delta added to color value (-1 to 1)"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.AutoEllipsis = True
        Me.Label16.Location = New System.Drawing.Point(8, 56)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(152, 21)
        Me.Label16.TabIndex = 100
        Me.Label16.Text = "Contrast:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 152)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 75
        Me.Label7.Text = "Gamma:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBrightness
        '
        Me.txtBrightness.DefaultValue = 0.0!
        Me.txtBrightness.Location = New System.Drawing.Point(168, 24)
        Me.txtBrightness.MaxValue = 1.0!
        Me.txtBrightness.MinValue = -1.0!
        Me.txtBrightness.Name = "txtBrightness"
        Me.txtBrightness.Size = New System.Drawing.Size(80, 21)
        Me.txtBrightness.TabIndex = 0
        Me.txtBrightness.Text = "0"
        Me.txtBrightness.Value = 0.0!
        '
        'gbInstructions
        '
        Me.gbInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInstructions.Controls.Add(Me.txtInstructions)
        Me.gbInstructions.Location = New System.Drawing.Point(0, 2008)
        Me.gbInstructions.Name = "gbInstructions"
        Me.gbInstructions.Size = New System.Drawing.Size(576, 138)
        Me.gbInstructions.TabIndex = 8
        Me.gbInstructions.TabStop = False
        Me.gbInstructions.Text = "Instructions"
        '
        'txtInstructions
        '
        Me.txtInstructions.AcceptsTab = True
        Me.txtInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInstructions.Font = New System.Drawing.Font("Lucida Console", 9.0!)
        Me.txtInstructions.HideSelection = False
        Me.txtInstructions.Location = New System.Drawing.Point(8, 16)
        Me.txtInstructions.Name = "txtInstructions"
        Me.txtInstructions.Size = New System.Drawing.Size(560, 114)
        Me.txtInstructions.TabIndex = 0
        Me.txtInstructions.Text = ""
        Me.txtInstructions.WordWrap = False
        '
        'gbColorAdjustment
        '
        Me.gbColorAdjustment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbColorAdjustment.Controls.Add(Me.Label52)
        Me.gbColorAdjustment.Controls.Add(Me.chkContrastLuminance)
        Me.gbColorAdjustment.Controls.Add(Me.Label32)
        Me.gbColorAdjustment.Controls.Add(Me.Label40)
        Me.gbColorAdjustment.Controls.Add(Me.txtContrastCenter)
        Me.gbColorAdjustment.Controls.Add(Me.Label14)
        Me.gbColorAdjustment.Controls.Add(Me.Label3)
        Me.gbColorAdjustment.Controls.Add(Me.txtBrightness)
        Me.gbColorAdjustment.Controls.Add(Me.Label7)
        Me.gbColorAdjustment.Controls.Add(Me.txtGamma)
        Me.gbColorAdjustment.Controls.Add(Me.txtContrast)
        Me.gbColorAdjustment.Controls.Add(Me.Label13)
        Me.gbColorAdjustment.Controls.Add(Me.Label16)
        Me.gbColorAdjustment.Controls.Add(Me.Label6)
        Me.gbColorAdjustment.Location = New System.Drawing.Point(0, 1816)
        Me.gbColorAdjustment.Name = "gbColorAdjustment"
        Me.gbColorAdjustment.Size = New System.Drawing.Size(576, 184)
        Me.gbColorAdjustment.TabIndex = 7
        Me.gbColorAdjustment.TabStop = False
        Me.gbColorAdjustment.Text = "Color Adjustment"
        '
        'Label52
        '
        Me.Label52.AutoEllipsis = True
        Me.Label52.Location = New System.Drawing.Point(8, 120)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(152, 21)
        Me.Label52.TabIndex = 127
        Me.Label52.Text = "Contrast Luminance:"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkContrastLuminance
        '
        Me.chkContrastLuminance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkContrastLuminance.AutoEllipsis = True
        Me.chkContrastLuminance.Location = New System.Drawing.Point(168, 120)
        Me.chkContrastLuminance.Name = "chkContrastLuminance"
        Me.chkContrastLuminance.Size = New System.Drawing.Size(400, 21)
        Me.chkContrastLuminance.TabIndex = 3
        Me.chkContrastLuminance.Text = "Check to scale luminance rather than individual RGB values"
        '
        'Label32
        '
        Me.Label32.AutoEllipsis = True
        Me.Label32.Location = New System.Drawing.Point(8, 88)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(152, 21)
        Me.Label32.TabIndex = 110
        Me.Label32.Text = "Contrast Center:"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label40
        '
        Me.Label40.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label40.AutoEllipsis = True
        Me.Label40.Location = New System.Drawing.Point(256, 88)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(312, 21)
        Me.Label40.TabIndex = 111
        Me.Label40.Text = "Colors are scaled about this value (0 to 1)"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtContrastCenter
        '
        Me.txtContrastCenter.DefaultValue = 0.5!
        Me.txtContrastCenter.Location = New System.Drawing.Point(168, 88)
        Me.txtContrastCenter.MaxValue = 1.0!
        Me.txtContrastCenter.MinValue = 0.0!
        Me.txtContrastCenter.Name = "txtContrastCenter"
        Me.txtContrastCenter.Size = New System.Drawing.Size(80, 21)
        Me.txtContrastCenter.TabIndex = 2
        Me.txtContrastCenter.Text = "0.5"
        Me.txtContrastCenter.Value = 0.5!
        '
        'gbLightnessAdjustment
        '
        Me.gbLightnessAdjustment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbLightnessAdjustment.Controls.Add(Me.lightnessProcessor)
        Me.gbLightnessAdjustment.Controls.Add(Me.Label4)
        Me.gbLightnessAdjustment.Controls.Add(Me.chkScaleLightness)
        Me.gbLightnessAdjustment.Controls.Add(Me.Label8)
        Me.gbLightnessAdjustment.Controls.Add(Me.Label1)
        Me.gbLightnessAdjustment.Controls.Add(Me.txtMaxLightness)
        Me.gbLightnessAdjustment.Controls.Add(Me.Label9)
        Me.gbLightnessAdjustment.Controls.Add(Me.Label2)
        Me.gbLightnessAdjustment.Controls.Add(Me.txtMinLightness)
        Me.gbLightnessAdjustment.Location = New System.Drawing.Point(0, 1160)
        Me.gbLightnessAdjustment.Name = "gbLightnessAdjustment"
        Me.gbLightnessAdjustment.Size = New System.Drawing.Size(576, 424)
        Me.gbLightnessAdjustment.TabIndex = 5
        Me.gbLightnessAdjustment.TabStop = False
        Me.gbLightnessAdjustment.Text = "Lightness Adjustment"
        '
        'lightnessProcessor
        '
        Me.lightnessProcessor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lightnessProcessor.Location = New System.Drawing.Point(8, 120)
        Me.lightnessProcessor.Name = "lightnessProcessor"
        Me.lightnessProcessor.Size = New System.Drawing.Size(560, 296)
        Me.lightnessProcessor.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(8, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 21)
        Me.Label4.TabIndex = 137
        Me.Label4.Text = "Scale Lightness:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkScaleLightness
        '
        Me.chkScaleLightness.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkScaleLightness.AutoEllipsis = True
        Me.chkScaleLightness.Location = New System.Drawing.Point(168, 24)
        Me.chkScaleLightness.Name = "chkScaleLightness"
        Me.chkScaleLightness.Size = New System.Drawing.Size(400, 21)
        Me.chkScaleLightness.TabIndex = 0
        Me.chkScaleLightness.Text = "Scale existing lightness rather than overriding lightness"
        '
        'textureList
        '
        Me.textureList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textureList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textureList.Location = New System.Drawing.Point(0, 168)
        Me.textureList.Name = "textureList"
        Me.textureList.Size = New System.Drawing.Size(576, 136)
        Me.textureList.TabIndex = 1
        '
        'gbDepthAdjustment
        '
        Me.gbDepthAdjustment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDepthAdjustment.Controls.Add(Me.depthProcessor)
        Me.gbDepthAdjustment.Controls.Add(Me.Label17)
        Me.gbDepthAdjustment.Controls.Add(Me.chkScaleDepth)
        Me.gbDepthAdjustment.Controls.Add(Me.Label18)
        Me.gbDepthAdjustment.Controls.Add(Me.Label19)
        Me.gbDepthAdjustment.Controls.Add(Me.txtMaxDepth)
        Me.gbDepthAdjustment.Controls.Add(Me.Label20)
        Me.gbDepthAdjustment.Controls.Add(Me.Label21)
        Me.gbDepthAdjustment.Controls.Add(Me.txtMinDepth)
        Me.gbDepthAdjustment.Location = New System.Drawing.Point(0, 728)
        Me.gbDepthAdjustment.Name = "gbDepthAdjustment"
        Me.gbDepthAdjustment.Size = New System.Drawing.Size(576, 424)
        Me.gbDepthAdjustment.TabIndex = 4
        Me.gbDepthAdjustment.TabStop = False
        Me.gbDepthAdjustment.Text = "Depth Adjustment"
        '
        'depthProcessor
        '
        Me.depthProcessor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.depthProcessor.Location = New System.Drawing.Point(8, 120)
        Me.depthProcessor.Name = "depthProcessor"
        Me.depthProcessor.Size = New System.Drawing.Size(560, 296)
        Me.depthProcessor.TabIndex = 3
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(8, 24)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 21)
        Me.Label17.TabIndex = 137
        Me.Label17.Text = "Scale Depth:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkScaleDepth
        '
        Me.chkScaleDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkScaleDepth.AutoEllipsis = True
        Me.chkScaleDepth.Location = New System.Drawing.Point(168, 24)
        Me.chkScaleDepth.Name = "chkScaleDepth"
        Me.chkScaleDepth.Size = New System.Drawing.Size(400, 21)
        Me.chkScaleDepth.TabIndex = 0
        Me.chkScaleDepth.Text = "Scale existing depth rather than overriding depth"
        '
        'Label18
        '
        Me.Label18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.AutoEllipsis = True
        Me.Label18.Location = New System.Drawing.Point(256, 88)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(312, 21)
        Me.Label18.TabIndex = 82
        Me.Label18.Text = "Depth mapped to maximum value  (0-1)"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label19
        '
        Me.Label19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label19.AutoEllipsis = True
        Me.Label19.Location = New System.Drawing.Point(256, 56)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(312, 21)
        Me.Label19.TabIndex = 74
        Me.Label19.Text = "Depth mapped to minimum value  (0-1)"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxDepth
        '
        Me.txtMaxDepth.DefaultValue = 1.0!
        Me.txtMaxDepth.Location = New System.Drawing.Point(168, 88)
        Me.txtMaxDepth.MaxValue = 1.0!
        Me.txtMaxDepth.MinValue = 0.0!
        Me.txtMaxDepth.Name = "txtMaxDepth"
        Me.txtMaxDepth.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxDepth.TabIndex = 2
        Me.txtMaxDepth.Text = "1"
        Me.txtMaxDepth.Value = 1.0!
        '
        'Label20
        '
        Me.Label20.AutoEllipsis = True
        Me.Label20.Location = New System.Drawing.Point(8, 88)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(152, 21)
        Me.Label20.TabIndex = 80
        Me.Label20.Text = "Max Depth:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(8, 56)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(152, 21)
        Me.Label21.TabIndex = 72
        Me.Label21.Text = "Min Depth:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinDepth
        '
        Me.txtMinDepth.DefaultValue = 0.4!
        Me.txtMinDepth.Location = New System.Drawing.Point(168, 56)
        Me.txtMinDepth.MaxValue = 1.0!
        Me.txtMinDepth.MinValue = 0.0!
        Me.txtMinDepth.Name = "txtMinDepth"
        Me.txtMinDepth.Size = New System.Drawing.Size(80, 21)
        Me.txtMinDepth.TabIndex = 1
        Me.txtMinDepth.Text = "0.4"
        Me.txtMinDepth.Value = 0.4!
        '
        'gbColorSpaceAdjustment
        '
        Me.gbColorSpaceAdjustment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label45)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label49)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtContrastAdjustmentCenter)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label50)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label51)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtContrastAdjustment)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.cboColorSpace)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label25)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtLightnessAdjustment)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtSaturationAdjustment)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtHueAdjustment)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label22)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label23)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label24)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.lblLightness)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label42)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label43)
        Me.gbColorSpaceAdjustment.Location = New System.Drawing.Point(0, 1592)
        Me.gbColorSpaceAdjustment.Name = "gbColorSpaceAdjustment"
        Me.gbColorSpaceAdjustment.Size = New System.Drawing.Size(576, 216)
        Me.gbColorSpaceAdjustment.TabIndex = 6
        Me.gbColorSpaceAdjustment.TabStop = False
        Me.gbColorSpaceAdjustment.Text = "Color Space Adjustment"
        '
        'Label45
        '
        Me.Label45.AutoEllipsis = True
        Me.Label45.Location = New System.Drawing.Point(8, 184)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(152, 21)
        Me.Label45.TabIndex = 145
        Me.Label45.Text = "Contrast Center:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label49
        '
        Me.Label49.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label49.AutoEllipsis = True
        Me.Label49.Location = New System.Drawing.Point(256, 184)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(312, 21)
        Me.Label49.TabIndex = 146
        Me.Label49.Text = "Colors are scaled about this value (0 to 1)"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtContrastAdjustmentCenter
        '
        Me.txtContrastAdjustmentCenter.DefaultValue = 0.5!
        Me.txtContrastAdjustmentCenter.Location = New System.Drawing.Point(168, 184)
        Me.txtContrastAdjustmentCenter.MaxValue = 1.0!
        Me.txtContrastAdjustmentCenter.MinValue = 0.0!
        Me.txtContrastAdjustmentCenter.Name = "txtContrastAdjustmentCenter"
        Me.txtContrastAdjustmentCenter.Size = New System.Drawing.Size(80, 21)
        Me.txtContrastAdjustmentCenter.TabIndex = 5
        Me.txtContrastAdjustmentCenter.Text = "0.5"
        Me.txtContrastAdjustmentCenter.Value = 0.5!
        '
        'Label50
        '
        Me.Label50.AutoEllipsis = True
        Me.Label50.Location = New System.Drawing.Point(8, 152)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(152, 21)
        Me.Label50.TabIndex = 143
        Me.Label50.Text = "Contrast:"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label51
        '
        Me.Label51.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label51.AutoEllipsis = True
        Me.Label51.Location = New System.Drawing.Point(256, 152)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(312, 21)
        Me.Label51.TabIndex = 144
        Me.Label51.Text = "Scale factor applied to color value (0.2 to 8)"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtContrastAdjustment
        '
        Me.txtContrastAdjustment.DefaultValue = 1.0!
        Me.txtContrastAdjustment.Location = New System.Drawing.Point(168, 152)
        Me.txtContrastAdjustment.MaxValue = 8.0!
        Me.txtContrastAdjustment.MinValue = 0.2!
        Me.txtContrastAdjustment.Name = "txtContrastAdjustment"
        Me.txtContrastAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.txtContrastAdjustment.TabIndex = 4
        Me.txtContrastAdjustment.Text = "1"
        Me.txtContrastAdjustment.Value = 1.0!
        '
        'cboColorSpace
        '
        Me.cboColorSpace.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColorSpace.Location = New System.Drawing.Point(168, 24)
        Me.cboColorSpace.Name = "cboColorSpace"
        Me.cboColorSpace.Size = New System.Drawing.Size(272, 21)
        Me.cboColorSpace.TabIndex = 0
        '
        'Label25
        '
        Me.Label25.AutoEllipsis = True
        Me.Label25.Location = New System.Drawing.Point(8, 24)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(152, 21)
        Me.Label25.TabIndex = 132
        Me.Label25.Text = "Color Space:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLightnessAdjustment
        '
        Me.txtLightnessAdjustment.DefaultValue = 0.0!
        Me.txtLightnessAdjustment.IntegerValue = True
        Me.txtLightnessAdjustment.Location = New System.Drawing.Point(168, 120)
        Me.txtLightnessAdjustment.MaxValue = 100.0!
        Me.txtLightnessAdjustment.MinValue = -100.0!
        Me.txtLightnessAdjustment.Name = "txtLightnessAdjustment"
        Me.txtLightnessAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.txtLightnessAdjustment.TabIndex = 3
        Me.txtLightnessAdjustment.Text = "0"
        Me.txtLightnessAdjustment.Value = 0.0!
        '
        'txtSaturationAdjustment
        '
        Me.txtSaturationAdjustment.DefaultValue = 0.0!
        Me.txtSaturationAdjustment.IntegerValue = True
        Me.txtSaturationAdjustment.Location = New System.Drawing.Point(168, 88)
        Me.txtSaturationAdjustment.MaxValue = 100.0!
        Me.txtSaturationAdjustment.MinValue = -100.0!
        Me.txtSaturationAdjustment.Name = "txtSaturationAdjustment"
        Me.txtSaturationAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.txtSaturationAdjustment.TabIndex = 2
        Me.txtSaturationAdjustment.Text = "0"
        Me.txtSaturationAdjustment.Value = 0.0!
        '
        'txtHueAdjustment
        '
        Me.txtHueAdjustment.DefaultValue = 0.0!
        Me.txtHueAdjustment.IntegerValue = True
        Me.txtHueAdjustment.Location = New System.Drawing.Point(168, 56)
        Me.txtHueAdjustment.MaxValue = 180.0!
        Me.txtHueAdjustment.MinValue = -179.0!
        Me.txtHueAdjustment.Name = "txtHueAdjustment"
        Me.txtHueAdjustment.Size = New System.Drawing.Size(80, 21)
        Me.txtHueAdjustment.TabIndex = 1
        Me.txtHueAdjustment.Text = "0"
        Me.txtHueAdjustment.Value = 0.0!
        '
        'Label22
        '
        Me.Label22.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(256, 56)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(312, 21)
        Me.Label22.TabIndex = 19
        Me.Label22.Text = "Delta added to Hue (-179 to 180)"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label23
        '
        Me.Label23.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label23.AutoEllipsis = True
        Me.Label23.Location = New System.Drawing.Point(256, 120)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(312, 21)
        Me.Label23.TabIndex = 13
        Me.Label23.Text = "% change (-100 to 100)"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label24
        '
        Me.Label24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label24.AutoEllipsis = True
        Me.Label24.Location = New System.Drawing.Point(256, 88)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(312, 21)
        Me.Label24.TabIndex = 12
        Me.Label24.Text = "% change (-100 to 100)"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLightness
        '
        Me.lblLightness.AutoEllipsis = True
        Me.lblLightness.Location = New System.Drawing.Point(8, 120)
        Me.lblLightness.Name = "lblLightness"
        Me.lblLightness.Size = New System.Drawing.Size(152, 21)
        Me.lblLightness.TabIndex = 11
        Me.lblLightness.Text = "Lightness:"
        Me.lblLightness.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label42
        '
        Me.Label42.AutoEllipsis = True
        Me.Label42.Location = New System.Drawing.Point(8, 88)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(152, 21)
        Me.Label42.TabIndex = 10
        Me.Label42.Text = "Saturation:"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label43
        '
        Me.Label43.AutoEllipsis = True
        Me.Label43.Location = New System.Drawing.Point(8, 56)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(152, 21)
        Me.Label43.TabIndex = 9
        Me.Label43.Text = "Hue:"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOpacityMapping
        '
        Me.cboOpacityMapping.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOpacityMapping.Location = New System.Drawing.Point(168, 24)
        Me.cboOpacityMapping.Name = "cboOpacityMapping"
        Me.cboOpacityMapping.Size = New System.Drawing.Size(272, 21)
        Me.cboOpacityMapping.TabIndex = 0
        '
        'Label26
        '
        Me.Label26.AutoEllipsis = True
        Me.Label26.Location = New System.Drawing.Point(8, 24)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(152, 21)
        Me.Label26.TabIndex = 130
        Me.Label26.Text = "Map To:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblInvertOpacity
        '
        Me.lblInvertOpacity.AutoEllipsis = True
        Me.lblInvertOpacity.Location = New System.Drawing.Point(8, 56)
        Me.lblInvertOpacity.Name = "lblInvertOpacity"
        Me.lblInvertOpacity.Size = New System.Drawing.Size(152, 21)
        Me.lblInvertOpacity.TabIndex = 139
        Me.lblInvertOpacity.Text = "Invert Opacity:"
        Me.lblInvertOpacity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkInvertOpacity
        '
        Me.chkInvertOpacity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkInvertOpacity.AutoEllipsis = True
        Me.chkInvertOpacity.Location = New System.Drawing.Point(168, 56)
        Me.chkInvertOpacity.Name = "chkInvertOpacity"
        Me.chkInvertOpacity.Size = New System.Drawing.Size(400, 21)
        Me.chkInvertOpacity.TabIndex = 1
        Me.chkInvertOpacity.Text = "Invert value to opacity mapping (value = 1 - value)"
        '
        'gbOpacityMapping
        '
        Me.gbOpacityMapping.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbOpacityMapping.Controls.Add(Me.cmdAdjustAttractorOpacity)
        Me.gbOpacityMapping.Controls.Add(Me.Label29)
        Me.gbOpacityMapping.Controls.Add(Me.lblInvertOpacity)
        Me.gbOpacityMapping.Controls.Add(Me.Label11)
        Me.gbOpacityMapping.Controls.Add(Me.chkInvertOpacity)
        Me.gbOpacityMapping.Controls.Add(Me.Label12)
        Me.gbOpacityMapping.Controls.Add(Me.cboOpacityMapping)
        Me.gbOpacityMapping.Controls.Add(Me.Label26)
        Me.gbOpacityMapping.Controls.Add(Me.txtOpacityFactor)
        Me.gbOpacityMapping.Location = New System.Drawing.Point(0, 568)
        Me.gbOpacityMapping.Name = "gbOpacityMapping"
        Me.gbOpacityMapping.Size = New System.Drawing.Size(576, 152)
        Me.gbOpacityMapping.TabIndex = 3
        Me.gbOpacityMapping.TabStop = False
        Me.gbOpacityMapping.Text = "Opacity Mapping"
        '
        'cmdAdjustAttractorOpacity
        '
        Me.cmdAdjustAttractorOpacity.Location = New System.Drawing.Point(168, 120)
        Me.cmdAdjustAttractorOpacity.Name = "cmdAdjustAttractorOpacity"
        Me.cmdAdjustAttractorOpacity.Size = New System.Drawing.Size(272, 24)
        Me.cmdAdjustAttractorOpacity.TabIndex = 3
        Me.cmdAdjustAttractorOpacity.Text = "Adjust Attractor Opacity"
        '
        'Label29
        '
        Me.Label29.AutoEllipsis = True
        Me.Label29.Location = New System.Drawing.Point(8, 120)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(152, 21)
        Me.Label29.TabIndex = 140
        Me.Label29.Text = "Attractor Opacity:"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OrbitalControllerControl
        '
        Me.Controls.Add(Me.gbOpacityMapping)
        Me.Controls.Add(Me.gbColorSpaceAdjustment)
        Me.Controls.Add(Me.gbDepthAdjustment)
        Me.Controls.Add(Me.textureList)
        Me.Controls.Add(Me.gbLightnessAdjustment)
        Me.Controls.Add(Me.gbInstructions)
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.gradientList)
        Me.Controls.Add(Me.gbColorAdjustment)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "OrbitalControllerControl"
        Me.Size = New System.Drawing.Size(576, 2157)
        Me.gbMain.ResumeLayout(False)
        Me.gbInstructions.ResumeLayout(False)
        Me.gbColorAdjustment.ResumeLayout(False)
        Me.gbColorAdjustment.PerformLayout()
        Me.gbLightnessAdjustment.ResumeLayout(False)
        Me.gbLightnessAdjustment.PerformLayout()
        Me.gbDepthAdjustment.ResumeLayout(False)
        Me.gbDepthAdjustment.PerformLayout()
        Me.gbColorSpaceAdjustment.ResumeLayout(False)
        Me.gbColorSpaceAdjustment.PerformLayout()
        Me.gbOpacityMapping.ResumeLayout(False)
        Me.gbOpacityMapping.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtMaxLightness As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtGamma As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMinLightness As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkAdjustLightness As System.Windows.Forms.CheckBox
    Friend WithEvents gbInstructions As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtOpacityFactor As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtContrast As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtBrightness As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents chkForceExecution As System.Windows.Forms.CheckBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txtContrastCenter As MiveNex.Utilities.NumericTextBox
    Friend WithEvents gbColorAdjustment As System.Windows.Forms.GroupBox
    Friend WithEvents gbLightnessAdjustment As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkScaleLightness As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkAdjustDepth As System.Windows.Forms.CheckBox
    Friend WithEvents lightnessProcessor As MiveNex.FractalTools.TransferProcessorControl
    Friend WithEvents txtInstructions As MiveNex.Utilities.RichTextBoxEx
    Friend WithEvents gbDepthAdjustment As System.Windows.Forms.GroupBox
    Friend WithEvents depthProcessor As MiveNex.FractalTools.TransferProcessorControl
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents chkScaleDepth As System.Windows.Forms.CheckBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtMaxDepth As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtMinDepth As MiveNex.Utilities.NumericTextBox
    Friend WithEvents gbColorSpaceAdjustment As System.Windows.Forms.GroupBox
    Friend WithEvents txtLightnessAdjustment As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtSaturationAdjustment As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtHueAdjustment As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents lblLightness As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents cboOpacityMapping As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents lblInvertOpacity As System.Windows.Forms.Label
    Friend WithEvents chkInvertOpacity As System.Windows.Forms.CheckBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents chkApplyOpacity As System.Windows.Forms.CheckBox
    Friend WithEvents gbOpacityMapping As System.Windows.Forms.GroupBox
    Friend WithEvents cboColorSpace As System.Windows.Forms.ComboBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents chkTransformationArrayActive As System.Windows.Forms.CheckBox
    Friend WithEvents lblDepthLightnessBlend As System.Windows.Forms.Label
    Friend WithEvents cboDepthLightnessBlend As System.Windows.Forms.ComboBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents cmdAdjustAttractorOpacity As System.Windows.Forms.Button
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents txtContrastAdjustmentCenter As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents txtContrastAdjustment As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents chkContrastLuminance As System.Windows.Forms.CheckBox
    Friend WithEvents lblBlendColors As System.Windows.Forms.Label
    Friend WithEvents chkBlendColors As System.Windows.Forms.CheckBox
    Friend WithEvents textureList As MiveNex.FractalTools.TextureListControl

End Class
End Namespace
