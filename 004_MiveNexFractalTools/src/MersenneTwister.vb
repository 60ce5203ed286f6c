' Implements the MT19937 Mersenne Twister pseudo-random generator. The seeding constructor fills
' the 624-word state with the standard initialisation recurrence. Next regenerates the whole state
' each time all 624 words have been used, then tempers one word per call. The other methods scale
' that 32-bit output into booleans, integer ranges and doubles.
Namespace MiveNex.FractalTools
Public Class MersenneTwister

    Private Const N As Integer = 624
    Private Const M As Integer = 397
    Private Const MATRIX_A As UInteger = &H9908B0DFUI
    Private Const UPPER_MASK As UInteger = &H80000000UI
    Private Const LOWER_MASK As UInteger = &H7FFFFFFF
    Private mt(N - 1) As UInteger
    ''' <summary>
    ''' After either constructor mti equals N, so the first call to Next regenerates the state
    ''' before returning anything.
    ''' </summary>
    Private mti As Integer = N + 1
    ''' <summary>
    ''' Equal to 2^-32, which maps a UInteger into [0, 1).
    ''' </summary>
    Private Const ToDouble As Double = 1 / 2 ^ 32

    ''' <summary>
    ''' Only the millisecond part of the clock is used, so this constructor can produce at most 1000
    ''' distinct sequences.
    ''' </summary>
    Public Sub New()
        Me.New(CType(DateTime.Now.Millisecond, UInteger))
    End Sub

    Public Sub New(ByVal seed As UInteger)
        mt(0) = seed
        mti = 1
        While mti < N
            ' The product is formed as a 64-bit ULong and masked to 32 bits, so the multiplication
            ' cannot overflow UInteger.
            mt(mti) = CType((1812433253UL * (mt(mti - 1) Xor (mt(mti - 1) >> 30)) + CType(mti, UInteger)) And &HFFFFFFFFUL, UInteger)
            mti += 1
        End While
    End Sub

    Public Function [Next]() As UInteger
        Static mag01() As UInteger = New UInteger() {0, MATRIX_A}
        Dim y As UInteger
        Dim kk As Integer
        ' Twist step: once every word has been consumed, all N words are recomputed. The three
        ' loops handle the wrap-around of the kk + M index.
        If mti >= N Then
            kk = 0
            While kk < N - M
                y = (mt(kk) And UPPER_MASK) Or (mt(kk + 1) And LOWER_MASK)
                mt(kk) = mt(kk + M) Xor (y >> 1) Xor mag01(CType(y And &H1UI, Integer))
                kk += 1
            End While
            While kk < (N - 1)
                y = (mt(kk) And UPPER_MASK) Or (mt(kk + 1) And LOWER_MASK)
                mt(kk) = mt(kk + (M - N)) Xor (y >> 1) Xor mag01(CType(y And &H1UI, Integer))
                kk += 1
            End While
            y = (mt(N - 1) And UPPER_MASK) Or (mt(0) And LOWER_MASK)
            mt(N - 1) = mt(M - 1) Xor (y >> 1) Xor mag01(CType(y And &H1UI, Integer))
            mti = 0
        End If
        y = mt(mti)
        mti += 1
        ' Tempering improves the distribution of bits in the raw state word.
        y = y Xor y >> 11
        y = y Xor ((y << 7) And &H9D2C5680UI)
        y = y Xor ((y << 15) And &HEFC60000UI)
        y = y Xor (y >> 18)
        Return y
    End Function

    Public Function NextBoolean() As Boolean
        ' LOWER_MASK is 2^31 - 1, so this returns True for roughly half of all outputs.
        Return [Next]() < LOWER_MASK
    End Function

    Public Function [Next](ByVal max As Integer) As Integer
        ' For a positive max the result lies in 0 to max-1. For example, with max = 10 and a raw
        ' output of 2^31, the scaled value is 0.5 and the result is 5.
        Return CType(Math.Floor(max * ([Next]() * ToDouble)), Integer)
    End Function

    Public Function [Next](ByVal min As Integer, ByVal max As Integer) As Integer
        Return CType(Math.Floor(min + (max - min) * ([Next]() * ToDouble)), Integer)
    End Function

    Public Function NextDouble() As Double
        Return [Next]() * ToDouble
    End Function

End Class
End Namespace
