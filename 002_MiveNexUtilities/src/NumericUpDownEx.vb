' Wraps NumericUpDown so that Enter in its text box is swallowed instead of passed to the base
' handler. Value reads and writes the base value directly, so the base class's range checks on
' assignment still apply.
Imports System.ComponentModel

Public Class NumericUpDownEx
    Inherits System.Windows.Forms.NumericUpDown


    Public Shadows Property Value() As Decimal
        Get
            Return MyBase.Value
        End Get
        Set(ByVal Value As Decimal)
            Dim i As Integer = CInt(MyBase.Value)
            MyBase.Value = Value
        End Set
    End Property

    Protected Overrides Sub OnTextBoxKeyPress(ByVal source As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If (e.KeyChar = ControlChars.Cr) Then
            e.Handled = True
        Else
            MyBase.OnTextBoxKeyPress(source, e)
        End If
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim i As Integer = CInt(MyBase.Value)
        MyBase.OnValidating(e)
    End Sub

    Public Sub New()
        InitializeComponent()

    End Sub

End Class
