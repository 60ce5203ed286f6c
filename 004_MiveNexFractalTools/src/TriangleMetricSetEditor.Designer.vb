Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TriangleMetricSetEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents gbMetric1 As System.Windows.Forms.GroupBox
    Friend WithEvents tm1 As MiveNex.FractalTools.TriangleMetricEditor
    Friend WithEvents gbMetric2 As System.Windows.Forms.GroupBox
    Friend WithEvents tm2 As MiveNex.FractalTools.TriangleMetricEditor
    Friend WithEvents gbMetric3 As System.Windows.Forms.GroupBox
    Friend WithEvents tm3 As MiveNex.FractalTools.TriangleMetricEditor
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboMagnitude As System.Windows.Forms.ComboBox
    Friend WithEvents txtInstructions As MiveNex.Utilities.RichTextBoxEx
    Friend WithEvents cboOnErrorReturnValue As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents cboOnFewerReturnValue As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPointsRequired As MiveNex.Utilities.NumericTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbMetric1 = New System.Windows.Forms.GroupBox
        Me.tm1 = New MiveNex.FractalTools.TriangleMetricEditor
        Me.gbMetric2 = New System.Windows.Forms.GroupBox
        Me.tm2 = New MiveNex.FractalTools.TriangleMetricEditor
        Me.gbMetric3 = New System.Windows.Forms.GroupBox
        Me.tm3 = New MiveNex.FractalTools.TriangleMetricEditor
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtPointsRequired = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboOnErrorReturnValue = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtInstructions = New MiveNex.Utilities.RichTextBoxEx
        Me.cboMagnitude = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboOnFewerReturnValue = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.gbMetric1.SuspendLayout()
        Me.gbMetric2.SuspendLayout()
        Me.gbMetric3.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMetric1
        '
        Me.gbMetric1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMetric1.Controls.Add(Me.tm1)
        Me.gbMetric1.Location = New System.Drawing.Point(0, 304)
        Me.gbMetric1.Name = "gbMetric1"
        Me.gbMetric1.Size = New System.Drawing.Size(576, 256)
        Me.gbMetric1.TabIndex = 1
        Me.gbMetric1.TabStop = False
        Me.gbMetric1.Text = "p1"
        '
        'tm1
        '
        Me.tm1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tm1.Location = New System.Drawing.Point(8, 24)
        Me.tm1.Name = "tm1"
        Me.tm1.Size = New System.Drawing.Size(560, 224)
        Me.tm1.TabIndex = 0
        '
        'gbMetric2
        '
        Me.gbMetric2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMetric2.Controls.Add(Me.tm2)
        Me.gbMetric2.Location = New System.Drawing.Point(0, 568)
        Me.gbMetric2.Name = "gbMetric2"
        Me.gbMetric2.Size = New System.Drawing.Size(576, 256)
        Me.gbMetric2.TabIndex = 2
        Me.gbMetric2.TabStop = False
        Me.gbMetric2.Text = "p2"
        '
        'tm2
        '
        Me.tm2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tm2.Location = New System.Drawing.Point(8, 24)
        Me.tm2.Name = "tm2"
        Me.tm2.Size = New System.Drawing.Size(560, 224)
        Me.tm2.TabIndex = 0
        '
        'gbMetric3
        '
        Me.gbMetric3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMetric3.Controls.Add(Me.tm3)
        Me.gbMetric3.Location = New System.Drawing.Point(0, 832)
        Me.gbMetric3.Name = "gbMetric3"
        Me.gbMetric3.Size = New System.Drawing.Size(576, 256)
        Me.gbMetric3.TabIndex = 3
        Me.gbMetric3.TabStop = False
        Me.gbMetric3.Text = "p3"
        '
        'tm3
        '
        Me.tm3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tm3.Location = New System.Drawing.Point(8, 24)
        Me.tm3.Name = "tm3"
        Me.tm3.Size = New System.Drawing.Size(560, 224)
        Me.tm3.TabIndex = 0
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.cboOnFewerReturnValue)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.Label19)
        Me.gbMain.Controls.Add(Me.txtPointsRequired)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.cboOnErrorReturnValue)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.txtInstructions)
        Me.gbMain.Controls.Add(Me.cboMagnitude)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 296)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Triangle Metric"
        '
        'Label19
        '
        Me.Label19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label19.AutoEllipsis = True
        Me.Label19.Location = New System.Drawing.Point(256, 56)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(312, 21)
        Me.Label19.TabIndex = 138
        Me.Label19.Text = "Minimum points required for metric (>= 3)"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPointsRequired
        '
        Me.txtPointsRequired.AllowMaxValue = False
        Me.txtPointsRequired.DefaultValue = 4.0!
        Me.txtPointsRequired.IntegerValue = True
        Me.txtPointsRequired.Location = New System.Drawing.Point(168, 56)
        Me.txtPointsRequired.MinValue = 3.0!
        Me.txtPointsRequired.Name = "txtPointsRequired"
        Me.txtPointsRequired.Size = New System.Drawing.Size(80, 21)
        Me.txtPointsRequired.TabIndex = 1
        Me.txtPointsRequired.Text = "4"
        Me.txtPointsRequired.Value = 4.0!
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "Points Required:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOnErrorReturnValue
        '
        Me.cboOnErrorReturnValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOnErrorReturnValue.Location = New System.Drawing.Point(168, 120)
        Me.cboOnErrorReturnValue.Name = "cboOnErrorReturnValue"
        Me.cboOnErrorReturnValue.Size = New System.Drawing.Size(272, 21)
        Me.cboOnErrorReturnValue.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 100
        Me.Label2.Text = "On Error Return:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtInstructions
        '
        Me.txtInstructions.AcceptsTab = True
        Me.txtInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInstructions.Font = New System.Drawing.Font("Lucida Console", 9.0!)
        Me.txtInstructions.HideSelection = False
        Me.txtInstructions.Location = New System.Drawing.Point(8, 152)
        Me.txtInstructions.Name = "txtInstructions"
        Me.txtInstructions.Size = New System.Drawing.Size(560, 136)
        Me.txtInstructions.TabIndex = 4
        Me.txtInstructions.Text = ""
        Me.txtInstructions.WordWrap = False
        '
        'cboMagnitude
        '
        Me.cboMagnitude.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMagnitude.Location = New System.Drawing.Point(168, 24)
        Me.cboMagnitude.Name = "cboMagnitude"
        Me.cboMagnitude.Size = New System.Drawing.Size(272, 21)
        Me.cboMagnitude.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Magnitude:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOnFewerReturnValue
        '
        Me.cboOnFewerReturnValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOnFewerReturnValue.Location = New System.Drawing.Point(168, 88)
        Me.cboOnFewerReturnValue.Name = "cboOnFewerReturnValue"
        Me.cboOnFewerReturnValue.Size = New System.Drawing.Size(272, 21)
        Me.cboOnFewerReturnValue.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(8, 88)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 21)
        Me.Label4.TabIndex = 140
        Me.Label4.Text = "On Fewer Return:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TriangleMetricSetEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.gbMetric3)
        Me.Controls.Add(Me.gbMetric2)
        Me.Controls.Add(Me.gbMetric1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "TriangleMetricSetEditor"
        Me.Size = New System.Drawing.Size(576, 1099)
        Me.gbMetric1.ResumeLayout(False)
        Me.gbMetric2.ResumeLayout(False)
        Me.gbMetric3.ResumeLayout(False)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
