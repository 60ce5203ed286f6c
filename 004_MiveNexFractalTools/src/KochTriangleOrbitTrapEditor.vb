' A Windows Forms editor that shows a KochTriangleOrbitTrap's settings in input controls and
' writes edits back to that same trap object. The constructor calls Reset to fill the controls
' from the trap, and UpdateData later copies the control values back into it. The
' IPropertiesEditor members let a host reach the control, its loaded size and that write-back.
Namespace MiveNex.FractalTools
Public Class KochTriangleOrbitTrapEditor
    Inherits System.Windows.Forms.UserControl
    Implements Utilities.IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ot As KochTriangleOrbitTrap)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, ot)
    End Sub

    Private m_KochTriangleOrbitTrap As KochTriangleOrbitTrap
    Private m_ControlSize As Size
    ''' <summary>
    ''' True while Reset fills the controls, and False once they are loaded.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private Sub Reset(ByVal label As String, ByVal ot As KochTriangleOrbitTrap)
        m_Frozen = True
        ' Records the size at load time so ControlSize reports it even after the control is
        ' resized.
        m_ControlSize = Size
        m_KochTriangleOrbitTrap = ot
        gbMain.Text = label

        cboStyle.Items.Clear()
        cboStyle.Items.AddRange(KochTriangleOrbitTrap.GenerationStyleDescriptors())
        ' The Style enum value is used directly as the list index, so the descriptors must follow
        ' the GenerationStyle order.
        cboStyle.SelectedIndex = CInt(m_KochTriangleOrbitTrap.Style)

        txtCenter.Value = m_KochTriangleOrbitTrap.Center
        txtRadius.Value = CSng(m_KochTriangleOrbitTrap.Scale)
        txtAngle.Value = CSng(m_KochTriangleOrbitTrap.Angle)
        txtDepth.Value = CSng(m_KochTriangleOrbitTrap.Depth)
        chkAlternateAngle.Checked = m_KochTriangleOrbitTrap.AlternateAngle
        txtLineWidth.Value = CSng(m_KochTriangleOrbitTrap.LineWidth)

        m_Frozen = False
    End Sub

    Private Sub UpdateData()
        m_KochTriangleOrbitTrap.Center = txtCenter.Value
        ' The radius box holds the trap's Scale.
        m_KochTriangleOrbitTrap.Scale = txtRadius.Value
        m_KochTriangleOrbitTrap.Angle = txtAngle.Value
        ' CShort rounds to the nearest whole number, so 3.6 becomes 4, and it throws if the value
        ' is outside the Short range.
        m_KochTriangleOrbitTrap.Depth = CShort(txtDepth.Value)
        m_KochTriangleOrbitTrap.Style = CType(cboStyle.SelectedIndex, KochTriangleOrbitTrap.GenerationStyle)
        m_KochTriangleOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_KochTriangleOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

#Region "IPropertiesEditor"
    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements Utilities.IPropertiesEditor.Control
        Return Me
    End Function
    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function
    Private Sub IPropertiesEditor_UpdateData() Implements Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub
    Private Sub HandleCommand(ByVal command As Utilities.IPropertiesEditor.CommandType) Implements Utilities.IPropertiesEditor.HandleCommand
    End Sub
#End Region

End Class
End Namespace
