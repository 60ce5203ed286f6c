' Serves as both the About box and the splash screen, chosen by the constructor flag. The
' constructor runs Initialize, which sets the display mode and caches the registration check.
' OnLoad starts a timer, and its first tick fills in the labels through ShowText, so the text
' appears after the form loads. GetDocVersion supplies the documentation line from a version file,
' or a fallback.
Imports System.IO
Imports MiveNex.Utilities

Public Class AboutDialog

#Region " Declarations, Constructor "
    Private Const SplashKey As String = "The Beauty of Fractals by H.O. Peitgen, P.H. Richter"
    Private Const Copyright As String = "Copyright © 2004-{0} Britetro, LLC"
    Private Const Version As String = "Version {0}"
    Private Const DocumentationVersion As String = "Documentation Version {0}"
    Private Const DocumentationOnline As String = "Documentation Online"
    Private mIsSplash As Boolean
    Private IsRegOk As Boolean

    Public Sub New(Optional ByVal isSplash As Boolean = False)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Initialize(isSplash)
    End Sub
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' In splash mode the key string goes to ProductInfo.AddString and the designer border stays.
    ''' Otherwise the form gets a fixed dialog border and the OK button is shown, since Not isSplash
    ''' is True in that branch.
    ''' </summary>
    Public Sub Initialize(ByVal isSplash As Boolean)
        mIsSplash = isSplash
        If mIsSplash Then
            ProductInfo.AddString(SplashKey)
        Else
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            cmdOK.Visible = Not isSplash
        End If
        Dim reg As New Registration(StartUp.Encryptor)
        IsRegOk = reg.IsRegistrationOk
    End Sub

    Public Sub ShowText()
        If IsRegOk Then
            lblUserName.Text = ProductInfo.RegisteredUser
            lblUserEmail.Text = ProductInfo.RegisteredUserEmail
        Else
            lblUserName.Text = "Unregistered"
            lblUserEmail.Text = ""
        End If
        lblLine1.Text = String.Format(AboutDialog.Copyright, Now.Year.ToString)
        lblLine3.Text = String.Format(AboutDialog.Version, ProductInfo.Version)
        lblLine4.Text = GetDocVersion()
        lblLicensedTo.Visible = True
        lblUserName.Visible = True
        lblUserEmail.Visible = True
        lblLine1.Visible = True
        lblLine2.Visible = True
        lblLine3.Visible = True
        lblLine4.Visible = True
    End Sub
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' A file containing "2.1" plus a newline becomes "Documentation Version 2.1" after Trim. An
    ''' empty path, or a read that fails after an alert is logged, falls through to "Documentation
    ''' Online". Finally closes the reader on every path.
    ''' </summary>
    Private Function GetDocVersion() As String
        Dim docFolder As String = ProductInfo.DocumentationFolder
        Dim docVersionFile As String = CommonTools.DocumentationVersionFile(docFolder)
        If Not String.IsNullOrEmpty(docVersionFile) Then
            Dim sr As StreamReader = Nothing
            Try
                sr = New StreamReader(docVersionFile)
                Dim versionText As String = sr.ReadToEnd()
                Return String.Format(AboutDialog.DocumentationVersion, versionText.Trim)
            Catch ex As Exception
                DebugOutput.Alert(String.Format("An error occurred while loading documentation version file '{0}' ({1}).", docVersionFile, ex.Message))
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Try
        End If
        Return DocumentationOnline
    End Function
#End Region

#Region " Event Handlers "
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        tmrLoad.Enabled = True
        MyBase.OnLoad(e)
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub tmrLoad_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLoad.Tick
        ' Disabling the timer first makes ShowText run once rather than on every interval.
        tmrLoad.Enabled = False
        ShowText()
    End Sub
#End Region

End Class
