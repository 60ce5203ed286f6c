' Holds the settings of one color gradient: its style, up to twenty reference colors, and hue,
' saturation and lightness adjustments for the base and the shadow. A shared table, indexed by the
' style's enum value, says which option groups (center, highlight, shadow) each style uses. Load,
' Save, Equals and Copy all consult that table, so fields of a group the style does not use are
' neither read, written, compared nor copied. GenerateControlPoints hands the style to the
' GradientController given at construction. AdjustedColor returns a reference color after the base
' adjustments are applied.
Imports MiveNex.Utilities.XMLTools

Public Class GradientDescriptor

    ''' <summary>
    ''' Returns one descriptor per GradientStyle in enum order, so a style value can index the array
    ''' directly: entry 0 is Linear and entry 4 is Center Down. Reordering either the enum or this
    ''' list would pair styles with the wrong flags.
    ''' </summary>
    Public Shared Function GradientStyleDescriptors() As GradientStyleDescriptor()
        Static s_gradientStyleDescriptors As GradientStyleDescriptor()
        ' The static local keeps the array between calls, so it is built on the first call and the
        ' same instance is returned afterwards.
        If s_gradientStyleDescriptors Is Nothing Then
            s_gradientStyleDescriptors = New GradientStyleDescriptor() {New GradientStyleDescriptor("Linear", False, False, False), _
                New GradientStyleDescriptor("Ramp Up", True, False, True), New GradientStyleDescriptor("Ramp Down", True, False, True), _
                New GradientStyleDescriptor("Center Up", True, True, True), New GradientStyleDescriptor("Center Down", True, True, True)}
        End If
        Return s_gradientStyleDescriptors
    End Function

    ''' <summary>
    ''' Display text plus flags saying which option groups apply to a style: Linear uses none, the
    ''' two ramps use highlight and shadow, and the two center styles use all three.
    ''' </summary>
    Public Class GradientStyleDescriptor
        Public Text As String
        Public HighlightOk As Boolean
        Public CenterOk As Boolean
        Public ShadowOk As Boolean
        Public Sub New(ByVal text As String, ByVal highlightOk As Boolean, ByVal centerOk As Boolean, ByVal shadowOk As Boolean)
            Me.Text = text
            Me.HighlightOk = highlightOk
            Me.CenterOk = centerOk
            Me.ShadowOk = shadowOk
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Enum GradientStyle
        Linear
        RampUp
        RampDown
        CenterUp
        CenterDown
    End Enum

    ''' <summary>
    ''' Every slot of Colors starts white, so slots at or beyond Count read as white until they are
    ''' set.
    ''' </summary>
    Public Sub New(ByVal controller As GradientController)
        m_Controller = controller
        For i As Integer = 0 To MaxNumberOfColors - 1
            Colors(i) = Color.White
        Next
    End Sub

    Public Const MaxNumberOfColors As Integer = 20

    Public Style As GradientStyle = Default_Style
    Public Count As Integer = Default_Count
    Public CenterLocation As Integer = Default_CenterLocation
    Public CenterReflection As Boolean = Default_CenterReflection
    Public Highlight As Boolean = Default_Highlight
    Public HighlightWidth As Integer = Default_HighlightWidth
    Public HighlightPower As Integer = Default_HighlightPower
    Public BaseHueAdjustment As Integer = Default_BaseHueAdjustment
    Public BaseSaturationAdjustment As Integer = Default_BaseSaturationAdjustment
    Public BaseLightnessAdjustment As Integer = Default_BaseLightnessAdjustment
    Public ShadowHueAdjustment As Integer = Default_ShadowHueAdjustment
    Public ShadowSaturationAdjustment As Integer = Default_ShadowSaturationAdjustment
    Public ShadowLightnessAdjustment As Integer = Default_ShadowLightnessAdjustment

    ''' <summary>
    ''' Only the first Count slots matter to Save, Equals and Copy, and Load refills them from the
    ''' start.
    ''' </summary>
    Public Colors(MaxNumberOfColors - 1) As Color

    Private m_Controller As GradientController

    Public Const ElementName As String = "GradientDescriptor"

    Private Const Default_Style As GradientStyle = GradientStyle.CenterUp
    Private Const Default_Count As Integer = 6
    Private Const Default_CenterLocation As Integer = 50
    Private Const Default_CenterReflection As Boolean = False
    Private Const Default_Highlight As Boolean = False
    Private Const Default_HighlightWidth As Integer = 4
    Private Const Default_HighlightPower As Integer = 4
    Private Const Default_BaseHueAdjustment As Integer = 0
    Private Const Default_BaseSaturationAdjustment As Integer = 0
    Private Const Default_BaseLightnessAdjustment As Integer = 0
    Private Const Default_ShadowHueAdjustment As Integer = 0
    Private Const Default_ShadowSaturationAdjustment As Integer = 20
    Private Const Default_ShadowLightnessAdjustment As Integer = 20

    ''' <summary>
    ''' Expects the reader to be on a GradientDescriptor element and throws otherwise. Attributes of
    ''' option groups the loaded style does not use are not read, so those fields keep whatever
    ''' values they already had.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            Style = DirectCast(xtr.LoadAttribute("Style", GetType(GradientStyle), Default_Style), GradientStyle)
            If GradientStyleDescriptors()(Style).CenterOk Then
                CenterLocation = xtr.LoadAttribute("CenterLocation", Default_CenterLocation)
                CenterReflection = xtr.LoadAttribute("CenterReflection", Default_CenterReflection)
            End If
            If GradientStyleDescriptors()(Style).HighlightOk Then
                Highlight = xtr.LoadAttribute("Highlight", Default_Highlight)
                HighlightWidth = xtr.LoadAttribute("HighlightWidth", Default_HighlightWidth)
                HighlightPower = xtr.LoadAttribute("HighlightPower", Default_HighlightPower)
            End If
            BaseHueAdjustment = xtr.LoadAttribute("BaseHueAdjustment", Default_BaseHueAdjustment)
            BaseSaturationAdjustment = xtr.LoadAttribute("BaseSaturationAdjustment", Default_BaseSaturationAdjustment)
            BaseLightnessAdjustment = xtr.LoadAttribute("BaseLightnessAdjustment", Default_BaseLightnessAdjustment)
            If GradientStyleDescriptors()(Style).ShadowOk Then
                ShadowHueAdjustment = xtr.LoadAttribute("ShadowHueAdjustment", Default_ShadowHueAdjustment)
                ShadowSaturationAdjustment = xtr.LoadAttribute("ShadowSaturationAdjustment", Default_ShadowSaturationAdjustment)
                ShadowLightnessAdjustment = xtr.LoadAttribute("ShadowLightnessAdjustment", Default_ShadowLightnessAdjustment)
            End If
            ' Count is rebuilt from the child ReferencePoint elements. Each child's Color hex
            ' string fills the next slot, an end element stops the loop, and any other node is
            ' rejected as a bad format. For example, three children give Count 3 and fill slots 0
            ' to 2.
            Count = 0
            While xtr.Read
                If xtr.IsElement("ReferencePoint") Then
                    Dim image As ImageRGB = ImageRGB.FromHexString(xtr.GetAttribute("Color"))
                    Colors(Count) = image.Color
                    Count += 1
                Else
                    If xtr.IsEndElement() Then
                        Exit While
                    Else
                        Throw New Exception("bad file format")
                    End If
                End If
            End While
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    ''' <summary>
    ''' Writes the same attribute groups that Load reads, chosen by the same style flags, so a saved
    ''' descriptor reloads with the same enabled values. Each of the first Count colors becomes one
    ''' ReferencePoint child with a Color hex attribute.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        xtw.SaveAttribute("Style", Style.ToString(), Default_Style.ToString())
        If GradientStyleDescriptors()(Style).CenterOk Then
            xtw.SaveAttribute("CenterLocation", CenterLocation, Default_CenterLocation)
            xtw.SaveAttribute("CenterReflection", CenterReflection, Default_CenterReflection)
        End If
        If GradientStyleDescriptors()(Style).HighlightOk Then
            xtw.SaveAttribute("Highlight", Highlight, Default_Highlight)
            xtw.SaveAttribute("HighlightWidth", HighlightWidth, Default_HighlightWidth)
            xtw.SaveAttribute("HighlightPower", HighlightPower, Default_HighlightPower)
        End If
        xtw.SaveAttribute("BaseHueAdjustment", BaseHueAdjustment, Default_BaseHueAdjustment)
        xtw.SaveAttribute("BaseSaturationAdjustment", BaseSaturationAdjustment, Default_BaseSaturationAdjustment)
        xtw.SaveAttribute("BaseLightnessAdjustment", BaseLightnessAdjustment, Default_BaseLightnessAdjustment)
        If GradientStyleDescriptors()(Style).ShadowOk Then
            xtw.SaveAttribute("ShadowHueAdjustment", ShadowHueAdjustment, Default_ShadowHueAdjustment)
            xtw.SaveAttribute("ShadowSaturationAdjustment", ShadowSaturationAdjustment, Default_ShadowSaturationAdjustment)
            xtw.SaveAttribute("ShadowLightnessAdjustment", ShadowLightnessAdjustment, Default_ShadowLightnessAdjustment)
        End If
        For K As Integer = 0 To Count - 1
            xtw.WriteStartElement("ReferencePoint")
            Dim image As New ImageRGB(Colors(K))
            xtw.WriteAttributeString("Color", image.ToHexString(False))
            xtw.WriteEndElement()
        Next
        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Compares only what the style uses: disabled option groups are ignored, and colors are
    ''' compared by ARGB value for the first Count slots only. Two Linear descriptors that differ
    ''' only in their highlight settings are therefore equal. The argument must not be Nothing.
    ''' </summary>
    Public Function Equals(ByVal descriptor As GradientDescriptor) As Boolean
        If Style <> descriptor.Style OrElse Count <> descriptor.Count OrElse _
            BaseHueAdjustment <> descriptor.BaseHueAdjustment OrElse BaseSaturationAdjustment <> descriptor.BaseSaturationAdjustment OrElse _
            BaseLightnessAdjustment <> descriptor.BaseLightnessAdjustment Then
            Return False
        End If
        If GradientStyleDescriptors()(Style).CenterOk Then
            If CenterLocation <> descriptor.CenterLocation OrElse CenterReflection <> descriptor.CenterReflection Then
                Return False
            End If
        End If
        If GradientStyleDescriptors()(Style).HighlightOk Then
            If Highlight <> descriptor.Highlight OrElse HighlightWidth <> descriptor.HighlightWidth OrElse _
                HighlightPower <> descriptor.HighlightPower Then
                Return False
            End If
        End If
        If GradientStyleDescriptors()(Style).ShadowOk Then
            If ShadowHueAdjustment <> descriptor.ShadowHueAdjustment OrElse _
                ShadowSaturationAdjustment <> descriptor.ShadowSaturationAdjustment OrElse ShadowLightnessAdjustment <> descriptor.ShadowLightnessAdjustment Then
                Return False
            End If
        End If
        For K As Integer = 0 To Count - 1
            If Colors(K).ToArgb() <> descriptor.Colors(K).ToArgb() Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Copies exactly the fields that Equals compares, using the incoming style's flags, so
    ''' Equals(descriptor) is True afterwards. Disabled groups and color slots at or past Count keep
    ''' their previous values. Colors are copied slot by slot, so the two Colors arrays remain
    ''' separate objects.
    ''' </summary>
    Public Sub Copy(ByVal descriptor As GradientDescriptor)
        Style = descriptor.Style
        Count = descriptor.Count
        BaseHueAdjustment = descriptor.BaseHueAdjustment
        BaseSaturationAdjustment = descriptor.BaseSaturationAdjustment
        BaseLightnessAdjustment = descriptor.BaseLightnessAdjustment
        If GradientStyleDescriptors()(Style).CenterOk Then
            CenterLocation = descriptor.CenterLocation
            CenterReflection = descriptor.CenterReflection
        End If
        If GradientStyleDescriptors()(Style).HighlightOk Then
            Highlight = descriptor.Highlight
            HighlightWidth = descriptor.HighlightWidth
            HighlightPower = descriptor.HighlightPower
        End If
        If GradientStyleDescriptors()(Style).ShadowOk Then
            ShadowHueAdjustment = descriptor.ShadowHueAdjustment
            ShadowSaturationAdjustment = descriptor.ShadowSaturationAdjustment
            ShadowLightnessAdjustment = descriptor.ShadowLightnessAdjustment
        End If
        For K As Integer = 0 To Count - 1
            Colors(K) = descriptor.Colors(K)
        Next
    End Sub

    ''' <summary>
    ''' The Boolean passed to the controller is True for RampDown in the ramp case, but True for
    ''' CenterUp in the center case.
    ''' </summary>
    Public Sub GenerateControlPoints()
        Select Case Style
            Case GradientStyle.Linear
                m_Controller.GenerateLinearPoints()
            Case GradientStyle.RampUp, GradientStyle.RampDown
                m_Controller.GenerateRampPoints(Style = GradientStyle.RampDown)
            Case GradientStyle.CenterUp, GradientStyle.CenterDown
                m_Controller.GeneratePeakPoints(Style = GradientStyle.CenterUp)
        End Select
    End Sub

    Public Sub ReverseColors()
        ' Colors is replaced by a copy of MaxNumberOfColors entries with the first Count reversed.
        ' For example, with Count 6 the new slot 0 gets old slot 5. Slots past Count are kept.
        Dim array As Color() = CType(Colors.Clone(), Color())
        Dim k As Integer
        For k = 0 To Count - 1
            array(k) = Colors(Count - 1 - k)
        Next
        Colors = array
    End Sub

    ''' <summary>
    ''' Skips the HSL round trip when all three base adjustments are zero and returns the stored
    ''' color unchanged. Shadow adjustments are not applied here.
    ''' </summary>
    Public Function AdjustedColor(ByVal i As Integer) As Color
        If BaseHueAdjustment <> 0 OrElse BaseSaturationAdjustment <> 0 OrElse BaseLightnessAdjustment <> 0 Then
            Return AdjustedColor(Colors(i))
        Else
            Return Colors(i)
        End If
    End Function

    ''' <summary>
    ''' Hue is shifted by the adjustment in degrees and wrapped by one turn, so 350 plus 20 gives
    ''' 10. Saturation and lightness adjustments are percentages. A positive one moves the value
    ''' that fraction of the way toward 1, so 0.4 with 50 becomes 0.7. A negative one scales the
    ''' value down, so 0.4 with -50 becomes 0.2. Thus 100 gives 1 and -100 gives 0.
    ''' </summary>
    Private Function AdjustedColor(ByVal color As Color) As Color
        Dim adjustmentH As Single = BaseHueAdjustment
        Dim adjustmentS As Single = CSng(BaseSaturationAdjustment) / 100.0F
        Dim adjustmentL As Single = CSng(BaseLightnessAdjustment) / 100.0F
        Dim hslx As ColorHSL = ColorHSL.FromColor(color)
        hslx.Hue += adjustmentH
        ' Only one turn is added or removed, so the wrap is correct only while the shifted hue
        ' stays within one turn of the 0 to 360 range.
        If hslx.Hue < 0 Then
            hslx.Hue += 360
        End If
        If hslx.Hue >= 360 Then
            hslx.Hue -= 360
        End If
        ' Select Case True runs the first case that holds, so a zero adjustment leaves the value
        ' untouched.
        Select Case True
            Case adjustmentS > 0
                hslx.Saturation = hslx.Saturation + (1 - hslx.Saturation) * adjustmentS
            Case adjustmentS < 0
                hslx.Saturation *= 1 + adjustmentS
        End Select
        Select Case True
            Case adjustmentL > 0
                hslx.Lightness = hslx.Lightness + (1 - hslx.Lightness) * adjustmentL
            Case adjustmentL < 0
                hslx.Lightness *= 1 + adjustmentL
        End Select
        hslx.SyncRGB()
        Return hslx.Color
    End Function

End Class
