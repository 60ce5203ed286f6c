' An options dialog that copies settings from GlobalState and ProductInfo into its controls when
' it is built, and writes them back only when OK is pressed. Initialize runs after
' InitializeComponent, since it fills the designer-created controls. Folder paths are shown
' relative and stored as full paths, converted through CommonTools.RelativePath and FullPath each
' time they cross. Cancel closes without writing, so changes made in the dialog are dropped.
#Region " Imported Namespaces "

Imports MiveNex.FractalTools
Imports MiveNex.Utilities
Imports MiveNex.ImageTools
Imports MiveNex.Geometry
#End Region

Public Class FractalOptions
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent because Initialize writes to controls that only exist
        ' after it.
        Initialize()

        'Add any initialization after the InitializeComponent() call
    End Sub
#End Region

#Region " Initialization "
    Private Sub Initialize()

        'Documentation
        Dim path As String = ProductInfo.DocumentationFolder
        ' A stored folder that fails the documentation check is cleared in ProductInfo itself, not
        ' just in the text box, so the reset persists even if the dialog is cancelled.
        If Not CommonTools.IsDocumentationHome(path) Then
            ProductInfo.DocumentationFolder = ""
            path = ""
        End If
        txtDocPath.Text = CommonTools.RelativePath(path, Nothing)

        chkNotifyOnCompletion.Checked = GlobalState.NotifyOnCompletion
        chkAutoSave.Checked = GlobalState.AutoSave
        chkZoomBoxGrid.Checked = GlobalState.ZoomBoxGrid
        chkPromptForSave.Checked = GlobalState.PromptForSave
        chkAutoResize.Checked = GlobalState.AutoResize
        txtImageQuality.Value = GlobalState.ImageQuality

        'Editor
        txtSpacesToIndent.Value = GlobalState.SpacesToIndent

        'Preview
        If Not CommonTools.FolderExists(GlobalState.PreviewFolder) Then GlobalState.PreviewFolder = ProductInfo.MyFiles()
        ' The line above has already replaced a preview folder that no longer exists with the
        ' user's files folder; that change is also kept on Cancel.
        txtPreviewFolder.Text = CommonTools.RelativePath(GlobalState.PreviewFolder, Nothing)
        Dim allEncoders As System.Drawing.Imaging.ImageCodecInfo() = CommonTools.MyEncoders()
        If allEncoders Is Nothing Then
            ' With no encoders the list stays empty, so SelectedIndex remains -1 and UpdateData
            ' stores 0 as the filter index.
            Me.cboImageFormat.Items.Clear()
        Else
            ' The stored index is 1-based, so anything outside 1 to the encoder count falls back
            ' to 1. For example, with 4 encoders a stored 0 or 5 becomes 1, which selects list
            ' item 0.
            If GlobalState.PreviewImageFilterIndex <= 0 OrElse GlobalState.PreviewImageFilterIndex > allEncoders.Length Then GlobalState.PreviewImageFilterIndex = 1
            cboImageFormat.Items.Clear()
            cboImageFormat.Items.AddRange(CommonTools.EncoderItems(allEncoders))
            cboImageFormat.SelectedIndex = GlobalState.PreviewImageFilterIndex - 1
        End If

        UpdateEnabled()

    End Sub

    Private Sub UpdateEnabled()

    End Sub

    Public Sub UpdateData()

        'Documentation
        ProductInfo.DocumentationFolder = CommonTools.FullPath(txtDocPath.Text, Nothing)

        'General
        GlobalState.NotifyOnCompletion = chkNotifyOnCompletion.Checked
        GlobalState.AutoSave = chkAutoSave.Checked
        GlobalState.ZoomBoxGrid = chkZoomBoxGrid.Checked
        GlobalState.PromptForSave = chkPromptForSave.Checked
        GlobalState.AutoResize = chkAutoResize.Checked
        ' CInt rounds the control's Decimal value to the nearest integer, with ties going to the
        ' even number.
        GlobalState.ImageQuality = CInt(txtImageQuality.Value)

        'Editor
        GlobalState.SpacesToIndent = CInt(txtSpacesToIndent.Value)

        'Preview
        GlobalState.PreviewFolder = CommonTools.FullPath(txtPreviewFolder.Text, Nothing)
        ' Adds 1 to turn the 0-based list position back into the 1-based stored index, undoing the
        ' subtraction in Initialize.
        GlobalState.PreviewImageFilterIndex = cboImageFormat.SelectedIndex + 1

    End Sub

#End Region

#Region " User Interface "

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Settings are committed before closing, so they are already in place when the dialog
        ' reports OK.
        UpdateData()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' The page is named relative to the documentation folder.
        CommonTools.OpenDocumentation("appwin\opts.htm")
    End Sub

    Private Sub Browse(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowseForDoc.Click
        Dim path As String = CommonTools.FullPath(txtDocPath.Text, Nothing)
        ' If the folder browser is not confirmed, the text box is left unchanged.
        If Not CommonTools.BrowseForFolder("Select the folder containing the MiveNex online documentation.", path) Then Exit Sub
        ' A folder that fails the check only shows an error, and the previous text stays.
        If Not CommonTools.IsDocumentationHome(path) Then
            CommonTools.ShowError("The selected folder does not contain MiveNex documentation.")
        Else
            txtDocPath.Text = CommonTools.RelativePath(path, Nothing)
        End If
    End Sub

    Private Sub BrowseForPreviewFolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseForPreviewFolder.Click
        Dim path As String = CommonTools.FullPath(txtPreviewFolder.Text, Nothing)
        If Not CommonTools.BrowseForFolder("Select the folder for saving preview files.", path) Then Exit Sub

        txtPreviewFolder.Text = CommonTools.RelativePath(path, Nothing)
    End Sub

#End Region

End Class
