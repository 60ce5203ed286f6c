Namespace MiveNex.FractalTools
Partial Class OrbitalEquationEditor
  Inherits System.Windows.Forms.UserControl

  'UserControl1 overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
    HandleDispose()
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  Friend WithEvents gbMain As System.Windows.Forms.GroupBox
  Friend WithEvents Label10 As System.Windows.Forms.Label
  Friend WithEvents feq As OrbitalEquationControl
  Friend WithEvents cboEquation As System.Windows.Forms.ComboBox
  Friend WithEvents lblInSync As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents cmdSynchronize As System.Windows.Forms.Button
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.gbMain = New System.Windows.Forms.GroupBox
    Me.Label2 = New System.Windows.Forms.Label
    Me.cmdSynchronize = New System.Windows.Forms.Button
    Me.lblInSync = New System.Windows.Forms.Label
    Me.Label1 = New System.Windows.Forms.Label
    Me.Label10 = New System.Windows.Forms.Label
    Me.cboEquation = New System.Windows.Forms.ComboBox
    Me.feq = New MiveNex.FractalTools.OrbitalEquationControl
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
    Me.gbMain.Controls.Add(Me.cboEquation)
    Me.gbMain.Location = New System.Drawing.Point(0, 0)
    Me.gbMain.Name = "gbMain"
    Me.gbMain.Size = New System.Drawing.Size(576, 96)
    Me.gbMain.TabIndex = 0
    Me.gbMain.TabStop = False
    Me.gbMain.Text = "Orbital Equation"
    '
    'Label2
    '
    Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Label2.AutoEllipsis = True
    Me.Label2.Location = New System.Drawing.Point(352, 56)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(216, 21)
    Me.Label2.TabIndex = 101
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
    Me.lblInSync.TabIndex = 99
    Me.lblInSync.Text = "No"
    Me.lblInSync.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'Label1
    '
    Me.Label1.AutoEllipsis = True
    Me.Label1.Location = New System.Drawing.Point(8, 56)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(152, 21)
    Me.Label1.TabIndex = 98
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
    'cboEquation
    '
    Me.cboEquation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cboEquation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboEquation.Location = New System.Drawing.Point(168, 24)
    Me.cboEquation.MaxDropDownItems = 24
    Me.cboEquation.Name = "cboEquation"
    Me.cboEquation.Size = New System.Drawing.Size(400, 21)
    Me.cboEquation.TabIndex = 0
    '
    'feq
    '
    Me.feq.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
          Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.feq.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.feq.Location = New System.Drawing.Point(0, 104)
    Me.feq.Name = "feq"
    Me.feq.Size = New System.Drawing.Size(576, 398)
    Me.feq.TabIndex = 1
    '
    'OrbitalEquationEditor
    '
    Me.Controls.Add(Me.feq)
    Me.Controls.Add(Me.gbMain)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Name = "OrbitalEquationEditor"
    Me.Size = New System.Drawing.Size(576, 509)
    Me.gbMain.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
End Namespace
