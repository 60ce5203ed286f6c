' Holds the settings of one orbit-trap coloring controller and turns each fractal sample into a
' color and an opacity. Solidify must run before any GetColor call. It binds the controller to a
' Fractal, builds lookup tables and shadow levels, compiles Instructions with the gradients and
' textures through m_ControllerEx, and resolves the operands that drive depth and 3D shading.
' GetColor then runs each sample through a fixed chain: compiled evaluation, opacity scaling, HSL
' or HSV adjustment, brightness/contrast/gamma tables, lighting in CalculateSurfaceColor, and
' depth shading. Save, Load, Copy and the equality methods walk the public settings fields, and
' the nested classes expose controllers to the properties editor and to object collections.
Imports System.Math
Imports System.Drawing.Imaging
Imports System.IO

Imports MiveNex.Geometry
Imports MiveNex.ImageTools

Imports MiveNex.Utilities
Imports MiveNex.Utilities.CommonTools
Imports MiveNex.Utilities.XMLTools


Namespace MiveNex.FractalTools
    Partial Public Class OrbitTrapController
        Implements IProcessingInstructionsOwner, ICloneable


#Region "Nested Classes"

        ''' <summary>
        ''' Editor-tree node for one controller. It creates its OrbitTrapControllerEditor only once,
        ''' registers it with the Fractal, and fetches that same editor again on later requests
        ''' instead of building a new one.
        ''' </summary>
        Friend Class OrbitTrapControllerEditorNode
            Implements IPropertiesEditorNode

            Private m_Fractal As Fractal
            Private m_Controller As OrbitTrapController

            Public Sub New(ByVal f As Fractal, ByVal controller As OrbitTrapController)

                m_Fractal = f
                m_Controller = controller
            End Sub


            ''' <summary>
            ''' The child nodes are the editors of the controller's Instructions, built against the
            ''' same Fractal, so the instruction editors appear under this node.
            ''' </summary>
            Private Function children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children

                Return m_Controller.Instructions.Editors(m_Fractal)
            End Function

            ''' <summary>
            ''' m_Key below 0 means no editor is registered yet. The key returned by
            ''' AddPropertiesEditor is kept, so later calls fetch the cached editor from the
            ''' Fractal, and the container argument is used only on the first call.
            ''' </summary>
            Private Function createEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor

                If m_Key < 0 Then
                    Dim e As OrbitTrapControllerEditor
                    e = New OrbitTrapControllerEditor(container, m_Controller)
                    m_Key = m_Fractal.AddPropertiesEditor(e)
                    Return e

                Else
                    Dim e As OrbitTrapControllerEditor
                    e = CType(m_Fractal.GetPropertiesEditor(m_Key), OrbitTrapControllerEditor)
                    ' The cached editor may have been built while the controller held other
                    ' values, so it is refreshed here before it is shown again.
                    e.UpdateForDisplay()
                    Return e

                End If
            End Function

            Private Function label() As String Implements IPropertiesEditorNode.Label

                ' Shows the controller's title, because Label returns Title.
                Return m_Controller.Label()
            End Function

            Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor

                Return True
            End Function

            Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath

                Return "program\otpctr.htm"
            End Function

            ''' <summary>
            ''' Does nothing: the editor stays registered in the Fractal under m_Key, and the next
            ''' createEditor reuses it.
            ''' </summary>
            Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor

            End Sub

            ''' <summary>
            ''' Starts at -1 and is set to the Fractal's key on the first createEditor. Although it
            ''' is declared after the methods, it is initialized when the node is constructed, like
            ''' any field.
            ''' </summary>
            Private m_Key As Integer = -1

        End Class


        ''' <summary>
        ''' Adapter that lets generic object-collection code create, identify, rename and save
        ''' controllers held in one OrbitTrapControllerArray, and relays that array's Saved event as
        ''' ObjectsSaved.
        ''' </summary>
        Public Class ObjectAccessor
            Implements IObjectAccessor

            ''' <summary>
            ''' Shared by every ObjectAccessor, so a controller copied from one collection can be
            ''' pasted into another.
            ''' </summary>
            Public Shared ObjectClipboard As New ObjectClipboard()

            Public Sub New(ByVal objs As OrbitTrapControllerArray)
                m_Objects = objs
            End Sub


            Public Function Clipboard() As ObjectClipboard Implements IObjectAccessor.Clipboard
                Return ObjectClipboard
            End Function

            Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl

                Return New OrbitTrapControllerControl
            End Function

            ''' <summary>
            ''' The parameterless constructor already supplies the title "My Controller" and one
            ''' default gradient. The fresh Guid and the reset Instructions make the new object a
            ''' distinct, blank controller.
            ''' </summary>
            Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject

                Dim c As OrbitTrapController
                c = New OrbitTrapController()
                c.Id = Guid.NewGuid
                c.Instructions.Reset()

                Return c
            End Function

            Public Function Objects() As ArrayList Implements IObjectAccessor.Objects
                Return m_Objects
            End Function

            ''' <summary>
            ''' Saves the wrapped array to its own path. Any Saved event the array raises reaches
            ''' m_Objects_Saved, which raises ObjectsSaved.
            ''' </summary>
            Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
                m_Objects.Save()
            End Sub

            ''' <summary>
            ''' Writes the given objects to another path through a temporary array. m_Objects is
            ''' neither changed nor saved, and because the temporary array is not wired to this
            ''' accessor, no ObjectsSaved comes from it.
            ''' </summary>
            Public Sub SaveToFile(ByVal path As String, ByVal objs As ICollection) Implements IObjectAccessor.SaveToFile
                Dim arr As OrbitTrapControllerArray
                arr = New OrbitTrapControllerArray(path)
                arr.AddRange(objs)
                arr.Save()
            End Sub

            Public Function BuiltInObjects() As ArrayList Implements IObjectAccessor.BuiltInObjects

                Return OrbitTrapControllerArray.BuiltInControllers()
            End Function

            ''' <summary>
            ''' The cast is unchecked, so an argument that is not an OrbitTrapController throws
            ''' InvalidCastException; the same holds for ResetObjectId, ObjectTitle and
            ''' ResetObjectTitle.
            ''' </summary>
            Public Function ObjectId(ByVal obj As Object) As Guid Implements IObjectAccessor.ObjectId

                Return CType(obj, OrbitTrapController).Id
            End Function

            ''' <summary>
            ''' A new Guid makes the object compare unequal to the controller it was copied from,
            ''' since Equals tests Id first.
            ''' </summary>
            Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId

                CType(obj, OrbitTrapController).Id = Guid.NewGuid
            End Sub

            Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle

                Return CType(obj, OrbitTrapController).Title
            End Function

            Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle

                CType(obj, OrbitTrapController).Title = title
            End Sub

            Public Function Path() As String Implements IObjectAccessor.Path

                Return m_Objects.Path
            End Function

            Public Function Name() As String Implements IObjectAccessor.Name

                ' These are reference comparisons. Only the very instances MyControllers and
                ' BuiltInControllers get the fixed names; any other array, even one loaded from
                ' the same path, gets the base name of its Path followed by " [Orbit Trap
                ' Controllers]".
                If m_Objects Is OrbitTrapControllerArray.MyControllers Then
                    Return "My Orbit Trap Controllers"

                ElseIf m_Objects Is OrbitTrapControllerArray.BuiltInControllers Then
                    Return "Built-in Orbit Trap Controllers"

                Else
                    Return BaseName(Path) & " [Orbit Trap Controllers]"
                End If
            End Function

            ''' <summary>
            ''' Replaces the contents in place, so the same array instance, with its Saved handler,
            ''' stays wired to this accessor.
            ''' </summary>
            Public Sub ResetObjects(ByVal objs As ICollection) Implements IObjectAccessor.ResetObjects

                m_Objects.Clear()
                m_Objects.AddRange(objs)
            End Sub


            Public Event ObjectsSaved() Implements IObjectAccessor.ObjectsSaved


            ''' <summary>
            ''' Declared WithEvents, so the Handles clause below is attached whenever the
            ''' constructor assigns the field.
            ''' </summary>
            Private WithEvents m_Objects As OrbitTrapControllerArray

            Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Objects.Saved

                RaiseEvent ObjectsSaved()
            End Sub
        End Class

#End Region


#Region "Nested Enumerated Types"

        ''' <summary>
        ''' Chosen by ColorSpace. GetColor converts the sample into this space before the hue,
        ''' saturation, lightness and contrast edits. Save stores the member name, so renaming a
        ''' member changes the text written to files.
        ''' </summary>
        Public Enum ColorSpaceMap
            HSL
            HSV
        End Enum


        ''' <summary>
        ''' Solidify builds the operand name "Sample." plus the member name for TrapValue, so that
        ''' member's name must match an operand. CompositeHeight instead uses the controller's
        ''' composite height.
        ''' </summary>
        Public Enum Map3DType
            TrapValue
            CompositeHeight
        End Enum


        ''' <summary>
        ''' Selects the banding applied to the height in CalculateSurfaceColor. Rounded leaves the
        ''' height unbanded, and only Edged and DoubleEdged use Shadow and ShadowCycles.
        ''' </summary>
        Public Enum Style3DType
            Rounded
            Edged
            DoubleEdged
        End Enum

#End Region


#Region "Defaults"

        ''' <summary>
        ''' The public fields start from these constants, and Load passes them as the fallback for
        ''' each attribute. With every opacity default at 1, m_ScaleOpacityRequired is False and
        ''' OpacityFactor leaves Evaluate's opacity unchanged.
        ''' </summary>
        Private Const Default_OpacityFactor As Single = 1.0!
        Private Const Default_OpacityMin As Single = 1.0!
        Private Const Default_OpacityMax As Single = 1.0!
        Private Const Default_OpacityDecay As Single = 1.0!
        Private Const Default_ColorSpace As ColorSpaceMap = ColorSpaceMap.HSL
        Private Const Default_HueAdjustment As Integer = 0
        Private Const Default_SaturationAdjustment As Integer = 0
        Private Const Default_LightnessAdjustment As Integer = 0
        Private Const Default_ContrastAdjustment As Single = 1.0!
        Private Const Default_ContrastAdjustmentCenter As Single = 0.5!
        Private Const Default_BrightnessCorrection As Single = 0.0!
        Private Const Default_ContrastCorrection As Single = 1.0!
        Private Const Default_ContrastCenter As Single = 0.5!
        Private Const Default_ContrastLuminance As Boolean = False
        Private Const Default_GammaCorrection As Single = 1.0!
        Private Const Default_Apply3D As Boolean = True
        Private Const Default_Map3D As Map3DType = Map3DType.TrapValue
        ''' <summary>
        ''' LightIntensity and AmbientLight act in 0..255 channel units in CalculateSurfaceColor.
        ''' With the defaults, the diffuse factor peaks at 220/255 and 20 is added to each channel.
        ''' </summary>
        Private Const Default_LightIntensity As Integer = 220
        Private Const Default_AmbientLight As Integer = 20
        Private Const Default_SpecularK As Single = 0.1!
        Private Const Default_SpecularN As Integer = 50
        Private Const Default_Curvature As Single = 1.1!
        Private Const Default_Style3D As Style3DType = Style3DType.Rounded
        Private Const Default_Shadow As Single = 0.5!
        Private Const Default_ShadowCycles As Integer = 0
        Private Const Default_Peak As OrbitTrapArray.PeakType = OrbitTrapArray.PeakType.Center
        Private Const Default_PeakArgS As Single = 0.75!
        Private Const Default_PeakArgN As Integer = 4
        Private Const Default_ApplyDepth3D As Boolean = False
        Private Const Default_DepthPower3D As Single = 1.0!
        Private Const Default_DepthFactor3D As Single = 0.8!
        Private Const Default_ApplyDepth As Boolean = True
        Private Const Default_DepthPower As Single = 1.0!
        Private Const Default_DepthFactor As Single = 0.8!
        Private Const Default_HighlightDepth As Boolean = False

