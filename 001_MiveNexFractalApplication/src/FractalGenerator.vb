' Hosts one fractal in a window. It keeps an edited copy of the fractal's settings, renders those
' settings into the displayed fractal, and lets the user zoom, pick points, trace orbits, save
' properties and images, and run batch renders. Three Fractal objects are kept: m_Working is what
' the properties editor changes, m_Current is rendered from it by Go and GenerateFractalImage, and
' m_Initial is the last loaded or saved snapshot that AreChangesPending compares against to drive
' the asterisk in the titles. A GeneratorState value decides what a mouse click or a Go does, and
' UpdateGeneratorState keeps toolbar, menus and cursor in step with it. Long renders call back
' through the ITaskController members, which update the status bar and raise
' TaskCancelledException once Stop has been confirmed.
Imports MiveNex.FractalTools
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports System.ComponentModel
Imports System.IO
Imports System.Drawing.Imaging

''' <summary>
''' The runtime checks at link time that any caller of this class is signed with the strong name
''' whose public key is given here.
''' </summary>
<System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.LinkDemand, _
PublicKey:="002400000480000094000000060200000024000052534131000400000100010055CAFD1" & _
"1A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F" & _
"31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32" & _
"E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA" _
)> Public Class FractalGenerator
    Implements Utilities.ITaskController

    ''' <summary>
    ''' One Browser per user-owned object collection, built once and shared by every generator
    ''' window. PopulateOpenMenu adds each one, in this order, as an item under the "My" branch of
    ''' the Open menu. Both transformation entries use Transformation.ObjectAccessor, one over the
    ''' symmetry list and one over the plain list.
    ''' </summary>
    Private Shared m_MyBrowsers() As Browser = New Browser() _
        {
        New Browser(New FractalTools.AlternateValue.ObjectAccessor(FractalTools.AlternateValueArray.MyAlternateValues)), _
        New Browser(New FractalTools.ClassicController.ObjectAccessor(FractalTools.ClassicControllerArray.MyControllers)), _
        New Browser(New FractalTools.ClassicMasterController.ObjectAccessor(FractalTools.ClassicMasterControllerArray.MyControllers)), _
        New Browser(New FractalTools.FractalEquation.ObjectAccessor(FractalTools.FractalEquationArray.MyEquations)), _
        New Browser(New FractalTools.OrbitTrapController.ObjectAccessor(FractalTools.OrbitTrapControllerArray.MyControllers)), _
        New Browser(New FractalTools.OrbitTrapInstructions.ObjectAccessor(FractalTools.OrbitTrapInstructionsArray.MyOrbitTraps)), _
        New Browser(New FractalTools.OrbitTrapMasterController.ObjectAccessor(FractalTools.OrbitTrapMasterControllerArray.MyControllers)), _
        New Browser(New FractalTools.OrbitalController.ObjectAccessor(FractalTools.OrbitalControllerArray.MyControllers)), _
        New Browser(New FractalTools.OrbitalEquation.ObjectAccessor(FractalTools.OrbitalEquationArray.MyEquations)), _
        New Browser(New FractalTools.OrbitalMasterController.ObjectAccessor(FractalTools.OrbitalMasterControllerArray.MyControllers)), _
        New Browser(New FractalTools.Transformation.ObjectAccessor(FractalTools.TransformationArray.MySymmetryTransformations)), _
        New Browser(New FractalTools.Transformation.ObjectAccessor(FractalTools.TransformationArray.MyTransformations)) _
        }

    ''' <summary>
    ''' The same twelve kinds as m_MyBrowsers, but over the built-in collections, listed under the
    ''' "Built-in" branch of the Open menu.
    ''' </summary>
    Private Shared m_BuiltInBrowsers() As Browser = New Browser() _
        {
        New Browser(New FractalTools.AlternateValue.ObjectAccessor(FractalTools.AlternateValueArray.BuiltInAlternateValues)), _
        New Browser(New FractalTools.ClassicController.ObjectAccessor(FractalTools.ClassicControllerArray.BuiltInControllers)), _
        New Browser(New FractalTools.ClassicMasterController.ObjectAccessor(FractalTools.ClassicMasterControllerArray.BuiltInControllers)), _
        New Browser(New FractalTools.FractalEquation.ObjectAccessor(FractalTools.FractalEquationArray.BuiltInEquations)), _
        New Browser(New FractalTools.OrbitTrapController.ObjectAccessor(FractalTools.OrbitTrapControllerArray.BuiltInControllers)), _
        New Browser(New FractalTools.OrbitTrapInstructions.ObjectAccessor(FractalTools.OrbitTrapInstructionsArray.BuiltInOrbitTraps)), _
        New Browser(New FractalTools.OrbitTrapMasterController.ObjectAccessor(FractalTools.OrbitTrapMasterControllerArray.BuiltInControllers)), _
        New Browser(New FractalTools.OrbitalController.ObjectAccessor(FractalTools.OrbitalControllerArray.BuiltInControllers)), _
        New Browser(New FractalTools.OrbitalEquation.ObjectAccessor(FractalTools.OrbitalEquationArray.BuiltInEquations)), _
        New Browser(New FractalTools.OrbitalMasterController.ObjectAccessor(FractalTools.OrbitalMasterControllerArray.BuiltInControllers)), _
        New Browser(New FractalTools.Transformation.ObjectAccessor(FractalTools.TransformationArray.BuiltInSymmetryTransformations)), _
        New Browser(New FractalTools.Transformation.ObjectAccessor(FractalTools.TransformationArray.BuiltInTransformations)) _
        }

    Private Shared m_CheckRegistration As Boolean = True

    ''' <summary>
    ''' The copy the properties editor edits; its events drive the modified flag and property
    ''' resets. Because it is WithEvents, assigning a new Fractal moves those handlers to the new
    ''' object.
    ''' </summary>
    Private WithEvents m_Working As Fractal
    ''' <summary>
    ''' The fractal that was last rendered and is shown; the information windows, image saving and
    ''' mouse picks read from it.
    ''' </summary>
    Private m_Current As Fractal
    ''' <summary>
    ''' Snapshot of the settings as loaded or last saved. It stays Nothing for a fractal with no
    ''' file, and AreChangesPending then compares against the default fractal instead.
    ''' </summary>
    Private m_Initial As Fractal = Nothing
    ''' <summary>
    ''' Current interaction mode; it is assigned only inside UpdateGeneratorState, so the controls
    ''' always match it.
    ''' </summary>
    Private m_GeneratorState As GeneratorState = GeneratorState.Idle
    Private m_FractalPropertiesEditor As FractalPropertiesEditor
    Private m_FractalDataInformation As FractalDataInformation
    Private m_FractalInformation As FractalInformation
    ''' <summary>
    ''' Set by Cancel and consumed, then cleared, by CheckForCancel.
    ''' </summary>
    Private m_Cancelled As Boolean = False
    ''' <summary>
    ''' Cursors read from resources stored beside this type; the hourglass is shown while Busy and
    ''' the cross in the point-picking modes.
    ''' </summary>
    Private m_HourglassArrowCursor As New System.Windows.Forms.Cursor(Me.GetType, "HourglassArrow.cur")
    Private m_CrossCursor As New System.Windows.Forms.Cursor(Me.GetType, "cross_rm.cur")
    ''' <summary>
    ''' Image pixel picked by a double click; only Go reads it, in the ZoomingIn2x state.
    ''' </summary>
    Private m_ImagePoint As PointI
    ''' <summary>
    ''' Pixel size of the last render, compared with m_Working.Pixels to decide whether the window
    ''' should be resized.
    ''' </summary>
    Private m_ImageSize As PointI
    ''' <summary>
    ''' Result of the last registration check in ValidateState; UpdateEnabled uses it for the
    ''' register command.
    ''' </summary>
    Private m_IsRegistered As Boolean = False
    ''' <summary>
    ''' Whether the working settings differ from the snapshot; shown as an asterisk after the name
    ''' in every title.
    ''' </summary>
    Private m_IsChanged As Boolean = False
    Private m_Folder As String = ""
    Private m_Name As String = ""
    ''' <summary>
    ''' Orbit from the last ShowOrbit; DrawOrbit draws m_Orbit from index 0 up to m_OrbitCount.
    ''' </summary>
    Private m_OrbitCount As Integer
    Private m_Orbit() As Fractal.OrbitPointInfo

    ''' <summary>
    ''' Tick count at the last ITaskController Start, used for elapsed and remaining time.
    ''' </summary>
    Private m_TaskStartTime As Integer
    ''' <summary>
    ''' Whole seconds elapsed at the last status update, so the remaining-time text is rebuilt at
    ''' most once per second.
    ''' </summary>
    Private m_TaskInSeconds As Integer
    ''' <summary>
    ''' Text put in front of each task name during scaled and batch renders, such as "Cell 2 of 4,
    ''' ".
    ''' </summary>
    Private m_TaskPrefix As String = ""
    Private m_TaskName As String = ""

    ''' <summary>
    ''' Builds the form, then installs f through Reset, so the constructor and later replacements
    ''' share one path. The first render waits for the Load event and tmrLoad.
    ''' </summary>
    Public Sub New(ByVal f As Fractal, ByVal path As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Reset(f, path)
        'Add any initialization after the InitializeComponent() call
        AddHandler picFractal.MouseDoubleClick, AddressOf picFractal_MouseDoubleClick
    End Sub

    ''' <summary>
    ''' The interaction mode of the window. Busy is set while rendering. The zoom, preview, orbit
    ''' and point modes change what a click on the image does and what Go applies before rendering.
    ''' </summary>
    Public Enum GeneratorState
        Busy
        Idle
        ZoomingIn2x
        ZoomingIn
        ZoomingOut
        PreviewJulia
        ShowOrbit
        GetPoint
    End Enum

    ''' <summary>
    ''' How GenerateImageSet sizes each fractal of a batch; the values line up by index with
    ''' ConstraintDescriptors.
    ''' </summary>
    Public Enum ImageSizeConstraint
        None 'As given in properties file
        ResetSmallestDimension 'Set smallest dimension to Size
        ResetLargestDimension 'Set largest dimension to Size
    End Enum

    ''' <summary>
    ''' Returns one label per ImageSizeConstraint value in declaration order, so CInt of a value
    ''' indexes its label. The array is built on the first call, and the same instance is returned
    ''' afterwards.
    ''' </summary>
    Public Shared Function ConstraintDescriptors() As String()
        Static description() As String
        If description Is Nothing Then
            description = New String() _
            {
            "As given in properties file", _
            "Set smallest dimension to Size", _
            "Set largest dimension to Size" _
            }
        End If
        Return description
    End Function

    ''' <summary>
    ''' Exposes the rendered fractal, not the copy being edited.
    ''' </summary>
    Public ReadOnly Property Fractal() As Fractal
        Get
            Return m_Current
        End Get
    End Property

    ''' <summary>
    ''' Forces a full collection and waits for finalizers. It is called after large fractals or cell
    ''' images are released, so their memory is reclaimed before the next render.
    ''' </summary>
    Private Sub ForceCG()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Releases and drops all three fractals; called before a new fractal is installed and when the
    ''' window closes.
    ''' </summary>
    Private Sub ReleaseFractals()
        If m_Current IsNot Nothing Then
            m_Current.Release()
            m_Current = Nothing
        End If
        If m_Working IsNot Nothing Then
            m_Working.Release()
            m_Working = Nothing
        End If
        If m_Initial IsNot Nothing Then
            m_Initial.Release()
            m_Initial = Nothing
        End If
        ForceCG()
    End Sub

    ''' <summary>
    ''' Handles the working fractal's CheckModifiedFlag event. The check runs only while the window
    ''' is still unmodified, so once the asterisk appears it stays until a save, load or reset
    ''' recomputes the flag through UpdatePath or ResetWorkingProperties.
    ''' </summary>
    Private Sub CheckModifiedFlag(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Working.CheckModifiedFlag
        If Not m_IsChanged Then
            m_IsChanged = AreChangesPending(False)
            If m_IsChanged Then
                UpdateTitles()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the saved snapshot with a copy of the working settings and releases the old one.
    ''' DoSave calls this before UpdatePath, so the recomputed flag compares against what was just
    ''' written.
    ''' </summary>
    Private Sub UpdateInitial()
        If m_Initial IsNot Nothing Then m_Initial.Release()
        m_Initial = m_Working.Clone
    End Sub

    ''' <summary>
    ''' With no path, the window gets StartUp.DefaultFileName and no folder; otherwise the folder
    ''' and the name without extension are taken from the path. The modified flag is then recomputed
    ''' against the snapshot and the titles are refreshed.
    ''' </summary>
    Private Sub UpdatePath(ByVal path As String)
        If String.IsNullOrEmpty(path) Then
            m_Folder = ""
            m_Name = StartUp.DefaultFileName
        Else
            m_Folder = Utilities.CommonTools.Directory(path)
            m_Name = Utilities.CommonTools.BaseNameWithoutExtension(path)
        End If
        m_IsChanged = AreChangesPending(False)
        UpdateTitles()
    End Sub

    ''' <summary>
    ''' Sets the title of this window and of its three companion windows, with an asterisk after the
    ''' name when changes are pending. For a name "spiral" with changes, the editor shows "spiral* -
    ''' Fractal Properties". The companion windows must still exist, so this cannot run after
    ''' OnClosing has disposed them.
    ''' </summary>
    Private Sub UpdateTitles()
        Dim title As String
        If m_IsChanged Then
            title = m_Name + "*"
        Else
            title = m_Name
        End If
        Me.Text = title + " - MiveNex"
        m_FractalPropertiesEditor.Text = title + " - Fractal Properties"
        m_FractalDataInformation.Text = title + " - Fractal Data Information"
        m_FractalInformation.Text = title + " - Fractal Information"
    End Sub

    ''' <summary>
    ''' Folder plus the name without extension, offered as the default in the save dialog; a window
    ''' with no folder gives just the name.
    ''' </summary>
    Private Function Filename() As String
        If String.IsNullOrEmpty(m_Folder) Then
            Return m_Name
        Else
            Return IO.Path.Combine(m_Folder, m_Name)
        End If
    End Function

    ''' <summary>
    ''' Handles the working fractal's ResetProperties event by discarding the edits. The working
    ''' copy is released and recloned from the rendered fractal, and the editor is pointed at the
    ''' new copy.
    ''' </summary>
    Private Sub ResetWorkingProperties(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Working.ResetProperties
        If m_Working IsNot Nothing Then m_Working.Release()
        m_Working = m_Current.Clone()
        If m_FractalPropertiesEditor Is Nothing Then
            m_FractalPropertiesEditor = New FractalPropertiesEditor(m_Working)
        Else
            m_FractalPropertiesEditor.Reset(m_Working)
        End If
        m_IsChanged = AreChangesPending(False)
        UpdateTitles()
    End Sub


    ''' <summary>
    ''' Installs f as the rendered fractal and, through a clone, as the working copy; the instance
    ''' passed in becomes owned by this window and is released by ReleaseFractals. A snapshot is
    ''' taken only when a path is given, so a fractal with no file counts as changed whenever it
    ''' differs from the default. The companion windows are created on the first call and reset on
    ''' later ones.
    ''' </summary>
    Public Sub Reset(ByVal f As Fractal, ByVal path As String)
        ReleaseFractals()
        m_Current = f
        m_Working = f.Clone()
        If Not String.IsNullOrEmpty(path) Then m_Initial = m_Working.Clone()
        If m_FractalPropertiesEditor Is Nothing Then
            m_FractalPropertiesEditor = New FractalPropertiesEditor(m_Working)
        Else
            m_FractalPropertiesEditor.Reset(m_Working)
        End If
        If m_FractalDataInformation Is Nothing Then
            m_FractalDataInformation = New FractalDataInformation(m_Current)
        Else
            m_FractalDataInformation.Reset(m_Current)
        End If
        If m_FractalInformation Is Nothing Then
            m_FractalInformation = New FractalInformation(m_Current)
        Else
            m_FractalInformation.Reset(m_Current)
        End If
        UpdatePath(path)
        ResetStatusBar()
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Prepares the Open menu and a blank 24-bit image of the fractal's size, then starts tmrLoad,
    ''' so the first render runs from the timer tick rather than inside the Load handler. A failure
    ''' to create the bitmap is shown, but loading continues.
    ''' </summary>
    Private Sub Loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PopulateOpenMenu()
        ' AutoSize makes the picture box take the size of each image assigned to it.
        picFractal.SizeMode = PictureBoxSizeMode.AutoSize
        Try
            picFractal.Image = New Bitmap(m_Current.Pixels.X, m_Current.Pixels.Y, PixelFormat.Format24bppRgb)
        Catch ex As System.Exception
            CommonTools.ShowError(String.Format("An error occurred while loading fractal ({0}).", ex.Message))
        End Try
        tmrLoad.Enabled = True
    End Sub

    ''' <summary>
    ''' Hides the three companion windows when this window is minimized; restoring this window does
    ''' not show them again.
    ''' </summary>
    Private Sub FractalGenerator_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            m_FractalPropertiesEditor.Hide()
            m_FractalDataInformation.Hide()
            m_FractalInformation.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Width and height of the window frame, that is, the difference between window size and client
    ''' size. They are shared, measured once on the first load tick, and then used by every window
    ''' to turn a wanted client size into a window size.
    ''' </summary>
    Private Shared m_DeltaX As Integer = 0
    Private Shared m_DeltaY As Integer = 0

    ''' <summary>
    ''' Runs once: the timer switches itself off, measures the frame if no window has done so yet,
    ''' and does the first render with isLoading so the window is sized to the image.
    ''' </summary>
    Private Sub tmrLoad_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrLoad.Tick
        tmrLoad.Enabled = False
        If (m_DeltaX = 0) AndAlso (m_DeltaY = 0) Then
            m_DeltaX = Me.Width - Me.ClientSize.Width
            m_DeltaY = Me.Height - Me.ClientSize.Height
        End If
        GenerateFractalImage(True)
    End Sub

    ''' <summary>
    ''' Asks for confirmation and, on OK, calls CommonTools.Shutdown before closing every generator
    ''' window; a cancelled prompt leaves everything running.
    ''' </summary>
    Private Sub RequestShutdown()
        Dim prompt As ShutdownPrompt
        prompt = New ShutdownPrompt
        If prompt.ShowDialog() = Windows.Forms.DialogResult.OK Then
            CommonTools.Shutdown()
            StartUp.CloseAllGenerators()
        End If
        prompt.Dispose()
    End Sub

    ''' <summary>
    ''' Rechecks registration after each render and keeps the result for UpdateEnabled.
    ''' </summary>
    Private Sub ValidateState()
        Dim registration As Utilities.Registration
        registration = New Utilities.Registration(StartUp.Encryptor())
        m_IsRegistered = registration.IsRegistrationOk
        ' When not registered, the application exits if the rendered fractal is valid but not
        ' marked.
        If Not m_IsRegistered Then
            ' A render stopped before it made an image (My Macros not compiling) has nothing to mark.
            If Not m_Current.IsMarked AndAlso m_Current.IsValid Then
                Application.Exit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renders the working settings into m_Current and shows the result. The previous mode is
    ''' saved, Busy is set for the render, and the mode is restored afterwards through ResetState,
    ''' so a tool such as Julia preview stays selected across renders while a zoom mode ends.
    ''' isLoading forces the window to fit the image; optimize is passed through to
    ''' Fractal.GenerateFractalImage.
    ''' </summary>
    Private Sub GenerateFractalImage(ByVal isLoading As Boolean, Optional ByVal optimize As Boolean = True)
        Dim previousState As GeneratorState
        Dim sizeChanged As Boolean
        Dim doResize As Boolean
        Dim width As Integer
        Dim height As Integer
        Dim workingArea As Rectangle
        previousState = m_GeneratorState
        UpdateGeneratorState(GeneratorState.Busy)
        ResetStatusBar("Working...")
        ' Pull pending edits from the properties editor into m_Working before anything reads it.
        m_FractalPropertiesEditor.UpdateData(True)
        ' Compare the last rendered size with the size about to be rendered; a change resizes the
        ' window only when GlobalState.AutoResize is on.
        sizeChanged = ((m_ImageSize.X <> m_Working.Pixels.X) OrElse (m_ImageSize.Y <> m_Working.Pixels.Y))
        doResize = (isLoading OrElse (GlobalState.AutoResize AndAlso sizeChanged))
        ' The render runs between StartUp.LockGenerator and UnlockGenerator, and m_ImageSize is
        ' updated inside that lock.
        StartUp.LockGenerator()
        m_Current.GenerateFractalImage(Me, m_Working, optimize)
        m_ImageSize = m_Current.Pixels
        StartUp.UnlockGenerator()
        ' The registration check comes after the render because it reads whether m_Current is
        ' marked and valid.
        ValidateState()
        picFractal.Image = m_Current.FractalImage
        ' The window size is the image size plus the frame, toolbar and status bar, capped to the
        ' screen's working area. For example, an 800x600 image with a 16x39 frame and bars of 28
        ' and 22 pixels needs 816x689. On a working area 650 pixels high this becomes 650, giving
        ' a client height of 611.
        workingArea = SystemInformation.WorkingArea
        width = m_ImageSize.X + m_DeltaX
        height = m_ImageSize.Y + m_DeltaY + Me.tbToolbar.Height + Me.statusBar.Height
        If width > workingArea.Size.Width Then
            width = workingArea.Size.Width
        End If
        If height > workingArea.Size.Height Then
            height = workingArea.Size.Height
        End If
        If doResize Then
            Me.ClientSize = New Size(width - m_DeltaX, height - m_DeltaY)
        End If
        ResetStatusBar()
        ResetState(previousState)
        NotifyOnCompletion()
    End Sub
    ''' <summary>
    ''' Chooses the mode to return to after a render. Julia preview and orbit mode are kept only
    ''' while the new fractal still supports them, and point picking is always kept. Every other
    ''' mode, including the zoom modes and Busy, falls back to Idle. Because the current mode is
    ''' Busy at this point, the toggle in UpdateGeneratorState does not turn the chosen mode off.
    ''' </summary>
    Private Sub ResetState(ByVal state As GeneratorState)
        Select Case state
            Case GeneratorState.PreviewJulia
                If Not PreviewJuliaOk() Then
                    state = GeneratorState.Idle
                End If
            Case GeneratorState.ShowOrbit
                If Not ShowOrbitOk() Then
                    state = GeneratorState.Idle
                End If
            Case GeneratorState.GetPoint
                'Do nothing - state ok
            Case Else
                state = GeneratorState.Idle
        End Select
        UpdateGeneratorState(state)
    End Sub

    ''' <summary>
    ''' Plays the chime in the background when GlobalState.NotifyOnCompletion is set, so the call
    ''' returns at once.
    ''' </summary>
    Private Sub NotifyOnCompletion()
        If GlobalState.NotifyOnCompletion Then
            My.Computer.Audio.Play(My.Resources.CHIMES, _
              Microsoft.VisualBasic.AudioPlayMode.Background)
        End If
    End Sub

    ''' <summary>
    ''' Shows a status text and an empty, visible progress bar with a 0 to 100 range, the range the
    ''' Update callback writes into.
    ''' </summary>
    Private Sub ResetStatusBar(ByVal status As String)
        statusPanel.Text = status
        With statusBar.progressBar
            .Minimum = 0
            .Maximum = 100
            .Value = 0
            .Show()
        End With
    End Sub

    ''' <summary>
    ''' Returns to the idle look: "Ready" text and a hidden, zeroed progress bar.
    ''' </summary>
    Private Sub ResetStatusBar()
        statusPanel.Text = "Ready"
        With statusBar.progressBar
            .Minimum = 0
            .Maximum = 100
            .Value = 0
            .Hide()
        End With
    End Sub

    Private Sub HandleCommand_New()
        StartUp.LoadDefaultFractal()
    End Sub

    ''' <summary>
    ''' Replaces this window's fractal with the default one and renders it. With no path, there is
    ''' no snapshot, so the window counts as unmodified only while it equals the default. Nothing
    ''' happens if no default fractal is returned.
    ''' </summary>
    Private Sub HandleCommand_Reset()
        Dim defaultFractal As Fractal = StartUp.GetDefaultFractal()
        If defaultFractal IsNot Nothing Then
            Reset(defaultFractal, "")
            Go(True)
        End If
    End Sub

    ''' <summary>
    ''' Opens a file chosen by the user according to its extension, compared in lower case. Xml
    ''' files go to OpenXMLDocument, ugr files are read as gradients into a new gradient browser,
    ''' and anything else is reported. A name without an extension is ignored, and any exception
    ''' during loading is shown as an error.
    ''' </summary>
    Private Sub HandleCommand_Open()
        Dim path As String = ""
        If GlobalState.BrowseForFile(path) Then
            Try
                Dim suffix As String = CommonTools.Suffix(path)
                If suffix IsNot Nothing Then
                    path = GlobalState.FullPathToMyFile(path)
                    suffix = suffix.ToLower()
                    Select Case suffix
                        Case "xml"
                            OpenXMLDocument(path)
                        Case "ugr"
                            Dim gradientArray As GradientArray = New GradientArray(path)
                            gradientArray.LoadUFGradient()
                            StartUp.OpenNewGradientBrowser(gradientArray)
                        Case Else
                            CommonTools.ShowError("Unsupported file type.")
                    End Select
                End If
            Catch ex As System.Exception
                CommonTools.ShowError(ex.Message)
            End Try
        End If
    End Sub

    Private Sub HandleCommand_Save()
        DoSave()
    End Sub

    ''' <summary>
    ''' Saves the working settings to a file chosen by the user and returns True only when a file
    ''' was written. After a save, the snapshot and then the path are updated, which clears the
    ''' modified flag. A cancelled dialog or an error returns False, which OnClosing uses to keep
    ''' the window open.
    ''' </summary>
    Private Function DoSave() As Boolean
        Dim savePath As String
        savePath = ""
        Try
            If GlobalState.SaveFile("Save Fractal Properties", savePath, Me.Filename) Then
                savePath = GlobalState.FullPathToMyFile(savePath)
                XMLTools.Save("Fractal", savePath, AddressOf Me.SaveFractal)
                UpdateInitial()
                UpdatePath(savePath)
                Return True
            End If
        Catch ex As System.Exception
            CommonTools.ShowError(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Saves the rendered image, optionally without its border. With a 10-pixel border on an
    ''' 800x600 image, the 780x580 region starting at (10,10) is copied into a new bitmap of the
    ''' same pixel format, and that bitmap is saved instead. Alpha is processed whenever the
    ''' background color is not fully opaque.
    ''' </summary>
    Private Sub HandleCommand_SaveImage()
        If m_Current.IsValid Then
            Dim image As Image
            Dim processAlpha As Boolean
            Dim borderWidth As Integer
            image = m_Current.FractalImage
            processAlpha = (m_Current.BackColor.Alpha <> 255)
            borderWidth = m_Current.BorderWidth
            If (borderWidth <> 0) AndAlso m_Current.StripBorder Then
                Dim subimageSize As PointI
                Dim subimage As Image
                Dim gr As Graphics = Nothing
                Dim sourceRectangle As Rectangle
                Dim destinationRectangle As Rectangle
                subimageSize = New PointI(m_Current.Pixels.X - 2 * borderWidth, m_Current.Pixels.Y - 2 * borderWidth)
                subimage = New Bitmap(subimageSize.X, subimageSize.Y, m_Current.FractalImage.PixelFormat)
                Try
                    gr = Graphics.FromImage(subimage)
                    sourceRectangle = New Rectangle(borderWidth, borderWidth, subimageSize.X, subimageSize.Y)
                    destinationRectangle = New Rectangle(0, 0, subimageSize.X, subimageSize.Y)
                    gr.DrawImage(image, destinationRectangle, sourceRectangle, GraphicsUnit.Pixel)
                    SaveImage(subimage, processAlpha)
                Finally
                    If gr IsNot Nothing Then gr.Dispose()
                    subimage.Dispose()
                End Try
            Else
                SaveImage(image, processAlpha)
            End If
        Else
            CommonTools.ShowError("The fractal image is no longer valid and cannot be saved.")
        End If
    End Sub

    ''' <summary>
    ''' Asks for a file and format and saves the image with the chosen encoder. The dialog's
    ''' FilterIndex is 1-based, so index 1 maps to encoders(0). With GlobalState.AutoSave on, the
    ''' rendered settings are also written beside the image. The chosen folder and format are
    ''' remembered for the next dialog, and nothing happens when no encoders are available.
    ''' </summary>
    Public Sub SaveImage(ByVal image As Image, Optional ByVal processAlpha As Boolean = False)
        Dim encoders() As ImageCodecInfo
        Dim dialog As SaveFileDialog
        encoders = CommonTools.MyEncoders
        If encoders Is Nothing Then Return
        dialog = SaveImageDialog(encoders)
        If dialog.ShowDialog = DialogResult.OK Then
            Dim imagePath As String
            Dim folder As String
            Dim encoder As ImageCodecInfo
            encoder = encoders(dialog.FilterIndex - 1)
            imagePath = dialog.FileName
            SaveImage(imagePath, encoder, image, processAlpha)
            If GlobalState.AutoSave Then
                AutoSave(imagePath)
            End If
            folder = CommonTools.Directory(imagePath)
            If (folder IsNot Nothing) Then
                GlobalState.ImageFolder = folder
            End If
            GlobalState.ImageFilterIndex = dialog.FilterIndex
        End If
        dialog.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the wait cursor while saving and restores the default cursor even when the save
    ''' throws; the exception itself reaches the caller.
    ''' </summary>
    Private Sub SaveImage(ByVal path As String, ByVal encoder As ImageCodecInfo, ByVal image As Image, Optional ByVal processAlpha As Boolean = False)
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        Try
            image.Save(path, encoder, CommonTools.MyEncoderParameters(processAlpha))
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Writes the rendered fractal's properties next to the image, with the same base name and an
    ''' xml extension, so "a\spiral.png" gets "a\spiral.xml". m_Current is used rather than the
    ''' working copy, so the file describes the image just saved. A failure is reported but leaves
    ''' the image file in place.
    ''' </summary>
    Public Sub AutoSave(ByVal imagePath As String)
        Dim propertiesPath As String = Path.ChangeExtension(imagePath, "xml")
        Try
            XMLTools.Save("Fractal", propertiesPath, AddressOf Me.SaveCurrent)
        Catch ex As System.Exception
            CommonTools.ShowError(String.Format("An error occurred while performing Auto Save of fractal properties ({0}).", ex.Message))
        End Try
    End Sub

    Private Sub SaveCurrent(ByVal xtw As XMLTools.XmlTextWriterEx)
        m_Current.Save(xtw)
    End Sub

    ''' <summary>
    ''' Builds a save dialog with one filter per encoder, in encoder order, so FilterIndex minus one
    ''' indexes the encoders array. Each filter reads like "PNG (*.png)|*.png". The remembered index
    ''' is first forced back into 1..encoders.Length, so an out-of-range value selects the first
    ''' format.
    ''' </summary>
    Private Function SaveImageDialog(ByVal encoders() As ImageCodecInfo) As SaveFileDialog
        Dim dialog As SaveFileDialog
        Dim filter As String = ""
        Dim item As String

        dialog = New SaveFileDialog
        If (GlobalState.ImageFilterIndex <= 0) OrElse (GlobalState.ImageFilterIndex > encoders.Length) Then
            GlobalState.ImageFilterIndex = 1
        End If
        For i As Integer = 0 To encoders.Length - 1
            With encoders(i)
                item = String.Format("{0} ({1})|{1}", .FormatDescription, .FilenameExtension.ToLower)
            End With
            ' Filter entries are joined with "|" and have no leading separator.
            If i <> 0 Then filter += "|"
            filter += item
        Next
        dialog.Filter = filter
        dialog.Title = "Save Image"
        dialog.InitialDirectory = GlobalState.ImageFolder
        dialog.FileName = m_Name
        dialog.RestoreDirectory = True
        dialog.OverwritePrompt = True
        dialog.FilterIndex = GlobalState.ImageFilterIndex
        Return dialog
    End Function

    ''' <summary>
    ''' Picks a target file and format, then shows the GenerateScaledImage prompt. On OK, it renders
    ''' with the factor read from GlobalState.ImageScaleFactor and requests shutdown if the prompt
    ''' asked for it. The folder and format are remembered even when the prompt is cancelled.
    ''' </summary>
    Private Sub HandleCommand_GenerateScaledImage()
        If StartUp.IsGeneratorReady() AndAlso m_Current.IsValid Then
            Dim encoders() As ImageCodecInfo
            Dim dialog As SaveFileDialog
            encoders = CommonTools.MyEncoders
            If encoders Is Nothing Then Return
            dialog = SaveImageDialog(encoders)
            If dialog.ShowDialog() = DialogResult.OK Then
                Dim imagePath As String
                Dim folder As String
                Dim encoder As ImageCodecInfo
                Dim prompt As GenerateScaledImage
                encoder = encoders(dialog.FilterIndex - 1)
                imagePath = dialog.FileName
                prompt = New GenerateScaledImage(Utilities.CommonTools.RelativePath(imagePath, Nothing))
                If prompt.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Me.GenerateScaledImage(imagePath, encoder, GlobalState.ImageScaleFactor)
                    If prompt.ShutdownOnCompletion Then
                        RequestShutdown()
                    End If
                End If
                prompt.Dispose()
                folder = CommonTools.Directory(imagePath)
                If (folder IsNot Nothing) Then
                    GlobalState.ImageFolder = folder
                End If
                GlobalState.ImageFilterIndex = dialog.FilterIndex
            End If
            dialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Converts the oversampling value stored in GlobalState back to the enum for the batch dialog,
    ''' falling back to None if the conversion throws.
    ''' </summary>
    Private Function ValidOversampling(ByVal oversampling As Integer) As Fractal.OverSamplingMode
        Dim result As Fractal.OverSamplingMode
        Try
            result = CType(oversampling, Fractal.OverSamplingMode)
        Catch ex As System.Exception
            result = Fractal.OverSamplingMode.None
        End Try
        Return result
    End Function

    ''' <summary>
    ''' The same conversion for the stored size constraint, falling back to None.
    ''' </summary>
    Private Function ValidSizeConstraint(ByVal sizeConstraint As Integer) As ImageSizeConstraint
        Dim result As ImageSizeConstraint
        Try
            result = CType(sizeConstraint, ImageSizeConstraint)
        Catch ex As System.Exception
            result = ImageSizeConstraint.None
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Fills the batch dialog from the remembered batch settings, runs GenerateImageSet with the
    ''' user's choices, and stores those choices back in GlobalState, as integers where needed, for
    ''' the next time. EncoderIndex is 1-based, like the save dialog's FilterIndex.
    ''' </summary>
    Private Sub HandleCommand_GenerateImageSet()
        If StartUp.IsGeneratorReady Then
            Dim encoders() As ImageCodecInfo
            Dim dialog As GenerateImageSet
            encoders = CommonTools.MyEncoders
            If encoders Is Nothing Then Return
            dialog = New GenerateImageSet
            dialog.Encoders = CommonTools.EncoderItems(encoders)
            dialog.EncoderIndex = GlobalState.ImageFilterIndex
            dialog.Folder = GlobalState.BatchFolder
            dialog.OverrideOversampling = GlobalState.BatchOverrideOversampling
            dialog.Oversampling = ValidOversampling(GlobalState.BatchOversampling)
            dialog.SizeConstraint = ValidSizeConstraint(GlobalState.BatchSizeConstraint)
            dialog.ImageSize = GlobalState.BatchImageSize
            dialog.Reset()
            If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim folder As String
                Dim encoder As ImageCodecInfo
                folder = dialog.Folder
                encoder = encoders(dialog.EncoderIndex - 1)
                Me.GenerateImageSet(folder, encoder, dialog.SizeConstraint, dialog.ImageSize, dialog.OverrideOversampling, dialog.Oversampling)
                GlobalState.BatchFolder = dialog.Folder
                GlobalState.ImageFilterIndex = dialog.EncoderIndex
                GlobalState.BatchSizeConstraint = CInt(dialog.SizeConstraint)
                GlobalState.BatchImageSize = dialog.ImageSize
                GlobalState.BatchOverrideOversampling = dialog.OverrideOversampling
                GlobalState.BatchOversampling = CInt(dialog.Oversampling)
                If dialog.ShutdownOnCompletion Then
                    RequestShutdown()
                End If
            End If
            dialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' When registration is not valid, shows the registration dialog and, on OK, re-renders with
    ''' optimize False.
    ''' </summary>
    Private Sub HandleCommand_RegisterProduct()
        Dim registration As Utilities.Registration
        Dim dialog As RegisterProduct
        registration = New Utilities.Registration(StartUp.Encryptor())
        If Not registration.IsRegistrationOk Then
            dialog = New RegisterProduct
            Try
                If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Go(False)
                End If
            Catch ex As System.Exception
                CommonTools.ShowError(ex.Message)
            Finally
                dialog.Dispose()
            End Try
        Else
            Application.Exit()
        End If
    End Sub

    Private Sub HandleCommand_OpenDocumentation()
        CommonTools.OpenDocumentation("appwin\frwin.htm")
    End Sub

    Private Sub HandleCommand_OpenSitemap()
        CommonTools.OpenDocumentation("sitemap.htm")
    End Sub

    Private Sub HandleCommand_Tutorials()
        CommonTools.OpenURL("http://www.tutorials.example/tutorial/intro.htm")
    End Sub

    Private Sub HandleCommand_Examples()
        CommonTools.OpenURL("http://www.tutorials.example/tutorial/examples/examples.htm")
    End Sub

    Private Sub HandleCommand_AboutMiveNex()
        Dim dlg As AboutDialog
        dlg = New AboutDialog(False)
        dlg.ShowDialog(Me)
        dlg.Dispose()
    End Sub

    Private Sub HandleCommand_Options()
        Dim dlg As FractalOptions
        dlg = New FractalOptions
        dlg.ShowDialog(Me)
        dlg.Dispose()
    End Sub

    Private Sub HandleCommand_BackupMyPrograms()
        StartUp.BackupMyPrograms()
    End Sub

    ''' <summary>
    ''' Lets the user change the image size through FractalViewport, which is given m_Working, and
    ''' renders on OK. Any zoom mode is dropped first, so Go does not also apply the zoom box to the
    ''' resized fractal.
    ''' </summary>
    Private Sub HandleCommand_ResizeImage()
        If StartUp.IsGeneratorReady Then
            Dim dialog As FractalViewport
            If m_GeneratorState = GeneratorState.ZoomingIn OrElse m_GeneratorState = GeneratorState.ZoomingOut Then
                UpdateGeneratorState(GeneratorState.Idle)
            End If
            m_FractalPropertiesEditor.UpdateData(True)
            dialog = New FractalViewport(m_Working)
            Try
                If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Go(True)
                End If
            Catch ex As System.Exception
                CommonTools.ShowError(ex.Message)
            Finally
                dialog.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads a fractal from the reader and asks where it goes. Yes replaces this window's fractal
    ''' and renders it, No hands it to a new window, and Cancel releases it. In the first two cases
    ''' the loaded instance is owned by the receiving window.
    ''' </summary>
    Private Sub LoadFractal(ByVal xtr As XMLTools.XmlTextReaderEx, ByVal path As String)
        Dim loaded As Fractal
        loaded = New Fractal
        loaded.Load(xtr)
        Select Case MessageBox.Show( _
            "This file contains fractal properties.  Do you want to replace the properties for the existing window?  Click No to open a new window.", _
            Application.ProductName, _
            MessageBoxButtons.YesNoCancel, _
            MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button1)
            Case Windows.Forms.DialogResult.Yes
                Reset(loaded, path)
                Go(True)
            Case Windows.Forms.DialogResult.No
                StartUp.OpenNewGenerator(loaded, path)
            Case Windows.Forms.DialogResult.Cancel
                If loaded IsNot Nothing Then loaded.Release()
        End Select
    End Sub

    ''' <summary>
    ''' Save callback for DoSave: pulls the editor's values into the working copy, then writes that
    ''' copy.
    ''' </summary>
    Private Sub SaveFractal(ByVal xtw As XMLTools.XmlTextWriterEx)
        m_FractalPropertiesEditor.UpdateData(False)
        m_Working.Save(xtw)
    End Sub

    ''' <summary>
    ''' Shows a Julia preview in the shared preview window, giving it its own clone of the rendered
    ''' fractal with juliaC as the constant.
    ''' </summary>
    Private Sub PreviewJulia(ByVal juliaC As ComplexNumber)
        If StartUp.IsGeneratorReady Then
            StartUp.PreviewWindow.ShowJulia(m_Current.Clone, juliaC)
        End If
    End Sub

    ''' <summary>
    ''' Shows the working settings in the preview window without changing this window. The pending
    ''' zoom box is applied to a clone only, so Go can still apply the same zoom afterwards.
    ''' </summary>
    Private Sub PreviewFractal()
        If StartUp.IsGeneratorReady Then
            Dim preview As Fractal
            m_FractalPropertiesEditor.UpdateData(True)
            preview = m_Working.Clone
            ' The non-zoom modes preview the settings as they are; ZoomingIn2x has no box and is
            ' also left unchanged.
            Select Case m_GeneratorState
                Case GeneratorState.Idle, _
                     GeneratorState.PreviewJulia, _
                     GeneratorState.ShowOrbit, _
                     GeneratorState.GetPoint
                Case GeneratorState.ZoomingIn
                    preview.ZoomIn(picFractal.ZoomBoxCenter, picFractal.ZoomBoxAngle, picFractal.ZoomBoxScale)
                Case GeneratorState.ZoomingOut
                    preview.ZoomOut(picFractal.ZoomBoxCenter, picFractal.ZoomBoxAngle, picFractal.ZoomBoxScale)
            End Select
            StartUp.PreviewWindow.ShowFractal(preview)
        End If
    End Sub

    ''' <summary>
    ''' Copies a fractal point as a complex number, writing the sign of the imaginary part out, so
    ''' (0.25, -0.5) becomes "0.25-0.5i" rather than "0.25+-0.5i".
    ''' </summary>
    Private Sub CopyToClipboard(ByVal p As PointR)
        If p.Y < 0 Then
            Clipboard.SetDataObject(String.Format("{0}-{1}i", p.X, -p.Y))
        Else
            Clipboard.SetDataObject(String.Format("{0}+{1}i", p.X, p.Y))
        End If
    End Sub

    ''' <summary>
    ''' Draws the stored orbit as a white dashed line joining consecutive points, clipped to the
    ''' image. Each point is mapped to image pixels. If the first point lies beyond ±16000 on either
    ''' axis, nothing is drawn, and the line stops at the first later point beyond that range.
    ''' </summary>
    Private Sub DrawOrbit(ByVal gr As Graphics)
        If m_OrbitCount > 0 Then
            Dim pen As Pen
            Dim p As PointR
            Dim x1 As Integer
            Dim y1 As Integer
            Dim x2 As Integer
            Dim y2 As Integer
            ' Index of the point the line starts from.
            Const countM1 As Integer = 0
            p = m_Current.FractalPointToImagePoint(m_Orbit(countM1).Point.R, m_Orbit(countM1).Point.I)
            If p.X < -16000 Then Return
            If p.X > 16000 Then Return
            If p.Y < -16000 Then Return
            If p.Y > 16000 Then Return
            x2 = CInt(p.X)
            y2 = CInt(p.Y)
            pen = New Pen(Color.White, 2)
            pen.DashStyle = Drawing2D.DashStyle.Dash
            gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' Clip to the fractal area, so segments do not spill onto the rest of the control.
            gr.Clip = New Region(New Rectangle(0, 0, m_Current.Pixels.X, m_Current.Pixels.Y))
            For count As Integer = 1 To m_OrbitCount
                Dim i As Integer
                i = count
                p = m_Current.FractalPointToImagePoint(m_Orbit(i).Point.R, m_Orbit(i).Point.I)
                If p.X < -16000 Then Exit For
                If p.X > 16000 Then Exit For
                If p.Y < -16000 Then Exit For
                If p.Y > 16000 Then Exit For
                ' The previous end becomes the new start, so each pass draws one segment.
                x1 = x2
                y1 = y2
                x2 = CInt(p.X)
                y2 = CInt(p.Y)
                gr.DrawLine(pen, x1, y1, x2, y2)
            Next count
            pen.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Traces the orbit of one point on a one-pixel partial copy of the fractal and repaints, so
    ''' DrawOrbit draws it over the image.
    ''' </summary>
    Private Sub ShowOrbit(ByVal point As PointR)
        ' The clone is narrowed to one pixel with no oversampling and centered on the clicked
        ' point, so generating it traces only that point's orbit. The orbit is copied out before
        ' the clone is released, and the overlay repaint then calls DrawOrbit.
        If StartUp.IsGeneratorReady Then
            Dim f As Fractal = m_Current.Clone
            f.Pixels = New PointI(1, 1)
            f.OverSampling = Fractal.OverSamplingMode.None
            f.ViewCenter = point
            f.InitializePartialFractal(m_Current)
            f.GenerateOrbit(Me)
            m_Orbit = f.Orbit
            m_OrbitCount = f.OrbitCount
            f.Release()
            picFractal.ShowOverlay()
        End If
    End Sub

    ''' <summary>
    ''' Leaves any zoom mode first, so Go renders the reset view without also applying a zoom box.
    ''' </summary>
    Private Sub ResetZoom()
        If StartUp.IsGeneratorReady() Then
            UpdateGeneratorState(GeneratorState.Idle)
            m_Working.ZoomReset()
            Go(True)
        End If
    End Sub

    ''' <summary>
    ''' Applies the pending zoom of the current mode to m_Working and renders. ZoomingIn2x zooms by
    ''' scale 0.5, without rotation, about the double-clicked pixel; the two box modes use the box's
    ''' center, angle and scale. Nothing happens unless the generator is ready.
    ''' </summary>
    Private Sub Go(Optional ByVal optimize As Boolean = True)
        If StartUp.IsGeneratorReady Then
            Select Case m_GeneratorState
                Case GeneratorState.Idle, _
                     GeneratorState.PreviewJulia, _
                     GeneratorState.ShowOrbit, _
                     GeneratorState.GetPoint
                Case GeneratorState.ZoomingIn2x
                    m_Working.ZoomIn(m_ImagePoint, 0, 0.5)
                Case GeneratorState.ZoomingIn
                    m_Working.ZoomIn(picFractal.ZoomBoxCenter, picFractal.ZoomBoxAngle, picFractal.ZoomBoxScale)
                Case GeneratorState.ZoomingOut
                    m_Working.ZoomOut(picFractal.ZoomBoxCenter, picFractal.ZoomBoxAngle, picFractal.ZoomBoxScale)
            End Select
            GenerateFractalImage(False, optimize)
        End If
    End Sub

    ''' <summary>
    ''' Opens the working settings, with the pending zoom box applied, in a new window; this
    ''' window's settings and mode stay unchanged.
    ''' </summary>
    Private Sub GenerateNew()
        If StartUp.IsGeneratorReady Then
            Dim newFractal As Fractal
            m_FractalPropertiesEditor.UpdateData(True)
            newFractal = m_Working.Clone()
            Select Case m_GeneratorState
                Case GeneratorState.Idle, _
                     GeneratorState.PreviewJulia, _
                     GeneratorState.ShowOrbit, _
                     GeneratorState.GetPoint
                Case GeneratorState.ZoomingIn
                    newFractal.ZoomIn(picFractal.ZoomBoxCenter, picFractal.ZoomBoxAngle, picFractal.ZoomBoxScale)
                Case GeneratorState.ZoomingOut
                    newFractal.ZoomOut(picFractal.ZoomBoxCenter, picFractal.ZoomBoxAngle, picFractal.ZoomBoxScale)
            End Select
            StartUp.OpenNewGenerator(newFractal, "")
        End If
    End Sub

    ''' <summary>
    ''' Restores the properties editor if it is minimized, shows it and brings it to the front; the
    ''' next three methods do the same for the other companion windows.
    ''' </summary>
    Private Sub ShowProperties()
        With m_FractalPropertiesEditor
            .WindowState = FormWindowState.Normal
            .Show()
            .BringToFront()
        End With
    End Sub

    Private Sub ShowDataInformation()
        With m_FractalDataInformation
            .WindowState = FormWindowState.Normal
            .Show()
            .BringToFront()
        End With
    End Sub

    Private Sub ShowInformation()
        With m_FractalInformation
            .WindowState = FormWindowState.Normal
            .Show()
            .BringToFront()
        End With
    End Sub

    Private Sub ShowDebug()
        With StartUp.DebugWindow
            .WindowState = FormWindowState.Normal
            .Show()
            .BringToFront()
        End With
    End Sub

    ''' <summary>
    ''' Asks before stopping a render. Yes sets a flag that the next progress or yield callback
    ''' turns into TaskCancelledException; the default button is No.
    ''' </summary>
    Private Sub Cancel()
        Select Case MessageBox.Show( _
            "Are you sure you want to cancel the display of this fractal?  Click No to resume fractal generation.", _
            Application.ProductName, _
            MessageBoxButtons.YesNo, _
            MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button2)
            Case Windows.Forms.DialogResult.Yes
                m_Cancelled = True
            Case Windows.Forms.DialogResult.No
                'Do nothing - continue fractal generation
        End Select
    End Sub

    ''' <summary>
    ''' Called from the task callbacks during a render. DoEvents lets clicks such as Stop be handled
    ''' while the render runs on this thread. The flag is cleared before throwing, so the next task
    ''' starts uncancelled.
    ''' </summary>
    Private Sub CheckForCancel()
        Application.DoEvents()
        If m_Cancelled Then
            m_Cancelled = False
            Throw New Utilities.TaskCancelledException
        End If
    End Sub

    ''' <summary>
    ''' Switches the mode and makes every dependent control match it. Asking for the mode that is
    ''' already active turns it off and returns to Idle, which is how the toolbar toggles work; for
    ''' this reason, callers that must enter Busy set Idle first. The picture box is reset, given
    ''' the cross cursor, or shown a zoom box according to the new mode.
    ''' </summary>
    Private Sub UpdateGeneratorState(ByVal state As GeneratorState)
        If m_GeneratorState = state Then state = GeneratorState.Idle
        m_GeneratorState = state
        tbZoomIn.Pushed = (m_GeneratorState = GeneratorState.ZoomingIn)
        tbZoomOut.Pushed = (m_GeneratorState = GeneratorState.ZoomingOut)
        tbPreviewJulia.Pushed = (m_GeneratorState = GeneratorState.PreviewJulia)
        tbShowOrbit.Pushed = (m_GeneratorState = GeneratorState.ShowOrbit)
        tbGetPoint.Pushed = (m_GeneratorState = GeneratorState.GetPoint)
        menuViewZoomIn.Checked = (m_GeneratorState = GeneratorState.ZoomingIn)
        menuViewZoomOut.Checked = (m_GeneratorState = GeneratorState.ZoomingOut)
        menuToolsPreviewJulia.Checked = (m_GeneratorState = GeneratorState.PreviewJulia)
        menuToolsShowOrbit.Checked = (m_GeneratorState = GeneratorState.ShowOrbit)
        menuToolsGetPoint.Checked = (m_GeneratorState = GeneratorState.GetPoint)
        Select Case m_GeneratorState
            Case GeneratorState.Idle
                picFractal.Reset()
            Case GeneratorState.Busy
            Case GeneratorState.PreviewJulia, _
                 GeneratorState.ShowOrbit, _
                 GeneratorState.GetPoint
                picFractal.Reset(m_CrossCursor)
            Case GeneratorState.ZoomingIn, _
                 GeneratorState.ZoomingOut
                picFractal.ShowZoomBox()
        End Select
        If m_GeneratorState = GeneratorState.Busy Then
            Me.Cursor = m_HourglassArrowCursor
        Else
            Me.Cursor = Cursors.Default
        End If
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' Enables commands from two conditions: not Busy, and not Busy with a valid image. Stop is the
    ''' only command enabled only while Busy. Toolbar buttons copy the state of the matching menu
    ''' items, so the menu items must be set first.
    ''' </summary>
    Private Sub UpdateEnabled()
        Dim otherStateMask As Boolean
        Dim imageAvailableMask As Boolean
        otherStateMask = (m_GeneratorState <> GeneratorState.Busy)
        imageAvailableMask = (otherStateMask AndAlso m_Current.IsValid)

        picFractal.Enabled = imageAvailableMask

        menuFileNew.Enabled = otherStateMask
        menuFileOpen.Enabled = otherStateMask
        menuFileClose.Enabled = otherStateMask
        menuFileSave.Enabled = otherStateMask
        menuFileSaveFractalImage.Enabled = imageAvailableMask
        menuFileReset.Enabled = otherStateMask
        menuFileRegisterProduct.Enabled = (otherStateMask AndAlso Not m_IsRegistered)
        menuFileExit.Enabled = otherStateMask

        menuViewPropertiesWindow.Enabled = True
        menuViewInformationWinodw.Enabled = True
        menuViewDebugWindow.Enabled = True
        menuViewDataWindow.Enabled = True

        menuViewResize.Enabled = otherStateMask
        menuViewZoomIn.Enabled = (otherStateMask AndAlso ZoomOk())
        menuViewZoomOut.Enabled = (otherStateMask AndAlso ZoomOk())
        menuViewHome.Enabled = (otherStateMask AndAlso ZoomOk())

        menuToolsPreviewJulia.Enabled = (imageAvailableMask AndAlso PreviewJuliaOk())
        menuToolsShowOrbit.Enabled = (imageAvailableMask AndAlso ShowOrbitOk())
        menuToolsGetPoint.Enabled = imageAvailableMask

        menuToolsPreviewFractal.Enabled = otherStateMask
        menuToolsGenerateNew.Enabled = otherStateMask
        menuToolsCompileAll.Enabled = otherStateMask
        menuToolsGo.Enabled = otherStateMask
        menuToolsStop.Enabled = Not otherStateMask
        menuToolsGenerateScaledImage.Enabled = imageAvailableMask
        menuToolsGenerateImageSet.Enabled = otherStateMask
        menuToolsClearTextureCache.Enabled = otherStateMask
        menuToolsClearSampleData.Enabled = (otherStateMask AndAlso (m_Current.SamplesOk))

        menuToolsBackupMyPrograms.Enabled = True
        menuToolsOptions.Enabled = True

        menuHelpOpenDocumentation.Enabled = True
        menuHelpAboutMiveNex.Enabled = True

        tbNew.Enabled = menuFileNew.Enabled
        tbOpen.Enabled = menuFileOpen.Enabled
        tbSave.Enabled = menuFileSave.Enabled
        tbProperties.Enabled = menuViewPropertiesWindow.Enabled
        tbInfo.Enabled = menuViewInformationWinodw.Enabled
        tbDebug.Enabled = menuViewDebugWindow.Enabled
        tbDataInfo.Enabled = menuViewDataWindow.Enabled

        tbZoomIn.Enabled = menuViewZoomIn.Enabled
        tbZoomOut.Enabled = menuViewZoomOut.Enabled
        tbHome.Enabled = menuViewHome.Enabled

        tbPreviewJulia.Enabled = menuToolsPreviewJulia.Enabled
        tbShowOrbit.Enabled = menuToolsShowOrbit.Enabled
        tbGetPoint.Enabled = menuToolsGetPoint.Enabled

        tbPreviewFractal.Enabled = menuToolsPreviewFractal.Enabled
        tbGenerateNew.Enabled = menuToolsGenerateNew.Enabled
        tbGo.Enabled = menuToolsGo.Enabled
        tbStop.Enabled = menuToolsStop.Enabled
        tbSaveImage.Enabled = menuFileSaveFractalImage.Enabled
        tbResizeImage.Enabled = menuViewResize.Enabled
        tbOpenDocumentation.Enabled = menuHelpOpenDocumentation.Enabled
    End Sub

    ''' <summary>
    ''' Zooming is offered only for Classic and Orbital types.
    ''' </summary>
    Private Function ZoomOk() As Boolean
        If m_Current.Type <> Fractal.FractalType.Classic AndAlso m_Current.Type <> Fractal.FractalType.Orbital Then
            Return False
        End If
        Return True
    End Function

    Private Function PreviewJuliaOk() As Boolean
        ' Julia preview needs a Classic fractal whose equation is not already a Julia
        ' equation.
        If (m_Current.Type <> Fractal.FractalType.Classic) OrElse (m_Current.FractalEquation.IsJulia) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Orbit tracing is offered only for Classic fractals.
    ''' </summary>
    Private Function ShowOrbitOk() As Boolean
        Return (m_Current.Type = Fractal.FractalType.Classic)
    End Function

    ''' <summary>
    ''' Builds the Open submenu: a File item bound to Ctrl+O, then a "My" branch and a "Built-in"
    ''' branch. Each branch holds macros, gradients, a separator and one item per Browser in its
    ''' shared array.
    ''' </summary>
    Private Sub PopulateOpenMenu()
        Dim dynamic As MenuItem
        Dim builtin As MenuItem
        Dim file As MenuItem
        file = New MenuItem("File...", AddressOf OpenDocument, Shortcut.CtrlO)
        dynamic = New MenuItem("My...")
        builtin = New MenuItem("Built-in...")
        menuFileOpen.MenuItems.Add(file)
        menuFileOpen.MenuItems.Add("-")
        menuFileOpen.MenuItems.Add(dynamic)
        menuFileOpen.MenuItems.Add(builtin)
        dynamic.MenuItems.Add("My Macros...", AddressOf Me.OpenMyMacros)
        dynamic.MenuItems.Add("My Gradients...", AddressOf Me.OpenMyGradients)
        dynamic.MenuItems.Add("-")
        For i As Integer = 0 To m_MyBrowsers.Length - 1
            m_MyBrowsers(i).AddToMenu(dynamic)
        Next
        builtin.MenuItems.Add("Built-in Macros...", AddressOf Me.OpenBuiltinMacros)
        builtin.MenuItems.Add("Built-in Gradients...", AddressOf Me.OpenBuiltinGradients)
        builtin.MenuItems.Add("-")
        For i As Integer = 0 To m_BuiltInBrowsers.Length - 1
            m_BuiltInBrowsers(i).AddToMenu(builtin)
        Next
    End Sub

    Private Sub OpenMyMacros(ByVal sender As Object, ByVal e As System.EventArgs)
        StartUp.OpenNewMacroEditor(FractalTools.ComplexExpr.ComplexExprMacros.MyMacros())
    End Sub

    Private Sub OpenBuiltinMacros(ByVal sender As Object, ByVal e As System.EventArgs)
        StartUp.OpenNewMacroEditor(FractalTools.ComplexExpr.ComplexExprMacros.BuiltInMacros)
    End Sub

    Private Sub OpenMyGradients(ByVal sender As Object, ByVal e As System.EventArgs)
        StartUp.OpenNewGradientBrowser(ImageTools.GradientArray.MyGradients)
    End Sub

    Private Sub OpenBuiltinGradients(ByVal sender As Object, ByVal e As System.EventArgs)
        StartUp.OpenNewGradientBrowser(ImageTools.GradientArray.BuiltInGradients)
    End Sub

    Private Sub OpenDocument(ByVal sender As Object, ByVal e As System.EventArgs)
        HandleCommand_Open()
    End Sub

    ''' <summary>
    ''' Opens an xml file according to its root element name. For every collection type, a path
    ''' equal to the shared "My" collection's path reuses that shared instance, so the browser edits
    ''' the collection already in use rather than a second copy. Any other path is loaded into a new
    ''' collection. An unreadable root gives Nothing and is ignored, while an unknown name is
    ''' reported.
    ''' </summary>
    Private Sub OpenXMLDocument(ByVal path As String)
        Dim name As String
        name = Utilities.XMLTools.LoadDocumentElement _
                            (path)
        If name IsNot Nothing Then
            Select Case name
                Case "Fractal"
                    ' LoadFractal receives both the reader and the path, so the window can record
                    ' where the fractal came from.
                    Utilities.XMLTools.Load _
                                    ("Fractal", _
                                    path, _
                                    New Utilities.XMLTools.LoadElementAndUpdatePath(AddressOf LoadFractal))
                Case "Macros"
                    Dim macros As FractalTools.ComplexExpr.ComplexExprMacros
                    If CommonTools.StringMatch(path, FractalTools.ComplexExpr.ComplexExprMacros.MyMacros.Path) Then
                        macros = FractalTools.ComplexExpr.ComplexExprMacros.MyMacros
                    Else
                        macros = New FractalTools.ComplexExpr.ComplexExprMacros(path, FractalTools.ComplexExpr.ComplexExprMacros.MacroType.LocalMacros)
                        macros.LoadXML(Nothing)
                    End If
                    StartUp.OpenNewMacroEditor(macros)
                Case "GradientArray"
                    Dim gradientArray As ImageTools.GradientArray
                    If CommonTools.StringMatch(path, ImageTools.GradientArray.MyGradients.Path) Then
                        gradientArray = ImageTools.GradientArray.MyGradients
                    Else
                        gradientArray = New ImageTools.GradientArray(path)
                        gradientArray.LoadXML(Nothing)
                    End If
                    StartUp.OpenNewGradientBrowser(gradientArray)
                Case "AlternateValueArray"
                    Dim accessor As FractalTools.AlternateValue.ObjectAccessor
                    Dim objects As FractalTools.AlternateValueArray
                    If CommonTools.StringMatch(path, FractalTools.AlternateValueArray.MyAlternateValues.Path) Then
                        objects = FractalTools.AlternateValueArray.MyAlternateValues
                    Else
                        objects = New FractalTools.AlternateValueArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.AlternateValue.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "ClassicControllerArray"
                    Dim accessor As FractalTools.ClassicController.ObjectAccessor
                    Dim objects As FractalTools.ClassicControllerArray
                    If CommonTools.StringMatch(path, FractalTools.ClassicControllerArray.MyControllers.Path) Then
                        objects = FractalTools.ClassicControllerArray.MyControllers
                    Else
                        objects = New FractalTools.ClassicControllerArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.ClassicController.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "ClassicMasterControllerArray"
                    Dim accessor As FractalTools.ClassicMasterController.ObjectAccessor
                    Dim objects As FractalTools.ClassicMasterControllerArray
                    If CommonTools.StringMatch(path, FractalTools.ClassicMasterControllerArray.MyControllers.Path) Then
                        objects = FractalTools.ClassicMasterControllerArray.MyControllers
                    Else
                        objects = New FractalTools.ClassicMasterControllerArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.ClassicMasterController.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "FractalEquationArray"
                    Dim accessor As FractalTools.FractalEquation.ObjectAccessor
                    Dim objects As FractalTools.FractalEquationArray
                    If CommonTools.StringMatch(path, FractalTools.FractalEquationArray.MyEquations.Path) Then
                        objects = FractalTools.FractalEquationArray.MyEquations
                    Else
                        objects = New FractalTools.FractalEquationArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.FractalEquation.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "OrbitalControllerArray"
                    Dim accessor As FractalTools.OrbitalController.ObjectAccessor
                    Dim objects As FractalTools.OrbitalControllerArray
                    If CommonTools.StringMatch(path, FractalTools.OrbitalControllerArray.MyControllers.Path) Then
                        objects = FractalTools.OrbitalControllerArray.MyControllers
                    Else
                        objects = New FractalTools.OrbitalControllerArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.OrbitalController.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "OrbitalMasterControllerArray"
                    Dim accessor As FractalTools.OrbitalMasterController.ObjectAccessor
                    Dim objects As FractalTools.OrbitalMasterControllerArray
                    If CommonTools.StringMatch(path, FractalTools.OrbitalMasterControllerArray.MyControllers.Path) Then
                        objects = FractalTools.OrbitalMasterControllerArray.MyControllers
                    Else
                        objects = New FractalTools.OrbitalMasterControllerArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.OrbitalMasterController.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "OrbitalEquationArray"
                    Dim accessor As FractalTools.OrbitalEquation.ObjectAccessor
                    Dim objects As FractalTools.OrbitalEquationArray
                    If CommonTools.StringMatch(path, FractalTools.OrbitalEquationArray.MyEquations.Path) Then
                        objects = FractalTools.OrbitalEquationArray.MyEquations
                    Else
                        objects = New FractalTools.OrbitalEquationArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.OrbitalEquation.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "OrbitTrapControllerArray"
                    Dim accessor As FractalTools.OrbitTrapController.ObjectAccessor
                    Dim objects As FractalTools.OrbitTrapControllerArray
                    If CommonTools.StringMatch(path, FractalTools.OrbitTrapControllerArray.MyControllers.Path) Then
                        objects = FractalTools.OrbitTrapControllerArray.MyControllers
                    Else
                        objects = New FractalTools.OrbitTrapControllerArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.OrbitTrapController.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "OrbitTrapMasterControllerArray"
                    Dim accessor As FractalTools.OrbitTrapMasterController.ObjectAccessor
                    Dim objects As FractalTools.OrbitTrapMasterControllerArray
                    If CommonTools.StringMatch(path, FractalTools.OrbitTrapMasterControllerArray.MyControllers.Path) Then
                        objects = FractalTools.OrbitTrapMasterControllerArray.MyControllers
                    Else
                        objects = New FractalTools.OrbitTrapMasterControllerArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.OrbitTrapMasterController.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case "OrbitTrapArray"
                    Dim accessor As FractalTools.OrbitTrapInstructions.ObjectAccessor
                    Dim objects As FractalTools.OrbitTrapInstructionsArray
                    If CommonTools.StringMatch(path, FractalTools.OrbitTrapInstructionsArray.MyOrbitTraps.Path) Then
                        objects = FractalTools.OrbitTrapInstructionsArray.MyOrbitTraps
                    Else
                        objects = New FractalTools.OrbitTrapInstructionsArray(path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.OrbitTrapInstructions.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                ' The transformation element names come from TransformationArray.ElementName, one
                ' per TransformationType.
                Case FractalTools.TransformationArray.ElementName(FractalTools.Transformation.TransformationType.Basic)
                    Dim accessor As FractalTools.Transformation.ObjectAccessor
                    Dim objects As FractalTools.TransformationArray
                    If CommonTools.StringMatch(path, FractalTools.TransformationArray.MyTransformations.Path) Then
                        objects = FractalTools.TransformationArray.MyTransformations
                    Else
                        objects = New FractalTools.TransformationArray(FractalTools.Transformation.TransformationType.Basic, path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.Transformation.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case FractalTools.TransformationArray.ElementName(FractalTools.Transformation.TransformationType.Symmetry)
                    Dim accessor As FractalTools.Transformation.ObjectAccessor
                    Dim objects As FractalTools.TransformationArray
                    If CommonTools.StringMatch(path, FractalTools.TransformationArray.MySymmetryTransformations.Path) Then
                        objects = FractalTools.TransformationArray.MySymmetryTransformations
                    Else
                        objects = New FractalTools.TransformationArray(FractalTools.Transformation.TransformationType.Symmetry, path)
                        objects.LoadXML(Nothing)
                    End If
                    accessor = New FractalTools.Transformation.ObjectAccessor(objects)
                    StartUp.OpenNewObjectBrowser(accessor)
                Case Else
                    CommonTools.ShowError("This file was not created by the MiveNex.")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Renders factor x factor cells, each a partial fractal the size of the current image, and
    ''' saves them as one image factor times as wide and high.
    ''' </summary>
    Private Sub GenerateScaledImage(ByVal path As String, ByVal encoder As ImageCodecInfo, ByVal factor As Integer)
        ' The mode is saved for ResetState. Setting Idle and then Busy makes sure Busy is entered
        ' even if the window was already Busy, since asking for the active mode would toggle it
        ' off.
        Dim restoreState As GeneratorState = m_GeneratorState
        Dim big As Fractal = m_Current.Clone
        Dim image As Bitmap = Nothing
        UpdateGeneratorState(GeneratorState.Idle)
        UpdateGeneratorState(GeneratorState.Busy)
        ValidateState()
        Try
            StartUp.LockGenerator()
            Dim size As PointI = m_Current.Pixels
            ' big is never rendered; it only supplies the pixel size and the pixel-to-fractal
            ' mapping of the full scaled image.
            big.Resize(New PointI(size.X * factor, size.Y * factor))
            ' 32-bit ARGB, so transparent backgrounds survive into the saved file.
            image = New Bitmap(size.X * factor, size.Y * factor, PixelFormat.Format32bppArgb)
            Dim gr As Graphics = Graphics.FromImage(image)
            For j As Integer = 0 To factor - 1
                For i As Integer = 0 To factor - 1
                    ResetTastPrefix(String.Format("Cell {0} of {1}", j * factor + i + 1, factor * factor))
                    Dim cell As Fractal = m_Current.Clone
                    ' The frame is drawn once round the whole image below, not round each cell.
                    cell.BorderWidth = 0
                    ' Giving each cell the big image's pixel size makes it cover exactly 1/factor
                    ' of the view in each direction.
                    cell.PixelSize = big.PixelSize
                    ' The cell is centered on the point under the middle of its tile in the big
                    ' image. With factor 3 and a 400x300 image, tile i=1, j=2 is "Cell 8 of 9",
                    ' centered on pixel (600, 750) of the 1200x900 image and drawn at (400, 600).
                    cell.ViewCenter = big.ImagePointToFractalPoint(i * size.X + size.X \ 2, j * size.Y + size.Y \ 2)
                    cell.InitializePartialFractal(m_Current)
                    cell.GenerateFractalImage(Me, Nothing, True)
                    ' An invalid cell, for example after Stop, aborts the whole image through the
                    ' Catch below.
                    If Not cell.IsValid Then Throw New TaskCancelledException("A cell of the scaled image could not be generated.")
                    gr.DrawImage(cell.FractalImage, New Rectangle(i * size.X, j * size.Y, size.X, size.Y))
                    cell.Release()
                    ForceCG()
                Next
            Next
            gr.Dispose()
            ' The border is added once around the finished image, with the same width and color as
            ' the rendered fractal.
            If m_Current.BorderWidth <> 0 Then
                Dim rgb As ImageRGB(,) = ImageRGB.LoadImage(image, True)
                Dim border As New ImageBorder(m_Current.BorderWidth, m_Current.BorderColor)
                border.Apply(rgb)
                image.Dispose()
                image = ImageRGB.CreateBitmap(rgb, True)
            End If
            SaveImage(path, encoder, image, (m_Current.BackColor.Alpha <> 255))
        Catch ex As System.Exception
            CommonTools.ShowError(String.Format("An error occurred while generating the scaled image ({0}).", ex.Message))
        End Try
        ' These steps run after the Try also when a cell failed, so the generator is unlocked, the
        ' bitmap and big are released, and the mode is restored.
        StartUp.UnlockGenerator()
        If image IsNot Nothing Then image.Dispose()
        big.Release()
        ResetTastPrefix()
        ResetStatusBar()
        ResetState(restoreState)
        NotifyOnCompletion()
    End Sub

    ''' <summary>
    ''' Renders every xml file of the folder that holds a Fractal and saves each one as an image of
    ''' the chosen format beside it, with the same base name. Files that fail to load or render are
    ''' skipped silently, but an invalid result, such as after Stop, ends the whole set. The
    ''' displayed fractal's sample data is cleared first to free memory for the batch.
    ''' </summary>
    Private Sub GenerateImageSet(ByVal folder As String, ByVal encoder As ImageCodecInfo, ByVal sizeConstraint As ImageSizeConstraint, ByVal imageSize As Integer, ByVal overrideOversampling As Boolean, ByVal oversampling As Fractal.OverSamplingMode)
        Dim setFractal As Fractal = Nothing
        m_Current.ClearSampleData()
        UpdateEnabled()
        ForceCG()
        Dim restoreState As GeneratorState
        restoreState = m_GeneratorState
        UpdateGeneratorState(GeneratorState.Idle)
        UpdateGeneratorState(GeneratorState.Busy)
        ResetStatusBar("Generating image set...")
        ValidateState()
        Try
            Dim count As Integer
            Dim directory As DirectoryInfo
            Dim nonTransparencyParams As EncoderParameters
            Dim transparencyParams As EncoderParameters
            Dim extension As String
            Dim suffices() As String
            Dim suffix As String
            Dim filenames() As FileInfo
            Dim filecount As Integer
            Dim saveFile As String
            Dim sourceFile As String
            Dim destinationFile As String
            Dim xtr As XMLTools.XmlTextReaderEx
            Dim elementName As String

            Dim edtr As EncoderParameters
            Dim fimg As Image
            Dim hasalpha As Boolean
            Dim imagePoint As PointI
            Dim maxOK As Boolean
            StartUp.LockGenerator()
            ' The encoder's first pattern gives the extension: "*.jpg;*.jpeg" becomes ".jpg".
            suffix = encoder.FilenameExtension.ToLower
            suffices = Split(suffix, ";")
            extension = suffices(0).Substring(1)
            transparencyParams = CommonTools.MyEncoderParameters(True)
            nonTransparencyParams = CommonTools.MyEncoderParameters(False)
            If Not CommonTools.FolderExists(folder) Then
                CommonTools.ShowError(String.Format("The folder ({0}) does not exist.", folder))
                Exit Try
            End If
            directory = New DirectoryInfo(folder)
            ' Only xml files directly in the folder are taken, in the order GetFiles returns them.
            filenames = directory.GetFiles("*.xml")
            count = filenames.Length
            If count = 0 Then
                CommonTools.ShowError(String.Format("The folder ({0}) contains no fractal properties files.", folder))
                Exit Try
            End If
            filecount = 0
            For Each finfo As FileInfo In filenames
                Dim task As String
                filecount += 1
                task = String.Format("File {0} of {1}", filecount, count)
                ResetStatusBar(task + "...")
                ResetTastPrefix(task)
                saveFile = finfo.FullName
                ' Drop ".xml" and add the image extension, so "d:\set\a.xml" becomes
                ' "d:\set\a.jpg".
                sourceFile = saveFile.Substring(0, saveFile.Length - 4)
                destinationFile = sourceFile + extension
                Try
                    elementName = XMLTools.LoadDocumentElement(saveFile)
                    If elementName IsNot Nothing Then
                        If elementName = "Fractal" Then
                            xtr = XMLTools.LoadToContent(saveFile)
                            If xtr IsNot Nothing Then
                                setFractal = New Fractal
                                Try
                                    setFractal.Load(xtr)
                                Finally
                                    xtr.Close()
                                End Try
                                ' Fit the requested size to one dimension while keeping the aspect
                                ' ratio. With imageSize 800 and a 1200x900 fractal,
                                ' ResetLargestDimension gives 800x600 and ResetSmallestDimension
                                ' gives 1067x800. A 900x1200 fractal gives 600x800 and 800x1067. A
                                ' square fractal ends up 800x800 with either choice.
                                If sizeConstraint <> ImageSizeConstraint.None Then
                                    imagePoint = New PointI(imageSize, imageSize)
                                    maxOK = True
                                    Select Case sizeConstraint
                                        Case ImageSizeConstraint.ResetLargestDimension
                                            maxOK = (setFractal.Pixels.X > setFractal.Pixels.Y)
                                        Case ImageSizeConstraint.ResetSmallestDimension
                                            maxOK = (setFractal.Pixels.X < setFractal.Pixels.Y)
                                    End Select
                                    If maxOK Then
                                        imagePoint.Y = CInt(((imageSize * setFractal.Pixels.Y) / setFractal.Pixels.X))
                                    Else
                                        imagePoint.X = CInt(((imageSize * setFractal.Pixels.X) / setFractal.Pixels.Y))
                                    End If
                                    setFractal.Resize(imagePoint)
                                End If
                                If overrideOversampling Then
                                    setFractal.OverSampling = oversampling
                                End If
                                ' Sample data is cleared right after rendering, to free memory
                                ' before the next file.
                                setFractal.GenerateFractalImage(Me, Nothing, True)
                                setFractal.ClearSampleData()
                                ForceCG()
                                ' Leaving here keeps setFractal, which is released after the loop.
                                If Not setFractal.IsValid Then Exit For
                                hasalpha = (setFractal.BackColor.Alpha <> 255)
                                If hasalpha Then
                                    ' Different encoder parameters are used for images whose
                                    ' background is not fully opaque.
                                    edtr = transparencyParams
                                Else
                                    edtr = nonTransparencyParams
                                End If
                                fimg = setFractal.FractalImage()
                                fimg.Save(destinationFile, encoder, edtr)
                                setFractal.Release()
                                setFractal = Nothing
                            End If
                        End If
                    End If
                Catch exc As System.Exception
                    'Do nothing
                End Try
            Next
        Catch ex As System.Exception
            CommonTools.ShowError(String.Format("An error occurred while generating the fractal set ({0}).", ex.Message))
        End Try
        StartUp.UnlockGenerator()
        ResetTastPrefix()
        ResetStatusBar()
        ResetState(restoreState)
        NotifyOnCompletion()
        ' Releases the last loaded fractal when the loop ended before releasing it.
        If setFractal IsNot Nothing Then setFractal.Release()
    End Sub

    ''' <summary>
    ''' Select Case True runs the first branch whose button matches. The zoom, Julia, orbit and
    ''' point buttons go through UpdateGeneratorState, so a second press of the same button turns
    ''' that mode off.
    ''' </summary>
    Private Sub tbToolbar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
        Select Case True
            Case e.Button Is tbNew
                HandleCommand_New()
            Case e.Button Is tbOpen
                HandleCommand_Open()
            Case e.Button Is tbSave
                HandleCommand_Save()
            Case e.Button Is tbProperties
                ShowProperties()
            Case e.Button Is tbDataInfo
                ShowDataInformation()
            Case e.Button Is tbInfo
                ShowInformation()
            Case e.Button Is tbDebug
                ShowDebug()
            Case e.Button Is tbResizeImage
                HandleCommand_ResizeImage()
            Case e.Button Is tbZoomIn
                UpdateGeneratorState(GeneratorState.ZoomingIn)
            Case e.Button Is tbZoomOut
                UpdateGeneratorState(GeneratorState.ZoomingOut)
            Case e.Button Is tbHome
                ResetZoom()
            Case e.Button Is tbPreviewJulia
                UpdateGeneratorState(GeneratorState.PreviewJulia)
            Case e.Button Is tbShowOrbit
                UpdateGeneratorState(GeneratorState.ShowOrbit)
            Case e.Button Is tbGetPoint
                UpdateGeneratorState(GeneratorState.GetPoint)
            Case e.Button Is tbPreviewFractal
                PreviewFractal()
            Case e.Button Is tbGenerateNew
                GenerateNew()
            Case e.Button Is tbGo
                Go()
            Case e.Button Is tbStop
                Cancel()
            Case e.Button Is tbSaveImage
                HandleCommand_SaveImage()
            Case e.Button Is tbOpenDocumentation
                HandleCommand_OpenDocumentation()
        End Select
    End Sub

    ''' <summary>
    ''' Acts on a click according to the mode. Idle records a sample at the clicked pixel. Julia
    ''' mode maps the pixel to the fractal plane, passes it through the active transformations when
    ''' they are required, and previews the Julia set for the result. Orbit and point modes record a
    ''' sample, then trace the orbit or copy the point. Clicks are ignored while Busy or when there
    ''' is no valid image.
    ''' </summary>
    Private Sub picFractal_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picFractal.MouseDown
        If Not m_Current.IsValid Then Exit Sub
        Select Case m_GeneratorState
            Case GeneratorState.Busy
            Case GeneratorState.Idle
                m_Current.AddSamplePointInfo(e.X, e.Y)
            Case GeneratorState.PreviewJulia
                Dim point As PointR
                point = m_Current.ImagePointToFractalPoint(e.X, e.Y)
                If m_Current.TransformationArray.IsRequired Then
                    Dim c As New ComplexNumber(point)
                    ' If a transformation fails, the error is shown and no preview is made.
                    If Not m_Current.TransformationArray.ApplyAll(c) Then
                        CommonTools.ShowError("The active transformation encountered an error while processing the selected point.")
                        Exit Sub
                    Else
                        point = c.ToPointR
                    End If
                End If
                PreviewJulia(New ComplexNumber(point.X, point.Y))
            Case GeneratorState.ShowOrbit
                Dim point As PointR
                point = m_Current.ImagePointToFractalPoint(e.X, e.Y)
                m_Current.AddSamplePointInfo(e.X, e.Y)
                ShowOrbit(point)
            Case GeneratorState.GetPoint
                Dim point As PointR
                point = m_Current.ImagePointToFractalPoint(e.X, e.Y)
                m_Current.AddSamplePointInfo(e.X, e.Y)
                CopyToClipboard(point)
        End Select
    End Sub

    ''' <summary>
    ''' In Idle a double click zooms in 2x about the clicked point.
    ''' </summary>
    Private Sub picFractal_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' ZoomingIn2x is set only for the following Go, which applies it; after the render,
        ' ResetState drops back to Idle.
        If m_GeneratorState = GeneratorState.Idle AndAlso ZoomOk() Then
            m_ImagePoint = New PointI(e.X, e.Y)
            UpdateGeneratorState(GeneratorState.ZoomingIn2x)
            Go()
        End If
    End Sub

    ''' <summary>
    ''' The picture box's overlay paint draws the current orbit on top of the image.
    ''' </summary>
    Private Sub picFractal_DrawOverlay(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picFractal.DrawOverlay
        DrawOrbit(e.Graphics)
    End Sub

    ''' <summary>
    ''' Compares the working settings with the snapshot, or with a fresh default fractal when there
    ''' is none, and releases that temporary default afterwards. The result starts as True, so any
    ''' exception while comparing counts as modified. doUpdateData first pulls the editor's values;
    ''' the event handlers pass False.
    ''' </summary>
    Private Function AreChangesPending(Optional ByVal doUpdateData As Boolean = True) As Boolean
        Dim modified As Boolean
        Dim temp As Fractal
        Dim initial As Fractal
        modified = True
        temp = Nothing
        initial = m_Initial
        Try
            If doUpdateData Then
                m_FractalPropertiesEditor.UpdateData(False)
            End If
            If initial Is Nothing Then
                temp = StartUp.GetDefaultFractal()
                initial = temp
            End If
            modified = Not (m_Working.Equals(initial))
        Catch ex As Exception
            'Do nothing - treat as modified
        Finally
            If temp IsNot Nothing Then
                temp.Release()
            End If
        End Try
        Return modified
    End Function

    ''' <summary>
    ''' Refuses to close unless the generator is ready. When save prompts are on, no system shutdown
    ''' is under way and there are changes, it asks whether to save; a failed or cancelled save, or
    ''' Cancel, keeps the window open. Otherwise the companion windows are closed, disposed and
    ''' dropped, and the fractals are released before the base handler runs.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        If StartUp.IsGeneratorReady Then
            If GlobalState.PromptForSave AndAlso _
               Not CommonTools.SystemShupdownInProgress AndAlso _
               AreChangesPending() Then
                Select Case MessageBox.Show( _
                                "Do you want to save the changes to this fractal?", _
                                Me.Text, _
                                MessageBoxButtons.YesNoCancel, _
                                MessageBoxIcon.Question, _
                                MessageBoxDefaultButton.Button3)
                    Case Windows.Forms.DialogResult.Yes
                        If Not DoSave() Then
                            e.Cancel = True
                            Exit Sub
                        End If
                    Case Windows.Forms.DialogResult.No
                        'Do nothing
                    Case Windows.Forms.DialogResult.Cancel
                        e.Cancel = True
                        Exit Sub
                End Select
            End If
            ' Each companion window gets OwnerClosing set before Close is called on it.
            m_FractalPropertiesEditor.OwnerClosing = True
            m_FractalPropertiesEditor.Close()
            m_FractalPropertiesEditor.Dispose()
            m_FractalDataInformation.OwnerClosing = True
            m_FractalDataInformation.Close()
            m_FractalDataInformation.Dispose()
            m_FractalInformation.OwnerClosing = True
            m_FractalInformation.Close()
            m_FractalInformation.Dispose()
            m_FractalPropertiesEditor = Nothing
            m_FractalDataInformation = Nothing
            m_FractalInformation = Nothing
            Me.ReleaseFractals()
            MyBase.OnClosing(e)
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub menuFileNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFileNew.Click
        HandleCommand_New()
    End Sub

    Private Sub menuFileSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFileSave.Click
        HandleCommand_Save()
    End Sub

    Private Sub menuFileSaveFractalImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFileSaveFractalImage.Click
        HandleCommand_SaveImage()
    End Sub

    Private Sub menuFileClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFileClose.Click
        Me.Close()
    End Sub

    Private Sub menuFileReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileReset.Click
        HandleCommand_Reset()
    End Sub

    Private Sub menuFileRegisterProduct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFileRegisterProduct.Click
        HandleCommand_RegisterProduct()
    End Sub

    ''' <summary>
    ''' Exit closes every generator window, not just this one.
    ''' </summary>
    Private Sub menuFileExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFileExit.Click
        StartUp.CloseAllGenerators()
    End Sub

    Private Sub menuViewPropertiesWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuViewPropertiesWindow.Click
        ShowProperties()
    End Sub

    Private Sub menuViewInformationWinodw_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuViewInformationWinodw.Click
        ShowInformation()
    End Sub

    Private Sub menuViewDebugWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuViewDebugWindow.Click
        ShowDebug()
    End Sub

    Private Sub menuViewDataWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuViewDataWindow.Click
        ShowDataInformation()
    End Sub

    Private Sub menuViewResize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuViewResize.Click
        HandleCommand_ResizeImage()
    End Sub

    Private Sub menuViewZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuViewZoomIn.Click
        UpdateGeneratorState(GeneratorState.ZoomingIn)
    End Sub

    Private Sub menuViewZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuViewZoomOut.Click
        UpdateGeneratorState(GeneratorState.ZoomingOut)
    End Sub

    Private Sub menuViewHome_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuViewHome.Click
        ResetZoom()
    End Sub

    Private Sub menuToolsPreviewJulia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsPreviewJulia.Click
        UpdateGeneratorState(GeneratorState.PreviewJulia)
    End Sub

    Private Sub menuToolsShowOrbit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsShowOrbit.Click
        UpdateGeneratorState(GeneratorState.ShowOrbit)
    End Sub

    Private Sub menuToolsGetPoint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsGetPoint.Click
        UpdateGeneratorState(GeneratorState.GetPoint)
    End Sub

    Private Sub menuToolsPreviewFractal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsPreviewFractal.Click
        PreviewFractal()
    End Sub

    Private Sub menuToolsGenerateNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsGenerateNew.Click
        GenerateNew()
    End Sub

    ''' <summary>
    ''' Compile All re-renders with optimize False.
    ''' </summary>
    Private Sub menuToolsCompileAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsCompileAll.Click
        Go(False)
    End Sub

    Private Sub menuToolsGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsGo.Click
        Go()
    End Sub

    Private Sub menuToolsStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsStop.Click
        Cancel()
    End Sub

    Private Sub menuToolsGenerateScaledImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsGenerateScaledImage.Click
        HandleCommand_GenerateScaledImage()
    End Sub

    Private Sub menuToolsGenerateImageSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuToolsGenerateImageSet.Click
        HandleCommand_GenerateImageSet()
    End Sub

    Private Sub menuToolsClearTextureCache_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsClearTextureCache.Click
        TextureCache.Clear()
    End Sub

    ''' <summary>
    ''' Frees the rendered fractal's sample data; UpdateEnabled then disables this command while
    ''' SamplesOk is False.
    ''' </summary>
    Private Sub menuToolsClearSampleData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuToolsClearSampleData.Click
        m_Current.ClearSampleData()
        UpdateEnabled()
        ForceCG()
    End Sub

    Private Sub menuToolsBackupMyPrograms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuToolsBackupMyPrograms.Click
        HandleCommand_BackupMyPrograms()
    End Sub

    Private Sub menuToolsOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuToolsOptions.Click
        HandleCommand_Options()
    End Sub

    Private Sub menuHelpOpenDocumentation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpOpenDocumentation.Click
        HandleCommand_OpenDocumentation()
    End Sub

    Private Sub menuHelpOpenSitemap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpOpenSitemap.Click
        HandleCommand_OpenSitemap()
    End Sub

    Private Sub menuHelpTutorials_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpTutorials.Click
        HandleCommand_Tutorials()
    End Sub

    Private Sub menuHelpExamples_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpExamples.Click
        HandleCommand_Examples()
    End Sub

    Private Sub menuHelpAboutMiveNex_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpAboutMiveNex.Click
        HandleCommand_AboutMiveNex()
    End Sub

    ''' <summary>
    ''' Sets the text put before task names: "File 2 of 5" becomes "File 2 of 5, ", and an empty
    ''' prefix clears it.
    ''' </summary>
    Private Sub ResetTastPrefix(Optional ByVal prefix As String = "")
        If prefix.Length <> 0 Then
            m_TaskPrefix = prefix + ", "
        Else
            m_TaskPrefix = ""
        End If
    End Sub

    ''' <summary>
    ''' Ends a task. The elapsed time is reported in seconds below one minute and in minutes above
    ''' it, so 75000 ms gives "1.25 minutes", and the message is added to the fractal's information.
    ''' The task fields are then cleared for the next Start.
    ''' </summary>
    Private Sub Utilities_ITaskController_Finish() Implements MiveNex.Utilities.ITaskController.Finish
        Dim elapsed As Double
        Dim msg As String
        elapsed = 0.001 * (Environment.TickCount - m_TaskStartTime)
        If elapsed < 60 Then
            msg = String.Format("{0}: {1:f2} seconds.", m_TaskName, elapsed)
        Else
            msg = String.Format("{0}: {1:f2} minutes.", m_TaskName, elapsed / 60)
        End If
        ResetStatusBar(m_TaskName + " complete")
        m_Current.AddInfo(msg, True)
        m_TaskStartTime = 0
        m_TaskInSeconds = 0
        m_TaskName = ""
    End Sub

    ''' <summary>
    ''' Starts a task: records the start tick and the full task name, including any prefix, and
    ''' shows that name in the status bar.
    ''' </summary>
    Private Sub Utilities_ITaskController_Start(ByVal task As String) Implements MiveNex.Utilities.ITaskController.Start
        m_TaskStartTime = Environment.TickCount
        m_TaskInSeconds = 0
        m_TaskName = m_TaskPrefix + task
        statusPanel.Text = m_TaskName + "..."
    End Sub

    ''' <summary>
    ''' Progress callback, with percentDone as a fraction from 0 to 1, shown as 0 to 100 on the bar.
    ''' Above 1%, the remaining time is estimated from the elapsed whole seconds, at most once per
    ''' second. For example, 30 seconds at 0.25 gives 30/0.25 - 30 = 90 seconds, shown as "1.50
    ''' minutes remaining". Each call ends with a cancel check, so Stop takes effect at the next
    ''' update.
    ''' </summary>
    Private Sub Utilities_ITaskController_Update(ByVal percentDone As Double) Implements MiveNex.Utilities.ITaskController.Update
        Dim seconds As Integer
        If percentDone > 0.01 Then
            seconds = CInt(0.001 * (Environment.TickCount - m_TaskStartTime))
            If (seconds <> m_TaskInSeconds) Then
                Dim remainingTime As Double
                m_TaskInSeconds = seconds
                remainingTime = (m_TaskInSeconds / percentDone) - m_TaskInSeconds
                If remainingTime > 0 Then
                    Dim status As String
                    If remainingTime < 60 Then
                        status = String.Format("{0}... ({1:f0} seconds remaining)", m_TaskName, remainingTime)
                    Else
                        status = String.Format("{0}... ({1:f2} minutes remaining)", m_TaskName, remainingTime / 60)
                    End If
                    statusPanel.Text = status
                End If
            End If
        End If
        statusBar.progressBar.Value = CInt(100 * percentDone)
        CheckForCancel()
    End Sub

    ''' <summary>
    ''' Lets a task process window messages and check for cancellation without reporting progress.
    ''' </summary>
    Public Sub [Yield]() Implements MiveNex.Utilities.ITaskController.Yield
        CheckForCancel()
    End Sub

    ''' <summary>
    ''' Menu entry for one object collection: it adds an item named after the accessor, which opens
    ''' an object browser for that same accessor when clicked.
    ''' </summary>
    Public Class Browser

        Private m_Accessor As FractalTools.IObjectAccessor

        Public Sub New(ByVal accessor As FractalTools.IObjectAccessor)
            m_Accessor = accessor
        End Sub

        Public Sub AddToMenu(ByVal menu As MenuItem)
            menu.MenuItems.Add(m_Accessor.Name & "...", AddressOf Me.BrowseClick)
        End Sub

        Private Sub BrowseClick(ByVal sender As Object, ByVal e As System.EventArgs)
            StartUp.OpenNewObjectBrowser(m_Accessor)
        End Sub

    End Class

End Class
