Imports System.Math
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.LSystemTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Public Class Fractal

#Region " Sample Point Processing "

    'Remarks:
    '   This functions assumes the following sample layout pattern:
    '
    '        0--0             The "0"s represent the 4 corner sample points and the "-"s and "|"s
    '        |..|             represent the lines joining these points. The "."s represent points
    '        |..|             which need to be resolved later. The algoritm will fill in these points
    '        |..|             by recursive subdivision of the 4 corner points in an area which is either
    '        0--0             (delta-1)x(delta-1) or (2*delta-1)x(2*delta-1).
    '
    '    The function analyzes the sample point pattern starting with a 2x2 area,
    '    then increases the area to 4x4, 8x8, 16x16, ...  Analysis stops when the
    '    point pattern has been completed.
    '
    '    Observations have revealed that in practice, the following are true:
    '
    '      When subdividing points, the "dwell" value of a point is always
    '      bounded by the dwell values of the corners of the subdivision area.
    '
    '      Also that generally, blocks of points (subdivision areas) are often
    '      detected for which all points have the same "dwell" value.
    '
    '    To take advantage of this information, the function, while filling
    '    in the pattern, has the ability to compare the 4 corner points of blocks
    '    of interior points with a subdivision area and, if all corners of that
    '    area equal the same "dwell" value, then if the rest of the block of
    '    interior points also satisfy this condition, then the whole block is
    '    filled with the corner value.
    '
    '    If the function can detect many such blocks of interior points, then
    '    it can avoid having to compute "dwell" values for these points, as
    '    they can simply "inherit" their "dwell" values from the 4 corner points.
    '    In such cases a significant timing reduction can be realized.
    '

    ' Compare pSE with all points of a sample block except SE, ignoring Magnitude and Angle...
    Private Function CompareSampleBlock(ByRef pSE As SamplePoint, ByVal x As Integer, ByVal y As Integer, ByVal delta As Integer) As Boolean
        ' Any delta above 0 would otherwise index a row or column below 0, so blocks on the first
        ' row or column are never reported as uniform.
        If x = 0 OrElse y = 0 Then Return False ' disallow testing if block is not filled yet
        Dim m, n, i As Integer
        ' IF NOT ALL POINTS DON'T MATCH THEN EXIT 
        ' compare two rightmost columns of block, excluding the SE corner...
        For m = delta To 0 Step -2
            ' The step of 2 visits only every other point: the top row (y - delta) at columns
            ' x-delta, x-delta+2, ..., x, and then the left column (x - delta). With delta = 4
            ' these are (y-4, x-4), (y-4, x-2), (y-4, x), (y-2, x-4) and (y, x-4). An odd delta
            ' ends the loop at m = 1, so column x and row y are then not visited.
            i = y - delta
            n = x - m
            ' Angles are compared by sign only. Magnitude, TrapValue and Alternate1Value are not
            ' compared at all, so a block that passes can still differ in those values.
            If _
               pSE.Dwell <> Sample(i, n).Dwell OrElse _
               pSE.RootIndex <> Sample(i, n).RootIndex OrElse _
               pSE.TrapDwell <> Sample(i, n).TrapDwell OrElse _
               pSE.TrapCount <> Sample(i, n).TrapCount OrElse _
               pSE.TrapDelta <> Sample(i, n).TrapDelta OrElse _
               pSE.TrapIndex <> Sample(i, n).TrapIndex OrElse _
               pSE.TrapId <> Sample(i, n).TrapId OrElse _
               pSE.Alternate1Index <> Sample(i, n).Alternate1Index OrElse _
               (pSE.Angle < 0) <> (Sample(i, n).Angle < 0) OrElse _
               (pSE.Alternate1Angle < 0) <> (Sample(i, n).Alternate1Angle < 0) OrElse _
               (pSE.TrapAngle < 0) <> (Sample(i, n).TrapAngle < 0) _
            Then
                Return False
            End If

            ' We can assume that if the first column passes then the corner points pass.
            If m <> delta Then
                i = y - m
                n = x - delta
                If _
                   pSE.Dwell <> Sample(i, n).Dwell OrElse _
                   pSE.RootIndex <> Sample(i, n).RootIndex OrElse _
                   pSE.TrapDwell <> Sample(i, n).TrapDwell OrElse _
                   pSE.TrapCount <> Sample(i, n).TrapCount OrElse _
                   pSE.TrapDelta <> Sample(i, n).TrapDelta OrElse _
                   pSE.TrapIndex <> Sample(i, n).TrapIndex OrElse _
                   pSE.TrapId <> Sample(i, n).TrapId OrElse _
                   pSE.Alternate1Index <> Sample(i, n).Alternate1Index OrElse _
                   (pSE.Angle < 0) <> (Sample(i, n).Angle < 0) OrElse _
                   (pSE.Alternate1Angle < 0) <> (Sample(i, n).Alternate1Angle < 0) OrElse _
                   (pSE.TrapAngle < 0) <> (Sample(i, n).TrapAngle < 0) _
                Then Return False
            End If
        Next

        ' SUCCESS - THE REST OF THE BLOCK SAMPLES MATCH THE CORNER POINTS...
        Return True
    End Function

    ''' <summary>
    ''' Fills the interior of the block whose SE corner is Sample(y, x) from its four corners,
    ''' without computing any dwell. Indexing is Sample(row, column), so y is the row and x the
    ''' column. Discrete fields always come from pSE, which only matches the other corners when they
    ''' agree on those fields, as CompareSampleBlock tests.
    ''' </summary>
    Private Sub FillSampleBlock(ByRef pSE As SamplePoint, ByRef pSW As SamplePoint, ByRef pNE As SamplePoint, ByRef pNW As SamplePoint, ByVal x As Integer, ByVal y As Integer, ByVal delta As Integer, ByVal guess As Integer)
        Dim ifacst, jfacst, ifacmd, jfacmd As Integer

        ' When averaging, each edge point gets the mean of the two corners on its edge, and the
        ' centre gets the mean of all four. Otherwise each new point is a copy of one corner: the
        ' bottom edge gets SW, the right edge gets NE and the centre gets NW.
        If AverageGuessedSamples Then
            Dim py As Integer
            py = y
            Sample(py, x - guess).Dwell = pSE.Dwell
            Sample(py, x - guess).RootIndex = pSE.RootIndex
            Sample(py, x - guess).TrapDwell = pSE.TrapDwell
            Sample(py, x - guess).TrapCount = pSE.TrapCount
            Sample(py, x - guess).TrapDelta = pSE.TrapDelta
            Sample(py, x - guess).TrapIndex = pSE.TrapIndex
            Sample(py, x - guess).TrapId = pSE.TrapId
            Sample(py, x - guess).Alternate1Index = pSE.Alternate1Index
            Sample(py, x - guess).Magnitude = (pSW.Magnitude + pSE.Magnitude) / 2
            Sample(py, x - guess).TrapValue = (pSW.TrapValue + pSE.TrapValue) / 2
            Sample(py, x - guess).Alternate1Value = (pSW.Alternate1Value + pSE.Alternate1Value) / 2
            Sample(py, x - guess).Angle = AverageAngle(pSW.Angle, pSE.Angle)
            Sample(py, x - guess).TrapAngle = AverageAngle(pSW.TrapAngle, pSE.TrapAngle)
            Sample(py, x - guess).Alternate1Angle = AverageAngle(pSW.Alternate1Angle, pSE.Alternate1Angle)
            Dim px As Integer
            py = y - guess
            px = x
            Sample(py, px).Dwell = pSE.Dwell
            Sample(py, px).RootIndex = pSE.RootIndex
            Sample(py, px).TrapDwell = pSE.TrapDwell
            Sample(py, px).TrapCount = pSE.TrapCount
            Sample(py, px).TrapDelta = pSE.TrapDelta
            Sample(py, px).TrapIndex = pSE.TrapIndex
            Sample(py, px).TrapId = pSE.TrapId
            Sample(py, px).Alternate1Index = pSE.Alternate1Index
            Sample(py, px).Magnitude = (pNE.Magnitude + pSE.Magnitude) / 2
            Sample(py, px).TrapValue = (pNE.TrapValue + pSE.TrapValue) / 2
            Sample(py, px).Alternate1Value = (pNE.Alternate1Value + pSE.Alternate1Value) / 2
            Sample(py, px).Angle = AverageAngle(pNE.Angle, pSE.Angle)
            Sample(py, px).TrapAngle = AverageAngle(pNE.TrapAngle, pSE.TrapAngle)
            Sample(py, px).Alternate1Angle = AverageAngle(pNE.Alternate1Angle, pSE.Alternate1Angle)
            py = y - guess
            px = x - guess
            Sample(py, px).Dwell = pSE.Dwell
            Sample(py, px).RootIndex = pSE.RootIndex
            Sample(py, px).TrapDwell = pSE.TrapDwell
            Sample(py, px).TrapCount = pSE.TrapCount
            Sample(py, px).TrapDelta = pSE.TrapDelta
            Sample(py, px).TrapIndex = pSE.TrapIndex
            Sample(py, px).TrapId = pSE.TrapId
            Sample(py, px).Alternate1Index = pSE.Alternate1Index
            Sample(py, px).Magnitude = (pNE.Magnitude + pSE.Magnitude + pSW.Magnitude + pNW.Magnitude) / 4
            Sample(py, px).TrapValue = (pNE.TrapValue + pSE.TrapValue + pSW.TrapValue + pNW.TrapValue) / 4
            Sample(py, px).Alternate1Value = (pNE.Alternate1Value + pSE.Alternate1Value + pSW.Alternate1Value + pNW.Alternate1Value) / 4
            Sample(py, px).Angle = AverageAngle(pNE.Angle, pSE.Angle, pSW.Angle, pNW.Angle)
            Sample(py, px).TrapAngle = AverageAngle(pNE.TrapAngle, pSE.TrapAngle, pSW.TrapAngle, pNW.TrapAngle)
            Sample(py, px).Alternate1Angle = AverageAngle(pNE.Alternate1Angle, pSE.Alternate1Angle, pSW.Alternate1Angle, pNW.Alternate1Angle)
        Else
            Sample(y, x - guess) = pSW
            Sample(y - guess, x) = pNE
            Sample(y - guess, x - guess) = pNW
        End If

        ' Worked example with delta = 8 and guess = 4: this call sets (y, x-4), (y-4, x) and (y-4,
        ' x-4). The four calls then use delta 4 and guess 2, and those use delta 2 and guess 1,
        ' which ends the recursion. Halving both keeps guess at half of delta if it started that
        ' way.
        If delta > 2 Then
            delta \= 2
            guess \= 2
            ifacst = x - delta
            jfacst = y - delta
            ifacmd = ifacst - delta
            jfacmd = jfacst - delta

            ' The four calls fill this block's quadrants. The halfway points on the left edge
            ' (column x - 2*delta) and top edge (row y - 2*delta) are read as corners but are not
            ' written by this call, so those samples must already hold values when it runs.
            FillSampleBlock(Sample(jfacst, ifacst), Sample(jfacst, ifacmd), Sample(jfacmd, ifacst), Sample(jfacmd, ifacmd), ifacst, jfacst, delta, guess)
            FillSampleBlock(Sample(y, ifacst), Sample(y, ifacmd), Sample(jfacst, ifacst), Sample(jfacst, ifacmd), ifacst, y, delta, guess)
            FillSampleBlock(Sample(jfacst, x), Sample(jfacst, ifacst), Sample(jfacmd, x), Sample(jfacmd, ifacst), x, jfacst, delta, guess)
            FillSampleBlock(Sample(y, x), Sample(y, ifacst), Sample(jfacst, x), Sample(jfacst, ifacst), x, y, delta, guess)
        End If
    End Sub

