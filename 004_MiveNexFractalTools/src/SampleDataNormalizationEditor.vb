' Binds a SampleDataNormalizer's method and per-region descriptor settings to the form's controls
' and draws the current region's transfer curve. Reset loads the normalizer and fills the lists.
' ResetMethod picks the region list and starting region. ResetRegion copies that region's
' descriptor into the controls, and UpdateData writes the controls back. m_Frozen is raised during
' every load so that change events fired by programmatic assignments return early instead of
' writing half-loaded control values back into the normalizer.
Namespace MiveNex.FractalTools
Public Class SampleDataNormalizationEditor

#Region " Form and Control Data "

    Private m_Normalizer As SampleDataNormalizer
    ''' <summary>
    ''' Drawing area inside pic, 2 pixels smaller than the control in each dimension; set in Reset.
    ''' </summary>
    Private m_ImageSize As Geometry.PointI
    ''' <summary>
    ''' Region number, not combo index, whose descriptor the controls show; RegionToIndex and
    ''' IndexToRegion convert between the two.
    ''' </summary>
    Private m_Region As Integer
    Private m_IsClassicNormalizer As Boolean
    ''' <summary>
    ''' Starts True so that events raised before the first Reset, while m_Normalizer is still
    ''' Nothing, return at once.
    ''' </summary>
    Private m_Frozen As Boolean = True


#End Region

#Region " Update Form and UI "

    Public Sub Reset(ByVal normalizer As SampleDataNormalizer, Optional ByVal isClassicNormalizer As Boolean = False)
        m_Frozen = True

        m_Normalizer = normalizer
        m_IsClassicNormalizer = isClassicNormalizer
        m_Region = 0
        gbNormalization.Text = normalizer.DataType & " Normalization"
        cboMethod.Items.Clear()
        cboTransferFunction.Items.Clear()

        cboMethod.Items.AddRange(SampleDataNormalizer.NormalizationMethodDescriptors())
        cboTransferFunction.Items.AddRange(TransferFunction.TransferFunctionTypeDescriptors())

        ' Method is used directly as a list index, so the descriptor order must match the method
        ' values.
        cboMethod.SelectedIndex = m_Normalizer.Method

        m_ImageSize.X = pic.Size.Width - 2
        m_ImageSize.Y = pic.Size.Height - 2

        ' Must be cleared before UpdateEnabled, which returns immediately while frozen.
        m_Frozen = False
        ResetMethod()
        UpdateEnabled()
    End Sub

    Private Sub ResetMethod()
        m_Frozen = True

        cboRegion.Items.Clear()
        ' Separate normalization starts on region 1 with the region list enabled. Joint
        ' normalization starts on region 2 with the list locked. Any other method adds no items
        ' and keeps the previous m_Region.
        Select Case m_Normalizer.Method
            Case SampleDataNormalizer.NormalizationMethod.InsideAndOutsideSeparately
                cboRegion.Items.AddRange(SampleDataNormalizer.RegionDescriptorsInsideOutside())
                cboRegion.Enabled = True
                ResetRegion(1)
            Case SampleDataNormalizer.NormalizationMethod.InsideAndOutsideTogether
                cboRegion.Items.AddRange(SampleDataNormalizer.RegionDescriptorsAll())
                cboRegion.Enabled = False
                ResetRegion(2)
        End Select
        cboRegion.SelectedIndex = m_Normalizer.RegionToIndex(m_Region)

        ' A classic normalizer's method cannot be changed from this editor.
        cboMethod.Enabled = m_IsClassicNormalizer = False

        m_Frozen = False
    End Sub

    Private Sub ResetRegion(ByVal region As Integer)
        m_Frozen = True
        m_Region = region

        cboTransferFunction.SelectedIndex = m_Normalizer.Descriptor(m_Region).TransferFunction
        chkMinCutoffValue.Checked = m_Normalizer.Descriptor(m_Region).MinCutoffValueActive
        chkMaxCutoffValue.Checked = m_Normalizer.Descriptor(m_Region).MaxCutoffValueActive
        chkMinCutoffIsPercentile.Checked = m_Normalizer.Descriptor(m_Region).MinCutoffValueIsPercentile
        chkMaxCutoffIsPercentile.Checked = m_Normalizer.Descriptor(m_Region).MaxCutoffValueIsPercentile
        txtMinCutoffValue.Value = m_Normalizer.Descriptor(m_Region).MinCutoffValue
        txtMaxCutoffValue.Value = m_Normalizer.Descriptor(m_Region).MaxCutoffValue
        chkExcludeZero.Checked = m_Normalizer.Descriptor(m_Region).ExcludeZeroValue

        ' The slider holds a percentage form of the power; UpdateData converts back with
        ' PercentToPower using the same 0.25 argument.
        sdrPower.Value = TransferFunction.PowerToPercent(m_Normalizer.Descriptor(m_Region).TransferFunction, _
                                                         m_Normalizer.Descriptor(m_Region).TransferPower, 0.25)
        chkApplyHistogramEqualization.Checked = m_Normalizer.Descriptor(m_Region).ApplyHistogramEqualization

        m_Frozen = False
    End Sub

    ''' <summary>
    ''' Writes only into the descriptor of the current m_Region, so callers must run it before
    ''' m_Region changes, as the region and method handlers do.
    ''' </summary>
    Public Sub UpdateData()
        m_Normalizer.Method = cboMethod.SelectedIndex
        m_Normalizer.Descriptor(m_Region).MinCutoffValueActive = chkMinCutoffValue.Checked
        m_Normalizer.Descriptor(m_Region).MaxCutoffValueActive = chkMaxCutoffValue.Checked
        m_Normalizer.Descriptor(m_Region).MinCutoffValueIsPercentile = chkMinCutoffIsPercentile.Checked
        m_Normalizer.Descriptor(m_Region).MaxCutoffValueIsPercentile = chkMaxCutoffIsPercentile.Checked
        m_Normalizer.Descriptor(m_Region).MinCutoffValue = txtMinCutoffValue.Value
        m_Normalizer.Descriptor(m_Region).MaxCutoffValue = txtMaxCutoffValue.Value
        m_Normalizer.Descriptor(m_Region).ExcludeZeroValue = chkExcludeZero.Checked
        m_Normalizer.Descriptor(m_Region).ApplyHistogramEqualization = chkApplyHistogramEqualization.Checked
        m_Normalizer.Descriptor(m_Region).TransferFunction = cboTransferFunction.SelectedIndex
        ' Runs after TransferFunction is stored, so the slider percentage is converted for the
        ' newly selected function type.
        m_Normalizer.ResetTransferPower(m_Region, TransferFunction.PercentToPower(m_Normalizer.Descriptor(m_Region).TransferFunction, _
                                                                                   sdrPower.Value, 0.25))
    End Sub

    ''' <summary>
    ''' Saves the controls first, then sets enabled states. When wantLimiters is True (classic
    ''' normalizer on region 1), the cutoff, exclude-zero and equalization controls are disabled.
    ''' Percentile boxes and value fields are enabled only while their cutoff is active. Power
    ''' controls are enabled only for a non-linear transfer function.
    ''' </summary>
    Private Overloads Sub UpdateEnabled()
        If m_Frozen Then Return
        UpdateData()

        Dim wantLimiters As Boolean = (m_IsClassicNormalizer AndAlso m_Region = 1)
        With m_Normalizer
            lblMinCutoffValue.Enabled = wantLimiters = False
            chkMinCutoffValue.Enabled = wantLimiters = False
            lblMaxCutoffValue.Enabled = wantLimiters = False
            chkMaxCutoffValue.Enabled = wantLimiters = False
            chkMinCutoffIsPercentile.Enabled = (wantLimiters = False AndAlso .Descriptor(m_Region).MinCutoffValueActive)
            chkMaxCutoffIsPercentile.Enabled = (wantLimiters = False AndAlso .Descriptor(m_Region).MaxCutoffValueActive)
            txtMinCutoffValue.Enabled = (wantLimiters = False AndAlso .Descriptor(m_Region).MinCutoffValueActive)
            txtMaxCutoffValue.Enabled = (wantLimiters = False AndAlso .Descriptor(m_Region).MaxCutoffValueActive)
        End With
        lblExcludeZero.Enabled = wantLimiters = False

        chkExcludeZero.Enabled = wantLimiters = False
        lblApplyHistogramEqualization.Enabled = wantLimiters = False
        chkApplyHistogramEqualization.Enabled = wantLimiters = False

        Dim wantPower As Boolean
        With m_Normalizer
            wantPower = (.Descriptor(m_Region).TransferFunction <> TransferFunction.TransferFunctionType.Linear)
        End With
        lblPower.Enabled = wantPower
        sdrPower.Enabled = wantPower

        ' Triggers pic_Paint so the curve is redrawn from the descriptor just saved.
        pic.Invalidate()

    End Sub

    ''' <summary>
    ''' Only these four controls refresh state immediately; the other controls' values reach the
    ''' normalizer at the next UpdateData.
    ''' </summary>
    Private Overloads Sub UpdateEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cboTransferFunction.SelectedIndexChanged, sdrPower.ValueChanged, chkMaxCutoffValue.CheckedChanged, chkMinCutoffValue.CheckedChanged
        If m_Frozen Then Return
        UpdateEnabled()
    End Sub

    Private Sub cboRegion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRegion.SelectedIndexChanged
        If m_Frozen Then Return
        ' Saves the old region before ResetRegion overwrites the controls with the new region's
        ' values.
        UpdateData()
        ResetRegion(m_Normalizer.IndexToRegion(cboRegion.SelectedIndex))
        UpdateEnabled()
    End Sub


    Private Sub cboMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMethod.SelectedIndexChanged
        If m_Frozen Then Return
        ' Stores the new method index so that ResetMethod reads it from m_Normalizer.Method.
        UpdateData()
        ResetMethod()
        UpdateEnabled()
    End Sub

    Private Sub pic_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pic.Paint
        If m_Frozen Then Return
        UpdateImage(e.Graphics)
    End Sub

    ''' <summary>
    ''' Draws the transfer curve, one point per pixel column: input 0..1 left to right, output 0..1
    ''' bottom to top.
    ''' </summary>
    Private Sub UpdateImage(ByVal g As Graphics)
        ' Example: with m_ImageSize of 200 by 100, x = 0 maps to input 0 and x = 199 to input 1.
        ' An output v of 0.5 gives y = CInt(99 * 0.5) = 50, because CInt rounds 49.5 to even.
        Dim points(m_ImageSize.X - 1) As Point
        For x As Integer = 0 To m_ImageSize.X - 1
            Dim v As Double = TransferFunction.Transform(x / (m_ImageSize.X - 1), m_Normalizer.Descriptor(m_Region).TransferFunction, m_Normalizer.Descriptor(m_Region).TransferPower)
            points(x) = New Point(x, CInt((m_ImageSize.Y - 1) * (1 - v)))
        Next
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.DrawLines(Pens.Black, points)
    End Sub

#End Region

End Class
End Namespace
