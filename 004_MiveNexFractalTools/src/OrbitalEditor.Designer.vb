Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OrbitalEditor
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents txtMaxCount As MiveNex.Utilities.NumericTextBox
	Friend WithEvents txtMinCount As MiveNex.Utilities.NumericTextBox
    Friend WithEvents cboSourcePoint As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents txtOrbitBufferSize As MiveNex.Utilities.NumericTextBox
    <System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtOrbitBufferSize = New MiveNex.Utilities.NumericTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboSourcePoint = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtMaxCount = New MiveNex.Utilities.NumericTextBox()
        Me.txtMinCount = New MiveNex.Utilities.NumericTextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.txtOrbitBufferSize)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.cboSourcePoint)
        Me.gbMain.Controls.Add(Me.Label7)
        Me.gbMain.Controls.Add(Me.Label24)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.txtMaxCount)
        Me.gbMain.Controls.Add(Me.txtMinCount)
        Me.gbMain.Controls.Add(Me.Label22)
        Me.gbMain.Controls.Add(Me.Label21)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 152)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Orbit Generation"
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(256, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(312, 21)
        Me.Label2.TabIndex = 58
        Me.Label2.Text = "Number of points at end of orbit in orbit buffer"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOrbitBufferSize
        '
        Me.txtOrbitBufferSize.AllowMaxValue = False
        Me.txtOrbitBufferSize.DefaultValue = 8.0!
        Me.txtOrbitBufferSize.IntegerValue = True
        Me.txtOrbitBufferSize.Location = New System.Drawing.Point(168, 88)
        Me.txtOrbitBufferSize.MaxValue = 32767.0!
        Me.txtOrbitBufferSize.MinValue = 8.0!
        Me.txtOrbitBufferSize.Name = "txtOrbitBufferSize"
        Me.txtOrbitBufferSize.Size = New System.Drawing.Size(80, 21)
        Me.txtOrbitBufferSize.TabIndex = 2
        Me.txtOrbitBufferSize.Text = "8"
        Me.txtOrbitBufferSize.Value = 8.0!
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 56
        Me.Label1.Text = "Orbit Buffer Size:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboSourcePoint
        '
        Me.cboSourcePoint.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSourcePoint.Location = New System.Drawing.Point(168, 120)
        Me.cboSourcePoint.Name = "cboSourcePoint"
        Me.cboSourcePoint.Size = New System.Drawing.Size(272, 21)
        Me.cboSourcePoint.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 54
        Me.Label7.Text = "Point to Track:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label24
        '
        Me.Label24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label24.AutoEllipsis = True
        Me.Label24.Location = New System.Drawing.Point(256, 56)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(312, 21)
        Me.Label24.TabIndex = 53
        Me.Label24.Text = "(* 100,000) Total number of iterations"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(256, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 21)
        Me.Label3.TabIndex = 52
        Me.Label3.Text = "(* 100) Iterations prior to recording data"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxCount
        '
        Me.txtMaxCount.AllowMaxValue = False
        Me.txtMaxCount.DefaultValue = 1.0!
        Me.txtMaxCount.IntegerValue = True
        Me.txtMaxCount.Location = New System.Drawing.Point(168, 56)
        Me.txtMaxCount.MaxValue = 32767.0!
        Me.txtMaxCount.MinValue = 1.0!
        Me.txtMaxCount.Name = "txtMaxCount"
        Me.txtMaxCount.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxCount.TabIndex = 1
        Me.txtMaxCount.Text = "1"
        Me.txtMaxCount.Value = 1.0!
        '
        'txtMinCount
        '
        Me.txtMinCount.AllowMaxValue = False
        Me.txtMinCount.DefaultValue = 1.0!
        Me.txtMinCount.IntegerValue = True
        Me.txtMinCount.Location = New System.Drawing.Point(168, 24)
        Me.txtMinCount.MaxValue = 32767.0!
        Me.txtMinCount.MinValue = 0.0!
        Me.txtMinCount.Name = "txtMinCount"
        Me.txtMinCount.Size = New System.Drawing.Size(80, 21)
        Me.txtMinCount.TabIndex = 0
        Me.txtMinCount.Text = "1"
        Me.txtMinCount.Value = 1.0!
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(8, 56)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 21)
        Me.Label22.TabIndex = 47
        Me.Label22.Text = "Max Count:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(8, 24)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(152, 21)
        Me.Label21.TabIndex = 46
        Me.Label21.Text = "Min Count:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OrbitalEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "OrbitalEditor"
        Me.Size = New System.Drawing.Size(576, 153)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
