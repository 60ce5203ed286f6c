' Maps points of the Poincaré disc either into the central p-gon of a {p,q} hyperbolic tiling
' (non-orbital mode) or out to randomly chosen tiles (orbital mode), using a table of Möbius
' transforms with one entry per tile. Initialize must run first; it builds that table
' breadth-first from half-turns about the central polygon's edges. In non-orbital mode,
' InitializeTransformations must copy a radius-limited subset before Optimize runs lazily and
' prunes the table to one sector. In orbital mode, the optional InitializeSymmetry comes before
' InitializeWeights, which turns tile areas into a cumulative distribution that the orbital
' methods sample. Apply and PopulateSymmetryArray dispatch on the mode chosen at Initialize,
' return tile parity and index through the public IsOdd and Index fields, and report precondition
' failures through ErrorMessage with a False or zero result.
Namespace MiveNex.FractalTools
Partial Public Class HyperbolicTiling

#Region " Private definitions "

    ''' <summary>
    ''' One tile of the tiling: the Möbius map that carries the central polygon onto the tile, plus
    ''' data kept for sorting, sampling and labelling.
    ''' </summary>
    Private Structure Transform
        Public Mobius As MobiusTransform
        ''' <summary>
        ''' Squared modulus of the image of the origin under Mobius, which is how far the tile's
        ''' centre lies from the disc centre; it is used to sort the table, to cut it by radius, and
        ''' as the start of the decay falloff.
        ''' </summary>
        Public Delta As Double
        ''' <summary>
        ''' Set by InitializeWeights: the furthest squared vertex modulus of the tile minus Delta,
        ''' which scales the decay exponent in the orbital methods.
        ''' </summary>
        Public Range As Double
        ''' <summary>
        ''' Generation parity in the breadth-first build: 0 for the identity, 1 for its children,
        ''' then alternating.
        ''' </summary>
        Public IsOdd As Short
        ''' <summary>
        ''' Value in 0..q-1 carried from parent to child through WrapQ during the build.
        ''' </summary>
        Public Index As Short
    End Structure

    ''' <summary>
    ''' Outputs of the last Apply or point produced by PopulateSymmetryArray, taken from the chosen
    ''' tile and adjusted for the sector rotation and the parities of p and q.
    ''' </summary>
    Public IsOdd As Integer = 0
    Public Index As Integer = 0

    Public ErrorMessage As String = ""

    ''' <summary>
    ''' Upper bound on the size of the transform table; the breadth-first build stops as soon as it
    ''' is reached.
    ''' </summary>
    Private Const m_CountMax As Integer = 400000

    Private m_P As Integer
    Private m_Q As Integer
    Private m_EpsilonValue As Double
    Private m_IsOrbital As Boolean
    ''' <summary>
    ''' Extra rotational order requested through InitializeSymmetry; Initialize resets it to 1 and
    ''' InjectDihedral to False, so InitializeSymmetry must be called after each Initialize.
    ''' </summary>
    Private InjectSymmetry As Integer
    Private InjectDihedral As Boolean
    Private m_TaskController As Utilities.ITaskController

#End Region

