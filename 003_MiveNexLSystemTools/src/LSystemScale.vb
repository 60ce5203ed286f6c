' A display that draws nothing and only measures. Each vector widens Bounds to enclose both of its
' ends, and each color change widens the MinColor to MaxColor range.
Imports MiveNex.Geometry

Public Class LSystemScale
    Implements ILSystemDisplay

    Public Bounds As RectangleR

    ''' <summary>
    ''' These start inverted so that the first color seen sets both. If no color change arrives,
    ''' MinColor stays above MaxColor.
    ''' </summary>
    Public MinColor As Integer = Integer.MaxValue
    Public MaxColor As Integer = Integer.MinValue

    Private m_XYSpace As New XYSpace

    Public ReadOnly Property XYSpace() As XYSpace Implements ILSystemDisplay.XYSpace
        Get
            Return m_XYSpace
        End Get
    End Property

    Public Sub ChangeColor(ByVal colorIndex As Integer) Implements ILSystemDisplay.ChangeColor
        If colorIndex < MinColor Then MinColor = colorIndex
        If colorIndex > MaxColor Then MaxColor = colorIndex
    End Sub

    Public Sub DrawVector(ByVal v As VectorR) Implements ILSystemDisplay.DrawVector
        Bounds.EnclosePoint(v.Tail)
        Bounds.EnclosePoint(v.Head)
    End Sub

End Class
