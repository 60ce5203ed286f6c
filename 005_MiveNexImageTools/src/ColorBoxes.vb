''' <summary>
''' A row of Count colour boxes side by side. Colors is the control's own array (not copied), so a
''' ColorBrowser given it edits the boxes directly; ResetColors then repaints them.
''' </summary>
Public Class ColorBoxes
    Inherits UserControl

    Private m_Colors() As Color = New Color() {}
    Private m_Count As Integer

    Public ReadOnly Property Colors() As Color()
        Get
            Return m_Colors
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Count
        End Get
    End Property

    ''' <summary>
    ''' The colours are copied, so later changes to the caller's array do not reach the boxes.
    ''' </summary>
    Public Sub Reset(ByVal colors() As Color, ByVal count As Integer)
        m_Colors = CType(colors.Clone, Color())
        ResetCount(count)
    End Sub

    Public Sub ResetCount(ByVal count As Integer)
        m_Count = count
        Me.Invalidate()
    End Sub

    Public Sub ResetColors(ByVal colors() As Color)
        For i As Integer = 0 To m_Count - 1
            m_Colors(i) = colors(i)
        Next
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_Count > 0 Then
            Dim w As Single = CSng(Me.ClientSize.Width - 1) / m_Count
            For i As Integer = 0 To m_Count - 1
                Dim r As New Rectangle(CInt(i * w), 0, CInt((i + 1) * w) - CInt(i * w), Me.ClientSize.Height - 1)
                Using b As New SolidBrush(m_Colors(i))
                    e.Graphics.FillRectangle(b, r)
                End Using
                e.Graphics.DrawRectangle(Pens.Black, r)
            Next
        End If
    End Sub

End Class
