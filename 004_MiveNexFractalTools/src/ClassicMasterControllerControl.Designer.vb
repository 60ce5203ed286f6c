Namespace MiveNex.FractalTools
Partial Class ClassicMasterControllerControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        DisposeFonts()
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gbInstructions As System.Windows.Forms.GroupBox
    Friend WithEvents txtInstructions As MiveNex.Utilities.RichTextBoxEx
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkTransformationArrayActive As System.Windows.Forms.CheckBox
    Friend WithEvents chkForceExecution As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbInstructions = New System.Windows.Forms.GroupBox
        Me.txtInstructions = New MiveNex.Utilities.RichTextBoxEx
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkTransformationArrayActive = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkForceExecution = New System.Windows.Forms.CheckBox
        Me.gbInstructions.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbInstructions
        '
        Me.gbInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInstructions.Controls.Add(Me.txtInstructions)
        Me.gbInstructions.Location = New System.Drawing.Point(0, 96)
        Me.gbInstructions.Name = "gbInstructions"
        Me.gbInstructions.Size = New System.Drawing.Size(576, 179)
        Me.gbInstructions.TabIndex = 1
        Me.gbInstructions.TabStop = False
        Me.gbInstructions.Text = "Instructions"
        '
        'txtInstructions
        '
        Me.txtInstructions.AcceptsTab = True
        Me.txtInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInstructions.Font = New System.Drawing.Font("Lucida Console", 9.0!)
        Me.txtInstructions.HideSelection = False
        Me.txtInstructions.Location = New System.Drawing.Point(8, 16)
        Me.txtInstructions.Name = "txtInstructions"
        Me.txtInstructions.Size = New System.Drawing.Size(560, 155)
        Me.txtInstructions.TabIndex = 0
        Me.txtInstructions.Text = ""
        Me.txtInstructions.WordWrap = False
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.chkTransformationArrayActive)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.chkForceExecution)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 88)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Properties"
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 125
        Me.Label1.Text = "Add Trans Array:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkTransformationArrayActive
        '
        Me.chkTransformationArrayActive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTransformationArrayActive.AutoEllipsis = True
        Me.chkTransformationArrayActive.Location = New System.Drawing.Point(168, 24)
        Me.chkTransformationArrayActive.Name = "chkTransformationArrayActive"
        Me.chkTransformationArrayActive.Size = New System.Drawing.Size(400, 21)
        Me.chkTransformationArrayActive.TabIndex = 124
        Me.chkTransformationArrayActive.Text = "Check to access Transformations in this program"
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 121
        Me.Label2.Text = "Force Execution:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkForceExecution
        '
        Me.chkForceExecution.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkForceExecution.AutoEllipsis = True
        Me.chkForceExecution.Location = New System.Drawing.Point(168, 56)
        Me.chkForceExecution.Name = "chkForceExecution"
        Me.chkForceExecution.Size = New System.Drawing.Size(400, 21)
        Me.chkForceExecution.TabIndex = 0
        Me.chkForceExecution.Text = "Check to force these instructions to execute"
        '
        'ClassicMasterControllerControl
        '
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.gbInstructions)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ClassicMasterControllerControl"
        Me.Size = New System.Drawing.Size(576, 275)
        Me.gbInstructions.ResumeLayout(False)
        Me.gbMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