#Region "Angle Averaging Functions"

    Private Function AverageAngle(ByVal v1 As Short, ByVal v2 As Short) As Short
        ' Remarks: 
        '   Accept the encoded int angles (v1 and v2) (units = -32767 to 32767),
        '   and make sure to average the angles properly. For example, if
        '   v1 = 32767 and v2 = -32767, then the average SHOULD be ~ 32767 or -32767,
        '   NOT ~ 0.
        Dim d As Integer
        Dim i1, i2 As Integer
        i1 = v1
        i2 = v2
        d = i1 - i2
        ' The codes span one full turn as 65534 units, so a difference above 32767 means the two
        ' angles are closer across the +/-32767 seam. Shifting the plain mean by 32767, half a
        ' turn, moves it onto that side. For example, v1 = 30000 and v2 = -20000 give a plain mean
        ' of 5000 and a result of -27767.
        If d < -32767 OrElse d > 32767 Then
            d = (i1 + i2) \ 2
            ' A mean of exactly 0, as for v1 = 32767 and v2 = -32767, returns 32767.
            If d <= 0 Then
                Return CShort(d + 32767)
            Else
                Return CShort(d - 32767)
            End If
        Else
            Return CShort((i1 + i2) \ 2)
        End If
    End Function

    Private Function AverageAngle(ByVal v1 As Short, ByVal v2 As Short, ByVal v3 As Short, ByVal v4 As Short) As Short
        ' Remarks: 
        '   Accept the encoded int angles (v1, v2, v3, v4) (units = -32767 to 32767),
        '   and make sure to average the angles properly. For example, if
        '   v1 = 32767 and v2 = -32767, then the average SHOULD be ~ 32767 or -32767,
        '   NOT. However if all angles are negative or positive then no need to convert.
        If (v1 < 0 AndAlso v2 < 0 AndAlso v3 < 0 AndAlso v4 < 0) OrElse _
           (v1 >= 0 AndAlso v2 >= 0 AndAlso v3 >= 0 AndAlso v4 >= 0) _
        Then
            Return CShort((CInt(v1) + CInt(v2) + CInt(v3) + CInt(v4)) \ 4)
        Else
            ' Mixed signs use the vector mean. Each code becomes radians via pi/32767
            ' (9.5877E-05), the sines and cosines are summed, and Atan2 returns an angle in
            ' -pi..pi, which 32767/pi (10430.06) scales back to -32767..32767. Four angles that
            ' cancel give Atan2(0, 0), which is 0.
            Return CShort(Math.Atan2( _
                Math.Sin(v1 * 9.587672516830327E-05) + Math.Sin(v2 * 9.587672516830327E-05) + Math.Sin(v3 * 9.587672516830327E-05) + Math.Sin(v4 * 9.587672516830327E-05), _
                Math.Cos(v1 * 9.587672516830327E-05) + Math.Cos(v2 * 9.587672516830327E-05) + Math.Cos(v3 * 9.587672516830327E-05) + Math.Cos(v4 * 9.587672516830327E-05) _
                ) * 10430.060040584269)
        End If
    End Function

