Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The licence and trial check. A licence key is 16 bytes written as hex digits (dashes allowed),
''' and is valid when the Encryptor decrypts it to the first 8 bytes of the SHA-512 digest of the
''' registered user, email and registration ID. The trial runs TrialDays from the first check on
''' this machine; its start is kept encrypted in ProductStore, outside the Home folder.
''' </summary>
Public Class Registration
    Private Const TrialDays As Integer = 30

    Private m_User As String
    Private m_Email As String
    Private m_ID As String
    Private m_LicenseKey As String = ""
    Private m_Encryptor As Encryptor

    ''' <summary>
    ''' The registration stored in the registry.
    ''' </summary>
    Public Sub New(ByVal encryptor As Encryptor)
        Me.New(ProductInfo.RegisteredUser, ProductInfo.RegisteredUserEmail, ProductInfo.RegistrationID, encryptor)
        m_LicenseKey = ProductInfo.LicenseKey
    End Sub

    ''' <summary>
    ''' A registration still without a key: IsRegistrationOk is False until RegisterProduct
    ''' accepts one.
    ''' </summary>
    Public Sub New(ByVal user As String, ByVal email As String, ByVal id As String, ByVal encryptor As Encryptor)
        m_User = user
        m_Email = email
        m_ID = id
        m_Encryptor = encryptor
    End Sub

    Public Function IsRegistrationOk() As Boolean
        Return IsValidKey(m_LicenseKey)
    End Function

    ''' <summary>
    ''' Stores the user, email, registration ID and key only when the key is valid for them.
    ''' </summary>
    Public Function RegisterProduct(ByVal key As String) As Boolean
        If Not IsValidKey(key) Then Return False
        m_LicenseKey = key
        ProductInfo.RegisteredUser = m_User
        ProductInfo.RegisteredUserEmail = m_Email
        ProductInfo.RegistrationID = m_ID
        ProductInfo.LicenseKey = key
        Return True
    End Function

    ''' <summary>
    ''' True once TrialDays have passed since the trial started, when the clock is before that
    ''' start, or when the stored start cannot be read.
    ''' </summary>
    Public Function ProductTrialExpired() As Boolean
        Dim start As Date = TrialStart()
        Return Now < start OrElse Now > start.AddDays(TrialDays)
    End Function

    Private Function IsValidKey(ByVal key As String) As Boolean
        If String.IsNullOrEmpty(m_User) OrElse String.IsNullOrEmpty(key) Then Return False
        Try
            Dim hex As String = key.Replace("-", "").Trim
            Dim keyBytes(hex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To keyBytes.Length - 1
                keyBytes(i) = Convert.ToByte(hex.Substring(2 * i, 2), 16)
            Next
            ' A key that does not decrypt comes back as the single byte 0.
            Dim data As Byte() = m_Encryptor.Decrypt(keyBytes)
            Dim digest As Byte() = (New SHA512Managed).ComputeHash(Encoding.UTF8.GetBytes(m_User & m_Email & m_ID))
            If data.Length <> 8 Then Return False
            For i As Integer = 0 To 7
                If data(i) <> digest(i) Then Return False
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function TrialStart() As Date
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim path As String = MakePath(folder, ProductInfo.ProductStore)
        Try
            If Not CommonTools.FileExists(path) Then
                CreateFolder(folder)
                CreateFile(path, Convert.ToBase64String(m_Encryptor.Encrypt(Encoding.UTF8.GetBytes(Timestamp()))))
            End If
            Dim data As Byte() = m_Encryptor.Decrypt(Convert.FromBase64String(File.ReadAllText(path)))
            Return TimestampToDate(Encoding.UTF8.GetString(data))
        Catch ex As Exception
            Return Date.MinValue
        End Try
    End Function
End Class
