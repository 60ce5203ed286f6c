' Scores each sample point by its distance to traps: curves and knots of curves, filled polygons,
' parametric shapes, infinite lines and segments. Calls run in order: Initialize clears all lists
' and fixes the global scale, rotation and centre; the Add methods transform each primitive and
' precompute edge data; Solidify turns the lists into level-sorted arrays with bounding boxes and
' 50 by 50 cell indexes; Apply then runs once per point. Apply keeps one best candidate across all
' kinds, where a higher level wins only when the point is inside its band, and reports a signed
' value, an angle, an index and a delta.
Imports System.Math
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools

    ''' <summary>
    ''' The public fields are the saved settings. Every m_ field is build state: Initialize resets
    ''' it and the Add methods and Solidify fill it. Copy, Equals, Clone and the XML methods
    ''' therefore carry settings but no geometry.
    ''' </summary>
    Public Class CurveTrap
        Implements ICloneable

        'Defaults
        Private Const Default_Center As String = "0"
        ''' <summary>
        ''' Degrees; Initialize converts it to radians in m_Ang.
        ''' </summary>
        Private Const Default_Angle As Double = 0
        ''' <summary>
        ''' Initialize also falls back to this value when Scale is 0, because a zero scale would
        ''' collapse every primitive onto Center.
        ''' </summary>
        Private Const Default_Scale As Double = 1
        Private Const Default_AlternateAngle As Boolean = False
        ''' <summary>
        ''' Distance along an infinite line that Apply maps to one full turn of the trap angle when
        ''' AlternateAngle is on.
        ''' </summary>
        Private Const Default_CycleLength As Double = Math.PI * 2
        Private Const Default_ScaleTrapValue As Boolean = False

        ''' <summary>
        ''' The F suffix makes these Single literals, which are widened to Double, so the stored
        ''' value is the Single nearest 0.025 rather than 0.025 exactly.
        ''' </summary>
        Private Const Default_LineWidth As Double = 0.025F
        ''' <summary>
        ''' Used by AddSolidPolygon when it is passed a negative border.
        ''' </summary>
        Private Const Default_Border As Double = 0.025F
        ''' <summary>
        ''' With minimum 0 and power 1 the polygon remap in Apply is the identity, and Apply skips
        ''' it altogether.
        ''' </summary>
        Private Const Default_SolidPolygonMinimumValue As Double = 0
        Private Const Default_SolidPolygonPower As Double = 1

        ''' <summary>
        ''' Global translation, applied after scale and rotation to everything added. It is also the
        ''' centre for the default trap angle and for trap value scaling.
        ''' </summary>
        Public Center As New ComplexValue(Default_Center)
        Public Angle As Double = Default_Angle
        Public Scale As Double = Default_Scale
        ''' <summary>
        ''' When True, Apply takes the angle from the winning primitive instead of around Center:
        ''' arc length, position along an edge, or bearing from the primitive's own centre.
        ''' </summary>
        Public AlternateAngle As Boolean = Default_AlternateAngle
        Public CycleLength As Double = Default_CycleLength
        ''' <summary>
        ''' Copied into m_ScaleTrapValue by Initialize. While it is in effect, every line width
        ''' grows with the point's distance from Center.
        ''' </summary>
        Public ScaleTrapValue As Boolean = Default_ScaleTrapValue

        ''' <summary>
        ''' A point is trapped when its distance to a centreline is at most this value, so the
        ''' visible band is twice this wide. Initialize replaces values of 0 or less with the
        ''' default.
        ''' </summary>
        Public LineWidth As Double = Default_LineWidth
        ''' <summary>
        ''' Floor for polygon output values at or below 1, applied after the power curve.
        ''' InitializeSolidPolygonOptions keeps it in [0, 1).
        ''' </summary>
        Public SolidPolygonMinimumValue As Double = Default_SolidPolygonMinimumValue
        ''' <summary>
        ''' Exponent applied to polygon values at or below 1 before they are lifted by
        ''' SolidPolygonMinimumValue.
        ''' </summary>
        Public SolidPolygonPower As Double = Default_SolidPolygonPower

        'Constants
        Private Const m_2Pi As Double = 2 * Math.PI
        ''' <summary>
        ''' Tolerance used when comparing distances to neighbouring edge lines, and when deciding
        ''' that a point lies on a horizontal polygon edge.
        ''' </summary>
        Private Const m_Eps As Double = 0.000000000001
        ''' <summary>
        ''' Padding added to bounding boxes so that points lying exactly on a box edge still fall
        ''' inside after rounding.
        ''' </summary>
        Private Const m_OptEps As Double = 0.00000001
        ''' <summary>
        ''' The grids are allocated as (49, 49), which gives 50 rows and 50 columns. Changing these
        ''' constants also requires changing those allocations.
        ''' </summary>
        Private Const CellRows As Integer = 50
        Private Const CellCols As Integer = 50

        'Precalculated values
        Private Shared m_Sqrt2 As Double = Math.Sqrt(2)
        Private Shared m_Sqrt3 As Double = Math.Sqrt(3)
        ''' <summary>
        ''' Rotate the OctagonA input by π/8, so OctagonA is OctagonB turned by that angle.
        ''' </summary>
        Private Shared m_CosPiOver8 As Double = Math.Cos(Math.PI / 8)
        Private Shared m_SinPiOver8 As Double = Math.Sin(Math.PI / 8)

        'Fractal options
        Private m_Ang As Double
        Private m_Cos As Double
        Private m_Sin As Double
        ''' <summary>
        ''' Starts at Integer.MaxValue so the first added level replaces it. Apply starts every
        ''' search at this level.
        ''' </summary>
        Private m_MinLevel As Integer

        ''' <summary>
        ''' Only compared with m_MinLevel, in Solidify, to decide whether sorting by level is
        ''' needed.
        ''' </summary>
        Private m_MaxLevel As Integer
        ''' <summary>
        ''' True when Center, Angle or Scale differ from the identity. When it is False, the Add
        ''' methods skip the global transform.
        ''' </summary>
        Private m_TransformActive As Boolean
        ''' <summary>
        ''' Effective trap scaling. It starts from ScaleTrapValue and is cleared as soon as any
        ''' solid shape or solid polygon is added; after that, trapScale stays 1 for every
        ''' primitive.
        ''' </summary>
        Private m_ScaleTrapValue As Boolean

        'Knots - each knot keeps a bit array of the crossings of its curves.
        Private m_KnotArray As New ArrayList
        ''' <summary>
        ''' Array copy of m_KnotArray, made by Solidify for use by Apply.
        ''' </summary>
        Private m_Knot As KnotInfo()
        Private m_KnotCount As Integer = 0

        'Curves - the curves can be closed, or they can be open shapes.
        ' Index and delta are limited to 32767
        Private m_CurveArray As New ArrayList
        Private m_Curve As CurveInfo()
        Private m_CurveCount As Integer = 0

        ''' <summary>
        ''' Number of Hyper curves added. When it equals m_CurveCount, Solidify builds no curve
        ''' bounds and Apply skips the ordinary curve pass.
        ''' </summary>
        Private m_HyperFound As Integer = 0
        ''' <summary>
        ''' Union of the bounds of all non-Hyper curves; filled only when optimizing.
        ''' </summary>
        Private m_CurvesBoundsMin As PointR
        Private m_CurvesBoundsMax As PointR

        'Solid Polygons - closed polygons with a border.
        ' Index and delta are limited to 32767
        Private m_SolidPolygonArray As New ArrayList
        Private m_SolidPolygon As SolidPolygonInfo()
        Private m_SolidPolygonCount As Integer = 0

        ''' <summary>
        ''' True when there are more than 8 polygons; only then is the polygon grid built and used.
        ''' </summary>
        Private m_OptimizingSolidPolygons As Boolean

        ''' <summary>
        ''' Union of the polygon bounds and its size, used to map a point to a grid cell.
        ''' </summary>
        Private m_SolidPolygonsBoundsMin As PointR
        Private m_SolidPolygonsBoundsMax As PointR
        Private m_SolidPolygonsBoundsSize As PointR

        ''' <summary>
        ''' 50 by 50 grid over the polygon union; each cell lists the indexes of the polygons whose
        ''' boxes touch it.
        ''' </summary>
        Private m_SolidPolygonCell As SolidPolygonCellInfo(,)

        'Shapes - shapes are represented by an origin, radius, angle, and shape type.
        ' Index and delta are limited to 32767
        Private m_ShapeArray As New ArrayList
        Private m_Shape As ShapeInfo()
        Private m_ShapeCount As Integer = 0

        ''' <summary>
        ''' True when there are more than 8 shapes; the shape grid is built only then, and only when
        ''' optimizing.
        ''' </summary>
        Private m_OptimizingShapes As Boolean

        Private m_ShapesBoundsMin As PointR
        Private m_ShapesBoundsMax As PointR
        Private m_ShapesBoundsSize As PointR

        ''' <summary>
        ''' Grid of shape indexes spanning m_ShapesBoundsMin to m_ShapesBoundsMax.
        ''' </summary>
        Private m_ShapeCell As ShapeCellInfo(,)

        'Lines - lines are infinite, defined by a point and angle.
        ' Index and delta are limited to 32767
        Private m_LineArray As New ArrayList
        Private m_Line As LineInfo()
        Private m_LineCount As Integer = 0

        'Segments - segments are line pieces defined between two points.
        ' Index and delta are limited to 32767
        Private m_SegmentArray As New ArrayList
        Private m_Segment As SegmentInfo()
        Private m_SegmentCount As Integer = 0

        ''' <summary>
        ''' True when there are more than 8 segments; only then is the segment grid built.
        ''' </summary>
        Private m_OptimizingSegments As Boolean

        Private m_SegmentsBoundsMin As PointR
        Private m_SegmentsBoundsMax As PointR
        Private m_SegmentsBoundsSize As PointR

        ''' <summary>
        ''' Grid of segment indexes over the union of segment boxes.
        ''' </summary>
        Private m_SegmentCell As SegmentCellInfo(,)

        ''' <summary>
        ''' Set by Solidify. It enables every bounds test and grid lookup in Apply, and the 1.01 cap
        ''' on the running minimum.
        ''' </summary>
        Private m_Optimize As Boolean

        ''' <summary>
        ''' Apply scores Hyper curves in a separate pass, and they have no bounds. AddKnot limits
        ''' knots to Sharp or Round, and open curves are forced to Round.
        ''' </summary>
        Public Enum CornerStyles
            Sharp
            Round
            Hyper
        End Enum

        ''' <summary>
        ''' Tags which array MinimumTrapInfo.CurveIndex points into; None means no primitive has
        ''' been recorded yet.
        ''' </summary>
        Private Enum CurveTypes
            None
            Curve
            SolidPolygon
            Shape
            Line
            Segment
        End Enum

        ''' <summary>
        ''' The member order matches the entries of MergeModesDescriptors.
        ''' </summary>
        Public Enum MergeModes
            Blend
            NewAbove
            NewBelow
        End Enum

        ''' <summary>
        ''' Member order matters. ShapeValue and Apply compute polar radius and angle for every
        ''' member after Circle, and AddShape maps values outside TriangleA to LobedFlower8B to
        ''' Circle. In each polar family the digit is the lobe count, the angle multiplier is half
        ''' of it, and the B member swaps cosine and sine.
        ''' </summary>
        Public Enum ShapeType
            TriangleA
            TriangleB
            TriangleC
            TriangleD
            Square
            Diamond
            HexagonA
            HexagonB
            OctagonA
            OctagonB
            Circle
            ''' <summary>
            ''' Every member from here on is evaluated as the polar radius times a factor of the
            ''' angle, so the contour at value R is star-shaped about the centre.
            ''' </summary>
            Star3A
            Star3B
            Star4A
            Star4B
            Star5A
            Star5B
            Star6A
            Star6B
            Star7A
            Star7B
            Star8A
            Star8B
            RoundedStar3A
            RoundedStar3B
            RoundedStar4A
            RoundedStar4B
            RoundedStar5A
            RoundedStar5B
            RoundedStar6A
            RoundedStar6B
            RoundedStar7A
            RoundedStar7B
            RoundedStar8A
            RoundedStar8B
            SharpStar3A
            SharpStar3B
            SharpStar4A
            SharpStar4B
            SharpStar5A
            SharpStar5B
            SharpStar6A
            SharpStar6B
            SharpStar7A
            SharpStar7B
            SharpStar8A
            SharpStar8B
            SpikedStar3A
            SpikedStar3B
            SpikedStar4A
            SpikedStar4B
            SpikedStar5A
            SpikedStar5B
            SpikedStar6A
            SpikedStar6B
            SpikedStar7A
            SpikedStar7B
            SpikedStar8A
            SpikedStar8B
            Nova3A
            Nova3B
            Nova4A
            Nova4B
            Nova5A
            Nova5B
            Nova6A
            Nova6B
            Nova7A
            Nova7B
            Nova8A
            Nova8B
            Boomerang3A
            Boomerang3B
            Boomerang4A
            Boomerang4B
            Boomerang5A
            Boomerang5B
            Boomerang6A
            Boomerang6B
            Boomerang7A
            Boomerang7B
            Boomerang8A
            Boomerang8B
            Windmill3A
            Windmill3B
            Windmill4A
            Windmill4B
            Windmill5A
            Windmill5B
            Windmill6A
            Windmill6B
            Windmill7A
            Windmill7B
            Windmill8A
            Windmill8B
            Thorn3A
            Thorn3B
            Thorn4A
            Thorn4B
            Thorn5A
            Thorn5B
            Thorn6A
            Thorn6B
            Thorn7A
            Thorn7B
            Thorn8A
            Thorn8B
            Gear3A
            Gear3B
            Gear4A
            Gear4B
            Gear5A
            Gear5B
            Gear6A
            Gear6B
            Gear7A
            Gear7B
            Gear8A
            Gear8B
            Thistle3A
            Thistle3B
            Thistle4A
            Thistle4B
            Thistle5A
            Thistle5B
            Thistle6A
            Thistle6B
            Thistle7A
            Thistle7B
            Thistle8A
            Thistle8B
            Flower3A
            Flower3B
            Flower4A
            Flower4B
            Flower5A
            Flower5B
            Flower6A
            Flower6B
            Flower7A
            Flower7B
            Flower8A
            Flower8B
            SharpFlower3A
            SharpFlower3B
            SharpFlower4A
            SharpFlower4B
            SharpFlower5A
            SharpFlower5B
            SharpFlower6A
            SharpFlower6B
            SharpFlower7A
            SharpFlower7B
            SharpFlower8A
            SharpFlower8B
            LobedFlower3A
            LobedFlower3B
            LobedFlower4A
            LobedFlower4B
            LobedFlower5A
            LobedFlower5B
            LobedFlower6A
            LobedFlower6B
            LobedFlower7A
            LobedFlower7B
            LobedFlower8A
            LobedFlower8B
        End Enum

        ''' <summary>
        ''' The array is built once in a Static local and the same instance is returned on every
        ''' call, so a caller that edits it changes later results. The entries follow the
        ''' CornerStyles order.
        ''' </summary>
        Public Shared Function CornerStylesDescriptors() As String()
            Static Descriptor As String()

            If Descriptor Is Nothing Then
                Dim names(2) As String

                names(0) = "Sharp"
                names(1) = "Round"
                names(2) = "Hyper"

                Descriptor = names
            End If

            Return Descriptor
        End Function

        ''' <summary>
        ''' Same caching as CornerStylesDescriptors; the entries follow the MergeModes order.
        ''' </summary>
        Public Shared Function MergeModesDescriptors() As String()
            Static Descriptor As String()

            If Descriptor Is Nothing Then
                Dim names(2) As String

                names(0) = "Blend"
                names(1) = "New Above"
                names(2) = "New Below"

                Descriptor = names
            End If

            Return Descriptor
        End Function

        ''' <summary>
        ''' Square bit matrix of over/under flags for one knot. It is indexed by point positions in
        ''' the knot's full point array, separators included.
        ''' </summary>
        Private Class KnotInfo
            Public N As Integer
            Public Overlay As BitArray

            ''' <summary>
            ''' N is the length of the knot's point array, so 12 positions give 144 bits.
            ''' </summary>
            Public Sub New(ByVal N As Integer)
                Me.N = N
                Overlay = New BitArray(N * N)
            End Sub

            ''' <summary>
            ''' Row-major: with N = 12, SetBit(2, 5) sets bit 2 × 12 + 5 = 29. A set bit (i, j) lets
            ''' the edge starting at position i win over the edge starting at j where both trap the
            ''' point.
            ''' </summary>
            Public Sub SetBit(ByVal i As Integer, ByVal j As Integer, ByVal value As Boolean)
                Overlay.Set((i * N) + j, value)
            End Sub

            ''' <summary>
            ''' Reads the same row-major bit. Apply tests both (i, j) and (j, i) to decide which
            ''' edge lies on top.
            ''' </summary>
            Public Function GetBit(ByVal i As Integer, ByVal j As Integer) As Boolean
                Return Overlay.Get((i * N) + j)
            End Function
        End Class

        ''' <summary>
        ''' One polyline or polygon after transformation. It holds per-point edge data from
        ''' ProcessPointInfo and, when optimizing, bounds and a point grid from Solidify.
        ''' </summary>
        Private Class CurveInfo
            Implements IComparable

            ''' <summary>
            ''' Holds the array passed to the private AddCurve; only the first Count entries are
            ''' meaningful.
            ''' </summary>
            Public Points As PointInfo()
            Public Count As Integer
            Public Closed As Boolean
            ''' <summary>
            ''' Forced to Round for open curves.
            ''' </summary>
            Public CornerStyle As CornerStyles
            Public LineWidth As Double
            Public Level As Integer
            ''' <summary>
            ''' Reported as the trap index; the public overloads keep it within 0 to 32767.
            ''' </summary>
            Public Index As Short
            ''' <summary>
            ''' Reported as the trap delta; -1 makes Apply report the winning edge index instead.
            ''' </summary>
            Public Delta As Short
            ''' <summary>
            ''' -1 for curves that belong to no knot; otherwise a position in m_Knot.
            ''' </summary>
            Public KnotIndex As Integer = -1
            ''' <summary>
            ''' Position of the curve's first point in the knot's point array. It is added to a
            ''' local edge index before KnotInfo bits are read.
            ''' </summary>
            Public KnotCurveOffset As Integer
            ''' <summary>
            ''' Sum of the edge lengths from ProcessPointInfo, counting the closing edge only for
            ''' closed curves. Apply divides the arc length by it in AlternateAngle mode.
            ''' </summary>
            Public Length As Double

            ''' <summary>
            ''' Set by Solidify: the point extent padded by the widest band reach, plus the box size
            ''' used to map points to grid cells.
            ''' </summary>
            Public BoundsMin As PointR
            Public BoundsMax As PointR
            Public BoundsSize As PointR

            ''' <summary>
            ''' True when the curve has more than 8 points; only such curves get a cell grid.
            ''' </summary>
            Public OptimizingPoints As Boolean
            ''' <summary>
            ''' 50 by 50 grid over BoundsMin to BoundsMax. Each cell lists the start indexes of the
            ''' edges whose padded boxes touch it.
            ''' </summary>
            Public Cell As CellInfo(,)

            ''' <summary>
            ''' Sorts higher levels first, so after Solidify the primitives drawn on top are tested
            ''' before those beneath. For example, Level 3 precedes Level 1, and equal levels
            ''' compare as 0.
            ''' </summary>
            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                Dim RValue As CurveInfo = CType(obj, CurveInfo)

                If Me.Level > RValue.Level Then
                    Return -1
                ElseIf Me.Level < RValue.Level Then
                    Return 1
                Else
                    Return 0
                End If
            End Function

            ''' <summary>
            ''' Index holds edge start indexes and Count says how many are used. Solidify first uses
            ''' Count to size Index, then refills it.
            ''' </summary>
            Public Structure CellInfo
                Public Index As Integer()
                Public Count As Integer
            End Structure
        End Class

        ''' <summary>
        ''' One filled polygon after transformation. Its border width sets how fast its value ramps
        ''' between 0 and 1 inside and rises above 1 outside.
        ''' </summary>
        Private Class SolidPolygonInfo
            Implements IComparable

            Public Points As PointInfo()
            Public Count As Integer
            ''' <summary>
            ''' Distance, in world units, over which the value changes by 1. A negative input
            ''' becomes Default_Border.
            ''' </summary>
            Public Border As Double
            Public Level As Integer
            Public Index As Short
            Public Delta As Short
            ''' <summary>
            ''' Average of the vertices, used as the centre for the alternate trap angle.
            ''' </summary>
            Public X As Double
            Public Y As Double

            ''' <summary>
            ''' Vertex extent padded by m_OptEps. It is not widened by Border, because outside
            ''' points score above 1.
            ''' </summary>
            Public BoundsMin As PointR
            Public BoundsMax As PointR
            Public BoundsSize As PointR

            ''' <summary>
            ''' Same descending-level order as CurveInfo.
            ''' </summary>
            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                Dim RValue As SolidPolygonInfo = CType(obj, SolidPolygonInfo)

                If Me.Level > RValue.Level Then
                    Return -1
                ElseIf Me.Level < RValue.Level Then
                    Return 1
                Else
                    Return 0
                End If
            End Function
        End Class

        ''' <summary>
        ''' One parametric shape after transformation, kept as centre, radius, rotation and type
        ''' rather than as points.
        ''' </summary>
        Private Class ShapeInfo
            Implements IComparable

            Public Type As CurveTrap.ShapeType
            Public X As Double
            Public Y As Double
            ''' <summary>
            ''' Contour size: the shape's boundary is where the gauge value equals R. Always stored
            ''' as a positive value.
            ''' </summary>
            Public R As Double
            ''' <summary>
            ''' Radians, including the global rotation. A value of 0 keeps CosAng 1 and SinAng 0 and
            ''' lets Apply skip the rotation.
            ''' </summary>
            Public Angle As Double
            ''' <summary>
            ''' A solid shape scores gauge value over R, so a point is inside when the score is at
            ''' most 1. An outline shape scores its distance from the contour in line widths.
            ''' </summary>
            Public Solid As Boolean
            Public LineWidth As Double
            Public Level As Integer
            Public Index As Short
            Public Delta As Short
            Public CosAng As Double
            Public SinAng As Double

            Public BoundsMin As PointR
            Public BoundsMax As PointR
            ''' <summary>
            ''' Radius of a circle that contains the shape plus, for outlines, one line width.
            ''' BoundsMin and BoundsMax are the square around that circle.
            ''' </summary>
            Public BoundsRadius As Double

            ''' <summary>
            ''' Same descending-level order.
            ''' </summary>
            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                Dim RValue As ShapeInfo = CType(obj, ShapeInfo)

                If Me.Level > RValue.Level Then
                    Return -1
                ElseIf Me.Level < RValue.Level Then
                    Return 1
                Else
                    Return 0
                End If
            End Function
        End Class

        ''' <summary>
        ''' One infinite line through (X, Y) at angle Angle, in radians and including the global
        ''' rotation.
        ''' </summary>
        Private Class LineInfo
            Implements IComparable

            Public X As Double
            Public Y As Double
            Public Angle As Double
            Public LineWidth As Double
            Public Level As Integer
            Public Index As Short
            Public Delta As Short

            ''' <summary>
            ''' Line coefficients with A = -sin and B = cos, so A·x + B·y + C is the signed
            ''' perpendicular distance.
            ''' </summary>
            Public A As Double
            Public B As Double
            Public C As Double
            Public CosAng As Double
            Public SinAng As Double

            ''' <summary>
            ''' Same descending-level order.
            ''' </summary>
            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                Dim RValue As LineInfo = CType(obj, LineInfo)

                If Me.Level > RValue.Level Then
                    Return -1
                ElseIf Me.Level < RValue.Level Then
                    Return 1
                Else
                    Return 0
                End If
            End Function
        End Class

        ''' <summary>
        ''' One finite segment from (X0, Y0) to (X1, Y1) after transformation.
        ''' </summary>
        Private Class SegmentInfo
            Implements IComparable

            Public X0 As Double
            Public Y0 As Double
            Public X1 As Double
            Public Y1 As Double
            ''' <summary>
            ''' Length of the segment; zero-length segments are never stored.
            ''' </summary>
            Public R As Double
            Public LineWidth As Double
            Public Level As Integer
            Public Index As Short
            Public Delta As Short

            ''' <summary>
            ''' Same signed-distance coefficients as LineInfo, here for the line through both end
            ''' points.
            ''' </summary>
            Public A As Double
            Public B As Double
            Public C As Double
            Public CosAng As Double
            Public SinAng As Double

            ''' <summary>
            ''' End-point extent padded by the line width and m_OptEps.
            ''' </summary>
            Public BoundsMin As PointR
            Public BoundsMax As PointR

            ''' <summary>
            ''' Same descending-level order.
            ''' </summary>
            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                Dim RValue As SegmentInfo = CType(obj, SegmentInfo)

                If Me.Level > RValue.Level Then
                    Return -1
                ElseIf Me.Level < RValue.Level Then
                    Return 1
                Else
                    Return 0
                End If
            End Function
        End Class

        ''' <summary>
        ''' Running best candidate in Apply, overwritten whenever a primitive beats it. Fields
        ''' beyond Type, Value, Side, Level, Index and Delta are read only for curves, segments and
        ''' lines.
        ''' </summary>
        Private Structure MinimumTrapInfo
            Public Type As CurveTypes
            ''' <summary>
            ''' Index into the array selected by Type: m_Curve, m_Segment, m_SolidPolygon, m_Shape
            ''' or m_Line.
            ''' </summary>
            Public CurveIndex As Integer
            ''' <summary>
            ''' Normalised distance, in line widths, border widths or shape radii; starts at
            ''' Single.MaxValue.
            ''' </summary>
            Public Value As Double
            ''' <summary>
            ''' +1 or -1, the side of the centreline; multiplied into the returned value.
            ''' </summary>
            Public Side As Integer
            ''' <summary>
            ''' True when Value is at most 1. Once it is set, primitives below Min.Level are
            ''' skipped.
            ''' </summary>
            Public Trapped As Boolean
            Public Level As Integer
            Public Index As Short
            Public Delta As Short
            ''' <summary>
            ''' Edge start index within the winning curve, used for knot bits and for the alternate
            ''' angle.
            ''' </summary>
            Public PointIndex As Integer
            Public KnotIndex As Integer
            Public KnotCurveOffset As Integer
            ''' <summary>
            ''' Position along a segment or line from its start point, used for the alternate angle.
            ''' </summary>
            Public Rate As Double
            ''' <summary>
            ''' Point position in the winning edge's frame: Xt runs along the edge from its start,
            ''' Yt across it.
            ''' </summary>
            Public Xt As Double
            Public Yt As Double
        End Structure

        ''' <summary>
        ''' Per-vertex data filled by ProcessPointInfo. Each vertex also describes the edge from it
        ''' to the next vertex.
        ''' </summary>
        Private Structure PointInfo
            Public X As Double
            Public Y As Double

            ''' <summary>
            ''' Length of the edge to the next vertex. For the last vertex it is the closing edge
            ''' back to the first.
            ''' </summary>
            Public R As Double
            ''' <summary>
            ''' Signed-distance coefficients of the edge leaving this vertex (A = -sin, B = cos).
            ''' </summary>
            Public A As Double
            Public B As Double
            Public C As Double

            ''' <summary>
            ''' Coefficients of the edge arriving at this vertex.
            ''' </summary>
            Public PrevA As Double
            Public PrevB As Double
            Public PrevC As Double
            ''' <summary>
            ''' Coefficients of the edge leaving the next vertex.
            ''' </summary>
            Public NextA As Double
            Public NextB As Double
            Public NextC As Double
            ''' <summary>
            ''' Unit direction of the outgoing edge, clamped to [-1, 1].
            ''' </summary>
            Public CosAng As Double
            Public SinAng As Double
            ''' <summary>
            ''' Cosine of the angle between the vectors to the previous and next vertices. It is -1
            ''' on a straight run, 0 at a right angle, and near 1 at a hairpin.
            ''' </summary>
            Public CosineAngle As Double
            ''' <summary>
            ''' LineWidth × cot(θ/2) for corner angle θ, capped at the outgoing edge length. It is 0
            ''' at open ends and on straight runs.
            ''' </summary>
            Public D As Double
            ''' <summary>
            ''' D of the following vertex, cached so the alternate angle can read the corner values
            ''' at both ends of an edge.
            ''' </summary>
            Public NextD As Double
            ''' <summary>
            ''' Total length of all edges before this vertex.
            ''' </summary>
            Public RSum As Double
            ''' <summary>
            ''' +1 if the far end of the next edge lies on the negative side of this edge's line,
            ''' else -1. Apply compares it with a point's side to leave inner-corner points to the
            ''' neighbouring edge.
            ''' </summary>
            Public SideOfNext As Integer
            ''' <summary>
            ''' Copy of the previous vertex's SideOfNext.
            ''' </summary>
            Public SideOfPrev As Integer
            ''' <summary>
            ''' Scratch results written by the Hyper pass of Apply on every call.
            ''' </summary>
            Public Distance As Double
            Public Side As Integer
            ''' <summary>
            ''' Padded box of the outgoing edge. Solidify sets it only for curves that have a point
            ''' grid.
            ''' </summary>
            Public BoundsMin As PointR
            Public BoundsMax As PointR
        End Structure

        ''' <summary>
        ''' Index lists for the segment grid. During Solidify, Count first sizes Index and then
        ''' tracks filling.
        ''' </summary>
        Private Structure SegmentCellInfo
            Public Index As Integer()
            Public Count As Integer
        End Structure

        ''' <summary>
        ''' Same two-pass layout, for shapes.
        ''' </summary>
        Private Structure ShapeCellInfo
            Public Index As Integer()
            Public Count As Integer
        End Structure

        ''' <summary>
        ''' Same two-pass layout, for polygons.
        ''' </summary>
        Private Structure SolidPolygonCellInfo
            Public Index As Integer()
            Public Count As Integer
        End Structure

        ''' <summary>
        ''' Reads each setting by name, with its default as the fallback. A setting added here also
        ''' needs adding to SaveCurveAttributes, Copy and Equals.
        ''' </summary>
        Public Sub LoadCurveAttributes(ByVal xtr As XmlTextReaderEx)
            Center.Reset(xtr.LoadAttribute("Center", Default_Center))
            Angle = xtr.LoadAttribute("Angle", Default_Angle)
            Scale = xtr.LoadAttribute("Scale", Default_Scale)
            AlternateAngle = xtr.LoadAttribute("AlternateAngle", Default_AlternateAngle)
            CycleLength = xtr.LoadAttribute("CycleLength", Default_CycleLength)
            ScaleTrapValue = xtr.LoadAttribute("ScaleTrapValue", Default_ScaleTrapValue)

            LineWidth = xtr.LoadAttribute("LineWidth", Default_LineWidth)
            SolidPolygonMinimumValue = xtr.LoadAttribute("SolidPolygonMinimumValue", Default_SolidPolygonMinimumValue)
            SolidPolygonPower = xtr.LoadAttribute("SolidPolygonPower", Default_SolidPolygonPower)
        End Sub

        ''' <summary>
        ''' Writes the same names and defaults that LoadCurveAttributes reads.
        ''' </summary>
        Public Sub SaveCurveAttributes(ByVal xtw As XmlTextWriterEx)
            xtw.SaveAttribute("Center", Center.Expr, Default_Center)
            xtw.SaveAttribute("Angle", Angle, Default_Angle)
            xtw.SaveAttribute("Scale", Scale, Default_Scale)
            xtw.SaveAttribute("AlternateAngle", AlternateAngle, Default_AlternateAngle)
            xtw.SaveAttribute("CycleLength", CycleLength, Default_CycleLength)
            xtw.SaveAttribute("ScaleTrapValue", ScaleTrapValue, Default_ScaleTrapValue)

            xtw.SaveAttribute("LineWidth", LineWidth, Default_LineWidth)
            xtw.SaveAttribute("SolidPolygonMinimumValue", SolidPolygonMinimumValue, Default_SolidPolygonMinimumValue)
            xtw.SaveAttribute("SolidPolygonPower", SolidPolygonPower, Default_SolidPolygonPower)
        End Sub

        ''' <summary>
        ''' Copies settings only. Primitives, knots and grids are not copied, so the target needs
        ''' its own Initialize, Add calls and Solidify.
        ''' </summary>
        Public Sub Copy(ByVal source As CurveTrap)
            Center.Copy(source.Center)
            Angle = source.Angle
            Scale = source.Scale
            AlternateAngle = source.AlternateAngle
            CycleLength = source.CycleLength
            ScaleTrapValue = source.ScaleTrapValue

            LineWidth = source.LineWidth
            SolidPolygonMinimumValue = source.SolidPolygonMinimumValue
            SolidPolygonPower = source.SolidPolygonPower
        End Sub

        ''' <summary>
        ''' Compares only the saved settings, with exact Double equality. Two traps with different
        ''' primitives compare equal.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As CurveTrap) As Boolean
            'Fractal options
            If Not Center.Equals(target.Center) Then Return False
            If Angle <> target.Angle Then Return False
            If Scale <> target.Scale Then Return False
            If AlternateAngle <> target.AlternateAngle Then Return False
            If CycleLength <> target.CycleLength Then Return False
            If ScaleTrapValue <> target.ScaleTrapValue Then Return False

            If LineWidth <> target.LineWidth Then Return False
            If SolidPolygonMinimumValue <> target.SolidPolygonMinimumValue Then Return False
            If SolidPolygonPower <> target.SolidPolygonPower Then Return False

            'All Conditions Satisfied
            Return True
        End Function

        ''' <summary>
        ''' The clone carries settings but no primitives, because it is built through Copy.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Dim Target As New CurveTrap

            Target.Copy(Me)

            Return Target
        End Function

        ''' <summary>
        ''' Gauge value of point z for a shape centred at the origin. The value grows linearly with
        ''' distance along any ray, and the boundary of a shape of size R is where the value equals
        ''' R. Apply repeats these formulas inline.
        ''' </summary>
        Public Shared Function ShapeValue(ByVal shape As ShapeType, ByVal z As ComplexNumber) As Double
            Dim t As Double
            Dim x As Double
            Dim y As Double
            Dim tx As Double
            Dim ty As Double
            Dim y1 As Double
            Dim y2 As Double
            Dim y3 As Double
            Dim x1 As Double
            Dim x2 As Double
            Dim x3 As Double
            Dim r As Double
            Dim phi As Double

            x = z.R
            y = z.I

            ' Only the polar families need r and phi. For the first eleven types they stay 0 and
            ' are not used.
            If shape > ShapeType.Circle Then
                r = Math.Sqrt(x * x + y * y)
                phi = Math.Atan2(y, x)
            End If

            Select Case shape
                ' The maximum of three half-plane functions gives a triangle with one flat side
                ' below. The point (0, -0.5) gives max(-0.5, -0.5, 1) = 1, and the vertex (0, 1)
                ' also gives 1.
                Case ShapeType.TriangleA
                    ty = x * m_Sqrt3
                    y1 = y - ty
                    y2 = y + ty
                    y3 = (-2) * y

                    Return Math.Max(Math.Max(y1, y2), y3)
                ' TriangleA with x and y swapped, so the flat side faces -x: (-0.5, 0) gives 1.
                Case ShapeType.TriangleB
                    tx = y * m_Sqrt3
                    x1 = x - tx
                    x2 = x + tx
                    x3 = (-2) * x

                    Return Math.Max(Math.Max(x1, x2), x3)
                ' TriangleA mirrored in y, so the flat side is above: (0, 0.5) gives 1.
                Case ShapeType.TriangleC
                    ty = x * m_Sqrt3
                    y1 = (-y) - ty
                    y2 = (-y) + ty
                    y3 = 2 * y

                    Return Math.Max(Math.Max(y1, y2), y3)
                ' TriangleB mirrored in x, so the flat side faces +x: (0.5, 0) gives 1.
                Case ShapeType.TriangleD
                    tx = y * m_Sqrt3
                    x1 = (-x) - tx
                    x2 = (-x) + tx
                    x3 = 2 * x

                    Return Math.Max(Math.Max(x1, x2), x3)
                ' Equals max(|x|, |y|), an axis-aligned square. For example, (0.3, -0.8) gives
                ' (0.5 + 1.1) / 2 = 0.8.
                Case ShapeType.Square
                    Return (Math.Abs(x + y) + Math.Abs(x - y)) * 0.5
                ' The L1 norm, a square turned by 45°. For example, (0.3, -0.8) gives 1.1.
                Case ShapeType.Diamond
                    Return (Math.Abs(x) + Math.Abs(y))
                ' On the y axis this reduces to |y|, and at (1, 0) it gives 4 / (2√3) ≈ 1.155. The
                ' hexagon therefore has vertices on the y axis at distance R and flat sides
                ' crossing the x axis at R·√3/2.
                Case ShapeType.HexagonA
                    ty = y * m_Sqrt3
                    Return (2 * Math.Abs(x) + Math.Abs(x - ty) + Math.Abs(x + ty)) / (2 * m_Sqrt3)
                ' HexagonA with the axes swapped, so the vertices lie on the x axis.
                Case ShapeType.HexagonB
                    tx = x * m_Sqrt3
                    Return (2 * Math.Abs(y) + Math.Abs(y - tx) + Math.Abs(y + tx)) / (2 * m_Sqrt3)
                ' Rotates the point by π/8 and then applies the OctagonB gauge, which turns the
                ' octagon by that angle.
                Case ShapeType.OctagonA
                    t = x * m_CosPiOver8 - y * m_SinPiOver8
                    y = y * m_CosPiOver8 + x * m_SinPiOver8
                    x = t

                    Return (2 * (Math.Abs(x) + Math.Abs(y)) + m_Sqrt2 * (Math.Abs(x + y) + Math.Abs(x - y))) / (2 + 2 * m_Sqrt2)
                ' Regular octagon gauge: (1, 0) gives (2 + 2√2) / (2 + 2√2) = 1.
                Case ShapeType.OctagonB
                    Return (2 * (Math.Abs(x) + Math.Abs(y)) + m_Sqrt2 * (Math.Abs(x + y) + Math.Abs(x - y))) / (2 + 2 * m_Sqrt2)
                ' Euclidean distance, giving a circle.
                Case ShapeType.Circle
                    Return Math.Sqrt(x * x + y * y)

                ' With multiplier 1.5, |cos 1.5φ| repeats every 120°, giving three lobes. The
                ' factor runs from 1 to 2, so the contour R reaches R where the cosine vanishes
                ' and only R/2 where it is ±1.
                Case ShapeType.Star3A
                    Return (r * (1 + Math.Abs(Math.Cos(1.5 * phi))))
                Case ShapeType.Star3B
                    Return (r * (1 + Math.Abs(Math.Sin(1.5 * phi))))
                Case ShapeType.Star4A
                    Return (r * (1 + Math.Abs(Math.Cos(2 * phi))))
                Case ShapeType.Star4B
                    Return (r * (1 + Math.Abs(Math.Sin(2 * phi))))
                Case ShapeType.Star5A
                    Return (r * (1 + Math.Abs(Math.Cos(2.5 * phi))))
                Case ShapeType.Star5B
                    Return (r * (1 + Math.Abs(Math.Sin(2.5 * phi))))
                Case ShapeType.Star6A
                    Return (r * (1 + Math.Abs(Math.Cos(3 * phi))))
                Case ShapeType.Star6B
                    Return (r * (1 + Math.Abs(Math.Sin(3 * phi))))
                Case ShapeType.Star7A
                    Return (r * (1 + Math.Abs(Math.Cos(3.5 * phi))))
                Case ShapeType.Star7B
                    Return (r * (1 + Math.Abs(Math.Sin(3.5 * phi))))
                Case ShapeType.Star8A
                    Return (r * (1 + Math.Abs(Math.Cos(4 * phi))))
                Case ShapeType.Star8B
                    Return (r * (1 + Math.Abs(Math.Sin(4 * phi))))

                ' Squaring the cosine instead of taking its absolute value smooths the troughs;
                ' the factor still runs from 1 to 2.
                Case ShapeType.RoundedStar3A
                    Return (r * (1 + Math.Cos(1.5 * phi) ^ 2))
                Case ShapeType.RoundedStar3B
                    Return (r * (1 + Math.Sin(1.5 * phi) ^ 2))
                Case ShapeType.RoundedStar4A
                    Return (r * (1 + Math.Cos(2 * phi) ^ 2))
                Case ShapeType.RoundedStar4B
                    Return (r * (1 + Math.Sin(2 * phi) ^ 2))
                Case ShapeType.RoundedStar5A
                    Return (r * (1 + Math.Cos(2.5 * phi) ^ 2))
                Case ShapeType.RoundedStar5B
                    Return (r * (1 + Math.Sin(2.5 * phi) ^ 2))
                Case ShapeType.RoundedStar6A
                    Return (r * (1 + Math.Cos(3 * phi) ^ 2))
                Case ShapeType.RoundedStar6B
                    Return (r * (1 + Math.Sin(3 * phi) ^ 2))
                Case ShapeType.RoundedStar7A
                    Return (r * (1 + Math.Cos(3.5 * phi) ^ 2))
                Case ShapeType.RoundedStar7B
                    Return (r * (1 + Math.Sin(3.5 * phi) ^ 2))
                Case ShapeType.RoundedStar8A
                    Return (r * (1 + Math.Cos(4 * phi) ^ 2))
                Case ShapeType.RoundedStar8B
                    Return (r * (1 + Math.Sin(4 * phi) ^ 2))

                ' ^ binds tighter than *, so this is r × (1 + |cos|)². The factor runs from 1 to 4
                ' and the value stays linear in r.
                Case ShapeType.SharpStar3A
                    Return (r * (1 + Math.Abs(Math.Cos(1.5 * phi))) ^ 2)
                Case ShapeType.SharpStar3B
                    Return (r * (1 + Math.Abs(Math.Sin(1.5 * phi))) ^ 2)
                Case ShapeType.SharpStar4A
                    Return (r * (1 + Math.Abs(Math.Cos(2 * phi))) ^ 2)
                Case ShapeType.SharpStar4B
                    Return (r * (1 + Math.Abs(Math.Sin(2 * phi))) ^ 2)
                Case ShapeType.SharpStar5A
                    Return (r * (1 + Math.Abs(Math.Cos(2.5 * phi))) ^ 2)
                Case ShapeType.SharpStar5B
                    Return (r * (1 + Math.Abs(Math.Sin(2.5 * phi))) ^ 2)
                Case ShapeType.SharpStar6A
                    Return (r * (1 + Math.Abs(Math.Cos(3 * phi))) ^ 2)
                Case ShapeType.SharpStar6B
                    Return (r * (1 + Math.Abs(Math.Sin(3 * phi))) ^ 2)
                Case ShapeType.SharpStar7A
                    Return (r * (1 + Math.Abs(Math.Cos(3.5 * phi))) ^ 2)
                Case ShapeType.SharpStar7B
                    Return (r * (1 + Math.Abs(Math.Sin(3.5 * phi))) ^ 2)
                Case ShapeType.SharpStar8A
                    Return (r * (1 + Math.Abs(Math.Cos(4 * phi))) ^ 2)
                Case ShapeType.SharpStar8B
                    Return (r * (1 + Math.Abs(Math.Sin(4 * phi))) ^ 2)

                ' Twice |cos| plus the eighth power of sine. At φ = 0 the factor is 2, and where
                ' the cosine vanishes it is 1.
                Case ShapeType.SpikedStar3A
                    Return (r * (2 * Math.Abs(Math.Cos(1.5 * phi)) + Math.Sin(1.5 * phi) ^ 8))
                Case ShapeType.SpikedStar3B
                    Return (r * (2 * Math.Abs(Math.Sin(1.5 * phi)) + Math.Cos(1.5 * phi) ^ 8))
                Case ShapeType.SpikedStar4A
                    Return (r * (2 * Math.Abs(Math.Cos(2 * phi)) + Math.Sin(2 * phi) ^ 8))
                Case ShapeType.SpikedStar4B
                    Return (r * (2 * Math.Abs(Math.Sin(2 * phi)) + Math.Cos(2 * phi) ^ 8))
                Case ShapeType.SpikedStar5A
                    Return (r * (2 * Math.Abs(Math.Cos(2.5 * phi)) + Math.Sin(2.5 * phi) ^ 8))
                Case ShapeType.SpikedStar5B
                    Return (r * (2 * Math.Abs(Math.Sin(2.5 * phi)) + Math.Cos(2.5 * phi) ^ 8))
                Case ShapeType.SpikedStar6A
                    Return (r * (2 * Math.Abs(Math.Cos(3 * phi)) + Math.Sin(3 * phi) ^ 8))
                Case ShapeType.SpikedStar6B
                    Return (r * (2 * Math.Abs(Math.Sin(3 * phi)) + Math.Cos(3 * phi) ^ 8))
                Case ShapeType.SpikedStar7A
                    Return (r * (2 * Math.Abs(Math.Cos(3.5 * phi)) + Math.Sin(3.5 * phi) ^ 8))
                Case ShapeType.SpikedStar7B
                    Return (r * (2 * Math.Abs(Math.Sin(3.5 * phi)) + Math.Cos(3.5 * phi) ^ 8))
                Case ShapeType.SpikedStar8A
                    Return (r * (2 * Math.Abs(Math.Cos(4 * phi)) + Math.Sin(4 * phi) ^ 8))
                Case ShapeType.SpikedStar8B
                    Return (r * (2 * Math.Abs(Math.Sin(4 * phi)) + Math.Cos(4 * phi) ^ 8))

                ' 2|cos| + |sin|: 2 at φ = 0, 1 where the cosine vanishes, and up to √5 in
                ' between.
                Case ShapeType.Nova3A
                    Return (r * (2 * Math.Abs(Math.Cos(1.5 * phi)) + Math.Abs(Math.Sin(1.5 * phi))))
                Case ShapeType.Nova3B
                    Return (r * (2 * Math.Abs(Math.Sin(1.5 * phi)) + Math.Abs(Math.Cos(1.5 * phi))))
                Case ShapeType.Nova4A
                    Return (r * (2 * Math.Abs(Math.Cos(2 * phi)) + Math.Abs(Math.Sin(2 * phi))))
                Case ShapeType.Nova4B
                    Return (r * (2 * Math.Abs(Math.Sin(2 * phi)) + Math.Abs(Math.Cos(2 * phi))))
                Case ShapeType.Nova5A
                    Return (r * (2 * Math.Abs(Math.Cos(2.5 * phi)) + Math.Abs(Math.Sin(2.5 * phi))))
                Case ShapeType.Nova5B
                    Return (r * (2 * Math.Abs(Math.Sin(2.5 * phi)) + Math.Abs(Math.Cos(2.5 * phi))))
                Case ShapeType.Nova6A
                    Return (r * (2 * Math.Abs(Math.Cos(3 * phi)) + Math.Abs(Math.Sin(3 * phi))))
                Case ShapeType.Nova6B
                    Return (r * (2 * Math.Abs(Math.Sin(3 * phi)) + Math.Abs(Math.Cos(3 * phi))))
                Case ShapeType.Nova7A
                    Return (r * (2 * Math.Abs(Math.Cos(3.5 * phi)) + Math.Abs(Math.Sin(3.5 * phi))))
                Case ShapeType.Nova7B
                    Return (r * (2 * Math.Abs(Math.Sin(3.5 * phi)) + Math.Abs(Math.Cos(3.5 * phi))))
                Case ShapeType.Nova8A
                    Return (r * (2 * Math.Abs(Math.Cos(4 * phi)) + Math.Abs(Math.Sin(4 * phi))))
                Case ShapeType.Nova8B
                    Return (r * (2 * Math.Abs(Math.Sin(4 * phi)) + Math.Abs(Math.Cos(4 * phi))))

                ' 2cos² + |sin|: 2 at φ = 0 and 1 where the cosine vanishes.
                Case ShapeType.Boomerang3A
                    Return (r * (2 * (Math.Cos(1.5 * phi) ^ 2) + Math.Abs(Math.Sin(1.5 * phi))))
                Case ShapeType.Boomerang3B
                    Return (r * (2 * (Math.Sin(1.5 * phi) ^ 2) + Math.Abs(Math.Cos(1.5 * phi))))
                Case ShapeType.Boomerang4A
                    Return (r * (2 * (Math.Cos(2 * phi) ^ 2) + Math.Abs(Math.Sin(2 * phi))))
                Case ShapeType.Boomerang4B
                    Return (r * (2 * (Math.Sin(2 * phi) ^ 2) + Math.Abs(Math.Cos(2 * phi))))
                Case ShapeType.Boomerang5A
                    Return (r * (2 * (Math.Cos(2.5 * phi) ^ 2) + Math.Abs(Math.Sin(2.5 * phi))))
                Case ShapeType.Boomerang5B
                    Return (r * (2 * (Math.Sin(2.5 * phi) ^ 2) + Math.Abs(Math.Cos(2.5 * phi))))
                Case ShapeType.Boomerang6A
                    Return (r * (2 * (Math.Cos(3 * phi) ^ 2) + Math.Abs(Math.Sin(3 * phi))))
                Case ShapeType.Boomerang6B
                    Return (r * (2 * (Math.Sin(3 * phi) ^ 2) + Math.Abs(Math.Cos(3 * phi))))
                Case ShapeType.Boomerang7A
                    Return (r * (2 * (Math.Cos(3.5 * phi) ^ 2) + Math.Abs(Math.Sin(3.5 * phi))))
                Case ShapeType.Boomerang7B
                    Return (r * (2 * (Math.Sin(3.5 * phi) ^ 2) + Math.Abs(Math.Cos(3.5 * phi))))
                Case ShapeType.Boomerang8A
                    Return (r * (2 * (Math.Cos(4 * phi) ^ 2) + Math.Abs(Math.Sin(4 * phi))))
                Case ShapeType.Boomerang8B
                    Return (r * (2 * (Math.Sin(4 * phi) ^ 2) + Math.Abs(Math.Cos(4 * phi))))

                ' |sin| + 2cos⁸: 2 at φ = 0, but the factor dips below 1 between those points
                ' (about 0.83 where cos ≈ 0.7). The contour therefore reaches past R, and AddShape
                ' gives Windmill shapes a bounding radius of 1.2 × R.
                Case ShapeType.Windmill3A
                    Return (r * (Math.Abs(Math.Sin(1.5 * phi)) + 2 * Math.Cos(1.5 * phi) ^ 8))
                Case ShapeType.Windmill3B
                    Return (r * (Math.Abs(Math.Cos(1.5 * phi)) + 2 * Math.Sin(1.5 * phi) ^ 8))
                Case ShapeType.Windmill4A
                    Return (r * (Math.Abs(Math.Sin(2 * phi)) + 2 * Math.Cos(2 * phi) ^ 8))
                Case ShapeType.Windmill4B
                    Return (r * (Math.Abs(Math.Cos(2 * phi)) + 2 * Math.Sin(2 * phi) ^ 8))
                Case ShapeType.Windmill5A
                    Return (r * (Math.Abs(Math.Sin(2.5 * phi)) + 2 * Math.Cos(2.5 * phi) ^ 8))
                Case ShapeType.Windmill5B
                    Return (r * (Math.Abs(Math.Cos(2.5 * phi)) + 2 * Math.Sin(2.5 * phi) ^ 8))
                Case ShapeType.Windmill6A
                    Return (r * (Math.Abs(Math.Sin(3 * phi)) + 2 * Math.Cos(3 * phi) ^ 8))
                Case ShapeType.Windmill6B
                    Return (r * (Math.Abs(Math.Cos(3 * phi)) + 2 * Math.Sin(3 * phi) ^ 8))
                Case ShapeType.Windmill7A
                    Return (r * (Math.Abs(Math.Sin(3.5 * phi)) + 2 * Math.Cos(3.5 * phi) ^ 8))
                Case ShapeType.Windmill7B
                    Return (r * (Math.Abs(Math.Cos(3.5 * phi)) + 2 * Math.Sin(3.5 * phi) ^ 8))
                Case ShapeType.Windmill8A
                    Return (r * (Math.Abs(Math.Sin(4 * phi)) + 2 * Math.Cos(4 * phi) ^ 8))
                Case ShapeType.Windmill8B
                    Return (r * (Math.Abs(Math.Cos(4 * phi)) + 2 * Math.Sin(4 * phi) ^ 8))

                ' 2|cos| + sin² rises steadily from 1, where the cosine vanishes, to 2 at φ = 0.
                Case ShapeType.Thorn3A
                    Return (r * (2 * Math.Abs(Math.Cos(1.5 * phi)) + Math.Sin(1.5 * phi) ^ 2))
                Case ShapeType.Thorn3B
                    Return (r * (2 * Math.Abs(Math.Sin(1.5 * phi)) + Math.Cos(1.5 * phi) ^ 2))
                Case ShapeType.Thorn4A
                    Return (r * (2 * Math.Abs(Math.Cos(2 * phi)) + Math.Sin(2 * phi) ^ 2))
                Case ShapeType.Thorn4B
                    Return (r * (2 * Math.Abs(Math.Sin(2 * phi)) + Math.Cos(2 * phi) ^ 2))
                Case ShapeType.Thorn5A
                    Return (r * (2 * Math.Abs(Math.Cos(2.5 * phi)) + Math.Sin(2.5 * phi) ^ 2))
                Case ShapeType.Thorn5B
                    Return (r * (2 * Math.Abs(Math.Sin(2.5 * phi)) + Math.Cos(2.5 * phi) ^ 2))
                Case ShapeType.Thorn6A
                    Return (r * (2 * Math.Abs(Math.Cos(3 * phi)) + Math.Sin(3 * phi) ^ 2))
                Case ShapeType.Thorn6B
                    Return (r * (2 * Math.Abs(Math.Sin(3 * phi)) + Math.Cos(3 * phi) ^ 2))
                Case ShapeType.Thorn7A
                    Return (r * (2 * Math.Abs(Math.Cos(3.5 * phi)) + Math.Sin(3.5 * phi) ^ 2))
                Case ShapeType.Thorn7B
                    Return (r * (2 * Math.Abs(Math.Sin(3.5 * phi)) + Math.Cos(3.5 * phi) ^ 2))
                Case ShapeType.Thorn8A
                    Return (r * (2 * Math.Abs(Math.Cos(4 * phi)) + Math.Sin(4 * phi) ^ 2))
                Case ShapeType.Thorn8B
                    Return (r * (2 * Math.Abs(Math.Sin(4 * phi)) + Math.Cos(4 * phi) ^ 2))

                ' 1 + cos⁸ runs from 1 to 2. It stays near 1 over most angles, with narrow peaks.
                Case ShapeType.Gear3A
                    Return (r * (1 + Math.Cos(1.5 * phi) ^ 8))
                Case ShapeType.Gear3B
                    Return (r * (1 + Math.Sin(1.5 * phi) ^ 8))
                Case ShapeType.Gear4A
                    Return (r * (1 + Math.Cos(2 * phi) ^ 8))
                Case ShapeType.Gear4B
                    Return (r * (1 + Math.Sin(2 * phi) ^ 8))
                Case ShapeType.Gear5A
                    Return (r * (1 + Math.Cos(2.5 * phi) ^ 8))
                Case ShapeType.Gear5B
                    Return (r * (1 + Math.Sin(2.5 * phi) ^ 8))
                Case ShapeType.Gear6A
                    Return (r * (1 + Math.Cos(3 * phi) ^ 8))
                Case ShapeType.Gear6B
                    Return (r * (1 + Math.Sin(3 * phi) ^ 8))
                Case ShapeType.Gear7A
                    Return (r * (1 + Math.Cos(3.5 * phi) ^ 8))
                Case ShapeType.Gear7B
                    Return (r * (1 + Math.Sin(3.5 * phi) ^ 8))
                Case ShapeType.Gear8A
                    Return (r * (1 + Math.Cos(4 * phi) ^ 8))
                Case ShapeType.Gear8B
                    Return (r * (1 + Math.Sin(4 * phi) ^ 8))

                ' |cos| + sin² is 1 at both φ = 0 and where the cosine vanishes, and peaks at 1.25
                ' where |cos| = 0.5.
                Case ShapeType.Thistle3A
                    Return (r * (Math.Abs(Math.Cos(1.5 * phi)) + Math.Sin(1.5 * phi) ^ 2))
                Case ShapeType.Thistle3B
                    Return (r * (Math.Cos(1.5 * phi) ^ 2 + Math.Abs(Math.Sin(1.5 * phi))))
                Case ShapeType.Thistle4A
                    Return (r * (Math.Abs(Math.Cos(2 * phi)) + Math.Sin(2 * phi) ^ 2))
                Case ShapeType.Thistle4B
                    Return (r * (Math.Cos(2 * phi) ^ 2 + Math.Abs(Math.Sin(2 * phi))))
                Case ShapeType.Thistle5A
                    Return (r * (Math.Abs(Math.Cos(2.5 * phi)) + Math.Sin(2.5 * phi) ^ 2))
                Case ShapeType.Thistle5B
                    Return (r * (Math.Cos(2.5 * phi) ^ 2 + Math.Abs(Math.Sin(2.5 * phi))))
                Case ShapeType.Thistle6A
                    Return (r * (Math.Abs(Math.Cos(3 * phi)) + Math.Sin(3 * phi) ^ 2))
                Case ShapeType.Thistle6B
                    Return (r * (Math.Cos(3 * phi) ^ 2 + Math.Abs(Math.Sin(3 * phi))))
                Case ShapeType.Thistle7A
                    Return (r * (Math.Abs(Math.Cos(3.5 * phi)) + Math.Sin(3.5 * phi) ^ 2))
                Case ShapeType.Thistle7B
                    Return (r * (Math.Cos(3.5 * phi) ^ 2 + Math.Abs(Math.Sin(3.5 * phi))))
                Case ShapeType.Thistle8A
                    Return (r * (Math.Abs(Math.Cos(4 * phi)) + Math.Sin(4 * phi) ^ 2))
                Case ShapeType.Thistle8B
                    Return (r * (Math.Cos(4 * phi) ^ 2 + Math.Abs(Math.Sin(4 * phi))))

                ' 0.5 × (2 + cot²) = 1 + cot²/2. Because ^ binds tighter than /, 1 / Tan(...)^2 is
                ' 1/tan². The factor is at least 1 and becomes infinite where the tangent is 0.
                Case ShapeType.Flower3A
                    Return (r * 0.5 * (2 + 1 / Math.Tan(1.5 * phi) ^ 2))
                Case ShapeType.Flower3B
                    Return (r * 0.5 * (2 + Math.Tan(1.5 * phi) ^ 2))
                Case ShapeType.Flower4A
                    Return (r * 0.5 * (2 + 1 / Math.Tan(2 * phi) ^ 2))
                Case ShapeType.Flower4B
                    Return (r * 0.5 * (2 + Math.Tan(2 * phi) ^ 2))
                Case ShapeType.Flower5A
                    Return (r * 0.5 * (2 + 1 / Math.Tan(2.5 * phi) ^ 2))
                Case ShapeType.Flower5B
                    Return (r * 0.5 * (2 + Math.Tan(2.5 * phi) ^ 2))
                Case ShapeType.Flower6A
                    Return (r * 0.5 * (2 + 1 / Math.Tan(3 * phi) ^ 2))
                Case ShapeType.Flower6B
                    Return (r * 0.5 * (2 + Math.Tan(3 * phi) ^ 2))
                Case ShapeType.Flower7A
                    Return (r * 0.5 * (2 + 1 / Math.Tan(3.5 * phi) ^ 2))
                Case ShapeType.Flower7B
                    Return (r * 0.5 * (2 + Math.Tan(3.5 * phi) ^ 2))
                Case ShapeType.Flower8A
                    Return (r * 0.5 * (2 + 1 / Math.Tan(4 * phi) ^ 2))
                Case ShapeType.Flower8B
                    Return (r * 0.5 * (2 + Math.Tan(4 * phi) ^ 2))

                ' sin² + |cot| equals 1 where the cosine vanishes and grows without bound as the
                ' sine approaches 0.
                Case ShapeType.SharpFlower3A
                    Return (r * (Math.Sin(1.5 * phi) ^ 2 + Math.Abs(1 / Math.Tan(1.5 * phi))))
                Case ShapeType.SharpFlower3B
                    Return (r * (Math.Cos(1.5 * phi) ^ 2 + Math.Abs(Math.Tan(1.5 * phi))))
                Case ShapeType.SharpFlower4A
                    Return (r * (Math.Sin(2 * phi) ^ 2 + Math.Abs(1 / Math.Tan(2 * phi))))
                Case ShapeType.SharpFlower4B
                    Return (r * (Math.Cos(2 * phi) ^ 2 + Math.Abs(Math.Tan(2 * phi))))
                Case ShapeType.SharpFlower5A
                    Return (r * (Math.Sin(2.5 * phi) ^ 2 + Math.Abs(1 / Math.Tan(2.5 * phi))))
                Case ShapeType.SharpFlower5B
                    Return (r * (Math.Cos(2.5 * phi) ^ 2 + Math.Abs(Math.Tan(2.5 * phi))))
                Case ShapeType.SharpFlower6A
                    Return (r * (Math.Sin(3 * phi) ^ 2 + Math.Abs(1 / Math.Tan(3 * phi))))
                Case ShapeType.SharpFlower6B
                    Return (r * (Math.Cos(3 * phi) ^ 2 + Math.Abs(Math.Tan(3 * phi))))
                Case ShapeType.SharpFlower7A
                    Return (r * (Math.Sin(3.5 * phi) ^ 2 + Math.Abs(1 / Math.Tan(3.5 * phi))))
                Case ShapeType.SharpFlower7B
                    Return (r * (Math.Cos(3.5 * phi) ^ 2 + Math.Abs(Math.Tan(3.5 * phi))))
                Case ShapeType.SharpFlower8A
                    Return (r * (Math.Sin(4 * phi) ^ 2 + Math.Abs(1 / Math.Tan(4 * phi))))
                Case ShapeType.SharpFlower8B
                    Return (r * (Math.Cos(4 * phi) ^ 2 + Math.Abs(Math.Tan(4 * phi))))

                ' 1 / 2 is floating-point division in VB, so this is sin² + 0.5·|cot|; the factor
                ' is 1 where the cosine vanishes.
                Case ShapeType.LobedFlower3A
                    Return (r * (Math.Sin(1.5 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(1.5 * phi))))
                Case ShapeType.LobedFlower3B
                    Return (r * (Math.Cos(1.5 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(1.5 * phi))))
                Case ShapeType.LobedFlower4A
                    Return (r * (Math.Sin(2 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(2 * phi))))
                Case ShapeType.LobedFlower4B
                    Return (r * (Math.Cos(2 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(2 * phi))))
                Case ShapeType.LobedFlower5A
                    Return (r * (Math.Sin(2.5 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(2.5 * phi))))
                Case ShapeType.LobedFlower5B
                    Return (r * (Math.Cos(2.5 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(2.5 * phi))))
                Case ShapeType.LobedFlower6A
                    Return (r * (Math.Sin(3 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(3 * phi))))
                Case ShapeType.LobedFlower6B
                    Return (r * (Math.Cos(3 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(3 * phi))))
                Case ShapeType.LobedFlower7A
                    Return (r * (Math.Sin(3.5 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(3.5 * phi))))
                Case ShapeType.LobedFlower7B
                    Return (r * (Math.Cos(3.5 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(3.5 * phi))))
                Case ShapeType.LobedFlower8A
                    Return (r * (Math.Sin(4 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(4 * phi))))
                Case ShapeType.LobedFlower8B
                    Return (r * (Math.Cos(4 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(4 * phi))))
            End Select
        End Function

        ''' <summary>
        ''' Coordinate-wise equality overloads, all delegating to the tolerance test below.
        ''' </summary>
        Private Function IsEqual(ByVal p As PointInfo, ByVal q As PointR) As Boolean
            Return IsEqual(p.X, p.Y, q.X, q.Y)
        End Function

        Private Function IsEqual(ByVal p As PointInfo, ByVal q As PointInfo) As Boolean
            Return IsEqual(p.X, p.Y, q.X, q.Y)
        End Function

        Private Function IsEqual(ByVal p As PointInfo, ByVal q As ComplexNumber) As Boolean
            Return IsEqual(p.X, p.Y, q.R, q.I)
        End Function

        Private Function IsEqual(ByVal p As ComplexNumber, ByVal q As ComplexNumber) As Boolean
            Return IsEqual(p.R, p.I, q.R, q.I)
        End Function

        ''' <summary>
        ''' Both coordinates must differ by less than 0.0001 in absolute units, whatever the scale.
        ''' (1, 1) and (1.00005, 1) are equal; (1, 1) and (1, 1.0002) are not.
        ''' </summary>
        Private Function IsEqual(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double) As Boolean
            If Not (Abs(x0 - x1) < 0.0001) Then Return False
            If Not (Abs(y0 - y1) < 0.0001) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Must run before any Add call. It clears all build state and fixes the global transform
        ''' that the Add methods apply as primitives are stored.
        ''' </summary>
        Public Sub Initialize()
            If LineWidth <= 0 Then LineWidth = Default_LineWidth
            If Scale = 0 Then Scale = Default_Scale

            ' Solid shapes and polygons added later clear only this copy, never the public
            ' setting.
            m_ScaleTrapValue = ScaleTrapValue

            m_KnotArray.Clear()
            m_Knot = Nothing
            m_KnotCount = 0

            m_CurveArray.Clear()
            m_Curve = Nothing
            m_CurveCount = 0
            m_HyperFound = 0

            m_SolidPolygonArray.Clear()
            m_SolidPolygon = Nothing
            m_SolidPolygonCount = 0

            m_ShapeArray.Clear()
            m_Shape = Nothing
            m_ShapeCount = 0

            m_LineArray.Clear()
            m_Line = Nothing
            m_LineCount = 0

            m_SegmentArray.Clear()
            m_Segment = Nothing
            m_SegmentCount = 0

            ' Inverted extremes, so the first Add call sets both.
            m_MinLevel = Integer.MaxValue
            m_MaxLevel = Integer.MinValue

            ' Example: Angle 90 gives m_Ang = π/2, m_Cos ≈ 0 and m_Sin = 1.
            m_Ang = (Angle * Math.PI) / 180
            m_Cos = Math.Cos(m_Ang)
            m_Sin = Math.Sin(m_Ang)

            ' Any non-zero Center, non-zero Angle or Scale other than 1 turns the transform on.
            ' With it off, stored coordinates equal the inputs.
            m_TransformActive = (Center.Data.R <> 0 OrElse Center.Data.I <> 0 OrElse Angle <> 0 OrElse Scale <> 1)
        End Sub

        ''' <summary>
        ''' Validates and stores the polygon remap. A minimum outside [0, 1) becomes 0 and a
        ''' non-positive power becomes 1, so (1.2, -3) stores (0, 1).
        ''' </summary>
        Public Sub InitializeSolidPolygonOptions(ByVal minimumValue As Double, ByVal power As Double)
            If minimumValue < 0 OrElse minimumValue >= 1 Then minimumValue = Default_SolidPolygonMinimumValue
            If power <= 0 Then power = Default_SolidPolygonPower

            SolidPolygonMinimumValue = minimumValue
            SolidPolygonPower = power
        End Sub

        ''' <summary>
        ''' Shortcut overload: passing width 0 makes the main overload use the instance LineWidth.
        ''' </summary>
        Public Sub AddShape(ByVal type As ShapeType, ByVal center As ComplexNumber, ByVal radius As Double, ByVal angle As Double, ByVal solid As Boolean, ByVal level As Integer, ByVal index As Integer, ByVal delta As Integer)
            AddShape(type, center, radius, angle, solid, 0, level, index, delta)
        End Sub

        ''' <summary>
        ''' Adds one parametric shape. The angle is in radians, and the global transform is applied
        ''' to the centre, radius and angle before storing.
        ''' </summary>
        Public Sub AddShape(ByVal type As ShapeType, ByVal center As ComplexNumber, ByVal radius As Double, ByVal angle As Double, ByVal solid As Boolean, ByVal linewidth As Double, ByVal level As Integer, ByVal index As Integer, ByVal delta As Integer)
            ' A width of 0 or less selects the instance LineWidth.
            If linewidth <= 0 Then linewidth = Me.LineWidth

            ' Runs before the zero-radius exit, so even a skipped solid shape disables trap value
            ' scaling.
            If solid Then m_ScaleTrapValue = False
            ' Zero-radius shapes are dropped, and their level is not recorded.
            If radius = 0 Then Exit Sub

            Dim Shape As New ShapeInfo

            If level < m_MinLevel Then m_MinLevel = level
            If level > m_MaxLevel Then m_MaxLevel = level

            ' Out-of-range enum values become Circle.
            If type < ShapeType.TriangleA OrElse type > ShapeType.LobedFlower8B Then
                type = ShapeType.Circle
            End If

            ' The sign is dropped, so -2 and 2 give the same shape.
            If radius < 0 Then radius = -radius

            ' An out-of-range index or delta becomes 0, so the CShort calls below cannot overflow.
            If index < 0 OrElse index > 32767 Then
                index = 0
            End If

            If delta < 0 OrElse delta > 32767 Then
                delta = 0
            End If

            With Shape
                Dim x As Double
                Dim y As Double
                Dim t As Double

                x = center.R : y = center.I

                ' Scale, then rotate about the origin, then translate by Center. With Scale 2,
                ' Angle 90 and Center (5, 5), the centre (1, 0) becomes (2, 0), then (0, 2), then
                ' (5, 7); the radius becomes 2 and the angle gains π/2.
                If m_TransformActive Then
                    'Scale (center and radius)
                    If Scale <> 1 Then radius *= Scale : x *= Scale : y *= Scale

                    'Rotate (center and angle)
                    If Me.Angle <> 0 Then angle += m_Ang : t = x * m_Cos - y * m_Sin : y = y * m_Cos + x * m_Sin : x = t

                    'Move (center)
                    If Me.Center.Data.R <> 0 OrElse Me.Center.Data.I <> 0 Then
                        x += Me.Center.Data.R
                        y += Me.Center.Data.I
                    End If
                End If

                .Type = type
                .X = x
                .Y = y
                .R = radius
                .Angle = angle
                .Solid = solid
                .LineWidth = linewidth
                .Level = level
                .Index = CShort(index)
                .Delta = CShort(delta)
                ' An exact zero avoids Cos and Sin and lets Apply skip the rotation for this
                ' shape.
                If angle = 0 Then
                    .CosAng = 1
                    .SinAng = 0
                Else
                    .CosAng = Cos(angle)
                    .SinAng = Sin(angle)
                End If

                ' The bounding radius must enclose the contour. A Square reaches R at its sides
                ' and R·√2 at its corners, and Windmill factors dip below 1, so their contour
                ' reaches past R.
                Select Case type
                    Case ShapeType.Square
                        .BoundsRadius = radius * m_Sqrt2
                    Case ShapeType.Windmill3A, ShapeType.Windmill3B
                        .BoundsRadius = radius * 1.2
                    Case ShapeType.Windmill4A, ShapeType.Windmill4B
                        .BoundsRadius = radius * 1.2
                    Case ShapeType.Windmill5A, ShapeType.Windmill5B
                        .BoundsRadius = radius * 1.2
                    Case ShapeType.Windmill6A, ShapeType.Windmill6B
                        .BoundsRadius = radius * 1.2
                    Case ShapeType.Windmill7A, ShapeType.Windmill7B
                        .BoundsRadius = radius * 1.2
                    Case ShapeType.Windmill8A, ShapeType.Windmill8B
                        .BoundsRadius = radius * 1.2
                    Case Else
                        .BoundsRadius = radius
                End Select
                ' An outline's band extends one line width beyond the contour.
                If Not .Solid Then .BoundsRadius += .LineWidth

                ' Square box around the bounding circle; Solidify pads it further by m_OptEps.
                .BoundsMin.X = x - .BoundsRadius
                .BoundsMin.Y = y - .BoundsRadius
                .BoundsMax.X = x + .BoundsRadius
                .BoundsMax.Y = y + .BoundsRadius
            End With

            ' Stored unsorted; Solidify copies and sorts the list.
            m_ShapeArray.Add(Shape)
        End Sub

        ''' <summary>
        ''' Tests whether a circle with this centre and radius has already been added, after
        ''' applying the same global transform as AddShape. Only Circle shapes count.
        ''' </summary>
        Public Function CircleExists(ByVal center As ComplexNumber, ByVal radius As Double) As Boolean
            If m_TransformActive Then
                Dim x As Double, y As Double, t As Double

                x = center.R : y = center.I

                'Scale (center and radius)
                If Scale <> 1 Then radius *= Scale : x *= Scale : y *= Scale

                'Rotate (center and angle)
                If Angle <> 0 Then t = x * m_Cos - y * m_Sin : y = y * m_Cos + x * m_Sin : x = t

                'Move (center)
                If Me.Center.Data.R <> 0 OrElse Me.Center.Data.I <> 0 Then
                    x += Me.Center.Data.R
                    y += Me.Center.Data.I
                End If

                center.R = x
                center.I = y
            End If

            ' The tolerance is 5% of the transformed radius, applied to each coordinate and to the
            ' radius; radius 2 allows differences under 0.1. A radius of 0 gives no tolerance and
            ' never matches.
            Dim dEpsilon As Double = 0.05 * radius
            Dim shape As ShapeInfo

            Dim i As Integer
            ' Scans the build list, so this works before Solidify and sees every circle added
            ' since Initialize.
            For i = 0 To m_ShapeArray.Count - 1
                shape = CType(m_ShapeArray(i), ShapeInfo)
                If shape.Type = ShapeType.Circle AndAlso Abs(center.R - shape.X) < dEpsilon AndAlso Abs(center.I - shape.Y) < dEpsilon AndAlso Abs(radius - shape.R) < dEpsilon Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Adds an infinite line through point at the given angle in radians. Its width is always
        ''' the instance LineWidth.
        ''' </summary>
        Public Sub AddLine(ByVal point As ComplexNumber, ByVal angle As Double, ByVal level As Integer, ByVal index As Integer, ByVal delta As Integer)
            Dim width As Double = LineWidth
            If width <= 0 Then width = LineWidth

            Dim Line As New LineInfo

            If level < m_MinLevel Then m_MinLevel = level
            If level > m_MaxLevel Then m_MaxLevel = level

            If index < 0 OrElse index > 32767 Then
                index = 0
            End If

            If delta < 0 OrElse delta > 32767 Then
                delta = 0
            End If

            With Line
                Dim x, y, t, cos, sin As Double

                x = point.R : y = point.I

                ' Same scale, rotate, translate order as AddShape; lines have no width to scale.
                If m_TransformActive Then
                    'Scale
                    If Scale <> 1 Then x *= Scale : y *= Scale

                    'Rotate
                    If Me.Angle <> 0 Then angle += m_Ang : t = x * m_Cos - y * m_Sin : y = y * m_Cos + x * m_Sin : x = t

                    'Move
                    If Center.Data.R <> 0 OrElse Center.Data.I <> 0 Then
                        x += Center.Data.R
                        y += Center.Data.I
                    End If
                End If

                .X = x
                .Y = y
                .Angle = angle
                .LineWidth = width
                .Level = level
                .Index = CShort(index)
                .Delta = CShort(delta)

                ' Computed after the global rotation has been added to angle.
                cos = Math.Cos(angle)
                sin = Math.Sin(angle)

                ' Unit normal (-sin, cos) with C = X·sin - Y·cos, so A·x + B·y + C is the signed
                ' distance from the line. Example: a horizontal line through (0, 1) gives A = 0, B
                ' = 1, C = -1, and the point (3, 4) scores 3.
                .A = -sin
                .B = cos
                .C = (.X * (.Y + sin)) - (.Y * (.X + cos))
                .CosAng = cos
                .SinAng = sin
            End With

            m_LineArray.Add(Line)
        End Sub

        ''' <summary>
        ''' Adds a finite segment with the instance LineWidth. Both end points get the global
        ''' transform, and a zero-length result is not stored.
        ''' </summary>
        Public Sub AddSegment(ByVal p0 As ComplexNumber, ByVal p1 As ComplexNumber, ByVal level As Integer, ByVal index As Integer, ByVal delta As Integer)
            Dim width As Double = LineWidth
            If width <= 0 Then width = LineWidth

            Dim Segment As New SegmentInfo

            ' Level extremes are recorded even when the segment is dropped later for zero length.
            If level < m_MinLevel Then m_MinLevel = level
            If level > m_MaxLevel Then m_MaxLevel = level

            If index < 0 OrElse index > 32767 Then
                index = 0
            End If

            If delta < 0 OrElse delta > 32767 Then
                delta = 0
            End If

            With Segment
                Dim t, cos, sin, d, x0, y0 As Double

                ' Both end points go through scale, rotation and translation, in the same order as
                ' AddShape.
                If m_TransformActive Then
                    'Scale
                    If Scale <> 1 Then p0.R *= Scale : p0.I *= Scale : p1.R *= Scale : p1.I *= Scale

                    'Rotate
                    If Angle <> 0 Then t = p0.R * m_Cos - p0.I * m_Sin : p0.I = p0.I * m_Cos + p0.R * m_Sin : p0.R = t : t = p1.R * m_Cos - p1.I * m_Sin : p1.I = p1.I * m_Cos + p1.R * m_Sin : p1.R = t

                    'Move
                    If Center.Data.R <> 0 OrElse Center.Data.I <> 0 Then
                        p0.R += Center.Data.R
                        p0.I += Center.Data.I
                        p1.R += Center.Data.R
                        p1.I += Center.Data.I
                    End If
                End If

                .X0 = p0.R
                .Y0 = p0.I
                .X1 = p1.R
                .Y1 = p1.I
                .Level = level
                .Index = CShort(index)
                .Delta = CShort(delta)

                ' Direction vector. Its length becomes R, and its unit form becomes CosAng and
                ' SinAng.
                x0 = .X1 - .X0 : y0 = .Y1 - .Y0

                d = Math.Sqrt((x0 * x0) + (y0 * y0))
                ' A zero-length segment would divide by zero below, so it is not added.
                If d = 0 Then Exit Sub

                cos = x0 / d : sin = y0 / d

                'Fix a problem case when line is long and thin with 
                'very large difference in x and y deltas
                If cos < -1 Then cos = -1
                If cos > 1 Then cos = 1

                If sin < -1 Then sin = -1
                If sin > 1 Then sin = 1

                ' Example: (0, 0) to (3, 4) gives R = 5, CosAng 0.6, SinAng 0.8, A = -0.8, B = 0.6
                ' and C = 0.
                .R = d
                .A = -sin
                .B = cos
                .C = ((.X0 * .Y1) - (.Y0 * .X1)) / d
                .CosAng = cos
                .SinAng = sin
                .LineWidth = width

                ' The box reaches one line width past each end, which holds the whole trapped band
                ' including the round end caps.
                .BoundsMin.X = Math.Min(.X0, .X1) - .LineWidth - m_OptEps
                .BoundsMin.Y = Math.Min(.Y0, .Y1) - .LineWidth - m_OptEps

                .BoundsMax.X = Math.Max(.X0, .X1) + .LineWidth + m_OptEps
                .BoundsMax.Y = Math.Max(.Y0, .Y1) + .LineWidth + m_OptEps
            End With

            m_SegmentArray.Add(Segment)
        End Sub

        ''' <summary>
        ''' Tests whether a segment with these end points already exists in either direction, after
        ''' applying the global transform.
        ''' </summary>
        Public Function SegmentExists(ByVal p0 As ComplexNumber, ByVal p1 As ComplexNumber) As Boolean
            If m_TransformActive Then
                Dim t As Double
                'Scale
                If Scale <> 1 Then p0.R *= Scale : p0.I *= Scale : p1.R *= Scale : p1.I *= Scale

                'Rotate
                If Angle <> 0 Then t = p0.R * m_Cos - p0.I * m_Sin : p0.I = p0.I * m_Cos + p0.R * m_Sin : p0.R = t : t = p1.R * m_Cos - p1.I * m_Sin : p1.I = p1.I * m_Cos + p1.R * m_Sin : p1.R = t

                'Move
                If Center.Data.R <> 0 OrElse Center.Data.I <> 0 Then
                    p0.R += Center.Data.R
                    p0.I += Center.Data.I
                    p1.R += Center.Data.R
                    p1.I += Center.Data.I
                End If
            End If

            ' The tolerance is 1% of the transformed length on each coordinate, so a 10-unit
            ' segment allows 0.1. A zero-length query never matches.
            Dim dx As Double = p0.R - p1.R, dy As Double = p0.I - p1.I
            Dim dEpsilon As Double = 0.01 * Math.Sqrt((dx * dx) + (dy * dy))
            Dim segment As SegmentInfo

            Dim i As Integer
            For i = 0 To m_SegmentArray.Count - 1
                segment = CType(m_SegmentArray(i), SegmentInfo)
                ' The first clause matches a segment in the same direction; the second matches one
                ' with its ends reversed.
                If (Abs(p0.R - segment.X0) < dEpsilon AndAlso Abs(p0.I - segment.Y0) < dEpsilon AndAlso Abs(p1.R - segment.X1) < dEpsilon AndAlso Abs(p1.I - segment.Y1) < dEpsilon) OrElse (Abs(p0.R - segment.X1) < dEpsilon AndAlso Abs(p0.I - segment.Y1) < dEpsilon AndAlso Abs(p1.R - segment.X0) < dEpsilon AndAlso Abs(p1.I - segment.Y0) < dEpsilon) Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Adds a knot: one point array holding several closed curves, separated by entries whose
        ''' real part is NaN. Each overlay pair (i, j) names two point positions whose edges cross,
        ''' with edge i on top.
        ''' </summary>
        Public Sub AddKnot(ByVal points As ComplexNumber(), ByVal pointCount As Integer, ByVal overlay As ComplexNumber(), ByVal overlayCount As Integer, ByVal cornerStyle As CornerStyles, ByVal linewidth As Double, ByVal scale As ComplexNumber, ByVal angle As Double, ByVal shift As ComplexNumber, ByVal level As Integer)
            If linewidth <= 0 Then linewidth = Me.LineWidth

            ' The position this knot takes in m_KnotArray, stored in each of its curves.
            Dim knotIndex As Integer = m_KnotArray.Count
            ' Sized by pointCount with separators included, so overlay pairs use raw positions in
            ' points.
            Dim Knot As New KnotInfo(pointCount)
            For i As Integer = 0 To overlayCount - 1
                Dim j As Integer = i
                ' Each pair addresses bit (R, I) after CInt rounding, which rounds ties to even.
                ' Both values must lie within 0 to pointCount - 1.
                Knot.SetBit(CInt(overlay(j).R), CInt(overlay(j).I), True)
            Next
            ' Added before the zero-scale exit, so positions in m_KnotArray stay aligned with
            ' knotIndex even when no curves follow.
            m_KnotArray.Add(Knot)

            If scale.R = 0 AndAlso scale.I = 0 Then Exit Sub
            ' Hyper and out-of-range styles become Round; knots use only Sharp or Round.
            If cornerStyle < CornerStyles.Sharp OrElse cornerStyle > CornerStyles.Round Then cornerStyle = CornerStyles.Round
            If scale.R < 0 Then scale.R = -scale.R
            If scale.I < 0 Then scale.I = -scale.I

            Dim Invalid As Boolean = False
            Dim CurveIndex As Integer = 0, PointIndex As Integer = 0, StartIndex As Integer = 0
            ' Walks the array once. It closes the current curve at each NaN separator, and once
            ' more after the last point.
            For i As Integer = 0 To pointCount - 1
                ' Separator reached: the points since StartIndex form one curve.
                If Double.IsNaN(points(i).R) Then
                    If PointIndex < 3 Then
                        DebugOutput.Alert("CurveTrap.AddKnot: Each curve must contain at least 3 points.")
                        Invalid = True
                    End If
                    ' The closing edge is implicit, so a first point repeated at the end would
                    ' make a zero-length edge.
                    If PointIndex > 0 AndAlso IsEqual(points(StartIndex), points(i - 1)) Then
                        DebugOutput.Alert("CurveTrap.AddKnot: The first and last points of each curve must be distinct.")
                        Invalid = True
                    End If
                    ' A curve that fails a check is skipped with an alert; the remaining curves
                    ' are still added.
                    If Not Invalid Then AddKnotCurve(points, StartIndex, PointIndex, cornerStyle, linewidth, scale, angle, shift, level, CurveIndex, -1, knotIndex)

                    Invalid = False
                    ' CurveIndex advances even when a curve was skipped, so every curve keeps its
                    ' position number as its Index.
                    CurveIndex += 1
                    StartIndex = i + 1
                    PointIndex = 0
                Else
                    ' Consecutive duplicates would give a zero-length edge and divide by zero in
                    ' ProcessPointInfo.
                    If i > StartIndex AndAlso IsEqual(points(i - 1), points(i)) Then
                        DebugOutput.Alert("CurveTrap.AddKnot: Consecutive points within each curve must be distinct.")
                        Invalid = True
                    End If
                    PointIndex += 1
                End If
            Next

            ' The final curve has no trailing separator, so it is closed out here with the same
            ' checks.
            If PointIndex > 0 Then
                If PointIndex < 3 Then
                    DebugOutput.Alert("CurveTrap.AddKnot: Each curve in knot must contain at least 3 points.")
                    Invalid = True
                End If
                If IsEqual(points(StartIndex), points(pointCount - 1)) Then
                    DebugOutput.Alert("CurveTrap.AddKnot: The first and last points of each curve must be distinct.")
                    Invalid = True
                End If
                If Not Invalid Then AddKnotCurve(points, StartIndex, PointIndex, cornerStyle, linewidth, scale, angle, shift, level, CurveIndex, -1, knotIndex)
            End If
        End Sub

        ''' <summary>
        ''' Copies one curve's points from the knot array into a new PointInfo array and adds it as
        ''' a closed curve. Delta -1 makes Apply report the edge index, and start becomes
        ''' KnotCurveOffset for bit lookups.
        ''' </summary>
        Private Sub AddKnotCurve(ByVal points As ComplexNumber(), ByVal start As Integer, ByVal count As Integer, ByVal cornerStyle As CornerStyles, ByVal linewidth As Double, ByVal scale As ComplexNumber, ByVal angle As Double, ByVal shift As ComplexNumber, ByVal level As Integer, ByVal index As Integer, ByVal delta As Integer, ByVal knotIndex As Integer)
            Dim i As Integer, j As Integer, p0 As PointInfo() = New PointInfo(count - 1) {}

            j = 0
            For i = start To start + count - 1
                With p0(j)
                    .X = points(i).R
                    .Y = points(i).I
                End With

                j += 1
            Next

            AddCurve(p0, count, True, cornerStyle, linewidth, scale, angle, shift, level, CShort(index), CShort(delta), knotIndex, start)
        End Sub

        ''' <summary>
        ''' Shortcut overload that uses the instance LineWidth.
        ''' </summary>
        Public Sub AddCurve(ByVal points As ComplexNumber(), ByVal pointCount As Integer, ByVal closed As Boolean, ByVal cornerStyle As CornerStyles, ByVal scale As ComplexNumber, ByVal angle As Double, ByVal shift As ComplexNumber, ByVal level As Integer, ByVal index As Integer, ByVal delta As Integer)
            AddCurve(points, pointCount, closed, cornerStyle, 0, scale, angle, shift, level, index, delta)
        End Sub

        ''' <summary>
        ''' Public entry for a curve given as complex points. It drops repeated points, detects an
        ''' explicit closing point, then hands a PointInfo array to the private AddCurve.
        ''' </summary>
        Public Sub AddCurve(ByVal points As ComplexNumber(), ByVal pointCount As Integer, ByVal closed As Boolean, ByVal cornerStyle As CornerStyles, ByVal linewidth As Double, ByVal scale As ComplexNumber, ByVal angle As Double, ByVal shift As ComplexNumber, ByVal level As Integer, ByVal index As Integer, ByVal delta As Integer)
            If linewidth <= 0 Then linewidth = Me.LineWidth

            ' A curve needs at least one edge, and a zero scale would collapse it.
            If pointCount < 2 Then Exit Sub
            If scale.R = 0 AndAlso scale.I = 0 Then Exit Sub

            If cornerStyle < CornerStyles.Sharp OrElse cornerStyle > CornerStyles.Hyper Then
                cornerStyle = CornerStyles.Round
            End If

            If index < 0 OrElse index > 32767 Then
                index = 0
            End If

            ' Unlike shapes and segments, delta may be -1 here, which makes Apply report the edge
            ' index.
            If delta < -1 OrElse delta > 32767 Then
                delta = 0
            End If

            If scale.R < 0 Then scale.R = -scale.R
            If scale.I < 0 Then scale.I = -scale.I

            Dim i As Integer, j As Integer, p0 As PointInfo() = New PointInfo(pointCount - 1) {}

            j = 0
            For i = 0 To pointCount - 1
                ' Skips any point within 0.0001 of the previous kept point, so (0,0), (0,0), (1,0)
                ' keeps two points.
                If j = 0 OrElse Not IsEqual(p0(j - 1), points(i)) Then
                    With p0(j)
                        .X = points(i).R
                        .Y = points(i).I
                    End With

                    j += 1
                End If
            Next
            ' A last point equal to the first is dropped and the curve is forced closed. A square
            ' given with five points therefore becomes a closed curve of four.
            If j > 1 AndAlso IsEqual(p0(j - 1), p0(0)) Then closed = True : j -= 1

            AddCurve(p0, j, closed, cornerStyle, linewidth, scale, angle, shift, level, CShort(index), CShort(delta))
        End Sub

        ''' <summary>
        ''' Overload for real points with a uniform scale and the instance LineWidth. Delta defaults
        ''' to -1, which reports the edge index.
        ''' </summary>
        Public Sub AddCurve(ByVal points As PointR(), ByVal pointCount As Integer, ByVal closed As Boolean, ByVal cornerStyle As CornerStyles, ByVal scale As Double, ByVal angle As Double, ByVal shift As ComplexNumber, ByVal level As Integer, ByVal index As Integer, Optional ByVal delta As Integer = -1)
            If pointCount < 2 Then Exit Sub
            If scale = 0 Then Exit Sub

            If scale < 0 Then scale = -scale

            If cornerStyle < CornerStyles.Sharp OrElse cornerStyle > CornerStyles.Hyper Then
                cornerStyle = CornerStyles.Round
            End If

            If index < 0 OrElse index > 32767 Then
                index = 0
            End If

            If delta < -1 OrElse delta > 32767 Then
                delta = 0
            End If

            Dim i As Integer, j As Integer, p0 As PointInfo() = New PointInfo(pointCount - 1) {}
            Dim duplicatedPointCount As Integer = 0

            j = 0
            For i = 0 To pointCount - 1
                If j = 0 OrElse Not IsEqual(p0(j - 1), points(i)) Then
                    With p0(j)
                        .X = points(i).X
                        .Y = points(i).Y
                    End With

                    j += 1
                Else
                    duplicatedPointCount += 1
                End If
            Next
            If j > 1 AndAlso IsEqual(p0(j - 1), p0(0)) Then
                closed = True
                duplicatedPointCount += 1
                j -= 1
            End If

            ' The uniform scale becomes equal real and imaginary parts, which ProcessPointInfo
            ' treats as a two-factor scale.
            Dim s As ComplexNumber : s.R = scale : s.I = scale
            AddCurve(p0, j, closed, cornerStyle, LineWidth, s, angle, shift, level, CShort(index), CShort(delta))
        End Sub

        ''' <summary>
        ''' Shared tail of every curve path. It enforces the shape rules, transforms the points,
        ''' computes per-edge data and stores the CurveInfo.
        ''' </summary>
        Private Sub AddCurve(ByVal p0 As PointInfo(), ByVal count As Integer, ByVal closed As Boolean, ByVal cornerStyle As CornerStyles, ByVal linewidth As Double, ByVal scale As ComplexNumber, ByVal angle As Double, ByVal shift As ComplexNumber, ByVal level As Integer, ByVal index As Short, ByVal delta As Short, Optional ByVal knotIndex As Integer = -1, Optional ByVal knotCurveOffset As Integer = 0)
            If count < 2 Then Exit Sub
            ' Two points cannot form a closed curve, because the closing edge would retrace the
            ' only edge.
            If count = 2 Then closed = False

            ' Open curves always use Round; Apply's open-curve branch rounds every joint and end
            ' anyway.
            If Not closed Then cornerStyle = CornerStyles.Round

            If level < m_MinLevel Then m_MinLevel = level
            If level > m_MaxLevel Then m_MaxLevel = level

            ' Transforms p0 in place and returns the total length used for arc-length angles.
            Dim length As Double = ProcessPointInfo(p0, count, closed, linewidth, scale, angle, shift)

            Dim c As New CurveInfo
            With c
                .Count = count
                .Points = p0
                .Closed = closed
                .CornerStyle = cornerStyle
                .LineWidth = linewidth
                .Level = level
                .Index = index
                .Delta = delta
                .KnotIndex = knotIndex
                .KnotCurveOffset = knotCurveOffset
                .Length = length
                ' Curves with more than 8 points get a cell grid in Solidify; smaller curves are
                ' scanned edge by edge.
                .OptimizingPoints = (count > 8)
            End With

            m_CurveArray.Add(c)

            ' Counted so that Solidify and Apply can skip the ordinary curve pass when every curve
            ' is Hyper.
            If cornerStyle = CornerStyles.Hyper Then m_HyperFound += 1
        End Sub

        ''' <summary>
        ''' Adds a filled polygon. Any call, even one rejected for too few points, disables trap
        ''' value scaling.
        ''' </summary>
        Public Sub AddSolidPolygon(ByVal points As ComplexNumber(), ByVal pointCount As Integer, ByVal border As Double, ByVal scale As ComplexNumber, ByVal angle As Double, ByVal shift As ComplexNumber, ByVal level As Integer, ByVal index As Integer, ByVal delta As Integer)
            m_ScaleTrapValue = False

            If pointCount < 3 Then Exit Sub
            ' A border of 0 is kept as given; only negative borders are replaced.
            If border < 0 Then border = Default_Border

            If scale.R = 0 AndAlso scale.I = 0 Then Exit Sub

            If index < 0 OrElse index > 32767 Then
                index = 0
            End If

            If delta < 0 OrElse delta > 32767 Then
                delta = 0
            End If

            If scale.R < 0 Then scale.R = -scale.R
            If scale.I < 0 Then scale.I = -scale.I

            If level < m_MinLevel Then m_MinLevel = level
            If level > m_MaxLevel Then m_MaxLevel = level

            ' Consecutive duplicates are dropped, as in AddCurve.
            Dim i As Integer, j As Integer, p0 As PointInfo() = New PointInfo(pointCount - 1) {}

            j = 0
            For i = 0 To pointCount - 1
                If j = 0 OrElse Not IsEqual(p0(j - 1), points(i)) Then
                    With p0(j)
                        .X = points(i).R
                        .Y = points(i).I
                    End With

                    j += 1
                End If
            Next

            ' Line width 0 makes every corner D equal 0; the polygon is always treated as closed.
            Dim length As Double = ProcessPointInfo(p0, j, True, 0, scale, angle, shift)

            Dim p As New SolidPolygonInfo
            With p
                Dim s As PointInfo

                .Points = p0
                .Count = j
                .Border = border
                .Level = level
                .Index = CShort(index)
                .Delta = CShort(delta)
                .X = 0
                .Y = 0

                ' Grows the bounds over the transformed vertices and sums them for the vertex
                ' average.
                For i = 0 To j - 1
                    s = p0(i)
                    If s.X < .BoundsMin.X Then .BoundsMin.X = s.X
                    If s.X > .BoundsMax.X Then .BoundsMax.X = s.X
                    If s.Y < .BoundsMin.Y Then .BoundsMin.Y = s.Y
                    If s.Y > .BoundsMax.Y Then .BoundsMax.Y = s.Y

                    .X += s.X
                    .Y += s.Y
                Next

                ' Padded only by m_OptEps, because points outside score 1 plus their distance in
                ' border widths.
                .BoundsMin.X -= m_OptEps
                .BoundsMin.Y -= m_OptEps
                .BoundsMax.X += m_OptEps
                .BoundsMax.Y += m_OptEps

                ' This is the vertex average, not the area centroid: a square with an extra vertex
                ' in the middle of one edge gets a centre shifted toward that edge.
                .X /= j
                .Y /= j
            End With

            m_SolidPolygonArray.Add(p)
        End Sub

        ''' <summary>
        ''' Even-odd test: counts the edges crossed by a ray running toward -x from (px, py). A
        ''' point lying on a horizontal edge is also treated as inside.
        ''' </summary>
        Private Function IsInsidePolygon(ByVal p0 As PointInfo(), ByVal count As Integer, ByVal px As Double, ByVal py As Double) As Boolean
            Dim inside As Boolean = False
            Dim p As PointInfo
            Dim c As PointInfo
            Dim j As Integer
            Dim u, v As Double
            ' j trails i, so each edge runs from vertex j to vertex i, starting with the closing
            ' edge.
            j = count - 1
            Dim i As Integer
            For i = 0 To count - 1
                p = p0(i)
                c = p0(j)
                ' An edge counts only when exactly one of its ends lies strictly below py, so a
                ' vertex that sits on the ray is counted once.
                If (p.Y < py AndAlso c.Y >= py) OrElse (c.Y < py AndAlso p.Y >= py) Then
                    ' Edges lying wholly to the right of px cannot cross a ray going left.
                    If p.X <= px OrElse c.X <= px Then
                        ' x where the edge meets y = py; a crossing left of px toggles the result.
                        ' For the square (0,0), (2,0), (2,2), (0,2) and the point (1,1), only the
                        ' left edge crosses, at x = 0, so the point is inside.
                        If (p.X + (py - p.Y) / (c.Y - p.Y) * (c.X - p.X) < px) Then
                            inside = Not (inside)
                        End If
                    End If
                End If
                ' Horizontal edges never pass the crossing test, so a point lying on one is caught
                ' here and returned as inside.
                u = Math.Abs(p.Y - c.Y)
                v = Math.Abs(py - p.Y)
                If u < m_Eps AndAlso v < m_Eps Then
                    If p.X <= c.X Then
                        If px >= p.X AndAlso px <= c.X Then
                            inside = True
                            Exit For
                        End If
                    Else
                        If px >= c.X AndAlso px <= p.X Then
                            inside = True
                            Exit For
                        End If
                    End If
                End If
                j = i
            Next
            Return inside
        End Function

        ''' <summary>
        ''' Applies the curve's own scale, rotation and shift, then the global transform, to p0 in
        ''' place. It then derives per-vertex edge geometry and returns the total length, which
        ''' includes the closing edge only for closed curves.
        ''' </summary>
        Private Function ProcessPointInfo(ByVal p0 As PointInfo(), ByVal count As Integer, ByVal closed As Boolean, ByVal linewidth As Double, ByVal scale As ComplexNumber, ByVal angle As Double, ByVal shift As ComplexNumber) As Double
            Dim rs As Double

            Dim l As Integer

            Dim transform As AffineTransformation
            transform.Reset()

            ' A non-zero imaginary part selects a two-factor scale; otherwise the real part scales
            ' uniformly. A scale of exactly 1 skips the call.
            If scale.I <> 0 Then
                If scale.R <> 1 OrElse scale.I <> 1 Then
                    transform.Scale(scale.R, scale.I)
                End If
            ElseIf scale.R <> 0 Then
                If scale.R <> 1 Then
                    transform.Scale(scale.R)
                End If
            Else
                ' Zero scale leaves the points untransformed and returns length 0; the public Add
                ' methods exit before reaching this case.
                Return 0
            End If

            If angle <> 0 Then
                transform.Rotate(angle)
            End If

            If shift.R <> 0 OrElse shift.I <> 0 Then
                transform.Translate(shift.R, shift.I)
            End If

            ' The global scale, rotate and translate calls are issued after the per-curve calls,
            ' in the same order the other Add methods use.
            If m_TransformActive Then
                'Scale
                If Me.Scale <> 1 Then transform.Scale(Me.Scale)

                'Rotate
                If Me.Angle <> 0 Then transform.Rotate(m_Ang)

                'Move
                If Center.Data.R <> 0 OrElse Center.Data.I <> 0 Then transform.Translate(Center.Data.R, Center.Data.I)
            End If

            Dim i As Integer, n, p As Integer
            ' Each point is mapped once by the composed transform.
            For i = 0 To count - 1
                transform.TranformPoint(p0(i).X, p0(i).Y)
            Next

            Dim x, y, d As Double

            rs = 0

            ' The last vertex's R must exist before the loop, because vertex 0 reads its previous
            ' vertex's length to compute CosineAngle. The loop later overwrites it with the same
            ' value.
            x = p0(count - 1).X - p0(0).X
            y = p0(count - 1).Y - p0(0).Y
            d = Math.Sqrt(x * x + y * y)
            p0(count - 1).R = d

            ' p, n and l are the previous, next and next-but-one indexes. They wrap at both ends,
            ' even for open curves.
            For i = 0 To count - 1
                'Setup next and previous indexes
                If i = 0 Then p = count - 1 Else p = i - 1
                If i = count - 1 Then n = 0 Else n = i + 1
                If n = count - 1 Then l = 0 Else l = n + 1

                'Get next point info - need these results for everything
                With p0(i)
                    'Calculate next line info
                    x = p0(n).X - .X
                    ' Edge from this vertex to the next. Dividing by d requires every pair of
                    ' neighbouring points to differ, including the last and the first.
                    y = p0(n).Y - .Y
                    d = Math.Sqrt(x * x + y * y)
                    .CosAng = x / d
                    .SinAng = y / d

                    'Fix a problem case when line is long and thin with 
                    'very large difference in x and y deltas
                    If .CosAng < -1 Then .CosAng = -1
                    If .CosAng > 1 Then .CosAng = 1

                    If .SinAng < -1 Then .SinAng = -1
                    If .SinAng > 1 Then .SinAng = 1
                    Dim sinm As Double = -.SinAng
                    Dim cosm As Double = .CosAng

                    ' C of the line through this vertex and the next: (x_i·y_n - y_i·x_n) / d,
                    ' which equals X·sin - Y·cos.
                    Dim cm As Double = (.X * p0(n).Y - .Y * p0(n).X) / d

                    'Save results
                    .R = d
                    .A = sinm
                    .B = cosm
                    .C = cm

                    'Save r sum
                    .RSum = rs
                    ' Open curves leave the closing edge out of the total. An open curve with
                    ' edges 3 and 4 gets RSum 0, 3, 7 and length 7; closing it with an edge of 5
                    ' gives length 12.
                    If closed OrElse i <> count - 1 Then rs += d

                    'Setup previous and next line info
                    With p0(n)
                        ' This edge is the incoming edge of the next vertex.
                        .PrevA = sinm
                        .PrevB = cosm
                        .PrevC = cm
                    End With
                    ' For the previous vertex, this is the edge after its own edge.
                    With p0(p)
                        .NextA = sinm
                        .NextB = cosm
                        .NextC = cm
                    End With

                    'Compute point angle info
                    .CosineAngle = (((p0(p).X - .X) * x) + ((p0(p).Y - .Y) * y)) / (p0(p).R * d)
                    ' Clamped because rounding can push the ratio slightly past ±1, and Math.Acos
                    ' in Solidify would then return NaN.
                    If .CosineAngle < -1 Then .CosineAngle = -1 Else If .CosineAngle > 1 Then .CosineAngle = 1
                End With

                With p0(l)
                    ' The result is shared: this vertex's SideOfNext becomes the next vertex's
                    ' SideOfPrev, and both describe the turn at vertex n.
                    If .X * p0(i).A + .Y * p0(i).B + p0(i).C < 0 Then
                        p0(i).SideOfNext = 1
                    Else
                        p0(i).SideOfNext = -1
                    End If
                    p0(n).SideOfPrev = p0(i).SideOfNext
                End With

                'Calculate distance to arc at isosceles triangle
                If closed OrElse (i <> 0 AndAlso i <> count - 1) Then
                    Dim f0, f1, f As Double

                    ' f = sqrt((1 + cos) / (1 - cos)) = cot(θ/2) for corner angle θ. A right angle
                    ' gives 1, 60° gives √3, and a straight run gives 0.
                    f0 = (1 + p0(i).CosineAngle)
                    f1 = (1 - p0(i).CosineAngle)
                    ' Floors the denominator so a hairpin, with cosine 1, gives a large but finite
                    ' factor.
                    If f1 < 0.000001 Then f1 = 0.000001
                    If f0 < 0 Then f0 = 0
                    f = Math.Sqrt(f0 / f1)

                    ' Example: linewidth 0.025 at a right angle gives D = 0.025. The next line
                    ' caps D at the outgoing edge length.
                    p0(i).D = linewidth * f
                    If p0(i).D > d Then p0(i).D = d
                Else
                    ' The end points of an open curve have no corner.
                    p0(i).D = 0
                End If

                ' Lets each vertex see the corner value at the far end of its own edge.
                p0(p).NextD = p0(i).D
            Next

            Return rs
        End Function

        ''' <summary>
        ''' Freezes the build lists into arrays for Apply and sorts each kind by descending level
        ''' when levels differ. When optimization is allowed, it also builds padded bounds and, for
        ''' kinds with more than 8 members, 50 by 50 cell indexes. Call it once, after the last Add
        ''' and before Apply.
        ''' </summary>
        Public Sub Solidify(ByVal f As Fractal, ByVal optimizationEnabled As Boolean)
            Dim smoothSolidPolygons As Boolean = False
            ' Sorting is skipped when all primitives share one level.
            Dim sortLevels As Boolean = (m_MinLevel < m_MaxLevel)

            ' Bounds are built from unscaled line widths, so optimization is used only when trap
            ' values are not scaled with distance.
            m_Optimize = (optimizationEnabled AndAlso Not m_ScaleTrapValue)

            m_KnotCount = m_KnotArray.Count
            If m_KnotCount <> 0 Then
                ReDim m_Knot(m_KnotCount - 1)
                Array.Copy(m_KnotArray.ToArray(), m_Knot, m_KnotCount)
            End If

            m_CurveCount = m_CurveArray.Count
            If m_CurveCount <> 0 Then
                Dim i As Integer, j As Integer
                Dim x0 As PointInfo()

                If sortLevels Then
                    ' ArrayList.Sort is not stable, so primitives with equal levels may change
                    ' their relative order.
                    m_CurveArray.Sort()
                End If

                ReDim m_Curve(m_CurveCount - 1)
                Array.Copy(m_CurveArray.ToArray(), m_Curve, m_CurveCount)

                If m_Optimize Then
                    ' A set made only of Hyper curves needs no bounds, and Apply never tests Hyper
                    ' curves against them.
                    If m_CurveCount <> m_HyperFound Then
                        m_CurvesBoundsMin.X = Single.MaxValue
                        m_CurvesBoundsMin.Y = Single.MaxValue

                        m_CurvesBoundsMax.X = Single.MinValue
                        m_CurvesBoundsMax.Y = Single.MinValue

                        For i = 0 To m_CurveCount - 1
                            Dim Curve As CurveInfo = Me.m_Curve(i)
                            ' Hyper curves get no bounds or grid.
                            If Curve.CornerStyle = CornerStyles.Hyper Then Continue For

                            With Curve
                                Dim iMax As Integer = .Count - 1
                                Dim d As Double = .LineWidth
                                ' Sharp corners reach farther than the line width; Round and open
                                ' curves reach exactly one line width.
                                Dim findMinimumAngles As Boolean = (.CornerStyle = CornerStyles.Sharp)
                                Dim ny, nx As Integer

                                x0 = .Points

                                .BoundsMin.X = Single.MaxValue
                                .BoundsMin.Y = Single.MaxValue
                                .BoundsMax.X = Single.MinValue
                                .BoundsMax.Y = Single.MinValue

                                For j = 0 To iMax
                                    Dim pi As PointInfo = x0(j)
                                    If pi.X < .BoundsMin.X Then .BoundsMin.X = pi.X
                                    If pi.Y < .BoundsMin.Y Then .BoundsMin.Y = pi.Y
                                    If pi.X > .BoundsMax.X Then .BoundsMax.X = pi.X
                                    If pi.Y > .BoundsMax.Y Then .BoundsMax.Y = pi.Y

                                    If findMinimumAngles Then
                                        ' Theta is the corner angle, and the tip of a mitred
                                        ' corner lies LineWidth / sin(θ/2) from the vertex. A 90°
                                        ' corner gives about 1.414 × LineWidth, and a 60° corner
                                        ' gives 2 ×.
                                        Dim Theta As Double = Math.Acos(pi.CosineAngle)

                                        ' Theta 0 is a hairpin and would divide by zero, so it is
                                        ' left out of the reach.
                                        If Theta <> 0 Then
                                            Dim linewidthWithAngle As Double = .LineWidth / Math.Sin(Theta / 2)
                                            If linewidthWithAngle > d Then
                                                d = linewidthWithAngle
                                            End If
                                        End If
                                    End If
                                Next

                                ' The m_OptEps term also keeps BoundsSize above zero, which
                                ' matters because the grid mapping divides by it.
                                d += m_OptEps

                                .BoundsMin.X -= d
                                .BoundsMin.Y -= d
                                .BoundsMax.X += d
                                .BoundsMax.Y += d

                                .BoundsSize.X = .BoundsMax.X - .BoundsMin.X
                                .BoundsSize.Y = .BoundsMax.Y - .BoundsMin.Y

                                ' Counting pass: each edge's padded box adds 1 to every cell it
                                ' touches.
                                If .OptimizingPoints Then
                                    .Cell = New CurveInfo.CellInfo(49, 49) {}

                                    ' Open curves skip the last vertex, whose edge is the closing
                                    ' edge.
                                    For j = 0 To iMax
                                        If j < iMax OrElse .Closed Then
                                            Dim k As Integer
                                            If j = iMax Then
                                                k = 0
                                            Else
                                                k = j + 1
                                            End If
                                            Dim p As PointInfo = x0(j)
                                            Dim q As PointInfo = x0(k)
                                            Dim x1 As Double = Min(p.X, q.X) - d
                                            Dim x2 As Double = Max(p.X, q.X) + d
                                            Dim y1 As Double = Min(p.Y, q.Y) - d
                                            Dim y2 As Double = Max(p.Y, q.Y) + d

                                            ' The per-edge boxes are kept on the start vertex for
                                            ' the exact box test in Apply.
                                            x0(j).BoundsMin.X = x1
                                            x0(j).BoundsMin.Y = y1
                                            x0(j).BoundsMax.X = x2
                                            x0(j).BoundsMax.Y = y2

                                            ' Cell index = floor(50 × offset / size), clamped to
                                            ' 49. With bounds 0 to 10, y = 3.7 gives row 18, while
                                            ' y = 10 would give 50, hence the clamp.
                                            Dim nY1 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (y1 - .BoundsMin.Y) / .BoundsSize.Y)), Integer)
                                            Dim nY2 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (y2 - .BoundsMin.Y) / .BoundsSize.Y)), Integer)
                                            Dim nX1 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (x1 - .BoundsMin.X) / .BoundsSize.X)), Integer)
                                            Dim nX2 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (x2 - .BoundsMin.X) / .BoundsSize.X)), Integer)
                                            For ny = nY1 To nY2
                                                For nx = nX1 To nX2
                                                    .Cell(ny, nx).Count += 1
                                                Next
                                            Next
                                        End If
                                    Next

                                    ' Sizes each cell's Index to its count, giving an empty cell a
                                    ' zero-length array, and resets Count for the filling pass.
                                    For ny = 0 To CurveTrap.CellRows - 1
                                        For nx = 0 To CurveTrap.CellCols - 1
                                            ReDim .Cell(ny, nx).Index(.Cell(ny, nx).Count - 1)
                                            .Cell(ny, nx).Count = 0
                                        Next
                                    Next

                                    ' Filling pass: it visits the same cells as the counting pass,
                                    ' so the counts match exactly.
                                    For j = 0 To iMax
                                        If j < iMax OrElse .Closed Then
                                            Dim k As Integer
                                            If j = iMax Then
                                                k = 0
                                            Else
                                                k = j + 1
                                            End If
                                            Dim x1 As Double = x0(j).BoundsMin.X
                                            Dim x2 As Double = x0(j).BoundsMax.X
                                            Dim y1 As Double = x0(j).BoundsMin.Y
                                            Dim y2 As Double = x0(j).BoundsMax.Y

                                            Dim nY1 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (y1 - .BoundsMin.Y) / .BoundsSize.Y)), Integer)
                                            Dim nY2 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (y2 - .BoundsMin.Y) / .BoundsSize.Y)), Integer)
                                            Dim nX1 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (x1 - .BoundsMin.X) / .BoundsSize.X)), Integer)
                                            Dim nX2 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (x2 - .BoundsMin.X) / .BoundsSize.X)), Integer)

                                            For ny = nY1 To nY2
                                                For nx = nX1 To nX2
                                                    .Cell(ny, nx).Index(.Cell(ny, nx).Count) = j
                                                    .Cell(ny, nx).Count += 1
                                                Next
                                            Next
                                        End If
                                    Next
                                End If

                                ' Merges this curve's box into the union used for the early exit
                                ' in Apply.
                                If .BoundsMin.X < m_CurvesBoundsMin.X Then m_CurvesBoundsMin.X = .BoundsMin.X
                                If .BoundsMax.X > m_CurvesBoundsMax.X Then m_CurvesBoundsMax.X = .BoundsMax.X
                                If .BoundsMin.Y < m_CurvesBoundsMin.Y Then m_CurvesBoundsMin.Y = .BoundsMin.Y
                                If .BoundsMax.Y > m_CurvesBoundsMax.Y Then m_CurvesBoundsMax.Y = .BoundsMax.Y
                            End With
                        Next
                    End If
                End If
            End If

            m_ShapeCount = m_ShapeArray.Count
            ' The flag is set even when not optimizing, but Apply reads the grids only under
            ' m_Optimize.
            m_OptimizingShapes = (m_ShapeCount > 8)
            If m_ShapeCount <> 0 Then
                Dim i As Integer

                If sortLevels Then
                    m_ShapeArray.Sort()
                End If

                ReDim m_Shape(m_ShapeCount - 1)
                Array.Copy(m_ShapeArray.ToArray(), m_Shape, m_ShapeCount)

                ' Only under optimization. Each shape's box is padded in place, so calling
                ' Solidify again without a fresh Initialize pads the boxes again.
                If m_Optimize Then
                    m_ShapesBoundsMin.X = Single.MaxValue
                    m_ShapesBoundsMin.Y = Single.MaxValue

                    m_ShapesBoundsMax.X = Single.MinValue
                    m_ShapesBoundsMax.Y = Single.MinValue

                    For i = 0 To m_ShapeCount - 1
                        With m_Shape(i)
                            .BoundsMin.X -= m_OptEps
                            .BoundsMin.Y -= m_OptEps
                            .BoundsMax.X += m_OptEps
                            .BoundsMax.Y += m_OptEps

                            If .BoundsMin.X < m_ShapesBoundsMin.X Then m_ShapesBoundsMin.X = .BoundsMin.X
                            If .BoundsMax.X > m_ShapesBoundsMax.X Then m_ShapesBoundsMax.X = .BoundsMax.X
                            If .BoundsMin.Y < m_ShapesBoundsMin.Y Then m_ShapesBoundsMin.Y = .BoundsMin.Y
                            If .BoundsMax.Y > m_ShapesBoundsMax.Y Then m_ShapesBoundsMax.Y = .BoundsMax.Y
                        End With
                    Next

                    m_ShapesBoundsSize.X = m_ShapesBoundsMax.X - m_ShapesBoundsMin.X
                    m_ShapesBoundsSize.Y = m_ShapesBoundsMax.Y - m_ShapesBoundsMin.Y

                    If m_OptimizingShapes Then
                        Dim ny, nx As Integer

                        ' Same two-pass build as the curve grid, over the union of shape boxes.
                        m_ShapeCell = New ShapeCellInfo(49, 49) {}

                        For i = 0 To m_ShapeCount - 1
                            With m_Shape(i)
                                Dim ny1 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMin.Y - m_ShapesBoundsMin.Y) / m_ShapesBoundsSize.Y)), Integer)
                                Dim ny2 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMax.Y - m_ShapesBoundsMin.Y) / m_ShapesBoundsSize.Y)), Integer)
                                Dim nx1 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMin.X - m_ShapesBoundsMin.X) / m_ShapesBoundsSize.X)), Integer)
                                Dim nx2 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMax.X - m_ShapesBoundsMin.X) / m_ShapesBoundsSize.X)), Integer)

                                For ny = ny1 To ny2
                                    For nx = nx1 To nx2
                                        m_ShapeCell(ny, nx).Count += 1
                                    Next
                                Next
                            End With
                        Next

                        For ny = 0 To CurveTrap.CellRows - 1
                            For nx = 0 To CurveTrap.CellCols - 1
                                ReDim m_ShapeCell(ny, nx).Index(m_ShapeCell(ny, nx).Count - 1)
                                m_ShapeCell(ny, nx).Count = 0
                            Next
                        Next

                        For i = 0 To m_ShapeCount - 1
                            With m_Shape(i)
                                Dim ny1 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMin.Y - m_ShapesBoundsMin.Y) / m_ShapesBoundsSize.Y)), Integer)
                                Dim ny2 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMax.Y - m_ShapesBoundsMin.Y) / m_ShapesBoundsSize.Y)), Integer)
                                Dim nx1 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMin.X - m_ShapesBoundsMin.X) / m_ShapesBoundsSize.X)), Integer)
                                Dim nx2 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMax.X - m_ShapesBoundsMin.X) / m_ShapesBoundsSize.X)), Integer)

                                For ny = ny1 To ny2
                                    For nx = nx1 To nx2
                                        m_ShapeCell(ny, nx).Index(m_ShapeCell(ny, nx).Count) = i
                                        m_ShapeCell(ny, nx).Count += 1
                                    Next
                                Next
                            End With
                        Next
                    End If
                End If
            End If

            m_SolidPolygonCount = m_SolidPolygonArray.Count
            m_OptimizingSolidPolygons = (m_SolidPolygonCount > 8)
            ' The integer count is used as a Boolean; non-zero means polygons exist.
            If m_SolidPolygonCount Then
                Dim i As Integer

                If sortLevels Then
                    m_SolidPolygonArray.Sort()
                End If

                ReDim m_SolidPolygon(m_SolidPolygonCount - 1)
                Array.Copy(m_SolidPolygonArray.ToArray(), m_SolidPolygon, m_SolidPolygonCount)

                ' Polygon boxes were already padded in AddSolidPolygon, so only the union is
                ' computed here.
                If m_Optimize Then
                    m_SolidPolygonsBoundsMin.X = Single.MaxValue
                    m_SolidPolygonsBoundsMin.Y = Single.MaxValue

                    m_SolidPolygonsBoundsMax.X = Single.MinValue
                    m_SolidPolygonsBoundsMax.Y = Single.MinValue

                    For i = 0 To m_SolidPolygonCount - 1
                        With m_SolidPolygon(i)
                            If .BoundsMin.X < m_SolidPolygonsBoundsMin.X Then m_SolidPolygonsBoundsMin.X = .BoundsMin.X
                            If .BoundsMax.X > m_SolidPolygonsBoundsMax.X Then m_SolidPolygonsBoundsMax.X = .BoundsMax.X
                            If .BoundsMin.Y < m_SolidPolygonsBoundsMin.Y Then m_SolidPolygonsBoundsMin.Y = .BoundsMin.Y
                            If .BoundsMax.Y > m_SolidPolygonsBoundsMax.Y Then m_SolidPolygonsBoundsMax.Y = .BoundsMax.Y
                        End With
                    Next

                    m_SolidPolygonsBoundsSize.X = m_SolidPolygonsBoundsMax.X - m_SolidPolygonsBoundsMin.X
                    m_SolidPolygonsBoundsSize.Y = m_SolidPolygonsBoundsMax.Y - m_SolidPolygonsBoundsMin.Y

                    ' Same two-pass grid build, for polygons.
                    If m_OptimizingSolidPolygons Then
                        Dim ny, nx As Integer

                        m_SolidPolygonCell = New SolidPolygonCellInfo(49, 49) {}

                        For i = 0 To m_SolidPolygonCount - 1
                            With m_SolidPolygon(i)
                                Dim ny1 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMin.Y - m_SolidPolygonsBoundsMin.Y) / m_SolidPolygonsBoundsSize.Y)), Integer)
                                Dim ny2 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMax.Y - m_SolidPolygonsBoundsMin.Y) / m_SolidPolygonsBoundsSize.Y)), Integer)
                                Dim nx1 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMin.X - m_SolidPolygonsBoundsMin.X) / m_SolidPolygonsBoundsSize.X)), Integer)
                                Dim nx2 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMax.X - m_SolidPolygonsBoundsMin.X) / m_SolidPolygonsBoundsSize.X)), Integer)

                                For ny = ny1 To ny2
                                    For nx = nx1 To nx2
                                        m_SolidPolygonCell(ny, nx).Count += 1
                                    Next
                                Next
                            End With
                        Next

                        For ny = 0 To CurveTrap.CellRows - 1
                            For nx = 0 To CurveTrap.CellCols - 1
                                ReDim m_SolidPolygonCell(ny, nx).Index(m_SolidPolygonCell(ny, nx).Count - 1)
                                m_SolidPolygonCell(ny, nx).Count = 0
                            Next
                        Next

                        For i = 0 To m_SolidPolygonCount - 1
                            With m_SolidPolygon(i)
                                Dim ny1 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMin.Y - m_SolidPolygonsBoundsMin.Y) / m_SolidPolygonsBoundsSize.Y)), Integer)
                                Dim ny2 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMax.Y - m_SolidPolygonsBoundsMin.Y) / m_SolidPolygonsBoundsSize.Y)), Integer)
                                Dim nx1 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMin.X - m_SolidPolygonsBoundsMin.X) / m_SolidPolygonsBoundsSize.X)), Integer)
                                Dim nx2 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMax.X - m_SolidPolygonsBoundsMin.X) / m_SolidPolygonsBoundsSize.X)), Integer)

                                For ny = ny1 To ny2
                                    For nx = nx1 To nx2
                                        m_SolidPolygonCell(ny, nx).Index(m_SolidPolygonCell(ny, nx).Count) = i
                                        m_SolidPolygonCell(ny, nx).Count += 1
                                    Next
                                Next
                            End With
                        Next
                    End If
                End If
            End If

            ' Lines only need sorting, since they are unbounded and always scanned.
            m_LineCount = m_LineArray.Count
            If m_LineCount <> 0 Then
                If sortLevels Then
                    m_LineArray.Sort()
                End If

                ReDim m_Line(m_LineCount - 1)
                Array.Copy(m_LineArray.ToArray(), m_Line, m_LineCount)
            End If

            m_SegmentCount = m_SegmentArray.Count
            ' Segment boxes were padded in AddSegment, so only the union and the grid are built
            ' here.
            m_OptimizingSegments = (m_SegmentCount > 8)
            If m_SegmentCount <> 0 Then
                Dim i As Integer

                If sortLevels Then
                    m_SegmentArray.Sort()
                End If

                ReDim m_Segment(m_SegmentCount - 1)
                Array.Copy(m_SegmentArray.ToArray(), m_Segment, m_SegmentCount)

                If m_Optimize Then
                    m_SegmentsBoundsMin.X = Single.MaxValue
                    m_SegmentsBoundsMin.Y = Single.MaxValue

                    m_SegmentsBoundsMax.X = Single.MinValue
                    m_SegmentsBoundsMax.Y = Single.MinValue

                    For i = 0 To m_SegmentCount - 1
                        With m_Segment(i)
                            If .BoundsMin.X < m_SegmentsBoundsMin.X Then m_SegmentsBoundsMin.X = .BoundsMin.X
                            If .BoundsMax.X > m_SegmentsBoundsMax.X Then m_SegmentsBoundsMax.X = .BoundsMax.X
                            If .BoundsMin.Y < m_SegmentsBoundsMin.Y Then m_SegmentsBoundsMin.Y = .BoundsMin.Y
                            If .BoundsMax.Y > m_SegmentsBoundsMax.Y Then m_SegmentsBoundsMax.Y = .BoundsMax.Y
                        End With
                    Next

                    m_SegmentsBoundsSize.X = m_SegmentsBoundsMax.X - m_SegmentsBoundsMin.X
                    m_SegmentsBoundsSize.Y = m_SegmentsBoundsMax.Y - m_SegmentsBoundsMin.Y

                    If m_OptimizingSegments Then
                        Dim ny, nx As Integer

                        m_SegmentCell = New SegmentCellInfo(49, 49) {}

                        For i = 0 To m_SegmentCount - 1
                            With m_Segment(i)
                                Dim ny1 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMin.Y - m_SegmentsBoundsMin.Y) / m_SegmentsBoundsSize.Y)), Integer)
                                Dim ny2 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMax.Y - m_SegmentsBoundsMin.Y) / m_SegmentsBoundsSize.Y)), Integer)
                                Dim nx1 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMin.X - m_SegmentsBoundsMin.X) / m_SegmentsBoundsSize.X)), Integer)
                                Dim nx2 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMax.X - m_SegmentsBoundsMin.X) / m_SegmentsBoundsSize.X)), Integer)

                                For ny = ny1 To ny2
                                    For nx = nx1 To nx2
                                        m_SegmentCell(ny, nx).Count += 1
                                    Next
                                Next
                            End With
                        Next

                        For ny = 0 To CurveTrap.CellRows - 1
                            For nx = 0 To CurveTrap.CellCols - 1
                                ReDim m_SegmentCell(ny, nx).Index(m_SegmentCell(ny, nx).Count - 1)
                                m_SegmentCell(ny, nx).Count = 0
                            Next
                        Next

                        For i = 0 To m_SegmentCount - 1
                            With m_Segment(i)
                                Dim ny1 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMin.Y - m_SegmentsBoundsMin.Y) / m_SegmentsBoundsSize.Y)), Integer)
                                Dim ny2 As Integer = CType(Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (.BoundsMax.Y - m_SegmentsBoundsMin.Y) / m_SegmentsBoundsSize.Y)), Integer)
                                Dim nx1 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMin.X - m_SegmentsBoundsMin.X) / m_SegmentsBoundsSize.X)), Integer)
                                Dim nx2 As Integer = CType(Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (.BoundsMax.X - m_SegmentsBoundsMin.X) / m_SegmentsBoundsSize.X)), Integer)

                                For ny = ny1 To ny2
                                    For nx = nx1 To nx2
                                        m_SegmentCell(ny, nx).Index(m_SegmentCell(ny, nx).Count) = i
                                        m_SegmentCell(ny, nx).Count += 1
                                    Next
                                Next
                            End With
                        Next
                    End If
                End If
            End If

            ' Without optimization the running minimum is not capped at 1.01, and the alert flags
            ' layered levels in that mode.
            If Not m_Optimize Then
                If sortLevels Then
                    DebugOutput.Alert("WARNING: CurveTrap levels are incompatible with current usage.")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Debug report over the circles in the build list: the box enclosing their bounds, and the
        ''' circle whose centre is nearest the origin. With no circles it prints the Single extremes
        ''' and zeros.
        ''' </summary>
        Public Sub PrintCircleStatistics()
            Dim shapeCount As Integer = m_ShapeArray.Count
            Dim i As Integer
            Dim shape As ShapeInfo
            Dim minX As Double = Single.MaxValue
            Dim maxX As Double = Single.MinValue
            Dim minY As Double = Single.MaxValue
            Dim maxY As Double = Single.MinValue
            Dim originRadiusSquared As Double = Single.MaxValue
            Dim originY As Double
            Dim originX As Double
            Dim originR As Double

            For i = 0 To shapeCount - 1
                shape = CType(m_ShapeArray(i), ShapeInfo)

                With shape
                    If .Type = ShapeType.Circle Then
                        Dim radiusSquared As Double

                        If .BoundsMin.X < minX Then minX = .BoundsMin.X
                        If .BoundsMax.X > maxX Then maxX = .BoundsMax.X
                        If .BoundsMin.Y < minY Then minY = .BoundsMin.Y
                        If .BoundsMax.Y > maxY Then maxY = .BoundsMax.Y

                        ' Squared centre distance; only a circle strictly nearer than the current
                        ' one replaces it.
                        radiusSquared = .X * .X + .Y * .Y
                        If radiusSquared < originRadiusSquared Then
                            originRadiusSquared = radiusSquared
                            originX = .X
                            originY = .Y
                            originR = .R
                        End If
                    End If
                End With
            Next

            DebugOutput.Show("Minimum rectangle enclosing all circles:", False)
            DebugOutput.Show("  x min = " & minX.ToString, False)
            DebugOutput.Show("  x max = " & maxX.ToString, False)
            DebugOutput.Show("  y min = " & minY.ToString, False)
            DebugOutput.Show("  y max = " & maxY.ToString, False)

            DebugOutput.Show("", False)

            DebugOutput.Show("Circle closest to origin:", False)
            DebugOutput.Show("  x = " & originX.ToString, False)
            DebugOutput.Show("  y = " & originY.ToString, False)
            DebugOutput.Show("  r = " & originR.ToString, False)
        End Sub

        ''' <summary>
        ''' Convenience form. The angle comes back in radians, within about [-π, π], by scaling the
        ''' Short angle by 2π / 65534; for example, 16384 gives about 1.5709.
        ''' </summary>
        Public Sub Apply(ByVal z As ComplexNumber, ByRef value As Double, ByRef angle As Double, ByRef index As Double, ByRef delta As Double)
            Dim p As SamplePoint
            Apply(z, p)
            value = p.TrapValue
            angle = p.TrapAngle * (m_2Pi / 65534)
            index = p.TrapIndex
            delta = p.TrapDelta
        End Sub

        ''' <summary>
        ''' Finds the best trap for one point across all kinds, in a fixed order: Hyper curves,
        ''' other curves, segments, polygons, shapes, then lines. A later candidate replaces the
        ''' best when it has the same level and a smaller value, or a different level and the point
        ''' inside its band. The result goes into p.
        ''' </summary>
        Public Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint)
            Dim Min As MinimumTrapInfo
            Dim x As Double = z.R
            Dim y As Double = z.I
            Dim trapScale As Double = 1

            ' NaN input yields a NaN trap value and zero angle, index and delta.
            If Double.IsNaN(x) OrElse Double.IsNaN(y) Then
                With p
                    .TrapValue = Single.NaN
                    .TrapAngle = 0
                    .TrapIndex = 0
                    .TrapDelta = 0
                End With
                Exit Sub
            End If

            With Min
                .Type = CurveTypes.None
                .Value = Single.MaxValue
                ' The search starts at the lowest level, so any primitive at that level competes
                ' on distance alone.
                .Level = m_MinLevel
                .Trapped = False
            End With

            If m_ScaleTrapValue Then
                Dim tx As Double, ty As Double

                tx = x - Center.Data.R : ty = y - Center.Data.I
                ' Trap widths grow with distance from Center, floored at 0.01. A point 3 units
                ' away with LineWidth 0.025 is trapped within 0.075.
                trapScale = Math.Sqrt((tx * tx) + (ty * ty))
                If trapScale < 0.01 Then trapScale = 0.01
            End If

            Dim l As Double, inside As Boolean, uside As Boolean, d As Double, d0 As Double, d1 As Double, d2 As Double, dside As Integer
            Dim r As Double, phi As Double

            'Hyper line caps
            If m_HyperFound Then
                ' Hyper pass: finds each edge's squared distance to the point, then scores each
                ' pair of adjacent edges by the product of the two distances.
                Dim c As CurveInfo, t As Integer, i As Integer, n As Integer, u As Integer, c0 As PointInfo(), f, g, h As Double

                For i = 0 To m_CurveCount - 1
                    c = m_Curve(i)
                    If c.CornerStyle = CornerStyles.Hyper Then
                        ' A trapped result on a higher level hides everything beneath it.
                        If c.Level < Min.Level AndAlso Min.Trapped Then
                            Continue For
                        End If

                        l = c.LineWidth * trapScale

                        n = c.Count - 1
                        c0 = c.Points

                        ' Writes Distance and Side into the curve's own points; they are rewritten
                        ' on every call.
                        For t = 0 To n
                            With c0(t)
                                h = x - .X
                                g = y - .Y
                                ' Rotates the offset into the edge frame: h runs along the edge
                                ' from its start, g across it.
                                f = (h * .CosAng) + (g * .SinAng)
                                g = (g * .CosAng) - (h * .SinAng)
                                h = f
                                ' Before the start, the distance is to the start vertex and the
                                ' side is the opposite of SideOfPrev.
                                If h < 0 Then
                                    .Distance = (h * h) + (g * g)
                                    .Side = -.SideOfPrev
                                Else
                                    If h > .R Then
                                        h -= .R
                                        .Distance = (h * h) + (g * g)
                                        .Side = -.SideOfNext
                                    Else
                                        ' Alongside the edge, the perpendicular distance is used;
                                        ' g negative gives side +1 and g positive gives -1.
                                        .Distance = (g * g)
                                        If g < 0 Then
                                            .Side = 1
                                        Else
                                            .Side = -1
                                        End If
                                    End If
                                End If
                            End With
                        Next

                        Dim mind As Double = Double.MaxValue
                        Dim mint As Integer = 0
                        For t = 0 To n
                            ' Pairs wrap, so the last edge pairs with the first.
                            If t = n Then
                                u = 0
                            Else
                                u = t + 1
                            End If
                            ' Product of the squared distances. It vanishes on either edge and
                            ' shrinks fastest near the joint of the two.
                            d1 = c0(t).Distance * c0(u).Distance
                            If d1 < mind Then
                                mind = d1
                                ' The side and the reported delta come from whichever of the two
                                ' edges is nearer.
                                If c0(t).Distance < c0(u).Distance Then
                                    dside = c0(t).Side
                                    mint = t
                                Else
                                    dside = c0(u).Side
                                    mint = u
                                End If
                            End If
                        Next
                        ' Square root of the product, divided once by the width. Distances 0.02
                        ' and 0.5 with width 0.025 give 0.01 / 0.025 = 0.4.
                        d1 = Math.Sqrt(mind) / l

                        inside = (d1 <= 1)

                        ' At the same level the values are compared; at another level the curve
                        ' wins only when the point is inside.
                        If c.Level = Min.Level Then uside = (d1 < Min.Value) Else uside = inside
                        If uside Then
                            'Save minimum trap information
                            Min.CurveIndex = i
                            Min.KnotIndex = c.KnotIndex
                            Min.Value = d1
                            Min.Trapped = inside
                            Min.Side = dside
                            Min.Level = c.Level
                            Min.Index = c.Index
                            Min.Delta = c.Delta
                            Min.Type = CurveTypes.Curve

                            ' Delta -1 reports the index of the nearer edge.
                            If Min.Delta = -1 Then
                                Min.Delta = CType(mint, Short)
                            End If
                        End If
                    End If
                Next
            End If

            If m_Optimize Then
                ' From here on, nothing farther than 1.01 can be recorded at the starting level.
                ' That is what lets the box tests below skip primitives whose band cannot reach
                ' the point.
                Min.Value = Math.Min(Min.Value, 1.01)
            End If

            ' Ordinary curve pass, skipped when every curve is Hyper.
            If m_CurveCount <> m_HyperFound Then
                If m_Optimize Then
                    ' Outside the union of curve boxes no curve can trap the point, so the pass
                    ' jumps straight to segments.
                    If x < m_CurvesBoundsMin.X Then GoTo outsideCurveOptimizerTrap
                    If x > m_CurvesBoundsMax.X Then GoTo outsideCurveOptimizerTrap
                    If y < m_CurvesBoundsMin.Y Then GoTo outsideCurveOptimizerTrap
                    If y > m_CurvesBoundsMax.Y Then GoTo outsideCurveOptimizerTrap
                End If

                Dim c As CurveInfo, t As Integer, i As Integer, n As Integer, nc As Integer, u As Integer, c0 As PointInfo(), m0 As Integer(), a0 As Double, a1 As Double

                For i = 0 To m_CurveCount - 1
                    c = m_Curve(i)
                    If c.CornerStyle <> CornerStyles.Hyper Then
                        If c.Level < Min.Level AndAlso Min.Trapped Then
                            Continue For
                        End If

                        ' m0 stays Nothing unless a cell list is used.
                        m0 = Nothing

                        nc = c.Count
                        n = nc - 1

                        If m_Optimize Then
                            If x < c.BoundsMin.X Then Continue For
                            If x > c.BoundsMax.X Then Continue For
                            If y < c.BoundsMin.Y Then Continue For
                            If y > c.BoundsMax.Y Then Continue For
                            ' With a grid, only the edges listed in the point's cell are tested.
                            If c.OptimizingPoints Then
                                Dim ny As Integer = CType(Math.Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (y - c.BoundsMin.Y) / c.BoundsSize.Y)), Integer)
                                Dim nx As Integer = CType(Math.Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (x - c.BoundsMin.X) / c.BoundsSize.X)), Integer)
                                nc = c.Cell(ny, nx).Count
                                m0 = c.Cell(ny, nx).Index
                            End If
                        End If

                        ' Band half-width for this curve at this point.
                        l = c.LineWidth * trapScale

                        c0 = c.Points

                        If c.Closed Then
                            Dim k As KnotInfo = Nothing
                            ' Knot curves consult the over/under bits when the best result so far
                            ' comes from the same knot.
                            If c.KnotIndex <> -1 Then
                                k = m_Knot(c.KnotIndex)
                            End If

                            For t = 0 To nc - 1
                                If m_Optimize AndAlso c.OptimizingPoints Then
                                    u = m0(t)
                                Else
                                    u = t
                                End If

                                ' Exact test against the edge's own padded box.
                                If m_Optimize AndAlso c.OptimizingPoints Then
                                    If x < c0(u).BoundsMin.X Then Continue For
                                    If x > c0(u).BoundsMax.X Then Continue For
                                    If y < c0(u).BoundsMin.Y Then Continue For
                                    If y > c0(u).BoundsMax.Y Then Continue For
                                End If

                                ' True when the current best is an edge of the same knot, in which
                                ' case distance alone does not decide.
                                Dim keyPointIsOverlay As Boolean = (Min.Type = CurveTypes.Curve AndAlso c.KnotIndex <> -1 AndAlso c.KnotIndex = Min.KnotIndex)

                                'Search for minimum first order distance
                                d = (x * c0(u).A) + (y * c0(u).B) + c0(u).C
                                If d < 0 Then d = -d
                                d /= l
                                ' The perpendicular distance to the edge's line never exceeds the
                                ' final distance. An edge that cannot beat the current value at
                                ' this level or a lower one is therefore skipped early. Knot edges
                                ' still go on, so the overlay bits can decide.
                                If c.Level <= Min.Level AndAlso Not (d < Min.Value) AndAlso Not keyPointIsOverlay Then
                                    Continue For
                                End If

                                ' Offset from the edge start, rotated below into the edge frame:
                                ' a0 along the edge, a1 across it.
                                a0 = x - c0(u).X
                                a1 = y - c0(u).Y

                                d0 = (a0 * c0(u).CosAng) + (a1 * c0(u).SinAng)
                                a1 = (a1 * c0(u).CosAng) - (a0 * c0(u).SinAng)
                                a0 = d0

                                ' dside is +1 on the negative side of the edge's line and -1 on
                                ' the positive side.
                                If a1 < 0 Then dside = 1 Else dside = -1
                                If a0 < 0 Then
                                    ' If the point lies before the start, on the side given by
                                    ' SideOfPrev, this edge skips it and the previous edge handles
                                    ' it.
                                    If dside = c0(u).SideOfPrev Then Continue For

                                    d1 = (x * c0(u).PrevA) + (y * c0(u).PrevB) + c0(u).PrevC
                                    If d1 < 0 Then d1 = -d1
                                    d1 /= l

                                    ' On the other side, this edge keeps the point only if its own
                                    ' line distance is at least the previous line's. The larger of
                                    ' the two line distances wins, which traces a mitred corner
                                    ' for the Sharp style.
                                    If d1 > d + m_Eps Then Continue For

                                    ' Round corners measure straight to the vertex instead.
                                    If c.CornerStyle = CornerStyles.Round Then
                                        d = Math.Sqrt((a0 * a0) + (a1 * a1)) / l
                                    End If
                                Else
                                    ' Past the far end, the same handling applies against the next
                                    ' edge.
                                    If a0 > c0(u).R Then
                                        If dside = c0(u).SideOfNext Then Continue For

                                        d1 = (x * c0(u).NextA) + (y * c0(u).NextB) + c0(u).NextC
                                        If d1 < 0 Then d1 = -d1
                                        d1 /= l
                                        If d1 > d + m_Eps Then Continue For

                                        If c.CornerStyle = CornerStyles.Round Then
                                            d1 = a0 - c0(u).R
                                            d = Math.Sqrt((d1 * d1) + (a1 * a1)) / l
                                        End If
                                    End If
                                End If

                                ' Within one band width of the centreline.
                                inside = (d <= 1)

                                If c.Level = Min.Level Then
                                    uside = (d < Min.Value)
                                    If keyPointIsOverlay Then
                                        If inside AndAlso Min.Trapped Then
                                            ' Both edges trap the point. Bit (this edge, best
                                            ' edge) puts this edge on top; otherwise bit (best
                                            ' edge, this edge) keeps the best; with neither bit
                                            ' set, the distance comparison stands.
                                            If k.GetBit(u + c.KnotCurveOffset, Min.PointIndex + Min.KnotCurveOffset) Then
                                                uside = True
                                            Else
                                                If k.GetBit(Min.PointIndex + Min.KnotCurveOffset, u + c.KnotCurveOffset) Then
                                                    uside = False
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    uside = inside
                                End If
                                ' Records everything the angle and knot logic need later.
                                If uside Then
                                    'Save minimum trap information
                                    Min.CurveIndex = i
                                    Min.Xt = a0
                                    Min.Yt = a1
                                    Min.PointIndex = u
                                    Min.KnotIndex = c.KnotIndex
                                    Min.KnotCurveOffset = c.KnotCurveOffset
                                    Min.Value = d
                                    Min.Trapped = inside
                                    Min.Side = dside
                                    Min.Level = c.Level
                                    Min.Index = c.Index
                                    Min.Delta = c.Delta
                                    Min.Type = CurveTypes.Curve

                                    If Min.Delta = -1 Then
                                        Min.Delta = CType(u, Short)
                                    End If
                                End If
                            Next
                        Else
                            ' Open curve: the same tests, but the ends get round caps and the
                            ' closing edge is ignored.
                            For t = 0 To nc - 1
                                If m_Optimize AndAlso c.OptimizingPoints Then
                                    u = m0(t)
                                Else
                                    u = t
                                End If

                                ' The last vertex's edge is the closing edge, which an open curve
                                ' does not have.
                                If u <> n Then
                                    If m_Optimize AndAlso c.OptimizingPoints Then
                                        If x < c0(u).BoundsMin.X Then Continue For
                                        If x > c0(u).BoundsMax.X Then Continue For
                                        If y < c0(u).BoundsMin.Y Then Continue For
                                        If y > c0(u).BoundsMax.Y Then Continue For
                                    End If

                                    'Search for minimum first order distance  
                                    d = (x * c0(u).A) + (y * c0(u).B) + c0(u).C
                                    If d < 0 Then d = -d
                                    d /= l
                                    ' No knot handling here, because knot curves are always
                                    ' closed.
                                    If c.Level <= Min.Level AndAlso Not (d < Min.Value) Then
                                        Continue For
                                    End If

                                    a0 = x - c0(u).X
                                    a1 = y - c0(u).Y

                                    d0 = (a0 * c0(u).CosAng) + (a1 * c0(u).SinAng)
                                    a1 = (a1 * c0(u).CosAng) - (a0 * c0(u).SinAng)
                                    a0 = d0

                                    If a1 < 0 Then dside = 1 Else dside = -1
                                    If a0 < 0 Then
                                        ' Before the first edge, the distance is to the start
                                        ' point, giving a round cap.
                                        If u = 0 Then
                                            d = Math.Sqrt((a0 * a0) + (a1 * a1)) / l
                                        Else
                                            If dside = c0(u).SideOfPrev Then Continue For

                                            d1 = (x * c0(u).PrevA) + (y * c0(u).PrevB) + c0(u).PrevC
                                            If d1 < 0 Then d1 = -d1
                                            d1 /= l

                                            If d1 > d + m_Eps Then Continue For

                                            ' Interior joints of open curves are always round.
                                            d = Math.Sqrt((a0 * a0) + (a1 * a1)) / l
                                        End If
                                    Else
                                        If a0 > c0(u).R Then
                                            ' Past the end of the last edge, the distance is to
                                            ' the end point.
                                            If u = n - 1 Then
                                                d1 = a0 - c0(u).R
                                                d = Math.Sqrt((d1 * d1) + (a1 * a1)) / l
                                            Else
                                                If dside = c0(u).SideOfNext Then Continue For

                                                d1 = (x * c0(u).NextA) + (y * c0(u).NextB) + c0(u).NextC
                                                If d1 < 0 Then d1 = -d1
                                                d1 /= l

                                                If d1 > d + m_Eps Then Continue For

                                                d1 = a0 - c0(u).R
                                                d = Math.Sqrt((d1 * d1) + (a1 * a1)) / l
                                            End If
                                        End If
                                    End If

                                    inside = (d <= 1)

                                    If c.Level = Min.Level Then uside = (d < Min.Value) Else uside = inside
                                    If uside Then
                                        'Save minimum trap information
                                        Min.CurveIndex = i
                                        Min.Xt = a0
                                        Min.Yt = a1
                                        Min.PointIndex = u
                                        Min.KnotIndex = c.KnotIndex
                                        Min.KnotCurveOffset = c.KnotCurveOffset
                                        Min.Value = d
                                        Min.Trapped = inside
                                        Min.Side = dside
                                        Min.Level = c.Level
                                        Min.Index = c.Index
                                        Min.Delta = c.Delta
                                        Min.Type = CurveTypes.Curve

                                        If Min.Delta = -1 Then
                                            Min.Delta = CType(u, Short)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
' Target of the curve early exit; the segment search follows.
outsideCurveOptimizerTrap:
            'Find distance to nearest segment
            If m_SegmentCount Then
                Dim t As Integer, i As Integer, n As Integer, m0 As Integer(), s As SegmentInfo

                n = m_SegmentCount
                m0 = Nothing

                ' Points outside the segment union skip every segment. With a grid, only the
                ' segments in the point's cell are tried.
                If m_Optimize Then
                    If x < m_SegmentsBoundsMin.X Then GoTo outsideSegmentOptimizerTrap
                    If x > m_SegmentsBoundsMax.X Then GoTo outsideSegmentOptimizerTrap
                    If y < m_SegmentsBoundsMin.Y Then GoTo outsideSegmentOptimizerTrap
                    If y > m_SegmentsBoundsMax.Y Then GoTo outsideSegmentOptimizerTrap

                    If m_OptimizingSegments Then
                        Dim ny As Integer = CType(Math.Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (y - m_SegmentsBoundsMin.Y) / m_SegmentsBoundsSize.Y)), Integer)
                        Dim nx As Integer = CType(Math.Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (x - m_SegmentsBoundsMin.X) / m_SegmentsBoundsSize.X)), Integer)
                        n = m_SegmentCell(ny, nx).Count
                        m0 = m_SegmentCell(ny, nx).Index
                    End If
                End If

                For t = 0 To n - 1
                    If m_Optimize AndAlso m_OptimizingSegments Then
                        i = m0(t)
                    Else
                        i = t
                    End If

                    s = m_Segment(i)
                    ' Same rule: a trapped result on a higher level hides lower segments.
                    If s.Level < Min.Level AndAlso Min.Trapped Then
                        Continue For
                    End If

                    l = s.LineWidth * trapScale

                    ' Segments above the current level need only the box test; they win later only
                    ' if the point is inside.
                    If s.Level > Min.Level Then
                        uside = (Not (m_Optimize) OrElse x >= s.BoundsMin.X AndAlso x <= s.BoundsMax.X AndAlso y >= s.BoundsMin.Y AndAlso y <= s.BoundsMax.Y)
                    Else
                        ' At this level or lower, the perpendicular line distance is a lower bound
                        ' and rejects segments that cannot beat the current value.
                        uside = (Not (m_Optimize) OrElse x >= s.BoundsMin.X AndAlso x <= s.BoundsMax.X AndAlso y >= s.BoundsMin.Y AndAlso y <= s.BoundsMax.Y)
                        If uside Then
                            'Search for minimum first order distance
                            d = (x * s.A) + (y * s.B) + s.C
                            If d < 0 Then d = -d
                            d /= l

                            uside = (d < Min.Value)
                        End If
                    End If

                    If uside Then
                        d0 = x - s.X0
                        d1 = y - s.Y0

                        ' d0 runs along the segment from X0, d1 across it.
                        d = (d0 * s.CosAng) + (d1 * s.SinAng)
                        d1 = (d1 * s.CosAng) - (d0 * s.SinAng)
                        d0 = d

                        If d1 < 0 Then dside = 1 Else dside = -1
                        ' Before the start: round cap at p0.
                        If d0 < 0 Then
                            d = Math.Sqrt((d0 * d0) + (d1 * d1)) / l
                        Else
                            ' Past the end: round cap at p1.
                            If d0 > s.R Then
                                d2 = d0 - s.R
                                d = Math.Sqrt((d2 * d2) + (d1 * d1)) / l
                            Else
                                ' Alongside: perpendicular distance.
                                d = d1
                                If d < 0 Then d = -d
                                d /= l
                            End If
                        End If

                        inside = (d <= 1)

                        If s.Level = Min.Level Then uside = (d < Min.Value) Else uside = inside
                        If uside Then
                            'Save minimum trap information
                            Min.CurveIndex = i
                            ' Rate keeps the unclamped position along the segment, for the
                            ' alternate angle.
                            Min.Rate = d0
                            Min.Value = d
                            Min.Trapped = inside
                            Min.Side = dside
                            Min.Level = s.Level
                            Min.Index = s.Index
                            Min.Delta = s.Delta
                            Min.Type = CurveTypes.Segment
                        End If
                    End If
                Next
            End If

' Target of the segment early exit; the polygon search follows.
outsideSegmentOptimizerTrap:
            'Find distance to nearest solid polygon
            If m_SolidPolygonCount Then
                Dim t As Integer, i As Integer, n As Integer, c As Integer, e As Integer, c0 As PointInfo(), m0 As Integer(), poly As SolidPolygonInfo, u As PointInfo, f, g, h As Double

                n = m_SolidPolygonCount
                m0 = Nothing

                ' Same union and cell filtering as for segments.
                If m_Optimize Then
                    If x < m_SolidPolygonsBoundsMin.X Then GoTo outsideSolidPolygonOptimizerTrap
                    If x > m_SolidPolygonsBoundsMax.X Then GoTo outsideSolidPolygonOptimizerTrap
                    If y < m_SolidPolygonsBoundsMin.Y Then GoTo outsideSolidPolygonOptimizerTrap
                    If y > m_SolidPolygonsBoundsMax.Y Then GoTo outsideSolidPolygonOptimizerTrap

                    If m_OptimizingSolidPolygons Then
                        Dim ny As Integer = CType(Math.Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (y - m_SolidPolygonsBoundsMin.Y) / m_SolidPolygonsBoundsSize.Y)), Integer)
                        Dim nx As Integer = CType(Math.Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (x - m_SolidPolygonsBoundsMin.X) / m_SolidPolygonsBoundsSize.X)), Integer)
                        n = m_SolidPolygonCell(ny, nx).Count
                        m0 = m_SolidPolygonCell(ny, nx).Index
                    End If
                End If

                For t = 0 To n - 1
                    If m_Optimize AndAlso m_OptimizingSolidPolygons Then
                        i = m0(t)
                    Else
                        i = t
                    End If

                    poly = m_SolidPolygon(i)
                    If poly.Level < Min.Level AndAlso Min.Trapped Then
                        Continue For
                    End If

                    c = poly.Count
                    c0 = poly.Points

                    If m_Optimize Then
                        If x < poly.BoundsMin.X Then Continue For
                        If x > poly.BoundsMax.X Then Continue For
                        If y < poly.BoundsMin.Y Then Continue For
                        If y > poly.BoundsMax.Y Then Continue For
                    End If

                    'Search for smallest distance to edge of polygon
                    inside = IsInsidePolygon(c0, c, x, y)

                    ' Squared distance to the nearest edge, using the same neighbour rules as
                    ' curves but with round corners.
                    d = Double.MaxValue
                    For e = 0 To c - 1
                        u = c0(e)
                        f = x - u.X
                        g = y - u.Y
                        h = (f * u.CosAng) + (g * u.SinAng)
                        g = (g * u.CosAng) - (f * u.SinAng)
                        f = h
                        ' Same side convention as for curves.
                        If g < 0 Then dside = 1 Else dside = -1

                        d1 = (g * g)
                        If f < 0 Then
                            ' Before an edge's start, on the previous edge's side, or farther from
                            ' the previous edge's line than from this edge's line, the point is
                            ' left to the previous edge. Otherwise the distance is to the vertex.
                            If dside = u.SideOfPrev Then Continue For

                            d2 = (x * u.PrevA) + (y * u.PrevB) + u.PrevC
                            d2 *= d2
                            ' Compares squared distances, with the same m_Eps tolerance.
                            If d2 > d1 + m_Eps Then Continue For
                            d1 = (f * f) + (g * g)
                        Else
                            If f > u.R Then
                                If dside = u.SideOfNext Then Continue For

                                d2 = (x * u.NextA) + (y * u.NextB) + u.NextC
                                d2 *= d2
                                If d2 > d1 + m_Eps Then Continue For
                                d2 = f - u.R
                                d1 = (d2 * d2) + (g * g)
                            End If
                        End If

                        If d1 < d Then d = d1
                    Next
                    ' Distance from the outline in border widths: with border 0.1, a point 0.03
                    ' away gives 0.3.
                    d = Math.Sqrt(d) / poly.Border

                    ' Inside maps to 1 - d, floored at 0 beyond one border width: depth 0.03 gives
                    ' 0.7 and the outline itself gives 1. Outside maps to 1 + d, so a point 0.03
                    ' outside gives 1.3.
                    If inside Then
                        If d > 1 Then
                            d1 = 0
                        Else
                            d1 = 1 - d
                        End If
                    Else
                        d1 = 1 + d
                    End If

                    ' A polygon counts as trapping the point anywhere inside it, not just within
                    ' the border.
                    If poly.Level = Min.Level Then uside = (d1 < Min.Value) Else uside = inside
                    If uside Then
                        'Save minimum trap information
                        Min.CurveIndex = i
                        Min.Value = d1
                        Min.Trapped = inside
                        ' Polygon values are never negated.
                        Min.Side = 1
                        Min.Level = poly.Level
                        Min.Index = poly.Index
                        Min.Delta = poly.Delta
                        Min.Type = CurveTypes.SolidPolygon
                    End If
                Next
            End If
outsideSolidPolygonOptimizerTrap:
            'Find distance to nearest shape
            If m_ShapeCount Then
                Dim t As Integer, i As Integer, u As ShapeInfo
                Dim tx, ty, x1, x2, x3, y1, y2, y3 As Double

                Dim n As Integer = m_ShapeCount
                Dim m0 As Integer() = Nothing

                ' Same union and cell filtering, for shapes.
                If m_Optimize Then
                    If x < m_ShapesBoundsMin.X Then GoTo outsideShapeOptimizerTrap
                    If x > m_ShapesBoundsMax.X Then GoTo outsideShapeOptimizerTrap
                    If y < m_ShapesBoundsMin.Y Then GoTo outsideShapeOptimizerTrap
                    If y > m_ShapesBoundsMax.Y Then GoTo outsideShapeOptimizerTrap

                    If m_OptimizingShapes Then
                        Dim ny As Integer = CType(Math.Min(CurveTrap.CellRows - 1, Int(CurveTrap.CellRows * (y - m_ShapesBoundsMin.Y) / m_ShapesBoundsSize.Y)), Integer)
                        Dim nx As Integer = CType(Math.Min(CurveTrap.CellCols - 1, Int(CurveTrap.CellCols * (x - m_ShapesBoundsMin.X) / m_ShapesBoundsSize.X)), Integer)
                        n = m_ShapeCell(ny, nx).Count
                        m0 = m_ShapeCell(ny, nx).Index
                    End If
                End If

                For t = 0 To n - 1
                    If m_Optimize AndAlso m_OptimizingShapes Then
                        i = m0(t)
                    Else
                        i = t
                    End If

                    u = m_Shape(i)
                    If u.Level < Min.Level AndAlso Min.Trapped Then
                        Continue For
                    End If

                    If m_Optimize Then
                        If x < u.BoundsMin.X Then Continue For
                        If x > u.BoundsMax.X Then Continue For
                        If y < u.BoundsMin.Y Then Continue For
                        If y > u.BoundsMax.Y Then Continue For
                    End If

                    ' Offset from the shape centre.
                    d = x - u.X
                    d1 = y - u.Y

                    ' Rotates by -Angle into the shape's own frame.
                    If u.Angle <> 0 Then
                        d0 = (d * u.CosAng) + (d1 * u.SinAng)
                        d1 = (d1 * u.CosAng) - (d * u.SinAng)
                        d = d0
                    End If

                    ' Polar radius and angle are needed only for types after Circle.
                    If u.Type > CurveTrap.ShapeType.Circle Then
                        r = Math.Sqrt((d * d) + (d1 * d1))
                        phi = Math.Atan2(d1, d)
                    End If

                    ' Same gauge formulas as ShapeValue, applied to the local offset.
                    Select Case u.Type
                        Case ShapeType.TriangleA
                            ty = d * CurveTrap.m_Sqrt3
                            y1 = d1 - ty
                            y2 = d1 + ty
                            y3 = (-2) * d1

                            d = Math.Max(Math.Max(y1, y2), y3)
                        Case ShapeType.TriangleB
                            tx = d1 * m_Sqrt3
                            x1 = d - tx
                            x2 = d + tx
                            x3 = (-2) * d

                            d = Math.Max(Math.Max(x1, x2), x3)
                        Case ShapeType.TriangleC
                            ty = d * m_Sqrt3
                            y1 = (-d1) - ty
                            y2 = (-d1) + ty
                            y3 = 2 * d1

                            d = Math.Max(Math.Max(y1, y2), y3)
                        Case ShapeType.TriangleD
                            tx = d1 * m_Sqrt3
                            x1 = (-d) - tx
                            x2 = (-d) + tx
                            x3 = 2 * d

                            d = Math.Max(Math.Max(x1, x2), x3)
                        Case ShapeType.Square
                            d = (Math.Abs(d + d1) + Math.Abs(d - d1)) * 0.5
                        Case ShapeType.Diamond
                            d = (Math.Abs(d) + Math.Abs(d1))
                        Case ShapeType.HexagonA
                            ty = d1 * CurveTrap.m_Sqrt3
                            d = (2 * Math.Abs(d) + Math.Abs(d - ty) + Math.Abs(d + ty)) / (2 * m_Sqrt3)
                        Case ShapeType.HexagonB
                            tx = d * m_Sqrt3
                            d = (2 * Math.Abs(d1) + Math.Abs(d1 - tx) + Math.Abs(d1 + tx)) / (2 * m_Sqrt3)
                        Case ShapeType.OctagonA
                            d0 = d * CurveTrap.m_CosPiOver8 - d1 * CurveTrap.m_SinPiOver8
                            d1 = d1 * CurveTrap.m_CosPiOver8 + d * CurveTrap.m_SinPiOver8
                            d = d0

                            d = (2 * (Math.Abs(d) + Math.Abs(d1)) + CurveTrap.m_Sqrt2 * (Math.Abs(d + d1) + Math.Abs(d - d1))) / (2 + 2 * CurveTrap.m_Sqrt2)
                        Case ShapeType.OctagonB
                            d = (2 * (Math.Abs(d) + Math.Abs(d1)) + CurveTrap.m_Sqrt2 * (Math.Abs(d + d1) + Math.Abs(d - d1))) / (2 + 2 * CurveTrap.m_Sqrt2)
                        Case ShapeType.Circle
                            d = Math.Sqrt((d * d) + (d1 * d1))
                        Case ShapeType.Star3A
                            d = (r * (1 + Math.Abs(Math.Cos(1.5 * phi))))
                        Case ShapeType.Star3B
                            d = (r * (1 + Math.Abs(Math.Sin(1.5 * phi))))
                        Case ShapeType.Star4A
                            d = (r * (1 + Math.Abs(Math.Cos(2 * phi))))
                        Case ShapeType.Star4B
                            d = (r * (1 + Math.Abs(Math.Sin(2 * phi))))
                        Case ShapeType.Star5A
                            d = (r * (1 + Math.Abs(Math.Cos(2.5 * phi))))
                        Case ShapeType.Star5B
                            d = (r * (1 + Math.Abs(Math.Sin(2.5 * phi))))
                        Case ShapeType.Star6A
                            d = (r * (1 + Math.Abs(Math.Cos(3 * phi))))
                        Case ShapeType.Star6B
                            d = (r * (1 + Math.Abs(Math.Sin(3 * phi))))
                        Case ShapeType.Star7A
                            d = (r * (1 + Math.Abs(Math.Cos(3.5 * phi))))
                        Case ShapeType.Star7B
                            d = (r * (1 + Math.Abs(Math.Sin(3.5 * phi))))
                        Case ShapeType.Star8A
                            d = (r * (1 + Math.Abs(Math.Cos(4 * phi))))
                        Case ShapeType.Star8B
                            d = (r * (1 + Math.Abs(Math.Sin(4 * phi))))
                        Case ShapeType.RoundedStar3A
                            d = (r * (1 + Math.Cos(1.5 * phi) ^ 2))
                        Case ShapeType.RoundedStar3B
                            d = (r * (1 + Math.Sin(1.5 * phi) ^ 2))
                        Case ShapeType.RoundedStar4A
                            d = (r * (1 + Math.Cos(2 * phi) ^ 2))
                        Case ShapeType.RoundedStar4B
                            d = (r * (1 + Math.Sin(2 * phi) ^ 2))
                        Case ShapeType.RoundedStar5A
                            d = (r * (1 + Math.Cos(2.5 * phi) ^ 2))
                        Case ShapeType.RoundedStar5B
                            d = (r * (1 + Math.Sin(2.5 * phi) ^ 2))
                        Case ShapeType.RoundedStar6A
                            d = (r * (1 + Math.Cos(3 * phi) ^ 2))
                        Case ShapeType.RoundedStar6B
                            d = (r * (1 + Math.Sin(3 * phi) ^ 2))
                        Case ShapeType.RoundedStar7A
                            d = (r * (1 + Math.Cos(3.5 * phi) ^ 2))
                        Case ShapeType.RoundedStar7B
                            d = (r * (1 + Math.Sin(3.5 * phi) ^ 2))
                        Case ShapeType.RoundedStar8A
                            d = (r * (1 + Math.Cos(4 * phi) ^ 2))
                        Case ShapeType.RoundedStar8B
                            d = (r * (1 + Math.Sin(4 * phi) ^ 2))
                        Case ShapeType.SharpStar3A
                            d = (r * (1 + Math.Abs(Math.Cos(1.5 * phi))) ^ 2)
                        Case ShapeType.SharpStar3B
                            d = (r * (1 + Math.Abs(Math.Sin(1.5 * phi))) ^ 2)
                        Case ShapeType.SharpStar4A
                            d = (r * (1 + Math.Abs(Math.Cos(2 * phi))) ^ 2)
                        Case ShapeType.SharpStar4B
                            d = (r * (1 + Math.Abs(Math.Sin(2 * phi))) ^ 2)
                        Case ShapeType.SharpStar5A
                            d = (r * (1 + Math.Abs(Math.Cos(2.5 * phi))) ^ 2)
                        Case ShapeType.SharpStar5B
                            d = (r * (1 + Math.Abs(Math.Sin(2.5 * phi))) ^ 2)
                        Case ShapeType.SharpStar6A
                            d = (r * (1 + Math.Abs(Math.Cos(3 * phi))) ^ 2)
                        Case ShapeType.SharpStar6B
                            d = (r * (1 + Math.Abs(Math.Sin(3 * phi))) ^ 2)
                        Case ShapeType.SharpStar7A
                            d = (r * (1 + Math.Abs(Math.Cos(3.5 * phi))) ^ 2)
                        Case ShapeType.SharpStar7B
                            d = (r * (1 + Math.Abs(Math.Sin(3.5 * phi))) ^ 2)
                        Case ShapeType.SharpStar8A
                            d = (r * (1 + Math.Abs(Math.Cos(4 * phi))) ^ 2)
                        Case ShapeType.SharpStar8B
                            d = (r * (1 + Math.Abs(Math.Sin(4 * phi))) ^ 2)
                        Case ShapeType.SpikedStar3A
                            d = (r * (2 * Math.Abs(Math.Cos(1.5 * phi)) + Math.Sin(1.5 * phi) ^ 8))
                        Case ShapeType.SpikedStar3B
                            d = (r * (2 * Math.Abs(Math.Sin(1.5 * phi)) + Math.Cos(1.5 * phi) ^ 8))
                        Case ShapeType.SpikedStar4A
                            d = (r * (2 * Math.Abs(Math.Cos(2 * phi)) + Math.Sin(2 * phi) ^ 8))
                        Case ShapeType.SpikedStar4B
                            d = (r * (2 * Math.Abs(Math.Sin(2 * phi)) + Math.Cos(2 * phi) ^ 8))
                        Case ShapeType.SpikedStar5A
                            d = (r * (2 * Math.Abs(Math.Cos(2.5 * phi)) + Math.Sin(2.5 * phi) ^ 8))
                        Case ShapeType.SpikedStar5B
                            d = (r * (2 * Math.Abs(Math.Sin(2.5 * phi)) + Math.Cos(2.5 * phi) ^ 8))
                        Case ShapeType.SpikedStar6A
                            d = (r * (2 * Math.Abs(Math.Cos(3 * phi)) + Math.Sin(3 * phi) ^ 8))
                        Case ShapeType.SpikedStar6B
                            d = (r * (2 * Math.Abs(Math.Sin(3 * phi)) + Math.Cos(3 * phi) ^ 8))
                        Case ShapeType.SpikedStar7A
                            d = (r * (2 * Math.Abs(Math.Cos(3.5 * phi)) + Math.Sin(3.5 * phi) ^ 8))
                        Case ShapeType.SpikedStar7B
                            d = (r * (2 * Math.Abs(Math.Sin(3.5 * phi)) + Math.Cos(3.5 * phi) ^ 8))
                        Case ShapeType.SpikedStar8A
                            d = (r * (2 * Math.Abs(Math.Cos(4 * phi)) + Math.Sin(4 * phi) ^ 8))
                        Case ShapeType.SpikedStar8B
                            d = (r * (2 * Math.Abs(Math.Sin(4 * phi)) + Math.Cos(4 * phi) ^ 8))
                        Case ShapeType.Nova3A
                            d = (r * (2 * Math.Abs(Math.Cos(1.5 * phi)) + Math.Abs(Math.Sin(1.5 * phi))))
                        Case ShapeType.Nova3B
                            d = (r * (2 * Math.Abs(Math.Sin(1.5 * phi)) + Math.Abs(Math.Cos(1.5 * phi))))
                        Case ShapeType.Nova4A
                            d = (r * (2 * Math.Abs(Math.Cos(2 * phi)) + Math.Abs(Math.Sin(2 * phi))))
                        Case ShapeType.Nova4B
                            d = (r * (2 * Math.Abs(Math.Sin(2 * phi)) + Math.Abs(Math.Cos(2 * phi))))
                        Case ShapeType.Nova5A
                            d = (r * (2 * Math.Abs(Math.Cos(2.5 * phi)) + Math.Abs(Math.Sin(2.5 * phi))))
                        Case ShapeType.Nova5B
                            d = (r * (2 * Math.Abs(Math.Sin(2.5 * phi)) + Math.Abs(Math.Cos(2.5 * phi))))
                        Case ShapeType.Nova6A
                            d = (r * (2 * Math.Abs(Math.Cos(3 * phi)) + Math.Abs(Math.Sin(3 * phi))))
                        Case ShapeType.Nova6B
                            d = (r * (2 * Math.Abs(Math.Sin(3 * phi)) + Math.Abs(Math.Cos(3 * phi))))
                        Case ShapeType.Nova7A
                            d = (r * (2 * Math.Abs(Math.Cos(3.5 * phi)) + Math.Abs(Math.Sin(3.5 * phi))))
                        Case ShapeType.Nova7B
                            d = (r * (2 * Math.Abs(Math.Sin(3.5 * phi)) + Math.Abs(Math.Cos(3.5 * phi))))
                        Case ShapeType.Nova8A
                            d = (r * (2 * Math.Abs(Math.Cos(4 * phi)) + Math.Abs(Math.Sin(4 * phi))))
                        Case ShapeType.Nova8B
                            d = (r * (2 * Math.Abs(Math.Sin(4 * phi)) + Math.Abs(Math.Cos(4 * phi))))
                        Case ShapeType.Boomerang3A
                            d = (r * (2 * Math.Cos(1.5 * phi) ^ 2 + Math.Abs(Math.Sin(1.5 * phi))))
                        Case ShapeType.Boomerang3B
                            d = (r * (2 * Math.Sin(1.5 * phi) ^ 2 + Math.Abs(Math.Cos(1.5 * phi))))
                        Case ShapeType.Boomerang4A
                            d = (r * (2 * Math.Cos(2 * phi) ^ 2 + Math.Abs(Math.Sin(2 * phi))))
                        Case ShapeType.Boomerang4B
                            d = (r * (2 * Math.Sin(2 * phi) ^ 2 + Math.Abs(Math.Cos(2 * phi))))
                        Case ShapeType.Boomerang5A
                            d = (r * (2 * Math.Cos(2.5 * phi) ^ 2 + Math.Abs(Math.Sin(2.5 * phi))))
                        Case ShapeType.Boomerang5B
                            d = (r * (2 * Math.Sin(2.5 * phi) ^ 2 + Math.Abs(Math.Cos(2.5 * phi))))
                        Case ShapeType.Boomerang6A
                            d = (r * (2 * Math.Cos(3 * phi) ^ 2 + Math.Abs(Math.Sin(3 * phi))))
                        Case ShapeType.Boomerang6B
                            d = (r * (2 * Math.Sin(3 * phi) ^ 2 + Math.Abs(Math.Cos(3 * phi))))
                        Case ShapeType.Boomerang7A
                            d = (r * (2 * Math.Cos(3.5 * phi) ^ 2 + Math.Abs(Math.Sin(3.5 * phi))))
                        Case ShapeType.Boomerang7B
                            d = (r * (2 * Math.Sin(3.5 * phi) ^ 2 + Math.Abs(Math.Cos(3.5 * phi))))
                        Case ShapeType.Boomerang8A
                            d = (r * (2 * Math.Cos(4 * phi) ^ 2 + Math.Abs(Math.Sin(4 * phi))))
                        Case ShapeType.Boomerang8B
                            d = (r * (2 * Math.Sin(4 * phi) ^ 2 + Math.Abs(Math.Cos(4 * phi))))
                        Case ShapeType.Windmill3A
                            d = (r * (Math.Abs(Math.Sin(1.5 * phi)) + 2 * Math.Cos(1.5 * phi) ^ 8))
                        Case ShapeType.Windmill3B
                            d = (r * (Math.Abs(Math.Cos(1.5 * phi)) + 2 * Math.Sin(1.5 * phi) ^ 8))
                        Case ShapeType.Windmill4A
                            d = (r * (Math.Abs(Math.Sin(2 * phi)) + 2 * Math.Cos(2 * phi) ^ 8))
                        Case ShapeType.Windmill4B
                            d = (r * (Math.Abs(Math.Cos(2 * phi)) + 2 * Math.Sin(2 * phi) ^ 8))
                        Case ShapeType.Windmill5A
                            d = (r * (Math.Abs(Math.Sin(2.5 * phi)) + 2 * Math.Cos(2.5 * phi) ^ 8))
                        Case ShapeType.Windmill5B
                            d = (r * (Math.Abs(Math.Cos(2.5 * phi)) + 2 * Math.Sin(2.5 * phi) ^ 8))
                        Case ShapeType.Windmill6A
                            d = (r * (Math.Abs(Math.Sin(3 * phi)) + 2 * Math.Cos(3 * phi) ^ 8))
                        Case ShapeType.Windmill6B
                            d = (r * (Math.Abs(Math.Cos(3 * phi)) + 2 * Math.Sin(3 * phi) ^ 8))
                        Case ShapeType.Windmill7A
                            d = (r * (Math.Abs(Math.Sin(3.5 * phi)) + 2 * Math.Cos(3.5 * phi) ^ 8))
                        Case ShapeType.Windmill7B
                            d = (r * (Math.Abs(Math.Cos(3.5 * phi)) + 2 * Math.Sin(3.5 * phi) ^ 8))
                        Case ShapeType.Windmill8A
                            d = (r * (Math.Abs(Math.Sin(4 * phi)) + 2 * Math.Cos(4 * phi) ^ 8))
                        Case ShapeType.Windmill8B
                            d = (r * (Math.Abs(Math.Cos(4 * phi)) + 2 * Math.Sin(4 * phi) ^ 8))
                        Case ShapeType.Thorn3A
                            d = (r * (2 * Math.Abs(Math.Cos(1.5 * phi)) + Math.Sin(1.5 * phi) ^ 2))
                        Case ShapeType.Thorn3B
                            d = (r * (2 * Math.Abs(Math.Sin(1.5 * phi)) + Math.Cos(1.5 * phi) ^ 2))
                        Case ShapeType.Thorn4A
                            d = (r * (2 * Math.Abs(Math.Cos(2 * phi)) + Math.Sin(2 * phi) ^ 2))
                        Case ShapeType.Thorn4B
                            d = (r * (2 * Math.Abs(Math.Sin(2 * phi)) + Math.Cos(2 * phi) ^ 2))
                        Case ShapeType.Thorn5A
                            d = (r * (2 * Math.Abs(Math.Cos(2.5 * phi)) + Math.Sin(2.5 * phi) ^ 2))
                        Case ShapeType.Thorn5B
                            d = (r * (2 * Math.Abs(Math.Sin(2.5 * phi)) + Math.Cos(2.5 * phi) ^ 2))
                        Case ShapeType.Thorn6A
                            d = (r * (2 * Math.Abs(Math.Cos(3 * phi)) + Math.Sin(3 * phi) ^ 2))
                        Case ShapeType.Thorn6B
                            d = (r * (2 * Math.Abs(Math.Sin(3 * phi)) + Math.Cos(3 * phi) ^ 2))
                        Case ShapeType.Thorn7A
                            d = (r * (2 * Math.Abs(Math.Cos(3.5 * phi)) + Math.Sin(3.5 * phi) ^ 2))
                        Case ShapeType.Thorn7B
                            d = (r * (2 * Math.Abs(Math.Sin(3.5 * phi)) + Math.Cos(3.5 * phi) ^ 2))
                        Case ShapeType.Thorn8A
                            d = (r * (2 * Math.Abs(Math.Cos(4 * phi)) + Math.Sin(4 * phi) ^ 2))
                        Case ShapeType.Thorn8B
                            d = (r * (2 * Math.Abs(Math.Sin(4 * phi)) + Math.Cos(4 * phi) ^ 2))
                        Case ShapeType.Gear3A
                            d = (r * (1 + Math.Cos(1.5 * phi) ^ 8))
                        Case ShapeType.Gear3B
                            d = (r * (1 + Math.Sin(1.5 * phi) ^ 8))
                        Case ShapeType.Gear4A
                            d = (r * (1 + Math.Cos(2 * phi) ^ 8))
                        Case ShapeType.Gear4B
                            d = (r * (1 + Math.Sin(2 * phi) ^ 8))
                        Case ShapeType.Gear5A
                            d = (r * (1 + Math.Cos(2.5 * phi) ^ 8))
                        Case ShapeType.Gear5B
                            d = (r * (1 + Math.Sin(2.5 * phi) ^ 8))
                        Case ShapeType.Gear6A
                            d = (r * (1 + Math.Cos(3 * phi) ^ 8))
                        Case ShapeType.Gear6B
                            d = (r * (1 + Math.Sin(3 * phi) ^ 8))
                        Case ShapeType.Gear7A
                            d = (r * (1 + Math.Cos(3.5 * phi) ^ 8))
                        Case ShapeType.Gear7B
                            d = (r * (1 + Math.Sin(3.5 * phi) ^ 8))
                        Case ShapeType.Gear8A
                            d = (r * (1 + Math.Cos(4 * phi) ^ 8))
                        Case ShapeType.Gear8B
                            d = (r * (1 + Math.Sin(4 * phi) ^ 8))
                        Case ShapeType.Thistle3A
                            d = (r * (Math.Abs(Math.Cos(1.5 * phi)) + Math.Sin(1.5 * phi) ^ 2))
                        Case ShapeType.Thistle3B
                            d = (r * (Math.Cos(1.5 * phi) ^ 2 + Math.Abs(Math.Sin(1.5 * phi))))
                        Case ShapeType.Thistle4A
                            d = (r * (Math.Abs(Math.Cos(2 * phi)) + Math.Sin(2 * phi) ^ 2))
                        Case ShapeType.Thistle4B
                            d = (r * (Math.Cos(2 * phi) ^ 2 + Math.Abs(Math.Sin(2 * phi))))
                        Case ShapeType.Thistle5A
                            d = (r * (Math.Abs(Math.Cos(2.5 * phi)) + Math.Sin(2.5 * phi) ^ 2))
                        Case ShapeType.Thistle5B
                            d = (r * (Math.Cos(2.5 * phi) ^ 2 + Math.Abs(Math.Sin(2.5 * phi))))
                        Case ShapeType.Thistle6A
                            d = (r * (Math.Abs(Math.Cos(3 * phi)) + Math.Sin(3 * phi) ^ 2))
                        Case ShapeType.Thistle6B
                            d = (r * (Math.Cos(3 * phi) ^ 2 + Math.Abs(Math.Sin(3 * phi))))
                        Case ShapeType.Thistle7A
                            d = (r * (Math.Abs(Math.Cos(3.5 * phi)) + Math.Sin(3.5 * phi) ^ 2))
                        Case ShapeType.Thistle7B
                            d = (r * (Math.Cos(3.5 * phi) ^ 2 + Math.Abs(Math.Sin(3.5 * phi))))
                        Case ShapeType.Thistle8A
                            d = (r * (Math.Abs(Math.Cos(4 * phi)) + Math.Sin(4 * phi) ^ 2))
                        Case ShapeType.Thistle8B
                            d = (r * (Math.Cos(4 * phi) ^ 2 + Math.Abs(Math.Sin(4 * phi))))
                        Case ShapeType.Flower3A
                            d = (r * 0.5 * (2 + 1 / Math.Tan(1.5 * phi) ^ 2))
                        Case ShapeType.Flower3B
                            d = (r * 0.5 * (2 + Math.Tan(1.5 * phi) ^ 2))
                        Case ShapeType.Flower4A
                            d = (r * 0.5 * (2 + 1 / Math.Tan(2 * phi) ^ 2))
                        Case ShapeType.Flower4B
                            d = (r * 0.5 * (2 + Math.Tan(2 * phi) ^ 2))
                        Case ShapeType.Flower5A
                            d = (r * 0.5 * (2 + 1 / Math.Tan(2.5 * phi) ^ 2))
                        Case ShapeType.Flower5B
                            d = (r * 0.5 * (2 + Math.Tan(2.5 * phi) ^ 2))
                        Case ShapeType.Flower6A
                            d = (r * 0.5 * (2 + 1 / Math.Tan(3 * phi) ^ 2))
                        Case ShapeType.Flower6B
                            d = (r * 0.5 * (2 + Math.Tan(3 * phi) ^ 2))
                        Case ShapeType.Flower7A
                            d = (r * 0.5 * (2 + 1 / Math.Tan(3.5 * phi) ^ 2))
                        Case ShapeType.Flower7B
                            d = (r * 0.5 * (2 + Math.Tan(3.5 * phi) ^ 2))
                        Case ShapeType.Flower8A
                            d = (r * 0.5 * (2 + 1 / Math.Tan(4 * phi) ^ 2))
                        Case ShapeType.Flower8B
                            d = (r * 0.5 * (2 + Math.Tan(4 * phi) ^ 2))
                        Case ShapeType.SharpFlower3A
                            d = (r * (Math.Sin(1.5 * phi) ^ 2 + Math.Abs(1 / Math.Tan(1.5 * phi))))
                        Case ShapeType.SharpFlower3B
                            d = (r * (Math.Cos(1.5 * phi) ^ 2 + Math.Abs(Math.Tan(1.5 * phi))))
                        Case ShapeType.SharpFlower4A
                            d = (r * (Math.Sin(2 * phi) ^ 2 + Math.Abs(1 / Math.Tan(2 * phi))))
                        Case ShapeType.SharpFlower4B
                            d = (r * (Math.Cos(2 * phi) ^ 2 + Math.Abs(Math.Tan(2 * phi))))
                        Case ShapeType.SharpFlower5A
                            d = (r * (Math.Sin(2.5 * phi) ^ 2 + Math.Abs(1 / Math.Tan(2.5 * phi))))
                        Case ShapeType.SharpFlower5B
                            d = (r * (Math.Cos(2.5 * phi) ^ 2 + Math.Abs(Math.Tan(2.5 * phi))))
                        Case ShapeType.SharpFlower6A
                            d = (r * (Math.Sin(3 * phi) ^ 2 + Math.Abs(1 / Math.Tan(3 * phi))))
                        Case ShapeType.SharpFlower6B
                            d = (r * (Math.Cos(3 * phi) ^ 2 + Math.Abs(Math.Tan(3 * phi))))
                        Case ShapeType.SharpFlower7A
                            d = (r * (Math.Sin(3.5 * phi) ^ 2 + Math.Abs(1 / Math.Tan(3.5 * phi))))
                        Case ShapeType.SharpFlower7B
                            d = (r * (Math.Cos(3.5 * phi) ^ 2 + Math.Abs(Math.Tan(3.5 * phi))))
                        Case ShapeType.SharpFlower8A
                            d = (r * (Math.Sin(4 * phi) ^ 2 + Math.Abs(1 / Math.Tan(4 * phi))))
                        Case ShapeType.SharpFlower8B
                            d = (r * (Math.Cos(4 * phi) ^ 2 + Math.Abs(Math.Tan(4 * phi))))
                        Case ShapeType.LobedFlower3A
                            d = (r * (Math.Sin(1.5 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(1.5 * phi))))
                        Case ShapeType.LobedFlower3B
                            d = (r * (Math.Cos(1.5 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(1.5 * phi))))
                        Case ShapeType.LobedFlower4A
                            d = (r * (Math.Sin(2 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(2 * phi))))
                        Case ShapeType.LobedFlower4B
                            d = (r * (Math.Cos(2 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(2 * phi))))
                        Case ShapeType.LobedFlower5A
                            d = (r * (Math.Sin(2.5 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(2.5 * phi))))
                        Case ShapeType.LobedFlower5B
                            d = (r * (Math.Cos(2.5 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(2.5 * phi))))
                        Case ShapeType.LobedFlower6A
                            d = (r * (Math.Sin(3 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(3 * phi))))
                        Case ShapeType.LobedFlower6B
                            d = (r * (Math.Cos(3 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(3 * phi))))
                        Case ShapeType.LobedFlower7A
                            d = (r * (Math.Sin(3.5 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(3.5 * phi))))
                        Case ShapeType.LobedFlower7B
                            d = (r * (Math.Cos(3.5 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(3.5 * phi))))
                        Case ShapeType.LobedFlower8A
                            d = (r * (Math.Sin(4 * phi) ^ 2 + 1 / 2 * Math.Abs(1 / Math.Tan(4 * phi))))
                        Case ShapeType.LobedFlower8B
                            d = (r * (Math.Cos(4 * phi) ^ 2 + 1 / 2 * Math.Abs(Math.Tan(4 * phi))))
                    End Select

                    ' Solid: the gauge is divided by the radius, so 1 is the contour and inside
                    ' means the point lies within the shape.
                    If u.Solid Then
                        d /= u.R
                        dside = 1
                    Else
                        ' Outline: gauge distance from the contour in line widths, with side -1
                        ' inside the contour. Example: radius 1, width 0.025 and gauge 0.99 give
                        ' 0.01 / 0.025 = 0.4 with side -1.
                        d -= u.R
                        If d < 0 Then
                            d = -d
                            dside = -1
                        Else
                            dside = 1
                        End If
                        ' Only outlines use line width and trap scale; solid shapes ignore both.
                        l = u.LineWidth * trapScale
                        d /= l
                    End If

                    inside = (d <= 1)

                    ' Same replacement rule as the other kinds.
                    If u.Level = Min.Level Then uside = (d < Min.Value) Else uside = inside
                    If uside Then
                        'Save minimum trap information
                        Min.CurveIndex = i
                        Min.Value = d
                        Min.Trapped = inside
                        Min.Side = dside
                        Min.Level = u.Level
                        Min.Index = u.Index
                        Min.Delta = u.Delta
                        Min.Type = CurveTypes.Shape
                    End If
                Next
            End If
outsideShapeOptimizerTrap:
            'Find distance to nearest line
            If m_LineCount Then
                ' Line search: every line is tested, with no bounds.
                Dim t As Integer, n As Integer, u As LineInfo, a As Double, b As Double, c As Double

                n = m_LineCount
                For t = 0 To n - 1
                    u = m_Line(t)
                    If u.Level < Min.Level AndAlso Min.Trapped Then
                        Continue For
                    End If

                    l = u.LineWidth * trapScale

                    ' Offset from the line's point, rotated so that a runs along the line and b
                    ' across it.
                    c = x - u.X
                    b = y - u.Y

                    a = (c * u.CosAng) + (b * u.SinAng)
                    b = (b * u.CosAng) - (c * u.SinAng)
                    c = a

                    ' Side is +1 when b is negative; the distance is |b| in line widths.
                    If b < 0 Then
                        dside = 1
                        d = -b
                    Else
                        dside = -1
                        d = b
                    End If
                    d /= l

                    inside = (d <= 1)

                    If u.Level = Min.Level Then uside = (d < Min.Value) Else uside = inside
                    If uside Then
                        'Save minimum trap information
                        Min.CurveIndex = t
                        ' Position along the line, kept for the alternate angle.
                        Min.Rate = c
                        Min.Value = d
                        Min.Trapped = inside
                        Min.Side = dside
                        Min.Level = u.Level
                        Min.Index = u.Index
                        Min.Delta = u.Delta
                        Min.Type = CurveTypes.Line
                    End If
                Next
            End If

            'Scale the value and return the values
            If Min.Type <> CurveTypes.None Then
                ' Converts the winning candidate into the output values.
                Dim Curve As CurveInfo
                Dim Angle As Double

                With Me
                    ' AlternateAngle takes the angle from the winner's geometry; otherwise it is
                    ' the bearing from Center.
                    If AlternateAngle Then
                        Select Case Min.Type
                            Case CurveTypes.Curve
                                Curve = CType(m_Curve(Min.CurveIndex), CurveInfo)
                                ' Hyper winners have no edge position, so they fall back to the
                                ' bearing from Center.
                                If Curve.CornerStyle <> CornerStyles.Hyper Then
                                    With Curve.Points(Min.PointIndex)
                                        ' Each edge is split at its midpoint. Each half is
                                        ' stretched so that the corner bisector maps to the vertex
                                        ' and the midpoint maps to rh.
                                        Dim rh As Double = .R / 2
                                        If Min.Xt < rh Then
                                            ' First edge of an open curve: the position is clamped
                                            ' to start at 0.
                                            If Not (Curve.Closed) And Min.PointIndex = 0 Then
                                                If Min.Xt < 0 Then
                                                    Min.Rate = 0
                                                Else
                                                    Min.Rate = Min.Xt
                                                End If
                                            Else
                                                Dim fc As Double
                                                ' fc is how far the corner bisector lies from the
                                                ' vertex, measured along the edge, at the point's
                                                ' distance from the centreline: D / LineWidth ×
                                                ' |Yt|.
                                                fc = (((Math.Abs(Min.Yt) * .D) / Curve.LineWidth))
                                                ' On the SideOfPrev side the bisector lies ahead of
                                                ' the vertex, so fc is negated.
                                                If Min.Side = .SideOfPrev Then fc = -fc
                                                ' Maps Xt = -fc to 0 and Xt = rh to rh. Example:
                                                ' edge length 2, D = LineWidth = 0.025, Yt = 0.01
                                                ' and Xt = 0.5 give fc = 0.01 and Rate = 0.51 / 1.01
                                                ' ≈ 0.505.
                                                Min.Rate = ((rh * (Min.Xt + fc)) / (rh + fc))
                                            End If
                                        Else
                                            ' Last edge of an open curve: the position is clamped
                                            ' to end at R.
                                            If Not (Curve.Closed) And Min.PointIndex = (Curve.Count - 2) Then
                                                If Min.Xt > .R Then
                                                    Min.Rate = .R
                                                Else
                                                    Min.Rate = Min.Xt
                                                End If
                                            Else
                                                Dim fc As Double
                                                fc = (((Math.Abs(Min.Yt) * .NextD) / Curve.LineWidth))
                                                If Min.Side = .SideOfNext Then fc = -fc
                                                ' Maps Xt = rh to rh and Xt = R + fc to R, so each
                                                ' half meets the neighbouring edge at its corner
                                                ' bisector.
                                                Min.Rate = (rh + (rh * (Min.Xt - rh) / (rh + fc)))
                                            End If
                                        End If
                                    End With

                                    ' Fraction of the total length reached, shifted to [-0.5, 0.5]
                                    ' and scaled by 65534 to fit a Short. Halfway along gives 0.
                                    Angle = ((Curve.Points(Min.PointIndex).RSum + Min.Rate) / Curve.Length)
                                    Angle -= 0.5
                                    Angle *= 65534
                                Else
                                    ' Bearing around Center, scaled so that ±π maps to ±32767.
                                    With Center
                                        Angle = Math.Atan2(y - .Data.I, x - .Data.R) * (65534 / m_2Pi)
                                    End With
                                End If
                            ' Bearing from the polygon's vertex average.
                            Case CurveTypes.SolidPolygon
                                Dim poly As SolidPolygonInfo = CType(m_SolidPolygon(Min.CurveIndex), SolidPolygonInfo)
                                Angle = Math.Atan2(y - poly.Y, x - poly.X) * (65534 / m_2Pi)
                            ' Bearing from the shape centre.
                            Case CurveTypes.Shape
                                Dim u As ShapeInfo = CType(m_Shape(Min.CurveIndex), ShapeInfo)
                                Angle = Math.Atan2(y - u.Y, x - u.X) * (65534 / m_2Pi)
                            ' Fraction of CycleLength, wrapped into [0, 1). Rate 7 with
                            ' CycleLength 2π gives 0.114, and Rate -1.3 with CycleLength 1 gives
                            ' 0.7.
                            Case CurveTypes.Line
                                Angle = Min.Rate / CycleLength
                                If Angle <> 0 Then Angle -= Math.Floor(Angle)
                                Angle -= 0.5
                                Angle *= 65534
                            ' Fraction of the segment length, clamped to [0, 1]. A projection of 1
                            ' on a segment of length 4 gives 0.25, then -0.25 × 65534.
                            Case CurveTypes.Segment
                                Dim u As SegmentInfo = CType(m_Segment(Min.CurveIndex), SegmentInfo)
                                Angle = Min.Rate / u.R
                                If Angle < 0 Then Angle = 0 Else If Angle > 1 Then Angle = 1
                                Angle -= 0.5
                                Angle *= 65534
                        End Select
                    Else
                        With Center
                            Angle = Math.Atan2(y - .Data.I, x - .Data.R) * (65534 / m_2Pi)
                        End With
                    End If

                    ' Signed result: side -1 makes the value negative.
                    l = Min.Side * Min.Value

                    ' Only polygon values at or below 1 are remapped. Minimum 0.2, power 2 and
                    ' value 0.5 give 0.2 + 0.25 × 0.8 = 0.4.
                    If Min.Type = CurveTypes.SolidPolygon Then
                        If SolidPolygonMinimumValue <> 0 OrElse SolidPolygonPower <> 1 Then
                            If l <= 1 Then
                                l = (SolidPolygonMinimumValue + Math.Pow(l, SolidPolygonPower) * (1 - SolidPolygonMinimumValue))
                            End If
                        End If
                    End If

                    ' Stored as Single and Short; the CType to Short rounds to the nearest
                    ' integer.
                    p.TrapValue = CType(l, Single)
                    p.TrapAngle = CType(Angle, Short)
                    p.TrapIndex = Min.Index
                    p.TrapDelta = Min.Delta
                End With
            Else
                ' No primitive was recorded, so the value is the maximum and the angle, index and
                ' delta are zero.
                With p
                    .TrapValue = Single.MaxValue
                    .TrapAngle = 0
                    .TrapIndex = 0
                    .TrapDelta = 0
                End With
            End If
        End Sub
    End Class
End Namespace
