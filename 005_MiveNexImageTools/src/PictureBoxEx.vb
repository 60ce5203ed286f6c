' Extends a picture box so it can show a bitmap built from an ImageRGB grid, save or copy that
' image, and let the user work with either a caller-drawn overlay or a rotatable, resizable zoom
' box dragged over the image. Painting is driven by flags, and the Paint handler checks them in a
' fixed order: zoom box, overlay, a one-shot plain redraw, then a pending bitmap swap queued by
' ResetImageData. The zoom box keeps a center, a scale relative to the control size, and an angle.
' The mouse handlers pick an action on press, update those values while the mouse moves and raise
' ZoomBoxStateChange. Drawing recomputes the cached sine, cosine and handle points, and the hit
' tests and rotations reuse those cached values until the next paint. ShowZoomBox clears the
' overlay first, but ShowOverlay leaves the zoom box alone, so an overlay only appears once the
' box is hidden.
#Region " Namespaces "
Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports MiveNex.Geometry
Imports MiveNex.Utilities
#End Region

Partial Public Class PictureBoxEx

#Region " Constructor "
  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
  End Sub
#End Region

#Region " Property: ImageSize "
  ''' <summary>
  ''' Returns the control's client width and height as a point, not the dimensions of the Image
  ''' itself.
  ''' </summary>
  Public Function ImageSize() As PointI
    Return New PointI(Me.ClientSize.Width, Me.ClientSize.Height)
  End Function
#End Region

#Region " Method: ResetImageData "
  ''' <summary>
  ''' Holds the bitmap queued by ResetImageData until the next plain paint makes it the Image.
  ''' </summary>
  Private m_Bitmap As Bitmap = Nothing
  ''' <summary>
  ''' True while a queued bitmap has not yet been swapped in by HandlePaint.
  ''' </summary>
  Private m_ResetingImage As Boolean = False
  ''' <summary>
  ''' Set when the overlay or zoom box goes away, so the next paint draws the plain image once.
  ''' </summary>
  Private m_RedrawingImage As Boolean = False
  Public Sub ResetImageData(ByVal rgb As ImageRGB(,))
    ' A second call before the swap disposes the earlier queued bitmap, unless that bitmap is
    ' already the displayed Image.
    If m_ResetingImage AndAlso m_Bitmap IsNot Nothing AndAlso m_Bitmap IsNot Me.Image Then
      m_Bitmap.Dispose()
    End If
    ' Passing Nothing queues an empty image, so the swap in HandlePaint sets Image to Nothing.
    If rgb Is Nothing Then
      m_Bitmap = Nothing
    Else
      m_Bitmap = ImageRGB.CreateBitmap(rgb, False)
    End If
    Me.Invalidate()
    ' The invalidate only queues a paint, so setting the flag after it still takes effect before
    ' HandlePaint runs.
    m_ResetingImage = True
  End Sub
#End Region

#Region " Method: CopyImageToClipboard "
  Public Sub CopyImageToClipboard()
    ' Copies the displayed Image, not a bitmap that is still waiting in m_Bitmap.
    Clipboard.SetDataObject(Me.Image)
  End Sub
#End Region

#Region " Method: Reset "
  Public Sub Reset()
    Me.Reset(Cursors.Default)
  End Sub
  ''' <summary>
  ''' Leaves both interactive modes and restores the given cursor.
  ''' </summary>
  Public Sub Reset(ByVal c As Cursor)
    ClearOverlay()
    HideZoomBox()
    Me.Cursor = c
  End Sub
#End Region

