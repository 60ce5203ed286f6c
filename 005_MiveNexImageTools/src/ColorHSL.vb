''' <summary>
''' A colour held both as red, green and blue and as hue, saturation and lightness. Red, Green,
''' Blue, Saturation and Lightness lie in 0..1 and Hue is in degrees, 0..360. SyncRGB and SyncHSL
''' bring one side up to date after the other was changed.
''' </summary>
Public Structure ColorHSL

    Public Enum RGBIndexEnum
        Red = 0
        Green = 1
        Blue = 2
    End Enum

    Public Red As Single
    Public Green As Single
    Public Blue As Single
    Public Hue As Single
    Public Saturation As Single
    Public Lightness As Single

    Public Shared Function FromRGB(ByVal red As Single, ByVal green As Single, ByVal blue As Single) As ColorHSL
        FromRGB.ResetRGB(red, green, blue)
    End Function

    Public Shared Function FromHSL(ByVal hue As Single, ByVal saturation As Single, ByVal lightness As Single) As ColorHSL
        FromHSL.ResetHSL(hue, saturation, lightness)
    End Function

    Public Shared Function FromColor(ByVal color As Drawing.Color) As ColorHSL
        FromColor.Color = color
    End Function

    Public Shared Function FromImageRGB(ByVal rgb As ImageRGB) As ColorHSL
        Return FromRGB(rgb.Red / 255.0F, rgb.Green / 255.0F, rgb.Blue / 255.0F)
    End Function

    Public Shared Function FromHexString(ByVal s As String) As ColorHSL
        Return FromImageRGB(ImageRGB.FromHexString(s))
    End Function

    ''' <summary>
    ''' Values outside 0..1 are clamped.
    ''' </summary>
    Public Sub ResetRGB(ByVal red As Single, ByVal green As Single, ByVal blue As Single)
        Me.Red = Math.Min(Math.Max(red, 0.0F), 1.0F)
        Me.Green = Math.Min(Math.Max(green, 0.0F), 1.0F)
        Me.Blue = Math.Min(Math.Max(blue, 0.0F), 1.0F)
        SyncHSL()
    End Sub

    ''' <summary>
    ''' The hue wraps into 0..360 and saturation and lightness are clamped to 0..1.
    ''' </summary>
    Public Sub ResetHSL(ByVal hue As Single, ByVal saturation As Single, ByVal lightness As Single)
        Me.Hue = CSng(hue - 360 * Math.Floor(hue / 360))
        Me.Saturation = Math.Min(Math.Max(saturation, 0.0F), 1.0F)
        Me.Lightness = Math.Min(Math.Max(lightness, 0.0F), 1.0F)
        SyncRGB()
    End Sub

    ''' <summary>
    ''' Recomputes Hue, Saturation and Lightness from Red, Green and Blue. A gray has hue and
    ''' saturation 0.
    ''' </summary>
    Public Sub SyncHSL()
        Dim max As Single = Math.Max(Red, Math.Max(Green, Blue))
        Dim min As Single = Math.Min(Red, Math.Min(Green, Blue))
        Dim d As Single = max - min
        Lightness = (max + min) / 2
        If d = 0 Then
            Hue = 0
            Saturation = 0
            Return
        End If
        If Lightness <= 0.5F Then Saturation = d / (max + min) Else Saturation = d / (2 - max - min)
        If max = Red Then
            Hue = 60 * (Green - Blue) / d
        ElseIf max = Green Then
            Hue = 60 * (2 + (Blue - Red) / d)
        Else
            Hue = 60 * (4 + (Red - Green) / d)
        End If
        If Hue < 0 Then Hue += 360
    End Sub

    ''' <summary>
    ''' Recomputes Red, Green and Blue from Hue, Saturation and Lightness.
    ''' </summary>
    Public Sub SyncRGB()
        Dim q As Single
        If Lightness <= 0.5F Then q = Lightness * (1 + Saturation) Else q = Lightness + Saturation - Lightness * Saturation
        Dim p As Single = 2 * Lightness - q
        Red = HueToRGB(p, q, Hue + 120)
        Green = HueToRGB(p, q, Hue)
        Blue = HueToRGB(p, q, Hue - 120)
    End Sub

    Private Shared Function HueToRGB(ByVal p As Single, ByVal q As Single, ByVal h As Single) As Single
        If h < 0 Then h += 360
        If h >= 360 Then h -= 360
        If h < 60 Then Return p + (q - p) * h / 60
        If h < 180 Then Return q
        If h < 240 Then Return p + (q - p) * (240 - h) / 60
        Return p
    End Function

    Public Property Color() As Drawing.Color
        Get
            Return Drawing.Color.FromArgb(CInt(Red * 255), CInt(Green * 255), CInt(Blue * 255))
        End Get
        Set(ByVal value As Drawing.Color)
            ResetRGB(value.R / 255.0F, value.G / 255.0F, value.B / 255.0F)
        End Set
    End Property

    Public Function ToArgb() As Integer
        Return Color.ToArgb()
    End Function

    ''' <summary>
    ''' "RRGGBB", the form FromHexString reads.
    ''' </summary>
    Public Function ToHexString() As String
        Return New ImageRGB(Color).ToHexString()
    End Function

    ''' <summary>
    ''' Compares Red, Green and Blue only.
    ''' </summary>
    Public Overloads Function Equals(ByVal c As ColorHSL) As Boolean
        Return Red = c.Red AndAlso Green = c.Green AndAlso Blue = c.Blue
    End Function

End Structure
