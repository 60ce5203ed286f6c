' Runs a modal dialog that edits a clone of a gradient while keeping the caller's gradient as the
' reference for change detection and reload. The outcome is reported through DialogResult, SaveAs
' and WorkingGradient. The red, green and blue boxes share one controller and the optional opacity
' box has its own; m_Controller points at the focused one and is swapped by
' UpdateGradientController. Toolbar buttons and menu items lead into shared HandleCommand_ and
' Update methods, which change the controller and then call UpdateGradient to mark the change and
' redraw. Numeric boxes, the slider and the points update each other through ValueChanged events,
' so m_SuspendEvents guards every programmatic write. The constructor only clones the gradient and
' sets ranges; the boxes and controller are wired in Initialize, which runs on Load.
Imports MiveNex.Utilities

''' <summary>
''' With LinkDemand, the runtime checks at link time that the immediate caller is signed with the
''' given strong-name public key, and rejects callers that are not before any member runs.
''' </summary>
<System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.LinkDemand, PublicKey:="002400000480000094000000060200000024000052534131000400000100010055CAFD11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")> _
Public Class GradientEditor
    '
#Region " Constants "
    ' Constants - GradientEditor
    Private Const GradientEditorTitle As String = "Gradient Editor"
    ' Constants - Layout
    Private Const PaddingSize As Integer = 8
    ''' <summary>
    ''' Initialize forces this height onto the rotation slider, and HandleResize uses it in its
    ''' layout arithmetic.
    ''' </summary>
    Private Const RotationSliderHeight As Integer = 20
    Private Const ToolBarHeight As Integer = 25
    ''' <summary>
    ''' This is the pen width of the focus frame drawn in Paint, and the frame is also inflated by
    ''' this much around the focused box.
    ''' </summary>
    Private Const FocusBorderWidth As Integer = 4
    ' Constants - Variables
    Private Const MinRotation As Integer = -200
    Private Const MaxRotation As Integer = +200
    Private Const MinPosition As Integer = 0
    ''' <summary>
    ''' Positions 0..399 map to a point X of value / 400, so 200 means X = 0.5.
    ''' </summary>
    Private Const MaxPosition As Integer = 399
    Private Const MinOpacity As Integer = 0
    ''' <summary>
    ''' Opacity box values are divided by 255 to give the point's opacity, so 128 gives about 0.502.
    ''' </summary>
    Private Const MaxOpacity As Integer = 255
    Private Const MinRGB As Integer = 0
    ''' <summary>
    ''' ColorHSL channels are 0..1 and are scaled by 255 for the RGB boxes.
    ''' </summary>
    Private Const MaxRGB As Integer = 255
    Private Const MinHue As Integer = 0
    ''' <summary>
    ''' Hue is in degrees; HValueChanged wraps 360 round to 0 and -1 round to 359.
    ''' </summary>
    Private Const MaxHue As Integer = 359
    Private Const MinSaturation As Integer = 0
    ''' <summary>
    ''' Saturation and lightness appear as percentages of the 0..1 values held by ColorHSL.
    ''' </summary>
    Private Const MaxSaturation As Integer = 100
    Private Const MinLightness As Integer = 0
    Private Const MaxLightness As Integer = 100
#End Region
    '
    ' Local variables
    Private WithEvents m_Controller As GradientController
    ''' <summary>
    ''' Its values fill the property boxes. It is Nothing when the focused controller has no current
    ''' point, and UpdateEnabled then disables those boxes.
    ''' </summary>
    Private m_CurrentPoint As GradientPoint
    ''' <summary>
    ''' m_Original is the caller's gradient and is used for change detection and Reload; m_Gradient
    ''' is the clone that edits go to.
    ''' </summary>
    Private m_Original, m_Gradient As Gradient
    ''' <summary>
    ''' Holds the last integer rotation applied by RotateGradient or read from the controller. It is
    ''' written back into whichever rotation control did not start the change.
    ''' </summary>
    Private m_RotationSliderValue As Integer
    ''' <summary>
    ''' Smoothing level 0..5 as checked in the menu; the controller receives level * 0.1.
    ''' </summary>
    Private m_Smoothing As Integer
    ''' <summary>
    ''' This value is meaningful only while m_PointOnClipboard is True.
    ''' </summary>
    Private m_ClipboardColor As Color
    Private m_PointOnClipboard As Boolean = False
    ''' <summary>
    ''' True while the opacity row is shown. Reset sets it from whether the opacity controller
    ''' already has points.
    ''' </summary>
    Private m_ViewOpacity As Boolean = False
    ''' <summary>
    ''' UpdateChanged sets this once the working gradient no longer equals the original. It drives
    ''' the caption star, Save enabling and the close prompt.
    ''' </summary>
    Private m_Changed As Boolean = False
    ''' <summary>
    ''' Stays False until Initialize is nearly done, so DrawGradient skips image rebuilds during
    ''' early resizes.
    ''' </summary>
    Private m_IsLoaded As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard. Writing a control's Value raises ValueChanged, and while this is True the
    ''' handlers' update methods return instead of pushing the value back into the points.
    ''' </summary>
    Private m_SuspendEvents As Boolean = False
    ''' <summary>
    ''' Whether Save As is offered; set by Reset and reused on reload.
    ''' </summary>
    Private m_AllowSaveAs As Boolean = False
    ''' <summary>
    ''' Read by the caller through SaveAs. It is True only after the dialog closed through Save As
    ''' with a new title.
    ''' </summary>
    Private m_SaveAs As Boolean = False
    '
    ' Constructor
    Public Sub New(ByVal gradient As Gradient, Optional ByVal allowSaveAs As Boolean = True)
        ' The designer controls must exist before Reset sets their ranges.
        Me.InitializeComponent()
        Me.Reset(gradient, allowSaveAs)
    End Sub
    '
    ' Methods
    Private Sub Reset(ByVal gradient As Gradient, ByVal allowSaveAs As Boolean)
        ' The gradient is cloned so that edits never touch the caller's object; Reload calls this
        ' again with m_Original to start over.
        Me.m_Original = gradient
        Me.m_Gradient = gradient.Clone
        Me.m_AllowSaveAs = allowSaveAs
        ' The opacity row is shown only when the gradient already uses opacity points.
        Me.m_ViewOpacity = (Me.m_Gradient.OpacityController.ControlPointCount > 0)
        Me.InitializeControls()
    End Sub
    '
    Private Sub InitializeControls()
        ' The slider is limited to the exact range, while the numeric boxes below get ranges that
        ' handlers wrap.
        Me.sdrRotation.Minimum = MinRotation
        Me.sdrRotation.Maximum = MaxRotation
        Me.sdrRotation.Value = 0
        ' The range reaches one step past each end so the spin buttons can overshoot.
        ' RotationValueChanged then turns 201 into -200 and -201 into 200.
        Me.numRotation.Minimum = -201
        Me.numRotation.Maximum = +201
        ' The same overshoot applies here: PositionValueChanged wraps -1 to 399 and 400 to 0.
        Me.numPosition.Minimum = -1
        Me.numPosition.Maximum = MaxPosition + 1
        Me.numOpacity.Minimum = 0
        Me.numOpacity.Maximum = MaxOpacity
        Me.numRed.Minimum = 0
        Me.numRed.Maximum = MaxRGB
        Me.numGreen.Minimum = 0
        Me.numGreen.Maximum = MaxRGB
        Me.numBlue.Minimum = 0
        Me.numBlue.Maximum = MaxRGB
        ' HValueChanged wraps -1 to 359 and 360 to 0.
        Me.numHue.Minimum = -1
        Me.numHue.Maximum = MaxHue + 1
        Me.numSaturation.Minimum = 0
        Me.numSaturation.Maximum = 100
        Me.numLightness.Minimum = 0
        Me.numLightness.Maximum = 100
    End Sub
    '
    Public Function WorkingGradient() As Gradient
        ' Returns the edited clone, not the gradient given to the constructor.
        Return Me.m_Gradient
    End Function
    '
    Public Function SaveAs() As Boolean
        ' True only when the dialog closed through Save As; HandleCommand_Save clears it.
        Return Me.m_SaveAs
    End Function
    '
