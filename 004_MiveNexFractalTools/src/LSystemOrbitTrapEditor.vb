' Lets the user edit an LSystemOrbitTrap through form controls. Reset loads the trap's values into
' the controls while m_Frozen is set, then clears the flag and calls UpdateEnabled. UpdateEnabled
' writes every control value back into the trap through UpdateData. The Browse button and the
' IPropertiesEditor.UpdateData entry also write back. The path is shown relative to GlobalState
' and stored as a full path.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class LSystemOrbitTrapEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

    Private m_LSystemOrbitTrap As LSystemOrbitTrap
    Private m_ControlSize As System.Drawing.Size

    ''' <summary>
    ''' Starts True so nothing is written back to the trap before Reset has filled the controls.
    ''' </summary>
    Private m_Frozen As Boolean = True

#Region "Public Interface"
    Public Sub New(ByVal label As String, ByVal ot As LSystemOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Reset(label, ot)
    End Sub

#End Region

    Private Sub Reset(ByVal label As String, ByVal ot As LSystemOrbitTrap)
        ' Set again so a repeated Reset cannot trigger UpdateData partway through loading.
        m_Frozen = True

        ' Captures the size at construction time, which IPropertiesEditor.ControlSize returns
        ' unchanged.
        m_ControlSize = Me.Size
        m_LSystemOrbitTrap = ot
        gbMain.Text = label
        txtPath.Text = GlobalState.RelativePathToMyFile(m_LSystemOrbitTrap.Path)
        txtOrder.Value = m_LSystemOrbitTrap.Order
        txtCenter.Value = m_LSystemOrbitTrap.Center
        txtRadius.Value = m_LSystemOrbitTrap.Scale
        txtAngle.Value = m_LSystemOrbitTrap.Angle
        chkReflect.Checked = m_LSystemOrbitTrap.Reflect
        chkAlternateAngle.Checked = m_LSystemOrbitTrap.AlternateAngle
        txtLineWidth.Value = m_LSystemOrbitTrap.LineWidth

        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub UpdateData()
        ' Turns the relative text back into a full path, reversing the conversion done in Reset.
        m_LSystemOrbitTrap.Path = GlobalState.FullPathToMyFile(txtPath.Text)
        m_LSystemOrbitTrap.Order = CType(txtOrder.Value, Integer)
        m_LSystemOrbitTrap.Center = txtCenter.Value
        m_LSystemOrbitTrap.Scale = txtRadius.Value
        m_LSystemOrbitTrap.Angle = txtAngle.Value
        m_LSystemOrbitTrap.Reflect = chkReflect.Checked
        m_LSystemOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_LSystemOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    Private Sub UpdateEnabled()
        ' While frozen, the controls may still hold stale values, so writing them back would
        ' overwrite the trap.
        If m_Frozen Then Exit Sub

        UpdateData()
    End Sub

#Region "Controlling commands"
    Private Sub Browse(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim path As String = ""
        ' The text box and the trap change only when BrowseForFile returns True.
        If GlobalState.BrowseForFile("L-System", "l", path) Then
            txtPath.Text = path
            UpdateEnabled()
        End If
    End Sub
#End Region

#Region "IPropertiesEditor API"
    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub
#End Region
End Class
End Namespace
