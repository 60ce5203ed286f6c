''' <summary>
''' Thrown when a task is cancelled
''' </summary>
Public Class TaskCancelledException
    Inherits ApplicationException

    ''' <summary>
    ''' Nothing means no reason was given, which makes Message fall back to its fixed text.
    ''' </summary>
    Private m_Reason As String = Nothing
    Private m_ReasonCode As Integer = 0

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal reason As String)
        MyBase.New()
        m_Reason = reason
    End Sub

    ''' <summary>
    ''' Each constructor sets at most one of reason and code, so Code stays 0 unless this
    ''' constructor was used.
    ''' </summary>
    Public Sub New(ByVal code As Integer)
        MyBase.New()
        m_ReasonCode = code
    End Sub

    Public Overrides ReadOnly Property Message() As String
        Get
            If m_Reason Is Nothing Then Return "Task cancelled." Else Return m_Reason
        End Get
    End Property

    Public ReadOnly Property Code() As Integer
        Get
            Return m_ReasonCode
        End Get
    End Property

End Class
