' Computes one step z → z − correction of a complex root-finding iteration for each method in
' MethodType. The step is built from the value f0, first derivative f1 and second derivative f2 of
' the function at z. Apply first forms the shared ratios f0/f1 and f0·f2/f1² once, only for the
' methods that read them, and then applies the chosen method's formula. ApplyToPolynomial
' evaluates a polynomial and its two derivatives at z by Horner's scheme and passes them to Apply.
' NewtonApplyToPolynomial does the same for Newton alone and skips the second derivative. Every
' complex quotient is worked inline with the same scaled-division block.
Namespace MiveNex.FractalTools

  ''' <summary>
  ''' Has only Shared members and no fields, so calls share no state and may run for many points in
  ''' any order.
  ''' </summary>
  Public Class RootFindingMethod

    ''' <summary>
    ''' Selects the formula in Apply; only ChebyshevHalley and CIterative read Apply's arg
    ''' parameter.
    ''' </summary>
    Public Enum MethodType As Integer
      Newton = 0
      Schroder = 1
      Halley = 2
      Whittaker = 3
      Cauchy = 4
      SuperNewton = 5
      SuperHalley = 6
      ChebyshevHalley = 7
      CIterative = 8
    End Enum

    ''' <summary>
    ''' f0, f1 and f2 are f(z), f'(z) and f''(z), as ApplyToPolynomial supplies them, and the return
    ''' value is the next iterate. ratio1 and ratio2 are filled only for the methods listed in the
    ''' first two Select blocks; the other methods never read them.
    ''' </summary>
    Public Shared Function Apply(ByVal method As MethodType, ByVal arg As Double, ByVal z As ComplexNumber, ByVal f0 As ComplexNumber, ByVal f1 As ComplexNumber, ByVal f2 As ComplexNumber) As ComplexNumber
      Dim ratio2 As ComplexNumber = Nothing, ratio1 As ComplexNumber = Nothing
      Dim t1, t2 As Double
      Dim num, den, quo As ComplexNumber

      Select Case method
        ' ratio1 = f0/f1. A zero denominator yields ComplexInfinity, and a purely real denominator
        ' divides each part directly. Otherwise both parts are scaled by the ratio of the smaller
        ' to the larger denominator component, so den.R² + den.I² is never formed and cannot
        ' overflow.
        Case MethodType.Newton, MethodType.Schroder, MethodType.SuperNewton, MethodType.SuperHalley, MethodType.ChebyshevHalley, MethodType.CIterative
          num = f0
          den = f1
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            ' A purely imaginary denominator d·i gives (a + b·i)/(d·i) = b/d − (a/d)·i.
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            ' Example: num = 1 + 2i, den = 3 + 4i; |3| < |4| so t1 = 0.75, t2 = 4 + 0.75·3 = 6.25,
            ' quo = (0.75 + 2)/6.25 + (1.5 − 1)/6.25·i = 0.44 + 0.08i, which equals (1 + 2i)/(3 +
            ' 4i).
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          ratio1 = quo
      End Select

      Select Case method
        ' ratio2 = f0·f2/f1², written L in the comments below. It is divided with the same block
        ' as ratio1.
        Case MethodType.Whittaker, MethodType.SuperNewton, MethodType.SuperHalley, MethodType.ChebyshevHalley, MethodType.CIterative
          num.R = f0.R * f2.R - f0.I * f2.I
          num.I = f0.R * f2.I + f0.I * f2.R
          ' The real part of f1² is taken as (R + I)(R − I) rather than R² − I².
          den.R = (f1.R + f1.I) * (f1.R - f1.I)
          den.I = 2 * f1.R * f1.I
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          ratio2 = quo
      End Select

      Dim result As ComplexNumber = Nothing
      Select Case method
        ' Example for f(z) = z² − 1 at z = 2: f0 = 3, f1 = 4, ratio1 = 0.75, so the result is
        ' 1.25.
        Case MethodType.Newton
          result.R = z.R - ratio1.R
          result.I = z.I - ratio1.I

        ' Schroder step: z − f0·f1/(f1² − f0·f2). Here quo first holds f0·f2 and is only then
        ' overwritten by the quotient.
        Case MethodType.Schroder
          num.R = f0.R * f1.R - f0.I * f1.I
          num.I = f0.R * f1.I + f0.I * f1.R
          den.R = (f1.R + f1.I) * (f1.R - f1.I)
          den.I = 2 * f1.R * f1.I
          quo.R = f0.R * f2.R - f0.I * f2.I
          quo.I = f0.R * f2.I + f0.I * f2.R
          den.R = den.R - quo.R
          den.I = den.I - quo.I
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          result.R = z.R - quo.R
          result.I = z.I - quo.I

        ' Halley step in two divisions. The first gives f0·f2/(2·f1), and the result is z − f0/(f1
        ' − that quotient).
        Case MethodType.Halley
          num.R = f0.R * f2.R - f0.I * f2.I
          num.I = f0.R * f2.I + f0.I * f2.R
          den.R = 2 * f1.R
          den.I = 2 * f1.I
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          num = f0
          den.R = f1.R - quo.R
          den.I = f1.I - quo.I
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          result.R = z.R - quo.R
          result.I = z.I - quo.I

        ' Whittaker forms f0/(2·f1) and multiplies it by (2 − L), so the step is (f0/f1)(1 − L/2).
        ' It reads ratio2 but not ratio1, which is why it is absent from the first Select.
        Case MethodType.Whittaker
          num = f0
          den.R = f1.R * 2
          den.I = f1.I * 2
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          num.R = 2 - ratio2.R
          num.I = -ratio2.I
          den.R = num.R * quo.R - num.I * quo.I
          den.I = num.R * quo.I + num.I * quo.R
          result.R = z.R - den.R
          result.I = z.I - den.I

        ' Cauchy takes s = ComplexNumber.Sqrt(f1² − 2·f0·f2) and steps by 2·f0/(f1 ± s).
        Case MethodType.Cauchy
          num.R = (f1.R + f1.I) * (f1.R - f1.I)
          num.I = 2 * f1.R * f1.I
          den.R = 2 * (f0.R * f2.R - f0.I * f2.I)
          den.I = 2 * (f0.R * f2.I + f0.I * f2.R)
          quo.R = num.R - den.R
          quo.I = num.I - den.I
          quo = ComplexNumber.Sqrt(quo)
          num.R = f1.R + quo.R
          num.I = f1.I + quo.I
          den.R = f1.R - quo.R
          den.I = f1.I - quo.I
          ' The sign giving the larger squared magnitude becomes the denominator, which gives the
          ' smaller of the two possible steps. On a tie f1 − s is kept.
          t1 = num.R * num.R + num.I * num.I
          t2 = den.R * den.R + den.I * den.I
          If t1 > t2 Then
            den = num
          End If
          num.R = 2 * f0.R
          num.I = 2 * f0.I
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          result.R = z.R - quo.R
          result.I = z.I - quo.I

        ' SuperNewton step: (f0/f1)(1 + L/2), a single complex product with no division.
        Case MethodType.SuperNewton
          num = ratio1
          den.R = 1 + 0.5 * ratio2.R
          den.I = 0.5 * ratio2.I
          quo.R = num.R * den.R - num.I * den.I
          quo.I = num.R * den.I + num.I * den.R
          result.R = z.R - quo.R
          result.I = z.I - quo.I

        ' SuperHalley step: (f0/f1)(1 + L/(2(1 − L))). L = 1 makes the denominator zero, so the
        ' division takes the ComplexInfinity branch.
        Case MethodType.SuperHalley
          num = ratio2
          den.R = 2 * (1 - ratio2.R)
          den.I = -2 * ratio2.I
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          ' Adding 1 to the real part adds the complex number one.
          quo.R = quo.R + 1
          num.R = ratio1.R * quo.R - ratio1.I * quo.I
          num.I = ratio1.R * quo.I + ratio1.I * quo.R
          result.R = z.R - num.R
          result.I = z.I - num.I

        ' ChebyshevHalley uses the factor 1 + L/(2(1 − arg·L)). arg = 0 gives SuperNewton's factor
        ' and arg = 1 gives SuperHalley's. arg = 0.5 gives 2/(2 − L), the same step as the Halley
        ' case.
        Case MethodType.ChebyshevHalley
          num = ratio2
          den.R = 2 * (1 - arg * ratio2.R)
          den.I = 2 * (-arg * ratio2.I)
          If den.I = 0 Then
            If den.R = 0 Then
              quo = ComplexConstants.ComplexInfinity
            Else
              quo.R = num.R / den.R
              If num.I = 0 Then
                quo.I = 0
              Else
                quo.I = num.I / den.R
              End If
            End If
          ElseIf den.R = 0 Then
            quo.R = num.I / den.I
            quo.I = -num.R / den.I
          Else
            t1 = den.R
            t2 = den.I
            If t1 < 0 Then
              t1 = -t1
            End If
            If t2 < 0 Then
              t2 = -t2
            End If
            If t1 < t2 Then
              t1 = den.R / den.I
              t2 = den.I + t1 * den.R
              quo.R = (num.R * t1 + num.I) / t2
              quo.I = (num.I * t1 - num.R) / t2
            Else
              t1 = den.I / den.R
              t2 = den.R + t1 * den.I
              quo.R = (num.R + num.I * t1) / t2
              quo.I = (num.I - num.R * t1) / t2
            End If
          End If
          quo.R = quo.R + 1
          num.R = ratio1.R * quo.R - ratio1.I * quo.I
          num.I = ratio1.R * quo.I + ratio1.I * quo.R
          result.R = z.R - num.R
          result.I = z.I - num.I

        ' CIterative uses the factor 1 + L/2 + arg·L², which reduces to SuperNewton's step when
        ' arg = 0.
        Case MethodType.CIterative
          ' The real part of L² is taken as (R + I)(R − I), the same form used for f1² above.
          num.R = (ratio2.R + ratio2.I) * (ratio2.R - ratio2.I)
          num.I = 2 * ratio2.R * ratio2.I
          num.R = num.R * arg
          num.I = num.I * arg
          num.R = num.R + (1 + 0.5 * ratio2.R)
          num.I = num.I + 0.5 * ratio2.I
          den.R = ratio1.R * num.R - ratio1.I * num.I
          den.I = ratio1.R * num.I + ratio1.I * num.R
          result.R = z.R - den.R
          result.I = z.I - den.I
      End Select
      Return result
    End Function

    ''' <summary>
    ''' coef(0) is the leading coefficient and the last entry is the constant term, so degree =
    ''' element count − 1. Horner's scheme gives p(z), p'(z) and p''(z)/2 in one pass.
    ''' </summary>
    Public Shared Function ApplyToPolynomial(ByVal method As MethodType, ByVal arg As Double, ByVal coefficients As ComplexExpr.ComplexSymbol, ByVal z As ComplexNumber) As ComplexNumber
      Dim coef() As ComplexNumber = coefficients.ArrayData
      Dim k As Integer
      Dim degree As Integer = coefficients.ArrayDim1 - 1
      Dim tmp As Double
      Dim p As ComplexNumber = coef(0)
      Dim dp As ComplexNumber = ComplexConstants.ComplexZero
      Dim d2p As ComplexNumber = ComplexConstants.ComplexZero

      ' The order within each k matters. d2p must use dp before it advances, and dp must use p
      ' before it advances. k = 1 and k = 2 are shortcuts for 0·z + dp and 0·z + p, because the
      ' accumulators start at zero.
      For k = 1 To degree
        If k = 1 Then
          dp = p
        Else
          If k = 2 Then
            d2p = dp
          Else
            ' tmp holds the new real part because the imaginary part still needs the old real
            ' part.
            tmp = d2p.R * z.R - d2p.I * z.I
            d2p.I = d2p.R * z.I + d2p.I * z.R
            d2p.R = tmp
            d2p.R = d2p.R + dp.R
            d2p.I = d2p.I + dp.I
          End If
          tmp = dp.R * z.R - dp.I * z.I
          dp.I = dp.R * z.I + dp.I * z.R
          dp.R = tmp
          dp.R = dp.R + p.R
          dp.I = dp.I + p.I
        End If
        tmp = p.R * z.R - p.I * z.I
        p.I = p.R * z.I + p.I * z.R
        p.R = tmp
        p.R = p.R + coef(k).R
        p.I = p.I + coef(k).I
      Next k

      ' d2p holds p''/2, so doubling gives p''. Example: coef = {1, 0, −1} (z² − 1) at z = 2 ends
      ' with p = 3, dp = 4, d2p = 1 → 2. With one coefficient the loop never runs and dp stays
      ' zero.
      d2p.R = d2p.R * 2
      d2p.I = d2p.I * 2
      Return Apply(method, arg, z, p, dp, d2p)
    End Function

    ''' <summary>
    ''' Gives the same result as ApplyToPolynomial with MethodType.Newton, using the same
    ''' coefficient order, but tracks only p and p'.
    ''' </summary>
    Public Shared Function NewtonApplyToPolynomial(ByVal z As ComplexNumber, ByVal coefficients As ComplexExpr.ComplexSymbol) As ComplexNumber
      Dim coef() As ComplexNumber = coefficients.ArrayData
      Dim k As Integer
      Dim degree As Integer = coefficients.ArrayDim1 - 1
      Dim t1, t2 As Double
      Dim p As ComplexNumber = coef(0)
      Dim dp As ComplexNumber = ComplexConstants.ComplexZero
      Dim quo As ComplexNumber

      For k = 1 To degree
        If k = 1 Then
          dp = p
        Else
          t1 = dp.R * z.R - dp.I * z.I
          dp.I = dp.R * z.I + dp.I * z.R
          dp.R = t1
          dp.R = dp.R + p.R
          dp.I = dp.I + p.I
        End If
        t1 = p.R * z.R - p.I * z.I
        p.I = p.R * z.I + p.I * z.R
        p.R = t1
        p.R = p.R + coef(k).R
        p.I = p.I + coef(k).I
      Next k

      ' Same scaled division as in Apply. A zero derivative, for example from a single
      ' coefficient, yields ComplexInfinity.
      If dp.I = 0 Then
        If dp.R = 0 Then
          quo = ComplexConstants.ComplexInfinity
        Else
          quo.R = p.R / dp.R
          If p.I = 0 Then
            quo.I = 0
          Else
            quo.I = p.I / dp.R
          End If
        End If
      ElseIf dp.R = 0 Then
        quo.R = p.I / dp.I
        quo.I = -p.R / dp.I
      Else
        t1 = dp.R
        t2 = dp.I
        If t1 < 0 Then
          t1 = -t1
        End If
        If t2 < 0 Then
          t2 = -t2
        End If
        If t1 < t2 Then
          t1 = dp.R / dp.I
          t2 = dp.I + t1 * dp.R
          quo.R = (p.R * t1 + p.I) / t2
          quo.I = (p.I * t1 - p.R) / t2
        Else
          t1 = dp.I / dp.R
          t2 = dp.R + t1 * dp.I
          quo.R = (p.R + p.I * t1) / t2
          quo.I = (p.I - p.R * t1) / t2
        End If
      End If

      ' p is reused to hold the returned z − p/p'.
      p.R = z.R - quo.R
      p.I = z.I - quo.I
      Return p
    End Function

  End Class
End Namespace
