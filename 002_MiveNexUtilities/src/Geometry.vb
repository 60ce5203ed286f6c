Namespace Global.MiveNex.Geometry

    ''' <summary>
    ''' Integer point or size; the methods change the point in place.
    ''' </summary>
    Public Structure PointI
        Public X As Integer
        Public Y As Integer

        Public Sub New(ByVal x As Integer, ByVal y As Integer)
            Me.X = x
            Me.Y = y
        End Sub

        Public Overloads Function Equals(ByVal p As PointI) As Boolean
            Return X = p.X AndAlso Y = p.Y
        End Function

        Public Sub Add(ByVal p As PointI)
            X += p.X
            Y += p.Y
        End Sub

        Public Sub Subtract(ByVal p As PointI)
            X -= p.X
            Y -= p.Y
        End Sub

        Public Sub Subtract(ByVal dx As Integer, ByVal dy As Integer)
            X -= dx
            Y -= dy
        End Sub

        Public Function DistanceTo(ByVal p As PointI) As Double
            Return Math.Sqrt(CDbl(p.X - X) * (p.X - X) + CDbl(p.Y - Y) * (p.Y - Y))
        End Function
    End Structure

    ''' <summary>
    ''' Real point; Add, Subtract, Scale, RotateAbout and ScaleAbout change the point in place.
    ''' </summary>
    Public Structure PointR
        Public X As Double
        Public Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Sub Add(ByVal p As PointR)
            X += p.X
            Y += p.Y
        End Sub

        Public Sub Add(ByVal dx As Double, ByVal dy As Double)
            X += dx
            Y += dy
        End Sub

        Public Sub Subtract(ByVal p As PointR)
            X -= p.X
            Y -= p.Y
        End Sub

        Public Sub Scale(ByVal factor As Double)
            X *= factor
            Y *= factor
        End Sub

        ''' <summary>
        ''' Turns the point counterclockwise by angle (radians) about center.
        ''' </summary>
        Public Sub RotateAbout(ByVal center As PointR, ByVal angle As Double)
            Dim dx As Double = X - center.X
            Dim dy As Double = Y - center.Y
            Dim c As Double = Math.Cos(angle)
            Dim s As Double = Math.Sin(angle)
            X = center.X + dx * c - dy * s
            Y = center.Y + dx * s + dy * c
        End Sub

        ''' <summary>
        ''' Moves the point towards center (factor below 1) or away from it (above 1).
        ''' </summary>
        Public Sub ScaleAbout(ByVal center As PointR, ByVal factor As Double)
            X = center.X + (X - center.X) * factor
            Y = center.Y + (Y - center.Y) * factor
        End Sub

        Public Function DistanceTo(ByVal p As PointR) As Double
            Return Math.Sqrt((p.X - X) * (p.X - X) + (p.Y - Y) * (p.Y - Y))
        End Function

        Public Shared Function MidPoint(ByVal p0 As PointR, ByVal p1 As PointR) As PointR
            Return New PointR((p0.X + p1.X) / 2, (p0.Y + p1.Y) / 2)
        End Function

        ''' <summary>
        ''' The point at fraction t along the vector from p0 to p1: t = 0 gives p0, t = 1 gives p1.
        ''' </summary>
        Public Shared Function VectorPoint(ByVal p0 As PointR, ByVal p1 As PointR, ByVal t As Double) As PointR
            Return New PointR(p0.X + t * (p1.X - p0.X), p0.Y + t * (p1.Y - p0.Y))
        End Function
    End Structure

    ''' <summary>
    ''' Integer rectangle held as its lowest (Origin) and highest (Corner) pixel, both inside.
    ''' </summary>
    Public Structure RectangleI
        Public Origin As PointI
        Public Corner As PointI

        ''' <summary>
        ''' The two corners may come in any order.
        ''' </summary>
        Public Sub New(ByVal x0 As Integer, ByVal y0 As Integer, ByVal x1 As Integer, ByVal y1 As Integer)
            Origin = New PointI(Math.Min(x0, x1), Math.Min(y0, y1))
            Corner = New PointI(Math.Max(x0, x1), Math.Max(y0, y1))
        End Sub

        Public Sub New(ByVal p0 As PointI, ByVal p1 As PointI)
            Me.New(p0.X, p0.Y, p1.X, p1.Y)
        End Sub

        ''' <summary>
        ''' Corner less Origin, so a rectangle of one pixel has size 0, 0.
        ''' </summary>
        Public Function Size() As PointI
            Return New PointI(Corner.X - Origin.X, Corner.Y - Origin.Y)
        End Function

        Public Function Contains(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return x >= Origin.X AndAlso x <= Corner.X AndAlso y >= Origin.Y AndAlso y <= Corner.Y
        End Function

        ''' <summary>
        ''' Moves p to the nearest point inside the rectangle.
        ''' </summary>
        Public Sub Clip(ByRef p As PointI)
            p.X = Math.Min(Math.Max(p.X, Origin.X), Corner.X)
            p.Y = Math.Min(Math.Max(p.Y, Origin.Y), Corner.Y)
        End Sub

        ''' <summary>
        ''' Cuts r down to its part inside this rectangle; with no overlap its size is negative.
        ''' </summary>
        Public Sub Clip(ByRef r As RectangleI)
            r.Origin.X = Math.Max(r.Origin.X, Origin.X)
            r.Origin.Y = Math.Max(r.Origin.Y, Origin.Y)
            r.Corner.X = Math.Min(r.Corner.X, Corner.X)
            r.Corner.Y = Math.Min(r.Corner.Y, Corner.Y)
        End Sub
    End Structure

    ''' <summary>
    ''' Real rectangle that grows to enclose points; the first point enclosed sets it.
    ''' </summary>
    Public Structure RectangleR
        Public Origin As PointR
        Public Corner As PointR
        Private m_IsSet As Boolean

        Public Sub New(ByVal origin As PointR, ByVal corner As PointR)
            Me.Origin = origin
            Me.Corner = corner
            m_IsSet = True
        End Sub

        Public Sub EnclosePoint(ByVal p As PointR)
            If Not m_IsSet Then
                Origin = p
                Corner = p
                m_IsSet = True
            Else
                If p.X < Origin.X Then Origin.X = p.X
                If p.Y < Origin.Y Then Origin.Y = p.Y
                If p.X > Corner.X Then Corner.X = p.X
                If p.Y > Corner.Y Then Corner.Y = p.Y
            End If
        End Sub

        Public Function Center() As PointR
            Return PointR.MidPoint(Origin, Corner)
        End Function

        Public Function XSize() As Double
            Return Corner.X - Origin.X
        End Function

        Public Function YSize() As Double
            Return Corner.Y - Origin.Y
        End Function
    End Structure

    Public Structure VectorF
        Public Tail As PointF
        Public Head As PointF

        Public Sub New(ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single)
            Tail = New PointF(x0, y0)
            Head = New PointF(x1, y1)
        End Sub
    End Structure

    Public Structure VectorR
        Public Tail As PointR
        Public Head As PointR
    End Structure

    ''' <summary>
    ''' The line A*x + B*y + C = 0.
    ''' </summary>
    Public Structure LineR
        Public A As Double
        Public B As Double
        Public C As Double
    End Structure

    Public Structure Circle
        Public Center As PointR
        Public Radius As Double

        Public Sub New(ByVal center As PointR, ByVal radius As Double)
            Me.Center = center
            Me.Radius = radius
        End Sub

        ''' <summary>
        ''' The circle through three points; for points on one line the radius is 0.
        ''' </summary>
        Public Sub New(ByVal p1 As PointR, ByVal p2 As PointR, ByVal p3 As PointR)
            Dim d As Double = 2 * (p1.X * (p2.Y - p3.Y) + p2.X * (p3.Y - p1.Y) + p3.X * (p1.Y - p2.Y))
            If d = 0 Then
                Center = p1
                Radius = 0
            Else
                Dim s1 As Double = p1.X * p1.X + p1.Y * p1.Y
                Dim s2 As Double = p2.X * p2.X + p2.Y * p2.Y
                Dim s3 As Double = p3.X * p3.X + p3.Y * p3.Y
                Center.X = (s1 * (p2.Y - p3.Y) + s2 * (p3.Y - p1.Y) + s3 * (p1.Y - p2.Y)) / d
                Center.Y = (s1 * (p3.X - p2.X) + s2 * (p1.X - p3.X) + s3 * (p2.X - p1.X)) / d
                Radius = Center.DistanceTo(p1)
            End If
        End Sub
    End Structure

    ''' <summary>
    ''' x' = M11*x + M12*y + DX, y' = M21*x + M22*y + DY. Each Scale, Rotate or Translate is
    ''' applied after the steps already held.
    ''' </summary>
    Public Structure AffineTransformation
        Private M11, M12, M21, M22, DX, DY As Double

        Public Sub Reset()
            M11 = 1 : M12 = 0 : M21 = 0 : M22 = 1 : DX = 0 : DY = 0
        End Sub

        Public Sub Scale(ByVal s As Double)
            Scale(s, s)
        End Sub

        Public Sub Scale(ByVal sx As Double, ByVal sy As Double)
            M11 *= sx : M12 *= sx : DX *= sx
            M21 *= sy : M22 *= sy : DY *= sy
        End Sub

        ''' <summary>
        ''' Counterclockwise by angle (radians) about the origin.
        ''' </summary>
        Public Sub Rotate(ByVal angle As Double)
            Dim c As Double = Math.Cos(angle)
            Dim s As Double = Math.Sin(angle)
            Dim a, b As Double
            a = M11 : b = M21 : M11 = c * a - s * b : M21 = s * a + c * b
            a = M12 : b = M22 : M12 = c * a - s * b : M22 = s * a + c * b
            a = DX : b = DY : DX = c * a - s * b : DY = s * a + c * b
        End Sub

        Public Sub Translate(ByVal tx As Double, ByVal ty As Double)
            DX += tx
            DY += ty
        End Sub

        Public Sub TranformPoint(ByRef x As Double, ByRef y As Double)
            Dim x0 As Double = x
            x = M11 * x0 + M12 * y + DX
            y = M21 * x0 + M22 * y + DY
        End Sub
    End Structure

    ''' <summary>
    ''' Maps data coordinates linearly onto screen coordinates, plus a screen offset.
    ''' </summary>
    Public Class XYSpace
        Private m_XScale, m_YScale, m_XOffset, m_YOffset As Double
        Private m_XScreenOffset, m_YScreenOffset As Double

        ''' <summary>
        ''' Data x1 maps to screen sx1 and x2 to sx2, and likewise for y; the screen offset is
        ''' cleared. Reversed screen limits mirror that axis, and an empty data range (a flat
        ''' drawing) maps to sx1 or sy1.
        ''' </summary>
        Public Sub Reset(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double, _
            ByVal sx1 As Double, ByVal sx2 As Double, ByVal sy1 As Double, ByVal sy2 As Double)
            m_XScale = 0
            m_YScale = 0
            If x2 <> x1 Then m_XScale = (sx2 - sx1) / (x2 - x1)
            m_XOffset = sx1 - x1 * m_XScale
            If y2 <> y1 Then m_YScale = (sy2 - sy1) / (y2 - y1)
            m_YOffset = sy1 - y1 * m_YScale
            m_XScreenOffset = 0
            m_YScreenOffset = 0
        End Sub

        Public Sub ResetScreenOffset(ByVal dx As Double, ByVal dy As Double)
            m_XScreenOffset = dx
            m_YScreenOffset = dy
        End Sub

        Public Function XScreen(ByVal x As Double) As Double
            Return x * m_XScale + m_XOffset + m_XScreenOffset
        End Function

        Public Function YScreen(ByVal y As Double) As Double
            Return y * m_YScale + m_YOffset + m_YScreenOffset
        End Function

        Public Function DataPointToScreenPoint(ByVal p As PointR) As PointR
            Return New PointR(XScreen(p.X), YScreen(p.Y))
        End Function
    End Class

End Namespace
