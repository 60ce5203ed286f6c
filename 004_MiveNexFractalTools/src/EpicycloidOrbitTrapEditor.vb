' A Windows Forms editor that shows the settings of an EpicycloidOrbitTrap and writes edits back
' into that same object. Reset fills the controls from the trap while m_Frozen is set, then clears
' the flag and calls UpdateEnabled. UpdateEnabled copies every control value into the trap and
' enables the K1 and merge-mode controls only when there is more than one curve. The
' IPropertiesEditor members expose the control, the size captured in Reset, and the same
' write-back.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class EpicycloidOrbitTrapEditor
    Implements IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ot As EpicycloidOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, ot)
    End Sub

    Private m_EpicycloidOrbitTrap As EpicycloidOrbitTrap
    Private m_ControlSize As Size
    ''' <summary>
    ''' Starts True so that UpdateEnabled does nothing until Reset has loaded every control.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private Sub Reset(ByVal label As String, ByVal ot As EpicycloidOrbitTrap)

        m_Frozen = True

        ' ControlSize reports this size, which is captured before any later resizing.
        m_ControlSize = Me.Size
        m_EpicycloidOrbitTrap = ot

        gbMain.Text = label

        cboMergeMode.Items.Clear()
        cboMergeMode.Items.AddRange(CurveTrap.MergeModesDescriptors())

        ' The combo box index is used directly as the MergeMode value, so the descriptor order
        ' must match the merge-mode numbering.
        cboMergeMode.SelectedIndex = m_EpicycloidOrbitTrap.MergeMode

        txtCenter.Value = m_EpicycloidOrbitTrap.Center
        txtRadius.Value = m_EpicycloidOrbitTrap.Radius
        txtAngle.Value = CSng(m_EpicycloidOrbitTrap.Angle)
        txtCusps.Value = CSng(m_EpicycloidOrbitTrap.Cusps)
        txtRevolutions.Value = CSng(m_EpicycloidOrbitTrap.Revolutions)
        txtDelta.Value = m_EpicycloidOrbitTrap.Delta
        txtPoints.Value = CSng(m_EpicycloidOrbitTrap.Points)
        txtPointStep.Value = CSng(m_EpicycloidOrbitTrap.PointStep)
        txtCurves.Value = CSng(m_EpicycloidOrbitTrap.Curves)
        txtK0.Value = m_EpicycloidOrbitTrap.CurveK0
        txtK1.Value = m_EpicycloidOrbitTrap.CurveK1
        chkAlternateAngle.Checked = m_EpicycloidOrbitTrap.AlternateAngle
        txtLineWidth.Value = CSng(m_EpicycloidOrbitTrap.LineWidth)

        ' Cleared only after all controls are loaded, so a ValueChanged event raised during
        ' loading cannot write partial values back to the trap.
        m_Frozen = False

        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_EpicycloidOrbitTrap.MergeMode = cboMergeMode.SelectedIndex

        m_EpicycloidOrbitTrap.Center = txtCenter.Value
        m_EpicycloidOrbitTrap.Radius = txtRadius.Value
        m_EpicycloidOrbitTrap.Angle = txtAngle.Value
        ' CInt rounds halves to even, so a value of 2.5 becomes 2 and 3.5 becomes 4.
        m_EpicycloidOrbitTrap.Cusps = CInt(txtCusps.Value)
        m_EpicycloidOrbitTrap.Revolutions = CInt(txtRevolutions.Value)
        m_EpicycloidOrbitTrap.Delta = txtDelta.Value
        m_EpicycloidOrbitTrap.Points = CInt(txtPoints.Value)
        m_EpicycloidOrbitTrap.PointStep = CInt(txtPointStep.Value)
        m_EpicycloidOrbitTrap.Curves = CInt(txtCurves.Value)
        m_EpicycloidOrbitTrap.CurveK0 = txtK0.Value
        m_EpicycloidOrbitTrap.CurveK1 = txtK1.Value
        m_EpicycloidOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_EpicycloidOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    Private Sub UpdateEnabled()
        If m_Frozen Then Return
        UpdateData()
        ' For example, Curves = 1 disables these controls and Curves = 2 enables them.
        Dim isOn As Boolean = m_EpicycloidOrbitTrap.Curves > 1
        lblK1.Enabled = isOn
        lblK1Details.Enabled = isOn
        txtK1.Enabled = isOn
        lblMergeMode.Enabled = isOn
        cboMergeMode.Enabled = isOn
    End Sub

    ''' <summary>
    ''' Only txtCurves triggers this write-back. Other edits reach the trap only when UpdateData is
    ''' called.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurves.ValueChanged
        UpdateEnabled()
    End Sub

#Region " IPropertiesEditor Support "

    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        Call UpdateData()
    End Sub

    ''' <summary>
    ''' Every command is ignored.
    ''' </summary>
    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub

#End Region

End Class
End Namespace
