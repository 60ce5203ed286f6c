' Models one stop of a gradient: a position X kept in the 0..1 range, and a ColorHSL colour whose
' RGB and HSL views are resynced after each edit. The same type serves RGB and opacity gradients;
' an opacity point keeps its value in channel 0. Load and Save map it to one XML element whose
' attributes depend on the controller type. Drag edits call CopyToRef first and then AddX or AddY
' with useReferencePoints, so deltas count from the snapshot rather than piling up. Points sort by
' X through IComparable.
Imports MiveNex.Geometry
Imports MiveNex.Utilities.XMLTools


Public Class GradientPoint
  Implements ICloneable, IComparable

  Public Const RedIndex As Integer = 0
  Public Const GreenIndex As Integer = 1
  Public Const BlueIndex As Integer = 2
  ''' <summary>
  ''' Shares index 0 with RedIndex, so Opacity and Y(RedIndex) read the same channel.
  ''' </summary>
  Public Const OpacityIndex As Integer = 0
  Private m_X As Single
  ''' <summary>
  ''' m_XRef and m_ColorRef hold the snapshot taken by CopyToRef, which AddX and AddY read when
  ''' useReferencePoints is True.
  ''' </summary>
  Private m_XRef As Single
  Private m_Color As ColorHSL
  Private m_ColorRef As ColorHSL
  ''' <summary>
  ''' IsCurrent is cleared whenever IsSelected becomes False, so a current point is always a
  ''' selected one.
  ''' </summary>
  Private m_IsCurrent As Boolean = False
  Private m_IsSelected As Boolean = False

  Public Const ElementName As String = "GradientPoint"

  Public Sub New()
  End Sub


  Public Sub New(ByVal x As Single)
    m_X = x
    ' Out-of-range positions wrap by dropping the integer part: 1.25 becomes 0.25 and -0.25
    ' becomes 0.75. Exactly 1 is kept, but 2 becomes 0.
    If m_X < 0 OrElse m_X > 1 Then
      m_X -= Math.Floor(m_X)
    End If
  End Sub

  Public Sub New(ByVal x As Single, ByVal yR As Single, ByVal yG As Single, ByVal yB As Single)
    Reset(x, yR, yG, yB)
  End Sub

  Public Sub New(ByVal x As Single, ByVal color As ColorHSL)
    Reset(x, color)
  End Sub

  Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal controllerType As GradientController.ControllerType)
    If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")

    Dim x As Single = Single.Parse(xtr.GetAttribute("X"))
    Dim color As ColorHSL
    Select Case controllerType
      Case GradientController.ControllerType.RGB
        color = ColorHSL.FromHexString(xtr.GetAttribute("Color"))
      Case GradientController.ControllerType.Opacity
        ' The two hex digits of the opacity are padded with "0000" to make a full colour string;
        ' Save writes back only the first two digits.
        color = ColorHSL.FromHexString(xtr.GetAttribute("Opacity") & "0000")
    End Select
    Reset(x, color)

  End Sub

  Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal controllerType As GradientController.ControllerType)
    xtw.WriteStartElement(ElementName)
    xtw.WriteAttributeString("X", m_X.ToString)
    Select Case controllerType
      Case GradientController.ControllerType.RGB
        xtw.WriteAttributeString("Color", m_Color.ToHexString)
      Case GradientController.ControllerType.Opacity
        xtw.WriteAttributeString("Opacity", m_Color.ToHexString.Substring(0, 2))
    End Select
    xtw.WriteEndElement()

  End Sub

  Public Function Clone() As GradientPoint
    ' Only position and colour are carried over; selection flags and the reference snapshot start
    ' fresh.
    Dim p As New GradientPoint(m_X, m_Color)
    Return p
  End Function

  Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
    Return Clone()
  End Function

  Public Function Equals(ByVal grp As GradientPoint) As Boolean
    ' Selection state is ignored, so two points at the same X with the same colour are equal.
    If m_X <> grp.m_X OrElse Not m_Color.Equals(grp.m_Color) Then Return False
    Return True
  End Function

  Public Sub Reset(ByVal x As Single, ByVal yR As Single, ByVal yG As Single, ByVal yB As Single)
    m_X = x
    m_Color.ResetRGB(yR, yG, yB)
    If m_X < 0 OrElse m_X > 1 Then m_X -= Math.Floor(m_X)
  End Sub

  Public Sub Reset(ByVal x As Single, ByVal color As ColorHSL)
    m_X = x
    m_Color = color
    If m_X < 0 OrElse m_X > 1 Then m_X -= Math.Floor(m_X)
  End Sub

  Public Sub ConvertToGrayscale()
    ' The weights sum to 1, so white stays white; pure green (0,1,0) becomes gray 0.71516.
    Dim y As Single = 0.212671F * m_Color.Red + 0.71516F * m_Color.Green + 0.072169F * m_Color.Blue
    m_Color.ResetRGB(y, y, y)
  End Sub

  Public Property IsCurrent() As Boolean
    Get
      Return m_IsCurrent
    End Get
    Set(ByVal Value As Boolean)
      m_IsCurrent = Value
    End Set
  End Property

  Public Property IsSelected() As Boolean
    Get
      Return m_IsSelected
    End Get
    Set(ByVal Value As Boolean)
      m_IsSelected = Value
      If Not m_IsSelected Then m_IsCurrent = False
    End Set
  End Property

  Public Property X() As Single
    Get
      Return m_X
    End Get
    Set(ByVal Value As Single)
      m_X = Value
      If m_X < 0 OrElse m_X > 1 Then
        m_X -= Math.Floor(m_X)
      End If
    End Set
  End Property

  Default Public Property Y(ByVal colorIndex As Integer) As Single
    Get
      ' For an index other than 0, 1 or 2 the getter returns 0.
      Select Case colorIndex
        Case RedIndex
          Return m_Color.Red
        Case GreenIndex
          Return m_Color.Green
        Case BlueIndex
          Return m_Color.Blue
      End Select
    End Get
    Set(ByVal Value As Single)
      ' Values are clamped to 0..1, then SyncHSL brings the hue, saturation and lightness up to
      ' date with the changed channel.
      If Value < 0 Then Value = 0
      If Value > 1 Then Value = 1
      Select Case colorIndex
        Case RedIndex
          m_Color.Red = Value
        Case GreenIndex
          m_Color.Green = Value
        Case BlueIndex
          m_Color.Blue = Value
      End Select
      m_Color.SyncHSL()
    End Set
  End Property


  Private ReadOnly Property YRef(ByVal colorIndex As Integer) As Single
    Get
      Select Case colorIndex
        Case RedIndex
          Return m_ColorRef.Red
        Case GreenIndex
          Return m_ColorRef.Green
        Case BlueIndex
          Return m_ColorRef.Blue
      End Select
    End Get
  End Property

  ''' <summary>
  ''' An opacity point keeps its opacity in channel 0 (OpacityIndex).
  ''' </summary>
  Public ReadOnly Property Opacity() As Single
    Get
      Return Y(OpacityIndex)
    End Get
  End Property

  Public Property Color() As System.Drawing.Color
    Get
      Return m_Color.Color
    End Get
    Set(ByVal Value As System.Drawing.Color)
      m_Color.Color = Value
    End Set
  End Property

  Public Property ColorHSL() As ColorHSL
    Get
      Return m_Color
    End Get
    Set(ByVal Value As ColorHSL)
      m_Color = Value
    End Set
  End Property

  Friend Sub SetColor(ByVal color As System.Drawing.Color)
    m_Color.Color = color
  End Sub

  Friend Sub SetColor(ByVal color As System.Drawing.Color, ByVal rgbDelta As Single)
    m_Color.Color = color
    ' Adds the same delta to all three channels, shifting brightness without changing their
    ' differences.
    AddRGB(rgbDelta, rgbDelta, rgbDelta)
  End Sub

  Friend Sub SetColor(ByVal color As System.Drawing.Color, ByVal hueDelta As Single, ByVal saturation As Single, ByVal lightness As Single)
    m_Color.Color = color
    m_Color.Hue = m_Color.Hue + hueDelta
    ' A single wrap by 360 is done: hue 350 with delta 20 gives 370, then 10. A total outside
    ' -360..720 stays out of range.
    If m_Color.Hue < 0 Then
      m_Color.Hue = m_Color.Hue + 360
    End If
    If m_Color.Hue >= 360 Then
      m_Color.Hue = m_Color.Hue - 360
    End If
    m_Color.Saturation = saturation
    m_Color.Lightness = lightness
    ' The HSL fields were set directly, so SyncRGB recomputes red, green and blue from them.
    m_Color.SyncRGB()
  End Sub

  Public Sub GetRGB(ByRef red As Single, ByRef green As Single, ByRef blue As Single)
    red = m_Color.Red
    green = m_Color.Green
    blue = m_Color.Blue
  End Sub

  Public Sub GetHSL(ByRef hue As Single, ByRef saturation As Single, ByRef lightness As Single)
    hue = m_Color.Hue
    saturation = m_Color.Saturation
    lightness = m_Color.Lightness
  End Sub

  Public Function GetPoint(ByVal colorIndex As Integer) As PointF
    Dim p As New PointF(m_X, Y(colorIndex))
    Return p
  End Function

  Friend Sub Shadow(Optional ByVal grp As GradientPoint = Nothing)
    If grp Is Nothing Then
      ' Without a source point the shadow is black at X = 1.
      m_X = 1
      m_Color.ResetRGB(0, 0, 0)
    Else
      ' X is not wrapped here, so the shadow sits one unit to the right of its source, beyond 1.
      m_X = grp.m_X + 1
      m_Color = grp.m_Color
    End If
  End Sub

  Friend Sub AddX(ByVal xDelta As Single, Optional ByVal useReferencePoints As Boolean = False)
    If useReferencePoints Then
      ' The delta is taken from the position saved by CopyToRef. For example, XRef 0.9 with delta
      ' 0.2 gives 1.1, which wraps to 0.1.
      m_X = m_XRef + xDelta
    Else
      m_X += xDelta
    End If
    If m_X < 0 OrElse m_X > 1 Then m_X -= Math.Floor(m_X)
  End Sub


  Friend Sub AddY(ByVal colorIndex As Integer, ByVal yDelta As Single, Optional ByVal useReferencePoints As Boolean = False)
    Dim y As Single
    If useReferencePoints Then
      y = YRef(colorIndex) + yDelta
    Else
      y = Me.Y(colorIndex) + yDelta
    End If
    ' After clamping, the value passes through the Y setter, which clamps again and resyncs HSL.
    If y < 0 Then y = 0
    If y > 1 Then y = 1
    Me.Y(colorIndex) = y
  End Sub

  Friend Sub AddRGB(ByVal redDelta As Single, ByVal greenDelta As Single, ByVal blueDelta As Single)
    m_Color.ResetRGB(m_Color.Red + redDelta, m_Color.Green + greenDelta, m_Color.Blue + blueDelta)
  End Sub

  Friend Sub AddHSL(ByVal hueDelta As Single, ByVal saturationDelta As Single, ByVal lightnessDelta As Single)
    m_Color.ResetHSL(m_Color.Hue + hueDelta, m_Color.Saturation + saturationDelta, m_Color.Lightness + lightnessDelta)
  End Sub

  Friend Sub CopyToRef()
    m_XRef = m_X
    m_ColorRef = m_Color
  End Sub

  Private Function IComparable_CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
    If obj Is Nothing Then Return 1
    ' Points compare by X alone. An object that is not a GradientPoint fails on this cast, and
    ' Nothing counts as less than any point.
    Dim pb As GradientPoint = obj
    Dim pa = m_X
    If pa < pb.m_X Then
      Return -1
    ElseIf pa > pb.m_X Then
      Return 1
    Else
      Return 0
    End If
  End Function


End Class
