Namespace MiveNex.FractalTools

Partial Public Class DataTableEditor
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cboEntry As System.Windows.Forms.ComboBox
    Friend WithEvents gbInstructions As System.Windows.Forms.GroupBox
    Friend WithEvents txtData As MiveNex.Utilities.RichTextBoxEx
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cboEntry = New System.Windows.Forms.ComboBox()
        Me.gbInstructions = New System.Windows.Forms.GroupBox()
        Me.txtData = New MiveNex.Utilities.RichTextBoxEx()
        Me.gbMain.SuspendLayout()
        Me.gbInstructions.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.cmdBrowse)
        Me.gbMain.Controls.Add(Me.txtPath)
        Me.gbMain.Controls.Add(Me.Label5)
        Me.gbMain.Controls.Add(Me.Label10)
        Me.gbMain.Controls.Add(Me.cboEntry)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 88)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Data Table Selection"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowse.Location = New System.Drawing.Point(528, 22)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(40, 24)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtPath
        '
        Me.txtPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPath.Location = New System.Drawing.Point(168, 24)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(360, 21)
        Me.txtPath.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 115
        Me.Label5.Text = "File:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.AutoEllipsis = True
        Me.Label10.Location = New System.Drawing.Point(8, 56)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(152, 21)
        Me.Label10.TabIndex = 94
        Me.Label10.Text = "Item:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboEntry
        '
        Me.cboEntry.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboEntry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEntry.Location = New System.Drawing.Point(168, 56)
        Me.cboEntry.MaxDropDownItems = 24
        Me.cboEntry.Name = "cboEntry"
        Me.cboEntry.Size = New System.Drawing.Size(400, 21)
        Me.cboEntry.TabIndex = 2
        '
        'gbInstructions
        '
        Me.gbInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInstructions.Controls.Add(Me.txtData)
        Me.gbInstructions.Location = New System.Drawing.Point(0, 96)
        Me.gbInstructions.Name = "gbInstructions"
        Me.gbInstructions.Size = New System.Drawing.Size(576, 208)
        Me.gbInstructions.TabIndex = 1
        Me.gbInstructions.TabStop = False
        Me.gbInstructions.Text = "Data"
        '
        'txtData
        '
        Me.txtData.AcceptsTab = True
        Me.txtData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtData.Font = New System.Drawing.Font("Lucida Console", 9.0!)
        Me.txtData.HideSelection = False
        Me.txtData.Location = New System.Drawing.Point(8, 16)
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(560, 184)
        Me.txtData.TabIndex = 0
        Me.txtData.Text = ""
        Me.txtData.WordWrap = False
        '
        'DataTableEditor
        '
        Me.Controls.Add(Me.gbInstructions)
        Me.Controls.Add(Me.gbMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "DataTableEditor"
        Me.Size = New System.Drawing.Size(576, 304)
        Me.gbMain.ResumeLayout(False)
        Me.gbMain.PerformLayout()
        Me.gbInstructions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
