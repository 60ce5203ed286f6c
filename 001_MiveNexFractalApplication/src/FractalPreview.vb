' Runs a small preview window that renders a clone of a fractal or Julia set at a reduced pixel
' size, lets the user zoom, grow or shrink it, save it, or open it in a full generator.
' ShowFractal and ShowJulia store the source fractal, size the window from the source's aspect
' ratio and hand a clone to ShowPreview. The first showing defers rendering to a timer tick; later
' ones render at once. Rendering runs synchronously on the UI thread, and the ITaskController
' members drive the status bar and raise TaskCancelledException when Stop was pressed. Closing
' only hides the form, so the same instance is reused.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports MiveNex.FractalTools
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.Utilities

<System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.LinkDemand, PublicKey:="002400000480000094000000060200000024000052534131000400000100010055CAFD11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")> _
Partial Public Class FractalPreview : Implements ITaskController

  Public Sub New()
    MyBase.New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call

  End Sub

  Public Enum PreviewType
    Fractal
    Julia
  End Enum

  ''' <summary>
  ''' Window size is measured in steps of WindowScaleUnit pixels; the shrink button is disabled at
  ''' or below WindowScaleMin.
  ''' </summary>
  Private Const WindowScaleUnit As Integer = 8
  Private Const WindowScaleMin As Integer = 24
  Private Const WindowScaleDef As Integer = 32
  Private m_Type As PreviewType
  Private m_Current As Fractal
  Private m_Preview As Fractal
  Private m_Fractal As Fractal
  Private m_Julia As Fractal
  ''' <summary>
  ''' Never assigned here, so it keeps its default value; used as the view centre for Julia
  ''' previews, saves and new generators.
  ''' </summary>
  Private m_Zero As PointR
  Private m_WindowScale As Integer
  Private m_Pixels As PointI
  ''' <summary>
  ''' Zoom multiplier on m_Magnification; the preview magnification is always their product, e.g.
  ''' base 2 after one zoom-in is 2 × 1.3333 = 2.6667.
  ''' </summary>
  Private m_ScaleFactor As Double
  Private m_Magnification As Double
  Private m_IsOpen As Boolean
  Private m_ResizeRequired As Boolean
  Private m_Cancelled As Boolean
  Private m_TaskStartTime As Integer
  Private m_TaskInSeconds As Integer
  Private m_TaskName As String

  Private Sub ForceCG()
    System.GC.Collect()
    System.GC.WaitForPendingFinalizers()
  End Sub

  ''' <summary>
  ''' Releases and clears each held fraction so a new preview never keeps the previous source or
  ''' clone alive, then forces a collection to reclaim the memory.
  ''' </summary>
  Private Sub ReleaseFractals()
    If m_Preview IsNot Nothing Then
      m_Preview.Release()
      m_Preview = Nothing
    End If
    If m_Fractal IsNot Nothing Then
      m_Fractal.Release()
      m_Fractal = Nothing
    End If
    If m_Julia IsNot Nothing Then
      m_Julia.Release()
      m_Julia = Nothing
    End If
    ForceCG()
  End Sub

  ''' <summary>
  ''' Keeps the old pixel size so ShowPreview resizes the window only when the new source gives a
  ''' different preview size.
  ''' </summary>
  Private Sub InitializeSize(ByVal f As Fractal)
    m_WindowScale = GlobalState.PreviewWindowScale
    Dim sz As PointI = m_Pixels
    m_Pixels = PreviewSize(f)
    m_ResizeRequired = (sz.X <> m_Pixels.X OrElse sz.Y <> m_Pixels.Y)
  End Sub

  ''' <summary>
  ''' Stores f itself, not a clone, so the caller's fractal has IsJulia and JuliaC changed;
  ''' magnification starts at 1 rather than the source's value.
  ''' </summary>
  Public Sub ShowJulia(ByVal f As Fractal, ByVal juliaC As ComplexNumber)
    If StartUp.IsGeneratorReady Then
      ReleaseFractals()
      InitializeSize(f)
      m_Type = PreviewType.Julia
      m_Magnification = 1.0#
      m_ScaleFactor = 1.0#
      m_Julia = f
      m_Julia.FractalEquation.IsJulia = True
      m_Julia.FractalEquation.JuliaC.Reset(juliaC)
      ShowJuliaPreview(m_Julia)
    End If
  End Sub

  Public Sub ShowFractal(ByVal f As Fractal)
    If StartUp.IsGeneratorReady Then
      ReleaseFractals()
      InitializeSize(f)
      m_Type = PreviewType.Fractal
      m_Magnification = f.Magnification
      m_ScaleFactor = 1.0#
      m_Fractal = f
      Select Case m_Fractal.Type
      Case Fractal.FractalType.Classic
        ShowClassicPreview(m_Fractal)
      Case Fractal.FractalType.Orbital
        ShowOrbitalPreview(m_Fractal)
      Case Fractal.FractalType.LSystem
        ShowLSystemPreview(m_Fractal)
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Julia previews are reset to the stored centre with no rotation, matching what Save and
  ''' picFractal_Click produce.
  ''' </summary>
  Private Sub ShowJuliaPreview(ByVal f As Fractal)
    m_Preview = f.Clone
    m_Preview.ViewCenter = m_Zero
    m_Preview.ViewAngle = 0.0#
    m_Preview.Pixels = m_Pixels
    m_Preview.Magnification = m_Magnification * m_ScaleFactor
    ShowPreview()
  End Sub

  Private Sub ShowClassicPreview(ByVal f As Fractal)
    m_Preview = f.Clone
    m_Preview.Pixels = m_Pixels
    m_Preview.Magnification = m_Magnification * m_ScaleFactor
    ShowPreview()
  End Sub

  Private Sub ShowOrbitalPreview(ByVal f As Fractal)
    m_Preview = f.Clone
    m_Preview.Pixels = m_Pixels
    m_Preview.Magnification = m_Magnification * m_ScaleFactor
    ShowPreview()
  End Sub

  Private Sub ShowLSystemPreview(ByVal f As Fractal)
    m_Preview = f.Clone
    m_Preview.Pixels = m_Pixels
    m_Preview.Magnification = m_Magnification * m_ScaleFactor
    ShowPreview()
  End Sub

  ''' <summary>
  ''' On first display, rendering waits for the tmrOpen tick so the form is shown and Loading has
  ''' sized the window before the synchronous render blocks the UI thread.
  ''' </summary>
  Private Sub ShowPreview()
    Me.Show()
    Me.BringToFront()
    If m_IsOpen Then
      If m_ResizeRequired Then ResizeWindow()
      GenerateFractalImage()
    Else
      tmrOpen.Enabled = True
    End If
  End Sub

  ''' <summary>
  ''' The timer is disabled first so the render happens only once; m_IsOpen is set afterwards so
  ''' later calls render directly.
  ''' </summary>
  Private Sub Opening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrOpen.Tick
    tmrOpen.Enabled = False
    GenerateFractalImage()
    m_IsOpen = True
  End Sub

  Private Sub Loading(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ResizeWindow()
  End Sub

  Private Function SmallestSide() As Integer
    Return m_WindowScale * WindowScaleUnit + 1
  End Function

  ''' <summary>
  ''' The shorter side gets SmallestSide pixels and the longer side is scaled by the source's aspect
  ''' ratio; at scale 32 the short side is 32 × 8 + 1 = 257, so an 800×600 source gives CInt(257 ×
  ''' 800 / 600) = 343, i.e. 343×257, and a 600×800 source gives 257×343.
  ''' </summary>
  Private Function PreviewSize(ByVal f As Fractal) As PointI
    Dim pt As New PointI(SmallestSide, SmallestSide)
    If f.Pixels.X < f.Pixels.Y Then
      pt.Y = CInt(pt.X * f.Pixels.Y / f.Pixels.X)
    Else
      pt.X = CInt(pt.Y * f.Pixels.X / f.Pixels.Y)
    End If
    Return pt
  End Function

  ''' <summary>
  ''' The outer size is the image size plus the border differences between Size and ClientSize plus
  ''' the status bar and toolbar heights; e.g. a 343×257 image with deltas 16 and 39, a 22-pixel
  ''' status bar and a 28-pixel toolbar gives 359×346. A failed bitmap creation only reports an
  ''' error and the resize continues.
  ''' </summary>
  Private Sub ResizeWindow()
    picFractal.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Try
      picFractal.Image = New Bitmap(m_Pixels.X, m_Pixels.Y, PixelFormat.Format24bppRgb)
    Catch e As Exception
      CommonTools.ShowError(String.Format("An error occurred in FractalPreview::ResizeWindow ({0}).", e.Message))
    End Try
    Dim deltaX As Integer = Width - ClientSize.Width
    Dim deltaY As Integer = Height - ClientSize.Height
    Dim sz As Size = New Size(m_Pixels.X + deltaX, m_Pixels.Y + deltaY + statusBar.Height + tbToolbar.Height)
    ' Setting MaximumSize and MinimumSize to the same size locks the window, so the user cannot
    ' resize it. Size is set as well: under Mono the limits alone do not shrink the window.
    MaximumSize = sz
    MinimumSize = sz
    Size = sz
    m_ResizeRequired = False
  End Sub

  Private Sub InitializeControls()
    ResetStatusBar()
  End Sub

  Private Sub ResetStatusBar(ByVal status As String)
    statusPanel.Text = status
    With statusBar.progressBar
      .Minimum = 0
      .Maximum = 100
      .Value = 0
      .Show()
    End With
  End Sub

  Private Sub ResetStatusBar()
    statusPanel.Text = "Ready"
    With statusBar.progressBar
      .Minimum = 0
      .Maximum = 100
      .Value = 0
      .Hide()
    End With
  End Sub

  ''' <summary>
  ''' Does nothing unless the preview is valid; with no encoders it restores the status bar and
  ''' cursor before leaving.
  ''' </summary>
  Private Sub Save()
    If m_Preview.IsValid Then
      Cursor = Cursors.WaitCursor
      ResetStatusBar("Saving properties...")
      Dim encoders() As ImageCodecInfo = CommonTools.MyEncoders
      If encoders Is Nothing Then
        ResetStatusBar()
        Cursor = Cursors.Default
        Exit Sub
      End If
      ' The stored filter index is 1-based; anything out of range falls back to the first encoder.
      If GlobalState.PreviewImageFilterIndex <= 0 OrElse GlobalState.PreviewImageFilterIndex > encoders.Length Then
        GlobalState.PreviewImageFilterIndex = 1
      End If
      Dim encoder As ImageCodecInfo = encoders(GlobalState.PreviewImageFilterIndex - 1)

      Dim path As String = ImageFilePath(encoder)
      Dim xmlPath As String = System.IO.Path.ChangeExtension(path, "xml")
      Dim bmp As Image = m_Preview.FractalImage
      Dim useAlpha As Boolean = (m_Preview.BackColor.Alpha <> 255)

      bmp.Save(path, encoder, CommonTools.MyEncoderParameters(useAlpha))
      ' The properties file describes a clone of the source at the preview's magnification, held
      ' in m_Current only while SaveCurrent writes it and released right after.
      Select Case m_Type
      Case PreviewType.Fractal
        If m_Fractal IsNot Nothing Then
          m_Current = m_Fractal.Clone
          m_Current.Magnification = m_Preview.Magnification
        End If
      Case PreviewType.Julia
        If m_Julia IsNot Nothing Then
          m_Current = m_Julia.Clone
          m_Current.ViewCenter = m_Zero
          m_Current.ViewAngle = 0.0#
          m_Current.Magnification = m_Preview.Magnification
        End If
      End Select
      SaveProperties(xmlPath)
      m_Current.Release()
      m_Current = Nothing
      ' Steps the progress bar through quarters with 250 ms pauses, holding the UI thread for
      ' about a second.
      statusBar.progressBar.Value = 25
      System.Threading.Thread.Sleep(250)
      statusBar.progressBar.Value = 50
      System.Threading.Thread.Sleep(250)
      statusBar.progressBar.Value = 75
      System.Threading.Thread.Sleep(250)
      statusBar.progressBar.Value = 100
      System.Threading.Thread.Sleep(250)
      ResetStatusBar()
      Cursor = Cursors.Default
    End If
  End Sub

  ''' <summary>
  ''' FilenameExtension lists patterns such as "*.BMP;*.DIB"; the first one is lowercased and its
  ''' leading asterisk dropped, giving ".bmp". A missing preview folder is replaced in GlobalState
  ''' by ProductInfo.MyFiles.
  ''' </summary>
  Private Function ImageFilePath(ByVal encoder As ImageCodecInfo) As String
    Dim filter As String = encoder.FilenameExtension.ToLower
    Dim strs() As String = Split(filter, ";")
    Dim ext As String = strs(0).Substring(1)
    If Not CommonTools.FolderExists(GlobalState.PreviewFolder) Then
      CommonTools.ShowError(String.Format("The preview folder ({0}) does not exist. Using folder {1} instead.", GlobalState.PreviewFolder, ProductInfo.MyFiles))
      GlobalState.PreviewFolder = ProductInfo.MyFiles
    End If
    Return System.IO.Path.Combine(GlobalState.PreviewFolder, StartUp.DefaultFileName & ext)
  End Function

  Private Sub SaveProperties(ByVal path As String)
    Try
      XMLTools.Save("Fractal", path, AddressOf SaveCurrent)
    Catch e As Exception
      CommonTools.ShowError(String.Format("An error occurred while performing Save of fractal properties ({0}).", e.Message))
    End Try
  End Sub

  Private Sub SaveCurrent(ByVal xtw As XMLTools.XmlTextWriterEx)
    m_Current.Save(xtw)
  End Sub

  ''' <summary>
  ''' The scale is absolute, not relative: callers pass the new product, and Reset passes 1.
  ''' </summary>
  Private Sub Zoom(ByVal scale As Double)
    m_ScaleFactor = scale
    m_Preview.Magnification = m_Magnification * m_ScaleFactor
    GenerateFractalImage()
  End Sub

  ''' <summary>
  ''' Changes the scale by one WindowScaleUnit per step, stores it in GlobalState so later previews
  ''' open at the same size, and recomputes pixels from the source rather than the clone.
  ''' </summary>
  Private Sub Grow(ByVal increment As Integer)
    m_WindowScale += WindowScaleUnit * increment
    GlobalState.PreviewWindowScale = m_WindowScale
    Select Case m_Type
    Case PreviewType.Fractal
      m_Pixels = PreviewSize(m_Fractal)
    Case PreviewType.Julia
      m_Pixels = PreviewSize(m_Julia)
    End Select
    m_Preview.Pixels = m_Pixels
    m_Preview.Magnification = m_Magnification * m_ScaleFactor
    ResizeWindow()
    GenerateFractalImage()
  End Sub

  Private Sub ValidateState()
    Dim r As New Registration(StartUp.Encryptor)
    ' The application exits when registration fails and a preview that was made is not marked.
    If Not r.IsRegistrationOk AndAlso Not m_Preview.IsMarked AndAlso m_Preview.IsValid Then Application.Exit()
  End Sub

  ''' <summary>
  ''' Buttons are switched to the working state and the form refreshed before the blocking render,
  ''' so only Stop is usable while it runs. The generator is locked around the render, and the form
  ''' is passed as its first argument. A TaskCancelledException thrown by CheckForCancel propagates
  ''' out of this method, skipping the unlock and the steps after it.
  ''' </summary>
  Private Sub GenerateFractalImage()
    ResetStatusBar("Working...")
    EnableControls(True)
    Me.Refresh()
    StartUp.LockGenerator()
    m_Preview.GenerateFractalImage(Me, Nothing, True)
    StartUp.UnlockGenerator()
    m_Preview.ClearSampleData()
    ForceCG()
    ValidateState()
    picFractal.Image = m_Preview.FractalImage
    EnableControls()
    ResetStatusBar()
  End Sub

  ''' <summary>
  ''' While working only Stop is enabled; afterwards Save needs a valid preview, zoom and reset need
  ''' a Classic or Orbital fractal, and Shrink needs a scale above WindowScaleMin.
  ''' </summary>
  Private Sub EnableControls(Optional ByVal working As Boolean = False)
    If working Then
      tbStop.Enabled = True
      tbSave.Enabled = False
      tbZoomIn.Enabled = False
      tbZoomOut.Enabled = False
      tbReset.Enabled = False
      tbGrow.Enabled = False
      tbShrink.Enabled = False
    Else
      tbStop.Enabled = False
      tbSave.Enabled = m_Preview.IsValid
      tbZoomIn.Enabled = ZoomOk
      tbZoomOut.Enabled = ZoomOk
      tbReset.Enabled = ZoomOk
      tbGrow.Enabled = True
      tbShrink.Enabled = (m_WindowScale > WindowScaleMin)
    End If
  End Sub

  Private Function ZoomOk() As Boolean
    Return (m_Preview.Type = Fractal.FractalType.Classic OrElse m_Preview.Type = Fractal.FractalType.Orbital) 'does not apply to L-Systems
  End Function

  Private Sub Cancel()
    m_cancelled = True
  End Sub

  ''' <summary>
  ''' DoEvents lets a Stop click run Cancel during the synchronous render; the flag is cleared
  ''' before throwing so the next render starts uncancelled.
  ''' </summary>
  Private Sub CheckForCancel()
    System.Windows.Forms.Application.DoEvents()
    If m_Cancelled Then
      m_Cancelled = False
      Throw New TaskCancelledException
    End If
  End Sub

  Private Sub HandleCommand_OpenDocumentation()
    CommonTools.OpenDocumentation("appwin\prevw.htm")
  End Sub

  Private Sub tbToolbar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
    ' Stop is tested before IsGeneratorReady, so it is handled even when that test fails.
    If e.Button Is tbStop Then
      Cancel()
    ElseIf StartUp.IsGeneratorReady Then
      Select Case True
      Case e.Button Is tbSave
        Save()
      Case e.Button Is tbZoomIn
        ' 1.3333 is the reciprocal of 0.75, so one zoom-in followed by one zoom-out returns to the
        ' previous scale, e.g. 1 → 1.3333 → 1.0.
        Zoom(1.3333333333333333 * m_ScaleFactor)
      Case e.Button Is tbZoomOut
        Zoom(0.75 * m_ScaleFactor)
      Case e.Button Is tbReset
        Zoom(1.0#)
      Case e.Button Is tbGrow
        Grow(+1)
      Case e.Button Is tbShrink
        Grow(-1)
      Case e.Button Is tbOpenDocumentation
        HandleCommand_OpenDocumentation()
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Opens a full generator on a clone of the source at the preview's current magnification; Julia
  ''' clones get the same centre and angle reset as the preview.
  ''' </summary>
  Private Sub picFractal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picFractal.Click
    If StartUp.IsGeneratorReady Then
      Select Case m_Type
      Case PreviewType.Fractal
        If m_Fractal IsNot Nothing Then
          Dim f As Fractal = m_Fractal.Clone
          f.Magnification = m_Preview.Magnification
          StartUp.OpenNewGenerator(f, "")
        End If
      Case PreviewType.Julia
        If m_Julia IsNot Nothing Then
          Dim f As Fractal = m_Julia.Clone
          f.ViewCenter = m_Zero
          f.ViewAngle = 0.0#
          f.Magnification = m_Preview.Magnification
          StartUp.OpenNewGenerator(f, "")
        End If
      End Select
    End If
  End Sub

  ''' <summary>
  ''' The close is always cancelled. When the generator is ready the fractals are released and the
  ''' form hidden, and m_IsOpen is cleared so the next ShowPreview renders through the timer again;
  ''' otherwise the close is ignored.
  ''' </summary>
  Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
    If StartUp.IsGeneratorReady Then
      ReleaseFractals()
      Me.Hide()
      m_IsOpen = False
      e.Cancel = True
    Else
      e.Cancel = True
    End If
  End Sub

