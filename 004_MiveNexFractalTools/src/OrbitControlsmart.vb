Imports MiveNex
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

#If CONFIG <> "WinFormLight" Then

Public Class BlendProcessor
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

    Private Shared m_ColorHSL As New ImageTools.ColorHSL

    ''' <summary>
    ''' Applies one blend mode per channel. r0..r2 are the base colour, r3..r5 the blend colour, and
    ''' r6..r8 receive the result. Each mode writes all three outputs before the power step reads
    ''' them.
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
            Case BlendType.Negation
                ' This computes 1 - |1 - base - blend|. For example, 0.8 and 0.6 give 1 - 0.4 =
                ' 0.6.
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
            Case BlendType.Exclusion
                ' For example, 0.5 and 0.5 give 0.5, while 1 and 1 give 0.
                r6 = r0 + r3 - 2 * r0 * r3
                r7 = r1 + r4 - 2 * r1 * r4
                r8 = r2 + r5 - 2 * r2 * r5
            Case BlendType.SoftLight
                r6 = (1 - r0) * r0 * r3 + r0 * (1 - (1 - r0) * (1 - r3))
                r7 = (1 - r1) * r1 * r4 + r1 * (1 - (1 - r1) * (1 - r4))
                r8 = (1 - r2) * r2 * r5 + r2 * (1 - (1 - r2) * (1 - r5))
            Case BlendType.HardLight
                ' HardLight chooses its formula by the blend channel. Overlay below uses the same
                ' two formulas but chooses by the base channel.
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
            Case BlendType.Dodge
                ' When the blend channel is exactly 1 the divisor is zero. With base 0 this would
                ' be 0/0, which is NaN, and the clamp below cannot catch NaN because NaN > 1 is
                ' false. So the result is fixed at 1 here instead.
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
                ' Clamping runs after all three divisions. A base brighter than the room left by
                ' the blend overshoots, for example 0.6 / (1 - 0.5) = 1.2.
                If r6 > 1 Then
                    r6 = 1
                End If
                If r7 > 1 Then
                    r7 = 1
                End If
                If r8 > 1 Then
                    r8 = 1
                End If
            Case BlendType.Burn
                ' A zero blend channel would divide by zero. With base 1 that gives NaN, which the
                ' floor at 0 below would not replace.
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
            Case BlendType.InverseDodge
                ' This is Dodge with the roles swapped: the base is the divisor side, so the guard
                ' tests the base channel.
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
            Case BlendType.InverseBurn
                ' This is Burn with the roles swapped: it guards a zero base channel instead of a
                ' zero blend channel.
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
            Case BlendType.SoftDodge
                ' The channel sum picks the formula. Below 1 it uses a halved dodge, otherwise a
                ' halved burn, and each branch has its own divide-by-zero guard and clamp.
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
            Case BlendType.SoftBurn
                ' This mirrors SoftDodge with base and blend swapped in both formulas and guards.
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
            Case BlendType.Reflect
                ' This is Dodge with the base squared. For example, 0.5 * 0.5 / (1 - 0.5) gives
                ' 0.5.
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
            Case BlendType.Glow
                ' This is Reflect with base and blend swapped, so a base channel of 1 is the
                ' guarded case.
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
            Case BlendType.Freeze
                ' A zero blend channel is mapped to 0 before dividing. This avoids Infinity or NaN
                ' and agrees with the floor that follows.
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
            Case BlendType.Heat
                ' This is Freeze with base and blend swapped, so a zero base channel is the
                ' guarded case.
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
            Case BlendType.Interpolate
                ' Averages two cosine-eased channels. 0 and 0 give 0, 1 and 1 give 1, and 0 with 1
                ' gives 0.5 - 0.25 + 0.25 = 0.5.
                r6 = 0.5 - 0.25 * Math.Cos(Math.PI * r0) - 0.25 * Math.Cos(Math.PI * r3)
                r7 = 0.5 - 0.25 * Math.Cos(Math.PI * r1) - 0.25 * Math.Cos(Math.PI * r4)
                r8 = 0.5 - 0.25 * Math.Cos(Math.PI * r2) - 0.25 * Math.Cos(Math.PI * r5)
            Case BlendType.Stamp
                ' For example, base 0.5 with blend 0.5 gives 0.5, blend 0.25 gives 0, and blend 1
                ' gives 1.5, which is clamped to 1.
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
            Case BlendType.Red
                ' Takes only the red channel from the blend colour and keeps green and blue from
                ' the base.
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
            Case BlendType.Hue
                ' Order matters because one shared HSL instance is reused. The blend colour's hue
                ' is read first, then the base colour is loaded and only its hue replaced. Values
                ' pass through Single, so results carry Single precision.
                m_ColorHSL.ResetRGB(CSng(r3), CSng(r4), CSng(r5))
                Dim hue As Single = m_ColorHSL.Hue
                m_ColorHSL.ResetRGB(CSng(r0), CSng(r1), CSng(r2))
                m_ColorHSL.Hue = hue
                m_ColorHSL.SyncRGB()
                r6 = m_ColorHSL.Red
                r7 = m_ColorHSL.Green
                r8 = m_ColorHSL.Blue
            Case BlendType.Saturation
                ' As with Hue, the blend saturation is captured before the base colour overwrites
                ' the shared instance.
                m_ColorHSL.ResetRGB(CSng(r3), CSng(r4), CSng(r5))
                Dim staturation As Single = m_ColorHSL.Saturation
                m_ColorHSL.ResetRGB(CSng(r0), CSng(r1), CSng(r2))
                m_ColorHSL.Saturation = staturation
                m_ColorHSL.SyncRGB()
                r6 = m_ColorHSL.Red
                r7 = m_ColorHSL.Green
                r8 = m_ColorHSL.Blue
            Case BlendType.Lightness
                ' As with Hue, the blend lightness is captured before the base colour overwrites
                ' the shared instance.
                m_ColorHSL.ResetRGB(CSng(r3), CSng(r4), CSng(r5))
                Dim lightness As Single = m_ColorHSL.Lightness
                m_ColorHSL.ResetRGB(CSng(r0), CSng(r1), CSng(r2))
                m_ColorHSL.Lightness = lightness
                m_ColorHSL.SyncRGB()
                r6 = m_ColorHSL.Red
                r7 = m_ColorHSL.Green
                r8 = m_ColorHSL.Blue
        End Select
        ' Moves from the base colour towards the blended result by power. For example, power 0.5
        ' with base 0.2 and result 0.6 gives 0.4. Power 0 returns the base, and 1 skips the step.
        ' There is no clamp afterwards, so a power outside 0..1 can push a channel outside 0..1.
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

        r = 0
        g = 0
        b = 0
        opacity = 0

        ' This is the share of light still passing through the layers composited so far.
        transparency = 1.0

        j = 0

        For i = 0 To count - 1
            ' Each layer's alpha is scaled by what the layers in front let through. Two layers of
            ' alpha 0.5 contribute 0.5 and 0.25, leaving 0.25 transparency.
            opacity = color(j + 3).R
            opacity = opacity * transparency

            transparency = transparency - opacity
            r = r + color(j + 0).R * opacity
            g = g + color(j + 1).R * opacity
            b = b + color(j + 2).R * opacity
            ' Once less than 0.1% of light gets through, the layers behind cannot visibly change
            ' the colour. So the loop stops before reading them.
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


