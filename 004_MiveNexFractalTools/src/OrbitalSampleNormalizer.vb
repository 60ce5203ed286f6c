' Turns one member of the orbital samples stored in a fractal into a 0 to 1 value for rendering,
' driven by a settings structure that can be saved to XML. Solidify must come first to bind the
' fractal and cache the transfer power. Normalize then scans all samples to find the value range,
' after optional fixed or percentile cutoffs, and builds a 100000-entry lookup table holding
' either a cumulative histogram or a straight ramp, passed through the chosen transfer curve.
' Value rescales a sample into that range and interpolates the table. ComputeRange and
' ComputeHistogram are the shared scanning passes used by both Normalize and PercentileValue.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Math
Imports MiveNex.ImageTools
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
    Public Class OrbitalSampleNormalizer
        Implements ICloneable

        ''' <summary>
        ''' Settings that decide how samples are clipped, equalized and shaped; as a value type,
        ''' assigning it copies every field, which Copy and Clone rely on.
        ''' </summary>
        Public Structure NormalizerDescriptor
            Private Const Default_MinCutoffActive As Boolean = False
            Private Const Default_MaxCutoffActive As Boolean = False
            Private Const Default_MinCutoffIsPercentile As Boolean = False
            Private Const Default_MaxCutoffIsPercentile As Boolean = False
            Private Const Default_MinCutoff As Single = 0
            Private Const Default_MaxCutoff As Single = 0
            Private Const Default_ApplyHistogramEqualization As Boolean = True
            Private Const Default_TransferFunction As TransferFunction.TransferFunctionType = MiveNex.FractalTools.TransferFunction.TransferFunctionType.Linear
            Private Const Default_TransferPower As Single = 2

            Public MinCutoffActive As Boolean
            Public MaxCutoffActive As Boolean
            Public MinCutoffIsPercentile As Boolean
            Public MaxCutoffIsPercentile As Boolean
            Public MinCutoff As Single
            Public MaxCutoff As Single
            Public ApplyHistogramEqualization As Boolean
            Public TransferFunction As TransferFunction.TransferFunctionType
            Public TransferPower As Single

            Public Const ElementName As String = "NormalizerDescriptor"
            ''' <summary>
            ''' Reads each setting from an attribute of the current element, falling back to the
            ''' matching Default_ constant when the attribute is absent; the transfer function is
            ''' parsed by enum type from its name, as Save writes it. Throws if the reader is not on
            ''' a NormalizerDescriptor element.
            ''' </summary>
            Friend Sub Load(ByVal xtr As XmlTextReaderEx)
                If xtr.IsElement(ElementName) Then
                    MinCutoffActive = xtr.LoadAttribute("MinCutoffActive", Default_MinCutoffActive)
                    MaxCutoffActive = xtr.LoadAttribute("MaxCutoffActive", Default_MaxCutoffActive)
                    MinCutoffIsPercentile = xtr.LoadAttribute("MinCutoffIsPercentile", Default_MinCutoffIsPercentile)
                    MaxCutoffIsPercentile = xtr.LoadAttribute("MaxCutoffIsPercentile", Default_MaxCutoffIsPercentile)
                    MinCutoff = xtr.LoadAttribute("MinCutoff", Default_MinCutoff)
                    MaxCutoff = xtr.LoadAttribute("MaxCutoff", Default_MaxCutoff)
                    ApplyHistogramEqualization = xtr.LoadAttribute("ApplyHistogramEqualization", Default_ApplyHistogramEqualization)
                    TransferFunction = CType(xtr.LoadAttribute("TransferFunction", GetType(TransferFunction.TransferFunctionType), Default_TransferFunction), TransferFunction.TransferFunctionType)
                    TransferPower = xtr.LoadAttribute("TransferPower", Default_TransferPower)
                Else
                    Throw New Exception("bad file format")
                End If
            End Sub
            ''' <summary>
            ''' Writes each setting as an attribute together with its default, the same constants
            ''' Load falls back to; the transfer function is stored as its enum name.
            ''' </summary>
            Friend Sub Save(ByVal xtw As XmlTextWriterEx)
                xtw.WriteStartElement(ElementName)
                xtw.SaveAttribute("MinCutoffActive", MinCutoffActive, Default_MinCutoffActive)
                xtw.SaveAttribute("MaxCutoffActive", MaxCutoffActive, Default_MaxCutoffActive)
                xtw.SaveAttribute("MinCutoffIsPercentile", MinCutoffIsPercentile, Default_MinCutoffIsPercentile)
                xtw.SaveAttribute("MaxCutoffIsPercentile", MaxCutoffIsPercentile, Default_MaxCutoffIsPercentile)
                xtw.SaveAttribute("MinCutoff", MinCutoff, Default_MinCutoff)
                xtw.SaveAttribute("MaxCutoff", MaxCutoff, Default_MaxCutoff)
                xtw.SaveAttribute("ApplyHistogramEqualization", ApplyHistogramEqualization, Default_ApplyHistogramEqualization)
                xtw.SaveAttribute("TransferFunction", CType(TransferFunction, [Enum]).ToString, CType(Default_TransferFunction, [Enum]).ToString)
                xtw.SaveAttribute("TransferPower", TransferPower, Default_TransferPower)
                xtw.WriteEndElement()
            End Sub
            ''' <summary>
            ''' A fresh structure has every field zero or False, while the defaults turn histogram
            ''' equalization on and set the transfer power to 2, so this must run before an unloaded
            ''' descriptor is used.
            ''' </summary>
            Public Sub Reset()
                MinCutoffActive = Default_MinCutoffActive
                MaxCutoffActive = Default_MaxCutoffActive
                MinCutoffIsPercentile = Default_MinCutoffIsPercentile
                MaxCutoffIsPercentile = Default_MaxCutoffIsPercentile
                MinCutoff = Default_MinCutoff
                MaxCutoff = Default_MaxCutoff
                ApplyHistogramEqualization = Default_ApplyHistogramEqualization
                TransferFunction = Default_TransferFunction
                TransferPower = Default_TransferPower
            End Sub
            ''' <summary>
            ''' Compares all nine settings field by field, with exact equality on the Single cutoffs
            ''' and power.
            ''' </summary>
            Public Function Equals(ByVal target As NormalizerDescriptor) As Boolean
                If MinCutoffActive = target.MinCutoffActive AndAlso _
                    MaxCutoffActive = target.MaxCutoffActive AndAlso _
                    MinCutoffIsPercentile = target.MinCutoffIsPercentile AndAlso _
                    MaxCutoffIsPercentile = target.MaxCutoffIsPercentile AndAlso _
                    MinCutoff = target.MinCutoff AndAlso MaxCutoff = target.MaxCutoff AndAlso _
                    ApplyHistogramEqualization = target.ApplyHistogramEqualization AndAlso _
                    TransferFunction = target.TransferFunction AndAlso _
                    TransferPower = target.TransferPower Then
                    Return True
                End If
                Return False
            End Function
        End Structure

        ''' <summary>
        ''' Normalize reads these settings, so a change reaches Value only after the next Normalize.
        ''' </summary>
        Public Descriptor As NormalizerDescriptor

        Public Enum OrbitalSampleMember
            Count
            Speed
            Acceleration
            AttractorIndex
        End Enum
        ''' <summary>
        ''' Size of the lookup table built by Normalize; Value maps a rescaled v in [0,1) to bucket
        ''' Floor(100000 * v), so each bucket is 0.00001 wide.
        ''' </summary>
        Const m_BucketCount As Integer = 100000
        Const m_BucketFactor As Double = 1 / m_BucketCount

        Friend DataType As String = "Data"
        Friend Member As OrbitalSampleMember
        ''' <summary>
        ''' 256 entries filled by Normalize only for the Speed, Acceleration and AttractorIndex
        ''' members, holding Value(i) for integer inputs 0 to 255 scaled by range/(range+1).
        ''' </summary>
        Friend OrbitValueLUT(255) As Double
        ''' <summary>
        ''' Range of the member over the samples kept by the cutoffs, written by the private
        ''' Normalize through its ByRef arguments; when Minimum is not below Maximum both Value
        ''' overloads return 0.
        ''' </summary>
        Friend MinimumValue As Double
        Friend MaximumValue As Double

        Public Sub New(ByVal dataType As String, ByVal member As OrbitalSampleMember)
            Me.DataType = dataType
            Me.Member = member
            ' Without Reset the descriptor would hold zero and False fields instead of the
            ' defaults.
            Descriptor.Reset()
        End Sub
        Public Sub New(ByVal dataType As String, ByVal member As OrbitalSampleMember, _
                       ByVal descriptor As NormalizerDescriptor)
            Me.DataType = dataType
            Me.Member = member
            Me.Descriptor = descriptor
        End Sub
        Public Const ElementName As String = "OrbitalSampleNormalizer"
        ''' <summary>
        ''' Checks for the wrapper element, steps the reader onto the nested descriptor element,
        ''' loads it, then reads once more past it; Save writes the same nesting.
        ''' </summary>
        Friend Sub Load(ByVal xtr As XmlTextReaderEx)
            If xtr.IsElement(ElementName) Then
                xtr.Read()
                Descriptor.Load(xtr)
                xtr.Read()
            Else
                Throw New Exception("bad file format")
            End If
        End Sub
        Friend Sub Save(ByVal xtw As XmlTextWriterEx)
            xtw.WriteStartElement(ElementName)
            Descriptor.Save(xtw)
            xtw.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Takes only the settings; DataType, Member and any computed range or table stay as they
        ''' are.
        ''' </summary>
        Public Sub Copy(ByVal source As OrbitalSampleNormalizer)
            Descriptor = source.Descriptor
        End Sub
        Public Function Equals(ByVal target As OrbitalSampleNormalizer) As Boolean
            Return Descriptor.Equals(target.Descriptor)
        End Function
        ''' <summary>
        ''' The copy shares DataType, Member and settings but starts with no fractal, table or
        ''' range, so it must be solidified and normalized before Value returns anything but 0.
        ''' </summary>
        Public Function Clone() As OrbitalSampleNormalizer
            Dim NOS As New OrbitalSampleNormalizer(DataType, Member, Descriptor)
            Return NOS
        End Function
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone()
        End Function

        Public Overrides Function ToString() As String
            Return DataType
        End Function

        ''' <summary>
        ''' Bound by Solidify; m_PowerDescriptor caches the power figures that the transfer curves
        ''' read.
        ''' </summary>
        Private m_Fractal As Fractal
        Private m_IsPartialFractal As Boolean
        Private m_PowerDescriptor As TransferFunction.TransferPowerDescriptor

        'Use when starting render
        Public Sub Solidify(ByVal f As Fractal)
            ' For a partial fractal nothing is bound or cached and Normalize later returns at
            ' once, so this instance does no work for it.
            m_IsPartialFractal = f.IsPartialFractal
            If m_IsPartialFractal Then Return
            m_Fractal = f
            m_PowerDescriptor.Reset(Descriptor.TransferPower)
        End Sub
        ''' <summary>
        ''' Updates both the saved setting and the cached power descriptor; the transfer is baked
        ''' into the lookup table, so Value reflects the new power only after Normalize runs again.
        ''' </summary>
        Public Sub ResetTransferPower(ByVal power As Single)
            Descriptor.TransferPower = power
            m_PowerDescriptor.Reset(power)
        End Sub
        ''' <summary>
        ''' Returns 0 until Solidify has bound a full fractal. Otherwise it reads the member from
        ''' the sample, rescales it into [0,1] with the range from Normalize, clamps the ends to 0
        ''' or 1, and either returns it directly in quick mode or interpolates the lookup table.
        ''' </summary>
        Public Function Value(ByRef p As OrbitalSample) As Double
            Dim v As Double
            Dim OrbitInfo As OrbitalSample.OrbitInfo

            If m_Fractal Is Nothing Then Return 0

            ' Position n selects slot n-1 among Info0 to Info7, with 0 wrapping to Info7;
            ' ComputeRange and ComputeHistogram use the same mapping, so scanned and rendered
            ' values match.
            Select Case p.Position
                Case 0 : OrbitInfo = p.Info7
                Case 1 : OrbitInfo = p.Info0
                Case 2 : OrbitInfo = p.Info1
                Case 3 : OrbitInfo = p.Info2
                Case 4 : OrbitInfo = p.Info3
                Case 5 : OrbitInfo = p.Info4
                Case 6 : OrbitInfo = p.Info5
                Case 7 : OrbitInfo = p.Info6
            End Select

            Select Case Member
                Case OrbitalSampleMember.Count : v = p.Count
                Case OrbitalSampleMember.Speed : v = OrbitInfo.Speed
                Case OrbitalSampleMember.Acceleration : v = OrbitInfo.Acceleration
                Case OrbitalSampleMember.AttractorIndex : v = OrbitInfo.AttractorIndex
            End Select

            ' Guards an empty or degenerate range, including no samples at all, and non-finite
            ' inputs, which could not be placed in a bucket.
            If (MinimumValue >= MaximumValue) OrElse Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Return 0 'nothing to do
            v = (v - MinimumValue) * m_RangeFactor

            If v <= 0 Then
                Return 0
            ElseIf v >= 1 Then
                Return 1
            End If

            ' Quick mode is set when there is no equalization and the transfer is linear, where
            ' the table is only a straight ramp, so the rescaled value is used as is.
            If m_QuickValue Then
                Return v
            End If

            Dim low As Double
            Dim high As Double
            ' v lies strictly between 0 and 1 here, so bucket runs from 0 to 99999; past the last
            ' bucket the curve is taken to end at 1. Example: v = 0.123456 gives bucket 12345 and
            ' frac (0.123456 - 0.12345) * 100000 = 0.6, so the result is low + 0.6 * (high - low).
            Dim bucket As Integer = CInt(Floor(m_BucketCount * v))
            low = m_LUT(bucket)
            If bucket + 1 < m_BucketCount Then
                high = m_LUT(bucket + 1)
            Else
                high = 1
            End If
            If low = high Then
                Return low
            Else
                Dim frac As Double = (v - bucket * m_BucketFactor) * m_BucketCount
                Return low + (high - low) * frac
            End If
        End Function
        ''' <summary>
        ''' Same mapping as the sample overload for a raw value the caller supplies; it has no
        ''' fractal check, but before any Normalize both range fields are 0, so it returns 0.
        ''' </summary>
        Public Function Value(ByVal v As Double) As Double
            If (MinimumValue >= MaximumValue) OrElse Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Return 0 'nothing to do
            v = (v - MinimumValue) * m_RangeFactor

            If v <= 0 Then
                Return 0
            ElseIf v >= 1 Then
                Return 1
            End If

            If m_QuickValue Then
                Return v
            End If

            Dim low As Double
            Dim high As Double
            Dim bucket As Integer = CInt(Floor(m_BucketCount * v))
            low = m_LUT(bucket)
            If bucket + 1 < m_BucketCount Then
                high = m_LUT(bucket + 1)
            Else
                high = 1
            End If
            If low = high Then
                Return low
            Else
                Dim p As Double = (v - bucket * m_BucketFactor) * m_BucketCount
                Return low + (high - low) * p
            End If
        End Function
        ''' <summary>
        ''' Shapes a value expected in [0,1] using the power descriptor cached by Solidify or
        ''' ResetTransferPower, then clamps to [0,1]. Each Inverted variant mirrors its base curve
        ''' as 1 - f(1 - v). Example with Power = 2: Power maps 0.5 to 0.25, and InvertedPower maps
        ''' it to 1 - 0.5^2 = 0.75.
        ''' </summary>
        Public Function ApplyTransferFunction(ByVal v As Double) As Double
            Select Case Descriptor.TransferFunction
                Case TransferFunction.TransferFunctionType.Log
                    v = Log(v * (m_PowerDescriptor.Power - 1) + 1) * m_PowerDescriptor.RecipLogPower
                Case TransferFunction.TransferFunctionType.InvertedLog
                    v = 1 - v
                    v = Log(v * (m_PowerDescriptor.Power - 1) + 1) * m_PowerDescriptor.RecipLogPower
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Root
                    v = v ^ m_PowerDescriptor.RecipPower
                Case TransferFunction.TransferFunctionType.InvertedRoot
                    v = 1 - v
                    v = v ^ m_PowerDescriptor.RecipPower
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Power
                    v = v ^ m_PowerDescriptor.Power
                Case TransferFunction.TransferFunctionType.InvertedPower
                    v = 1 - v
                    v = v ^ m_PowerDescriptor.Power
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Exp
                    v = (Exp(v * m_PowerDescriptor.LogPower) - 1) / (m_PowerDescriptor.Power - 1)
                Case TransferFunction.TransferFunctionType.InvertedExp
                    v = 1 - v
                    v = (Exp(v * m_PowerDescriptor.LogPower) - 1) / (m_PowerDescriptor.Power - 1)
                    v = 1 - v
                Case TransferFunction.TransferFunctionType.Elliptic
                    v = 1 - ((1 - (v ^ m_PowerDescriptor.Power)) ^ m_PowerDescriptor.RecipPower)
                Case TransferFunction.TransferFunctionType.InvertedElliptic
                    v = 1 - v
                    v = 1 - ((1 - (v ^ m_PowerDescriptor.Power)) ^ m_PowerDescriptor.RecipPower)
                    v = 1 - v
                ' Sigmoid applies the power curve to each half separately, mirroring the upper
                ' half, so for a positive power 0, 0.5 and 1 stay fixed. Example with Power = 2:
                ' 0.25 becomes 0.5, then 0.25, then 0.125; 0.75 becomes 0.5, then 0.25, then 0.75
                ' * 0.5 + 0.5 = 0.875.
                Case TransferFunction.TransferFunctionType.Sigmoid
                    If v <= 0.5 Then
                        v *= 2
                        v = v ^ m_PowerDescriptor.Power
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = v ^ m_PowerDescriptor.Power
                        v = (1 - v) * 0.5 + 0.5
                    End If
                Case TransferFunction.TransferFunctionType.InverseSigmoid
                    If v <= 0.5 Then
                        v *= 2
                        v = v ^ m_PowerDescriptor.RecipPower
                        v /= 2
                    Else
                        v = 1 - ((v - 0.5) * 2)
                        v = v ^ m_PowerDescriptor.RecipPower
                        v = (1 - v) * 0.5 + 0.5
                    End If
            End Select
            ' Clamping keeps rounding or an overshooting curve from pushing table entries outside
            ' [0,1].
            If v < 0 Then
                v = 0
            End If
            If v > 1 Then
                v = 1
            End If
            Return v
        End Function

        ''' <summary>
        ''' Held only while Normalize runs so ComputeHistogram can yield to it; cleared at the end,
        ''' so scans started outside Normalize run without yielding.
        ''' </summary>
        Dim m_Controller As ITaskController
        ''' <summary>
        ''' Table of m_BucketCount values rebuilt by each Normalize; m_RangeFactor is 1/(Maximum -
        ''' Minimum), or 0 for an empty range; m_QuickValue lets Value skip the table.
        ''' </summary>
        Dim m_LUT() As Double
        Dim m_RangeFactor As Double
        Dim m_QuickValue As Boolean

        ''' <summary>
        ''' Rebuilds all render state from the bound fractal: the range and lookup table through the
        ''' private Normalize, then the quick-mode flag and range factor that Value needs, then the
        ''' byte-value table. Solidify must run first, since every scan reads the fractal through
        ''' m_Fractal.
        ''' </summary>
        Public Sub Normalize(ByVal controller As ITaskController)
            If m_IsPartialFractal Then Return
            m_Controller = controller
            ' A fresh zeroed array is needed because ComputeHistogram adds into the buckets
            ' instead of overwriting them.
            ReDim m_LUT(m_BucketCount - 1)
            Normalize(m_LUT, MinimumValue, MaximumValue)
            m_QuickValue = Not Descriptor.ApplyHistogramEqualization AndAlso Descriptor.TransferFunction = TransferFunction.TransferFunctionType.Linear
            If MaximumValue > MinimumValue Then
                m_RangeFactor = 1 / (MaximumValue - MinimumValue)
            Else
                m_RangeFactor = 0
            End If
            ' Example for the byte table: with Minimum 0 and Maximum 3 in quick mode, expand is
            ' 3/4 and Value(i) is i/3 capped at 1, so entries 0, 1, 2 and 3 onward become 0, 0.25,
            ' 0.5 and 0.75, that is integer i maps to i/(range+1).
            Select Case Member
                Case OrbitalSampleMember.Count
                Case OrbitalSampleMember.Speed, OrbitalSampleMember.Acceleration, OrbitalSampleMember.AttractorIndex
                    Dim expand As Double = (MaximumValue - MinimumValue) / (MaximumValue - MinimumValue + 1)
                    For i As Integer = 0 To 255
                        OrbitValueLUT(i) = Value(i) * expand
                    Next i
            End Select
            m_Controller = Nothing
        End Sub
        ''' <summary>
        ''' Scans every sample with a nonzero Count and a finite member value within [minCutoff,
        ''' maxCutoff], returning the smallest and largest such value and how many there were. With
        ''' no such sample min stays Double.MaxValue and max Double.MinValue, so callers see min
        ''' &gt;= max and treat the range as empty.
        ''' </summary>
        Public Sub ComputeRange(ByVal minCutoff As Double, ByVal maxCutoff As Double, ByRef min As Double, ByRef max As Double, ByRef total As Integer)
            Dim OrbitInfo As OrbitalSample.OrbitInfo

            Dim Data(,) As OrbitalSample = m_Fractal.OrbitalSample
            Dim Samples As PointI = m_Fractal.Samples

            min = Double.MaxValue
            max = Double.MinValue
            total = 0
            For y As Integer = 0 To Samples.Y - 1
                For x As Integer = 0 To Samples.X - 1
                    If Data(y, x).Count <> 0 Then
                        ' The orbit slot is needed only for the non-Count members.
                        If Member <> OrbitalSampleMember.Count Then
                            Select Case Data(y, x).Position
                                Case 0 : OrbitInfo = Data(y, x).Info7
                                Case 1 : OrbitInfo = Data(y, x).Info0
                                Case 2 : OrbitInfo = Data(y, x).Info1
                                Case 3 : OrbitInfo = Data(y, x).Info2
                                Case 4 : OrbitInfo = Data(y, x).Info3
                                Case 5 : OrbitInfo = Data(y, x).Info4
                                Case 6 : OrbitInfo = Data(y, x).Info5
                                Case 7 : OrbitInfo = Data(y, x).Info6
                            End Select
                        End If
                        Dim memberval As Double
                        Select Case Member
                            Case OrbitalSampleMember.Count : memberval = Data(y, x).Count
                            Case OrbitalSampleMember.Speed : memberval = OrbitInfo.Speed
                            Case OrbitalSampleMember.Acceleration : memberval = OrbitInfo.Acceleration
                            Case OrbitalSampleMember.AttractorIndex : memberval = OrbitInfo.AttractorIndex
                        End Select
                        If Not Double.IsNaN(memberval) AndAlso Not Double.IsInfinity(memberval) Then
                            If memberval >= minCutoff AndAlso memberval <= maxCutoff Then
                                If memberval < min Then
                                    min = memberval
                                End If
                                If memberval > max Then
                                    max = memberval
                                End If
                                total += 1
                            End If
                        End If
                    End If
                Next x
            Next y
        End Sub
        ''' <summary>
        ''' Adds one to a bucket for each sample with a nonzero Count and a finite value in [min,
        ''' max]. Counts are added to what is already there, so callers pass a zeroed array, and max
        ''' must exceed min for Factor to be finite, which both callers check first.
        ''' </summary>
        Public Sub ComputeHistogram(ByVal min As Double, ByVal max As Double, ByVal transferFun As TransferFunction.TransferFunctionType, ByVal transferPow As TransferFunction.TransferPowerDescriptor, ByVal buckets() As Double, ByVal bucketCount As Integer)
            Dim IDX As Integer
            Dim OrbitInfo As OrbitalSample.OrbitInfo

            Dim Data(,) As OrbitalSample = m_Fractal.OrbitalSample
            Dim Samples As PointI = m_Fractal.Samples

            Dim Factor As Double = bucketCount / (max - min)
            For y As Integer = 0 To Samples.Y - 1
                For x As Integer = 0 To Samples.X - 1
                    If Data(y, x).Count <> 0 Then
                        Select Case Data(y, x).Position
                            Case 0 : OrbitInfo = Data(y, x).Info7
                            Case 1 : OrbitInfo = Data(y, x).Info0
                            Case 2 : OrbitInfo = Data(y, x).Info1
                            Case 3 : OrbitInfo = Data(y, x).Info2
                            Case 4 : OrbitInfo = Data(y, x).Info3
                            Case 5 : OrbitInfo = Data(y, x).Info4
                            Case 6 : OrbitInfo = Data(y, x).Info5
                            Case 7 : OrbitInfo = Data(y, x).Info6
                        End Select
                        Dim memberval As Double
                        Select Case Member
                            Case OrbitalSampleMember.Count : memberval = Data(y, x).Count
                            Case OrbitalSampleMember.Speed : memberval = OrbitInfo.Speed
                            Case OrbitalSampleMember.Acceleration : memberval = OrbitInfo.Acceleration
                            Case OrbitalSampleMember.AttractorIndex : memberval = OrbitInfo.AttractorIndex
                        End Select
                        If Not Double.IsNaN(memberval) AndAlso Not Double.IsInfinity(memberval) Then
                            If memberval >= min AndAlso memberval <= max Then
                                If transferFun = TransferFunction.TransferFunctionType.Linear Then
                                    ' Example with min 0, max 10 and 100000 buckets: Factor is
                                    ' 10000, a value of 2.5 lands in bucket 25000, and the value
                                    ' 10 gives 100000, which is folded into the last bucket so max
                                    ' is still counted. Other transfer types get their index from
                                    ' TransferFunction.ValueToBucketIndex.
                                    IDX = CInt(Floor(Factor * (memberval - min)))
                                    If IDX = bucketCount Then IDX = bucketCount - 1
                                Else
                                    IDX = TransferFunction.ValueToBucketIndex(memberval, min, max, transferFun, transferPow, bucketCount)
                                End If
                                buckets(IDX) += 1
                            End If
                        End If
                    End If
                Next x
                ' Every 512 rows the controller, when Normalize supplied one, gets a chance to run
                ' other work.
                If ((y And 511) = 0) AndAlso (m_Controller IsNot Nothing) Then m_Controller.Yield()
            Next y
        End Sub
        ''' <summary>
        ''' Resolves the cutoffs, finds the kept range into min and max (the instance fields when
        ''' called from the public Normalize), fills buckets as a cumulative equalization curve or a
        ''' linear ramp, then passes it through the transfer function. An empty range returns early
        ''' and leaves the buckets zero.
        ''' </summary>
        Private Sub Normalize(ByVal buckets() As Double, ByRef min As Double, ByRef max As Double)
            Dim data(,) As OrbitalSample

            Dim index As Integer
            Dim maxcutoffval As Double : Dim mincutoffval As Double
            data = m_Fractal.OrbitalSample
            Dim samples As PointI = m_Fractal.Samples
            ' An inactive cutoff falls back to an extreme Double value so every finite sample
            ' passes; a percentile cutoff is turned into a value by its own scans of all samples.
            If Descriptor.MinCutoffActive Then
                If Descriptor.MinCutoffIsPercentile Then
                    mincutoffval = PercentileValue(Descriptor.MinCutoff)
                Else
                    mincutoffval = Descriptor.MinCutoff
                End If
            Else
                mincutoffval = Double.MinValue
            End If
            If Descriptor.MaxCutoffActive Then
                If Descriptor.MaxCutoffIsPercentile Then
                    maxcutoffval = PercentileValue(Descriptor.MaxCutoff)
                Else
                    maxcutoffval = Descriptor.MaxCutoff
                End If
            Else
                maxcutoffval = Double.MaxValue
            End If

            Dim total As Integer
            ComputeRange(mincutoffval, maxcutoffval, min, max, total)
            If (min >= max) Then
                Return
            End If

            Dim scale As Double
            Dim oY As Double
            Dim desc As TransferFunction.TransferPowerDescriptor

            If Descriptor.ApplyHistogramEqualization Then
                'compute raw histogram
                ComputeHistogram(min, max, TransferFunction.TransferFunctionType.Linear, desc, buckets, m_BucketCount)
                'compute linear transfer function
                scale = 1 / total
                oY = 0
                ' ComputeRange and ComputeHistogram apply the same filters, and min and max are
                ' exactly the extremes of the kept samples, so the histogram counts all total
                ' samples and the running sum times 1/total reaches 1 at the last bucket.
                For index = 0 To m_BucketCount - 1
                    oY += buckets(index)
                    buckets(index) = oY * scale
                Next index
            Else 'prepare null histogram
                ' Without equalization entry i is i/99999, a straight ramp from 0 at the first
                ' bucket to 1 at the last.
                scale = 1 / (m_BucketCount - 1)
                For index = 0 To m_BucketCount - 1
                    buckets(index) = index * scale
                Next index
            End If

            'apply histogram transfer function
            If Descriptor.TransferFunction <> TransferFunction.TransferFunctionType.Linear Then
                ' The transfer curve is applied once to the table entries, not to each incoming
                ' value, so Value only interpolates at render time.
                For index = 0 To m_BucketCount - 1
                    buckets(index) = ApplyTransferFunction(buckets(index))
                Next index
            End If
        End Sub

        ''' <summary>
        ''' Finds the value below which the given percent of samples lie by repeated refinement: it
        ''' takes the target rank, splits the current range into 10000 buckets, walks them until the
        ''' rank is used up, then narrows the range to that bucket and repeats, for up to 8 passes
        ''' or until the range collapses, returning the final minimum.
        ''' </summary>
        Public Function PercentileValue(ByVal percentile As Single) As Double
            Dim bucketCount As Integer
            Dim max As Double
            Dim min As Double
            Dim total As Integer
            Dim count As Integer = 0
            ComputeRange(Double.MinValue, Double.MaxValue, min, max, total)
            ' Example: 1000 samples at percentile 25 give a target rank of 250; a rank at or
            ' beyond either end returns the overall min or max without further scans.
            Dim cutoff As Integer = CInt(total * percentile / 100)

            If cutoff <= 0 Then
                Return min
            ElseIf cutoff >= total Then
                Return max
            End If

            Do While (min < max AndAlso count < 8)
                bucketCount = 10000
                Dim buckets(bucketCount - 1) As Double
                Dim desc As TransferFunction.TransferPowerDescriptor
                ComputeHistogram(min, max, TransferFunction.TransferFunctionType.Linear, desc, buckets, bucketCount)
                Dim index As Integer = 0
                ' Subtracting bucket counts stops just past the bucket holding the target rank;
                ' stepping back one index and adding that count back leaves the rank within the
                ' bucket. Example: with 240 samples before a bucket of 20, cutoff goes from 250 to
                ' 10 to -10, and restoring gives 10 for the next pass.
                Do While cutoff > 0
                    cutoff -= CInt(buckets(index))
                    index += 1
                Loop
                index -= 1
                cutoff += CInt(buckets(index)) 'need to make sure we're never further than found in this bucket
                Dim bucketsize As Double = (max - min) / bucketCount
                Dim valuemin As Double = min + bucketsize * index
                Dim valuemax As Double = min + bucketsize * (index + 1)
                ' The next pass rescans only the samples inside this bucket's value span, with
                ' min, max and total replaced by that span's figures.
                ComputeRange(valuemin, valuemax, min, max, total)
                count += 1
            Loop
            Return min
        End Function
    End Class
End Namespace
