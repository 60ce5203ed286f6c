' Holds a fractal's orbit-trap settings, stores them as one XML element, and chooses and colors
' the trapped points of each orbit. Solidify must run with GenerateSamples first, because that
' step stores the fractal and builds the index permutation and dwell-order map that
' ProcessTrappedPoints reads later. The NormalizeData and MapToImage steps prepare the normalizers
' and the controllers. ProcessTrappedPoints selects or sorts the fractal's Trapped array by the
' chosen directive; when the image is computed on the fly, it blends the controllers' colors front
' to back into ImageRGB. Three comparison methods each report which stage a settings change
' invalidates.
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.ImageTools.ColorTools

Imports System.Windows.Forms
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

''' <summary>
''' Defines an OrbitTrap object associated with a Fractal, where a 
''' <i>Fractal</i>'s <b>OrbitTrapProcessing</b> property is set to anything
''' but <i>NoProcessing</i>.
''' </summary>
''' <remarks>
'''  <para>The objective of orbit trapping is to assemble another set of orbits
'''  referred to as <em>trapped orbits</em>, where one or more points along
'''  the associated orbits are considered to be members of the target set. 
'''  Coloring and opacity characteristics of the trapped points may be applied
'''  to the trapped orbit as a whole. In addition, non-trapping points of the 
'''  fractal target set, typically those characterized as orbitally trapped, 
'''  and immediately adjacent to trapped points may also be included in the
'''  trapping operation. This case will result in a blending of orbit trap 
'''  colors and opacities with escape values associated with the 
'''  immediately adjacent trapped points.</para>
'''  <para>Abstractly speaking, a trapped point is one that can be characterized
'''  as a member of an area of a fractal's defining space which has been 
''' straddled or independently selected using one or more mathematical functions
''' unrelated to fractal-forming transformations and orbit dwell. See the 
''' "Methodology" section of the help file for a more complete description.
''' </para>
''' 
''' <para>An instruction set for characterizing a region of the fractal's orbit
''' associated point for affecting color
''' and opacity
''' characteristics is defined as a <b>TrapDirective</b>. A
''' <b>MatchCriteria</b> instruction set can be associated with the <i>
''' TrapMatchingPoint</i> mode. </para>
''' <para>The OrbitTrap values related to a point can be assigned to an
''' associated image pixel using a <b>MasterController</b> with the
''' other three <i>Trap Directives</i>. </para>
''' </remarks>
Public Class OrbitTrap
   Implements ICloneable


#Region "Alphabetized Public Types"

   ''' <summary>
   ''' Defines the opacity-coloring map pattern to be employed when 
   '''<b>Directive</b> is set to <i>TrapPointsUsingDwellPattern</i>.
   ''' </summary>
   ''' <remarks>
   ''' Assume the following trap criteria:
   ''' <para><b>PatternN</b> - Recurring pattern period. Determines the
   '''  repetition period for the pattern. </para>
   '''  <para><b>PatternRotate</b> - Relative pattern rotation, expressed
   ''' in terms of <b>N</b> (pattern aligns with the starting trap index if 
   ''' rotated by N). </para>
   '''  <para><b>ReversePattern</b> - If <b>True</b> the pattern is 
   ''' reversed. </para>
   ''' <para> Pattern enumeration values are enclosed in square bracket 
   ''' characters ([ ]) delimited by comma (,) characters. An enumeration 
   ''' value of 0 indicates that the associated pattern member is not 
   ''' under consideration. </para>
   ''' <para>To specify a point order pattern, refer to the descriptions outlined
   ''' below in conjunction with the following metric attributes:</para>
   ''' <para><b>P1</b>: [ 1,2,3,4 ] (size N). </para>
   '''  <para><b>P2</b>: [ 1,5,2,6,3,7,4,8 ] (size 2N). </para>
   '''  <para><b>P3</b>: [ 5,1,6,2,7,3,8,4 ] (size 2N). </para>
   '''  <para><b>P4</b>: [ 1,8,2,7,3,6,4,5 ] (size 2N). </para>
   '''  <para><b>P5</b>: [ 8,1,7,2,6,3,5,4 ] (size 2N). </para>
   '''  <para><b>P6</b>: [ 1,3,5,7,2,4,6,8 ] (size 2N). </para>
   ''' </remarks>
   Public Enum DwellPatternMap
      ''' <summary>
      ''' Save writes these members by name through ToString, so renaming one changes the saved
      ''' text. DwellPatternMapDescriptors lists its labels in this same order.
      ''' </summary>
      P1
      P2
      P3
      P4
      P5
      P6
   End Enum

   ''' <summary>
   ''' Defines the matching criteria to be evaluated when <b>Directive</b> is 
   ''' set to <i>TrapMatchingPoint</i>.
   ''' </summary>
   ''' <remarks>The evaluation involves a comparison of the trap character-
   ''' istics or deltas of points following the first point, with the trap
   ''' characteristics of the first point.</remarks>
   Public Enum MatchCriteriaMap
      ''' <summary>
      ''' Members ending in Index compare TrapIndex and members ending in Delta compare TrapDelta.
      ''' Members starting with Smallest sort ascending and the others sort descending. Solidify
      ''' turns these into m_MatchTrapIndex and m_MatchSmallestValue.
      ''' </summary>
      TrapPointWithSmallestIndex
      TrapPointWithSmallestDelta
      TrapPointWithLargestIndex
      TrapPointWithLargestDelta
   End Enum

   ''' <summary>
   ''' Defines the point management criteria for mapping orbit trapped points
   ''' to their associated image pixel.
   ''' </summary>
   Public Enum TrapDirective
      ''' <summary>
      ''' Only TrapFirstPoint and TrapLastPoint leave m_TrapIdx in its identity order. The other
      ''' three reorder it and mark it volatile.
      ''' </summary>
      TrapFirstPoint
      TrapLastPoint
      TrapClosestPoint
      TrapMatchingPoint
      TrapPointsUsingDwellPattern
   End Enum

#End Region

#Region " Public Instance Fields "

   ''' <summary>
   ''' Save and Load write and read the three MaxTrap values only while this is True. When it is
   ''' False, those fields keep whatever values they already hold.
   ''' </summary>
   Public PerformOrbitOpacityProcessing As Boolean = Default_PerformOrbitOpacityProcessing
   Public Directive As TrapDirective = Default_Directive
   Public MatchCriteria As MatchCriteriaMap = Default_MatchCriteria
   Public BlendMatchingPoints As Boolean = Default_BlendMatchingPoints
   Public DwellPattern As DwellPatternMap = Default_DwellPattern
   ''' <summary>
   ''' This must be at least 1 while the dwell-pattern directive is active. InitializePattern sizes
   ''' the pattern as PatternN, or twice PatternN, and takes PatternRotate Mod that size.
   ''' </summary>
   Public PatternN As Integer = Default_PatternN
   Public PatternRotate As Integer = Default_PatternRotate
   Public ReversePattern As Boolean = Default_ReversePattern
   ''' <summary>
   ''' The NormalizedTrap functions divide by MaxTrapCount + 1, MaxTrapDelta + 1 and MaxTrapIndex +
   ''' 1. A value therefore wraps back to 0 every Max + 1 steps.
   ''' </summary>
   Public MaxTrapCount As Integer = Default_MaxTrapCount
   Public MaxTrapDelta As Integer = Default_MaxTrapDelta
   Public MaxTrapIndex As Integer = Default_MaxTrapIndex
   ''' <summary>
   ''' These sub-objects belong to this instance. Copy copies into them and does not replace the
   ''' references, so other holders of these objects see the copied values.
   ''' </summary>
   Public OrbitTrapArray As New OrbitTrapArray
   Public MasterController As New OrbitTrapMasterController(
      OrbitTrapMasterControllerArray.BuiltInControllers(0))
   Public ControllerArray As New OrbitTrapControllerArray(
      OrbitTrapControllerArray.BuiltInControllers(0))
   Public TrapCountNormalizer As New SampleDataNormalizer(
      "Trap Count", SampleDataNormalizer.SamplePointMember.TrapCount, True, True)
   Public TrapDeltaNormalizer As New SampleDataNormalizer(
      "Trap Delta", SampleDataNormalizer.SamplePointMember.TrapDelta, True, True)
   Public TrapIndexNormalizer As New SampleDataNormalizer(
      "Trap Index", SampleDataNormalizer.SamplePointMember.TrapIndex, True, True)

   Public Const ElementName As String = "OrbitTrapInfo"

#End Region

#Region " Private Instance Fields "

   ''' <summary>
   ''' Remaining transparency below this level stops the front-to-back color blend early, because
   ''' the further points could add little visible change.
   ''' </summary>
   Private Const m_RgbEps As Single = 1 / 512
   Private Const m_TwoPi As Double = 2 * System.Math.PI

   ''' <summary>
   ''' Set by Solidify's MapToImage step only when MasterController is the default controller. It
   ''' lets ProcessTrappedPoints call the first controller directly instead of going through
   ''' MasterController.
   ''' </summary>
   Friend Controller0 As OrbitTrapController

   ''' <summary>
   ''' The worst-case number of Trapped entries for one orbit, and the length of m_TrapIdx.
   ''' </summary>
   Friend TrappedArrayCount As Integer
   ''' <summary>
   ''' Output color of ProcessTrappedPoints when the image is computed on the fly. Alpha is the
   ''' fraction of opacity covered by the blended points.
   ''' </summary>
   Friend ImageRGB As ImageTools.ImageRGB
   Friend TrapOrigin As ComplexNumber
   Friend TransformOrigin As ComplexNumber
   Friend TrapAngleSin As Double
   Friend TrapAngleCos As Double
   Friend TransformAngleSin As Double
   Friend TransformAngleCos As Double

   Private m_Fractal As FractalTools.Fractal
   ''' <summary>
   ''' True when the directive sorts m_TrapIdx. ProcessTrappedPoints then resets the index to
   ''' identity before handling each point.
   ''' </summary>
   Private m_TrapIdxVolatile As Boolean
   ''' <summary>
   ''' A permutation of positions in the fractal's Trapped array. Sorting directives reorder this
   ''' array and leave the sample points themselves in place.
   ''' </summary>
   Private m_TrapIdx() As Integer
   ''' <summary>
   ''' Indexed by dwell from 0 to OTMaxDwell; each entry holds that dwell's position in the repeated
   ''' dwell pattern. A lower value sorts earlier.
   ''' </summary>
   Private m_TrapOrderMap() As Integer
   Private m_MatchTrapIndex As Boolean
   Private m_MatchSmallestValue As Boolean

#End Region

#Region " Initialization "

   ''' <summary>
   ''' Constructor for the OrbitTrap class. Set all OrbitTrap members to 
   ''' their default values.
   ''' </summary>
   Public Sub New()
      ' Gives a new instance one default trap entry. Clone runs this constructor and then Copy.
      OrbitTrapArray.Add(FractalTools.OrbitTrapArray.DefaultOrbitTrap)
   End Sub

#End Region

#Region " Public Shared Methods "

   Public Shared Function TrapDirectiveDescriptors() As String()
      ' A Static local is created once, so every call returns the same array object. Entries
      ' follow the TrapDirective order, so an enum value's integer indexes its label.
      Static Values() As String = New String() {"Trap First Point",
         "Trap Last Point", "Trap Closest Point", "Trap Matching Point",
         "Trap Points Using Dwell Pattern"}
      Return Values
   End Function
   Public Shared Function MatchCriteriaMapDescriptors() As String()
      ' Entries follow the MatchCriteriaMap order, and the same array object is returned on every
      ' call.
      Static Values() As String = New String() {
         "Trap Point With Smallest Index", "Trap Point With Smallest Delta",
         "Trap Point With Largest Index", "Trap Point With Largest Delta"}
      Return Values
   End Function
   Public Shared Function DwellPatternMapDescriptors() As String()
      ' Entries follow the DwellPatternMap order, so an enum value's integer indexes its label.
      Static Values() As String = New String() {
         "P1: [ 1,2,3,4 ] (size N)", "P2: [ 1,5,2,6,3,7,4,8 ] (size 2N)",
         "P3: [ 5,1,6,2,7,3,8,4 ] (size 2N)", "P4: [ 1,8,2,7,3,6,4,5 ] (size 2N)",
         "P5: [ 8,1,7,2,6,3,5,4 ] (size 2N)", "P6: [ 1,3,5,7,2,4,6,8 ] (size 2N)"}
      Return Values
   End Function

#End Region

#Region " Public Instance Methods "

   Friend Sub Load(ByVal xtr As XmlTextReaderEx)
      ' The reader must be positioned on the OrbitTrapInfo element. Any other element raises an
      ' exception before any field changes.
      If xtr.IsElement(ElementName) Then
         PerformOrbitOpacityProcessing = xtr.LoadAttribute(
            "PerformOrbitOpacityProcessing", Default_PerformOrbitOpacityProcessing)
         If PerformOrbitOpacityProcessing Then
            MaxTrapCount = xtr.LoadAttribute("MaxTrapCount", Default_MaxTrapCount)
            MaxTrapDelta = xtr.LoadAttribute("MaxTrapDelta", Default_MaxTrapDelta)
            MaxTrapIndex = xtr.LoadAttribute("MaxTrapIndex", Default_MaxTrapIndex)
         End If
         Directive = CType(xtr.LoadAttribute("Directive", GetType(TrapDirective),
            Default_Directive), TrapDirective)
         ' Only the attributes of the active directive are read. Settings of the other directives
         ' keep their current values.
         Select Case Directive
            Case TrapDirective.TrapMatchingPoint
               MatchCriteria = CType(xtr.LoadAttribute("MatchCriteria",
                  GetType(MatchCriteriaMap), Default_MatchCriteria), MatchCriteriaMap)
               BlendMatchingPoints = xtr.LoadAttribute(
                  "BlendMatchingPoints", Default_BlendMatchingPoints)
            Case TrapDirective.TrapPointsUsingDwellPattern
               DwellPattern = CType(xtr.LoadAttribute("DwellPattern",
                  GetType(DwellPatternMap), Default_DwellPattern), DwellPatternMap)
               PatternN = xtr.LoadAttribute("PatternN", Default_PatternN)
               PatternRotate = xtr.LoadAttribute("PatternRotate", Default_PatternRotate)
               ReversePattern = xtr.LoadAttribute("ReversePattern", Default_ReversePattern)
         End Select

         ' Each Read advances the reader to the next child element. The child order here must
         ' match the write order in Save; otherwise each Load call meets the wrong element.
         xtr.Read()
         OrbitTrapArray.Load(xtr)
         xtr.Read()
         MasterController.Load(xtr, True)
         xtr.Read()
         ControllerArray.Load(xtr, True)
         xtr.Read()
         TrapCountNormalizer.Load(xtr)
         xtr.Read()
         TrapDeltaNormalizer.Load(xtr)
         xtr.Read()
         TrapIndexNormalizer.Load(xtr)
         xtr.Read()
      Else
         Throw New Exception("bad file format")
      End If
   End Sub
   Friend Sub Save(ByVal xtw As XmlTextWriterEx)
      ' Attributes must be written before the first child element. The child order below mirrors
      ' the read order in Load.
      xtw.WriteStartElement(ElementName)
      xtw.SaveAttribute("PerformOrbitOpacityProcessing",
         PerformOrbitOpacityProcessing, Default_PerformOrbitOpacityProcessing)
      ' Mirrors Load: the MaxTrap values and the directive-specific settings are written only when
      ' they apply.
      If PerformOrbitOpacityProcessing Then
         xtw.SaveAttribute("MaxTrapCount", MaxTrapCount, Default_MaxTrapCount)
         xtw.SaveAttribute("MaxTrapDelta", MaxTrapDelta, Default_MaxTrapDelta)
         xtw.SaveAttribute("MaxTrapIndex", MaxTrapIndex, Default_MaxTrapIndex)
      End If
      xtw.SaveAttribute("Directive", Directive.ToString, Default_Directive.ToString)
      Select Case Directive
         Case TrapDirective.TrapMatchingPoint
            xtw.SaveAttribute("MatchCriteria", MatchCriteria.ToString,
               Default_MatchCriteria.ToString)
            xtw.SaveAttribute("BlendMatchingPoints",
               BlendMatchingPoints, Default_BlendMatchingPoints)
         Case TrapDirective.TrapPointsUsingDwellPattern
            xtw.SaveAttribute("DwellPattern", DwellPattern.ToString,
               Default_DwellPattern.ToString)
            xtw.SaveAttribute("PatternN", PatternN, Default_PatternN)
            xtw.SaveAttribute("PatternRotate", PatternRotate, Default_PatternRotate)
            xtw.SaveAttribute("ReversePattern", ReversePattern, Default_ReversePattern)
      End Select

      OrbitTrapArray.Save(xtw)
      MasterController.Save(xtw, True)
      ControllerArray.Save(xtw, True)
      TrapCountNormalizer.Save(xtw)
      TrapDeltaNormalizer.Save(xtw)
      TrapIndexNormalizer.Save(xtw)
      xtw.WriteEndElement()
   End Sub

   ''' <summary>
   ''' Copies every field that Equals compares. The runtime fields set by Solidify, such as
   ''' m_Fractal, m_TrapIdx and Controller0, are not copied, so a copy must be solidified again
   ''' before it processes points.
   ''' </summary>
   Public Sub Copy(ByVal source As OrbitTrap)
      PerformOrbitOpacityProcessing = source.PerformOrbitOpacityProcessing
      Directive = source.Directive
      MatchCriteria = source.MatchCriteria
      BlendMatchingPoints = source.BlendMatchingPoints
      DwellPattern = source.DwellPattern
      PatternN = source.PatternN
      PatternRotate = source.PatternRotate
      ReversePattern = source.ReversePattern
      MaxTrapCount = source.MaxTrapCount
      MaxTrapDelta = source.MaxTrapDelta
      MaxTrapIndex = source.MaxTrapIndex
      TrapCountNormalizer.Copy(source.TrapCountNormalizer)
      TrapDeltaNormalizer.Copy(source.TrapDeltaNormalizer)
      TrapIndexNormalizer.Copy(source.TrapIndexNormalizer)
      OrbitTrapArray.Copy(source.OrbitTrapArray)
      ControllerArray.Copy(source.ControllerArray)
      MasterController.Copy(source.MasterController, True)
   End Sub
   ''' <summary>
   ''' Compares the same members that Copy transfers. The three methods after this one split that
   ''' comparison by processing stage.
   ''' </summary>
   Public Function Equals(ByVal target As OrbitTrap) As Boolean
      If (PerformOrbitOpacityProcessing <> target.PerformOrbitOpacityProcessing) OrElse
         (Directive <> target.Directive) OrElse
         (MatchCriteria <> target.MatchCriteria) OrElse
         (BlendMatchingPoints <> target.BlendMatchingPoints) OrElse
         (DwellPattern <> target.DwellPattern) OrElse
         (PatternN <> target.PatternN) OrElse
         (PatternRotate <> target.PatternRotate) OrElse
         (ReversePattern <> target.ReversePattern) OrElse
         (MaxTrapCount <> target.MaxTrapCount) OrElse
         (MaxTrapDelta <> target.MaxTrapDelta) OrElse
         (MaxTrapIndex <> target.MaxTrapIndex) OrElse
         (Not TrapCountNormalizer.Equals(target.TrapCountNormalizer)) OrElse
         (Not TrapDeltaNormalizer.Equals(target.TrapDeltaNormalizer)) OrElse
         (Not TrapIndexNormalizer.Equals(target.TrapIndexNormalizer)) OrElse
         (Not OrbitTrapArray.Equals(target.OrbitTrapArray)) OrElse
         (Not ControllerArray.Equals(target.ControllerArray)) OrElse
         (Not MasterController.Equals(target.MasterController, True)) Then
         Return False
      Else
         Return True
      End If
   End Function
   ''' <summary>
   ''' Compares only the settings that affect the trapped samples themselves. A difference in
   ''' normalizers or controllers alone returns False here.
   ''' </summary>
   Public Function SampleGenerationRequired(ByVal target As OrbitTrap) As Boolean
      If (PerformOrbitOpacityProcessing <> target.PerformOrbitOpacityProcessing) OrElse
         (Directive <> target.Directive) OrElse
         (MatchCriteria <> target.MatchCriteria) OrElse
         (BlendMatchingPoints <> target.BlendMatchingPoints) OrElse
         (DwellPattern <> target.DwellPattern) OrElse
         (PatternN <> target.PatternN) OrElse
         (PatternRotate <> target.PatternRotate) OrElse
         (ReversePattern <> target.ReversePattern) OrElse
         (MaxTrapCount <> target.MaxTrapCount) OrElse
         (MaxTrapDelta <> target.MaxTrapDelta) OrElse
         (MaxTrapIndex <> target.MaxTrapIndex) OrElse
         (Not OrbitTrapArray.Equals(target.OrbitTrapArray)) Then
         Return True
      Else
         Return False
      End If
   End Function
   ''' <summary>
   ''' True when only rescaling is needed. The compared normalizers are the ones that Solidify's
   ''' NormalizeData step prepares.
   ''' </summary>
   Public Function NormalizationRequired(ByVal target As OrbitTrap) As Boolean
      If Not TrapCountNormalizer.Equals(target.TrapCountNormalizer) OrElse
         Not TrapDeltaNormalizer.Equals(target.TrapDeltaNormalizer) OrElse
         Not TrapIndexNormalizer.Equals(target.TrapIndexNormalizer) Then
         Return True
      Else
         Return False
      End If
   End Function
   ''' <summary>
   ''' Covers the controllers that Solidify's MapToImage step prepares, which is the last stage.
   ''' </summary>
   Public Function MapToImageRequired(ByVal target As OrbitTrap) As Boolean
      If Not MasterController.Equals(target.MasterController, True) OrElse
         Not ControllerArray.Equals(target.ControllerArray) Then Return True
      Return False
   End Function
   ''' <summary>
   ''' The constructor first adds one default entry, then Copy overwrites it with this instance's
   ''' array.
   ''' </summary>
   Public Function Clone() As OrbitTrap
      Dim result As New OrbitTrap
      result.Copy(Me)
      Return result
   End Function

   Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
   End Function

   ''' <summary>
   ''' Passes the fractal down to the trap array and the controllers. The normalizers are not given
   ''' it here.
   ''' </summary>
   Public Sub SyncProperties(ByVal f As Fractal)
      OrbitTrapArray.SyncProperties(f)
      ControllerArray.SyncProperties(f)
      MasterController.SyncProperties(f)
   End Sub

#End Region

#Region " Private Instance Methods "

   ''' <summary>
   ''' Builds the pattern as 1-based dwell offsets, rotates it, reverses it if requested, then
   ''' expands it into m_TrapOrderMap. With the defaults (P1, N = 4, no rotation, reversed), the
   ''' pattern becomes [1,2,3,4] and then [4,3,2,1].
   ''' </summary>
   Private Sub InitializePattern()
      Dim i, j, k As Integer
      Dim index() As Integer
      Dim dwellPatternSize As Integer

      ' P1 has PatternN slots. Every other pattern interleaves two runs of PatternN values, giving
      ' twice as many slots.
      If DwellPattern = DwellPatternMap.P1 Then
         dwellPatternSize = PatternN
      Else
         dwellPatternSize = 2 * PatternN
      End If

      ReDim index(dwellPatternSize - 1)
      k = 1
      Select Case DwellPattern
         Case DwellPatternMap.P1
            For i = 0 To PatternN - 1
               index(i) = k
               k += 1
            Next
         ' The first loop fills the even slots with 1..N and the second fills the odd slots with
         ' N+1..2N. For N = 4 this gives [1,5,2,6,3,7,4,8].
         Case DwellPatternMap.P2
            For i = 0 To PatternN - 1
               j = 2 * i
               index(j) = k
               k += 1
            Next
            For i = 0 To PatternN - 1
               j = 2 * i + 1
               index(j) = k
               k += 1
            Next
         ' Same as P2 with the slot parities swapped. For N = 4 this gives [5,1,6,2,7,3,8,4].
         Case DwellPatternMap.P3
            For i = 0 To PatternN - 1
               j = 2 * i + 1
               index(j) = k
               k += 1
            Next
            For i = 0 To PatternN - 1
               j = 2 * i
               index(j) = k
               k += 1
            Next
         ' The even slots get 1..N, then the odd slots are filled from the last one backward. For
         ' N = 4 this gives [1,8,2,7,3,6,4,5].
         Case DwellPatternMap.P4
            For i = 0 To PatternN - 1
               j = 2 * i
               index(j) = k
               k += 1
            Next
            For i = PatternN - 1 To 0 Step -1
               j = 2 * i + 1
               index(j) = k
               k += 1
            Next
         ' The odd slots get 1..N, then the even slots are filled from the last one backward. For
         ' N = 4 this gives [8,1,7,2,6,3,5,4].
         Case DwellPatternMap.P5
            For i = 0 To PatternN - 1
               j = 2 * i + 1
               index(j) = k
               k += 1
            Next
            For i = PatternN - 1 To 0 Step -1
               j = 2 * i
               index(j) = k
               k += 1
            Next
         ' Slot i gets the odd value and slot i+N gets the next even value. For N = 4 this gives
         ' [1,3,5,7,2,4,6,8].
         Case DwellPatternMap.P6
            For i = 0 To PatternN - 1
               j = i
               index(j) = k
               k += 1
               j = i + PatternN
               index(j) = k
               k += 1
            Next
      End Select

      ' Mod keeps the sign of PatternRotate, so a negative remainder is shifted into 0..size-1.
      ' For example, -1 with size 4 becomes 3.
      j = PatternRotate Mod dwellPatternSize
      If j < 0 Then j += dwellPatternSize
      If j <> 0 Then
         Dim index2() As Integer
         ReDim index2(dwellPatternSize - 1)
         ' Rotates left by j: slot i takes the value from slot (i+j) wrapped to the size. For P1,
         ' N = 4, rotate 1, [1,2,3,4] becomes [2,3,4,1].
         For i = 0 To dwellPatternSize - 1
            k = i + j
            If k <= dwellPatternSize - 1 Then
               index2(i) = index(k)
            Else
               k -= dwellPatternSize
               index2(i) = index(k)
            End If
         Next
         index = index2
      End If

      ' Reversal runs after rotation, so rotate 1 and reverse gives [1,4,3,2], not [3,2,1,4].
      If ReversePattern Then
         Dim index2() As Integer
         ReDim index2(dwellPatternSize - 1)
         For i = 0 To dwellPatternSize - 1
            k = dwellPatternSize - 1 - i
            index2(i) = index(k)
         Next
         index = index2
      End If

      InitializeTrapOrderMap(index, dwellPatternSize)

   End Sub
   ''' <summary>
   ''' Tiles the pattern over dwells 0..OTMaxDwell. Block b adds b*size to each offset, and the
   ''' dwell it produces gets the running position i. For example, with pattern [4,3,2,1] and dwell
   ''' 10, dwells 4,3,2,1 get 0..3, dwells 8,7,6,5 get 4..7, and dwells 10,9 get 10,11.
   ''' </summary>
   Private Sub InitializeTrapOrderMap(ByVal pattern() As Integer,
      ByVal size As Integer)
      Dim i As Integer, j As Integer, k, m As Integer
      Dim dwell As Integer
      Dim dwellPatternRepeatMapPeriod As Integer
      Dim dwellPatternRepeatMapSize As Integer
      dwell = m_Fractal.OTMaxDwell
      ReDim m_TrapOrderMap(dwell)
      ' Rounding up covers a final partial block. Dwells past OTMaxDwell in that block are
      ' skipped, which leaves gaps in the order values but keeps the ordering intact.
      dwellPatternRepeatMapPeriod =
         CInt(System.Math.Ceiling(CDbl(dwell) / CDbl(size)))
      dwellPatternRepeatMapSize = dwellPatternRepeatMapPeriod * size
      k = 0
      j = 0
      For i = 0 To dwellPatternRepeatMapSize - 1
         m = k + pattern(j)
         j += 1
         If j > size - 1 Then
            k += size
            j = 0
         End If
         ' The pattern values start at 1, so entry 0 is never written and stays 0. Dwell 0
         ' therefore sorts with the first position.
         If m <= dwell Then
            m_TrapOrderMap(m) = i
         End If
      Next
   End Sub

#End Region

#Region " Public Methods "

   ''' <summary>
   ''' Like Classic.Solidify, each step prepares only what its stage reads. The sorting directives
   ''' reorder m_TrapIdx, so only they reset it for every point.
   ''' </summary>
   Public Sub Solidify(ByVal f As Fractal, ByVal processingStep As Fractal.ProcessingStep)
      Select Case processingStep
         Case Fractal.ProcessingStep.GenerateSamples
            ' The NormalizeData and MapToImage steps and ProcessTrappedPoints use this stored
            ' fractal, so this step must run first.
            m_Fractal = f
            OrbitTrapArray.Solidify(m_Fractal, False, False)
            ' Every trapping dwell of an orbit, OTMinDwell to OTMaxDwell by OTModDwell, can add
            ' the array's entries to the same pixel.
            TrappedArrayCount = OrbitTrapArray.TrappedArrayCount *
               ((m_Fractal.OTMaxDwell - m_Fractal.OTMinDwell) \ m_Fractal.OTModDwell + 1)
            ReDim m_TrapIdx(TrappedArrayCount - 1)
            ' Starts m_TrapIdx as identity. First and last directives never reorder it, so later
            ' they can index it directly.
            For i As Integer = 0 To TrappedArrayCount - 1
               m_TrapIdx(i) = i
            Next
            m_TrapIdxVolatile = (Directive <> TrapDirective.TrapFirstPoint AndAlso
               Directive <> TrapDirective.TrapLastPoint)
            m_MatchTrapIndex = (MatchCriteria = MatchCriteriaMap.TrapPointWithSmallestIndex OrElse
               MatchCriteria = MatchCriteriaMap.TrapPointWithLargestIndex)
            m_MatchSmallestValue = (MatchCriteria = MatchCriteriaMap.TrapPointWithSmallestIndex OrElse
               MatchCriteria = MatchCriteriaMap.TrapPointWithSmallestDelta)
            ' m_TrapOrderMap is built only for the dwell-pattern directive. The other directives
            ' never read it.
            If Directive = TrapDirective.TrapPointsUsingDwellPattern Then InitializePattern()
         Case Fractal.ProcessingStep.NormalizeData
            TrapCountNormalizer.Solidify(m_Fractal)
            TrapDeltaNormalizer.Solidify(m_Fractal)
            TrapIndexNormalizer.Solidify(m_Fractal)
         Case Fractal.ProcessingStep.MapToImage
            ControllerArray.Solidify(m_Fractal)
            MasterController.Solidify(m_Fractal)
            ' Controller0 is cleared whenever the master is not the default. The Nothing check in
            ' ProcessTrappedPoints depends on this.
            If MasterController.IsDefaultController() Then
               Controller0 = ControllerArray.Controller(0)
            Else
               Controller0 = Nothing
            End If
      End Select
   End Sub

   ''' <summary>
   ''' The caller uses this to decide whether each orbit point needs the orbit-transformation source
   ''' point computed.
   ''' </summary>
   Public Function OrbitTransformationRequired() As Boolean
      Return OrbitTrapArray.SourcePoint =
         FractalTools.OrbitTrapArray.PointType.OrbitTransformationPoint
   End Function

   ''' <summary>
   ''' True only when the array's source point is the triangle-metric point.
   ''' </summary>
   Public Function TriangleMetricRequired() As Boolean
      Return OrbitTrapArray.SourcePoint =
         FractalTools.OrbitTrapArray.PointType.TriangleMetricPoint
   End Function

   ''' <summary>
   ''' Returns the fractional part of the quotient, so the result is in [0, 1) and repeats every
   ''' MaxTrapCount + 1 counts. For example, with the default 8, a count of 10 gives 10/9 = 1.111
   ''' and then 0.111.
   ''' </summary>
   Public Function NormalizedTrapCount(ByRef p As SamplePoint) As Double
      Dim result As Double
      result = CDbl(p.TrapCount) / CDbl(MaxTrapCount + 1)
      Return result - System.Math.Floor(result)
   End Function
   ''' <summary>
   ''' Same wrapping as NormalizedTrapCount, with period MaxTrapDelta + 1.
   ''' </summary>
   Public Function NormalizedTrapDelta(ByRef p As SamplePoint) As Double
      Dim result As Double
      result = CDbl(p.TrapDelta) / CDbl(MaxTrapDelta + 1)
      Return result - System.Math.Floor(result)
   End Function
   ''' <summary>
   ''' Same wrapping as NormalizedTrapCount, with period MaxTrapIndex + 1.
   ''' </summary>
   Public Function NormalizedTrapIndex(ByRef p As SamplePoint) As Double
      Dim result As Double
      result = CDbl(p.TrapIndex) / CDbl(MaxTrapIndex + 1)
      Return result - System.Math.Floor(result)
   End Function
   ''' <summary>
   ''' Primary entry point for processing orbit trap points associated with an
   ''' orbit trapped point, p, after the point has been included in the 
   ''' Trapped array. Return value is relative position in the Trapped array of 
   ''' the sample point determined by the TrapDirective value.
   ''' </summary>
   Public Function ProcessTrappedPoints(ByRef p As SamplePoint) As Integer
      Dim jSortsFirst As Boolean
      Dim idx As Integer, idx2 As Integer, imin As Integer, imax As Integer
      Dim istep As Integer
      Dim ival As Integer, jval As Integer, tval As Integer
      Dim imagnitude As Double, jmagnitude As Double
      Dim Weight1, Weight2 As Single
      Dim RMM, GMM, BMM As Single
      Dim rgb As MiveNex.ImageTools.ImageRGB
      ' When the image is computed on the fly, every selected point is colored here in sorted
      ' order. Otherwise only the chosen point's Trapped position is found and marked.
      Dim Processing As Boolean = m_Fractal.ComputeOrbitTrapImageOnTheFly
      Dim PtArr As SamplePoint() = m_Fractal.Trapped
      Dim TrappedCount As Integer = m_Fractal.TrappedCount

      Dim jdx As Integer

      ' jdx is still 0 here, so an orbit with no trapped points returns position 0.
      If TrappedCount = 0 Then Return jdx
      ' The previous call's sort left m_TrapIdx permuted, so it must start from identity again.
      ' Its length, TrappedArrayCount, must be at least TrappedCount.
      If m_TrapIdxVolatile Then
         For idx = 0 To TrappedCount - 1
            m_TrapIdx(idx) = idx
         Next
      End If

      ' With a single trapped point, no directive needs to choose, and position 0 is used.
      imin = 0
      imax = 0
      istep = 1

      If TrappedCount > 1 Then
         Select Case Directive
            Case TrapDirective.TrapFirstPoint
               If Processing Then
                  imin = 0
                  imax = TrappedCount - 1
                  istep = 1
               Else
                  imin = 0
                  imax = 0
                  istep = 1
               End If

            ' On the fly, the loop runs backward from the last point to the first, so the last
            ' trapped point is blended in front.
            Case TrapDirective.TrapLastPoint
               If Processing Then
                  imin = TrappedCount - 1
                  imax = 0
                  istep = -1
               Else
                  imin = TrappedCount - 1
                  imax = TrappedCount - 1
                  istep = 1
               End If

            Case TrapDirective.TrapClosestPoint
               ' Bubble sort of m_TrapIdx by absolute TrapValue, smallest first. idx records where
               ' the last swap happened; everything after it is already in order, so the next pass
               ' stops there. The loop ends when a pass swaps nothing past position 0.
               If Processing Then
                  idx = TrappedCount - 1
                  Do
                     idx2 = idx - 1
                     idx = 0
                     imagnitude = PtArr(m_TrapIdx(idx)).TrapValue
                     If imagnitude < 0 Then imagnitude = -imagnitude
                     For ival = 0 To idx2
                        jval = ival + 1
                        jmagnitude = PtArr(m_TrapIdx(jval)).TrapValue
                        If jmagnitude < 0 Then jmagnitude = -jmagnitude
                        ' After a swap, imagnitude still holds the larger value being carried
                        ' forward, so it is not updated.
                        If imagnitude > jmagnitude Then
                           tval = m_TrapIdx(ival)
                           m_TrapIdx(ival) = m_TrapIdx(ival + 1)
                           m_TrapIdx(ival + 1) = tval
                           idx = ival
                        Else
                           imagnitude = jmagnitude
                        End If
                     Next
                  Loop Until idx = 0
                  imin = 0
                  imax = TrappedCount - 1
                  istep = 1
               Else
                  ' A linear scan for the smallest absolute TrapValue; on a tie the earlier point
                  ' wins. m_TrapIdx was just reset to identity, so imin is also the Trapped
                  ' position.
                  imin = 0
                  ival = 0
                  imagnitude = PtArr(ival).TrapValue
                  If imagnitude < 0 Then imagnitude = -imagnitude
                  For ival = 1 To TrappedCount - 1
                     jval = ival
                     jmagnitude = PtArr(jval).TrapValue
                     If jmagnitude < 0 Then jmagnitude = -jmagnitude
                     If jmagnitude < imagnitude Then
                        imin = ival
                        imagnitude = jmagnitude
                     End If
                  Next
                  imax = imin
                  istep = 1
               End If

            Case TrapDirective.TrapMatchingPoint
               ' The same bubble sort as TrapClosestPoint, keyed on TrapIndex or TrapDelta. The
               ' key sorts ascending for Smallest criteria and descending for Largest ones.
               If Processing Then
                  idx = TrappedCount - 1
                  Do
                     idx2 = idx - 1
                     idx = 0
                     If m_MatchTrapIndex Then
                        ival = PtArr(m_TrapIdx(0)).TrapIndex
                     Else
                        ival = PtArr(m_TrapIdx(0)).TrapDelta
                     End If
                     If BlendMatchingPoints Then
                        imagnitude = PtArr(m_TrapIdx(0)).TrapValue
                        If imagnitude < 0 Then imagnitude = -imagnitude
                     End If
                     ' VB evaluates a For loop's upper bound once, so reusing idx2 inside the loop
                     ' as the neighbor position does not change how far this pass runs.
                     For jdx = 0 To idx2
                        idx2 = jdx + 1
                        If m_MatchTrapIndex Then
                           jval = PtArr(m_TrapIdx(idx2)).TrapIndex
                        Else
                           jval = PtArr(m_TrapIdx(idx2)).TrapDelta
                        End If
                        If BlendMatchingPoints Then
                           jmagnitude = PtArr(m_TrapIdx(idx2)).TrapValue
                           If jmagnitude < 0 Then jmagnitude = -jmagnitude
                        End If
                        If m_MatchSmallestValue Then
                           jSortsFirst = ival > jval
                        Else
                           jSortsFirst = ival < jval
                        End If
                        ' On equal keys, blending puts the point with the smaller absolute
                        ' TrapValue first. Without blending, equal keys keep their current order.
                        If Not jSortsFirst AndAlso BlendMatchingPoints AndAlso ival = jval Then
                           jSortsFirst = imagnitude > jmagnitude
                        End If
                        If jSortsFirst Then
                           tval = m_TrapIdx(jdx)
                           m_TrapIdx(jdx) = m_TrapIdx(jdx + 1)
                           m_TrapIdx(jdx + 1) = tval
                           idx = jdx
                        Else
                           ival = jval
                           imagnitude = jmagnitude
                        End If
                     Next
                  Loop Until idx = 0
                  imin = 0
                  imax = TrappedCount - 1
                  istep = 1
               Else
                  ' The single-point version of the matching rule: a later point replaces the
                  ' current best only if it sorts strictly before it, so ties keep the earliest
                  ' point unless blending breaks them.
                  imin = 0
                  ival = 0
                  If m_MatchTrapIndex Then
                     ival = PtArr(ival).TrapIndex
                  Else
                     ival = PtArr(ival).TrapDelta
                  End If
                  If BlendMatchingPoints Then
                     imagnitude = PtArr(imin).TrapValue
                     If imagnitude < 0 Then imagnitude = -imagnitude
                  End If
                  For idx = 1 To TrappedCount - 1
                     jdx = idx
                     If m_MatchTrapIndex Then
                        jval = PtArr(jdx).TrapIndex
                     Else
                        jval = PtArr(jdx).TrapDelta
                     End If
                     If BlendMatchingPoints Then
                        jmagnitude = PtArr(jdx).TrapValue
                        If jmagnitude < 0 Then jmagnitude = -jmagnitude
                     End If
                     If m_MatchSmallestValue Then
                        jSortsFirst = ival > jval
                     Else
                        jSortsFirst = ival < jval
                     End If
                     If Not jSortsFirst AndAlso BlendMatchingPoints AndAlso ival = jval Then
                        jSortsFirst = imagnitude > jmagnitude
                     End If
                     If jSortsFirst Then
                        imin = jdx
                        ival = jval
                        imagnitude = jmagnitude
                     End If
                  Next
                  imax = imin
                  istep = 1
               End If

            Case TrapDirective.TrapPointsUsingDwellPattern
               ' Sorts by each point's position in m_TrapOrderMap. Every trapped point's Dwell
               ' must lie in 0..OTMaxDwell for the lookup to hold.
               If Processing Then
                  idx = TrappedCount - 1
                  Do
                     idx2 = idx - 1
                     idx = 0
                     ival = m_TrapOrderMap(CInt(PtArr(m_TrapIdx(0)).Dwell))
                     For jdx = 0 To idx2
                        jval = m_TrapOrderMap(CInt(PtArr(m_TrapIdx(jdx + 1)).Dwell))
                        If ival > jval Then
                           tval = m_TrapIdx(jdx)
                           m_TrapIdx(jdx) = m_TrapIdx(jdx + 1)
                           m_TrapIdx(jdx + 1) = tval
                           idx = jdx
                        Else
                           ival = jval
                        End If
                     Next
                  Loop Until idx = 0
                  imin = 0
                  imax = TrappedCount - 1
                  istep = 1
               Else
                  ' Picks the point whose dwell comes first in the pattern; on a tie the earlier
                  ' point wins.
                  imin = 0
                  ival = m_TrapOrderMap(CInt(PtArr(imin).Dwell))
                  For idx = 1 To TrappedCount - 1
                     jval = m_TrapOrderMap(CInt(PtArr(idx).Dwell))
                     If jval < ival Then
                        imin = idx
                        ival = jval
                     End If
                  Next
                  imax = imin
                  istep = 1
               End If

         End Select
      End If

      ' The Trapped position of the first or chosen point. This value is the return value in both
      ' modes.
      jdx = m_TrapIdx(imin)

      If Processing Then
         ' TrapDwell must be saved before Dwell is overwritten. Each trapped point then carries
         ' the orbit's final Dwell and Magnitude from p, together with its own trapping dwell.
         For idx = 0 To TrappedCount - 1
            PtArr(idx).TrapCount = TrappedCount
            PtArr(idx).TrapDwell = PtArr(idx).Dwell
            PtArr(idx).Dwell = p.Dwell
            PtArr(idx).Magnitude = p.Magnitude
         Next
         With m_Fractal
            .CurrentPixel = .OperandPixel.Data
         End With

         ' Weight1 is the remaining transparency, and the color sums are weighted by the opacity
         ' each point adds. For example, two points of opacity 0.5 add 0.5 and 0.25, which leaves
         ' Weight1 at 0.25.
         Weight1 = 1
         RMM = 0
         GMM = 0
         BMM = 0

         Dim kdx As Integer
         ' The first branch places each point in CurrentSample before MasterController colors it.
         ' The second calls the default master's first controller directly.
         If Controller0 Is Nothing Then
            For idx = imin To imax Step istep
               kdx = m_TrapIdx(idx)
               m_Fractal.CurrentSample = PtArr(kdx)
               MasterController.GetColor(m_Fractal.CurrentSample, rgb, Weight2)
               Weight2 *= Weight1
               Weight1 -= Weight2
               RMM += rgb.Red * Weight2
               GMM += rgb.Green * Weight2
               BMM += rgb.Blue * Weight2
               If Weight1 < m_RgbEps Then
                  Weight1 = 0
                  Exit For
               End If
            Next
         Else
            For idx = imin To imax Step istep
               kdx = m_TrapIdx(idx)
               Controller0.GetColor(PtArr(kdx), rgb, Weight2)
               Weight2 *= Weight1
               Weight1 -= Weight2
               RMM += rgb.Red * Weight2
               GMM += rgb.Green * Weight2
               BMM += rgb.Blue * Weight2
               If Weight1 < m_RgbEps Then
                  Weight1 = 0
                  Exit For
               End If
            Next
         End If
         ' Weight2 becomes the total covered opacity. Dividing by it turns the weighted sums into
         ' an average color; in the example above, 0.5·R1 + 0.25·R2 is divided by 0.75. The
         ' division is skipped at 0 coverage, which avoids dividing by zero, and at full coverage,
         ' where it would change nothing.
         Weight2 = 1 - Weight1
         If Weight1 > 0 AndAlso Weight1 < 1 Then
            RMM /= Weight2
            GMM /= Weight2
            BMM /= Weight2
         End If

         ' CByte raises an overflow for values outside 0..255, so each channel is clamped first.
         If RMM < 0 Then RMM = 0
         If RMM > 255 Then RMM = 255
         If GMM < 0 Then GMM = 0
         If GMM > 255 Then GMM = 255
         If BMM < 0 Then BMM = 0
         If BMM > 255 Then BMM = 255
         ImageRGB.Red = CByte(RMM)
         ImageRGB.Green = CByte(GMM)
         ImageRGB.Blue = CByte(BMM)
         ImageRGB.Alpha = 255 * Weight2
      Else
         ' When the image is not computed on the fly, only the chosen point is marked, and its
         ' Dwell is left unchanged.
         PtArr(jdx).TrapCount = TrappedCount
         PtArr(jdx).TrapDwell = PtArr(jdx).Dwell
      End If
      Return jdx
   End Function

#End Region

   ''' <summary>
   ''' Exposes this orbit trap as a node in the properties editor tree.
   ''' </summary>
   Friend Class OrbitTrapEditorNode
      Implements IPropertiesEditorNode

      Private m_Fractal As Fractal
      Private m_OrbitTrap As OrbitTrap

      Public Sub New(ByVal f As Fractal)
         m_Fractal = f
         m_OrbitTrap = m_Fractal.OrbitTrap
      End Sub
      Private Function IPropertiesEditorNode_Children() As IPropertiesEditorNode() _
         Implements IPropertiesEditorNode.Children
         Dim result As New ArrayList
         ' The child order here sets the order shown in the editor. The controller editor is
         ' listed only in ActivateControllers mode.
         result.Add(New OrbitTrapArray.OrbitTrapArrayEditorNode(m_Fractal, m_OrbitTrap.OrbitTrapArray, False))
         result.Add(New TransformationArray.TransformationArrayEditorNode(
            m_Fractal, m_OrbitTrap.OrbitTrapArray.TransformationArray1, "Transformation 1"))
         result.Add(New Transformation.TransformationEditorNode(
            m_Fractal, m_OrbitTrap.OrbitTrapArray.SymmetryTransformation,
            "Symmetry Transformation"))
         result.Add(New TransformationArray.TransformationArrayEditorNode(
            m_Fractal, m_OrbitTrap.OrbitTrapArray.TransformationArray2,
            "Transformation 2"))
         If m_Fractal.OrbitTrapProcessing =
            Fractal.ProcessingMode.ActivateControllers Then
            result.Add(New OrbitTrapControllerArray.OrbitTrapControllerArrayEditorNode(
               m_Fractal, m_OrbitTrap))
         End If
         Return CommonTools.EditorNodeArray(result)
      End Function
      Private Function IPropertiesEditorNode_CreateEditor(
         ByVal container As IPropertiesEditorContainer) As IPropertiesEditor _
         Implements IPropertiesEditorNode.CreateEditor
         ' The editor edits the shared OrbitTrap object in place, not a copy.
         Return New OrbitTrapEditor(container, IPropertiesEditorNode_Label(), m_OrbitTrap)
      End Function
      Private Function IPropertiesEditorNode_Label() As String _
         Implements IPropertiesEditorNode.Label
         Return "Orbit Trap"
      End Function
      Public Function IsInstructionsEditor() As Boolean _
         Implements IPropertiesEditorNode.IsInstructionsEditor
         Return False
      End Function
      Public Function HelpPath() As String _
         Implements IPropertiesEditorNode.HelpPath
         Return "proppage\ot.htm"
      End Function
      Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) _
         Implements IPropertiesEditorNode.ReleaseEditor
         ' The node created the editor's control through CreateEditor, and this releases it.
         editor.Control.Dispose()
      End Sub
   End Class

#Region " Private Instance Constants "

   Private Const Default_PerformOrbitOpacityProcessing As Boolean = False
   Private Const Default_Directive As TrapDirective = TrapDirective.TrapFirstPoint
   Private Const Default_MatchCriteria As MatchCriteriaMap =
      MatchCriteriaMap.TrapPointWithSmallestIndex
   Private Const Default_BlendMatchingPoints As Boolean = False
   Private Const Default_DwellPattern As DwellPatternMap = DwellPatternMap.P1
   Private Const Default_PatternN As Integer = 4
   Private Const Default_PatternRotate As Integer = 0
   ''' <summary>
   ''' With the other pattern defaults, P1 and N = 4, this gives the pattern [4,3,2,1].
   ''' </summary>
   Private Const Default_ReversePattern As Boolean = True
   Private Const Default_MaxTrapCount As Integer = 8
   Private Const Default_MaxTrapDelta As Integer = 8
   Private Const Default_MaxTrapIndex As Integer = 8

#End Region

End Class

End Namespace
