' Samples every pixel of the viewport by iterating its complex value until it escapes, converges,
' repeats or reaches MaxDwell, and stores one SamplePoint per pixel in Sample. A setup phase
' chooses a hand-written inline formula or the general compiled iterate expression, and derives
' the flags for square precalculation, cycle detection, root detection and solid guessing. The
' per-pixel loop shares the Operand objects with the compiled expressions, fills the Orbit array
' for triangle metrics and orbit traps, and updates Roots for later root processing. With solid
' guessing, GoTo statements send control back into one per-pixel routine (SolidGuess, DomainError,
' StoreSample) to refine blocks and residual edges. Statistics go to AddInfo, and ProcessRoots
' runs at the end for full fractals.
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools

    Partial Public Class Fractal

#Region "Sampling - Generate Data"

        ''' <summary>
        ''' Fills Sample, and m_SampledImage when orbit trap images are computed on the fly, for the
        ''' whole Samples grid, reporting progress through controller. It throws
        ''' TaskCancelledException before allocating anything if neither processing mode activates
        ''' controllers, or if the magnitude expression or triangle metric failed to compile. It
        ''' relies on class state set up elsewhere: the equation, the shared operands, the
        ''' alternates, the orbit trap and the viewport settings. SamplesOk is set only after every
        ''' pixel and the root processing have finished, so an exception partway through leaves it
        ''' untouched.
        ''' </summary>
        Private Sub GenerateSamples(ByVal controller As ITaskController)

            'Samples the current fractal and stores the data in the sample array
            Dim absR As Double, absI As Double, angle As Double
            ' K, L, M and N are read from the iterate expression's symbols only on the Case Else
            ' branch below. Both forms are kept because some inline formulas scale by the real
            ' value while others use the rounded Integer as an exponent or compare exponents.
            Dim rfm_parameterK As Double, rfm_parameterL As Double, rfm_parameterM As Double, rfm_parameterN As Double
            Dim rfm_intparameterK As Integer, rfm_intparameterL As Integer, rfm_intparameterM As Integer, rfm_intparameterN As Integer
            ' Never assigned, so it holds the default OrbitPointInfo; it is used to clear Orbit(0)
            ' at the start of each pixel.
            Dim orbitPoint As OrbitPointInfo
            Dim cycleNextInterval As Integer, cycleCurrentInterval As Integer
            ' errorSample gets Dwell -1 before the loop and replaces any sample that hits a domain
            ' error; emptySample is never assigned and resets tempSample at the start of every
            ' pixel.
            Dim errorSample As SamplePoint, emptySample As SamplePoint, tempSample As SamplePoint
            Dim origin As PointR, delta As PointR, extent As PointR
            Dim deltaR As Double, deltaI As Double, deltaMag As Double
            Dim r2 As Double, i2 As Double, ri As Double
            ' zeroPoint is never assigned and is the starting value of z and of both previous
            ' points. cycleResetPoint holds Double.MaxValue in both parts, so the first cycle
            ' comparison of a pixel cannot match a real orbit point.
            Dim prevNextHashPtr As ComplexNumber, cycleResetPoint As ComplexNumber, zeroPoint As ComplexNumber
            Dim inSet As Boolean
            Dim triangleMetric As Double, triangleMetricPoint As ComplexNumber
            Dim orbitTriangleMetric As Double, orbitTriangleMetricPoint As ComplexNumber
            ' Each offset pair records how far the pending sub-sample sits up and left of the
            ' main-loop corner (xx, yy) at one solid guessing level; inside the block logic px and
            ' py are recomputed as xx or yy minus the active offsets.
            Dim offset2x2X As Integer, offset2x2Y As Integer
            Dim offset4x4X As Integer, offset4x4Y As Integer
            Dim offset8x8X As Integer, offset8x8Y As Integer
            Dim magnitudeCalcRequired As Boolean, alternateInstructions As Boolean, altProcess As Boolean, useCycleDetection As Boolean
            Dim cycleCount As Integer, cycleThreshold As Double, rfm_epsilon As Double
            Dim polynomialSymbol As ComplexExpr.ComplexSymbol, denominatorSymbol As ComplexExpr.ComplexSymbol
            Dim symbol As ComplexExpr.ComplexSymbol, tSymbol As ComplexExpr.ComplexSymbol
            Dim compositeFunction As CompositeFunctionInfo
            Dim rootFindingMethodType As RootFindingMethod.MethodType
            Dim inlineEquation As InlineFractalEquation
            Dim rootIndex As Integer
            Dim exprInitialize As ComplexExpr, exprIterate As ComplexExpr
            Dim useCalculatedZ As Boolean, useSolidGuessing As Boolean, previousInSet As Boolean, useSquarePrecalc As Boolean
            Dim cycleStartDwell As Integer
            Dim escapedCount As Integer, domainErrors As Integer, inSetCount As Integer, trappedSampleCount As Integer
            Dim interiorGuessing As Boolean, exteriorGuessing As Boolean, bottomEdgePass As Boolean, rightEdgePass As Boolean
            Dim d1 As Double, d2 As Double, ratio As Double
            Dim magRefPt As MagnitudeReferencePointMap, seedRequired As Boolean
            ' phase2x2, phase4x4 and phase8x8 record which sub-sample of a block is pending at
            ' each level, so after a jump back to SolidGuess and the store, the block logic
            ' resumes at the right step. solidGuessSkipCount adds up the samples filled instead of
            ' computed.
            Dim solidGuessSkipCount As Integer, phase2x2 As Integer, phase4x4 As Integer, phase8x8 As Integer, stepSize As Integer
            Dim xx As Integer, xEnd As Integer, xResidual As Integer
            Dim yy As Integer, yEnd As Integer, yResidual As Integer
            Dim px As Integer, py As Integer
            Dim coefficientsArg As String, denominatorArg As String, methodArg As String, epsilonArg As String
            Dim cleanIterateInstructions As String
            Dim z As ComplexNumber, prior As ComplexNumber, zprev1 As ComplexNumber, zprev2 As ComplexNumber
            Dim transformedPoint As ComplexNumber, transformedOrbitPoint As ComplexNumber
            Dim newtonOpA As ComplexNumber, newtonOpB As ComplexNumber, newtonOpC As ComplexNumber
            Dim angle1 As Double, angle2 As Double, cos1 As Double, cos2 As Double
            Dim sin1 As Double, sin2 As Double, cosMix As Double, sinMix As Double

            ' Progress runs from Start here to Finish after the last row, with Update calls in
            ' between.
            controller.Start("Generating data")
            ' At least one of the two modes must be ActivateControllers; the other may be None or
            ' any other value, and its sections below are skipped or run according to their own
            ' tests.
            If ClassicProcessing <> ProcessingMode.ActivateControllers AndAlso OrbitTrapProcessing <> ProcessingMode.ActivateControllers Then Throw New TaskCancelledException("You must activate either Classic controllers or Orbit Trap controllers.")
            If (Not m_MagnitudeComplexExpr.IsValid) Then Throw New TaskCancelledException("Magnitude Expression failed to compile.")
            If (Not Me.TriangleMetricSet.IsValid()) Then Throw New TaskCancelledException("Triangle Metric failed to compile.")

            ' trapArray and Trapped exist only when orbit traps are processed; every later use of
            ' them is guarded by the same OrbitTrapProcessing <> None test.
            Dim trapArray As OrbitTrapArray = Nothing
            If OrbitTrapProcessing <> ProcessingMode.None Then
                trapArray = Me.OrbitTrap.OrbitTrapArray
                ' Trapped has TrappedArrayCount entries; TrappedCount is reset per pixel and says
                ' how many of them the current pixel has filled.
                ReDim Trapped(Me.OrbitTrap.TrappedArrayCount - 1)
            End If

            'Set up the data structures for generating the fractal image
            ReDim Sample(Samples.Y - 1, Samples.X - 1)
            ' Both arrays are indexed (row, column), so the pixel at column px and row py lives at
            ' (py, px). The sampled image is written only when orbit trap images are computed on
            ' the fly.
            ReDim m_SampledImage(Samples.Y - 1, Samples.X - 1)

            ' Guessing needs a guessing mode, no oversampling and no on-the-fly orbit trap image.
            ' If any of these fails, stepSize stays 1 and every pixel is sampled individually.
            useSolidGuessing = (SolidGuessing <> SolidGuessingMode.None AndAlso OverSampling = OverSamplingMode.None AndAlso (Not ComputeOrbitTrapImageOnTheFly))

            ' All solid guessing state starts cleared. With guessing off, stepSize 1 and zero
            ' residuals make the main loop visit each pixel exactly once and the edge passes never
            ' start.
            xResidual = 0
            yResidual = 0
            stepSize = 1
            rightEdgePass = False
            bottomEdgePass = False
            phase2x2 = 0
            phase4x4 = 0
            phase8x8 = 0
            interiorGuessing = False
            exteriorGuessing = False
            solidGuessSkipCount = 0

            If useSolidGuessing Then
                ' StepSize from the mode's descriptor is the block edge the main loop steps by.
                stepSize = SolidGuessingModeDescriptors()(CInt(SolidGuessing)).StepSize

                'Calculate the residual pixels along the right and bottom side of the image
                xResidual = (Samples.X - 1) And (stepSize - 1)
                ' Masking with stepSize - 1 equals the remainder modulo stepSize when stepSize is
                ' a power of two. Example: 101 columns and stepSize 8 give 100 And 7 = 4 residual
                ' columns, so the main loop ends at column 96 and columns 97 to 100 are left for
                ' the right edge pass.
                yResidual = (Samples.Y - 1) And (stepSize - 1)
            End If

            'Gather generic expressions for evaluating fractal
            exprIterate = Me.FractalEquation.IterateProcessingSection.ComplexExpr
            ' The Initialize section is evaluated per pixel only when it is not empty; otherwise
            ' exprInitialize stays Nothing and the call is skipped.
            exprInitialize = Nothing
            If (Not Me.FractalEquation.InitializeProcessingSection.ComplexExpr.IsEmpty) Then exprInitialize = Me.FractalEquation.InitializeProcessingSection.ComplexExpr

            ' For Julia equations the pixel becomes the starting z and C keeps whatever value it
            ' already holds; otherwise z starts at InitialZ and the pixel becomes C.
            useCalculatedZ = Me.FractalEquation.IsJulia

            magRefPt = MagnitudeReferencePoint
            ' Equations that are not Divergent never use the origin as magnitude reference; it is
            ' replaced by the previous orbit point, so their magnitude measures the step between
            ' consecutive orbit points.
            If Me.FractalEquation.Type <> MiveNex.FractalTools.FractalEquation.EquationType.Divergent AndAlso magRefPt = MagnitudeReferencePointMap.Origin Then magRefPt = MagnitudeReferencePointMap.PreviousOrbitPoint
            ' The squares r2, i2 and ri are computed from the magnitude delta. Only with the
            ' origin reference is that delta z itself, so only then can the inline formulas reuse
            ' them as the squares of the previous z.
            useSquarePrecalc = (magRefPt = MagnitudeReferencePointMap.Origin)

            ' Inline equations replace the compiled iterate expression with hand-written
            ' arithmetic. NoMatch means the generic evaluator is used unless the pattern checks
            ' below recognise a polynomial or solver statement.
            inlineEquation = LookupInlineEquation(Me.FractalEquation)

            ' Defaults for the polynomial and solver paths: no coefficient symbols, Newton as the
            ' method and an epsilon of 1.0. Only the NoMatch branch below can change them.
            polynomialSymbol = Nothing
            denominatorSymbol = Nothing
            rootFindingMethodType = RootFindingMethod.MethodType.Newton
            rfm_epsilon = 1.0
            compositeFunction = Nothing
            tSymbol = Nothing

            Select Case inlineEquation
                Case InlineFractalEquation.CompositeFunction
                    compositeFunction = New CompositeFunctionInfo()
                    ' The composite function is built once from the iterate expression and then
                    ' applied on every iteration.
                    compositeFunction.Initialize(exprIterate)

                Case InlineFractalEquation.NoMatch
                    ' White space is removed so the pattern checks compare statement text
                    ' regardless of spacing. Each check fills in the argument names it finds, and
                    ' those names are looked up as symbols of the compiled iterate expression.
                    cleanIterateInstructions = CompilerTools.RemoveWhiteSpace(Me.FractalEquation.IterateProcessingSection.Instructions)
                    coefficientsArg = ""
                    denominatorArg = ""
                    methodArg = ""
                    epsilonArg = ""
                    ' The plain, PlusC, Quotient and QuotientPlusC Horner forms are tried in this
                    ' order; the first match fixes the inline case, and a quotient form also
                    ' fetches the denominator coefficients.
                    If CompilerTools.IsHornerEvaluatePolynomialStatement(cleanIterateInstructions, coefficientsArg) Then
                        polynomialSymbol = exprIterate.Symbol(coefficientsArg)
                        inlineEquation = InlineFractalEquation.HornerEvaluatePolynomial
                    ElseIf CompilerTools.IsHornerEvaluatePolynomialPlusCStatement(cleanIterateInstructions, coefficientsArg) Then
                        polynomialSymbol = exprIterate.Symbol(coefficientsArg)
                        inlineEquation = InlineFractalEquation.HornerEvaluatePolynomialPlusC
                    ElseIf CompilerTools.IsHornerEvaluatePolynomialQuotientStatement(cleanIterateInstructions, coefficientsArg, denominatorArg) Then
                        polynomialSymbol = exprIterate.Symbol(coefficientsArg)
                        denominatorSymbol = exprIterate.Symbol(denominatorArg)
                        inlineEquation = InlineFractalEquation.HornerEvaluatePolynomialQuotient
                    ElseIf CompilerTools.IsHornerEvaluatePolynomialQuotientPlusCStatement(cleanIterateInstructions, coefficientsArg, denominatorArg) Then
                        polynomialSymbol = exprIterate.Symbol(coefficientsArg)
                        denominatorSymbol = exprIterate.Symbol(denominatorArg)
                        inlineEquation = InlineFractalEquation.HornerEvaluatePolynomialQuotientPlusC
                    ElseIf CompilerTools.IsSolverApplyToPolynomialStatement(cleanIterateInstructions, methodArg, epsilonArg, coefficientsArg) Then
                        symbol = exprIterate.Symbol(methodArg)
                        ' The method symbol's real part is converted to Integer and cast to
                        ' MethodType; if the symbol is missing, the Newton default stays.
                        If symbol IsNot Nothing Then rootFindingMethodType = CType(CInt(symbol.Data.R), RootFindingMethod.MethodType)
                        ' Newton has its own inline path, which takes no epsilon. Every other
                        ' method also reads the epsilon symbol and keeps 1.0 when it is missing.
                        If rootFindingMethodType = RootFindingMethod.MethodType.Newton Then
                            polynomialSymbol = exprIterate.Symbol(coefficientsArg)
                            inlineEquation = InlineFractalEquation.NewtonApplyToPolynomial
                        Else
                            symbol = exprIterate.Symbol(epsilonArg)
                            If symbol IsNot Nothing Then rfm_epsilon = symbol.Data.R
                            polynomialSymbol = exprIterate.Symbol(coefficientsArg)
                            inlineEquation = InlineFractalEquation.SolverApplyToPolynomial
                        End If
                    ElseIf CompilerTools.IsSolverApplyToPolynomialPlusCStatement(cleanIterateInstructions, methodArg, epsilonArg, coefficientsArg) Then
                        symbol = exprIterate.Symbol(methodArg)
                        If symbol IsNot Nothing Then rootFindingMethodType = CType(CInt(symbol.Data.R), RootFindingMethod.MethodType)
                        If rootFindingMethodType = RootFindingMethod.MethodType.Newton Then
                            polynomialSymbol = exprIterate.Symbol(coefficientsArg)
                            inlineEquation = InlineFractalEquation.NewtonApplyToPolynomialPlusC
                        Else
                            symbol = exprIterate.Symbol(epsilonArg)
                            If symbol IsNot Nothing Then rfm_epsilon = symbol.Data.R
                            polynomialSymbol = exprIterate.Symbol(coefficientsArg)
                            inlineEquation = InlineFractalEquation.SolverApplyToPolynomialPlusC
                        End If
                    End If

                Case Else
                    ' Parameters of the inline equations come from the K, L, M and N symbols of
                    ' the iterate expression. CInt rounds to the nearest integer with halves going
                    ' to the even neighbour, so K = 2.5 gives the integer power 2 while the Double
                    ' form keeps 2.5. A missing symbol leaves both forms at 0.
                    symbol = exprIterate.Symbol("K")
                    If symbol IsNot Nothing Then
                        rfm_parameterK = symbol.Data.R
                        rfm_intparameterK = CInt(rfm_parameterK)
                    End If

                    symbol = exprIterate.Symbol("L")
                    If symbol IsNot Nothing Then
                        rfm_parameterL = symbol.Data.R
                        rfm_intparameterL = CInt(rfm_parameterL)
                    End If

                    symbol = exprIterate.Symbol("M")
                    If symbol IsNot Nothing Then
                        rfm_parameterM = symbol.Data.R
                        rfm_intparameterM = CInt(rfm_parameterM)
                    End If

                    symbol = exprIterate.Symbol("N")
                    If symbol IsNot Nothing Then
                        rfm_parameterN = symbol.Data.R
                        rfm_intparameterN = CInt(rfm_parameterN)
                    End If

                    ' tSymbol is looked up only on this branch; the inline cases that read
                    ' tSymbol.Data depend on the equation defining T.
                    tSymbol = exprIterate.Symbol("T")
            End Select

            'Determine the required processing steps
            altProcess = (Alternate1.Mapping <> AlternateValueInfo.AlternateMap.None OrElse Alternate2.Mapping <> AlternateValueInfo.AlternateMap.None)
            ' altProcess runs ProcessOrbit after each pixel for any alternate mapping;
            ' alternateInstructions additionally runs the alternates' Initialize, Iterate and
            ' Finalize processors during and after the iteration.
            alternateInstructions = (Alternate1.Mapping = AlternateValueInfo.AlternateMap.Instructions OrElse Alternate2.Mapping = AlternateValueInfo.AlternateMap.Instructions)
            ' Roots are seeded only for Julia equations under classic processing. seedRequired
            ' also switches cycle detection off below.
            seedRequired = (RootDetectionActive AndAlso useCalculatedZ AndAlso ClassicProcessing <> ProcessingMode.None)

            ' Partial fractals keep Roots and RootsFound from the earlier run, so new samples are
            ' matched against the existing roots. A full run clears the count and, when seeding,
            ' reallocates RootDetectionMaxRoots slots.
            If (Not IsPartialFractal) Then
                'For partial fractals, we want to retain the original root structure
                If seedRequired Then ReDim Roots(RootDetectionMaxRoots - 1)
                RootsFound = 0
            End If
            ' Cycle detection applies only to Divergent equations without orbit traps and without
            ' root seeding. When it finds a cycle the pixel leaves the loop still counted as in
            ' the set.
            useCycleDetection = (CycleDetectionActive AndAlso OrbitTrapProcessing = ProcessingMode.None AndAlso Me.FractalEquation.Type = MiveNex.FractalTools.FractalEquation.EquationType.Divergent AndAlso (Not seedRequired))

            ' Cycle checks start no earlier than dwell 2 and no earlier than MinDwell; this value
            ' also seeds both interval counters for every pixel.
            cycleStartDwell = Math.Max(2, CInt(MinDwell))
            cycleCount = 0
            previousInSet = False
            cycleResetPoint = New ComplexNumber(Double.MaxValue, Double.MaxValue)
            ' The match tolerance scales with SamplePointSize: two orbit points closer than this
            ' in both coordinates count as the same point.
            cycleThreshold = SamplePointSize * CycleFactor

            ' Only the expressions built on |x| and |y| need absolute values, so absR and absI are
            ' computed only for these; the others work from r2, i2 and ri.
            Select Case MagnitudeValueExpression
                Case MagnitudeValueExpressionMap.MinAbsXAbsY, MagnitudeValueExpressionMap.MaxAbsXAbsY, MagnitudeValueExpressionMap.AbsXaddAbsY2, MagnitudeValueExpressionMap.AbsXsubAbsY2, MagnitudeValueExpressionMap.AbsXaddAbsY, MagnitudeValueExpressionMap.AbsXsubAbsY, MagnitudeValueExpressionMap.AbsX3addAbsY3, MagnitudeValueExpressionMap.AbsX3subAbsY3
                    magnitudeCalcRequired = True
                Case Else
                    magnitudeCalcRequired = False
            End Select

            ' PointsProcessed counts stored samples, including error samples and those produced by
            ' the edge passes.
            PointsProcessed = 0
            ' Orbit has MaxDwell + 1 slots: index 0 holds the start point and 1 to MaxDwell hold
            ' one point per iteration, matching the loop that stops once Dwell reaches MaxDwell.
            ReDim Orbit(MaxDwell)
            domainErrors = 0
            inSetCount = 0
            escapedCount = 0
            trappedSampleCount = 0
            ' Dwell -1 marks a failed sample; the statistics below count only samples with
            ' positive dwell, so errors stay out of them.
            errorSample.Dwell = -1

            ' GetViewport supplies origin, delta and extent, which map pixel indices to the
            ' complex plane below.
            GetViewport(SamplePointSize, Samples, origin, delta, extent)

            ' The main loop stops short of the residual columns and rows; with stepSize 1 both
            ' residuals are 0 and xEnd, yEnd are the last indices.
            xEnd = Samples.X - 1 - xResidual
            yEnd = Samples.Y - 1 - yResidual

            '-----  Top of Sampling loop  -----
            For yy = 0 To yEnd Step stepSize
                ' With solid guessing each (xx, yy) is the bottom-right corner of a block of size
                ' stepSize. px and py start there and may later move up or left to sample points
                ' inside the block.
                For xx = 0 To xEnd Step stepSize
                    px = xx
                    py = yy

