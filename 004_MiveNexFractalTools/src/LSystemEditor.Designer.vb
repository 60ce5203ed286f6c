Namespace MiveNex.FractalTools
Partial Class LSystemEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.cboRotation = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.cboGradients = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtMargin = New MiveNex.Utilities.NumericTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.picGradient = New MiveNex.ImageTools.PictureBoxEx
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtLineWidth = New MiveNex.Utilities.NumericTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkHighQuality = New System.Windows.Forms.CheckBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtOrder = New MiveNex.Utilities.NumericTextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.gbMain.SuspendLayout()
        CType(Me.picGradient, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.cboRotation)
        Me.gbMain.Controls.Add(Me.Label8)
        Me.gbMain.Controls.Add(Me.cmdBrowse)
        Me.gbMain.Controls.Add(Me.cboGradients)
        Me.gbMain.Controls.Add(Me.Label6)
        Me.gbMain.Controls.Add(Me.txtMargin)
        Me.gbMain.Controls.Add(Me.Label7)
        Me.gbMain.Controls.Add(Me.txtPath)
        Me.gbMain.Controls.Add(Me.Label5)
        Me.gbMain.Controls.Add(Me.picGradient)
        Me.gbMain.Controls.Add(Me.Label4)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.txtLineWidth)
        Me.gbMain.Controls.Add(Me.Label3)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.chkHighQuality)
        Me.gbMain.Controls.Add(Me.Label16)
        Me.gbMain.Controls.Add(Me.txtOrder)
        Me.gbMain.Controls.Add(Me.Label17)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 280)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "L-System"
        '
        'cboRotation
        '
        Me.cboRotation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRotation.Location = New System.Drawing.Point(168, 152)
        Me.cboRotation.Name = "cboRotation"
        Me.cboRotation.Size = New System.Drawing.Size(272, 21)
        Me.cboRotation.TabIndex = 5
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(8, 152)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 21)
        Me.Label8.TabIndex = 114
        Me.Label8.Text = "Rotation:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'cboGradients
        '
        Me.cboGradients.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboGradients.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGradients.Location = New System.Drawing.Point(168, 216)
        Me.cboGradients.MaxDropDownItems = 24
        Me.cboGradients.Name = "cboGradients"
        Me.cboGradients.Size = New System.Drawing.Size(400, 21)
        Me.cboGradients.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(256, 120)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 21)
        Me.Label6.TabIndex = 112
        Me.Label6.Text = "Width of margin around fractal (> 0)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMargin
        '
        Me.txtMargin.DefaultValue = 0.1!
        Me.txtMargin.Location = New System.Drawing.Point(168, 120)
        Me.txtMargin.MaxValue = 0.5!
        Me.txtMargin.MinValue = 0.0!
        Me.txtMargin.Name = "txtMargin"
        Me.txtMargin.Size = New System.Drawing.Size(80, 21)
        Me.txtMargin.TabIndex = 4
        Me.txtMargin.Text = "0.1"
        Me.txtMargin.Value = 0.1!
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 110
        Me.Label7.Text = "Margin:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.Label5.TabIndex = 108
        Me.Label5.Text = "L-System File:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picGradient
        '
        Me.picGradient.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picGradient.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picGradient.Location = New System.Drawing.Point(168, 248)
        Me.picGradient.Name = "picGradient"
        Me.picGradient.Size = New System.Drawing.Size(400, 21)
        Me.picGradient.TabIndex = 107
        Me.picGradient.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(8, 216)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 21)
        Me.Label4.TabIndex = 105
        Me.Label4.Text = "Gradient:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(256, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(312, 21)
        Me.Label2.TabIndex = 104
        Me.Label2.Text = "Width of line used to draw L-System (> 0)"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLineWidth
        '
        Me.txtLineWidth.DefaultValue = 0.01!
        Me.txtLineWidth.Location = New System.Drawing.Point(168, 88)
        Me.txtLineWidth.MaxValue = 0.5!
        Me.txtLineWidth.MinValue = 0.0!
        Me.txtLineWidth.Name = "txtLineWidth"
        Me.txtLineWidth.Size = New System.Drawing.Size(80, 21)
        Me.txtLineWidth.TabIndex = 3
        Me.txtLineWidth.Text = "0.01"
        Me.txtLineWidth.Value = 0.01!
        '
        'Label3
        '
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(8, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 21)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "Line Width:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 184)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 101
        Me.Label1.Text = "High Quality:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkHighQuality
        '
        Me.chkHighQuality.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkHighQuality.AutoEllipsis = True
        Me.chkHighQuality.Location = New System.Drawing.Point(168, 184)
        Me.chkHighQuality.Name = "chkHighQuality"
        Me.chkHighQuality.Size = New System.Drawing.Size(400, 21)
        Me.chkHighQuality.TabIndex = 6
        Me.chkHighQuality.Text = "Turns on anti-aliasing to improve result"
        '
        'Label16
        '
        Me.Label16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoEllipsis = True
        Me.Label16.Location = New System.Drawing.Point(256, 56)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(312, 21)
        Me.Label16.TabIndex = 99
        Me.Label16.Text = "Recursion depth (>= 1)"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtOrder
        '
        Me.txtOrder.DefaultValue = 2.0!
        Me.txtOrder.IntegerValue = True
        Me.txtOrder.Location = New System.Drawing.Point(168, 56)
        Me.txtOrder.MinValue = 1.0!
        Me.txtOrder.Name = "txtOrder"
        Me.txtOrder.Size = New System.Drawing.Size(80, 21)
        Me.txtOrder.TabIndex = 2
        Me.txtOrder.Text = "2"
        Me.txtOrder.Value = 2.0!
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(8, 56)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(152, 21)
        Me.Label17.TabIndex = 97
        Me.Label17.Text = "Order:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LSystemEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LSystemEditor"
        Me.Size = New System.Drawing.Size(576, 287)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        CType(Me.picGradient, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtOrder As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkHighQuality As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLineWidth As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents picGradient As MiveNex.ImageTools.PictureBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtMargin As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboGradients As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cboRotation As System.Windows.Forms.ComboBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button

End Class
End Namespace
