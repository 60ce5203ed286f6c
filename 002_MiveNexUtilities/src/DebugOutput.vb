Imports System
Imports System.Text

''' <summary>
''' Collects debug text in one shared buffer and reports each append or clear through the
''' TextChanged event, so that listeners can mirror the buffer as it changes.
''' </summary>
Public Class DebugOutput
    Public Class TextChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Add and Clear are aliases that carry the same values as TextAdded and TextCleared.
        ''' </summary>
        Public Enum ChangeType
            TextAdded
            TextCleared
            Add = TextAdded
            Clear = TextCleared
        End Enum

        ''' <summary>
        ''' Text holds only the newly appended piece, with its newline, never the whole buffer.
        ''' Alert is True only for pieces sent through Alert.
        ''' </summary>
        Public Type As ChangeType
        Public Text As String
        Public Alert As Boolean

        Public Sub New(ByVal type As ChangeType, ByVal text As String, ByVal alert As Boolean)
            Me.Type = type
            Me.Text = text
            Me.Alert = alert
        End Sub
        Public Sub New(ByVal type As ChangeType, ByVal text As String)
            Me.Type = type
            Me.Text = text
            Me.Alert = False
        End Sub
        Public Sub New(ByVal type As ChangeType)
            Me.Type = type
            Me.Text = String.Empty
            Me.Alert = False
        End Sub
    End Class

    ''' <summary>
    ''' The shared Show, Alert, Clear and Text members all act on this one instance, so handlers
    ''' must attach to Hook's TextChanged event.
    ''' </summary>
    Public Shared Hook As New DebugOutput
    Private m_Text As New StringBuilder

    Public Event TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)

    ''' <summary>
    ''' Unless suppressNL is set, a CRLF is added first. For example, Show("a") then Show("b")
    ''' leaves "a" CRLF "b" CRLF in the buffer, and each event carries its own piece with the
    ''' newline.
    ''' </summary>
    Private Sub AddText(ByVal text As String, Optional ByVal suppressNL As Boolean = False, Optional ByVal alert As Boolean = False)
        If suppressNL = False Then
            text = text & vbCrLf
        End If
        m_Text.Append(text)
        RaiseEvent TextChanged(Me, New TextChangedEventArgs(TextChangedEventArgs.ChangeType.TextAdded, text, alert))
    End Sub
    Private Sub ClearText()
        ' Replaces the builder rather than emptying it. The clear event carries an empty Text and
        ' Alert set to False.
        m_Text = New StringBuilder
        RaiseEvent TextChanged(Me, New TextChangedEventArgs(TextChangedEventArgs.ChangeType.TextCleared))
    End Sub

    Public Shared Function Text() As String
        Return Hook.m_Text.ToString
    End Function

    Public Shared Sub Show(ByVal message As String, Optional ByVal suppressNL As Boolean = False)
        Hook.AddText(message, suppressNL)
    End Sub
    Public Shared Sub Alert(ByVal message As String)
        Hook.AddText(message, , True)
    End Sub
    Public Shared Sub Clear()
        Hook.ClearText()
    End Sub

End Class
