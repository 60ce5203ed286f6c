' Lets the user edit an OrbitalSampleNormalizer's descriptor and previews its transfer curve.
' Reset loads the descriptor into the controls and then unfreezes the editor. After that, changes
' to the watched controls go through UpdateEnabled, which writes all control values back with
' UpdateData, enables or disables the dependent controls, and repaints the preview. Reset must run
' first: m_Normalizer is Nothing until then.
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports System.Windows.Forms
Imports MiveNex.LSystemTools

Namespace MiveNex.FractalTools
Public Class OrbitalSampleNormalizationEditor

    Private m_Normalizer As OrbitalSampleNormalizer
    Private m_ImageSize As PointI
    ''' <summary>
    ''' Starts True so event handlers and Paint do nothing before Reset supplies a normalizer.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub Reset(ByVal normalizer As OrbitalSampleNormalizer)

        ' Setting Checked, SelectedIndex or Value below raises change events. Freezing stops those
        ' events from calling UpdateData and overwriting descriptor fields that have not been
        ' loaded into the controls yet.
        m_Frozen = True
        m_Normalizer = normalizer
        Me.gbNormalization.Text = normalizer.DataType + " Normalization"

        Me.cboTransferFunction.Items.Clear()
        Me.cboTransferFunction.Items.AddRange(TransferFunction.TransferFunctionTypeDescriptors())
        ' The combo index is the transfer function value itself, so the descriptor list order must
        ' match the enum order.
        Me.cboTransferFunction.SelectedIndex = m_Normalizer.Descriptor.TransferFunction

        Me.chkMinCutoffValue.Checked = m_Normalizer.Descriptor.MinCutoffActive
        Me.chkMaxCutoffValue.Checked = m_Normalizer.Descriptor.MaxCutoffActive
        Me.chkMinCutoffIsPercentile.Checked = m_Normalizer.Descriptor.MinCutoffIsPercentile
        Me.chkMaxCutoffIsPercentile.Checked = m_Normalizer.Descriptor.MaxCutoffIsPercentile
        Me.txtMinCutoffValue.Value = m_Normalizer.Descriptor.MinCutoff
        Me.txtMaxCutoffValue.Value = m_Normalizer.Descriptor.MaxCutoff
        ' The slider position comes from PowerToPercent with 0.25. UpdateData converts it back
        ' with PercentToPower and the same 0.25, so the two conversions pair up.
        Me.sdrPower.Value = TransferFunction.PowerToPercent(m_Normalizer.Descriptor.TransferFunction, m_Normalizer.Descriptor.TransferPower, 0.25)
        Me.chkApplyHistogramEqualization.Checked = m_Normalizer.Descriptor.ApplyHistogramEqualization

        ' The plot size is fixed here, 2 pixels smaller than pic on each axis. For example, a
        ' 202x102 pic gives a 200x100 curve.
        m_ImageSize.X = pic.Size.Width - 2
        m_ImageSize.Y = pic.Size.Height - 2

        m_Frozen = False

        ' Runs while unfrozen, so the loaded values are written back once, enabled states are set,
        ' and the preview is drawn.
        UpdateEnabled()

    End Sub

    Public Sub UpdateData()

        m_Normalizer.Descriptor.MinCutoffActive = Me.chkMinCutoffValue.Checked
        m_Normalizer.Descriptor.MaxCutoffActive = Me.chkMaxCutoffValue.Checked
        m_Normalizer.Descriptor.MinCutoffIsPercentile = Me.chkMinCutoffIsPercentile.Checked
        m_Normalizer.Descriptor.MaxCutoffIsPercentile = Me.chkMaxCutoffIsPercentile.Checked
        m_Normalizer.Descriptor.MinCutoff = Me.txtMinCutoffValue.Value
        m_Normalizer.Descriptor.MaxCutoff = Me.txtMaxCutoffValue.Value
        m_Normalizer.Descriptor.ApplyHistogramEqualization = Me.chkApplyHistogramEqualization.Checked
        ' Stored before the next call, because PercentToPower reads this transfer function.
        m_Normalizer.Descriptor.TransferFunction = Me.cboTransferFunction.SelectedIndex

        m_Normalizer.ResetTransferPower(TransferFunction.PercentToPower(m_Normalizer.Descriptor.TransferFunction, Me.sdrPower.Value, 0.25))

    End Sub

    Private Sub UpdateEnabled()

        If Not m_Frozen Then

            UpdateData()

            Me.txtMinCutoffValue.Enabled = m_Normalizer.Descriptor.MinCutoffActive
            Me.txtMaxCutoffValue.Enabled = m_Normalizer.Descriptor.MaxCutoffActive
            Me.chkMinCutoffIsPercentile.Enabled = m_Normalizer.Descriptor.MinCutoffActive
            Me.chkMaxCutoffIsPercentile.Enabled = m_Normalizer.Descriptor.MaxCutoffActive

            ' A linear curve does not use power, so the power label and slider are disabled.
            Dim enableTransferPower As Boolean = (m_Normalizer.Descriptor.TransferFunction <> TransferFunction.TransferFunctionType.Linear)

            Me.lblPower.Enabled = enableTransferPower
            Me.sdrPower.Enabled = enableTransferPower

            Me.pic.Invalidate()

        End If

    End Sub

    ''' <summary>
    ''' Only these four controls trigger write-back. Edits to other controls reach the descriptor on
    ''' the next trigger or on an outside call to UpdateData.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles chkMaxCutoffValue.CheckedChanged, chkMinCutoffValue.CheckedChanged, _
        sdrPower.ValueChanged, cboTransferFunction.SelectedIndexChanged
        If Not m_Frozen Then

            UpdateEnabled()

        End If
    End Sub

    Private Sub pic_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pic.Paint
        If Not m_Frozen Then

            UpdateImage(e.Graphics)

        End If
    End Sub

    ''' <summary>
    ''' Draws the transfer curve, one point per pixel column: input 0..1 left to right, output 0..1
    ''' bottom to top.
    ''' </summary>
    Private Sub UpdateImage(ByVal g As Graphics)
        Dim points(m_ImageSize.X - 1) As Point
        For x As Integer = 0 To m_ImageSize.X - 1
            Dim v As Double = TransferFunction.Transform(x / (m_ImageSize.X - 1), m_Normalizer.Descriptor.TransferFunction, m_Normalizer.Descriptor.TransferPower)
            ' The y axis is flipped so output 0 lands on the bottom row. With Y=100 and v=0.5, the
            ' point is CInt(49.5)=50.
            points(x) = New Point(x, CInt((m_ImageSize.Y - 1) * (1 - v)))
        Next
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.DrawLines(Pens.Black, points)
    End Sub
End Class
End Namespace
