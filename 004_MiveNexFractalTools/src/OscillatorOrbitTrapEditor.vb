' Provides a Windows Forms editor that shows the settings of one OscillatorOrbitTrap and writes
' edits back to it. The constructor calls Reset, which fills the controls from the trap while
' m_Frozen is set so that change handlers do nothing. Reset then clears the flag and calls
' UpdateEnabled. UpdateEnabled copies every control value into the trap through UpdateData and
' enables the K1 and merge-mode controls only when more than one curve is set; it runs again
' whenever the curve count changes. A host reaches the control, its size and an explicit data push
' through the IPropertiesEditor members.
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
Public Class OscillatorOrbitTrapEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

    Private m_OscillatorOrbitTrap As OscillatorOrbitTrap
    ''' <summary>
    ''' This is the size captured when Reset runs, and ControlSize reports it to the host rather
    ''' than the control's current size.
    ''' </summary>
    Private m_ControlSize As System.Drawing.Size
    Private m_Frozen As Boolean = True 'don't respond to changes (programmatically set by Reset)

    Public Sub New(ByVal label As String, ByVal ot As OscillatorOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Reset(label, ot)
    End Sub
    Private Sub Reset(ByVal label As String, ByVal ot As OscillatorOrbitTrap)
        m_Frozen = True
        m_ControlSize = Me.Size
        m_OscillatorOrbitTrap = ot
        gbMain.Text = label

        cboMergeMode.Items.Clear()
        cboMergeMode.Items.AddRange(CurveTrap.MergeModesDescriptors())
        ' Selecting by the enum's integer value relies on MergeModesDescriptors listing the modes
        ' in the same order as the enum.
        cboMergeMode.SelectedIndex = CInt(m_OscillatorOrbitTrap.MergeMode)


        txtCenter.Value = m_OscillatorOrbitTrap.Center

        txtAngle.Value = CSng(m_OscillatorOrbitTrap.Angle)
        txtAmplitudeX.Value = m_OscillatorOrbitTrap.Amplitude.X
        txtAmplitudeY.Value = m_OscillatorOrbitTrap.Amplitude.Y
        txtFrequencyX.Value = m_OscillatorOrbitTrap.Frequency.X
        txtFrequencyY.Value = m_OscillatorOrbitTrap.Frequency.Y
        ' The trap stores the phase difference in radians but the box shows degrees, so PI/2
        ' displays as 90; UpdateData converts it back.
        txtPhaseDiff.Value = CSng(m_OscillatorOrbitTrap.PhaseDiff * 180 / Math.PI)
        txtPoints.Value = m_OscillatorOrbitTrap.Points
        txtPointStep.Value = m_OscillatorOrbitTrap.PointStep
        txtCurves.Value = CSng(m_OscillatorOrbitTrap.Curves)
        txtK0.Value = m_OscillatorOrbitTrap.CurveK0
        txtK1.Value = m_OscillatorOrbitTrap.CurveK1
        chkAlternateAngle.Checked = m_OscillatorOrbitTrap.AlternateAngle
        txtLineWidth.Value = CSng(m_OscillatorOrbitTrap.LineWidth)

        m_Frozen = False
        UpdateEnabled()
    End Sub
    Private Sub UpdateData()
        m_OscillatorOrbitTrap.MergeMode = CType(cboMergeMode.SelectedIndex, CurveTrap.MergeModes)
        m_OscillatorOrbitTrap.Center = txtCenter.Value
        m_OscillatorOrbitTrap.Angle = txtAngle.Value
        m_OscillatorOrbitTrap.Amplitude.X = txtAmplitudeX.Value
        m_OscillatorOrbitTrap.Amplitude.Y = txtAmplitudeY.Value
        m_OscillatorOrbitTrap.Frequency.X = txtFrequencyX.Value
        m_OscillatorOrbitTrap.Frequency.Y = txtFrequencyY.Value
        m_OscillatorOrbitTrap.PhaseDiff = CSng(txtPhaseDiff.Value * Math.PI / 180)
        ' CInt rounds to the nearest integer, with halves going to the even one, so a box value of
        ' 2.5 stores 2.
        m_OscillatorOrbitTrap.Points = CInt(txtPoints.Value)
        m_OscillatorOrbitTrap.PointStep = CInt(txtPointStep.Value)
        m_OscillatorOrbitTrap.Curves = CInt(txtCurves.Value)
        m_OscillatorOrbitTrap.CurveK0 = txtK0.Value
        m_OscillatorOrbitTrap.CurveK1 = txtK1.Value
        m_OscillatorOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_OscillatorOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub
    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            ' Data is pushed first so that Curves holds the current box value: for example, 1
            ' disables the K1 and merge-mode controls and 2 enables them.
            UpdateData()

            Dim bEnabled As Boolean = (m_OscillatorOrbitTrap.Curves > 1)

            lblK1.Enabled = bEnabled
            lblK1Details.Enabled = bEnabled
            txtK1.Enabled = bEnabled

            lblMergeMode.Enabled = bEnabled
            cboMergeMode.Enabled = bEnabled
        End If
    End Sub
    '// response to control change
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtCurves.ValueChanged
        UpdateEnabled()
    End Sub

    #Region " interface implementation "
    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control _
    Implements IPropertiesEditor.Control
        Return Me
    End Function
    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function
    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
        '// no commands
    End Sub
    #End Region

End Class
End Namespace
