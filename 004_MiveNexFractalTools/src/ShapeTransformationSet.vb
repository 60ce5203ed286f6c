' ShapeTransformationSet maps a point (x, y), plus an iteration count called dwell, to a single
' delta value. It uses one ShapeTransformation, or two that are combined by a ProcessingDirective.
' ComputeShapeDelta works in two passes: it stores each active shape's result in that shape's
' Delta field, then combines the stored Deltas according to Directive. Solidify must run after
' Directive or a shape Type changes and before ComputeShapeDelta, because it sets the flag that
' decides whether the polar angle is computed. Load and Save read and write the same XML layout,
' and the second shape is persisted only for two-shape directives.
Option Explicit On
Option Strict On

Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools

  ''' <summary>
  ''' The constructor sizes Shape to two entries. Copy, Equals and ComputeShapeDelta index both
  ''' entries without checking the array length, so Shape must keep at least two elements.
  ''' </summary>
  Public Class ShapeTransformationSet
    Implements ICloneable

    ' member data
    Private Const Default_Directive As ProcessingDirective = ProcessingDirective.Shape1

    ' public member data
    Public Directive As ProcessingDirective
    ''' <summary>
    ''' Index 0 is used by every directive and index 1 only by the two-shape directives.
    ''' ComputeShapeDelta writes each entry's Delta field as scratch state between its two passes.
    ''' </summary>
    Public Shape() As ShapeTransformation

    ' element name
    Public Const ElementName As String = "ShapeTransformationSet"

    ' set by Solidify
    Private m_RequiresAngle As Boolean

    ' constants
    Private Const m_2pi As Double = 2.0# * Math.PI ' the value of 2 * pi
    Private Const m_pio2 As Double = 0.5 * Math.PI ' the value of pi / 2
    Private Const m_Sqr2 As Double = 1.4142135623730951 ' the value of the square root of 2
    Private Const m_Sqr3 As Double = 1.7320508075688772 ' the value of the square root of 3
    Private Const m_Sqr3o2 As Double = 0.8660254037844386 ' the value of the square root of 3 / 2
    Private Const m_1oSqr2 As Double = 0.7071067811865476 ' the value of 1 / the square root of 2

    '**************************************
    ' enumerations
    '**************************************
    Public Enum ProcessingDirective
      ''' <summary>
      ''' The integer values are written to XML by Save and also index the
      ''' ProcessingDirectiveDescriptors table, so renumbering them breaks saved files and the
      ''' labels shown for each directive.
      ''' </summary>
      Shape1 = 0
      MinDelta = 1
      MaxDelta = 2
      AddDelta = 3
      SubDelta = 4
      MulDelta = 5
      DivDelta = 6
      PowDelta = 7

      ArithmeticMean = 8
      GeometricMean = 9
      HarmonicMean = 10
      QuadraticMean = 11

      AngleBlend4 = 12
      AngleBlend6 = 13
      AngleBlend8 = 14
      AngleBlend12 = 15
      AngleBlend16 = 16

      DwellBlend2 = 17
      DwellBlend4 = 18
      DwellBlend6 = 19
      DwellBlend8 = 20
      DwellBlend12 = 21
    End Enum ' ProcessingDirective definition

    '**************************************
    ' static accessor functions
    '**************************************
    Public Shared Function ProcessingDirectiveDescriptors() As String()
      ' The Static local keeps the array between calls, so it is built once and every caller
      ' receives the same array instance; a change a caller makes to an element is seen by later
      ' callers.
      Static descriptors() As String

      If descriptors Is Nothing Then
        ' An upper bound of 21 gives 22 slots, indices 0 through 21, one per enum value.
        descriptors = New String(21) {}
        descriptors(0) = "Shape 1"
        descriptors(1) = "Minimum"
        descriptors(2) = "Maximum"
        descriptors(3) = "Sum"
        descriptors(4) = "Difference"
        descriptors(5) = "Product"
        descriptors(6) = "Quotient"
        descriptors(7) = "Power"

        descriptors(8) = "Arithmetic Mean"
        descriptors(9) = "Geometric Mean"
        descriptors(10) = "Harmonic Mean"
        descriptors(11) = "Quadratic Mean"

        descriptors(12) = "Angle Blend 2"
        descriptors(13) = "Angle Blend 4"
        descriptors(14) = "Angle Blend 6"
        descriptors(15) = "Angle Blend 8"
        descriptors(16) = "Angle Blend 12"

        descriptors(17) = "Dwell Blend 2"
        descriptors(18) = "Dwell Blend 4"
        descriptors(19) = "Dwell Blend 6"
        descriptors(20) = "Dwell Blend 8"
        descriptors(21) = "Dwell Blend 12"
      End If
      Return descriptors
    End Function ' ProcessingDirectiveDescriptors definition

    '**************************************
    ' constructors
    '**************************************
    Public Sub New()
      ' set default values
      Directive = Default_Directive

      ' size the shape array
      ReDim Shape(1)

      ' initialize the shape transformation object
      Shape(0) = New ShapeTransformation
      Shape(1) = New ShapeTransformation
      Return
    End Sub ' New

    '**************************************
    ' load
    '**************************************
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
      ' get the element name
      If Not xtr.IsElement(ElementName) Then
        ' The reader must already be positioned on this set's start element; any other element
        ' aborts the load with a generic exception.
        Throw New Exception("bad file format")
      End If

      ' load the directive
      Directive = CType(xtr.LoadAttribute("Directive", GetType(ProcessingDirective), Default_Directive), ProcessingDirective)

      ' load the shape transformations
      If Directive = ProcessingDirective.Shape1 Then
        ' Read advances from the parent element to the first child before each ShapeTransformation
        ' loads. For Shape1 only one child is read, so Shape(1) keeps whatever values it held
        ' before Load.
        xtr.Read()
        Shape(0).Load(xtr)
      Else
        xtr.Read()
        Shape(0).Load(xtr)

        ' The second child is read only for two-shape directives, matching the order Save writes
        ' them in.
        xtr.Read()
        Shape(1).Load(xtr)
      End If

      ' read past the element
      xtr.Read()
      Return
    End Sub ' Load

    '**************************************
    ' save
    '**************************************
    Friend Sub Save(ByVal xtw As XmlTextWriterEx)
      ' save the element name
      xtw.WriteStartElement(ElementName)

      ' save the directive
      xtw.SaveAttribute("Directive", CInt(Directive), 0)

      ' save the shape transformations
      If Directive = ProcessingDirective.Shape1 Then
        ' This mirrors Load: Shape1 writes one child, and any other directive writes two.
        Shape(0).Save(xtw)
      Else
        Shape(0).Save(xtw)
        Shape(1).Save(xtw)
      End If

      ' end the element
      xtw.WriteEndElement()
      Return
    End Sub ' Save

    '**************************************
    ' Copy
    '**************************************
    Public Sub Copy(ByVal source As ShapeTransformationSet)
      ' Values are copied into this set's existing ShapeTransformation objects rather than sharing
      ' the source's references. Shape(1) is copied even under Shape1. m_RequiresAngle is not
      ' copied, so Solidify must run on the target before computing.
      Directive = source.Directive
      Shape(0).Copy(source.Shape(0))
      Shape(1).Copy(source.Shape(1))
      Return
    End Sub ' Copy

    '**************************************
    ' Equals
    '**************************************
    Public Function Equals(ByVal target As ShapeTransformationSet) As Boolean
      ' Shape(1) is compared even when Directive is Shape1, so two Shape1 sets that differ only in
      ' the unused second shape compare unequal. target must not be Nothing.
      If _
        (Directive <> target.Directive) OrElse _
        (Shape(0).Equals(target.Shape(0)) = False) OrElse _
        (Shape(1).Equals(target.Shape(1)) = False) Then
        Return False
      End If

      Return True
    End Function ' Equals

    '**************************************
    ' Clone
    '**************************************
    Public Function Clone() As ShapeTransformationSet
      ' New creates two fresh ShapeTransformation objects, and Copy fills them, so the clone does
      ' not hold the source's shape references.
      Dim sts As New ShapeTransformationSet
      sts.Copy(Me)
      Return sts
    End Function ' Clone

    ''' <summary>
    ''' The ICloneable path delegates to the typed Clone, so both paths return the same kind of
    ''' copy.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return Clone()
    End Function

    '**************************************
    ' Solidify
    '**************************************
    Public Sub Solidify()
      ' finialize the shape transformations objects
      If Directive = ProcessingDirective.Shape1 Then
        ' set the angle
        m_RequiresAngle = ShapeTransformation.ShapeTypeDescriptors()(CInt(Shape(0).Type)).RequiresAngle
      Else
        ' set the angle
        m_RequiresAngle = CBool(IIf(ShapeTransformation.ShapeTypeDescriptors()(CInt(Shape(0).Type)).RequiresAngle OrElse _
         ShapeTransformation.ShapeTypeDescriptors()(CInt(Shape(1).Type)).RequiresAngle, 1, 0))
      End If
      ' m_RequiresAngle is now True when any active shape's type descriptor asks for an angle.
      ' ComputeShapeDelta skips Atan2 otherwise and leaves angle at 0, so angle-based shapes give
      ' direction-independent results until this runs.
      Return
    End Sub ' Solidify

    '**************************************
    ' Label
    '**************************************
    Public Function Label() As String
      ' The result is assigned through the function name, giving "Shape: A" for Shape1 or "Shape:
      ' A / B blend" for two shapes.
      If Directive = ProcessingDirective.Shape1 Then
        Label = "Shape: " & Shape(0).Name()
      Else
        Label = "Shape: " & Shape(0).Name() & " / " & Shape(1).Name() & " blend"
      End If
    End Function ' Label

    '**************************************
    ' ComputeShapeDelta
    '**************************************
    Public Function ComputeShapeDelta(ByVal dwell As Integer, ByVal x As Double, ByVal y As Double) As Double
      '
      ' computes the shape delta of the point (x, y) for the selected
      ' shape transformations
      '
      Dim angle, ax, ay, rx, ry, s, rsum, m, t1, t2 As Double
      Dim sh As ShapeTransformation

      '
      ' compute the angle
      '
      If m_RequiresAngle Then
        ' Atan2 returns a value in (-π, π], measured from the positive x axis. This is the angle
        ' that the conic, parabola, cardioid, flower, star and gear cases read.
        angle = Math.Atan2(y, x)
      End If

      '
      ' get the abs
      '
      ax = x
      ' ax and ay are absolute copies used by the polygon cases and by the angle blends. x and y
      ' keep their signs for Atan2, the triangles and the rotated shapes.
      ay = y

      If ax < 0.0# Then
        ax = -ax
      End If
      If ay < 0.0# Then
        ay = -ay
      End If

      '
      ' compute the shape tranformations
      '
      For nShape As Integer = 0 To CInt(IIf(Directive = ProcessingDirective.Shape1, 0, 1))
        '
        ' transform x and y based on shape(nShape)
        '
        sh = Shape(nShape)

        Dim r, rsq As Double

        ' For the polygon-style cases, Delta is rsq times the squared length of the point where
        ' the ray from the origin through (x, y) meets the unit shape's edge. This gives the
        ' squared boundary radius in that direction.
        r = sh.ArgR
        rsq = r * r

        With sh
          Select Case .Type
            ' For a circle the boundary radius is ArgR in every direction, so Delta is simply ArgR
            ' squared.
            Case ShapeTransformation.ShapeType.Circle
              .Delta = rsq
            ' The polar form of an ellipse gives the squared radius a²b²/(a²sin²+b²cos²), with
            ' semi-axis ArgR along x and ArgS along y. At angle 0 this reduces to ArgR².
            Case ShapeTransformation.ShapeType.Ellipse
              Dim cx, cy, rs As Double

              cx = Math.Cos(angle)
              cy = Math.Sin(angle)
              rx = rsq
              rs = .ArgS * .ArgS
              .Delta = rx * rs / (rx * cy * cy + rs * cx * cx)
            ' The parabola variants use the polar radius 2r/(1±cos) or 2r/(1±sin), squared. 1A
            ' gives rsq at angle 0 and grows without bound as the angle nears π.
            Case ShapeTransformation.ShapeType.Parabola1A
              Dim cx As Double

              cx = Math.Cos(angle)
              .Delta = (4.0# * rsq) / ((1.0# + cx) * (1.0# + cx))
            Case ShapeTransformation.ShapeType.Parabola1B
              Dim cx As Double

              cx = Math.Cos(angle)
              .Delta = (4.0# * rsq) / ((1.0# - cx) * (1.0# - cx))
            Case ShapeTransformation.ShapeType.Parabola2A
              Dim cy As Double

              cy = Math.Sin(angle)
              .Delta = (4.0# * rsq) / ((1.0# + cy) * (1.0# + cy))
            Case ShapeTransformation.ShapeType.Parabola2B
              Dim cy As Double
              cy = Math.Sin(angle)
              .Delta = (4.0# * rsq) / ((1.0# - cy) * (1.0# - cy))
            ' The semi-axes are halved (ArgR/2 and ArgS/2). The denominator changes sign across
            ' the asymptotes, so Delta can be negative here; MinDelta and MaxDelta compare
            ' magnitudes for that reason.
            Case ShapeTransformation.ShapeType.HyperbolaA
              Dim cx, cy, rs As Double

              cx = Math.Cos(angle)
              cy = Math.Sin(angle)
              rx = rsq * 0.25#
              rs = .ArgS * .ArgS * 0.25!
              .Delta = rx * rs / (rs * cx * cx - rx * cy * cy)
            Case ShapeTransformation.ShapeType.HyperbolaB
              Dim cx, cy, rs As Double

              cx = Math.Cos(angle)
              cy = Math.Sin(angle)
              rx = rsq * 0.25#
              rs = .ArgS * .ArgS * 0.25!
              .Delta = rx * rs / (rx * cy * cy - rs * cx * cx)
            ' rsq·(1 + (minor/major)²) is the squared distance to the square's side along the ray.
            ' For example, r=1 and (2, 1) gives 1·(1 + 0.25) = 1.25, the point (1, 0.5).
            Case ShapeTransformation.ShapeType.Square
              If ax = 0.0# AndAlso ay = 0.0# Then
                .Delta = rsq
              Else
                t1 = x * x
                t2 = y * y
                If ax > ay Then
                  rx = t2 / t1
                Else
                  rx = t1 / t2
                End If
                .Delta = rsq + rsq * rx
              End If
            ' ArgS is the ratio of half-height to half-width. The ray hits a vertical side when
            ' ArgS·ax > ay; otherwise rsq is scaled by ArgS² for the top side. For example,
            ' ArgS=0.5 and (1, 1) gives 0.25·(1 + 1) = 0.5, the point (0.5, 0.5).
            Case ShapeTransformation.ShapeType.Rectangle
              If ax = 0.0# AndAlso ay = 0.0# Then
                .Delta = rsq
              Else
                t1 = x * x
                t2 = y * y
                If .ArgS * ax > ay Then
                  rx = t2 / t1
                Else
                  rsq *= .ArgS * .ArgS
                  rx = t1 / t2
                End If
                .Delta = rsq + rsq * rx
              End If
            ' The unit triangle has vertices (-1, 0) and (0.5, ±√3/2). Rays within 60° of +x hit
            ' the edge x = 0.5; the others hit a slanted edge solved along the ray. For example,
            ' (1, 0) gives (0.5, 0), so Delta = 0.25·rsq.
            Case ShapeTransformation.ShapeType.TriangleA
              If ax = 0.0# AndAlso ay = 0.0# Then
                .Delta = rsq
              Else
                If x > 0 AndAlso ay / ax < m_Sqr3 Then
                  rx = 0.5
                  ry = rx * ay / ax
                Else
                  ' A point on the negative x axis has no slanted-edge solution, because the
                  ' formula divides by ay. It maps straight to the vertex (-1, 0).
                  If y = 0.0# Then
                    rx = -1.0#
                    ry = 0.0#
                  Else
                    ry = m_Sqr3 / (3.0# - m_Sqr3 * x / ay)
                    rx = ry * x / ay
                  End If
                End If
                .Delta = rsq * (rx * rx + ry * ry)
              End If
            ' This mirrors TriangleA about the y axis: vertices (1, 0) and (-0.5, ±√3/2), flat
            ' edge x = -0.5, and the vertex (1, 0) for the positive x axis.
            Case ShapeTransformation.ShapeType.TriangleB
              If ax = 0.0# AndAlso ay = 0.0# Then
                .Delta = rsq
              Else
                If x < 0 AndAlso ay / ax < m_Sqr3 Then
                  rx = -0.5
                  ry = rx * ay / ax
                Else
                  If y = 0.0# Then
                    rx = 1.0#
                    ry = 0.0#
                  Else
                    ry = m_Sqr3 / (3.0# + m_Sqr3 * x / ay)
                    rx = ry * x / ay
                  End If
                End If
                .Delta = rsq * (rx * rx + ry * ry)
              End If
            ' The edge |x|+|y| = 1 along slope m = minor/major gives the coordinates 1/(m+1) and
            ' m/(m+1). For example, (1, 1) gives (0.5, 0.5), so Delta = 0.5·rsq.
            Case ShapeTransformation.ShapeType.Diamond
              If ax = 0.0# AndAlso ay = 0.0# Then
                .Delta = rsq
              Else
                If ax > ay Then
                  rx = 1.0# / (ay / ax + 1.0#)
                  ry = 1.0# - rx
                Else
                  ry = 1.0# / (ax / ay + 1.0#)
                  rx = 1.0# - ry
                End If
                .Delta = rsq * (rx * rx + ry * ry)
              End If
            ' The unit hexagon has vertices at (±1, 0) and a flat top at y = √3/2. B first rotates
            ' the point by 30°, then both fold into the first quadrant. For example, (1, 0) gives
            ' Delta = rsq, and (0, 1) reaches the top edge, so Delta = 0.75·rsq.
            Case ShapeTransformation.ShapeType.HexagonA, _
                ShapeTransformation.ShapeType.HexagonB
              If .Type = ShapeTransformation.ShapeType.HexagonA Then
                rx = x
                ry = y
              Else
                rx = x * m_Sqr3o2 - y * 0.5
                ry = x * 0.5 + y * m_Sqr3o2
              End If
              If rx < 0.0# Then
                rx = -rx
              End If
              If ry < 0.0# Then
                ry = -ry
              End If
              If rx = 0.0# AndAlso ry = 0.0# Then
                .Delta = rsq
              Else
                ' s = 0 selects the slanted edge √3x + y = √3, used when the folded angle is under
                ' 60°. s = 1 selects the top edge.
                If rx > ry Then
                  s = 0.0#
                Else
                  If rx / ry > 0.5773502691896258 Then ' 1 / the square root of 3
                    s = 0.0#
                  Else
                    s = 1.0#
                  End If
                End If
                If s = 0.0# Then
                  t1 = ry / rx
                  t2 = m_Sqr3 / (t1 + m_Sqr3)
                  rx = t2
                  ry = t1 * rx
                Else
                  rx = rx / ry * m_Sqr3o2
                  ry = m_Sqr3o2
                End If
                .Delta = rsq * (rx * rx + ry * ry)
              End If
            ' B rotates the point with fixed coefficients, then both variants fold into the first
            ' quadrant and intersect the ray with an edge. The axis directions give Delta = rsq,
            ' for example (1, 0) or (0, 1).
            Case ShapeTransformation.ShapeType.OctagonA, _
                ShapeTransformation.ShapeType.OctagonB
              If .Type = ShapeTransformation.ShapeType.OctagonA Then
                rx = x
                ry = y
              Else
                rx = x * 0.9238795325112867 - y * 0.3826834323650898
                ry = x * 0.3826834323650898 + y * 0.9238795325112867
              End If
              If rx < 0.0# Then
                rx = -rx
              End If
              If ry < 0.0# Then
                ry = -ry
              End If
              If (rx = 0.0# AndAlso ry = 0.0#) Then
                .Delta = rsq
              Else
                If (rx > ry) Then
                  m = ry / rx
                  ' A zero slope is handled separately because the other branch computes ry = rx /
                  ' m.
                  If (m = 0.0#) Then
                    rx = 1.0#
                    ry = 0.0#
                  Else
                    t1 = m_1oSqr2 / (m * 0.2928932188134524 + m_1oSqr2)
                    rx = t1
                    ry = m * rx
                  End If
                Else
                  m = rx / ry
                  If (m = 0.0#) Then
                    rx = 0.0#
                    ry = 1.0#
                  Else
                    t1 = m / (1.0# - m * -0.2928932188134524 / m_1oSqr2)
                    rx = t1
                    ry = rx / m
                  End If
                End If
                .Delta = rsq * (rx * rx + ry * ry)
              End If
            ' The curve |x|^m + |y|^m = 1 is solved along the ray, and ArgS ≤ 0 falls back to
            ' 0.666667. For example, ArgS = 2 turns the shape into a circle: (1, 1) gives rx = ry
            ' = √0.5, so Delta = rsq.
            Case ShapeTransformation.ShapeType.Astroid
              If ax = 0.0# AndAlso ay = 0.0# Then
                .Delta = rsq
              Else
                If .ArgS <= 0.0# Then
                  m = 0.666667
                Else
                  m = .ArgS
                End If
                If ax > ay Then
                  rx = Math.Pow(1.0# / (Math.Pow((ay / ax), m) + 1.0#), (1.0# / m))
                  ry = rx * ay / ax
                Else
                  ry = Math.Pow(1.0# / (Math.Pow((ax / ay), m) + 1.0#), (1.0# / m))
                  rx = ry * ax / ay
                End If
                .Delta = rsq * (rx * rx + ry * ry)
              End If
            ' Here ArgR is the amplitude, not a scale: Delta = (1 ± r·cos)², so at angle 0
            ' CardioidA gives (1 + r)².
            Case ShapeTransformation.ShapeType.CardioidA
              rx = (1.0# + r * Math.Cos(angle))
              .Delta = rx * rx
            Case ShapeTransformation.ShapeType.CardioidB
              rx = (1.0# - r * Math.Cos(angle))
              .Delta = rx * rx
            ' A circle of radius m = ArgR/ArgN rolls inside (Flower1) or outside (Flower2) one of
            ' radius r, using angle as the curve parameter. Unlike most cases, Delta is the
            ' squared distance squared again, a fourth power.
            Case ShapeTransformation.ShapeType.Flower1A
              m = r / .ArgN
              rsum = r - m
              s = rsum * angle / m
              rx = rsum * Math.Cos(angle) - m * Math.Cos(s)
              ry = rsum * Math.Sin(angle) + m * Math.Sin(s)
              t1 = rx * rx + ry * ry
              .Delta = t1 * t1
            Case ShapeTransformation.ShapeType.Flower1B
              m = r / .ArgN
              rsum = r - m
              s = rsum * angle / m
              rx = rsum * Math.Cos(angle) + m * Math.Cos(s)
              ry = rsum * Math.Sin(angle) - m * Math.Sin(s)
              t1 = rx * rx + ry * ry
              .Delta = t1 * t1
            Case ShapeTransformation.ShapeType.Flower2A
              m = r / .ArgN
              rsum = r + m
              s = rsum * angle / m
              rx = rsum * Math.Cos(angle) - m * Math.Cos(s)
              ry = rsum * Math.Sin(angle) - m * Math.Sin(s)
              t1 = rx * rx + ry * ry
              .Delta = t1 * t1
            Case ShapeTransformation.ShapeType.Flower2B
              m = r / .ArgN
              rsum = r + m
              s = rsum * angle / m
              rx = rsum * Math.Cos(angle) + m * Math.Cos(s)
              ry = rsum * Math.Sin(angle) + m * Math.Sin(s)
              t1 = rx * rx + ry * ry
              .Delta = t1 * t1
            ' The Flower, Star and Gear cases use a polar radius rsum whose lobe count follows
            ' ArgN and depth follows ArgS, with Delta = rsum². For example, Flower3A at angle 0
            ' gives 0.5·(r + ArgS·r), and Star1A with ArgS 0.5 gives 0.5·r.
            Case ShapeTransformation.ShapeType.Flower3A
              rsum = 0.5 * (r + .ArgS * r * Math.Cos(.ArgN * angle))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.Flower3B
              rsum = 0.5 * (r + .ArgS * r * Math.Cos(Math.PI + .ArgN * angle))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.Flower4A
              rsum = 0.5 * (r + .ArgS * r * Math.Abs(Math.Cos(0.5 * .ArgN * angle)))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.Flower4B
              rsum = 0.5 * (r + .ArgS * r * Math.Abs(Math.Sin(0.5 * .ArgN * angle)))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.Star1A
              rsum = (r - .ArgS * r * Math.Abs(Math.Cos(0.5 * .ArgN * angle)))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.Star1B
              rsum = (r - .ArgS * r * Math.Abs(Math.Sin(0.5 * .ArgN * angle)))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.Star2A
              rsum = (r - .ArgS * r * Math.Sqrt(Math.Abs(Math.Cos(0.5 * .ArgN * angle))))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.Star2B
              rsum = (r - .ArgS * r * Math.Sqrt(Math.Abs(Math.Sin(0.5 * .ArgN * angle))))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.GearA
              rsum = (r - .ArgS * r * Math.Abs((Math.Cos(0.5 * .ArgN * angle) ^ 8)))
              .Delta = rsum * rsum
            Case ShapeTransformation.ShapeType.GearB
              rsum = (r - .ArgS * r * Math.Abs((Math.Sin(0.5 * .ArgN * angle) ^ 8)))
              .Delta = rsum * rsum
            ' r·(|cos|^S + |sin|^S)^(-1/S) is evaluated at angle·ArgN/4. With ArgS = 2 the sum is
            ' 1, so the shape becomes a circle of radius r.
            Case ShapeTransformation.ShapeType.SuperEllipse
              rsum = (r * (((Math.Abs(Math.Cos(0.25 * angle * (.ArgN))) ^ .ArgS) + (Math.Abs(Math.Sin(0.25 * angle * (.ArgN))) ^ .ArgS)) ^ ((-1.0! / .ArgS))))
              .Delta = rsum * rsum
            ' This is a polar conic with eccentricity ArgS. Multiplying by Sign keeps the sign of
            ' rsum, so a negative denominator gives a negative Delta. For example, ArgS=0.5,
            ' ArgN=1 and angle 0 give r/3, so Delta = r²/9.
            Case ShapeTransformation.ShapeType.ConicA
              rsum = (r * Math.Abs(.ArgS) / (1.0# + .ArgS * Math.Cos(angle * .ArgN)))
              .Delta = rsum * rsum * Math.Sign(rsum)
            Case ShapeTransformation.ShapeType.ConicB
              rsum = (r * Math.Abs(.ArgS) / (1.0# + .ArgS * Math.Sin(angle * .ArgN)))
              .Delta = rsum * rsum * Math.Sign(rsum)
            ' x² + y² - |xy| is computed on the raw point, with B rotated by 45°, so ArgR has no
            ' effect. For example, (1, 1) gives 1.
            Case ShapeTransformation.ShapeType.CrossA, _
              ShapeTransformation.ShapeType.CrossB
              If .Type = ShapeTransformation.ShapeType.CrossA Then
                rx = x
                ry = y
              Else
                rx = x * m_1oSqr2 - y * m_1oSqr2
                ry = x * m_1oSqr2 + y * m_1oSqr2
              End If
              t1 = rx * rx
              t2 = ry * ry
              m = rx * ry
              If m < 0.0# Then
                m = -m
              End If
              .Delta = t1 + t2 - m
            ' This is like Cross, but it subtracts (xy)², so the value can go negative. For
            ' example, (2, 1) gives 4 + 1 - 4 = 1.
            Case ShapeTransformation.ShapeType.HyperCrossA, _
                ShapeTransformation.ShapeType.HyperCrossB
              If (.Type = ShapeTransformation.ShapeType.HyperCrossA) Then
                rx = x
                ry = y
              Else
                rx = x * m_1oSqr2 - y * m_1oSqr2
                ry = x * m_1oSqr2 + y * m_1oSqr2
              End If
              t1 = rx * rx
              t2 = ry * ry
              m = rx * ry
              .Delta = t1 + t2 - m * m
          End Select
          ' return the delta directly if only one shape transformation selected
          If Directive = ProcessingDirective.Shape1 Then
            ' With a single shape, the first pass returns at once and the combination step below
            ' is never reached.
            Return .Delta
          End If
        End With
      Next

      '
      ' process the deltas
      '
      Dim dd As Double
      ' These aliases read the Delta values that the loop just stored on each shape.
      Dim sh0 As ShapeTransformation = Shape(0)
      Dim sh1 As ShapeTransformation = Shape(1)

      ' A Directive value outside the cases below leaves dd at its default of 0.
      Select Case Directive
        ' arithmetic functions
        Case ProcessingDirective.MinDelta
          Dim x0, x1 As Double
          x0 = sh0.Delta
          x1 = sh1.Delta
          If (x0 < 0.0#) Then
            x0 = -x0
          End If
          If (x1 < 0.0#) Then
            x1 = -x1
          End If
          If x0 < x1 Then
            dd = sh0.Delta
          Else
            dd = sh1.Delta
          End If
        Case ProcessingDirective.MaxDelta
          Dim x0, x1 As Double
          x0 = sh0.Delta
          x1 = sh1.Delta
          If x0 < 0.0# Then
            x0 = -x0
          End If
          If x1 < 0.0# Then
            x1 = -x1
          End If
          If x0 > x1 Then
            dd = sh0.Delta
          Else
            dd = sh1.Delta
          End If
        Case ProcessingDirective.AddDelta
          dd = sh0.Delta + sh1.Delta
        ' SubDelta returns the absolute difference, so its result does not depend on the order of
        ' the two shapes.
        Case ProcessingDirective.SubDelta
          dd = sh0.Delta - sh1.Delta
          If dd < 0.0# Then
            dd = -dd
          End If
        Case ProcessingDirective.MulDelta
          dd = sh0.Delta * sh1.Delta
        ' DivDelta divides the smaller by the larger, so 2 and 8 give 0.25. Both zero give 0,
        ' which avoids 0/0.
        Case ProcessingDirective.DivDelta
          If (sh0.Delta = 0.0# AndAlso sh1.Delta = 0.0#) Then
            dd = 0.0#
          Else
            If (sh0.Delta < sh1.Delta) Then
              dd = sh0.Delta / sh1.Delta
            Else
              dd = sh1.Delta / sh0.Delta
            End If
          End If
        ' PowDelta checks the base first, so 0 to any power gives 0 and a zero exponent gives 1
        ' only for a nonzero base. For example, 4 and 0.5 give 2.
        Case ProcessingDirective.PowDelta
          If (sh0.Delta = 0.0#) Then
            dd = 0.0#
          ElseIf (sh1.Delta = 0.0#) Then
            dd = 1.0#
          Else
            dd = (Math.Abs(sh0.Delta) ^ Math.Abs(sh1.Delta))
          End If

          ' means
        Case ProcessingDirective.ArithmeticMean
          dd = (sh0.Delta + sh1.Delta) / 2.0#
        ' A negative product makes Math.Sqrt return NaN, which can happen with hyperbola or conic
        ' Deltas.
        Case ProcessingDirective.GeometricMean
          dd = Math.Sqrt(sh0.Delta * sh1.Delta)
        ' Both zero are guarded here. For example, 2 and 6 give 24 / 8 = 3.
        Case ProcessingDirective.HarmonicMean
          If (sh0.Delta = 0.0# AndAlso sh1.Delta = 0.0#) Then
            dd = 0.0#
          Else
            dd = (sh0.Delta * sh1.Delta * 2.0#) / (sh0.Delta + sh1.Delta)
          End If
        Case ProcessingDirective.QuadraticMean
          dd = Math.Sqrt(((sh0.Delta * sh0.Delta) + (sh1.Delta * sh1.Delta)) / 2.0#)

          ' angle blend functions
        Case ProcessingDirective.AngleBlend4, _
            ProcessingDirective.AngleBlend6, _
            ProcessingDirective.AngleBlend8, _
            ProcessingDirective.AngleBlend12, _
            ProcessingDirective.AngleBlend16
          ' ax and ay are non-negative, so s lies in [0, π/2] before scaling, and this path does
          ' not depend on m_RequiresAngle.
          s = Math.Atan2(ay, ax)
          Select Case Directive
            Case ProcessingDirective.AngleBlend4
              ' use the original angle
            Case ProcessingDirective.AngleBlend6
              s *= 1.5#
            Case ProcessingDirective.AngleBlend8
              s *= 2.0#
            Case ProcessingDirective.AngleBlend12
              s *= 3.0#
            Case ProcessingDirective.AngleBlend16
              s *= 4.0#
          End Select
          ' The weights |cos| and |sin| repeat as the scaled angle turns. For example, AngleBlend8
          ' at 45° gives s = π/2, so the result is essentially Shape(1)'s Delta.
          rx = Math.Cos(s)
          ry = Math.Sin(s)
          If rx < 0.0# Then
            rx = -rx
          End If
          If ry < 0.0# Then
            ry = -ry
          End If
          dd = (sh0.Delta * rx) + (sh1.Delta * ry)

          ' dwell blend functions
        Case ProcessingDirective.DwellBlend2, _
            ProcessingDirective.DwellBlend4, _
            ProcessingDirective.DwellBlend6, _
            ProcessingDirective.DwellBlend8, _
            ProcessingDirective.DwellBlend12
          Select Case Directive
            Case ProcessingDirective.DwellBlend2
              s = 4.0#
            Case ProcessingDirective.DwellBlend4
              s = 8.0#
            Case ProcessingDirective.DwellBlend6
              s = 12.0#
            Case ProcessingDirective.DwellBlend8
              s = 16.0#
            Case ProcessingDirective.DwellBlend12
              s = 24.0#
          End Select
          ' The dwell is reduced modulo the period s and mapped onto one full turn. For example,
          ' DwellBlend2 (period 4) with dwell 5 gives 1 → π/2, so the weights are 0 and 1 and the
          ' result is Shape(1)'s Delta; dwell 0 gives Shape(0)'s.
          s = m_2pi * (CDbl(dwell) Mod s) / s
          rx = Math.Cos(s)
          ry = Math.Sin(s)
          ' The absolute values keep both weights non-negative; without them a negative dwell or a
          ' later quadrant would subtract.
          If rx < 0.0# Then
            rx = -rx
          End If
          If ry < 0.0# Then
            ry = -ry
          End If
          dd = (sh0.Delta * rx) + (sh1.Delta * ry)
      End Select
      Return dd
    End Function ' ComputeShapeDelta

  End Class ' ShapeTransformationSet

End Namespace
