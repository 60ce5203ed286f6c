' Holds an ordered list of orbit trap items together with the settings that control them: which
' orbit point feeds them, how two transformation stages and a symmetry stage reshape that point,
' how each result's index and delta are remapped, and how results are blended and enveloped. Load,
' Save, Copy, Equals and Clone all handle the same set of settings and items, and the nested
' OrbitTrapItem pairs each trap with its dwell window and offsets. Solidify has to run before
' Apply. It caches the fractal, copies the items into a typed array and sizes the scratch buffers
' that Apply reuses on every call. Apply then takes one sample through transformation, symmetry,
' every trap, remapping and the final envelope, and appends the surviving results to the caller's
' array. The nested editor node exposes the list to the properties editor.
Imports System.Xml
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class OrbitTrapArray
    Inherits ArrayList

#Region "Declarations"

    ''' <summary>
    ''' Name of the XML element that Load requires and Save writes for this array.
    ''' </summary>
    Public Const ElementName As String = "OrbitTrapArray"

    ' Source point type
    ' Note: enum ordering is fixed, only add new ones at the end!
    '       XML load routines index into strings in the order given on the GUI
    Public Enum PointType
        OrbitPoint                              ' Use program-defined point (z)
        OrbitTransformationPoint                ' Use alternate program-defined point (OrbitTransformationPoint)
        TriangleMetricPoint                     ' Triangle metric point
    End Enum
    ''' <summary>
    ''' Selects which point of the orbit entry at the sample's dwell the first Apply overload passes
    ''' on; Load and Save both pair it with OrbitPoint as the default.
    ''' </summary>
    Public SourcePoint As PointType = Default_SourcePoint
    ''' <summary>
    ''' GUI labels in PointType order, so index i names enum value i; the Static array is built once
    ''' and the same instance is returned on every call.
    ''' </summary>
    Public Shared Function PointTypeDescriptors() As String()
        Static msg As String() = { _
            "Orbit Point", _
            "Orbit Transformation Point", _
            "Triangle Metric Point"}
        Return msg
    End Function

    ' What should a trap index be mapped to ?
    ' Note: enum ordering is fixed, only add new ones at the end!
    '       XML load routines index into strings in the order given on the GUI
    Public Enum TrapDataMap As Integer
        CombinedIndex                           ' combination of trap and symmetry indices
        TrapIndex                               ' trap index
        TrapDelta                               ' delta index
        TrapArrayIndex                          ' Trap Map index
        SymmetryIndex                           ' Symmetry index
        TrapId                                  ' trap id
    End Enum
    ''' <summary>
    ''' These two fields independently choose what Apply writes into a result's TrapIndex and
    ''' TrapDelta after offsets; by default the index keeps the trap's own value and the delta
    ''' receives the combined value.
    ''' </summary>
    Public TrapIndexMapping As TrapDataMap = Default_TrapIndexMapping
    Public TrapDeltaMapping As TrapDataMap = Default_TrapDeltaMapping
    ''' <summary>
    ''' Labels in TrapDataMap order, index i describing enum value i; like the other descriptor
    ''' lists it is one Static array shared by all callers.
    ''' </summary>
    Public Shared Function TrapDataMapDescriptors() As String()
        Static msg As String() = { _
            "Combined Index", _
            "Trap Index", _
            "Trap Delta", _
            "Trap Array Index", _
            "Symmetry Index", _
            "Trap Id"}
        Return msg
    End Function

    ''' <summary>
    ''' These defaults initialise the fields, but Load and Save spell the same values out as
    ''' literals, so changing a constant here does not change what those routines treat as the
    ''' default.
    ''' </summary>
    Private Const Default_SourcePoint As PointType = PointType.OrbitPoint
    Private Const Default_TrapIndexMapping As TrapDataMap = TrapDataMap.TrapIndex
    Private Const Default_TrapDeltaMapping As TrapDataMap = TrapDataMap.CombinedIndex

    Private Const Default_GroupByTrap As Boolean = True
    Private Const Default_BlendValues As Boolean = True
    ''' <summary>
    ''' GroupByTrap picks the loop order in Apply: trap-major when True, point-major when False,
    ''' which changes the order of entries handed to blending and to the caller. BlendValues makes
    ''' Apply reduce the results of one call to a single entry through BlendProcessor.
    ''' </summary>
    Public GroupByTrap As Boolean = Default_GroupByTrap
    Public BlendValues As Boolean = Default_BlendValues

    ''' <summary>
    ''' Clamp divides each kept trap value by a factor computed from the trap angle; the enum
    ''' comments give the shape and Apply holds the formulas.
    ''' </summary>
    Public Enum ClampType
        None                                    ' No clamp
        Pinch                                   ' Pinch (2N cycles, zero at each cycle boundary)
        AlternatePinch                          ' Alternate Pinch (2N cycles, zero at center & boundaries)
        Pulse                                   ' Pulse (amplitude S, N cycles, zero at cycle boundaries)
    End Enum
    ''' <summary>
    ''' Pairs a GUI label with flags that say which of the S and N arguments the chosen mode uses;
    ''' ToString returns the label, so the object shows as that text wherever it is turned into a
    ''' string.
    ''' </summary>
    Public Class ClampTypeDescriptor
        Public Text As String
        Public ArgSRequired As Boolean
        Public ArgNRequired As Boolean
        Public Sub New(ByVal text As String, ByVal argSRequired As Boolean, ByVal argNRequired As Boolean)
            Me.Text = text
            Me.ArgSRequired = argSRequired
            Me.ArgNRequired = argNRequired
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
    ''' <summary>
    ''' Entries follow ClampType order: None takes no argument, both pinch modes take N only, and
    ''' Pulse takes S and N.
    ''' </summary>
    Public Shared Function ClampTypeDescriptors() As ClampTypeDescriptor()
        Static msg As ClampTypeDescriptor() = { _
            New ClampTypeDescriptor("<None>", False, False), _
            New ClampTypeDescriptor("Pinch (Cycles: 2N)", False, True), _
            New ClampTypeDescriptor("Alternate Pinch (Cycles: 2N)", False, True), _
            New ClampTypeDescriptor("Pulse (Amplitude: S, Cycles: N)", True, True)}
        Return msg
    End Function
    Private Const Default_Clamp As ClampType = ClampType.None
    ''' <summary>
    ''' With the default S of 0.25, the Pulse factor in Apply ranges from 0.25 to 1.
    ''' </summary>
    Private Const Default_ClampArgS As Single = 0.25
    Private Const Default_ClampArgN As Integer = 1
    Private Const Default_InvertClamp As Boolean = False
    ''' <summary>
    ''' The clamp arguments are persisted only when Clamp is not None; in that case Load leaves
    ''' these fields at whatever values they already held.
    ''' </summary>
    Public Clamp As ClampType = Default_Clamp
    Public ClampArgS As Single = Default_ClampArgS
    Public ClampArgN As Integer = Default_ClampArgN
    Public InvertClamp As Boolean = Default_InvertClamp

    ''' <summary>
    ''' Peak sets the offset that Apply uses to re-centre kept values: Center gives 0, which changes
    ''' nothing; Constant uses S; Wave uses S*cos(N*theta).
    ''' </summary>
    Public Enum PeakType
        Center                                  ' "Peak" is at center of range (default)
        Constant                                ' "Peak" is set to position S
        Wave                                    ' "Peak" is patterned on basic wave forumula S * Cos(N * theta)
    End Enum
    ''' <summary>
    ''' Same layout as ClampTypeDescriptor, but for the peak choices.
    ''' </summary>
    Public Class PeakTypeDescriptor
        Public Text As String
        Public ArgSRequired As Boolean
        Public ArgNRequired As Boolean
        Public Sub New(ByVal text As String, ByVal argSRequired As Boolean, ByVal argNRequired As Boolean)
            Me.Text = text
            Me.ArgSRequired = argSRequired
            Me.ArgNRequired = argNRequired
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
    ''' <summary>
    ''' Entries follow PeakType order: Center takes no argument, Constant takes S, and Wave takes S
    ''' and N.
    ''' </summary>
    Public Shared Function PeakTypeDescriptors() As PeakTypeDescriptor()
        Static msg As PeakTypeDescriptor() = { _
            New PeakTypeDescriptor("Center", False, False), _
            New PeakTypeDescriptor("Constant (Position: S)", True, False), _
            New PeakTypeDescriptor("Wave (Amplitude: S, Cycles: N)", True, True)}
        Return msg
    End Function
    Private Const Default_Peak As PeakType = PeakType.Center
    ''' <summary>
    ''' With the default S of 0.75, a Constant peak moves the zero point of values in [-1,1] to
    ''' 0.75; see the offset step at the end of Apply.
    ''' </summary>
    Private Const Default_PeakArgS As Single = 0.75
    Private Const Default_PeakArgN As Integer = 4
    Public Peak As PeakType = Default_Peak
    Public PeakArgS As Single = Default_PeakArgS
    Public PeakArgN As Integer = Default_PeakArgN

    ''' <summary>
    ''' Sub-objects that Load, Save, Copy and Equals handle alongside the scalar settings.
    ''' TransformationArray1 acts on the orbit point before symmetry, SymmetryTransformation expands
    ''' it into several points, and TransformationArray2 acts on each of those points; each starts
    ''' from the first built-in entry.
    ''' </summary>
    Public BlendProcessor As New OrbitTrapValueBlend
    Public TransformationArray1 As New TransformationArray(Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations()(0))
    Public TransformationArray2 As New TransformationArray(Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations()(0))
    Public SymmetryTransformation As New Transformation(Transformation.TransformationType.Symmetry, TransformationArray.BuiltInSymmetryTransformations()(0))

    ' Used by Composite Orbit Traps
    Public IsCompositeOrbitTrap As Boolean
    ''' <summary>
    ''' Solidify sets these from its arguments. IsAlternateValue lets Apply keep values outside
    ''' [-1,1] and disables the curve trap optimisation. TrappedArrayCount tells a parent array how
    ''' many output slots this array can fill per Apply call.
    ''' </summary>
    Public IsAlternateValue As Boolean
    Public TrappedArrayCount As Integer

    ' Used for processing
    Private m_Fractal As Fractal
    ''' <summary>
    ''' Per-render state filled by Solidify. m_Trap holds the items as a typed array for Apply,
    ''' m_TrapArray is the scratch buffer for trap results, and the flags record which branches
    ''' Apply needs.
    ''' </summary>
    Private m_OrbitTrap As OrbitTrap
    Private m_Trap() As OrbitTrapItem
    Private m_TrapCount As Integer
    ''' <summary>
    ''' Solidify sizes this to m_TrapArrayCount, the largest number of results one Apply call can
    ''' produce before blending.
    ''' </summary>
    Private m_TrapArray() As SamplePoint
    Private m_TrapArrayCount As Integer
    ''' <summary>
    ''' True when Clamp or Peak is set to a non-neutral value; otherwise Apply skips the envelope
    ''' maths.
    ''' </summary>
    Private m_EnvelopeProcessingRequired As Boolean
    ''' <summary>
    ''' True when any item holds a composite trap; it selects the Apply branch that accepts several
    ''' results per trap.
    ''' </summary>
    Private m_CompositeProcessingRequired As Boolean
    Private m_CurveTrapOptimizationOk As Boolean

    ' Used to speeds up Orbit Trap processing in the inner processing loops
    Private m_PointArray() As Transformation.SymmetryPoint
    Private m_PointCount As Integer

#End Region

    ''' <summary>
    ''' Prototype instances, one per trap kind, built once into a Static array. TrapDescriptorIndex
    ''' finds a kind by class name, and OrbitTrapItem.Load finds one by XML element name and clones
    ''' it before loading.
    ''' </summary>
    Public Shared Function TrapDescriptors() As IOrbitTrap()
        Static msg As IOrbitTrap() = { _
            New OrbitTrapInstructions(OrbitTrapInstructionsArray.BuiltInOrbitTraps()(0)), _
            New CircleOrbitTrap, _
            New CrossOrbitTrap, _
            New EpicycloidOrbitTrap, _
            New FractalGasketOrbitTrap, _
            New GearOrbitTrap, _
            New HypocycloidOrbitTrap, _
            New IsogonalPolygonOrbitTrap, _
            New KochTriangleOrbitTrap, _
            New LSystemOrbitTrap, _
            New OscillatorOrbitTrap, _
            New PenroseKiteOrbitTrap, _
            New PolygonOrbitTrap, _
            New RectangleOrbitTrap, _
            New RoseOrbitTrap, _
            New ShapeOrbitTrap, _
            New SierpinskiTriangleOrbitTrap, _
            New SpirolateralOrbitTrap, _
            New StarPolygonOrbitTrap, _
            New TriangleOrbitTrap, _
            New CompositeOrbitTrap _
            }
        Return msg
    End Function
    ''' <summary>
    ''' Compares the given name with the runtime class name of each prototype and returns the first
    ''' matching position, or -1 when none matches.
    ''' </summary>
    Public Shared Function TrapDescriptorIndex(ByVal type As String) As Integer
        Dim msg As IOrbitTrap() = TrapDescriptors()

        For i = 0 To msg.GetUpperBound(0)
            If type = TypeName(msg(i)) Then
                Return i
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Rebuilds the array from the reader, which must be positioned on the OrbitTrapArray element,
    ''' or an exception is raised. The list is cleared first, so loaded items replace the existing
    ''' ones instead of being appended to them.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
        Clear()
        If xtr.IsElement(ElementName) Then
            ' Enum attributes are read by type, with fallbacks equal to the defaults that Save
            ' passes.
            SourcePoint = xtr.LoadAttribute("SourcePoint", GetType(PointType), PointType.OrbitPoint)
            TrapIndexMapping = xtr.LoadAttribute("TrapIndexMapping", GetType(TrapDataMap), TrapDataMap.TrapIndex)
            TrapDeltaMapping = xtr.LoadAttribute("TrapDeltaMapping", GetType(TrapDataMap), TrapDataMap.CombinedIndex)
            GroupByTrap = xtr.LoadAttribute("GroupByTrap", True)
            BlendValues = xtr.LoadAttribute("BlendValues", True)
            Clamp = xtr.LoadAttribute("Clamp", GetType(ClampType), ClampType.None)
            ' Clamp and peak arguments are read only when their mode uses them, which mirrors
            ' Save.
            If Clamp <> ClampType.None Then
                ClampArgS = xtr.LoadAttribute("ClampArgS", Default_ClampArgS)
                ClampArgN = xtr.LoadAttribute("ClampArgN", Default_ClampArgN)
                InvertClamp = xtr.LoadAttribute("InvertClamp", False)
            End If
            Peak = xtr.LoadAttribute("Peak", GetType(PeakType), PeakType.Center)
            If Peak <> PeakType.Center Then
                PeakArgS = xtr.LoadAttribute("PeakArgS", Default_PeakArgS)
                PeakArgN = xtr.LoadAttribute("PeakArgN", Default_PeakArgN)
            End If
            ' Child elements are read in a fixed order, with each Read moving to the next one, so
            ' this sequence must stay identical to the write order in Save.
            xtr.Read() : OrbitTransform.Load(xtr)
            xtr.Read() : OrbitTransform.Load(xtr)
            xtr.Read() : TransformationArray1.Load(xtr, True)
            xtr.Read() : TransformationArray2.Load(xtr, True)
            xtr.Read() : SymmetryTransformation.Load(xtr, True)
            ' The blend element exists only when BlendValues is set, so that attribute has to be
            ' loaded before this point to decide whether to consume it.
            If BlendValues Then
                xtr.Read() : BlendProcessor.Load(xtr)
            End If
            ' Every remaining child must be an OrbitTrapItem up to the closing element; any other
            ' node aborts the load with an exception.
            While xtr.Read()
                If xtr.IsElement("OrbitTrapItem") Then
                    Dim ot As New OrbitTrapItem
                    ot.Load(xtr)
                    Add(ot)
                ElseIf xtr.IsEndElement() Then
                    Exit While
                Else
                    Throw New System.Exception("bad file format")
                End If
            End While
        Else
            Throw New System.Exception("bad file format")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Load: attributes first, with clamp and peak arguments only when their mode is
    ''' active, then child elements in the order Load consumes them, the blend element only when
    ''' BlendValues is set, and finally one element per item in list order.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        ' Enum settings are written as their member names through ToString, each paired with the
        ' default's name.
        xtw.SaveAttribute("SourcePoint", SourcePoint.ToString(), PointType.OrbitPoint.ToString())
        xtw.SaveAttribute("TrapIndexMapping", TrapIndexMapping.ToString(), TrapDataMap.TrapIndex.ToString())
        xtw.SaveAttribute("TrapDeltaMapping", TrapDeltaMapping.ToString(), TrapDataMap.CombinedIndex.ToString())
        xtw.SaveAttribute("GroupByTrap", GroupByTrap, True)
        xtw.SaveAttribute("BlendValues", BlendValues, True)
        xtw.SaveAttribute("Clamp", Clamp.ToString(), ClampType.None.ToString())
        If Clamp <> ClampType.None Then
            xtw.SaveAttribute("ClampArgS", ClampArgS, Default_ClampArgS)
            xtw.SaveAttribute("ClampArgN", ClampArgN, Default_ClampArgN)
            xtw.SaveAttribute("InvertClamp", InvertClamp, False)
        End If
        xtw.SaveAttribute("Peak", Peak.ToString(), PeakType.Center.ToString())
        If Peak <> PeakType.Center Then
            xtw.SaveAttribute("PeakArgS", PeakArgS, Default_PeakArgS)
            xtw.SaveAttribute("PeakArgN", PeakArgN, Default_PeakArgN)
        End If
        OrbitTransform.Save(xtw)
        OrbitTransform.Save(xtw)
        TransformationArray1.Save(xtw, True)
        TransformationArray2.Save(xtw, True)
        SymmetryTransformation.Save(xtw, True)
        If BlendValues Then
            BlendProcessor.Save(xtw)
        End If
        For i = 0 To Count - 1
            Me(i).Save(xtw)
        Next i
        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Copies every persisted setting from source and replaces the items with clones, so the two
    ''' arrays share no OrbitTrapItem afterwards. Solidify state and the composite flags are not
    ''' copied, so a copy has to be solidified before Apply.
    ''' </summary>
    Public Sub Copy(ByVal source As OrbitTrapArray)
        SourcePoint = source.SourcePoint
        TrapIndexMapping = source.TrapIndexMapping
        TrapDeltaMapping = source.TrapDeltaMapping
        GroupByTrap = source.GroupByTrap
        BlendValues = source.BlendValues
        Clamp = source.Clamp
        ClampArgS = source.ClampArgS
        ClampArgN = source.ClampArgN
        InvertClamp = source.InvertClamp
        Peak = source.Peak
        PeakArgS = source.PeakArgS
        PeakArgN = source.PeakArgN
        ' Sub-objects are copied into this array's own instances; their references are not
        ' replaced.
        BlendProcessor.Copy(source.BlendProcessor)
        TransformationArray1.Copy(source.TransformationArray1)
        TransformationArray2.Copy(source.TransformationArray2)
        SymmetryTransformation.Copy(source.SymmetryTransformation, True)
        Clear()
        For i = 0 To source.Count - 1
            Add(source.Item(i).Clone())
        Next i
    End Sub

    ''' <summary>
    ''' Compares the same settings that Copy transfers, then the item count, then the items pair by
    ''' pair in order, so two arrays holding the same traps in a different order are unequal. This
    ''' is an overload and does not override Object.Equals.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As OrbitTrapArray) As Boolean
        If _
                (SourcePoint <> target.SourcePoint) OrElse _
                (TrapIndexMapping <> target.TrapIndexMapping) OrElse _
                (TrapDeltaMapping <> target.TrapDeltaMapping) OrElse _
                (GroupByTrap <> target.GroupByTrap) OrElse _
                (BlendValues <> target.BlendValues) OrElse _
                (Clamp <> target.Clamp) OrElse _
                (ClampArgS <> target.ClampArgS) OrElse _
                (ClampArgN <> target.ClampArgN) OrElse _
                (InvertClamp <> target.InvertClamp) OrElse _
                (Peak <> target.Peak) OrElse _
                (PeakArgS <> target.PeakArgS) OrElse _
                (PeakArgN <> target.PeakArgN) OrElse _
                (Not BlendProcessor.Equals(target.BlendProcessor)) OrElse _
                (Not TransformationArray1.Equals(target.TransformationArray1)) OrElse _
                (Not TransformationArray2.Equals(target.TransformationArray2)) OrElse _
                (Not SymmetryTransformation.Equals(target.SymmetryTransformation, True)) _
                Then
            Return False
        End If

        If Count <> target.Count Then
            Return False
        End If

        For i = 0 To target.Count - 1
            If Not Me(i).Equals(target(i)) Then
                Return False
            End If
        Next i

        Return True
    End Function

    ''' <summary>
    ''' Creates a fresh array and lets Copy fill it, which keeps Clone and Copy consistent.
    ''' </summary>
    Public Function Clone() As OrbitTrapArray
        Dim ots As New OrbitTrapArray
        ots.Copy(Me)
        Return ots
    End Function

    ''' <summary>
    ''' Shadows the ArrayList indexer so elements come back as OrbitTrapItem, the type that Save,
    ''' Solidify and the editor node use.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As OrbitTrapItem
        Get
            Return MyBase.Item(index)
        End Get

        Set(ByVal Value As OrbitTrapItem)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds an item around the first built-in instruction trap, the same kind as the first entry
    ''' of TrapDescriptors.
    ''' </summary>
    Public Shared Function DefaultOrbitTrap() As OrbitTrapItem
        Return New OrbitTrapItem(New OrbitTrapInstructions(OrbitTrapInstructionsArray.BuiltInOrbitTraps()(0)))
    End Function

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Passes the fractal to the symmetry stage, both transformation arrays and every item's trap;
    ''' it does not touch the per-render state that Solidify sets.
    ''' </summary>
    Public Sub SyncProperties(ByVal f As Fractal)
        SymmetryTransformation.SyncProperties(f)
        TransformationArray1.SyncProperties(f)
        TransformationArray2.SyncProperties(f)
        For i = 0 To Count - 1
            Me(i).Trap.SyncProperties(f)
        Next i
    End Sub

    ''' <summary>
    ''' Prepares the array for Apply: it caches the fractal and its orbit trap, solidifies the
    ''' sub-objects and every item's trap, and sizes the buffers. Apply reads only these cached
    ''' arrays and flags, so Solidify must run again after items or settings change.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal, ByVal isCompositeOrbitTrap As Boolean, ByVal isAlternateValue As Boolean)
        m_Fractal = f
        Me.IsCompositeOrbitTrap = isCompositeOrbitTrap
        Me.IsAlternateValue = isAlternateValue
        m_OrbitTrap = m_Fractal.OrbitTrap
        m_EnvelopeProcessingRequired = (Clamp <> ClampType.None OrElse Peak <> PeakType.Center)

        If BlendValues Then
            BlendProcessor.Solidify(m_Fractal)
        End If
        SymmetryTransformation.Solidify(m_Fractal)
        TransformationArray1.Solidify(m_Fractal, False)
        TransformationArray2.Solidify(m_Fractal, False)
        ' Reads IsAlternateValue, so this call has to stay after that field is assigned above.
        m_CurveTrapOptimizationOk = IsCurveTrapOptimizationOk()

        ' Solidify each trap and
        ' get the trapped array count
        m_TrapCount = Count
        ' With no items, the ReDim yields an empty array and m_TrapArrayCount stays 0, so Apply
        ' produces nothing.
        ReDim m_Trap(m_TrapCount - 1)
        m_CompositeProcessingRequired = False
        m_TrapArrayCount = 0
        ' Each plain trap adds one result slot, and each composite trap adds the count it reports
        ' after its own Solidify, which receives this array as parent. Example: two plain traps
        ' and a composite reporting 3 give 5 slots.
        For i = 0 To m_TrapCount - 1
            m_Trap(i) = Me(i)
            With m_Trap(i).Trap
                .Solidify(m_Fractal, Me)
                If (.IsCompositeOrbitTrap) Then
                    m_TrapArrayCount += .TrappedArrayCount
                    m_CompositeProcessingRequired = True
                Else
                    m_TrapArrayCount += 1
                End If
            End With
        Next i

        ' Every trap can fire once per symmetry copy, so the slot count scales by the maximum
        ' number of copies. Example: 5 slots with SymmetryCountMax 4 give 20 entries in
        ' m_TrapArray, and m_PointArray gets 4 entries, or 1 without symmetry.
        If SymmetryTransformation.IsRequired Then
            m_TrapArrayCount *= SymmetryTransformation.SymmetryCountMax
            ReDim m_PointArray(SymmetryTransformation.SymmetryCountMax - 1)
        Else
            ReDim m_PointArray(0)
        End If

        ReDim m_TrapArray(m_TrapArrayCount - 1)

        ' A parent array sees one slot when blending collapses the results and the full count
        ' otherwise; this is the value a parent sums in its own Solidify.
        If BlendValues Then
            TrappedArrayCount = 1
        Else
            TrappedArrayCount = m_TrapArrayCount
        End If
    End Sub

    ''' <summary>
    ''' Decides once per Solidify whether the curve trap optimisation may be used. Alternate mode or
    ''' any clamp rules it out. With a blend other than Minimum, it is allowed only for a single
    ''' plain trap without symmetry. Every other case allows it.
    ''' </summary>
    Private Function IsCurveTrapOptimizationOk() As Boolean
        ' We do not do curvetrap optimzations if we are in alternate mode
        If IsAlternateValue Then
            Return False
        End If

        ' Curve Trap optimization does not work when clamping is enabled
        If Clamp <> ClampType.None Then
            Return False
        End If

        ' Example: a Minimum blend over three traps falls through to True, while any other blend
        ' type over two traps returns False.
        If BlendValues AndAlso (BlendProcessor.Blend <> OrbitTrapValueBlend.BlendType.Minimum) Then
            If (Count = 1) AndAlso (Not Me(0).Trap.IsCompositeOrbitTrap) AndAlso (Not SymmetryTransformation.IsRequired) Then
                Return True
            End If
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the value cached by Solidify; it is False before the first Solidify.
    ''' </summary>
    Public Function CurveTrapOptimizationOk() As Boolean
        Return m_CurveTrapOptimizationOk
    End Function

    ''' <summary>
    ''' Fetches z from the orbit entry at the sample's dwell according to SourcePoint, then passes
    ''' it to the main Apply. That overload takes p by value, so its changes never reach the
    ''' caller's sample.
    ''' </summary>
    Public Sub Apply(ByRef p As SamplePoint, ByRef trapped() As SamplePoint, ByRef trappedCount As Integer)
        Dim z As ComplexNumber
        Select Case SourcePoint
            Case PointType.OrbitPoint
                z = m_Fractal.Orbit(p.Dwell).Point
            Case PointType.OrbitTransformationPoint
                z = m_Fractal.Orbit(p.Dwell).OrbitTransformationPoint
            Case PointType.TriangleMetricPoint
                z = m_Fractal.Orbit(p.Dwell).TriangleMetricPoint
        End Select
        Apply(z, p, trapped, trappedCount)
    End Sub

    ''' <summary>
    ''' Main trap pipeline for one sample. Results are appended to trapped starting at trappedCount,
    ''' which advances once per kept entry, so the caller has to provide room for at least
    ''' TrappedArrayCount new entries.
    ''' </summary>
    Public Sub Apply(ByVal z As ComplexNumber, ByVal p As SamplePoint, ByRef trapped() As SamplePoint, ByRef trappedCount As Integer)

        ' 1 - Apply transformation(s)
        ' 2 - Apply Symmetry
        ' 3 - Apply the orbit traps
        '   2.1 - For composite array traps:
        '         - need to get list of trapped points
        '         - then map index to trap index
        '         - and apply final clipping
        ' 4 - Remap resulting traps
        ' 5 - Apply value blending and envelope processing (mostly done by value blender)
        ' Result:
        '   Packs trapped points array with trapped or potentially trapped points
        '   from the trapped points array. These may be 'not-a-number' if they did
        '   not pass the clamping step. The caller should NOT use these points if 
        '   they are 'not-a-number'.

        ' Get dwell from input point
        Dim dwell As Short = p.Dwell

        ' New trapped index is incremented for 
        ' each trapped point we find
        Dim k As Integer = 0
        ' m is the symmetry index of the current point, and t and u hold the trap's index and
        ' delta after offsets, with their roles swapped between the composite and plain branches.
        ' x and j double as Integer scratch, so sums can exceed the Short range before they are
        ' clamped.
        Dim i, j, j1, j2, x As Integer
        Dim t As Short
        Dim u As Short
        Dim m As Short

        ' Apply transformation
        If TransformationArray1.IsRequired AndAlso (Not TransformationArray1.ApplyAll(z)) Then
            ' If the first transformation stage rejects the point, the sample is discarded before
            ' symmetry and trapped is left unchanged.
            Return
        End If

        ' Get symmetry transformations
        If SymmetryTransformation.IsRequired Then
            ' The symmetry stage fills m_PointArray and sets m_PointCount; a count of zero means
            ' every copy was rejected.
            SymmetryTransformation.ApplySymmetryTransformation(z, m_PointArray, m_PointCount)
            If m_PointCount = 0 Then
                Return
            End If
        Else
            ' Without symmetry, the single point gets index 0, so the SymmetryIndex mapping yields
            ' 0 for every result.
            m_PointArray(0).Z = z
            m_PointArray(0).Index = 0
            m_PointCount = 1
        End If

        ' Apply innner transformation
        If TransformationArray2.IsRequired Then
            ' k1 is the write position: surviving points move down over rejected ones so the live
            ' part stays contiguous. Example: with 4 points and point 1 rejected, points 0, 2 and
            ' 3 end up in slots 0, 1 and 2, m_PointCount becomes 3, and each keeps its original
            ' symmetry Index.
            Dim k1 As Integer = 0
            For i = 0 To m_PointCount - 1
                z = m_PointArray(i).Z
                If Not TransformationArray2.ApplyAll(z) Then
                    Continue For
                End If
                m_PointArray(i).Z = z
                If k1 <> i Then
                    m_PointArray(k1) = m_PointArray(i)
                End If
                k1 += 1
            Next i
            m_PointCount = k1
        End If
        If m_PointCount = 0 Then
            Return
        End If

        ' Apply each orbit trap in m_Trap through each point in m_PointArray
        If m_CompositeProcessingRequired Then
            ' We allow composite traps, therefore, there is a possibility that:
            '   the inner code gets called multiple times per trap
            '   there is a mixture of trap data arrays & single traps
            If GroupByTrap Then
                ' Trap-major order: every point goes through trap n before trap n+1. All points
                ' share the sample's dwell, so leaving the inner loop for an inactive trap gives
                ' the same result as testing each point. Example: with Min 2, Max 10 and Mod 3,
                ' dwells 2, 5 and 8 run the trap, while dwell 7 does not because (7-2) Mod 3 = 2.
                For n = 0 To m_TrapCount - 1
                    For i = 0 To m_PointCount - 1
                        j = i
                        z = m_PointArray(j).Z
                        m = m_PointArray(j).Index
                        With m_Trap(n)
                            ' Check if trap is active for this point's dwell
                            If .OrbitGenerationOptionsActive AndAlso _
                                    (dwell < .MinDwell OrElse dwell > .MaxDwell OrElse _
                                    (.ModDwell <> 1 AndAlso ((dwell - .MinDwell) Mod .ModDwell) <> 0)) _
                                    Then
                                ' Trap is not active for this dwell, so
                                ' skip applying this trap to all points
                                Exit For
                            End If
                            ' A composite trap appends its own results to m_TrapArray from
                            ' position k and advances j2 past them, while a plain trap yields one
                            ' result stored at k. In both cases j1 to j2-1 spans this trap's new
                            ' entries.
                            If .Trap.IsCompositeOrbitTrap Then
                                j1 = k
                                j2 = k
                                ' Apply the trap
                                .Trap.Apply(z, p, m_TrapArray, j2)
                            Else
                                ' Apply the trap to this array element
                                .Trap.Apply(z, p)
                                m_TrapArray(k) = p
                                j1 = k
                                j2 = k + 1
                            End If
                        End With
                        ' Post-processing writes back at k, and k never exceeds j, so compacting
                        ' in place never overwrites an entry that has not been read yet. NaN
                        ' results are skipped, and the entries after them move down.
                        For j = j1 To j2 - 1
                            p = m_TrapArray(j)
                            If Single.IsNaN(p.TrapValue) Then
                                Continue For
                            End If
                            ' Index and delta are captured before either mapping writes to p, so
                            ' the delta mapping still sees the trap's own values after TrapIndex
                            ' has been overwritten.
                            u = p.TrapIndex
                            t = p.TrapDelta
                            With m_Trap(n)
                                p.TrapId = .TrapId
                                ' Offsets are added in Integer and clamped at Short.MaxValue.
                                ' Example: 32000 plus an offset of 1000 gives 32767. A zero offset
                                ' keeps the value the trap produced.
                                If .IndexOffset <> 0 Then
                                    x = p.TrapIndex + .IndexOffset
                                    If x > Short.MaxValue Then
                                        x = Short.MaxValue
                                    End If
                                    u = x
                                End If
                                If .DeltaOffset <> 0 Then
                                    x = p.TrapDelta + .DeltaOffset
                                    If x > Short.MaxValue Then
                                        x = Short.MaxValue
                                    End If
                                    t = x
                                End If
                            End With
                            Select Case TrapIndexMapping
                                Case TrapDataMap.TrapId
                                    p.TrapIndex = p.TrapId
                                Case TrapDataMap.TrapArrayIndex
                                    p.TrapIndex = n
                                Case TrapDataMap.SymmetryIndex
                                    p.TrapIndex = m
                                Case TrapDataMap.TrapIndex
                                    p.TrapIndex = u
                                Case TrapDataMap.TrapDelta
                                    p.TrapIndex = t
                                Case TrapDataMap.CombinedIndex
                                    ' Example: with 2 traps, m 1, t 3, u 5 and n 1, this gives
                                    ' 2*(63+93)+2*5+1 = 323. Sums above Short.MaxValue are folded
                                    ' with Mod before narrowing, so 40000 becomes 7233.
                                    x = m_TrapCount * (63 * m + 31 * t) + m_TrapCount * u + n
                                    If x > Short.MaxValue Then
                                        x = x Mod Short.MaxValue
                                    End If
                                    p.TrapIndex = x
                            End Select
                            ' Offers the same choices as the index mapping and is computed from
                            ' the captured u and t, not from the already updated p.
                            Select Case TrapDeltaMapping
                                Case TrapDataMap.TrapId
                                    p.TrapDelta = p.TrapId
                                Case TrapDataMap.TrapArrayIndex
                                    p.TrapDelta = n
                                Case TrapDataMap.SymmetryIndex
                                    p.TrapDelta = m
                                Case TrapDataMap.TrapIndex
                                    p.TrapDelta = u
                                Case TrapDataMap.TrapDelta
                                    p.TrapDelta = t
                                Case TrapDataMap.CombinedIndex
                                    x = m_TrapCount * (63 * m + 31 * t) + m_TrapCount * u + n
                                    If x > Short.MaxValue Then
                                        x = x Mod Short.MaxValue
                                    End If
                                    p.TrapDelta = x
                            End Select
                            m_TrapArray(k) = p
                            k += 1
                        Next j
                    Next i
                Next n
            Else
                ' Point-major order: for each symmetry point, every active trap runs in turn, so
                ' results from different traps interleave in m_TrapArray.
                For i = 0 To m_PointCount - 1
                    For n = 0 To m_TrapCount - 1
                        j = i
                        z = m_PointArray(j).Z
                        m = m_PointArray(j).Index
                        With m_Trap(n)
                            ' Check if trap is active for this point's dwell
                            If Not (.OrbitGenerationOptionsActive AndAlso _
                                 ((dwell < .MinDwell) OrElse (dwell > .MaxDwell) OrElse _
                                 ((.ModDwell <> 1) AndAlso ((dwell - .MinDwell) Mod .ModDwell) <> 0))) _
                                 Then
                                ' Here the dwell test wraps the body, so an inactive trap skips
                                ' only itself and the next trap still runs for the same point.
                                If .Trap.IsCompositeOrbitTrap Then
                                    j1 = k
                                    j2 = k
                                    .Trap.Apply(z, p, m_TrapArray, j2)
                                Else
                                    .Trap.Apply(z, p)
                                    m_TrapArray(k) = p
                                    j1 = k
                                    j2 = k + 1
                                End If
                                For j = j1 To j2 - 1
                                    p = m_TrapArray(j)
                                    If Single.IsNaN(p.TrapValue) Then
                                        Continue For
                                    End If
                                    u = p.TrapIndex
                                    t = p.TrapDelta
                                    With m_Trap(n)
                                        p.TrapId = .TrapId
                                        If .IndexOffset <> 0 Then
                                            x = p.TrapIndex + .IndexOffset
                                            If x > Short.MaxValue Then
                                                x = Short.MaxValue
                                            End If
                                            u = x
                                        End If
                                        If .DeltaOffset <> 0 Then
                                            x = p.TrapDelta + .DeltaOffset
                                            If x > Short.MaxValue Then
                                                x = Short.MaxValue
                                            End If
                                            t = x
                                        End If
                                    End With
                                    Select Case TrapIndexMapping
                                        Case TrapDataMap.TrapId
                                            p.TrapIndex = p.TrapId
                                        Case TrapDataMap.TrapArrayIndex
                                            p.TrapIndex = n
                                        Case TrapDataMap.SymmetryIndex
                                            p.TrapIndex = m
                                        Case TrapDataMap.TrapIndex
                                            p.TrapIndex = u
                                        Case TrapDataMap.TrapDelta
                                            p.TrapIndex = t
                                        Case TrapDataMap.CombinedIndex
                                            x = m_TrapCount * (63 * m + 31 * t) + m_TrapCount * u + n
                                            If x > Short.MaxValue Then
                                                x = x Mod Short.MaxValue
                                            End If
                                            p.TrapIndex = x
                                    End Select
                                    Select Case TrapDeltaMapping
                                        Case TrapDataMap.TrapId
                                            p.TrapDelta = p.TrapId
                                        Case TrapDataMap.TrapArrayIndex
                                            p.TrapDelta = n
                                        Case TrapDataMap.SymmetryIndex
                                            p.TrapDelta = m
                                        Case TrapDataMap.TrapIndex
                                            p.TrapDelta = u
                                        Case TrapDataMap.TrapDelta
                                            p.TrapDelta = t
                                        Case TrapDataMap.CombinedIndex
                                            x = m_TrapCount * (63 * m + 31 * t) + m_TrapCount * u + n
                                            If x > Short.MaxValue Then
                                                x = x Mod Short.MaxValue
                                            End If
                                            p.TrapDelta = x
                                    End Select
                                    m_TrapArray(k) = p
                                    k += 1
                                Next j
                            End If
                        End With
                    Next n
                Next i
            End If
        Else
            ' Plain-trap branch: each trap yields at most one result per point, so there is no j1
            ' to j2 range and results go straight to position k.
            If GroupByTrap Then
                For n = 0 To m_TrapCount - 1
                    For i = 0 To m_PointCount - 1
                        j = i
                        z = m_PointArray(j).Z
                        m = m_PointArray(j).Index
                        With m_Trap(n)
                            ' Check if trap is active for this point's dwell
                            If .OrbitGenerationOptionsActive AndAlso _
                                    (dwell < .MinDwell OrElse dwell > .MaxDwell OrElse _
                                    (.ModDwell <> 1 AndAlso ((dwell - .MinDwell) Mod .ModDwell) <> 0)) _
                                    Then
                                ' Trap is not active for this dwell, so
                                ' skip applying this trap to all points
                                Exit For
                            End If
                            .Trap.Apply(z, p)
                        End With
                        ' In the trap-major branch, a NaN skips only that one symmetry point, as in
                        ' the point-major branch below.
                        If Single.IsNaN(p.TrapValue) Then
                            Continue For
                        End If
                        ' Here t holds the index and u the delta, the reverse of the composite
                        ' branch, and the formulas below swap them to match, so both branches
                        ' produce the same mapped values.
                        t = p.TrapIndex
                        u = p.TrapDelta
                        With m_Trap(n)
                            p.TrapId = .TrapId
                            If .IndexOffset <> 0 Then
                                ' j is no longer needed as a point index at this point, so it
                                ' serves as Integer scratch for the clamped sum.
                                j = p.TrapIndex + .IndexOffset
                                If j > Short.MaxValue Then
                                    j = Short.MaxValue
                                End If
                                t = j
                            End If
                            If .DeltaOffset <> 0 Then
                                j = p.TrapDelta + .DeltaOffset
                                If j > Short.MaxValue Then
                                    j = Short.MaxValue
                                End If
                                u = j
                            End If
                        End With
                        Select Case TrapIndexMapping
                            Case TrapDataMap.TrapId
                                p.TrapIndex = p.TrapId
                            Case TrapDataMap.TrapArrayIndex
                                p.TrapIndex = n
                            Case TrapDataMap.SymmetryIndex
                                p.TrapIndex = m
                            Case TrapDataMap.TrapIndex
                                p.TrapIndex = t
                            Case TrapDataMap.TrapDelta
                                p.TrapIndex = u
                            Case TrapDataMap.CombinedIndex
                                j = m_TrapCount * (63 * m + 31 * u) + m_TrapCount * t + n
                                If j > Short.MaxValue Then
                                    j = j Mod Short.MaxValue
                                End If
                                p.TrapIndex = j
                        End Select
                        Select Case TrapDeltaMapping
                            Case TrapDataMap.TrapId
                                p.TrapDelta = p.TrapId
                            Case TrapDataMap.TrapArrayIndex
                                p.TrapDelta = n
                            Case TrapDataMap.SymmetryIndex
                                p.TrapDelta = m
                            Case TrapDataMap.TrapIndex
                                p.TrapDelta = t
                            Case TrapDataMap.TrapDelta
                                p.TrapDelta = u
                            Case TrapDataMap.CombinedIndex
                                j = m_TrapCount * (63 * m + 31 * u) + m_TrapCount * t + n
                                If j > Short.MaxValue Then
                                    j = j Mod Short.MaxValue
                                End If
                                p.TrapDelta = j
                        End Select
                        m_TrapArray(k) = p
                        k += 1
                    Next i
                Next n
            Else
                ' Same steps as the trap-major branch above, except that an inactive trap moves on
                ' to the next trap for the same point.
                For i = 0 To m_PointCount - 1
                    For n = 0 To m_TrapCount - 1
                        j = i
                        z = m_PointArray(j).Z
                        m = m_PointArray(j).Index
                        With m_Trap(n)
                            ' Check if trap is active for this point's dwell
                            If Not (.OrbitGenerationOptionsActive AndAlso _
                                 ((dwell < .MinDwell) OrElse (dwell > .MaxDwell) OrElse _
                                 ((.ModDwell <> 1) AndAlso ((dwell - .MinDwell) Mod .ModDwell) <> 0))) _
                                 Then
                                .Trap.Apply(z, p)
                            Else
                                Continue For
                            End If
                        End With
                        If Single.IsNaN(p.TrapValue) Then
                            Continue For
                        End If
                        t = p.TrapIndex
                        u = p.TrapDelta
                        With m_Trap(n)
                            p.TrapId = .TrapId
                            If .IndexOffset <> 0 Then
                                j = p.TrapIndex + .IndexOffset
                                If j > Short.MaxValue Then
                                    j = Short.MaxValue
                                End If
                                t = j
                            End If
                            If .DeltaOffset <> 0 Then
                                j = p.TrapDelta + .DeltaOffset
                                If j > Short.MaxValue Then
                                    j = Short.MaxValue
                                End If
                                u = j
                            End If
                        End With
                        Select Case TrapIndexMapping
                            Case TrapDataMap.TrapId
                                p.TrapIndex = p.TrapId
                            Case TrapDataMap.TrapArrayIndex
                                p.TrapIndex = n
                            Case TrapDataMap.SymmetryIndex
                                p.TrapIndex = m
                            Case TrapDataMap.TrapIndex
                                p.TrapIndex = t
                            Case TrapDataMap.TrapDelta
                                p.TrapIndex = u
                            Case TrapDataMap.CombinedIndex
                                j = m_TrapCount * (63 * m + 31 * u) + m_TrapCount * t + n
                                If j > Short.MaxValue Then
                                    j = j Mod Short.MaxValue
                                End If
                                p.TrapIndex = j
                        End Select
                        Select Case TrapDeltaMapping
                            Case TrapDataMap.TrapId
                                p.TrapDelta = p.TrapId
                            Case TrapDataMap.TrapArrayIndex
                                p.TrapDelta = n
                            Case TrapDataMap.SymmetryIndex
                                p.TrapDelta = m
                            Case TrapDataMap.TrapIndex
                                p.TrapDelta = t
                            Case TrapDataMap.TrapDelta
                                p.TrapDelta = u
                            Case TrapDataMap.CombinedIndex
                                j = m_TrapCount * (63 * m + 31 * u) + m_TrapCount * t + n
                                If j > Short.MaxValue Then
                                    j = j Mod Short.MaxValue
                                End If
                                p.TrapDelta = j
                        End Select
                        m_TrapArray(k) = p
                        k += 1
                    Next n
                Next i
            End If
        End If

        ' Apply Envelope to Trapped Points 
        j1 = 0
        ' With blending and more than one result, BlendProcessor reduces entries 0 to k-1 to one
        ' and returns its index, so only that entry goes through the envelope. Otherwise every
        ' result is processed, and when k is 0 the loop does not run.
        j2 = k - 1
        If (k > 1) AndAlso BlendValues Then
            j1 = BlendProcessor.Apply(m_TrapArray, k)
            j2 = j1
        End If

        For i = j1 To j2
            j = i
            ' Infinite values are dropped here. NaN passes this test but fails both range
            ' comparisons below, so a NaN entry is kept only in alternate mode.
            If (Not Single.IsInfinity(m_TrapArray(j).TrapValue)) Then
                ' offset stays 0 unless the envelope runs with a Constant or Wave peak, and 0
                ' leaves the re-centring step below inactive.
                Dim offset As Single = Nothing
                Dim theta As Double
                If m_EnvelopeProcessingRequired Then

                    ' We apply yet another envelope on top
                    '   an initial clamp and then a peak offset
                    '   Both can be implemented as transformations of 
                    '   a base function. We allow both to be
                    '       None
                    '       Center of domain (default)
                    '       Constant position
                    '       Function(theta) of T(theta)
                    theta = m_TrapArray(j).TrapAngle * (Math.PI / 32767.0)

                    ' theta maps a TrapAngle of 32767 to pi. factor starts at 1, the neutral value
                    ' that leaves TrapValue alone for ClampType.None.
                    Dim factor As Single = 1
                    Select Case Clamp
                        Case ClampType.None
                        ' Example: with N 1 and theta pi/3, the factor is 0.5, so a value of 0.4
                        ' becomes 0.8 and still passes the range test, while 0.6 becomes 1.2 and
                        ' is dropped.
                        Case ClampType.Pinch
                            If InvertClamp Then
                                factor = CType(Math.Abs(System.Math.Sin(ClampArgN * theta)), Single)
                            Else
                                factor = CType(Math.Abs(System.Math.Cos(ClampArgN * theta)), Single)
                            End If
                        ' No absolute value is taken here, so a negative factor also flips the
                        ' sign of the value.
                        Case ClampType.AlternatePinch
                            If InvertClamp Then
                                factor = CType(System.Math.Sin(ClampArgN * theta), Single)
                            Else
                                factor = CType(System.Math.Cos(ClampArgN * theta), Single)
                            End If
                        ' The factor ranges from S to 1. Example: with S 0.25, cos 1 gives
                        ' 0.5*(1.25+0.75) = 1 and cos -1 gives 0.5*(1.25-0.75) = 0.25; inverting
                        ' swaps the angles where those extremes occur.
                        Case ClampType.Pulse
                            If InvertClamp Then
                                factor = CType(0.5 * (1 + ClampArgS - (1 - ClampArgS) * System.Math.Cos(ClampArgN * theta)), Single)
                            Else
                                factor = CType(0.5 * (1 + ClampArgS + (1 - ClampArgS) * System.Math.Cos(ClampArgN * theta)), Single)
                            End If
                    End Select
                    ' Constant uses S as a fixed offset, while Wave varies it with angle; for
                    ' example, S 0.75, N 4 and theta pi/4 give 0.75*cos(pi) = -0.75.
                    Select Case Peak
                        Case PeakType.Center
                        Case PeakType.Constant
                            offset = PeakArgS
                        Case PeakType.Wave
                            offset = CType(PeakArgS * System.Math.Cos(PeakArgN * theta), Single)
                    End Select
                    ' A zero factor sets the value to Single.MaxValue instead of dividing, so the
                    ' entry fails the range test unless alternate mode keeps it.
                    If factor = 0 Then
                        m_TrapArray(j).TrapValue = Single.MaxValue
                    ElseIf factor <> 1 Then
                        m_TrapArray(j).TrapValue = m_TrapArray(j).TrapValue / factor
                    End If
                End If

                ' Outside alternate mode, only values within [-1,1] reach the output.
                If IsAlternateValue OrElse ((m_TrapArray(j).TrapValue >= -1.0) AndAlso (m_TrapArray(j).TrapValue <= 1.0)) Then
                    ' Re-centres around offset, mapping [-1,offset] to [-1,0] and [offset,1] to
                    ' [0,1]. Example with offset 0.75: 0.75 becomes 0, 1 stays 1, -1 becomes
                    ' -1.75/1.75 = -1, and 0.5 becomes -0.25/1.75, about -0.143.
                    If offset <> 0 Then
                        Dim value As Single = (m_TrapArray(j).TrapValue - offset)
                        If value < 0 Then
                            m_TrapArray(j).TrapValue = value / (offset + 1)
                        Else
                            m_TrapArray(j).TrapValue = value / (1 - offset)
                        End If
                    End If
                    ' Appends at trappedCount; the ByRef count carries the new length back to the
                    ' caller.
                    trapped(trappedCount) = m_TrapArray(j)
                    trappedCount += 1
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' One entry of the array: a trap, a dwell window that Apply uses to decide whether the trap
    ''' runs, a TrapId copied into each of its results, and offsets added to its index and delta
    ''' before mapping.
    ''' </summary>
    Public Class OrbitTrapItem
        Implements ICloneable

