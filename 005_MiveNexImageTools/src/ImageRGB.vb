' Packs one RGBA pixel into four bytes that a single Integer overlays, and supplies shared
' routines over two-dimensional ImageRGB arrays whose first index is the row and second the
' column. Bitmaps become arrays through LoadImage, which locks the pixels, copies them into a byte
' buffer and unpacks each row's B, G, R (and A) bytes; CreateBitmap runs the same path in reverse.
' Between those two steps the processing routines either rewrite the passed array or return a new
' one, some of them through 256-entry lookup tables. Hex text forms exist per pixel and per image,
' and HSL, HSV and Drawing.Color conversions go through channels scaled to 0..1.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging
Imports MiveNex.Geometry
Imports MiveNex.Utilities

''' <summary>Structure representing a pixel of an RGB image.</summary>
<StructLayout(LayoutKind.Explicit)> _
Public Structure ImageRGB

#Region "CONSTANTS Grayscale Luminance"

    ''' <summary>
    ''' Weights for the Luminance grayscale method. The three sum to 1, so the weighted sum of three
    ''' bytes stays within 0..255 and CByte cannot overflow.
    ''' </summary>
    Public Const RLum As Single = 0.212671
    Public Const GLum As Single = 0.71516
    Public Const BLum As Single = 0.072169

#End Region

    ''' <summary>
    ''' Explicit layout lets Value alias all four channel bytes, so one Integer assignment or
    ''' comparison covers the whole pixel. On a little-endian machine Red is the lowest byte and
    ''' Alpha the highest.
    ''' </summary>
    <FieldOffset(0)> Public Red As Byte
    <FieldOffset(1)> Public Green As Byte
    <FieldOffset(2)> Public Blue As Byte
    <FieldOffset(3)> Public Alpha As Byte
    <FieldOffset(0)> Public Value As Integer

    ''' <summary>
    ''' Index i of the returned array names GrayscaleMethod value i, so a list index can be cast
    ''' straight to the enum.
    ''' </summary>
    Public Shared Function GrayscaleMethodDescriptors() As String()
        Return New String() {"Lightness", "Luminance"}
    End Function

