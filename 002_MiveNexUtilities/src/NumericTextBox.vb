' A Windows Forms text box that holds a Single and checks it against optional lower and upper
' bounds and an integer-only flag. Each bound or flag setter re-reads the text through the new
' rules, so the display follows the new settings at once. Reading Value parses the text on every
' call, and StringToValue may overwrite unusable text with DefaultValue. Pressing Enter or leaving
' the control runs UpdateValue, which commits the parsed number. It compares that number with the
' last commit held in m_Value and raises ValueChanged only when they differ.
Imports System.ComponentModel

Public Class NumericTextBox
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' Raised only from UpdateValue, so assigning Value from code never raises it.
    ''' </summary>
    Public Shadows Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    <Description("Initial value for the field"), DefaultValue(0)> _
    Public Shadows Property Value() As Single
        Get
            ' Parses the current text instead of returning m_Value, so the result includes typing
            ' that has not been committed yet. Text that cannot be used is replaced with
            ' DefaultValue as a side effect.
            Return StringToValue(Me.Text)
        End Get
        Set(ByVal Value As Single)
            ' m_Value is the last committed number; UpdateValue compares against it to decide
            ' whether ValueChanged fires.
            m_Value = Value
            Me.Text = Value.ToString
        End Set
    End Property

    <Description("Default value for the field"), DefaultValue(0)> _
    Public Property DefaultValue() As Single
        Get
            Return m_DefaultValue
        End Get
        Set(ByVal Value As Single)
            ' Serves only as the replacement for out-of-range or unparseable input. It is not
            ' checked against MinValue or MaxValue, and changing it leaves the current text alone.
            m_DefaultValue = Value
        End Set
    End Property


    <Description("Minimum acceptable value for the field"), DefaultValue(Single.NegativeInfinity), RefreshProperties(RefreshProperties.All)> _
    Public Property MinValue() As Single
        Get
            Return m_MinValue
        End Get
        Set(ByVal Value As Single)
            m_MinValue = Value
            ' Re-reading Value applies the new bound at once: with DefaultValue 0, text "5"
            ' becomes "0" when MinValue is set to 10.
            Me.Value = ClippedValue(Me.Value)
        End Set
    End Property

    <Description("Maximum acceptable value for the field"), DefaultValue(Single.PositiveInfinity), RefreshProperties(RefreshProperties.All)> _
    Public Property MaxValue() As Single
        Get
            Return m_MaxValue
        End Get
        Set(ByVal Value As Single)
            m_MaxValue = Value
            Me.Value = ClippedValue(Me.Value)
        End Set
    End Property

    <Description("If False, require values be strictly > MinValue"), DefaultValue(True), RefreshProperties(RefreshProperties.All)> _
    Public Property AllowMinValue() As Boolean
        Get
            Return m_AllowMinValue
        End Get
        Set(ByVal Value As Boolean)
            m_AllowMinValue = Value
            Me.Value = ClippedValue(Me.Value)
        End Set
    End Property

    <Description("If False, require values be strictly < MaxValue"), DefaultValue(True), RefreshProperties(RefreshProperties.All)> _
    Public Property AllowMaxValue() As Boolean
        Get
            Return m_AllowMaxValue
        End Get
        Set(ByVal Value As Boolean)
            m_AllowMaxValue = Value
            Me.Value = ClippedValue(Me.Value)
        End Set
    End Property

    <Description("If True, restrict the field to integer values"), DefaultValue(False), RefreshProperties(RefreshProperties.All)> _
    Public Property IntegerValue() As Boolean
        Get
            Return m_IntegerValue
        End Get
        Set(ByVal Value As Boolean)
            m_IntegerValue = Value
            ' The getter now parses with Integer.TryParse, so text such as "2.5" is replaced by
            ' DefaultValue rather than rounded.
            Me.Value = ClippedValue(Me.Value)
        End Set
    End Property

    ''' <summary>
    ''' Builds hover text from the mode and the bounds. For example, integer mode with MinValue 0
    ''' allowed and MaxValue 10 excluded gives "Integer: 0 &lt;= Value &lt; 10", and with both
    ''' bounds infinite it gives just "Float".
    ''' </summary>
    Public Function Tooltip() As String
        Dim t, r As String
        If m_IntegerValue Then
            t = "Integer"
        Else
            t = "Float"
        End If
        r = Range()
        ' A non-zero length converts to True, so the colon and range are added only when at least
        ' one bound is finite.
        If r.Length Then t &= ": " & r
        Return t
    End Function

    Private Function Range() As String
        Dim r As String = ""
        ' Infinite bounds stand for "no limit" and are left out of the text.
        If Not Single.IsNegativeInfinity(m_MinValue) OrElse Not Single.IsPositiveInfinity(m_MaxValue) Then
            If Not Single.IsNegativeInfinity(m_MinValue) Then
                r &= m_MinValue.ToString
                If m_AllowMinValue Then
                    r &= " <= "
                Else
                    r &= " < "
                End If
            End If

            r &= "Value"
            If Not Single.IsPositiveInfinity(m_MaxValue) Then
                If m_AllowMaxValue Then
                    r &= " <= "
                Else
                    r &= " < "
                End If
                r &= m_MaxValue.ToString
            End If
        End If
        Return r
    End Function

    ''' <summary>
    ''' Values out of range are replaced by DefaultValue, not pulled to the nearest bound. With
    ''' MinValue 0, AllowMinValue False and DefaultValue 5, inputs of 0 and -3 both give 5.
    ''' </summary>
    Private Function ClippedValue(ByVal v As Single) As Single
        If Not Single.IsNegativeInfinity(m_MinValue) Then
            If m_AllowMinValue Then
                If v < m_MinValue Then
                    v = m_DefaultValue
                End If
            Else
                If v <= m_MinValue Then
                    v = m_DefaultValue
                End If
            End If
        End If

        If Not Single.IsPositiveInfinity(m_MaxValue) Then
            If m_AllowMaxValue Then
                If v > m_MaxValue Then
                    v = m_DefaultValue
                End If
            Else
                If v >= m_MaxValue Then
                    v = m_DefaultValue
                End If
            End If
        End If

        If m_IntegerValue Then
            ' CInt rounds halves to even, so 2.5 gives 2 and 3.5 gives 4. This runs after the
            ' range checks.
            v = CInt(v)
        End If
        Return v
    End Function

    Private Function StringToValue(ByVal s As String) As Single
        ' Null or empty text, a failed parse in the current mode, or any exception raised while
        ' clipping all fall through to the reset below.
        If Not String.IsNullOrEmpty(s) Then
            Try
                If m_IntegerValue Then
                    Dim i As Integer
                    ' A decimal point makes Integer.TryParse fail, so in integer mode "3.0" resets
                    ' to DefaultValue instead of giving 3.
                    If Integer.TryParse(s, i) Then
                        Return ClippedValue(i)
                    End If
                Else
                    Dim v As Single
                    If Single.TryParse(s, v) Then
                        Return ClippedValue(v)
                    End If
                End If
            Catch
            End Try
        End If
        ' Because Text is written here, even reading Value can change what the user sees.
        Text = m_DefaultValue.ToString
        Return m_DefaultValue
    End Function

    Private m_DefaultValue As Single = 0.0F
    Private m_MinValue As Single = Single.NegativeInfinity
    Private m_MaxValue As Single = Single.PositiveInfinity
    Private m_AllowMinValue As Boolean = True
    Private m_AllowMaxValue As Boolean = True
    Private m_IntegerValue As Boolean = False
    Private m_Value As Single = 0.0F

    Private Sub UpdateValue()
        ' Value already parses and clips the text; it is clipped once more before being compared
        ' with the previous commit.
        Dim v2 As Single = ClippedValue(Value)
        Dim changed As Boolean = (v2 <> m_Value)
        ' Writes the text back in canonical form, e.g. "007" becomes "7".
        Value = v2
        If changed Then
            RaiseEvent ValueChanged(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Commits first, so ValueChanged fires before any Validating handlers run.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        UpdateValue()
        MyBase.OnValidating(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Enter commits the value in place, and marking the key handled keeps the carriage return
        ' out of the text.
        If (e.KeyChar = ControlChars.Cr) Then
            UpdateValue()
            e.Handled = True
        Else
            MyBase.OnKeyPress(e)
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
        
    End Sub

End Class
