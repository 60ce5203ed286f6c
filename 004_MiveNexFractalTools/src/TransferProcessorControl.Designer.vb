Namespace MiveNex.FractalTools
Partial Class TransferProcessorControl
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.sdrPower = New MiveNex.Utilities.TrackBarEx
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.cboTransferFunction = New System.Windows.Forms.ComboBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.lblPower = New System.Windows.Forms.Label
        Me.pic = New System.Windows.Forms.PictureBox
        CType(Me.sdrPower, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sdrPower
        '
        Me.sdrPower.AutoSize = False
        Me.sdrPower.LargeChange = 4
        Me.sdrPower.Location = New System.Drawing.Point(160, 32)
        Me.sdrPower.Maximum = 100
        Me.sdrPower.Name = "sdrPower"
        Me.sdrPower.Size = New System.Drawing.Size(400, 21)
        Me.sdrPower.TabIndex = 1
        Me.sdrPower.TickFrequency = 4
        '
        'Label15
        '
        Me.Label15.AutoEllipsis = True
        Me.Label15.Location = New System.Drawing.Point(208, 272)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(40, 24)
        Me.Label15.TabIndex = 114
        Me.Label15.Text = "0"
        '
        'Label17
        '
        Me.Label17.AutoEllipsis = True
        Me.Label17.Location = New System.Drawing.Point(360, 272)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(40, 24)
        Me.Label17.TabIndex = 113
        Me.Label17.Text = "1"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label18
        '
        Me.Label18.AutoEllipsis = True
        Me.Label18.Location = New System.Drawing.Point(160, 240)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(40, 24)
        Me.Label18.TabIndex = 112
        Me.Label18.Text = "0"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'Label19
        '
        Me.Label19.AutoEllipsis = True
        Me.Label19.Location = New System.Drawing.Point(160, 72)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(40, 24)
        Me.Label19.TabIndex = 111
        Me.Label19.Text = "1"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label20
        '
        Me.Label20.AutoEllipsis = True
        Me.Label20.Location = New System.Drawing.Point(256, 272)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(96, 24)
        Me.Label20.TabIndex = 110
        Me.Label20.Text = "x"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label21
        '
        Me.Label21.AutoEllipsis = True
        Me.Label21.Location = New System.Drawing.Point(160, 104)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(40, 128)
        Me.Label21.TabIndex = 109
        Me.Label21.Text = "f(x)"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboTransferFunction
        '
        Me.cboTransferFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTransferFunction.Location = New System.Drawing.Point(160, 0)
        Me.cboTransferFunction.Name = "cboTransferFunction"
        Me.cboTransferFunction.Size = New System.Drawing.Size(272, 21)
        Me.cboTransferFunction.TabIndex = 0
        '
        'Label22
        '
        Me.Label22.AutoEllipsis = True
        Me.Label22.Location = New System.Drawing.Point(0, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(152, 21)
        Me.Label22.TabIndex = 107
        Me.Label22.Text = "Transfer Function:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPower
        '
        Me.lblPower.AutoEllipsis = True
        Me.lblPower.Location = New System.Drawing.Point(0, 32)
        Me.lblPower.Name = "lblPower"
        Me.lblPower.Size = New System.Drawing.Size(152, 21)
        Me.lblPower.TabIndex = 104
        Me.lblPower.Text = "Power:"
        Me.lblPower.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pic
        '
        Me.pic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic.Location = New System.Drawing.Point(208, 72)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(196, 196)
        Me.pic.TabIndex = 103
        Me.pic.TabStop = False
        '
        'TransferProcessorControl
        '
        Me.Controls.Add(Me.sdrPower)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.cboTransferFunction)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.pic)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.lblPower)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label21)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "TransferProcessorControl"
        Me.Size = New System.Drawing.Size(560, 304)
        CType(Me.sdrPower, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents sdrPower As MiveNex.Utilities.TrackBarEx
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents cboTransferFunction As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblPower As System.Windows.Forms.Label
    Friend WithEvents pic As System.Windows.Forms.PictureBox
End Class
End Namespace
