' Part of the Fractal class that converts between image pixels and complex-plane coordinates and
' changes the view by zooming, rotating, resetting and resizing. The view is held as ViewCenter,
' ViewAngle, PixelSize and Pixels; the conversions, GetViewport, the zoom methods and
' Magnification all read or write these same values. Magnification is not stored: it is computed
' from PixelSize and the shorter image side, and its setter writes PixelSize back. Zooming and
' setting the magnification raise FractalViewChanged, and the info text is built up through
' AddInfo, which raises InfoChanged on each change.
Imports System.Drawing
Imports MiveNex.Geometry
Imports MiveNex.FractalTools
Imports MiveNex.LSystemTools

Namespace MiveNex.FractalTools

Partial Public Class Fractal

#Region "Constants"

    ''' <summary>
    ''' Used to wrap ViewAngle after each zoom; VB Mod on Doubles keeps the sign of the left
    ''' operand, so the angle stays strictly between -2π and 2π.
    ''' </summary>
    Private Const TwoPi As Double = 2 * Math.PI

#End Region

#Region "Public Variables"

#End Region

#Region "Internal Variables"

#End Region

#Region "Private Variables"

#End Region

#Region "LookupInlineEquation"

    Private Shared Function LookupInlineEquation(ByVal eq As FractalEquation) As InlineFractalEquation

        ' Built once on the first call and kept for all later calls. A match's position in this
        ' array is cast straight to InlineFractalEquation, so the order of titles has to follow
        ' that enum's order.
        Static FractalDescriptors As FractalEquation()

        If FractalDescriptors Is Nothing Then
            Dim builtInEqs As FractalEquationArray = FractalEquationArray.BuiltInEquations()
            FractalDescriptors = New FractalEquation() _
                            {
                                builtInEqs.LookupEquationByTitle("Mandelbrot"), builtInEqs.LookupEquationByTitle("Mandelbrot Power"), builtInEqs.LookupEquationByTitle("Mandelbar"), builtInEqs.LookupEquationByTitle("Mandelbar Power"),
                                builtInEqs.LookupEquationByTitle("Lambda"), builtInEqs.LookupEquationByTitle("Phoenix"), builtInEqs.LookupEquationByTitle("Phoenix Map"), builtInEqs.LookupEquationByTitle("Quartet"),
                                builtInEqs.LookupEquationByTitle("Tetrate"), builtInEqs.LookupEquationByTitle("Super Tetrate"), builtInEqs.LookupEquationByTitle("Newton 4"), builtInEqs.LookupEquationByTitle("Barnsley 1"),
                                builtInEqs.LookupEquationByTitle("Barnsley 2"), builtInEqs.LookupEquationByTitle("Barnsley 3"), builtInEqs.LookupEquationByTitle("Devaney 1"), builtInEqs.LookupEquationByTitle("Devaney 2"),
                                builtInEqs.LookupEquationByTitle("Tricorn"), builtInEqs.LookupEquationByTitle("Carlson - Pokorny 1"), builtInEqs.LookupEquationByTitle("Carlson - Pokorny 2"),
                                builtInEqs.LookupEquationByTitle("Fractal Domains - Wholly Holey"), builtInEqs.LookupEquationByTitle("Fractal Domains - Trefoil"),
                                builtInEqs.LookupEquationByTitle("Fractal Domains - Convergence"), builtInEqs.LookupEquationByTitle("Fractal Domains - Circle of Chaos"),
                                builtInEqs.LookupEquationByTitle("Fractal Domains - Roots of Chaos"), builtInEqs.LookupEquationByTitle("Fractal Domains - Dazzle"),
                                builtInEqs.LookupEquationByTitle("Fractal Domains - Birthday Blast"), builtInEqs.LookupEquationByTitle("Fractal Domains - Phalanx"),
                                builtInEqs.LookupEquationByTitle("Fractal Domains - Spiral Lattice"), builtInEqs.LookupEquationByTitle("Convergent Map 1"), builtInEqs.LookupEquationByTitle("Convergent Map 2"),
                                builtInEqs.LookupEquationByTitle("Convergent Map 3"), builtInEqs.LookupEquationByTitle("Convergent Map 4"), builtInEqs.LookupEquationByTitle("Convergent Map 5"),
                                builtInEqs.LookupEquationByTitle("Convergent Map 6"), builtInEqs.LookupEquationByTitle("Convergent Map 7"), builtInEqs.LookupEquationByTitle("Convergent Map 8"),
                                builtInEqs.LookupEquationByTitle("Convergent Map 9"), builtInEqs.LookupEquationByTitle("Convergent Map 10"), builtInEqs.LookupEquationByTitle("Convergent Map 11"),
                                builtInEqs.LookupEquationByTitle("Convergent Map 12"), builtInEqs.LookupEquationByTitle("Convergent Map 13"), builtInEqs.LookupEquationByTitle("Convergent Map 14"), builtInEqs.LookupEquationByTitle("Biomorph 1"), builtInEqs.LookupEquationByTitle("Biomorph 2"),
                                builtInEqs.LookupEquationByTitle("Biomorph 3"), builtInEqs.LookupEquationByTitle("Biomorph 4"), builtInEqs.LookupEquationByTitle("Biomorph 5"), builtInEqs.LookupEquationByTitle("Biomorph Tree"),
                                builtInEqs.LookupEquationByTitle("Manowar"), builtInEqs.LookupEquationByTitle("Sqrt"), builtInEqs.LookupEquationByTitle("Fractovia"), builtInEqs.LookupEquationByTitle("Pinwheels"),
                                builtInEqs.LookupEquationByTitle("Volcano"), builtInEqs.LookupEquationByTitle("Julia Map 1"), builtInEqs.LookupEquationByTitle("Julia Map 2"), builtInEqs.LookupEquationByTitle("Julia Map 3"),
                                builtInEqs.LookupEquationByTitle("Julia Map 4"), builtInEqs.LookupEquationByTitle("Julia Map 5"), builtInEqs.LookupEquationByTitle("Julia Map 6"), builtInEqs.LookupEquationByTitle("Julia Map 7"),
                                builtInEqs.LookupEquationByTitle("Julia Map 8"), builtInEqs.LookupEquationByTitle("Polynomial 1"), builtInEqs.LookupEquationByTitle("Polynomial 2"), builtInEqs.LookupEquationByTitle("Composite Function"),
                                builtInEqs.LookupEquationByTitle("Trig 1"), builtInEqs.LookupEquationByTitle("Trig 2"), builtInEqs.LookupEquationByTitle("Trig 3"), builtInEqs.LookupEquationByTitle("Trig 4"),
                                builtInEqs.LookupEquationByTitle("Trig 5"), builtInEqs.LookupEquationByTitle("Trig 6"), builtInEqs.LookupEquationByTitle("Trig 7"), builtInEqs.LookupEquationByTitle("Trig 8"),
                                builtInEqs.LookupEquationByTitle("Trig 9"), builtInEqs.LookupEquationByTitle("Trig 10"), builtInEqs.LookupEquationByTitle("Trig 11"), builtInEqs.LookupEquationByTitle("Trig 12"),
                                builtInEqs.LookupEquationByTitle("Trig 13"), builtInEqs.LookupEquationByTitle("Trig 14"), builtInEqs.LookupEquationByTitle("Trig 15"), builtInEqs.LookupEquationByTitle("Trig 16"),
                                builtInEqs.LookupEquationByTitle("Trig 17"), builtInEqs.LookupEquationByTitle("Exp 1"), builtInEqs.LookupEquationByTitle("Exp 2"), builtInEqs.LookupEquationByTitle("Exp 3"),
                                builtInEqs.LookupEquationByTitle("Exp 4"), builtInEqs.LookupEquationByTitle("Exp 5"), builtInEqs.LookupEquationByTitle("Exp 6"), builtInEqs.LookupEquationByTitle("Exp 7"),
                                builtInEqs.LookupEquationByTitle("Exp 8"), builtInEqs.LookupEquationByTitle("Exp 9"), builtInEqs.LookupEquationByTitle("Exp 10"), builtInEqs.LookupEquationByTitle("Exp 11"),
                                builtInEqs.LookupEquationByTitle("Exp 12"), builtInEqs.LookupEquationByTitle("Exp 13"), builtInEqs.LookupEquationByTitle("Z Power 1"), builtInEqs.LookupEquationByTitle("Z Power 2"),
                                builtInEqs.LookupEquationByTitle("Poisson Z"), builtInEqs.LookupEquationByTitle("Airfoil 1"), builtInEqs.LookupEquationByTitle("Airfoil 2"), builtInEqs.LookupEquationByTitle("Airfoil 3"), builtInEqs.LookupEquationByTitle("Pixel")
                            }
        End If

        Dim i As Integer
        ' Finds the first entry whose instructions match eq. If the loop runs to the end without
        ' Exit For, i is left at FractalDescriptors.Length.
        For i = 0 To FractalDescriptors.Length - 1
            ' A title missing from the built-in list leaves Nothing in its slot, which matches
            ' nothing.
            If FractalDescriptors(i) IsNot Nothing AndAlso eq.MatchingInstructions(FractalDescriptors(i)) Then
                Exit For
            End If
        Next

        ' The array index itself becomes the enum value; for example, a match on "Lambda" at index
        ' 4 returns InlineFractalEquation value 4.
        Return CType(i, InlineFractalEquation)

    End Function

