' Holds the settings that turn a fractal's orbital samples into a colour and an opacity, and keeps
' them through XML Save/Load, Copy, Equals and Clone. Solidify must run before GetColor. It caches
' lookup tables from the fractal's orbital, fills 256-entry correction tables, compiles
' Instructions through m_ControllerEx and looks up the operands that GetColor reads. GetColor then
' composites up to eight orbit records of a sample, runs the compiled program, and post-processes
' the colour: density-driven depth and lightness, then HSL or HSV adjustments, then brightness,
' contrast and gamma. Two nested classes expose a controller to a properties editor and a
' controller array to a library or clipboard interface.
Imports MiveNex.Utilities.CommonTools
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools

    Public Class OrbitalController
        Implements IProcessingInstructionsOwner, ICloneable

        ''' <summary>
        ''' Load passes these constants as the fallback for each attribute, and the field
        ''' initializers and Save's third SaveAttribute argument use the same values, so the three
        ''' must stay in step.
        ''' </summary>
        Private Const Default_ApplyOpacity As Boolean = True
        Private Const Default_BlendColors As Boolean = True
        Private Const Default_OpacityMapping As OpacityMap = OpacityMap.None
        Private Const Default_InvertOpacity As Boolean = False
        Private Const Default_OpacityFactor As Single = 0.5F
        ''' <summary>
        ''' A count of 0 goes with an empty adjustment string; AttractorOpacityAdjustmentFromString
        ''' returns Nothing for it.
        ''' </summary>
        Private Const Default_AttractorOpacityAdjustmentCount As Integer = 0
        Private Const Default_AttractorOpacityAdjustment As String = ""
        Private Const Default_ColorSpace As ColorSpaceMap = ColorSpaceMap.HSL
        Private Const Default_HueAdjustment As Integer = 0
        Private Const Default_SaturationAdjustment As Integer = 0
        Private Const Default_LightnessAdjustment As Integer = 0
        Private Const Default_ContrastAdjustment As Single = 1
        Private Const Default_ContrastAdjustmentCenter As Single = 0.5F
        Private Const Default_BrightnessCorrection As Single = 0
        ''' <summary>
        ''' Solidify treats 1 as the identity for contrast, so with this default of 2 a new
        ''' controller has correction switched on.
        ''' </summary>
        Private Const Default_ContrastCorrection As Single = 2
        Private Const Default_ContrastCenter As Single = 0.5F
        Private Const Default_ContrastLuminance As Boolean = False
        ''' <summary>
        ''' As with contrast, 1 is the identity for gamma in Solidify and GetColor, so the default
        ''' of 2 applies a gamma table.
        ''' </summary>
        Private Const Default_GammaCorrection As Single = 2
        Private Const Default_AdjustDepth As Boolean = True
        Private Const Default_ScaleDepth As Boolean = False
        Private Const Default_MinDepth As Single = 0.4F
        Private Const Default_MaxDepth As Single = 1
        Private Const Default_DepthTransferFunction As TransferFunction.TransferFunctionType = TransferFunction.TransferFunctionType.Power
        Private Const Default_DepthTransferPower As Single = 4
        Private Const Default_AdjustLightness As Boolean = True
        Private Const Default_ScaleLightness As Boolean = False
        Private Const Default_MinLightness As Single = 0.4F
        Private Const Default_MaxLightness As Single = 0.85F
        Private Const Default_LightnessTransferFunction As TransferFunction.TransferFunctionType = TransferFunction.TransferFunctionType.Power
        Private Const Default_LightnessTransferPower As Single = 4
        Private Const Default_DepthLightnessBlend As DepthLightnessBlendType = DepthLightnessBlendType.DensityMapDepthToLightness

        ''' <summary>
        ''' Save persists the member name. Solidify appends any name other than None to "Sample." to
        ''' look up an operand, so renaming a member changes both the file format and the operand
        ''' that is looked up.
        ''' </summary>
        Public Enum OpacityMap
            None
            AttractorIndex
            Speed
            Acceleration
            Angle
        End Enum

        ''' <summary>
        ''' The returned array is index-aligned with OpacityMap, so a UI list can use the enum value
        ''' as its index.
        ''' </summary>
        Public Shared Function OpacityMapDescriptors() As String()
            ' The Static array is built on the first call and the same instance is returned on
            ' every later call, so a caller that writes into it changes what all other callers
            ' see.
            Static s() As String
            If s Is Nothing Then
                Dim d(4) As String
                d(0) = "<Fixed Value>"
                d(1) = "Attractor Index"
                d(2) = "Speed"
                d(3) = "Acceleration"
                d(4) = "Angle"
                s = d
            End If
            Return s
        End Function

        ''' <summary>
        ''' Used only by GetColor, and only when both AdjustDepth and AdjustLightness are on. It
        ''' chooses how the depth-adjusted and lightness-adjusted colours are combined.
        ''' </summary>
        Public Enum DepthLightnessBlendType
            DensityMapDepthToLightness
            DensityMapLightnessToDepth
            AverageValue
        End Enum

        ''' <summary>
        ''' Index-aligned with DepthLightnessBlendType and cached in the same way as
        ''' OpacityMapDescriptors.
        ''' </summary>
        Public Shared Function DepthLightnessBlendTypeDescriptors() As String()
            Static s() As String
            If s Is Nothing Then
                Dim d(2) As String
                d(0) = "Density Map - Depth to Lightness"
                d(1) = "Density Map - Lightness to Depth"
                d(2) = "Average Value"
                s = d
            End If
            Return s
        End Function

        ''' <summary>
        ''' Selects whether GetColor's hue, saturation, lightness and contrast adjustments work on
        ''' HSL lightness or HSV value.
        ''' </summary>
        Public Enum ColorSpaceMap
            HSL
            HSV
        End Enum

        ''' <summary>
        ''' Index-aligned with ColorSpaceMap and cached the same way as the other descriptor lists.
        ''' </summary>
        Public Shared Function ColorSpaceMapDescriptors() As String()
            Static s() As String
            If s Is Nothing Then
                Dim d(1) As String
                d(0) = "HSL (Hue/Saturation/Lightness)"
                d(1) = "HSV (Hue/Saturation/Value)"
                s = d
            End If
            Return s
        End Function

        ''' <summary>
        ''' Field initializers run before this body, so m_ControllerEx already exists when it
        ''' creates the instruction set that is owned by this controller.
        ''' </summary>
        Public Sub New()
            Instructions = m_ControllerEx.CreateInstructions(Me)
            ' Gives a fresh controller one gradient. The copy constructor skips this step because
            ' its gradients come from the source through Copy.
            GradientArray.Add(Gradient.DefaultGradient)
        End Sub

        ''' <summary>
        ''' Instructions must exist before Copy, because Copy calls Instructions.Copy on them.
        ''' </summary>
        Public Sub New(ByVal source As OrbitalController)
            Instructions = m_ControllerEx.CreateInstructions(Me)
            Copy(source)
        End Sub

        ''' <summary>
        ''' Writes one element holding the scalar settings as attributes, followed by the gradient,
        ''' texture and instruction children. Load reads those children back in exactly this order,
        ''' so the two methods must change together.
        ''' </summary>
        Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
            xtw.WriteStartElement(ElementName)
            xtw.WriteAttributeString("Id", Id.ToString)
            xtw.WriteAttributeString("Title", Title)
            xtw.SaveAttribute("ApplyOpacity", ApplyOpacity, True)
            xtw.SaveAttribute("BlendColors", BlendColors, True)
            ' Enums are written by name here. Load parses them back through the enum type, so the
            ' name is the persisted form.
            xtw.SaveAttribute("OpacityMapping", OpacityMapping.ToString, OpacityMap.None.ToString)
            xtw.SaveAttribute("InvertOpacity", InvertOpacity, False)
            xtw.SaveAttribute("OpacityFactor", OpacityFactor, Default_OpacityFactor)
            xtw.SaveAttribute("AttractorOpacityAdjustmentCount", AttractorOpacityAdjustmentCount, Default_AttractorOpacityAdjustmentCount)
            ' The adjustment array is stored as comma-separated "index:value" pairs with zero
            ' entries left out; the count goes in its own attribute so Load can size the array.
            xtw.SaveAttribute("AttractorOpacityAdjustment", AttractorOpacityAdjustmentToString(AttractorOpacityAdjustment, AttractorOpacityAdjustmentCount), "")
            xtw.SaveAttribute("AdjustDepth", AdjustDepth, True)
            ' While a group is off, its scale, range and transfer settings are not written.
            ' Reloading the file then leaves those fields at whatever the receiving controller
            ' already held.
            If AdjustDepth Then
                xtw.SaveAttribute("ScaleDepth", ScaleDepth, False)
                xtw.SaveAttribute("MinDepth", MinDepth, Default_MinDepth)
                xtw.SaveAttribute("MaxDepth", MaxDepth, Default_MaxDepth)
                DepthTransferProcessor.Save(xtw)
            End If
            xtw.SaveAttribute("AdjustLightness", AdjustLightness, True)
            If AdjustLightness Then
                xtw.SaveAttribute("ScaleLightness", ScaleLightness, False)
                xtw.SaveAttribute("MinLightness", MinLightness, Default_MinLightness)
                xtw.SaveAttribute("MaxLightness", MaxLightness, Default_MaxLightness)
                LightnessTransferProcessor.Save(xtw)
            End If
            xtw.SaveAttribute("DepthLightnessBlend", DepthLightnessBlend, Default_DepthLightnessBlend)
            xtw.SaveAttribute("ColorSpace", ColorSpace.ToString, ColorSpaceMap.HSL.ToString)
            xtw.SaveAttribute("HueAdjustment", HueAdjustment, Default_HueAdjustment)
            xtw.SaveAttribute("SaturationAdjustment", SaturationAdjustment, Default_SaturationAdjustment)
            xtw.SaveAttribute("LightnessAdjustment", LightnessAdjustment, Default_LightnessAdjustment)
            xtw.SaveAttribute("ContrastAdjustment", ContrastAdjustment, Default_ContrastAdjustment)
            xtw.SaveAttribute("ContrastAdjustmentCenter", ContrastAdjustmentCenter, Default_ContrastAdjustmentCenter)
            xtw.SaveAttribute("BrightnessCorrection", BrightnessCorrection, Default_BrightnessCorrection)
            xtw.SaveAttribute("ContrastCorrection", ContrastCorrection, Default_ContrastCorrection)
            xtw.SaveAttribute("ContrastCenter", ContrastCenter, Default_ContrastCenter)
            xtw.SaveAttribute("ContrastLuminance", ContrastLuminance, Default_ContrastLuminance)
            xtw.SaveAttribute("GammaCorrection", GammaCorrection, Default_GammaCorrection)
            GradientArray.Save(xtw)
            TextureArray.Save(xtw)
            Instructions.Save(xtw, includePropertyValueOverrides)
            xtw.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the reader to be on this controller's start element. When Load returns, the
        ''' reader sits on the closing element, as noted below.
        ''' </summary>
        Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
            ' Any other element stops the load before a single field has been changed.
            If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
            ' The Id attribute has to hold a GUID string; the Guid constructor throws for a
            ' missing or malformed value.
            Id = New Guid(xtr.GetAttribute("Id"))
            Title = xtr.GetAttribute("Title")
            ApplyOpacity = xtr.LoadAttribute("ApplyOpacity", Default_ApplyOpacity)
            BlendColors = xtr.LoadAttribute("BlendColors", Default_BlendColors)
            OpacityMapping = CType(xtr.LoadAttribute("OpacityMapping", GetType(OpacityMap), Default_OpacityMapping), OpacityMap)
            InvertOpacity = xtr.LoadAttribute("InvertOpacity", Default_InvertOpacity)
            OpacityFactor = xtr.LoadAttribute("OpacityFactor", Default_OpacityFactor)
            ' The count is read first because parsing the pairs needs it to size the array and to
            ' reject out-of-range indexes.
            Dim count As Integer = xtr.LoadAttribute("AttractorOpacityAdjustmentCount", Default_AttractorOpacityAdjustmentCount)
            ' Example: count 3 with "0:20,2:-50" parses to {20,0,-50}, and Reset then copies that
            ' into this controller's own array.
            ResetAttractorOpacityAdjustment(AttractorOpacityAdjustmentFromString(xtr.LoadAttribute("AttractorOpacityAdjustment", Default_AttractorOpacityAdjustment), count), count)
            ' As in Save, the depth and lightness settings are read only while their adjustment is
            ' on; the others keep their current values.
            AdjustDepth = xtr.LoadAttribute("AdjustDepth", Default_AdjustDepth)
            If AdjustDepth Then
                ScaleDepth = xtr.LoadAttribute("ScaleDepth", Default_ScaleDepth)
                MinDepth = xtr.LoadAttribute("MinDepth", Default_MinDepth)
                MaxDepth = xtr.LoadAttribute("MaxDepth", Default_MaxDepth)
                DepthTransferProcessor.Load(xtr)
            End If
            AdjustLightness = xtr.LoadAttribute("AdjustLightness", Default_AdjustLightness)
            If AdjustLightness Then
                ScaleLightness = xtr.LoadAttribute("ScaleLightness", Default_ScaleLightness)
                MinLightness = xtr.LoadAttribute("MinLightness", Default_MinLightness)
                MaxLightness = xtr.LoadAttribute("MaxLightness", Default_MaxLightness)
                LightnessTransferProcessor.Load(xtr)
            End If
            ' Save writes this enum through the Integer overload, so it is read back as a number.
            DepthLightnessBlend = CType(xtr.LoadAttribute("DepthLightnessBlend", CInt(Default_DepthLightnessBlend)), DepthLightnessBlendType)
            ColorSpace = CType(xtr.LoadAttribute("ColorSpace", GetType(ColorSpaceMap), Default_ColorSpace), ColorSpaceMap)
            HueAdjustment = xtr.LoadAttribute("HueAdjustment", Default_HueAdjustment)
            SaturationAdjustment = xtr.LoadAttribute("SaturationAdjustment", Default_SaturationAdjustment)
            LightnessAdjustment = xtr.LoadAttribute("LightnessAdjustment", Default_LightnessAdjustment)
            ContrastAdjustment = xtr.LoadAttribute("ContrastAdjustment", Default_ContrastAdjustment)
            ContrastAdjustmentCenter = xtr.LoadAttribute("ContrastAdjustmentCenter", Default_ContrastAdjustmentCenter)
            BrightnessCorrection = xtr.LoadAttribute("BrightnessCorrection", Default_BrightnessCorrection)
            ContrastCorrection = xtr.LoadAttribute("ContrastCorrection", Default_ContrastCorrection)
            ContrastCenter = xtr.LoadAttribute("ContrastCenter", Default_ContrastCenter)
            ContrastLuminance = xtr.LoadAttribute("ContrastLuminance", Default_ContrastLuminance)
            GammaCorrection = xtr.LoadAttribute("GammaCorrection", Default_GammaCorrection)
            ' Children in the order Save writes them; the last Read leaves the reader on the
            ' closing OrbitalController element.
            xtr.Read()
            GradientArray.Load(xtr)
            xtr.Read()
            TextureArray.Load(xtr)
            xtr.Read()
            Instructions.Load(xtr, includePropertyValueOverrides)
            xtr.Read()
        End Sub

        ''' <summary>
        ''' Copies every setting, including Id, so the copy has the same identity as the source.
        ''' copyProperties is passed on only to Instructions.Copy.
        ''' </summary>
        Public Sub Copy(ByVal source As OrbitalController, Optional ByVal copyProperties As Boolean = True)
            Id = source.Id
            Title = source.Title
            ApplyOpacity = source.ApplyOpacity
            BlendColors = source.BlendColors
            OpacityMapping = source.OpacityMapping
            InvertOpacity = source.InvertOpacity
            OpacityFactor = source.OpacityFactor
            ' Goes through Reset so this controller keeps an array of its own instead of sharing
            ' the source's.
            CopyAttractorOpacityAdjustment(source)
            GradientArray.Copy(source.GradientArray)
            TextureArray.Copy(source.TextureArray)
            Instructions.Copy(source.Instructions, copyProperties)
            ColorSpace = source.ColorSpace
            HueAdjustment = source.HueAdjustment
            SaturationAdjustment = source.SaturationAdjustment
            LightnessAdjustment = source.LightnessAdjustment
            ContrastAdjustment = source.ContrastAdjustment
            ContrastAdjustmentCenter = source.ContrastAdjustmentCenter
            BrightnessCorrection = source.BrightnessCorrection
            ContrastCorrection = source.ContrastCorrection
            ContrastCenter = source.ContrastCenter
            ContrastLuminance = source.ContrastLuminance
            GammaCorrection = source.GammaCorrection
            AdjustDepth = source.AdjustDepth
            ScaleDepth = source.ScaleDepth
            MinDepth = source.MinDepth
            MaxDepth = source.MaxDepth
            DepthTransferProcessor.Copy(source.DepthTransferProcessor)
            AdjustLightness = source.AdjustLightness
            ScaleLightness = source.ScaleLightness
            MinLightness = source.MinLightness
            MaxLightness = source.MaxLightness
            LightnessTransferProcessor.Copy(source.LightnessTransferProcessor)
            DepthLightnessBlend = source.DepthLightnessBlend
        End Sub

        ''' <summary>
        ''' Overloads rather than overriding Object.Equals, so code that compares through an Object
        ''' reference does not reach this method. Id, Title, every built-in setting and the
        ''' instructions must all match.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As OrbitalController, Optional ByVal checkProperties As Boolean = True) As Boolean
            If (Not Id.Equals(target.Id)) OrElse (Title <> target.Title) OrElse
              (Not BuiltinPropertiesEqual(target)) OrElse
              (Not Instructions.Equals(target.Instructions, checkProperties)) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Compares every setting except Id, Title and Instructions. Unlike Save, it also compares
        ''' depth and lightness fields while their group is off. Single values are compared exactly.
        ''' </summary>
        Public Function BuiltinPropertiesEqual(ByVal target As OrbitalController) As Boolean
            If (ApplyOpacity <> target.ApplyOpacity) OrElse (BlendColors <> target.BlendColors) OrElse
              (OpacityMapping <> target.OpacityMapping) OrElse (InvertOpacity <> target.InvertOpacity) OrElse (OpacityFactor <> target.OpacityFactor) OrElse
              (Not CompareAttractorOpacityAdjustment(target)) OrElse (Not GradientArray.Equals(target.GradientArray)) OrElse (Not TextureArray.Equals(target.TextureArray)) OrElse
              (ColorSpace <> target.ColorSpace) OrElse
              (HueAdjustment <> target.HueAdjustment) OrElse
              (SaturationAdjustment <> target.SaturationAdjustment) OrElse
              (LightnessAdjustment <> target.LightnessAdjustment) OrElse
              (ContrastAdjustment <> target.ContrastAdjustment) OrElse
              (ContrastAdjustmentCenter <> target.ContrastAdjustmentCenter) OrElse
              (BrightnessCorrection <> target.BrightnessCorrection) OrElse
              (ContrastCorrection <> target.ContrastCorrection) OrElse
              (ContrastCenter <> target.ContrastCenter) OrElse
              (ContrastLuminance <> target.ContrastLuminance) OrElse
              (GammaCorrection <> target.GammaCorrection) OrElse
              (AdjustDepth <> target.AdjustDepth) OrElse
              (ScaleDepth <> target.ScaleDepth) OrElse
              (MinDepth <> target.MinDepth) OrElse
              (MaxDepth <> target.MaxDepth) OrElse
              (Not DepthTransferProcessor.Equals(target.DepthTransferProcessor)) OrElse
              (AdjustLightness <> target.AdjustLightness) OrElse
              (ScaleLightness <> target.ScaleLightness) OrElse
              (MinLightness <> target.MinLightness) OrElse
              (MaxLightness <> target.MaxLightness) OrElse
              (Not LightnessTransferProcessor.Equals(target.LightnessTransferProcessor)) OrElse
              (DepthLightnessBlend <> target.DepthLightnessBlend) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Builds a controller through the default constructor and then overwrites it with Copy, so
        ''' the clone keeps this controller's Id.
        ''' </summary>
        Public Overloads Function Clone(Optional ByVal copyProperties As Boolean = True) As OrbitalController
            Dim c As New OrbitalController
            c.Copy(Me, copyProperties)
            Return c
        End Function
        ''' <summary>
        ''' The ICloneable path always clones with property values included, since it uses Clone's
        ''' default.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        Public Function Label() As String
            Return Title
        End Function

        Public Overrides Function ToString() As String
            Return Label()
        End Function

        ''' <summary>
        ''' Parses the "index:value" list made by AttractorOpacityAdjustmentToString into an array
        ''' of count entries, with zero for every index that is not listed. Example: count 2 with
        ''' "1:30,5:10,0:abc,1:-200" gives {0,30}. Index 5 is out of range, "abc" fails to parse and
        ''' is swallowed, and -200 falls outside -100..100.
        ''' </summary>
        Private Function AttractorOpacityAdjustmentFromString(ByVal s As String, ByVal count As Integer) As Integer()
            Dim i, j As Integer
            Dim k As Integer
            Dim adjustment() As Integer
            Dim parts() As String
            Dim element As String
            ' With no attractors there is no array, and callers accept Nothing in that case.
            If count = 0 Then Return Nothing
            ReDim adjustment(count - 1)
            parts = Split(s, ",")
            j = parts.Length
            For i = 0 To j - 1
                element = parts(i)
                Try
                    k = element.IndexOf(":")
                    ' k > 0 needs at least one character before the colon. Parts without a colon,
                    ' including the single empty part that Split returns for "", are ignored.
                    If k > 0 Then
                        Dim a As Integer = Integer.Parse(element.Substring(0, k))
                        If a < 0 OrElse a > count - 1 Then Continue For
                        Dim v As Integer = Integer.Parse(element.Substring(k + 1))
                        If v < -100 OrElse v > 100 Then Continue For
                        ' If an index appears more than once, the last valid value wins.
                        adjustment(a) = v
                    End If
                Catch ex As Exception
                End Try
            Next
            Return adjustment
        End Function

        ''' <summary>
        ''' Reads only the first count entries, so a may be Nothing when count is 0. Example:
        ''' {20,0,-50} with count 3 gives "0:20,2:-50".
        ''' </summary>
        Private Function AttractorOpacityAdjustmentToString(ByVal a() As Integer, ByVal count As Integer) As String
            Dim i As Integer
            Dim s As String = ""
            For i = 0 To count - 1
                If a(i) = 0 Then Continue For
                If s.Length <> 0 Then s &= ","
                s &= String.Format("{0}:{1}", i, a(i))
            Next
            Return s
        End Function

        ''' <summary>
        ''' Counts must match before the elements are compared, so the loop never indexes past
        ''' either array.
        ''' </summary>
        Private Function CompareAttractorOpacityAdjustment(ByVal controller As OrbitalController) As Boolean
            Dim i As Integer
            If AttractorOpacityAdjustmentCount <> controller.AttractorOpacityAdjustmentCount Then Return False
            For i = 0 To AttractorOpacityAdjustmentCount - 1
                If AttractorOpacityAdjustment(i) <> controller.AttractorOpacityAdjustment(i) Then Return False
            Next
            Return True
        End Function

        Public Sub CopyAttractorOpacityAdjustment(ByVal controller As OrbitalController)
            ResetAttractorOpacityAdjustment(controller.AttractorOpacityAdjustment, controller.AttractorOpacityAdjustmentCount)
        End Sub

        ''' <summary>
        ''' Reallocates only when the count changes. Otherwise it overwrites the existing array in
        ''' place, so the controller never keeps a reference to a.
        ''' </summary>
        Public Sub ResetAttractorOpacityAdjustment(ByVal a() As Integer, ByVal count As Integer)
            If AttractorOpacityAdjustmentCount <> count Then
                AttractorOpacityAdjustmentCount = count
                If AttractorOpacityAdjustmentCount = 0 Then
                    AttractorOpacityAdjustment = Nothing
                Else
                    ReDim AttractorOpacityAdjustment(AttractorOpacityAdjustmentCount - 1)
                End If
            End If
            ' The Integer is used as a condition, so any non-zero count copies. For a count of 0
            ' the copy is skipped and a may be Nothing. Otherwise a needs at least count entries.
            If AttractorOpacityAdjustmentCount Then Array.Copy(a, AttractorOpacityAdjustment, AttractorOpacityAdjustmentCount)
        End Sub

        ''' <summary>
        ''' Passes straight through to the instruction set, with the fractal as context.
        ''' </summary>
        Public Sub SyncProperties(ByVal f As Fractal)
            Instructions.SyncProperties(f)
        End Sub

        ''' <summary>
        ''' Must run before GetColor, and again whenever settings or the fractal change, because
        ''' GetColor reads only the cached tables, flags and operands filled in here.
        ''' </summary>
        Public Sub Solidify(ByVal f As Fractal)
            Dim i As Integer
            Dim b As Byte, v1 As Integer, v2 As Single
            Dim t As Double
            ' The fractal and its orbital are kept for this render. The three normalizer lookup
            ' tables are what the non-blending path of GetColor indexes with raw orbit values.
            m_Fractal = f
            m_Orbital = m_Fractal.Orbital
            m_AttractorIndex = m_Orbital.AttractorIndexNormalizer.OrbitValueLUT
            m_Speed = m_Orbital.SpeedNormalizer.OrbitValueLUT
            m_Acceleration = m_Orbital.AccelerationNormalizer.OrbitValueLUT
            m_ControllerEx.Solidify(m_Fractal)
            ' A contrast adjustment other than 1 also counts, even with hue, saturation and
            ' lightness at 0. When the flag is false, GetColor skips the whole colour-space block,
            ' so the cached values below are neither refreshed nor read.
            m_ColorSpaceAdjustmentRequired = HueAdjustment <> 0 OrElse SaturationAdjustment <> 0 OrElse LightnessAdjustment <> 0 OrElse ContrastAdjustment <> 1
            If m_ColorSpaceAdjustmentRequired Then
                ' Saturation and lightness percentages become fractions, so 25 becomes 0.25. Hue
                ' stays in degrees.
                m_HueAdjustment = HueAdjustment
                m_SaturationAdjustment = SaturationAdjustment / 100.0!
                m_LightnessAdjustment = LightnessAdjustment / 100.0!
            End If
            ' Each 256-entry table is rebuilt only when its setting differs from identity.
            ' GetColor tests the same conditions before reading a table, so a stale table is never
            ' used.
            m_CorrectionRequired = BrightnessCorrection <> 0 OrElse ContrastCorrection <> 1 OrElse GammaCorrection <> 1
            If Me.m_CorrectionRequired Then
                If BrightnessCorrection = 0 Then
                Else
                    ' Brightness is a fraction of the full range. For example, 0.1 shifts every
                    ' level by 25.5, so i = 100 gives 125.5, which CInt rounds to 126. Results are
                    ' clamped to 0..255.
                    For i = 0 To 255
                        v1 = CInt(i + BrightnessCorrection * 255)
                        If v1 < 0 Then v1 = 0
                        If v1 > 255 Then v1 = 255
                        m_Brightness(i) = CByte(v1)
                    Next
                End If
                If ContrastCorrection = 1 Then
                Else
                    ' Contrast stretches levels around 255 × ContrastCenter. With the defaults
                    ' (center 0.5, factor 2), t is 127.5, i = 200 gives 272.5 and clamps to 255,
                    ' and i = 100 gives 72.5, which CInt rounds to 72.
                    t = 255 * ContrastCenter
                    For i = 0 To 255
                        v1 = CInt((i - t) * ContrastCorrection + t)
                        If v1 < 0 Then v1 = 0
                        If v1 > 255 Then v1 = 255
                        m_Contrast(i) = CByte(v1)
                    Next
                End If
                If GammaCorrection = 1 Then
                Else
                    ' Output is 255 × (i/255)^(1/gamma), rounded. With gamma 2, i = 64 gives
                    ' 127.75 + 0.5 = 128.25, which becomes 128. For positive gamma the result is
                    ' never negative, so only the upper bound is clamped.
                    v2 = 1.0! / GammaCorrection
                    For i = 0 To 255
                        v1 = CInt(255 * (i / 255) ^ v2 + 0.5!)
                        If v1 > 255 Then v1 = 255
                        b = CByte(v1)
                        m_Gamma(i) = b
                    Next
                End If
            End If
            ' Turns the per-attractor percentages into fractions for all 256 slots GetColor may
            ' index, with zero for attractors past the count. For example, 50 becomes 0.5. This
            ' runs only with opacity on, which is the only case in which GetColor reads the table.
            If Me.ApplyOpacity Then
                For i = 0 To 255
                    If i < Me.AttractorOpacityAdjustmentCount Then
                        Me.m_AttractorOpacityAdjustment(i) = Me.AttractorOpacityAdjustment(i) / 100.0!
                    Else
                        Me.m_AttractorOpacityAdjustment(i) = 0
                    End If
                Next
            End If
            ' The transfer processors, gradients and textures are solidified before compiling, so
            ' the compiled program sees their prepared state.
            DepthTransferProcessor.Solidify()
            LightnessTransferProcessor.Solidify()
            GradientArray.Solidify(8000)
            TextureArray.Solidify()
            ' The operand lookups and compression below depend on a successful compile, so an
            ' invalid program leaves them untouched.
            m_IsValid = m_ControllerEx.CompileInstructions(Instructions, GradientArray, TextureArray, Nothing)
            If m_IsValid Then
                ' Builds a name such as "Sample.Speed". GetColor reads this symbol only under the
                ' same condition.
                If ApplyOpacity AndAlso OpacityMapping <> OpacityMap.None Then
                    m_OpacityMapping = m_ControllerEx.LookupOperand("Sample." & OpacityMapping.ToString)
                End If
                ' The density operand is needed only by the depth and lightness stage of GetColor.
                If AdjustDepth OrElse AdjustLightness Then m_NormalizedCount = m_ControllerEx.LookupOperand("Sample.Count")
                m_ControllerEx.CompressOperands(Instructions)
            End If
            ' The result is reported to the fractal whether the compile succeeded or failed.
            m_Fractal.RegisterProgramSuccess(m_IsValid)
        End Sub

        ''' <summary>
        ''' Accumulator for the non-blending path. Each field except AttractorIndexRaw collects an
        ''' opacity-weighted sum of normalised orbit values, then is divided back to an average.
        ''' AttractorIndexRaw holds the unnormalised index of the first record only.
        ''' </summary>
        Public Structure OrbitPointData
            Dim AttractorIndexRaw As Integer
            Dim AttractorIndex As Double
            Dim Speed As Double
            Dim Acceleration As Double
            Dim Angle As Double
        End Structure

        ''' <summary>
        ''' Produces the colour and opacity for one sample in three stages. First, opacity
        ''' compositing over up to eight orbit records, or a single evaluation when opacity is off.
        ''' Second, the density-driven depth and lightness stage. Third, colour-space adjustments
        ''' followed by table-based corrections. Any failed evaluation returns with opacity 0.
        ''' </summary>
        Public Sub GetColor(ByRef p As OrbitalSample, ByRef sampleRGB As ImageRGB, ByRef opacity As Single)
            Dim orbit As OrbitalSample.OrbitInfo
            Dim remainOpacity As Single = 1
            Dim s As Single
            Dim sum, sumG, sumB As Double
            Dim q As Integer
            ' With blending, the compiled program is evaluated once per record and the colours are
            ' mixed. Without blending, the records' properties are averaged and the program runs
            ' once.
            If ApplyOpacity Then
                If BlendColors Then
                    Dim rgb As ImageRGB
                    For i As Integer = 0 To 7
                        ' The eight records form a ring. Index i = 0 reads the record just before
                        ' Position, and each later i steps one further back with wraparound. For
                        ' example, Position 3 visits Info2, Info1, Info0, Info7, Info6 and so on,
                        ' since case q maps to Info(q−1) and case 0 maps to Info7.
                        q = p.Position - i
                        If q < 0 Then q += 8
                        Select Case q
                            Case 0
                                orbit = p.Info7
                            Case 1
                                orbit = p.Info0
                            Case 2
                                orbit = p.Info1
                            Case 3
                                orbit = p.Info2
                            Case 4
                                orbit = p.Info3
                            Case 5
                                orbit = p.Info4
                            Case 6
                                orbit = p.Info5
                            Case 7
                                orbit = p.Info6
                        End Select
                        ' The per-attractor adjustment table is filled in Solidify; the stored
                        ' index of each record selects the entry.
                        Dim adjustment As Single = m_AttractorOpacityAdjustment(orbit.AttractorIndex)
                        If m_ControllerEx.Evaluate(p, i, orbit, rgb, s) Then
                            ' The program's opacity is scaled by OpacityFactor. A positive
                            ' adjustment then moves it toward 1 and a negative one toward 0. For
                            ' example, s = 0.5 with +0.5 gives 0.75, and with −0.5 gives 0.25.
                            s *= OpacityFactor
                            If adjustment <> 0 Then
                                If adjustment > 0 Then ' same sign - map the adjustment range to the opacity range
                                    s += adjustment * (1 - s)
                                Else
                                    s += adjustment * s
                                End If
                            End If
                            ' Front-to-back compositing: each layer takes its share only from the
                            ' coverage still left. With factor 0.5 and the program returning 1,
                            ' the layers get 0.5, 0.25, 0.125 and so on.
                            s *= remainOpacity
                            ' The opacity-mapping value is whatever the operand symbol looked up
                            ' in Solidify currently holds. It is inverted as 1 − value when
                            ' InvertOpacity is set.
                            If OpacityMapping <> OpacityMap.None Then
                                If Me.InvertOpacity Then
                                    s *= 1 - m_OpacityMapping.Data.R
                                Else
                                    s *= m_OpacityMapping.Data.R
                                End If
                            End If
                            remainOpacity -= s
                            sum += rgb.Red * s
                            sumG += rgb.Green * s
                            sumB += rgb.Blue * s
                            ' Once less than 1/512 of the coverage remains, it is treated as fully
                            ' covered, so opacity becomes exactly 1 and the later division is
                            ' skipped. In the halving example, eight layers leave 1/256, so every
                            ' record is used.
                            If remainOpacity < 1 / 512 Then
                                remainOpacity = 0
                                Exit For
                            End If
                        Else
                            opacity = 0
                            Exit Sub
                        End If
                    Next
                    ' Dividing by the covered fraction turns the weighted sums into an average
                    ' colour. When remainOpacity is 1, nothing was accumulated, and the test
                    ' avoids dividing by zero.
                    opacity = 1 - remainOpacity
                    If remainOpacity > 0 AndAlso remainOpacity < 1 Then
                        sum /= opacity
                        sumG /= opacity
                        sumB /= opacity
                    End If
                    If sum < 0 Then sum = 0
                    If sum > 255 Then sum = 255
                    If sumG < 0 Then sumG = 0
                    If sumG > 255 Then sumG = 255
                    If sumB < 0 Then sumB = 0
                    If sumB > 255 Then sumB = 255
                    sampleRGB.Red = CByte(sum)
                    sampleRGB.Green = CByte(sumG)
                    sampleRGB.Blue = CByte(sumB)
                    ' Any non-zero coverage is reported as fully opaque. The partial coverage has
                    ' already been folded into the colour average.
                    If opacity Then opacity = 1
                Else ' Not BlendColors
                    ' Without blending, the weights come only from OpacityFactor, the attractor
                    ' adjustment and the mapping, not from the program. They average the records'
                    ' normalised properties before a single evaluation.
                    Dim o0 As OrbitPointData
                    For i As Integer = 0 To 7
                        q = p.Position - i
                        If q < 0 Then q += 8
                        Select Case q
                            Case 0
                                orbit = p.Info7
                            Case 1
                                orbit = p.Info0
                            Case 2
                                orbit = p.Info1
                            Case 3
                                orbit = p.Info2
                            Case 4
                                orbit = p.Info3
                            Case 5
                                orbit = p.Info4
                            Case 6
                                orbit = p.Info5
                            Case 7
                                orbit = p.Info6
                        End Select
                        ' Only the first record's raw attractor index is kept, unweighted.
                        If i = 0 Then o0.AttractorIndexRaw = orbit.AttractorIndex
                        s = OpacityFactor
                        Dim adjustment As Single = Me.m_AttractorOpacityAdjustment(orbit.AttractorIndex)
                        If adjustment <> 0 Then
                            If adjustment > 0 Then ' same sign - map the adjustment range to the opacity range
                                s += adjustment * (1 - s)
                            Else
                                s += adjustment * s
                            End If
                        End If
                        s *= remainOpacity
                        If Me.OpacityMapping <> OpacityMap.None Then
                            If Me.InvertOpacity Then
                                s *= 1 - Me.m_OpacityMapping.Data.R
                            Else
                                s *= Me.m_OpacityMapping.Data.R
                            End If
                        End If
                        remainOpacity -= s
                        ' Speed, acceleration and attractor index are mapped through the
                        ' normaliser lookup tables cached in Solidify. Angle is only scaled by
                        ' 1/255.
                        o0.AttractorIndex += m_AttractorIndex(orbit.AttractorIndex) * s
                        o0.Speed += m_Speed(orbit.Speed) * s
                        o0.Acceleration += m_Acceleration(orbit.Acceleration) * s
                        o0.Angle += orbit.Angle * (1 / 255) * s
                        ' This path stops only once the coverage is fully used up, which is a
                        ' stricter test than the 1/512 threshold of the blending path.
                        If remainOpacity <= 0 Then
                            remainOpacity = 0
                            Exit For
                        End If
                    Next
                    ' As in the blending path, dividing by the covered fraction turns the weighted
                    ' sums into averages. For example, weights 0.5 and 0.25 give a divisor of
                    ' 0.75.
                    s = 1 - remainOpacity
                    If remainOpacity > 0 AndAlso remainOpacity < 1 Then
                        o0.AttractorIndex /= s
                        o0.Speed /= s
                        o0.Acceleration /= s
                        o0.Angle /= s
                    End If
                    ' A single evaluation with the averaged data produces the colour and the
                    ' opacity.
                    If Not m_ControllerEx.Evaluate(p, o0, sampleRGB, opacity) Then
                        opacity = 0
                        Exit Sub
                    End If
                End If
            Else
                ' Opacity off: only the record just before Position is evaluated, with ring index
                ' 0.
                Select Case p.Position
                    Case 0
                        orbit = p.Info7
                    Case 1
                        orbit = p.Info0
                    Case 2
                        orbit = p.Info1
                    Case 3
                        orbit = p.Info2
                    Case 4
                        orbit = p.Info3
                    Case 5
                        orbit = p.Info4
                    Case 6
                        orbit = p.Info5
                    Case 7
                        orbit = p.Info6
                End Select
                If Not m_ControllerEx.Evaluate(p, 0, orbit, sampleRGB, opacity) Then
                    opacity = 0
                    Exit Sub
                End If
            End If
            ' A transparent result skips all post-processing.
            If opacity = 0 Then Exit Sub
            Dim n As Single
            ' n is the density value held by the "Sample.Count" operand looked up in Solidify. It
            ' drives the depth target, the lightness target and the blend between them.
            If AdjustDepth OrElse AdjustLightness Then
                n = CSng(m_NormalizedCount.Data.R)
                Dim v As Single
                Dim t As Single
                Dim dt As ColorHSV
                Dim lt As ColorHSL
                ' Depth sets the HSV value: t = MinDepth + v × (MaxDepth − MinDepth). With the
                ' defaults 0.4 and 1, v = 0.5 gives 0.7.
                If AdjustDepth Then
                    dt = ColorHSV.FromImageRGB(sampleRGB)
                    v = n
                    If DepthTransferProcessor.IsRequired Then v = DepthTransferProcessor.Transform(v)
                    t = MinDepth + v * (MaxDepth - MinDepth)
                    ' When scaling, t below 0.5 multiplies the current value by 2t, and t of 0.5
                    ' or more moves it toward 1 by 2t − 1. So t = 0.5 leaves it unchanged, and t =
                    ' 0.7 with a value of 0.25 gives 0.25 + 0.75 × 0.4 = 0.55.
                    If ScaleDepth Then
                        If t < 0.5 Then
                            t = dt.Value * t * 2
                        Else
                            t = dt.Value + (1 - dt.Value) * (t * 2 - 1)
                        End If
                    End If
                    dt.Value = t
                    dt.SyncRGB()
                End If
                ' Lightness works the same way on HSL lightness, with a default range of 0.4 to
                ' 0.85.
                If AdjustLightness Then
                    lt = ColorHSL.FromImageRGB(sampleRGB)
                    v = n
                    If LightnessTransferProcessor.IsRequired Then v = LightnessTransferProcessor.Transform(v)
                    t = MinLightness + v * (MaxLightness - MinLightness)
                    If ScaleLightness Then
                        If t < 0.5 Then
                            t = lt.Lightness * t * 2
                        Else
                            t = lt.Lightness + (1 - lt.Lightness) * (t * 2 - 1)
                        End If
                    End If
                    lt.Lightness = t
                    lt.SyncRGB()
                End If
                ' With both stages on, n interpolates between the two colours. In
                ' depth-to-lightness mode, n = 0 gives the depth colour and n = 1 the lightness
                ' colour. For example, dt.Red 0.8, lt.Red 0.4 and n 0.25 give 0.7 × 255 = 178.5,
                ' which CByte rounds to 178.
                If AdjustDepth AndAlso AdjustLightness Then
                    Select Case DepthLightnessBlend
                        Case DepthLightnessBlendType.DensityMapDepthToLightness
                            sampleRGB.Red = CByte((dt.Red + n * (lt.Red - dt.Red)) * 255)
                            sampleRGB.Green = CByte((dt.Green + n * (lt.Green - dt.Green)) * 255)
                            sampleRGB.Blue = CByte((dt.Blue + n * (lt.Blue - dt.Blue)) * 255)
                        Case DepthLightnessBlendType.DensityMapLightnessToDepth
                            sampleRGB.Red = CByte((lt.Red + n * (dt.Red - lt.Red)) * 255)
                            sampleRGB.Green = CByte((lt.Green + n * (dt.Green - lt.Green)) * 255)
                            sampleRGB.Blue = CByte((lt.Blue + n * (dt.Blue - lt.Blue)) * 255)
                        Case DepthLightnessBlendType.AverageValue
                            sampleRGB.Red = CByte((dt.Red + lt.Red) / 2 * 255)
                            sampleRGB.Green = CByte((dt.Green + lt.Green) / 2 * 255)
                            sampleRGB.Blue = CByte((dt.Blue + lt.Blue) / 2 * 255)
                    End Select
                Else
                    ' With only one stage on, its colour replaces the sample outright.
                    If AdjustDepth Then
                        sampleRGB.Red = CByte(dt.Red * 255)
                        sampleRGB.Green = CByte(dt.Green * 255)
                        sampleRGB.Blue = CByte(dt.Blue * 255)
                    End If
                    If AdjustLightness Then
                        sampleRGB.Red = CByte(lt.Red * 255)
                        sampleRGB.Green = CByte(lt.Green * 255)
                        sampleRGB.Blue = CByte(lt.Blue * 255)
                    End If
                End If
            End If
            ' Hue is shifted in degrees and wrapped once, which keeps it in 0..360 for shifts
            ' between −360 and 360. For example, 350 + 30 gives 20. Positive saturation or
            ' lightness moves toward 1 and negative moves toward 0: 0.6 with +0.5 gives 0.8, with
            ' −0.5 gives 0.3. Contrast then stretches around the center and clamps. For example,
            ' 0.7 with factor 1.5 around 0.5 gives 0.8.
            If Me.m_ColorSpaceAdjustmentRequired Then
                Select Case Me.ColorSpace
                    Case ColorSpaceMap.HSL
                        Dim cHSL As ColorHSL = ColorHSL.FromImageRGB(sampleRGB)
                        Dim adjustment As Single
                        ' The Single is used as a condition, so any non-zero hue shift applies.
                        If Me.m_HueAdjustment Then
                            cHSL.Hue += Me.m_HueAdjustment
                            If cHSL.Hue < 0 Then cHSL.Hue += 360
                            If cHSL.Hue >= 360 Then cHSL.Hue -= 360
                        End If
                        adjustment = Me.m_SaturationAdjustment
                        If adjustment > 0 Then ' additive relationship
                            cHSL.Saturation += (1 - cHSL.Saturation) * Me.m_SaturationAdjustment
                        ElseIf adjustment < 0 Then
                            cHSL.Saturation *= 1 + Me.m_SaturationAdjustment
                        End If
                        adjustment = Me.m_LightnessAdjustment
                        If adjustment > 0 Then ' additive relationship
                            cHSL.Lightness = cHSL.Lightness + ((1 - cHSL.Lightness) * Me.m_LightnessAdjustment)
                        ElseIf adjustment < 0 Then ' multiplicative relationship
                            cHSL.Lightness = cHSL.Lightness * (1 + Me.m_LightnessAdjustment)
                        End If
                        If Me.ContrastAdjustment <> 1.0! Then
                            Dim v As Single = (cHSL.Lightness - Me.ContrastAdjustmentCenter) * Me.ContrastAdjustment + Me.ContrastAdjustmentCenter
                            If v < 0 Then v = 0
                            If v > 1 Then v = 1
                            cHSL.Lightness = v
                        End If
                        cHSL.SyncRGB()
                        sampleRGB.Red = CByte(cHSL.Red * 255)
                        sampleRGB.Green = CByte(cHSL.Green * 255)
                        sampleRGB.Blue = CByte(cHSL.Blue * 255)
                    ' Same steps as the HSL case, with HSV value taking the place of lightness.
                    Case ColorSpaceMap.HSV
                        Dim HSV As ColorHSV = ColorHSV.FromImageRGB(sampleRGB)
                        Dim adjustment As Single
                        If Me.m_HueAdjustment Then
                            HSV.Hue += Me.m_HueAdjustment
                            If HSV.Hue < 0 Then HSV.Hue += 360
                            If HSV.Hue >= 360 Then HSV.Hue -= 360
                        End If
                        adjustment = Me.m_SaturationAdjustment
                        If adjustment > 0 Then ' additive relationship
                            HSV.Saturation += (1 - HSV.Saturation) * Me.m_SaturationAdjustment
                        ElseIf adjustment < 0 Then
                            HSV.Saturation *= 1 + Me.m_SaturationAdjustment
                        End If
                        adjustment = Me.m_LightnessAdjustment
                        If adjustment > 0 Then ' additive relationship
                            HSV.Value += (1 - HSV.Value) * Me.m_LightnessAdjustment
                        ElseIf adjustment < 0 Then ' multiplicative relationship
                            HSV.Value *= 1 + Me.m_LightnessAdjustment
                        End If
                        If Me.ContrastAdjustment <> 1.0! Then
                            Dim v As Single = (HSV.Value - Me.ContrastAdjustmentCenter) * Me.ContrastAdjustment + Me.ContrastAdjustmentCenter
                            If v < 0 Then v = 0
                            If v > 1 Then v = 1
                            HSV.Value = v
                        End If
                        HSV.SyncRGB()
                        sampleRGB.Red = CByte(HSV.Red * 255)
                        sampleRGB.Green = CByte(HSV.Green * 255)
                        sampleRGB.Blue = CByte(HSV.Blue * 255)
                End Select
            End If
            ' Brightness, contrast and gamma are applied in that order through the tables built in
            ' Solidify. Each test here matches the condition under which Solidify filled that
            ' table.
            If Not Me.m_CorrectionRequired Then Exit Sub
            ' The Single is used as a condition, so this is true for any non-zero brightness,
            ' matching Solidify's test.
            If Me.BrightnessCorrection Then
                sampleRGB.Red = Me.m_Brightness(sampleRGB.Red)
                sampleRGB.Green = Me.m_Brightness(sampleRGB.Green)
                sampleRGB.Blue = Me.m_Brightness(sampleRGB.Blue)
            End If
            If Me.ContrastCorrection <> 1 Then
                ' Luminance mode runs only the weighted luminance through the contrast table and
                ' scales all channels by the ratio, which keeps their proportions. For example,
                ' grey 150 with the default table maps to 172, so z = 172/150 and every channel
                ' becomes 172.
                If Me.ContrastLuminance Then
                    Dim b As Byte = CByte((sampleRGB.Red * 0.212671F) + (sampleRGB.Green * 0.71516F) + (sampleRGB.Blue * 0.072169F))
                    Dim c As Byte = Me.m_Contrast(b)
                    ' A zero luminance means all three channels are 0, so the mapped level is
                    ' written directly and no ratio is formed.
                    If b = 0 Then ' avoid trivial division by zero 
                        sampleRGB.Red = c
                        sampleRGB.Green = c
                        sampleRGB.Blue = c
                    Else
                        Dim r, g, b2 As Single
                        Dim z As Single = c / b
                        r = sampleRGB.Red * z
                        g = sampleRGB.Green * z
                        b2 = sampleRGB.Blue * z
                        If r < 0 Then r = 0
                        If r > 255 Then r = 255
                        If g < 0 Then g = 0
                        If g > 255 Then g = 255
                        If b2 < 0 Then b2 = 0
                        If b2 > 255 Then b2 = 255
                        sampleRGB.Red = CByte(r)
                        sampleRGB.Green = CByte(g)
                        sampleRGB.Blue = CByte(b2)
                    End If
                Else
                    ' Otherwise each channel goes through the contrast table on its own.
                    sampleRGB.Red = Me.m_Contrast(sampleRGB.Red)
                    sampleRGB.Green = Me.m_Contrast(sampleRGB.Green)
                    sampleRGB.Blue = Me.m_Contrast(sampleRGB.Blue)
                End If
            End If
            ' Gamma is applied last, after the contrast table has been used.
            If Me.GammaCorrection <> 1 Then
                sampleRGB.Red = Me.m_Gamma(sampleRGB.Red)
                sampleRGB.Green = Me.m_Gamma(sampleRGB.Green)
                sampleRGB.Blue = Me.m_Gamma(sampleRGB.Blue)
            End If
        End Sub

        ''' <summary>
        ''' Identifies this owner to the processing instructions as an orbital controller.
        ''' </summary>
        Private Function Type() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
            Return ProcessingInstructions.OwnerType.OrbitalController
        End Function

        ''' <summary>
        ''' Produces text such as "OrbitalController 'My Controller'", since the enum value's
        ''' ToString gives its member name.
        ''' </summary>
        Private Function Name() As String Implements IProcessingInstructionsOwner.Name
            Return Me.Type.ToString & " '" & Title & "'"
        End Function

        ''' <summary>
        ''' The owner's data is the controller itself.
        ''' </summary>
        Private Function Data() As Object Implements IProcessingInstructionsOwner.Data
            Return Me
        End Function

        Private Function HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
            Return ""
        End Function

        ''' <summary>
        ''' Node for a properties editor tree. Its children are the editors of the controller's
        ''' instructions.
        ''' </summary>
        Friend Class OrbitalControllerEditorNode
            Implements Utilities.IPropertiesEditorNode

            Public Sub New(ByVal f As Fractal, ByVal controller As OrbitalController)
                m_Fractal = f
                m_Controller = controller
            End Sub

            Private Function GetChildren() As Utilities.IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
                Return m_Controller.Instructions.Editors(m_Fractal)
            End Function

            ''' <summary>
            ''' The editor is created and registered with the fractal on the first call, and m_Key
            ''' remembers it. Later calls fetch the same editor by key and refresh it instead of
            ''' building a new one.
            ''' </summary>
            Private Function CreateEditor(ByVal container As Utilities.IPropertiesEditorContainer) As Utilities.IPropertiesEditor Implements Utilities.IPropertiesEditorNode.CreateEditor
                Dim x As OrbitalControllerEditor
                ' A key of −1 means no editor has been registered yet.
                If m_Key < 0 Then
                    x = New OrbitalControllerEditor(container, m_Controller)
                    m_Key = m_Fractal.AddPropertiesEditor(x)
                Else
                    x = m_Fractal.GetPropertiesEditor(m_Key)
                    x.UpdateForDisplay()
                End If
                Return x
            End Function

            Private Function Label() As String Implements Utilities.IPropertiesEditorNode.Label
                Return m_Controller.Label
            End Function
            Public Function IsInstructionsEditor() As Boolean Implements Utilities.IPropertiesEditorNode.IsInstructionsEditor
                Return True
            End Function

            Public Function HelpPath() As String Implements Utilities.IPropertiesEditorNode.HelpPath
                Return "program\orbctr.htm"
            End Function
            Public Sub ReleaseEditor(editor As Utilities.IPropertiesEditor) Implements Utilities.IPropertiesEditorNode.ReleaseEditor
                ' nop
            End Sub

#Region "Private declarations"
            Private m_Fractal As Fractal
            Private m_Controller As OrbitalController
            Private m_Key As Integer = -1
#End Region
        End Class

        ''' <summary>
        ''' Adapts an OrbitalControllerArray to IObjectAccessor for an object library interface:
        ''' listing, creating, retitling and saving controllers.
        ''' </summary>
        Public Class ObjectAccessor
            Implements IObjectAccessor

            ''' <summary>
            ''' Shared, so every accessor uses the same clipboard.
            ''' </summary>
            Public Shared ObjectClipboard As New Utilities.ObjectClipboard

            Public Sub New(ByVal objs As OrbitalControllerArray)
                m_Objects = objs
            End Sub

            Public Function Clipboard() As Utilities.ObjectClipboard Implements IObjectAccessor.Clipboard
                Return ObjectClipboard
            End Function

            Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
                Return New OrbitalControllerControl
            End Function

            ''' <summary>
            ''' A new object gets a fresh Id and reset instructions, unlike Clone, which keeps the
            ''' source's Id.
            ''' </summary>
            Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
                Dim c As New OrbitalController
                c.Id = Guid.NewGuid
                c.Instructions.Reset()
                Return c
            End Function

            Public Function Objects() As ArrayList Implements IObjectAccessor.Objects
                Return m_Objects
            End Function

            Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
                m_Objects.Save()
            End Sub

            ''' <summary>
            ''' Writes the given objects to a new array bound to path, leaving m_Objects untouched.
            ''' </summary>
            Public Sub SaveToFile(ByVal path As String, ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.SaveToFile
                Dim c As New OrbitalControllerArray(path)
                c.AddRange(objs)
                c.Save()
            End Sub

            Public Function BuiltInObjects() As ArrayList Implements IObjectAccessor.BuiltInObjects
                Return OrbitalControllerArray.BuiltInControllers
            End Function

            Public Function ObjectId(ByVal obj As Object) As Guid Implements IObjectAccessor.ObjectId
                Return CType(obj, OrbitalController).Id
            End Function
            Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
                CType(obj, OrbitalController).Id = Guid.NewGuid
            End Sub
            Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
                Return CType(obj, OrbitalController).Title
            End Function
            Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
                CType(obj, OrbitalController).Title = title
            End Sub

            Public Function Path() As String Implements IObjectAccessor.Path
                Return m_Objects.Path
            End Function

            ''' <summary>
            ''' The two shared arrays are recognised by reference identity. Any other array is named
            ''' after its file path.
            ''' </summary>
            Public Function Name() As String Implements IObjectAccessor.Name
                If m_Objects Is OrbitalControllerArray.MyControllers Then
                    Return "My Orbital Controllers"
                ElseIf m_Objects Is OrbitalControllerArray.BuiltInControllers Then
                    Return "Built-in Orbital Controllers"
                Else
                    Return BaseName(Path) & " [Orbital Controllers]"
                End If
            End Function

            ''' <summary>
            ''' Replaces the contents of the wrapped array in place, so every holder of m_Objects
            ''' sees the change.
            ''' </summary>
            Public Sub ResetObjects(ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.ResetObjects
                m_Objects.Clear()
                m_Objects.AddRange(objs)
            End Sub

            ''' <summary>
            ''' WithEvents lets the array's Saved event be re-raised as ObjectsSaved.
            ''' </summary>
            Private WithEvents m_Objects As OrbitalControllerArray
            Public Event ObjectsSaved() Implements IObjectAccessor.ObjectsSaved
            Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As EventArgs) Handles m_Objects.Saved
                RaiseEvent ObjectsSaved()
            End Sub

        End Class


