Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FractalViewportEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtImageSizeY As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtImageSizeX As MiveNex.Utilities.NumericTextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblAngle As System.Windows.Forms.Label
    Friend WithEvents lblCenter As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblMagnification As System.Windows.Forms.Label
    Friend WithEvents txtMagnification As System.Windows.Forms.TextBox
    Friend WithEvents txtCenter As MiveNex.FractalTools.ComplexExprTextBox
    Friend WithEvents lblAngleDetails As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkConstrainAspectRatio As System.Windows.Forms.CheckBox
    Friend WithEvents txtAngle As MiveNex.Utilities.NumericTextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtMagnification = New System.Windows.Forms.TextBox
        Me.lblMagnification = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtImageSizeY = New MiveNex.Utilities.NumericTextBox
        Me.txtImageSizeX = New MiveNex.Utilities.NumericTextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.lblAngle = New System.Windows.Forms.Label
        Me.lblCenter = New System.Windows.Forms.Label
        Me.txtCenter = New MiveNex.FractalTools.ComplexExprTextBox
        Me.txtAngle = New MiveNex.Utilities.NumericTextBox
        Me.lblAngleDetails = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkConstrainAspectRatio = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'txtMagnification
        '
        Me.txtMagnification.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMagnification.Location = New System.Drawing.Point(160, 32)
        Me.txtMagnification.Name = "txtMagnification"
        Me.txtMagnification.Size = New System.Drawing.Size(400, 21)
        Me.txtMagnification.TabIndex = 1
        '
        'lblMagnification
        '
        Me.lblMagnification.AutoEllipsis = True
        Me.lblMagnification.Location = New System.Drawing.Point(0, 32)
        Me.lblMagnification.Name = "lblMagnification"
        Me.lblMagnification.Size = New System.Drawing.Size(152, 21)
        Me.lblMagnification.TabIndex = 61
        Me.lblMagnification.Text = "Magnification:"
        Me.lblMagnification.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(0, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 54
        Me.Label2.Text = "Image Height:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtImageSizeY
        '
        Me.txtImageSizeY.DefaultValue = 600.0!
        Me.txtImageSizeY.IntegerValue = True
        Me.txtImageSizeY.Location = New System.Drawing.Point(160, 128)
        Me.txtImageSizeY.MaxValue = 8000.0!
        Me.txtImageSizeY.MinValue = 8.0!
        Me.txtImageSizeY.Name = "txtImageSizeY"
        Me.txtImageSizeY.Size = New System.Drawing.Size(80, 21)
        Me.txtImageSizeY.TabIndex = 4
        Me.txtImageSizeY.Text = "600"
        Me.txtImageSizeY.Value = 600.0!
        '
        'txtImageSizeX
        '
        Me.txtImageSizeX.DefaultValue = 800.0!
        Me.txtImageSizeX.IntegerValue = True
        Me.txtImageSizeX.Location = New System.Drawing.Point(160, 96)
        Me.txtImageSizeX.MaxValue = 8000.0!
        Me.txtImageSizeX.MinValue = 8.0!
        Me.txtImageSizeX.Name = "txtImageSizeX"
        Me.txtImageSizeX.Size = New System.Drawing.Size(80, 21)
        Me.txtImageSizeX.TabIndex = 3
        Me.txtImageSizeX.Text = "800"
        Me.txtImageSizeX.Value = 800.0!
        '
        'Label15
        '
        Me.Label15.AutoEllipsis = True
        Me.Label15.Location = New System.Drawing.Point(0, 96)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(152, 21)
        Me.Label15.TabIndex = 45
        Me.Label15.Text = "Image Width:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAngle
        '
        Me.lblAngle.AutoEllipsis = True
        Me.lblAngle.Location = New System.Drawing.Point(0, 64)
        Me.lblAngle.Name = "lblAngle"
        Me.lblAngle.Size = New System.Drawing.Size(152, 21)
        Me.lblAngle.TabIndex = 43
        Me.lblAngle.Text = "Angle:"
        Me.lblAngle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCenter
        '
        Me.lblCenter.AutoEllipsis = True
        Me.lblCenter.Location = New System.Drawing.Point(0, 0)
        Me.lblCenter.Name = "lblCenter"
        Me.lblCenter.Size = New System.Drawing.Size(152, 21)
        Me.lblCenter.TabIndex = 41
        Me.lblCenter.Text = "Center:"
        Me.lblCenter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCenter
        '
        Me.txtCenter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCenter.Location = New System.Drawing.Point(160, 0)
        Me.txtCenter.Name = "txtCenter"
        Me.txtCenter.Size = New System.Drawing.Size(400, 21)
        Me.txtCenter.TabIndex = 0
        Me.txtCenter.Value = Nothing
        '
        'txtAngle
        '
        Me.txtAngle.DefaultValue = 0.0!
        Me.txtAngle.Location = New System.Drawing.Point(160, 64)
        Me.txtAngle.MaxValue = 360.0!
        Me.txtAngle.MinValue = -360.0!
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.Size = New System.Drawing.Size(80, 21)
        Me.txtAngle.TabIndex = 2
        Me.txtAngle.Text = "0"
        Me.txtAngle.Value = 0.0!
        '
        'lblAngleDetails
        '
        Me.lblAngleDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAngleDetails.AutoEllipsis = True
        Me.lblAngleDetails.Location = New System.Drawing.Point(248, 64)
        Me.lblAngleDetails.Name = "lblAngleDetails"
        Me.lblAngleDetails.Size = New System.Drawing.Size(312, 21)
        Me.lblAngleDetails.TabIndex = 62
        Me.lblAngleDetails.Text = "Angle of rotation in degrees"
        Me.lblAngleDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(248, 96)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 21)
        Me.Label1.TabIndex = 63
        Me.Label1.Text = "in pixels"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(248, 128)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(312, 21)
        Me.Label3.TabIndex = 64
        Me.Label3.Text = "in pixels"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkConstrainAspectRatio
        '
        Me.chkConstrainAspectRatio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkConstrainAspectRatio.AutoEllipsis = True
        Me.chkConstrainAspectRatio.Location = New System.Drawing.Point(328, 96)
        Me.chkConstrainAspectRatio.Name = "chkConstrainAspectRatio"
        Me.chkConstrainAspectRatio.Size = New System.Drawing.Size(232, 21)
        Me.chkConstrainAspectRatio.TabIndex = 129
        Me.chkConstrainAspectRatio.Text = "Check to constrain aspect ratio"
        '
        'FractalViewportEditor
        '
        Me.Controls.Add(Me.chkConstrainAspectRatio)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblAngleDetails)
        Me.Controls.Add(Me.txtAngle)
        Me.Controls.Add(Me.txtCenter)
        Me.Controls.Add(Me.lblCenter)
        Me.Controls.Add(Me.txtImageSizeY)
        Me.Controls.Add(Me.lblAngle)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.txtImageSizeX)
        Me.Controls.Add(Me.txtMagnification)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblMagnification)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FractalViewportEditor"
        Me.Size = New System.Drawing.Size(560, 152)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
