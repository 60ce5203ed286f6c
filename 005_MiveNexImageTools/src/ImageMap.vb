' Maps linearly between pixel indices 0 to ImageSize - 1 and a world rectangle from XMin to XMax
' and YMin to YMax, with YMin at row 0; fields not passed to a constructor stay zero.
Imports MiveNex.Geometry

Public Class ImageMap

    Public ImageSize As PointI
    Public XMin As Single
    Public XMax As Single
    Public YMin As Single
    Public YMax As Single

    Public Sub New()
    End Sub

    Public Sub New(ByVal imageSize As PointI, ByVal xmin As Single, ByVal xmax As Single, ByVal ymin As Single, ByVal ymax As Single)
        Me.ImageSize = imageSize
        Me.XMin = xmin
        Me.XMax = xmax
        Me.YMin = ymin
        Me.YMax = ymax
    End Sub

    Public Sub New(ByVal imageSize As PointI)
        Me.ImageSize = imageSize
    End Sub

    Public Sub New(ByVal xmin As Single, ByVal xmax As Single, ByVal ymin As Single, ByVal ymax As Single)
        Me.XMin = xmin
        Me.XMax = xmax
        Me.YMin = ymin
        Me.YMax = ymax
    End Sub

    Public Function ImageToWorld(ByVal p As PointI) As PointF
        ImageToWorld = New PointF(XWorld(p.X), YWorld(p.Y))
    End Function

    Public Function WorldToImage(ByVal p As PointF) As PointI
        WorldToImage = New PointI(XImage(p.X), YImage(p.Y))
    End Function

    Public Function XImage(ByVal xworld As Single) As Integer
        ' CInt rounds to nearest; for example, ImageSize.X of 101 and a range of 0 to 10 map 2.5
        ' to 25. There is no range check, so world values outside the rectangle give indices
        ' outside the image.
        XImage = CInt((xworld - XMin) * (ImageSize.X - 1) / (XMax - XMin))
    End Function

    Public Function YImage(ByVal yworld As Single) As Integer
        YImage = CInt((yworld - YMin) * (ImageSize.Y - 1) / (YMax - YMin))
    End Function

    Public Function XWorld(ByVal ximage As Integer) As Single
        ' Inverse of XImage, mapping 25 back to 2.5; an ImageSize.X of 1 makes the divisor zero.
        XWorld = XMin + ximage * (XMax - XMin) / (ImageSize.X - 1)
    End Function

    Public Function YWorld(ByVal yimage As Integer) As Single
        YWorld = YMin + yimage * (YMax - YMin) / (ImageSize.Y - 1)
    End Function

End Class