#Region " Initialize -- Compute transformation array "

    ''' <summary>
    ''' Built in Initialize: per-edge data indexed by edge number 0..p-1, where edge k is centred on
    ''' angle k*2π/p.
    ''' </summary>
    Private m_Epsilon As Double
    ''' <summary>
    ''' Squared radius of every edge circle; all edges share it because the polygon is regular.
    ''' </summary>
    Private m_RadiusSqr As Double
    ''' <summary>
    ''' Rotations by k*2π/p and their reciprocals, used to move points between sector k and sector
    ''' 0.
    ''' </summary>
    Private m_CisAng() As ComplexNumber
    Private m_CisInv() As ComplexNumber
    Private m_Center() As ComplexNumber
    ''' <summary>
    ''' Half-turn about the midpoint of edge k; applying it to a tile's map gives the neighbouring
    ''' tile across that edge.
    ''' </summary>
    Private m_RotateAboutEdge() As MobiusTransform
    ''' <summary>
    ''' The tile table, sized to m_CountMax in Initialize and shrunk by Optimize; only the first
    ''' m_MobiusCount entries are valid.
    ''' </summary>
    Private m_Mobius() As Transform
    Private m_MobiusCount As Integer
    Private m_IsEvenP As Boolean
    Private m_IsEvenQ As Boolean
    Private m_IsOptimized As Boolean

    ''' <summary>
    ''' Drops all tables and counters, so every Initialize… call must be repeated before Apply is
    ''' used again. m_iLow goes back to 12 because InitializeWeights zeroes it when the table has 12
    ''' or fewer tiles.
    ''' </summary>
    Public Sub Reset()
        m_CisAng = Nothing
        m_CisInv = Nothing
        m_CisSym = Nothing
        m_Center = Nothing
        m_RotateAboutEdge = Nothing
        m_Mobius = Nothing
        m_MobiusInRadius = Nothing
        m_Weights = Nothing
        m_MobiusIndex = Nothing
        m_MobiusIndexPending = Nothing
        m_MobiusCount = 0
        m_MobiusInRadiusCount = 0
        m_PointCount = 0
        m_SymmetryCount = 0
        m_PendingCount = 0
        m_Symmetry = 0
        m_IsOptimized = False

        m_iLow = 12

        IsOdd = 0
        ErrorMessage = ""

    End Sub

    ''' <summary>
    ''' Public entry point: validates p and q, clamps epsilon to [0.000025, 0.25], stores the
    ''' settings, and builds the tile table.
    ''' </summary>
    Public Function Initialize(ByVal p As Integer, _
                               ByVal q As Integer, _
                               ByVal epsilon As Double, _
                               ByVal isOrbital As Boolean, _
                               ByVal taskController As Utilities.ITaskController) As Boolean

        ' Rejects Euclidean and spherical cases. For example, p = q = 4 gives (2)(2) = 4; then π/p
        ' + π/q = π/2, and the vertex distance computed in Initialize would be zero.
        If p <= 2 OrElse q <= 2 OrElse (p - 2) * (q - 2) <= 4 Then
            ErrorMessage = "HyperbolicTiling.Initialize: Invalid arguments, check that p > 2, q > 2, (p-2)*(q-2) > 4."
            Return False
        End If
        If epsilon < 0.000025 Then
            epsilon = 0.000025
        End If
        If epsilon > 0.25 Then
            epsilon = 0.25
        End If

        m_P = p
        m_Q = q
        m_EpsilonValue = epsilon
        m_IsOrbital = isOrbital
        m_TaskController = taskController

        Initialize()
        Return True
    End Function

    ''' <summary>
    ''' Derives the central polygon's geometry, then grows the tile table generation by generation
    ''' until a generation adds nothing or m_CountMax is reached.
    ''' </summary>
    Private Sub Initialize()
        Dim i, j, k, iCenter As Integer, m As Integer, omegaA As Double
        Dim iQ, iTry As Integer
        Dim cis As ComplexNumber
        Dim otherVertex As ComplexNumber
        Dim cMobius As MobiusTransform
        Dim transMobius As MobiusTransform
        Dim rotMobius As MobiusTransform
        Dim distsqr0 As Double
        Dim cTry As ComplexNumber
        Dim c As ComplexNumber
        Dim oddEdge As Boolean, isOddTry As Short

        m_IsEvenP = (m_P Mod 2 = 0)
        m_IsEvenQ = (m_Q Mod 2 = 0)

        m_AngA = Math.PI / m_P
        m_AngB = Math.PI / m_Q
        m_AngC = Math.PI / 2
        m_SinA = Math.Sin(m_AngA)
        m_SinB = Math.Sin(m_AngB)
        ' Euclidean distance from the origin to a polygon vertex, algebraically
        ' sqrt(cos(A+B)/cos(A−B)) with A = π/p and B = π/q; it is positive only for hyperbolic
        ' {p,q}.
        m_DistanceToVertex = Math.Sin(m_AngC - m_AngB - m_AngA) / Math.Sqrt(1 - m_SinB ^ 2 - m_SinA ^ 2)
        ' Distance to the centre of the circle that carries edge 0: a circle orthogonal to the
        ' unit circle through the two vertices at angles ±π/p.
        m_DistanceToCenter = (m_DistanceToVertex ^ 2 + 1) / (2 * m_DistanceToVertex * Math.Cos(m_AngA))
        ' Orthogonality to the unit circle gives centre² = radius² + 1.
        m_EdgeRadius = Math.Sqrt(m_DistanceToCenter ^ 2 - 1)
        ' The edge arc crosses the real axis at the near side of its circle, so this is the
        ' Euclidean distance from the origin to the edge midpoint.
        m_DistanceToMidpoint = m_DistanceToCenter - m_EdgeRadius

        InjectSymmetry = 1
        InjectDihedral = False

        ReDim m_RotateAboutEdge(m_P - 1)
        ReDim m_Center(m_P - 1)
        ReDim m_CisAng(m_P - 1)
        ReDim m_CisInv(m_P - 1)
        ' Tiles are kept only while their centre stays within radius 1 − epsilon. For example,
        ' epsilon 0.01 keeps centres whose squared modulus is below 0.9801.
        m_Epsilon = (1 - m_EpsilonValue) ^ 2
        m_RadiusSqr = m_EdgeRadius ^ 2

        omegaA = 2 * m_AngA
        For iCenter = 0 To m_P - 1

            cis = ComplexNumber.Cis(iCenter * omegaA)
            otherVertex = ComplexNumber.Multiply(cis, m_DistanceToMidpoint)

            ' Conjugating a half-turn about the origin by the translation to the edge midpoint
            ' gives the half-turn about that midpoint.
            transMobius = Translation(otherVertex)
            rotMobius = Rotation(Math.PI)

            m_RotateAboutEdge(iCenter) = _
                MobiusTransform.Multiply3(transMobius, rotMobius, transMobius.Inverse())

            m_Center(iCenter) = _
                ComplexNumber.Multiply(cis, m_DistanceToCenter)
            m_CisAng(iCenter) = cis
            m_CisInv(iCenter) = ComplexNumber.Recip(cis)

        Next iCenter

        ' Entry 0 is the identity (the central polygon). Its Delta stays 0, so it remains first
        ' after Optimize's sort and always passes InitializeTransformations' radius test.
        ReDim m_Mobius(m_CountMax - 1)
        m_Mobius(0).Mobius = MobiusTransform.Identity()
        m_Mobius(0).IsOdd = 0
        m_Mobius(0).Index = 0
        m_MobiusCount = 1
        m_IsOptimized = False

        ' Indices i..k−1 hold the current generation and j marks the start of the previous one.
        ' Children of the identity get IsOdd 1, and the value flips with each generation.
        i = 0 : j = 0 : k = m_MobiusCount : isOddTry = 1
        Do While i <> k

            For iCenter = i To k - 1

                oddEdge = True
                For iQ = 0 To m_P - 1

                    cMobius = MobiusTransform.Multiply(m_RotateAboutEdge(iQ), m_Mobius(iCenter).Mobius)

                    ' The child's centre is the image of the origin; its squared modulus is tested
                    ' against the epsilon disc and becomes Delta.
                    cTry = cMobius.ForwardTransform0()
                    distsqr0 = cTry.R * cTry.R + cTry.I * cTry.I

                    If distsqr0 < m_Epsilon Then

                        ' Duplicate test against the previous and current generations only: if an
                        ' existing map's inverse sends the candidate centre to within 0.001 of the
                        ' origin in both coordinates, the two maps place the same tile, so the
                        ' candidate is skipped.
                        For iTry = j To m_MobiusCount - 1

                            c = m_Mobius(iTry).Mobius.InverseTransform(cTry)
                            If c.R < 0.001 AndAlso c.R > -0.001 AndAlso c.I < 0.001 AndAlso c.I > -0.001 Then
                                GoTo NextQ
                            End If

                        Next iTry

                        m = m_MobiusCount
                        m_Mobius(m).Mobius = cMobius
                        m_Mobius(m).Delta = distsqr0
                        m_Mobius(m).IsOdd = isOddTry

                        ' oddEdge alternates across edges 0,1,2,… of each parent, so neighbouring
                        ' edges derive the child Index by different reflections of the parent's
                        ' Index.
                        If oddEdge Then
                            m_Mobius(m).Index = WrapQ(1 - m_Mobius(iCenter).Index)
                        Else
                            m_Mobius(m).Index = WrapQ(m_Q - 1 - m_Mobius(iCenter).Index)
                        End If
                        m_MobiusCount = m_MobiusCount + 1

                        ' Gives the task controller a turn every 1024 additions, since the build
                        ' can run to m_CountMax entries.
                        If m_TaskController IsNot Nothing AndAlso ((m_MobiusCount And 1023) = 0) Then
                            m_TaskController.Yield()
                        End If

                        ' Leaves the build unfinished, with the table holding exactly m_CountMax
                        ' entries.
                        If m_MobiusCount = m_CountMax Then
                            GoTo LabelExit
                        End If

                    End If

