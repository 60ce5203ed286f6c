Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.ImageTools
Imports MiveNex.LSystemTools

Namespace MiveNex.FractalTools

Partial Public Class Fractal
    ' attributes of a sample point

    ' internal properties

    ' used by composite functions

    ''' <summary>
    ''' Runs one orbit for maxCycles iterations and discards the first OrbitCyclesBeforePlotting.
    ''' Each later iteration computes attractor index, speed, acceleration and angle for the middle
    ''' of the last three orbit points and stamps the last eight such records into each sample cell
    ''' the point maps to. Throws TaskCancelledException when the triangle metric set is invalid.
    ''' </summary>
    Private Sub GenerateOrbitalSamples(ByVal controller As ITaskController)
        Dim sampleInfo As OrbitalSample
        Dim sampleZ As ComplexNumber        ' point used to compute the sample location
        Dim defaultValue As ComplexNumber   ' initial value of the previous orbit points
        Dim triangleMetricValue As Double
        Dim triangleMetricPoint As ComplexNumber

        ' begin task
        controller.Start("Generating data")

        ' set up parameters required to run the orbit processor
        If Not TriangleMetricSet.IsValid Then Throw New TaskCancelledException("One or more programs failed to compile.")

        ' allocate the sample arrays
        ReDim OrbitalSample(Samples.Y - 1, Samples.X - 1)
        ReDim m_SampledImage(Samples.Y - 1, Samples.X - 1)

        ' generate data for this fractal...

        Dim lastAttractorIndex As Double    ' attractor index of the current orbit point
        Dim AttractorIndex As Double        ' attractor index used to recover from exceptions
        Dim angleCosine As Double           ' cosine of ViewAngle
        Dim Processed As Long               ' total points processed in current loop
        Dim scaledPoint As PointR           ' sample point scaled to sample space
        Dim exceptionCount As Integer       ' number of exceptions encountered while processing the orbit
        Dim sampleInfo1 As OrbitalSample.OrbitInfo
        Dim inlineProgram As ComplexExpr
        Dim rotationRequired As Boolean

        ' The orbital equation is evaluated either by the 'iterate' program or, if the equation is inline,
        ' by the InlineOrbitEquation.  The initialization section is evaluated once before processing
        ' begins, if it is not empty.

        Dim iterateProcessor As ComplexExpr = OrbitalEquation.IterateProcessingSection.ComplexExpr
        inlineProgram = Nothing
        ' The initialization section is run once, and only when it is not empty.
        If Not OrbitalEquation.InitializeProcessingSection.ComplexExpr.IsEmpty Then inlineProgram = OrbitalEquation.InitializeProcessingSection.ComplexExpr

        Dim attractorMax As Double
        Dim maxCycles As Long               ' maximum processing cycles
        Dim maxSpeed, maxAcc, minAcc As Double
        Dim OrbitCyclesBeforePlotting As Long   ' iteration cycles before plotting starts
        Dim attractorMin, minSpeed As Double

        ' One element serves when no symmetry is required; otherwise it is resized to
        ' symmetryCountMax.
        Dim symmetryPoints(0) As Transformation.SymmetryPoint
        Dim InitSymCount As Integer = 1     ' number of symmetric points stored in symmetryPoints array
        Dim InBounds As Long                ' points falling within window bounds
        Dim OutOfBounds As Long             ' points falling outside window bounds
        Dim sampleIndex1 As Integer         ' orbit array index of the previous orbit point
        Dim sampleIndex2 As Integer         ' orbit array index of the orbit point before the previous one
        Dim ExceptionPoint As String        ' string containing error description
        Dim pixelScale As Double            ' scale relative to pixel dimension 270000
        Dim angleSine As Double             ' sine of ViewAngle
        Dim checkSpeed As Boolean
        Dim symmetryCountMax As Integer     ' maximum number of symmetric points
        Dim symmetryIndex As Short = 0      ' symmetry index
        Dim symmetryRequired As Boolean = Orbital.SymmetryTransformation.IsRequired

        ' set up symmetry point list and limit
        symmetryCountMax = 1
        If symmetryRequired Then
            symmetryCountMax = Orbital.SymmetryTransformation.SymmetryCountMax
            ReDim symmetryPoints(symmetryCountMax - 1)
        End If

        ' Orbit has OrbitBufferSize + 1 elements. Writes use only 1..OrbitBufferSize, so slot 0
        ' keeps its default value, and sampleIndex1 and sampleIndex2 read it during the first
        ' cycles.
        ReDim Orbit(OrbitBufferSize)    ' dimension Orbit array to specified size

        ' Scales the cycle budget to the sample count relative to 270000 pixels. The oversampling
        ' factor is squared because it multiplies both dimensions: 600 x 450 pixels with factor 2
        ' gives 1 * 4 = 4. The 0.001 floor keeps the budget from collapsing for empty or very
        ' small images.
        pixelScale = Math.Max(0.001, Pixels.X * Pixels.Y / 270000.0 * (OverSamplingModeDescriptors()(OverSampling).ScaleFactor ^ 2))

        ' iteration cycles before plotting starts
        OrbitCyclesBeforePlotting = MinCount * 100

        ' iteration cycles for plotting
        maxCycles = CLng(MaxCount * 100000 * pixelScale / symmetryCountMax)

        Processed = 0
        InBounds = 0
        OutOfBounds = 0
        ExceptionPoint = Nothing
        attractorMin = Double.MaxValue
        attractorMax = Double.MinValue
        minSpeed = Double.MaxValue
        maxSpeed = Double.MinValue
        minAcc = Double.MaxValue
        maxAcc = Double.MinValue

        AttractorIndex = 0.0
        exceptionCount = 0

        ' if viewangle <> 0 then rotation is required
        rotationRequired = (ViewAngle <> 0.0)
        angleCosine = Math.Cos(ViewAngle)
        angleSine = Math.Sin(ViewAngle)

        Dim scaledPointX As Integer     ' array coordinate of source point's x value
        ' Integer division: 801 samples give a midpoint of 400.
        Dim xmid As Integer = Samples.X \ 2     ' midpoint of the X dimension
        Dim scaledPointY As Integer     ' array coordinate of source point's y value
        Dim ymid As Integer = Samples.Y \ 2     ' midpoint of the Y dimension

        ' maximum symmetry index encountered
        OrbitalSymmetryIndexMax = 0

        sampleIndex1 = 0
        sampleIndex2 = 0

        Dim z As ComplexNumber          ' current orbit point
        Dim lastz As ComplexNumber      ' orbit point used to recover from exceptions
        ' defaultValue is never assigned, so the previous points and the attractor index start
        ' from the default ComplexNumber.
        Dim previous1 As ComplexNumber = defaultValue
        Dim previous2 As ComplexNumber = defaultValue
        Dim previous3 As ComplexNumber = defaultValue
        checkSpeed = False

        ' These operands expose the orbit history and attractor index to the programs, so they are
        ' set before the initialization program runs.
        OperandAttractorIndex.Data = defaultValue
        OperandZprev1.Data = previous1
        OperandZprev2.Data = previous2

        OrbitCount = 0                          ' number of orbit points processed in buffer
        OrbitIndex = 0                          ' array index of most recent point added to array

        ' set up initial values for the orbit processing
        OperandZ.Data = OrbitalEquation.ZInitMin.Data

        ' need to execute initialization code if it exists
        If Not inlineProgram Is Nothing Then inlineProgram.Evaluate()

        ' must be set after initialization program is evaluated
        z = OperandZ.Data
        lastz = z

        While Processed < maxCycles
            Dim distToPreviousPoint, zdiffx, zdiffy As Double
            ' previousz holds z from before the program runs. The programs return their result
            ' only through OperandZ, which is read after SkipExceptionCode.
            Dim previousz As ComplexNumber = z

            ' execute processing code
            If OrbitalEquation.IsInline Then
                OrbitalEquation.InlineOrbitEquation.Evaluate()
            Else
                iterateProcessor.Evaluate()
            End If
            GoTo SkipExceptionCode

