''' <summary>
''' A command that is applied to the state stack and identified by an integer symbol.
''' </summary>
Public Interface ILSystemCommand

    Sub Execute(ByVal stateStack As LSystemStateStack)

    Function Symbol() As Integer

End Interface