#End Region

#Region "FractalImage and Info"

    Public Function FractalImage() As Image
        Return m_FractalImage
    End Function

    Public Function Info() As String
        Return m_Info.ToString()
    End Function

    ''' <summary>
    ''' The raised event carries the text with the line break already added, so listeners can append
    ''' it exactly as stored.
    ''' </summary>
    Public Sub AddInfo(ByVal [text] As String, Optional ByVal appendNewline As Boolean = True)
        If appendNewline Then
            [text] &= vbCrLf
        End If
        m_Info.Append([text])
        RaiseEvent InfoChanged(Me, New InfoChangedEventArgs(InfoChangedEventArgs.ChangeType.TextAdded, [text]))
    End Sub

    Private Sub ClearInfo()
        ' Swaps in a new builder rather than clearing the old one, then tells listeners to drop
        ' their copy of the text.
        m_Info = New System.Text.StringBuilder
        RaiseEvent InfoChanged(Me, New InfoChangedEventArgs(InfoChangedEventArgs.ChangeType.TextCleared))
    End Sub

    Public Sub AddSamplePointInfo(ByVal x As Integer, ByVal y As Integer)

        Dim p As PointR = ImagePointToFractalPoint(x, y)
        ' The format string already ends in a line break and AddInfo adds another, so a blank line
        ' separates this block from the sample details below it.
        AddInfo(String.Format("Image Point:" & vbCrLf & "   Location in image = ({0}, {1})" & vbCrLf & "   Location in complex plane = ({2}, {3})" & vbCrLf, x.ToString(), y.ToString(), p.X.ToString(), p.Y.ToString()))

        ' An L-system has no per-pixel sample, so only Classic and Orbital fractals add a second
        ' block.
        If SamplesOk Then
            Select Case Type
                Case FractalType.LSystem

                Case FractalType.Classic
                    Dim pointSample As SamplePoint = GetSamplePoint(x, y)
                    AddInfo(pointSample.ConvertToString(Me))

                Case FractalType.Orbital
                    Dim orbitSample As OrbitalSample = GetOrbitalSample(x, y)
                    AddInfo(orbitSample.ConvertToString(Me))

            End Select
        End If

    End Sub

    Private Function GetSamplePoint(ByVal xImage As Integer, ByVal yImage As Integer) As SamplePoint
        If Sample IsNot Nothing Then
            ' Samples are stored on a grid ScaleFactor times finer than the image and indexed
            ' (row, column), so each image pixel maps to the first cell of its block. With factor
            ' 2, pixel (x=3, y=5) reads Sample(10, 6).
            Dim factor As Integer = OverSamplingModeDescriptors()(OverSampling).ScaleFactor
            Return Sample(yImage * factor, xImage * factor)
        Else
            Return Nothing
        End If
    End Function
    Private Function GetOrbitalSample(ByVal xImage As Integer, ByVal yImage As Integer) As OrbitalSample
        If OrbitalSample IsNot Nothing Then
            ' Uses the same (row, column) and ScaleFactor mapping as GetSamplePoint, but on the
            ' orbital sample grid.
            Dim factor As Integer = OverSamplingModeDescriptors()(OverSampling).ScaleFactor
            Return OrbitalSample(yImage * factor, xImage * factor)
        Else
            Return Nothing
        End If
    End Function


