Option Strict On

Imports MiveNex.Utilities.XMLTools
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports System.Windows.Forms
Imports System.Linq

Namespace MiveNex.FractalTools

    Public Class AdaptiveSmoothing

        Implements ICloneable

#Region "Type declarations, constants and variables"

        Public Enum KernelType

            Epanechnikov
            Gaussian

        End Enum

        Public Enum WeightType

            Weight3x3
            Weight5x5
            Weight7x7
            Weight9x9
            Weight11x11
            Weight13x13
            Weight15x15

        End Enum


        Private Const Default_Active As Boolean = False
        Private Const Default_Type As KernelType = KernelType.Epanechnikov
        Private Const Default_Weight As WeightType = WeightType.Weight7x7
        Private Const Default_Power As Single = 1.0!

        ''' <summary>
        ''' The array is built on the first call and the same instance is returned afterwards. Its
        ''' order must follow KernelType, because Apply indexes it with CInt(Type).
        ''' </summary>
        Public Shared Function KernelTypeDescriptors() As String()

            Static descriptors() As String

            If descriptors Is Nothing Then
                descriptors = New String() {"Epanechnikov", "Gaussian"}
            End If

            Return descriptors

        End Function

        ''' <summary>
        ''' This is indexed with CInt(Weight), so entry k must describe the k-th WeightType.
        ''' </summary>
        Public Shared Function WeightTypeDescriptors() As String()

            Static descriptors() As String

            If descriptors Is Nothing Then
                descriptors = New String() {"3x3 Kernel", _
                                            "5x5 Kernel", _
                                            "7x7 Kernel", _
                                            "9x9 Kernel", _
                                            "11x11 Kernel", _
                                            "13x13 Kernel", _
                                            "15x15 Kernel"}
            End If

            Return descriptors

        End Function

        Public Active As Boolean = Default_Active
        Public Type As KernelType = Default_Type
        Public Weight As WeightType = Default_Weight
        Public Power As Single = Default_Power

        Public Const ElementName As String = "AdaptiveSmoothing"

        Private m_Count As Integer
        Private m_Kernel() As ImageProcessingKernel
        Private m_Fractal As Fractal

#End Region

        Friend Class AdaptiveSmoothingEditorNode
            Implements IPropertiesEditorNode
            Private m_Orbital As Orbital

            Public Sub New(ByVal obj As Orbital)

                m_Orbital = obj

            End Sub

            Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children

                ' Nothing marks this as a leaf node without children.
                Return Nothing

            End Function

            Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor

                Return New AdaptiveSmoothingEditor(Label, m_Orbital)

            End Function

            Private Function Label() As String Implements IPropertiesEditorNode.Label

                Return "Adaptive Smoothing"

            End Function

            Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor

                Return False

            End Function

            Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath

                Return "proppage\adpsm.htm"

            End Function

            Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor

                ' This disposes the control of the editor made by CreateEditor.
                editor.Control.Dispose()

            End Sub

        End Class


#Region "Load, save and copy"

        Friend Sub Load(ByVal xtr As XmlTextReaderEx)

            If xtr.IsElement(ElementName) Then

                Active = xtr.LoadAttribute("Active", Default_Active)
                ' Each missing attribute falls back to the same default constant that Save passes.
                ' Any element other than AdaptiveSmoothing throws.
                Type = CType(xtr.LoadAttribute("Type", GetType(KernelType), Default_Type), KernelType)
                Weight = CType(xtr.LoadAttribute("Weight", GetType(WeightType), Default_Weight), WeightType)
                Power = xtr.LoadAttribute("Power", Default_Power)

            Else

                Throw New Exception("bad file format")

            End If

        End Sub

        Friend Sub Save(ByVal xtw As XmlTextWriterEx)

            xtw.WriteStartElement(ElementName)

            xtw.SaveAttribute("Active", Active, Default_Active)
            xtw.SaveAttribute("Type", Type.ToString, Default_Type.ToString)
            xtw.SaveAttribute("Weight", Weight.ToString, Default_Weight.ToString)
            xtw.SaveAttribute("Power", Power, Default_Power)

            xtw.WriteEndElement()

        End Sub

        Public Sub Copy(ByVal source As AdaptiveSmoothing)

            Active = source.Active
            Type = source.Type
            Weight = source.Weight
            Power = source.Power

        End Sub

        ''' <summary>
        ''' This compares only the four settings, not kernels or fractal, and compares Power
        ''' exactly. A target of Nothing throws NullReferenceException.
        ''' </summary>
        Public Function Equals(ByVal target As AdaptiveSmoothing) As Boolean

            If Active <> target.Active OrElse _
               Type <> target.Type OrElse _
               Weight <> target.Weight OrElse _
               Power <> target.Power Then Return False

            Return True

        End Function

#End Region

#Region "Clone"

        Public Function Clone() As AdaptiveSmoothing

            ' Only the settings are copied, so the clone needs Solidify before Apply.
            Clone = New AdaptiveSmoothing

            Clone.Copy(Me)

        End Function


        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone

            Return Clone()

        End Function

#End Region

#Region "Kernel Preparation"

        ''' <summary>
        ''' This must run before Apply, because it sets m_Fractal and builds m_Kernel, which Apply
        ''' reads. m_Count = CInt(Weight) + 1 relies on WeightType values running 0..6 in order. For
        ''' example, Weight11x11 (4) gives 5 kernels of sizes 3, 5, 7, 9 and 11. When inactive, only
        ''' m_Fractal is set and m_Kernel is left as it was.
        ''' </summary>
        Public Sub Solidify(ByVal f As Fractal)

            'fractal pointer
            m_Fractal = f

            'exit if not active
            If Not Active Then Return

            'setup m_Count and m_Kernel()
            m_Count = CInt(Weight) + 1
            ReDim m_Kernel(m_Count - 1)

            'reset the full set of kernels 1 by 1
            Select Case Type

                Case KernelType.Epanechnikov

                    ResetEpanechnikovKernel()

                Case KernelType.Gaussian

                    ResetGaussianKernel()

            End Select

        End Sub

#Region "Kernel Creation"

        Private Sub ResetEpanechnikovKernel()

            Dim i, x, y, s As Integer
            Dim d As Double
            Dim m As ImageProcessingKernel

            'Create each kernel one by one
            For i = 0 To m_Count - 1

                'create i-th kernel
                s = (i + 1) * 2 + 1
                ' Kernel i is s x s with s = 2i+3 and offset i+1, so m_Kernel(m_Count-1) has
                ' offset m_Count, the window used for the background test in Apply.
                m = New ImageProcessingKernel(s)
                ' d = 2/s keeps the outermost column at (s-1)/s < 1. With Power 1, a 3x3 corner
                ' gives u = 8/9 and a small positive weight, while a 7x7 corner gives u of about
                ' 1.47 and weight 0. A larger Power widens the support.
                d = 2 / s

                'assign weights
                For y = 0 To s - 1
                    For x = 0 To s - 1
                        m.Weight(y, x) = CSng(Epanechnikov(d, x - m.Offset, y - m.Offset))
                    Next
                Next

                'normalize kernel
                m.Normalize()

                'save kernel in the array
                m_Kernel(i) = m

            Next

        End Sub

        ''' <summary>
        ''' The 0.75 factor cancels once the kernel is normalized; only the relative weights matter.
        ''' </summary>
        Private Function Epanechnikov(ByVal delta As Double, ByVal x As Integer, ByVal y As Integer) As Double

            Dim u As Double = (((x * delta) ^ 2 + (y * delta) ^ 2) / Power)

            If u < 1.0 Then

                Return 0.75 * (1.0 - u)

            End If

            Return 0

        End Function

        Private Sub ResetGaussianKernel()

            Dim i, x, y, s As Integer
            Dim sigma, sigmaSquared As Double
            Dim m As ImageProcessingKernel

            'Create each kernel one by one
            For i = 0 To m_Count - 1

                'create i-th kernel
                s = (i + 1) * 2 + 1
                m = New ImageProcessingKernel(s)
                ' Here sigma = Power*offset/2. With Power 1 a 3x3 kernel has sigma 0.5 and a 7x7
                ' kernel has sigma 1.5, so the kernel edge lies 2/Power standard deviations out.
                sigma = Power * m.Offset / 2
                sigmaSquared = sigma * sigma

                'assign weights to points in i-th kernel defined as e^(-d^2/2sig^2)/(2PIsig^2), d being the distance from the center of the kernel
                For y = 0 To s - 1
                    For x = 0 To s - 1
                        m.Weight(y, x) = CSng(Gaussian(sigmaSquared, x - m.Offset, y - m.Offset))
                    Next
                Next

                'now normalize the kernel so that the sum of the weights equals 1.0
                m.Normalize()

                'save kernel in the array
                m_Kernel(i) = m

            Next

        End Sub

        Private Function Gaussian(ByVal sigmaSquared As Double, ByVal x As Integer, ByVal y As Integer) As Double

            ' The 1/(2*PI*sigma^2) factor is the same for every weight and cancels in Normalize.
            Return Math.Exp(-(x * x + y * y) / (2 * sigmaSquared)) / (2 * Math.PI * sigmaSquared)

        End Function