#Region " Method: SaveImage "
  ''' <summary>
  ''' Both arguments are ByRef so the caller keeps the chosen folder and format for the next save.
  ''' </summary>
  Public Sub SaveImage(ByRef initialDirectory As String, _
                       ByRef filterIndex As Integer)

    Dim encoders() As ImageCodecInfo = Me.MyEncoders()
    Dim fileDialog As New SaveFileDialog()

    Dim filter As String = ""

    ' MyEncoders returns Nothing when no non-GIF encoder exists, and then no dialog is shown.
    If (encoders Is Nothing) Then
      Return
    End If

    Dim i As Integer
    For i = 0 To encoders.Length - 1
      ' Each entry has the form "description (pattern)|pattern", and the entries are joined with
      ' "|". For example, a JPEG codec whose pattern is "*.JPG;*.JPEG" gives "desc
      ' (*.jpg;*.jpeg)|*.jpg;*.jpeg".
      Dim s As String = String.Format("{0} ({1})|{1}", _
                                      encoders(i).FormatDescription, _
                                      encoders(i).FilenameExtension.ToLower())

      If (i <> 0) Then
        filter = filter & "|"
      End If

      filter = filter & s
    Next i

    fileDialog.Filter = filter
    fileDialog.Title = "Save Image"
    fileDialog.InitialDirectory = initialDirectory
    fileDialog.RestoreDirectory = True
    fileDialog.OverwritePrompt = True
    fileDialog.FilterIndex = filterIndex

    Try
    If (fileDialog.ShowDialog(Me) = DialogResult.OK) Then
      ' FilterIndex counts from 1, and the filter entries follow the encoder array order, so index
      ' minus one picks the codec.
      Dim ienc As ImageCodecInfo = encoders(fileDialog.FilterIndex - 1)

      Using eparams As New EncoderParameters(2)
      ' Asks for full quality and 24-bit color. Encoders that ignore these parameters still save
      ' the image.
      eparams.Param(0) = New EncoderParameter(Encoder.Quality, 100L)
      eparams.Param(1) = New EncoderParameter(Encoder.ColorDepth, 24L)

      Dim filename As String = fileDialog.FileName
      Dim dir As String = CommonTools.Directory(filename)
      If (dir IsNot Nothing) Then
        initialDirectory = dir
      End If
      filterIndex = fileDialog.FilterIndex

      Me.Image.Save(filename, ienc, eparams)
      End Using
    End If

    Finally
    fileDialog.Dispose()
    End Try
  End Sub
  ''' <summary>
  ''' Uses two passes over the system encoders: the first counts the non-GIF codecs so the array can
  ''' be sized exactly, and the second fills it in the original order.
  ''' </summary>
  Private Function MyEncoders() As ImageCodecInfo()
    Dim encoders() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()

    Dim count As Integer = 0
    Dim i As Integer
    For i = 0 To encoders.Length - 1
      If (Not (encoders(i).FormatID.Equals(ImageFormat.Gif.Guid))) Then
        count = count + 1
      End If
    Next i

    If (count = 0) Then
      Return Nothing
    End If

    Dim encoderList(count - 1) As ImageCodecInfo
    count = 0

    For i = 0 To encoders.Length - 1
      If (Not (encoders(i).FormatID.Equals(ImageFormat.Gif.Guid))) Then
        encoderList(count) = encoders(i)
        count = count + 1
      End If
    Next i

    Return encoderList
  End Function

#End Region

#Region " Overlay and Zoom Box "

#Region " Overlay "
  ''' <summary>
  ''' While set, and while the zoom box is hidden, each paint draws the image and then raises
  ''' DrawOverlay so the handler can draw on top.
  ''' </summary>
  Private m_OverlayVisible As Boolean = False
  Public Event DrawOverlay(ByVal sender As Object, ByVal e As PaintEventArgs)
  Public Sub ShowOverlay()
    m_OverlayVisible = True
    Me.Invalidate()
  End Sub
  ''' <summary>
  ''' Does nothing if no overlay is shown. Otherwise it queues one plain redraw so the overlay
  ''' graphics are painted over.
  ''' </summary>
  Public Sub ClearOverlay()
    If (m_OverlayVisible) Then
      m_OverlayVisible = False
      m_RedrawingImage = True
      Me.Cursor = Cursors.Default
      Me.Invalidate()
    End If
  End Sub
#End Region

#Region " Zoom Box "

#Region " Class Data "
  ''' <summary>
  ''' Serves both as the number of handles (eight) and as the handle square's side in pixels. The
  ''' margins and grid threshold are multiples of it.
  ''' </summary>
  Private Const m_ZoomBoxHandleDimension As Integer = 8
  Public Event ZoomBoxStateChange(ByVal sender As Object, ByVal e As EventArgs)

  ''' <summary>
  ''' The center is in control pixels, the scale is a fraction of the control size, and the angle is
  ''' in radians.
  ''' </summary>
  Private m_ZoomBoxCenter As PointI
  Private m_ZoomBoxScale As Double
  Private m_ZoomBoxAngle As Double
  Private m_ZoomBoxVisible As Boolean = False

  ' state--updated only when zoom box parameters change
  Private m_ZoomBoxCosAngle As Double
  ''' <summary>
  ''' These cached values are valid only after the last DrawZoomBox. The mouse-handling code reads
  ''' them without recomputing.
  ''' </summary>
  Private m_ZoomBoxSinAngle As Double
  Private m_ZoomBoxSize As PointI
  ''' <summary>
  ''' Screen positions of the eight handles: 0 upper left, 1 top middle, 2 upper right, 3 right
  ''' middle, 4 lower right, 5 bottom middle, 6 lower left and 7 left middle, all in the box's own
  ''' frame.
  ''' </summary>
  Private m_ZoomBoxHandlePoint(m_ZoomBoxHandleDimension - 1) As PointI

  ' state--transient
  Private m_ZoomBoxCenterOffset As PointI
  ''' <summary>
  ''' Filled on mouse down and read while the mouse moves: the grab offset, the angle at the press
  ''' point and at the start, the dragged handle, its opposite point, and whether Shift held the
  ''' center fixed.
  ''' </summary>
  Private m_ZoomBoxAngleOffset As Double
  Private m_ZoomBoxAngleStart As Double
  Private m_ZoomBoxHandle As Integer = 0
  Private m_ZoomBoxOppositePoint As PointI
  Private m_ZoomBoxFixedCenter As Boolean

  ' actions
  Private m_ZoomBoxAction As ZoomBoxAction = ZoomBoxAction.Idle

  ' assets
  Private m_ZoomBoxRotate1Cursor As New Cursor(Me.GetType, "Rotate1.cur")
  ''' <summary>
  ''' Each cursor is loaded from a resource stored beside this type, one for each quadrant around
  ''' the box center.
  ''' </summary>
  Private m_ZoomBoxRotate2Cursor As New Cursor(Me.GetType, "Rotate2.cur")
  Private m_ZoomBoxRotate3Cursor As New Cursor(Me.GetType, "Rotate3.cur")
  Private m_ZoomBoxRotate4Cursor As New Cursor(Me.GetType, "Rotate4.cur")
#End Region

#Region " Local Structures and Enumerations "
  ' actions
  Private Enum ZoomBoxAction
    Idle
    Moving
    Sizing
    Rotating
  End Enum
#End Region

#Region " Zoom Box Properties and Methods "
  <Browsable(False)> _
  Public ReadOnly Property ZoomBoxCenter() As PointI
    Get
      Return m_ZoomBoxCenter
    End Get
  End Property
  <Browsable(False)> _
  Public ReadOnly Property ZoomBoxScale() As Double
    Get
      Return m_ZoomBoxScale
    End Get
  End Property
  <Browsable(False)> _
  Public ReadOnly Property ZoomBoxAngle() As Double
    Get
      Return m_ZoomBoxAngle
    End Get
  End Property

  ''' <summary>
  ''' Shows the zoom box centered on the image at half its size, unrotated.
  ''' </summary>
  Public Sub ShowZoomBox()
    ClearOverlay()
    ' Uses the full Size, not ClientSize, so the box is centered in the control's outer area.
    m_ZoomBoxCenter = New PointI(Me.Size.Width \ 2, Me.Size.Height \ 2)
    m_ZoomBoxScale = 0.5
    m_ZoomBoxAngle = 0
    m_ZoomBoxAction = ZoomBoxAction.Idle
    m_ZoomBoxVisible = True
    Me.Invalidate()
  End Sub

  Public Sub HideZoomBox()
    If (m_ZoomBoxVisible) Then
      m_ZoomBoxVisible = False
      m_RedrawingImage = True
      Me.Cursor = Cursors.Default
      Me.Invalidate()
    End If
  End Sub
