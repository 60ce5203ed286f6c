Namespace MiveNex.FractalTools
Partial Class ShapeTransformationSetEditor
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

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

    Friend WithEvents shape1 As MiveNex.FractalTools.ShapeTransformationEditor
    Friend WithEvents shape2 As MiveNex.FractalTools.ShapeTransformationEditor
    Friend WithEvents gbShape1 As System.Windows.Forms.GroupBox
    Friend WithEvents gbShape2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboDirective As System.Windows.Forms.ComboBox
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbShape1 = New System.Windows.Forms.GroupBox
        Me.shape1 = New MiveNex.FractalTools.ShapeTransformationEditor
        Me.gbShape2 = New System.Windows.Forms.GroupBox
        Me.shape2 = New MiveNex.FractalTools.ShapeTransformationEditor
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboDirective = New System.Windows.Forms.ComboBox
        Me.gbShape1.SuspendLayout()
        Me.gbShape2.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbShape1
        '
        Me.gbShape1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbShape1.Controls.Add(Me.shape1)
        Me.gbShape1.Location = New System.Drawing.Point(0, 64)
        Me.gbShape1.Name = "gbShape1"
        Me.gbShape1.Size = New System.Drawing.Size(576, 96)
        Me.gbShape1.TabIndex = 1
        Me.gbShape1.TabStop = False
        Me.gbShape1.Text = "Shape 1"
        '
        'shape1
        '
        Me.shape1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.shape1.Location = New System.Drawing.Point(24, 24)
        Me.shape1.Name = "shape1"
        Me.shape1.Size = New System.Drawing.Size(544, 64)
        Me.shape1.TabIndex = 0
        '
        'gbShape2
        '
        Me.gbShape2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbShape2.Controls.Add(Me.shape2)
        Me.gbShape2.Location = New System.Drawing.Point(0, 168)
        Me.gbShape2.Name = "gbShape2"
        Me.gbShape2.Size = New System.Drawing.Size(576, 96)
        Me.gbShape2.TabIndex = 2
        Me.gbShape2.TabStop = False
        Me.gbShape2.Text = "Shape 2"
        '
        'shape2
        '
        Me.shape2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.shape2.Location = New System.Drawing.Point(24, 24)
        Me.shape2.Name = "shape2"
        Me.shape2.Size = New System.Drawing.Size(544, 64)
        Me.shape2.TabIndex = 0
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.cboDirective)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 56)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Shape Transformation"
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboDirective
        '
        Me.cboDirective.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirective.Location = New System.Drawing.Point(168, 24)
        Me.cboDirective.Name = "cboDirective"
        Me.cboDirective.Size = New System.Drawing.Size(272, 21)
        Me.cboDirective.TabIndex = 0
        '
        'ShapeTransformationSetEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.gbShape2)
        Me.Controls.Add(Me.gbShape1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ShapeTransformationSetEditor"
        Me.Size = New System.Drawing.Size(576, 274)
        Me.gbShape1.ResumeLayout(False)
        Me.gbShape2.ResumeLayout(False)
        Me.gbMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
