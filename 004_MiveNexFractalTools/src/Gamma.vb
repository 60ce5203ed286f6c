'Gamma:  Gamma function and Factorial code
Namespace MiveNex.FractalTools
Public Class Gamma

    'Factorial support
#Region "factorial support"

    'Member variables to store factorial values
    Private Shared m_Factorial() As Double
    Private Shared m_FactorialLog() As Double
    Private Shared m_FactorialRecip() As Double
    Private Shared m_FactorialLogRecip() As Double
    ''' <summary>
    ''' Calling the initializer here fills all four tables once, when the class is first used, and
    ''' records 70 as the largest tabulated n; entry 0 stays 0, so callers treat n = 0 themselves.
    ''' </summary>
    Private Shared m_FactorialMax As Integer = InitializeFactorialArrays(70)

    Private Shared Function InitializeFactorialArrays(ByVal max As Integer) As Integer

        Dim factorial As Double = 1.0

        'Initialize arrays
        ReDim m_Factorial(max)
        ReDim m_FactorialLog(max)
        ReDim m_FactorialRecip(max)
        ReDim m_FactorialLogRecip(max)

        ' Running product; e.g. i = 3 stores 6, 1/6, ln 6 and -ln 6.
        For i As Integer = 1 To max
            factorial *= CDbl(i)
            Dim factorialRecip As Double = 1.0 / factorial
            m_Factorial(i) = factorial
            m_FactorialLog(i) = Math.Log(factorial)
            m_FactorialRecip(i) = factorialRecip
            m_FactorialLogRecip(i) = Math.Log(factorialRecip)
        Next

        Return max

    End Function

#End Region

    'Gamma and Beta functions
