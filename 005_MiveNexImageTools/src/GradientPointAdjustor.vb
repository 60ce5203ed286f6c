' A form that edits a gradient controller's descriptor in place. Initialize copies the
' descriptor's settings into the style combo, checkboxes and numeric boxes. After that, any
' control change goes through ResetController, which writes every control back to the descriptor
' and regenerates its control points. The frozen flag blocks that write-back while the controls
' are still being filled. Style and highlight changes also re-run UpdateEnabled, which greys out
' the highlight, center and shadow controls the chosen style does not support. The hue boxes wrap
' around at the ends of their range instead of stopping.
Imports MiveNex.Utilities
Public Class GradientPointAdjustor
    ''' <summary>
    ''' Together with MaxHueAdjustment this gives an inclusive hue range of -179 to 180, which is
    ''' 360 distinct values.
    ''' </summary>
    Private Const MinHueAdjustment As Integer = -179
    Private Const MaxHueAdjustment As Integer = 180

    Private m_Controller As GradientController
    Private m_Descriptor As GradientDescriptor
    ''' <summary>
    ''' Starts True so that ValueChanged events raised while the designer builds the controls do not
    ''' write to a descriptor that is not yet set.
    ''' </summary>
    Private m_Frozen As Boolean = True
    Public Sub New(ByVal controller As GradientController)
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        Initialize(controller)
    End Sub

    Private Sub Initialize(ByVal controller As GradientController)
        m_Frozen = True
        m_Controller = controller
        ' The descriptor object is held and edited directly, so every change made here lands on
        ' the controller's own descriptor.
        m_Descriptor = m_Controller.Descriptor

        cboGradientStyle.Items.Clear()
        cboGradientStyle.Items.AddRange(GradientDescriptor.GradientStyleDescriptors)
        ' The selected index doubles as the style enum value, so the entries in
        ' GradientStyleDescriptors must stay in enum order; ResetController casts the index back
        ' the same way.
        cboGradientStyle.SelectedIndex = CInt(m_Descriptor.Style)
        chkCenterReflection.Checked = m_Descriptor.CenterReflection
        chkHighlight.Checked = m_Descriptor.Highlight
        numHighlightWidth.Value = CDec(m_Descriptor.HighlightWidth)
        numHighlightPower.Value = CDec(m_Descriptor.HighlightPower)
        numCenterLocation.Value = CDec(m_Descriptor.CenterLocation)
        numBaseHueAdjustment.Value = CDec(m_Descriptor.BaseHueAdjustment)
        ' The limits sit one step past the wrap range on each side (-180 and 181), so a box can
        ' step past an end and let WrapHue jump to the other end; for example, stepping up from
        ' 180 to 181 becomes -179.
        numBaseHueAdjustment.Minimum = CDec(-MaxHueAdjustment)
        numBaseHueAdjustment.Maximum = CDec(MaxHueAdjustment + 1)
        numBaseSaturationAdjustment.Value = CDec(m_Descriptor.BaseSaturationAdjustment)
        numBaseLightnessAdjustment.Value = CDec(m_Descriptor.BaseLightnessAdjustment)
        numShadowHueAdjustment.Value = CDec(m_Descriptor.ShadowHueAdjustment)
        numShadowHueAdjustment.Minimum = CDec(-MaxHueAdjustment)
        numShadowHueAdjustment.Maximum = CDec(MaxHueAdjustment + 1)
        numShadowSaturationAdjustment.Value = CDec(m_Descriptor.ShadowSaturationAdjustment)
        numShadowLightnessAdjustment.Value = CDec(m_Descriptor.ShadowLightnessAdjustment)
        ' Unfrozen only after every control holds the descriptor's value, so from here on each
        ' user edit writes all values back.
        m_Frozen = False
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Reads the style from the descriptor, not from the combo box, so it shows the new style only
    ''' after ResetController has stored the combo selection.
    ''' </summary>
    Private Sub UpdateEnabled()

        'Disable minor regions that depend on some other flag
        Dim gStyle As GradientDescriptor.GradientStyle = m_Descriptor.Style

        'Highlight OK
        Dim highlight As Boolean = GradientDescriptor.GradientStyleDescriptors()( _
            CInt(gStyle)).HighlightOk
        lblHighlight.Enabled = highlight
        chkHighlight.Enabled = highlight
        ' The width and power controls need both a style that allows highlights and the highlight
        ' box to be checked.
        lblHighlightWidth.Enabled = highlight AndAlso chkHighlight.Checked
        lblHighlightWidthDetails.Enabled = highlight AndAlso chkHighlight.Checked
        numHighlightWidth.Enabled = highlight AndAlso chkHighlight.Checked
        lblHighlightPower.Enabled = highlight AndAlso chkHighlight.Checked
        lblHighlightPowerDetails.Enabled = highlight AndAlso chkHighlight.Checked
        numHighlightPower.Enabled = highlight AndAlso chkHighlight.Checked

        'Center Location OK
        Dim center As Boolean = GradientDescriptor.GradientStyleDescriptors()( _
            CInt(gStyle)).CenterOk
        lblCenterLocation.Enabled = center
        lblCenterLocationDetails.Enabled = center
        numCenterLocation.Enabled = center
        lblCenterReflection.Enabled = center
        chkCenterReflection.Enabled = center

        'Shadow OK
        Dim shadow As Boolean = GradientDescriptor.GradientStyleDescriptors()( _
            CInt(gStyle)).ShadowOk
        lblShadowHueAdjustment.Enabled = shadow
        lblShadowHueAdjustmentDetails.Enabled = shadow
        numShadowHueAdjustment.Enabled = shadow
        lblShadowSaturationAdjustment.Enabled = shadow
        lblShadowSaturationAdjustmentDetails.Enabled = shadow
        numShadowSaturationAdjustment.Enabled = shadow
        lblShadowLightnessAdjustment.Enabled = shadow
        lblShadowLightnessAdjustmentDetails.Enabled = shadow
        numShadowLightnessAdjustment.Enabled = shadow
    End Sub

    Private Sub ResetController()
        ' Ignores the change events raised while Initialize is filling the controls.
        If m_Frozen Then Exit Sub
        m_Descriptor.Style = CType(cboGradientStyle.SelectedIndex, GradientDescriptor.GradientStyle)
        ' CInt rounds the decimal control values to whole numbers before storing them.
        m_Descriptor.CenterLocation = CInt(numCenterLocation.Value)
        m_Descriptor.CenterReflection = chkCenterReflection.Checked
        m_Descriptor.Highlight = chkHighlight.Checked
        m_Descriptor.HighlightWidth = CInt(numHighlightWidth.Value)
        m_Descriptor.HighlightPower = CInt(numHighlightPower.Value)
        m_Descriptor.BaseHueAdjustment = CInt(numBaseHueAdjustment.Value)
        m_Descriptor.BaseSaturationAdjustment = CInt(numBaseSaturationAdjustment.Value)
        m_Descriptor.BaseLightnessAdjustment = CInt(numBaseLightnessAdjustment.Value)
        m_Descriptor.ShadowHueAdjustment = CInt(numShadowHueAdjustment.Value)
        m_Descriptor.ShadowSaturationAdjustment = CInt(numShadowSaturationAdjustment.Value)
        m_Descriptor.ShadowLightnessAdjustment = CInt(numShadowLightnessAdjustment.Value)
        ' Runs only after every field has been assigned, so the points are built from one
        ' consistent set of settings.
        m_Descriptor.GenerateControlPoints()
    End Sub

    Private Sub WrapHue(ByVal sender As Object, ByVal e As EventArgs) Handles numBaseHueAdjustment.ValueChanged, numShadowHueAdjustment.ValueChanged
        Dim valueBox As NumericUpDownEx = DirectCast(sender, NumericUpDownEx)
        Dim value As Integer = CInt(valueBox.Value)
        ' Setting Value raises ValueChanged again, and that nested call, with the value now in
        ' range, is the one that runs ResetController.
        If value > MaxHueAdjustment Then
            valueBox.Value = CDec(MinHueAdjustment)
        ElseIf value < MinHueAdjustment Then
            valueBox.Value = CDec(MaxHueAdjustment)
        Else
            ResetController()
        End If
    End Sub

    ''' <summary>
    ''' The descriptor must be updated before UpdateEnabled reads its style, which is why the two
    ''' calls come in this order.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As EventArgs) Handles cboGradientStyle.SelectedIndexChanged, chkHighlight.CheckedChanged
        ResetController()
        UpdateEnabled()
    End Sub

    Private Sub OtherValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numHighlightWidth.ValueChanged, chkCenterReflection.CheckedChanged, numCenterLocation.ValueChanged, numBaseLightnessAdjustment.ValueChanged, numBaseSaturationAdjustment.ValueChanged, numShadowLightnessAdjustment.ValueChanged, numShadowSaturationAdjustment.ValueChanged, numHighlightPower.ValueChanged
        ResetController()
    End Sub

    Private Sub ResetColors(ByVal sender As Object, ByVal e As EventArgs) Handles cmdResetColors.Click
        ' The dialog receives the descriptor's count and colors; the points are rebuilt only when
        ' it closes with OK, and the dialog is disposed either way.
        Dim dlg As New ColorBrowser(m_Descriptor.Count, m_Descriptor.Colors)
        If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            ResetController()
        End If
        dlg.Dispose()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHelp.Click
        ' Opens the help page through CommonTools, given a path relative to the documentation set.
        CommonTools.OpenDocumentation("appwin\adjgrd.htm")
    End Sub
End Class