#End Region

#End Region


#Region " Process For Roots "
    Private Sub ProcessRoots()
        Const MaxAngleDelta As Double = 2 * PI / 180

        Dim iRoot, iDupRoot, iSampleCount, iThreshold, iNewCount, jNewRoot, i, j As Integer
        Dim tempIndex As Short
        Dim p, q As Double
        Dim delta As Double
        ' ***************************** : BEGIN ROOT PROCESSING : *****************************

        RootCount = 0
        ' RootCount is cleared before this exit, so when detection is off RootIndex returns -1 for
        ' every sample.
        If (Not (Me.RootDetectionActive AndAlso FractalEquation.IsJulia AndAlso ClassicProcessing <> ProcessingMode.None)) Then
            Exit Sub
        End If

        ' Screen out root candidates whose iCount values are less than the threshold value.
        iThreshold = CInt(PointsProcessed * RootDetectionThreshold)
        iSampleCount = 0 ' keep track of total number of samples that converged.
        For iRoot = 0 To RootsFound - 1 'Find all Roots.
            If Roots(iRoot).Count < iThreshold Then
                ' Remove root candidate from contention.
                Roots(iRoot).Index = -1 'index to the root (will be set later).
            Else
                ' Magnitude holds the squared modulus; both the ordering and the log use it as is.
                Roots(iRoot).Magnitude = Roots(iRoot).Point.I * Roots(iRoot).Point.I + Roots(iRoot).Point.R * Roots(iRoot).Point.R 'update the magnitude**
                Roots(iRoot).Angle = Math.Atan2(Roots(iRoot).Point.I, Roots(iRoot).Point.R) 'update the polar angle**
                ' Atan2 returns -pi..pi; adding 2*pi puts angles in 0..2*pi so that the ordering
                ' runs counter-clockwise from the positive real axis.
                If Roots(iRoot).Angle < 0 Then Roots(iRoot).Angle = Roots(iRoot).Angle + TwoPi
                ' Indices are first given in discovery order, 0 to RootCount-1, and are reordered
                ' below.
                Roots(iRoot).Index = CShort(RootCount) 'set the real root index.
                iSampleCount = iSampleCount + Roots(iRoot).Count 'add the root sample count to the total number of samples that converged to real roots**
                RootCount += 1 'increment the root count
            End If
        Next iRoot

        ' Find close roots within an angle between zero and MaxAngleDelta, and set their Index values to the same value.
        For iRoot = 0 To RootCount - 1
            iNewCount = -1
            For iDupRoot = 0 To RootsFound - 1
                ' Candidates dropped by the threshold have Index -1 and always fail this test.
                ' Indices iRoot to RootCount-1 are all held by unplaced candidates, so jNewRoot
                ' and iNewCount are always set by the end of the scan.
                If Roots(iDupRoot).Index >= iRoot Then
                    If Roots(iDupRoot).Index = iRoot Then jNewRoot = iDupRoot
                    If iNewCount = -1 Then
                        ' Found the first of a pair
                        iNewCount = iDupRoot
                    Else
                        ' If there is a second in this take its place if its magnitude is less
                        p = Roots(iDupRoot).Angle
                        q = Roots(iNewCount).Angle
                        delta = Math.Abs(p - q)
                        ' Distance is measured around the circle, so 359.5 and 0.5 degrees are 1
                        ' degree apart, not 359.
                        If delta > PI Then delta = TwoPi - delta
                        If delta < MaxAngleDelta Then
                            If Roots(iDupRoot).Magnitude < Roots(iNewCount).Magnitude Then iNewCount = iDupRoot
                        Else
                            ' If a better angle is found for the same evenly spaced index then change to that index
                            If p > 2 * PI - MaxAngleDelta Then p = 0
                            If q > 2 * PI - MaxAngleDelta Then q = 0
                            If p < q Then iNewCount = iDupRoot
                        End If
                    End If
                End If
            Next
            tempIndex = Roots(jNewRoot).Index
            Roots(jNewRoot).Index = Roots(iNewCount).Index
            Roots(iNewCount).Index = tempIndex
        Next

        AddInfo("Number of potential roots: " & RootsFound & ".", True)
        AddInfo("Number of roots that passed the threshold test: " & RootCount & ".", True)
        ' Integer / yields a Double here, so PointsProcessed = 0 gives a NaN rate rather than an
        ' exception.
        AddInfo(String.Format( _
            "Number of samples that converged/failed to converge to a root {0}:{1}, success rate: {2:0}%.", iSampleCount, PointsProcessed - iSampleCount, iSampleCount / PointsProcessed * 100), True)
        AddInfo("", True)
        ' Above 32 roots the per-root listing is skipped; each listed index costs a scan of all
        ' RootsFound candidates.
        If RootCount <= 32 Then
            For i = 0 To RootCount - 1
                For j = 0 To RootsFound - 1
                    If Roots(j).Index = i Then
                        ' Angle * 57.2958 converts radians to degrees.
                        AddInfo(String.Format( _
                            "Root[{0}]:" & _
                            ControlChars.NewLine & "   Location in complex plane = ({1}, {2})" & _
                            ControlChars.NewLine & "   Magnitude = {3}" & _
                            ControlChars.NewLine & "   Angle = {4} degrees" & _
                            ControlChars.NewLine & "   Number of samples that converged to this root = {5}" & _
                            ControlChars.NewLine, _
                            i, Roots(j).Point.R, Roots(j).Point.I, Roots(j).Magnitude, Roots(j).Angle * 57.29577951308232, Roots(j).Count), True)
                    End If
                Next
            Next i
        End If

    End Sub

    ''' <summary>
    ''' p.RootIndex is a position in the raw Roots candidate list. The value returned is the
    ''' reordered index from ProcessRoots, which is -1 for candidates that failed the threshold.
    ''' </summary>
    Public Function RootIndex(ByRef p As SamplePoint) As Integer
        If RootCount = 0 Then
            ' No Roots Found ... make sure everyone shares the same reject color.
            Return -1
        ElseIf p.RootIndex <> -1 Then
            ' This sample is attracted to a root 
            Return Roots(p.RootIndex).Index
        Else
            ' This sample did not attract to any root.
            Return -1
        End If
    End Function

