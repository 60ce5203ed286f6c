Namespace MiveNex.FractalTools
Partial Class ClassicControllerControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            DisposeFonts()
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gradientList = New MiveNex.FractalTools.GradientListControl()
        Me.textureList = New MiveNex.FractalTools.TextureListControl()
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.chkTransformationArrayActive = New System.Windows.Forms.CheckBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.chkApplyDepth = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.chkForceExecution = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtOpacityFactor = New MiveNex.Utilities.NumericTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.chkApply3D = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtContrast = New MiveNex.Utilities.NumericTextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtBrightness = New MiveNex.Utilities.NumericTextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtGamma = New MiveNex.Utilities.NumericTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.gbInstructions = New System.Windows.Forms.GroupBox()
        Me.txtInstructions = New MiveNex.Utilities.RichTextBoxEx()
        Me.gb3DMapping = New System.Windows.Forms.GroupBox()
        Me.cboMap3DType = New System.Windows.Forms.ComboBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.chkApplyDepth3D = New System.Windows.Forms.CheckBox()
        Me.txtDepthFactor3D = New MiveNex.Utilities.NumericTextBox()
        Me.txtDepthPower3D = New MiveNex.Utilities.NumericTextBox()
        Me.lblDepthFactor3DDetails = New System.Windows.Forms.Label()
        Me.lblDepthFactor3D = New System.Windows.Forms.Label()
        Me.lblDepthPower3D = New System.Windows.Forms.Label()
        Me.lblDepthPower3DDetails = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.txtCurvature = New MiveNex.Utilities.NumericTextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtSpecularN = New MiveNex.Utilities.NumericTextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtSpecularK = New MiveNex.Utilities.NumericTextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtAmbientLight = New MiveNex.Utilities.NumericTextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtLightIntensity = New MiveNex.Utilities.NumericTextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.gbColorAdjustment = New System.Windows.Forms.GroupBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.chkContrastLuminance = New System.Windows.Forms.CheckBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txtContrastCenter = New MiveNex.Utilities.NumericTextBox()
        Me.gbDepthMapping = New System.Windows.Forms.GroupBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.chkHighlightDepth = New System.Windows.Forms.CheckBox()
        Me.txtDepthFactor = New MiveNex.Utilities.NumericTextBox()
        Me.txtDepthPower = New MiveNex.Utilities.NumericTextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.gbColorSpaceAdjustment = New System.Windows.Forms.GroupBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.txtContrastAdjustmentCenter = New MiveNex.Utilities.NumericTextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.txtContrastAdjustment = New MiveNex.Utilities.NumericTextBox()
        Me.cboColorSpace = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtLightnessAdjustment = New MiveNex.Utilities.NumericTextBox()
        Me.txtSaturationAdjustment = New MiveNex.Utilities.NumericTextBox()
        Me.txtHueAdjustment = New MiveNex.Utilities.NumericTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblLightness = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.chkClearMSetPoints = New System.Windows.Forms.CheckBox()
        Me.lblPower = New System.Windows.Forms.Label()
        Me.txtPower = New MiveNex.Utilities.NumericTextBox()
        Me.lblPowerDetails = New System.Windows.Forms.Label()
        Me.lblFactor = New System.Windows.Forms.Label()
        Me.txtFactor = New MiveNex.Utilities.NumericTextBox()
        Me.lblFactorDetails = New System.Windows.Forms.Label()
        Me.lblOffset = New System.Windows.Forms.Label()
        Me.txtOffset = New MiveNex.Utilities.NumericTextBox()
        Me.lblOffsetDetails = New System.Windows.Forms.Label()
        Me.lblBounceValue = New System.Windows.Forms.Label()
        Me.chkBounceValue = New System.Windows.Forms.CheckBox()
        Me.lblBounceCenter = New System.Windows.Forms.Label()
        Me.txtBounceCenter = New MiveNex.Utilities.NumericTextBox()
        Me.lblBounceCenterDetails = New System.Windows.Forms.Label()
        Me.lblSmoothBounce = New System.Windows.Forms.Label()
        Me.chkSmoothBounce = New System.Windows.Forms.CheckBox()
        Me.lblInvertValue = New System.Windows.Forms.Label()
        Me.chkInvertValue = New System.Windows.Forms.CheckBox()
        Me.lblDepthMapping = New System.Windows.Forms.Label()
        Me.cboDepthMapping = New System.Windows.Forms.ComboBox()
        Me.lblInvertDepth = New System.Windows.Forms.Label()
        Me.chkInvertDepth = New System.Windows.Forms.CheckBox()
        Me.gbMain.SuspendLayout()
        Me.gbInstructions.SuspendLayout()
        Me.gb3DMapping.SuspendLayout()
        Me.gbColorAdjustment.SuspendLayout()
        Me.gbDepthMapping.SuspendLayout()
        Me.gbColorSpaceAdjustment.SuspendLayout()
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
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label20)
        Me.gbMain.Controls.Add(Me.chkTransformationArrayActive)
        Me.gbMain.Controls.Add(Me.Label31)
        Me.gbMain.Controls.Add(Me.chkApplyDepth)
        Me.gbMain.Controls.Add(Me.Label10)
        Me.gbMain.Controls.Add(Me.chkForceExecution)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.txtOpacityFactor)
        Me.gbMain.Controls.Add(Me.Label5)
        Me.gbMain.Controls.Add(Me.Label45)
        Me.gbMain.Controls.Add(Me.Label13)
        Me.gbMain.Controls.Add(Me.chkApply3D)
        Me.gbMain.Controls.Add(Me.chkClearMSetPoints)
        Me.gbMain.Location = New System.Drawing.Point(0, 312)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 216)
        Me.gbMain.TabIndex = 2
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Properties"
        '
        'chkClearMSetPoints
        '
        Me.chkClearMSetPoints.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkClearMSetPoints.AutoEllipsis = True
        Me.chkClearMSetPoints.Location = New System.Drawing.Point(168, 56)
        Me.chkClearMSetPoints.Name = "chkClearMSetPoints"
        Me.chkClearMSetPoints.Size = New System.Drawing.Size(400, 21)
        Me.chkClearMSetPoints.TabIndex = 1
        Me.chkClearMSetPoints.Text = "Make points that reach the maximum dwell transparent"
        '
        'Label20
        '
        Me.Label20.AutoEllipsis = True
        Me.Label20.Location = New System.Drawing.Point(8, 152)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(152, 21)
        Me.Label20.TabIndex = 129
        Me.Label20.Text = "Add Trans Array:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkTransformationArrayActive
        '
        Me.chkTransformationArrayActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTransformationArrayActive.AutoEllipsis = True
        Me.chkTransformationArrayActive.Location = New System.Drawing.Point(168, 152)
        Me.chkTransformationArrayActive.Name = "chkTransformationArrayActive"
        Me.chkTransformationArrayActive.Size = New System.Drawing.Size(400, 21)
        Me.chkTransformationArrayActive.TabIndex = 4
        Me.chkTransformationArrayActive.Text = "Check to access Transformations in this program"
        '
        'Label31
        '
        Me.Label31.AutoEllipsis = True
        Me.Label31.Location = New System.Drawing.Point(8, 120)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(152, 21)
        Me.Label31.TabIndex = 127
        Me.Label31.Text = "Apply Depth:"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkApplyDepth
        '
        Me.chkApplyDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkApplyDepth.AutoEllipsis = True
        Me.chkApplyDepth.Location = New System.Drawing.Point(168, 120)
        Me.chkApplyDepth.Name = "chkApplyDepth"
        Me.chkApplyDepth.Size = New System.Drawing.Size(400, 21)
        Me.chkApplyDepth.TabIndex = 3
        Me.chkApplyDepth.Text = "Apply Depth processing to fractal image"
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 184)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 123
        Me.Label10.Text = "Force Execution:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkForceExecution
        '
        Me.chkForceExecution.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkForceExecution.AutoEllipsis = True
        Me.chkForceExecution.Location = New System.Drawing.Point(168, 184)
        Me.chkForceExecution.Name = "chkForceExecution"
        Me.chkForceExecution.Size = New System.Drawing.Size(400, 21)
        Me.chkForceExecution.TabIndex = 5
        Me.chkForceExecution.Text = "Check to force these instructions to execute"
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(256, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(312, 21)
        Me.Label4.TabIndex = 90
        Me.Label4.Text = "Use to scale resulting color's alpha value (0-1)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOpacityFactor
        '
        Me.txtOpacityFactor.AllowMinValue = False
        Me.txtOpacityFactor.DefaultValue = 1.0!
        Me.txtOpacityFactor.Location = New System.Drawing.Point(168, 24)
        Me.txtOpacityFactor.MaxValue = 1.0!
        Me.txtOpacityFactor.MinValue = 0.0!
        Me.txtOpacityFactor.Name = "txtOpacityFactor"
        Me.txtOpacityFactor.Size = New System.Drawing.Size(80, 21)
        Me.txtOpacityFactor.TabIndex = 0
        Me.txtOpacityFactor.Text = "1"
        Me.txtOpacityFactor.Value = 1.0!
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 88
        Me.Label5.Text = "Opacity Factor:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label45
        '
        Me.Label45.AutoEllipsis = True
        Me.Label45.Location = New System.Drawing.Point(8, 56)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(152, 21)
        Me.Label45.TabIndex = 60
        Me.Label45.Text = "Clear M-Set Points:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(8, 88)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 21)
        Me.Label13.TabIndex = 28
        Me.Label13.Text = "Apply 3D:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkApply3D
        '
        Me.chkApply3D.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkApply3D.AutoEllipsis = True
        Me.chkApply3D.Location = New System.Drawing.Point(168, 88)
        Me.chkApply3D.Name = "chkApply3D"
        Me.chkApply3D.Size = New System.Drawing.Size(400, 21)
        Me.chkApply3D.TabIndex = 2
        Me.chkApply3D.Text = "Apply 3D processing to fractal image"
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 21)
        Me.Label1.TabIndex = 96
        Me.Label1.Text = "Scale factor applied to color value (0.2 to 8)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtContrast
        '
        Me.txtContrast.DefaultValue = 1.0!
        Me.txtContrast.Location = New System.Drawing.Point(168, 56)
        Me.txtContrast.MaxValue = 8.0!
        Me.txtContrast.MinValue = 0.2!
        Me.txtContrast.Name = "txtContrast"
        Me.txtContrast.Size = New System.Drawing.Size(80, 21)
        Me.txtContrast.TabIndex = 1
        Me.txtContrast.Text = "1"
        Me.txtContrast.Value = 1.0!
        '
        'Label16
        '
        Me.Label16.AutoEllipsis = True
        Me.Label16.Location = New System.Drawing.Point(8, 56)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(152, 21)
        Me.Label16.TabIndex = 94
        Me.Label16.Text = "Contrast:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(256, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 21)
        Me.Label3.TabIndex = 93
        Me.Label3.Text = "Delta added to color value (-1 to 1)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(8, 24)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(152, 21)
        Me.Label12.TabIndex = 91
        Me.Label12.Text = "Brightness:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(256, 152)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 21)
        Me.Label6.TabIndex = 87
        Me.Label6.Text = "Power factor applied to color value (0.2 to 8)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 152)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 85
        Me.Label2.Text = "Gamma:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbInstructions
        '
        Me.gbInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInstructions.Controls.Add(Me.txtInstructions)
        Me.gbInstructions.Location = New System.Drawing.Point(0, 1688)
        Me.gbInstructions.Name = "gbInstructions"
        Me.gbInstructions.Size = New System.Drawing.Size(576, 102)
        Me.gbInstructions.TabIndex = 7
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
        Me.txtInstructions.Size = New System.Drawing.Size(560, 78)
        Me.txtInstructions.TabIndex = 0
        Me.txtInstructions.Text = ""
        Me.txtInstructions.WordWrap = False
        '
        'gb3DMapping
        '
        Me.gb3DMapping.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gb3DMapping.Controls.Add(Me.cboMap3DType)
        Me.gb3DMapping.Controls.Add(Me.Label35)
        Me.gb3DMapping.Controls.Add(Me.Label17)
        Me.gb3DMapping.Controls.Add(Me.chkApplyDepth3D)
        Me.gb3DMapping.Controls.Add(Me.txtDepthFactor3D)
        Me.gb3DMapping.Controls.Add(Me.txtDepthPower3D)
        Me.gb3DMapping.Controls.Add(Me.lblDepthFactor3DDetails)
        Me.gb3DMapping.Controls.Add(Me.lblDepthFactor3D)
        Me.gb3DMapping.Controls.Add(Me.lblDepthPower3D)
        Me.gb3DMapping.Controls.Add(Me.lblDepthPower3DDetails)
        Me.gb3DMapping.Controls.Add(Me.Label33)
        Me.gb3DMapping.Controls.Add(Me.txtCurvature)
        Me.gb3DMapping.Controls.Add(Me.Label34)
        Me.gb3DMapping.Controls.Add(Me.Label27)
        Me.gb3DMapping.Controls.Add(Me.txtSpecularN)
        Me.gb3DMapping.Controls.Add(Me.Label28)
        Me.gb3DMapping.Controls.Add(Me.Label25)
        Me.gb3DMapping.Controls.Add(Me.txtSpecularK)
        Me.gb3DMapping.Controls.Add(Me.Label26)
        Me.gb3DMapping.Controls.Add(Me.Label23)
        Me.gb3DMapping.Controls.Add(Me.txtAmbientLight)
        Me.gb3DMapping.Controls.Add(Me.Label24)
        Me.gb3DMapping.Controls.Add(Me.Label21)
        Me.gb3DMapping.Controls.Add(Me.txtLightIntensity)
        Me.gb3DMapping.Controls.Add(Me.Label22)
        Me.gb3DMapping.Controls.Add(Me.lblPower)
        Me.gb3DMapping.Controls.Add(Me.txtPower)
        Me.gb3DMapping.Controls.Add(Me.lblPowerDetails)
        Me.gb3DMapping.Controls.Add(Me.lblFactor)
        Me.gb3DMapping.Controls.Add(Me.txtFactor)
        Me.gb3DMapping.Controls.Add(Me.lblFactorDetails)
        Me.gb3DMapping.Controls.Add(Me.lblOffset)
        Me.gb3DMapping.Controls.Add(Me.txtOffset)
        Me.gb3DMapping.Controls.Add(Me.lblOffsetDetails)
        Me.gb3DMapping.Controls.Add(Me.lblBounceValue)
        Me.gb3DMapping.Controls.Add(Me.chkBounceValue)
        Me.gb3DMapping.Controls.Add(Me.lblBounceCenter)
        Me.gb3DMapping.Controls.Add(Me.txtBounceCenter)
        Me.gb3DMapping.Controls.Add(Me.lblBounceCenterDetails)
        Me.gb3DMapping.Controls.Add(Me.lblSmoothBounce)
        Me.gb3DMapping.Controls.Add(Me.chkSmoothBounce)
        Me.gb3DMapping.Controls.Add(Me.lblInvertValue)
        Me.gb3DMapping.Controls.Add(Me.chkInvertValue)
        Me.gb3DMapping.Location = New System.Drawing.Point(0, 952)
        Me.gb3DMapping.Name = "gb3DMapping"
        Me.gb3DMapping.Size = New System.Drawing.Size(576, 536)
        Me.gb3DMapping.TabIndex = 5
        Me.gb3DMapping.TabStop = False
        Me.gb3DMapping.Text = "3D Mapping"
        '
        'lblPower
        '
        Me.lblPower.AutoEllipsis = True
        Me.lblPower.Location = New System.Drawing.Point(8, 184)
        Me.lblPower.Name = "lblPower"
        Me.lblPower.Size = New System.Drawing.Size(152, 21)
        Me.lblPower.TabIndex = 170
        Me.lblPower.Text = "Power:"
        Me.lblPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPower
        '
        Me.txtPower.AllowMinValue = False
        Me.txtPower.MinValue = 0!
        Me.txtPower.DefaultValue = 1!
        Me.txtPower.Location = New System.Drawing.Point(168, 184)
        Me.txtPower.Name = "txtPower"
        Me.txtPower.Size = New System.Drawing.Size(80, 21)
        Me.txtPower.TabIndex = 5
        Me.txtPower.Text = "1"
        Me.txtPower.Value = 1!
        '
        'lblPowerDetails
        '
        Me.lblPowerDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPowerDetails.AutoEllipsis = True
        Me.lblPowerDetails.Location = New System.Drawing.Point(256, 184)
        Me.lblPowerDetails.Name = "lblPowerDetails"
        Me.lblPowerDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblPowerDetails.TabIndex = 171
        Me.lblPowerDetails.Text = "Power applied to the mapped value (> 0)"
        Me.lblPowerDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFactor
        '
        Me.lblFactor.AutoEllipsis = True
        Me.lblFactor.Location = New System.Drawing.Point(8, 216)
        Me.lblFactor.Name = "lblFactor"
        Me.lblFactor.Size = New System.Drawing.Size(152, 21)
        Me.lblFactor.TabIndex = 172
        Me.lblFactor.Text = "Factor:"
        Me.lblFactor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFactor
        '
        Me.txtFactor.DefaultValue = 1!
        Me.txtFactor.Location = New System.Drawing.Point(168, 216)
        Me.txtFactor.Name = "txtFactor"
        Me.txtFactor.Size = New System.Drawing.Size(80, 21)
        Me.txtFactor.TabIndex = 6
        Me.txtFactor.Text = "1"
        Me.txtFactor.Value = 1!
        '
        'lblFactorDetails
        '
        Me.lblFactorDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFactorDetails.AutoEllipsis = True
        Me.lblFactorDetails.Location = New System.Drawing.Point(256, 216)
        Me.lblFactorDetails.Name = "lblFactorDetails"
        Me.lblFactorDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblFactorDetails.TabIndex = 173
        Me.lblFactorDetails.Text = "Factor applied to the mapped value"
        Me.lblFactorDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOffset
        '
        Me.lblOffset.AutoEllipsis = True
        Me.lblOffset.Location = New System.Drawing.Point(8, 248)
        Me.lblOffset.Name = "lblOffset"
        Me.lblOffset.Size = New System.Drawing.Size(152, 21)
        Me.lblOffset.TabIndex = 174
        Me.lblOffset.Text = "Offset:"
        Me.lblOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.DefaultValue = 0!
        Me.txtOffset.Location = New System.Drawing.Point(168, 248)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.Size = New System.Drawing.Size(80, 21)
        Me.txtOffset.TabIndex = 7
        Me.txtOffset.Text = "0"
        Me.txtOffset.Value = 0!
        '
        'lblOffsetDetails
        '
        Me.lblOffsetDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOffsetDetails.AutoEllipsis = True
        Me.lblOffsetDetails.Location = New System.Drawing.Point(256, 248)
        Me.lblOffsetDetails.Name = "lblOffsetDetails"
        Me.lblOffsetDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblOffsetDetails.TabIndex = 175
        Me.lblOffsetDetails.Text = "Offset added to the mapped value"
        Me.lblOffsetDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBounceValue
        '
        Me.lblBounceValue.AutoEllipsis = True
        Me.lblBounceValue.Location = New System.Drawing.Point(8, 280)
        Me.lblBounceValue.Name = "lblBounceValue"
        Me.lblBounceValue.Size = New System.Drawing.Size(152, 21)
        Me.lblBounceValue.TabIndex = 176
        Me.lblBounceValue.Text = "Bounce Value:"
        Me.lblBounceValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkBounceValue
        '
        Me.chkBounceValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBounceValue.AutoEllipsis = True
        Me.chkBounceValue.Location = New System.Drawing.Point(168, 280)
        Me.chkBounceValue.Name = "chkBounceValue"
        Me.chkBounceValue.Size = New System.Drawing.Size(400, 21)
        Me.chkBounceValue.TabIndex = 8
        Me.chkBounceValue.Text = "Fold values above the bounce center back down"
        '
        'lblBounceCenter
        '
        Me.lblBounceCenter.AutoEllipsis = True
        Me.lblBounceCenter.Location = New System.Drawing.Point(8, 312)
        Me.lblBounceCenter.Name = "lblBounceCenter"
        Me.lblBounceCenter.Size = New System.Drawing.Size(152, 21)
        Me.lblBounceCenter.TabIndex = 177
        Me.lblBounceCenter.Text = "Bounce Center:"
        Me.lblBounceCenter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBounceCenter
        '
        Me.txtBounceCenter.AllowMaxValue = False
        Me.txtBounceCenter.AllowMinValue = False
        Me.txtBounceCenter.MaxValue = 1!
        Me.txtBounceCenter.MinValue = 0!
        Me.txtBounceCenter.DefaultValue = 0.5!
        Me.txtBounceCenter.Location = New System.Drawing.Point(168, 312)
        Me.txtBounceCenter.Name = "txtBounceCenter"
        Me.txtBounceCenter.Size = New System.Drawing.Size(80, 21)
        Me.txtBounceCenter.TabIndex = 9
        Me.txtBounceCenter.Text = "0.5"
        Me.txtBounceCenter.Value = 0.5!
        '
        'lblBounceCenterDetails
        '
        Me.lblBounceCenterDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBounceCenterDetails.AutoEllipsis = True
        Me.lblBounceCenterDetails.Location = New System.Drawing.Point(256, 312)
        Me.lblBounceCenterDetails.Name = "lblBounceCenterDetails"
        Me.lblBounceCenterDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblBounceCenterDetails.TabIndex = 178
        Me.lblBounceCenterDetails.Text = "Position of the fold (0-1)"
        Me.lblBounceCenterDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSmoothBounce
        '
        Me.lblSmoothBounce.AutoEllipsis = True
        Me.lblSmoothBounce.Location = New System.Drawing.Point(8, 344)
        Me.lblSmoothBounce.Name = "lblSmoothBounce"
        Me.lblSmoothBounce.Size = New System.Drawing.Size(152, 21)
        Me.lblSmoothBounce.TabIndex = 179
        Me.lblSmoothBounce.Text = "Smooth Bounce:"
        Me.lblSmoothBounce.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkSmoothBounce
        '
        Me.chkSmoothBounce.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSmoothBounce.AutoEllipsis = True
        Me.chkSmoothBounce.Location = New System.Drawing.Point(168, 344)
        Me.chkSmoothBounce.Name = "chkSmoothBounce"
        Me.chkSmoothBounce.Size = New System.Drawing.Size(400, 21)
        Me.chkSmoothBounce.TabIndex = 10
        Me.chkSmoothBounce.Text = "Smooth the value about the fold"
        '
        'lblInvertValue
        '
        Me.lblInvertValue.AutoEllipsis = True
        Me.lblInvertValue.Location = New System.Drawing.Point(8, 376)
        Me.lblInvertValue.Name = "lblInvertValue"
        Me.lblInvertValue.Size = New System.Drawing.Size(152, 21)
        Me.lblInvertValue.TabIndex = 180
        Me.lblInvertValue.Text = "Invert Value:"
        Me.lblInvertValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkInvertValue
        '
        Me.chkInvertValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkInvertValue.AutoEllipsis = True
        Me.chkInvertValue.Location = New System.Drawing.Point(168, 376)
        Me.chkInvertValue.Name = "chkInvertValue"
        Me.chkInvertValue.Size = New System.Drawing.Size(400, 21)
        Me.chkInvertValue.TabIndex = 11
        Me.chkInvertValue.Text = "Invert the mapped value"
        '
        'cboMap3DType
        '
        Me.cboMap3DType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMap3DType.Location = New System.Drawing.Point(168, 24)
        Me.cboMap3DType.Name = "cboMap3DType"
        Me.cboMap3DType.Size = New System.Drawing.Size(272, 21)
        Me.cboMap3DType.TabIndex = 0
        '
        'Label35
        '
        Me.Label35.AutoEllipsis = True
        Me.Label35.Location = New System.Drawing.Point(8, 24)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(152, 21)
        Me.Label35.TabIndex = 153
        Me.Label35.Text = "Map To:"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(8, 440)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 21)
        Me.Label17.TabIndex = 151
        Me.Label17.Text = "Apply Depth:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkApplyDepth3D
        '
        Me.chkApplyDepth3D.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkApplyDepth3D.AutoEllipsis = True
        Me.chkApplyDepth3D.Location = New System.Drawing.Point(168, 440)
        Me.chkApplyDepth3D.Name = "chkApplyDepth3D"
        Me.chkApplyDepth3D.Size = New System.Drawing.Size(400, 21)
        Me.chkApplyDepth3D.TabIndex = 13
        Me.chkApplyDepth3D.Text = "Apply depth processing to value to strengthen 3D effect"
        '
        'txtDepthFactor3D
        '
        Me.txtDepthFactor3D.AllowMinValue = False
        Me.txtDepthFactor3D.DefaultValue = 0.8!
        Me.txtDepthFactor3D.Location = New System.Drawing.Point(168, 504)
        Me.txtDepthFactor3D.MaxValue = 1.0!
        Me.txtDepthFactor3D.MinValue = 0.0!
        Me.txtDepthFactor3D.Name = "txtDepthFactor3D"
        Me.txtDepthFactor3D.Size = New System.Drawing.Size(80, 21)
        Me.txtDepthFactor3D.TabIndex = 15
        Me.txtDepthFactor3D.Text = "0.8"
        Me.txtDepthFactor3D.Value = 0.8!
        '
        'txtDepthPower3D
        '
        Me.txtDepthPower3D.AllowMinValue = False
        Me.txtDepthPower3D.DefaultValue = 0.4!
        Me.txtDepthPower3D.Location = New System.Drawing.Point(168, 472)
        Me.txtDepthPower3D.MinValue = 0.0!
        Me.txtDepthPower3D.Name = "txtDepthPower3D"
        Me.txtDepthPower3D.Size = New System.Drawing.Size(80, 21)
        Me.txtDepthPower3D.TabIndex = 14
        Me.txtDepthPower3D.Text = "0.4"
        Me.txtDepthPower3D.Value = 0.4!
        '
        'lblDepthFactor3DDetails
        '
        Me.lblDepthFactor3DDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDepthFactor3DDetails.AutoEllipsis = True
        Me.lblDepthFactor3DDetails.Location = New System.Drawing.Point(256, 504)
        Me.lblDepthFactor3DDetails.Name = "lblDepthFactor3DDetails"
        Me.lblDepthFactor3DDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblDepthFactor3DDetails.TabIndex = 149
        Me.lblDepthFactor3DDetails.Text = "Factor used at maximum depth (0-1)"
        Me.lblDepthFactor3DDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDepthFactor3D
        '
        Me.lblDepthFactor3D.AutoEllipsis = True
        Me.lblDepthFactor3D.Location = New System.Drawing.Point(8, 504)
        Me.lblDepthFactor3D.Name = "lblDepthFactor3D"
        Me.lblDepthFactor3D.Size = New System.Drawing.Size(152, 21)
        Me.lblDepthFactor3D.TabIndex = 148
        Me.lblDepthFactor3D.Text = "Depth Factor:"
        Me.lblDepthFactor3D.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDepthPower3D
        '
        Me.lblDepthPower3D.AutoEllipsis = True
        Me.lblDepthPower3D.Location = New System.Drawing.Point(8, 472)
        Me.lblDepthPower3D.Name = "lblDepthPower3D"
        Me.lblDepthPower3D.Size = New System.Drawing.Size(152, 21)
        Me.lblDepthPower3D.TabIndex = 146
        Me.lblDepthPower3D.Text = "Depth Power:"
        Me.lblDepthPower3D.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDepthPower3DDetails
        '
        Me.lblDepthPower3DDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDepthPower3DDetails.AutoEllipsis = True
        Me.lblDepthPower3DDetails.Location = New System.Drawing.Point(256, 472)
        Me.lblDepthPower3DDetails.Name = "lblDepthPower3DDetails"
        Me.lblDepthPower3DDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblDepthPower3DDetails.TabIndex = 147
        Me.lblDepthPower3DDetails.Text = "Defines shape of power curve, 1 - linear (> 0)"
        Me.lblDepthPower3DDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label33
        '
        Me.Label33.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label33.AutoEllipsis = True
        Me.Label33.Location = New System.Drawing.Point(256, 408)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(312, 21)
        Me.Label33.TabIndex = 72
        Me.Label33.Text = "Increase to soften 3D effect at edges (1 to 2)"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCurvature
        '
        Me.txtCurvature.DefaultValue = 1.2!
        Me.txtCurvature.Location = New System.Drawing.Point(168, 408)
        Me.txtCurvature.MaxValue = 2.0!
        Me.txtCurvature.MinValue = 1.0!
        Me.txtCurvature.Name = "txtCurvature"
        Me.txtCurvature.Size = New System.Drawing.Size(80, 21)
        Me.txtCurvature.TabIndex = 12
        Me.txtCurvature.Text = "1.2"
        Me.txtCurvature.Value = 1.2!
        '
        'Label34
        '
        Me.Label34.AutoEllipsis = True
        Me.Label34.Location = New System.Drawing.Point(8, 408)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(152, 21)
        Me.Label34.TabIndex = 70
        Me.Label34.Text = "Curvature:"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label27
        '
        Me.Label27.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label27.AutoEllipsis = True
        Me.Label27.Location = New System.Drawing.Point(256, 152)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(312, 21)
        Me.Label27.TabIndex = 63
        Me.Label27.Text = "Reflected light, increase for smaller area (> 0)"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSpecularN
        '
        Me.txtSpecularN.DefaultValue = 50.0!
        Me.txtSpecularN.IntegerValue = True
        Me.txtSpecularN.Location = New System.Drawing.Point(168, 152)
        Me.txtSpecularN.MinValue = 1.0!
        Me.txtSpecularN.Name = "txtSpecularN"
        Me.txtSpecularN.Size = New System.Drawing.Size(80, 21)
        Me.txtSpecularN.TabIndex = 4
        Me.txtSpecularN.Text = "50"
        Me.txtSpecularN.Value = 50.0!
        '
        'Label28
        '
        Me.Label28.AutoEllipsis = True
        Me.Label28.Location = New System.Drawing.Point(8, 152)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(152, 21)
        Me.Label28.TabIndex = 61
        Me.Label28.Text = "Specular N:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label25
        '
        Me.Label25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label25.AutoEllipsis = True
        Me.Label25.Location = New System.Drawing.Point(256, 120)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(312, 21)
        Me.Label25.TabIndex = 60
        Me.Label25.Text = "Reflected light, decrease for less effect (0-1)"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSpecularK
        '
        Me.txtSpecularK.DefaultValue = 0.02!
        Me.txtSpecularK.Location = New System.Drawing.Point(168, 120)
        Me.txtSpecularK.MaxValue = 1.0!
        Me.txtSpecularK.MinValue = 0.0!
        Me.txtSpecularK.Name = "txtSpecularK"
        Me.txtSpecularK.Size = New System.Drawing.Size(80, 21)
        Me.txtSpecularK.TabIndex = 3
        Me.txtSpecularK.Text = "0.02"
        Me.txtSpecularK.Value = 0.02!
        '
        'Label26
        '
        Me.Label26.AutoEllipsis = True
        Me.Label26.Location = New System.Drawing.Point(8, 120)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(152, 21)
        Me.Label26.TabIndex = 58
        Me.Label26.Text = "Specular K:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label23
        '
        Me.Label23.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label23.AutoEllipsis = True
        Me.Label23.Location = New System.Drawing.Point(256, 88)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(312, 21)
        Me.Label23.TabIndex = 57
        Me.Label23.Text = "Ambient light contribution (0 - 255)"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAmbientLight
        '
        Me.txtAmbientLight.DefaultValue = 0.0!
        Me.txtAmbientLight.IntegerValue = True
        Me.txtAmbientLight.Location = New System.Drawing.Point(168, 88)
        Me.txtAmbientLight.MaxValue = 255.0!
        Me.txtAmbientLight.MinValue = 0.0!
        Me.txtAmbientLight.Name = "txtAmbientLight"
        Me.txtAmbientLight.Size = New System.Drawing.Size(80, 21)
        Me.txtAmbientLight.TabIndex = 2
        Me.txtAmbientLight.Text = "0"
        Me.txtAmbientLight.Value = 0.0!
        '
        'Label24
        '
        Me.Label24.AutoEllipsis = True
        Me.Label24.Location = New System.Drawing.Point(8, 88)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(152, 21)
        Me.Label24.TabIndex = 55
        Me.Label24.Text = "Ambient Light:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(256, 56)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(312, 21)
        Me.Label21.TabIndex = 54
        Me.Label21.Text = "Intensity of light source (0 - 255)"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLightIntensity
        '
        Me.txtLightIntensity.DefaultValue = 240.0!
        Me.txtLightIntensity.IntegerValue = True
        Me.txtLightIntensity.Location = New System.Drawing.Point(168, 56)
        Me.txtLightIntensity.MaxValue = 255.0!
        Me.txtLightIntensity.MinValue = 0.0!
        Me.txtLightIntensity.Name = "txtLightIntensity"
        Me.txtLightIntensity.Size = New System.Drawing.Size(80, 21)
        Me.txtLightIntensity.TabIndex = 1
        Me.txtLightIntensity.Text = "240"
        Me.txtLightIntensity.Value = 240.0!
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(8, 56)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 21)
        Me.Label22.TabIndex = 52
        Me.Label22.Text = "Light Intensity:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.gbColorAdjustment.Controls.Add(Me.txtGamma)
        Me.gbColorAdjustment.Controls.Add(Me.Label12)
        Me.gbColorAdjustment.Controls.Add(Me.Label16)
        Me.gbColorAdjustment.Controls.Add(Me.Label3)
        Me.gbColorAdjustment.Controls.Add(Me.txtBrightness)
        Me.gbColorAdjustment.Controls.Add(Me.Label6)
        Me.gbColorAdjustment.Controls.Add(Me.Label2)
        Me.gbColorAdjustment.Controls.Add(Me.txtContrast)
        Me.gbColorAdjustment.Controls.Add(Me.Label1)
        Me.gbColorAdjustment.Location = New System.Drawing.Point(0, 760)
        Me.gbColorAdjustment.Name = "gbColorAdjustment"
        Me.gbColorAdjustment.Size = New System.Drawing.Size(576, 184)
        Me.gbColorAdjustment.TabIndex = 4
        Me.gbColorAdjustment.TabStop = False
        Me.gbColorAdjustment.Text = "Color Adjustment"
        '
        'Label52
        '
        Me.Label52.AutoEllipsis = True
        Me.Label52.Location = New System.Drawing.Point(8, 120)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(152, 21)
        Me.Label52.TabIndex = 129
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
        Me.Label32.TabIndex = 107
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
        Me.Label40.TabIndex = 108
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
        'gbDepthMapping
        '
        Me.gbDepthMapping.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDepthMapping.Controls.Add(Me.Label41)
        Me.gbDepthMapping.Controls.Add(Me.chkHighlightDepth)
        Me.gbDepthMapping.Controls.Add(Me.txtDepthFactor)
        Me.gbDepthMapping.Controls.Add(Me.txtDepthPower)
        Me.gbDepthMapping.Controls.Add(Me.Label9)
        Me.gbDepthMapping.Controls.Add(Me.Label19)
        Me.gbDepthMapping.Controls.Add(Me.Label29)
        Me.gbDepthMapping.Controls.Add(Me.Label18)
        Me.gbDepthMapping.Controls.Add(Me.lblDepthMapping)
        Me.gbDepthMapping.Controls.Add(Me.cboDepthMapping)
        Me.gbDepthMapping.Controls.Add(Me.lblInvertDepth)
        Me.gbDepthMapping.Controls.Add(Me.chkInvertDepth)
        Me.gbDepthMapping.Location = New System.Drawing.Point(0, 1496)
        Me.gbDepthMapping.Name = "gbDepthMapping"
        Me.gbDepthMapping.Size = New System.Drawing.Size(576, 184)
        Me.gbDepthMapping.TabIndex = 6
        Me.gbDepthMapping.TabStop = False
        Me.gbDepthMapping.Text = "Depth Mapping"
        '
        'lblDepthMapping
        '
        Me.lblDepthMapping.AutoEllipsis = True
        Me.lblDepthMapping.Location = New System.Drawing.Point(8, 24)
        Me.lblDepthMapping.Name = "lblDepthMapping"
        Me.lblDepthMapping.Size = New System.Drawing.Size(152, 21)
        Me.lblDepthMapping.TabIndex = 142
        Me.lblDepthMapping.Text = "Map To:"
        Me.lblDepthMapping.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboDepthMapping
        '
        Me.cboDepthMapping.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDepthMapping.Location = New System.Drawing.Point(168, 24)
        Me.cboDepthMapping.Name = "cboDepthMapping"
        Me.cboDepthMapping.Size = New System.Drawing.Size(272, 21)
        Me.cboDepthMapping.TabIndex = 0
        '
        'lblInvertDepth
        '
        Me.lblInvertDepth.AutoEllipsis = True
        Me.lblInvertDepth.Location = New System.Drawing.Point(8, 152)
        Me.lblInvertDepth.Name = "lblInvertDepth"
        Me.lblInvertDepth.Size = New System.Drawing.Size(152, 21)
        Me.lblInvertDepth.TabIndex = 143
        Me.lblInvertDepth.Text = "Invert Depth:"
        Me.lblInvertDepth.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkInvertDepth
        '
        Me.chkInvertDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkInvertDepth.AutoEllipsis = True
        Me.chkInvertDepth.Location = New System.Drawing.Point(168, 152)
        Me.chkInvertDepth.Name = "chkInvertDepth"
        Me.chkInvertDepth.Size = New System.Drawing.Size(400, 21)
        Me.chkInvertDepth.TabIndex = 4
        Me.chkInvertDepth.Text = "Invert the depth value"
        '
        'Label41
        '
        Me.Label41.AutoEllipsis = True
        Me.Label41.Location = New System.Drawing.Point(8, 120)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(152, 21)
        Me.Label41.TabIndex = 141
        Me.Label41.Text = "Highlight Depth:"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkHighlightDepth
        '
        Me.chkHighlightDepth.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkHighlightDepth.AutoEllipsis = True
        Me.chkHighlightDepth.Location = New System.Drawing.Point(168, 120)
        Me.chkHighlightDepth.Name = "chkHighlightDepth"
        Me.chkHighlightDepth.Size = New System.Drawing.Size(400, 21)
        Me.chkHighlightDepth.TabIndex = 3
        Me.chkHighlightDepth.Text = "Lighten rather than darken colors as depth increases"
        '
        'txtDepthFactor
        '
        Me.txtDepthFactor.AllowMinValue = False
        Me.txtDepthFactor.DefaultValue = 0.8!
        Me.txtDepthFactor.Location = New System.Drawing.Point(168, 88)
        Me.txtDepthFactor.MaxValue = 1.0!
        Me.txtDepthFactor.MinValue = 0.0!
        Me.txtDepthFactor.Name = "txtDepthFactor"
        Me.txtDepthFactor.Size = New System.Drawing.Size(80, 21)
        Me.txtDepthFactor.TabIndex = 2
        Me.txtDepthFactor.Text = "0.8"
        Me.txtDepthFactor.Value = 0.8!
        '
        'txtDepthPower
        '
        Me.txtDepthPower.AllowMinValue = False
        Me.txtDepthPower.DefaultValue = 0.4!
        Me.txtDepthPower.Location = New System.Drawing.Point(168, 56)
        Me.txtDepthPower.MinValue = 0.0!
        Me.txtDepthPower.Name = "txtDepthPower"
        Me.txtDepthPower.Size = New System.Drawing.Size(80, 21)
        Me.txtDepthPower.TabIndex = 1
        Me.txtDepthPower.Text = "0.4"
        Me.txtDepthPower.Value = 0.4!
        '
        'Label9
        '
        Me.Label9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(256, 88)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(312, 21)
        Me.Label9.TabIndex = 135
        Me.Label9.Text = "Factor used at maximum depth (0-1)"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label19
        '
        Me.Label19.AutoEllipsis = True
        Me.Label19.Location = New System.Drawing.Point(8, 88)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(152, 21)
        Me.Label19.TabIndex = 134
        Me.Label19.Text = "Depth Factor:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label29
        '
        Me.Label29.AutoEllipsis = True
        Me.Label29.Location = New System.Drawing.Point(8, 56)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(152, 21)
        Me.Label29.TabIndex = 131
        Me.Label29.Text = "Depth Power:"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.AutoEllipsis = True
        Me.Label18.Location = New System.Drawing.Point(256, 56)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(312, 21)
        Me.Label18.TabIndex = 132
        Me.Label18.Text = "Defines shape of power curve, 1 - linear (> 0)"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbColorSpaceAdjustment
        '
        Me.gbColorSpaceAdjustment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label36)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label49)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtContrastAdjustmentCenter)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label50)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label51)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtContrastAdjustment)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.cboColorSpace)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label15)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtLightnessAdjustment)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtSaturationAdjustment)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.txtHueAdjustment)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label7)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label8)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label14)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.lblLightness)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label42)
        Me.gbColorSpaceAdjustment.Controls.Add(Me.Label43)
        Me.gbColorSpaceAdjustment.Location = New System.Drawing.Point(0, 536)
        Me.gbColorSpaceAdjustment.Name = "gbColorSpaceAdjustment"
        Me.gbColorSpaceAdjustment.Size = New System.Drawing.Size(576, 216)
        Me.gbColorSpaceAdjustment.TabIndex = 3
        Me.gbColorSpaceAdjustment.TabStop = False
        Me.gbColorSpaceAdjustment.Text = "Color Space Adjustment"
        '
        'Label36
        '
        Me.Label36.AutoEllipsis = True
        Me.Label36.Location = New System.Drawing.Point(8, 184)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(152, 21)
        Me.Label36.TabIndex = 151
        Me.Label36.Text = "Contrast Center:"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label49
        '
        Me.Label49.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label49.AutoEllipsis = True
        Me.Label49.Location = New System.Drawing.Point(256, 184)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(312, 21)
        Me.Label49.TabIndex = 152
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
        Me.Label50.TabIndex = 149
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
        Me.Label51.TabIndex = 150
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
        'Label15
        '
        Me.Label15.AutoEllipsis = True
        Me.Label15.Location = New System.Drawing.Point(8, 24)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(152, 21)
        Me.Label15.TabIndex = 134
        Me.Label15.Text = "Color Space:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(256, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(312, 21)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Delta added to Hue (-179 to 180)"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(256, 120)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(312, 21)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "% change (-100 to 100)"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label14.AutoEllipsis = True
        Me.Label14.Location = New System.Drawing.Point(256, 88)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(312, 21)
        Me.Label14.TabIndex = 12
        Me.Label14.Text = "% change (-100 to 100)"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        'ClassicControllerControl
        '
        Me.Controls.Add(Me.gbColorSpaceAdjustment)
        Me.Controls.Add(Me.gbDepthMapping)
        Me.Controls.Add(Me.gb3DMapping)
        Me.Controls.Add(Me.gbInstructions)
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.textureList)
        Me.Controls.Add(Me.gradientList)
        Me.Controls.Add(Me.gbColorAdjustment)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ClassicControllerControl"
        Me.Size = New System.Drawing.Size(576, 1798)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.gbInstructions.ResumeLayout(False)
        Me.gb3DMapping.ResumeLayout(False)
        Me.gb3DMapping.PerformLayout()
        Me.gbColorAdjustment.ResumeLayout(False)
        Me.gbColorAdjustment.PerformLayout()
        Me.gbDepthMapping.ResumeLayout(False)
        Me.gbDepthMapping.PerformLayout()
        Me.gbColorSpaceAdjustment.ResumeLayout(False)
        Me.gbColorSpaceAdjustment.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gradientList As MiveNex.FractalTools.GradientListControl
    Friend WithEvents textureList As MiveNex.FractalTools.TextureListControl
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkApply3D As System.Windows.Forms.CheckBox
    Friend WithEvents gbInstructions As System.Windows.Forms.GroupBox
    Friend WithEvents txtInstructions As MiveNex.Utilities.RichTextBoxEx
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtSpecularN As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents txtSpecularK As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtAmbientLight As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtLightIntensity As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents gb3DMapping As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtGamma As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtOpacityFactor As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtContrast As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtBrightness As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkForceExecution As System.Windows.Forms.CheckBox
    Friend WithEvents gbDepthMapping As System.Windows.Forms.GroupBox
    Friend WithEvents txtDepthFactor As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtDepthPower As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents chkApplyDepth As System.Windows.Forms.CheckBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txtContrastCenter As MiveNex.Utilities.NumericTextBox
    Friend WithEvents gbColorAdjustment As System.Windows.Forms.GroupBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents chkApplyDepth3D As System.Windows.Forms.CheckBox
    Friend WithEvents txtDepthFactor3D As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtDepthPower3D As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblDepthFactor3DDetails As System.Windows.Forms.Label
    Friend WithEvents lblDepthFactor3D As System.Windows.Forms.Label
    Friend WithEvents lblDepthPower3D As System.Windows.Forms.Label
    Friend WithEvents lblDepthPower3DDetails As System.Windows.Forms.Label
    Friend WithEvents chkHighlightDepth As System.Windows.Forms.CheckBox
    Friend WithEvents txtCurvature As MiveNex.Utilities.NumericTextBox
    Friend WithEvents cboMap3DType As System.Windows.Forms.ComboBox
    Friend WithEvents gbColorSpaceAdjustment As System.Windows.Forms.GroupBox
    Friend WithEvents txtLightnessAdjustment As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtSaturationAdjustment As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtHueAdjustment As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblLightness As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents cboColorSpace As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents chkTransformationArrayActive As System.Windows.Forms.CheckBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents txtContrastAdjustmentCenter As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents txtContrastAdjustment As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents chkContrastLuminance As System.Windows.Forms.CheckBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents chkClearMSetPoints As System.Windows.Forms.CheckBox
    Friend WithEvents lblPower As System.Windows.Forms.Label
    Friend WithEvents txtPower As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblPowerDetails As System.Windows.Forms.Label
    Friend WithEvents lblFactor As System.Windows.Forms.Label
    Friend WithEvents txtFactor As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblFactorDetails As System.Windows.Forms.Label
    Friend WithEvents lblOffset As System.Windows.Forms.Label
    Friend WithEvents txtOffset As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblOffsetDetails As System.Windows.Forms.Label
    Friend WithEvents lblBounceValue As System.Windows.Forms.Label
    Friend WithEvents chkBounceValue As System.Windows.Forms.CheckBox
    Friend WithEvents lblBounceCenter As System.Windows.Forms.Label
    Friend WithEvents txtBounceCenter As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblBounceCenterDetails As System.Windows.Forms.Label
    Friend WithEvents lblSmoothBounce As System.Windows.Forms.Label
    Friend WithEvents chkSmoothBounce As System.Windows.Forms.CheckBox
    Friend WithEvents lblInvertValue As System.Windows.Forms.Label
    Friend WithEvents chkInvertValue As System.Windows.Forms.CheckBox
    Friend WithEvents lblDepthMapping As System.Windows.Forms.Label
    Friend WithEvents cboDepthMapping As System.Windows.Forms.ComboBox
    Friend WithEvents lblInvertDepth As System.Windows.Forms.Label
    Friend WithEvents chkInvertDepth As System.Windows.Forms.CheckBox

End Class
End Namespace
