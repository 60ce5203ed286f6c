Imports MiveNex.Utilities

''' <summary>
''' Turns an oversampled image into the final one by reducing each ScaleFactor x ScaleFactor block
''' of samples to one pixel. With processAlpha the colours are weighted by their alpha, so the
''' colour of transparent samples does not bleed in, and a block with no coverage at all takes
''' BackColor.
''' </summary>
Public Class AntiAliasingFilter

    ''' <summary>
    ''' Values index MethodTypeDescriptors. None keeps the first sample of each block, Average takes
    ''' the block mean, and Average4 blends the block mean (weight 4) with the means of its four
    ''' neighbouring blocks (weight 1 each).
    ''' </summary>
    Public Enum MethodType
        None
        Average
        Average4
    End Enum

    Public Shared Function MethodTypeDescriptors() As String()
        Static descriptors As String() = {"<None>", "Average", "Average with 4 Neighbours"}
        Return descriptors
    End Function

    Public Method As MethodType
    Public ScaleFactor As Integer
    Public BackColor As ImageRGB

    Public Sub New(ByVal method As MethodType, ByVal scaleFactor As Integer, ByVal backColor As ImageRGB)
        Me.Method = method
        Me.ScaleFactor = scaleFactor
        Me.BackColor = backColor
    End Sub

    ''' <summary>
    ''' The image's dimensions must be multiples of ScaleFactor; a remainder is dropped.
    ''' </summary>
    Public Function Apply(ByVal controller As ITaskController, ByVal image As ImageRGB(,), ByVal processAlpha As Boolean) As ImageRGB(,)
        controller.Start("Anti-aliasing image")
        Dim n As Integer = ScaleFactor
        ' Samples read per block side: None reads only the block's first sample.
        Dim m As Integer = If(Method = MethodType.None, 1, n)
        Dim height As Integer = (image.GetUpperBound(0) + 1) \ n
        Dim width As Integer = (image.GetUpperBound(1) + 1) \ n
        ' Block sums: weighted red, green, blue and the alpha (or sample count) weight.
        Dim sum(height - 1, width - 1, 3) As Double
        For i As Integer = 0 To height - 1
            For j As Integer = 0 To width - 1
                For bi As Integer = 0 To m - 1
                    For bj As Integer = 0 To m - 1
                        Dim c As ImageRGB = image(i * n + bi, j * n + bj)
                        Dim a As Double = If(processAlpha, c.Alpha / 255.0, 1.0)
                        sum(i, j, 0) += c.Red * a
                        sum(i, j, 1) += c.Green * a
                        sum(i, j, 2) += c.Blue * a
                        sum(i, j, 3) += a
                    Next
                Next
            Next
            If (i And 127) = 0 Then controller.Update(0.5 * i / height)
        Next

        Dim result(height - 1, width - 1) As ImageRGB
        Dim s(3) As Double
        For i As Integer = 0 To height - 1
            For j As Integer = 0 To width - 1
                For k As Integer = 0 To 3
                    s(k) = sum(i, j, k)
                    If Method = MethodType.Average4 Then
                        ' Edge blocks use themselves in place of a missing neighbour.
                        s(k) = (4 * s(k) + sum(Math.Max(i - 1, 0), j, k) + sum(Math.Min(i + 1, height - 1), j, k) + _
                            sum(i, Math.Max(j - 1, 0), k) + sum(i, Math.Min(j + 1, width - 1), k)) / 8
                    End If
                Next
                If s(3) = 0 Then
                    result(i, j) = BackColor
                Else
                    result(i, j) = New ImageRGB(CByte(s(0) / s(3)), CByte(s(1) / s(3)), CByte(s(2) / s(3)), _
                        If(processAlpha, CByte(255 * s(3) / (m * m)), CByte(255)))
                End If
            Next
            If (i And 127) = 0 Then controller.Update(0.5 + 0.5 * i / height)
        Next
        controller.Finish()
        Return result
    End Function

End Class