#End Region


#Region "Properties"

        ''' <summary>
        ''' Built on the first call and the same array returned afterwards. Entries follow the
        ''' enum's member order, so the entry at index i names the member whose value is i.
        ''' </summary>
        Public Shared Function Map3DTypeDescriptors() As String()

            Static descriptors As String()
            If descriptors Is Nothing Then
                descriptors = New String() {"Trap Value", "Composite Height"}
            End If
            Return descriptors
        End Function


        ''' <summary>
        ''' Same lazy pattern as Map3DTypeDescriptors; the entries line up with Rounded, Edged and
        ''' DoubleEdged by index.
        ''' </summary>
        Public Shared Function Style3DTypeDescriptors() As String()

            Static descriptors As String()
            If descriptors Is Nothing Then
                descriptors = New String() {"Rounded", "Edged", "Double Edged"}
            End If
            Return descriptors
        End Function


        ''' <summary>
        ''' Same lazy pattern; index 0 describes HSL and index 1 describes HSV, matching the enum
        ''' values.
        ''' </summary>
        Public Shared Function ColorSpaceMapDescriptors() As String()

            Static descriptors As String()
            If descriptors Is Nothing Then
                descriptors = New String() {"HSL (Hue/Saturation/Lightness)", "HSV (Hue/Saturation/Value)"}
            End If
            Return descriptors
        End Function

#End Region


