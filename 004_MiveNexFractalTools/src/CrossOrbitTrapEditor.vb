' Provides a Windows Forms editor for a cross orbit trap's center, hyper flag, radius, angle and
' line width. Reset fills the controls from the trap and brackets that loading with the m_Frozen
' flag. UpdateData copies the control values back into the same trap object, and it runs only when
' the properties host calls the interface's UpdateData. HandleCommand ignores every command.
Namespace MiveNex.FractalTools
Public Class CrossOrbitTrapEditor
    Implements Utilities.IPropertiesEditor

    Private m_CrossOrbitTrap As CrossOrbitTrap
    Private m_ControlSize As Size
    Private m_Frozen As Boolean = True

    ' Creates an editor for the given orbit trap.  Edits changes directly on
    ' this object, so caller should clone?
    Public Sub New(ByVal label As String, ByVal ot As CrossOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, ot)
    End Sub

    Private Sub Reset(ByVal label As String, ByVal ot As CrossOrbitTrap)
        m_Frozen = True
        ' Reset runs after InitializeComponent, so this records the designed size that ControlSize
        ' later reports to the host.
        m_ControlSize = Me.Size
        ' The trap is kept by reference, so UpdateData writes straight into the caller's object.
        m_CrossOrbitTrap = ot

        gbMain.Text = label

        txtCenter.Value = m_CrossOrbitTrap.Center
        chkHyper.Checked = m_CrossOrbitTrap.Hyper
        txtRadius.Value = m_CrossOrbitTrap.Radius
        txtAngle.Value = m_CrossOrbitTrap.Angle
        txtLineWidth.Value = m_CrossOrbitTrap.LineWidth

        m_Frozen = False
    End Sub

    ''' <summary>
    ''' Copies each field back in the same order that Reset reads them, with no range checks applied
    ''' here.
    ''' </summary>
    Private Sub UpdateData()
        m_CrossOrbitTrap.Center = txtCenter.Value
        m_CrossOrbitTrap.Hyper = chkHyper.Checked
        m_CrossOrbitTrap.Radius = txtRadius.Value
        m_CrossOrbitTrap.Angle = txtAngle.Value
        m_CrossOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    ''' <summary>
    ''' The editor itself is the control the host places.
    ''' </summary>
    Private Function Control() As System.Windows.Forms.Control Implements Utilities.IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements Utilities.IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements Utilities.IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub IPropertiesEditor_HandleCommand(ByVal command As Utilities.IPropertiesEditor.CommandType) Implements Utilities.IPropertiesEditor.HandleCommand
    End Sub
End Class
End Namespace
