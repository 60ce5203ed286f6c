' Saves, copies, compares and queries the settings of a Fractal, and reads points back from its
' stored orbit. Save writes one XML element whose attributes and child elements depend on Type.
' Copy, Clone and Equals cover every setting and every owned sub-object whatever the Type is. The
' *Required functions compare this instance with a target and return True as soon as a setting
' that affects a given stage differs, so callers can redo only samples, normalization, image
' mapping or post-processing. OrbitPoint indexes the orbit directly, counts back from the end, and
' for orbital fractals adds a circular offset.
Imports MiveNex.Geometry
Imports MiveNex.LSystemTools
Imports MiveNex.Utilities.XMLTools
Imports System.IO
Imports System.Math
Imports Microsoft.VisualBasic
Imports MiveNex.ImageTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Public Class Fractal

#Region " Load/Save "

    ''' <summary>
    ''' Writes one element named ElementName: the settings shared by all types, then the attributes
    ''' for the current Type, then the child elements. In each branch every SaveAttribute call comes
    ''' before SaveNotes starts the first child element, because an XML writer accepts attributes
    ''' only while the start tag is still open. A new attribute must therefore go above SaveNotes in
    ''' its branch.
    ''' </summary>
    Public Sub Save(ByVal xtw As XmlTextWriterEx)

        With xtw

            .WriteStartElement(ElementName)

            ' Each SaveAttribute call takes the attribute name, the current value and a default
            ' value. Enum settings are passed as their ToString names, so renaming an enum member
            ' changes the text written out.
            xtw.SaveAttribute("Type", Type.ToString, FractalType.Classic.ToString)
            xtw.SaveAttribute("OverSampling", OverSampling.ToString, OverSamplingMode.None.ToString)

            xtw.SaveAttribute("AntiAliasingMethod", AntiAliasingMethod.ToString, AntiAliasingFilter.MethodType.Average4.ToString)

            xtw.SaveAttribute("FilterImage", FilterImage, False)
            xtw.SaveAttribute("FilterWeight", FilterWeight.ToString, ImageGaussianFilter.WeightType.Weight5x5.ToString)
            xtw.SaveAttribute("FilterPower", FilterPower, 1.0F)

            xtw.SaveAttribute("BackgroundVisible", BackgroundVisible, False)
            ' BackColor is written with ToHexString(True), while BorderColor and EmbossColor use
            ' ToHexString(False). Keep each flag as it stands so the text stays in the same form.
            xtw.SaveAttribute("BackColor", BackColor.ToHexString(True), Default_BackColor)
            xtw.SaveAttribute("BorderWidth", BorderWidth, 3)
            xtw.SaveAttribute("BorderColor", BorderColor.ToHexString(False), Default_BorderColor)
            xtw.SaveAttribute("StripBorder", StripBorder, False)

            xtw.SaveAttribute("EmbossImage", EmbossImage, False)
            xtw.SaveAttribute("EmbossMonochrome", EmbossMonochrome, False)
            xtw.SaveAttribute("EmbossGrayscale", EmbossGrayscale.ToString, ImageRGB.GrayscaleMethod.Luminance.ToString)
            xtw.SaveAttribute("EmbossDirection", EmbossDirection.ToString, ImageEmbossingFilter.DirectionType.Southwest.ToString)
            xtw.SaveAttribute("EmbossWeight", EmbossWeight.ToString, ImageEmbossingFilter.WeightType.Normal.ToString)
            xtw.SaveAttribute("EmbossPower", EmbossPower, 1.0F)
            xtw.SaveAttribute("EmbossColor", EmbossColor.ToHexString(False), Default_EmbossColor)

            ' Only the settings that matter to Type are written here. For example, an LSystem
            ' fractal writes no view center, angle or pixel size, only its pixel counts.
            Select Case Type
                Case FractalType.Classic

                    xtw.SaveAttribute("ViewCenter.X", ViewCenter.X, Default_ViewCenter.X)
                    xtw.SaveAttribute("ViewCenter.Y", ViewCenter.Y, Default_ViewCenter.Y)
                    xtw.SaveAttribute("ViewAngle", ViewAngle, 0.0#)
                    xtw.SaveAttribute("PixelSize", PixelSize, Default_PixelSize)
                    xtw.SaveAttribute("Pixels.X", Pixels.X, Default_Pixels.X)
                    xtw.SaveAttribute("Pixels.Y", Pixels.Y, Default_Pixels.Y)

                    xtw.SaveAttribute("ClassicProcessing", ClassicProcessing.ToString, ProcessingMode.ActivateControllers.ToString)
                    xtw.SaveAttribute("OrbitTrapProcessing", OrbitTrapProcessing.ToString, ProcessingMode.None.ToString)

                    ' The dwell values are Short, so their defaults are cast with CShort to match
                    ' the value's type in the SaveAttribute call.
                    xtw.SaveAttribute("ClassicMinDwell", ClassicMinDwell, CShort(1))
                    xtw.SaveAttribute("ClassicMaxDwell", ClassicMaxDwell, CShort(100))
                    xtw.SaveAttribute("OrbitTrapMinDwell", OrbitTrapMinDwell, CShort(1))
                    xtw.SaveAttribute("OrbitTrapMaxDwell", OrbitTrapMaxDwell, CShort(1))
                    xtw.SaveAttribute("OrbitTrapModDwell", OrbitTrapModDwell, CShort(1))

                    xtw.SaveAttribute("MagnitudeBailout", MagnitudeBailout, Default_MagnitudeBailout)
                    xtw.SaveAttribute("MagnitudeEpsilon", MagnitudeEpsilon, Default_MagnitudeEpsilon)
                    xtw.SaveAttribute("MagnitudeValueExpression", MagnitudeValueExpression.ToString, MagnitudeValueExpressionMap.X2addY2.ToString)
                    xtw.SaveAttribute("MagnitudeReferencePoint", MagnitudeReferencePoint.ToString, MagnitudeReferencePointMap.Origin.ToString)
                    xtw.SaveAttribute("AngleReferencePoint", AngleReferencePoint.ToString, AngleReferencePointMap.Origin.ToString)
                    xtw.SaveAttribute("ApplyCosSmoothingToMagnitude", ApplyCosSmoothingToMagnitude, False)
                    xtw.SaveAttribute("SmoothOrbitAngle", SmoothOrbitAngle, False)

                    xtw.SaveAttribute("RootDetectionActive", RootDetectionActive, False)
                    xtw.SaveAttribute("RootDetectionEpsilon", RootDetectionEpsilon, Default_RootDetectionEpsilon)
                    xtw.SaveAttribute("RootDetectionThreshold", RootDetectionThreshold, Default_RootDetectionThreshold)
                    xtw.SaveAttribute("RootDetectionMaxRoots", RootDetectionMaxRoots, Default_RootDetectionMaxRoots)

                    xtw.SaveAttribute("CycleDetectionActive", CycleDetectionActive, True)
                    xtw.SaveAttribute("CycleFactor", CycleFactor, 0.5F)
                    xtw.SaveAttribute("CycleMax", CycleMax, CShort(16))

                    xtw.SaveAttribute("SolidGuessing", SolidGuessing.ToString, SolidGuessingMode.Box4x4.ToString)
                    xtw.SaveAttribute("AverageGuessedSamples", AverageGuessedSamples, True)

                    ' In every branch, FractalNotes is the first child element, written after all
                    ' attributes. LoadNotes expects to find a FractalNotes element and throws
                    ' otherwise.
                    SaveNotes(xtw)

                    ' The sub-objects write themselves as child elements in a fixed order. The
                    ' True passed to FractalEquation, OrbitVariation, TransformationArray and
                    ' OrbitTransformation is also passed by Copy and Equals for FractalEquation.
                    FractalEquation.Save(xtw, True)
                    OrbitVariation.Save(xtw, True)
                    TransformationArray.Save(xtw, True)
                    Alternate1.Save(xtw)
                    Alternate2.Save(xtw)

                    ' The instructions text is written only when the magnitude expression selects
                    ' it, so a saved Classic fractal may have no MagnitudeInstructions child at
                    ' all.
                    If MagnitudeValueExpression = MagnitudeValueExpressionMap.MagnitudeExpression Then
                        xtw.WriteStartElement("MagnitudeInstructions")
                        xtw.SaveCDATA(MagnitudeInstructions)
                        xtw.WriteEndElement()
                    End If

                    ' The Classic and OrbitTrap children are written only when their processing
                    ' mode is not None. Copy and Equals still include both sub-objects whatever
                    ' the mode is.
                    If ClassicProcessing <> ProcessingMode.None Then
                        Classic.Save(xtw)
                    End If

                    If OrbitTrapProcessing <> ProcessingMode.None Then
                        OrbitTrap.Save(xtw)
                    End If
                    OrbitTransformation.Save(xtw, True)

                    TriangleMetricSet.Save(xtw)

                ' Orbital fractals write the same view attributes as Classic, but then write
                ' counts and an orbit buffer size instead of dwell, bailout, detection and
                ' guessing settings.
                Case FractalType.Orbital

                    xtw.SaveAttribute("ViewCenter.X", ViewCenter.X, Default_ViewCenter.X)
                    xtw.SaveAttribute("ViewCenter.Y", ViewCenter.Y, Default_ViewCenter.Y)
                    xtw.SaveAttribute("ViewAngle", ViewAngle, 0.0#)
                    xtw.SaveAttribute("PixelSize", PixelSize, Default_PixelSize)
                    xtw.SaveAttribute("Pixels.X", Pixels.X, Default_Pixels.X)
                    xtw.SaveAttribute("Pixels.Y", Pixels.Y, Default_Pixels.Y)

                    xtw.SaveAttribute("MinCount", MinCount, CShort(1))
                    xtw.SaveAttribute("MaxCount", MaxCount, CShort(1))
                    xtw.SaveAttribute("OrbitBufferSize", OrbitBufferSize, CShort(8))
                    SaveNotes(xtw)

                    OrbitalEquation.Save(xtw, True)
                    Orbital.Save(xtw)
                    OrbitTransformation.Save(xtw, True)

                    TriangleMetricSet.Save(xtw)

                ' An LSystem fractal writes only its pixel counts, its notes and its two LSystem
                ' sub-objects. No orbit transformation or triangle metric set is saved for this
                ' type.
                Case FractalType.LSystem
                    xtw.SaveAttribute("Pixels.X", Pixels.X, Default_Pixels.X)
                    xtw.SaveAttribute("Pixels.Y", Pixels.Y, Default_Pixels.Y)
                    SaveNotes(xtw)
                    LSystemProperties.Save(xtw)
                    LSystem.Save(xtw)
            End Select

            ' This closes the element opened with ElementName. It runs after the Select, so it
            ' runs for every Type. A Type matching no Case still produces an element with only the
            ' common attributes.
            .WriteEndElement()
        End With
    End Sub

    ''' <summary>
    ''' Reads the notes text from the current reader position into FractalNotes. It is the
    ''' counterpart of SaveNotes.
    ''' </summary>
    Private Sub LoadNotes(ByVal xtr As XmlTextReaderEx)
        Dim result As String

        If xtr.IsElement("FractalNotes") Then
            result = xtr.LoadCDATA
            FractalNotes = result
        Else
            ' A missing FractalNotes element is treated as a malformed file. A plain Exception is
            ' raised, so callers cannot tell this case apart by exception type.
            Throw New Exception("bad file format")
        End If
    End Sub

    ''' <summary>
    ''' Wraps FractalNotes in CDATA inside its own element, so the notes text is not parsed as
    ''' markup when read back.
    ''' </summary>
    Private Sub SaveNotes(ByVal xtw As XmlTextWriterEx)

        With xtw

            .WriteStartElement("FractalNotes")
            .SaveCDATA(FractalNotes)
            .WriteEndElement()

        End With
    End Sub

#End Region

#Region " Comparison "

    ''' <summary>
    ''' Copies every setting of source into this instance, including settings the current Type does
    ''' not use. Sub-objects are copied into the objects this instance already holds rather than
    ''' replaced, so all of those members must be non-Nothing here, or the member call fails.
    ''' </summary>
    Public Sub Copy(ByVal source As Fractal)

        Type = source.Type
        ViewCenter = source.ViewCenter
        ViewAngle = source.ViewAngle
        PixelSize = source.PixelSize
        Pixels = source.Pixels

        ClassicMinDwell = source.ClassicMinDwell
        ClassicMaxDwell = source.ClassicMaxDwell
        OrbitTrapMinDwell = source.OrbitTrapMinDwell
        OrbitTrapMaxDwell = source.OrbitTrapMaxDwell
        OrbitTrapModDwell = source.OrbitTrapModDwell
        MagnitudeBailout = source.MagnitudeBailout
        MagnitudeEpsilon = source.MagnitudeEpsilon
        MagnitudeValueExpression = source.MagnitudeValueExpression
        MagnitudeInstructions = source.MagnitudeInstructions
        MagnitudeReferencePoint = source.MagnitudeReferencePoint
        AngleReferencePoint = source.AngleReferencePoint
        ApplyCosSmoothingToMagnitude = source.ApplyCosSmoothingToMagnitude
        SmoothOrbitAngle = source.SmoothOrbitAngle

        MinCount = source.MinCount
        MaxCount = source.MaxCount
        OrbitBufferSize = source.OrbitBufferSize

        RootDetectionActive = source.RootDetectionActive
        RootDetectionEpsilon = source.RootDetectionEpsilon
        RootDetectionThreshold = source.RootDetectionThreshold
        RootDetectionMaxRoots = source.RootDetectionMaxRoots

        CycleDetectionActive = source.CycleDetectionActive
        CycleFactor = source.CycleFactor
        CycleMax = source.CycleMax

        SolidGuessing = source.SolidGuessing
        AverageGuessedSamples = source.AverageGuessedSamples

        ' The rendering and post-processing settings are copied along with the fractal settings,
        ' so after Copy all the *Required checks against source return False, except where a check
        ' depends on instance state such as Sample or SamplesOk.
        OverSampling = source.OverSampling

        AntiAliasingMethod = source.AntiAliasingMethod
        FilterImage = source.FilterImage
        FilterWeight = source.FilterWeight
        FilterPower = source.FilterPower

        BackgroundVisible = source.BackgroundVisible
        BackColor = source.BackColor
        BorderWidth = source.BorderWidth
        BorderColor = source.BorderColor
        StripBorder = source.StripBorder

        EmbossImage = source.EmbossImage
        EmbossMonochrome = source.EmbossMonochrome
        EmbossGrayscale = source.EmbossGrayscale
        EmbossDirection = source.EmbossDirection
        EmbossWeight = source.EmbossWeight
        EmbossPower = source.EmbossPower
        EmbossColor = source.EmbossColor

        FractalNotes = source.FractalNotes

        ClassicProcessing = source.ClassicProcessing
        OrbitTrapProcessing = source.OrbitTrapProcessing

        ' The extra True argument on FractalEquation and OrbitalEquation matches the flag passed
        ' to their Equals calls.
        FractalEquation.Copy(source.FractalEquation, True)
        OrbitVariation.Copy(source.OrbitVariation)
        TransformationArray.Copy(source.TransformationArray)
        Alternate1.Copy(source.Alternate1)
        Alternate2.Copy(source.Alternate2)
        OrbitTransformation.Copy(source.OrbitTransformation)
        TriangleMetricSet.Copy(source.TriangleMetricSet)

        Classic.Copy(source.Classic)
        OrbitTrap.Copy(source.OrbitTrap)

        OrbitalEquation.Copy(source.OrbitalEquation, True)
        Orbital.Copy(source.Orbital)

        LSystemProperties.Copy(source.LSystemProperties)
        LSystem.Copy(source.LSystem)
    End Sub

    ''' <summary>
    ''' Compares every setting and sub-object in the same order as Copy, returning False at the
    ''' first difference. Settings unused by the current Type still count, so two LSystem fractals
    ''' with different dwell values are not equal. A new setting needs matching lines in Save, Copy,
    ''' Equals and whichever *Required function it affects.
    ''' </summary>
    Public Function Equals(ByVal target As Fractal) As Boolean
        If Not Type.Equals(target.Type) Then Return False

        If Not ViewCenter.Equals(target.ViewCenter) Then Return False
        If Not ViewAngle.Equals(target.ViewAngle) Then Return False

        If Not PixelSize.Equals(target.PixelSize) Then Return False
        If Not Pixels.Equals(target.Pixels) Then Return False

        If Not ClassicMinDwell.Equals(target.ClassicMinDwell) Then Return False
        If Not ClassicMaxDwell.Equals(target.ClassicMaxDwell) Then Return False
        If Not OrbitTrapMinDwell.Equals(target.OrbitTrapMinDwell) Then Return False
        If Not OrbitTrapMaxDwell.Equals(target.OrbitTrapMaxDwell) Then Return False
        If Not OrbitTrapModDwell.Equals(target.OrbitTrapModDwell) Then Return False
        If Not MagnitudeBailout.Equals(target.MagnitudeBailout) Then Return False
        If Not MagnitudeEpsilon.Equals(target.MagnitudeEpsilon) Then Return False
        If Not MagnitudeValueExpression.Equals(target.MagnitudeValueExpression) Then Return False
        If Not MagnitudeInstructions.Equals(target.MagnitudeInstructions) Then Return False
        If Not MagnitudeReferencePoint.Equals(target.MagnitudeReferencePoint) Then Return False
        If Not AngleReferencePoint.Equals(target.AngleReferencePoint) Then Return False
        If Not ApplyCosSmoothingToMagnitude.Equals(target.ApplyCosSmoothingToMagnitude) Then Return False
        If Not SmoothOrbitAngle.Equals(target.SmoothOrbitAngle) Then Return False

        If Not MinCount.Equals(target.MinCount) Then Return False
        If Not MaxCount.Equals(target.MaxCount) Then Return False
        If Not OrbitBufferSize.Equals(target.OrbitBufferSize) Then Return False

        If Not RootDetectionActive.Equals(target.RootDetectionActive) Then Return False
        If Not RootDetectionEpsilon.Equals(target.RootDetectionEpsilon) Then Return False
        If Not RootDetectionThreshold.Equals(target.RootDetectionThreshold) Then Return False
        If Not RootDetectionMaxRoots.Equals(target.RootDetectionMaxRoots) Then Return False

        If Not CycleDetectionActive.Equals(target.CycleDetectionActive) Then Return False
        If Not CycleFactor.Equals(target.CycleFactor) Then Return False
        If Not CycleMax.Equals(target.CycleMax) Then Return False

        If Not SolidGuessing.Equals(target.SolidGuessing) Then Return False
        If Not AverageGuessedSamples.Equals(target.AverageGuessedSamples) Then Return False

        If Not OverSampling.Equals(target.OverSampling) Then Return False

        If Not AntiAliasingMethod.Equals(target.AntiAliasingMethod) Then Return False
        If Not FilterImage.Equals(target.FilterImage) Then Return False
        If Not FilterWeight.Equals(target.FilterWeight) Then Return False
        If Not FilterPower.Equals(target.FilterPower) Then Return False

        If Not BackgroundVisible.Equals(target.BackgroundVisible) Then Return False
        If Not BackColor.Equals(target.BackColor) Then Return False
        If Not BorderWidth.Equals(target.BorderWidth) Then Return False
        If Not BorderColor.Equals(target.BorderColor) Then Return False
        If Not StripBorder.Equals(target.StripBorder) Then Return False

        If Not EmbossImage.Equals(target.EmbossImage) Then Return False
        If Not EmbossMonochrome.Equals(target.EmbossMonochrome) Then Return False
        If Not EmbossGrayscale.Equals(target.EmbossGrayscale) Then Return False
        If Not EmbossDirection.Equals(target.EmbossDirection) Then Return False
        If Not EmbossWeight.Equals(target.EmbossWeight) Then Return False
        If Not EmbossPower.Equals(target.EmbossPower) Then Return False
        If Not EmbossColor.Equals(target.EmbossColor) Then Return False

        ' Strings and sub-objects are compared through their Equals, so each must be non-Nothing
        ' on this instance for the call to run.
        If Not FractalNotes.Equals(target.FractalNotes) Then Return False

        If Not ClassicProcessing.Equals(target.ClassicProcessing) Then Return False
        If Not OrbitTrapProcessing.Equals(target.OrbitTrapProcessing) Then Return False

        If Not FractalEquation.Equals(target.FractalEquation, True) Then Return False
        If Not OrbitVariation.Equals(target.OrbitVariation) Then Return False
        If Not TransformationArray.Equals(target.TransformationArray) Then Return False
        If Not Alternate1.Equals(target.Alternate1) Then Return False
        If Not Alternate2.Equals(target.Alternate2) Then Return False
        If Not OrbitTransformation.Equals(target.OrbitTransformation) Then Return False
        If Not TriangleMetricSet.Equals(target.TriangleMetricSet) Then Return False

        If Not Classic.Equals(target.Classic) Then Return False
        If Not OrbitTrap.Equals(target.OrbitTrap) Then Return False

        If Not OrbitalEquation.Equals(target.OrbitalEquation, True) Then Return False
        If Not Orbital.Equals(target.Orbital) Then Return False

        If Not LSystemProperties.Equals(target.LSystemProperties) Then Return False
        If Not LSystem.Equals(target.LSystem) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Returns True when the computed samples cannot be reused for target. It looks only at
    ''' settings that shape the sampled values: view, dwell, magnitude, detection, guessing,
    ''' oversampling, processing modes and the transformation sub-objects. Colors, filters, emboss
    ''' settings and notes are ignored. For example, if only BackColor differs, this returns False
    ''' while MapToImageRequired returns True.
    ''' </summary>
    Public Function SampleGenerationRequired(ByVal target As Fractal) As Boolean

        ' Without an existing Sample there is nothing to reuse, so this jumps straight to True.
        ' The Classic and OrbitTrap checks below run only when Sample exists and every earlier
        ' comparison matched.
        If Sample IsNot Nothing Then
            ' SamplesOk is instance state, not a setting. When it is False, new samples are needed
            ' even if every setting matches target.
            If Not SamplesOk Then GoTo NeedNewSamples

            If Not ViewCenter.Equals(target.ViewCenter) Then GoTo NeedNewSamples
            If ViewAngle <> target.ViewAngle Then GoTo NeedNewSamples

            If PixelSize <> target.PixelSize Then GoTo NeedNewSamples
            If Not Pixels.Equals(target.Pixels) Then GoTo NeedNewSamples

            If ClassicMinDwell <> target.ClassicMinDwell Then GoTo NeedNewSamples
            If ClassicMaxDwell <> target.ClassicMaxDwell Then GoTo NeedNewSamples
            If OrbitTrapMinDwell <> target.OrbitTrapMinDwell Then GoTo NeedNewSamples
            If OrbitTrapMaxDwell <> target.OrbitTrapMaxDwell Then GoTo NeedNewSamples
            If OrbitTrapModDwell <> target.OrbitTrapModDwell Then GoTo NeedNewSamples
            If MagnitudeBailout <> target.MagnitudeBailout Then GoTo NeedNewSamples
            If MagnitudeEpsilon <> target.MagnitudeEpsilon Then GoTo NeedNewSamples
            If MagnitudeValueExpression <> target.MagnitudeValueExpression Then GoTo NeedNewSamples
            If MagnitudeInstructions <> target.MagnitudeInstructions Then GoTo NeedNewSamples
            If MagnitudeReferencePoint <> target.MagnitudeReferencePoint Then GoTo NeedNewSamples
            If AngleReferencePoint <> target.AngleReferencePoint Then GoTo NeedNewSamples
            If ApplyCosSmoothingToMagnitude <> target.ApplyCosSmoothingToMagnitude Then GoTo NeedNewSamples
            If SmoothOrbitAngle <> target.SmoothOrbitAngle Then GoTo NeedNewSamples

            If RootDetectionActive <> target.RootDetectionActive Then GoTo NeedNewSamples
            If RootDetectionEpsilon <> target.RootDetectionEpsilon Then GoTo NeedNewSamples
            If RootDetectionThreshold <> target.RootDetectionThreshold Then GoTo NeedNewSamples
            If RootDetectionMaxRoots <> target.RootDetectionMaxRoots Then GoTo NeedNewSamples

            If CycleDetectionActive <> target.CycleDetectionActive Then GoTo NeedNewSamples
            If CycleFactor <> target.CycleFactor Then GoTo NeedNewSamples
            If CycleMax <> target.CycleMax Then GoTo NeedNewSamples

            If SolidGuessing <> target.SolidGuessing Then GoTo NeedNewSamples
            If AverageGuessedSamples <> target.AverageGuessedSamples Then GoTo NeedNewSamples

            If OverSampling <> target.OverSampling Then GoTo NeedNewSamples

            If ClassicProcessing <> target.ClassicProcessing Then GoTo NeedNewSamples
            If OrbitTrapProcessing <> target.OrbitTrapProcessing Then GoTo NeedNewSamples

            If Not TransformationArray.Equals(target.TransformationArray) Then GoTo NeedNewSamples
            If Not FractalEquation.Equals(target.FractalEquation, True) Then GoTo NeedNewSamples
            If Not OrbitVariation.Equals(target.OrbitVariation) Then GoTo NeedNewSamples
            If Not OrbitTransformation.Equals(target.OrbitTransformation) Then GoTo NeedNewSamples

            If Not TriangleMetricSet.Equals(target.TriangleMetricSet) Then GoTo NeedNewSamples

            ' The alternates decide for themselves which of their settings affect sampling,
            ' instead of being compared in full with Equals.
            If Alternate1.SampleGenerationRequired(target.Alternate1) Then GoTo NeedNewSamples
            If Alternate2.SampleGenerationRequired(target.Alternate2) Then GoTo NeedNewSamples

        Else
            GoTo NeedNewSamples
        End If

        ' The Classic sub-object affects sampling only while classic processing is active. With
        ' ProcessingMode.None its differences are ignored here, though they still show up in
        ' Equals.
        If ClassicProcessing <> ProcessingMode.None Then
            If Classic.SampleGenerationRequired(target.Classic) Then GoTo NeedNewSamples
        End If

        If OrbitTrapProcessing <> ProcessingMode.None Then
            ' The orbit trap forces new samples either when ComputeOrbitTrapImageOnTheFlyRequired
            ' reports so for target, or when the OrbitTrap sub-object reports a sampling change.
            If ComputeOrbitTrapImageOnTheFlyRequired(target) OrElse OrbitTrap.SampleGenerationRequired(target.OrbitTrap) Then GoTo NeedNewSamples
        End If

        Return False

NeedNewSamples:
        Return True
    End Function

    ''' <summary>
    ''' Delegates entirely to Alternate1, Alternate2 and Classic. OrbitTrap and the Fractal's own
    ''' settings are not consulted, and Classic is asked even when classic processing is None.
    ''' </summary>
    Public Function NormalizationRequired(ByVal target As Fractal) As Boolean

        If Alternate1.NormalizationRequired(target.Alternate1) OrElse Alternate2.NormalizationRequired(target.Alternate2) OrElse Classic.NormalizationRequired(target.Classic) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the sampled data must be mapped to an image again. That happens when
    ''' background visibility or color differs, or when Classic or OrbitTrap reports a mapping
    ''' change.
    ''' </summary>
    Public Function MapToImageRequired(ByVal target As Fractal) As Boolean

        If BackgroundVisible <> target.BackgroundVisible Then GoTo RemapRequired
        If Not BackColor.Equals(target.BackColor) Then GoTo RemapRequired

        ' Unlike SampleGenerationRequired, Classic and OrbitTrap are queried here whatever their
        ' processing modes are.
        If Classic.MapToImageRequired(target.Classic) Then GoTo RemapRequired

        If OrbitTrap.MapToImageRequired(target.OrbitTrap) Then GoTo RemapRequired

        Return False

