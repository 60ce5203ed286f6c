''' <summary>
''' Represents kernel used for image processing.
''' </summary>
Public Class ImageProcessingKernel
    Implements ICloneable

    ''' <summary>
    ''' Square array of kernel weights.
    ''' </summary>
    Public Weight(,) As Single
    ''' <summary>
    ''' Kernel size of image processing.
    ''' </summary>
    Public Size As Integer
    ''' <summary>
    ''' Kernel offset (Size \ 2).
    ''' </summary>
    Public Offset As Integer

    ''' <summary>
    '''  Creates kernel of fixed size filled with zeros.
    ''' </summary>
    ''' <param name="size">Kernel size (must be odd)</param>
    ''' <exception cref="ArgumentException">Size is not odd.</exception>
    Public Sub New(size As Integer)
        ' Mod keeps the sign, so zero, even and negative sizes are all rejected. Valid sizes
        ' are 1, 3, 5 and so on.
        If (size Mod 2) <> 1 Then Throw New ArgumentException("kernel size must be odd", "size")
        Me.Size = size
        ' Offset is the centre index. Size 5 gives offset 2, covering taps -2 to 2 around a
        ' pixel.
        Me.Offset = Me.Size \ 2
        ReDim Weight(Me.Size - 1, Me.Size - 1)
    End Sub

    ''' <summary>
    '''  Creates kernel and fills it by weights.
    ''' </summary>
    ''' <param name="weight">Kernel weights</param>
    ''' <exception cref="ArgumentNullException">Source array is null reference</exception>
    ''' <exception cref="ArgumentException">Source array has different array dimensions</exception>
    Public Sub New(weight As Single(,))
        If weight Is Nothing Then Throw New ArgumentNullException("weight")
        Dim xmax As Integer = weight.GetUpperBound(0) + 1, ymax As Integer = weight.GetUpperBound(1) + 1
        ' An empty array gives size 0, which is even and so rejected.
        If xmax <> ymax OrElse (xmax Mod 2) <> 1 Then Throw New ArgumentException("array dimensions must be the same and must be odd", "weight")
        ' The array is copied so later changes to the caller's array do not alter this kernel.
        Me.Weight = CType(weight.Clone, Single(,))
        Me.Size = xmax
        Me.Offset = Me.Size \ 2
    End Sub

    ''' <summary>
    ''' Normalize kernel.
    ''' </summary>
    Public Sub Normalize()
        Dim sum As Single = 0, x As Integer, y As Integer
        For x = 0 To Size - 1
            For y = 0 To Size - 1
                sum += Weight(x, y)
            Next
        Next
        ' Afterwards the weights sum to 1, so a 3x3 kernel of ones becomes ninths. A zero sum
        ' raises no error but yields infinities or NaN.
        For x = 0 To Size - 1
            For y = 0 To Size - 1
                Weight(x, y) = Weight(x, y) / sum
            Next
        Next
    End Sub

    ''' <summary>
    ''' Creates deep copy of given kernel
    ''' </summary>
    Public Function Clone() As ImageProcessingKernel
        Return New ImageProcessingKernel(Me.Weight)
    End Function
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.Clone
    End Function

End Class