#Region "Constructors"

        ''' <summary>
        ''' Field initializers, including m_ControllerEx, run before this body, so
        ''' CreateInstructions can hand the new Instructions this owner. A new controller starts
        ''' with one default gradient.
        ''' </summary>
        Public Sub New()

            Title = "My Controller"
            Instructions = m_ControllerEx.CreateInstructions(Me)
            GradientArray.Add(Gradient.DefaultGradient())
        End Sub


        ''' <summary>
        ''' Instructions must exist before Copy, because Copy calls Instructions.Copy on it. The
        ''' copy takes the source's Id and always copies property values.
        ''' </summary>
        Public Sub New(ByVal source As OrbitTrapController)

            Instructions = m_ControllerEx.CreateInstructions(Me)
            Me.Copy(source, True)
        End Sub

#End Region


#Region "Persistence"

        ''' <summary>
        ''' Load checks the reader's current element against this name before reading anything else.
        ''' </summary>
        Public Const ElementName As String = "OrbitTrapController"

        ''' <summary>
        ''' Writes one element, with the scalar settings as attributes followed by the gradient,
        ''' texture and instruction children. The depth and 3D values are written only while their
        ''' switch is on.
        ''' </summary>
        Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)

            xtw.WriteStartElement(ElementName)
            xtw.WriteAttributeString("Id", Id.ToString)
            xtw.WriteAttributeString("Title", Title)

            xtw.SaveAttribute("OpacityFactor", OpacityFactor, Default_OpacityFactor)
            xtw.SaveAttribute("OpacityMin", OpacityMin, Default_OpacityMin)
            xtw.SaveAttribute("OpacityMax", OpacityMax, Default_OpacityMax)
            xtw.SaveAttribute("OpacityDecay", OpacityDecay, Default_OpacityDecay)

            ' Enum settings are written as member names and compared against the name of their
            ' default.
            xtw.SaveAttribute("ColorSpace", ColorSpace.ToString, ColorSpaceMap.HSL.ToString)
            xtw.SaveAttribute("HueAdjustment", HueAdjustment, Default_HueAdjustment)
            xtw.SaveAttribute("SaturationAdjustment", SaturationAdjustment, Default_SaturationAdjustment)
            xtw.SaveAttribute("LightnessAdjustment", LightnessAdjustment, Default_LightnessAdjustment)

            xtw.SaveAttribute("ContrastAdjustment", ContrastAdjustment, Default_ContrastAdjustment)
            xtw.SaveAttribute("ContrastAdjustmentCenter", ContrastAdjustmentCenter, Default_ContrastAdjustmentCenter)
            xtw.SaveAttribute("BrightnessCorrection", BrightnessCorrection, Default_BrightnessCorrection)
            xtw.SaveAttribute("ContrastCorrection", ContrastCorrection, Default_ContrastCorrection)
            xtw.SaveAttribute("ContrastCenter", ContrastCenter, Default_ContrastCenter)
            xtw.SaveAttribute("ContrastLuminance", ContrastLuminance, False)
            xtw.SaveAttribute("GammaCorrection", GammaCorrection, Default_GammaCorrection)

            ' Each switch is written before the values it guards, so Load can read the switch
            ' first and skip the guarded values exactly as they were skipped here.
            xtw.SaveAttribute("ApplyDepth", ApplyDepth, True)
            If ApplyDepth Then
                xtw.SaveAttribute("DepthPower", DepthPower, Default_DepthPower)
                xtw.SaveAttribute("DepthFactor", DepthFactor, Default_DepthFactor)
                xtw.SaveAttribute("HighlightDepth", HighlightDepth, False)
            End If

            xtw.SaveAttribute("Apply3D", Apply3D, True)
            If Apply3D Then
                xtw.SaveAttribute("Map3D", Map3D.ToString, Map3DType.TrapValue.ToString)
                xtw.SaveAttribute("LightIntensity", LightIntensity, Default_LightIntensity)
                xtw.SaveAttribute("AmbientLight", AmbientLight, Default_AmbientLight)
                xtw.SaveAttribute("SpecularK", SpecularK, Default_SpecularK)
                xtw.SaveAttribute("SpecularN", SpecularN, Default_SpecularN)
                xtw.SaveAttribute("Curvature", Curvature, Default_Curvature)
                xtw.SaveAttribute("Style3D", Style3D.ToString, Style3DType.Rounded.ToString)
                xtw.SaveAttribute("Shadow", Shadow, Default_Shadow)
                xtw.SaveAttribute("ShadowCycles", ShadowCycles, Default_ShadowCycles)
                xtw.SaveAttribute("Peak", Peak.ToString, OrbitTrapArray.PeakType.Center.ToString)
                xtw.SaveAttribute("PeakArgS", PeakArgS, Default_PeakArgS)
                xtw.SaveAttribute("PeakArgN", PeakArgN, Default_PeakArgN)
                xtw.SaveAttribute("ApplyDepth3D", ApplyDepth3D, False)
                xtw.SaveAttribute("DepthPower3D", DepthPower3D, Default_DepthPower3D)
                xtw.SaveAttribute("DepthFactor3D", DepthFactor3D, Default_DepthFactor3D)
            End If

            ' Load reads these three children back by position, with a Read between each, so their
            ' order here must match Load.
            GradientArray.Save(xtw)
            TextureArray.Save(xtw)
            Instructions.Save(xtw, includePropertyValueOverrides)
            xtw.WriteEndElement()
        End Sub

        ''' <summary>
        ''' The reader must be positioned on an OrbitTrapController element, or a generic Exception
        ''' is thrown. A missing or malformed Id makes the Guid constructor throw before any setting
        ''' is assigned.
        ''' </summary>
        Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)

            If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
            Id = New Guid(xtr.GetAttribute("Id"))
            Title = xtr.GetAttribute("Title")

            OpacityFactor = xtr.LoadAttribute("OpacityFactor", Default_OpacityFactor)
            OpacityMin = xtr.LoadAttribute("OpacityMin", Default_OpacityMin)
            OpacityMax = xtr.LoadAttribute("OpacityMax", Default_OpacityMax)
            OpacityDecay = xtr.LoadAttribute("OpacityDecay", Default_OpacityDecay)

            ' Enum attributes are converted through their type, and the enum default is the
            ' fallback.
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
                DepthPower = xtr.LoadAttribute("DepthPower", Default_DepthPower)
                DepthFactor = xtr.LoadAttribute("DepthFactor", Default_DepthFactor)
                HighlightDepth = xtr.LoadAttribute("HighlightDepth", Default_HighlightDepth)
            End If

            Apply3D = xtr.LoadAttribute("Apply3D", Default_Apply3D)
            If Apply3D Then
                Map3D = CType(xtr.LoadAttribute("Map3D", GetType(Map3DType), Default_Map3D), Map3DType)
                LightIntensity = xtr.LoadAttribute("LightIntensity", Default_LightIntensity)
                AmbientLight = xtr.LoadAttribute("AmbientLight", Default_AmbientLight)
                SpecularK = xtr.LoadAttribute("SpecularK", Default_SpecularK)
                SpecularN = xtr.LoadAttribute("SpecularN", Default_SpecularN)
                Curvature = xtr.LoadAttribute("Curvature", Default_Curvature)
                Style3D = CType(xtr.LoadAttribute("Style3D", GetType(Style3DType), Default_Style3D), Style3DType)
                Shadow = xtr.LoadAttribute("Shadow", Default_Shadow)
                ShadowCycles = xtr.LoadAttribute("ShadowCycles", Default_ShadowCycles)
                Peak = CType(xtr.LoadAttribute("Peak", GetType(OrbitTrapArray.PeakType), Default_Peak), OrbitTrapArray.PeakType)
                PeakArgS = xtr.LoadAttribute("PeakArgS", Default_PeakArgS)
                PeakArgN = xtr.LoadAttribute("PeakArgN", Default_PeakArgN)
                ApplyDepth3D = xtr.LoadAttribute("ApplyDepth3D", Default_ApplyDepth3D)
                DepthPower3D = xtr.LoadAttribute("DepthPower3D", Default_DepthPower3D)
                DepthFactor3D = xtr.LoadAttribute("DepthFactor3D", Default_DepthFactor3D)
            End If

            ' Children in the order Save writes them; the last Read leaves the reader on the
            ' closing OrbitTrapController element.
            xtr.Read()
            GradientArray.Load(xtr)
            xtr.Read()
            TextureArray.Load(xtr)
            xtr.Read()
            Instructions.Load(xtr, includePropertyValueOverrides)
            xtr.Read()
        End Sub

#End Region


