' Produces embossed copies of images held as two-dimensional ImageRGB arrays indexed (x, y). It
' convolves each pixel's neighbourhood with a fixed directional kernel chosen by Weight (3x3 up to
' 9x9) and Direction. Construction, or a later call to Solidify, picks the kernel or kernels from
' Kernel and has Reset copy them and scale them by Power; in monochrome mode it also builds a
' 256-entry lightness table from Color. Apply hands off to ApplyMonochrome, which turns a
' sign-kept, squared single-kernel response into a tinted or gray relief, or to ApplyColor, which
' combines two kernel responses over a grayscale copy and adds the result to the original
' channels. Direction, Weight, Power and Color reach the kernels and the table only through
' Solidify, so changing them needs another Solidify call before Apply.
Imports System.Math
Imports MiveNex.Utilities


Public Class ImageEmbossingFilter
 Implements ICloneable

 ''' <summary>
 ''' Kernel side grows with the weight (3, 5, 7 or 9 cells), which also sets m_Offset and so the
 ''' width of the white border Apply leaves: 1 to 4 pixels on every side.
 ''' </summary>
 Public Enum WeightType

  Light = 0       ' 3x3 kernel
  Normal = 1      ' 5x5 kernel
  Heavy = 2       ' 7x7 kernel
  ExtraHeavy = 3  ' 9x9 kernel
 End Enum


 ''' <summary>
 ''' The numeric values double as indexes into DirectionTypeDescriptors. In Kernel, a direction's
 ''' second kernel is the first kernel of the direction two steps earlier; for example, North's
 ''' second kernel is West's first.
 ''' </summary>
 Public Enum DirectionType

  Northwest = 0
  North = 1
  Northeast = 2
  East = 3
  Southeast = 4
  South = 5
  Southwest = 6
  West = 7
 End Enum


 ''' <summary>
 ''' Read directly by Apply to pick a path, but the table and the second kernel that each path needs
 ''' are built only by Solidify, so Solidify must run after this changes.
 ''' </summary>
 Public Monochrome As Boolean
 ''' <summary>
 ''' Decides how ApplyMonochrome reduces its three convolved channels to one value, and is passed to
 ''' CreateGrayscaleImage in ApplyColor.
 ''' </summary>
 Public Grayscale As ImageRGB.GrayscaleMethod
 ''' <summary>
 ''' Together with Weight, selects the kernel tables in Kernel; both are read only when Solidify
 ''' runs.
 ''' </summary>
 Public Direction As DirectionType
 Public Weight As WeightType
 ''' <summary>
 ''' Its HSL lightness sets the shift stored in m_DeltaLUT, and its hue and saturation tint the
 ''' output; when its three channels are equal, ApplyMonochrome writes plain gray instead.
 ''' </summary>
 Public Color As ImageRGB ' Color used for Monochrome mode
 ''' <summary>
 ''' Multiplies every kernel entry through Reset. Both Apply paths square the response, so doubling
 ''' Power quadruples the relief before clamping.
 ''' </summary>
 Public Power As Single

 ' Internally computed

 Private m_Kernel0 As Single(,)
 ''' <summary>
 ''' The direction kernel (m_Kernel0) and, for color embossing only, its quarter-turn partner, held
 ''' as private copies already multiplied by the Power factor. Both Apply paths pair the kernel's
 ''' first index with the image's x and its second with y.
 ''' </summary>
 Private m_Kernel1 As Single(,)

 ''' <summary>
 ''' Side length of the square kernels. ComputeBias and ScaleKernel loop over it, so Reset sets it
 ''' before calling them.
 ''' </summary>
 Private m_KernelSize As Integer
 ''' <summary>
 ''' Half the side length rounded down (3 gives 1, 9 gives 4). It is the distance from a window's
 ''' corner to its centre and the width of the white border.
 ''' </summary>
 Private m_Offset As Integer

 ' Internally computed

 Private m_ColorHSL As ColorHSL
 ''' <summary>
 ''' Maps a 0-255 gray value to a 0-1 lightness, shifted by the Color's lightness and clamped at
 ''' both ends; built only in monochrome mode.
 ''' </summary>
 Private m_DeltaLUT As Single()


 '== Constructors ===========================================================

 ' Embossing
 Public Sub New(ByVal grayscale As ImageRGB.GrayscaleMethod, _
  ByVal direction As DirectionType, ByVal weight As WeightType, ByVal power As Single)

  ' Regular color embossing leaves Color unset, since ApplyColor and Clone never read it in this
  ' mode.
  Me.Monochrome = False
  Me.Grayscale = grayscale
  Me.Direction = direction
  Me.Weight = weight

  Me.Power = power

  ' Builds the scaled kernel pair now, so the filter can be applied straight away.
  Solidify()
 End Sub

 ' Monochrome embossing
 Public Sub New(ByVal grayscale As ImageRGB.GrayscaleMethod, _
  ByVal direction As DirectionType, ByVal weight As WeightType, ByVal power As Single, ByVal color As ImageRGB)

  ' Monochrome variant: the relief is tinted with Color, or rendered in gray when Color has equal
  ' channels.
  Me.Monochrome = True
  Me.Grayscale = grayscale
  Me.Direction = direction
  Me.Weight = weight

  Me.Power = power

  Me.Color = color

  ' Also builds m_ColorHSL and m_DeltaLUT, which ApplyMonochrome indexes without checking.
  Solidify()
 End Sub


 '== Copying ================================================================

 Public Function Clone() As ImageEmbossingFilter
  ' Rebuilds through the matching constructor from the current public field values, so the copy
  ' gets freshly computed kernels and table instead of shared arrays. Color is carried over only
  ' in monochrome mode.
  If Me.Monochrome Then
   Return New ImageEmbossingFilter(Grayscale, Direction, Weight, Power, Color)
  Else
   Return New ImageEmbossingFilter(Grayscale, Direction, Weight, Power)
  End If
 End Function
 ''' <summary>
 ''' Explicit ICloneable implementation that returns the strongly typed copy as Object.
 ''' </summary>
 Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone
  Return Clone()
 End Function


 '== Descriptors ============================================================

 Public Shared Function DirectionTypeDescriptors() As String()
  ' The array is created on the first call, and the same instance is returned on every later call,
  ' so a caller that modifies it changes what later callers see. Its order matches the
  ' DirectionType values, so an enum value can index it.
  Static descriptors As String()
  If descriptors Is Nothing Then
   descriptors = New String() {"Northwest", "North", "Northeast", "East", "Southeast", "South", "SouthWest", "West"}
  End If
  Return descriptors
 End Function
 ''' <summary>
 ''' Same lazily created shared array, ordered to match the WeightType values 0 to 3.
 ''' </summary>
 Public Shared Function WeightTypeDescriptors() As String()
  Static descriptors As String()
  If descriptors Is Nothing Then
   descriptors = New String() {"Light (3x3 Kernel)", "Normal (5x5 Kernel)", "Heavy (7x7 Kernel)", "Extra Heavy (9x9 Kernel)"}
  End If
  Return descriptors
 End Function


 '== Solidification ========================================================

 Public Sub Solidify()

  ' Monochrome needs only the first kernel, whose single response drives the lookup table. Regular
  ' embossing also needs the second kernel for ApplyColor's angle weighting.
  If Me.Monochrome Then
   '== Monochrome embossing ==========================================

   ' Solidify kernel and color
   Reset(Kernel(0))
   ' Example of the delta below: a Color Lightness of 0.75 gives CInt(191.25 - 128) = 63. Entry
   ' 128 (a flat area) then becomes 191/255, about 0.75, which is the Color's own lightness; entry
   ' 0 becomes 63/255, and entries 192 and above clamp to 1.
   m_ColorHSL = ColorHSL.FromImageRGB(Color)

   ' Setup delta LUT
   Dim delta As Integer = CInt(m_ColorHSL.Lightness * 255.0F - 128.0F) ' Amount of lightness change
   ' Entries 0 to 255 cover every Byte gray value that ApplyMonochrome can produce.
   ReDim m_DeltaLUT(255)
   For t As Integer = 0 To 255
    Dim lum As Integer = t + delta
    If lum < 0 Then lum = 0
    If lum > 255 Then lum = 255
    ' Both operands are integers, but / yields a floating result, so the fraction is kept rather
    ' than truncated.
    m_DeltaLUT(t) = (lum) / 255
   Next t

  Else
   '== Regular embossing =============================================

   ' Solidify kernel
   Reset(Kernel(0), Kernel(1))

  End If

  Return
 End Sub

 ''' <summary>
 ''' Returns a new array holding the fixed kernel for the current Weight and Direction: index 0
 ''' gives the direction kernel, and any other index gives its partner. The Light North kernel, for
 ''' example, has -1, -2, -1 on top and 1, 2, 1 at the bottom, so it sums to zero and a flat area
 ''' gives no response.
 ''' </summary>
 Private Function Kernel(ByVal index As Integer) As Single(,)

  ' A Weight or Direction outside the enum falls through to Nothing, and Reset then throws a
  ' NullReferenceException when it reads the array bounds.
  Select Case Weight


   ' Light tables are 3x3 with magnitudes up to 2. The larger weights keep the same layout and add
   ' one ring per step, so the largest magnitudes reach 4, 6 and 8.
   Case WeightType.Light
    '== Light ========================================================

    Select Case Direction

     Case DirectionType.Northwest
      '== Northwest ==================================================

      If index = 0 Then
       Return New Single(,) {{-2, -1, 0}, {-1, 0, 1}, {0, 1, 2}}
      Else
       Return New Single(,) {{0, 1, 2}, {-1, 0, 1}, {-2, -1, 0}}
      End If


     Case DirectionType.North
      '== North ======================================================

      If index = 0 Then
       Return New Single(,) {{-1, -2, -1}, {0, 0, 0}, {1, 2, 1}}
      Else
       Return New Single(,) {{-1, 0, 1}, {-2, 0, 2}, {-1, 0, 1}}
      End If


     Case DirectionType.Northeast
      '== Northeast ==================================================

      If index = 0 Then
       Return New Single(,) {{0, -1, -2}, {1, 0, -1}, {2, 1, 0}}
      Else
       Return New Single(,) {{-2, -1, 0}, {-1, 0, 1}, {0, 1, 2}}
      End If


     Case DirectionType.East
      '== East ======================================================

      If index = 0 Then
       Return New Single(,) {{1, 0, -1}, {2, 0, -2}, {1, 0, -1}}
      Else
       Return New Single(,) {{-1, -2, -1}, {0, 0, 0}, {1, 2, 1}}
      End If


     Case DirectionType.Southeast
      '== Southeast ==================================================

      If index = 0 Then
       Return New Single(,) {{2, 1, 0}, {1, 0, -1}, {0, -1, -2}}
      Else
       Return New Single(,) {{0, -1, -2}, {1, 0, -1}, {2, 1, 0}}
      End If


     Case DirectionType.South
      '== South ======================================================

      If index = 0 Then
       Return New Single(,) {{1, 2, 1}, {0, 0, 0}, {-1, -2, -1}}
      Else
       Return New Single(,) {{1, 0, -1}, {2, 0, -2}, {1, 0, -1}}
      End If


     Case DirectionType.Southwest
      '== Southwest ==================================================

      If index = 0 Then
       Return New Single(,) {{0, 1, 2}, {-1, 0, 1}, {-2, -1, 0}}
      Else
       Return New Single(,) {{2, 1, 0}, {1, 0, -1}, {0, -1, -2}}
      End If


     Case DirectionType.West
      '== West =======================================================

      If index = 0 Then
       Return New Single(,) {{-1, 0, 1}, {-2, 0, 2}, {-1, 0, 1}}
      Else
       Return New Single(,) {{1, 2, 1}, {0, 0, 0}, {-1, -2, -1}}
      End If

    End Select


   ' 5x5 tables. For the North kernel, ComputeBias sums -14 - 9 = -23, so the factor is Power /
   ' sqrt(23).
   Case WeightType.Normal
    '== Normal =======================================================

    Select Case Direction

     Case DirectionType.Northwest
      '== Northwest ==================================================

      If index = 0 Then
       Return New Single(,) {{-4, -3, -2, -1, 0}, {-3, -3, -2, 0, 1}, {-2, -2, 0, 2, 2}, {-1, 0, 2, 3, 3}, {0, 1, 2, 3, 4}}
      Else
       Return New Single(,) {{0, 1, 2, 3, 4}, {-1, 0, 2, 3, 3}, {-2, -2, 0, 2, 2}, {-3, -3, -2, 0, 1}, {-4, -3, -2, -1, 0}}
      End If


     Case DirectionType.North
      '== North ======================================================

      If index = 0 Then
       Return New Single(,) {{-2, -3, -4, -3, -2}, {-1, -2, -3, -2, -1}, {0, 0, 0, 0, 0}, {1, 2, 3, 2, 1}, {2, 3, 4, 3, 2}}
      Else
       Return New Single(,) {{-2, -1, 0, 1, 2}, {-3, -2, 0, 2, 3}, {-4, -3, 0, 3, 4}, {-3, -2, 0, 2, 3}, {-2, -1, 0, 1, 2}}
      End If


     Case DirectionType.Northeast
      '== Northeast ==================================================

      If index = 0 Then
       Return New Single(,) {{0, -1, -2, -3, -4}, {1, 0, -2, -3, -3}, {2, 2, 0, -2, -2}, {3, 3, 2, 0, -1}, {4, 3, 2, 1, 0}}
      Else
       Return New Single(,) {{-4, -3, -2, -1, 0}, {-3, -3, -2, 0, 1}, {-2, -2, 0, 2, 2}, {-1, 0, 2, 3, 3}, {0, 1, 2, 3, 4}}
      End If


     Case DirectionType.East
      '== East ======================================================

      If index = 0 Then
       Return New Single(,) {{2, 1, 0, -1, -2}, {3, 2, 0, -2, -3}, {4, 3, 0, -3, -4}, {3, 2, 0, -2, -3}, {2, 1, 0, -1, -2}}
      Else
       Return New Single(,) {{-2, -3, -4, -3, -2}, {-1, -2, -3, -2, -1}, {0, 0, 0, 0, 0}, {1, 2, 3, 2, 1}, {2, 3, 4, 3, 2}}
      End If


     Case DirectionType.Southeast
      '== Southeast ==================================================

      If index = 0 Then
       Return New Single(,) {{4, 3, 2, 1, 0}, {3, 3, 2, 0, -1}, {2, 2, 0, -2, -2}, {1, 0, -2, -3, -3}, {0, -1, -2, -3, -4}}
      Else
       Return New Single(,) {{0, -1, -2, -3, -4}, {1, 0, -2, -3, -3}, {2, 2, 0, -2, -2}, {3, 3, 2, 0, -1}, {4, 3, 2, 1, 0}}
      End If


     Case DirectionType.South
      '== South ======================================================

      If index = 0 Then
       Return New Single(,) {{2, 3, 4, 3, 2}, {1, 2, 3, 2, 1}, {0, 0, 0, 0, 0}, {-1, -2, -3, -2, -1}, {-2, -3, -4, -3, -2}}
      Else
       Return New Single(,) {{2, 1, 0, -1, -2}, {3, 2, 0, -2, -3}, {4, 3, 0, -3, -4}, {3, 2, 0, -2, -3}, {2, 1, 0, -1, -2}}
      End If


     Case DirectionType.Southwest
      '== Southwest ==================================================

      If index = 0 Then
       Return New Single(,) {{0, 1, 2, 3, 4}, {-1, 0, 2, 3, 3}, {-2, -2, 0, 2, 2}, {-3, -3, -2, 0, 1}, {-4, -3, -2, -1, 0}}
      Else
       Return New Single(,) {{4, 3, 2, 1, 0}, {3, 3, 2, 0, -1}, {2, 2, 0, -2, -2}, {1, 0, -2, -3, -3}, {0, -1, -2, -3, -4}}
      End If


     Case DirectionType.West
      '== West =======================================================

      If index = 0 Then
       Return New Single(,) {{-2, -1, 0, 1, 2}, {-3, -2, 0, 2, 3}, {-4, -3, 0, 3, 4}, {-3, -2, 0, 2, 3}, {-2, -1, 0, 1, 2}}
      Else
       Return New Single(,) {{2, 3, 4, 3, 2}, {1, 2, 3, 2, 1}, {0, 0, 0, 0, 0}, {-1, -2, -3, -2, -1}, {-2, -3, -4, -3, -2}}
      End If

    End Select


   ' 7x7 tables. The negatives of the Heavy North kernel sum to -30 - 23 - 16 = -69.
   Case WeightType.Heavy
    '== Heavy ========================================================

    Select Case Direction

     Case DirectionType.Northwest
      '== Northwest ==================================================

      If index = 0 Then
       Return New Single(,) {{-6, -5, -4, -3, -2, -1, 0}, {-5, -5, -4, -3, -2, 0, 1}, {-4, -4, -4, -3, 0, 2, 2}, {-3, -3, -3, 0, 3, 3, 3}, _
                {-2, -2, 0, 3, 4, 4, 4}, {-1, 0, 2, 3, 4, 5, 5}, {0, 1, 2, 3, 4, 5, 6}}
      Else
       Return New Single(,) {{0, 1, 2, 3, 4, 5, 6}, {-1, 0, 2, 3, 4, 5, 5}, {-2, -2, 0, 3, 4, 4, 4}, {-3, -3, -3, 0, 3, 3, 3}, _
                {-4, -4, -4, -3, 0, 2, 2}, {-5, -5, -4, -3, -2, 0, 1}, {-6, -5, -4, -3, -2, -1, 0}}
      End If


     Case DirectionType.North
      '== North ======================================================

      If index = 0 Then
       Return New Single(,) {{-3, -4, -5, -6, -5, -4, -3}, {-2, -3, -4, -5, -4, -3, -2}, {-1, -2, -3, -4, -3, -2, -1}, {0, 0, 0, 0, 0, 0, 0}, _
                {1, 2, 3, 4, 3, 2, 1}, {2, 3, 4, 5, 4, 3, 2}, {3, 4, 5, 6, 5, 4, 3}}
      Else
       Return New Single(,) {{-3, -2, -1, 0, 1, 2, 3}, {-4, -3, -2, 0, 2, 3, 4}, {-5, -4, -3, 0, 3, 4, 5}, {-6, -5, -4, 0, 4, 5, 6}, _
                {-5, -4, -3, 0, 3, 4, 5}, {-4, -3, -2, 0, 2, 3, 4}, {-3, -2, -1, 0, 1, 2, 3}}
      End If


     Case DirectionType.Northeast
      '== Northeast ==================================================

      If index = 0 Then
       Return New Single(,) {{0, -1, -2, -3, -4, -5, -6}, {1, 0, -2, -3, -4, -5, -5}, {2, 2, 0, -3, -4, -4, -4}, {3, 3, 3, 0, -3, -3, -3}, _
                {4, 4, 4, 3, 0, -2, -2}, {5, 5, 4, 3, 2, 0, -1}, {6, 5, 4, 3, 2, 1, 0}}
      Else
       Return New Single(,) {{-6, -5, -4, -3, -2, -1, 0}, {-5, -5, -4, -3, -2, 0, 1}, {-4, -4, -4, -3, 0, 2, 2}, {-3, -3, -3, 0, 3, 3, 3}, _
                {-2, -2, 0, 3, 4, 4, 4}, {-1, 0, 2, 3, 4, 5, 5}, {0, 1, 2, 3, 4, 5, 6}}
      End If


     Case DirectionType.East
      '== East ======================================================

      If index = 0 Then
       Return New Single(,) {{3, 2, 1, 0, -1, -2, -3}, {4, 3, 2, 0, -2, -3, -4}, {5, 4, 3, 0, -3, -4, -5}, {6, 5, 4, 0, -4, -5, -6}, _
                {5, 4, 3, 0, -3, -4, -5}, {4, 3, 2, 0, -2, -3, -4}, {3, 2, 1, 0, -1, -2, -3}}
      Else
       Return New Single(,) {{-3, -4, -5, -6, -5, -4, -3}, {-2, -3, -4, -5, -4, -3, -2}, {-1, -2, -3, -4, -3, -2, -1}, {0, 0, 0, 0, 0, 0, 0}, _
                {1, 2, 3, 4, 3, 2, 1}, {2, 3, 4, 5, 4, 3, 2}, {3, 4, 5, 6, 5, 4, 3}}
      End If


     Case DirectionType.Southeast
      '== Southeast ==================================================

      If index = 0 Then
       Return New Single(,) {{6, 5, 4, 3, 2, 1, 0}, {5, 5, 4, 3, 2, 0, -1}, {4, 4, 4, 3, 0, -2, -2}, {3, 3, 3, 0, -3, -3, -3}, _
                {2, 2, 0, -3, -4, -4, -4}, {1, 0, -2, -3, -4, -5, -5}, {0, -1, -2, -3, -4, -5, -6}}
      Else
       Return New Single(,) {{0, -1, -2, -3, -4, -5, -6}, {1, 0, -2, -3, -4, -5, -5}, {2, 2, 0, -3, -4, -4, -4}, {3, 3, 3, 0, -3, -3, -3}, _
                {4, 4, 4, 3, 0, -2, -2}, {5, 5, 4, 3, 2, 0, -1}, {6, 5, 4, 3, 2, 1, 0}}
      End If


     Case DirectionType.South
      '== South ======================================================

      If index = 0 Then
       Return New Single(,) {{3, 4, 5, 6, 5, 4, 3}, {2, 3, 4, 5, 4, 3, 2}, {1, 2, 3, 4, 3, 2, 1}, {0, 0, 0, 0, 0, 0, 0}, _
                {-1, -2, -3, -4, -3, -2, -1}, {-2, -3, -4, -5, -4, -3, -2}, {-3, -4, -5, -6, -5, -4, -3}}
      Else
       Return New Single(,) {{3, 2, 1, 0, -1, -2, -3}, {4, 3, 2, 0, -2, -3, -4}, {5, 4, 3, 0, -3, -4, -5}, {6, 5, 4, 0, -4, -5, -6}, _
                {5, 4, 3, 0, -3, -4, -5}, {4, 3, 2, 0, -2, -3, -4}, {3, 2, 1, 0, -1, -2, -3}}
      End If


     Case DirectionType.Southwest
      '== Southwest ==================================================

      If index = 0 Then
       Return New Single(,) {{0, 1, 2, 3, 4, 5, 6}, {-1, 0, 2, 3, 4, 5, 5}, {-2, -2, 0, 3, 4, 4, 4}, {-3, -3, -3, 0, 3, 3, 3}, _
                {-4, -4, -4, -3, 0, 2, 2}, {-5, -5, -4, -3, -2, 0, 1}, {-6, -5, -4, -3, -2, -1, 0}}
      Else
       Return New Single(,) {{6, 5, 4, 3, 2, 1, 0}, {5, 5, 4, 3, 2, 0, -1}, {4, 4, 4, 3, 0, -2, -2}, {3, 3, 3, 0, -3, -3, -3}, _
                {2, 2, 0, -3, -4, -4, -4}, {1, 0, -2, -3, -4, -5, -5}, {0, -1, -2, -3, -4, -5, -6}}
      End If


     Case DirectionType.West
      '== West =======================================================

      If index = 0 Then
       Return New Single(,) {{-3, -2, -1, 0, 1, 2, 3}, {-4, -3, -2, 0, 2, 3, 4}, {-5, -4, -3, 0, 3, 4, 5}, {-6, -5, -4, 0, 4, 5, 6}, _
                {-5, -4, -3, 0, 3, 4, 5}, {-4, -3, -2, 0, 2, 3, 4}, {-3, -2, -1, 0, 1, 2, 3}}
      Else
       Return New Single(,) {{3, 4, 5, 6, 5, 4, 3}, {2, 3, 4, 5, 4, 3, 2}, {1, 2, 3, 4, 3, 2, 1}, {0, 0, 0, 0, 0, 0, 0}, _
                {-1, -2, -3, -4, -3, -2, -1}, {-2, -3, -4, -5, -4, -3, -2}, {-3, -4, -5, -6, -5, -4, -3}}
      End If

    End Select


   ' 9x9 tables. The negatives of the Extra heavy North kernel sum to -52 - 43 - 34 - 25 = -154.
   Case WeightType.ExtraHeavy
    '== Extra heavy ==================================================

    Select Case Direction

     Case DirectionType.Northwest
      '== Northwest ==================================================

      If index = 0 Then
       Return New Single(,) {{-8, -7, -6, -5, -4, -3, -2, -1, 0}, {-7, -7, -6, -5, -4, -3, -2, 0, 1}, {-6, -6, -6, -5, -4, -3, 0, 2, 2}, {-5, -5, -5, -5, -4, 0, 3, 3, 3}, _
                {-4, -4, -4, -4, 0, 4, 4, 4, 4}, {-3, -3, -3, 0, 4, 5, 5, 5, 5}, {-2, -2, 0, 3, 4, 5, 6, 6, 6}, {-1, 0, 2, 3, 4, 5, 6, 7, 7}, {0, 1, 2, 3, 4, 5, 6, 7, 8}}
      Else
       Return New Single(,) {{0, 1, 2, 3, 4, 5, 6, 7, 8}, {-1, 0, 2, 3, 4, 5, 6, 7, 7}, {-2, -2, 0, 3, 4, 5, 6, 6, 6}, {-3, -3, -3, 0, 4, 5, 5, 5, 5}, _
                {-4, -4, -4, -4, 0, 4, 4, 4, 4}, {-5, -5, -5, -5, -4, 0, 3, 3, 3}, {-6, -6, -6, -5, -4, -3, 0, 2, 2}, {-7, -7, -6, -5, -4, -3, -2, 0, 1}, {-8, -7, -6, -5, -4, -3, -2, -1, 0}}
      End If


     Case DirectionType.North
      '== North ======================================================

      If index = 0 Then
       Return New Single(,) {{-4, -5, -6, -7, -8, -7, -6, -5, -4}, {-3, -4, -5, -6, -7, -6, -5, -4, -3}, {-2, -3, -4, -5, -6, -5, -4, -3, -2}, {-1, -2, -3, -4, -5, -4, -3, -2, -1}, _
                {0, 0, 0, 0, 0, 0, 0, 0, 0}, {1, 2, 3, 4, 5, 4, 3, 2, 1}, {2, 3, 4, 5, 6, 5, 4, 3, 2}, {3, 4, 5, 6, 7, 6, 5, 4, 3}, {4, 5, 6, 7, 8, 7, 6, 5, 4}}
      Else
       Return New Single(,) {{-4, -3, -2, -1, 0, 1, 2, 3, 4}, {-5, -4, -3, -2, 0, 2, 3, 4, 5}, {-6, -5, -4, -3, 0, 3, 4, 5, 6}, {-7, -6, -5, -4, 0, 4, 5, 6, 7}, _
                {-8, -7, -6, -5, 0, 5, 6, 7, 8}, {-7, -6, -5, -4, 0, 4, 5, 6, 7}, {-6, -5, -4, -3, 0, 3, 4, 5, 6}, {-5, -4, -3, -2, 0, 2, 3, 4, 5}, {-4, -3, -2, -1, 0, 1, 2, 3, 4}}
      End If


     Case DirectionType.Northeast
      '== Northeast ==================================================

      If index = 0 Then
       Return New Single(,) {{0, -1, -2, -3, -4, -5, -6, -7, -8}, {1, 0, -2, -3, -4, -5, -6, -7, -7}, {2, 2, 0, -3, -4, -5, -6, -6, -6}, {3, 3, 3, 0, -4, -5, -5, -5, -5}, _
                {4, 4, 4, 4, 0, -4, -4, -4, -4}, {5, 5, 5, 5, 4, 0, -3, -3, -3}, {6, 6, 6, 5, 4, 3, 0, -2, -2}, {7, 7, 6, 5, 4, 3, 2, 0, -1}, {8, 7, 6, 5, 4, 3, 2, 1, 0}}
      Else
       Return New Single(,) {{-8, -7, -6, -5, -4, -3, -2, -1, 0}, {-7, -7, -6, -5, -4, -3, -2, 0, 1}, {-6, -6, -6, -5, -4, -3, 0, 2, 2}, {-5, -5, -5, -5, -4, 0, 3, 3, 3}, _
                {-4, -4, -4, -4, 0, 4, 4, 4, 4}, {-3, -3, -3, 0, 4, 5, 5, 5, 5}, {-2, -2, 0, 3, 4, 5, 6, 6, 6}, {-1, 0, 2, 3, 4, 5, 6, 7, 7}, {0, 1, 2, 3, 4, 5, 6, 7, 8}}
      End If


     Case DirectionType.East
      '== East ======================================================

      If index = 0 Then
       Return New Single(,) {{4, 3, 2, 1, 0, -1, -2, -3, -4}, {5, 4, 3, 2, 0, -2, -3, -4, -5}, {6, 5, 4, 3, 0, -3, -4, -5, -6}, {7, 6, 5, 4, 0, -4, -5, -6, -7}, _
                {8, 7, 6, 5, 0, -5, -6, -7, -8}, {7, 6, 5, 4, 0, -4, -5, -6, -7}, {6, 5, 4, 3, 0, -3, -4, -5, -6}, {5, 4, 3, 2, 0, -2, -3, -4, -5}, {4, 3, 2, 1, 0, -1, -2, -3, -4}}
      Else
       Return New Single(,) {{-4, -5, -6, -7, -8, -7, -6, -5, -4}, {-3, -4, -5, -6, -7, -6, -5, -4, -3}, {-2, -3, -4, -5, -6, -5, -4, -3, -2}, {-1, -2, -3, -4, -5, -4, -3, -2, -1}, _
                {0, 0, 0, 0, 0, 0, 0, 0, 0}, {1, 2, 3, 4, 5, 4, 3, 2, 1}, {2, 3, 4, 5, 6, 5, 4, 3, 2}, {3, 4, 5, 6, 7, 6, 5, 4, 3}, {4, 5, 6, 7, 8, 7, 6, 5, 4}}
      End If


     Case DirectionType.Southeast
      '== Southeast ==================================================

      If index = 0 Then
       Return New Single(,) {{8, 7, 6, 5, 4, 3, 2, 1, 0}, {7, 7, 6, 5, 4, 3, 2, 0, -1}, {6, 6, 6, 5, 4, 3, 0, -2, -2}, {5, 5, 5, 5, 4, 0, -3, -3, -3}, _
                {4, 4, 4, 4, 0, -4, -4, -4, -4}, {3, 3, 3, 0, -4, -5, -5, -5, -5}, {2, 2, 0, -3, -4, -5, -6, -6, -6}, {1, 0, -2, -3, -4, -5, -6, -7, -7}, {0, -1, -2, -3, -4, -5, -6, -7, -8}}
      Else
       Return New Single(,) {{0, -1, -2, -3, -4, -5, -6, -7, -8}, {1, 0, -2, -3, -4, -5, -6, -7, -7}, {2, 2, 0, -3, -4, -5, -6, -6, -6}, {3, 3, 3, 0, -4, -5, -5, -5, -5}, _
                {4, 4, 4, 4, 0, -4, -4, -4, -4}, {5, 5, 5, 5, 4, 0, -3, -3, -3}, {6, 6, 6, 5, 4, 3, 0, -2, -2}, {7, 7, 6, 5, 4, 3, 2, 0, -1}, {8, 7, 6, 5, 4, 3, 2, 1, 0}}
      End If


     Case DirectionType.South
      '== South ======================================================

      If index = 0 Then
       Return New Single(,) {{4, 5, 6, 7, 8, 7, 6, 5, 4}, {3, 4, 5, 6, 7, 6, 5, 4, 3}, {2, 3, 4, 5, 6, 5, 4, 3, 2}, {1, 2, 3, 4, 5, 4, 3, 2, 1}, _
                {0, 0, 0, 0, 0, 0, 0, 0, 0}, {-1, -2, -3, -4, -5, -4, -3, -2, -1}, {-2, -3, -4, -5, -6, -5, -4, -3, -2}, {-3, -4, -5, -6, -7, -6, -5, -4, -3}, {-4, -5, -6, -7, -8, -7, -6, -5, -4}}
      Else
       Return New Single(,) {{4, 3, 2, 1, 0, -1, -2, -3, -4}, {5, 4, 3, 2, 0, -2, -3, -4, -5}, {6, 5, 4, 3, 0, -3, -4, -5, -6}, {7, 6, 5, 4, 0, -4, -5, -6, -7}, _
                {8, 7, 6, 5, 0, -5, -6, -7, -8}, {7, 6, 5, 4, 0, -4, -5, -6, -7}, {6, 5, 4, 3, 0, -3, -4, -5, -6}, {5, 4, 3, 2, 0, -2, -3, -4, -5}, {4, 3, 2, 1, 0, -1, -2, -3, -4}}
      End If


     Case DirectionType.Southwest
      '== Southwest ==================================================

      If index = 0 Then
       Return New Single(,) {{0, 1, 2, 3, 4, 5, 6, 7, 8}, {-1, 0, 2, 3, 4, 5, 6, 7, 7}, {-2, -2, 0, 3, 4, 5, 6, 6, 6}, {-3, -3, -3, 0, 4, 5, 5, 5, 5}, _
                {-4, -4, -4, -4, 0, 4, 4, 4, 4}, {-5, -5, -5, -5, -4, 0, 3, 3, 3}, {-6, -6, -6, -5, -4, -3, 0, 2, 2}, {-7, -7, -6, -5, -4, -3, -2, 0, 1}, {-8, -7, -6, -5, -4, -3, -2, -1, 0}}
      Else
       Return New Single(,) {{8, 7, 6, 5, 4, 3, 2, 1, 0}, {7, 7, 6, 5, 4, 3, 2, 0, -1}, {6, 6, 6, 5, 4, 3, 0, -2, -2}, {5, 5, 5, 5, 4, 0, -3, -3, -3}, _
                {4, 4, 4, 4, 0, -4, -4, -4, -4}, {3, 3, 3, 0, -4, -5, -5, -5, -5}, {2, 2, 0, -3, -4, -5, -6, -6, -6}, {1, 0, -2, -3, -4, -5, -6, -7, -7}, {0, -1, -2, -3, -4, -5, -6, -7, -8}}
      End If


     Case DirectionType.West
      '== West =======================================================

      If index = 0 Then
       Return New Single(,) {{-4, -3, -2, -1, 0, 1, 2, 3, 4}, {-5, -4, -3, -2, 0, 2, 3, 4, 5}, {-6, -5, -4, -3, 0, 3, 4, 5, 6}, {-7, -6, -5, -4, 0, 4, 5, 6, 7}, _
                {-8, -7, -6, -5, 0, 5, 6, 7, 8}, {-7, -6, -5, -4, 0, 4, 5, 6, 7}, {-6, -5, -4, -3, 0, 3, 4, 5, 6}, {-5, -4, -3, -2, 0, 2, 3, 4, 5}, {-4, -3, -2, -1, 0, 1, 2, 3, 4}}
      Else
       Return New Single(,) {{4, 5, 6, 7, 8, 7, 6, 5, 4}, {3, 4, 5, 6, 7, 6, 5, 4, 3}, {2, 3, 4, 5, 6, 5, 4, 3, 2}, {1, 2, 3, 4, 5, 4, 3, 2, 1}, _
                {0, 0, 0, 0, 0, 0, 0, 0, 0}, {-1, -2, -3, -4, -5, -4, -3, -2, -1}, {-2, -3, -4, -5, -6, -5, -4, -3, -2}, {-3, -4, -5, -6, -7, -6, -5, -4, -3}, {-4, -5, -6, -7, -8, -7, -6, -5, -4}}
      End If

    End Select

  End Select

  ' Reached only when Weight or Direction matches no case above.
  Return Nothing
 End Function


 '== Kernel resetting ======================================================

 Public Sub Reset(ByVal kernel0 As Single(,))
  ' Resets internal kernel and solidifies it

  ' Store kernel
  m_KernelSize = kernel0.GetUpperBound(0) + 1
  ' The side comes from the first dimension alone, so the kernel is assumed square. Cloning keeps
  ' ScaleKernel from altering the caller's array. Only m_Kernel0 is replaced and m_Kernel1 is left
  ' as it was, which suits ApplyMonochrome because it reads m_Kernel0 alone.
  m_Kernel0 = CType(kernel0.Clone, Single(,))

  m_Offset = m_KernelSize \ 2

  ' Compute and apply steepness factor
  Dim bias As Single = ComputeBias(m_Kernel0)
  ' factor = Power / sqrt(|sum of negatives|). Light North sums to -4, so with Power 1 the factor
  ' is 0.5 and the entries become -0.5, -1, -0.5 on top. A kernel with no negative entries gives a
  ' zero bias and an infinite factor, or NaN when Power is also zero.
  Dim factor As Single = Power / CSng(Sqrt(Abs(bias)))
  ScaleKernel(m_Kernel0, factor)

 End Sub
 ''' <summary>
 ''' Color-mode overload. Both kernels are copied and scaled by one factor computed from the first
 ''' kernel, so their ratio, and the angle ApplyColor derives from them, is preserved.
 ''' </summary>
 Private Sub Reset(ByVal kernel0 As Single(,), ByVal kernel1 As Single(,))
  ' Resets internal kernel and solidifies it

  ' Store kernels
  m_KernelSize = kernel0.GetUpperBound(0) + 1
  m_Kernel0 = CType(kernel0.Clone, Single(,))
  m_Kernel1 = CType(kernel1.Clone, Single(,))

  m_Offset = m_KernelSize \ 2

  ' Compute and apply steepness factor
  Dim bias As Single = ComputeBias(m_Kernel0)
  Dim factor As Single = Power / CSng(Sqrt(Abs(bias)))
  ScaleKernel(m_Kernel0, factor)
  ScaleKernel(m_Kernel1, factor)

 End Sub

 ''' <summary>
 ''' Sums only the negative entries, for example -4 for the Light North kernel. The result feeds the
 ''' scale factor in Reset.
 ''' </summary>
 Private Function ComputeBias(ByVal kernel0 As Single(,)) As Single
  '== Returns the bias =============================================

  Dim bias As Single

  ' Compute bias
  bias = 0
  ' Uses m_KernelSize, so Reset must have set it for this kernel first.
  For y0 As Integer = 0 To m_KernelSize - 1
   For x0 As Integer = 0 To m_KernelSize - 1
    If kernel0(y0, x0) < 0 Then bias += kernel0(y0, x0)
   Next x0
  Next y0

  Return bias
 End Function
 ''' <summary>
 ''' Scales in place: the array reference passed ByVal still points at the stored m_Kernel0 or
 ''' m_Kernel1.
 ''' </summary>
 Private Sub ScaleKernel(ByVal kernel0 As Single(,), ByVal factor As Single)
  '== Apply steepness factor to kernel values ======================

  For y As Integer = 0 To m_KernelSize - 1
   For x As Integer = 0 To m_KernelSize - 1
    kernel0(y, x) *= factor
   Next x
  Next y
 End Sub

 '== Image application =====================================================

 Public Function Apply( _
  ByVal controller As ITaskController, _
  ByVal image As ImageRGB(,) _
  ) As ImageRGB(,)
  '== Returns embossed version of image ============================

  If Monochrome Then
   '== Monochrome embossing ==========================================

   Return ApplyMonochrome(controller, image)
  Else
   '== Regular embossing =============================================

   Return ApplyColor(controller, image)
  End If
 End Function

 ''' <summary>
 ''' Convolves all three source channels with m_Kernel0, squares each response while keeping its
 ''' sign, and reduces the result to one gray value. m_DeltaLUT then turns that value into the
 ''' output lightness: a plain shifted gray when Color is neutral, otherwise Color's hue and
 ''' saturation at that lightness.
 ''' </summary>
 Private Function ApplyMonochrome( _
  ByVal controller As ITaskController, _
  ByVal image As ImageRGB(,) _
  ) As ImageRGB(,)

  ' Progress goes to the controller in three steps: Start here, Update every 128 columns, and
  ' Finish before returning.
  controller.Start("Embossing image")

  '== Monochrome embossing ==========================================

  Dim isGray As Integer
  Dim x0, y0, x1, y1 As Integer
  Dim width, height As Integer
  Dim isGrayscale As Boolean
  Dim eposterPixel As ImageRGB
  Dim gray As Byte
  Dim pixel As Integer
  Dim dest(,) As ImageRGB

  ' i, b and r accumulate the Red, Green and Blue responses, in that order.
  Dim i As Single, r As Single, b As Single
  Dim kr As Integer
  Dim dr As Single, dg As Single, db As Single, fi As Single
  Dim m As Single

  Dim hsl As ColorHSL

  ' A Color with equal channels has no hue, so the output skips the HSL round trip and writes gray
  ' directly.
  If Color.Red = Color.Green AndAlso Color.Red = Color.Blue Then
   isGray = 1
  Else
   isGray = 0
  End If

  isGrayscale = CBool(isGray)

  ' Obtain image size
  width = image.GetUpperBound(0) + 1
  ' The image's first dimension is x (width) and its second is y (height); dest gets the same
  ' shape.
  height = image.GetUpperBound(1) + 1
  ' Setup destination array
  dest = New ImageRGB(width - 1, height - 1) {}

  ' White fill for border pixels whose window would reach past the image.
  eposterPixel = New ImageRGB(255, 255, 255)

  ' Clamp values
  y1 = height - m_KernelSize
  ' x1 and y1 are the largest window corners that still fit. For example, width 10 with a 3x3
  ' kernel gives x1 = 7, so columns 1 to 8 are convolved and columns 0 and 9 stay white. An image
  ' narrower than the kernel makes x1 negative and leaves every pixel white.
  x1 = width - m_KernelSize

  ' Solidify kernel is done when this method is called

  ' Process destination scanlines
  For x As Integer = 0 To width - 1

   ' Enumerate destination columns
   x0 = x - m_Offset

   For y As Integer = 0 To height - 1

    ' Enumerate destination rows
    y0 = y - m_Offset

    ' The window corner (x0, y0) must lie within 0..x1 and 0..y1 so that every sample index stays
    ' in range.
    If y0 < 0 OrElse x0 < 0 OrElse y0 > y1 OrElse x0 > x1 Then
     ' Outside

     dest(x, y) = eposterPixel

    Else
     ' Inside

     ' Compute laplacian convolution
     i = 0
     b = 0
     r = 0
     For dy As Integer = 0 To m_KernelSize - 1
      For dx As Integer = 0 To m_KernelSize - 1

       fi = m_Kernel0(dy, dx)
       ' The kernel's first index is paired with the x offset and its second with the y offset, as
       ' in ApplyColor.
       pixel = x0 + dy
       kr = y0 + dx
       i += image(pixel, kr).Red * fi
       b += image(pixel, kr).Green * fi
       r += image(pixel, kr).Blue * fi
      Next dx
     Next dy

     ' dr, dg and db record each response's sign, so the squaring below keeps it.
     If i < 0 Then
      dr = -1
     Else
      dr = 1
     End If

     If b < 0 Then
      dg = -1
     Else
      dg = 1
     End If

     If r < 0 Then
      db = -1
     Else
      db = 1
     End If

     ' Signed square, scaled by 1/255 and centred on 128. A response of 30 gives 900/255 + 128,
     ' about 131.5; -30 gives about 124.5; a flat area stays at 128.
     i = dr * i * i / 255.0F + 128
     b = dg * b * b / 255.0F + 128
     r = db * r * r / 255.0F + 128

     ' Clamp color channels
     If i < 0 Then i = 0
     ' Responses beyond about plus or minus 180 saturate at 255 or 0 here.
     If i > 255 Then i = 255
     If b < 0 Then b = 0
     If b > 255 Then b = 255
     If r < 0 Then r = 0
     If r > 255 Then r = 255

     Select Case Grayscale
      ' Rec. 709 luminance weights. They sum to 1, so the result stays within 0-255.
      Case ImageRGB.GrayscaleMethod.Luminance
       gray = CType(i * 0.212671F + b * 0.71516F + r * 0.072169F, Byte)
      ' Lightness is the mean of the largest and smallest channels, which the nested tests find;
      ' channels 200, 120, 40 give (200 + 40) / 2 = 120. A GrayscaleMethod other than these two
      ' leaves gray at its previous value.
      Case ImageRGB.GrayscaleMethod.Lightness
       If i > b Then
        If i > r Then
         If b > r Then
          gray = CType((i + r) / 2, Byte)
         Else
          gray = CType((i + b) / 2, Byte)
         End If
        Else
         gray = CType((r + b) / 2, Byte)
        End If
       Else
        If b > r Then
         If i > r Then
          gray = CType((b + r) / 2, Byte)
         Else
          gray = CType((b + i) / 2, Byte)
         End If
        Else
         gray = CType((r + i) / 2, Byte)
        End If
       End If
     End Select

     If isGrayscale Then

      ' m_DeltaLUT(gray) * 255 gives back clamp(gray + delta, 0, 255), so the gray relief is
      ' shifted by the Color's brightness.
      m = m_DeltaLUT(gray)
      gray = CType(m * 255, Byte)

      dest(x, y).Red = gray
      dest(x, y).Green = gray
      dest(x, y).Blue = gray
      dest(x, y).Alpha = 255
     Else

      ' Only Lightness is replaced, and SyncRGB then recomputes the RGB channels, which are read
      ' on a 0-1 scale and multiplied by 255. Hue and saturation come from Color.
      hsl = m_ColorHSL

      hsl.Lightness = m_DeltaLUT(gray)
      hsl.SyncRGB()
      dest(x, y).Red = CType(hsl.Red * 255, Byte)
      dest(x, y).Green = CType(hsl.Green * 255, Byte)
      dest(x, y).Blue = CType(hsl.Blue * 255, Byte)
      dest(x, y).Alpha = 255
     End If

    End If
   Next y

   ' The test fires at columns 0, 128, 256 and so on, and reports the fraction of columns done.
   If (x And 127) = 0 Then
    controller.Update(x / width)
   End If
  Next x

  controller.Finish()

  Return dest
 End Function
 ''' <summary>
 ''' Builds a grayscale copy and runs both kernels over it. It turns the pair of responses into one
 ''' signed amount and adds that amount equally to the original Red, Green and Blue, so hues are
 ''' kept and only brightened or darkened.
 ''' </summary>
 Private Function ApplyColor( _
  ByVal controller As ITaskController, _
  ByVal image As ImageRGB(,) _
  ) As ImageRGB(,)

  controller.Start("Embossing image")

  '== Regular embossing =============================================

  Dim x As Integer, x0 As Integer, x1 As Integer
  Dim y As Integer, y0 As Integer, y1 As Integer
  Dim dx As Integer, dy As Integer
  Dim width As Integer, height As Integer
  Dim eposterPixel As ImageRGB
  Dim gray(,) As ImageRGB
  Dim dest(,) As ImageRGB
  Dim r0 As Single
  Dim g0 As Single
  Dim b0 As Single
  Dim c0 As Integer
  Dim p As Double
  Dim m As Single
  Dim f0 As Single, f1 As Single

  ' Obtain image size
  width = image.GetUpperBound(0) + 1
  height = image.GetUpperBound(1) + 1
  ' Create grayscale version of image
  gray = ImageRGB.CreateGrayscaleImage(Me.Grayscale, image)
  ' Setup destination array
  dest = New ImageRGB(width - 1, height - 1) {}

  ' White border fill, as in ApplyMonochrome.
  eposterPixel = New ImageRGB(255, 255, 255)

  ' Clamp values
  y1 = height - m_KernelSize
  ' Same border rule as ApplyMonochrome: windows that do not fit leave white pixels, m_Offset
  ' pixels wide on every side.
  x1 = width - m_KernelSize

  ' Solidify kernel is done when this method is called

  ' Process destination scanlines
  For x = 0 To width - 1

   ' Enumerate destination columns
   x0 = x - m_Offset

   For y = 0 To height - 1

    ' Enumerate destination rows
    y0 = y - m_Offset

    If y0 < 0 OrElse x0 < 0 OrElse y0 > y1 OrElse x0 > x1 Then
     ' Outside

     dest(x, y) = eposterPixel

    Else
     ' Inside

     ' Compute laplacian convolution
     f0 = 0
     f1 = 0
     For dx = 0 To m_KernelSize - 1
      For dy = 0 To m_KernelSize - 1

       ' Only the Red channel of the grayscale copy is read.
       c0 = gray(x0 + dx, y0 + dy).Red
       f0 += c0 * m_Kernel0(dx, dy)
       ' Both sums use the same window, giving the response to the direction kernel (f0) and to
       ' its quarter-turned partner (f1).
       f1 += c0 * m_Kernel1(dx, dy)
      Next dy
     Next dx

     ' Use derivative kernels to compute intensity
     p = 1.0 - 2.0 * Abs(Atan2(CType(f1, Double), CType(f0, Double))) / PI
     ' p = 1 - 2|atan2(f1, f0)|/pi. It is 1 when the response lies wholly on a positive f0, 0 when
     ' f0 is zero, and -1 when it lies wholly on a negative f0; m is the response length times p.
     ' For example, f0 = f1 = 20 gives an angle of pi/4, p = 0.5, a length of about 28.3 and m of
     ' about 14.1.
     m = Sqrt(f0 * f0 + f1 * f1) * p
     ' Signed square over 255, as in ApplyMonochrome: m = 14.1 becomes about 0.78, m = -30 becomes
     ' about -3.53, and zero stays zero.
     m = Math.Sign(m) * m * m / 255.0F
     ' The same amount is added to all three source channels before clamping.
     r0 = image(x, y).Red + m
     g0 = image(x, y).Green + m
     b0 = image(x, y).Blue + m

     ' Clamp color channels
     If r0 < 0 Then r0 = 0
     If r0 > 255 Then r0 = 255
     If g0 < 0 Then g0 = 0
     If g0 > 255 Then g0 = 255
     If b0 < 0 Then b0 = 0
     If b0 > 255 Then b0 = 255

     ' The values are already clamped to 0-255, so the rounding Byte conversion cannot overflow.
     dest(x, y).Red = CType(r0, Byte)
     dest(x, y).Green = CType(g0, Byte)
     dest(x, y).Blue = CType(b0, Byte)
     dest(x, y).Alpha = 255


    End If
   Next y

   ' Progress is reported every 128 columns, as in ApplyMonochrome.
   If (x And 127) = 0 Then
    controller.Update(x / width)
   End If
  Next x

  controller.Finish()

  Return dest
 End Function
End Class
