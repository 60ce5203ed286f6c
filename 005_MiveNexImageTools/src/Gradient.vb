' Models a named color gradient as two GradientController objects, one for RGB and one for
' opacity, and turns them into sampled arrays and a preview image. ComputeRGB and ComputeOpacity
' sample each controller through UpdateGradient and ApplyGradient, which linearly fill a per-index
' array. When the gradient is not cyclic, they then pin the ends to the first and last control
' points. Resize must run before ResetImage, which blends the sampled colors over an 8-pixel
' two-shade checkerboard into Image and raises ImageChanged. Solidify and FillColorMap give the
' same sampling as byte color tables of any length, and Load and Save keep the title and both
' controllers in a fixed order.
#Region " Imports "

Imports MiveNex.Geometry
Imports MiveNex.Utilities.XMLTools

#End Region

Public Class Gradient
    Implements ICloneable, IComparable

#Region " Constants and variables "

    ''' <summary>
    ''' Shared by every Gradient instance, so copy and paste between gradients go through this one
    ''' clipboard.
    ''' </summary>
    Public Shared Clipboard As New Utilities.ObjectClipboard()

    ''' <summary>
    ''' Editor setting exposed by EditorPointAdjustmentMode; this class only stores it, defaulting
    ''' to MoveY.
    ''' </summary>
    Public Enum PointAdjustmentMode As Integer
        MoveXY
        MoveX
        MoveY
    End Enum

    Public Enum MouseInteractionMode As Integer
        SelectingOrAdjustingPoints
        AddingPoints
    End Enum

    Public Const ElementName As String = "Gradient"

    ''' <summary>
    ''' Filled by Solidify; each entry's Alpha is 255, and its opacity is kept apart in OpacityArray
    ''' at the same index.
    ''' </summary>
    Public ColorArray As ImageRGB()
    Public OpacityArray As Single()

    ''' <summary>
    ''' Checker cell width in pixels; ResetImage finds cell boundaries with x And (size - 1), which
    ''' only works while this stays a power of two.
    ''' </summary>
    Private Const TransparentBoxSize As Integer = 8
    ''' <summary>
    ''' Background shades for the two checker cells: the uncovered part of each pixel is scaled by 1
    ''' for the light cell and by 0.8 for the darker one.
    ''' </summary>
    Private Const ColorScaleFactorBox1 As Single = 1
    Private Const ColorScaleFactorBox2 As Single = 0.8F
    ''' <summary>
    ''' Preview image indexed (y, x); m_Image1 and m_Image2 are one-row buffers holding the two
    ''' opposite checker phases that ResetImage copies into it.
    ''' </summary>
    Private m_Image As ImageRGB(,)
    Private m_Image1 As ImageRGB(,)
    Private m_Image2 As ImageRGB(,)
    ''' <summary>
    ''' Sampled channel values, XSize entries each, filled by ResetImage; colors and opacity are
    ''' expected in 0..1 because ResetImage scales them by 255.
    ''' </summary>
    Private m_R As Single()
    Private m_G As Single()
    Private m_B As Single()
    Private m_O As Single()
    Private m_XSize As Integer
    Private m_YSize As Integer

    Private m_OpacityHasFocus As Boolean = False
    Private m_PointAdjustmentMode As PointAdjustmentMode = PointAdjustmentMode.MoveY
    Private m_MouseInteractionMode As MouseInteractionMode = MouseInteractionMode.SelectingOrAdjustingPoints

#End Region

#Region " Declarations "

    Public Event ImageChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Title As String = "My Gradient"
    Private m_ColorController As New GradientController(GradientController.ControllerType.RGB)
    Private m_OpacityController As New GradientController(GradientController.ControllerType.Opacity)

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal title As String)
        Me.Title = title
    End Sub

    Public Sub New(ByVal source As Gradient)
        Copy(source)
    End Sub

#End Region