#Region "Copy"

        ''' <summary>
        ''' Copies every setting, including Id, so the copy counts as the same controller.
        ''' copyProperties is passed on only to Instructions.Copy. Gradients and textures are copied
        ''' into this controller's own GradientArray and TextureArray objects; the fields are not
        ''' reassigned.
        ''' </summary>
        Public Sub Copy(ByVal source As OrbitTrapController,
                        Optional ByVal copyProperties As Boolean = True)

            Id = source.Id
            Title = source.Title

            OpacityFactor = source.OpacityFactor
            OpacityMin = source.OpacityMin
            OpacityMax = source.OpacityMax
            OpacityDecay = source.OpacityDecay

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
            DepthPower = source.DepthPower
            DepthFactor = source.DepthFactor
            HighlightDepth = source.HighlightDepth

            Apply3D = source.Apply3D
            Map3D = source.Map3D
            LightIntensity = source.LightIntensity
            AmbientLight = source.AmbientLight
            SpecularK = source.SpecularK
            SpecularN = source.SpecularN
            Curvature = source.Curvature
            Style3D = source.Style3D
            Shadow = source.Shadow
            ShadowCycles = source.ShadowCycles
            Peak = source.Peak
            PeakArgS = source.PeakArgS
            PeakArgN = source.PeakArgN
            ApplyDepth3D = source.ApplyDepth3D
            DepthPower3D = source.DepthPower3D
            DepthFactor3D = source.DepthFactor3D
        End Sub

#End Region


