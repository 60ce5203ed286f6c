' Edits a GearOrbitTrap through the form's input fields and exposes the control to a host through
' IPropertiesEditor. The constructor calls Reset, which copies each trap value into its field
' while the freeze flag is raised, then clears the flag and calls UpdateEnabled to write the field
' values back into the same trap object. UpdateData assigns every field to the trap, rounding
' point and tooth counts to integers.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class GearOrbitTrapEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

#Region "Members"
    Dim m_GearOrbitTrap As GearOrbitTrap
    Dim m_ControlSize As Size
    ''' <summary>
    ''' Starts True so UpdateEnabled does not write back into the trap while Reset is still filling
    ''' the fields.
    ''' </summary>
    Dim m_Frozen As Boolean = True
#End Region

#Region "Constructor"
    Public Sub New(ByVal label As String, ByVal ot As GearOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, ot)
    End Sub
#End Region

#Region "Methods"

    Private Sub Reset(ByVal label As String, ByVal ot As GearOrbitTrap)
        m_Frozen = True
        ' Captures the size right after InitializeComponent, and ControlSize returns this stored
        ' value instead of the current size.
        m_ControlSize = Me.Size
        m_GearOrbitTrap = ot

        gbMain.Text = label
        txtCenter.Value = m_GearOrbitTrap.Center
        txtScale.Value = CSng(m_GearOrbitTrap.Scale)
        txtAngle.Value = CSng(m_GearOrbitTrap.Angle)
        txtPoints.Value = CSng(m_GearOrbitTrap.Points)
        txtTeeth.Value = CSng(m_GearOrbitTrap.Teeth)
        txtTeethSize.Value = m_GearOrbitTrap.TeethSize
        chkAlternateAngle.Checked = m_GearOrbitTrap.AlternateAngle
        txtLineWidth.Value = CSng(m_GearOrbitTrap.LineWidth)
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        m_GearOrbitTrap.Center = txtCenter.Value
        m_GearOrbitTrap.Scale = txtScale.Value
        m_GearOrbitTrap.Angle = txtAngle.Value
        ' CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
        m_GearOrbitTrap.Points = CInt(txtPoints.Value)
        m_GearOrbitTrap.Teeth = CInt(txtTeeth.Value)
        m_GearOrbitTrap.TeethSize = txtTeethSize.Value
        m_GearOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_GearOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    ''' <summary>
    ''' Reset calls this last, so the trap ends up holding the values as read back from the fields.
    ''' </summary>
    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            UpdateData()
        End If
    End Sub
#End Region

#Region "Control interface"
    Private Function Control() As System.Windows.Forms.Control Implements Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    ''' <summary>
    ''' The body is empty, so every command returns with no effect.
    ''' </summary>
    Private Sub HandleCommand(ByVal command As Utilities.IPropertiesEditor.CommandType) Implements Utilities.IPropertiesEditor.HandleCommand
    End Sub
#End Region

End Class
End Namespace
