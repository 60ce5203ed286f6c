' Turns raw per-sample fractal data into values between 0 and 1. A SampleDataNormalizer holds
' three NormalizerDescriptor settings, one per Region, and loads or saves only the ones its Method
' uses. Solidify binds it to a fractal and caches transfer powers. Normalize then scans the
' fractal's samples to find value ranges, resolve any percentile cutoffs and build a 100000-entry
' lookup table per region; Value and Index rely on the state those two calls leave. Value picks
' the inside or outside table by comparing a sample's dwell with the fractal's MaxDwell and
' interpolates in it, while Index scales index-like members by the largest index found.
Imports System.Xml
Imports MiveNex.Geometry
Imports MiveNex.Utilities.XMLTools
Imports Tfun = MiveNex.FractalTools.TransferFunction.TransferFunctionType

Namespace MiveNex.FractalTools

Public Class SampleDataNormalizer
    Implements ICloneable

#Region "Nested Data Types"

    ''' <summary>
    ''' Together uses the single Region.All descriptor and one lookup table for every sample;
    ''' Separately uses the Inside and Outside descriptors, each with its own table.
    ''' </summary>
    Public Enum NormalizationMethod As Integer
        InsideAndOutsideTogether
        InsideAndOutsideSeparately
    End Enum

    ''' <summary>
    ''' The values double as indices into Descriptor and m_PowerDescriptor, so Inside, Outside and
    ''' All must stay 0, 1 and 2; a sample is Inside when its dwell exceeds the fractal's MaxDwell,
    ''' and Outside when its dwell is positive but not above it.
    ''' </summary>
    Public Enum Region As Integer
        Inside
        Outside
        All
    End Enum

    ''' <summary>
    ''' Value reads only the first three members (Magnitude and the two alternate values) and Index
    ''' reads only the last five; ComputeRange and ComputeHistogram read any of them.
    ''' </summary>
    Public Enum SamplePointMember As Integer
        Magnitude
        Alternate1Value
        Alternate2Value
        Alternate1Index
        Alternate2Index
        TrapCount
        TrapIndex
        TrapDelta
    End Enum


    ''' <summary>
    ''' Per-region settings: optional lower and upper cutoffs, each absolute or a percentile,
    ''' whether zeros are skipped, whether histogram equalization is done, and which transfer
    ''' function and power shape the result.
    ''' </summary>
    Public Structure NormalizerDescriptor
        'Constants
        Private Const Default_MinCutoffValueActive As Boolean = False
        Private Const Default_MaxCutoffValueActive As Boolean = False
        Private Const Default_MinCutoffValueIsPercentile As Boolean = False
        Private Const Default_MaxCutoffValueIsPercentile As Boolean = False
        Private Const Default_MinCutoffValue As Single = CSng(0.0)
        Private Const Default_MaxCutoffValue As Single = CSng(0.0)
        Private Const Default_ExcludeZeroValue As Boolean = True
        Private Const Default_ApplyHistogramEqualization As Boolean = True
        Private Const Default_TransferFunction As Tfun = Tfun.Linear
        Private Const Default_TransferPower As Single = CSng(4.0)

        'Member Variables
        Public MinCutoffValueActive As Boolean
        Public MaxCutoffValueActive As Boolean
        Public MinCutoffValueIsPercentile As Boolean
        Public MaxCutoffValueIsPercentile As Boolean
        Public MinCutoffValue As Single
        Public MaxCutoffValue As Single
        Public ExcludeZeroValue As Boolean
        Public ApplyHistogramEqualization As Boolean
        Public TransferFunction As Tfun
        Public TransferPower As Single

        'Methods
        Public Const ElementName As String = "NormalizerDescriptor"
        ''' <summary>
        ''' Reads the attributes of the current element, falling back to the same defaults as Reset
        ''' for any that are missing, so keep these literals in step with the Default_ constants.
        ''' The reader must already sit on this element, otherwise a generic exception is thrown
        ''' before any field changes; the reader is not advanced here.
        ''' </summary>
        Friend Sub Load(ByVal xtr As XmlTextReaderEx)
            If xtr.IsElement(ElementName) Then
                MinCutoffValueActive = xtr.LoadAttribute("MinCutoffValueActive", False)
                MaxCutoffValueActive = xtr.LoadAttribute("MaxCutoffValueActive", False)
                MinCutoffValueIsPercentile = xtr.LoadAttribute("MinCutoffValueIsPercentile", False)
                MaxCutoffValueIsPercentile = xtr.LoadAttribute("MaxCutoffValueIsPercentile", False)
                MinCutoffValue = xtr.LoadAttribute("MinCutoffValue", CSng(0))
                MaxCutoffValue = xtr.LoadAttribute("MaxCutoffValue", CSng(0))
                ExcludeZeroValue = xtr.LoadAttribute("ExcludeZeroValue", True)
                ApplyHistogramEqualization = xtr.LoadAttribute("ApplyHistogramEqualization", True)
                ' The transfer function is stored by enum name, matching Save's ToString, and
                ' converted back through the enum type.
                TransferFunction = CType(xtr.LoadAttribute("TransferFunction", GetType(Tfun), Tfun.Linear), Tfun)
                TransferPower = xtr.LoadAttribute("TransferPower", CSng(4.0))
            Else
                Throw New Exception("bad file format")
            End If
        End Sub

        ''' <summary>
        ''' Writes every setting as an attribute of one element; each call passes the same default
        ''' that Load uses, so a new setting must be added to both lists.
        ''' </summary>
        Friend Sub Save(ByVal xtw As XmlTextWriterEx)
            xtw.WriteStartElement(ElementName)
            xtw.SaveAttribute("MinCutoffValueActive", MinCutoffValueActive, False)
            xtw.SaveAttribute("MaxCutoffValueActive", MaxCutoffValueActive, False)
            xtw.SaveAttribute("MinCutoffValueIsPercentile", MinCutoffValueIsPercentile, False)
            xtw.SaveAttribute("MaxCutoffValueIsPercentile", MaxCutoffValueIsPercentile, False)
            xtw.SaveAttribute("MinCutoffValue", MinCutoffValue, CSng(0))
            xtw.SaveAttribute("MaxCutoffValue", MaxCutoffValue, CSng(0))
            xtw.SaveAttribute("ExcludeZeroValue", ExcludeZeroValue, True)
            xtw.SaveAttribute("ApplyHistogramEqualization", ApplyHistogramEqualization, True)
            xtw.SaveAttribute("TransferFunction", TransferFunction.ToString, Tfun.Linear.ToString)
            xtw.SaveAttribute("TransferPower", TransferPower, CSng(4.0))
            xtw.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Restores every setting to the Default_ constants: no cutoffs, zeros excluded,
        ''' equalization on, and a linear transfer with power 4.
        ''' </summary>
        Public Sub Reset()
            MinCutoffValueActive = Default_MinCutoffValueActive
            MaxCutoffValueActive = Default_MaxCutoffValueActive
            MinCutoffValueIsPercentile = Default_MinCutoffValueIsPercentile
            MaxCutoffValueIsPercentile = Default_MaxCutoffValueIsPercentile
            MinCutoffValue = Default_MinCutoffValue
            MaxCutoffValue = Default_MaxCutoffValue
            ExcludeZeroValue = Default_ExcludeZeroValue
            ApplyHistogramEqualization = Default_ApplyHistogramEqualization
            TransferFunction = Default_TransferFunction
            TransferPower = Default_TransferPower
        End Sub

        ''' <summary>
        ''' Compares all ten settings field by field; the Single fields are compared exactly, so
        ''' values that differ only by rounding count as different.
        ''' </summary>
        Public Function Equals(ByVal target As NormalizerDescriptor) As Boolean
            If (MinCutoffValueActive <> target.MinCutoffValueActive) OrElse _
               (MaxCutoffValueActive <> target.MaxCutoffValueActive) OrElse _
               (MinCutoffValueIsPercentile <> target.MinCutoffValueIsPercentile) OrElse _
               (MaxCutoffValueIsPercentile <> target.MaxCutoffValueIsPercentile) OrElse _
               (MinCutoffValue <> target.MinCutoffValue) OrElse _
               (MaxCutoffValue <> target.MaxCutoffValue) OrElse _
               (ExcludeZeroValue <> target.ExcludeZeroValue) OrElse _
               (ApplyHistogramEqualization <> target.ApplyHistogramEqualization) OrElse _
               (TransferFunction <> target.TransferFunction) OrElse _
               (TransferPower <> target.TransferPower) _
            Then
                Return False
            End If

            Return True
        End Function
    End Structure