' Start of the per-pixel routine. Every sample, whether a main-loop corner, a solid guessing
' sub-sample or an edge pixel, enters here with px and py already set and leaves through
' StoreSample.
SolidGuess:
                    '------- Initialize loop control variables -----------
                    z = zeroPoint
                    ' Both previous orbit points are reset for every pixel, so formulas that use
                    ' zprev1 or zprev2 see the reset value on their first iterations.
                    zprev1 = zeroPoint
                    zprev2 = zeroPoint
                    tempSample = emptySample

                    ' Each pixel starts with no saved point and the interval counters back at
                    ' cycleStartDwell, so nothing from the previous pixel can produce a match.
                    If useCycleDetection Then
                        'Reset storage so cycle detection functions correctly
                        prevNextHashPtr = cycleResetPoint
                        cycleNextInterval = cycleStartDwell
                        cycleCurrentInterval = cycleStartDwell
                    End If

                    ' TrappedCount is per pixel: trap application adds to it during the iteration
                    ' and the post-processing reads it afterwards.
                    TrappedCount = 0
                    ' The column index moves along delta and the row index moves against extent.
                    ' Example: origin (-2, 1.5), delta (0.01, 0) and extent (0, 0.01) map px =
                    ' 100, py = 50 to (-1, 1.0).
                    OperandPixel.Data.R = origin.X + delta.X * px - extent.X * py
                    OperandPixel.Data.I = origin.Y + delta.Y * px - extent.Y * py
                    OperandDwell.Data.R = 0
                    OperandZprev1.Data = zprev1
                    OperandZprev2.Data = zprev2
                    ' Dwell and the smoothing factor are cleared so compiled expressions never see
                    ' values left by the previous pixel.
                    OperandSmoothingFactor.Data.R = 0

                    'Transform the pixel to viewport coordinates
                    If Me.TransformationArray.IsRequired AndAlso (Not Me.TransformationArray.ApplyAll(OperandPixel.Data)) Then GoTo DomainError

                    ' A transformation that failed has already jumped to DomainError, so the value
                    ' used from here on is the transformed pixel, for both Julia starts and C
                    ' values.
                    If useCalculatedZ Then
                        OperandZ.Data = OperandPixel.Data
                    Else
                        OperandZ.Data = Me.FractalEquation.InitialZ.Data
                        OperandC.Data = OperandPixel.Data
                    End If

                    'Process Initialize section if present
                    If exprInitialize IsNot Nothing Then exprInitialize.Evaluate()

                    ' The Initialize section may rewrite OperandZ, so z is read back only after it
                    ' has run.
                    z = OperandZ.Data

                    '-----  Process Alternates: Initialize  -----
                    If alternateInstructions Then
                        ' Alternates prepare their own per-pixel state after z is known and before
                        ' the first orbit point is recorded.
                        If Alternate1.InitializeProcessor IsNot Nothing Then Alternate1.InitializeProcessor.Evaluate()
                        If Alternate2.InitializeProcessor IsNot Nothing Then Alternate2.InitializeProcessor.Evaluate()
                    End If

                    ' Assigning the default OrbitPointInfo clears every field of slot 0 left from
                    ' the previous pixel before the start point and its angle are stored.
                    Orbit(0) = orbitPoint

                    'Calculate the angle for the first point in the orbit.
                    Orbit(0).Point = z
                    ' The starting angle is measured from the origin whatever AngleReferencePoint
                    ' says, because no earlier point exists yet.
                    Orbit(0).Angle = Math.Atan2(z.I, z.R)
                    ' OrbitCount follows the index of the last recorded orbit point, so the trap
                    ' and metric code see only slots filled for this pixel.
                    OrbitCount = 0

                    'Execute the orbit point transformation
                    If m_OrbitTransformationRequired Then
                        transformedPoint = z
                        OrbitTransformation.ApplyAll(transformedPoint)
                        Orbit(0).OrbitTransformationPoint = transformedPoint
                    End If

                    'Execute triangle metric functions
                    If m_TriangleMetricRequired Then
                        ' Slot 0 receives its metric value and point here, so every recorded orbit
                        ' slot carries one.
                        Me.TriangleMetricSet.ComputeTriangleMetric(0, triangleMetric, triangleMetricPoint)
                        Orbit(0).TriangleMetricValue = triangleMetric
                        Orbit(0).TriangleMetricPoint = triangleMetricPoint
                    End If

                    'Pre calc the squares used by the inline equations
                    If useSquarePrecalc Then
                        ' The squares are seeded from the starting z so the first inline iteration
                        ' can use them; later iterations get them from the magnitude step.
                        r2 = z.R * z.R
                        i2 = z.I * z.I
                        ri = z.R * z.I
                    End If

                    '-----  Start of Iterations  -----

                    'Iterate Z for specified number of iterations
                    inSet = True
                    ' Dwell starts at 0 and each pass adds one. The loop ends at MaxDwell, on
                    ' bailout, or on a detected cycle; reaching MaxDwell or a cycle leaves inSet
                    ' True.
                    Do While tempSample.Dwell < MaxDwell

                        ' prior is z as it was before this iteration; the inline formulas read it,
                        ' and afterwards it becomes zprev1.
                        prior = z

                        'Evaluate equation
                        If inlineEquation = InlineFractalEquation.NoMatch Then
                            ' The generic path evaluates the compiled iterate expression, which
                            ' reads and writes the shared operands, and then takes the new z from
                            ' OperandZ.
                            exprIterate.Evaluate()
                            z = OperandZ.Data
                        Else
                            ' Each case computes the next z from prior (equal to z on entry) and,
                            ' where used, C, the previous points and the K, L, M, N and T
                            ' parameters. Products are expanded into real and imaginary parts;
                            ' quotients multiply by the conjugate of the denominator and divide by
                            ' its squared modulus d1, and a zero d1 gives ComplexInfinity or a
                            ' fixed value instead of dividing.
                            Select Case inlineEquation

                                Case InlineFractalEquation.Mandelbrot
                                    'Zk+1 = Zk^2 + C
                                    If useSquarePrecalc Then
                                        ' r2 - i2 and ri + ri are the real and imaginary parts of
                                        ' prior squared, taken from the squares stored after the
                                        ' previous step. Example: prior (1, 2) gives (1 - 4, 2 +
                                        ' 2) = (-3, 4) before C is added.
                                        z.R = r2 - i2 + OperandC.Data.R
                                        z.I = ri + ri + OperandC.Data.I
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I + OperandC.Data.R
                                        z.I = 2 * prior.R * prior.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.MandelbrotPower
                                    'Zk+1 = Zk^K + C
                                    z = ComplexNumber.Power(prior, rfm_intparameterK)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Mandelbar
                                    ' Squares the conjugate of prior: the real part matches the
                                    ' Mandelbrot case while the sign of the doubled product is
                                    ' flipped before C.Im is added.
                                    If useSquarePrecalc Then
                                        z.R = r2 - i2 + OperandC.Data.R
                                        z.I = OperandC.Data.I - (ri + ri)
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I + OperandC.Data.R
                                        z.I = OperandC.Data.I - 2 * prior.R * prior.I
                                    End If

                                Case InlineFractalEquation.MandelbarPower
                                    'Zk+1 = (~Zk)^K + C
                                    z.I = -z.I
                                    z = ComplexNumber.Power(z, rfm_intparameterK)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Pixel
                                    ' C is returned unchanged, so z is the same on every
                                    ' iteration.
                                    z = OperandC.Data

                                Case InlineFractalEquation.Lambda
                                    'Zk+1 = (Zk - Zk^2) * C
                                    If useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA.R = prior.R * prior.R - prior.I * prior.I
                                        newtonOpA.I = 2 * prior.R * prior.I
                                    End If
                                    ' newtonOpA first holds prior squared and then prior minus
                                    ' that square; the last two lines multiply the difference by
                                    ' C.
                                    newtonOpA.R = prior.R - newtonOpA.R
                                    newtonOpA.I = prior.I - newtonOpA.I
                                    z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I
                                    z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R

                                Case InlineFractalEquation.Phoenix
                                    'Zk+1 = Zk^2 + K * Zk-1 + C
                                    If useSquarePrecalc Then
                                        ' zprev1 is the orbit point before prior and holds its
                                        ' reset value on the first iteration.
                                        z.R = r2 - i2 + rfm_parameterK * zprev1.R + OperandC.Data.R
                                        z.I = ri + ri + rfm_parameterK * zprev1.I + OperandC.Data.I
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I + rfm_parameterK * zprev1.R + OperandC.Data.R
                                        z.I = 2 * prior.R * prior.I + rfm_parameterK * zprev1.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.PhoenixMap
                                    'Zk+1 = Zk^L * C + Zk^K + M * Zk-1
                                    If rfm_intparameterL = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterL)
                                    End If
                                    z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I
                                    z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R

                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If
                                    ' newtonOpA now holds prior^K, so z, already prior^L times C,
                                    ' receives prior^K plus M times zprev1.
                                    z.R = z.R + (newtonOpA.R + rfm_parameterM * zprev1.R)
                                    z.I = z.I + (newtonOpA.I + rfm_parameterM * zprev1.I)

                                Case InlineFractalEquation.Quartet
                                    ' Computes sin(prior) - K / zprev1, where the division is K
                                    ' times the conjugate of zprev1 over its squared modulus.
                                    ' While zprev1 is zero, as it can be on the first iteration,
                                    ' the division is skipped and z is just sin(prior).
                                    z = ComplexNumber.Sin(prior)
                                    d1 = zprev1.R * zprev1.R + zprev1.I * zprev1.I
                                    If d1 <> 0 Then
                                        z.R = z.R - rfm_parameterK * zprev1.R / d1
                                        z.I = z.I - (-rfm_parameterK) * zprev1.I / d1
                                    End If

                                Case InlineFractalEquation.Tetrate
                                    ' C raised to the complex power prior.
                                    z = ComplexNumber.Power(OperandC.Data, prior)

                                Case InlineFractalEquation.SuperTetrate
                                    ' C raised to the power prior, minus prior, minus 1.
                                    z = ComplexNumber.Power(OperandC.Data, prior)
                                    z.R = z.R - (prior.R + 1)
                                    z.I = z.I - prior.I

                                Case InlineFractalEquation.Newton4
                                    ' Builds f = sin(prior) - C, f' = cos(prior) and f'' =
                                    ' -sin(prior) and hands them to RootFindingMethod.Apply. On
                                    ' this path the method and epsilon are the defaults Newton and
                                    ' 1.0, because only the NoMatch branch changes them.
                                    newtonOpA = ComplexNumber.Sin(prior)
                                    newtonOpB = ComplexNumber.Cos(prior)
                                    newtonOpC.R = -newtonOpA.R
                                    newtonOpC.I = -newtonOpA.I
                                    newtonOpA.R = newtonOpA.R - OperandC.Data.R
                                    newtonOpA.I = newtonOpA.I - OperandC.Data.I
                                    z = RootFindingMethod.Apply(rootFindingMethodType, rfm_epsilon, z, newtonOpA, newtonOpB, newtonOpC)

                                Case InlineFractalEquation.Barnsley1
                                    ' Shifts the real part one unit toward zero, with zero counted
                                    ' as positive, then multiplies by C: (prior - 1)·C when Re ≥
                                    ' 0, otherwise (prior + 1)·C.
                                    d1 = prior.R
                                    d2 = prior.I
                                    If d1 >= 0 Then d1 = d1 - 1 Else d1 = d1 + 1
                                    z.R = d1 * OperandC.Data.R - d2 * OperandC.Data.I
                                    z.I = d1 * OperandC.Data.I + d2 * OperandC.Data.R

                                Case InlineFractalEquation.Barnsley2
                                    d1 = prior.R
                                    d2 = prior.I
                                    ' The right half-plane, zero included, gives (prior - 1)·C and
                                    ' the left half-plane gives (prior + 1)·T.
                                    If d1 >= 0 Then
                                        d1 = d1 - 1
                                        z.R = d1 * OperandC.Data.R - d2 * OperandC.Data.I
                                        z.I = d1 * OperandC.Data.I + d2 * OperandC.Data.R
                                    Else
                                        d1 = d1 + 1
                                        z.R = d1 * tSymbol.Data.R - d2 * tSymbol.Data.I
                                        z.I = d1 * tSymbol.Data.I + d2 * tSymbol.Data.R
                                    End If

                                Case InlineFractalEquation.Barnsley3
                                    d1 = prior.R
                                    d2 = prior.I
                                    ' The test is the imaginary part of prior·C, and its sign
                                    ' picks the shift before multiplying by C. Example: prior (1,
                                    ' 0) and C (0, 1) give 1 ≥ 0, so z = (0, 0)·C = 0.
                                    If d1 * OperandC.Data.I + d2 * OperandC.Data.R >= 0 Then
                                        d1 = d1 - 1
                                    Else
                                        d1 = d1 + 1
                                    End If
                                    z.R = d1 * OperandC.Data.R - d2 * OperandC.Data.I
                                    z.I = d1 * OperandC.Data.I + d2 * OperandC.Data.R

                                Case InlineFractalEquation.Devaney1
                                    ' Computes C·(prior^K + 1/prior^K): newtonOpA becomes the
                                    ' reciprocal of the power plus the power itself, then it is
                                    ' multiplied by C. A zero power gives ComplexInfinity.
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        z.R = r2 - i2
                                        z.I = ri + ri
                                    Else
                                        z = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If
                                    d1 = z.R * z.R + z.I * z.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        newtonOpA.R = z.R / d1
                                        newtonOpA.I = -z.I / d1
                                        newtonOpA.R = newtonOpA.R + z.R
                                        newtonOpA.I = newtonOpA.I + z.I
                                        z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I
                                        z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R
                                    End If

                                Case InlineFractalEquation.Devaney2
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        z.R = r2 - i2
                                        z.I = ri + ri
                                    Else
                                        z = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If
                                    ' Computes prior^K + C / prior^L. When K and L round to the
                                    ' same integer, the first power is reused instead of calling
                                    ' Power again.
                                    If rfm_intparameterK = rfm_intparameterL Then
                                        newtonOpA = z
                                    ElseIf rfm_intparameterL = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterL)
                                    End If
                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = z.R + (OperandC.Data.R * newtonOpA.R + OperandC.Data.I * newtonOpA.I) / d1
                                        z.I = z.I + (OperandC.Data.I * newtonOpA.R - OperandC.Data.R * newtonOpA.I) / d1
                                    End If

                                Case InlineFractalEquation.Tricorn
                                    ' Computes (prior²·C)² + T.
                                    If useSquarePrecalc Then
                                        z.R = r2 - i2
                                        z.I = ri + ri
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I
                                        z.I = 2 * prior.R * prior.I
                                    End If
                                    newtonOpA.R = z.R * OperandC.Data.R - z.I * OperandC.Data.I
                                    newtonOpA.I = z.R * OperandC.Data.I + z.I * OperandC.Data.R
                                    z.R = newtonOpA.R * newtonOpA.R - newtonOpA.I * newtonOpA.I
                                    z.I = 2 * newtonOpA.R * newtonOpA.I
                                    z.R = z.R + tSymbol.Data.R
                                    z.I = z.I + tSymbol.Data.I

                                Case InlineFractalEquation.Pokorny1
                                    ' Computes the reciprocal of (prior² + C)^K, with
                                    ' ComplexInfinity when that power is zero.
                                    If useSquarePrecalc Then
                                        z.R = r2 - i2 + OperandC.Data.R
                                        z.I = ri + ri + OperandC.Data.I
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I + OperandC.Data.R
                                        z.I = 2 * prior.R * prior.I + OperandC.Data.I
                                    End If
                                    newtonOpA = ComplexNumber.Power(z, rfm_intparameterK)
                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = newtonOpA.R / d1
                                        z.I = -newtonOpA.I / d1
                                    End If

                                Case InlineFractalEquation.Pokorny2
                                    ' Computes C·(1 - prior^K) / (1 + prior^K); newtonOpA holds
                                    ' the numerator and z the denominator before the division.
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        z.R = r2 - i2
                                        z.I = ri + ri
                                    Else
                                        z = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If
                                    newtonOpA.R = 1 - z.R
                                    newtonOpA.I = -z.I
                                    z.R = z.R + 1
                                    d1 = z.R * z.R + z.I * z.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        newtonOpB.R = (newtonOpA.R * z.R + newtonOpA.I * z.I) / d1
                                        newtonOpB.I = (newtonOpA.I * z.R - newtonOpA.R * z.I) / d1
                                        z.R = newtonOpB.R * OperandC.Data.R - newtonOpB.I * OperandC.Data.I
                                        z.I = newtonOpB.R * OperandC.Data.I + newtonOpB.I * OperandC.Data.R
                                    End If

                                Case InlineFractalEquation.FractalDomains1
                                    ' Computes prior² / (prior² + 1) + C.
                                    If useSquarePrecalc Then
                                        z.R = r2 - i2
                                        z.I = ri + ri
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I
                                        z.I = 2 * prior.R * prior.I
                                    End If
                                    newtonOpA.R = z.R + 1
                                    newtonOpA.I = z.I
                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        newtonOpB.R = (z.R * newtonOpA.R + z.I * newtonOpA.I) / d1
                                        newtonOpB.I = (z.I * newtonOpA.R - z.R * newtonOpA.I) / d1
                                        z.R = newtonOpB.R + OperandC.Data.R
                                        z.I = newtonOpB.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.FractalDomains2
                                    ' Computes 1 / (prior³ + 1.5) + C, taking the reciprocal as
                                    ' the conjugate over the squared modulus.
                                    z = ComplexNumber.Power(prior, 3)
                                    z.R = z.R + 1.5
                                    d1 = z.R * z.R + z.I * z.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = z.R / d1
                                        z.I = -z.I / d1
                                        z.R = z.R + OperandC.Data.R
                                        z.I = z.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.FractalDomains3
                                    ' Computes 1 / (prior⁴ + 1) + C.
                                    z = ComplexNumber.Power(prior, 4)
                                    z.R = z.R + 1
                                    d1 = z.R * z.R + z.I * z.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = z.R / d1
                                        z.I = -z.I / d1
                                        z.R = z.R + OperandC.Data.R
                                        z.I = z.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.FractalDomains4
                                    ' Computes 1 / (prior⁷ + 1) + C.
                                    z = ComplexNumber.Power(prior, 7)
                                    z.R = z.R + 1
                                    d1 = z.R * z.R + z.I * z.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = z.R / d1
                                        z.I = -z.I / d1
                                        z.R = z.R + OperandC.Data.R
                                        z.I = z.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.FractalDomains5
                                    ' Computes (prior² + 1) / (prior⁷ + i) + C; the imaginary unit
                                    ' is added to the seventh power.
                                    If useSquarePrecalc Then
                                        z.R = r2 - i2
                                        z.I = ri + ri
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I
                                        z.I = 2 * prior.R * prior.I
                                    End If
                                    z.R = z.R + 1
                                    newtonOpA = ComplexNumber.Power(prior, 7)
                                    newtonOpA.I = newtonOpA.I + 1
                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        newtonOpB.R = (z.R * newtonOpA.R + z.I * newtonOpA.I) / d1
                                        newtonOpB.I = (z.I * newtonOpA.R - z.R * newtonOpA.I) / d1
                                        z.R = newtonOpB.R + OperandC.Data.R
                                        z.I = newtonOpB.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.FractalDomains6, InlineFractalEquation.FractalDomains7
                                    ' Both equations share one formula, the reciprocal of prior² +
                                    ' C, with nothing added afterwards.
                                    If useSquarePrecalc Then
                                        z.R = r2 - i2
                                        z.I = ri + ri
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I
                                        z.I = 2 * prior.R * prior.I
                                    End If
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I
                                    d1 = z.R * z.R + z.I * z.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = z.R / d1
                                        z.I = -z.I / d1
                                    End If

                                Case InlineFractalEquation.FractalDomains8
                                    ' Computes (prior³ + 1) / (prior³ - 1) + C; newtonOpA takes
                                    ' the cube before z is changed, so numerator and denominator
                                    ' come from the same power.
                                    z = ComplexNumber.Power(prior, 3)
                                    newtonOpA = z
                                    newtonOpA.R = newtonOpA.R - 1
                                    z.R = z.R + 1
                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        newtonOpB.R = (z.R * newtonOpA.R + z.I * newtonOpA.I) / d1
                                        newtonOpB.I = (z.I * newtonOpA.R - z.R * newtonOpA.I) / d1
                                        z.R = newtonOpB.R + OperandC.Data.R
                                        z.I = newtonOpB.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.FractalDomains9
                                    ' Computes 1 / (prior² + 0.58 + i) + C.
                                    If useSquarePrecalc Then
                                        z.R = r2 - i2
                                        z.I = ri + ri
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I
                                        z.I = 2 * prior.R * prior.I
                                    End If
                                    z.R = z.R + 0.58
                                    z.I = z.I + 1
                                    d1 = z.R * z.R + z.I * z.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = z.R / d1
                                        z.I = -z.I / d1
                                        z.R = z.R + OperandC.Data.R
                                        z.I = z.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.ConvergentMap1, InlineFractalEquation.ConvergentMap7
                                    ' ConvergentMap1 computes 1 / (prior^K + 1) + C and
                                    ' ConvergentMap7 computes 1 / (prior^K + C) + C; the inner
                                    ' Select only changes what is added to the power.
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If

                                    Select Case inlineEquation
                                        Case InlineFractalEquation.ConvergentMap1
                                            newtonOpA.R = newtonOpA.R + 1
                                        Case InlineFractalEquation.ConvergentMap7
                                            newtonOpA.R = newtonOpA.R + OperandC.Data.R
                                            newtonOpA.I = newtonOpA.I + OperandC.Data.I
                                    End Select

                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = newtonOpA.R / d1 + OperandC.Data.R
                                        z.I = -newtonOpA.I / d1 + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.ConvergentMap2, InlineFractalEquation.ConvergentMap8
                                    ' ConvergentMap2 computes C / (prior^K + 1) + C and
                                    ' ConvergentMap8 computes C / (prior^K + C) + C.
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If

                                    Select Case inlineEquation
                                        Case InlineFractalEquation.ConvergentMap2
                                            newtonOpA.R = newtonOpA.R + 1
                                        Case InlineFractalEquation.ConvergentMap8
                                            newtonOpA.R = newtonOpA.R + OperandC.Data.R
                                            newtonOpA.I = newtonOpA.I + OperandC.Data.I
                                    End Select

                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = (OperandC.Data.R * newtonOpA.R + OperandC.Data.I * newtonOpA.I) / d1 + OperandC.Data.R
                                        z.I = (OperandC.Data.I * newtonOpA.R - OperandC.Data.R * newtonOpA.I) / d1 + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.ConvergentMap3, InlineFractalEquation.ConvergentMap9
                                    ' ConvergentMap3 computes prior / (prior^K + 1) + C, and
                                    ' ConvergentMap9 puts C in place of 1 in the denominator.
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If

                                    Select Case inlineEquation
                                        Case InlineFractalEquation.ConvergentMap3
                                            newtonOpA.R = newtonOpA.R + 1
                                        Case InlineFractalEquation.ConvergentMap9
                                            newtonOpA.R = newtonOpA.R + OperandC.Data.R
                                            newtonOpA.I = newtonOpA.I + OperandC.Data.I
                                    End Select

                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = (prior.R * newtonOpA.R + prior.I * newtonOpA.I) / d1 + OperandC.Data.R
                                        z.I = (prior.I * newtonOpA.R - prior.R * newtonOpA.I) / d1 + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.ConvergentMap4, InlineFractalEquation.ConvergentMap10
                                    ' ConvergentMap4 computes (prior·C) / (prior^K + 1) + C, and
                                    ' ConvergentMap10 puts C in place of 1 in the denominator;
                                    ' newtonOpB holds the product prior·C.
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If

                                    Select Case inlineEquation
                                        Case InlineFractalEquation.ConvergentMap4
                                            newtonOpA.R = newtonOpA.R + 1
                                        Case InlineFractalEquation.ConvergentMap10
                                            newtonOpA.R = newtonOpA.R + OperandC.Data.R
                                            newtonOpA.I = newtonOpA.I + OperandC.Data.I
                                    End Select

                                    newtonOpB.R = prior.R * OperandC.Data.R - prior.I * OperandC.Data.I
                                    newtonOpB.I = prior.R * OperandC.Data.I + prior.I * OperandC.Data.R

                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = (newtonOpB.R * newtonOpA.R + newtonOpB.I * newtonOpA.I) / d1 + OperandC.Data.R
                                        z.I = (newtonOpB.I * newtonOpA.R - newtonOpB.R * newtonOpA.I) / d1 + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.ConvergentMap5, InlineFractalEquation.ConvergentMap11, InlineFractalEquation.ConvergentMap13
                                    ' The denominator starts from prior^L and the numerator from
                                    ' prior^K: ConvergentMap5 gives (prior^K - 1) / (prior^L + 1)
                                    ' + C, ConvergentMap11 (prior^K - 1) / (prior^L + C) + C, and
                                    ' ConvergentMap13 (prior^K - C) / (prior^L + C) + C.
                                    If rfm_intparameterL = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterL)
                                    End If

                                    ' When K and L round to the same integer the numerator starts
                                    ' from the denominator's power instead of a second Power call.
                                    If rfm_intparameterK = rfm_intparameterL Then
                                        newtonOpB = newtonOpA
                                    ElseIf rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpB.R = r2 - i2
                                        newtonOpB.I = ri + ri
                                    Else
                                        newtonOpB = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If

                                    Select Case inlineEquation
                                        Case InlineFractalEquation.ConvergentMap5
                                            newtonOpA.R = newtonOpA.R + 1
                                            newtonOpB.R = newtonOpB.R - 1
                                        Case InlineFractalEquation.ConvergentMap11
                                            newtonOpA.R = newtonOpA.R + OperandC.Data.R
                                            newtonOpA.I = newtonOpA.I + OperandC.Data.I
                                            newtonOpB.R = newtonOpB.R - 1
                                        Case InlineFractalEquation.ConvergentMap13
                                            newtonOpA.R = newtonOpA.R + OperandC.Data.R
                                            newtonOpA.I = newtonOpA.I + OperandC.Data.I
                                            newtonOpB.R = newtonOpB.R - OperandC.Data.R
                                            newtonOpB.I = newtonOpB.I - OperandC.Data.I
                                    End Select

                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = (newtonOpB.R * newtonOpA.R + newtonOpB.I * newtonOpA.I) / d1 + OperandC.Data.R
                                        z.I = (newtonOpB.I * newtonOpA.R - newtonOpB.R * newtonOpA.I) / d1 + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.ConvergentMap6, InlineFractalEquation.ConvergentMap12, InlineFractalEquation.ConvergentMap14
                                    ' ConvergentMap6 gives (prior^K + 1) / (prior^L - 1) + C,
                                    ' ConvergentMap12 (prior^K + 1) / (prior^L - C) + C, and
                                    ' ConvergentMap14 (prior^K + C) / (prior^L - C) + C.
                                    If rfm_intparameterL = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterL)
                                    End If

                                    If rfm_intparameterK = rfm_intparameterL Then
                                        newtonOpB = newtonOpA
                                    ElseIf rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpB.R = r2 - i2
                                        newtonOpB.I = ri + ri
                                    Else
                                        newtonOpB = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If

                                    Select Case inlineEquation
                                        Case InlineFractalEquation.ConvergentMap6
                                            newtonOpA.R = newtonOpA.R - 1
                                            newtonOpB.R = newtonOpB.R + 1
                                        Case InlineFractalEquation.ConvergentMap12
                                            newtonOpA.R = newtonOpA.R - OperandC.Data.R
                                            newtonOpA.I = newtonOpA.I - OperandC.Data.I
                                            newtonOpB.R = newtonOpB.R + 1
                                        Case InlineFractalEquation.ConvergentMap14
                                            newtonOpA.R = newtonOpA.R - OperandC.Data.R
                                            newtonOpA.I = newtonOpA.I - OperandC.Data.I
                                            newtonOpB.R = newtonOpB.R + OperandC.Data.R
                                            newtonOpB.I = newtonOpB.I + OperandC.Data.I
                                    End Select

                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        z.R = (newtonOpB.R * newtonOpA.R + newtonOpB.I * newtonOpA.I) / d1 + OperandC.Data.R
                                        z.I = (newtonOpB.I * newtonOpA.R - newtonOpB.R * newtonOpA.I) / d1 + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.Biomorph1
                                    ' Computes sin(prior) - prior² + C.
                                    newtonOpA = ComplexNumber.Sin(prior)
                                    If useSquarePrecalc Then
                                        newtonOpB.R = r2 - i2
                                        newtonOpB.I = ri + ri
                                    Else
                                        newtonOpB.R = prior.R * prior.R - prior.I * prior.I
                                        newtonOpB.I = 2 * prior.R * prior.I
                                    End If
                                    z.R = newtonOpA.R - newtonOpB.R + OperandC.Data.R
                                    z.I = newtonOpA.I - newtonOpB.I + OperandC.Data.I

                                Case InlineFractalEquation.Biomorph2
                                    ' Computes sin(prior) + exp(prior) + C.
                                    newtonOpA = ComplexNumber.Sin(prior)
                                    newtonOpB = ComplexNumber.Exp(prior)
                                    z.R = newtonOpA.R + newtonOpB.R + OperandC.Data.R
                                    z.I = newtonOpA.I + newtonOpB.I + OperandC.Data.I

                                Case InlineFractalEquation.Biomorph3
                                    ' Computes prior^prior + prior⁵ + C.
                                    newtonOpA = ComplexNumber.Power(prior, prior)
                                    newtonOpB = ComplexNumber.Power(prior, 5)
                                    z.R = newtonOpA.R + newtonOpB.R + OperandC.Data.R
                                    z.I = newtonOpA.I + newtonOpB.I + OperandC.Data.I

                                Case InlineFractalEquation.Biomorph4
                                    ' Computes prior^prior + prior⁶ + C.
                                    newtonOpA = ComplexNumber.Power(prior, prior)
                                    newtonOpB = ComplexNumber.Power(prior, 6)
                                    z.R = newtonOpA.R + newtonOpB.R + OperandC.Data.R
                                    z.I = newtonOpA.I + newtonOpB.I + OperandC.Data.I

                                Case InlineFractalEquation.Biomorph5
                                    ' Computes prior^prior + prior⁴ - prior + C.
                                    newtonOpA = ComplexNumber.Power(prior, prior)
                                    newtonOpB = ComplexNumber.Power(prior, 4)
                                    z.R = newtonOpA.R + newtonOpB.R - prior.R + OperandC.Data.R
                                    z.I = newtonOpA.I + newtonOpB.I - prior.I + OperandC.Data.I

                                Case InlineFractalEquation.BiomorphTree
                                    ' Computes prior^1.5 - C.
                                    z = ComplexNumber.Power(prior, 1.5)
                                    z.R = z.R - OperandC.Data.R
                                    z.I = z.I - OperandC.Data.I

                                Case InlineFractalEquation.Manowar
                                    ' Computes prior² + zprev1 + C, with zprev1 at its reset value
                                    ' on the first iteration.
                                    If useSquarePrecalc Then
                                        z.R = r2 - i2 + zprev1.R + OperandC.Data.R
                                        z.I = ri + ri + zprev1.I + OperandC.Data.I
                                    Else
                                        z.R = prior.R * prior.R - prior.I * prior.I + zprev1.R + OperandC.Data.R
                                        z.I = 2 * prior.R * prior.I + zprev1.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.SqrtZ4
                                    'Zk+1 = sqrt(Zk^4) + C
                                    newtonOpA = ComplexNumber.Power(prior, 4)
                                    z = ComplexNumber.Sqrt(newtonOpA)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Fractovia
                                    ' Computes 0.9·prior·atanh(prior) + C.
                                    newtonOpA = ComplexNumber.Atanh(prior)
                                    z.R = newtonOpA.R * prior.R - newtonOpA.I * prior.I
                                    z.I = newtonOpA.R * prior.I + newtonOpA.I * prior.R
                                    z.R = z.R * 0.9
                                    z.I = z.I * 0.9
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Pinwheels
                                    ' Computes sin(prior)·(1 + iK) + C; for sin(prior) = a + ib
                                    ' the product expands to a - bK for the real part and aK + b
                                    ' for the imaginary part.
                                    newtonOpA = ComplexNumber.Sin(prior)
                                    z.R = newtonOpA.R - newtonOpA.I * rfm_parameterK + OperandC.Data.R
                                    z.I = newtonOpA.R * rfm_parameterK + newtonOpA.I + OperandC.Data.I

                                Case InlineFractalEquation.Volcano
                                    ' z still equals prior here, so this computes exp(prior - 1) +
                                    ' C.
                                    z.R = z.R - 1
                                    z = ComplexNumber.Exp(z)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.JuliaMap1
                                    ' The quadrant of prior, zero counted as positive, picks a
                                    ' shift and a multiplier: the first and third quadrants give
                                    ' (prior - 1 - i)·C, the second and fourth (prior + 1 - i)·T.
                                    If prior.R >= 0 Then
                                        If prior.I >= 0 Then
                                            z.R = z.R - 1
                                            z.I = z.I - 1
                                            newtonOpA = OperandC.Data
                                        Else
                                            z.R = z.R + 1
                                            z.I = z.I - 1
                                            newtonOpA = tSymbol.Data
                                        End If
                                    ElseIf prior.I >= 0 Then
                                        z.R = z.R + 1
                                        z.I = z.I - 1
                                        newtonOpA = tSymbol.Data
                                    Else
                                        z.R = z.R - 1
                                        z.I = z.I - 1
                                        newtonOpA = OperandC.Data
                                    End If
                                    ' d1 holds the new real part because z.R must keep its old
                                    ' value until the imaginary part has been computed from it.
                                    d1 = newtonOpA.R * z.R - newtonOpA.I * z.I
                                    z.I = newtonOpA.R * z.I + newtonOpA.I * z.R
                                    z.R = d1

                                Case InlineFractalEquation.JuliaMap2
                                    ' Same shifts as the previous case, but the multiplier follows
                                    ' the half-plane: C when Re(prior) ≥ 0, T otherwise.
                                    If prior.R >= 0 Then
                                        If prior.I >= 0 Then
                                            z.R = z.R - 1
                                            z.I = z.I - 1
                                        Else
                                            z.R = z.R + 1
                                            z.I = z.I - 1
                                        End If
                                        newtonOpA = OperandC.Data
                                    Else
                                        If prior.I >= 0 Then
                                            z.R = z.R + 1
                                            z.I = z.I - 1
                                        Else
                                            z.R = z.R - 1
                                            z.I = z.I - 1
                                        End If
                                        newtonOpA = tSymbol.Data
                                    End If
                                    d1 = newtonOpA.R * z.R - newtonOpA.I * z.I
                                    z.I = newtonOpA.R * z.I + newtonOpA.I * z.R
                                    z.R = d1

                                Case InlineFractalEquation.JuliaMap3
                                    ' The multiplier is C when |Re| ≥ |Im| and T otherwise; in the
                                    ' second and fourth quadrants, where exactly one part is
                                    ' negative, it is conjugated before the multiplication.
                                    If Math.Abs(prior.R) >= Math.Abs(prior.I) Then
                                        newtonOpA = OperandC.Data
                                    Else
                                        newtonOpA = tSymbol.Data
                                    End If

                                    If prior.R >= 0 Then
                                        If prior.I >= 0 Then
                                            z.R = z.R - 1
                                            z.I = z.I - 1
                                        Else
                                            z.R = z.R + 1
                                            z.I = z.I - 1
                                            newtonOpA.I = -newtonOpA.I
                                        End If
                                    ElseIf prior.I >= 0 Then
                                        z.R = z.R + 1
                                        z.I = z.I - 1
                                        newtonOpA.I = -newtonOpA.I
                                    Else
                                        z.R = z.R - 1
                                        z.I = z.I - 1
                                    End If
                                    d1 = newtonOpA.R * z.R - newtonOpA.I * z.I
                                    z.I = newtonOpA.R * z.I + newtonOpA.I * z.R
                                    z.R = d1

                                Case InlineFractalEquation.JuliaMap4
                                    ' Like the previous case, except the conjugated multiplier is
                                    ' used throughout the left half-plane, Re(prior) < 0.
                                    If Math.Abs(prior.R) >= Math.Abs(prior.I) Then
                                        newtonOpA = OperandC.Data
                                    Else
                                        newtonOpA = tSymbol.Data
                                    End If

                                    If prior.R >= 0 Then
                                        If prior.I >= 0 Then
                                            z.R = z.R - 1
                                            z.I = z.I - 1
                                        Else
                                            z.R = z.R + 1
                                            z.I = z.I - 1
                                        End If
                                    ElseIf prior.I >= 0 Then
                                        z.R = z.R + 1
                                        z.I = z.I - 1
                                        newtonOpA.I = -newtonOpA.I
                                    Else
                                        z.R = z.R - 1
                                        z.I = z.I - 1
                                        newtonOpA.I = -newtonOpA.I
                                    End If
                                    d1 = newtonOpA.R * z.R - newtonOpA.I * z.I
                                    z.I = newtonOpA.R * z.I + newtonOpA.I * z.R
                                    z.R = d1

                                Case InlineFractalEquation.JuliaMap5
                                    ' The sign of Im(prior·C) decides whether 1 is subtracted from
                                    ' or added to the real part, and the shifted value is
                                    ' multiplied by T.
                                    If prior.R * OperandC.Data.I + prior.I * OperandC.Data.R >= 0 Then
                                        z.R = z.R - 1
                                    Else
                                        z.R = z.R + 1
                                    End If
                                    d1 = z.R * tSymbol.Data.R - z.I * tSymbol.Data.I
                                    z.I = z.R * tSymbol.Data.I + z.I * tSymbol.Data.R
                                    z.R = d1

                                Case InlineFractalEquation.JuliaMap6
                                    ' Same as the previous case, but the test is prior.R·C.R +
                                    ' prior.I·C.I, the real part of prior times the conjugate of
                                    ' C.
                                    If prior.R * OperandC.Data.R + prior.I * OperandC.Data.I >= 0 Then
                                        z.R = z.R - 1
                                    Else
                                        z.R = z.R + 1
                                    End If
                                    d1 = z.R * tSymbol.Data.R - z.I * tSymbol.Data.I
                                    z.I = z.R * tSymbol.Data.I + z.I * tSymbol.Data.R
                                    z.R = d1

                                Case InlineFractalEquation.JuliaMap7
                                    ' Two tests, the real part of prior·conj(C) and the imaginary
                                    ' part of prior·C, choose both the real shift and whether C or
                                    ' T multiplies. Example: prior (1, 0) and C (1, 1) make both
                                    ' tests 1, so z = (0, 0)·T = 0.
                                    If prior.R * OperandC.Data.R + prior.I * OperandC.Data.I >= 0 Then
                                        If prior.R * OperandC.Data.I + prior.I * OperandC.Data.R >= 0 Then
                                            z.R = z.R - 1
                                            newtonOpA = tSymbol.Data
                                        Else
                                            z.R = z.R + 1
                                            newtonOpA = OperandC.Data
                                        End If
                                    ElseIf prior.R * OperandC.Data.I + prior.I * OperandC.Data.R >= 0 Then
                                        z.R = z.R - 1
                                        newtonOpA = OperandC.Data
                                    Else
                                        z.R = z.R + 1
                                        newtonOpA = tSymbol.Data
                                    End If
                                    d1 = newtonOpA.R * z.R - newtonOpA.I * z.I
                                    z.I = newtonOpA.R * z.I + newtonOpA.I * z.R
                                    z.R = d1

                                Case InlineFractalEquation.JuliaMap8
                                    ' Splits the plane into eight sectors by the signs of both
                                    ' parts and by which of |Re| and |Im| is larger; each sector
                                    ' applies its own ±1 shifts to both parts and multiplies by C
                                    ' or T.
                                    If prior.R >= 0 Then
                                        If prior.I >= 0 Then
                                            If Math.Abs(prior.R) >= Math.Abs(prior.I) Then
                                                z.R = z.R - 1
                                                z.I = z.I - 1
                                                newtonOpA = OperandC.Data
                                            Else
                                                z.R = z.R - 1
                                                z.I = z.I + 1
                                                newtonOpA = tSymbol.Data
                                            End If
                                        ElseIf Math.Abs(prior.R) >= Math.Abs(prior.I) Then
                                            z.R = z.R - 1
                                            z.I = z.I + 1
                                            newtonOpA = OperandC.Data
                                        Else
                                            z.R = z.R - 1
                                            z.I = z.I - 1
                                            newtonOpA = tSymbol.Data
                                        End If
                                    ElseIf prior.I >= 0 Then
                                        If Math.Abs(prior.R) >= Math.Abs(prior.I) Then
                                            z.R = z.R + 1
                                            z.I = z.I - 1
                                            newtonOpA = tSymbol.Data
                                        Else
                                            z.R = z.R + 1
                                            z.I = z.I + 1
                                            newtonOpA = OperandC.Data
                                        End If
                                    ElseIf Math.Abs(prior.R) >= Math.Abs(prior.I) Then
                                        z.R = z.R + 1
                                        z.I = z.I + 1
                                        newtonOpA = tSymbol.Data
                                    Else
                                        z.R = z.R + 1
                                        z.I = z.I - 1
                                        newtonOpA = OperandC.Data
                                    End If
                                    d1 = newtonOpA.R * z.R - newtonOpA.I * z.I
                                    z.I = newtonOpA.R * z.I + newtonOpA.I * z.R
                                    z.R = d1

                                Case InlineFractalEquation.Polynomial1
                                    'Zk+1 = Zk^K - M * Zk^L + C
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If
                                    If rfm_intparameterL = 2 AndAlso useSquarePrecalc Then
                                        newtonOpB.R = r2 - i2
                                        newtonOpB.I = ri + ri
                                    Else
                                        newtonOpB = ComplexNumber.Power(prior, rfm_intparameterL)
                                    End If
                                    z.R = newtonOpA.R - rfm_parameterM * newtonOpB.R + OperandC.Data.R
                                    z.I = newtonOpA.I - rfm_parameterM * newtonOpB.I + OperandC.Data.I

                                Case InlineFractalEquation.Polynomial2
                                    'Zk+1 = Zk^K - (M * Zk^L + N) * C
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If
                                    If rfm_intparameterL = 2 AndAlso useSquarePrecalc Then
                                        newtonOpB.R = r2 - i2
                                        newtonOpB.I = ri + ri
                                    Else
                                        newtonOpB = ComplexNumber.Power(prior, rfm_intparameterL)
                                    End If
                                    ' newtonOpB becomes M·prior^L + N, with N added to the real
                                    ' part only, before being multiplied by C and subtracted.
                                    newtonOpB.R = rfm_parameterM * newtonOpB.R + rfm_parameterN
                                    newtonOpB.I = rfm_parameterM * newtonOpB.I
                                    z.R = newtonOpA.R - (newtonOpB.R * OperandC.Data.R - newtonOpB.I * OperandC.Data.I)
                                    z.I = newtonOpA.I - (newtonOpB.R * OperandC.Data.I + newtonOpB.I * OperandC.Data.R)

                                Case InlineFractalEquation.CompositeFunction
                                    ' The composite function prepared during setup is applied to
                                    ' z, then C is added.
                                    compositeFunction.Apply(z)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Trig1
                                    ' Computes cos(prior) + C.
                                    z = ComplexNumber.Cos(prior)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Trig2
                                    ' Computes cosh(prior) + C.
                                    z = ComplexNumber.Cosh(prior)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Trig3
                                    ' Computes sin(prior²)·C.
                                    If useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA.R = prior.R * prior.R - prior.I * prior.I
                                        newtonOpA.I = 2 * prior.R * prior.I
                                    End If
                                    newtonOpA = ComplexNumber.Sin(newtonOpA)
                                    z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I
                                    z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R

                                Case InlineFractalEquation.Trig4
                                    ' Computes cos(prior²)·C.
                                    If useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA.R = prior.R * prior.R - prior.I * prior.I
                                        newtonOpA.I = 2 * prior.R * prior.I
                                    End If
                                    newtonOpA = ComplexNumber.Cos(newtonOpA)
                                    z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I
                                    z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R

                                Case InlineFractalEquation.Trig5
                                    ' Computes sin(prior·C).
                                    newtonOpA.R = prior.R * OperandC.Data.R - prior.I * OperandC.Data.I
                                    newtonOpA.I = prior.R * OperandC.Data.I + prior.I * OperandC.Data.R
                                    z = ComplexNumber.Sin(newtonOpA)

                                Case InlineFractalEquation.Trig6
                                    ' Computes cos(prior·C).
                                    newtonOpA.R = prior.R * OperandC.Data.R - prior.I * OperandC.Data.I
                                    newtonOpA.I = prior.R * OperandC.Data.I + prior.I * OperandC.Data.R
                                    z = ComplexNumber.Cos(newtonOpA)

                                Case InlineFractalEquation.Trig7
                                    ' Computes cos(prior·T).
                                    newtonOpA.R = prior.R * tSymbol.Data.R - prior.I * tSymbol.Data.I
                                    newtonOpA.I = prior.R * tSymbol.Data.I + prior.I * tSymbol.Data.R
                                    z = ComplexNumber.Cos(newtonOpA)

                                Case InlineFractalEquation.Trig8
                                    ' Computes sin(prior·T).
                                    newtonOpA.R = prior.R * tSymbol.Data.R - prior.I * tSymbol.Data.I
                                    newtonOpA.I = prior.R * tSymbol.Data.I + prior.I * tSymbol.Data.R
                                    z = ComplexNumber.Sin(newtonOpA)

                                Case InlineFractalEquation.Trig9
                                    ' Computes sinh(prior·T).
                                    newtonOpA.R = prior.R * tSymbol.Data.R - prior.I * tSymbol.Data.I
                                    newtonOpA.I = prior.R * tSymbol.Data.I + prior.I * tSymbol.Data.R
                                    z = ComplexNumber.Sinh(newtonOpA)

                                Case InlineFractalEquation.Trig10
                                    ' Computes sinc(prior)·C.
                                    newtonOpA = ComplexNumber.Sinc(prior)
                                    z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I
                                    z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R

                                Case InlineFractalEquation.Trig11
                                    newtonOpA = ComplexNumber.Sinh(prior)
                                    ' Computes sin(C / sinh(prior)); when sinh(prior) is zero, z
                                    ' is set to 1 instead of dividing.
                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z.R = 1
                                        z.I = 0
                                    Else
                                        newtonOpB.R = (OperandC.Data.R * newtonOpA.R + OperandC.Data.I * newtonOpA.I) / d1
                                        newtonOpB.I = (OperandC.Data.I * newtonOpA.R - OperandC.Data.R * newtonOpA.I) / d1
                                        z = ComplexNumber.Sin(newtonOpB)
                                    End If

                                Case InlineFractalEquation.Trig12
                                    newtonOpA = ComplexNumber.Sin(prior)
                                    ' Computes sin(C / sin(prior)), with the same guard setting z
                                    ' to 1 when sin(prior) is zero.
                                    d1 = newtonOpA.R * newtonOpA.R + newtonOpA.I * newtonOpA.I
                                    If d1 = 0 Then
                                        z.R = 1
                                        z.I = 0
                                    Else
                                        newtonOpB.R = (OperandC.Data.R * newtonOpA.R + OperandC.Data.I * newtonOpA.I) / d1
                                        newtonOpB.I = (OperandC.Data.I * newtonOpA.R - OperandC.Data.R * newtonOpA.I) / d1
                                        z = ComplexNumber.Sin(newtonOpB)
                                    End If

                                Case InlineFractalEquation.Trig13
                                    newtonOpA = ComplexNumber.Sin(prior)
                                    ' Computes sin(prior)·T.
                                    z.R = newtonOpA.R * tSymbol.Data.R - newtonOpA.I * tSymbol.Data.I
                                    z.I = newtonOpA.R * tSymbol.Data.I + newtonOpA.I * tSymbol.Data.R

                                Case InlineFractalEquation.Trig14
                                    newtonOpA = ComplexNumber.Cos(prior)
                                    ' Computes cos(prior)·T.
                                    z.R = newtonOpA.R * tSymbol.Data.R - newtonOpA.I * tSymbol.Data.I
                                    z.I = newtonOpA.R * tSymbol.Data.I + newtonOpA.I * tSymbol.Data.R

                                Case InlineFractalEquation.Trig15
                                    ' Computes prior·tan(prior) + C.
                                    newtonOpA = ComplexNumber.Tan(prior)
                                    z.R = newtonOpA.R * prior.R - newtonOpA.I * prior.I
                                    z.I = newtonOpA.R * prior.I + newtonOpA.I * prior.R
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Trig16
                                    If useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA.R = prior.R * prior.R - prior.I * prior.I
                                        newtonOpA.I = 2 * prior.R * prior.I
                                    End If
                                    ' Computes prior²·tan(prior²) + C; newtonOpA keeps the square
                                    ' so it serves as both the tangent argument and the factor.
                                    newtonOpB = ComplexNumber.Tan(newtonOpA)
                                    z.R = newtonOpA.R * newtonOpB.R - newtonOpA.I * newtonOpB.I
                                    z.I = newtonOpA.R * newtonOpB.I + newtonOpA.I * newtonOpB.R
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Trig17
                                    newtonOpA = ComplexNumber.Atan(prior)
                                    newtonOpB = ComplexNumber.Tanh(prior)
                                    ' Computes K·(atan(prior) - tanh(prior)) + C with the real K.
                                    z.R = rfm_parameterK * (newtonOpA.R - newtonOpB.R) + OperandC.Data.R
                                    z.I = rfm_parameterK * (newtonOpA.I - newtonOpB.I) + OperandC.Data.I

                                Case InlineFractalEquation.Exp1
                                    'e^z + c
                                    z = ComplexNumber.Exp(prior)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Exp2
                                    'e^z^2 + c
                                    If useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA.R = prior.R * prior.R - prior.I * prior.I
                                        newtonOpA.I = 2 * prior.R * prior.I
                                    End If
                                    z = ComplexNumber.Exp(newtonOpA)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Exp3
                                    'e^z^k + c
                                    If rfm_intparameterK = 2 AndAlso useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA = ComplexNumber.Power(prior, rfm_intparameterK)
                                    End If
                                    z = ComplexNumber.Exp(newtonOpA)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Exp4
                                    'e^z * c
                                    newtonOpA = ComplexNumber.Exp(prior)
                                    z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I
                                    z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R

                                Case InlineFractalEquation.Exp5
                                    'e^z * c - z - 1
                                    newtonOpA = ComplexNumber.Exp(prior)
                                    z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I - prior.R - 1
                                    z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R - prior.I

                                Case InlineFractalEquation.Exp6
                                    'e^z * c - z - c
                                    newtonOpA = ComplexNumber.Exp(prior)
                                    z.R = newtonOpA.R * OperandC.Data.R - newtonOpA.I * OperandC.Data.I - prior.R - OperandC.Data.R
                                    z.I = newtonOpA.R * OperandC.Data.I + newtonOpA.I * OperandC.Data.R - prior.I - OperandC.Data.I

                                Case InlineFractalEquation.Exp7
                                    'e^z - z - c
                                    z = ComplexNumber.Exp(prior)
                                    z.R = z.R - (prior.R + OperandC.Data.R)
                                    z.I = z.I - (prior.I + OperandC.Data.I)

                                Case InlineFractalEquation.Exp8
                                    'e^z - (z * c + 1)
                                    z = ComplexNumber.Exp(prior)
                                    z.R = z.R - (prior.R * OperandC.Data.R - prior.I * OperandC.Data.I + 1)
                                    z.I = z.I - (prior.R * OperandC.Data.I + prior.I * OperandC.Data.R)

                                Case InlineFractalEquation.Exp9
                                    'e^z - (z * c + c)
                                    z = ComplexNumber.Exp(prior)
                                    z.R = z.R - (prior.R * OperandC.Data.R - prior.I * OperandC.Data.I + OperandC.Data.R)
                                    z.I = z.I - (prior.R * OperandC.Data.I + prior.I * OperandC.Data.R + OperandC.Data.I)

                                Case InlineFractalEquation.Exp10
                                    'e^z / c - z
                                    d1 = OperandC.Data.R * OperandC.Data.R + OperandC.Data.I * OperandC.Data.I
                                    ' Dividing by C needs a nonzero C; C = 0 gives
                                    ' ComplexInfinity.
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        newtonOpA = ComplexNumber.Exp(prior)
                                        z.R = (newtonOpA.R * OperandC.Data.R + newtonOpA.I * OperandC.Data.I) / d1
                                        z.I = (newtonOpA.I * OperandC.Data.R - newtonOpA.R * OperandC.Data.I) / d1
                                        z.R = z.R - prior.R
                                        z.I = z.I - prior.I
                                    End If

                                Case InlineFractalEquation.Exp11
                                    'e^z + z * c
                                    z = ComplexNumber.Exp(prior)
                                    z.R = z.R + (prior.R * OperandC.Data.R - prior.I * OperandC.Data.I)
                                    z.I = z.I + (prior.R * OperandC.Data.I + prior.I * OperandC.Data.R)

                                Case InlineFractalEquation.Exp12
                                    '(e^z - 1) / z - z + c
                                    d1 = prior.R * prior.R + prior.I * prior.I
                                    ' A zero prior cannot be divided by and gives ComplexInfinity,
                                    ' for example when z starts at zero.
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        newtonOpA = ComplexNumber.Exp(prior)
                                        newtonOpA.R = newtonOpA.R - 1
                                        z.R = (newtonOpA.R * prior.R + newtonOpA.I * prior.I) / d1
                                        z.I = (newtonOpA.I * prior.R - newtonOpA.R * prior.I) / d1
                                        z.R = z.R - prior.R
                                        z.I = z.I - prior.I
                                        z.R = z.R + OperandC.Data.R
                                        z.I = z.I + OperandC.Data.I
                                    End If

                                Case InlineFractalEquation.Exp13
                                    '(e^z - c) / z - z * c
                                    d1 = prior.R * prior.R + prior.I * prior.I
                                    ' Same zero guard as the previous case, since prior is again
                                    ' the divisor.
                                    If d1 = 0 Then
                                        z = ComplexConstants.ComplexInfinity
                                    Else
                                        newtonOpA = ComplexNumber.Exp(prior)
                                        newtonOpA.R = newtonOpA.R - OperandC.Data.R
                                        newtonOpA.I = newtonOpA.I - OperandC.Data.I
                                        z.R = (newtonOpA.R * prior.R + newtonOpA.I * prior.I) / d1
                                        z.I = (newtonOpA.I * prior.R - newtonOpA.R * prior.I) / d1
                                        z.R = z.R - (prior.R * OperandC.Data.R - prior.I * OperandC.Data.I)
                                        z.I = z.I - (prior.R * OperandC.Data.I + prior.I * OperandC.Data.R)
                                    End If

                                Case InlineFractalEquation.ZPower1
                                    'z^z + c
                                    z = ComplexNumber.Power(prior, prior)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.ZPower2
                                    '(z + 1)^z + c
                                    z.R = z.R + 1
                                    z = ComplexNumber.Power(z, prior)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.PoissonZ
                                    ' Computes Poisson(prior)·prior + C.
                                    newtonOpA = ComplexNumber.Poisson(prior)
                                    z.R = newtonOpA.R * prior.R - newtonOpA.I * prior.I
                                    z.I = newtonOpA.R * prior.I + newtonOpA.I * prior.R
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Airfoil1
                                    ' Computes Airfoil(cos(prior²)) + C.
                                    If useSquarePrecalc Then
                                        newtonOpA.R = r2 - i2
                                        newtonOpA.I = ri + ri
                                    Else
                                        newtonOpA.R = prior.R * prior.R - prior.I * prior.I
                                        newtonOpA.I = 2 * prior.R * prior.I
                                    End If
                                    newtonOpA = ComplexNumber.Cos(newtonOpA)
                                    z = ComplexNumber.Airfoil(newtonOpA)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.Airfoil2
                                    ' Computes Airfoil2(cos(prior)) + T.
                                    newtonOpA = ComplexNumber.Cos(prior)
                                    z = ComplexNumber.Airfoil2(newtonOpA)
                                    z.R = z.R + tSymbol.Data.R
                                    z.I = z.I + tSymbol.Data.I

                                Case InlineFractalEquation.Airfoil3
                                    ' Computes Airfoil2(cos(prior)·T), with nothing added
                                    ' afterwards.
                                    newtonOpA = ComplexNumber.Cos(prior)
                                    newtonOpB.R = newtonOpA.R * tSymbol.Data.R - newtonOpA.I * tSymbol.Data.I
                                    newtonOpB.I = newtonOpA.R * tSymbol.Data.I + newtonOpA.I * tSymbol.Data.R
                                    z = ComplexNumber.Airfoil2(newtonOpB)

                                Case InlineFractalEquation.HornerEvaluatePolynomial
                                    ' Evaluates, at the current z, the polynomial whose
                                    ' coefficients are held by the symbol matched during setup.
                                    z = Horner.EvaluatePolynomial(z, polynomialSymbol)

                                Case InlineFractalEquation.HornerEvaluatePolynomialPlusC
                                    z = Horner.EvaluatePolynomial(z, polynomialSymbol)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.HornerEvaluatePolynomialQuotient
                                    ' Numerator and denominator polynomials are evaluated at z and
                                    ' combined with ComplexNumber.Divide; a zero denominator is
                                    ' left to Divide rather than checked here.
                                    newtonOpA = Horner.EvaluatePolynomial(z, polynomialSymbol)
                                    newtonOpB = Horner.EvaluatePolynomial(z, denominatorSymbol)
                                    z = ComplexNumber.Divide(newtonOpA, newtonOpB)

                                Case InlineFractalEquation.HornerEvaluatePolynomialQuotientPlusC
                                    newtonOpA = Horner.EvaluatePolynomial(z, polynomialSymbol)
                                    newtonOpB = Horner.EvaluatePolynomial(z, denominatorSymbol)
                                    z = ComplexNumber.Divide(newtonOpA, newtonOpB)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.NewtonApplyToPolynomial
                                    ' Applies RootFindingMethod.NewtonApplyToPolynomial to z with
                                    ' the matched coefficients.
                                    z = RootFindingMethod.NewtonApplyToPolynomial(z, polynomialSymbol)

                                Case InlineFractalEquation.NewtonApplyToPolynomialPlusC
                                    z = RootFindingMethod.NewtonApplyToPolynomial(z, polynomialSymbol)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I

                                Case InlineFractalEquation.SolverApplyToPolynomial
                                    ' Other solvers receive the method type and epsilon read from
                                    ' the statement's symbols during setup.
                                    z = RootFindingMethod.ApplyToPolynomial(rootFindingMethodType, rfm_epsilon, polynomialSymbol, z)

                                Case InlineFractalEquation.SolverApplyToPolynomialPlusC
                                    z = RootFindingMethod.ApplyToPolynomial(rootFindingMethodType, rfm_epsilon, polynomialSymbol, z)
                                    z.R = z.R + OperandC.Data.R
                                    z.I = z.I + OperandC.Data.I
                            End Select

                            'Synchronize the equation operand with the inline result
                            OperandZ.Data = z
                        End If

                        'Orbit Variations
                        If OrbitVariation.IsRequired Then
                            ' Orbit variations may change z; a failed variation ends the pixel as
                            ' a domain error, and a changed z is written back to OperandZ for the
                            ' compiled expressions.
                            If (Not OrbitVariation.ApplyAll(z)) Then GoTo DomainError
                            OperandZ.Data = z
                        End If

                        ' A NaN in either part ends the pixel as a domain error before it reaches
                        ' the orbit, the angle or the magnitude. Infinite parts are not NaN and
                        ' pass through.
                        If Double.IsNaN(z.R) Then GoTo DomainError
                        If Double.IsNaN(z.I) Then GoTo DomainError

                        'Swap the previous orbit points
                        zprev2 = zprev1
                        ' The order matters: zprev2 takes the old zprev1 before zprev1 becomes
                        ' prior, the value this iteration started from.
                        zprev1 = prior
                        OperandZprev2.Data = zprev2
                        OperandZprev1.Data = zprev1

                        'Increment the dwell value
                        tempSample.Dwell = CShort(tempSample.Dwell + 1)
                        ' Dwell counts finished iterations and doubles as the orbit index; the
                        ' operand and OrbitCount mirror it for the compiled expressions and the
                        ' trap code.
                        OperandDwell.Data.R = tempSample.Dwell
                        OrbitCount = tempSample.Dwell

                        'Record the orbit point
                        Orbit(tempSample.Dwell).Point = z

                        'Execute the orbit point transformation
                        If m_OrbitTransformationRequired Then
                            transformedOrbitPoint = z
                            OrbitTransformation.ApplyAll(transformedOrbitPoint)
                            Orbit(tempSample.Dwell).OrbitTransformationPoint = transformedOrbitPoint
                        End If

                        'Execute triangle metric functions
                        If m_TriangleMetricRequired Then
                            ' The metric is computed for the slot just recorded, so slot k always
                            ' holds the metric of orbit point k.
                            Me.TriangleMetricSet.ComputeTriangleMetric(tempSample.Dwell, orbitTriangleMetric, orbitTriangleMetricPoint)
                            Orbit(tempSample.Dwell).TriangleMetricValue = orbitTriangleMetric
                            Orbit(tempSample.Dwell).TriangleMetricPoint = orbitTriangleMetricPoint
                        End If

                        'Calculate the angle
                        Select Case AngleReferencePoint
                            ' Origin gives the argument of z; the other two give the direction of
                            ' the step from zprev1 or zprev2 to z. A value matching none of the
                            ' three cases leaves angle at its previous value.
                            Case AngleReferencePointMap.Origin
                                angle = Math.Atan2(z.I, z.R)
                            Case AngleReferencePointMap.PreviousOrbitPoint
                                angle = Math.Atan2(z.I - zprev1.I, z.R - zprev1.R)
                            Case AngleReferencePointMap.SecondPreviousOrbitPoint
                                angle = Math.Atan2(z.I - zprev2.I, z.R - zprev2.R)
                        End Select

                        Orbit(tempSample.Dwell).Angle = angle
                        ' The angle in radians is multiplied by a fixed factor and stored as a
                        ' Short; CShort rounds and throws OverflowException if the product leaves
                        ' the Short range.
                        tempSample.Angle = CShort(angle * 10430.060040584269)

                        'Determine the magnitude reference delta
                        Select Case magRefPt
                            Case MagnitudeReferencePointMap.Origin
                                deltaR = z.R
                                deltaI = z.I

                            Case MagnitudeReferencePointMap.PreviousOrbitPoint
                                deltaR = z.R - zprev1.R
                                deltaI = z.I - zprev1.I

                            Case MagnitudeReferencePointMap.PreviousMagnitudeCurrentAngle
                                ' The delta runs from the point at zprev1's radius in z's
                                ' direction out to z, that is z·(1 - |zprev1|/|z|). Example:
                                ' zprev1 (0, 1) and z (2, 0) give ratio 0.5 and delta (1, 0). A
                                ' zero zprev1 uses z itself and a zero z uses -zprev1.
                                d1 = zprev1.R * zprev1.R + zprev1.I * zprev1.I
                                d2 = z.R * z.R + z.I * z.I
                                If d1 = 0 Then
                                    deltaR = z.R
                                    deltaI = z.I
                                ElseIf d2 = 0 Then
                                    deltaR = -zprev1.R
                                    deltaI = -zprev1.I
                                Else
                                    ratio = Math.Sqrt(d1 / d2)
                                    deltaR = z.R * (1 - ratio)
                                    deltaI = z.I * (1 - ratio)
                                End If

                            Case MagnitudeReferencePointMap.PreviousAngleCurrentMagnitude
                                ' zprev1 is rescaled to |z| and subtracted from z, leaving only
                                ' the change in direction. Example: z (2, 0) and zprev1 (0, 1)
                                ' give ratio 2 and delta (2, -2). If either point is zero the
                                ' delta is zero.
                                d1 = z.R * z.R + z.I * z.I
                                d2 = zprev1.R * zprev1.R + zprev1.I * zprev1.I
                                If d1 = 0 OrElse d2 = 0 Then
                                    deltaR = 0
                                    deltaI = 0
                                Else
                                    ratio = Math.Sqrt(d1 / d2)
                                    deltaR = z.R - zprev1.R * ratio
                                    deltaI = z.I - zprev1.I * ratio
                                End If
                        End Select

                        'These squares are also reused by the inline equations on the next iteration
                        r2 = deltaR * deltaR
                        ' With the origin reference the delta is z, so these are exactly the
                        ' squares the inline formulas expect for the next iteration.
                        i2 = deltaI * deltaI
                        ri = deltaR * deltaI

                        If magnitudeCalcRequired Then
                            ' Absolute values are taken only when the chosen expression needs
                            ' them; otherwise absR and absI keep stale values that no case reads.
                            absR = deltaR
                            absI = deltaI
                            If absR < 0 Then absR = -absR
                            If absI < 0 Then absI = -absI
                        End If

                        'Calculate magnitude
                        Select Case MagnitudeValueExpression
                            ' Each choice turns the delta into one number. Example: delta (3, -4)
                            ' gives X2addY2 25, MinX2Y2 9, MaxAbsXAbsY 4 and AbsXsubAbsY -1, which
                            ' becomes 1 below.
                            Case MagnitudeValueExpressionMap.X2addY2
                                deltaMag = r2 + i2
                            Case MagnitudeValueExpressionMap.X2
                                deltaMag = r2
                            Case MagnitudeValueExpressionMap.Y2
                                deltaMag = i2
                            Case MagnitudeValueExpressionMap.MinX2Y2
                                If r2 < i2 Then deltaMag = r2 Else deltaMag = i2
                            Case MagnitudeValueExpressionMap.MaxX2Y2
                                If r2 > i2 Then deltaMag = r2 Else deltaMag = i2
                            Case MagnitudeValueExpressionMap.MinAbsXAbsY
                                If absR < absI Then deltaMag = absR Else deltaMag = absI
                            Case MagnitudeValueExpressionMap.MaxAbsXAbsY
                                If absR > absI Then deltaMag = absR Else deltaMag = absI
                            Case MagnitudeValueExpressionMap.AbsXaddAbsY2
                                d1 = absR + absI
                                deltaMag = d1 * d1
                            Case MagnitudeValueExpressionMap.AbsXsubAbsY2
                                d1 = absR - absI
                                deltaMag = d1 * d1
                            Case MagnitudeValueExpressionMap.AbsXaddAbsY
                                deltaMag = absR + absI
                            Case MagnitudeValueExpressionMap.AbsXsubAbsY
                                deltaMag = absR - absI
                            Case MagnitudeValueExpressionMap.AbsX3addAbsY3
                                ' r2·absR is |x|³ and i2·absI is |y|³, so these two combine the
                                ' cubes of the absolute parts.
                                deltaMag = r2 * absR + i2 * absI
                            Case MagnitudeValueExpressionMap.AbsX3subAbsY3
                                deltaMag = r2 * absR - i2 * absI
                            Case MagnitudeValueExpressionMap.X2subY2
                                deltaMag = r2 - i2
                            Case MagnitudeValueExpressionMap.XmulY
                                deltaMag = ri
                            Case MagnitudeValueExpressionMap.MagnitudeExpression
                                ' The compiled magnitude expression reads the shared operands and
                                ' leaves its result in the real part of m_MagnitudeOperand.
                                m_MagnitudeComplexExpr.Evaluate()
                                deltaMag = m_MagnitudeOperand.Data.R
                        End Select

                        If Double.IsNaN(deltaMag) Then GoTo DomainError
                        ' Negative values, possible with the subtracting forms and XmulY, are made
                        ' positive so the bailout tests compare sizes.
                        If deltaMag < 0 Then deltaMag = -deltaMag

                        ' The sample keeps the magnitude as Single while the orbit slot keeps the
                        ' full Double.
                        tempSample.Magnitude = CSng(deltaMag)
                        Orbit(tempSample.Dwell).Value = deltaMag

                        'Check bailout
                        If tempSample.Dwell >= MinDwell Then
                            Select Case Me.FractalEquation.Type
                                Case MiveNex.FractalTools.FractalEquation.EquationType.Divergent
                                    If deltaMag > MagnitudeBailout Then
                                        inSet = False
                                        Exit Do
                                    End If
                                Case MiveNex.FractalTools.FractalEquation.EquationType.Convergent
                                    If deltaMag < MagnitudeEpsilon Then
                                        inSet = False
                                        Exit Do
                                    End If
                                Case MiveNex.FractalTools.FractalEquation.EquationType.ConvergentOrDivergent
                                    If deltaMag < MagnitudeEpsilon OrElse deltaMag > MagnitudeBailout Then
                                        inSet = False
                                        Exit Do
                                    End If
                            End Select
                        End If

                        '-----  Process Alternates: Iterate  -----
                        If alternateInstructions Then
                            ' The bailout exits the loop first, so alternate Iterate processors
                            ' run only on iterations that did not bail out.
                            If Alternate1.IterateProcessor IsNot Nothing Then Alternate1.IterateProcessor.Evaluate()
                            If Alternate2.IterateProcessor IsNot Nothing Then Alternate2.IterateProcessor.Evaluate()
                        End If

                        '-----  Process Orbit Traps  -----
                        If OrbitTrapProcessing <> ProcessingMode.None AndAlso tempSample.Dwell >= OTMinDwell AndAlso tempSample.Dwell <= OTMaxDwell Then
                            ' With OTModDwell 1 every dwell in the range is trapped; otherwise
                            ' only every OTModDwell-th dwell counted from OTMinDwell. Example:
                            ' OTMinDwell 3 and OTModDwell 4 trap at dwells 3, 7 and 11.
                            If OTModDwell = 1 OrElse CShort(tempSample.Dwell - OTMinDwell) Mod OTModDwell = 0 Then
                                trapArray.Apply(tempSample, Trapped, TrappedCount)
                            End If
                        End If

                        '-----  Cycle Detection  -----

                        'Use Brent's algorithm to detect the presence of cycles
                        If useCycleDetection Then
                            ' Cycle checks run only when the previously stored sample ended in the
                            ' set, so a pixel processed after an escaping one skips them. A match
                            ' after cycleStartDwell leaves the loop with inSet still True.
                            If previousInSet Then
                                If Math.Abs(prevNextHashPtr.R - z.R) < cycleThreshold AndAlso Math.Abs(prevNextHashPtr.I - z.I) < cycleThreshold AndAlso tempSample.Dwell > cycleStartDwell Then
                                    cycleCount += 1
                                    Exit Do
                                End If
                                ' The saved point is replaced once the counter passes the current
                                ' interval, and the interval then grows by half of itself, by
                                ' integer division, up to CycleMax. The counter starts equal to
                                ' the interval, so the first saved point is z after the first
                                ' iteration; from 2 the intervals run 3, 4, 6, 9, 13, 19.
                                cycleNextInterval += 1
                                If cycleNextInterval > cycleCurrentInterval Then
                                    prevNextHashPtr = z
                                    cycleNextInterval = 1
                                    If cycleCurrentInterval <> CycleMax Then
                                        cycleCurrentInterval += cycleCurrentInterval \ 2
                                        If cycleCurrentInterval > CycleMax Then cycleCurrentInterval = CycleMax
                                    End If
                                End If
                            End If
                        End If

                    Loop

                    ' previousInSet passes this outcome to the next pixel processed, which may be
                    ' a neighbour or a solid guessing sub-sample; a domain error skips this line
                    ' and leaves the flag as it was.
                    previousInSet = inSet
                    ' Points in the set get Dwell MaxDwell + 1, one beyond any dwell an escaped
                    ' point can have.
                    If inSet Then tempSample.Dwell = CShort(MaxDwell + 1)

                    'Post-processing of magnitude values
                    If (Not inSet) Then
                        ' Magnitudes of exactly 1 or not above 0 become 1, since Log(1) is 0 and
                        ' the second Log would then get 0. Otherwise d1 = 1 + (LimitFactor -
                        ' ln|0.5·ln m|)·PowerFactor, clamped to 0..1. Example: m = e⁴ gives 0.5·4
                        ' = 2, so d1 = 1 + (LimitFactor - 0.693)·PowerFactor.
                        If tempSample.Magnitude <= 0 OrElse tempSample.Magnitude = 1 Then
                            tempSample.Magnitude = 1
                        Else
                            d1 = 0.5 * Math.Log(tempSample.Magnitude)
                            ' Magnitudes between 0 and 1 give a negative logarithm, and the
                            ' absolute value keeps the second logarithm defined.
                            If d1 < 0 Then d1 = -d1
                            d1 = 1 + (LimitFactor - Math.Log(d1)) * PowerFactor
                            If d1 < 0 Then d1 = 0
                            If d1 > 1 Then d1 = 1
                            tempSample.Magnitude = CSng(d1)
                        End If

                        ' 0.5·(1 - cos(πm)) keeps 0, 0.5 and 1 in place but flattens the curve
                        ' near both ends; m = 0.25 becomes about 0.146.
                        If ApplyCosSmoothingToMagnitude Then tempSample.Magnitude = CSng(0.5 * (1 - Math.Cos(tempSample.Magnitude * Math.PI)))

                        'Smooth orbit angle
                        If SmoothOrbitAngle Then
                            ' Escaped samples have Dwell at least 1 here, so Dwell - 1 is a valid
                            ' orbit index. The two angles are blended as unit vectors by the
                            ' smoothed magnitude and turned back into an angle with Atan2, which
                            ' avoids the jump at ±π: 3.1 and -3.1 with m = 0.5 give π rather than
                            ' 0.
                            angle1 = Orbit(tempSample.Dwell - 1).Angle
                            angle2 = Orbit(tempSample.Dwell).Angle
                            cos1 = Math.Cos(angle1)
                            cos2 = Math.Cos(angle2)
                            sin1 = Math.Sin(angle1)
                            sin2 = Math.Sin(angle2)
                            cosMix = cos1 + (cos2 - cos1) * tempSample.Magnitude
                            sinMix = sin1 + (sin2 - sin1) * tempSample.Magnitude
                            tempSample.Angle = CShort(Math.Atan2(sinMix, cosMix) * 10430.060040584269)
                        End If
                    End If

                    'Do root detection
                    If seedRequired Then
                        ' For Divergent equations points that stayed in the set are matched to
                        ' roots; for the other types the points that left the loop by convergence
                        ' are.
                        If inSet = (Me.FractalEquation.Type = MiveNex.FractalTools.FractalEquation.EquationType.Divergent) Then
                            For rootIndex = 0 To RootsFound - 1
                                ' A root matches when both coordinates of the final z lie within
                                ' RootDetectionEpsilon of it; partial fractals match without
                                ' changing the counts.
                                If Math.Abs(z.R - Roots(rootIndex).Point.R) < RootDetectionEpsilon AndAlso Math.Abs(z.I - Roots(rootIndex).Point.I) < RootDetectionEpsilon Then
                                    If IsPartialFractal Then
                                        'Don't increment root count for partial fractals.
                                        Exit For
                                    End If
                                    Roots(rootIndex).Count += 1
                                    Exit For
                                End If
                            Next
                            ' When the loop finishes without Exit For, rootIndex equals
                            ' RootsFound, which is how an unmatched z is recognised; with no roots
                            ' yet the body never runs and rootIndex is 0.
                            tempSample.RootIndex = CShort(rootIndex)
                            If rootIndex = RootsFound Then
                                'We found a new root
                                If RootsFound < RootDetectionMaxRoots AndAlso (Not IsPartialFractal) Then
                                    ' New roots are added only for full fractals with a free slot;
                                    ' otherwise the sample gets RootIndex -1.
                                    Roots(RootsFound).Point = z
                                    Roots(RootsFound).Count = 1
                                    RootsFound += 1
                                Else
                                    tempSample.RootIndex = -1
                                End If
                            End If
                        Else
                            ' Samples whose outcome is not matched against roots get RootIndex -1.
                            tempSample.RootIndex = -1
                        End If
                    End If

                    '-----  Post Process Orbit Traps  -----
                    If OrbitTrapProcessing <> ProcessingMode.None AndAlso TrappedCount <> 0 Then
                        ' ProcessTrappedPoints picks the entry of Trapped that describes this
                        ' sample; its trap fields are copied into the sample.
                        TrappedIndex = Me.OrbitTrap.ProcessTrappedPoints(tempSample)
                        With Trapped(TrappedIndex)
                            tempSample.TrapValue = .TrapValue
                            tempSample.TrapAngle = .TrapAngle
                            tempSample.TrapDwell = .TrapDwell
                            tempSample.TrapIndex = .TrapIndex
                            tempSample.TrapDelta = .TrapDelta
                            tempSample.TrapCount = .TrapCount
                            tempSample.TrapId = .TrapId
                        End With
                        If ComputeOrbitTrapImageOnTheFly Then
                            ' The orbit trap's colour for this pixel is stored straight away;
                            ' solid guessing is off in this mode, so no pixel is filled without
                            ' being sampled.
                            m_SampledImage(py, px) = Me.OrbitTrap.ImageRGB
                        End If
                    End If

                    '-----  Post Process Alternates  -----
                    If alternateInstructions Then
                        ' Finalize processors see whether the point is in the set and, for escaped
                        ' points, the smoothed magnitude.
                        If inSet Then
                            OperandIsPointInSet.Data.R = 1
                            OperandSmoothingFactor.Data.R = 0
                        Else
                            OperandIsPointInSet.Data.R = 0
                            OperandSmoothingFactor.Data.R = tempSample.Magnitude
                        End If
                        If Alternate1.FinalizeProcessor IsNot Nothing Then Alternate1.FinalizeProcessor.Evaluate()
                        If Alternate2.FinalizeProcessor IsNot Nothing Then Alternate2.FinalizeProcessor.Evaluate()
                    End If

                    If altProcess Then
                        ' Each alternate with a mapping processes the finished sample.
                        If Alternate1.Mapping <> AlternateValueInfo.AlternateMap.None Then Alternate1.ProcessOrbit(tempSample)
                        If Alternate2.Mapping <> AlternateValueInfo.AlternateMap.None Then Alternate2.ProcessOrbit(tempSample)
                    End If

                    ' Skips the error label so a successful sample is stored as computed.
                    GoTo StoreSample