#Region "gamma and beta functions"

    ''' <summary>
    ''' Sums a constant plus coeff/(z + n - 1) for each further table entry, then returns log(sum) +
    ''' (z - 0.5)·log(z + 4.7421875 - 0.5) - (z + 4.7421875 - 0.5) plus a fixed real constant.
    ''' </summary>
    Public Shared Function LogGamma(ByVal z1 As ComplexNumber) As ComplexNumber

        'NOTE: this function assumes that R >= 0.5

        Dim log_result As ComplexNumber

        ' An exact shortcut for z = 0.5 alone; every other input goes through the series.
        If z1.R = 0.5 AndAlso z1.I = 0.0# Then

            'LogGamma(0.5) = Log(Sqrt(Pi))
            log_result = New ComplexNumber(0.5723649429247001, 0.0#)

        Else

            Dim numerator As New ComplexNumber(m_GammaCoeff(0), 0.0#)
            For n As Integer = 1 To m_GammaCoeff.Length - 1

                'Setup
                Dim coeff As Double = m_GammaCoeff(n)
                ' Denominator z + n - 1, so n = 1 divides by z itself.
                Dim denominator As New ComplexNumber(z1.R + CDbl(n) - 1, z1.I)
                Dim fraction As ComplexNumber
                Dim x As Double = denominator.R
                Dim y As Double = denominator.I

                'Apply absolute value
                If x < 0.0# Then
                    x = -x
                End If
                If y < 0.0# Then
                    y = -y
                End If

                'Divide numerator by denominator
                '(Take into account potential divide by zero)
                If x = 0.0# AndAlso y = 0.0# Then
                    ' A zero denominator, e.g. z = 0 at n = 1 or z = -2 at n = 3, ends the whole
                    ' computation with ComplexInfinity.
                    Return ComplexConstants.ComplexInfinity
                ElseIf x < y Then
                    ' Divides the real coeff by the complex denominator via a ratio of its smaller
                    ' to larger component, which avoids squaring large values.
                    Dim z As Double = denominator.R / denominator.I
                    Dim w As Double = denominator.I + z * denominator.R
                    fraction.R = coeff * z / w
                    fraction.I = -coeff / w
                Else
                    ' E.g. coeff 2 over 1 + 1i: z = 1, w = 2, giving 1 - 1i.
                    Dim z As Double = denominator.I / denominator.R
                    Dim w As Double = denominator.R + z * denominator.I
                    fraction.R = coeff / w
                    fraction.I = -coeff * z / w
                End If

                'Increment numerator
                numerator.R += fraction.R
                numerator.I += fraction.I

            Next

            'Compute theLogGamma function
            Dim t As Double = numerator.R * numerator.R + numerator.I * numerator.I
            ' Epsilon keeps Log from returning negative infinity when the sum is exactly zero.
            If t = 0.0# Then t = [Double].Epsilon
            ' Complex log, taking half the log of the squared modulus for the real part and Atan2
            ' for the phase.
            Dim term1 As New ComplexNumber(0.5 * Math.Log(t), Math.Atan2(numerator.I, numerator.R))
            Dim arg As New ComplexNumber(z1.R + 4.7421875 - 0.5, z1.I)

            t = arg.R * arg.R + arg.I * arg.I
            If t = 0.0# Then t = [Double].Epsilon
            Dim term2 As New ComplexNumber(0.5 * Math.Log(t), Math.Atan2(arg.I, arg.R))
            Dim t1 As New ComplexNumber(z1.R - 0.5, z1.I)

            ' t and t2 are the real and imaginary parts of term2·t1 - arg.
            t = term2.R * t1.R - term2.I * t1.I - arg.R
            Dim t2 As Double = term2.R * t1.I + term2.I * t1.R - arg.I

            log_result = New ComplexNumber(term1.R + t + 0.918938533204673, term1.I + t2)

        End If

        Return log_result

    End Function

    Public Shared Function bn(ByVal z1 As ComplexNumber) As ComplexNumber

        ' An infinite real part is returned unchanged rather than passed to ComplexNumber.Exp.
        Dim logGammaResult As ComplexNumber = LogGamma(z1)
        If [Double].IsInfinity(logGammaResult.R) Then
            Return logGammaResult
        Else
            Return ComplexNumber.Exp(logGammaResult)
        End If

    End Function

    Public Shared Function Factorial(ByVal n As Integer) As Double

        ' Nothing converts to 0.0 for a Double, so any n < 0 returns 0.
        If n = 0 Then Return 1.0#
        If n <= 0 Then Return Nothing
        ' Table lookup up to 70; beyond that the Stirling approximation sqrt(2πn)(n/e)^n, which
        ' becomes PositiveInfinity once the power exceeds Double's range.
        If n <= m_FactorialMax Then
            Return m_Factorial(n)
        Else
            Return Math.Sqrt(2.0# * Math.PI * CDbl(n)) * (CDbl(n) / Math.E) ^ n
        End If

    End Function

    Public Shared Function LogFactorial(ByVal n As Integer) As Double

        ' n = 0 returns 0, which equals log(0!); negatives also return 0.
        If n <= 0 Then Return Nothing
        If n <= m_FactorialMax Then
            Return m_FactorialLog(n)
        Else
            ' Log form of the same Stirling approximation, n ln n - n + ½ ln n + ln sqrt(2π),
            ' which stays finite where Factorial overflows.
            Return CDbl(n) * Math.Log(CDbl(n)) - CDbl(n) + Math.Log(CDbl(n)) * 0.5 + Math.Log(Math.Sqrt(2.0# * Math.PI))
        End If

    End Function

    Public Shared Function RecipFactorial(ByVal n As Integer) As Double

        ' Matches Factorial: 1 for n = 0 and 0 for negatives.
        If n = 0 Then Return 1.0#
        If n <= 0 Then Return Nothing
        If n <= m_FactorialMax Then
            Return m_FactorialRecip(n)
        Else
            ' Reciprocal of the Stirling value; it becomes 0 once the denominator overflows.
            Return 1.0# / (Math.Sqrt(2.0# * Math.PI * CDbl(n)) * (CDbl(n) / Math.E) ^ n)
        End If

    End Function

    Public Shared Function LogRecipFactorial(ByVal n As Integer) As Double

        ' The negative of LogFactorial for positive n; n <= 0 returns the same 0.
        If n <= 0 Then Return Nothing
        If n <= m_FactorialMax Then
            Return m_FactorialLogRecip(n)
        Else
            Return -(CDbl(n) * Math.Log(CDbl(n)) - CDbl(n) + Math.Log(CDbl(n)) * 0.5 + Math.Log(Math.Sqrt(2.0# * Math.PI)))
        End If

    End Function

    ''' <summary>
    ''' Fifteen coefficients: element 0 is the constant term, and elements 1 to 14 each pair with
    ''' one denominator in LogGamma.
    ''' </summary>
    Private Shared m_GammaCoeff() As Double = New Double() { _
         0.999999999999997, _
         57.1562356658629, _
         -59.5979603554755, _
         14.1360979747417, _
         -0.49191381609762, _
         0.0000339946499848119, _
         0.0000465236289270486, _
         -0.0000983744753048796, _
         0.000158088703224912, _
         -0.000210264441724105, _
         0.000217439618115213, _
         -0.000164318106536764, _
         0.0000844182239838528, _
         -0.0000261908384015814, _
         0.00000368991826595316}

#End Region

End Class
End Namespace
