Namespace MiveNex.FractalTools

Partial Public Class LSystemInstructionsEditor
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

    Friend WithEvents gbInstructions As System.Windows.Forms.GroupBox
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cboLSystems As System.Windows.Forms.ComboBox
    Friend WithEvents txtInstructions As MiveNex.Utilities.RichTextBoxEx
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbInstructions = New System.Windows.Forms.GroupBox
        Me.txtInstructions = New MiveNex.Utilities.RichTextBoxEx
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cboLSystems = New System.Windows.Forms.ComboBox
        Me.gbInstructions.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbInstructions
        '
        Me.gbInstructions.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbInstructions.Controls.Add(Me.txtInstructions)
        Me.gbInstructions.Location = New System.Drawing.Point(0, 64)
        Me.gbInstructions.Name = "gbInstructions"
        Me.gbInstructions.Size = New System.Drawing.Size(576, 147)
        Me.gbInstructions.TabIndex = 1
        Me.gbInstructions.TabStop = False
        Me.gbInstructions.Text = "Instructions"
        '
        'txtInstructions
        '
        Me.txtInstructions.AcceptsTab = True
        Me.txtInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtInstructions.Font = New System.Drawing.Font("Lucida Console", 9.0!)
        Me.txtInstructions.HideSelection = False
        Me.txtInstructions.Location = New System.Drawing.Point(8, 16)
        Me.txtInstructions.Name = "txtInstructions"
        Me.txtInstructions.Size = New System.Drawing.Size(560, 123)
        Me.txtInstructions.TabIndex = 0
        Me.txtInstructions.Text = ""
        Me.txtInstructions.WordWrap = False
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label10)
        Me.gbMain.Controls.Add(Me.cboLSystems)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 56)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "L-System Instructions"
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 94
        Me.Label10.Text = "L-System:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboLSystems
        '
        Me.cboLSystems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboLSystems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLSystems.Location = New System.Drawing.Point(168, 24)
        Me.cboLSystems.MaxDropDownItems = 24
        Me.cboLSystems.Name = "cboLSystems"
        Me.cboLSystems.Size = New System.Drawing.Size(400, 21)
        Me.cboLSystems.TabIndex = 0
        '
        'LSystemInstructionsEditor
        '
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.gbInstructions)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "LSystemInstructionsEditor"
        Me.Size = New System.Drawing.Size(576, 219)
        Me.gbInstructions.ResumeLayout(False)
        Me.gbMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
