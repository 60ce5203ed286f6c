' Builds fractal images of three kinds: classic, orbital and L-system. GenerateFractalImage checks
' the macros, keeps a clone of the fractal as a backup, syncs the component settings and hands off
' to a generator for the fractal's type; on any exception it restores the backup and blanks the
' image. The classic and orbital generators compare against an optional working fractal to pick
' the earliest pipeline stage that must be redone. They then solidify the programs for that stage
' and every later one, and run the remaining stages in order. Every generator ends in CreateImage,
' and afterwards FinalizeImage may stamp the product name across the bitmap.
Imports MiveNex.ImageTools
Imports MiveNex.LSystemTools
Imports MiveNex.Utilities
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools

    Partial Public Class Fractal

        ''' <summary>
        ''' Copies f's root results and the normalizers for this fractal's own Type, not f's, into
        ''' this fractal, then marks it partial and records f's magnification. For an L-system only
        ''' the partial flag and the magnification are set.
        ''' </summary>
        Public Sub InitializePartialFractal(ByVal f As Fractal)
            Select Case Type
                Case FractalType.Classic
                    Roots = f.Roots
                    RootsFound = f.RootsFound
                    RootCount = f.RootCount
                    Classic.ClassicOutsideNormalizer = f.Classic.ClassicOutsideNormalizer
                    Classic.ClassicInsideNormalizer = f.Classic.ClassicInsideNormalizer
                    OrbitTrap.TrapCountNormalizer = f.OrbitTrap.TrapCountNormalizer
                    OrbitTrap.TrapDeltaNormalizer = f.OrbitTrap.TrapDeltaNormalizer
                    OrbitTrap.TrapIndexNormalizer = f.OrbitTrap.TrapIndexNormalizer
                    Alternate1.ValueNormalizer = f.Alternate1.ValueNormalizer
                    Alternate1.IndexNormalizer = f.Alternate1.IndexNormalizer
                    Alternate2.ValueNormalizer = f.Alternate2.ValueNormalizer
                    Alternate2.IndexNormalizer = f.Alternate2.IndexNormalizer

                Case FractalType.Orbital
                    Orbital.CountNormalizer = f.Orbital.CountNormalizer
                    Orbital.SpeedNormalizer = f.Orbital.SpeedNormalizer
                    Orbital.AccelerationNormalizer = f.Orbital.AccelerationNormalizer
                    Orbital.AttractorIndexNormalizer = f.Orbital.AttractorIndexNormalizer
                    Orbital.SmoothingNormalizer = f.Orbital.SmoothingNormalizer

                Case FractalType.LSystem
            End Select
            IsPartialFractal = True
            PartialFractalMagnification = f.Magnification
        End Sub

        ''' <summary>
        ''' True only when orbit-trap processing is in ActivateControllers mode and orbit opacity
        ''' processing is switched on at the same time.
        ''' </summary>
        Private Function ComputeOrbitTrapImageOnTheFlyRequired(ByVal f As Fractal) As Boolean
            If f.OrbitTrapProcessing = ProcessingMode.ActivateControllers AndAlso f.OrbitTrap.PerformOrbitOpacityProcessing = True Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Runs only the sample-generation stage, and only for classic fractals; other types return
        ''' without doing anything. Exceptions are reported through DebugOutput and are not
        ''' rethrown, and Controller is left set afterwards.
        ''' </summary>
        Public Sub GenerateOrbit(ByVal controller As ITaskController)
            If (Type = FractalType.Classic) Then
                Try
                    ' Traps that draw while they solidify (L-system) report to the fractal's controller.
                    Me.Controller = controller
                    SolidifyClassicFractal(ProcessingStep.GenerateSamples)
                    ' On-the-fly orbit trap image computation is switched off before sampling,
                    ' whatever the trap settings are.
                    ComputeOrbitTrapImageOnTheFly = False
                    GenerateSamples(controller)
                Catch ex As Exception
                    DebugOutput.Alert(Err.Description())
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Pushes this fractal's settings into each component for its type. The Classic and
        ''' OrbitTrap components are skipped when their processing mode is None, and L-system has
        ''' nothing to sync here.
        ''' </summary>
        Private Sub SyncProperties()
            Select Case Type
                Case FractalType.Classic
                    FractalEquation.SyncProperties(Me)
                    OrbitVariation.SyncProperties(Me)
                    TransformationArray.SyncProperties(Me)
                    OrbitTransformation.SyncProperties(Me)
                    Alternate1.SyncProperties(Me)
                    Alternate2.SyncProperties(Me)

                    If ClassicProcessing <> ProcessingMode.None Then
                        Classic.SyncProperties(Me)
                    End If
                    If OrbitTrapProcessing <> ProcessingMode.None Then
                        OrbitTrap.SyncProperties(Me)
                    End If
                Case FractalType.Orbital
                    OrbitalEquation.SyncProperties(Me)
                    OrbitTransformation.SyncProperties(Me)
                    Orbital.SyncProperties(Me)
                Case FractalType.LSystem
            End Select
        End Sub

        Friend Function Encryptor() As Encryptor
            ' A Static local in an instance method lives per Fractal instance, so each fractal
            ' builds its Encryptor on first use and reuses it afterwards.
            Static enc As Encryptor = Nothing
            If enc Is Nothing Then
                enc = New Encryptor(ComplexExpr.Key)
            End If
            Return enc
        End Function

        ''' <summary>
        ''' When working is given, settings come from a clone of it, and the generators decide from
        ''' the differences how much of the pipeline to rerun. With optimize False, the cached
        ''' samples are dropped first.
        ''' </summary>
        Public Sub GenerateFractalImage(ByVal controller As ITaskController,
          Optional ByVal working As Fractal = Nothing, Optional ByVal optimize As Boolean = True)
            ' Built-in macros must already be valid. User macros get one compile attempt, and if
            ' they are still invalid the run stops before any fractal state is touched.
            If Not ComplexExpr.ComplexExprMacros.BuiltInMacros().IsValid Then
                DebugOutput.Alert(vbCrLf + "Internal error, Built-in Macros are not valid.")
                Return
            End If
            If Not ComplexExpr.ComplexExprMacros.MyMacros().IsValid Then
                ComplexExpr.CompileMacros(ComplexExpr.ComplexExprMacros.MyMacros())
                If Not ComplexExpr.ComplexExprMacros.MyMacros().IsValid Then
                    DebugOutput.Alert(vbCrLf + "My Macros must compile error free prior to use.")
                    Return
                End If
            End If

            ' Reset here, and set again only if FinalizeImage draws the product name over this
            ' run's image.
            IsMarked = False
            Me.Controller = controller
            ' The snapshot is copied back by the Catch block, so a failed run leaves the previous
            ' settings in place.
            Dim saveFractal As Fractal = Clone()
            Dim workingFractal As Fractal = Nothing

            If saveFractal Is Nothing Then
                DebugOutput.Alert(vbCrLf + "Unable to clone fractal data.")
                Return
            End If
            Try
                ValidateRequest()

                Dim startTicks As Integer
                Dim endTicks As Integer
                Dim totalSeconds As Double
                ' TickCount is in milliseconds. For example, 90500 ms gives 90.5 seconds, which is
                ' not under 60, so it is reported as 1.51 minutes.
                startTicks = Environment.TickCount
                Dim fractalType As FractalType = Type
                ' Counting restarts at zero so that failures from an earlier run cannot cancel
                ' this one; the sync and solidify steps can add to it through
                ' RegisterProgramSuccess.
                m_ProgramErrorCount = 0
                If working Is Nothing Then
                    SyncProperties()
                    CheckForProgramErrors()
                Else
                    ' The generator is chosen by the working fractal's type, and syncing plus
                    ' error checking happen on its clone rather than on this fractal.
                    fractalType = working.Type
                    workingFractal = working.Clone()
                    workingFractal.SyncProperties()
                    workingFractal.CheckForProgramErrors()
                End If

                If Not optimize Then
                    ClearSampleData()
                End If

                Select Case fractalType
                    Case FractalType.Classic
                        GenerateClassicFractal(controller, workingFractal)
                    Case FractalType.Orbital
                        GenerateOrbitalFractal(controller, workingFractal)
                    Case FractalType.LSystem
                        GenerateLSystemFractal(controller, workingFractal)
                End Select

                endTicks = Environment.TickCount
                totalSeconds = 0.001 * (endTicks - startTicks)
                If totalSeconds < 60.0 Then
                    AddInfo(String.Format("Total time to process: {0:f2} seconds.", totalSeconds), True)
                Else
                    AddInfo(String.Format("Total time to process: {0:f2} minutes.", totalSeconds / 60.0), True)
                End If

                AddInfo("", True)
                ' On success, the working clone's settings are copied into this fractal so that it
                ' matches what was just generated.
                If Not workingFractal Is Nothing Then
                    Copy(workingFractal)
                End If
                IsValid = True

            Catch ex As Exception
                ' Any failure replaces the image with a cleared bitmap of Pixels size, so
                ' FinalizeImage in Finally still has an image to work on.
                m_FractalImage = ImageRGB.ClearedBitmap(Pixels)
                DebugOutput.Alert(vbCrLf + Err.Description)
                ' Cancellations, including the one raised by CheckForProgramErrors, are reported
                ' by message only; other exceptions also get their stack trace, and out-of-memory
                ' errors get extra advice.
                If Not ex.GetType().Equals(GetType(TaskCancelledException)) Then
                    DebugOutput.Alert(vbCrLf + ex.StackTrace)
                    If ex.GetType().Equals(GetType(OutOfMemoryException)) Then
                        Dim s As String =
                            "This error can occur when you are trying to create an image that " + vbCrLf +
                            "requires more memory than currently available on your computer. " + vbCrLf +
                            "You can try closing other fractal windows to free up memory or " + vbCrLf +
                            "you can generate a smaller version of the fractal and then use " + vbCrLf +
                            "the 'Generate Scaled Image' command on the Tools menu to create " + vbCrLf +
                            "the large image. See the documentation for details."
                        DebugOutput.Alert(vbCrLf + s)
                    End If
                End If
                Copy(saveFractal)
                IsValid = False
            Finally
                ' Runs on every path: releases both clones, detaches the controller and finalizes
                ' whatever image exists. It then either announces the change or, when SamplesOk is
                ' not set, discards the sample data and symbols before forcing a collection.
                If workingFractal IsNot Nothing Then
                    workingFractal.Release()
                End If
                saveFractal.Release()
                Me.Controller = Nothing
                If m_FractalImage IsNot Nothing Then
                    FinalizeImage(m_FractalImage)
                End If
                If SamplesOk Then
                    NotifyFractalChanged()
                Else
                    ClearData()
                End If
                ForceCG()
            End Try
        End Sub

        ''' <summary>
        ''' Called with each program's validity; each invalid result is counted until the next
        ''' CheckForProgramErrors.
        ''' </summary>
        Public Sub RegisterProgramSuccess(ByVal isValid As Boolean)
            If Not isValid Then
                m_ProgramErrorCount += 1
            End If
        End Sub

        Private Sub CheckForProgramErrors()
            ' Throws TaskCancelledException, so GenerateFractalImage reports the failure without a
            ' stack trace and restores the backup.
            If m_ProgramErrorCount <> 0 Then
                Throw New TaskCancelledException("One or more programs failed to compile.")
            End If

        End Sub

        ''' <summary>
        ''' Drops the classic and orbital samples and the sampled image together, so no later stage
        ''' can reuse stale data, and notifies listeners.
        ''' </summary>
        Public Sub ClearSampleData()
            Sample = Nothing
            OrbitalSample = Nothing
            m_SampledImage = Nothing
            SamplesOk = False
            NotifyFractalChanged()
        End Sub

        Private Sub ClearGlobalSymbols()
            GlobalSymbolTable = New ComplexExpr.ComplexSymbolTable()
        End Sub

        ''' <summary>
        ''' Besides the samples, replaces the global symbol table with an empty one and then forces
        ''' a collection.
        ''' </summary>
        Private Sub ClearData()
            ClearSampleData()
            ClearGlobalSymbols()
            ForceCG()
        End Sub

        Private Sub ForceCG()
            ' A blocking collection followed by waiting for finalizers, used after large image
            ' arrays have been released.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub

        ''' <summary>
        ''' The checks run in pipeline order, so the earliest stage whose inputs changed wins and
        ''' every stage after it is redone. If nothing changed, it returns with IsFractalChanged
        ''' False and keeps the existing image. Without a working fractal, everything is
        ''' regenerated.
        ''' </summary>
        Private Sub GenerateClassicFractal(ByVal controller As ITaskController, ByVal working As Fractal)
            Dim processingStep As ProcessingStep = ProcessingStep.GenerateSamples
            If (Not working Is Nothing) Then
                If (SampleGenerationRequired(working)) Then
                    processingStep = ProcessingStep.GenerateSamples
                ElseIf (NormalizationRequired(working)) Then
                    processingStep = ProcessingStep.NormalizeData
                ElseIf (MapToImageRequired(working)) Then
                    processingStep = ProcessingStep.MapToImage
                ElseIf (ImageProcessingRequired(working)) Then
                    processingStep = ProcessingStep.ProcessImage
                Else
                    IsFractalChanged = False
                    Return
                End If
                ' The comparisons above need this fractal's old settings, so the working settings
                ' are copied in only after the stage has been chosen.
                Copy(working)
            End If

            IsFractalChanged = True

            Select Case (processingStep)
                Case ProcessingStep.GenerateSamples
                    ' Programs for the chosen stage and all later ones are solidified inside a
                    ' single Start/Finish, and the error check runs before any stage executes, so
                    ' a failed compile cancels the run before sampling begins.
                    controller.Start("Initializing programs")
                    ' Only a full regeneration clears samples, symbols and info; the shorter paths
                    ' reuse the stored data from earlier stages.
                    ClearData()
                    ClearInfo()
                    SolidifyClassicFractal(ProcessingStep.GenerateSamples)
                    SolidifyClassicFractal(ProcessingStep.NormalizeData)
                    SolidifyClassicFractal(ProcessingStep.MapToImage)
                    SolidifyClassicFractal(ProcessingStep.ProcessImage)
                    controller.Finish()
                    CheckForProgramErrors()
                    GenerateSamples(controller)
                    Normalize(controller)
                    MapToImage(controller)
                    ProcessFractalImage(controller)

                Case ProcessingStep.NormalizeData
                    controller.Start("Initializing programs")
                    SolidifyClassicFractal(ProcessingStep.NormalizeData)
                    SolidifyClassicFractal(ProcessingStep.MapToImage)
                    SolidifyClassicFractal(ProcessingStep.ProcessImage)
                    controller.Finish()
                    CheckForProgramErrors()
                    Normalize(controller)
                    MapToImage(controller)
                    ProcessFractalImage(controller)

                ' For example, when only MapToImageRequired is true, the stored normalized data is
                ' reused and only mapping and image processing run again.
                Case ProcessingStep.MapToImage
                    controller.Start("Initializing programs")
                    SolidifyClassicFractal(ProcessingStep.MapToImage)
                    SolidifyClassicFractal(ProcessingStep.ProcessImage)
                    controller.Finish()
                    CheckForProgramErrors()
                    MapToImage(controller)
                    ProcessFractalImage(controller)

                Case ProcessingStep.ProcessImage
                    controller.Start("Initializing programs")
                    SolidifyClassicFractal(ProcessingStep.ProcessImage)
                    controller.Finish()
                    CheckForProgramErrors()
                    ProcessFractalImage(controller)
            End Select
        End Sub

        Private Sub ProcessFractalImage(ByVal controller As ITaskController)
            ' The ProcessImage-only path reruns just this method, so it starts from the stored
            ' m_SampledImage each time rather than from an earlier processed result.
            Dim sampleImage(,) As ImageRGB = ImageRGB.CloneImage(m_SampledImage)
            ' Alpha is handled only when the background color is not fully opaque, that is, when
            ' its alpha is below 255.
            Dim processAlpha As Boolean = BackColor.Alpha <> 255
            m_FractalImage = CreateImage(controller, sampleImage, processAlpha)
        End Sub

        ''' <summary>
        ''' Chooses the stage the same way as the classic generator but with orbital-specific
        ''' checks; the image-processing check is shared with it.
        ''' </summary>
        Private Sub GenerateOrbitalFractal(ByVal controller As ITaskController, ByVal working As Fractal)
            Dim processingStep As ProcessingStep = ProcessingStep.GenerateSamples
            If (Not working Is Nothing) Then
                If (OrbitalSampleGenerationRequired(working)) Then
                    processingStep = ProcessingStep.GenerateSamples
                ElseIf (OrbitalNormalizationRequired(working)) Then
                    processingStep = ProcessingStep.NormalizeData
                ElseIf (OrbitalMapToImageRequired(working)) Then
                    processingStep = ProcessingStep.MapToImage
                ElseIf (ImageProcessingRequired(working)) Then
                    processingStep = ProcessingStep.ProcessImage
                Else
                    IsFractalChanged = False
                    Return
                End If
                Copy(working)
            End If

            IsFractalChanged = True

            Select Case (processingStep)
                Case ProcessingStep.GenerateSamples
                    controller.Start("Initializing programs")
                    ClearData()
                    ClearInfo()
                    SolidifyOrbitalFractal(ProcessingStep.GenerateSamples)
                    SolidifyOrbitalFractal(ProcessingStep.NormalizeData)
                    SolidifyOrbitalFractal(ProcessingStep.MapToImage)
                    SolidifyOrbitalFractal(ProcessingStep.ProcessImage)
                    controller.Finish()
                    CheckForProgramErrors()
                    GenerateOrbitalSamples(controller)
                    Orbital.Normalize(controller)
                    MapOrbitalToImage(controller)
                    ProcessOrbitalImage(controller)

                Case ProcessingStep.NormalizeData
                    controller.Start("Initializing programs")
                    SolidifyOrbitalFractal(ProcessingStep.NormalizeData)
                    SolidifyOrbitalFractal(ProcessingStep.MapToImage)
                    SolidifyOrbitalFractal(ProcessingStep.ProcessImage)
                    controller.Finish()
                    CheckForProgramErrors()
                    Orbital.Normalize(controller)
                    MapOrbitalToImage(controller)
                    ProcessOrbitalImage(controller)

                Case ProcessingStep.MapToImage
                    controller.Start("Initializing programs")
                    SolidifyOrbitalFractal(ProcessingStep.MapToImage)
                    SolidifyOrbitalFractal(ProcessingStep.ProcessImage)
                    controller.Finish()
                    CheckForProgramErrors()
                    MapOrbitalToImage(controller)
                    ProcessOrbitalImage(controller)

                Case ProcessingStep.ProcessImage
                    controller.Start("Initializing programs")
                    SolidifyOrbitalFractal(ProcessingStep.ProcessImage)
                    controller.Finish()
                    CheckForProgramErrors()
                    ProcessOrbitalImage(controller)
            End Select
        End Sub

        Private Sub ProcessOrbitalImage(ByVal controller As ITaskController)
            Dim sampleImage(,) As ImageRGB = ImageRGB.CloneImage(m_SampledImage)
            Dim processAlpha As Boolean = BackColor.Alpha <> 255
            ' Orbital images get adaptive smoothing before the shared post-processing.
            sampleImage = Orbital.AdaptiveSmoothing.Apply(sampleImage, processAlpha)
            m_FractalImage = CreateImage(controller, sampleImage, processAlpha)
        End Sub

        ''' <summary>
        ''' L-system fractals are always regenerated in full; there is no stage selection and no
        ''' unchanged case.
        ''' </summary>
        Private Sub GenerateLSystemFractal(ByVal controller As ITaskController, ByVal working As Fractal)
            IsFractalChanged = True
            If (Not working Is Nothing) Then
                Copy(working)
            End If
            Dim processAlpha As Boolean = BackColor.Alpha <> 255
            ClearData()
            ClearInfo()
            SolidifyLSystemFractal()

            ' With oversampling, the system is drawn on a canvas of Samples size, and the
            ' anti-aliasing in PostProcessImage later reduces it.
            If OverSampling = OverSamplingMode.None Then
                m_FractalImage = ImageRGB.FilledBitmap(Pixels, BackColor, processAlpha)
            Else
                m_FractalImage = ImageRGB.FilledBitmap(Samples, BackColor, processAlpha)
            End If
            GenerateLSystem(controller, m_FractalImage)
            ' The drawn bitmap is loaded back into an ImageRGB array and becomes m_SampledImage;
            ' the bitmap itself is then replaced by the post-processed one.
            m_SampledImage = ImageRGB.LoadImage(m_FractalImage, processAlpha)
            If (m_SampledImage Is Nothing) Then
                Throw New Exception("Unexpected error loading image")
            End If
            m_FractalImage = CreateImage(controller, m_SampledImage, processAlpha)
        End Sub

        Private Function CreateImage(ByVal controller As ITaskController, ByVal image(,) As ImageRGB, ByVal processAlpha As Boolean) As Bitmap
            Dim resultImage(,) As ImageRGB = PostProcessImage(controller, image, processAlpha)
            Return ImageRGB.CreateBitmap(resultImage, processAlpha)
        End Function

        ''' <summary>
        ''' The filters run in a fixed order: emboss, anti-alias, sharpen, border. Emboss and
        ''' anti-alias return new arrays, while sharpen and border change the array they are given.
        ''' </summary>
        Private Function PostProcessImage(ByVal controller As ITaskController, ByVal image(,) As ImageRGB,
          ByVal processAlpha As Boolean) As ImageRGB(,)
            ' NOTE: from testing, emboss filter to make fractal 3D
            ' works better if it operates on a fully sampled image.
            ' therefore, it comes before the anti-aliasing filter.
            Dim emboss As ImageEmbossingFilter
            If (EmbossImage) Then
                If EmbossMonochrome Then
                    emboss = New ImageEmbossingFilter(EmbossGrayscale, EmbossDirection, EmbossWeight, EmbossPower,
                      EmbossColor)
                Else
                    ' Without the monochrome option, the filter is built without an emboss color.
                    emboss = New ImageEmbossingFilter(EmbossGrayscale, EmbossDirection, EmbossWeight, EmbossPower)
                End If
                image = emboss.Apply(controller, image)
            End If
            If (OverSampling > OverSamplingMode.None) Then
                ' The anti-aliasing scale factor comes from the descriptor for the current
                ' oversampling mode.
                Dim aa As New AntiAliasingFilter(AntiAliasingMethod, OverSamplingModeDescriptors(OverSampling).ScaleFactor,
                  BackColor)
                image = aa.Apply(controller, image, processAlpha)
            End If
            If (FilterImage) Then
                Dim sharpen As New ImageSharpenFilter(FilterWeight, FilterPower)
                sharpen.Apply(controller, image)
            End If
            ' A border is drawn only when its width is nonzero.
            If (BorderWidth <> 0) Then
                Dim border As New ImageBorder(BorderWidth, BorderColor)
                border.Apply(image)
            End If
            Return image
        End Function

        ''' <summary>
        ''' When the registration check fails, the product name is drawn diagonally across the image
        ''' with a black shadow under white text, and IsMarked is set.
        ''' </summary>
        Private Sub FinalizeImage(ByVal image As Image)
            Dim reg As New Registration(Encryptor())

            If (Not reg.IsRegistrationOk()) Then
                Dim ProductName As String = Application.ProductName
                Dim g As Graphics = Graphics.FromImage(image)
                Dim font As Font = New Font("Arial", 14, FontStyle.Regular)
                Dim textSize As SizeF = g.MeasureString(ProductName, font)
                ' Text width measured at 14 points, divided by the font's point size, gives the
                ' width per point of font size.
                Dim aspectRatio As Single = textSize.Width / font.SizeInPoints
                ' The text is meant to span 80 percent of the diagonal. For example, an 800 by 600
                ' image has a 1000 pixel diagonal, so the target is 800; if the 14 point text
                ' measures 140 wide, the ratio is 10 and the bold font size becomes 80.
                Dim desiredHeight As Single = CSng(0.8 * Math.Sqrt(image.Width * image.Width + image.Height * image.Height))
                Dim size As Single = desiredHeight / aspectRatio
                font.Dispose()

                font = New Font("Arial", size, FontStyle.Bold)
                textSize = g.MeasureString(ProductName, font)

                ' Top-left corner that centers the measured text on the image before rotation.
                Dim textWidth As Single = (image.Width - textSize.Width) / 2
                Dim textHeight As Single = (image.Height - textSize.Height) / 2
                Dim centerX As Single = image.Width / 2
                Dim centerY As Single = image.Height / 2
                ' The diagonal angle in degrees; for example, 800 by 600 gives about 36.87.
                Dim angle As Single = Math.Atan2(image.Height, image.Width) * 180 / Math.PI

                IsMarked = True
                ' Rotating by the negative angle about the image center lays the text along the
                ' diagonal from lower left to upper right.
                g.TranslateTransform(centerX, centerY)
                g.RotateTransform(-angle)
                g.TranslateTransform(-centerX, -centerY)

                g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
                ' The black copy is offset by 2 pixels and drawn first, so it shows as a shadow
                ' behind the white text.
                g.DrawString(ProductName, font, wm_BlackBrush, textWidth + 2, textHeight + 2)
                g.DrawString(ProductName, font, wm_WhiteBrush, textWidth + 0, textHeight + 0)
                g.Dispose()
                font.Dispose()
            End If
        End Sub


    End Class
End Namespace
