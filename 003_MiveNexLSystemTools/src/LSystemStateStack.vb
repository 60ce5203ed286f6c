''' <summary>
''' Top is the live state. PushState saves a clone of it and PopState restores the latest clone.
''' Error 999 is raised beyond 257 saved states or when popping an empty stack.
''' </summary>
Public Class LSystemStateStack

    Public Top As LSystemState

    Private Const m_StackMax As Integer = 256

    Private m_Stack(m_StackMax) As LSystemState

    Private m_StackCount As Integer

    Public Sub New(ByVal display As ILSystemDisplay, ByVal countAngles As Integer)
        Top = New LSystemState(display, New LSystemAngleTable(countAngles))
        m_StackCount = 0
    End Sub

    Public Sub PushState()
        If m_StackCount > m_StackMax Then Err.Raise(999, "LSystem", "Error: state stack overflow")
        m_Stack(m_StackCount) = Top.Clone()
        m_StackCount += 1
    End Sub

    Public Sub PopState()
        If m_StackCount = 0 Then Err.Raise(999, "LSystem", "Syntax error: unmatched ']'")
        m_StackCount -= 1
        Top = m_Stack(m_StackCount)
    End Sub

End Class