#End Region


#Region " Map Data to Image "

    ''' <summary>
    ''' Composites front to back: orbit-trap colour first, then classic colour in whatever coverage
    ''' remains, then the background. iAlphaB is the uncovered fraction, and k, L and m accumulate
    ''' colour weighted by coverage. Worked example: trap red 200 at alpha 0.6 leaves 0.4 uncovered
    ''' with k = 120. Classic red 100 at alpha 0.5 then covers 0.2, leaving 0.2 with k = 140. A
    ''' half-opaque black background covers 0.1 more, leaving 0.1. The result is red 140 / 0.9,
    ''' about 156, with alpha 0.9 * 255, about 230.
    ''' </summary>
    Private Sub MapToImage(ByVal controller As ITaskController)
        Dim i, j As Integer
        Dim iBackAlpha As Single
        Dim iAlphaB, dAlphaB As Single
        Dim iBack As ImageRGB
        Dim k, L, m As Single
        Dim Origin, DeltaX, DeltaY As PointR
        With controller
            .Start("Mapping data to image")

            Dim ClassicController As ClassicController
            Dim ClassicMasterController As ClassicMasterController
            ClassicMasterController = Me.Classic.MasterController
            ClassicController = Me.Classic.Controller0

            Dim OTController As OrbitTrapController
            Dim OTMasterController As OrbitTrapMasterController
            OTMasterController = Me.OrbitTrap.MasterController
            OTController = Me.OrbitTrap.Controller0

            iBackAlpha = Me.BackColor.Alpha / 255.0F
            GetViewport(SamplePointSize, Samples, Origin, DeltaX, DeltaY)

            For j = 0 To Samples.Y - 1
                For i = 0 To Samples.X - 1
                    ' Column i moves along DeltaX and row j moves against DeltaY, giving this
                    ' sample's complex coordinate.
                    CurrentPixel.R = Origin.X + DeltaX.X * i - DeltaY.X * j
                    CurrentPixel.I = Origin.Y + DeltaX.Y * i - DeltaY.Y * j

                    CurrentSample = Sample(j, i)

                    If CurrentSample.Dwell < 0 Then
                        ' REMARKS:
                        '   The only time the dwell value becomes negative is if its value
                        '   is clipped, and we must display this as solid, opaque color.
                        m_SampledImage(j, i) = Me.BackColor
                    Else
                        iAlphaB = 1.0F
                        k = 0
                        L = 0
                        m = 0


                        ' Combine the Orbit Trap colors with the Classic colors.
                        ' This applies colors applied from the Orbit Trap Algorithm.
                        If Me.OrbitTrapProcessing = ProcessingMode.ActivateControllers AndAlso CurrentSample.TrapCount > 0 Then


                            If Me.ComputeOrbitTrapImageOnTheFly Then
                                ' Prerendering the OrbitTrap Image was not required
                                ' because there were no dependencies on the results 
                                ' of of a first pass prerendering. Instead we can 
                                ' just get the colors from the previously rendered 
                                ' on the fly image.
                                iBack = (Me.m_SampledImage(j, i))
                                dAlphaB = iBack.Alpha / 255.0F
                            ElseIf OTController Is Nothing Then
                                ' Calls the one and only Master Controller directly
                                OTMasterController.GetColor(CurrentSample, iBack, dAlphaB)
                            Else
                                ' Called getColor on the first and only controller assigned to Controller0
                                OTController.GetColor(CurrentSample, iBack, dAlphaB)
                            End If

                            If dAlphaB > 0 Then
                                iAlphaB -= dAlphaB
                                k = (iBack.Red * dAlphaB)
                                L = (iBack.Green * dAlphaB)
                                m = (iBack.Blue * dAlphaB)
                                ' Less than half of one 8-bit alpha step remains, so the pixel is
                                ' treated as opaque and the later layers and the background are
                                ' skipped.
                                If iAlphaB < 0.5 / 256 Then
                                    iAlphaB = 0
                                    GoTo FullyOpaque
                                End If
                            End If
                        End If

                        ' Add the colors from the Classic Algorithm.
                        If Me.ClassicProcessing = ProcessingMode.ActivateControllers Then
                            If ClassicController Is Nothing Then
                                ' Calls the one and only Master Controller directly
                                ClassicMasterController.GetColor(CurrentSample, iBack, dAlphaB)
                            Else
                                ' Called getColor on the first and only controller assigned to Controller0
                                ClassicController.GetColor(CurrentSample, iBack, dAlphaB)
                            End If

                            If dAlphaB > 0 Then
                                dAlphaB = (dAlphaB * iAlphaB)
                                iAlphaB = (iAlphaB - dAlphaB)
                                k += (iBack.Red * dAlphaB)
                                L += (iBack.Green * dAlphaB)
                                m += (iBack.Blue * dAlphaB)
                                If iAlphaB < 0.5 / 256 Then
                                    iAlphaB = 0
                                    GoTo FullyOpaque
                                End If
                            End If

                        End If

                        ' Nothing contributed, so the pixel is exactly BackColor whether or not
                        ' the background is shown.
                        If iAlphaB = 1 Then
                            m_SampledImage(j, i) = Me.BackColor
                        Else

                            ' Process the background component of the image if we are to include it.
                            If Me.BackgroundVisible Then
                                ' iBackAlpha is exactly 0 or 1 only for BackColor.Alpha 0 or 255;
                                ' every other alpha takes Case Else.
                                Select Case iBackAlpha
                                    ' With a transparent background the uncovered part stays
                                    ' uncovered, and the division below removes the weighting so
                                    ' that the stored alpha alone carries coverage.
                                    Case 0
                                        ' No contribution to background (content is transparent).
                                        ' So nothing is added to the Red, Green and Blue vector.
                                    Case 1
                                        ' The background is 100% opaque. Since it is the last
                                        ' component, the remainder is 100% filled and iAlphaB is set to zero.
                                        k += (Me.BackColor.Red * iAlphaB)
                                        L += (Me.BackColor.Green * iAlphaB)
                                        m += (Me.BackColor.Blue * iAlphaB)
                                        iAlphaB = 0
                                    Case Else
                                        ' The background has Opacity between 0 and 1
                                        dAlphaB = iBackAlpha
                                        dAlphaB *= iAlphaB
                                        iAlphaB -= dAlphaB
                                        k += (Me.BackColor.Red * dAlphaB)
                                        L += (Me.BackColor.Green * dAlphaB)
                                        m += (Me.BackColor.Blue * dAlphaB)
                                        If iAlphaB < 0.5 / 256 Then iAlphaB = 0
                                End Select
                            Else
                                ' Not drawing the background. Just set remaining alpha to zero.
                                dAlphaB = (1 - iAlphaB)
                                k = (k / dAlphaB)
                                L = (L / dAlphaB)
                                m = (m / dAlphaB)
                                iAlphaB = 0
                            End If

