' Evaluates complex polynomials, their derivatives, and quotients of two polynomials with their
' derivatives, all by Horner's rule with complex multiplication written out on real and imaginary
' parts. Coefficients come from a ComplexSymbol's ArrayData, highest degree first: cvals(0) is the
' leading coefficient and the last entry is the constant term. The derivative routines run a
' second Horner recurrence alongside the value. The quotient routines build on
' EvaluatePolynomialAndDerivative and combine the results with the quotient rule.
Imports MiveNex.FractalTools.ComplexExpr
Imports MiveNex.FractalTools.ComplexConstants

Namespace MiveNex.FractalTools
Public Class Horner

    Public Shared Function EvaluatePolynomial(ByVal z As ComplexNumber, ByVal coefficients As ComplexSymbol) As ComplexNumber
        Dim cvals() As ComplexNumber = coefficients.ArrayData
        Dim result As ComplexNumber
        Dim j As Integer
        ' jmax is the last coefficient index, so with a single coefficient the loop is skipped and
        ' the value is just cvals(0).
        Dim jmax As Integer = coefficients.ArrayDim1 - 1

        Dim U As Double

        result = cvals(0)
        For j = 1 To jmax

            'Complex Multiplication
            U = result.R * z.R - result.I * z.I
            result.I = result.R * z.I + result.I * z.R
            ' U holds the new real part because the imaginary part above still needs the old
            ' result.R; assigning R directly would corrupt I.
            result.R = U

            result.R = result.R + cvals(j).R
            result.I = result.I + cvals(j).I
        Next

        Return result
    End Function

    Public Shared Function EvaluatePolynomialDerivative(ByVal z As ComplexNumber, ByVal coefficients As ComplexSymbol) As ComplexNumber
        Dim cvals() As ComplexNumber = coefficients.ArrayData
        Dim result As ComplexNumber
        Dim deriv As ComplexNumber
        Dim j As Integer
        Dim jmax As Integer = coefficients.ArrayDim1 - 1

        Dim U As Double

        ' Starting at zero means a constant polynomial, where the loop never runs, returns a
        ' derivative of zero.
        deriv = ComplexConstants.ComplexZero
        result = cvals(0)
        For j = 1 To jmax
            If j = 1 Then
                ' The derivative takes the leading coefficient first, then becomes deriv*z plus
                ' the value before this step updates it, so it must run ahead of the value update.
                ' For 2z²+3z+5 at z=1: step 1 gives deriv=2 and value=5; step 2 gives deriv=2+5=7
                ' and value=10, matching 4z+3=7.
                deriv = result
            Else

                'Complex Multiplication
                U = deriv.R * z.R - deriv.I * z.I
                deriv.I = deriv.R * z.I + deriv.I * z.R
                deriv.R = U

                deriv.R = deriv.R + result.R
                deriv.I = deriv.I + result.I
            End If

            'Complex Multiplication
            U = result.R * z.R - result.I * z.I
            result.I = result.R * z.I + result.I * z.R
            result.R = U

            result.R = result.R + cvals(j).R
            result.I = result.I + cvals(j).I
        Next

        Return deriv
    End Function

    ''' <summary>
    ''' result must hold at least two elements; the value goes to index 0 and the derivative to
    ''' index 1.
    ''' </summary>
    Public Shared Sub EvaluatePolynomialAndDerivative(ByVal z As ComplexNumber, ByVal coefficients As ComplexSymbol, ByVal result() As ComplexNumber)
        Dim cvals() As ComplexNumber = coefficients.ArrayData
        Dim func, deriv As ComplexNumber
        Dim j As Integer
        Dim jmax As Integer = coefficients.ArrayDim1 - 1

        Dim U As Double

        deriv = ComplexConstants.ComplexZero
        func = cvals(0)
        For j = 1 To jmax
            If j = 1 Then
                deriv = func
            Else
                'deriv = deriv * z + func
                'Complex Multiplication
                U = deriv.R * z.R - deriv.I * z.I
                deriv.I = deriv.R * z.I + deriv.I * z.R
                deriv.R = U

                deriv.R = deriv.R + func.R
                deriv.I = deriv.I + func.I
            End If

            'func = func * z + cvals(j)
            'Complex Multiplication
            U = func.R * z.R - func.I * z.I
            func.I = func.R * z.I + func.I * z.R
            func.R = U

            func.R = func.R + cvals(j).R
            func.I = func.I + cvals(j).I
        Next

        result(0) = func
        result(1) = deriv
    End Sub

    Public Shared Function EvaluatePolynomialQuotient(ByVal z As ComplexNumber, ByVal coef0 As ComplexSymbol, ByVal coef1 As ComplexSymbol) As ComplexNumber
        Dim num, denom As ComplexNumber

        num = Horner.EvaluatePolynomial(z, coef0)
        denom = Horner.EvaluatePolynomial(z, coef1)

        Return ComplexNumber.Divide(num, denom)
    End Function

    Public Shared Function EvaluatePolynomialQuotientDerivative(ByVal z As ComplexNumber, ByVal coef0 As ComplexSymbol, ByVal coef1 As ComplexSymbol) As ComplexNumber
        Dim f, fdash, g, gdash As ComplexNumber
        Dim vals0(1), vals1(1) As ComplexNumber
        Dim num, denom As ComplexNumber

        ' One pass per polynomial yields both f, f' and g, g' for the quotient rule (f/g)' = (g·f'
        ' − f·g')/g².
        Horner.EvaluatePolynomialAndDerivative(z, coef0, vals0)
        Horner.EvaluatePolynomialAndDerivative(z, coef1, vals1)

        f = vals0(0)
        fdash = vals0(1)
        g = vals1(0)
        gdash = vals1(1)

        'denom = g * g
        denom.R = (g.R + g.I) * (g.R - g.I)
        ' The real part of g squared is written as (R+I)(R−I), which equals R²−I².
        denom.I = 2 * g.R * g.I
        'num = g * fdash - f * gdash
        num.R = g.R * fdash.R - g.I * fdash.I - (f.R * gdash.R - f.I * gdash.I)
        num.I = g.R * fdash.I + g.I * fdash.R - (f.R * gdash.I + f.I * gdash.R)

        Return ComplexNumber.Divide(num, denom)
    End Function

    Public Shared Sub EvaluatePolynomialQuotientAndDerivative(ByVal z As ComplexNumber, ByVal coef0 As ComplexSymbol, ByVal coef1 As ComplexSymbol, ByVal result() As ComplexNumber)
        Dim f, fdash, g, gdash As ComplexNumber
        Dim vals0(1), vals1(1) As ComplexNumber
        Dim num, denom As ComplexNumber

        Horner.EvaluatePolynomialAndDerivative(z, coef0, vals0)
        Horner.EvaluatePolynomialAndDerivative(z, coef1, vals1)

        f = vals0(0)
        fdash = vals0(1)
        g = vals1(0)
        gdash = vals1(1)

        denom.R = (g.R + g.I) * (g.R - g.I)
        denom.I = 2 * g.R * g.I
        num.R = g.R * fdash.R - g.I * fdash.I - (f.R * gdash.R - f.I * gdash.I)
        num.I = g.R * fdash.I + g.I * fdash.R - (f.R * gdash.I + f.I * gdash.R)

        ' The value f/g reuses the same Horner passes as the derivative, saving the separate
        ' evaluations EvaluatePolynomialQuotient would make.
        result(0) = ComplexNumber.Divide(f, g)
        result(1) = ComplexNumber.Divide(num, denom)
    End Sub

End Class
End Namespace
