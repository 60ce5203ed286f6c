Imports MiveNex.Geometry
Imports MiveNex.Utilities.XMLTools

''' <summary>
''' The LinkDemand is checked when a caller is linked against this class, and it requires the
''' immediate caller to be signed with the strong name whose public key is given here.
''' </summary>
<System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.LinkDemand, PublicKey:="002400000480000094000000060200000024000052534131000400000100010055CAFD11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")> _
Public Class GradientController
  Implements ICloneable

#Region " Private  Constant/Variables "

  ' Constants
  Public Const ColorTableSize As Integer = 8000                  ' elements in gradient table
  ''' <summary>
  ''' Gap left between the end of one colour band and the start of the next, so that two points
  ''' never share an x and the colour steps within this width.
  ''' </summary>
  Public Const ControlPointEpsilon As Single = 0.000001          ' threshold to separate adjacent points
  Private Const Default_Type As ControllerType = ControllerType.RGB
  Private Const Default_Cyclic As Boolean = True
  Private Const Default_Smooth As Boolean = False
  Private Const Default_Smoothing As Single = 0.3
  Private Const Default_Rotation As Single = 0.0
  Private Const Default_DescriptorEnabled As Boolean = False

  ' Variables
  Private m_Type As ControllerType = Default_Type
  Private m_Cyclic As Boolean = Default_Cyclic
  Private m_Smooth As Boolean = Default_Smooth
  Private m_Smoothing As Single = Default_Smoothing
  Private m_Rotation As Single = Default_Rotation
  Private m_DescriptorEnabled As Boolean = Default_DescriptorEnabled
  ''' <summary>
  ''' The descriptor holds a reference back to this controller, so it is created per instance and
  ''' never shared between controllers.
  ''' </summary>
  Private m_Descriptor As New GradientDescriptor(Me)
  Private m_ControlPointCount As Integer
  ''' <summary>
  ''' Always holds m_ControlPointCount + 1 elements, sorted by X over the first
  ''' m_ControlPointCount, with the last slot holding m_Shadow. Every method that resizes the
  ''' array must put the shadow back in that slot.
  ''' </summary>
  Private m_ControlPoint() As GradientPoint
  ''' <summary>
  ''' Derived from control point 0 by ResetShadowPoint. The last segment interpolates toward it,
  ''' so it must be reset whenever point 0 changes.
  ''' </summary>
  Private m_Shadow As GradientPoint
  ''' <summary>
  ''' One Bezier array per colour channel (0..2). An Opacity controller uses only channel 0.
  ''' </summary>
  Private m_Bezier(2)() As GradientBezier

#End Region ' Private  Constant/Variables 

#Region " Constructors "

  Public Sub New()
    ClearControlPoints()
  End Sub

  Public Sub New(ByVal type As ControllerType)
    ClearControlPoints()
    m_Type = type
  End Sub
#End Region

#Region " Public  XML Input/Output "

  Public Const ElementName As String = "GradientController"

  ''' <summary>
  ''' Loads only when the reader is on a GradientController element; otherwise this controller is
  ''' left unchanged.
  ''' </summary>
  Friend Sub Load(ByVal xtr As XmlTextReaderEx)

    If xtr.IsElement(ElementName) Then
      ' Type must be read before any GradientPoint, because each point is loaded using the Type
      ' property.
      m_Type = xtr.LoadAttribute("Type", GetType(ControllerType), Default_Type)
      m_Cyclic = xtr.LoadAttribute("Cyclic", Default_Cyclic)
      m_Smooth = xtr.LoadAttribute("Smooth", Default_Smooth)
      ' Smoothing is read only when Smooth is set; otherwise the current m_Smoothing is kept.
      If m_Smooth Then
        m_Smoothing = xtr.LoadAttribute("Smoothing", Default_Smoothing)
      End If
      m_Rotation = xtr.LoadAttribute("Rotation", Default_Rotation)
      m_DescriptorEnabled = xtr.LoadAttribute("DescriptorEnabled", Default_DescriptorEnabled)
      ' The reader is advanced to the descriptor element before it is loaded.
      If m_DescriptorEnabled Then
        xtr.Read()
        m_Descriptor.Load(xtr)
      End If
      ' read to element end: make sure we can skip control points by looking for an EndElement 
      ' token before calling "Read". If we simply use IsEmptyElement, we'll skip if this isn't a
      ' single line XML empty element, such as the one in "<x></x>"
      Dim solo As New ArrayList
      If Not xtr.IsEmptyElement Then
        While xtr.Read()
          If xtr.IsElement("GradientPoint") Then
            Dim newPoint As New GradientPoint
            newPoint.Load(xtr, Type)
            solo.Add(newPoint)
          ElseIf xtr.IsEndElement() Then
            Exit While
          Else
            ' Any child other than a GradientPoint or the closing tag aborts the load. By then
            ' the attributes above have already been applied.
            Throw New Exception("bad file format")
          End If
        End While
      End If
      ' Points may appear in any order in the file, because ResetControlPoints sorts them and
      ' rebuilds the shadow.
      ResetControlPoints(solo.Count, CType(solo.ToArray(GetType(GradientPoint)), GradientPoint()))
    End If
  End Sub

  Friend Sub Save(ByVal xtw As XmlTextWriterEx)
    Dim index As Integer
    xtw.WriteStartElement(ElementName)
    With xtw
      .SaveAttribute("Type", m_Type.ToString, ControllerType.RGB.ToString)
      .SaveAttribute("Cyclic", m_Cyclic, Default_Cyclic)
      .SaveAttribute("Smooth", m_Smooth, Default_Smooth)
      ' Smoothing is written even when Smooth is off, but Load reads it back only when Smooth is
      ' on.
      .SaveAttribute("Smoothing", m_Smoothing, Default_Smoothing)
      .SaveAttribute("Rotation", m_Rotation, Default_Rotation)
      .SaveAttribute("DescriptorEnabled", m_DescriptorEnabled, Default_DescriptorEnabled)
      ' The descriptor is written only while enabled. After any manual edit, only the raw
      ' control points are saved.
      If (m_DescriptorEnabled) Then
        m_Descriptor.Save(xtw)
      End If
      ' The shadow slot is not written; it is rebuilt from point 0 when the file is loaded.
      For index = 0 To m_ControlPointCount - 1
        m_ControlPoint(index).Save(xtw, m_Type)
      Next
    End With
    xtw.WriteEndElement()
  End Sub