#End Region

#Region "FractalPointToImagePoint ***"

    Public Function FractalPointToImagePoint(ByVal xFractal As Double, ByVal yFractal As Double) As PointR
        ' The cosine and sine are kept between calls and recomputed only when ViewAngle changes.
        ' The starting values match an angle of 0.
        Static lastAngle As Double = 0.0, C As Double = 1.0, S As Double = 0.0

        If lastAngle <> ViewAngle Then lastAngle = ViewAngle : C = Math.Cos(ViewAngle) : S = Math.Sin(ViewAngle)

        ' Offset from the view center, measured in pixels.
        Dim offsetVector As PointR = New PointR((xFractal - ViewCenter.X) / PixelSize, (yFractal - ViewCenter.Y) / PixelSize)
        ' Rotates the offset and flips y so that up in the image means larger imaginary part. The
        ' matrix [[C, -S], [-S, -C]] is its own inverse, so this exactly undoes
        ' ImagePointToFractalPoint apart from rounding.
        Dim imagePoint As PointR = New PointR(Pixels.X \ 2 + offsetVector.X * C - offsetVector.Y * S, Pixels.Y \ 2 - offsetVector.X * S - offsetVector.Y * C)

        Return imagePoint
    End Function


#End Region

#Region "ImagePointToFractalPoint ***"

    Public Function ImagePointToFractalPoint(ByVal xImage As Integer, ByVal yImage As Integer) As PointR
        ' Has its own cached cosine and sine, kept separately from FractalPointToImagePoint.
        Static lastAngle As Double = 0.0, C As Double = 1.0, S As Double = 0.0

        If lastAngle <> ViewAngle Then lastAngle = ViewAngle : C = Math.Cos(ViewAngle) : S = Math.Sin(ViewAngle)

        ' The image center is Pixels \ 2, rounded down by integer division. For an 800x600 image,
        ' pixel (500, 200) gives offset (100, -100) times PixelSize.
        Dim offsetVector As PointR = New PointR((xImage - Pixels.X \ 2) * PixelSize, (yImage - Pixels.Y \ 2) * PixelSize)
        ' Worked example at angle 0, center (0, 0) and PixelSize 0.005: offset (0.5, -0.5) becomes
        ' fractal point (0.5, 0.5), because the y term is negated.
        Dim fractalPoint As PointR = New PointR(ViewCenter.X + offsetVector.X * C - offsetVector.Y * S, ViewCenter.Y - offsetVector.X * S - offsetVector.Y * C)

        Return fractalPoint
    End Function


