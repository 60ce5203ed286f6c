' Evaluates a cubic Bezier curve over four control points. Whenever the points are set through the
' eight-value constructor, Reset or Copy, ResetBezierValues rewrites the curve in power form with
' one coefficient set per axis, so BezierPoint only needs a clamped parameter and two Horner
' evaluations.
Imports MiveNex.Geometry

Public Class GradientBezier
    Private m_p1 As PointF
    Private m_p2 As PointF
    Private m_p3 As PointF
    Private m_p4 As PointF
    Private m_pA As PointF
    Private m_pB As PointF
    Private m_pC As PointF
    Private m_pD As PointF

    Public Overloads Function Clone() As GradientBezier
        Dim c As New GradientBezier
        c.Copy(Me)
        Return c
    End Function

    ''' <summary>
    ''' Goes through Reset, so the coefficients are recomputed from the copied points rather than
    ''' copied.
    ''' </summary>
    Public Overloads Sub Copy(ByVal bzr As GradientBezier)
        Reset(bzr.P1, bzr.P2, bzr.P3, bzr.P4)
    End Sub

    ''' <summary>
    ''' Leaves the coefficients unset until Reset or Copy supplies points.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, _
                   ByVal x3 As Single, ByVal y3 As Single, ByVal x4 As Single, ByVal y4 As Single)
        m_p1.X = x1 : m_p1.Y = y1
        m_p2.X = x2 : m_p2.Y = y2
        m_p3.X = x3 : m_p3.Y = y3
        m_p4.X = x4 : m_p4.Y = y4
        ResetBezierValues()
    End Sub

    Public Sub Reset(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, _
                   ByVal x3 As Single, ByVal y3 As Single, ByVal x4 As Single, ByVal y4 As Single)
        m_p1.X = x1 : m_p1.Y = y1
        m_p2.X = x2 : m_p2.Y = y2
        m_p3.X = x3 : m_p3.Y = y3
        m_p4.X = x4 : m_p4.Y = y4
        ResetBezierValues()
    End Sub

    Public Sub Reset(ByVal p1 As PointF, ByVal p2 As PointF, ByVal P3 As PointF, ByVal P4 As PointF)
        m_p1 = p1 : m_p2 = p2 : m_p3 = P3 : m_p4 = P4
        ResetBezierValues()
    End Sub

    Public ReadOnly Property P1() As PointF
        Get
            Return m_p1
        End Get
    End Property
    Public ReadOnly Property P2() As PointF
        Get
            Return m_p2
        End Get
    End Property
    Public ReadOnly Property P3() As PointF
        Get
            Return m_p3
        End Get
    End Property
    Public ReadOnly Property P4() As PointF
        Get
            Return m_p4
        End Get
    End Property

    ''' <summary>
    ''' r is clamped to 0..1, so r 0 gives P1, r 1 gives P4, and values outside that range never
    ''' extrapolate.
    ''' </summary>
    Public Function BezierPoint(ByVal r As Single) As PointF
        ' return x-y point defined by Bezier parameter
        If r < 0 Then r = 0
        If r > 1 Then r = 1
        Dim p As New PointF(x(r), y(r))
        Return p
    End Function

    ''' <summary>
    ''' Horner form of A·r³ + B·r² + C·r + D, three multiplications per axis.
    ''' </summary>
    Private Function x(ByVal r As Single) As Single
        ' assume r has been validated as passed to BezierPoint
        Dim v As Single = (((m_pA.X * r) + m_pB.X) * r + m_pC.X) * r + m_pD.X
        Return v
    End Function

    Private Function y(ByVal r As Single) As Single
        ' assume r has been validated as passed to BezierPoint
        Dim v As Single = (((m_pA.Y * r) + m_pB.Y) * r + m_pC.Y) * r + m_pD.Y
        Return v
    End Function

    ''' <summary>
    ''' Expanded Bernstein form: A = 3(P2 − P3) − P1 + P4, B = 3(P1 − 2P2 + P3), C = 3(P2 − P1), D =
    ''' P1, so at r = 1 the sum A + B + C + D equals P4. It must run after every point change, or
    ''' BezierPoint uses stale coefficients.
    ''' </summary>
    Private Sub ResetBezierValues()
        ' if this is called there has been a change in control points
        m_pA.X = 3 * (m_p2.X - m_p3.X) - m_p1.X + m_p4.X
        m_pB.X = 3 * (m_p1.X - 2 * m_p2.X + m_p3.X)
        m_pC.X = 3 * (m_p2.X - m_p1.X)
        m_pD.X = m_p1.X

        m_pA.Y = 3 * (m_p2.Y - m_p3.Y) - m_p1.Y + m_p4.Y
        m_pB.Y = 3 * (m_p1.Y - 2 * m_p2.Y + m_p3.Y)
        m_pC.Y = 3 * (m_p2.Y - m_p1.Y)
        m_pD.Y = m_p1.Y
    End Sub

End Class
