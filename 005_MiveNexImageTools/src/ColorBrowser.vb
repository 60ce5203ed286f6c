#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports MiveNex.Geometry
Imports MiveNex.Utilities

#End Region

Public Class ColorBrowser

    Public Sub New(ByVal numberOfColors As Integer, ByVal colors() As Color)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Validate parameters
        If numberOfColors < 1 Then
            Throw New ArgumentException("number of colors must be >= 1", "numberOfColors")
        End If
        ' The array must hold at least numberOfColors entries. A longer array is accepted, and its
        ' extra entries are never read or written.
        If (colors Is Nothing) OrElse (colors.GetUpperBound(0) < numberOfColors - 1) Then
            Throw New ArgumentException( _
                "array dimensions must match the number of colors", "colors")
        End If

        ' Store parameters
        m_NumberOfColors = numberOfColors
        ' The caller's array is kept by reference. On OK the chosen colours are written straight
        ' into it, and the Colors property returns that same array.
        m_Colors = colors

        ' Initialize form data
        InitializeControls()

        ' These handlers are attached here rather than with Handles. Adding a Handles clause to
        ' them as well would run each one twice.
        AddHandler picWheel.MouseMove, AddressOf picWheel_MouseMove
        AddHandler picWheel.MouseDown, AddressOf picWheel_MouseDown
    End Sub

#Region "Private Members"

    ' Constants
    Private Enum UpdateMask
        RGB = (1 << 0) ' RGB values
        HSL = (1 << 1) ' HSL values
        WheelPoint = (1 << 2)
        SliderPoint = (1 << 3)
        ''' <summary>
        ''' Example: All = 1+2+4+8 = 15, and AllButRGB = 14.
        ''' </summary>
        All = (RGB + HSL + WheelPoint + SliderPoint)
        AllButRGB = (All - RGB)
        AllButHSL = (All - HSL)
        AllButWheelPoint = (All - WheelPoint)
        AllButSliderPoint = (All - SliderPoint)
    End Enum
    ''' <summary>
    ''' Both bits set means a drag moves hue and saturation. One bit means the other value is
    ''' locked.
    ''' </summary>
    <Flags()> _
    Private Enum WheelDragModeMask
        DraggingHue = (1 << 0)
        DraggingSaturation = (1 << 1)
    End Enum
    Private Const MinRGB As Integer = 0
    Private Const MaxRGB As Integer = 255
    Private Const MinHue As Integer = 0
    Private Const MaxHue As Integer = 359
    Private Const MinSaturation As Integer = 0
    Private Const MaxSaturation As Integer = 100
    Private Const MinLightness As Integer = 0
    Private Const MaxLightness As Integer = 100
    Private Const SelectedColorSize As Integer = 20
    Private Const ColorBoxSize As Integer = 32
    Private Const ColorBoxPadding As Integer = 4
    Private Const WheelPadding As Integer = 24
    Private Const BoxSize As Integer = 14
    Private Const BoxLineWidth As Integer = 2
    Private Const TwoPi As Double = (2 * Math.PI)

    ' Values for "Custom" text item in combo box
    Private Const CustomColorLabel As String = "<Custom>"

    ' Current color being edited
    Private m_CurrentColor As ColorHSL

    ' Color wheel selector data
    Private m_WheelSize As PointI ' size of image
    Private m_WheelCenter As PointI ' center of wheel
    Private m_WheelBoxPosition As PointI ' current position of the wheel box
    Private m_WheelRadius As Integer ' radius of wheel

    ' Slider selector data
    Private m_SliderSize As PointI ' size of image
    Private m_SliderBoxPosition As Integer ' position of the slider box (y-coord)

    ' Color image data
    Private m_WheelImage(,) As ImageRGB ' color wheel image
    Private m_SliderImage(,) As ImageRGB ' color slider image

    ' Colors being browsed
    Private m_Colors() As Color
    ''' <summary>
    ''' Allocated only when there are several colours. With one colour this array is Nothing, and
    ''' every use checks the count first.
    ''' </summary>
    Private m_ColorSelectors() As PictureBox
    Private m_NumberOfColors As Integer = 1 ' default to single color

    ' List of built-in colors
    Private m_BuiltInColors As ColorList = ColorList.BuiltInColors()

    ' List of my colors
    Private m_MyColors As ColorList = ColorList.MyColors()

    ' Wheel drag mode
    Private m_WheelDragModeMask As WheelDragModeMask = WheelDragModeMask.DraggingHue Or _
        WheelDragModeMask.DraggingSaturation

    ' Are we dragging a box around, or just updating the image?
    Private m_DraggingSliderBox As Boolean = False
    ''' <summary>
    ''' Tells UpdateColorFromSelector whether the wheel or the slider is driving the change.
    ''' </summary>
    Private m_DraggingWheelBox As Boolean = False

    ' Flag to keep track of when updates should and should not occur
    Private m_SuspendEvents As Boolean = False

#End Region

#Region "Public Interfaces"

    ' Returns the number of colors
    Public ReadOnly Property NumberOfColors() As Integer
        Get
            Return m_NumberOfColors
        End Get
    End Property

    ' Returns the array of colors (note that the array is NOT copied)
    Public ReadOnly Property Colors() As Color()
        Get
            Return m_Colors
        End Get
    End Property

#End Region

