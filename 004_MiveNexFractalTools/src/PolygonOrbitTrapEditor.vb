' A WinForms control that edits a PolygonOrbitTrap in place. Reset loads the trap's values into
' the controls while m_Frozen is set, so events raised during setup never write back. Once
' unfrozen, a corner-style change copies every control value into the trap and toggles the
' alternate-angle controls. The IPropertiesEditor members give the host the control, its load-time
' size and a way to commit edits.
Imports MiveNex.Utilities


Namespace MiveNex.FractalTools
Public Class PolygonOrbitTrapEditor
    Inherits UserControl
    Implements IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ot As PolygonOrbitTrap)
        InitializeComponent()
        Reset(label, ot)
    End Sub

    Private Sub Reset(ByVal label As String, ByVal ot As PolygonOrbitTrap)
        m_Frozen = True
        ' Records the size at load time, which ControlSize later reports.
        m_ControlSize = MyBase.Size

        m_PolygonOrbitTrap = ot

        'set basic data
        gbMain.Text = label
        cboCornerStyle.Items.Clear()
        cboCornerStyle.Items.AddRange(CurveTrap.CornerStylesDescriptors())
        ' The enum's integer value is used as the list index, so the descriptor order must follow
        ' CornerStyles; for example, style 2 selects the third item.
        cboCornerStyle.SelectedIndex = CInt(m_PolygonOrbitTrap.CornerStyle)
        txtCenter.Value = m_PolygonOrbitTrap.Center
        txtRadius.Value = m_PolygonOrbitTrap.Scale
        txtAngle.Value = m_PolygonOrbitTrap.Angle
        txtVertexCount.Value = m_PolygonOrbitTrap.VertexCount
        chkAlternateAngle.Checked = m_PolygonOrbitTrap.AlternateAngle
        txtLineWidth.Value = m_PolygonOrbitTrap.LineWidth
        m_Frozen = False
        ' Runs after unfreezing so the trap is synced and the checkbox state matches the loaded
        ' style.
        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_PolygonOrbitTrap.Center = txtCenter.Value
        m_PolygonOrbitTrap.Scale = txtRadius.Value
        m_PolygonOrbitTrap.Angle = txtAngle.Value
        m_PolygonOrbitTrap.VertexCount = CInt(txtVertexCount.Value)
        m_PolygonOrbitTrap.CornerStyle = CType(cboCornerStyle.SelectedIndex, CurveTrap.CornerStyles)
        m_PolygonOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_PolygonOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub
    Private Sub UpdateEnabled()
        If m_Frozen Then Exit Sub

        UpdateData()
        ' Only Hyper disables the alternate-angle controls, but the checkbox value is still copied
        ' into the trap.
        Dim standardCorner As Boolean = (m_PolygonOrbitTrap.CornerStyle <> CurveTrap.CornerStyles.Hyper)
        lblAlternateAngle.Enabled = standardCorner
        chkAlternateAngle.Enabled = standardCorner
    End Sub
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As EventArgs) Handles cboCornerStyle.SelectedIndexChanged
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' m_Frozen starts True so no handler reaches UpdateData before Reset has assigned the trap.
    ''' </summary>
    Private m_PolygonOrbitTrap As PolygonOrbitTrap, m_ControlSize As Size, m_Frozen As Boolean = True

    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' Other fields only reach the trap when the host calls this or the corner style changes.
    ''' </summary>
    Private Sub PPUpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
        'no commands
    End Sub

End Class
End Namespace
