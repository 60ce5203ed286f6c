Imports MiveNex.Utilities

''' <summary>
''' Asks for a name: the rename dialog with title as its caption and label above the text box.
''' Value holds the trimmed text after OK.
''' </summary>
Public Class NameSelector
    Inherits RenameDialog

    Public Sub New(ByVal title As String, ByVal label As String, Optional ByVal defaultValue As String = "")
        MyBase.New(defaultValue)
        Me.Text = title
        Me.Label1.Text = label
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return Title
        End Get
    End Property

End Class