#End Region ' Public  XML Input/Output 

#Region " Clone "

  '
  ' Clone this object by creating a copy of the current object
  '
  ' out: a cloned object
  Public Function Clone() As GradientController
    ' The new controller starts with an empty point array, and Copy then overwrites every stored
    ' setting.
    Dim newObject = New GradientController
    newObject.Copy(Me)
    Return newObject
  End Function

  Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
    Return Clone()
  End Function

#End Region ' Clone 

#Region " Equals "

  '
  ' Test this object as being "Equal" to another by comparing properties 
  '
  ' in: grc - the controller to compare with this one
  '
  ' out: True if the object properties are equal, False otherwise
  Public Overloads Function Equals(ByVal grc As GradientController) As Boolean
    With Me
      If m_Type <> grc.m_Type Then Return False
      If m_Cyclic <> grc.m_Cyclic Then Return False
      If m_Smooth <> grc.m_Smooth Then Return False
      If m_Smoothing <> grc.m_Smoothing Then Return False
      If m_Rotation <> grc.m_Rotation Then Return False
      If m_DescriptorEnabled <> grc.m_DescriptorEnabled Then Return False
      If m_ControlPointCount <> grc.m_ControlPointCount Then Return False
    End With
    ' The descriptor takes part in equality only while it is enabled.
    If m_DescriptorEnabled Then
      If Not m_Descriptor.Equals(grc.m_Descriptor) Then Return False
    End If
    For descriptorIndex As Integer = 0 To m_ControlPointCount
      With m_ControlPoint(descriptorIndex)
        If Not .Equals(grc.m_ControlPoint(descriptorIndex)) Then Return False
      End With
    Next
    Return True
  End Function

#End Region ' Equals 

#Region " Public Types, Events, Properties "


  '
  ' Types of gradient controllers
  '
  Public Enum ControllerType As Integer
    RGB = 0       ' R, G, B components (also Drawing.Color)
    Opacity = 1   ' opacity
  End Enum

  '
  ' Delegates for events below
  '
  Public Delegate Sub ControllerAdjustmentEventHandler()

  '
  ' Events (update completed notification)
  '
  Public Event ControllerAdjustment As ControllerAdjustmentEventHandler
  '
  ' Gradient controller type (RGB/Opacity)
  '
  Public Property Type() As ControllerType
    Get
      Return m_Type
    End Get
    Set(ByVal value As ControllerType)
      m_Type = value
    End Set
  End Property

  '
  ' Smoothing value (0 <= smoothing <= 1) - which affects Bezier interpolation of smooth
  ' gradient lines
  '
  Public Property Smoothing() As Single
    Get
      Return m_Smoothing
    End Get
    Set(ByVal value As Single)
      ' Values outside 0..1 are ignored, and the previous value is kept.
      If value >= 0 AndAlso value <= 1.0 Then
        m_Smoothing = value
      End If
    End Set
  End Property

  '
  ' True if gradient is cyclic, i.e. repeats n-times in the range (0,1)
  '
  Public Property Cyclic() As Boolean
    Get
      Return m_Cyclic
    End Get
    Set(ByVal value As Boolean)
      m_Cyclic = value
    End Set
  End Property

  '
  ' True if smoothed curve, False otherwise
  '
  Public Property Smooth() As Boolean
    Get
      Return m_Smooth
    End Get
    Set(ByVal value As Boolean)
      m_Smooth = value
    End Set
  End Property

  '
  ' Angle to rotate points around (0,1) (used for cyclic patterns)
  '
  Public Property Rotation() As Single
    Get
      Return m_Rotation
    End Get
    Set(ByVal value As Single)
      ' Values outside -1..1 are ignored. Setting this only stores the value:
      ' RotateControlPoints moves points by the difference from this stored value.
      If value >= -1.0 AndAlso value <= 1.0 Then
        m_Rotation = value
      End If
    End Set
  End Property

  '
  ' True if gradient descriptor is enabled, False otherwise
  '
  ReadOnly Property DescriptorEnabled() As Boolean
    Get
      Return m_DescriptorEnabled
    End Get
  End Property

  '
  ' The gradient descriptor that created fractal points (or that can be used to 
  ' create control points)
  '
  ReadOnly Property Descriptor() As GradientDescriptor
    Get
      Return m_Descriptor
    End Get
  End Property

  '
  ' Number of control points in the controller
  '
  ReadOnly Property ControlPointCount() As Integer
    Get
      Return m_ControlPointCount
    End Get
  End Property

  '
  ' Access to a control point by index (0 <= index < ControlPointCount)
  '
  ' in: index - the index of the control point (0 is leftmost)
  '
  ' out: a reference to a ControlPoint object for this index or Nothing 
  '      if index is out of bounds
  <Runtime.CompilerServices.IndexerName("ControlPoint")> _
  Default ReadOnly Property Point(ByVal index As Integer) As GradientPoint
    Get
      ' The shadow slot at index m_ControlPointCount cannot be reached through this property.
      If index >= 0 AndAlso index < m_ControlPointCount Then
        Return m_ControlPoint(index)
      Else
        Return Nothing
      End If
    End Get
  End Property

#End Region ' Public Types, Events, Properties 

