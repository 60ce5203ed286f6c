' Turns each sample point into a color and an opacity, driven by public settings for color-space
' adjustment, brightness, contrast and gamma correction, 3D surface lighting and depth shading,
' plus gradients, textures and processing instructions. Save, Load, Copy and the equality methods
' carry these settings. Solidify must run with the Fractal before GetColor: it caches the fractal,
' precomputes lookup tables and factors, compiles the instructions through the per-instance helper
' m_ControllerEx and resolves the operands used for depth and 3D. GetColor then evaluates the
' instructions for a point and applies, in order, color-space adjustment, correction tables,
' surface lighting through CalculateSurfaceColor, and depth shading. The nested ObjectAccessor
' exposes a ClassicControllerArray through IObjectAccessor, and ClassicControllerEditorNode
' registers one properties editor with the fractal and reuses it afterward.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities.CommonTools
Imports MiveNex.ImageTools
Imports MiveNex.LSystemTools
Imports System.Windows.Forms
Imports System.Drawing.Imaging

Namespace MiveNex.FractalTools

    Partial Public Class ClassicController
        Implements IProcessingInstructionsOwner

        Implements ICloneable

        ''' <summary>
        ''' Builds the instructions through the helper bound to this instance and seeds the gradient
        ''' list with the default gradient, so a new controller starts with one gradient; Id stays
        ''' Guid.Empty until a caller assigns one.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Instructions = m_ControllerEx.CreateInstructions(Me)
            GradientArray.Add(Gradient.DefaultGradient)
        End Sub
        ''' <summary>
        ''' Unlike the default constructor, this one adds no default gradient; gradients, textures,
        ''' instructions (with their properties) and every public setting, including Id, come from
        ''' source through Copy.
        ''' </summary>
        Public Sub New(ByVal source As ClassicController)
            MyBase.New()
            Instructions = m_ControllerEx.CreateInstructions(Me)
            ' Copy runs only after Instructions exists, because Copy calls Instructions.Copy on
            ' it.
            Copy(source, True)
        End Sub

        ''' <summary>
        ''' Chooses the color model GetColor converts into for the hue, saturation, lightness and
        ''' contrast adjustments; under HSV the lightness settings act on Value instead.
        ''' </summary>
        Public Enum ColorSpaceMap
            HSL
            HSV
        End Enum

        ''' <summary>
        ''' Except for CompositeDepth, Solidify turns the member name into the operand
        ''' "Sample.&lt;name&gt;", so renaming a member changes which operand is looked up; names
        ''' are also what Save writes. GetColor applies TrapDwell only to points with at least one
        ''' trap.
        ''' </summary>
        Public Enum DepthMap
            Dwell
            Magnitude
            SmoothingFactor
            CompositeDepth
            Alternate1Value
            Alternate1Index
            Alternate2Value
            Alternate2Index
            TrapValue
            TrapDwell
        End Enum

        ''' <summary>
        ''' Order matters: GetColor treats every member before TrapValue as usable for any point,
        ''' and TrapValue and later members only when the point has traps. Except for
        ''' CompositeHeight, Solidify looks up "Sample.&lt;name&gt;", and Save writes the name, so
        ''' reordering or renaming changes behavior and saved data.
        ''' </summary>
        Public Enum Map3DType
            Angle
            AngleBounce
            AngleCos
            Magnitude
            SmoothingFactor
            CompositeHeight
            Alternate1Value
            Alternate1ValueRaw
            Alternate1Angle
            Alternate1AngleBounce
            Alternate1AngleCos
            Alternate2Value
            Alternate2ValueRaw
            Alternate2Angle
            Alternate2AngleBounce
            Alternate2AngleCos
            TrapValue
            TrapAngle
            TrapAngleBounce
            TrapAngleCos
        End Enum

        ''' <summary>
        ''' Values form a bit set: Power is 1, Factor 2 and Offset 4, matching the mask Solidify
        ''' sums. For Power 2, Factor 1 and Offset 0.3 the mask is 1 + 4 = 5, which is PowerOffset,
        ''' so the member order must keep these values.
        ''' </summary>
        Public Enum ValueAdjustment
            None
            Power
            Factor
            PowerFactor
            Offset
            PowerOffset
            FactorOffset
            PowerFactorOffset
        End Enum

        ''' <summary>
        ''' Display strings parallel to Map3DType: entry i describes the member whose value is i.
        ''' The array is built on the first call, kept in a Static local, and the same instance is
        ''' returned each time, so a caller changing it changes it for every later caller.
        ''' </summary>
        Public Shared Function Map3DTypeDescriptors() As String()
            Static descriptors() As String
            If descriptors Is Nothing Then
                descriptors = New String() {"Angle", "Angle (Bounce)", "Angle (Cos)", "Magnitude", "Smoothing Factor", "Composite Height", "Alternate 1 Value", "Alternate 1 Value (Raw)", "Alternate 1 Angle", "Alternate 1 Angle (Bounce)", _
                                "Alternate 1 Angle (Cos)", "Alternate 2 Value", "Alternate 2 Value (Raw)", "Alternate 2 Angle", "Alternate 2 Angle (Bounce)", "Alternate 2 Angle (Cos)", "Trap Value", "Trap Angle", "Trap Angle (Bounce)", "Trap Angle (Cos)"}
            End If
            Return descriptors
        End Function
        ''' <summary>
        ''' Ten display strings, one per DepthMap member in value order, built once and the same
        ''' array returned on every call.
        ''' </summary>
        Public Shared Function DepthMapDescriptors() As String()
            Static descriptors() As String
            If descriptors Is Nothing Then
                descriptors = New String() {"Dwell", "Magnitude", "Smoothing Factor", "Composite Depth", "Alternate 1 Value", "Alternate 1 Index", "Alternate 2 Value", "Alternate 2 Index", "Trap Value", "Trap Dwell"}
            End If
            Return descriptors
        End Function
        ''' <summary>
        ''' Display strings for ColorSpaceMap in value order, built once and shared by all callers.
        ''' </summary>
        Public Shared Function ColorSpaceMapDescriptors() As String()
            Static descriptors() As String
            If descriptors Is Nothing Then
                descriptors = New String() {"HSL (Hue/Saturation/Lightness)", "HSV (Hue/Saturation/Value)"}
            End If
            Return descriptors
        End Function


        ''' <summary>
        ''' Identity compared by Equals and read by ObjectAccessor; CreateObject and ResetObjectId
        ''' assign a fresh Guid, while Copy and Clone carry the source's Id over unchanged.
        ''' </summary>
        Public Id As Guid
        Public Title As String = "My Controller"
        ''' <summary>
        ''' GetColor multiplies the opacity produced by evaluation by this value, after a zero
        ''' opacity has already returned.
        ''' </summary>
        Public OpacityFactor As Single = Default_OpacityFactor

        ''' <summary>
        ''' When true, GetColor makes points whose dwell is one past the fractal's MaxDwell fully
        ''' transparent without evaluating the instructions.
        ''' </summary>
        Public ClearMSetPoints As Boolean = True

        Public GradientArray As New GradientArray
        Public TextureArray As New TextureArray

        ''' <summary>
        ''' Created by the constructors through m_ControllerEx and compiled by Solidify; Save and
        ''' Load write and read it as the last child element.
        ''' </summary>
        Public Instructions As ProcessingInstructions

        Public ColorSpace As ColorSpaceMap = ColorSpaceMap.HSL
        ''' <summary>
        ''' Hue is in degrees and added to the hue; saturation and lightness are percentages that
        ''' Solidify divides by 100, so 50 means move halfway toward 1 and -50 means scale by 0.5.
        ''' </summary>
        Public HueAdjustment As Integer = Default_HueAdjustment
        Public SaturationAdjustment As Integer = Default_SaturationAdjustment
        Public LightnessAdjustment As Integer = Default_LightnessAdjustment
        ''' <summary>
        ''' Stretches lightness (or Value) around ContrastAdjustmentCenter on a 0..1 scale, while
        ''' ContrastCorrection below stretches byte channels through a table around 255 *
        ''' ContrastCenter.
        ''' </summary>
        Public ContrastAdjustment As Single = Default_ContrastAdjustment
        Public ContrastAdjustmentCenter As Single = Default_ContrastAdjustmentCenter
        ''' <summary>
        ''' A fraction of 255 added to every channel through m_Brightness; 0.2 adds 51.
        ''' </summary>
        Public BrightnessCorrection As Single = Default_BrightnessCorrection
        Public ContrastCorrection As Single = Default_ContrastCorrection
        Public ContrastCenter As Single = Default_ContrastCenter
        ''' <summary>
        ''' When true, contrast correction is applied to a weighted luminance and the channels are
        ''' scaled by the same ratio, instead of correcting each channel separately.
        ''' </summary>
        Public ContrastLuminance As Boolean = Default_ContrastLuminance
        Public GammaCorrection As Single = Default_GammaCorrection
        ''' <summary>
        ''' The fields from Apply3D to DepthFactor3D drive CalculateSurfaceColor; Save and Load
        ''' handle them only while Apply3D is true.
        ''' </summary>
        Public Apply3D As Boolean = Default_Apply3D
        Public Map3D As Map3DType = Default_Map3D
        Public LightIntensity As Integer = Default_LightIntensity
        Public AmbientLight As Integer = Default_AmbientLight
        Public SpecularK As Single = Default_SpecularK
        Public SpecularN As Integer = Default_SpecularN
        ''' <summary>
        ''' Power, Factor and Offset reshape the 3D value in CalculateSurfaceColor; Solidify records
        ''' which of them differ from 1, 1 and 0 in m_ValueAdjustment so neutral ones are skipped.
        ''' </summary>
        Public Power As Single = Default_Power
        Public Factor As Single = Default_Factor
        Public Offset As Single = Default_Offset
        Public BounceValue As Boolean = Default_BounceValue
        ''' <summary>
        ''' Solidify stores 1 / BounceCenter in m_BounceFactor, so the bounced value peaks where the
        ''' raw value equals BounceCenter.
        ''' </summary>
        Public BounceCenter As Single = Default_BounceCenter
        Public SmoothBounce As Boolean = Default_SmoothBounce
        Public InvertValue As Boolean = Default_InvertValue
        Public Curvature As Single = Default_Curvature
        Public ApplyDepth3D As Boolean = Default_ApplyDepth3D
        Public DepthPower3D As Single = Default_DepthPower3D
        Public DepthFactor3D As Single = Default_DepthFactor3D
        ''' <summary>
        ''' The fields from ApplyDepth to InvertDepth control depth shading in GetColor; Save and
        ''' Load handle them only while ApplyDepth is true.
        ''' </summary>
        Public ApplyDepth As Boolean = Default_ApplyDepth
        Public DepthMapping As DepthMap = Default_DepthMapping
        Public DepthPower As Single = Default_DepthPower
        Public DepthFactor As Single = Default_DepthFactor
        Public HighlightDepth As Boolean = Default_HighlightDepth
        Public InvertDepth As Boolean = Default_InvertDepth

        ''' <summary>
        ''' Each controller owns its own helper, which creates, compiles and evaluates the
        ''' instructions; Copy does not touch it, so a copy needs its own Solidify.
        ''' </summary>
        Private m_ControllerEx As New ClassicControllerEx


        ''' <summary>
        ''' Cached by Solidify; GetColor reads m_Fractal.MaxDwell, so calling GetColor before
        ''' Solidify fails on a null fractal.
        ''' </summary>
        Private m_Fractal As Fractal
        Private m_Classic As Classic
        Private m_OrbitTrap As OrbitTrap
        ''' <summary>
        ''' Flags set by Solidify so GetColor can skip the color-space and correction stages when
        ''' every related setting is neutral.
        ''' </summary>
        Private m_ColorSpaceAdjustmentRequired As Boolean
        Private m_HueAdjustment, m_SaturationAdjustment, m_LightnessAdjustment As Single
        Private m_CorrectionRequired As Boolean
        ''' <summary>
        ''' Lookup tables indexed by byte value 0..255. Solidify refills only the tables whose
        ''' correction is active; the others keep old contents but are never read, since GetColor
        ''' tests the same conditions.
        ''' </summary>
        Private m_Brightness(255), m_Contrast(255), m_Gamma(255) As Byte
        Private m_BounceFactor As Single
        ''' <summary>
        ''' Symbols resolved by Solidify whose Data.R is read after each evaluation; each is
        ''' assigned only when compilation succeeded and its feature is on, and otherwise keeps any
        ''' earlier value.
        ''' </summary>
        Private m_DepthMapping, m_3DMapping As ComplexExpr.ComplexSymbol
        Private m_IsValid As Boolean
        Private m_ValueAdjustment As ValueAdjustment
        ''' <summary>
        ''' Element name Save writes and Load requires; Load throws when the reader is on any other
        ''' element.
        ''' </summary>
        Public Const ElementName As String = "ClassicController"
        ''' <summary>
        ''' The defaults both initialize the public fields and are handed to SaveAttribute and
        ''' LoadAttribute as each attribute's default.
        ''' </summary>
        Private Const Default_OpacityFactor As Single = 1
        Private Const Default_ClearMSetPoints As Boolean = True
        Private Const Default_ColorSpace As ColorSpaceMap = ColorSpaceMap.HSL
        Private Const Default_HueAdjustment As Integer = 0
        Private Const Default_SaturationAdjustment As Integer = 0
        Private Const Default_LightnessAdjustment As Integer = 0
        Private Const Default_ContrastAdjustment As Single = 1
        Private Const Default_ContrastAdjustmentCenter As Single = 0.5
        Private Const Default_BrightnessCorrection As Single = 0
        Private Const Default_ContrastCorrection As Single = 1
        Private Const Default_ContrastCenter As Single = 0.5
        Private Const Default_ContrastLuminance As Boolean = False
        Private Const Default_GammaCorrection As Single = 1
        Private Const Default_Apply3D As Boolean = False
        Private Const Default_Map3D As Map3DType = Map3DType.SmoothingFactor
        Private Const Default_LightIntensity As Integer = 240
        Private Const Default_AmbientLight As Integer = 0
        Private Const Default_SpecularK As Single = 0.02
        Private Const Default_SpecularN As Integer = 50
        Private Const Default_Power As Single = 1
        Private Const Default_Factor As Single = 1
        Private Const Default_Offset As Single = 0
        Private Const Default_BounceValue As Boolean = False
        Private Const Default_BounceCenter As Single = 0.5
        Private Const Default_SmoothBounce As Boolean = False
        Private Const Default_InvertValue As Boolean = False
        Private Const Default_Curvature As Single = 1.2
        Private Const Default_ApplyDepth3D As Boolean = False
        Private Const Default_DepthPower3D As Single = 0.4
        Private Const Default_DepthFactor3D As Single = 0.8
        Private Const Default_ApplyDepth As Boolean = False
        Private Const Default_DepthMapping As DepthMap = DepthMap.Magnitude
        Private Const Default_DepthPower As Single = 0.4
        Private Const Default_DepthFactor As Single = 0.8
        Private Const Default_HighlightDepth As Boolean = False
        Private Const Default_InvertDepth As Boolean = False

        ''' <summary>
        ''' Adapts a ClassicControllerArray to IObjectAccessor; every accessor shares the one static
        ''' clipboard below.
        ''' </summary>
        Public Class ObjectAccessor
            Implements IObjectAccessor

            ''' <summary>
            ''' Shared so that objects copied through one accessor can be pasted through another.
            ''' </summary>
            Public Shared ObjectClipboard As New ObjectClipboard

            Public Sub New(ByVal objs As ClassicControllerArray)
                MyBase.New()
                m_Objects = objs

            End Sub

            ''' <summary>
            ''' Declared WithEvents so its Saved event can be forwarded as ObjectsSaved.
            ''' </summary>
            Private WithEvents m_Objects As ClassicControllerArray

            Public Function Clipboard() As ObjectClipboard Implements IObjectAccessor.Clipboard
                Return ObjectClipboard
            End Function

            Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
                Return New ClassicControllerControl
            End Function
            ''' <summary>
            ''' The default constructor leaves Id empty, so a new Guid is assigned here, and the
            ''' instructions are reset before the object is handed out.
            ''' </summary>
            Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
                Dim newController As New ClassicController
                newController.Id = Guid.NewGuid
                newController.Instructions.Reset()
                Return newController
            End Function
            Public Function Objects() As System.Collections.ArrayList Implements IObjectAccessor.Objects
                Return m_Objects
            End Function
            Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
                m_Objects.Save()
            End Sub
            ''' <summary>
            ''' Writes the given objects to a new array bound to path; m_Objects is not changed or
            ''' saved, and no ObjectsSaved event is raised through this accessor.
            ''' </summary>
            Public Sub SaveToFile(ByVal path As String, ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.SaveToFile
                Dim newObjects As New ClassicControllerArray(path)
                newObjects.AddRange(objs)
                newObjects.Save()
            End Sub
            Public Function BuiltInObjects() As System.Collections.ArrayList Implements IObjectAccessor.BuiltInObjects
                Return ClassicControllerArray.BuiltInControllers
            End Function
            Public Function ObjectId(ByVal obj As Object) As Guid Implements IObjectAccessor.ObjectId
                Return DirectCast(obj, ClassicController).Id
            End Function
            Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
                DirectCast(obj, ClassicController).Id = Guid.NewGuid
            End Sub
            Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
                Return DirectCast(obj, ClassicController).Title
            End Function
            Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
                DirectCast(obj, ClassicController).Title = title
            End Sub
            Public Function Path() As String Implements IObjectAccessor.Path
                Return m_Objects.Path
            End Function
            ''' <summary>
            ''' Compares references with the two shared arrays; any other array is named by the base
            ''' name of its path plus a fixed suffix.
            ''' </summary>
            Public Function Name() As String Implements IObjectAccessor.Name
                If m_Objects Is ClassicControllerArray.MyControllers Then
                    Return "My Classic Controllers"
                ElseIf m_Objects Is ClassicControllerArray.BuiltInControllers Then
                    Return "Built-in Classic Controllers"
                Else
                    Return BaseName(Path) & " [Classic Controllers]"
                End If
            End Function
            ''' <summary>
            ''' Replaces the contents in place, so other holders of the same array see the new
            ''' objects.
            ''' </summary>
            Public Sub ResetObjects(ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.ResetObjects
                m_Objects.Clear()
                m_Objects.AddRange(objs)
            End Sub

            Public Event ObjectsSaved() Implements IObjectAccessor.ObjectsSaved
            Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Objects.Saved
                RaiseEvent ObjectsSaved()
            End Sub

        End Class

        ''' <summary>
        ''' Supplies the properties editor for one controller; m_Key is -1 until an editor has been
        ''' registered with the fractal.
        ''' </summary>
        Friend Class ClassicControllerEditorNode
            Implements IPropertiesEditorNode
            Public Sub New(ByVal f As Fractal, ByVal controller As ClassicController)
                MyBase.New()
                m_Fractal = f
                m_Controller = controller
            End Sub

            Dim m_Fractal As Fractal
            Dim m_Controller As ClassicController
            Dim m_Key As Integer = -1

            ''' <summary>
            ''' The instructions supply the child nodes, built against the same fractal.
            ''' </summary>
            Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
                Return m_Controller.Instructions.Editors(m_Fractal)
            End Function
            ''' <summary>
            ''' The first call creates an editor and registers it with the fractal, keeping the
            ''' returned key; later calls fetch that editor by key, refresh its display and ignore
            ''' the container argument.
            ''' </summary>
            Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
                Dim editor As ClassicControllerEditor
                If m_Key < 0 Then
                    editor = New ClassicControllerEditor(container, m_Controller)
                    m_Key = m_Fractal.AddPropertiesEditor(editor)
                Else
                    editor = DirectCast(m_Fractal.GetPropertiesEditor(m_Key), ClassicControllerEditor)
                    editor.UpdateForDisplay()
                End If
                Return editor
            End Function
            Private Function Label() As String Implements IPropertiesEditorNode.Label
                Return m_Controller.Label
            End Function
            Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
                Return True
            End Function
            Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
                Return "program\clsctr.htm"
            End Function
            ''' <summary>
            ''' Does nothing, so the editor stays registered with the fractal under m_Key and is
            ''' reused by the next CreateEditor.
            ''' </summary>
            Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            End Sub
        End Class


        ''' <summary>
        ''' Writes Id and Title, the general settings, the depth group only while ApplyDepth is on
        ''' and the 3D group only while Apply3D is on, then the gradient, texture and instruction
        ''' children; Load reads in the same order, so both must change together.
        ''' </summary>
        Friend Sub Save(ByVal xtw As MiveNex.Utilities.XMLTools.XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
            xtw.WriteStartElement(ElementName)
            xtw.WriteAttributeString("Id", Id.ToString)
            xtw.WriteAttributeString("Title", Title)

            xtw.SaveAttribute("OpacityFactor", OpacityFactor, Default_OpacityFactor)
            xtw.SaveAttribute("ClearMSetPoints", ClearMSetPoints, Default_ClearMSetPoints)

            xtw.SaveAttribute("ColorSpace", ColorSpace.ToString, Default_ColorSpace.ToString)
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

            xtw.SaveAttribute("ApplyDepth", ApplyDepth, Default_ApplyDepth)
            If ApplyDepth Then
                xtw.SaveAttribute("DepthMapping", DepthMapping.ToString, Default_DepthMapping.ToString)
                xtw.SaveAttribute("DepthPower", DepthPower, Default_DepthPower)
                xtw.SaveAttribute("DepthFactor", DepthFactor, Default_DepthFactor)
                xtw.SaveAttribute("HighlightDepth", HighlightDepth, Default_HighlightDepth)
                xtw.SaveAttribute("InvertDepth", InvertDepth, Default_InvertDepth)
            End If

            xtw.SaveAttribute("Apply3D", Apply3D, Default_Apply3D)
            If Apply3D Then
                xtw.SaveAttribute("Map3D", Map3D.ToString, Default_Map3D.ToString)
                xtw.SaveAttribute("LightIntensity", LightIntensity, Default_LightIntensity)
                xtw.SaveAttribute("AmbientLight", AmbientLight, Default_AmbientLight)
                xtw.SaveAttribute("SpecularK", SpecularK, Default_SpecularK)
                xtw.SaveAttribute("SpecularN", SpecularN, Default_SpecularN)
                xtw.SaveAttribute("Power", Power, Default_Power)
                xtw.SaveAttribute("Factor", Factor, Default_Factor)
                xtw.SaveAttribute("Offset", Offset, Default_Offset)
                xtw.SaveAttribute("BounceValue", BounceValue, Default_BounceValue)
                xtw.SaveAttribute("BounceCenter", BounceCenter, Default_BounceCenter)
                xtw.SaveAttribute("SmoothBounce", SmoothBounce, Default_SmoothBounce)
                xtw.SaveAttribute("InvertValue", InvertValue, Default_InvertValue)
                xtw.SaveAttribute("Curvature", Curvature, Default_Curvature)
                xtw.SaveAttribute("ApplyDepth3D", ApplyDepth3D, Default_ApplyDepth3D)
                xtw.SaveAttribute("DepthPower3D", DepthPower3D, Default_DepthPower3D)
                xtw.SaveAttribute("DepthFactor3D", DepthFactor3D, Default_DepthFactor3D)
            End If

            ' The three children follow the attributes in this order, which Load's sequence of
            ' Read calls depends on.
            GradientArray.Save(xtw)
            TextureArray.Save(xtw)

            Instructions.Save(xtw, includePropertyValueOverrides)

            xtw.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the reader on the ClassicController element; attributes are read first, then the
        ''' reader steps through the children in the order Save wrote them.
        ''' </summary>
        Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
            If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")

            ' New Guid throws when the Id attribute is missing or not a valid Guid string, so Load
            ' fails for such input.
            Id = New Guid(xtr.GetAttribute("Id"))
            Title = xtr.GetAttribute("Title")

            OpacityFactor = xtr.LoadAttribute("OpacityFactor", Default_OpacityFactor)
            ClearMSetPoints = xtr.LoadAttribute("ClearMSetPoints", Default_ClearMSetPoints)

            ' Enum values are stored by member name and converted back through the requested type.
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

            ' As in Save, the depth and 3D settings are read only while their feature is on; the
            ' others keep their current values.
            ApplyDepth = xtr.LoadAttribute("ApplyDepth", Default_ApplyDepth)
            If ApplyDepth Then
                DepthMapping = CType(xtr.LoadAttribute("DepthMapping", GetType(DepthMap), Default_DepthMapping), DepthMap)
                DepthPower = xtr.LoadAttribute("DepthPower", Default_DepthPower)
                DepthFactor = xtr.LoadAttribute("DepthFactor", Default_DepthFactor)
                HighlightDepth = xtr.LoadAttribute("HighlightDepth", Default_HighlightDepth)
                InvertDepth = xtr.LoadAttribute("InvertDepth", Default_InvertDepth)
            End If

            Apply3D = xtr.LoadAttribute("Apply3D", Default_Apply3D)
            If Apply3D Then
                Map3D = CType(xtr.LoadAttribute("Map3D", GetType(Map3DType), Default_Map3D), Map3DType)
                LightIntensity = xtr.LoadAttribute("LightIntensity", Default_LightIntensity)
                AmbientLight = xtr.LoadAttribute("AmbientLight", Default_AmbientLight)
                SpecularK = xtr.LoadAttribute("SpecularK", Default_SpecularK)
                SpecularN = xtr.LoadAttribute("SpecularN", Default_SpecularN)
                Power = xtr.LoadAttribute("Power", Default_Power)
                Factor = xtr.LoadAttribute("Factor", Default_Factor)
                Offset = xtr.LoadAttribute("Offset", Default_Offset)
                BounceValue = xtr.LoadAttribute("BounceValue", Default_BounceValue)
                BounceCenter = xtr.LoadAttribute("BounceCenter", Default_BounceCenter)
                SmoothBounce = xtr.LoadAttribute("SmoothBounce", Default_SmoothBounce)
                InvertValue = xtr.LoadAttribute("InvertValue", Default_InvertValue)
                Curvature = xtr.LoadAttribute("Curvature", Default_Curvature)
                ApplyDepth3D = xtr.LoadAttribute("ApplyDepth3D", Default_ApplyDepth3D)
                DepthPower3D = xtr.LoadAttribute("DepthPower3D", Default_DepthPower3D)
                DepthFactor3D = xtr.LoadAttribute("DepthFactor3D", Default_DepthFactor3D)
            End If

            ' Children in the order Save writes them; the last Read leaves the reader on the
            ' closing ClassicController element.
            xtr.Read()
            GradientArray.Load(xtr)
            xtr.Read()
            TextureArray.Load(xtr)
            xtr.Read()
            Instructions.Load(xtr, includePropertyValueOverrides)
            xtr.Read()
        End Sub

        ''' <summary>
        ''' Copies every public setting, including Id, and passes copyProperties on to the
        ''' instructions. Cached state from Solidify is not copied, so the target must be solidified
        ''' before GetColor.
        ''' </summary>
        Public Sub Copy(ByVal source As ClassicController, Optional ByVal copyProperties As Boolean = True)
            Id = source.Id
            Title = source.Title
            OpacityFactor = source.OpacityFactor
            ClearMSetPoints = source.ClearMSetPoints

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
            GradientArray.Copy(source.GradientArray)
            TextureArray.Copy(source.TextureArray)
            Instructions.Copy(source.Instructions, copyProperties)

            ApplyDepth = source.ApplyDepth
            DepthMapping = source.DepthMapping
            DepthPower = source.DepthPower
            DepthFactor = source.DepthFactor
            HighlightDepth = source.HighlightDepth
            InvertDepth = source.InvertDepth

            Apply3D = source.Apply3D
            Map3D = source.Map3D
            LightIntensity = source.LightIntensity
            AmbientLight = source.AmbientLight
            SpecularK = source.SpecularK
            SpecularN = source.SpecularN
            Power = source.Power
            Factor = source.Factor
            Offset = source.Offset
            BounceValue = source.BounceValue
            BounceCenter = source.BounceCenter
            SmoothBounce = source.SmoothBounce
            InvertValue = source.InvertValue
            Curvature = source.Curvature
            ApplyDepth3D = source.ApplyDepth3D
            DepthPower3D = source.DepthPower3D
            DepthFactor3D = source.DepthFactor3D
        End Sub
        ''' <summary>
        ''' An overload, not an override of Object.Equals: two controllers match only with the same
        ''' Id, the same Title, equal built-in settings and equal instructions; checkProperties is
        ''' passed on to the instructions.
        ''' </summary>
        Public Function Equals(ByVal target As ClassicController, Optional ByVal checkProperties As Boolean = True) As Boolean
            If Not Id.Equals(target.Id) Then Return False
            If Title <> target.Title Then Return False
            If BuiltinPropertiesEqual(target) = False Then Return False
            If Instructions.Equals(target.Instructions, checkProperties) = False Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Compares every setting except Id, Title and Instructions, with exact floating-point
        ''' comparison. Depth and 3D fields are compared even when their feature is off, so two
        ''' controllers that Save writes identically can still differ here.
        ''' </summary>
        Public Function BuiltinPropertiesEqual(ByVal target As ClassicController) As Boolean
            If OpacityFactor <> target.OpacityFactor Then Return False
            If GradientArray.Equals(target.GradientArray) = False Then Return False
            If TextureArray.Equals(target.TextureArray) = False Then Return False
            If ClearMSetPoints <> target.ClearMSetPoints Then Return False
            If ColorSpace <> target.ColorSpace Then Return False
            If HueAdjustment <> target.HueAdjustment Then Return False
            If SaturationAdjustment <> target.SaturationAdjustment Then Return False
            If LightnessAdjustment <> target.LightnessAdjustment Then Return False
            If ContrastAdjustment <> target.ContrastAdjustment Then Return False
            If ContrastAdjustmentCenter <> target.ContrastAdjustmentCenter Then Return False
            If BrightnessCorrection <> target.BrightnessCorrection Then Return False
            If ContrastCorrection <> target.ContrastCorrection Then Return False
            If ContrastCenter <> target.ContrastCenter Then Return False
            If ContrastLuminance <> target.ContrastLuminance Then Return False
            If GammaCorrection <> target.GammaCorrection Then Return False
            If ApplyDepth <> target.ApplyDepth Then Return False
            If DepthMapping <> target.DepthMapping Then Return False
            If DepthPower <> target.DepthPower Then Return False
            If DepthFactor <> target.DepthFactor Then Return False
            If HighlightDepth <> target.HighlightDepth Then Return False
            If InvertDepth <> target.InvertDepth Then Return False
            If Apply3D <> target.Apply3D Then Return False
            If Map3D <> target.Map3D Then Return False
            If LightIntensity <> target.LightIntensity Then Return False
            If AmbientLight <> target.AmbientLight Then Return False
            If SpecularK <> target.SpecularK Then Return False
            If SpecularN <> target.SpecularN Then Return False
            If Power <> target.Power Then Return False
            If Factor <> target.Factor Then Return False
            If Offset <> target.Offset Then Return False
            If BounceValue <> target.BounceValue Then Return False
            If BounceCenter <> target.BounceCenter Then Return False
            If SmoothBounce <> target.SmoothBounce Then Return False
            If InvertValue <> target.InvertValue Then Return False
            If Curvature <> target.Curvature Then Return False
            If ApplyDepth3D <> target.ApplyDepth3D Then Return False
            If DepthPower3D <> target.DepthPower3D Then Return False
            If DepthFactor3D <> target.DepthFactor3D Then Return False

            Return True

        End Function
        ''' <summary>
        ''' The new object comes from the default constructor, then takes every setting from this
        ''' one through Copy.
        ''' </summary>
        Public Function Clone(Optional ByVal copyProperties As Boolean = True) As ClassicController
            Dim newObj As New ClassicController
            newObj.Copy(Me, copyProperties)
            Return newObj
        End Function
        ''' <summary>
        ''' ICloneable.Clone always copies the instruction properties, since it calls Clone with its
        ''' default argument.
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
        Public Sub SyncProperties(ByVal f As Fractal)
            Instructions.SyncProperties(f)
        End Sub
        ''' <summary>
        ''' Must run before GetColor and again after any setting changes, because GetColor reads the
        ''' values cached here rather than the public fields for hue, saturation, lightness, tables,
        ''' bounce and value adjustment.
        ''' </summary>
        Public Sub Solidify(ByVal f As Fractal)
            m_Fractal = f
            m_Classic = m_Fractal.Classic
            m_OrbitTrap = m_Fractal.OrbitTrap

            ' With the default BounceCenter 0.5 the factor is 2.
            m_BounceFactor = 1 / BounceCenter

            ' Example: Power 1, Factor 1.5 and Offset 0.2 give 0 + 2 + 4 = 6, which is
            ' FactorOffset.
            Dim omask As Integer = 0
            If Power <> 1 Then omask += 1
            If Factor <> 1 Then omask += 2
            If Offset <> 0 Then omask += 4
            m_ValueAdjustment = CType(omask, ValueAdjustment)

            ' The helper is solidified against the fractal before the instructions are compiled
            ' below.
            m_ControllerEx.Solidify(m_Fractal)

            ' Only hue, saturation and lightness are cached; ContrastAdjustment is read directly
            ' in GetColor. SaturationAdjustment -50 becomes -0.5.
            m_ColorSpaceAdjustmentRequired = (HueAdjustment <> 0 OrElse SaturationAdjustment <> 0 OrElse LightnessAdjustment <> 0 OrElse ContrastAdjustment <> 1)
            If m_ColorSpaceAdjustmentRequired Then
                m_HueAdjustment = HueAdjustment
                m_SaturationAdjustment = CSng(SaturationAdjustment) / 100
                m_LightnessAdjustment = CSng(LightnessAdjustment) / 100
            End If

            m_CorrectionRequired = BrightnessCorrection <> 0 OrElse ContrastCorrection <> 1 OrElse GammaCorrection <> 1
            If m_CorrectionRequired Then
                Dim i As Integer
                If BrightnessCorrection <> 0 Then
                    For i = 0 To 255
                        ' Example with BrightnessCorrection 0.2: i = 100 maps to 151, and i = 220
                        ' gives 271, clamped to 255.
                        Dim v As Integer = CInt(i + BrightnessCorrection * 255)
                        If v < 0 Then v = 0
                        If v > 255 Then v = 255
                        m_Brightness(i) = CByte(v)
                    Next
                End If
                If ContrastCorrection <> 1 Then
                    ' The pivot d is the byte value left unchanged. With ContrastCorrection 2 and
                    ' ContrastCenter 0.5, d is 127.5: i = 200 gives 272.5, clamped to 255, and i =
                    ' 100 gives 72.5, which CInt rounds to 72.
                    Dim d As Double = CDbl(255 * ContrastCenter)
                    For i = 0 To 255
                        Dim v As Integer = CInt((i - d) * ContrastCorrection + d)
                        If v < 0 Then v = 0
                        If v > 255 Then v = 255
                        m_Contrast(i) = CByte(v)
                    Next
                End If
                If GammaCorrection <> 1 Then
                    ' The table uses the reciprocal as exponent. With GammaCorrection 2, i = 64
                    ' gives 255 * (64/255)^0.5 + 0.5, about 128.25, stored as 128; the Min keeps
                    ' the result within a byte.
                    Dim gamma As Single = 1 / GammaCorrection
                    For i = 0 To 255
                        m_Gamma(i) = CByte(System.Math.Min(255 * System.Math.Pow((i / 255), gamma) + 0.5, 255))
                    Next
                End If
            End If

            ' Gradients and textures are prepared first, since compilation receives both arrays.
            GradientArray.Solidify(8000)
            TextureArray.Solidify()

            ' The result decides whether the depth and 3D symbols are resolved and is reported to
            ' the fractal at the end.
            m_IsValid = m_ControllerEx.CompileInstructions(Instructions, GradientArray, TextureArray, Nothing)
            If m_IsValid Then
                If ApplyDepth Then
                    If DepthMapping = DepthMap.CompositeDepth Then
                        m_DepthMapping = m_ControllerEx.CompositeDepth
                    Else
                        ' Builds the operand name from the enum member, for example
                        ' "Sample.Magnitude".
                        m_DepthMapping = m_ControllerEx.LookupOperand("Sample." & DepthMapping.ToString)
                    End If
                End If
                If Apply3D Then
                    If Map3D = Map3DType.CompositeHeight Then
                        m_3DMapping = m_ControllerEx.CompositeHeight
                    Else
                        m_3DMapping = m_ControllerEx.LookupOperand("Sample." & Map3D.ToString)
                    End If
                End If
                m_ControllerEx.CompressOperands(Instructions)
            End If

            ' Reports the compile result whether or not it succeeded.
            m_Fractal.RegisterProgramSuccess(m_IsValid)

        End Sub
        ''' <summary>
        ''' Fills sampleRGB and opacity for one point; opacity 0 marks the pixel transparent. Stages
        ''' run in order: evaluation, opacity factor, color-space adjustment, correction tables, 3D
        ''' lighting, depth shading.
        ''' </summary>
        Public Sub GetColor(ByRef p As SamplePoint, ByRef sampleRGB As ImageRGB, ByRef opacity As Single)

            If ClearMSetPoints Then
                ' Points whose dwell is one past MaxDwell are made transparent without evaluating
                ' anything.
                If p.Dwell = m_Fractal.MaxDwell + 1 Then
                    opacity = 0
                    Exit Sub
                End If
            End If

            ' Evaluate produces the base color and opacity; a False result jumps to the label that
            ' zeroes opacity.
            If Not m_ControllerEx.Evaluate(p, sampleRGB, opacity) Then GoTo PixelIsTransparent

            ' A zero opacity returns early, so the color stays exactly as evaluation produced it.
            If opacity = 0 Then Exit Sub
            opacity *= OpacityFactor

            If m_ColorSpaceAdjustmentRequired Then
                Select Case ColorSpace
                    Case ColorSpaceMap.HSL
                        Dim c As ColorHSL = ImageTools.ColorHSL.FromImageRGB(sampleRGB)
                        ' The Single is used as a condition, so any nonzero adjustment applies.
                        If m_HueAdjustment Then
                            ' A single wrap step keeps the hue in 0..360 only while the adjustment
                            ' is within ±360; 350 + 30 gives 380, wrapped to 20.
                            c.Hue = c.Hue + m_HueAdjustment
                            If c.Hue < 0 Then c.Hue += 360
                            If c.Hue >= 360 Then c.Hue -= 360
                        End If
                        ' Negative values scale toward 0, positive ones move toward 1 by that
                        ' fraction: saturation 0.4 with 0.5 becomes 0.4 + 0.6 * 0.5 = 0.7, and
                        ' with -0.5 it becomes 0.2.
                        Select Case m_SaturationAdjustment
                            Case Is < 0
                                c.Saturation = c.Saturation * (1 + m_SaturationAdjustment)
                            Case Is > 0
                                c.Saturation = c.Saturation + (1 - c.Saturation) * m_SaturationAdjustment
                        End Select
                        Select Case m_LightnessAdjustment
                            Case Is < 0
                                c.Lightness = c.Lightness * (1 + m_LightnessAdjustment)
                            Case Is > 0
                                c.Lightness = c.Lightness + (1 - c.Lightness) * m_LightnessAdjustment
                        End Select
                        ' Lightness 0.8 with center 0.5 and ContrastAdjustment 2 gives 1.1,
                        ' clamped to 1.
                        If ContrastAdjustment <> 1 Then
                            Dim v As Single = (c.Lightness - ContrastAdjustmentCenter) * ContrastAdjustment + ContrastAdjustmentCenter
                            If v < 0 Then v = 0
                            If v > 1 Then v = 1
                            c.Lightness = v
                        End If
                        c.SyncRGB()
                        ' SyncRGB recomputes components on a 0..1 scale, which are scaled to bytes
                        ' here.
                        sampleRGB.Red = CByte(c.Red * 255)
                        sampleRGB.Green = CByte(c.Green * 255)
                        sampleRGB.Blue = CByte(c.Blue * 255)
                    ' Same steps as HSL, with Value standing in for Lightness.
                    Case ColorSpaceMap.HSV
                        Dim c As ColorHSV = ImageTools.ColorHSV.FromImageRGB(sampleRGB)
                        If m_HueAdjustment Then
                            c.Hue = c.Hue + m_HueAdjustment
                            If c.Hue < 0 Then c.Hue += 360
                            If c.Hue >= 360 Then c.Hue -= 360
                        End If
                        Select Case m_SaturationAdjustment
                            Case Is < 0
                                c.Saturation = c.Saturation * (1 + m_SaturationAdjustment)
                            Case Is > 0
                                c.Saturation = c.Saturation + (1 - c.Saturation) * m_SaturationAdjustment
                        End Select
                        Select Case m_LightnessAdjustment
                            Case Is < 0
                                c.Value = c.Value * (1 + m_LightnessAdjustment)
                            Case Is > 0
                                c.Value = c.Value + (1 - c.Value) * m_LightnessAdjustment
                        End Select
                        If ContrastAdjustment <> 1 Then
                            Dim v As Single = (c.Value - ContrastAdjustmentCenter) * ContrastAdjustment + ContrastAdjustmentCenter
                            If v < 0 Then v = 0
                            If v > 1 Then v = 1
                            c.Value = v
                        End If
                        c.SyncRGB()
                        sampleRGB.Red = CByte(c.Red * 255)
                        sampleRGB.Green = CByte(c.Green * 255)
                        sampleRGB.Blue = CByte(c.Blue * 255)
                End Select
            End If

            ' The corrections run in a fixed order, brightness then contrast then gamma, each
            ' through its table from Solidify.
            If m_CorrectionRequired Then
                If BrightnessCorrection <> 0 Then
                    sampleRGB.Red = m_Brightness(sampleRGB.Red)
                    sampleRGB.Green = m_Brightness(sampleRGB.Green)
                    sampleRGB.Blue = m_Brightness(sampleRGB.Blue)
                End If
                If ContrastCorrection <> 1 Then
                    If ContrastLuminance Then
                        ' A weighted luminance of the color is corrected through the contrast
                        ' table, and all channels are scaled by the same ratio to keep their
                        ' proportions.
                        Dim im As Byte = CByte(sampleRGB.Red * 0.212671F + sampleRGB.Green * 0.71516F + sampleRGB.Blue * 0.072169F)
                        Dim vt As Byte = m_Contrast(im)
                        ' A black luminance has no ratio to scale by, so the corrected value is
                        ' used as a gray.
                        If im = 0 Then
                            sampleRGB.Red = vt
                            sampleRGB.Green = vt
                            sampleRGB.Blue = vt
                        Else
                            ' Example: luminance 100 corrected to 150 gives k = 1.5, so a red of
                            ' 180 becomes 270, clamped to 255.
                            Dim k As Single = CSng(vt / im)
                            Dim r As Single = sampleRGB.Red * k
                            Dim g As Single = sampleRGB.Green * k
                            Dim b As Single = sampleRGB.Blue * k
                            If r < 0 Then r = 0
                            If r > 255 Then r = 255
                            If g < 0 Then g = 0
                            If g > 255 Then g = 255
                            If b < 0 Then b = 0
                            If b > 255 Then b = 255
                            sampleRGB.Red = CByte(r)
                            sampleRGB.Green = CByte(g)
                            sampleRGB.Blue = CByte(b)
                        End If
                    Else
                        sampleRGB.Red = m_Contrast(sampleRGB.Red)
                        sampleRGB.Green = m_Contrast(sampleRGB.Green)
                        sampleRGB.Blue = m_Contrast(sampleRGB.Blue)
                    End If
                End If
                If GammaCorrection <> 1 Then
                    sampleRGB.Red = m_Gamma(sampleRGB.Red)
                    sampleRGB.Green = m_Gamma(sampleRGB.Green)
                    sampleRGB.Blue = m_Gamma(sampleRGB.Blue)
                End If
            End If

            ' Relies on Map3DType order: mappings before TrapValue always apply, trap-based ones
            ' only when the point has traps.
            If Apply3D Then
                If Map3D < Map3DType.TrapValue OrElse p.TrapCount > 0 Then
                    sampleRGB = CalculateSurfaceColor(p, sampleRGB)
                End If
            End If

            If ApplyDepth Then
                ' TrapDwell shading applies only to points with traps; every other mapping applies
                ' to all points.
                If DepthMapping <> DepthMap.TrapDwell OrElse p.TrapCount > 0 Then
                    ' Example with InvertDepth off, DepthPower 0.5 and DepthFactor 0.8: a value of
                    ' 0.36 becomes 0.64, then 0.8, then 1 - 0.8 * 0.2 = 0.84, so each channel is
                    ' scaled by 0.84; HighlightDepth would also add 0.16 * 255, about 40.8.
                    Dim v As Single = CSng(m_DepthMapping.Data.R)
                    If InvertDepth = False Then v = 1 - v
                    v = CSng(System.Math.Pow(v, DepthPower))
                    v = 1 - DepthFactor * (1 - v)
                    If HighlightDepth Then
                        Dim r As Single = (1 - v) * 255
                        sampleRGB.Red = CByte(sampleRGB.Red * v + r)
                        sampleRGB.Green = CByte(sampleRGB.Green * v + r)
                        sampleRGB.Blue = CByte(sampleRGB.Blue * v + r)
                    Else
                        sampleRGB.Red = CByte(sampleRGB.Red * v)
                        sampleRGB.Green = CByte(sampleRGB.Green * v)
                        sampleRGB.Blue = CByte(sampleRGB.Blue * v)
                    End If
                End If
            End If

            ' Leaves before the label so the success path keeps its opacity.
            Exit Sub
PixelIsTransparent:
            opacity = 0

        End Sub

        ''' <summary>
        ''' Lights the color as a surface whose slope comes from the 3D symbol: the value x is
        ''' shaped, bounced, inverted and curved, then z = sqrt(1 - x²) drives a diffuse scale of
        ''' the color and a specular term added to each channel.
        ''' </summary>
        Private Function CalculateSurfaceColor(ByRef p As SamplePoint, ByVal sampleRGB As ImageRGB) As ImageRGB
            Dim x As Double = m_3DMapping.Data.R
            ' Trap values are taken by magnitude, so -0.3 is treated as 0.3.
            If Map3D = Map3DType.TrapValue AndAlso x < 0 Then x = -x
            ' Values outside 0..1 leave the color unlit.
            If x < 0 OrElse x > 1 Then Return sampleRGB
            Select Case m_ValueAdjustment
                Case ValueAdjustment.None
                Case ValueAdjustment.Power
                    x = System.Math.Pow(x, Power)
                Case ValueAdjustment.Factor
                    x *= Factor
                Case ValueAdjustment.PowerFactor
                    x = System.Math.Pow(x, Power) * Factor
                Case ValueAdjustment.Offset
                    x += Offset
                Case ValueAdjustment.PowerOffset
                    x = System.Math.Pow(x, Power) + Offset
                Case ValueAdjustment.FactorOffset
                    x = x * Factor + Offset
                Case ValueAdjustment.PowerFactorOffset
                    x = System.Math.Pow(x, Power) * Factor + Offset
            End Select
            ' Keeps only the fractional part of a nonzero value, but whole numbers map to 1 rather
            ' than 0: 1.3 becomes 0.3, 2 becomes 1, and 0 stays 0.
            If x Then
                x = x - System.Math.Floor(x)
                If x = 0 Then x = 1
            End If

            ' With m_BounceFactor 2, x = 0.75 becomes 1.5 and then 1 - 0.5 / 1 = 0.5, so the value
            ' rises to 1 at BounceCenter and falls back afterward; SmoothBounce then eases it with
            ' a cosine curve on 0..1.
            If BounceValue Then
                x *= m_BounceFactor
                If x > 1 Then x = 1 - (x - 1) / (m_BounceFactor - 1)
                If SmoothBounce Then
                    x = 0.5 * (1 - System.Math.Cos(x * System.Math.PI))
                End If
            End If
            If x > 1 Then x = 1
            If InvertValue Then x = 1 - x
            ' Dividing by Curvature keeps x below 1; with the default 1.2 a value of 1 becomes
            ' about 0.833.
            If Curvature <> 1 Then x /= Curvature

            Dim k As Double = 1
            ' Darkens by depth: x = 0.5 with DepthPower3D 0.4 and DepthFactor3D 0.8 gives k =
            ' 0.5^0.4, about 0.758, then 1 - 0.8 * 0.242, about 0.806.
            If ApplyDepth3D Then
                k = 1 - x
                k = CSng(System.Math.Pow(k, DepthPower3D))
                k = 1 - DepthFactor3D * (1 - k)
            End If

            Dim b As Double
            Dim z As Double = System.Math.Sqrt(1 - x * x) 'z is the cos of the angle
            ' The diffuse scale: with the default LightIntensity 240 and z = 1, b is about 0.94.
            b = k * z * LightIntensity / 255

            Dim s, t As Double
            ' t is 2cos² - 1, the cosine of twice the angle; at x = 0, t = 1 and the specular term
            ' is 0.02 * 240 = 4.8 with the defaults. Results below 0 are removed by the clamps
            ' that follow.
            t = 2 * (z * z) - 1
            s = SpecularK * System.Math.Pow(t, SpecularN) * LightIntensity


            ' The ambient and specular terms are added equally to all channels, so they brighten
            ' toward white. Each channel is clamped to 0..255 before the byte conversion.
            Dim dr As Double = sampleRGB.Red * b + s + AmbientLight
            Dim dg As Double = sampleRGB.Green * b + s + AmbientLight
            Dim db As Double = sampleRGB.Blue * b + s + AmbientLight
            If dr < 0 Then dr = 0
            If dg < 0 Then dg = 0
            If db < 0 Then db = 0
            If dr > 255 Then dr = 255
            If dg > 255 Then dg = 255
            If db > 255 Then db = 255

            sampleRGB.Red = CByte(dr)
            sampleRGB.Green = CByte(dg)
            sampleRGB.Blue = CByte(db)

            Return sampleRGB
        End Function

        ''' <summary>
        ''' Identifies the owner to the instructions as a ClassicController.
        ''' </summary>
        Private Function IProcessingInstructionsOwner_Type() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
            Return ProcessingInstructions.OwnerType.ClassicController
        End Function
        ''' <summary>
        ''' Yields text such as ClassicController 'My Controller'.
        ''' </summary>
        Private Function IProcessingInstructionsOwner_Name() As String Implements IProcessingInstructionsOwner.Name
            Return IProcessingInstructionsOwner_Type().ToString & " '" & Title & "'"
        End Function
        Private Function IProcessingInstructionsOwner_Data() As Object Implements IProcessingInstructionsOwner.Data
            Return Me
        End Function
        ''' <summary>
        ''' Returns an empty string; the editor node supplies its own help path.
        ''' </summary>
        Private Function IProcessingInstructionsOwner_HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
            Return ""
        End Function

    End Class

End Namespace
