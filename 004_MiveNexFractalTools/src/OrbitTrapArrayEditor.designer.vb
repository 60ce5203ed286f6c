Namespace MiveNex.FractalTools
Partial Class OrbitTrapArrayEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents lblBlend As System.Windows.Forms.Label
    Friend WithEvents lblCurrentTrapType As System.Windows.Forms.Label
    Friend WithEvents gbTrap As System.Windows.Forms.GroupBox
    Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
    Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents tbNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCut As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbPaste As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMoveUp As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbMoveDown As System.Windows.Forms.ToolBarButton
    Friend WithEvents lstTraps As MiveNex.Utilities.ListBoxEx
    Friend WithEvents cboBlend As System.Windows.Forms.ComboBox
    Friend WithEvents cboCurrentTrapType As System.Windows.Forms.ComboBox
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblPeakArgSDetails As System.Windows.Forms.Label
    Friend WithEvents lblPeakArgS As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblClampArgS As System.Windows.Forms.Label
    Friend WithEvents lblClampArgSDetails As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cboClamp As System.Windows.Forms.ComboBox
    Friend WithEvents cboPeak As System.Windows.Forms.ComboBox
    Friend WithEvents lblClampArgN As System.Windows.Forms.Label
    Friend WithEvents lblClampArgNDetails As System.Windows.Forms.Label
    Friend WithEvents lblPeakArgN As System.Windows.Forms.Label
    Friend WithEvents lblPeakArgNDetails As System.Windows.Forms.Label
    Friend WithEvents txtPeakArgN As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtClampArgN As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtClampArgS As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtPeakArgS As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblBlendValues As System.Windows.Forms.Label
    Friend WithEvents chkBlendValues As System.Windows.Forms.CheckBox
    Friend WithEvents lblArgR As System.Windows.Forms.Label
    Friend WithEvents lblArgRDetails As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBlendSample As System.Windows.Forms.Label
    Friend WithEvents cboBlendSample As System.Windows.Forms.ComboBox
    Friend WithEvents txtArgR As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblBlendAbs As System.Windows.Forms.Label
    Friend WithEvents chkBlendAbs As System.Windows.Forms.CheckBox
    Friend WithEvents cboTrapIndexMapping As System.Windows.Forms.ComboBox
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents cboSourcePoint As System.Windows.Forms.ComboBox
    Friend WithEvents lblSourcePoint As System.Windows.Forms.Label
    Friend WithEvents lblOverrideOptions As System.Windows.Forms.Label
    Friend WithEvents txtOrbitTrapModDwell As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblOrbitTrapModDwell As System.Windows.Forms.Label
    Friend WithEvents lblOrbitTrapMaxDwell As System.Windows.Forms.Label
    Friend WithEvents lblOrbitTrapMinDwell As System.Windows.Forms.Label
    Friend WithEvents txtOrbitTrapMaxDwell As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblOrbitTrapMaxDwellDetails As System.Windows.Forms.Label
    Friend WithEvents lblOrbitTrapModDwellDetails As System.Windows.Forms.Label
    Friend WithEvents lblOrbitTrapMinDwellDetails As System.Windows.Forms.Label
    Friend WithEvents txtOrbitTrapMinDwell As MiveNex.Utilities.NumericTextBox
    Friend WithEvents chkOverrideOptions As System.Windows.Forms.CheckBox
    Friend WithEvents lblTrapId As System.Windows.Forms.Label
    Friend WithEvents lblTrapIdDetails As System.Windows.Forms.Label
    Friend WithEvents txtTrapId As MiveNex.Utilities.NumericTextBox
    Friend WithEvents cboTrapDeltaMapping As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbUndo As System.Windows.Forms.ToolBarButton
    Friend WithEvents lblInvertClamp As System.Windows.Forms.Label
    Friend WithEvents chkInvertClamp As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblTrapIndexOffset As System.Windows.Forms.Label
    Friend WithEvents lblTrapIndexOffsetDetails As System.Windows.Forms.Label
    Friend WithEvents txtTrapIndexOffset As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblTrapDeltaOffset As System.Windows.Forms.Label
    Friend WithEvents lblTrapDeltaOffsetDetails As System.Windows.Forms.Label
    Friend WithEvents txtTrapDeltaOffset As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkGroupByTrap As System.Windows.Forms.CheckBox
    Friend WithEvents tbRedo As System.Windows.Forms.ToolBarButton
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OrbitTrapArrayEditor))
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkGroupByTrap = New System.Windows.Forms.CheckBox()
        Me.cboTrapDeltaMapping = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cboTrapIndexMapping = New System.Windows.Forms.ComboBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.cboSourcePoint = New System.Windows.Forms.ComboBox()
        Me.lblSourcePoint = New System.Windows.Forms.Label()
        Me.txtArgR = New MiveNex.Utilities.NumericTextBox()
        Me.lblArgR = New System.Windows.Forms.Label()
        Me.lblArgRDetails = New System.Windows.Forms.Label()
        Me.chkBlendValues = New System.Windows.Forms.CheckBox()
        Me.lblBlendValues = New System.Windows.Forms.Label()
        Me.lblBlend = New System.Windows.Forms.Label()
        Me.cboBlend = New System.Windows.Forms.ComboBox()
        Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.gbTrap = New System.Windows.Forms.GroupBox()
        Me.lblTrapDeltaOffset = New System.Windows.Forms.Label()
        Me.lblTrapDeltaOffsetDetails = New System.Windows.Forms.Label()
        Me.txtTrapDeltaOffset = New MiveNex.Utilities.NumericTextBox()
        Me.lblTrapIndexOffset = New System.Windows.Forms.Label()
        Me.lblTrapIndexOffsetDetails = New System.Windows.Forms.Label()
        Me.txtTrapIndexOffset = New MiveNex.Utilities.NumericTextBox()
        Me.lblTrapId = New System.Windows.Forms.Label()
        Me.lblTrapIdDetails = New System.Windows.Forms.Label()
        Me.txtTrapId = New MiveNex.Utilities.NumericTextBox()
        Me.txtOrbitTrapModDwell = New MiveNex.Utilities.NumericTextBox()
        Me.lblOrbitTrapModDwell = New System.Windows.Forms.Label()
        Me.lblOrbitTrapMaxDwell = New System.Windows.Forms.Label()
        Me.lblOrbitTrapMinDwell = New System.Windows.Forms.Label()
        Me.txtOrbitTrapMaxDwell = New MiveNex.Utilities.NumericTextBox()
        Me.lblOrbitTrapMaxDwellDetails = New System.Windows.Forms.Label()
        Me.lblOrbitTrapModDwellDetails = New System.Windows.Forms.Label()
        Me.lblOrbitTrapMinDwellDetails = New System.Windows.Forms.Label()
        Me.txtOrbitTrapMinDwell = New MiveNex.Utilities.NumericTextBox()
        Me.lblOverrideOptions = New System.Windows.Forms.Label()
        Me.chkOverrideOptions = New System.Windows.Forms.CheckBox()
        Me.lblCurrentTrapType = New System.Windows.Forms.Label()
        Me.cboCurrentTrapType = New System.Windows.Forms.ComboBox()
        Me.tbToolbar = New System.Windows.Forms.ToolBar()
        Me.tbNew = New System.Windows.Forms.ToolBarButton()
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton()
        Me.tbCut = New System.Windows.Forms.ToolBarButton()
        Me.tbCopy = New System.Windows.Forms.ToolBarButton()
        Me.tbPaste = New System.Windows.Forms.ToolBarButton()
        Me.tbDelete = New System.Windows.Forms.ToolBarButton()
        Me.tbSep2 = New System.Windows.Forms.ToolBarButton()
        Me.tbMoveUp = New System.Windows.Forms.ToolBarButton()
        Me.tbMoveDown = New System.Windows.Forms.ToolBarButton()
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton()
        Me.tbUndo = New System.Windows.Forms.ToolBarButton()
        Me.tbRedo = New System.Windows.Forms.ToolBarButton()
        Me.lstTraps = New MiveNex.Utilities.ListBoxEx()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblInvertClamp = New System.Windows.Forms.Label()
        Me.chkInvertClamp = New System.Windows.Forms.CheckBox()
        Me.txtPeakArgN = New MiveNex.Utilities.NumericTextBox()
        Me.lblPeakArgN = New System.Windows.Forms.Label()
        Me.lblPeakArgNDetails = New System.Windows.Forms.Label()
        Me.txtClampArgN = New MiveNex.Utilities.NumericTextBox()
        Me.lblClampArgN = New System.Windows.Forms.Label()
        Me.lblClampArgNDetails = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cboPeak = New System.Windows.Forms.ComboBox()
        Me.txtClampArgS = New MiveNex.Utilities.NumericTextBox()
        Me.lblClampArgS = New System.Windows.Forms.Label()
        Me.lblClampArgSDetails = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboClamp = New System.Windows.Forms.ComboBox()
        Me.txtPeakArgS = New MiveNex.Utilities.NumericTextBox()
        Me.lblPeakArgS = New System.Windows.Forms.Label()
        Me.lblPeakArgSDetails = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblBlendAbs = New System.Windows.Forms.Label()
        Me.chkBlendAbs = New System.Windows.Forms.CheckBox()
        Me.cboBlendSample = New System.Windows.Forms.ComboBox()
        Me.lblBlendSample = New System.Windows.Forms.Label()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbMain.SuspendLayout()
        Me.gbTrap.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.chkGroupByTrap)
        Me.gbMain.Controls.Add(Me.cboTrapDeltaMapping)
        Me.gbMain.Controls.Add(Me.Label22)
        Me.gbMain.Controls.Add(Me.cboTrapIndexMapping)
        Me.gbMain.Controls.Add(Me.Label63)
        Me.gbMain.Controls.Add(Me.cboSourcePoint)
        Me.gbMain.Controls.Add(Me.lblSourcePoint)
        Me.gbMain.Location = New System.Drawing.Point(0, 480)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 152)
        Me.gbMain.TabIndex = 2
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Orbit Trap Map"
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 96
        Me.Label1.Text = "Group By Trap:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkGroupByTrap
        '
        Me.chkGroupByTrap.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkGroupByTrap.AutoEllipsis = True
        Me.chkGroupByTrap.Location = New System.Drawing.Point(168, 120)
        Me.chkGroupByTrap.Name = "chkGroupByTrap"
        Me.chkGroupByTrap.Size = New System.Drawing.Size(400, 21)
        Me.chkGroupByTrap.TabIndex = 95
        Me.chkGroupByTrap.Text = "Check to group by trap followed by symmetry point"
        '
        'cboTrapDeltaMapping
        '
        Me.cboTrapDeltaMapping.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTrapDeltaMapping.Location = New System.Drawing.Point(168, 88)
        Me.cboTrapDeltaMapping.Name = "cboTrapDeltaMapping"
        Me.cboTrapDeltaMapping.Size = New System.Drawing.Size(272, 21)
        Me.cboTrapDeltaMapping.TabIndex = 2
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(8, 88)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 21)
        Me.Label22.TabIndex = 94
        Me.Label22.Text = "Trap Delta Map:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboTrapIndexMapping
        '
        Me.cboTrapIndexMapping.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTrapIndexMapping.Location = New System.Drawing.Point(168, 56)
        Me.cboTrapIndexMapping.Name = "cboTrapIndexMapping"
        Me.cboTrapIndexMapping.Size = New System.Drawing.Size(272, 21)
        Me.cboTrapIndexMapping.TabIndex = 1
        '
        'Label63
        '
        Me.Label63.AutoEllipsis = True
        Me.Label63.Location = New System.Drawing.Point(8, 56)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(152, 21)
        Me.Label63.TabIndex = 92
        Me.Label63.Text = "Trap Index Map:"
        Me.Label63.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboSourcePoint
        '
        Me.cboSourcePoint.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSourcePoint.Location = New System.Drawing.Point(168, 24)
        Me.cboSourcePoint.Name = "cboSourcePoint"
        Me.cboSourcePoint.Size = New System.Drawing.Size(272, 21)
        Me.cboSourcePoint.TabIndex = 0
        '
        'lblSourcePoint
        '
        Me.lblSourcePoint.AutoEllipsis = True
        Me.lblSourcePoint.Location = New System.Drawing.Point(8, 24)
        Me.lblSourcePoint.Name = "lblSourcePoint"
        Me.lblSourcePoint.Size = New System.Drawing.Size(152, 21)
        Me.lblSourcePoint.TabIndex = 90
        Me.lblSourcePoint.Text = "Point to Trap:"
        Me.lblSourcePoint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtArgR
        '
        Me.txtArgR.AllowMinValue = False
        Me.txtArgR.DefaultValue = 1.0!
        Me.txtArgR.Location = New System.Drawing.Point(168, 120)
        Me.txtArgR.MinValue = 0.0!
        Me.txtArgR.Name = "txtArgR"
        Me.txtArgR.Size = New System.Drawing.Size(80, 21)
        Me.txtArgR.TabIndex = 3
        Me.txtArgR.Text = "1"
        Me.txtArgR.Value = 1.0!
        '
        'lblArgR
        '
        Me.lblArgR.AutoEllipsis = True
        Me.lblArgR.Location = New System.Drawing.Point(8, 120)
        Me.lblArgR.Name = "lblArgR"
        Me.lblArgR.Size = New System.Drawing.Size(152, 21)
        Me.lblArgR.TabIndex = 84
        Me.lblArgR.Text = "Blend Arg (R):"
        Me.lblArgR.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblArgRDetails
        '
        Me.lblArgRDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblArgRDetails.AutoEllipsis = True
        Me.lblArgRDetails.Location = New System.Drawing.Point(256, 120)
        Me.lblArgRDetails.Name = "lblArgRDetails"
        Me.lblArgRDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblArgRDetails.TabIndex = 86
        Me.lblArgRDetails.Text = "Blend argument (0 < R)"
        Me.lblArgRDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkBlendValues
        '
        Me.chkBlendValues.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBlendValues.AutoEllipsis = True
        Me.chkBlendValues.Location = New System.Drawing.Point(168, 24)
        Me.chkBlendValues.Name = "chkBlendValues"
        Me.chkBlendValues.Size = New System.Drawing.Size(400, 21)
        Me.chkBlendValues.TabIndex = 0
        Me.chkBlendValues.Text = "Check to blend values for trapped points into single value"
        '
        'lblBlendValues
        '
        Me.lblBlendValues.AutoEllipsis = True
        Me.lblBlendValues.Location = New System.Drawing.Point(8, 24)
        Me.lblBlendValues.Name = "lblBlendValues"
        Me.lblBlendValues.Size = New System.Drawing.Size(152, 21)
        Me.lblBlendValues.TabIndex = 82
        Me.lblBlendValues.Text = "Blend Values:"
        Me.lblBlendValues.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBlend
        '
        Me.lblBlend.AutoEllipsis = True
        Me.lblBlend.Location = New System.Drawing.Point(8, 56)
        Me.lblBlend.Name = "lblBlend"
        Me.lblBlend.Size = New System.Drawing.Size(152, 21)
        Me.lblBlend.TabIndex = 24
        Me.lblBlend.Text = "Blend:"
        Me.lblBlend.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboBlend
        '
        Me.cboBlend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboBlend.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBlend.Location = New System.Drawing.Point(168, 56)
        Me.cboBlend.Name = "cboBlend"
        Me.cboBlend.Size = New System.Drawing.Size(400, 21)
        Me.cboBlend.TabIndex = 1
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
        '
        'gbTrap
        '
        Me.gbTrap.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbTrap.Controls.Add(Me.lblTrapDeltaOffset)
        Me.gbTrap.Controls.Add(Me.lblTrapDeltaOffsetDetails)
        Me.gbTrap.Controls.Add(Me.txtTrapDeltaOffset)
        Me.gbTrap.Controls.Add(Me.lblTrapIndexOffset)
        Me.gbTrap.Controls.Add(Me.lblTrapIndexOffsetDetails)
        Me.gbTrap.Controls.Add(Me.txtTrapIndexOffset)
        Me.gbTrap.Controls.Add(Me.lblTrapId)
        Me.gbTrap.Controls.Add(Me.lblTrapIdDetails)
        Me.gbTrap.Controls.Add(Me.txtTrapId)
        Me.gbTrap.Controls.Add(Me.txtOrbitTrapModDwell)
        Me.gbTrap.Controls.Add(Me.lblOrbitTrapModDwell)
        Me.gbTrap.Controls.Add(Me.lblOrbitTrapMaxDwell)
        Me.gbTrap.Controls.Add(Me.lblOrbitTrapMinDwell)
        Me.gbTrap.Controls.Add(Me.txtOrbitTrapMaxDwell)
        Me.gbTrap.Controls.Add(Me.lblOrbitTrapMaxDwellDetails)
        Me.gbTrap.Controls.Add(Me.lblOrbitTrapModDwellDetails)
        Me.gbTrap.Controls.Add(Me.lblOrbitTrapMinDwellDetails)
        Me.gbTrap.Controls.Add(Me.txtOrbitTrapMinDwell)
        Me.gbTrap.Controls.Add(Me.lblOverrideOptions)
        Me.gbTrap.Controls.Add(Me.chkOverrideOptions)
        Me.gbTrap.Controls.Add(Me.lblCurrentTrapType)
        Me.gbTrap.Controls.Add(Me.cboCurrentTrapType)
        Me.gbTrap.Location = New System.Drawing.Point(0, 192)
        Me.gbTrap.Name = "gbTrap"
        Me.gbTrap.Size = New System.Drawing.Size(576, 280)
        Me.gbTrap.TabIndex = 1
        Me.gbTrap.TabStop = False
        Me.gbTrap.Text = "Selected Orbit Trap Properties"
        '
        'lblTrapDeltaOffset
        '
        Me.lblTrapDeltaOffset.AutoEllipsis = True
        Me.lblTrapDeltaOffset.Location = New System.Drawing.Point(8, 120)
        Me.lblTrapDeltaOffset.Name = "lblTrapDeltaOffset"
        Me.lblTrapDeltaOffset.Size = New System.Drawing.Size(152, 21)
        Me.lblTrapDeltaOffset.TabIndex = 109
        Me.lblTrapDeltaOffset.Text = "Trap Delta Offset:"
        Me.lblTrapDeltaOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTrapDeltaOffsetDetails
        '
        Me.lblTrapDeltaOffsetDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrapDeltaOffsetDetails.AutoEllipsis = True
        Me.lblTrapDeltaOffsetDetails.Location = New System.Drawing.Point(256, 120)
        Me.lblTrapDeltaOffsetDetails.Name = "lblTrapDeltaOffsetDetails"
        Me.lblTrapDeltaOffsetDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblTrapDeltaOffsetDetails.TabIndex = 110
        Me.lblTrapDeltaOffsetDetails.Text = "Offset added to this trap's Trap Delta"
        Me.lblTrapDeltaOffsetDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTrapDeltaOffset
        '
        Me.txtTrapDeltaOffset.AllowMaxValue = False
        Me.txtTrapDeltaOffset.DefaultValue = 0.0!
        Me.txtTrapDeltaOffset.IntegerValue = True
        Me.txtTrapDeltaOffset.Location = New System.Drawing.Point(168, 120)
        Me.txtTrapDeltaOffset.MaxValue = 32767.0!
        Me.txtTrapDeltaOffset.MinValue = 0.0!
        Me.txtTrapDeltaOffset.Name = "txtTrapDeltaOffset"
        Me.txtTrapDeltaOffset.Size = New System.Drawing.Size(80, 21)
        Me.txtTrapDeltaOffset.TabIndex = 3
        Me.txtTrapDeltaOffset.Text = "0"
        Me.txtTrapDeltaOffset.Value = 0.0!
        '
        'lblTrapIndexOffset
        '
        Me.lblTrapIndexOffset.AutoEllipsis = True
        Me.lblTrapIndexOffset.Location = New System.Drawing.Point(8, 88)
        Me.lblTrapIndexOffset.Name = "lblTrapIndexOffset"
        Me.lblTrapIndexOffset.Size = New System.Drawing.Size(152, 21)
        Me.lblTrapIndexOffset.TabIndex = 106
        Me.lblTrapIndexOffset.Text = "Trap Index Offset:"
        Me.lblTrapIndexOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTrapIndexOffsetDetails
        '
        Me.lblTrapIndexOffsetDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrapIndexOffsetDetails.AutoEllipsis = True
        Me.lblTrapIndexOffsetDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblTrapIndexOffsetDetails.Name = "lblTrapIndexOffsetDetails"
        Me.lblTrapIndexOffsetDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblTrapIndexOffsetDetails.TabIndex = 107
        Me.lblTrapIndexOffsetDetails.Text = "Offset added to this trap's Trap Index"
        Me.lblTrapIndexOffsetDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTrapIndexOffset
        '
        Me.txtTrapIndexOffset.AllowMaxValue = False
        Me.txtTrapIndexOffset.DefaultValue = 0.0!
        Me.txtTrapIndexOffset.IntegerValue = True
        Me.txtTrapIndexOffset.Location = New System.Drawing.Point(168, 88)
        Me.txtTrapIndexOffset.MaxValue = 32767.0!
        Me.txtTrapIndexOffset.MinValue = 0.0!
        Me.txtTrapIndexOffset.Name = "txtTrapIndexOffset"
        Me.txtTrapIndexOffset.Size = New System.Drawing.Size(80, 21)
        Me.txtTrapIndexOffset.TabIndex = 2
        Me.txtTrapIndexOffset.Text = "0"
        Me.txtTrapIndexOffset.Value = 0.0!
        '
        'lblTrapId
        '
        Me.lblTrapId.AutoEllipsis = True
        Me.lblTrapId.Location = New System.Drawing.Point(8, 56)
        Me.lblTrapId.Name = "lblTrapId"
        Me.lblTrapId.Size = New System.Drawing.Size(152, 21)
        Me.lblTrapId.TabIndex = 102
        Me.lblTrapId.Text = "Trap Id:"
        Me.lblTrapId.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTrapIdDetails
        '
        Me.lblTrapIdDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTrapIdDetails.AutoEllipsis = True
        Me.lblTrapIdDetails.Location = New System.Drawing.Point(256, 56)
        Me.lblTrapIdDetails.Name = "lblTrapIdDetails"
        Me.lblTrapIdDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblTrapIdDetails.TabIndex = 104
        Me.lblTrapIdDetails.Text = "Identifier associated with this trap (0-255)"
        Me.lblTrapIdDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTrapId
        '
        Me.txtTrapId.DefaultValue = 0.0!
        Me.txtTrapId.IntegerValue = True
        Me.txtTrapId.Location = New System.Drawing.Point(168, 56)
        Me.txtTrapId.MaxValue = 255.0!
        Me.txtTrapId.MinValue = 0.0!
        Me.txtTrapId.Name = "txtTrapId"
        Me.txtTrapId.Size = New System.Drawing.Size(80, 21)
        Me.txtTrapId.TabIndex = 1
        Me.txtTrapId.Text = "0"
        Me.txtTrapId.Value = 0.0!
        '
        'txtOrbitTrapModDwell
        '
        Me.txtOrbitTrapModDwell.AllowMaxValue = False
        Me.txtOrbitTrapModDwell.DefaultValue = 1.0!
        Me.txtOrbitTrapModDwell.IntegerValue = True
        Me.txtOrbitTrapModDwell.Location = New System.Drawing.Point(168, 248)
        Me.txtOrbitTrapModDwell.MaxValue = 32767.0!
        Me.txtOrbitTrapModDwell.MinValue = 1.0!
        Me.txtOrbitTrapModDwell.Name = "txtOrbitTrapModDwell"
        Me.txtOrbitTrapModDwell.Size = New System.Drawing.Size(80, 21)
        Me.txtOrbitTrapModDwell.TabIndex = 7
        Me.txtOrbitTrapModDwell.Text = "1"
        Me.txtOrbitTrapModDwell.Value = 1.0!
        '
        'lblOrbitTrapModDwell
        '
        Me.lblOrbitTrapModDwell.AutoEllipsis = True
        Me.lblOrbitTrapModDwell.Location = New System.Drawing.Point(8, 248)
        Me.lblOrbitTrapModDwell.Name = "lblOrbitTrapModDwell"
        Me.lblOrbitTrapModDwell.Size = New System.Drawing.Size(152, 21)
        Me.lblOrbitTrapModDwell.TabIndex = 95
        Me.lblOrbitTrapModDwell.Text = "Mod Dwell:"
        Me.lblOrbitTrapModDwell.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOrbitTrapMaxDwell
        '
        Me.lblOrbitTrapMaxDwell.AutoEllipsis = True
        Me.lblOrbitTrapMaxDwell.Location = New System.Drawing.Point(8, 216)
        Me.lblOrbitTrapMaxDwell.Name = "lblOrbitTrapMaxDwell"
        Me.lblOrbitTrapMaxDwell.Size = New System.Drawing.Size(152, 21)
        Me.lblOrbitTrapMaxDwell.TabIndex = 94
        Me.lblOrbitTrapMaxDwell.Text = "Max Dwell:"
        Me.lblOrbitTrapMaxDwell.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOrbitTrapMinDwell
        '
        Me.lblOrbitTrapMinDwell.AutoEllipsis = True
        Me.lblOrbitTrapMinDwell.Location = New System.Drawing.Point(8, 184)
        Me.lblOrbitTrapMinDwell.Name = "lblOrbitTrapMinDwell"
        Me.lblOrbitTrapMinDwell.Size = New System.Drawing.Size(152, 21)
        Me.lblOrbitTrapMinDwell.TabIndex = 93
        Me.lblOrbitTrapMinDwell.Text = "Min Dwell:"
        Me.lblOrbitTrapMinDwell.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOrbitTrapMaxDwell
        '
        Me.txtOrbitTrapMaxDwell.AllowMaxValue = False
        Me.txtOrbitTrapMaxDwell.DefaultValue = 1.0!
        Me.txtOrbitTrapMaxDwell.IntegerValue = True
        Me.txtOrbitTrapMaxDwell.Location = New System.Drawing.Point(168, 216)
        Me.txtOrbitTrapMaxDwell.MaxValue = 32767.0!
        Me.txtOrbitTrapMaxDwell.MinValue = 1.0!
        Me.txtOrbitTrapMaxDwell.Name = "txtOrbitTrapMaxDwell"
        Me.txtOrbitTrapMaxDwell.Size = New System.Drawing.Size(80, 21)
        Me.txtOrbitTrapMaxDwell.TabIndex = 6
        Me.txtOrbitTrapMaxDwell.Text = "1"
        Me.txtOrbitTrapMaxDwell.Value = 1.0!
        '
        'lblOrbitTrapMaxDwellDetails
        '
        Me.lblOrbitTrapMaxDwellDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOrbitTrapMaxDwellDetails.AutoEllipsis = True
        Me.lblOrbitTrapMaxDwellDetails.Location = New System.Drawing.Point(256, 216)
        Me.lblOrbitTrapMaxDwellDetails.Name = "lblOrbitTrapMaxDwellDetails"
        Me.lblOrbitTrapMaxDwellDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblOrbitTrapMaxDwellDetails.TabIndex = 100
        Me.lblOrbitTrapMaxDwellDetails.Text = "Last dwell processed by this trap"
        Me.lblOrbitTrapMaxDwellDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOrbitTrapModDwellDetails
        '
        Me.lblOrbitTrapModDwellDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOrbitTrapModDwellDetails.AutoEllipsis = True
        Me.lblOrbitTrapModDwellDetails.Location = New System.Drawing.Point(256, 248)
        Me.lblOrbitTrapModDwellDetails.Name = "lblOrbitTrapModDwellDetails"
        Me.lblOrbitTrapModDwellDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblOrbitTrapModDwellDetails.TabIndex = 101
        Me.lblOrbitTrapModDwellDetails.Text = "Points are trapped every Mod Dwell iterations"
        Me.lblOrbitTrapModDwellDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOrbitTrapMinDwellDetails
        '
        Me.lblOrbitTrapMinDwellDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblOrbitTrapMinDwellDetails.AutoEllipsis = True
        Me.lblOrbitTrapMinDwellDetails.Location = New System.Drawing.Point(256, 184)
        Me.lblOrbitTrapMinDwellDetails.Name = "lblOrbitTrapMinDwellDetails"
        Me.lblOrbitTrapMinDwellDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblOrbitTrapMinDwellDetails.TabIndex = 99
        Me.lblOrbitTrapMinDwellDetails.Text = "First dwell processed by this trap"
        Me.lblOrbitTrapMinDwellDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOrbitTrapMinDwell
        '
        Me.txtOrbitTrapMinDwell.AllowMaxValue = False
        Me.txtOrbitTrapMinDwell.DefaultValue = 1.0!
        Me.txtOrbitTrapMinDwell.IntegerValue = True
        Me.txtOrbitTrapMinDwell.Location = New System.Drawing.Point(168, 184)
        Me.txtOrbitTrapMinDwell.MaxValue = 32767.0!
        Me.txtOrbitTrapMinDwell.MinValue = 1.0!
        Me.txtOrbitTrapMinDwell.Name = "txtOrbitTrapMinDwell"
        Me.txtOrbitTrapMinDwell.Size = New System.Drawing.Size(80, 21)
        Me.txtOrbitTrapMinDwell.TabIndex = 5
        Me.txtOrbitTrapMinDwell.Text = "1"
        Me.txtOrbitTrapMinDwell.Value = 1.0!
        '
        'lblOverrideOptions
        '
        Me.lblOverrideOptions.AutoEllipsis = True
        Me.lblOverrideOptions.Location = New System.Drawing.Point(8, 152)
        Me.lblOverrideOptions.Name = "lblOverrideOptions"
        Me.lblOverrideOptions.Size = New System.Drawing.Size(152, 21)
        Me.lblOverrideOptions.TabIndex = 91
        Me.lblOverrideOptions.Text = "Override Options:"
        Me.lblOverrideOptions.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkOverrideOptions
        '
        Me.chkOverrideOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkOverrideOptions.AutoEllipsis = True
        Me.chkOverrideOptions.Location = New System.Drawing.Point(168, 152)
        Me.chkOverrideOptions.Name = "chkOverrideOptions"
        Me.chkOverrideOptions.Size = New System.Drawing.Size(400, 21)
        Me.chkOverrideOptions.TabIndex = 4
        Me.chkOverrideOptions.Text = "Check to override orbit generation options"
        '
        'lblCurrentTrapType
        '
        Me.lblCurrentTrapType.AutoEllipsis = True
        Me.lblCurrentTrapType.Location = New System.Drawing.Point(8, 24)
        Me.lblCurrentTrapType.Name = "lblCurrentTrapType"
        Me.lblCurrentTrapType.Size = New System.Drawing.Size(152, 21)
        Me.lblCurrentTrapType.TabIndex = 24
        Me.lblCurrentTrapType.Text = "Type:"
        Me.lblCurrentTrapType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboCurrentTrapType
        '
        Me.cboCurrentTrapType.DisplayMember = "TrapName"
        Me.cboCurrentTrapType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCurrentTrapType.Location = New System.Drawing.Point(168, 24)
        Me.cboCurrentTrapType.Name = "cboCurrentTrapType"
        Me.cboCurrentTrapType.Size = New System.Drawing.Size(272, 21)
        Me.cboCurrentTrapType.TabIndex = 0
        '
        'tbToolbar
        '
        Me.tbToolbar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbToolbar.AutoSize = False
        Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbNew, Me.tbSep1, Me.tbCut, Me.tbCopy, Me.tbPaste, Me.tbDelete, Me.tbSep2, Me.tbMoveUp, Me.tbMoveDown, Me.tbSep3, Me.tbUndo, Me.tbRedo})
        Me.tbToolbar.Dock = System.Windows.Forms.DockStyle.None
        Me.tbToolbar.DropDownArrows = True
        Me.tbToolbar.ImageList = Me.ilsToolbar
        Me.tbToolbar.Location = New System.Drawing.Point(0, 0)
        Me.tbToolbar.Name = "tbToolbar"
        Me.tbToolbar.ShowToolTips = True
        Me.tbToolbar.Size = New System.Drawing.Size(576, 25)
        Me.tbToolbar.TabIndex = 9
        '
        'tbNew
        '
        Me.tbNew.ImageIndex = 0
        Me.tbNew.Name = "tbNew"
        Me.tbNew.ToolTipText = "New"
        '
        'tbSep1
        '
        Me.tbSep1.Name = "tbSep1"
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbCut
        '
        Me.tbCut.ImageIndex = 1
        Me.tbCut.Name = "tbCut"
        Me.tbCut.ToolTipText = "Cut"
        '
        'tbCopy
        '
        Me.tbCopy.ImageIndex = 2
        Me.tbCopy.Name = "tbCopy"
        Me.tbCopy.ToolTipText = "Copy"
        '
        'tbPaste
        '
        Me.tbPaste.ImageIndex = 3
        Me.tbPaste.Name = "tbPaste"
        Me.tbPaste.ToolTipText = "Paste"
        '
        'tbDelete
        '
        Me.tbDelete.ImageIndex = 4
        Me.tbDelete.Name = "tbDelete"
        Me.tbDelete.ToolTipText = "Delete"
        '
        'tbSep2
        '
        Me.tbSep2.Name = "tbSep2"
        Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbMoveUp
        '
        Me.tbMoveUp.ImageIndex = 5
        Me.tbMoveUp.Name = "tbMoveUp"
        Me.tbMoveUp.ToolTipText = "Move Up"
        '
        'tbMoveDown
        '
        Me.tbMoveDown.ImageIndex = 6
        Me.tbMoveDown.Name = "tbMoveDown"
        Me.tbMoveDown.ToolTipText = "Move Down"
        '
        'tbSep3
        '
        Me.tbSep3.Name = "tbSep3"
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbUndo
        '
        Me.tbUndo.ImageIndex = 7
        Me.tbUndo.Name = "tbUndo"
        Me.tbUndo.ToolTipText = "Undo"
        '
        'tbRedo
        '
        Me.tbRedo.ImageIndex = 8
        Me.tbRedo.Name = "tbRedo"
        Me.tbRedo.ToolTipText = "Redo"
        '
        'lstTraps
        '
        Me.lstTraps.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTraps.Location = New System.Drawing.Point(0, 24)
        Me.lstTraps.Name = "lstTraps"
        Me.lstTraps.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstTraps.Size = New System.Drawing.Size(576, 160)
        Me.lstTraps.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblInvertClamp)
        Me.GroupBox1.Controls.Add(Me.chkInvertClamp)
        Me.GroupBox1.Controls.Add(Me.txtPeakArgN)
        Me.GroupBox1.Controls.Add(Me.lblPeakArgN)
        Me.GroupBox1.Controls.Add(Me.lblPeakArgNDetails)
        Me.GroupBox1.Controls.Add(Me.txtClampArgN)
        Me.GroupBox1.Controls.Add(Me.lblClampArgN)
        Me.GroupBox1.Controls.Add(Me.lblClampArgNDetails)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.cboPeak)
        Me.GroupBox1.Controls.Add(Me.txtClampArgS)
        Me.GroupBox1.Controls.Add(Me.lblClampArgS)
        Me.GroupBox1.Controls.Add(Me.lblClampArgSDetails)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cboClamp)
        Me.GroupBox1.Controls.Add(Me.txtPeakArgS)
        Me.GroupBox1.Controls.Add(Me.lblPeakArgS)
        Me.GroupBox1.Controls.Add(Me.lblPeakArgSDetails)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 832)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(576, 248)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Orbit Trap Envelope"
        '
        'lblInvertClamp
        '
        Me.lblInvertClamp.AutoEllipsis = True
        Me.lblInvertClamp.Location = New System.Drawing.Point(8, 120)
        Me.lblInvertClamp.Name = "lblInvertClamp"
        Me.lblInvertClamp.Size = New System.Drawing.Size(152, 21)
        Me.lblInvertClamp.TabIndex = 91
        Me.lblInvertClamp.Text = "Invert Clamp:"
        Me.lblInvertClamp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkInvertClamp
        '
        Me.chkInvertClamp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkInvertClamp.AutoEllipsis = True
        Me.chkInvertClamp.Location = New System.Drawing.Point(168, 120)
        Me.chkInvertClamp.Name = "chkInvertClamp"
        Me.chkInvertClamp.Size = New System.Drawing.Size(400, 21)
        Me.chkInvertClamp.TabIndex = 3
        Me.chkInvertClamp.Text = "Check to invert clamp position"
        '
        'txtPeakArgN
        '
        Me.txtPeakArgN.DefaultValue = 4.0!
        Me.txtPeakArgN.IntegerValue = True
        Me.txtPeakArgN.Location = New System.Drawing.Point(168, 216)
        Me.txtPeakArgN.MinValue = 1.0!
        Me.txtPeakArgN.Name = "txtPeakArgN"
        Me.txtPeakArgN.Size = New System.Drawing.Size(80, 21)
        Me.txtPeakArgN.TabIndex = 6
        Me.txtPeakArgN.Text = "4"
        Me.txtPeakArgN.Value = 4.0!
        '
        'lblPeakArgN
        '
        Me.lblPeakArgN.AutoEllipsis = True
        Me.lblPeakArgN.Location = New System.Drawing.Point(8, 216)
        Me.lblPeakArgN.Name = "lblPeakArgN"
        Me.lblPeakArgN.Size = New System.Drawing.Size(152, 21)
        Me.lblPeakArgN.TabIndex = 67
        Me.lblPeakArgN.Text = "Peak Arg (N):"
        Me.lblPeakArgN.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPeakArgNDetails
        '
        Me.lblPeakArgNDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPeakArgNDetails.AutoEllipsis = True
        Me.lblPeakArgNDetails.Location = New System.Drawing.Point(256, 216)
        Me.lblPeakArgNDetails.Name = "lblPeakArgNDetails"
        Me.lblPeakArgNDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblPeakArgNDetails.TabIndex = 69
        Me.lblPeakArgNDetails.Text = "Peak argument (0 < N)"
        Me.lblPeakArgNDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtClampArgN
        '
        Me.txtClampArgN.DefaultValue = 1.0!
        Me.txtClampArgN.IntegerValue = True
        Me.txtClampArgN.Location = New System.Drawing.Point(168, 88)
        Me.txtClampArgN.MinValue = 1.0!
        Me.txtClampArgN.Name = "txtClampArgN"
        Me.txtClampArgN.Size = New System.Drawing.Size(80, 21)
        Me.txtClampArgN.TabIndex = 2
        Me.txtClampArgN.Text = "1"
        Me.txtClampArgN.Value = 1.0!
        '
        'lblClampArgN
        '
        Me.lblClampArgN.AutoEllipsis = True
        Me.lblClampArgN.Location = New System.Drawing.Point(8, 88)
        Me.lblClampArgN.Name = "lblClampArgN"
        Me.lblClampArgN.Size = New System.Drawing.Size(152, 21)
        Me.lblClampArgN.TabIndex = 64
        Me.lblClampArgN.Text = "Clamp Arg (N):"
        Me.lblClampArgN.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblClampArgNDetails
        '
        Me.lblClampArgNDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClampArgNDetails.AutoEllipsis = True
        Me.lblClampArgNDetails.Location = New System.Drawing.Point(256, 88)
        Me.lblClampArgNDetails.Name = "lblClampArgNDetails"
        Me.lblClampArgNDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblClampArgNDetails.TabIndex = 66
        Me.lblClampArgNDetails.Text = "Clamp argument (0 < N)"
        Me.lblClampArgNDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(8, 152)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(152, 21)
        Me.Label11.TabIndex = 63
        Me.Label11.Text = "Peak:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboPeak
        '
        Me.cboPeak.DisplayMember = "TrapName"
        Me.cboPeak.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPeak.Location = New System.Drawing.Point(168, 152)
        Me.cboPeak.Name = "cboPeak"
        Me.cboPeak.Size = New System.Drawing.Size(272, 21)
        Me.cboPeak.TabIndex = 4
        '
        'txtClampArgS
        '
        Me.txtClampArgS.DefaultValue = 0.25!
        Me.txtClampArgS.Location = New System.Drawing.Point(168, 56)
        Me.txtClampArgS.MaxValue = 1.0!
        Me.txtClampArgS.MinValue = 0.0!
        Me.txtClampArgS.Name = "txtClampArgS"
        Me.txtClampArgS.Size = New System.Drawing.Size(80, 21)
        Me.txtClampArgS.TabIndex = 1
        Me.txtClampArgS.Text = "0.25"
        Me.txtClampArgS.Value = 0.25!
        '
        'lblClampArgS
        '
        Me.lblClampArgS.AutoEllipsis = True
        Me.lblClampArgS.Location = New System.Drawing.Point(8, 56)
        Me.lblClampArgS.Name = "lblClampArgS"
        Me.lblClampArgS.Size = New System.Drawing.Size(152, 21)
        Me.lblClampArgS.TabIndex = 59
        Me.lblClampArgS.Text = "Clamp Arg (S):"
        Me.lblClampArgS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblClampArgSDetails
        '
        Me.lblClampArgSDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClampArgSDetails.AutoEllipsis = True
        Me.lblClampArgSDetails.Location = New System.Drawing.Point(256, 56)
        Me.lblClampArgSDetails.Name = "lblClampArgSDetails"
        Me.lblClampArgSDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblClampArgSDetails.TabIndex = 61
        Me.lblClampArgSDetails.Text = "Clamp argument (0 <= S <= 1)"
        Me.lblClampArgSDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 21)
        Me.Label6.TabIndex = 58
        Me.Label6.Text = "Clamp:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboClamp
        '
        Me.cboClamp.DisplayMember = "TrapName"
        Me.cboClamp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboClamp.Location = New System.Drawing.Point(168, 24)
        Me.cboClamp.Name = "cboClamp"
        Me.cboClamp.Size = New System.Drawing.Size(272, 21)
        Me.cboClamp.TabIndex = 0
        '
        'txtPeakArgS
        '
        Me.txtPeakArgS.AllowMaxValue = False
        Me.txtPeakArgS.AllowMinValue = False
        Me.txtPeakArgS.DefaultValue = 0.75!
        Me.txtPeakArgS.Location = New System.Drawing.Point(168, 184)
        Me.txtPeakArgS.MaxValue = 1.0!
        Me.txtPeakArgS.MinValue = -1.0!
        Me.txtPeakArgS.Name = "txtPeakArgS"
        Me.txtPeakArgS.Size = New System.Drawing.Size(80, 21)
        Me.txtPeakArgS.TabIndex = 5
        Me.txtPeakArgS.Text = "0.75"
        Me.txtPeakArgS.Value = 0.75!
        '
        'lblPeakArgS
        '
        Me.lblPeakArgS.AutoEllipsis = True
        Me.lblPeakArgS.Location = New System.Drawing.Point(8, 184)
        Me.lblPeakArgS.Name = "lblPeakArgS"
        Me.lblPeakArgS.Size = New System.Drawing.Size(152, 21)
        Me.lblPeakArgS.TabIndex = 54
        Me.lblPeakArgS.Text = "Peak Arg (S):"
        Me.lblPeakArgS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPeakArgSDetails
        '
        Me.lblPeakArgSDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPeakArgSDetails.AutoEllipsis = True
        Me.lblPeakArgSDetails.Location = New System.Drawing.Point(256, 184)
        Me.lblPeakArgSDetails.Name = "lblPeakArgSDetails"
        Me.lblPeakArgSDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblPeakArgSDetails.TabIndex = 56
        Me.lblPeakArgSDetails.Text = "Peak argument (-1 < S < 1)"
        Me.lblPeakArgSDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.lblBlendAbs)
        Me.GroupBox2.Controls.Add(Me.chkBlendAbs)
        Me.GroupBox2.Controls.Add(Me.cboBlendSample)
        Me.GroupBox2.Controls.Add(Me.lblBlendSample)
        Me.GroupBox2.Controls.Add(Me.lblBlendValues)
        Me.GroupBox2.Controls.Add(Me.lblArgRDetails)
        Me.GroupBox2.Controls.Add(Me.chkBlendValues)
        Me.GroupBox2.Controls.Add(Me.txtArgR)
        Me.GroupBox2.Controls.Add(Me.cboBlend)
        Me.GroupBox2.Controls.Add(Me.lblBlend)
        Me.GroupBox2.Controls.Add(Me.lblArgR)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 640)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(576, 184)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Orbit Trap Blend"
        '
        'lblBlendAbs
        '
        Me.lblBlendAbs.AutoEllipsis = True
        Me.lblBlendAbs.Location = New System.Drawing.Point(8, 152)
        Me.lblBlendAbs.Name = "lblBlendAbs"
        Me.lblBlendAbs.Size = New System.Drawing.Size(152, 21)
        Me.lblBlendAbs.TabIndex = 89
        Me.lblBlendAbs.Text = "Ignore Sign:"
        Me.lblBlendAbs.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkBlendAbs
        '
        Me.chkBlendAbs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBlendAbs.AutoEllipsis = True
        Me.chkBlendAbs.Location = New System.Drawing.Point(168, 152)
        Me.chkBlendAbs.Name = "chkBlendAbs"
        Me.chkBlendAbs.Size = New System.Drawing.Size(400, 21)
        Me.chkBlendAbs.TabIndex = 4
        Me.chkBlendAbs.Text = "Check to blend absolute values for trapped points"
        '
        'cboBlendSample
        '
        Me.cboBlendSample.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBlendSample.Location = New System.Drawing.Point(168, 88)
        Me.cboBlendSample.Name = "cboBlendSample"
        Me.cboBlendSample.Size = New System.Drawing.Size(272, 21)
        Me.cboBlendSample.TabIndex = 2
        '
        'lblBlendSample
        '
        Me.lblBlendSample.AutoEllipsis = True
        Me.lblBlendSample.Location = New System.Drawing.Point(8, 88)
        Me.lblBlendSample.Name = "lblBlendSample"
        Me.lblBlendSample.Size = New System.Drawing.Size(152, 21)
        Me.lblBlendSample.TabIndex = 88
        Me.lblBlendSample.Text = "Sample:"
        Me.lblBlendSample.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OrbitTrapArrayEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lstTraps)
        Me.Controls.Add(Me.tbToolbar)
        Me.Controls.Add(Me.gbTrap)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "OrbitTrapArrayEditor"
        Me.Size = New System.Drawing.Size(576, 1088)
        Me.gbMain.ResumeLayout(False)
        Me.gbTrap.ResumeLayout(False)
        Me.gbTrap.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
