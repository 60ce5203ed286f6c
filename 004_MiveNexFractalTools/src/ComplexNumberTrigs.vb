Option Strict Off
Imports System.Math

Namespace MiveNex.FractalTools
	''' <summary>
	''' Represents a structure that contains routines used for trigonometric-oriented functions.
	''' </summary>
	Partial Public Structure ComplexNumber

		''' <summary>
		''' The result lies in (-Pi, Pi], and Arg(0) is 0 from Atan2.
		''' </summary>
		Public Shared Function Arg(ByVal z1 As ComplexNumber) As Double
			Return Math.Atan2(z1.I, z1.R)
		End Function

		''' <summary>
		''' Skips the square root, but overflows to infinity once a component passes about 1.34E154.
		''' </summary>
		Public Shared Function AbsSqr(ByVal z1 As ComplexNumber) As Double
			Return z1.R * z1.R + z1.I * z1.I
		End Function

		''' <summary>
		'''  Gets the modulus of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The modulus.</returns>
		Public Shared Function Abs(ByVal z1 As ComplexNumber) As Double
			' Both parts are squared first, so the modulus overflows to infinity above about
			' 1.34E154 even when the true value fits.
			Return Math.Sqrt(z1.R * z1.R + z1.I * z1.I)
		End Function

		''' <summary>
		'''  Rotates z1 by angle.
		''' </summary>
		''' <param name="z1">The z1 value.</param>
		''' <param name="angle">The angle to rotate by.</param>
		Public Shared Function Rotate(ByVal z1 As ComplexNumber, ByVal angle As Double) As ComplexNumber
			' A zero angle returns z1 unchanged rather than multiplying by cos 0 and sin 0.
			If (angle = 0) Then
				Rotate = z1
				Return Rotate
			End If

			Dim t1 As Double

			Dim t2 As Double
			' Angles beyond +/-m_TrigMax are treated as angle zero (cos 1, sin 0). Every trig call
			' in this file uses the same cutoff. A NaN angle fails both tests and reaches
			' Math.Cos.
			If (angle < -m_TrigMax OrElse angle > m_TrigMax) Then
				t1 = 1
				t2 = 0

			Else
				t1 = Math.Cos(angle)
				t2 = Math.Sin(angle)

			End If

			' This multiplies by cos(angle) + i sin(angle). Rotate(1+0i, Pi/2) gives about
			' 6.1E-17+1i.
			Rotate.R = (z1.R * t1) - (z1.I * t2)
			Rotate.I = (z1.I * t1) + (z1.R * t2)
		End Function

		Public Shared Function Reflect(ByVal z1 As ComplexNumber, ByVal angle As Double) As ComplexNumber
			' A zero angle is a plain conjugate, which reflects across the real axis.
			If (angle = 0) Then
				Reflect.R = z1.R
				Reflect.I = -z1.I
			Else
				Dim t1 As Double
				Dim t2 As Double
				If (angle < -m_TrigMax OrElse angle > m_TrigMax) Then
					t1 = 1
					t2 = 0

				Else
					t1 = Math.Cos(angle)
					t2 = Math.Sin(angle)

				End If

				' This rotates by -angle, conjugates, then rotates back by angle. The result is
				' e^(2i*angle)*conj(z), a reflection across the line through the origin at that
				' angle. tmp holds the new real part because z1.R is still read on the next line.
				' With angle = Pi/2, 1+0i maps to about -1.
				Dim tmp As Double = (z1.R * t1) + (z1.I * t2)
				z1.I = -((z1.I * t1) - (z1.R * t2))
				z1.R = tmp

				Reflect.R = (z1.R * t1) - (z1.I * t2)
				Reflect.I = (z1.I * t1) + (z1.R * t2)
			End If
		End Function

		''' <summary>
		''' Adds a complex number and a double.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <param name="r">The double to add.</param>
		''' <returns>The sum.</returns>
		Public Shared Function Add(ByVal z1 As ComplexNumber, ByVal r As Double) As ComplexNumber
			z1.R += r
			Add = z1
		End Function

		''' <summary>
		''' Adds a complex number and a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <param name="z2">The complex number to add.</param>
		''' <returns>The sum.</returns>
		Public Shared Function Add(ByVal z1 As ComplexNumber, ByVal z2 As ComplexNumber) As ComplexNumber
			z1.R += z2.R
			z1.I += z2.I
			Add = z1
		End Function

		''' <summary>
		''' Subtracts a double from a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <param name="r">The double to subtract.</param>
		''' <returns>The result.</returns>
		Public Shared Function Subtract(ByVal z1 As ComplexNumber, ByVal r As Double) As ComplexNumber
			z1.R -= r
			Subtract = z1
		End Function

		''' <summary>
		''' Subtracts a complex number from a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <param name="z2">The complex number to subtract.</param>
		''' <returns>The result.</returns>
		Public Shared Function Subtract(ByVal z1 As ComplexNumber, ByVal z2 As ComplexNumber) As ComplexNumber
			z1.R -= z2.R
			z1.I -= z2.I
			Subtract = z1
		End Function

		''' <summary>
		''' Multiplies a complex number by a double.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <param name="r">Number to be multiplied.</param>
		''' <returns>The product.</returns>
		Public Shared Function Multiply(ByVal z1 As ComplexNumber, ByVal r As Double) As ComplexNumber
			z1.R *= r
			z1.I *= r
			Multiply = z1
		End Function

		''' <summary>
		''' Multiplies two complex numbers.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <param name="z2">The complex number to be multiplied.</param>
		''' <returns>The product.</returns>
		Public Shared Function Multiply(ByVal z1 As ComplexNumber, ByVal z2 As ComplexNumber) As ComplexNumber
			' Exactly zero imaginary parts skip the terms they would zero out. This keeps an
			' infinite real part from producing 0*Infinity = NaN. (Infinity+0i)*(2+0i) gives
			' Infinity+0i here, while the full formula would put NaN in the imaginary part.
			If (z1.I = 0) Then
				Multiply.R = z1.R * z2.R
				If (z2.I = 0) Then
					Multiply.I = 0
				Else
					Multiply.I = z1.R * z2.I
				End If
			ElseIf (z2.I = 0) Then
				Multiply.R = z1.R * z2.R
				Multiply.I = z1.I * z2.R
			Else
				Multiply.R = z1.R * z2.R - z1.I * z2.I
				Multiply.I = z1.R * z2.I + z1.I * z2.R
			End If
		End Function

		''' <summary>
		''' Divides a complex number by a number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <param name="r">The number to divide by.</param>
		''' <returns>The quotient.</returns>
		Public Shared Function Divide(ByVal z1 As ComplexNumber, ByVal r As Double) As ComplexNumber
			' A zero divisor returns ComplexConstants.ComplexInfinity whatever z1 is, zero
			' included.
			If r = 0 Then
				Divide = ComplexConstants.ComplexInfinity
			Else
				z1.R /= r
				z1.I /= r
				Divide = z1
			End If
		End Function

		''' <summary>
		''' Divides a complex number by another complex number.
		''' </summary>
		''' <param name="z1">The complex number (dividend).</param>
		''' <param name="z2">The complex number to divide by (divisor).</param>
		''' <returns>The quotient.</returns>
		Public Shared Function Divide(ByVal z1 As ComplexNumber, ByVal z2 As ComplexNumber) As ComplexNumber
			Dim t1 As Double
			Dim t2 As Double

			' A real divisor divides each part by it. A divisor with both parts zero returns
			' ComplexConstants.ComplexInfinity whatever the dividend is, zero included.
			If (z2.I = 0) Then
				If (z2.R = 0) Then
					Divide = ComplexConstants.ComplexInfinity
				Else
					Divide.R = z1.R / z2.R
					If (z1.I = 0) Then
						Divide.I = 0
					Else
						Divide.I = z1.I / z2.R
					End If
				End If
			ElseIf (z2.R = 0) Then
				' A pure imaginary divisor is taken directly: (a+bi)/(di) = b/d - (a/d)i.
				Divide.R = z1.I / z2.I
				Divide.I = -z1.R / z2.I
			Else
				t1 = z2.R
				t2 = z2.I
				If (t1 < 0) Then
					t1 = -t1
				End If
				If (t2 < 0) Then
					t2 = -t2
				End If
				' Dividing through by the larger divisor component keeps R^2+I^2 from overflowing.
				' With c = 1E200 and d = 2E200, t1 = 0.5 and t2 = 2.5E200, while c^2+d^2 would be
				' infinite.
				If (t1 < t2) Then
					t1 = z2.R / z2.I
					t2 = z2.I + t1 * z2.R
					Divide.R = (z1.R * t1 + z1.I) / t2
					Divide.I = (z1.I * t1 - z1.R) / t2
				Else
					t1 = z2.I / z2.R
					t2 = z2.R + t1 * z2.I
					Divide.R = (z1.R + z1.I * t1) / t2
					Divide.I = (z1.I - z1.R * t1) / t2
				End If
			End If
		End Function

		''' <summary>
		''' Raises a complex number to an integer power. Powers from -9 to 9 are expanded directly.
		''' </summary>
		''' <param name="z1">The base.</param>
		''' <param name="pow">The integer exponent.</param>
		''' <returns>The result.</returns>
		Public Shared Function Power(ByVal z1 As ComplexNumber, ByVal pow As Integer) As ComplexNumber
			' A zero base is settled before the table. 0^0 = 1, positive powers give zero, and
			' negative powers give ComplexConstants.ComplexInfinity.
			If (z1.R = 0 AndAlso z1.I = 0) Then
				If (pow = 0) Then
					Power = ComplexConstants.ComplexOne
				ElseIf (pow > 0) Then
					Power = ComplexConstants.ComplexZero
				Else
					Power = ComplexConstants.ComplexInfinity
				End If
				Return Power
			End If

			' Powers from -9 to 9 use fixed multiplication chains. Each case computes z^|pow|, and
			' a negative pow is inverted afterwards.
			If (pow >= -9 AndAlso pow <= 9) Then
				Select Case pow
					Case 0
						Power = ComplexConstants.ComplexOne
					Case -1, 1
						Power = z1
					Case -2, 2
						If (z1.I = 0) Then
							Power.R = z1.R * z1.R
							Power.I = 0
						Else
							' (R+I)(R-I) equals R^2-I^2 using one multiplication.
							Power.R = (z1.R + z1.I) * (z1.R - z1.I)
							Power.I = 2 * z1.R * z1.I
						End If
					Case -3, 3
						If (z1.I = 0) Then
							Power.R = z1.R * z1.R * z1.R
							Power.I = 0
						Else
							Dim z_real2 As Double = z1.R * z1.R
							Dim z_imag2 As Double = z1.I * z1.I
							Power.R = z1.R * (z_real2 - (3 * z_imag2))
							Power.I = z1.I * (3 * z_real2 - z_imag2)
						End If
					Case -4, 4
						If (z1.I = 0) Then
							Dim t0 As Double = (z1.R * z1.R)
							Power.R = t0 * t0
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Power.R = (t0 + t1) * (t0 - t1)
							Power.I = 2 * t0 * t1
						End If
					Case -5, 5
						If (z1.I = 0) Then
							Dim t0 As Double = z1.R * z1.R
							Power.R = t0 * t0 * z1.R
							Power.I = 0
						Else
							' A = z_real2 - z_imag2:B = 2 * z_real * z_imag
							' A + B = (z_real2 - z_imag2) + (2 * z_real * z_imag)
							' A - B = (z_real2 - z_imag2) - (2 * z_real * z_imag)
							' (A + B) * (A - B) = (z_real2 - z_imag2)**2 - 
							'                     ((2 * z_real * z_imag)**2)
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag

							' t2+i*t3 is z^4, the square of t0+i*t1 = z^2. The lines below
							' multiply it by z.
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1

							Power.R = t2 * z1.R - t3 * z1.I
							Power.I = t2 * z1.I + t3 * z1.R
						End If
					Case -6, 6
						If (z1.I = 0) Then
							Dim t0 As Double = (z1.R * z1.R)
							Power.R = t0 * t0 * t0
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1
							' z^6 = z^2 * z^4.
							Power.R = t0 * t2 - t1 * t3
							Power.I = t0 * t3 + t1 * t2
						End If
					Case -7, 7
						If (z1.I = 0) Then
							Dim t0 As Double = z1.R * z1.R
							Power.R = t0 * t0 * t0 * z1.R
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1
							' t4+i*t5 is z^6, and multiplying by z gives z^7.
							Dim t4 As Double = t0 * t2 - t1 * t3
							Dim t5 As Double = t0 * t3 + t1 * t2
							Power.R = t4 * z1.R - t5 * z1.I
							Power.I = t4 * z1.I + t5 * z1.R
						End If
					Case -8, 8
						If (z1.I = 0) Then
							Dim t0 As Double = (z1.R * z1.R)
							t0 *= t0
							Power.R = t0 * t0
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1
							' z^8 is the square of z^4 = t2+i*t3.
							Power.R = (t2 + t3) * (t2 - t3)
							Power.I = 2 * t2 * t3
						End If
					Case -9, 9
						If (z1.I = 0) Then
							Dim t0 As Double = (z1.R * z1.R)
							t0 *= t0
							Power.R = t0 * t0 * z1.R
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1
							' t4+i*t5 is z^8, and multiplying by z gives z^9.
							Dim t4 As Double = (t2 + t3) * (t2 - t3)
							Dim t5 As Double = 2 * t2 * t3
							Power.R = t4 * z1.R - t5 * z1.I
							Power.I = t4 * z1.I + t5 * z1.R
						End If
				End Select

				' For a negative pow, this takes the reciprocal of w = z^|pow| as conj(w)/|w|^2.
				' The base is known nonzero, so a zero real w only comes from underflow, as in
				' (1E-200)^-2, and returns ComplexConstants.ComplexInfinity.
				If (pow < 0) Then
					z1 = Power

					If (z1.I = 0) Then
						If (z1.R = 0) Then
							Power = ComplexConstants.ComplexInfinity
						Else
							Power.R = 1 / z1.R
							Power.I = 0
						End If
					Else
						Dim t0 As Double = z1.R * z1.R + z1.I * z1.I
						Power.R = z1.R / t0
						Power.I = -z1.I / t0
					End If
				End If
			Else
				' Outside the table, a positive real base uses the real ^ operator and keeps the
				' imaginary part exactly zero.
				If (z1.I = 0 AndAlso z1.R > 0) Then
					Power.R = z1.R ^ pow
					Power.I = 0
				Else
					' Every other case uses polar form. (R^2+I^2)^(pow/2) is |z|^pow without a
					' square root, and the angle is Arg(z)*pow. For z = i and pow = 10, the
					' magnitude is 1 and the angle 5*Pi, giving about -1. A negative real base
					' also takes this path, so (-2)^10 gives 1024 with a tiny nonzero imaginary
					' part.
					Dim t1 As Double = z1.R * z1.R + z1.I * z1.I
					Dim t2 As Double = t1 ^ (0.5 * pow)
					t1 = Atan2(z1.I, z1.R) * pow

					Dim cos_t1, sin_t1 As Double
					If (t1 < -m_TrigMax OrElse t1 > m_TrigMax) Then
						cos_t1 = 1
						sin_t1 = 0
					Else
						cos_t1 = Math.Cos(t1)
						sin_t1 = Math.Sin(t1)
					End If

					Power.R = t2 * cos_t1
					Power.I = t2 * sin_t1
				End If
			End If
		End Function

		''' <summary>
		''' Raises a complex number to a real power. Whole powers from -9 to 9 are expanded directly.
		''' </summary>
		''' <param name="z1">The base.</param>
		''' <param name="pow">The double exponent.</param>
		''' <returns>The result.</returns>
		Public Shared Function Power(ByVal z1 As ComplexNumber, ByVal pow As Double) As ComplexNumber
			' Same zero-base rule as the Integer overload. A NaN pow fails both tests and returns
			' ComplexConstants.ComplexInfinity.
			If (z1.R = 0 AndAlso z1.I = 0) Then
				If (pow = 0.0) Then
					Power = ComplexConstants.ComplexOne
				ElseIf (pow > 0) Then
					Power = ComplexConstants.ComplexZero
				Else
					Power = ComplexConstants.ComplexInfinity
				End If
				Return Power
			End If

			' CInt rounds, so pow = ipow holds only for whole values; 2.5 rounds to 2 and fails
			' the test. A pow outside [-9, 9], or NaN, skips CInt and leaves ipow at 0, so the
			' test fails.
			Dim ipow As Integer = If(pow >= -9 AndAlso pow <= 9, CInt(pow), 0)

			' Whole powers in [-9, 9] use the same chains as the Integer overload. The three Power
			' functions repeat this table, so a change to one must be made in all three.
			If (pow = ipow AndAlso ipow >= -9 AndAlso ipow <= 9) Then
				Select Case ipow
					Case 0
						Power = ComplexConstants.ComplexOne
					Case -1, 1
						Power = z1
					Case -2, 2
						If (z1.I = 0) Then
							Power.R = z1.R * z1.R
							Power.I = 0
						Else
							Power.R = (z1.R + z1.I) * (z1.R - z1.I)
							Power.I = 2 * z1.R * z1.I
						End If
					Case -3, 3
						If (z1.I = 0) Then
							Power.R = z1.R * z1.R * z1.R
							Power.I = 0
						Else
							Dim z_real2 As Double = z1.R * z1.R
							Dim z_imag2 As Double = z1.I * z1.I
							Power.R = z1.R * (z_real2 - (3 * z_imag2))
							Power.I = z1.I * (3 * z_real2 - z_imag2)
						End If
					Case -4, 4
						If (z1.I = 0) Then
							Dim t0 As Double = (z1.R * z1.R)
							Power.R = t0 * t0
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Power.R = (t0 + t1) * (t0 - t1)
							Power.I = 2 * t0 * t1
						End If
					Case -5, 5
						If (z1.I = 0) Then
							Dim t0 As Double = z1.R * z1.R
							Power.R = t0 * t0 * z1.R
							Power.I = 0
						Else
							' A = z_real2 - z_imag2:B = 2 * z_real * z_imag
							' A + B = (z_real2 - z_imag2) + (2 * z_real * z_imag)
							' A - B = (z_real2 - z_imag2) - (2 * z_real * z_imag)
							' (A + B) * (A - B) = (z_real2 - z_imag2)**2 - 
							'                     ((2 * z_real * z_imag)**2)
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag

							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1

							Power.R = t2 * z1.R - t3 * z1.I
							Power.I = t2 * z1.I + t3 * z1.R
						End If
					Case -6, 6
						If (z1.I = 0) Then
							Dim t0 As Double = (z1.R * z1.R)
							Power.R = t0 * t0 * t0
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1
							Power.R = t0 * t2 - t1 * t3
							Power.I = t0 * t3 + t1 * t2
						End If
					Case -7, 7
						If (z1.I = 0) Then
							Dim t0 As Double = z1.R * z1.R
							Power.R = t0 * t0 * t0 * z1.R
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1
							Dim t4 As Double = t0 * t2 - t1 * t3
							Dim t5 As Double = t0 * t3 + t1 * t2
							Power.R = t4 * z1.R - t5 * z1.I
							Power.I = t4 * z1.I + t5 * z1.R
						End If
					Case -8, 8
						If (z1.I = 0) Then
							Dim t0 As Double = (z1.R * z1.R)
							t0 *= t0
							Power.R = t0 * t0
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1
							Power.R = (t2 + t3) * (t2 - t3)
							Power.I = 2 * t2 * t3
						End If
					Case -9, 9
						If (z1.I = 0) Then
							Dim t0 As Double = (z1.R * z1.R)
							t0 *= t0
							Power.R = t0 * t0 * z1.R
							Power.I = 0
						Else
							Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
							Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
							Dim t2 As Double = (t0 + t1) * (t0 - t1)
							Dim t3 As Double = 2 * t0 * t1
							Dim t4 As Double = (t2 + t3) * (t2 - t3)
							Dim t5 As Double = 2 * t2 * t3
							Power.R = t4 * z1.R - t5 * z1.I
							Power.I = t4 * z1.I + t5 * z1.R
						End If
				End Select

				If (ipow < 0) Then
					z1 = Power

					If (z1.I = 0) Then
						If (z1.R = 0) Then
							Power = ComplexConstants.ComplexInfinity
						Else
							Power.R = 1 / z1.R
							Power.I = 0
						End If
					Else
						Dim t0 As Double = z1.R * z1.R + z1.I * z1.I
						Power.R = z1.R / t0
						Power.I = -z1.I / t0
					End If
				End If
			Else
				If (z1.I = 0 AndAlso z1.R > 0) Then
					Power.R = z1.R ^ pow
					Power.I = 0
				Else
					' Fractional powers give the principal value because Arg lies in (-Pi, Pi].
					' (-1)^0.5 gives about 6.1E-17+1i.
					Dim t1 As Double = z1.R * z1.R + z1.I * z1.I
					Dim t2 As Double = t1 ^ (0.5 * pow)
					t1 = Atan2(z1.I, z1.R) * pow

					Dim cos_t1, sin_t1 As Double
					If (t1 < -m_TrigMax OrElse t1 > m_TrigMax) Then
						cos_t1 = 1
						sin_t1 = 0
					Else
						cos_t1 = Math.Cos(t1)
						sin_t1 = Math.Sin(t1)
					End If

					Power.R = t2 * cos_t1
					Power.I = t2 * sin_t1
				End If
			End If
		End Function

		Public Shared Function Power(ByVal z1 As ComplexNumber, ByVal z2 As ComplexNumber) As ComplexNumber
			' With a zero base, only the real part of the exponent is examined. 0^(0+1i) gives
			' one, and 0^(2+5i) gives zero.
			If (z1.R = 0 AndAlso z1.I = 0) Then
				If (z2.R = 0) Then
					Power = ComplexConstants.ComplexOne
				ElseIf (z2.R > 0) Then
					Power = ComplexConstants.ComplexZero
				Else
					Power = ComplexConstants.ComplexInfinity
				End If
				Return Power
			End If

			If (z2.I = 0) Then
				' Real exponents reuse the table. The same CInt range rule as the Double overload
				' applies here.
				Dim pow As Integer = If(z2.R >= -9 AndAlso z2.R <= 9, CInt(z2.R), 0)

				If (z2.R = pow AndAlso pow >= -9 AndAlso pow <= 9) Then
					Select Case pow
						Case 0
							Power = ComplexConstants.ComplexOne
						Case -1, 1
							Power = z1
						Case -2, 2
							If (z1.I = 0) Then
								Power.R = z1.R * z1.R
								Power.I = 0
							Else
								Power.R = (z1.R + z1.I) * (z1.R - z1.I)
								Power.I = 2 * z1.R * z1.I
							End If
						Case -3, 3
							If (z1.I = 0) Then
								Power.R = z1.R * z1.R * z1.R
								Power.I = 0
							Else
								Dim z_real2 As Double = z1.R * z1.R
								Dim z_imag2 As Double = z1.I * z1.I
								Power.R = z1.R * (z_real2 - (3 * z_imag2))
								Power.I = z1.I * (3 * z_real2 - z_imag2)
							End If
						Case -4, 4
							If (z1.I = 0) Then
								Dim t0 As Double = (z1.R * z1.R)
								Power.R = t0 * t0
								Power.I = 0
							Else
								Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
								Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
								Power.R = (t0 + t1) * (t0 - t1)
								Power.I = 2 * t0 * t1
							End If
						Case -5, 5
							If (z1.I = 0) Then
								Dim t0 As Double = z1.R * z1.R
								Power.R = t0 * t0 * z1.R
								Power.I = 0
							Else
								' A = z_real2 - z_imag2:B = 2 * z_real * z_imag
								' A + B = (z_real2 - z_imag2) + (2 * z_real * z_imag)
								' A - B = (z_real2 - z_imag2) - (2 * z_real * z_imag)
								' (A + B) * (A - B) = (z_real2 - z_imag2)**2 - 
								'                     ((2 * z_real * z_imag)**2)
								Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
								Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag

								Dim t2 As Double = (t0 + t1) * (t0 - t1)
								Dim t3 As Double = 2 * t0 * t1

								Power.R = t2 * z1.R - t3 * z1.I
								Power.I = t2 * z1.I + t3 * z1.R
							End If
						Case -6, 6
							If (z1.I = 0) Then
								Dim t0 As Double = (z1.R * z1.R)
								Power.R = t0 * t0 * t0
								Power.I = 0
							Else
								Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
								Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
								Dim t2 As Double = (t0 + t1) * (t0 - t1)
								Dim t3 As Double = 2 * t0 * t1
								Power.R = t0 * t2 - t1 * t3
								Power.I = t0 * t3 + t1 * t2
							End If
						Case -7, 7
							If (z1.I = 0) Then
								Dim t0 As Double = z1.R * z1.R
								Power.R = t0 * t0 * t0 * z1.R
								Power.I = 0
							Else
								Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
								Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
								Dim t2 As Double = (t0 + t1) * (t0 - t1)
								Dim t3 As Double = 2 * t0 * t1
								Dim t4 As Double = t0 * t2 - t1 * t3
								Dim t5 As Double = t0 * t3 + t1 * t2
								Power.R = t4 * z1.R - t5 * z1.I
								Power.I = t4 * z1.I + t5 * z1.R
							End If
						Case -8, 8
							If (z1.I = 0) Then
								Dim t0 As Double = (z1.R * z1.R)
								t0 *= t0
								Power.R = t0 * t0
								Power.I = 0
							Else
								Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
								Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
								Dim t2 As Double = (t0 + t1) * (t0 - t1)
								Dim t3 As Double = 2 * t0 * t1
								Power.R = (t2 + t3) * (t2 - t3)
								Power.I = 2 * t2 * t3
							End If
						Case -9, 9
							If (z1.I = 0) Then
								Dim t0 As Double = (z1.R * z1.R)
								t0 *= t0
								Power.R = t0 * t0 * z1.R
								Power.I = 0
							Else
								Dim t0 As Double = (z1.R + z1.I) * (z1.R - z1.I) ' z_real^2 - z_imag^2
								Dim t1 As Double = 2 * z1.R * z1.I ' 2 * z_real * z_imag
								Dim t2 As Double = (t0 + t1) * (t0 - t1)
								Dim t3 As Double = 2 * t0 * t1
								Dim t4 As Double = (t2 + t3) * (t2 - t3)
								Dim t5 As Double = 2 * t2 * t3
								Power.R = t4 * z1.R - t5 * z1.I
								Power.I = t4 * z1.I + t5 * z1.R
							End If
					End Select

					If (pow < 0) Then
						z1 = Power

						If (z1.I = 0) Then
							If (z1.R = 0) Then
								Power = ComplexConstants.ComplexInfinity
							Else
								Power.R = 1 / z1.R
								Power.I = 0
							End If
						Else
							Dim t0 As Double = z1.R * z1.R + z1.I * z1.I
							Power.R = z1.R / t0
							Power.I = -z1.I / t0
						End If
					End If

					Exit Function
				ElseIf (z1.I = 0 AndAlso z1.R > 0) Then
					Power.R = z1.R ^ z2.R
					Power.I = 0
					Exit Function
				End If
			End If

			Dim magnitude As Double
			Dim angle As Double

			' For a real exponent x on any other base, |z|^x comes from the squared modulus and
			' the angle is Arg(z)*x.
			If (z2.I = 0) Then
				angle = z1.R * z1.R + z1.I * z1.I
				magnitude = angle ^ (0.5 * z2.R)
				angle = Atan2(z1.I, z1.R) * z2.R
			Else
				' For a complex exponent, z^w = exp(w*log z). magnitude first holds Log|z|, the
				' real part of log z.
				magnitude = 0.5 * Math.Log(z1.R * z1.R + z1.I * z1.I)
				angle = Atan2(z1.I, z1.R)
				Dim t0 As Double

				' t0 must be computed before angle is overwritten, because both read the old
				' angle. For i^i, log i = (Pi/2)i, so t0 = -Pi/2 and the angle is 0, giving about
				' 0.2079.
				t0 = z2.R * magnitude - z2.I * angle
				angle = z2.R * angle + z2.I * magnitude
				' Above m_ExpMax, Math.Exp would exceed Double.MaxValue, so infinity is set
				' directly.
				If (t0 > m_ExpMax) Then
					magnitude = Double.PositiveInfinity
				Else
					magnitude = Math.Exp(t0)
				End If
			End If

			Dim cos_angle, sin_angle As Double
			If (angle < -m_TrigMax OrElse angle > m_TrigMax) Then
				cos_angle = 1
				sin_angle = 0
			Else
				cos_angle = Math.Cos(angle)
				sin_angle = Math.Sin(angle)
			End If

			Power.R = magnitude * cos_angle
			Power.I = magnitude * sin_angle
		End Function

		Public Shared Function Root(ByVal z1 As ComplexNumber, ByVal power As Integer, ByVal index As Integer) As ComplexNumber
			' An invalid power or index returns ComplexConstants.ComplexZero instead of throwing.
			If power <= 0 Then
				Return ComplexConstants.ComplexZero
			End If
			' index chooses one of the power distinct roots, numbered 0 to power - 1.
			If index < 0 OrElse index >= power Then
				Return ComplexConstants.ComplexZero
			End If
			If power = 1 Then
				Return z1
			End If

			Dim t, t1, t2, t3 As Double

			t = Math.Sqrt(z1.R * z1.R + z1.I * z1.I)

			Dim rec_pow As Double = 1 / power

			' For a zero input every root is zero, which also skips Atan2 and 0^rec_pow.
			If (t = 0) Then
				Root.R = 0
				Root.I = 0
			Else
				t1 = Atan2(z1.I, z1.R)
				t2 = t ^ rec_pow
				' Each index adds 2*Pi to the angle before dividing by power. Root(-8, 3, 0) has
				' magnitude 2 and angle Pi/3, about 1+1.732i; index 1 gives angle Pi, about -2.
				t3 = (t1 + index * 2 * PI) * rec_pow

				Dim CosT3 As ComplexNumber
				If (t3 < -m_TrigMax OrElse t3 > m_TrigMax) Then
					CosT3.R = 1
					CosT3.I = 0
				Else
					CosT3.R = Math.Cos(t3)
					CosT3.I = Math.Sin(t3)
				End If

				Root.R = t2 * CosT3.R
				Root.I = t2 * CosT3.I
			End If
		End Function

		''' <summary>
		''' Finds the square root of a complex number.
		''' </summary>
		''' <param name="z1">The complex base.</param>
		''' <returns>The square root.</returns>
		''' <remarks>
		''' Discovered that "(r ^ 0.5) * Cos(0.5 * theta)" could be simplified by
		''' drawing a right triangle, using Pythagoraus Theorem for the hypotenuse
		''' based on the perpendicular and base of the old triangle.
		''' </remarks>
		Public Shared Function Sqrt(ByVal z1 As ComplexNumber) As ComplexNumber
			' Non-negative reals use the real root. Negative reals go through the general path and
			' land on the positive imaginary axis, so Sqrt(-4) = 0+2i.
			If (z1.I = 0 AndAlso z1.R >= 0) Then
				Sqrt.R = Math.Sqrt(z1.R)
				Sqrt.I = 0
			Else
				' Half-angle form: p = sqrt((|z|+R)/2) and q = sqrt((|z|-R)/2), both non-negative.
				' For Sqrt(3+4i), |z| = 5, p = 2 and q = 1, giving 2+i.
				Dim modulus As Double = Math.Sqrt(z1.R * z1.R + z1.I * z1.I)
				Dim p As Double = Math.Sqrt((modulus + z1.R) * 0.5)
				Dim q As Double = Math.Sqrt((modulus - z1.R) * 0.5)

				' This following is ESSENTIAL - it keeps the result on the
				' correct side of the slash - which is a feature of the root
				' function.
				If z1.I < 0 Then
					q = -q
				End If

				Sqrt.R = p
				Sqrt.I = q
			End If
		End Function

		''' <summary>
		''' Finds the reciprocal of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The reciprocal.</returns>
		Public Shared Function Recip(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t1 As Double

			' Zero returns ComplexConstants.ComplexInfinity, and a real input keeps the imaginary
			' part exactly zero. Otherwise the result is conj(z)/|z|^2.
			If (z1.I = 0) Then
				If (z1.R = 0) Then
					Recip = ComplexConstants.ComplexInfinity
				Else
					Recip.R = 1 / z1.R
					Recip.I = 0

				End If
			Else
				t1 = z1.R * z1.R + z1.I * z1.I
				Recip.R = z1.R / t1
				Recip.I = -z1.I / t1
			End If
		End Function

		''' <summary>
		''' Finds the conjugate of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The conjugate.</returns>
		Public Shared Function Conj(ByVal z1 As ComplexNumber) As ComplexNumber
			z1.I = -z1.I
			Conj = z1
		End Function


		''' <summary>
		''' Negates complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The negated number.</returns>
		Public Shared Function Negate(ByVal z1 As ComplexNumber) As ComplexNumber
			z1.R = -z1.R
			z1.I = -z1.I
			Negate = z1
		End Function

		''' <summary>
		''' Returns cos(Theta) + i * sin(Theta).
		''' </summary>
		''' <param name="r0">The Theta base.</param>
		''' <returns>cos(Theta) + i * sin(Theta).</returns>
		''' <remarks>  Math.Sin(1e-000018) = 1.0E-18.</remarks>
		Public Shared Function Cis(ByVal r0 As Double) As ComplexNumber
			If (r0 < -m_TrigMax OrElse r0 > m_TrigMax) Then
				Cis.R = 1
				Cis.I = 0
			Else
				Cis.R = Math.Cos(r0)
				Cis.I = Math.Sin(r0)
			End If
		End Function

		''' <summary>
		''' Returns Exp(i * z1).
		''' </summary>
		''' <param name="z1">The Theta base.</param>
		''' <returns>cos(Theta) + i * sin(Theta).</returns>
		Public Shared Function Cis(ByVal z1 As ComplexNumber) As ComplexNumber
			' This builds i*z = -I + iR, so the result is Exp(i*z). Cis(0+1i) = Exp(-1), about
			' 0.3679.
			Dim t1 As Double = z1.R
			z1.R = -z1.I
			z1.I = t1
			Cis = Exp(z1)
		End Function

		''' <summary>
		''' Finds the exponential of a complex number.
		''' </summary>
		''' <param name="z1">The complex number (base).</param>
		''' <returns>The exponential.</returns>
		''' <remarks>
		''' Java's 2147483648 (Integer.MAX_VALUE, or 2 ^ 31) trig limit
		''' should be changed to -/+1000000000000000000 (1E18, or 2 ^ 60)
		''' due to 4:3 mismatched resolution (since 92666 * Pi = 291155.83...
		''' approximately 1.34M less than 2^31, while 306783378 * Pi =
		''' 963623106.4 is approximately 1.38M more than 2^31.
		'''
		''' And Sin(1e-000018) = 1.0E-18.
		''' </remarks>
		Public Shared Function Exp(ByVal z1 As ComplexNumber) As ComplexNumber
			' A real input keeps the imaginary part exactly zero, so callers such as Sigmoid still
			' reach the real shortcuts that test I = 0.
			If (z1.I = 0) Then
				If (z1.R > m_ExpMax) Then
					Exp.R = Double.PositiveInfinity
				Else
					Exp.R = Math.Exp(z1.R)
				End If

				Exp.I = 0
			Else
				Dim t1 As Double ' Exp

				If (z1.R > m_ExpMax) Then
					t1 = Double.PositiveInfinity
				Else
					t1 = Math.Exp(z1.R)
				End If

				Dim CosZNI, SinZNI As Double

				If (z1.I < -m_TrigMax OrElse z1.I > m_TrigMax) Then
					CosZNI = 1
					SinZNI = 0
				Else
					CosZNI = Math.Cos(z1.I)
					SinZNI = Math.Sin(z1.I)
				End If

				Exp.R = t1 * CosZNI
				Exp.I = t1 * SinZNI
			End If
		End Function

		''' <summary>
		''' Natural log of complex number - (Same as Java).
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The natural log.</returns>
		Public Shared Function Log(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t1 As Double ' x * x + y * y

			' Positive reals take the real log with the imaginary part exactly zero. Zero returns
			' ComplexConstants.ComplexInfinity.
			If (z1.I = 0 AndAlso z1.R > 0) Then
				Log.R = Math.Log(z1.R)
				Log.I = 0
			Else
				t1 = z1.R * z1.R + z1.I * z1.I

				If (t1 = 0) Then
					Log = ComplexConstants.ComplexInfinity
				Else
					' 0.5*Log(R^2+I^2) equals Log|z| without a square root. The imaginary part is
					' Arg(z) in (-Pi, Pi], so Log(-1) = 0+Pi*i.
					Log.R = 0.5 * Math.Log(t1)
					Log.I = Atan2(z1.I, z1.R)
				End If
			End If
		End Function

		''' <summary>
		''' Returns the sine of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The sine.</returns>
		''' <remarks>
		''' Math.Sin(1e-000018) = 1.0E-18.
		''' </remarks>
		Public Shared Function Sin(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim CosZR, SinZR As Double
			Dim t0 As Double

			If (z1.I = 0) Then
				' A real angle beyond m_TrigMax gives a sine of zero.
				If (z1.R < -m_TrigMax OrElse z1.R > m_TrigMax) Then
					Sin.R = 0
				Else
					Sin.R = Math.Sin(z1.R)
				End If

				Sin.I = 0
			Else
				If (z1.R < -m_TrigMax OrElse z1.R > m_TrigMax) Then
					CosZR = 1
					SinZR = 0
				Else
					CosZR = Math.Cos(z1.R)
					SinZR = Math.Sin(z1.R)
				End If

				If (z1.I > m_ExpMax) Then
					t0 = Double.PositiveInfinity
				Else
					t0 = Math.Exp(z1.I)
				End If

				t0 *= 0.5
				If (t0 = 0) Then
					Sin = ComplexConstants.ComplexInfinity
				Else
					Dim t1 As Double = 0.25 / t0

					' sin(x+iy) = sin x cosh y + i cos x sinh y. Sin(0+1i) gives about 0+1.1752i.
					Sin.R = (t0 + t1) * SinZR
					Sin.I = (t0 - t1) * CosZR
				End If
			End If
		End Function

		''' <summary>
		''' Returns the cosecant of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The cosecant (1 / Sin).</returns>
		''' <remarks>
		''' <p>
		'''  Math.Sin(1e-000018) = 1.0E-18.
		''' </p>
		''' </remarks>
		Public Shared Function Csc(ByVal z1 As ComplexNumber) As ComplexNumber
			Csc = Sin(z1)

			Dim t1 As Double = Csc.R * Csc.R + Csc.I * Csc.I
			If t1 = 0 Then
				Csc = ComplexConstants.ComplexInfinity
			Else
				Csc.R /= t1
				Csc.I /= -t1
			End If
		End Function

		Public Shared Function Covers(ByVal z1 As ComplexNumber) As ComplexNumber
			' Returns 1 - sin z; Hacovers halves the same value.
			Covers = Sin(z1)
			Covers.R = 1 - Covers.R
			Covers.I = -Covers.I
		End Function

		Public Shared Function Hacovers(ByVal z1 As ComplexNumber) As ComplexNumber
			Hacovers = Sin(z1)
			Hacovers.R = (1 - Hacovers.R) * 0.5
			Hacovers.I = -Hacovers.I * 0.5
		End Function

		''' <summary>
		''' Returns the sinus cardinal of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The sinus cardinal.
		'''  </returns>
		''' <remarks>
		''' <p>
		'''  Math.Sin(1e-000018) = 1.0E-18.
		''' </p>
		''' </remarks>
		Public Shared Function Sinc(ByVal z1 As ComplexNumber) As ComplexNumber
			Sinc = Sin(z1)

			Dim t1 As ComplexNumber = Sinc
			Dim t2 As ComplexNumber = z1


			' z = 0 returns the limit 1 instead of dividing 0 by 0. A zero sine returns zero
			' directly. Otherwise sin(z)/z uses the same scaled division as Divide.
			If (t2.R = 0 AndAlso t2.I = 0) Then
				Sinc.R = 1
				Sinc.I = 0
			ElseIf (t1.R = 0 AndAlso t1.I = 0) Then
				Sinc.R = 0
				Sinc.I = 0
			ElseIf (Math.Abs(t2.R) < Math.Abs(t2.I)) Then
				Dim t0 As Double = t2.R / t2.I
				Dim t3 As Double = t2.I + t0 * t2.R

				Sinc.R = (t1.R * t0 + t1.I) / t3
				Sinc.I = (t1.I * t0 - t1.R) / t3
			Else
				Dim t0 As Double = t2.I / t2.R
				Dim t3 As Double = t2.R + t0 * t2.I

				Sinc.R = (t1.R + t1.I * t0) / t3
				Sinc.I = (t1.I - t1.R * t0) / t3
			End If
		End Function


		''' <summary>
		''' Returns the cosine of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The cosine.
		'''  </returns>
		''' <remarks>
		''' From Java v1.1.8.
		''' </remarks>
		Public Shared Function Cos(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim CosZR, SinZR As Double
			Dim t1 As Double

			If (z1.I = 0) Then
				If (z1.R < -m_TrigMax OrElse z1.R > m_TrigMax) Then
					' A real angle beyond m_TrigMax gives a cosine of one.
					Cos.R = 1
				Else
					Cos.R = Math.Cos(z1.R)
				End If

				Cos.I = 0
			Else
				If (z1.R < -m_TrigMax OrElse z1.R > m_TrigMax) Then
					CosZR = 1
					SinZR = 0
				Else
					CosZR = Math.Cos(z1.R)
					SinZR = Math.Sin(z1.R)
				End If

				If (z1.I > m_ExpMax) Then
					t1 = Double.PositiveInfinity
				Else
					t1 = Math.Exp(z1.I)
				End If

				t1 *= 0.5
				If (t1 = 0) Then
					Cos = ComplexConstants.ComplexInfinity
				Else
					Dim t2 As Double = 0.25 / t1

					Cos.R = (t1 + t2) * CosZR
					' cos(x+iy) = cos x cosh y - i sin x sinh y, and t2 - t1 is -sinh y.
					Cos.I = (t2 - t1) * SinZR
				End If
			End If
		End Function

		''' <summary>
		''' Returns the secant of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The secant (1 / Cos).</returns>
		Public Shared Function Sec(ByVal z1 As ComplexNumber) As ComplexNumber
			Sec = Cos(z1)

			' Same reciprocal as Csc, applied to the cosine.
			Dim t1 As Double = Sec.R * Sec.R + Sec.I * Sec.I
			If t1 = 0 Then
				Sec = ComplexConstants.ComplexInfinity

			Else
				Sec.R /= t1
				Sec.I /= -t1

			End If
		End Function

		Public Shared Function Versin(ByVal z1 As ComplexNumber) As ComplexNumber
			' Returns 1 - cos z; Haversin halves the same value.
			Versin = Cos(z1)
			Versin.R = 1 - Versin.R
			Versin.I = -Versin.I
		End Function

		Public Shared Function Haversin(ByVal z1 As ComplexNumber) As ComplexNumber
			Haversin = Cos(z1)
			Haversin.R = (1 - Haversin.R) * 0.5
			Haversin.I = -Haversin.I * 0.5
		End Function

		''' <summary>
		''' Tangent of complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The tangent.
		''' </returns>
		''' <remarks>
		''' From Java v1.1.8.
		''' </remarks>
		Public Shared Function Tan(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0, CosZR, SinZR As Double

			If (z1.I = 0) Then
				If (z1.R < -m_TrigMax OrElse z1.R > m_TrigMax) Then
					CosZR = 1
					SinZR = 0
				Else
					CosZR = Math.Cos(z1.R)
					SinZR = Math.Sin(z1.R)
				End If

				' Only an exactly zero cosine is caught. Math.Cos(Pi/2) is about 6.1E-17, so tan
				' near Pi/2 is large but finite.
				If (CosZR = 0) Then
					Tan = ComplexConstants.ComplexInfinity
				Else
					Tan.R = SinZR / CosZR
					Tan.I = 0
				End If
			Else
				If (z1.R < -m_TrigMax OrElse z1.R > m_TrigMax) Then
					CosZR = 1
					SinZR = 0
				Else
					CosZR = Math.Cos(z1.R)
					SinZR = Math.Sin(z1.R)
				End If

				If (z1.I > m_ExpMax) Then
					t0 = Double.PositiveInfinity
				Else
					t0 = Math.Exp(z1.I)
				End If

				t0 *= 0.5
				If (t0 = 0) Then
					Tan = ComplexConstants.ComplexInfinity
				Else
					Dim t1 As Double = 0.25 / t0
					Dim sin_z, cos_z As ComplexNumber

					' Calculate sin(z).
					sin_z.R = (t0 + t1) * SinZR
					sin_z.I = (t0 - t1) * CosZR

					' Calculate cos(z).
					cos_z.R = (t0 + t1) * CosZR
					cos_z.I = (t1 - t0) * SinZR

					' tan z = sin z * conj(cos z) / |cos z|^2, with both built from the same pair
					' of exponentials.
					t0 = cos_z.R * cos_z.R + cos_z.I * cos_z.I

					If (t0 = 0) Then
						Tan = ComplexConstants.ComplexInfinity
					Else
						Tan.R = (sin_z.R * cos_z.R + sin_z.I * cos_z.I) / t0
						Tan.I = (sin_z.I * cos_z.R - sin_z.R * cos_z.I) / t0
					End If
				End If
			End If
		End Function

		''' <summary>
		''' Returns the tangent cardinal of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The tangent cardinal.
		'''  </returns>
		''' <remarks>
		''' <p>
		'''  Math.Sin(1e-000018) = 1.0E-18.
		''' </p>
		''' </remarks>
		Public Shared Function Tanc(ByVal z1 As ComplexNumber) As ComplexNumber
			Tanc = Tan(z1)

			Dim t1 As ComplexNumber = Tanc
			Dim t2 As ComplexNumber = z1


			' Same zero handling and division as Sinc, applied to the tangent.
			If (t2.R = 0 AndAlso t2.I = 0) Then
				Tanc.R = 1
				Tanc.I = 0
			ElseIf (t1.R = 0 AndAlso t1.I = 0) Then
				Tanc.R = 0
				Tanc.I = 0
			ElseIf (Math.Abs(t2.R) < Math.Abs(t2.I)) Then
				Dim t0 As Double = t2.R / t2.I
				Dim t3 As Double = t2.I + t0 * t2.R

				Tanc.R = (t1.R * t0 + t1.I) / t3
				Tanc.I = (t1.I * t0 - t1.R) / t3
			Else
				Dim t0 As Double = t2.I / t2.R
				Dim t3 As Double = t2.R + t0 * t2.I

				Tanc.R = (t1.R + t1.I * t0) / t3
				Tanc.I = (t1.I - t1.R * t0) / t3
			End If
		End Function

		''' <summary>
		''' Cotangent of complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The cotangent (1 / Tan).</returns>
		''' <remarks>
		''' From Java v1.1.8.
		''' </remarks>
		Public Shared Function Cot(ByVal z1 As ComplexNumber) As ComplexNumber
			Cot = Tan(z1)

			' Same reciprocal as Csc, applied to the tangent.
			Dim t1 As Double = Cot.R * Cot.R + Cot.I * Cot.I
			If t1 = 0 Then
				Cot = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
			Else
				Cot.R /= t1
				Cot.I /= -t1
			End If
		End Function

		''' <summary>
		''' Hyperbolic sine of complex number. - (Same as Java).
		''' </summary>
		''' <param name="z1">The complex number (base).</param>
		''' <returns>The hyperbolic sine.
		''' </returns>
		''' <remarks>http://mathworld.wolfram.com/HyperbolicSine.html.
		''' </remarks>
		Public Shared Function Sinh(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0 As Double, CosZI, SinZI As Double

			If (z1.I = 0) Then
				If (z1.R < -m_TrigMax) Then
					Sinh.R = Double.NegativeInfinity
				ElseIf (z1.R > m_TrigMax) Then
					Sinh.R = Double.PositiveInfinity
				Else
					Sinh.R = Math.Sinh(z1.R)
				End If

				Sinh.I = 0
			Else
				If (z1.I < -m_TrigMax OrElse z1.I > m_TrigMax) Then
					CosZI = 1
					SinZI = 0
				Else
					CosZI = Math.Cos(z1.I)
					SinZI = Math.Sin(z1.I)
				End If

				If (z1.R > m_ExpMax) Then
					t0 = Double.PositiveInfinity
				Else
					t0 = Math.Exp(z1.R)
				End If

				t0 *= 0.5
				' t0 is zero only when Math.Exp underflows, for R below about -745.
				If (t0 = 0) Then
					Sinh = ComplexConstants.ComplexInfinity
				Else
					Dim t1 As Double = 0.25 / t0

					' sinh(x+iy) = sinh x cos y + i cosh x sin y, where t0 = e^x/2 and t1 =
					' e^-x/2.
					Sinh.R = (t0 - t1) * CosZI
					Sinh.I = (t0 + t1) * SinZI
				End If
			End If
		End Function

		''' <summary>
		''' Hyperbolic cosecant of complex number.
		''' </summary>
		''' <param name="z1">The complex number (base).</param>
		''' <returns>The csch, 1 / sinh.
		''' </returns>
		''' <remarks>http://mathworld.wolfram.com/HyperbolicCosecant.html.
		''' </remarks>
		Public Shared Function Csch(ByVal z1 As ComplexNumber) As ComplexNumber
			Csch = Sinh(z1)

			' Same reciprocal as Csc, applied to the hyperbolic sine.
			Dim t1 As Double = Csch.R * Csch.R + Csch.I * Csch.I
			If t1 = 0 Then
				Csch = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
			Else
				Csch.R /= t1
				Csch.I /= -t1
			End If
		End Function

		Public Shared Function Coversh(ByVal z1 As ComplexNumber) As ComplexNumber
			' Returns 1 - sinh z; Hacoversh halves the same value.
			Coversh = Sinh(z1)
			Coversh.R = 1 - Coversh.R
			Coversh.I = -Coversh.I
		End Function

		Public Shared Function Hacoversh(ByVal z1 As ComplexNumber) As ComplexNumber
			Hacoversh = Sinh(z1)
			Hacoversh.R = (1 - Hacoversh.R) * 0.5
			Hacoversh.I = -Hacoversh.I * 0.5
		End Function

		''' <summary>
		''' Returns the hyperbolic sinus cardinal of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The sinus cardinal.
		'''  </returns>
		''' <remarks>
		''' <p>
		'''  Math.Sin(1e-000018) = 1.0E-18.
		''' </p>
		''' </remarks>
		Public Shared Function Sinhc(ByVal z1 As ComplexNumber) As ComplexNumber
			Sinhc = Sinh(z1)

			Dim t1 As ComplexNumber = Sinhc
			Dim t2 As ComplexNumber = z1


			' Same zero handling and division as Sinc, applied to the hyperbolic sine.
			If (t2.R = 0 AndAlso t2.I = 0) Then
				Sinhc.R = 1
				Sinhc.I = 0
			ElseIf (t1.R = 0 AndAlso t1.I = 0) Then
				Sinhc.R = 0
				Sinhc.I = 0
			ElseIf (Math.Abs(t2.R) < Math.Abs(t2.I)) Then
				Dim t0 As Double = t2.R / t2.I
				Dim t3 As Double = t2.I + t0 * t2.R

				Sinhc.R = (t1.R * t0 + t1.I) / t3
				Sinhc.I = (t1.I * t0 - t1.R) / t3
			Else
				Dim t0 As Double = t2.I / t2.R
				Dim t3 As Double = t2.R + t0 * t2.I

				Sinhc.R = (t1.R + t1.I * t0) / t3
				Sinhc.I = (t1.I - t1.R * t0) / t3
			End If
		End Function

		''' <summary>
		''' Hyperbolic cosine of complex number.
		''' </summary>
		''' <param name="z1">The complex number (base).</param>
		''' <returns>The hyperbolic cosine.
		''' </returns>
		''' <remarks>
		''' From Java v1.1.8.
		''' http://mathworld.wolfram.com/HyperbolicCosine.html.
		''' </remarks>
		Public Shared Function Cosh(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0 As Double, CosZI, SinZI As Double

			If (z1.I = 0) Then
				If (z1.R < -m_TrigMax OrElse z1.R > m_TrigMax) Then
					Cosh.R = Double.PositiveInfinity
				Else
					Cosh.R = Math.Cosh(z1.R)
				End If

				Cosh.I = 0
			Else
				If (z1.I < -m_TrigMax OrElse z1.I > m_TrigMax) Then
					CosZI = 1
					SinZI = 0
				Else
					CosZI = Math.Cos(z1.I)
					SinZI = Math.Sin(z1.I)
				End If

				If (z1.R > m_ExpMax) Then
					t0 = Double.PositiveInfinity
				Else
					t0 = Math.Exp(z1.R)
				End If

				t0 *= 0.5
				If (t0 = 0) Then
					Cosh = ComplexConstants.ComplexInfinity
				Else
					Dim t1 As Double = 0.25 / t0

					' cosh(x+iy) = cosh x cos y + i sinh x sin y.
					Cosh.R = (t0 + t1) * CosZI
					Cosh.I = (t0 - t1) * SinZI
				End If
			End If
		End Function

		''' <summary>
		''' Hyperbolic secant of complex number.
		''' </summary>
		''' <param name="z1">The complex number (base).</param>
		''' <returns>The sech, 1 / cosh.
		''' </returns>
		''' <remarks>
		''' From Java v1.1.8.
		''' http://mathworld.wolfram.com/HyperbolicSecant.html.
		''' </remarks>
		Public Shared Function Sech(ByVal z1 As ComplexNumber) As ComplexNumber
			Sech = Cosh(z1)

			' Same reciprocal as Csc, applied to the hyperbolic cosine.
			Dim t1 As Double = Sech.R * Sech.R + Sech.I * Sech.I
			If t1 = 0 Then
				Sech = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
			Else
				Sech.R /= t1
				Sech.I /= -t1
			End If
		End Function

		Public Shared Function Versinh(ByVal z1 As ComplexNumber) As ComplexNumber
			' Returns 1 - cosh z; Haversinh halves the same value.
			Versinh = Cosh(z1)
			Versinh.R = 1 - Versinh.R
			Versinh.I = -Versinh.I
		End Function

		Public Shared Function Haversinh(ByVal z1 As ComplexNumber) As ComplexNumber
			Haversinh = Cosh(z1)
			Haversinh.R = (1 - Haversinh.R) * 0.5
			Haversinh.I = -Haversinh.I * 0.5
		End Function

		''' <summary>
		''' Hyperbolic tangent of complex number.
		''' </summary>
		''' <param name="z1">The complex number (base).</param>
		''' <returns>The tanh.
		''' </returns>
		''' <remarks>
		''' From Java v1.1.8.
		''' http://mathworld.wolfram.com/HyperbolicTangent.html.
		''' </remarks>
		Public Shared Function Tanh(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0, CosZI, SinZI As Double

			If (z1.I = 0) Then
				' Real inputs beyond m_TrigMax clamp to -1 or 1.
				If (z1.R < -m_TrigMax) Then
					Tanh.R = -1
					Tanh.I = 0
				ElseIf (z1.R > m_TrigMax) Then
					Tanh.R = 1
					Tanh.I = 0
				Else
					' In this branch, CosZI and SinZI hold cosh and sinh of the real input.
					CosZI = Math.Cosh(z1.R)
					SinZI = Math.Sinh(z1.R)

					If (CosZI = 0) Then
						Tanh = ComplexConstants.ComplexInfinity
					Else
						Tanh.R = SinZI / CosZI
						Tanh.I = 0
					End If
				End If
			Else
				If (z1.I < -m_TrigMax OrElse z1.I > m_TrigMax) Then
					CosZI = 1
					SinZI = 0
				Else
					CosZI = Math.Cos(z1.I)
					SinZI = Math.Sin(z1.I)
				End If

				If (z1.R > m_ExpMax) Then
					t0 = Double.PositiveInfinity
				Else
					t0 = Math.Exp(z1.R)
				End If

				t0 *= 0.5
				If (t0 = 0) Then
					Tanh = ComplexConstants.ComplexInfinity
				Else
					Dim t1 As Double = 0.25 / t0
					Dim sinh_z As ComplexNumber
					Dim cosh_z As ComplexNumber

					' Calculate sinh(z).
					sinh_z.R = (t0 - t1) * CosZI
					sinh_z.I = (t0 + t1) * SinZI

					' Calculate cosh(z).
					cosh_z.R = (t0 + t1) * CosZI
					cosh_z.I = (t0 - t1) * SinZI

					' Divide sinh(z) by cosh(z).
					t0 = cosh_z.R * cosh_z.R + cosh_z.I * cosh_z.I
					If t0 = 0 Then
						Tanh = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
					Else
						Tanh.R = (sinh_z.R * cosh_z.R + sinh_z.I * cosh_z.I) / t0
						Tanh.I = (sinh_z.I * cosh_z.R - sinh_z.R * cosh_z.I) / t0
					End If
				End If
			End If
		End Function

		''' <summary>
		''' Returns the hyperbolic tangent cardinal of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The tangent cardinal.
		'''  </returns>
		''' <remarks>
		''' <p>
		'''  Math.Sin(1e-000018) = 1.0E-18.
		''' </p>
		''' </remarks>
		Public Shared Function Tanhc(ByVal z1 As ComplexNumber) As ComplexNumber
			Tanhc = Tanh(z1)

			Dim t1 As ComplexNumber = Tanhc
			Dim t2 As ComplexNumber = z1

			' Same zero handling and division as Sinc, applied to the hyperbolic tangent.
			If (t2.R = 0 AndAlso t2.I = 0) Then
				Tanhc.R = 1
				Tanhc.I = 0
			ElseIf (t1.R = 0 AndAlso t1.I = 0) Then
				Tanhc.R = 0
				Tanhc.I = 0
			ElseIf (Math.Abs(t2.R) < Math.Abs(t2.I)) Then
				Dim t0 As Double = t2.R / t2.I
				Dim t3 As Double = t2.I + t0 * t2.R

				Tanhc.R = (t1.R * t0 + t1.I) / t3
				Tanhc.I = (t1.I * t0 - t1.R) / t3
			Else
				Dim t0 As Double = t2.I / t2.R
				Dim t3 As Double = t2.R + t0 * t2.I

				Tanhc.R = (t1.R + t1.I * t0) / t3
				Tanhc.I = (t1.I - t1.R * t0) / t3
			End If
		End Function

		''' <summary>
		''' Hyperbolic cotangent of complex number.
		''' </summary>
		''' <param name="z1">The complex number (base).</param>
		''' <returns>The coth, 1 / tanh.
		''' </returns>
		''' <remarks>
		''' From Java v1.1.8.
		''' http://mathworld.wolfram.com/HyperbolicCotangent.html.
		''' </remarks>
		Public Shared Function Coth(ByVal z1 As ComplexNumber) As ComplexNumber
			Coth = Tanh(z1)

			' Same reciprocal as Csc, applied to the hyperbolic tangent.
			Dim t1 As Double = Coth.R * Coth.R + Coth.I * Coth.I
			If t1 = 0 Then
				Coth = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
			Else
				Coth.R /= t1
				Coth.I /= -t1
			End If
		End Function

		''' <summary>
		''' Returns the inverse of the sine of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The inverse sine.
		''' </returns>
		''' <remarks>
		''' From Abramowitz and Stegun: 4.4.26, and http://mathworld.wolfram.com/InverseSine.html.
		''' </remarks>
		Public Shared Function Asin(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0 As Double
			Dim t8, t9, t4 As ComplexNumber

			' 1 - z^2
			t8.R = 1 - (z1.R + z1.I) * (z1.R - z1.I)
			t8.I = -2 * z1.R * z1.I

			' The next lines take the principal square root of 1 - z^2 by the same half-angle
			' method as Sqrt.
			t0 = Math.Sqrt(t8.R * t8.R + t8.I * t8.I)

			' Square root of 1 - z^2
			t4.R = Math.Sqrt((t0 + t8.R) * 0.5)
			t4.I = Math.Sqrt((t0 - t8.R) * 0.5)

			If (t8.I < 0) Then
				t4.I = -t4.I
			End If

			' t9 = sqrt(1 - z^2) + i*z, and asin z = -i*log(t9). So the real part is Arg(t9) and
			' the imaginary part is -Log|t9|.
			t9.R = t4.R - z1.I
			t9.I = t4.I + z1.R

			t0 = t9.R * t9.R + t9.I * t9.I
			If t0 = 0 Then
				Asin = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
			Else
				Asin.I = -0.5 * Math.Log(t0)
				Asin.R = Math.Atan2(t9.I, t9.R)
			End If
		End Function

		''' <summary>
		''' Determines the inverse of the cosine of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The inverse cosine.
		''' </returns>
		''' <remarks>
		''' From Abramowitz and Stegun: 4.4.26, and http://mathworld.wolfram.com/InverseCosine.html.
		''' </remarks>
		Public Shared Function Acos(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0 As Double
			Dim t8, t9, t4 As ComplexNumber

			' 1 - z^2
			t8.R = 1 - (z1.R + z1.I) * (z1.R - z1.I)
			t8.I = -2 * z1.R * z1.I

			t0 = Math.Sqrt(t8.R * t8.R + t8.I * t8.I)

			' Square root of 1 - z^2
			t4.R = Math.Sqrt((t0 + t8.R) * 0.5)
			t4.I = Math.Sqrt((t0 - t8.R) * 0.5)

			If (t8.I < 0) Then
				t4.I = -t4.I
			End If

			t9.R = t4.R - z1.I
			t9.I = t4.I + z1.R

			t0 = t9.R * t9.R + t9.I * t9.I
			If t0 = 0 Then
				Acos = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
			Else
				' acos z = Pi/2 - asin z, reusing the same t9. Arg lies in (-Pi, Pi], so the real
				' part starts in [-Pi/2, 3Pi/2), and values above Pi are moved down by 2*Pi.
				' Acos(0) gives t9 = 1 and the result Pi/2+0i.
				Acos.R = 0.5 * PI - Math.Atan2(t9.I, t9.R)
				Acos.I = 0.5 * Math.Log(t0)
				If (Acos.R > PI) Then
					Acos.R -= 2 * PI
				End If
			End If
		End Function

		''' <summary>
		''' Determines the inverse of the tangent of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The inverse tangent.
		''' </returns>
		''' <remarks>
		''' From Abramowitz and Stegun: 4.4.26, and http://mathworld.wolfram.com/InverseTangent.html.
		''' </remarks>
		Public Shared Function Atan(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0, t1, t3 As Double
			Dim t4, t5, t6 As ComplexNumber

			' t5 = 1 - i*z and t6 = 1 + i*z. atan z = (i/2)*log(t5/t6), which gives real part
			' -Arg/2 and imaginary part Log|t5/t6|/2.
			t5.R = 1 + z1.I
			t5.I = -z1.R
			t6.R = 1 - z1.I
			t6.I = z1.R

			t0 = t6.R
			t1 = t6.I
			If (t0 < 0) Then
				t0 = -t0
			End If
			If (t1 < 0) Then
				t1 = -t1
			End If

			' t6 is zero only at z = i, and that input returns ComplexConstants.ComplexInfinity.
			If (t0 = 0 AndAlso t1 = 0) Then
				Atan = ComplexConstants.ComplexInfinity
			Else
				If (t0 < t1) Then
					t0 = t6.R / t6.I
					t1 = t6.I + t0 * t6.R

					t4.R = (t5.R * t0 + t5.I) / t1
					t4.I = (t5.I * t0 - t5.R) / t1
				Else
					t0 = t6.I / t6.R
					t1 = t6.R + t0 * t6.I

					t4.R = (t5.R + t5.I * t0) / t1
					t4.I = (t5.I - t5.R * t0) / t1
				End If

				t3 = t4.R * t4.R + t4.I * t4.I
				' The quotient is zero only at z = -i, which returns
				' ComplexConstants.ComplexInfinity.
				If t3 = 0 Then
					Atan = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
				Else
					Atan.R = -0.5 * Math.Atan2(t4.I, t4.R)
					Atan.I = 0.25 * Math.Log(t3)
				End If
			End If
		End Function

		''' <summary>
		''' Returns the inverse of the secant of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Asec, ArcSecant.
		''' </returns>
		''' <remarks>
		''' Java math.complex from jafama.
		''' </remarks>
		Public Shared Function Asec(ByVal z1 As ComplexNumber) As ComplexNumber
			' A zero input reaches Acos as whatever Recip returns,
			' ComplexConstants.ComplexInfinity.
			Asec = Acos(Recip(z1))
		End Function

		''' <summary>
		''' Returns the inverse of the cosecant of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Acsc, ArcCosecant.
		''' </returns>
		''' <remarks>
		''' Java math.complex from jafama.
		''' </remarks>
		Public Shared Function Acsc(ByVal z1 As ComplexNumber) As ComplexNumber
			Acsc = Asin(Recip(z1))
		End Function

		''' <summary>
		''' Returns the inverse of the cotangent of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Acot, ArcCotangent.
		''' </returns>
		''' <remarks>
		''' Java math.complex from jafama.
		''' </remarks>
		Public Shared Function Acot(ByVal z1 As ComplexNumber) As ComplexNumber
			Acot = Atan(Recip(z1))
		End Function

		''' <summary>
		''' Returns the inverse of the hyperbolic sine of a complex number. Java routine from Jafama.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Asinh, ArcHyperbolicSine.</returns>
		Public Shared Function Asinh(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim c0 As ComplexNumber
			Dim t0 As Double
			Dim t3 As ComplexNumber
			Dim t4 As ComplexNumber

			' Take the square root of: 1 + z^2
			c0.R = (z1.R + z1.I) * (z1.R - z1.I) + 1
			c0.I = 2 * z1.R * z1.I

			t0 = Math.Sqrt(c0.R * c0.R + c0.I * c0.I)

			t4.R = Math.Sqrt((t0 + c0.R) * 0.5)
			t4.I = Math.Sqrt((t0 - c0.R) * 0.5)

			If (c0.I < 0) Then
				t4.I = -t4.I
			End If

			' asinh z = log(z + sqrt(z^2 + 1)), and t3 is that sum. Asinh(0) gives t3 = 1 and the
			' result 0.
			t3.R = t4.R + z1.R
			t3.I = t4.I + z1.I

			t0 = t3.R * t3.R + t3.I * t3.I
			If t0 = 0 Then
				Asinh = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
			Else
				Asinh.R = 0.5 * Math.Log(t0)
				Asinh.I = Math.Atan2(t3.I, t3.R)
			End If
		End Function

		''' <summary>
		''' Returns the inverse of the hyperbolic cosine of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Acosh, ArcHyperbolicCosine.</returns>
		''' <remarks>
		''' Java math.complex from jafama.
		''' </remarks>
		Public Shared Function Acosh(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim c1, t4, t5 As ComplexNumber
			Dim t0 As Double

			' Find the Square Root of : z^2 - 1
			c1.R = (z1.R + z1.I) * (z1.R - z1.I) - 1
			c1.I = 2 * z1.R * z1.I

			t0 = Math.Sqrt(c1.R * c1.R + c1.I * c1.I)

			t4.R = Math.Sqrt((t0 + c1.R) * 0.5)
			t4.I = Math.Sqrt((t0 - c1.R) * 0.5)

			If (c1.I < 0) Then
				t4.I = -t4.I
			End If

			' acosh z = log(z + sqrt(z^2 - 1)), using one half-angle square root of z^2 - 1.
			' Acosh(1) gives t5 = 1 and the result 0.
			t5.R = t4.R + z1.R
			t5.I = t4.I + z1.I

			t0 = t5.R * t5.R + t5.I * t5.I
			If t0 = 0 Then
				Acosh = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
			Else
				Acosh.R = 0.5 * Math.Log(t0)
				Acosh.I = Math.Atan2(t5.I, t5.R)
			End If
		End Function

		''' <summary>
		''' Returns the inverse of the hyperbolic tangent of a complex number. Java routine from Jafama.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Atanh, ArcHyperbolicTangent.</returns>
		Public Shared Function Atanh(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim c0, c1, c2 As ComplexNumber
			Dim t0, t1, t2 As Double

			c0.R = 1 + z1.R
			c0.I = z1.I
			c1.R = 1 - z1.R
			c1.I = -z1.I
			c2 = c1
			t0 = c2.R
			t1 = c2.I
			If (t0 < 0) Then
				t0 = -t0
			End If
			If (t1 < 0) Then
				t1 = -t1
			End If
			' c2 becomes (1+z)/(1-z) by the scaled division, and atanh z = log(c2)/2. At z = 1 the
			' denominator is zero and the result is ComplexConstants.ComplexInfinity. At z = -1, c2 is
			' zero and the result is ComplexConstants.ComplexInfinity.
			If (t0 = 0 AndAlso t1 = 0) Then
				Atanh = ComplexConstants.ComplexInfinity
			Else
				If (t0 < t1) Then
					t0 = c2.R / c2.I
					t1 = c2.I + t0 * c2.R
					c2.R = (c0.R * t0 + c0.I) / t1
					c2.I = (c0.I * t0 - c0.R) / t1
				Else
					t0 = c2.I / c2.R
					t1 = c2.R + t0 * c2.I
					c2.R = (c0.R + c0.I * t0) / t1
					c2.I = (c0.I - c0.R * t0) / t1
				End If
				t2 = c2.R * c2.R + c2.I * c2.I
				If t2 = 0 Then
					Atanh = ComplexConstants.ComplexInfinity ' 1 / 0 -> infinity
				Else
					' 0.25*Log(|c2|^2) is Log|c2|/2.
					Atanh.R = 0.25 * Math.Log(t2)
					Atanh.I = 0.5 * Math.Atan2(c2.I, c2.R)
				End If
			End If
		End Function

		''' <summary>
		''' Returns the inverse of the hyperbolic secant of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Asech, ArcHyperbolicSecant.
		''' </returns>
		''' <remarks>
		''' Converted from Java math.complex from jafama.
		''' </remarks>
		Public Shared Function Asech(ByVal z1 As ComplexNumber) As ComplexNumber
			Asech = Acosh(Recip(z1))
		End Function

		''' <summary>
		''' Returns the inverse of the hyperbolic cosecant of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Acsch, ArcHyperbolicCosecant.
		''' </returns>
		''' <remarks>
		''' Converted from Java math.complex from jafama.
		''' </remarks>
		Public Shared Function Acsch(ByVal z1 As ComplexNumber) As ComplexNumber
			Acsch = Asinh(Recip(z1))
		End Function

		''' <summary>
		''' Returns the inverse of the hyperbolic cotangent of a complex number.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>The Acoth, ArcHyperbolicCotangent.
		''' </returns>
		''' <remarks>
		''' Converted from Java math.complex from jafama.
		''' </remarks>
		Public Shared Function Acoth(ByVal z1 As ComplexNumber) As ComplexNumber
			Acoth = Atanh(Recip(z1))
		End Function

		''' <summary>
		''' Inverse hyperbolic sine computed through Asin.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>Inverse hyperbolic sine.</returns>
		Public Shared Function Arsh(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t1 As ComplexNumber
			' asinh z = -i*asin(i*z). t1 is i*z, and multiplying by -i swaps the parts and negates
			' the new imaginary part.
			t1.R = -z1.I
			t1.I = z1.R
			z1 = Asin(t1)

			Dim Result As ComplexNumber
			Result.R = z1.I
			Result.I = -z1.R

			Return Result
		End Function

		Public Shared Function Arch(ByVal z1 As ComplexNumber) As ComplexNumber
			z1 = Acos(z1)

			Dim Result As ComplexNumber
			' The result is i*acos z.
			Result.R = -z1.I
			Result.I = z1.R

			Return Result
		End Function

		Public Shared Function Arth(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t1 As ComplexNumber
			' atanh z = -i*atan(i*z), with the same part swap as Arsh.
			t1.R = -z1.I
			t1.I = z1.R
			z1 = Atan(t1)

			Dim Result As ComplexNumber
			Result.R = z1.I
			Result.I = -z1.R

			Return Result
		End Function

		Public Shared Function Sigmoid(ByVal z1 As ComplexNumber) As ComplexNumber
			' Computes 1/(1 + e^-z), so Sigmoid(0) = 0.5. Where the sum is exactly zero, Recip
			' returns ComplexConstants.ComplexInfinity.
			z1.R = -z1.R
			z1.I = -z1.I
			z1 = Exp(z1)
			z1.R += 1

			Return Recip(z1)
		End Function

		Public Shared Function Logit(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0 As ComplexNumber
			' Computes log(z/(1 - z)), so Logit(0.5) = Log(1) = 0.
			t0.R = 1 - z1.R
			t0.I = -z1.I
			Return Log(Divide(z1, t0))
		End Function

		''' <summary>
		''' Returns Exp(z1) - 1.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>Exp(z1) - 1.</returns>
		Public Shared Function Expm1(ByVal z1 As ComplexNumber) As ComplexNumber
			z1 = Exp(z1)
			z1.R -= 1
			Return z1
		End Function

		''' <summary>
		''' Returns Log(1 + z1).
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>Log(1 + z1).</returns>
		Public Shared Function Log1p(ByVal z1 As ComplexNumber) As ComplexNumber
			' z = -1 becomes zero, and Log returns ComplexConstants.ComplexInfinity.
			z1.R += 1
			Return Log(z1)
		End Function

		Public Shared Function Bifurcate(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0 As ComplexNumber
			' Computes z*(1 - z), so Bifurcate(0.5) = 0.25.
			t0.R = 1 - z1.R
			t0.I = -z1.I
			Bifurcate.R = z1.R * t0.R - z1.I * t0.I
			Bifurcate.I = z1.R * t0.I + z1.I * t0.R
		End Function

		Public Shared Function Cardioid(ByVal z1 As ComplexNumber) As ComplexNumber
			' Computes z + z^2/2, so Cardioid(1) = 1.5.
			Cardioid.R = (z1.R + z1.I) * (z1.R - z1.I)
			Cardioid.I = 2 * z1.R * z1.I
			Cardioid.R = z1.R + 0.5 * Cardioid.R
			Cardioid.I = z1.I + 0.5 * Cardioid.I
		End Function

		''' <summary>
		''' Returns the convex of a complex number, z / (1 - z). Same routine as in Fractint.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>A complex number.
		''' </returns>
		Public Shared Function Convex(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t0 As Double
			Dim t1, t2 As Double
			Dim t3 As ComplexNumber

			' The denominator is 1 - z, divided with the same branches as Divide. z = 1 returns
			' ComplexConstants.ComplexInfinity.
			t3.R = 1 - z1.R
			t3.I = -z1.I

			t0 = t3.I
			If t0 = 0 Then
				If (t3.R = 0) Then
					Return ComplexConstants.ComplexInfinity
				End If
				Convex.R = z1.R / t3.R
				If z1.I = 0 Then
					Convex.I = 0
				Else
					Convex.I = z1.I / t3.R
				End If
			Else
				If (t3.R = 0) Then
					Convex.R = z1.I / t3.I
					Convex.I = -z1.R / t3.I
				Else
					t1 = t3.R
					t2 = t3.I
					If (t1 < 0) Then
						t1 = -t1
					End If
					If (t2 < 0) Then
						t2 = -t2
					End If
					If (t1 < t2) Then
						t1 = t3.R / t3.I
						t2 = t3.I + t1 * t3.R
						Convex.R = (z1.R * t1 + z1.I) / t2
						Convex.I = (z1.I * t1 - z1.R) / t2
					Else
						t1 = t3.I / t3.R
						t2 = t3.R + t1 * t3.I
						Convex.R = (z1.R + z1.I * t1) / t2
						Convex.I = (z1.I - z1.R * t1) / t2
					End If
				End If
			End If
		End Function

		''' <summary>
		''' Returns the Cayley transform of a number, (z - i) / (z + i). Same routine as in Fractint.
		''' </summary>
		''' <param name="z0">The complex number.</param>
		''' <returns>A complex number.
		''' </returns>
		Public Shared Function Cayley(ByVal z0 As ComplexNumber) As ComplexNumber
			Dim t0 As Double
			Dim t1, t2 As Double
			Dim t3, t4 As ComplexNumber

			' t4 = z - i and t3 = z + i, so Cayley(0) = -1. z = -i returns
			' ComplexConstants.ComplexInfinity.
			t4.R = z0.R
			t4.I = z0.I - 1

			t3.R = z0.R
			t3.I = z0.I + 1

			t0 = t3.I
			If t0 = 0 Then
				If (t3.R = 0) Then
					Return ComplexConstants.ComplexInfinity
				End If
				Cayley.R = t4.R / t3.R
				If t4.I = 0 Then
					Cayley.I = 0
				Else
					Cayley.I = t4.I / t3.R
				End If
			Else
				If (t3.R = 0) Then
					Cayley.R = t4.I / t3.I
					Cayley.I = -t4.R / t3.I
				Else
					t1 = t3.R
					t2 = t3.I
					If (t1 < 0) Then
						t1 = -t1
					End If
					If (t2 < 0) Then
						t2 = -t2
					End If
					If (t1 < t2) Then
						t1 = t3.R / t3.I
						t2 = t3.I + t1 * t3.R
						Cayley.R = (t4.R * t1 + t4.I) / t2
						Cayley.I = (t4.I * t1 - t4.R) / t2
					Else
						t1 = t3.I / t3.R
						t2 = t3.R + t1 * t3.I
						Cayley.R = (t4.R + t4.I * t1) / t2
						Cayley.I = (t4.I - t4.R * t1) / t2
					End If
				End If
			End If
		End Function

		''' <summary>
		''' Returns the Poisson transform of a number, (1 + z) / (1 - z). Same routine as in Fractint.
		''' </summary>
		''' <param name="z0">The complex number.</param>
		''' <returns>A complex number.
		''' </returns>
		Public Shared Function Poisson(ByVal z0 As ComplexNumber) As ComplexNumber
			Dim t0 As Double
			Dim t1, t2 As Double
			Dim t3, t4 As ComplexNumber

			' t4 = 1 + z and t3 = 1 - z, so Poisson(0) = 1. z = 1 returns
			' ComplexConstants.ComplexInfinity.
			t4.R = 1 + z0.R
			t4.I = z0.I

			t3.R = 1 - z0.R
			t3.I = -z0.I

			t0 = t3.I
			If t0 = 0 Then
				If (t3.R = 0) Then
					Return ComplexConstants.ComplexInfinity
				End If
				Poisson.R = t4.R / t3.R
				If t4.I = 0 Then
					Poisson.I = 0
				Else
					Poisson.I = t4.I / t3.R
				End If
			Else
				If (t3.R = 0) Then
					Poisson.R = t4.I / t3.I
					Poisson.I = -t4.R / t3.I
				Else
					t1 = t3.R
					t2 = t3.I
					If (t1 < 0) Then
						t1 = -t1
					End If
					If (t2 < 0) Then
						t2 = -t2
					End If
					If (t1 < t2) Then
						t1 = t3.R / t3.I
						t2 = t3.I + t1 * t3.R
						Poisson.R = (t4.R * t1 + t4.I) / t2
						Poisson.I = (t4.I * t1 - t4.R) / t2
					Else
						t1 = t3.I / t3.R
						t2 = t3.R + t1 * t3.I
						Poisson.R = (t4.R + t4.I * t1) / t2
						Poisson.I = (t4.I - t4.R * t1) / t2
					End If
				End If
			End If
		End Function

#Region "Airfoil Fractals"

		''' <summary>
		''' Returns the Airfoil Number of a number, z + 1 / z. Same routine as in Fractint.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>A complex number.</returns>
		Public Shared Function Airfoil(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t1 As Double
			Dim t2 As ComplexNumber

			' 1/z is computed inline. A zero input makes t2 ComplexConstants.ComplexInfinity,
			' which is then added to z.
			If (z1.I = 0) Then
				If (z1.R = 0) Then
					t2 = ComplexConstants.ComplexInfinity
				Else
					t2.R = 1 / z1.R
					t2.I = 0
				End If
			Else
				t1 = z1.R * z1.R + z1.I * z1.I
				t2.R = z1.R / t1
				t2.I = -z1.I / t1
			End If

			Dim t3 As ComplexNumber
			t3.R = z1.R + t2.R
			t3.I = z1.I + t2.I

			Return t3
		End Function

		''' <summary>
		''' Returns the Airfoil Number of a number, z - 1 / z. Same routine as in Fractint.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>A complex number.</returns>
		Public Shared Function Airfoil2(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim t1 As Double
			Dim t2 As ComplexNumber

			' Same inline 1/z as Airfoil, subtracted instead of added.
			If (z1.I = 0) Then
				If (z1.R = 0) Then
					t2 = ComplexConstants.ComplexInfinity
				Else
					t2.R = 1 / z1.R
					t2.I = 0
				End If
			Else
				t1 = z1.R * z1.R + z1.I * z1.I
				t2.R = z1.R / t1
				t2.I = -z1.I / t1
			End If

			Dim t3 As ComplexNumber
			t3.R = z1.R - t2.R
			t3.I = z1.I - t2.I

			Return t3
		End Function

		''' <summary>
		''' Returns the Bipole Number of a number. Same routine as in Fractint.
		''' </summary>
		''' <param name="z0">The complex number.</param>
		''' <returns>A complex number.
		''' </returns>
		Public Shared Function Bipole(ByVal z0 As ComplexNumber) As ComplexNumber
			Dim t1 As Double
			Dim t2, t3, t4 As ComplexNumber

			' Computes 1/(z+1) + 1/(z-1), so Bipole(0) = 1 + (-1) = 0. An input of exactly 1 or -1
			' puts ComplexConstants.ComplexInfinity into the sum.
			t4.R = z0.R + 1
			t4.I = z0.I

			If (t4.I = 0) Then
				If (t4.R = 0) Then
					t2 = ComplexConstants.ComplexInfinity
				Else
					t2.R = 1 / t4.R
					t2.I = 0
				End If
			Else
				t1 = t4.R * t4.R + t4.I * t4.I

				t2.R = t4.R / t1
				t2.I = -t4.I / t1
			End If

			t4.R = z0.R - 1
			t4.I = z0.I
			If (t4.I = 0) Then
				If (t4.R = 0) Then
					t3 = ComplexConstants.ComplexInfinity
				Else
					t3.R = 1 / t4.R
					t3.I = 0
				End If
			Else
				t1 = t4.R * t4.R + t4.I * t4.I

				t3.R = t4.R / t1
				t3.I = -t4.I / t1
			End If

			t4.R = t2.R + t3.R
			t4.I = t2.I + t3.I

			Return t4
		End Function

		''' <summary>
		''' Returns the Dipole Number of a number. Same routine as in Fractint.
		''' </summary>
		''' <param name="z0">The complex number.</param>
		''' <returns>A complex number.
		''' </returns>
		Public Shared Function Dipole(ByVal z0 As ComplexNumber) As ComplexNumber
			Dim t1 As Double
			Dim t2, t3, t4 As ComplexNumber

			' Computes 1/(z+1) - 1/(z-1), so Dipole(0) = 2. Poles are at 1 and -1, as in Bipole.
			t4.R = z0.R + 1
			t4.I = z0.I

			If (t4.I = 0) Then
				If (t4.R = 0) Then
					t2 = ComplexConstants.ComplexInfinity
				Else
					t2.R = 1 / t4.R
					t2.I = 0
				End If
			Else
				t1 = t4.R * t4.R + t4.I * t4.I

				t2.R = t4.R / t1
				t2.I = -t4.I / t1
			End If

			t4.R = z0.R - 1
			t4.I = z0.I
			If (t4.I = 0) Then
				If (t4.R = 0) Then
					t3 = ComplexConstants.ComplexInfinity
				Else
					t3.R = 1 / t4.R
					t3.I = 0
				End If
			Else
				t1 = t4.R * t4.R + t4.I * t4.I

				t3.R = t4.R / t1
				t3.I = -t4.I / t1
			End If

			t4.R = t2.R - t3.R
			t4.I = t2.I - t3.I

			Return t4
		End Function

#End Region

#Region "Gudermann's Function"

		Public Shared Function Gudermannian(ByVal z1 As ComplexNumber) As ComplexNumber
			' Computes 2*atan(tanh(z/2)). The halving and doubling must stay on either side of the
			' call.
			z1.R *= 0.5
			z1.I *= 0.5
			z1 = Atan(Tanh(z1))
			z1.R *= 2
			z1.I *= 2

			Return z1
		End Function

		Public Shared Function AGudermannian(ByVal z1 As ComplexNumber) As ComplexNumber
			' Computes 2*atanh(tan(z/2)).
			z1.R *= 0.5
			z1.I *= 0.5
			z1 = Atanh(Tan(z1))
			z1.R *= 2
			z1.I *= 2

			Return z1
		End Function

#End Region

#Region "Polar Analogy"
		''' <summary>
		''' Convert rectangular coordinates to polar coordinates.
		''' </summary>
		''' <param name="z1">The complex number.</param>
		''' <returns>A complex number.</returns>
		Public Shared Function ComplexToPolar(ByVal z1 As ComplexNumber) As ComplexNumber
			ComplexToPolar.R = Math.Sqrt((z1.R * z1.R) + (z1.I * z1.I))
			ComplexToPolar.I = Math.Atan2(z1.I, z1.R)
			Return ComplexToPolar
		End Function

		''' <summary>
		''' Convert polar coordinates to rectangular coordinates.
		''' </summary>
		''' <param name="z1">The complex number in polar representation.</param>
		''' <returns>The complex number in rectangular coordinates.</returns>
		Public Shared Function PolarToComplex(ByVal z1 As ComplexNumber) As ComplexNumber
			Dim CosZI, SinZI As Double

			If (z1.I < -m_TrigMax OrElse z1.I > m_TrigMax) Then
				CosZI = 1
				SinZI = 0
			Else
				CosZI = Math.Cos(z1.I)
				SinZI = Math.Sin(z1.I)
			End If

			' R = 2 and I = Pi/2 give about 1.2E-16+2i.
			PolarToComplex.R = z1.R * CosZI
			PolarToComplex.I = z1.R * SinZI
			Return PolarToComplex
		End Function

#End Region

	End Structure

End Namespace
