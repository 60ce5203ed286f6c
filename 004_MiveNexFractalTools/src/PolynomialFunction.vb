#Region "imports"
Imports System
Imports MiveNex.FractalTools
#End Region

Namespace MiveNex.FractalTools
Public Class PolynomialFunction
	''' <summary>
	''' The first eight members share one generic recurrence, P0 = a, P1 = b*z, P(m+1) = c*z*P(m) +
	''' d*P(m-1), and differ only in a, b, c and d; each remaining member has its own branch below.
	''' </summary>
	Public Enum FunctionType
		'recurrence relation polynomials
		Fibonacci
		Lucas
		Pell
		PellLucas
		Fermat
		FermatLucas
		Chebyshev1
		Chebyshev2
		'orthogonal polynomials
		Hermite
		Legendre
		Laguerre
		LegendreA 'associated
		LaguerreA 'associated
		Gegenbauer
	End Enum
	''' <summary>
	''' n at or below zero yields the family's first member P0 and n = 1 yields the second, while a
	''' higher n runs n-1 recurrence steps, so the cost grows linearly with n; n and k are
	''' reassigned inside as working variables.
	''' </summary>
	Public Shared Function Evaluate(ByVal type As FunctionType, ByVal derivative As Boolean, ByVal n As Integer, _
	 ByVal k As ComplexNumber, ByVal z As ComplexNumber) As ComplexNumber
		Dim a, b, c, d As Double
		Dim fn, pfn, nfn, dfn, dpfn, dnfn, res, tmp1, tmp2, tmp3 As ComplexNumber

		Select Case type
			Case FunctionType.Fibonacci, FunctionType.Lucas, FunctionType.Pell, FunctionType.PellLucas, _
			 FunctionType.Fermat, FunctionType.FermatLucas, FunctionType.Chebyshev1, FunctionType.Chebyshev2
				Select Case type
					' Fibonacci, Pell and Fermat count from 1, so n is lowered by one before the
					' shared loop: n = 1 gives P0 = 1 and n = 2 gives P1 = b*z.
					Case FunctionType.Fibonacci
						a = 1 : b = 1 : c = 1 : d = 1
						n -= 1
					Case FunctionType.Lucas
						a = 2 : b = 1 : c = 1 : d = 1
					Case FunctionType.Pell
						a = 1 : b = 2 : c = 2 : d = -1
						n -= 1
					Case FunctionType.PellLucas
						a = 2 : b = 2 : c = 2 : d = -1
					Case FunctionType.Fermat
						a = 1 : b = 3 : c = 3 : d = -2
						n -= 1
					Case FunctionType.FermatLucas
						a = 2 : b = 3 : c = 3 : d = -2
					' With c = 2 and d = -1 this is T(m+1) = 2z*T(m) - T(m-1); for n = 2 and z =
					' 0.5 the loop runs once, giving 0.5*1.0 - 1 = -0.5, which matches 2*0.25 - 1.
					Case FunctionType.Chebyshev1
						a = 1 : b = 1 : c = 2 : d = -1
					Case FunctionType.Chebyshev2
						a = 1 : b = 2 : c = 2 : d = -1
				End Select
				If Not derivative Then
					fn.R = a : fn.I = 0
					pfn.R = z.R * b : pfn.I = z.I * b
					If n <= 0 Then
						res = fn
					ElseIf n = 1 Then
						res = pfn
					Else
						' After subtracting 2 the while body runs n-1 times, and each pass builds
						' the next degree from the two before it, so nfn ends on degree n.
						n -= 2
						While n >= 0
							tmp1.R = z.R * c : tmp1.I = z.I * c
							nfn.r = pfn.r * tmp1.r - pfn.i * tmp1.i + d * fn.r
							nfn.i = pfn.r * tmp1.i + pfn.i * tmp1.r + d * fn.i
							fn = pfn : pfn = nfn
							n -= 1
						End While
						res = nfn
					End If
				Else
					' Differentiating P(m+1) = c*z*P(m) + d*P(m-1) gives P'(m+1) = c*z*P'(m) +
					' d*P'(m-1) + c*P(m), so the plain values fn and pfn must be advanced
					' alongside the derivative pair.
					dfn.R = 0 : dfn.I = 0
					dpfn.R = b : dpfn.I = 0
					If n <= 0 Then
						res = dfn
					ElseIf n = 1 Then
						res = dpfn
					Else
						fn.R = a : fn.I = 0
						pfn.R = z.R * b : pfn.I = z.I * b
						n -= 2
						While n >= 0
							tmp1.R = z.R * c : tmp1.I = z.I * c
							' The derivative is updated before fn and pfn shift, because its
							' product-rule term c*P(m) needs the old pfn.
							dnfn.R = dpfn.R * tmp1.R - dpfn.I * tmp1.I + d * dfn.R + c * pfn.R
							dnfn.I = dpfn.R * tmp1.I + dpfn.I * tmp1.R + d * dfn.I + c * pfn.I
							dfn = dpfn : dpfn = dnfn
							nfn.R = pfn.R * tmp1.R - pfn.I * tmp1.I + d * fn.R
							nfn.I = pfn.R * tmp1.I + pfn.I * tmp1.R + d * fn.I
							fn = pfn : pfn = nfn
							n -= 1
						End While
						res = dnfn
					End If
				End If
			Case FunctionType.Hermite
				' Uses H'(n) = 2n*H(n-1): a holds the factor 2n and the degree is lowered, so the
				' ordinary value loop serves both modes; for n = 0 the factor is 0 and so is the
				' result.
				If derivative Then
					a = 2 * n
					n -= 1
				End If
				fn.R = 1 : fn.I = 0
				pfn.R = z.R * 2 : pfn.I = z.I * 2
				If n <= 0 Then
					res = fn
				ElseIf n = 1 Then
					res = pfn
				Else
					' d is 2m when building H(m+1) = 2z*H(m) - 2m*H(m-1); it starts at 2 for H2 =
					' 4z^2 - 2 and grows by 2 each pass.
					d = 2
					n -= 2
					While n >= 0
						tmp1.R = z.R * 2
						tmp1.I = z.I * 2
						nfn.r = pfn.r * tmp1.r - pfn.i * tmp1.i - d * fn.r
						nfn.i = pfn.r * tmp1.i + pfn.i * tmp1.r - d * fn.i
						fn = pfn : pfn = nfn
						n -= 1
						d += 2
					End While
					res = nfn
				End If
				If derivative Then
					res.r = res.r * a
					res.i = res.i * a
				End If
			Case FunctionType.Legendre
				If Not derivative Then
					fn.R = 1 : fn.I = 0
					pfn.R = z.R : pfn.I = z.I
					If n <= 0 Then
						res = fn
					ElseIf n = 1 Then
						res = pfn
					Else
						' a is the degree m being built, with c = (2m-1)/m and d = (m-1)/m giving
						' P(m) = c*z*P(m-1) - d*P(m-2); for m = 2 and z = 0.5 this is 1.5*0.5*0.5
						' - 0.5*1 = -0.125, which matches (3*0.25 - 1)/2.
						a = 2 : n -= 2
						While n >= 0
							c = (2 * a - 1) / a : d = (a - 1) / a
							tmp1.R = z.R * c
							tmp1.I = z.I * c
							nfn.r = pfn.r * tmp1.r - pfn.i * tmp1.i - d * fn.r
							nfn.i = pfn.r * tmp1.i + pfn.i * tmp1.r - d * fn.i
							fn = pfn : pfn = nfn
							n -= 1 : a += 1
						End While
						res = nfn
					End If
				Else
					dfn.R = 0 : dfn.I = 0
					dpfn.R = 1 : dpfn.I = 0
					If n <= 0 Then
						res = dfn
					ElseIf n = 1 Then
						res = dpfn
					Else
						a = 2
						fn.R = 1 : fn.I = 0
						pfn.R = z.R : pfn.I = z.I
						n -= 2
						While n >= 0
							c = (2 * a - 1) / a : d = (a - 1) / a
							tmp1.R = z.R * c
							tmp1.I = z.I * c
							' The extra c*pfn is the product-rule term from c*z*P(m-1), taken
							' before pfn is shifted.
							dnfn.R = dpfn.R * tmp1.R - dpfn.I * tmp1.I - d * dfn.R + c * pfn.R
							dnfn.I = dpfn.R * tmp1.I + dpfn.I * tmp1.R - d * dfn.I + c * pfn.I
							dfn = dpfn : dpfn = dnfn
							nfn.R = pfn.R * tmp1.R - pfn.I * tmp1.I - d * fn.R
							nfn.I = pfn.R * tmp1.I + pfn.I * tmp1.R - d * fn.I
							fn = pfn : pfn = nfn
							n -= 1 : a += 1
						End While
						res = dnfn
					End If
				End If
			Case FunctionType.Laguerre
				If Not derivative Then
					fn.R = 1 : fn.I = 0
					pfn.R = 1 - z.R : pfn.I = -z.i
					If n <= 0 Then
						res = fn
					ElseIf n = 1 Then
						res = pfn
					Else
						a = 2 : n -= 2
						While n >= 0
							' Here the multiplier of L(m-1) is (2m-1-z)/m, so z sits in the
							' additive part; tmp1 holds that multiplier as a complex number.
							c = 2 * a - 1 : d = (a - 1) / a
							tmp1.R = (c - z.R) / a
							tmp1.I = -z.I / a
							nfn.r = pfn.r * tmp1.r - pfn.i * tmp1.i - d * fn.r
							nfn.i = pfn.r * tmp1.i + pfn.i * tmp1.r - d * fn.i
							fn = pfn : pfn = nfn
							n -= 1 : a += 1
						End While
						res = nfn
					End If
				Else
					dfn.R = 0 : dfn.I = 0
					dpfn.R = -1 : dpfn.I = 0
					If n <= 0 Then
						res = dfn
					ElseIf n = 1 Then
						res = dpfn
					Else
						a = 2
						fn.R = 1 : fn.I = 0
						pfn.R = 1 - z.R : pfn.I = -z.I
						n -= 2
						While n >= 0
							c = 2 * a - 1 : d = (a - 1) / a
							tmp1.R = (c - z.R) / a
							tmp1.I = -z.I / a
							' The derivative of (2m-1-z)/m with respect to z is -1/m, which is
							' where the -pfn/a term comes from.
							dnfn.R = dpfn.R * tmp1.R - dpfn.I * tmp1.I - d * dfn.R - pfn.R / a
							dnfn.I = dpfn.R * tmp1.I + dpfn.I * tmp1.R - d * dfn.I - pfn.I / a
							dfn = dpfn : dpfn = dnfn
							nfn.R = pfn.R * tmp1.R - pfn.I * tmp1.I - d * fn.R
							nfn.I = pfn.R * tmp1.I + pfn.I * tmp1.R - d * fn.I
							fn = pfn : pfn = nfn
							n -= 1 : a += 1
						End While
						res = dnfn
					End If
				End If
			Case FunctionType.LegendreA
				If Not derivative Then
					fn.R = 1 : fn.I = 0
					pfn.R = z.R : pfn.I = z.I
					If n <= 0 Then
						res = fn
					ElseIf n = 1 Then
						res = pfn
					Else
						' Each pass solves (m-k)*P(m) = (2m-1)*z*P(m-1) - (m+k-1)*P(m-2) for
						' complex k, with a3 + i*a4 holding m+k-1 and d2 + i*a1 holding m-k.
						a = 2 : n -= 2
						Dim a1, a3, a4, d2 As Double
						While n >= 0
							c = 2 * a - 1
							tmp1.R = z.R * c
							tmp1.I = z.I * c
							a3 = k.R + a - 1
							a4 = k.i
							d2 = a - k.R
							a1 = -k.i
							' When k equals the current integer m exactly, the divisor is zero, so
							' the result becomes ComplexInfinity and the loop stops; that value is
							' what gets returned.
							If d2 = 0 AndAlso a1 = 0 Then
								nfn = ComplexConstants.ComplexInfinity
								Exit While
							End If
							' These two lines turn d2 + i*a1 into its reciprocal (d2 -
							' i*a1)/|m-k|^2, so the division becomes the multiplication below; for
							' example, m - k = 2 gives d = 4 and d2 = 0.5.
							d = d2 * d2 + a1 * a1
							d2 = d2 / d : a1 = -a1 / d
							Dim a5 As Double = pfn.R * tmp1.r - pfn.I * tmp1.i - (fn.R * a3 - fn.I * a4)
							Dim a6 As Double = pfn.R * tmp1.i + pfn.I * tmp1.r - (fn.R * a4 + fn.I * a3)
							nfn.r = d2 * a5 - a1 * a6
							nfn.i = d2 * a6 + a1 * a5
							fn = pfn : pfn = nfn
							n -= 1 : a += 1
						End While
						res = nfn
					End If
				Else
					dfn.R = 0 : dfn.I = 0
					dpfn.R = 1 : dpfn.I = 0
					If n <= 0 Then
						res = dfn
					ElseIf n = 1 Then
						res = dpfn
					Else
						a = 2
						fn.R = 1 : fn.I = 0
						pfn.R = z.R : pfn.I = z.I
						n -= 2
						Dim a1, a3, a4, d2 As Double
						While n >= 0
							c = 2 * a - 1
							tmp1.R = z.R * c
							tmp1.I = z.I * c
							a3 = k.R + a - 1
							a4 = k.i
							d2 = a - k.R
							a1 = -k.i
							If d2 = 0 AndAlso a1 = 0 Then
								dnfn = ComplexConstants.ComplexInfinity
								Exit While
							End If
							d = d2 * d2 + a1 * a1
							d2 = d2 / d : a1 = -a1 / d
							' The derivative gets the same division, with the product-rule term
							' c*P(m-1) added inside it before dividing.
							Dim a5 As Double = dpfn.R * tmp1.R - dpfn.I * tmp1.I - (dfn.R * a3 - dfn.I * a4) + c * pfn.R
							Dim a6 As Double = dpfn.R * tmp1.I + dpfn.I * tmp1.R - (dfn.R * a4 + dfn.I * a3) + c * pfn.I
							dnfn.R = d2 * a5 - a1 * a6
							dnfn.I = d2 * a6 + a1 * a5
							dfn = dpfn : dpfn = dnfn
							a5 = pfn.R * tmp1.r - pfn.I * tmp1.i - (fn.R * a3 - fn.I * a4)
							a6 = pfn.R * tmp1.i + pfn.I * tmp1.r - (fn.R * a4 + fn.I * a3)
							nfn.r = d2 * a5 - a1 * a6
							nfn.i = d2 * a6 + a1 * a5
							fn = pfn : pfn = nfn
							n -= 1 : a += 1
						End While
						res = dnfn
					End If
				End If
			Case FunctionType.LaguerreA
				' Uses d/dz L(n,k) = -L(n-1,k+1): the degree drops by one and the real part of k
				' rises by one before the shared loop, and the sign is flipped at the end.
				If derivative Then
					n -= 1
					k.R = k.R + 1
				End If
				fn.R = 1 : fn.I = 0
				pfn.R = k.R + 1 - z.R : pfn.I = k.I - z.i
				If n <= 0 Then
					res = fn
				ElseIf n = 1 Then
					res = pfn
				Else
					a = 2 : n -= 2
					While n >= 0
						' tmp1 is (2m-1+k-z)/m and tmp2 is (m+k-1)/m, both complex because k may
						' be, and L(m) = tmp1*L(m-1) - tmp2*L(m-2).
						tmp1.R = (2 * a - 1 + k.R - z.R) / a
						tmp1.I = (k.I - z.I) / a
						tmp2.R = (a + k.R - 1) / a
						tmp2.i = k.i / a
						nfn.r = pfn.r * tmp1.r - pfn.i * tmp1.i - (fn.r * tmp2.r - fn.i * tmp2.i)
						nfn.i = pfn.r * tmp1.i + pfn.i * tmp1.r - (fn.r * tmp2.i + fn.i * tmp2.r)
						fn = pfn : pfn = nfn
						n -= 1 : a += 1
					End While
					res = nfn
				End If
				If derivative Then
					res.r = -res.r
					res.i = -res.i
				End If

			Case FunctionType.Gegenbauer
				If derivative Then
					' Uses d/dz C(n,k) = 2k*C(n-1,k+1); 2k is stored in tmp3 before k is raised,
					' because k no longer holds its incoming value afterwards.
					tmp3.R = 2 * k.R : tmp3.I = 2 * k.I
					n -= 1
					k.R = k.R + 1
				End If
				fn.R = 1 : fn.I = 0
				tmp1.R = 2 * k.R : tmp1.I = 2 * k.I
				pfn.R = z.R * tmp1.R - z.I * tmp1.I : pfn.I = z.R * tmp1.I + z.I * tmp1.R
				If n <= 0 Then
					res = fn
				ElseIf n = 1 Then
					res = pfn
				Else
					a = 2 : n -= 2
					While n >= 0
						' c + i*d is the complex coefficient 2(m+k-1)/m, so in this branch d is an
						' imaginary part rather than a weight; tmp2 holds (m+2k-2)/m.
						c = 2 * (a + k.R - 1) / a : d = 2 * k.I / a
						tmp1.R = z.R * c - z.I * d
						tmp1.I = z.R * d + z.I * c
						tmp2.r = (a + k.R * 2 - 2) / a : tmp2.i = 2 * k.I / a
						nfn.r = pfn.r * tmp1.r - pfn.i * tmp1.i - (fn.r * tmp2.r - fn.i * tmp2.i)
						nfn.i = pfn.r * tmp1.i + pfn.i * tmp1.r - (fn.r * tmp2.i + fn.i * tmp2.r)
						fn = pfn : pfn = nfn
						n -= 1 : a += 1
					End While
					res = nfn
				End If
				If derivative Then
					tmp1.r = res.r * tmp3.r - res.i * tmp3.i
					tmp1.i = res.r * tmp3.i + res.i * tmp3.r
					res = tmp1
				End If
		End Select
		Return res
	End Function
End Class
End Namespace
