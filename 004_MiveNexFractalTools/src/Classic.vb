' Holds the classic coloring settings for a Fractal: an outside normalizer, an inside normalizer,
' a master controller and a controller array. Load and Save read and write these four parts in one
' fixed order under a "Classic" XML element. Copy, Equals and Clone work on the same four parts,
' and the three *Required functions tell a caller which pipeline stage to rerun after a change.
' Solidify must be called with NormalizeData before MapToImage, because only NormalizeData stores
' the Fractal that later steps and NormalizedMagnitude read. A nested node class adds this object
' to the properties editor tree.
Imports MiveNex.ImageTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities


Imports System.Runtime.CompilerServices


Namespace MiveNex.FractalTools


Public Class Classic
    Implements ICloneable

    Public ClassicOutsideNormalizer As New ClassicNormalizer()
    ''' <summary>
    ''' Solidify passes this normalizer's Descriptor(1) to the outside normalizer, so the two stay
    ''' linked.
    ''' </summary>
    Public ClassicInsideNormalizer As New _
        SampleDataNormalizer("Continuous Potential Magnitude", _
            SampleDataNormalizer.SamplePointMember.Magnitude, False, False)
    Public MasterController As New _
        ClassicMasterController(ClassicMasterControllerArray.BuiltInControllers()(0))
    Public ControllerArray As New _
        ClassicControllerArray(ClassicControllerArray.BuiltInControllers()(0))

    Public Const ElementName As String = "Classic"

    ''' <summary>
    ''' Set only in the MapToImage step, and only when controllers are active. It holds the first
    ''' controller when the master controller is the default one, and Nothing otherwise.
    ''' </summary>
    Friend Controller0 As ClassicController

    ''' <summary>
    ''' The reader must be positioned on the Classic element. Each Read call moves past the part
    ''' just loaded, so the order here must match the order Save writes.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
        With xtr
            If .IsElement(ElementName) Then
                .Read()
                ClassicOutsideNormalizer.Load(xtr)
                .Read()
                ClassicInsideNormalizer.Load(xtr)
                .Read()

                MasterController.Load(xtr, True)
                .Read()
                ControllerArray.Load(xtr, True)
                .Read()

            Else

                ' Any other element stops loading, and no part of this object is changed.
                Throw New Exception("bad file format")

            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes the parts in the order Load expects them.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
        With xtw
            .WriteStartElement(ElementName)

            ClassicOutsideNormalizer.Save(xtw)
            ClassicInsideNormalizer.Save(xtw)
            MasterController.Save(xtw, True)
            ControllerArray.Save(xtw, True)

            .WriteEndElement()
        End With
    End Sub

    Public Sub Copy(ByVal source As Classic)
        ClassicOutsideNormalizer.Copy(source.ClassicOutsideNormalizer)
        ClassicInsideNormalizer.Copy(source.ClassicInsideNormalizer)
        ControllerArray.Copy(source.ControllerArray)
        MasterController.Copy(source.MasterController, True)
    End Sub

    ''' <summary>
    ''' Stops at the first part that differs. This is an overload taking a Classic, so Object.Equals
    ''' is not overridden.
    ''' </summary>
    Public Function Equals(ByVal target As Classic) As Boolean
        If Not ClassicOutsideNormalizer.Equals(target.ClassicOutsideNormalizer) OrElse _
           Not ClassicInsideNormalizer.Equals(target.ClassicInsideNormalizer) OrElse _
           Not ControllerArray.Equals(target.ControllerArray) OrElse _
           Not MasterController.Equals(target.MasterController, True) Then
            Equals = False
            Exit Function
        End If

        Equals = True
    End Function

    ''' <summary>
    ''' Starts from a new object with built-in defaults and then copies every part from Me over
    ''' them.
    ''' </summary>
    Public Function Clone() As Classic
        Clone = New Classic()
        Clone.Copy(Me)
    End Function

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Nothing in these settings affects sample generation, so the result is False for any target.
    ''' </summary>
    Public Function SampleGenerationRequired( _
        ByVal target As Classic) As Boolean
        SampleGenerationRequired = False
    End Function

    ''' <summary>
    ''' Only the two normalizers decide this. Differences in the controllers are reported by
    ''' MapToImageRequired.
    ''' </summary>
    Public Function NormalizationRequired( _
        ByVal target As Classic) As Boolean

        If ClassicOutsideNormalizer.Equals(target.ClassicOutsideNormalizer) AndAlso _
           ClassicInsideNormalizer.Equals(target.ClassicInsideNormalizer) Then
            NormalizationRequired = False
        Else
            NormalizationRequired = True
        End If
    End Function

    Public Function MapToImageRequired( _
        ByVal target As Classic) As Boolean
        If MasterController.Equals(target.MasterController, True) AndAlso _
           ControllerArray.Equals(target.ControllerArray) Then
            MapToImageRequired = False
        Else
            MapToImageRequired = True
        End If
    End Function

    Public Sub SyncProperties(ByVal f As Fractal)
        If f.ClassicProcessing = Fractal.ProcessingMode.ActivateControllers Then
            ControllerArray.SyncProperties(f)
            MasterController.SyncProperties(f)
        End If
    End Sub

    Public Sub Solidify(ByVal f As Fractal, ByVal processingStep As Fractal.ProcessingStep)
        Select Case processingStep
            Case Fractal.ProcessingStep.NormalizeData
                ' This is the only place m_Fractal is set. The MapToImage branch and
                ' NormalizedMagnitude both depend on this step having run first.
                m_Fractal = f
                ClassicOutsideNormalizer.Solidify( _
                    m_Fractal, _
                    ClassicInsideNormalizer.Descriptor(1))
                ClassicInsideNormalizer.Solidify( _
                    m_Fractal)
            Case Fractal.ProcessingStep.MapToImage
                If m_Fractal.ClassicProcessing = Fractal.ProcessingMode.ActivateControllers Then
                    ControllerArray.Solidify(m_Fractal)
                    MasterController.Solidify(m_Fractal)
                    ' With the default master controller, the first controller of the array is
                    ' cached in Controller0.
                    If MasterController.IsDefaultController() Then
                        Controller0 = ControllerArray.Controller(0)
                    Else
                        Controller0 = Nothing
                    End If
                End If
        End Select

    End Sub

    Private m_Fractal As Fractal

    Public Function OrbitTransformationRequired() As Boolean
        Return False
    End Function

    Public Function TriangleMetricRequired() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns 0 until NormalizeData has run, or when processing mode is None. Otherwise dwell
    ''' picks the normalizer: with MaxDwell 100, a dwell of 100 uses the outside normalizer and a
    ''' dwell of 101 uses the inside one.
    ''' </summary>
    Public Function NormalizedMagnitude(ByRef p As SamplePoint) As Double

        If m_Fractal Is Nothing OrElse _
            m_Fractal.ClassicProcessing = Fractal.ProcessingMode.None Then
            NormalizedMagnitude = 0
            Exit Function
        End If

        If p.Dwell <= m_Fractal.MaxDwell Then
            NormalizedMagnitude = ClassicOutsideNormalizer.Value(p)
        Else
            NormalizedMagnitude = ClassicInsideNormalizer.Value(p)
        End If

    End Function

    Friend Class ClassicEditorNode
        Implements IPropertiesEditorNode

        Private m_Fractal As Fractal
        Private m_Classic As Classic

        Public Sub New(ByVal f As Fractal)
            m_Fractal = f
            m_Classic = m_Fractal.Classic
        End Sub

        ''' <summary>
        ''' The controller array node is added only when controllers are active. Otherwise the node
        ''' has no children.
        ''' </summary>
        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children

            Dim list As New System.Collections.ArrayList

            If m_Fractal.ClassicProcessing = Fractal.ProcessingMode.ActivateControllers Then
                list.Add( _
                        New ClassicControllerArray.ClassicControllerArrayEditorNode( _
                        m_Fractal, m_Classic))
            End If

            Return CommonTools.EditorNodeArray(list)

        End Function

        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor

            Return New ClassicEditor(container, Label(), m_Classic)

        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return Classic.ElementName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\class.htm"
        End Function


        ''' <summary>
        ''' Disposing the editor's control releases the ClassicEditor that CreateEditor built.
        ''' </summary>
        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            editor.Control().Dispose()
        End Sub

    End Class

End Class

End Namespace