DomainError:
                    ' The whole sample is replaced by the error marker; partial results of this
                    ' pixel are discarded.
                    tempSample = errorSample
                    domainErrors += 1

StoreSample:
                    'Write the sample to the sample array
                    Sample(py, px) = tempSample

                    'Increment total counter
                    PointsProcessed += 1

                    ' Error samples, with Dwell -1, and samples without any iteration stay out of
                    ' the in-set, escaped and trapped counts.
                    If tempSample.Dwell > 0 Then
                        If ClassicProcessing <> ProcessingMode.None Then
                            If inSet Then inSetCount += 1 Else escapedCount += 1
                        End If
                        If OrbitTrapProcessing <> ProcessingMode.None AndAlso tempSample.TrapCount <> 0 Then trappedSampleCount += 1
                    End If

                    'Fill solid blocks or step back to sample the points they need
                    If useSolidGuessing Then
                        ' Block logic runs only for points inside the guessed area; edge-pass
                        ' pixels beyond xEnd or yEnd go straight to the edge loops.
                        If px <= xEnd AndAlso py <= yEnd Then

' Two-pixel level, active in Box2x2 mode or while a larger block's quadrant is being refined.
' Phase 0 compares the block ending at (px, py): a uniform block is filled and counts 3 saved
' samples, otherwise the points one up and left, one left and one up are sampled in turn, each
' coming back here to advance the phase.
Guess2x2:
                            If SolidGuessing = SolidGuessingMode.Box2x2 OrElse interiorGuessing Then
                                Select Case phase2x2
                                    Case 0
                                        If CompareSampleBlock(Sample(py, px), px, py, 2) Then
                                            FillSampleBlock(Sample(py, px), Sample(py, px - 2), Sample(py - 2, px), Sample(py - 2, px - 2), px, py, 2, 1)
                                            solidGuessSkipCount += 3
                                        Else
                                            phase2x2 = 1
                                            ' On the first row or column there is no point above
                                            ' or to the left, so the phase advances without
                                            ' sampling.
                                            If xx = 0 OrElse yy = 0 Then GoTo Guess2x2
                                            offset2x2X = 1
                                            offset2x2Y = 1
                                            px = xx - offset8x8X - offset4x4X - offset2x2X
                                            py = yy - offset8x8Y - offset4x4Y - offset2x2Y
                                            GoTo SolidGuess
                                        End If
                                    Case 1
                                        phase2x2 = 2
                                        If xx = 0 Then GoTo Guess2x2
                                        offset2x2X = 1
                                        offset2x2Y = 0
                                        px = xx - offset8x8X - offset4x4X - offset2x2X
                                        py = yy - offset8x8Y - offset4x4Y - offset2x2Y
                                        GoTo SolidGuess
                                    Case 2
                                        phase2x2 = 3
                                        If yy = 0 Then GoTo Guess2x2
                                        offset2x2X = 0
                                        offset2x2Y = 1
                                        px = xx - offset8x8X - offset4x4X - offset2x2X
                                        py = yy - offset8x8Y - offset4x4Y - offset2x2Y
                                        GoTo SolidGuess
                                    Case 3
                                        phase2x2 = 0
                                        offset2x2X = 0
                                        offset2x2Y = 0
                                        ' Phase 3 returns px and py to the corner of the enclosing
                                        ' level and falls through to it.
                                        px = xx - offset8x8X - offset4x4X
                                        py = yy - offset8x8Y - offset4x4Y
                                End Select
                            End If

