' Combines two RGB colours channel by channel with one of many blend formulas, and can composite a
' stack of RGBA layers into one colour. Apply reads a base colour (r0..r2) and a blend colour
' (r3..r5), writes the mixed colour to r6..r8, then pulls the result back toward the base by the
' power factor. The Hue, Saturation and Lightness modes route both colours through one shared
' ColorHSL converter, so those modes rely on calls not overlapping. AlphaBlend walks a flat array
' in groups of four (red, green, blue, alpha), weights each layer by the coverage still left,
' stops once coverage is nearly full, and returns the colour and total opacity.
Imports MiveNex
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

#If CONFIG <> "WinFormLight" Then

''' <summary>
''' Has only Shared members and no instance fields, so callers use it without creating an instance.
''' </summary>
Public Class BlendProcessor
    ''' <summary>
    ''' Picks the formula Apply uses. In each mode the first colour acts as the base and the second
    ''' as the blend layer; the Inverse modes and the pairs Dodge/InverseDodge, Reflect/Glow,
    ''' Freeze/Heat and SoftDodge/SoftBurn use the same formula with those two roles swapped.
    ''' </summary>
    Public Enum BlendType
        Average
        Multiply
        Screen
        Darken
        Lighten
        Difference
        Negation
        Exclusion
        SoftLight
        HardLight
        Overlay
        Dodge
        Burn
        InverseDodge
        InverseBurn
        SoftDodge
        SoftBurn
        Reflect
        Glow
        Freeze
        Heat
        Interpolate
        Stamp
        Red
        Green
        Blue
        Hue
        Saturation
        Lightness
    End Enum

    ''' <summary>
    ''' Scratch converter for the HSL modes. Each use reloads it with ResetRGB, so no value carries
    ''' from one call to the next, but two calls running at once would overwrite each other's
    ''' values.
    ''' </summary>
    Private Shared m_ColorHSL As New ImageTools.ColorHSL

    ''' <summary>
    ''' The constants 0.5 and 1 treat channels as values from 0 to 1. Only some modes clamp their
    ''' result: Average, Multiply, Screen, Difference, Exclusion, SoftLight, HardLight, Overlay and
    ''' Interpolate return the raw arithmetic, so inputs outside 0..1 can give outputs outside that
    ''' range.
    ''' </summary>
    Public Shared Sub Apply(ByVal type As BlendType, _
                            ByVal r0 As Double, ByVal r1 As Double, ByVal r2 As Double, _
                            ByVal r3 As Double, ByVal r4 As Double, ByVal r5 As Double, _
                            ByVal power As Double, _
                            ByRef r6 As Double, ByRef r7 As Double, ByRef r8 As Double)
        Select Case type
            Case BlendType.Average
                r6 = (r0 + r3) / 2
                r7 = (r1 + r4) / 2
                r8 = (r2 + r5) / 2
            Case BlendType.Multiply
                r6 = r0 * r3
                r7 = r1 * r4
                r8 = r2 * r5
            ' Inverts both channels, multiplies them and inverts back, so the result is never
            ' darker than either input in range; for example, 0.5 and 0.5 give 1 - 0.25 = 0.75.
            Case BlendType.Screen
                r6 = 1 - (1 - r0) * (1 - r3)
                r7 = 1 - (1 - r1) * (1 - r4)
                r8 = 1 - (1 - r2) * (1 - r5)
            Case BlendType.Darken
                r6 = Math.Min(r0, r3)
                r7 = Math.Min(r1, r4)
                r8 = Math.Min(r2, r5)
            Case BlendType.Lighten
                r6 = Math.Max(r0, r3)
                r7 = Math.Max(r1, r4)
                r8 = Math.Max(r2, r5)
            ' Absolute difference per channel; for example, 0.3 and 0.8 give -0.5, which is folded
            ' to 0.5.
            Case BlendType.Difference
                r6 = r0 - r3
                r7 = r1 - r4
                r8 = r2 - r5
                If r6 < 0 Then
                    r6 = -r6
                End If
                If r7 < 0 Then
                    r7 = -r7
                End If
                If r8 < 0 Then
                    r8 = -r8
                End If
            ' Computes 1 - |1 - a - b|, which is symmetric in the two colours. For example, 0.8
            ' and 0.6 give 1 - 0.8 - 0.6 = -0.4, which is folded to 0.4, giving a result of 0.6.
            Case BlendType.Negation
                r6 = 1 - r0 - r3
                r7 = 1 - r1 - r4
                r8 = 1 - r2 - r5
                If r6 < 0 Then
                    r6 = -r6
                End If
                If r7 < 0 Then
                    r7 = -r7
                End If
                If r8 < 0 Then
                    r8 = -r8
                End If
                r6 = 1 - r6
                r7 = 1 - r7
                r8 = 1 - r8
            ' Computes a + b - 2ab; for example, 0.5 and 0.5 give 0.5, and 1 and 1 give 0.
            Case BlendType.Exclusion
                r6 = r0 + r3 - 2 * r0 * r3
                r7 = r1 + r4 - 2 * r1 * r4
                r8 = r2 + r5 - 2 * r2 * r5
            ' A mix of multiply (a·b) and screen, weighted by (1 - a) and a, so a dark base leans
            ' toward multiply. For example, 0.5 and 0.5 give 0.5·0.25 + 0.5·0.75 = 0.5.
            Case BlendType.SoftLight
                r6 = (1 - r0) * r0 * r3 + r0 * (1 - (1 - r0) * (1 - r3))
                r7 = (1 - r1) * r1 * r4 + r1 * (1 - (1 - r1) * (1 - r4))
                r8 = (1 - r2) * r2 * r5 + r2 * (1 - (1 - r2) * (1 - r5))
            ' The branch is chosen by the blend channel, multiply below 0.5 and screen above. For
            ' example, base 0.2 with blend 0.7 takes the screen branch: 1 - 2·0.8·0.3 = 0.52.
            Case BlendType.HardLight
                If r3 < 0.5 Then
                    r6 = 2 * r0 * r3
                Else
                    r6 = 1 - 2 * (1 - r0) * (1 - r3)
                End If
                If r4 < 0.5 Then
                    r7 = 2 * r1 * r4
                Else
                    r7 = 1 - 2 * (1 - r1) * (1 - r4)
                End If
                If r5 < 0.5 Then
                    r8 = 2 * r2 * r5
                Else
                    r8 = 1 - 2 * (1 - r2) * (1 - r5)
                End If
            ' Uses the same two formulas as HardLight, but the branch is chosen by the base
            ' channel. For example, base 0.2 with blend 0.7 gives 2·0.2·0.7 = 0.28.
            Case BlendType.Overlay
                If r0 < 0.5 Then
                    r6 = 2 * r0 * r3
                Else
                    r6 = 1 - 2 * (1 - r0) * (1 - r3)
                End If
                If r1 < 0.5 Then
                    r7 = 2 * r1 * r4
                Else
                    r7 = 1 - 2 * (1 - r1) * (1 - r4)
                End If
                If r2 < 0.5 Then
                    r8 = 2 * r2 * r5
                Else
                    r8 = 1 - 2 * (1 - r2) * (1 - r5)
                End If
            ' Divides the base by the inverted blend channel. A blend of exactly 1 is set to 1
            ' instead of dividing by zero, and quotients are capped at 1 afterwards. For example,
            ' 0.3 and 0.5 give 0.6, while 0.6 and 0.5 give 1.2, which is capped to 1.
            Case BlendType.Dodge
                If r3 = 1 Then
                    r6 = 1
                Else
                    r6 = r0 / (1 - r3)
                End If
                If r4 = 1 Then
                    r7 = 1
                Else
                    r7 = r1 / (1 - r4)
                End If
                If r5 = 1 Then
                    r8 = 1
                Else
                    r8 = r2 / (1 - r5)
                End If
                If r6 > 1 Then
                    r6 = 1
                End If
                If r7 > 1 Then
                    r7 = 1
                End If
                If r8 > 1 Then
                    r8 = 1
                End If
            ' Mirror of Dodge. A blend of 0 is set to 0 instead of dividing by zero, and negative
            ' results are floored at 0. For example, 0.6 and 0.8 give 1 - 0.4/0.8 = 0.5.
            Case BlendType.Burn
                If r3 = 0 Then
                    r6 = 0
                Else
                    r6 = 1 - (1 - r0) / r3
                End If
                If r4 = 0 Then
                    r7 = 0
                Else
                    r7 = 1 - (1 - r1) / r4
                End If
                If r5 = 0 Then
                    r8 = 0
                Else
                    r8 = 1 - (1 - r2) / r5
                End If
                If r6 < 0 Then
                    r6 = 0
                End If
                If r7 < 0 Then
                    r7 = 0
                End If
                If r8 < 0 Then
                    r8 = 0
                End If
            ' The Dodge formula with base and blend swapped, including the guard, which now tests
            ' the base channel.
            Case BlendType.InverseDodge
                If r0 = 1 Then
                    r6 = 1
                Else
                    r6 = r3 / (1 - r0)
                End If
                If r1 = 1 Then
                    r7 = 1
                Else
                    r7 = r4 / (1 - r1)
                End If
                If r2 = 1 Then
                    r8 = 1
                Else
                    r8 = r5 / (1 - r2)
                End If
                If r6 > 1 Then
                    r6 = 1
                End If
                If r7 > 1 Then
                    r7 = 1
                End If
                If r8 > 1 Then
                    r8 = 1
                End If
            ' The Burn formula with base and blend swapped; a base channel of 0 gives 0.
            Case BlendType.InverseBurn
                If r0 = 0 Then
                    r6 = 0
                Else
                    r6 = 1 - (1 - r3) / r0
                End If
                If r1 = 0 Then
                    r7 = 0
                Else
                    r7 = 1 - (1 - r4) / r1
                End If
                If r2 = 0 Then
                    r8 = 0
                Else
                    r8 = 1 - (1 - r5) / r2
                End If
                If r6 < 0 Then
                    r6 = 0
                End If
                If r7 < 0 Then
                    r7 = 0
                End If
                If r8 < 0 Then
                    r8 = 0
                End If
            ' For each channel, a half-strength dodge is used when base + blend is below 1 and a
            ' half-strength burn otherwise, each with its own zero guard and clamp. For example,
            ' 0.2 and 0.4 give 0.5·0.2/0.6 ≈ 0.167, and 0.7 and 0.6 give 1 - 0.5·0.4/0.7 ≈ 0.714.
            Case BlendType.SoftDodge
                If r0 + r3 < 1 Then
                    If r3 = 1 Then
                        r6 = 1
                    Else
                        r6 = (1 / 2) * r0 / (1 - r3)
                        If r6 > 1 Then
                            r6 = 1
                        End If
                    End If
                Else
                    If r0 = 0 Then
                        r6 = 0
                    Else
                        r6 = 1 - (1 / 2) * (1 - r3) / r0
                        If r6 < 0 Then
                            r6 = 0
                        End If
                    End If
                End If
                If r1 + r4 < 1 Then
                    If r4 = 1 Then
                        r7 = 1
                    Else
                        r7 = (1 / 2) * r1 / (1 - r4)
                        If r7 > 1 Then
                            r7 = 1
                        End If
                    End If
                Else
                    If r1 = 0 Then
                        r7 = 0
                    Else
                        r7 = 1 - (1 / 2) * (1 - r4) / r1
                        If r7 < 0 Then
                            r7 = 0
                        End If
                    End If
                End If
                If r2 + r5 < 1 Then
                    If r5 = 1 Then
                        r8 = 1
                    Else
                        r8 = (1 / 2) * r2 / (1 - r5)
                        If r8 > 1 Then
                            r8 = 1
                        End If
                    End If
                Else
                    If r2 = 0 Then
                        r8 = 0
                    Else
                        r8 = 1 - (1 / 2) * (1 - r5) / r2
                        If r8 < 0 Then
                            r8 = 0
                        End If
                    End If
                End If
            ' The SoftDodge rule with base and blend swapped; the branch test on the sum is
            ' unchanged because it is symmetric.
            Case BlendType.SoftBurn
                If r0 + r3 < 1 Then
                    If r0 = 1 Then
                        r6 = 1
                    Else
                        r6 = (1 / 2) * r3 / (1 - r0)
                        If r6 > 1 Then
                            r6 = 1
                        End If
                    End If
                Else
                    If r3 = 0 Then
                        r6 = 0
                    Else
                        r6 = 1 - (1 / 2) * (1 - r0) / r3
                        If r6 < 0 Then
                            r6 = 0
                        End If
                    End If
                End If
                If r1 + r4 < 1 Then
                    If r1 = 1 Then
                        r7 = 1
                    Else
                        r7 = (1 / 2) * r4 / (1 - r1)
                        If r7 > 1 Then
                            r7 = 1
                        End If
                    End If
                Else
                    If r4 = 0 Then
                        r7 = 0
                    Else
                        r7 = 1 - (1 / 2) * (1 - r1) / r4
                        If r7 < 0 Then
                            r7 = 0
                        End If
                    End If
                End If
                If r2 + r5 < 1 Then
                    If r2 = 1 Then
                        r8 = 1
                    Else
                        r8 = (1 / 2) * r5 / (1 - r2)
                        If r8 > 1 Then
                            r8 = 1
                        End If
                    End If
                Else
                    If r5 = 0 Then
                        r8 = 0
                    Else
                        r8 = 1 - (1 / 2) * (1 - r2) / r5
                        If r8 < 0 Then
                            r8 = 0
                        End If
                    End If
                End If
            ' Computes base² / (1 - blend), with a blend of 1 set to 1 and results capped at 1.
            ' For example, 0.5 and 0.5 give 0.25/0.5 = 0.5.
            Case BlendType.Reflect
                If r3 = 1 Then
                    r6 = 1
                Else
                    r6 = r0 * r0 / (1 - r3)
                End If
                If r4 = 1 Then
                    r7 = 1
                Else
                    r7 = r1 * r1 / (1 - r4)
                End If
                If r5 = 1 Then
                    r8 = 1
                Else
                    r8 = r2 * r2 / (1 - r5)
                End If
                If r6 > 1 Then
                    r6 = 1
                End If
                If r7 > 1 Then
                    r7 = 1
                End If
                If r8 > 1 Then
                    r8 = 1
                End If
            ' The Reflect formula with base and blend swapped.
            Case BlendType.Glow
                If r0 = 1 Then
                    r6 = 1
                Else
                    r6 = r3 * r3 / (1 - r0)
                End If
                If r1 = 1 Then
                    r7 = 1
                Else
                    r7 = r4 * r4 / (1 - r1)
                End If
                If r2 = 1 Then
                    r8 = 1
                Else
                    r8 = r5 * r5 / (1 - r2)
                End If
                If r6 > 1 Then
                    r6 = 1
                End If
                If r7 > 1 Then
                    r7 = 1
                End If
                If r8 > 1 Then
                    r8 = 1
                End If
            ' Computes 1 - (1 - base)² / blend, with a blend of 0 set to 0 and results floored at
            ' 0. For example, 0.5 and 0.5 give 0.5, while 0.2 and 0.5 give 1 - 0.64/0.5 = -0.28,
            ' which is floored to 0.
            Case BlendType.Freeze
                If r3 = 0 Then
                    r6 = 0
                Else
                    r6 = 1 - (1 - r0) * (1 - r0) / r3
                End If
                If r4 = 0 Then
                    r7 = 0
                Else
                    r7 = 1 - (1 - r1) * (1 - r1) / r4
                End If
                If r5 = 0 Then
                    r8 = 0
                Else
                    r8 = 1 - (1 - r2) * (1 - r2) / r5
                End If
                If r6 < 0 Then
                    r6 = 0
                End If
                If r7 < 0 Then
                    r7 = 0
                End If
                If r8 < 0 Then
                    r8 = 0
                End If
            ' The Freeze formula with base and blend swapped.
            Case BlendType.Heat
                If r0 = 0 Then
                    r6 = 0
                Else
                    r6 = 1 - (1 - r3) * (1 - r3) / r0
                End If
                If r1 = 0 Then
                    r7 = 0
                Else
                    r7 = 1 - (1 - r4) * (1 - r4) / r1
                End If
                If r2 = 0 Then
                    r8 = 0
                Else
                    r8 = 1 - (1 - r5) * (1 - r5) / r2
                End If
                If r6 < 0 Then
                    r6 = 0
                End If
                If r7 < 0 Then
                    r7 = 0
                End If
                If r8 < 0 Then
                    r8 = 0
                End If
            ' Averages a cosine-eased version of both channels, so 0 and 0 give 0, 1 and 1 give 1,
            ' and 0.5 and 0.5 give 0.5. Results stay within 0..1 for inputs in that range.
            Case BlendType.Interpolate
                r6 = 0.5 - 0.25 * Math.Cos(Math.PI * r0) - 0.25 * Math.Cos(Math.PI * r3)
                r7 = 0.5 - 0.25 * Math.Cos(Math.PI * r1) - 0.25 * Math.Cos(Math.PI * r4)
                r8 = 0.5 - 0.25 * Math.Cos(Math.PI * r2) - 0.25 * Math.Cos(Math.PI * r5)
            ' Computes base + 2·blend - 1, clamped to 0..1, so a blend of 0.5 leaves the base
            ' unchanged; for example, 0.4 and 0.8 give 1.0.
            Case BlendType.Stamp
                r6 = r0 + 2 * r3 - 1
                r7 = r1 + 2 * r4 - 1
                r8 = r2 + 2 * r5 - 1
                If r6 < 0 Then
                    r6 = 0
                End If
                If r6 > 1 Then
                    r6 = 1
                End If
                If r7 < 0 Then
                    r7 = 0
                End If
                If r7 > 1 Then
                    r7 = 1
                End If
                If r8 < 0 Then
                    r8 = 0
                End If
                If r8 > 1 Then
                    r8 = 1
                End If
            ' The Red, Green and Blue modes take only that one channel from the blend colour and
            ' keep the other two from the base.
            Case BlendType.Red
                r6 = r3
                r7 = r1
                r8 = r2
            Case BlendType.Green
                r6 = r0
                r7 = r4
                r8 = r2
            Case BlendType.Blue
                r6 = r0
                r7 = r1
                r8 = r5
            ' The order matters: the hue must be read from the blend colour before the converter
            ' is reloaded with the base. SyncRGB then rebuilds RGB from the base's saturation and
            ' lightness with the borrowed hue. Values pass through Single, so precision drops to
            ' single precision.
            Case BlendType.Hue
                m_ColorHSL.ResetRGB(CSng(r3), CSng(r4), CSng(r5))
                Dim hue As Single = m_ColorHSL.Hue
                m_ColorHSL.ResetRGB(CSng(r0), CSng(r1), CSng(r2))
                m_ColorHSL.Hue = hue
                m_ColorHSL.SyncRGB()
                r6 = m_ColorHSL.Red
                r7 = m_ColorHSL.Green
                r8 = m_ColorHSL.Blue
            ' Same sequence as Hue, borrowing the blend colour's saturation.
            Case BlendType.Saturation
                m_ColorHSL.ResetRGB(CSng(r3), CSng(r4), CSng(r5))
                Dim staturation As Single = m_ColorHSL.Saturation
                m_ColorHSL.ResetRGB(CSng(r0), CSng(r1), CSng(r2))
                m_ColorHSL.Saturation = staturation
                m_ColorHSL.SyncRGB()
                r6 = m_ColorHSL.Red
                r7 = m_ColorHSL.Green
                r8 = m_ColorHSL.Blue
            ' Same sequence as Hue, borrowing the blend colour's lightness.
            Case BlendType.Lightness
                m_ColorHSL.ResetRGB(CSng(r3), CSng(r4), CSng(r5))
                Dim lightness As Single = m_ColorHSL.Lightness
                m_ColorHSL.ResetRGB(CSng(r0), CSng(r1), CSng(r2))
                m_ColorHSL.Lightness = lightness
                m_ColorHSL.SyncRGB()
                r6 = m_ColorHSL.Red
                r7 = m_ColorHSL.Green
                r8 = m_ColorHSL.Blue
        End Select
        ' Linear mix from the base toward the blended result: power 0 returns the base, power 1
        ' skips the mix, and values outside 0..1 extrapolate without clamping. For example, base
        ' 0.2, result 0.6 and power 0.5 give 0.4.
        If power <> 1 Then
            r6 = r0 + power * (r6 - r0)
            r7 = r1 + power * (r7 - r1)
            r8 = r2 + power * (r8 - r2)
        End If
    End Sub

    ' Blend colors using alpha values in reverse z-order
    Public Shared Sub AlphaBlend(ByVal color As ComplexNumber(), ByVal count As Integer, ByRef r As Double, ByRef g As Double, ByRef b As Double, ByRef opacity As Double)
        Dim i As Integer
        Dim j As Integer
        Dim transparency As Double

        ' The outputs are accumulators, so they are cleared first; opacity is reused as each
        ' layer's weight inside the loop and only holds total coverage after it.
        r = 0
        g = 0
        b = 0
        opacity = 0

        ' The fraction of the pixel still uncovered by the layers taken so far; each layer can
        ' only claim part of what remains.
        transparency = 1.0

        j = 0

        ' Layer i occupies four consecutive entries from index 4·i: red, green, blue and alpha,
        ' each read from the real part R. The array must hold 4·count entries unless the loop
        ' exits early.
        For i = 0 To count - 1
            opacity = color(j + 3).R
            ' Scaling by the remaining transparency makes the first group the front layer. For
            ' example, alphas of 0.5 and 0.5 give weights of 0.5 and then 0.25, leaving 0.25
            ' uncovered.
            opacity = opacity * transparency

            transparency = transparency - opacity
            r = r + color(j + 0).R * opacity
            g = g + color(j + 1).R * opacity
            b = b + color(j + 2).R * opacity
            ' Once less than 0.1% of coverage remains, later layers could barely change the
            ' result, so the rest are skipped.
            If transparency < 0.001 Then
                Exit For
            End If
            j = j + 4
        Next i
        ' If coverage is nearly full, the summed colour is used as is. Otherwise it is divided by
        ' total coverage, when that is not zero, so the colour is not darkened by the uncovered
        ' part. For example, (0.5*c1 + 0.25*c2) / 0.75.
        If transparency < 0.001 Then
            opacity = 1.0
        Else
            ' With count 0 the loop never runs, so transparency stays at 1, opacity becomes 0 and
            ' the colour stays black; the non-zero check skips the division in that case.
            opacity = 1.0 - transparency
            If opacity <> 0 Then
                r = r / opacity
                g = g / opacity
                b = b / opacity
            End If
        End If
    End Sub
End Class
#End If

End Namespace
