''' <summary>
''' Dialog that collects a user name, email, registration ID and license key, typed in or taken from
''' clipboard text, and accepts them only when the registration check passes. Loading from the
''' clipboard fills all four boxes at once or none. OK passes the box contents to the registration
''' object and closes with an OK result on success, while Cancel closes with a Cancel result.
''' </summary>
Public Class RegisterProduct

    Sub New()
        InitializeComponent()
        Initialize()
    End Sub

    Private Sub Initialize()
        'Initialize form values
        txtRegisteredUser.Text = _
            "Unregistered"
        txtRegisteredUserEmail.Text = _
            ""
        txtRegistrationID.Text = _
            "00000000-00000000-00000000-00000000"
        txtLicenseKey.Text = _
            "00000000-00000000-00000000-00000000"
    End Sub

    Private Function ClipboardDataPresent() As Boolean
        Dim iData As IDataObject = Clipboard.GetDataObject
        Return iData.GetDataPresent(DataFormats.Text)
    End Function

    Private Sub LoadClipboardData()
        Dim iData As IDataObject = Clipboard.GetDataObject
        If iData.GetDataPresent(DataFormats.Text) = True Then
            Dim Data As String = CStr(iData.GetData(DataFormats.Text))
            ' Line endings are reduced to bare line feeds so that splitting on LF gives one entry
            ' per clipboard line with no stray carriage returns.
            Data = Utilities.CommonTools.StringReplace(Data, ControlChars.CrLf, ControlChars.Lf)
            Dim Block As String() = Split(Data, vbLf)
            ' Each lookup key is the caption of the matching form label, so a clipboard line must
            ' start with that exact caption, including its colon.
            Dim regName As String = LookupAttribute(Me.lblRegisteredUser.Text, Block)
            Dim regEmail As String = LookupAttribute(Me.lblRegisteredUserEmail.Text, Block)
            Dim regID As String = LookupAttribute(Me.lblRegistrationID.Text, Block)
            Dim licenseKey As String = LookupAttribute(Me.lblLicenseKey.Text, Block)
            ' The boxes are replaced only when all four values were found and are not empty; any
            ' gap leaves the boxes as they were and falls through to the error below.
            If (Not String.IsNullOrEmpty(regName)) AndAlso _
                (Not String.IsNullOrEmpty(regEmail)) AndAlso _
                (Not String.IsNullOrEmpty(regID)) AndAlso _
                (Not String.IsNullOrEmpty(licenseKey)) Then
                'Found all data
                txtRegisteredUser.Text = regName
                txtRegisteredUserEmail.Text = regEmail
                txtRegistrationID.Text = regID
                txtLicenseKey.Text = licenseKey
                Return
            End If
        End If
        Utilities.CommonTools.ShowError("The Clipboard does not contain complete licensing information.")
    End Sub

    Private Function LookupAttribute(ByVal name As String, ByVal block As String()) As String
        Dim BlockEnd As Integer = block.Length - 1
        Dim BlockLine As String
        Dim p As Integer
        Dim label As String
        For i As Integer = 0 To BlockEnd
            BlockLine = block(i)
            ' The first colon separates label from value, so a value may itself contain colons; a
            ' colon at position zero is skipped because there is no label before it.
            p = BlockLine.IndexOf(":")
            If p > 0 Then
                ' The label keeps its colon, so the line "  License Key: AB-CD " gives the label
                ' "License Key:" and the value "AB-CD"; the match is case-sensitive.
                label = BlockLine.Substring(0, p + 1).Trim
                If (Not String.IsNullOrEmpty(label)) Then
                    If String.Compare(name, label, False) = 0 Then
                        'Found a match
                        Return BlockLine.Substring(p + 1).Trim
                    End If
                End If
            End If
        Next
        'No match found
        Return Nothing
    End Function

    Private Sub cmdLoad_Click(sender As System.Object, e As System.EventArgs) Handles cmdLoad.Click
        LoadClipboardData()
    End Sub

    Private Sub cmdOk_Click(sender As System.Object, e As System.EventArgs) Handles cmdOk.Click
        Dim rr As New Utilities.Registration(txtRegisteredUser.Text, _
            txtRegisteredUserEmail.Text, txtRegistrationID.Text, StartUp.Encryptor())
        ' On failure the dialog stays open with the entered values so they can be corrected.
        If rr.RegisterProduct(txtLicenseKey.Text) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            Utilities.CommonTools.ShowError("The licensing information is not valid.")
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdHelp_Click(sender As System.Object, e As System.EventArgs) Handles cmdHelp.Click
        Utilities.CommonTools.OpenDocumentation("support\reg.htm")
    End Sub
End Class