' Same scheme for four-pixel blocks with offsets of 2, counting 15 saved samples per filled block.
' A failed compare sets interiorGuessing so the three sub-samples, and then the corner, are
' refined at the two-pixel level; when the corner returns through phase 0, interiorGuessing is
' cleared instead of comparing again.
Guess4x4:
                            If SolidGuessing = SolidGuessingMode.Box4x4 OrElse exteriorGuessing Then
                                Select Case phase4x4
                                    Case 0
                                        If interiorGuessing Then
                                            interiorGuessing = False
                                        ElseIf CompareSampleBlock(Sample(py, px), px, py, 4) Then
                                            FillSampleBlock(Sample(py, px), Sample(py, px - 4), Sample(py - 4, px), Sample(py - 4, px - 4), px, py, 4, 2)
                                            solidGuessSkipCount += 15
                                        Else
                                            interiorGuessing = True
                                            phase4x4 = 1
                                            If xx = 0 OrElse yy = 0 Then GoTo Guess4x4
                                            offset4x4X = 2
                                            offset4x4Y = 2
                                            px = xx - offset8x8X - offset4x4X
                                            py = yy - offset8x8Y - offset4x4Y
                                            GoTo SolidGuess
                                        End If
                                    Case 1
                                        phase4x4 = 2
                                        If xx = 0 Then GoTo Guess4x4
                                        offset4x4X = 2
                                        offset4x4Y = 0
                                        px = xx - offset8x8X - offset4x4X
                                        py = yy - offset8x8Y - offset4x4Y
                                        GoTo SolidGuess
                                    Case 2
                                        phase4x4 = 3
                                        If yy = 0 Then GoTo Guess4x4
                                        offset4x4X = 0
                                        offset4x4Y = 2
                                        px = xx - offset8x8X - offset4x4X
                                        py = yy - offset8x8Y - offset4x4Y
                                        GoTo SolidGuess
                                    Case 3
                                        phase4x4 = 0
                                        offset4x4X = 0
                                        offset4x4Y = 0
                                        px = xx - offset8x8X
                                        py = yy - offset8x8Y
                                        ' After the three sub-samples, the corner of this
                                        ' four-pixel block goes back to the two-pixel level to
                                        ' check its own quadrant.
                                        GoTo Guess2x2
                                End Select
                            End If

