Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OrbitTrapInstructionsEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        HandleDispose()
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ot As OrbitTrapInstructionsControl
    Friend WithEvents cboOrbitTrap As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdSynchronize As System.Windows.Forms.Button
    Friend WithEvents lblInSync As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdSynchronize = New System.Windows.Forms.Button
        Me.lblInSync = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.cboOrbitTrap = New System.Windows.Forms.ComboBox
        Me.ot = New OrbitTrapInstructionsControl
        Me.gbMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.Label2)
        Me.gbMain.Controls.Add(Me.cmdSynchronize)
        Me.gbMain.Controls.Add(Me.lblInSync)
        Me.gbMain.Controls.Add(Me.Label1)
        Me.gbMain.Controls.Add(Me.Label10)
        Me.gbMain.Controls.Add(Me.cboOrbitTrap)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 96)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Orbit Trap"
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(352, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(216, 21)
        Me.Label2.TabIndex = 98
        Me.Label2.Text = "Reset from saved instructions"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSynchronize
        '
        Me.cmdSynchronize.Location = New System.Drawing.Point(216, 56)
        Me.cmdSynchronize.Name = "cmdSynchronize"
        Me.cmdSynchronize.Size = New System.Drawing.Size(128, 24)
        Me.cmdSynchronize.TabIndex = 1
        Me.cmdSynchronize.Text = "Synchronize"
        '
        'lblInSync
        '
        Me.lblInSync.Location = New System.Drawing.Point(168, 56)
        Me.lblInSync.Name = "lblInSync"
        Me.lblInSync.Size = New System.Drawing.Size(40, 21)
        Me.lblInSync.TabIndex = 96
        Me.lblInSync.Text = "No"
        Me.lblInSync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 95
        Me.Label1.Text = "In Sync:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 94
        Me.Label10.Text = "Based On:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboOrbitTrap
        '
        Me.cboOrbitTrap.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboOrbitTrap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrbitTrap.Location = New System.Drawing.Point(168, 24)
        Me.cboOrbitTrap.MaxDropDownItems = 24
        Me.cboOrbitTrap.Name = "cboOrbitTrap"
        Me.cboOrbitTrap.Size = New System.Drawing.Size(400, 21)
        Me.cboOrbitTrap.TabIndex = 0
        '
        'ot
        '
        Me.ot.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ot.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ot.Location = New System.Drawing.Point(0, 104)
        Me.ot.Name = "ot"
        Me.ot.Size = New System.Drawing.Size(576, 360)
        Me.ot.TabIndex = 1
        '
        'OrbitTrapInstructionsEditor
        '
        Me.Controls.Add(Me.ot)
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "OrbitTrapInstructionsEditor"
        Me.Size = New System.Drawing.Size(576, 472)
        Me.gbMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
