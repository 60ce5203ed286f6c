' Collapses the R parts of the first count complex values into one Double using a chosen
' aggregate: the value of smallest magnitude, a sum, a product, power and Lehmer means,
' quasi-arithmetic means built from a function f and its inverse, or the variance. Apply runs one
' accumulation loop whose Select Case feeds each value into shared totals (sum, sum2, product,
' best). A second Select Case then turns those totals into the result. An infinite input or a
' singular point ends the loop early and yields a sentinel value instead. BlendTypeDescriptors
' supplies display labels in the same order as the BlendType members.
Imports MiveNex

Namespace MiveNex.FractalTools
''' <summary>
''' Holds only shared members, so callers use it without creating an instance.
''' </summary>
Public Class Blend

    ''' <summary>
    ''' Member order matters: each member's integer value is its index into the BlendTypeDescriptors
    ''' array, so members and labels must be added or moved together.
    ''' </summary>
    Public Enum BlendType As Integer
        Minimum
        Sum
        Product
        PowerMeanNeg2
        PowerMeanNeg1
        PowerMean0
        PowerMean1
        PowerMean2
        LehmerMeanNeg2
        LehmerMeanNeg1
        LehmerMean0
        LehmerMean1
        LehmerMean2
        GeneralizedMean1
        GeneralizedMean2
        GeneralizedMean3
        GeneralizedMean4
        GeneralizedMean5
        GeneralizedMean6
        GeneralizedMean7
        GeneralizedMean8
        GeneralizedMean9
        GeneralizedMean10
        GeneralizedMean11
        GeneralizedMean12
        GeneralizedMean13
        GeneralizedMean14
        Variance
    End Enum

    Public Shared Function BlendTypeDescriptors() As String()
        ' A Static local is built once, and every call returns the same array object, so a caller
        ' that writes into it changes the labels that later callers see.
        Static sv() As String = { _
                                 "Minimum", _
                                 "Sum", _
                                 "Product", _
                                 "Power Mean: -2", _
                                 "Power Mean: -1 (Harmonic Mean)", _
                                 "Power Mean: 0 (Geometric Mean)", _
                                 "Power Mean: 1 (Arithmetic Mean)", _
                                 "Power Mean: 2 (Quadratic Mean)", _
                                 "Lehmer Mean: -2", _
                                 "Lehmer Mean: -1", _
                                 "Lehmer Mean: 0 (Harmonic Mean)", _
                                 "Lehmer Mean: 1 (Arithmetic Mean)", _
                                 "Lehmer Mean: 2 (ContraHarmonic Mean)", _
                                 "Generalized Mean: f(x)=(x+R)/(x-R)", _
                                 "Generalized Mean: f(x)=(R-x)/(x+R)", _
                                 "Generalized Mean: f(x)=1/(R+x)+1/(R-x)", _
                                 "Generalized Mean: f(x)= x/(R+x)-x/(R-x)", _
                                 "Generalized Mean: f(x)=Sin(R*x)", _
                                 "Generalized Mean: f(x)=Cos(R*x)", _
                                 "Generalized Mean: f(x)=Tan(R*x)", _
                                 "Generalized Mean: f(x)=Cot(R*x)", _
                                 "Generalized Mean: f(x)=Sec(R*x)", _
                                 "Generalized Mean: f(x)=Csc(R*x)", _
                                 "Generalized Mean: f(x)=Sinh(x)", _
                                 "Generalized Mean: f(x)=Csch(x)", _
                                 "Generalized Mean: f(x)=Log(x)", _
                                 "Generalized Mean: f(x)=Exp(x)", _
                                 "Variance" _
                                }
        Return sv
    End Function

    ''' <summary>
    ''' BlendArgR is the R parameter of GeneralizedMean1 through GeneralizedMean10 and is ignored by
    ''' the other blends. BlendAbs folds negative inputs to their magnitude before blending. values
    ''' must hold at least count elements, and later elements are not read. Returns Double.MaxValue
    ''' for an infinite input or a generalized singular point, and 0 when a power or Lehmer mean
    ''' meets a zero input.
    ''' </summary>
    Public Shared Function Apply(ByVal Blend As BlendType, ByVal BlendArgR As Double, ByVal BlendAbs As Boolean, ByVal values() As ComplexNumber, ByVal count As Integer) As Double

        ' An empty request yields 0 before any averaging, which also keeps every later division by
        ' count from dividing by zero.
        If count <= 0 Then Return 0

        ' Infinity and NaN are flags, not numeric values. NaN marks an infinite input or an
        ' undefined f(x) and maps to Double.MaxValue at the end. Infinity marks a zero where a
        ' reciprocal is needed and maps to 0.
        Dim Infinity, NaN As Boolean
        ' best starts at Double.MaxValue so that any finite value of smaller magnitude replaces
        ' it.
        Dim best As Double = Double.MaxValue
        Dim product As Double = 1
        Dim Sign, i As Integer, num, den, sum2 As Double, inv As Double = Double.MaxValue

        sum2 = 0
        Dim sum, numr, denr, sqmod, val, lam, asinr, sinhr, coshr, tanr, tanhr As Double
        ' Variance needs the mean before deviations can be summed, so it takes an extra pass
        ' first; the mean is kept in asinr, which no other blend uses.
        If Blend = BlendType.Variance Then
            For i = 0 To count - 1
                val = values(i).R
                If Double.IsInfinity(val) Then
                    Infinity = True
                    Exit For
                Else
                    If BlendAbs AndAlso val < 0 Then
                        val = -val
                    End If
                    sum += val
                End If
            Next
            ' If this pass met an infinite value, the mean becomes 0. The main loop then meets the
            ' same value and returns Double.MaxValue, so this mean never reaches a result.
            If Infinity Then
                asinr = 0
            Else
                asinr = sum / count
            End If
            ' Both the flag and the running total are reset so the main loop starts from zero for
            ' the squared deviations.
            Infinity = False
            sum = 0
        End If
        For i = 0 To count - 1
            val = values(i).R
            ' An infinite input stops the loop for every blend type and makes the result
            ' Double.MaxValue.
            If Double.IsInfinity(val) Then
                NaN = True
                Exit For
            Else
                ' With BlendAbs set, every blend sees only non-negative values, so the Sign tests
                ' on inputs below then take the positive branch.
                If BlendAbs AndAlso val < 0 Then
                    val = -val
                End If
                Select Case Blend
                    Case BlendType.Minimum
                        ' Compares magnitudes but stores the signed value, so inputs -1 and 2 give
                        ' -1; on equal magnitudes the earlier value is kept.
                        If Math.Abs(val) < Math.Abs(best) Then
                            best = val
                        End If
                    Case BlendType.Sum
                        sum += val
                    Case BlendType.Product
                        product *= val
                    Case BlendType.PowerMean0
                        product *= val
                    Case BlendType.PowerMean1
                        sum += val
                    Case BlendType.PowerMean2
                        ' Squares keep the sign of their input so negative values pull the total
                        ' down: inputs 3 and -1 give 9 - 1 = 8.
                        If val < 0 Then
                            Sign = -1
                        Else
                            Sign = 1
                        End If
                        sum += Sign * val * val
                    Case BlendType.PowerMeanNeg1
                        ' A zero input makes the reciprocal undefined; the loop stops and the
                        ' blend returns 0.
                        If val = 0 Then
                            Infinity = True
                            GoTo done0
                        End If
                        sum += 1 / val
                    Case BlendType.PowerMeanNeg2
                        If val = 0 Then
                            Infinity = True
                            GoTo done0
                        End If
                        If val < 0 Then
                            Sign = -1
                        Else
                            Sign = 1
                        End If
                        sum += Sign / (val * val)
                    Case BlendType.LehmerMean0
                        If val = 0 Then
                            Infinity = True
                            GoTo done0
                        End If
                        ' sum2 counts the values and sum adds reciprocals, so the final sum2 / sum
                        ' is the harmonic mean: inputs 1 and 4 give 2 / 1.25 = 1.6.
                        sum2 += 1
                        sum += 1 / val
                    Case BlendType.LehmerMean1
                        sum2 += val
                        sum += 1
                    ' The numerator gets signed squares and the denominator plain values: inputs 1
                    ' and 3 give (1 + 9) / (1 + 3) = 2.5.
                    Case BlendType.LehmerMean2
                        If val < 0 Then
                            Sign = -1
                        Else
                            Sign = 1
                        End If
                        sum2 += Sign * val * val
                        sum += val
                    Case BlendType.LehmerMeanNeg1
                        If val = 0 Then
                            Infinity = True
                            GoTo done0
                        End If
                        If val < 0 Then
                            Sign = -1
                        Else
                            Sign = 1
                        End If
                        sum2 += 1 / val
                        sum += Sign / (val * val)
                    ' Accumulates signed x^-2 in sum2 and x^-3 in sum; the cube keeps the input's
                    ' sign without a Sign factor.
                    Case BlendType.LehmerMeanNeg2
                        If val = 0 Then
                            Infinity = True
                            GoTo done0
                        End If
                        sqmod = val * val
                        If val < 0 Then
                            Sign = -1
                        Else
                            Sign = 1
                        End If
                        sum2 += Sign / sqmod
                        sum += 1 / (val * sqmod)
                    ' Each generalized blend adds f(x) to sum, and the final stage applies the
                    ' inverse of f to the mean of f. A point where f is undefined stops the loop
                    ' and returns Double.MaxValue.
                    Case BlendType.GeneralizedMean1
                        num = val - BlendArgR
                        If num = 0 Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += (val + BlendArgR) / num
                    Case BlendType.GeneralizedMean2
                        lam = val + BlendArgR
                        If lam = 0 Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += (BlendArgR - val) / lam
                    Case BlendType.GeneralizedMean3
                        numr = BlendArgR + val
                        denr = BlendArgR - val
                        ' f = 1/(R+x) + 1/(R-x) is undefined at both x = -R and x = R, so both
                        ' denominators are checked.
                        If numr = 0 OrElse denr = 0 Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += 1 / numr + 1 / denr
                    Case BlendType.GeneralizedMean4
                        numr = BlendArgR + val
                        denr = BlendArgR - val
                        If numr = 0 OrElse denr = 0 Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += val / numr - val / denr
                    Case BlendType.GeneralizedMean5
                        sum += Math.Sin(val * BlendArgR)
                    Case BlendType.GeneralizedMean6
                        sum += Math.Cos(val * BlendArgR)
                    Case BlendType.GeneralizedMean7
                        tanr = Math.Tan(val * BlendArgR)
                        If Double.IsInfinity(tanr) Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += tanr
                    Case BlendType.GeneralizedMean8
                        ' The cotangent is taken as the reciprocal of Tan, so a zero tangent is
                        ' the singular point.
                        tanhr = Math.Tan(val * BlendArgR)
                        If tanhr = 0 Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += 1 / tanhr
                    Case BlendType.GeneralizedMean9
                        coshr = Math.Cos(val * BlendArgR)
                        If coshr = 0 Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += 1 / coshr
                    Case BlendType.GeneralizedMean10
                        sinhr = Math.Sin(val * BlendArgR)
                        If sinhr = 0 Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += 1 / sinhr
                    Case BlendType.GeneralizedMean11
                        sum += Math.Sinh(val)
                    Case BlendType.GeneralizedMean12
                        ' Csch is formed as 1 / Sinh(x), which is undefined only at x = 0.
                        coshr = math.sinh(val)
                        if coshr=0 then
                            NaN=true
                            goto done0
                        end if
                        sum += 1 / coshr
                    Case BlendType.GeneralizedMean13
                        ' Log of zero is undefined; negative inputs are handled by taking the log
                        ' of their magnitude.
                        If val = 0 Then
                            NaN = True
                            GoTo done0
                        End If
                        sum += Math.Log(Math.Abs(val))
                    Case BlendType.GeneralizedMean14
                        sum += Math.Exp(val)
                    Case BlendType.Variance
                        ' Squared deviation from the mean computed in the first pass.
                        sum += (val - asinr) * (val - asinr)
                End Select
            End If
        Next
