Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LSystemOrbitTrapEditor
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

    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.Label26 = New System.Windows.Forms.Label
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtOrder = New MiveNex.Utilities.NumericTextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.chkAlternateAngle = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtCenter = New MiveNex.FractalTools.ComplexExprTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtRadius = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtAngle = New MiveNex.Utilities.NumericTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtLineWidth = New MiveNex.Utilities.NumericTextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkReflect = New System.Windows.Forms.CheckBox
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.chkReflect)
        Me.gbMain.Controls.Add(Me.Label8)
        Me.gbMain.Controls.Add(Me.cmdBrowse)
        Me.gbMain.Controls.Add(Me.Label26)
        Me.gbMain.Controls.Add(Me.txtPath)
        Me.gbMain.Controls.Add(Me.Label5)
        Me.gbMain.Controls.Add(Me.Label16)
        Me.gbMain.Controls.Add(Me.txtOrder)
        Me.gbMain.Controls.Add(Me.Label17)
        Me.gbMain.Controls.Add(Me.chkAlternateAngle)
        Me.gbMain.Controls.Add(Me.Label10)
        Me.gbMain.Controls.Add(Me.txtCenter)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.txtRadius)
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
        Me.gbMain.Text = "L-System Orbit Trap"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowse.Location = New System.Drawing.Point(528, 22)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(40, 24)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.TextAlign = System.Drawing.ContentAlignment.TopCenter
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
        Me.Label26.TabIndex = 192
        Me.Label26.Text = "Trap Options"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPath
        '
        Me.txtPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPath.Location = New System.Drawing.Point(168, 24)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(360, 21)
        Me.txtPath.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 190
        Me.Label5.Text = "L-System File:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoEllipsis = True
        Me.Label16.Location = New System.Drawing.Point(256, 184)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(312, 21)
        Me.Label16.TabIndex = 189
        Me.Label16.Text = "Recursion depth (>= 1)"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOrder
        '
        Me.txtOrder.DefaultValue = 2!
        Me.txtOrder.IntegerValue = True
        Me.txtOrder.Location = New System.Drawing.Point(168, 184)
        Me.txtOrder.MinValue = 1!
        Me.txtOrder.Name = "txtOrder"
        Me.txtOrder.Size = New System.Drawing.Size(80, 21)
        Me.txtOrder.TabIndex = 5
        Me.txtOrder.Text = "2"
        Me.txtOrder.Value = 2!
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(8, 184)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 21)
        Me.Label17.TabIndex = 187
        Me.Label17.Text = "Order:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 248)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 186
        Me.Label10.Text = "Alternate Angle:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCenter
        '
        Me.txtCenter.Location = New System.Drawing.Point(168, 56)
        Me.txtCenter.Name = "txtCenter"
        Me.txtCenter.Size = New System.Drawing.Size(224, 21)
        Me.txtCenter.TabIndex = 2
        Me.txtCenter.Value = Nothing
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(400, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(168, 21)
        Me.Label2.TabIndex = 120
        Me.Label2.Text = "Trap center"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(256, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 21)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "Radius of bounding box before rotation"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRadius
        '
        Me.txtRadius.AllowMinValue = False
        Me.txtRadius.DefaultValue = 1!
        Me.txtRadius.Location = New System.Drawing.Point(168, 88)
        Me.txtRadius.MinValue = 0!
        Me.txtRadius.Name = "txtRadius"
        Me.txtRadius.Size = New System.Drawing.Size(80, 21)
        Me.txtRadius.TabIndex = 3
        Me.txtRadius.Text = "1"
        Me.txtRadius.Value = 1!
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Raidus:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label11.AutoEllipsis = True
        Me.Label11.Location = New System.Drawing.Point(256, 120)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(312, 21)
        Me.Label11.TabIndex = 46
        Me.Label11.Text = "Angle of rotation"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAngle
        '
        Me.txtAngle.DefaultValue = 0!
        Me.txtAngle.Location = New System.Drawing.Point(168, 120)
        Me.txtAngle.MaxValue = 360!
        Me.txtAngle.MinValue = -360!
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.Size = New System.Drawing.Size(80, 21)
        Me.txtAngle.TabIndex = 4
        Me.txtAngle.Text = "0"
        Me.txtAngle.Value = 0!
        '
        'Label12
        '
        Me.Label12.AutoEllipsis = True
        Me.Label12.Location = New System.Drawing.Point(8, 120)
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
        Me.txtLineWidth.DefaultValue = 0.1!
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 280)
        Me.txtLineWidth.MinValue = 0!
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 7
        Me.txtLineWidth.Text = "0.1"
        Me.txtLineWidth.Value = 0.1!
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
        Me.Label9.Location = New System.Drawing.Point(8, 56)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 25
        Me.Label9.Text = "Center:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(8, 152)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 21)
        Me.Label8.TabIndex = 194
        Me.Label8.Text = "Reflect:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkReflect
        '
        Me.chkReflect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkReflect.AutoEllipsis = True
        Me.chkReflect.Location = New System.Drawing.Point(168, 152)
        Me.chkReflect.Name = "chkReflect"
        Me.chkReflect.Size = New System.Drawing.Size(400, 21)
        Me.chkReflect.TabIndex = 195
        Me.chkReflect.Text = "Reflect in Y about trap center"
        '
        'LSystemOrbitTrapEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LSystemOrbitTrapEditor"
        Me.Size = New System.Drawing.Size(576, 318)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents chkAlternateAngle As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtCenter As MiveNex.FractalTools.ComplexExprTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRadius As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtOrder As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkReflect As System.Windows.Forms.CheckBox
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox
End Class
End Namespace