#End Region

#End Region

        ''' <summary>
        ''' When inactive this returns the same array instance, not a copy. Solidify must have run
        ''' first. image, result and the fractal's OrbitalSample are all indexed (column, row), and
        ''' sample must cover the image bounds.
        ''' </summary>
        Public Function Apply(ByVal image(,) As ImageRGB, Optional ByVal processAlpha As Boolean = False) As ImageRGB(,)

            'exit if this filter is not active
            If Not Active Then Return image

            'local variables
            Dim col, row As Integer

            'Fractal controller
            Dim controller As ITaskController = m_Fractal.Controller

            'Will store the filtered picture
            Dim result(image.GetUpperBound(0), image.GetUpperBound(1)) As ImageRGB

            'Stats and "info" items
            Dim countBackground, countSmoothed, countOpaque As Integer
            ' kernelUsage(i) counts pixels smoothed with kernel i. Background pixels and pixels
            ' copied as given are not counted here.
            Dim kernelUsage(m_Count - 1) As Integer

            'OrbitalSampleNormalizer
            Dim densityNormalizer As OrbitalSampleNormalizer = m_Fractal.Orbital.SmoothingNormalizer

            'Orbital sampler density array
            Dim sample(,) As OrbitalSample = m_Fractal.OrbitalSample

            'Background color
            Dim backColor As ImageRGB = m_Fractal.BackColor

            ' This runs once per call, before the pixel loop reads densityNormalizer.Value.
            densityNormalizer.Normalize(controller)

            controller.Start("Smoothing data")

            '-------------------------------------------------------------------------------------------------------
            'Smooth input image
            '-------------------------------------------------------------------------------------------------------

            'picture height and width
            Dim width As Integer = image.GetUpperBound(0) + 1
            Dim height As Integer = image.GetUpperBound(1) + 1

            '2D index array used to access image pixels and sample density data
            Dim row1, row2, col1, col2 As Integer

            'The current kernel is of dimensions size x size, while its offset is such that size = 2 * offset + 1
            Dim size, offset As Integer

            'index of the kernel used for the current pixel
            Dim kernelIndex As Integer

            'this variable indicates that the current pixel is a background one
            Dim isBackground As Integer

            ' per-kernel usage stats
            Dim kernelCounter As Integer

            'determine background pixels
            Dim checkCount As Integer = m_Count * 2 + 1

            Dim sampleCount As Integer
            Dim capproximation As Double

            Dim alpha As Single, alphaWeight As Single, labelWeight As Single
            Dim kernel As ImageProcessingKernel
            Dim kernelWeight As Single
            Dim kernelWeights(,) As Single
            Dim R, G, B As Single

            'this loop smoothes all the pixels in the input image
            For col = 0 To width - 1

                'determine whether we are dealing with a background pixel
                isBackground = m_Count
                ' This primes the background count. isBackground counts consecutive scanned rows
                ' that have no samples in columns col-m_Count..col+m_Count. Starting at m_Count
                ' treats the m_Count rows above the image as empty. Rows 0..m_Count-1 are scanned
                ' here, and rows past the bottom clamp to height-1.
                For i = 0 To m_Count - 1

                    'deal with the top bottom margins
                    row1 = i
                    If row1 >= height Then row1 = height - 1
                    col1 = col - m_Count
                    col2 = col + m_Count
                    If col1 < 0 Then col1 = 0
                    If col2 >= width Then col2 = width - 1

                    isBackground += 1

                    For col3i = col1 To col2
                        If sample(col3i, row1).Count <> 0 Then

                            isBackground = 0
                            Exit For

                        End If
                    Next

                Next
                ' Each row adds row row2+m_Count, the lowest row of the window. So isBackground
                ' reaches checkCount = 2*m_Count+1 only when the whole (2*m_Count+1) square
                ' centred on the pixel holds no samples. That square is the footprint of the
                ' largest kernel: for m_Count = 3 it is 7x7. Any sample resets the count to 0.
                For row2 = 0 To height - 1

                    'advance to the next row
                    row1 = row2 + m_Count
                    If row1 >= height Then row1 = height - 1
                    col1 = col - m_Count
                    col2 = col + m_Count
                    If col1 < 0 Then col1 = 0
                    If col2 >= width Then col2 = width - 1

                    isBackground += 1

                    For col3i = col1 To col2
                        If sample(col3i, row1).Count <> 0 Then

                            isBackground = 0
                            Exit For

                        End If
                    Next

                    'deal with background; otherwise proceed
                    If isBackground >= checkCount Then

                        'copy background pixels straight through
                        countBackground += 1
                        result(col, row2) = backColor

                    Else

                        'process non-background pixels
                        countSmoothed += 1

                        ' get the center pixel sample density -----------------------------------------------------

                        sampleCount = sample(col, row2).Count
                        capproximation = 0

                        If sampleCount <> 0 Then

                            capproximation = densityNormalizer.Value(sampleCount)

                        End If

                        ' ----------------------------------------------------------------------------------------

                        size = 1
                            offset = 0
                            ' The density estimate starts from the center pixel and adds rings of
                            ' growing size. It stops once the sum reaches 1 or the ring reaches
                            ' offset m_Count, so dense regions stop with a small window.
                            Do While capproximation < 1 AndAlso offset < m_Count

                                'increment size each iteration by two, meaning increase offset by one
                                size += 2
                                offset += 1

                                'loop over kernel
                                For x1 = 0 To size - 1

                                    'get col index only once
                                    col1 = col - offset + x1
                                    ' Each pass adds only the border of the size x size square.
                                    ' The first and last columns add all their rows, and inner
                                    ' columns add just their top and bottom row, so the inner
                                    ' square from earlier passes is not counted again. Clamping
                                    ' can count the same edge pixel more than once.
                                    If col1 < 0 Then col1 = 0
                                    If col1 >= width Then col1 = width - 1

                                    'check which column/row we are dealing with: first, last or in the middle
                                    If x1 = 0 OrElse x1 = size - 1 Then

                                        'first/last column
                                        'loop over each row in between; here row is the row index scanned for this pixel
                                        For y3 = 0 To size - 1

                                            'get current row index
                                            row = row2 - offset + y3
                                            If row < 0 Then row = 0
                                            If row >= height Then row = height - 1

                                            ' Calculate contribution of all samples in the target pixel ----------------------------------

                                            sampleCount = sample(col1, row).Count
                                            if sampleCount<>0 then capproximation += densityNormalizer.Value(sampleCount)

                                        Next

                                    Else

                                        'get index for top pixel only once and only if top pixel outside image
                                        row = row2 - offset
                                        ' row2-offset is never below the last row, so only the top
                                        ' edge needs clamping.
                                        If row < 0 Then row = 0
                                        sampleCount = sample(col1, row).Count
                                        if sampleCount<>0 then capproximation += densityNormalizer.Value(sampleCount)

                                        'get bottom pixel index and check against border
                                        row = row2 - offset + size - 1
                                        ' row2+offset is never negative, so only the bottom edge
                                        ' needs clamping.
                                        If row >= height Then row = height - 1
                                        sampleCount = sample(col1, row).Count
                                        if sampleCount<>0 then capproximation += densityNormalizer.Value(sampleCount)

                                    End If


                                Next

                            Loop
                            ' The sum is averaged over size*size, and kernelIndex = m_Count -
                            ' floor(avg*(m_Count+1)) - 1 maps higher density to smaller kernels.
                            ' With m_Count = 3: avg 0.2 gives index 2 (7x7), 0.3 gives 1 (5x5) and
                            ' 0.6 gives 0 (3x3). Avg 0.75 or more gives -1, and the pixel is
                            ' copied unsmoothed.
                            capproximation /= (size * size)

                            'we now know the size of the kernel used to process the current pixel
                            kernelIndex = m_Count - CInt(Math.Floor(capproximation * (m_Count + 1))) - 1

                            'sanity check (should not happen)
                            If kernelIndex < 0 Then

                                countOpaque += 1
                                result(col, row2) = image(col, row2)

                            Else

                                'we will filter, plus a smoothing iteration will be done
                                kernel = m_Kernel(kernelIndex)
                                ' Solidify writes Weight(y, x) but here it is read as (x, y). Both
                                ' kernel shapes depend only on x^2+y^2, so the order has no effect
                                ' while the kernels stay symmetric.
                                kernelWeights = kernel.Weight
                                size = kernel.Size
                                offset = kernel.Offset

                                'reset accumulator
                                R = 0.0 : G = 0.0 : B = 0.0
                                alpha = 0.0

                                If processAlpha Then

                                    'smoothing of ARGB pixels with alpha
                                    For x1 = 0 To size - 1

                                        'get col index only once
                                        col1 = col - offset + x1
                                        If col1 < 0 Then col1 = 0
                                        If col1 >= width Then col1 = width - 1

                                        For y1 = 0 To size - 1

                                            'get current weighted 
                                            kernelWeight = kernelWeights(x1, y1)

                                            'get index for top pixel only once and only if outside image pixel outside image
                                            row1 = row2 - offset + y1
                                            If row1 < 0 Then row1 = 0
                                            If row1 >= height Then row1 = height - 1

                                            'apply alpha weighting 
                                            alphaWeight = kernelWeight * image(col1, row1).Alpha
                                            ' alpha collects the kernel-weighted alpha. Dividing
                                            ' by 255 afterwards makes each color contribution
                                            ' premultiplied by that pixel's alpha fraction.
                                            alpha += alphaWeight
                                            alphaWeight /= 255

                                            'save color contibution to pixel
                                            R += alphaWeight * image(col1, row1).Red
                                            G += alphaWeight * image(col1, row1).Green
                                            B += alphaWeight * image(col1, row1).Blue

                                        Next
                                    Next

                                    'normalize
                                    If alpha >= 0.5 AndAlso alpha <= 254.5 Then

                                        'normalization is required since we have alpha weighting and rounding to 255
                                        'will cause precision loss as alpha -> 255. For smaller alpha, normalization loss
                                        'is not significant in general. If normalization loss is zero, then rescaling
                                        'costs us nothing
                                        alphaWeight = 255.0! / alpha
                                        ' Suppose half the weight falls on a pixel with alpha 255
                                        ' and red 200, and half on alpha 0. Then alpha = 127.5 and
                                        ' R = 100, and the factor 255/127.5 = 2 restores R to 200.
                                        R *= alphaWeight
                                        G *= alphaWeight
                                        B *= alphaWeight

                                    End If

                                Else

                                    'smoothing of RGB pixels
                                    For x1 = 0 To size - 1

                                        'get col index only once
                                        col1 = col - offset + x1
                                        If col1 < 0 Then col1 = 0
                                        If col1 >= width Then col1 = width - 1

                                        For y1 = 0 To size - 1

                                            'get current weighted weight only once
                                            labelWeight = kernelWeights(x1, y1)

                                            'get index for top pixel only once and only if outside image pixel outside image
                                            row1 = row2 - offset + y1
                                            If row1 < 0 Then row1 = 0
                                            If row1 >= height Then row1 = height - 1

                                            'save color contibution to pixel
                                            R += labelWeight * image(col1, row1).Red
                                            G += labelWeight * image(col1, row1).Green
                                            B += labelWeight * image(col1, row1).Blue

                                        Next
                                    Next

                                    'alpha is fully opaque
                                    alpha = 255

                                End If

                                'Make sure the arguments are not out of range. 
                                If R < 0 Then R = 0
                                If R > 255 Then R = 255
                                If G < 0 Then G = 0
                                If G > 255 Then G = 255
                                If B < 0 Then B = 0
                                If B > 255 Then B = 255
                                If alpha < 0 Then alpha = 0
                                If alpha > 255 Then alpha = 255

                                ' CByte rounds ties to even and throws OverflowException outside
                                ' 0..255, which the clamping above prevents.
                                result(col, row2).Red = CByte(R)
                                result(col, row2).Green = CByte(G)
                                result(col, row2).Blue = CByte(B)
                                result(col, row2).Alpha = CByte(alpha)

                                kernelUsage(kernelIndex) += 1

                            End If

                        End If 'If isBackground >= checkCount

                Next 'advance to the next row

                'report progress
                If (col And 127) = 0 Then controller.Update(col / width)

            Next 'advance to the next column

            controller.Finish()

            '-----------------------------------------------------------------------------------------
            ' Info section
            '-----------------------------------------------------------------------------------------

            With m_Fractal

                ' The descriptor arrays are indexed by enum value, so their order must match
                ' KernelType and WeightType.
                .AddInfo(String.Format("Adaptive {0} Smoothing using a {1} at minimum density", _
                                           KernelTypeDescriptors()(CInt(Type)), _
                                           WeightTypeDescriptors()(CInt(Weight))), True)

                ' The Integer operands divided with / yield Double. If every pixel is background,
                ' countSmoothed is 0 and the percentages come out NaN instead of throwing.
                .AddInfo(String.Format("  Samples accepted as given due to high density: {0} ({1:f2}%)", _
                                           countOpaque, (100 * countOpaque) / countSmoothed), True)

                For i = 0 To m_Count - 1

                    kernelCounter = kernelUsage(i)
                    size = (i + 1) * 2 + 1
                    .AddInfo(String.Format("  Samples smoothed using a {0}x{0} kernel: {1} ({2:f2}%)", _
                               size, kernelCounter, (100 * kernelCounter) / countSmoothed), True)

                Next

                .AddInfo(String.Format("  Unprocessed background samples: {0}", _
                                           countBackground), True)

            End With

            '-----------------------------------------------------------------------------------------
            ' End info section
            '-----------------------------------------------------------------------------------------
            Return result

        End Function

    End Class

End Namespace
