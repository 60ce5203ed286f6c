Namespace Global.MiveNex.Geometry

    ''' <summary>
    ''' A closed plane curve whose parameter t runs over one period (2 pi unless the curve sets it).
    ''' </summary>
    Public MustInherit Class ParametricCurve
        Protected m_Period As Double = 2 * Math.PI
        ''' <summary>
        ''' How far the *Parallel curves move each point along the normal; 0 leaves the curve.
        ''' </summary>
        Protected m_K As Double

        Protected MustOverride Function Position(ByVal t As Double) As PointR

        Public Function CurvePoint(ByVal t As Double) As PointR
            If m_K = 0 Then Return Position(t)
            Return ParallelPoint(t)
        End Function

        ''' <summary>
        ''' count points equally spaced in t over one period; the last point is the first again.
        ''' </summary>
        Public Function GenerateCurve(ByVal count As Integer) As PointR()
            Dim p(count - 1) As PointR
            For i As Integer = 0 To count - 1
                p(i) = CurvePoint(i * m_Period / (count - 1))
            Next
            Return p
        End Function

        ''' <summary>
        ''' The point at distance m_K from the curve along its normal, to the right of the direction
        ''' of travel (outside for a counterclockwise curve). Where the curve stops (a cusp) it
        ''' leaves along its second derivative, which then gives the direction.
        ''' </summary>
        Private Function ParallelPoint(ByVal t As Double) As PointR
            Const h As Double = 0.000001
            Dim p As PointR = Position(t)
            Dim d As PointR = Position(t + h)
            d.Subtract(Position(t - h))
            Dim length As Double = Math.Sqrt(d.X * d.X + d.Y * d.Y)
            If length < h * 0.001 Then
                d = Position(t + 1000 * h)
                d.Add(Position(t - 1000 * h))
                d.Add(-2 * p.X, -2 * p.Y)
                length = Math.Sqrt(d.X * d.X + d.Y * d.Y)
            End If
            If length > 0 Then p.Add(m_K * d.Y / length, -m_K * d.X / length)
            Return p
        End Function
    End Class

    ''' <summary>
    ''' Traced by a point at distance delta * r from the centre of a circle of radius
    ''' r = revolutions / cusps rolling outside a circle of radius 1; delta = 1 gives the cusps.
    ''' The curve closes after the rolling circle goes round revolutions times.
    ''' </summary>
    Public Class Epicycloid
        Inherits ParametricCurve
        Private m_R, m_D As Double

        Public Sub New(ByVal cusps As Integer, ByVal revolutions As Integer, ByVal delta As Double)
            m_R = revolutions / cusps
            m_D = delta * m_R
            m_Period = 2 * Math.PI * revolutions
        End Sub

        Public Function OuterRadius() As Double
            Return 1 + m_R + m_D + Math.Abs(m_K)
        End Function

        Protected Overrides Function Position(ByVal t As Double) As PointR
            Dim u As Double = (1 + m_R) / m_R * t
            Return New PointR((1 + m_R) * Math.Cos(t) - m_D * Math.Cos(u), (1 + m_R) * Math.Sin(t) - m_D * Math.Sin(u))
        End Function
    End Class

    ''' <summary>
    ''' As Epicycloid, with the circle rolling inside the circle of radius 1.
    ''' </summary>
    Public Class Hypocycloid
        Inherits ParametricCurve
        Private m_R, m_D As Double

        Public Sub New(ByVal cusps As Integer, ByVal revolutions As Integer, ByVal delta As Double)
            m_R = revolutions / cusps
            m_D = delta * m_R
            m_Period = 2 * Math.PI * revolutions
        End Sub

        Public Function OuterRadius() As Double
            Return Math.Abs(1 - m_R) + m_D + Math.Abs(m_K)
        End Function

        Protected Overrides Function Position(ByVal t As Double) As PointR
            Dim u As Double = (1 - m_R) / m_R * t
            Return New PointR((1 - m_R) * Math.Cos(t) + m_D * Math.Cos(u), (1 - m_R) * Math.Sin(t) - m_D * Math.Sin(u))
        End Function
    End Class

    ''' <summary>
    ''' r = radius * cos(numerator / denominator * t); closes after pi * denominator when
    ''' numerator * denominator is odd, else after 2 pi * denominator.
    ''' </summary>
    Public Class Rose
        Inherits ParametricCurve
        Private m_K, m_Radius As Double

        Public Sub New(ByVal numerator As Integer, ByVal denominator As Integer, ByVal radius As Double)
            m_K = numerator / denominator
            m_Radius = radius
            m_Period = Math.PI * denominator
            If (numerator * denominator) Mod 2 = 0 Then m_Period *= 2
        End Sub

        Protected Overrides Function Position(ByVal t As Double) As PointR
            Dim r As Double = m_Radius * Math.Cos(m_K * t)
            Return New PointR(r * Math.Cos(t), r * Math.Sin(t))
        End Function
    End Class

    ''' <summary>
    ''' x = ax * cos(fx * t + phase), y = ay * sin(fy * t), phase in radians.
    ''' </summary>
    Public Class Oscillator
        Inherits ParametricCurve
        Private m_Amplitude, m_Frequency As PointR
        Private m_Phase As Double

        Public Sub New(ByVal ax As Double, ByVal ay As Double, ByVal fx As Double, ByVal fy As Double, ByVal phase As Double)
            Me.New(New PointR(ax, ay), New PointR(fx, fy), phase)
        End Sub

        Public Sub New(ByVal amplitude As PointR, ByVal frequency As PointR, ByVal phase As Double)
            m_Amplitude = amplitude
            m_Frequency = frequency
            m_Phase = phase
        End Sub

        Protected Overrides Function Position(ByVal t As Double) As PointR
            Return New PointR(m_Amplitude.X * Math.Cos(m_Frequency.X * t + m_Phase), m_Amplitude.Y * Math.Sin(m_Frequency.Y * t))
        End Function
    End Class

    ''' <summary>
    ''' r = a + tanh(b * sin(teeth * t)) / b: a circle of radius a with teeth of height about 1 / b.
    ''' </summary>
    Public Class Gear
        Inherits ParametricCurve
        Private m_Teeth As Integer
        Private m_A, m_B As Double

        Public Sub New(ByVal teeth As Integer, ByVal a As Double, ByVal b As Double)
            m_Teeth = teeth
            m_A = a
            m_B = b
        End Sub

        Protected Overrides Function Position(ByVal t As Double) As PointR
            Dim r As Double = m_A + Math.Tanh(m_B * Math.Sin(m_Teeth * t)) / m_B
            Return New PointR(r * Math.Cos(t), r * Math.Sin(t))
        End Function
    End Class

    ''' <summary>
    ''' The curve moved k along its normal (see ParametricCurve.ParallelPoint).
    ''' </summary>
    Public Class EpicycloidParallel
        Inherits Epicycloid

        Public Sub New(ByVal cusps As Integer, ByVal revolutions As Integer, ByVal delta As Double, ByVal k As Double)
            MyBase.New(cusps, revolutions, delta)
            m_K = k
        End Sub
    End Class

    Public Class HypocycloidParallel
        Inherits Hypocycloid

        Public Sub New(ByVal cusps As Integer, ByVal revolutions As Integer, ByVal delta As Double, ByVal k As Double)
            MyBase.New(cusps, revolutions, delta)
            m_K = k
        End Sub
    End Class

    Public Class RoseParallel
        Inherits Rose

        Public Sub New(ByVal numerator As Integer, ByVal denominator As Integer, ByVal radius As Double, ByVal k As Double)
            MyBase.New(numerator, denominator, radius)
            m_K = k
        End Sub
    End Class

    Public Class OscillatorParallel
        Inherits Oscillator

        Public Sub New(ByVal ax As Double, ByVal ay As Double, ByVal fx As Double, ByVal fy As Double, ByVal phase As Double, ByVal k As Double)
            MyBase.New(ax, ay, fx, fy, phase)
            m_K = k
        End Sub
    End Class

End Namespace
