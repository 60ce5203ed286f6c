' Provides a picture-box control that draws a histogram of sample values with one bucket per pixel
' column. The bars are scaled to the tallest bucket, and a dotted cumulative-distribution curve is
' drawn over them. The Reset overloads choose whether a SampleDataNormalizer or an
' OrbitalSampleNormalizer feeds the data, clearing the other. Draw asks the active normalizer for
' the value range, total and bucket counts, renders the bitmap and stores one curve point per
' column. Paint overlays the curve, plus a crosshair and label at the last click when
' ShowPointSelector is set. Resize reallocates the image and point arrays to the control size and
' redraws, so output depends on a size having been set.
Imports System.Drawing.Drawing2D
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.ImageTools.ColorTools
Imports MiveNex.Utilities
Imports MiveNex.Utilities.RandomTools

Namespace MiveNex.FractalTools
Partial Public Class NormalizationHistogram

#Region " Control "

#Region " Initialization "

    Public Sub New()
        InitializeComponent()
        InitializeControl()
    End Sub

    ''' <summary>
    ''' Grey bars on black under the white curve.
    ''' </summary>
    Public Sub InitializeControl()
        BorderStyle = BorderStyle.Fixed3D
        SizeMode = PictureBoxSizeMode.Normal
        m_BarColor = New ImageRGB(128, 128, 128, 255)
        m_BackColor = New ImageRGB(0, 0, 0, 255)
    End Sub

#End Region 'Initialization

#Region " Public interface "

    ''' <summary>
    ''' With no normalizer and a zero range, Draw takes the empty-range branch. It fills the image
    ''' with the background and clears m_Initialized, so Paint draws no curve.
    ''' </summary>
    Public Sub Reset()
        'uninitialize
        m_SampleDataNormalizer = Nothing
        m_OrbitalSampleNormalizer = Nothing
        m_MinValue = 0
        m_MaxValue = 0
        m_Total = 0
        Draw()
    End Sub

    ''' <summary>
    ''' Hidden from the designer's property grid. Setting it repaints so that the crosshair appears
    ''' or disappears at once.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property ShowPointSelector() As Boolean
        Get
            Return m_ShowPointSelector
        End Get
        Set(ByVal Value As Boolean)
            m_ShowPointSelector = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Only the sample-data path uses the region and excludeZero, and only for non-index data.
    ''' </summary>
    Public Sub Reset(ByVal normalizer As SampleDataNormalizer, ByVal region As SampleDataNormalizer.Region, ByVal transferFunction As TransferFunction.TransferFunctionType, ByVal transferPower As Single, ByVal minCutoffValue As Double, ByVal maxCutoffValue As Double, ByVal excludeZero As Boolean)

        'reset data
        m_SampleDataNormalizer = normalizer
        m_OrbitalSampleNormalizer = Nothing
        m_Region = region
        m_TransferFunction = transferFunction
        m_TransferPower.Reset(transferPower)
        m_MinCutoffValue = minCutoffValue
        m_MaxCutoffValue = maxCutoffValue
        m_ExcludeZero = excludeZero

        Draw()
    End Sub
    ''' <summary>
    ''' m_Region and m_ExcludeZero are left untouched because this path never reads them.
    ''' </summary>
    Public Sub Reset(ByVal normalizer As OrbitalSampleNormalizer, ByVal transferFunction As TransferFunction.TransferFunctionType, ByVal transferPower As Single, ByVal minCutoffValue As Double, ByVal maxCutoffValue As Double)

        'reset data
        m_OrbitalSampleNormalizer = normalizer
        m_SampleDataNormalizer = Nothing
        m_TransferFunction = transferFunction
        m_TransferPower.Reset(transferPower)
        m_MinCutoffValue = minCutoffValue
        m_MaxCutoffValue = maxCutoffValue

        Draw()
    End Sub

    Public Sub Draw()
        'setup for drawing
        m_BucketCount = m_ImageSize.X
        ReDim m_Buckets(m_BucketCount - 1)

        'set x axis range
        If Not m_SampleDataNormalizer Is Nothing Then
            'deal with 'index' sample data differently
            If m_SampleDataNormalizer.IsIndex Then
                ' Index data is ranged without the region, cutoffs or zero exclusion.
                m_SampleDataNormalizer.ComputeRange(m_MinValue, m_MaxValue, m_Total)
            Else 'not index sample data
                ' The last three arguments are the fields that Draw then uses as the histogram's
                ' range and total.
                m_SampleDataNormalizer.ComputeRange(m_Region, m_MinCutoffValue, m_MaxCutoffValue, m_ExcludeZero, m_MinValue, m_MaxValue, m_Total)
            End If
        End If
        If Not m_OrbitalSampleNormalizer Is Nothing Then
            m_OrbitalSampleNormalizer.ComputeRange(m_MinCutoffValue, m_MaxCutoffValue, m_MinValue, m_MaxValue, m_Total)
        End If

        ' A range with min >= max, such as 0 to 0 after the parameterless Reset, yields no
        ' histogram, only a background.
        If m_MinValue < m_MaxValue Then
            'set buckets
            If Not m_SampleDataNormalizer Is Nothing Then
                'deal with 'index' sample data differently
                If m_SampleDataNormalizer.IsIndex Then
                    m_SampleDataNormalizer.ComputeHistogram(m_MinValue, m_MaxValue, m_TransferFunction, m_TransferPower, m_Buckets, m_BucketCount)
                Else 'not index sample data
                    m_SampleDataNormalizer.ComputeHistogram(m_Region, m_MinValue, m_MaxValue, m_ExcludeZero, m_TransferFunction, m_TransferPower, m_Buckets, m_BucketCount)
                End If
            End If
            If Not m_OrbitalSampleNormalizer Is Nothing Then
                m_OrbitalSampleNormalizer.ComputeHistogram(m_MinValue, m_MaxValue, m_TransferFunction, m_TransferPower, m_Buckets, m_BucketCount)
            End If

            'find maximum value
            Dim maxValue As Integer = 0
            Dim index As Integer
            Dim value As Integer
            For index = 0 To m_BucketCount - 1
                If m_Buckets(index) > maxValue Then
                    maxValue = CType(m_Buckets(index), Integer)
                End If
            Next index

            'set pixel values
            Dim sum As Double = 0
            Dim last_x As Integer = m_ImageSize.X - 1
            Dim last_y As Integer = m_ImageSize.Y - 1
            Dim screenX As Integer
            Dim screenY As Integer
            For value = 0 To last_x
                sum += m_Buckets(value)
                m_Points(value).X = value
                ' The curve's height is the running sum divided by m_Total, measured up from the
                ' bottom row. For example, with last_y = 100 and a running sum of 25 out of a
                ' total of 100, Y = 100 - 25 = 75.
                m_Points(value).Y = last_y - CType(last_y * sum / m_Total, Integer)
                ' Although named screenX, this holds the bar height in rows. An empty bucket gets
                ' -1, so the bar loop is skipped and the whole column becomes background.
                If m_Buckets(value) = 0 Then
                    screenX = -1
                Else
                    ' For example, a bucket of 50, a maximum of 100 and last_y = 100 give
                    ' 100·0.8·50/100 = 40, so rows 0 to 40 from the bottom are grey.
                    screenX = CType(last_y * 0.8 * m_Buckets(value) / maxValue, Integer)
                End If
                'write bar
                For screenY = 0 To screenX
                    ' The image is indexed (row, column) with row 0 at the top, so last_y -
                    ' screenY counts rows up from the bottom.
                    m_Image(last_y - screenY, value) = m_BarColor
                Next screenY
                'write background
                For screenY = (screenX + 1) To last_y
                    m_Image(last_y - screenY, value) = m_BackColor
                Next screenY
            Next value

            'done
            m_Initialized = True
        Else 'empty range
            'set image to the background color
            ImageRGB.SetImage(m_Image, m_BackColor)
            m_Initialized = False
        End If

        'set the image
        Dim oldImage As System.Drawing.Image = Image
        ' The new bitmap is assigned before the old one is disposed, so the control never holds a
        ' disposed image.
        Image = ImageRGB.CreateBitmap(m_Image, False)
        If Not oldImage Is Nothing Then oldImage.Dispose()

        'invalidate the picture box
        Invalidate()
    End Sub

    ''' <summary>
    ''' X maps the column linearly onto the value range, and Y is the cumulative fraction through
    ''' column x. For example, with a width of 101, a range of 0 to 10 and x = 50, X is 5.
    ''' </summary>
    Public Function PointAtX(ByVal x As Integer) As PointR
        'calculate y
        Dim sum As Double = 0
        Dim index As Integer
        For index = 0 To x
            sum += m_Buckets(index)
        Next index

        'return the point
        Dim point As PointR
        point.X = m_MinValue + (m_MaxValue - m_MinValue) * x / (m_ImageSize.X - 1)
        point.Y = sum / m_Total
        Return point
    End Function

    Public Function PointAtY(ByVal y As Integer) As PointR
        Dim point As PointR
        'find bucket
        Dim sum As Double = 0
        Dim index As Integer
        ' The goal is the fraction y/(height-1) of the total. The loop stops at the first column
        ' whose running sum exceeds it.
        Dim goal As Double = y * m_Total / (m_ImageSize.Y - 1)
        For index = 0 To m_ImageSize.X - 1
            sum += m_Buckets(index)
            If sum > goal Then Exit For
        Next index

        'return the point
        point.X = m_MinValue + (m_MaxValue - m_MinValue) * index / (m_ImageSize.X - 1)
        point.Y = sum / m_Total
        Return point
    End Function

    Public ReadOnly Property MinValue() As Double
        Get
            Return m_MinValue
        End Get
    End Property
    Public ReadOnly Property MaxValue() As Double
        Get
            Return m_MaxValue
        End Get
    End Property

