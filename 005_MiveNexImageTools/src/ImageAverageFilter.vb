' Downscales an image by an integer factor, replacing each square block of pixels with the
' truncated mean of its red, green and blue channels. The filter does nothing until a factor of 2
' or more is set, either through the factor constructor or through Reset(scaleFactor). Before
' that, Apply hands back the input array unchanged. Once a factor is set, Apply checks that both
' image dimensions divide evenly by it and allocates a smaller output array. It then walks the
' input block by block and reports progress through the ITaskController, calling Start, then
' Update periodically, then Finish.
Option Explicit On
Option Strict On

Imports MiveNex.Geometry
Imports MiveNex.Utilities

Public Class ImageAverageFilter
    Implements ICloneable

    '*************************************************************************
    'Private Data Members
    '*************************************************************************
    Private m_Initialized As Boolean = False
    ''' <summary>
    ''' Side length of each square block that is averaged into one output pixel. It is only read
    ''' while m_Initialized is True, and Reset(scaleFactor) only stores values of 2 or more.
    ''' </summary>
    Private m_ScaleFactor As Integer

    '*************************************************************************
    'Constructors
    '*************************************************************************
    Public Sub New()
        ' Leaves the filter uninitialized, so Apply passes images through untouched until
        ' Reset(scaleFactor) is called.
        Reset()
    End Sub

    Public Sub New(ByVal scaleFactor As Integer)
        Reset(scaleFactor)
    End Sub

    '*************************************************************************
    'Clone
    '*************************************************************************
    Public Function Clone() As ImageAverageFilter
        ' An uninitialized filter clones to another uninitialized one. In that state m_ScaleFactor
        ' may be 0 or a stale value, and the factor constructor rejects anything below 2.
        If Not m_Initialized Then
            Return New ImageAverageFilter()
        End If
        Return New ImageAverageFilter(m_ScaleFactor)
    End Function
    Private Function ClonePrivate() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    '*************************************************************************
    'Adjustments
    '*************************************************************************
    Public Sub Reset()
        ' Only clears the flag. m_ScaleFactor keeps its old value but is ignored until the next
        ' Reset(scaleFactor).
        m_Initialized = False
    End Sub
    Public Sub Reset(ByVal scaleFactor As Integer)
        ' The check runs before any field changes, so a rejected factor leaves the filter's
        ' earlier state intact.
        If (scaleFactor <= 1) Then
            Throw New ArgumentException("scale factor must be > 1", "scaleFactor")
        End If

        m_ScaleFactor = scaleFactor
        m_Initialized = True
    End Sub

    '*************************************************************************
    'Apply
    '*************************************************************************
    Public Function Apply( _
      ByVal controller As ITaskController, _
      ByVal image(,) As ImageRGB) As ImageRGB(,)

        ' Returns the caller's own array, not a copy, and makes no controller calls in this case.
        If Not m_Initialized Then
            Return image
        End If

        controller.Start("Averaging image")

        Dim pixelCount As Integer
        Dim imageHeight, imageWidth, outputI, outputJ, inputI, inputJ As Integer
        Dim outputImage(,) As ImageRGB
        Dim redSum, greenSum, blueSum As Integer
        Dim bigI, bigJ As Integer

        'validate image dimensions
        imageHeight = image.GetUpperBound(0) + 1
        imageWidth = image.GetUpperBound(1) + 1
        ' Example: a 640x480 image with factor 4 passes and yields a 160x120 output. With factor
        ' 3, 640 Mod 3 = 1, so the call throws before any output is allocated.
        If ((imageWidth Mod m_ScaleFactor <> 0) OrElse (imageHeight Mod m_ScaleFactor <> 0)) Then
            Throw New ArgumentException("array dimensions must be a multiple of filter's scale factor", "image")
        End If

        'create output array
        pixelCount = m_ScaleFactor * m_ScaleFactor
        ' The sizes given here are upper bounds, hence the - 1. The check above guarantees that
        ' both divisions are exact.
        outputImage = New ImageRGB( _
            (imageHeight \ m_ScaleFactor) - 1, _
            (imageWidth \ m_ScaleFactor) - 1) {}

        'loop through image
        outputI = 0
        For inputI = 0 To imageHeight - 1 Step m_ScaleFactor
            outputJ = 0
            For inputJ = 0 To imageWidth - 1 Step m_ScaleFactor

                redSum = 0
                greenSum = 0
                blueSum = 0

                ' Factors 2 and 3 are unrolled, and every other factor visits the block with
                ' nested loops. All three paths add up the same scale-by-scale block starting at
                ' (inputI, inputJ).
                Select Case m_ScaleFactor
                    Case 2
                        Dim topleft As ImageRGB = image(inputI, inputJ)
                        Dim topright As ImageRGB = image(inputI, inputJ + 1)
                        Dim bottomleft As ImageRGB = image(inputI + 1, inputJ)
                        Dim bottomright As ImageRGB = image(inputI + 1, inputJ + 1)
                        ' Converting the first term with CInt makes every following addition
                        ' Integer arithmetic, so adding several channel values cannot exceed the
                        ' channel type's range.
                        redSum += CInt(topleft.Red) + topright.Red + bottomleft.Red + bottomright.Red
                        greenSum += CInt(topleft.Green) + topright.Green + bottomleft.Green + bottomright.Green
                        blueSum += CInt(topleft.Blue) + topright.Blue + bottomleft.Blue + bottomright.Blue
                    Case 3
                        Dim topleft As ImageRGB = image(inputI, inputJ)
                        Dim topm As ImageRGB = image(inputI, inputJ + 1)
                        Dim topright As ImageRGB = image(inputI, inputJ + 2)
                        Dim left As ImageRGB = image(inputI + 1, inputJ)
                        Dim mid As ImageRGB = image(inputI + 1, inputJ + 1)
                        Dim right As ImageRGB = image(inputI + 1, inputJ + 2)
                        Dim bottomleft As ImageRGB = image(inputI + 2, inputJ)
                        Dim bottommid As ImageRGB = image(inputI + 2, inputJ + 1)
                        Dim bottomright As ImageRGB = image(inputI + 2, inputJ + 2)
                        redSum += CInt(topleft.Red) + topm.Red + topright.Red + left.Red + mid.Red + right.Red + bottomleft.Red + bottommid.Red + bottomright.Red
                        greenSum += CInt(topleft.Green) + topm.Green + topright.Green + left.Green + mid.Green + right.Green + bottomleft.Green + bottommid.Green + bottomright.Green
                        blueSum += CInt(topleft.Blue) + topm.Blue + topright.Blue + left.Blue + mid.Blue + right.Blue + bottomleft.Blue + bottommid.Blue + bottomright.Blue
                    Case Else
                        For bigI = 0 To m_ScaleFactor - 1
                            For bigJ = 0 To m_ScaleFactor - 1
                                redSum += image(inputI + bigI, inputJ + bigJ).Red
                                greenSum += image(inputI + bigI, inputJ + bigJ).Green
                                blueSum += image(inputI + bigI, inputJ + bigJ).Blue
                            Next
                        Next
                End Select

                ' Integer division truncates. For example, a 2x2 block with reds 10, 20, 30 and 41
                ' sums to 101, and 101 \ 4 gives 25. The mean can never exceed the largest channel
                ' value in the block.
                outputImage(outputI, outputJ).Red = CByte(redSum \ pixelCount)
                outputImage(outputI, outputJ).Green = CByte(greenSum \ pixelCount)
                outputImage(outputI, outputJ).Blue = CByte(blueSum \ pixelCount)

                outputJ += 1
            Next

            outputI += 1
            ' Reports progress once every 128 output rows. The / operator divides in floating
            ' point, so the controller receives the fraction of input rows already consumed.
            If (outputI And 127) = 0 Then
                controller.Update(inputI / imageHeight)
            End If
        Next

        controller.Finish()

        Return outputImage
    End Function

End Class
