Imports MiveNex.Utilities

''' <summary>
''' Processes image with applying 1x1 kernel to both images
''' </summary>
Public Class ImageMergeFilter
    Implements ICloneable

    Private m_ScaleFactor1 As Single
    Private m_ScaleFactor2 As Single

    ''' <summary>
    ''' Creates a new instance of ImageMergeFilter with default transform
    ''' </summary>
    Public Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Creates a new instance of ImageMergeFilter with given transform
    ''' </summary>
    Public Sub New(scaleFactor1 As Single, scaleFactor2 As Single)
        Reset(scaleFactor1, scaleFactor2)
    End Sub

    ''' <summary>
    ''' Deep copy of given ImageMergeFilter
    ''' </summary>
    Public Function Clone() As ImageMergeFilter
        Return New ImageMergeFilter(m_ScaleFactor1, m_ScaleFactor2)
    End Function
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function

    ''' <summary>
    ''' Sets default transform (equal weights)
    ''' </summary>
    Public Sub Reset()
        Reset(0.5, 0.5)
    End Sub

    ''' <summary>
    ''' Sets given transform
    ''' </summary>
    Public Sub Reset(scaleFactor1 As Single, scaleFactor2 As Single)
        m_ScaleFactor1 = scaleFactor1
        m_ScaleFactor2 = scaleFactor2
    End Sub

    Public ReadOnly Property ScaleFactor1 As Single
        Get
            Return m_ScaleFactor1
        End Get
    End Property

    Public ReadOnly Property ScaleFactor2 As Single
        Get
            Return m_ScaleFactor2
        End Get
    End Property

    ''' <summary>
    ''' Apply transform to source images, assigning results to a new result image. Returns result image.
    ''' </summary>
    Public Function Apply(controller As ITaskController, image1 As ImageRGB(,), image2 As ImageRGB(,)) As ImageRGB(,)
        ' The new image takes image1's size. A differently sized image2 is rejected by the
        ' overload below.
        Dim xmax = image1.GetUpperBound(0) + 1, ymax = image1.GetUpperBound(1) + 1, newImage(xmax - 1, ymax - 1) As ImageRGB
        Apply(controller, image1, image2, newImage)
        Return newImage
    End Function

    ''' <summary>
    ''' Apply transform to source images, assigning results to result image. Returns result image.
    ''' </summary>
    Public Function Apply(controller As ITaskController, image1 As ImageRGB(,), image2 As ImageRGB(,), imageResult As ImageRGB(,)) As ImageRGB(,)
        controller.Start("Processing image")

        Dim xmax = image1.GetUpperBound(0) + 1, ymax = image1.GetUpperBound(1) + 1, x As Integer, y As Integer
        ' Pixels are paired by index with no scaling, so both other arrays must match image1
        ' in both dimensions.
        If xmax <> image2.GetUpperBound(0) + 1 OrElse ymax <> image2.GetUpperBound(1) + 1 Then
            Throw New ArgumentException("array dimensions of input arrays must be equal", "image2")
        End If
        If xmax <> imageResult.GetUpperBound(0) + 1 OrElse ymax <> imageResult.GetUpperBound(1) + 1 Then
            Throw New ArgumentException("array dimensions of input arrays must be equal", "imageResult")
        End If

        'main loop
        For x = 0 To xmax - 1
            For y = 0 To ymax - 1
                Dim px1 As ImageRGB = image1(x, y)
                Dim px2 As ImageRGB = image2(x, y)
                ' Weights need not sum to 1. The default 0.5 and 0.5 on 200 and 100 gives 150.
                Dim red As Single = px1.Red * m_ScaleFactor1 + px2.Red * m_ScaleFactor2
                Dim green As Single = px1.Green * m_ScaleFactor1 + px2.Green * m_ScaleFactor2
                Dim blue As Single = px1.Blue * m_ScaleFactor1 + px2.Blue * m_ScaleFactor2
                'clip values to [0,255]
                If red < 0 Then red = 0
                If red > 255 Then red = 255
                If green < 0 Then green = 0
                If green > 255 Then green = 255
                If blue < 0 Then blue = 0
                If blue > 255 Then blue = 255

                ' CByte rounds to nearest with halves to even, so 127.5 becomes 128 and 126.5
                ' becomes 126.
                imageResult(x, y).Red = CByte(red)
                imageResult(x, y).Green = CByte(green)
                imageResult(x, y).Blue = CByte(blue)
            Next
            ' Progress is reported once every 128 columns, starting at column 0. "/" divides
            ' as floating point, so column 256 of 1024 reports 0.25.
            If (x And 127) = 0 Then controller.Update(x / xmax)
        Next
        controller.Finish()
        Return imageResult
    End Function

End Class
