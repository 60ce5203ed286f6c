' Holds the settings for one triangle measurement: which MetricType to take, which BasePoint
' supplies each vertex and the pedal point, and an optional partition with its three chosen
' PartitionPoints. Shared functions build display-label tables once, cache them and look them up
' by the integer value of the matching enumeration, so enum order and table order must stay
' aligned. Load and Save move the nine settings to and from one XML element named by ElementName.
' Both pass the Default_ constants, which also initialize the fields. Copy, Equals and Clone cover
' the same nine fields, and Clone is built on Copy.
Imports MiveNex.Utilities


Namespace MiveNex.FractalTools

' This class is used to define exactly one metric type.  It is understood that the
' calling classes may contain collections of multiple metrics.
Public Class TriangleMetric
    Implements ICloneable
    ''' <summary>
    ''' The values run from 0 to 77 with no gaps, and each value is also the index of its entry in
    ''' MetricTypeDescriptors. Inserting or reordering a member shifts every later label and group
    ''' unless that table is changed to match.
    ''' </summary>
    Public Enum MetricType
        Perimeter = 0
        Area = 1
        CircumRadius = 2
        NinePointRadius = 3
        InRadius = 4
        CirclePower = 5
        ApolloniusCircleRadius = 6
        ExRadiusA = 7
        ExRadiusB = 8
        ExRadiusC = 9
        TangentAB = 10
        TangentBC = 11
        TangentCA = 12
        MollweideA = 13
        MollweideB = 14
        MollweideC = 15
        NewtonA = 16
        NewtonB = 17
        NewtonC = 18
        AngleA = 19
        AngleB = 20
        AngleC = 21
        VertexA = 22
        VertexB = 23
        VertexC = 24
        SideA = 25
        SideB = 26
        SideC = 27
        Centroid = 28
        MedianA = 29
        MedianB = 30
        MedianC = 31
        MedianAFoot = 32
        MedianBFoot = 33
        MedianCFoot = 34
        CircumCenter = 35
        PerpendicularBisectorA = 36
        PerpendicularBisectorB = 37
        PerpendicularBisectorC = 38
        NinePointCenter = 39
        InCenter = 40
        AngleBisectorA = 41
        AngleBisectorB = 42
        AngleBisectorC = 43
        AngleBisectorAFoot = 44
        AngleBisectorBFoot = 45
        AngleBisectorCFoot = 46
        ExCenterA = 47
        ExCenterB = 48
        ExCenterC = 49
        Mittenpunkt = 50
        SymmedianPoint = 51
        SymmedianA = 52
        SymmedianB = 53
        SymmedianC = 54
        SymmedianAFoot = 55
        SymmedianBFoot = 56
        SymmedianCFoot = 57
        SpiekerCenter = 58
        GergonnePoint = 59
        OrthoCenter = 60
        AltitudeA = 61
        AltitudeB = 62
        AltitudeC = 63
        AltitudeAFoot = 64
        AltitudeBFoot = 65
        AltitudeCFoot = 66
        PedalA = 67
        PedalB = 68
        PedalC = 69
        PedalAFoot = 70
        PedalBFoot = 71
        PedalCFoot = 72
        NagelPoint = 73
        FirstIsogonicCenter = 74
        SecondIsogonicCenter = 75
        FirstNapoleonPoint = 76
        SecondNapoleonPoint = 77
    End Enum
    ''' <summary>
    ''' Each value is the index into PartitionTypeDescriptors and into the list kept by
    ''' PartitionPointDescriptors. The numbering differs from MetricGroup (ExCenter is 4 here but 7
    ''' there), so the two cannot be converted into each other by value.
    ''' </summary>
    Public Enum PartitionType
        None = 0
        Centroid = 1
        CircumCenter = 2
        InCenter = 3
        ExCenter = 4
        SymmedianPoint = 5
        GergonnePoint = 6
        OrthoCenter = 7
        Pedal = 8
    End Enum
    ''' <summary>
    ''' A, B and C (0 to 2) line up with the three vertex names in every partition-point list. D, E
    ''' and F (3 to 5) line up with the three side points, and C1, C2 and C3 (6 to 8) with the
    ''' trailing centre names. A list has only 3, 7 or 8 names, so how many of these values have a
    ''' label depends on the partition type.
    ''' </summary>
    Public Enum PartitionPoint
        A = 0
        B = 1
        C = 2
        D = 3
        E = 4
        F = 5
        C1 = 6
        C2 = 7
        C3 = 8
    End Enum
    ''' <summary>
    ''' The value is the index into BasePointDescriptors, which labels it; for example OrbitNSub2
    ''' (2) is shown as "O(n-2)".
    ''' </summary>
    Public Enum BasePoint
        OrbitN = 0
        OrbitNSub1 = 1
        OrbitNSub2 = 2
        OrbitNSub3 = 3
        Orbit3 = 4
        Orbit2 = 5
        Orbit1 = 6
        Origin = 7
    End Enum
    ''' <summary>
    ''' This is the category attached to each MetricType in MetricTypeDescriptors. The order matches
    ''' no other enum here, so compare groups by member, not by number.
    ''' </summary>
    Public Enum MetricGroup
        None = 0
        Scalar = 1
        Triangle = 2
        Centroid = 3
        CircumCenter = 4
        NinePointCenter = 5
        InCenter = 6
        ExCenter = 7
        SymmedianPoint = 8
        SpiekerCenter = 9
        GergonnePoint = 10
        OrthoCenter = 11
        Pedal = 12
        NagelPoint = 13
        FirstIsogonicCenter = 14
        SecondIsogonicCenter = 15
        FirstNapoleonPoint = 16
        SecondNapoleonPoint = 17
    End Enum

    ''' <summary>
    ''' These constants feed three places: the field initializers, the defaults handed to
    ''' LoadAttribute in Load and the defaults handed to SaveAttribute in Save. Changing one
    ''' constant changes all three together.
    ''' </summary>
    Private Const Default_Type As MetricType = MetricType.Centroid
    ''' <summary>
    ''' By default the three vertices take the first three BasePoint members in order and the pedal
    ''' point takes the fourth.
    ''' </summary>
    Private Const Default_BaseVertexA As BasePoint = BasePoint.OrbitN
    Private Const Default_BaseVertexB As BasePoint = BasePoint.OrbitNSub1
    Private Const Default_BaseVertexC As BasePoint = BasePoint.OrbitNSub2
    Private Const Default_BasePedal As BasePoint = BasePoint.OrbitNSub3
    Private Const Default_Partition As PartitionType = PartitionType.None
    Private Const Default_PartitionVertexA As PartitionPoint = PartitionPoint.A
    Private Const Default_PartitionVertexB As PartitionPoint = PartitionPoint.B
    Private Const Default_PartitionVertexC As PartitionPoint = PartitionPoint.C

    ''' <summary>
    ''' These nine public fields are the whole persisted state; Load, Save, Copy and Equals each
    ''' handle exactly these nine.
    ''' </summary>
    Public Type As MetricType = Default_Type
    Public BaseVertexA As BasePoint = Default_BaseVertexA
    Public BaseVertexB As BasePoint = Default_BaseVertexB
    Public BaseVertexC As BasePoint = Default_BaseVertexC
    Public BasePedal As BasePoint = Default_BasePedal
    Public Partition As PartitionType = Default_Partition
    Public PartitionVertexA As PartitionPoint = Default_PartitionVertexA
    Public PartitionVertexB As PartitionPoint = Default_PartitionVertexB
    Public PartitionVertexC As PartitionPoint = Default_PartitionVertexC

    ''' <summary>
    ''' Save writes this element name, and Load requires it before reading any attribute.
    ''' </summary>
    Public Const ElementName As String = "TriangleMetric"
    ''' <summary>
    ''' Load, Save, Copy and Equals leave this field out. It stays MetricGroup.None unless assigned
    ''' directly, and a clone also starts at None.
    ''' </summary>
    Public Group As MetricGroup = MetricGroup.None

    ''' <summary>
    ''' Pairs a display label with the category of one MetricType. Instances exist only inside the
    ''' cached table built by MetricTypeDescriptors.
    ''' </summary>
    Class MetricTypeDescriptor
        Public Text As String
        Public Group As MetricGroup

        Sub New(ByVal text As String, ByVal group As MetricGroup)
            Me.Text = text
            Me.Group = group
        End Sub
        ''' <summary>
        ''' Returning Text means anything that displays the object through ToString shows the label
        ''' rather than the class name.
        ''' </summary>
        Overrides Function ToString() As String
            Return Text
        End Function
    End Class
    ''' <summary>
    ''' Builds the 78-entry table on the first call and keeps it in a Static local for later calls.
    ''' Index by the MetricType value: MetricType.SymmedianAFoot is 55, so entry 55 gives "Symmedian
    ''' A Foot" in group SymmedianPoint.
    ''' </summary>
    Public Shared Function MetricTypeDescriptors() As MetricTypeDescriptor()
        ' A Static local keeps its value between calls, so the entries are created only once.
        ' Every caller gets the same array object, and changing an element changes it for all
        ' later callers.
        Static _MetricTypeDescriptors() As MetricTypeDescriptor

        If _MetricTypeDescriptors Is Nothing Then
            ' An upper bound of 77 gives 78 slots, one for each MetricType value from 0 to 77.
            _MetricTypeDescriptors = New MetricTypeDescriptor(77) {}
            _MetricTypeDescriptors(0) = New MetricTypeDescriptor("Triangle Perimeter", MetricGroup.Scalar)
            _MetricTypeDescriptors(1) = New MetricTypeDescriptor("Triangle Area", MetricGroup.Scalar)
            _MetricTypeDescriptors(2) = New MetricTypeDescriptor("CircumRadius", MetricGroup.Scalar)
            _MetricTypeDescriptors(3) = New MetricTypeDescriptor("9 Point Radius", MetricGroup.Scalar)
            _MetricTypeDescriptors(4) = New MetricTypeDescriptor("InRadius", MetricGroup.Scalar)
            _MetricTypeDescriptors(5) = New MetricTypeDescriptor("Circle Power", MetricGroup.Scalar)
            _MetricTypeDescriptors(6) = New MetricTypeDescriptor("Apollonius Circle Radius", MetricGroup.Scalar)
            _MetricTypeDescriptors(7) = New MetricTypeDescriptor("ExRadius A", MetricGroup.Scalar)
            _MetricTypeDescriptors(8) = New MetricTypeDescriptor("ExRadius B", MetricGroup.Scalar)
            _MetricTypeDescriptors(9) = New MetricTypeDescriptor("ExRadius C", MetricGroup.Scalar)
            _MetricTypeDescriptors(10) = New MetricTypeDescriptor("Tangent AB", MetricGroup.Scalar)
            _MetricTypeDescriptors(11) = New MetricTypeDescriptor("Tangent BC", MetricGroup.Scalar)
            _MetricTypeDescriptors(12) = New MetricTypeDescriptor("Tangent CA", MetricGroup.Scalar)
            _MetricTypeDescriptors(13) = New MetricTypeDescriptor("Mollweide A", MetricGroup.Scalar)
            _MetricTypeDescriptors(14) = New MetricTypeDescriptor("Mollweide B", MetricGroup.Scalar)
            _MetricTypeDescriptors(15) = New MetricTypeDescriptor("Mollweide C", MetricGroup.Scalar)
            _MetricTypeDescriptors(16) = New MetricTypeDescriptor("Newton A", MetricGroup.Scalar)
            _MetricTypeDescriptors(17) = New MetricTypeDescriptor("Newton B", MetricGroup.Scalar)
            _MetricTypeDescriptors(18) = New MetricTypeDescriptor("Newton C", MetricGroup.Scalar)
            _MetricTypeDescriptors(19) = New MetricTypeDescriptor("Angle A", MetricGroup.Scalar)
            _MetricTypeDescriptors(20) = New MetricTypeDescriptor("Angle B", MetricGroup.Scalar)
            _MetricTypeDescriptors(21) = New MetricTypeDescriptor("Angle C", MetricGroup.Scalar)
            ' Entries 0 to 21 are Scalar and entries 22 to 27 are Triangle. From 28 on, each
            ' entry's group is the centre its construction is built around.
            _MetricTypeDescriptors(22) = New MetricTypeDescriptor("Vertex A", MetricGroup.Triangle)
            _MetricTypeDescriptors(23) = New MetricTypeDescriptor("Vertex B", MetricGroup.Triangle)
            _MetricTypeDescriptors(24) = New MetricTypeDescriptor("Vertex C", MetricGroup.Triangle)
            _MetricTypeDescriptors(25) = New MetricTypeDescriptor("Side A", MetricGroup.Triangle)
            _MetricTypeDescriptors(26) = New MetricTypeDescriptor("Side B", MetricGroup.Triangle)
            _MetricTypeDescriptors(27) = New MetricTypeDescriptor("Side C", MetricGroup.Triangle)
            _MetricTypeDescriptors(28) = New MetricTypeDescriptor("Centroid", MetricGroup.Centroid)
            _MetricTypeDescriptors(29) = New MetricTypeDescriptor("Median A", MetricGroup.Centroid)
            _MetricTypeDescriptors(30) = New MetricTypeDescriptor("Median B", MetricGroup.Centroid)
            _MetricTypeDescriptors(31) = New MetricTypeDescriptor("Median C", MetricGroup.Centroid)
            _MetricTypeDescriptors(32) = New MetricTypeDescriptor("Median A Foot", MetricGroup.Centroid)
            _MetricTypeDescriptors(33) = New MetricTypeDescriptor("Median B Foot", MetricGroup.Centroid)
            _MetricTypeDescriptors(34) = New MetricTypeDescriptor("Median C Foot", MetricGroup.Centroid)
            _MetricTypeDescriptors(35) = New MetricTypeDescriptor("CircumCenter", MetricGroup.CircumCenter)
            _MetricTypeDescriptors(36) = New MetricTypeDescriptor("Perpendicular Bisector A", MetricGroup.CircumCenter)
            _MetricTypeDescriptors(37) = New MetricTypeDescriptor("Perpendicular Bisector B", MetricGroup.CircumCenter)
            _MetricTypeDescriptors(38) = New MetricTypeDescriptor("Perpendicular Bisector C", MetricGroup.CircumCenter)
            _MetricTypeDescriptors(39) = New MetricTypeDescriptor("9 Point Center", MetricGroup.NinePointCenter)
            _MetricTypeDescriptors(40) = New MetricTypeDescriptor("InCenter", MetricGroup.InCenter)
            _MetricTypeDescriptors(41) = New MetricTypeDescriptor("Angle Bisector A", MetricGroup.InCenter)
            _MetricTypeDescriptors(42) = New MetricTypeDescriptor("Angle Bisector B", MetricGroup.InCenter)
            _MetricTypeDescriptors(43) = New MetricTypeDescriptor("Angle Bisector C", MetricGroup.InCenter)
            _MetricTypeDescriptors(44) = New MetricTypeDescriptor("Angle Bisector A Foot", MetricGroup.InCenter)
            _MetricTypeDescriptors(45) = New MetricTypeDescriptor("Angle Bisector B Foot", MetricGroup.InCenter)
            _MetricTypeDescriptors(46) = New MetricTypeDescriptor("Angle Bisector C Foot", MetricGroup.InCenter)
            _MetricTypeDescriptors(47) = New MetricTypeDescriptor("ExCenter A", MetricGroup.ExCenter)
            _MetricTypeDescriptors(48) = New MetricTypeDescriptor("ExCenter B", MetricGroup.ExCenter)
            _MetricTypeDescriptors(49) = New MetricTypeDescriptor("ExCenter C", MetricGroup.ExCenter)
            ' Mittenpunkt is filed under the ExCenter group, not a group of its own.
            _MetricTypeDescriptors(50) = New MetricTypeDescriptor("Mittenpunkt", MetricGroup.ExCenter)
            _MetricTypeDescriptors(51) = New MetricTypeDescriptor("Symmedian Point", MetricGroup.SymmedianPoint)
            _MetricTypeDescriptors(52) = New MetricTypeDescriptor("Symmedian A", MetricGroup.SymmedianPoint)
            _MetricTypeDescriptors(53) = New MetricTypeDescriptor("Symmedian B", MetricGroup.SymmedianPoint)
            _MetricTypeDescriptors(54) = New MetricTypeDescriptor("Symmedian C", MetricGroup.SymmedianPoint)
            _MetricTypeDescriptors(55) = New MetricTypeDescriptor("Symmedian A Foot", MetricGroup.SymmedianPoint)
            _MetricTypeDescriptors(56) = New MetricTypeDescriptor("Symmedian B Foot", MetricGroup.SymmedianPoint)
            _MetricTypeDescriptors(57) = New MetricTypeDescriptor("Symmedian C Foot", MetricGroup.SymmedianPoint)
            _MetricTypeDescriptors(58) = New MetricTypeDescriptor("Spieker Center", MetricGroup.SpiekerCenter)
            _MetricTypeDescriptors(59) = New MetricTypeDescriptor("Gergonne Point", MetricGroup.GergonnePoint)
            _MetricTypeDescriptors(60) = New MetricTypeDescriptor("OrthoCenter", MetricGroup.OrthoCenter)
            _MetricTypeDescriptors(61) = New MetricTypeDescriptor("Altitude A", MetricGroup.OrthoCenter)
            _MetricTypeDescriptors(62) = New MetricTypeDescriptor("Altitude B", MetricGroup.OrthoCenter)
            _MetricTypeDescriptors(63) = New MetricTypeDescriptor("Altitude C", MetricGroup.OrthoCenter)
            _MetricTypeDescriptors(64) = New MetricTypeDescriptor("Altitude A Foot", MetricGroup.OrthoCenter)
            _MetricTypeDescriptors(65) = New MetricTypeDescriptor("Altitude B Foot", MetricGroup.OrthoCenter)
            _MetricTypeDescriptors(66) = New MetricTypeDescriptor("Altitude C Foot", MetricGroup.OrthoCenter)
            _MetricTypeDescriptors(67) = New MetricTypeDescriptor("Pedal A", MetricGroup.Pedal)
            _MetricTypeDescriptors(68) = New MetricTypeDescriptor("Pedal B", MetricGroup.Pedal)
            _MetricTypeDescriptors(69) = New MetricTypeDescriptor("Pedal C", MetricGroup.Pedal)
            _MetricTypeDescriptors(70) = New MetricTypeDescriptor("Pedal A Foot", MetricGroup.Pedal)
            _MetricTypeDescriptors(71) = New MetricTypeDescriptor("Pedal B Foot", MetricGroup.Pedal)
            _MetricTypeDescriptors(72) = New MetricTypeDescriptor("Pedal C Foot", MetricGroup.Pedal)
            _MetricTypeDescriptors(73) = New MetricTypeDescriptor("Nagel Point", MetricGroup.NagelPoint)
            _MetricTypeDescriptors(74) = New MetricTypeDescriptor("1st Isogonic Center", MetricGroup.FirstIsogonicCenter)
            _MetricTypeDescriptors(75) = New MetricTypeDescriptor("2nd Isogonic Center", MetricGroup.SecondIsogonicCenter)
            _MetricTypeDescriptors(76) = New MetricTypeDescriptor("1st Napoleon Point", MetricGroup.FirstNapoleonPoint)
            _MetricTypeDescriptors(77) = New MetricTypeDescriptor("2nd Napoleon Point", MetricGroup.SecondNapoleonPoint)
        End If
        Return _MetricTypeDescriptors
    End Function
    ''' <summary>
    ''' Uses the same build-once Static cache as MetricTypeDescriptors, with eight labels indexed by
    ''' BasePoint value 0 to 7.
    ''' </summary>
    Public Shared Function BasePointDescriptors() As String()
        Static _BasePointDescriptors() As String

        If _BasePointDescriptors Is Nothing Then
            ' An upper bound of 7 gives eight slots, matching OrbitN through Origin.
            _BasePointDescriptors = New String(7) {}
            _BasePointDescriptors(0) = "O(n)"
            _BasePointDescriptors(1) = "O(n-1)"
            _BasePointDescriptors(2) = "O(n-2)"
            _BasePointDescriptors(3) = "O(n-3)"
            _BasePointDescriptors(4) = "O(3)"
            _BasePointDescriptors(5) = "O(2)"
            _BasePointDescriptors(6) = "O(1)"
            _BasePointDescriptors(7) = "Origin"
        End If
        Return _BasePointDescriptors
    End Function
    ''' <summary>
    ''' Nine labels indexed by PartitionType value, built once and cached in a Static local. Index 4
    ''' reads "ExCenters", while the enum member is ExCenter.
    ''' </summary>
    Public Shared Function PartitionTypeDescriptors() As String()
        Static _PartitionTypes() As String

        If _PartitionTypes Is Nothing Then
            _PartitionTypes = New String(8) {}
            _PartitionTypes(0) = "<None>"
            _PartitionTypes(1) = "Centroid"
            _PartitionTypes(2) = "CircumCenter"
            _PartitionTypes(3) = "InCenter"
            _PartitionTypes(4) = "ExCenters"
            _PartitionTypes(5) = "Symmedian Point"
            _PartitionTypes(6) = "Gergonne Point"
            _PartitionTypes(7) = "OrthoCenter"
            _PartitionTypes(8) = "Pedal"
        End If
        Return _PartitionTypes
    End Function

    ''' <summary>
    ''' This cache is a Shared field rather than a Static local, but it follows the same rule:
    ''' filled on first use, then shared by every caller.
    ''' </summary>
    Private Shared _PartitionPointGroups As ArrayList
    ''' <summary>
    ''' Returns the names of the points a partition of the given type offers, in PartitionPoint
    ''' order. For PartitionType.GergonnePoint (6) the list has eight names: index 3
    ''' (PartitionPoint.D) is "InCircle Tangent on Side A" and index 7 (PartitionPoint.C2) is
    ''' "InCenter". For PartitionType.None only A, B and C have names.
    ''' </summary>
    Public Shared Function PartitionPointDescriptors(ByVal group As PartitionType) As String()

        ' The lists are added in PartitionType order, so list k belongs to the enum value k; a
        ' missing or swapped Add shifts every later type.
        If _PartitionPointGroups Is Nothing Then
            _PartitionPointGroups = New ArrayList
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C"})   ' None
            ' Types with seven names end at C1. Types with eight names, such as CircumCenter, add
            ' one more centre at C2.
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C", "Median A Foot", "Median B Foot", "Median C Foot", "Centroid"})  ' Centroid
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C", "Median A Foot", "Median B Foot", "Median C Foot", "CircumCenter", "Centroid"})  ' CircumCenter
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C", "Angle Bisector A Foot", "Angle Bisector B Foot", "Angle Bisector C Foot", "InCenter"})  ' InCenter
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C", "ExCenter A", "ExCenter B", "ExCenter C", "InCenter"})  ' ExCenter
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C", "Symmedian A Foot", "Symmedian B Foot", "Symmedian C Foot", "Symmedian Point"})  ' Symmedian Point
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C", "InCircle Tangent on Side A", "InCircle Tangent on Side B", "InCircle Tangent on Side C", "Gergonne Point", "InCenter"})  ' Gergonne Point
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C", "Altitude A Foot", "Altitude B Foot", "Altitude C Foot", "OrthoCenter", "Centroid"})  ' OrthoCenter
            _PartitionPointGroups.Add(New String() {"Vertex A", "Vertex B", "Vertex C", "Pedal Projection on Side A", "Pedal Projection on Side B", "Pedal Projection on Side C", "Pedal", "Centroid"})  ' Pedal
        End If
        ' The enum is used as an ArrayList index and the element is cast back to a String array. A
        ' value outside 0 to 8 has no list at that index.
        Return CType(_PartitionPointGroups.Item(group), String())
    End Function

    ''' <summary>
    ''' The reader must already be on this class's element. Otherwise an Exception with the message
    ''' "bad file format" is thrown and no field is changed.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            ' Each attribute is read against its enum type and given the same Default_ constant
            ' that Save passes for it, so the two stay in step.
            Type = xtr.LoadAttribute("Type", GetType(MetricType), Default_Type)
            BaseVertexA = xtr.LoadAttribute("BaseVertexA", GetType(BasePoint), Default_BaseVertexA)
            BaseVertexB = xtr.LoadAttribute("BaseVertexB", GetType(BasePoint), Default_BaseVertexB)
            BaseVertexC = xtr.LoadAttribute("BaseVertexC", GetType(BasePoint), Default_BaseVertexC)
            BasePedal = xtr.LoadAttribute("BasePedal", GetType(BasePoint), Default_BasePedal)
            Partition = xtr.LoadAttribute("Partition", GetType(PartitionType), Default_Partition)
            PartitionVertexA = xtr.LoadAttribute("PartitionVertexA", GetType(PartitionPoint), Default_PartitionVertexA)
            PartitionVertexB = xtr.LoadAttribute("PartitionVertexB", GetType(PartitionPoint), Default_PartitionVertexB)
            PartitionVertexC = xtr.LoadAttribute("PartitionVertexC", GetType(PartitionPoint), Default_PartitionVertexC)
        Else : Throw New Exception("bad file format")
        End If
    End Sub
    ''' <summary>
    ''' Writes one element holding nine attributes and closes it, so nothing else can be nested
    ''' inside.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)

        ' Enum values are written through ToString, which gives the member name, for example
        ' "Centroid". Renaming a member therefore changes what is written, and the default is
        ' passed in the same form.
        xtw.SaveAttribute("Type", Type.ToString, Default_Type.ToString)
        xtw.SaveAttribute("BaseVertexA", BaseVertexA.ToString, Default_BaseVertexA.ToString)
        xtw.SaveAttribute("BaseVertexB", BaseVertexB.ToString, Default_BaseVertexB.ToString)
        xtw.SaveAttribute("BaseVertexC", BaseVertexC.ToString, Default_BaseVertexC.ToString)
        xtw.SaveAttribute("BasePedal", BasePedal.ToString, Default_BasePedal.ToString)
        xtw.SaveAttribute("Partition", Partition.ToString, Default_Partition.ToString)
        xtw.SaveAttribute("PartitionVertexA", PartitionVertexA.ToString, Default_PartitionVertexA.ToString)
        xtw.SaveAttribute("PartitionVertexB", PartitionVertexB.ToString, Default_PartitionVertexB.ToString)
        xtw.SaveAttribute("PartitionVertexC", PartitionVertexC.ToString, Default_PartitionVertexC.ToString)

        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Overwrites this object's nine settings with those of source. Group is not copied, and source
    ''' must not be Nothing because its fields are read directly.
    ''' </summary>
    Public Sub Copy(ByVal source As TriangleMetric)
        Me.Type = source.Type
        Me.BaseVertexA = source.BaseVertexA
        Me.BaseVertexB = source.BaseVertexB
        Me.BaseVertexC = source.BaseVertexC
        Me.BasePedal = source.BasePedal
        Me.Partition = source.Partition
        Me.PartitionVertexA = source.PartitionVertexA
        Me.PartitionVertexB = source.PartitionVertexB
        Me.PartitionVertexC = source.PartitionVertexC
    End Sub
    ''' <summary>
    ''' This overload compares the same nine fields that Copy assigns and ignores Group. It does not
    ''' override Object.Equals, so calls typed as Object use reference equality. Passing Nothing
    ''' raises a NullReferenceException on the first field read.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As TriangleMetric) As Boolean
        ' Returns at the first field that differs; the order of the checks does not change the
        ' result.
        If Me.Type <> target.Type Then Return False
        If Me.BaseVertexA <> target.BaseVertexA Then Return False
        If Me.BaseVertexB <> target.BaseVertexB Then Return False
        If Me.BaseVertexC <> target.BaseVertexC Then Return False
        If Me.BasePedal <> target.BasePedal Then Return False
        If Me.Partition <> target.Partition Then Return False
        If Me.PartitionVertexA <> target.PartitionVertexA Then Return False
        If Me.PartitionVertexB <> target.PartitionVertexB Then Return False
        If Me.PartitionVertexC <> target.PartitionVertexC Then Return False
        Return True
    End Function
    ''' <summary>
    ''' A fresh instance starts with the Default_ values, and Copy then replaces all nine settings.
    ''' The result equals the original under the Equals overload, and its Group is None.
    ''' </summary>
    Public Function Clone() As TriangleMetric
        Dim _clone As New TriangleMetric
        _clone.Copy(Me)
        Return _clone
    End Function
    ''' <summary>
    ''' This explicit ICloneable member hands back the typed Clone, so callers holding an ICloneable
    ''' get the same copy boxed as Object.
    ''' </summary>
    Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Me.Clone
    End Function
End Class

End Namespace  ' MiveNex.FractalTools
