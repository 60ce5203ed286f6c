Partial Class FindReplaceText
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
	Friend WithEvents txtReplace As System.Windows.Forms.TextBox
	Friend WithEvents txtFind As System.Windows.Forms.TextBox
	Friend WithEvents label1 As System.Windows.Forms.Label
	Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
	Friend WithEvents chkMatchWholeWord As System.Windows.Forms.CheckBox
	Friend WithEvents chkSearchUp As System.Windows.Forms.CheckBox
	Friend WithEvents cmdFindNext As System.Windows.Forms.Button
	Friend WithEvents cmdReplace As System.Windows.Forms.Button
	Friend WithEvents cmdReplaceAll As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents chkSelectionOnly As System.Windows.Forms.CheckBox
	Friend WithEvents lblReplace As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.txtReplace = New System.Windows.Forms.TextBox
		Me.lblReplace = New System.Windows.Forms.Label
		Me.chkMatchCase = New System.Windows.Forms.CheckBox
		Me.chkMatchWholeWord = New System.Windows.Forms.CheckBox
		Me.txtFind = New System.Windows.Forms.TextBox
		Me.label1 = New System.Windows.Forms.Label
		Me.chkSearchUp = New System.Windows.Forms.CheckBox
		Me.cmdFindNext = New System.Windows.Forms.Button
		Me.cmdReplace = New System.Windows.Forms.Button
		Me.cmdReplaceAll = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.chkSelectionOnly = New System.Windows.Forms.CheckBox
		Me.SuspendLayout()
		'
		'txtReplace
		'
		Me.txtReplace.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtReplace.Location = New System.Drawing.Point(160, 40)
		Me.txtReplace.Name = "txtReplace"
		Me.txtReplace.Size = New System.Drawing.Size(354, 21)
		Me.txtReplace.TabIndex = 1
		'
		'lblReplace
		'
		Me.lblReplace.AutoEllipsis = True
		Me.lblReplace.Location = New System.Drawing.Point(8, 40)
		Me.lblReplace.Name = "lblReplace"
		Me.lblReplace.Size = New System.Drawing.Size(144, 21)
		Me.lblReplace.TabIndex = 14
		Me.lblReplace.Text = "Replace with:"
		Me.lblReplace.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'chkMatchCase
		'
		Me.chkMatchCase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkMatchCase.AutoEllipsis = True
		Me.chkMatchCase.Location = New System.Drawing.Point(160, 72)
		Me.chkMatchCase.Name = "chkMatchCase"
		Me.chkMatchCase.Size = New System.Drawing.Size(354, 21)
		Me.chkMatchCase.TabIndex = 2
		Me.chkMatchCase.Text = "Match case"
		'
		'chkMatchWholeWord
		'
		Me.chkMatchWholeWord.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkMatchWholeWord.AutoEllipsis = True
		Me.chkMatchWholeWord.Location = New System.Drawing.Point(160, 104)
		Me.chkMatchWholeWord.Name = "chkMatchWholeWord"
		Me.chkMatchWholeWord.Size = New System.Drawing.Size(354, 21)
		Me.chkMatchWholeWord.TabIndex = 3
		Me.chkMatchWholeWord.Text = "Match whole word"
		'
		'txtFind
		'
		Me.txtFind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtFind.Location = New System.Drawing.Point(160, 8)
		Me.txtFind.Name = "txtFind"
		Me.txtFind.Size = New System.Drawing.Size(354, 21)
		Me.txtFind.TabIndex = 0
		'
		'label1
		'
		Me.label1.AutoEllipsis = True
		Me.label1.Location = New System.Drawing.Point(8, 8)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(144, 21)
		Me.label1.TabIndex = 15
		Me.label1.Text = "Find what:"
		Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'chkSearchUp
		'
		Me.chkSearchUp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkSearchUp.AutoEllipsis = True
		Me.chkSearchUp.Location = New System.Drawing.Point(160, 136)
		Me.chkSearchUp.Name = "chkSearchUp"
		Me.chkSearchUp.Size = New System.Drawing.Size(354, 21)
		Me.chkSearchUp.TabIndex = 4
		Me.chkSearchUp.Text = "Search up"
		'
		'cmdFindNext
		'
		Me.cmdFindNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdFindNext.Location = New System.Drawing.Point(10, 208)
		Me.cmdFindNext.Name = "cmdFindNext"
		Me.cmdFindNext.Size = New System.Drawing.Size(120, 24)
		Me.cmdFindNext.TabIndex = 6
		Me.cmdFindNext.Text = "Find Next"
		'
		'cmdReplace
		'
		Me.cmdReplace.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdReplace.Location = New System.Drawing.Point(138, 208)
		Me.cmdReplace.Name = "cmdReplace"
		Me.cmdReplace.Size = New System.Drawing.Size(120, 24)
		Me.cmdReplace.TabIndex = 7
		Me.cmdReplace.Text = "Replace"
		'
		'cmdReplaceAll
		'
		Me.cmdReplaceAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdReplaceAll.Location = New System.Drawing.Point(266, 208)
		Me.cmdReplaceAll.Name = "cmdReplaceAll"
		Me.cmdReplaceAll.Size = New System.Drawing.Size(120, 24)
		Me.cmdReplaceAll.TabIndex = 8
		Me.cmdReplaceAll.Text = "Replace All"
		'
		'cmdCancel
		'
		Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(394, 208)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(120, 24)
		Me.cmdCancel.TabIndex = 9
		Me.cmdCancel.Text = "Cancel"
		'
		'chkSelectionOnly
		'
		Me.chkSelectionOnly.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkSelectionOnly.AutoEllipsis = True
		Me.chkSelectionOnly.Location = New System.Drawing.Point(160, 168)
		Me.chkSelectionOnly.Name = "chkSelectionOnly"
		Me.chkSelectionOnly.Size = New System.Drawing.Size(354, 21)
		Me.chkSelectionOnly.TabIndex = 5
		Me.chkSelectionOnly.Text = "Selection Only"
		'
		'FindReplaceText
		'
		Me.AcceptButton = Me.cmdFindNext
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(524, 238)
		Me.Controls.Add(Me.chkSelectionOnly)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdReplaceAll)
		Me.Controls.Add(Me.cmdReplace)
		Me.Controls.Add(Me.cmdFindNext)
		Me.Controls.Add(Me.chkSearchUp)
		Me.Controls.Add(Me.txtReplace)
		Me.Controls.Add(Me.lblReplace)
		Me.Controls.Add(Me.chkMatchCase)
		Me.Controls.Add(Me.chkMatchWholeWord)
		Me.Controls.Add(Me.txtFind)
		Me.Controls.Add(Me.label1)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MaximizeBox = False
		Me.MaximumSize = New System.Drawing.Size(800, 272)
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(532, 272)
		Me.Name = "FindReplaceText"
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Find"
		Me.ResumeLayout(False)
		Me.PerformLayout()

    End Sub

End Class
