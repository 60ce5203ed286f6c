Imports System.IO
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' The library parts that no window calls: each does its work when called.
''' </summary>
<Collection("FractalTools")>
Public Class LibraryJobTests

  ''' <summary>A size x size image of one grey level, with an optional bright centre pixel.</summary>
  Private Shared Function Image(ByVal size As Integer, ByVal level As Byte, Optional ByVal centre As Byte = 0) As ImageRGB(,)
    ' Pixels are indexed (i, j) over a square and all start opaque, with the same level in red,
    ' green and blue. For size 7 the centre is (3, 3). Only the red channel of the centre is
    ' raised, and a centre of 0 (the default) leaves the image flat.
    Dim im(size - 1, size - 1) As ImageRGB
    For i As Integer = 0 To size - 1
      For j As Integer = 0 To size - 1
        im(i, j).Red = level : im(i, j).Green = level : im(i, j).Blue = level : im(i, j).Alpha = 255
      Next
    Next
    If centre <> 0 Then im(size \ 2, size \ 2).Red = centre
    Return im
  End Function

  <Fact>
  Public Sub GradientFromImageTakesTheImageColours()
    ' A GUID name keeps the image file from clashing with any other file in the temp folder.
    Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
    Using bmp As New Bitmap(64, 64), g As Graphics = Graphics.FromImage(bmp)
      g.Clear(Color.Blue)
      bmp.Save(file, Imaging.ImageFormat.Png)
    End Using
    ' The two GFI settings are shared global state, so the old values are kept here and put back
    ' in the Finally block for later tests.
    Dim oldPath As String = GlobalState.GFI_ImagePath, oldUniform As Boolean = GlobalState.GFI_UniformSpacing
    GlobalState.GFI_ImagePath = file
    GlobalState.GFI_UniformSpacing = True
    Try
      Using d As New GenerateGradientFromImage(New Gradient("From Image"))
        Dim grd As Gradient = d.Gradient()
        ' After 16 solid entries, index 8 is the middle of the gradient, and a picture that is all
        ' blue should give it a blue that outweighs red and green.
        grd.Solidify(16)
        Dim r, g, b As Single
        grd.GetRGB(8, r, g, b)
        Assert.True(b > 0.5 AndAlso r < b AndAlso g < b, String.Format("{0} {1} {2}", r, g, b))
      End Using
    Finally
      GlobalState.GFI_ImagePath = oldPath
      GlobalState.GFI_UniformSpacing = oldUniform
    End Try
  End Sub

  <Fact>
  Public Sub AverageFilterShrinksByItsScaleAveragingEachBlock()
    ' Trace: a 4x4 black image with red 200 at (0, 0), shrunk by 2, gives 2x2. Block (0, 0)
    ' averages 200, 0, 0, 0 to 50, and block (1, 1) holds only zeros.
    Dim im As ImageRGB(,) = Image(4, 0)
    im(0, 0).Red = 200
    Dim result As ImageRGB(,) = New ImageAverageFilter(2).Apply(New Task, im)
    Assert.Equal(2, result.GetLength(0))
    Assert.Equal(50, result(0, 0).Red)
    Assert.Equal(0, result(1, 1).Red)
  End Sub

  <Fact>
  Public Sub HybridMedianFilterRemovesAnIsolatedSpike()
    ' A 7x7 grey-10 image with a red 250 spike at (3, 3): the filtered centre must fall back to
    ' the surrounding 10.
    Dim result As ImageRGB(,) = New ImageHybridMedianFilter().Apply(New Task, Image(7, 10, 250))
    Assert.Equal(10, result(3, 3).Red)
  End Sub

  <Fact>
  Public Sub MergeFilterAddsScaledImages()
    ' Trace: 0.5 * 100 + 0.25 * 200 = 50 + 50 = 100 in every channel, checked here on green.
    Dim result As ImageRGB(,) = New ImageMergeFilter(0.5!, 0.25!).Apply(New Task, Image(3, 100), Image(3, 200))
    Assert.Equal(100, result(1, 1).Green)
  End Sub

  <Fact>
  Public Sub ConvolutionFilterSpreadsASpikeOverItsKernel()
    ' The plus-shaped kernel weights the four edge neighbours 0.25 each and the centre and corners
    ' 0. A 200 spike at (2, 2) therefore leaves the centre at 0, puts 0.25 * 200 = 50 on (1, 2),
    ' and leaves the diagonal (1, 1) at 0.
    Dim k(,) As Single = {{0, 0.25!, 0}, {0.25!, 0, 0.25!}, {0, 0.25!, 0}}
    Dim result As ImageRGB(,) = New ImageConvolutionFilter(k).Apply(New Task, Image(5, 0, 200))
    Assert.Equal(0, result(2, 2).Red)
    Assert.Equal(50, result(1, 2).Red)
    Assert.Equal(0, result(1, 1).Red)
  End Sub

End Class