#Region " Load & Save "

    ''' <summary>
    ''' Expects the reader on a Gradient element followed by the color controller and then the
    ''' opacity controller, the order Save writes; otherwise nothing changes. New controller
    ''' instances replace the old ones, so references taken earlier from ColorController or
    ''' OpacityController no longer belong to this gradient.
    ''' </summary>
    Public Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            Title = xtr.GetAttribute("Title")
            xtr.Read()
            m_ColorController = New GradientController()
            m_ColorController.Load(xtr)
            xtr.Read()
            m_OpacityController = New GradientController()
            m_OpacityController.Load(xtr)
            xtr.Read()
        End If
    End Sub

    Public Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        xtw.WriteAttributeString("Title", Title)
        m_ColorController.Save(xtw)
        m_OpacityController.Save(xtw)
        xtw.WriteEndElement()
    End Sub

#End Region

#Region " Clone "

    Public Function Clone() As Gradient
        Dim result As New Gradient()
        result.Copy(Me)
        Return result
    End Function

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Copies into the existing controllers instead of replacing them, so controller references
    ''' held by callers stay attached to this gradient.
    ''' </summary>
    Public Sub Copy(ByVal grd As Gradient)
        Title = grd.Title
        m_OpacityController.Copy(grd.m_OpacityController)
        m_ColorController.Copy(grd.m_ColorController)
    End Sub

    ''' <summary>
    ''' Overloads rather than overrides Object.Equals, so it is only used when the argument is typed
    ''' as Gradient; Title and both controllers must match.
    ''' </summary>
    Public Overloads Function Equals(ByVal grd As Gradient) As Boolean
        If Title <> grd.Title Then
            Return False
        End If
        If Not m_OpacityController.Equals(grd.m_OpacityController) Then
            Return False
        End If
        If Not m_ColorController.Equals(grd.m_ColorController) Then
            Return False
        End If
        Return True
    End Function

#End Region

#Region " Properties "

    Public Property OpacityHasFocus() As Boolean
        Get
            Return m_OpacityHasFocus
        End Get
        Set(ByVal Value As Boolean)
            m_OpacityHasFocus = Value
        End Set
    End Property

    Public Property EditorPointAdjustmentMode() As PointAdjustmentMode
        Get
            Return m_PointAdjustmentMode
        End Get
        Set(ByVal value As PointAdjustmentMode)
            m_PointAdjustmentMode = value
        End Set
    End Property

    Public Property EditorMouseInteractionMode() As MouseInteractionMode
        Get
            Return m_MouseInteractionMode
        End Get
        Set(ByVal value As MouseInteractionMode)
            m_MouseInteractionMode = value
        End Set
    End Property

    Public ReadOnly Property ColorController() As GradientController
        Get
            Return m_ColorController
        End Get
    End Property

    Public ReadOnly Property OpacityController() As GradientController
        Get
            Return m_OpacityController
        End Get
    End Property

    ''' <summary>
    ''' The controller an editor acts on: opacity when OpacityHasFocus is set, color otherwise.
    ''' </summary>
    Public ReadOnly Property Controller() As GradientController
        Get
            If m_OpacityHasFocus Then
                Return m_OpacityController
            Else
                Return m_ColorController
            End If
        End Get
    End Property

#End Region

#Region " Image "

    Public ReadOnly Property XSize() As Integer
        Get
            Return m_XSize
        End Get
    End Property

    Public ReadOnly Property YSize() As Integer
        Get
            Return m_YSize
        End Get
    End Property

    Public ReadOnly Property Image() As ImageRGB(,)
        Get
            Return m_Image
        End Get
    End Property

    ''' <summary>
    ''' Index 0, 1 and 2 give the red, green and blue sample arrays, and any other index gives
    ''' Nothing. The live arrays are returned, so writes by the caller change this gradient's
    ''' samples until the next ResetImage.
    ''' </summary>
    Default Public ReadOnly Property ColorValues(ByVal colorIndex As Integer) As Single()
        Get
            Select Case colorIndex
                Case 0 : Return m_R
                Case 1 : Return m_G
                Case 2 : Return m_B
                Case Else : Return Nothing
            End Select
        End Get
    End Property

    Public ReadOnly Property OpacityValues() As Single()
        Get
            Return m_O
        End Get
    End Property

    ''' <summary>
    ''' Builds color and opacity tables of colorTableSize entries, independent of the preview size
    ''' set by Resize.
    ''' </summary>
    Public Sub Solidify(ByVal colorTableSize As Integer)
        ReDim ColorArray(colorTableSize - 1)
        ReDim OpacityArray(colorTableSize - 1)
        InitializeColors(colorTableSize, ColorArray, OpacityArray)
    End Sub

