' A Windows Forms user control that shows a TriangleMetric's base points, partition, partition
' points and metric type in combo boxes, and writes the selections back into that same object.
' Reset loads the descriptor lists and selections while a freeze flag blocks change handling.
' After that, a change in the partition or type combo copies every selection into the metric,
' rebuilds the partition-point lists if the partition changed, and enables the partition-point
' controls only when a partition is chosen. Combo indexes map straight to enum values both ways,
' so each descriptor array must follow its enum's order.
#Region "Options"

Option Explicit On
Option Infer Off

#End Region


Imports System.Windows.Forms

#Region "Description"

' Name:       TriangleMetricEditor
'
' Purpose:    User control to edit the properties of a TriangleMetric.
'
'
' Usage:      1. With design in VS.NET add this user control to a panel or other
'                container.
'
'             2. Call Reset on the user control with the Triangle metric
'                that you wish to edit.


#End Region


Namespace MiveNex.FractalTools

Public Class TriangleMetricEditor
   Inherits UserControl


#Region " Class level declarations "

   Private m_TriangleMetric As TriangleMetric
   ''' <summary>
   ''' The partition whose point names currently fill the three partition-vertex combos; it is
   ''' compared with the metric's partition to detect a change.
   ''' </summary>
   Private m_CurrentPartition As TriangleMetric.PartitionType
   Private m_CurrentType As TriangleMetric.MetricType
   ''' <summary>
   ''' Starts True so that selection events raised while the designer and Reset fill the combos do
   ''' not reach UpdateData while m_TriangleMetric is still Nothing or half-loaded.
   ''' </summary>
   Private m_Frozen As Boolean = True

#End Region


#Region " Constructors "

   Public Sub New()
      MyBase.New()

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      Reset(New TriangleMetric())

   End Sub

#End Region