NextQ:
                    oddEdge = Not oddEdge
                Next iQ

            Next iCenter

            ' Shifts the generation window forward; when the new window is empty (i = k), the loop
            ' ends.
            j = i
            i = k
            k = m_MobiusCount
            If isOddTry = 0 Then
                isOddTry = 1
            Else
                isOddTry = 0
            End If
        Loop

LabelExit:

    End Sub

    ''' <summary>
    ''' Keeps the identity plus tiles whose centre lies in sector 0, then sorts them by Delta,
    ''' nearest first. Sectors 1..p−1 are reached afterwards by rotating with m_CisAng.
    ''' </summary>
    Private Sub Optimize()
        Dim j As Integer, c As Integer, distSqr0, distSqr1 As Double
        Dim k As Integer
        Dim cTry As ComplexNumber
        Dim temp As Transform

        ' discard transformations that result in z0 outside of the arc bounded
        ' region

        c = 0
        ' Compacts in place; c never exceeds j, so no entry is overwritten before it is read.
        For j = 0 To m_MobiusCount - 1
            cTry = m_Mobius(j).Mobius.ForwardTransform0()
            If j = 0 OrElse IsInSector0(cTry) Then
                m_Mobius(c) = m_Mobius(j)
                c = c + 1
            End If
        Next j
        m_MobiusCount = c
        ReDim Preserve m_Mobius(m_MobiusCount - 1)

        ' sort

        k = m_MobiusCount - 1
        ' Bubble sort by Delta. k records the last swap position, so each pass stops there, and a
        ' pass with no swap after position 0 ends the sort.
        Do
            j = k - 1
            k = 0
            distSqr0 = m_Mobius(0).Delta
            For c = 0 To j
                distSqr1 = m_Mobius(c + 1).Delta
                ' After a swap, distSqr0 still holds the larger Delta, which now sits at c+1 and
                ' is compared in the next step.
                If distSqr0 > distSqr1 Then
                    ' swap
                    temp = m_Mobius(c)
                    m_Mobius(c) = m_Mobius(c + 1)
                    m_Mobius(c + 1) = temp
                    k = c
                Else
                    distSqr0 = distSqr1
                End If
            Next c
        Loop While k <> 0

        ' From here on, InitializeTransformations refuses to run, because the full table is gone.
        m_IsOptimized = True

    End Sub

    ''' <summary>
    ''' Replaces z in place with its folded (non-orbital) or scattered (orbital) image; the orbital
    ''' result may be NaN when decay rejects the point.
    ''' </summary>
    Public Function Apply(ByRef z As ComplexNumber, ByVal reflectOdd As Boolean) As Boolean
        If m_Mobius Is Nothing Then
            ErrorMessage = "HyperbolicTiling.Initialize must be called before calling HyperbolicTiling.Apply."
            Return False
        End If
        If m_IsOrbital Then
            If m_Weights Is Nothing Then
                ErrorMessage = "HyperbolicTiling.InitializeWeights must be called before calling HyperbolicTiling.Apply."
                Return False
            End If
            z = ApplyOrbital(z, reflectOdd)
        Else
            z = ApplyNonOrbital(z, reflectOdd)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the number of point pairs that PopulateSymmetryArray can write, which callers use to
    ''' size its array: the in-radius tile count in non-orbital mode, or m_SymmetryCount in orbital
    ''' mode.
    ''' </summary>
    Public Function SymmetryCount() As Integer
        If m_Mobius Is Nothing Then
            ErrorMessage = "HyperbolicTiling.Initialize must be called before calling HyperbolicTiling.SymmetryCount."
            Return 0
        End If
        If m_IsOrbital Then
            If m_Weights Is Nothing Then
                ErrorMessage = "HyperbolicTiling.InitializeWeights must be called before calling HyperbolicTiling.SymmetryCount."
                Return 0
            End If
            Return m_SymmetryCount
        Else
            If m_MobiusInRadius Is Nothing Then
                ErrorMessage = "HyperbolicTiling.InitializeTransformations must be called before calling HyperbolicTiling.SymmetryCount."
                Return 0
            End If
            Return m_MobiusInRadiusCount
        End If
    End Function

    ''' <summary>
    ''' Fills symmetryArray with alternating entries: a point, then a tag whose R field carries an
    ''' index. It returns the number of pairs written.
    ''' </summary>
    Public Function PopulateSymmetryArray(ByVal z As ComplexNumber, ByVal reflectOdd As Boolean, ByVal symmetryArray() As ComplexNumber) As Integer
        If m_Mobius Is Nothing Then
            ErrorMessage = "HyperbolicTiling.Initialize must be called before calling HyperbolicTiling.PopulateSymmetryArray."
            Return 0
        End If
        If m_IsOrbital Then
            Return PopulateSymmetryArrayOrbital(z, reflectOdd, symmetryArray)
        Else
            Return PopulateSymmetryArrayNonOrbital(z, reflectOdd, symmetryArray)
        End If
    End Function

#End Region

#Region " Non-Orbital "

    ''' <summary>
    ''' Copies, in two passes (count, then fill), every tile whose centre satisfies |centre| ≤
    ''' radius. The identity always qualifies because its Delta is 0.
    ''' </summary>
    Public Function InitializeTransformations(ByVal radius As Double) As Boolean
        Dim i As Integer, radiusSqr As Double

        If m_Mobius Is Nothing Then
            ErrorMessage = "HyperbolicTiling.Initialize must be called before calling HyperbolicTiling.InitializeTransformations."
            Return False
        End If

        ' Optimize runs lazily on the first Apply or InitializeWeights and discards all sectors
        ' but one. m_MobiusInRadius therefore has to be copied from the full list before that happens.
        If m_IsOptimized Then
            ErrorMessage = "HyperbolicTiling.InitializeTransformations must be called before calling HyperbolicTiling.Apply or HyperbolicTiling.PopulateSymmetryArray."
            Return False
        End If

        radiusSqr = radius * radius

        m_MobiusInRadiusCount = 0
        For i = 0 To m_MobiusCount - 1
            If m_Mobius(i).Delta <= radiusSqr Then
                m_MobiusInRadiusCount = m_MobiusInRadiusCount + 1
            End If
        Next i
        ReDim m_MobiusInRadius(m_MobiusInRadiusCount - 1)
        m_MobiusInRadiusCount = 0
        For i = 0 To m_MobiusCount - 1
            If m_Mobius(i).Delta <= radiusSqr Then
                m_MobiusInRadius(m_MobiusInRadiusCount) = m_Mobius(i)
                m_MobiusInRadiusCount = m_MobiusInRadiusCount + 1
            End If
        Next i

        Return True
    End Function

    ''' <summary>
    ''' Folds z into the central polygon. It rotates z into sector 0, searches the sorted tiles
    ''' nearest first for one whose inverse lands z in the polygon, and then rotates back.
    ''' </summary>
    Private Function ApplyNonOrbital(ByVal z As ComplexNumber, ByVal reflectOdd As Boolean) As ComplexNumber
        Dim iEdge As Integer, iTry As Integer
        Dim isInside As Boolean
        Dim c As ComplexNumber

        If Not m_IsOptimized Then
            Optimize()
        End If

        ' A negative result means z lies in no edge circle, so it is already in the central
        ' polygon and is returned unchanged with IsOdd and Index set to 0.
        iEdge = EdgeIndex(z)
        If iEdge < 0 Then
            Me.IsOdd = 0
            Me.Index = 0
            Return z
        ElseIf iEdge > 0 Then
            z = ComplexNumber.Multiply(z, m_CisInv(iEdge))
        End If

        isInside = False
        ' The table is sorted by Delta, so tiles near the origin are tried first; points beyond
        ' the last tile kept by epsilon find no match.
        For iTry = 0 To m_MobiusCount - 1
            c = m_Mobius(iTry).Mobius.InverseTransform(z)
            If IsInCentralPolygon(c) Then
                z = c
                Me.IsOdd = m_Mobius(iTry).IsOdd
                Me.Index = m_Mobius(iTry).Index
                isInside = True
                Exit For
            End If
        Next iTry
        ' No tile in the table contains z, for example when z is near the disc boundary.
        If Not isInside Then
            Return ComplexConstants.ComplexNaN
        End If

        ' For odd p the edge alternation cannot close up around the polygon, so Index is not
        ' carried and is forced to 0.
        If Not m_IsEvenP Then
            Me.Index = 0
        End If

        ' Rotating back keeps z inside the central polygon, which is rotation-symmetric. An odd
        ' sector step reflects Index to q − Index.
        If iEdge > 0 Then
            z = ComplexNumber.Multiply(z, m_CisAng(iEdge))
            If Me.Index <> 0 AndAlso iEdge Mod 2 <> 0 Then
                Me.Index = WrapQ(-Me.Index)
            End If
        End If
        ' With odd p and even q, the tag becomes the parity itself.
        If Not m_IsEvenP AndAlso m_IsEvenQ Then
            Me.Index = Me.IsOdd
        End If

        ' With even q, odd tiles can be mirrored across the real axis on request.
        If Me.IsOdd = 1 Then
            If reflectOdd AndAlso m_IsEvenQ Then
                z.I = -z.I
            End If
        End If

        Return z
    End Function

    ''' <summary>
    ''' Folds z into the central polygon once, then writes its image under every in-radius tile.
    ''' Parities and indices combine from z's own tile and each target tile.
    ''' </summary>
    Private Function PopulateSymmetryArrayNonOrbital(ByVal z As ComplexNumber, ByVal reflectOdd As Boolean, ByVal symmetryArray() As ComplexNumber) As Integer
        Dim k, iTry, oddSum As Integer
        Dim iEdge As Integer
        Dim c As ComplexNumber
        Dim cn As ComplexNumber

        If m_MobiusInRadius Is Nothing Then
            ErrorMessage = "HyperbolicTiling.InitializeTransformations must be called before calling HyperbolicTiling.PopulateSymmetryArray."
            Return 0
        End If
        ' Two slots are needed per tile: one for the image point and one for its tag.
        If symmetryArray.Length < 2 * m_MobiusInRadiusCount Then
            ErrorMessage = "HyperbolicTiling.PopulateSymmetryArray: the argument array is dimensioned too small."
            Return 0
        End If
        ' Folds without reflection; reflection is applied below from the combined parity.
        z = ApplyNonOrbital(z, False)
        If z.IsNaN() Then
            ErrorMessage = ""
            Return 0
        End If

        k = 0
        For iTry = 0 To m_MobiusInRadiusCount - 1
            c = z
            ' Combined parity: a sum of 1 means exactly one of the two tiles is odd, while 0 or 2
            ' count as even.
            oddSum = Me.IsOdd + m_MobiusInRadius(iTry).IsOdd
            If oddSum = 1 Then
                If reflectOdd AndAlso m_IsEvenQ Then
                    c.I = -c.I
                End If
            Else
                oddSum = 0
            End If
            ' For even p the tag is the difference of the two indices (even parity) or their sum
            ' (odd parity), wrapped into 0..q−1. For odd p with even q, it is the parity. If both
            ' are odd, cn keeps its earlier value.
            If m_IsEvenP Then
                If oddSum = 0 Then
                    iEdge = WrapQ(Me.Index - m_MobiusInRadius(iTry).Index)
                Else
                    iEdge = WrapQ(Me.Index + m_MobiusInRadius(iTry).Index)
                End If
                cn.R = iEdge
            ElseIf m_IsEvenQ Then
                cn.R = oddSum
            End If
            symmetryArray(k) = m_MobiusInRadius(iTry).Mobius.InverseTransform(c)
            k = k + 1
            symmetryArray(k) = cn
            k = k + 1
        Next iTry

        Return m_MobiusInRadiusCount
    End Function

#End Region

#Region " Orbital "

    Private m_AngA As Double
    Private m_AngB As Double
    Private m_AngC As Double
    Private m_SinA As Double
    Private m_SinB As Double
    Private m_DistanceToVertex As Double
    Private m_DistanceToCenter As Double
    Private m_EdgeRadius As Double
    Private m_DistanceToMidpoint As Double
    Private m_MobiusInRadius() As Transform
    Private m_MobiusInRadiusCount As Integer


    ''' <summary>
    ''' Capacity of the carry-over list of tile picks that PopulateSymmetryArrayOrbital defers to
    ''' its next pass.
    ''' </summary>
    Private Const m_PendingMax As Integer = 4000

    Private m_RandomNumberGenerator As MersenneTwister

    Private m_Weights() As Double
    Private m_MobiusIndex() As Integer
    Private m_MobiusIndexPending() As Integer

    Private m_PointCount As Integer
    Private m_SymmetryCount As Integer
    Private m_PendingCount As Integer
    Private m_Symmetry As Integer
    Private m_CisSym() As ComplexNumber

    Private m_Decay As Double
    Private m_WeightThreshold As Double
    ''' <summary>
    ''' The first m_iLow+1 cumulative weights are searched linearly and the rest by binary search;
    ''' m_WeightThreshold is the weight at m_iLow.
    ''' </summary>
    Private m_iLow As Integer = 12

    ''' <summary>
    ''' Must follow Initialize, which resets these settings, and precede InitializeWeights, which
    ''' bakes them into m_Symmetry.
    ''' </summary>
    Public Function InitializeSymmetry(ByVal symmetry As Integer, ByVal dihedral As Boolean) As Boolean
        If m_Mobius Is Nothing Then
            ErrorMessage = "HyperbolicTiling.Initialize must be called before calling HyperbolicTiling.InitializeSymmetry."
            Return False
        End If
        If m_Weights IsNot Nothing Then
            ErrorMessage = "HyperbolicTiling.InitializeSymmetry must be called before calling HyperbolicTiling.InitializeWeights."
            Return False
        End If
        ' symmetry must divide p exactly. For example, with p = 6, 3 is accepted and 4 is rejected
        ' because (6\4)*4 = 4.
        If symmetry <= 0 OrElse (m_P \ symmetry) * symmetry <> m_P Then
            ErrorMessage = "HyperbolicTiling.InitializeSymmetry: symmetry must be a divisor of P."
            Return False
        End If

        InjectSymmetry = symmetry
        InjectDihedral = dihedral

        Return True
    End Function

    ''' <summary>
    ''' Builds the cumulative tile distribution used by the orbital methods, plus the symmetry
    ''' rotations and buffers. It can run only once per Initialize.
    ''' </summary>
    Public Function InitializeWeights(ByVal power As Double, ByVal factor As Double, ByVal decay As Double) As Boolean
        Dim omegaA, outerAngle As Double
        Dim ignore As Double
        Dim I, iOuter As Integer
        Dim cisOuter As ComplexNumber, cisInv1 As ComplexNumber
        Dim centerArray() As ComplexNumber, arrayOuter() As ComplexNumber
        Dim sum As Double
        Dim sumSqr As Double
        Dim area As Double
        Dim c As Double
        Dim cTry As ComplexNumber
        Dim radius As Double

        If m_Mobius Is Nothing Then
            ErrorMessage = "HyperbolicTiling.Initialize must be called before calling HyperbolicTiling.InitializeWeights."
            Return False
        End If


        If m_Weights IsNot Nothing Then
            ErrorMessage = "HyperbolicTiling.InitializeWeights must be called before calling HyperbolicTiling.Apply or HyperbolicTiling.PopulateSymmetryArray."
            Return False
        End If
        ' Weights are indexed by the pruned, sorted table, so Optimize must run first.
        If Not m_IsOptimized Then
            Optimize()
        End If

        If power <= 0 Then
            power = 1
        End If
        If factor <= 0 Then
            factor = 1
        End If
        If decay < 0 Then
            decay = 0
        End If
        If decay >= 1 Then
            decay = 0.999
        End If

        ReDim m_Weights(m_MobiusCount - 1)

        ' Rotations by one sector step either way, used below to detect tiles on a sector
        ' boundary.
        cisOuter = m_CisAng(1)
        cisInv1 = m_CisInv(1)

        ' Polygon vertices sit at angles π/p + k*2π/p, midway between the edge directions.
        ReDim centerArray(m_P)
        ReDim arrayOuter(m_P)
        omegaA = 2 * m_AngA
        For I = 0 To m_P - 1
            centerArray(I) = ComplexNumber.Multiply _
                (ComplexNumber.Cis(m_AngA + I * omegaA), m_DistanceToVertex)
        Next I

        sumSqr = 0
        For I = 0 To m_MobiusCount - 1

            cTry = m_Mobius(I).Mobius.ForwardTransform0()
            ' A tile whose centre also lands in sector 0 after a one-step rotation lies on a
            ' sector boundary, and rotated copies reach it from both sides, so its weight is
            ' halved.
            If IsInSector0(ComplexNumber.Multiply(cTry, cisOuter)) OrElse _
               IsInSector0(ComplexNumber.Multiply(cTry, cisInv1)) Then
                area = 0.5
            Else
                area = 1
            End If

            For iOuter = 0 To m_P - 1
                arrayOuter(iOuter) = m_Mobius(I).Mobius.ForwardTransform(centerArray(iOuter))
            Next iOuter

            ' Range is the spread from the tile centre to its furthest vertex in squared-modulus
            ' terms; the decay exponent divides by it.
            m_Mobius(I).Range = DistanceSquaredToFurthestVertex(arrayOuter, m_P) - m_Mobius(I).Delta
            ' Each tile's weight is the shoelace area of its straight-edged image polygon in the
            ' disc.
            area = area * AreaOfPolygon(arrayOuter, m_P)
            ' For the central tile, each edge is an inward-bowing arc, so p circular segments
            ' r²/2·(θ − sin θ) are removed. θ is the arc's central angle, from half-chord = vertex
            ' height. factor then scales this tile's weight alone.
            If I = 0 Then
                outerAngle = 2 * Math.Asin(centerArray(0).I / m_EdgeRadius)
                ignore = m_EdgeRadius * m_EdgeRadius * 0.5 * (outerAngle - Math.Sin(outerAngle))
                area = area - m_P * ignore
                area = area * factor
            End If
            m_Weights(I) = area
            sumSqr = sumSqr + area

        Next I

        sum = 0
        If power <> 1 Then
            radius = 1 / power
            For I = 0 To m_MobiusCount - 1
                c = m_Weights(I) / sumSqr
                c = c ^ radius
                m_Weights(I) = c
                sum = sum + c
            Next I
            sumSqr = sum
            sum = 0
        End If
        ' Turns areas into a cumulative distribution (sumSqr holds the plain total). For example,
        ' areas 2, 1, 1 give 0.5, 0.75, 1. With power ≠ 1, the normalised areas are first raised
        ' to 1/power and renormalised.
        For I = 0 To m_MobiusCount - 1
            sum = sum + m_Weights(I) / sumSqr
            m_Weights(I) = sum
        Next I
        ' Pinned to exactly 1 so rounding cannot leave a random draw above the last weight.
        m_Weights(m_MobiusCount - 1) = 1

        ' With 12 or fewer tiles, every draw uses the binary search from index 0.
        If m_iLow < m_MobiusCount Then
            m_WeightThreshold = m_Weights(m_iLow)
        Else
            m_WeightThreshold = 0
            m_iLow = 0
        End If

        ' Base rotational order p/gcd(p,q), raised to its lcm with the injected symmetry. For
        ' example, p = 6 and q = 4 give 3; injecting 2 gives 3·2/gcd(3,2) = 6.
        m_Symmetry = m_P \ GCD(m_P, m_Q)
        If InjectSymmetry <> 1 Then
            m_Symmetry = m_Symmetry * (InjectSymmetry \ _
                         GCD(m_Symmetry, InjectSymmetry))
        End If
        ReDim m_CisSym(m_Symmetry - 1)
        outerAngle = 2 * Math.PI / m_Symmetry
        For I = 0 To m_Symmetry - 1
            m_CisSym(I) = ComplexNumber.Cis(I * outerAngle)
        Next I

        ' Points per pass equals 1 over the central tile's probability, rounded up. For example, a
        ' first weight of 0.05 gives 20 points.
        m_PointCount = CInt(Math.Ceiling(1 / m_Weights(0)))
        ReDim m_MobiusIndex(m_PointCount - 1)
        ReDim m_MobiusIndexPending(m_PendingMax - 1)
        m_PendingCount = 0

        m_Decay = decay
        m_RandomNumberGenerator = New MersenneTwister()
        ' Total pairs PopulateSymmetryArrayOrbital can write, which is also the bound its array
        ' check uses.
        m_SymmetryCount = m_PointCount * m_Symmetry
        If InjectDihedral Then
            m_SymmetryCount = m_SymmetryCount * 2
        End If

        Return True
    End Function

    ''' <summary>
    ''' Euclid's algorithm after ordering the arguments so a ≥ b; GCD(a, 0) returns a.
    ''' </summary>
    Private Function GCD(ByVal a As Integer, ByVal b As Integer) As Integer
        Dim t As Integer

        If a < b Then
            t = a : a = b : b = t
        End If
        Do Until b = 0
            t = a Mod b : a = b : b = t
        Loop

        Return a
    End Function

    ''' <summary>
    ''' Scatters z from the central polygon to one random tile. It applies a random symmetry
    ''' rotation, an optional random mirror, and a weighted tile pick, then conjugates the tile's
    ''' map by a random sector rotation.
    ''' </summary>
    Private Function ApplyOrbital(ByVal z As ComplexNumber, ByVal reflectOdd As Boolean) As ComplexNumber
        Dim iTry, i As Integer
        Dim iHgh As Integer
        Dim random1 As Double
        Dim iOuter As Integer

        iOuter = m_RandomNumberGenerator.Next(m_Symmetry)
        If iOuter <> 0 Then
            z = ComplexNumber.Multiply(z, m_CisSym(iOuter))
        End If

        If InjectDihedral AndAlso m_RandomNumberGenerator.NextBoolean() Then
            z.I = -z.I
        End If

        ' A draw at or below the threshold is searched linearly among the first tiles, which hold
        ' most of the weight after sorting nearest first.
        random1 = m_RandomNumberGenerator.NextDouble()
        If random1 > m_WeightThreshold Then
            ' Binary search for the first cumulative weight ≥ random1. For example, with weights
            ' 0.5, 0.75, 1 and m_iLow = 0, the draw 0.6 narrows to iTry = 0 and then steps to 1.
            iTry = m_iLow : iHgh = m_MobiusCount
            While iTry < iHgh - 1
                i = (iTry + iHgh) \ 2
                If random1 < m_Weights(i) Then
                    iHgh = i
                Else
                    iTry = i
                End If
            End While
            If random1 > m_Weights(iTry) Then
                iTry = iTry + 1
            End If
        Else
            iTry = 0
            Do While random1 > m_Weights(iTry)
                iTry = iTry + 1
            Loop
        End If

        ' Rotating into sector 0, applying the sector-0 tile and rotating back places the tile in
        ' sector i.
        i = m_RandomNumberGenerator.Next(m_P)
        If i > 0 Then
            z = ComplexNumber.Multiply(z, m_CisInv(i))
        End If

        With m_Mobius(iTry)
            z = .Mobius.ForwardTransform(z)

            Me.IsOdd = .IsOdd
            Me.Index = .Index

            If m_Decay <> 0 Then
                Dim distSqr, decay As Double
                distSqr = z.R * z.R + z.I * z.I
                If distSqr > .Delta Then
                    ' Survival probability falls off geometrically past the tile centre. For
                    ' example, with decay 0.5, a point halfway through Range survives with
                    ' probability 0.5^0.5 ≈ 0.71; rejected points return NaN.
                    decay = (1 - m_Decay) ^ ((distSqr - .Delta) / .Range)
                    If m_RandomNumberGenerator.NextDouble() > decay Then
                        Return ComplexConstants.ComplexNaN
                    End If
                End If
            End If

        End With

        If Not m_IsEvenP Then
            Me.Index = 0
        End If

        ' Index and parity adjustments match those in ApplyNonOrbital, so both modes tag tiles the
        ' same way.
        If i > 0 Then
            z = ComplexNumber.Multiply(z, m_CisAng(i))
            If Me.Index <> 0 AndAlso i Mod 2 <> 0 Then
                Me.Index = WrapQ(-Me.Index)
            End If
        End If
        If Not m_IsEvenP AndAlso m_IsEvenQ Then
            Me.Index = Me.IsOdd
        End If

        If Me.IsOdd = 1 Then
            If reflectOdd AndAlso m_IsEvenQ Then
                z.I = -z.I
            End If
        End If

        Return z
    End Function

    ''' <summary>
    ''' For each symmetry rotation, and for each mirror when dihedral is set, draws m_PointCount
    ''' tile picks. Repeats within a pass are deferred to later passes instead of being lost.
    ''' </summary>
    Private Function PopulateSymmetryArrayOrbital(ByVal z As ComplexNumber, ByVal reflectOdd As Boolean, ByVal symmetryArray() As ComplexNumber) As Integer

        If m_Weights Is Nothing Then
            ErrorMessage = "HyperbolicTiling.InitializeWeights must be called before calling HyperbolicTiling.PopulateSymmetryArray."
            Return 0
        End If
        ' The maximum output is m_Symmetry × (1 or 2) passes × m_PointCount pairs, which is
        ' exactly 2*m_SymmetryCount entries.
        If symmetryArray.Length < 2 * m_SymmetryCount Then
            ErrorMessage = "HyperbolicTiling.PopulateSymmetryArray: the argument array is dimensioned too small."
            Return 0
        End If

        Dim i, iTry, iPoint, iOuter As Integer, k As Integer, i0 As Integer
        Dim iSym, kPending As Integer
        Dim iTryL, iTryH, iHgh As Integer
        Dim random1 As Double
        Dim iInvert As Integer
        Dim c As ComplexNumber
        Dim zStart As ComplexNumber
        Dim i1 As Integer
        Dim cn As ComplexNumber

        zStart = z
        If InjectDihedral Then
            i1 = 1
        Else
            i1 = 0
        End If

        k = 0
        For iSym = 0 To m_Symmetry - 1

            z = ComplexNumber.Multiply(zStart, m_CisSym(iSym))

            For iInvert = 0 To i1

                If iInvert <> 0 Then
                    z.I = -z.I
                End If

                ' Per-pass cursors: iPoint counts distinct tiles used, iOuter reads the
                ' carried-over list, and kPending writes the list for the next pass.
                iPoint = 0
                kPending = 0
                iOuter = 0
                For i0 = 0 To m_PointCount - 1

                    ' Carried-over picks from the previous pass (or the previous call, because
                    ' m_PendingCount persists) are consumed before new random draws.
                    If iOuter < m_PendingCount Then
                        iTry = m_MobiusIndexPending(iOuter)
                        iOuter = iOuter + 1
                    Else
                        random1 = m_RandomNumberGenerator.NextDouble()
                        If random1 > m_WeightThreshold Then
                            iTryL = m_iLow : iHgh = m_MobiusCount
                            While iTryL < iHgh - 1
                                iTryH = (iTryL + iHgh) \ 2
                                If random1 < m_Weights(iTryH) Then
                                    iHgh = iTryH
                                Else
                                    iTryL = iTryH
                                End If
                            End While
                            If random1 > m_Weights(iTryL) Then
                                iTry = iTryL + 1
                            Else
                                iTry = iTryL
                            End If

                        Else
                            iTry = 0
                            Do While random1 > m_Weights(iTry)
                                iTry = iTry + 1
                            Loop
                        End If

                    End If

                    ' A tile already used in this pass is deferred while capacity lasts. The list
                    ' is read at iOuter and rewritten at kPending in the same array; kPending
                    ' stays ≤ iOuter while unread entries remain, so nothing unread is
                    ' overwritten.
                    For j As Integer = 0 To iPoint - 1
                        If iTry = m_MobiusIndex(j) Then
                            If kPending < m_PendingMax Then
                                m_MobiusIndexPending(kPending) = iTry
                                kPending = kPending + 1
                            End If
                            GoTo NextTry
                        End If
                    Next j

                    ' output transform
                    c = z
                    ' A fresh sector rotation for each point; otherwise the steps match
                    ' ApplyOrbital.
                    i = m_RandomNumberGenerator.Next(m_P)
                    If i > 0 Then
                        c = ComplexNumber.Multiply(c, m_CisInv(i))
                    End If

                    With m_Mobius(iTry)
                        c = .Mobius.ForwardTransform(c)
                        Me.IsOdd = .IsOdd
                        Me.Index = .Index

                        ' A point rejected by decay is neither written nor recorded as used, and
                        ' it is not deferred.
                        If m_Decay <> 0 Then
                            Dim distSqr, decay As Double
                            distSqr = c.R * c.R + c.I * c.I
                            If distSqr > .Delta Then
                                decay = (1 - m_Decay) ^ ((distSqr - .Delta) / .Range)
                                If m_RandomNumberGenerator.NextDouble() > decay Then
                                    GoTo NextTry
                                End If
                            End If
                        End If
                    End With

                    If Not m_IsEvenP Then
                        Me.Index = 0
                    End If

                    If i > 0 Then
                        c = ComplexNumber.Multiply(c, m_CisAng(i))
                        If Me.Index <> 0 AndAlso i Mod 2 <> 0 Then
                            Me.Index = WrapQ(-Me.Index)
                        End If
                    End If
                    If Not m_IsEvenP AndAlso m_IsEvenQ Then
                        Me.Index = Me.IsOdd
                    End If
                    ' The tag records the adjusted Index in its R field, as in the non-orbital
                    ' tags.
                    cn.R = Me.Index

                    If Me.IsOdd = 1 Then
                        If reflectOdd AndAlso m_IsEvenQ Then
                            c.I = -c.I
                        End If
                    End If

                    symmetryArray(k) = c
                    k = k + 1
                    symmetryArray(k) = cn
                    k = k + 1

                    m_MobiusIndex(iPoint) = iTry
                    iPoint = iPoint + 1
NextTry:
                Next i0

                ' Unread carried-over picks move down behind the newly deferred ones; j ≥ iOuter ≥
                ' kPending, so the move never overwrites an unread entry.
                If iOuter < m_PendingCount Then
                    For j As Integer = iOuter To m_PendingCount - 1
                        m_MobiusIndexPending(kPending) = m_MobiusIndexPending(j)
                        kPending = kPending + 1
                    Next j
                End If
                m_PendingCount = kPending

            Next iInvert

        Next iSym

        ' Two array slots per point, so this is the number of points written.
        Return k \ 2
    End Function

#End Region

#Region " Generic Utilities "

    ''' <summary>
    ''' Returns the first k where z lies inside edge circle k but not inside circle k+1 (wrapping to
    ''' 0), which is the sector whose rotation by m_CisInv(k) brings z to sector 0. It returns −1
    ''' when no such k exists, such as for points in the central polygon.
    ''' </summary>
    Private Function EdgeIndex(ByVal z As ComplexNumber) As Integer
        Dim j0, j1 As Double, k, k0, k1 As Integer
        Dim deltaR, deltaI As Double

        k0 = 0
        deltaR = z.R - m_Center(k0).R : deltaI = z.I - m_Center(k0).I
        j0 = deltaR * deltaR + deltaI * deltaI
        For k = 0 To m_P - 1
            If k = m_P - 1 Then
                k1 = 0
            Else
                k1 = k + 1
            End If
            deltaR = z.R - m_Center(k1).R : deltaI = z.I - m_Center(k1).I
            j1 = deltaR * deltaR + deltaI * deltaI
            If j0 < m_RadiusSqr AndAlso j1 >= m_RadiusSqr Then
                Return k
            End If
            j0 = j1
        Next k

        Return -1
    End Function

    ''' <summary>
    ''' Sector 0 here means inside or on edge circle 0 and outside or on edge circle 1, with a 1e-12
    ''' tolerance so boundary points count.
    ''' </summary>
    Private Function IsInSector0(ByVal z As ComplexNumber) As Boolean
        Dim j0, j1 As Double
        Dim deltaR, deltaI As Double

        deltaR = z.R - m_Center(0).R : deltaI = z.I - m_Center(0).I
        j0 = deltaR * deltaR + deltaI * deltaI
        deltaR = z.R - m_Center(1).R : deltaI = z.I - m_Center(1).I
        j1 = deltaR * deltaR + deltaI * deltaI
        If j0 <= m_RadiusSqr + 0.000000000001 AndAlso _
           j1 >= m_RadiusSqr - 0.000000000001 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True when z is outside every edge circle; points within 1e-12 of an edge still count as
    ''' inside.
    ''' </summary>
    Public Function IsInCentralPolygon(ByVal z As ComplexNumber) As Boolean
        Dim j0 As Double
        Dim deltaR, deltaI As Double
        Dim k As Integer

        For k = 0 To m_P - 1
            deltaR = z.R - m_Center(k).R : deltaI = z.I - m_Center(k).I
            j0 = deltaR * deltaR + deltaI * deltaI
            If j0 < m_RadiusSqr - 0.000000000001 Then
                Return False
            End If
        Next k

        Return True
    End Function

    ''' <summary>
    ''' The disc isometry z -> (z + a) / (conj(a) z + 1), which moves the origin to a.
    ''' </summary>
    Private Function Translation(ByVal a As ComplexNumber) As MobiusTransform
        Dim result As MobiusTransform

        result.A = ComplexConstants.ComplexOne : result.B = a
        result.C = ComplexNumber.Conj(a) : result.D = ComplexConstants.ComplexOne

        Return result
    End Function

    ''' <summary>
    ''' Uses A = e^{iθ/2} and D = e^{−iθ/2}, so z maps to e^{iθ}z with unit determinant; θ = π gives
    ''' z → −z.
    ''' </summary>
    Private Function Rotation(ByVal angle As Double) As MobiusTransform
        Dim result As MobiusTransform

        Dim j As New ComplexNumber(0, 0.5)
        result.A = ComplexNumber.Exp(ComplexNumber.Multiply(j, angle)) : result.B = ComplexConstants.ComplexZero
        result.C = ComplexConstants.ComplexZero : j = New ComplexNumber(0, -0.5)
        result.D = ComplexNumber.Exp(ComplexNumber.Multiply(j, angle))

        Return result
    End Function

    ''' <summary>
    ''' Performs one wrap into 0..q−1, so it is correct only for inputs in −q..2q−1; every caller
    ''' stays in that range.
    ''' </summary>
    Private Function WrapQ(ByVal i As Integer) As Short
        If i < 0 Then
            i += m_Q
        ElseIf i >= m_Q Then
            i -= m_Q
        End If
        Return CShort(i)
    End Function


    ''' <summary>
    ''' Shoelace formula over the vertices in order, closing from the last vertex back to the first;
    ''' the absolute value makes vertex orientation irrelevant.
    ''' </summary>
    Private Function AreaOfPolygon(ByVal p() As ComplexNumber, ByVal count As Integer) As Double
        Dim I, I0 As Integer, area As Double

        area = 0
        For I = 0 To count - 1
            If I = 0 Then
                I0 = count - 1
            Else
                I0 = I - 1
            End If
            area = area + (p(I0).R * p(I).I - p(I0).I * p(I).R)
        Next I
        If area < 0 Then
            area = -area
        End If

        Return 0.5 * area
    End Function

    ''' <summary>
    ''' Largest squared modulus among the first count points, or 0 when count is 0.
    ''' </summary>
    Private Function DistanceSquaredToFurthestVertex(ByVal p() As ComplexNumber, ByVal count As Integer) As Double
        Dim I As Integer, d, dMax As Double

        dMax = 0
        For I = 0 To count - 1
            d = p(I).R * p(I).R + p(I).I * p(I).I
            If d > dMax Then
                dMax = d
            End If
        Next I

        Return dMax
    End Function


#End Region

End Class
End Namespace
