Partial Class ColorBrowser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If m_NumberOfColors > 1 Then
                Dim index As Integer
                For index = 0 To m_NumberOfColors - 1
                    m_ColorSelectors(index).Dispose()
                Next
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents picSlider As System.Windows.Forms.PictureBox
    Friend WithEvents numRed As MiveNex.Utilities.NumericUpDownEx
    Friend WithEvents numGreen As MiveNex.Utilities.NumericUpDownEx
    Friend WithEvents numBlue As MiveNex.Utilities.NumericUpDownEx
    Friend WithEvents numHue As MiveNex.Utilities.NumericUpDownEx
    Friend WithEvents numSaturation As MiveNex.Utilities.NumericUpDownEx
    Friend WithEvents numLightness As MiveNex.Utilities.NumericUpDownEx
    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents gbColor As System.Windows.Forms.GroupBox
    Friend WithEvents cboColors As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents gbSelectedColors As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents menuAddToMyColors As System.Windows.Forms.MenuItem
    Friend WithEvents menuMyColors As System.Windows.Forms.ContextMenu
    Friend WithEvents menuWheel As System.Windows.Forms.ContextMenu
    Friend WithEvents menuWheelLockSaturation As System.Windows.Forms.MenuItem
    Friend WithEvents menuWheelLockHue As System.Windows.Forms.MenuItem
    Friend WithEvents ilsButtons As System.Windows.Forms.ImageList
    Friend WithEvents cmdEyedropper As System.Windows.Forms.Button
    Friend WithEvents cboMyColors As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAddToMyColors As System.Windows.Forms.Button
    Friend WithEvents menuAutoFillClockwise As System.Windows.Forms.MenuItem
    Friend WithEvents menuAutoFill As System.Windows.Forms.ContextMenu
    Friend WithEvents menuAutoFillCounterclockwise As System.Windows.Forms.MenuItem
    Friend WithEvents menuAutoFillReverseColors As System.Windows.Forms.MenuItem
    Friend WithEvents menuAutoFillInterpolate As System.Windows.Forms.MenuItem
    Friend WithEvents menuAutoFillRotateColorsLeft As System.Windows.Forms.MenuItem
    Friend WithEvents menuAutoFillRotateColorsRight As System.Windows.Forms.MenuItem
    Friend WithEvents picWheel As System.Windows.Forms.PictureBox
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ColorBrowser))

        Me.menuWheel = New System.Windows.Forms.ContextMenu()
        Me.menuWheelLockSaturation = New System.Windows.Forms.MenuItem()
        Me.menuWheelLockHue = New System.Windows.Forms.MenuItem()

        Me.picSlider = New System.Windows.Forms.PictureBox()

        Me.gbColor = New System.Windows.Forms.GroupBox()

        Me.picPreview = New System.Windows.Forms.PictureBox()

        Me.menuMyColors = New System.Windows.Forms.ContextMenu()
        Me.menuAddToMyColors = New System.Windows.Forms.MenuItem()

        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.numLightness = New MiveNex.Utilities.NumericUpDownEx()
        Me.numSaturation = New MiveNex.Utilities.NumericUpDownEx()
        Me.numHue = New MiveNex.Utilities.NumericUpDownEx()
        Me.numBlue = New MiveNex.Utilities.NumericUpDownEx()
        Me.numGreen = New MiveNex.Utilities.NumericUpDownEx()
        Me.numRed = New MiveNex.Utilities.NumericUpDownEx()

        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()

        Me.cboColors = New System.Windows.Forms.ComboBox()

        Me.Label7 = New System.Windows.Forms.Label()

        Me.gbSelectedColors = New System.Windows.Forms.GroupBox()

        Me.menuAutoFill = New System.Windows.Forms.ContextMenu()
        Me.menuAutoFillClockwise = New System.Windows.Forms.MenuItem()
        Me.menuAutoFillCounterclockwise = New System.Windows.Forms.MenuItem()
        Me.menuAutoFillInterpolate = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.menuAutoFillRotateColorsLeft = New System.Windows.Forms.MenuItem()
        Me.menuAutoFillRotateColorsRight = New System.Windows.Forms.MenuItem()
        Me.menuAutoFillReverseColors = New System.Windows.Forms.MenuItem()

        Me.Label8 = New System.Windows.Forms.Label()

        Me.cboMyColors = New System.Windows.Forms.ComboBox()

        Me.ilsButtons = New System.Windows.Forms.ImageList(Me.components)

        Me.cmdEyedropper = New System.Windows.Forms.Button()
        Me.cmdAddToMyColors = New System.Windows.Forms.Button()

        Me.picWheel = New System.Windows.Forms.PictureBox()
        Me.cmdHelp = New System.Windows.Forms.Button()
        CType(Me.picSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbColor.SuspendLayout()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLightness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBlue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picWheel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        Me.menuWheel.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuWheelLockSaturation, Me.menuWheelLockHue})
        Me.menuWheelLockSaturation.Index = 0
        Me.menuWheelLockSaturation.Text = "Lock Saturation"
        Me.menuWheelLockHue.Index = 1
        Me.menuWheelLockHue.Text = "Lock Hue"

        Me.picSlider.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picSlider.Location = New System.Drawing.Point(496, 40)
        Me.picSlider.Name = "picSlider"
        Me.picSlider.Size = New System.Drawing.Size(16, 296)
        Me.picSlider.TabIndex = 1
        Me.picSlider.TabStop = False

        Me.gbColor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbColor.Controls.Add(Me.picPreview)
        Me.gbColor.Controls.Add(Me.Label6)
        Me.gbColor.Controls.Add(Me.Label5)
        Me.gbColor.Controls.Add(Me.Label4)
        Me.gbColor.Controls.Add(Me.Label3)
        Me.gbColor.Controls.Add(Me.Label2)
        Me.gbColor.Controls.Add(Me.Label1)
        Me.gbColor.Controls.Add(Me.numLightness)
        Me.gbColor.Controls.Add(Me.numSaturation)
        Me.gbColor.Controls.Add(Me.numHue)
        Me.gbColor.Controls.Add(Me.numBlue)
        Me.gbColor.Controls.Add(Me.numGreen)
        Me.gbColor.Controls.Add(Me.numRed)
        Me.gbColor.Location = New System.Drawing.Point(8, 352)
        Me.gbColor.Name = "gbColor"
        Me.gbColor.Size = New System.Drawing.Size(515, 120)
        Me.gbColor.TabIndex = 0
        Me.gbColor.TabStop = False
        Me.gbColor.Text = "Color"

        Me.picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPreview.ContextMenu = Me.menuMyColors
        Me.picPreview.Location = New System.Drawing.Point(8, 24)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(80, 80)
        Me.picPreview.TabIndex = 12
        Me.picPreview.TabStop = False

        Me.menuMyColors.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuAddToMyColors})
        Me.menuAddToMyColors.Index = 0
        Me.menuAddToMyColors.Text = "Add Color to My Colors"

        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(304, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 21)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Lightness:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(304, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(112, 21)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Saturation:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(304, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 21)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Hue:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(104, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 21)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Blue:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(104, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 21)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Green:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(104, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 21)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Red:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me.numLightness.Location = New System.Drawing.Point(424, 88)
        Me.numLightness.Name = "numLightness"
        Me.numLightness.Size = New System.Drawing.Size(80, 21)
        Me.numLightness.TabIndex = 5
        Me.numLightness.Value = New Decimal(New Integer() {0, 0, 0, 0})

        Me.numSaturation.Location = New System.Drawing.Point(424, 56)
        Me.numSaturation.Name = "numSaturation"
        Me.numSaturation.Size = New System.Drawing.Size(80, 21)
        Me.numSaturation.TabIndex = 4
        Me.numSaturation.Value = New Decimal(New Integer() {0, 0, 0, 0})

        Me.numHue.Location = New System.Drawing.Point(424, 24)
        Me.numHue.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.numHue.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.numHue.Name = "numHue"
        Me.numHue.Size = New System.Drawing.Size(80, 21)
        Me.numHue.TabIndex = 3
        Me.numHue.Value = New Decimal(New Integer() {0, 0, 0, 0})

        Me.numBlue.Location = New System.Drawing.Point(208, 88)
        Me.numBlue.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numBlue.Name = "numBlue"
        Me.numBlue.Size = New System.Drawing.Size(80, 21)
        Me.numBlue.TabIndex = 2
        Me.numBlue.Value = New Decimal(New Integer() {0, 0, 0, 0})

        Me.numGreen.Location = New System.Drawing.Point(208, 56)
        Me.numGreen.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numGreen.Name = "numGreen"
        Me.numGreen.Size = New System.Drawing.Size(80, 21)
        Me.numGreen.TabIndex = 1
        Me.numGreen.Value = New Decimal(New Integer() {0, 0, 0, 0})

        Me.numRed.Location = New System.Drawing.Point(208, 24)
        Me.numRed.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numRed.Name = "numRed"
        Me.numRed.Size = New System.Drawing.Size(80, 21)
        Me.numRed.TabIndex = 0
        Me.numRed.Value = New Decimal(New Integer() {0, 0, 0, 0})

        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(217, 608)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 24)
        Me.cmdOk.TabIndex = 6
        Me.cmdOk.Text = "Ok"

        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(321, 608)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"

        Me.cboColors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboColors.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboColors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColors.Location = New System.Drawing.Point(168, 544)
        Me.cboColors.MaxDropDownItems = 16
        Me.cboColors.Name = "cboColors"
        Me.cboColors.Size = New System.Drawing.Size(352, 22)
        Me.cboColors.TabIndex = 2

        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 544)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Standard Colors:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me.gbSelectedColors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSelectedColors.ContextMenu = Me.menuAutoFill
        Me.gbSelectedColors.Location = New System.Drawing.Point(8, 480)
        Me.gbSelectedColors.Name = "gbSelectedColors"
        Me.gbSelectedColors.Size = New System.Drawing.Size(515, 48)
        Me.gbSelectedColors.TabIndex = 1
        Me.gbSelectedColors.TabStop = False
        Me.gbSelectedColors.Text = "Selected Colors (Click to view color, Ctrl-Click to reset color)"

        Me.menuAutoFill.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuAutoFillClockwise, Me.menuAutoFillCounterclockwise, Me.menuAutoFillInterpolate, Me.MenuItem3, Me.menuAutoFillRotateColorsLeft, Me.menuAutoFillRotateColorsRight, Me.menuAutoFillReverseColors})
        Me.menuAutoFillClockwise.Index = 0
        Me.menuAutoFillClockwise.Text = "Auto Fill Clockwise"
        Me.menuAutoFillCounterclockwise.Index = 1
        Me.menuAutoFillCounterclockwise.Text = "Auto Fill Counterclockwise"
        Me.menuAutoFillInterpolate.Index = 2
        Me.menuAutoFillInterpolate.Text = "Auto Fill Interpolate"
        Me.MenuItem3.Index = 3
        Me.MenuItem3.Text = "-"
        Me.menuAutoFillRotateColorsLeft.Index = 4
        Me.menuAutoFillRotateColorsLeft.Text = "Rotate Colors Left"
        Me.menuAutoFillRotateColorsRight.Index = 5
        Me.menuAutoFillRotateColorsRight.Text = "Rotate Colors Right"
        Me.menuAutoFillReverseColors.Index = 6
        Me.menuAutoFillReverseColors.Text = "Reverse Colors"

        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(8, 576)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 21)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "My Colors:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        Me.cboMyColors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboMyColors.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboMyColors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMyColors.Location = New System.Drawing.Point(168, 576)
        Me.cboMyColors.MaxDropDownItems = 16
        Me.cboMyColors.Name = "cboMyColors"
        Me.cboMyColors.Size = New System.Drawing.Size(352, 22)
        Me.cboMyColors.TabIndex = 3

        Me.ilsButtons.ImageStream = CType(resources.GetObject("ilsButtons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsButtons.TransparentColor = System.Drawing.Color.Silver
        Me.ilsButtons.Images.SetKeyName(0, "")

        Me.cmdEyedropper.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdEyedropper.ImageIndex = 0
        Me.cmdEyedropper.ImageList = Me.ilsButtons
        Me.cmdEyedropper.Location = New System.Drawing.Point(8, 608)
        Me.cmdEyedropper.Name = "cmdEyedropper"
        Me.cmdEyedropper.Size = New System.Drawing.Size(24, 24)
        Me.cmdEyedropper.TabIndex = 4

        Me.cmdAddToMyColors.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAddToMyColors.Location = New System.Drawing.Point(40, 608)
        Me.cmdAddToMyColors.Name = "cmdAddToMyColors"
        Me.cmdAddToMyColors.Size = New System.Drawing.Size(168, 24)
        Me.cmdAddToMyColors.TabIndex = 5
        Me.cmdAddToMyColors.Text = "Add to My Colors"

        Me.picWheel.ContextMenu = Me.menuWheel
        Me.picWheel.Location = New System.Drawing.Point(32, 32)
        Me.picWheel.Name = "picWheel"
        Me.picWheel.Size = New System.Drawing.Size(416, 312)
        Me.picWheel.TabIndex = 0
        Me.picWheel.TabStop = False

        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(425, 608)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(95, 24)
        Me.cmdHelp.TabIndex = 10
        Me.cmdHelp.Text = "Help"

        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(530, 640)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdAddToMyColors)
        Me.Controls.Add(Me.cmdEyedropper)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cboMyColors)
        Me.Controls.Add(Me.gbSelectedColors)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cboColors)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.gbColor)
        Me.Controls.Add(Me.picSlider)
        Me.Controls.Add(Me.picWheel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ColorBrowser"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Choose Color"
        CType(Me.picSlider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbColor.ResumeLayout(False)
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLightness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSaturation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBlue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numGreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picWheel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
