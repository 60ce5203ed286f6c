' Edits an IsogonalPolygonOrbitTrap through Windows Forms controls. Reset loads the trap's values
' into the controls while m_Frozen is set, then calls UpdateLimits. UpdateLimits copies the
' controls back into the trap through UpdateData, derives the upper bounds for the set index and
' shape values from the vertex count, clamps to them, and enables controls by shape count and
' corner style. After Reset, each relevant control change reruns UpdateLimits through the event
' handler. The IPropertiesEditor members return this control, the size captured in Reset, and a
' plain UpdateData.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class IsogonalPolygonOrbitTrapEditor
    Implements IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ot As IsogonalPolygonOrbitTrap)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Reset(label, ot)
    End Sub

    ''' <summary>
    ''' Pairs the text shown in the vertex-count combo box with its integer value; the combo box
    ''' displays the ToString result.
    ''' </summary>
    Private Class VertexCountDescriptor
        Public Text As String
        Public Value As Integer

        Public Sub New(ByVal text As String, ByVal value As Integer)
            Me.Text = text
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Private Function VertexCountDescriptors() As VertexCountDescriptor()
        ' As a Static local in an instance method, the array is built once per editor on first
        ' use. Every value is 2 more than a multiple of 4, so the set-count formula in
        ' UpdateLimits divides evenly, giving 1 to 7 sets.
        Static descriptors As VertexCountDescriptor() = { _
            New VertexCountDescriptor("6", 6), _
            New VertexCountDescriptor("10", 10), _
            New VertexCountDescriptor("14", 14), _
            New VertexCountDescriptor("18", 18), _
            New VertexCountDescriptor("22", 22), _
            New VertexCountDescriptor("26", 26), _
            New VertexCountDescriptor("30", 30) _
            }
        Return descriptors
    End Function

    ''' <summary>
    ''' Linear search. An unlisted count falls back to index 0 (6 vertices), and the next UpdateData
    ''' writes 6 back into the trap.
    ''' </summary>
    Private Function VertexCountIndex(ByVal count As Integer) As Integer
        For i As Integer = 0 To VertexCountDescriptors.Length - 1
            If VertexCountDescriptors(i).Value = count Then
                Return i
            End If
        Next i
        Return 0
    End Function

    Private Sub Reset(ByVal label As String, ByVal ot As IsogonalPolygonOrbitTrap)
        ' Keeps the change handlers idle while controls are filled one by one, so a half-loaded
        ' form is never copied into the trap.
        m_Frozen = True
        m_ControlSize = Size

        m_IsogonalPolygonOrbitTrap = ot

        gbMain.Text = label

        cboMergeMode.Items.Clear()
        cboCornerStyle.Items.Clear()
        cboVertexCount.Items.Clear()

        cboMergeMode.Items.AddRange(CurveTrap.MergeModesDescriptors)
        cboCornerStyle.Items.AddRange(CurveTrap.CornerStylesDescriptors)
        cboVertexCount.Items.AddRange(VertexCountDescriptors)

        ' Assumes each enum value equals the position of its descriptor in the matching descriptor
        ' list.
        cboMergeMode.SelectedIndex = CType(m_IsogonalPolygonOrbitTrap.MergeMode, Integer)
        cboCornerStyle.SelectedIndex = CType(m_IsogonalPolygonOrbitTrap.CornerStyle, Integer)
        cboVertexCount.SelectedIndex = VertexCountIndex(m_IsogonalPolygonOrbitTrap.VertexCount)

        txtCenter.Value = m_IsogonalPolygonOrbitTrap.Center
        txtRadius.Value = CType(m_IsogonalPolygonOrbitTrap.Scale, Single)
        txtAngle.Value = CType(m_IsogonalPolygonOrbitTrap.Angle, Single)
        txtShapeCount.Value = CType(m_IsogonalPolygonOrbitTrap.Count, Single)
        txtB.Value = CType(m_IsogonalPolygonOrbitTrap.B, Single)
        txtC0.Value = m_IsogonalPolygonOrbitTrap.C0
        txtC1.Value = m_IsogonalPolygonOrbitTrap.C1

        chkAlternateAngle.Checked = m_IsogonalPolygonOrbitTrap.AlternateAngle

        txtLineWidth.Value = CType(m_IsogonalPolygonOrbitTrap.LineWidth, Single)

        ' Unfreezing first lets the single UpdateLimits call below apply bounds and enabled states
        ' for the loaded values.
        m_Frozen = False

        UpdateLimits()
    End Sub

    Private Sub UpdateData()
        m_IsogonalPolygonOrbitTrap.Center = txtCenter.Value
        m_IsogonalPolygonOrbitTrap.Scale = txtRadius.Value
        m_IsogonalPolygonOrbitTrap.Angle = txtAngle.Value
        m_IsogonalPolygonOrbitTrap.MergeMode = CType(cboMergeMode.SelectedIndex, CurveTrap.MergeModes)
        m_IsogonalPolygonOrbitTrap.CornerStyle = CType(cboCornerStyle.SelectedIndex, CurveTrap.CornerStyles)
        ' Needs a valid selection; an index of -1 would fail the array lookup.
        m_IsogonalPolygonOrbitTrap.VertexCount = VertexCountDescriptors(cboVertexCount.SelectedIndex).Value
        ' CType from Single to Integer rounds to the nearest whole number, with ties going to
        ' even, rather than truncating.
        m_IsogonalPolygonOrbitTrap.Count = CType(txtShapeCount.Value, Integer)
        m_IsogonalPolygonOrbitTrap.B = CType(txtB.Value, Integer)
        m_IsogonalPolygonOrbitTrap.C0 = txtC0.Value
        m_IsogonalPolygonOrbitTrap.C1 = txtC1.Value
        m_IsogonalPolygonOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_IsogonalPolygonOrbitTrap.LineWidth = txtLineWidth.Value
    End Sub

    Private Sub UpdateLimits()
        ' Refreshes the trap from the controls first, so the bounds below use the vertex count
        ' just chosen.
        UpdateData()

        Dim oldSelectedShape As Integer = m_IsogonalPolygonOrbitTrap.B

        ' Example: 14 vertices gives (14 - 2) \ 4 = 3 sets and a shape limit of 14 / 4 = 3.5.
        Dim newMaxSet As Integer = (m_IsogonalPolygonOrbitTrap.VertexCount - 2) \ 4
        Dim newMaxShape As Single = m_IsogonalPolygonOrbitTrap.VertexCount / 4.0F

        lblDescriptionB.Text = String.Format("Which set to use (1 <= index <= {0})", newMaxSet)
        lblDescriptionC0.Text = String.Format("Shape of first polygon (0 <= shape <= {0})", newMaxShape)
        lblDescriptionC1.Text = String.Format("Shape of last polygon (0 <= shape <= {0})", newMaxShape)

        ' Only upper bounds are enforced. A clamped value is written to both the trap and its
        ' control so the two stay equal.
        If m_IsogonalPolygonOrbitTrap.B > newMaxSet Then
            m_IsogonalPolygonOrbitTrap.B = newMaxSet
            txtB.Value = CType(m_IsogonalPolygonOrbitTrap.B, Single)
        End If
        If m_IsogonalPolygonOrbitTrap.C0 > newMaxShape Then
            m_IsogonalPolygonOrbitTrap.C0 = newMaxShape
            txtC0.Value = m_IsogonalPolygonOrbitTrap.C0
        End If
        If m_IsogonalPolygonOrbitTrap.C1 > newMaxShape Then
            m_IsogonalPolygonOrbitTrap.C1 = newMaxShape
            txtC1.Value = m_IsogonalPolygonOrbitTrap.C1
        End If

        ' The last-polygon shape and merge mode are disabled unless more than one shape is drawn.
        Dim enabled As Boolean = (m_IsogonalPolygonOrbitTrap.Count > 1)
        lblDescriptionC1.Enabled = enabled
        lblC1.Enabled = enabled
        txtC1.Enabled = enabled
        lblMergeMode.Enabled = enabled
        cboMergeMode.Enabled = enabled

        ' The alternate-angle option is disabled for the Hyper corner style.
        chkAlternateAngle.Enabled = (m_IsogonalPolygonOrbitTrap.CornerStyle <> CurveTrap.CornerStyles.Hyper)
    End Sub

    Private Sub UpdateLimits(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtB.ValueChanged, txtC0.ValueChanged, txtC1.ValueChanged, txtShapeCount.ValueChanged, _
            cboVertexCount.SelectedIndexChanged, cboCornerStyle.SelectedIndexChanged, cboMergeMode.SelectedIndexChanged
        ' Ignores events raised while Reset is loading values.
        If Not m_Frozen Then
            UpdateLimits()
        End If
    End Sub

    Private m_IsogonalPolygonOrbitTrap As IsogonalPolygonOrbitTrap
    Private m_ControlSize As Drawing.Size
    ''' <summary>
    ''' Starts True so change events raised during InitializeComponent are ignored until Reset
    ''' finishes.
    ''' </summary>
    Private m_Frozen As Boolean = True

#Region " IPropertiesEditor Implementation "

    Private Function IPropertiesEditor_Control() As System.Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function IPropertiesEditor_ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        ' Returns the size recorded at the start of Reset.
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    ''' <summary>
    ''' Every command is ignored by this editor.
    ''' </summary>
    Private Sub IPropertiesEditor_HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand
    End Sub

#End Region

End Class
End Namespace
