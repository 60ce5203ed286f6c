''' <summary>
''' Perlin gradient noise summed over octaves: octave n has amplitude Amplitude0 * AmplitudeFactor^n
''' and frequency Frequency0 * FrequencyFactor^n. The Abs sums add the absolute value of each
''' octave, which gives turbulence. The 2D sums are the 3D sums at z = 0.
''' </summary>
Public Class PerlinNoise

    Public Amplitude0 As Double = 1
    Public Frequency0 As Double = 1
    Public AmplitudeFactor As Double = 0.5
    Public FrequencyFactor As Double = 2
    Public Octaves As Integer = 4

    ''' <summary>
    ''' A fixed shuffle of 0..255 repeated twice, the same in every run, so the noise is repeatable.
    ''' </summary>
    Private Shared m_P(511) As Integer

    Shared Sub New()
        Dim r As New Random(0)
        For i As Integer = 0 To 255
            m_P(i) = i
        Next
        For i As Integer = 255 To 1 Step -1
            Dim j As Integer = r.Next(i + 1)
            Dim t As Integer = m_P(i) : m_P(i) = m_P(j) : m_P(j) = t
        Next
        For i As Integer = 0 To 255
            m_P(256 + i) = m_P(i)
        Next
    End Sub

    Public Function Sum2D(ByVal x As Double, ByVal y As Double) As Double
        Return Sum(x, y, 0, False)
    End Function

    Public Function SumAbs2D(ByVal x As Double, ByVal y As Double) As Double
        Return Sum(x, y, 0, True)
    End Function

    Public Function Sum3D(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double
        Return Sum(x, y, z, False)
    End Function

    Public Function SumAbs3D(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double
        Return Sum(x, y, z, True)
    End Function

    Private Function Sum(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal absolute As Boolean) As Double
        Dim a As Double = Amplitude0, f As Double = Frequency0, s As Double = 0
        For i As Integer = 1 To Octaves
            Dim n As Double = Noise(x * f, y * f, z * f)
            If absolute Then n = Math.Abs(n)
            s += a * n
            a *= AmplitudeFactor
            f *= FrequencyFactor
        Next
        Return s
    End Function

    ''' <summary>
    ''' Noise in about -1..1, zero at every integer lattice point.
    ''' </summary>
    Private Shared Function Noise(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double
        Dim fx As Double = Math.Floor(x), fy As Double = Math.Floor(y), fz As Double = Math.Floor(z)
        Dim xi As Integer = CInt(fx) And 255, yi As Integer = CInt(fy) And 255, zi As Integer = CInt(fz) And 255
        x -= fx : y -= fy : z -= fz
        Dim u As Double = Fade(x), v As Double = Fade(y), w As Double = Fade(z)
        Dim a As Integer = m_P(xi) + yi, aa As Integer = m_P(a) + zi, ab As Integer = m_P(a + 1) + zi
        Dim b As Integer = m_P(xi + 1) + yi, ba As Integer = m_P(b) + zi, bb As Integer = m_P(b + 1) + zi
        Return Lerp(w, Lerp(v, Lerp(u, Grad(m_P(aa), x, y, z), Grad(m_P(ba), x - 1, y, z)), _
                               Lerp(u, Grad(m_P(ab), x, y - 1, z), Grad(m_P(bb), x - 1, y - 1, z))), _
                       Lerp(v, Lerp(u, Grad(m_P(aa + 1), x, y, z - 1), Grad(m_P(ba + 1), x - 1, y, z - 1)), _
                               Lerp(u, Grad(m_P(ab + 1), x, y - 1, z - 1), Grad(m_P(bb + 1), x - 1, y - 1, z - 1))))
    End Function

    Private Shared Function Fade(ByVal t As Double) As Double
        Return t * t * t * (t * (t * 6 - 15) + 10)
    End Function

    Private Shared Function Lerp(ByVal t As Double, ByVal a As Double, ByVal b As Double) As Double
        Return a + t * (b - a)
    End Function

    ''' <summary>
    ''' Dot product of (x, y, z) with one of 12 edge directions of a cube, picked by the hash.
    ''' </summary>
    Private Shared Function Grad(ByVal hash As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double
        Dim h As Integer = hash And 15
        Dim u As Double = If(h < 8, x, y)
        Dim v As Double = If(h < 4, y, If(h = 12 OrElse h = 14, x, z))
        Return If((h And 1) = 0, u, -u) + If((h And 2) = 0, v, -v)
    End Function

End Class
