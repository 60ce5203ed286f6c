Namespace MiveNex.FractalTools
Partial Class GearOrbitTrapEditor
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
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.chkAlternateAngle = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtTeeth = New MiveNex.Utilities.NumericTextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.lblDescriptionC = New System.Windows.Forms.Label()
        Me.txtTeethSize = New MiveNex.Utilities.NumericTextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtCenter = New ComplexExprTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtPoints = New MiveNex.Utilities.NumericTextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtScale = New MiveNex.Utilities.NumericTextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtAngle = New MiveNex.Utilities.NumericTextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtLineWidth = New MiveNex.Utilities.NumericTextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label26)
        Me.gbMain.Controls.Add(Me.chkAlternateAngle)
        Me.gbMain.Controls.Add(Me.Label5)
        Me.gbMain.Controls.Add(Me.Label21)
        Me.gbMain.Controls.Add(Me.txtTeeth)
        Me.gbMain.Controls.Add(Me.Label22)
        Me.gbMain.Controls.Add(Me.lblDescriptionC)
        Me.gbMain.Controls.Add(Me.txtTeethSize)
        Me.gbMain.Controls.Add(Me.Label10)
        Me.gbMain.Controls.Add(Me.txtCenter)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.Label13)
        Me.gbMain.Controls.Add(Me.txtPoints)
        Me.gbMain.Controls.Add(Me.Label18)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.txtScale)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.Label11)
        Me.gbMain.Controls.Add(Me.txtAngle)
        Me.gbMain.Controls.Add(Me.Label12)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.txtLineWidth)
        Me.gbMain.Controls.Add(Me.Label6)
        Me.gbMain.Controls.Add(Me.Label9)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 312)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Gear Orbit Trap"
        '
        'Label26
        '
        Me.Label26.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label26.AutoEllipsis = True
        Me.Label26.BackColor = System.Drawing.Color.Cornsilk
        Me.Label26.Location = New System.Drawing.Point(168, 216)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(400, 21)
        Me.Label26.TabIndex = 188
        Me.Label26.Text = "Trap Options"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAlternateAngle
        '
        Me.chkAlternateAngle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAlternateAngle.AutoEllipsis = True
        Me.chkAlternateAngle.Location = New System.Drawing.Point(168, 248)
        Me.chkAlternateAngle.Name = "chkAlternateAngle"
        Me.chkAlternateAngle.Size = New System.Drawing.Size(400, 21)
        Me.chkAlternateAngle.TabIndex = 6
        Me.chkAlternateAngle.Text = "Use alternate angle calculation"
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 248)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 186
        Me.Label5.Text = "Alternate Angle:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(256, 152)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(312, 21)
        Me.Label21.TabIndex = 173
        Me.Label21.Text = "Number of teeth (>= 2)"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTeeth
        '
        Me.txtTeeth.DefaultValue = 6.0!
        Me.txtTeeth.IntegerValue = True
        Me.txtTeeth.Location = New System.Drawing.Point(168, 152)
        Me.txtTeeth.MaxValue = 255.0!
        Me.txtTeeth.MinValue = 2.0!
        Me.txtTeeth.Name = "txtTeeth"
        Me.txtTeeth.Size = New System.Drawing.Size(80, 21)
        Me.txtTeeth.TabIndex = 4
        Me.txtTeeth.Text = "6"
        Me.txtTeeth.Value = 6.0!
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(8, 152)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 21)
        Me.Label22.TabIndex = 171
        Me.Label22.Text = "Teeth:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDescriptionC
        '
        Me.lblDescriptionC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescriptionC.AutoEllipsis = True
        Me.lblDescriptionC.Location = New System.Drawing.Point(256, 184)
        Me.lblDescriptionC.Name = "lblDescriptionC"
        Me.lblDescriptionC.Size = New System.Drawing.Size(312, 21)
        Me.lblDescriptionC.TabIndex = 167
        Me.lblDescriptionC.Text = "Size of gear teeth (0-1)"
        Me.lblDescriptionC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTeethSize
        '
        Me.txtTeethSize.AllowMinValue = False
        Me.txtTeethSize.DefaultValue = 0.5!
        Me.txtTeethSize.Location = New System.Drawing.Point(168, 184)
        Me.txtTeethSize.MaxValue = 1.0!
        Me.txtTeethSize.MinValue = 0.0!
        Me.txtTeethSize.Name = "txtTeethSize"
        Me.txtTeethSize.Size = New System.Drawing.Size(80, 21)
        Me.txtTeethSize.TabIndex = 5
        Me.txtTeethSize.Text = "0.5"
        Me.txtTeethSize.Value = 0.5!
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 184)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 165
        Me.Label10.Text = "Teeth Size:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCenter
        '
        Me.txtCenter.Location = New System.Drawing.Point(168, 24)
        Me.txtCenter.Name = "txtCenter"
        Me.txtCenter.Size = New System.Drawing.Size(224, 21)
        Me.txtCenter.TabIndex = 0
        Me.txtCenter.Value = Nothing
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(400, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(168, 21)
        Me.Label2.TabIndex = 120
        Me.Label2.Text = "Trap center"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(256, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(312, 21)
        Me.Label13.TabIndex = 60
        Me.Label13.Text = "Number of points used to form curve (4 - 4000)"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPoints
        '
        Me.txtPoints.DefaultValue = 200.0!
        Me.txtPoints.IntegerValue = True
        Me.txtPoints.Location = New System.Drawing.Point(168, 120)
        Me.txtPoints.MaxValue = 4000.0!
        Me.txtPoints.MinValue = 4.0!
        Me.txtPoints.Name = "txtPoints"
        Me.txtPoints.Size = New System.Drawing.Size(80, 21)
        Me.txtPoints.TabIndex = 3
        Me.txtPoints.Text = "200"
        Me.txtPoints.Value = 200.0!
        '
        'Label18
        '
        Me.Label18.AutoEllipsis = True
        Me.Label18.Location = New System.Drawing.Point(8, 120)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(152, 21)
        Me.Label18.TabIndex = 58
        Me.Label18.Text = "Point Count:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 21)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "Trap scale factor (> 0)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtScale
        '
        Me.txtScale.AllowMinValue = False
        Me.txtScale.DefaultValue = 1.0!
        Me.txtScale.Location = New System.Drawing.Point(168, 56)
        Me.txtScale.MinValue = 0.0!
        Me.txtScale.Name = "txtScale"
        Me.txtScale.Size = New System.Drawing.Size(80, 21)
        Me.txtScale.TabIndex = 1
        Me.txtScale.Text = "1"
        Me.txtScale.Value = 1.0!
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Scale:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.txtAngle.DefaultValue = 0.0!
        Me.txtAngle.Location = New System.Drawing.Point(168, 88)
        Me.txtAngle.MaxValue = 360.0!
        Me.txtAngle.MinValue = -360.0!
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.Size = New System.Drawing.Size(80, 21)
        Me.txtAngle.TabIndex = 2
        Me.txtAngle.Text = "0"
        Me.txtAngle.Value = 0.0!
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
        Me.Label4.Location = New System.Drawing.Point(256, 280)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(312, 21)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "Extent of trap on either side of curve (> 0)"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLineWidth
        '
        Me.txtLineWidth.AllowMinValue = False
        Me.txtLineWidth.DefaultValue = 0.025!
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 280)
        Me.txtLineWidth.MinValue = 0.0!
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 7
        Me.txtLineWidth.Text = "0.025"
        Me.txtLineWidth.Value = 0.025!
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 280)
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
        'GearOrbitTrapEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "GearOrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 321)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtTeeth As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblDescriptionC As System.Windows.Forms.Label
    Friend WithEvents txtTeethSize As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtCenter As ComplexExprTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtPoints As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtScale As MiveNex.Utilities.NumericTextBox
    Friend WithEvents chkAlternateAngle As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox

End Class
End Namespace
