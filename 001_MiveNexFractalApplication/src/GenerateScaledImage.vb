' Dialog that lets the user choose how much larger to render an image file and whether to shut
' down when it finishes. The constructor fills the scale list and selects the entry matching the
' shared global scale factor. OK writes the chosen factor back to that global state, stores the
' checkbox in ShutdownOnCompletion and closes with DialogResult.OK. Cancel closes with
' DialogResult.Cancel and changes neither value.
Imports MiveNex.Utilities.CommonTools

Public Class GenerateScaledImage

    ''' <summary>
    ''' Written only when OK is pressed, so callers should read it after the dialog closes.
    ''' </summary>
    Public ShutdownOnCompletion As Boolean = False

    Public Shared Function ScaleFactorDescriptors() As String()

        ' Built once and reused on later calls; entry i describes factor i+2, so entry 0 is 2x and
        ' entry 14 is 16x.
        Static MyDescs() As String = {"2 times width/height (2x2 grid, 4 cells)", _
                                      "3 times width/height (3x3 grid, 9 cells)", _
                                      "4 times width/height (4x4 grid, 16 cells)", _
                                      "5 times width/height (5x5 grid, 25 cells)", _
                                      "6 times width/height (6x6 grid, 36 cells)", _
                                      "7 times width/height (7x7 grid, 49 cells)", _
                                      "8 times width/height (8x8 grid, 64 cells)", _
                                      "9 times width/height (9x9 grid, 81 cells)", _
                                      "10 times width/height (10x10 grid, 100 cells)", _
                                      "11 times width/height (11x11 grid, 121 cells)", _
                                      "12 times width/height (12x12 grid, 144 cells)", _
                                      "13 times width/height (13x13 grid, 169 cells)", _
                                      "14 times width/height (14x14 grid, 196 cells)", _
                                      "15 times width/height (15x15 grid, 225 cells)", _
                                      "16 times width/height (16x16 grid, 256 cells)"}

        Return MyDescs

    End Function


    Sub New(ByVal path As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Initialize(path)

    End Sub

    Private Sub Initialize(ByVal path As String)

        cboScaleFactor.Items.Clear()
        cboScaleFactor.Items.AddRange(ScaleFactorDescriptors())

        lblFileName.Text = path
        ' The stored factor must lie in 2–16 to map onto an entry; for example, factor 5 selects
        ' index 3.
        cboScaleFactor.SelectedIndex = Utilities.GlobalState.ImageScaleFactor - 2 ' 0 = 2x, 1 = 3x, etc
        ' This runs inside the constructor, so the checkbox starts from the field's initial value.
        chkShutdown.Checked = ShutdownOnCompletion

    End Sub


    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        ' This reverses the mapping in Initialize, so index 3 becomes factor 5.
        Utilities.GlobalState.ImageScaleFactor = cboScaleFactor.SelectedIndex + 2 ' 0 = 2x, 1 = 3x, etc
        ShutdownOnCompletion = chkShutdown.Checked
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click

        OpenDocumentation("topics\bigimg.htm")

    End Sub

End Class
