' Lets a RectangleOrbitTrap be edited through form controls as an IPropertiesEditor. Reset loads
' the trap's values into the controls while m_Frozen is set. The interface's UpdateData writes the
' control values back into that same trap object, and ControlSize reports the size recorded during
' Reset.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class RectangleOrbitTrapEditor
    Inherits System.Windows.Forms.UserControl
    Implements IPropertiesEditor

    ' Fields
    Private m_RectangleOrbitTrap As RectangleOrbitTrap
    Private m_ControlSize As System.Drawing.Size
    Private m_Frozen As Boolean = True

    ' Methods
    Public Sub New(ByVal label As String, ByVal ot As RectangleOrbitTrap)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Reset(label, ot)
    End Sub


    ' Methods
    Private Sub Reset(ByVal label As String, ByVal ot As RectangleOrbitTrap)
        m_Frozen = True

        ' Save the original control size
        m_ControlSize = Me.Size
        m_RectangleOrbitTrap = ot

        gbMain.Text = label

        cboCornerStyle.Items.Clear()
        cboCornerStyle.Items.AddRange(RectangleOrbitTrap.CornerStylesDescriptors())
        ' CornerStyle is used as the list index, so the order of CornerStylesDescriptors must
        ' match the CornerStyle numbering.
        cboCornerStyle.SelectedIndex = m_RectangleOrbitTrap.CornerStyle

        txtCenter.Value = m_RectangleOrbitTrap.Center
        txtSizeX.Value = m_RectangleOrbitTrap.Size.X
        txtSizeY.Value = m_RectangleOrbitTrap.Size.Y
        txtAngle.Value = m_RectangleOrbitTrap.Angle
        txtLineWidth.Value = m_RectangleOrbitTrap.LineWidth

        m_Frozen = False
    End Sub

    Private Sub UpdateData()
        m_RectangleOrbitTrap.Center = txtCenter.Value
        m_RectangleOrbitTrap.Size.X = txtSizeX.Value
        m_RectangleOrbitTrap.Size.Y = txtSizeY.Value
        m_RectangleOrbitTrap.Angle = txtAngle.Value
        ' SelectedIndex goes back as the corner style, the reverse of the mapping in Reset.
        m_RectangleOrbitTrap.CornerStyle = cboCornerStyle.SelectedIndex
        m_RectangleOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub
End Class
End Namespace
