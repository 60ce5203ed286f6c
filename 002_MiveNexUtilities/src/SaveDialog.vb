''' <summary>
''' Modal prompt for confirming or renaming a title and choosing between Save and Save As. After an
''' OK result the caller reads Title and SaveAs; on Cancel both keep their construction values.
''' </summary>
Public Class SaveDialog
  Inherits System.Windows.Forms.Form

  Private m_Title As String = ""
  Private m_SaveAs As Boolean = False
  Private m_AllowSave As Boolean

#Region " Windows Form Designer generated code "

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

  End Sub

#End Region

  Public Sub New(ByVal title As String, ByVal allowSave As Boolean)
    InitializeComponent()

    m_Title = title.Trim
    m_AllowSave = allowSave

    ' m_AllowSave is set first because this assignment can raise TextChanged, which reads it; the
    ' text then equals the title, so that handler disables Save As.
    Me.txtName.Text = m_Title
    Me.cmdSave.Enabled = m_AllowSave
  End Sub

  Public ReadOnly Property Title() As String
    Get
      Return m_Title
    End Get
  End Property

  Public ReadOnly Property SaveAs() As Boolean
    Get
      Return m_SaveAs
    End Get
  End Property

  Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
    m_Title = Me.txtName.Text.Trim
    m_SaveAs = False

    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub cmdSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveAs.Click
    m_Title = Me.txtName.Text.Trim
    m_SaveAs = True

    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
    If m_AllowSave Then
      ' Case-insensitive compare with the construction title: for title "Alpha", typing " alpha "
      ' keeps Save As off and "Alpha 2" turns it on.
      Me.cmdSaveAs.Enabled = (String.Compare(Me.txtName.Text.Trim, m_Title, True) <> 0)
    End If
  End Sub

End Class
