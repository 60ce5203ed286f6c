' Declares one contract whose implementers supply only a title string.
Namespace MiveNex.FractalTools

  Public Interface IComplexExprOwner
    Function Title() As String
  End Interface

End Namespace