Public Class CircleOrbitTrap
    Implements ICloneable, IOrbitTrap


    ''' <summary>
    ''' Each default is passed to both Load and Save, so changing one changes what a file without
    ''' that attribute means.
    ''' </summary>
    Private Const Default_Center As String = "0"
    Private Const Default_Radius As Single = 1.0F
    Private Const Default_LineWidth As Single = 0.1F


    ''' <summary>
    ''' Center is stored as an expression string wrapped in a ComplexValue, so it is saved as its
    ''' Expr text.
    ''' </summary>
    Public Center As ComplexValue = New ComplexValue(Default_Center)
    Public Radius As Single = Default_Radius
    Public LineWidth As Single = Default_LineWidth


#Region " Load/Save "

    Public Const ElementName As String = "CircleOrbitTrap"

    Public ReadOnly Property XMLElementName() As String _
         Implements IOrbitTrap.XMLElementName
        Get
            Return ElementName
        End Get
    End Property

    Public Sub Load(ByVal xtr As XmlTextReaderEx) _
         Implements IOrbitTrap.Load
        ' The reader must already be positioned on this trap's own element. Any other element
        ' raises an exception instead of silently loading defaults.
        If xtr.IsElement(ElementName) Then
            Center.Reset(xtr.LoadAttribute("Center", Default_Center))
            Radius = xtr.LoadAttribute("Radius", Default_Radius)
            LineWidth = xtr.LoadAttribute("LineWidth", Default_LineWidth)
        Else
            Throw New System.Exception("bad file format")
        End If
    End Sub

    Public Sub Save(ByVal xtw As XmlTextWriterEx) _
         Implements IOrbitTrap.Save
        xtw.WriteStartElement(ElementName)
        xtw.SaveAttribute("Center", Center.Expr, Default_Center)
        xtw.SaveAttribute("Radius", Radius, Default_Radius)
        xtw.SaveAttribute("LineWidth", LineWidth, Default_LineWidth)
        xtw.WriteEndElement()
    End Sub

