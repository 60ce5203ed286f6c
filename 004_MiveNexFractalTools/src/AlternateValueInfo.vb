' Computes one of a sample point's two alternate outputs (a Single value, a Short angle and a
' Short index) from the fractal's stored orbit, using the algorithm chosen by Mapping, and holds
' the settings each algorithm needs. Load and Save stream only the child elements the current
' Mapping uses, and both must keep the same order. Solidify with GenerateSamples must run before
' ProcessOrbit: it captures the fractal, binds the parameter symbols that ProcessOrbit reads for
' every point, and prepares the mapping's helpers. The NormalizeData step then solidifies the two
' normalizers against that captured fractal. ProcessOrbit writes its three results into the
' Alternate1 or Alternate2 fields of the sample point, a choice fixed in the constructor.
Imports System.Math
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools

''' <summary>
''' Each instance is tied to one alternate slot when it is constructed; Copy and Equals never touch
''' that choice, so copying between the two slots leaves each one writing to its own fields.
''' </summary>
Public Class AlternateValueInfo

    ''' <summary>
    ''' Selects which trap field ProcessOrbit puts in the index output for the OrbitTrap mapping.
    ''' The value arrives as a number from the AlternateIndexMapping symbol, so member order is part
    ''' of the parameter format.
    ''' </summary>
    Private Enum AlternateIndexMap As Integer
        CombinedIndex = 0
        TrapIndex = 1
        TrapDelta = 2
        TrapDwell = 3
    End Enum

    Public Enum TrappedPointValueType As Integer
        Angle
        AngleBounce
    End Enum

    ''' <summary>
    ''' Statistic that the OrbitTrapStatistic mapping applies over the fractal's trapped entries. It
    ''' is chosen by the numeric value of the TrapValueStatistic symbol, so reordering members
    ''' changes what existing parameters select.
    ''' </summary>
    Private Enum TrapValueStatisticType As Integer
        MinimumValue
        MaximumValue
        Sum
        InvertedSum
        ExponentialSum
        Product
        InvertedProduct
        ArithmeticMean
        GeometricMean
        QuadraticMean
        AlternatingAverage1
        AlternatingAverage2
        ValueAtMinimumTrapValue
        ValueAtMaximumTrapValue
        ValueAtMinimumDwell
        ValueAtMaximumDwell
    End Enum

    ''' <summary>
    ''' Chooses how each trapped entry becomes a number before the statistic is applied: absolute
    ''' trap value, wrapped trap angle, bounced trap angle, or dwell scaled by the fractal's
    ''' orbit-trap dwell range.
    ''' </summary>
    Private Enum TrapValueType As Integer
        TrapValue
        TrapAngle
        TrapAngleBounce
        TrapDwell
    End Enum

    ''' <summary>
    ''' Algorithm selector. Load, Save, SyncProperties, Solidify and ProcessOrbit all branch on it,
    ''' and its member order must match AlternateMapDescriptors.
    ''' </summary>
    Public Enum AlternateMap As Integer
        None
        Instructions
        ExponentialSmoothing
        LogSmoothing
        MinimumValue
        AverageValue
        BlendedValue
        OrbitTrap
        OrbitTrapMinimum
        TransformedValueMinimum
        TransformedValueAverage
        OrbitTrapStatistic
    End Enum

    ''' <summary>
    ''' Returns display names indexed by the numeric AlternateMap value. The Static array is built
    ''' on the first call and the same instance is returned afterwards, so a caller that edits an
    ''' element changes what later callers see.
    ''' </summary>
    Public Shared Function AlternateMapDescriptors() As String()
        Static descriptors() As String
        If descriptors Is Nothing Then
            descriptors = New String() _
                { _
                "<None>", _
                "Instructions", _
                "Exponential Smoothing", _
                "Log Smoothing", _
                "Minimum Value", _
                "Average Value", _
                "Blended Value", _
                "Orbit Trap", _
                "Orbit Trap Minimum", _
                "Transformed Value Minimum", _
                "Transformed Value Average", _
                "Orbit Trap Statistic" _
                }
        End If
        AlternateMapDescriptors = descriptors
    End Function

    ''' <summary>
    ''' Which orbit quantity the smoothing, minimum, average and blended mappings measure. It comes
    ''' from the ValueType symbol as 0, 1 or 2, and Solidify uses the same value to decide which
    ''' orbit-data flag to raise.
    ''' </summary>
    Private Enum ValueTypeMap As Integer

        Magnitude

        OrbitTransformation
        TriangleMetric
    End Enum

    ''' <summary>
    ''' In AverageValue, Type2 multiplies orbit-transformation or triangle-metric values by the
    ''' orbit point's Value. In TransformedValueAverage, Type1 averages transformed lengths and
    ''' Type2 averages ratios of consecutive lengths.
    ''' </summary>
    Private Enum AverageTypeMap As Integer
        Type1
        Type2
    End Enum

    Private Const Default_Mapping As AlternateMap = AlternateMap.None

    ''' <summary>
    ''' Active algorithm. With None, Load and Save handle no child elements and ProcessOrbit stores
    ''' zeros in the slot.
    ''' </summary>
    Public Mapping As AlternateMap = AlternateMap.None
    ''' <summary>
    ''' Shape whose delta (ComputeShapeDelta) is subtracted from the measured values in MinimumValue
    ''' and TransformedValueMinimum, but only when the ShapeTransformationActive symbol is nonzero.
    ''' </summary>
    Public ShapeTransformationSet As New ShapeTransformationSet
    ''' <summary>
    ''' Normalizers for this slot's value and index. The constructor binds them to the Alternate1 or
    ''' Alternate2 sample members, and they are solidified only in the NormalizeData step.
    ''' </summary>
    Public ValueNormalizer As SampleDataNormalizer
    Public IndexNormalizer As SampleDataNormalizer

    ''' <summary>
    ''' Instruction program for the Instructions mapping; its non-empty sections become
    ''' InitializeProcessor, IterateProcessor and FinalizeProcessor.
    ''' </summary>
    Public AlternateValue As New AlternateValue(AlternateValueArray.BuiltInAlternateValues(0))
    ''' <summary>
    ''' Parameter holder for every mapping except None. Solidify binds all the m_ symbols below from
    ''' its finalize section.
    ''' </summary>
    Public AlternateValueProperties As AlternateValue = New AlternateValue(AlternateValueArray.BuiltInAlternateValueProperties(0))
    ''' <summary>
    ''' Point transformations applied to orbit points by the TransformedValueMinimum and
    ''' TransformedValueAverage mappings.
    ''' </summary>
    Public TransformationArray As New TransformationArray(Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations(0))
    ''' <summary>
    ''' Trap definitions applied at each sampled dwell by the OrbitTrap and OrbitTrapMinimum
    ''' mappings.
    ''' </summary>
    Public OrbitTrapArray As New OrbitTrapArray

    ''' <summary>
    ''' Name that Load requires on the current element and that Save writes.
    ''' </summary>
    Public Const ElementName As String = "AlternateValueInfo"

    ''' <summary>
    ''' When True, ProcessOrbit writes to the Alternate1 fields and the constructor picks the
    ''' Alternate 1 normalizers; when False, slot 2 is used.
    ''' </summary>
    Private m_IsAlternate1 As Boolean
    ''' <summary>
    ''' Both flags are reset in every GenerateSamples Solidify and then raised only when the chosen
    ''' mapping reads OrbitTransformationPoint or TriangleMetric data from the orbit. They are
    ''' Friend, so other code in the assembly can see which orbit data this mapping consumes.
    ''' </summary>
    Friend OrbitTransformationRequired As Boolean
    Friend TriangleMetricRequired As Boolean

    ''' <summary>
    ''' Set only for the Instructions mapping, and only from non-empty sections; every other mapping
    ''' leaves all three at Nothing after Solidify.
    ''' </summary>
    Friend InitializeProcessor As ComplexExpr
    Friend IterateProcessor As ComplexExpr
    Friend FinalizeProcessor As ComplexExpr


    ''' <summary>
    ''' Operand passed to the instruction program. ProcessOrbit reads its ArrayData(0), (1) and (2)
    ''' as the value, an angle that it wraps by 2π, and the index.
    ''' </summary>
    Private OperandAlternatePoint As ComplexExpr.ComplexSymbol = _
        ComplexExpr.CreateComplexSymbol("AlternatePointInfo alternatePoint", False)
    ''' <summary>
    ''' Operand list given to AlternateValue.Solidify. ClearSymbols resets it before each solidify.
    ''' </summary>
    Private Operands() As ComplexExpr.ComplexSymbol = {OperandAlternatePoint}

    ''' <summary>
    ''' Captured in the GenerateSamples step. ProcessOrbit and the NormalizeData step both depend on
    ''' it, so that step must have run first.
    ''' </summary>
    Private m_Fractal As Fractal
    Private m_OrbitTrap As OrbitTrap

    ''' <summary>
    ''' Parameter symbols bound in Solidify. ProcessOrbit reads each one's Data.R for every point,
    ''' treating nonzero as True for the Boolean settings and converting to Integer, Single or an
    ''' enum for the rest.
    ''' </summary>
    Private m_ValueType As ComplexExpr.ComplexSymbol
    Private m_AverageType As ComplexExpr.ComplexSymbol
    Private m_ComputeValue As ComplexExpr.ComplexSymbol
    Private m_ComputeAngle As ComplexExpr.ComplexSymbol
    Private m_AngleFactor As ComplexExpr.ComplexSymbol
    Private m_AnglePower As ComplexExpr.ComplexSymbol
    Private m_Rotate180 As ComplexExpr.ComplexSymbol
    Private m_AsValue As ComplexExpr.ComplexSymbol
    Private m_QuadraticValue As ComplexExpr.ComplexSymbol
    Private m_QuadraticAngle As ComplexExpr.ComplexSymbol
    Private m_SmoothAngle As ComplexExpr.ComplexSymbol
    Private m_AngleVertex As ComplexExpr.ComplexSymbol
    Private m_AlternateIndexMapping As ComplexExpr.ComplexSymbol
    Private m_TrappedPointValue As ComplexExpr.ComplexSymbol
    Private m_TrapValueType As ComplexExpr.ComplexSymbol
    Private m_TrapValueStatistic As ComplexExpr.ComplexSymbol
    Private m_ShapeTransformationActive As ComplexExpr.ComplexSymbol

    ''' <summary>
    ''' Window and stride settings. Steps from AlternateMinDwell to AlternateMaxDwell are sampled,
    ''' taking every AlternateModDwell-th step. AlternateMaxValue caps trap values in the two
    ''' orbit-trap mappings.
    ''' </summary>
    Private m_AlternateMinDwell As ComplexExpr.ComplexSymbol
    Private m_AlternateMaxDwell As ComplexExpr.ComplexSymbol
    Private m_AlternateModDwell As ComplexExpr.ComplexSymbol
    Private m_AlternateMaxValue As ComplexExpr.ComplexSymbol

    ''' <summary>
    ''' Chooses one trapped entry for the OrbitTrap mapping. Solidify configures it from the Blend
    ''' symbols.
    ''' </summary>
    Private m_BlendProcessor As OrbitTrapValueBlend = New OrbitTrapValueBlend
    Private m_Blend As ComplexExpr.ComplexSymbol
    Private m_BlendSampleMapping As ComplexExpr.ComplexSymbol
    Private m_BlendArgR As ComplexExpr.ComplexSymbol
    Private m_BlendAbs As ComplexExpr.ComplexSymbol
    Private m_BlendDelta As ComplexExpr.ComplexSymbol

    ''' <summary>
    ''' Scratch buffer for BlendedValue that is kept across calls. It is reallocated only when a
    ''' larger sample count is needed, so m_ValuesSize is its length and the buffer never shrinks.
    ''' </summary>
    Private m_Values() As ComplexNumber
    Private m_ValuesSize As Integer = 0


    ''' <summary>
    ''' TwoPi is used to wrap angles; PiOver2 marks the quadrant boundaries for the index outputs.
    ''' </summary>
    Private Const TwoPi As Double = 2 * PI
    Private Const PiOver2 As Double = PI / 2

    ''' <summary>
    ''' Fixes the slot for the whole life of the instance. It also adds the default orbit trap, so
    ''' OrbitTrapArray holds a trap before any Load or Copy happens.
    ''' </summary>
    Public Sub New(ByVal isAlternate1 As Boolean)

        m_IsAlternate1 = isAlternate1

        If m_IsAlternate1 Then
            ValueNormalizer = New SampleDataNormalizer("Alternate 1 Value", SampleDataNormalizer.SamplePointMember.Alternate1Value, False, False)
            IndexNormalizer = New SampleDataNormalizer("Alternate 1 Index", SampleDataNormalizer.SamplePointMember.Alternate1Index, True, False)
        Else
            ValueNormalizer = New SampleDataNormalizer("Alternate 2 Value", SampleDataNormalizer.SamplePointMember.Alternate2Value, False, False)
            IndexNormalizer = New SampleDataNormalizer("Alternate 2 Index", SampleDataNormalizer.SamplePointMember.Alternate2Index, True, False)
        End If

        OrbitTrapArray.Add(MiveNex.FractalTools.OrbitTrapArray.DefaultOrbitTrap)

    End Sub

    ''' <summary>
    ''' Reads the settings from the current element. That element must be named ElementName, and the
    ''' Mapping attribute falls back to None. Each child loader is preceded by xtr.Read() to move
    ''' onto the next element, and a final Read moves past the last one. The sequence for each
    ''' mapping must match Save, otherwise the loaders start on the wrong element.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)

        If xtr.IsElement(ElementName) Then

            Mapping = CType(xtr.LoadAttribute("Mapping", GetType(AlternateMap), AlternateMap.None), AlternateMap)

            Select Case Mapping

                ' None has no child elements, so nothing is read and the reader stays on the
                ' AlternateValueInfo element.
                Case AlternateMap.None
                    ' none

                Case AlternateMap.Instructions

                    xtr.Read()
                    AlternateValueProperties.Load(xtr, True)
                    xtr.Read()
                    AlternateValue.Load(xtr, True)
                    xtr.Read()
                    ValueNormalizer.Load(xtr)
                    xtr.Read()
                    IndexNormalizer.Load(xtr)
                    xtr.Read()

                ' Order here is properties, OrbitTransform, transformations, shape set, then the
                ' two normalizers, which matches Save.
                Case AlternateMap.TransformedValueMinimum

                    xtr.Read()
                    AlternateValueProperties.Load(xtr, True)
                    xtr.Read()
                    OrbitTransform.Load(xtr)
                    xtr.Read()
                    TransformationArray.Load(xtr, True)
                    xtr.Read()
                    ShapeTransformationSet.Load(xtr)
                    xtr.Read()
                    ValueNormalizer.Load(xtr)
                    xtr.Read()
                    IndexNormalizer.Load(xtr)
                    xtr.Read()

                ' Same sequence as TransformedValueMinimum but without the shape transformation
                ' set.
                Case AlternateMap.TransformedValueAverage

                    xtr.Read()
                    AlternateValueProperties.Load(xtr, True)
                    xtr.Read()
                    OrbitTransform.Load(xtr)
                    xtr.Read()
                    TransformationArray.Load(xtr, True)
                    xtr.Read()
                    ValueNormalizer.Load(xtr)
                    xtr.Read()
                    IndexNormalizer.Load(xtr)
                    xtr.Read()

                ' Both trap mappings store the trap array. The blend settings live in the
                ' properties symbols rather than in a separate element.
                Case AlternateMap.OrbitTrap, AlternateMap.OrbitTrapMinimum

                    xtr.Read()
                    AlternateValueProperties.Load(xtr, True)
                    xtr.Read()
                    OrbitTrapArray.Load(xtr)
                    xtr.Read()
                    ValueNormalizer.Load(xtr)
                    xtr.Read()
                    IndexNormalizer.Load(xtr)
                    xtr.Read()

                ' MinimumValue is the other mapping that stores the shape transformation set.
                Case AlternateMap.MinimumValue

                    xtr.Read()
                    AlternateValueProperties.Load(xtr, True)
                    xtr.Read()
                    ShapeTransformationSet.Load(xtr)
                    xtr.Read()
                    ValueNormalizer.Load(xtr)
                    xtr.Read()
                    IndexNormalizer.Load(xtr)
                    xtr.Read()

                ' ExponentialSmoothing, LogSmoothing, AverageValue, BlendedValue and
                ' OrbitTrapStatistic keep all their parameters in the properties element.
                Case Else

                    xtr.Read()
                    AlternateValueProperties.Load(xtr, True)
                    xtr.Read()
                    ValueNormalizer.Load(xtr)
                    xtr.Read()
                    IndexNormalizer.Load(xtr)
                    xtr.Read()

            End Select

        Else
            ' Raised when the reader is not on an AlternateValueInfo element. Nothing in the
            ' instance has been changed at that point.
            Throw New Exception("bad file format")
        End If

    End Sub

    ''' <summary>
    ''' Writes the element with only the children the current Mapping needs, in the order Load
    ''' expects. Settings of inactive parts are not written, so on Load the receiving instance keeps
    ''' whatever it already holds for them.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XmlTextWriterEx)

        xtw.WriteStartElement(ElementName)

        ' The third argument gives None as the attribute's default, the same default Load uses
        ' when reading it.
        xtw.SaveAttribute("Mapping", Mapping.ToString, AlternateMap.None.ToString)

        Select Case Mapping

            Case AlternateMap.None
                ' none

            Case AlternateMap.Instructions

                AlternateValueProperties.Save(xtw, True)
                AlternateValue.Save(xtw, True)
                ValueNormalizer.Save(xtw)
                IndexNormalizer.Save(xtw)

            Case AlternateMap.TransformedValueMinimum

                AlternateValueProperties.Save(xtw, True)
                OrbitTransform.Save(xtw)
                TransformationArray.Save(xtw, True)
                ShapeTransformationSet.Save(xtw)
                ValueNormalizer.Save(xtw)
                IndexNormalizer.Save(xtw)

            Case AlternateMap.TransformedValueAverage

                AlternateValueProperties.Save(xtw, True)
                OrbitTransform.Save(xtw)
                TransformationArray.Save(xtw, True)
                ValueNormalizer.Save(xtw)
                IndexNormalizer.Save(xtw)

            Case AlternateMap.OrbitTrap, AlternateMap.OrbitTrapMinimum

                AlternateValueProperties.Save(xtw, True)
                OrbitTrapArray.Save(xtw)
                ValueNormalizer.Save(xtw)
                IndexNormalizer.Save(xtw)

            Case AlternateMap.MinimumValue

                AlternateValueProperties.Save(xtw, True)
                ShapeTransformationSet.Save(xtw)
                ValueNormalizer.Save(xtw)
                IndexNormalizer.Save(xtw)

            Case Else

                AlternateValueProperties.Save(xtw, True)
                ValueNormalizer.Save(xtw)
                IndexNormalizer.Save(xtw)

        End Select

        xtw.WriteEndElement()

    End Sub


    ''' <summary>
    ''' Copies every part whatever the Mapping is, so inactive settings carry over and survive a
    ''' later change of mapping. The slot flag and all solidified state stay as they were.
    ''' </summary>
    Public Sub Copy(ByVal source As AlternateValueInfo)

        Mapping = source.Mapping
        ShapeTransformationSet.Copy(source.ShapeTransformationSet)
        ValueNormalizer.Copy(source.ValueNormalizer)
        IndexNormalizer.Copy(source.IndexNormalizer)
        AlternateValue.Copy(source.AlternateValue, True)
        AlternateValueProperties.Copy(source.AlternateValueProperties, True)
        TransformationArray.Copy(source.TransformationArray)
        OrbitTrapArray.Copy(source.OrbitTrapArray)

    End Sub


    ''' <summary>
    ''' Compares the same parts that Copy copies, including parts the current Mapping doesn't use.
    ''' Two instances with identical active settings can therefore still compare unequal.
    ''' </summary>
    Public Function Equals(ByVal target As AlternateValueInfo) As Boolean

        If Mapping <> target.Mapping Then Return False

        If Not ShapeTransformationSet.Equals(target.ShapeTransformationSet) Then Return False
        If Not ValueNormalizer.Equals(target.ValueNormalizer) Then Return False
        If Not IndexNormalizer.Equals(target.IndexNormalizer) Then Return False

        If Not AlternateValue.Equals(target.AlternateValue, True) Then Return False
        If Not AlternateValueProperties.Equals(target.AlternateValueProperties, True) Then Return False
        If Not TransformationArray.Equals(target.TransformationArray) Then Return False
        If Not OrbitTrapArray.Equals(target.OrbitTrapArray) Then Return False

        Return True

    End Function


    ''' <summary>
    ''' Returns False only in two cases: both mappings are None, or the mappings match and the shape
    ''' set, instruction program, properties, transformations and trap array all compare equal.
    ''' Normalizer differences are left to NormalizationRequired.
    ''' </summary>
    Public Function SampleGenerationRequired(ByVal target As AlternateValueInfo) As Boolean

        ' When both mappings are None there is nothing to generate, whatever else differs.
        If Mapping = AlternateMap.None AndAlso Mapping = target.Mapping Then Return False

        If Mapping = target.Mapping Then

            ' Each empty branch means a differing part was found; control leaves the If without
            ' returning and reaches Return True.
            If Not ShapeTransformationSet.Equals(target.ShapeTransformationSet) Then

            ElseIf Not AlternateValue.Equals(target.AlternateValue, True) Then

            ElseIf Not AlternateValueProperties.Equals(target.AlternateValueProperties, True) Then

            ElseIf Not TransformationArray.Equals(target.TransformationArray) Then

            ElseIf OrbitTrapArray.Equals(target.OrbitTrapArray) Then

                Return False

            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns True unless both mappings are None or both normalizers compare equal. A change of
    ''' Mapping on its own is not tested here.
    ''' </summary>
    Public Function NormalizationRequired(ByVal target As AlternateValueInfo) As Boolean

        If Mapping = AlternateMap.None AndAlso Mapping = target.Mapping Then Return False
        If ValueNormalizer.Equals(target.ValueNormalizer) AndAlso IndexNormalizer.Equals(target.IndexNormalizer) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Passes the fractal to the properties and to the one other part the mapping uses. Mappings
    ''' outside Instructions, the two transformed-value mappings and the two trap mappings sync only
    ''' the properties; None syncs nothing.
    ''' </summary>
    Public Sub SyncProperties(ByVal f As Fractal)

        If Mapping <> AlternateMap.None Then

            AlternateValueProperties.SyncProperties(f)

            Select Case Mapping
                Case AlternateMap.Instructions
                    AlternateValue.SyncProperties(f)
                Case AlternateMap.TransformedValueMinimum, AlternateMap.TransformedValueAverage
                    TransformationArray.SyncProperties(f)
                Case AlternateMap.OrbitTrap, AlternateMap.OrbitTrapMinimum
                    OrbitTrapArray.SyncProperties(f)
                Case Else
            End Select

        End If

    End Sub

    ''' <summary>
    ''' GenerateSamples must come first. It captures the fractal, clears the processors and
    ''' orbit-data flags, and for any mapping but None binds the parameter symbols and sets up that
    ''' mapping's helpers. NormalizeData then solidifies the normalizers against the fractal
    ''' captured earlier.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal, ByVal processingStep As Fractal.ProcessingStep)

        Select Case processingStep

            Case Fractal.ProcessingStep.GenerateSamples

                m_Fractal = f
                m_OrbitTrap = m_Fractal.OrbitTrap

                ' Cleared on every generation, so switching away from Instructions leaves no
                ' processors from an earlier run.
                InitializeProcessor = Nothing
                IterateProcessor = Nothing
                FinalizeProcessor = Nothing

                ' Recomputed from the current mapping each time; mappings that don't set them
                ' leave both False.
                OrbitTransformationRequired = False
                TriangleMetricRequired = False

                If Mapping <> AlternateMap.None Then

                    ' Must run before the symbol lookups below, which read this object's finalize
                    ' section.
                    AlternateValueProperties.Solidify(m_Fractal, Nothing)

                    ' Prepared here because ProcessOrbit calls ComputeShapeDelta for each orbit
                    ' step in MinimumValue and TransformedValueMinimum.
                    ShapeTransformationSet.Solidify()

                    ' Symbols are bound by name once per generation, so ProcessOrbit only has to
                    ' read Data.R for each point. Every mapping binds the full set, even when it
                    ' reads only a few of them.
                    With AlternateValueProperties.FinalizeProcessingSection.ComplexExpr

                        m_ValueType = .Symbol("ValueType", 0)
                        m_AverageType = .Symbol("AverageType", 0)
                        m_ComputeValue = .Symbol("ComputeValue", True)
                        m_ComputeAngle = .Symbol("ComputeAngle", True)
                        m_AngleFactor = .Symbol("AngleFactor", 0)
                        m_AnglePower = .Symbol("AnglePower", 1)
                        m_Rotate180 = .Symbol("Rotate180", False)
                        m_AsValue = .Symbol("AsValue", False)
                        m_QuadraticValue = .Symbol("QuadraticValue", False)
                        m_QuadraticAngle = .Symbol("QuadraticAngle", False)
                        m_SmoothAngle = .Symbol("SmoothAngle", False)
                        m_AngleVertex = .Symbol("AngleVertex", 0)
                        m_AlternateIndexMapping = .Symbol("AlternateIndexMapping", 0)
                        m_TrapValueType = .Symbol("TrapValueType", 0)
                        m_TrapValueStatistic = .Symbol("TrapValueStatistic", 0)
                        m_ShapeTransformationActive = .Symbol("ShapeTransformationActive", False)

                        m_AlternateMinDwell = .Symbol("AlternateMinDwell", 1)
                        m_AlternateMaxDwell = .Symbol("AlternateMaxDwell", 1000)
                        m_AlternateModDwell = .Symbol("AlternateModDwell", 1)
                        m_AlternateMaxValue = .Symbol("AlternateMaxValue", 1000)

                        m_Blend = .Symbol("Blend", 0)
                        m_BlendSampleMapping = .Symbol("BlendSampleMapping", 0)
                        m_BlendArgR = .Symbol("BlendArgR", 1)
                        m_BlendAbs = .Symbol("BlendAbs", False)
                        m_BlendDelta = .Symbol("BlendDelta", False)

                    End With

                    Select Case Mapping

                        Case AlternateMap.Instructions

                            ' Clearing the operand before the program is solidified keeps data
                            ' from a previous run out of this one.
                            ComplexExpr.ComplexSymbol.ClearSymbols(Operands)
                            AlternateValue.Solidify(m_Fractal, Operands)
                            ' An empty section leaves its processor at Nothing.
                            If Not AlternateValue.InitializeProcessingSection.ComplexExpr.IsEmpty Then InitializeProcessor = AlternateValue.InitializeProcessingSection.ComplexExpr
                            If Not AlternateValue.IterateProcessingSection.ComplexExpr.IsEmpty Then IterateProcessor = AlternateValue.IterateProcessingSection.ComplexExpr
                            If Not AlternateValue.FinalizeProcessingSection.ComplexExpr.IsEmpty Then FinalizeProcessor = AlternateValue.FinalizeProcessingSection.ComplexExpr

                        Case AlternateMap.TransformedValueMinimum, AlternateMap.TransformedValueAverage

                            ' Only the transformation array needs preparing. These mappings read
                            ' Orbit().Point, so neither orbit-data flag is raised.
                            TransformationArray.Solidify(m_Fractal, False)

                        Case AlternateMap.OrbitTrap

                            OrbitTrapArray.Solidify(m_Fractal, False, True)
                            ' The trap array reports which orbit point it traps from, and the
                            ' matching flag is raised for that source.
                            OrbitTransformationRequired = (OrbitTrapArray.SourcePoint = OrbitTrapArray.PointType.OrbitTransformationPoint)
                            TriangleMetricRequired = (OrbitTrapArray.SourcePoint = OrbitTrapArray.PointType.TriangleMetricPoint)

                            ' Blend settings are copied from the symbols into the processor here,
                            ' so ProcessOrbit only has to call Apply. BlendDelta is not
                            ' transferred; only BlendedValue reads it.
                            With m_BlendProcessor
                                .Blend = CType(m_Blend.Data.R, OrbitTrapValueBlend.BlendType)
                                .BlendSampleMapping = CType(m_BlendSampleMapping.Data.R, OrbitTrapValueBlend.BlendSampleMap)
                                .BlendArgR = CSng(m_BlendArgR.Data.R)
                                .BlendAbs = m_BlendAbs.Data.R <> 0
                                .Solidify(m_Fractal)
                            End With

                        ' Same trap setup as OrbitTrap but without the blend processor, because
                        ' ProcessOrbit finds the minimum trap value itself.
                        Case AlternateMap.OrbitTrapMinimum

                            OrbitTrapArray.Solidify(m_Fractal, False, True)
                            OrbitTransformationRequired = (OrbitTrapArray.SourcePoint = OrbitTrapArray.PointType.OrbitTransformationPoint)
                            TriangleMetricRequired = (OrbitTrapArray.SourcePoint = OrbitTrapArray.PointType.TriangleMetricPoint)

                        ' BlendedValue reads Point, OrbitTransformationPoint or
                        ' TriangleMetricPoint according to ValueType, so the flag follows that
                        ' choice; Magnitude raises neither flag.
                        Case AlternateMap.BlendedValue

                            Dim valueType0 As ValueTypeMap = CType(m_ValueType.Data.R, ValueTypeMap)

                            Select Case valueType0

                                Case ValueTypeMap.Magnitude

                                Case ValueTypeMap.OrbitTransformation

                                    OrbitTransformationRequired = True

                                Case ValueTypeMap.TriangleMetric

                                    TriangleMetricRequired = True

                            End Select

                        ' The remaining orbit-value mappings set their flag from ValueType in the
                        ' same way.
                        Case AlternateMap.ExponentialSmoothing, AlternateMap.LogSmoothing, _
                            AlternateMap.MinimumValue, AlternateMap.AverageValue

                            Select Case CType(m_ValueType.Data.R, AlternateValueInfo.ValueTypeMap)

                                Case AlternateValueInfo.ValueTypeMap.Magnitude

                                Case AlternateValueInfo.ValueTypeMap.OrbitTransformation

                                    OrbitTransformationRequired = True

                                Case AlternateValueInfo.ValueTypeMap.TriangleMetric

                                    TriangleMetricRequired = True

                            End Select

                    End Select

                End If

            ' Uses the fractal captured by GenerateSamples; the f argument is not used for this
            ' step.
            Case Fractal.ProcessingStep.NormalizeData

                If Mapping <> AlternateMap.None Then
                    ValueNormalizer.Solidify(m_Fractal)
                    IndexNormalizer.Solidify(m_Fractal)
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Scales the previous and current values of an orbit step by angle terms; the results come
    ''' back only through v0 and v1. Factors 1–16 form four groups of four. The group picks the
    ''' angle pair from Orbit(i−1).Angle and Orbit(i).Angle, and the position within the group picks
    ''' the two signs. Example: factor 6 gives angle0 = Orbit(i).Angle and angle1 = Orbit(i−1).Angle
    ''' with signs +1 and −1, so v0 ×= 1 − Cos(angle0) and v1 ×= 1 + Cos(angle1).
    ''' </summary>
    Private Function ApplyAngleFactor(ByVal AlternateAngleFactor As Integer, ByVal i As Integer, ByRef v0 As Double, ByRef v1 As Double) As Double

        Dim angle0, angle1 As Double

        ' Orbit(i − 1) is read, so i must be at least 1; AverageValue calls this with steps of 2
        ' or more.
        Select Case AlternateAngleFactor
            Case 1, 2, 3, 4
                angle0 = m_Fractal.Orbit(i - 1).Angle
                angle1 = m_Fractal.Orbit(i).Angle
            Case 5, 6, 7, 8
                angle0 = m_Fractal.Orbit(i).Angle
                angle1 = m_Fractal.Orbit(i - 1).Angle
            Case 9, 10, 11, 12
                angle0 = m_Fractal.Orbit(i).Angle + m_Fractal.Orbit(i - 1).Angle
                angle1 = m_Fractal.Orbit(i).Angle - m_Fractal.Orbit(i - 1).Angle
            Case 13, 14, 15, 16
                angle0 = m_Fractal.Orbit(i).Angle - m_Fractal.Orbit(i - 1).Angle
                angle1 = m_Fractal.Orbit(i).Angle + m_Fractal.Orbit(i - 1).Angle
        End Select

        Dim cos0, cos1 As Double

        Select Case AlternateAngleFactor
            Case 1, 5, 9, 13
                cos0 = 1
                cos1 = 1
            Case 2, 6, 10, 14
                cos0 = 1
                cos1 = -1
            Case 3, 7, 11, 15
                cos0 = -1
                cos1 = 1
            Case 4, 8, 12, 16
                cos0 = -1
                cos1 = -1
        End Select

        ' Factors outside 1–16 leave both angles and both signs at zero. Each multiplier is then 1
        ' − 0·Cos(0) = 1, so v0 and v1 come back unchanged.
        v0 = v0 * (1 - cos0 * Cos(angle0))
        v1 = v1 * (1 - cos1 * Cos(angle1))

    End Function

    ''' <summary>
    ''' Same scaling as the orbit-based overload, but the angles are passed in. angle0 is the
    ''' earlier angle and angle1 the later one; TransformedValueAverage passes the previous and
    ''' current transformed-point angles. Only v0 and v1 are changed; the ByRef angles are read but
    ''' never written.
    ''' </summary>
    Private Function ApplyAngleFactor(ByVal AlternateAngleFactor As Integer, ByRef angle0 As Double, ByRef angle1 As Double, ByRef v0 As Double, ByRef v1 As Double) As Double

        Dim angleA, angleB As Double

        Select Case AlternateAngleFactor
            Case 1, 2, 3, 4
                angleA = angle0
                angleB = angle1
            Case 5, 6, 7, 8
                angleA = angle1
                angleB = angle0
            Case 9, 10, 11, 12
                angleA = angle1 + angle0
                angleB = angle1 - angle0
            Case 13, 14, 15, 16
                angleA = angle1 - angle0
                angleB = angle1 + angle0
        End Select

        Dim cos0, cos1 As Double

        Select Case AlternateAngleFactor
            Case 1, 5, 9, 13
                cos0 = 1
                cos1 = 1
            Case 2, 6, 10, 14
                cos0 = 1
                cos1 = -1
            Case 3, 7, 11, 15
                cos0 = -1
                cos1 = 1
            Case 4, 8, 12, 16
                cos0 = -1
                cos1 = -1
        End Select

        v0 = v0 * (1 - cos0 * Cos(angleA))
        v1 = v1 * (1 - cos1 * Cos(angleB))

    End Function

    ''' <summary>
    ''' Computes this slot's value, angle and index for one sample point from m_Fractal's stored
    ''' orbit and writes them into p. All three outputs start at zero, so a None mapping, an early
    ''' exit or an empty result stores zeros. Solidify with GenerateSamples must have run first,
    ''' because m_Fractal and the symbols come from it.
    ''' </summary>
    Public Sub ProcessOrbit(ByRef p As SamplePoint)


        ' orbitReductionFactor is the highest orbit index any window may read. It starts at
        ' OrbitCount and drops by one unless the point's dwell exceeds MaxDwell. Example:
        ' OrbitCount 50 with the dwell within MaxDwell gives 49, so a window of 1–1000 is clipped
        ' to 1–49.
        Dim orbitReductionFactor As Integer = m_Fractal.OrbitCount

        Dim bailout As Boolean = (p.Dwell > m_Fractal.MaxDwell)

        If Not bailout Then
            orbitReductionFactor -= 1
        End If

        Dim resultValue As Single
        Dim alternateAngle As Short
        Dim alternatePointIndex As Short

        Select Case Mapping

            Case AlternateMap.Instructions

                Dim alternatePointR, alternatePointI, alternatePointV As Double

                ' A zero ReferenceCount skips the read and leaves all three outputs at zero.
                If OperandAlternatePoint.ReferenceCount Then

                    With OperandAlternatePoint

                        alternatePointR = .ArrayData(0).R
                        alternatePointI = .ArrayData(1).R
                        alternatePointV = .ArrayData(2).R

                    End With

                    ' NaN components are skipped one by one and leave their own output at zero.
                    ' The value is clamped to the Single range before narrowing, so the conversion
                    ' cannot overflow.
                    If Not Double.IsNaN(alternatePointR) Then

                        If alternatePointR < Single.MinValue Then alternatePointR = Single.MinValue
                        If alternatePointR > Single.MaxValue Then alternatePointR = Single.MaxValue

                        resultValue = CType(alternatePointR, Single)

                    End If

                    If Not Double.IsNaN(alternatePointI) Then

                        ' Angles outside (−π, π] are wrapped: divide by 2π, keep the fractional
                        ' part, scale back, then shift anything above π down by 2π. Example: −4
                        ' gives −0.6366 turns, whose fractional part 0.3634 becomes 2.283, which
                        ' is within π and is kept.
                        If alternatePointI <= -PI OrElse alternatePointI > PI Then

                            alternatePointI = alternatePointI / TwoPi

                            If alternatePointI <> 0 Then alternatePointI = (alternatePointI - Floor(alternatePointI)) * TwoPi

                        End If

                        If alternatePointI > PI Then alternatePointI -= TwoPi

                        ' The wrapped angle is multiplied by the same fixed factor that every
                        ' mapping in this method uses for the Short angle output.
                        alternateAngle = CType(alternatePointI * 10430.060040584269, Short)

                    End If

                    If Not Double.IsNaN(alternatePointV) Then

                        ' The index is clamped to 0–32767 so it fits in a Short.
                        If alternatePointV < 0 Then alternatePointV = 0
                        If alternatePointV > 32767 Then alternatePointV = 32767

                        alternatePointIndex = CType(alternatePointV, Short)

                    End If

                End If

            ' Sums an exponential term over the sampled window. Divergent equations add Exp(−√val)
            ' of each step's size. Other equations add Exp(−1/√val) of the change from the
            ' previous step, except Magnitude, which uses Value directly in both cases.
            Case AlternateMap.ExponentialSmoothing

                Dim valueType As ValueTypeMap = CType(m_ValueType.Data.R, ValueTypeMap)

                Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                Dim modDwell As Integer = CInt(m_AlternateModDwell.Data.R)

                Dim v As Double = 0
                Dim count As Integer = 0

                ' A point whose orbit ends before the window starts gets zeros. Otherwise the end
                ' of the window is clipped to the orbit.
                If orbitReductionFactor < minDwell Then Exit Select
                If orbitReductionFactor < maxDwell Then maxDwell = orbitReductionFactor

                Dim s As Integer
                Dim vOld, vNew As ComplexNumber
                Dim val As Double

                If m_Fractal.FractalEquation.Type = FractalEquation.EquationType.Divergent Then

                    ' count implements the stride: a step is sampled when count is 0, and the next
                    ' modDwell − 1 steps are skipped. Example: minDwell 1 with modDwell 3 samples
                    ' steps 1, 4, 7 and so on; modDwell 1 samples every step.
                    For s = minDwell To maxDwell

                        If count = 0 Then

                            Select Case valueType

                                Case ValueTypeMap.Magnitude
                                    val = m_Fractal.Orbit(s).Value


                                Case ValueTypeMap.OrbitTransformation
                                    vNew = m_Fractal.Orbit(s).OrbitTransformationPoint
                                    ' Squared length of the transformed point, whereas
                                    ' TriangleMetric uses the stored TriangleMetricValue.
                                    val = vNew.R * vNew.R + vNew.I * vNew.I

                                Case ValueTypeMap.TriangleMetric
                                    val = m_Fractal.Orbit(s).TriangleMetricValue

                            End Select

                            v += Exp(-Sqrt(val))

                            count = modDwell - 1

                        Else
                            count -= 1
                        End If


                    Next

                Else

                    ' For non-divergent equations the OrbitTransformation and TriangleMetric cases
                    ' measure movement and read Orbit(s − 1), so minDwell must be at least 1.
                    For s = minDwell To maxDwell

                        If count = 0 Then

                            Select Case valueType

                                Case ValueTypeMap.Magnitude

                                    val = m_Fractal.Orbit(s).Value

                                Case ValueTypeMap.OrbitTransformation
                                    vOld = m_Fractal.Orbit(s - 1).OrbitTransformationPoint
                                    vNew = m_Fractal.Orbit(s).OrbitTransformationPoint
                                    val = (vNew.R - vOld.R) * (vNew.R - vOld.R) + _
                                          (vNew.I - vOld.I) * (vNew.I - vOld.I)

                                Case ValueTypeMap.TriangleMetric
                                    vOld = m_Fractal.Orbit(s - 1).TriangleMetricPoint
                                    vNew = m_Fractal.Orbit(s).TriangleMetricPoint
                                    val = (vNew.R - vOld.R) * (vNew.R - vOld.R) + _
                                          (vNew.I - vOld.I) * (vNew.I - vOld.I)


                            End Select

                            ' A val of 0 (no movement) is skipped rather than passed to 1/√val.
                            If val <> 0 Then v += Exp(-1 / Sqrt(val))

                            count = modDwell - 1

                        Else

                            count -= 1

                        End If


                    Next


                End If

                resultValue = CSng(v)

            ' Uses the same window and stride as ExponentialSmoothing but adds Log(1 + x). For
            ' divergent equations x = MagnitudeBailout / val², and for others x = val² /
            ' MagnitudeEpsilon. Example (divergent): MagnitudeBailout 4 and val 2 give x = 1,
            ' which adds Log 2 ≈ 0.693.
            Case AlternateMap.LogSmoothing

                Dim valueType As ValueTypeMap = CType(m_ValueType.Data.R, ValueTypeMap)

                Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                Dim modDwell As Integer = CInt(m_AlternateModDwell.Data.R)

                Dim v As Double = 0
                Dim count As Integer = 0

                If orbitReductionFactor < minDwell Then Exit Select
                If orbitReductionFactor < maxDwell Then maxDwell = orbitReductionFactor

                Dim s As Integer
                Dim vOld, vNew As ComplexNumber
                Dim val As Double

                If m_Fractal.FractalEquation.Type = FractalEquation.EquationType.Divergent Then

                    For s = minDwell To maxDwell

                        If count = 0 Then

                            Select Case valueType

                                Case ValueTypeMap.Magnitude
                                    val = m_Fractal.Orbit(s).Value


                                Case ValueTypeMap.OrbitTransformation
                                    vNew = m_Fractal.Orbit(s).OrbitTransformationPoint
                                    val = vNew.R * vNew.R + vNew.I * vNew.I

                                Case ValueTypeMap.TriangleMetric
                                    val = m_Fractal.Orbit(s).TriangleMetricValue

                            End Select

                            ' Zero values are skipped so that MagnitudeBailout / val² is never
                            ' divided by zero.
                            If val <> 0 Then

                                val = m_Fractal.MagnitudeBailout / (val * val)

                                v += Log(1 + val)

                            End If

                            count = modDwell - 1

                        Else
                            count -= 1
                        End If


                    Next

                Else

                    For s = minDwell To maxDwell

                        If count = 0 Then

                            Select Case valueType

                                Case ValueTypeMap.Magnitude

                                    val = m_Fractal.Orbit(s).Value

                                Case ValueTypeMap.OrbitTransformation
                                    vOld = m_Fractal.Orbit(s - 1).OrbitTransformationPoint
                                    vNew = m_Fractal.Orbit(s).OrbitTransformationPoint
                                    val = (vNew.R - vOld.R) * (vNew.R - vOld.R) + _
                                          (vNew.I - vOld.I) * (vNew.I - vOld.I)

                                Case ValueTypeMap.TriangleMetric
                                    vOld = m_Fractal.Orbit(s - 1).TriangleMetricPoint
                                    vNew = m_Fractal.Orbit(s).TriangleMetricPoint
                                    val = (vNew.R - vOld.R) * (vNew.R - vOld.R) + _
                                          (vNew.I - vOld.I) * (vNew.I - vOld.I)


                            End Select

                            ' No zero check is needed here, because val = 0 gives Log(1) = 0.
                            val = val * val / m_Fractal.MagnitudeEpsilon

                            v += Log(1 + val)

                            count = modDwell - 1

                        Else

                            count -= 1

                        End If


                    Next

                End If

                resultValue = CSng(v)

            ' Finds the sampled step with the smallest value, optionally adjusted by the shape
            ' distance, and reports that value and step plus an angle. The angle is either the
            ' direction at that step or, with SmoothAngle, a weighted average direction over the
            ' whole window.
            Case AlternateMap.MinimumValue

                Dim valueType As ValueTypeMap = CType(m_ValueType.Data.R, ValueTypeMap)

                Dim shapeDelta As Double
                Dim shapeTransformationActive As Boolean = (m_ShapeTransformationActive.Data.R <> 0)

                Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                Dim modDwell As Integer = CInt(m_AlternateModDwell.Data.R)

                Dim angleVertex As Integer = CInt(m_AngleVertex.Data.R)
                Dim anglePower As Single = CSng(m_AnglePower.Data.R)

                Dim smoothAngle As Boolean = (m_SmoothAngle.Data.R <> 0)
                Dim quadraticAngle As Boolean = (m_QuadraticAngle.Data.R <> 0)
                Dim rotate180 As Boolean = (m_Rotate180.Data.R <> 0)
                Dim asValue As Boolean = (m_AsValue.Data.R <> 0)

                ' vMin starts at Double.MaxValue and vMax at 0, so after the scan vMin > vMax only
                ' when no sampled step lowered vMin.
                Dim vMin As Double = Double.MaxValue
                Dim vMax As Double = 0
                Dim v As Double
                Dim sI, sMin, sMax As Integer
                Dim vNormal As Boolean

                Dim xCos As Double          ' cos(smooth angle)
                Dim xSin As Double          ' sin(smooth angle)
                Dim angleCos As Double      ' cos(vertex angle)
                Dim angleSin As Double      ' sin(vertex angle)
                Dim angle As Double

                Dim lower As Integer

                Dim iSum, iCos, iSin As Double
                Dim iSum0, iCos0, iSin0 As Double
                Dim t1 As ComplexNumber

                Dim activeCount As Integer
                Dim pointValue As Double

                If orbitReductionFactor < minDwell Then Exit Select

                If orbitReductionFactor < maxDwell Then maxDwell = orbitReductionFactor

                ' vNormal allows the final angle to be blended by p.Magnitude. It holds only when
                ' the point didn't bail out, the window reaches the orbit's end and every step is
                ' sampled; in that case the previous sums and the final sums differ by just the
                ' last contributing step.
                If bailout OrElse maxDwell <> orbitReductionFactor OrElse modDwell <> 1 Then
                    vNormal = False
                Else
                    vNormal = True
                End If

                For sI = minDwell To maxDwell

                    If activeCount = 0 Then

                        With m_Fractal

                            Select Case valueType
                                Case ValueTypeMap.Magnitude
                                    t1 = .Orbit(sI).Point
                                    v = .Orbit(sI).Value
                                Case ValueTypeMap.OrbitTransformation
                                    t1 = .Orbit(sI).OrbitTransformationPoint
                                    v = t1.R * t1.R + t1.I * t1.I
                                Case ValueTypeMap.TriangleMetric
                                    t1 = .Orbit(sI).TriangleMetricPoint
                                    v = .Orbit(sI).TriangleMetricValue

                            End Select

                        End With

                        ' The shape adjustment replaces the value with |v − shapeDelta|; for
                        ' example, v = 3 with a delta of 5 gives 2.
                        If shapeTransformationActive Then
                            shapeDelta = ShapeTransformationSet.ComputeShapeDelta(sI, t1.R, t1.I)
                            v -= shapeDelta
                            If v < 0 Then v = -v
                        End If

                        ' Strict comparisons keep the earliest step when values tie.
                        If v < vMin Then
                            vMin = v
                            sMin = sI
                        End If

                        If v > vMax Then
                            vMax = v
                            sMax = sI
                        End If

                        activeCount = modDwell - 1

                    Else
                        activeCount -= 1
                    End If

                Next

                ' Outputs are reset explicitly so the early exit below still stores zeros.
                resultValue = 0 : alternateAngle = 0 : alternatePointIndex = 0

                ' Nothing was sampled, for example because AlternateMaxDwell is below
                ' AlternateMinDwell, so zeros are stored.
                If vMin > vMax Then Exit Select

                If smoothAngle Then

                    ' The second pass weights each step's direction by how close its value is to
                    ' the minimum. pointValue is the value range, and shapeDelta is reused as the
                    ' weight: 1 at vMin and 0 at vMax. Example: vMin 2, vMax 6 and v 3 give a
                    ' weight of 1 − 1/4 = 0.75.
                    pointValue = vMax - vMin
                    iCos0 = 0 : iCos = 0 : iSin0 = 0 : iSin = 0 : iSum0 = 0 : iSum = 0 : activeCount = 0

                    For sI = minDwell To maxDwell

                        If activeCount = 0 Then

                            With m_Fractal
                                Select Case valueType
                                    Case ValueTypeMap.Magnitude
                                        t1 = .Orbit(sI).Point
                                        v = .Orbit(sI).Value
                                    Case ValueTypeMap.OrbitTransformation
                                        t1 = .Orbit(sI).OrbitTransformationPoint
                                        v = t1.R * t1.R + t1.I * t1.I
                                    Case ValueTypeMap.TriangleMetric
                                        t1 = .Orbit(sI).TriangleMetricPoint
                                        v = .Orbit(sI).TriangleMetricValue
                                End Select
                            End With

                            If shapeTransformationActive Then
                                shapeDelta = ShapeTransformationSet.ComputeShapeDelta(sI, t1.R, t1.I)
                                v -= shapeDelta
                                If v < 0 Then v = -v
                            End If

                            ' A zero range, where all samples are equal, gives every step a weight
                            ' of 1.
                            If pointValue = 0 Then
                                shapeDelta = 1      ' use shapeDelta as new point value
                            Else
                                shapeDelta = 1 - (v - vMin) / pointValue
                            End If

                            ' AngleVertex 0 measures the direction from the origin, 1 from the
                            ' previous orbit point and 2 from the point two steps back. A vertex
                            ' index of 0 or below also falls back to the origin because of the
                            ' lower > 0 tests.
                            Select Case angleVertex
                                Case 0
                                    lower = 0
                                Case 1
                                    lower = sI - 1
                                Case 2
                                    lower = sI - 2
                            End Select

                            angleCos = t1.R
                            angleSin = t1.I

                            Select Case valueType
                                Case ValueTypeMap.Magnitude
                                    If lower > 0 Then
                                        With m_Fractal
                                            angleCos -= .Orbit(lower).Point.R
                                            angleSin -= .Orbit(lower).Point.I
                                        End With
                                    End If
                                Case ValueTypeMap.OrbitTransformation
                                    If lower > 0 Then
                                        With m_Fractal
                                            angleCos -= .Orbit(lower).OrbitTransformationPoint.R
                                            angleSin -= .Orbit(lower).OrbitTransformationPoint.I
                                        End With
                                    End If
                                Case ValueTypeMap.TriangleMetric
                                    If lower > 0 Then
                                        With m_Fractal
                                            angleCos -= .Orbit(lower).TriangleMetricPoint.R
                                            angleSin -= .Orbit(lower).TriangleMetricPoint.I
                                        End With
                                    End If
                            End Select

                            ' v is the vector's length. Zero-length vectors contribute nothing,
                            ' which also keeps the division below away from zero.
                            v = Sqrt(angleCos * angleCos + angleSin * angleSin)

                            If v <> 0 Then

                                ' The sums before this step are kept so the vNormal blend can
                                ' interpolate between the average without and with the final
                                ' contributing step.
                                iCos0 = iCos
                                iSin0 = iSin
                                iSum0 = iSum

                                ' The vector is divided by length^AnglePower. Power 1 gives a unit
                                ' vector, while other powers make long or short vectors count
                                ' more. Common powers avoid the general ^ operator.
                                Select Case anglePower
                                    Case 1
                                    Case 2
                                        v *= v
                                    Case 3
                                        v *= v * v
                                    Case 0.5
                                        v = Sqrt(v)
                                    Case Else
                                        v = v ^ anglePower
                                End Select

                                xCos = angleCos / v
                                xSin = angleSin / v

                                ' QuadraticAngle adds squared components, which are never
                                ' negative, so the later Atan2 falls between 0 and π/2 and is
                                ' stretched afterwards by 4·angle − π.
                                If quadraticAngle Then
                                    iCos += shapeDelta * xCos * xCos
                                    iSin += shapeDelta * xSin * xSin
                                Else
                                    iCos += shapeDelta * xCos
                                    iSin += shapeDelta * xSin
                                End If

                                iSum += shapeDelta

                            End If

                            activeCount = modDwell - 1

                        Else
                            activeCount -= 1
                        End If

                    Next

                    ' Averaging happens only when iSum0 > 0, that is, when a step before the last
                    ' contributing one carried weight; otherwise the raw sums go to Atan2.
                    If iSum0 > 0 Then
                        If quadraticAngle Then
                            ' Quadratic mode takes the root-mean-square of the weighted squared
                            ' components.
                            iCos0 = Sqrt(iCos0 / iSum0)
                            iSin0 = Sqrt(iSin0 / iSum0)
                            iCos = Sqrt(iCos / iSum)
                            iSin = Sqrt(iSin / iSum)
                        Else
                            iCos0 /= iSum0
                            iSin0 /= iSum0
                            iCos /= iSum
                            iSin /= iSum
                        End If
                    End If


                    If vNormal Then
                        ' p.Magnitude interpolates between the two averages: 0 gives the angle of
                        ' the average without the final step, and 1 gives the full average.
                        angle = Atan2(iSin0 + (iSin - iSin0) * p.Magnitude, iCos0 + (iCos - iCos0) * p.Magnitude)
                    Else
                        angle = Atan2(iSin, iCos)
                    End If

                    If quadraticAngle Then
                        ' Maps the 0 to π/2 range of squared components onto −π to π; for example,
                        ' π/4 becomes 0.
                        angle = 4 * angle - PI
                    End If

                Else

                    ' Without SmoothAngle the angle is simply the direction at the minimum step
                    ' sMin, measured from the chosen vertex.
                    Select Case angleVertex
                        Case 0
                            lower = 0
                        Case 1
                            lower = sMin - 1
                        Case 2
                            lower = sMin - 2
                    End Select

                    Select Case valueType
                        Case ValueTypeMap.Magnitude
                            With m_Fractal
                                angleCos = .Orbit(sMin).Point.R
                                angleSin = .Orbit(sMin).Point.I
                                If lower > 0 Then
                                    angleCos -= .Orbit(lower).Point.R
                                    angleSin -= .Orbit(lower).Point.I
                                End If
                            End With
                        Case ValueTypeMap.OrbitTransformation
                            With m_Fractal
                                angleCos = .Orbit(sMin).OrbitTransformationPoint.R
                                angleSin = .Orbit(sMin).OrbitTransformationPoint.I
                                If lower > 0 Then
                                    angleCos -= .Orbit(lower).OrbitTransformationPoint.R
                                    angleSin -= .Orbit(lower).OrbitTransformationPoint.I
                                End If
                            End With
                        Case ValueTypeMap.TriangleMetric
                            With m_Fractal
                                angleCos = .Orbit(sMin).TriangleMetricPoint.R
                                angleSin = .Orbit(sMin).TriangleMetricPoint.I
                                If lower > 0 Then
                                    angleCos -= .Orbit(lower).TriangleMetricPoint.R
                                    angleSin -= .Orbit(lower).TriangleMetricPoint.I
                                End If
                            End With
                    End Select

                    angle = Atan2(angleSin, angleCos)

                End If


                ' Turns the angle by half a turn while keeping it within −π to π: positive angles
                ' lose π and the rest gain π.
                If rotate180 Then
                    If angle > 0 Then angle -= PI Else angle += PI
                End If


                ' AsValue puts the angle in the value output and zeroes the angle output.
                ' Otherwise the value is vMin and the angle goes into the Short output. In both
                ' cases the index is the minimum step.
                If asValue Then
                    resultValue = CSng(angle)
                    alternateAngle = 0
                    alternatePointIndex = CType(sMin, Short)
                Else
                    resultValue = CSng(vMin)
                    alternateAngle = CType(angle * 10430.060040584269, Short)
                    alternatePointIndex = CType(sMin, Short)
                End If


            ' Averages over the window. With ComputeValue it averages the ratio of each sampled
            ' step's value to the previous step's value; with ComputeAngle it averages the
            ' direction of the orbit vectors. Both can run, and when AsValue is set the angle
            ' overwrites the value result.
            Case AlternateMap.AverageValue

                Dim valueType As ValueTypeMap = CType(m_ValueType.Data.R, ValueTypeMap)

                Dim averageType As AverageTypeMap = CType(m_AverageType.Data.R, AverageTypeMap)

                Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                Dim modDwell As Integer = CInt(m_AlternateModDwell.Data.R)

                Dim computeValue As Boolean = (m_ComputeValue.Data.R <> 0)
                Dim computeAngle As Boolean = (m_ComputeAngle.Data.R <> 0)

                Dim angleFactor As Integer = CInt(m_AngleFactor.Data.R)
                Dim anglePower As Single = CSng(m_AnglePower.Data.R)

                Dim quadraticValue As Boolean = (m_QuadraticValue.Data.R <> 0)
                Dim quadraticAngle As Boolean = (m_QuadraticAngle.Data.R <> 0)
                Dim rotate180 As Boolean = (m_Rotate180.Data.R <> 0)
                Dim asValue As Boolean = (m_AsValue.Data.R <> 0)

                Dim angleVertex As Integer = CInt(m_AngleVertex.Data.R)

                Dim vMin As Double
                Dim v As Double
                Dim s, sMin As Integer
                Dim vNormal As Boolean

                Dim xCos As Double          ' cos(smooth angle)
                Dim xSin As Double          ' sin(smooth angle)
                Dim angleCos As Double      ' cos(vertex angle)
                Dim angleSin As Double      ' sin(vertex angle)
                Dim angle As Double
                Dim r As Double

                Dim lower As Integer

                Dim sumR, sumCos, sumSin As Double
                Dim t1 As ComplexNumber

                Dim count1 As Integer

                Dim oldR, oldAngle As Double

                Dim activeCount As Integer

                If orbitReductionFactor < minDwell Then Exit Select

                If orbitReductionFactor < maxDwell Then maxDwell = orbitReductionFactor

                If bailout OrElse maxDwell <> orbitReductionFactor OrElse modDwell <> 1 Then
                    vNormal = False
                Else
                    vNormal = True
                End If


                If computeValue Then


                    ' Ratios need a previous step, so the scan starts at step 2 or at minDwell,
                    ' whichever is larger.
                    sMin = 2
                    vMin = 0 : sumR = 0 : oldR = 0 : v = 0 : count1 = 0 : activeCount = 0

                    If sMin < minDwell Then sMin = minDwell


                    For s = sMin To maxDwell

                        If activeCount = 0 Then

                            Select Case valueType

                                Case ValueTypeMap.Magnitude
                                    oldR = m_Fractal.Orbit(s - 1).Value
                                    v = m_Fractal.Orbit(s).Value


                                Case ValueTypeMap.OrbitTransformation

                                    t1 = m_Fractal.Orbit(s - 1).OrbitTransformationPoint
                                    oldR = t1.R * t1.R + t1.I * t1.I

                                    t1 = m_Fractal.Orbit(s).OrbitTransformationPoint
                                    v = t1.R * t1.R + t1.I * t1.I

                                    ' Type2 weights the transformed or triangle values by each
                                    ' step's orbit Value.
                                    If averageType = AverageTypeMap.Type2 Then
                                        oldR *= m_Fractal.Orbit(s - 1).Value
                                        v *= m_Fractal.Orbit(s).Value
                                    End If

                                Case ValueTypeMap.TriangleMetric
                                    oldR = m_Fractal.Orbit(s - 1).TriangleMetricValue
                                    v = m_Fractal.Orbit(s).TriangleMetricValue
                                    If averageType = AverageTypeMap.Type2 Then
                                        oldR *= m_Fractal.Orbit(s - 1).Value
                                        v *= m_Fractal.Orbit(s).Value
                                    End If

                            End Select

                            ' A nonzero AngleFactor scales both values by angle terms before the
                            ' ratio is taken (see ApplyAngleFactor).
                            If angleFactor Then ApplyAngleFactor(angleFactor, s, oldR, v)

                            ' Steps where both values are zero are skipped; if only one is zero
                            ' the ratio is 0. vMin is reused here to hold the sum before this
                            ' step, for the vNormal blend.
                            If v <> 0 OrElse oldR <> 0 Then

                                vMin = sumR

                                ' Dividing the smaller value by the larger keeps r between 0 and 1
                                ' for non-negative values. Example: 3 and 4 give 0.75 in either
                                ' order.
                                If oldR < v Then
                                    r = oldR / v
                                Else
                                    r = v / oldR
                                End If

                                If quadraticValue Then
                                    sumR += r * r
                                Else
                                    sumR += r
                                End If

                                count1 += 1

                            End If


                            activeCount = modDwell - 1

                        Else

                            activeCount -= 1

                        End If


                    Next

                    ' The previous sum is averaged over count1 − 1 steps and the final sum over
                    ' count1. Example: ratios 0.5 then 0.8 give 0.5 and 0.65; with vNormal and
                    ' p.Magnitude 0.4 the result is 0.5 + 0.15·0.4 = 0.56.
                    If count1 > 1 Then
                        If quadraticValue Then
                            vMin = Sqrt(vMin / (count1 - 1))
                            sumR = Sqrt(sumR / count1)
                        Else
                            vMin /= count1 - 1
                            sumR /= count1
                        End If
                    End If


                    If vNormal Then
                        resultValue = CSng(vMin + (sumR - vMin) * p.Magnitude)
                    Else
                        resultValue = CSng(sumR)
                    End If

                End If

                ' Averages directions over all sampled steps from minDwell. oldAngle and oldR are
                ' reused to hold the previous cosine and sine sums.
                If computeAngle Then

                    oldAngle = 0 : sumCos = 0 : oldR = 0 : sumSin = 0 : count1 = 0 : activeCount = 0

                    For s = minDwell To maxDwell

                        If activeCount = 0 Then

                            Select Case angleVertex
                                Case 0
                                    lower = 0
                                Case 1
                                    lower = s - 1
                                Case 2
                                    lower = s - 2
                            End Select

                            Select Case valueType
                                Case ValueTypeMap.Magnitude
                                    With m_Fractal
                                        angleCos = .Orbit(s).Point.R
                                        angleSin = .Orbit(s).Point.I
                                        If lower > 0 Then
                                            angleCos -= .Orbit(lower).Point.R
                                            angleSin -= .Orbit(lower).Point.I
                                        End If
                                    End With
                                Case ValueTypeMap.OrbitTransformation
                                    With m_Fractal
                                        angleCos = .Orbit(s).OrbitTransformationPoint.R
                                        angleSin = .Orbit(s).OrbitTransformationPoint.I
                                        If lower > 0 Then
                                            angleCos -= .Orbit(lower).OrbitTransformationPoint.R
                                            angleSin -= .Orbit(lower).OrbitTransformationPoint.I
                                        End If
                                    End With
                                Case ValueTypeMap.TriangleMetric
                                    With m_Fractal
                                        angleCos = .Orbit(s).TriangleMetricPoint.R
                                        angleSin = .Orbit(s).TriangleMetricPoint.I
                                        If lower > 0 Then
                                            angleCos -= .Orbit(lower).TriangleMetricPoint.R
                                            angleSin -= .Orbit(lower).TriangleMetricPoint.I
                                        End If
                                    End With
                            End Select

                            ' r is the squared length here, so AnglePower applies to the squared
                            ' length. Power 1 therefore divides the vector by |z|², not by |z| as
                            ' the other mappings do.
                            r = angleCos * angleCos + angleSin * angleSin

                            If r <> 0 Then

                                oldAngle = sumCos
                                oldR = sumSin

                                Select Case anglePower
                                    Case 1
                                    Case 2
                                        r *= r
                                    Case 3
                                        r *= r * r
                                    Case 0.5
                                        r = Sqrt(r)
                                    Case Else
                                        r = r ^ anglePower
                                End Select

                                xCos = angleCos / r
                                xSin = angleSin / r

                                If quadraticAngle Then
                                    sumCos += xCos * xCos
                                    sumSin += xSin * xSin
                                Else
                                    sumCos += xCos
                                    sumSin += xSin
                                End If

                                count1 += 1

                            End If

                            activeCount = modDwell - 1

                        Else
                            activeCount -= 1
                        End If

                    Next

                    If count1 > 1 Then
                        If quadraticAngle Then
                            oldAngle = Sqrt(oldAngle / (count1 - 1))
                            oldR = Sqrt(oldR / (count1 - 1))
                            sumCos = Sqrt(sumCos / count1)
                            sumSin = Sqrt(sumSin / count1)
                        Else
                            oldAngle /= count1 - 1
                            oldR /= count1 - 1
                            sumCos /= count1
                            sumSin /= count1
                        End If
                    End If


                    If vNormal Then
                        angle = Atan2(oldR + (sumSin - oldR) * p.Magnitude, oldAngle + (sumCos - oldAngle) * p.Magnitude)
                    Else
                        angle = Atan2(sumSin, sumCos)
                    End If

                    If quadraticAngle Then
                        angle = 4 * angle - PI
                    End If

                    If rotate180 Then
                        If angle > 0 Then angle -= PI Else angle += PI
                    End If

                    ' AsValue overwrites any ratio result computed above with the angle, and the
                    ' angle output stays zero.
                    If asValue Then
                        resultValue = CSng(angle)
                    Else
                        alternateAngle = CType(angle * 10430.060040584269, Short)
                    End If

                    ' The index records the quadrant of the final angle: 0 for [0, π/2), 1 for π/2
                    ' and above, 3 for [−π/2, 0) and 2 below −π/2.
                    If angle < 0 Then
                        If angle < -PiOver2 Then
                            alternatePointIndex = 2
                        Else
                            alternatePointIndex = 3
                        End If
                    Else
                        If angle < PiOver2 Then
                            alternatePointIndex = 0
                        Else
                            alternatePointIndex = 1
                        End If
                    End If


                End If

            ' Collects the length of the chosen orbit point at each sampled step into m_Values, or
            ' its change from the previous step when BlendDelta is set. Blend.Apply then reduces
            ' those values to one result.
            Case AlternateMap.BlendedValue

                Dim valueType As ValueTypeMap = CType(m_ValueType.Data.R, ValueTypeMap)

                Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                Dim modDwell As Integer = CInt(m_AlternateModDwell.Data.R)

                Dim blendType As Blend.BlendType = CType(m_Blend.Data.R, Blend.BlendType)
                Dim blendArgR As Double = m_BlendArgR.Data.R
                Dim blendDelta As Boolean = (m_BlendDelta.Data.R <> 0)

                If orbitReductionFactor < minDwell Then Exit Select

                If orbitReductionFactor < maxDwell Then maxDwell = orbitReductionFactor

                Dim alternateValueNew, alternateValueOld, alternateValueBlend As Double
                Dim pointNew As ComplexNumber

                alternateValueOld = 0

                ' alternateValueNew is seeded from step minDwell − 1 so the first delta has a
                ' predecessor; minDwell must be at least 1.
                Dim i As Integer = minDwell - 1

                Select Case valueType
                    Case ValueTypeMap.Magnitude
                        pointNew = m_Fractal.Orbit(i).Point
                    Case ValueTypeMap.OrbitTransformation
                        pointNew = m_Fractal.Orbit(i).OrbitTransformationPoint
                    Case ValueTypeMap.TriangleMetric
                        pointNew = m_Fractal.Orbit(i).TriangleMetricPoint
                End Select

                alternateValueNew = Sqrt(pointNew.R * pointNew.R + _
                                         pointNew.I * pointNew.I)

                ' Number of sampled steps is Int((max − min) / mod) + 1. Example: steps 1 to 10
                ' with stride 3 give 4 samples (1, 4, 7, 10).
                Dim valuesCount As Integer = Int((maxDwell - minDwell) / modDwell) + 1

                If m_ValuesSize < valuesCount Then
                    ReDim m_Values(valuesCount - 1)
                    m_ValuesSize = valuesCount
                End If

                Dim hold, nextTrapped As Integer

                For i = minDwell To maxDwell

                    Select Case valueType
                        Case ValueTypeMap.Magnitude
                            pointNew = m_Fractal.Orbit(i).Point
                        Case ValueTypeMap.OrbitTransformation
                            pointNew = m_Fractal.Orbit(i).OrbitTransformationPoint
                        Case ValueTypeMap.TriangleMetric
                            pointNew = m_Fractal.Orbit(i).TriangleMetricPoint
                    End Select

                    ' The previous length is updated on every step, not just on sampled ones, so
                    ' BlendDelta measures the change over one step even when a stride is set.
                    alternateValueOld = alternateValueNew
                    alternateValueNew = Sqrt(pointNew.R * pointNew.R + _
                                             pointNew.I * pointNew.I)

                    If hold = 0 Then

                        If blendDelta Then
                            m_Values(nextTrapped).R = alternateValueNew - alternateValueOld
                        Else
                            m_Values(nextTrapped).R = alternateValueNew
                        End If

                        nextTrapped = nextTrapped + 1

                        hold = modDwell - 1

                    Else
                        hold -= 1
                    End If

                Next

                ' nextTrapped is passed as the number of filled entries; the buffer may be longer
                ' because of earlier points.
                alternateValueBlend = Blend.Apply(blendType, blendArgR, True, m_Values, nextTrapped)

                ' The blend result is clamped to Single.MaxValue before narrowing.
                If alternateValueBlend > Single.MaxValue Then

                    resultValue = Single.MaxValue

                Else
                    resultValue = CSng(alternateValueBlend)
                End If

            ' Runs the trap array at each sampled dwell and collects the trapped entries in
            ' tArray. The blend processor then picks one entry, whose trap value, angle and a
            ' selected index field become the outputs.
            Case AlternateMap.OrbitTrap

                Dim trapType As AlternateIndexMap = CType(m_AlternateIndexMapping.Data.R, AlternateIndexMap)

                Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                Dim modDwell As Integer = CInt(m_AlternateModDwell.Data.R)
                Dim maxValue As Single = CSng(m_AlternateMaxValue.Data.R)

                Dim ts As Integer
                Dim s As Integer
                Dim t0 As SamplePoint
                Dim tArray() As SamplePoint
                Dim xSamplesCount As Integer
                Dim hold, nextTrapped As Integer

                ' t0 starts from p, and only its Dwell is changed for each step before it is
                ' handed to the trap array.
                t0 = p

                nextTrapped = 0
                hold = 0

                If orbitReductionFactor < minDwell Then Exit Select

                If orbitReductionFactor < maxDwell Then maxDwell = orbitReductionFactor

                ' tArray is sized as samples × TrappedArrayCount, and ReDim adds one more slot
                ' because it takes an upper bound. Example: 10 samples and 3 traps give ReDim
                ' tArray(30), which is 31 slots.
                xSamplesCount = CInt(Int((maxDwell - minDwell) / modDwell) + 1)

                xSamplesCount *= OrbitTrapArray.TrappedArrayCount

                ReDim tArray(xSamplesCount)

                For s = minDwell To maxDwell

                    If hold = 0 Then

                        t0.Dwell = CShort(s)
                        OrbitTrapArray.Apply(t0, tArray, nextTrapped)
                        hold = modDwell - 1

                    Else
                        hold -= 1
                    End If

                Next


                ' From here on nextTrapped is used as the count of filled entries, and Apply
                ' returns the index of the chosen one.
                ts = m_BlendProcessor.Apply(tArray, nextTrapped)

                With tArray(ts)
                    ' TrapDwell is overwritten with the entry's Dwell before the index is chosen.
                    .TrapDwell = .Dwell
                    resultValue = Abs(.TrapValue)
                    alternateAngle = .TrapAngle
                    Select Case trapType
                        Case AlternateIndexMap.TrapIndex : alternatePointIndex = .TrapIndex
                        Case AlternateIndexMap.TrapDelta : alternatePointIndex = .TrapDelta
                        Case AlternateIndexMap.TrapDwell : alternatePointIndex = .TrapDwell
                        ' CombinedIndex packs three fields as 63·TrapIndex + 31·TrapDelta +
                        ' TrapDwell. Example: 2, 1 and 5 give 126 + 31 + 5 = 162.
                        Case AlternateIndexMap.CombinedIndex : alternatePointIndex = CType(63S * .TrapIndex + 31S * .TrapDelta + .TrapDwell, Short)
                    End Select
                End With

                ' The value output is capped at AlternateMaxValue.
                If resultValue > maxValue Then resultValue = maxValue

            ' Like OrbitTrap, but the minimum absolute trap value is found here. The value and
            ' index outputs become that minimum and its dwell. ComputeAngle optionally averages
            ' the orbit point directions, weighted by closeness to the minimum as in MinimumValue.
            Case AlternateMap.OrbitTrapMinimum

                Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                Dim modDwell As Integer = CInt(m_AlternateModDwell.Data.R)
                Dim maxValue As Single = CSng(m_AlternateMaxValue.Data.R)
                Dim anglePower As Single = CSng(m_AnglePower.Data.R)
                Dim computeAngle As Boolean = (m_ComputeAngle.Data.R <> 0)

                Dim v, vMin, vMax As Double
                Dim dMin, dMax As Integer
                Dim xCos As Double          ' cos(smooth angle)
                Dim xSin As Double          ' sin(smooth angle)
                Dim angleCos As Double      ' cos(vertex angle)
                Dim angleSin As Double      ' sin(vertex angle)
                Dim pointAngle As Double
                Dim ar As Double
                Dim i0, i1 As Integer
                Dim t0 As SamplePoint
                Dim tArray() As SamplePoint
                Dim xSamplesCount As Integer
                Dim vNormal As Boolean
                Dim quadraticAngle As Boolean = (m_QuadraticAngle.Data.R <> 0)
                Dim rotate180 As Boolean = (m_Rotate180.Data.R <> 0)
                Dim asValue As Boolean = (m_AsValue.Data.R <> 0)
                Dim iSum, iCos, iSin As Double
                Dim iSum0, iCos0, iSin0 As Double
                Dim t As Double
                Dim hold, nextTrapped As Integer


                t0 = p
                nextTrapped = 0
                hold = 0

                If orbitReductionFactor < minDwell Then
                    Exit Select
                End If

                If orbitReductionFactor < maxDwell Then
                    maxDwell = orbitReductionFactor
                End If

                If bailout OrElse maxDwell <> orbitReductionFactor OrElse modDwell <> 1 Then
                    vNormal = False
                Else
                    vNormal = True
                End If

                ' Sized the same way as in OrbitTrap: sampled steps times TrappedArrayCount, plus
                ' one slot.
                xSamplesCount = Int((maxDwell - minDwell) / modDwell) + 1

                xSamplesCount *= OrbitTrapArray.TrappedArrayCount

                ReDim tArray(xSamplesCount)


                For i0 = minDwell To maxDwell

                    If hold = 0 Then

                        t0.Dwell = CShort(i0)
                        OrbitTrapArray.Apply(t0, tArray, nextTrapped)
                        hold = modDwell - 1

                    Else

                        hold -= 1

                    End If

                Next

                vMin = Double.MaxValue
                vMax = 0#

                ' Trap values are made non-negative and capped at AlternateMaxValue before they
                ' are compared; ties keep the earliest entry.
                For i0 = 0 To nextTrapped - 1
                    v = tArray(i0).TrapValue
                    If v < 0 Then v = -v
                    If v > maxValue Then v = maxValue
                    If v < vMin Then vMin = v : dMin = tArray(i0).Dwell
                    If v > vMax Then vMax = v : dMax = tArray(i0).Dwell
                Next

                resultValue = 0 : alternateAngle = 0 : alternatePointIndex = 0


                ' With no trapped entries vMin is still Double.MaxValue, so zeros are stored.
                If vMin > vMax Then Exit Select


                resultValue = CSng(vMin)
                alternatePointIndex = CType(dMin, Short)


                If computeAngle Then


                    ' ar is the value range. Each entry's weight t runs from 1 at vMin to 0 at
                    ' vMax, or is 1 for every entry when the range is 0.
                    ar = vMax - vMin : iCos = 0 : iSin = 0 : iSum = 0

                    For i0 = 0 To nextTrapped - 1

                        v = tArray(i0).TrapValue
                        If v < 0 Then v = -v
                        If v > maxValue Then v = maxValue
                        i1 = tArray(i0).Dwell

                        If ar = 0 Then
                            t = 1
                        Else
                            t = 1 - (v - vMin) / ar
                        End If

                        ' Directions here always use the plain orbit Point at the entry's dwell,
                        ' measured from the origin; this mapping has no vertex option.
                        With m_Fractal
                            angleCos = .Orbit(i1).Point.R
                            angleSin = .Orbit(i1).Point.I
                        End With

                        v = Sqrt(angleCos * angleCos + angleSin * angleSin)

                        ' Zero-length points are skipped. The sums before this entry are kept for
                        ' the vNormal blend.
                        If v <> 0 Then
                            iCos0 = iCos
                            iSin0 = iSin
                            iSum0 = iSum
                            Select Case anglePower
                                Case 1
                                Case 2
                                    v *= v
                                Case 3
                                    v *= v * v
                                Case 0.5
                                    v = Sqrt(v)
                                Case Else
                                    v = v ^ anglePower
                            End Select
                            xCos = angleCos / v
                            xSin = angleSin / v
                            If quadraticAngle Then
                                iCos += t * xCos * xCos
                                iSin += t * xSin * xSin
                            Else
                                iCos += t * xCos
                                iSin += t * xSin
                            End If
                            iSum += t
                        End If

                    Next


                    ' Averaging happens only when an entry before the last contributing one
                    ' carried weight.
                    If iSum0 > 0 Then
                        If quadraticAngle Then
                            iCos0 = Sqrt(iCos0 / iSum0)
                            iSin0 = Sqrt(iSin0 / iSum0)
                            iCos = Sqrt(iCos / iSum)
                            iSin = Sqrt(iSin / iSum)
                        Else
                            iCos0 /= iSum0
                            iSin0 /= iSum0
                            iCos /= iSum
                            iSin /= iSum
                        End If
                    End If


                    If vNormal Then
                        pointAngle = Atan2(iSin0 + (iSin - iSin0) * p.Magnitude, iCos0 + (iCos - iCos0) * p.Magnitude)
                    Else
                        pointAngle = Atan2(iSin, iCos)
                    End If

                    If quadraticAngle Then
                        pointAngle = 4 * pointAngle - PI
                    End If

                    If rotate180 Then
                        If pointAngle > 0 Then pointAngle -= PI Else pointAngle += PI
                    End If


                    ' AsValue replaces the minimum value with the angle, while the index output
                    ' keeps the dwell of the minimum.
                    If asValue Then
                        resultValue = CSng(pointAngle)
                    Else
                        alternateAngle = CType(pointAngle * 10430.060040584269, Short)
                    End If

                End If

            ' When the transformation array is required, finds the sampled step whose transformed
            ' orbit point is shortest, optionally after the shape adjustment. It reports that
            ' length, the point's direction and the step. When the array is not required, zeros
            ' are stored.
            Case AlternateMap.TransformedValueMinimum


                If Me.TransformationArray.IsRequired Then

                    Dim shapeTransformationActive As Boolean = (m_ShapeTransformationActive.Data.R <> 0)

                    Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                    Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                    Dim modDwell As Integer = CInt(m_AlternateModDwell.Data.R)
                    Dim angleVertex As Integer = CInt(m_AngleVertex.Data.R)

                    Dim vMin As Double = Double.MaxValue
                    Dim v As Double
                    Dim sMin, s As Integer
                    Dim t11 As ComplexNumber
                    Dim tMin As ComplexNumber


                    If orbitReductionFactor < minDwell Then Exit Select

                    If orbitReductionFactor < maxDwell Then maxDwell = orbitReductionFactor

                    For s = minDwell To maxDwell

                        ' The stride is tested here with Mod instead of a countdown; both forms
                        ' sample minDwell, minDwell + modDwell, and so on.
                        If modDwell = 1 OrElse (s - minDwell) Mod modDwell = 0 Then

                            t11 = m_Fractal.Orbit(s).Point

                            ' Only steps for which ApplyAll returns True are considered, and the
                            ' length is measured on t11 after the call.
                            If Me.TransformationArray.ApplyAll(t11) Then

                                v = Sqrt(t11.R * t11.R + t11.I * t11.I)

                                If shapeTransformationActive Then

                                    Dim shapeDelta As Double = Me.ShapeTransformationSet.ComputeShapeDelta(s, t11.R, t11.I)

                                    v -= shapeDelta
                                    If v < 0 Then v = -v

                                End If

                                If v < vMin Then

                                    vMin = v
                                    tMin = t11
                                    sMin = s

                                    ' AngleVertex 1 measures the direction relative to the orbit
                                    ' point that t11 was taken from; 0 and 2 keep the direction
                                    ' from the origin.
                                    Select Case angleVertex

                                        Case 0

                                        Case 1

                                            tMin.R -= m_Fractal.Orbit(s).Point.R
                                            tMin.I -= m_Fractal.Orbit(s).Point.I

                                        Case 2

                                    End Select

                                End If
                            End If
                        End If
                    Next

                    ' If no step was accepted, vMin is still Double.MaxValue and is clamped to
                    ' Single.MaxValue. tMin then stays zero, Atan2(0, 0) gives 0, and sMin stays
                    ' 0.
                    If vMin > Single.MaxValue Then vMin = Single.MaxValue
                    resultValue = CType(vMin, Single)

                    alternateAngle = CType(Atan2(tMin.I, tMin.R) * 10430.060040584269, Short)
                    alternatePointIndex = CType(sMin, Short)

                End If

            ' Averages over every step of the window (no stride) for which ApplyAll returns True.
            ' With ComputeValue it averages transformed lengths (Type1) or ratios of consecutive
            ' lengths (Type2); with ComputeAngle it averages directions. It uses the same vNormal
            ' blend and quadrant index as AverageValue.
            Case AlternateMap.TransformedValueAverage

                If Me.TransformationArray.IsRequired Then

                    Dim averageType As AverageTypeMap = CType(m_AverageType.Data.R, AverageTypeMap)
                    Dim minDwell As Integer = CInt(m_AlternateMinDwell.Data.R)
                    Dim maxDwell As Integer = CInt(m_AlternateMaxDwell.Data.R)
                    Dim computeValue As Boolean = (m_ComputeValue.Data.R <> 0)
                    Dim computeAngle As Boolean = (m_ComputeAngle.Data.R <> 0)
                    Dim angleVertex As Integer = CInt(m_AngleVertex.Data.R)
                    Dim angleFactor As Integer = CInt(m_AngleFactor.Data.R)
                    Dim anglePower As Single = CSng(m_AnglePower.Data.R)

                    Dim quadraticValue As Boolean = (m_QuadraticValue.Data.R <> 0)
                    Dim quadraticAngle As Boolean = (m_QuadraticAngle.Data.R <> 0)
                    Dim rotate180 As Boolean = (m_Rotate180.Data.R <> 0)
                    Dim asValue As Boolean = (m_AsValue.Data.R <> 0)


                    Dim v0 As Double
                    Dim v As Double
                    Dim p0 As Double = 0
                    Dim p1 As Double = 0
                    Dim q0 As Double = 0
                    Dim q1 As Double = 0
                    Dim r0 As Double = 0
                    Dim r1 As Double = 0
                    Dim c1 As Integer = 0
                    Dim c2 As Integer = 0
                    Dim s As Integer
                    Dim t11 As ComplexNumber
                    Dim rr As Double
                    Dim xR, xI As Double
                    Dim angle As Double
                    Dim vNormal As Boolean
                    Dim otx, oty As Double


                    If orbitReductionFactor < minDwell Then Exit Select

                    If orbitReductionFactor < maxDwell Then maxDwell = orbitReductionFactor

                    ' modDwell is not read in this mapping, so vNormal only checks for bailout and
                    ' whether the window reaches the orbit's end.
                    If bailout OrElse maxDwell <> orbitReductionFactor Then
                        vNormal = False
                    Else
                        vNormal = True
                    End If


                    For s = minDwell To maxDwell

                        t11 = m_Fractal.Orbit(s).Point

                        If Me.TransformationArray.ApplyAll(t11) Then

                            If computeValue Then

                                Select Case averageType

                                    Case AverageTypeMap.Type1

                                        v = Sqrt(t11.R * t11.R + t11.I * t11.I)

                                        ' p0 keeps the sum before this step for the vNormal blend.
                                        p0 = p1
                                        If quadraticValue Then p1 += v * v Else p1 += v

                                        c1 += 1

                                    Case AverageTypeMap.Type2

                                        v = Sqrt(t11.R * t11.R + t11.I * t11.I)
                                        If angleFactor Then otx = Atan2(t11.I, t11.R)

                                        ' Ratios start at step 2. v0 and oty carry the previous
                                        ' accepted step's length and angle and are updated after
                                        ' every accepted step.
                                        If s > 1 Then

                                            ' The previous and current angles are passed so the
                                            ' factor can scale v0 and v.
                                            If angleFactor Then ApplyAngleFactor(angleFactor, oty, otx, v0, v)

                                            If v0 <> 0 OrElse v <> 0 Then

                                                p0 = p1

                                                If v0 < v Then
                                                    rr = v0 / v
                                                Else
                                                    rr = v / v0
                                                End If

                                                If quadraticValue Then
                                                    p1 += rr * rr
                                                Else
                                                    p1 += rr
                                                End If

                                                c1 += 1

                                            End If

                                        End If

                                        v0 = v
                                        oty = otx

                                End Select
                            End If

                            If computeAngle Then

                                Select Case angleVertex

                                    Case 0
                                        ' no action required
                                    Case 1
                                        ' Vertex 1 subtracts the orbit point that t11 came from;
                                        ' the other vertices keep the direction from the origin.
                                        t11.R -= m_Fractal.Orbit(s).Point.R
                                        t11.I -= m_Fractal.Orbit(s).Point.I

                                End Select

                                ' This is the plain length, not the squared one, before AnglePower
                                ' is applied.
                                v = Sqrt(t11.R * t11.R + t11.I * t11.I)
                                If v <> 0 Then

                                    q0 = q1
                                    r0 = r1
                                    Select Case anglePower
                                        Case 1
                                        Case 2
                                            v *= v
                                        Case 3
                                            v *= v * v
                                        Case 0.5
                                            v = Sqrt(v)
                                        Case Else
                                            v = v ^ anglePower
                                    End Select
                                    xR = t11.R / v
                                    xI = t11.I / v

                                    If quadraticAngle Then
                                        q1 += xR * xR
                                        r1 += xI * xI
                                    Else
                                        q1 += xR
                                        r1 += xI
                                    End If

                                    c2 += 1

                                End If

                            End If


                        End If

                    Next

                    ' Same averaging as AverageValue: the previous sum over count − 1 steps, the
                    ' final sum over count, then the optional blend by p.Magnitude.
                    If computeValue Then
                        If c1 > 1 Then
                            If quadraticValue Then
                                p0 = Sqrt(p0 / (c1 - 1))
                                p1 = Sqrt(p1 / c1)
                            Else
                                p0 /= c1 - 1
                                p1 /= c1
                            End If
                        End If
                        If vNormal Then
                            resultValue = CSng(p0 + (p1 - p0) * p.Magnitude)
                        Else
                            resultValue = CSng(p1)
                        End If
                    End If


                    If computeAngle Then
                        If c2 > 1 Then
                            If quadraticAngle Then
                                q0 = Sqrt(q0 / (c2 - 1))
                                r0 = Sqrt(r0 / (c2 - 1))
                                q1 = Sqrt(q1 / c2)
                                r1 = Sqrt(r1 / c2)
                            Else
                                q0 /= c2 - 1
                                r0 /= c2 - 1
                                q1 /= c2
                                r1 /= c2
                            End If
                        End If

                        If vNormal Then
                            angle = Atan2(r0 + (r1 - r0) * p.Magnitude, q0 + (q1 - q0) * p.Magnitude)
                        Else
                            angle = Atan2(r1, q1)
                        End If

                        If quadraticAngle Then
                            angle = 4 * angle - PI
                        End If

                        If rotate180 Then
                            If angle > 0 Then angle -= PI Else angle += PI
                        End If

                        If asValue Then
                            resultValue = CSng(angle)
                        Else
                            alternateAngle = CType(angle * 10430.060040584269, Short)
                        End If

                        If angle < 0 Then
                            If angle < -PiOver2 Then
                                alternatePointIndex = 2
                            Else
                                alternatePointIndex = 3
                            End If
                        Else
                            If angle < PiOver2 Then
                                alternatePointIndex = 0
                            Else
                                alternatePointIndex = 1
                            End If
                        End If

                    End If

                End If

            ' Applies a statistic over the fractal's Trapped entries after turning each one into a
            ' number, and stores the result as the value; the angle and index outputs stay zero.
            ' When there are no trapped entries the value is zero.
            Case AlternateMap.OrbitTrapStatistic

                Dim recomputeAngle As Boolean

                If m_Fractal.TrappedCount Then

                    Dim trapValueKind As TrapValueType = CType(m_TrapValueType.Data.R, TrapValueType)
                    Dim trapValueStatistic As TrapValueStatisticType = CType(m_TrapValueStatistic.Data.R, TrapValueStatisticType)

                    ' The angle kinds also feed Cos and Sin sums in the mean statistics, so those
                    ' means are taken over directions rather than plain numbers.
                    If trapValueKind = TrapValueType.TrapAngle OrElse trapValueKind = TrapValueType.TrapAngleBounce Then
                        recomputeAngle = True
                    Else
                        recomputeAngle = False
                    End If

                    Dim t As Double
                    Dim i As Integer
                    Dim meanSinSum As Double
                    Dim meanCosSum As Double
                    Dim t1 As Double
                    Dim angleR As Double
                    Dim cosR As Double
                    Dim sinR As Double
                    Dim lowValue As Double
                    Dim lowIndex As Integer


                    ' initial result

                    Select Case trapValueStatistic
                        Case TrapValueStatisticType.MinimumValue : t = 1                  'normalized minimum value can be 1
                        Case TrapValueStatisticType.MaximumValue : t = 0                  'normalized maximum value can be 0
                        Case TrapValueStatisticType.Sum : t = 0                       'initial total will be 0
                        Case TrapValueStatisticType.InvertedSum : t = 0                       'initial total will be 0
                        Case TrapValueStatisticType.ExponentialSum : t = 0                       'initial total will be 0
                        Case TrapValueStatisticType.Product : t = 1                       'initial result will be 1
                        Case TrapValueStatisticType.InvertedProduct : t = 1                       'initial result will be 1
                        Case TrapValueStatisticType.ArithmeticMean : meanCosSum = 0 : meanSinSum = 0 : t = 0
                        Case TrapValueStatisticType.GeometricMean : meanCosSum = 1 : meanSinSum = 1 : t = 1
                        Case TrapValueStatisticType.QuadraticMean : meanCosSum = 0 : meanSinSum = 0 : t = 0
                        Case TrapValueStatisticType.AlternatingAverage1 : t = 1
                        Case TrapValueStatisticType.AlternatingAverage2 : t = 1
                        Case TrapValueStatisticType.ValueAtMinimumTrapValue : lowValue = Double.MaxValue : t = 0
                        Case TrapValueStatisticType.ValueAtMaximumTrapValue : lowValue = Double.MinValue : t = 0
                        Case TrapValueStatisticType.ValueAtMinimumDwell : lowIndex = Int32.MaxValue : t = 0
                        Case TrapValueStatisticType.ValueAtMaximumDwell : lowIndex = Int32.MinValue : t = 0
                    End Select

                    For i = 0 To m_Fractal.TrappedCount - 1

                        With m_Fractal.Trapped(i)

                            ' normalize trap value
                            Select Case trapValueKind

                                Case TrapValueType.TrapValue
                                    t1 = .TrapValue
                                    If t1 < 0 Then t1 = -t1

                                Case TrapValueType.TrapDwell
                                    ' Dwell is scaled by the fractal's orbit-trap dwell range.
                                    ' Example: OTMinDwell 10, OTMaxDwell 29 and a dwell of 20 give
                                    ' 10 / 20 = 0.5.
                                    t1 = CShort(.Dwell - m_Fractal.OTMinDwell) / (CShort(m_Fractal.OTMaxDwell - m_Fractal.OTMinDwell) + 1)

                                Case TrapValueType.TrapAngle
                                    ' angleR is a scaled copy of TrapAngle that is used only in
                                    ' the Cos and Sin sums. t1 is another scaling of it, with
                                    ' negative results shifted up by 1.
                                    angleR = .TrapAngle * 9.587672516830327E-05
                                    t1 = .TrapAngle * 1.5259254737998596E-05
                                    If t1 < 0 Then t1 += 1

                                Case TrapValueType.TrapAngleBounce
                                    angleR = .TrapAngle * 9.587672516830327E-05
                                    ' Bounce doubles the scaled angle and folds negative results
                                    ' to positive instead of shifting them.
                                    t1 = .TrapAngle * 1.5259254737998596E-05 * 2
                                    If t1 < 0 Then t1 = -t1

                            End Select

                            ' update trap value statistic
                            Select Case trapValueStatistic

                                Case TrapValueStatisticType.MinimumValue
                                    If t1 < t Then t = t1

                                Case TrapValueStatisticType.MaximumValue
                                    If t1 > t Then t = t1

                                Case TrapValueStatisticType.Sum
                                    t += t1

                                Case TrapValueStatisticType.InvertedSum
                                    t += t1

                                Case TrapValueStatisticType.ExponentialSum
                                    t += Exp(-t1)

                                Case TrapValueStatisticType.Product
                                    t *= t1

                                Case TrapValueStatisticType.InvertedProduct
                                    t *= 1 - t1

                                Case TrapValueStatisticType.ArithmeticMean
                                    If recomputeAngle Then
                                        ' The angle kinds add unit-circle components, so the mean
                                        ' handles wraparound correctly.
                                        meanCosSum += Cos(angleR)
                                        meanSinSum += Sin(angleR)
                                    Else
                                        t += t1
                                    End If

                                Case TrapValueStatisticType.GeometricMean
                                    If recomputeAngle Then
                                        ' GeometricMean multiplies the components, and their
                                        ' magnitudes are rooted at the end.
                                        meanCosSum *= Cos(angleR)
                                        meanSinSum *= Sin(angleR)
                                    Else
                                        t *= t1
                                    End If

                                Case TrapValueStatisticType.QuadraticMean
                                    If recomputeAngle Then
                                        cosR = Cos(angleR)
                                        sinR = Sin(angleR)
                                        meanCosSum += cosR * cosR
                                        meanSinSum += sinR * sinR
                                    Else
                                        t += t1 * t1
                                    End If

                                ' Folds each value against the running result: t becomes 1 − |t −
                                ' t1|. Example: t 1 and t1 0.3 give 1 − 0.7 = 0.3; a next t1 of
                                ' 0.5 gives 1 − 0.2 = 0.8.
                                Case TrapValueStatisticType.AlternatingAverage1
                                    t -= t1
                                    If t < 0 Then t = -t
                                    t = 1 - t

                                ' t becomes |t + t1 − 1|. Example: t 1 and t1 0.3 give 0.3; a next
                                ' t1 of 0.5 gives |−0.2| = 0.2.
                                Case TrapValueStatisticType.AlternatingAverage2
                                    t += t1 - 1
                                    If t < 0 Then t = -t

                                ' Remembers t1 from the entry with the smallest absolute trap
                                ' value; the strict < keeps the first entry on ties.
                                Case TrapValueStatisticType.ValueAtMinimumTrapValue
                                    Dim temp As Double = m_Fractal.Trapped(i).TrapValue
                                    If temp < 0 Then temp = -temp
                                    If temp < lowValue Then lowValue = temp : t = t1

                                Case TrapValueStatisticType.ValueAtMaximumTrapValue
                                    Dim temp As Double = m_Fractal.Trapped(i).TrapValue
                                    If temp < 0 Then temp = -temp
                                    If temp > lowValue Then lowValue = temp : t = t1

                                ' Selects by the entry's dwell instead of its trap value.
                                Case TrapValueStatisticType.ValueAtMinimumDwell
                                    Dim temp As Integer = m_Fractal.Trapped(i).Dwell
                                    If temp < lowIndex Then lowIndex = temp : t = t1

                                Case TrapValueStatisticType.ValueAtMaximumDwell
                                    Dim temp As Integer = m_Fractal.Trapped(i).Dwell
                                    If temp > lowIndex Then lowIndex = temp : t = t1

                            End Select

                        End With

                    Next

                    Select Case trapValueStatistic

                        Case TrapValueStatisticType.MinimumValue

                        Case TrapValueStatisticType.MaximumValue

                        Case TrapValueStatisticType.Sum

                        Case TrapValueStatisticType.InvertedSum
                            ' InvertedSum is the entry count minus the sum. Example: 3 entries
                            ' summing to 1.2 give 1.8.
                            t = m_Fractal.TrappedCount - t

                        Case TrapValueStatisticType.ExponentialSum

                        Case TrapValueStatisticType.Product

                        Case TrapValueStatisticType.InvertedProduct
                            ' InvertedProduct becomes 1 − Π(1 − t1).
                            t = 1 - t


                        Case TrapValueStatisticType.ArithmeticMean
                            If recomputeAngle Then
                                ' Circular mean: the angle of the summed components expressed as a
                                ' fraction of a turn, with negative fractions shifted into 0–1.
                                t = Atan2(meanSinSum, meanCosSum) / TwoPi
                                If t < 0 Then t += 1
                            Else
                                t /= m_Fractal.TrappedCount
                            End If

                        Case TrapValueStatisticType.GeometricMean
                            If recomputeAngle Then
                                ' Taking absolute values keeps Atan2 between 0 and π/2, so 4·angle
                                ' − π spans −π to π before the division by 2π and the wrap into
                                ' 0–1.
                                If meanCosSum < 0 Then meanCosSum = -meanCosSum
                                If meanSinSum < 0 Then meanSinSum = -meanSinSum
                                cosR = 1 / m_Fractal.TrappedCount
                                meanCosSum = meanCosSum ^ cosR
                                meanSinSum = meanSinSum ^ cosR
                                t = (4 * Atan2(meanSinSum, meanCosSum) - PI) / TwoPi
                                If t < 0 Then t += 1
                            ElseIf t < 0 Then
                                t = -t
                                t = t ^ (1 / m_Fractal.TrappedCount)
                            Else
                                t = t ^ (1 / m_Fractal.TrappedCount)
                            End If

                        Case TrapValueStatisticType.QuadraticMean
                            If recomputeAngle Then
                                ' Root-mean-square of the components. The squares are
                                ' non-negative, so the same 4·angle − π mapping applies.
                                meanCosSum = Sqrt(meanCosSum / m_Fractal.TrappedCount)
                                meanSinSum = Sqrt(meanSinSum / m_Fractal.TrappedCount)
                                t = (4 * Atan2(meanSinSum, meanCosSum) - PI) / TwoPi
                                If t < 0 Then t += 1
                            Else
                                t = Sqrt(t / m_Fractal.TrappedCount)
                            End If

                        Case TrapValueStatisticType.AlternatingAverage1

                        Case TrapValueStatisticType.AlternatingAverage2

                        Case TrapValueStatisticType.ValueAtMinimumTrapValue

                        Case TrapValueStatisticType.ValueAtMaximumTrapValue

                        Case TrapValueStatisticType.ValueAtMinimumDwell

                        Case TrapValueStatisticType.ValueAtMaximumDwell

                    End Select

                    ' Results above 1 keep only their fractional part, and exact whole numbers
                    ' become 1. Example: 2.3 gives 0.3, and 3 gives 1.
                    If t > 1 Then
                        t -= Floor(t)
                        If t = 0 Then t = 1
                    End If

                    resultValue = CSng(t)

                End If

        End Select

        ' Writes the three outputs into the slot fixed at construction. This runs for every
        ' mapping, so None and early exits store zeros.
        If m_IsAlternate1 Then
            p.Alternate1Value = resultValue
            p.Alternate1Angle = alternateAngle
            p.Alternate1Index = alternatePointIndex

        Else
            p.Alternate2Value = resultValue
            p.Alternate2Angle = alternateAngle
            p.Alternate2Index = alternatePointIndex

        End If

    End Sub


End Class

End Namespace