#Region "CREATION"

    ''' <summary>
    ''' Created once with the structure and never replaced, so every error return for a given format
    ''' hands back this same instance.
    ''' </summary>
    Private Shared bm32bppError As Bitmap = New Bitmap(10, 10, PixelFormat.Format32bppArgb)
    Private Shared bm24bppError As Bitmap = New Bitmap(10, 10, PixelFormat.Format24bppRgb)

    ''' <summary>
    ''' Chooses the 32bpp placeholder when alpha was requested and the 24bpp one otherwise.
    ''' </summary>
    Private Shared Function ErrorBitmap(Optional ByVal processAlpha As Boolean = False) As Bitmap
        If processAlpha Then
            Return bm32bppError
        End If
        Return bm24bppError
    End Function

    ''' <returns>A Bitmap representing the 2-dimensional array of ImageRGB values.</returns>
    ''' <remarks>Supports 32-bit and 24-bit Bitmaps. The returned Bitmap handle should be disposed manually.</remarks>
    ''' <param name="rgb">ImageRGB[,] array</param>
    ''' <param name="processAlpha">If TRUE, the resulting Bitmap will be 32bpp with alpha = rgb[x, y].Alpha. Otherwise, Bitmap will be 32bpp RGB, opaque.</param>
    Public Shared Function CreateBitmap(ByVal rgb As ImageRGB(,), Optional ByVal processAlpha As Boolean = False) As Bitmap
        Try
            Dim pf As PixelFormat
            If processAlpha Then
                pf = PixelFormat.Format32bppArgb
            Else
                ' Not 24bpp: Mono draws a 24bpp bitmap filled through LockBits as blank on screen.
                pf = PixelFormat.Format32bppRgb
            End If
            ' The width comes from the second dimension and the height from the first, so rgb(y,
            ' x) is row y, column x.
            Dim bm As Bitmap = New Bitmap(rgb.GetUpperBound(1) + 1, rgb.GetUpperBound(0) + 1, pf)
            Dim cx As Integer = bm.Width
            Dim cy As Integer = bm.Height
            ' GDI+ keeps pixels in memory as B, G, R, A for 32bpp (the A byte unused for 32bpp
            ' RGB), which is why each row below writes Blue first. Each row starts at a multiple of
            ' Stride, so any padding bytes at the end of a row stay zero.
            Dim data As BitmapData = bm.LockBits(New Rectangle(0, 0, cx, cy), ImageLockMode.ReadWrite, pf)
            ' Stride is the byte length of one row including padding; the buffer holds exactly cy
            ' rows of it so it can be copied in one call.
            Dim stride As Integer = data.Stride
            Dim size As Integer = cy * stride
            Dim pureData(0 To size - 1) As Byte
            Dim offset As Integer = 0
            If processAlpha Then
                For y = 0 To cy - 1
                    Dim nexti As Integer = offset
                    For x = 0 To cx - 1
                        pureData(nexti) = rgb(y, x).Blue
                        nexti += 1
                        pureData(nexti) = rgb(y, x).Green
                        nexti += 1
                        pureData(nexti) = rgb(y, x).Red
                        nexti += 1
                        pureData(nexti) = rgb(y, x).Alpha
                        nexti += 1
                    Next x
                    offset += stride
                Next y
            Else
                For y = 0 To cy - 1
                    Dim nexti As Integer = offset
                    For x = 0 To cx - 1
                        pureData(nexti) = rgb(y, x).Blue
                        nexti += 1
                        pureData(nexti) = rgb(y, x).Green
                        nexti += 1
                        pureData(nexti) = rgb(y, x).Red
                        nexti += 1
                        ' The fourth byte is set to 255 so the pixel is opaque even if the 32bpp
                        ' RGB data is later read as ARGB.
                        pureData(nexti) = 255
                        nexti += 1
                    Next x
                    offset += stride
                Next y
            End If
            ' The whole buffer, padding included, is copied into the locked memory before
            ' UnlockBits commits it to the bitmap.
            Marshal.Copy(pureData, 0, data.Scan0, size)
            bm.UnlockBits(data)
            Return bm
        Catch ex As Exception
            ' Any failure, such as an empty array or an allocation error, is reported and the
            ' caller gets Nothing instead of an exception.
            DebugOutput.Alert(String.Format("An error occurred in ImageRGB.CreateBitmap ({0}).", ex.Message))
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Yields an opaque black bitmap, since the zeroed array's Red, Green and Blue are 0 and
    ''' CreateBitmap writes alpha 255 when alpha is not processed. A size that cannot allocate the
    ''' array falls to the placeholder; failures inside CreateBitmap return Nothing.
    ''' </summary>
    Public Shared Function ClearedBitmap(ByVal size As PointI) As Bitmap
        Try
            Dim rgb(0 To size.Y - 1, 0 To size.X - 1) As ImageRGB
            Return CreateBitmap(rgb, False)
        Catch
            ' Create default Bitmap to indicate error
            Return ErrorBitmap(False)
        End Try
    End Function

    ''' <summary>
    ''' Every element receives color, including its Alpha, which survives into the bitmap only when
    ''' processAlpha is True.
    ''' </summary>
    Public Shared Function FilledBitmap(ByVal size As PointI, ByVal color As ImageRGB, Optional ByVal processAlpha As Boolean = False) As Bitmap
        Try
            Dim rgb(0 To size.Y - 1, 0 To size.X - 1) As ImageRGB
            SetImage(rgb, color)
            Return CreateBitmap(rgb, processAlpha)
        Catch
            ' Create default Bitmap to indicate error
            Return ErrorBitmap(processAlpha)
        End Try
    End Function

    ''' <summary>
    ''' Calls LoadImage0 with its default processAlpha of True, so file images are read as 32bpp
    ''' ARGB with alpha kept. The Using block disposes the bitmap once the pixels are copied out.
    ''' </summary>
    Public Shared Function LoadImage(ByVal filename As String) As ImageRGB(,)
        Try
            Using bm As Bitmap = New Bitmap(filename)
                Return LoadImage0(bm)
            End Using
        Catch ex As Exception
            DebugOutput.Alert(String.Format("An error occurred while loading image file '{0}' ({1}).", filename, ex.Message))
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike the file overload, this defaults to False, so the bitmap is read as 24bpp and every
    ''' Alpha becomes 255 unless the caller asks otherwise.
    ''' </summary>
    Public Shared Function LoadImage(ByVal bm As Bitmap, Optional ByVal processAlpha As Boolean = False) As ImageRGB(,)
        Try
            Return LoadImage0(bm, processAlpha)
        Catch ex As Exception
            DebugOutput.Alert(String.Format("An error occurred while loading the image ({0}).", ex.Message))
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads any bitmap format by asking LockBits for the requested format, which converts the
    ''' pixels, then unpacks rows into a (height, width) array.
    ''' </summary>
    Private Shared Function LoadImage0(ByVal bm As Bitmap, Optional ByVal processAlpha As Boolean = True) As ImageRGB(,)
        Dim cx As Integer = bm.Width
        Dim cy As Integer = bm.Height
        Dim pf As PixelFormat
        If processAlpha Then
            pf = PixelFormat.Format32bppArgb
        Else
            pf = PixelFormat.Format24bppRgb
        End If
        ' For 24bpp a row holds 3 bytes per pixel rounded up to the stride; e.g. a 5-pixel row
        ' uses 15 bytes and the stride is 16, so each row restarts at offset rather than at the
        ' next byte.
        Dim data As BitmapData = bm.LockBits(New Rectangle(0, 0, cx, cy), ImageLockMode.ReadOnly, pf)
        Dim stride As Integer = data.Stride
        Dim size As Integer = cy * stride
        Dim pureData(0 To size - 1) As Byte
        Dim result(0 To cy - 1, 0 To cx - 1) As ImageRGB
        Dim offset As Integer = 0

        ' The pixels are copied out and the lock released at once, so the bitmap is held locked
        ' only for the copy and not during unpacking.
        Marshal.Copy(data.Scan0, pureData, 0, size)
        bm.UnlockBits(data)

        If processAlpha Then
            For y = 0 To cy - 1
                Dim ii As Integer = offset
                For x = 0 To cx - 1
                    result(y, x).Blue = pureData(ii)
                    ii += 1
                    result(y, x).Green = pureData(ii)
                    ii += 1
                    result(y, x).Red = pureData(ii)
                    ii += 1
                    result(y, x).Alpha = pureData(ii)
                    ii += 1
                Next x
                offset += stride
            Next y
        Else
            For y = 0 To cy - 1
                Dim ii As Integer = offset
                For x = 0 To cx - 1
                    result(y, x).Blue = pureData(ii)
                    ii += 1
                    result(y, x).Green = pureData(ii)
                    ii += 1
                    result(y, x).Red = pureData(ii)
                    ii += 1
                    ' The 24bpp layout has no alpha byte, so ii advances three times per pixel and
                    ' alpha is fixed at opaque.
                    result(y, x).Alpha = 255
                Next x
                offset += stride
            Next y
        End If

        Return result
    End Function