RemapRequired:
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the post-processing settings differ: anti-aliasing, Gaussian filter,
    ''' background, border and emboss. Background visibility and color are checked both here and in
    ''' MapToImageRequired, so changing one of them triggers both stages.
    ''' </summary>
    Public Function ImageProcessingRequired(ByVal target As Fractal) As Boolean

        ' Only an Orbital fractal adds its sub-object's own processing check. For Classic and
        ' LSystem, only the shared settings below are compared.
        Select Case Type
            Case FractalType.Orbital
                If Orbital.ImageProcessingRequired(target.Orbital) Then GoTo NeedProcessing
        End Select

        If AntiAliasingMethod <> target.AntiAliasingMethod Then GoTo NeedProcessing
        If FilterImage <> target.FilterImage Then GoTo NeedProcessing
        If FilterWeight <> target.FilterWeight Then GoTo NeedProcessing
        If FilterPower <> target.FilterPower Then GoTo NeedProcessing

        If BackgroundVisible <> target.BackgroundVisible Then GoTo NeedProcessing
        If Not BackColor.Equals(target.BackColor) Then GoTo NeedProcessing
        If BorderWidth <> target.BorderWidth Then GoTo NeedProcessing
        If Not BorderColor.Equals(target.BorderColor) Then GoTo NeedProcessing
        If StripBorder <> target.StripBorder Then GoTo NeedProcessing

        If EmbossImage <> target.EmbossImage Then GoTo NeedProcessing
        If EmbossMonochrome <> target.EmbossMonochrome Then GoTo NeedProcessing
        If EmbossGrayscale <> target.EmbossGrayscale Then GoTo NeedProcessing
        If EmbossDirection <> target.EmbossDirection Then GoTo NeedProcessing
        If EmbossWeight <> target.EmbossWeight Then GoTo NeedProcessing
        If EmbossPower <> target.EmbossPower Then GoTo NeedProcessing
        If Not EmbossColor.Equals(target.EmbossColor) Then GoTo NeedProcessing

        Return False

NeedProcessing:
        Return True
    End Function

    '
    ' Orbital
    '

    Public Function OrbitalSampleGenerationRequired(ByVal target As Fractal) As Boolean

        ' Does for orbital fractals what SampleGenerationRequired does for classic ones, based on
        ' OrbitalSample. When OrbitalSample is Nothing, the If block is skipped and control falls
        ' through to the label, giving True.
        If OrbitalSample IsNot Nothing Then
            If Not SamplesOk Then GoTo NeedNewSamples

            If Not ViewCenter.Equals(target.ViewCenter) Then GoTo NeedNewSamples
            If ViewAngle <> target.ViewAngle Then GoTo NeedNewSamples

            If PixelSize <> target.PixelSize Then GoTo NeedNewSamples
            If Not Pixels.Equals(target.Pixels) Then GoTo NeedNewSamples

            ' Oversampling changes the sample grid here as well, so it is compared alongside the
            ' view and the pixel counts.
            If OverSampling <> target.OverSampling Then GoTo NeedNewSamples

            If MinCount <> target.MinCount Then GoTo NeedNewSamples
            If MaxCount <> target.MaxCount Then GoTo NeedNewSamples
            If OrbitBufferSize <> target.OrbitBufferSize Then GoTo NeedNewSamples

            If Not OrbitTransformation.Equals(target.OrbitTransformation) Then GoTo NeedNewSamples
            If Not TriangleMetricSet.Equals(target.TriangleMetricSet) Then GoTo NeedNewSamples

            If Not OrbitalEquation.Equals(target.OrbitalEquation, True) Then GoTo NeedNewSamples
            ' This is the only path that returns False. Every setting must match and the Orbital
            ' sub-object must report that no new samples are needed. Any other outcome reaches the
            ' label below.
            If Not Orbital.SampleGenerationRequired(target.Orbital) Then Return False

        End If

NeedNewSamples:
        Return True
    End Function

    ''' <summary>
    ''' Whether orbital normalization must be redone depends only on the Orbital sub-object.
    ''' </summary>
    Public Function OrbitalNormalizationRequired(ByVal target As Fractal) As Boolean

        Return Orbital.NormalizationRequired(target.Orbital)
    End Function

    ''' <summary>
    ''' Mirrors MapToImageRequired for orbital fractals: the background visibility and color are
    ''' checked, then the Orbital sub-object.
    ''' </summary>
    Public Function OrbitalMapToImageRequired(ByVal target As Fractal) As Boolean

        If BackgroundVisible <> target.BackgroundVisible Then GoTo RemapRequired
        If Not BackColor.Equals(target.BackColor) Then GoTo RemapRequired

        If Orbital.MapToImageRequired(target.Orbital) Then GoTo RemapRequired

        Return False

