Namespace MiveNex.FractalTools
Partial Class ShapeTransformationEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblType = New System.Windows.Forms.Label
        Me.cboType = New System.Windows.Forms.ComboBox
        Me.lblArgs = New System.Windows.Forms.Label
        Me.txtArgR = New MiveNex.Utilities.NumericTextBox
        Me.txtArgS = New MiveNex.Utilities.NumericTextBox
        Me.txtArgN = New MiveNex.Utilities.NumericTextBox
        Me.lblArgsDetails = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblType
        '
        Me.lblType.AutoEllipsis = True
        Me.lblType.Location = New System.Drawing.Point(0, 0)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(136, 21)
        Me.lblType.TabIndex = 4
        Me.lblType.Text = "Shape:"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(144, 0)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(272, 21)
        Me.cboType.TabIndex = 0
        '
        'lblArgs
        '
        Me.lblArgs.AutoEllipsis = True
        Me.lblArgs.Location = New System.Drawing.Point(0, 32)
        Me.lblArgs.Name = "lblArgs"
        Me.lblArgs.Size = New System.Drawing.Size(136, 21)
        Me.lblArgs.TabIndex = 5
        Me.lblArgs.Text = "Arguments:"
        Me.lblArgs.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtArgR
        '
        Me.txtArgR.DefaultValue = 1.0!
        Me.txtArgR.Location = New System.Drawing.Point(144, 32)
        Me.txtArgR.Name = "txtArgR"
        Me.txtArgR.Size = New System.Drawing.Size(80, 21)
        Me.txtArgR.TabIndex = 1
        Me.txtArgR.Text = "1"
        Me.txtArgR.Value = 1.0!
        '
        'txtArgS
        '
        Me.txtArgS.DefaultValue = 1.0!
        Me.txtArgS.Location = New System.Drawing.Point(232, 32)
        Me.txtArgS.Name = "txtArgS"
        Me.txtArgS.Size = New System.Drawing.Size(80, 21)
        Me.txtArgS.TabIndex = 2
        Me.txtArgS.Text = "1"
        Me.txtArgS.Value = 1.0!
        '
        'txtArgN
        '
        Me.txtArgN.DefaultValue = 1.0!
        Me.txtArgN.Location = New System.Drawing.Point(320, 32)
        Me.txtArgN.Name = "txtArgN"
        Me.txtArgN.Size = New System.Drawing.Size(80, 21)
        Me.txtArgN.TabIndex = 3
        Me.txtArgN.Text = "1"
        Me.txtArgN.Value = 1.0!
        '
        'lblArgsDetails
        '
        Me.lblArgsDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblArgsDetails.AutoEllipsis = True
        Me.lblArgsDetails.Location = New System.Drawing.Point(408, 32)
        Me.lblArgsDetails.Name = "lblArgsDetails"
        Me.lblArgsDetails.Size = New System.Drawing.Size(136, 21)
        Me.lblArgsDetails.TabIndex = 6
        Me.lblArgsDetails.Text = "R / S / N"
        Me.lblArgsDetails.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ShapeTransformationEditor
        '
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.cboType)
        Me.Controls.Add(Me.lblArgs)
        Me.Controls.Add(Me.txtArgR)
        Me.Controls.Add(Me.txtArgS)
        Me.Controls.Add(Me.txtArgN)
        Me.Controls.Add(Me.lblArgsDetails)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ShapeTransformationEditor"
        Me.Size = New System.Drawing.Size(544, 64)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents lblArgs As System.Windows.Forms.Label
    Friend WithEvents txtArgR As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtArgS As MiveNex.Utilities.NumericTextBox
    Friend WithEvents txtArgN As MiveNex.Utilities.NumericTextBox
    Friend WithEvents lblArgsDetails As System.Windows.Forms.Label

End Class
End Namespace