#End Region 'Public interface

#Region " Private methods "

    Private Sub DrawPoints(ByVal gr As Graphics)
        ' DrawLines needs at least two points, so widths of 0 or 1 are skipped.
        If Not m_ImageSize.X > 1 Then Exit Sub
        'draw points
        Dim pen As New Pen(Color.White, 2)
        With pen
            .DashStyle = Drawing2D.DashStyle.Dot
        End With
        With gr
            .SmoothingMode = SmoothingMode.AntiAlias
            .DrawLines(pen, m_Points)
        End With
        pen.Dispose()
    End Sub

    Private Sub ShowPointData(ByVal gr As Graphics)
        'draw point data
        If ShowPointSelector Then
            Dim str As StringFormat = New StringFormat()
            Dim fnt As System.Drawing.Font = Font
            Dim brs As System.Drawing.Brush = New SolidBrush(System.Drawing.Color.Black)

            Dim pen As New Pen(Color.Black)
            Dim text As String
            Dim value As Double
            Dim index As Integer
            With gr
                Dim last_x As Integer = m_ImageSize.X - 1
                Dim last_y As Integer = m_ImageSize.Y - 1
                ' m_CurrentPosition is a fraction of the width. For example, with a width of 201
                ' and a position of 0.25, the crosshair sits at column 50.
                index = CType(m_CurrentPosition * (m_ImageSize.X - 1), Integer)
                ' The horizontal line sits at the curve's height in the chosen column.
                Dim screenY As Integer = m_Points(index).Y
                value = 0
                For screenX As Integer = 0 To index
                    value += m_Buckets(screenX)
                Next screenX
                Dim point As PointR = PointAtX(index)
                .DrawLine(pen, 0, screenY, last_x, screenY)
                .DrawLine(pen, index, 0, index, last_y)
                ' On the left half the label is drawn to the right of the crosshair, and on the
                ' right half to its left. The label goes above the point when the point is in the
                ' lowest 12% (left half) or below the top 12% (right half), and below it
                ' otherwise, which keeps the text inside the image.
                If index < last_x \ 2 Then
                    str.Alignment = StringAlignment.Near
                    If screenY > last_y * 0.88 Then
                        str.LineAlignment = StringAlignment.Far
                    Else
                        str.LineAlignment = StringAlignment.Near
                    End If
                Else
                    str.Alignment = StringAlignment.Far
                    If screenY > last_y * 0.12 Then
                        str.LineAlignment = StringAlignment.Far
                    Else
                        str.LineAlignment = StringAlignment.Near
                    End If
                End If
                text = "(" & CSng(point.X).ToString & ", " & CSng(point.Y).ToString & ")"
                .DrawString(text, fnt, brs, index, screenY, str)
            End With
            brs.Dispose()
            pen.Dispose()
            str.Dispose()
        End If
    End Sub

