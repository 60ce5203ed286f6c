' Applies a square convolution kernel to each colour channel of an image, adds a constant bias
' colour, and clamps every channel to 0-255. The named presets in the four enums build fixed 3x3
' kernels and pass them to Reset(kernel) or Reset(kernel, zero), which is the one place where the
' kernel, its size, offset and bias are stored. The descriptor functions return display names in
' the same order as the matching enum members. Apply writes into a new array of the same size and
' reports progress through an ITaskController. It uses an unrolled path for 3x3 kernels and a
' general nested loop for any other size.
Option Explicit On
Option Strict On

Imports MiveNex.Geometry
Imports MiveNex.Utilities

Partial Public Class ImageConvolutionFilter
    Implements ICloneable

    '*************************************************************************
    'Filter Types
    '*************************************************************************
    Public Enum LowPassFilter
        Uniform
        Peaked
        StronglyPeaked
    End Enum

    Public Enum HighPassFilter
        VeryWeak
        Weak
        Strong
        VeryStrong
    End Enum

    Public Enum EdgeDetectionFilter
        Weak
        Strong
        VeryStrong
    End Enum

    Public Enum SpecialFilter
        Embossing
        Sobel
        SobelHorizontal
        SobelVertical
    End Enum

    '*************************************************************************
    'Get Descriptions
    '*************************************************************************
    Public Shared Function LowPassFilterDescriptors() As String()
        ' Built on the first call and held in a Static local, so every call returns the same array
        ' instance. Entries follow the LowPassFilter member order, so an enum value can index it.
        Static descriptors() As String
        If descriptors Is Nothing Then
            descriptors = New String() {"Uniform", "Peaked", "Strongly Peaked"}
        End If
        Return descriptors
    End Function

    Public Shared Function HighPassFilterDescriptors() As String()
        ' Same lazy single instance, ordered like HighPassFilter.
        Static descriptors() As String
        If descriptors Is Nothing Then
            descriptors = New String() {"Very Weak", "Weak", "Strong", "Very Strong"}
        End If
        Return descriptors
    End Function

    Public Shared Function EdgeDetectionFilterDescriptors() As String()
        ' Same lazy single instance, ordered like EdgeDetectionFilter.
        Static descriptors() As String
        If descriptors Is Nothing Then
            descriptors = New String() {"Weak", "Strong", "Very Strong"}
        End If
        Return descriptors
    End Function

    Public Shared Function SpecialFilterDescriptors() As String()
        ' Same lazy single instance, ordered like SpecialFilter.
        Static descriptors() As String
        If descriptors Is Nothing Then
            descriptors = New String() {"Embossing", "Sobel", "Sobel Horizontal", "Sobel Vertical"}
        End If
        Return descriptors
    End Function

    '*************************************************************************
    'Private Data Members
    '*************************************************************************
    Private m_Initialized As Boolean = False
    ''' <summary>
    ''' Weights taken from ImageProcessingKernel. m_KernelSize and m_Offset come from the same
    ''' object and are always set together with this field.
    ''' </summary>
    Private m_Kernel(,) As Single
    Private m_KernelSize As Integer
    ''' <summary>
    ''' Used by Apply both as the width of the image margin that is skipped and as the shift from an
    ''' output pixel to the kernel's top-left input pixel.
    ''' </summary>
    Private m_Offset As Integer
    ''' <summary>
    ''' Bias colour added to each channel sum before clamping. It is black unless a bias is given
    ''' explicitly.
    ''' </summary>
    Private m_Zero As ImageRGB

    '*************************************************************************
    'Constructors
    '*************************************************************************
    Public Sub New()
        Reset()
    End Sub

    Public Sub New(ByVal type As ImageConvolutionFilter.LowPassFilter)
        Reset(type)
    End Sub
    Public Sub New(ByVal type As ImageConvolutionFilter.HighPassFilter)
        Reset(type)
    End Sub
    Public Sub New(ByVal type As ImageConvolutionFilter.EdgeDetectionFilter)
        Reset(type)
    End Sub
    Public Sub New(ByVal type As ImageConvolutionFilter.SpecialFilter)
        Reset(type)
    End Sub

    Public Sub New(ByVal kernel(,) As Single)
        Reset(kernel)
    End Sub
    Public Sub New(ByVal kernel(,) As Single, ByVal zero As ImageRGB)
        Reset(kernel, zero)
    End Sub

    '*************************************************************************
    'Clone
    '*************************************************************************
    Public Function Clone() As ImageConvolutionFilter
        ' Rebuilds the copy through the kernel-and-bias constructor, so the clone goes through the
        ' same Reset path as any new filter.
        Return New ImageConvolutionFilter(Me.m_Kernel, Me.m_Zero)
    End Function
    Private Function ClonePrivate() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    '*************************************************************************
    'Adjustments
    '*************************************************************************
    Public Sub Reset()
        m_Kernel = Nothing
        m_Initialized = False
    End Sub

    Public Sub Reset(ByVal type As ImageConvolutionFilter.LowPassFilter)
        Select Case type
            Case ImageConvolutionFilter.LowPassFilter.Uniform
                ' Every weight is 1/9 and they sum to 1, so flat areas keep their brightness and
                ' each output is the plain mean of the 3x3 neighbourhood.
                Dim value As Single = 1.0F / 9.0F
                Reset(New Single(,) { _
                    {value, value, value}, _
                    {value, value, value}, _
                    {value, value, value}})
            Case ImageConvolutionFilter.LowPassFilter.Peaked
                ' Corners get 2, edges 4 and the centre 6, for a total of 4x2 + 4x4 + 6 = 30.
                ' Dividing by 30 keeps the weights summing to 1.
                Dim value1 As Single = 2.0F / 30.0F
                Dim value2 As Single = 4.0F / 30.0F
                Dim value3 As Single = 6.0F / 30.0F
                Reset(New Single(,) { _
                    {value1, value2, value1}, _
                    {value2, value3, value2}, _
                    {value1, value2, value1}})
            Case ImageConvolutionFilter.LowPassFilter.StronglyPeaked
                ' Eight neighbours of 1 and a centre of 12 total 20, so the weights sum to 1 with
                ' 60% of the weight on the centre pixel.
                Dim value1 As Single = 1.0F / 20.0F
                Dim value2 As Single = 12.0F / 20.0F
                Reset(New Single(,) { _
                    {value1, value1, value1}, _
                    {value1, value2, value1}, _
                    {value1, value1, value1}})
        End Select
    End Sub
    ''' <summary>
    ''' Each sharpening preset sums to 1, for example -8/12 + 20/12 = 1 and -4 + 5 = 1. Flat areas
    ''' therefore stay unchanged while differences from the neighbours are amplified.
    ''' </summary>
    Public Sub Reset(ByVal type As ImageConvolutionFilter.HighPassFilter)
        Select Case type
            Case ImageConvolutionFilter.HighPassFilter.VeryWeak
                Dim value1 As Single = -1.0F / 12.0F
                Dim value2 As Single = 20.0F / 12.0F
                Reset(New Single(,) { _
                    {value1, value1, value1}, _
                    {value1, value2, value1}, _
                    {value1, value1, value1}})
            Case ImageConvolutionFilter.HighPassFilter.Weak
                Dim value1 As Single = -1.0F / 4.0F
                Dim value2 As Single = 12.0F / 4.0F
                Reset(New Single(,) { _
                    {value1, value1, value1}, _
                    {value1, value2, value1}, _
                    {value1, value1, value1}})
            Case ImageConvolutionFilter.HighPassFilter.Strong
                Dim value1 As Single = 0.0F
                Dim value2 As Single = -1.0F
                Dim value3 As Single = 5.0F
                Reset(New Single(,) { _
                    {value1, value2, value1}, _
                    {value2, value3, value2}, _
                    {value1, value2, value1}})
            Case ImageConvolutionFilter.HighPassFilter.VeryStrong
                Dim value1 As Single = -1.0F
                Dim value2 As Single = 9.0F
                Reset(New Single(,) { _
                    {value1, value1, value1}, _
                    {value1, value2, value1}, _
                    {value1, value1, value1}})
        End Select
    End Sub
    ''' <summary>
    ''' Each edge preset sums to 0, as in -8 + 8 or 4x(-1) + 4x(-2) + 12. With the default black
    ''' bias, a flat area becomes black and only intensity changes produce non-zero output.
    ''' </summary>
    Public Sub Reset(ByVal type As ImageConvolutionFilter.EdgeDetectionFilter)
        Select Case type
            Case ImageConvolutionFilter.EdgeDetectionFilter.Weak
                Dim value1 As Single = 0.0F
                Dim value2 As Single = -1.0F
                Dim value3 As Single = 4.0F
                Reset(New Single(,) { _
                    {value1, value2, value1}, _
                    {value2, value3, value2}, _
                    {value1, value2, value1}})
            Case ImageConvolutionFilter.EdgeDetectionFilter.Strong
                Dim value1 As Single = -1.0F
                Dim value2 As Single = 8.0F
                Reset(New Single(,) { _
                    {value1, value1, value1}, _
                    {value1, value2, value1}, _
                    {value1, value1, value1}})
            Case ImageConvolutionFilter.EdgeDetectionFilter.VeryStrong
                Dim value1 As Single = -1.0F
                Dim value2 As Single = -2.0F
                Dim value3 As Single = 12.0F
                Reset(New Single(,) { _
                    {value1, value2, value1}, _
                    {value2, value3, value2}, _
                    {value1, value2, value1}})
        End Select
    End Sub
    Public Sub Reset(ByVal type As ImageConvolutionFilter.SpecialFilter)
        Select Case type
            ' The +1 and -1 weights cancel on flat areas, leaving the grey bias of 128. For
            ' example, a top-left red of 200 and a bottom-right red of 100 give 128 + 200 - 100 =
            ' 228.
            Case ImageConvolutionFilter.SpecialFilter.Embossing
                Dim value1 As Single = 1.0F
                Dim value2 As Single = 0.0F
                Dim value3 As Single = -1.0F
                Reset(New Single(,) { _
                    {value1, value2, value2}, _
                    {value2, value2, value2}, _
                    {value2, value2, value3}}, _
                    New ImageRGB(128, 128, 128))
            Case ImageConvolutionFilter.SpecialFilter.Sobel
                ' These weights sum to 0 and use a black bias, so responses that come out negative
                ' are clamped to 0 by Apply.
                Reset(New Single(,) { _
                    {-1.0F, -2.0F, -1.0F}, _
                    {0.0F, 0.0F, 0.0F}, _
                    {1.0F, 2.0F, 1.0F}})
            Case ImageConvolutionFilter.SpecialFilter.SobelHorizontal
                Reset(New Single(,) { _
                    {-1.0F, -2.0F, -1.0F}, _
                    {0.0F, 0.0F, 0.0F}, _
                    {1.0F, 2.0F, 1.0F}})
            ' Weights are arranged by column rather than by row, so this kernel responds to
            ' differences between the left and right neighbours.
            Case ImageConvolutionFilter.SpecialFilter.SobelVertical
                Reset(New Single(,) { _
                    {-1.0F, 0.0F, 1.0F}, _
                    {-2.0F, 0.0F, 2.0F}, _
                    {-1.0F, 0.0F, 1.0F}})
        End Select
    End Sub

    ''' <summary>
    ''' The kernel must be square with an odd side; it is copied, and the bias is black.
    ''' </summary>
    Public Sub Reset(ByVal kernel(,) As Single)
        ' The kernel object is built before any field is touched, so if ImageProcessingKernel
        ' rejects the array, the filter keeps its previous kernel.
        Dim k As New ImageProcessingKernel(kernel)
        m_Kernel = k.Weight
        m_KernelSize = k.Size
        m_Offset = k.Offset
        ' Every kernel-only Reset, including all presets except Embossing, leaves the bias black.
        m_Zero = New ImageRGB(0, 0, 0)
        m_Initialized = True
    End Sub

    Public Sub Reset(ByVal kernel(,) As Single, ByVal zero As ImageRGB)
        ' This call must come first, because Reset(kernel) sets a black bias that the next line
        ' then replaces.
        Reset(kernel)
        m_Zero = zero
    End Sub

    ''' <summary>
    ''' Lets callers tell whether Apply will filter the image or simply return its input.
    ''' </summary>
    Public ReadOnly Property Initialized() As Boolean
        Get
            Return m_Initialized
        End Get
    End Property
    Public ReadOnly Property KernalSize() As Integer
        Get
            Return m_KernelSize
        End Get
    End Property
    Public ReadOnly Property Offset() As Integer
        Get
            Return m_Offset
        End Get
    End Property
    Public ReadOnly Property Zero() As ImageRGB
        Get
            Return m_Zero
        End Get
    End Property

    '*************************************************************************
    'Apply
    '*************************************************************************
    Public Function Apply( _
      ByVal controller As ITaskController, _
      ByVal image(,) As ImageRGB) As ImageRGB(,)

        controller.Start("Filtering image")

        ' An uninitialized filter returns the caller's array itself, not a copy.
        If Not m_Initialized Then
            Return image
        End If

        Dim imageHeight As Integer = image.GetUpperBound(0) + 1
        Dim imageWidth As Integer = image.GetUpperBound(1) + 1
        ' The output has the same size as the input. Pixels within m_Offset of any edge fall
        ' outside the loop ranges below and are never assigned here.
        Dim outputImage(imageHeight - 1, imageWidth - 1) As ImageRGB
        Dim v00, v01, v02, v10, v11, v12, v20, v21, v22 As Single
        Dim i, j As Integer

        ' Caching the nine weights in locals avoids two-dimensional array lookups inside the
        ' per-pixel loop.
        If (m_KernelSize = 3) Then
            'save the convolution kernel values in variables for faster access
            v00 = m_Kernel(0, 0)
            v01 = m_Kernel(0, 1)
            v02 = m_Kernel(0, 2)
            v10 = m_Kernel(1, 0)
            v11 = m_Kernel(1, 1)
            v12 = m_Kernel(1, 2)
            v20 = m_Kernel(2, 0)
            v21 = m_Kernel(2, 1)
            v22 = m_Kernel(2, 2)
        End If

        'move the convolution kernel
        For i = m_Offset To imageHeight - 1 - m_Offset
            For j = m_Offset To imageWidth - 1 - m_Offset

                'get convolution sum
                Dim sumR As Single = m_Zero.Red
                Dim sumG As Single = m_Zero.Green
                Dim sumB As Single = m_Zero.Blue
                If (m_KernelSize = 3) Then

                    'special case: using a 3x3 kernel
                    Dim k00, k01, k02, k10, k11, k12, k20, k21, k22 As ImageRGB
                    ' Rows i-1 to i+1 and columns j-1 to j+1 line up with kernel cells (0,0) to
                    ' (2,2), in the same layout as the general loop.
                    k00 = image(i - 1, j - 1)
                    k01 = image(i - 1, j)
                    k02 = image(i - 1, j + 1)
                    k10 = image(i, j - 1)
                    k11 = image(i, j)
                    k12 = image(i, j + 1)
                    k20 = image(i + 1, j - 1)
                    k21 = image(i + 1, j)
                    k22 = image(i + 1, j + 1)
                    ' Multiplying a channel by a Single weight gives Single arithmetic, so
                    ' negative weights produce negative partial sums that are clamped later.
                    sumR += k00.Red * v00 + k01.Red * v01 + k02.Red * v02 + _
                            k10.Red * v10 + k11.Red * v11 + k12.Red * v12 + _
                            k20.Red * v20 + k21.Red * v21 + k22.Red * v22
                    sumG += k00.Green * v00 + k01.Green * v01 + k02.Green * v02 + _
                            k10.Green * v10 + k11.Green * v11 + k12.Green * v12 + _
                            k20.Green * v20 + k21.Green * v21 + k22.Green * v22
                    sumB += k00.Blue * v00 + k01.Blue * v01 + k02.Blue * v02 + _
                            k10.Blue * v10 + k11.Blue * v11 + k12.Blue * v12 + _
                            k20.Blue * v20 + k21.Blue * v21 + k22.Blue * v22

                Else

                    'convolve with this kernel
                    Dim ikernel, jkernel As Integer
                    Dim kvalue As Single
                    Dim ivalue, jvalue As Integer
                    For ikernel = 0 To m_KernelSize - 1
                        For jkernel = 0 To m_KernelSize - 1
                            kvalue = m_Kernel(ikernel, jkernel)
                            ' Kernel cell (0,0) lines up with image pixel (i - m_Offset, j -
                            ' m_Offset), and each later cell steps one row or column from there.
                            ivalue = i - m_Offset + ikernel
                            jvalue = j - m_Offset + jkernel
                            sumR += image(ivalue, jvalue).Red * kvalue
                            sumG += image(ivalue, jvalue).Green * kvalue
                            sumB += image(ivalue, jvalue).Blue * kvalue
                        Next
                    Next

                End If

                'saturate
                If (sumR < 0.0F) Then
                    sumR = 0.0F
                ElseIf (255.0F < sumR) Then
                    sumR = 255.0F
                End If
                If (sumG < 0.0F) Then
                    sumG = 0.0F
                ElseIf (255.0F < sumG) Then
                    sumG = 255.0F
                End If
                If (sumB < 0.0F) Then
                    sumB = 0.0F
                ElseIf (255.0F < sumB) Then
                    sumB = 255.0F
                End If

                'assign the value to the filtered image
                outputImage(i, j).Red = CByte(sumR)
                outputImage(i, j).Green = CByte(sumG)
                outputImage(i, j).Blue = CByte(sumB)
            Next

            ' Progress is reported whenever the row index is a multiple of 128. The / operator
            ' divides in floating point, giving the fraction of rows processed.
            If (i And 127) = 0 Then
                controller.Update(i / imageHeight)
            End If
        Next

        controller.Finish()

        Return outputImage
    End Function

End Class
