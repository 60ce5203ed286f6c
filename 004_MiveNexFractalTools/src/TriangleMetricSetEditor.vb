' Edits a TriangleMetricSet in place. The editor keeps a reference to the object it was given and
' writes the control values straight back into it. Reset fills the combo boxes, loads every field
' into its control and hands Metric(0) to Metric(2) to tm1, tm2 and tm3. UpdateData then copies
' the controls back and tells those three to do the same. The m_Frozen flag stops any write-back
' while Reset is still loading the controls.
Imports MiveNex.Utilities
Namespace MiveNex.FractalTools
Public Class TriangleMetricSetEditor
    Implements IPropertiesEditor

    Private m_TriangleMetricSet As TriangleMetricSet
    Private m_ControlSize As Size
    Private m_Frozen As Boolean = True

    Public Sub New(ByVal label As String, ByVal tms As TriangleMetricSet)
        InitializeComponent()

        Reset(label, tms)
    End Sub
    ''' <summary>
    ''' Reset starts frozen so that nothing writes half-loaded control values back into the set. It
    ''' records the control's current size as the size reported through IPropertiesEditor. It
    ''' unfreezes only at the end, then calls UpdateEnabled, which writes the freshly loaded values
    ''' straight back.
    ''' </summary>
    Private Sub Reset(ByVal label As String, ByVal tms As TriangleMetricSet)
        m_Frozen = True

        m_ControlSize = Me.Size

        m_TriangleMetricSet = tms
        gbMain.Text = label

        cboMagnitude.Items.Clear()
        cboOnFewerReturnValue.Items.Clear()
        cboOnErrorReturnValue.Items.Clear()

        cboMagnitude.Items.AddRange(TriangleMetricSet.MetricValueExpressionDescriptors)
        cboOnFewerReturnValue.Items.AddRange(TriangleMetricSet.ReturnValueTypeDescriptors)
        cboOnErrorReturnValue.Items.AddRange(TriangleMetricSet.ReturnValueTypeDescriptors)

        ' A combo index is used directly as the enum value here, and cast back in UpdateData. The
        ' descriptor arrays must therefore list their entries in the same order as the enums.
        cboMagnitude.SelectedIndex = m_TriangleMetricSet.MetricValueExpr
        cboOnFewerReturnValue.SelectedIndex = m_TriangleMetricSet.OnFewerReturnValue
        cboOnErrorReturnValue.SelectedIndex = m_TriangleMetricSet.OnErrorReturnValue
        txtPointsRequired.Value = m_TriangleMetricSet.PointsRequired
        txtInstructions.Text = m_TriangleMetricSet.Instructions

        tm1.Reset(m_TriangleMetricSet.Metric(0))
        tm2.Reset(m_TriangleMetricSet.Metric(1))
        tm3.Reset(m_TriangleMetricSet.Metric(2))

        m_Frozen = False

        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_TriangleMetricSet.MetricValueExpr = CType(cboMagnitude.SelectedIndex, TriangleMetricSet.MetricValueExpression)
        m_TriangleMetricSet.OnFewerReturnValue = CType(cboOnFewerReturnValue.SelectedIndex, TriangleMetricSet.ReturnValueType)
        m_TriangleMetricSet.OnErrorReturnValue = CType(cboOnErrorReturnValue.SelectedIndex, TriangleMetricSet.ReturnValueType)
        m_TriangleMetricSet.PointsRequired = CInt(txtPointsRequired.Value)
        m_TriangleMetricSet.Instructions = txtInstructions.Text

        tm1.UpdateData()
        tm2.UpdateData()
        tm3.UpdateData()
    End Sub

    Private Sub UpdateEnabled()
        ' While Reset is loading the controls, this returns before UpdateData can overwrite the
        ' set with partly filled values.
        If m_Frozen Then Exit Sub
        UpdateData()
    End Sub

#Region " IPropertiesEditor implementation "
    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function
    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function
    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub
    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub
#End Region
End Class
End Namespace
