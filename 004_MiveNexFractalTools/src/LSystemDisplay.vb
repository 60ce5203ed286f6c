' Draws the line segments of an L-system fractal onto an image, mapping each vector's world
' coordinates to pixels through a shared XYSpace and coloring each segment from the fractal's
' gradient. Reset must run first: it binds the image, fractal settings, color range and line
' width, and builds the Graphics and Pen that DrawVector uses. ChangeColor only records a color
' index, and DrawVector rebuilds the pen lazily when that index differs from the last one used.
' Dispose releases the Graphics and Pen.
Imports MiveNex.ImageTools
Imports MiveNex.Geometry
Imports MiveNex.LSystemTools

Namespace MiveNex.FractalTools
Public Class LSystemDisplay
    Implements ILSystemDisplay

    Private m_Fractal As Fractal

    Private m_LSystemProperties As LSystemProperties

    ''' <summary>
    ''' Coordinate mapping used by DrawVector; callers configure it through the XYSpace property,
    ''' and Reset leaves it untouched.
    ''' </summary>
    Private m_XYSpace As New XYSpace

    Private m_MinColor As Integer
    Private m_MaxColor As Integer
    Private m_LineWidth As Integer

    ''' <summary>
    ''' The index set by ChangeColor versus the index the current pen was built with; any difference
    ''' triggers a new pen.
    ''' </summary>
    Private m_CurrColor As Integer
    Private m_PrevColor As Integer

    Private m_Image As Image

    Private m_Graphics As Graphics
    Private m_Pen As Pen

    Public ReadOnly Property XYSpace() As XYSpace Implements ILSystemDisplay.XYSpace
        Get
            Return m_XYSpace
        End Get
    End Property

    Public Sub Reset(ByVal image As Image, ByVal fractal As Fractal, _
       ByVal minColor As Integer, ByVal maxColor As Integer, ByVal lineWidth As Integer)

        m_Fractal = fractal
        m_LSystemProperties = m_Fractal.LSystemProperties

        m_MinColor = minColor
        m_MaxColor = maxColor
        m_LineWidth = lineWidth

        m_CurrColor = m_MinColor
        m_PrevColor = m_MinColor

        ' A non-null image means a Graphics and Pen from an earlier Reset still exist and must be
        ' released first; Dispose clears m_Image so they are not released twice.
        If Not m_Image Is Nothing Then
            m_Graphics.Dispose()
            m_Pen.Dispose()
        End If

        m_Image = image

        m_Graphics = Graphics.FromImage(m_Image)

        m_Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver

        If m_LSystemProperties.HighQuality Then
            m_Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            m_Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
        Else
            m_Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
            m_Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighSpeed
        End If

        m_Pen = New Pen(Me.RGB(m_MinColor).Color, CSng(m_LineWidth))
        m_Pen.StartCap = Drawing2D.LineCap.Round
        m_Pen.EndCap = Drawing2D.LineCap.Round

    End Sub

    Public Sub Dispose()

        If Not m_Image Is Nothing Then
            m_Graphics.Dispose()
            m_Pen.Dispose()
            m_Image = Nothing
        End If

    End Sub

    Public Sub ChangeColor(ByVal colorIndex As Integer) Implements ILSystemDisplay.ChangeColor

        m_CurrColor = colorIndex

    End Sub

    Public Sub DrawVector(ByVal v As VectorR) Implements ILSystemDisplay.DrawVector

        If m_CurrColor <> m_PrevColor Then
            m_Pen.Dispose()
            m_Pen = New Pen(Me.RGB(m_CurrColor).Color, CSng(m_LineWidth))
            m_Pen.StartCap = Drawing2D.LineCap.Round
            m_Pen.EndCap = Drawing2D.LineCap.Round
            m_PrevColor = m_CurrColor
        End If

        Select Case m_LSystemProperties.Rotation

            Case LSystemProperties.RotationType.Angle0, LSystemProperties.RotationType.Angle180
                m_Graphics.DrawLine(m_Pen, CInt(m_XYSpace.XScreen(v.Tail.X)), CInt(m_XYSpace.YScreen(v.Tail.Y)), CInt(m_XYSpace.XScreen(v.Head.X)), CInt(m_XYSpace.YScreen(v.Head.Y)))

            ' For quarter-turn rotations, X and Y are swapped before mapping, which transposes the
            ' drawing.
            Case LSystemProperties.RotationType.Angle90, LSystemProperties.RotationType.Angle270
                m_Graphics.DrawLine(m_Pen, CInt(m_XYSpace.XScreen(v.Tail.Y)), CInt(m_XYSpace.YScreen(v.Tail.X)), CInt(m_XYSpace.XScreen(v.Head.Y)), CInt(m_XYSpace.YScreen(v.Head.X)))

        End Select
    End Sub

    Private Function RGB(ByVal colorIndex As Integer) As ImageRGB

        Dim p As Double

        ' Turns the index into a fraction of the color range; with min 0 and max 9, index 5 gives
        ' 5/10 = 0.5, selecting gradient entry CInt(3999.5) = 4000.
        p = CDbl(colorIndex - m_MinColor) / CDbl(m_MaxColor - m_MinColor + 1)

        Return m_LSystemProperties.Gradient.ColorArray(CInt(p * 7999.0))

    End Function
End Class
End Namespace