#End Region

#Region "Zoom In / Out"

    Public Sub ZoomIn(ByVal center As PointI, ByVal angle As Double, ByVal scale As Double)

        Dim newCenter As PointR, xCenter As PointR, xIncH As PointR, xMoveH As PointR

        ' Captures the grid of the current view before the angle and pixel size change, so the
        ' clicked pixel is resolved in the view the user saw.
        GetViewport(PixelSize, Pixels, xCenter, xIncH, xMoveH)

        ViewAngle += angle
        ViewAngle = ViewAngle Mod TwoPi
        ' A scale below 1 shrinks the pixels and raises Magnification; for example, 0.5 doubles
        ' it.
        PixelSize *= scale

        ' The fractal point under the clicked pixel in the old view, computed as in GetViewport:
        ' origin, plus deltaX per column, minus deltaY per row.
        newCenter = New PointR(xCenter.X + xIncH.X * center.X - xMoveH.X * center.Y, xCenter.Y + xIncH.Y * center.X - xMoveH.Y * center.Y)

        ' Any shift smaller than one new pixel is dropped, so the center does not drift from
        ' rounding when zooming on the current center.
        If Math.Abs(newCenter.X - ViewCenter.X) < PixelSize Then newCenter.X = ViewCenter.X
        If Math.Abs(newCenter.Y - ViewCenter.Y) < PixelSize Then newCenter.Y = ViewCenter.Y
        ViewCenter = newCenter

        RaiseEvent FractalViewChanged(Me, New EventArgs)
    End Sub

    Public Sub ZoomOut(ByVal center As PointI, ByVal angle As Double, ByVal scale As Double)
        Dim newCenter As PointR, xCenterOfView As PointI, xCenter As PointR, xIncH As PointR, xMoveH As PointR

        GetViewport(PixelSize, Pixels, xCenter, xIncH, xMoveH)

        ' Starts from the image center and moves it away from the clicked pixel by the offset
        ' divided by scale. For an 800-wide image, a click at x=500 and scale 0.5 gives 400 +
        ' CInt(-100 / 0.5) = 200.
        xCenterOfView = New PointI(Pixels.X \ 2, Pixels.Y \ 2)
        xCenterOfView.X += CInt((xCenterOfView.X - center.X) / scale)
        xCenterOfView.Y += CInt((xCenterOfView.Y - center.Y) / scale)

        ViewAngle -= angle
        ViewAngle = ViewAngle Mod TwoPi
        ' The inverse of ZoomIn's scaling; for example, scale 0.5 doubles PixelSize and halves
        ' Magnification.
        PixelSize *= 1 / scale

        ' Converts the shifted pixel into fractal coordinates using the old view's grid, then
        ' applies the same sub-pixel snap as ZoomIn.
        newCenter = New PointR(xCenter.X + xIncH.X * xCenterOfView.X - xMoveH.X * xCenterOfView.Y, xCenter.Y + xIncH.Y * xCenterOfView.X - xMoveH.Y * xCenterOfView.Y)

        If Math.Abs(newCenter.X - ViewCenter.X) < PixelSize Then newCenter.X = ViewCenter.X
        If Math.Abs(newCenter.Y - ViewCenter.Y) < PixelSize Then newCenter.Y = ViewCenter.Y
        ViewCenter = newCenter

        RaiseEvent FractalViewChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' View > Home: the default center, angle and magnification for the current image size.
    ''' </summary>
    Public Sub ZoomReset()
        ' Magnification is assigned last; its setter raises FractalViewChanged, so listeners see
        ' the reset center and angle as well.
        ViewCenter = Default_ViewCenter
        ViewAngle = Default_ViewAngle
        Magnification = DefaultMagnification
    End Sub

    ''' <summary>
    ''' origin is the point of cell (0, 0) of a count grid of cells size wide. Column i adds deltaX
    ''' and row j subtracts deltaY, as in ImagePointToFractalPoint.
    ''' </summary>
    Private Sub GetViewport(ByVal size As Double, ByVal count As PointI, ByRef origin As PointR, ByRef deltaX As PointR, ByRef deltaY As PointR)
        ' Recomputes the cosine and sine on each call instead of using the cached values in the
        ' point conversions.
        Dim C As Double = Math.Cos(ViewAngle), S As Double = Math.Sin(ViewAngle)
        deltaX = New PointR(size * C, -size * S)
        deltaY = New PointR(size * S, size * C)
        origin = New PointR(ViewCenter.X - deltaX.X * (count.X \ 2) + deltaY.X * (count.Y \ 2), ViewCenter.Y - deltaX.Y * (count.X \ 2) + deltaY.Y * (count.Y \ 2))
    End Sub

    ''' <summary>
    ''' In this file it is raised by ZoomIn, ZoomOut and the Magnification setter, so Resize and
    ''' ZoomReset raise it too.
    ''' </summary>
    Public Event FractalViewChanged As FractalViewChangedEventHandler

#End Region

#Region "Magnification"

    ''' <summary>
    ''' Magnification 1 means the shorter image side spans 4 units of the complex plane. For
    ''' example, a 600-pixel-high image at PixelSize 4/600 reads 1, and at PixelSize 1/600 it reads
    ''' 4.
    ''' </summary>
    Public Property Magnification() As Double
        Get
            If Pixels.X < Pixels.Y Then
                Return 4 / (PixelSize * Pixels.X)
            Else
                Return 4 / (PixelSize * Pixels.Y)
            End If
        End Get
        Set(ByVal value As Double)
            If Pixels.X < Pixels.Y Then
                ' The exact inverse of the getter, using whichever side is shorter at the moment
                ' of assignment.
                PixelSize = 4 / (value * Pixels.X)
            Else
                PixelSize = 4 / (value * Pixels.Y)
            End If
            RaiseEvent FractalViewChanged(Me, New EventArgs)
        End Set
    End Property

    Public Sub Resize(ByVal pixels As PointI)
        ' Reads the magnification before Pixels changes so it can be restored afterwards. Going
        ' from 800x600 to 1600x1200 at magnification 1 changes PixelSize from 4/600 to 4/1200, so
        ' the same region still fills the image.
        Dim oldMagnification As Double = Magnification
        Me.Pixels = pixels
        Me.Magnification = oldMagnification
    End Sub

    Public ReadOnly Property ViewportMagnification() As Double
        Get
            ' A partial fractal reports its own magnification instead of the one derived from
            ' PixelSize.
            If IsPartialFractal Then
                Return PartialFractalMagnification
            Else
                Return Magnification
            End If
        End Get
    End Property

#End Region

End Class

End Namespace
