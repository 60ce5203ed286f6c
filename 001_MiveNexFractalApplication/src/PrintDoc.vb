' Prints a block of text as plain lines in a fixed-pitch font, starting each page at the top
' margin. The text comes from the constructor or the Text property. The begin-print override opens
' a reader and a font over it, each page call draws lines from that shared reader, and the
' end-print override releases both.
Imports System.Drawing.Printing

Public Class PrintDoc
    Inherits PrintDocument

    Private m_Font As Font
    Private m_Reader As IO.TextReader
    Private m_Text As String

    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal s As String)
        m_Text = s
    End Sub

    Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
        MyBase.OnBeginPrint(e)
        ' A new reader for each print job starts the text from the beginning, so the same document
        ' can be printed again.
        m_Reader = New IO.StringReader(m_Text)
        m_Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular)
    End Sub

    Protected Overrides Sub OnEndPrint(ByVal e As PrintEventArgs)
        MyBase.OnEndPrint(e)
        m_Reader.Close()
        m_Font.Dispose()
        m_Reader = Nothing
        m_Font = Nothing
    End Sub

    Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
        MyBase.OnPrintPage(e)

        Dim LineNumber As Integer
        Dim LineCount As Single
        Dim g As Graphics = e.Graphics
        Dim x As Single = e.MarginBounds.Left
        Dim y As Single = e.MarginBounds.Top
        Dim lineHeight As Single = m_Font.GetHeight(g)
        Dim l As String

        ' This is the number of whole lines that fit in the margin box, rounded down; a margin
        ' height of 900 with a line height of 15 gives 60 lines per page.
        LineCount = CSng(Math.Floor(e.MarginBounds.Height / lineHeight))
        LineNumber = 0
        l = Nothing
        Do While LineNumber < LineCount
            l = m_Reader.ReadLine
            If l Is Nothing Then
                Exit Do
            Else
                g.DrawString(l, m_Font, System.Drawing.Brushes.Black, x, y)
                y += lineHeight
            End If
            LineNumber += 1
        Loop

        ' Another page is requested only when the reader still has text left. The next
        ' call carries on from where the reader stopped.
        e.HasMorePages = (m_Reader.Peek() <> -1)

    End Sub

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
        End Set
    End Property

End Class
