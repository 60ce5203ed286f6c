Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Namespace MiveNex.FractalTools


''' <summary>
''' Text box that edits a ComplexValue as its expression text and tints itself light yellow while
''' that expression is invalid.
''' </summary>
Public Class ComplexExprTextBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private m_ComplexValue As ComplexValue

    Public Event ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' The getter resyncs silently. If the text no longer matches Expr, the value is reset from the
    ''' text without raising ValueChanged, unlike UpdateValue. Setting Nothing leaves the current
    ''' text and colour unchanged.
    ''' </summary>
    Public Property Value() As ComplexValue
        Get
            If Not (m_ComplexValue Is Nothing) Then
                If (m_ComplexValue.Expr <> Me.Text) Then
                    m_ComplexValue.Reset(Me.Text)
                    UpdateBackColor()
                End If
            End If
            Return m_ComplexValue
        End Get
        Set(ByVal Value As ComplexValue)
            m_ComplexValue = Value
            If Not m_ComplexValue Is Nothing Then
                Me.Text = m_ComplexValue.Expr
                UpdateBackColor()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Dereferences m_ComplexValue whenever the box is enabled, so callers check that it is not
    ''' Nothing first. A disabled box always shows the Control colour, whatever the expression's
    ''' validity.
    ''' </summary>
    Private Sub UpdateBackColor()
        If (Me.Enabled) Then
            If (m_ComplexValue.IsValid()) Then
                Me.BackColor = SystemColors.Window
            Else
                Me.BackColor = Color.LightYellow
            End If
        Else
            Me.BackColor = SystemColors.Control
        End If
    End Sub

    ''' <summary>
    ''' Commits the text. The comparison ignores case, so an edit that changes only letter case
    ''' neither resets the value nor raises ValueChanged.
    ''' </summary>
    Private Sub UpdateValue()
        If Not (m_ComplexValue Is Nothing) Then
            If String.Compare(Me.Text, m_ComplexValue.Expr, True) <> 0 Then
                m_ComplexValue.Reset(Me.Text)
                RaiseEvent ValueChanged(Me, New System.EventArgs())
                UpdateBackColor()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits before calling the base method, so Validating handlers already see the updated
    ''' value.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        UpdateValue()
        MyBase.OnValidating(e)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Enter commits the text immediately. Marking the key handled stops the carriage return
        ' from being passed on to the base processing.
        If e.KeyChar = ControlChars.Cr Then
            UpdateValue()
            e.Handled = True
        Else
            MyBase.OnKeyPress(e)
        End If
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        If Not (m_ComplexValue Is Nothing) Then UpdateBackColor()
        MyBase.OnEnabledChanged(e)
    End Sub

End Class

End Namespace