done0:
        ' The singular-case flags take priority over any partly accumulated totals.
        If NaN Then
            val = Double.MaxValue
        ElseIf Infinity Then
            val = 0
        Else
            Select Case Blend
                Case BlendType.Minimum
                    val = best
                Case BlendType.Sum
                    val = sum
                Case BlendType.Product
                    val = product
                Case BlendType.PowerMean0
                    If product < 0 Then
                        Sign = -1
                    Else
                        Sign = 1
                    End If
                    ' Geometric mean of magnitudes with the product's sign reapplied: inputs 2 and
                    ' 8 give 16^(1/2) = 4, and inputs -2 and 8 give -4.
                    val = Sign * Math.Pow(Math.Abs(product), 1& / count)
                Case BlendType.PowerMean1
                    val = sum / count
                ' Undoes the signed squaring: the total 8 from inputs 3 and -1 gives Sqrt(8 / 2) =
                ' 2.
                Case BlendType.PowerMean2
                    If sum < 0 Then
                        Sign = -1
                    Else
                        Sign = 1
                    End If
                    val = Sign * Math.Sqrt(Math.Abs(sum) / count)
                Case BlendType.PowerMeanNeg1
                    ' Harmonic mean: inputs 2 and 6 give 2 / (0.5 + 1/6) = 3.
                    val = count / sum
                Case BlendType.PowerMeanNeg2
                    ' The sign of the reciprocal-square total is reapplied: inputs 1 and 1 give a
                    ' total of 2 and Sqrt(2 / 2) = 1.
                    If sum < 0 Then
                        Sign = -1
                    Else
                        Sign = 1
                    End If
                    val = Sign * Math.Sqrt(count / Math.Abs(sum))
                ' Every Lehmer variant divides the two totals; a zero denominator gives
                ' Double.MaxValue.
                Case BlendType.LehmerMeanNeg2, BlendType.LehmerMeanNeg1, BlendType.LehmerMean0, BlendType.LehmerMean1, BlendType.LehmerMean2
                    If sum = 0 Then
                        val = Double.MaxValue
                    Else
                        val = sum2 / sum
                    End If
                ' The inverse of f(x) = (x+R)/(x-R) is R(y+1)/(y-1): with R = 1 and a single input
                ' 3, f = 2, and the inverse gives 3 back.
                Case BlendType.GeneralizedMean1
                    val = sum / count
                    den = val - 1
                    If den = 0 Then
                        val = Double.MaxValue
                    Else
                        val = (val + 1) / den * BlendArgR
                    End If
                ' The inverse of f(x) = (R-x)/(x+R) is R(1-y)/(1+y): with R = 1 and input 3, f =
                ' -0.5, and (1.5 / 0.5) * 1 = 3.
                Case BlendType.GeneralizedMean2
                    val = sum / count
                    den = val + 1
                    If den = 0 Then
                        val = Double.MaxValue
                    Else
                        val = (1 - val) / den * BlendArgR
                    End If
                ' f simplifies to 2R/(R²-x²), so x² = R(R - 2/y), and the result is the
                ' non-negative root. With R = 2 and input 1, f = 4/3, R - 2/y = 0.5, and Sqrt(1) =
                ' 1.
                Case BlendType.GeneralizedMean3
                    val = sum / count
                    If val = 0 Then
                        val = Double.MaxValue
                    Else
                        val = Math.Sqrt(Math.Abs(BlendArgR * (BlendArgR - 2 / val)))
                    End If
                ' f simplifies to -2x²/(R²-x²), so x² = R²/(1 - 2/y): with R = 2 and input 1, f =
                ' -2/3, den = 4, and Sqrt(4/4) = 1.
                Case BlendType.GeneralizedMean4
                    val = sum / count
                    ' A zero mean leaves the result at 0, which matches f(0) = 0.
                    If val = 0 Then
                        Exit Select
                    End If
                    den = 1 - 2 / val
                    If den = 0 Then
                        val = Double.MaxValue
                    Else
                        val = Math.Sqrt(Math.Abs(BlendArgR * BlendArgR / den))
                    End If
                ' The mean of sines always lies within -1 to 1, which is the domain of Math.Asin.
                Case BlendType.GeneralizedMean5
                    val = sum / count
                    val = Math.Asin(val) / BlendArgR
                ' Acos(m) - π/2 equals -Asin(m), so the result is -Asin(mean of cosines)/R.
                Case BlendType.GeneralizedMean6
                    val = sum / count
                    val = Math.Acos(val)
                    val = val - Math.PI / 2
                    val = val / BlendArgR
                Case BlendType.GeneralizedMean7
                    val = sum / count
                    val = Math.Atan(val) / BlendArgR
                ' The two π/2 terms cancel, leaving -Atan(mean of cotangents)/R.
                Case BlendType.GeneralizedMean8
                    val = sum / count
                    val = Math.PI / 2 - Math.Atan(val)
                    val = val - Math.PI / 2
                    val = val / BlendArgR
                ' For a mean strictly inside -1 to 1, val*val - 1 is negative, so Math.Sqrt gives
                ' NaN, which carries through to the result.
                Case BlendType.GeneralizedMean9
                    val = sum / count
                    If val < 0 Then
                        Sign = -1
                    Else
                        Sign = 1
                    End If
                    val = Math.PI / 2 - Math.Atan(Sign / Math.Sqrt(val * val - 1))
                    val = val - Math.PI / 2
                    val = val / BlendArgR
                Case BlendType.GeneralizedMean10
                    val = sum / count
                    If val < 0 Then
                        Sign = -1
                    Else
                        Sign = 1
                    End If
                    val = Math.Atan(Sign / Math.Sqrt(val * val - 1)) / BlendArgR
                ' Inverse hyperbolic sine written out as Log(m + Sqrt(m² + 1)); a mean of 0
                ' returns 0, and BlendArgR is not used.
                Case BlendType.GeneralizedMean11
                    val = sum / count
                    val = Math.Log(val + Math.Sqrt(val * val + 1))
                ' Inverse hyperbolic cosecant as Log((±Sqrt(m²+1) + 1)/m), with the ± taken from
                ' the mean's sign.
                Case BlendType.GeneralizedMean12
                    val = sum / count
                    If val < 0 Then
                        Sign = -1
                    Else
                        Sign = 1
                    End If
                    val = Math.Log((Sign * Math.Sqrt(val * val + 1) + 1) / val)
                ' Exp of the mean log magnitude is the geometric mean of magnitudes: inputs 2 and
                ' -8 give Exp(Log 16 / 2) = 4.
                Case BlendType.GeneralizedMean13
                    val = sum / count
                    val = math.exp(val)
                ' Log of the mean of exponentials: inputs 0 and 0 give Log(1) = 0, and the result
                ' is never below the arithmetic mean.
                Case BlendType.GeneralizedMean14
                    val = sum / count
                    val = math.log(val)
                ' Population variance, divided by count rather than count - 1: inputs 1 and 3 give
                ' ((1-2)² + (3-2)²) / 2 = 1.
                Case BlendType.Variance
                    val = sum / count
            End Select
        End If

        Return val

    End Function

End Class
End Namespace