#Region " Public Methods "

  '
  ' Copy the properties of the specified GradientController.
  ' Overwrites current object.
  '
  ' in: controller - the object to copy the properties from
  '
  Public Sub Copy(ByVal controller As GradientController)
    ' Type is set first so the copied state matches the source type before the points are
    ' copied.
    m_Type = controller.Type

    m_DescriptorEnabled = controller.DescriptorEnabled
    m_Descriptor.Copy(controller.Descriptor)
    m_ControlPointCount = controller.ControlPointCount
    ' One extra slot is allocated for this controller's own shadow point.
    ReDim m_ControlPoint(m_ControlPointCount)
    For index As Integer = 0 To m_ControlPointCount - 1
      m_ControlPoint(index) = controller.Point(index).Clone()
    Next
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    ' These go through the property setters, so out-of-range Rotation or Smoothing values are
    ' dropped and the current values kept.
    Rotation = controller.Rotation
    Smoothing = controller.Smoothing
    Smooth = controller.Smooth
    Cyclic = controller.Cyclic
    ' The points are sorted before the shadow is rebuilt, because the shadow is taken from
    ' whichever point ends up at index 0.
    SortControlPoints()
    ResetShadowPoint()
  End Sub

  '
  ' Set the control points for this gradient
  '
  ' in: count - the number of control points
  '     x() - the x values for the control points; x(0) is always 0, x(count-1) is always 399
  '     color() - the color palette indexed by x()
  '
  ' notes: x() and color() must have "count" elements
  '
  Public Sub SetControlPoints(ByVal count As Integer, ByVal x() As Integer, ByVal color() As Color)
    Dim index As Integer
    ' The x values are on a 0..399 scale: 399 maps to 1.0 and 200 maps to about 0.501.
    m_ControlPointCount = count
    ReDim m_ControlPoint(m_ControlPointCount)
    For index = 0 To m_ControlPointCount - 1
      ' control points range in (0,1)
      m_ControlPoint(index) = New GradientPoint(x(index) / 399.0F, ColorHSL.FromColor(color(index)))
    Next
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    SortControlPoints()
    ResetShadowPoint()
    ' Points set directly no longer match the descriptor, so it is disabled.
    EnableDescriptor(False)
  End Sub

  '
  ' Reset the control points to the given gradient points
  '
  ' in: count - the number of control points
  '     gradientPoint - the control points to set
  '
  Private Sub ResetControlPoints(ByVal count As Integer, ByVal gradientPoint() As GradientPoint)
    ' gradientPoint must hold at least count elements for Array.Copy.
    m_ControlPointCount = count
    ReDim m_ControlPoint(m_ControlPointCount)
    Array.Copy(gradientPoint, m_ControlPoint, count)
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    SortControlPoints()
    ResetShadowPoint()
  End Sub

  '
  ' Set gradient control points for a linear gradient (no highlight)
  '
  Public Sub GenerateLinearPoints()
    Dim j As Integer
    Dim position As Single
    Dim cInc As Single
    Dim controlIndex As Integer
    ' One point per descriptor colour at the start of its band. For example, 4 colours give 0,
    ' 0.25, 0.5 and 0.75, and the last band blends toward the shadow point.
    m_ControlPointCount = m_Descriptor.Count
    ReDim m_ControlPoint(m_ControlPointCount)
    cInc = 1.0F / m_Descriptor.Count
    For j = 0 To m_Descriptor.Count - 1
      position = j * cInc
      controlIndex = j
      m_ControlPoint(controlIndex) = GP(position)
      m_ControlPoint(controlIndex).SetColor(m_Descriptor.AdjustedColor(j))
    Next
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    SortControlPoints()
    ResetShadowPoint()
    EnableDescriptor(True)
    ' The points are generated unrotated, so the stored rotation is reapplied after the shadow
    ' is reset.
    ApplyRotation()
    RaiseEvent ControllerAdjustment()
  End Sub

  '
  ' Set gradient control points for a square gradient (no highlight)
  '
  ' notes: uses ControlPointEpsilon to separate adjacent points
  '
  Public Sub GenerateSquarePoints()
    Dim j As Integer
    Dim k As Integer
    Dim c As Color
    Dim position0 As Single
    Dim position1 As Single
    Dim cInc As Single
    Dim eps As Single
    ' Two points per colour, both with the same colour, so each band is flat. For 4 colours,
    ' band 0 spans 0 to 0.25 - eps, and the colour jumps to the next colour within eps.
    m_ControlPointCount = m_Descriptor.Count * 2
    ReDim m_ControlPoint(m_ControlPointCount)
    cInc = 1.0F / m_Descriptor.Count
    eps = ControlPointEpsilon
    For j = 0 To m_Descriptor.Count - 1
      k = j * 2
      position0 = j * cInc
      position1 = (j + 1) * cInc
      c = m_Descriptor.AdjustedColor(j)
      m_ControlPoint(k + 0) = GP(position0)
      m_ControlPoint(k + 1) = GP(position1 - eps)
      m_ControlPoint(k + 0).SetColor(c)
      m_ControlPoint(k + 1).SetColor(c)
    Next
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    SortControlPoints()
    ResetShadowPoint()
    EnableDescriptor(True)
    ApplyRotation()
    RaiseEvent ControllerAdjustment()
  End Sub

  '
  ' Set gradient control points for a ramp (up or down, optional highlight)
  '
  ' notes: uses ControlPointEpsilon to separate adjacent points
  '
  Public Sub GenerateRampPoints(ByVal rampDown As Boolean)
    Dim j As Integer
    Dim k As Integer
    Dim c As Color
    Dim position As Single
    Dim position0 As Single
    Dim cInc As Single
    Dim width As Single
    Dim eps As Single
    Dim minEps As Single
    Dim maxEps As Single
    Dim hue As Single
    Dim sat As Single
    Dim lit As Single
    Dim ctSize As Integer
    Dim highlight As Boolean
    Dim power As Single
    ' initialize working data
    ctSize = 2
    ' Two points per band (start and end), plus one highlight point when Highlight is set.
    highlight = m_Descriptor.Highlight
    If highlight Then
      ctSize += 1
    End If
    ' initialize array of control points
    m_ControlPointCount = m_Descriptor.Count * ctSize
    ReDim m_ControlPoint(m_ControlPointCount)
    ' initialize parameters to build ramp up (square) gradients
    power = m_Descriptor.HighlightPower / 100.0F
    With m_Descriptor
      hue = .ShadowHueAdjustment
      sat = .ShadowSaturationAdjustment / 100.0F
      lit = .ShadowLightnessAdjustment / 100.0F
    End With
    cInc = 1.0F / m_Descriptor.Count

    eps = ControlPointEpsilon
    ' The highlight width is a percentage of one band. For example, 4 colours and HighlightWidth
    ' 20 give 0.25 * 0.2 = 0.05.
    width = cInc * m_Descriptor.HighlightWidth / 100.0F
    minEps = eps
    ' Clamping between eps and cInc - 2*eps keeps the highlight point strictly inside the band
    ' and apart from both band ends.
    maxEps = cInc - (2 * eps)
    If highlight Then
      If width < minEps Then
        width = minEps
      End If
      If width > maxEps Then
        width = maxEps
      End If
    End If
    ' initialize points
    For j = 0 To m_Descriptor.Count - 1
      k = j * ctSize
      position = j * cInc
      position0 = (j + 1) * cInc
      c = m_Descriptor.AdjustedColor(j)
      ' Ramp down has the highlight (power) at the band start and the shadow-adjusted colour at
      ' the end; ramp up mirrors this.
      If rampDown Then
        If highlight Then
          m_ControlPoint(k + 0) = GP(position)
          m_ControlPoint(k + 1) = GP(position + width)
          m_ControlPoint(k + 2) = GP(position0 - eps)
          m_ControlPoint(k + 0).SetColor(c, power)
          m_ControlPoint(k + 1).SetColor(c)
          m_ControlPoint(k + 2).SetColor(c, hue, sat, lit)
        Else
          m_ControlPoint(k + 0) = GP(position)
          m_ControlPoint(k + 1) = GP(position0 - eps)
          m_ControlPoint(k + 0).SetColor(c)
          m_ControlPoint(k + 1).SetColor(c, hue, sat, lit)
        End If
      Else
        If highlight Then
          m_ControlPoint(k + 0) = GP(position)
          m_ControlPoint(k + 1) = GP(position0 - eps - width)
          m_ControlPoint(k + 2) = GP(position0 - eps)
          m_ControlPoint(k + 0).SetColor(c, hue, sat, lit)
          m_ControlPoint(k + 1).SetColor(c)
          m_ControlPoint(k + 2).SetColor(c, power)
        Else
          m_ControlPoint(k + 0) = GP(position)
          m_ControlPoint(k + 1) = GP(position0 - eps)
          m_ControlPoint(k + 0).SetColor(c, hue, sat, lit)
          m_ControlPoint(k + 1).SetColor(c)
        End If
      End If
    Next
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    SortControlPoints()
    ResetShadowPoint()
    EnableDescriptor(True)
    ApplyRotation()
    RaiseEvent ControllerAdjustment()
  End Sub

  '
  ' Set gradient control points for a peak (triangle)
  '
  ' in: peakUp - set peak up, if True, peak down if False
  '
  ' notes: uses ControlPointEpsilon to separate adjacent points
  '      : center point may be centered on reflection point (or not)
  '
  Public Sub GeneratePeakPoints(ByVal peakUp As Boolean)
    Dim j As Integer
    Dim k As Integer
    Dim c As Color
    Dim position0 As Single
    Dim position1 As Single
    Dim position2 As Single
    Dim position0b As Single
    Dim position1M As Single
    Dim position2M As Single
    Dim center As Single
    Dim width As Single
    Dim cInc As Single
    Dim hue As Single
    Dim sat As Single
    Dim lit As Single
    Dim eps As Single
    Dim minEps As Single
    Dim maxEps As Single
    Dim widthK As Single
    Dim widthJ As Single
    Dim halfK As Single
    Dim halfJ As Single
    Dim peakOffset As Single
    Dim leadWidth As Single
    Dim trailWidth As Single
    Dim segmentStart As Single
    Dim segmentPeak As Single
    Dim segmentEnd As Single
    Dim ctSize As Integer
    Dim highlight As Boolean
    Dim power As Single
    Dim offset As Boolean
    ' initialize working data
    ctSize = 3
    ' Three points per band (start, peak, end), plus lead and trail highlight points when
    ' Highlight is set.
    highlight = m_Descriptor.Highlight
    If highlight Then
      ctSize += 2
    End If
    ' initialize array of control points
    m_ControlPointCount = m_Descriptor.Count * ctSize
    ReDim m_ControlPoint(m_ControlPointCount)
    ' initialize parameters to build ramp up (square) gradients
    center = m_Descriptor.CenterLocation / 100.0F
    power = m_Descriptor.HighlightPower / 100.0F
    With m_Descriptor
      hue = .ShadowHueAdjustment
      sat = .ShadowSaturationAdjustment / 100.0F
      lit = .ShadowLightnessAdjustment / 100.0F
    End With
    cInc = 1.0F / m_Descriptor.Count
    eps = ControlPointEpsilon
    ' position1M..position2 bound the peak in even bands, and position2M..position1 bound it in
    ' reflected bands. Without a highlight, both ranges are eps..cInc - 2*eps.
    position1M = eps
    position2M = position1M
    position2 = cInc - (2 * eps)
    position1 = position2
    width = cInc * m_Descriptor.HighlightWidth / 100.0F
    minEps = eps
    maxEps = cInc - (3 * eps)
    offset = False
    If highlight Then
      If width < minEps Then
        width = minEps
      End If
      If width > maxEps Then
        width = maxEps
      End If
      ' The highlight width is split around the peak in proportion to center. For example, width
      ' 0.1 with center 0.25 gives 0.025 before the peak and 0.075 after it.
      widthK = width * center
      widthJ = width - widthK
      ' Reflected bands swap the lead and trail widths so that their highlight mirrors the one
      ' in the preceding band.
      If m_Descriptor.CenterReflection Then
        halfK = widthJ
        halfJ = widthK
      Else
        halfK = widthK
        halfJ = widthJ
      End If
      position1M += widthK
      position2 -= widthJ
      position2M += halfK
      position1 -= halfJ
    End If
    ' With reflection, odd bands place the peak at cInc - offset. For example, 0.125 becomes
    ' 0.375 when cInc is 0.5.
    If m_Descriptor.CenterReflection Then
      position0 = cInc * center
      position0b = cInc - position0
    Else
      position0 = cInc * center
      position0b = position0
    End If
    ' The peak is clamped so that the lead and trail highlight points stay inside the band and
    ' apart from its ends.
    If position0 < position1M Then
      position0 = position1M
    End If
    If position0 > position2 Then
      position0 = position2
    End If
    If position0b < position2M Then
      position0b = position2M
    End If
    If position0b > position1 Then
      position0b = position1
    End If
    ' initialize points
    For j = 0 To m_Descriptor.Count - 1
      ' Bands alternate, starting with band 0 unreflected. Without CenterReflection, both
      ' alternates hold the same values.
      If offset Then
        peakOffset = position0b
        leadWidth = halfK
        trailWidth = halfJ
      Else
        peakOffset = position0
        leadWidth = widthK
        trailWidth = widthJ
      End If
      offset = Not offset
      k = j * ctSize
      segmentStart = j * cInc
      segmentPeak = segmentStart + peakOffset
      segmentEnd = (j + 1) * cInc
      c = m_Descriptor.AdjustedColor(j)
      If peakUp Then
        If highlight Then
          m_ControlPoint(k + 0) = GP(segmentStart)
          m_ControlPoint(k + 1) = GP(segmentPeak - leadWidth)
          m_ControlPoint(k + 2) = GP(segmentPeak)
          m_ControlPoint(k + 3) = GP(segmentPeak + trailWidth)
          m_ControlPoint(k + 4) = GP(segmentEnd - eps)
          m_ControlPoint(k + 0).SetColor(c, hue, sat, lit)
          m_ControlPoint(k + 1).SetColor(c)
          m_ControlPoint(k + 2).SetColor(c, power)
          m_ControlPoint(k + 3).SetColor(c)
          m_ControlPoint(k + 4).SetColor(c, hue, sat, lit)
        Else
          m_ControlPoint(k + 0) = GP(segmentStart)
          m_ControlPoint(k + 1) = GP(segmentPeak)
          m_ControlPoint(k + 2) = GP(segmentEnd - eps)
          m_ControlPoint(k + 0).SetColor(c, hue, sat, lit)
          m_ControlPoint(k + 1).SetColor(c)
          m_ControlPoint(k + 2).SetColor(c, hue, sat, lit)
        End If
      Else
        ' Peak down puts the highlight power at both band ends and the shadow-adjusted colour at
        ' the peak.
        If highlight Then
          m_ControlPoint(k + 0) = GP(segmentStart)
          m_ControlPoint(k + 1) = GP(segmentStart + leadWidth)
          m_ControlPoint(k + 2) = GP(segmentPeak)
          m_ControlPoint(k + 3) = GP(segmentEnd - eps - trailWidth)
          m_ControlPoint(k + 4) = GP(segmentEnd - eps)
          m_ControlPoint(k + 0).SetColor(c, power)
          m_ControlPoint(k + 1).SetColor(c)
          m_ControlPoint(k + 2).SetColor(c, hue, sat, lit)
          m_ControlPoint(k + 3).SetColor(c)
          m_ControlPoint(k + 4).SetColor(c, power)
        Else
          m_ControlPoint(k + 0) = GP(segmentStart)
          m_ControlPoint(k + 1) = GP(segmentPeak)
          m_ControlPoint(k + 2) = GP(segmentEnd - eps)
          m_ControlPoint(k + 0).SetColor(c)
          m_ControlPoint(k + 1).SetColor(c, hue, sat, lit)
          m_ControlPoint(k + 2).SetColor(c)
        End If
      End If
    Next
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    SortControlPoints()
    ResetShadowPoint()
    EnableDescriptor(True)
    ApplyRotation()
    RaiseEvent ControllerAdjustment()
  End Sub

  '
  ' Reverse the position of the control points (reflection)
  '
  Public Sub ReversePoints()
    Dim index As Integer
    For index = 0 To m_ControlPointCount - 1
      Dim controlPoint = m_ControlPoint(index)
      ' Mirrors each point about 0.5 (0.2 becomes 0.8), which reverses the order, so a sort
      ' follows.
      controlPoint.X = 1.0 - controlPoint.X
    Next
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    SortControlPoints()
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Convert ControlPoint colors to grayscale
  '
  Public Sub ConvertToGrayscale()
    Dim index As Integer
    For index = 0 To m_ControlPointCount - 1
      Dim controlPoint = m_ControlPoint(index)
      controlPoint.ConvertToGrayscale()
    Next
    ' X values are unchanged, so no sort is needed; the shadow is rebuilt because point 0's
    ' colour changed.
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Utility function to create a GradientPoint at the given x
  '
  Private Function GP(ByVal x As Single) As _
      GradientPoint
    Return New GradientPoint(x)
  End Function

  '
  ' Add a control point at the given "x" value
  '
  ' in: x - coordinate for the control point (0..1)
  '     yR - the red component or hue(normalized)
  '     yG - the green component or saturation(normalized)
  '     yB - the blue component or luminance(normalized)
  '
  ' out: index of the inserted control point
  '
  ' notes: if x falls outside (0..1) the value is clamped
  '
  Public Function AddControlPoint(ByVal x As Single, ByVal yR As Single, _
     ByVal yG As Single, ByVal yB As Single) As Integer
    Dim newPos As Integer
    If x < 0 Then
      x = 0.0
    End If
    If x > 1.0 Then
      x = 1.0
    End If
    ' Grows the array by one so the shadow slot can shift up along with the points.
    ReDim Preserve m_ControlPoint(m_ControlPointCount + 1)
    ' The scan starts at the shadow slot and shifts up every entry whose X is not below x. For
    ' example, with points at 0 and 0.5, adding 0.3 moves the shadow to 3 and 0.5 to 2, and
    ' inserts at 1.
    For newPos = m_ControlPointCount To 0 Step -1
      If m_ControlPoint(newPos).X < x Then
        Exit For
      End If
      m_ControlPoint(newPos + 1) = m_ControlPoint(newPos)
    Next newPos
    newPos += 1
    m_ControlPoint(newPos) = New GradientPoint(x, yR, yG, yB)
    m_ControlPointCount += 1
    ' A new first point changes what the shadow is derived from.
    If newPos = 0 Then
      ResetShadowPoint()
    End If
    AddControlPoint = newPos
    EnableDescriptor(False)
  End Function

  '
  ' Delete a control point at a specified index
  '
  ' in: index - the index of the control point (0 <= index < ControlPointCount)
  '
  Public Sub DeleteControlPoint(ByVal index As Integer)
    If IsValidPos(index) Then
      ' The loop runs through the shadow slot so the shadow moves down with the other points;
      ' the ReDim then drops the freed last element.
      For j As Integer = index + 1 To m_ControlPointCount
        m_ControlPoint(j - 1) = m_ControlPoint(j)
      Next j
      m_ControlPointCount -= 1
      ReDim Preserve m_ControlPoint(m_ControlPointCount)
      If index = 0 Then
        ResetShadowPoint()
      End If
      EnableDescriptor(False)
    End If
  End Sub

  '
  ' Delete control points that were selected
  '
  Public Sub DeleteSelectedControlPoints()
    Dim index As Integer
    Dim segbCount As Integer

    ' The loop includes the shadow slot so that, when it is kept, it ends up last. Subtracting
    ' one from the kept count leaves it outside the control point count.
    For index = 0 To m_ControlPointCount
      If Not (m_ControlPoint(index).IsSelected) Then
        m_ControlPoint(segbCount) = m_ControlPoint(index)
        segbCount += 1
      End If
    Next

    m_ControlPointCount = segbCount - 1
    ReDim Preserve m_ControlPoint(m_ControlPointCount)
    ResetShadowPoint()
    EnableDescriptor(False)

  End Sub

  '
  ' Delete all control points
  '
  Public Sub ClearControlPoints()
    ' A new shadow point is created here; an empty controller still holds it in slot 0.
    m_Shadow = New GradientPoint(1.0, 0.0, 0.0, 0.0)
    m_ControlPointCount = 0
    ReDim m_ControlPoint(m_ControlPointCount)
    m_ControlPoint(m_ControlPointCount) = m_Shadow
    EnableDescriptor(False)
  End Sub

  '
  ' Adjust control points so that they are arranged evenly
  '
  Public Sub ArrangeControlPoints()
    Dim j As Integer
    Dim dx As Single
    ' Spacing is 1/count. For example, 4 points go to 0, 0.25, 0.5 and 0.75, keeping their
    ' current order.
    dx = 1.0F / m_ControlPointCount
    For j = 0 To m_ControlPointCount - 1
      m_ControlPoint(j).X = dx * j
    Next j
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Count selected control points
  '
  Public Function SelectedControlPointCount() As Integer
    Dim count As Integer
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        If .IsSelected Then
          count += 1
        End If
      End With
    Next
    Return count
  End Function

  '
  ' Set reference positions for control points (used to restore their values when using
  ' "delta" caused by mouse movement)
  '
  Public Sub SetReferencePoints()
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        If .IsSelected Then
          ' Only selected points capture a reference, so only they can be moved relative to it
          ' later.
          .CopyToRef()
        End If
      End With
    Next
  End Sub

  '
  ' Adjust the values of selected control points
  '
  ' in: colorIndex - position of color value to adjust (red/hue, green/saturation, bluelum)
  '     xDelta - delta offset for x coordinate of selected control points
  '     yDelta - delta offset for y coordinate of selected control points
  '     usereferencePoints - when true, use reference point to avoid dampening
  '
  ' notes: use after shift/ctrl + mouse movement
  '
  Public Sub AdjustSelectedControlPoints(ByVal colorIndex As Integer,
     ByVal xDelta As Single, ByVal yDelta As Single, Optional ByVal useReferencePoints As Boolean = False)
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        If .IsSelected Then
          .AddX(xDelta, useReferencePoints)
          .AddY(colorIndex, yDelta, useReferencePoints)
        End If
      End With
    Next
    ' Moving X can change the order, so the points are re-sorted before the shadow is taken from
    ' point 0.
    SortControlPoints()
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Adjust the x value of selected control points
  '
  ' in: xDelta - delta x (horizontal) mouse movement to add (positive moves to right )
  '     usereferencePoints - when true, use reference point to avoid dampening
  '
  Public Sub AdjustSelectedControlPointsX(ByVal xDelta As Single, Optional ByVal useReferencePoints As Boolean = False)
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        If .IsSelected Then
          .AddX(xDelta, useReferencePoints)
        End If
      End With
    Next
    SortControlPoints()
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Adjust the y value of selected control points
  '
  ' in: colorIndex - position of color value to adjust (red/hue, green/saturation, bluelum)
  '     yDelta - delta of y (vertical) mouse movement to add (0.01 is one pixel up, -0.01
  '              is one pixel down)
  '     usereferencePoints - when true, use reference point to avoid dampening
  '
  Public Sub AdjustSelectedControlPointsY(ByVal colorIndex As Integer, _
     ByVal yDelta As Single, Optional ByVal useReferencePoints As Boolean = False)
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        If .IsSelected Then
          .AddY(colorIndex, yDelta, useReferencePoints)
        End If
      End With
    Next
    ' Only Y changes here, so the order holds; the shadow is still rebuilt in case point 0 was
    ' adjusted.
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Adjust the rgb value of selected control points
  '
  ' in: colorDeltaR - delta red to add (-1..+1)
  '     colorDeltaG - delta green to add (-1..+1)
  '     colorDeltaB - delta blue to add (-1..+1)
  '
  Public Sub AdjustSelectedControlPointsRGB(ByVal colorDeltaR As Single, ByVal _
     colorDeltaG As Single, ByVal colorDeltaB As Single)
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        If .IsSelected Then
          .AddRGB(colorDeltaR, colorDeltaG, colorDeltaB)
        End If
      End With
    Next
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Adjust the hsl value of selected control points
  '
  ' in: colorDeltaH - delta hue to add (normalized)
  '     colorDeltaS - delta saturation to add (normalized)
  '     colorDeltaL - delta lightness to add (normalized)
  '
  Public Sub AdjustSelectedControlPointsHSL(ByVal colorDeltaH As Single, ByVal _
        colorDeltaS As Single, ByVal colorDeltaL As Single)
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        If .IsSelected Then
          .AddHSL(colorDeltaH, colorDeltaS, colorDeltaL)
        End If
      End With
    Next
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Set the color of selected control points
  '
  ' in: color - the new color value for the control point(s)
  '
  Public Sub SetSelectedControlPointsRGB(ByVal color As Color)
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        If .IsSelected Then
          .SetColor(color)
        End If
      End With
    Next
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Set the color of current control point
  '
  ' in: color - the new color value for the control point
  '
  Public Sub SetCurrentControlPointRGB(ByVal color As Color)
    ' A current control point must exist, because LookupCurrentControlPoint returns Nothing when
    ' none is marked.
    Dim currentPoint = LookupCurrentControlPoint()
    currentPoint.SetColor(color)
    ResetShadowPoint()
    EnableDescriptor(False)
  End Sub

  '
  ' Find the current control point, if any
  '
  Public Function LookupCurrentControlPoint() As GradientPoint
    For j As Integer = 0 To m_ControlPointCount - 1
      If m_ControlPoint(j).IsCurrent Then
        Return m_ControlPoint(j)
      End If
    Next
    Return Nothing
  End Function

  '
  ' Use arrow keys to move to a different control point
  '
  Public Sub MoveCurrentControlPoint(ByVal moveForward As Boolean)
    Dim index As Integer = -1
    Dim j As Integer
    For j = 0 To m_ControlPointCount - 1
      If m_ControlPoint(j).IsCurrent Then
        index = j
        Exit For
      End If
    Next
    If index < 0 Then
      Exit Sub
    End If
    ' This also clears IsCurrent, so exactly one point is current afterwards.
    ClearSelectedControlPoints()
    If moveForward Then
      index += 1
    Else
      index -= 1
    End If
    ' Moving past either end wraps around: forward from the last point goes to index 0.
    If index > m_ControlPointCount - 1 Then
      index = 0
    End If
    If index < 0 Then
      index = m_ControlPointCount - 1
    End If
    With m_ControlPoint(index)
      .IsSelected = True
      .IsCurrent = True
    End With
  End Sub

  '
  ' Clear current control point
  '
  Public Sub ClearCurrentControlPoint()
    Dim currentPoint = LookupCurrentControlPoint()
    If currentPoint IsNot Nothing Then
      currentPoint.IsCurrent = False
    End If
  End Sub

  '
  ' Clear the "selected" variable for each control point
  '
  Public Sub ClearSelectedControlPoints()
    For index As Integer = 0 To m_ControlPointCount - 1
      With m_ControlPoint(index)
        .IsSelected = False
        .IsCurrent = False
      End With
    Next
  End Sub

  '
  ' Select all control points (the first becomes current if none is)
  '
  Public Sub SelectAllControlPoints()
    ' The first point becomes current only when no point is current already.
    Dim noCurrent = LookupCurrentControlPoint() Is Nothing
    For index As Integer = 0 To m_ControlPointCount - 1
      m_ControlPoint(index).IsSelected = True
      If noCurrent Then
        m_ControlPoint(index).IsCurrent = True
        noCurrent = False
      End If
    Next
  End Sub

  '
  ' Toggle the selection state of all control points
  '
  Public Sub ToggleSelectAllControlPoints()
    Dim hasCurrent As Boolean = False
    ' The first point that is selected after the toggle becomes the new current point.
    ClearCurrentControlPoint()
    For index As Integer = 0 To (m_ControlPointCount - 1)
      m_ControlPoint(index).IsSelected = Not m_ControlPoint(index).IsSelected
      If Not hasCurrent AndAlso m_ControlPoint(index).IsSelected Then
        m_ControlPoint(index).IsCurrent = True
        hasCurrent = True
      End If
    Next
  End Sub

  '
  ' Rotate control points and compactify in the range (0,1)
  '
  Public Sub RotateControlPoints(ByVal xRotation As Single)
    Dim j As Integer
    Dim offset As Integer
    Dim deltaRotation As Single
    Dim zeroViolation As Single
    Dim zeroViolationOffset As Integer
    Dim rx As Single
    Dim cpTemp() As GradientPoint

    ' Out-of-range values are ignored without updating m_Rotation.
    If xRotation < -1.0 OrElse xRotation > 1.0 Then
      Exit Sub
    End If

    ' Rotation is applied as the change from the previous value, so repeated calls with the same
    ' value do not move the points again.
    deltaRotation = xRotation - m_Rotation
    m_Rotation = xRotation
    ' With no points, only the new rotation value is stored.
    If m_ControlPointCount = 0 Then
      Exit Sub
    End If

    zeroViolation = 2
    zeroViolationOffset = 0
    ' Each X wraps into 0..1. The smallest result marks the point that must become index 0.
    For j = 0 To m_ControlPointCount - 1
      rx = m_ControlPoint(j).X + deltaRotation
      While rx < 0
        rx += 1
      End While
      While rx > 1.0
        rx -= 1
      End While
      m_ControlPoint(j).X = rx
      If rx < zeroViolation Then
        zeroViolation = rx
        zeroViolationOffset = j
      End If
    Next j

    ' shift points 
    If zeroViolationOffset > 0 Then
      ' cpTemp needs the full array length, including the shadow slot, for CopyTo.
      ReDim cpTemp(m_ControlPointCount)
      m_ControlPoint.CopyTo(cpTemp, 0)
      offset = 0
      ' Wrapping preserves cyclic order, so rotating the array to start at the smallest X
      ' restores sorted order without a sort. For example, 0.5, 0.75, 0, 0.25 becomes 0, 0.25,
      ' 0.5, 0.75.
      For j = zeroViolationOffset To (m_ControlPointCount - 1)
        m_ControlPoint(offset) = cpTemp(j)
        offset += 1
      Next j
      For j = 0 To zeroViolationOffset - 1
        m_ControlPoint(offset) = cpTemp(j)
        offset += 1
      Next j
    End If

    ResetShadowPoint()
  End Sub

  Private Sub ApplyRotation()
    Dim rotVal As Single
    rotVal = m_Rotation
    ' The stored rotation is reset to zero so that the delta equals the full rotation for
    ' freshly generated, unrotated points.
    m_Rotation = 0
    RotateControlPoints(rotVal)
  End Sub

  '
  ' Create a fractal point from the given r.v. between 0 and 1
  '
  ' in: colorIndex - position of color value to adjust (red/hue, green/saturation, bluelum)
  '     x - a position between 0 and 1
  '
  ' notes: assumes X is in range (0, 1)
  '
  Public Function GeneratePoint(ByVal colorIndex As Integer, ByVal x As Single) As PointF
    If x < 0 Then
      x = 0.0
    End If
    If x > 1.0 Then
      x = 1.0
    End If
    ' With no points, the result is a constant y of 1 for any x.
    If m_ControlPointCount = 0 Then
      GeneratePoint.X = x
      GeneratePoint.Y = 1
    Else
      Dim j As Integer
      ' An exact match on a point's X returns its value without interpolating.
      For j = 0 To m_ControlPointCount - 1
        If m_ControlPoint(j).X = x Then
          Return New PointF(x, m_ControlPoint(j).Y(colorIndex))
        End If
        If m_ControlPoint(j).X > x Then
          Exit For
        End If
      Next j
      Dim indexLo As Integer = j - 1
      Dim indexHi As Integer = j
      ' When x lies before the first point, it falls in the wrap segment from the last point to
      ' the shadow, so x is shifted by 1 to match that segment.
      If indexLo < 0 Then
        indexLo = m_ControlPointCount - 1
        indexHi = m_ControlPointCount
        x += 1.0
      End If
      ' t is x's fraction of the segment. For example, points at 0.2 and 0.6 with x 0.3 give t =
      ' 0.25. When x is past the last point, indexHi is the shadow slot.
      Dim tTotal As Single = m_ControlPoint(indexHi).X - m_ControlPoint(indexLo).X
      Dim t As Single = (x - m_ControlPoint(indexLo).X) / tTotal
      ' PrepareToGeneratePoints must run after every change to the points, because m_Bezier is
      ' indexed by segment.
      If m_Smooth AndAlso m_ControlPointCount > 1 Then
        GeneratePoint = m_Bezier(colorIndex)(indexLo).BezierPoint(t)
      Else
        GeneratePoint = LinearPoint(colorIndex, indexLo, t)
      End If
      ' Results from the wrap segment can lie beyond 1, so they are shifted back into 0..1.
      If GeneratePoint.X > 1.0 Then
        GeneratePoint.X -= 1.0
      End If
    End If
  End Function

  '
  ' Compute a point on the line joining adjacent control points i, i+1
  '
  ' in: colorIndex - position of color value to adjust (red/hue, green/saturation, bluelum)
  '     index - the index of control point (1st point)
  '     r - parametric coordinate (0<=r<=1)
  '
  ' out: a point on the line joining p0 (index) and p1 (index + 1)
  '
  Private Function LinearPoint(ByVal colorIndex As Integer, ByVal index As Integer, _
     ByVal r As Single) As PointF
    Dim v As VectorF = ColorVector(colorIndex, index)
    LinearPoint.X = v.Tail.X + r * (v.Head.X - v.Tail.X)
    LinearPoint.Y = v.Tail.Y + r * (v.Head.Y - v.Tail.Y)
  End Function

  '
  ' Return color vector
  '
  ' in: colorIndex - position of color value (r, g, b or opacity)
  '     index - the index of control point (1st point)
  '
  ' out: the vector from control point index to index + 1 (x, color value)
  '
  Private Function ColorVector(ByVal colorIndex As Integer, ByVal index As Integer) As _
     VectorF
    Dim v0 As GradientPoint = m_ControlPoint(index)
    Dim v1 As GradientPoint = m_ControlPoint(index + 1)
    Dim t0 As Single
    Dim t1 As Single
    Dim colorValue As Single = v0(colorIndex)
    Dim nextColorValue As Single = v1(colorIndex)
    t0 = v0.X
    t1 = v1.X
    Dim v As _
        New VectorF(t0, colorValue, t1, nextColorValue)
    Return v
  End Function

  '
  ' Prepare for smoothing (generation of points including Bezier interpolations)
  '
  Friend Sub PrepareToGeneratePoints()
    ' Bezier segments are built only when smoothing is on and there are at least two points,
    ' matching the test in GeneratePoint.
    If m_Smooth AndAlso m_ControlPointCount > 1 Then
      If m_Type = ControllerType.Opacity Then
        PrepareToGeneratePoints(0)
      Else
        PrepareToGeneratePoints(0)
        PrepareToGeneratePoints(1)
        PrepareToGeneratePoints(2)
      End If
    End If
  End Sub

  '
  ' Prepare for BezierPoint by updating the bezier points for all colors
  '
  ' in: colorIndex - position of color value to adjust (red/hue, green/saturation, bluelum)
  '
  Private Sub PrepareToGeneratePoints(ByVal colorIndex As Integer)
    Dim j As Integer
    ' One segment per point; the last segment ends at the shadow slot.
    ReDim m_Bezier(colorIndex)(m_ControlPointCount - 1)
    For j = 0 To m_ControlPointCount - 1
      UpdateBezier(colorIndex, j)
    Next j
  End Sub

  '
  ' Update "smoothing" control points as a Bezier curve
  '
  ' in: colorIndex - position of color value to adjust (red/hue, green/saturation, bluelum)
  '     index - the index of control point (p0 to p1)
  '
  Private Sub UpdateBezier(ByVal colorIndex As Integer, ByVal index As Integer)
    Dim v As VectorF = ColorVector(colorIndex, index)
    ' The inner handles sit a Smoothing fraction of the segment width inside each end, at that
    ' end's y. For example, 0.2 to 0.6 with 0.3 gives handles at 0.32 and 0.48.
    Dim dH As Single = m_Smoothing * (v.Head.X - v.Tail.X)
    m_Bezier(colorIndex)(index) = New _
            GradientBezier(v.Tail.X, v.Tail.Y, v.Tail.X + dH, v.Tail.Y, _
                           v.Head.X - dH, v.Head.Y, v.Head.X, v.Head.Y)
  End Sub