#Region "Private: Initialization"

    ' Initialize form controls
    Private Sub InitializeControls()

        ' Scale NumericUpDownEx controls
        Me.numRed.Minimum = MinRGB
        Me.numRed.Maximum = MaxRGB
        Me.numGreen.Minimum = MinRGB
        Me.numGreen.Maximum = MaxRGB
        Me.numBlue.Minimum = MinRGB
        Me.numBlue.Maximum = MaxRGB
        ' The hue field allows one step past each end (-1 and 360). Stepping past an end raises
        ' ValueChanged, and WrapHue turns the value into 359 or 0, so the spinner wraps around the
        ' circle.
        Me.numHue.Minimum = MinHue - 1
        Me.numHue.Maximum = MaxHue + 1
        Me.numSaturation.Minimum = MinSaturation
        Me.numSaturation.Maximum = MaxSaturation
        Me.numLightness.Minimum = MinLightness
        Me.numLightness.Maximum = MaxLightness

        ' Set height of drop-down lists
        Me.cboColors.ItemHeight = cboColors.Font.Height + 2
        Me.cboMyColors.ItemHeight = cboMyColors.Font.Height + 2

    End Sub

    ' Initialize the array of selected colors on the form
    Private Sub InitializeSelectedColors()

        ' Show the selected colors array in the group box if there are
        ' multiple colors to be selected
        If m_NumberOfColors = 1 Then

            ' Hide group box and resize form
            Me.gbSelectedColors.Visible = False
            ' The dialog shrinks by the group box height plus the 8-pixel gap below it.
            Me.Size = New System.Drawing.Size( _
                Me.Size.Width, Me.Size.Height - Me.gbSelectedColors.Size.Height - 8)

        Else

            ' Position for first color
            Dim location As Point = New Point(8, SelectedColorSize)

            ' Size of color selector component
            Dim bounds As System.Drawing.Size = New System.Drawing.Size(18, 18)

            ' Create the selector components
            ReDim m_ColorSelectors(m_NumberOfColors - 1)
            Dim index As Integer
            For index = 0 To m_NumberOfColors - 1

                ' Create the color selector and assign events
                m_ColorSelectors(index) = New PictureBox
                With m_ColorSelectors(index)
                    .BackColor = m_Colors(index)
                    .BorderStyle = BorderStyle.FixedSingle
                    .Location = location
                    .Size = bounds
                End With
                AddHandler m_ColorSelectors(index).MouseDown, _
                    AddressOf ColorSelectorMouseDown

                ' Add to controls list
                Me.gbSelectedColors.Controls.Add(m_ColorSelectors(index))

                ' Increment the location for the next color selector
                location.X += SelectedColorSize

            Next

        End If

        ' Synchronize the current color
        m_CurrentColor.Color = m_Colors(0)

    End Sub

#End Region

#Region "Private: Update Selected Colors"

    ' Update the selected colors
    Private Sub UpdateSelectedColors()
        ' With several colours, the result comes only from the selector boxes. Editing the current
        ' colour changes nothing here unless the user Ctrl-clicks a selector to store it.
        If m_NumberOfColors > 1 Then
            Dim index As Integer
            For index = 0 To m_NumberOfColors - 1
                m_Colors(index) = m_ColorSelectors(index).BackColor
            Next

        Else
            m_Colors(0) = m_CurrentColor.Color
        End If
    End Sub

#End Region

#Region "Private: Draw Wheel and Slider Images"

    ' Draw light/saturation wheel for given color
    Private Sub DrawWheel()

        ' Initialize wheel image
        Static WheelValid As Boolean = False
        ' A Static local in an instance method lives once per dialog instance. Geometry and lookup
        ' tables are therefore computed once, from the picture box size at first draw.
        If Not WheelValid Then
            m_WheelSize.X = Me.picWheel.Size.Width
            m_WheelSize.Y = Me.picWheel.Size.Height
            ' The radius comes from the smaller side, minus 12 pixels of padding on each side for
            ' the hue labels. Example: a 416x312 image gives radius (312-24)\2 = 144 and centre
            ' (208, 156).
            If m_WheelSize.X < m_WheelSize.Y Then
                ' wheel size is limited by width
                m_WheelRadius = (m_WheelSize.X - WheelPadding) \ 2
            Else
                ' wheel size is limited by height
                m_WheelRadius = (m_WheelSize.Y - WheelPadding) \ 2
            End If
            m_WheelCenter.X = m_WheelSize.X \ 2
            m_WheelCenter.Y = m_WheelSize.Y \ 2
            m_WheelBoxPosition.X = m_WheelCenter.X + m_WheelRadius
            m_WheelBoxPosition.Y = m_WheelCenter.Y
            ' -1 lies outside the lightness range [0, 1], so the first pass always builds the
            ' image.
            m_CurrentLightness = -1.0F

            ' Initialize wheel image
            ReDim m_WheelImage(m_WheelSize.Y - 1, m_WheelSize.X - 1)

            ' Initialize reference data for calculating image
            ReDim m_WheelAngles(m_WheelSize.Y - 1, m_WheelSize.X - 1)
            ReDim m_WheelDistances(m_WheelSize.Y - 1, m_WheelSize.X - 1)

            ' Compute reference data for calculating image
            Dim row As Integer
            Dim column As Integer
            Dim dx As Integer
            Dim dy As Integer
            For row = 0 To m_WheelSize.Y - 1
                For column = 0 To m_WheelSize.X - 1
                    dx = column - m_WheelCenter.X
                    dy = row - m_WheelCenter.Y
                    ' Distance is divided by the radius and used directly as saturation. Values of
                    ' 1 or more fall outside the wheel.
                    m_WheelDistances(row, column) = Math.Sqrt(dx * dx + dy * dy) / m_WheelRadius
                    ' Screen Y points down, so hue increases clockwise on screen. NormalizedAngle
                    ' keeps the result in [0, 360).
                    m_WheelAngles(row, column) = 360 * NormalizedAngle(dx, dy)
                Next
            Next

            ' Remember that image has been initialized
            WheelValid = True
        End If

        ' Re-compute image if lightness has changed
        If Math.Abs(m_CurrentLightness - m_CurrentColor.Lightness) > 0.005 Then

            ' Compute new image
            m_CurrentLightness = m_CurrentColor.Lightness
            Dim row As Integer
            Dim column As Integer
            Dim saturation As Single
            For row = 0 To m_WheelSize.Y - 1
                For column = 0 To m_WheelSize.X - 1
                    saturation = m_WheelDistances(row, column)
                    If saturation < 1.0F Then
                        m_WheelImage(row, column).ColorHSL = _
                            ColorHSL.FromHSL(m_WheelAngles(row, column), saturation, m_CurrentLightness)
                    Else
                        ' Outside the circle the pixels take the form's background colour, so the
                        ' wheel appears round.
                        m_WheelImage(row, column).Color = m_TransparencyColor
                    End If
                Next
            Next
            Dim oldWheelImage As Image = picWheel.Image
            picWheel.Image = ImageRGB.CreateBitmap(m_WheelImage, False)
            If Not oldWheelImage Is Nothing Then oldWheelImage.Dispose()

        End If
    End Sub
    Private m_CurrentLightness As Single
    Private m_WheelAngles(,) As Single
    Private m_WheelDistances(,) As Single
    Private Shared m_TransparencyColor As Color = _
        Color.FromKnownColor(KnownColor.Control)

    ' Draw hue/lightness slider for given color
    Private Sub DrawSlider()

        ' Initialize slider image
        Static SliderValid As Boolean
        If Not SliderValid Then
            m_SliderSize.X = Me.picSlider.Size.Width
            m_SliderSize.Y = Me.picSlider.Size.Height

            ' Initialize slider image
            ReDim m_SliderImage(m_SliderSize.Y - 1, m_SliderSize.X - 1)

            ' Remember that image has been initialized
            SliderValid = True
            ' -1 lies outside both ranges, which forces the first slider image to be built.
            m_CurrentHue = -1.0F
            m_CurrentSaturation = -1.0F
        End If

        ' Re-compute image if hue or saturation have changed
        If Math.Abs(m_CurrentHue - m_CurrentColor.Hue) > 0.5 Or _
            Math.Abs(m_CurrentSaturation - m_CurrentColor.Saturation) > 0.005 Then

            ' Compute new image
            m_CurrentHue = m_CurrentColor.Hue
            m_CurrentSaturation = m_CurrentColor.Saturation
            Dim row As Integer
            Dim column As Integer
            Dim lightness As Single
            Dim color As ImageRGB
            For row = 0 To m_SliderSize.Y - 1
                ' Row 0 is full lightness and the bottom row is 0. For example, with 296 rows, row
                ' 148 gives 1 - 148/295 ≈ 0.498. The slider must be at least two pixels tall.
                lightness = 1.0F - row / (m_SliderSize.Y - 1)
                color.ColorHSL = ColorHSL.FromHSL(m_CurrentHue, m_CurrentSaturation, lightness)
                For column = 0 To m_SliderSize.X - 1
                    m_SliderImage(row, column) = color
                Next
            Next
            Dim oldSliderImage As Image = picSlider.Image
            picSlider.Image = ImageRGB.CreateBitmap(m_SliderImage, False)
            If Not oldSliderImage Is Nothing Then oldSliderImage.Dispose()

        End If

    End Sub
    Private m_CurrentHue As Single
    Private m_CurrentSaturation As Single