#Region "Dialog Helper"
    Private Sub HandleSelectionChange(ByVal opacityHasFocus As Boolean)
        ' The controller is switched only when the user moves between the colour boxes and the
        ' opacity box, so staying on one side keeps its selection.
        If Me.m_Gradient.OpacityHasFocus <> opacityHasFocus Then Me.UpdateGradientController(opacityHasFocus)
        Me.HandleSelectionChange()
    End Sub
    '
    Private Sub HandleSelectionChange()
        ' The current point is reread after each selection change, because the controller may have
        ' deleted, moved or reselected it. Enabled states are then refreshed to match.
        Me.m_CurrentPoint = Me.m_Controller.LookupCurrentControlPoint
        Me.UpdateEnabled()
    End Sub
    '
    Private Sub HandleStateChange()
        ' With no current point there is nothing to show, but the gradient is still redrawn, for
        ' example after every selected point was deleted.
        If Me.m_CurrentPoint IsNot Nothing Then
            Me.UpdateControlsFromCurrentControlPoint()
            Me.UpdatePositionFromCurrentControlPoint()
        End If
        ' Change detection and the redraw run on every state change, whichever box raised it.
        Me.UpdateGradient()
    End Sub
    '
    Private Sub HandleDoubleClick()
        ' Double-clicking a colour box opens the colour browser for the current point.
        Me.ChooseCurrentControlPointColor()
    End Sub
    '
    Private Sub UpdateGradient()
        ' Change detection runs before the redraw, so the caption and the Save state follow the
        ' same edit.
        Me.UpdateChanged()
        Me.DrawGradient()
    End Sub
    '
    Private Sub DrawGradient()
        ' Before loading finishes the image is not rebuilt; Initialize sets m_IsLoaded and then
        ' calls UpdateGradient for the first draw.
        If Me.m_IsLoaded Then Me.m_Gradient.ResetImage()
    End Sub
    '
    Private Sub UpdateGradientSmoothing(ByVal smoothing As Integer)
        ' The menu check, the controller setting and the redraw are updated in that order.
        Me.UpdateSmoothingValue(smoothing)
        Me.UpdateSmoothing()
        Me.UpdateGradient()
    End Sub
    '
    Private Sub UpdateSmoothingValue(ByVal smoothing As Integer)
        ' The old level's item is unchecked before the new level is stored, so only one smoothing
        ' item stays checked.
        Me.SmoothingMenuItem(Me.m_Smoothing).Checked = False
        Me.m_Smoothing = smoothing
        Me.SmoothingMenuItem(Me.m_Smoothing).Checked = True
    End Sub
    '
    Private Sub UpdateSmoothing()
        ' Level 0 turns smoothing off, and levels 1..5 give factors 0.1..0.5; level 3, for
        ' example, gives 0.3.
        If Me.m_Smoothing = 0 Then
            Me.m_Controller.Smooth = False
        Else
            Me.m_Controller.Smooth = True
            Me.m_Controller.Smoothing = Me.m_Smoothing * 0.1F
        End If
    End Sub
    '
    Private Function SmoothingMenuItem(ByVal smoothing As Integer) As MenuItem
        ' Any level outside 0..5 falls back to the None item.
        Select Case smoothing
            Case 0
                Return Me.menuSmoothingNone
            Case 1
                Return Me.menuSmoothing1
            Case 2
                Return Me.menuSmoothing2
            Case 3
                Return Me.menuSmoothing3
            Case 4
                Return Me.menuSmoothing4
            Case 5
                Return Me.menuSmoothing5
            Case Else
                Return Me.menuSmoothingNone
        End Select
    End Function
    '
    Private Sub UpdateCyclic(ByVal cyclic As Boolean)
        ' The flag goes to the focused controller only; the menu is then read back from it and the
        ' gradient redrawn.
        Me.m_Controller.Cyclic = cyclic
        Me.UpdateCyclic()
        Me.UpdateGradient()
    End Sub
    '
    Private Sub UpdateCyclic()
        ' The check is read from the controller rather than from an argument, so the menu shows
        ' what the controller holds.
        Me.menuGradientCyclic.Checked = Me.m_Controller.Cyclic
    End Sub
    '
    Private Sub UpdateMouseInteractionMode(ByVal mode As Gradient.MouseInteractionMode)
        ' The mode is stored on the gradient. The toolbar buttons and menu items are toggled as
        ' pairs so that only one mode looks active.
        Me.m_Gradient.EditorMouseInteractionMode = mode
        Select Case mode
            Case Gradient.MouseInteractionMode.AddingPoints
                Me.tbAddPoints.Pushed = True
                Me.tbSelectPoints.Pushed = False
                Me.menuGradientAddPoints.Checked = True
                Me.menuGradientSelectOrAdjustPoints.Checked = False
            Case Gradient.MouseInteractionMode.SelectingOrAdjustingPoints
                Me.tbAddPoints.Pushed = False
                Me.tbSelectPoints.Pushed = True
                Me.menuGradientAddPoints.Checked = False
                Me.menuGradientSelectOrAdjustPoints.Checked = True
        End Select
    End Sub
    '
    Private Sub UpdateRotationFromSlider()
        ' The guard stops the numRotation write below from re-entering through
        ' RotationValueChanged. Position is refreshed only after the guard is released, because
        ' UpdatePositionFromCurrentControlPoint returns early while it is set.
        If Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            Me.RotateGradient(Me.sdrRotation.Value)
            Me.numRotation.Value = Me.m_RotationSliderValue
            Me.m_SuspendEvents = False
            Me.UpdatePositionFromCurrentControlPoint()
            Me.UpdateGradient()
        End If
    End Sub
    '
    Private Sub UpdateRotationFromNumericValue()
        ' This mirrors UpdateRotationFromSlider: the numeric box drives the rotation, and the
        ' slider is updated under the guard.
        If Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            Me.RotateGradient(CInt(Me.numRotation.Value))
            Me.sdrRotation.Value = Me.m_RotationSliderValue
            Me.m_SuspendEvents = False
            Me.UpdatePositionFromCurrentControlPoint()
            Me.UpdateGradient()
        End If
    End Sub
    '
    Private Sub UpdateRotationFromController()
        ' Used after the point generator has changed the controller. Only the two rotation
        ' controls are set here; the points are not rotated again.
        If Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            Me.m_RotationSliderValue = Me.SliderRotation(Me.m_Controller.Rotation)
            Me.sdrRotation.Value = Me.m_RotationSliderValue
            Me.numRotation.Value = Me.m_RotationSliderValue
            Me.m_SuspendEvents = False
        End If
    End Sub
    '
    Private Sub RotateGradient(ByVal value As Integer)
        ' The colour and opacity controllers get the same rotation, whichever one has focus, so
        ' the two curves stay aligned.
        Dim cc, sc As GradientController
        cc = Me.m_Gradient.ColorController
        sc = Me.m_Gradient.OpacityController
        Dim rotation As Single = Me.ControllerRotation(value)
        cc.RotateControlPoints(rotation)
        sc.RotateControlPoints(rotation)
        Me.m_RotationSliderValue = value
    End Sub
    '
    Private Function ControllerRotation(ByVal value As Integer) As Single
        ' For example, value 100 gives ((2 * 300 / 400) - 1) / 2 = 0.25. Value 0 gives 0, and the
        ' ends give -0.5 and +0.5.
        Return ((2 * (value - MinRotation) / (MaxRotation - MinRotation)) - 1) / 2
    End Function
    '
    Private Function SliderRotation(ByVal value As Single) As Integer
        ' This is the inverse of ControllerRotation and is computed from the focused controller's
        ' Rotation: 0.25 gives -200 + 0.75 * 400 = 100.
        Return CInt(MinRotation + ((2 * Me.m_Controller.Rotation + 1) / 2) * (MaxRotation - MinRotation))
    End Function
    '
    Private Sub UpdatePositionFromCurrentControlPoint()
        If Me.m_CurrentPoint IsNot Nothing AndAlso Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            ' X in 0..1 is multiplied by 400, and CInt rounds to the nearest integer, so X = 0.5
            ' shows 200.
            Me.numPosition.Value = CInt(Me.m_CurrentPoint.X * (MaxPosition + 1))
            Me.m_SuspendEvents = False
        End If
    End Sub
    '
    Private Sub UpdatePositionFromNumericValue()
        If Me.m_CurrentPoint IsNot Nothing AndAlso Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            ' The box holds an absolute position but the controller takes a shift, so the
            ' difference from the current point is applied to every selected point. Box 300 with X
            ' = 0.5 gives a delta of 0.25.
            Dim v1 As Single = CSng(Me.numPosition.Value / (MaxPosition + 1))
            Dim v2 As Single = Me.m_CurrentPoint.X
            Dim delta As Single = v1 - v2
            Me.m_Controller.AdjustSelectedControlPointsX(delta, False)
            Me.UpdateGradient()
            Me.m_SuspendEvents = False
        End If
    End Sub
    '
    Private Sub UpdateControlsFromCurrentControlPoint()
        ' Only the controls for the focused side are refreshed; UpdateEnabled disables the other
        ' side's controls.
        If Me.m_Gradient.OpacityHasFocus Then
            Me.UpdateOpacityFromCurrentControlPoint()
        Else
            Me.UpdateColorFromCurrentControlPoint()
        End If
    End Sub
    '
    Private Sub UpdateColorFromCurrentControlPoint()
        If Me.m_CurrentPoint IsNot Nothing AndAlso Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            ' The HSL boxes are filled directly from the point here, because the guard blocks the
            ' conversions that their ValueChanged handlers would make.
            Dim c As ColorHSL = Me.m_CurrentPoint.ColorHSL
            Me.picPreview.BackColor = c.Color
            Me.numRed.Value = CInt(c.Red * MaxRGB)
            Me.numGreen.Value = CInt(c.Green * MaxRGB)
            Me.numBlue.Value = CInt(c.Blue * MaxRGB)
            Me.numHue.Value = CInt(c.Hue)
            Me.numSaturation.Value = CInt(c.Saturation * 100)
            Me.numLightness.Value = CInt(c.Lightness * 100)
            Me.m_SuspendEvents = False
        End If
    End Sub
    '
    Private Sub UpdateOpacityFromCurrentControlPoint()
        If Me.m_CurrentPoint IsNot Nothing AndAlso Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            Dim v As Single = Me.m_CurrentPoint.Opacity
            ' Opacity 0..1 is scaled to 0..255, so 0.5 shows 128 after rounding.
            Me.numOpacity.Value = CInt(v * MaxOpacity)
            Me.m_SuspendEvents = False
        End If
    End Sub
    '
    Private Sub UpdateOpacityFromNumericValue()
        If Me.m_CurrentPoint IsNot Nothing AndAlso Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            ' As with position, 0..255 is turned into 0..1, and only the change from the current
            ' point's opacity is passed on, with a zero X shift.
            Dim v1 As Single = CSng(Me.numOpacity.Value / MaxOpacity)
            Dim v2 As Single = Me.m_CurrentPoint.Opacity
            Me.m_Controller.AdjustSelectedControlPointsY(0, v1 - v2, False)
            Me.UpdateGradient()
            Me.m_SuspendEvents = False
        End If
    End Sub
    '
    Private Sub UpdateColorFromHSL()
        If Me.m_CurrentPoint IsNot Nothing AndAlso Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            ' Hue is passed in degrees, while saturation and lightness are turned from percentages
            ' into 0..1.
            Dim c As ColorHSL = ColorHSL.FromHSL(CSng(Me.numHue.Value), CSng(Me.numSaturation.Value / MaxSaturation), CSng(Me.numLightness.Value / MaxLightness))
            Me.picPreview.BackColor = c.Color
            ' The RGB boxes are rewritten to match, and the guard keeps RGBValueChanged from
            ' converting back.
            Me.numRed.Value = CInt(c.Red * MaxRGB)
            Me.numGreen.Value = CInt(c.Green * MaxRGB)
            Me.numBlue.Value = CInt(c.Blue * MaxRGB)
            With Me.m_CurrentPoint.ColorHSL
                ' Differences from the current point are applied to all selected points, so each
                ' keeps its offset. A current hue of 100 with 120 in the box shifts every selected
                ' hue by +20.
                Me.m_Controller.AdjustSelectedControlPointsHSL(c.Hue - .Hue, c.Saturation - .Saturation, c.Lightness - .Lightness)
            End With
            Me.UpdateGradient()
            Me.m_SuspendEvents = False
        End If
    End Sub
    '
    Private Sub UpdateColorFromRGB()
        If Me.m_CurrentPoint IsNot Nothing AndAlso Not Me.m_SuspendEvents Then
            Me.m_SuspendEvents = True
            ' Each channel box value is divided by 255 to form the colour, and the HSL boxes are
            ' then rewritten under the guard.
            Dim c As ColorHSL = ColorHSL.FromRGB(CSng(Me.numRed.Value / MaxRGB), CSng(Me.numGreen.Value / MaxRGB), CSng(Me.numBlue.Value / MaxRGB))
            Me.picPreview.BackColor = c.Color
            Me.numHue.Value = CInt(c.Hue)
            Me.numSaturation.Value = CInt(c.Saturation * 100)
            Me.numLightness.Value = CInt(c.Lightness * 100)
            With Me.m_CurrentPoint.ColorHSL
                ' As with HSL, only the channel differences from the current point reach the
                ' selected points.
                Me.m_Controller.AdjustSelectedControlPointsRGB(c.Red - .Red, c.Green - .Green, c.Blue - .Blue)
            End With
            Me.UpdateGradient()
            Me.m_SuspendEvents = False
        End If
    End Sub
    '
    Private Sub ChooseCurrentControlPointColor()
        If Me.m_CurrentPoint IsNot Nothing Then
            ' d is a one-element array handed to the browser, and after OK its first element is
            ' read back as the chosen colour.
            Dim c As ColorHSL, b As ColorBrowser, d(0) As Color
            c = Me.m_CurrentPoint.ColorHSL
            d(0) = c.Color
            b = New ColorBrowser(1, d)
            If b.ShowDialog(Me) = DialogResult.OK Then
                Me.UpdateColorOfSelectedControlPoints(d(0))
            End If
            ' The browser is disposed whether the user accepts or cancels.
            b.Dispose()
        End If
    End Sub
    '
    Private Sub UpdateColorOfSelectedControlPoints(ByVal color As System.Drawing.Color)
        ' With several points selected all of them get the colour; otherwise only the current
        ' point changes.
        If Me.m_Controller.SelectedControlPointCount() > 1 Then
            Me.m_Controller.SetSelectedControlPointsRGB(color)
        Else
            Me.m_Controller.SetCurrentControlPointRGB(color)
        End If
        ' The property boxes are refreshed so they show the new colour.
        Me.UpdateColorFromCurrentControlPoint()
        Me.UpdateGradient()
    End Sub
    '
    Private Sub UpdatePointAdjustmentMode(ByVal newMode As Gradient.PointAdjustmentMode)
        Dim oldMode As Gradient.PointAdjustmentMode
        ' The old mode's item is unchecked before the new one is checked, so only one adjustment
        ' item stays checked.
        oldMode = Me.m_Gradient.EditorPointAdjustmentMode
        Me.PointAdjustmentModeMenuItem(oldMode).Checked = False
        Me.PointAdjustmentModeMenuItem(newMode).Checked = True
        Me.m_Gradient.EditorPointAdjustmentMode = newMode
    End Sub
    '
    Private Function PointAdjustmentModeMenuItem(ByVal mode As Gradient.PointAdjustmentMode) As MenuItem
        ' MoveY maps to the Color item and MoveX to the Position item; MoveXY and any other value
        ' map to Both.
        Select Case mode
            Case Gradient.PointAdjustmentMode.MoveX
                Return Me.menuGradientPosition
            Case Gradient.PointAdjustmentMode.MoveY
                Return Me.menuGradientColor
            Case Gradient.PointAdjustmentMode.MoveXY
                Return Me.menuGradientBoth
            Case Else
                Return Me.menuGradientBoth
        End Select
    End Function
    '
    Private Sub UpdateViewOpacity(ByVal viewOpacity As Boolean)
        Me.m_ViewOpacity = viewOpacity
        Me.menuViewOpacity.Checked = Me.m_ViewOpacity
        ' Layout is redone first, so the boxes are sized for three or four rows.
        Me.HandleResize()
        ' Hiding the opacity row while it has focus moves editing back to the colour boxes. That
        ' switch invalidates the form itself, so only the other path needs Invalidate to redraw
        ' the focus frame.
        If Not Me.m_ViewOpacity AndAlso Me.m_Gradient.OpacityHasFocus Then
            Me.UpdateGradientController(False)
        Else
            Me.Invalidate()
        End If
    End Sub
    '
    Private Sub UpdateEnabled()
        Dim pointCount, selectedCount As Integer, colorEnabled, positionEnabled, opacityEnabled As Boolean
        ' Colour controls need a current point on the colour side, opacity controls need one on
        ' the opacity side, and position works on either side.
        colorEnabled = (Me.m_CurrentPoint IsNot Nothing) AndAlso Not Me.m_Gradient.OpacityHasFocus
        opacityEnabled = (Me.m_CurrentPoint IsNot Nothing) AndAlso Me.m_Gradient.OpacityHasFocus
        positionEnabled = (Me.m_CurrentPoint IsNot Nothing)
        pointCount = Me.m_Controller.ControlPointCount
        selectedCount = Me.m_Controller.SelectedControlPointCount()
        '
        Me.m_SuspendEvents = True
        Me.picPreview.Enabled = colorEnabled
        Me.lblRed.Enabled = colorEnabled
        Me.numRed.Enabled = colorEnabled
        Me.lblGreen.Enabled = colorEnabled
        Me.numGreen.Enabled = colorEnabled
        Me.lblBlue.Enabled = colorEnabled
        Me.numBlue.Enabled = colorEnabled
        Me.lblHue.Enabled = colorEnabled
        Me.numHue.Enabled = colorEnabled
        Me.lblSaturation.Enabled = colorEnabled
        Me.numSaturation.Enabled = colorEnabled
        Me.lblLightness.Enabled = colorEnabled
        Me.numLightness.Enabled = colorEnabled
        ' Disabled fields are shown as zero and black rather than keeping stale values.
        If Not colorEnabled Then
            Me.picPreview.BackColor = Color.Black
            Me.numRed.Value = 0
            Me.numGreen.Value = 0
            Me.numBlue.Value = 0
            Me.numHue.Value = 0
            Me.numSaturation.Value = 0
            Me.numLightness.Value = 0
        End If
        Me.lblOpacity.Enabled = opacityEnabled
        Me.numOpacity.Enabled = opacityEnabled
        If Not opacityEnabled Then
            Me.numOpacity.Value = 0
        End If
        Me.lblPosition.Enabled = positionEnabled
        Me.numPosition.Enabled = positionEnabled
        If Not positionEnabled Then
            Me.numPosition.Value = 0
        End If
        '
        Me.menuFileAdjust.Enabled = Me.m_Controller.DescriptorEnabled
        Me.menuFileSaveAs.Enabled = Me.m_AllowSaveAs
        Me.menuFileSave.Enabled = Me.m_Changed
        '
        Me.menuEditCopy.Enabled = colorEnabled AndAlso selectedCount = 1
        Me.menuEditPaste.Enabled = colorEnabled AndAlso Me.m_PointOnClipboard
        Me.menuEditEditColor.Enabled = colorEnabled
        Me.menuEditSampleColor.Enabled = colorEnabled
        Me.menuEditDelete.Enabled = positionEnabled
        ' Greyscale conversion is offered only while the colour boxes have focus.
        Me.menuEditConvertToGrayscale.Enabled = Not Me.m_Gradient.OpacityHasFocus
        '
        Me.menuGradientSelectPreviousPoint.Enabled = positionEnabled AndAlso pointCount > 1
        Me.menuGradientSelectNextPoint.Enabled = positionEnabled AndAlso pointCount > 1
        '
        Me.tbAdjust.Enabled = Me.menuFileAdjust.Enabled
        Me.tbSave.Enabled = Me.menuFileSave.Enabled
        Me.tbCopy.Enabled = Me.menuEditCopy.Enabled
        Me.tbPaste.Enabled = Me.menuEditPaste.Enabled
        Me.tbDelete.Enabled = positionEnabled
        Me.tbMoveLeft.Enabled = positionEnabled AndAlso pointCount > 1
        Me.tbMoveRight.Enabled = positionEnabled AndAlso pointCount > 1
        Me.tbColor.Enabled = colorEnabled
        Me.tbEyedropper.Enabled = colorEnabled

        ' Releasing the guard here clears it even if a caller had set it.
        Me.m_SuspendEvents = False
    End Sub
    '
    Private Sub UpdateGradientController(ByVal opacityHasFocus As Boolean)
        ' The outgoing controller's selection is cleared before focus moves, so no hidden points
        ' stay selected. m_Controller is taken from the gradient only after OpacityHasFocus
        ' changes, and as a WithEvents field its ControllerAdjustment handler follows the new
        ' value.
        Me.m_Controller.ClearSelectedControlPoints()
        Me.m_Gradient.OpacityHasFocus = opacityHasFocus
        Me.m_Controller = Me.m_Gradient.Controller
        Me.m_Controller.ClearSelectedControlPoints()
        ' The smoothing menu is resynced from the new controller. CInt rounds Smoothing / 0.1, so
        ' a value of 0.3 that divides to about 2.9999 still gives level 3.
        If Me.m_Controller.Smooth Then
            Me.UpdateSmoothingValue(CInt(Me.m_Controller.Smoothing / 0.1))
        Else
            Me.UpdateSmoothingValue(0)
        End If
        ' A colour copied on the other side is not offered for pasting here.
        Me.m_PointOnClipboard = False
        Me.Invalidate()
    End Sub
    '
    Private Sub HandleCommand_Save()
        ' m_Changed is cleared before Close so that OnClosing does not ask whether to discard the
        ' changes being saved.
        Me.m_Changed = False
        Me.m_SaveAs = False
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    '
    Private Sub HandleCommand_SaveAs()
        Dim dlg As NameSelector
        dlg = New NameSelector("Save As", "Gradient Name", "New Gradient")
        ' Cancelling the name dialog leaves the editor open and the title unchanged.
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            ' The new title goes on the working clone; m_SaveAs tells the caller to keep it as a
            ' separate gradient.
            Me.m_Gradient.Title = dlg.Value
            Me.m_Changed = False
            Me.m_SaveAs = True
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
        ' The name dialog is disposed whether it was accepted or cancelled.
        dlg.Dispose()
    End Sub
    '
    Private Sub HandleCommand_Copy()
        If Me.m_CurrentPoint IsNot Nothing Then
            ' Only the colour is stored, not the point's position.
            Me.m_ClipboardColor = Me.m_CurrentPoint.Color
            Me.m_PointOnClipboard = True
            Me.UpdateEnabled()
        End If
    End Sub
    '
    Private Sub HandleCommand_Paste()
        ' Paste sets every selected point, not just the current one, and then refreshes the boxes
        ' for the focused side.
        Me.m_Controller.SetSelectedControlPointsRGB(Me.m_ClipboardColor)
        Me.UpdateControlsFromCurrentControlPoint()
        Me.UpdateGradient()
    End Sub
    '
    Private Sub HandleCommand_Delete()
        ' After deleting, the current point is reread before the boxes are refreshed, since the
        ' old one may be gone.
        Me.m_Controller.DeleteSelectedControlPoints()
        Me.HandleSelectionChange()
        Me.HandleStateChange()
    End Sub
    '
    Public Sub HandleCommand_MoveControlPoint(ByVal moveForward As Boolean)
        ' The current point changes, so the selection and then the property boxes are refreshed.
        Me.m_Controller.MoveCurrentControlPoint(moveForward)
        Me.HandleSelectionChange()
        Me.HandleStateChange()
    End Sub
    '
    Public Sub HandleCommand_Eyedropper()
        ' This only arms the eyedropper; the colour is taken in GradientEditor_MouseDown on the
        ' next click.
        ColorSampler.ShowEyedropperCursor(Me)
    End Sub
    '
    Private Sub HandleCommand_SelectAll()
        Me.m_Controller.SelectAllControlPoints()
        Me.HandleSelectionChange()
        Me.HandleStateChange()
    End Sub
    '
    Private Sub HandleCommand_InvertSelection()
        ' Selection is inverted across the focused controller's points, and the current point is
        ' reread afterwards.
        Me.m_Controller.ToggleSelectAllControlPoints()
        Me.HandleSelectionChange()
        Me.HandleStateChange()
    End Sub
    '
    Private Sub HandleCommand_ReversePoints()
        ' Only the colour boxes are refreshed here, even when the opacity side has focus.
        Me.m_Controller.ReversePoints()
        Me.UpdateColorFromCurrentControlPoint()
        Me.UpdateGradient()
    End Sub
    '
    Private Sub HandleCommand_ConvertToGrayscale()
        Me.m_Controller.ConvertToGrayscale()
        Me.UpdateGradient()
    End Sub
    '
    Private Sub HandleCommand_ReloadGradient()
        ' Reset clones the original again, so each reload starts from the same unedited gradient.
        ' Initialize then rebuilds the controls as on Load.
        Me.Reset(Me.m_Original, Me.m_AllowSaveAs)
        Me.Initialize()
    End Sub
    '
    Private Sub HandleCommand_New()
        Dim dialog As GradientPointGenerator
        ' The generator works on the focused controller, and after OK only the rotation controls
        ' are resynced from it.
        dialog = New GradientPointGenerator(Me.m_Controller)
        If dialog.ShowDialog(Me) = DialogResult.OK Then
            Me.UpdateRotationFromController()
        End If
        dialog.Dispose()
    End Sub
    '
    Private Sub HandleCommand_Adjust()
        Dim dialog As GradientPointAdjustor
        ' The adjuster edits the focused controller; its changes reach the form through
        ' ControllerAdjustment, whatever the dialog returns.
        dialog = New GradientPointAdjustor(Me.m_Controller)
        dialog.ShowDialog(Me)
        dialog.Dispose()
    End Sub