#Region "IComparable Members"

        ''' <summary>
        ''' This overload does not override Object.Equals. target must not be Nothing. Checks run in
        ''' order Id, Title, settings, then Instructions, and stop at the first mismatch. Single
        ''' values are compared exactly.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As OrbitTrapController, Optional ByVal checkProperties As Boolean = True) As Boolean

            If Not Id.Equals(target.Id) OrElse
               Title <> target.Title OrElse
               Not BuiltinPropertiesEqual(target) OrElse
               Not Instructions.Equals(target.Instructions, checkProperties) Then
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Compares gradients, textures and every scalar setting, including the depth and 3D values
        ''' that Save omits while their switch is off. Id, Title and Instructions are left to
        ''' Equals.
        ''' </summary>
        Public Function BuiltinPropertiesEqual(ByVal target As OrbitTrapController) As Boolean

            If Not GradientArray.Equals(target.GradientArray) OrElse
               Not TextureArray.Equals(target.TextureArray) OrElse
               OpacityFactor <> target.OpacityFactor OrElse
               OpacityMin <> target.OpacityMin OrElse
               OpacityMax <> target.OpacityMax OrElse
               OpacityDecay <> target.OpacityDecay OrElse
               ColorSpace <> target.ColorSpace OrElse
               HueAdjustment <> target.HueAdjustment OrElse
               SaturationAdjustment <> target.SaturationAdjustment OrElse
               LightnessAdjustment <> target.LightnessAdjustment OrElse
               ContrastAdjustment <> target.ContrastAdjustment OrElse
               ContrastAdjustmentCenter <> target.ContrastAdjustmentCenter OrElse
               BrightnessCorrection <> target.BrightnessCorrection OrElse
               ContrastCorrection <> target.ContrastCorrection OrElse
               ContrastCenter <> target.ContrastCenter OrElse
               ContrastLuminance <> target.ContrastLuminance OrElse
               GammaCorrection <> target.GammaCorrection OrElse
               ApplyDepth <> target.ApplyDepth OrElse
               DepthPower <> target.DepthPower OrElse
               DepthFactor <> target.DepthFactor OrElse
               HighlightDepth <> target.HighlightDepth OrElse
               Apply3D <> target.Apply3D OrElse
               Map3D <> target.Map3D OrElse
               LightIntensity <> target.LightIntensity OrElse
               AmbientLight <> target.AmbientLight OrElse
               SpecularK <> target.SpecularK OrElse
               SpecularN <> target.SpecularN OrElse
               Curvature <> target.Curvature OrElse
               Style3D <> target.Style3D OrElse
               Shadow <> target.Shadow OrElse
               ShadowCycles <> target.ShadowCycles OrElse
               Peak <> target.Peak OrElse
               PeakArgS <> target.PeakArgS OrElse
               PeakArgN <> target.PeakArgN OrElse
               ApplyDepth3D <> target.ApplyDepth3D OrElse
               DepthPower3D <> target.DepthPower3D OrElse
               DepthFactor3D <> target.DepthFactor3D Then
                Return False
            End If

            Return True
        End Function

#End Region


#Region "ICloneable Members"

        ''' <summary>
        ''' Starts from the parameterless constructor, with its default title and gradient, and then
        ''' Copy runs. The clone shares the source's Id; ResetObjectId gives it a distinct one.
        ''' </summary>
        Public Function Clone(Optional ByVal copyProperties As Boolean = True) As OrbitTrapController

            Clone = New OrbitTrapController()
            Clone.Copy(Me, copyProperties)
        End Function

        ''' <summary>
        ''' The ICloneable path always uses the default copyProperties of True.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone

            Return Clone()
        End Function

#End Region


#Region "Other Functions"

        ''' <summary>
        ''' Label is simply Title; the editor node, ToString and the list names all show it.
        ''' </summary>
        Public Function Label() As String
            Label = Title
        End Function


        Public Overrides Function ToString() As String
            ToString = Label()
        End Function


        Public Sub SyncProperties(ByVal f As Fractal)

            Instructions.SyncProperties(f)
        End Sub


        ''' <summary>
        ''' GetColor reads the public fields directly and also the flags, tables, shadow levels and
        ''' operand symbols cached here. After any setting changes, Solidify must run again before
        ''' rendering, or the two sets disagree.
        ''' </summary>
        Public Sub Solidify(ByVal f As Fractal)

            m_Fractal = f
            m_Classic = m_Fractal.Classic
            m_OrbitTrap = m_Fractal.OrbitTrap

            m_ControllerEx.Solidify(m_Fractal)

            ' When both are 1, the scaling formula gives t*0+1 = 1 for every t, so skipping it
            ' changes nothing.
            m_ScaleOpacityRequired = (OpacityMin <> 1.0!) OrElse (OpacityMax <> 1.0!)

            ' With ShadowCycles 0 the shadow levels are fixed here. For example, Shadow 0.5 gives
            ' inside -0.5 and outside about 0.866, and inside² + outside² is always 1. Nonzero
            ' cycles make CalculateSurfaceColor recompute both for each sample.
            If ShadowCycles = 0 Then
                m_InsideShadow = -Sqrt((1.0! - Shadow) / 2.0!)
                m_OutsideShadow = Sqrt((1.0! + Shadow) / 2.0!)
            End If

            ' ContrastAdjustment counts here because GetColor applies it inside the same HSL/HSV
            ' conversion as the other three edits.
            m_ColorSpaceAdjustmentRequired = (HueAdjustment <> 0) OrElse
                                             (SaturationAdjustment <> 0) OrElse
                                             (LightnessAdjustment <> 0) OrElse
                                             (ContrastAdjustment <> 1.0!)

            ' Hue stays in degrees, while saturation and lightness percentages become fractions.
            ' For example, -50 becomes -0.5, which halves the channel, and +50 moves it halfway
            ' toward 1.
            If m_ColorSpaceAdjustmentRequired Then
                m_HueAdjustment = HueAdjustment
                m_SaturationAdjustment = SaturationAdjustment / 100.0!
                m_LightnessAdjustment = LightnessAdjustment / 100.0!
            End If

            ' Each table is filled only when its own correction is active, and GetColor tests the
            ' same conditions before indexing, so an unfilled table is never read.
            m_CorrectionRequired = (BrightnessCorrection <> 0.0!) OrElse
                                   (ContrastCorrection <> 1.0!) OrElse
                                   (GammaCorrection <> 1.0!)

            If m_CorrectionRequired Then
                Dim i%

                If BrightnessCorrection <> 0.0! Then
                    For i = 0 To 255
                        ' Shifts each level by a fraction of 255. BrightnessCorrection 0.2 adds
                        ' 51, so level 10 becomes 61 and level 220 clamps to 255.
                        Dim t% = CInt(i + BrightnessCorrection * 255!)
                        If t < 0 Then
                            t = 0
                        ElseIf t > 255 Then
                            t = 255
                        End If

                        m_Brightness(i) = CByte(t)
                    Next i
                End If

                If ContrastCorrection <> 1.0! Then
                    ' Stretches levels about ContrastCenter*255. With center 0.5 and
                    ' ContrastCorrection 2, level 200 gives 272.5 and clamps to 255, while level
                    ' 100 gives 72.5, which CInt rounds half to even as 72.
                    Dim z As Double = 255.0! * ContrastCenter
                    For i = 0 To 255
                        Dim t% = CInt((i - z) * ContrastCorrection + z)
                        If t < 0 Then
                            t = 0
                        ElseIf t > 255 Then
                            t = 255
                        End If

                        m_Contrast(i) = CByte(t)
                    Next i
                End If

                If GammaCorrection <> 1.0! Then
                    ' GammaCorrection 2 gives power 0.5. Level 64 maps to 255*sqrt(64/255)+0.5 =
                    ' 128.25, stored as 128. Level 255 gives 255.5, which Min caps at 255.
                    Dim power! = 1.0! / GammaCorrection
                    For i = 0 To 255
                        Dim t# = 255 * (i / 255) ^ power + 0.5
                        m_Gamma(i) = CByte(Min(t, 255))
                    Next i
                End If
            End If

            ' Gradients and textures are solidified before compiling, because CompileInstructions
            ' receives both arrays.
            GradientArray.Solidify(8000)
            TextureArray.Solidify()

            ' The operand lookups below run only after a successful compile.
            ' RegisterProgramSuccess reports the outcome either way.
            m_IsValid = m_ControllerEx.CompileInstructions(Instructions, GradientArray, TextureArray, Nothing)

            If m_IsValid Then
                ' Depth shading takes effect only when the trap directive is TrapFirstPoint;
                ' otherwise the saved ApplyDepth is ignored while rendering.
                m_ApplyDepth = ApplyDepth AndAlso (m_OrbitTrap.Directive = OrbitTrap.TrapDirective.TrapFirstPoint)
                If m_ApplyDepth Then
                    m_DepthMapping = m_ControllerEx.LookupOperand("Sample.TrapDwell")
                End If

                If Apply3D Then
                    ' CompositeHeight is the one mapping not looked up by name. The other value
                    ' builds an operand name such as "Sample.TrapValue".
                    If Map3D = Map3DType.CompositeHeight Then
                        m_3DMapping = m_ControllerEx.CompositeHeight
                    Else
                        m_3DMapping = m_ControllerEx.LookupOperand("Sample." & Map3D.ToString)
                    End If
                End If

                ' Runs after both operand lookups.
                m_ControllerEx.CompressOperands(Instructions)
            End If

            m_Fractal.RegisterProgramSuccess(m_IsValid)
        End Sub


        ''' <summary>
        ''' Per-sample entry point. p is read, and sampleRGB and opacity are outputs. Evaluate
        ''' produces the base color and opacity, and the later stages then adjust them in a fixed
        ''' order: opacity, color space, corrections, 3D lighting, depth.
        ''' </summary>
        Public Sub GetColor(ByRef p As SamplePoint, ByRef sampleRGB As ImageRGB, ByRef opacity As Single)
            Dim hslSample As ColorHSL
            Dim lightness!
            Dim hsvSample As ColorHSV
            Dim value!
            Dim t As Double

            ' A failed evaluation makes the sample fully transparent and leaves sampleRGB as
            ' Evaluate left it.
            If Not m_ControllerEx.Evaluate(p, sampleRGB, opacity) Then
                opacity = 0
                Return
            End If

            ' Fully transparent samples skip every later stage.
            If opacity = 0.0! Then
                Return
            End If

            opacity *= OpacityFactor

            ' Scales opacity by how close the trap value is to 0. TrapValue 0.2 with min 0.2 and
            ' max 1 gives t 0.8 and factor 0.84; with OpacityDecay 2, t becomes 0.64 and the
            ' factor 0.712.
            If m_ScaleOpacityRequired Then
                t = (1 - Abs(p.TrapValue))
                If OpacityDecay <> 1.0! Then
                    t = t ^ OpacityDecay
                End If

                opacity *= CSng(t * (OpacityMax - OpacityMin) + OpacityMin)
            End If

            If m_ColorSpaceAdjustmentRequired Then
                ' The HSL and HSV branches are the same except that HSV edits Value where HSL
                ' edits Lightness.
                Select Case ColorSpace
                    Case ColorSpaceMap.HSL
                        hslSample = ColorHSL.FromImageRGB(sampleRGB)

                        ' Hue is wrapped by one turn of 360, so 350 plus 20 becomes 10.
                        If m_HueAdjustment <> 0.0! Then
                            hslSample.Hue += m_HueAdjustment
                            If hslSample.Hue < 0.0! Then
                                hslSample.Hue += 360.0!
                            End If
                            If hslSample.Hue >= 360.0! Then
                                hslSample.Hue -= 360.0!
                            End If
                        End If

                        ' Negative values scale saturation toward 0 and positive values move it
                        ' toward 1. With -0.5, 0.4 becomes 0.2; with +0.5, 0.4 becomes 0.4+0.6*0.5
                        ' = 0.7.
                        Select Case m_SaturationAdjustment
                            Case Is < 0.0!
                                hslSample.Saturation *= 1.0! + m_SaturationAdjustment
                            Case Is > 0.0!
                                hslSample.Saturation += (1.0! - hslSample.Saturation) * m_SaturationAdjustment
                        End Select

                        Select Case m_LightnessAdjustment
                            Case Is < 0.0!
                                hslSample.Lightness *= 1.0! + m_LightnessAdjustment
                            Case Is > 0.0!
                                hslSample.Lightness += (1.0! - hslSample.Lightness) * m_LightnessAdjustment
                        End Select

                        ' Stretches lightness about the center and clamps to 0..1. With center 0.5
                        ' and factor 1.5, 0.8 becomes 0.95 and 0.9 becomes 1.1, which clamps to 1.
                        If ContrastAdjustment <> 1.0! Then
                            lightness = (hslSample.Lightness - ContrastAdjustmentCenter) * ContrastAdjustment + ContrastAdjustmentCenter
                            If lightness < 0.0! Then
                                lightness = 0.0!
                            End If
                            If lightness > 1.0! Then
                                lightness = 1.0!
                            End If

                            hslSample.Lightness = lightness
                        End If

                        ' The channels are read only after SyncRGB follows the HSL edits. CByte
                        ' then rounds each 0..1 channel, scaled by 255, to the nearest level.
                        hslSample.SyncRGB()
                        sampleRGB.Red = CByte(hslSample.Red * 255.0!)
                        sampleRGB.Green = CByte(hslSample.Green * 255.0!)
                        sampleRGB.Blue = CByte(hslSample.Blue * 255.0!)

                    Case ColorSpaceMap.HSV
                        hsvSample = ColorHSV.FromImageRGB(sampleRGB)
                        If m_HueAdjustment <> 0.0! Then
                            hsvSample.Hue += m_HueAdjustment
                            If hsvSample.Hue < 0.0! Then
                                hsvSample.Hue += 360.0!
                            End If
                            If hsvSample.Hue >= 360.0! Then
                                hsvSample.Hue -= 360.0!
                            End If
                        End If

                        Select Case m_SaturationAdjustment
                            Case Is < 0.0!
                                hsvSample.Saturation *= 1.0! + m_SaturationAdjustment
                            Case Is > 0.0!
                                hsvSample.Saturation += (1.0! - hsvSample.Saturation) * m_SaturationAdjustment
                        End Select

                        Select Case m_LightnessAdjustment
                            Case Is < 0.0!
                                hsvSample.Value *= 1.0! + m_LightnessAdjustment
                            Case Is > 0.0!
                                hsvSample.Value += (1.0! - hsvSample.Value) * m_LightnessAdjustment
                        End Select

                        If ContrastAdjustment <> 1.0! Then
                            value = (hsvSample.Value - ContrastAdjustmentCenter) * ContrastAdjustment + ContrastAdjustmentCenter
                            If value < 0.0! Then
                                value = 0.0!
                            End If
                            If value > 1.0! Then
                                value = 1.0!
                            End If
                            hsvSample.Value = value
                        End If

                        hsvSample.SyncRGB()
                        sampleRGB.Red = CByte(hsvSample.Red * 255.0!)
                        sampleRGB.Green = CByte(hsvSample.Green * 255.0!)
                        sampleRGB.Blue = CByte(hsvSample.Blue * 255.0!)
                End Select
            End If

            ' Brightness, then contrast, then gamma, each applied as a table lookup indexed by the
            ' current channel byte.
            If m_CorrectionRequired Then
                If BrightnessCorrection <> 0.0! Then
                    sampleRGB.Red = m_Brightness(sampleRGB.Red)
                    sampleRGB.Green = m_Brightness(sampleRGB.Green)
                    sampleRGB.Blue = m_Brightness(sampleRGB.Blue)
                End If

                If ContrastCorrection <> 1.0! Then
                    ' Scales all channels by one luminance ratio, which keeps their proportions.
                    ' The weights sum to 1, so luminance stays within 0..255. For (200,100,50),
                    ' luminance 118 maps through contrast 2 to 108, factor 0.915, giving
                    ' (183,92,46).
                    If ContrastLuminance Then
                        Dim sampleLuminance As Byte
                        sampleLuminance = CByte(sampleRGB.Red * 0.212671! + sampleRGB.Green * 0.71516! + sampleRGB.Blue * 0.072169!)

                        Dim adjustedLuminance As Byte
                        adjustedLuminance = m_Contrast(sampleLuminance)

                        ' A black sample has no ratio to scale by, so it becomes a grey at the
                        ' adjusted level, which also avoids dividing by zero.
                        If sampleLuminance = 0 Then
                            sampleRGB.Red = adjustedLuminance
                            sampleRGB.Green = adjustedLuminance
                            sampleRGB.Blue = adjustedLuminance
                        Else
                            Dim factor! = CSng(adjustedLuminance / sampleLuminance)
                            Dim r! = sampleRGB.Red * factor
                            Dim g! = sampleRGB.Green * factor
                            Dim b! = sampleRGB.Blue * factor
                            If r < 0.0! Then
                                r = 0.0!
                            End If
                            If r > 255.0! Then
                                r = 255.0!
                            End If
                            If g < 0.0! Then
                                g = 0.0!
                            End If
                            If g > 255.0! Then
                                g = 255.0!
                            End If
                            If b < 0.0! Then
                                b = 0.0!
                            End If
                            If b > 255.0! Then
                                b = 255.0!
                            End If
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

                If GammaCorrection <> 1.0! Then
                    sampleRGB.Red = m_Gamma(sampleRGB.Red)
                    sampleRGB.Green = m_Gamma(sampleRGB.Green)
                    sampleRGB.Blue = m_Gamma(sampleRGB.Blue)
                End If
            End If

            ' Lighting runs after all color edits, so it shades the corrected color.
            If Apply3D Then
                sampleRGB = CalculateSurfaceColor(p, sampleRGB)
            End If

            ' Darkens by trap dwell depth. Data.R 0.25 with DepthPower 1 and DepthFactor 0.8 gives
            ' dw 1-0.8*0.25 = 0.8. Red 100 becomes 80, or with HighlightDepth 80+51 = 131.
            If m_ApplyDepth Then
                Dim dw As Single
                dw = 1.0! - CSng(m_DepthMapping.Data.R)
                dw = dw ^ DepthPower

                dw = 1.0! - DepthFactor * (1.0! - dw)

                ' With HighlightDepth, the part dw removes is added back as white, so deep samples
                ' fade toward white rather than black.
                If HighlightDepth Then
                    Dim dwx As Single = (1.0! - dw) * 255.0!
                    sampleRGB.Red = CByte(sampleRGB.Red * dw + dwx)
                    sampleRGB.Green = CByte(sampleRGB.Green * dw + dwx)
                    sampleRGB.Blue = CByte(sampleRGB.Blue * dw + dwx)
                Else
                    sampleRGB.Red = CByte(sampleRGB.Red * dw)
                    sampleRGB.Green = CByte(sampleRGB.Green * dw)
                    sampleRGB.Blue = CByte(sampleRGB.Blue * dw)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Treats m_3DMapping's value, set by Solidify, as a height sr. It optionally remaps sr
        ''' around a peak, bands it by Style3D, and uses its magnitude as the sine of the surface
        ''' slope to light the color with diffuse, specular and ambient terms.
        ''' </summary>
        Private Function CalculateSurfaceColor(ByRef p As SamplePoint,
                                               ByVal sampleRGB As ImageRGB) As ImageRGB
            Dim t As Double

            Dim sr As Double = m_3DMapping.Data.R

            ' Moves the height zero to peakArg while keeping -1 and 1 fixed. With Rounded or Edged
            ' and peakArg 0.5, sr 0.75 becomes 0.5, sr 0.25 becomes about -0.167, and sr -1 stays
            ' -1.
            If Peak <> OrbitTrapArray.PeakType.Center Then
                ' The same constant scales TrapAngle in all three places here, so a change to it
                ' must be made in each.
                Dim x As Double = p.TrapAngle * 9.587672516830327E-05
                Dim peakArg# = 0
                ' Any other peak type keeps peakArg at 0, which makes both remaps below leave sr
                ' unchanged. Wave sweeps peakArg between -PeakArgS and PeakArgS as the angle
                ' changes.
                Select Case Peak
                    Case OrbitTrapArray.PeakType.Constant
                        peakArg = PeakArgS

                    Case OrbitTrapArray.PeakType.Wave
                        peakArg = PeakArgS * Cos(PeakArgN * x)

                End Select

                Select Case Style3D
                    Case Style3DType.Rounded, Style3DType.Edged
                        t = sr - peakArg
                        If t < 0.0! Then
                            sr = t / (peakArg + 1.0)

                        ElseIf t > 0.0! Then
                            sr = t / (1.0 - peakArg)

                        Else
                            sr = 0.0!
                        End If

                    ' Everything within the peak threshold of zero becomes flat 0, and the rest is
                    ' stretched back out to ±1. With threshold 0.5, sr 0.3 becomes 0, 0.75 becomes
                    ' 0.5, and -1 stays -1.
                    Case Style3DType.DoubleEdged
                        Dim th As Double = Abs(peakArg)
                        Dim sh As Double = sr + th
                        Dim sl As Double = sr - th

                        If sh < 0 Then
                            sr = sh / (1.0 - th)

                        ElseIf sl > 0 Then
                            sr = sl / (1.0 - th)

                        Else
                            sr = 0.0!
                        End If
                End Select
            End If

            ' Rounded keeps sr as it is. Edged and DoubleEdged replace it with flat shadow levels
            ' joined by cosine blends.
            Select Case Style3D
                Case Style3DType.Rounded

                Case Style3DType.Edged
                    ' A cycling shadow recomputes both levels from the angle for each sample and
                    ' overwrites the fields Solidify set, so with nonzero cycles they hold the
                    ' last sample's values.
                    If 0 <> ShadowCycles Then
                        Dim x As Double = p.TrapAngle * 9.587672516830327E-05
                        Dim a As Double = Shadow * Cos(ShadowCycles * x)
                        m_InsideShadow = -(Sqrt((1.0! - a) * 0.5!))
                        m_OutsideShadow = Sqrt((1.0! + a) * 0.5!)
                    End If

                    ' The blend is continuous: sr -0.975 gives angle 0 and the inside level, and
                    ' sr -1 gives angle 1 and exactly -1.
                    If sr < -0.975 Then
                        ' take care of the 'discontinuity' created by OrbitTrap.TrapAngle
                        ' (see OrbitTrap.Add)

                        Dim angle As Double = (-0.975 - sr) / 0.025
                        Dim inSin As Double = 0.5 * (1.0! - Cos(angle * PI))
                        sr = m_InsideShadow + inSin * (-1 - m_InsideShadow)

                    ElseIf sr < -0.1 Then
                        ' Flat inside level between -0.975 and -0.1.
                        sr = m_InsideShadow

                    ElseIf sr < 0.1 Then
                        ' Crosses from the inside level to the outside level between -0.1 and 0.1.
                        ' The signed square root of the cosine steepens the middle, and sr 0 lands
                        ' at the midpoint; Shadow 0.5 gives about 0.183.
                        Dim angle As Double = (sr + 0.1) / 0.2
                        Dim inSin As Double = Cos(angle * PI)

                        If inSin < 0.0 Then
                            inSin = -(Abs(inSin) ^ 0.5)

                        Else
                            inSin = inSin ^ 0.5
                        End If

                        Dim outSin As Double = 0.5 * (1.0! - inSin)
                        sr = m_InsideShadow + outSin * (m_OutsideShadow - m_InsideShadow)

                    ElseIf sr < 0.975 Then
                        ' Flat outside level between 0.1 and 0.975.
                        sr = m_OutsideShadow

                    Else
                        ' Rises from the outside level at 0.975 to exactly 1 at sr 1.
                        Dim angle As Double = (sr - 1.0! + 0.025) / 0.025
                        Dim inSin As Double = 0.5 * (1.0! - Cos(angle * PI))
                        sr = m_OutsideShadow + inSin * (1.0 - m_OutsideShadow)
                    End If

                Case Style3DType.DoubleEdged
                    If 0 <> ShadowCycles Then
                        Dim x As Double = p.TrapAngle * 9.587672516830327E-05
                        Dim a As Double = Shadow * Cos(ShadowCycles * x)
                        m_InsideShadow = -(Sqrt((1.0! - a) * 0.5!))
                        m_OutsideShadow = Sqrt((1.0! + a) * 0.5!)
                    End If

                    ' Unlike Edged, the negative end also rises toward +1, so sr -1 gives 1.
                    If sr < -0.975 Then
                        Dim angle As Double = (-0.975 - sr) / 0.025
                        Dim inSin As Double = 0.5 * (1.0! - Cos(angle * PI))
                        sr = m_OutsideShadow + inSin * (1.0 - m_OutsideShadow)

                    ElseIf sr < -0.2 Then
                        ' Flat outside level between -0.975 and -0.2.
                        sr = m_OutsideShadow

                    ElseIf sr < 0.0! Then
                        ' Falls from the outside level at -0.2 to the inside level at 0; sr -0.1
                        ' lands at the midpoint.
                        Dim angle As Double = (sr + 0.2) / 0.2
                        Dim inSin As Double = Cos(angle * PI)

                        If inSin < 0.0 Then
                            inSin = -(Abs(inSin) ^ 0.5)

                        Else
                            inSin = inSin ^ 0.5
                        End If

                        Dim outSin As Double = 0.5 * (1.0! - inSin)
                        sr = m_OutsideShadow + outSin * (m_InsideShadow - m_OutsideShadow)

                    ElseIf sr = 0.0! Then
                        ' An exact zero takes the inside level, which the two blends approach from
                        ' either side.
                        sr = m_InsideShadow

                    ElseIf sr < 0.2 Then
                        ' Mirrors the branch above, rising from the inside level at 0 to the
                        ' outside level at 0.2.
                        Dim angle As Double = sr / 0.2
                        Dim inSin As Double = Cos(angle * PI)

                        If inSin < 0.0 Then
                            inSin = -(Abs(inSin) ^ 0.5)

                        Else
                            inSin = inSin ^ 0.5
                        End If

                        Dim outSin As Double = 0.5 * (1.0! - inSin)
                        sr = m_InsideShadow + outSin * (m_OutsideShadow - m_InsideShadow)

                    ElseIf sr < 0.975 Then
                        sr = m_OutsideShadow

                    Else
                        Dim angle As Double = (sr - 1.0! + 0.025) / 0.025
                        Dim inSin As Double = 0.5 * (1.0! - Cos(angle * PI))
                        sr = m_OutsideShadow + inSin * (1.0 - m_OutsideShadow)
                    End If
            End Select

            ' Only the magnitude is used from here on.
            If sr < 0.0! Then
                sr = -sr
            End If

            ' Flattens the slope; with Curvature 1.1, sr 0.866 becomes about 0.787.
            If Curvature <> 1.0! Then
                sr /= Curvature
            End If

            ' Common Illumination Models in Computer Graphics

            ' light bouncing straight back from the surface is assigned the maximum
            ' color/shade value; light bouncing perpendicular to the surface is
            ' assigned zero color (totally black).

            Dim ka As Double = 1.0
            ' Depth dimming from the height. sr 0.5 with DepthPower3D 1 and DepthFactor3D 0.8
            ' gives ka = 1-0.8*0.5 = 0.6.
            If ApplyDepth3D Then
                ka = 1.0! - sr
                ka = CSng(ka ^ DepthPower3D)
                ka = 1.0! - DepthFactor3D * (1.0! - ka)
            End If

            ' kd is the cosine matching the sine sr; sr 0.5 gives kd 0.866 and a1 = 0.866*220/255,
            ' about 0.747.
            Dim kd As Double = Sqrt(1.0 - sr * sr)
            Dim a1 As Double = ka * kd * LightIntensity / 255.0!

            'specular reflection coefficient
            'compute a specular reflection coefficient to use brighter colors at edges of peaks

            Dim cos2A As Double = 2.0! * kd * kd - 1.0!

            ' cos2A is the double-angle cosine 2 * kd^2 - 1, ranging from -1 at kd 0 to 1 at kd 1.
            ' An odd SpecularN makes the flare negative where cos2A is. With kd 1, SpecularK 0.1 and
            ' LightIntensity 220, the flare is 22.
            Dim flare As Double = SpecularK * cos2A ^ SpecularN * LightIntensity

            ' With sr 0.5, cos2A is 0.5 and 0.5^50 makes the flare negligible, so red 200 becomes
            ' 149.4+20, stored as 169. With sr 0, red 200 becomes 172.5+22+20, stored as 215.
            Dim r As Double = sampleRGB.Red * a1 + flare + AmbientLight
            Dim g As Double = sampleRGB.Green * a1 + flare + AmbientLight
            Dim b As Double = sampleRGB.Blue * a1 + flare + AmbientLight

            ' Each channel is clamped to 0..255 before the byte conversion.
            If r < 0.0! Then r = 0.0!
            If g < 0.0! Then g = 0.0!
            If b < 0.0! Then b = 0.0!
            If r > 255.0! Then
                r = 255.0!
            End If

            If g > 255.0! Then
                g = 255.0!
            End If

            If b > 255.0! Then
                b = 255.0!
            End If

            ' The clamps above keep CByte from throwing OverflowException.
            sampleRGB.Red = CByte(r)
            sampleRGB.Green = CByte(g)
            sampleRGB.Blue = CByte(b)

            Return sampleRGB
        End Function

#End Region


#Region "IProcessingInstructionsOwner Members"

        ''' <summary>
        ''' Identifies the owner kind to the processing instructions; name combines this with the
        ''' title, for example "OrbitTrapController 'My Controller'".
        ''' </summary>
        Private Function type() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type

            Return ProcessingInstructions.OwnerType.OrbitTrapController
        End Function


        Private Function name() As String Implements IProcessingInstructionsOwner.Name

            Return type().ToString & " '" & Title & "'"
        End Function


        ''' <summary>
        ''' The owner data is the controller itself.
        ''' </summary>
        Private Function data() As Object Implements IProcessingInstructionsOwner.Data

            Return Me
        End Function

        Private Function helpPath() As String Implements IProcessingInstructionsOwner.HelpPath
            Return ""
        End Function

