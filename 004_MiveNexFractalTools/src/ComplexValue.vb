' Holds a complex expression as text together with its evaluated value. The constructor with a
' string, Copy and both Reset overloads all re-run Evaluate, so Data and the validity flag follow
' the text. Equality compares only the text.
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
Partial Public Class ComplexValue
	Implements ICloneable
	Public Expr As String
	Public Data As ComplexNumber
	''' <summary>
	''' A single evaluator is shared by every ComplexValue instance.
	''' </summary>
	Private Shared m_ComplexExpr As New ComplexExpr

	Private m_IsValid As Boolean

	Public Sub New()
	End Sub

	Public Sub New(ByVal expr As String)
		Me.Expr = expr
		Evaluate()
	End Sub

	Public Sub Copy(ByVal source As ComplexValue)
		Expr = source.Expr
		Evaluate()
	End Sub

	Public Function Clone() As ComplexValue
		Dim target As New ComplexValue
		target.Copy(Me)
		Return target
	End Function

	Private Function ICLoneable_Clone() As Object Implements ICloneable.Clone
		Return Clone()
	End Function

	Public Overloads Function Equals(ByVal target As ComplexValue) As Boolean
		' Two values with the same number but differently written expressions compare unequal,
		' since Data is not consulted.
		Return Expr = target.Expr
	End Function

	Public Sub Reset(ByVal s As String)
		Me.Expr = s
		Evaluate()
	End Sub

	Public Sub Reset(ByVal v As ComplexNumber)
		Me.Expr = v.ToString()
		Evaluate()
	End Sub

	Public Function IsValid() As Boolean
		Return m_IsValid
	End Function

	''' <summary>
	''' An expression that does not compile leaves Data as it was and IsValid False.
	''' </summary>
	Private Sub Evaluate()
		m_IsValid = m_ComplexExpr.Evaluate(Expr, Data)
	End Sub

End Class
End Namespace
