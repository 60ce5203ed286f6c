' Binds a RoseOrbitTrap's settings to form controls. Reset loads the trap's values into the
' controls while m_Frozen blocks write-back. UpdateEnabled then copies every control back into the
' trap and enables the K1 and merge-mode controls only when Curves exceeds 1. The host commits
' edits through the IPropertiesEditor UpdateData member.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Public Class RoseOrbitTrapEditor
    Implements IPropertiesEditor
    Public Sub New(ByVal label As String, ByVal ot As RoseOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, ot)
    End Sub

    ''' <summary>
    ''' m_Frozen stays True while controls are filled, so change events raised here cannot write
    ''' half-loaded values into the trap.
    ''' </summary>
    Private Sub Reset(ByVal label As String, ByVal ot As RoseOrbitTrap)
        m_Frozen = True
        ' The size captured here is what ControlSize reports, not the live size.
        m_ControlSize = Me.Size
        m_RoseOrbitTrap = ot
        gbMain.Text = label

        cboMergeMode.Items.Clear()
        cboMergeMode.Items.AddRange(CurveTrap.MergeModesDescriptors())
        ' MergeMode is used directly as the list index, so it must fall within the descriptor
        ' count.
        cboMergeMode.SelectedIndex = m_RoseOrbitTrap.MergeMode

        txtCenter.Value = m_RoseOrbitTrap.Center
        txtRadius.Value = m_RoseOrbitTrap.Radius
        txtAngle.Value = CSng(m_RoseOrbitTrap.Angle)
        txtNumerator.Value = m_RoseOrbitTrap.Numerator
        txtDenominator.Value = m_RoseOrbitTrap.Denominator
        txtPoints.Value = m_RoseOrbitTrap.Points
        txtPointStep.Value = m_RoseOrbitTrap.PointStep
        txtCurves.Value = m_RoseOrbitTrap.Curves
        txtK0.Value = m_RoseOrbitTrap.CurveK0
        txtK1.Value = m_RoseOrbitTrap.CurveK1
        chkAlternateAngle.Checked = m_RoseOrbitTrap.AlternateAngle
        txtLineWidth.Value = m_RoseOrbitTrap.LineWidth

        ' Unfreezing must come before UpdateEnabled, or that call returns immediately and the
        ' enabled states stay as designed.
        m_Frozen = False
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' CInt rounds to the nearest even integer on a tie, so a control value of 2.5 is stored as 2.
    ''' </summary>
    Private Sub UpdateData()
        m_RoseOrbitTrap.MergeMode = cboMergeMode.SelectedIndex
        m_RoseOrbitTrap.Center = txtCenter.Value
        m_RoseOrbitTrap.Radius = txtRadius.Value
        m_RoseOrbitTrap.Angle = txtAngle.Value
        m_RoseOrbitTrap.Numerator = CInt(txtNumerator.Value)
        m_RoseOrbitTrap.Denominator = CInt(txtDenominator.Value)
        m_RoseOrbitTrap.Points = CInt(txtPoints.Value)
        m_RoseOrbitTrap.PointStep = CInt(txtPointStep.Value)
        m_RoseOrbitTrap.Curves = CInt(txtCurves.Value)
        m_RoseOrbitTrap.CurveK0 = txtK0.Value
        m_RoseOrbitTrap.CurveK1 = txtK1.Value
        m_RoseOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_RoseOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    Private Sub UpdateEnabled()
        If m_Frozen Then Return
        UpdateData()
        ' Curves is read after UpdateData, so it reflects the control: 1 disables the K1 and
        ' merge-mode controls, while 2 enables them.
        Dim enabled As Boolean = m_RoseOrbitTrap.Curves > 1
        lblK1.Enabled = enabled
        lblK1Details.Enabled = enabled
        txtK1.Enabled = enabled
        lblMergeMode.Enabled = enabled
        cboMergeMode.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Only a change to txtCurves triggers a write-back here. Other edits reach the trap when
    ''' UpdateData is called.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurves.ValueChanged
        UpdateEnabled()
    End Sub

    Private Function ControlIPropertiesEditor_Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSizeIPropertiesEditor_ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub UpdateData_IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommandIPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
        'Not implemented for this control
    End Sub

    Private m_ControlSize As Size
    Private m_RoseOrbitTrap As RoseOrbitTrap
    ''' <summary>
    ''' Starting True ignores events raised before Reset finishes.
    ''' </summary>
    Dim m_Frozen As Boolean = True
End Class
End Namespace