#End Region

#Region " ToString / DefaultGradient "

    Public Overrides Function ToString() As String
        Return Title
    End Function

    ''' <summary>
    ''' Only the color controller is set up here; the opacity controller keeps the state its
    ''' constructor gave it.
    ''' </summary>
    Public Shared Function DefaultGradient() As Gradient
        Dim colors As Color() = {Color.Blue, Color.White, Color.Yellow, Color.Red}
        Dim result As New Gradient("Default")
        With result.ColorController.Descriptor
            .Style = GradientDescriptor.GradientStyle.Linear
            .Count = 4
            .Colors = colors
        End With
        result.ColorController.GenerateLinearPoints()
        Return result
    End Function

#End Region

#Region " Image routines "

    ''' <summary>
    ''' Must be called before ResetImage, GetRGB or GetOpacity, since it allocates every buffer they
    ''' use; existing contents are discarded.
    ''' </summary>
    Public Sub Resize(ByVal xSize As Integer, ByVal ySize As Integer)
        m_XSize = xSize
        m_YSize = ySize
        ReDim m_Image(m_YSize - 1, m_XSize - 1)
        ReDim m_Image1(0, m_XSize - 1)
        ReDim m_Image2(0, m_XSize - 1)
        ReDim m_R(m_XSize - 1)
        ReDim m_G(m_XSize - 1)
        ReDim m_B(m_XSize - 1)
        ReDim m_O(m_XSize - 1)
    End Sub

    Public Sub GetRGB(ByVal index As Integer, ByRef red As Single, ByRef green As Single, ByRef blue As Single)
        red = m_R(index)
        green = m_G(index)
        blue = m_B(index)
    End Sub

    Public Sub GetOpacity(ByVal index As Integer, ByRef opacity As Single)
        opacity = m_O(index)
    End Sub

    ''' <summary>
    ''' rgb must hold at least count entries. Channels are computed in 0..1 into temporary arrays
    ''' and then scaled to bytes, e.g. 0.5 * 255 = 127.5, which CByte rounds to even as 128; values
    ''' outside 0..1 would make CByte throw.
    ''' </summary>
    Public Sub FillColorMap(ByVal count As Integer, ByVal rgb As ImageRGB())
        Dim r As Single() = New Single(count - 1) {}
        Dim g As Single() = New Single(count - 1) {}
        Dim b As Single() = New Single(count - 1) {}

        ComputeRGB(count, r, g, b)
        For i As Integer = 0 To count - 1
            With rgb(i)
                .Red = CByte(r(i) * 255)
                .Green = CByte(g(i) * 255)
                .Blue = CByte(b(i) * 255)
                .Alpha = 255
            End With
        Next
    End Sub

    Public Sub FillOpacityMap(ByVal count As Integer, ByVal opacity As Single())
        ComputeOpacity(count, opacity)
    End Sub

    ''' <summary>
    ''' Samples both controllers at XSize points, blends each color over the checkerboard and fills
    ''' Image row by row before raising ImageChanged.
    ''' </summary>
    Public Sub ResetImage()
        ComputeRGB(m_XSize, m_R, m_G, m_B)
        ComputeOpacity(m_XSize, m_O)

        Dim flag As Boolean = False
        For x As Integer = 0 To m_XSize - 1
            ' inverted filling
            Dim level As Integer = CInt(m_O(x) * 255)
            Dim inverted As Integer = 255 - level
            Dim inverted1 As Integer = CInt(ColorScaleFactorBox1 * inverted)
            Dim inverted2 As Integer = CInt(ColorScaleFactorBox2 * inverted)

            Dim r As Single = m_R(x) * level
            Dim g As Single = m_G(x) * level
            Dim b As Single = m_B(x) * level

            ' Toggles at x = 0, 8, 16 and so on, so columns 0-7 take the light shade in m_Image1
            ' and columns 8-15 the dark one; m_Image2 always holds the opposite phase.
            If (x And (TransparentBoxSize - 1)) = 0 Then
                flag = Not flag
            End If
            If flag Then
                m_Image1(0, x).Red = CByte(r + inverted1)
                m_Image1(0, x).Green = CByte(g + inverted1)
                m_Image1(0, x).Blue = CByte(b + inverted1)
                m_Image2(0, x).Red = CByte(r + inverted2)
                m_Image2(0, x).Green = CByte(g + inverted2)
                m_Image2(0, x).Blue = CByte(b + inverted2)
            Else
                m_Image2(0, x).Red = CByte(r + inverted1)
                m_Image2(0, x).Green = CByte(g + inverted1)
                m_Image2(0, x).Blue = CByte(b + inverted1)
                m_Image1(0, x).Red = CByte(r + inverted2)
                m_Image1(0, x).Green = CByte(g + inverted2)
                m_Image1(0, x).Blue = CByte(b + inverted2)
            End If
        Next

        flag = False
        ' Rows switch between the two phase buffers every 8 rows, which turns the column stripes
        ' into a checkerboard.
        For y As Integer = 0 To m_YSize - 1
            If (y And (TransparentBoxSize - 1)) = 0 Then
                flag = Not flag
            End If
            If flag Then
                ' Array.Copy treats both 2-D arrays as flat row-major storage, so the XSize
                ' elements of the one-row buffer land in row y, starting at offset y * XSize.
                Array.Copy(m_Image1, 0, m_Image, y * m_XSize, m_XSize)
            Else
                Array.Copy(m_Image2, 0, m_Image, y * m_XSize, m_XSize)
            End If
        Next

        RaiseEvent ImageChanged(Me, New EventArgs())
    End Sub

#End Region

#Region " Compute routines "

    Public Sub InitializeColors(ByVal count As Integer, ByVal rgb As ImageRGB(), ByVal opacity As Single())
        FillColorMap(count, rgb)
        FillOpacityMap(count, opacity)
    End Sub

    Private Sub ComputeRGB(ByVal count As Integer, ByVal r As Single(), ByVal g As Single(), ByVal b As Single())
        ' Called once before the three channel passes, which all sample the same controller by
        ' channel index.
        m_ColorController.PrepareToGeneratePoints()
        UpdateGradient(m_ColorController, 0, count, r)
        UpdateGradient(m_ColorController, 1, count, g)
        UpdateGradient(m_ColorController, 2, count, b)

        ' For a non-cyclic gradient, indices up to the first control point and from the last one
        ' onward are pinned to those points' colors. With count 101 and the first point at X 0.2,
        ' entries 0 through 20 all take its color.
        If Not m_ColorController.Cyclic AndAlso (m_ColorController.ControlPointCount <> 0) Then
            Dim hsl0 As ColorHSL
            Dim hsl1 As ColorHSL
            Dim index0 As Integer
            Dim index1 As Integer

            Dim p0 As GradientPoint
            Dim p1 As GradientPoint

            p0 = m_ColorController(0)
            p1 = m_ColorController(m_ColorController.ControlPointCount - 1)

            hsl0 = p0.ColorHSL
            hsl1 = p1.ColorHSL
            index0 = CInt(p0.X * (count - 1))
            index1 = CInt(p1.X * (count - 1))
            For i As Integer = 0 To index0
                r(i) = hsl0.Red
                g(i) = hsl0.Green
                b(i) = hsl0.Blue
            Next
            For i As Integer = index1 To count - 1
                r(i) = hsl1.Red
                g(i) = hsl1.Green
                b(i) = hsl1.Blue
            Next
        End If
    End Sub

    Private Sub ComputeOpacity(ByVal count As Integer, ByVal opacity As Single())
        m_OpacityController.PrepareToGeneratePoints()
        UpdateGradient(m_OpacityController, 0, count, opacity)

        If Not m_OpacityController.Cyclic AndAlso (m_OpacityController.ControlPointCount <> 0) Then
            Dim index0 As Integer
            Dim index1 As Integer
            Dim o0 As Single
            Dim o1 As Single
            Dim p0 As GradientPoint
            Dim p1 As GradientPoint

            p0 = m_OpacityController(0)
            p1 = m_OpacityController(m_OpacityController.ControlPointCount - 1)
            ' The point's value at channel 0 is its opacity.
            o0 = p0(0)
            o1 = p1(0)
            index0 = CInt(p0.X * (count - 1))
            index1 = CInt(p1.X * (count - 1))
            For i As Integer = 0 To index0
                opacity(i) = o0
            Next
            For i As Integer = index1 To count - 1
                opacity(i) = o1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets y(0) from t = 0, then samples the controller at count2 evenly spaced t in 0..1 and
    ''' joins successive samples with ApplyGradient. Smooth multiplies the number of samples by 8 so
    ''' curves between indices are followed more closely. The anchor p0 only moves on when a sample
    ''' reaches a new index, so samples landing on the same index leave the array untouched.
    ''' </summary>
    Private Sub UpdateGradient(ByVal controller As GradientController, ByVal colorIndex As Integer, ByVal count As Integer, ByVal y As Single())
        If count > 0 Then
            Dim count2 As Integer = count
            If controller.Smooth Then
                count2 *= 8
            End If

            Dim p0 As PointF = controller.GeneratePoint(colorIndex, 0)
            y(0) = p0.Y

            For i As Integer = 1 To count2 - 1
                Dim t As Single = CSng(i / (count2 - 1))
                Dim p1 As PointF = controller.GeneratePoint(colorIndex, t)
                If ApplyGradient(count, y, p0, p1) Then p0 = p1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps both sample positions to indices with X * (count - 1) and linearly fills the indices
    ''' after index0 up to index1, leaving index0 as already set. If the second index is lower, the
    ''' gradient has wrapped, so index1 is moved up by count and writes past the end go to the
    ''' start. Returns False when both positions land on the same index.
    ''' </summary>
    Private Function ApplyGradient(ByVal count As Integer, ByVal y As Single(), ByVal p0 As PointF, ByVal p1 As PointF) As Boolean
        Dim result As Boolean
        Dim index0 As Integer = CInt(p0.X * (count - 1))
        Dim index1 As Integer = CInt(p1.X * (count - 1))
        If index0 <> index1 Then
            ' Wrap example: with count 5, p0.X 0.9 gives index 4 and p1.X 0.1 gives 0, which is
            ' raised to 5; the single step i = 5 writes y(0) = v1.
            If index0 > index1 Then index1 += count
            Dim v0 As Single = CSng(p0.Y)
            Dim v1 As Single = CSng(p1.Y)
            ' With count 5, index0 1 at value 0 and index1 3 at value 1, the slope is 0.5, so y(2)
            ' = 0.5 and y(3) = 1.
            Dim slope As Single = (v1 - v0) / (index1 - index0)

            For i As Integer = index0 + 1 To index1
                If (i < count) Then
                    y(i) = v0 + slope * (i - index0)
                Else
                    y(i - count) = v0 + slope * (i - index0)
                End If
            Next
            result = True
        End If
        Return result
    End Function

#End Region

#Region " IComparable "

    ''' <summary>
    ''' Orders gradients by Title; Nothing sorts first because any gradient compares greater than
    ''' it. A non-Gradient argument makes CType throw InvalidCastException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If obj Is Nothing Then Return 1

        Dim grd As Gradient = CType(obj, Gradient)
        Dim s As String = Title
        If s < grd.Title Then
            Return -1
        ElseIf s > grd.Title Then
            Return 1
        Else
            Return 0
        End If
    End Function

#End Region

End Class