' Top level for Box8x8 with offsets of 4 and 63 saved samples per filled block. A failed compare
' sets exteriorGuessing and samples the three other quadrant corners, each refined by the lower
' levels. Phase 3 then hands the corner itself to the four-pixel level, after which phase 0 here
' clears exteriorGuessing.
Guess8x8:
                            If SolidGuessing = SolidGuessingMode.Box8x8 Then
                                Select Case phase8x8
                                    Case 3
                                        phase8x8 = 0
                                        offset8x8X = 0
                                        offset8x8Y = 0
                                        px = xx
                                        py = yy
                                        GoTo Guess4x4
                                    Case 0
                                        If exteriorGuessing Then
                                            exteriorGuessing = False
                                        ElseIf CompareSampleBlock(Sample(py, px), px, py, 8) Then
                                            FillSampleBlock(Sample(py, px), Sample(py, px - 8), Sample(py - 8, px), Sample(py - 8, px - 8), px, py, 8, 4)
                                            solidGuessSkipCount += 63
                                        Else
                                            exteriorGuessing = True
                                            phase8x8 = 1
                                            If xx <> 0 AndAlso yy <> 0 Then
                                                offset8x8X = 4
                                                offset8x8Y = 4
                                                px = xx - offset8x8X
                                                py = yy - offset8x8Y
                                                GoTo SolidGuess
                                            End If
                                            ' When the corner lies on the first row or column, the
                                            ' next phase is tried at once.
                                            GoTo Guess8x8
                                        End If
                                    Case 1
                                        phase8x8 = 2
                                        If xx <> 0 Then
                                            offset8x8X = 4
                                            offset8x8Y = 0
                                            px = xx - offset8x8X
                                            py = yy - offset8x8Y
                                            GoTo SolidGuess
                                        End If
                                        GoTo Guess8x8
                                    Case 2
                                        phase8x8 = 3
                                        If yy <> 0 Then
                                            offset8x8X = 0
                                            offset8x8Y = 4
                                            px = xx - offset8x8X
                                            py = yy - offset8x8Y
                                            GoTo SolidGuess
                                        End If
                                        GoTo Guess8x8
                                End Select
                            End If

                        End If

                        'After the last block, sample the residual columns on the right and rows on the bottom
                        If px = xEnd AndAlso py = yEnd Then
                            ' Once the last main-loop block is done, the right pass samples
                            ' columns xEnd + 1 to xEnd + xResidual for rows 0 to yEnd, then the
                            ' bottom pass samples rows yEnd + 1 to yEnd + yResidual across every
                            ' column, corner included. Each pixel goes through SolidGuess and
                            ' comes back here, where the loops resume from px and py.
                            rightEdgePass = True
                            px = xEnd + 1
                            py = -1
                        End If

                        ' Column by column: py runs from 0 to yEnd, and when a column is done px
                        ' moves on and py restarts at -1 so the next increment gives row 0.
                        Do While rightEdgePass
                            If px > xEnd + xResidual Then
                                rightEdgePass = False
                                bottomEdgePass = True
                                py = yEnd + 1
                                px = -1
                                Exit Do
                            End If
                            py += 1
                            If py <= yEnd Then GoTo SolidGuess
                            px += 1
                            py = -1
                        Loop

                        ' Row by row across columns 0 to xEnd + xResidual, with px restarting at
                        ' -1 for each row.
                        Do While bottomEdgePass
                            If py > yEnd + yResidual Then
                                bottomEdgePass = False
                                Exit Do
                            End If
                            px += 1
                            If px <= xEnd + xResidual Then GoTo SolidGuess
                            px = -1
                            py += 1
                        Loop
                    End If
                Next

                ' Progress is reported when yy is a multiple of 4, as the fraction yy over the row
                ' count; for example row 200 of 400 reports 0.5.
                If (yy And 3) = 0 Then controller.Update(yy / Samples.Y)
            Next

            controller.Finish()

            If useSolidGuessing Then
                ' The percentage divides the filled samples by all samples; one filled 8x8 block
                ' in a 64 by 64 image reports 63 / 4096, shown as 2%.
                AddInfo(String.Format("Solid guessing saved {0:0}%.", solidGuessSkipCount / (Samples.X * Samples.Y) * 100), True)
            Else
                AddInfo("Solid guessing is off.", True)
            End If
            ' Error samples were stored with Dwell -1; the count reports how many pixels ended
            ' that way.
            If domainErrors <> 0 Then AddInfo("Domain errors encountered: " & domainErrors & ".", True)

            If useCycleDetection Then
                ' Cycle exits are reported against in-set samples: 200 in set with 150 cycle exits
                ' gives 150:50 and a 75% success rate. The zero checks keep the division from
                ' running with zero.
                If cycleCount = 0 OrElse inSetCount = 0 Then
                    AddInfo("No cycles found.", True)
                Else
                    AddInfo(String.Format("Cycles found/missed {0}:{1}, success rate: {2:0}%.", cycleCount, inSetCount - cycleCount, cycleCount / inSetCount * 100), True)
                End If
            End If

            ' Root post-processing runs only for full fractals, in line with partial runs keeping
            ' the existing roots unchanged.
            If (Not IsPartialFractal) Then ProcessRoots()

            ' Reached only after every pixel, the statistics and the root processing have
            ' completed without an exception.
            SamplesOk = True

        End Sub

#End Region

    End Class

End Namespace
