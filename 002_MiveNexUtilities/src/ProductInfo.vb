' Holds product-wide settings in shared members: version numbers, a home folder with named
' subfolders under it, and registration strings stored in the current user's registry. The shared
' constructor fills Home and RegHome, and every folder helper derives its path from Home on each
' call. So ResetProductHome changes where later calls point. Registry properties go through
' GetRegStr and SetRegStr, which swallow errors. The class also keeps scrambled UTF-8 copies of
' strings and builds Base64 SHA-512 file digests.
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text


''' <summary>
''' A LinkDemand for a strong-name identity means each immediate caller must be signed with the
''' matching public key, checked when the call is compiled to native code.
''' </summary>
<System.Security.Permissions.StrongNameIdentityPermission(Security.Permissions.SecurityAction.LinkDemand, PublicKey:= _
    "002400000480000094000000060200000024000052534131000400000100010055CAFD11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")> _
Public Class ProductInfo
    Public Shared ReadOnly ProductReleaseDate As Date
    Public Shared ReadOnly MajorVersion As Integer
    Public Shared ReadOnly MinorVersion As Integer

    Public Shared Home As String


    'the following are only used in Pathing and our Clients
    'as of 1.731 They are now used in our ReportSystem application.
    Private Const MyFilesLabel As String = "My Files"
    Private Const MyProgramsLabel As String = "My Programs"
    Private Const MyBackupsLabel As String = "My Backups"
    Private Const MyFractalImagesLabel As String = "My Fractal Images"


    Private Shared RegHome As String


    'used to encrypt lines in our source code
    Public Shared StringItems As ArrayList

    ''' <summary>
    ''' Runs once before first use of any shared member. It is the only place the ReadOnly version
    ''' fields are set.
    ''' </summary>
    Shared Sub New()
        ProductReleaseDate = New Date(2007, 12, 9)
        MajorVersion = 1
        MinorVersion = 22
        ' Home starts as a subfolder of CurrentFolder and can later be replaced with
        ' ResetProductHome.
        Home = MakePath(CurrentFolder, "MiveNex")
        ' The path begins with the HKEY_CURRENT_USER root name because Registry.GetValue and
        ' SetValue take a full key path as a string.
        RegHome = "HKEY_CURRENT_USER\Software\" & Application.CompanyName & "\MiveNex"
        StringItems = New ArrayList
    End Sub

    Private Shared Function ProductNameAndVersion() As String
        ' Only the major version is used, so MajorVersion 1 gives "<ProductName> 1.0" whatever the
        ' minor version is.
        Return Application.ProductName + " " + MajorVersion.ToString() + ".0"
    End Function

    Public Shared Sub ResetProductHome(ByVal pathHome As String)
        'this function changes our home folder for the rest of the session - USE with CAUTION only in Pathing UI NOT Library
        Home = CommonTools.FullPath(pathHome, Nothing)
    End Sub


    Public Shared Function MyFolder(ByVal name As String) As String
        'ONLY works with sveryday non-pathing apps
        Return MakePath(Home, name)
    End Function

    Public Shared Function MyFiles() As String
        Return MyFolder(MyFilesLabel)
    End Function

    Public Shared Function MyPrograms() As String
        Return MyFolder(MyProgramsLabel)
    End Function

    Public Shared Function MyBackups() As String
        Return MyFolder(MyBackupsLabel)
    End Function

    Public Shared Function MyFractalImages() As String
        Return MyFolder(MyFractalImagesLabel)
    End Function


    Public Shared Function MyProgram(ByVal name As String) As String
        Return MakePath(MyPrograms, name)
    End Function

    Public Shared Function MyFile(ByVal name As String) As String
        Return MakePath(MyFiles, name)
    End Function

    Public Shared Function CreateProductHome() As Boolean
        'only ran once in main method. Ensures we have create all our folders.
        CreateFolder(Home)
        ' Subfolders are attempted only when Home exists afterwards; otherwise the result is False
        ' and nothing else is created.
        If CommonTools.FolderExists(Home) Then
            CreateFolder(MyFiles)
            CreateFolder(MyPrograms)
            CreateFolder(MyBackups)
            CreateFolder(MyFractalImages)
            Return True

        Else
            Return False
        End If

    End Function




    Public Shared ReadOnly Property ProductStore() As String
        Get
            ' With the shared constructor's numbers this gives "<ProductName> 1.22.txt".
            Return Application.ProductName & " " & ProductInfo.Version & ".txt"
        End Get
    End Property

    Public Shared ReadOnly Property Version() As String
        Get
            Return MajorVersion.ToString & "." & MinorVersion.ToString
        End Get
    End Property

    Public Shared Property RegisteredUser() As String
        Get
            Return GetRegStr("Registered User", "")
        End Get
        Set(ByVal Value As String)
            SetRegStr("Registered User", Value)
        End Set
    End Property

    Public Shared Property RegisteredUserEmail() As String
        Get
            Return GetRegStr("Registered User Email", "")
        End Get
        Set(ByVal Value As String)
            SetRegStr("Registered User Email", Value)
        End Set
    End Property

    Public Shared Property RegistrationID() As String
        Get
            Return GetRegStr("Registration ID", "")
        End Get
        Set(ByVal Value As String)
            SetRegStr("Registration ID", Value)
        End Set
    End Property

    Public Shared Property LicenseKey() As String
        Get
            Return GetRegStr("License Key", "")
        End Get
        Set(ByVal Value As String)
            SetRegStr("License Key", Value)
        End Set
    End Property


    Public Shared Property DocumentationFolder() As String
        Get
            Return GetRegStr("Documentation Folder", "")
        End Get
        Set(ByVal Value As String)
            SetRegStr("Documentation Folder", Value)
        End Set
    End Property
    Public Shared Sub InitializeRegistryHive()
        Dim cu As RegistryKey = Registry.CurrentUser.CreateSubKey("Software")
        Dim comp As RegistryKey = cu.CreateSubKey(Application.CompanyName)
        ' Creates Software\<Company>\<ProductName> 1.0 under the current user. This differs from
        ' the key at RegHome that the registration properties read and write.
        Dim app As RegistryKey = comp.CreateSubKey(ProductNameAndVersion)
        app.Close()
        comp.Close()
    End Sub

    Private Shared Function GetRegStr(ByVal name As String, ByVal def As String) As String
        Try
            Dim s As String
            ' Registry.GetValue returns Nothing when the key itself is missing and def when only
            ' the value is missing; both cases end as def.
            s = CType(My.Computer.Registry.GetValue(RegHome, name, def), String)
            If (s Is Nothing) Then
                s = def
            End If
            Return s
        Catch ex As Exception
            Return def
        End Try
    End Function

    Private Shared Sub SetRegStr(ByVal name As String, ByVal value As String)
        Try
            ' SetValue creates the key if needed; any failure is ignored, so the caller gets no
            ' sign that the write failed.
            My.Computer.Registry.SetValue(RegHome, name, value)
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub AddString(ByVal s As String)
        If Not String.IsNullOrEmpty(s) Then
            ' Null and empty strings are skipped; the rest are stored only in scrambled form.
            StringItems.Add(Scramble(s))
        End If
    End Sub

    Private Shared Function Scramble(ByVal s As String) As Byte()
        Dim e As New UTF8Encoding
        Dim bytes As Byte() = e.GetBytes(s)
        Dim len As Integer = bytes.Length
        Dim i As Integer
        ' Walks adjacent byte pairs and recombines their high and low nibbles. Each step reuses
        ' the byte rewritten by the previous step, so the effect is cumulative. For example,
        ' 0x41,0x42 becomes 0x44,0x12. A single byte is returned unchanged.
        For i = 0 To len - 2
            Dim h As Integer = bytes(i)
            Dim l As Integer = bytes(i + 1)
            bytes(i) = CType((HiBits(h) * 16 + HiBits(l)), Byte)
            bytes(i + 1) = CType((LoBits(h) * 16 + LoBits(l)), Byte)
        Next
        Return bytes
    End Function

    Private Shared Function HiBits(ByVal c As Integer) As Integer
        Return (c \ 16) And &HF
    End Function

    Private Shared Function LoBits(ByVal c As Integer) As Integer
        Return c And &HF
    End Function

    Public Shared Function HashKey(ByVal path As String) As String
        'Creates a FileStream for the file.
        Dim fileStream As FileStream = New FileStream(path, _
                             FileMode.Open, FileAccess.Read)

        'Creates a cryptographic object used to execute the SHA512 
        'algorithm.
        Dim mySHA512 As SHA512Managed = New SHA512Managed
        Dim hashValue() As Byte

        ' SHA-512 yields 64 bytes, so the Base64 result is always 88 characters long.
        hashValue = mySHA512.ComputeHash(fileStream)
        Return Convert.ToBase64String(hashValue)
    End Function


    Public Shared Function MyHashKey() As String
        ' A Static local keeps the digest for the rest of the process after the first successful
        ' hash.
        Static digest As String = Nothing
        If digest Is Nothing Then
            ' The relative name is resolved against the current working directory. If the file is
            ' missing, the exception propagates and digest stays Nothing, so the next call tries
            ' again.
            digest = HashKey("Utilities.dll")
        End If
        Return digest
    End Function
End Class
