Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FractalEditor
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

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.lblSolidGuessing = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkAverageGuessedSamples = New System.Windows.Forms.CheckBox
        Me.optLSystem = New System.Windows.Forms.RadioButton
        Me.cboSolidGuessing = New System.Windows.Forms.ComboBox
        Me.optOrbital = New System.Windows.Forms.RadioButton
        Me.optClassic = New System.Windows.Forms.RadioButton
        Me.chkBackgroundVisible = New System.Windows.Forms.CheckBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.picBackColor = New System.Windows.Forms.PictureBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cboAntiAliasingMethod = New System.Windows.Forms.ComboBox
        Me.lblAntiAliasingMethod = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboOversampling = New System.Windows.Forms.ComboBox
        Me.lblFilterPower = New System.Windows.Forms.Label
        Me.chkFilterImage = New System.Windows.Forms.CheckBox
        Me.txtFilterPower = New MiveNex.Utilities.NumericTextBox
        Me.lblFilterPowerDetails = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.cboFilterWeight = New System.Windows.Forms.ComboBox
        Me.lblFilterWeight = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.lblEmbossGrayscale = New System.Windows.Forms.Label
        Me.cboEmbossGrayscale = New System.Windows.Forms.ComboBox
        Me.lblEmbossColorDetails = New System.Windows.Forms.Label
        Me.lblEmbossColor = New System.Windows.Forms.Label
        Me.picEmbossColor = New System.Windows.Forms.PictureBox
        Me.chkEmbossMonochrome = New System.Windows.Forms.CheckBox
        Me.lblEmbossMonochrome = New System.Windows.Forms.Label
        Me.cboEmbossWeight = New System.Windows.Forms.ComboBox
        Me.lblEmbossWeight = New System.Windows.Forms.Label
        Me.lblEmbossDirection = New System.Windows.Forms.Label
        Me.cboEmbossDirection = New System.Windows.Forms.ComboBox
        Me.chkEmbossImage = New System.Windows.Forms.CheckBox
        Me.txtEmbossPower = New MiveNex.Utilities.NumericTextBox
        Me.lblEmbossPower = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.lblEmbossPowerDetails = New System.Windows.Forms.Label
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.Label36 = New System.Windows.Forms.Label
        Me.picBorderColor = New System.Windows.Forms.PictureBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.txtBorderWidth = New MiveNex.Utilities.NumericTextBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.gbNotes = New System.Windows.Forms.GroupBox
        Me.txtFractalNotes = New MiveNex.Utilities.RichTextBoxEx
        Me.lblTransparentBackground = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkTransparentBackground = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.viewport = New MiveNex.FractalTools.FractalViewportEditor
        Me.chkStripBorder = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.gbMain.SuspendLayout()
        CType(Me.picBackColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.picEmbossColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        CType(Me.picBorderColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbNotes.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.lblSolidGuessing)
        Me.gbMain.Controls.Add(Me.Label7)
        Me.gbMain.Controls.Add(Me.chkAverageGuessedSamples)
        Me.gbMain.Controls.Add(Me.optLSystem)
        Me.gbMain.Controls.Add(Me.cboSolidGuessing)
        Me.gbMain.Controls.Add(Me.optOrbital)
        Me.gbMain.Controls.Add(Me.optClassic)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 152)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "General"
        '
        'lblSolidGuessing
        '
        Me.lblSolidGuessing.AutoEllipsis = True
        Me.lblSolidGuessing.Location = New System.Drawing.Point(8, 120)
        Me.lblSolidGuessing.Name = "lblSolidGuessing"
        Me.lblSolidGuessing.Size = New System.Drawing.Size(152, 21)
        Me.lblSolidGuessing.TabIndex = 67
        Me.lblSolidGuessing.Text = "Solid Guessing:"
        Me.lblSolidGuessing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 57
        Me.Label7.Text = "Fractal Type:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAverageGuessedSamples
        '
        Me.chkAverageGuessedSamples.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAverageGuessedSamples.AutoEllipsis = True
        Me.chkAverageGuessedSamples.Location = New System.Drawing.Point(328, 120)
        Me.chkAverageGuessedSamples.Name = "chkAverageGuessedSamples"
        Me.chkAverageGuessedSamples.Size = New System.Drawing.Size(240, 21)
        Me.chkAverageGuessedSamples.TabIndex = 4
        Me.chkAverageGuessedSamples.Text = "Average guessed samples"
        '
        'optLSystem
        '
        Me.optLSystem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optLSystem.AutoEllipsis = True
        Me.optLSystem.Location = New System.Drawing.Point(168, 88)
        Me.optLSystem.Name = "optLSystem"
        Me.optLSystem.Size = New System.Drawing.Size(400, 21)
        Me.optLSystem.TabIndex = 2
        Me.optLSystem.Text = "L-System"
        '
        'cboSolidGuessing
        '
        Me.cboSolidGuessing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSolidGuessing.Location = New System.Drawing.Point(168, 120)
        Me.cboSolidGuessing.Name = "cboSolidGuessing"
        Me.cboSolidGuessing.Size = New System.Drawing.Size(152, 21)
        Me.cboSolidGuessing.TabIndex = 3
        '
        'optOrbital
        '
        Me.optOrbital.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optOrbital.AutoEllipsis = True
        Me.optOrbital.Location = New System.Drawing.Point(168, 56)
        Me.optOrbital.Name = "optOrbital"
        Me.optOrbital.Size = New System.Drawing.Size(400, 21)
        Me.optOrbital.TabIndex = 1
        Me.optOrbital.Text = "Orbital / IFS / Strange Attractor"
        '
        'optClassic
        '
        Me.optClassic.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optClassic.AutoEllipsis = True
        Me.optClassic.Location = New System.Drawing.Point(168, 24)
        Me.optClassic.Name = "optClassic"
        Me.optClassic.Size = New System.Drawing.Size(400, 21)
        Me.optClassic.TabIndex = 0
        Me.optClassic.Text = "Mandelbrot / Julia / Newton"
        '
        'chkBackgroundVisible
        '
        Me.chkBackgroundVisible.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBackgroundVisible.AutoEllipsis = True
        Me.chkBackgroundVisible.Location = New System.Drawing.Point(168, 56)
        Me.chkBackgroundVisible.Name = "chkBackgroundVisible"
        Me.chkBackgroundVisible.Size = New System.Drawing.Size(400, 21)
        Me.chkBackgroundVisible.TabIndex = 0
        Me.chkBackgroundVisible.Text = "Make background visible through translucent objects"
        '
        'Label20
        '
        Me.Label20.AutoEllipsis = True
        Me.Label20.Location = New System.Drawing.Point(8, 24)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(152, 21)
        Me.Label20.TabIndex = 38
        Me.Label20.Text = "Color:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picBackColor
        '
        Me.picBackColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picBackColor.Location = New System.Drawing.Point(168, 24)
        Me.picBackColor.Name = "picBackColor"
        Me.picBackColor.Size = New System.Drawing.Size(80, 21)
        Me.picBackColor.TabIndex = 37
        Me.picBackColor.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.cboAntiAliasingMethod)
        Me.GroupBox2.Controls.Add(Me.lblAntiAliasingMethod)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.cboOversampling)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 544)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(576, 88)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Anti-Aliasing"
        '
        'cboAntiAliasingMethod
        '
        Me.cboAntiAliasingMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAntiAliasingMethod.Location = New System.Drawing.Point(168, 56)
        Me.cboAntiAliasingMethod.Name = "cboAntiAliasingMethod"
        Me.cboAntiAliasingMethod.Size = New System.Drawing.Size(272, 21)
        Me.cboAntiAliasingMethod.TabIndex = 1
        '
        'lblAntiAliasingMethod
        '
        Me.lblAntiAliasingMethod.AutoEllipsis = True
        Me.lblAntiAliasingMethod.Location = New System.Drawing.Point(8, 56)
        Me.lblAntiAliasingMethod.Name = "lblAntiAliasingMethod"
        Me.lblAntiAliasingMethod.Size = New System.Drawing.Size(152, 21)
        Me.lblAntiAliasingMethod.TabIndex = 33
        Me.lblAntiAliasingMethod.Text = "Method:"
        Me.lblAntiAliasingMethod.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Oversampling:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOversampling
        '
        Me.cboOversampling.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOversampling.Location = New System.Drawing.Point(168, 24)
        Me.cboOversampling.Name = "cboOversampling"
        Me.cboOversampling.Size = New System.Drawing.Size(272, 21)
        Me.cboOversampling.TabIndex = 0
        '
        'lblFilterPower
        '
        Me.lblFilterPower.AutoEllipsis = True
        Me.lblFilterPower.Location = New System.Drawing.Point(8, 88)
        Me.lblFilterPower.Name = "lblFilterPower"
        Me.lblFilterPower.Size = New System.Drawing.Size(152, 21)
        Me.lblFilterPower.TabIndex = 43
        Me.lblFilterPower.Text = "Power:"
        Me.lblFilterPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkFilterImage
        '
        Me.chkFilterImage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFilterImage.AutoEllipsis = True
        Me.chkFilterImage.Location = New System.Drawing.Point(168, 24)
        Me.chkFilterImage.Name = "chkFilterImage"
        Me.chkFilterImage.Size = New System.Drawing.Size(400, 21)
        Me.chkFilterImage.TabIndex = 0
        Me.chkFilterImage.Text = "Apply smoothing/sharpening filter to image"
        '
        'txtFilterPower
        '
        Me.txtFilterPower.DefaultValue = -1.0!
        Me.txtFilterPower.Location = New System.Drawing.Point(168, 88)
        Me.txtFilterPower.MaxValue = 1.0!
        Me.txtFilterPower.MinValue = -1.0!
        Me.txtFilterPower.Name = "txtFilterPower"
        Me.txtFilterPower.Size = New System.Drawing.Size(80, 21)
        Me.txtFilterPower.TabIndex = 2
        Me.txtFilterPower.Text = "-1"
        Me.txtFilterPower.Value = -1.0!
        '
        'lblFilterPowerDetails
        '
        Me.lblFilterPowerDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFilterPowerDetails.AutoEllipsis = True
        Me.lblFilterPowerDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblFilterPowerDetails.Name = "lblFilterPowerDetails"
        Me.lblFilterPowerDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblFilterPowerDetails.TabIndex = 45
        Me.lblFilterPowerDetails.Text = "-1 (smoothing) to 1 (sharpening)"
        Me.lblFilterPowerDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 42
        Me.Label10.Text = "Filter Image:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.cboFilterWeight)
        Me.GroupBox3.Controls.Add(Me.lblFilterWeight)
        Me.GroupBox3.Controls.Add(Me.chkFilterImage)
        Me.GroupBox3.Controls.Add(Me.txtFilterPower)
        Me.GroupBox3.Controls.Add(Me.lblFilterPower)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.lblFilterPowerDetails)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 640)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(576, 120)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Image Processing"
        '
        'cboFilterWeight
        '
        Me.cboFilterWeight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFilterWeight.Location = New System.Drawing.Point(168, 56)
        Me.cboFilterWeight.Name = "cboFilterWeight"
        Me.cboFilterWeight.Size = New System.Drawing.Size(272, 21)
        Me.cboFilterWeight.TabIndex = 1
        '
        'lblFilterWeight
        '
        Me.lblFilterWeight.AutoEllipsis = True
        Me.lblFilterWeight.Location = New System.Drawing.Point(8, 56)
        Me.lblFilterWeight.Name = "lblFilterWeight"
        Me.lblFilterWeight.Size = New System.Drawing.Size(152, 21)
        Me.lblFilterWeight.TabIndex = 61
        Me.lblFilterWeight.Text = "Weight:"
        Me.lblFilterWeight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Controls.Add(Me.lblEmbossGrayscale)
        Me.GroupBox5.Controls.Add(Me.cboEmbossGrayscale)
        Me.GroupBox5.Controls.Add(Me.lblEmbossColorDetails)
        Me.GroupBox5.Controls.Add(Me.lblEmbossColor)
        Me.GroupBox5.Controls.Add(Me.picEmbossColor)
        Me.GroupBox5.Controls.Add(Me.chkEmbossMonochrome)
        Me.GroupBox5.Controls.Add(Me.lblEmbossMonochrome)
        Me.GroupBox5.Controls.Add(Me.cboEmbossWeight)
        Me.GroupBox5.Controls.Add(Me.lblEmbossWeight)
        Me.GroupBox5.Controls.Add(Me.lblEmbossDirection)
        Me.GroupBox5.Controls.Add(Me.cboEmbossDirection)
        Me.GroupBox5.Controls.Add(Me.chkEmbossImage)
        Me.GroupBox5.Controls.Add(Me.txtEmbossPower)
        Me.GroupBox5.Controls.Add(Me.lblEmbossPower)
        Me.GroupBox5.Controls.Add(Me.Label25)
        Me.GroupBox5.Controls.Add(Me.lblEmbossPowerDetails)
        Me.GroupBox5.Location = New System.Drawing.Point(0, 288)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(576, 248)
        Me.GroupBox5.TabIndex = 2
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Embossing"
        '
        'lblEmbossGrayscale
        '
        Me.lblEmbossGrayscale.AutoEllipsis = True
        Me.lblEmbossGrayscale.Location = New System.Drawing.Point(8, 120)
        Me.lblEmbossGrayscale.Name = "lblEmbossGrayscale"
        Me.lblEmbossGrayscale.Size = New System.Drawing.Size(152, 21)
        Me.lblEmbossGrayscale.TabIndex = 71
        Me.lblEmbossGrayscale.Text = "Grayscale:"
        Me.lblEmbossGrayscale.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboEmbossGrayscale
        '
        Me.cboEmbossGrayscale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmbossGrayscale.Location = New System.Drawing.Point(168, 120)
        Me.cboEmbossGrayscale.Name = "cboEmbossGrayscale"
        Me.cboEmbossGrayscale.Size = New System.Drawing.Size(272, 21)
        Me.cboEmbossGrayscale.TabIndex = 2
        '
        'lblEmbossColorDetails
        '
        Me.lblEmbossColorDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEmbossColorDetails.AutoEllipsis = True
        Me.lblEmbossColorDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblEmbossColorDetails.Name = "lblEmbossColorDetails"
        Me.lblEmbossColorDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblEmbossColorDetails.TabIndex = 69
        Me.lblEmbossColorDetails.Text = "Color used for monochrome images"
        Me.lblEmbossColorDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEmbossColor
        '
        Me.lblEmbossColor.AutoEllipsis = True
        Me.lblEmbossColor.Location = New System.Drawing.Point(8, 88)
        Me.lblEmbossColor.Name = "lblEmbossColor"
        Me.lblEmbossColor.Size = New System.Drawing.Size(152, 21)
        Me.lblEmbossColor.TabIndex = 68
        Me.lblEmbossColor.Text = "Color:"
        Me.lblEmbossColor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picEmbossColor
        '
        Me.picEmbossColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picEmbossColor.Location = New System.Drawing.Point(168, 88)
        Me.picEmbossColor.Name = "picEmbossColor"
        Me.picEmbossColor.Size = New System.Drawing.Size(80, 21)
        Me.picEmbossColor.TabIndex = 67
        Me.picEmbossColor.TabStop = False
        '
        'chkEmbossMonochrome
        '
        Me.chkEmbossMonochrome.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEmbossMonochrome.AutoEllipsis = True
        Me.chkEmbossMonochrome.Location = New System.Drawing.Point(168, 56)
        Me.chkEmbossMonochrome.Name = "chkEmbossMonochrome"
        Me.chkEmbossMonochrome.Size = New System.Drawing.Size(400, 21)
        Me.chkEmbossMonochrome.TabIndex = 1
        Me.chkEmbossMonochrome.Text = "Create monochrome image using Color as base"
        '
        'lblEmbossMonochrome
        '
        Me.lblEmbossMonochrome.AutoEllipsis = True
        Me.lblEmbossMonochrome.Location = New System.Drawing.Point(8, 56)
        Me.lblEmbossMonochrome.Name = "lblEmbossMonochrome"
        Me.lblEmbossMonochrome.Size = New System.Drawing.Size(152, 21)
        Me.lblEmbossMonochrome.TabIndex = 62
        Me.lblEmbossMonochrome.Text = "Monochrome:"
        Me.lblEmbossMonochrome.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboEmbossWeight
        '
        Me.cboEmbossWeight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmbossWeight.Location = New System.Drawing.Point(168, 184)
        Me.cboEmbossWeight.Name = "cboEmbossWeight"
        Me.cboEmbossWeight.Size = New System.Drawing.Size(272, 21)
        Me.cboEmbossWeight.TabIndex = 4
        '
        'lblEmbossWeight
        '
        Me.lblEmbossWeight.AutoEllipsis = True
        Me.lblEmbossWeight.Location = New System.Drawing.Point(8, 184)
        Me.lblEmbossWeight.Name = "lblEmbossWeight"
        Me.lblEmbossWeight.Size = New System.Drawing.Size(152, 21)
        Me.lblEmbossWeight.TabIndex = 59
        Me.lblEmbossWeight.Text = "Weight:"
        Me.lblEmbossWeight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblEmbossDirection
        '
        Me.lblEmbossDirection.AutoEllipsis = True
        Me.lblEmbossDirection.Location = New System.Drawing.Point(8, 152)
        Me.lblEmbossDirection.Name = "lblEmbossDirection"
        Me.lblEmbossDirection.Size = New System.Drawing.Size(152, 21)
        Me.lblEmbossDirection.TabIndex = 58
        Me.lblEmbossDirection.Text = "Direction:"
        Me.lblEmbossDirection.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboEmbossDirection
        '
        Me.cboEmbossDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmbossDirection.Location = New System.Drawing.Point(168, 152)
        Me.cboEmbossDirection.Name = "cboEmbossDirection"
        Me.cboEmbossDirection.Size = New System.Drawing.Size(272, 21)
        Me.cboEmbossDirection.TabIndex = 3
        '
        'chkEmbossImage
        '
        Me.chkEmbossImage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEmbossImage.AutoEllipsis = True
        Me.chkEmbossImage.Location = New System.Drawing.Point(168, 24)
        Me.chkEmbossImage.Name = "chkEmbossImage"
        Me.chkEmbossImage.Size = New System.Drawing.Size(400, 21)
        Me.chkEmbossImage.TabIndex = 0
        Me.chkEmbossImage.Text = "Apply embossing filter to image"
        '
        'txtEmbossPower
        '
        Me.txtEmbossPower.AllowMinValue = False
        Me.txtEmbossPower.DefaultValue = 1.0!
        Me.txtEmbossPower.Location = New System.Drawing.Point(168, 216)
        Me.txtEmbossPower.MinValue = 0.0!
        Me.txtEmbossPower.Name = "txtEmbossPower"
        Me.txtEmbossPower.Size = New System.Drawing.Size(80, 21)
        Me.txtEmbossPower.TabIndex = 5
        Me.txtEmbossPower.Text = "1"
        Me.txtEmbossPower.Value = 1.0!
        '
        'lblEmbossPower
        '
        Me.lblEmbossPower.AutoEllipsis = True
        Me.lblEmbossPower.Location = New System.Drawing.Point(8, 216)
        Me.lblEmbossPower.Name = "lblEmbossPower"
        Me.lblEmbossPower.Size = New System.Drawing.Size(152, 21)
        Me.lblEmbossPower.TabIndex = 43
        Me.lblEmbossPower.Text = "Power:"
        Me.lblEmbossPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label25
        '
        Me.Label25.AutoEllipsis = True
        Me.Label25.Location = New System.Drawing.Point(8, 24)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(152, 21)
        Me.Label25.TabIndex = 42
        Me.Label25.Text = "Emboss Image:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblEmbossPowerDetails
        '
        Me.lblEmbossPowerDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEmbossPowerDetails.AutoEllipsis = True
        Me.lblEmbossPowerDetails.Location = New System.Drawing.Point(256, 216)
        Me.lblEmbossPowerDetails.Name = "lblEmbossPowerDetails"
        Me.lblEmbossPowerDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblEmbossPowerDetails.TabIndex = 45
        Me.lblEmbossPowerDetails.Text = "Strength of filter (> 0)"
        Me.lblEmbossPowerDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox6
        '
        Me.GroupBox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox6.Controls.Add(Me.chkStripBorder)
        Me.GroupBox6.Controls.Add(Me.Label1)
        Me.GroupBox6.Controls.Add(Me.Label35)
        Me.GroupBox6.Controls.Add(Me.Label36)
        Me.GroupBox6.Controls.Add(Me.picBorderColor)
        Me.GroupBox6.Controls.Add(Me.Label33)
        Me.GroupBox6.Controls.Add(Me.txtBorderWidth)
        Me.GroupBox6.Controls.Add(Me.Label34)
        Me.GroupBox6.Location = New System.Drawing.Point(0, 768)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(576, 120)
        Me.GroupBox6.TabIndex = 5
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Border"
        '
        'Label35
        '
        Me.Label35.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label35.AutoEllipsis = True
        Me.Label35.Location = New System.Drawing.Point(256, 56)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(312, 21)
        Me.Label35.TabIndex = 69
        Me.Label35.Text = "Color used for border"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label36
        '
        Me.Label36.AutoEllipsis = True
        Me.Label36.Location = New System.Drawing.Point(8, 56)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(152, 21)
        Me.Label36.TabIndex = 68
        Me.Label36.Text = "Color:"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picBorderColor
        '
        Me.picBorderColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picBorderColor.Location = New System.Drawing.Point(168, 56)
        Me.picBorderColor.Name = "picBorderColor"
        Me.picBorderColor.Size = New System.Drawing.Size(80, 21)
        Me.picBorderColor.TabIndex = 67
        Me.picBorderColor.TabStop = False
        '
        'Label33
        '
        Me.Label33.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label33.AutoEllipsis = True
        Me.Label33.Location = New System.Drawing.Point(256, 24)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(312, 21)
        Me.Label33.TabIndex = 48
        Me.Label33.Text = "Width of border around image (>= 0)"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBorderWidth
        '
        Me.txtBorderWidth.DefaultValue = 3.0!
        Me.txtBorderWidth.IntegerValue = True
        Me.txtBorderWidth.Location = New System.Drawing.Point(168, 24)
        Me.txtBorderWidth.MinValue = 0.0!
        Me.txtBorderWidth.Name = "txtBorderWidth"
        Me.txtBorderWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtBorderWidth.TabIndex = 0
        Me.txtBorderWidth.Text = "3"
        Me.txtBorderWidth.Value = 3.0!
        '
        'Label34
        '
        Me.Label34.AutoEllipsis = True
        Me.Label34.Location = New System.Drawing.Point(8, 24)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(152, 21)
        Me.Label34.TabIndex = 46
        Me.Label34.Text = "Width:"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbNotes
        '
        Me.gbNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbNotes.Controls.Add(Me.txtFractalNotes)
        Me.gbNotes.Location = New System.Drawing.Point(0, 1080)
        Me.gbNotes.Name = "gbNotes"
        Me.gbNotes.Size = New System.Drawing.Size(576, 230)
        Me.gbNotes.TabIndex = 6
        Me.gbNotes.TabStop = False
        Me.gbNotes.Text = "Notes"
        '
        'txtFractalNotes
        '
        Me.txtFractalNotes.AcceptsTab = True
        Me.txtFractalNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFractalNotes.Font = New System.Drawing.Font("Lucida Console", 9.0!)
        Me.txtFractalNotes.HideSelection = False
        Me.txtFractalNotes.Location = New System.Drawing.Point(8, 16)
        Me.txtFractalNotes.Name = "txtFractalNotes"
        Me.txtFractalNotes.Size = New System.Drawing.Size(560, 206)
        Me.txtFractalNotes.TabIndex = 0
        Me.txtFractalNotes.Text = ""
        Me.txtFractalNotes.WordWrap = False
        '
        'lblTransparentBackground
        '
        Me.lblTransparentBackground.AutoEllipsis = True
        Me.lblTransparentBackground.Location = New System.Drawing.Point(8, 88)
        Me.lblTransparentBackground.Name = "lblTransparentBackground"
        Me.lblTransparentBackground.Size = New System.Drawing.Size(152, 21)
        Me.lblTransparentBackground.TabIndex = 68
        Me.lblTransparentBackground.Text = "Transparent:"
        Me.lblTransparentBackground.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.chkTransparentBackground)
        Me.GroupBox4.Controls.Add(Me.lblTransparentBackground)
        Me.GroupBox4.Controls.Add(Me.Label20)
        Me.GroupBox4.Controls.Add(Me.picBackColor)
        Me.GroupBox4.Controls.Add(Me.chkBackgroundVisible)
        Me.GroupBox4.Location = New System.Drawing.Point(0, 160)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(576, 120)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Background"
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(256, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(312, 21)
        Me.Label4.TabIndex = 70
        Me.Label4.Text = "Color used for the image background"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 69
        Me.Label2.Text = "Visible:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkTransparentBackground
        '
        Me.chkTransparentBackground.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTransparentBackground.AutoEllipsis = True
        Me.chkTransparentBackground.Location = New System.Drawing.Point(168, 88)
        Me.chkTransparentBackground.Name = "chkTransparentBackground"
        Me.chkTransparentBackground.Size = New System.Drawing.Size(400, 21)
        Me.chkTransparentBackground.TabIndex = 1
        Me.chkTransparentBackground.Text = "Use transparent background if image format supports it"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.viewport)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 896)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(576, 176)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Image Viewport"
        '
        'viewport
        '
        Me.viewport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.viewport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.viewport.Location = New System.Drawing.Point(8, 16)
        Me.viewport.Name = "viewport"
        Me.viewport.Size = New System.Drawing.Size(560, 152)
        Me.viewport.TabIndex = 0
        '
        'chkStripBorder
        '
        Me.chkStripBorder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkStripBorder.AutoEllipsis = True
        Me.chkStripBorder.Location = New System.Drawing.Point(168, 88)
        Me.chkStripBorder.Name = "chkStripBorder"
        Me.chkStripBorder.Size = New System.Drawing.Size(400, 21)
        Me.chkStripBorder.TabIndex = 70
        Me.chkStripBorder.Text = "Strip border from image when saved"
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 71
        Me.Label1.Text = "Strip Border:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FractalEditor
        '
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.gbNotes)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FractalEditor"
        Me.Size = New System.Drawing.Size(576, 1312)
        Me.gbMain.ResumeLayout(False)
        CType(Me.picBackColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.picEmbossColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.picBorderColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbNotes.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents optClassic As System.Windows.Forms.RadioButton
    Friend WithEvents optOrbital As System.Windows.Forms.RadioButton
    Friend WithEvents optLSystem As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents lblSolidGuessing As System.Windows.Forms.Label
    Friend WithEvents chkAverageGuessedSamples As System.Windows.Forms.CheckBox
    Friend WithEvents chkBackgroundVisible As System.Windows.Forms.CheckBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents picBackColor As System.Windows.Forms.PictureBox
    Friend WithEvents cboSolidGuessing As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cboAntiAliasingMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblAntiAliasingMethod As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboOversampling As System.Windows.Forms.ComboBox
    Friend WithEvents lblFilterPowerDetails As System.Windows.Forms.Label
    Friend WithEvents lblFilterPower As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents lblEmbossPower As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents lblEmbossPowerDetails As System.Windows.Forms.Label
    Friend WithEvents lblEmbossWeight As System.Windows.Forms.Label
    Friend WithEvents lblEmbossDirection As System.Windows.Forms.Label
    Friend WithEvents lblEmbossMonochrome As System.Windows.Forms.Label
    Friend WithEvents lblEmbossColorDetails As System.Windows.Forms.Label
    Friend WithEvents lblEmbossColor As System.Windows.Forms.Label
    Friend WithEvents chkEmbossImage As System.Windows.Forms.CheckBox
    Friend WithEvents txtEmbossPower As Utilities.NumericTextBox
    Friend WithEvents cboEmbossWeight As System.Windows.Forms.ComboBox
    Friend WithEvents cboEmbossDirection As System.Windows.Forms.ComboBox
    Friend WithEvents chkEmbossMonochrome As System.Windows.Forms.CheckBox
    Friend WithEvents picEmbossColor As System.Windows.Forms.PictureBox
    Friend WithEvents lblFilterWeight As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents txtBorderWidth As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents picBorderColor As System.Windows.Forms.PictureBox
    Friend WithEvents lblEmbossGrayscale As System.Windows.Forms.Label
    Friend WithEvents cboEmbossGrayscale As System.Windows.Forms.ComboBox
    Friend WithEvents chkFilterImage As System.Windows.Forms.CheckBox
    Friend WithEvents txtFilterPower As Utilities.NumericTextBox
    Friend WithEvents cboFilterWeight As System.Windows.Forms.ComboBox
    Friend WithEvents gbNotes As System.Windows.Forms.GroupBox
    Friend WithEvents lblTransparentBackground As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkTransparentBackground As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents viewport As MiveNex.FractalTools.FractalViewportEditor
    Friend WithEvents chkStripBorder As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFractalNotes As MiveNex.Utilities.RichTextBoxEx
End Class
End Namespace