#End Region

#Region "Private: Update Current Color"

    ' Update color from color wheel
    Private Sub UpdateColorFromSelector()
        ' m_SuspendEvents stops re-entry. FinishUpdate writes the numeric fields and combo boxes,
        ' and each write raises a ValueChanged or SelectedIndexChanged event that would call one
        ' of these Update methods again. Every Update method must set the flag before FinishUpdate
        ' and clear it afterwards.
        If Not m_SuspendEvents Then
            m_SuspendEvents = True

            ' Update current color
            If m_DraggingWheelBox Then

                ' Compute hue and saturation
                Dim dx As Integer = m_WheelBoxPosition.X - m_WheelCenter.X
                Dim dy As Integer = m_WheelBoxPosition.Y - m_WheelCenter.Y
                Dim angle As Double
                angle = NormalizedAngle(dx, dy)

                ' Update color
                If (m_WheelDragModeMask And WheelDragModeMask.DraggingHue) <> 0 Then
                    m_CurrentColor.Hue = 360 * angle
                End If
                If (m_WheelDragModeMask And _
                    WheelDragModeMask.DraggingSaturation) <> 0 Then

                    ' Compute saturation
                    m_CurrentColor.Saturation = Math.Min( _
                        Math.Sqrt(dx * dx + dy * dy) / m_WheelRadius, 1)
                End If

                ' Sync up the RGB value
                m_CurrentColor.SyncRGB()

                ' Update all fields except the slider point
                FinishUpdate(UpdateMask.AllButSliderPoint)

            Else

                ' Fix out-of-bounds values
                If m_SliderBoxPosition < 0 Then
                    m_SliderBoxPosition = 0
                End If
                If m_SliderBoxPosition > m_SliderSize.Y - 1 Then
                    m_SliderBoxPosition = m_SliderSize.Y - 1
                End If

                ' Compute lightness
                m_CurrentColor.Lightness = 1 - m_SliderBoxPosition / (m_SliderSize.Y - 1)

                ' Sync up the RGB value
                m_CurrentColor.SyncRGB()

                ' Update all fields except the wheel point
                FinishUpdate(UpdateMask.AllButWheelPoint)

            End If

            ' Done updating
            m_SuspendEvents = False

        End If
    End Sub

    ' Update color from HSL text fields
    Private Sub UpdateColorFromHSL()
        If Not m_SuspendEvents Then
            m_SuspendEvents = True

            ' Update HSL values from text fields and sync the RGB value
            m_CurrentColor.ResetHSL( _
                Me.numHue.Value, _
                Me.numSaturation.Value / 100, _
                Me.numLightness.Value / 100)

            ' Update all fields except HSL
            FinishUpdate(UpdateMask.AllButHSL)

            ' Done updating
            m_SuspendEvents = False

        End If
    End Sub

    ' Update color from RGB text fields
    Private Sub UpdateColorFromRGB()
        If Not m_SuspendEvents Then
            m_SuspendEvents = True

            ' Update RGB values from text fields and sync the HSL value
            m_CurrentColor.ResetRGB( _
                Me.numRed.Value / MaxRGB, _
                Me.numGreen.Value / MaxRGB, _
                Me.numBlue.Value / MaxRGB)

            ' Update all fields except RGB
            FinishUpdate(UpdateMask.AllButRGB)

            ' Done updating
            m_SuspendEvents = False

        End If
    End Sub

    ' Set the color
    Private Sub UpdateColorFromValue(ByVal color As Color)
        If Not m_SuspendEvents Then
            m_SuspendEvents = True

            ' Update RGB values from text fields and sync the HSL value
            m_CurrentColor.Color = color

            ' Update all fields
            FinishUpdate(UpdateMask.All)

            ' Done updating
            m_SuspendEvents = False
        End If
    End Sub

    ' Perform final updates when the color had been changed, as specified
    ' by the UpdateMask value
    Private Sub FinishUpdate(ByVal mask As UpdateMask)

        ' Update RGB?
        If (mask And UpdateMask.RGB) <> 0 Then
            Me.numRed.Value = CInt(m_CurrentColor.Red * MaxRGB)
            Me.numGreen.Value = CInt(m_CurrentColor.Green * MaxRGB)
            Me.numBlue.Value = CInt(m_CurrentColor.Blue * MaxRGB)
        End If

        ' Update HSL?
        If (mask And UpdateMask.HSL) <> 0 Then
            ' A hue such as 359.6 rounds to 360. The field's maximum allows that value, and
            ' WrapHue then shows it as 0. WrapHue runs even while events are suspended, because it
            ' does not check m_SuspendEvents.
            Me.numHue.Value = CInt(m_CurrentColor.Hue)
            Me.numSaturation.Value = CInt(m_CurrentColor.Saturation * 100)
            Me.numLightness.Value = CInt(m_CurrentColor.Lightness * 100)
        End If

        ' Update color wheel box position?
        If (mask And UpdateMask.WheelPoint) <> 0 Then
            ' Inverse of the wheel image mapping. Example: hue 90, saturation 0.5, radius 144
            ' gives dx 0, dy 72, a point straight below the centre, because screen Y grows
            ' downward.
            Dim angle As Double = TwoPi * m_CurrentColor.Hue / 360
            Dim dx As Integer = CInt(Math.Cos(angle) * m_WheelRadius * m_CurrentColor.Saturation)
            Dim dy As Integer = CInt(Math.Sin(angle) * m_WheelRadius * m_CurrentColor.Saturation)
            m_WheelBoxPosition.X = dx + m_WheelCenter.X
            m_WheelBoxPosition.Y = dy + m_WheelCenter.Y
            ' A new wheel point means hue or saturation changed, and the slider image depends on
            ' those. A new slider point means lightness changed, which the wheel image depends on.
            DrawSlider()
        End If

        ' Update color slider box position?
        If (mask And UpdateMask.SliderPoint) <> 0 Then
            ' Inverse of the row-to-lightness mapping used for the slider image.
            m_SliderBoxPosition = CInt((m_SliderSize.Y - 1) * (1 - m_CurrentColor.Lightness))
            DrawWheel()
        End If

        ' Update color label
        Me.gbColor.Text = "Color - " & m_CurrentColor.ToHexString()
        Me.picPreview.BackColor = m_CurrentColor.Color
        Me.picPreview.Refresh()
        Me.picWheel.Refresh()
        Me.picSlider.Refresh()

        ' Initialize built-in and my color combo boxes
        ResetStandardColorsCB()
        ResetMyColorsCB()

    End Sub

