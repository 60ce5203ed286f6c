Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClassicFractalEditor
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
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtCycleMax = New Utilities.NumericTextBox()
        Me.lblCycleMax = New System.Windows.Forms.Label()
        Me.lblCycleMaxDetails = New System.Windows.Forms.Label()
        Me.lblCycleFactorDetails = New System.Windows.Forms.Label()
        Me.txtCycleFactor = New Utilities.NumericTextBox()
        Me.lblCycleFactor = New System.Windows.Forms.Label()
        Me.chkCycleDetectionActive = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboAngleReferencePoint = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboMagnitudeReferencePoint = New System.Windows.Forms.ComboBox()
        Me.chkSmoothOrbitAngle = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.chkCosSmoothing = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtEpsilon = New Utilities.NumericTextBoxD()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtMaxDwell = New Utilities.NumericTextBox()
        Me.txtMinDwell = New Utilities.NumericTextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtMaxValue = New Utilities.NumericTextBoxD()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cboOrbitExpression = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.optClassicAndOrbitTrap = New System.Windows.Forms.RadioButton()
        Me.optOrbitTrap = New System.Windows.Forms.RadioButton()
        Me.optClassic = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboOrbitTrapProcessing = New System.Windows.Forms.ComboBox()
        Me.cboClassicProcessing = New System.Windows.Forms.ComboBox()
        Me.lblOrbitTrapProcessing = New System.Windows.Forms.Label()
        Me.lblClassicProcessing = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtOrbitTrapModDwell = New Utilities.NumericTextBox()
        Me.txtOrbitTrapMaxDwell = New Utilities.NumericTextBox()
        Me.txtOrbitTrapMinDwell = New Utilities.NumericTextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.gbOrbitTrapOrbitGeneration = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.txtRootDetectionMaxRoots = New Utilities.NumericTextBox()
        Me.lblRootDetectionMaxRoots = New System.Windows.Forms.Label()
        Me.lblRootDetectionMaxRootsDetails = New System.Windows.Forms.Label()
        Me.lblRootDetectionThresholdDetails = New System.Windows.Forms.Label()
        Me.txtRootDetectionThreshold = New Utilities.NumericTextBox()
        Me.lblRootDetectionThreshold = New System.Windows.Forms.Label()
        Me.lblRootDetectionEpsilonDetails = New System.Windows.Forms.Label()
        Me.txtRootDetectionEpsilon = New Utilities.NumericTextBox()
        Me.lblRootDetectionEpsilon = New System.Windows.Forms.Label()
        Me.chkRootDetectionActive = New System.Windows.Forms.CheckBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.gbOrbitTrapOrbitGeneration.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.txtCycleMax)
        Me.GroupBox2.Controls.Add(Me.lblCycleMax)
        Me.GroupBox2.Controls.Add(Me.lblCycleMaxDetails)
        Me.GroupBox2.Controls.Add(Me.lblCycleFactorDetails)
        Me.GroupBox2.Controls.Add(Me.txtCycleFactor)
        Me.GroupBox2.Controls.Add(Me.lblCycleFactor)
        Me.GroupBox2.Controls.Add(Me.chkCycleDetectionActive)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 576)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(576, 120)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Cycle Detection"
        '
        'txtCycleMax
        '
        Me.txtCycleMax.AllowMaxValue = False
        Me.txtCycleMax.DefaultValue = 16.0!
        Me.txtCycleMax.IntegerValue = True
        Me.txtCycleMax.Location = New System.Drawing.Point(168, 88)
        Me.txtCycleMax.MaxValue = 32767.0!
        Me.txtCycleMax.MinValue = 1.0!
        Me.txtCycleMax.Name = "txtCycleMax"
        Me.txtCycleMax.Size = New System.Drawing.Size(80, 21)
        Me.txtCycleMax.TabIndex = 2
        Me.txtCycleMax.Text = "16"
        Me.txtCycleMax.Value = 16.0!
        '
        'lblCycleMax
        '
        Me.lblCycleMax.AutoEllipsis = True
        Me.lblCycleMax.Location = New System.Drawing.Point(8, 88)
        Me.lblCycleMax.Name = "lblCycleMax"
        Me.lblCycleMax.Size = New System.Drawing.Size(152, 21)
        Me.lblCycleMax.TabIndex = 82
        Me.lblCycleMax.Text = "Cycle Max:"
        Me.lblCycleMax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCycleMaxDetails
        '
        Me.lblCycleMaxDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCycleMaxDetails.AutoEllipsis = True
        Me.lblCycleMaxDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblCycleMaxDetails.Name = "lblCycleMaxDetails"
        Me.lblCycleMaxDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblCycleMaxDetails.TabIndex = 84
        Me.lblCycleMaxDetails.Text = "Maximum cycle detected"
        Me.lblCycleMaxDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCycleFactorDetails
        '
        Me.lblCycleFactorDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCycleFactorDetails.AutoEllipsis = True
        Me.lblCycleFactorDetails.Location = New System.Drawing.Point(256, 56)
        Me.lblCycleFactorDetails.Name = "lblCycleFactorDetails"
        Me.lblCycleFactorDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblCycleFactorDetails.TabIndex = 20
        Me.lblCycleFactorDetails.Text = "Applied to sample size to compare points (0-1)"
        Me.lblCycleFactorDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCycleFactor
        '
        Me.txtCycleFactor.AllowMinValue = False
        Me.txtCycleFactor.DefaultValue = 0.1!
        Me.txtCycleFactor.Location = New System.Drawing.Point(168, 56)
        Me.txtCycleFactor.MaxValue = 1.0!
        Me.txtCycleFactor.MinValue = 0.0!
        Me.txtCycleFactor.Name = "txtCycleFactor"
        Me.txtCycleFactor.Size = New System.Drawing.Size(80, 21)
        Me.txtCycleFactor.TabIndex = 1
        Me.txtCycleFactor.Text = "0.1"
        Me.txtCycleFactor.Value = 0.1!
        '
        'lblCycleFactor
        '
        Me.lblCycleFactor.AutoEllipsis = True
        Me.lblCycleFactor.Location = New System.Drawing.Point(8, 56)
        Me.lblCycleFactor.Name = "lblCycleFactor"
        Me.lblCycleFactor.Size = New System.Drawing.Size(152, 21)
        Me.lblCycleFactor.TabIndex = 18
        Me.lblCycleFactor.Text = "Cycle Factor:"
        Me.lblCycleFactor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkCycleDetectionActive
        '
        Me.chkCycleDetectionActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCycleDetectionActive.AutoEllipsis = True
        Me.chkCycleDetectionActive.Location = New System.Drawing.Point(168, 24)
        Me.chkCycleDetectionActive.Name = "chkCycleDetectionActive"
        Me.chkCycleDetectionActive.Size = New System.Drawing.Size(400, 21)
        Me.chkCycleDetectionActive.TabIndex = 0
        Me.chkCycleDetectionActive.Text = "Activate Cycle Detection processing"
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Active:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cboAngleReferencePoint)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cboMagnitudeReferencePoint)
        Me.GroupBox1.Controls.Add(Me.chkSmoothOrbitAngle)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.chkCosSmoothing)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.txtEpsilon)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.Label24)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtMaxDwell)
        Me.GroupBox1.Controls.Add(Me.txtMinDwell)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.txtMaxValue)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.cboOrbitExpression)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 128)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(576, 312)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Orbit Generation"
        '
        'cboAngleReferencePoint
        '
        Me.cboAngleReferencePoint.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAngleReferencePoint.Location = New System.Drawing.Point(168, 88)
        Me.cboAngleReferencePoint.Name = "cboAngleReferencePoint"
        Me.cboAngleReferencePoint.Size = New System.Drawing.Size(272, 21)
        Me.cboAngleReferencePoint.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "Angle Reference:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboMagnitudeReferencePoint
        '
        Me.cboMagnitudeReferencePoint.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMagnitudeReferencePoint.Location = New System.Drawing.Point(168, 56)
        Me.cboMagnitudeReferencePoint.Name = "cboMagnitudeReferencePoint"
        Me.cboMagnitudeReferencePoint.Size = New System.Drawing.Size(272, 21)
        Me.cboMagnitudeReferencePoint.TabIndex = 1
        '
        'chkSmoothOrbitAngle
        '
        Me.chkSmoothOrbitAngle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSmoothOrbitAngle.AutoEllipsis = True
        Me.chkSmoothOrbitAngle.Location = New System.Drawing.Point(168, 280)
        Me.chkSmoothOrbitAngle.Name = "chkSmoothOrbitAngle"
        Me.chkSmoothOrbitAngle.Size = New System.Drawing.Size(400, 21)
        Me.chkSmoothOrbitAngle.TabIndex = 8
        Me.chkSmoothOrbitAngle.Text = "Smooth sample angle across dwells based on magnitude"
        '
        'Label14
        '
        Me.Label14.AutoEllipsis = True
        Me.Label14.Location = New System.Drawing.Point(8, 280)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(152, 21)
        Me.Label14.TabIndex = 69
        Me.Label14.Text = "Smooth Angle:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 248)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 21)
        Me.Label6.TabIndex = 65
        Me.Label6.Text = "Cos Smoothing:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkCosSmoothing
        '
        Me.chkCosSmoothing.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCosSmoothing.AutoEllipsis = True
        Me.chkCosSmoothing.Location = New System.Drawing.Point(168, 248)
        Me.chkCosSmoothing.Name = "chkCosSmoothing"
        Me.chkCosSmoothing.Size = New System.Drawing.Size(400, 21)
        Me.chkCosSmoothing.TabIndex = 7
        Me.chkCosSmoothing.Text = "Apply cos smoothing to sample magnitude"
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 61
        Me.Label2.Text = "Reference Point:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.Label16.Text = "Epsilon used for convergent fractal equations"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtEpsilon
        '
        Me.txtEpsilon.AllowMaxValue = False
        Me.txtEpsilon.AllowMinValue = False
        Me.txtEpsilon.DefaultValue = 0.00001R
        Me.txtEpsilon.Location = New System.Drawing.Point(168, 152)
        Me.txtEpsilon.MaxValue = 1.0R
        Me.txtEpsilon.MinValue = 0.0R
        Me.txtEpsilon.Name = "txtEpsilon"
        Me.txtEpsilon.Size = New System.Drawing.Size(80, 21)
        Me.txtEpsilon.TabIndex = 4
        Me.txtEpsilon.Text = "1E-05"
        Me.txtEpsilon.Value = 0.00001R
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(8, 152)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 21)
        Me.Label17.TabIndex = 55
        Me.Label17.Text = "Epsilon:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label24
        '
        Me.Label24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label24.AutoEllipsis = True
        Me.Label24.Location = New System.Drawing.Point(256, 216)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(312, 21)
        Me.Label24.TabIndex = 53
        Me.Label24.Text = "Maximum number of iterations per sample"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(256, 184)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 21)
        Me.Label3.TabIndex = 52
        Me.Label3.Text = "Minimum number of iterations per sample"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxDwell
        '
        Me.txtMaxDwell.AllowMaxValue = False
        Me.txtMaxDwell.DefaultValue = 100.0!
        Me.txtMaxDwell.IntegerValue = True
        Me.txtMaxDwell.Location = New System.Drawing.Point(168, 216)
        Me.txtMaxDwell.MaxValue = 32767.0!
        Me.txtMaxDwell.MinValue = 1.0!
        Me.txtMaxDwell.Name = "txtMaxDwell"
        Me.txtMaxDwell.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxDwell.TabIndex = 6
        Me.txtMaxDwell.Text = "100"
        Me.txtMaxDwell.Value = 100.0!
        '
        'txtMinDwell
        '
        Me.txtMinDwell.AllowMaxValue = False
        Me.txtMinDwell.DefaultValue = 1.0!
        Me.txtMinDwell.IntegerValue = True
        Me.txtMinDwell.Location = New System.Drawing.Point(168, 184)
        Me.txtMinDwell.MaxValue = 32767.0!
        Me.txtMinDwell.MinValue = 1.0!
        Me.txtMinDwell.Name = "txtMinDwell"
        Me.txtMinDwell.Size = New System.Drawing.Size(80, 21)
        Me.txtMinDwell.TabIndex = 5
        Me.txtMinDwell.Text = "1"
        Me.txtMinDwell.Value = 1.0!
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(8, 216)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 21)
        Me.Label22.TabIndex = 47
        Me.Label22.Text = "Max Dwell:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(8, 184)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(152, 21)
        Me.Label21.TabIndex = 46
        Me.Label21.Text = "Min Dwell:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(256, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(312, 21)
        Me.Label13.TabIndex = 45
        Me.Label13.Text = "Bailout used for divergent fractal equations"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxValue
        '
        Me.txtMaxValue.AllowMinValue = False
        Me.txtMaxValue.DefaultValue = 256.0R
        Me.txtMaxValue.Location = New System.Drawing.Point(168, 120)
        Me.txtMaxValue.MinValue = 1.0R
        Me.txtMaxValue.Name = "txtMaxValue"
        Me.txtMaxValue.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxValue.TabIndex = 3
        Me.txtMaxValue.Text = "256"
        Me.txtMaxValue.Value = 256.0R
        '
        'Label11
        '
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(8, 120)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(152, 21)
        Me.Label11.TabIndex = 43
        Me.Label11.Text = "Bailout:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOrbitExpression
        '
        Me.cboOrbitExpression.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrbitExpression.Location = New System.Drawing.Point(168, 24)
        Me.cboOrbitExpression.Name = "cboOrbitExpression"
        Me.cboOrbitExpression.Size = New System.Drawing.Size(272, 21)
        Me.cboOrbitExpression.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(8, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 21)
        Me.Label8.TabIndex = 35
        Me.Label8.Text = "Magnitude:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.optClassicAndOrbitTrap)
        Me.gbMain.Controls.Add(Me.optOrbitTrap)
        Me.gbMain.Controls.Add(Me.optClassic)
        Me.gbMain.Controls.Add(Me.Label7)
        Me.gbMain.Controls.Add(Me.cboOrbitTrapProcessing)
        Me.gbMain.Controls.Add(Me.cboClassicProcessing)
        Me.gbMain.Controls.Add(Me.lblOrbitTrapProcessing)
        Me.gbMain.Controls.Add(Me.lblClassicProcessing)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 120)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "General"
        '
        'optClassicAndOrbitTrap
        '
        Me.optClassicAndOrbitTrap.AutoEllipsis = True
        Me.optClassicAndOrbitTrap.Location = New System.Drawing.Point(440, 24)
        Me.optClassicAndOrbitTrap.Name = "optClassicAndOrbitTrap"
        Me.optClassicAndOrbitTrap.Size = New System.Drawing.Size(128, 21)
        Me.optClassicAndOrbitTrap.TabIndex = 2
        Me.optClassicAndOrbitTrap.Text = "Both"
        '
        'optOrbitTrap
        '
        Me.optOrbitTrap.AutoEllipsis = True
        Me.optOrbitTrap.Location = New System.Drawing.Point(304, 24)
        Me.optOrbitTrap.Name = "optOrbitTrap"
        Me.optOrbitTrap.Size = New System.Drawing.Size(128, 21)
        Me.optOrbitTrap.TabIndex = 1
        Me.optOrbitTrap.Text = "Orbit Trap"
        '
        'optClassic
        '
        Me.optClassic.AutoEllipsis = True
        Me.optClassic.Location = New System.Drawing.Point(168, 24)
        Me.optClassic.Name = "optClassic"
        Me.optClassic.Size = New System.Drawing.Size(128, 21)
        Me.optClassic.TabIndex = 0
        Me.optClassic.Text = "Classic"
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 57
        Me.Label7.Text = "Type:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOrbitTrapProcessing
        '
        Me.cboOrbitTrapProcessing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrbitTrapProcessing.Location = New System.Drawing.Point(168, 88)
        Me.cboOrbitTrapProcessing.Name = "cboOrbitTrapProcessing"
        Me.cboOrbitTrapProcessing.Size = New System.Drawing.Size(272, 21)
        Me.cboOrbitTrapProcessing.TabIndex = 4
        '
        'cboClassicProcessing
        '
        Me.cboClassicProcessing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClassicProcessing.Location = New System.Drawing.Point(168, 56)
        Me.cboClassicProcessing.Name = "cboClassicProcessing"
        Me.cboClassicProcessing.Size = New System.Drawing.Size(272, 21)
        Me.cboClassicProcessing.TabIndex = 3
        '
        'lblOrbitTrapProcessing
        '
        Me.lblOrbitTrapProcessing.AutoEllipsis = True
        Me.lblOrbitTrapProcessing.Location = New System.Drawing.Point(8, 88)
        Me.lblOrbitTrapProcessing.Name = "lblOrbitTrapProcessing"
        Me.lblOrbitTrapProcessing.Size = New System.Drawing.Size(152, 21)
        Me.lblOrbitTrapProcessing.TabIndex = 54
        Me.lblOrbitTrapProcessing.Text = "Process Orbit Trap:"
        Me.lblOrbitTrapProcessing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblClassicProcessing
        '
        Me.lblClassicProcessing.AutoEllipsis = True
        Me.lblClassicProcessing.Location = New System.Drawing.Point(8, 56)
        Me.lblClassicProcessing.Name = "lblClassicProcessing"
        Me.lblClassicProcessing.Size = New System.Drawing.Size(152, 21)
        Me.lblClassicProcessing.TabIndex = 52
        Me.lblClassicProcessing.Text = "Process Classic:"
        Me.lblClassicProcessing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label15.AutoEllipsis = True
        Me.Label15.Location = New System.Drawing.Point(256, 88)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(312, 21)
        Me.Label15.TabIndex = 81
        Me.Label15.Text = "Points are trapped every Mod Dwell iterations"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label18
        '
        Me.Label18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label18.AutoEllipsis = True
        Me.Label18.Location = New System.Drawing.Point(256, 56)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(312, 21)
        Me.Label18.TabIndex = 80
        Me.Label18.Text = "Last dwell processed by orbit traps"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label19
        '
        Me.Label19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label19.AutoEllipsis = True
        Me.Label19.Location = New System.Drawing.Point(256, 24)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(312, 21)
        Me.Label19.TabIndex = 79
        Me.Label19.Text = "First dwell processed by orbit traps"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOrbitTrapModDwell
        '
        Me.txtOrbitTrapModDwell.AllowMaxValue = False
        Me.txtOrbitTrapModDwell.DefaultValue = 1.0!
        Me.txtOrbitTrapModDwell.IntegerValue = True
        Me.txtOrbitTrapModDwell.Location = New System.Drawing.Point(168, 88)
        Me.txtOrbitTrapModDwell.MaxValue = 32767.0!
        Me.txtOrbitTrapModDwell.MinValue = 1.0!
        Me.txtOrbitTrapModDwell.Name = "txtOrbitTrapModDwell"
        Me.txtOrbitTrapModDwell.Size = New System.Drawing.Size(80, 21)
        Me.txtOrbitTrapModDwell.TabIndex = 2
        Me.txtOrbitTrapModDwell.Text = "1"
        Me.txtOrbitTrapModDwell.Value = 1.0!
        '
        'txtOrbitTrapMaxDwell
        '
        Me.txtOrbitTrapMaxDwell.AllowMaxValue = False
        Me.txtOrbitTrapMaxDwell.DefaultValue = 1.0!
        Me.txtOrbitTrapMaxDwell.IntegerValue = True
        Me.txtOrbitTrapMaxDwell.Location = New System.Drawing.Point(168, 56)
        Me.txtOrbitTrapMaxDwell.MaxValue = 32767.0!
        Me.txtOrbitTrapMaxDwell.MinValue = 1.0!
        Me.txtOrbitTrapMaxDwell.Name = "txtOrbitTrapMaxDwell"
        Me.txtOrbitTrapMaxDwell.Size = New System.Drawing.Size(80, 21)
        Me.txtOrbitTrapMaxDwell.TabIndex = 1
        Me.txtOrbitTrapMaxDwell.Text = "1"
        Me.txtOrbitTrapMaxDwell.Value = 1.0!
        '
        'txtOrbitTrapMinDwell
        '
        Me.txtOrbitTrapMinDwell.AllowMaxValue = False
        Me.txtOrbitTrapMinDwell.DefaultValue = 1.0!
        Me.txtOrbitTrapMinDwell.IntegerValue = True
        Me.txtOrbitTrapMinDwell.Location = New System.Drawing.Point(168, 24)
        Me.txtOrbitTrapMinDwell.MaxValue = 32767.0!
        Me.txtOrbitTrapMinDwell.MinValue = 1.0!
        Me.txtOrbitTrapMinDwell.Name = "txtOrbitTrapMinDwell"
        Me.txtOrbitTrapMinDwell.Size = New System.Drawing.Size(80, 21)
        Me.txtOrbitTrapMinDwell.TabIndex = 0
        Me.txtOrbitTrapMinDwell.Text = "1"
        Me.txtOrbitTrapMinDwell.Value = 1.0!
        '
        'Label20
        '
        Me.Label20.AutoEllipsis = True
        Me.Label20.Location = New System.Drawing.Point(8, 88)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(152, 21)
        Me.Label20.TabIndex = 75
        Me.Label20.Text = "Mod Dwell:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label26
        '
        Me.Label26.AutoEllipsis = True
        Me.Label26.Location = New System.Drawing.Point(8, 56)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(152, 21)
        Me.Label26.TabIndex = 74
        Me.Label26.Text = "Max Dwell:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label27
        '
        Me.Label27.AutoEllipsis = True
        Me.Label27.Location = New System.Drawing.Point(8, 24)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(152, 21)
        Me.Label27.TabIndex = 73
        Me.Label27.Text = "Min Dwell:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbOrbitTrapOrbitGeneration
        '
        Me.gbOrbitTrapOrbitGeneration.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.txtOrbitTrapModDwell)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.Label20)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.Label26)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.Label27)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.txtOrbitTrapMaxDwell)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.Label18)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.Label15)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.Label19)
        Me.gbOrbitTrapOrbitGeneration.Controls.Add(Me.txtOrbitTrapMinDwell)
        Me.gbOrbitTrapOrbitGeneration.Location = New System.Drawing.Point(0, 448)
        Me.gbOrbitTrapOrbitGeneration.Name = "gbOrbitTrapOrbitGeneration"
        Me.gbOrbitTrapOrbitGeneration.Size = New System.Drawing.Size(576, 120)
        Me.gbOrbitTrapOrbitGeneration.TabIndex = 2
        Me.gbOrbitTrapOrbitGeneration.TabStop = False
        Me.gbOrbitTrapOrbitGeneration.Text = "Orbit Trap Orbit Generation"
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.txtRootDetectionMaxRoots)
        Me.GroupBox4.Controls.Add(Me.lblRootDetectionMaxRoots)
        Me.GroupBox4.Controls.Add(Me.lblRootDetectionMaxRootsDetails)
        Me.GroupBox4.Controls.Add(Me.lblRootDetectionThresholdDetails)
        Me.GroupBox4.Controls.Add(Me.txtRootDetectionThreshold)
        Me.GroupBox4.Controls.Add(Me.lblRootDetectionThreshold)
        Me.GroupBox4.Controls.Add(Me.lblRootDetectionEpsilonDetails)
        Me.GroupBox4.Controls.Add(Me.txtRootDetectionEpsilon)
        Me.GroupBox4.Controls.Add(Me.lblRootDetectionEpsilon)
        Me.GroupBox4.Controls.Add(Me.chkRootDetectionActive)
        Me.GroupBox4.Controls.Add(Me.Label28)
        Me.GroupBox4.Location = New System.Drawing.Point(0, 704)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(576, 152)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Root Detection"
        '
        'txtRootDetectionMaxRoots
        '
        Me.txtRootDetectionMaxRoots.AllowMaxValue = False
        Me.txtRootDetectionMaxRoots.DefaultValue = 1024.0!
        Me.txtRootDetectionMaxRoots.IntegerValue = True
        Me.txtRootDetectionMaxRoots.Location = New System.Drawing.Point(168, 120)
        Me.txtRootDetectionMaxRoots.MaxValue = 32767.0!
        Me.txtRootDetectionMaxRoots.MinValue = 1.0!
        Me.txtRootDetectionMaxRoots.Name = "txtRootDetectionMaxRoots"
        Me.txtRootDetectionMaxRoots.Size = New System.Drawing.Size(80, 21)
        Me.txtRootDetectionMaxRoots.TabIndex = 3
        Me.txtRootDetectionMaxRoots.Text = "1024"
        Me.txtRootDetectionMaxRoots.Value = 1024.0!
        '
        'lblRootDetectionMaxRoots
        '
        Me.lblRootDetectionMaxRoots.AutoEllipsis = True
        Me.lblRootDetectionMaxRoots.Location = New System.Drawing.Point(8, 120)
        Me.lblRootDetectionMaxRoots.Name = "lblRootDetectionMaxRoots"
        Me.lblRootDetectionMaxRoots.Size = New System.Drawing.Size(152, 21)
        Me.lblRootDetectionMaxRoots.TabIndex = 85
        Me.lblRootDetectionMaxRoots.Text = "Max Roots:"
        Me.lblRootDetectionMaxRoots.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRootDetectionMaxRootsDetails
        '
        Me.lblRootDetectionMaxRootsDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRootDetectionMaxRootsDetails.AutoEllipsis = True
        Me.lblRootDetectionMaxRootsDetails.Location = New System.Drawing.Point(256, 120)
        Me.lblRootDetectionMaxRootsDetails.Name = "lblRootDetectionMaxRootsDetails"
        Me.lblRootDetectionMaxRootsDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblRootDetectionMaxRootsDetails.TabIndex = 87
        Me.lblRootDetectionMaxRootsDetails.Text = "Maximum number of roots retained"
        Me.lblRootDetectionMaxRootsDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRootDetectionThresholdDetails
        '
        Me.lblRootDetectionThresholdDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRootDetectionThresholdDetails.AutoEllipsis = True
        Me.lblRootDetectionThresholdDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblRootDetectionThresholdDetails.Name = "lblRootDetectionThresholdDetails"
        Me.lblRootDetectionThresholdDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblRootDetectionThresholdDetails.TabIndex = 23
        Me.lblRootDetectionThresholdDetails.Text = "Used to cull false roots (0 is off)"
        Me.lblRootDetectionThresholdDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRootDetectionThreshold
        '
        Me.txtRootDetectionThreshold.DefaultValue = 0.001!
        Me.txtRootDetectionThreshold.Location = New System.Drawing.Point(168, 88)
        Me.txtRootDetectionThreshold.MaxValue = 1.0!
        Me.txtRootDetectionThreshold.MinValue = 0.0!
        Me.txtRootDetectionThreshold.Name = "txtRootDetectionThreshold"
        Me.txtRootDetectionThreshold.Size = New System.Drawing.Size(80, 21)
        Me.txtRootDetectionThreshold.TabIndex = 2
        Me.txtRootDetectionThreshold.Text = "0.001"
        Me.txtRootDetectionThreshold.Value = 0.001!
        '
        'lblRootDetectionThreshold
        '
        Me.lblRootDetectionThreshold.AutoEllipsis = True
        Me.lblRootDetectionThreshold.Location = New System.Drawing.Point(8, 88)
        Me.lblRootDetectionThreshold.Name = "lblRootDetectionThreshold"
        Me.lblRootDetectionThreshold.Size = New System.Drawing.Size(152, 21)
        Me.lblRootDetectionThreshold.TabIndex = 21
        Me.lblRootDetectionThreshold.Text = "Threshold:"
        Me.lblRootDetectionThreshold.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRootDetectionEpsilonDetails
        '
        Me.lblRootDetectionEpsilonDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRootDetectionEpsilonDetails.AutoEllipsis = True
        Me.lblRootDetectionEpsilonDetails.Location = New System.Drawing.Point(256, 56)
        Me.lblRootDetectionEpsilonDetails.Name = "lblRootDetectionEpsilonDetails"
        Me.lblRootDetectionEpsilonDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblRootDetectionEpsilonDetails.TabIndex = 20
        Me.lblRootDetectionEpsilonDetails.Text = "Used to check if a point has converged to a root"
        Me.lblRootDetectionEpsilonDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRootDetectionEpsilon
        '
        Me.txtRootDetectionEpsilon.AllowMinValue = False
        Me.txtRootDetectionEpsilon.DefaultValue = 0.1!
        Me.txtRootDetectionEpsilon.Location = New System.Drawing.Point(168, 56)
        Me.txtRootDetectionEpsilon.MinValue = 0.0!
        Me.txtRootDetectionEpsilon.Name = "txtRootDetectionEpsilon"
        Me.txtRootDetectionEpsilon.Size = New System.Drawing.Size(80, 21)
        Me.txtRootDetectionEpsilon.TabIndex = 1
        Me.txtRootDetectionEpsilon.Text = "0.1"
        Me.txtRootDetectionEpsilon.Value = 0.1!
        '
        'lblRootDetectionEpsilon
        '
        Me.lblRootDetectionEpsilon.AutoEllipsis = True
        Me.lblRootDetectionEpsilon.Location = New System.Drawing.Point(8, 56)
        Me.lblRootDetectionEpsilon.Name = "lblRootDetectionEpsilon"
        Me.lblRootDetectionEpsilon.Size = New System.Drawing.Size(152, 21)
        Me.lblRootDetectionEpsilon.TabIndex = 18
        Me.lblRootDetectionEpsilon.Text = "Epsilon:"
        Me.lblRootDetectionEpsilon.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkRootDetectionActive
        '
        Me.chkRootDetectionActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkRootDetectionActive.AutoEllipsis = True
        Me.chkRootDetectionActive.Location = New System.Drawing.Point(168, 24)
        Me.chkRootDetectionActive.Name = "chkRootDetectionActive"
        Me.chkRootDetectionActive.Size = New System.Drawing.Size(400, 21)
        Me.chkRootDetectionActive.TabIndex = 0
        Me.chkRootDetectionActive.Text = "Activate Root Detection processing"
        '
        'Label28
        '
        Me.Label28.AutoEllipsis = True
        Me.Label28.Location = New System.Drawing.Point(8, 24)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(152, 21)
        Me.Label28.TabIndex = 16
        Me.Label28.Text = "Active:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ClassicFractalEditor
        '
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.gbOrbitTrapOrbitGeneration)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ClassicFractalEditor"
        Me.Size = New System.Drawing.Size(576, 861)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbMain.ResumeLayout(False)
        Me.gbOrbitTrapOrbitGeneration.ResumeLayout(False)
        Me.gbOrbitTrapOrbitGeneration.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblCycleFactorDetails As System.Windows.Forms.Label
    Friend WithEvents txtCycleFactor As Utilities.NumericTextBox
    Friend WithEvents lblCycleFactor As System.Windows.Forms.Label
    Friend WithEvents chkCycleDetectionActive As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSmoothOrbitAngle As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkCosSmoothing As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtEpsilon As Utilities.NumericTextBoxD
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtMaxDwell As Utilities.NumericTextBox
    Friend WithEvents txtMinDwell As Utilities.NumericTextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtMaxValue As Utilities.NumericTextBoxD
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cboOrbitExpression As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents lblOrbitTrapProcessing As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtOrbitTrapModDwell As Utilities.NumericTextBox
    Friend WithEvents txtOrbitTrapMaxDwell As Utilities.NumericTextBox
    Friend WithEvents txtOrbitTrapMinDwell As Utilities.NumericTextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblRootDetectionEpsilonDetails As System.Windows.Forms.Label
    Friend WithEvents lblRootDetectionEpsilon As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents lblRootDetectionThresholdDetails As System.Windows.Forms.Label
    Friend WithEvents lblRootDetectionThreshold As System.Windows.Forms.Label
    Friend WithEvents txtRootDetectionEpsilon As Utilities.NumericTextBox
    Friend WithEvents chkRootDetectionActive As System.Windows.Forms.CheckBox
    Friend WithEvents txtRootDetectionThreshold As Utilities.NumericTextBox
    Friend WithEvents cboMagnitudeReferencePoint As System.Windows.Forms.ComboBox
    Friend WithEvents cboAngleReferencePoint As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblClassicProcessing As System.Windows.Forms.Label
    Friend WithEvents cboClassicProcessing As System.Windows.Forms.ComboBox
    Friend WithEvents cboOrbitTrapProcessing As System.Windows.Forms.ComboBox
    Friend WithEvents lblCycleMax As System.Windows.Forms.Label
    Friend WithEvents lblCycleMaxDetails As System.Windows.Forms.Label
    Friend WithEvents txtCycleMax As Utilities.NumericTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents optClassic As System.Windows.Forms.RadioButton
    Friend WithEvents optOrbitTrap As System.Windows.Forms.RadioButton
    Friend WithEvents optClassicAndOrbitTrap As System.Windows.Forms.RadioButton
    Friend WithEvents txtRootDetectionMaxRoots As Utilities.NumericTextBox
    Friend WithEvents lblRootDetectionMaxRoots As System.Windows.Forms.Label
    Friend WithEvents lblRootDetectionMaxRootsDetails As System.Windows.Forms.Label
    Friend WithEvents gbOrbitTrapOrbitGeneration As System.Windows.Forms.GroupBox

End Class
End Namespace