FullyOpaque:

                            ' The stored alpha is the covered fraction. Division happens only when
                            ' some coverage remains; at iAlphaB = 0 the sums already carry full
                            ' weight.
                            dAlphaB = (1 - iAlphaB)
                            ' Divide these to get the averages.
                            If iAlphaB > 0 AndAlso iAlphaB < 1 Then
                                k = (k / dAlphaB)
                                L = (L / dAlphaB)
                                m = (m / dAlphaB)
                            End If

                            ' Make sure the calculated values do not fall outside the range of 0 to 255
                            If k < 0 Then
                                k = 0
                            ElseIf k > 255 Then
                                k = 255
                            End If
                            If L < 0 Then
                                L = 0
                            ElseIf L > 255 Then
                                L = 255
                            End If
                            If m < 0 Then
                                m = 0
                            ElseIf m > 255 Then
                                m = 255
                            End If

                            ' Store the result in the SampledImage array.
                            m_SampledImage(j, i).Red = CByte(k)
                            m_SampledImage(j, i).Green = CByte(L)
                            m_SampledImage(j, i).Blue = CByte(m)
                            m_SampledImage(j, i).Alpha = CByte(dAlphaB * 255)
                        End If
                    End If
                Next
                ' Progress is reported only on rows that are multiples of 128, which limits Update
                ' calls.
                If (j And 127) <> 0 Then Continue For
                .Update(j / Samples.Y)

            Next
            .Finish()
        End With
    End Sub

    ''' <summary>
    ''' Uses the same compositing as MapToImage with a single orbital layer over the background;
    ''' samples with Count = 0 show BackColor.
    ''' </summary>
    Private Sub MapOrbitalToImage(ByVal controller As ITaskController)
        Dim i, j As Integer
        Dim dAlphaB As Single
        Dim iAlphaB As Single
        ' These sums are not reset per sample. They are overwritten whenever dAlphaB > 0, and
        ' otherwise iAlphaB stays 1 and they are not read.
        Dim dBlue As Single = 0
        Dim dGreen As Single = 0
        Dim dRed As Single = 0
        Dim iBack As ImageRGB
        Dim dBack As Single
        Dim Origin, DeltaX, DeltaY As PointR

        With controller
            .Start("Mapping data to image")

            Dim OrbitalMasterController As OrbitalMasterController
            OrbitalMasterController = Me.Orbital.MasterController

            Dim OrbitalController As OrbitalController
            OrbitalController = Me.Orbital.Controller0

            dBack = Me.BackColor.Alpha / 255.0F
            GetViewport(SamplePointSize, Samples, Origin, DeltaX, DeltaY)
            For j = 0 To Samples.Y - 1
                For i = 0 To Samples.X - 1

                    CurrentPixel.R = Origin.X + DeltaX.X * i - DeltaY.X * j
                    CurrentPixel.I = Origin.Y + DeltaX.Y * i - DeltaY.Y * j

                    CurrentOrbitalSample = OrbitalSample(j, i)

                    If CurrentOrbitalSample.Count = 0 Then
                        m_SampledImage(j, i) = Me.BackColor
                    Else


                        iAlphaB = 1
                        ' Get orbital alpha, encoded red, green and blue colors from the Orbital Controller.
                        If OrbitalController Is Nothing Then
                            OrbitalMasterController.GetColor(CurrentOrbitalSample, iBack, dAlphaB)
                        Else
                            OrbitalController.GetColor(CurrentOrbitalSample, iBack, dAlphaB)
                        End If
                        If dAlphaB > 0 Then
                            iAlphaB -= dAlphaB
                            dRed = iBack.Red * dAlphaB
                            dGreen = iBack.Green * dAlphaB
                            dBlue = iBack.Blue * dAlphaB
                            If iAlphaB < 0.5 / 256 Then
                                iAlphaB = 0
                                GoTo FullyOpaque
                            End If
                        End If

                        If iAlphaB = 1 Then
                            ' is the pixel alpha value still equal to 1? Yes.
                            m_SampledImage(j, i) = Me.BackColor
                        Else


                            ' Process the background component of the image if we are to include it.
                            If Me.BackgroundVisible Then
                                Select Case dBack
                                    Case 0
                                    Case 1
                                        dRed += Me.BackColor.Red * iAlphaB
                                        dGreen += Me.BackColor.Green * iAlphaB
                                        dBlue += Me.BackColor.Blue * iAlphaB
                                        iAlphaB = 0
                                    Case Else
                                        ' The background has Opacity between 0 and 1
                                        dAlphaB = dBack
                                        dAlphaB *= iAlphaB
                                        iAlphaB -= dAlphaB
                                        dRed += Me.BackColor.Red * dAlphaB
                                        dGreen += Me.BackColor.Green * dAlphaB
                                        dBlue += Me.BackColor.Blue * dAlphaB
                                        If iAlphaB < 0.5 / 256 Then iAlphaB = 0
                                End Select
                            Else
                                ' Not drawing the background ... just set remaining alpha to zero.
                                dAlphaB = (1 - iAlphaB)
                                dRed = (dRed / dAlphaB)
                                dGreen = (dGreen / dAlphaB)
                                dBlue = (dBlue / dAlphaB)
                                iAlphaB = 0
                            End If

