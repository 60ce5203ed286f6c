Imports MiveNex.Utilities
Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClassicEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents gbMain As System.Windows.Forms.GroupBox
    Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkCompressColors As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents sdrColorCompression As TrackBarEx
    Friend WithEvents lblColorCompression As System.Windows.Forms.Label
    Friend WithEvents gbColorCompression As System.Windows.Forms.GroupBox
    Friend WithEvents insideNormalizationEditor As SampleDataNormalizationEditor
    Friend WithEvents chkSmoothColors As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ClassicEditor))
        Me.gbMain = New System.Windows.Forms.GroupBox
        Me.chkSmoothColors = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.gbColorCompression = New System.Windows.Forms.GroupBox
        Me.lblColorCompression = New System.Windows.Forms.Label
        Me.sdrColorCompression = New TrackBarEx
        Me.chkCompressColors = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.insideNormalizationEditor = New SampleDataNormalizationEditor
        Me.gbMain.SuspendLayout()
        Me.gbColorCompression.SuspendLayout()
        CType(Me.sdrColorCompression, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbMain
        '
        Me.gbMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMain.Controls.Add(Me.chkSmoothColors)
        Me.gbMain.Controls.Add(Me.Label6)
        Me.gbMain.Location = New System.Drawing.Point(0, 0)
        Me.gbMain.Name = "gbMain"
        Me.gbMain.Size = New System.Drawing.Size(576, 56)
        Me.gbMain.TabIndex = 0
        Me.gbMain.TabStop = False
        Me.gbMain.Text = "Classic"
        '
        'chkSmoothColors
        '
        Me.chkSmoothColors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSmoothColors.AutoEllipsis = True
        Me.chkSmoothColors.Location = New System.Drawing.Point(168, 24)
        Me.chkSmoothColors.Name = "chkSmoothColors"
        Me.chkSmoothColors.Size = New System.Drawing.Size(400, 21)
        Me.chkSmoothColors.TabIndex = 0
        Me.chkSmoothColors.Text = "Check to smooth colors using continuous potential"
        '
        'Label6
        '
        Me.Label6.AutoEllipsis = True
        Me.Label6.Location = New System.Drawing.Point(8, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 21)
        Me.Label6.TabIndex = 65
        Me.Label6.Text = "Smooth Colors:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ilsToolbar
        '
        Me.ilsToolbar.ImageStream = CType(resources.GetObject("ilsToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsToolbar.TransparentColor = System.Drawing.Color.Silver
        Me.ilsToolbar.Images.SetKeyName(0, "")
        Me.ilsToolbar.Images.SetKeyName(1, "")
        Me.ilsToolbar.Images.SetKeyName(2, "")
        Me.ilsToolbar.Images.SetKeyName(3, "")
        Me.ilsToolbar.Images.SetKeyName(4, "")
        Me.ilsToolbar.Images.SetKeyName(5, "")
        Me.ilsToolbar.Images.SetKeyName(6, "")
        Me.ilsToolbar.Images.SetKeyName(7, "")
        Me.ilsToolbar.Images.SetKeyName(8, "")
        '
        'gbColorCompression
        '
        Me.gbColorCompression.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbColorCompression.Controls.Add(Me.lblColorCompression)
        Me.gbColorCompression.Controls.Add(Me.sdrColorCompression)
        Me.gbColorCompression.Controls.Add(Me.chkCompressColors)
        Me.gbColorCompression.Controls.Add(Me.Label9)
        Me.gbColorCompression.Location = New System.Drawing.Point(0, 64)
        Me.gbColorCompression.Name = "gbColorCompression"
        Me.gbColorCompression.Size = New System.Drawing.Size(576, 88)
        Me.gbColorCompression.TabIndex = 1
        Me.gbColorCompression.TabStop = False
        Me.gbColorCompression.Text = "Color Compression"
        '
        'lblColorCompression
        '
        Me.lblColorCompression.AutoEllipsis = True
        Me.lblColorCompression.Location = New System.Drawing.Point(8, 56)
        Me.lblColorCompression.Name = "lblColorCompression"
        Me.lblColorCompression.Size = New System.Drawing.Size(152, 21)
        Me.lblColorCompression.TabIndex = 19
        Me.lblColorCompression.Text = "Compression Rate:"
        Me.lblColorCompression.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'sdrColorCompression
        '
        Me.sdrColorCompression.AutoSize = False
        Me.sdrColorCompression.Location = New System.Drawing.Point(168, 56)
        Me.sdrColorCompression.Maximum = 100
        Me.sdrColorCompression.Name = "sdrColorCompression"
        Me.sdrColorCompression.Size = New System.Drawing.Size(400, 21)
        Me.sdrColorCompression.TabIndex = 1
        Me.sdrColorCompression.TickFrequency = 10
        '
        'chkCompressColors
        '
        Me.chkCompressColors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCompressColors.AutoEllipsis = True
        Me.chkCompressColors.Location = New System.Drawing.Point(168, 24)
        Me.chkCompressColors.Name = "chkCompressColors"
        Me.chkCompressColors.Size = New System.Drawing.Size(400, 21)
        Me.chkCompressColors.TabIndex = 0
        Me.chkCompressColors.Text = "Check to activate color compression"
        '
        'Label9
        '
        Me.Label9.AutoEllipsis = True
        Me.Label9.Location = New System.Drawing.Point(8, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(152, 21)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Compress Colors:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'insideNormalizationEditor
        '
        Me.insideNormalizationEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.insideNormalizationEditor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.insideNormalizationEditor.Location = New System.Drawing.Point(0, 160)
        Me.insideNormalizationEditor.Name = "insideNormalizationEditor"
        Me.insideNormalizationEditor.Size = New System.Drawing.Size(576, 528)
        Me.insideNormalizationEditor.TabIndex = 2
        '
        'ClassicEditor
        '
        Me.Controls.Add(Me.gbColorCompression)
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.insideNormalizationEditor)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ClassicEditor"
        Me.Size = New System.Drawing.Size(576, 694)
        Me.gbMain.ResumeLayout(False)
        Me.gbColorCompression.ResumeLayout(False)
        CType(Me.sdrColorCompression, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