' Reached only by GoTo from the NaN, infinity and divergence checks below. After recovery it falls
' through to SkipExceptionCode, which re-reads z from OperandZ, now holding lastz, so the cycle
' continues from the recovery point.
ExceptionCode:

            ' single attractor currently has no exceptions, so fail on contact
            If OrbitalEquation.SingleAttractor Then Exit While

            ' allow maximum of 10000 exceptions
            If exceptionCount > 10000 Then
                ' exceptionCount is checked before it is incremented, so up to 10001 recoveries
                ' are made; only the first 100 are reported individually.
                ExceptionPoint = "maximum exceptions exceeded"
                Exit While
            End If

            ' report any exception
            If exceptionCount < 100 Then AddInfo(String.Format("Orbit processing exception, details: {0}. Attempting to recover.", ExceptionPoint), True)

            ' Cleared so a recovered exception is not reported as the termination reason after the
            ' loop.
            ExceptionPoint = Nothing

            ' set z to attempt to recover
            OperandZ.Data = lastz
            OperandAttractorIndex.Data.R = AttractorIndex

            ' increment exception count
            exceptionCount += 1

SkipExceptionCode:

            ' get current value of z
            z = OperandZ.Data
            lastAttractorIndex = OperandAttractorIndex.Data.R

            ' apply orbit variation to z if required
            If Orbital.OrbitVariation.IsRequired Then
                Dim result As Boolean

                ' apply the orbit variation
                If Orbital.OrbitVariation.TransformationCount = 1 Then
                    result = Orbital.OrbitVariation.Apply(0, z)
                Else
                    result = Orbital.OrbitVariation.ApplyAll(z)
                End If

                ' A failed orbit variation ends the orbit outright instead of going through
                ' recovery.
                If Not result Then
                    ExceptionPoint = "evaluation of Orbit Variation failed"
                    Exit While
                End If

                ' assign back to z
                OperandZ.Data = z
            End If

            ' recover if new z is NaN
            If Double.IsNaN(z.R) OrElse Double.IsNaN(z.I) Then
                ExceptionPoint = "z is NaN"
                GoTo ExceptionCode  ' force exception recovery code
            End If

            ' recover if new z is infinity
            If Double.IsInfinity(z.R) OrElse Double.IsInfinity(z.I) Then
                ExceptionPoint = "z is Infinity"
                GoTo ExceptionCode  ' force exception recovery code
            End If

            ' recover if orbit has diverged
            zdiffx = z.R - previousz.R
            zdiffy = z.I - previousz.I
            distToPreviousPoint = Math.Sqrt(zdiffx * zdiffx + zdiffy * zdiffy)
            ' A single step longer than this distance (about 1e12) counts as divergence and is
            ' recovered from; slower growth is accepted.
            If distToPreviousPoint > 999999995904.0 Then
                ExceptionPoint = "orbit diverged"
                GoTo ExceptionCode  ' force exception recovery code
            End If

            ' orbit is within acceptable conditions

            ' keep track of the previous orbit points
            previous3 = previous2
            previous2 = previous1
            previous1 = previousz
            OperandZprev2.Data = previous2
            OperandZprev1.Data = previous1

            ' add z to the orbit buffer, and compute any required information

            If OrbitCount < OrbitBufferSize Then OrbitCount += 1
            ' Advances the ring buffer. With OrbitBufferSize = 3, OrbitIndex runs 1,2,3,1,... and
            ' sampleIndex1 and sampleIndex2 trail it by one and two slots. The three slots are
            ' distinct only when OrbitBufferSize is at least 3; with a smaller buffer the older
            ' slots are overwritten by the current point.
            sampleIndex2 = sampleIndex1
            sampleIndex1 = OrbitIndex
            OrbitIndex += 1
            If OrbitIndex > OrbitBufferSize Then OrbitIndex = 1

            ' add z & related computed values to orbit buffer
            With Orbit(OrbitIndex)
                .Point = z
                .DistanceToPreviousPoint = distToPreviousPoint
                .AttractorIndex = lastAttractorIndex
            End With

            ' if required add transformed point to the orbit buffer
            If m_OrbitTransformationRequired Then
                Dim zview As ComplexNumber = z
                OrbitTransformation.ApplyAll(zview)
                Orbit(OrbitIndex).OrbitTransformationPoint = zview
            End If

            ' if required add triangle metric point and value to the orbit buffer
            If m_TriangleMetricRequired Then
                ' compute the triangle metric point for this orbit
                TriangleMetricSet.ComputeTriangleMetric(OrbitIndex, triangleMetricValue, triangleMetricPoint)

                ' add transformed point to the orbit buffer
                Orbit(OrbitIndex).TriangleMetricPoint = triangleMetricPoint

                ' add computed value to the orbit buffer
                Orbit(OrbitIndex).TriangleMetricValue = triangleMetricValue
            End If

            ' process the point if it successfully completed all tests
            If Processed > OrbitCyclesBeforePlotting Then

                ' keep the first plotted point as the point used to recover from exceptions
                If Processed = OrbitCyclesBeforePlotting + 1 Then
                    ' lastz and AttractorIndex are captured once, on the first plotted cycle, so
                    ' every later recovery restarts from that same point rather than the latest
                    ' good one. Before plotting starts, recovery uses the initial z and attractor
                    ' index 0.
                    lastz = z
                    AttractorIndex = lastAttractorIndex
                End If

                ' determine the attractor index
                If OrbitalEquation.SingleAttractor Then
                    ' Single-attractor indices are scaled against the running minimum and maximum
                    ' seen so far, so early samples use a narrower range and the first always maps
                    ' to 0. The i = attractorMin test also avoids a zero divisor. With range 2..6,
                    ' an index of 5 gives 0.75, stored as 191.
                    Dim i As Double = Orbit(sampleIndex1).AttractorIndex

                    ' adjust the attractor index within the minimum and maximum value range
                    If i > attractorMax Then attractorMax = i
                    If i < attractorMin Then attractorMin = i

                    If i = attractorMin Then
                        i = 0
                    Else
                        i = (i - attractorMin) / (attractorMax - attractorMin)
                    End If

                    ' allocate the appropriate attractor index to the sample
                    sampleInfo1.AttractorIndex = CType(i * 255, Byte)
                Else
                    ' force the attractor index within range [0..255]
                    Dim attractorValue As Integer = CInt(Orbit(sampleIndex1).AttractorIndex)
                    ' Indices outside 0..255 become 0 rather than being clamped to the nearest
                    ' limit.
                    If attractorValue > 255 OrElse attractorValue < 0 Then attractorValue = 0

                    sampleInfo1.AttractorIndex = CType(attractorValue, Byte)
                End If

                ' speed, acceleration and angle are each scaled to a value between 0 and 255

                ' calculate locations for sample
                Dim zc = Orbit(OrbitIndex).Point
                Dim zcd = Orbit(OrbitIndex).DistanceToPreviousPoint
                Dim zb = Orbit(sampleIndex1).Point
                Dim zbd = Orbit(sampleIndex1).DistanceToPreviousPoint
                Dim za = Orbit(sampleIndex2).Point

                Dim Speed, Acceleration, Angle As Double
                Dim denom As Double
                ' zcd is the step into zc and zbd the step into zb; steps of 3 and 1 give speed 2
                ' and acceleration 2. denom is 0 when either step has zero length.
                If zcd = 0 OrElse zbd = 0 Then
                    denom = 0
                Else
                    denom = 1 / (zcd * zbd)
                End If

                ' speed = average of the two distances to this point
                Speed = (zcd + zbd) / 2

                ' adjust speed within minSpeed, maxSpeed range [0..1]
                If Speed > maxSpeed Then maxSpeed = Speed
                If Speed < minSpeed Then minSpeed = Speed
                ' Same running normalization as the attractor index: the smallest value maps to 0,
                ' and a zero divisor is avoided when maxSpeed equals minSpeed.
                If Speed = minSpeed Then
                    Speed = 0
                Else
                    Speed = (Speed - minSpeed) / (maxSpeed - minSpeed)
                End If

                sampleInfo1.Speed = CType(Speed * 255, Byte)

                ' acceleration = change in the distance
                Acceleration = zcd - zbd

                If Acceleration > maxAcc Then maxAcc = Acceleration
                If Acceleration < minAcc Then minAcc = Acceleration
                ' Acceleration is negative when the orbit slows; after normalization the largest
                ' slowdown seen maps to 0.
                If Acceleration = minAcc Then
                    Acceleration = 0
                Else
                    Acceleration = (Acceleration - minAcc) / (maxAcc - minAcc)
                End If

                sampleInfo1.Acceleration = CType(Acceleration * 255, Byte)

                ' calculate angle of trajectory
                Angle = 0    ' default angle = 0 (travelling straight line)
                ' A zero-length step leaves Angle at 0. Otherwise a straight continuation, where
                ' za-zb points opposite zc-zb, gives Atan2 = pi and so 255. An orbit that turns
                ' back toward za gives 0.
                If denom <> 0 Then
                    ' rotate vector such that zb-zc is horizontal
                    Dim rotated_vec_zb_za_x As Double = ((za.R - zb.R) * (zc.R - zb.R) + (za.I - zb.I) * (zc.I - zb.I)) * denom
                    Dim rotated_vec_zb_za_y As Double = ((za.I - zb.I) * (zc.R - zb.R) - (za.R - zb.R) * (zc.I - zb.I)) * denom

                    ' adjust angle within range [-1..1]
                    Angle = Math.Atan2(rotated_vec_zb_za_y, rotated_vec_zb_za_x) / Math.PI
                End If

                ' Folds left and right turns together so Angle lies in [0..1] before scaling to a
                ' byte.
                If Angle < 0 Then Angle = -Angle

                sampleInfo1.Angle = CType(Angle * 255, Byte)

                ' add attractor index, speed, acceleration & angle to sample (depending on current position)
                Select Case sampleInfo.Position
                    Case 0
                        sampleInfo.Info0 = sampleInfo1
                        sampleInfo.Position = 1
                    Case 1
                        sampleInfo.Info1 = sampleInfo1
                        sampleInfo.Position = 2
                    Case 2
                        sampleInfo.Info2 = sampleInfo1
                        sampleInfo.Position = 3
                    Case 3
                        sampleInfo.Info3 = sampleInfo1
                        sampleInfo.Position = 4
                    Case 4
                        sampleInfo.Info4 = sampleInfo1
                        sampleInfo.Position = 5
                    Case 5
                        sampleInfo.Info5 = sampleInfo1
                        sampleInfo.Position = 6
                    Case 6
                        sampleInfo.Info6 = sampleInfo1
                        sampleInfo.Position = 7
                    Case 7
                        sampleInfo.Info7 = sampleInfo1
                        sampleInfo.Position = 0
                End Select

                ' assign the source point of the orbit used to compute the sample values
                Select Case Orbital.SourcePoint

                    Case Orbital.PointType.OrbitPoint
                        ' The sample is placed at zb, the middle of the three points, to match the
                        ' values computed above. previous1 is that point, and the other sources
                        ' read the same slot, sampleIndex1. Those slots are only written while
                        ' m_OrbitTransformationRequired or m_TriangleMetricRequired is set;
                        ' otherwise they hold defaults from the ReDim of Orbit. If SourcePoint
                        ' matches no case, sampleZ keeps its value from the previous cycle.
                        sampleZ = previous1
                    Case Orbital.PointType.OrbitTransformationPoint
                        sampleZ = Orbit(sampleIndex1).OrbitTransformationPoint
                    Case Orbital.PointType.TriangleMetricPoint
                        sampleZ = Orbit(sampleIndex1).TriangleMetricPoint
                End Select

                ' apply the first Orbital Z (pretransform) if it is enabled
                If Orbital.TransformationArray1.IsRequired Then
                    ' if transform fails then this point is considered invalid and should be eliminated
                    If Not Orbital.TransformationArray1.ApplyAll(sampleZ) Then GoTo SkipPlotCode
                End If

                ' initialize symmetry values for samples
                If symmetryRequired Then
                    ' Fills symmetryPoints and sets InitSymCount, at most symmetryCountMax; a
                    ' count of 0 drops the point.
                    Orbital.SymmetryTransformation.ApplySymmetryTransformation(sampleZ, symmetryPoints, InitSymCount)
                    If InitSymCount = 0 Then GoTo SkipPlotCode
                Else
                    ' default symmetry count to 1
                    InitSymCount = 1

                    ' default symmetry point & info to default values
                    symmetryPoints(0).Z = sampleZ
                    symmetryPoints(0).Index = 0
                End If

                ' generate a sample for each symmetric point
                For i As Integer = 0 To InitSymCount - 1

                    ' initialize symmetry entities for orbital sample
                    sampleZ = symmetryPoints(i).Z

                    ' initialize the symmetry index
                    symmetryIndex = symmetryPoints(i).Index

                    ' track maximum symmetry index encountered
                    If symmetryIndex > OrbitalSymmetryIndexMax Then OrbitalSymmetryIndexMax = symmetryIndex

                    ' apply the second Orbital Z (post-transform) if it is enabled
                    If Orbital.TransformationArray2.IsRequired Then
                        ' if transform fails then this point is considered invalid and should be eliminated
                        If Not Orbital.TransformationArray2.ApplyAll(sampleZ) Then Continue For
                    End If

                    ' scale the point to sample space coordinates
                    scaledPoint.X = (sampleZ.R - ViewCenter.X) / SamplePointSize
                    scaledPoint.Y = (sampleZ.I - ViewCenter.Y) / SamplePointSize

                    ' rotate point if necessary
                    If rotationRequired Then
                        ' Rotation by ViewAngle is done in sample space before rounding; CInt
                        ' rounds halves to even.
                        scaledPointX = RoundToSample(scaledPoint.X * angleCosine - scaledPoint.Y * angleSine, Samples.X) + xmid
                        scaledPointY = ymid - RoundToSample(scaledPoint.X * angleSine + scaledPoint.Y * angleCosine, Samples.Y)
                    Else
                        scaledPointX = RoundToSample(scaledPoint.X + xmid, Samples.X)
                        scaledPointY = RoundToSample(ymid - scaledPoint.Y, Samples.Y)
                    End If

                    ' add the orbit if its scaled value falls within boundaries
                    If (scaledPointX < 0) OrElse (scaledPointX >= Samples.X) OrElse (scaledPointY < 0) OrElse (scaledPointY >= Samples.Y) Then
                        OutOfBounds += 1
                    Else
                        ' the sample fell within the specified bounds
                        InBounds += 1

                        ' A cell keeps only the symmetry index and eight records from its most
                        ' recent hit; earlier hits survive only in Count.
                        OrbitalSample(scaledPointY, scaledPointX).SymmetryIndex = symmetryIndex
                        OrbitalSample(scaledPointY, scaledPointX).Info0 = sampleInfo.Info0
                        OrbitalSample(scaledPointY, scaledPointX).Info1 = sampleInfo.Info1
                        OrbitalSample(scaledPointY, scaledPointX).Info2 = sampleInfo.Info2
                        OrbitalSample(scaledPointY, scaledPointX).Info3 = sampleInfo.Info3
                        OrbitalSample(scaledPointY, scaledPointX).Info4 = sampleInfo.Info4
                        OrbitalSample(scaledPointY, scaledPointX).Info5 = sampleInfo.Info5
                        OrbitalSample(scaledPointY, scaledPointX).Info6 = sampleInfo.Info6
                        OrbitalSample(scaledPointY, scaledPointX).Info7 = sampleInfo.Info7
                        OrbitalSample(scaledPointY, scaledPointX).Position = sampleInfo.Position
                        OrbitalSample(scaledPointY, scaledPointX).Count += 1
                    End If
                Next
            End If
