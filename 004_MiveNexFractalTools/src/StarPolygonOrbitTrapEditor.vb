' A WinForms editor binds the settings of one star polygon orbit trap to input controls and writes
' edits straight back into that same trap object. Reset fills the controls while m_Frozen blocks
' change handling, then calls UpdateEnabled. UpdateEnabled copies every control into the trap
' through UpdateData and enables the alternate-angle controls only when the corner style is not
' Hyper. UpdateData also parses the comma-separated vertex step text and rewrites the text box
' whenever an entry is rejected. The host reaches this code through IPropertiesEditor.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class StarPolygonOrbitTrapEditor
    Inherits UserControl
    Implements IPropertiesEditor

    Public Sub New(ByVal label As String, ByVal ot As StarPolygonOrbitTrap)

        InitializeComponent()
        Reset(label, ot)

    End Sub

    Private Sub Reset(ByVal label As String, ByVal ot As StarPolygonOrbitTrap)

        ' Setting SelectedIndex below raises SelectedIndexChanged, so the flag must stay set until
        ' every control is filled, or UpdateData would copy half-loaded values into the trap.
        m_Frozen = True

        ' This size, captured at load time, is what ControlSize later reports to the host.
        m_ControlSize = Size

        m_StarPolygonOrbitTrap = ot

        gbMain.Text = label
        cboCornerStyle.Items.Clear()
        cboCornerStyle.Items.AddRange(CurveTrap.CornerStylesDescriptors())
        ' The combo index equals the enum's integer value, so the descriptor order must match
        ' CornerStyles; UpdateData casts the index back the same way.
        cboCornerStyle.SelectedIndex = CInt(m_StarPolygonOrbitTrap.CornerStyle)

        txtCenter.Value = m_StarPolygonOrbitTrap.Center
        txtRadius.Value = CSng(m_StarPolygonOrbitTrap.Scale)
        txtAngle.Value = CSng(m_StarPolygonOrbitTrap.Angle)
        txtVertexCount.Value = CSng(m_StarPolygonOrbitTrap.VertexCount)
        txtVertexSteps.Text = VertexStepsToString()
        chkAlternateAngle.Checked = m_StarPolygonOrbitTrap.AlternateAngle
        txtLineWidth.Value = CSng(m_StarPolygonOrbitTrap.LineWidth)

        m_Frozen = False

        UpdateEnabled()

    End Sub

    Private Sub UpdateData()

        m_StarPolygonOrbitTrap.Center = txtCenter.Value
        m_StarPolygonOrbitTrap.Scale = txtRadius.Value
        m_StarPolygonOrbitTrap.Angle = txtAngle.Value
        m_StarPolygonOrbitTrap.VertexCount = CInt(txtVertexCount.Value)
        m_StarPolygonOrbitTrap.CornerStyle = CType(cboCornerStyle.SelectedIndex, CurveTrap.CornerStyles)
        m_StarPolygonOrbitTrap.AlternateAngle = chkAlternateAngle.Checked
        m_StarPolygonOrbitTrap.LineWidth = txtLineWidth.Value

        ' Steps are parsed after VertexCount is stored because the parse reads at most VertexCount
        ' entries.
        UpdateVertexSteps()

    End Sub

    Private Sub UpdateEnabled()

        If m_Frozen Then
            Exit Sub
        End If

        UpdateData()

        'angle effects
        lblAlternateAngle.Enabled = Not (m_StarPolygonOrbitTrap.CornerStyle = CurveTrap.CornerStyles.Hyper)
        chkAlternateAngle.Enabled = Not (m_StarPolygonOrbitTrap.CornerStyle = CurveTrap.CornerStyles.Hyper)

    End Sub

    Private Function VertexStepsToString() As String

        Dim i As Integer
        Dim rtn As String = ""

        For i = 0 To m_StarPolygonOrbitTrap.VertexSteps - 1
            ' A nonzero Length counts as True, so a separator goes before each value except the
            ' first.
            If rtn.Length Then
                rtn = rtn & ", "
            End If
            rtn = rtn & m_StarPolygonOrbitTrap.VertexStep(i).ToString
        Next

        Return rtn

    End Function

    Private Sub UpdateVertexSteps()

        Dim fError As Boolean = False
        Dim sError As String = ""

        Dim d As Integer

        'get input string
        Dim s As String = Trim(txtVertexSteps.Text)

        'split it
        Dim Steps() As String = Split(s, ",")

        ' The array is sized to VertexCount, but only the first count slots are valid. With
        ' VertexCount 3 and text "2, 0, x, 5", 2 is kept, 0 and x are rejected, and 5 is never
        ' read, so the result is one step [2].
        Dim StepArr(m_StarPolygonOrbitTrap.VertexCount - 1) As Integer
        Dim i As Integer
        Dim count As Integer = 0

        For i = 0 To m_StarPolygonOrbitTrap.VertexCount - 1
            If i >= Steps.Length Then
                Exit For
            End If

            Try
                d = Integer.Parse(Trim(Steps(i)))
                ' A zero is skipped without advancing count, so later valid steps shift down into
                ' its slot.
                If d = 0 Then
                    sError = "Steps cannot be 0"
                    fError = True
                    Continue For
                End If

                StepArr(count) = d
                count = count + 1

            Catch ex As Exception
                sError = "Bad step value (" & ex.ToString & ")"
                fError = True
            End Try

        Next

        ' With no valid step left, the trap falls back to a single step of 1. The empty message is
        ' set only when no earlier parse error already set one.
        If count < 1 Then
            m_StarPolygonOrbitTrap.VertexSteps = 1
            m_StarPolygonOrbitTrap.VertexStep = New Integer() {1}
            If Not fError Then
                sError = "Vertex Steps cannot be empty"
                fError = True
            End If
        Else
            m_StarPolygonOrbitTrap.VertexSteps = count
            m_StarPolygonOrbitTrap.VertexStep = StepArr
        End If

        ' Rebuilding the text from the stored steps makes the box show exactly what was kept.
        If fError Then
            txtVertexSteps.Text = VertexStepsToString()
        End If

    End Sub

    ''' <summary>
    ''' Both a corner style change and vertex step validation re-run the full write-back, not just
    ''' the enabling logic.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCornerStyle.SelectedIndexChanged, txtVertexSteps.Validate

        UpdateEnabled()

    End Sub

#Region " Properties Editor Functionality "

    Private Function Control() As Windows.Forms.Control Implements IPropertiesEditor.Control
        Return Me
    End Function

    Private Function ControlSize() As System.Drawing.Size Implements IPropertiesEditor.ControlSize
        Return m_ControlSize
    End Function

    Private Sub IPropertiesEditor_UpdateData() Implements IPropertiesEditor.UpdateData
        UpdateData()
    End Sub

    Private Sub HandleCommand(ByVal command As IPropertiesEditor.CommandType) Implements IPropertiesEditor.HandleCommand

        'OK/Cancel commands ignored - caller will store the information

    End Sub

#End Region

    Dim m_StarPolygonOrbitTrap As StarPolygonOrbitTrap
    Dim m_ControlSize As Size
    ''' <summary>
    ''' Starting True keeps events raised inside InitializeComponent from reaching UpdateData before
    ''' Reset has assigned the trap.
    ''' </summary>
    Dim m_Frozen As Boolean = True

End Class

End Namespace