FullyOpaque:

                            dAlphaB = (1 - iAlphaB)
                            ' Divide these to get the averages.
                            If iAlphaB > 0 AndAlso iAlphaB < 1 Then
                                dRed = (dRed / dAlphaB)
                                dGreen = (dGreen / dAlphaB)
                                dBlue = (dBlue / dAlphaB)
                            End If

                            ' Make sure the calculated values do not fall outside the range of 0 to 255
                            If dRed < 0 Then
                                dRed = 0
                            ElseIf dRed > 255 Then
                                dRed = 255
                            End If
                            If dGreen < 0 Then
                                dGreen = 0
                            ElseIf dGreen > 255 Then
                                dGreen = 255
                            End If
                            If dBlue < 0 Then
                                dBlue = 0
                            ElseIf dBlue > 255 Then
                                dBlue = 255
                            End If

                            ' Store the result in the SampledImage array.
                            m_SampledImage(j, i).Red = CByte(dRed)
                            m_SampledImage(j, i).Green = CByte(dGreen)
                            m_SampledImage(j, i).Blue = CByte(dBlue)
                            m_SampledImage(j, i).Alpha = CByte(dAlphaB * 255)
                        End If
                    End If
                Next
                If (j And 127) = 0 Then .Update(j / Samples.Y)
            Next
            .Finish()
        End With
    End Sub