' Dropped and out-of-range points still count as processed cycles and use up the budget. Progress
' is reported every 16384 cycles.
SkipPlotCode:

            ' increment the number of iteration cycles checked
            Processed += 1

            ' update progress periodically
            If (Processed And 16383) = 0 Then controller.Update(Processed / maxCycles)
        End While

        ' add text exception info
        If ExceptionPoint IsNot Nothing Then AddInfo(String.Format("Orbit terminated early, reason: {0}.", ExceptionPoint), True)

        ' update view status
        controller.Finish()

        ' When no point was plotted, both counts are 0 and the rate is NaN.
        AddInfo(String.Format("Number of samples falling inside/outside window {0}:{1}, processing rate: {2:0}%.", InBounds, OutOfBounds, InBounds / (InBounds + OutOfBounds) * 100.0), True)
        If exceptionCount > 0 Then AddInfo(String.Format("Orbit processing exceptions handled: {0}.", exceptionCount), True)

        If minSpeed <> maxSpeed Then AddInfo(String.Format("Sample Speed range: {0} to {1}", minSpeed, maxSpeed), True)
        If minAcc <> maxAcc Then AddInfo(String.Format("Sample Acceleration range: {0} to {1}", minAcc, maxAcc), True)

        ' Set even when the orbit ended early, including a SingleAttractor orbit stopped at its
        ' first exception.
        SamplesOk = True   ' verify samples ok
    End Sub

    ' Rounds a sample-space coordinate, limiting it to [-limit..limit] so that far or undefined
    ' points stay outside the sample bounds.
    Private Shared Function RoundToSample(ByVal value As Double, ByVal limit As Integer) As Integer
        If Double.IsNaN(value) OrElse value >= limit Then Return limit
        If value <= -limit Then Return -limit
        Return CInt(value)
    End Function

    ''' <summary>
    ''' The display is disposed whether or not InitializeLSystem succeeds; Draw runs only when
    ''' bounds were computed.
    ''' </summary>
    Public Sub GenerateLSystem(ByVal controller As ITaskController, ByVal image As Image)
        Dim display As New LSystemDisplay()
        Try
            If InitializeLSystem(controller, image, display) Then
                LSystem.Draw(controller, display, LSystemProperties.Order)
            End If
        Finally
            display.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when ComputeBounds fails, leaving the display unset. Otherwise fits the
    ''' bounds, oriented by Rotation, inside the image less a margin on every side, keeping their
    ''' aspect ratio.
    ''' </summary>
    Private Function InitializeLSystem(ByVal controller As ITaskController, ByVal image As Image, ByVal display As LSystemDisplay) As Boolean
        Dim segmentCount As Integer
        Dim depthCount As Integer
        Dim bounds As RectangleR
        Dim boundsAspect, boundsWidth, boundsHeight As Double
        Dim lineWidth, margin As Integer
        Dim imageAspect, imageWidth, imageHeight As Double
        Dim x1, x2, y1, y2 As Double

        If LSystem.ComputeBounds(controller, bounds, depthCount, segmentCount, LSystemProperties.Order) Then

            ' orient the bounds according to the rotation
            Select Case LSystemProperties.Rotation
                ' For 90 and 270 degrees the x and y ranges are swapped, and a reversed pair of
                ' limits (x1 > x2) mirrors that axis; 180 reverses both.
                Case LSystemProperties.RotationType.Angle0
                    x1 = bounds.Origin.X
                    x2 = bounds.Corner.X
                    y1 = bounds.Origin.Y
                    y2 = bounds.Corner.Y
                Case LSystemProperties.RotationType.Angle90
                    x1 = bounds.Corner.Y
                    x2 = bounds.Origin.Y
                    y1 = bounds.Origin.X
                    y2 = bounds.Corner.X
                Case LSystemProperties.RotationType.Angle180
                    x1 = bounds.Corner.X
                    x2 = bounds.Origin.X
                    y1 = bounds.Corner.Y
                    y2 = bounds.Origin.Y
                Case LSystemProperties.RotationType.Angle270
                    x1 = bounds.Origin.Y
                    x2 = bounds.Corner.Y
                    y1 = bounds.Corner.X
                    y2 = bounds.Origin.X
            End Select

            ' margin is relative to the smaller image dimension
            If image.Width < image.Height Then
                margin = CInt(image.Width * LSystemProperties.Margin)
            Else
                margin = CInt(image.Height * LSystemProperties.Margin)
            End If

            boundsWidth = x2 - x1
            boundsHeight = y2 - y1
            ' Abs because reversed limits make the width or height negative. A zero height with
            ' nonzero width gives an infinite aspect, so the width branch is taken with
            ' scaledHeight 0.
            boundsAspect = Math.Abs(boundsWidth / boundsHeight)
            imageWidth = image.Width - margin * 2
            imageHeight = image.Height - margin * 2
            imageAspect = imageWidth / imageHeight

            ' fit the bounds to the image, keeping the aspect ratio
            If boundsAspect > imageAspect Then
                Dim scaledHeight As Double = imageWidth / boundsAspect
                display.XYSpace.Reset(x1, x2, y1, y2, 0.0, imageWidth, scaledHeight, 0.0)
                display.XYSpace.ResetScreenOffset(margin, (imageHeight - scaledHeight) / 2 + margin)
                ' Line width follows the fitted image dimension, not the size of the bounds.
                lineWidth = CInt(imageWidth * LSystemProperties.LineWidth)
            Else
                Dim scaledWidth As Double = imageHeight * boundsAspect
                display.XYSpace.Reset(x1, x2, y1, y2, 0.0, scaledWidth, imageHeight, 0.0)
                display.XYSpace.ResetScreenOffset((imageWidth - scaledWidth) / 2 + margin, margin)
                lineWidth = CInt(imageHeight * LSystemProperties.LineWidth)
            End If

            ' depthCount and segmentCount hold the colour range. Without colour commands it stays
            ' empty (minimum above maximum), and every segment has colour 0.
            If depthCount > segmentCount Then depthCount = 0 : segmentCount = 0
            display.Reset(image, Me, depthCount, segmentCount, lineWidth)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Built on first call and cached; every caller gets the same array.
    ''' </summary>
    Public Function Editors() As IPropertiesEditorNode()
        If m_Editors Is Nothing Then
            m_Editors = New IPropertiesEditorNode() {New FractalEditorNode(Me)}
        End If
        Return m_Editors
    End Function

    ''' <summary>
    ''' Compares each id with all earlier ones and throws on the first duplicate, naming the earlier
    ''' object's title. An empty list passes.
    ''' </summary>
    Friend Shared Sub ValidateBuiltinObjects(ByVal accessor As IObjectAccessor)

        ' make sure only one object has a particular objectid
        Dim i, j As Integer
        Dim x As System.Guid
        Dim obj As Object

        Dim objects As ArrayList = accessor.Objects()

        ' see if any duplicate ids exist
        For i = 0 To objects.Count - 1

            obj = objects(i)
            x = accessor.ObjectId(obj)

            For j = 0 To i - 1
                If x.Equals(accessor.ObjectId(objects(j))) Then
                    Throw New Exception(String.Format("internal error, duplicate object found in {0}, Title = '{1}', Id = {2}", accessor.Name, accessor.ObjectTitle(objects(j)), x.ToString))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' When two user objects share an id, the later one gets a new id and the earlier keeps its
    ''' own. A collision with a built-in also resets the user object's id. The file is saved only
    ''' when an id changed.
    ''' </summary>
    Friend Shared Sub ValidateMyObjects(ByVal accessor As IObjectAccessor)

        ' check for objectid collisions with builtins
        Dim myobjects As ArrayList
        Dim builtins As ArrayList
        Dim i, j As Integer
        Dim x As System.Guid
        Dim collide As Boolean    ' ids collide either within myObjects or between builtins and myObjects
        Dim corrected As Boolean

        ' validate my objects to make sure they don't have objectids conflicting with builtins
        builtins = accessor.BuiltInObjects
        Dim builtinCount As Integer = builtins.Count
        myobjects = accessor.Objects

        corrected = False
        For i = 0 To myobjects.Count - 1
            Dim obj As Object = myobjects(i)

            x = accessor.ObjectId(obj)      ' id of object to be tested
            collide = False

            ' compare id to all previous main objects
            For j = 0 To i - 1
                ' Uses the current ids of earlier objects, including ids already reset in this
                ' pass.
                If x.Equals(accessor.ObjectId(myobjects(j))) Then collide = True
            Next

            ' compare id to all built-in objects
            For j = 0 To builtinCount - 1
                If x.Equals(accessor.ObjectId(builtins(j))) Then collide = True    ' found a collision with a built-in object
            Next

            ' if collision found, reset id to a new creation id 
            If collide Then
                accessor.ResetObjectId(obj)
                corrected = True
            End If
        Next

        If corrected Then accessor.SaveToFile()
    End Sub

    Public Class InfoChangedEventArgs
        Inherits EventArgs

        Public Type As ChangeType           ' type of modification
        Public Text As String               ' text to be added

        ' changed event
        Public Sub New(ByVal type As ChangeType, ByVal text As String)
            Me.Type = type
            Me.Text = text
        End Sub

        ' cleared event
        Public Sub New(ByVal type As ChangeType)
            Me.Type = type
            ' Cleared events carry an empty Text rather than Nothing.
            Me.Text = String.Empty
        End Sub

        Public Enum ChangeType As Integer
            TextAdded = 0
            TextCleared = 1
        End Enum
    End Class

    Public Class SolidGuessingModeDescriptor
        Public Text As String
        Public StepSize As Integer

        Public Sub New(ByVal text As String, ByVal stepSize As Integer)
            Me.Text = text
            Me.StepSize = stepSize
        End Sub

        Public Overrides Function ToString() As String
            Return Me.Text
        End Function
    End Class

    Public Class OverSamplingModeDescriptor
        Public Text As String
        Public ScaleFactor As Integer

        Public Sub New(ByVal text As String, ByVal scaleFactor As Integer)
            Me.Text = text
            Me.ScaleFactor = scaleFactor
        End Sub

        Public Overrides Function ToString() As String
            Return Me.Text
        End Function
    End Class

    ''' <summary>
    ''' Applies F and then G, each as s * F((z - o) / s) + o with origin o and scale s, skipping a
    ''' function whose type is Ident. Origin 1 and scale 2 turn z = 3 into 2 * F(1) + 1.
    ''' </summary>
    Private Class CompositeFunctionInfo
        Private ArgF As ComplexFunction.Type
        Private ArgG As ComplexFunction.Type
        Private ArgOriginF, ArgOriginG, ArgScaleF, ArgScaleG As ComplexNumber
        Private ScaleFRequired, ScaleGRequired As Boolean

        Public Sub Initialize(ByVal iterateProcessor As ComplexExpr)
            ArgF = ComplexFunction.Lookup(iterateProcessor.Proxy("F").FunctionName)
            ArgG = ComplexFunction.Lookup(iterateProcessor.Proxy("G").FunctionName)

            Dim coord As ComplexExpr.ComplexSymbol
            coord = iterateProcessor.Symbol("OriginF")
            ' A missing symbol leaves the field at its default value.
            If Not coord Is Nothing Then ArgOriginF = coord.Data

            coord = iterateProcessor.Symbol("OriginG")
            If Not coord Is Nothing Then ArgOriginG = coord.Data

            coord = iterateProcessor.Symbol("ScaleF")
            If Not coord Is Nothing Then ArgScaleF = coord.Data

            coord = iterateProcessor.Symbol("ScaleG")
            If Not coord Is Nothing Then ArgScaleG = coord.Data

            ' Scaling is skipped only when the scale is exactly 1 + 0i.
            ScaleFRequired = (ArgScaleF.R <> 1.0 OrElse ArgScaleF.I <> 0.0)
            ScaleGRequired = (ArgScaleG.R <> 1.0 OrElse ArgScaleG.I <> 0.0)
        End Sub

        Public Sub Apply(ByRef z As ComplexNumber)
            Dim a, b As Double
            Dim w As ComplexNumber

            ' process F argument
            If ArgF <> ComplexFunction.Type.Ident Then
                z.R -= ArgOriginF.R
                z.I -= ArgOriginF.I
                If ScaleFRequired Then
                    If ArgScaleF.I = 0.0 Then
                        ' A zero scale makes the quotient ComplexInfinity before F is applied.
                        If ArgScaleF.R = 0.0 Then
                            w = ComplexConstants.ComplexInfinity
                        Else
                            w.R = z.R / ArgScaleF.R
                            ' Keeps the imaginary part at +0.0; dividing 0.0 by a negative scale
                            ' would give -0.0.
                            If z.I = 0.0 Then
                                w.I = 0.0
                            Else
                                w.I = z.I / ArgScaleF.R
                            End If
                        End If
                    ElseIf ArgScaleF.R = 0.0 Then
                        w.R = z.I / ArgScaleF.I
                        w.I = -z.R / ArgScaleF.I
                    Else
                        a = ArgScaleF.R
                        b = ArgScaleF.I
                        If a < 0.0 Then a = -a
                        If b < 0.0 Then b = -b
                        ' Divides by the ratio of the smaller to the larger scale component,
                        ' avoiding c^2 + d^2, which could overflow for large components. Both
                        ' branches equal ((xc + yd) + i(yc - xd)) / (c^2 + d^2).
                        If a < b Then
                            a = ArgScaleF.R / ArgScaleF.I
                            b = ArgScaleF.I + a * ArgScaleF.R
                            w.R = (z.R * a + z.I) / b
                            w.I = (z.I * a - z.R) / b
                        Else
                            a = ArgScaleF.I / ArgScaleF.R
                            b = ArgScaleF.R + a * ArgScaleF.I
                            w.R = (z.R + z.I * a) / b
                            w.I = (z.I - z.R * a) / b
                        End If
                    End If
                    z = w
                End If
                ComplexFunction.Apply(ArgF, z)
                If ScaleFRequired Then
                    w.R = z.R * ArgScaleF.R - z.I * ArgScaleF.I
                    w.I = z.R * ArgScaleF.I + z.I * ArgScaleF.R
                    z = w
                End If
                z.R += ArgOriginF.R
                z.I += ArgOriginF.I
            End If

            ' process G argument
            If ArgG <> ComplexFunction.Type.Ident Then
                ' G repeats the same steps on F's result with its own origin and scale.
                z.R -= ArgOriginG.R
                z.I -= ArgOriginG.I
                If ScaleGRequired Then
                    If ArgScaleG.I = 0.0 Then
                        If ArgScaleG.R = 0.0 Then
                            w = ComplexConstants.ComplexInfinity
                        Else
                            w.R = z.R / ArgScaleG.R
                            If z.I = 0.0 Then
                                w.I = 0.0
                            Else
                                w.I = z.I / ArgScaleG.R
                            End If
                        End If
                    ElseIf ArgScaleG.R = 0.0 Then
                        w.R = z.I / ArgScaleG.I
                        w.I = -z.R / ArgScaleG.I
                    Else
                        a = ArgScaleG.R
                        b = ArgScaleG.I
                        If a < 0.0 Then a = -a
                        If b < 0.0 Then b = -b
                        If a < b Then
                            a = ArgScaleG.R / ArgScaleG.I
                            b = ArgScaleG.I + a * ArgScaleG.R
                            w.R = (z.R * a + z.I) / b
                            w.I = (z.I * a - z.R) / b
                        Else
                            a = ArgScaleG.I / ArgScaleG.R
                            b = ArgScaleG.R + a * ArgScaleG.I
                            w.R = (z.R + z.I * a) / b
                            w.I = (z.I - z.R * a) / b
                        End If
                    End If
                    z = w
                End If
                ComplexFunction.Apply(ArgG, z)
                If ScaleGRequired Then
                    w.R = z.R * ArgScaleG.R - z.I * ArgScaleG.I
                    w.I = z.R * ArgScaleG.I + z.I * ArgScaleG.R
                    z = w
                End If
                z.R += ArgOriginG.R
                z.I += ArgOriginG.I
            End If
        End Sub
    End Class

    Friend Class FractalEditorNode
        Implements IPropertiesEditorNode

        Private m_Fractal As Fractal

        Public Sub New(ByVal fractal As Fractal)
            m_Fractal = fractal
        End Sub

        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Dim nodes As New ArrayList
            ' Classic and Orbital fractals get the same orbit transformation and triangle metric
            ' nodes. L-system fractals get only their own node, and any other type gets no
            ' children.
            Select Case m_Fractal.Type
                Case FractalType.Classic
                    nodes.Add(New ClassicFractalEditorNode(m_Fractal))
                    nodes.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_Fractal.OrbitTransformation, "Orbit Transformation"))
                    nodes.Add(New TriangleMetricSetEditorNode(m_Fractal))
                Case FractalType.Orbital
                    nodes.Add(New Orbital.OrbitalEditorNode(m_Fractal))
                    nodes.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_Fractal.OrbitTransformation, "Orbit Transformation"))
                    nodes.Add(New TriangleMetricSetEditorNode(m_Fractal))
                Case FractalType.LSystem
                    nodes.Add(New LSystemEditorNode(m_Fractal))
            End Select
            Return CommonTools.EditorNodeArray(nodes)
        End Function

        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            Return New FractalEditor(container, Label(), m_Fractal)
        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return "General"
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\gen.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            ' Releasing an editor disposes its control.
            editor.Control().Dispose()
        End Sub
    End Class

    Friend Class ClassicFractalEditorNode
        Implements IPropertiesEditorNode

        Private m_Fractal As Fractal

        Public Sub New(ByVal fractal As Fractal)
            m_Fractal = fractal
        End Sub

        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Dim nodes As New ArrayList
            nodes.Add(New FractalEquation.FractalEquationEditorNode(m_Fractal, m_Fractal.FractalEquation))
            If m_Fractal.MagnitudeValueExpression = MagnitudeValueExpressionMap.MagnitudeExpression Then
                nodes.Add(New MagnitudeExpressionEditorNode(m_Fractal))
            End If
            nodes.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_Fractal.TransformationArray, "Transformation"))
            nodes.Add(New AlternateMappingEditorNode(m_Fractal, "Alternate Mapping 1", m_Fractal.Alternate1))
            If m_Fractal.OrbitTrapProcessing = ProcessingMode.None Then
                nodes.Add(New AlternateMappingEditorNode(m_Fractal, "Alternate Mapping 2", m_Fractal.Alternate2))
            Else
                ' Building the child list has a side effect: with orbit trap processing on,
                ' Alternate2.Mapping is reset to None and its editor is not offered.
                m_Fractal.Alternate2.Mapping = AlternateValueInfo.AlternateMap.None
            End If
            If m_Fractal.ClassicProcessing <> ProcessingMode.None Then
                nodes.Add(New Classic.ClassicEditorNode(m_Fractal))
            End If
            If m_Fractal.OrbitTrapProcessing <> ProcessingMode.None Then
                nodes.Add(New OrbitTrap.OrbitTrapEditorNode(m_Fractal))
            End If
            Return CommonTools.EditorNodeArray(nodes)
        End Function

        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            Return New ClassicFractalEditor(container, Label(), m_Fractal)
        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return "Mandelbrot / Julia / Newton"
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\mandel.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            editor.Control().Dispose()
        End Sub
    End Class

    Partial Friend Class AlternateMappingEditorNode
        Implements IPropertiesEditorNode

        Private m_Fractal As Fractal
        Private m_Title As String
        Private m_AlternateValueInfo As AlternateValueInfo

        Public Sub New(ByVal fractal As Fractal, ByVal title As String, ByVal obj As AlternateValueInfo)
            m_Fractal = fractal
            m_Title = title
            m_AlternateValueInfo = obj
        End Sub
    End Class

End Class

End Namespace
