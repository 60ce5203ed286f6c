' Hosts an editor for one HypocycloidOrbitTrap, which it holds by reference and writes into
' directly. Reset copies each trap property into its input control while m_Frozen is set, then
' unfreezes and calls UpdateEnabled. UpdateEnabled pushes every control value back into the trap
' through UpdateData, and enables the K1 and merge-mode inputs only when more than one curve is
' set. The host reaches the control, its size and UpdateData through IPropertiesEditor.
Namespace MiveNex.FractalTools
Partial Public Class HypocycloidOrbitTrapEditor
    Inherits System.Windows.Forms.UserControl
    Implements MiveNex.Utilities.IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ot As HypocycloidOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, ot)
    End Sub

    Private m_HypocycloidOrbitTrap As HypocycloidOrbitTrap
    Private m_ControlSize As System.Drawing.Size
    ''' <summary>
    ''' Starts True so that a txtCurves change raised during designer initialization, before any
    ''' trap is assigned, returns early in UpdateEnabled.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private Sub Reset(ByVal label As String, ByVal ot As HypocycloidOrbitTrap)
        m_Frozen = True
        ' The size taken here is the value ControlSizeI reports to the host.
        m_ControlSize = Me.Size

        m_HypocycloidOrbitTrap = ot

        gbMain.Text = label

        cboMergeMode.Items.Clear()
        cboMergeMode.Items.AddRange(CurveTrap.MergeModesDescriptors())
        ' The combo index and the MergeModes value are treated as the same number in both
        ' directions, so the descriptor order must match the enum order.
        cboMergeMode.SelectedIndex = m_HypocycloidOrbitTrap.MergeMode

        txtCenter.Value = m_HypocycloidOrbitTrap.Center
        txtRadius.Value = m_HypocycloidOrbitTrap.Radius
        txtAngle.Value = CSng(m_HypocycloidOrbitTrap.Angle)
        txtCusps.Value = CSng(m_HypocycloidOrbitTrap.Cusps)
        txtRevolutions.Value = CSng(m_HypocycloidOrbitTrap.Revolutions)
        txtDelta.Value = m_HypocycloidOrbitTrap.Delta
        txtPoints.Value = CSng(m_HypocycloidOrbitTrap.Points)
        txtPointStep.Value = CSng(m_HypocycloidOrbitTrap.PointStep)
        txtCurves.Value = CSng(m_HypocycloidOrbitTrap.Curves)
        txtK0.Value = m_HypocycloidOrbitTrap.CurveK0
        txtK1.Value = m_HypocycloidOrbitTrap.CurveK1
        chkAlternateAngle.Checked = m_HypocycloidOrbitTrap.AlternateAngle
        txtLineWidth.Value = CSng(m_HypocycloidOrbitTrap.LineWidth)

        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_HypocycloidOrbitTrap.MergeMode = CType(cboMergeMode.SelectedIndex, CurveTrap.MergeModes)
        m_HypocycloidOrbitTrap.Center = txtCenter.Value
        m_HypocycloidOrbitTrap.Radius = txtRadius.Value
        m_HypocycloidOrbitTrap.Angle = txtAngle.Value
        ' CInt rounds to the nearest integer, with halves going to even, so 2.5 stores 2 and 3.5
        ' stores 4.
        m_HypocycloidOrbitTrap.Cusps = CInt(txtCusps.Value)
        m_HypocycloidOrbitTrap.Revolutions = CInt(txtRevolutions.Value)
        m_HypocycloidOrbitTrap.Delta = txtDelta.Value
        m_HypocycloidOrbitTrap.Points = CInt(txtPoints.Value)
        m_HypocycloidOrbitTrap.PointStep = CInt(txtPointStep.Value)
        m_HypocycloidOrbitTrap.Curves = CInt(txtCurves.Value)
        m_HypocycloidOrbitTrap.CurveK0 = txtK0.Value
        m_HypocycloidOrbitTrap.CurveK1 = txtK1.Value
        m_HypocycloidOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_HypocycloidOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    Private Sub UpdateEnabled()
        If m_Frozen Then Return
        ' Writing the data first means the Curves check below reads the value just typed rather
        ' than the old one.
        UpdateData()

        ' For example, Curves = 1 disables K1 and merge mode, while Curves = 2 enables both.
        Dim MultiCurve As Boolean = (m_HypocycloidOrbitTrap.Curves > 1)
        lblK1.Enabled = MultiCurve
        lblK1Details.Enabled = MultiCurve
        txtK1.Enabled = MultiCurve

        lblMergeMode.Enabled = MultiCurve
        cboMergeMode.Enabled = MultiCurve
    End Sub

    ''' <summary>
    ''' Routes txtCurves changes through the freeze check, so the load in Reset writes nothing back
    ''' until it finishes.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurves.ValueChanged
        UpdateEnabled()
    End Sub

#Region " IPropertiesEditor "

    Private Function ControlI() As System.Windows.Forms.Control Implements MiveNex.Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSizeI() As System.Drawing.Size Implements MiveNex.Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub UpdateDataI() Implements MiveNex.Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommandI(ByVal command As MiveNex.Utilities.IPropertiesEditor.CommandType) Implements MiveNex.Utilities.IPropertiesEditor.HandleCommand

    End Sub

#End Region

End Class
End Namespace
