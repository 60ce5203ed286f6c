''' <summary>
''' A dialog that hosts a viewport control for the given fractal. OK commits the control's values
''' through UpdateData and closes with DialogResult.OK. Cancel closes with DialogResult.Cancel
''' without committing anything.
''' </summary>
Public Class FractalViewport

  'Initialization

  Public Sub New(ByVal f As MiveNex.FractalTools.Fractal)
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
    Initialize(f)
  End Sub

  Private Sub Initialize(ByVal f As FractalTools.Fractal)
    viewport.Initialize(f)

  End Sub

  Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
    viewport.UpdateData()
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub


End Class