RemapRequired:
        Return True
    End Function

#End Region

#Region " Clone "

    ''' <summary>
    ''' Builds a new default Fractal and copies this one into it. This relies on the parameterless
    ''' constructor creating every sub-object that Copy writes into.
    ''' </summary>
    Public Function Clone() As Fractal
        Dim result As New Fractal
        result.Copy(Me)
        Return result
    End Function

#End Region

#Region " Validate Request "

    ''' <summary>
    ''' Throws TaskCancelledException only when the registration is not in order and the product
    ''' trial has expired. A valid registration, or an unexpired trial, lets the call return
    ''' normally.
    ''' </summary>
    Private Sub ValidateRequest()
        Dim registration As New Registration(Encryptor)
        If Not registration.IsRegistrationOk AndAlso registration.ProductTrialExpired Then
            Throw New TaskCancelledException
        End If
    End Sub

#End Region

#Region " Orbits "

    ''' <summary>
    ''' Returns the orbit point for index n, where indexes 1 to OrbitCount count from the start and
    ''' 0 or below count back from the end. Indexes out of range give ComplexZero instead of
    ''' throwing. LSystem fractals always give ComplexZero.
    ''' </summary>
    Public Function OrbitPoint(ByVal n As Integer) As ComplexNumber

        Select Case Type

            Case FractalType.LSystem
                Return ComplexZero

            Case FractalType.Classic

                ' A positive n is used as it stands when it is at most OrbitCount. For example,
                ' with OrbitCount 10, n = 4 reads Orbit(4), and n = 11 gives ComplexZero.
                If n > 0 Then
                    If n > OrbitCount Then
                        n = -1
                    End If
                Else
                    ' A non-positive n is an offset from the last point. With OrbitCount 10, n = 0
                    ' becomes 10 (the last point), n = -3 becomes 7, and n = -10 becomes 0, which
                    ' is out of range and gives ComplexZero.
                    n += OrbitCount
                    If n <= 0 Then
                        n = -1
                    End If
                End If

                ' The value -1 marks an out-of-range index. It can only come from the assignments
                ' above, because a valid n is always at least 1 at this point.
                If n = -1 Then
                    Return ComplexZero
                Else
                    Return Orbit(n).Point
                End If

            ' Orbital fractals use the same range rules as Classic, then shift the index by
            ' OrbitIndex, because their orbit is read as a circular buffer.
            Case FractalType.Orbital
                If n > 0 Then
                    If n > OrbitCount Then
                        n = -1
                    End If
                Else
                    n += OrbitCount
                    If n <= 0 Then
                        n = -1
                    End If
                End If

                If n = -1 Then
                    Return ComplexZero
                Else
                    ' The OrbitIndex offset wraps once. For example, with OrbitCount 8, OrbitIndex
                    ' 5 and n = 6, n becomes 11 and then 3. A single subtraction stays in range
                    ' only when OrbitIndex is at most OrbitCount.
                    n += OrbitIndex
                    If n > OrbitCount Then
                        n -= OrbitCount
                    End If
                    Return Orbit(n).Point
                End If
        End Select

        ' Reached only when Type matches none of the three cases; the function then returns
        ' Nothing for ComplexNumber.
        Return Nothing
    End Function

#End Region

End Class
End Namespace
