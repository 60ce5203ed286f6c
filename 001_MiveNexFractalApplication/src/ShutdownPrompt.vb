''' <summary>
''' Countdown dialog that closes itself with an OK result when its counter reaches zero, unless the
''' user answers first; the counter starts at 30 and drops by one on each timer tick. Every exit
''' path disables the timer before closing, so no later tick can act on the closed form.
''' </summary>
Public Class ShutdownPrompt

    Dim SecondsRemaining As Integer

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ShutdownTimer.Enabled = False
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ShutdownTimer.Enabled = False
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ShutdownTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShutdownTimer.Tick
        SecondsRemaining -= 1
        If SecondsRemaining <= 0 Then
            ShutdownTimer.Enabled = False
            lblSeconds.Text = "0"
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            lblSeconds.Text = SecondsRemaining.ToString
        End If
    End Sub

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SecondsRemaining = 30
        lblSeconds.Text = SecondsRemaining.ToString
        ShutdownTimer.Enabled = True
    End Sub
End Class
