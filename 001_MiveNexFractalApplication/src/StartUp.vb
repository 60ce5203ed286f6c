' Starts the application and owns its windows for the whole session. Main gives the UI thread a
' '.' decimal separator. InitializeApplication then reads /home: arguments and refuses a second
' instance on the same Home folder, using a named mutex plus a locked temp file. Behind a splash
' dialog it builds the preview, global state and debug objects, then loads state, macros,
' gradients and the default fractal. Generators, gradient browsers, object browsers and macro
' editors each sit in a list that their Closing handlers prune, and browsers and editors are
' reused by a case-insensitive path match. Closing the last generator runs Shutdown, which closes
' the other windows, saves state, backs up the user's programs and ends the message loop.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Security.Permissions
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports MiveNex.FractalTools
Imports ComplexExprMacros = MiveNex.FractalTools.ComplexExpr.ComplexExprMacros
Imports MiveNex.ImageTools
Imports MiveNex.Utilities

''' <summary>
''' LinkDemand checks only the immediate caller, which must be signed with the strong-name key given
''' here.
''' </summary>
<StrongNameIdentityPermission(SecurityAction.LinkDemand, PublicKey:="002400000480000094000000060200000024000052534131000400000100010055CAFD11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")>
Friend Module StartUp

    Public MyPrintDocument As New PrintDoc

    ''' <summary>
    ''' Carries a message meant for the user; Main catches it separately and shows only that text,
    ''' without the stack trace added for other exceptions.
    ''' </summary>
    Private Class InitializationException
        Inherits ApplicationException

        Private m_Reason As String

        Public Sub New(ByVal reason As String)
            MyBase.New()
            m_Reason = reason
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                Return m_Reason
            End Get
        End Property
    End Class

    <STAThread()>
    Public Sub Main(ByVal args() As String)
        Try
            'Hack to force valid doubles using the '.' radix. I don't have time to fully fix this...
            Dim nf As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
            ' CurrentCulture may be read-only, so a writable clone is changed; only NumberFormat
            ' is swapped, and dates and other settings keep the user's culture.
            Dim ci As CultureInfo = CType(CultureInfo.CurrentCulture.Clone, CultureInfo)
            ci.NumberFormat = nf
            Thread.CurrentThread.CurrentCulture = ci
            Thread.CurrentThread.CurrentUICulture = ci

            ' Must run before any control exists, and the splash dialog in InitializeApplication
            ' is the first one.
            Application.EnableVisualStyles()
            InitializeApplication(args)
            ' No main form is passed, so the loop keeps running until Shutdown calls
            ' Application.ExitThread after the last generator closes.
            Application.Run()
        Catch ex As InitializationException
            CommonTools.ShowError(ex.Message)
        Catch ex As Exception
            Dim message As New StringBuilder
            message.Append(String.Format("An unhandled error has caused the application to close ({0}).", ex.Message) + vbCrLf)
            message.Append(vbCrLf + ex.StackTrace)
            CommonTools.ShowError(message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called from the last generator's Closing handler. Browsers and editors close before
    ''' state is saved, and Application.Run ends last, once the generator has finished closing.
    ''' </summary>
    Private Sub Shutdown()
        CloseAllGradientBrowsers()
        CloseAllObjectBrowsers()
        CloseAllMacroEditors()
        SaveGlobalState()
        ' Each shutdown copies the programs into a new folder named by the current time.
        BackupMyPrograms()
        AddHandler Application.Idle, AddressOf ExitWhenIdle
    End Sub

    ''' <summary>
    ''' ExitThread rather than Exit: Exit asks the open windows to close again, and the preview and
    ''' debug windows refuse and only hide.
    ''' </summary>
    Private Sub ExitWhenIdle(ByVal sender As Object, ByVal e As EventArgs)
        ' Unhooked first so the exit is requested only once, even if Idle fires again.
        RemoveHandler Application.Idle, AddressOf ExitWhenIdle
        Application.ExitThread()
    End Sub

    ''' <summary>
    ''' These three are created in SetupGlobalObjects before any state is loaded; preview and
    ''' debugging are exposed read-only below.
    ''' </summary>
    Private preview As FractalPreview
    Private debugging As FractalDebug
    Private appGlobalState As GlobalState

    Private Sub InitializeApplication(ByVal args() As String)
        ' Only the "/home:" prefix is recognised. For example "/home:X" resets Home to "X", and
        ' any other argument is reported and skipped. Home must be set before IsRunning, because
        ' the mutex name includes it.
        For Each arg As String In args
            If CommonTools.StringMatch(arg, 0, "/home:") Then
                ProductInfo.ResetProductHome(arg.Substring("/home:".Length))
            Else
                DebugOutput.Alert(String.Format("Unknown command line argument ignored: {0}", arg))
            End If
        Next

        If IsRunning() Then
            Throw New InitializationException("Only 1 instance of this application can be hooked to a given Home folder.")
        Else
            SetupEnvironment()

            ' No message loop is running yet, so Update forces the splash to paint before the slow
            ' loading steps.
            Dim splash As New AboutDialog(True) : splash.Show() : splash.ShowText() : splash.Update()
            ' Order matters: appGlobalState must exist before LoadGlobalState, and the debug
            ' window starts processing only after the splash is closed.
            SetupGlobalObjects()
            LoadGlobalState()
            LoadMacros()
            InitializeGradientArrays()
            LoadDefaultFractal()
            splash.Close()
            debugging.ActivateProcessing()
        End If
    End Sub

    ''' <summary>
    ''' Looked up inside the Home folder by GetDefaultFractal.
    ''' </summary>
    Private Const DefaultFractalName As String = "My Default Fractal.xml"
    Private Const ProductTitle As String = "MiveNex"
    Private Const ProductAuthor As String = "Alex Sample"
    Private Const ProductKey As String = "Leonardo Da Vinci, Felix Christian Klein"

    ''' <summary>
    ''' Kept in module fields so the mutex and the file lock stay held for as long as the process
    ''' runs.
    ''' </summary>
    Private mutexLock As Mutex
    Private lockFile As FileStream

    Private Function IsRunning() As Boolean
        Try
            Dim isCreated As Boolean = False
            ' isCreated is False when a mutex with this name already exists, which means another
            ' instance is using the same Home.
            mutexLock = New Mutex(False, MutexName(), isCreated)
            If Not isCreated Then Return True
            ' Under Mono a named mutex is seen only inside its own process, so a file named after
            ' it (escaped), in the temp folder, is locked too; another process cannot lock it again.
            lockFile = New FileStream(Path.Combine(Path.GetTempPath(), Uri.EscapeDataString(MutexName())), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            Try
                ' Locks the first byte; an IOException means another process already holds it.
                lockFile.Lock(0, 1)
            Catch ex As IOException
                Return True
            End Try
            Return False
        Catch ex As Exception
            ' Any other failure is treated as no other instance, so startup goes on.
            Return False
        End Try
    End Function

    Public Function DefaultFileName() As String
        ' Colons are replaced by dots because ':' is not allowed in Windows file names.
        Return "New Fractal " + CommonTools.StringReplace(CommonTools.Timestamp, ":", ".")
    End Function

    Private Function MutexName() As String
        Const Guid As String = "{2fee57f9-2709-4a81-800d-5a50a15ec8f7}"
        Dim M As String = Guid + ":" + ProductInfo.Home
        ' A backslash is allowed only in the "Global\" prefix, so those from the Home path become
        ' underscores. Lowercasing gives one name for the same folder typed in any case: a Home of
        ' "C:\Data" yields a name ending ":c:_data".
        Return "Global\" + CommonTools.StringReplace(M, "\", "_").ToLower
    End Function

    Private Sub SetupEnvironment()
        ProductInfo.AddString(ProductTitle)
        ProductInfo.AddString(ProductAuthor)
        ProductInfo.AddString(ProductKey)
        ProductInfo.InitializeRegistryHive()
        If Not ProductInfo.CreateProductHome() Then
            Throw New InitializationException(String.Format("Unable to create the product's Home folder '{0}'.", ProductInfo.Home))
        End If
        ' Runs only after the Home folder is known to exist.
        Fractal.SetupDataFiles()
    End Sub

    Private Sub SetupGlobalObjects()
        preview = New FractalPreview
        appGlobalState = New GlobalState
        debugging = New FractalDebug
    End Sub

    Private Sub LoadMacros()
        Dim macros As ComplexExprMacros
        macros = ComplexExprMacros.BuiltInMacros()
        macros = ComplexExprMacros.MyMacros()
    End Sub

    Public Function Encryptor() As Encryptor
        ' The Static local keeps one Encryptor for the process, built from ComplexExpr.Key() on
        ' the first call.
        Static instance As Encryptor = Nothing
        If instance Is Nothing Then instance = New Encryptor(ComplexExpr.Key())
        Return instance
    End Function

    Public ReadOnly Property PreviewWindow() As FractalPreview
        Get
            Return preview
        End Get
    End Property

    Public ReadOnly Property DebugWindow() As FractalDebug
        Get
            Return debugging
        End Get
    End Property

    ''' <summary>
    ''' Windows are added here when opened and removed by their Closing handlers, so each list holds
    ''' only open windows.
    ''' </summary>
    Private generators As New ArrayList
    Private gradientBrowsers As New ArrayList
    Private objectBrowsers As New ArrayList
    Private macroEditors As New ArrayList
    ''' <summary>
    ''' Set and cleared by LockGenerator/UnlockGenerator; while set, IsGeneratorReady refuses new
    ''' work.
    ''' </summary>
    Private IsBusy As Boolean = False

    Public Sub BackupMyPrograms()
        ' BackupName is read once, so every file lands in the same time-stamped folder, named with
        ' hyphens rather than colons.
        Dim BackupPath As String = Path.Combine(ProductInfo.MyBackups, BackupName)
        Dim MyPrograms As New DirectoryInfo(ProductInfo.MyPrograms)
        Dim MyBackupsFolder As New DirectoryInfo(BackupPath)
        Dim files() As FileInfo = MyPrograms.GetFiles("*.xml")
        ' No backup folder is created when there are no *.xml programs.
        If Not files Is Nothing AndAlso files.Length <> 0 Then
            If Not MyBackupsFolder.Exists Then
                MyBackupsFolder.Create() : MyBackupsFolder.CreationTime = Now
            End If
            For Each file As FileInfo In files
                ' CopyTo is called without overwrite, so each file is copied into the folder just
                ' named.
                file.CopyTo(Path.Combine(BackupPath, file.Name))
            Next
        End If
    End Sub

    Private Function BackupName() As String
        Return String.Format("My Programs {0:yyyy\-MM\-dd HH\-mm\-ss}", Now)
    End Function

    Public Sub LockGenerator()
        IsBusy = True
    End Sub

    Public Sub UnlockGenerator()
        IsBusy = False
    End Sub

    Public Sub OpenNewGenerator(ByVal f As Fractal, Optional ByVal path As String = "")
        Dim generator As New FractalGenerator(f, path)
        ' Hooked before Show so that closing any generator removes it from the list and may
        ' trigger Shutdown.
        AddHandler generator.Closing, AddressOf GeneratorClosing
        generators.Add(generator)
        generator.Show()
    End Sub

    Public Function IsGeneratorReady() As Boolean
        If IsBusy Then
            CommonTools.ShowError(String.Format("{0} is busy. Please try again when the current task is complete.", Application.ProductName))
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub CloseAllGenerators()
        Dim remaining As Integer = generators.Count
        ' Each Close normally removes the generator through GeneratorClosing, so index 0 is always
        ' the next one. If the count no longer equals remaining, an entry was not removed and the
        ' loop stops instead of closing the same window again. For example, with 3 open, the first
        ' close leaves remaining = 2 and Count = 2, so the loop goes on.
        Do While remaining <> 0
            Dim generator As FractalGenerator = CType(generators(0), FractalGenerator)
            generator.Close()
            remaining -= 1
            If remaining <> generators.Count Then Exit Do
        Loop
    End Sub

    Private Sub GeneratorClosing(ByVal sender As Object, ByVal e As CancelEventArgs)
        generators.Remove(sender)
        If generators.Count = 0 Then Shutdown()
    End Sub

    Public Sub PlayMusic()
        Try
            Dim musicPath As String = Path.Combine(ProductInfo.Home, "running.mid")
            If CommonTools.FileExists(musicPath) Then
                ' Starting the .mid file by name lets the shell open it with its associated
                ' program; any failure is ignored below.
                Dim player As New Process
                player.StartInfo.FileName = musicPath
                player.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                player.Start()
            End If
        Catch ex As Exception
            '/// Just eat the exception
        End Try
    End Sub

    Public Function GetDefaultFractal() As Fractal
        ' When busy, an error has already been shown and Nothing is returned, so callers must test
        ' for Nothing.
        If IsGeneratorReady() Then
            Dim fileName As String = Path.Combine(ProductInfo.Home, DefaultFractalName)
            Dim rootElement As String

            If CommonTools.FileExists(fileName) Then
                rootElement = XMLTools.LoadDocumentElement(fileName)
                ' The root element must match "Fractal" before the full load, with f.Load as the
                ' callback.
                If Not rootElement Is Nothing AndAlso CommonTools.StringMatch(rootElement, "Fractal") Then
                    Dim f As New Fractal
                    If XMLTools.Load("Fractal", fileName, Nothing, AddressOf f.Load) Then
                        Return f
                    End If
                End If
                ' Any failure on an existing file falls back to the built-in default after this
                ' message.
                CommonTools.ShowError(String.Format("An error occurred trying to open file '{0}'. Using system default fractal instead.", fileName))
            End If
            Return SystemDefaultFractal()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes a fresh Fractal to an XML string and reads it back, so the result matches what
    ''' loading a saved file produces. If any step throws, a plain new Fractal is returned. The
    ''' Finally block closes only writers or readers left open, because the normal path sets them to
    ''' Nothing after closing.
    ''' </summary>
    Private Function SystemDefaultFractal() As Fractal
        Dim xtw As XMLTools.XmlTextWriterEx = Nothing
        Dim xtr As XMLTools.XmlTextReaderEx = Nothing
        Dim f As New Fractal
        Try
            Dim sb As New StringBuilder
            xtw = New XMLTools.XmlTextWriterEx(sb)
            xtw.Formatting = Formatting.Indented
            xtw.Indentation = 2 : xtw.QuoteChar = """"c
            xtw.WriteStartDocument(True)
            f.Save(xtw)
            xtw.WriteEndDocument()
            xtw.Close() : xtw = Nothing
            Dim s As String = sb.ToString
            xtr = New XMLTools.XmlTextReaderEx(s)
            xtr.WhitespaceHandling = WhitespaceHandling.None
            ' Skips the XML declaration so the reader sits on the root element when f.Load starts.
            xtr.MoveToContent()
            f.Load(xtr)
            xtr.Close() : xtr = Nothing
            Return f
        Catch ex As Exception
            Return New Fractal()
        Finally
            If Not xtw Is Nothing Then xtw.Close()
            If Not xtr Is Nothing Then xtr.Close()
        End Try
    End Function

    Public Sub LoadDefaultFractal()
        Dim f As Fractal = GetDefaultFractal()
        If Not f Is Nothing Then OpenNewGenerator(f, "")
    End Sub

    Public Sub OpenNewMacroEditor(ByVal macros As ComplexExprMacros)
        ' Lookup is by case-insensitive path; an editor already open for the same macro set is
        ' restored and brought forward instead of being opened twice.
        Dim me_ As MacroEditor = LookupMacroEditor(macros.Path)
        If me_ Is Nothing Then
            AddMacroEditor(macros)
        Else
            me_.WindowState = FormWindowState.Normal
            me_.Show()
            me_.BringToFront()
        End If
    End Sub

    Private Sub AddMacroEditor(ByVal macros As ComplexExprMacros)
        Dim me_ As New MacroEditor(macros)
        AddHandler me_.Closing, AddressOf MacroEditorClosing
        macroEditors.Add(me_)
        me_.Show()
    End Sub

    Private Function LookupMacroEditor(ByVal path As String) As MacroEditor
        For index As Integer = 0 To macroEditors.Count - 1
            Dim me_ As MacroEditor = CType(macroEditors(index), MacroEditor)
            If String.Compare(me_.Macros().Path, path, True) = 0 Then Return me_
        Next
        Return Nothing
    End Function

    Private Sub CloseAllMacroEditors()
        ' Each Close removes index 0 through MacroEditorClosing, which lets this loop end.
        Do While macroEditors.Count <> 0
            Dim me_ As MacroEditor = CType(macroEditors(0), MacroEditor)
            me_.Close()
        Loop
    End Sub

    Private Sub MacroEditorClosing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim me_ As MacroEditor = CType(sender, MacroEditor)
        macroEditors.Remove(sender)
    End Sub

    Public Sub OpenNewGradientBrowser(ByVal gradients As GradientArray)
        ' Same reuse rule as macro editors: one browser per gradient set path.
        Dim gb As GradientBrowser = LookupGradientBrowser(gradients.Path)
        If gb Is Nothing Then
            AddGradientBrowser(gradients)
        Else
            gb.WindowState = FormWindowState.Normal
            gb.Show()
            gb.BringToFront()
        End If
    End Sub

    Private Sub AddGradientBrowser(ByVal gradients As GradientArray)
        Dim gb As New GradientBrowser(gradients)
        AddHandler gb.Closing, AddressOf GradientBrowserClosing
        gradientBrowsers.Add(gb)
        gb.Show()
    End Sub

    Private Function LookupGradientBrowser(ByVal path As String) As GradientBrowser
        For index As Integer = 0 To gradientBrowsers.Count - 1
            Dim gb As GradientBrowser = CType(gradientBrowsers(index), GradientBrowser)
            If String.Compare(gb.Gradients().Path, path, True) = 0 Then Return gb
        Next
        Return Nothing
    End Function

    Private Sub CloseAllGradientBrowsers()
        ' Relies on GradientBrowserClosing removing each browser as it closes.
        Do While gradientBrowsers.Count <> 0
            Dim gb As GradientBrowser = CType(gradientBrowsers(0), GradientBrowser)
            gb.Close()
        Loop
    End Sub

    Private Sub GradientBrowserClosing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim gb As GradientBrowser = CType(sender, GradientBrowser)
        gradientBrowsers.Remove(sender)
    End Sub

    ''' <summary>
    ''' WithEvents lets OpenBrowserRequest handle both arrays; the handlers attach when
    ''' InitializeGradientArrays assigns them.
    ''' </summary>
    Private WithEvents BuiltinGradientSet As GradientArray

    Private WithEvents MyGradients As GradientArray

    Private Sub InitializeGradientArrays()
        BuiltinGradientSet = GradientArray.BuiltInGradients
        MyGradients = GradientArray.MyGradients
    End Sub

    Private Sub OpenBrowserRequest(ByVal sender As Object, ByVal e As EventArgs) _
        Handles BuiltinGradientSet.OpenBrowserRequest, MyGradients.OpenBrowserRequest
        ' The sender is the gradient array that raised the request, and it is opened or brought to
        ' front.
        OpenNewGradientBrowser(CType(sender, GradientArray))
    End Sub

    Public Sub OpenNewObjectBrowser(ByVal accessor As IObjectAccessor)
        ' One object browser per accessor path, compared without regard to case.
        Dim ob As ObjectBrowser = LookupObjectBrowser(accessor.Path())
        If ob Is Nothing Then
            AddObjectBrowser(accessor)
        Else
            ob.WindowState = FormWindowState.Normal
            ob.Show()
            ob.BringToFront()
        End If
    End Sub

    Private Sub AddObjectBrowser(ByVal accessor As IObjectAccessor)
        Dim ob As New ObjectBrowser(accessor)
        AddHandler ob.Closing, AddressOf ObjectBrowserClosing
        objectBrowsers.Add(ob)
        ob.Show()
    End Sub

    Private Function LookupObjectBrowser(ByVal path As String) As ObjectBrowser
        For index As Integer = 0 To objectBrowsers.Count - 1
            Dim ob As ObjectBrowser = CType(objectBrowsers(index), ObjectBrowser)
            If String.Compare(ob.Accessor().Path(), path, True) = 0 Then Return ob
        Next
        Return Nothing
    End Function

    Private Sub CloseAllObjectBrowsers()
        ' Relies on ObjectBrowserClosing removing each browser as it closes.
        Do While objectBrowsers.Count <> 0
            Dim ob As ObjectBrowser = CType(objectBrowsers(0), ObjectBrowser)
            ob.Close()
        Loop
    End Sub

    Private Sub ObjectBrowserClosing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim ob As ObjectBrowser = CType(sender, ObjectBrowser)
        objectBrowsers.Remove(sender)
    End Sub

    Private Sub LoadGlobalState()
        ' Called at startup after appGlobalState is created; SaveGlobalState writes it back during
        ' Shutdown.
        appGlobalState.LoadXML()
    End Sub

    Private Sub SaveGlobalState()
        appGlobalState.Save()
    End Sub

End Module
