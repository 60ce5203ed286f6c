' Shows one curve of a gradient, either a single colour channel or the opacity, over the
' gradient's own image, and lets the user edit that curve's control points with the mouse.
' Initialize binds the box to the gradient and picks the controller and drawing colour. It must
' run before ImageChanged fires or the mouse is used, because the handlers read the fields it
' sets. Each ImageChanged copies the gradient image into a private buffer, draws the dashed curve,
' the current-point markers and the point boxes, and then swaps the bitmap in. Mouse down, move
' and up form a small state machine in m_DraggingState for adding, selecting, dragging and
' rectangle sweeping, and finished actions raise SelectionChange and StateChange.
#Region " Option Statements "

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region " Imports Statements "

Imports System.ComponentModel

Imports MiveNex.Geometry

#End Region

Public Class GradientBox

#Region " Editor Bar Events "

    ''' <summary>
    ''' Raised after clicks that add, select or toggle points, after a rectangle sweep, and when a
    ''' click lands on a box whose kind does not match the gradient's OpacityHasFocus.
    ''' </summary>
    Public Event SelectionChange(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised in the same cases as SelectionChange, and also on each drag step that actually moves
    ''' points.
    ''' </summary>
    Public Event StateChange(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region

#Region " Private Constants "

    ''' <summary>
    ''' Half the side of a point box, so a drawn box is 9 pixels square. HitPoint accepts clicks up
    ''' to 7 pixels from the centre on each axis.
    ''' </summary>
    Private Const BoxRadius As Int32 = 4
    ''' <summary>
    ''' Compared with DistanceTo, so the pointer must move strictly more than this before
    ''' SelectingPoints becomes DraggingPoints.
    ''' </summary>
    Private Const DragThreshold As Int32 = 4 ' 4 pixels before a drag begins

#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Declared WithEvents so that its ImageChanged event drives every redraw.
    ''' </summary>
    Private WithEvents m_Gradient As Gradient

    Private m_White As ImageRGB
    Private m_Black As ImageRGB
    ''' <summary>
    ''' Fill for unselected point boxes and the second colour of the dashed curve.
    ''' </summary>
    Private m_ControlPointColor As ImageRGB

#End Region

#Region " Private Variables - Image Composition"

    Private m_ImageSize As PointI
    ''' <summary>
    ''' Indexed (row, column), that is (y, x), and rebuilt on resize so it matches the client size.
    ''' </summary>
    Private m_Image As ImageRGB(,)
    ''' <summary>
    ''' Number of elements Draw copies from the gradient image, so that image must hold at least
    ''' this many pixels in the same layout.
    ''' </summary>
    Private m_ImageLength As Int32
    Private m_ImageMap As ImageMap
    ''' <summary>
    ''' Inclusive pixel bounds, used only to clip the sweep frame.
    ''' </summary>
    Private m_ImageBounds As RectangleI

#End Region

#Region " Private Variables - Color Index "

    Private m_Controller As GradientController
    Private m_ColorIndex As Int32
    Private m_IsOpacity As Boolean

#End Region

#Region " Private Variables - Drag State "

    Private m_DraggingState As GradientDraggingState

    ''' <summary>
    ''' Captured at mouse down: true when Ctrl alone was held, so the sweep toggles points instead
    ''' of replacing the selection.
    ''' </summary>
    Private m_DraggingToggle As Boolean
    ''' <summary>
    ''' Pointer position at mouse down. Drag offsets are measured from here, not from the previous
    ''' move.
    ''' </summary>
    Private m_DragStartPoint As PointI
    Private m_DragLastPoint As PointI
    ''' <summary>
    ''' Range of pointer positions that keeps the grabbed point inside the image, built by
    ''' DragRectangle.
    ''' </summary>
    Private m_DragRectangle As RectangleI

#End Region

#Region " Private Methods - Gradient Control "

    Public Sub New()
        InitializeComponent()
        InitializeControl()
    End Sub

    ''' <summary>
    ''' Binds the box to one curve of gradient: channel colorIndex of the colour controller, or the
    ''' opacity controller when isOpacity.
    ''' </summary>
    Public Sub Initialize(ByVal gradient As Gradient, ByVal colorIndex As Int32, ByVal isOpacity As Boolean)
        m_Gradient = gradient
        m_ColorIndex = colorIndex
        m_IsOpacity = isOpacity
        If isOpacity Then
            m_Controller = gradient.OpacityController
            m_ControlPointColor = New ImageRGB(128, 128, 128)
        Else
            m_Controller = gradient.ColorController
            ' Each channel lights only its own component; for example, index 1 gives (0, 255, 0).
            ' An index outside 0..2 gives black.
            m_ControlPointColor = New ImageRGB(CByte(If(colorIndex = 0, 255, 0)), CByte(If(colorIndex = 1, 255, 0)), CByte(If(colorIndex = 2, 255, 0)))
        End If
        m_White = New ImageRGB(255, 255, 255)
        m_Black = New ImageRGB(0, 0, 0)
        InitializeImage()
    End Sub

    ''' <summary>
    ''' Sizes the overlay image and the map to the client area: x runs 0..1 left to right and y
    ''' 1..0 top to bottom.
    ''' </summary>
    Private Sub InitializeImage()
        m_ImageSize = New PointI(Me.ClientSize.Width, Me.ClientSize.Height)
        m_Image = ImageRGB.CreateImage(m_ImageSize)
        m_ImageLength = m_Image.Length
        m_ImageMap = New ImageMap(m_ImageSize, 0, 1, 1, 0)
        ' Last valid pixel coordinates; for example, a 200 by 100 client area gives 0..199 by
        ' 0..99.
        m_ImageBounds = New RectangleI(0, 0, m_ImageSize.X - 1, m_ImageSize.Y - 1)
    End Sub

    ' The editor resizes the gradient to the boxes' client size whenever it lays them out.
    Private Sub GradientBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' An unbound box has nothing to draw, so its buffers are only built after Initialize.
        If m_Gradient IsNot Nothing Then InitializeImage()
    End Sub

    Private Sub InitializeControl()
        Me.BorderStyle = BorderStyle.Fixed3D
        Me.BackColor = Color.White
        ' Normal mode shows the bitmap unscaled at the top left, so image pixels and mouse
        ' coordinates coincide.
        Me.SizeMode = PictureBoxSizeMode.Normal
    End Sub

#End Region

#Region " Public Properties "

    <Browsable(False)> _
    Public ReadOnly Property IsOpacity() As Boolean
        Get
            Return m_IsOpacity
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property ColorIndex() As Int32
        Get
            Return m_ColorIndex
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property GradientControl() As GradientController
        Get
            Return m_Controller
        End Get
    End Property

#End Region

#Region " Gradient Image Changed "

    Private Sub m_Gradient_ImageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Gradient.ImageChanged
        ' Hidden or disposed boxes skip the redraw and catch up on a later ImageChanged.
        If (Me.Visible AndAlso Not Me.IsDisposed) Then
            Draw()
        End If
    End Sub

#End Region

#Region " Draw State "

    Private Sub Draw()
        ' The curve and points are drawn over this private copy, which leaves the gradient's own
        ' buffer untouched.
        Array.Copy(m_Gradient.Image, 0, m_Image, 0, m_ImageLength)
        DrawCurve()
        DrawPoints()
        ' The old bitmap is disposed only after the new one is assigned, so the control never
        ' shows a disposed image and old bitmaps do not pile up.
        Dim OldImage As System.Drawing.Image = Me.Image
        Me.Image = ImageRGB.CreateBitmap(m_Image, False)
        If (OldImage IsNot Nothing) Then
            OldImage.Dispose()
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Values holds one entry per pixel column, so it needs at least ClientSize.Width entries. Each
    ''' value must map to a row inside the image, because nothing is clipped here.
    ''' </summary>
    Private Sub DrawCurve()
        Dim Values As Single(), Color As ImageRGB
        Dim yImage1 As Int32, yImage2 As Int32
        Dim Y As Int32, X As Int32, Midpoint As Int32, Count As Int32

        If m_IsOpacity Then
            Values = m_Gradient.OpacityValues
        Else
            Values = m_Gradient(m_ColorIndex)
        End If

        yImage1 = m_ImageMap.YImage(Values(0))
        Color = m_White
        Count = 0

        ' Each step joins column X to column X+1. The vertical gap is split at its midpoint: the
        ' half next to yImage1 goes in column X and the rest in column X+1. For example, rows 10
        ' and 16 give midpoint 13, so rows 10..13 go in column X and 14..15 in X+1, while row 16
        ' waits for the next step.
        For X = 0 To Me.ClientSize.Width - 2

            yImage2 = m_ImageMap.YImage(Values(X + 1))

            If (yImage1 < yImage2) Then

                Midpoint = (yImage2 + yImage1) \ 2

                For Y = yImage1 To yImage2 - 1
                    If (Y > Midpoint) Then
                        m_Image(Y, X + 1) = Color
                    Else
                        m_Image(Y, X) = Color
                    End If
                    AdjustColor(Count, Color)
                Next

            ElseIf (yImage1 > yImage2) Then

                Midpoint = (yImage2 + yImage1) \ 2

                ' An upward step mirrors the case above: rows below the midpoint, next to yImage1,
                ' stay in column X.
                For Y = yImage1 To yImage2 + 1 Step -1
                    If (Y > Midpoint) Then
                        m_Image(Y, X) = Color
                    Else
                        m_Image(Y, X + 1) = Color
                    End If
                    AdjustColor(Count, Color)
                Next

            Else
                ' A flat step marks only column X; column X+1 gets its pixel from the next step.
                m_Image(yImage1, X) = Color
                AdjustColor(Count, Color)
            End If

            yImage1 = yImage2

        Next

        ' The loop stops one column short, so the last column is drawn here at the last value's
        ' row.
        m_Image(yImage1, Me.ClientSize.Width - 1) = Color

    End Sub

    ''' <summary>
    ''' Counts drawn pixels and changes colour every fourth one, giving 4-pixel dashes. Trace:
    ''' pixels 1..4 are white, Count reaches 4 and switches to m_ControlPointColor, then at 8 white
    ''' returns. The count carries on across columns.
    ''' </summary>
    Private Sub AdjustColor(ByRef i As Int32, ByRef c As ImageRGB)
        Const Mask As Int32 = 7
        i += 1
        If ((i And Mask) = 0) Then
            c = m_White
        ElseIf ((i And 3) = 0) Then
            c = m_ControlPointColor
        End If
    End Sub

    Private Sub DrawPoints()
        Dim p As GradientPoint = m_Controller.LookupCurrentControlPoint()
        Dim point As PointF, index As Int32
        Dim xImage As Int32, yImage As Int32
        Dim x As Int32, yl As Int32, yh As Int32
        Dim y As Int32, xl As Int32, xh As Int32

        If (Not p Is Nothing) Then

            point = p.GetPoint(m_ColorIndex)
            xImage = m_ImageMap.XImage(point.X)
            xl = ClipX(xImage - 2)
            xh = ClipX(xImage + 2)
            yl = 0
            yh = Me.ClientSize.Height - 1

            For y = yl To yh
                If ((y And 1) = 0) Then
                    m_Image(y, xl) = m_White
                    m_Image(y, xh) = m_White
                Else
                    m_Image(y, xl) = m_Black
                    m_Image(y, xh) = m_Black
                End If
            Next

        End If

        ' Boxes are drawn after the markers and in index order, so a later point covers an earlier
        ' one where they overlap.
        For index = 0 To m_Controller.ControlPointCount - 1

            p = m_Controller(index)

            point = p.GetPoint(m_ColorIndex)
            xImage = m_ImageMap.XImage(point.X)
            yImage = m_ImageMap.YImage(point.Y)

            xl = xImage - BoxRadius
            xh = xImage + BoxRadius
            yl = yImage - BoxRadius
            yh = yImage + BoxRadius

            For y = ClipY(yl) To ClipY(yh)
                For x = ClipX(xl) To ClipX(xh)
                    ' The border test uses the unclipped edges, so a box cut by the image edge has
                    ' no black border on that side.
                    If (x = xl OrElse x = xh OrElse y = yl OrElse y = yh) Then
                        m_Image(y, x) = m_Black
                    Else
                        If p.IsSelected Then
                            m_Image(y, x) = m_White
                        Else
                            m_Image(y, x) = m_ControlPointColor
                        End If
                    End If
                Next
            Next

        Next
    End Sub

    ''' <summary>
    ''' Clamps into 0..ClientSize.Width-1; with a width of 200, -3 becomes 0 and 205 becomes 199.
    ''' ClipY does the same for rows.
    ''' </summary>
    Private Function ClipX(ByVal x As Int32) As Int32
        If (x < 0) Then
            x = 0
        End If
        If (x > Me.ClientSize.Width - 1) Then
            x = Me.ClientSize.Width - 1
        End If
        Return x
    End Function

    Private Function ClipY(ByVal y As Int32) As Int32
        If (y < 0) Then
            y = 0
        End If
        If (y > Me.ClientSize.Height - 1) Then
            y = Me.ClientSize.Height - 1
        End If
        Return y
    End Function

    Private Sub AddControlPoint(ByVal p As PointI)

        Dim point As PointF, red As Single, green As Single, blue As Single
        Dim index As Int32, p2 As GradientPoint

        m_Controller.ClearSelectedControlPoints()

        ' Opacity points get zero colour components. Colour points take all three channels from
        ' the gradient at the clicked column, and only this box's channel is then replaced by the
        ' clicked height.
        If m_IsOpacity Then
            red = 0 : green = 0 : blue = 0
        Else
            m_Gradient.GetRGB(p.X, red, green, blue)
        End If

        point = m_ImageMap.ImageToWorld(p)

        Select Case m_ColorIndex
            Case 0
                red = point.Y
            Case 1
                green = point.Y
            Case 2
                blue = point.Y
        End Select

        index = m_Controller.AddControlPoint(point.X, red, green, blue)

        ' The index returned by AddControlPoint locates the new point, which then becomes the only
        ' selected point and the current one.
        p2 = m_Controller(index)
        p2.IsSelected = True
        p2.IsCurrent = True

        RaiseEvent SelectionChange(Me, New EventArgs())
        RaiseEvent StateChange(Me, New EventArgs())

    End Sub

    ''' <summary>
    ''' A hit is any click strictly within 2*BoxRadius pixels of the centre on both axes: a 15 by 15
    ''' square, larger than the drawn box.
    ''' </summary>
    Private Function HitPoint(ByVal index As Int32, ByVal p As PointI) As Boolean
        Dim point As PointF, pointI As PointI
        point = m_Controller(index).GetPoint(m_ColorIndex)
        pointI = m_ImageMap.WorldToImage(point)
        If Math.Abs(pointI.X - p.X) >= 2 * BoxRadius Then Return False
        If Math.Abs(pointI.Y - p.Y) >= 2 * BoxRadius Then Return False
        Return True
    End Function

    Private Sub MovePoints(ByVal p As PointI)

        ' Clipping to the drag range stops the grabbed point from leaving the image. In MoveX or
        ' MoveY mode, it also discards motion along the locked axis.
        m_DragRectangle.Clip(p)

        ' A repeated clipped position is ignored, so no StateChange fires for it.
        If (Not p.Equals(m_DragLastPoint)) Then

            m_DragLastPoint = p

            ' The delta is the total since mouse down, which matches SetReferencePoints having
            ' been called when the press began.
            p.Subtract(m_DragStartPoint)
            UpdateSelectedControlPoints(p)

            RaiseEvent StateChange(Me, New EventArgs())

        End If

    End Sub

    Private Sub UpdateSelectedControlPoints(ByVal delta As PointI)

        ' Windows Forms draws controls relative to the upper left corner
        ' of the client area, so changes in y coordinate must be reversed,
        ' as upwards movement is considered positive

        Select Case m_Gradient.EditorPointAdjustmentMode

            Case Gradient.PointAdjustmentMode.MoveX
                ' XWorld(0) is 0, so the pixel offset converts straight into a fraction of the
                ' width.
                m_Controller.AdjustSelectedControlPointsX(
                    m_ImageMap.XWorld(delta.X), True)

            Case Gradient.PointAdjustmentMode.MoveY
                ' YWorld(0) is 1 because the top row maps to 1. Subtracting 1 turns the offset
                ' into a world change: no movement gives 0, and downward movement gives a negative
                ' value.
                m_Controller.AdjustSelectedControlPointsY(
                    m_ColorIndex, m_ImageMap.YWorld(delta.Y) - 1, True)

            Case Gradient.PointAdjustmentMode.MoveXY
                m_Controller.AdjustSelectedControlPoints(m_ColorIndex,
                    m_ImageMap.XWorld(delta.X),
                    m_ImageMap.YWorld(delta.Y) - 1, True)

        End Select
    End Sub

    ''' <summary>
    ''' Despite their names, xmax and ymax hold the low ends and xmin and ymin the high ends.
    ''' Example: width 200, point at x 50, pressed at x 53 gives an x range of 3..202, keeping the
    ''' point within 0..199. Only the grabbed point bounds the range.
    ''' </summary>
    Private Function DragRectangle(ByVal index As Int32, ByVal offset As PointI) _
    As RectangleI
        Dim r As RectangleI, p As PointF, pint As PointI
        Dim xmin As Int32, xmax As Int32, ymin As Int32, ymax As Int32
        p = m_Controller(index).GetPoint(m_ColorIndex)
        pint = m_ImageMap.WorldToImage(p)
        ' MoveX collapses the y range to the press row; MoveY does the same for x.
        If (m_Gradient.EditorPointAdjustmentMode = Gradient.PointAdjustmentMode.MoveX) Then
            ymax = pint.Y : ymin = pint.Y
        Else
            ymax = 0 : ymin = Me.ClientSize.Height - 1
        End If
        If (m_Gradient.EditorPointAdjustmentMode = Gradient.PointAdjustmentMode.MoveY) Then
            xmax = pint.X : xmin = pint.X
        Else
            xmax = 0 : xmin = Me.ClientSize.Width - 1
        End If
        r = New RectangleI(xmax + offset.X - pint.X, ymax + offset.Y - pint.Y, xmin + offset.X - pint.X, ymin + offset.Y - pint.Y)
        Return r
    End Function

    Private Sub GradientBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        Dim index As Int32, p As GradientPoint, point As PointI

        point = New PointI(e.X, e.Y)

        ' When focus is on the other kind of box, the click only raises both events and changes no
        ' points here.
        If m_IsOpacity <> m_Gradient.OpacityHasFocus Then

            RaiseEvent SelectionChange(Me, New EventArgs())
            RaiseEvent StateChange(Me, New EventArgs())

        ElseIf (m_Gradient.EditorMouseInteractionMode = Gradient.MouseInteractionMode.AddingPoints) Then

            AddControlPoint(point)

        Else

            ' Test for mouse down over control point.

            For index = 0 To m_Controller.ControlPointCount - 1
                ' The first point in index order under the pointer wins; the Return below ends the
                ' search.
                If HitPoint(index, point) Then

                    p = m_Controller(index)

                    ' The comparison is exact, so Ctrl with Shift or Alt behaves like a plain
                    ' click.
                    If (Windows.Forms.Control.ModifierKeys = Keys.Control) Then
                        ' Toggle state of selected point
                        If p.IsSelected Then
                            ' deselected
                            p.IsSelected = False
                        Else
                            m_Controller.ClearCurrentControlPoint()
                            p.IsSelected = True
                            p.IsCurrent = True
                        End If
                    Else
                        ' Clicking an already selected point keeps the whole selection, so a group
                        ' can be dragged by any of its members.
                        If p.IsSelected Then
                            m_Controller.ClearCurrentControlPoint()
                            p.IsCurrent = True
                        Else
                            m_Controller.ClearSelectedControlPoints()
                            p.IsSelected = True
                            p.IsCurrent = True
                        End If
                    End If

                    ' A point toggled off with Ctrl is not made current, so a drag starts only if
                    ' it already was current.
                    If p.IsCurrent Then
                        m_DraggingState = GradientDraggingState.SelectingPoints
                        m_Controller.SetReferencePoints()
                        m_DragStartPoint = point
                        m_DragLastPoint = point
                        m_DragRectangle = DragRectangle(index, m_DragStartPoint)
                    End If

                    ' Ensures that a current point exists whenever something is selected, for
                    ' example after the current point was toggled off.
                    CheckCurrent()

                    RaiseEvent SelectionChange(Me, New EventArgs())
                    RaiseEvent StateChange(Me, New EventArgs())

                    Return

                End If
            Next

            'if we get here, we did not hit a point, so set up the rectangle sweep 
            m_DraggingState = GradientDraggingState.SweepingRectangle
            m_DraggingToggle = (Windows.Forms.Control.ModifierKeys = Keys.Control)
            m_DragStartPoint = point
            ' Start and last are equal, so the first erase in MouseMove has zero size and draws
            ' nothing.
            m_DragLastPoint = point

        End If
    End Sub

    Private Sub GradientBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        Dim point As PointI, rectangle As RectangleI

        point = New PointI(e.X, e.Y)

        Select Case m_DraggingState

            Case GradientDraggingState.SelectingPoints

                ' The move that crosses the threshold only switches state. Points move on the next
                ' move, jumping by the whole offset since the press.
                If (m_DragStartPoint.DistanceTo(point) > DragThreshold) Then
                    m_DraggingState = GradientDraggingState.DraggingPoints
                End If

            Case GradientDraggingState.DraggingPoints

                MovePoints(point)

            Case GradientDraggingState.SweepingRectangle

                ' Reversible frames invert the screen, so redrawing the previous frame erases it
                ' before the new one is drawn.
                rectangle = New RectangleI(m_DragStartPoint, m_DragLastPoint)
                DrawReversibleRectangle(rectangle)

                rectangle = New RectangleI(m_DragStartPoint, point)
                DrawReversibleRectangle(rectangle)

                m_DragLastPoint = point

        End Select

    End Sub

    Private Sub GradientBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        Dim rectangle As RectangleI, index As Int32
        Dim pointI As PointI, p As GradientPoint, point As PointF, xi As Int32, yi As Int32

        Select Case m_DraggingState

            Case GradientDraggingState.SelectingPoints, GradientDraggingState.DraggingPoints

                m_DraggingState = GradientDraggingState.None

            Case GradientDraggingState.SweepingRectangle

                If (Not m_DraggingToggle) Then
                    m_Controller.ClearSelectedControlPoints()
                End If

                ' Uses the last position seen by MouseMove, which is the frame currently on
                ' screen, not the release position.
                rectangle = New RectangleI(m_DragStartPoint, m_DragLastPoint)
                pointI = rectangle.Size

                ' A sweep with no width or height, such as a click on empty space, selects
                ' nothing; without Ctrl it just clears the selection.
                If (pointI.X > 0 AndAlso pointI.Y > 0) Then

                    DrawReversibleRectangle(rectangle)

                    For index = 0 To m_Controller.ControlPointCount - 1
                        p = m_Controller(index)
                        point = p.GetPoint(m_ColorIndex)
                        xi = m_ImageMap.XImage(point.X)
                        yi = m_ImageMap.YImage(point.Y)
                        ' Points are tested by their centre pixel, so a box partly inside the
                        ' frame counts only if its centre is inside.
                        If rectangle.Contains(xi, yi) Then
                            If m_DraggingToggle Then
                                ' ctrl-drag. toggle the selection of
                                ' the points inside the selection rectangle.
                                p.IsSelected = Not p.IsSelected
                                ' Each point toggled on becomes current, so the last such point in
                                ' index order keeps that role.
                                If p.IsSelected Then
                                    m_Controller.ClearCurrentControlPoint()
                                    p.IsCurrent = True
                                End If
                            Else
                                ' This is an "or" selection method
                                p.IsSelected = True
                            End If
                        End If
                    Next

                End If

                CheckCurrent()

                RaiseEvent SelectionChange(Me, New EventArgs())
                RaiseEvent StateChange(Me, New EventArgs())

                m_DraggingState = GradientDraggingState.None

        End Select

    End Sub

    ''' <summary>
    ''' If points are selected but none is current, the first selected point in index order becomes
    ''' current. A current point that is not selected is left as it is.
    ''' </summary>
    Private Sub CheckCurrent()
        Dim index As Int32, p As GradientPoint
        p = m_Controller.LookupCurrentControlPoint()
        If (p Is Nothing AndAlso m_Controller.SelectedControlPointCount() > 0) Then
            For index = 0 To m_Controller.ControlPointCount - 1
                p = m_Controller(index)
                If p.IsSelected Then
                    p.IsCurrent = True
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clips the frame to the image and converts its corner to screen coordinates, because
    ''' DrawReversibleFrame draws on the screen. Drawing the same frame twice restores the screen.
    ''' </summary>
    Private Sub DrawReversibleRectangle(ByVal r As RectangleI)
        Dim pt As Point, r2 As Rectangle

        m_ImageBounds.Clip(r)
        Dim p As PointI = r.Size
        If (p.X > 0 AndAlso p.Y > 0) Then
            pt = PointToScreen(New Point(r.Origin.X, r.Origin.Y))
            r2 = New Rectangle(pt.X, pt.Y, p.X, p.Y)
            ControlPaint.DrawReversibleFrame(r2, Color.Black, FrameStyle.Dashed)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' SweepingRectangle follows a press on empty space. SelectingPoints follows a press on a point
    ''' and lasts until DragThreshold is passed, then DraggingPoints takes over. MouseUp returns
    ''' each of these to None.
    ''' </summary>
    Private Enum GradientDraggingState As Int32
        None
        SweepingRectangle
        SelectingPoints
        DraggingPoints
    End Enum

End Class