#End Region

#Region "INITIALIZERS"

    ''' <summary>
    ''' Sets every element to opaque black. This differs from a freshly allocated array, whose
    ''' elements are all zero including Alpha.
    ''' </summary>
    Public Shared Sub ClearImage(ByVal image As ImageRGB(,))
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim black As New ImageRGB(0, 0, 0)
        For x = 0 To cx
            For y = 0 To cy
                image(x, y) = black
            Next y
        Next x
    End Sub

    ''' <summary>
    ''' Walks both dimensions and copies the whole structure, alpha included, into each element.
    ''' </summary>
    Public Shared Sub SetImage(ByVal image As ImageRGB(,), ByVal v As ImageRGB)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        For x = 0 To cx
            For y = 0 To cy
                image(x, y) = v
            Next y
        Next x
    End Sub

#End Region

#Region "IMAGE PROCESSING (in-place)"

    ''' <summary>
    ''' Rewrites Red, Green and Blue of each element with one gray value and leaves Alpha alone.
    ''' Luminance weights the channels, e.g. (100, 150, 50) gives 21.27 + 107.27 + 3.61 = 132.15,
    ''' stored as 132.
    ''' </summary>
    Public Shared Sub ConvertToGrayscale(ByVal method As GrayscaleMethod, ByVal image As ImageRGB(,))
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim val As Byte
        Dim r, g, b As Integer
        For x = 0 To cx
            For y = 0 To cy
                Select Case method
                    Case GrayscaleMethod.Luminance
                        val = CByte(image(x, y).Red * ImageRGB.RLum + image(x, y).Green * ImageRGB.GLum + image(x, y).Blue * ImageRGB.BLum)
                    Case GrayscaleMethod.Lightness
                        r = image(x, y).Red
                        g = image(x, y).Green
                        b = image(x, y).Blue
                        ' The nested tests pick the largest and smallest channel and average them,
                        ' i.e. (max + min) / 2. For (200, 100, 50): r > g, r > b, g > b, so (200 +
                        ' 50) / 2 = 125. CByte rounds halves to even, so 125.5 becomes 126.
                        If r > g Then
                            If r > b Then
                                If g > b Then
                                    val = CByte((r + b) / 2)
                                Else ' b >= g
                                    val = CByte((r + g) / 2)
                                End If
                            Else ' r <= b
                                val = CByte((b + g) / 2)
                            End If
                        Else ' g >= r
                            If g > b Then
                                If r > b Then
                                    val = CByte((g + b) / 2)
                                Else ' b >= r
                                    val = CByte((g + r) / 2)
                                End If
                            Else ' b >= g 
                                val = CByte((b + r) / 2)
                            End If
                        End If
                End Select
                image(x, y).Red = val
                image(x, y).Green = val
                image(x, y).Blue = val
            Next y
        Next x
    End Sub

    ''' <summary>
    ''' Moves each channel away from or toward the pixel's weighted brightness L. A factor of 0
    ''' gives the gray L on all channels, 1 leaves the pixel about unchanged and larger values push
    ''' channels apart. Negative factors are rejected with an alert and the image is untouched.
    ''' </summary>
    Public Shared Sub ChangeImageSaturation(ByVal image As ImageRGB(,), ByVal factor As Double)
        If factor < 0 Then
            DebugOutput.Alert("ChangeImageSaturation: factor must be greater than or equal to 0.")
            Return
        End If

        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim r, g, b As Double

        For x = 0 To cx
            For y = 0 To cy
                ' CInt widens the first factor so the square of a byte is computed as an Integer
                ' rather than overflowing Byte arithmetic.
                Dim L As Double = Math.Sqrt((CInt(image(x, y).Red) * image(x, y).Red) * 0.299 + (CInt(image(x, y).Green) * image(x, y).Green) * 0.587 + (CInt(image(x, y).Blue) * image(x, y).Blue) * 0.114)
                r = L + (image(x, y).Red - L) * factor
                g = L + (image(x, y).Green - L) * factor
                b = L + (image(x, y).Blue - L) * factor

                ' Clamping before the byte assignment is needed because the results can leave
                ' 0..255. For pure red at factor 2: L = sqrt(0.299 * 65025) ≈ 139.4, so r ≈ 370.6
                ' becomes 255 and g ≈ -139.4 becomes 0.
                If r > 255 Then r = 255
                If g > 255 Then g = 255
                If b > 255 Then b = 255
                If r < 0 Then r = 0
                If g < 0 Then g = 0
                If b < 0 Then b = 0

                image(x, y).Red = r
                image(x, y).Green = g
                image(x, y).Blue = b
            Next y
        Next x
    End Sub

    ''' <summary>
    ''' Each channel c becomes 255 - c, which always stays within 0..255; Alpha is untouched.
    ''' </summary>
    Public Shared Sub InvertImage(ByVal image As ImageRGB(,))
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        For x = 0 To cx
            For y = 0 To cy
                image(x, y).Red = 255 - image(x, y).Red
                image(x, y).Green = 255 - image(x, y).Green
                image(x, y).Blue = 255 - image(x, y).Blue
            Next y
        Next x
    End Sub

    ''' <summary>
    ''' Returns a new array with the second index reversed, the dimension CreateBitmap maps to
    ''' columns; the input is not modified.
    ''' </summary>
    Public Shared Function ReflectX(ByVal image As ImageRGB(,)) As ImageRGB(,)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim newImage(0 To cx, 0 To cy) As ImageRGB
        For x = 0 To cx
            For y = 0 To cy
                newImage(x, cy - y) = image(x, y)
            Next y
        Next x
        Return newImage
    End Function

    ''' <summary>
    ''' Returns a new array with the first index reversed, the dimension CreateBitmap maps to rows.
    ''' </summary>
    Public Shared Function ReflectY(ByVal image As ImageRGB(,)) As ImageRGB(,)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim newImage(0 To cx, 0 To cy) As ImageRGB
        For x = 0 To cx
            For y = 0 To cy
                newImage(cx - x, y) = image(x, y)
            Next y
        Next x
        Return newImage
    End Function

    ''' <summary>
    ''' Reverses both indices, which equals a 180-degree turn of the array.
    ''' </summary>
    Public Shared Function ReflectXY(ByVal image As ImageRGB(,)) As ImageRGB(,)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim newImage(0 To cx, 0 To cy) As ImageRGB
        For x = 0 To cx
            For y = 0 To cy
                newImage(cx - x, cy - y) = image(x, y)
            Next y
        Next x
        Return newImage
    End Function

    ''' <summary>
    ''' Builds a brightness table and a contrast table once and then maps every channel through
    ''' them, so the per-pixel cost is two lookups. A table is built and used only when its setting
    ''' differs from the neutral value (0 or 1). Alpha is never changed.
    ''' </summary>
    Public Shared Sub AdjustImage(ByVal image As ImageRGB(,), ByVal brightness As Integer, ByVal contrast As Single, ByVal contrastCenter As Single)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim i, x, y As Integer
        Dim brg(0 To 255), ctr(0 To 255) As Byte
        If brightness <> 0 Then
            For i = 0 To 255
                ' Brightness adds a constant and clamps; e.g. brightness 20 maps 100 to 120, and
                ' 250 to 255.
                x = i + brightness
                If x < 0 Then
                    x = 0
                ElseIf x > 255 Then
                    x = 255
                End If
                brg(i) = CByte(x)
            Next i
        End If
        If contrast <> 1 Then
            ' contrastCenter is a fraction of 255; values are stretched around this point. With
            ' contrast 1.5 and center 0.5 (127.5), 120 maps to (120 - 127.5) * 1.5 + 127.5 =
            ' 116.25, stored as 116.
            Dim center As Single = 255 * contrastCenter
            For i = 0 To 255
                x = CInt((i - center) * contrast + center)
                If x < 0 Then
                    x = 0
                ElseIf x > 255 Then
                    x = 255
                End If
                ctr(i) = CByte(x)
            Next i
        End If
        For x = 0 To cx
            For y = 0 To cy
                ' Brightness is applied first and contrast is applied to its result, so swapping
                ' the two blocks would change the output.
                If brightness <> 0 Then
                    image(x, y).Red = brg(image(x, y).Red)
                    image(x, y).Green = brg(image(x, y).Green)
                    image(x, y).Blue = brg(image(x, y).Blue)
                End If
                If contrast <> 1 Then
                    image(x, y).Red = ctr(image(x, y).Red)
                    image(x, y).Green = ctr(image(x, y).Green)
                    image(x, y).Blue = ctr(image(x, y).Blue)
                End If
            Next y
        Next x
    End Sub

    ''' <summary>
    ''' Same tables and order as the overload above, but pixels whose Red, Green and Blue all equal
    ''' preserved's are left untouched; preserved's Alpha is not compared.
    ''' </summary>
    Public Shared Sub AdjustImage(ByVal image As ImageRGB(,), ByVal brightness As Integer, ByVal contrast As Single, ByVal contrastCenter As Single, ByVal preserved As ImageRGB)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim i, x, y As Integer
        Dim brg(0 To 255), ctr(0 To 255) As Byte
        If brightness <> 0 Then
            For i = 0 To 255
                x = i + brightness
                If x < 0 Then
                    x = 0
                ElseIf x > 255 Then
                    x = 255
                End If
                brg(i) = CByte(x)
            Next i
        End If
        If contrast <> 1 Then
            Dim center As Single = 255 * contrastCenter
            For i = 0 To 255
                x = CInt((i - center) * contrast + center)
                If x < 0 Then
                    x = 0
                ElseIf x > 255 Then
                    x = 255
                End If
                ctr(i) = CByte(x)
            Next i
        End If
        For x = 0 To cx
            For y = 0 To cy
                If image(x, y).Red <> preserved.Red OrElse image(x, y).Green <> preserved.Green OrElse image(x, y).Blue <> preserved.Blue Then
                    If brightness <> 0 Then
                        image(x, y).Red = brg(image(x, y).Red)
                        image(x, y).Green = brg(image(x, y).Green)
                        image(x, y).Blue = brg(image(x, y).Blue)
                    End If
                    If contrast <> 1 Then
                        image(x, y).Red = ctr(image(x, y).Red)
                        image(x, y).Green = ctr(image(x, y).Green)
                        image(x, y).Blue = ctr(image(x, y).Blue)
                    End If
                End If
            Next y
        Next x
    End Sub

    ''' <summary>
    ''' Maps each channel i to 255 * (i / 255) ^ (1 / gamma), rounded through the + 0.5 and CByte.
    ''' For gamma 2, 64 gives 127.75 + 0.5, stored as 128. Gamma 1 returns without touching the
    ''' image.
    ''' </summary>
    Public Shared Sub ApplyGamma(ByVal image As ImageRGB(,), ByVal gamma As Single)
        Dim i, x, y As Integer
        Dim gm(0 To 255) As Byte
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)

        If gamma <> 1 Then
            For i = 0 To 255
                ' Math.Min caps the rounded value, since 255 would otherwise reach 255.5 and CByte
                ' would round it to 256 and overflow.
                gm(i) = CByte(Math.Min(255 * (CDbl(i) / 255) ^ (1 / gamma) + 0.5, 255))
            Next i

            For x = 0 To cx
                For y = 0 To cy
                    image(x, y).Red = gm(image(x, y).Red)
                    image(x, y).Green = gm(image(x, y).Green)
                    image(x, y).Blue = gm(image(x, y).Blue)
                Next y
            Next x
        End If
    End Sub

    ''' <summary>
    ''' Uses the same table as the overload above but skips pixels whose RGB matches preserved,
    ''' ignoring Alpha.
    ''' </summary>
    Public Shared Sub ApplyGamma(ByVal image As ImageRGB(,), ByVal gamma As Single, ByVal preserved As ImageRGB)
        Dim i, x, y As Integer
        Dim gm(0 To 255) As Byte
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)

        If gamma <> 1 Then
            For i = 0 To 255
                gm(i) = CByte(Math.Min(255 * (CDbl(i) / 255) ^ (1 / gamma) + 0.5, 255))
            Next i

            For x = 0 To cx
                For y = 0 To cy
                    If image(x, y).Red <> preserved.Red OrElse image(x, y).Green <> preserved.Green OrElse image(x, y).Blue <> preserved.Blue Then
                        image(x, y).Red = gm(image(x, y).Red)
                        image(x, y).Green = gm(image(x, y).Green)
                        image(x, y).Blue = gm(image(x, y).Blue)
                    End If
                Next y
            Next x
        End If
    End Sub

    ''' <summary>
    ''' grayscale must have at least the bounds of image. Each pixel is converted to ColorHSL, its
    ''' Lightness set from the matching grayscale element's Red scaled to 0..1, and the RGB fields
    ''' read back and scaled to bytes. Only Red of grayscale is read, so it is expected to hold
    ''' equal gray channels.
    ''' </summary>
    Public Shared Sub ApplyGrayscale(ByVal image As ImageRGB(,), ByVal grayscale As ImageRGB(,))
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        For x = 0 To cx
            For y = 0 To cy
                Dim HSL As ColorHSL = ColorHSL.FromImageRGB(image(x, y))
                HSL.Lightness = grayscale(x, y).Red / 255
                HSL.SyncRGB()
                image(x, y).Red = CByte(HSL.Red * 255)
                image(x, y).Green = CByte(HSL.Green * 255)
                image(x, y).Blue = CByte(HSL.Blue * 255)
            Next y
        Next x
    End Sub