#End Region 'Private methods

#Region " Control overrides "

    Private Sub My_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' m_Initialized is True only after a Draw with a non-empty range, so the curve points are
        ' valid whenever they are painted.
        If m_Initialized Then
            DrawPoints(e.Graphics)
            ShowPointData(e.Graphics)
        End If
    End Sub

    ''' <summary>
    ''' One bucket per column: the image and curve follow the control's size.
    ''' </summary>
    Private Sub My_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Reallocates the image as rows × columns and one curve point per column, then rebuilds
        ' the histogram at the new width.
        m_ImageSize = New PointI(Width, Height)
        ReDim m_Image(m_ImageSize.Y - 1, m_ImageSize.X - 1)
        ReDim m_Points(m_ImageSize.X - 1)
        Draw()
    End Sub

    Private Sub My_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If m_Initialized Then
            ' Stores the click as a fraction of the width, from 0 at the first column to 1 at the
            ' last. The repaint shows the crosshair only when ShowPointSelector is True.
            m_CurrentPosition = e.X / (m_ImageSize.X - 1)
            Invalidate()
        End If
    End Sub

#End Region 'Control overrides

#End Region 'Control

#Region " Private data "

    Private m_Fractal As Fractal
    Private m_SampleDataNormalizer As SampleDataNormalizer
    Private m_OrbitalSampleNormalizer As OrbitalSampleNormalizer
    Private m_ImageSize As PointI
    Private m_Region As SampleDataNormalizer.Region
    Private m_TransferFunction As TransferFunction.TransferFunctionType
    Private m_TransferPower As TransferFunction.TransferPowerDescriptor
    Private m_BucketCount As Integer
    ''' <summary>
    ''' Counts are filled by the active normalizer and summed as Doubles for the cumulative curve.
    ''' </summary>
    Private m_Buckets() As Double
    Private m_MinValue As Double
    Private m_MaxValue As Double
    Private m_MinCutoffValue As Double
    Private m_MaxCutoffValue As Double
    Private m_ExcludeZero As Boolean
    ''' <summary>
    ''' Acts as the denominator of every cumulative fraction, both on the curve and in PointAtX and
    ''' PointAtY.
    ''' </summary>
    Private m_Total As Integer
    Private m_Image(,) As ImageRGB
    ''' <summary>
    ''' Stays empty until the first Resize allocates one point per column.
    ''' </summary>
    Private m_Points(-1) As System.Drawing.Point
    Private m_BarColor As ImageRGB
    Private m_LineColor As ImageRGB
    Private m_BackColor As ImageRGB
    Private m_CurrentPosition As Double
    Private m_ShowPointSelector As Boolean
    Private m_Initialized As Boolean

#End Region 'Private data

End Class
End Namespace
