''' <summary>
''' Defines the command objects CreateSystemCommands builds, each storing the value parsed from its
''' token and acting on the LSystemStateStack when ProcessCommands executes it. Drawing, turning,
''' scaling and color commands act on stateStack.Top, while the bracket commands push or pop the
''' stack itself. Symbol() is the key ProcessCommands uses to look up a rewrite rule: the draw and
''' move commands return the index of their letter, so a rule for f, g, d or m can replace them
''' during expansion. Every other non-letter command returns 26.
''' </summary>
Public Class LSysCmd_ChangeColor
    Implements ILSystemCommand

    ''' <summary>
    ''' Absolute color index parsed from the digits after "C" or "c".
    ''' </summary>
    Private m_ColorIndex As Int32

    Sub New(ByVal colorIndex As Int32)

        m_ColorIndex = colorIndex

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.ChangeColor(m_ColorIndex)

    End Sub

    ''' <summary>
    ''' This value is shared by every non-letter command and is the key ProcessCommands uses when
    ''' checking for a rule.
    ''' </summary>
    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_DecrementColor
    Implements ILSystemCommand

    ''' <summary>
    ''' Amount parsed from the digits after "&gt;".
    ''' </summary>
    Private m_ColorDelta As Int32

    Sub New(ByVal colorDelta As Int32)

        m_ColorDelta = colorDelta

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.DecrementColor(m_ColorDelta)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_DrawByAngle
    Implements ILSystemCommand

    Private m_Symbol As Int32

    Sub New()

        ' Keyed to the letter d, so a rule for d is what ProcessCommands looks up before executing
        ' this command.
        m_Symbol = LSystemSymbols.Index("d"c)

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        ' The first flag is True for the two draw commands and False for the two move commands;
        ' the second is True for the By-Index pair and False for the By-Angle pair.
        stateStack.Top.MoveForward(True, False)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return m_Symbol
    End Function

End Class

Public Class LSysCmd_DrawByIndex
    Implements ILSystemCommand

    Private m_Symbol As Int32

    Sub New()

        m_Symbol = LSystemSymbols.Index("f"c)

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.MoveForward(True, True)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return m_Symbol
    End Function

End Class

Public Class LSysCmd_IncrementColor
    Implements ILSystemCommand

    ''' <summary>
    ''' Amount parsed from the digits after "&lt;".
    ''' </summary>
    Private m_ColorDelta As Int32

    Sub New(ByVal colorDelta As Int32)

        m_ColorDelta = colorDelta

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.IncrementColor(m_ColorDelta)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_MoveByAngle
    Implements ILSystemCommand

    Private m_Symbol As Int32

    Sub New()

        m_Symbol = LSystemSymbols.Index("m"c)

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.MoveForward(False, False)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return m_Symbol
    End Function

End Class

Public Class LSysCmd_MoveByIndex
    Implements ILSystemCommand

    Private m_Symbol As Int32

    Sub New()

        m_Symbol = LSystemSymbols.Index("g"c)

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.MoveForward(False, True)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return m_Symbol
    End Function

End Class

Public Class LSysCmd_PopState
    Implements ILSystemCommand

    Sub New()

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        ' Acts on the stack itself rather than on Top; it is created for "]".
        stateStack.PopState()

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_PushState
    Implements ILSystemCommand

    Sub New()

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        ' Created for "[" and paired with LSysCmd_PopState by the bracket syntax.
        stateStack.PushState()

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_Reverse
    Implements ILSystemCommand

    Sub New()

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        ' Created for "!"; it carries no value.
        stateStack.Top.ReverseDirection()

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_RotateL
    Implements ILSystemCommand

    ''' <summary>
    ''' Angle parsed as a decimal number straight after the backslash.
    ''' </summary>
    Private m_Angle As Double

    Sub New(ByVal angle As Double)

        m_Angle = angle

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        ' The flag passed to Rotate is False for the backslash command and True for the slash
        ' command.
        stateStack.Top.Rotate(m_Angle, False)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_RotateR
    Implements ILSystemCommand

    Private m_Angle As Double

    Sub New(ByVal angle As Double)

        m_Angle = angle

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.Rotate(m_Angle, True)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_ScaleBy
    Implements ILSystemCommand

    Private m_Rate As Double

    Sub New(ByVal rate As Double)

        m_Rate = rate

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.ScaleBy(m_Rate)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_Symbol
    Implements ILSystemCommand

    Private m_Symbol As Int32

    Sub New(ByVal symbol As Char)

        m_Symbol = LSystemSymbols.Index(symbol)

    End Sub

    ''' <summary>
    ''' Does nothing when executed: a letter without a drawing meaning has an effect only when a
    ''' rule expands it, and at the depth limit it is skipped.
    ''' </summary>
    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return m_Symbol
    End Function

End Class

Public Class LSysCmd_Turn180
    Implements ILSystemCommand

    Sub New()

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        ' Created for "|"; it takes no count.
        stateStack.Top.Turn180()

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_TurnL
    Implements ILSystemCommand

    ''' <summary>
    ''' Count from the digits before "+", 1 when none were given.
    ''' </summary>
    Private m_Count As Int32

    Sub New(ByVal count As Int32)

        m_Count = count

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        ' The direction flag is False for "+" and True for "-"; both pass the same count through.
        stateStack.Top.Turn(False, m_Count)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class

Public Class LSysCmd_TurnR
    Implements ILSystemCommand

    Private m_Count As Int32

    Sub New(ByVal count As Int32)

        m_Count = count

    End Sub

    Public Sub Execute(ByVal stateStack As LSystemStateStack) _
        Implements ILSystemCommand.Execute

        stateStack.Top.Turn(True, m_Count)

    End Sub

    Public Function Symbol() As Int32 Implements ILSystemCommand.Symbol
        Return 26
    End Function

End Class
