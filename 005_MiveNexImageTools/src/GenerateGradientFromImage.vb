' A dialog that builds a gradient's color control points by sampling colors from a chosen image
' along an oscillator curve. The constructor clones the caller's gradient, loads the last-used
' settings from GlobalState into the controls, and generates a first result; Apply repeats that,
' while OK and Cancel only store the settings and close. Each regeneration runs UpdateData first,
' which copies the controls back into GlobalState and revalidates the image path, and
' ResetGradientFromImage then reads its inputs only from GlobalState. A frozen flag stops preview
' and control-state updates while the controls are being filled.
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Public Class GenerateGradientFromImage

#Region "Private Variables"
    Private m_Random As New Random
    Private m_Gradient As Gradient
    Private m_PathIsValid As Boolean = False
    Private m_GradientIsValid As Boolean = False
    ''' <summary>
    ''' Starts True so that a Resize of the preview raised during InitializeComponent, before
    ''' m_Gradient exists, does not reach UpdatePreview.
    ''' </summary>
    Private m_Frozen As Boolean = True
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns the working clone, not the gradient passed to the constructor.
    ''' </summary>
    Public Function Gradient() As Gradient
        Return m_Gradient
    End Function
    Public Sub New(ByVal g As Gradient)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Reset(g)

    End Sub
#End Region

#Region "Private Methods"
    Private Sub Reset(ByVal g As Gradient)
        ' Setting chkUniformSpacing.Checked below raises CheckedChanged; while frozen,
        ' UpdateEnabled returns at once, otherwise its UpdateData would write the not-yet-loaded
        ' count, distance and frequency controls back into GlobalState.
        m_Frozen = True
        m_Gradient = g.Clone()
        m_Gradient.Controller.ClearControlPoints()
        chkUniformSpacing.Checked = GlobalState.GFI_UniformSpacing
        txtCount.Value = GlobalState.GFI_Count
        txtMinimumDistance.Value = GlobalState.GFI_MinimumDistance
        txtMaximumDistance.Value = GlobalState.GFI_MaximumDistance
        txtAmplitude.Value = GlobalState.GFI_Amplitude
        txtXFrequency.Value = GlobalState.GFI_XFrequency
        txtYFrequency.Value = GlobalState.GFI_YFrequency
        txtPhaseShift.Value = GlobalState.GFI_PhaseShift

        Dim ip As String = GlobalState.GFI_ImagePath
        ' The stored path is shown relative; UpdateData turns the text back into a full path with
        ' CommonTools.FullPath.
        If CommonTools.FileExists(GlobalState.GFI_ImagePath) Then
            txtImage.Text = CommonTools.RelativePath(GlobalState.GFI_ImagePath, Nothing)
            m_PathIsValid = True
        Else
            txtImage.Text = ""
            m_PathIsValid = False
        End If
        ' Unfreeze before the first generation, because UpdatePreview and UpdateEnabled do nothing
        ' while frozen.
        m_Frozen = False
        UpdateGradient()
        UpdateEnabled()
    End Sub
    ''' <summary>
    ''' Regeneration needs a valid image path; without one the preview is still redrawn from the
    ''' current gradient.
    ''' </summary>
    Private Sub UpdateGradient()
        UpdateData()
        If m_PathIsValid Then
            ResetGradientFromImage()
        End If
        UpdatePreview()
    End Sub
    ''' <summary>
    ''' Renders the gradient at the preview control's current pixel size and hands the image to it.
    ''' </summary>
    Private Sub UpdatePreview()
        If Not m_Frozen Then

            m_Gradient.Resize(picGradient.ImageSize().X, picGradient.ImageSize().Y)
            m_Gradient.ResetImage()

            picGradient.ResetImageData(m_Gradient.Image)
        End If
    End Sub
    ''' <summary>
    ''' The controls are the source here: each value is written into GlobalState, where
    ''' ResetGradientFromImage reads it and Reset finds it on the next opening. An empty text, or a
    ''' path whose file does not exist, clears the stored path and marks it invalid.
    ''' </summary>
    Private Sub UpdateData()
        GlobalState.GFI_UniformSpacing = chkUniformSpacing.Checked
        GlobalState.GFI_Count = CInt(txtCount.Value)
        GlobalState.GFI_MinimumDistance = CInt(txtMinimumDistance.Value)
        GlobalState.GFI_MaximumDistance = CInt(txtMaximumDistance.Value)
        GlobalState.GFI_Amplitude = txtAmplitude.Value
        GlobalState.GFI_XFrequency = CInt(txtXFrequency.Value)
        GlobalState.GFI_YFrequency = CInt(txtYFrequency.Value)
        GlobalState.GFI_PhaseShift = CInt(txtPhaseShift.Value)

        Dim ss As String = txtImage.Text
        If String.IsNullOrEmpty(ss) Then
            GlobalState.GFI_ImagePath = ""
            m_PathIsValid = False
        Else
            ss = CommonTools.FullPath(ss, Nothing)
            If CommonTools.FileExists(ss) Then
                GlobalState.GFI_ImagePath = ss
                m_PathIsValid = True
            Else
                GlobalState.GFI_ImagePath = ""
                m_PathIsValid = False
            End If
        End If
    End Sub
    Private Sub UpdateEnabled()
        If Not m_Frozen Then
            UpdateData()
            Dim flag As Boolean = GlobalState.GFI_UniformSpacing
            txtCount.Enabled = flag
            txtMinimumDistance.Enabled = Not flag
            txtMaximumDistance.Enabled = Not flag
            ' m_GradientIsValid is set only after control points have been generated, so OK stays
            ' disabled until an image has produced a gradient.
            cmdOk.Enabled = m_GradientIsValid
        End If
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        UpdateData()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Settings are stored on Cancel too, so the next opening starts from what was last
        ' entered.
        UpdateData()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        UpdateGradient()
        UpdateEnabled()
    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        CommonTools.OpenDocumentation("appwin\gengrd.htm")
    End Sub
    ''' <summary>
    ''' Only fills the path box; the new image takes effect when Apply is pressed.
    ''' </summary>
    Private Sub Browse(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim path As String = BrowseForImage()
        If Not String.IsNullOrEmpty(path) Then
            txtImage.Text = CommonTools.RelativePath(path, Nothing)
        End If
    End Sub
    Private Sub UpdateEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUniformSpacing.CheckedChanged
        UpdateEnabled()
    End Sub
    ''' <summary>
    ''' Positions use a 0 to 400 scale. Uniform spacing places count points evenly; otherwise steps
    ''' between min and max are added from 0 until the position reaches 400, and count becomes the
    ''' number of points placed. Nothing changes if the image fails to load.
    ''' </summary>
    Private Sub ResetGradientFromImage()
        Dim ip As String = GlobalState.GFI_ImagePath
        If Not String.IsNullOrEmpty(ip) Then
            Dim amp As Double
            Dim count As Integer
            Dim im As ImageRGB(,)
            Dim phaseDiff As Double

            Dim uniform As Boolean = GlobalState.GFI_UniformSpacing
            count = GlobalState.GFI_Count
            Dim min, max, xfreq, yfreq As Integer
            min = GlobalState.GFI_MinimumDistance
            max = GlobalState.GFI_MaximumDistance
            amp = GlobalState.GFI_Amplitude
            xfreq = GlobalState.GFI_XFrequency
            yfreq = GlobalState.GFI_YFrequency
            phaseDiff = GlobalState.GFI_PhaseShift
            im = ImageRGB.LoadImage(ip)
            If im IsNot Nothing Then
                Dim positions As Integer()
                If uniform Then
                    ReDim positions(0 To count - 1)
                    For i As Integer = 0 To count - 1
                        ' For count = 3 this gives 0, 133 and 267 (CInt rounds 266.67 up); the
                        ' last point stays below 400.
                        positions(i) = CInt(i * 400 / count)
                    Next
                Else
                    ' 401 slots are reserved; only the first count are passed on.
                    ReDim positions(0 To 400)
                    Dim pos As Integer = 0
                    count = 0
                    Do
                        positions(count) = pos
                        ' With min = max = 100 the positions are 0, 100, 200, 300 and count ends
                        ' at 4, since pos reaching 400 ends the loop.
                        If min = max Then
                            pos += min
                        Else
                            ' Random.Next excludes its upper bound, so adding 1 makes the larger
                            ' value reachable; Min and Max let the two boxes be entered in either
                            ' order.
                            pos += m_Random.Next(Math.Min(min, max), Math.Max(min, max) + 1)
                        End If
                        count += 1
                    Loop While pos < 400
                End If
                ' count here is the number of positions actually made, which in random mode can
                ' differ from GFI_Count.
                Dim colors() As Color = GenerateControlPointColors(im, count, amp, xfreq, yfreq, phaseDiff)
                m_Gradient.ColorController.SetControlPoints(count, positions, colors)
                m_Gradient.ResetImage()
                m_GradientIsValid = True
            End If
        End If
    End Sub
    Private Function GenerateControlPointColors(ByVal image As ImageRGB(,), ByVal count As Integer, ByVal amp As Double, ByVal xFrequency As Integer, ByVal yFrequency As Integer, ByVal phaseDiff As Double) As Color()
        ' The curve amplitude is 0.45 of amp on both axes, and the phase shift is converted from
        ' degrees to radians; amp = 0.5 gives 0.225.
        Dim amplitude As New PointR(amp * 0.45, amp * 0.45)
        Dim frequency As New PointR(xFrequency, yFrequency)
        Dim osc As New Oscillator(amplitude, frequency, phaseDiff * Math.PI / 180)

        ' Samples step across exactly one 2π span, so the first and last colors come from
        ' parameters 2π apart; count = 4 gives a step of 2π/3.
        Dim deltaT As Double = 2 * Math.PI / (count - 1)
        ' The start angle and a center offset are random, so each Apply samples a different path.
        ' The offset radius is at most amp/2·(1−amp), e.g. 0.125 for amp = 0.5 and zero for amp =
        ' 1.
        Dim tstart As Double = 2 * Math.PI * m_Random.NextDouble()
        Dim off As Double = 2 * Math.PI * m_Random.NextDouble()
        Dim osff As Double = amp / 2 * (1 - amp) * m_Random.NextDouble()
        Dim offsetX As Double = osff * Math.Cos(off)
        Dim offsetY As Double = osff * Math.Sin(off)
        Dim pt2 As PointR

        Dim colors(0 To count - 1) As Color
        For i As Integer = 0 To count - 1
            pt2 = osc.CurvePoint(tstart + i * deltaT)
            ' Centers the curve on (0.5, 0.5) plus the random offset before the image is sampled
            ' there.
            pt2.Add(0.5 + offsetX, 0.5 + offsetY)
            colors(i) = ImageRGB.ColorAtPoint(image, pt2.X, pt2.Y, False).Color
        Next
        Return colors
    End Function
    Private Function BrowseForImage() As String
        Dim path As String = Nothing
        Dim ofd As New OpenFileDialog
        ofd.Filter = _
      "Bitmap Files(*.BMP)|*.bmp|" & _
      "JPEG (*.JPG;*.JPEG;*.JPE;*.JFIF)|*.jpg;*.jpeg;*.jpe;*.jfif|" & _
      "GIF (*.GIF)|*.gif |" & _
      "TIFF (*.TIF;*.TIFF)|*.tif;*.tiff|" & _
      "PNG (*.PNG)|*.png|" & _
      "ICO (*.ICO)|*.ico|" & _
      "All Picture Files|*.Bmp;*.gif;*.jpg;*.jpeg;*.jpe;*.jfif;*.tif;*.tiff;*.png;*.ico|" & _
      "All Files |*.*"
        ' FilterIndex is 1-based, so 7 selects "All Picture Files".
        ofd.FilterIndex = 7
        ofd.Title = "Select Image"
        ofd.Multiselect = False
        ofd.RestoreDirectory = True
        ' Opens in the last used texture folder and stores the chosen file's folder back for the
        ' next browse; the function returns Nothing when the dialog is cancelled.
        ofd.InitialDirectory = GlobalState.TextureFolder
        If ofd.ShowDialog() = DialogResult.OK Then
            path = ofd.FileName
            If path IsNot Nothing Then
                Dim dir As String = CommonTools.Directory(path)
                If dir IsNot Nothing Then GlobalState.TextureFolder = dir
            End If
        End If
        ofd.Dispose()
        Return path
    End Function
    ''' <summary>
    ''' Re-renders the preview at the new size; ignored while frozen.
    ''' </summary>
    Private Sub picGradient_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles picGradient.Resize
        UpdatePreview()
    End Sub
#End Region

End Class
