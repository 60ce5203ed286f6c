''' <summary>
''' Applies a hybrid median filter with a fixed reach of two pixels, choosing whole colours by their
''' distance to the other candidates instead of filtering each channel separately. For each interior
''' pixel, Apply takes one candidate from the diagonal neighbours and one from the horizontal and
''' vertical neighbours, then uses MedianRGB to choose among those two and the centre pixel.
''' </summary>
Public Class ImageHybridMedianFilter
    Implements ICloneable

    Public Function Clone() As ImageHybridMedianFilter
        Return New ImageHybridMedianFilter
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Function Apply(ByVal controller As Utilities.ITaskController, ByVal image As ImageRGB(,)) As ImageRGB(,)
        controller.Start("Median filtering image")

        Dim black As ImageRGB
        Dim Work(0 To 9) As Integer
        Dim result(image.GetUpperBound(0), image.GetUpperBound(1)) As ImageRGB
        Dim x, y, width, height As Integer
        Dim h, w As Integer
        width = image.GetUpperBound(0) + 1
        height = image.GetUpperBound(1) + 1
        black = New ImageRGB(255, 255, 255)
        h = height - 5
        w = width - 5
        For y = 0 To width - 1
            For x = 0 To height - 1
                ' Pixels within two of any edge get black, built from 255, 255, 255; for example,
                ' a height of 10 gives h = 5, so interior x runs from 2 to 7.
                If x - 2 < 0 OrElse y - 2 < 0 OrElse x - 2 > h OrElse y - 2 > w Then
                    result(y, x) = black
                Else
                    Dim rgb() As ImageRGB = {image(y - 2, x - 2), image(y - 1, x - 1), image(y + 1, x + 1), image(y + 2, x + 2), image(y - 2, x + 2), image(y - 1, x + 1), image(y + 1, x - 1), image(y + 2, x - 2), image(y, x)}
                    Dim rgb2() As ImageRGB = {image(y - 2, x), image(y - 1, x), image(y + 1, x), image(y + 2, x), image(y, x - 2), image(y, x - 1), image(y, x + 1), image(y, x + 2), image(y, x)}
                    ' MedianRGB reorders the arrays passed to it and reuses Work, whose 10 slots
                    ' cover the largest count of 9.
                    Dim rgb3() As ImageRGB = {MedianRGB(rgb, Work, 9), MedianRGB(rgb2, Work, 9), image(y, x)}
                    result(y, x) = MedianRGB(rgb3, Work, 3)
                End If
            Next x
            If (y And 127) = 0 Then
                controller.Update((y) / width)
            End If
        Next y
        controller.Finish()
        Return result
    End Function

    ''' <summary>
    ''' Scores each colour by its summed squared RGB distance to the others, selection-sorts the
    ''' first count \ 2 + 1 positions by score, and returns the one at count \ 2. For example,
    ''' scores 10, 4 and 7 sort to 4, 7 and 10, so the colour scored 7 is returned.
    ''' </summary>
    Private Function MedianRGB(ByVal rgbArray() As ImageRGB, ByVal work() As Integer, ByVal count As Integer) As ImageRGB
        Dim i, j, k, r, g, b, med, d, dr, dg, db, v As Integer
        Dim t As ImageRGB

        For i = 0 To count - 1
            j = i
            r = rgbArray(j).Red
            g = rgbArray(j).Green
            b = rgbArray(j).Blue

            med = 0

            For k = 0 To count - 1
                If i <> k Then
                    d = k
                    dr = r - rgbArray(d).Red
                    dg = g - rgbArray(d).Green
                    db = b - rgbArray(d).Blue

                    med += dr * dr + dg * dg + db * db
                End If
            Next k

            work(i) = med
        Next i

        j = count \ 2

        For i = 0 To j
            v = work(i)
            For k = i + 1 To count - 1
                If work(k) < v Then
                    v = work(k)
                    work(k) = work(i)
                    work(i) = v
                    t = rgbArray(k)
                    rgbArray(k) = rgbArray(i)
                    rgbArray(i) = t
                End If
            Next k
        Next i

        Return rgbArray(j)
    End Function


End Class
