' Paints a solid frame, Size pixels thick and filled with Color, around the edges of an image. It
' overwrites the caller's array in place instead of returning a new one. Reset() sets a 4-pixel
' white frame, and Size and Color are public fields that can be changed freely before Apply.
Option Explicit On
Option Strict On

Public Class ImageBorder
    Implements ICloneable

    '*************************************************************************
    'Public Data Members
    '*************************************************************************
    Public Size As Integer
    Public Color As ImageRGB

    '*************************************************************************
    'Constructors
    '*************************************************************************
    Public Sub New()
        Reset()
    End Sub

    Public Sub New(ByVal size As Integer, ByVal color As ImageRGB)
        Reset(size, color)
    End Sub

    '*************************************************************************
    'Clone
    '*************************************************************************
    Public Function Clone() As ImageBorder
        Return New ImageBorder(Size, Color)
    End Function
    Private Function ClonePrivate() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    '*************************************************************************
    'Adjustments
    '*************************************************************************
    Public Sub Reset()
        Reset(4, New ImageRGB(255, 255, 255))
    End Sub
    Public Sub Reset(ByVal size As Integer, ByVal color As ImageRGB)
        Me.Size = size
        Me.Color = color
    End Sub

    '*************************************************************************
    'Apply
    '*************************************************************************
    Public Sub Apply(ByVal image(,) As ImageRGB)
        Dim i, j As Integer
        Dim topEndJ, bottomStartJ As Integer
        Dim leftEndI, rightStartI As Integer

        'get region endpoints
        Dim imageHeight As Integer = image.GetUpperBound(0) + 1
        Dim imageWidth As Integer = image.GetUpperBound(1) + 1
        ' topEndJ is the first column of the right strip and bottomStartJ is the number of left
        ' columns. For example, width 10 with Size 4 paints columns 0-3 and 6-9. leftEndI and
        ' rightStartI do the same for rows.
        topEndJ = Math.Max(0, imageWidth - Size)
        bottomStartJ = Math.Min(imageWidth, Size)
        leftEndI = Math.Max(0, imageHeight - Size)
        rightStartI = Math.Min(imageHeight, Size)

        'draw left and right border
        For i = 0 To imageHeight - 1
            For j = 0 To bottomStartJ - 1
                image(i, j) = Color
            Next
            For j = topEndJ To imageWidth - 1
                image(i, j) = Color
            Next
        Next

        'draw top and bottom border
        For j = 0 To imageWidth - 1
            For i = 0 To rightStartI - 1
                image(i, j) = Color
            Next
            For i = leftEndI To imageHeight - 1
                image(i, j) = Color
            Next
        Next

    End Sub

End Class
