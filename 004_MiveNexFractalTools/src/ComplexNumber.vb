Option Strict Off
Imports System.Math

Namespace MiveNex.FractalTools
	''' <summary>
	''' Represents a structure that contains routines used for general complex (and double) number arithmetic.
	''' </summary>
	Partial Public Structure ComplexNumber
		Implements System.IFormattable

#Region "Attributes"

		''' <summary>
		''' Extremely large number; if Exp(m_ExpMax) is greater than this, it'll overload a double.
		''' </summary>
		''' <remarks></remarks>
		Private Const m_ExpMax As Double = 709.782712893
		''' <summary>
		''' Sin and Cos return 0 when the angle becomes greater than +/- 1000000000000000000. Use 1E18.
		''' </summary>
		''' <remarks> Math.Sin(1e-000018) = 1.0E-18.</remarks>
		Private Const m_TrigMax As Double = 1000000000000000000

#End Region

		''' <summary>
		''' Public mutable fields. Because this is a structure, assignment copies both parts, so the
		''' shared functions can change their ByVal parameters without touching the caller's value.
		''' </summary>
		Public R As Double
		Public I As Double

		''' <summary>
		''' Constructor for a complex number.
		''' </summary>
		''' <param name="r">The real component.</param>
		''' <param name="i">The imaginary component.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal r As Double, ByVal i As Double)
			Me.R = r
			Me.I = i
		End Sub

		''' <summary>
		''' Constructor for a complex number.
		''' </summary>
		''' <param name="p">The point to transform into C.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal p As Geometry.PointR)
			Me.R = p.X
			Me.I = p.Y
		End Sub

		''' <summary>
		''' Converts a complex number to a string.
		''' </summary>
		''' <returns>A string representation.</returns>
		Public Overrides Function ToString() As String
			' Zero parts are dropped, so 0+0i prints as "0" and 0+2i prints as "2i".
			If I = 0 Then
				Return String.Format("{0}", R.ToString())
			ElseIf R = 0 Then
				Return String.Format("{0}i", I.ToString())
			ElseIf I > 0 Then
				Return String.Format("{0}+{1}i", R.ToString(), I.ToString())
			Else
				' The sign comes from printing -I, so 3-2i does not come out as 3+-2i.
				Return String.Format("{0}-{1}i", R.ToString(), (-I).ToString())
			End If
		End Function

		''' <summary>
		''' Creates and returns a string representation of this complex number.
		''' </summary>
		''' <param name="format">A format string containing formatting instructions. </param>
		''' <param name="formatProvider">An <see cref="T:System.IFormatProvider"></see> providing
		''' specific formatting instructions. </param>
		''' <remarks>
		''' This implementation allows you to use any particular alpha characters. Assumes that
		''' the alpha characters are the same for both real and imaginary part of a complex number.
		''' </remarks>
		''' <returns>A string representation.</returns>
		Public Overloads Function ToString(ByVal format As String, ByVal formatProvider As IFormatProvider) As String _
			 Implements IFormattable.ToString
			' A null or empty format uses the general ("G") form in the given culture. Otherwise the
			' format is spliced into a composite format string, so one that String.Format rejects
			' throws FormatException, and the Catch turns that into the plain form.
			If format Is Nothing OrElse format.Length = 0 Then
				format = "G"
			End If
			Try
				If I = 0 Then
					Return String.Format(formatProvider, "{0:" & format & "}", R)
				ElseIf R = 0 Then
					Return String.Format(formatProvider, "{0:" & format & "}i", I)
				ElseIf I > 0 Then
					Return String.Format(formatProvider, "{0:" & format & "}+{1:" & format & "}i", R, I)
				Else
					Return String.Format(formatProvider, "{0:" & format & "}-{1:" & format & "}i", R, (-I))
				End If
			Catch
				Return Me.ToString()
			End Try
		End Function

		''' <summary>
		''' Test for equality with another complex number.
		''' </summary>
		''' <param name="target">An object of complex number type to test for equality against.</param>
		''' <returns>Whether or not it's equal.</returns>
		Public Function [Equals](ByVal target As ComplexNumber) As Boolean
			' Exact comparison with no tolerance. A NaN component never compares equal, so such a
			' value is not equal to itself.
			If R <> target.R OrElse I <> target.I Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Test for equality with a double.
		''' </summary>
		''' <param name="target">A double to test for equality against.</param>
		''' <returns>Whether or not it's equal.</returns>
		Public Function [Equals](ByVal target As Double) As Boolean
			' Equal to a double only when the imaginary part is exactly zero.
			If R <> target OrElse I <> 0 Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Test for infinity.
		''' </summary>
		''' <returns>Whether or not one of the components is infinite.</returns>
		Public Function IsInfinity() As Boolean
			' True when either component is infinite, even if the other is NaN.
			If Not Double.IsInfinity(R) AndAlso Not Double.IsInfinity(I) Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Test for NaN (Not a Number).
		''' </summary>
		''' <returns>Whether or not one of the components isn't a number.</returns>
		Public Function IsNaN() As Boolean
			' True when either component is NaN, even if the other is finite or infinite.
			If Not Double.IsNaN(R) AndAlso Not Double.IsNaN(I) Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Converts a complex number to a point where x is Re(z) and Y is Im(z).
		''' </summary>
		''' <returns>A <see cref="T:MiveNex.Geometry.PointR"></see> (the real value equivalent of the complex value).</returns>
		Public Function ToPointR() As Geometry.PointR
			Dim p As Geometry.PointR
			p.X = R
			p.Y = I

			Return p
		End Function

		Public Shared Operator -(ByVal z As ComplexNumber) As ComplexNumber
			Return Negate(z)
		End Operator

		Public Shared Operator *(ByVal z1 As ComplexNumber, ByVal z2 As ComplexNumber) As ComplexNumber
			Return Multiply(z1, z2)
		End Operator
	End Structure
End Namespace
