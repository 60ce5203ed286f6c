' Folds points onto one base triangle through a table of affine maps: the triangle is the part of
' the right wedge |y| <= x with x <= 1/3. Initialize(epsilon) clamps its parameter and fills
' m_Affine and m_Index with forward maps that place copies of that triangle inside the wedge,
' level by level toward x = 1. The first Apply replaces the table with its inverses, so
' LookupTransformations, which reads the forward maps, only works between Initialize and the first
' Apply. Apply turns a point into the right wedge, finds an inverse map that lands it in the base
' triangle, turns it back and records the tile's class in Index.
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
Public Class SquareLimit

    ''' <summary>
    ''' Class 0, 1 or 2 of the tile matched by the last non-orbital Apply, after the odd-sector
    ''' remap; it keeps its old value when no tile matches.
    ''' </summary>
    Public Index As Integer = 0

    ''' <summary>
    ''' Set when a public method is called before Initialize or out of order; only Reset clears it.
    ''' </summary>
    Public ErrorMessage As String = ""

    'private member constants
    Private Const m_CountMax As Integer = 100000
    ''' <summary>
    ''' Half-width of the base triangle, which spans x from 0 to 1/3 with corners b1 and b2 at (1/3,
    ''' 1/3) and (1/3, -1/3).
    ''' </summary>
    Private Const m_CentralRadius As Double = 1.0# / 3.0#

    'private member variables
    Private m_Epsilon As Double
    ''' <summary>
    ''' Selects the orbital branches in Apply and PopulateSymmetryArray; Initialize(epsilon) sets it
    ''' False.
    ''' </summary>
    Private m_IsOrbital As Boolean
    Private m_RadiusSqr As Double
    ''' <summary>
    ''' m_CisAng(k) is a turn by k quarter turns and m_CisInv(k) is its reciprocal, used to move a
    ''' point into sector 0 and back.
    ''' </summary>
    Private m_CisAng() As ComplexNumber
    Private m_CisInv() As ComplexNumber
    ''' <summary>
    ''' Forward tile maps until the first Apply and inverse maps after it (see m_IsOptimized); entry
    ''' 0 is the identity, so the base triangle is itself a tile.
    ''' </summary>
    Private m_Affine() As AffineTransform
    Private m_AffineCount As Integer = 0
    ''' <summary>
    ''' Tile class of each m_Affine entry, 0, 1 or 2.
    ''' </summary>
    Private m_Index() As Integer
    ''' <summary>
    ''' Swaps classes 0 and 2 and keeps 1; used for points that came from sector 1 or 3.
    ''' </summary>
    Private m_IndexMap() As Integer
    ''' <summary>
    ''' True once Optimize has replaced m_Affine with its inverses.
    ''' </summary>
    Private m_IsOptimized As Boolean

    ''' <summary>
    ''' Drops the tables, so Apply, PopulateSymmetryArray and LookupTransformations refuse to run
    ''' until Initialize is called again.
    ''' </summary>
    Public Sub Reset()
        m_CisAng = Nothing
        m_CisInv = Nothing
        m_Affine = Nothing
        m_Index = Nothing
        m_IndexMap = Nothing
        m_AffineCount = 0
        m_IsOptimized = False
        ErrorMessage = ""
    End Sub

    ''' <summary>
    ''' Clamps epsilon to [0.0001, 0.25] and rebuilds the tables. Epsilon sets how near to x = 1 the
    ''' levels reach, so a smaller value adds levels and entries.
    ''' </summary>
    Public Function Initialize(ByVal epsilon As Double) As Boolean
        If epsilon < 0.0001 Then
            epsilon = 0.0001
        End If
        If epsilon > 0.25 Then
            epsilon = 0.25
        End If
        m_Epsilon = epsilon
        m_IsOrbital = False

        Initialize()

        Return True
    End Function

    ''' <summary>
    ''' Combines a reflection across the real axis with a scale by factor and a turn by ang; the
    ''' translation by -p and back by p makes the scale and turn act about p.
    ''' </summary>
    Private Function GenerateTransform(ByVal p As ComplexNumber, ByVal factor As Double, ByVal ang As Double) As AffineTransform
        Dim t As AffineTransform = AffineTransform.Identity()
        t.ReflectAboutXAxis()
        t.Translate(-p)
        t.Scale(factor)
        t.Rotate(ang)
        t.Translate(p)
        Return t
    End Function

    ''' <summary>
    ''' Each pass of the outer loop is one level: the six generators are scaled by scale and moved
    ''' to centr, and each image is then repeated up and down in steps of dy while it stays in
    ''' sector 0.
    ''' </summary>
    Private Sub Initialize()

        Dim quarter As Double = Math.PI / 2
        ReDim m_CisAng(3)
        ReDim m_CisInv(3)
        For i As Integer = 0 To 3
            Dim c As ComplexNumber = ComplexNumber.Cis(i * quarter)
            m_CisAng(i) = c
            m_CisInv(i) = ComplexNumber.Recip(c)
        Next i

        ' b1 and b2 are the base triangle's upper and lower corners. p0 = (1/6, 0) lies inside the
        ' triangle and acts as a probe: its image decides whether a tile lies in sector 0.
        Dim q As Double = m_CentralRadius
        Dim b0 As New ComplexNumber(0.0, 0.0)
        Dim b1 As New ComplexNumber(q, q)
        Dim b2 As New ComplexNumber(q, -q)
        Dim p0 As New ComplexNumber(q / 2.0, 0.0)
        Dim rs As Double = Math.Sqrt(2) / 2
        Dim ang1 As Double = Math.PI / 4.0
        Dim ang2 As Double = -ang1

        ' Six generators: the two single maps and all four products of pairs.
        Dim affine(5) As AffineTransform
        affine(0) = GenerateTransform(b1, rs, ang1)
        affine(1) = GenerateTransform(b2, rs, ang2)
        affine(2) = AffineTransform.Multiply(affine(0), affine(0))
        affine(3) = AffineTransform.Multiply(affine(0), affine(1))
        affine(4) = AffineTransform.Multiply(affine(1), affine(0))
        affine(5) = AffineTransform.Multiply(affine(1), affine(1))

        ' Class given to each generator's tiles, stored in m_Index.
        Dim sgn(5) As Integer
        sgn(0) = 2
        sgn(1) = 1
        sgn(2) = 0
        sgn(3) = 1
        sgn(4) = 2
        sgn(5) = 0
        ReDim m_IndexMap(2)
        m_IndexMap(0) = 2
        m_IndexMap(1) = 1
        m_IndexMap(2) = 0

        ' The arrays start at m_CountMax entries and are trimmed after the loop.
        ReDim m_Affine(m_CountMax - 1)
        ReDim m_Index(m_CountMax - 1)
        m_Affine(0) = AffineTransform.Identity()
        m_Index(0) = 0
        m_AffineCount = 1
        m_IsOptimized = False

        ' scale, dy and vel halve after each level, so centr.R runs 0, 0.5, 0.75, 0.875 and so on
        ' toward 1.
        Dim scale As Double = 1.0
        Dim dy As Double = 2.0 * q
        Dim centr As New ComplexNumber(0.0, 0.0)
        Dim vel As New ComplexNumber(1.5 * q, -0.5 * q)

        ' With epsilon = 0.25, levels are built at centr.R = 0 and 0.5. At 0.75 the test 0.75 +
        ' 0.25 < 1 fails, so only two levels are built.
        While centr.R + m_Epsilon < 1.0
            Dim center As AffineTransform = AffineTransform.Identity()
            center.Scale(scale)
            center.Translate(centr)
            For m As Integer = 0 To 5
                Dim t As AffineTransform = AffineTransform.Multiply(center, affine(m))
                Dim p As ComplexNumber = t.ForwardTransform(p0)

                Dim mapIndex As Integer = sgn(m)

                ' Walks upward from the unshifted tile. Moving t and the probe by the same dy
                ' keeps p equal to t applied to p0 without recomputing it.
                Do While IsInSector0(p)
                    m_Affine(m_AffineCount) = t
                    m_Index(m_AffineCount) = mapIndex
                    m_AffineCount += 1
                    ' Exit While leaves both inner loops and the level loop, so the table stops at
                    ' exactly m_CountMax entries.
                    If m_AffineCount = m_CountMax Then
                        Exit While
                    End If

                    t.Translate(0, dy)
                    p.I += dy
                Loop

                ' The downward walk starts one step below the unshifted tile, so that tile is not
                ' recorded twice.
                t = AffineTransform.Multiply(center, affine(m))
                t.Translate(0, -dy)
                p = t.ForwardTransform(p0)

                Do While IsInSector0(p)
                    m_Affine(m_AffineCount) = t
                    m_Index(m_AffineCount) = mapIndex
                    m_AffineCount += 1
                    If m_AffineCount = m_CountMax Then
                        Exit While
                    End If

                    t.Translate(0, -dy)
                    p.I -= dy
                Loop
            Next m

            centr.R += vel.R
            centr.I += vel.I
            vel.R /= 2.0
            vel.I /= 2.0
            scale /= 2.0
            dy /= 2.0
        End While
        ' Trims the arrays to the filled entries; m_AffineCount is at least 1 because of the
        ' identity entry.
        ReDim Preserve m_Affine(m_AffineCount - 1)
        ReDim Preserve m_Index(m_AffineCount - 1)
    End Sub

    ''' <summary>
    ''' Inverts each map in place so Apply can carry a point back to the base triangle; the forward
    ''' maps are gone until Initialize runs again.
    ''' </summary>
    Private Sub Optimize()
        For i As Integer = 0 To m_AffineCount - 1
            m_Affine(i) = m_Affine(i).Inverse()
        Next i
        m_IsOptimized = True
    End Sub

    ''' <summary>
    ''' Replaces z with its folded image, which is NaN in the non-orbital branch when no tile
    ''' matches. Returns False only when Initialize has not been run.
    ''' </summary>
    Public Function Apply(ByRef z As ComplexNumber) As Boolean
        If m_Affine Is Nothing Then
            ErrorMessage = "SquareLimit.Initialize must be called before calling SquareLimit.Apply."
            Return False
        End If
        If m_IsOrbital Then
            z = ApplyOrbital(z)
        Else
            z = ApplyNonOrbital(z)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns 0 with ErrorMessage set when the tables are empty; otherwise it dispatches on
    ''' m_IsOrbital, as Apply does.
    ''' </summary>
    Public Function PopulateSymmetryArray(ByVal z As ComplexNumber, ByVal reflectOdd As Boolean, ByVal symmetryArray() As ComplexNumber) As Integer
        If m_Affine Is Nothing Then
            ErrorMessage = "SquareLimit.Initialize must be called before calling SquareLimit.PopulateSymmetryArray."
            Return 0
        End If
        If m_IsOrbital Then
            Return PopulateSymmetryArrayOrbital(z, symmetryArray)
        Else
            Return PopulateSymmetryArrayNonOrbital(z, symmetryArray)
        End If
    End Function

    Private Function InitializeTransformations() As Boolean
    End Function

    ''' <summary>
    ''' Example: z = (0.2, 0.5) is in sector 1. Multiplying by m_CisInv(1) = -i gives (0.5, -0.2) in
    ''' sector 0. After the match the result is turned back by i, and its class goes through
    ''' m_IndexMap.
    ''' </summary>
    Private Function ApplyNonOrbital(ByVal z As ComplexNumber) As ComplexNumber
        ' Inversion happens on first use, and after it LookupTransformations refuses to run.
        If Not m_IsOptimized Then
            Optimize()
        End If

        Dim sector As Integer = ComputeSector(z)

        If sector > 0 Then
            z *= m_CisInv(sector)
        End If

        Dim found As Boolean = False
        Dim i As Integer

        ' Table order decides ties: the identity entry wins for points already in the base
        ' triangle, and earlier levels win over later ones on shared edges.
        For i = 0 To m_AffineCount - 1
            Dim u As ComplexNumber = m_Affine(i).ForwardTransform(z)
            If IsInBaseTriangle(u) Then
                z = u
                Index = m_Index(i)
                found = True
                Exit For
            End If
        Next i

        ' A point outside every tile yields NaN and leaves Index unchanged.
        If Not found Then
            Return ComplexConstants.ComplexNaN
        End If

        If sector > 0 Then
            z *= m_CisAng(sector)
            If sector = 1 OrElse sector = 3 Then
                Index = m_IndexMap(Index)
            End If
        End If

        Return z
    End Function

    Private Function PopulateSymmetryArrayNonOrbital(ByVal z As ComplexNumber, ByVal symmetryArray() As ComplexNumber) As Integer
    End Function

    ''' <summary>
    ''' Returns 44 maps: the first 11 forward entries, each conjugated by a turn of j quarter turns
    ''' for j = 0 to 3. For odd j the class is remapped, as in ApplyNonOrbital. Since entry 0 is the
    ''' identity, s(0) to s(3) are conjugates of the identity.
    ''' </summary>
    Public Function LookupTransformations(ByRef s() As AffineTransform, ByRef indexes() As Integer) As Boolean
        If m_Affine Is Nothing Then
            ErrorMessage = "SquareLimit.Initialize must be called before calling SquareLimit.LookupTransformations."
            Return False
        End If
        If m_IsOptimized Then
            ErrorMessage = "SquareLimit.LookupTransformations must be called immediately after calling SquareLimit.Initialize."
            Return False
        End If

        Dim quarter As Double = Math.PI / 2
        Dim N As Integer = 44
        ReDim s(N - 1)
        ReDim indexes(N - 1)
        Dim c As Integer = 0

        ' Reads m_Affine(0) through m_Affine(10), so the build must have produced at least 11
        ' entries.
        For i As Integer = 0 To 10
            For j As Integer = 0 To 3
                Dim t As AffineTransform = AffineTransform.Identity()
                Dim k As Integer = m_Index(i)
                t.Rotate(-j * quarter)
                t = AffineTransform.Multiply(m_Affine(i), t)
                t.Rotate(j * quarter)
                If j = 1 OrElse j = 3 Then
                    k = m_IndexMap(k)
                End If
                s(c) = t
                indexes(c) = k
                c += 1
            Next j
        Next i
        Return True
    End Function

    Public Function InitializeWeights(ByVal power As Double) As Boolean
    End Function

    Private Function ApplyOrbital(ByVal z As ComplexNumber) As ComplexNumber
    End Function

    Private Function PopulateSymmetryArrayOrbital(ByVal z As ComplexNumber, ByVal symmetryArray() As ComplexNumber) As Integer
    End Function

    ''' <summary>
    ''' Splits the plane along y = x and y = -x into four wedges numbered counter-clockwise from the
    ''' right: 0 where x &gt;= |y|, then 1 top, 2 left and 3 bottom. Diagonal points go to 0 or 2;
    ''' for example (1, 1) gives 0 and (-1, 1) gives 2. The origin gives 0.
    ''' </summary>
    Private Function ComputeSector(ByVal z As ComplexNumber) As Integer
        If z.R >= 0 Then
            If z.I >= 0 Then
                If z.R >= z.I Then
                    Return 0
                Else
                    Return 1
                End If
            Else
                If z.R >= -z.I Then
                    Return 0
                Else
                    Return 3
                End If
            End If
        Else
            If z.I >= 0 Then
                If -z.R >= z.I Then
                    Return 2
                Else
                    Return 1
                End If
            Else
                If -z.R >= -z.I Then
                    Return 2
                Else
                    Return 3
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same test as sector 0 in ComputeSector: x &gt;= |y|.
    ''' </summary>
    Private Function IsInSector0(ByVal z As ComplexNumber) As Boolean
        If z.R >= 0 Then
            If z.I >= 0 Then
                If z.R >= z.I Then
                    Return True
                End If
            Else
                If z.R >= -z.I Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sector 0 cut at x &lt;= 1/3, which is the triangle (0,0), (1/3,1/3), (1/3,-1/3). The 1e-12
    ''' slack keeps points that rounding moves just past the x = 1/3 edge.
    ''' </summary>
    Private Function IsInBaseTriangle(ByVal z As ComplexNumber) As Boolean
        If z.R >= 0 Then
            If z.I >= 0 Then
                If z.R >= z.I Then
                    Return (z.R <= m_CentralRadius + 0.000000000001)
                End If
            Else
                If z.R >= -z.I Then
                    Return (z.R <= m_CentralRadius + 0.000000000001)
                End If
            End If
        End If

        Return False
    End Function

End Class
End Namespace
