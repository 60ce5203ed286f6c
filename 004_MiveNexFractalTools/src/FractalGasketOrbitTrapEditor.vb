' Edits a FractalGasketOrbitTrap through a group of controls and exposes that editor through
' IPropertiesEditor. The constructor builds the controls, then Reset copies the trap's values into
' them. Nothing is written back until the host calls UpdateData, which copies every control value
' onto the held trap. The host also gets the control itself and the size recorded when the values
' were loaded.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class FractalGasketOrbitTrapEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

#Region " Private Fields "
    Private m_FractalGasketOrbitTrap As FractalGasketOrbitTrap
    Private m_ControlSize As Size
    ''' <summary>
    ''' Stays True from construction until Reset has finished filling the controls.
    ''' </summary>
    Private m_Frozen As Boolean = True
#End Region

#Region "Constructors"

    Public Sub New(ByVal label As String, ByVal ot As FractalGasketOrbitTrap)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Reset(label, ot)
    End Sub

#End Region

#Region " Private Methods "
    Private Sub Reset(ByVal label As String, ByVal ot As FractalGasketOrbitTrap)
        m_Frozen = True

        ' Taken after InitializeComponent has sized the control, so ControlSize reports the
        ' designed size.
        m_ControlSize = Me.Size
        m_FractalGasketOrbitTrap = ot
        gbMain.Text = label
        txtCenter.Value = m_FractalGasketOrbitTrap.Center
        ' The radius box holds the trap's Scale value.
        txtRadius.Value = m_FractalGasketOrbitTrap.Scale
        txtAngle.Value = m_FractalGasketOrbitTrap.Angle
        txtOrder.Value = m_FractalGasketOrbitTrap.Order
        txtDepth.Value = m_FractalGasketOrbitTrap.Depth
        chkFill.Checked = m_FractalGasketOrbitTrap.Fill
        chkAlternateAngle.Checked = m_FractalGasketOrbitTrap.AlternateAngle
        txtLineWidth.Value = m_FractalGasketOrbitTrap.LineWidth
        ' Cleared only after every control has been filled.
        m_Frozen = False
    End Sub

    Private Sub UpdateData()
        m_FractalGasketOrbitTrap.Center = txtCenter.Value
        m_FractalGasketOrbitTrap.Scale = txtRadius.Value
        m_FractalGasketOrbitTrap.Angle = txtAngle.Value
        ' CInt rounds to the nearest integer with halves going to even, so 2.5 becomes 2 and 3.5
        ' becomes 4.
        m_FractalGasketOrbitTrap.Order = CInt(txtOrder.Value)
        m_FractalGasketOrbitTrap.Depth = CInt(txtDepth.Value)
        m_FractalGasketOrbitTrap.Fill = chkFill.Checked
        m_FractalGasketOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_FractalGasketOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub
#End Region

#Region " IPropertiesEditor Members "

    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    ''' <summary>
    ''' Writes into the trap held since Reset.
    ''' </summary>
    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub

#End Region
End Class
End Namespace