#Region "Declarations"
        Public Const ElementName As String = "OrbitTrapItem"
        ''' <summary>
        ''' While OrbitGenerationOptionsActive is False, Apply ignores the dwell fields and runs the
        ''' trap at every dwell; a ModDwell of 1 turns off the step test.
        ''' </summary>
        Private Const Default_OrbitGenerationOptionsActive As Boolean = False
        Private Const Default_MinDwell As Short = 1
        Private Const Default_MaxDwell As Short = 1
        Private Const Default_ModDwell As Short = 1
        Private Const Default_TrapId As Short = 0
        Private Const Default_IndexOffset As Short = 0
        Private Const Default_DeltaOffset As Short = 0
        Public OrbitGenerationOptionsActive As Boolean = Default_OrbitGenerationOptionsActive
        Public MinDwell As Short = Default_MinDwell
        Public MaxDwell As Short = Default_MaxDwell
        Public ModDwell As Short = Default_ModDwell
        Public TrapId As Short = Default_TrapId
        Public IndexOffset As Short = Default_IndexOffset
        Public DeltaOffset As Short = Default_DeltaOffset
        ''' <summary>
        ''' Set by the second constructor, by Load or by Copy; the parameterless constructor leaves
        ''' it Nothing until one of those fills it.
        ''' </summary>
        Public Trap As IOrbitTrap
