''' <summary>
''' A colour held both as red, green and blue and as hue, saturation and value. Red, Green, Blue,
''' Saturation and Value lie in 0..1 and Hue is in degrees, 0..360.
''' </summary>
Public Structure ColorHSV

    Public Red As Single
    Public Green As Single
    Public Blue As Single
    Public Hue As Single
    Public Saturation As Single
    Public Value As Single

    Public Shared Function FromRGB(ByVal red As Single, ByVal green As Single, ByVal blue As Single) As ColorHSV
        FromRGB.ResetRGB(red, green, blue)
    End Function

    Public Shared Function FromImageRGB(ByVal rgb As ImageRGB) As ColorHSV
        Return FromRGB(rgb.Red / 255.0F, rgb.Green / 255.0F, rgb.Blue / 255.0F)
    End Function

    ''' <summary>
    ''' Values outside 0..1 are clamped.
    ''' </summary>
    Public Sub ResetRGB(ByVal red As Single, ByVal green As Single, ByVal blue As Single)
        Me.Red = Math.Min(Math.Max(red, 0.0F), 1.0F)
        Me.Green = Math.Min(Math.Max(green, 0.0F), 1.0F)
        Me.Blue = Math.Min(Math.Max(blue, 0.0F), 1.0F)
        Dim max As Single = Math.Max(Me.Red, Math.Max(Me.Green, Me.Blue))
        Dim d As Single = max - Math.Min(Me.Red, Math.Min(Me.Green, Me.Blue))
        Value = max
        If d = 0 Then
            Hue = 0
            Saturation = 0
            Return
        End If
        Saturation = d / max
        If max = Me.Red Then
            Hue = 60 * (Me.Green - Me.Blue) / d
        ElseIf max = Me.Green Then
            Hue = 60 * (2 + (Me.Blue - Me.Red) / d)
        Else
            Hue = 60 * (4 + (Me.Red - Me.Green) / d)
        End If
        If Hue < 0 Then Hue += 360
    End Sub

    ''' <summary>
    ''' The hue wraps into 0..360 and saturation and value are clamped to 0..1.
    ''' </summary>
    Public Sub ResetHSV(ByVal hue As Single, ByVal saturation As Single, ByVal value As Single)
        Me.Hue = CSng(hue - 360 * Math.Floor(hue / 360))
        Me.Saturation = Math.Min(Math.Max(saturation, 0.0F), 1.0F)
        Me.Value = Math.Min(Math.Max(value, 0.0F), 1.0F)
        SyncRGB()
    End Sub

    ''' <summary>
    ''' Recomputes Red, Green and Blue from Hue, Saturation and Value.
    ''' </summary>
    Public Sub SyncRGB()
        Dim h As Single = Hue / 60
        Dim sector As Integer = CInt(Math.Floor(h)) Mod 6
        Dim f As Single = h - CSng(Math.Floor(h))
        Dim p As Single = Value * (1 - Saturation)
        Dim q As Single = Value * (1 - Saturation * f)
        Dim t As Single = Value * (1 - Saturation * (1 - f))
        Select Case sector
            Case 0 : Red = Value : Green = t : Blue = p
            Case 1 : Red = q : Green = Value : Blue = p
            Case 2 : Red = p : Green = Value : Blue = t
            Case 3 : Red = p : Green = q : Blue = Value
            Case 4 : Red = t : Green = p : Blue = Value
            Case Else : Red = Value : Green = p : Blue = q
        End Select
    End Sub

End Structure