#Region "Private declarations"

        ''' <summary>
        ''' The element name Save writes and Load checks.
        ''' </summary>
        Public Const ElementName As String = "OrbitalController"

        ''' <summary>
        ''' One per controller. It creates and compiles this controller's instructions, evaluates
        ''' samples and looks up operands, so Solidify must run before the evaluation calls in
        ''' GetColor.
        ''' </summary>
        Private m_ControllerEx As New OrbitalControllerEx
        Private m_Fractal As Fractal
        Private m_Orbital As Orbital

        ''' <summary>
        ''' Render-time cache that Solidify fills and GetColor reads.
        ''' </summary>
        Private m_ColorSpaceAdjustmentRequired As Boolean
        Private m_HueAdjustment As Single
        Private m_SaturationAdjustment As Single
        Private m_LightnessAdjustment As Single
        Private m_CorrectionRequired As Boolean
        ''' <summary>
        ''' Lookup tables indexed by a byte channel value, 0..255.
        ''' </summary>
        Private m_Brightness(255) As Byte
        Private m_Contrast(255) As Byte
        Private m_Gamma(255) As Byte
        ''' <summary>
        ''' Per-attractor opacity adjustments as fractions from −1 to 1, with one slot for each
        ''' byte-valued attractor index.
        ''' </summary>
        Private m_AttractorOpacityAdjustment(255) As Single

        ''' <summary>
        ''' Operand symbols located by Solidify after a successful compile. GetColor reads their
        ''' Data.R value.
        ''' </summary>
        Private m_OpacityMapping As ComplexExpr.ComplexSymbol
        Private m_NormalizedCount As ComplexExpr.ComplexSymbol
        ''' <summary>
        ''' Normaliser lookup tables from the orbital, indexed by the raw orbit values.
        ''' </summary>
        Private m_AttractorIndex() As Double
        Private m_Speed() As Double
        Private m_Acceleration() As Double

        ''' <summary>
        ''' Result of the last compile in Solidify.
        ''' </summary>
        Private m_IsValid As Boolean

