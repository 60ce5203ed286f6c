Partial Class RecordSelector
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents cmdDelete As System.Windows.Forms.Button
	Friend WithEvents lblRecord As System.Windows.Forms.Label
	Friend WithEvents cmdMoveFirst As System.Windows.Forms.Button
	Friend WithEvents cmdAdd As System.Windows.Forms.Button
	Friend WithEvents cmdMoveLast As System.Windows.Forms.Button
	Friend WithEvents cmdMoveNext As System.Windows.Forms.Button
	Friend WithEvents cmdMovePrev As System.Windows.Forms.Button
	Friend WithEvents lblTotal As System.Windows.Forms.Label
	Friend WithEvents txtRecordNumber As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents ilsButton As System.Windows.Forms.ImageList
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RecordSelector))
		Me.lblRecord = New System.Windows.Forms.Label()
		Me.cmdDelete = New System.Windows.Forms.Button()
		Me.ilsButton = New System.Windows.Forms.ImageList(Me.components)
		Me.cmdMoveFirst = New System.Windows.Forms.Button()
		Me.cmdAdd = New System.Windows.Forms.Button()
		Me.cmdMoveLast = New System.Windows.Forms.Button()
		Me.cmdMoveNext = New System.Windows.Forms.Button()
		Me.cmdMovePrev = New System.Windows.Forms.Button()
		Me.lblTotal = New System.Windows.Forms.Label()
		Me.txtRecordNumber = New System.Windows.Forms.TextBox()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'lblRecord
		'
		Me.lblRecord.Location = New System.Drawing.Point(0, 0)
		Me.lblRecord.Name = "lblRecord"
		Me.lblRecord.Size = New System.Drawing.Size(48, 20)
		Me.lblRecord.TabIndex = 0
		Me.lblRecord.Text = "Record:"
		Me.lblRecord.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'cmdDelete
		'
		Me.cmdDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDelete.ImageIndex = 0
		Me.cmdDelete.ImageList = Me.ilsButton
		Me.cmdDelete.Location = New System.Drawing.Point(52, 0)
		Me.cmdDelete.Name = "cmdDelete"
		Me.cmdDelete.Size = New System.Drawing.Size(32, 20)
		Me.cmdDelete.TabIndex = 1
		'
		'ilsButton
		'
		Me.ilsButton.ImageStream = CType(resources.GetObject("ilsButton.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ilsButton.TransparentColor = System.Drawing.Color.Transparent
		Me.ilsButton.Images.SetKeyName(0, "")
		Me.ilsButton.Images.SetKeyName(1, "")
		Me.ilsButton.Images.SetKeyName(2, "")
		Me.ilsButton.Images.SetKeyName(3, "")
		Me.ilsButton.Images.SetKeyName(4, "")
		Me.ilsButton.Images.SetKeyName(5, "")
		'
		'cmdMoveFirst
		'
		Me.cmdMoveFirst.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdMoveFirst.ImageIndex = 1
		Me.cmdMoveFirst.ImageList = Me.ilsButton
		Me.cmdMoveFirst.Location = New System.Drawing.Point(84, 0)
		Me.cmdMoveFirst.Name = "cmdMoveFirst"
		Me.cmdMoveFirst.Size = New System.Drawing.Size(32, 20)
		Me.cmdMoveFirst.TabIndex = 2
		'
		'cmdAdd
		'
		Me.cmdAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAdd.ImageIndex = 5
		Me.cmdAdd.ImageList = Me.ilsButton
		Me.cmdAdd.Location = New System.Drawing.Point(284, 0)
		Me.cmdAdd.Name = "cmdAdd"
		Me.cmdAdd.Size = New System.Drawing.Size(32, 20)
		Me.cmdAdd.TabIndex = 3
		'
		'cmdMoveLast
		'
		Me.cmdMoveLast.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdMoveLast.ImageIndex = 4
		Me.cmdMoveLast.ImageList = Me.ilsButton
		Me.cmdMoveLast.Location = New System.Drawing.Point(252, 0)
		Me.cmdMoveLast.Name = "cmdMoveLast"
		Me.cmdMoveLast.Size = New System.Drawing.Size(32, 20)
		Me.cmdMoveLast.TabIndex = 4
		'
		'cmdMoveNext
		'
		Me.cmdMoveNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdMoveNext.ImageIndex = 3
		Me.cmdMoveNext.ImageList = Me.ilsButton
		Me.cmdMoveNext.Location = New System.Drawing.Point(220, 0)
		Me.cmdMoveNext.Name = "cmdMoveNext"
		Me.cmdMoveNext.Size = New System.Drawing.Size(32, 20)
		Me.cmdMoveNext.TabIndex = 5
		'
		'cmdMovePrev
		'
		Me.cmdMovePrev.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdMovePrev.ImageIndex = 2
		Me.cmdMovePrev.ImageList = Me.ilsButton
		Me.cmdMovePrev.Location = New System.Drawing.Point(116, 0)
		Me.cmdMovePrev.Name = "cmdMovePrev"
		Me.cmdMovePrev.Size = New System.Drawing.Size(32, 20)
		Me.cmdMovePrev.TabIndex = 6
		'
		'lblTotal
		'
		Me.lblTotal.Location = New System.Drawing.Point(336, 0)
		Me.lblTotal.Name = "lblTotal"
		Me.lblTotal.Size = New System.Drawing.Size(60, 20)
		Me.lblTotal.TabIndex = 7
		Me.lblTotal.Text = "1"
		Me.lblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'txtRecordNumber
		'
		Me.txtRecordNumber.Location = New System.Drawing.Point(152, 0)
		Me.txtRecordNumber.Name = "txtRecordNumber"
		Me.txtRecordNumber.Size = New System.Drawing.Size(64, 21)
		Me.txtRecordNumber.TabIndex = 8
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(316, 0)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(20, 20)
		Me.Label1.TabIndex = 9
		Me.Label1.Text = "of"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'RecordSelector
		'
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.txtRecordNumber)
		Me.Controls.Add(Me.lblTotal)
		Me.Controls.Add(Me.cmdMovePrev)
		Me.Controls.Add(Me.cmdMoveNext)
		Me.Controls.Add(Me.cmdMoveLast)
		Me.Controls.Add(Me.cmdAdd)
		Me.Controls.Add(Me.cmdMoveFirst)
		Me.Controls.Add(Me.cmdDelete)
		Me.Controls.Add(Me.lblRecord)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Name = "RecordSelector"
		Me.Size = New System.Drawing.Size(408, 20)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

End Class