#End Region


#Region "Parameters"

        ''' <summary>
        ''' Identity of the controller. Equals compares it first, Copy and Clone keep it, and
        ''' CreateObject and ResetObjectId replace it with a new Guid.
        ''' </summary>
        Public Id As Guid
        Public Title As String
        Public OpacityFactor As Single = Default_OpacityFactor
        Public OpacityMin As Single = Default_OpacityMin
        Public OpacityMax As Single = Default_OpacityMax
        Public OpacityDecay As Single = Default_OpacityDecay

        ''' <summary>
        ''' Owned by the controller and never reassigned; Copy and Load fill the existing objects.
        ''' </summary>
        Public GradientArray As New GradientArray()

        Public TextureArray As New TextureArray()

        ''' <summary>
        ''' Created in each constructor through m_ControllerEx, so it is set from construction on.
        ''' </summary>
        Public Instructions As ProcessingInstructions

        Public ColorSpace As ColorSpaceMap = Default_ColorSpace
        ''' <summary>
        ''' HueAdjustment is in degrees; SaturationAdjustment and LightnessAdjustment are
        ''' percentages that Solidify divides by 100.
        ''' </summary>
        Public HueAdjustment As Integer = Default_HueAdjustment
        Public SaturationAdjustment As Integer = Default_SaturationAdjustment
        Public LightnessAdjustment As Integer = Default_LightnessAdjustment
        Public ContrastAdjustment As Single = Default_ContrastAdjustment
        Public ContrastAdjustmentCenter As Single = Default_ContrastAdjustmentCenter
        ''' <summary>
        ''' BrightnessCorrection is a fraction of 255; ContrastCenter is a fraction of 255 as well.
        ''' </summary>
        Public BrightnessCorrection! = Default_BrightnessCorrection
        Public ContrastCorrection! = Default_ContrastCorrection
        Public ContrastCenter! = Default_ContrastCenter
        Public ContrastLuminance As Boolean = Default_ContrastLuminance
        Public GammaCorrection! = Default_GammaCorrection

        Public Apply3D As Boolean = Default_Apply3D
        Public Map3D As Map3DType = Default_Map3D
        Public LightIntensity As Integer = Default_LightIntensity
        Public AmbientLight As Integer = Default_AmbientLight
        Public SpecularK As Single = Default_SpecularK
        Public SpecularN As Integer = Default_SpecularN
        Public Curvature As Single = Default_Curvature
        Public Style3D As Style3DType = Default_Style3D
        ''' <summary>
        ''' The shadow formulas take square roots of (1-Shadow)/2 and (1+Shadow)/2, which are real
        ''' only for Shadow within -1..1.
        ''' </summary>
        Public Shadow! = Default_Shadow
        Public ShadowCycles As Integer = Default_ShadowCycles
        Public Peak As OrbitTrapArray.PeakType = Default_Peak
        Public PeakArgS As Single = Default_PeakArgS
        Public PeakArgN As Integer = Default_PeakArgN
        Public ApplyDepth3D As Boolean = Default_ApplyDepth3D
        Public DepthPower3D As Single = Default_DepthPower3D
        Public DepthFactor3D As Single = Default_DepthFactor3D

        ''' <summary>
        ''' Used in rendering only when the trap directive is TrapFirstPoint.
        ''' </summary>
        Public ApplyDepth As Boolean = Default_ApplyDepth
        Public DepthPower! = Default_DepthPower
        Public DepthFactor! = Default_DepthFactor
        Public HighlightDepth As Boolean = Default_HighlightDepth

