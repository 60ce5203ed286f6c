Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CrossOrbitTrapEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkHyper As System.Windows.Forms.CheckBox
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtRadius As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtCenter As MiveNex.FractalTools.ComplexExprTextBox
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtCenter = New MiveNex.FractalTools.ComplexExprTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtRadius = New MiveNex.Utilities.NumericTextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.chkHyper = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtAngle = New MiveNex.Utilities.NumericTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtLineWidth = New MiveNex.Utilities.NumericTextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.txtCenter)
        Me.gbMain.Controls.Add(Me.Label7)
        Me.gbMain.Controls.Add(Me.txtRadius)
        Me.gbMain.Controls.Add(Me.Label8)
        Me.gbMain.Controls.Add(Me.Label13)
        Me.gbMain.Controls.Add(Me.chkHyper)
        Me.gbMain.Controls.Add(Me.Label11)
        Me.gbMain.Controls.Add(Me.txtAngle)
        Me.gbMain.Controls.Add(Me.Label12)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.txtLineWidth)
        Me.gbMain.Controls.Add(Me.Label6)
        Me.gbMain.Controls.Add(Me.Label9)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 184)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Cross Orbit Trap"
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(400, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 21)
        Me.Label1.TabIndex = 121
        Me.Label1.Text = "Trap center"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCenter
        '
        Me.txtCenter.Location = New System.Drawing.Point(168, 24)
        Me.txtCenter.Name = "txtCenter"
        Me.txtCenter.Size = New System.Drawing.Size(224, 21)
        Me.txtCenter.TabIndex = 0
        Me.txtCenter.Value = Nothing
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(256, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(312, 21)
        Me.Label7.TabIndex = 72
        Me.Label7.Text = "Trap radius or 0 for no limit (>= 0)"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRadius
        '
        Me.txtRadius.DefaultValue = CType(0.0!, Single)
        Me.txtRadius.Location = New System.Drawing.Point(168, 56)
        Me.txtRadius.MinValue = CType(0.0!, Single)
        Me.txtRadius.Name = "txtRadius"
        Me.txtRadius.Size = New System.Drawing.Size(80, 21)
        Me.txtRadius.TabIndex = 1
        Me.txtRadius.Text = "0"
        Me.txtRadius.Value = CType(0.0!, Single)
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(8, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 21)
        Me.Label8.TabIndex = 70
        Me.Label8.Text = "Raidus:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(8, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 21)
        Me.Label13.TabIndex = 50
        Me.Label13.Text = "Hyper:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkHyper
        '
        Me.chkHyper.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkHyper.AutoEllipsis = True
        Me.chkHyper.Location = New System.Drawing.Point(168, 120)
        Me.chkHyper.Name = "chkHyper"
        Me.chkHyper.Size = New System.Drawing.Size(400, 21)
        Me.chkHyper.TabIndex = 3
        Me.chkHyper.Text = "Concentrate trap around origin"
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(256, 88)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(312, 21)
        Me.Label11.TabIndex = 46
        Me.Label11.Text = "Trap angle"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAngle
        '
        Me.txtAngle.DefaultValue = CType(0.0!, Single)
        Me.txtAngle.Location = New System.Drawing.Point(168, 88)
        Me.txtAngle.MaxValue = CType(360.0!, Single)
        Me.txtAngle.MinValue = CType(-360.0!, Single)
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.Size = New System.Drawing.Size(80, 21)
        Me.txtAngle.TabIndex = 2
        Me.txtAngle.Text = "0"
        Me.txtAngle.Value = CType(0.0!, Single)
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(8, 88)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(152, 21)
        Me.Label12.TabIndex = 44
        Me.Label12.Text = "Angle:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(256, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(312, 21)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "Extent of trap on either side of curve (> 0)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLineWidth
        '
        Me.txtLineWidth.AllowMinValue = False
        Me.txtLineWidth.DefaultValue = CType(0.01!, Single)
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 152)
        Me.txtLineWidth.MinValue = CType(0.0!, Single)
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 4
        Me.txtLineWidth.Text = "0.01"
        Me.txtLineWidth.Value = CType(0.01!, Single)
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 152)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 21)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "Line Width:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "Center:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CrossOrbitTrapEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CrossOrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 195)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
