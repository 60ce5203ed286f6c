' A form that shows a fractal's info text and keeps it in step with that fractal's InfoChanged
' events. Reset binds a fractal and loads its full Info() text; after that, added text is appended
' and a clear event empties the box. Closing only hides the form unless OwnerClosing is true, so
' the same instance can be shown again.
Partial Public Class FractalInformation
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal f As FractalTools.Fractal)
        MyBase.New()
        InitializeComponent()
        Reset(f)
    End Sub

    Private WithEvents m_Fractal As FractalTools.Fractal
    Private m_OwnerClosing As Boolean = False
    Private m_Initialized As Boolean = False
    Private m_Frozen As Boolean = False

    <ComponentModel.Browsable(False)> Public Property OwnerClosing() As Boolean
        Get
            Return m_OwnerClosing
        End Get
        Set(ByVal Value As Boolean)
            m_OwnerClosing = Value
        End Set
    End Property

    ''' <summary>
    ''' Cancelling the close keeps the form and its fractal binding alive, so the owner must set
    ''' OwnerClosing before the form can really close.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If m_OwnerClosing Then
            MyBase.OnClosing(e)
        Else
            Me.Hide()
            e.Cancel = True
        End If
    End Sub

    Public Sub Reset(ByVal f As FractalTools.Fractal)
        m_Initialized = True
        ' Assigning the WithEvents field detaches the previous fractal's InfoChanged handler and
        ' attaches this one.
        m_Fractal = f
        ' This replaces all earlier text, so text appended for a previous fractal is dropped.
        txtInfo.Text = m_Fractal.Info()
        UpdateEnabled()
    End Sub

    Private Sub UpdateEnabled()

    End Sub

    Private Sub AppendText(ByVal s As String)
        txtInfo.AppendText(s)
    End Sub

    Private Sub ClearText()
        If Not txtInfo Is Nothing Then txtInfo.Clear()
    End Sub

    ''' <summary>
    ''' Change types other than TextAdded and TextCleared are ignored.
    ''' </summary>
    Private Sub InfoChanged(ByVal sender As Object, ByVal e As FractalTools.Fractal.InfoChangedEventArgs) Handles m_Fractal.InfoChanged
        Select Case (e.Type)
            Case (FractalTools.Fractal.InfoChangedEventArgs.ChangeType.TextAdded)
                AppendText(e.Text)
            Case (FractalTools.Fractal.InfoChangedEventArgs.ChangeType.TextCleared)
                ClearText()
        End Select
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        ' This only clears the display and leaves the fractal untouched, so a later Reset loads
        ' its Info() text again.
        txtInfo.Clear()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Utilities.CommonTools.OpenDocumentation("appwin\info.htm")
    End Sub

End Class