#End Region

        ''' <summary>
        ''' New leaves this unset. CreateObject and ResetObjectId assign fresh GUIDs, while Copy and
        ''' Clone carry the source's value across.
        ''' </summary>
        Public Id As Guid
        Public Title As String = "My Controller"
        Public ApplyOpacity As Boolean = True
        Public BlendColors As Boolean = True
        Public OpacityMapping As OpacityMap = OpacityMap.None
        Public InvertOpacity As Boolean = False
        Public OpacityFactor As Single = Default_OpacityFactor
        Public AttractorOpacityAdjustmentCount As Integer = Default_AttractorOpacityAdjustmentCount
        ''' <summary>
        ''' With a count of 0 the parser returns Nothing, so the array stays Nothing until
        ''' ResetAttractorOpacityAdjustment is given a non-zero count.
        ''' </summary>
        Public AttractorOpacityAdjustment() As Integer = AttractorOpacityAdjustmentFromString("", 0)
        Public GradientArray As New GradientArray
        Public TextureArray As New TextureArray()
        ''' <summary>
        ''' Assigned in each constructor rather than here, because it is created through
        ''' m_ControllerEx with this controller as its owner.
        ''' </summary>
        Public Instructions As ProcessingInstructions
        Public ColorSpace As ColorSpaceMap = ColorSpaceMap.HSL
        Public HueAdjustment As Integer = Default_HueAdjustment
        Public SaturationAdjustment As Integer = Default_SaturationAdjustment
        Public LightnessAdjustment As Integer = Default_LightnessAdjustment
        Public ContrastAdjustment As Single = Default_ContrastAdjustment
        Public ContrastAdjustmentCenter As Single = Default_ContrastAdjustmentCenter
        Public BrightnessCorrection As Single = Default_BrightnessCorrection
        Public ContrastCorrection As Single = Default_ContrastCorrection
        Public ContrastCenter As Single = Default_ContrastCenter
        Public ContrastLuminance As Boolean = False
        Public GammaCorrection As Single = Default_GammaCorrection
        Public AdjustDepth As Boolean = True
        Public ScaleDepth As Boolean = False
        Public MinDepth As Single = Default_MinDepth
        Public MaxDepth As Single = Default_MaxDepth
        ''' <summary>
        ''' Both transfer processors start as power transfers with exponent 4. They are applied in
        ''' GetColor only when their IsRequired is true.
        ''' </summary>
        Public DepthTransferProcessor As New TransferProcessor("Depth", TransferFunction.TransferFunctionType.Power, 4)
        Public AdjustLightness As Boolean = True
        Public ScaleLightness As Boolean = False
        Public MinLightness As Single = Default_MinLightness
        Public MaxLightness As Single = Default_MaxLightness
        Public LightnessTransferProcessor As New TransferProcessor("Lightness", TransferFunction.TransferFunctionType.Power, 4)
        Public DepthLightnessBlend As DepthLightnessBlendType = DepthLightnessBlendType.DensityMapDepthToLightness

    End Class

End Namespace
