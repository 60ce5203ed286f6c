' Reduces a complex number to one real value, chosen by the Type enum, and resolves those types
' from their names. TypeDescriptors lists the names in enum order, which lets Lookup turn a
' matching index straight into a Type.
Imports MiveNex.Geometry
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class CoordinateFunction
	Public Enum Type
		Abs
		CoordX
		CoordY
		CoordAddXY
		CoordSubXY
		CoordSubYX
		CoordMulXY
		CoordDivXY
		CoordDivYX
	End Enum

	Public Shared Function TypeDescriptors() As String()
		' The Static array is built on the first call and the same array object is returned each
		' time, so a caller that modifies it changes later lookups.
		Static names() As String
		If names Is Nothing Then
			names = New String() {"Abs", _
								  "CoordX", _
								  "CoordY", _
								  "CoordAddXY", _
								  "CoordSubXY", _
								  "CoordSubYX", _
								  "CoordMulXY", _
								  "CoordDivXY", _
								  "CoordDivYX"}
		End If
		Return names
	End Function

	Public Shared Function Lookup(ByVal name As String) As Type
		Dim names() As String = TypeDescriptors()
		Dim i As Integer
		For i = 0 To names.Length - 1
			If CommonTools.StringMatch(name, names(i)) Then Return CType(i, Type)
		Next
		' Unmatched names fall back to Abs rather than failing.
		Return Type.Abs
	End Function

	Public Shared Function Apply(ByVal f As Type, ByRef z As ComplexNumber) As Double
		Select Case f
			Case Type.Abs : Return Math.Sqrt(z.R * z.R + z.I * z.I)
			Case Type.CoordX : Return z.R
			Case Type.CoordY : Return z.I
			Case Type.CoordAddXY : Return z.R + z.I
			Case Type.CoordSubXY : Return z.R - z.I
			Case Type.CoordSubYX : Return z.I - z.R
			Case Type.CoordMulXY : Return z.R * z.I
			Case Type.CoordDivXY
				' A zero divisor gives an infinity whose sign follows the numerator; a zero
				' numerator lands on NegativeInfinity. For example, z = (0,0) gives -Infinity.
				If z.I = 0 Then
					If z.R > 0 Then
						Return [Double].PositiveInfinity
					Else
						Return [Double].NegativeInfinity
					End If
				Else
					Return z.R / z.I
				End If
			Case Type.CoordDivYX
				If z.R = 0 Then
					If z.I > 0 Then
						Return [Double].PositiveInfinity
					Else
						Return [Double].NegativeInfinity
					End If
				Else
					Return z.I / z.R
				End If
		End Select
	End Function
End Class
End Namespace