#End Region

#Region "IMAGE PROCESSING (create new image)"

    ''' <summary>
    ''' Same computation as ConvertToGrayscale, written into a new array so the input stays
    ''' unchanged. The new elements' Alpha keeps its default of 0; CreateBitmap without processAlpha
    ''' writes 255 regardless.
    ''' </summary>
    Public Shared Function CreateGrayscaleImage(ByVal method As GrayscaleMethod, ByVal image As ImageRGB(,)) As ImageRGB(,)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim val As Byte
        Dim r, g, b As Integer
        Dim newImage(0 To cx, 0 To cy) As ImageRGB
        For x = 0 To cx
            For y = 0 To cy
                Select Case method
                    Case GrayscaleMethod.Luminance
                        val = CByte(image(x, y).Red * ImageRGB.RLum + image(x, y).Green * ImageRGB.GLum + image(x, y).Blue * ImageRGB.BLum)
                    Case GrayscaleMethod.Lightness
                        r = image(x, y).Red
                        g = image(x, y).Green
                        b = image(x, y).Blue
                        If r > g Then
                            If r > b Then
                                If g > b Then
                                    val = CByte((r + b) / 2)
                                Else ' b >= g
                                    val = CByte((r + g) / 2)
                                End If
                            Else ' r <= b
                                val = CByte((b + g) / 2)
                            End If
                        Else ' g >= r
                            If g > b Then
                                If r > b Then
                                    val = CByte((g + b) / 2)
                                Else ' b >= r
                                    val = CByte((g + r) / 2)
                                End If
                            Else ' b >= g 
                                val = CByte((b + r) / 2)
                            End If
                        End If
                End Select
                newImage(x, y).Red = val
                newImage(x, y).Green = val
                newImage(x, y).Blue = val
            Next y
        Next x
        Return newImage
    End Function

    ''' <summary>
    ''' Assigning a structure element copies its four bytes, so changes to the clone do not reach
    ''' the original.
    ''' </summary>
    Public Shared Function CloneImage(ByVal image As ImageRGB(,)) As ImageRGB(,)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim newImage(0 To cx, 0 To cy) As ImageRGB
        For x = 0 To cx
            For y = 0 To cy
                newImage(x, y) = image(x, y)
            Next y
        Next x
        Return newImage
    End Function

    ''' <summary>
    ''' The first dimension is ySize, matching the (row, column) layout CreateBitmap expects. Every
    ''' element starts as all zero bytes, Alpha included.
    ''' </summary>
    Public Shared Function CreateImage(ByVal xSize As Integer, ByVal ySize As Integer) As ImageRGB(,)
        Return New ImageRGB(0 To ySize - 1, 0 To xSize - 1) {}
    End Function

    Public Shared Function CreateImage(ByVal size As PointI) As ImageRGB(,)
        Return New ImageRGB(0 To size.Y - 1, 0 To size.X - 1) {}
    End Function

#End Region

#Region "SAMPLING"

    ''' <summary>
    ''' The colour at (x, y) in image coordinates scaled to 0..1 on both axes, so (0, 0) is the first
    ''' pixel and (1, 1) the last. Points outside are clamped to the edge. With interpolate the four
    ''' nearest pixels are blended, otherwise the nearest pixel is taken.
    ''' </summary>
    Public Shared Function ColorAtPoint(ByVal image As ImageRGB(,), ByVal x As Double, ByVal y As Double, ByVal interpolate As Boolean) As ImageRGB
        Dim xMax As Integer = image.GetUpperBound(1)
        Dim yMax As Integer = image.GetUpperBound(0)
        x = Math.Min(Math.Max(x, 0.0), 1.0) * xMax
        y = Math.Min(Math.Max(y, 0.0), 1.0) * yMax
        ' CInt rounds to the nearest index, halves to even, giving nearest-pixel sampling.
        If Not interpolate Then Return image(CInt(y), CInt(x))
        Dim x0 As Integer = CInt(Math.Floor(x)), y0 As Integer = CInt(Math.Floor(y))
        ' At the last row or column x1 or y1 stays on the edge, and the fraction there is 0, so
        ' the missing neighbour gets no weight. E.g. on a 3 by 5 image (yMax 2, xMax 4), x = 0.6
        ' and y = 0.5 give x = 2.4 and y = 1.0, so x0 = 2, x1 = 3, fx = 0.4, fy = 0, and the
        ' result is 0.6 of column 2 plus 0.4 of column 3 in row 1.
        Dim x1 As Integer = Math.Min(x0 + 1, xMax), y1 As Integer = Math.Min(y0 + 1, yMax)
        Dim fx As Double = x - x0, fy As Double = y - y0
        Dim c00 As ImageRGB = image(y0, x0), c01 As ImageRGB = image(y0, x1)
        Dim c10 As ImageRGB = image(y1, x0), c11 As ImageRGB = image(y1, x1)
        ' The four weights sum to 1, so each blended channel stays within 0..255 and CByte cannot
        ' overflow. Alpha is blended the same way.
        Dim w00 As Double = (1 - fx) * (1 - fy), w01 As Double = fx * (1 - fy)
        Dim w10 As Double = (1 - fx) * fy, w11 As Double = fx * fy
        Return New ImageRGB(CByte(w00 * c00.Red + w01 * c01.Red + w10 * c10.Red + w11 * c11.Red), _
                            CByte(w00 * c00.Green + w01 * c01.Green + w10 * c10.Green + w11 * c11.Green), _
                            CByte(w00 * c00.Blue + w01 * c01.Blue + w10 * c10.Blue + w11 * c11.Blue), _
                            CByte(w00 * c00.Alpha + w01 * c01.Alpha + w10 * c10.Alpha + w11 * c11.Alpha))
    End Function

