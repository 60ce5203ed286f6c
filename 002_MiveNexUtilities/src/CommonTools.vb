' Shared helper routines for a Windows Forms application cover several areas: a single lazily
' opened log file, existence checks and path manipulation, and opening URLs and documentation
' pages. They also pick a browser from the registry, show message boxes, select image encoders,
' and handle strings and timestamps. Relative and full paths resolve against a default folder,
' which is My Documents unless the caller passes another, and OpenURL combines FullPath with the
' blocked-extension regex before starting a process. OpenURL and OpenDocumentation first let the
' shell open the target; if that fails, they fall back to DefaultBrowserPath, which tries the
' current-user key, then the machine key, then a fixed program name. The only shared state is the
' log writer and the shutdown flag set by Shutdown.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class CommonTools

  Private Const LogFileName As String = "Fsk.log"
  ''' <summary>
  ''' The pattern is anchored at both ends and matched case-insensitively through reBlockedExt, so
  ''' "setup.EXE" matches but "setup.exe.txt" does not, because the listed extension must end the
  ''' string.
  ''' </summary>
  Private Const BlockedExt As String = "^.*\.(exe|dll|bat|cgi|cmd|com|bin" & _
    "|lnk|msi|cab|pif|scr|reg|lnk|vb|vbs|ws)$"

  ''' <summary>
  ''' Opened by the first WriteToLog call and kept open afterwards; it is not closed anywhere in
  ''' this class, so each write flushes to get the text onto disk.
  ''' </summary>
  Private Shared swLog As StreamWriter = Nothing
  ''' <summary>
  ''' Becomes True only after Shutdown has started the shutdown process without an exception.
  ''' </summary>
  Private Shared m_SystemShupdownInProgress As Boolean = False
  Private Shared reBlockedExt As New Regex(BlockedExt, _
    RegexOptions.Compiled Or RegexOptions.IgnoreCase)
  ''' <summary>
  ''' The default value of these keys names the browser, and the subkey
  ''' "&lt;name&gt;\shell\open\command" under them holds its command line.
  ''' </summary>
  Private Shared StartMenuInternetCurrentUser As String = "HKEY_CURRENT_USER\Software" & _
    "\Clients\StartMenuInternet"
  Private Shared StartMenuInternetLocalMachine As String = "HKEY_LOCAL_MACHINE\Software" & _
    "\Clients\StartMenuInternet"
  ''' <summary>
  ''' Last-resort program name, used when neither registry key yields a command.
  ''' </summary>
  Private Shared IE As String = "IEXPLORE.EXE"
  ' FILE AND DIRECTORY METHODS

  Public Sub New()

  End Sub

  ''' <summary>
  ''' On the first call the log is created under ProductInfo.Home with CreateText, which overwrites
  ''' any existing file, so each run starts a new log. If creation fails, swLog stays Nothing and
  ''' the next call tries again; errors are reported through DebugOutput.Alert and never thrown.
  ''' </summary>
  Public Shared Sub WriteToLog(ByVal data As String)
    Try
      If swLog Is Nothing Then
        Dim fi As FileInfo
        Dim logFilePath As String = System.IO.Path.Combine(ProductInfo.Home, LogFileName)
        fi = New FileInfo(logFilePath)
        swLog = fi.CreateText
      End If
      swLog.Write(data & vbCrLf)
      swLog.Flush()
    Catch ex As Exception
      DebugOutput.Alert(String.Format("An error occurred while writing to log " & _
        "file ({0}).", ex.Message))
    End Try
  End Sub

  ' path Shortcuts

  Public Shared Function FileExists(ByVal path As String) As Boolean
    ' A null or empty path, or one that FileInfo rejects, gives False instead of an exception; a
    ' path naming a directory also gives False.
    Try
      If Not String.IsNullOrEmpty(path) Then
        Dim fi As FileInfo = New FileInfo(path)
        Return fi.Exists
      End If
      Return False
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function FolderExists(ByVal path As String) As Boolean
    Try
      If Not String.IsNullOrEmpty(path) Then
        Dim di As DirectoryInfo = New DirectoryInfo(path)
        Return di.Exists
      End If
      Return False
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns the containing folder, e.g. "C:\a\b.txt" gives "C:\a"; any path FileInfo rejects gives
  ''' Nothing.
  ''' </summary>
  Public Shared Function Directory(ByVal path As String) As String
    Try
      Dim fi As FileInfo = New FileInfo(path)
      Return fi.DirectoryName
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Returns the extension without its dot, e.g. "photo.JPG" gives "JPG". A path with no extension
  ''' makes Extension empty, so Substring(1) throws and the result is Nothing.
  ''' </summary>
  Public Shared Function Suffix(ByVal path As String) As String
    Try
      Dim fi As FileInfo = New FileInfo(path)
      Return fi.Extension.Substring(1)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Sub CreateFolder(ByVal path As String)
    Try
      Dim di As DirectoryInfo = New DirectoryInfo(path)
      If Not di.Exists Then
        di.Create()
      End If
    Catch ex As Exception
      DebugOutput.Alert(String.Format("An error occurred while creating " & _
        "folder '{0}' ({1}).", path, ex.Message))
    End Try
  End Sub

  ''' <summary>
  ''' Data is written only when the file does not exist yet, so an existing file is left untouched;
  ''' Finally closes the writer even when Write fails.
  ''' </summary>
  Public Shared Sub CreateFile(ByVal path As String, ByVal data As String)
    Dim sw As StreamWriter = Nothing
    Try
      Dim fi As FileInfo = New FileInfo(path)
      If Not fi.Exists Then
        sw = fi.CreateText
        sw.Write(data)
        sw.Flush()
      End If
    Catch ex As Exception
      DebugOutput.Alert(String.Format("An error occurred while creating file " & _
        "'{0}' ({1}).", path, ex.Message))
    Finally
      If sw IsNot Nothing Then sw.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Only rooted paths are reduced to their file name; a relative "sub\x.txt " comes back trimmed
  ''' but otherwise whole. A null path fails at Trim and yields "" after an alert.
  ''' </summary>
  Public Shared Function BaseName(ByVal path As String) As String
    Try
      If System.IO.Path.IsPathRooted(path) Then
        Return System.IO.Path.GetFileName(path)
      Else
        Return path.Trim()
      End If
    Catch ex As Exception
      DebugOutput.Alert(String.Format("BaseName, path: '{0}' ({1}).", path, ex.Message))
      Return ""
    End Try
  End Function

  Public Shared Function BaseNameWithoutExtension(ByVal path As String) As String
    Try
      Return System.IO.Path.GetFileNameWithoutExtension(path)
    Catch ex As Exception
      DebugOutput.Alert(String.Format("BaseNameWithoutExtension, path: '{0}' " & _
        "({1}).", path, ex.Message))
      Return ""
    End Try
  End Function

  ' path Builder

  Public Shared Function MakePath(ByVal folder As String, ByVal name As String) As String
    ' Path.Combine throws on invalid path characters or a null argument, and this concatenation
    ' with a backslash is then used instead. When name is rooted, Combine returns name alone.
    Try
      Return System.IO.Path.Combine(folder, name)
    Catch ex As Exception

    End Try
    Return folder & "\" & name
  End Function

  ''' <summary>
  ''' The default-folder prefix is removed only when the rooted path continues with a separator
  ''' right after it. With defaultFolder "C:\Docs" (7 chars) and path "C:\Docs\a\b.txt", pth(7) is
  ''' '\' and the prefix matches case-insensitively, giving "a\b.txt". "C:\Docsx\f" is returned
  ''' unchanged, and so is every path when defaultFolder itself ends in a separator.
  ''' </summary>
  Public Shared Function RelativePath(ByVal path As String, Optional ByVal defaultFolder As String = Nothing) As String
    If path Is Nothing Then Return ""
    Dim pth As String = path.Trim()
    Try
      If System.IO.Path.IsPathRooted(pth) Then
        If defaultFolder Is Nothing Then
          defaultFolder = CommonTools.MyDocuments()
        End If
        Dim len As Integer = defaultFolder.Length
        If pth.Length > len Then
          Dim sep As Char = pth(len)
          If (sep = System.IO.Path.DirectorySeparatorChar OrElse sep = System.IO.Path.AltDirectorySeparatorChar) Then
            Dim folder As String = pth.Substring(0, len)
            If StringMatch(folder, defaultFolder) Then
              Return pth.Substring(len + 1)
            End If
          End If
        End If
      End If
    Catch ex As Exception
    End Try
    Return pth
  End Function

  ''' <summary>
  ''' Null gives ""; an empty or rooted trimmed path is returned as is. A relative path is joined to
  ''' the folder, e.g. "pics\a.png" with "C:\Docs" gives "C:\Docs\pics\a.png".
  ''' </summary>
  Public Shared Function FullPath(ByVal path As String, Optional ByVal defaultFolder As String = Nothing) As String
    If path Is Nothing Then Return ""
    Dim pth As String = path.Trim()
    Try
      If pth.Length <> 0 AndAlso Not System.IO.Path.IsPathRooted(pth) Then
        If defaultFolder Is Nothing Then
          defaultFolder = CommonTools.MyDocuments()
        End If
        Return CommonTools.MakePath(defaultFolder, pth)
      End If
    Catch ex As Exception
    End Try
    Return pth
  End Function

  ' APP ENVIRONMENT

  Public Shared Sub OpenURL(ByVal targetURL As String)
    If targetURL Is Nothing Then
      CommonTools.ShowError("OpenURL: The target URL is not set.")
      Return
    End If
    If targetURL.Length > 5 Then
      If CommonTools.StringMatch(targetURL.Substring(0, 5), "file:") Then
        If targetURL.Length > 7 AndAlso CommonTools.StringMatch( _
          targetURL.Substring(0, 7), "file://") Then
          targetURL = "file://" & CommonTools.FullPath(targetURL.Substring(7), ProductInfo.MyFiles())
        Else
          targetURL = "file://" & CommonTools.FullPath(targetURL.Substring(5), ProductInfo.MyFiles())
        End If
        If CommonTools.IsBlockedExt(targetURL) Then
          CommonTools.ShowError(String.Format("The link '{0}' is an " & _
            "executable file and cannot be used in this context.", _
            targetURL))
          Return
        End If
      End If
    End If
    ' The shell opens the target by its association first. If that throws, the URL is passed as
    ' the argument to the browser command found in the registry.
    Try
      System.Diagnostics.Process.Start(targetURL)
    Catch ex As Exception
      Try
        Dim psi As ProcessStartInfo = New ProcessStartInfo( _
          CommonTools.DefaultBrowserPath(), targetURL)
        System.Diagnostics.Process.Start(psi)
      Catch ex1 As Exception
        CommonTools.ShowError(String.Format("An error occurred trying " & _
           "to open the page '{0}' ({1}).", targetURL, ex1.Message))
      End Try
    End Try
  End Sub

  Public Shared Function SystemShupdownInProgress() As Boolean
    Return CommonTools.m_SystemShupdownInProgress
  End Function

  Public Shared Sub Shutdown()
    Try
      ' The switches request a shutdown (-s) that forces applications closed (-f) after a
      ' 15-second delay (-t 15).
      System.Diagnostics.Process.Start("shutdown.exe", "-s -f -t 15")
      CommonTools.m_SystemShupdownInProgress = True
    Catch ex As Exception
      CommonTools.ShowError(String.Format("An error occurred trying to run " & _
        "shutdown command ({0}).", ex.Message))
    End Try
  End Sub

  ''' <summary>
  ''' Any exception during matching, such as from a null string, counts as blocked.
  ''' </summary>
  Public Shared Function IsBlockedExt(ByVal s As String) As Boolean
    Try
      Return CommonTools.reBlockedExt.Match(s).Success
    Catch ex As Exception
      Return True
    End Try
  End Function

  ' PROPERTY EDITOR TOOLS
  Public Shared Function BrowseForFolder(ByVal prompt As String, ByRef path As String) As Boolean
    ' The ByRef path changes only when the user confirms with OK. The dialog starts at path if
    ' that folder exists, otherwise at My Documents, and it is disposed in Finally. After an
    ' exception the message is shown and the final line returns False.
    Dim d As FolderBrowserDialog = New FolderBrowserDialog()
    Try
      d.Description = prompt
      d.ShowNewFolderButton = False
      If CommonTools.FolderExists(path) Then
        d.SelectedPath = path
      Else
        d.SelectedPath = CommonTools.MyDocuments()
      End If
      d.RootFolder = System.Environment.SpecialFolder.Desktop
      Dim res As DialogResult = d.ShowDialog()
      If res = DialogResult.OK Then
        path = d.SelectedPath
        Return True
      Else
        Return False
      End If
    Catch ex As Exception
      CommonTools.ShowError(ex.Message)
    Finally
      d.Dispose()
    End Try
    Return False
  End Function


  ' MY DOCUMENTS

  Public Shared Function MyDocuments() As String
    Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
  End Function

  Public Shared Function CurrentFolder() As String
    Return System.Environment.CurrentDirectory
  End Function

  ' DOCUMENTATION

  Public Shared Function DocumentationVersionFile(ByVal folder As String) As String
    ' The fskweb subfolder is checked before the folder itself; the result is Nothing when the
    ' folder or both files are missing.
    If CommonTools.FolderExists(folder) Then
      Dim path As String = folder & "\fskweb\version.txt"
      If CommonTools.FileExists(path) Then Return path
      path = folder & "\version.txt"
      If CommonTools.FileExists(path) Then Return path
    End If
    Return Nothing
  End Function

  Public Shared Function IsDocumentationHome(ByVal folder As String) As Boolean
    If CommonTools.FolderExists(folder) Then
      Dim path As String = folder & "\fskweb\index.htm"
      If CommonTools.FileExists(path) Then Return True
      path = folder & "\index.htm"
      If CommonTools.FileExists(path) Then Return True
    End If
    Return False
  End Function

  Private Shared Function DocumentationRoot() As String
    Dim folder As String = ProductInfo.DocumentationFolder
    If CommonTools.FolderExists(folder) Then
      Dim path As String = folder & "\fskweb\index.htm"
      If CommonTools.FileExists(path) Then Return "file://" & folder & "\fskweb"
      path = folder & "\index.htm"
      If CommonTools.FileExists(path) Then
        Return "file://" & folder
      End If
    End If
    Return "http://www.product-site.example"
  End Function

  Public Shared Sub OpenDocumentation(Optional ByVal page As String = "index.htm")
    Dim target As String
    ' Backslashes become slashes so that nested pages such as "help\intro.htm" join the URL root;
    ' an empty or missing page then falls back to index.htm.
    page = Replace(page, "\", "/")
    If String.IsNullOrEmpty(page) Then page = "index.htm"
    target = DocumentationRoot() & "/" & page
    Try
      System.Diagnostics.Process.Start(target)
    Catch ex As Exception
      Try
        Dim psi As ProcessStartInfo = New ProcessStartInfo( _
          CommonTools.DefaultBrowserPath(), target)
        System.Diagnostics.Process.Start(psi)
      Catch ex1 As Exception
        CommonTools.ShowError(String.Format("An error occurred trying to " & _
           "open the page '{0}' ({1}).", target, ex1.Message))
      End Try
    End Try
  End Sub

  Private Shared Function DefaultBrowserNameCurrentUser() As String
    Try
      ' Reads the key's default (unnamed) value; callers treat a null and an empty result alike as
      ' "no browser".
      Return CStr(My.Computer.Registry.GetValue(CommonTools.StartMenuInternetCurrentUser, "", ""))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Private Shared Function DefaultBrowserNameLocalMachine() As String
    Try
      Return CStr(My.Computer.Registry.GetValue(CommonTools.StartMenuInternetLocalMachine, "", ""))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' The command is looked up under the current-user key first; if that is empty, the same browser
  ''' name is tried under the machine key.
  ''' </summary>
  Private Shared Function DefaultBrowserPathCurrentUser() As String
    Dim browserPath As String
    Dim browserName As String = DefaultBrowserNameCurrentUser()
    If String.IsNullOrEmpty(browserName) Then Return Nothing
    Dim regPath As String = CommonTools.StartMenuInternetCurrentUser & "\" & _
      browserName & "\shell\open\command"
    Try
      browserPath = CStr(My.Computer.Registry.GetValue(regPath, "", ""))
      If String.IsNullOrEmpty(browserPath) Then
        browserPath = CStr(My.Computer.Registry.GetValue(CommonTools.StartMenuInternetLocalMachine & _
          "\" & browserName & "\shell\open\command", "", ""))
      End If
    Catch ex As Exception
      browserPath = Nothing
    End Try
    Return browserPath
  End Function

  Private Shared Function DefaultBrowserPathLocalMachine() As String
    Dim browserPath As String
    Dim browserName As String = DefaultBrowserNameLocalMachine()
    If String.IsNullOrEmpty(browserName) Then Return Nothing
    Dim regPath As String = CommonTools.StartMenuInternetLocalMachine & "\" & _
      browserName & "\shell\open\command"
    Try
      browserPath = CStr(My.Computer.Registry.GetValue(regPath, "", ""))
    Catch ex As Exception
      browserPath = Nothing
    End Try
    Return browserPath
  End Function

  ''' <summary>
  ''' Order: the current-user setting, then the machine setting, then the fixed fallback name, so
  ''' the result is never empty.
  ''' </summary>
  Private Shared Function DefaultBrowserPath() As String
    Dim browserPath As String = CommonTools.DefaultBrowserPathCurrentUser()
    If Not String.IsNullOrEmpty(browserPath) Then Return browserPath
    browserPath = CommonTools.DefaultBrowserPathLocalMachine()
    If Not String.IsNullOrEmpty(browserPath) Then Return browserPath
    Return CommonTools.IE
  End Function

  ' USER MESSAGES

  Public Shared Sub ShowError(ByVal message As String)
    ' The caption is the application's product name; ShowInformation differs only in its icon.
    System.Windows.Forms.MessageBox.Show(message, System.Windows.Forms.Application.ProductName, _
      MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
  End Sub

  Public Shared Sub ShowInformation(ByVal message As String)
    System.Windows.Forms.MessageBox.Show(message, System.Windows.Forms.Application.ProductName, _
      MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
  End Sub

  ' IMAGES
  Public Shared Function EditorNodeArray(ByVal editors As ArrayList) As IPropertiesEditorNode()
    ' Copies the list into a typed array. An empty list gives Nothing, not an empty array, and an
    ' element that is not an IPropertiesEditorNode makes CopyTo throw.
    If editors.Count > 0 Then
      Dim r(editors.Count - 1) As IPropertiesEditorNode
      editors.ToArray().CopyTo(r, 0)
      Return r
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Makes two passes: the first counts non-GIF encoders so the array can be sized exactly, the
  ''' second fills it in the original order. GIF is recognised by comparing FormatID with
  ''' ImageFormat.Gif.Guid.
  ''' </summary>
  Public Shared Function MyEncoders() As ImageCodecInfo()
    Dim n As Integer = 0
    Dim encoders As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
    If encoders Is Nothing Then Return Nothing
    For Each ice As ImageCodecInfo In encoders
      If Not ice.FormatID.Equals(ImageFormat.Gif.Guid) Then n += 1
    Next
    If n = 0 Then
      CommonTools.ShowError("No image encoders found!")
      Return Nothing
    End If
    Dim encoderList(n - 1) As ImageCodecInfo
    n = 0
    For i As Integer = 0 To encoders.Length - 1
      If Not encoders(i).FormatID.Equals(ImageFormat.Gif.Guid) Then
        encoderList(n) = encoders(i)
        n += 1
      End If
    Next
    Return encoderList
  End Function

  Public Shared Function MyEncoderParameters(ByVal processAlpha As Boolean) As EncoderParameters
    ' 32 bits keeps an alpha channel and 24 drops it; quality comes from GlobalState.ImageQuality
    ' and sits in slot 0, before colour depth.
    Dim colorDepth As Integer = CInt(IIf(processAlpha, 32, 24))
    Dim encParams As EncoderParameters = New EncoderParameters(2)
    encParams.Param(0) = New EncoderParameter(Encoder.Quality, CLng(GlobalState.ImageQuality))
    encParams.Param(1) = New EncoderParameter(Encoder.ColorDepth, CLng(colorDepth))
    Return encParams
  End Function

  ''' <summary>
  ''' Each item keeps the index of its encoder, so a selected list index maps straight back to the
  ''' array. An encoder described as "JPEG" with extensions "*.JPG;*.JPEG" gives "JPEG
  ''' (*.jpg;*.jpeg)".
  ''' </summary>
  Public Shared Function EncoderItems(ByVal encoders As ImageCodecInfo()) As String()
    Dim items As ArrayList = New ArrayList
    For i As Integer = 0 To encoders.Length - 1
      Dim ice As ImageCodecInfo = encoders(i)
      Dim txt As String = String.Format("{0} ({1})", ice.FormatDescription, _
        ice.FilenameExtension.ToLower())
      items.Add(txt)
    Next i
    Return CType(items.ToArray(GetType(String)), String())
  End Function

  ''' <summary>
  ''' Only the controls in the given array are visited, not their children, and only NumericTextBox
  ''' instances get a tip.
  ''' </summary>
  Private Shared Sub AddNumericTextBoxToolTips(ByVal tips As System.Windows.Forms.ToolTip, ByVal controls As System.Windows.Forms.Control())
    For Each ctrl As System.Windows.Forms.Control In controls
      If TypeOf (ctrl) Is NumericTextBox Then
        Dim cpt As NumericTextBox = CType(ctrl, NumericTextBox)
        tips.SetToolTip(ctrl, cpt.Tooltip())
      End If
    Next
  End Sub

  ''' <summary>
  ''' True needs at least two characters with a quote at both ends, so "\"\"" counts as quoted; a
  ''' null string throws.
  ''' </summary>
  Public Shared Function IsQuotedString(ByVal s As String) As Boolean
    If s.Length < 2 OrElse s(0) <> ControlChars.Quote OrElse _
       s(s.Length - 1) <> ControlChars.Quote Then Return False
    Return True
  End Function

  Public Shared Function RemoveQuotes(ByVal s As String) As String
    ' Drops the first and last characters without checking them, so callers test IsQuotedString
    ' first; "\"ab\"" gives "ab", and a string shorter than two characters throws.
    Return s.Substring(1, s.Length - 2)
  End Function

  Public Shared Function StringMatch(ByVal s As String, ByVal stringToMatch As String) As Boolean
    ' Case-insensitive and culture-sensitive; two Nothing values compare as equal.
    Return (String.Compare(s, stringToMatch, True) = 0)
  End Function

  Public Shared Function StringMatch(ByVal s As String, ByVal pos As Integer, ByVal stringToMatch As String) As Boolean
    ' Compares stringToMatch.Length characters of s starting at pos, e.g. "Hello.TXT", 6, "txt"
    ' gives True; a pos at or past the end gives False.
    If pos < s.Length Then
      Return (String.Compare(s, pos, stringToMatch, 0, stringToMatch.Length, True) = 0)
    End If
    Return False
  End Function

  Public Shared Function StringReplace(ByVal s As String, ByVal find As String, ByVal replacement As String) As String
    ' A null or empty input yields "" rather than Nothing.
    If (s Is Nothing OrElse s.Length = 0) Then Return ""
    Return Replace(s, find, replacement)
  End Function

  Public Shared Function Timestamp() As String
    ' Produces "yyyy.MM.dd HH:mm:ss" in local 24-hour time, 19 characters, with fields at the
    ' fixed offsets that TimestampToDate reads back.
    Dim t As DateTime = Now()
    Return Format(t.Year, "0000") & "." & _
           Format(t.Month, "00") & "." & _
           Format(t.Day, "00") & " " & _
           Format(t.Hour, "00") & ":" & _
           Format(t.Minute, "00") & ":" & _
           Format(t.Second, "00")
  End Function

  Public Shared Function TimestampToDate(ByVal s As String) As DateTime
    ' Parses digits at offsets 0, 5, 8, 11, 14 and 17 and ignores the separators. A shorter string
    ' or non-digits throw, and the DateTime constructor throws on out-of-range values such as
    ' month 13.
    Dim year As Integer = Integer.Parse(s.Substring(0, 4))
    Dim month As Integer = Integer.Parse(s.Substring(5, 2))
    Dim day As Integer = Integer.Parse(s.Substring(8, 2))
    Dim hour As Integer = Integer.Parse(s.Substring(11, 2))
    Dim minute As Integer = Integer.Parse(s.Substring(14, 2))
    Dim second As Integer = Integer.Parse(s.Substring(17, 2))
    Dim d2 As New DateTime(year, month, day, hour, minute, second)
    Return d2
  End Function

End Class
