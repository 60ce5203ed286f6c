''' <summary>
''' The eyedropper. ShowEyedropperCursor gives a form the sampling cursor and captures the mouse,
''' so the form receives the next click wherever it lands on the screen; GetSampleColor then reads
''' the screen pixel under it and ends sampling.
''' </summary>
Public Class ColorSampler

    Private Shared m_Form As Form

    Public Shared Sub ShowEyedropperCursor(ByVal form As Form)
        RestoreDefaultCursor()
        m_Form = form
        m_Form.Cursor = Cursors.Cross
        m_Form.Capture = True
    End Sub

    Public Shared Function Active() As Boolean
        Return m_Form IsNot Nothing
    End Function

    ''' <summary>
    ''' x and y are client coordinates of the form that holds the eyedropper.
    ''' </summary>
    Public Shared Function GetSampleColor(ByVal x As Integer, ByVal y As Integer) As Color
        Dim p As Point = m_Form.PointToScreen(New Point(x, y))
        Dim bm As New Bitmap(1, 1)
        Dim g As Graphics = Graphics.FromImage(bm)
        g.CopyFromScreen(p, Point.Empty, New Size(1, 1))
        g.Dispose()
        Dim c As Color = bm.GetPixel(0, 0)
        bm.Dispose()
        RestoreDefaultCursor()
        Return Color.FromArgb(c.R, c.G, c.B)
    End Function

    Public Shared Sub RestoreDefaultCursor()
        If m_Form IsNot Nothing Then
            m_Form.Capture = False
            m_Form.Cursor = Cursors.Default
            m_Form = Nothing
        End If
    End Sub

End Class