#End Region

#Region " Solidify "

    Private Sub InitializeSampleInfo()
        Dim scaleFactor As Integer

        ' Worked example: a scale factor of 2 with 800x600 pixels gives 1600x1200 samples, each
        ' half a pixel wide.
        scaleFactor = OverSamplingModeDescriptors()(OverSampling).ScaleFactor
        Samples.X = scaleFactor * Pixels.X
        Samples.Y = scaleFactor * Pixels.Y
        SamplePointSize = PixelSize / scaleFactor
    End Sub

    Private Sub SolidifyClassicFractal(ByVal processingStep As ProcessingStep)

        If processingStep = ProcessingStep.GenerateSamples Then

            ComputeOrbitTrapImageOnTheFly = ComputeOrbitTrapImageOnTheFlyRequired(Me)
            InitializeSampleInfo()
            ComplexExpr.ComplexSymbol.ClearSymbols(FractalEquationOperands)
            ComplexExpr.ComplexSymbol.ClearSymbols(AlternateValueOperands)
            ComplexExpr.ComplexSymbol.ClearSymbols(m_MagnitudeOperands)

            With OperandC
                ' For Julia sets, C is fixed to JuliaC as a literal; otherwise it is non-literal.
                If Me.FractalEquation.IsJulia Then
                    .Data = FractalEquation.JuliaC.Data
                    .IsLiteral = True
                Else
                    .IsLiteral = False
                End If
            End With

            ' OperandZ is writable only while the equation is solidified.
            OperandZ.IsReadOnly = False
            FractalEquation.Solidify(Me, FractalEquationOperands)
            OperandZ.IsReadOnly = True

            OTMinDwell = OrbitTrapMinDwell
            OTMaxDwell = OrbitTrapMaxDwell
            OTModDwell = OrbitTrapModDwell

            ' Dwell limits come from the classic settings when classic processing is on and from
            ' the orbit-trap settings otherwise. A maximum below its minimum is raised to the
            ' minimum.
            If ClassicProcessing <> ProcessingMode.None Then
                MinDwell = ClassicMinDwell
                MaxDwell = ClassicMaxDwell
            Else
                MinDwell = OTMinDwell
                MaxDwell = OTMaxDwell
            End If
            If MaxDwell < MinDwell Then MaxDwell = MinDwell
            If OTMaxDwell < OTMinDwell Then OTMaxDwell = OTMinDwell
            ' Log is the natural log. Other equation types leave PowerFactor, LimitFactor and
            ' ScaleFactor unchanged. For example, MagnitudeBailout = 4 gives LimitFactor = Log(0.5
            ' * 1.386), about -0.367. A bailout of 1 or a MagnitudeEpsilon of 1 gives Log(0) =
            ' -Infinity, and a bailout below 1 gives NaN.
            Select Case FractalEquation.Type
                Case FractalEquation.EquationType.Convergent, FractalEquation.EquationType.ConvergentOrDivergent
                    ' PowerFactor is used in normalizing sample dwell to a fractional value.  When applied to the
                    '   FractalMagnitudeBailout and MagnitudeEpsilon it re-produces the count that corresponds to that value.
                    PowerFactor = FractalEquation.PowerFactor / Log(FractalEquation.MaxPower)
                    LimitFactor = Log(0.5 * Abs(Log(MagnitudeEpsilon)))
                    ScaleFactor = MagnitudeEpsilon
                Case FractalEquation.EquationType.Divergent
                    ' PowerFactor is used in normalizing sample dwell to a fractional value.  When applied to
                    '   MagnitudeBailout and MagnitudeEpsilon it re-produces the count that corresponds to that value.
                    PowerFactor = FractalEquation.PowerFactor / Log(FractalEquation.MaxPower)
                    LimitFactor = Log(0.5 * Log(MagnitudeBailout))
                    ScaleFactor = MagnitudeBailout
            End Select

            OrbitVariation.Solidify(Me, True)
            TransformationArray.Solidify(Me, False)
            OrbitTransformation.Solidify(Me, True)
            TriangleMetricSet.Solidify(Me)

            If MagnitudeValueExpression = MagnitudeValueExpressionMap.MagnitudeExpression Then
                'we must clone the default symbols because we want our expression fractal to be plug and play across different
                'formulas.
                Dim symbolTable As ComplexExpr.ComplexSymbolTable
                Dim symbols As ArrayList

                symbols = CType(CompilerTools.DefaultLiteralArray().Clone, ArrayList)
                symbolTable = New ComplexExpr.ComplexSymbolTable
                symbolTable.Add(symbols)
                symbolTable.Add(m_MagnitudeOperands)

                m_MagnitudeComplexExpr.Fractal = Me
                m_MagnitudeComplexExpr.Compile(MagnitudeInstructions, symbolTable)
                ' A failed compile only raises an alert; the method carries on.
                If Not m_MagnitudeComplexExpr.IsValid Then DebugOutput.Alert("Compile of Magnitude Expression failed.")
            Else
                m_MagnitudeComplexExpr.Clear()
            End If


        End If

        ' Alternate1 and Alternate2 are solidified on every step, while Classic and OrbitTrap are
        ' solidified only when their mode is not None.
        Alternate1.Solidify(Me, processingStep)
        Alternate2.Solidify(Me, processingStep)
        If ClassicProcessing <> ProcessingMode.None Then
            Classic.Solidify(Me, processingStep)
        End If

        If OrbitTrapProcessing <> ProcessingMode.None Then
            OrbitTrap.Solidify(Me, processingStep)
        End If
        ' These flags read the per-algorithm objects, so they are set after those objects have
        ' been solidified for this step.
        If processingStep = ProcessingStep.GenerateSamples Then
            m_OrbitTransformationRequired = OrbitTransformation.IsRequired AndAlso OrbitTransformationRequired()
            m_TriangleMetricRequired = TriangleMetricRequired()
        End If
    End Sub

    Private Sub SolidifyOrbitalFractal(ByVal processingStep As ProcessingStep)

        Select Case processingStep
            ' Only GenerateSamples rebuilds sample sizes and the orbital equation; every other
            ' step re-solidifies Orbital only.
            Case ProcessingStep.GenerateSamples
                InitializeSampleInfo()

                ComplexExpr.ComplexSymbol.ClearSymbols(m_OrbitalEquationOperands)

                OperandZ.IsReadOnly = False
                OrbitalEquation.Solidify(Me, m_OrbitalEquationOperands)
                OperandZ.IsReadOnly = True

                Orbital.Solidify(Me, processingStep)
                OrbitTransformation.Solidify(Me, True)
                TriangleMetricSet.Solidify(Me)
                m_OrbitTransformationRequired = OrbitTransformation.IsRequired AndAlso OrbitalOrbitTransformationRequired()
                m_TriangleMetricRequired = OrbitalTriangleMetricRequired()

            Case Else
                Orbital.Solidify(Me, processingStep)
        End Select

    End Sub

    Private Sub SolidifyLSystemFractal()
        InitializeSampleInfo()
        ' A compile failure cancels the task before LSystemProperties is solidified.
        If Not LSystem.Compile Then
            Throw New TaskCancelledException("LSystem Compile error")
        End If
        LSystemProperties.Solidify(Me)
    End Sub

    ''' <summary>
    ''' Alternate values count even when classic and orbit-trap processing are both off.
    ''' </summary>
    Private Function OrbitTransformationRequired() As Boolean
        Return (Me.ClassicProcessing <> ProcessingMode.None AndAlso Me.Classic.OrbitTransformationRequired) OrElse _
               (Me.OrbitTrapProcessing <> ProcessingMode.None AndAlso Me.OrbitTrap.OrbitTransformationRequired) OrElse _
               Alternate1.OrbitTransformationRequired OrElse _
               Alternate2.OrbitTransformationRequired
    End Function

    Private Function OrbitalOrbitTransformationRequired() As Boolean
        Return Me.Orbital.OrbitTransformationRequired
    End Function

    Private Function TriangleMetricRequired() As Boolean
        Return (Me.ClassicProcessing <> ProcessingMode.None AndAlso Me.Classic.TriangleMetricRequired) OrElse _
               (Me.OrbitTrapProcessing <> ProcessingMode.None AndAlso OrbitTrap.TriangleMetricRequired) OrElse _
               Alternate1.TriangleMetricRequired OrElse _
               Alternate2.TriangleMetricRequired
    End Function

    Private Function OrbitalTriangleMetricRequired() As Boolean
        Return Orbital.TriangleMetricRequired
    End Function

    Public Function ActiveNormalizers() As SampleDataNormalizer()
        ' There are sixteen slots, but at most eight are filled: one classic, three orbit-trap,
        ' and two per alternate value, in that order. When none are active the function returns
        ' Nothing, not an empty array.
        Dim result(15) As SampleDataNormalizer
        Dim nActive As Integer

        nActive = 0
        If Me.ClassicProcessing <> ProcessingMode.None Then
            result(nActive) = Me.Classic.ClassicInsideNormalizer
            nActive += 1
        End If
        If Me.OrbitTrapProcessing <> ProcessingMode.None Then
            result(nActive) = Me.OrbitTrap.TrapCountNormalizer
            nActive += 1
            result(nActive) = Me.OrbitTrap.TrapDeltaNormalizer
            nActive += 1
            result(nActive) = Me.OrbitTrap.TrapIndexNormalizer
            nActive += 1
        End If
        If Me.Alternate1.Mapping <> AlternateValueInfo.AlternateMap.None Then
            result(nActive) = Me.Alternate1.ValueNormalizer
            nActive += 1
            result(nActive) = Me.Alternate1.IndexNormalizer
            nActive += 1
        End If
        If Me.Alternate2.Mapping <> AlternateValueInfo.AlternateMap.None Then
            result(nActive) = Me.Alternate2.ValueNormalizer
            nActive += 1
            result(nActive) = Me.Alternate2.IndexNormalizer
            nActive += 1
        End If

        If nActive <> 0 Then
            ReDim Preserve result(nActive - 1)
            Return result
        Else
            Return Nothing
        End If
    End Function

    Private Sub Normalize(ByVal controller As ITaskController)
        Dim normalizers() As SampleDataNormalizer, i, c As Integer

        With controller
            .Start("Normalizing data")
            ' The classic outside normalizer runs first and is not in ActiveNormalizers, so it is
            ' not counted in the progress fraction.
            If Me.ClassicProcessing <> ProcessingMode.None Then Me.Classic.ClassicOutsideNormalizer.Normalize(controller)

            normalizers = Me.ActiveNormalizers()
            If Not normalizers Is Nothing Then
                c = normalizers.Length
                For i = 0 To c - 1
                    normalizers(i).Normalize(controller)
                    ' Progress is the share of normalizers done; for example, 3 of 6 reports 0.5.
                    .Update((i + 1) / c)
                Next
            End If
            .Finish()
        End With
    End Sub

#End Region

End Class

End Namespace
