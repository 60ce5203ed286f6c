' Presents a dialog for editing one integer percent adjustment per attractor, each from -100 to
' 100, starting from the controller's current array. Initialize copies the controller's values
' into m_Value. Reset then builds one label and one NumericTextBox per entry inside gbox. Changing
' txtCount first reads the boxes back into m_Value, then resizes the array and rebuilds the rows.
' Only OK hands m_Value and m_Count back to the controller, and Cancel leaves the controller
' untouched.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class AdjustAttractorOpacity

    Public Sub New(ByVal controller As OrbitalController)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call below.
        Initialize(controller)
    End Sub

    ''' <summary>
    ''' Layout is in pixels. Rows start at yStart and step down by yDelta, and each row has a label
    ''' at xLabel and a number box at xNumber, both dy high.
    ''' </summary>
    Const yStart As Integer = 24
    Const yDelta As Integer = 32
    Const xPad As Integer = 8
    Const yPad As Integer = 8
    Const dy As Integer = 21
    Const xLabel As Integer = 8
    Const dxLabel As Integer = 80
    Const xNumber As Integer = 96
    Const dxNumber As Integer = 80
    Const xDetails As Integer = 184
    Const dxDetails As Integer = 200

    Private m_Controller As OrbitalController
    Private m_NumericTextBox() As NumericTextBox
    ''' <summary>
    ''' Working copy of the adjustments, which is Nothing when m_Count is 0 and otherwise holds
    ''' exactly m_Count entries.
    ''' </summary>
    Private m_Value() As Integer = Nothing
    Private m_Count As Integer = 0
    ''' <summary>
    ''' Set while the code itself writes txtCount, so txtCount_ValueChanged does not treat that
    ''' write as a user edit.
    ''' </summary>
    Private m_Frozen As Boolean = False

    Private Sub Initialize(ByVal controller As OrbitalController)
        m_Controller = controller

        m_Count = m_Controller.AttractorOpacityAdjustmentCount

        If (m_Count <> 0) Then
            ReDim m_Value(m_Count - 1)
            ' The values are copied into a new array, so edits stay local until OK is pressed.
            Array.Copy(m_Controller.AttractorOpacityAdjustment, m_Value, m_Count)
        End If

        m_Frozen = True
        txtCount.Value = m_Count
        m_Frozen = False

        Reset()
    End Sub

    Private Sub Reset()
        Dim n As Integer
        Dim y As Integer = yStart
        Dim x As Control

        SuspendLayout()

        ' Old rows are detached, stripped of their tooltips and disposed before new ones are made;
        ' when gbox has no controls yet, this array is empty.
        Dim old(gbox.Controls.Count - 1) As Control
        gbox.Controls.CopyTo(old, 0)
        gbox.Controls.Clear()
        For Each x In old
            Me.ToolTip.SetToolTip(x, Nothing)
            x.Dispose()
        Next x
        ' With m_Count at 0 this gives an empty array, so UpdateValues loops zero times.
        ReDim m_NumericTextBox(m_Count - 1)

        For n = 0 To m_Count - 1
            x = LabelControl(CStr(n), y)
            gbox.Controls.Add(x)

            x = NumberControl(m_Value(n), y)
            Me.ToolTip.SetToolTip(x, _
                  String.Format("Opacity adjustment for attractor {0}, given as a percent decrease(-)/increase(+). Range: -100 to 100.", _
                                n))
            gbox.Controls.Add(x)
            m_NumericTextBox(n) = CType(x, NumericTextBox)
            y += yDelta
        Next n

        ' The group box grows to fit the rows; for example, 3 rows leave y at 24 + 3*32 = 120,
        ' giving a height of 128.
        gbox.Size = New System.Drawing.Size(gbox.Width, y + yPad)

        ResumeLayout()
    End Sub

    Private Function LabelControl(ByVal caption As String, ByVal y As Integer) As Control
        Dim label As New System.Windows.Forms.Label

        label.Location = New Point(xLabel, y)
        label.Size = New Size(dxLabel, dy)
        label.TextAlign = ContentAlignment.MiddleRight
        label.AutoEllipsis = True
        label.Text = caption & ":"

        Return label
    End Function

    Private Function NumberControl(ByVal value As Integer, ByVal y As Integer) As Control
        Dim numericTextBox As New NumericTextBox

        numericTextBox.Location = New Point(xNumber, y)
        numericTextBox.Size = New Size(dxNumber, dy)
        numericTextBox.IntegerValue = True
        numericTextBox.AllowMinValue = True
        numericTextBox.AllowMaxValue = True
        numericTextBox.MinValue = -100
        numericTextBox.MaxValue = 100
        numericTextBox.DefaultValue = 0
        numericTextBox.Value = value

        Return numericTextBox
    End Function

    Private Sub UpdateValues()
        Dim n As Integer

        For n = 0 To m_Count - 1
            ' Relies on m_NumericTextBox and m_Value both having m_Count entries, which Reset and
            ' txtCount_ValueChanged keep in step.
            m_Value(n) = m_NumericTextBox(n).Value
        Next n
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        UpdateValues()

        m_Controller.ResetAttractorOpacityAdjustment(m_Value, m_Count)

        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        CommonTools.OpenDocumentation("program\orbctr.htm")
    End Sub

    Private Sub txtCount_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCount.ValueChanged
        If Not m_Frozen Then
            ' This must run before m_Count changes, because it reads the boxes that were built for
            ' the old count.
            UpdateValues()
            m_Count = txtCount.Value
            If (m_Count = 0) Then
                m_Value = Nothing
            Else
                ' Preserve keeps the existing entries; shrinking drops the tail and growing adds
                ' zeros.
                ReDim Preserve m_Value(m_Count - 1)
            End If
            Reset()
        End If
    End Sub
End Class
End Namespace
