Namespace MiveNex.FractalTools
Partial Class FractalEquationControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        DisposeFonts()
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkTransformationArrayActive = New System.Windows.Forms.CheckBox()
        Me.txtJuliaC = New ComplexExprTextBox()
        Me.lblJuliaC = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkForceExecution = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPowerFactor = New Utilities.NumericTextBoxD()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cboType = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtMaxPower = New Utilities.NumericTextBoxD()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.chkIsJulia = New System.Windows.Forms.CheckBox()
        Me.lblInitialZ = New System.Windows.Forms.Label()
        Me.txtInitialZ = New ComplexExprTextBox()
        Me.gbInstructions = New System.Windows.Forms.GroupBox()
        Me.txtInstructions = New Utilities.RichTextBoxEx()
        Me.gbMain.SuspendLayout()
        Me.gbInstructions.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.chkTransformationArrayActive)
        Me.gbMain.Controls.Add(Me.txtJuliaC)
        Me.gbMain.Controls.Add(Me.lblJuliaC)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.chkForceExecution)
        Me.gbMain.Controls.Add(Me.Label12)
        Me.gbMain.Controls.Add(Me.Label6)
        Me.gbMain.Controls.Add(Me.txtPowerFactor)
        Me.gbMain.Controls.Add(Me.Label9)
        Me.gbMain.Controls.Add(Me.cboType)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.Label16)
        Me.gbMain.Controls.Add(Me.txtMaxPower)
        Me.gbMain.Controls.Add(Me.Label17)
        Me.gbMain.Controls.Add(Me.chkIsJulia)
        Me.gbMain.Controls.Add(Me.lblInitialZ)
        Me.gbMain.Controls.Add(Me.txtInitialZ)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 280)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Properties"
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 216)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 125
        Me.Label3.Text = "Add Trans Array:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkTransformationArrayActive
        '
        Me.chkTransformationArrayActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTransformationArrayActive.AutoEllipsis = True
        Me.chkTransformationArrayActive.Location = New System.Drawing.Point(168, 216)
        Me.chkTransformationArrayActive.Name = "chkTransformationArrayActive"
        Me.chkTransformationArrayActive.Size = New System.Drawing.Size(400, 21)
        Me.chkTransformationArrayActive.TabIndex = 6
        Me.chkTransformationArrayActive.Text = "Check to access Transformations in this program"
        '
        'txtJuliaC
        '
        Me.txtJuliaC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtJuliaC.Location = New System.Drawing.Point(168, 88)
        Me.txtJuliaC.Name = "txtJuliaC"
        Me.txtJuliaC.Size = New System.Drawing.Size(400, 21)
        Me.txtJuliaC.TabIndex = 2
        Me.txtJuliaC.Value = Nothing
        '
        'lblJuliaC
        '
        Me.lblJuliaC.AutoEllipsis = True
        Me.lblJuliaC.Location = New System.Drawing.Point(8, 88)
        Me.lblJuliaC.Name = "lblJuliaC"
        Me.lblJuliaC.Size = New System.Drawing.Size(152, 21)
        Me.lblJuliaC.TabIndex = 74
        Me.lblJuliaC.Text = "Julia Constant:"
        Me.lblJuliaC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 248)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 119
        Me.Label2.Text = "Force Execution:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkForceExecution
        '
        Me.chkForceExecution.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkForceExecution.AutoEllipsis = True
        Me.chkForceExecution.Location = New System.Drawing.Point(168, 248)
        Me.chkForceExecution.Name = "chkForceExecution"
        Me.chkForceExecution.Size = New System.Drawing.Size(400, 21)
        Me.chkForceExecution.TabIndex = 7
        Me.chkForceExecution.Text = "Check to force these instructions to execute"
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(8, 56)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(152, 21)
        Me.Label12.TabIndex = 97
        Me.Label12.Text = "Julia:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(256, 184)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 21)
        Me.Label6.TabIndex = 93
        Me.Label6.Text = "Adjust this to reduce color banding (> 0)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPowerFactor
        '
        Me.txtPowerFactor.AllowMinValue = False
        Me.txtPowerFactor.DefaultValue = 1.0R
        Me.txtPowerFactor.Location = New System.Drawing.Point(168, 184)
        Me.txtPowerFactor.MinValue = 0.0R
        Me.txtPowerFactor.Name = "txtPowerFactor"
        Me.txtPowerFactor.Size = New System.Drawing.Size(80, 21)
        Me.txtPowerFactor.TabIndex = 5
        Me.txtPowerFactor.Text = "1"
        Me.txtPowerFactor.Value = 1.0R
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 184)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 91
        Me.Label9.Text = "Power Factor:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(168, 24)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(272, 21)
        Me.cboType.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 88
        Me.Label1.Text = "Type:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoEllipsis = True
        Me.Label16.Location = New System.Drawing.Point(256, 152)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(312, 21)
        Me.Label16.TabIndex = 86
        Me.Label16.Text = "Adjust this to reduce color banding (>= 1)"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxPower
        '
        Me.txtMaxPower.DefaultValue = 2.0R
        Me.txtMaxPower.Location = New System.Drawing.Point(168, 152)
        Me.txtMaxPower.MinValue = 1.0R
        Me.txtMaxPower.Name = "txtMaxPower"
        Me.txtMaxPower.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxPower.TabIndex = 4
        Me.txtMaxPower.Text = "2"
        Me.txtMaxPower.Value = 2.0R
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(8, 152)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 21)
        Me.Label17.TabIndex = 84
        Me.Label17.Text = "Max Power:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkIsJulia
        '
        Me.chkIsJulia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkIsJulia.AutoEllipsis = True
        Me.chkIsJulia.Location = New System.Drawing.Point(168, 56)
        Me.chkIsJulia.Name = "chkIsJulia"
        Me.chkIsJulia.Size = New System.Drawing.Size(400, 21)
        Me.chkIsJulia.TabIndex = 1
        Me.chkIsJulia.Text = "Check for Julia processing, uncheck for Mandelbrot"
        '
        'lblInitialZ
        '
        Me.lblInitialZ.AutoEllipsis = True
        Me.lblInitialZ.Location = New System.Drawing.Point(8, 120)
        Me.lblInitialZ.Name = "lblInitialZ"
        Me.lblInitialZ.Size = New System.Drawing.Size(152, 21)
        Me.lblInitialZ.TabIndex = 73
        Me.lblInitialZ.Text = "Initial Z:"
        Me.lblInitialZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtInitialZ
        '
        Me.txtInitialZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInitialZ.Location = New System.Drawing.Point(168, 120)
        Me.txtInitialZ.Name = "txtInitialZ"
        Me.txtInitialZ.Size = New System.Drawing.Size(400, 21)
        Me.txtInitialZ.TabIndex = 3
        Me.txtInitialZ.Value = Nothing
        '
        'gbInstructions
        '
        Me.gbInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInstructions.Controls.Add(Me.txtInstructions)
        Me.gbInstructions.Location = New System.Drawing.Point(0, 288)
        Me.gbInstructions.Name = "gbInstructions"
        Me.gbInstructions.Size = New System.Drawing.Size(576, 190)
        Me.gbInstructions.TabIndex = 1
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
        Me.txtInstructions.Size = New System.Drawing.Size(560, 166)
        Me.txtInstructions.TabIndex = 0
        Me.txtInstructions.Text = ""
        Me.txtInstructions.WordWrap = False
        '
        'FractalEquationControl
        '
        Me.Controls.Add(Me.gbInstructions)
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FractalEquationControl"
        Me.Size = New System.Drawing.Size(576, 478)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.gbInstructions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents txtJuliaC As ComplexExprTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPowerFactor As Utilities.NumericTextBoxD
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtMaxPower As Utilities.NumericTextBoxD
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents chkIsJulia As System.Windows.Forms.CheckBox
    Friend WithEvents lblJuliaC As System.Windows.Forms.Label
    Friend WithEvents lblInitialZ As System.Windows.Forms.Label
    Friend WithEvents txtInitialZ As ComplexExprTextBox
    Friend WithEvents gbInstructions As System.Windows.Forms.GroupBox
    Friend WithEvents txtInstructions As Utilities.RichTextBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkTransformationArrayActive As System.Windows.Forms.CheckBox
    Friend WithEvents chkForceExecution As System.Windows.Forms.CheckBox

End Class
End Namespace
