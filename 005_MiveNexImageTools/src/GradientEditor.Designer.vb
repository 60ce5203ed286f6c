Imports MiveNex.Utilities

Partial Class GradientEditor
    Inherits System.Windows.Forms.Form
    '
    ' Windows Form Designer generated code
    '
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    '
    Private components As System.ComponentModel.IContainer
    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents lblLightness As System.Windows.Forms.Label
    Friend WithEvents lblSaturation As System.Windows.Forms.Label
    Friend WithEvents lblHue As System.Windows.Forms.Label
    Friend WithEvents lblBlue As System.Windows.Forms.Label
    Friend WithEvents lblGreen As System.Windows.Forms.Label
    Friend WithEvents lblRed As System.Windows.Forms.Label
    Friend WithEvents numLightness As NumericUpDownEx
    Friend WithEvents numSaturation As NumericUpDownEx
    Friend WithEvents numHue As NumericUpDownEx
    Friend WithEvents numBlue As NumericUpDownEx
    Friend WithEvents numGreen As NumericUpDownEx
    Friend WithEvents numRed As NumericUpDownEx
    Friend WithEvents lblOpacity As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents lblRotation As System.Windows.Forms.Label
    Friend WithEvents gbControlPointProperties As System.Windows.Forms.GroupBox
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents menuFile As System.Windows.Forms.MenuItem
    Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
    Friend WithEvents gbOpacity As GradientBox
    Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents gbRed As GradientBox
    Friend WithEvents gbGreen As GradientBox
    Friend WithEvents gbBlue As GradientBox
    Friend WithEvents menuFileNew As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents menuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileClose As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditCopy As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditPaste As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditDelete As System.Windows.Forms.MenuItem
    Friend WithEvents menuView As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewOpacity As System.Windows.Forms.MenuItem
    Friend WithEvents menuSmoothing As System.Windows.Forms.MenuItem
    Friend WithEvents menuSmoothingNone As System.Windows.Forms.MenuItem
    Friend WithEvents menuSmoothing1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuSmoothing2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuSmoothing3 As System.Windows.Forms.MenuItem
    Friend WithEvents menuSmoothing4 As System.Windows.Forms.MenuItem
    Friend WithEvents menuSmoothing5 As System.Windows.Forms.MenuItem
    Friend WithEvents menuGradient As System.Windows.Forms.MenuItem
    Friend WithEvents menuGradientColor As System.Windows.Forms.MenuItem
    Friend WithEvents menuGradientPosition As System.Windows.Forms.MenuItem
    Friend WithEvents menuGradientBoth As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem25 As System.Windows.Forms.MenuItem
    Friend WithEvents tbNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents numOpacity As NumericUpDownEx
    Friend WithEvents numPosition As NumericUpDownEx
    Friend WithEvents numRotation As NumericUpDownEx
    Friend WithEvents menuEditSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents tbMoveLeft As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMoveRight As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuGradientSelectPreviousPoint As System.Windows.Forms.MenuItem
    Friend WithEvents menuGradientSelectNextPoint As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents tbEyedropper As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuEditReversePoints As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditInvertSelection As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSet2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSelectPoints As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbAddPoints As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents menuGradientSelectOrAdjustPoints As System.Windows.Forms.MenuItem
    Friend WithEvents menuGradientAddPoints As System.Windows.Forms.MenuItem
    Friend WithEvents tbColor As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditEditColor As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditSampleColor As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents sdrRotation As TrackBarEx
    Friend WithEvents menuGradientCyclic As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditConvertToGrayscale As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileAdjust As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents tbAdjust As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuFileSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbOpenDocumentation As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelpOpenDocumentation As System.Windows.Forms.MenuItem
    Friend WithEvents menuEditReloadGradient As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GradientEditor))
        Me.gbControlPointProperties = New System.Windows.Forms.GroupBox
        Me.lblOpacity = New System.Windows.Forms.Label
        Me.lblPosition = New System.Windows.Forms.Label
        Me.lblRotation = New System.Windows.Forms.Label
        Me.numOpacity = New MiveNex.Utilities.NumericUpDownEx
        Me.numPosition = New MiveNex.Utilities.NumericUpDownEx
        Me.numRotation = New MiveNex.Utilities.NumericUpDownEx
        Me.picPreview = New System.Windows.Forms.PictureBox
        Me.lblLightness = New System.Windows.Forms.Label
        Me.lblSaturation = New System.Windows.Forms.Label
        Me.lblHue = New System.Windows.Forms.Label
        Me.lblBlue = New System.Windows.Forms.Label
        Me.lblGreen = New System.Windows.Forms.Label
        Me.lblRed = New System.Windows.Forms.Label
        Me.numLightness = New MiveNex.Utilities.NumericUpDownEx
        Me.numSaturation = New MiveNex.Utilities.NumericUpDownEx
        Me.numHue = New MiveNex.Utilities.NumericUpDownEx
        Me.numBlue = New MiveNex.Utilities.NumericUpDownEx
        Me.numGreen = New MiveNex.Utilities.NumericUpDownEx
        Me.numRed = New MiveNex.Utilities.NumericUpDownEx
        Me.gbRed = New GradientBox
        Me.gbGreen = New GradientBox
        Me.gbBlue = New GradientBox
        Me.gbOpacity = New GradientBox
        Me.menuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.menuFile = New System.Windows.Forms.MenuItem
        Me.menuFileNew = New System.Windows.Forms.MenuItem
        Me.menuFileAdjust = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.menuFileSave = New System.Windows.Forms.MenuItem
        Me.menuFileSaveAs = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.menuFileClose = New System.Windows.Forms.MenuItem
        Me.menuEdit = New System.Windows.Forms.MenuItem
        Me.menuEditCopy = New System.Windows.Forms.MenuItem
        Me.menuEditPaste = New System.Windows.Forms.MenuItem
        Me.menuEditDelete = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.menuEditEditColor = New System.Windows.Forms.MenuItem
        Me.menuEditSampleColor = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.menuEditSelectAll = New System.Windows.Forms.MenuItem
        Me.menuEditInvertSelection = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.menuEditReversePoints = New System.Windows.Forms.MenuItem
        Me.menuEditConvertToGrayscale = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.menuEditReloadGradient = New System.Windows.Forms.MenuItem
        Me.menuView = New System.Windows.Forms.MenuItem
        Me.menuViewOpacity = New System.Windows.Forms.MenuItem
        Me.menuSmoothing = New System.Windows.Forms.MenuItem
        Me.menuSmoothingNone = New System.Windows.Forms.MenuItem
        Me.menuSmoothing1 = New System.Windows.Forms.MenuItem
        Me.menuSmoothing2 = New System.Windows.Forms.MenuItem
        Me.menuSmoothing3 = New System.Windows.Forms.MenuItem
        Me.menuSmoothing4 = New System.Windows.Forms.MenuItem
        Me.menuSmoothing5 = New System.Windows.Forms.MenuItem
        Me.menuGradient = New System.Windows.Forms.MenuItem
        Me.menuGradientSelectPreviousPoint = New System.Windows.Forms.MenuItem
        Me.menuGradientSelectNextPoint = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.menuGradientSelectOrAdjustPoints = New System.Windows.Forms.MenuItem
        Me.menuGradientAddPoints = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.menuGradientColor = New System.Windows.Forms.MenuItem
        Me.menuGradientPosition = New System.Windows.Forms.MenuItem
        Me.menuGradientBoth = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.menuGradientCyclic = New System.Windows.Forms.MenuItem
        Me.tbToolbar = New System.Windows.Forms.ToolBar
        Me.tbNew = New System.Windows.Forms.ToolBarButton
        Me.tbAdjust = New System.Windows.Forms.ToolBarButton
        Me.tbSave = New System.Windows.Forms.ToolBarButton
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton
        Me.tbCopy = New System.Windows.Forms.ToolBarButton
        Me.tbPaste = New System.Windows.Forms.ToolBarButton
        Me.tbDelete = New System.Windows.Forms.ToolBarButton
        Me.tbSet2 = New System.Windows.Forms.ToolBarButton
        Me.tbMoveLeft = New System.Windows.Forms.ToolBarButton
        Me.tbMoveRight = New System.Windows.Forms.ToolBarButton
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton
        Me.tbSelectPoints = New System.Windows.Forms.ToolBarButton
        Me.tbAddPoints = New System.Windows.Forms.ToolBarButton
        Me.tbSep4 = New System.Windows.Forms.ToolBarButton
        Me.tbColor = New System.Windows.Forms.ToolBarButton
        Me.tbEyedropper = New System.Windows.Forms.ToolBarButton
        Me.tbSep5 = New System.Windows.Forms.ToolBarButton
        Me.tbOpenDocumentation = New System.Windows.Forms.ToolBarButton
        Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.sdrRotation = New MiveNex.Utilities.TrackBarEx
        Me.menuHelp = New System.Windows.Forms.MenuItem
        Me.menuHelpOpenDocumentation = New System.Windows.Forms.MenuItem
        Me.gbControlPointProperties.SuspendLayout()
        CType(Me.numOpacity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRotation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLightness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBlue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gbRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gbGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gbBlue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gbOpacity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sdrRotation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbControlPointProperties
        '
        Me.gbControlPointProperties.Controls.Add(Me.lblOpacity)
        Me.gbControlPointProperties.Controls.Add(Me.lblPosition)
        Me.gbControlPointProperties.Controls.Add(Me.lblRotation)
        Me.gbControlPointProperties.Controls.Add(Me.numOpacity)
        Me.gbControlPointProperties.Controls.Add(Me.numPosition)
        Me.gbControlPointProperties.Controls.Add(Me.numRotation)
        Me.gbControlPointProperties.Controls.Add(Me.picPreview)
        Me.gbControlPointProperties.Controls.Add(Me.lblLightness)
        Me.gbControlPointProperties.Controls.Add(Me.lblSaturation)
        Me.gbControlPointProperties.Controls.Add(Me.lblHue)
        Me.gbControlPointProperties.Controls.Add(Me.lblBlue)
        Me.gbControlPointProperties.Controls.Add(Me.lblGreen)
        Me.gbControlPointProperties.Controls.Add(Me.lblRed)
        Me.gbControlPointProperties.Controls.Add(Me.numLightness)
        Me.gbControlPointProperties.Controls.Add(Me.numSaturation)
        Me.gbControlPointProperties.Controls.Add(Me.numHue)
        Me.gbControlPointProperties.Controls.Add(Me.numBlue)
        Me.gbControlPointProperties.Controls.Add(Me.numGreen)
        Me.gbControlPointProperties.Controls.Add(Me.numRed)
        Me.gbControlPointProperties.Location = New System.Drawing.Point(8, 296)
        Me.gbControlPointProperties.Name = "gbControlPointProperties"
        Me.gbControlPointProperties.Size = New System.Drawing.Size(632, 120)
        Me.gbControlPointProperties.TabIndex = 0
        Me.gbControlPointProperties.TabStop = False
        Me.gbControlPointProperties.Text = "Control Point Properties"
        '
        'lblOpacity
        '
        Me.lblOpacity.AutoEllipsis = True
        Me.lblOpacity.Location = New System.Drawing.Point(88, 88)
        Me.lblOpacity.Name = "lblOpacity"
        Me.lblOpacity.Size = New System.Drawing.Size(88, 21)
        Me.lblOpacity.TabIndex = 18
        Me.lblOpacity.Text = "Opacity:"
        Me.lblOpacity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPosition
        '
        Me.lblPosition.AutoEllipsis = True
        Me.lblPosition.Location = New System.Drawing.Point(88, 56)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(88, 21)
        Me.lblPosition.TabIndex = 17
        Me.lblPosition.Text = "Position:"
        Me.lblPosition.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRotation
        '
        Me.lblRotation.AutoEllipsis = True
        Me.lblRotation.Location = New System.Drawing.Point(88, 24)
        Me.lblRotation.Name = "lblRotation"
        Me.lblRotation.Size = New System.Drawing.Size(88, 21)
        Me.lblRotation.TabIndex = 16
        Me.lblRotation.Text = "Rotation:"
        Me.lblRotation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numOpacity
        '
        Me.numOpacity.Location = New System.Drawing.Point(184, 88)
        Me.numOpacity.Name = "numOpacity"
        Me.numOpacity.Size = New System.Drawing.Size(80, 21)
        Me.numOpacity.TabIndex = 2
        Me.numOpacity.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numPosition
        '
        Me.numPosition.Location = New System.Drawing.Point(184, 56)
        Me.numPosition.Name = "numPosition"
        Me.numPosition.Size = New System.Drawing.Size(80, 21)
        Me.numPosition.TabIndex = 1
        Me.numPosition.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numRotation
        '
        Me.numRotation.Location = New System.Drawing.Point(184, 24)
        Me.numRotation.Name = "numRotation"
        Me.numRotation.Size = New System.Drawing.Size(80, 21)
        Me.numRotation.TabIndex = 0
        Me.numRotation.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'picPreview
        '
        Me.picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPreview.Location = New System.Drawing.Point(8, 24)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(72, 80)
        Me.picPreview.TabIndex = 12
        Me.picPreview.TabStop = False
        '
        'lblLightness
        '
        Me.lblLightness.AutoEllipsis = True
        Me.lblLightness.Location = New System.Drawing.Point(448, 88)
        Me.lblLightness.Name = "lblLightness"
        Me.lblLightness.Size = New System.Drawing.Size(88, 21)
        Me.lblLightness.TabIndex = 11
        Me.lblLightness.Text = "Lightness:"
        Me.lblLightness.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSaturation
        '
        Me.lblSaturation.AutoEllipsis = True
        Me.lblSaturation.Location = New System.Drawing.Point(448, 56)
        Me.lblSaturation.Name = "lblSaturation"
        Me.lblSaturation.Size = New System.Drawing.Size(88, 21)
        Me.lblSaturation.TabIndex = 10
        Me.lblSaturation.Text = "Saturation:"
        Me.lblSaturation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblHue
        '
        Me.lblHue.AutoEllipsis = True
        Me.lblHue.Location = New System.Drawing.Point(448, 24)
        Me.lblHue.Name = "lblHue"
        Me.lblHue.Size = New System.Drawing.Size(88, 21)
        Me.lblHue.TabIndex = 9
        Me.lblHue.Text = "Hue:"
        Me.lblHue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBlue
        '
        Me.lblBlue.AutoEllipsis = True
        Me.lblBlue.Location = New System.Drawing.Point(272, 88)
        Me.lblBlue.Name = "lblBlue"
        Me.lblBlue.Size = New System.Drawing.Size(80, 21)
        Me.lblBlue.TabIndex = 8
        Me.lblBlue.Text = "Blue:"
        Me.lblBlue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblGreen
        '
        Me.lblGreen.AutoEllipsis = True
        Me.lblGreen.Location = New System.Drawing.Point(272, 56)
        Me.lblGreen.Name = "lblGreen"
        Me.lblGreen.Size = New System.Drawing.Size(80, 21)
        Me.lblGreen.TabIndex = 7
        Me.lblGreen.Text = "Green:"
        Me.lblGreen.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRed
        '
        Me.lblRed.AutoEllipsis = True
        Me.lblRed.Location = New System.Drawing.Point(272, 24)
        Me.lblRed.Name = "lblRed"
        Me.lblRed.Size = New System.Drawing.Size(80, 21)
        Me.lblRed.TabIndex = 6
        Me.lblRed.Text = "Red:"
        Me.lblRed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numLightness
        '
        Me.numLightness.Location = New System.Drawing.Point(544, 88)
        Me.numLightness.Name = "numLightness"
        Me.numLightness.Size = New System.Drawing.Size(80, 21)
        Me.numLightness.TabIndex = 8
        Me.numLightness.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numSaturation
        '
        Me.numSaturation.Location = New System.Drawing.Point(544, 56)
        Me.numSaturation.Name = "numSaturation"
        Me.numSaturation.Size = New System.Drawing.Size(80, 21)
        Me.numSaturation.TabIndex = 7
        Me.numSaturation.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numHue
        '
        Me.numHue.Location = New System.Drawing.Point(544, 24)
        Me.numHue.Name = "numHue"
        Me.numHue.Size = New System.Drawing.Size(80, 21)
        Me.numHue.TabIndex = 6
        Me.numHue.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numBlue
        '
        Me.numBlue.Location = New System.Drawing.Point(360, 88)
        Me.numBlue.Name = "numBlue"
        Me.numBlue.Size = New System.Drawing.Size(80, 21)
        Me.numBlue.TabIndex = 5
        Me.numBlue.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numGreen
        '
        Me.numGreen.Location = New System.Drawing.Point(360, 56)
        Me.numGreen.Name = "numGreen"
        Me.numGreen.Size = New System.Drawing.Size(80, 21)
        Me.numGreen.TabIndex = 4
        Me.numGreen.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'numRed
        '
        Me.numRed.Location = New System.Drawing.Point(360, 24)
        Me.numRed.Name = "numRed"
        Me.numRed.Size = New System.Drawing.Size(80, 21)
        Me.numRed.TabIndex = 3
        Me.numRed.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'gbRed
        '
        Me.gbRed.BackColor = System.Drawing.Color.White
        Me.gbRed.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.gbRed.Image = CType(resources.GetObject("gbRed.Image"), System.Drawing.Image)
        Me.gbRed.Location = New System.Drawing.Point(8, 40)
        Me.gbRed.Name = "gbRed"
        Me.gbRed.Size = New System.Drawing.Size(632, 48)
        Me.gbRed.TabIndex = 5
        Me.gbRed.TabStop = False
        '
        'gbGreen
        '
        Me.gbGreen.BackColor = System.Drawing.Color.White
        Me.gbGreen.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.gbGreen.Image = CType(resources.GetObject("gbGreen.Image"), System.Drawing.Image)
        Me.gbGreen.Location = New System.Drawing.Point(8, 96)
        Me.gbGreen.Name = "gbGreen"
        Me.gbGreen.Size = New System.Drawing.Size(632, 48)
        Me.gbGreen.TabIndex = 6
        Me.gbGreen.TabStop = False
        '
        'gbBlue
        '
        Me.gbBlue.BackColor = System.Drawing.Color.White
        Me.gbBlue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.gbBlue.Image = CType(resources.GetObject("gbBlue.Image"), System.Drawing.Image)
        Me.gbBlue.Location = New System.Drawing.Point(8, 152)
        Me.gbBlue.Name = "gbBlue"
        Me.gbBlue.Size = New System.Drawing.Size(632, 48)
        Me.gbBlue.TabIndex = 7
        Me.gbBlue.TabStop = False
        '
        'gbOpacity
        '
        Me.gbOpacity.BackColor = System.Drawing.Color.White
        Me.gbOpacity.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.gbOpacity.Image = CType(resources.GetObject("gbOpacity.Image"), System.Drawing.Image)
        Me.gbOpacity.Location = New System.Drawing.Point(8, 208)
        Me.gbOpacity.Name = "gbOpacity"
        Me.gbOpacity.Size = New System.Drawing.Size(632, 48)
        Me.gbOpacity.TabIndex = 8
        Me.gbOpacity.TabStop = False
        '
        'menuMain
        '
        Me.menuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuEdit, Me.menuView, Me.menuSmoothing, Me.menuGradient, Me.menuHelp})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFileNew, Me.menuFileAdjust, Me.MenuItem6, Me.menuFileSave, Me.menuFileSaveAs, Me.MenuItem4, Me.menuFileClose})
        Me.menuFile.Text = "File"
        '
        'menuFileNew
        '
        Me.menuFileNew.Index = 0
        Me.menuFileNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.menuFileNew.Text = "New..."
        '
        'menuFileAdjust
        '
        Me.menuFileAdjust.Index = 1
        Me.menuFileAdjust.Text = "Adjust..."
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 2
        Me.MenuItem6.Text = "-"
        '
        'menuFileSave
        '
        Me.menuFileSave.Index = 3
        Me.menuFileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.menuFileSave.Text = "Save"
        '
        'menuFileSaveAs
        '
        Me.menuFileSaveAs.Index = 4
        Me.menuFileSaveAs.Text = "Save As..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 5
        Me.MenuItem4.Text = "-"
        '
        'menuFileClose
        '
        Me.menuFileClose.Index = 6
        Me.menuFileClose.Text = "Close"
        '
        'menuEdit
        '
        Me.menuEdit.Index = 1
        Me.menuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuEditCopy, Me.menuEditPaste, Me.menuEditDelete, Me.MenuItem8, Me.menuEditEditColor, Me.menuEditSampleColor, Me.MenuItem5, Me.menuEditSelectAll, Me.menuEditInvertSelection, Me.MenuItem1, Me.menuEditReversePoints, Me.menuEditConvertToGrayscale, Me.MenuItem7, Me.menuEditReloadGradient})
        Me.menuEdit.Text = "Edit"
        '
        'menuEditCopy
        '
        Me.menuEditCopy.Index = 0
        Me.menuEditCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.menuEditCopy.Text = "Copy"
        '
        'menuEditPaste
        '
        Me.menuEditPaste.Index = 1
        Me.menuEditPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Me.menuEditPaste.Text = "Paste"
        '
        'menuEditDelete
        '
        Me.menuEditDelete.Index = 2
        Me.menuEditDelete.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.menuEditDelete.Text = "Delete"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 3
        Me.MenuItem8.Text = "-"
        '
        'menuEditEditColor
        '
        Me.menuEditEditColor.Index = 4
        Me.menuEditEditColor.Text = "Edit Color"
        '
        'menuEditSampleColor
        '
        Me.menuEditSampleColor.Index = 5
        Me.menuEditSampleColor.Text = "Sample Color"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 6
        Me.MenuItem5.Text = "-"
        '
        'menuEditSelectAll
        '
        Me.menuEditSelectAll.Index = 7
        Me.menuEditSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.menuEditSelectAll.Text = "Select All"
        '
        'menuEditInvertSelection
        '
        Me.menuEditInvertSelection.Index = 8
        Me.menuEditInvertSelection.Text = "Invert Selection"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 9
        Me.MenuItem1.Text = "-"
        '
        'menuEditReversePoints
        '
        Me.menuEditReversePoints.Index = 10
        Me.menuEditReversePoints.Text = "Reverse Points"
        '
        'menuEditConvertToGrayscale
        '
        Me.menuEditConvertToGrayscale.Index = 11
        Me.menuEditConvertToGrayscale.Text = "Convert to Grayscale"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 12
        Me.MenuItem7.Text = "-"
        '
        'menuEditReloadGradient
        '
        Me.menuEditReloadGradient.Index = 13
        Me.menuEditReloadGradient.Text = "Reload Gradient"
        '
        'menuView
        '
        Me.menuView.Index = 2
        Me.menuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuViewOpacity})
        Me.menuView.Text = "View"
        '
        'menuViewOpacity
        '
        Me.menuViewOpacity.Checked = True
        Me.menuViewOpacity.Index = 0
        Me.menuViewOpacity.Text = "Opacity"
        '
        'menuSmoothing
        '
        Me.menuSmoothing.Index = 3
        Me.menuSmoothing.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuSmoothingNone, Me.menuSmoothing1, Me.menuSmoothing2, Me.menuSmoothing3, Me.menuSmoothing4, Me.menuSmoothing5})
        Me.menuSmoothing.Text = "Smoothing"
        '
        'menuSmoothingNone
        '
        Me.menuSmoothingNone.Index = 0
        Me.menuSmoothingNone.Text = "None"
        '
        'menuSmoothing1
        '
        Me.menuSmoothing1.Index = 1
        Me.menuSmoothing1.Text = "1 (low)"
        '
        'menuSmoothing2
        '
        Me.menuSmoothing2.Index = 2
        Me.menuSmoothing2.Text = "2"
        '
        'menuSmoothing3
        '
        Me.menuSmoothing3.Index = 3
        Me.menuSmoothing3.Text = "3"
        '
        'menuSmoothing4
        '
        Me.menuSmoothing4.Index = 4
        Me.menuSmoothing4.Text = "4"
        '
        'menuSmoothing5
        '
        Me.menuSmoothing5.Index = 5
        Me.menuSmoothing5.Text = "5 (high)"
        '
        'menuGradient
        '
        Me.menuGradient.Index = 4
        Me.menuGradient.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuGradientSelectPreviousPoint, Me.menuGradientSelectNextPoint, Me.MenuItem2, Me.menuGradientSelectOrAdjustPoints, Me.menuGradientAddPoints, Me.MenuItem3, Me.menuGradientColor, Me.menuGradientPosition, Me.menuGradientBoth, Me.MenuItem25, Me.menuGradientCyclic})
        Me.menuGradient.Text = "Gradient"
        '
        'menuGradientSelectPreviousPoint
        '
        Me.menuGradientSelectPreviousPoint.Index = 0
        Me.menuGradientSelectPreviousPoint.Text = "Select Previous Point"
        '
        'menuGradientSelectNextPoint
        '
        Me.menuGradientSelectNextPoint.Index = 1
        Me.menuGradientSelectNextPoint.Text = "Select Next Point"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "-"
        '
        'menuGradientSelectOrAdjustPoints
        '
        Me.menuGradientSelectOrAdjustPoints.Index = 3
        Me.menuGradientSelectOrAdjustPoints.Text = "Select/Adjust Points"
        '
        'menuGradientAddPoints
        '
        Me.menuGradientAddPoints.Index = 4
        Me.menuGradientAddPoints.Text = "Add Points"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 5
        Me.MenuItem3.Text = "-"
        '
        'menuGradientColor
        '
        Me.menuGradientColor.Index = 6
        Me.menuGradientColor.Text = "Change Color/Opacity"
        '
        'menuGradientPosition
        '
        Me.menuGradientPosition.Index = 7
        Me.menuGradientPosition.Text = "Change Position"
        '
        'menuGradientBoth
        '
        Me.menuGradientBoth.Index = 8
        Me.menuGradientBoth.Text = "Change Both"
        '
        'MenuItem25
        '
        Me.MenuItem25.Index = 9
        Me.MenuItem25.Text = "-"
        '
        'menuGradientCyclic
        '
        Me.menuGradientCyclic.Checked = True
        Me.menuGradientCyclic.Index = 10
        Me.menuGradientCyclic.Text = "Cyclic"
        '
        'tbToolbar
        '
        Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbToolbar.AutoSize = False
        Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbNew, Me.tbAdjust, Me.tbSave, Me.tbSep1, Me.tbCopy, Me.tbPaste, Me.tbDelete, Me.tbSet2, Me.tbMoveLeft, Me.tbMoveRight, Me.tbSep3, Me.tbSelectPoints, Me.tbAddPoints, Me.tbSep4, Me.tbColor, Me.tbEyedropper, Me.tbSep5, Me.tbOpenDocumentation})
        Me.tbToolbar.DropDownArrows = True
        Me.tbToolbar.ImageList = Me.ilsToolbar
        Me.tbToolbar.Location = New System.Drawing.Point(0, 0)
        Me.tbToolbar.Name = "tbToolbar"
        Me.tbToolbar.ShowToolTips = True
        Me.tbToolbar.Size = New System.Drawing.Size(648, ToolBarHeight)
        Me.tbToolbar.TabIndex = 9
        '
        'tbNew
        '
        Me.tbNew.ImageIndex = 0
        Me.tbNew.Name = "tbNew"
        Me.tbNew.ToolTipText = "New gradient"
        '
        'tbAdjust
        '
        Me.tbAdjust.ImageIndex = 1
        Me.tbAdjust.Name = "tbAdjust"
        Me.tbAdjust.ToolTipText = "Adjust gradient"
        '
        'tbSave
        '
        Me.tbSave.ImageIndex = 2
        Me.tbSave.Name = "tbSave"
        Me.tbSave.ToolTipText = "Save gradient"
        '
        'tbSep1
        '
        Me.tbSep1.Name = "tbSep1"
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCopy
        '
        Me.tbCopy.ImageIndex = 3
        Me.tbCopy.Name = "tbCopy"
        Me.tbCopy.ToolTipText = "Copy color/opacity of current point to clipboard"
        '
        'tbPaste
        '
        Me.tbPaste.ImageIndex = 4
        Me.tbPaste.Name = "tbPaste"
        Me.tbPaste.ToolTipText = "Set color/opacity of selected points to clipboard"
        '
        'tbDelete
        '
        Me.tbDelete.ImageIndex = 5
        Me.tbDelete.Name = "tbDelete"
        Me.tbDelete.ToolTipText = "Delete selected points"
        '
        'tbSet2
        '
        Me.tbSet2.Name = "tbSet2"
        Me.tbSet2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbMoveLeft
        '
        Me.tbMoveLeft.ImageIndex = 6
        Me.tbMoveLeft.Name = "tbMoveLeft"
        Me.tbMoveLeft.ToolTipText = "Select previous point"
        '
        'tbMoveRight
        '
        Me.tbMoveRight.ImageIndex = 7
        Me.tbMoveRight.Name = "tbMoveRight"
        Me.tbMoveRight.ToolTipText = "Select next point"
        '
        'tbSep3
        '
        Me.tbSep3.Name = "tbSep3"
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbSelectPoints
        '
        Me.tbSelectPoints.ImageIndex = 8
        Me.tbSelectPoints.Name = "tbSelectPoints"
        Me.tbSelectPoints.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbSelectPoints.ToolTipText = "Select/adjust points"
        '
        'tbAddPoints
        '
        Me.tbAddPoints.ImageIndex = 9
        Me.tbAddPoints.Name = "tbAddPoints"
        Me.tbAddPoints.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbAddPoints.ToolTipText = "Add points"
        '
        'tbSep4
        '
        Me.tbSep4.Name = "tbSep4"
        Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbColor
        '
        Me.tbColor.ImageIndex = 10
        Me.tbColor.Name = "tbColor"
        Me.tbColor.ToolTipText = "Edit color of selected points"
        '
        'tbEyedropper
        '
        Me.tbEyedropper.ImageIndex = 11
        Me.tbEyedropper.Name = "tbEyedropper"
        Me.tbEyedropper.ToolTipText = "Set color of selected points from sample"
        '
        'tbSep5
        '
        Me.tbSep5.Name = "tbSep5"
        Me.tbSep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbOpenDocumentation
        '
        Me.tbOpenDocumentation.ImageIndex = 12
        Me.tbOpenDocumentation.Name = "tbOpenDocumentation"
        Me.tbOpenDocumentation.ToolTipText = "Open Documentation"
        '
        'ilsToolbar
        '
        Me.ilsToolbar.ImageStream = CType(resources.GetObject("ilsToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsToolbar.TransparentColor = System.Drawing.Color.Magenta
        Me.ilsToolbar.Images.SetKeyName(0, "")
        Me.ilsToolbar.Images.SetKeyName(1, "")
        Me.ilsToolbar.Images.SetKeyName(2, "")
        Me.ilsToolbar.Images.SetKeyName(3, "")
        Me.ilsToolbar.Images.SetKeyName(4, "")
        Me.ilsToolbar.Images.SetKeyName(5, "")
        Me.ilsToolbar.Images.SetKeyName(6, "")
        Me.ilsToolbar.Images.SetKeyName(7, "")
        Me.ilsToolbar.Images.SetKeyName(8, "")
        Me.ilsToolbar.Images.SetKeyName(9, "")
        Me.ilsToolbar.Images.SetKeyName(10, "")
        Me.ilsToolbar.Images.SetKeyName(11, "")
        Me.ilsToolbar.Images.SetKeyName(12, "")
        '
        'sdrRotation
        '
        Me.sdrRotation.AutoSize = False
        Me.sdrRotation.Location = New System.Drawing.Point(16, 264)
        Me.sdrRotation.Name = "sdrRotation"
        Me.sdrRotation.Size = New System.Drawing.Size(624, 21)
        Me.sdrRotation.TabIndex = 1
        Me.sdrRotation.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'menuHelp
        '
        Me.menuHelp.Index = 5
        Me.menuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuHelpOpenDocumentation})
        Me.menuHelp.Text = "Help"
        '
        'menuHelpOpenDocumentation
        '
        Me.menuHelpOpenDocumentation.Index = 0
        Me.menuHelpOpenDocumentation.Text = "Open Documentation..."
        '
        'GradientEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(648, 446)
        Me.Controls.Add(Me.sdrRotation)
        Me.Controls.Add(Me.tbToolbar)
        Me.Controls.Add(Me.gbOpacity)
        Me.Controls.Add(Me.gbBlue)
        Me.Controls.Add(Me.gbGreen)
        Me.Controls.Add(Me.gbRed)
        Me.Controls.Add(Me.gbControlPointProperties)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(656, 480)
        Me.Name = "GradientEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = GradientEditorTitle
        Me.gbControlPointProperties.ResumeLayout(False)
        CType(Me.numOpacity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRotation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLightness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSaturation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBlue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gbRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gbGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gbBlue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gbOpacity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sdrRotation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
