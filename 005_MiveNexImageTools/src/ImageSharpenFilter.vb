Imports MiveNex.Utilities

''' <summary>
''' Unsharp masking: each pixel moves away from its Gaussian-smoothed value by Power times the
''' difference, so edges gain contrast. Weight sets the smoothing kernel.
''' </summary>
Public Class ImageSharpenFilter

    Public Weight As ImageGaussianFilter.WeightType
    Public Power As Single

    Public Sub New(ByVal weight As ImageGaussianFilter.WeightType, ByVal power As Single)
        Me.Weight = weight
        Me.Power = power
    End Sub

    ''' <summary>
    ''' Works on image in place. Pixels within the kernel radius of an edge, which the Gaussian
    ''' filter leaves unset, stay as they were. Alpha is kept.
    ''' </summary>
    Public Sub Apply(ByVal controller As ITaskController, ByVal image As ImageRGB(,))
        Dim smooth As ImageRGB(,) = New ImageGaussianFilter(Weight).Apply(controller, image)
        ' Kernel sides are 3, 5, 7, ..., so the radius is the enum value + 1.
        Dim r As Integer = CInt(Weight) + 1
        For x As Integer = r To image.GetUpperBound(0) - r
            For y As Integer = r To image.GetUpperBound(1) - r
                image(x, y).Red = Sharpen(image(x, y).Red, smooth(x, y).Red)
                image(x, y).Green = Sharpen(image(x, y).Green, smooth(x, y).Green)
                image(x, y).Blue = Sharpen(image(x, y).Blue, smooth(x, y).Blue)
            Next
        Next
    End Sub

    Private Function Sharpen(ByVal v As Byte, ByVal smooth As Byte) As Byte
        Return CByte(Math.Min(Math.Max(v + Power * (CSng(v) - smooth), 0.0F), 255.0F))
    End Function

End Class
