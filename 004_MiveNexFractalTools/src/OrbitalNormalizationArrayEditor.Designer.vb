Namespace MiveNex.FractalTools

    Partial Class OrbitalNormalizationArrayEditor
        Inherits System.Windows.Forms.UserControl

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

        Friend WithEvents normalizationEditor As OrbitalSampleNormalizationEditor
        Friend WithEvents gbMain As System.Windows.Forms.GroupBox
        Friend WithEvents Label10 As System.Windows.Forms.Label
        Friend WithEvents cboNormalizer As System.Windows.Forms.ComboBox
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.normalizationEditor = New OrbitalSampleNormalizationEditor
            Me.gbMain = New System.Windows.Forms.GroupBox
            Me.Label10 = New System.Windows.Forms.Label
            Me.cboNormalizer = New System.Windows.Forms.ComboBox
            Me.gbMain.SuspendLayout()
            Me.SuspendLayout()
            '
            'normalizationEditor
            '
            Me.normalizationEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.normalizationEditor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.normalizationEditor.Location = New System.Drawing.Point(0, 64)
            Me.normalizationEditor.Name = "normalizationEditor"
            Me.normalizationEditor.Size = New System.Drawing.Size(576, 424)
            Me.normalizationEditor.TabIndex = 1
            '
            'gbMain
            '
            Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbMain.Controls.Add(Me.Label10)
            Me.gbMain.Controls.Add(Me.cboNormalizer)
            Me.gbMain.Location = New System.Drawing.Point(0, 0)
            Me.gbMain.Name = "gbMain"
            Me.gbMain.Size = New System.Drawing.Size(576, 56)
            Me.gbMain.TabIndex = 0
            Me.gbMain.TabStop = False
            Me.gbMain.Text = "Normalization"
            '
            'Label10
            '
            Me.Label10.AutoEllipsis = True
            Me.Label10.Location = New System.Drawing.Point(8, 24)
            Me.Label10.Name = "Label10"
            Me.Label10.Size = New System.Drawing.Size(152, 21)
            Me.Label10.TabIndex = 96
            Me.Label10.Text = "Sample Value:"
            Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'cboNormalizer
            '
            Me.cboNormalizer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboNormalizer.Location = New System.Drawing.Point(168, 24)
            Me.cboNormalizer.MaxDropDownItems = 24
            Me.cboNormalizer.Name = "cboNormalizer"
            Me.cboNormalizer.Size = New System.Drawing.Size(272, 21)
            Me.cboNormalizer.TabIndex = 0
            '
            'OrbitalNormalizationArrayEditor
            '
            Me.Controls.Add(Me.gbMain)
            Me.Controls.Add(Me.normalizationEditor)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Name = "OrbitalNormalizationArrayEditor"
            Me.Size = New System.Drawing.Size(576, 497)
            Me.gbMain.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
