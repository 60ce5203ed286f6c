' Lets the user set up a gradient and writes the choices back into the descriptor taken from the
' given controller. The constructor fills the controls from that descriptor while the frozen flag
' holds off the enable logic. After that, style and highlight changes re-run the enable logic so
' that only settings the chosen style supports stay active. OK first opens a color browser for the
' chosen count, and only if that is accepted copies the control values into the descriptor and
' regenerates its control points. Cancel closes without touching the descriptor.
Imports MiveNex.Utilities

Partial Public Class GradientPointGenerator
    Inherits System.Windows.Forms.Form

#Region " Consts "

    Private Const MinHueAdjustment As Integer = -179
    Private Const MaxHueAdjustment As Integer = 180

#End Region

#Region " Constructors "

    Public Sub New(ByVal controller As GradientController)
        MyBase.New()

        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

        Initialize(controller)
    End Sub

#End Region

#Region " Private Variables "

    Private m_Controller As GradientController

    Private m_Descriptor As GradientDescriptor

    ''' <summary>
    ''' Starts True so that the handler calls fired while Initialize loads the controls skip
    ''' UpdateEnabled. It is cleared once every value is in place.
    ''' </summary>
    Private m_Frozen As Boolean = True

#End Region

#Region "Private Methods "

    Private Sub Initialize(ByVal controller As GradientController)
        m_Frozen = True

        m_Controller = controller

        m_Descriptor = m_Controller.Descriptor


        'Populate controls
        'Don't change following order (used as indicies)
        cboGradientStyle.Items.Clear()
        cboGradientStyle.Items.AddRange(GradientDescriptor.GradientStyleDescriptors())
        ' The style value doubles as the list index, which is why UpdateEnabled and cmdOk_Click
        ' cast SelectedIndex straight back to GradientStyle.
        cboGradientStyle.SelectedIndex = m_Descriptor.Style

        chkCenterReflection.Checked = m_Descriptor.CenterReflection
        chkHighlight.Checked = m_Descriptor.Highlight
        numHighlightWidth.Value = m_Descriptor.HighlightWidth
        numHighlightPower.Value = m_Descriptor.HighlightPower

        numCount.Value = m_Descriptor.Count
        numCount.Minimum = 1
        numCount.Maximum = 20

        numCenterLocation.Value = m_Descriptor.CenterLocation

        ' These limits sit one step past the wrap constants so the spinner can reach 181 or -180,
        ' which WrapHue then turns into -179 or 180.
        numShadowHueAdjustment.Value = m_Descriptor.ShadowHueAdjustment
        numShadowHueAdjustment.Minimum = -180
        numShadowHueAdjustment.Maximum = 181
        numShadowSaturationAdjustment.Value = m_Descriptor.ShadowSaturationAdjustment
        numShadowLightnessAdjustment.Value = m_Descriptor.ShadowLightnessAdjustment

        ' Unfreeze only after all controls are loaded, then compute the enabled state once for the
        ' final values.
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Private Sub UpdateEnabled()
        If m_Frozen Then Return

        Dim resizingOk As Boolean

        Dim gradientStyle As GradientDescriptor.GradientStyle = CType(cboGradientStyle.SelectedIndex, GradientDescriptor.GradientStyle)

        ' Highlight detail controls need both a style that allows highlighting and the Highlight
        ' box checked.
        resizingOk = GradientDescriptor.GradientStyleDescriptors()(gradientStyle).HighlightOk
        lblHighlight.Enabled = resizingOk
        chkHighlight.Enabled = resizingOk
        lblHighlightWidth.Enabled = resizingOk AndAlso chkHighlight.Checked
        lblHighlightWidthDetails.Enabled = resizingOk AndAlso chkHighlight.Checked
        numHighlightWidth.Enabled = resizingOk AndAlso chkHighlight.Checked
        lblHighlightPower.Enabled = resizingOk AndAlso chkHighlight.Checked
        lblHighlightPowerDetails.Enabled = resizingOk AndAlso chkHighlight.Checked
        numHighlightPower.Enabled = resizingOk AndAlso chkHighlight.Checked

        resizingOk = GradientDescriptor.GradientStyleDescriptors()(gradientStyle).CenterOk
        lblCenterLocation.Enabled = resizingOk
        lblCenterLocationDetails.Enabled = resizingOk
        numCenterLocation.Enabled = resizingOk

        ' Center reflection follows the same CenterOk flag as center location.
        lblCenterReflection.Enabled = resizingOk
        chkCenterReflection.Enabled = resizingOk

        resizingOk = GradientDescriptor.GradientStyleDescriptors()(gradientStyle).ShadowOk
        lblShadowHueAdjustment.Enabled = resizingOk
        lblShadowHueAdjustmentDetails.Enabled = resizingOk
        numShadowHueAdjustment.Enabled = resizingOk
        lblShadowSaturationAdjustment.Enabled = resizingOk
        lblShadowSaturationAdjustmentDetails.Enabled = resizingOk
        numShadowSaturationAdjustment.Enabled = resizingOk
        lblShadowLightnessAdjustment.Enabled = resizingOk
        lblShadowLightnessAdjustmentDetails.Enabled = resizingOk
        numShadowLightnessAdjustment.Enabled = resizingOk
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Dim count As Integer = Convert.ToInt32(numCount.Value)

        ' Nothing is written to the descriptor unless the color browser is accepted, so declining
        ' it leaves this form open and the descriptor unchanged.
        If ChooseColors(count) Then
            m_Descriptor.Style = CType(cboGradientStyle.SelectedIndex, GradientDescriptor.GradientStyle)
            m_Descriptor.Count = Convert.ToInt32(numCount.Value)
            m_Descriptor.CenterLocation = Convert.ToInt32(numCenterLocation.Value)
            m_Descriptor.CenterReflection = chkCenterReflection.Checked
            m_Descriptor.Highlight = chkHighlight.Checked
            m_Descriptor.HighlightWidth = Convert.ToInt32(numHighlightWidth.Value)
            m_Descriptor.HighlightPower = Convert.ToInt32(numHighlightPower.Value)
            ' Base adjustments have no controls on this form and are reset to zero on every
            ' accepted edit.
            m_Descriptor.BaseHueAdjustment = 0
            m_Descriptor.BaseSaturationAdjustment = 0
            m_Descriptor.BaseLightnessAdjustment = 0
            m_Descriptor.ShadowHueAdjustment = Convert.ToInt32(numShadowHueAdjustment.Value)
            m_Descriptor.ShadowSaturationAdjustment = Convert.ToInt32(numShadowSaturationAdjustment.Value)
            m_Descriptor.ShadowLightnessAdjustment = Convert.ToInt32(numShadowLightnessAdjustment.Value)
            ' Called only after all properties are assigned, so the points are built from the new
            ' settings.
            m_Descriptor.GenerateControlPoints()

            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function ChooseColors(ByVal count As Integer) As Boolean
        Dim colorBrowser As New ColorBrowser(count, m_Descriptor.Colors)
        Dim result As Boolean = (colorBrowser.ShowDialog(Me) = DialogResult.OK)
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here
        ' after its result has been read.
        colorBrowser.Dispose()

        Return result
    End Function

    Private Sub WrapHue(ByVal sender As Object, ByVal e As System.EventArgs) Handles numShadowHueAdjustment.ValueChanged
        Dim numericUpDown As NumericUpDownEx = CType(sender, NumericUpDownEx)
        Dim value As Integer = Convert.ToInt32(numericUpDown.Value)

        ' Worked example: stepping up from 180 gives 181, which becomes -179, and stepping down
        ' from -179 gives -180, which becomes 180. Assigning Value raises ValueChanged again, but
        ' the new value is in range, so nothing more changes.
        If value > MaxHueAdjustment Then
            numericUpDown.Value = MinHueAdjustment
        ElseIf value < MinHueAdjustment Then
            numericUpDown.Value = MaxHueAdjustment
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for style and highlight changes. While m_Frozen is set, the call returns at
    ''' once.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboGradientStyle.SelectedIndexChanged, chkHighlight.CheckedChanged
        UpdateEnabled()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' Opens the help page for this dialog through the shared utility.
        CommonTools.OpenDocumentation("appwin\newgrd.htm")
    End Sub

#End Region

End Class
