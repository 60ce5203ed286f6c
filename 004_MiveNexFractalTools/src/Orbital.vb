' Holds the settings of an orbital, IFS or strange-attractor fractal, grouped by the processing
' stage that uses them: sample generation (source point, orbit variation, symmetry and two
' transformation arrays), normalization (four normalizers), mapping to image (master controller
' and controller array), and image processing (smoothing normalizer and adaptive smoothing). Load
' and Save stream these settings inside one "Orbital" XML element in a fixed order. Copy, Equals
' and the four Required methods compare or transfer the same thirteen settings, each Required
' method covering one stage. Solidify is called once per processing step, and the later steps use
' the fractal stored by the GenerateSamples step. Two nested classes build the property-editor
' tree.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Public Class Orbital

    Implements ICloneable

#Region " Classes "

    'This property editing class is used to expose fractal orbital
    'related properties to UI editing.

    Friend Class OrbitalEditorNode
        Implements IPropertiesEditorNode

        ''' <summary>
        ''' The fractal is kept as well as its orbital because the equation, transformation and
        ''' controller child nodes and the editor are built from it.
        ''' </summary>
        Private m_Fractal As Fractal
        Private m_Orbital As Orbital

        Public Sub New(ByVal fractal As Fractal)
            m_Fractal = fractal
            ' The Orbital is read from the fractal once, so the child nodes use whichever instance
            ' the property returned when this node was built.
            m_Orbital = m_Fractal.Orbital
        End Sub

        ''' <summary>
        ''' The order of Add calls is the order of children in the editor tree. OrbitVariation and
        ''' SmoothingNormalizer get no node here.
        ''' </summary>
        Private Function IPropertiesEditorNode_Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Dim children As New ArrayList
            children.Add(New OrbitalEquation.OrbitalEquationEditorNode(m_Fractal, m_Fractal.OrbitalEquation))
            children.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_Orbital.TransformationArray1, "Transformation 1"))
            children.Add(New Transformation.TransformationEditorNode(m_Fractal, m_Orbital.SymmetryTransformation, "Symmetry Transformation"))
            children.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_Orbital.TransformationArray2, "Transformation 2"))
            ' The normalization node gets the four stage-two normalizers in the same order
            ' ActiveNormalizers returns them. SmoothingNormalizer is left out.
            children.Add(New OrbitalNormalizationArrayEditorNode(m_Orbital, New OrbitalSampleNormalizer() {m_Orbital.CountNormalizer, m_Orbital.SpeedNormalizer, m_Orbital.AccelerationNormalizer, m_Orbital.AttractorIndexNormalizer}))
            children.Add(New OrbitalControllerArray.OrbitalControllerArrayEditorNode(m_Fractal, m_Orbital))
            children.Add(New AdaptiveSmoothing.AdaptiveSmoothingEditorNode(m_Orbital))
            Return CommonTools.EditorNodeArray(children)
        End Function

        Private Function IPropertiesEditorNode_CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            ' The node's own label is passed so the editor title matches the tree text.
            Return New OrbitalEditor(container, Label(), m_Fractal)
        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return "Orbital / IFS / Strange Attractor"
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\orb.htm"
        End Function

        ''' <summary>
        ''' The node keeps no reference to the editors it creates, so each editor from CreateEditor
        ''' must come back through here for its control to be disposed.
        ''' </summary>
        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            editor.Control.Dispose()
        End Sub
    End Class

    'This property editing class is used to expose Normalization array related
    'properties to UI editing.

    Friend Class OrbitalNormalizationArrayEditorNode
        Implements IPropertiesEditorNode

        Private m_Orbital As Orbital
        Private m_Normalizers As OrbitalSampleNormalizer()

        Public Sub New(ByVal orbital As Orbital, ByVal normalizers As OrbitalSampleNormalizer())
            m_Orbital = orbital
            m_Normalizers = normalizers
        End Sub

        Private Function IPropertiesEditorNode_Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            ' Nothing is returned as the children list, making this a leaf in the editor tree.
            Return Nothing
        End Function

        Private Function IPropertiesEditorNode_CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            ' Unlike OrbitalEditorNode, this node does not pass the container to its editor.
            Return New OrbitalNormalizationArrayEditor(Label(), m_Orbital, m_Normalizers)
        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return "Normalization"
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\norm.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            editor.Control.Dispose()
        End Sub
    End Class

