' Mirrors the shared DebugOutput text in this form. Once ActivateProcessing has run, it copies any
' text already collected, then appends or clears on each change event and raises itself when
' asked. Closing only hides it, so the same instance keeps listening.
Imports MiveNex.Utilities
Imports DebugOutput = MiveNex.Utilities.DebugOutput

Public Class FractalDebug

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private WithEvents m_DebugOutput As DebugOutput = DebugOutput.Hook
    Private m_Active As Boolean = False

#Region " Debug output "

    Public Sub ActivateProcessing()
        If (DebugOutput.Text().Length() <> 0) Then
            txtInfo.Text = DebugOutput.Text()
            Alert()
        End If
        m_Active = True
    End Sub

    Private Sub Alert()
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Show()
        Me.BringToFront()
    End Sub

    Private Sub DebugTextChanged(ByVal sender As Object, ByVal e As DebugOutput.TextChangedEventArgs) Handles m_DebugOutput.TextChanged
        ' Changes raised before activation are dropped, because ActivateProcessing copies the full
        ' text anyway.
        If (Not m_Active) Then Exit Sub
        Select Case (e.Type)
            Case DebugOutput.TextChangedEventArgs.ChangeType.Add
                txtInfo.AppendText(e.Text)
                If (e.Alert) Then Alert()
            Case DebugOutput.TextChangedEventArgs.ChangeType.Clear
                txtInfo.Clear()
        End Select
    End Sub

#End Region

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Me.Hide()
        ' Cancelling the close keeps the form and its event hookup alive, so cmdClose merely hides
        ' it.
        e.Cancel = True
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        ' Clears only this view; the shared DebugOutput text stays unchanged.
        txtInfo.Clear()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        CommonTools.OpenDocumentation("appwin\dbg.htm")
    End Sub


End Class