#End Region
#Region "Class Data"
    Const Default_Method As NormalizationMethod = NormalizationMethod.InsideAndOutsideTogether
    ''' <summary>
    ''' Method decides which descriptors Load, Save and Normalize use; the unused descriptors are
    ''' kept but ignored.
    ''' </summary>
    Public Method As NormalizationMethod = Default_Method
    ''' <summary>
    ''' Three descriptors indexed by Region (Inside, Outside, All); each instance gets its own array
    ''' from this declaration, which the second constructor fills in place.
    ''' </summary>
    Public Descriptor(2) As NormalizerDescriptor
    Public Const ElementName As String = "SampleDataNormalizer"
#End Region
#Region "Construction"
    ''' <summary>
    ''' Display strings in NormalizationMethod order. The Static array is created once and the same
    ''' instance is returned on every call, so a caller that edits it changes what later callers
    ''' see.
    ''' </summary>
    Public Shared Function NormalizationMethodDescriptors() As String()
        Static s_Descriptors() As String = {"Inside/Outside Together", "Inside/Outside Separately"}
        Return s_Descriptors
    End Function

    ''' <summary>
    ''' Strings in Region enum order, the last naming the combined region.
    ''' </summary>
    Public Shared Function RegionDescriptors() As String()
        Static s_Descriptors() As String = {"Inside", "Outside", "Inside/Outside"}
        Return s_Descriptors
    End Function

    ''' <summary>
    ''' Pairs with RegionToIndex under Separately, where Inside and Outside map to list positions 0
    ''' and 1.
    ''' </summary>
    Public Shared Function RegionDescriptorsInsideOutside() As String()
        Static s_Descriptors() As String = {"Inside", "Outside"}
        Return s_Descriptors
    End Function

    ''' <summary>
    ''' Pairs with RegionToIndex under Together, where Region.All maps to list position 0.
    ''' </summary>
    Public Shared Function RegionDescriptorsAll() As String()
        Static s_Descriptors() As String = {"All"}
        Return s_Descriptors
    End Function

    ''' <summary>
    ''' Converts a Region to a list position for the current Method: under Separately Inside gives 0
    ''' and Outside gives 1; under Together All (2) gives 2 - 2 = 0. IndexToRegion reverses this.
    ''' </summary>
    Public Function RegionToIndex(ByVal rgn As Integer) As Integer
        Select Case Method
            Case NormalizationMethod.InsideAndOutsideSeparately : Return (rgn - Region.Inside)
            Case NormalizationMethod.InsideAndOutsideTogether : Return (rgn - Region.All)
        End Select
    End Function

    ''' <summary>
    ''' Inverse of RegionToIndex: position 0 gives Inside under Separately and All under Together.
    ''' </summary>
    Public Function IndexToRegion(ByVal indexValue As Integer) As Integer
        Select Case Method
            Case NormalizationMethod.InsideAndOutsideSeparately : Return (indexValue + Region.Inside)
            Case NormalizationMethod.InsideAndOutsideTogether : Return (indexValue + Region.All)
        End Select
    End Function


    '
    'constructs a Sample data normalizer with the specified data type.
    '
    Public Sub New(ByVal newDataType As String, ByVal newMember As SamplePointMember, ByVal newIsIndex As Boolean, ByVal newTrappedOnly As Boolean)
        MyBase.New()
        Me.DataType = newDataType
        Me.Member = newMember
        Me.IsIndex = newIsIndex
        Me.TrappedOnly = newTrappedOnly
        ' Index data starts with one combined normalization and other data with separate inside
        ' and outside normalization; all three descriptors are reset, so whichever ones the Method
        ' uses start from defaults.
        If (newIsIndex) Then
            Me.Method = NormalizationMethod.InsideAndOutsideTogether
        Else
            Me.Method = NormalizationMethod.InsideAndOutsideSeparately
        End If
        ' Replaces the field's array with three default structures before resetting them by index.
        Descriptor = New NormalizerDescriptor() {Nothing, Nothing, Nothing}
        Descriptor(Region.Inside).Reset()
        Descriptor(Region.Outside).Reset()
        Descriptor(Region.All).Reset()
    End Sub

    Public Sub New(ByVal newDataType As String, ByVal newMember As SamplePointMember, ByVal newIsIndex As Boolean, ByVal newTrappedOnly As Boolean, ByVal newMethod As NormalizationMethod, ByVal newDescriptor() As NormalizerDescriptor)
        MyBase.New()
        Me.DataType = newDataType
        Me.Member = newMember
        Me.IsIndex = newIsIndex
        Me.TrappedOnly = newTrappedOnly
        Me.Method = newMethod
        Dim i As Integer
        ' Copies exactly three descriptors, the length of this instance's own array, so
        ' newDescriptor needs at least three elements; the structures are copied by value, so
        ' later edits to the caller's array do not reach this object.
        For i = 0 To Descriptor.Length - 1
            Me.Descriptor(i) = newDescriptor(i)
        Next i
    End Sub

    '
    'loads the state of the sample data normalizer from the specified xml text reader, assuming it is at a sample data normalizer state.
    '
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            ' A missing Method attribute means InsideAndOutsideTogether, the same default Save
            ' passes.
            Method = CType(xtr.LoadAttribute("Method", GetType(NormalizationMethod), NormalizationMethod.InsideAndOutsideTogether), NormalizationMethod)
            ' Only the descriptors the loaded Method uses are read, in the order Save writes them,
            ' and the others keep their current values. Each xtr.Read steps to the next node
            ' before that descriptor's Load checks the element name, and the final Read moves on
            ' past the last child.
            Select Case Method
                Case NormalizationMethod.InsideAndOutsideSeparately
                    xtr.Read()
                    Descriptor(Region.Inside).Load(xtr)
                    xtr.Read()
                    Descriptor(Region.Outside).Load(xtr)
                Case NormalizationMethod.InsideAndOutsideTogether
                    xtr.Read()
                    Descriptor(Region.All).Load(xtr)
            End Select
            xtr.Read()
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    '
    'saves the state of the sample data normalizer to the specified xml text writer.
    '
    Friend Sub Save(ByVal xtw As XmlTextWriterEx)
        ' Writes the Method, then only the descriptors it uses: Inside and then Outside for
        ' Separately, All for Together, which is the order Load reads them back.
        xtw.WriteStartElement(ElementName)
        xtw.SaveAttribute("Method", Method.ToString, NormalizationMethod.InsideAndOutsideTogether.ToString)
        Select Case Method
            Case NormalizationMethod.InsideAndOutsideSeparately
                Descriptor(Region.Inside).Save(xtw)
                Descriptor(Region.Outside).Save(xtw)
            Case NormalizationMethod.InsideAndOutsideTogether
                Descriptor(Region.All).Save(xtw)
        End Select
        xtw.WriteEndElement()
    End Sub

    '
    'performs a deep copy of the state of the Source normalizer object into this normalizer object.
    '
    Public Sub Copy(ByVal source As SampleDataNormalizer)
        ' Copies the three descriptors by value and the Method; DataType, Member, IsIndex,
        ' TrappedOnly and the computed lookup state are left unchanged, and source must have at
        ' least as many descriptors as this object.
        Dim i As Integer
        For i = 0 To Descriptor.Length - 1
            Me.Descriptor(i) = source.Descriptor(i)
        Next i
        Me.Method = source.Method
    End Sub

    '
    'performs a deep equality check between the state of this normalizer object and the Target normalizer object.
    Public Function Equals(ByVal target As SampleDataNormalizer) As Boolean
        ' Compares all three descriptors, including any the current Method ignores, then the
        ' Method; DataType, Member and the other identity fields are not compared.
        Dim i As Integer
        For i = 0 To Descriptor.Length - 1
            If (Not Descriptor(i).Equals(target.Descriptor(i))) Then
                Return False
            End If
        Next
        Return (Me.Method = target.Method)
    End Function


    ''' <summary>
    ''' Builds a new normalizer through the full constructor, which copies the descriptors into the
    ''' clone's own array; computed ranges and tables are not carried over, so the clone needs
    ''' Solidify and Normalize before Value or Index give results.
    ''' </summary>
    Public Function Clone() As SampleDataNormalizer
        Dim N As New SampleDataNormalizer(Me.DataType, Me.Member, Me.IsIndex, Me.TrappedOnly, Me.Method, Me.Descriptor)
        Return N
    End Function

    ''' <summary>
    ''' ICloneable entry point that returns the typed Clone.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Overrides Function ToString() As String
        ' DataType serves as the display text.
        Return DataType
    End Function

    Public DataType As String = "Data"
    Public Member As SamplePointMember
    Public IsIndex As Boolean
    Public TrappedOnly As Boolean
#End Region
#Region "Solid Data"
    ''' <summary>
    ''' Fractal whose samples are scanned; Solidify does not set it for a partial fractal, and Value
    ''' returns 0 while it is Nothing.
    ''' </summary>
    Private m_Fractal As Fractal
    Private m_IsPartialFractal As Boolean
    ''' <summary>
    ''' Cached power values for each Region index, rebuilt by Solidify and ResetTransferPower and
    ''' read by ApplyTransferFunction.
    ''' </summary>
    Private m_PowerDescriptor(2) As TransferFunction.TransferPowerDescriptor

    ''' <summary>
    ''' Size of each lookup table; m_BucketFactor must stay its reciprocal (1 / 100000), because
    ''' Value uses it to find where a bucket starts.
    ''' </summary>
    Private Const m_BucketCount As Integer = 100000
    Private Const m_BucketFactor As Double = 0.00001
    Private m_Controller As Utilities.ITaskController
    ''' <summary>
    ''' Inside lookup table, mapping a position in [0, 1) of the inside raw range to an output
    ''' value. m_InsideMin and m_InsideMax are the raw extremes kept after cutoffs,
    ''' m_InsideRangeFactor is 1 / (max - min), and m_InsideQuickValue marks a table that is only a
    ''' linear ramp, so the lookup can be skipped. The outside fields mirror these.
    ''' </summary>
    Private m_InsideLUT() As Double
    Private m_InsideMin As Double
    Private m_InsideMax As Double
    Private m_InsideRangeFactor As Double
    Private m_InsideQuickValue As Boolean

    ''' <summary>
    ''' Under Together these hold the same array reference and the same numbers as the inside
    ''' fields.
    ''' </summary>
    Private m_OutsideLUT() As Double
    Private m_OutsideMin As Double
    Private m_OutsideMax As Double
    Private m_OutsideRangeFactor As Double
    Private m_OutsideQuickValue As Boolean

    ''' <summary>
    ''' Largest index value found by Normalize for index data; m_IndexRangeFactor is 1 / (m_MaxIndex
    ''' + 1).
    ''' </summary>
    Private m_MaxIndex As Double
    Private m_IndexRangeFactor As Double
#End Region
#Region "Solidification"
    '
    'pre-computes the state of this sample data normalizer for the given fractal.
    '
    Public Sub Solidify(ByVal f As Fractal)
        ' Records whether the fractal is partial; for a partial fractal nothing else is updated,
        ' and Normalize later returns at once as well. Otherwise the fractal is kept for the
        ' scans, and each of the three power caches is rebuilt from its descriptor's
        ' TransferPower.
        m_IsPartialFractal = f.IsPartialFractal
        If m_IsPartialFractal Then Return
        m_Fractal = f
        Dim rgn As Integer
        For rgn = 0 To 2
            m_PowerDescriptor(rgn).Reset(Descriptor(rgn).TransferPower)
        Next
    End Sub

    ''' <summary>
    ''' Changes one region's power in both the descriptor and its cache, so the next table build or
    ''' ApplyTransferFunction call uses it without another Solidify.
    ''' </summary>
    Public Sub ResetTransferPower(ByVal rgn As Integer, ByVal power As Single)
        Descriptor(rgn).TransferPower = power
        m_PowerDescriptor(rgn).Reset(power)
    End Sub
#End Region
#Region "Mapping"
    '
    'returns the index value associated with the provided (raw) sample data.
    '
    Public Function Index(ByRef p As SamplePoint) As Double
        ' Samples with no positive dwell map to 0. Only the five index-like members are read, and
        ' for other members v stays 0. Example: if Normalize found a largest index of 9, the
        ' factor is 0.1, so an index of 4 gives 0.4 and indices 0 to 9 fall in [0, 0.9].
        If p.Dwell <= 0 Then Return 0.0
        Dim v As Double
        Select Case Member
            Case SamplePointMember.Alternate1Index : v = p.Alternate1Index
            Case SamplePointMember.Alternate2Index : v = p.Alternate2Index
            Case SamplePointMember.TrapCount : v = p.TrapCount
            Case SamplePointMember.TrapIndex : v = p.TrapIndex
            Case SamplePointMember.TrapDelta : v = p.TrapDelta
        End Select
        Return v * m_IndexRangeFactor
    End Function

    '
    'returns the normalized, transfer-function applied, histogram equalized value associated with the provided (raw) sample data.
    '
    Public Function Value(ByRef p As SamplePoint) As Double
        ' Returns 0 until Solidify has bound a full fractal.
        If m_Fractal Is Nothing Then Return 0.0
        Dim v As Double
        Dim lut() As Double
        Dim Min As Double
        Dim Max As Double
        Dim RangeFactor As Double
        Dim quickvalue As Boolean
        If p.Dwell > 0 Then
            ' A dwell above the fractal's MaxDwell marks an inside sample; under Together both
            ' branches pick the same table.
            If p.Dwell > m_Fractal.MaxDwell Then
                lut = m_InsideLUT
                Min = m_InsideMin
                Max = m_InsideMax
                RangeFactor = m_InsideRangeFactor
                quickvalue = m_InsideQuickValue
            Else
                lut = m_OutsideLUT
                Min = m_OutsideMin
                Max = m_OutsideMax
                RangeFactor = m_OutsideRangeFactor
                quickvalue = m_OutsideQuickValue
            End If
        Else
            Return 0.0
        End If
        ' Only value members are read here; index members leave v at 0.
        Select Case Member
            Case SamplePointMember.Magnitude : v = p.Magnitude
            Case SamplePointMember.Alternate1Value : v = p.Alternate1Value
            Case SamplePointMember.Alternate2Value : v = p.Alternate2Value
        End Select
        ' Non-finite samples give 0, and so does an empty or single-valued range, where Normalize
        ' left min >= max and set no range factor.
        If (Min >= Max) OrElse Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Return 0.0
        ' Maps the raw range onto [0, 1]; values below the kept minimum clamp to 0 and values
        ' above the kept maximum clamp to 1.
        v = (v - Min) * RangeFactor
        If v <= 0.0 Then Return 0.0
        If v >= 1.0 Then Return 1.0
        ' With no equalization and a linear transfer the table would be the identity ramp, so the
        ' scaled value is returned directly.
        If quickvalue Then Return v
        ' Example: v = 0.123456 gives 12345.6, so bucket is 12345 and t = (0.123456 - 0.12345) *
        ' 100000 = 0.6, returning a value 60% of the way from lut(12345) to lut(12346). Because v
        ' < 1 here, bucket is at most 99999, and that last bucket's upper neighbour is taken as
        ' 1.0.
        Dim bucket As Integer = CInt(System.Math.Floor(m_BucketCount * v))
        Dim v0 As Double = lut(bucket)
        Dim v1 As Double
        If bucket + 1 < m_BucketCount Then v1 = lut(bucket + 1) Else v1 = 1.0
        If v0 = v1 Then Return v0
        Dim t As Double = (v - (bucket * m_BucketFactor)) * m_BucketCount
        Return v0 + ((v1 - v0) * t)
    End Function

    ''' <summary>
    ''' Reshapes a value in [0, 1] for the given region using that region's descriptor and cached
    ''' powers, which Solidify or ResetTransferPower must have set. Each Inverted variant mirrors
    ''' its base curve as 1 - f(1 - v). Linear, and any type not listed, leaves v unchanged apart
    ''' from the final clamp.
    ''' </summary>
    Public Function ApplyTransferFunction(ByVal rgn As Integer, ByVal v As Double) As Double
        With Descriptor(rgn)
            Dim i As Integer = rgn
            Select Case .TransferFunction
                ' Log: v = 0 gives log(1) = 0.
                Case Tfun.Log : v = System.Math.Log((v * (m_PowerDescriptor(i).Power - 1)) + 1) * m_PowerDescriptor(i).RecipLogPower
                Case Tfun.InvertedLog
                    v = 1.0 - v
                    v = System.Math.Log((v * (m_PowerDescriptor(i).Power - 1)) + 1) * m_PowerDescriptor(i).RecipLogPower
                    v = 1.0 - v
                Case Tfun.Root : v = System.Math.Pow(v, m_PowerDescriptor(i).RecipPower)
                Case Tfun.InvertedRoot
                    v = 1.0 - v
                    v = System.Math.Pow(v, m_PowerDescriptor(i).RecipPower)
                    v = 1.0 - v
                Case Tfun.Power : v = System.Math.Pow(v, m_PowerDescriptor(i).Power)
                Case Tfun.InvertedPower
                    v = 1.0 - v
                    v = System.Math.Pow(v, m_PowerDescriptor(i).Power)
                    v = 1.0 - v
                Case Tfun.Exp : v = (System.Math.Exp(v * m_PowerDescriptor(i).LogPower) - 1.0) / (m_PowerDescriptor(i).Power - 1.0)
                Case Tfun.InvertedExp
                    v = 1.0 - v
                    v = (System.Math.Exp(v * m_PowerDescriptor(i).LogPower) - 1.0) / (m_PowerDescriptor(i).Power - 1.0)
                    v = 1.0 - v
                ' Elliptic: 1 - (1 - v^p)^(1/p).
                Case Tfun.Elliptic : v = 1.0 - System.Math.Pow(1.0 - System.Math.Pow(v, m_PowerDescriptor(i).Power), m_PowerDescriptor(i).RecipPower)
                Case Tfun.InvertedElliptic
                    v = 1.0 - v
                    v = 1.0 - System.Math.Pow(1.0 - System.Math.Pow(v, m_PowerDescriptor(i).Power), m_PowerDescriptor(i).RecipPower)
                    v = 1.0 - v
                ' Sigmoid applies the power curve to each half around 0.5, and 0.5 maps to itself.
                ' With power 2, v = 0.25 becomes 0.5, then 0.25, then 0.125; v = 0.75 becomes 0.5,
                ' then 0.25, then (1 - 0.25) * 0.5 + 0.5 = 0.875.
                Case Tfun.Sigmoid
                    If v <= 0.5 Then
                        v *= 2.0
                        v = System.Math.Pow(v, m_PowerDescriptor(i).Power)
                        v *= 0.5
                    Else
                        v = 1.0 - (v - 0.5) * 2.0
                        v = System.Math.Pow(v, m_PowerDescriptor(i).Power)
                        v = (1.0 - v) * 0.5 + 0.5
                    End If
                ' Same halves as Sigmoid, but with the reciprocal power.
                Case Tfun.InverseSigmoid
                    If v <= 0.5 Then
                        v *= 2.0
                        v = System.Math.Pow(v, m_PowerDescriptor(i).RecipPower)
                        v *= 0.5
                    Else
                        v = 1.0 - (v - 0.5) * 2.0
                        v = System.Math.Pow(v, m_PowerDescriptor(i).RecipPower)
                        v = (1.0 - v) * 0.5 + 0.5
                    End If
            End Select
        End With
        ' Clamping keeps every table entry in [0, 1] whatever the curve produces.
        If v < 0.0 Then v = 0.0
        If v > 1.0 Then v = 1.0
        Return v
    End Function
#End Region
#Region "Initialization"
    '
    'completes the initialization of this sample data normalizer.
    '
    Public Sub Normalize(ByVal controller As Utilities.ITaskController)
        ' Does nothing for a partial fractal. The controller is held only while this runs, so that
        ' ComputeHistogram can yield, and it is cleared at the end.
        If m_IsPartialFractal Then Return
        m_Controller = controller
        ' Index data needs only the largest index: the short ComputeRange overload scans all
        ' regions for values 0 to 32767, and the Nothing arguments fill ByRef slots whose results
        ' are not used.
        If IsIndex Then
            ComputeRange(Nothing, m_MaxIndex, Nothing)
            m_IndexRangeFactor = 1.0 / (m_MaxIndex + 1.0)
        Else
            Select Case Method
                Case NormalizationMethod.InsideAndOutsideSeparately
                    ' Fresh zeroed arrays are required because ComputeHistogram adds to existing
                    ' counts; new arrays also keep a table shared by an earlier Together pass from
                    ' being overwritten.
                    ReDim m_InsideLUT(m_BucketCount - 1)
                    ReDim m_OutsideLUT(m_BucketCount - 1)
                    Normalize(Region.Inside, m_InsideLUT, m_InsideMin, m_InsideMax)
                    Normalize(Region.Outside, m_OutsideLUT, m_OutsideMin, m_OutsideMax)
                    m_InsideQuickValue = (Not Descriptor(Region.Inside).ApplyHistogramEqualization) AndAlso (Descriptor(Region.Inside).TransferFunction = Tfun.Linear)
                    m_OutsideQuickValue = (Not Descriptor(Region.Outside).ApplyHistogramEqualization) AndAlso (Descriptor(Region.Outside).TransferFunction = Tfun.Linear)
                Case NormalizationMethod.InsideAndOutsideTogether
                    ReDim m_InsideLUT(m_BucketCount - 1)
                    Normalize(Region.All, m_InsideLUT, m_InsideMin, m_InsideMax)
                    ' Outside shares the same table reference and range, so Value gives one
                    ' mapping for all samples.
                    m_OutsideLUT = m_InsideLUT
                    m_OutsideMin = m_InsideMin
                    m_OutsideMax = m_InsideMax
                    m_InsideQuickValue = (Not Descriptor(Region.All).ApplyHistogramEqualization) AndAlso (Descriptor(Region.All).TransferFunction = Tfun.Linear)
                    m_OutsideQuickValue = m_InsideQuickValue
            End Select
            ' Range factors are set only for a non-empty range; otherwise the earlier value
            ' remains, and Value's min >= max check returns 0.
            If m_InsideMax > m_InsideMin Then m_InsideRangeFactor = 1.0 / (m_InsideMax - m_InsideMin)
            If m_OutsideMax > m_OutsideMin Then m_OutsideRangeFactor = 1.0 / (m_OutsideMax - m_OutsideMin)
        End If
        m_Controller = Nothing
    End Sub

    '
    'computes the range of normalized values.
    '
    Public Sub ComputeRange(ByRef min As Double, ByRef max As Double, ByRef total As Integer)
        ' Scans all regions with zeros included and limits values to 0 .. 32767, then reports min
        ' as 0 regardless of the data, which index scaling and the first PercentileValue overload
        ' rely on.
        ComputeRange(Region.All, 0.0, 2 ^ 15 - 1, False, min, max, total)
        min = 0.0
    End Sub

    '
    'computes the range of normalized values, according to specified option details.
    '
    Public Sub ComputeRange(ByVal rgn As Region, ByVal minCutoffValue As Double, ByVal maxCutoffValue As Double, ByVal excludeZero As Boolean, ByRef min As Double, ByRef max As Double, ByRef total As Integer)
        ' A sample counts when its dwell is positive, it lies in rgn, its member value is finite
        ' and within the inclusive cutoffs, it is not zero when excludeZero is set, and its
        ' TrapCount is nonzero when TrappedOnly is set. min and max are the extremes of the
        ' counted values, not the cutoffs. With nothing counted, min stays Double.MaxValue and max
        ' stays Double.MinValue, so callers test min >= max.
        Dim p(,) As SamplePoint = m_Fractal.Sample
        Dim s As PointI = m_Fractal.Samples
        Dim maxDwell As Integer = m_Fractal.MaxDwell
        Dim qualified As Boolean
        Dim v As Double
        min = Double.MaxValue
        max = Double.MinValue
        total = 0
        Dim y As Integer
        For y = 0 To s.Y - 1
            Dim x As Integer
            For x = 0 To s.X - 1
                If p(y, x).Dwell > 0 Then
                    Select Case rgn
                        Case Region.Inside : qualified = p(y, x).Dwell > maxDwell
                        Case Region.Outside : qualified = p(y, x).Dwell <= maxDwell
                        Case Region.All : qualified = True
                    End Select
                    If qualified Then
                        Select Case Member
                            Case SamplePointMember.Magnitude : v = p(y, x).Magnitude
                            Case SamplePointMember.Alternate1Value : v = p(y, x).Alternate1Value
                            Case SamplePointMember.Alternate2Value : v = p(y, x).Alternate2Value
                            Case SamplePointMember.Alternate1Index : v = p(y, x).Alternate1Index
                            Case SamplePointMember.Alternate2Index : v = p(y, x).Alternate2Index
                            Case SamplePointMember.TrapCount : v = p(y, x).TrapCount
                            Case SamplePointMember.TrapIndex : v = p(y, x).TrapIndex
                            Case SamplePointMember.TrapDelta : v = p(y, x).TrapDelta
                        End Select
                        If (Not Double.IsNaN(v)) AndAlso (Not Double.IsInfinity(v)) AndAlso (v >= minCutoffValue) AndAlso (v <= maxCutoffValue) Then
                            If (Not excludeZero) OrElse (v <> 0.0) Then
                                If (Not TrappedOnly) OrElse (p(y, x).TrapCount <> 0) Then
                                    If v < min Then min = v
                                    If v > max Then max = v
                                    total += 1
                                End If
                            End If
                        End If
                    End If
                End If
            Next x
        Next y
    End Sub


    '
    'computes the histogram of normalized values, according to specified option details.
    '
    Public Sub ComputeHistogram(ByVal minValue As Double, ByVal maxValue As Double, _
                                ByVal transferFun As TransferFunction.TransferFunctionType, _
                                ByVal transferPow As TransferFunction.TransferPowerDescriptor, _
                                ByVal buckets() As Double, ByVal bucketCount As Integer)
        ' Covers all regions with zeros included.
        ComputeHistogram(Region.All, minValue, maxValue, False, transferFun, transferPow, buckets, bucketCount)
    End Sub

    Public Sub ComputeHistogram(ByVal rgn As Region, ByVal minCutoffValue As Double, ByVal maxCutoffValue As Double, ByVal excludeZero As Boolean, _
                                ByVal transferFun As TransferFunction.TransferFunctionType, _
                                ByVal transferPow As TransferFunction.TransferPowerDescriptor, _
                                ByVal buckets() As Double, ByVal bucketCount As Integer)
        ' Uses the same filters as ComputeRange, so with the same cutoffs the added counts total
        ' that call's count. Counts are added to buckets, which must be zeroed and hold
        ' bucketCount entries; maxCutoffValue must exceed minCutoffValue, or f is not finite.
        Dim p(,) As SamplePoint = m_Fractal.Sample
        Dim s As MiveNex.Geometry.PointI = m_Fractal.Samples
        Dim maxDwell As Integer = m_Fractal.MaxDwell
        Dim bucket As Integer
        Dim qualified As Boolean
        Dim v As Double
        ' Linear example: a range of 0 .. 10 with 100 buckets gives f = 10, so 3.47 lands in
        ' bucket 34, and 10 gives 100, which is clamped to 99 so the top value is still counted.
        Dim f As Double = bucketCount / (maxCutoffValue - minCutoffValue)

        Dim y As Integer
        For y = 0 To s.Y - 1
            Dim x As Integer
            For x = 0 To s.X - 1
                If p(y, x).Dwell > 0 Then
                    Select Case rgn
                        Case Region.Inside : qualified = p(y, x).Dwell > maxDwell
                        Case Region.Outside : qualified = p(y, x).Dwell <= maxDwell
                        Case Region.All : qualified = True
                    End Select
                    If qualified Then
                        Select Case Member
                            Case SamplePointMember.Magnitude : v = p(y, x).Magnitude
                            Case SamplePointMember.Alternate1Value : v = p(y, x).Alternate1Value
                            Case SamplePointMember.Alternate2Value : v = p(y, x).Alternate2Value
                            Case SamplePointMember.Alternate1Index : v = p(y, x).Alternate1Index
                            Case SamplePointMember.Alternate2Index : v = p(y, x).Alternate2Index
                            Case SamplePointMember.TrapCount : v = p(y, x).TrapCount
                            Case SamplePointMember.TrapIndex : v = p(y, x).TrapIndex
                            Case SamplePointMember.TrapDelta : v = p(y, x).TrapDelta
                        End Select
                        If (Not Double.IsNaN(v)) AndAlso (Not Double.IsInfinity(v)) AndAlso (v >= minCutoffValue) AndAlso (v <= maxCutoffValue) Then
                            If (Not excludeZero) OrElse (v <> 0.0) Then
                                If (Not TrappedOnly) OrElse (p(y, x).TrapCount <> 0) Then
                                    If transferFun = TransferFunction.TransferFunctionType.Linear Then
                                        bucket = CInt(System.Math.Floor(f * (v - minCutoffValue)))
                                        If bucket = bucketCount Then bucket = bucketCount - 1
                                    Else
                                        ' Other transfer types hand bucket placement to
                                        ' TransferFunction.ValueToBucketIndex.
                                        bucket = TransferFunction.ValueToBucketIndex(v, minCutoffValue, maxCutoffValue, transferFun, transferPow, bucketCount)
                                    End If
                                    buckets(bucket) += 1.0
                                End If
                            End If
                        End If
                    End If
                End If
            Next x
            ' Yields to the controller on rows 0, 512, 1024 and so on, but only when Normalize has
            ' set one.
            If (y And 511) = 0 AndAlso (Not m_Controller Is Nothing) Then m_Controller.Yield()
        Next y
    End Sub

    '
    'normalizes the dataset within the given region, computing a normalized value lookup table and the associated minimum and maximum raw values.
    '
    Private Sub Normalize(ByVal rgn As Region, ByVal buckets() As Double, ByRef min As Double, ByRef max As Double)
        ' Builds one region's table in four steps: resolve the cutoffs, find the actual range,
        ' build either an equalized table or a linear one, then apply the transfer function to
        ' every entry, so that Value later needs only a lookup.
        Dim p(,) As SamplePoint = m_Fractal.Sample
        Dim s As MiveNex.Geometry.PointI = m_Fractal.Samples
        Dim t As Integer = rgn
        Dim cutoffCount As Integer
        Dim granularity As Double
        Dim bucket As Integer
        Dim accumulator As Double
        Dim mincutoffvalue As Double
        Dim maxcutoffvalue As Double
        Dim cutoffexcludezero As Boolean

        With Descriptor(t)
            'compute min and max cutoff values
            cutoffexcludezero = .ExcludeZeroValue
            ' An inactive cutoff is unbounded; a percentile cutoff is turned into a raw value over
            ' the same region and zero setting.
            If .MinCutoffValueActive Then
                If .MinCutoffValueIsPercentile Then
                    mincutoffvalue = PercentileValue(rgn, cutoffexcludezero, .MinCutoffValue)
                Else
                    mincutoffvalue = .MinCutoffValue
                End If
            Else
                mincutoffvalue = Double.MinValue
            End If
            If .MaxCutoffValueActive Then
                If .MaxCutoffValueIsPercentile Then
                    maxcutoffvalue = PercentileValue(rgn, cutoffexcludezero, .MaxCutoffValue)
                Else
                    maxcutoffvalue = .MaxCutoffValue
                End If
            Else
                maxcutoffvalue = Double.MaxValue
            End If

            'compute region
            ComputeRange(rgn, mincutoffvalue, maxcutoffvalue, cutoffexcludezero, min, max, cutoffCount)
            ' An empty or single-valued range leaves the table zeroed with min >= max, which Value
            ' maps to 0.
            If min >= max Then Exit Sub

            ' The histogram spans the kept extremes with the same filters, so its counts sum to
            ' cutoffCount and the cumulative sum ends at 1. Example: 4 samples in buckets 0, 0, 5
            ' and 99999 give 0.5 for buckets 0 to 4, 0.75 from bucket 5 to 99998, and 1.0 at the
            ' end.
            If .ApplyHistogramEqualization Then
                'compute a *linear* histogram
                ComputeHistogram(rgn, min, max, cutoffexcludezero, Tfun.Linear, Nothing, buckets, m_BucketCount)
                'performs a cumulative sum of relative frequencies
                granularity = 1.0 / cutoffCount
                accumulator = 0.0
                For bucket = 0 To m_BucketCount - 1
                    accumulator += buckets(bucket)
                    buckets(bucket) = accumulator * granularity
                Next bucket
            Else
                'linear values
                granularity = 1.0 / (m_BucketCount - 1)
                ' Without equalization the table is a ramp from 0 at bucket 0 to 1 at bucket
                ' 99999.
                For bucket = 0 To m_BucketCount - 1
                    buckets(bucket) = bucket * granularity
                Next bucket
            End If

            'apply transfer function to values
            If .TransferFunction <> Tfun.Linear Then
                ' The curve is applied to table entries once, rather than to each sample.
                For bucket = 0 To m_BucketCount - 1
                    buckets(bucket) = ApplyTransferFunction(t, buckets(bucket))
                Next bucket
            End If
        End With
    End Sub
#End Region
#Region "Percentile"
    '
    'gets the value associated with the *complement* of the specified percentile, as a percentage.
    '
    Public Function PercentileValue(ByVal percentile As Single) As Double
        ' Searches all regions with zeros included, within 0 .. 32767, and with the low end of the
        ' starting range forced to 0 by the short ComputeRange.
        Dim minvalue As Double
        Dim maxvalue As Double
        Dim cutoffCount As Integer
        Dim target As Integer
        Dim buckets() As Double
        Dim bucket As Integer
        Dim highvalue As Double
        Dim lowvalue As Double
        Dim granularity As Double
        Dim pass As Integer = 0

        ComputeRange(minvalue, maxvalue, cutoffCount)
        ' The target is a rank counted from the low end, and CInt rounds it to the nearest
        ' integer. Example: 1000 counted values at 25 give 250. A rank at or beyond either end
        ' returns the matching range bound without searching.
        target = CInt(cutoffCount * percentile / CSng(100.0))
        If target <= 0 Then Return minvalue
        If target >= cutoffCount Then Return maxvalue

        ' Each pass builds a 10000-bucket histogram of the current range, finds the bucket holding
        ' the target rank and narrows the range to that bucket; it stops after 8 passes or once
        ' the range shrinks to a single value.
        While (pass < 8) AndAlso (minvalue < maxvalue)
            ReDim buckets(9999)
            ComputeHistogram(Region.All, minvalue, maxvalue, False, Tfun.Linear, Nothing, buckets, 10000)
            bucket = 0
            ' Example: counts of 100 and 200 in the first two buckets take target 250 to 150 and
            ' then to -50, leaving bucket at 2; stepping back to bucket 1 and adding its 200 gives
            ' 150, the rank within bucket 1 for the next pass.
            While (target > 0) AndAlso bucket < 10000
                target -= CInt(buckets(bucket))
                bucket += 1
            End While
            bucket -= 1
            target += CInt(buckets(bucket))

            'narrow in
            granularity = (maxvalue - minvalue) / 10000.0
            lowvalue = minvalue + granularity * bucket
            highvalue = minvalue + granularity * (bucket + 1)
            ' The bucket's bounds become inclusive cutoffs, and min and max shrink to the actual
            ' values inside them.
            ComputeRange(Region.All, lowvalue, highvalue, False, minvalue, maxvalue, cutoffCount)
            pass += 1
        End While
        ' Returns the smallest value in the final narrowed range.
        Return minvalue
    End Function

    '
    'gets the value associated with the *complement* of the specified percentile, as a percentage, defined for the given region with other parameters.
    '
    Public Function PercentileValue(ByVal rgn As Region, ByVal excludeZero As Boolean, ByVal percentile As Single) As Double
        Dim minvalue As Double
        Dim maxvalue As Double
        Dim cutoffCount As Integer
        Dim target As Integer
        Dim buckets() As Double
        Dim bucket As Integer
        Dim highvalue As Double
        Dim lowvalue As Double
        Dim granularity As Double
        Dim pass As Integer = 0

        ' Runs the same search as the single-argument overload, but limited to rgn, honouring
        ' excludeZero and with no 0 .. 32767 limit; Normalize calls it to resolve percentile
        ' cutoffs.
        ComputeRange(rgn, Double.MinValue, Double.MaxValue, excludeZero, minvalue, maxvalue, cutoffCount)
        target = CInt(cutoffCount * percentile / CSng(100.0))
        If target <= 0 Then Return minvalue
        If target >= cutoffCount Then Return maxvalue

        While (pass < 8) AndAlso (minvalue < maxvalue)
            ReDim buckets(9999)
            ComputeHistogram(rgn, minvalue, maxvalue, excludeZero, Tfun.Linear, Nothing, buckets, 10000)
            bucket = 0
            While (target > 0) AndAlso bucket < 10000
                target -= CInt(buckets(bucket))
                bucket += 1
            End While
            bucket -= 1
            target += CInt(buckets(bucket))

            'narrow in
            granularity = (maxvalue - minvalue) / 10000.0
            lowvalue = minvalue + (granularity * bucket)
            highvalue = minvalue + (granularity * (bucket + 1))
            ComputeRange(rgn, lowvalue, highvalue, excludeZero, minvalue, maxvalue, cutoffCount)
            pass += 1
        End While
        Return minvalue
    End Function
#End Region
End Class

End Namespace
