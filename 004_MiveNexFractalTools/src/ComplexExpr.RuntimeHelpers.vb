Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Collections
Imports System.Windows.Forms
Imports MiveNex.Geometry
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools

  Partial Public Class ComplexExpr

#Region " Fields "

#End Region

#Region " Get Evaluation Result Properties "

    ' Get the first result on the process stack
    Private Function EvaluateResult() As ComplexNumber

      ' Reads slot 1 of the process stack rather than slot 0, so the evaluator must leave its
      ' final value there; slot 0 is never read here.
      Return (m_ProcessStack(1))

    End Function

#End Region

#Region " Array Copy - 0 Index "

    ''' <summary>
    ''' Copies the first count elements of aSrc into aDst, both starting at index 0. Counts 1 to 8
    ''' are copied by explicit assignments and any larger count goes to Array.Copy.
    ''' </summary>
    Private Shared Sub ArrayCopy(ByVal aSrc() As ComplexNumber, ByVal aDst() As ComplexNumber, ByVal count As Integer)

      ' A count of zero or less returns before either array is touched, so neither array is read
      ' or written in that case.
      If count <= 0 Then Return

      ' Each case copies exactly count elements. For example, count 3 sets aDst(0..2) from
      ' aSrc(0..2). Both arrays must hold at least count elements, or the element access or
      ' Array.Copy throws.
      Select Case count
        Case 1
          aDst(0) = aSrc(0)
        Case 2
          aDst(0) = aSrc(0)
          aDst(1) = aSrc(1)
        Case 3
          aDst(0) = aSrc(0)
          aDst(1) = aSrc(1)
          aDst(2) = aSrc(2)
        Case 4
          aDst(0) = aSrc(0)
          aDst(1) = aSrc(1)
          aDst(2) = aSrc(2)
          aDst(3) = aSrc(3)
        Case 5
          aDst(0) = aSrc(0)
          aDst(1) = aSrc(1)
          aDst(2) = aSrc(2)
          aDst(3) = aSrc(3)
          aDst(4) = aSrc(4)
        Case 6
          aDst(0) = aSrc(0)
          aDst(1) = aSrc(1)
          aDst(2) = aSrc(2)
          aDst(3) = aSrc(3)
          aDst(4) = aSrc(4)
          aDst(5) = aSrc(5)
        Case 7
          aDst(0) = aSrc(0)
          aDst(1) = aSrc(1)
          aDst(2) = aSrc(2)
          aDst(3) = aSrc(3)
          aDst(4) = aSrc(4)
          aDst(5) = aSrc(5)
          aDst(6) = aSrc(6)
        Case 8
          aDst(0) = aSrc(0)
          aDst(1) = aSrc(1)
          aDst(2) = aSrc(2)
          aDst(3) = aSrc(3)
          aDst(4) = aSrc(4)
          aDst(5) = aSrc(5)
          aDst(6) = aSrc(6)
          aDst(7) = aSrc(7)
        ' Only counts of 9 or more reach this branch, because counts of 0 or less have already
        ' returned.
        Case Else
          Array.Copy(aSrc, aDst, count)
      End Select

    End Sub

    ''' <summary>
    ''' Same scheme as the first overload, but writing to aDst from offset iDst. For example, iDst =
    ''' 4 and count = 2 set aDst(4) = aSrc(0) and aDst(5) = aSrc(1). aDst must hold at least iDst +
    ''' count elements.
    ''' </summary>
    Private Shared Sub ArrayCopy(ByVal aSrc() As ComplexNumber, ByVal aDst() As ComplexNumber, ByVal iDst As Integer, ByVal count As Integer)

      If count <= 0 Then Return

      Select Case count
        Case 1
          aDst(iDst + 0) = aSrc(0)
        Case 2
          aDst(iDst + 0) = aSrc(0)
          aDst(iDst + 1) = aSrc(1)
        Case 3
          aDst(iDst + 0) = aSrc(0)
          aDst(iDst + 1) = aSrc(1)
          aDst(iDst + 2) = aSrc(2)
        Case 4
          aDst(iDst + 0) = aSrc(0)
          aDst(iDst + 1) = aSrc(1)
          aDst(iDst + 2) = aSrc(2)
          aDst(iDst + 3) = aSrc(3)
        Case 5
          aDst(iDst + 0) = aSrc(0)
          aDst(iDst + 1) = aSrc(1)
          aDst(iDst + 2) = aSrc(2)
          aDst(iDst + 3) = aSrc(3)
          aDst(iDst + 4) = aSrc(4)
        Case 6
          aDst(iDst + 0) = aSrc(0)
          aDst(iDst + 1) = aSrc(1)
          aDst(iDst + 2) = aSrc(2)
          aDst(iDst + 3) = aSrc(3)
          aDst(iDst + 4) = aSrc(4)
          aDst(iDst + 5) = aSrc(5)
        Case 7
          aDst(iDst + 0) = aSrc(0)
          aDst(iDst + 1) = aSrc(1)
          aDst(iDst + 2) = aSrc(2)
          aDst(iDst + 3) = aSrc(3)
          aDst(iDst + 4) = aSrc(4)
          aDst(iDst + 5) = aSrc(5)
          aDst(iDst + 6) = aSrc(6)
        Case 8
          aDst(iDst + 0) = aSrc(0)
          aDst(iDst + 1) = aSrc(1)
          aDst(iDst + 2) = aSrc(2)
          aDst(iDst + 3) = aSrc(3)
          aDst(iDst + 4) = aSrc(4)
          aDst(iDst + 5) = aSrc(5)
          aDst(iDst + 6) = aSrc(6)
          aDst(iDst + 7) = aSrc(7)
        Case Else
          Array.Copy(aSrc, 0, aDst, iDst, count)
      End Select

    End Sub

    ''' <summary>
    ''' Same scheme, reading aSrc from offset iSrc and writing aDst from 0. For example, iSrc = 3
    ''' and count = 2 set aDst(0) = aSrc(3) and aDst(1) = aSrc(4).
    ''' </summary>
    Private Shared Sub ArrayCopy(ByVal aSrc() As ComplexNumber, ByVal iSrc As Integer, ByVal aDst() As ComplexNumber, ByVal count As Integer)

      If count <= 0 Then Return

      Select Case count
        Case 1
          aDst(0) = aSrc(iSrc + 0)
        Case 2
          aDst(0) = aSrc(iSrc + 0)
          aDst(1) = aSrc(iSrc + 1)
        Case 3
          aDst(0) = aSrc(iSrc + 0)
          aDst(1) = aSrc(iSrc + 1)
          aDst(2) = aSrc(iSrc + 2)
        Case 4
          aDst(0) = aSrc(iSrc + 0)
          aDst(1) = aSrc(iSrc + 1)
          aDst(2) = aSrc(iSrc + 2)
          aDst(3) = aSrc(iSrc + 3)
        Case 5
          aDst(0) = aSrc(iSrc + 0)
          aDst(1) = aSrc(iSrc + 1)
          aDst(2) = aSrc(iSrc + 2)
          aDst(3) = aSrc(iSrc + 3)
          aDst(4) = aSrc(iSrc + 4)
        Case 6
          aDst(0) = aSrc(iSrc + 0)
          aDst(1) = aSrc(iSrc + 1)
          aDst(2) = aSrc(iSrc + 2)
          aDst(3) = aSrc(iSrc + 3)
          aDst(4) = aSrc(iSrc + 4)
          aDst(5) = aSrc(iSrc + 5)
        Case 7
          aDst(0) = aSrc(iSrc + 0)
          aDst(1) = aSrc(iSrc + 1)
          aDst(2) = aSrc(iSrc + 2)
          aDst(3) = aSrc(iSrc + 3)
          aDst(4) = aSrc(iSrc + 4)
          aDst(5) = aSrc(iSrc + 5)
          aDst(6) = aSrc(iSrc + 6)
        Case 8
          aDst(0) = aSrc(iSrc + 0)
          aDst(1) = aSrc(iSrc + 1)
          aDst(2) = aSrc(iSrc + 2)
          aDst(3) = aSrc(iSrc + 3)
          aDst(4) = aSrc(iSrc + 4)
          aDst(5) = aSrc(iSrc + 5)
          aDst(6) = aSrc(iSrc + 6)
          aDst(7) = aSrc(iSrc + 7)
        Case Else
          Array.Copy(aSrc, iSrc, aDst, 0, count)
      End Select

    End Sub

    ''' <summary>
    ''' Same scheme with both offsets. It copies aSrc(iSrc .. iSrc + count - 1) into aDst(iDst ..
    ''' iDst + count - 1).
    ''' </summary>
    Private Shared Sub ArrayCopy(ByVal aSrc() As ComplexNumber, ByVal iSrc As Integer, ByVal aDst() As ComplexNumber, ByVal iDst As Integer, ByVal count As Integer)

      If count <= 0 Then Return

      Select Case count
        Case 1
          aDst(iDst + 0) = aSrc(iSrc + 0)
        Case 2
          aDst(iDst + 0) = aSrc(iSrc + 0)
          aDst(iDst + 1) = aSrc(iSrc + 1)
        Case 3
          aDst(iDst + 0) = aSrc(iSrc + 0)
          aDst(iDst + 1) = aSrc(iSrc + 1)
          aDst(iDst + 2) = aSrc(iSrc + 2)
        Case 4
          aDst(iDst + 0) = aSrc(iSrc + 0)
          aDst(iDst + 1) = aSrc(iSrc + 1)
          aDst(iDst + 2) = aSrc(iSrc + 2)
          aDst(iDst + 3) = aSrc(iSrc + 3)
        Case 5
          aDst(iDst + 0) = aSrc(iSrc + 0)
          aDst(iDst + 1) = aSrc(iSrc + 1)
          aDst(iDst + 2) = aSrc(iSrc + 2)
          aDst(iDst + 3) = aSrc(iSrc + 3)
          aDst(iDst + 4) = aSrc(iSrc + 4)
        Case 6
          aDst(iDst + 0) = aSrc(iSrc + 0)
          aDst(iDst + 1) = aSrc(iSrc + 1)
          aDst(iDst + 2) = aSrc(iSrc + 2)
          aDst(iDst + 3) = aSrc(iSrc + 3)
          aDst(iDst + 4) = aSrc(iSrc + 4)
          aDst(iDst + 5) = aSrc(iSrc + 5)
        Case 7
          aDst(iDst + 0) = aSrc(iSrc + 0)
          aDst(iDst + 1) = aSrc(iSrc + 1)
          aDst(iDst + 2) = aSrc(iSrc + 2)
          aDst(iDst + 3) = aSrc(iSrc + 3)
          aDst(iDst + 4) = aSrc(iSrc + 4)
          aDst(iDst + 5) = aSrc(iSrc + 5)
          aDst(iDst + 6) = aSrc(iSrc + 6)
        Case 8
          aDst(iDst + 0) = aSrc(iSrc + 0)
          aDst(iDst + 1) = aSrc(iSrc + 1)
          aDst(iDst + 2) = aSrc(iSrc + 2)
          aDst(iDst + 3) = aSrc(iSrc + 3)
          aDst(iDst + 4) = aSrc(iSrc + 4)
          aDst(iDst + 5) = aSrc(iSrc + 5)
          aDst(iDst + 6) = aSrc(iSrc + 6)
          aDst(iDst + 7) = aSrc(iSrc + 7)
        Case Else
          Array.Copy(aSrc, iSrc, aDst, iDst, count)
      End Select

    End Sub

#End Region

#Region " Lookup Gradient Color and Opacity - Wrap On Texture Index "

    ' Return gradient color for a particular cycle normalized to [0 .. 1]
    ' index  : Gradient function index
    ' position : Gradient sampling position
    ' r0 .. r3 : Gradient color 
    Private Sub LookupGradientColor(ByVal index As Integer, ByVal position As Double, _
                                    ByRef r0 As Double, ByRef r1 As Double, ByRef r2 As Double, ByRef r3 As Double)

      ' When there are no gradients, the result is black with opacity 1, so callers always receive
      ' a usable color.
      If GradientArray Is Nothing OrElse GradientArray.GradientCount = 0 Then

        r0 = 0
        r1 = 0
        r2 = 0
        r3 = 1

        Return

      End If

      With Me.GradientArray

        ' Folds any index into 0 .. GradientCount - 1. One period out of range is fixed by a
        ' single add or subtract. Anything further uses Mod, which in VB keeps the dividend's
        ' sign, hence the extra add. With GradientCount = 3: -2 gives 1; -7 Mod 3 = -1, then +3
        ' gives 2; 4 gives 1; 10 Mod 3 gives 1.
        If index < 0 Then
          If index >= -(.GradientCount) Then
            index += .GradientCount
          Else
            index = index Mod .GradientCount
            If index < 0 Then index += .GradientCount
          End If

        ElseIf index >= .GradientCount Then
          If index < .GradientCount + .GradientCount Then
            index -= .GradientCount
          Else
            index = index Mod .GradientCount
          End If

        End If

        ' Wrap on half-open interval [0 .. 1)
        Const cycl As Integer = 8000
        ' Each gradient is sampled at 8000 slots, so ColorArray and OpacityArray must accept
        ' indices 0 .. 7999. The fractional part of position picks the slot pair t0/t1 and the
        ' blend weight tq.
        Dim t0 As Integer
        Dim t1 As Integer
        Dim tq As Double

        ' Infinity is special-cased because Math.Floor(Infinity) is Infinity, and Infinity minus
        ' Infinity would give NaN. Such positions map to slot 0 with no blending.
        If Double.IsInfinity(position) Then
          t0 = 0
          t1 = 0
          tq = 0

        Else
          ' Only the fractional part is kept, so the gradient repeats every unit. For example,
          ' 2.30 becomes 0.30, then 2400.0, giving t0 = 2400, t1 = 2401 and tq = 0. A value of
          ' -0.25 becomes 0.75, then 6000.
          position -= Math.Floor(position)
          position *= cycl

          t0 = CInt(Math.Floor(position))

          ' A fraction extremely close to 1 can round to exactly 8000 after the multiply. That
          ' case is pulled back to slot 0 so the array index stays in range.
          If t0 >= cycl Then
            t0 = 0
            t1 = 0
            tq = 0

          Else
            t1 = t0 + 1
            ' The last slot blends toward slot 0, which keeps the gradient seamless across the
            ' wrap. For example, t0 = 7999 gives t1 = 0.
            If t1 = cycl Then t1 = 0
            tq = position - t0

          End If

        End If

        With .Gradient(index)

          ' Lookup gradient vector (r0, r1, r2, r3)
          Dim p0 As ImageRGB = .ColorArray(t0)   ' color(t0)
          Dim p1 As ImageRGB = .ColorArray(t1)   ' color(t1)
          Dim a0 As Double = .OpacityArray(t0)
          Dim a1 As Double = .OpacityArray(t1)
          Dim qt As Double = 1 - tq

          ' Interpolate color - Only 1 dimension (position) is interpolated
          r0 = (qt * p0.Red + tq * p1.Red) / 255 ' c[0]
          r1 = (qt * p0.Green + tq * p1.Green) / 255 ' c[1]
          r2 = (qt * p0.Blue + tq * p1.Blue) / 255 ' c[2]
          ' Opacity is blended with the same weights but not divided by 255, so it stays on the
          ' scale OpacityArray stores.
          r3 = qt * a0 + tq * a1   ' Linearly interpolate between gradient opacity

        End With

      End With

    End Sub

    ' Look up gradient opacity for a particular cycle normalized to [0 .. 1]
    ' index  : Gradient function index
    ' position : Gradient sampling position
    Private Sub LookupGradientOpacity(ByVal index As Integer, ByVal position As Double, ByRef r0 As Double)

      ' With no gradients this returns 0. LookupGradientColor returns opacity 1 in the same
      ' situation.
      If GradientArray Is Nothing OrElse GradientArray.GradientCount = 0 Then

        r0 = 0

        Return

      End If

      ' Uses the same index folding and 8000-slot position wrapping as LookupGradientColor, so
      ' both lookups sample identical slots for the same index and position.
      With Me.GradientArray

        If index < 0 Then
          If index >= -(.GradientCount) Then
            index += .GradientCount
          Else
            index = index Mod .GradientCount
            If index < 0 Then index += .GradientCount
          End If

        ElseIf index >= .GradientCount Then
          If index < .GradientCount + .GradientCount Then
            index -= .GradientCount
          Else
            index = index Mod .GradientCount
          End If

        End If

        ' Wrap on half-open interval [0 .. 1)
        Const cycl As Integer = 8000
        Dim t0 As Integer
        Dim t1 As Integer
        Dim tq As Double

        If Double.IsInfinity(position) Then
          t0 = 0
          t1 = 0
          tq = 0

        Else
          position -= Math.Floor(position)
          position *= cycl

          t0 = CInt(Math.Floor(position))

          If t0 >= cycl Then
            t0 = 0
            t1 = 0
            tq = 0

          Else
            t1 = t0 + 1
            If t1 = cycl Then t1 = 0
            tq = position - t0

          End If

        End If

        ' Interpolate the gradient opacity
        With .Gradient(index)
          Dim a0 As Double = .OpacityArray(t0)
          Dim a1 As Double = .OpacityArray(t1)
          Dim qt As Double = 1 - tq

          ' The same weights as the color lookup are applied to the two opacity samples only.
          r0 = qt * a0 + tq * a1   ' Linearly interpolate between gradient opacity
        End With

      End With

    End Sub

#End Region

#Region " Lookup Gradient Texture - Wrap On Texture Index "

    ' Look up texture size for a given texture
    Private Sub LookupTextureSize(ByVal index As Integer, ByRef z As ComplexNumber)

      ' With no textures the size comes back as 0 + 0i.
      If TextureArray Is Nothing OrElse TextureArray.TextureCount = 0 Then
        z.R = 0
        z.I = 0
        Return
      End If

      ' Folds the texture index into 0 .. TextureCount - 1 the same way the gradient lookups fold
      ' theirs. For example, with 2 textures, index -3 gives -3 Mod 2 = -1, then +2 gives 1.
      With Me.TextureArray

        If index < 0 Then
          If index >= -(.TextureCount) Then
            index += .TextureCount
          Else
            index = index Mod .TextureCount

            If index < 0 Then index += .TextureCount
          End If

        ElseIf index >= .TextureCount Then
          If index < .TextureCount + .TextureCount Then
            index -= .TextureCount
          Else
            index = index Mod .TextureCount
          End If

        End If

        With .Texture(index)

          ' Texture width and height as the real and imaginary parts
          z.R = .m_XSize : z.I = .m_YSize

        End With

      End With

    End Sub

    ' Look up color for a particular cycle normalized to [0 .. 1]
    ' index  : Texture function index
    ' position : Texture sampling position
    ' r0 .. r3 : Texture color 
    Private Sub LookupTextureColor(ByVal index As Integer, ByVal z As ComplexNumber, _
                                   ByRef r0 As Double, ByRef r1 As Double, ByRef r2 As Double, ByRef r3 As Double)

      ' With no textures every channel, including alpha, is 0. The gradient color lookup returns
      ' alpha 1 in the same situation.
      If TextureArray Is Nothing OrElse TextureArray.TextureCount = 0 Then

        r0 = 0
        r1 = 0
        r2 = 0
        r3 = 0

        Return

      End If

      With Me.TextureArray

        ' The real part addresses columns and the imaginary part addresses rows. Both are taken
        ' modulo 1, so the texture tiles the plane with period 1 on each axis.
        Dim position_x As Double = z.R
        Dim position_y As Double = z.I

        ' Reflect about the real axis
        position_y = -position_y

        ' Same index folding as LookupTextureSize, so a size query and a color query with the same
        ' index address the same texture.
        If index < 0 Then
          If index >= -(.TextureCount) Then
            index += .TextureCount
          Else
            index = index Mod .TextureCount

            If index < 0 Then index += .TextureCount
          End If

        ElseIf index >= .TextureCount Then
          If index < .TextureCount + .TextureCount Then
            index -= .TextureCount
          Else
            index = index Mod .TextureCount
          End If

        End If

        With .Texture(index)

          ' Wrap on half-open interval [0 .. 1)
          Dim t0 As Integer
          Dim t1 As Integer
          Dim tq As Double

          ' The column is found like the gradient slot, but scaled by the texture's m_XSize
          ' instead of 8000. For example, with m_XSize = 64 and R = 1.5: the fraction 0.5 gives
          ' 32.0, so t0 = 32, t1 = 33 and tq = 0.
          If Double.IsInfinity(position_x) Then
            t0 = 0
            t1 = 0
            tq = 0

          Else
            position_x -= Math.Floor(position_x)
            position_x *= .m_XSize

            t0 = CInt(Math.Floor(position_x))

            If t0 >= .m_XSize Then
              t0 = 0
              t1 = 0
              tq = 0

            Else
              t1 = t0 + 1
              ' The rightmost column blends with column 0, so horizontal tiling has no seam.
              If t1 = .m_XSize Then t1 = 0
              tq = position_x - t0

            End If

          End If

          ' Wrap on half-open interval [0 .. 1)
          Dim q0 As Integer
          Dim q1 As Integer
          Dim qq As Double

          ' position_y is already negated at this point. For example, I = 0.25 becomes -0.25, then
          ' 0.75, so with m_YSize = 100 the sample falls at row 75.
          If Double.IsInfinity(position_y) Then
            q0 = 0
            q1 = 0
            qq = 0

          Else
            position_y -= Math.Floor(position_y)
            position_y *= .m_YSize

            q0 = CInt(Math.Floor(position_y))

            If q0 >= .m_YSize Then
              q0 = 0
              q1 = 0
              qq = 0

            Else
              q1 = q0 + 1
              ' The bottom row blends with row 0, which keeps vertical tiling seamless.
              If q1 = .m_YSize Then q1 = 0
              qq = position_y - q0

            End If

          End If

          ' Compute the bivariate texture
          Dim p00 As ImageRGB = .m_Image(q0, t0)   ' color(t0, q0)
          Dim p10 As ImageRGB = .m_Image(q1, t0)   ' color(t0, q1)
          Dim p01 As ImageRGB = .m_Image(q0, t1)   ' color(t1, q0)
          Dim p11 As ImageRGB = .m_Image(q1, t1)   ' color(t1, q1)
          Dim tt As Double = 1 - tq
          Dim qt As Double = 1 - qq

          ' Bilinear weights: qt·tt, qq·tt, qt·tq and qq·tq always sum to 1. For example, tq = 0.5
          ' and qq = 0.25 give weights 0.375 (p00), 0.125 (p10), 0.375 (p01) and 0.125 (p11).
          r0 = qt * tt * p00.Red + qq * tt * p10.Red + qt * tq * p01.Red + qq * tq * p11.Red   ' c[0]
          r1 = qt * tt * p00.Green + qq * tt * p10.Green + qt * tq * p01.Green + qq * tq * p11.Green   ' c[1]
          r2 = qt * tt * p00.Blue + qq * tt * p10.Blue + qt * tq * p01.Blue + qq * tq * p11.Blue   ' c[2]
          r3 = qt * tt * p00.Alpha + qq * tt * p10.Alpha + qt * tq * p01.Alpha + qq * tq * p11.Alpha   ' c[3]

          ' Unlike the gradient opacity, alpha here comes from the image's own channel, so it is
          ' divided by 255 along with the colors.
          r0 = r0 / 255
          r1 = r1 / 255
          r2 = r2 / 255
          r3 = r3 / 255

        End With

      End With

    End Sub

#End Region

#Region " Lookup Color Controllers - Blend On Controller Index "

    ' Returns single color for a given controller
    Private Sub ControllerColor(ByVal i As Integer, _
                                 ByRef r0 As Double, ByRef r1 As Double, ByRef r2 As Double, ByRef r3 As Double)

      ' Picks one controller by a wrapped index and returns its color normalized to [0 .. 1]. If
      ' ControllerType is None, the result is opaque black.
      Dim alpha As Single
      Dim color As ImageRGB

      Select Case ControllerType

        Case ControllerTypes.None

          color.Red = 0
          color.Green = 0
          color.Blue = 0
          alpha = 1

        Case ControllerTypes.Classic

          With ClassicControllerArray

            ' Folds i into 0 .. ControllerCount - 1. For example, with 4 controllers, -1 gives 3
            ' and 9 gives 1. A count of 0 always reaches the Mod branch and raises
            ' DivideByZeroException.
            If i < 0 Then
              If i >= -(.ControllerCount) Then
                i += .ControllerCount
              Else
                i = i Mod .ControllerCount
                If i < 0 Then i += .ControllerCount
              End If

            ElseIf i >= .ControllerCount Then
              If i < .ControllerCount + .ControllerCount Then
                i -= .ControllerCount
              Else
                i = i Mod .ControllerCount
              End If

            End If

            ' Classic and orbit-trap controllers are given the fractal's CurrentSample.
            .Controller(i).GetColor(.Fractal.CurrentSample, color, alpha)

          End With

        Case ControllerTypes.OrbitTrap

          With OrbitTrapControllerArray

            If i < 0 Then
              If i >= -(.ControllerCount) Then
                i += .ControllerCount
              Else
                i = i Mod .ControllerCount
                If i < 0 Then i += .ControllerCount
              End If

            ElseIf i >= .ControllerCount Then
              If i < .ControllerCount + .ControllerCount Then
                i -= .ControllerCount
              Else
                i = i Mod .ControllerCount
              End If

            End If

            .Controller(i).GetColor(.Fractal.CurrentSample, color, alpha)

          End With

        Case ControllerTypes.Orbital

          With OrbitalControllerArray

            If i < 0 Then
              If i >= -(.ControllerCount) Then
                i += .ControllerCount
              Else
                i = i Mod .ControllerCount
                If i < 0 Then i += .ControllerCount
              End If

            ElseIf i >= .ControllerCount Then
              If i < .ControllerCount + .ControllerCount Then
                i -= .ControllerCount
              Else
                i = i Mod .ControllerCount
              End If

            End If

            ' Orbital controllers are given CurrentOrbitalSample instead of CurrentSample.
            .Controller(i).GetColor(.Fractal.CurrentOrbitalSample, color, alpha)

          End With

      End Select

      ' The color channels are scaled from 0..255 to [0 .. 1]. Alpha is passed through exactly as
      ' the controller returned it.
      r0 = color.Red / 255
      r1 = color.Green / 255
      r2 = color.Blue / 255
      r3 = alpha

    End Sub

    ' Blend the colors of all controllers by opacity, normalized to [0 .. 1]
    Private Sub ControllerColorByOpacity( _
                ByRef rr0 As Double, ByRef rr1 As Double, ByRef rr2 As Double, ByRef rr3 As Double)

      ' Composites every controller front to back. r3 is the transparency still left, starting at
      ' 1. Each controller's alpha is multiplied by r3, subtracted from r3, and used to weight its
      ' color.
      Dim r0 As Single ' Red
      Dim r1 As Single ' Green
      Dim r2 As Single ' Blue
      Dim r3 As Single = 1 ' Remaining transparency
      Dim t0 As Single
      Dim i As Integer
      Dim color As New ImageRGB
      Dim alpha As Single

      Select Case ControllerType

        Case ControllerTypes.None

          color.Red = 0
          color.Green = 0
          color.Blue = 0
          alpha = 1
          ' Setting r3 to 0 makes the final alpha 1. Because r0..r2 stay 0, the None case yields
          ' opaque black.
          r3 = 0

        Case ControllerTypes.Classic

          With ClassicControllerArray

            For i = 0 To .ControllerCount - 1
              .Controller(i).GetColor(.Fractal.CurrentSample, color, alpha)

              ' Example with two controllers of alpha 0.5: the first gets weight 0.5 and leaves r3
              ' = 0.5; the second gets weight 0.25 and leaves r3 = 0.25. Total coverage is 0.75.
              alpha = alpha * r3
              r3 -= alpha
              r0 += color.Red * alpha
              r1 += color.Green * alpha
              r2 += color.Blue * alpha

              ' Stop when the remaining transparency is negligible
              If r3 < m_RgbEps Then
                r3 = 0
                Exit For
              End If
            Next i

          End With

        Case ControllerTypes.OrbitTrap

          With OrbitTrapControllerArray

            For i = 0 To .ControllerCount - 1
              .Controller(i).GetColor(.Fractal.CurrentSample, color, alpha)

              alpha = alpha * r3
              r3 -= alpha
              r0 += color.Red * alpha
              r1 += color.Green * alpha
              r2 += color.Blue * alpha

              ' Stop when the remaining transparency is negligible
              If r3 < m_RgbEps Then
                r3 = 0
                Exit For
              End If
            Next i

          End With

        Case ControllerTypes.Orbital

          With OrbitalControllerArray

            For i = 0 To .ControllerCount - 1
              .Controller(i).GetColor(.Fractal.CurrentOrbitalSample, color, alpha)

              alpha = alpha * r3
              r3 -= alpha
              r0 += color.Red * alpha
              r1 += color.Green * alpha
              r2 += color.Blue * alpha

              ' Stop when the remaining transparency is negligible
              If r3 < m_RgbEps Then
                r3 = 0
                Exit For
              End If
            Next i

          End With

      End Select

      ' alpha is the total weight used. Dividing the weighted 0..255 sums by alpha·255 gives the
      ' weighted average in [0 .. 1]. For example, red 255 at weight 0.5 plus red 0 at weight 0.25
      ' gives 127.5 / 191.25 ≈ 0.667.
      alpha = 1 - r3
      t0 = alpha * 255

      ' When t0 is 0 (no controllers, or all fully transparent), the sums are left at 0 instead of
      ' being divided by zero.
      If t0 > 0 Then
        r0 = r0 / t0
        r1 = r1 / t0
        r2 = r2 / t0
      End If

      ' Clamps each channel to [0 .. 1] whatever alphas the controllers return.
      If r0 < 0 Then r0 = 0
      If r0 > 1 Then r0 = 1
      If r1 < 0 Then r1 = 0
      If r1 > 1 Then r1 = 1
      If r2 < 0 Then r2 = 0
      If r2 > 1 Then r2 = 1

      rr0 = r0
      rr1 = r1
      rr2 = r2
      rr3 = alpha

    End Sub

#End Region

#Region " Generate Isogonal Polygon "

    ' Generates points of an isogonal auto-intersecting polygon {m/n}
    ' [m] Number of equally spaced radii
    ' [n] Increment between successive points around the circle's circumference
    ' [s] Offset of successive points around the circle's circumference
    ' [v] Points around the polygon
    Private Sub GenerateIsogonalPolygon(ByVal m As Integer, ByVal n As Integer, ByVal s As Double, ByRef v() As ComplexNumber, ByRef count As Integer)

      Dim theta_s As Double
      Dim theta_h As Double
      Dim theta As Double
      Dim i As Integer
      Dim neg As Boolean

      ' m is forced to at least 1. An n greater than m is folded back into 1..m; for example, m =
      ' 5 and n = 7 give (6 Mod 5) + 1 = 2. s is clamped to [0 .. 1].
      If m <= 0 Then m = 1
      If n < 1 OrElse n > m Then n = ((n - 1) Mod m) + 1

      If s < 0 Then s = 0
      If s > 1 Then s = 1

      ' Produces 4·m + 2 points, for example 22 for m = 5. v is reallocated, so the caller's array
      ' is replaced and any earlier contents are lost.
      count = 4 * m + 2
      ReDim v(count - 1)

      ' theta_s is the angular step, m_2Pi / count. theta_h is a shift measured in steps. With s =
      ' 0.5 and count = 6, theta_h = 0.75.
      theta_h = s * count / 4
      theta_s = m_2Pi / count

      neg = False
      For i = 0 To count - 1

        ' Even indices are shifted back by theta_h and odd ones forward. With n = 1 and theta_h =
        ' 0.75, point 0 sits at 0.25·theta_s and point 1 at 2.75·theta_s, producing the
        ' alternating zigzag.
        If neg Then
          theta = theta_s * (n * (i + 1) + theta_h)
        Else
          theta = theta_s * (n * (i + 1) - theta_h)
        End If

        neg = Not neg

        ' Every point lies on the unit circle (cos, sin); any scaling is left to the caller.
        With v(i)
          .R = Math.Cos(theta)
          .I = Math.Sin(theta)
        End With

      Next i

    End Sub

#End Region

#Region " Generate Epicycloid and Hypocycloid "

    ' Generate points on epicycloid
    ' point : Points to generate
    ' count : Number of vertices
    ' cusps  : Number of cusps
    ' revolutions : Number of revolutions
    ' delta : Epicycloid parameter
    ' radius : Radius of epicycloid
    ' shift : Phase shift normalized to [0 .. 1]
    Private Sub GeneratePointsOnEpicycloid( _
                ByVal point() As ComplexNumber, ByVal count As Integer, _
                ByVal cusps As Integer, ByVal revolutions As Integer, _
                ByVal delta As Double, ByVal radius As Double, ByVal shift As Double)

      ' Unlike GenerateIsogonalPolygon, this fills the caller's existing array, which must already
      ' hold at least count entries. The curve is built from cusps, revolutions and delta.
      Dim curve As New Epicycloid(cusps, revolutions, delta)

      ' count samples span revolutions·m_2Pi of curve parameter. shift moves the start by a
      ' fraction of one step. For example, count = 100 and revolutions = 2 give a step of m_2Pi /
      ' 50, and shift = 0.5 starts half a step in. A count of 0 runs no iterations.
      Dim increment As Double = m_2Pi * revolutions / count
      Dim offset As Double = increment * shift

      Dim k As Integer

      ' factor maps the curve's OuterRadius onto the requested radius. For example, OuterRadius 3
      ' and radius 1 give factor 1/3.
      Dim factor As Double = radius / curve.OuterRadius
      Dim u As PointR

      For k = 0 To count - 1

        u = curve.CurvePoint(offset + k * increment)

        point(k).R = u.X * factor
        point(k).I = u.Y * factor

      Next k

    End Sub

    ' Generate points on hypocycloid
    ' point : Points to generate
    ' count : Number of vertices
    ' cusps : Number of cusps
    ' revolutions : Number of revolutions closing the path
    ' delta : Hypocycloid parameter
    ' radius : Radius of hypocycloid
    ' shift : Phase shift normalized to [0 .. 1]
    Private Sub GeneratePointsOnHypocycloid( _
                ByVal point() As ComplexNumber, ByVal count As Integer, _
                ByVal cusps As Integer, ByVal revolutions As Integer, _
                ByVal delta As Double, ByVal radius As Double, ByVal shift As Double)

      ' Same sampling and scaling as the epicycloid generator, applied to a Hypocycloid built from
      ' the same three parameters.
      Dim curve As New Hypocycloid(cusps, revolutions, delta)
      Dim increment As Double = m_2Pi * revolutions / count
      Dim offset As Double = increment * shift
      Dim k As Integer
      Dim factor As Double = radius / curve.OuterRadius
      Dim u As PointR

      For k = 0 To count - 1

        ' Each sample k is taken at parameter offset + k·increment, and its coordinates are scaled
        ' by factor into point(k).
        u = curve.CurvePoint(offset + k * increment)
        point(k).R = u.X * factor
        point(k).I = u.Y * factor

      Next k

    End Sub

#End Region

  End Class

End Namespace
