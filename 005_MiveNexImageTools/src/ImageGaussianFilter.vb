' Smooths an RGB image with a separable binomial kernel whose size (3 to 11 taps) is chosen by
' WeightType. Reset builds the one-dimensional kernel, normalizes it and stores its half-width,
' and both apply methods read that state, so Weight and the kernel must be kept in step through
' Reset. Each apply method runs two passes: one along the array's second index into a first
' buffer, then one along the first index from that buffer into a second buffer, which is returned.
' The input array is only read, and progress is reported to the ITaskController between Start and
' Finish.
Imports MiveNex.Utilities

Public Class ImageGaussianFilter
    Implements ICloneable

    ''' <summary>
    ''' Values run in the same order as the strings from WeightTypeDescriptors, so an enum value
    ''' used as an index picks its matching description.
    ''' </summary>
    Enum WeightType
        Weight3x3
        Weight5x5
        Weight7x7
        Weight9x9
        Weight11x11
    End Enum

    ''' <summary>
    ''' The Static local is created on the first call, and that same array instance is returned on
    ''' every later call.
    ''' </summary>
    Public Shared Function WeightTypeDescriptors() As String()
        Static descriptors As String()
        If descriptors Is Nothing Then
            descriptors = New String() _
            { _
                "3x3 Kernel", "5x5 Kernel", "7x7 Kernel", _
                "9x9 Kernel", "11x11 Kernel" _
            }
        End If
        Return descriptors
    End Function

    ''' <summary>
    ''' Public, but assigning it directly rebuilds neither m_Kernel nor m_Offset; the apply methods
    ''' choose their formula from Weight and index m_Kernel by it, so change it through Reset.
    ''' </summary>
    Public Weight As WeightType = WeightType.Weight5x5

    ''' <summary>
    ''' Number of taps in m_Kernel, for example 5 for Weight5x5.
    ''' </summary>
    Private m_KernelSize As Integer
    ''' <summary>
    ''' One row of binomial coefficients divided by their sum, so the weights add up to 1 and a
    ''' uniform region keeps its value.
    ''' </summary>
    Private m_Kernel As Single()
    ''' <summary>
    ''' Half-width of the kernel; along each pass, pixels closer than this to an edge are not
    ''' computed.
    ''' </summary>
    Private m_Offset As Integer

    ''' <summary>
    ''' Defaults to the 5x5 kernel, matching the initial value of the Weight field.
    ''' </summary>
    Public Sub New()
        Reset(WeightType.Weight5x5)
    End Sub

    Public Sub New(ByVal weight As WeightType)
        Reset(weight)
    End Sub

    ''' <summary>
    ''' Copies only Weight; the new instance builds its own kernel array through Reset, so no kernel
    ''' state is shared with the original.
    ''' </summary>
    Public Function Clone() As ImageGaussianFilter
        Return New ImageGaussianFilter(Weight)
    End Function

    ''' <summary>
    ''' The explicit ICloneable implementation forwards to the typed Clone.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Rebuilds m_KernelSize, m_Kernel and m_Offset for the given size; it must run before Apply,
    ''' which the constructors ensure.
    ''' </summary>
    Public Sub Reset(ByVal weight As WeightType)
        Me.Weight = weight

        Select Case Me.Weight

            Case WeightType.Weight3x3
                m_KernelSize = 3
                ' Each array is a row of Pascal's triangle; binomial weights approximate a
                ' Gaussian, and larger rows give a wider blur.
                m_Kernel = New Single() {1, 2, 1}
            Case WeightType.Weight5x5
                m_KernelSize = 5
                m_Kernel = New Single() {1, 4, 6, 4, 1}
            Case WeightType.Weight7x7
                m_KernelSize = 7
                m_Kernel = New Single() {1, 6, 15, 20, 15, 6, 1}
            Case WeightType.Weight9x9
                m_KernelSize = 9
                m_Kernel = New Single() {1, 8, 28, 56, 70, 56, 28, 8, 1}
            Case WeightType.Weight11x11
                m_KernelSize = 11
                m_Kernel = New Single() {1, 10, 45, 120, 210, 252, 210, 120, 45, 10, 1}

        End Select

        ' Example: size 5 gives (5 - 1) \ 2 = 2, so two taps on each side of the centre.
        m_Offset = (m_KernelSize - 1) \ 2

        ' The kernel is normalized by its total; for 5x5 the total is 16, giving 0.0625, 0.25,
        ' 0.375, 0.25 and 0.0625.
        Dim i As Integer
        Dim Total As Single : Total = 0.0
        For i = 0 To m_KernelSize - 1
            Total += m_Kernel(i)
        Next i
        For i = 0 To m_KernelSize - 1
            m_Kernel(i) /= Total
        Next i
    End Sub

    ''' <summary>
    ''' Returns a new array the same size as the input. If a dimension is at most 2 * m_Offset, the
    ''' inner loop of that pass is empty and the pass writes nothing; for example, a second
    ''' dimension of 4 with the 5x5 kernel gives the range 2 To 1.
    ''' </summary>
    Public Function Apply(ByVal controller As ITaskController, ByVal image As ImageRGB(,)) As ImageRGB(,)
        ' Start and Finish bracket both passes, with Update called in between.
        controller.Start("Smoothing image")

        Dim result As ImageRGB(,)

        ' Each group holds the kernel for one size. Only the group matching Weight is loaded, so
        ' the per-pixel sums read locals instead of the array.
        Dim m20, m21, m22 As Single
        Dim m30, m31, m32, m33, m34 As Single
        Dim m40, m41, m42, m43, m44, m45, m46 As Single
        Dim m50, m51, m52, m53, m54, m55, m56, m57, m58 As Single
        Dim m60, m61, m62, m63, m64, m65, m66, m67, m68, m69, m6A As Single

        Dim x, y, width, height As Integer
        ' width and height are the lengths of the first and second index; the loops below use y
        ' for the first index and x for the second.
        width = image.GetUpperBound(0) + 1
        height = image.GetUpperBound(1) + 1

        ' temp1 receives the first pass and temp2 the second; elements that are never written keep
        ' their default value.
        Dim temp1(width - 1, height - 1) As ImageRGB
        Dim temp2(width - 1, height - 1) As ImageRGB

        result = temp1

        Select Case Weight
            Case WeightType.Weight3x3
                m20 = m_Kernel(0)
                m21 = m_Kernel(1)
                m22 = m_Kernel(2)
            Case WeightType.Weight5x5
                m30 = m_Kernel(0)
                m31 = m_Kernel(1)
                m32 = m_Kernel(2)
                m33 = m_Kernel(3)
                m34 = m_Kernel(4)
            Case WeightType.Weight7x7
                m40 = m_Kernel(0)
                m41 = m_Kernel(1)
                m42 = m_Kernel(2)
                m43 = m_Kernel(3)
                m44 = m_Kernel(4)
                m45 = m_Kernel(5)
                m46 = m_Kernel(6)
            Case WeightType.Weight9x9
                m50 = m_Kernel(0)
                m51 = m_Kernel(1)
                m52 = m_Kernel(2)
                m53 = m_Kernel(3)
                m54 = m_Kernel(4)
                m55 = m_Kernel(5)
                m56 = m_Kernel(6)
                m57 = m_Kernel(7)
                m58 = m_Kernel(8)
            Case WeightType.Weight11x11
                m60 = m_Kernel(0)
                m61 = m_Kernel(1)
                m62 = m_Kernel(2)
                m63 = m_Kernel(3)
                m64 = m_Kernel(4)
                m65 = m_Kernel(5)
                m66 = m_Kernel(6)
                m67 = m_Kernel(7)
                m68 = m_Kernel(8)
                m69 = m_Kernel(9)
                m6A = m_Kernel(10)
        End Select

        Dim newRed As Single
        Dim newGreen As Single
        Dim newBlue As Single

        ' Filter horizontal:

        Dim rgb0, rgb1, rgb2, rgb3, rgb4, rgb5 As ImageRGB
        Dim rgb6, rgb7, rgb8, rgb9, rgbA As ImageRGB

        For y = 0 To width - 1
            ' Pass one is a weighted sum along the second index; for 5x5 at x = 2 it reads
            ' image(y, 0) to image(y, 4) with weights 1/16, 4/16, 6/16, 4/16 and 1/16.
            For x = m_Offset To height - 1 - m_Offset

                ' Weight is re-selected for every pixel, and each branch reads exactly
                ' m_KernelSize samples centred on x.
                Select Case Weight
                    Case WeightType.Weight3x3
                        rgb0 = image(y, x - 1)
                        rgb1 = image(y, x)
                        rgb2 = image(y, x + 1)
                        newRed = m20 * rgb0.Red + m21 * rgb1.Red + m22 * rgb2.Red
                        newGreen = m20 * rgb0.Green + m21 * rgb1.Green + m22 * rgb2.Green
                        newBlue = m20 * rgb0.Blue + m21 * rgb1.Blue + m22 * rgb2.Blue
                    Case WeightType.Weight5x5
                        rgb0 = image(y, x - 2)
                        rgb1 = image(y, x - 1)
                        rgb2 = image(y, x)
                        rgb3 = image(y, x + 1)
                        rgb4 = image(y, x + 2)
                        newRed = m30 * rgb0.Red + m31 * rgb1.Red + m32 * rgb2.Red + m33 * rgb3.Red + m34 * rgb4.Red
                        newGreen = m30 * rgb0.Green + m31 * rgb1.Green + m32 * rgb2.Green + m33 * rgb3.Green + m34 * rgb4.Green
                        newBlue = m30 * rgb0.Blue + m31 * rgb1.Blue + m32 * rgb2.Blue + m33 * rgb3.Blue + m34 * rgb4.Blue
                    Case WeightType.Weight7x7
                        rgb0 = image(y, x - 3)
                        rgb1 = image(y, x - 2)
                        rgb2 = image(y, x - 1)
                        rgb3 = image(y, x)
                        rgb4 = image(y, x + 1)
                        rgb5 = image(y, x + 2)
                        rgb6 = image(y, x + 3)
                        newRed = m40 * rgb0.Red + m41 * rgb1.Red + m42 * rgb2.Red + _
                            m43 * rgb3.Red + m44 * rgb4.Red + m45 * rgb5.Red + m46 * rgb6.Red
                        newGreen = m40 * rgb0.Green + m41 * rgb1.Green + m42 * rgb2.Green + _
                            m43 * rgb3.Green + m44 * rgb4.Green + m45 * rgb5.Green + m46 * rgb6.Green
                        newBlue = m40 * rgb0.Blue + m41 * rgb1.Blue + m42 * rgb2.Blue + _
                            m43 * rgb3.Blue + m44 * rgb4.Blue + m45 * rgb5.Blue + m46 * rgb6.Blue
                    Case WeightType.Weight9x9
                        rgb0 = image(y, x - 4)
                        rgb1 = image(y, x - 3)
                        rgb2 = image(y, x - 2)
                        rgb3 = image(y, x - 1)
                        rgb4 = image(y, x)
                        rgb5 = image(y, x + 1)
                        rgb6 = image(y, x + 2)
                        rgb7 = image(y, x + 3)
                        rgb8 = image(y, x + 4)
                        newRed = m50 * rgb0.Red + m51 * rgb1.Red + m52 * rgb2.Red + _
                            m53 * rgb3.Red + m54 * rgb4.Red + m55 * rgb5.Red + _
                            m56 * rgb6.Red + m57 * rgb7.Red + m58 * rgb8.Red
                        newGreen = m50 * rgb0.Green + m51 * rgb1.Green + m52 * rgb2.Green + _
                            m53 * rgb3.Green + m54 * rgb4.Green + m55 * rgb5.Green + _
                            m56 * rgb6.Green + m57 * rgb7.Green + m58 * rgb8.Green
                        newBlue = m50 * rgb0.Blue + m51 * rgb1.Blue + m52 * rgb2.Blue + _
                            m53 * rgb3.Blue + m54 * rgb4.Blue + m55 * rgb5.Blue + _
                            m56 * rgb6.Blue + m57 * rgb7.Blue + m58 * rgb8.Blue
                    Case WeightType.Weight11x11
                        rgb0 = image(y, x - 5)
                        rgb1 = image(y, x - 4)
                        rgb2 = image(y, x - 3)
                        rgb3 = image(y, x - 2)
                        rgb4 = image(y, x - 1)
                        rgb5 = image(y, x)
                        rgb6 = image(y, x + 1)
                        rgb7 = image(y, x + 2)
                        rgb8 = image(y, x + 3)
                        rgb9 = image(y, x + 4)
                        rgbA = image(y, x + 5)
                        newRed = m60 * rgb0.Red + m61 * rgb1.Red + m62 * rgb2.Red + m63 * rgb3.Red + m64 * rgb4.Red + _
                            m65 * rgb5.Red + m66 * rgb6.Red + m67 * rgb7.Red + m68 * rgb8.Red + m69 * rgb9.Red + m6A * rgbA.Red
                        newGreen = m60 * rgb0.Green + m61 * rgb1.Green + m62 * rgb2.Green + m63 * rgb3.Green + m64 * rgb4.Green + _
                            m65 * rgb5.Green + m66 * rgb6.Green + m67 * rgb7.Green + m68 * rgb8.Green + m69 * rgb9.Green + m6A * rgbA.Green
                        newBlue = m60 * rgb0.Blue + m61 * rgb1.Blue + m62 * rgb2.Blue + m63 * rgb3.Blue + m64 * rgb4.Blue + _
                            m65 * rgb5.Blue + m66 * rgb6.Blue + m67 * rgb7.Blue + m68 * rgb8.Blue + m69 * rgb9.Blue + m6A * rgbA.Blue
                End Select

                ' The weights sum to 1, so the total stays close to the input range; the clamps
                ' keep CByte, which rounds to nearest and raises an overflow outside 0 to 255,
                ' from failing on a value just past the limits.
                If newRed < 0.0 Then newRed = 0.0
                If newRed > 255.0 Then newRed = 255.0
                If newGreen < 0.0 Then newGreen = 0.0
                If newGreen > 255.0 Then newGreen = 255.0
                If newBlue < 0.0 Then newBlue = 0.0
                If newBlue > 255.0 Then newBlue = 255.0

                ' Only the centre element of temp1 is written here, so temp1's columns within
                ' m_Offset of either end of the second index keep their default.
                result(y, x).Red = CByte(newRed)
                result(y, x).Green = CByte(newGreen)
                result(y, x).Blue = CByte(newBlue)

            Next x
            ' Progress is reported every 128 steps of the first index as a fraction of width; the
            ' second pass restarts this fraction at 0.
            If (y And 127) = 0 Then
                controller.Update((y) / width)
            End If
        Next y

        ' image is a ByVal local, so rebinding it to temp1 leaves the caller's array untouched;
        ' from here the second pass reads the first pass's output.
        image = result
        result = temp2

        ' Filter vertical:

        For x = 0 To height - 1
            ' Running both passes equals one 2-D kernel that is the outer product of m_Kernel with
            ' itself; for 5x5 the corner weight is 1/256 and the centre weight is 36/256. Columns
            ' the first pass left at default are filtered here as well, so the output's band along
            ' the second index is a blur of default elements.
            For y = m_Offset To width - 1 - m_Offset

                Select Case Weight
                    Case WeightType.Weight3x3
                        rgb0 = image(y - 1, x)
                        rgb1 = image(y, x)
                        rgb2 = image(y + 1, x)
                        newRed = m20 * rgb0.Red + m21 * rgb1.Red + m22 * rgb2.Red
                        newGreen = m20 * rgb0.Green + m21 * rgb1.Green + m22 * rgb2.Green
                        newBlue = m20 * rgb0.Blue + m21 * rgb1.Blue + m22 * rgb2.Blue
                    Case WeightType.Weight5x5
                        rgb0 = image(y - 2, x)
                        rgb1 = image(y - 1, x)
                        rgb2 = image(y, x)
                        rgb3 = image(y + 1, x)
                        rgb4 = image(y + 2, x)
                        newRed = m30 * rgb0.Red + m31 * rgb1.Red + m32 * rgb2.Red + m33 * rgb3.Red + m34 * rgb4.Red
                        newGreen = m30 * rgb0.Green + m31 * rgb1.Green + m32 * rgb2.Green + m33 * rgb3.Green + m34 * rgb4.Green
                        newBlue = m30 * rgb0.Blue + m31 * rgb1.Blue + m32 * rgb2.Blue + m33 * rgb3.Blue + m34 * rgb4.Blue
                    Case WeightType.Weight7x7
                        rgb0 = image(y - 3, x)
                        rgb1 = image(y - 2, x)
                        rgb2 = image(y - 1, x)
                        rgb3 = image(y, x)
                        rgb4 = image(y + 1, x)
                        rgb5 = image(y + 2, x)
                        rgb6 = image(y + 3, x)
                        newRed = m40 * rgb0.Red + m41 * rgb1.Red + m42 * rgb2.Red + _
                            m43 * rgb3.Red + m44 * rgb4.Red + m45 * rgb5.Red + m46 * rgb6.Red
                        newGreen = m40 * rgb0.Green + m41 * rgb1.Green + m42 * rgb2.Green + _
                            m43 * rgb3.Green + m44 * rgb4.Green + m45 * rgb5.Green + m46 * rgb6.Green
                        newBlue = m40 * rgb0.Blue + m41 * rgb1.Blue + m42 * rgb2.Blue + _
                            m43 * rgb3.Blue + m44 * rgb4.Blue + m45 * rgb5.Blue + m46 * rgb6.Blue
                    Case WeightType.Weight9x9
                        rgb0 = image(y - 4, x)
                        rgb1 = image(y - 3, x)
                        rgb2 = image(y - 2, x)
                        rgb3 = image(y - 1, x)
                        rgb4 = image(y, x)
                        rgb5 = image(y + 1, x)
                        rgb6 = image(y + 2, x)
                        rgb7 = image(y + 3, x)
                        rgb8 = image(y + 4, x)
                        newRed = m50 * rgb0.Red + m51 * rgb1.Red + m52 * rgb2.Red + _
                            m53 * rgb3.Red + m54 * rgb4.Red + m55 * rgb5.Red + _
                            m56 * rgb6.Red + m57 * rgb7.Red + m58 * rgb8.Red
                        newGreen = m50 * rgb0.Green + m51 * rgb1.Green + m52 * rgb2.Green + _
                            m53 * rgb3.Green + m54 * rgb4.Green + m55 * rgb5.Green + _
                            m56 * rgb6.Green + m57 * rgb7.Green + m58 * rgb8.Green
                        newBlue = m50 * rgb0.Blue + m51 * rgb1.Blue + m52 * rgb2.Blue + _
                            m53 * rgb3.Blue + m54 * rgb4.Blue + m55 * rgb5.Blue + _
                            m56 * rgb6.Blue + m57 * rgb7.Blue + m58 * rgb8.Blue
                    Case WeightType.Weight11x11
                        rgb0 = image(y - 5, x)
                        rgb1 = image(y - 4, x)
                        rgb2 = image(y - 3, x)
                        rgb3 = image(y - 2, x)
                        rgb4 = image(y - 1, x)
                        rgb5 = image(y, x)
                        rgb6 = image(y + 1, x)
                        rgb7 = image(y + 2, x)
                        rgb8 = image(y + 3, x)
                        rgb9 = image(y + 4, x)
                        rgbA = image(y + 5, x)
                        newRed = m60 * rgb0.Red + m61 * rgb1.Red + m62 * rgb2.Red + m63 * rgb3.Red + m64 * rgb4.Red + _
                            m65 * rgb5.Red + m66 * rgb6.Red + m67 * rgb7.Red + m68 * rgb8.Red + m69 * rgb9.Red + m6A * rgbA.Red
                        newGreen = m60 * rgb0.Green + m61 * rgb1.Green + m62 * rgb2.Green + m63 * rgb3.Green + m64 * rgb4.Green + _
                            m65 * rgb5.Green + m66 * rgb6.Green + m67 * rgb7.Green + m68 * rgb8.Green + m69 * rgb9.Green + m6A * rgbA.Green
                        newBlue = m60 * rgb0.Blue + m61 * rgb1.Blue + m62 * rgb2.Blue + m63 * rgb3.Blue + m64 * rgb4.Blue + _
                            m65 * rgb5.Blue + m66 * rgb6.Blue + m67 * rgb7.Blue + m68 * rgb8.Blue + m69 * rgb9.Blue + m6A * rgbA.Blue
                End Select

                ' The same clamping as in pass one guards the conversion to bytes.
                If newRed < 0.0 Then newRed = 0.0
                If newRed > 255.0 Then newRed = 255.0
                If newGreen < 0.0 Then newGreen = 0.0
                If newGreen > 255.0 Then newGreen = 255.0
                If newBlue < 0.0 Then newBlue = 0.0
                If newBlue > 255.0 Then newBlue = 255.0

                result(y, x).Red = CByte(newRed)
                result(y, x).Green = CByte(newGreen)
                result(y, x).Blue = CByte(newBlue)

            Next y
            ' Progress now counts positions of the second index as a fraction of height.
            If (x And 127) = 0 Then
                controller.Update((x) / height)
            End If
        Next x

        controller.Finish()

        ' temp2 holds both passes and is returned; temp1 is needed only as the intermediate.
        Return result
    End Function

    ''' <summary>
    ''' Uses the same two-pass scheme as Apply but reads only Red and writes each result to Red,
    ''' Green and Blue. Green and Blue of the input are ignored, so this fits images whose three
    ''' channels are equal.
    ''' </summary>
    Public Function ApplyToGrayscaleImage(ByVal controller As ITaskController, ByVal image As ImageRGB(,)) As ImageRGB(,)
        controller.Start("Smoothing image")

        Dim result As ImageRGB(,)

        ' Shared by every size: m0 up to the last tap are loaded from m_Kernel, and the rest stay
        ' zero and unused.
        Dim m0, m1, m2 As Single
        Dim m3, m4, m5, m6, m7 As Single
        Dim m8, m9, mA As Single

        Dim x, y, width, height As Integer
        width = image.GetUpperBound(0) + 1
        height = image.GetUpperBound(1) + 1

        Dim temp1(width - 1, height - 1) As ImageRGB
        Dim temp2(width - 1, height - 1) As ImageRGB

        result = temp1

        Select Case Weight
            Case WeightType.Weight3x3
                m0 = m_Kernel(0)
                m1 = m_Kernel(1)
                m2 = m_Kernel(2)
            Case WeightType.Weight5x5
                m0 = m_Kernel(0)
                m1 = m_Kernel(1)
                m2 = m_Kernel(2)
                m3 = m_Kernel(3)
                m4 = m_Kernel(4)
            Case WeightType.Weight7x7
                m0 = m_Kernel(0)
                m1 = m_Kernel(1)
                m2 = m_Kernel(2)
                m3 = m_Kernel(3)
                m4 = m_Kernel(4)
                m5 = m_Kernel(5)
                m6 = m_Kernel(6)
            Case WeightType.Weight9x9
                m0 = m_Kernel(0)
                m1 = m_Kernel(1)
                m2 = m_Kernel(2)
                m3 = m_Kernel(3)
                m4 = m_Kernel(4)
                m5 = m_Kernel(5)
                m6 = m_Kernel(6)
                m7 = m_Kernel(7)
                m8 = m_Kernel(8)
            Case WeightType.Weight11x11
                m0 = m_Kernel(0)
                m1 = m_Kernel(1)
                m2 = m_Kernel(2)
                m3 = m_Kernel(3)
                m4 = m_Kernel(4)
                m5 = m_Kernel(5)
                m6 = m_Kernel(6)
                m7 = m_Kernel(7)
                m8 = m_Kernel(8)
                m9 = m_Kernel(9)
                mA = m_Kernel(10)
        End Select

        Dim newLevel As Single, level As Byte

        ' Filter horizontal:

        For y = 0 To width - 1
            ' Same index range as in Apply, so the same edge band along the second index is left
            ' unwritten.
            For x = m_Offset To height - 1 - m_Offset

                Select Case Weight
                    Case WeightType.Weight3x3
                        newLevel = m0 * image(y, x - 1).Red + m1 * image(y, x).Red + m2 * image(y, x + 1).Red
                    Case WeightType.Weight5x5
                        newLevel = m0 * image(y, x - 2).Red + m1 * image(y, x - 1).Red + m2 * image(y, x).Red + _
                            m3 * image(y, x + 1).Red + m4 * image(y, x + 2).Red
                    Case WeightType.Weight7x7
                        newLevel = m0 * image(y, x - 3).Red + m1 * image(y, x - 2).Red + m2 * image(y, x - 1).Red + _
                            m3 * image(y, x).Red + m4 * image(y, x + 1).Red + m5 * image(y, x + 2).Red + m6 * image(y, x + 3).Red
                    Case WeightType.Weight9x9
                        newLevel = m0 * image(y, x - 4).Red + m1 * image(y, x - 3).Red + m2 * image(y, x - 2).Red + _
                            m3 * image(y, x - 1).Red + m4 * image(y, x).Red + m5 * image(y, x + 1).Red + _
                            m6 * image(y, x + 2).Red + m7 * image(y, x + 3).Red + m8 * image(y, x + 4).Red
                    Case WeightType.Weight11x11
                        newLevel = m0 * image(y, x - 5).Red + m1 * image(y, x - 4).Red + m2 * image(y, x - 3).Red + _
                            m3 * image(y, x - 2).Red + m4 * image(y, x - 1).Red + m5 * image(y, x).Red + _
                            m6 * image(y, x + 1).Red + m7 * image(y, x + 2).Red + m8 * image(y, x + 3).Red + _
                            m9 * image(y, x + 4).Red + mA * image(y, x + 5).Red
                End Select

                ' Clamped before CByte for the same overflow reason as in Apply.
                If newLevel < 0.0 Then newLevel = 0.0
                If newLevel > 255.0 Then newLevel = 255.0

                level = CByte(newLevel)

                result(y, x).Red = level
                result(y, x).Green = level
                result(y, x).Blue = level

            Next x
            If (y And 127) = 0 Then
                controller.Update((y) / width)
            End If
        Next y

        ' The second pass reads only Red from temp1, which the first pass wrote into all three
        ' channels.
        image = result
        result = temp2

        ' Filter vertical:

        For x = 0 To height - 1
            ' Pass two runs along the first index over every column, including the columns the
            ' first pass did not write.
            For y = m_Offset To width - 1 - m_Offset

                Select Case Weight
                    Case WeightType.Weight3x3
                        newLevel = m0 * image(y - 1, x).Red + m1 * image(y, x).Red + m2 * image(y + 1, x).Red
                    Case WeightType.Weight5x5
                        newLevel = m0 * image(y - 2, x).Red + m1 * image(y - 1, x).Red + m2 * image(y, x).Red + _
                            m3 * image(y + 1, x).Red + m4 * image(y + 2, x).Red
                    Case WeightType.Weight7x7
                        newLevel = m0 * image(y - 3, x).Red + m1 * image(y - 2, x).Red + m2 * image(y - 1, x).Red + _
                            m3 * image(y, x).Red + m4 * image(y + 1, x).Red + m5 * image(y + 2, x).Red + m6 * image(y + 3, x).Red
                    Case WeightType.Weight9x9
                        newLevel = m0 * image(y - 4, x).Red + m1 * image(y - 3, x).Red + m2 * image(y - 2, x).Red + _
                            m3 * image(y - 1, x).Red + m4 * image(y, x).Red + m5 * image(y + 1, x).Red + _
                            m6 * image(y + 2, x).Red + m7 * image(y + 3, x).Red + m8 * image(y + 4, x).Red
                    Case WeightType.Weight11x11
                        newLevel = m0 * image(y - 5, x).Red + m1 * image(y - 4, x).Red + m2 * image(y - 3, x).Red + _
                            m3 * image(y - 2, x).Red + m4 * image(y - 1, x).Red + m5 * image(y, x).Red + _
                            m6 * image(y + 1, x).Red + m7 * image(y + 2, x).Red + m8 * image(y + 3, x).Red + _
                            m9 * image(y + 4, x).Red + mA * image(y + 5, x).Red
                End Select

                If newLevel < 0.0 Then newLevel = 0.0
                If newLevel > 255.0 Then newLevel = 255.0

                level = CByte(newLevel)

                result(y, x).Red = level
                result(y, x).Green = level
                result(y, x).Blue = level

            Next y
            If (x And 127) = 0 Then
                controller.Update((x) / height)
            End If
        Next x

        controller.Finish()

        Return result
    End Function
End Class
