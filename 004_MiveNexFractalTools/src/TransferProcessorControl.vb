' A user control that edits a TransferProcessor's transfer function type and power through a combo
' box and a slider, and plots the resulting curve. Reset binds the processor and fills the
' controls, and Copy loads another processor's settings into the bound one. While m_Frozen is set,
' control events neither write back, repaint nor raise Changed, so setting controls from code
' stays silent. User edits go through UpdateData into the processor, then raise Changed. Copy and
' UpdateData need a processor bound by Reset first.
Namespace MiveNex.FractalTools
Partial Public Class TransferProcessorControl
    Public Event Changed()

    Private m_Processor As TransferProcessor
    Private m_ImageSize As Geometry.PointI
    ''' <summary>
    ''' Starts True so painting and change handling do nothing before Reset binds a processor.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Reset(ByVal processor As TransferProcessor)
        m_Frozen = True
        m_Processor = processor
        cboTransferFunction.Items.Clear()
        cboTransferFunction.Items.AddRange(TransferFunction.TransferFunctionTypeDescriptors())
        ' The combo index is the enum's integer value, so the descriptors must come in enum order.
        cboTransferFunction.SelectedIndex = CInt(m_Processor.TransferFunction)
        sdrPower.Value = FractalTools.TransferFunction.PowerToPercent(m_Processor.TransferFunction, m_Processor.TransferPower, 0.25)
        ' The plotted area is two pixels smaller than the picture box in each direction.
        m_ImageSize.X = pic.Size.Width - 2
        m_ImageSize.Y = pic.Size.Height - 2
        ' Unfrozen only after all controls are set, so Reset writes back and repaints once and
        ' never raises Changed.
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Public Sub Copy(ByVal processor As TransferProcessor)
        m_Frozen = True
        With m_Processor
            .TransferFunction = processor.TransferFunction
            .TransferPower = processor.TransferPower
        End With
        cboTransferFunction.SelectedIndex = CInt(m_Processor.TransferFunction)
        sdrPower.Value = FractalTools.TransferFunction.PowerToPercent(m_Processor.TransferFunction, m_Processor.TransferPower, 0.25)
        m_Frozen = False
        UpdateEnabled()
    End Sub

    Public Sub UpdateData()
        m_Processor.TransferFunction = CType(cboTransferFunction.SelectedIndex, FractalTools.TransferFunction.TransferFunctionType)
        ' Uses the same 0.25 argument as Reset and Copy so the power survives the percent round
        ' trip.
        m_Processor.ResetTransferPower(FractalTools.TransferFunction.PercentToPower(m_Processor.TransferFunction, sdrPower.Value, 0.25))
    End Sub

    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            UpdateData()
            Dim NonLinear As Boolean = (m_Processor.TransferFunction <> FractalTools.TransferFunction.TransferFunctionType.Linear)
            lblPower.Enabled = NonLinear
            sdrPower.Enabled = NonLinear
            pic.Invalidate()
        End If
    End Sub

    Private Sub HandleChange()
        If Not m_Frozen Then
            RaiseEvent Changed()
        End If
    End Sub

    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As EventArgs) Handles cboTransferFunction.SelectedIndexChanged, sdrPower.ValueChanged
        UpdateEnabled()
        HandleChange()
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
            Dim v As Double = TransferFunction.Transform(x / (m_ImageSize.X - 1), m_Processor.TransferFunction, m_Processor.TransferPower)
            ' With m_ImageSize.X = 98, column 97 maps to input 1, and output 1 lands at y = 0, the
            ' top row.
            points(x) = New Point(x, CInt((m_ImageSize.Y - 1) * (1 - v)))
        Next
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.DrawLines(Pens.Black, points)
    End Sub
End Class
End Namespace
