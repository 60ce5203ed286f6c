' A user control that edits a SpirolateralOrbitTrap in place. Reset copies the trap's settings
' into the form controls while the editor is frozen, then unfreezes it and calls UpdateEnabled.
' UpdateEnabled writes every control value back into the trap and enables the alternate-angle
' option for any corner style except Hyper. A host works with it through IPropertiesEditor, which
' can pull the current field values into the trap at any time.
Imports MiveNex.FractalTools.CurveTrap
Imports MiveNex.ImageTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class SpirolateralOrbitTrapEditor
    Implements IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ot As SpirolateralOrbitTrap)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Reset(label, ot)
    End Sub

    Private m_SpirolateralOrbitTrap As SpirolateralOrbitTrap
    Private m_ControlSize As Size

    ''' <summary>
    ''' Starts True so that change events raised while controls are first filled cannot write
    ''' half-loaded values back into the trap.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Private Sub Reset(ByVal label As String, ByVal ot As SpirolateralOrbitTrap)
        m_Frozen = True
        ' The size is captured before any host layout, so ControlSize reports the designed size.
        m_ControlSize = Me.Size
        m_SpirolateralOrbitTrap = ot
        gbMain.Text = label

        cboCornerStyle.Items.Clear()
        cboCornerStyle.Items.AddRange(CornerStylesDescriptors())
        ' The combo index is used directly as the CornerStyles value, and UpdateData casts it
        ' back. The descriptor list must therefore stay in enum order.
        cboCornerStyle.SelectedIndex = m_SpirolateralOrbitTrap.CornerStyle

        txtCenter.Value = m_SpirolateralOrbitTrap.Center
        txtRadius.Value = m_SpirolateralOrbitTrap.Scale
        txtAngle.Value = m_SpirolateralOrbitTrap.Angle

        txtStepAngle.Value = m_SpirolateralOrbitTrap.TurnAngle
        txtSteps.Value = m_SpirolateralOrbitTrap.Steps
        txtStepSizes.Text = m_SpirolateralOrbitTrap.SizeArrayToString()
        txtReverseSteps.Text = m_SpirolateralOrbitTrap.ReverseArrayToString()
        chkAlternateAngle.Checked = m_SpirolateralOrbitTrap.AlternateAngle
        txtLineWidth.Value = m_SpirolateralOrbitTrap.LineWidth
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_SpirolateralOrbitTrap.Center = txtCenter.Value
        m_SpirolateralOrbitTrap.Scale = txtRadius.Value
        m_SpirolateralOrbitTrap.Angle = txtAngle.Value

        ' CInt rounds half to even, so 2.5 becomes 2.
        m_SpirolateralOrbitTrap.TurnAngle = CInt(txtStepAngle.Value)
        m_SpirolateralOrbitTrap.Steps = CInt(txtSteps.Value)
        ' The trap parses its own step-size and reverse text formats.
        m_SpirolateralOrbitTrap.StepSize = m_SpirolateralOrbitTrap.SizeStringToArray(txtStepSizes.Text)
        m_SpirolateralOrbitTrap.Reverse = m_SpirolateralOrbitTrap.ReverseStringToArray(txtReverseSteps.Text)
        m_SpirolateralOrbitTrap.CornerStyle = CType(cboCornerStyle.SelectedIndex, CornerStyles)
        m_SpirolateralOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_SpirolateralOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            UpdateData()
            ' When Hyper is selected, only the controls are disabled; the checkbox value is still
            ' stored by UpdateData.
            lblAlternateAngle.Enabled = (m_SpirolateralOrbitTrap.CornerStyle <> CornerStyles.Hyper)
            chkAlternateAngle.Enabled = (m_SpirolateralOrbitTrap.CornerStyle <> CornerStyles.Hyper)
        End If
    End Sub

    Private Sub cboCornerStyle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCornerStyle.SelectedIndexChanged
        UpdateEnabled()
    End Sub

    Private Function IPropertiesEditor_Control() As Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function IPropertiesEditor_ControlSize() As Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    ''' <summary>
    ''' No commands are handled.
    ''' </summary>
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub
End Class
End Namespace