#Region " Methods "

   ''' <summary>
   ''' Keeps a reference to tm, so later edits change the caller's object directly.
   ''' </summary>
   Public Sub Reset(ByVal tm As TriangleMetric)

      m_Frozen = True
      m_TriangleMetric = tm
      m_CurrentPartition = m_TriangleMetric.Partition
      m_CurrentType = m_TriangleMetric.Type

      cboBaseVertexA.Items.Clear()
      cboBaseVertexB.Items.Clear()
      cboBaseVertexC.Items.Clear()
      cboBasePedal.Items.Clear()
      cboPartition.Items.Clear()
      cboType.Items.Clear()

      cboBaseVertexA.Items.AddRange(TriangleMetric.BasePointDescriptors)
      cboBaseVertexB.Items.AddRange(TriangleMetric.BasePointDescriptors)
      cboBaseVertexC.Items.AddRange(TriangleMetric.BasePointDescriptors)
      cboBasePedal.Items.AddRange(TriangleMetric.BasePointDescriptors)
      cboPartition.Items.AddRange(TriangleMetric.PartitionTypeDescriptors)
      cboType.Items.AddRange(TriangleMetric.MetricTypeDescriptors)

      ' Each enum value is used as a list index; a value beyond its descriptor array makes
      ' SelectedIndex throw.
      cboBaseVertexA.SelectedIndex = m_TriangleMetric.BaseVertexA
      cboBaseVertexB.SelectedIndex = m_TriangleMetric.BaseVertexB
      cboBaseVertexC.SelectedIndex = m_TriangleMetric.BaseVertexC
      cboBasePedal.SelectedIndex = m_TriangleMetric.BasePedal
      cboPartition.SelectedIndex = m_TriangleMetric.Partition
      cboType.SelectedIndex = m_TriangleMetric.Type

      ' This must run before the partition-vertex selections below, because it clears those lists
      ' and sets default selections that the stored values then replace.
      UpdatePartition(m_CurrentPartition)

      cboPartitionVertexA.SelectedIndex = m_TriangleMetric.PartitionVertexA
      cboPartitionVertexB.SelectedIndex = m_TriangleMetric.PartitionVertexB
      cboPartitionVertexC.SelectedIndex = m_TriangleMetric.PartitionVertexC

      ' Unfreezing before UpdateEnabled lets it set the enabled state; it also writes the
      ' just-loaded selections back into the metric.
      m_Frozen = False
      UpdateEnabled()

   End Sub


   ''' <summary>
   ''' Only the partition and type combos trigger this, so base and partition-vertex edits reach the
   ''' metric only when the host calls it or one of those two combos changes.
   ''' </summary>
   Public Sub UpdateData()
      m_TriangleMetric.BaseVertexA = CType(cboBaseVertexA.SelectedIndex, TriangleMetric.BasePoint)
      m_TriangleMetric.BaseVertexB = CType(cboBaseVertexB.SelectedIndex, TriangleMetric.BasePoint)
      m_TriangleMetric.BaseVertexC = CType(cboBaseVertexC.SelectedIndex, TriangleMetric.BasePoint)
      m_TriangleMetric.BasePedal = CType(cboBasePedal.SelectedIndex, TriangleMetric.BasePoint)
      m_TriangleMetric.Partition = CType(cboPartition.SelectedIndex, TriangleMetric.PartitionType)
      m_TriangleMetric.PartitionVertexA = CType(cboPartitionVertexA.SelectedIndex, TriangleMetric.PartitionPoint)
      m_TriangleMetric.PartitionVertexB = CType(cboPartitionVertexB.SelectedIndex, TriangleMetric.PartitionPoint)
      m_TriangleMetric.PartitionVertexC = CType(cboPartitionVertexC.SelectedIndex, TriangleMetric.PartitionPoint)
      m_TriangleMetric.Type = CType(cboType.SelectedIndex, TriangleMetric.MetricType)
   End Sub

   Private Sub UpdateEnabled()

      If m_Frozen Then Exit Sub

      UpdateData()

      ' After a switch, the combos reset to points 0, 1 and 2, but the metric keeps its old
      ' partition vertices until UpdateData runs again.
      If m_CurrentPartition <> m_TriangleMetric.Partition Then
         m_Frozen = True
         UpdatePartition(m_TriangleMetric.Partition)
         m_Frozen = False
      End If

      ' After the sync above, m_CurrentPartition equals the metric's partition.
      Dim partitionSelected As Boolean = _
          m_CurrentPartition <> TriangleMetric.PartitionType.None
      lblPartitionVertexA.Enabled = partitionSelected
      cboPartitionVertexA.Enabled = partitionSelected
      lblPartitionVertexB.Enabled = partitionSelected
      cboPartitionVertexB.Enabled = partitionSelected
      lblPartitionVertexC.Enabled = partitionSelected
      cboPartitionVertexC.Enabled = partitionSelected
   End Sub

   Private Sub UpdatePartition(ByVal partition As TriangleMetric.PartitionType)

      m_CurrentPartition = partition
      Dim PointNames() As String _
          = TriangleMetric.PartitionPointDescriptors(m_CurrentPartition)

      cboPartitionVertexA.Items.Clear()
      cboPartitionVertexB.Items.Clear()
      cboPartitionVertexC.Items.Clear()
      cboPartitionVertexA.Items.AddRange(PointNames)
      cboPartitionVertexB.Items.AddRange(PointNames)
      cboPartitionVertexC.Items.AddRange(PointNames)

      ' Each partition's name list needs at least three entries, or these assignments throw.
      cboPartitionVertexA.SelectedIndex = 0
      cboPartitionVertexB.SelectedIndex = 1
      cboPartitionVertexC.SelectedIndex = 2

   End Sub

#End Region


#Region " Event Handlers "

   ''' <summary>
   ''' A single handler serves both combos and shares its name with the parameterless overload it
   ''' calls.
   ''' </summary>
   Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As EventArgs) _
       Handles cboPartition.SelectedIndexChanged, cboType.SelectedIndexChanged
      UpdateEnabled()
   End Sub

#End Region


End Class

End Namespace
