Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class TriangleOrbitTrapEditor
    Implements IPropertiesEditor

    Private m_TriangleOrbitTrap As TriangleOrbitTrap
    Private m_ControlSize As Size


    Public Sub New(ByVal label As String, ByVal ot As TriangleOrbitTrap)
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Reset(label, ot)
    End Sub
    Private m_Frozen As Boolean = True
    Private Sub Reset(ByVal label As String, ByVal ot As TriangleOrbitTrap)
        m_Frozen = True
        m_ControlSize = Me.Size
        m_TriangleOrbitTrap = ot

        gbMain.Text = label
        cboCornerStyle.Items.Clear()
        cboCornerStyle.Items.AddRange(CurveTrap.CornerStylesDescriptors())
        cboCornerStyle.SelectedIndex = m_TriangleOrbitTrap.CornerStyle
        txtCenter.Value = m_TriangleOrbitTrap.Center
        txtRadius.Value = CSng(m_TriangleOrbitTrap.Scale)
        txtAngle.Value = CSng(m_TriangleOrbitTrap.Angle)
        txtVertexA.Value = m_TriangleOrbitTrap.VertexA
        txtVertexB.Value = m_TriangleOrbitTrap.VertexB
        txtVertexC.Value = m_TriangleOrbitTrap.VertexC
        chkAlternateAngle.Checked = m_TriangleOrbitTrap.AlternateAngle
        txtLineWidth.Value = CSng(m_TriangleOrbitTrap.LineWidth)

        m_Frozen = False

        UpdateEnabled()
    End Sub
    Private Sub UpdateData()
        m_TriangleOrbitTrap.Center = txtCenter.Value
        m_TriangleOrbitTrap.Scale = txtRadius.Value
        m_TriangleOrbitTrap.Angle = txtAngle.Value

        m_TriangleOrbitTrap.VertexA = txtVertexA.Value
        m_TriangleOrbitTrap.VertexB = txtVertexB.Value
        m_TriangleOrbitTrap.VertexC = txtVertexC.Value

        m_TriangleOrbitTrap.CornerStyle = CType(cboCornerStyle.SelectedIndex, CurveTrap.CornerStyles)
        m_TriangleOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_TriangleOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub
    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            UpdateData()

            lblAlternateAngle.Enabled = m_TriangleOrbitTrap.CornerStyle <> CurveTrap.CornerStyles.Hyper
            chkAlternateAngle.Enabled = m_TriangleOrbitTrap.CornerStyle <> CurveTrap.CornerStyles.Hyper
        End If
    End Sub
    Private Sub cboCornerStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCornerStyle.SelectedIndexChanged
        UpdateEnabled()
    End Sub

    Private Function IPropertiesEditor_Control() As Control Implements IPropertiesEditor.Control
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