#End Region

#Region " Copy/Equals/Clone "

    Public Sub Copy(ByVal source As CircleOrbitTrap)
        ' Copies into this trap's existing Center instead of assigning source.Center, so the two
        ' traps do not end up holding the same ComplexValue object.
        Center.Copy(source.Center)
        Radius = source.Radius
        LineWidth = source.LineWidth
    End Sub

    Public Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean _
         Implements IOrbitTrap.Equals
        ' Any other trap type is never equal. Radius and LineWidth are compared exactly, with no
        ' tolerance.
        If TypeOf target Is CircleOrbitTrap Then
            Dim t As CircleOrbitTrap = CType(target, CircleOrbitTrap)
            If Not Center.Equals(t.Center) Then
                Return False
            ElseIf Radius <> t.Radius Then
                Return False
            ElseIf LineWidth <> t.LineWidth Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Function Clone() As CircleOrbitTrap
        ' Clone builds a fresh trap and reuses Copy, so any field added later must also be copied
        ' there.
        Clone = New CircleOrbitTrap()
        Clone.Copy(Me)
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Private Function IOrbitTrap_Clone() As IOrbitTrap Implements IOrbitTrap.Clone
        Return Clone()
    End Function

#End Region

    Public Sub Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray) _
        Implements IOrbitTrap.Solidify
    End Sub

    Public Sub SyncProperties(ByVal f As Fractal) _
           Implements IOrbitTrap.SyncProperties
    End Sub

    Public Function Editor(ByVal f As Fractal) As IPropertiesEditorNode _
         Implements IOrbitTrap.Editor
        Return New CircleOrbitTrapEditorNode(Me)
    End Function

    Public ReadOnly Property TrapName() As String _
         Implements IOrbitTrap.TrapName
        Get
            Return "Circle"
        End Get
    End Property

    Public ReadOnly Property LongTrapName() As String _
         Implements IOrbitTrap.LongTrapName
        Get
            Return TrapName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return LongTrapName
    End Function

#Region " Concrete Editor Node "
    Friend Class CircleOrbitTrapEditorNode
        Implements IPropertiesEditorNode

        Private m_Trap As CircleOrbitTrap

        Public Sub New(ByVal trap As CircleOrbitTrap)
            m_Trap = trap
        End Sub

        Private Function IPropertiesEditorNode_Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            ' Returning Nothing marks this node as a leaf with no sub-editors.
            Return Nothing
        End Function

        Private Function IPropertiesEditorNode_CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            Return New CircleOrbitTrapEditor(IPropertiesEditorNode_Label(), m_Trap)
        End Function

        Private Function IPropertiesEditorNode_Label() As String Implements IPropertiesEditorNode.Label
            Return m_Trap.LongTrapName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\otmcir.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            ' Disposes the control of an editor made by CreateEditor. After release the editor
            ' cannot be shown again.
            editor.Control.Dispose()
        End Sub
    End Class
#End Region

#Region " Matrix Transform functions can go here still "

    Public Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint) _
        Implements IOrbitTrap.Apply
        Dim theta As Double
        Dim r As Double
        ' Offsets are taken from the centre's evaluated Data, not from its expression text.
        Dim dx As Double = z.R - Center.Data.R
        Dim dy As Double = z.I - Center.Data.I

        theta = Math.Atan2(dy, dx)
        r = Math.Sqrt(dx * dx + dy * dy)
        ' Signed distance from the circle in line widths: negative inside, 0 on the circle. For
        ' example, radius 1, width 0.1 and r = 1.05 give 0.5.
        Dim dist As Double = (r - Radius) / LineWidth
        p.TrapValue = CSng(dist)
        ' Atan2 returns -π..π, and π times this factor is about 32767. So the angle fills the
        ' Short range without overflowing CShort.
        p.TrapAngle = CShort(theta * 10430.060040584269)
        ' A plain circle is one trap, so index and delta are always zero.
        p.TrapIndex = 0
        p.TrapDelta = 0
    End Sub

    Public Sub Apply(ByVal z As ComplexNumber, _
                     ByVal p As SamplePoint, _
                     ByRef trapped As SamplePoint(), _
                     ByRef trappedCount As Integer) _
        Implements IOrbitTrap.Apply
    End Sub

    Public ReadOnly Property IsCompositeOrbitTrap() As Boolean _
         Implements IOrbitTrap.IsCompositeOrbitTrap
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property TrappedArrayCount() As Integer _
         Implements IOrbitTrap.TrappedArrayCount
        Get
            ' Matches the single entry written by this non-composite trap.
            Return 1
        End Get
    End Property

#End Region

End Class

End Namespace
