''' <summary>
''' Status bar that hosts a progress bar inside one of its panels. Setting ProgressBarPanelIndex
''' makes that panel owner-drawn, and each DrawItem event then moves and sizes the progress bar to
''' the drawn panel's bounds. The bar starts hidden, so callers show it and set its value through
''' the public field.
''' </summary>
Public Class StatusBarEx

#Region " Windows Form Designer generated code "

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    InitializeControls()
  End Sub

#End Region

  Private Sub InitializeControls()
    progressBar.Hide()
    Me.Controls.Add(progressBar)
  End Sub
  Private Sub Reposition(ByVal sender As Object, ByVal e As System.Windows.Forms.StatusBarDrawItemEventArgs) Handles MyBase.DrawItem
    progressBar.Location = New System.Drawing.Point(e.Bounds.X, e.Bounds.Y)
    progressBar.Size = New System.Drawing.Size(e.Bounds.Width, e.Bounds.Height)
  End Sub

  Public progressBar As New ProgressBar
  Private progressBarIndex As Integer = -1
  <System.ComponentModel.DefaultValue(-1), System.ComponentModel.Description("Index of progress bar panel (-1 indicates no progress bar)")> _
Public Property ProgressBarPanelIndex() As Integer
    Get
      Return progressBarIndex
    End Get
    Set(ByVal Value As Integer)
      progressBarIndex = Value
      If progressBarIndex >= 0 Then
        ' Value must be a valid panel index; a negative value such as -1 leaves the panels
        ' untouched.
        Panels(progressBarIndex).Style = StatusBarPanelStyle.OwnerDraw
      End If
    End Set
  End Property

End Class
