' Shows a histogram of a fractal's sample data and lets the user pick the data normalizer, the
' region, the transfer function and its power, and the min/max cutoffs. Construction calls Reset,
' which binds the fractal and sets which controls are enabled. Each FractalChanged event from that
' fractal rebuilds the normalizer lists and the histogram. Every settings control funnels into
' ResetHistogram and then UpdateEnabled. The m_Frozen flag suppresses those handlers while code
' repopulates combo boxes, and closing only hides the form unless the owner has set OwnerClosing.
Option Explicit On 

Imports System.ComponentModel
Imports MiveNex.FractalTools
Imports MiveNex.Utilities
Imports MiveNex.Geometry

''' <summary>
''' Displays detailed information about fractal point samples
''' </summary>
''' 
Public Class FractalDataInformation
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Reset must run after InitializeComponent because it fills cboScale, sets sdrPower and sets
    ''' control Enabled states, so the controls have to exist first.
    ''' </summary>
    Public Sub New(ByVal f As Fractal)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Reset(f)

    End Sub

#End Region

    'Current fractal
    Private WithEvents m_Fractal As Fractal

    ' Fractal data type currently processed
    Private m_FractalType As Fractal.FractalType = Fractal.FractalType.Classic

    ' Subject data normalizers
    Private m_ClassicNormalizers() As SampleDataNormalizer
    ''' <summary>
    ''' Holds the list from the fractal's Orbital.ActiveNormalizers, and it is Nothing after
    ''' ClearHistogram; UpdateEnabled treats Nothing as "no data" and disables everything.
    ''' </summary>
    Private m_OrbitalNormalizers() As OrbitalSampleNormalizer

    ' Current subject data normalizer
    Private m_ClassicNormalizer As SampleDataNormalizer
    ''' <summary>
    ''' At most one of m_ClassicNormalizer and m_OrbitalNormalizer is set at a time, because each
    ''' ResetCurrentNormalizer overload clears the other one and ClearHistogram clears both.
    ''' </summary>
    Private m_OrbitalNormalizer As OrbitalSampleNormalizer

    ' Current normalization method
    Private m_CurrentMethod As SampleDataNormalizer.NormalizationMethod

    ' Current image is an index, not a value
    Private m_IsIndex As Boolean = False

    ' Owner is closing
    '
    Private m_OwnerClosing As Boolean = False
    ' Owner has finished initializing
    '
    Private m_Initialized As Boolean = False
    ' Ignore change events during clean-up
    '
    Private m_Frozen As Boolean = False

    ''' <summary>
    ''' The owner sets this before shutting down so that OnClosing lets the close go through, and so
    ''' that the change handlers stop rebuilding the histogram.
    ''' </summary>
    <Browsable(False)> _
    Public Property OwnerClosing() As Boolean
        Get
            Return m_OwnerClosing
        End Get
        Set(ByVal Value As Boolean)
            m_OwnerClosing = Value
        End Set
    End Property
    ' Block close if owner is not closing
    '
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' While the owner stays open, a close request only hides the form and cancels, so the
        ' instance, its settings and its fractal binding survive to be shown again.
        If m_OwnerClosing Then
            MyBase.OnClosing(e)
        Else
            Hide()
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Reset dialog box
    ''' </summary>
    ''' 
    Public Sub Reset(ByVal f As Fractal)
        ' Initialize dialog?
        '
        If Not m_Initialized Then
            ' Clearing and refilling cboScale and setting sdrPower raise change events whose
            ' handler calls ResetHistogram, which reads m_Fractal. m_Fractal is not assigned yet
            ' on the first call, so the handlers must stay frozen.
            m_Frozen = True
            cboScale.Items.Clear()
            ' ResetHistogram casts cboScale.SelectedIndex straight to TransferFunctionType, so the
            ' order of these descriptors is what maps each list item to a function type.
            cboScale.Items.AddRange(TransferFunction.TransferFunctionTypeDescriptors)
            cboScale.SelectedIndex = 0
            sdrPower.Value = 20
            m_Initialized = True
            m_Frozen = False
        End If

        ' Switch to the specified fractal
        '
        m_Fractal = f
        ' Assigning the WithEvents field moves the FractalChanged subscription to the new fractal.
        ' Reset does not rebuild the histogram itself; that happens on the fractal's next
        ' FractalChanged event.
        UpdateEnabled()

    End Sub
    ''' <summary>
    ''' Lookup normalizer index from normalizer
    ''' </summary>
    ''' 
    Private Function LookupNormalizerIndex(ByVal normalizer As SampleDataNormalizer) As Integer

        ' Handle common corner cases
        '
        If m_ClassicNormalizers IsNot Nothing AndAlso normalizer IsNot Nothing Then

            ' Look for the current normalization
            '
            For index As Integer = 0 To m_ClassicNormalizers.Length - 1
                ' Matching uses object identity (Is), not equality. If the fractal returns a fresh
                ' array of new instances, the lookup fails and returns 0, so the first normalizer
                ' becomes current. The same happens when the current normalizer is Nothing.
                If normalizer Is m_ClassicNormalizers(index) Then
                    Return index
                End If
            Next index

        End If

        ' Look up failed, return zero
        '
        Return 0

    End Function
    ''' <summary>
    ''' Same identity search over the orbital list, with the same fallback to index 0 when the list
    ''' or the normalizer is Nothing or no entry matches.
    ''' </summary>
    Private Function LookupNormalizerIndex(ByVal normalizer As OrbitalSampleNormalizer) As Integer

        ' Handle common corner cases
        '
        If m_OrbitalNormalizers IsNot Nothing AndAlso normalizer IsNot Nothing Then

            ' Look for the current normalization
            '
            For index As Integer = 0 To m_OrbitalNormalizers.Length - 1
                If normalizer Is m_OrbitalNormalizers(index) Then
                    Return index
                End If
            Next index

        End If

        ' Look up failed, return zero
        '
        Return 0

    End Function
    ''' <summary>
    ''' Update form state for new fractal
    ''' </summary>
    ''' 
    Private Sub UpdateEnabled()
        ' A Classic or Orbital fractal whose normalizer array is Nothing, and the LSystem type, fall
        ' through to the disable-all block below. Any other type returns and leaves the controls
        ' as they were.
        Select Case m_Fractal.Type

            ' For classic data, flag is False when the current normalizer yields indices. That
            ' disables region, cutoffs and exclude-zero, because only the region-free percentile
            ' overload applies to them.
            Case Fractal.FractalType.Classic

                ' Update enabled
                '
                If m_ClassicNormalizers IsNot Nothing Then

                    ' Check if working with ids
                    Dim flag As Boolean = Not m_IsIndex

                    ' Set enabled flags
                    cboType.Enabled = True
                    cboRegion.Enabled = flag
                    cboScale.Enabled = True
                    sdrPower.Enabled = True
                    chkMinCutoffValue.Enabled = flag
                    ' A cutoff text box and its percentile check box are usable only while the
                    ' matching cutoff check box is ticked. This is why the check boxes'
                    ' CheckedChanged events also re-run UpdateEnabled.
                    txtMinCutoffValue.Enabled = flag AndAlso chkMinCutoffValue.Checked
                    chkMinCutoffIsPercentile.Enabled = flag AndAlso chkMinCutoffValue.Checked
                    chkMaxCutoffValue.Enabled = flag
                    txtMaxCutoffValue.Enabled = flag AndAlso chkMaxCutoffValue.Checked
                    chkMaxCutoffIsPercentile.Enabled = flag AndAlso chkMaxCutoffValue.Checked
                    chkExcludeZero.Enabled = flag
                    chkShowPointSelector.Enabled = True
                    histogram.Enabled = True
                    Return

                End If

            ' The orbital path always disables region and exclude-zero, because ResetHistogram's
            ' orbital histogram.Reset call takes neither a region nor an exclude-zero flag.
            Case Fractal.FractalType.Orbital

                ' Update enabled
                '
                If m_OrbitalNormalizers IsNot Nothing Then

                    ' Set enabled flags
                    cboType.Enabled = True
                    cboRegion.Enabled = False
                    cboScale.Enabled = True
                    sdrPower.Enabled = True
                    chkMinCutoffValue.Enabled = True
                    txtMinCutoffValue.Enabled = chkMinCutoffValue.Checked
                    chkMinCutoffIsPercentile.Enabled = chkMinCutoffValue.Checked
                    chkMaxCutoffValue.Enabled = True
                    txtMaxCutoffValue.Enabled = chkMaxCutoffValue.Checked
                    chkMaxCutoffIsPercentile.Enabled = chkMaxCutoffValue.Checked
                    chkExcludeZero.Enabled = False
                    chkShowPointSelector.Enabled = True
                    histogram.Enabled = True
                    Return

                End If

            ' This empty case leaves the Select without returning, so LSystem fractals reach the
            ' disable-all block below.
            Case Fractal.FractalType.LSystem

            Case Else
                Return

        End Select

        ' Disable other settings
        '
        cboType.Enabled = False
        cboRegion.Enabled = False
        cboScale.Enabled = False
        sdrPower.Enabled = False
        chkMinCutoffValue.Enabled = False
        txtMinCutoffValue.Enabled = False
        chkMinCutoffIsPercentile.Enabled = False
        chkMaxCutoffValue.Enabled = False
        txtMaxCutoffValue.Enabled = False
        chkMaxCutoffIsPercentile.Enabled = False
        chkExcludeZero.Enabled = False
        chkShowPointSelector.Enabled = False
        histogram.Enabled = False

    End Sub
    ''' <summary>
    ''' Update classic fractal histogram
    ''' </summary>
    ''' 
    Private Sub UpdateClassicHistogram()

        ' Get current data
        '
        If m_Fractal.IsValid AndAlso m_Fractal.SamplesOk Then

            ' Initialize selectors
            '
            m_ClassicNormalizers = m_Fractal.ActiveNormalizers()
            ' A Nothing or empty list both fall through to ClearHistogram, so the form never
            ' indexes an empty array at the lookup below.
            If m_ClassicNormalizers IsNot Nothing Then
                If m_ClassicNormalizers.Length <> 0 Then

                    ' Set current data type
                    '
                    Dim currentNormalizer As Integer = LookupNormalizerIndex(m_ClassicNormalizer)
                    ' This must run before ResetHistogram, which reads m_ClassicNormalizer and
                    ' cboRegion.SelectedIndex. Setting cboType.SelectedIndex below does not
                    ' trigger ResetHistogramType, because FractalChanged has set m_Frozen.
                    ResetCurrentNormalizer(m_ClassicNormalizers(currentNormalizer))

                    ' Add data values
                    cboType.Items.Clear()
                    ' The combo items are the normalizer objects themselves in array order, so
                    ' cboType.SelectedIndex can index m_ClassicNormalizers directly in
                    ' ResetHistogramType.
                    cboType.Items.AddRange(m_ClassicNormalizers)
                    cboType.SelectedIndex = currentNormalizer

                    ' Initialize display
                    ResetHistogram()

                    ' Returning here skips ClearHistogram, which only runs when the fractal has no
                    ' valid samples or no active normalizers.
                    Return

                End If
            End If

        End If

        ' Invalid data available
        '
        ClearHistogram()

    End Sub
    ''' <summary>
    ''' Update orbital fractal histogram
    ''' </summary>
    ''' 
    Private Sub UpdateOrbitalHistogram()

        ' Get current data
        '
        If m_Fractal.IsValid AndAlso m_Fractal.SamplesOk Then

            ' Initialize selectors
            '
            m_OrbitalNormalizers = m_Fractal.Orbital.ActiveNormalizers()
            If m_OrbitalNormalizers IsNot Nothing Then
                If m_OrbitalNormalizers.Length <> 0 Then

                    ' Set current data type
                    '
                    Dim currentNormalizer As Integer = LookupNormalizerIndex(m_OrbitalNormalizer)
                    ' Orbital counterpart of the classic path: first pick the current normalizer,
                    ' then fill cboType in array order, then rebuild the histogram.
                    ResetCurrentNormalizer(m_OrbitalNormalizers(currentNormalizer))

                    ' Add data values
                    cboType.Items.Clear()
                    cboType.Items.AddRange(m_OrbitalNormalizers)
                    cboType.SelectedIndex = currentNormalizer

                    ' Initialize display
                    ResetHistogram()

                    Return

                End If
            End If

        End If

        ' Invalid data available
        '
        ClearHistogram()

    End Sub
    ''' <summary>
    ''' Clear histogram and disable fields
    ''' </summary>
    ''' 
    Private Sub ClearHistogram()
        ' Clearing both lists and both current normalizers makes UpdateEnabled disable every
        ' control. A later LookupNormalizerIndex then falls back to 0, and the next classic
        ' ResetCurrentNormalizer rebuilds the region list.
        m_ClassicNormalizers = Nothing
        m_OrbitalNormalizers = Nothing
        m_ClassicNormalizer = Nothing
        m_OrbitalNormalizer = Nothing

        cboType.Items.Clear()
        cboRegion.Items.Clear()
        histogram.Reset()
        lblRange.Text = ""
    End Sub
    ''' <summary>
    ''' Set current data normalizer
    ''' </summary>
    ''' 
    Private Sub ResetCurrentNormalizer(ByVal normalizer As SampleDataNormalizer)

        ' Check if changing normalization method
        '
        If m_ClassicNormalizer Is Nothing OrElse normalizer.Method <> m_CurrentMethod Then
            ' Fill in selected normalizer
            '
            cboRegion.Items.Clear()
            ' The region list is rebuilt only when there was no classic normalizer or the
            ' normalization method changed. Switching between normalizers that share a method
            ' keeps the user's region selection. The chosen method then decides which region
            ' descriptor set is listed.
            Select Case normalizer.Method

                Case SampleDataNormalizer.NormalizationMethod.InsideAndOutsideSeparately
                    cboRegion.Items.AddRange(SampleDataNormalizer.RegionDescriptorsInsideOutside)

                Case SampleDataNormalizer.NormalizationMethod.InsideAndOutsideTogether
                    cboRegion.Items.AddRange(SampleDataNormalizer.RegionDescriptorsAll)

            End Select

            ' Set default region
            cboRegion.SelectedIndex = 0

            ' Set current method
            m_CurrentMethod = normalizer.Method

        End If

        ' Set current test
        m_IsIndex = normalizer.IsIndex
        ' Setting m_IsIndex here is what UpdateEnabled and ResetHistogram use to choose between
        ' index-style and value-style controls and percentile calls.
        m_ClassicNormalizer = normalizer
        m_OrbitalNormalizer = Nothing

    End Sub
    ''' <summary>
    ''' Set current data normalizer
    ''' </summary>
    ''' 
    Private Sub ResetCurrentNormalizer(ByVal normalizer As OrbitalSampleNormalizer)
        ' Orbital data has no regions, so the region list is emptied. Clearing m_ClassicNormalizer
        ' forces the region list to be rebuilt the next time a classic normalizer becomes current.
        cboRegion.Items.Clear()
        m_OrbitalNormalizer = normalizer
        m_ClassicNormalizer = Nothing
    End Sub
    ''' <summary>
    ''' Fractal configuration has changed
    ''' </summary>
    ''' 
    Private Sub FractalChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Fractal.FractalChanged
        ' Freezing stops the cboType and cboRegion change events raised while the lists are
        ' refilled from re-entering ResetHistogramType or ResetHistogram mid-update.
        m_Frozen = True

        Select Case m_Fractal.Type

            Case Fractal.FractalType.Classic
                UpdateClassicHistogram()

            Case Fractal.FractalType.Orbital
                UpdateOrbitalHistogram()

            Case Fractal.FractalType.LSystem
                ' Cannot accommodate data
                ClearHistogram()

        End Select

        ' Unfreeze before UpdateEnabled so that the enabled states reflect the lists and m_IsIndex
        ' just rebuilt.
        m_Frozen = False
        UpdateEnabled()

    End Sub
    ''' <summary>
    ''' Reset histogram
    ''' </summary>
    ''' 
    Private Sub ResetHistogram()

        ' These extremes stand for "no cutoff": when a cutoff check box is unticked, the histogram
        ' receives the full Double range for that bound.
        Dim maxValue As Double = Double.MaxValue
        Dim minValue As Double = Double.MinValue
        Select Case m_Fractal.Type

            Case Fractal.FractalType.Classic

                ' Get normalizer settings
                '
                Dim region As SampleDataNormalizer.Region = CType(m_ClassicNormalizer.IndexToRegion(cboRegion.SelectedIndex), SampleDataNormalizer.Region)
                Dim excludeZero As Boolean = chkExcludeZero.Checked

                ' Get cutoff values
                '
                If chkMinCutoffValue.Checked Then
                    If chkMinCutoffIsPercentile.Checked Then
                        ' Index data uses the percentile overload without a region or
                        ' exclude-zero, matching the controls that UpdateEnabled disables for
                        ' index data.
                        If m_IsIndex Then
                            minValue = m_ClassicNormalizer.PercentileValue(txtMinCutoffValue.Value)
                        Else
                            minValue = m_ClassicNormalizer.PercentileValue(region, excludeZero, txtMinCutoffValue.Value)
                        End If
                    Else
                        ' With percentile unticked, the text box value is used directly as the
                        ' cutoff value rather than as a percentile.
                        minValue = txtMinCutoffValue.Value
                    End If
                End If
                If chkMaxCutoffValue.Checked Then
                    If chkMaxCutoffIsPercentile.Checked Then
                        If m_IsIndex Then
                            maxValue = m_ClassicNormalizer.PercentileValue(txtMaxCutoffValue.Value)
                        Else
                            maxValue = m_ClassicNormalizer.PercentileValue(region, excludeZero, txtMaxCutoffValue.Value)
                        End If
                    Else
                        maxValue = txtMaxCutoffValue.Value
                    End If
                End If

                ' Create normalizer
                '
                Dim function_ As TransferFunction.TransferFunctionType = CType(cboScale.SelectedIndex, TransferFunction.TransferFunctionType)
                ' PercentToPower turns the slider value (20 by default) into the transfer-function
                ' power for the chosen function type before the histogram is rebuilt.
                histogram.Reset(m_ClassicNormalizer, region, function_, TransferFunction.PercentToPower(function_, sdrPower.Value, 0.25), minValue, maxValue, chkExcludeZero.Checked)
                ' The label shows the histogram's own resulting MinValue and MaxValue, not the
                ' requested cutoffs. The Single conversion shortens the printed digits.
                lblRange.Text = CSng(histogram.MinValue).ToString & " to " & CSng(histogram.MaxValue).ToString

            ' Orbital cutoffs use the single-argument percentile call, since this data type has no
            ' region or exclude-zero setting.
            Case Fractal.FractalType.Orbital

                ' Get cutoff values
                '
                If chkMinCutoffValue.Checked Then
                    If chkMinCutoffIsPercentile.Checked Then
                        minValue = m_OrbitalNormalizer.PercentileValue(txtMinCutoffValue.Value)
                    Else
                        minValue = txtMinCutoffValue.Value
                    End If
                End If
                If chkMaxCutoffValue.Checked Then
                    If chkMaxCutoffIsPercentile.Checked Then
                        maxValue = m_OrbitalNormalizer.PercentileValue(txtMaxCutoffValue.Value)
                    Else
                        maxValue = txtMaxCutoffValue.Value
                    End If
                End If

                ' Create normalizer
                '
                Dim function_ As TransferFunction.TransferFunctionType = CType(cboScale.SelectedIndex, TransferFunction.TransferFunctionType)
                histogram.Reset(m_OrbitalNormalizer, function_, TransferFunction.PercentToPower(function_, sdrPower.Value, 0.25), minValue, maxValue)
                lblRange.Text = CType(histogram.MinValue, Single).ToString & " to " & CType(histogram.MaxValue, Single).ToString

            ' LSystem data has no samples to plot, so the histogram is emptied. Types not listed
            ' here leave the histogram unchanged.
            Case Fractal.FractalType.LSystem

                ' Initialize display
                histogram.Reset()
                lblRange.Text = ""

        End Select

    End Sub
    ''' <summary>
    ''' A new data type may clear and refill cboRegion and set its SelectedIndex. The freeze stops
    ''' those events from rebuilding the histogram with half-updated state, so the histogram is
    ''' rebuilt once afterwards.
    ''' </summary>
    Private Sub ResetHistogramType(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged

        ' Check for false updates
        '
        If m_Frozen OrElse m_OwnerClosing Then
            Return
        End If
        m_Frozen = True

        Select Case m_Fractal.Type

            Case Fractal.FractalType.Classic
                ' This relies on cboType's items having been added from m_ClassicNormalizers in
                ' the same order, so the selected position indexes the array directly.
                ResetCurrentNormalizer(m_ClassicNormalizers(cboType.SelectedIndex))

            Case Fractal.FractalType.Orbital
                ResetCurrentNormalizer(m_OrbitalNormalizers(cboType.SelectedIndex))

            Case Else
                ' Nothing to do

        End Select

        m_Frozen = False

        ' Update form
        '
        ResetHistogram()
        UpdateEnabled()

    End Sub
    ''' <summary>
    ''' One handler serves every histogram setting. Any change rebuilds the histogram and then
    ''' refreshes enabled states; for example, ticking chkMinCutoffValue enables its text box.
    ''' </summary>
    Private Sub ResetHistogram(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRegion.SelectedIndexChanged _
                                                                                         , cboScale.SelectedIndexChanged _
                                                                                         , sdrPower.ValueChanged _
                                                                                         , txtMinCutoffValue.ValueChanged _
                                                                                         , txtMaxCutoffValue.ValueChanged _
                                                                                         , chkMinCutoffValue.CheckedChanged _
                                                                                         , chkMinCutoffIsPercentile.CheckedChanged _
                                                                                         , chkMaxCutoffValue.CheckedChanged _
                                                                                         , chkExcludeZero.CheckedChanged _
                                                                                         , chkMaxCutoffIsPercentile.CheckedChanged

        ' Check for false updates
        '
        If m_Frozen OrElse m_OwnerClosing Then
            ' Ignored while the form is repopulating controls itself or while the owner is
            ' shutting down.
            Return
        End If

        ' Change current data values
        '
        ResetHistogram()
        UpdateEnabled()

    End Sub
    ''' <summary>
    ''' Only toggles the point-selector display; it needs no histogram rebuild.
    ''' </summary>
    Private Sub chkShowPointSelector_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowPointSelector.CheckedChanged
        histogram.ShowPointSelector = chkShowPointSelector.Checked
    End Sub
    ''' <summary>
    ''' Close passes through OnClosing, so this button hides the form unless the owner is closing.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' The help page is opened by its relative documentation path.
        CommonTools.OpenDocumentation("appwin\dinfo.htm")
    End Sub
End Class
