' A text box for a Double value that works the same way as the Single version: bound and flag
' setters re-read the text through ClippedValue. Reading Value parses the text each time and can
' overwrite it with DefaultValue. UpdateValue, run on Enter or on validation, commits the parsed
' number and raises ValueChanged only when it differs from the previous commit stored in m_Value.
' Double gives more digits than Single, so large or finely fractional entries keep more of their
' precision.
Imports System.ComponentModel

Public Class NumericTextBoxD
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' Fired solely from UpdateValue; programmatic assignment of Value does not fire it.
    ''' </summary>
    Public Shadows Event ValueChanged (ByVal sender As Object, ByVal e As EventArgs)

    <Description("Initial value for the field"), DefaultValue(0)> _
    Public Shadows Property Value() As Double
        Get
            ' Returns the number currently typed, not the stored m_Value, and may reset Text to
            ' DefaultValue while doing so.
            Return StringToValue(Text)
        End Get
        Set(ByVal Value As Double)
            ' Records the committed value that UpdateValue compares against next time.
            m_Value = Value
            Text = Value.ToString
        End Set
    End Property

    <Description("Default value for the field"), DefaultValue(0)> _
    Public Property DefaultValue() As Double
        Get
            Return m_DefaultValue
        End Get
        Set(ByVal Value As Double)
            ' Used as the fallback for rejected input; it is not range-checked itself, and setting
            ' it does not rewrite the text.
            m_DefaultValue = Value
        End Set
    End Property


    <Description("Minimum acceptable value for the field"), DefaultValue(Double.NegativeInfinity), RefreshProperties(RefreshProperties.All)> _
    Public Property MinValue() As Double
        Get
            Return m_MinValue
        End Get
        Set(ByVal Value As Double)
            m_MinValue = Value
            ' Re-applies the rules to the current text, e.g. text "12" with MinValue set to 20
            ' becomes the DefaultValue text.
            Me.Value = ClippedValue(Me.Value)
        End Set
    End Property

    <Description("Maximum acceptable value for the field"), DefaultValue(Double.PositiveInfinity), RefreshProperties(RefreshProperties.All)> _
    Public Property MaxValue() As Double
        Get
            Return m_MaxValue
        End Get
        Set(ByVal Value As Double)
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
            ' After this flag is set, the getter uses Integer.TryParse, so fractional text like
            ' "1.5" resets to DefaultValue instead of being rounded.
            Me.Value = ClippedValue(Me.Value)
        End Set
    End Property

    ''' <summary>
    ''' Describes the mode and any finite bounds. For example, MinValue -1 excluded and MaxValue
    ''' infinite gives "Float: -1 &lt; Value".
    ''' </summary>
    Public Function Tooltip() As String
        Dim t, r As String
        If m_IntegerValue Then
            t = "Integer"
        Else
            t = "Float"
        End If
        r = Range()
        If r.Length Then t &= ": " & r
        Return t
    End Function

    Private Function Range() As String
        Dim r As String = ""
        ' Returns an empty string when neither bound is finite, which Tooltip checks through its
        ' Length.
        If Not Double.IsNegativeInfinity(m_MinValue) OrElse Not Double.IsPositiveInfinity(m_MaxValue) Then
            If Not Double.IsNegativeInfinity(m_MinValue) Then
                r &= m_MinValue.ToString
                If m_AllowMinValue Then
                    r &= " <= "
                Else
                    r &= " < "
                End If
            End If

            r &= "Value"
            If Not Double.IsPositiveInfinity(m_MaxValue) Then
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
    ''' Rejects rather than clamps: with MaxValue 100, AllowMaxValue False and DefaultValue 50, an
    ''' input of 100 or 250 gives 50.
    ''' </summary>
    Private Function ClippedValue(ByVal v As Double) As Double
        If Not Double.IsNegativeInfinity(m_MinValue) Then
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

        If Not Double.IsPositiveInfinity(m_MaxValue) Then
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
            ' Rounding uses banker's rounding, e.g. 4.5 gives 4 and 5.5 gives 6, and it is done
            ' after the bound checks.
            v = CInt(v)
        End If
        Return v
    End Function

    Private Function StringToValue(ByVal s As String) As Double
        ' Any failure (empty text, a parse that fails in the current mode, or an exception while
        ' clipping) ends in the reset to DefaultValue below.
        If Not String.IsNullOrEmpty(s) Then
            Try
                If m_IntegerValue Then
                    Dim i As Integer
                    ' Integer.TryParse rejects text with a decimal point, so "8.0" counts as
                    ' invalid in integer mode.
                    If Integer.TryParse(s, i) Then
                        Return ClippedValue(i)
                    End If
                Else
                    Dim v As Double
                    If Double.TryParse(s, v) Then
                        Return ClippedValue(v)
                    End If
                End If
            Catch
            End Try
        End If
        ' This assignment is why a plain read of Value can alter the displayed text.
        Text = m_DefaultValue.ToString
        Return m_DefaultValue
    End Function

    Private m_DefaultValue As Double = 0.0
    Private m_MinValue As Double = Double.NegativeInfinity
    Private m_MaxValue As Double = Double.PositiveInfinity
    Private m_AllowMinValue As Boolean = True
    Private m_AllowMaxValue As Boolean = True
    Private m_IntegerValue As Boolean = False
    Private m_Value As Double = 0.0

    Private Sub UpdateValue()
        ' The parsed value is clipped again before the comparison, and the text is then rewritten
        ' from the result.
        Dim v2 As Double = ClippedValue(Value)
        Dim changed As Boolean = (v2 <> m_Value)
        Value = v2
        If changed Then
            RaiseEvent ValueChanged(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' ValueChanged is raised before the base Validating event reaches handlers.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        UpdateValue()
        MyBase.OnValidating(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Carriage return commits the value and is swallowed so it never reaches the text.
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