#End Region

    ' Convert a color coordinate from cartesian to a normalized angle,
    ' a value from [0, 1)
    Private Function NormalizedAngle( _
            ByVal x As Double, ByVal y As Double) As Double

        ' Compute angle
        Dim angle As Double = Math.Atan2(y, x) / TwoPi
        ' Atan2 returns (-pi, pi], so the quotient lies in (-0.5, 0.5]. Adding 1 to negative
        ' values maps it into [0, 1). Example: (0, -1) gives -0.25, then 0.75, which is 270
        ' degrees.
        If angle < 0 Then
            angle += 1
        End If

        ' Done
        Return angle

    End Function

    ' Update title string
    Private Sub UpdateTitle()
        If m_NumberOfColors = 1 Then
            Me.Text = "Choose Color"
        Else
            Me.Text = String.Format("Choose {0} Colors", m_NumberOfColors.ToString())
        End If
    End Sub

#Region "Private: Control Event Handlers"

    ' Initialize form data when loaded
    Private Sub ColorBrowser_Load(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.Load

        ' Suspend updates while initializing
        m_SuspendEvents = True

        ' Initialize built-in and my color combo boxes
        InitializeStandardColorsCB()
        InitializeMyColorsCB()

        ' Initialize selected colors control
        InitializeSelectedColors()

        ' Update title
        UpdateTitle()

        ' Initialize wheel and slider images
        DrawWheel()
        DrawSlider()

        ' Update fields
        FinishUpdate(UpdateMask.All)

        ' Done updating
        m_SuspendEvents = False

    End Sub

    ' Draw form information
    Private Sub ColorBrowser_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) _
        Handles MyBase.Paint

        ' Get graphics display context
        Dim g As Graphics = e.Graphics

        ' Initialize text font and color
        Dim textFont As Font = Me.Font
        Dim textBrush As Brush = SystemBrushes.ControlText

        ' Initialize string format
        Dim stringFormat As StringFormat = New StringFormat

        ' Draw light/hue slider label on side of slider bar
        stringFormat.FormatFlags = StringFormatFlags.DirectionVertical
        stringFormat.Alignment = StringAlignment.Center
        stringFormat.LineAlignment = StringAlignment.Near
        Dim sliderX As Integer = Me.picSlider.Location.X
        Dim sliderY As Integer = Me.picSlider.Location.Y + (Me.picSlider.Size.Height \ 2)
        ' Rotates the vertical "Lightness" label 180 degrees about the slider's left-middle point,
        ' so it reads bottom to top beside the slider.
        g.ResetTransform()
        g.TranslateTransform(-sliderX, -sliderY)
        g.RotateTransform(180, Drawing.Drawing2D.MatrixOrder.Append)
        g.TranslateTransform(sliderX, sliderY, Drawing.Drawing2D.MatrixOrder.Append)
        g.DrawString("Lightness", textFont, textBrush, sliderX, sliderY, stringFormat)
        g.ResetTransform()

        ' Draw saturation label on top of slider bar
        stringFormat.FormatFlags = 0
        sliderX = Me.picSlider.Location.X
        sliderY = Me.picSlider.Location.Y
        ' Far alignment puts the end labels to the left of the slider: 100 at the top and 0 at the
        ' bottom, matching the row-to-lightness mapping.
        stringFormat.Alignment = StringAlignment.Far
        stringFormat.LineAlignment = StringAlignment.Near
        g.DrawString("100", textFont, textBrush, sliderX, sliderY, stringFormat)

        ' Draw saturation label on bottom of slider bar
        sliderX = Me.picSlider.Location.X
        sliderY = Me.picSlider.Location.Y + Me.picSlider.Size.Height
        stringFormat.Alignment = StringAlignment.Far
        stringFormat.LineAlignment = StringAlignment.Far
        g.DrawString("0", textFont, textBrush, sliderX, sliderY, stringFormat)

        ' Draw hue/saturation wheel label on top of wheel
        Dim wheelX As Integer = Me.picWheel.Location.X + (Me.picWheel.Size.Width \ 2)
        Dim wheelY As Integer = Me.picWheel.Location.Y
        stringFormat.Alignment = StringAlignment.Center
        stringFormat.LineAlignment = StringAlignment.Far
        g.DrawString("Hue (angle) / Saturation (distance from center)", textFont, _
            textBrush, wheelX, wheelY, stringFormat)
        stringFormat.Dispose()

    End Sub

    ' Possibly handle an eyedropper click
    Private Sub ColorBrowser_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles MyBase.MouseDown
        If ColorSampler.Active() Then
            ' A click samples the screen only while the eyedropper is active. Any other button
            ' cancels it.
            If e.Button = MouseButtons.Left Then

                ' Get color from screen under mouse
                UpdateColorFromValue(ColorSampler.GetSampleColor(e.X, e.Y))

            Else

                ' Restore cursor to default mode
                ColorSampler.RestoreDefaultCursor()

            End If
        End If
    End Sub

    ' Show the eyedropper cursor for this form
    Private Sub cmdEyedropper_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEyedropper.Click
        ColorSampler.ShowEyedropperCursor(Me)
    End Sub

    ' Handle "Add Color to My Colors" from the Add button
    Private Sub cmdAddToMyColors_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdAddToMyColors.Click
        AddToMyColors()
    End Sub

    ' Handle an "OK" button press
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click

        ' Save color values and return OK to calling form
        UpdateSelectedColors()
        ' Only UpdateSelectedColors writes into the caller's array, so Cancel leaves the caller's
        ' colours as they were.
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    ' Handle a "Cancel" button press
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click

        ' Cancel the dialog
        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

    ' Start dragging for color wheel control
    Private Sub picWheel_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then

            ' Initialize drag
            m_DraggingWheelBox = True
            m_WheelBoxPosition = New PointI(e.X, e.Y)

            ' Update position (and the current color)
            UpdateColorFromSelector()

        End If
    End Sub

    ' Possibly update color wheel control
    Private Sub picWheel_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If m_DraggingWheelBox AndAlso Not m_WheelBoxPosition.Equals(New PointI(e.X, e.Y)) Then

            ' Update position (and the current color)
            m_WheelBoxPosition = New PointI(e.X, e.Y)
            UpdateColorFromSelector()

        End If
    End Sub

    ' Handle mouse-up events in the wheel control
    Private Sub picWheel_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picWheel.MouseUp
        If m_DraggingWheelBox Then

            ' Done with drag operation
            m_DraggingWheelBox = False

        End If
    End Sub

    ' Draw wheel selector components
    Private Sub picWheel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) _
        Handles picWheel.Paint

        ' Get graphics display context
        Dim g As Graphics = e.Graphics

        ' Initialize text font and color
        Dim textFont As Font = Me.Font
        Dim textBrush As Brush = SystemBrushes.ControlText

        ' Initialize string format
        Dim stringFormat As StringFormat = New StringFormat

        ' Set smoothing mode for drawing to picWheel
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' Draw the hue angles around the wheel
        Dim angle As Double
        Dim wheelX As Integer
        Dim wheelY As Integer
        Dim hueMarkup As Integer = 0
        Do
            angle = TwoPi * hueMarkup / 360
            ' Hue labels are placed every 60 degrees on the rim. Each alignment pushes its text
            ' away from the circle. At 60 degrees the point is below and to the right, so the text
            ' goes right and down.
            wheelX = Me.m_WheelCenter.X + CInt(Math.Cos(angle) * m_WheelRadius)
            wheelY = Me.m_WheelCenter.Y + CInt(Math.Sin(angle) * m_WheelRadius)
            Select Case hueMarkup
                Case 0
                    stringFormat.Alignment = StringAlignment.Near
                    stringFormat.LineAlignment = StringAlignment.Center
                Case 60
                    stringFormat.Alignment = StringAlignment.Near
                    stringFormat.LineAlignment = StringAlignment.Near
                Case 120
                    stringFormat.Alignment = StringAlignment.Far
                    stringFormat.LineAlignment = StringAlignment.Near
                Case 180
                    stringFormat.Alignment = StringAlignment.Far
                    stringFormat.LineAlignment = StringAlignment.Center
                Case 240
                    stringFormat.Alignment = StringAlignment.Far
                    stringFormat.LineAlignment = StringAlignment.Far
                Case 300
                    stringFormat.Alignment = StringAlignment.Near
                    stringFormat.LineAlignment = StringAlignment.Far
            End Select
            g.DrawString(hueMarkup.ToString(), textFont, textBrush, wheelX, wheelY, stringFormat)
            hueMarkup += 60
        Loop While hueMarkup <= 300

        ' Draw wheel border
        g.DrawEllipse( _
            SystemPens.ControlDark, _
            New Rectangle(m_WheelCenter.X - m_WheelRadius, _
            m_WheelCenter.Y - m_WheelRadius, _
            m_WheelRadius * 2, m_WheelRadius * 2))

        ' Draw a box at the point in the wheel that corresponds to the current color
        DrawBox(e.Graphics, m_WheelBoxPosition.X, m_WheelBoxPosition.Y)
        stringFormat.Dispose()
    End Sub

    ' Start dragging for color slider control
    Private Sub picSlider_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles picSlider.MouseDown
        If e.Button = MouseButtons.Left Then

            ' Initialize drag
            m_DraggingSliderBox = True
            m_SliderBoxPosition = e.Y

            ' Update position (and the current color)
            UpdateColorFromSelector()

        End If
    End Sub

    ' Possibly update color slider control
    Private Sub picSlider_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles picSlider.MouseMove
        ' Repeated positions are skipped so the images are not refreshed for nothing.
        If m_DraggingSliderBox AndAlso (m_SliderBoxPosition <> e.Y) Then

            ' Update position (and the current color)
            m_SliderBoxPosition = e.Y
            UpdateColorFromSelector()

        End If
    End Sub

    ' End dragging for color slider control
    Private Sub picSlider_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles picSlider.MouseUp
        If m_DraggingSliderBox Then

            ' Done with drag operation
            m_DraggingSliderBox = False

        End If
    End Sub

    ' Draw slider selector components
    Private Sub picSlider_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) _
        Handles picSlider.Paint
        ' x = 7 centres the 14-pixel box in the 16-pixel-wide slider.
        DrawBox(e.Graphics, 7, Me.m_SliderBoxPosition)
    End Sub

    ' Draw a box around a pixel image
    Private Sub DrawBox(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer)
        Dim color As Color
        ' The box is white on dark colours and black on light ones, so it stays visible.
        If m_CurrentColor.Lightness < 0.5 Then
            color = Color.White
        Else
            color = Color.Black
        End If
        Dim pen As Pen = New Pen(color, BoxLineWidth)
        ' Inset alignment keeps the 2-pixel line inside the 14-pixel square.
        pen.Alignment = Drawing2D.PenAlignment.Inset
        g.DrawRectangle( _
            pen, _
            New Rectangle(x - (BoxSize \ 2), y - (BoxSize \ 2), BoxSize, BoxSize))
        pen.Dispose()
    End Sub

    ' Handle when user clicks on a color selector
    Private Sub ColorSelectorMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim selector As PictureBox = DirectCast(sender, PictureBox)
        If e.Button = MouseButtons.Left Then
            ' Only Ctrl alone counts; Ctrl+Shift falls through to a plain click. Ctrl-click stores
            ' the current colour into the selector, and a plain click loads the selector into the
            ' editor.
            If Control.ModifierKeys = Keys.Control Then
                selector.BackColor = m_CurrentColor.Color
            Else
                UpdateColorFromValue(selector.BackColor)
            End If
        End If
    End Sub

    ' Wrap the hue value if it goes beyond the [0, 359] range
    Private Sub WrapHue(ByVal sender As Object, ByVal e As EventArgs) Handles numHue.ValueChanged
        ' Setting numHue.Value inside this handler raises ValueChanged again. The second call sees
        ' an in-range hue and reaches UpdateColorFromHSL, so the out-of-range branches must not
        ' call it themselves.
        Dim Hue As Integer = CInt(numHue.Value)
        If Hue > MaxHue Then
            numHue.Value = 0
        ElseIf Hue < MinHue Then
            numHue.Value = MaxHue
        Else
            UpdateColorFromHSL()
        End If
    End Sub

    ' Update color when HSL value is changed
    Private Sub HSLValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles numSaturation.ValueChanged, numLightness.ValueChanged
        UpdateColorFromHSL()
    End Sub

    ' Update color when RGB value is changed
    Private Sub RGBValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles numRed.ValueChanged, numGreen.ValueChanged, numBlue.ValueChanged
        UpdateColorFromRGB()
    End Sub

    ' Update wheel lock
    Private Sub menuWheelLockSaturation_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuWheelLockSaturation.Click
        ' The two locks are mutually exclusive. Locking one releases the other, and the mask never
        ' becomes empty, so at least one of hue or saturation always follows the drag.
        Select Case m_WheelDragModeMask
            Case WheelDragModeMask.DraggingHue Or WheelDragModeMask.DraggingSaturation
                m_WheelDragModeMask = WheelDragModeMask.DraggingHue
                menuWheelLockSaturation.Checked = True
            Case WheelDragModeMask.DraggingSaturation
                m_WheelDragModeMask = WheelDragModeMask.DraggingHue
                menuWheelLockSaturation.Checked = True
                menuWheelLockHue.Checked = False
            Case WheelDragModeMask.DraggingHue
                m_WheelDragModeMask = WheelDragModeMask.DraggingHue Or WheelDragModeMask.DraggingSaturation
                menuWheelLockSaturation.Checked = False
        End Select
    End Sub
    Private Sub menuWheelLockHue_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuWheelLockHue.Click
        Select Case m_WheelDragModeMask
            Case WheelDragModeMask.DraggingHue Or WheelDragModeMask.DraggingSaturation
                m_WheelDragModeMask = WheelDragModeMask.DraggingSaturation
                menuWheelLockHue.Checked = True
            Case WheelDragModeMask.DraggingHue
                m_WheelDragModeMask = WheelDragModeMask.DraggingSaturation
                menuWheelLockHue.Checked = True
                menuWheelLockSaturation.Checked = False
            Case WheelDragModeMask.DraggingSaturation
                m_WheelDragModeMask = WheelDragModeMask.DraggingHue Or WheelDragModeMask.DraggingSaturation
                menuWheelLockHue.Checked = False
        End Select
    End Sub

    ' Auto-fill arrays
    Private Sub AutoFill(ByVal clockwise As Boolean)
        ' Auto-fill uses the first and last selectors as endpoints. A black, white or grey
        ' endpoint has no meaningful hue, so it borrows the hue of the other end.
        Dim hslColor As ColorHSL = Nothing
        Dim firstColor As ColorHSL = ColorHSL.FromColor( _
            m_ColorSelectors(0).BackColor)
        Dim lastColor As ColorHSL = ColorHSL.FromColor( _
            m_ColorSelectors(m_NumberOfColors - 1).BackColor)

        ' Compute spacing of colors in especially tricky cases
        Dim spacing As Single
        Dim index As Integer
        Dim firstHue As Single = firstColor.Hue
        Dim lastHue As Single = lastColor.Hue
        If (firstColor.Lightness = 0) OrElse _
            (firstColor.Lightness = 1) OrElse _
            (firstColor.Saturation = 0) Then
            firstHue = lastHue
        End If
        If (lastColor.Lightness = 0) OrElse _
            (lastColor.Lightness = 1) OrElse _
            (lastColor.Saturation = 0) Then
            lastHue = firstHue
        End If
        ' Endpoint hues within 5 degrees of each other (or of a full turn) would give almost no
        ' hue change, so the colours are spread over a full circle instead. Example: 6 colours
        ' starting at hue 30 clockwise give 30, 90, ..., 330.
        spacing = Math.Abs(lastHue - firstHue) Mod 360
        If (spacing < 5) OrElse (spacing > 355) Then

            ' Compute a spacing that will make a full circle of colors
            spacing = 360.0F / _
                CSng(m_NumberOfColors)
            If (clockwise) Then
                lastHue = firstHue - spacing
            Else
                lastHue = firstHue + spacing
            End If

        End If

        ' Adjust hues to make sure they progress clockwise or counter-clockwise
        ' as required
        If clockwise Then
            If firstHue > lastHue Then
                lastHue += 360
            End If
        Else
            If firstHue < lastHue Then
                firstHue += 360
            End If
        End If

        ' Fill colors
        For index = 0 To m_NumberOfColors - 1
            ' This menu lives on the selected-colours group box, which is hidden when there is one
            ' colour, so the divisor is at least 1.
            Dim t As Single = CSng(index) / CSng(m_NumberOfColors - 1)
            hslColor.Hue = firstHue + t * (lastHue - firstHue)
            ' Hues never reach 720, so one subtraction is enough.
            If hslColor.Hue >= 360 Then
                hslColor.Hue = hslColor.Hue - 360
            End If
            hslColor.Saturation = firstColor.Saturation + t * _
                (lastColor.Saturation - firstColor.Saturation)
            hslColor.Lightness = firstColor.Lightness + t * _
                (lastColor.Lightness - firstColor.Lightness)
            hslColor.SyncRGB()
            Me.m_ColorSelectors(index).BackColor = hslColor.Color
        Next
    End Sub

    ' Handle "Auto Fill Clockwise" menu item
    Private Sub menuAutoFillClockwise_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuAutoFillClockwise.Click
        AutoFill(True)
    End Sub

    ' Handle "Auto Fill Counterclockwise" menu item
    Private Sub menuAutoFillCounterclockwise_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuAutoFillCounterclockwise.Click
        AutoFill(False)
    End Sub

    ' Interpolate colors
    Private Sub Interpolate()
        ' This blends linearly in RGB space, unlike AutoFill, which blends hue, saturation and
        ' lightness.
        Dim rgbColor As ColorHSL = Nothing
        Dim firstColor As ColorHSL = ColorHSL.FromColor( _
            m_ColorSelectors(0).BackColor)
        Dim lastColor As ColorHSL = ColorHSL.FromColor( _
            m_ColorSelectors(m_NumberOfColors - 1).BackColor)
        Dim index As Integer
        For index = 0 To m_NumberOfColors - 1
            Dim t As Single = CSng(index) / CSng(m_NumberOfColors - 1)
            rgbColor.Red = firstColor.Red + t * (lastColor.Red - firstColor.Red)
            rgbColor.Green = firstColor.Green + t * (lastColor.Green - firstColor.Green)
            rgbColor.Blue = firstColor.Blue + t * (lastColor.Blue - firstColor.Blue)
            Me.m_ColorSelectors(index).BackColor = rgbColor.Color
        Next
    End Sub

    ' Handle "Auto Fill Interpolate" menu item
    Private Sub menuAutoFillInterpolate_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuAutoFillInterpolate.Click
        Interpolate()
    End Sub

    ' Rotate colors
    Private Sub RotateColors(ByVal rotateLeft As Boolean)
        Dim index As Integer
        If rotateLeft Then
            ' The first colour is saved before the shift overwrites it, then moved to the end. The
            ' right rotation mirrors this with the last colour.
            Dim firstColor As ColorHSL = ColorHSL.FromColor( _
                m_ColorSelectors(0).BackColor)
            For index = 1 To m_NumberOfColors - 1
                Me.m_ColorSelectors(index - 1).BackColor = _
                    Me.m_ColorSelectors(index).BackColor
            Next
            Me.m_ColorSelectors(m_NumberOfColors - 1).BackColor = firstColor.Color
        Else
            Dim lastColor As ColorHSL = ColorHSL.FromColor( _
                m_ColorSelectors(m_NumberOfColors - 1).BackColor)
            For index = m_NumberOfColors - 2 To 0 Step -1
                Me.m_ColorSelectors(index + 1).BackColor = _
                    Me.m_ColorSelectors(index).BackColor
            Next
            Me.m_ColorSelectors(0).BackColor = lastColor.Color
        End If
    End Sub

    ' Handle "Rotate Colors Left" menu item
    Private Sub menuAutoFillRotateColorsLeft_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuAutoFillRotateColorsLeft.Click
        RotateColors(True)
    End Sub

    ' Handle "Rotate Colors Right" menu item
    Private Sub menuAutoFillRotateColorsRight_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuAutoFillRotateColorsRight.Click
        RotateColors(False)
    End Sub

    ' Reverse colors
    Private Sub ReverseColors()
        Dim index As Integer
        ' Swaps pairs from both ends. With an odd count the middle colour stays; for 5 colours the
        ' swaps are (0,4) and (1,3).
        For index = 0 To (m_NumberOfColors \ 2) - 1
            Dim index2 As Integer = m_NumberOfColors - 1 - index
            Dim color1 As ColorHSL = ColorHSL.FromColor( _
                m_ColorSelectors(index).BackColor)
            Dim color2 As ColorHSL = ColorHSL.FromColor( _
                m_ColorSelectors(index2).BackColor)
            Me.m_ColorSelectors(index).BackColor = color2.Color
            Me.m_ColorSelectors(index2).BackColor = color1.Color
        Next
    End Sub

    ' Handle "Reverse Colors" menu item
    Private Sub menuAutoFillReverseColors_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuAutoFillReverseColors.Click
        ReverseColors()
    End Sub

    ' Draw the built-in colors
    Private Sub cboColors_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) _
        Handles cboColors.DrawItem
        ' A negative index is the closed box with no entry selected. It shows the current colour
        ' as <Custom>.
        If e.Index < 0 Then

            ' <Custom> color
            DrawColorItem( _
                CustomColorLabel, m_CurrentColor.Color, e)

        Else

            ' Built-in color
            DrawColorItem( _
                CStr(cboColors.Items(e.Index)), _
                DirectCast(m_BuiltInColors.GetByIndex(e.Index), ColorHSL).Color, e)

        End If
    End Sub

    ' Set the current color from the selected color in the drop down list
    Private Sub cboColors_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cboColors.SelectedIndexChanged
        Dim index As Integer = cboColors.SelectedIndex
        If index >= 0 Then
            Dim color As Color = DirectCast(m_BuiltInColors.GetByIndex(index), ColorHSL).Color
            UpdateColorFromValue(color)
        End If
    End Sub

    ' Draw my colors
    Private Sub cboMyColors_DrawItem(ByVal sender As Object, ByVal e As DrawItemEventArgs) _
        Handles cboMyColors.DrawItem
        If e.Index < 0 Then

            ' <Custom> color
            DrawColorItem( _
                CustomColorLabel, m_CurrentColor.Color, e)

        Else

            ' My color
            DrawColorItem( _
                CStr(cboMyColors.Items(e.Index)), _
                DirectCast(m_MyColors.GetByIndex(e.Index), ColorHSL).Color, e)

        End If
    End Sub

    ' Set the current color from the selected color in the drop down list
    Private Sub cboMyColors_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cboMyColors.SelectedIndexChanged
        Dim index As Integer = cboMyColors.SelectedIndex
        If index >= 0 Then
            Dim color As Color = DirectCast(m_MyColors.GetByIndex(index), ColorHSL).Color
            UpdateColorFromValue(color)
        End If
    End Sub

    ' Handle popup of my colors context menu
    Private Sub menuMyColors_Popup(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuMyColors.Popup
        ' Adding is allowed only while no My Colors entry is selected. The same rule is applied in
        ' AddToMyColors.
        Me.menuAddToMyColors.Enabled = cboMyColors.SelectedIndex < 0
    End Sub

    ' Handle "Add Color to My Colors" item in the popup menu of the picture box
    Private Sub menuAddToMyColors_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles menuAddToMyColors.Click
        AddToMyColors()
    End Sub

    ' Add the current color to the my colors list
    Private Sub AddToMyColors()
        If cboMyColors.SelectedIndex < 0 Then

            ' Get name of the color
            Dim nameSelector As NameSelector = New NameSelector("Enter Color Name", "Color Name")
            If nameSelector.ShowDialog(Me) = DialogResult.OK Then

                ' Check name against array
                Dim Name As String = nameSelector.Value
                ' A duplicate name replaces the old entry only after confirmation, and the default
                ' button is Cancel.
                If m_MyColors.ContainsKey(Name) Then

                    ' Replace existing color?
                    Dim result As DialogResult = MessageBox.Show( _
                        String.Format("A color with the name '{0}' already exists in your list of colors.  Do you want to replace the existing color with this one?", Name), _
                        "Add Color", _
                        MessageBoxButtons.OKCancel, _
                        MessageBoxIcon.Exclamation, _
                        MessageBoxDefaultButton.Button2)
                    If result = DialogResult.Cancel Then
                        nameSelector.Dispose()
                        Return
                    End If
                    m_MyColors.Remove(Name)

                End If

                ' Add new color
                m_MyColors.Add(Name, m_CurrentColor)

                ' Re-save my colors list
                m_MyColors.Save()

                ' Re-initialize my colors combo box to the same color
                m_SuspendEvents = True
                InitializeMyColorsCB()
                cboMyColors.SelectedIndex = m_MyColors.IndexOfKey(Name)
                m_SuspendEvents = False

            End If

            ' Done with name selector
            nameSelector.Dispose()

        End If
    End Sub

    ' Handle keydown events in the colors combo box (deletes a color if possible)
    Private Sub cboMyColors_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles cboMyColors.KeyDown
        Dim index As Integer = cboMyColors.SelectedIndex
        ' True only for the Delete key while an entry is selected.
        If Not (e.KeyCode <> Keys.Delete OrElse index < 0) Then
            Dim result As DialogResult = MessageBox.Show( _
                "Delete this color from your list of colors?", "Delete Color", _
                MessageBoxButtons.OKCancel, _
                MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button1)
            If result = DialogResult.OK Then

                ' Remove the color
                m_MyColors.RemoveAt(index)
                m_MyColors.Save()

                ' Re-initialize my color combo box
                InitializeMyColorsCB()

            End If
        End If
    End Sub

    ' Initialize built-in color combo box
    Private Sub InitializeStandardColorsCB()
        cboColors.BeginUpdate()
        cboColors.Items.Clear()
        Dim key As String
        Dim colors As IList = m_BuiltInColors.GetKeyList()
        For Each key In colors
            cboColors.Items.Add(key)
        Next key
        cboColors.EndUpdate()
    End Sub

    ' Initialize my color combo box
    Private Sub InitializeMyColorsCB()
        cboMyColors.BeginUpdate()
        cboMyColors.Items.Clear()
        Dim key As String
        Dim colors As IList = m_MyColors.GetKeyList()
        For Each key In colors
            cboMyColors.Items.Add(key)
        Next key
        cboMyColors.EndUpdate()
    End Sub

    ' Reset built-in color combo box for current color
    Private Sub ResetStandardColorsCB()
        ' A selection that still matches by ARGB value is kept. When several names share one
        ' colour, the user's chosen name is not replaced by the first match.
        Dim selectedIndex As Integer = cboColors.SelectedIndex
        Dim Match As Boolean = False
        If selectedIndex >= 0 Then
            Dim color As ColorHSL = DirectCast( _
                m_BuiltInColors.GetByIndex(selectedIndex), ColorHSL)
            If m_CurrentColor.ToArgb() = color.ToArgb() Then
                Match = True
            End If
        End If
        If Not Match Then
            cboColors.SelectedIndex = m_BuiltInColors.LookupColorIndex( _
                m_CurrentColor)
            cboColors.Invalidate()
        End If
    End Sub

    ' Reset my color combo box for current color
    Private Sub ResetMyColorsCB()
        Dim selectedIndex As Integer = cboMyColors.SelectedIndex
        Dim Match As Boolean = False
        If selectedIndex >= 0 Then
            Dim color As ColorHSL = DirectCast( _
                m_MyColors.GetByIndex(selectedIndex), ColorHSL)
            If m_CurrentColor.ToArgb() = color.ToArgb() Then
                Match = True
            End If
        End If
        If Not Match Then
            cboMyColors.SelectedIndex = m_MyColors.LookupColorIndex( _
                m_CurrentColor)
            cboMyColors.Invalidate()
        End If
    End Sub

    ' Draw a color item in one of the combo boxes
    Private Sub DrawColorItem( _
        ByVal name As String, ByVal color As Color, ByVal e As DrawItemEventArgs)

        ' Get drawing objects
        Dim g As Graphics = e.Graphics
        Dim bounds As Rectangle = e.Bounds
        ' The swatch is inset 1 pixel and is 32 pixels wide. The name starts at 36 pixels, after
        ' the swatch and its padding.
        Dim colorBounds As Rectangle = New Rectangle( _
            bounds.X + 1, _
            bounds.Y + 1, _
            ColorBoxSize, _
            bounds.Height - 2)

        ' Draw the background
        Dim textBrush As Brush
        If ((e.State And DrawItemState.Selected) <> 0) Then
            g.FillRectangle(SystemBrushes.Highlight, bounds)
            textBrush = Brushes.White
        Else
            g.FillRectangle(SystemBrushes.Window, bounds)
            textBrush = Brushes.Black
        End If

        ' Draw the color box
        Dim brush As SolidBrush = New SolidBrush(color)
        g.FillRectangle(brush, colorBounds)
        g.DrawRectangle(Pens.Black, colorBounds)

        ' Draw the color name
        g.DrawString( _
            name, _
            e.Font, _
            textBrush, _
            bounds.X + ColorBoxSize + ColorBoxPadding, _
            bounds.Y)
        brush.Dispose()

    End Sub

#End Region

    ' Open the documentation
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cmdHelp.Click
        CommonTools.OpenDocumentation("appwin\color.htm")
    End Sub

End Class