#Region " ITaskController Implementation "

  Private Sub ITaskController_Finish() Implements ITaskController.Finish 'ITaskController
    ResetStatusBar(m_TaskName & " complete")
    m_TaskStartTime = 0
    m_TaskInSeconds = 0
    m_TaskName = ""
  End Sub

  Private Sub ITaskController_Start(ByVal task As String) Implements ITaskController.Start 'ITaskController
    m_TaskStartTime = Environment.TickCount
    m_TaskInSeconds = 0
    m_TaskName = task
    statusPanel.Text = m_TaskName & "..."
  End Sub

  ''' <summary>
  ''' percentDone is a fraction of 1, since it becomes the bar value via × 100. The estimate is
  ''' recomputed only when the whole elapsed seconds change and only past 1 percent; e.g. 10 s at
  ''' 0.25 gives a total of 40 and "30 seconds remaining", and 10 s at 0.1 gives 90 s, shown as
  ''' "1.50 minutes remaining".
  ''' </summary>
  Private Sub ITaskController_Update(ByVal percentDone As Double) Implements ITaskController.Update 'ITaskController
    If percentDone > 0.01 Then
      Dim sec As Integer = CInt(0.001 * (Environment.TickCount - m_TaskStartTime))
      If sec <> m_TaskInSeconds Then
        m_TaskInSeconds = sec
        Dim [total] As Double = CDbl(m_TaskInSeconds / percentDone)
        Dim remaining As Double = total - m_TaskInSeconds
        If remaining > 0.0# Then
          Dim msg As String
          If remaining < 60 Then
            msg = String.Format("{0:f0} seconds remaining", remaining)
          Else
            msg = String.Format("{0:f2} minutes remaining", remaining / 60.0)
          End If
          statusPanel.Text = msg
        End If
      End If
    End If
    statusBar.progressBar.Value = CInt(100 * percentDone)
    CheckForCancel()
  End Sub

#End Region

#Region " ITaskControl Implementation "

  ''' <summary>
  ''' Lets the generator poll for Stop between progress updates.
  ''' </summary>
  Public Sub Yield() Implements ITaskController.Yield 'ITaskController
    CheckForCancel()
  End Sub

#End Region

End Class
