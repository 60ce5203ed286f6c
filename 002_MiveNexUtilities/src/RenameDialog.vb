Public Class RenameDialog
  Inherits System.Windows.Forms.Form

  Private m_Title As String = ""

  ''' <summary>
  ''' Trims title and shows it as the starting name. title must not be Nothing, because Trim is
  ''' called on it.
  ''' </summary>
  Public Sub New(ByVal title As String)
    InitializeComponent()

    m_Title = title.Trim
    Me.txtName.Text = m_Title
  End Sub

  ''' <summary>
  ''' Holds the trimmed text after OK, and the trimmed title passed in after Cancel.
  ''' </summary>
  Public ReadOnly Property Title() As String
    Get
      Return m_Title
    End Get
  End Property

  Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    m_Title = Me.txtName.Text.Trim

    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

End Class
