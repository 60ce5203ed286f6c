Namespace MiveNex.FractalTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TriangleMetricEditor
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

   Friend WithEvents Label1 As System.Windows.Forms.Label
   Friend WithEvents Label2 As System.Windows.Forms.Label
   Friend WithEvents lblPartitionVertexA As System.Windows.Forms.Label
   Friend WithEvents Label5 As System.Windows.Forms.Label
   Friend WithEvents cboBaseVertexA As System.Windows.Forms.ComboBox
   Friend WithEvents cboBaseVertexB As System.Windows.Forms.ComboBox
   Friend WithEvents cboBaseVertexC As System.Windows.Forms.ComboBox
   Friend WithEvents cboBasePedal As System.Windows.Forms.ComboBox
   Friend WithEvents cboPartition As System.Windows.Forms.ComboBox
   Friend WithEvents cboPartitionVertexA As System.Windows.Forms.ComboBox
   Friend WithEvents cboPartitionVertexB As System.Windows.Forms.ComboBox
   Friend WithEvents cboPartitionVertexC As System.Windows.Forms.ComboBox
   Friend WithEvents cboType As System.Windows.Forms.ComboBox
   Friend WithEvents Label4 As System.Windows.Forms.Label
   Friend WithEvents lblPartitionVertexB As System.Windows.Forms.Label
   Friend WithEvents lblPartitionVertexC As System.Windows.Forms.Label

   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.Label1 = New System.Windows.Forms.Label()
      Me.cboBaseVertexA = New System.Windows.Forms.ComboBox()
      Me.cboPartition = New System.Windows.Forms.ComboBox()
      Me.cboPartitionVertexA = New System.Windows.Forms.ComboBox()
      Me.Label2 = New System.Windows.Forms.Label()
      Me.lblPartitionVertexA = New System.Windows.Forms.Label()
      Me.cboPartitionVertexB = New System.Windows.Forms.ComboBox()
      Me.cboPartitionVertexC = New System.Windows.Forms.ComboBox()
      Me.cboBaseVertexB = New System.Windows.Forms.ComboBox()
      Me.cboBaseVertexC = New System.Windows.Forms.ComboBox()
      Me.cboBasePedal = New System.Windows.Forms.ComboBox()
      Me.Label5 = New System.Windows.Forms.Label()
      Me.cboType = New System.Windows.Forms.ComboBox()
      Me.Label4 = New System.Windows.Forms.Label()
      Me.lblPartitionVertexB = New System.Windows.Forms.Label()
      Me.lblPartitionVertexC = New System.Windows.Forms.Label()
      Me.SuspendLayout()
      '
      'Label1
      '
      Me.Label1.AutoEllipsis = True
      Me.Label1.Location = New System.Drawing.Point(0, 32)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(152, 21)
      Me.Label1.TabIndex = 0
      Me.Label1.Text = "Base Triangle:"
      Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'cboBaseVertexA
      '
      Me.cboBaseVertexA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboBaseVertexA.Location = New System.Drawing.Point(160, 32)
      Me.cboBaseVertexA.Name = "cboBaseVertexA"
      Me.cboBaseVertexA.Size = New System.Drawing.Size(128, 21)
      Me.cboBaseVertexA.TabIndex = 1
      '
      'cboPartition
      '
      Me.cboPartition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboPartition.Location = New System.Drawing.Point(160, 96)
      Me.cboPartition.Name = "cboPartition"
      Me.cboPartition.Size = New System.Drawing.Size(272, 21)
      Me.cboPartition.TabIndex = 5
      '
      'cboPartitionVertexA
      '
      Me.cboPartitionVertexA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboPartitionVertexA.Location = New System.Drawing.Point(160, 128)
      Me.cboPartitionVertexA.Name = "cboPartitionVertexA"
      Me.cboPartitionVertexA.Size = New System.Drawing.Size(272, 21)
      Me.cboPartitionVertexA.TabIndex = 6
      '
      'Label2
      '
      Me.Label2.AutoEllipsis = True
      Me.Label2.Location = New System.Drawing.Point(0, 96)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(152, 21)
      Me.Label2.TabIndex = 4
      Me.Label2.Text = "Partition Type:"
      Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'lblPartitionVertexA
      '
      Me.lblPartitionVertexA.AutoEllipsis = True
      Me.lblPartitionVertexA.Location = New System.Drawing.Point(0, 128)
      Me.lblPartitionVertexA.Name = "lblPartitionVertexA"
      Me.lblPartitionVertexA.Size = New System.Drawing.Size(152, 21)
      Me.lblPartitionVertexA.TabIndex = 5
      Me.lblPartitionVertexA.Text = "Vertex A:"
      Me.lblPartitionVertexA.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'cboPartitionVertexB
      '
      Me.cboPartitionVertexB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboPartitionVertexB.Location = New System.Drawing.Point(160, 160)
      Me.cboPartitionVertexB.Name = "cboPartitionVertexB"
      Me.cboPartitionVertexB.Size = New System.Drawing.Size(272, 21)
      Me.cboPartitionVertexB.TabIndex = 7
      '
      'cboPartitionVertexC
      '
      Me.cboPartitionVertexC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboPartitionVertexC.Location = New System.Drawing.Point(160, 192)
      Me.cboPartitionVertexC.Name = "cboPartitionVertexC"
      Me.cboPartitionVertexC.Size = New System.Drawing.Size(272, 21)
      Me.cboPartitionVertexC.TabIndex = 8
      '
      'cboBaseVertexB
      '
      Me.cboBaseVertexB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboBaseVertexB.Location = New System.Drawing.Point(296, 32)
      Me.cboBaseVertexB.Name = "cboBaseVertexB"
      Me.cboBaseVertexB.Size = New System.Drawing.Size(128, 21)
      Me.cboBaseVertexB.TabIndex = 2
      '
      'cboBaseVertexC
      '
      Me.cboBaseVertexC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboBaseVertexC.Location = New System.Drawing.Point(432, 32)
      Me.cboBaseVertexC.Name = "cboBaseVertexC"
      Me.cboBaseVertexC.Size = New System.Drawing.Size(128, 21)
      Me.cboBaseVertexC.TabIndex = 3
      '
      'cboBasePedal
      '
      Me.cboBasePedal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboBasePedal.Location = New System.Drawing.Point(160, 64)
      Me.cboBasePedal.Name = "cboBasePedal"
      Me.cboBasePedal.Size = New System.Drawing.Size(128, 21)
      Me.cboBasePedal.TabIndex = 4
      '
      'Label5
      '
      Me.Label5.AutoEllipsis = True
      Me.Label5.Location = New System.Drawing.Point(0, 64)
      Me.Label5.Name = "Label5"
      Me.Label5.Size = New System.Drawing.Size(152, 21)
      Me.Label5.TabIndex = 13
      Me.Label5.Text = "Pedal Point:"
      Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'cboType
      '
      Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboType.Location = New System.Drawing.Point(160, 0)
      Me.cboType.Name = "cboType"
      Me.cboType.Size = New System.Drawing.Size(400, 21)
      Me.cboType.TabIndex = 0
      '
      'Label4
      '
      Me.Label4.AutoEllipsis = True
      Me.Label4.Location = New System.Drawing.Point(0, 0)
      Me.Label4.Name = "Label4"
      Me.Label4.Size = New System.Drawing.Size(152, 21)
      Me.Label4.TabIndex = 8
      Me.Label4.Text = "Triangle Metric:"
      Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'lblPartitionVertexB
      '
      Me.lblPartitionVertexB.AutoEllipsis = True
      Me.lblPartitionVertexB.Location = New System.Drawing.Point(0, 160)
      Me.lblPartitionVertexB.Name = "lblPartitionVertexB"
      Me.lblPartitionVertexB.Size = New System.Drawing.Size(152, 21)
      Me.lblPartitionVertexB.TabIndex = 21
      Me.lblPartitionVertexB.Text = "Vertex B:"
      Me.lblPartitionVertexB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'lblPartitionVertexC
      '
      Me.lblPartitionVertexC.AutoEllipsis = True
      Me.lblPartitionVertexC.Location = New System.Drawing.Point(0, 192)
      Me.lblPartitionVertexC.Name = "lblPartitionVertexC"
      Me.lblPartitionVertexC.Size = New System.Drawing.Size(152, 21)
      Me.lblPartitionVertexC.TabIndex = 22
      Me.lblPartitionVertexC.Text = "Vertex C:"
      Me.lblPartitionVertexC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
      '
      'TriangleMetricEditor
      '
      Me.Controls.Add(Me.lblPartitionVertexC)
      Me.Controls.Add(Me.lblPartitionVertexB)
      Me.Controls.Add(Me.Label5)
      Me.Controls.Add(Me.cboBasePedal)
      Me.Controls.Add(Me.cboPartitionVertexC)
      Me.Controls.Add(Me.cboPartitionVertexB)
      Me.Controls.Add(Me.lblPartitionVertexA)
      Me.Controls.Add(Me.Label2)
      Me.Controls.Add(Me.cboPartitionVertexA)
      Me.Controls.Add(Me.cboPartition)
      Me.Controls.Add(Me.Label4)
      Me.Controls.Add(Me.cboBaseVertexA)
      Me.Controls.Add(Me.Label1)
      Me.Controls.Add(Me.cboBaseVertexB)
      Me.Controls.Add(Me.cboType)
      Me.Controls.Add(Me.cboBaseVertexC)
      Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Name = "TriangleMetricEditor"
      Me.Size = New System.Drawing.Size(560, 224)
      Me.ResumeLayout(False)

   End Sub

End Class
End Namespace
