Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Class RectangleOrbitTrapEditor
	Inherits System.Windows.Forms.UserControl

    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtSizeX As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtSizeY As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtCenter As ComplexExprTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboCornerStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.cboCornerStyle = New System.Windows.Forms.ComboBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtCenter = New MiveNex.FractalTools.ComplexExprTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtAngle = New MiveNex.Utilities.NumericTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtSizeY = New MiveNex.Utilities.NumericTextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtLineWidth = New MiveNex.Utilities.NumericTextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtSizeX = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.cboCornerStyle)
        Me.gbMain.Controls.Add(Me.Label13)
        Me.gbMain.Controls.Add(Me.txtCenter)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.Label11)
        Me.gbMain.Controls.Add(Me.txtAngle)
        Me.gbMain.Controls.Add(Me.Label12)
        Me.gbMain.Controls.Add(Me.txtSizeY)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.txtLineWidth)
        Me.gbMain.Controls.Add(Me.Label6)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.txtSizeX)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.Label9)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 184)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Rectangle Orbit Trap"
        '
        'cboCornerStyle
        '
        Me.cboCornerStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCornerStyle.Location = New System.Drawing.Point(168, 120)
        Me.cboCornerStyle.Name = "cboCornerStyle"
        Me.cboCornerStyle.Size = New System.Drawing.Size(272, 21)
        Me.cboCornerStyle.TabIndex = 4
        '
        'Label13
        '
        Me.Label13.AutoEllipsis = True
        Me.Label13.Location = New System.Drawing.Point(8, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 21)
        Me.Label13.TabIndex = 165
        Me.Label13.Text = "Corner Style:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.txtAngle.TabIndex = 3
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
        'txtSizeY
        '
        Me.txtSizeY.AllowMinValue = False
        Me.txtSizeY.DefaultValue = 1.0!
        Me.txtSizeY.Location = New System.Drawing.Point(256, 56)
        Me.txtSizeY.MinValue = 0.0!
        Me.txtSizeY.Name = "txtSizeY"
        Me.txtSizeY.Size = New System.Drawing.Size(80, 21)
        Me.txtSizeY.TabIndex = 2
        Me.txtSizeY.Text = "1"
        Me.txtSizeY.Value = 1.0!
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
        Me.txtLineWidth.DefaultValue = 0.1!
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 152)
        Me.txtLineWidth.MinValue = 0.0!
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 5
        Me.txtLineWidth.Text = "0.1"
        Me.txtLineWidth.Value = 0.1!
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
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(344, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(224, 21)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Trap width and height (> 0)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSizeX
        '
        Me.txtSizeX.AllowMinValue = False
        Me.txtSizeX.DefaultValue = 1.0!
        Me.txtSizeX.Location = New System.Drawing.Point(168, 56)
        Me.txtSizeX.MinValue = 0.0!
        Me.txtSizeX.Name = "txtSizeX"
        Me.txtSizeX.Size = New System.Drawing.Size(80, 21)
        Me.txtSizeX.TabIndex = 1
        Me.txtSizeX.Text = "1"
        Me.txtSizeX.Value = 1.0!
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Size:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'RectangleOrbitTrapEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "RectangleOrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 194)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
