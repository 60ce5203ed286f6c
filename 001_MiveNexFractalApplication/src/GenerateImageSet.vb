' Dialog for the settings of a fractal image set: image encoder, output folder, size constraint
' and size, oversampling override and shutdown after completion. The caller fills the public
' fields and calls Reset to load them into the controls. After OK it reads the fields back.
' UpdateData copies the controls into the fields. UpdateEnabled refreshes the fields and turns the
' size and oversampling controls on or off. m_Frozen stops that refresh while Reset is filling
' controls.
Imports System.IO
Imports MiveNex.Utilities
Imports MiveNex.FractalTools

Public Class GenerateImageSet

    Public Encoders() As String
    ''' <summary>
    ''' One-based index into Encoders; Reset turns an out-of-range value into 1, so 0 with three
    ''' encoders selects the first item.
    ''' </summary>
    Public EncoderIndex As Integer

    Public Folder As String

    Public SizeConstraint As FractalGenerator.ImageSizeConstraint = FractalGenerator.ImageSizeConstraint.None
    Public ImageSize As Integer = 600
    Public OverrideOversampling As Boolean = False
    Public Oversampling As Fractal.OverSamplingMode = Fractal.OverSamplingMode.None

    Public ShutdownOnCompletion As Boolean = False

    ''' <summary>
    ''' Starts True so change events raised before Reset finishes cannot overwrite the fields from
    ''' half-filled controls.
    ''' </summary>
    Private m_Frozen As Boolean = True

    Public Sub Reset()
        Dim index As Integer = EncoderIndex
        ' Encoders must be set before Reset, since its Length is read here.
        If (index <= 0) OrElse (index > Encoders.Length) Then index = 1

        ' Freezes so the SelectedIndexChanged and CheckedChanged events fired below do not copy
        ' controls into fields that have not been loaded yet.
        m_Frozen = True

        cboImageFormat.Items.Clear()
        cboImageFormat.Items.AddRange(Encoders)
        cboImageFormat.SelectedIndex = index - 1

        cboConstraint.Items.Clear()
        cboConstraint.Items.AddRange(FractalGenerator.ConstraintDescriptors())
        ' The enum value is used as the list index, so the descriptor order must match the enum
        ' order; the same holds for oversampling below.
        cboConstraint.SelectedIndex = SizeConstraint

        txtSize.Value = ImageSize

        chkOverrideOversampling.Checked = OverrideOversampling

        cboOversampling.Items.Clear()
        cboOversampling.Items.AddRange(Fractal.OverSamplingModeDescriptors())
        cboOversampling.SelectedIndex = Oversampling

        ' A folder that does not exist falls back to My Documents.
        If CommonTools.FolderExists(Folder) Then
            txtFolder.Text = CommonTools.RelativePath(Folder, Nothing)
        Else
            txtFolder.Text = CommonTools.MyDocuments()
        End If


        chkShutdown.Checked = ShutdownOnCompletion

        ' Unfreezes, then syncs the fields and the enabled states once.
        m_Frozen = False
        UpdateEnabled()
    End Sub


    Private Sub UpdateData()

        ' Back to the one-based index.
        EncoderIndex = cboImageFormat.SelectedIndex + 1
        Folder = CommonTools.FullPath(txtFolder.Text, Nothing)
        SizeConstraint = cboConstraint.SelectedIndex
        ImageSize = CInt(txtSize.Value)
        OverrideOversampling = chkOverrideOversampling.Checked
        Oversampling = cboOversampling.SelectedIndex

        ShutdownOnCompletion = chkShutdown.Checked
    End Sub

    Private Sub UpdateEnabled()
        If m_Frozen Then Return
        UpdateData()

        ' The size entry matters only when a constraint is chosen.
        Dim Requires As Boolean = (SizeConstraint <> FractalGenerator.ImageSizeConstraint.None)
        lblSize.Enabled = Requires
        lblSizeDesc.Enabled = Requires
        txtSize.Enabled = Requires

        lblOversampling.Enabled = OverrideOversampling
        cboOversampling.Enabled = OverrideOversampling
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        UpdateData()
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        CommonTools.OpenDocumentation("topics\mulimg.htm")
    End Sub

    Private Sub Browse(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim path As String = CommonTools.FullPath(txtFolder.Text, Nothing)
        ' The text box changes only when the folder browser reports success.
        If CommonTools.BrowseForFolder("Select the folder containing the fractal properties files", path) Then
            txtFolder.Text = CommonTools.RelativePath(path, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Event overload that forwards both handled events to the parameterless UpdateEnabled.
    ''' </summary>
    Private Sub UpdateEnabled(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOverrideOversampling.CheckedChanged, cboConstraint.SelectedIndexChanged
        UpdateEnabled()
    End Sub


End Class