#End Region


#Region "Local Data"

        ''' <summary>
        ''' Created per controller by its field initializer, before either constructor body runs. It
        ''' creates, compiles and evaluates this controller's instructions.
        ''' </summary>
        Private m_ControllerEx As New OrbitTrapControllerEx

        ''' <summary>
        ''' Set only by Solidify; these three are unset until it runs.
        ''' </summary>
        Private m_Fractal As Fractal
        Private m_Classic As Classic
        Private m_OrbitTrap As OrbitTrap

        ''' <summary>
        ''' Flags and fractions computed by Solidify so GetColor can skip inactive stages.
        ''' </summary>
        Private m_ScaleOpacityRequired As Boolean
        Private m_ColorSpaceAdjustmentRequired As Boolean
        Private m_HueAdjustment!
        Private m_SaturationAdjustment!
        Private m_LightnessAdjustment!
        Private m_CorrectionRequired As Boolean
        ''' <summary>
        ''' 256-entry level tables indexed by a channel byte, each filled by Solidify only while its
        ''' correction is active.
        ''' </summary>
        Private m_Brightness(255) As Byte
        Private m_Contrast(255) As Byte
        Private m_Gamma(255) As Byte
        ''' <summary>
        ''' Inside level, never positive, and outside level, never negative. Solidify sets them for
        ''' a constant shadow; CalculateSurfaceColor sets them for each sample when ShadowCycles is
        ''' nonzero.
        ''' </summary>
        Private m_InsideShadow As Double
        Private m_OutsideShadow As Double
        Private m_ApplyDepth As Boolean
        ''' <summary>
        ''' Operand symbols resolved by Solidify after a successful compile; GetColor and
        ''' CalculateSurfaceColor read their Data.R for each sample.
        ''' </summary>
        Private m_DepthMapping As ComplexExpr.ComplexSymbol
        Private m_3DMapping As ComplexExpr.ComplexSymbol


        ' build-time only 
        Private m_IsValid As Boolean

#End Region

    End Class
End Namespace