#End Region

#Region " Zoom Box Drawing "
  ''' <summary>
  ''' Recomputes the cached sine and cosine, the box size (the control size times the scale) and
  ''' the eight handle points, numbered clockwise from the upper left corner in the box's frame.
  ''' </summary>
  Private Sub UpdateZoomBoxData()
    m_ZoomBoxCosAngle = Math.Cos(m_ZoomBoxAngle)
    m_ZoomBoxSinAngle = Math.Sin(m_ZoomBoxAngle)
    ' Example: on a 400x300 control at scale 0.5, the box is 200x150. With the center at (200,150)
    ' and angle 0, handle 0 lands at (100,75).
    m_ZoomBoxSize = New PointI(CInt(m_ZoomBoxScale * Me.Size.Width), CInt(m_ZoomBoxScale * Me.Size.Height))
    Dim dx() As Integer = {-1, 0, 1, 1, 1, 0, -1, -1}
    Dim dy() As Integer = {-1, -1, -1, 0, 1, 1, 1, 0}
    Dim i As Integer
    For i = 0 To m_ZoomBoxHandleDimension - 1
      ' Places the handle on the unrotated box, then turns it by the angle about the center.
      ' Integer division halves the size, so odd sizes lose a pixel.
      Dim p As New PointI(m_ZoomBoxCenter.X + dx(i) * m_ZoomBoxSize.X \ 2, m_ZoomBoxCenter.Y + dy(i) * m_ZoomBoxSize.Y \ 2)
      m_ZoomBoxHandlePoint(i) = Me.RotatePointAboutZoomBoxCenter(p, False)
    Next i
  End Sub

  ''' <summary>
  ''' Draws the image, dims everything outside the rotated box, outlines the box, optionally draws a
  ''' grid, and then draws the handles. It must run before any hit test, because it refreshes the
  ''' cached geometry.
  ''' </summary>
  Private Sub DrawZoomBox(ByVal gr As Graphics)

    ' update zoom box state--make sure trig functions are not
    ' computed repeatedly
    UpdateZoomBoxData()

    Dim i As Integer

    ' copy handle corners to a point array needed by "DrawPolygon"
    Dim handleCorner(m_ZoomBoxHandleDimension - 1) As Point
    For i = 0 To m_ZoomBoxHandleDimension - 1
      handleCorner(i).X = m_ZoomBoxHandlePoint(i).X
      handleCorner(i).Y = m_ZoomBoxHandlePoint(i).Y
    Next i

    ' draw image
    gr.DrawImageUnscaled(Me.Image, 0, 0)

    ' draw overlay outside zoom box
    Dim gpOverlay As New GraphicsPath(FillMode.Alternate)
    gpOverlay.StartFigure()
    gpOverlay.AddRectangle(New Rectangle(0, 0, Me.Size.Width, Me.Size.Height))
    gpOverlay.StartFigure()
    gpOverlay.AddPolygon(handleCorner)
    gpOverlay.CloseFigure()
    gr.FillPath(m_GrayBrush, gpOverlay)
    gpOverlay.Dispose()

    ' set smoothing (anti-aliasing)
    gr.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

    ' draw zoom box
    gr.DrawPolygon(System.Drawing.Pens.White, handleCorner)

    ' optionally draw grid inside zoom box
    If GlobalState.ZoomBoxGrid Then
      ' Each grid line is drawn twice, once in translucent white and once in dashed translucent
      ' black, so it stays visible on both light and dark images.
      Dim penGrid As New Pen(m_WhiteBrush)
      Dim newBrush As Brush

      ' following points are set so angle of center line is between 0 and 90 deg
      ' dX1,dY1-dX2,dY2 is a  u = 1 line (the reference line)
      ' dX0,dY0-dX2,dY2 is a angle(u) = 0 line (to determine mirror image about reference line)
      Dim dX0 As Integer = handleCorner(0).X
      Dim dY0 As Integer = handleCorner(0).Y
      Dim dX1 As Integer = handleCorner(2).X
      Dim dY1 As Integer = handleCorner(2).Y
      Dim dX2 As Integer = handleCorner(4).X
      Dim dY2 As Integer = handleCorner(4).Y
      Dim dX3 As Integer = handleCorner(6).X
      Dim dY3 As Integer = handleCorner(6).Y

      ' determine if grid lines should be drawn
      Dim fDrawInternalGrid As Boolean = _
                If((dX0 - dX1) * (dX0 - dX1) + _
                   (dY0 - dY1) * (dY0 - dY1) <= (6 * m_ZoomBoxHandleDimension) * (6 * m_ZoomBoxHandleDimension) OrElse _
                   (dX0 - dX3) * (dX0 - dX3) + _
                   (dY0 - dY3) * (dY0 - dY3) <= (6 * m_ZoomBoxHandleDimension) * (6 * m_ZoomBoxHandleDimension), 0, 1)

      ' draw outer lines
      gr.DrawLine(penGrid, handleCorner(1), handleCorner(5))
      gr.DrawLine(penGrid, handleCorner(3), handleCorner(7))

      ' draw 4 interstitial grid lines
      If fDrawInternalGrid = True Then

        Dim p0, p1 As Point

        newBrush = m_WhiteBrushPale
        penGrid.Brush = newBrush

        ' Joins the points one third along the top edge and one third along the bottom edge. The
        ' next line does the same at two thirds, and the pair after it divides the left and right
        ' edges the same way.
        p0.X = CInt(dX0 + (dX1 - dX0) / 3)
        p0.Y = CInt(dY0 + (dY1 - dY0) / 3)
        p1.X = CInt(dX3 + (dX2 - dX3) / 3)
        p1.Y = CInt(dY3 + (dY2 - dY3) / 3)
        gr.DrawLine(penGrid, p0, p1)

        p0.X = CInt(dX0 + 2 * (dX1 - dX0) / 3)
        p0.Y = CInt(dY0 + 2 * (dY1 - dY0) / 3)
        p1.X = CInt(dX3 + 2 * (dX2 - dX3) / 3)
        p1.Y = CInt(dY3 + 2 * (dY2 - dY3) / 3)
        gr.DrawLine(penGrid, p0, p1)

        p0.X = CInt(dX0 + (dX3 - dX0) / 3)
        p0.Y = CInt(dY0 + (dY3 - dY0) / 3)
        p1.X = CInt(dX1 + (dX2 - dX1) / 3)
        p1.Y = CInt(dY1 + (dY2 - dY1) / 3)
        gr.DrawLine(penGrid, p0, p1)

        p0.X = CInt(dX0 + 2 * (dX3 - dX0) / 3)
        p0.Y = CInt(dY0 + 2 * (dY3 - dY0) / 3)
        p1.X = CInt(dX1 + 2 * (dX2 - dX1) / 3)
        p1.Y = CInt(dY1 + 2 * (dY2 - dY1) / 3)
        gr.DrawLine(penGrid, p0, p1)
      End If

      ' draw outer lines
      newBrush = m_BlackBrush
      penGrid.Brush = newBrush
      penGrid.DashStyle = Drawing2D.DashStyle.Dash
      gr.DrawLine(penGrid, handleCorner(1), handleCorner(5))
      gr.DrawLine(penGrid, handleCorner(3), handleCorner(7))

      ' draw 4 interstitial grid lines
      If fDrawInternalGrid = True Then

        Dim p0, p1 As Point

        newBrush = m_BlackBrushPale
        penGrid.Brush = newBrush

        ' Repeats the same four third-lines in pale black over the white ones.
        p0.X = CInt(dX0 + (dX1 - dX0) / 3)
        p0.Y = CInt(dY0 + (dY1 - dY0) / 3)
        p1.X = CInt(dX3 + (dX2 - dX3) / 3)
        p1.Y = CInt(dY3 + (dY2 - dY3) / 3)
        gr.DrawLine(penGrid, p0, p1)

        p0.X = CInt(dX0 + 2 * (dX1 - dX0) / 3)
        p0.Y = CInt(dY0 + 2 * (dY1 - dY0) / 3)
        p1.X = CInt(dX3 + 2 * (dX2 - dX3) / 3)
        p1.Y = CInt(dY3 + 2 * (dY2 - dY3) / 3)
        gr.DrawLine(penGrid, p0, p1)

        p0.X = CInt(dX0 + (dX3 - dX0) / 3)
        p0.Y = CInt(dY0 + (dY3 - dY0) / 3)
        p1.X = CInt(dX1 + (dX2 - dX1) / 3)
        p1.Y = CInt(dY1 + (dY2 - dY1) / 3)
        gr.DrawLine(penGrid, p0, p1)

        p0.X = CInt(dX0 + 2 * (dX3 - dX0) / 3)
        p0.Y = CInt(dY0 + 2 * (dY3 - dY0) / 3)
        p1.X = CInt(dX1 + 2 * (dX2 - dX1) / 3)
        p1.Y = CInt(dY1 + 2 * (dY2 - dY1) / 3)
        gr.DrawLine(penGrid, p0, p1)
      End If

      ' destroy Pen
      penGrid.Dispose()
    End If


    ' draw handles
    Dim handleRect(m_ZoomBoxHandleDimension - 1) As Rectangle
    For i = 0 To m_ZoomBoxHandleDimension - 1
      ' Each handle square is 8 pixels wide and centered on its handle point.
      handleRect(i) = ZoomBoxHandleRectangle(m_ZoomBoxHandlePoint(i))
    Next i
    gr.FillRectangles(Brushes.White, handleRect)
    gr.DrawRectangles(Pens.Black, handleRect)

    ' highlight special handle 1: reference vector
    gr.FillRectangle(Brushes.Black, handleRect(1))
    gr.DrawRectangle(Pens.White, handleRect(1))

  End Sub
#End Region

#Region " Zoom Box Movement "
  ''' <summary>
  ''' Resizes the box from the dragged handle p against the opposite point. Both points are turned
  ''' back into the box's unrotated frame, the size is clipped, and the other coordinate is reset so
  ''' the box keeps the control's aspect ratio.
  ''' </summary>
  Private Sub AdjustZoomBoxHandle(ByVal p As PointI)

    ' if "shift" is pressed then fix center and don't recompute it
    If (m_ZoomBoxFixedCenter) Then
      ' With Shift held, the opposite point is the mirror of p through the center, so the box
      ' grows or shrinks evenly around the unchanged center.
      m_ZoomBoxOppositePoint.X = 2 * m_ZoomBoxCenter.X - p.X
      m_ZoomBoxOppositePoint.Y = 2 * m_ZoomBoxCenter.Y - p.Y
    End If

    ' clip handle position to keep shape reasonable as a zoom box

    ' q is the fixed point (handle opposite handle being adjusted)
    ' p is the variable point in the display (non-rotated) rectangle
    Dim q As PointI = Me.RotatePointAboutZoomBoxCenter(m_ZoomBoxOppositePoint, True)
    p = Me.RotatePointAboutZoomBoxCenter(p, True)

    ' Keeps the dragged handle at least 24 pixels (three handle widths) on its own side of the
    ' fixed point, so the box cannot collapse or flip.
    Dim dMargin As Integer = 3 * m_ZoomBoxHandleDimension ' clipping margin
    Select Case m_ZoomBoxHandle

      Case 0 ' UL
        If (p.X > q.X - dMargin) Then p.X = q.X - dMargin
        If (p.Y > q.Y - dMargin) Then p.Y = q.Y - dMargin

      Case 1 ' U
        If (p.Y > q.Y - dMargin) Then p.Y = q.Y - dMargin

      Case 2 ' UR
        If (p.X < q.X + dMargin) Then p.X = q.X + dMargin
        If (p.Y > q.Y - dMargin) Then p.Y = q.Y - dMargin

      Case 3 ' R
        If (p.X < q.X + dMargin) Then p.X = q.X + dMargin

      Case 4 ' LR
        If (p.X < q.X + dMargin) Then p.X = q.X + dMargin
        If (p.Y < q.Y + dMargin) Then p.Y = q.Y + dMargin

      Case 5 ' L
        If (p.Y < q.Y + dMargin) Then p.Y = q.Y + dMargin

      Case 6 ' LL
        If (p.X > q.X - dMargin) Then p.X = q.X - dMargin
        If (p.Y < q.Y + dMargin) Then p.Y = q.Y + dMargin

      Case 7 ' T
        If (p.X > q.X - dMargin) Then p.X = q.X - dMargin

    End Select

    ' now handle is clipped, compute new zoombox parameters

    ' compute width and height of rectangle
    Dim dW As Double = CDbl(Math.Abs(p.X - q.X)) / CDbl(Me.Size.Width)
    Dim dH As Double = CDbl(Math.Abs(p.Y - q.Y)) / CDbl(Me.Size.Height)

    ' adjust length of vector
    Select Case m_ZoomBoxHandle
      Case 0 ' corner case
        ' The corner that needs the larger scale wins, and the other coordinate is recomputed.
        ' Example on a 400x300 control with q=(100,75) and p=(350,200) for handle 4: dW=0.625 and
        ' dH≈0.417, so the scale becomes 0.625 and p.Y becomes CInt(262.5), which rounds to 262.
        If (dW > dH) Then
          m_ZoomBoxScale = dW
          p.Y = CInt(q.Y - m_ZoomBoxScale * CDbl(Me.Size.Height))
        Else
          m_ZoomBoxScale = dH
          p.X = CInt(q.X - m_ZoomBoxScale * CDbl(Me.Size.Width))
        End If

      Case 2 ' corner case
        If (dW > dH) Then
          m_ZoomBoxScale = dW
          p.Y = CInt(q.Y - m_ZoomBoxScale * CDbl(Me.Size.Height))
        Else
          m_ZoomBoxScale = dH
          p.X = CInt(q.X + m_ZoomBoxScale * CDbl(Me.Size.Width))
        End If

      Case 4 ' corner case
        If (dW > dH) Then
          m_ZoomBoxScale = dW
          p.Y = CInt(q.Y + m_ZoomBoxScale * CDbl(Me.Size.Height))
        Else
          m_ZoomBoxScale = dH
          p.X = CInt(q.X + m_ZoomBoxScale * CDbl(Me.Size.Width))
        End If

      Case 6 ' corner case
        If (dW > dH) Then
          m_ZoomBoxScale = dW
          p.Y = CInt(q.Y + m_ZoomBoxScale * CDbl(Me.Size.Height))
        Else
          m_ZoomBoxScale = dH
          p.X = CInt(q.X - m_ZoomBoxScale * CDbl(Me.Size.Width))
        End If

      ' Edge handles set the scale from one dimension only and line p up with q on the other axis.
      Case 1 ' U
        If p.Y > q.Y - dMargin Then p.Y = q.Y - dMargin
        m_ZoomBoxScale = dH
        p.X = q.X

      Case 3 ' Right case
        If p.X < q.X + dMargin Then p.X = q.X + dMargin
        m_ZoomBoxScale = dW
        p.Y = q.Y

      Case 5 ' Left case
        If (p.Y < q.Y + dMargin) Then p.Y = q.Y + dMargin
        m_ZoomBoxScale = dH
        p.X = q.X

      Case 7 ' Top case
        If p.X > q.X - dMargin Then p.X = q.X - dMargin
        m_ZoomBoxScale = dW
        p.Y = q.Y
    End Select

    ' update center
    If m_ZoomBoxFixedCenter = False Then
      ' The new center is the midpoint of p and q in the unrotated frame, turned back to screen
      ' coordinates about the old center.
      Dim pCenter As New PointI((p.X + q.X) \ 2, (p.Y + q.Y) \ 2)
      m_ZoomBoxCenter = Me.RotatePointAboutZoomBoxCenter(pCenter, False)
    End If

  End Sub
  Private Sub AdjustZoomBoxCenter(ByVal p As PointI)
    ' Adds the offset taken at mouse down, so the box moves with the pointer without jumping its
    ' center to the pointer.
    m_ZoomBoxCenter.X = p.X + m_ZoomBoxCenterOffset.X
    m_ZoomBoxCenter.Y = p.Y + m_ZoomBoxCenterOffset.Y
  End Sub
  Private Sub AdjustZoomBoxAngle(ByVal p As PointI)
    ' The box angle changes by the difference between the pointer angle at the press and now.
    ' Example: starting at 0, a press right of center gives an offset of π/2. Dragging to directly
    ' below gives 0, so the angle becomes π/2.
    Dim dTheta As Double = ZoomBoxAngleAtPoint(p)

    Me.m_ZoomBoxAngle = Me.NormalizedAngle(m_ZoomBoxAngleStart _
                                      + m_ZoomBoxAngleOffset _
                                      - dTheta)

    ' snap to natural angles
    If (Math.Abs(m_ZoomBoxAngle - 0) < (Math.PI / 90)) Then m_ZoomBoxAngle = 0
    If (Math.Abs(m_ZoomBoxAngle - (Math.PI / 2)) < (Math.PI / 90)) Then m_ZoomBoxAngle = CDbl(Math.PI / 2)
    If (Math.Abs(m_ZoomBoxAngle - (-Math.PI / 2)) < (Math.PI / 90)) Then m_ZoomBoxAngle = -CDbl(Math.PI / 2)
    If (Math.Abs(m_ZoomBoxAngle - Math.PI) < (Math.PI / 90)) OrElse (Math.Abs(m_ZoomBoxAngle - (-Math.PI)) < (Math.PI / 90)) Then m_ZoomBoxAngle = Math.PI
  End Sub
  ''' <summary>
  ''' Uses the cached sine and cosine. With False it turns a point from the box frame onto the
  ''' screen; with True it applies the inverse. Example: at angle π/2 with False, an offset of
  ''' (10,0) from the center becomes (0,10). Each call rounds to whole pixels.
  ''' </summary>
  Private Function RotatePointAboutZoomBoxCenter(ByVal p As PointI, _
                                         ByVal fClockwise As Boolean) As PointI

    Dim dSign As Double = 1.0
    If fClockwise Then
      dSign = -1.0
    End If

    p.Subtract(m_ZoomBoxCenter)
    p = New PointI(CInt(p.X * m_ZoomBoxCosAngle - (p.Y * m_ZoomBoxSinAngle * dSign)), _
                   CInt(p.Y * m_ZoomBoxCosAngle + (p.X * m_ZoomBoxSinAngle * dSign)))
    p.Add(m_ZoomBoxCenter)

    Return p
  End Function
  Private Function ZoomBoxAngleAtPoint(ByVal p As PointI) As Double
    ' The arguments are passed in x, y order, so the result is measured from the +Y axis: a point
    ' below the center gives 0, and a point to the right gives π/2.
    Return (Math.Atan2(p.X - m_ZoomBoxCenter.X, p.Y - m_ZoomBoxCenter.Y))
  End Function
#End Region

#Region " Zoom Box Handles "
  Private Function ZoomBoxHandleRectangle(ByVal p As PointI) As Rectangle
    ' Moves the point back by half of the 8-pixel side so the square is centered on it.
    p.Subtract(4, 4)
    Return New Rectangle(p.X, p.Y, m_ZoomBoxHandleDimension, m_ZoomBoxHandleDimension)
  End Function
  Private Function ZoomBoxHandleAtPoint(ByVal p As PointI) As Integer

    Dim i As Integer
    For i = 0 To m_ZoomBoxHandleDimension - 1
      ' Uses a tolerance of 8 pixels on each axis, which is wider than the drawn square. When
      ' handles overlap on a small box, the lowest index wins.
      If ((Math.Abs(p.X - m_ZoomBoxHandlePoint(i).X) <= m_ZoomBoxHandleDimension) AndAlso _
         (Math.Abs(p.Y - m_ZoomBoxHandlePoint(i).Y) <= m_ZoomBoxHandleDimension)) Then
        Return i
      End If
    Next i

    Return -1
  End Function
  ''' <summary>
  ''' Turns the point into the box frame and compares it with half the cached size. Points exactly
  ''' on the edge count as inside.
  ''' </summary>
  Private Function ZoomBoxContainsPoint(ByVal p As PointI) As Boolean

    ' projection of point onto basis vectors
    p = Me.RotatePointAboutZoomBoxCenter(p, True)

    ' boundary check
    If ((Math.Abs(p.X - m_ZoomBoxCenter.X) > m_ZoomBoxSize.X \ 2) OrElse _
        (Math.Abs(p.Y - m_ZoomBoxCenter.Y) > m_ZoomBoxSize.Y \ 2)) Then

      Return False

    End If

    Return True

  End Function
  Private Function OppositeZoomBoxHandle(ByVal h As Integer) As Integer
    ' Adds four and wraps, so each handle pairs with the one across the box: 0↔4, 1↔5, 2↔6, 3↔7.
    Dim iHandle As Integer = h + (m_ZoomBoxHandleDimension \ 2)
    If iHandle >= m_ZoomBoxHandleDimension Then iHandle = iHandle - m_ZoomBoxHandleDimension
    Return iHandle
  End Function
  Private Function ZoomBoxRotateCursor(ByVal p As PointI) As Cursor
    ' Picks the cursor by screen quadrant around the center, independent of the box angle.
    If (p.X < m_ZoomBoxCenter.X) Then
      If (p.Y < m_ZoomBoxCenter.Y) Then
        Return m_ZoomBoxRotate2Cursor
      Else
        Return m_ZoomBoxRotate3Cursor
      End If
    Else
      If (p.Y < m_ZoomBoxCenter.Y) Then
        Return m_ZoomBoxRotate1Cursor
      Else
        Return m_ZoomBoxRotate4Cursor
      End If
    End If
  End Function
  ''' <summary>
  ''' The result matches the action a press would start: Hand over a handle, SizeAll inside the box
  ''' (moving), and a rotate cursor outside it.
  ''' </summary>
  Private Function ZoomBoxCursor(ByVal p As PointI) As Cursor
    If (Me.ZoomBoxHandleAtPoint(p) < 0) Then
      If (Me.ZoomBoxContainsPoint(p)) Then
        Return Cursors.SizeAll
      Else
        Return Me.ZoomBoxRotateCursor(p)
      End If
    Else
      Return Cursors.Hand
    End If
  End Function
#End Region

  ''' <summary>
  ''' Clamps into the range 0 to Size minus 1 on each axis, so dragging outside the control cannot
  ''' push the box geometry past its edges.
  ''' </summary>
  Private Function ClipToBounds(ByVal p As PointI) As PointI
    If (p.X < 0) Then
      p.X = 0
    ElseIf (p.X > Me.Size.Width - 1) Then
      p.X = Me.Size.Width - 1
    End If
    If (p.Y < 0) Then
      p.Y = 0
    ElseIf (p.Y > Me.Size.Height - 1) Then
      p.Y = Me.Size.Height - 1
    End If

    Return p
  End Function
  Private Function NormalizedAngle(ByVal angle As Double) As Double
    Dim dA As Double = angle
    ' Brings the angle into (-π, π] by whole turns. For example, 3π/2 becomes -π/2.
    While (dA <= -Math.PI)
      dA = dA + (2 * Math.PI)
    End While
    While (dA > Math.PI)
      dA = dA - (2 * Math.PI)
    End While

    Return dA
  End Function

#Region " Zoom Box Mouse Handlers "
  Private Sub HandleMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseDown
    If (m_ZoomBoxVisible) Then
      Dim p As New PointI(e.X, e.Y)
      Dim handle As Integer = Me.ZoomBoxHandleAtPoint(p)

      ' Outside any handle, a press inside the box starts a move and a press outside starts a
      ' rotation. Each records the reference values that the move handler needs.
      If (handle < 0) Then
        ' determine if you are moving or rotating
        If (Me.ZoomBoxContainsPoint(p)) Then
          m_ZoomBoxAction = ZoomBoxAction.Moving
          m_ZoomBoxCenterOffset.X = m_ZoomBoxCenter.X - p.X
          m_ZoomBoxCenterOffset.Y = m_ZoomBoxCenter.Y - p.Y
        Else
          m_ZoomBoxAction = ZoomBoxAction.Rotating
          m_ZoomBoxAngleStart = m_ZoomBoxAngle
          m_ZoomBoxAngleOffset = ZoomBoxAngleAtPoint(p)
        End If
      Else
        ' you are sizing the box
        m_ZoomBoxAction = ZoomBoxAction.Sizing
        m_ZoomBoxHandle = handle
        ' Stores the opposite handle's screen position, which stays fixed for the whole drag
        ' unless Shift mirrors it on each move.
        m_ZoomBoxOppositePoint = m_ZoomBoxHandlePoint(OppositeZoomBoxHandle(handle))
        ' The Shift state is read once at the press and kept for the whole drag.
        m_ZoomBoxFixedCenter = ((Control.ModifierKeys And Keys.Shift) = Keys.Shift)
      End If
    End If
  End Sub
  Private Sub HandleMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove
    If (m_ZoomBoxVisible) Then
      ' Only mouse moves are clamped to the control; presses and releases use the raw position.
      Dim p As PointI = Me.ClipToBounds(New PointI(e.X, e.Y))

      Select Case (m_ZoomBoxAction)

        Case ZoomBoxAction.Idle
          ' While no action is active, only the cursor is updated. The event and repaint are
          ' skipped because the box does not change.
          Me.Cursor = Me.ZoomBoxCursor(p)
          Return

        Case ZoomBoxAction.Moving
          Me.AdjustZoomBoxCenter(p)

        Case ZoomBoxAction.Rotating
          Me.Cursor = Me.ZoomBoxRotateCursor(p)
          Me.AdjustZoomBoxAngle(p)

        Case ZoomBoxAction.Sizing
          Me.AdjustZoomBoxHandle(p)

      End Select

      ' Fires after every move, size or rotate step, before the repaint, so listeners can read
      ' ZoomBoxCenter, ZoomBoxScale and ZoomBoxAngle.
      RaiseEvent ZoomBoxStateChange(Me, New System.EventArgs)
      Me.Invalidate()
    End If
  End Sub
  Private Sub HandleMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp
    If (m_ZoomBoxVisible) Then
      Dim p As PointI = New PointI(e.X, e.Y)
      m_ZoomBoxAction = ZoomBoxAction.Idle
      ' Ends any drag and sets the cursor for what a new press at this spot would do.
      Me.Cursor = Me.ZoomBoxCursor(p)
    End If
  End Sub
#End Region

#End Region

  Private Sub HandlePaint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
    If (m_ZoomBoxVisible) Then
      ' The zoom box takes priority, so the overlay, redraw and swap flags all wait until it is
      ' hidden.
      Me.DrawZoomBox(e.Graphics)
    Else
      If (m_OverlayVisible) Then
        e.Graphics.DrawImageUnscaled(Me.Image, 0, 0)
        RaiseEvent DrawOverlay(sender, e)
      Else
        ' Draws the plain image once after the overlay or zoom box is removed, then clears the
        ' flag.
        If (m_RedrawingImage) Then
          m_RedrawingImage = False
          e.Graphics.DrawImageUnscaled(Me.Image, 0, 0)
        Else
          ' Swaps in the queued bitmap and disposes the replaced image unless it is the same
          ' object. The handler draws nothing itself in this branch.
          If (m_ResetingImage) Then
            m_ResetingImage = False
            Dim oldImage As Image = Me.Image
            Me.Image = m_Bitmap
            If oldImage IsNot Nothing AndAlso oldImage IsNot m_Bitmap Then
              oldImage.Dispose()
            End If
          End If
        End If
      End If
    End If
  End Sub

#End Region

#Region " Class Data "
  ''' <summary>
  ''' These brushes are shared by all instances. The 128 and 48 alpha values give the strong and
  ''' pale translucent strokes of the grid and the dimming outside the box.
  ''' </summary>
  Private Shared m_WhiteBrush As New SolidBrush(Color.FromArgb(128, 255, 255, 255))
  Private Shared m_BlackBrush As New SolidBrush(Color.FromArgb(128, 0, 0, 0))
  Private Shared m_WhiteBrushPale As New SolidBrush(Color.FromArgb(48, 255, 255, 255))
  Private Shared m_BlackBrushPale As New SolidBrush(Color.FromArgb(48, 0, 0, 0))
  Private Shared m_GrayBrush As New SolidBrush(Color.FromArgb(128, 64, 64, 64))
#End Region

End Class