#End Region
    '
#Region " Events "
    ' Gradient Controller Events
    Private Sub m_Controller_ControllerAdjustment() Handles m_Controller.ControllerAdjustment
        ' Raised by whichever controller m_Controller currently holds; it is handled as a
        ' selection change followed by a state change.
        Me.HandleSelectionChange()
        Me.HandleStateChange()
    End Sub
    '
    ' Form Events
    Private Sub GradientEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Initialize()
    End Sub
    '
    Private Sub Initialize()
        ' Runs on Load and after Reload, and the order matters: m_Controller must be set before
        ' UpdateGradientController clears its selection, and m_IsLoaded before the first
        ' UpdateGradient so that DrawGradient really draws.
        Me.sdrRotation.Size = New Size(Me.sdrRotation.Width, RotationSliderHeight)
        Me.m_SuspendEvents = True
        ' The gradient image is sized to the red box before the boxes are bound to it.
        Me.m_Gradient.Resize(Me.gbRed.Width, Me.gbRed.Height)
        Me.m_Controller = Me.m_Gradient.Controller
        Me.m_RotationSliderValue = Me.SliderRotation(Me.m_Controller.Rotation)
        Me.sdrRotation.Value = Me.m_RotationSliderValue
        Me.gbRed.Initialize(Me.m_Gradient, ColorHSL.RGBIndexEnum.Red, False)
        Me.gbGreen.Initialize(Me.m_Gradient, ColorHSL.RGBIndexEnum.Green, False)
        Me.gbBlue.Initialize(Me.m_Gradient, ColorHSL.RGBIndexEnum.Blue, False)
        ' The opacity box gets channel 0 and the True flag, unlike the three colour boxes.
        Me.gbOpacity.Initialize(Me.m_Gradient, 0, True)
        ' Editing always starts on the colour curve, and UpdateViewOpacity keeps it there.
        Me.UpdateGradientController(False)
        Me.UpdateViewOpacity(Me.m_ViewOpacity)
        Me.HandleSelectionChange(False)
        Me.UpdatePointAdjustmentMode(Gradient.PointAdjustmentMode.MoveY)
        Me.UpdateMouseInteractionMode(Gradient.MouseInteractionMode.SelectingOrAdjustingPoints)
        Me.UpdateCyclic()
        ' The guard is released so the following calls actually push values into the controls and
        ' points.
        Me.m_SuspendEvents = False
        Me.UpdateColorFromCurrentControlPoint()
        ' This applies the slider's rotation to both controllers and syncs numRotation.
        Me.UpdateRotationFromSlider()
        Me.m_IsLoaded = True
        Me.UpdateGradient()
        ' The setup calls above can flag a change, but the freshly loaded or reloaded state counts
        ' as unchanged.
        Me.m_Changed = False
        Me.UpdateCaption()
    End Sub
    '
    Private Sub UpdateChanged()
        ' Only the first real difference sets m_Changed and refreshes the menus and caption; later
        ' edits just refresh the Adjust command's enabled state.
        If Not Me.m_Changed AndAlso Not Me.m_Original.Equals(Me.m_Gradient) Then
            Me.m_Changed = True
            Me.UpdateEnabled()
            Me.UpdateCaption()
        Else
            Me.menuFileAdjust.Enabled = Me.m_Controller.DescriptorEnabled
            Me.tbAdjust.Enabled = Me.m_Controller.DescriptorEnabled
        End If
    End Sub
    '
    Private Sub UpdateCaption()
        Dim caption As String = GradientEditorTitle
        ' An empty title leaves just the editor title, and a changed gradient titled Sunset reads
        ' "Gradient Editor - Sunset*".
        If Me.m_Gradient.Title.Length > 0 Then caption = caption & " - " & Me.m_Gradient.Title
        If Me.m_Changed Then caption = caption & "*"
        Me.Text = caption
    End Sub
    '
    Private Sub GradientEditor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.HandleResize()
    End Sub
    '
    Private Sub HandleResize()
        ' Stacks three or four gradient boxes of equal height, then the slider, then the
        ' properties group, and resizes the gradient image to match.
        Dim gradients As Integer, available As Integer, width As Integer, height As Integer, x, y As Integer
        gradients = 3
        If Me.m_ViewOpacity Then gradients += 1
        width = Me.ClientSize.Width - 2 * PaddingSize
        ' This is the height left for the boxes after the toolbar, slider, properties group and
        ' (gradients + 2) paddings. A 600-pixel client with a 25-pixel toolbar, a 100-pixel group
        ' and four boxes gives 600 - 25 - 20 - 100 - 48 = 407.
        available = Me.ClientSize.Height - Me.tbToolbar.Height - RotationSliderHeight - Me.gbControlPointProperties.Height - (gradients + 2) * PaddingSize
        ' Integer division shares it out, so 407 \ 4 = 101 per box, and the remainder is left
        ' unused.
        height = available \ gradients
        x = PaddingSize
        y = Me.tbToolbar.Height + PaddingSize
        Me.gbRed.SetBounds(x, y, width, height)
        y += height + PaddingSize
        Me.gbGreen.SetBounds(x, y, width, height)
        y += height + PaddingSize
        Me.gbBlue.SetBounds(x, y, width, height)
        If Me.m_ViewOpacity Then
            y += height + PaddingSize
            Me.gbOpacity.SetBounds(x, y, width, height)
            Me.gbOpacity.Visible = True
        Else
            Me.gbOpacity.Visible = False
        End If
        y += height + PaddingSize
        ' The slider starts one padding below the last box, and the properties group sits directly
        ' under it.
        Me.sdrRotation.SetBounds(x, y, width, RotationSliderHeight)
        y += RotationSliderHeight
        Me.gbControlPointProperties.Location = New Point(x, y)
        ' Resize events can arrive from InitializeComponent before Reset assigns m_Gradient, hence
        ' the Nothing check.
        If Me.m_Gradient IsNot Nothing Then
            Me.m_Gradient.Resize(Me.gbRed.ClientSize.Width, Me.gbRed.ClientSize.Height)
            Me.DrawGradient()
        End If
    End Sub
    '
    Private Sub GradientEditor_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' The frame marks which side has focus and is drawn only when there are two sides to
        ' choose between.
        If Me.m_ViewOpacity Then
            Dim g As Graphics, p As Pen, r As Rectangle
            g = e.Graphics
            p = New Pen(SystemColors.ControlDark, FocusBorderWidth)
            ' An inset pen on a rectangle inflated by the pen width puts the frame just outside
            ' the focused boxes.
            p.Alignment = Drawing2D.PenAlignment.Inset
            If Me.m_Gradient.OpacityHasFocus Then
                r = Me.gbOpacity.Bounds
            Else
                r = Rectangle.Union(Me.gbRed.Bounds, Me.gbBlue.Bounds)
            End If
            r.Inflate(FocusBorderWidth, FocusBorderWidth)
            g.DrawRectangle(p, r)
            p.Dispose()
        End If
    End Sub
    '
    Private Sub GradientEditor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' While the eyedropper is armed, a left click samples the screen colour into the selected
        ' points and any other button cancels the eyedropper.
        If ColorSampler.Active() Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Me.UpdateColorOfSelectedControlPoints(ColorSampler.GetSampleColor(e.X, e.Y))
            Else
                ColorSampler.RestoreDefaultCursor()
            End If
        End If
    End Sub
    '
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Without unsaved changes the close goes ahead with no prompt; the default button is No,
        ' so pressing Enter keeps the editor open.
        If Me.m_Changed Then
            Select Case MessageBox.Show("This action will result in closing the Gradient Editor. " & _
                                        "Any changes to the gradient will be lost. Do you want to continue?", _
                                        "Close", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, _
                                        MessageBoxDefaultButton.Button2)
                Case DialogResult.Yes
                    ' Confirming reports Cancel to the caller, so the discarded edits are not
                    ' taken.
                    Me.DialogResult = DialogResult.Cancel
                    MyBase.OnClosing(e)
                Case DialogResult.No
                    ' Answering No cancels the close and keeps the edits.
                    e.Cancel = True
            End Select
        End If
    End Sub
    '
    Private Sub HandleCommand_OpenDocumentation()
        CommonTools.OpenDocumentation("appwin\grded.htm")
    End Sub
    '
    ' Control Events
    Private Sub tbToolbar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tbToolbar.ButtonClick
        ' Select Case True runs the first case whose button is the one clicked.
        Select Case True
            Case e.Button Is Me.tbNew
                Me.HandleCommand_New()
            Case e.Button Is Me.tbAdjust
                Me.HandleCommand_Adjust()
            Case e.Button Is Me.tbSave
                Me.HandleCommand_Save()
            Case e.Button Is Me.tbCopy
                Me.HandleCommand_Copy()
            Case e.Button Is Me.tbPaste
                Me.HandleCommand_Paste()
            Case e.Button Is Me.tbDelete
                Me.HandleCommand_Delete()
            Case e.Button Is Me.tbMoveLeft
                Me.HandleCommand_MoveControlPoint(False)
            Case e.Button Is Me.tbMoveRight
                Me.HandleCommand_MoveControlPoint(True)
            Case e.Button Is Me.tbSelectPoints
                Me.UpdateMouseInteractionMode(Gradient.MouseInteractionMode.SelectingOrAdjustingPoints)
            Case e.Button Is Me.tbAddPoints
                Me.UpdateMouseInteractionMode(Gradient.MouseInteractionMode.AddingPoints)
            Case e.Button Is Me.tbColor
                Me.ChooseCurrentControlPointColor()
            Case e.Button Is Me.tbEyedropper
                Me.HandleCommand_Eyedropper()
            Case e.Button Is Me.tbOpenDocumentation
                Me.HandleCommand_OpenDocumentation()
        End Select
    End Sub
    '
    Private Sub menuFileNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileNew.Click
        Me.HandleCommand_New()
    End Sub
    '
    Private Sub menuFileAdjust_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileAdjust.Click
        Me.HandleCommand_Adjust()
    End Sub
    '
    Private Sub menuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileSave.Click
        Me.HandleCommand_Save()
    End Sub
    '
    Private Sub menuFileSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileSaveAs.Click
        Me.HandleCommand_SaveAs()
    End Sub
    '
    Private Sub menuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileClose.Click
        ' Closing through the menu still passes through OnClosing, which prompts if there are
        ' unsaved changes.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    '
    Private Sub menuEditCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditCopy.Click
        Me.HandleCommand_Copy()
    End Sub
    '
    Private Sub menuEditPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditPaste.Click
        Me.HandleCommand_Paste()
    End Sub
    '
    Private Sub menuEditEditColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditEditColor.Click
        Me.ChooseCurrentControlPointColor()
    End Sub
    '
    Private Sub menuEditSampleColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditSampleColor.Click
        Me.HandleCommand_Eyedropper()
    End Sub
    '
    Private Sub menuEditDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditDelete.Click
        Me.HandleCommand_Delete()
    End Sub
    '
    Private Sub menuEditSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditSelectAll.Click
        Me.HandleCommand_SelectAll()
    End Sub
    '
    Private Sub menuEditInvertSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditInvertSelection.Click
        Me.HandleCommand_InvertSelection()
    End Sub
    '
    Private Sub menuEditReversePoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditReversePoints.Click
        Me.HandleCommand_ReversePoints()
    End Sub
    '
    Private Sub menuEditConvertToGrayscale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditConvertToGrayscale.Click
        Me.HandleCommand_ConvertToGrayscale()
    End Sub
    '
    Private Sub menuEditReloadGradient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditReloadGradient.Click
        Me.HandleCommand_ReloadGradient()
    End Sub
    '
    Private Sub menuViewOpacity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewOpacity.Click
        ' The new state is the opposite of the current check mark.
        Me.UpdateViewOpacity(Not Me.menuViewOpacity.Checked)
    End Sub
    '
    Private Sub menuGradientSelectPreviousPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGradientSelectPreviousPoint.Click
        Me.HandleCommand_MoveControlPoint(False)
    End Sub
    '
    Private Sub menuGradientSelectNextPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGradientSelectNextPoint.Click
        Me.HandleCommand_MoveControlPoint(True)
    End Sub
    '
    Private Sub menuGradientSelectOrAdjustPoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGradientSelectOrAdjustPoints.Click
        Me.UpdateMouseInteractionMode(Gradient.MouseInteractionMode.SelectingOrAdjustingPoints)
    End Sub
    '
    Private Sub menuGradientAddPoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGradientAddPoints.Click
        Me.UpdateMouseInteractionMode(Gradient.MouseInteractionMode.AddingPoints)
    End Sub
    '
    Private Sub menuGradientColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGradientColor.Click
        Me.UpdatePointAdjustmentMode(Gradient.PointAdjustmentMode.MoveY)
    End Sub
    '
    Private Sub menuGradientPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGradientPosition.Click
        Me.UpdatePointAdjustmentMode(Gradient.PointAdjustmentMode.MoveX)
    End Sub
    '
    Private Sub menuGradientBoth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGradientBoth.Click
        Me.UpdatePointAdjustmentMode(Gradient.PointAdjustmentMode.MoveXY)
    End Sub
    '
    Private Sub menuGradientCyclic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGradientCyclic.Click
        ' The new state is the opposite of the current check mark, and UpdateCyclic then rechecks
        ' the item from the controller.
        Me.UpdateCyclic(Not Me.menuGradientCyclic.Checked)
    End Sub
    '
    Private Sub menuSmoothingNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothingNone.Click
        Me.UpdateGradientSmoothing(0)
    End Sub
    '
    Private Sub menuSmoothing1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothing1.Click
        Me.UpdateGradientSmoothing(1)
    End Sub
    '
    Private Sub menuSmoothing2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothing2.Click
        Me.UpdateGradientSmoothing(2)
    End Sub
    '
    Private Sub menuSmoothing3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothing3.Click
        Me.UpdateGradientSmoothing(3)
    End Sub
    '
    Private Sub menuSmoothing4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothing4.Click
        Me.UpdateGradientSmoothing(4)
    End Sub
    '
    Private Sub menuSmoothing5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothing5.Click
        Me.UpdateGradientSmoothing(5)
    End Sub
    '
    Private Sub menuHelpOpenDocumentation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpOpenDocumentation.Click
        Me.HandleCommand_OpenDocumentation()
    End Sub
    '
    Private Sub GradientBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbRed.DoubleClick, gbGreen.DoubleClick, gbBlue.DoubleClick
        ' Only the colour boxes open the colour browser on double-click.
        Me.HandleDoubleClick()
    End Sub
    '
    Private Sub GradientBox_StateChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbRed.StateChange, gbBlue.StateChange, gbGreen.StateChange, gbOpacity.StateChange
        Me.HandleStateChange()
    End Sub
    '
    Private Sub GradientBox_SelectionChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbRed.SelectionChange, gbBlue.SelectionChange, gbGreen.SelectionChange, gbOpacity.SelectionChange
        ' Events from the opacity box mean opacity focus, and events from any colour box mean
        ' colour focus.
        Me.HandleSelectionChange(sender Is Me.gbOpacity)
    End Sub
    '
    Private Sub HValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numHue.ValueChanged
        Dim v As Integer
        v = CInt(Me.numHue.Value)
        ' Setting Value raises ValueChanged again, and the nested call with the wrapped value
        ' lands in the Else branch. So 360 becomes 0, and that colour is applied once.
        If v > MaxHue Then
            Me.numHue.Value = MinHue
        ElseIf v < 0 Then
            Me.numHue.Value = MaxHue
        Else
            Me.UpdateColorFromHSL()
        End If
    End Sub
    '
    Private Sub LSValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numSaturation.ValueChanged, numLightness.ValueChanged
        Me.UpdateColorFromHSL()
    End Sub
    '
    Private Sub RGBValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numBlue.ValueChanged, numGreen.ValueChanged, numRed.ValueChanged
        Me.UpdateColorFromRGB()
    End Sub
    '
    Private Sub OpacityValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numOpacity.ValueChanged
        Me.UpdateOpacityFromNumericValue()
    End Sub
    '
    Private Sub PositionValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numPosition.ValueChanged
        Dim v As Integer
        v = CInt(Me.numPosition.Value)
        ' Overshooting the ends wraps round, so 400 becomes 0 and -1 becomes 399; the nested
        ' ValueChanged then applies the wrapped position.
        If v > MaxPosition Then
            Me.numPosition.Value = MinPosition
        ElseIf v < 0 Then
            Me.numPosition.Value = MaxPosition
        Else
            Me.UpdatePositionFromNumericValue()
        End If
    End Sub
    '
    Private Sub RotationValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numRotation.ValueChanged
        Dim v As Integer
        v = CInt(Me.numRotation.Value)
        ' Overshooting the ends wraps round, so 201 becomes -200 and -201 becomes 200, and the
        ' nested call applies it.
        If v > MaxRotation Then
            Me.numRotation.Value = MinRotation
        ElseIf v < MinRotation Then
            Me.numRotation.Value = MaxRotation
        Else
            Me.UpdateRotationFromNumericValue()
        End If
    End Sub
    '
    Private Sub sdrRotation_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sdrRotation.ValueChanged
        ' This is wired to ValueChanged, so programmatic slider writes also arrive here, and the
        ' guard in UpdateRotationFromSlider filters them out.
        Me.UpdateRotationFromSlider()
    End Sub
    '
    Private Sub picPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picPreview.Click
        ' Clicking the preview swatch opens the same colour browser as Edit Color.
        Me.ChooseCurrentControlPointColor()
    End Sub
#End Region
End Class
