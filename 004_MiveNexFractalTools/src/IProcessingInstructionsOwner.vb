' Declares what a processing-instructions owner supplies: owner type, name, data and help path.
Namespace MiveNex.FractalTools
  Public Interface IProcessingInstructionsOwner
    Function Type() As ProcessingInstructions.OwnerType
    Function Name() As String
    Function Data() As Object
    Function HelpPath() As String
  End Interface
End Namespace