#End Region

#Region "ImageRGB[,] SERIALIZATION"

    ''' <summary>
    ''' Writes each element as six hex digits RRGGBB, dropping Alpha. Elements along the second
    ''' dimension are joined by spaces into one line and lines for the first dimension are joined by
    ''' vbNewLine; e.g. a 1 by 2 image of red and white gives "FF0000 FFFFFF". LoadImageData reads
    ''' this format back.
    ''' </summary>
    Public Shared Function ImageDataString(ByVal image As ImageRGB(,)) As String
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim xline(0 To cx) As String
        Dim yline(0 To cy) As String
        Dim x As Integer
        Dim y As Integer
        For y = 0 To cx
            For x = 0 To cy
                yline(x) = image(y, x).Red.ToString("X2") & image(y, x).Green.ToString("X2") & image(y, x).Blue.ToString("X2")
            Next x
            ' yline is reused for every line; Join builds a new string each time, so earlier lines
            ' are not affected by later writes.
            xline(y) = String.Join(" ", yline)
        Next y
        Return String.Join(vbNewLine, xline)
    End Function

    ''' <summary>
    ''' Fills an existing array from ImageDataString text and sets every filled element's Alpha to
    ''' 255. If the line count differs from the first dimension nothing is changed; a line with the
    ''' wrong number of fields is skipped and its elements keep their old values. A field shorter
    ''' than six characters makes Substring throw, and non-hex digits make Byte.Parse throw.
    ''' </summary>
    Public Shared Sub LoadImageData(ByVal image As ImageRGB(,), ByVal s As String)
        Dim cy As Integer = image.GetUpperBound(1)
        Dim cx As Integer = image.GetUpperBound(0)
        Dim x As Integer
        Dim y As Integer
        Dim xstrings As String() = Split(s, vbNewLine)
        If xstrings.Length = cx + 1 Then
            Dim ystrings As String()
            Dim cs As String

            For x = 0 To cx
                ystrings = Split(xstrings(x), " ")
                If ystrings.Length = cy + 1 Then
                    For y = 0 To cy
                        cs = ystrings(y)
                        image(x, y).Red = Byte.Parse(cs.Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
                        image(x, y).Green = Byte.Parse(cs.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
                        image(x, y).Blue = Byte.Parse(cs.Substring(4, 2), Globalization.NumberStyles.AllowHexSpecifier)
                        image(x, y).Alpha = 255
                    Next y
                End If
            Next x
        End If
    End Sub

#End Region

#Region "ImageRGB NEW"

    ''' <summary>
    ''' Sets all four channel bytes at once through the Value overlay; on a little-endian machine
    ''' &amp;HFF0000FF gives Red 255, Green 0, Blue 0, Alpha 255.
    ''' </summary>
    Public Shared Function FromValue(ByVal v As Integer) As ImageRGB
        Dim rgb As New ImageRGB
        rgb.Value = v
        Return rgb
    End Function

    ''' <summary>
    ''' Starts from an all-zero pixel, so a string whose length is neither 6 nor 8 yields all four
    ''' bytes zero.
    ''' </summary>
    Public Shared Function FromHexString(ByVal s As String) As ImageRGB
        Dim rgb As New ImageRGB
        rgb.ResetFromHexString(s)
        Return rgb
    End Function

    Public Sub New(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte, ByVal alpha As Byte)
        Me.Red = red
        Me.Green = green
        Me.Blue = blue
        Me.Alpha = alpha
    End Sub

    Public Sub New(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte)
        Me.Red = red
        Me.Green = green
        Me.Blue = blue
        Me.Alpha = 255
    End Sub

    Public Sub New(ByVal value As Integer)
        Me.Value = value
    End Sub

    ''' <summary>
    ''' Only R, G and B are copied; the color's own alpha is ignored and the pixel is made opaque.
    ''' </summary>
    Public Sub New(ByVal color As Drawing.Color)
        Me.Red = color.R
        Me.Green = color.G
        Me.Blue = color.B
        Me.Alpha = 255
    End Sub

    ''' <summary>
    ''' Assumes the HSL object's Red, Green and Blue are in 0..1; values above about 1.002 would
    ''' overflow CByte after scaling.
    ''' </summary>
    Public Sub New(ByVal colorHSL As ColorHSL)
        Me.Red = CByte(colorHSL.Red * 255)
        Me.Green = CByte(colorHSL.Green * 255)
        Me.Blue = CByte(colorHSL.Blue * 255)
        Me.Alpha = 255
    End Sub

    Public Sub New(ByVal colorHSV As ColorHSV)
        Me.Red = CByte(colorHSV.Red * 255)
        Me.Green = CByte(colorHSV.Green * 255)
        Me.Blue = CByte(colorHSV.Blue * 255)
        Me.Alpha = 255
    End Sub

#End Region

#Region "ImageRGB INSTANCE METHODS"

    ''' <summary>
    ''' Compares the overlaid Integer, so all four bytes must match; two pixels with the same RGB
    ''' but different Alpha are not equal.
    ''' </summary>
    Public Function Equals(ByVal rgb As ImageRGB) As Boolean
        Return Me.Value = rgb.Value
    End Function

    Public Property ColorHSL() As ColorHSL
        Get
            ' Alpha does not take part in the conversion, and the setter below writes only RGB, so
            ' Alpha survives a round trip unchanged.
            Return ColorHSL.FromRGB(Me.Red / 255.0F, Me.Green / 255.0F, Me.Blue / 255.0F)
        End Get
        Set(ByVal c As ColorHSL)
            Me.Red = CByte(c.Red * 255)
            Me.Green = CByte(c.Green * 255)
            Me.Blue = CByte(c.Blue * 255)
        End Set
    End Property

    Public Property ColorHSV() As ColorHSV
        Get
            Return ColorHSV.FromRGB(Me.Red / 255.0F, Me.Green / 255.0F, Me.Blue / 255.0F)
        End Get
        Set(ByVal c As ColorHSV)
            Me.Red = CByte(c.Red * 255)
            Me.Green = CByte(c.Green * 255)
            Me.Blue = CByte(c.Blue * 255)
        End Set
    End Property

    Public Property Color() As Drawing.Color
        Get
            ' The three-argument FromArgb makes the Color opaque, so Alpha is not carried over;
            ' the setter likewise leaves Alpha as it was.
            Return Drawing.Color.FromArgb(CInt(Me.Red), CInt(Me.Green), CInt(Me.Blue))
        End Get
        Set(ByVal c As Drawing.Color)
            Me.Red = c.R
            Me.Green = c.G
            Me.Blue = c.B
        End Set
    End Property

    ''' <summary>
    ''' Produces RRGGBB, or RRGGBBAA when includeAlpha is True, the two forms ResetFromHexString
    ''' accepts.
    ''' </summary>
    Public Function ToHexString(Optional ByVal includeAlpha As Boolean = False) As String
        If includeAlpha Then
            Return Me.Red.ToString("X2") & Me.Green.ToString("X2") & Me.Blue.ToString("X2") & Me.Alpha.ToString("X2")
        End If
        Return Me.Red.ToString("X2") & Me.Green.ToString("X2") & Me.Blue.ToString("X2")
    End Function

    ''' <summary>
    ''' Parses two hex digits per channel. Six characters set Alpha to 255 and eight read it from
    ''' the last pair; any other length leaves the pixel unchanged.
    ''' </summary>
    Public Sub ResetFromHexString(ByVal s As String)
        If s.Length = 6 Then
            Me.Red = Byte.Parse(s.Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
            Me.Green = Byte.Parse(s.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
            Me.Blue = Byte.Parse(s.Substring(4, 2), Globalization.NumberStyles.AllowHexSpecifier)
            Me.Alpha = 255
        ElseIf s.Length = 8 Then
            Me.Red = Byte.Parse(s.Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
            Me.Green = Byte.Parse(s.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
            Me.Blue = Byte.Parse(s.Substring(4, 2), Globalization.NumberStyles.AllowHexSpecifier)
            Me.Alpha = Byte.Parse(s.Substring(6, 2), Globalization.NumberStyles.AllowHexSpecifier)
        End If
    End Sub

#End Region

#Region "ENUMERATIONS"

    ''' <summary>Enumerates the different possible grayscale methods.</summary>
    Public Enum GrayscaleMethod
        ''' <summary>Grayscale method based on lightness.</summary>
        Lightness = 0
        ''' <summary>Grayscale method based on luminance.</summary>
        Luminance = 1
    End Enum

#End Region

End Structure
