Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MagnitudeExpressionEditor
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
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents txtInstructions As Utilities.RichTextBoxEx
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        gbMain = New System.Windows.Forms.GroupBox
        txtInstructions = New MiveNex.Utilities.RichTextBoxEx
        gbMain.SuspendLayout()
        SuspendLayout()
        '
        'gbMain
        '
        gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        gbMain.Controls.Add(txtInstructions)
        gbMain.Location = New System.Drawing.Point(0, 0)
        gbMain.Name = "gbMain"
        gbMain.Size = New System.Drawing.Size(576, 136)
        gbMain.TabIndex = 0
        gbMain.TabStop = False
        gbMain.Text = "Magnitude Expression"
        '
        'txtInstructions
        '
        txtInstructions.AcceptsTab = True
        txtInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        txtInstructions.Font = New System.Drawing.Font("Lucida Console", 9.0!)
        txtInstructions.HideSelection = False
        txtInstructions.Location = New System.Drawing.Point(8, 16)
        txtInstructions.Name = "txtInstructions"
        txtInstructions.Size = New System.Drawing.Size(560, 112)
        txtInstructions.TabIndex = 0
        txtInstructions.Text = ""
        txtInstructions.WordWrap = False
        '
        'MagnitudeExpressionEditor
        '
        Controls.Add(gbMain)
        Name = "MagnitudeExpressionEditor"
        Size = New System.Drawing.Size(576, 142)
        gbMain.ResumeLayout(False)
        ResumeLayout(False)

    End Sub
End Class
End Namespace
