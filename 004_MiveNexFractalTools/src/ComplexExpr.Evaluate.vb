' Runs a compiled expression, held as a flat list of nodes in m_Nodes, on a stack machine. The top
' of the value stack is kept in the local Z2. The values below it live in m_ProcessStack, and PSP
' counts the occupied slots. Array and by-reference arguments travel on a separate m_SymbolStack,
' counted by ArraySP. Each node is dispatched on its type: functions and operators replace the top
' with their result, literals and variables push, assignments and special methods pop, and branch,
' switch and return nodes move ExpressionPosition directly. At intervals the task controller may
' yield, and any runtime error formats m_RuntimeErrorMessage and ends the run by throwing a
' TaskCancelledException.
Imports MiveNex.FractalTools
Imports MiveNex.ImageTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Partial Public Class ComplexExpr

#Region "Public Functions"

	''' <summary>
	''' Takes no parameters and returns nothing. Its effects land on symbols, on shared objects such
	''' as the curve trap or tiling, and on m_ProcessStack, where the final top is stored when the
	''' stack is not empty.
	''' </summary>
	Public Sub Evaluate()
		' Variables
		Dim PSP, Counter, ExpressionPosition As Integer
		' Scratch integers reused by many cases with meanings local to each case. INatMax is fixed
		' to the node count so that a return can jump straight past the last node.
		Dim I, J, K, I2, INat, INatMax, ICount As Integer
		Dim ITemp As Long
		Dim Temp1, Temp2, Temp3, Temp4, Temp5, Temp6, Temp7, Temp8, Temp9, Temp10 As Double
		Dim ReflectAngle As Double
		Dim Flag As Boolean
		' Symbols popped from m_SymbolStack for cases that take array or by-reference arguments,
		' read in the order they were pushed.
		Dim ArraySym1, ArraySym2, ArraySym3 As ComplexSymbol
		Dim ArraySP, ObjectSP As Integer
		' Z1 and Z3 hold the left and right operands and Z4 a third argument. Z2 is the stack top
		' and the result. Z5 to Z7 hold intermediate values such as cos+i·sin pairs or a
		' quotient's numerator and denominator.
		Dim Z1, Z2, Z3, Z4, Z5, Z6, Z7 As ComplexNumber
		Dim ArrayTemp() As ComplexNumber
		' RGB unpacks a packed colour value and RGBValue packs one. MobiusT and MobiusInvT receive
		' their four coefficients from the stack.
		Dim RGB, RGBValue As ImageRGB
		Dim MobiusT, MobiusInvT As MobiusTransform

		' Initialize
		Counter = 0
		' The process stack starts empty, so Z2 is the only live value until the first push stores
		' it in slot 0.
		PSP = 0
		ArraySP = 0
		ObjectSP = 0
		' The node count is read once, so a ReturnStatement can end the loop by setting the
		' position to it.
		INatMax = m_Count
		ExpressionPosition = 0
		' Runs until ExpressionPosition reaches the node count. Branch nodes set the position
		' themselves and skip the increment at the bottom of the loop.
		Do While (ExpressionPosition < INatMax)
			Dim AssignExpr As ComplexExprNode = m_Nodes(ExpressionPosition)
			Select Case AssignExpr.Type
				' Unary functions take their argument from Z2 and overwrite Z2 with the result, so
				' the stack depth does not change.
				Case ComplexExprNode.NodeType.Function1
					' The argument is copied to Z1 because most cases assign Z2 field by field
					' while still needing the original parts.
					Z1 = Z2
					Select Case AssignExpr.Info.Function1
						Case ComplexExprNode.Function1Type.Ident
							Z2 = Z1
						Case ComplexExprNode.Function1Type.Recip
							' Purely real nonzero inputs skip the full division. Zero maps to
							' ComplexInfinity instead of dividing by zero.
							If Z1.I = 0.0 Then
								If Z1.R = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z2.R = 1.0 / Z1.R
									Z2.I = 0.0
								End If
							Else
								' 1/z = conj(z)/|z|^2. For example, z = 3+4i gives |z|^2 = 25 and
								' a result of 0.12-0.16i.
								Temp1 = Z1.R * Z1.R + Z1.I * Z1.I
								Z2.R = Z1.R / Temp1
								Z2.I = -Z1.I / Temp1
							End If
						' Recip2 shares the squaring below and then takes the reciprocal of the
						' square. The higher Recip cases follow the same pattern with their
						' powers.
						Case ComplexExprNode.Function1Type.Pow2, ComplexExprNode.Function1Type.Recip2
							If Z1.I = 0.0 Then
								Z2.R = Z1.R * Z1.R
								Z2.I = 0.0
							Else
								' (x+y)(x-y) = x^2-y^2 is the real part of z^2 and 2xy the
								' imaginary part. For example, 1+2i gives -3+4i.
								Z2.R = (Z1.R + Z1.I) * (Z1.R - Z1.I)
								Z2.I = 2.0 * Z1.R * Z1.I
							End If
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Recip2 Then
								If Z2.I = 0.0 Then
									If Z2.R = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = 1.0 / Z2.R
										Z2.I = 0.0
									End If
								Else
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									Z2.R = Z2.R / Temp1
									Z2.I = -Z2.I / Temp1
								End If
							End If
						Case ComplexExprNode.Function1Type.Pow3, ComplexExprNode.Function1Type.Recip3
							If Z1.I = 0.0 Then
								Z2.R = Z1.R * Z1.R * Z1.R
								Z2.I = 0.0
							Else
								' z^3 expands to x(x^2-3y^2) + i·y(3x^2-y^2). For example, 1+i
								' gives -2+2i.
								Temp1 = Z1.R * Z1.R
								Temp2 = Z1.I * Z1.I
								Z2.R = Z1.R * (Temp1 - 3.0 * Temp2)
								Z2.I = Z1.I * (3.0 * Temp1 - Temp2)
							End If
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Recip3 Then
								If Z2.I = 0.0 Then
									If Z2.R = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = 1.0 / Z2.R
										Z2.I = 0.0
									End If
								Else
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									Z2.R = Z2.R / Temp1
									Z2.I = -Z2.I / Temp1
								End If
							End If
						Case ComplexExprNode.Function1Type.Pow4, ComplexExprNode.Function1Type.Recip4
							If Z1.I = 0.0 Then
								Temp1 = Z1.R * Z1.R
								Z2.R = Temp1 * Temp1
								Z2.I = 0.0
							Else
								' z^4 is the square of z^2. Temp1+iTemp2 holds z^2, and the same
								' squaring formula is applied to it again.
								Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
								Temp2 = 2.0 * Z1.R * Z1.I
								Z2.R = (Temp1 + Temp2) * (Temp1 - Temp2)
								Z2.I = 2.0 * Temp1 * Temp2
							End If
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Recip4 Then
								If Z2.I = 0.0 Then
									If Z2.R = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = 1.0 / Z2.R
										Z2.I = 0.0
									End If
								Else
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									Z2.R = Z2.R / Temp1
									Z2.I = -Z2.I / Temp1
								End If
							End If
						Case ComplexExprNode.Function1Type.Pow5, ComplexExprNode.Function1Type.Recip5
							If Z1.I = 0.0 Then
								Temp1 = Z1.R * Z1.R
								Z2.R = Temp1 * Temp1 * Z1.R
								Z2.I = 0.0
							Else
								' z^5 is z^4 (held in Temp3+iTemp4, built from z^2 in
								' Temp1+iTemp2) multiplied by z.
								Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
								Temp2 = 2.0 * Z1.R * Z1.I
								Temp3 = (Temp1 + Temp2) * (Temp1 - Temp2)
								Temp4 = 2.0 * Temp1 * Temp2
								Z2.R = Temp3 * Z1.R - Temp4 * Z1.I
								Z2.I = Temp3 * Z1.I + Temp4 * Z1.R
							End If
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Recip5 Then
								If Z2.I = 0.0 Then
									If Z2.R = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = 1.0 / Z2.R
										Z2.I = 0.0
									End If
								Else
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									Z2.R = Z2.R / Temp1
									Z2.I = -Z2.I / Temp1
								End If
							End If
						Case ComplexExprNode.Function1Type.Pow6, ComplexExprNode.Function1Type.Recip6
							If Z1.I = 0.0 Then
								Temp1 = Z1.R * Z1.R
								Z2.R = Temp1 * Temp1 * Temp1
								Z2.I = 0.0
							Else
								' z^6 is z^2 (Temp1+iTemp2) multiplied by z^4 (Temp3+iTemp4).
								Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
								Temp2 = 2.0 * Z1.R * Z1.I
								Temp3 = (Temp1 + Temp2) * (Temp1 - Temp2)
								Temp4 = 2.0 * Temp1 * Temp2
								Z2.R = Temp1 * Temp3 - Temp2 * Temp4
								Z2.I = Temp1 * Temp4 + Temp2 * Temp3
							End If
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Recip6 Then
								If Z2.I = 0.0 Then
									If Z2.R = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = 1.0 / Z2.R
										Z2.I = 0.0
									End If
								Else
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									Z2.R = Z2.R / Temp1
									Z2.I = -Z2.I / Temp1
								End If
							End If
						' Non-negative reals take the real root directly. Every other input uses
						' the principal square root through the half-angle formulas.
						Case ComplexExprNode.Function1Type.Sqrt
							If Z1.I = 0.0 AndAlso Z1.R >= 0.0 Then
								Z2.R = System.Math.Sqrt(Z1.R)
								Z2.I = 0.0
							Else
								Temp1 = System.Math.Sqrt(Z1.R * Z1.R + Z1.I * Z1.I)
								' Re sqrt(z) = sqrt((|z|+x)/2) and Im sqrt(z) = sqrt((|z|-x)/2).
								' For example, -4 gives |z| = 4, a real part of 0 and an imaginary
								' part of 2, so the root is 2i.
								Temp2 = System.Math.Sqrt((Temp1 + Z1.R) * 0.5)
								Temp3 = System.Math.Sqrt((Temp1 - Z1.R) * 0.5)
								' Copying the sign of y keeps the result in the right half-plane.
								' Negative reals, which have y = 0, get a positive imaginary root.
								If Z1.I < 0.0 Then Temp3 = -Temp3
								Z2.R = Temp2
								Z2.I = Temp3
							End If
						Case ComplexExprNode.Function1Type.Root3
							' Cube through sixth roots are handed to ComplexNumber.Root with an
							' index argument of 0.
							Z2 = ComplexNumber.Root(Z1, 3, 0)
						Case ComplexExprNode.Function1Type.Root4
							Z2 = ComplexNumber.Root(Z1, 4, 0)
						Case ComplexExprNode.Function1Type.Root5
							Z2 = ComplexNumber.Root(Z1, 5, 0)
						Case ComplexExprNode.Function1Type.Root6
							Z2 = ComplexNumber.Root(Z1, 6, 0)

						' The Opt functions are fixed small arithmetic steps, such as z+1, z-1,
						' 1-z, 2z and z/2, evaluated inline.
						Case ComplexExprNode.Function1Type.OptAdd1
							Z2.R = Z1.R + 1.0
							Z2.I = Z1.I
						Case ComplexExprNode.Function1Type.OptSub1
							Z2.R = Z1.R - 1.0
							Z2.I = Z1.I
						Case ComplexExprNode.Function1Type.OptOneSubZ
							Z2.R = 1.0 - Z1.R
							Z2.I = -Z1.I
						Case ComplexExprNode.Function1Type.OptMul2
							Z2.R = Z1.R + Z1.R
							Z2.I = Z1.I + Z1.I
						Case ComplexExprNode.Function1Type.OptDiv2
							Z2.R = Z1.R * 0.5
							Z2.I = Z1.I * 0.5
						Case ComplexExprNode.Function1Type.OptMod2
							' Mod on doubles keeps the dividend's sign, so -3 gives -1. The
							' imaginary part is dropped.
							Z2.R = Z1.R Mod 2.0
							Z2.I = 0.0

						' Sin and the functions derived from it share one sine computation, then
						' adjust Z2 in the Select that follows.
						Case ComplexExprNode.Function1Type.Sin, ComplexExprNode.Function1Type.Csc, ComplexExprNode.Function1Type.Covers, ComplexExprNode.Function1Type.Hacovers, ComplexExprNode.Function1Type.Sinc
							If Z1.I = 0.0 Then
								' Real arguments outside -1e18 to m_TrigMax get a fixed result
								' instead of a call to Math.Sin.
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									Z2.R = 0.0
								Else
									Z2.R = System.Math.Sin(Z1.R)
								End If
								Z2.I = 0.0
							Else
								' Z5 = cos x + i·sin x of the real part. An out-of-range x uses
								' 1+0i.
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Z1.R)
									Z5.I = System.Math.Sin(Z1.R)
								End If
								' Beyond m_ExpMax the exponential is replaced by +infinity before
								' it is used.
								If Z1.I > m_ExpMax Then
									Temp2 = Double.PositiveInfinity
								Else
									Temp2 = System.Math.Exp(Z1.I)
								End If
								' Temp2 becomes e^y/2 and Temp3 = 0.25/Temp2 = e^-y/2. Their sum
								' is cosh y and their difference is sinh y.
								Temp2 = Temp2 * 0.5
								' If e^y/2 underflows to zero, Temp3 cannot be formed, so the
								' result is set to ComplexInfinity.
								If Temp2 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Temp3 = 0.25 / Temp2
									' sin(x+iy) = sin x·cosh y + i·cos x·sinh y.
									Z2.R = (Temp2 + Temp3) * Z5.I
									Z2.I = (Temp2 - Temp3) * Z5.R
								End If
							End If
							' The derived functions reuse the sine in Z2. Csc takes its
							' reciprocal, Covers is 1-sin, Hacovers is half of that, and Sinc
							' divides by the argument.
							Select Case AssignExpr.Info.Function1
								Case ComplexExprNode.Function1Type.Csc
									' The reciprocal is taken as conj/|w|^2. A zero sine gives
									' ComplexInfinity.
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									If Temp1 = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = Z2.R / Temp1
										Z2.I = -Z2.I / Temp1
									End If
								Case ComplexExprNode.Function1Type.Covers
									Z2.R = 1.0 - Z2.R
									Z2.I = -Z2.I
								Case ComplexExprNode.Function1Type.Hacovers
									Z2.R = (1.0 - Z2.R) * 0.5
									Z2.I = -Z2.I * 0.5
								Case ComplexExprNode.Function1Type.Sinc
									' Z6 holds sin z and Z7 the original argument z, for the
									' quotient sin z / z.
									Z6 = Z2
									Z7 = Z1

									' sinc(0) is taken as 1, and a zero numerator short-cuts to
									' zero before any division.
									If Z7.R = 0.0 AndAlso Z7.I = 0.0 Then
										Z2 = ComplexConstants.ComplexOne
									ElseIf Z6.R = 0.0 AndAlso Z6.I = 0.0 Then
										Z2 = ComplexConstants.ComplexZero
									ElseIf System.Math.Abs(Z7.R) < System.Math.Abs(Z7.I) Then
										Temp1 = Z7.R / Z7.I
										Temp2 = Z7.I + Temp1 * Z7.R
										Z2.R = (Z6.R * Temp1 + Z6.I) / Temp2
										Z2.I = (Z6.I * Temp1 - Z6.R) / Temp2
									Else
										Temp1 = Z7.I / Z7.R
										Temp2 = Z7.R + Temp1 * Z7.I
										Z2.R = (Z6.R + Z6.I * Temp1) / Temp2
										Z2.I = (Z6.I - Z6.R * Temp1) / Temp2
									End If
							End Select
						' cos(x+iy) = cos x·cosh y - i·sin x·sinh y, with the same range and
						' underflow guards as the sine branch.
						Case ComplexExprNode.Function1Type.Cos, ComplexExprNode.Function1Type.Sec, ComplexExprNode.Function1Type.Versin, ComplexExprNode.Function1Type.Haversin
							If Z1.I = 0.0 Then
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									' Real arguments beyond the guards give a cosine of 1.
									Z2.R = 1.0
								Else
									Z2.R = System.Math.Cos(Z1.R)
								End If
								Z2.I = 0.0
							Else
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Z1.R)
									Z5.I = System.Math.Sin(Z1.R)
								End If
								If Z1.I > m_ExpMax Then
									Temp2 = Double.PositiveInfinity
								Else
									Temp2 = System.Math.Exp(Z1.I)
								End If
								Temp2 = Temp2 * 0.5
								If Temp2 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Temp3 = 0.25 / Temp2
									Z2.R = (Temp2 + Temp3) * Z5.R
									Z2.I = (Temp3 - Temp2) * Z5.I
								End If
							End If
							' Sec inverts the cosine, Versin is 1-cos, and Haversin is half of
							' that.
							Select Case AssignExpr.Info.Function1
								Case ComplexExprNode.Function1Type.Sec
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									If Temp1 = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = Z2.R / Temp1
										Z2.I = -Z2.I / Temp1
									End If
								Case ComplexExprNode.Function1Type.Versin
									Z2.R = 1.0 - Z2.R
									Z2.I = -Z2.I
								Case ComplexExprNode.Function1Type.Haversin
									Z2.R = (1.0 - Z2.R) * 0.5
									Z2.I = -Z2.I * 0.5
							End Select
						' Tan is computed as sin/cos. Cot then inverts the tangent and Tanc
						' divides it by z.
						Case ComplexExprNode.Function1Type.Tan, ComplexExprNode.Function1Type.Cot, ComplexExprNode.Function1Type.Tanc
							If Z1.I = 0.0 Then
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									Temp1 = 1.0
									Temp2 = 0.0
								Else
									Temp1 = System.Math.Cos(Z1.R)
									Temp2 = System.Math.Sin(Z1.R)
								End If
								' A cosine of exactly zero gives ComplexInfinity instead of a
								' division by zero.
								If Temp1 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z2.R = Temp2 / Temp1
									Z2.I = 0.0
								End If
							Else
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Z1.R)
									Z5.I = System.Math.Sin(Z1.R)
								End If
								If Z1.I > m_ExpMax Then
									Temp2 = Double.PositiveInfinity
								Else
									Temp2 = System.Math.Exp(Z1.I)
								End If
								Temp2 = Temp2 * 0.5
								If Temp2 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Temp3 = 0.25 / Temp2
									' Z6 is sin z and Z7 is cos z, both built from the same e^y/2
									' and e^-y/2 pair.
									Z6.R = (Temp2 + Temp3) * Z5.I
									Z6.I = (Temp2 - Temp3) * Z5.R
									Z7.R = (Temp2 + Temp3) * Z5.R
									Z7.I = (Temp3 - Temp2) * Z5.I
									' The division by cos z multiplies by its conjugate and
									' divides by |cos z|^2. A zero cosine gives ComplexInfinity.
									Temp2 = Z7.R * Z7.R + Z7.I * Z7.I
									If Temp2 = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = (Z6.R * Z7.R + Z6.I * Z7.I) / Temp2
										Z2.I = (Z6.I * Z7.R - Z6.R * Z7.I) / Temp2
									End If
								End If
							End If
							Select Case AssignExpr.Info.Function1
								Case ComplexExprNode.Function1Type.Tanc
									Z6 = Z2
									Z7 = Z1

									If Z7.R = 0.0 AndAlso Z7.I = 0.0 Then
										Z2 = ComplexConstants.ComplexOne
									ElseIf Z6.R = 0.0 AndAlso Z6.I = 0.0 Then
										Z2 = ComplexConstants.ComplexZero
									ElseIf System.Math.Abs(Z7.R) < System.Math.Abs(Z7.I) Then
										Temp1 = Z7.R / Z7.I
										Temp2 = Z7.I + Temp1 * Z7.R
										Z2.R = (Z6.R * Temp1 + Z6.I) / Temp2
										Z2.I = (Z6.I * Temp1 - Z6.R) / Temp2
									Else
										Temp1 = Z7.I / Z7.R
										Temp2 = Z7.R + Temp1 * Z7.I
										Z2.R = (Z6.R + Z6.I * Temp1) / Temp2
										Z2.I = (Z6.I - Z6.R * Temp1) / Temp2
									End If
								Case ComplexExprNode.Function1Type.Cot
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									If Temp1 = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = Z2.R / Temp1
										Z2.I = -Z2.I / Temp1
									End If
							End Select
						' sinh(x+iy) = sinh x·cos y + i·cosh x·sin y. Here the exponential uses
						' the real part and cos/sin the imaginary part, the reverse of the
						' circular branches.
						Case ComplexExprNode.Function1Type.Sinh, ComplexExprNode.Function1Type.Csch, ComplexExprNode.Function1Type.Coversh, ComplexExprNode.Function1Type.Hacoversh, ComplexExprNode.Function1Type.Sinhc
							If Z1.I = 0.0 Then
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									Z2.R = Double.PositiveInfinity
								Else
									Z2.R = System.Math.Sinh(Z1.R)
								End If
								Z2.I = 0.0
							Else
								' The range guard applies to the imaginary part, because that part
								' feeds Math.Cos and Math.Sin here.
								If Z1.I < -1.0E+18 OrElse Z1.I > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Z1.I)
									Z5.I = System.Math.Sin(Z1.I)
								End If
								If Z1.R > m_ExpMax Then
									Temp2 = Double.PositiveInfinity
								Else
									Temp2 = System.Math.Exp(Z1.R)
								End If
								Temp2 = Temp2 * 0.5
								If Temp2 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Temp3 = 0.25 / Temp2
									Z2.R = (Temp2 - Temp3) * Z5.R
									Z2.I = (Temp2 + Temp3) * Z5.I
								End If
							End If
							Select Case AssignExpr.Info.Function1
								' Plain Sinh leaves Z2 as computed. The other cases take the
								' reciprocal, subtract from 1, halve, or divide by z.
								Case ComplexExprNode.Function1Type.Sinh
								Case ComplexExprNode.Function1Type.Csch
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									If Temp1 = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = Z2.R / Temp1
										Z2.I = -Z2.I / Temp1
									End If
								Case ComplexExprNode.Function1Type.Coversh
									Z2.R = 1.0 - Z2.R
									Z2.I = -Z2.I
								Case ComplexExprNode.Function1Type.Hacoversh
									Z2.R = (1.0 - Z2.R) * 0.5
									Z2.I = -Z2.I * 0.5
								Case ComplexExprNode.Function1Type.Sinhc
									Z6 = Z2
									Z7 = Z1

									If Z7.R = 0.0 AndAlso Z7.I = 0.0 Then
										Z2 = ComplexConstants.ComplexOne
									ElseIf Z6.R = 0.0 AndAlso Z6.I = 0.0 Then
										Z2 = ComplexConstants.ComplexZero
									ElseIf System.Math.Abs(Z7.R) < System.Math.Abs(Z7.I) Then
										Temp1 = Z7.R / Z7.I
										Temp2 = Z7.I + Temp1 * Z7.R
										Z2.R = (Z6.R * Temp1 + Z6.I) / Temp2
										Z2.I = (Z6.I * Temp1 - Z6.R) / Temp2
									Else
										Temp1 = Z7.I / Z7.R
										Temp2 = Z7.R + Temp1 * Z7.I
										Z2.R = (Z6.R + Z6.I * Temp1) / Temp2
										Z2.I = (Z6.I - Z6.R * Temp1) / Temp2
									End If
							End Select
						' cosh(x+iy) = cosh x·cos y + i·sinh x·sin y.
						Case ComplexExprNode.Function1Type.Cosh, ComplexExprNode.Function1Type.Sech, ComplexExprNode.Function1Type.Versinh, ComplexExprNode.Function1Type.Haversinh
							If Z1.I = 0.0 Then
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									Z2.R = Double.PositiveInfinity
								Else
									Z2.R = System.Math.Cosh(Z1.R)
								End If
								Z2.I = 0.0
							Else
								If Z1.I < -1.0E+18 OrElse Z1.I > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Z1.I)
									Z5.I = System.Math.Sin(Z1.I)
								End If
								If Z1.R > m_ExpMax Then
									Temp2 = Double.PositiveInfinity
								Else
									Temp2 = System.Math.Exp(Z1.R)
								End If
								Temp2 = Temp2 * 0.5
								If Temp2 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Temp3 = 0.25 / Temp2
									Z2.R = (Temp2 + Temp3) * Z5.R
									Z2.I = (Temp2 - Temp3) * Z5.I
								End If
							End If
							Select Case AssignExpr.Info.Function1
								Case ComplexExprNode.Function1Type.Cosh
								Case ComplexExprNode.Function1Type.Sech
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									If Temp1 = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = Z2.R / Temp1
										Z2.I = -Z2.I / Temp1
									End If
								Case ComplexExprNode.Function1Type.Versinh
									Z2.R = 1.0 - Z2.R
									Z2.I = -Z2.I
								Case ComplexExprNode.Function1Type.Haversinh
									Z2.R = (1.0 - Z2.R) * 0.5
									Z2.I = -Z2.I * 0.5
							End Select
						' tanh is computed as sinh/cosh. Coth is its reciprocal and Tanhc is tanh
						' z / z.
						Case ComplexExprNode.Function1Type.Tanh, ComplexExprNode.Function1Type.Coth, ComplexExprNode.Function1Type.Tanhc
							If Z1.I = 0.0 Then
								' Real arguments beyond the guards saturate at -1 or 1, the limits
								' of tanh.
								If Z1.R < -1.0E+18 Then
									Z2.R = -1.0
								ElseIf Z1.R > m_TrigMax Then
									Z2.R = 1.0
								Else
									Z2.R = System.Math.Tanh(Z1.R)
								End If
								Z2.I = 0.0
							Else
								If Z1.I < -1.0E+18 OrElse Z1.I > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Z1.I)
									Z5.I = System.Math.Sin(Z1.I)
								End If
								If Z1.R > m_ExpMax Then
									Temp2 = Double.PositiveInfinity
								Else
									Temp2 = System.Math.Exp(Z1.R)
								End If
								Temp2 = Temp2 * 0.5
								If Temp2 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Temp3 = 0.25 / Temp2
									' Z6 = sinh z and Z7 = cosh z, then the conjugate division
									' below forms the quotient.
									Z6.R = (Temp2 - Temp3) * Z5.R
									Z6.I = (Temp2 + Temp3) * Z5.I
									Z7.R = (Temp2 + Temp3) * Z5.R
									Z7.I = (Temp2 - Temp3) * Z5.I
									Temp2 = Z7.R * Z7.R + Z7.I * Z7.I
									If Temp2 = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = (Z6.R * Z7.R + Z6.I * Z7.I) / Temp2
										Z2.I = (Z6.I * Z7.R - Z6.R * Z7.I) / Temp2
									End If
								End If
							End If
							Select Case AssignExpr.Info.Function1
								Case ComplexExprNode.Function1Type.Tanh
								Case ComplexExprNode.Function1Type.Tanhc
									Z6 = Z2
									Z7 = Z1

									If Z7.R = 0.0 AndAlso Z7.I = 0.0 Then
										Z2 = ComplexConstants.ComplexOne
									ElseIf Z6.R = 0.0 AndAlso Z6.I = 0.0 Then
										Z2 = ComplexConstants.ComplexZero
									ElseIf System.Math.Abs(Z7.R) < System.Math.Abs(Z7.I) Then
										Temp1 = Z7.R / Z7.I
										Temp2 = Z7.I + Temp1 * Z7.R
										Z2.R = (Z6.R * Temp1 + Z6.I) / Temp2
										Z2.I = (Z6.I * Temp1 - Z6.R) / Temp2
									Else
										Temp1 = Z7.I / Z7.R
										Temp2 = Z7.R + Temp1 * Z7.I
										Z2.R = (Z6.R + Z6.I * Temp1) / Temp2
										Z2.I = (Z6.I - Z6.R * Temp1) / Temp2
									End If
								Case ComplexExprNode.Function1Type.Coth
									Temp1 = Z2.R * Z2.R + Z2.I * Z2.I
									If Temp1 = 0.0 Then
										Z2 = ComplexConstants.ComplexInfinity
									Else
										Z2.R = Z2.R / Temp1
										Z2.I = -Z2.I / Temp1
									End If
							End Select
						' asin z = -i·log(iz + sqrt(1-z^2)). Acsc applies the same formula to 1/z.
						Case ComplexExprNode.Function1Type.Asin, ComplexExprNode.Function1Type.Acsc
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Acsc Then
								Z1 = ComplexNumber.Recip(Z1)
							End If
							' Z6 = 1 - z^2, using (x+y)(x-y) for the real part of z^2.
							Z6.R = 1.0 - (Z1.R + Z1.I) * (Z1.R - Z1.I)
							Z6.I = -2.0 * Z1.R * Z1.I
							' Principal square root of Z6 into Z7, by the same half-angle formulas
							' as Sqrt.
							Temp1 = System.Math.Sqrt(Z6.R * Z6.R + Z6.I * Z6.I)
							Z7.R = System.Math.Sqrt((Temp1 + Z6.R) * 0.5)
							Z7.I = System.Math.Sqrt((Temp1 - Z6.R) * 0.5)
							If Z6.I < 0.0 Then Z7.I = -Z7.I

							' Z5 = sqrt(1-z^2) + iz, since iz = -y + ix.
							Z5.R = Z7.R - Z1.I
							Z5.I = Z7.I + Z1.R
							Temp1 = Z5.R * Z5.R + Z5.I * Z5.I
							If Temp1 = 0.0 Then
								Z2 = ComplexConstants.ComplexInfinity
							Else
								' -i·log(Z5) = arg(Z5) - i·ln|Z5|, and half of ln|Z5|^2 avoids a
								' square root. For example, z = 0 gives Z5 = 1, so the result is
								' 0.
								Z2.I = -0.5 * System.Math.Log(Temp1)
								Z2.R = System.Math.Atan2(Z5.I, Z5.R)
							End If
						' acos z = pi/2 - asin z, computed from the same Z5 with both output parts
						' sign-reversed.
						Case ComplexExprNode.Function1Type.Acos, ComplexExprNode.Function1Type.Asec
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Asec Then
								Z1 = ComplexNumber.Recip(Z1)
							End If
							Z6.R = 1.0 - (Z1.R + Z1.I) * (Z1.R - Z1.I)
							Z6.I = -2.0 * Z1.R * Z1.I
							Temp1 = System.Math.Sqrt(Z6.R * Z6.R + Z6.I * Z6.I)
							Z7.R = System.Math.Sqrt((Temp1 + Z6.R) * 0.5)
							Z7.I = System.Math.Sqrt((Temp1 - Z6.R) * 0.5)
							If Z6.I < 0.0 Then Z7.I = -Z7.I

							Z5.R = Z7.R - Z1.I
							Z5.I = Z7.I + Z1.R
							Temp1 = Z5.R * Z5.R + Z5.I * Z5.I
							If Temp1 = 0.0 Then
								Z2 = ComplexConstants.ComplexInfinity
							Else
								Z2.R = m_PiD2 - System.Math.Atan2(Z5.I, Z5.R)
								Z2.I = 0.5 * System.Math.Log(Temp1)
								' This keeps the real part within -pi to pi. For example, atan2 =
								' -3pi/4 gives 5pi/4, which is brought back to -3pi/4.
								If Z2.R > System.Math.PI Then Z2.R = Z2.R - m_2Pi
							End If
						' atan z = (i/2)·log((1-iz)/(1+iz)). Acot applies the same formula to 1/z.
						Case ComplexExprNode.Function1Type.Atan, ComplexExprNode.Function1Type.Acot
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Acot Then
								Z1 = ComplexNumber.Recip(Z1)
							End If
							' Z6 = 1-iz and Z7 = 1+iz, using iz = -y + ix.
							Z6.R = 1.0 + Z1.I
							Z6.I = -Z1.R
							Z7.R = 1.0 - Z1.I
							Z7.I = Z1.R
							Temp1 = Z7.R
							Temp2 = Z7.I
							If Temp1 < 0.0 Then Temp1 = -Temp1
							If Temp2 < 0.0 Then Temp2 = -Temp2
							' A zero denominator 1+iz leaves the result at ComplexZero.
							If Temp1 = 0.0 AndAlso Temp2 = 0.0 Then
								Z2 = ComplexConstants.ComplexZero
							Else
								' Smith's division of Z6 by Z7 into Z5, dividing through by the
								' larger part of Z7.
								If Temp1 < Temp2 Then
									Temp1 = Z7.R / Z7.I
									Temp2 = Z7.I + Temp1 * Z7.R
									Z5.R = (Z6.R * Temp1 + Z6.I) / Temp2
									Z5.I = (Z6.I * Temp1 - Z6.R) / Temp2
								Else
									Temp1 = Z7.I / Z7.R
									Temp2 = Z7.R + Temp1 * Z7.I
									Z5.R = (Z6.R + Z6.I * Temp1) / Temp2
									Z5.I = (Z6.I - Z6.R * Temp1) / Temp2
								End If

								Temp1 = Z5.R * Z5.R + Z5.I * Z5.I
								If Temp1 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									' (i/2)·log Z5 = -arg(Z5)/2 + i·ln|Z5|/2, and ln|Z5|/2 equals
									' ln(|Z5|^2)/4.
									Z2.R = -0.5 * System.Math.Atan2(Z5.I, Z5.R)
									Z2.I = 0.25 * System.Math.Log(Temp1)
								End If
							End If

						' asinh z = log(z + sqrt(z^2+1)). Acsch applies the same formula to 1/z.
						Case ComplexExprNode.Function1Type.Asinh, ComplexExprNode.Function1Type.Acsch
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Acsch Then
								Z1 = ComplexNumber.Recip(Z1)
							End If
							Z6.R = (Z1.R + Z1.I) * (Z1.R - Z1.I) + 1.0
							Z6.I = 2.0 * Z1.R * Z1.I
							Temp1 = System.Math.Sqrt(Z6.R * Z6.R + Z6.I * Z6.I)
							Z7.R = System.Math.Sqrt((Temp1 + Z6.R) * 0.5)
							Z7.I = System.Math.Sqrt((Temp1 - Z6.R) * 0.5)
							If Z6.I < 0.0 Then Z7.I = -Z7.I

							Z5.R = Z7.R + Z1.R
							Z5.I = Z7.I + Z1.I
							Temp1 = Z5.R * Z5.R + Z5.I * Z5.I
							If Temp1 = 0.0 Then
								Z2 = ComplexConstants.ComplexInfinity
							Else
								' log w = ln|w| + i·arg w, with ln|w| taken as 0.5·ln|w|^2.
								Z2.R = 0.5 * System.Math.Log(Temp1)
								Z2.I = System.Math.Atan2(Z5.I, Z5.R)
							End If
						' acosh z = log(z + sqrt(z^2-1)) using the principal root. Asech uses 1/z.
						' For example, z = 1 gives Z5 = 1 and a result of 0.
						Case ComplexExprNode.Function1Type.Acosh, ComplexExprNode.Function1Type.Asech
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Asech Then
								Z1 = ComplexNumber.Recip(Z1)
							End If
							Z6.R = (Z1.R + Z1.I) * (Z1.R - Z1.I) - 1.0
							Z6.I = 2.0 * Z1.R * Z1.I
							Temp1 = System.Math.Sqrt(Z6.R * Z6.R + Z6.I * Z6.I)
							Z7.R = System.Math.Sqrt((Temp1 + Z6.R) * 0.5)
							Z7.I = System.Math.Sqrt((Temp1 - Z6.R) * 0.5)
							If Z6.I < 0.0 Then Z7.I = -Z7.I

							Z5.R = Z7.R + Z1.R
							Z5.I = Z7.I + Z1.I
							Temp1 = Z5.R * Z5.R + Z5.I * Z5.I
							If Temp1 = 0.0 Then
								Z2 = ComplexConstants.ComplexInfinity
							Else
								Z2.R = 0.5 * System.Math.Log(Temp1)
								Z2.I = System.Math.Atan2(Z5.I, Z5.R)
							End If
						' atanh z = (1/2)·log((1+z)/(1-z)). Acoth applies the same formula to 1/z.
						Case ComplexExprNode.Function1Type.Atanh, ComplexExprNode.Function1Type.Acoth
							If AssignExpr.Info.Function1 = ComplexExprNode.Function1Type.Acoth Then
								Z1 = ComplexNumber.Recip(Z1)
							End If
							Z6.R = 1.0 + Z1.R
							Z6.I = Z1.I
							Z7.R = 1.0 - Z1.R
							Z7.I = -Z1.I
							Temp1 = Z7.R
							Temp2 = Z7.I
							If Temp1 < 0.0 Then Temp1 = -Temp1
							If Temp2 < 0.0 Then Temp2 = -Temp2
							If Temp1 = 0.0 AndAlso Temp2 = 0.0 Then
								Z2 = ComplexConstants.ComplexZero
							Else
								If Temp1 < Temp2 Then
									Temp1 = Z7.R / Z7.I
									Temp2 = Z7.I + Temp1 * Z7.R
									Z5.R = (Z6.R * Temp1 + Z6.I) / Temp2
									Z5.I = (Z6.I * Temp1 - Z6.R) / Temp2
								Else
									Temp1 = Z7.I / Z7.R
									Temp2 = Z7.R + Temp1 * Z7.I
									Z5.R = (Z6.R + Z6.I * Temp1) / Temp2
									Z5.I = (Z6.I - Z6.R * Temp1) / Temp2
								End If

								Temp1 = Z5.R * Z5.R + Z5.I * Z5.I
								If Temp1 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									' Half the log: 0.25·ln|Z5|^2 and half the argument. For
									' example, z = 0.5 gives Z5 = 3 and a result of ln 3 / 2,
									' about 0.549.
									Z2.R = 0.25 * System.Math.Log(Temp1)
									Z2.I = 0.5 * System.Math.Atan2(Z5.I, Z5.R)
								End If
							End If
						' cis z = e^(iz). Real arguments give cos x + i·sin x directly.
						Case ComplexExprNode.Function1Type.Cis
							If Z1.I = 0.0 Then
								If Z1.R < -1.0E+18 OrElse Z1.R > m_TrigMax Then
									Z2.R = 1.0
									Z2.I = 0.0
								Else
									Z2.R = System.Math.Cos(Z1.R)
									Z2.I = System.Math.Sin(Z1.R)
								End If
							Else
								' Multiplying by i maps x+iy to -y+ix. The rotated value then goes
								' through the same exponential as Exp.
								Temp1 = Z1.R
								Z1.R = -Z1.I
								Z1.I = Temp1

								If Z1.I = 0.0 Then
									If Z1.R > m_ExpMax Then
										Z2.R = Double.PositiveInfinity
									Else
										Z2.R = System.Math.Exp(Z1.R)
									End If
									Z2.I = 0.0
								Else
									If Z1.R > m_ExpMax Then
										Temp1 = Double.PositiveInfinity
									Else
										Temp1 = System.Math.Exp(Z1.R)
									End If
									If Z1.I < -1.0E+18 OrElse Z1.I > m_TrigMax Then
										Z5.R = 1.0
										Z5.I = 0.0
									Else
										Z5.R = System.Math.Cos(Z1.I)
										Z5.I = System.Math.Sin(Z1.I)
									End If
									Z2.R = Temp1 * Z5.R
									Z2.I = Temp1 * Z5.I
								End If
							End If
						' e^(x+iy) = e^x·(cos y + i·sin y). e^x becomes +infinity above m_ExpMax,
						' and an out-of-range y is treated as 0.
						Case ComplexExprNode.Function1Type.Exp
							If Z1.I = 0.0 Then
								If Z1.R > m_ExpMax Then
									Z2.R = Double.PositiveInfinity
								Else
									Z2.R = System.Math.Exp(Z1.R)
								End If
								Z2.I = 0.0
							Else
								If Z1.R > m_ExpMax Then
									Temp1 = Double.PositiveInfinity
								Else
									Temp1 = System.Math.Exp(Z1.R)
								End If
								If Z1.I < -1.0E+18 OrElse Z1.I > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Z1.I)
									Z5.I = System.Math.Sin(Z1.I)
								End If
								Z2.R = Temp1 * Z5.R
								Z2.I = Temp1 * Z5.I
							End If
						' Principal logarithm. Positive reals use Math.Log. Other values use
						' 0.5·ln|z|^2 + i·atan2(y,x), so log(-1) = i·pi. Zero gives
						' ComplexInfinity.
						Case ComplexExprNode.Function1Type.Log
							If Z1.I = 0.0 AndAlso Z1.R > 0.0 Then
								Z2.R = System.Math.Log(Z1.R)
								Z2.I = 0.0
							Else
								Temp1 = Z1.R * Z1.R + Z1.I * Z1.I
								If Temp1 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z2.R = 0.5 * System.Math.Log(Temp1)
									Z2.I = System.Math.Atan2(Z1.I, Z1.R)
								End If
							End If
						' The magnitude goes into the real part and the angle into the imaginary
						' part. PolarToComplex reads them back in the same layout.
						Case ComplexExprNode.Function1Type.ComplexToPolar
							Z2.R = System.Math.Sqrt(Z1.R * Z1.R + Z1.I * Z1.I)
							Z2.I = System.Math.Atan2(Z1.I, Z1.R)
						Case ComplexExprNode.Function1Type.PolarToComplex
							' An angle outside the trig guards is treated as 0, which returns the
							' radius on the real axis.
							If Z1.I < -1.0E+18 OrElse Z1.I > m_TrigMax Then
								Z2.R = Z1.R
								Z2.I = 0.0
							Else
								Z2.R = Z1.R * System.Math.Cos(Z1.I)
								Z2.I = Z1.R * System.Math.Sin(Z1.I)
							End If
						Case ComplexExprNode.Function1Type.DegreeToRadian
							' Only the real part is converted, and the imaginary part is dropped.
							' RadianToDegree works the same way.
							Z2.R = Z1.R * 0.017453292519943295
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.RadianToDegree
							Z2.R = Z1.R * 57.29577951308232
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.IsEven
							' x Mod 2 = 0 holds for even integers, so 4 gives 1. IsOdd is the
							' exact complement, so any non-even value, such as 2.5, counts as odd.
							If Z1.R Mod 2.0 = 0.0 Then Z2.R = 1.0 Else Z2.R = 0.0
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.IsOdd
							If Z1.R Mod 2.0 = 0.0 Then Z2.R = 0.0 Else Z2.R = 1.0
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.IsZero
							' Tests |x| < m_Eps, and also |y| < m_Eps when the value has an
							' imaginary part.
							If Z1.R < 0.0 Then
								Temp1 = -Z1.R
							Else
								Temp1 = Z1.R
							End If
							If Z1.I = 0.0 Then
								If Temp1 < m_Eps Then Z2.R = 1.0 Else Z2.R = 0.0
							Else
								If Z1.I < 0.0 Then
									Temp2 = -Z1.I
								Else
									Temp2 = Z1.I
								End If
								If Temp1 < m_Eps AndAlso Temp2 < m_Eps Then Z2.R = 1.0 Else Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.IsReal
							If Z1.I = 0.0 Then Z2.R = 1.0 Else Z2.R = 0.0
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.IsInteger
							If Z1.I = 0.0 Then
								' CInt rounds to the nearest integer, half to even, and the
								' distance to that integer is compared with m_Eps. CInt throws an
								' OverflowException for values beyond the Integer range.
								Temp1 = Z1.R - CInt(Z1.R)
								If Temp1 < 0.0 Then Temp1 = -Temp1
								If Temp1 < m_Eps Then Z2.R = 1.0 Else Z2.R = 0.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.NormalizeAngle
							' Reduces an angle to 0 up to 2pi using the fractional part of
							' angle/2pi. For example, -pi/2 gives -0.25, fraction 0.75, so 3pi/2.
							Temp1 = Z1.R
							If Temp1 < 0.0 OrElse Temp1 >= m_2Pi Then
								Temp1 = Temp1 / m_2Pi
								If Temp1 <> 0.0 Then
									Temp1 = Temp1 - System.Math.Floor(Temp1)
									Temp1 = Temp1 * m_2Pi
								End If
							End If
							' A value left outside the accepted interval after the reduction is
							' set to 0.
							If Temp1 < 0.0 OrElse Temp1 >= 6.283185307178586 Then Temp1 = 0.0
							Z2.R = Temp1
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.Bounce
							' Triangle wave on 0 to 1: take the fractional part and mirror it on
							' odd unit intervals. For example, 2.3 gives 0.3, 3.3 gives 0.7, and
							' -0.3 (floor -1, odd) gives 0.3.
							If Z1.R = 0.0 Then
								Z2.R = 0.0
							Else
								INat = CInt(System.Math.Floor(Z1.R))
								Z2.R = Z1.R - INat
								If INat Mod 2 <> 0 Then Z2.R = 1.0 - Z2.R
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.Wrap
							' Fractional part, except that exact nonzero integers map to 1, so 1,
							' 2 and 3 all give 1. For example, -0.25 gives 0.75, and 0 stays 0.
							If Z1.R = 0.0 Then
								Z2.R = 0.0
							Else
								Z2.R = Z1.R - System.Math.Floor(Z1.R)
								If Z2.R = 0.0 Then Z2.R = 1.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.Clip
							' Clamps the real part to 0 to 1 and drops the imaginary part.
							If Z1.R < 0.0 Then
								Z2.R = 0.0
							ElseIf Z1.R > 1.0 Then
								Z2.R = 1.0
							Else
								Z2.R = Z1.R
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.Smooth
							' Cosine ease 0.5·(1-cos(pi·x)): 0 maps to 0, 0.5 to 0.5, and 1 to 1.
							If Z1.R = 0.0 Then
								Z2.R = 0.0
							Else
								Z2.R = 0.5 * (1.0 - System.Math.Cos(System.Math.PI * Z1.R))
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.SmoothBounce
							' One full cosine period per unit: 0 gives 0, 0.5 gives 1, and 1 gives
							' 0 again.
							If Z1.R = 0.0 Then
								Z2.R = 0.0
							Else
								Z2.R = 0.5 * (1.0 - System.Math.Cos(m_2Pi * Z1.R))
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.AbsSqr
							' Squared magnitude, with a cheaper path for real inputs.
							If Z1.I = 0.0 Then
								Z2.R = Z1.R * Z1.R
							Else
								Z2.R = Z1.R * Z1.R + Z1.I * Z1.I
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.Abs
							' Magnitude. The real path avoids the square root.
							If Z1.I = 0.0 Then
								If Z1.R < 0.0 Then
									Z2.R = -Z1.R
								Else
									Z2.R = Z1.R
								End If
							Else
								Z2.R = System.Math.Sqrt(Z1.R * Z1.R + Z1.I * Z1.I)
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.AbsX
							' AbsX, AbsY and AbsXY fold the point into a half-plane or quadrant by
							' taking absolute values of the chosen parts.
							If Z1.R < 0.0 Then
								Z2.R = -Z1.R
							Else
								Z2.R = Z1.R
							End If
							Z2.I = Z1.I
						Case ComplexExprNode.Function1Type.AbsY
							If Z1.I < 0.0 Then
								Z2.I = -Z1.I
							Else
								Z2.I = Z1.I
							End If
							Z2.R = Z1.R
						Case ComplexExprNode.Function1Type.AbsXY
							If Z1.R < 0.0 Then
								Z2.R = -Z1.R
							Else
								Z2.R = Z1.R
							End If
							If Z1.I < 0.0 Then
								Z2.I = -Z1.I
							Else
								Z2.I = Z1.I
							End If
						Case ComplexExprNode.Function1Type.Arg
							' The argument from Math.Atan2 lies in -pi to pi. The imaginary part
							' of the result is zero.
							Z2.R = System.Math.Atan2(Z1.I, Z1.R)
							Z2.I = 0.0
						' Flip swaps the two parts, which is the same result as Reflect45.
						Case ComplexExprNode.Function1Type.Flip
							Z2.R = Z1.I
							Z2.I = Z1.R
						Case ComplexExprNode.Function1Type.Conj
							Z2.R = Z1.R
							Z2.I = -Z1.I
						' Reflecting across the x axis, or at angle 0, is plain conjugation.
						Case ComplexExprNode.Function1Type.ReflectAboutXAxis, ComplexExprNode.Function1Type.Reflect0
							Z2.R = Z1.R
							Z2.I = -Z1.I
						' Reflection across the line through the origin at angle t is
						' e^(2it)·conj(z): real part x·cos 2t + y·sin 2t, imaginary part x·sin 2t
						' - y·cos 2t. Reflect30 uses cos 60 = 0.5 and sin 60 = m_Sqrt3over2.
						Case ComplexExprNode.Function1Type.Reflect30
							Z2.R = Z1.R * 0.5 + Z1.I * m_Sqrt3over2
							Z2.I = Z1.R * m_Sqrt3over2 - Z1.I * 0.5
						Case ComplexExprNode.Function1Type.ReflectAboutPositiveDiagonal, ComplexExprNode.Function1Type.Reflect45
							Z2.R = Z1.I
							Z2.I = Z1.R
						Case ComplexExprNode.Function1Type.Reflect60
							' Reflect60 uses 2t = 120 degrees: cos = -0.5 and sin = m_Sqrt3over2.
							Z2.R = Z1.R * -0.5 + Z1.I * m_Sqrt3over2
							Z2.I = Z1.R * m_Sqrt3over2 - Z1.I * -0.5
						Case ComplexExprNode.Function1Type.ReflectAboutYAxis, ComplexExprNode.Function1Type.Reflect90
							Z2.R = -Z1.R
							Z2.I = Z1.I
						Case ComplexExprNode.Function1Type.Reflect120
							' Reflect120 uses 2t = 240 degrees and Reflect150 uses 2t = 300
							' degrees, with the sign pairs chosen to match.
							Z2.R = Z1.R * -0.5 + Z1.I * -m_Sqrt3over2
							Z2.I = Z1.R * -m_Sqrt3over2 - Z1.I * -0.5
						Case ComplexExprNode.Function1Type.ReflectAboutNegativeDiagonal, ComplexExprNode.Function1Type.Reflect135
							' Reflect135 uses 2t = 270 degrees, which gives -y - ix.
							Z2.R = -Z1.I
							Z2.I = -Z1.R
						Case ComplexExprNode.Function1Type.Reflect150
							Z2.R = Z1.R * 0.5 + Z1.I * -m_Sqrt3over2
							Z2.I = Z1.R * -m_Sqrt3over2 - Z1.I * 0.5
						' Inversion in the unit circle is 1/conj(z) = z/|z|^2. The conjugate is
						' taken first and then the reciprocal. For example, 2i maps to 0.5i, and
						' zero gives ComplexInfinity.
						Case ComplexExprNode.Function1Type.ReflectAboutUnitCircle
							Z1.I = -Z1.I
							If Z1.I = 0.0 Then
								If Z1.R = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z2.R = 1.0 / Z1.R
									Z2.I = 0.0
								End If
							Else
								Temp1 = Z1.R * Z1.R + Z1.I * Z1.I
								Z2.R = Z1.R / Temp1
								Z2.I = -Z1.I / Temp1
							End If
						' Rotations multiply by cos t + i·sin t: real part x·cos t - y·sin t,
						' imaginary part y·cos t + x·sin t. For example, Rotate90 maps 1 to i.
						Case ComplexExprNode.Function1Type.Rotate30
							Z2.R = Z1.R * m_Sqrt3over2 - Z1.I * 0.5
							Z2.I = Z1.I * m_Sqrt3over2 + Z1.R * 0.5
						Case ComplexExprNode.Function1Type.Rotate45
							Z2.R = Z1.R * m_Sqrt2over2 - Z1.I * m_Sqrt2over2
							Z2.I = Z1.I * m_Sqrt2over2 + Z1.R * m_Sqrt2over2
						Case ComplexExprNode.Function1Type.Rotate60
							Z2.R = Z1.R * 0.5 - Z1.I * m_Sqrt3over2
							Z2.I = Z1.I * 0.5 + Z1.R * m_Sqrt3over2
						Case ComplexExprNode.Function1Type.Rotate90
							Z2.R = -Z1.I
							Z2.I = Z1.R
						Case ComplexExprNode.Function1Type.Rotate120
							Z2.R = Z1.R * -0.5 - Z1.I * m_Sqrt3over2
							Z2.I = Z1.I * -0.5 + Z1.R * m_Sqrt3over2
						Case ComplexExprNode.Function1Type.Rotate135
							Z2.R = Z1.R * -m_Sqrt2over2 - Z1.I * m_Sqrt2over2
							Z2.I = Z1.I * -m_Sqrt2over2 + Z1.R * m_Sqrt2over2
						Case ComplexExprNode.Function1Type.Rotate150
							Z2.R = Z1.R * -m_Sqrt3over2 - Z1.I * 0.5
							Z2.I = Z1.I * -m_Sqrt3over2 + Z1.R * 0.5
						Case ComplexExprNode.Function1Type.Rotate180
							Z2.R = -Z1.R
							Z2.I = -Z1.I
						Case ComplexExprNode.Function1Type.Rotate210
							Z2.R = Z1.R * -m_Sqrt3over2 - Z1.I * -0.5
							Z2.I = Z1.I * -m_Sqrt3over2 + Z1.R * -0.5
						Case ComplexExprNode.Function1Type.Rotate225
							Z2.R = Z1.R * -m_Sqrt2over2 - Z1.I * -m_Sqrt2over2
							Z2.I = Z1.I * -m_Sqrt2over2 + Z1.R * -m_Sqrt2over2
						Case ComplexExprNode.Function1Type.Rotate240
							Z2.R = Z1.R * -0.5 - Z1.I * -m_Sqrt3over2
							Z2.I = Z1.I * -0.5 + Z1.R * -m_Sqrt3over2
						Case ComplexExprNode.Function1Type.Rotate270
							Z2.R = Z1.I
							Z2.I = -Z1.R
						Case ComplexExprNode.Function1Type.Rotate300
							Z2.R = Z1.R * 0.5 - Z1.I * -m_Sqrt3over2
							Z2.I = Z1.I * 0.5 + Z1.R * -m_Sqrt3over2
						Case ComplexExprNode.Function1Type.Rotate315
							Z2.R = Z1.R * m_Sqrt2over2 - Z1.I * -m_Sqrt2over2
							Z2.I = Z1.I * m_Sqrt2over2 + Z1.R * -m_Sqrt2over2
						Case ComplexExprNode.Function1Type.Rotate330
							Z2.R = Z1.R * m_Sqrt3over2 - Z1.I * -0.5
							Z2.I = Z1.I * m_Sqrt3over2 + Z1.R * -0.5
						Case ComplexExprNode.Function1Type.Round
							' CInt rounds half to even, so 2.5 gives 2 and 3.5 gives 4. It throws
							' an OverflowException beyond the Integer range.
							Z2.R = CInt(Z1.R)
							If Z1.I <> 0.0 Then
								Z2.I = CInt(Z1.I)
							Else
								Z2.I = 0.0
							End If
						Case ComplexExprNode.Function1Type.Int, ComplexExprNode.Function1Type.Floor
							' Floor and Int round toward negative infinity (-1.5 gives -2), Fix
							' truncates toward zero (-1.5 gives -1), and Ceiling rounds up. A zero
							' imaginary part stays 0.
							Z2.R = System.Math.Floor(Z1.R)
							If Z1.I <> 0.0 Then
								Z2.I = System.Math.Floor(Z1.I)
							Else
								Z2.I = 0.0
							End If
						Case ComplexExprNode.Function1Type.Fix
							Z2.R = Fix(Z1.R)
							If Z1.I <> 0.0 Then
								Z2.I = Fix(Z1.I)
							Else
								Z2.I = 0.0
							End If
						Case ComplexExprNode.Function1Type.Ceiling
							Z2.R = System.Math.Ceiling(Z1.R)
							If Z1.I <> 0.0 Then
								Z2.I = System.Math.Ceiling(Z1.I)
							Else
								Z2.I = 0.0
							End If
						Case ComplexExprNode.Function1Type.Sign
							' Zero counts as positive and gives 1.
							If Z1.R < 0.0 Then Z2.R = -1.0 Else Z2.R = 1.0
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.IsInfinity
							If Double.IsInfinity(Z1.R) OrElse Double.IsInfinity(Z1.I) Then Z2.R = 1.0 Else Z2.R = 0.0
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.IsNaN
							If Double.IsNaN(Z1.R) OrElse Double.IsNaN(Z1.I) Then Z2.R = 1.0 Else Z2.R = 0.0
							Z2.I = 0.0
						' Re and CoordX return the real part as a real value. Im and CoordY move
						' the imaginary part into the real slot.
						Case ComplexExprNode.Function1Type.Re, ComplexExprNode.Function1Type.CoordX
							Z2.R = Z1.R
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.Im, ComplexExprNode.Function1Type.CoordY
							Z2.R = Z1.I
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.CoordAddXY
							Z2.R = Z1.R + Z1.I
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.CoordSubXY
							Z2.R = Z1.R - Z1.I
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.CoordSubYX
							Z2.R = Z1.I - Z1.R
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.CoordMulXY
							Z2.R = Z1.R * Z1.I
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.CoordDivXY
							' A zero divisor gives an infinity signed by the numerator. A
							' numerator of zero or less gives negative infinity.
							If Z1.I = 0.0 Then
								If Z1.R > 0.0 Then
									Z2.R = Double.PositiveInfinity
								Else
									Z2.R = Double.NegativeInfinity
								End If
							Else
								Z2.R = Z1.R / Z1.I
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function1Type.CoordDivYX
							If Z1.R = 0.0 Then
								If Z1.I > 0.0 Then
									Z2.R = Double.PositiveInfinity
								Else
									Z2.R = Double.NegativeInfinity
								End If
							Else
								Z2.R = Z1.I / Z1.R
							End If
							Z2.I = 0.0

					End Select

				' For binary functions, OptimizationCode decides where the two operands come from.
				' With None both were evaluated, so the left operand is popped and the right one
				' is Z2. With a literal operand the literal was never pushed, so nothing is
				' popped.
				Case ComplexExprNode.NodeType.Function2
					Select Case AssignExpr.OptimizationCode
						Case ComplexExprNode.OptimizationCodeTypes.None
							PSP -= 1
							Z1 = m_ProcessStack(PSP)
							Z3 = Z2
						Case ComplexExprNode.OptimizationCodeTypes.Z1IsLiteral
							Z1 = AssignExpr.Literal
							Z3 = Z2
						Case ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
							Z1 = Z2
							Z3 = AssignExpr.Literal
					End Select

					Select Case AssignExpr.Info.Function2
						' The OptXR forms combine a complex left operand with only the real part
						' of the right one. For example, OptMulR of 1+2i and 3 is 3+6i.
						Case ComplexExprNode.Function2Type.OptAddR
							Z2.R = Z1.R + Z3.R
							Z2.I = Z1.I
						Case ComplexExprNode.Function2Type.OptSubR
							Z2.R = Z1.R - Z3.R
							Z2.I = Z1.I
						Case ComplexExprNode.Function2Type.OptMulR
							Z2.R = Z1.R * Z3.R
							Z2.I = Z1.I * Z3.R
						Case ComplexExprNode.Function2Type.OptDivR
							If Z3.R = 0.0 Then
								Z2 = ComplexConstants.ComplexInfinity
							Else
								Z2.R = Z1.R / Z3.R
								Z2.I = Z1.I / Z3.R
							End If
						' The OptRX forms use only the real part of the left operand against the
						' full right operand.
						Case ComplexExprNode.Function2Type.OptRAdd
							Z2.R = Z1.R + Z3.R
							Z2.I = Z3.I
						Case ComplexExprNode.Function2Type.OptRSub
							Z2.R = Z1.R - Z3.R
							Z2.I = -Z3.I
						Case ComplexExprNode.Function2Type.OptRMul
							Z2.R = Z1.R * Z3.R
							Z2.I = Z1.R * Z3.I
						Case ComplexExprNode.Function2Type.OptRDiv
							' A real number divided by a complex Z3, using Smith's division with
							' the left imaginary part taken as zero. For example, 1/(2i) = -0.5i.
							If Z3.I = 0.0 Then
								If Z3.R = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z2.R = Z1.R / Z3.R
									Z2.I = 0.0
								End If
							Else
								If Z3.R = 0.0 Then
									Z2.R = 0.0
									Z2.I = -Z1.R / Z3.I
								Else
									Temp1 = Z3.R
									Temp2 = Z3.I
									If Temp1 < 0.0 Then Temp1 = -Temp1
									If Temp2 < 0.0 Then Temp2 = -Temp2
									If Temp1 < Temp2 Then
										Temp1 = Z3.R / Z3.I
										Temp2 = Z3.I + Temp1 * Z3.R
										Z2.R = Z1.R * Temp1 / Temp2
										Z2.I = -Z1.R / Temp2
									Else
										Temp1 = Z3.I / Z3.R
										Temp2 = Z3.R + Temp1 * Z3.I
										Z2.R = Z1.R / Temp2
										Z2.I = -Z1.R * Temp1 / Temp2
									End If
								End If
							End If
						' Both cases build a value from the two real parts. No polar conversion is
						' done here.
						Case ComplexExprNode.Function2Type.Complex, ComplexExprNode.Function2Type.Polar
							Z2.R = Z1.R
							Z2.I = Z3.R

						Case ComplexExprNode.Function2Type.LShift
							' The value is floored to a Long and then shifted. Counts outside 0 to
							' 31 are rejected first. For example, 5.7 shifted left by 2 gives 20.
							ITemp = CLng(System.Math.Floor(Z1.R))
							INat = CInt(Z3.R)
							If INat < 0 OrElse INat > 31 Then
								m_RuntimeErrorMessage = "LShift: shift is outside the valid range 0 <= shift <= 31."
								GoTo RuntimeError
							End If
							Z2.R = ITemp << INat
							Z2.I = 0.0

						Case ComplexExprNode.Function2Type.RShift
							' >> on a Long is arithmetic, so -8 shifted right by 1 gives -4.
							ITemp = CLng(System.Math.Floor(Z1.R))
							INat = CInt(Z3.R)
							If INat < 0 OrElse INat > 31 Then
								m_RuntimeErrorMessage = "RShift: shift is outside the valid range 0 <= shift <= 31."
								GoTo RuntimeError
							End If
							Z2.R = ITemp >> INat
							Z2.I = 0.0

						Case ComplexExprNode.Function2Type.Min
							' Min and Max compare real parts only, and the result is real.
							If Z1.R < Z3.R Then Z2.R = Z1.R Else Z2.R = Z3.R
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.Max
							If Z1.R > Z3.R Then Z2.R = Z1.R Else Z2.R = Z3.R
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.Cmin
							' Cmin and Cmax pick the operand with the smaller or larger squared
							' magnitude and keep it whole. Ties pick the right operand.
							If Z1.R * Z1.R + Z1.I * Z1.I < Z3.R * Z3.R + Z3.I * Z3.I Then
								Z2 = Z1
							Else
								Z2 = Z3
							End If
						Case ComplexExprNode.Function2Type.Cmax
							If Z1.R * Z1.R + Z1.I * Z1.I > Z3.R * Z3.R + Z3.I * Z3.I Then
								Z2 = Z1
							Else
								Z2 = Z3
							End If
						Case ComplexExprNode.Function2Type.SectorIndex
							' Splits the circle into n equal sectors and returns the sector
							' holding the normalized angle. For example, an angle of 3 with n = 4
							' gives 3·4/2pi, about 1.91, so sector 1. Indices outside 0 to n-1,
							' including every case with n ≤ 0, become 0.
							Temp1 = Z1.R
							INat = CInt(Z3.R)
							If Temp1 < 0.0 OrElse Temp1 >= m_2Pi Then
								Temp1 = Temp1 / m_2Pi
								If Temp1 <> 0.0 Then
									Temp1 = Temp1 - System.Math.Floor(Temp1)
									Temp1 = Temp1 * m_2Pi
								End If
							End If
							If Temp1 < 0.0 OrElse Temp1 >= 6.283185307178586 Then Temp1 = 0.0
							Temp1 = Temp1 * INat
							Temp1 = Temp1 / m_2Pi
							K = CInt(System.Math.Floor(Temp1))
							If K < 0 OrElse K >= INat Then K = 0
							Z2.R = K
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.MulXY
							' Component-wise product and quotient. DivXY returns ComplexInfinity
							' if either divisor part is zero.
							Z2.R = Z1.R * Z3.R
							Z2.I = Z1.I * Z3.I
						Case ComplexExprNode.Function2Type.DivXY
							If Z3.R = 0.0 OrElse Z3.I = 0.0 Then
								Z2 = ComplexConstants.ComplexInfinity
							Else
								Z2.R = Z1.R / Z3.R
								Z2.I = Z1.I / Z3.I
							End If
						Case ComplexExprNode.Function2Type.LRFold
							' LRFold mirrors values below Z3.R across it, so 1 with a fold at 3
							' gives 5. RLFold mirrors values above it.
							If Z1.R < Z3.R Then
								Z2.R = Z3.R + Z3.R - Z1.R
							Else
								Z2.R = Z1.R
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.RLFold
							If Z1.R > Z3.R Then
								Z2.R = Z3.R + Z3.R - Z1.R
							Else
								Z2.R = Z1.R
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.ResetArg
							' Rotates z by the difference between the target angle Z3.R and arg z,
							' keeping the magnitude. For example, 2i with a target of 0 gives
							' about 2.
							Temp1 = Z3.R - System.Math.Atan2(Z1.I, Z1.R)
							Z5.R = System.Math.Cos(Temp1)
							Z5.I = System.Math.Sin(Temp1)
							' The branches skip products whose factors are known to be zero.
							If Z1.I = 0.0 Then
								Z2.R = Z1.R * Z5.R
								If Z5.I = 0.0 Then
									Z2.I = 0.0
								Else
									Z2.I = Z1.R * Z5.I
								End If
							ElseIf Z5.I = 0.0 Then
								Z2.R = Z1.R * Z5.R
								Z2.I = Z1.I * Z5.R
							Else
								Z2.R = Z1.R * Z5.R - Z1.I * Z5.I
								Z2.I = Z1.R * Z5.I + Z1.I * Z5.R
							End If
						Case ComplexExprNode.Function2Type.ResetAbs
							' Rescales z to magnitude Z3.R while keeping its direction. A zero z
							' becomes Z3.R on the real axis. For example, 3+4i with 10 gives 6+8i.
							If Z1.I = 0.0 Then
								If Z1.R < 0.0 Then
									Temp1 = -Z1.R
								Else
									Temp1 = Z1.R
								End If
							Else
								Temp1 = System.Math.Sqrt(Z1.R * Z1.R + Z1.I * Z1.I)
							End If
							If Temp1 = 0.0 Then
								Z2.R = Z3.R
								Z2.I = 0.0
							Else
								Temp2 = Z3.R / Temp1
								Z2.R = Z1.R * Temp2
								Z2.I = Z1.I * Temp2
							End If
						Case ComplexExprNode.Function2Type.Atan2
							' Atan2 takes Z1.R as the y value and Z3.R as the x value.
							Z2.R = System.Math.Atan2(Z1.R, Z3.R)
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.Dot
							' Dot treats both operands as 2-D vectors and returns a real result.
							Z2.R = Z1.R * Z3.R + Z1.I * Z3.I
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.Scale
							' A real scale factor multiplies both parts. A complex factor scales x
							' by its real part and y by its imaginary part.
							If Z3.I = 0.0 Then
								Z2.R = Z1.R * Z3.R
								Z2.I = Z1.I * Z3.R
							Else
								Z2.R = Z1.R * Z3.R
								Z2.I = Z1.I * Z3.I
							End If
						Case ComplexExprNode.Function2Type.Rotate
							' Rotation by the angle Z3.R. Zero returns z unchanged, and
							' out-of-range angles use cos 1 and sin 0.
							If Z3.R = 0.0 Then
								Z2 = Z1
							Else
								If Z3.R < -1.0E+18 OrElse Z3.R > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Z3.R)
									Z5.I = System.Math.Sin(Z3.R)
								End If
								Z2.R = Z1.R * Z5.R - Z1.I * Z5.I
								Z2.I = Z1.I * Z5.R + Z1.R * Z5.I
							End If
						Case ComplexExprNode.Function2Type.Reflect
							' Reflection across the line through the origin at angle t is
							' e^(2it)·conj(z), and t = 0 is plain conjugation. For example, t =
							' pi/4 maps 1 to i.
							If Z3.R = 0.0 Then
								Z2.R = Z1.R
								Z2.I = -Z1.I
							Else
								ReflectAngle = 2.0 * Z3.R
								If ReflectAngle < -1.0E+18 OrElse ReflectAngle > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(ReflectAngle)
									Z5.I = System.Math.Sin(ReflectAngle)
								End If
								Z2.R = Z1.R * Z5.R + Z1.I * Z5.I
								Z2.I = Z1.R * Z5.I - Z1.I * Z5.R
							End If
						Case ComplexExprNode.Function2Type.Bucket
							' Maps the value's fractional part to one of n buckets as
							' floor(frac·n). For example, 0.55 with n = 4 gives 2, and -0.25
							' (fraction 0.75) gives 3. Exactly 1.0, or an infinity, gives the last
							' bucket.
							INat = CInt(Z3.R)
							If INat <= 0 Then
								m_RuntimeErrorMessage = "Bucket, 2nd argument must be greater than 0."
								GoTo RuntimeError
							End If
							Temp1 = Z1.R
							If Temp1 = 1.0 OrElse Double.IsInfinity(Temp1) Then
								Z2.R = INat - 1
							Else
								Temp1 = Temp1 - System.Math.Floor(Temp1)
								Temp1 = System.Math.Floor(Temp1 * INat)
								' Guards against frac·n rounding up to n.
								If Temp1 >= INat Then
									Z2.R = INat - 1
								Else
									Z2.R = Temp1
								End If
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.WrapIndex
							' Wraps floor(value) into 0 to n-1. Values within one period of the
							' range are adjusted by a single add or subtract, and others by Mod.
							' For example, with n = 5, -1 gives 4, -7 gives 3, and 12 gives 2.
							INat = CInt(Z3.R)
							If INat <= 0 Then
								m_RuntimeErrorMessage = "WrapIndex, 2nd argument must be greater than 0."
								GoTo RuntimeError
							End If
							If Z1.R = 0.0 Then
								Z2.R = 0.0
							Else
								I = CInt(System.Math.Floor(Z1.R))
								If I < 0 Then
									If I >= -INat Then
										I = I + INat
									Else
										I = I Mod INat
										If I < 0 Then
											I = I + INat
										End If
									End If
								ElseIf I >= INat Then
									If I < INat + INat Then
										I = I - INat
									Else
										I = I Mod INat
									End If
								End If
								Z2.R = I
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function2Type.WrapValue
							' The same wrapping for real values into 0 up to the period. For
							' example, -0.5 with a period of 2 gives 1.5. Zero and infinities give
							' 0.
							Temp2 = Z3.R
							If Temp2 <= 0.0 Then
								m_RuntimeErrorMessage = "WrapValue, 2nd argument must be greater than 0."
								GoTo RuntimeError
							End If
							If Z1.R = 0.0 OrElse Double.IsInfinity(Z1.R) Then
								Z2.R = 0.0
							Else
								Temp1 = Z1.R
								If Temp1 < 0.0 Then
									If Temp1 >= -Temp2 Then
										Temp1 = Temp1 + Temp2
									Else
										Temp1 = Temp1 Mod Temp2
										If Temp1 < 0.0 Then
											Temp1 = Temp1 + Temp2
										End If
									End If
								ElseIf Temp1 >= Temp2 Then
									If Temp1 < Temp2 + Temp2 Then
										Temp1 = Temp1 - Temp2
									Else
										Temp1 = Temp1 Mod Temp2
									End If
								End If
								Z2.R = Temp1
							End If
							Z2.I = 0.0

						Case ComplexExprNode.Function2Type.ClipValue
							' Clamps to 0 to Z3.R. A negative upper bound is reported as an error.
							Temp2 = Z3.R
							If Temp2 < 0.0 Then
								m_RuntimeErrorMessage = "ClipValue, 2nd argument must be greater than or equal to 0."
								GoTo RuntimeError
							End If
							Temp1 = Z1.R
							If Temp1 < 0.0 Then
								Temp1 = 0.0
							ElseIf Temp1 > Temp2 Then
								Temp1 = Temp2
							End If
							Z2.R = Temp1
							Z2.I = 0.0

						Case ComplexExprNode.Function2Type.IsEqual
							' Equality within m_Eps on both parts, unlike the EqualTo operator,
							' which compares exactly.
							Temp1 = Z3.R - Z1.R
							Temp2 = Z3.I - Z1.I
							If Temp1 < 0.0 Then Temp1 = -Temp1
							If Temp2 < 0.0 Then Temp2 = -Temp2
							If Temp1 < m_Eps AndAlso Temp2 < m_Eps Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0

						Case ComplexExprNode.Function2Type.ShapeValue
							' The shape type comes from the left operand's real part, converted
							' with CInt, and the point is the whole right operand.
							Z2.R = CurveTrap.ShapeValue(CType(CInt(Z1.R), CurveTrap.ShapeType), Z3)
							Z2.I = 0.0
					End Select

				' For three-argument functions, the first two arguments are popped in order into
				' Z1 and Z3, and the third, still in Z2, is copied to Z4.
				Case ComplexExprNode.NodeType.Function3
					PSP -= 2
					Z1 = m_ProcessStack(PSP)
					Z3 = m_ProcessStack(PSP + 1)
					Z4 = Z2
					Select Case AssignExpr.Info.Function3
						Case ComplexExprNode.Function3Type.IsInRange
							' Inclusive range test on real parts: Z3.R ≤ x ≤ Z4.R.
							If (Z1.R >= Z3.R) AndAlso (Z1.R <= Z4.R) Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function3Type.IsInBox
							' Tests a square of half-width Z4.R centred on Z3. For example, centre
							' 0 with half-width 1 accepts 0.5-0.5i.
							Temp1 = Z3.R - Z4.R
							Temp2 = Z3.R + Z4.R
							Temp3 = Z3.I - Z4.R
							Temp4 = Z3.I + Z4.R
							If (Z1.R >= Temp1) AndAlso (Z1.R <= Temp2) AndAlso (Z1.I >= Temp3) AndAlso (Z1.I <= Temp4) Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function3Type.Min3
							' Real minimum and maximum of three values, scanning left to right.
							Temp1 = Z1.R
							If Z3.R < Temp1 Then Temp1 = Z3.R
							If Z4.R < Temp1 Then Temp1 = Z4.R
							Z2.R = Temp1
							Z2.I = 0.0
						Case ComplexExprNode.Function3Type.Max3
							Temp1 = Z1.R
							If Z3.R > Temp1 Then Temp1 = Z3.R
							If Z4.R > Temp1 Then Temp1 = Z4.R
							Z2.R = Temp1
							Z2.I = 0.0
						Case ComplexExprNode.Function3Type.CMin3
							' Compares squared magnitudes. On ties the later argument wins.
							Temp2 = Z1.R * Z1.R + Z1.I * Z1.I
							Temp3 = Z3.R * Z3.R + Z3.I * Z3.I
							Temp4 = Z4.R * Z4.R + Z4.I * Z4.I
							If Temp2 < Temp3 Then
								If Temp2 < Temp4 Then
									Z2 = Z1
								Else
									Z2 = Z4
								End If
							ElseIf Temp3 < Temp4 Then
								Z2 = Z3
							Else
								Z2 = Z4
							End If
						Case ComplexExprNode.Function3Type.CMax3
							Temp2 = Z1.R * Z1.R + Z1.I * Z1.I
							Temp3 = Z3.R * Z3.R + Z3.I * Z3.I
							Temp4 = Z4.R * Z4.R + Z4.I * Z4.I
							If Temp2 > Temp3 Then
								If Temp2 > Temp4 Then
									Z2 = Z1
								Else
									Z2 = Z4
								End If
							ElseIf Temp3 > Temp4 Then
								Z2 = Z3
							Else
								Z2 = Z4
							End If
						Case ComplexExprNode.Function3Type.Blend
							' Linear interpolation with t = Z4.R, where t = 0 gives Z1 and t = 1
							' gives Z3. The imaginary part is blended only when either end has
							' one.
							Z2.R = Z1.R + (Z3.R - Z1.R) * Z4.R
							If Z1.I <> 0.0 OrElse Z3.I <> 0.0 Then
								Z2.I = Z1.I + (Z3.I - Z1.I) * Z4.R
							Else
								Z2.I = 0.0
							End If
						Case ComplexExprNode.Function3Type.SmoothBlend
							' Eases t by 0.5·(1-cos(pi·t)) before interpolating, so t = 0.25
							' becomes about 0.146.
							Temp1 = 0.5 * (1.0 - System.Math.Cos(Z4.R * System.Math.PI))
							Z2.R = Z1.R + (Z3.R - Z1.R) * Temp1
							If Z1.I <> 0.0 OrElse Z3.I <> 0.0 Then
								Z2.I = Z1.I + (Z3.I - Z1.I) * Temp1
							Else
								Z2.I = 0.0
							End If
						Case ComplexExprNode.Function3Type.Root
							' The root count and index are converted to integers with CInt before
							' the call to ComplexNumber.Root.
							Z2 = ComplexNumber.Root(Z1, CInt(Z3.R), CInt(Z4.R))
						Case ComplexExprNode.Function3Type.WrapToRange
							' Wraps x into [Z3.R, Z4.R) by wrapping its offset from the lower
							' bound into 0 up to the width. For example, 7 in [2,5) has offset 5,
							' which is under twice the width 3, so it becomes 2 and the result is
							' 4. An infinite x gives the lower bound.
							Temp2 = Z4.R - Z3.R
							If Temp2 <= 0.0 Then
								m_RuntimeErrorMessage = "WrapToRange, 3rd argument must be greater than 2nd argument."
								GoTo RuntimeError
							End If
							If Not Double.IsInfinity(Z1.R) Then
								Temp1 = Z1.R - Z3.R
								If Temp1 < 0.0 Then
									If Temp1 >= -Temp2 Then
										Temp1 = Temp1 + Temp2
									Else
										Temp1 = Temp1 Mod Temp2
										If Temp1 < 0.0 Then
											Temp1 = Temp1 + Temp2
										End If
									End If
								ElseIf Temp1 >= Temp2 Then
									If Temp1 < Temp2 + Temp2 Then
										Temp1 = Temp1 - Temp2
									Else
										Temp1 = Temp1 Mod Temp2
									End If
								End If
								Z2.R = Temp1 + Z3.R
							Else
								Z2.R = Z3.R
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Function3Type.ClipToRange
							' Clamps to [Z3.R, Z4.R]. An inverted range is reported as an error.
							Temp2 = Z3.R
							Temp3 = Z4.R
							If Temp3 < Temp2 Then
								m_RuntimeErrorMessage = "ClipToRange, 3rd argument must be greater than or equal to 2nd argument."
								GoTo RuntimeError
							End If
							Temp1 = Z1.R
							If Temp1 < Temp2 Then
								Temp1 = Temp2
							ElseIf Temp1 > Temp3 Then
								Temp1 = Temp3
							End If
							Z2.R = Temp1
							Z2.I = 0.0
						Case ComplexExprNode.Function3Type.Tent
							' Tent wave in 0 to 1: phase = shift + x/period, then twice its
							' fractional part, folded down when above 1. For example, x = 0.75,
							' period 1 and shift 0 give 1.5, folded to 0.5.
							Temp2 = Z1.R
							Temp3 = Z3.R
							Temp4 = Z4.R
							If Temp3 <= 0.0 Then
								m_RuntimeErrorMessage = "Tent: Period must be greater than 0."
								GoTo RuntimeError
							End If
							If Temp4 < 0.0 OrElse Temp4 > 1.0 Then
								m_RuntimeErrorMessage = "Tent: Shift must be between 0 and 1."
								GoTo RuntimeError
							End If
							If Double.IsInfinity(Temp2) Then
								Temp1 = 0.0
							Else
								Temp1 = Temp4 + Temp2 / Temp3
								If Temp1 <> 0.0 Then
									Temp1 = 2.0 * (Temp1 - System.Math.Floor(Temp1))
									If Temp1 > 1.0 Then Temp1 = 2.0 - Temp1
								End If
							End If
							Z2.R = Temp1
							Z2.I = 0.0
						Case ComplexExprNode.Function3Type.Ramp
							' Sawtooth in 0 to 1: the fractional part of shift + x/period. An
							' infinite x gives 0.
							Temp2 = Z1.R
							Temp3 = Z3.R
							Temp4 = Z4.R
							If Temp3 <= 0.0 Then
								m_RuntimeErrorMessage = "Ramp: Period must be greater than 0."
								GoTo RuntimeError
							End If
							If Temp4 < 0.0 OrElse Temp4 > 1.0 Then
								m_RuntimeErrorMessage = "Ramp: Shift must be between 0 and 1."
								GoTo RuntimeError
							End If
							If Double.IsInfinity(Temp2) Then
								Temp1 = 0.0
							Else
								Temp1 = Temp4 + Temp2 / Temp3
								If Temp1 <> 0.0 Then Temp1 = Temp1 - System.Math.Floor(Temp1)
							End If
							Z2.R = Temp1
							Z2.I = 0.0
						Case ComplexExprNode.Function3Type.BoxFold
							' Folds each part of the offset from centre Z3 back inside [-r, r] by
							' mirroring at the box edge, so t > r becomes 2r - t. For example,
							' with r = 1 and centre 0, 1.5 gives 0.5 and -3 gives 1.
							If Z4.R <= 0.0 Then
								m_RuntimeErrorMessage = "BoxFold: Radius must be greater than 0."
								GoTo RuntimeError
							End If
							Z2 = Z1
							Temp1 = -Z4.R
							Temp2 = Z4.R
							If Z1.R <> Z3.R Then
								Temp3 = Z1.R - Z3.R
								If Temp3 < Temp1 Then
									Z2.R = Temp1 + Temp1 - Temp3 + Z3.R
								ElseIf Temp3 > Temp2 Then
									Z2.R = Temp2 + Temp2 - Temp3 + Z3.R
								End If
							End If
							If Z1.I <> Z3.I Then
								Temp3 = Z1.I - Z3.I
								If Temp3 < Temp1 Then
									Z2.I = Temp1 + Temp1 - Temp3 + Z3.I
								ElseIf Temp3 > Temp2 Then
									Z2.I = Temp2 + Temp2 - Temp3 + Z3.I
								End If
							End If
						Case ComplexExprNode.Function3Type.CircleFoldIn
							If Z4.R <= 0.0 Then
								m_RuntimeErrorMessage = "CircleFoldIn: Radius must be greater than 0."
								GoTo RuntimeError
							End If
							' Points outside radius r around Z3 are inverted inside, so offset v
							' becomes r^2·v/|v|^2. For example, r = 1 and v = 2 give 0.5. Points
							' within r are returned unchanged.
							Z5.R = Z1.R - Z3.R
							Z5.I = Z1.I - Z3.I
							Temp1 = Z5.R * Z5.R + Z5.I * Z5.I
							Temp2 = Z4.R * Z4.R
							If Temp1 > Temp2 Then
								Z2.R = Temp2 * Z5.R / Temp1 + Z3.R
								Z2.I = Temp2 * Z5.I / Temp1 + Z3.I
							Else
								Z2 = Z1
							End If
						Case ComplexExprNode.Function3Type.CircleFoldOut
							If Z4.R <= 0.0 Then
								m_RuntimeErrorMessage = "CircleFoldOut: Radius must be greater than 0."
								GoTo RuntimeError
							End If
							' The reverse of CircleFoldIn: points strictly inside r are inverted
							' outward, and the centre itself goes to ComplexInfinity.
							Z5.R = Z1.R - Z3.R
							Z5.I = Z1.I - Z3.I
							Temp1 = Z5.R * Z5.R + Z5.I * Z5.I
							Temp2 = Z4.R * Z4.R
							If Temp1 < Temp2 Then
								If Temp1 = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z2.R = Temp2 * Z5.R / Temp1 + Z3.R
									Z2.I = Temp2 * Z5.I / Temp1 + Z3.I
								End If
							Else
								Z2 = Z1
							End If
						Case ComplexExprNode.Function3Type.DistanceMetric
							' The metric type comes from Z1.R, a real parameter from Z3.R, and the
							' point is Z4.
							Z2.R = Fractal.DistanceMetric(CType(CInt(Z1.R), Fractal.DistanceMetricTypes), Z3.R, Z4)
							Z2.I = 0.0
					End Select

				' Special functions take a fixed number of arguments. They lower PSP by that
				' count, read arguments from m_ProcessStack(PSP+1) upward with the last one in Z2,
				' then raise PSP by the number of results. Functions with no arguments push Z2
				' first. Array arguments are popped from m_SymbolStack the same way.
				Case ComplexExprNode.NodeType.SpecialFunction
					Select Case AssignExpr.Info.SpecialFunction
						Case ComplexExprNode.SpecialFunctionType.ArrayDim1
							' There are no numeric arguments, so the current top is pushed before
							' the array's first dimension replaces Z2.
							m_ProcessStack(PSP) = Z2
							PSP += 1
							ArraySP -= 1
							Z2.R = m_SymbolStack(ArraySP).ArrayDim1
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.ArrayDim2
							m_ProcessStack(PSP) = Z2
							PSP += 1
							ArraySP -= 1
							Z2.R = m_SymbolStack(ArraySP).ArrayDim2
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.ArrayMin
							m_ProcessStack(PSP) = Z2
							PSP += 1
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							INat = ArraySym1.ArrayDim1

							' An undimensioned array has no elements to scan, so the call fails.
							If INat = 0 Then
								m_RuntimeErrorMessage = String.Format("Array.Min, argument array '{0}' is not dimensioned.", ArraySym1.Name)
								GoTo RuntimeError
							End If

							' Linear scan of the real parts, starting from Double.MaxValue.
							' ArrayMax starts from Double.MinValue.
							Temp1 = Double.MaxValue
							For I = 0 To INat - 1
								With ArraySym1.ArrayData(I)
									If .R < Temp1 Then Temp1 = .R
								End With
							Next
							Z2.R = Temp1
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.ArrayMax
							m_ProcessStack(PSP) = Z2
							PSP += 1
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							INat = ArraySym1.ArrayDim1

							If INat = 0 Then
								m_RuntimeErrorMessage = String.Format("Array.Max, argument array '{0}' is not dimensioned.", ArraySym1.Name)
								GoTo RuntimeError
							End If

							Temp1 = Double.MinValue
							For I = 0 To INat - 1
								With ArraySym1.ArrayData(I)
									If .R > Temp1 Then Temp1 = .R
								End With
							Next
							Z2.R = Temp1
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.ArrayOffset
							' Takes two numeric arguments, row and column, and returns the flat
							' row-major index. For example, row 1 and column 2 in a 3×4 array give
							' 6.
							PSP -= 2
							I = CInt(m_ProcessStack(PSP + 1).R)
							J = CInt(Z2.R)
							ArraySP -= 1
							With m_SymbolStack(ArraySP)
								If I < 0 OrElse I >= .ArrayDim1 OrElse J < 0 OrElse J >= .ArrayDim2 Then
									m_RuntimeErrorMessage = "Array.Offset, argument row or col is invalid with respect to the given array."
									GoTo RuntimeError
								End If
								Z2.R = I * .ArrayDim2 + J
								Z2.I = 0.0
							End With
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.ArrayProductSum
							m_ProcessStack(PSP) = Z2
							PSP += 1
							' Both arrays are popped in push order: the first one pushed sits at
							' the lower slot.
							ArraySP -= 2
							ArraySym1 = m_SymbolStack(ArraySP)
							ArraySym2 = m_SymbolStack(ArraySP + 1)

							INat = ArraySym1.ArrayDim1
							If (ArraySym2.ArrayDim1 <> INat) Then
								m_RuntimeErrorMessage = "Array.ProductSum, both arrays must have the same dimension."
								GoTo RuntimeError
							End If

							' Sum of element-wise complex products. The branches skip
							' multiplications by a zero imaginary part.
							Z2 = ComplexConstants.ComplexZero
							For I = 0 To INat - 1
								Z1 = ArraySym1.ArrayData(I)
								Z3 = ArraySym2.ArrayData(I)
								If Z1.I = 0.0 Then
									Z5.R = Z1.R * Z3.R
									If Z3.I = 0.0 Then
										Z5.I = 0.0
									Else
										Z5.I = Z1.R * Z3.I
									End If
								ElseIf Z3.I = 0.0 Then
									Z5.R = Z1.R * Z3.R
									Z5.I = Z1.I * Z3.R
								Else
									Z5.R = Z1.R * Z3.R - Z1.I * Z3.I
									Z5.I = Z1.R * Z3.I + Z1.I * Z3.R
								End If
								Z2.R = Z2.R + Z5.R
								Z2.I = Z2.I + Z5.I
							Next
						Case ComplexExprNode.SpecialFunctionType.MathUpdateMinArray
							' Inserts a value into an ascending array of fixed length that keeps
							' only the smallest values. Larger elements shift one place right and
							' the last one drops off. Returns the insertion index, or -1 when the
							' value is not smaller than the last element.
							PSP -= 1
							Temp1 = Z2.R
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							ArrayTemp = ArraySym1.ArrayData
							INat = ArraySym1.ArrayDim1
							For I = INat To 1 Step -1
								If Temp1 >= ArrayTemp(I - 1).R Then Exit For
								If I < INat Then
									ArrayTemp(I).R = ArrayTemp(I - 1).R
								End If
							Next
							If I < INat Then
								ArrayTemp(I).R = Temp1
								Z2.R = I
							Else
								Z2.R = -1.0
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.MathUpdateMaxArray
							' The same update for a descending array of the largest values, with
							' the comparison reversed.
							PSP -= 1
							Temp1 = Z2.R
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							ArrayTemp = ArraySym1.ArrayData
							INat = ArraySym1.ArrayDim1
							For I = INat To 1 Step -1
								If Temp1 <= ArrayTemp(I - 1).R Then Exit For
								If I < INat Then
									ArrayTemp(I).R = ArrayTemp(I - 1).R
								End If
							Next
							If I < INat Then
								ArrayTemp(I).R = Temp1
								Z2.R = I
							Else
								Z2.R = -1.0
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.MathBlendValues
							' Takes four numeric arguments: blend type, a parameter, a flag and a
							' count. The count is capped by the array's first dimension.
							PSP -= 4
							I = CInt(m_ProcessStack(PSP + 1).R)
							Temp1 = m_ProcessStack(PSP + 2).R
							Temp2 = m_ProcessStack(PSP + 3).R
							I2 = CInt(Z2.R)
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							ArrayTemp = ArraySym1.ArrayData
							INat = System.Math.Min(ArraySym1.ArrayDim1, I2)
							Z2.R = Blend.Apply(CType(I, Blend.BlendType), Temp1, Temp2 <> 0.0, ArrayTemp, INat)
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.MathWave
							' Takes five arguments: x, wave type, amplitude, period, and a shift
							' in 0 to 1. The phase is shift + x/period.
							PSP -= 5
							Temp1 = m_ProcessStack(PSP + 1).R
							I = CInt(m_ProcessStack(PSP + 2).R)
							Temp2 = m_ProcessStack(PSP + 3).R
							Temp3 = m_ProcessStack(PSP + 4).R
							Temp4 = Z2.R
							If Temp2 = 0.0 Then
								m_RuntimeErrorMessage = "Math.Wave: Amplitude must not equal 0."
								GoTo RuntimeError
							End If
							If Temp3 <= 0.0 Then
								m_RuntimeErrorMessage = "Math.Wave: Period must be greater than 0."
								GoTo RuntimeError
							End If
							If Temp4 < 0.0 OrElse Temp4 > 1.0 Then
								m_RuntimeErrorMessage = "Math.Wave: Shift must be between 0 and 1."
								GoTo RuntimeError
							End If
							' An infinite amplitude produces zero.
							If Double.IsInfinity(Temp2) Then
								Z2 = ComplexConstants.ComplexZero
							Else
								Select Case I
									' Type 0 is a sine of the phase times 2pi, scaled by the
									' amplitude.
									Case 0
										Z2.R = Temp2 * System.Math.Sin((Temp4 + Temp1 / Temp3) * m_2Pi)
									Case 1
										' Type 1 is a triangle wave: four times the phase's
										' fractional part, folded into -1 to 1. For example, a
										' fraction of 0.5 gives 2, folded to 0, and 0.9 gives 3.6,
										' shifted to -0.4.
										Z2.R = Temp4 + Temp1 / Temp3
										If Z2.R <> 0.0 Then
											Z2.R = 4.0 * (Z2.R - System.Math.Floor(Z2.R))
											If Z2.R > 3.0 Then
												Z2.R = Z2.R - 4.0
											ElseIf Z2.R > 1.0 Then
												Z2.R = 2.0 - Z2.R
											End If
										End If
										Z2.R = Z2.R * Temp2
									Case 2
										' Type 2 is a sawtooth: twice the fraction, shifted into
										' -1 to 1, so 0.25 gives 0.5 and 0.75 gives -0.5.
										Z2.R = Temp4 + Temp1 / Temp3
										If Z2.R <> 0.0 Then
											Z2.R = 2.0 * (Z2.R - System.Math.Floor(Z2.R))
											If Z2.R > 1.0 Then Z2.R = Z2.R - 2.0
										End If
										Z2.R = Z2.R * Temp2
									Case Else
										m_RuntimeErrorMessage = "Math.Wave: type is not a valid type."
										GoTo RuntimeError
								End Select
								Z2.I = 0.0
							End If
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.GeometryIsInsidePolygon
							' The arguments are the vertex count and the test point in Z2. The
							' vertices come from the array argument.
							PSP -= 2
							INat = CInt(m_ProcessStack(PSP + 1).R)
							Z5 = Z2
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)

							'PNPOLY - Point Inclusion in Polygon Test

							Flag = False
							J = INat - 1

							For I = 0 To INat - 1
								Z6 = ArraySym1.ArrayData(I)
								Z7 = ArraySym1.ArrayData(J)
								If (Z6.I < Z5.I AndAlso Z7.I >= Z5.I) OrElse (Z7.I < Z5.I AndAlso Z6.I >= Z5.I) Then
									If (Z6.R <= Z5.R OrElse Z7.R <= Z5.R) Then
										If Z6.R + (Z5.I - Z6.I) / (Z7.I - Z6.I) * (Z7.R - Z6.R) < Z5.R Then Flag = Not Flag
									End If
								End If
								' A point lying on a horizontal edge, within m_Eps in y and
								' between the edge's x ends, is counted as inside at once.
								Temp1 = Z6.I - Z7.I
								If Temp1 < 0.0 Then Temp1 = -Temp1
								Temp2 = Z5.I - Z6.I
								If Temp2 < 0.0 Then Temp2 = -Temp2
								If Temp1 < m_Eps AndAlso Temp2 < m_Eps Then
									If Z6.R <= Z7.R Then
										If Z5.R >= Z6.R AndAlso Z5.R <= Z7.R Then
											Flag = True
											Exit For
										End If
									ElseIf Z5.R >= Z7.R AndAlso Z5.R <= Z6.R Then
										Flag = True
										Exit For
									End If
								End If
								' J trails I, so each step tests the edge back to the previous
								' vertex, starting with the edge from the last vertex to the
								' first.
								J = I
							Next

							If Flag Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.RandomNumber
							m_ProcessStack(PSP) = Z2
							PSP += 1
							' Draws from the shared generator, so reseeding through RandomSeed
							' affects every later draw.
							Z2.R = m_SharedResources.RandomNumberGenerator.NextDouble()
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.RandomNumberInRange
							' Scales one NextDouble draw onto the range from min to max. Min must
							' be strictly less than max.
							PSP -= 2
							Temp1 = m_ProcessStack(PSP + 1).R
							Temp2 = Z2.R
							If Temp1 >= Temp2 Then
								m_RuntimeErrorMessage = "Random.NumberInRange(min, max), min must be less than max."
								GoTo RuntimeError
							End If
							Temp3 = m_SharedResources.RandomNumberGenerator.NextDouble()
							Z2.R = Temp1 + (Temp2 - Temp1) * Temp3
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.RandomComplexNumber
							m_ProcessStack(PSP) = Z2
							PSP += 1
							Z2.R = m_SharedResources.RandomNumberGenerator.NextDouble()
							Z2.I = m_SharedResources.RandomNumberGenerator.NextDouble()
						Case ComplexExprNode.SpecialFunctionType.RandomComplexNumberInRange
							PSP -= 2
							Z5 = m_ProcessStack(PSP + 1)
							Z6 = Z2
							' Each part is scaled from its own draw. Both parts of min must be
							' strictly below the matching parts of max.
							If Z5.R >= Z6.R Then
								m_RuntimeErrorMessage = "Random.ComplexNumberInRange(min, max), min.R must be less than max.R."
								GoTo RuntimeError
							End If
							If Z5.I >= Z6.I Then
								m_RuntimeErrorMessage = "Random.ComplexNumberInRange(min, max), min.I must be less than max.I."
								GoTo RuntimeError
							End If
							Temp1 = m_SharedResources.RandomNumberGenerator.NextDouble()
							Temp2 = m_SharedResources.RandomNumberGenerator.NextDouble()
							Z2.R = Z5.R + (Z6.R - Z5.R) * Temp1
							Z2.I = Z5.I + (Z6.I - Z5.I) * Temp2
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.RandomBoolean
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If m_SharedResources.RandomNumberGenerator.NextBoolean() Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.RandomInteger
							PSP -= 1
							INat = CInt(Z2.R)
							If INat <= 0 Then
								m_RuntimeErrorMessage = "Random.Integer(n), n must be greater than 0."
								GoTo RuntimeError
							End If
							' A range holding a single value needs no draw.
							If INat = 1 Then
								Z2.R = 0.0
							Else
								Z2.R = m_SharedResources.RandomNumberGenerator.Next(INat)
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.RandomIntegerInRange
							PSP -= 2
							I = CInt(m_ProcessStack(PSP + 1).R)
							J = CInt(Z2.R)
							If I >= J Then
								m_RuntimeErrorMessage = "Random.IntegerInRange(min, max), min must be less than max."
								GoTo RuntimeError
							End If
							' A width of one returns min without drawing.
							If J - I = 1 Then
								Z2.R = I
							Else
								Z2.R = m_SharedResources.RandomNumberGenerator.Next(I, J)
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.RandomPointInUnitDisk
							m_ProcessStack(PSP) = Z2
							PSP += 1
							' The radius is the larger of two uniform draws, whose density grows
							' linearly with r, so points spread uniformly over the disk's area.
							' The angle is uniform on 0 to 2pi.
							Temp1 = m_SharedResources.RandomNumberGenerator.NextDouble()
							Temp2 = m_SharedResources.RandomNumberGenerator.NextDouble()
							If Temp1 < Temp2 Then Temp1 = Temp2
							Temp2 = m_2Pi * m_SharedResources.RandomNumberGenerator.NextDouble()
							Z2.R = Temp1 * System.Math.Cos(Temp2)
							Z2.I = Temp1 * System.Math.Sin(Temp2)
						Case ComplexExprNode.SpecialFunctionType.PolynomialEvaluate, ComplexExprNode.SpecialFunctionType.PolynomialEvaluateDerivative
							' Takes four arguments: the function type, an integer parameter, a
							' complex parameter, and the point in Z2. The derivative flag comes
							' from the node type.
							PSP -= 4
							Z2 = PolynomialFunction.Evaluate(CType(CInt(m_ProcessStack(PSP + 1).R), PolynomialFunction.FunctionType), (AssignExpr.Info.SpecialFunction = ComplexExprNode.SpecialFunctionType.PolynomialEvaluateDerivative), CInt(m_ProcessStack(PSP + 2).R), m_ProcessStack(PSP + 3), Z2)
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.HornerEvaluatePolynomial
							' Horner calls take the point from Z2 and the coefficient array from
							' the symbol stack, replacing Z2 without changing PSP.
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							Z2 = Horner.EvaluatePolynomial(Z2, ArraySym1)
						Case ComplexExprNode.SpecialFunctionType.HornerEvaluatePolynomialDerivative
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							Z2 = Horner.EvaluatePolynomialDerivative(Z2, ArraySym1)
						Case ComplexExprNode.SpecialFunctionType.HornerEvaluatePolynomialQuotient
							ArraySP -= 2
							ArraySym1 = m_SymbolStack(ArraySP)
							ArraySym2 = m_SymbolStack(ArraySP + 1)
							Z2 = Horner.EvaluatePolynomialQuotient(Z2, ArraySym1, ArraySym2)
						Case ComplexExprNode.SpecialFunctionType.HornerEvaluatePolynomialQuotientDerivative
							ArraySP -= 2
							ArraySym1 = m_SymbolStack(ArraySP)
							ArraySym2 = m_SymbolStack(ArraySP + 1)
							Z2 = Horner.EvaluatePolynomialQuotientDerivative(Z2, ArraySym1, ArraySym2)
						Case ComplexExprNode.SpecialFunctionType.SolverApply
							' Takes six arguments: method type, a real parameter, three complex
							' parameters, and the starting point in Z2.
							PSP -= 6

							Z2 = RootFindingMethod.Apply(CType(CInt(m_ProcessStack(PSP + 1).R), RootFindingMethod.MethodType), m_ProcessStack(PSP + 2).R, m_ProcessStack(PSP + 3), m_ProcessStack(PSP + 4), m_ProcessStack(PSP + 5), Z2)
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.SolverApplyToPolynomial
							PSP -= 3
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							' The coefficient array must hold at least two entries, which gives a
							' degree of at least 1.
							INat = ArraySym1.ArrayDim1 - 1
							If INat <= 0 Then
								m_RuntimeErrorMessage = "Solver.ApplyToPolynomial, the degree of the polynomial is required to be > 0."
								GoTo RuntimeError
							End If
							Z2 = RootFindingMethod.ApplyToPolynomial(CType(CInt(m_ProcessStack(PSP + 1).R), RootFindingMethod.MethodType), m_ProcessStack(PSP + 2).R, ArraySym1, Z2)
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.ColorFromValue
							' Unpacks a packed colour into four components in 0 to 1. Red, green
							' and blue go into the three slots above the argument and alpha into
							' Z2, raising the depth by three. An alpha byte of 0 is read as fully
							' opaque.
							PSP -= 1
							RGB.Value = CInt(Z2.R)
							If RGB.Alpha = 0 Then
								Temp1 = 1.0
							Else
								Temp1 = RGB.Alpha / 255.0
							End If
							With m_ProcessStack(PSP + 1)
								.R = RGB.Red / 255.0
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = RGB.Green / 255.0
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = RGB.Blue / 255.0
								.I = 0.0
							End With
							Z2.R = Temp1
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.ColorToValue
							PSP -= 4
							' Packs four components in 0 to 1 into one value. CByte throws an
							' OverflowException when a scaled component rounds beyond 0 to 255, so
							' components must stay in range.
							RGBValue = New ImageRGB(CByte(m_ProcessStack(PSP + 1).R * 255.0), CByte(m_ProcessStack(PSP + 2).R * 255.0), CByte(m_ProcessStack(PSP + 3).R * 255.0), CByte(Z2.R * 255.0))
							Z2.R = RGBValue.Value
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.ColorLuminance
							PSP -= 4
							' Luminance is a weighted sum of red, green and blue. The alpha
							' argument in Z2 is not used, and the three colour slots are removed.
							Z2.R = m_ProcessStack(PSP + 1).R * 0.21267099678516388 + m_ProcessStack(PSP + 2).R * 0.7151600122451782 + m_ProcessStack(PSP + 3).R * 0.0721689984202385
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.ColorRGBToHSL
							' Converts in place: the three colour slots under Z2 become hue
							' divided by 360, saturation and lightness. Alpha in Z2 and PSP are
							' untouched.
							m_ColorHSL.ResetRGB(CSng(m_ProcessStack(PSP - 3).R), CSng(m_ProcessStack(PSP - 2).R), CSng(m_ProcessStack(PSP - 1).R))
							With m_ProcessStack(PSP - 3)
								.R = m_ColorHSL.Hue / 360.0F
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 2)
								.R = m_ColorHSL.Saturation
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 1)
								.R = m_ColorHSL.Lightness
								.I = 0.0
							End With
						Case ComplexExprNode.SpecialFunctionType.ColorHSLToRGB
							' Hue is scaled back by 360 before conversion, and the three slots
							' receive red, green and blue.
							m_ColorHSL.ResetHSL(CSng(m_ProcessStack(PSP - 3).R) * 360.0F, CSng(m_ProcessStack(PSP - 2).R), CSng(m_ProcessStack(PSP - 1).R))
							With m_ProcessStack(PSP - 3)
								.R = m_ColorHSL.Red
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 2)
								.R = m_ColorHSL.Green
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 1)
								.R = m_ColorHSL.Blue
								.I = 0.0
							End With
						Case ComplexExprNode.SpecialFunctionType.ColorRGBToHSV
							m_ColorHSV.ResetRGB(CSng(m_ProcessStack(PSP - 3).R), CSng(m_ProcessStack(PSP - 2).R), CSng(m_ProcessStack(PSP - 1).R))
							With m_ProcessStack(PSP - 3)
								.R = m_ColorHSV.Hue / 360.0F
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 2)
								.R = m_ColorHSV.Saturation
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 1)
								.R = m_ColorHSV.Value
								.I = 0.0
							End With
						Case ComplexExprNode.SpecialFunctionType.ColorHSVToRGB
							m_ColorHSV.ResetHSV(CSng(m_ProcessStack(PSP - 3).R) * 360.0F, CSng(m_ProcessStack(PSP - 2).R), CSng(m_ProcessStack(PSP - 1).R))
							With m_ProcessStack(PSP - 3)
								.R = m_ColorHSV.Red
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 2)
								.R = m_ColorHSV.Green
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 1)
								.R = m_ColorHSV.Blue
								.I = 0.0
							End With
						Case ComplexExprNode.SpecialFunctionType.ColorToGrayscale
							' Replaces each colour channel with the luminance, leaving alpha in
							' Z2.
							Temp1 = m_ProcessStack(PSP - 3).R * 0.21267099678516388 + m_ProcessStack(PSP - 2).R * 0.7151600122451782 + m_ProcessStack(PSP - 1).R * 0.0721689984202385
							With m_ProcessStack(PSP - 3)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 2)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP - 1)
								.R = Temp1
								.I = 0.0
							End With
						Case ComplexExprNode.SpecialFunctionType.ColorAdjustBrightness, ComplexExprNode.SpecialFunctionType.ColorAdjustGamma
							' Takes five arguments: red, green, blue, alpha and the adjustment.
							' Returns four components, with the colours clamped to 0 to 1.
							PSP -= 5
							Temp1 = m_ProcessStack(PSP + 1).R
							Temp2 = m_ProcessStack(PSP + 2).R
							Temp3 = m_ProcessStack(PSP + 3).R
							Temp4 = m_ProcessStack(PSP + 4).R
							Temp5 = Z2.R
							Select Case AssignExpr.Info.SpecialFunction
								Case ComplexExprNode.SpecialFunctionType.ColorAdjustBrightness
									' Brightness adds the amount to each channel. For example, 0.9
									' + 0.2 clamps to 1.
									Temp1 = Temp1 + Temp5
									Temp2 = Temp2 + Temp5
									Temp3 = Temp3 + Temp5
								Case ComplexExprNode.SpecialFunctionType.ColorAdjustGamma
									' Gamma raises each channel to 1/gamma, treating a
									' non-positive gamma as 1. For example, 0.25 with gamma 2
									' gives 0.5.
									If Temp5 <= 0.0 Then Temp5 = 1.0
									Temp5 = 1.0 / Temp5
									Temp1 = Temp1 ^ Temp5
									Temp2 = Temp2 ^ Temp5
									Temp3 = Temp3 ^ Temp5
							End Select

							If Temp1 < 0.0 Then Temp1 = 0.0
							If Temp2 < 0.0 Then Temp2 = 0.0
							If Temp3 < 0.0 Then Temp3 = 0.0
							If Temp1 > 1.0 Then Temp1 = 1.0
							If Temp2 > 1.0 Then Temp2 = 1.0
							If Temp3 > 1.0 Then Temp3 = 1.0

							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.ColorAdjustContrast
							' Takes six arguments: a colour, a contrast factor, and a pivot in Z2.
							' Each channel moves away from the pivot by the factor: (c -
							' pivot)·factor + pivot. For example, 0.8 with pivot 0.5 and factor 2
							' gives 1.1, clamped to 1.
							PSP -= 6
							Temp1 = m_ProcessStack(PSP + 1).R
							Temp2 = m_ProcessStack(PSP + 2).R
							Temp3 = m_ProcessStack(PSP + 3).R
							Temp4 = m_ProcessStack(PSP + 4).R
							Temp5 = m_ProcessStack(PSP + 5).R
							Temp6 = Z2.R

							Temp1 = (Temp1 - Temp6) * Temp5 + Temp6
							Temp2 = (Temp2 - Temp6) * Temp5 + Temp6
							Temp3 = (Temp3 - Temp6) * Temp5 + Temp6

							If Temp1 < 0.0 Then Temp1 = 0.0
							If Temp2 < 0.0 Then Temp2 = 0.0
							If Temp3 < 0.0 Then Temp3 = 0.0
							If Temp1 > 1.0 Then Temp1 = 1.0
							If Temp2 > 1.0 Then Temp2 = 1.0
							If Temp3 > 1.0 Then Temp3 = 1.0

							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.ColorAlphaBlend
							' Takes one numeric argument, the number of colours to blend from the
							' array. The four results come back through Temp1 to Temp4 and are
							' pushed as a colour.
							PSP -= 1
							INat = CInt(Z2.R)
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)

							If INat <= 0 Then
								m_RuntimeErrorMessage = "Color.AlphaBlend, 2nd argument must be greater than 0."
								GoTo RuntimeError
							End If

							If INat > ArraySym1.ArrayDim1 Then
								m_RuntimeErrorMessage = "Color.AlphaBlend, 2nd argument must be less than or equal to size of the color array."
								GoTo RuntimeError
							End If

							BlendProcessor.AlphaBlend(ArraySym1.ArrayData, INat, Temp1, Temp2, Temp3, Temp4)

							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.ColorLinearBlend
							' Takes nine arguments: two colours and the blend factor in Z2. Each
							' component is interpolated linearly, so 0 gives the first colour and
							' 1 the second.
							PSP -= 9
							Temp1 = m_ProcessStack(PSP + 1).R
							Temp2 = m_ProcessStack(PSP + 2).R
							Temp3 = m_ProcessStack(PSP + 3).R
							Temp4 = m_ProcessStack(PSP + 4).R

							Temp5 = m_ProcessStack(PSP + 5).R
							Temp6 = m_ProcessStack(PSP + 6).R
							Temp7 = m_ProcessStack(PSP + 7).R
							Temp8 = m_ProcessStack(PSP + 8).R

							With m_ProcessStack(PSP + 1)
								.R = Temp1 + (Temp5 - Temp1) * Z2.R
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2 + (Temp6 - Temp2) * Z2.R
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3 + (Temp7 - Temp3) * Z2.R
								.I = 0.0
							End With
							Z2.R = Temp4 + (Temp8 - Temp4) * Z2.R
							Z2.I = 0.0

							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.ColorPowerBlend
							' Takes eleven arguments: two colours, a strength clamped to 0 to 1,
							' an exponent floored at 0, and a factor in Z2 clamped to 0 to 1.
							PSP -= 11
							Temp1 = m_ProcessStack(PSP + 1).R
							Temp2 = m_ProcessStack(PSP + 2).R
							Temp3 = m_ProcessStack(PSP + 3).R
							Temp4 = m_ProcessStack(PSP + 4).R

							Temp5 = m_ProcessStack(PSP + 5).R
							Temp6 = m_ProcessStack(PSP + 6).R
							Temp7 = m_ProcessStack(PSP + 7).R
							Temp8 = m_ProcessStack(PSP + 8).R

							Temp9 = m_ProcessStack(PSP + 9).R
							Temp10 = m_ProcessStack(PSP + 10).R

							If Temp9 < 0.0 Then Temp9 = 0.0
							If Temp9 > 1.0 Then Temp9 = 1.0
							If Temp10 < 0.0 Then Temp10 = 0.0
							If Z2.R < 0.0 Then Z2.R = 0.0
							If Z2.R > 1.0 Then Z2.R = 1.0

							' weight = factor·(1 - (1 - strength)^exponent). For example, strength
							' 0.5, exponent 2 and factor 1 give 0.75.
							Temp9 = Z2.R * (1.0 - (1.0 - Temp9) ^ Temp10)

							With m_ProcessStack(PSP + 1)
								.R = Temp1 + (Temp5 - Temp1) * Temp9
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2 + (Temp6 - Temp2) * Temp9
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3 + (Temp7 - Temp3) * Temp9
								.I = 0.0
							End With
							Z2.R = Temp4 + (Temp8 - Temp4) * Temp9
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.ColorBlend
							' Takes ten arguments: blend type, the first colour's red, green, blue
							' and alpha, the second colour's components, and the last argument in
							' Z2. BlendProcessor returns the three colour channels, and the
							' result's alpha is taken from the fifth argument.
							PSP -= 10
							BlendProcessor.Apply(CType(CInt(m_ProcessStack(PSP + 1).R), BlendProcessor.BlendType), m_ProcessStack(PSP + 2).R, m_ProcessStack(PSP + 3).R, m_ProcessStack(PSP + 4).R, m_ProcessStack(PSP + 6).R, m_ProcessStack(PSP + 7).R, m_ProcessStack(PSP + 8).R, Z2.R, Temp1, Temp2, Temp3)

							Temp4 = m_ProcessStack(PSP + 5).R
							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.GradientCount
							' Returns zero when no gradient array is attached.
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If GradientArray IsNot Nothing Then
								Z2.R = GradientArray.GradientCount
								Z2.I = 0.0
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
						Case ComplexExprNode.SpecialFunctionType.GradientColor
							' Takes two arguments: a gradient index, floored to an integer, and a
							' position in Z2. Returns four colour components.
							PSP -= 2
							LookupGradientColor(CInt(System.Math.Floor(m_ProcessStack(PSP + 1).R)), Z2.R, Temp1, Temp2, Temp3, Temp4)
							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.GradientOpacity
							PSP -= 2
							LookupGradientOpacity(CInt(System.Math.Floor(m_ProcessStack(PSP + 1).R)), Z2.R, Temp1)
							Z2.R = Temp1
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.TextureCount
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If TextureArray IsNot Nothing Then
								Z2.R = TextureArray.TextureCount
								Z2.I = 0.0
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
						Case ComplexExprNode.SpecialFunctionType.TextureColor
							PSP -= 2
							' The whole complex Z2 is passed as the texture coordinate, with the
							' floored index from the slot above.
							LookupTextureColor(CInt(System.Math.Floor(m_ProcessStack(PSP + 1).R)), Z2, Temp1, Temp2, Temp3, Temp4)
							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.TextureSize
							PSP -= 1
							' The floored index and Z2 are handed to LookupTextureSize, and Z2 is
							' taken as the result.
							LookupTextureSize(CInt(System.Math.Floor(Z2.R)), Z2)
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.CurveTrapApply
							' Applies the curve trap to the point in Z2 and returns four
							' components. Without a trap all four are zero.
							PSP -= 1
							If CurveTrap IsNot Nothing Then
								CurveTrap.Apply(Z2, Temp1, Temp2, Temp3, Temp4)
							Else
								Temp1 = 0.0
								Temp2 = 0.0
								Temp3 = 0.0
								Temp4 = 0.0
							End If
							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.CurveTrapCircleExists
							PSP -= 2
							' Existence tests return 1 or 0, and give 0 when there is no curve
							' trap.
							If CurveTrap IsNot Nothing AndAlso CurveTrap.CircleExists(m_ProcessStack(PSP + 1), Z2.R) Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.CurveTrapSegmentExists
							PSP -= 2
							If CurveTrap IsNot Nothing AndAlso CurveTrap.SegmentExists(m_ProcessStack(PSP + 1), Z2) Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingApply
							' Takes two arguments, a point and a flag. Z1 is handed to Apply and
							' then taken as the result. A false return raises the tiling's error
							' message.
							PSP -= 2
							If HyperbolicTiling IsNot Nothing Then
								Z1 = m_ProcessStack(PSP + 1)
								If Not HyperbolicTiling.Apply(Z1, Z2.R <> 0.0) Then
									m_RuntimeErrorMessage = HyperbolicTiling.ErrorMessage
									GoTo RuntimeError
								End If
								Z2 = Z1
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingIsOdd
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If HyperbolicTiling IsNot Nothing Then
								Z2.R = HyperbolicTiling.IsOdd
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingIndex
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If HyperbolicTiling IsNot Nothing Then
								Z2.R = HyperbolicTiling.Index
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingIsInCentralPolygon
							PSP -= 1
							If HyperbolicTiling IsNot Nothing Then
								If HyperbolicTiling.IsInCentralPolygon(Z2) Then
									Z2.R = 1.0
								Else
									Z2.R = 0.0
								End If
								Z2.I = 0.0
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingSymmetryCount
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If HyperbolicTiling IsNot Nothing Then
								Z2.R = HyperbolicTiling.SymmetryCount()
								' A symmetry count of zero is treated as a failure and raises the
								' tiling's error message.
								If Z2.R = 0.0 Then
									m_RuntimeErrorMessage = HyperbolicTiling.ErrorMessage
									GoTo RuntimeError
								End If
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.HyperbolicTilingPopulateSymmetryArray
							PSP -= 2
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							' A zero result counts as a failure only when the tiling has also set
							' an error message.
							Z2.R = HyperbolicTiling.PopulateSymmetryArray(m_ProcessStack(PSP + 1), Z2.R <> 0.0, ArraySym1.ArrayData)
							If Z2.R = 0.0 AndAlso HyperbolicTiling.ErrorMessage.Length <> 0 Then
								m_RuntimeErrorMessage = HyperbolicTiling.ErrorMessage
								GoTo RuntimeError
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.TransformationCount
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If TransformationArray IsNot Nothing Then
								Z2.R = TransformationArray.TransformationCount
								Z2.I = 0.0
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
						Case ComplexExprNode.SpecialFunctionType.TransformationApply
							PSP -= 2
							' Transformations run only when an array is attached and reports
							' IsRequired. A failed transform sets the result to ComplexNaN;
							' otherwise Z2 passes through unchanged.
							If TransformationArray IsNot Nothing AndAlso TransformationArray.IsRequired Then
								If Not TransformationArray.Apply(CInt(System.Math.Floor(m_ProcessStack(PSP + 1).R)), Z2) Then
									Z2 = ComplexConstants.ComplexNaN
								End If
							End If
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.TransformationApplyAll
							If TransformationArray IsNot Nothing AndAlso TransformationArray.IsRequired Then
								If Not TransformationArray.ApplyAll(Z2) Then
									Z2 = ComplexConstants.ComplexNaN
								End If
							End If
						Case ComplexExprNode.SpecialFunctionType.OrbitCount
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If Fractal IsNot Nothing Then
								' A non-positive orbit count is reported as zero.
								If Fractal.OrbitCount <= 0 Then
									Z2 = ComplexConstants.ComplexZero
								Else
									Z2.R = Fractal.OrbitCount
									Z2.I = 0.0
								End If
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
						Case ComplexExprNode.SpecialFunctionType.OrbitPoint
							If Fractal IsNot Nothing Then
								Z2 = Fractal.OrbitPoint(CInt(Z2.R))
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
						Case ComplexExprNode.SpecialFunctionType.OrbitZ0
							m_ProcessStack(PSP) = Z2
							PSP += 1
							' Z0 and C are read only for Classic fractals. Other fractal types
							' give zero.
							If Fractal IsNot Nothing AndAlso Fractal.Type = Fractal.FractalType.Classic Then
								Z2 = Fractal.Orbit(0).Point
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
						Case ComplexExprNode.SpecialFunctionType.OrbitC
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If Fractal IsNot Nothing AndAlso Fractal.Type = Fractal.FractalType.Classic Then
								Z2 = Fractal.OperandC.Data
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
						Case ComplexExprNode.SpecialFunctionType.TrapCount
							m_ProcessStack(PSP) = Z2
							PSP += 1
							If Fractal IsNot Nothing Then
								Z2.R = Fractal.TrappedCount
								Z2.I = 0.0
							Else
								Z2 = ComplexConstants.ComplexZero
							End If
						Case ComplexExprNode.SpecialFunctionType.TrapValue, ComplexExprNode.SpecialFunctionType.TrapAngle, ComplexExprNode.SpecialFunctionType.TrapIndex, ComplexExprNode.SpecialFunctionType.TrapDelta, ComplexExprNode.SpecialFunctionType.TrapId
							' The trap index is checked against TrappedCount before any lookup.
							' Non-Classic fractals return zero without the check.
							INat = CInt(Z2.R)
							Z2 = ComplexConstants.ComplexZero
							If Fractal IsNot Nothing AndAlso Fractal.Type = Fractal.FractalType.Classic Then
								If INat < 0 OrElse INat >= Fractal.TrappedCount Then
									m_RuntimeErrorMessage = "Trap function argument range error."
									GoTo RuntimeError
								End If
								Select Case AssignExpr.Info.SpecialFunction
									Case ComplexExprNode.SpecialFunctionType.TrapValue
										Z2.R = Fractal.Trapped(INat).TrapValue
										Z2.I = 0.0
									Case ComplexExprNode.SpecialFunctionType.TrapAngle
										Z2.R = Fractal.Trapped(INat).TrapAngle * 9.587672516830327E-05
										Z2.I = 0.0
									Case ComplexExprNode.SpecialFunctionType.TrapIndex
										Z2.R = Fractal.Trapped(INat).TrapIndex
										Z2.I = 0.0
									Case ComplexExprNode.SpecialFunctionType.TrapDelta
										Z2.R = Fractal.Trapped(INat).TrapDelta
										Z2.I = 0.0
									Case ComplexExprNode.SpecialFunctionType.TrapId
										Z2.R = Fractal.Trapped(INat).TrapId
										Z2.I = 0.0
								End Select
							End If
						Case ComplexExprNode.SpecialFunctionType.ControllerCount
							m_ProcessStack(PSP) = Z2
							PSP += 1
							' The count comes from whichever controller array matches
							' ControllerType.
							Select Case ControllerType
								Case ComplexExpr.ControllerTypes.None
									Z2.R = 0.0
								Case ComplexExpr.ControllerTypes.Classic
									Z2.R = ClassicControllerArray.ControllerCount
								Case ComplexExpr.ControllerTypes.OrbitTrap
									Z2.R = OrbitTrapControllerArray.ControllerCount
								Case ComplexExpr.ControllerTypes.Orbital
									Z2.R = OrbitalControllerArray.ControllerCount
							End Select
							Z2.I = 0.0
						Case ComplexExprNode.SpecialFunctionType.ControllerColor
							' Takes one argument, the controller index, floored to an integer.
							' Returns four colour components.
							PSP -= 1
							ControllerColor(CInt(System.Math.Floor(Z2.R)), Temp1, Temp2, Temp3, Temp4)
							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.ControllerColorByOpacity
							' Takes no arguments: the current top is stored and four components
							' are pushed above it.
							m_ProcessStack(PSP) = Z2
							ControllerColorByOpacity(Temp1, Temp2, Temp3, Temp4)
							With m_ProcessStack(PSP + 1)
								.R = Temp1
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 2)
								.R = Temp2
								.I = 0.0
							End With
							With m_ProcessStack(PSP + 3)
								.R = Temp3
								.I = 0.0
							End With
							Z2.R = Temp4
							Z2.I = 0.0
							PSP += 4
						Case ComplexExprNode.SpecialFunctionType.PerlinNoiseSum2D, ComplexExprNode.SpecialFunctionType.PerlinNoiseSumAbs2D
							' Takes six arguments: starting amplitude and frequency, their
							' per-octave factors, the octave count, and the sample point in Z2,
							' with x = R and y = I. The settings are written into the shared
							' m_PerlinNoise before sampling.
							PSP -= 6
							m_PerlinNoise.Amplitude0 = m_ProcessStack(PSP + 1).R
							m_PerlinNoise.Frequency0 = m_ProcessStack(PSP + 2).R
							m_PerlinNoise.AmplitudeFactor = m_ProcessStack(PSP + 3).R
							m_PerlinNoise.FrequencyFactor = m_ProcessStack(PSP + 4).R
							m_PerlinNoise.Octaves = CInt(m_ProcessStack(PSP + 5).R)
							If AssignExpr.Info.SpecialFunction = ComplexExprNode.SpecialFunctionType.PerlinNoiseSumAbs2D Then
								Z2.R = m_PerlinNoise.SumAbs2D(Z2.R, Z2.I)
							Else
								Z2.R = m_PerlinNoise.Sum2D(Z2.R, Z2.I)
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.PerlinNoiseSum3D, ComplexExprNode.SpecialFunctionType.PerlinNoiseSumAbs3D
							' Takes seven arguments: the same five settings, then a complex x,y
							' point, and z in Z2.R.
							PSP -= 7
							m_PerlinNoise.Amplitude0 = m_ProcessStack(PSP + 1).R
							m_PerlinNoise.Frequency0 = m_ProcessStack(PSP + 2).R
							m_PerlinNoise.AmplitudeFactor = m_ProcessStack(PSP + 3).R
							m_PerlinNoise.FrequencyFactor = m_ProcessStack(PSP + 4).R
							m_PerlinNoise.Octaves = CInt(m_ProcessStack(PSP + 5).R)
							Z1 = m_ProcessStack(PSP + 6)
							If AssignExpr.Info.SpecialFunction = ComplexExprNode.SpecialFunctionType.PerlinNoiseSumAbs3D Then
								Z2.R = m_PerlinNoise.SumAbs3D(Z1.R, Z1.I, Z2.R)
							Else
								Z2.R = m_PerlinNoise.Sum3D(Z1.R, Z1.I, Z2.R)
							End If
							Z2.I = 0.0
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.CircleReflectPoint
							' Takes four arguments: a mode flag, a centre Z1, a real parameter,
							' and the point. A nonzero flag reflects across the line through Z1 at
							' that angle. Zero inverts in the circle about Z1 with that radius.
							PSP -= 4
							K = CInt(m_ProcessStack(PSP + 1).R)
							Z1 = m_ProcessStack(PSP + 2)
							Temp1 = m_ProcessStack(PSP + 3).R
							' An infinite point stays infinite under line reflection and maps to
							' the centre under circle inversion.
							If Double.IsInfinity(Z2.R) OrElse Double.IsInfinity(Z2.I) Then
								If K <> 0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z2 = Z1
								End If
							ElseIf K <> 0 Then
								' Computes Z1 + e^(2it)·conj(Z2 - Z1), where Z4 holds the
								' conjugated offset.
								Z3.R = System.Math.Cos(2.0 * Temp1)
								Z3.I = System.Math.Sin(2.0 * Temp1)
								Z4.R = Z2.R - Z1.R
								Z4.I = Z1.I - Z2.I
								Z2.R = Z1.R + (Z3.R * Z4.R - Z3.I * Z4.I)
								Z2.I = Z1.I + (Z3.R * Z4.I + Z3.I * Z4.R)
							Else
								' Computes Z1 + r^2 / conj(Z2 - Z1). For example, centre 0, radius
								' 1 and point 2 give 0.5. Points within m_Eps of the centre go to
								' ComplexInfinity.
								Z3.R = Z2.R - Z1.R
								Z3.I = Z1.I - Z2.I
								If System.Math.Abs(Z3.R) < m_Eps AndAlso System.Math.Abs(Z3.I) < m_Eps Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z3 = ComplexNumber.Recip(Z3)
									Temp1 = Temp1 * Temp1
									Z2.R = Z1.R + Z3.R * Temp1
									Z2.I = Z1.I + Z3.I * Temp1
								End If
							End If
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.MobiusTransformPoint
							' Takes five arguments: the coefficients A, B, C and D, then the point
							' in Z2.
							PSP -= 5
							MobiusT.A = m_ProcessStack(PSP + 1)
							MobiusT.B = m_ProcessStack(PSP + 2)
							MobiusT.C = m_ProcessStack(PSP + 3)
							MobiusT.D = m_ProcessStack(PSP + 4)
							Z2 = MobiusT.ForwardTransform(Z2)
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.MobiusInverseTransformPoint
							PSP -= 5
							MobiusInvT.A = m_ProcessStack(PSP + 1)
							MobiusInvT.B = m_ProcessStack(PSP + 2)
							MobiusInvT.C = m_ProcessStack(PSP + 3)
							MobiusInvT.D = m_ProcessStack(PSP + 4)
							Z2 = MobiusInvT.InverseTransform(Z2)
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.AffineTransformPoint
							' Takes seven arguments, a, b, c, d, e, f and the point: x' = a·x +
							' b·y + e and y' = c·x + d·y + f.
							PSP -= 7
							Temp1 = m_ProcessStack(PSP + 1).R
							Temp2 = m_ProcessStack(PSP + 2).R
							Temp3 = m_ProcessStack(PSP + 3).R
							Temp4 = m_ProcessStack(PSP + 4).R
							Temp5 = m_ProcessStack(PSP + 5).R
							Temp6 = m_ProcessStack(PSP + 6).R
							Z1 = Z2
							Z2.R = Temp1 * Z1.R + Temp2 * Z1.I + Temp5
							Z2.I = Temp3 * Z1.R + Temp4 * Z1.I + Temp6
							PSP += 1
						Case ComplexExprNode.SpecialFunctionType.AffineInverseTransformPoint
							PSP -= 7
							Temp1 = m_ProcessStack(PSP + 1).R
							Temp2 = m_ProcessStack(PSP + 2).R
							Temp3 = m_ProcessStack(PSP + 3).R
							Temp4 = m_ProcessStack(PSP + 4).R
							Temp5 = m_ProcessStack(PSP + 5).R
							Temp6 = m_ProcessStack(PSP + 6).R
							' The inverse divides by the determinant a·d - b·c, and a singular
							' matrix gives ComplexInfinity. For example, a = d = 2 with b, c, e
							' and f at 0 maps 4+2i back to 2+i.
							Temp7 = Temp1 * Temp4 - Temp2 * Temp3
							If Temp7 = 0.0 Then
								Z2 = ComplexConstants.ComplexInfinity
							Else
								Z1 = Z2
								Z2.R = (Temp4 * Z1.R - Temp2 * Z1.I + (Temp2 * Temp6 - Temp5 * Temp4)) / Temp7
								Z2.I = (-Temp3 * Z1.R + Temp1 * Z1.I - (Temp1 * Temp6 - Temp5 * Temp3)) / Temp7
							End If
							PSP += 1

						Case ComplexExprNode.SpecialFunctionType.ObjectSize, ComplexExprNode.SpecialFunctionType.IIf, ComplexExprNode.SpecialFunctionType.CreateObject
							'Optimized out

					End Select

				' Special methods consume all their arguments and produce no value. PSP drops by
				' the argument count, and Z2 is restored from the slot below unless the stack is
				' then empty.
				Case ComplexExprNode.NodeType.SpecialMethod
					Select Case AssignExpr.Info.SpecialMethod
						Case ComplexExprNode.SpecialMethodType.FSKOverrideValue
							PSP -= 1
							' OverrideValueProcessor reports failures through
							' m_RuntimeErrorMessage, which is then wrapped with the name and the
							' value.
							If Not OverrideValueProcessor.Invoke(AssignExpr.MessageString, Z2, m_RuntimeErrorMessage) Then
								m_RuntimeErrorMessage = "FSK.OverrideValue(""" & AssignExpr.MessageString & """, " & Z2.ToString() & ") failed, " & m_RuntimeErrorMessage & "."
								GoTo RuntimeError
							End If
							If PSP <> 0 Then
								Z2 = m_ProcessStack(PSP)
							End If
						Case ComplexExprNode.SpecialMethodType.DebugAlert, ComplexExprNode.SpecialMethodType.DebugPrint, ComplexExprNode.SpecialMethodType.DebugError, ComplexExprNode.SpecialMethodType.DebugPrintString
							' Z2 holds the count of values pushed beneath it, and FormatMessage
							' reads them from slot PSP onward. The final decrement removes the
							' count itself and restores the earlier top.
							INat = CInt(Z2.R)
							PSP -= INat
							Select Case AssignExpr.Info.SpecialMethod
								Case ComplexExprNode.SpecialMethodType.DebugError
									m_RuntimeErrorMessage = FormatMessage(AssignExpr.MessageString, PSP, INat)
									GoTo RuntimeError
								Case ComplexExprNode.SpecialMethodType.DebugAlert
									DebugOutput.Alert(FormatMessage(AssignExpr.MessageString, PSP, INat))
								Case ComplexExprNode.SpecialMethodType.DebugPrint
									DebugOutput.Show(FormatMessage(AssignExpr.MessageString, PSP, INat), False)
								Case ComplexExprNode.SpecialMethodType.DebugPrintString
									DebugOutput.Show(FormatMessage(AssignExpr.MessageString, PSP, INat), True)
							End Select
							PSP -= 1
							If PSP <> 0 Then
								Z2 = m_ProcessStack(PSP)
							End If
						Case ComplexExprNode.SpecialMethodType.DebugPrintProxy
							DebugOutput.Show(AssignExpr.MessageString, True)
						Case ComplexExprNode.SpecialMethodType.DebugPrintEnum
							INat = CInt(Z2.R)
							PSP -= 1
							' Searches the symbol table for a literal, non-array scalar symbol
							' whose name begins with the message string and whose value equals the
							' argument, and prints its name.
							For I = 0 To m_SymbolTable.Count - 1
								ArraySym1 = m_SymbolTable.Symbols(I)
								If String.Compare(AssignExpr.MessageString, 0, ArraySym1.Name, 0, AssignExpr.MessageString.Length) = 0 AndAlso ArraySym1.IsLiteral AndAlso Not ArraySym1.IsArray AndAlso ArraySym1.Type = -1 AndAlso ArraySym1.Data.R = INat Then
									DebugOutput.Show(ArraySym1.Name, True)
									Exit For
								End If
							Next
							If I = m_SymbolTable.Count Then
								m_RuntimeErrorMessage = "Debug.PrintEnum, an enum of type '" & AssignExpr.MessageString & "' with value '" & INat.ToString() & "' does not exist."
								GoTo RuntimeError
							End If
							If PSP <> 0 Then
								Z2 = m_ProcessStack(PSP)
							End If
						Case ComplexExprNode.SpecialMethodType.DebugPrintColor
							PrintColor(AssignExpr.Symbol)
						Case ComplexExprNode.SpecialMethodType.DebugPrintSymbols
							INat = CInt(Z2.R)
							' A count of zero prints the node's own symbol table, or the global
							' and current tables when the node has none. Otherwise that many
							' symbols are popped and printed.
							If INat = 0 Then
								If AssignExpr.SymbolTable Is Nothing Then
									PrintSymbols(m_GlobalSymbolTable)
									PrintSymbols(m_SymbolTable)
								Else
									PrintSymbols(AssignExpr.SymbolTable)
								End If
							Else
								ArraySP -= INat
								For I = 0 To INat - 1
									PrintSymbol(m_SymbolStack(ArraySP + I))
								Next
							End If
							PSP -= 1
							If PSP <> 0 Then
								Z2 = m_ProcessStack(PSP)
							End If
						Case ComplexExprNode.SpecialMethodType.DebugPrintArray
							PrintArray(AssignExpr.Symbol)
						Case ComplexExprNode.SpecialMethodType.ArrayAppend
							' Appends ICount raw values from the stack. The first dimension grows
							' by ICount \ Size whole elements, so 6 values added to a size-3 array
							' add 2.
							ArraySym1 = AssignExpr.Symbol
							ICount = CInt(Z2.R)
							PSP -= (ICount + 1)
							' Starts a new array when there is none. Otherwise the array grows
							' with ReDim Preserve, so existing data is kept.
							If ArraySym1.ArrayData Is Nothing Then
								INat = 0
							Else
								INat = ArraySym1.ArrayData.Length
							End If
							If INat = 0 Then
								ArraySym1.ArrayData = New ComplexNumber(ICount - 1) {}
							Else
								ReDim Preserve ArraySym1.ArrayData(INat + ICount - 1)
							End If
							For I = 0 To ICount - 1
								ArraySym1.ArrayData(INat + I) = m_ProcessStack(PSP + 1 + I)
							Next
							INat = ICount \ ArraySym1.Size
							ArraySym1.ArrayDim1 += INat
							If PSP <> 0 Then
								Z2 = m_ProcessStack(PSP)
							End If
						Case ComplexExprNode.SpecialMethodType.ArrayAppendArray
							' Appends every element of the second array to the first. For object
							' arrays the value count is scaled by Size.
							ArraySP -= 2
							ArraySym1 = m_SymbolStack(ArraySP)
							ArraySym2 = m_SymbolStack(ArraySP + 1)

							If ArraySym2.ArrayData IsNot Nothing Then
								If ArraySym1.ArrayData Is Nothing Then
									INat = 0
								Else
									INat = ArraySym1.ArrayData.Length
								End If
								ArraySym1.ArrayDim1 += ArraySym2.ArrayDim1
								ICount = ArraySym2.ArrayDim1
								If ArraySym1.Type <> -1 Then
									ICount *= ArraySym1.Size
								End If
								If INat = 0 Then
									ArraySym1.ArrayData = New ComplexNumber(ICount - 1) {}
								Else
									ReDim Preserve ArraySym1.ArrayData(INat + ICount - 1)
								End If
								ArrayCopy(ArraySym2.ArrayData, ArraySym1.ArrayData, INat, ICount)
							End If
						Case ComplexExprNode.SpecialMethodType.ArrayAppendValue
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							' Appends K copies of one value of Size components. The stack holds
							' the components beneath the count K.
							ICount = ArraySym1.Size
							K = CInt(Z2.R)
							PSP -= (ICount + 1)
							If ArraySym1.ArrayData Is Nothing Then
								INat = 0
							Else
								INat = ArraySym1.ArrayData.Length
							End If
							If INat = 0 Then
								ArraySym1.ArrayData = New ComplexNumber(ICount * K - 1) {}
							Else
								ReDim Preserve ArraySym1.ArrayData(INat + ICount * K - 1)
							End If
							' Each copy is written after the previous one, advancing INat by Size.
							For J = 0 To K - 1
								For I = 0 To ICount - 1
									ArraySym1.ArrayData(INat + I) = m_ProcessStack(PSP + 1 + I)
								Next
								INat += ICount
							Next
							ArraySym1.ArrayDim1 += K
							If PSP <> 0 Then
								Z2 = m_ProcessStack(PSP)
							End If
						Case ComplexExprNode.SpecialMethodType.ArrayCopy
							' Takes three arguments: source start, destination start and element
							' count. Each is scaled by the source or destination Size to give flat
							' indices.
							PSP -= 3
							I = CInt(m_ProcessStack(PSP + 1).R)
							J = CInt(m_ProcessStack(PSP + 2).R)
							INat = CInt(Z2.R)
							ArraySP -= 2
							ArraySym1 = m_SymbolStack(ArraySP)
							ArraySym2 = m_SymbolStack(ArraySP + 1)
							I *= ArraySym1.Size
							J *= ArraySym2.Size
							INat *= ArraySym1.Size
							If INat > 0 Then
								If ArraySym1.ArrayData Is Nothing Then
									m_RuntimeErrorMessage = String.Format("Array.Copy, source array '{0}' is not dimensioned.", ArraySym1.Name)
									GoTo RuntimeError
								End If
								If ArraySym2.ArrayData Is Nothing Then
									m_RuntimeErrorMessage = String.Format("Array.Copy, destination array '{0}' is not dimensioned.", ArraySym2.Name)
									GoTo RuntimeError
								End If

								' Bounds are checked against the flat lengths before anything is
								' copied.
								If I + INat > ArraySym1.ArrayData.Length Then
									m_RuntimeErrorMessage = String.Format("Array.Copy, source array '{0}' is too small for requested copy.", ArraySym1.Name)
									GoTo RuntimeError
								End If
								If J + INat > ArraySym2.ArrayData.Length Then
									m_RuntimeErrorMessage = String.Format("Array.Copy, destination array '{0}' is too small for requested copy.", ArraySym2.Name)
									GoTo RuntimeError
								End If

								ArrayCopy(ArraySym1.ArrayData, I, ArraySym2.ArrayData, J, INat)
							End If
							If PSP <> 0 Then
								Z2 = m_ProcessStack(PSP)
							End If
						Case ComplexExprNode.SpecialMethodType.ArrayClear
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							If ArraySym1.ArrayData IsNot Nothing Then
								' Clearing resets every value to its default but keeps the size.
								System.Array.Clear(ArraySym1.ArrayData, 0, ArraySym1.ArrayData.Length)
							End If
						Case ComplexExprNode.SpecialMethodType.ArrayReverse
							ArraySP -= 1
							With m_SymbolStack(ArraySP)
								If .ArrayData IsNot Nothing Then
									' Scalar arrays swap single values. Object arrays swap whole
									' blocks of Size values, so each object's fields stay
									' together.
									If .Type = -1 Then
										ICount = .ArrayDim1
										For I = 0 To ICount \ 2 - 1
											K = ICount - I - 1
											Z5 = .ArrayData(I)
											.ArrayData(I) = .ArrayData(K)
											.ArrayData(K) = Z5
										Next
									Else
										ICount = .ArrayDim1
										For I = 0 To ICount \ 2 - 1
											K = ICount - I - 1
											INat = I * .Size
											I2 = K * .Size
											For J = 0 To .Size - 1
												Z5 = .ArrayData(INat + J)
												.ArrayData(INat + J) = .ArrayData(I2 + J)
												.ArrayData(I2 + J) = Z5
											Next
										Next
									End If
								End If
							End With
						Case ComplexExprNode.SpecialMethodType.ArrayFill
							' Every flat slot gets the fill value, including every field of object
							' arrays.
							PSP -= 1
							ArraySP -= 1
							With m_SymbolStack(ArraySP)
								If .ArrayData IsNot Nothing Then
									ICount = .ArrayData.Length
									For I = 0 To ICount - 1
										.ArrayData(I) = Z2
									Next
								End If
							End With
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.ArrayReDim
							' Resizes with ReDim Preserve, keeping the leading values. The flat
							' length is the new count times Size for object arrays.
							PSP -= 1
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							K = CInt(Z2.R)
							ArraySym1.ArrayDim1 = K
							ICount = K
							If ArraySym1.Type <> -1 Then ICount *= ArraySym1.Size
							If ArraySym1.ArrayData Is Nothing Then
								ArraySym1.ArrayData = New ComplexNumber(ICount - 1) {}
							Else
								ReDim Preserve ArraySym1.ArrayData(ICount - 1)
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.GeometryGeneratePointsOnEpicycloid
							' Takes six arguments: point count, cusps, revolutions, delta, radius
							' and shift. Each is checked before the array is filled.
							PSP -= 6
							ArraySP -= 1
							INat = CInt(m_ProcessStack(PSP + 1).R)
							I = CInt(m_ProcessStack(PSP + 2).R)
							J = CInt(m_ProcessStack(PSP + 3).R)
							Temp1 = m_ProcessStack(PSP + 4).R
							Temp2 = m_ProcessStack(PSP + 5).R
							Temp3 = Z2.R
							With m_SymbolStack(ArraySP)
								If INat <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnEpicycloid, count must be a positive integer."
									GoTo RuntimeError
								End If
								If .ArrayData Is Nothing OrElse .ArrayData.Length < INat Then
									m_RuntimeErrorMessage = String.Format("Geometry.GeneratePointsOnEpicycloid, array '{0}' is not large enough to hold the requested points.", .Name)
									GoTo RuntimeError
								End If

								If I <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnEpicycloid, cusps must be a positive integer."
									GoTo RuntimeError
								End If

								If J <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnEpicycloid, revolutions must be a positive integer."
									GoTo RuntimeError
								End If

								If Temp1 <= 0.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnEpicycloid, delta must be a positive number."
									GoTo RuntimeError
								End If
								If Temp2 <= 0.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnEpicycloid, radius must be a positive number."
									GoTo RuntimeError
								End If
								If Temp3 < 0.0 OrElse Temp3 > 1.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnEpicycloid, shift must be between 0 and 1."
									GoTo RuntimeError
								End If

								GeneratePointsOnEpicycloid(.ArrayData, INat, I, J, Temp1, Temp2, Temp3)
							End With
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.GeometryGeneratePointsOnHypocycloid
							' Same arguments and checks as the epicycloid case.
							PSP -= 6
							ArraySP -= 1
							INat = CInt(m_ProcessStack(PSP + 1).R)
							I = CInt(m_ProcessStack(PSP + 2).R)
							J = CInt(m_ProcessStack(PSP + 3).R)
							Temp1 = m_ProcessStack(PSP + 4).R
							Temp2 = m_ProcessStack(PSP + 5).R
							Temp3 = Z2.R
							With m_SymbolStack(ArraySP)
								If INat <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnHypocycloid, count must be a positive integer."
									GoTo RuntimeError
								End If
								If .ArrayData Is Nothing OrElse .ArrayData.Length < INat Then
									m_RuntimeErrorMessage = String.Format("Geometry.GeneratePointsOnHypocycloid, array '{0}' is not large enough to hold the requested points.", .Name)
									GoTo RuntimeError
								End If

								If I <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnHypocycloid, cusps must be a positive integer."
									GoTo RuntimeError
								End If

								If J <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnHypocycloid, revolutions must be a positive integer."
									GoTo RuntimeError
								End If

								If Temp1 <= 0.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnHypocycloid, delta must be a positive number."
									GoTo RuntimeError
								End If
								If Temp2 <= 0.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnHypocycloid, radius must be a positive number."
									GoTo RuntimeError
								End If
								If Temp3 < 0.0 OrElse Temp3 > 1.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnHypocycloid, shift must be between 0 and 1."
									GoTo RuntimeError
								End If

								GeneratePointsOnHypocycloid(.ArrayData, INat, I, J, Temp1, Temp2, Temp3)
							End With
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.GeometryGeneratePointsOnOscillator
							' Takes five arguments: count, two complex parameters, a real
							' parameter and the shift in 0 to 1.
							PSP -= 5
							ArraySP -= 1
							INat = CInt(m_ProcessStack(PSP + 1).R)
							Z5 = m_ProcessStack(PSP + 2)
							Z6 = m_ProcessStack(PSP + 3)
							Temp1 = m_ProcessStack(PSP + 4).R
							Temp2 = Z2.R
							With m_SymbolStack(ArraySP)
								If INat <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnOscillator, count must be a positive integer."
									GoTo RuntimeError
								End If

								If .ArrayData Is Nothing OrElse .ArrayData.Length < INat Then
									m_RuntimeErrorMessage = String.Format("Geometry.GeneratePointsOnOscillator, array '{0}' is not large enough to hold the requested points.", .Name)
									GoTo RuntimeError
								End If

								If Temp2 < 0.0 OrElse Temp2 > 1.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnOscillator, shift must be between 0 and 1."
									GoTo RuntimeError
								End If

								GeneratePointsOnOscillator(.ArrayData, INat, Z5, Z6, Temp1, Temp2)
							End With
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.GeometryGeneratePointsOnRose
							' Takes five arguments: count, numerator, denominator, radius and
							' shift. The count must fit in the array.
							PSP -= 5
							ArraySP -= 1
							INat = CInt(m_ProcessStack(PSP + 1).R)
							I = CInt(m_ProcessStack(PSP + 2).R)
							J = CInt(m_ProcessStack(PSP + 3).R)
							Temp1 = m_ProcessStack(PSP + 4).R
							Temp2 = Z2.R
							With m_SymbolStack(ArraySP)
								If INat <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnRose, count must be a positive integer."
									GoTo RuntimeError
								End If
								If .ArrayData Is Nothing OrElse .ArrayData.Length < INat Then
									m_RuntimeErrorMessage = String.Format("Geometry.GeneratePointsOnRose, array '{0}' is not large enough to hold the requested points.", .Name)
									GoTo RuntimeError
								End If

								If I <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnRose, numerator must be a positive integer."
									GoTo RuntimeError
								End If

								If J <= 0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnRose, denominator must be a positive integer."
									GoTo RuntimeError
								End If

								If Temp1 <= 0.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnRose, radius must be a positive number."
									GoTo RuntimeError
								End If
								If Temp2 < 0.0 OrElse Temp2 > 1.0 Then
									m_RuntimeErrorMessage = "Geometry.GeneratePointsOnRose, shift must be between 0 and 1."
									GoTo RuntimeError
								End If

								GeneratePointsOnRose(.ArrayData, INat, I, J, Temp1, Temp2)
							End With
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapInitialize
							' Takes seven arguments that set the trap's centre, angle (converted
							' from radians to degrees), scale, two flags, cycle length and line
							' width, then calls Initialize.
							PSP -= 7
							If CurveTrap IsNot Nothing Then
								With CurveTrap
									.Center.Data = m_ProcessStack(PSP + 1)
									.Angle = m_ProcessStack(PSP + 2).R * 180.0 / System.Math.PI
									.Scale = m_ProcessStack(PSP + 3).R
									.AlternateAngle = (m_ProcessStack(PSP + 4).R <> 0.0)
									.CycleLength = m_ProcessStack(PSP + 5).R
									.ScaleTrapValue = (m_ProcessStack(PSP + 6).R <> 0.0)
									.LineWidth = Z2.R
									.Initialize()
								End With
							End If
							If PSP <> 0 Then
								Z2 = m_ProcessStack(PSP)
							End If
						Case ComplexExprNode.SpecialMethodType.CurveTrapInitializeSolidPolygonOptions
							PSP -= 2
							If CurveTrap IsNot Nothing Then
								CurveTrap.InitializeSolidPolygonOptions(m_ProcessStack(PSP + 1).R, Z2.R)
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddCircle
							' Each Add call reads its arguments in push order. Without a curve
							' trap, the arguments are still consumed.
							PSP -= 6
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddShape(CurveTrap.ShapeType.Circle, m_ProcessStack(PSP + 1), m_ProcessStack(PSP + 2).R, 0.0, (m_ProcessStack(PSP + 3).R <> 0.0), CInt(m_ProcessStack(PSP + 4).R), CInt(m_ProcessStack(PSP + 5).R), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddShape
							PSP -= 8
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddShape(CType(CInt(m_ProcessStack(PSP + 1).R), CurveTrap.ShapeType), m_ProcessStack(PSP + 2), m_ProcessStack(PSP + 3).R, m_ProcessStack(PSP + 4).R, (m_ProcessStack(PSP + 5).R <> 0.0), CInt(m_ProcessStack(PSP + 6).R), CInt(m_ProcessStack(PSP + 7).R), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddShape2
							PSP -= 9
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddShape(CType(CInt(m_ProcessStack(PSP + 1).R), CurveTrap.ShapeType), m_ProcessStack(PSP + 2), m_ProcessStack(PSP + 3).R, m_ProcessStack(PSP + 4).R, (m_ProcessStack(PSP + 5).R <> 0.0), m_ProcessStack(PSP + 6).R, CInt(m_ProcessStack(PSP + 7).R), CInt(m_ProcessStack(PSP + 8).R), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddLine
							PSP -= 5
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddLine(m_ProcessStack(PSP + 1), m_ProcessStack(PSP + 2).R, CInt(m_ProcessStack(PSP + 3).R), CInt(m_ProcessStack(PSP + 4).R), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddSegment
							PSP -= 5
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddSegment(m_ProcessStack(PSP + 1), m_ProcessStack(PSP + 2), CInt(m_ProcessStack(PSP + 3).R), CInt(m_ProcessStack(PSP + 4).R), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddSolidPolygon
							' The array must hold at least the requested number of points before
							' it is passed on.
							PSP -= 8
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							ICount = CInt(m_ProcessStack(PSP + 1).R)
							If ArraySym1.ArrayDim1 < ICount Then
								m_RuntimeErrorMessage = String.Format("CurveTrap.AddSolidPolygon, array '{0}' is too small.", ArraySym1.Name)
								GoTo RuntimeError
							End If
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddSolidPolygon(ArraySym1.ArrayData, ICount, m_ProcessStack(PSP + 2).R, m_ProcessStack(PSP + 3), m_ProcessStack(PSP + 4).R, m_ProcessStack(PSP + 5), CInt(m_ProcessStack(PSP + 6).R), CInt(m_ProcessStack(PSP + 7).R), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddCurve
							PSP -= 9
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							ICount = CInt(m_ProcessStack(PSP + 1).R)
							If ArraySym1.ArrayDim1 < ICount Then
								m_RuntimeErrorMessage = String.Format("CurveTrap.AddCurve, array '{0}' is too small.", ArraySym1.Name)
								GoTo RuntimeError
							End If
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddCurve(ArraySym1.ArrayData, ICount, (m_ProcessStack(PSP + 2).R <> 0.0), CType(CInt(m_ProcessStack(PSP + 3).R), CurveTrap.CornerStyles), m_ProcessStack(PSP + 4), m_ProcessStack(PSP + 5).R, m_ProcessStack(PSP + 6), CInt(m_ProcessStack(PSP + 7).R), CInt(m_ProcessStack(PSP + 8).R), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddCurve2
							PSP -= 10
							ArraySP -= 1
							ArraySym1 = m_SymbolStack(ArraySP)
							ICount = CInt(m_ProcessStack(PSP + 1).R)
							If ArraySym1.ArrayDim1 < ICount Then
								m_RuntimeErrorMessage = String.Format("CurveTrap.AddCurve, array '{0}' is too small.", ArraySym1.Name)
								GoTo RuntimeError
							End If
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddCurve(ArraySym1.ArrayData, ICount, (m_ProcessStack(PSP + 2).R <> 0.0), CType(CInt(m_ProcessStack(PSP + 3).R), CurveTrap.CornerStyles), m_ProcessStack(PSP + 4).R, m_ProcessStack(PSP + 5), m_ProcessStack(PSP + 6).R, m_ProcessStack(PSP + 7), CInt(m_ProcessStack(PSP + 8).R), CInt(m_ProcessStack(PSP + 9).R), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapAddKnot
							PSP -= 8
							ArraySP -= 2
							ArraySym1 = m_SymbolStack(ArraySP)
							ArraySym2 = m_SymbolStack(ArraySP + 1)
							ICount = CInt(m_ProcessStack(PSP + 1).R)
							INat = CInt(m_ProcessStack(PSP + 2).R)
							If ArraySym1.ArrayDim1 < ICount Then
								m_RuntimeErrorMessage = String.Format("CurveTrap.AddKnot, array '{0}' is too small.", ArraySym1.Name)
								GoTo RuntimeError
							End If
							If ArraySym2.ArrayDim1 < INat Then
								m_RuntimeErrorMessage = String.Format("CurveTrap.AddKnot, array '{0}' is too small.", ArraySym2.Name)
								GoTo RuntimeError
							End If
							If CurveTrap IsNot Nothing Then
								CurveTrap.AddKnot(ArraySym1.ArrayData, ICount, ArraySym2.ArrayData, INat, CType(CInt(m_ProcessStack(PSP + 3).R), CurveTrap.CornerStyles), m_ProcessStack(PSP + 4).R, m_ProcessStack(PSP + 5), m_ProcessStack(PSP + 6).R, m_ProcessStack(PSP + 7), CInt(Z2.R))
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.CurveTrapPrintCircleStatistics
							CurveTrap.PrintCircleStatistics()

						Case ComplexExprNode.SpecialMethodType.HyperbolicTilingInitialize
							' Each tiling setup step raises the tiling's error message when it
							' returns false, and is skipped when there is no tiling.
							PSP -= 4
							If HyperbolicTiling IsNot Nothing Then
								If Not HyperbolicTiling.Initialize(CInt(m_ProcessStack(PSP + 1).R), CInt(m_ProcessStack(PSP + 2).R), m_ProcessStack(PSP + 3).R, (Z2.R <> 0.0), TaskController) Then
									m_RuntimeErrorMessage = HyperbolicTiling.ErrorMessage
									GoTo RuntimeError
								End If
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.HyperbolicTilingInitializeTransformations
							PSP -= 1
							If HyperbolicTiling IsNot Nothing Then
								If Not HyperbolicTiling.InitializeTransformations(Z2.R) Then
									m_RuntimeErrorMessage = HyperbolicTiling.ErrorMessage
									GoTo RuntimeError
								End If
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.HyperbolicTilingInitializeSymmetry
							PSP -= 2
							If HyperbolicTiling IsNot Nothing Then
								If Not HyperbolicTiling.InitializeSymmetry(CInt(m_ProcessStack(PSP + 1).R), (Z2.R <> 0.0)) Then
									m_RuntimeErrorMessage = HyperbolicTiling.ErrorMessage
									GoTo RuntimeError
								End If
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.HyperbolicTilingInitializeWeights
							PSP -= 3
							If HyperbolicTiling IsNot Nothing Then
								If Not HyperbolicTiling.InitializeWeights(m_ProcessStack(PSP + 1).R, m_ProcessStack(PSP + 2).R, Z2.R) Then
									m_RuntimeErrorMessage = HyperbolicTiling.ErrorMessage
									GoTo RuntimeError
								End If
							End If
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.HornerEvaluatePolynomialAndDerivative
							' The result array must have exactly two entries, for the value and
							' the derivative.
							PSP -= 1
							ArraySP -= 2
							ArraySym1 = m_SymbolStack(ArraySP)
							ArraySym2 = m_SymbolStack(ArraySP + 1)

							If ArraySym2.ArrayDim1 <> 2 Then
								m_RuntimeErrorMessage = String.Format("Horner.EvaluatePolynomialAndDerivative, result array '{0}' must be dimensioned 2.", ArraySym2.Name)
								GoTo RuntimeError
							End If

							Horner.EvaluatePolynomialAndDerivative(Z2, ArraySym1, ArraySym2.ArrayData)
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.HornerEvaluatePolynomialQuotientAndDerivative
							PSP -= 1
							ArraySP -= 3
							ArraySym1 = m_SymbolStack(ArraySP)
							ArraySym2 = m_SymbolStack(ArraySP + 1)
							ArraySym3 = m_SymbolStack(ArraySP + 2)
							If ArraySym3.ArrayDim1 <> 2 Then
								m_RuntimeErrorMessage = String.Format("Horner.EvaluatePolynomialAndDerivative, result array '{0}' must be dimensioned 2.", ArraySym3.Name)
								GoTo RuntimeError
							End If
							Horner.EvaluatePolynomialQuotientAndDerivative(Z2, ArraySym1, ArraySym2, ArraySym3.ArrayData)
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						Case ComplexExprNode.SpecialMethodType.RandomSeed
							' Replaces the shared generator with a new Mersenne twister seeded
							' from the value. CUInt throws an OverflowException for negative or
							' too-large seeds.
							PSP -= 1
							m_SharedResources.RandomNumberGenerator = New MersenneTwister(CUInt(Z2.R))
							If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
					End Select

				' Unary operators replace Z2 in place.
				Case ComplexExprNode.NodeType.Operator1
					Z1 = Z2
					Select Case AssignExpr.Info.Operator1
						Case ComplexExprNode.Operator1Type.UnaryMinus
							Z2.R = -Z1.R
							Z2.I = -Z1.I
						Case ComplexExprNode.Operator1Type.LogicalNot
							' Logical not treats only an exact zero real part as false.
							If Z2.R = 0.0 Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
					End Select

				' Operands are fetched as for binary functions, according to OptimizationCode.
				Case ComplexExprNode.NodeType.Operator2
					Select Case AssignExpr.OptimizationCode
						Case ComplexExprNode.OptimizationCodeTypes.None
							PSP -= 1
							Z1 = m_ProcessStack(PSP)
							Z3 = Z2
						Case ComplexExprNode.OptimizationCodeTypes.Z1IsLiteral
							Z1 = AssignExpr.Literal
							Z3 = Z2
						Case ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
							Z1 = Z2
							Z3 = AssignExpr.Literal
					End Select

					Select Case AssignExpr.Info.Operator2
						Case ComplexExprNode.Operator2Type.Add
							Z2.R = Z1.R + Z3.R
							Z2.I = Z1.I + Z3.I
						Case ComplexExprNode.Operator2Type.Subtract
							Z2.R = Z1.R - Z3.R
							Z2.I = Z1.I - Z3.I
						Case ComplexExprNode.Operator2Type.Multiply
							' Multiplication skips the cross terms when either operand is real.
							If Z1.I = 0.0 Then
								Z2.R = Z1.R * Z3.R
								If Z3.I = 0.0 Then
									Z2.I = 0.0
								Else
									Z2.I = Z1.R * Z3.I
								End If
							ElseIf Z3.I = 0.0 Then
								Z2.R = Z1.R * Z3.R
								Z2.I = Z1.I * Z3.R
							Else
								Z2.R = Z1.R * Z3.R - Z1.I * Z3.I
								Z2.I = Z1.R * Z3.I + Z1.I * Z3.R
							End If
						Case ComplexExprNode.Operator2Type.Divide
							' Division is done by a real, by a pure imaginary as (a+bi)/(di) = b/d
							' - (a/d)i, or by Smith's method. A zero divisor gives
							' ComplexInfinity.
							If Z3.I = 0.0 Then
								If Z3.R = 0.0 Then
									Z2 = ComplexConstants.ComplexInfinity
								Else
									Z2.R = Z1.R / Z3.R
									If Z1.I = 0.0 Then
										Z2.I = 0.0
									Else
										Z2.I = Z1.I / Z3.R
									End If
								End If
							ElseIf Z3.R = 0.0 Then
								Z2.R = Z1.I / Z3.I
								Z2.I = -Z1.R / Z3.I
							Else
								Temp1 = Z3.R
								Temp2 = Z3.I
								If Temp1 < 0.0 Then Temp1 = -Temp1
								If Temp2 < 0.0 Then Temp2 = -Temp2
								If Temp1 < Temp2 Then
									Temp1 = Z3.R / Z3.I
									Temp2 = Z3.I + Temp1 * Z3.R
									Z2.R = (Z1.R * Temp1 + Z1.I) / Temp2
									Z2.I = (Z1.I * Temp1 - Z1.R) / Temp2
								Else
									Temp1 = Z3.I / Z3.R
									Temp2 = Z3.R + Temp1 * Z3.I
									Z2.R = (Z1.R + Z1.I * Temp1) / Temp2
									Z2.I = (Z1.I - Z1.R * Temp1) / Temp2
								End If
							End If
						Case ComplexExprNode.Operator2Type.Power
							' For 0^p: p = 0 gives 1, a positive real part gives 0, and anything
							' else gives ComplexInfinity. Only the real part of p is looked at.
							If Z1.R = 0.0 AndAlso Z1.I = 0.0 Then
								If Z3.R = 0.0 Then
									Z2 = ComplexConstants.ComplexOne
								ElseIf Z3.R > 0.0 Then
									Z2 = ComplexConstants.ComplexZero
								Else
									Z2 = ComplexConstants.ComplexInfinity
								End If
							Else
								If Z3.I = 0.0 Then
									' Whole real exponents from -9 to 9 use the repeated-squaring
									' formulas. CInt is applied only inside that range, and the
									' equality test confirms that p is whole.
									INat = If(Z3.R >= -9 AndAlso Z3.R <= 9, CInt(Z3.R), 0)
									If Z3.R = INat AndAlso INat >= -9 AndAlso INat <= 9 Then
										Select Case INat
											Case 0
												Z2 = ComplexConstants.ComplexOne
											Case -1, 1
												Z2 = Z1
											Case -2, 2
												If Z1.I = 0.0 Then
													Z2.R = Z1.R * Z1.R
													Z2.I = 0.0
												Else
													Z2.R = (Z1.R + Z1.I) * (Z1.R - Z1.I)
													Z2.I = 2.0 * Z1.R * Z1.I
												End If
											Case -3, 3
												If Z1.I = 0.0 Then
													Z2.R = Z1.R * Z1.R * Z1.R
													Z2.I = 0.0
												Else
													Temp1 = Z1.R * Z1.R
													Temp2 = Z1.I * Z1.I
													Z2.R = Z1.R * (Temp1 - 3.0 * Temp2)
													Z2.I = Z1.I * (3.0 * Temp1 - Temp2)
												End If
											Case -4, 4
												If Z1.I = 0.0 Then
													Temp1 = Z1.R * Z1.R
													Z2.R = Temp1 * Temp1
													Z2.I = 0.0
												Else
													Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
													Temp2 = 2.0 * Z1.R * Z1.I
													Z2.R = (Temp1 + Temp2) * (Temp1 - Temp2)
													Z2.I = 2.0 * Temp1 * Temp2
												End If
											Case -5, 5
												If Z1.I = 0.0 Then
													Temp1 = Z1.R * Z1.R
													Z2.R = Temp1 * Temp1 * Z1.R
													Z2.I = 0.0
												Else
													Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
													Temp2 = 2.0 * Z1.R * Z1.I
													Temp3 = (Temp1 + Temp2) * (Temp1 - Temp2)
													Temp4 = 2.0 * Temp1 * Temp2
													Z2.R = Temp3 * Z1.R - Temp4 * Z1.I
													Z2.I = Temp3 * Z1.I + Temp4 * Z1.R
												End If
											Case -6, 6
												If Z1.I = 0.0 Then
													Temp1 = Z1.R * Z1.R
													Z2.R = Temp1 * Temp1 * Temp1
													Z2.I = 0.0
												Else
													Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
													Temp2 = 2.0 * Z1.R * Z1.I
													Temp3 = (Temp1 + Temp2) * (Temp1 - Temp2)
													Temp4 = 2.0 * Temp1 * Temp2
													Z2.R = Temp1 * Temp3 - Temp2 * Temp4
													Z2.I = Temp1 * Temp4 + Temp2 * Temp3
												End If
											' z^7 is z^6 (Temp5+iTemp6) multiplied by z.
											Case -7, 7
												If Z1.I = 0.0 Then
													Temp1 = Z1.R * Z1.R
													Z2.R = Temp1 * Temp1 * Temp1 * Z1.R
													Z2.I = 0.0
												Else
													Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
													Temp2 = 2.0 * Z1.R * Z1.I
													Temp3 = (Temp1 + Temp2) * (Temp1 - Temp2)
													Temp4 = 2.0 * Temp1 * Temp2
													Temp5 = Temp1 * Temp3 - Temp2 * Temp4
													Temp6 = Temp1 * Temp4 + Temp2 * Temp3
													Z2.R = Temp5 * Z1.R - Temp6 * Z1.I
													Z2.I = Temp5 * Z1.I + Temp6 * Z1.R
												End If
											' z^8 squares z^4, and z^9 multiplies z^8 by z.
											Case -8, 8
												If Z1.I = 0.0 Then
													Temp1 = Z1.R * Z1.R
													Temp1 = Temp1 * Temp1
													Z2.R = Temp1 * Temp1
													Z2.I = 0.0
												Else
													Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
													Temp2 = 2.0 * Z1.R * Z1.I
													Temp3 = (Temp1 + Temp2) * (Temp1 - Temp2)
													Temp4 = 2.0 * Temp1 * Temp2
													Z2.R = (Temp3 + Temp4) * (Temp3 - Temp4)
													Z2.I = 2.0 * Temp3 * Temp4
												End If
											Case -9, 9
												If Z1.I = 0.0 Then
													Temp1 = Z1.R * Z1.R
													Temp1 = Temp1 * Temp1
													Z2.R = Temp1 * Temp1 * Z1.R
													Z2.I = 0.0
												Else
													Temp1 = (Z1.R + Z1.I) * (Z1.R - Z1.I)
													Temp2 = 2.0 * Z1.R * Z1.I
													Temp3 = (Temp1 + Temp2) * (Temp1 - Temp2)
													Temp4 = 2.0 * Temp1 * Temp2
													Temp5 = (Temp3 + Temp4) * (Temp3 - Temp4)
													Temp6 = 2.0 * Temp3 * Temp4
													Z2.R = Temp5 * Z1.R - Temp6 * Z1.I
													Z2.I = Temp5 * Z1.I + Temp6 * Z1.R
												End If
										End Select
										' A negative exponent takes the reciprocal of z^|n|. For
										' example, 2^-2 gives 4 and then 0.25.
										If INat >= 0 Then Exit Select
										Z1 = Z2
										If Z1.I = 0.0 Then
											If Z1.R = 0.0 Then
												Z2 = ComplexConstants.ComplexInfinity
											Else
												Z2.R = 1.0 / Z1.R
												Z2.I = 0.0
											End If
										Else
											Temp1 = Z1.R * Z1.R + Z1.I * Z1.I
											Z2.R = Z1.R / Temp1
											Z2.I = -Z1.I / Temp1
										End If
										Exit Select
									End If
									' A positive real base with a real exponent uses Math.Pow.
									If Z1.I = 0.0 AndAlso Z1.R > 0.0 Then
										Z2.R = System.Math.Pow(Z1.R, Z3.R)
										Z2.I = 0.0
										Exit Select
									End If
								End If
								If Z3.I = 0.0 Then
									' For a real exponent p, |z|^p = (|z|^2)^(p/2) and the angle
									' is arg(z)·p.
									Temp1 = Z1.R * Z1.R + Z1.I * Z1.I
									Temp3 = System.Math.Pow(Temp1, 0.5 * Z3.R)
									Temp4 = System.Math.Atan2(Z1.I, Z1.R) * Z3.R
								Else
									' For a complex exponent, e^(p·log z) with log z = 0.5·ln|z|^2
									' + i·arg z. The magnitude becomes +infinity above m_ExpMax.
									Temp1 = 0.5 * System.Math.Log(Z1.R * Z1.R + Z1.I * Z1.I)
									Temp2 = System.Math.Atan2(Z1.I, Z1.R)
									Temp3 = Temp1 * Z3.R - Temp2 * Z3.I
									Temp4 = Temp1 * Z3.I + Temp2 * Z3.R
									If Temp3 > m_ExpMax Then
										Temp3 = Double.PositiveInfinity
									Else
										Temp3 = System.Math.Exp(Temp3)
									End If
								End If
								' The result is the magnitude times cos + i·sin of the angle. For
								' example, i^2.5 has magnitude 1 and angle 5pi/4, giving about
								' -0.707-0.707i.
								If Temp4 < -1.0E+18 OrElse Temp4 > m_TrigMax Then
									Z5.R = 1.0
									Z5.I = 0.0
								Else
									Z5.R = System.Math.Cos(Temp4)
									Z5.I = System.Math.Sin(Temp4)
								End If
								Z2.R = Temp3 * Z5.R
								Z2.I = Temp3 * Z5.I
							End If
						Case ComplexExprNode.Operator2Type.Modulus
							' Mod on reals keeps the left operand's sign, so -7 Mod 3 gives -1.
							Z2.R = Z1.R Mod Z3.R
							Z2.I = 0.0
						Case ComplexExprNode.Operator2Type.EqualTo
							' Exact equality on both parts. The order comparisons below use the
							' real parts only.
							If Z1.R = Z3.R AndAlso Z1.I = Z3.I Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Operator2Type.NotEqualTo
							If Z1.R <> Z3.R OrElse Z1.I <> Z3.I Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Operator2Type.LessThanOrEqualTo
							If Z1.R <= Z3.R Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Operator2Type.LessThan
							If Z1.R < Z3.R Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Operator2Type.GreaterThanOrEqualTo
							If Z1.R >= Z3.R Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Operator2Type.GreaterThan
							If Z1.R > Z3.R Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Operator2Type.LogicalOr
							' Any nonzero real part counts as true, and the results are 1 or 0.
							If (Z1.R <> 0.0) OrElse (Z3.R <> 0.0) Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
						Case ComplexExprNode.Operator2Type.LogicalAnd
							If (Z1.R <> 0.0) AndAlso (Z3.R <> 0.0) Then
								Z2.R = 1.0
							Else
								Z2.R = 0.0
							End If
							Z2.I = 0.0
					End Select

				' Pushes the current top onto the stack and loads the literal into Z2.
				Case ComplexExprNode.NodeType.Literal
					m_ProcessStack(PSP) = Z2
					PSP += 1
					Z2 = AssignExpr.Literal

				Case ComplexExprNode.NodeType.Variable
					' Loading a variable is a push, so the old top is saved first.
					m_ProcessStack(PSP) = Z2
					With AssignExpr.Symbol
						' Type -1 marks a scalar complex symbol. The context selects the whole
						' value, or its real or imaginary part as a real value.
						If .Type = -1 Then
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									Z2 = .Data
								Case ComplexExprNode.ComplexContext.Real
									Z2.R = .Data.R
									Z2.I = 0.0
								Case ComplexExprNode.ComplexContext.Imag
									Z2.R = .Data.I
									Z2.I = 0.0
							End Select
							PSP += 1
						Else
							' An ObjectReferenceContext of -1 means the whole object. Its first
							' Size-1 fields go onto the stack above the saved top and the last
							' field becomes Z2, a push of Size values. Any other value is the
							' index of a single field.
							If AssignExpr.ObjectReferenceContext = -1 Then
								ICount = .Size
								ArrayCopy(.ArrayData, m_ProcessStack, PSP + 1, ICount - 1)
								Z2 = .ArrayData(ICount - 1)
								PSP += ICount
							Else
								Select Case AssignExpr.ComplexReferenceContext
									Case ComplexExprNode.ComplexContext.Complex
										Z2 = .ArrayData(AssignExpr.ObjectReferenceContext)
									Case ComplexExprNode.ComplexContext.Real
										Z2.R = .ArrayData(AssignExpr.ObjectReferenceContext).R
										Z2.I = 0.0
									Case ComplexExprNode.ComplexContext.Imag
										Z2.R = .ArrayData(AssignExpr.ObjectReferenceContext).I
										Z2.I = 0.0
								End Select
								PSP += 1
							End If
						End If
					End With

				Case ComplexExprNode.NodeType.ByRefArgument, ComplexExprNode.NodeType.OptByValArgument
					' Array and by-reference arguments go onto the symbol stack, not the value
					' stack.
					m_SymbolStack(ArraySP) = AssignExpr.Symbol
					ArraySP += 1

				Case ComplexExprNode.NodeType.VariableAssignment
					' Assignment consumes the value. A scalar pops one slot, and a whole object
					' pops Size slots with its last field taken from Z2. Real and Imag contexts
					' store the value's real part into that component.
					With AssignExpr.Symbol
						If .Type = -1 Then
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									.Data = Z2
								Case ComplexExprNode.ComplexContext.Real
									.Data.R = Z2.R
								Case ComplexExprNode.ComplexContext.Imag
									.Data.I = Z2.R
							End Select
							PSP -= 1
						Else
							If AssignExpr.ObjectReferenceContext = -1 Then
								ICount = .Size
								PSP -= ICount
								ArrayCopy(m_ProcessStack, PSP + 1, .ArrayData, ICount - 1)
								.ArrayData(ICount - 1) = Z2
							Else
								Select Case AssignExpr.ComplexReferenceContext
									Case ComplexExprNode.ComplexContext.Complex
										.ArrayData(AssignExpr.ObjectReferenceContext) = Z2
									Case ComplexExprNode.ComplexContext.Real
										.ArrayData(AssignExpr.ObjectReferenceContext).R = Z2.R
									Case ComplexExprNode.ComplexContext.Imag
										.ArrayData(AssignExpr.ObjectReferenceContext).I = Z2.R
								End Select
								PSP -= 1
							End If
						End If
					End With
					' Restores the previous top, so an assignment leaves the stack as it was
					' before its value was pushed.
					If PSP <> 0 Then Z2 = m_ProcessStack(PSP)

				Case ComplexExprNode.NodeType.VariableLiteralAssignment
					' Literal assignment needs no stack traffic, because the literal is stored
					' directly.
					With AssignExpr.Symbol
						If .Type = -1 Then
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									.Data = AssignExpr.Literal
								Case ComplexExprNode.ComplexContext.Real
									.Data.R = AssignExpr.Literal.R
								Case ComplexExprNode.ComplexContext.Imag
									.Data.I = AssignExpr.Literal.R
							End Select
						Else
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									.ArrayData(AssignExpr.ObjectReferenceContext) = AssignExpr.Literal
								Case ComplexExprNode.ComplexContext.Real
									.ArrayData(AssignExpr.ObjectReferenceContext).R = AssignExpr.Literal.R
								Case ComplexExprNode.ComplexContext.Imag
									.ArrayData(AssignExpr.ObjectReferenceContext).I = AssignExpr.Literal.R
							End Select
						End If
					End With

				Case ComplexExprNode.NodeType.ArrayAllocation
					With AssignExpr.Symbol
						' Rank 1 takes its size from Z2. Rank 2 takes the rows from the slot below
						' and the columns from Z2. Negative sizes are errors.
						Select Case .ArrayRank
							Case 1
								I = CInt(Z2.R)
								If I < 0 Then
									m_RuntimeErrorMessage = String.Format("Array '{0}' dimension must be greater than or equal to 0.", .Name)
									GoTo RuntimeError
								End If
								.ArrayDim1 = I
								.ArrayDim2 = 0
								ICount = I
								PSP -= 1
							Case 2
								I = CInt(m_ProcessStack(PSP - 1).R)
								J = CInt(Z2.R)
								If I < 0 OrElse J < 0 Then
									m_RuntimeErrorMessage = String.Format("Array '{0}' dimension(s) must be greater than or equal to 0.", .Name)
									GoTo RuntimeError
								End If
								.ArrayDim1 = I
								.ArrayDim2 = J
								ICount = I * J
								PSP -= 2
						End Select
						' Object arrays store Size flat values per element.
						If .Type <> -1 Then
							ICount *= .Size
						End If
						' A zero size drops the data. Storage is replaced only when the length
						' changes, so an array reallocated to the same length keeps its contents.
						If ICount = 0 Then
							If .ArrayData IsNot Nothing Then
								.ArrayData = Nothing
							End If
						Else
							If .ArrayData Is Nothing OrElse .ArrayData.Length <> ICount Then
								ReDim .ArrayData(ICount - 1)
							End If
						End If
					End With
					If PSP <> 0 Then Z2 = m_ProcessStack(PSP)

				Case ComplexExprNode.NodeType.ArrayInitialization
					' InitializerCount values of Size each were pushed. After Z2 is saved and PSP
					' is lowered, they all sit in slots PSP+1 upward.
					INat = AssignExpr.Info.InitializerCount
					m_ProcessStack(PSP) = Z2
					With AssignExpr.Symbol
						ICount = .Size
						ICount *= INat
						PSP -= ICount
						' A missing or short rank-1 target is reallocated to the initializer
						' count. Rank-2 targets must already be large enough.
						If .ArrayData Is Nothing OrElse ICount > .ArrayData.Length Then
							If .ArrayRank = 1 Then
								.ArrayDim1 = INat
								ReDim .ArrayData(ICount - 1)
							Else
								m_RuntimeErrorMessage = String.Format("Target array '{0}' has not been declared or is too small to hold the given initializers.", .Name)
								GoTo RuntimeError
							End If
						End If
						ArrayCopy(m_ProcessStack, PSP + 1, .ArrayData, ICount)
					End With
					If PSP <> 0 Then Z2 = m_ProcessStack(PSP)

				Case ComplexExprNode.NodeType.ArrayAssignment
					' Copies the popped source array into the node's symbol, and an empty source
					' empties the target. A rank-1 target that is too small is resized to whole
					' elements, so 7 values into a size-3 array give 3 elements and 9 slots.
					ArraySP -= 1
					ArraySym1 = m_SymbolStack(ArraySP)
					ArraySym2 = AssignExpr.Symbol
					If ArraySym1.ArrayData Is Nothing Then
						ArraySym2.ArrayData = Nothing
						ArraySym2.ArrayDim1 = 0
						ArraySym2.ArrayDim2 = 0
					Else
						ICount = ArraySym1.ArrayData.Length
						If ArraySym2.ArrayData Is Nothing OrElse ICount > ArraySym2.ArrayData.Length Then
							If ArraySym2.ArrayRank = 1 Then
								INat = (ICount + ArraySym2.Size - 1) \ ArraySym2.Size
								ArraySym2.ArrayDim1 = INat
								ReDim ArraySym2.ArrayData(INat * ArraySym2.Size - 1)
							Else
								m_RuntimeErrorMessage = String.Format("Target array '{0}' has not been declared or is smaller than the given source array '{1}'.", ArraySym2.Name, ArraySym1.Name)
								GoTo RuntimeError
							End If
						End If
						ArrayCopy(ArraySym1.ArrayData, ArraySym2.ArrayData, ICount)
					End If

				Case ComplexExprNode.NodeType.ArrayArgument
					m_SymbolStack(ArraySP) = AssignExpr.Symbol
					ArraySP += 1

				Case ComplexExprNode.NodeType.ArrayItem
					With AssignExpr.Symbol
						' Rank 1 pops one index. Rank 2 pops row and column and flattens them
						' row-major as row·ArrayDim2 + column.
						Select Case .ArrayRank
							Case 1
								PSP -= 1
								K = CInt(Z2.R)
							Case 2
								PSP -= 2
								I = CInt(m_ProcessStack(PSP + 1).R)
								J = CInt(Z2.R)
								K = I * .ArrayDim2 + J
						End Select

						' The loaded element replaces the index arguments on the stack.
						If .Type = -1 Then
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									Z2 = .ArrayData(K)
								Case ComplexExprNode.ComplexContext.Real
									Z2.R = .ArrayData(K).R
									Z2.I = 0.0
								Case ComplexExprNode.ComplexContext.Imag
									Z2.R = .ArrayData(K).I
									Z2.I = 0.0
							End Select
							PSP += 1
						Else
							ICount = .Size
							K *= ICount
							' A whole object is pushed as Size values starting at flat index
							' K·Size, with its last field in Z2.
							If AssignExpr.ObjectReferenceContext = -1 Then
								ArrayCopy(.ArrayData, K, m_ProcessStack, PSP + 1, ICount - 1)
								Z2 = .ArrayData(K + ICount - 1)
								PSP += ICount
							Else
								Select Case AssignExpr.ComplexReferenceContext
									Case ComplexExprNode.ComplexContext.Complex
										Z2 = .ArrayData(K + AssignExpr.ObjectReferenceContext)
									Case ComplexExprNode.ComplexContext.Real
										Z2.R = .ArrayData(K + AssignExpr.ObjectReferenceContext).R
										Z2.I = 0.0
									Case ComplexExprNode.ComplexContext.Imag
										Z2.R = .ArrayData(K + AssignExpr.ObjectReferenceContext).I
										Z2.I = 0.0
								End Select
								PSP += 1
							End If
						End If
					End With

				Case ComplexExprNode.NodeType.ArrayItemAssignment
					With AssignExpr.Symbol
						' The value was pushed before the indices, so once the indices are dropped
						' it sits in m_ProcessStack(PSP) rather than in Z2.
						Select Case .ArrayRank
							Case 1
								PSP -= 1
								K = CInt(Z2.R)
							Case 2
								PSP -= 2
								I = CInt(m_ProcessStack(PSP + 1).R)
								J = CInt(Z2.R)
								K = I * .ArrayDim2 + J
						End Select

						If .Type = -1 Then
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									.ArrayData(K) = m_ProcessStack(PSP)
								Case ComplexExprNode.ComplexContext.Real
									.ArrayData(K).R = m_ProcessStack(PSP).R
								Case ComplexExprNode.ComplexContext.Imag
									.ArrayData(K).I = m_ProcessStack(PSP).R
							End Select
							PSP -= 1
						Else
							ICount = .Size
							K *= ICount
							' A whole object fills the Size slots ending at the value's position
							' and is copied as one block.
							If AssignExpr.ObjectReferenceContext = -1 Then
								PSP -= ICount
								ArrayCopy(m_ProcessStack, PSP + 1, .ArrayData, K, ICount)
							Else
								Select Case AssignExpr.ComplexReferenceContext
									Case ComplexExprNode.ComplexContext.Complex
										.ArrayData(K + AssignExpr.ObjectReferenceContext) = m_ProcessStack(PSP)
									Case ComplexExprNode.ComplexContext.Real
										.ArrayData(K + AssignExpr.ObjectReferenceContext).R = m_ProcessStack(PSP).R
									Case ComplexExprNode.ComplexContext.Imag
										.ArrayData(K + AssignExpr.ObjectReferenceContext).I = m_ProcessStack(PSP).R
								End Select
								PSP -= 1
							End If
						End If
					End With
					' Both the value and the indices are consumed, and the previous top is
					' restored.
					If PSP <> 0 Then Z2 = m_ProcessStack(PSP)

				Case ComplexExprNode.NodeType.PlaceholderInitialize
					With AssignExpr.Symbol
						' Records the flat element index that a placeholder refers to. Rank 2 uses
						' the target array's column count.
						Select Case .ArrayRank
							Case 1
								.PlaceholderIndex = CInt(Z2.R)
								PSP -= 1
							Case 2
								I = CInt(m_ProcessStack(PSP - 1).R)
								J = CInt(Z2.R)
								.PlaceholderIndex = I * .PlaceholderTarget.ArrayDim2 + J
								PSP -= 2
						End Select
					End With
					If PSP <> 0 Then Z2 = m_ProcessStack(PSP)

				Case ComplexExprNode.NodeType.Placeholder
					m_ProcessStack(PSP) = Z2
					' Placeholders read and write the target array at the stored index, scaled by
					' Size for object elements, in the same way ArrayItem does with computed
					' indices.
					With AssignExpr.Symbol
						ArrayTemp = .PlaceholderTarget.ArrayData
						K = .PlaceholderIndex

						If .Type = -1 Then
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									Z2 = ArrayTemp(K)
								Case ComplexExprNode.ComplexContext.Real
									Z2.R = ArrayTemp(K).R
									Z2.I = 0.0
								Case ComplexExprNode.ComplexContext.Imag
									Z2.R = ArrayTemp(K).I
									Z2.I = 0.0
							End Select
							PSP += 1
						Else
							ICount = .Size
							K *= ICount
							If AssignExpr.ObjectReferenceContext = -1 Then
								ArrayCopy(ArrayTemp, K, m_ProcessStack, PSP + 1, ICount - 1)
								Z2 = ArrayTemp(K + ICount - 1)
								PSP += ICount
							Else
								Select Case AssignExpr.ComplexReferenceContext
									Case ComplexExprNode.ComplexContext.Complex
										Z2 = ArrayTemp(K + AssignExpr.ObjectReferenceContext)
									Case ComplexExprNode.ComplexContext.Real
										Z2.R = ArrayTemp(K + AssignExpr.ObjectReferenceContext).R
										Z2.I = 0.0
									Case ComplexExprNode.ComplexContext.Imag
										Z2.R = ArrayTemp(K + AssignExpr.ObjectReferenceContext).I
										Z2.I = 0.0
								End Select
								PSP += 1
							End If
						End If
					End With

				Case ComplexExprNode.NodeType.PlaceholderAssignment
					With AssignExpr.Symbol
						ArrayTemp = .PlaceholderTarget.ArrayData
						K = .PlaceholderIndex

						If .Type = -1 Then
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									ArrayTemp(K) = Z2
								Case ComplexExprNode.ComplexContext.Real
									ArrayTemp(K).R = Z2.R
								Case ComplexExprNode.ComplexContext.Imag
									ArrayTemp(K).I = Z2.R
							End Select
							PSP -= 1
						Else
							ICount = .Size
							K *= ICount
							If (AssignExpr.ObjectReferenceContext = -1) Then
								PSP -= ICount
								ArrayCopy(m_ProcessStack, PSP + 1, ArrayTemp, K, ICount - 1)
								ArrayTemp(K + ICount - 1) = Z2
							Else
								Select Case AssignExpr.ComplexReferenceContext
									Case ComplexExprNode.ComplexContext.Complex
										ArrayTemp(K + AssignExpr.ObjectReferenceContext) = Z2
									Case ComplexExprNode.ComplexContext.Real
										ArrayTemp(K + AssignExpr.ObjectReferenceContext).R = Z2.R
									Case ComplexExprNode.ComplexContext.Imag
										ArrayTemp(K + AssignExpr.ObjectReferenceContext).I = Z2.R
								End Select
								PSP -= 1
							End If
						End If
					End With
					If PSP <> 0 Then Z2 = m_ProcessStack(PSP)

				Case ComplexExprNode.NodeType.PlaceholderLiteralAssignment
					With AssignExpr.Symbol
						ArrayTemp = .PlaceholderTarget.ArrayData
						K = .PlaceholderIndex

						If .Type = -1 Then
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									ArrayTemp(K) = AssignExpr.Literal
								Case ComplexExprNode.ComplexContext.Real
									ArrayTemp(K).R = AssignExpr.Literal.R
								Case ComplexExprNode.ComplexContext.Imag
									ArrayTemp(K).I = AssignExpr.Literal.R
							End Select
						Else
							ICount = .Size
							K *= ICount
							Select Case AssignExpr.ComplexReferenceContext
								Case ComplexExprNode.ComplexContext.Complex
									ArrayTemp(K + AssignExpr.ObjectReferenceContext) = AssignExpr.Literal
								Case ComplexExprNode.ComplexContext.Real
									ArrayTemp(K + AssignExpr.ObjectReferenceContext).R = AssignExpr.Literal.R
								Case ComplexExprNode.ComplexContext.Imag
									ArrayTemp(K + AssignExpr.ObjectReferenceContext).I = AssignExpr.Literal.R
							End Select
						End If
					End With

				Case ComplexExprNode.NodeType.ConditionalBranch
					' Pops the condition and restores the previous top before deciding. A zero
					' real part jumps to BranchIndex.
					PSP -= 1
					If Z2.R = 0.0 Then
						If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
						ExpressionPosition = AssignExpr.Info.BranchIndex
						' GoTo Nex skips the position increment, so the branch target itself runs
						' next.
						GoTo Nex
					Else
						If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
					End If

				Case ComplexExprNode.NodeType.UnconditionalBranch
					ExpressionPosition = AssignExpr.Info.BranchIndex
					GoTo Nex

				Case ComplexExprNode.NodeType.[Switch]
					' Pops the selector and looks up its target in SwitchIndex. Out-of-range
					' selectors, and entries of 0 or less, fall back to BranchIndex.
					PSP -= 1
					INat = CInt(Z2.R)
					If PSP <> 0 Then Z2 = m_ProcessStack(PSP)
					If INat >= 0 AndAlso INat <= SwitchMax Then
						I = AssignExpr.SwitchIndex(INat)
						If I > 0 Then
							ExpressionPosition = I
							GoTo Nex
						End If
					End If
					ExpressionPosition = AssignExpr.Info.BranchIndex
					GoTo Nex

				Case ComplexExprNode.NodeType.ReturnStatement
					' Moves past the last node so that the loop ends.
					ExpressionPosition = INatMax
					GoTo Nex

				Case ComplexExprNode.NodeType.RuntimeError
					' A node that carries only an error message aborts the run with that message.
					m_RuntimeErrorMessage = AssignExpr.MessageString
					GoTo RuntimeError

			End Select
			' Sequential nodes advance by one. Jumps enter below at Nex instead.
			ExpressionPosition += 1
Nex:
			Counter += 1
			' Yields to the task controller whenever Counter AND m_CounterMax is zero, then resets
			' Counter.
			If (Counter And m_CounterMax) = 0 Then
				If TaskController IsNot Nothing Then
					TaskController.Yield()
				End If
				Counter = 0
			End If
		Loop

		If m_Answer <> 42 Then
			Z2.R = 0.0
			Z2.I = 1.0
		End If
		' With an empty stack the result stays only in Z2. Otherwise Z2 is written into
		' m_ProcessStack(PSP), the slot above the stored values.
		If PSP = 0 Then Exit Sub
		m_ProcessStack(PSP) = Z2

		Exit Sub
RuntimeError:
		' The message gets a header, which names the owner's title when there is an owner.
		If Owner Is Nothing Then
			m_RuntimeErrorMessage = String.Format(vbCrLf & "Runtime error encountered." & vbCrLf & "{0}", m_RuntimeErrorMessage)
		Else
			m_RuntimeErrorMessage = String.Format(vbCrLf & "Runtime error encountered in {1}." & vbCrLf & "{0}", m_RuntimeErrorMessage, Owner.Title())
		End If

		' Errors end the evaluation by throwing a TaskCancelledException that carries the
		' formatted message.
		Throw New TaskCancelledException(m_RuntimeErrorMessage)
	End Sub
#End Region

End Class

End Namespace
