' Holds the drawing state: position, segment size, heading and color. The heading exists in two
' forms: a table index changed by Turn and Turn180, and a degree value changed by Rotate.
' MoveForward uses one of them on each call and forwards drawing to the shared display.
Imports MiveNex.Geometry

Public Class LSystemState
    'The current state of the graphic processed by L-System commands.

    Private m_Display As ILSystemDisplay

    Private m_AngleTable As LSystemAngleTable

    Private m_Position As VectorR  'Position of current segment in space

    Private m_Size As Double   'Size of current segment

    Private m_Angle As Double   'Angle of current segment (0 to 360 degrees)

    Private m_AngleIndex As Integer    'Index of precomputed angle of current segment

    Private m_ColorIndex As Integer    'Color index of current segment

    Private m_Reverse As Boolean   'Turn commands rotate clockwise if true

    Private Const m_DegToRad As Double = 0.017453292519943295 'PI / 180

    ''' <summary>
    ''' Size starts at 1, while angle, angle index and color start at zero and direction is not
    ''' reversed.
    ''' </summary>
    Public Sub New(ByVal display As ILSystemDisplay, ByVal angleTable As LSystemAngleTable)
        m_Display = display
        m_AngleTable = angleTable
        m_Size = 1
    End Sub

    ''' <summary>
    ''' The copy shares the same display and angle table as the original.
    ''' </summary>
    Public Function Clone() As LSystemState
        Dim sysState As LSystemState
        sysState = New LSystemState(m_Display, m_AngleTable)
        sysState.m_Position = m_Position
        sysState.m_Size = m_Size
        sysState.m_Angle = m_Angle
        sysState.m_AngleIndex = m_AngleIndex
        sysState.m_ColorIndex = m_ColorIndex
        sysState.m_Reverse = m_Reverse
        Return sysState
    End Function

    ''' <summary>
    ''' For example, size 2 with a heading of 90 degrees gives a dx of about 0 and a dy of 2, so the
    ''' head moves up by 2.
    ''' </summary>
    Public Sub MoveForward(ByVal draw As Boolean, ByVal useAngleIndex As Boolean)
        'Update position
        Dim dx, dy As Double
        If useAngleIndex Then
            'Use precomputed angle and sin/cos lookup tables
            dx = m_Size * m_AngleTable.CosAng(m_AngleIndex)
            dy = m_Size * m_AngleTable.SinAng(m_AngleIndex)
        Else
            'No precomputed angle (angle is a real number)
            dx = m_Size * Math.Cos(m_DegToRad * m_Angle)
            dy = m_Size * Math.Sin(m_DegToRad * m_Angle)
        End If
        ' The old head becomes the tail before the head advances, so the drawn vector spans just
        ' this step.
        m_Position.Tail = m_Position.Head
        m_Position.Head.X += dx
        m_Position.Head.Y += dy
        If draw Then m_Display.DrawVector(m_Position)
    End Sub

    Public Sub ScaleBy(ByVal rate As Double)
        m_Size *= rate
    End Sub

    Public Sub ReverseDirection()
        m_Reverse = Not m_Reverse
    End Sub

    Public Sub Turn(ByVal clockwise As Boolean, ByVal count As Integer)
        ' With m_Reverse False, a clockwise turn lowers the index; ReverseDirection flips both
        ' cases.
        If clockwise = m_Reverse Then
            m_AngleIndex = m_AngleTable.Index(m_AngleIndex + count)
        Else
            m_AngleIndex = m_AngleTable.Index(m_AngleIndex - count)
        End If
    End Sub

    Public Sub Turn180()
        ' Half the table count is added using integer division, for example 4 steps for a table of
        ' 8 angles.
        m_AngleIndex = m_AngleTable.Index(m_AngleIndex + m_AngleTable.Count \ 2)
    End Sub

    Public Sub Rotate(ByVal angle As Double, ByVal clockwise As Boolean)
        If clockwise = m_Reverse Then
            m_Angle += angle
            ' Only the bound on the side of the change is normalized: 350+30 gives 20, 10-30 gives
            ' 340, and exactly 360 is kept.
            While m_Angle > 360
                m_Angle -= 360
            End While
        Else
            m_Angle -= angle
            While m_Angle < 0
                m_Angle += 360
            End While
        End If
    End Sub

    Public Sub ChangeColor(ByVal colorIndex As Integer)
        m_ColorIndex = colorIndex
        ' Each color method stores the new index and then reports it to the display.
        m_Display.ChangeColor(m_ColorIndex)
    End Sub

    Public Sub IncrementColor(ByVal colorDelta As Integer)
        m_ColorIndex += colorDelta
        m_Display.ChangeColor(m_ColorIndex)
    End Sub

    Public Sub DecrementColor(ByVal colorDelta As Integer)
        m_ColorIndex -= colorDelta
        m_Display.ChangeColor(m_ColorIndex)
    End Sub

End Class