#End Region ' Public Methods 

#Region " Implementation "

  Private Structure RampPoint
    Public Position As Single
    Public HueDelta As Single
    Public SaturationScaleFactor As Single
    Public LightnessScaleFactor As Single
  End Structure

  '
  ' Internal utility function to find out if index is valid
  '
  ' in: index - the control point index
  '
  ' out: returns True if the index is within range,
  '      returns False otherwise
  '
  Private Function IsValidPos(ByVal index As Integer) As Boolean
    Return index >= 0 AndAlso index < m_ControlPointCount
  End Function

  '
  ' Set the shadow control point that accompanies the gradient
  '
  Private Sub ResetShadowPoint()
    If m_ControlPointCount = 0 Then
      ' With no points, Nothing is passed so the shadow takes its default.
      m_Shadow.Shadow(Nothing) ' use a default shadow point
    Else
      m_Shadow.Shadow(m_ControlPoint(0))
    End If
  End Sub

  '
  ' Sort control points by x (simple exchange sort)
  '
  Private Sub SortControlPoints()
    Dim j As Integer
    Dim k As Integer
    Dim cp As GradientPoint
    ' The sort covers only the real points, leaving the shadow slot in place.
    For j = 0 To m_ControlPointCount - 2
      For k = j + 1 To m_ControlPointCount - 1
        If m_ControlPoint(k).X < m_ControlPoint(j).X Then
          cp = m_ControlPoint(j)
          m_ControlPoint(j) = m_ControlPoint(k)
          m_ControlPoint(k) = cp
        End If
      Next
    Next
  End Sub

  '
  ' Enable or disable "descriptor" method for calculating gradients
  '
  ' in: enabled - True if the gradient is based on the descriptor
  '             - False otherwise
  '
  Private Sub EnableDescriptor(ByVal enabled As Boolean)
    ' Generators enable the descriptor and every manual edit disables it, which decides whether
    ' Save writes the descriptor.
    m_DescriptorEnabled = enabled
  End Sub

#End Region ' Implementation 

End Class ' GradientController