#End Region

        Public Sub New()
        End Sub

        Public Sub New(ByVal trap As IOrbitTrap)
            Me.Trap = trap
        End Sub

        ''' <summary>
        ''' Reads the attributes, then steps to the single child element and picks the prototype
        ''' whose XMLElementName matches it. An unknown element name or a wrong starting element
        ''' raises an exception.
        ''' </summary>
        Public Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
            If xtr.IsElement(ElementName) Then
                OrbitGenerationOptionsActive = xtr.LoadAttribute("OrbitGenerationOptionsActive", Default_OrbitGenerationOptionsActive)
                MinDwell = xtr.LoadAttribute("MinDwell", Default_MinDwell)
                MaxDwell = xtr.LoadAttribute("MaxDwell", Default_MaxDwell)
                ModDwell = xtr.LoadAttribute("ModDwell", Default_ModDwell)
                TrapId = xtr.LoadAttribute("TrapId", Default_TrapId)
                IndexOffset = xtr.LoadAttribute("IndexOffset", Default_IndexOffset)
                DeltaOffset = xtr.LoadAttribute("DeltaOffset", Default_DeltaOffset)
                xtr.Read()
                Dim ots() As IOrbitTrap = TrapDescriptors()
                Dim name As String = xtr.Name()
                Dim found As Boolean = False
                For i = 0 To ots.Length - 1
                    If name = ots(i).XMLElementName Then
                        ' The shared prototype is cloned, so loading fills a new instance and
                        ' leaves the prototype unchanged.
                        Trap = ots(i).Clone()
                        Trap.Load(xtr)
                        found = True
                        Exit For
                    End If
                Next i
                If Not found Then
                    Throw New System.Exception("bad file format")
                End If
                ' Advances the reader once more after the trap's own load; OrbitTrapArray.Load
                ' then reads again and expects another item or its closing element.
                xtr.Read()
            Else
                Throw New System.Exception("bad file format")
            End If
        End Sub

        ''' <summary>
        ''' Writes the attributes with their defaults, then the trap's element nested inside this
        ''' one, which is the layout Load expects.
        ''' </summary>
        Public Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
            xtw.WriteStartElement(ElementName)
            xtw.SaveAttribute("OrbitGenerationOptionsActive", OrbitGenerationOptionsActive, Default_OrbitGenerationOptionsActive)
            xtw.SaveAttribute("MinDwell", MinDwell, Default_MinDwell)
            xtw.SaveAttribute("MaxDwell", MaxDwell, Default_MaxDwell)
            xtw.SaveAttribute("ModDwell", ModDwell, Default_ModDwell)
            xtw.SaveAttribute("TrapId", TrapId, Default_TrapId)
            xtw.SaveAttribute("IndexOffset", IndexOffset, Default_IndexOffset)
            xtw.SaveAttribute("DeltaOffset", DeltaOffset, Default_DeltaOffset)
            Trap.Save(xtw)
            xtw.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Takes a clone of the source's trap instead of its reference, then copies the gating and
        ''' offset fields.
        ''' </summary>
        Public Sub Copy(ByVal source As OrbitTrapItem)
            Trap = source.Trap.Clone()
            OrbitGenerationOptionsActive = source.OrbitGenerationOptionsActive
            MinDwell = source.MinDwell
            MaxDwell = source.MaxDwell
            ModDwell = source.ModDwell
            TrapId = source.TrapId
            IndexOffset = source.IndexOffset
            DeltaOffset = source.DeltaOffset
        End Sub

        ''' <summary>
        ''' The trap is compared through its own Equals, then each gating and offset field.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As OrbitTrapItem) As Boolean
            If _
                    Not Trap.Equals(target.Trap) OrElse _
                    (OrbitGenerationOptionsActive <> target.OrbitGenerationOptionsActive) OrElse _
                    (MinDwell <> target.MinDwell) OrElse _
                    (MaxDwell <> target.MaxDwell) OrElse _
                    (ModDwell <> target.ModDwell) OrElse _
                    (TrapId <> target.TrapId) OrElse _
                    (IndexOffset <> target.IndexOffset) OrElse _
                    (DeltaOffset <> target.DeltaOffset) _
                    Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Creates a fresh item and lets Copy fill it, so Clone and Copy stay consistent.
        ''' </summary>
        Public Function Clone() As OrbitTrapItem
            Dim ot As New OrbitTrapItem
            ot.Copy(Me)
            Return ot
        End Function

        ''' <summary>
        ''' Explicit ICloneable implementation that returns the typed Clone as Object.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone()
        End Function

        ''' <summary>
        ''' Both name properties come from the wrapped trap, so Trap has to be set before they are
        ''' read.
        ''' </summary>
        Public ReadOnly Property TrapName() As String
            Get
                Return Trap.TrapName
            End Get
        End Property

        Public ReadOnly Property LongTrapName() As String
            Get
                Return Trap.LongTrapName
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Editor tree node for one OrbitTrapArray: it lists one child node per item's trap and creates
    ''' one OrbitTrapArrayEditor, which it registers with the fractal and reuses.
    ''' </summary>
    Friend Class OrbitTrapArrayEditorNode
        Implements IPropertiesEditorNode

        Public Sub New(ByVal f As Fractal, ByVal ots As OrbitTrapArray, Optional ByVal isCompositeOrbitTrap As Boolean = False)
            m_Fractal = f
            m_OrbitTrapArray = ots
            m_IsCompositeOrbitTrap = isCompositeOrbitTrap
        End Sub

        ''' <summary>
        ''' Child nodes are built afresh on each call from the current items, in list order.
        ''' </summary>
        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Dim nodes As New ArrayList
            For i = 0 To m_OrbitTrapArray.Count - 1
                nodes.Add(m_OrbitTrapArray(i).Trap.Editor(m_Fractal))
            Next
            Return CommonTools.EditorNodeArray(nodes)
        End Function

        ''' <summary>
        ''' The first call creates the editor and stores the key returned by the fractal's registry.
        ''' Later calls fetch the editor by that key and refresh it for display instead of creating
        ''' another.
        ''' </summary>
        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor

            Dim e As OrbitTrapArrayEditor
            If (m_Key < 0) Then
                e = New OrbitTrapArrayEditor(container, Label, m_OrbitTrapArray, m_IsCompositeOrbitTrap)
                m_Key = m_Fractal.AddPropertiesEditor(e)
            Else
                e = CType(m_Fractal.GetPropertiesEditor(m_Key), OrbitTrapArrayEditor)
                e.UpdateForDisplay()
            End If
            Return e
        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return "Orbit Trap Map"
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\otmap.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            ' do nothing, editor will remain in editor list until object is destroyed
        End Sub

#Region "Declarations"
        Private m_Fractal As Fractal
        Private m_OrbitTrapArray As OrbitTrapArray
        Private m_IsCompositeOrbitTrap As Boolean
        ''' <summary>
        ''' -1 means no editor has been registered yet; CreateEditor replaces it with the fractal's
        ''' key.
        ''' </summary>
        Private m_Key As Integer = -1
#End Region
    End Class
End Class
End Namespace
