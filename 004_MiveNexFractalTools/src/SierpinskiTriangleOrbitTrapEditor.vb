' Presents a Sierpinski triangle orbit trap's settings in form controls and writes edits back to
' that same trap. The constructor builds the controls before Reset fills them. The host then reads
' Control and ControlSize, and calls UpdateData through IPropertiesEditor to copy the control
' values onto the trap.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class SierpinskiTriangleOrbitTrapEditor
    Implements IPropertiesEditor

    Dim m_SierpinskiTriangleOrbitTrap As SierpinskiTriangleOrbitTrap
    Dim m_ControlSize As System.Drawing.Size
    ''' <summary>
    ''' Set to True while Reset loads the controls, then back to False.
    ''' </summary>
    Dim m_Frozen As Boolean = True

    Sub New(ByVal label As String, ByVal ot As SierpinskiTriangleOrbitTrap)
        MyBase.New()
        InitializeComponent()
        Reset(label, ot)
    End Sub

    Private Sub Reset(ByVal label As String, ByVal ot As SierpinskiTriangleOrbitTrap)
        m_Frozen = True

        ' Captured after InitializeComponent, so ControlSize reports the designed size even if the
        ' control is resized later.
        m_ControlSize = Me.Size
        m_SierpinskiTriangleOrbitTrap = ot

        gbMain.Text = label
        txtCenter.Value = m_SierpinskiTriangleOrbitTrap.Center
        txtRadius.Value = CSng(m_SierpinskiTriangleOrbitTrap.Scale)
        txtAngle.Value = CSng(m_SierpinskiTriangleOrbitTrap.Angle)
        txtDepth.Value = CSng(m_SierpinskiTriangleOrbitTrap.Depth)
        chkAlternateAngle.Checked = m_SierpinskiTriangleOrbitTrap.AlternateAngle
        txtLineWidth.Value = CSng(m_SierpinskiTriangleOrbitTrap.LineWidth)

        m_Frozen = False
    End Sub

    Private Sub UpdateData()

        m_SierpinskiTriangleOrbitTrap.Center = txtCenter.Value
        m_SierpinskiTriangleOrbitTrap.Scale = txtRadius.Value
        m_SierpinskiTriangleOrbitTrap.Angle = txtAngle.Value
        ' CShort rounds to the nearest even value on a tie, so a depth of 2.5 becomes 2. Values
        ' outside the Int16 range raise an OverflowException.
        m_SierpinskiTriangleOrbitTrap.Depth = CShort(txtDepth.Value)
        m_SierpinskiTriangleOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_SierpinskiTriangleOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    Private Function Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Control = Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        ControlSize = m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand

    End Sub

End Class
End Namespace
