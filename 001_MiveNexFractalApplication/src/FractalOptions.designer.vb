<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FractalOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.General = New System.Windows.Forms.TabPage
        Me.chkAutoResize = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkZoomBoxGrid = New System.Windows.Forms.CheckBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkPromptForSave = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtImageQuality = New MiveNex.Utilities.NumericTextBox
        Me.chkAutoSave = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkNotifyOnCompletion = New System.Windows.Forms.CheckBox
        Me.lblNotifyOnCompletion = New System.Windows.Forms.Label
        Me.cmdBrowseForDoc = New System.Windows.Forms.Button
        Me.txtDocPath = New System.Windows.Forms.TextBox
        Me.lblDocPath = New System.Windows.Forms.Label
        Me.Editor = New System.Windows.Forms.TabPage
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtSpacesToIndent = New MiveNex.Utilities.NumericTextBox
        Me.Preview = New System.Windows.Forms.TabPage
        Me.cboImageFormat = New System.Windows.Forms.ComboBox
        Me.lblImageFormat = New System.Windows.Forms.Label
        Me.cmdBrowseForPreviewFolder = New System.Windows.Forms.Button
        Me.txtPreviewFolder = New System.Windows.Forms.TextBox
        Me.lblPreviewFolder = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.General.SuspendLayout()
        Me.Editor.SuspendLayout()
        Me.Preview.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.General)
        Me.TabControl1.Controls.Add(Me.Editor)
        Me.TabControl1.Controls.Add(Me.Preview)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(630, 272)
        Me.TabControl1.TabIndex = 0
        '
        'General
        '
        Me.General.Controls.Add(Me.chkAutoResize)
        Me.General.Controls.Add(Me.Label8)
        Me.General.Controls.Add(Me.chkZoomBoxGrid)
        Me.General.Controls.Add(Me.Label7)
        Me.General.Controls.Add(Me.chkPromptForSave)
        Me.General.Controls.Add(Me.Label6)
        Me.General.Controls.Add(Me.Label3)
        Me.General.Controls.Add(Me.Label5)
        Me.General.Controls.Add(Me.txtImageQuality)
        Me.General.Controls.Add(Me.chkAutoSave)
        Me.General.Controls.Add(Me.Label2)
        Me.General.Controls.Add(Me.chkNotifyOnCompletion)
        Me.General.Controls.Add(Me.lblNotifyOnCompletion)
        Me.General.Controls.Add(Me.cmdBrowseForDoc)
        Me.General.Controls.Add(Me.txtDocPath)
        Me.General.Controls.Add(Me.lblDocPath)
        Me.General.Location = New System.Drawing.Point(4, 22)
        Me.General.Name = "General"
        Me.General.Size = New System.Drawing.Size(622, 246)
        Me.General.TabIndex = 2
        Me.General.Text = "General"
        Me.General.UseVisualStyleBackColor = True
        '
        'chkAutoResize
        '
        Me.chkAutoResize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAutoResize.AutoEllipsis = True
        Me.chkAutoResize.Location = New System.Drawing.Point(168, 176)
        Me.chkAutoResize.Name = "chkAutoResize"
        Me.chkAutoResize.Size = New System.Drawing.Size(446, 21)
        Me.chkAutoResize.TabIndex = 132
        Me.chkAutoResize.Text = "Resize the fractal window whenever the image size is changed"
        '
        'Label8
        '
        Me.Label8.AutoEllipsis = True
        Me.Label8.Location = New System.Drawing.Point(8, 176)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 21)
        Me.Label8.TabIndex = 133
        Me.Label8.Text = "Auto Resize:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkZoomBoxGrid
        '
        Me.chkZoomBoxGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkZoomBoxGrid.AutoEllipsis = True
        Me.chkZoomBoxGrid.Location = New System.Drawing.Point(168, 144)
        Me.chkZoomBoxGrid.Name = "chkZoomBoxGrid"
        Me.chkZoomBoxGrid.Size = New System.Drawing.Size(446, 21)
        Me.chkZoomBoxGrid.TabIndex = 130
        Me.chkZoomBoxGrid.Text = "Show grid lines inside the zoom box when zooming in/out"
        '
        'Label7
        '
        Me.Label7.AutoEllipsis = True
        Me.Label7.Location = New System.Drawing.Point(8, 144)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(152, 21)
        Me.Label7.TabIndex = 131
        Me.Label7.Text = "Zoom Box Grid:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkPromptForSave
        '
        Me.chkPromptForSave.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPromptForSave.AutoEllipsis = True
        Me.chkPromptForSave.Location = New System.Drawing.Point(168, 112)
        Me.chkPromptForSave.Name = "chkPromptForSave"
        Me.chkPromptForSave.Size = New System.Drawing.Size(446, 21)
        Me.chkPromptForSave.TabIndex = 128
        Me.chkPromptForSave.Text = "Check for unsaved changes when a fractal window is closed"
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 112)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 21)
        Me.Label6.TabIndex = 129
        Me.Label6.Text = "Prompt for Save:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(256, 208)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(360, 21)
        Me.Label3.TabIndex = 127
        Me.Label3.Text = "Image quality setting for selected image formats (Jpeg)"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.AutoEllipsis = True
        Me.Label5.Location = New System.Drawing.Point(8, 208)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 21)
        Me.Label5.TabIndex = 126
        Me.Label5.Text = "Image Quality:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtImageQuality
        '
        Me.txtImageQuality.DefaultValue = 100.0!
        Me.txtImageQuality.IntegerValue = True
        Me.txtImageQuality.Location = New System.Drawing.Point(168, 208)
        Me.txtImageQuality.MaxValue = 100.0!
        Me.txtImageQuality.MinValue = 0.0!
        Me.txtImageQuality.Name = "txtImageQuality"
        Me.txtImageQuality.Size = New System.Drawing.Size(80, 21)
        Me.txtImageQuality.TabIndex = 4
        Me.txtImageQuality.Text = "100"
        Me.txtImageQuality.Value = 100.0!
        '
        'chkAutoSave
        '
        Me.chkAutoSave.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAutoSave.AutoEllipsis = True
        Me.chkAutoSave.Location = New System.Drawing.Point(168, 80)
        Me.chkAutoSave.Name = "chkAutoSave"
        Me.chkAutoSave.Size = New System.Drawing.Size(446, 21)
        Me.chkAutoSave.TabIndex = 3
        Me.chkAutoSave.Text = "Automatically save the fractal properties whenever you save the image"
        '
        'Label2
        '
        Me.Label2.AutoEllipsis = True
        Me.Label2.Location = New System.Drawing.Point(8, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 21)
        Me.Label2.TabIndex = 68
        Me.Label2.Text = "Auto Save:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkNotifyOnCompletion
        '
        Me.chkNotifyOnCompletion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkNotifyOnCompletion.AutoEllipsis = True
        Me.chkNotifyOnCompletion.Location = New System.Drawing.Point(168, 48)
        Me.chkNotifyOnCompletion.Name = "chkNotifyOnCompletion"
        Me.chkNotifyOnCompletion.Size = New System.Drawing.Size(446, 21)
        Me.chkNotifyOnCompletion.TabIndex = 2
        Me.chkNotifyOnCompletion.Text = "Play sound when the fractal window is finished generating the fractal"
        '
        'lblNotifyOnCompletion
        '
        Me.lblNotifyOnCompletion.AutoEllipsis = True
        Me.lblNotifyOnCompletion.Location = New System.Drawing.Point(8, 48)
        Me.lblNotifyOnCompletion.Name = "lblNotifyOnCompletion"
        Me.lblNotifyOnCompletion.Size = New System.Drawing.Size(152, 21)
        Me.lblNotifyOnCompletion.TabIndex = 66
        Me.lblNotifyOnCompletion.Text = "Notify On Completion:"
        Me.lblNotifyOnCompletion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdBrowseForDoc
        '
        Me.cmdBrowseForDoc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowseForDoc.Location = New System.Drawing.Point(574, 14)
        Me.cmdBrowseForDoc.Name = "cmdBrowseForDoc"
        Me.cmdBrowseForDoc.Size = New System.Drawing.Size(40, 24)
        Me.cmdBrowseForDoc.TabIndex = 1
        Me.cmdBrowseForDoc.Text = "..."
        Me.cmdBrowseForDoc.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtDocPath
        '
        Me.txtDocPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDocPath.Location = New System.Drawing.Point(168, 16)
        Me.txtDocPath.Name = "txtDocPath"
        Me.txtDocPath.ReadOnly = True
        Me.txtDocPath.Size = New System.Drawing.Size(406, 21)
        Me.txtDocPath.TabIndex = 0
        '
        'lblDocPath
        '
        Me.lblDocPath.AutoEllipsis = True
        Me.lblDocPath.Location = New System.Drawing.Point(8, 16)
        Me.lblDocPath.Name = "lblDocPath"
        Me.lblDocPath.Size = New System.Drawing.Size(152, 21)
        Me.lblDocPath.TabIndex = 61
        Me.lblDocPath.Text = "Documentation Folder:"
        Me.lblDocPath.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Editor
        '
        Me.Editor.Controls.Add(Me.Label4)
        Me.Editor.Controls.Add(Me.Label1)
        Me.Editor.Controls.Add(Me.txtSpacesToIndent)
        Me.Editor.Location = New System.Drawing.Point(4, 22)
        Me.Editor.Name = "Editor"
        Me.Editor.Padding = New System.Windows.Forms.Padding(3)
        Me.Editor.Size = New System.Drawing.Size(622, 246)
        Me.Editor.TabIndex = 1
        Me.Editor.Text = "Editor"
        Me.Editor.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(256, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(360, 21)
        Me.Label4.TabIndex = 124
        Me.Label4.Text = "Number of space to indent when Tab key is pressed"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoEllipsis = True
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 21)
        Me.Label1.TabIndex = 59
        Me.Label1.Text = "Spaces to Indent:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSpacesToIndent
        '
        Me.txtSpacesToIndent.DefaultValue = 2.0!
        Me.txtSpacesToIndent.IntegerValue = True
        Me.txtSpacesToIndent.Location = New System.Drawing.Point(168, 16)
        Me.txtSpacesToIndent.MaxValue = 32.0!
        Me.txtSpacesToIndent.MinValue = 1.0!
        Me.txtSpacesToIndent.Name = "txtSpacesToIndent"
        Me.txtSpacesToIndent.Size = New System.Drawing.Size(80, 21)
        Me.txtSpacesToIndent.TabIndex = 58
        Me.txtSpacesToIndent.Text = "2"
        Me.txtSpacesToIndent.Value = 2.0!
        '
        'Preview
        '
        Me.Preview.Controls.Add(Me.cboImageFormat)
        Me.Preview.Controls.Add(Me.lblImageFormat)
        Me.Preview.Controls.Add(Me.cmdBrowseForPreviewFolder)
        Me.Preview.Controls.Add(Me.txtPreviewFolder)
        Me.Preview.Controls.Add(Me.lblPreviewFolder)
        Me.Preview.Location = New System.Drawing.Point(4, 22)
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(622, 246)
        Me.Preview.TabIndex = 3
        Me.Preview.Text = "Preview"
        Me.Preview.UseVisualStyleBackColor = True
        '
        'cboImageFormat
        '
        Me.cboImageFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboImageFormat.Location = New System.Drawing.Point(168, 48)
        Me.cboImageFormat.Name = "cboImageFormat"
        Me.cboImageFormat.Size = New System.Drawing.Size(272, 21)
        Me.cboImageFormat.TabIndex = 74
        '
        'lblImageFormat
        '
        Me.lblImageFormat.AutoEllipsis = True
        Me.lblImageFormat.Location = New System.Drawing.Point(8, 48)
        Me.lblImageFormat.Name = "lblImageFormat"
        Me.lblImageFormat.Size = New System.Drawing.Size(152, 21)
        Me.lblImageFormat.TabIndex = 73
        Me.lblImageFormat.Text = "Image Format:"
        Me.lblImageFormat.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdBrowseForPreviewFolder
        '
        Me.cmdBrowseForPreviewFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowseForPreviewFolder.Location = New System.Drawing.Point(574, 14)
        Me.cmdBrowseForPreviewFolder.Name = "cmdBrowseForPreviewFolder"
        Me.cmdBrowseForPreviewFolder.Size = New System.Drawing.Size(40, 24)
        Me.cmdBrowseForPreviewFolder.TabIndex = 63
        Me.cmdBrowseForPreviewFolder.Text = "..."
        Me.cmdBrowseForPreviewFolder.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtPreviewFolder
        '
        Me.txtPreviewFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPreviewFolder.Location = New System.Drawing.Point(168, 16)
        Me.txtPreviewFolder.Name = "txtPreviewFolder"
        Me.txtPreviewFolder.ReadOnly = True
        Me.txtPreviewFolder.Size = New System.Drawing.Size(406, 21)
        Me.txtPreviewFolder.TabIndex = 62
        '
        'lblPreviewFolder
        '
        Me.lblPreviewFolder.AutoEllipsis = True
        Me.lblPreviewFolder.Location = New System.Drawing.Point(8, 16)
        Me.lblPreviewFolder.Name = "lblPreviewFolder"
        Me.lblPreviewFolder.Size = New System.Drawing.Size(152, 21)
        Me.lblPreviewFolder.TabIndex = 64
        Me.lblPreviewFolder.Text = "Folder:"
        Me.lblPreviewFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(432, 294)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(96, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(328, 294)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(96, 24)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "Ok"
        '
        'cmdHelp
        '
        Me.cmdHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdHelp.Location = New System.Drawing.Point(536, 294)
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.Size = New System.Drawing.Size(96, 24)
        Me.cmdHelp.TabIndex = 3
        Me.cmdHelp.Text = "Help"
        '
        'FractalOptions
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(648, 330)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(800, 366)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 366)
        Me.Name = "FractalOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Options"
        Me.TabControl1.ResumeLayout(False)
        Me.General.ResumeLayout(False)
        Me.General.PerformLayout()
        Me.Editor.ResumeLayout(False)
        Me.Editor.PerformLayout()
        Me.Preview.ResumeLayout(False)
        Me.Preview.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Editor As System.Windows.Forms.TabPage
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSpacesToIndent As MiveNex.Utilities.NumericTextBox
    Friend WithEvents General As System.Windows.Forms.TabPage
    Friend WithEvents lblDocPath As System.Windows.Forms.Label
    Friend WithEvents cmdBrowseForDoc As System.Windows.Forms.Button
    Friend WithEvents txtDocPath As System.Windows.Forms.TextBox
    Friend WithEvents lblNotifyOnCompletion As System.Windows.Forms.Label
    Friend WithEvents chkNotifyOnCompletion As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents chkAutoSave As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtImageQuality As MiveNex.Utilities.NumericTextBox
    Friend WithEvents chkPromptForSave As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Preview As System.Windows.Forms.TabPage
    Friend WithEvents cmdBrowseForPreviewFolder As System.Windows.Forms.Button
    Friend WithEvents txtPreviewFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblPreviewFolder As System.Windows.Forms.Label
    Friend WithEvents cboImageFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblImageFormat As System.Windows.Forms.Label
    Friend WithEvents chkZoomBoxGrid As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkAutoResize As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
