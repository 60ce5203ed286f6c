''' <summary>
''' Asks for a name: the dialog shows title as its caption and label above the text box. Value holds
''' the trimmed text after OK.
''' </summary>
Public Class NameSelector

    Public Sub New(ByVal title As String, ByVal label As String, Optional ByVal defaultValue As String = "")
        InitializeComponent()
        Me.Text = title
        Me.lblName.Text = label
        Me.txtName.Text = defaultValue
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return Me.txtName.Text.Trim
        End Get
    End Property

End Class
