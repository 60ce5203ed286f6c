Option Explicit On 

Partial Class FractalDataInformation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

        'Unhook fractal event handlers
        If m_Fractal IsNot Nothing Then
            m_Fractal = Nothing
        End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FractalDataInformation))
        Me.cboType = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboRegion = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboScale = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.sdrPower = New MiveNex.Utilities.TrackBarEx
        Me.Label10 = New System.Windows.Forms.Label
        Me.chkShowPointSelector = New System.Windows.Forms.CheckBox
        Me.chkMaxCutoffValue = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.chkMinCutoffValue = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtMinCutoffValue = New MiveNex.Utilities.NumericTextBox
        Me.txtMaxCutoffValue = New MiveNex.Utilities.NumericTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblRange = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkExcludeZero = New System.Windows.Forms.CheckBox
        Me.histogram = New MiveNex.FractalTools.NormalizationHistogram
        Me.chkMaxCutoffIsPercentile = New System.Windows.Forms.CheckBox
        Me.chkMinCutoffIsPercentile = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        CType(Me.sdrPower, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.histogram, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cboType
        '
        Me.cboType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(168, 8)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(392, 21)
        Me.cboType.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 91
        Me.Label3.Text = "Data Value:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboRegion
        '
        Me.cboRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRegion.Location = New System.Drawing.Point(168, 40)
        Me.cboRegion.Name = "cboRegion"
        Me.cboRegion.Size = New System.Drawing.Size(272, 21)
        Me.cboRegion.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 89
        Me.Label2.Text = "Region:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboScale
        '
        Me.cboScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScale.Location = New System.Drawing.Point(168, 72)
        Me.cboScale.Name = "cboScale"
        Me.cboScale.Size = New System.Drawing.Size(272, 21)
        Me.cboScale.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 93
        Me.Label1.Text = "Scale:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'sdrPower
        '
        Me.sdrPower.AutoSize = False
        Me.sdrPower.LargeChange = 4
        Me.sdrPower.Location = New System.Drawing.Point(168, 104)
        Me.sdrPower.Maximum = 100
        Me.sdrPower.Name = "sdrPower"
        Me.sdrPower.Size = New System.Drawing.Size(400, 21)
        Me.sdrPower.TabIndex = 3
        Me.sdrPower.TickFrequency = 4
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 104)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 95
        Me.Label10.Text = "Power:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkShowPointSelector
        '
        Me.chkShowPointSelector.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowPointSelector.AutoEllipsis = True
        Me.chkShowPointSelector.Location = New System.Drawing.Point(168, 232)
        Me.chkShowPointSelector.Name = "chkShowPointSelector"
        Me.chkShowPointSelector.Size = New System.Drawing.Size(392, 21)
        Me.chkShowPointSelector.TabIndex = 11
        Me.chkShowPointSelector.Text = "Show point selector on histogram"
        '
        'chkMaxCutoffValue
        '
        Me.chkMaxCutoffValue.Location = New System.Drawing.Point(168, 168)
        Me.chkMaxCutoffValue.Name = "chkMaxCutoffValue"
        Me.chkMaxCutoffValue.Size = New System.Drawing.Size(24, 21)
        Me.chkMaxCutoffValue.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(8, 168)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 21)
        Me.Label4.TabIndex = 113
        Me.Label4.Text = "Max Cutoff Value:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkMinCutoffValue
        '
        Me.chkMinCutoffValue.Location = New System.Drawing.Point(168, 136)
        Me.chkMinCutoffValue.Name = "chkMinCutoffValue"
        Me.chkMinCutoffValue.Size = New System.Drawing.Size(24, 21)
        Me.chkMinCutoffValue.TabIndex = 4
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 136)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 110
        Me.Label9.Text = "Min Cutoff Value:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinCutoffValue
        '
        Me.txtMinCutoffValue.AllowMaxValue = False
        Me.txtMinCutoffValue.AllowMinValue = False
        Me.txtMinCutoffValue.DefaultValue = 0.0!
        Me.txtMinCutoffValue.Location = New System.Drawing.Point(192, 136)
        Me.txtMinCutoffValue.Name = "txtMinCutoffValue"
        Me.txtMinCutoffValue.Size = New System.Drawing.Size(80, 21)
        Me.txtMinCutoffValue.TabIndex = 5
        Me.txtMinCutoffValue.Text = "0"
        Me.txtMinCutoffValue.Value = 0.0!
        '
        'txtMaxCutoffValue
        '
        Me.txtMaxCutoffValue.AllowMaxValue = False
        Me.txtMaxCutoffValue.AllowMinValue = False
        Me.txtMaxCutoffValue.DefaultValue = 0.0!
        Me.txtMaxCutoffValue.Location = New System.Drawing.Point(192, 168)
        Me.txtMaxCutoffValue.Name = "txtMaxCutoffValue"
        Me.txtMaxCutoffValue.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxCutoffValue.TabIndex = 8
        Me.txtMaxCutoffValue.Text = "0"
        Me.txtMaxCutoffValue.Value = 0.0!
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 416)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 21)
        Me.Label7.TabIndex = 115
        Me.Label7.Text = "Range:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRange
        '
        Me.lblRange.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRange.AutoEllipsis = True
        Me.lblRange.Location = New System.Drawing.Point(88, 416)
        Me.lblRange.Name = "lblRange"
        Me.lblRange.Size = New System.Drawing.Size(264, 21)
        Me.lblRange.TabIndex = 116
        Me.lblRange.Text = "min to max"
        Me.lblRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(8, 200)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 21)
        Me.Label8.TabIndex = 117
        Me.Label8.Text = "Exclude Zero:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkExcludeZero
        '
        Me.chkExcludeZero.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExcludeZero.AutoEllipsis = True
        Me.chkExcludeZero.Location = New System.Drawing.Point(168, 200)
        Me.chkExcludeZero.Name = "chkExcludeZero"
        Me.chkExcludeZero.Size = New System.Drawing.Size(392, 21)
        Me.chkExcludeZero.TabIndex = 10
        Me.chkExcludeZero.Text = "exclude data value zero"
        '
        'histogram
        '
        Me.histogram.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.histogram.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.histogram.Location = New System.Drawing.Point(8, 272)
        Me.histogram.Name = "histogram"
        Me.histogram.ShowPointSelector = False
        Me.histogram.Size = New System.Drawing.Size(552, 136)
        Me.histogram.TabIndex = 119
        Me.histogram.TabStop = False
        '
        'chkMaxCutoffIsPercentile
        '
        Me.chkMaxCutoffIsPercentile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMaxCutoffIsPercentile.AutoEllipsis = True
        Me.chkMaxCutoffIsPercentile.Location = New System.Drawing.Point(280, 168)
        Me.chkMaxCutoffIsPercentile.Name = "chkMaxCutoffIsPercentile"
        Me.chkMaxCutoffIsPercentile.Size = New System.Drawing.Size(280, 21)
        Me.chkMaxCutoffIsPercentile.TabIndex = 9
        Me.chkMaxCutoffIsPercentile.Text = "Use percentile (0 - 100)"
        '
        'chkMinCutoffIsPercentile
        '
        Me.chkMinCutoffIsPercentile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMinCutoffIsPercentile.AutoEllipsis = True
        Me.chkMinCutoffIsPercentile.Location = New System.Drawing.Point(280, 136)
        Me.chkMinCutoffIsPercentile.Name = "chkMinCutoffIsPercentile"
        Me.chkMinCutoffIsPercentile.Size = New System.Drawing.Size(280, 21)
        Me.chkMinCutoffIsPercentile.TabIndex = 6
        Me.chkMinCutoffIsPercentile.Text = "Use percentile (0 - 100)"
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 232)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 120
        Me.Label5.Text = "Point Selector:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(464, 415)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(96, 24)
        Me.cmdHelp.TabIndex = 13
        Me.cmdHelp.Text = "Help"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(360, 415)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(96, 24)
        Me.cmdClose.TabIndex = 12
        Me.cmdClose.Text = "Close"
        '
        'FractalDataInformation
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(570, 448)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkMaxCutoffIsPercentile)
        Me.Controls.Add(Me.chkMinCutoffIsPercentile)
        Me.Controls.Add(Me.histogram)
        Me.Controls.Add(Me.chkExcludeZero)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblRange)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.chkMaxCutoffValue)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkMinCutoffValue)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtMinCutoffValue)
        Me.Controls.Add(Me.txtMaxCutoffValue)
        Me.Controls.Add(Me.chkShowPointSelector)
        Me.Controls.Add(Me.sdrPower)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.cboScale)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboType)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cboRegion)
        Me.Controls.Add(Me.Label2)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FractalDataInformation"
        Me.Text = "Fractal Data Information"
        CType(Me.sdrPower, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.histogram, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboRegion As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboScale As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents sdrPower As Utilities.TrackBarEx
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkShowPointSelector As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaxCutoffValue As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkMinCutoffValue As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtMinCutoffValue As Utilities.NumericTextBox
    Friend WithEvents txtMaxCutoffValue As Utilities.NumericTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblRange As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkExcludeZero As System.Windows.Forms.CheckBox
    Friend WithEvents histogram As FractalTools.NormalizationHistogram
    Friend WithEvents chkMaxCutoffIsPercentile As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents chkMinCutoffIsPercentile As System.Windows.Forms.CheckBox
End Class