#End Region

#Region " Parameters "

    ''' <summary>
    ''' Selects the value that sample generation takes as each point's source. Solidify turns it
    ''' into the two Friend flags.
    ''' </summary>
    Public Enum PointType
        OrbitPoint
        OrbitTransformationPoint
        TriangleMetricPoint
    End Enum

    ''' <summary>
    ''' The static local is filled on the first call, and that same array is returned afterwards, so
    ''' all callers share it. Index i describes the enum value with ordinal i, for example 2 is
    ''' "Triangle Metric Point".
    ''' </summary>
    Public Shared Function PointTypeDescriptors() As String()
        Static descriptors As String()
        If descriptors Is Nothing Then
            descriptors = New String() {"Orbit Point", "Orbit Transformation Point", "Triangle Metric Point"}
        End If
        Return descriptors
    End Function
#End Region

#Region " Public Values "

    Const Default_SourcePoint As PointType = PointType.OrbitPoint

    Public SourcePoint As PointType = Default_SourcePoint
    ''' <summary>
    ''' Each transformation array starts from the first built-in transformation, and the symmetry
    ''' transformation starts from the first built-in symmetry.
    ''' </summary>
    Public OrbitVariation As New TransformationArray(Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations()(0))
    Public SymmetryTransformation As New Transformation(Transformation.TransformationType.Symmetry, TransformationArray.BuiltInSymmetryTransformations()(0))
    Public TransformationArray1 As New TransformationArray(Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations()(0))
    Public TransformationArray2 As New TransformationArray(Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations()(0))
    Public AttractorIndexNormalizer As New OrbitalSampleNormalizer("Orbit Point Attractor Index", OrbitalSampleNormalizer.OrbitalSampleMember.AttractorIndex)
    Public CountNormalizer As New OrbitalSampleNormalizer("Orbit Point Count", OrbitalSampleNormalizer.OrbitalSampleMember.Count)
    Public SpeedNormalizer As New OrbitalSampleNormalizer("Orbit Point Speed", OrbitalSampleNormalizer.OrbitalSampleMember.Speed)
    Public AccelerationNormalizer As New OrbitalSampleNormalizer("Orbit Point Acceleration", OrbitalSampleNormalizer.OrbitalSampleMember.Acceleration)
    ''' <summary>
    ''' Reads the same sample member as CountNormalizer but is a separate instance, used only in the
    ''' ProcessImage step. The constructor turns histogram equalization on for it.
    ''' </summary>
    Public SmoothingNormalizer As New OrbitalSampleNormalizer("Orbit Point Count", OrbitalSampleNormalizer.OrbitalSampleMember.Count)
    Public AdaptiveSmoothing As New AdaptiveSmoothing
    Public MasterController As New OrbitalMasterController(OrbitalMasterControllerArray.BuiltInControllers()(0))
    Public ControllerArray As New OrbitalControllerArray(OrbitalControllerArray.BuiltInControllers()(0))

    Public Const ElementName As String = "Orbital"

#End Region

#Region " Internal Values "

    ''' <summary>
    ''' Set in the MapToImage step: the first controller of ControllerArray when the master
    ''' controller is the default one, otherwise Nothing.
    ''' </summary>
    Friend Controller0 As OrbitalController

    ''' <summary>
    ''' These flags are set from SourcePoint in the GenerateSamples step, so at most one of them is
    ''' True. Both stay False until then.
    ''' </summary>
    Friend OrbitTransformationRequired As Boolean
    Friend TriangleMetricRequired As Boolean

#End Region

    Public Sub New()
        SmoothingNormalizer.Descriptor.ApplyHistogramEqualization = True
    End Sub

#Region " Public Methods "

    ''' <summary>
    ''' Expects the reader to be positioned on the Orbital element. Reads the SourcePoint attribute,
    ''' using OrbitPoint when it is absent, then loads each child in exactly the order Save writes
    ''' them, with a Read before each one. Changing the order here or in Save breaks files written
    ''' by the other. Any other element raises a plain Exception.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            SourcePoint = CType(xtr.LoadAttribute("SourcePoint", GetType(PointType), PointType.OrbitPoint), PointType)
            xtr.Read()
            OrbitVariation.Load(xtr, True)
            xtr.Read()
            OrbitalOrbitTransform.Load(xtr)
            xtr.Read()
            SymmetryTransformation.Load(xtr, True)
            xtr.Read()
            TransformationArray1.Load(xtr, True)
            xtr.Read()
            TransformationArray2.Load(xtr, True)
            xtr.Read()
            AttractorIndexNormalizer.Load(xtr)
            xtr.Read()
            CountNormalizer.Load(xtr)
            xtr.Read()
            SpeedNormalizer.Load(xtr)
            xtr.Read()
            AccelerationNormalizer.Load(xtr)
            xtr.Read()
            SmoothingNormalizer.Load(xtr)
            xtr.Read()
            AdaptiveSmoothing.Load(xtr)
            xtr.Read()
            MasterController.Load(xtr, True)
            xtr.Read()
            ControllerArray.Load(xtr, True)
            xtr.Read()
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    Friend Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        ' OrbitPoint is given as the attribute's default, the same default Load uses.
        xtw.SaveAttribute("SourcePoint", SourcePoint.ToString, PointType.OrbitPoint.ToString)
        OrbitVariation.Save(xtw, True)
        OrbitalOrbitTransform.Save(xtw)
        SymmetryTransformation.Save(xtw, True)
        TransformationArray1.Save(xtw, True)
        TransformationArray2.Save(xtw, True)
        AttractorIndexNormalizer.Save(xtw)
        CountNormalizer.Save(xtw)
        SpeedNormalizer.Save(xtw)
        AccelerationNormalizer.Save(xtw)
        SmoothingNormalizer.Save(xtw)
        AdaptiveSmoothing.Save(xtw)
        MasterController.Save(xtw, True)
        ControllerArray.Save(xtw, True)
        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The existing member objects are kept, and each one copies from the source. References taken
    ''' earlier, such as those held by editor nodes, therefore still point at this Orbital's
    ''' members. Controller0, the two flags and the stored fractal are not copied.
    ''' </summary>
    Public Sub Copy(ByVal source As Orbital)
        SourcePoint = source.SourcePoint
        AttractorIndexNormalizer.Copy(source.AttractorIndexNormalizer)
        CountNormalizer.Copy(source.CountNormalizer)
        SpeedNormalizer.Copy(source.SpeedNormalizer)
        AccelerationNormalizer.Copy(source.AccelerationNormalizer)
        SmoothingNormalizer.Copy(source.SmoothingNormalizer)
        AdaptiveSmoothing.Copy(source.AdaptiveSmoothing)
        ControllerArray.Copy(source.ControllerArray)
        MasterController.Copy(source.MasterController, True)
        OrbitVariation.Copy(source.OrbitVariation)
        SymmetryTransformation.Copy(source.SymmetryTransformation, True)
        TransformationArray1.Copy(source.TransformationArray1)
        TransformationArray2.Copy(source.TransformationArray2)
    End Sub

    ''' <summary>
    ''' This overload does not override Object.Equals, so it is chosen only when the argument is
    ''' typed as Orbital. OrElse stops at the first difference. A Nothing target throws when
    ''' target.SourcePoint is read.
    ''' </summary>
    Public Function Equals(ByVal target As Orbital) As Boolean

        If SourcePoint <> target.SourcePoint OrElse _
        Not AttractorIndexNormalizer.Equals(target.AttractorIndexNormalizer) OrElse _
        Not CountNormalizer.Equals(target.CountNormalizer) OrElse _
        Not SpeedNormalizer.Equals(target.SpeedNormalizer) OrElse _
        Not AccelerationNormalizer.Equals(target.AccelerationNormalizer) OrElse _
        Not SmoothingNormalizer.Equals(target.SmoothingNormalizer) OrElse _
        Not AdaptiveSmoothing.Equals(target.AdaptiveSmoothing) OrElse _
        Not ControllerArray.Equals(target.ControllerArray) OrElse _
        Not MasterController.Equals(target.MasterController, True) OrElse _
        Not OrbitVariation.Equals(target.OrbitVariation) OrElse _
        Not SymmetryTransformation.Equals(target.SymmetryTransformation, True) OrElse _
        Not TransformationArray1.Equals(target.TransformationArray1) OrElse _
        Not TransformationArray2.Equals(target.TransformationArray2) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The four Required methods split the thirteen settings that Equals compares: five here, four
    ''' in NormalizationRequired, and two each in MapToImageRequired and ImageProcessingRequired.
    ''' For example, if only SpeedNormalizer differs, only NormalizationRequired returns True.
    ''' </summary>
    Public Function SampleGenerationRequired(ByVal target As Orbital) As Boolean
        If (SourcePoint <> target.SourcePoint) OrElse _
        Not OrbitVariation.Equals(target.OrbitVariation) OrElse _
        Not SymmetryTransformation.Equals(target.SymmetryTransformation, True) OrElse _
        Not TransformationArray1.Equals(target.TransformationArray1) OrElse _
        Not TransformationArray2.Equals(target.TransformationArray2) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' SmoothingNormalizer is not compared here; it belongs to ImageProcessingRequired.
    ''' </summary>
    Public Function NormalizationRequired(ByVal target As Orbital) As Boolean
        If Not AttractorIndexNormalizer.Equals(target.AttractorIndexNormalizer) OrElse _
         Not CountNormalizer.Equals(target.CountNormalizer) OrElse _
         Not SpeedNormalizer.Equals(target.SpeedNormalizer) OrElse _
         Not AccelerationNormalizer.Equals(target.AccelerationNormalizer) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Only the controllers matter for this stage.
    ''' </summary>
    Public Function MapToImageRequired(ByVal target As Orbital) As Boolean
        If Not MasterController.Equals(target.MasterController, True) OrElse _
        Not ControllerArray.Equals(target.ControllerArray) Then Return True

        Return False
    End Function

    Public Function ImageProcessingRequired(ByVal target As Orbital) As Boolean
        If Not SmoothingNormalizer.Equals(target.SmoothingNormalizer) OrElse _
        Not AdaptiveSmoothing.Equals(target.AdaptiveSmoothing) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Starts from a new default Orbital, so the constructor's histogram-equalization setting is
    ''' applied and then overwritten by Copy. The clone is unsolidified: Controller0 is Nothing and
    ''' the flags are False.
    ''' </summary>
    Public Function Clone() As Orbital
        Clone = New Orbital
        Clone.Copy(Me)
    End Function

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function


    ''' <summary>
    ''' Passes the fractal to the transformation and controller members only. The normalizers and
    ''' smoothing settings are not synced.
    ''' </summary>
    Public Sub SyncProperties(ByVal f As Fractal)
        OrbitVariation.SyncProperties(f)
        SymmetryTransformation.SyncProperties(f)
        TransformationArray1.SyncProperties(f)
        TransformationArray2.SyncProperties(f)
        ControllerArray.SyncProperties(f)
        MasterController.SyncProperties(f)
    End Sub

    ''' <summary>
    ''' Each call handles one processing step. Only the GenerateSamples case stores the fractal, and
    ''' the other cases solidify against that stored fractal, not the argument. That step must
    ''' therefore run first, or they receive Nothing.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal, ByVal processingStep As Fractal.ProcessingStep)
        Select Case processingStep
            Case Fractal.ProcessingStep.GenerateSamples
                m_Fractal = f
                OrbitVariation.Solidify(m_Fractal, True)
                SymmetryTransformation.Solidify(m_Fractal)
                TransformationArray1.Solidify(m_Fractal, False)
                TransformationArray2.Solidify(m_Fractal, False)

                ' The flags are recomputed on every sample generation, so a SourcePoint change
                ' made since the last run takes effect here.
                OrbitTransformationRequired = (SourcePoint = PointType.OrbitTransformationPoint)
                TriangleMetricRequired = (SourcePoint = PointType.TriangleMetricPoint)

            Case Fractal.ProcessingStep.NormalizeData
                AttractorIndexNormalizer.Solidify(m_Fractal)
                CountNormalizer.Solidify(m_Fractal)
                SpeedNormalizer.Solidify(m_Fractal)
                AccelerationNormalizer.Solidify(m_Fractal)

            Case Fractal.ProcessingStep.MapToImage
                ControllerArray.Solidify(m_Fractal)
                MasterController.Solidify(m_Fractal)

                ' Caches the first controller when the master controller is the default one.
                ' Otherwise Controller0 is Nothing, so code reading it must handle that case.
                If MasterController.IsDefaultController Then
                    Controller0 = ControllerArray.Controller(0)
                Else
                    Controller0 = Nothing
                End If

            Case Fractal.ProcessingStep.ProcessImage
                SmoothingNormalizer.Solidify(m_Fractal)
                AdaptiveSmoothing.Solidify(m_Fractal)

        End Select
    End Sub

    ''' <summary>
    ''' The buffer holds sixteen entries and is trimmed to the number filled. With four entries, i
    ''' ends at 4 and ReDim leaves s(0) to s(3), in the order Count, Speed, Acceleration,
    ''' AttractorIndex.
    ''' </summary>
    Public Function ActiveNormalizers() As OrbitalSampleNormalizer()
        Dim s(15) As OrbitalSampleNormalizer
        Dim i As Integer = 0
        s(i) = CountNormalizer : i += 1
        s(i) = SpeedNormalizer : i += 1
        s(i) = AccelerationNormalizer : i += 1
        s(i) = AttractorIndexNormalizer : i += 1
        ReDim Preserve s(i - 1)
        Return s
    End Function

    ''' <summary>
    ''' Runs each active normalizer in turn and reports progress after each one. With four
    ''' normalizers, Update receives 0.25, 0.5, 0.75 and 1.0, because VB's / operator divides as
    ''' floating point.
    ''' </summary>
    Public Sub Normalize(ByVal controller As ITaskController)

        controller.Start("Normalizing data")

        Dim Sampled As OrbitalSampleNormalizer() = ActiveNormalizers()
        Dim Sample_count As Integer

        Dim k As Integer

        Sample_count = Sampled.Length

        For k = 0 To Sample_count - 1
            Sampled(k).Normalize(controller)
            controller.Update((k + 1) / Sample_count)
        Next

        controller.Finish()

    End Sub

#End Region

#Region " Internal Values "

    ''' <summary>
    ''' Kept for the editor only; it is not loaded, saved, copied or compared.
    ''' </summary>
    Friend CurrentNormalizerSelection As Integer = 0  'this member is UI 

    ''' <summary>
    ''' Set only in the GenerateSamples case of Solidify, and used by the later cases.
    ''' </summary>
    Private m_Fractal As Fractal

#End Region

End Class

End Namespace
