Namespace MiveNex.FractalTools

Partial Class ClassicControllerEditor
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides dispose to clean up the component list.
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
	Friend WithEvents lblEquation As System.Windows.Forms.Label
	Friend WithEvents controller As ClassicControllerControl
	Friend WithEvents cboController As System.Windows.Forms.ComboBox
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
		Me.cboController = New System.Windows.Forms.ComboBox
		Me.lblEquation = New System.Windows.Forms.Label
		Me.controller = New ClassicControllerControl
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
		Me.gbMain.Controls.Add(Me.cboController)
		Me.gbMain.Controls.Add(Me.lblEquation)
		Me.gbMain.Location = New System.Drawing.Point(0, 0)
		Me.gbMain.Name = "gbMain"
		Me.gbMain.Size = New System.Drawing.Size(576, 96)
		Me.gbMain.TabIndex = 0
		Me.gbMain.TabStop = False
		Me.gbMain.Text = "Controller"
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
		Me.lblInSync.TabIndex = 2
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
		'cboController
		'
		Me.cboController.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cboController.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboController.Location = New System.Drawing.Point(168, 24)
		Me.cboController.MaxDropDownItems = 24
		Me.cboController.Name = "cboController"
		Me.cboController.Size = New System.Drawing.Size(400, 21)
		Me.cboController.TabIndex = 0
		'
		'lblEquation
		'
		Me.lblEquation.AutoEllipsis = True
		Me.lblEquation.Location = New System.Drawing.Point(8, 24)
		Me.lblEquation.Name = "lblEquation"
		Me.lblEquation.Size = New System.Drawing.Size(152, 21)
		Me.lblEquation.TabIndex = 96
		Me.lblEquation.Text = "Based On:"
		Me.lblEquation.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'controller
		'
		Me.controller.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.controller.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.controller.Location = New System.Drawing.Point(0, 104)
		Me.controller.Name = "controller"
		Me.controller.Size = New System.Drawing.Size(576, 1798)
		Me.controller.TabIndex = 1
		'
		'ClassicControllerEditor
		'
		Me.Controls.Add(Me.controller)
		Me.Controls.Add(Me.gbMain)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Name = "ClassicControllerEditor"
		Me.Size = New System.Drawing.Size(576, 1909)
		Me.gbMain.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class

End Namespace
