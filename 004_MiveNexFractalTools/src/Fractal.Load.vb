' Holds every setting of one fractal document as public fields with defaults: view geometry,
' processing modes, dwell limits, escape and magnitude rules, root and cycle detection, guessing,
' oversampling, image filters, equations, transformations and L-system data. Load restores those
' settings from an XML element. It reads image attributes common to all kinds first, then branches
' on Type to read that kind's attributes and a fixed sequence of child elements, calling Read
' before each child loader. Some children are read only when an attribute loaded earlier in the
' same call asks for them, so attributes must always be read before children. The expression
' operand symbols are created once per instance and grouped into arrays for each expression
' context.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Collections

Imports MiveNex.ImageTools
Imports MiveNex.Geometry
Imports MiveNex.LSystemTools
Imports MiveNex.Utilities

#End Region

Namespace MiveNex.FractalTools
    Partial Public Class Fractal

#Region " Private Member Variables "

        Private m_PropertyEditors As ArrayList = New ArrayList()

#End Region

#Region " Public Member Variables "

        ''' <summary>
        ''' Selects which branch of Load runs, and so which attributes and child elements are read;
        ''' an absent attribute falls back to Classic.
        ''' </summary>
        Public Type As FractalType = FractalType.Classic

        ''' <summary>
        ''' Load assigns the X and Y members of ViewCenter and Pixels one at a time rather than
        ''' replacing the whole value; the LSystem branch sets only Pixels.
        ''' </summary>
        Public ViewCenter As PointR = Default_ViewCenter
        Public ViewAngle As Double = 0.0
        Public PixelSize As Double = Default_PixelSize
        Public Pixels As PointI = Default_Pixels

        ' ProcessingMode
        Public ClassicProcessing As ProcessingMode = ProcessingMode.ActivateControllers
        ''' <summary>
        ''' A mode of None makes the Classic branch of Load skip that mode's child element, so these
        ''' two fields decide whether Classic and OrbitTrap are read at all.
        ''' </summary>
        Public OrbitTrapProcessing As ProcessingMode = ProcessingMode.None

        ' Classic Trap MinMax
        Public ClassicMinDwell As Int16 = 1
        ''' <summary>
        ''' Dwell limits are Int16, so each must lie within -32768..32767; Load passes its fallbacks
        ''' as Int16 through CType to match.
        ''' </summary>
        Public ClassicMaxDwell As Int16 = 100
        ' orbit trap MinMax
        Public OrbitTrapMinDwell As Int16 = 1
        ''' <summary>
        ''' All three orbit trap dwell values default to 1 and are read only in the Classic branch.
        ''' </summary>
        Public OrbitTrapMaxDwell As Int16 = 1
        Public OrbitTrapModDwell As Int16 = 1

        ' magnitude escape
        Public MagnitudeBailout As Double = Default_MagnitudeBailout
        Public MagnitudeEpsilon As Double = Default_MagnitudeEpsilon
        ''' <summary>
        ''' Only the MagnitudeExpression value makes Load expect a MagnitudeInstructions element;
        ''' with any other value, MagnitudeInstructions keeps whatever text it already held.
        ''' </summary>
        Public MagnitudeValueExpression As MagnitudeValueExpressionMap = MagnitudeValueExpressionMap.X2addY2
        Public MagnitudeInstructions As String = Default_MagnitudeInstructions
        Public MagnitudeReferencePoint As MagnitudeReferencePointMap = MagnitudeReferencePointMap.Origin

        ' the angle reference point
        Public AngleReferencePoint As AngleReferencePointMap = AngleReferencePointMap.Origin

        ' other stuff
        Public ApplyCosSmoothingToMagnitude As Boolean = False
        Public SmoothOrbitAngle As Boolean = False

        ''' <summary>
        ''' Root detection settings are loaded only for Classic fractals; other types keep their
        ''' current values.
        ''' </summary>
        Public RootDetectionActive As Boolean = False
        Public RootDetectionEpsilon As Single = Default_RootDetectionEpsilon
        Public RootDetectionThreshold As Single = Default_RootDetectionThreshold
        Public RootDetectionMaxRoots As Int32 = Default_RootDetectionMaxRoots

        ''' <summary>
        ''' Cycle detection is on by default, with factor 0.5 and a limit of 16, and these are also
        ''' read only in the Classic branch.
        ''' </summary>
        Public CycleDetectionActive As Boolean = True
        Public CycleFactor As Single = 0.5F
        Public CycleMax As Int16 = 16

        ''' <summary>
        ''' Guessing defaults to 4x4 boxes with averaging enabled.
        ''' </summary>
        Public SolidGuessing As SolidGuessingMode = SolidGuessingMode.Box4x4
        Public AverageGuessedSamples As Boolean = True

        ''' <summary>
        ''' MinCount, MaxCount and OrbitBufferSize are read only in the Orbital branch.
        ''' </summary>
        Public MinCount As Int16 = 1
        Public MaxCount As Int16 = 1

        Public OrbitBufferSize As Int16 = 8

        ' over sampling stuff
        Public OverSampling As OverSamplingMode = OverSamplingMode.None
        ''' <summary>
        ''' Oversampling and filter settings are read before the type switch, so they apply to every
        ''' fractal type, LSystem included.
        ''' </summary>
        Public AntiAliasingMethod As AntiAliasingFilter.MethodType = AntiAliasingFilter.MethodType.Average4
        Public FilterImage As Boolean = False
        Public FilterWeight As ImageGaussianFilter.WeightType = ImageGaussianFilter.WeightType.Weight5x5
        Public FilterPower As Single = 1.0F

        ' image layer stuff
        Public BackgroundVisible As Boolean = False
        ''' <summary>
        ''' Colors are held as ImageRGB values parsed from hex strings; Load reads the attribute as
        ''' a string, falling back to the same default string, and parses it through FromHexString.
        ''' </summary>
        Public BackColor As ImageRGB = ImageRGB.FromHexString(Default_BackColor)

        ' image border stuff
        Public BorderWidth As Integer = 3
        Public BorderColor As ImageRGB = ImageRGB.FromHexString(Default_BorderColor)
        Public StripBorder As Boolean = False

        ' emboss stuff
        Public EmbossImage As Boolean = False
        Public EmbossMonochrome As Boolean = False
        Public EmbossGrayscale As ImageRGB.GrayscaleMethod = ImageRGB.GrayscaleMethod.Luminance
        Public EmbossDirection As ImageEmbossingFilter.DirectionType = ImageEmbossingFilter.DirectionType.SouthWest
        Public EmbossWeight As ImageEmbossingFilter.WeightType = ImageEmbossingFilter.WeightType.Normal
        Public EmbossPower As Single = 1.0F
        Public EmbossColor As ImageRGB = ImageRGB.FromHexString(Default_EmbossColor)

        ' fractal info text
        Public FractalNotes As String = ""
        ''' <summary>
        ''' Loaded as the final child in both the Classic and Orbital branches.
        ''' </summary>
        Public TriangleMetricSet As New TriangleMetricSet

        ''' <summary>
        ''' Each equation and transformation object starts from entry 0 of its built-in list; Load
        ''' then fills these existing instances through their own Load methods rather than creating
        ''' new ones.
        ''' </summary>
        Public OrbitTransformation As New TransformationArray _
            (Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations(0))
        Public FractalEquation As New FractalEquation _
            (FractalEquationArray.BuiltInEquations(0))
        Public OrbitVariation As New TransformationArray _
            (Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations(0))
        Public TransformationArray As New TransformationArray _
            (Transformation.TransformationType.Basic, TransformationArray.BuiltInTransformations(0))

        ''' <summary>
        ''' The two alternate value infos differ only in the flag passed to their constructors and
        ''' are loaded from two consecutive child elements.
        ''' </summary>
        Public Alternate1 As AlternateValueInfo = New AlternateValueInfo(True)
        Public Alternate2 As AlternateValueInfo = New AlternateValueInfo(False)

        ''' <summary>
        ''' Classic and OrbitTrap objects always exist, but Load fills them only when the matching
        ''' processing mode is not None, so otherwise they keep their previous contents.
        ''' </summary>
        Public Classic As Classic = New Classic()
        Public OrbitTrap As OrbitTrap = New OrbitTrap()
        Public OrbitalEquation As OrbitalEquation = _
            New OrbitalEquation(OrbitalEquationArray.BuiltInEquations(0))
        Public Orbital As Orbital = New Orbital()

        ' LSystem
        Public LSystemProperties As LSystemProperties = New LSystemProperties()
        ''' <summary>
        ''' Seeded from the first built-in L-system and replaced in place by the LSystem branch of
        ''' Load.
        ''' </summary>
        Public LSystem As LSystemTools.LSystem = _
                          New LSystemTools.LSystem(LSystemTools.LSystemArray.BuiltInLSystems(0))


#Region " Old Additions 2002 "

        ' properties
        Public SamplesOk As Boolean = False
        ''' <summary>
        ''' Load does not set these counters; they keep whatever values other code gives them.
        ''' </summary>
        Public IsPartialFractal As Boolean = False
        Public OrbitCount As Int32 = 0
        Public OrbitIndex As Int32 = 0
        Public TrappedCount As Int32 = 0

#End Region

#Region " Math Expression "

        Friend GlobalSymbolTable As ComplexExpr.ComplexSymbolTable = _
                                                 New ComplexExpr.ComplexSymbolTable()

#End Region

#End Region

#Region "Private Member Variables"

        Private m_Info As Text.StringBuilder = New Text.StringBuilder()

#End Region

#Region " Expression Operands "

        ''' <summary>
        ''' One symbol object per operand name is created per instance; every symbol is created with
        ''' True as its second argument except attractorIndex and magnitude.
        ''' </summary>
        Friend OperandDwell As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("dwell", True)
        Friend OperandPixel As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("pixel", True)
        Friend OperandZ As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("z", True)
        Friend OperandC As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("c", True)
        Friend OperandZprev1 As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("zprev1", True)
        Friend OperandZprev2 As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("zprev2", True)
        Friend OperandAttractorIndex As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("attractorIndex", False)
        Friend OperandSmoothingFactor As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("smoothingFactor", True)
        Friend OperandIsPointInSet As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("isPointInSet", True)
        Private m_MagnitudeOperand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("magnitude", False)

        ''' <summary>
        ''' Instance field initializers run in declaration order, so the operands must be declared
        ''' above these arrays; moving an array above a symbol would store Nothing in its slot.
        ''' </summary>
        Friend FractalEquationOperands As ComplexExpr.ComplexSymbol() = New ComplexExpr.ComplexSymbol() _
            {OperandDwell, OperandPixel, OperandZ, OperandC, OperandZprev1, OperandZprev2}
        ''' <summary>
        ''' Alternate value expressions get the six equation operands plus smoothingFactor and
        ''' isPointInSet.
        ''' </summary>
        Friend AlternateValueOperands As ComplexExpr.ComplexSymbol() = New ComplexExpr.ComplexSymbol() _
            {OperandDwell, OperandPixel, OperandZ, OperandC, OperandZprev1, OperandZprev2, _
             OperandSmoothingFactor, OperandIsPointInSet}
        ''' <summary>
        ''' Orbital equations see only z, its two previous values and attractorIndex, with no access
        ''' to dwell, pixel or c.
        ''' </summary>
        Private m_OrbitalEquationOperands As ComplexExpr.ComplexSymbol() = New ComplexExpr.ComplexSymbol() _
            {OperandZ, OperandZprev1, OperandZprev2, OperandAttractorIndex}
        ''' <summary>
        ''' Magnitude expressions put the magnitude symbol first, followed by the six fractal
        ''' equation operands.
        ''' </summary>
        Friend m_MagnitudeOperands As ComplexExpr.ComplexSymbol() = New ComplexExpr.ComplexSymbol() _
            {m_MagnitudeOperand, OperandDwell, OperandPixel, OperandZ, OperandC, OperandZprev1, OperandZprev2}

        Private m_MagnitudeComplexExpr As ComplexExpr = New ComplexExpr()

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Delegates to the path constructor with an empty path, so both constructors share the
        ''' same initialization.
        ''' </summary>
        Public Sub New()
            Me.New("")
        End Sub

        ''' <summary>
        ''' Field initializers run after MyBase.New and before Initialize, so Initialize sees every
        ''' default declared above.
        ''' </summary>
        Public Sub New(ByVal path As String)
            MyBase.New()
            Initialize(path)
        End Sub

#End Region

#Region " Load "

        ''' <summary>
        ''' Expects the reader on the fractal element itself; attributes come from that element,
        ''' each child is reached by a Read, and a final Read moves past the last child.
        ''' </summary>
        Public Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
            ' Abort the load if the node is invalid
            If Not xtr.IsElement(ElementName) Then
                ' Any other element name stops the load at once, before any field is changed.
                Throw New Exception("bad file format")
            End If

            ' Load the node attributes.
            Type = CType(xtr.LoadAttribute("Type", GetType(FractalType), FractalType.Classic), FractalType)

            ' Image post-processing attributes are loaded for every type before the branch on
            ' Type.
            OverSampling = CType(xtr.LoadAttribute("OverSampling", GetType(OverSamplingMode), OverSamplingMode.None), OverSamplingMode)
            AntiAliasingMethod = CType(xtr.LoadAttribute("AntiAliasingMethod", GetType(AntiAliasingFilter.MethodType), AntiAliasingFilter.MethodType.Average4), AntiAliasingFilter.MethodType)
            FilterImage = xtr.LoadAttribute("FilterImage", False)
            FilterWeight = CType(xtr.LoadAttribute("FilterWeight", GetType(ImageGaussianFilter.WeightType), ImageGaussianFilter.WeightType.Weight5x5), ImageGaussianFilter.WeightType)
            FilterPower = xtr.LoadAttribute("FilterPower", 1.0F)

            BackgroundVisible = xtr.LoadAttribute("BackgroundVisible", False)
            ' A missing attribute yields the default hex string, which FromHexString then parses.
            BackColor = ImageRGB.FromHexString(xtr.LoadAttribute("BackColor", Default_BackColor))

            BorderWidth = xtr.LoadAttribute("BorderWidth", 3)
            BorderColor = ImageRGB.FromHexString(xtr.LoadAttribute("BorderColor", Default_BorderColor))
            StripBorder = xtr.LoadAttribute("StripBorder", False)

            EmbossImage = xtr.LoadAttribute("EmbossImage", False)
            EmbossMonochrome = xtr.LoadAttribute("EmbossMonochrome", False)
            EmbossGrayscale = CType(xtr.LoadAttribute("EmbossGrayscale", GetType(ImageRGB.GrayscaleMethod), ImageRGB.GrayscaleMethod.Luminance), ImageRGB.GrayscaleMethod)
            EmbossDirection = CType(xtr.LoadAttribute("EmbossDirection", GetType(ImageEmbossingFilter.DirectionType), ImageEmbossingFilter.DirectionType.SouthWest), ImageEmbossingFilter.DirectionType)
            EmbossWeight = CType(xtr.LoadAttribute("EmbossWeight", GetType(ImageEmbossingFilter.WeightType), ImageEmbossingFilter.WeightType.Normal), ImageEmbossingFilter.WeightType)
            EmbossPower = xtr.LoadAttribute("EmbossPower", 1.0F)
            EmbossColor = ImageRGB.FromHexString(xtr.LoadAttribute("EmbossColor", Default_EmbossColor))

            ' Load specific fractal information.
            Select Case Type
                Case FractalType.Classic
                    ' Classic loader
                    ViewCenter.X = xtr.LoadAttribute("ViewCenter.X", Default_ViewCenter.X)
                    ViewCenter.Y = xtr.LoadAttribute("ViewCenter.Y", Default_ViewCenter.Y)
                    ViewAngle = xtr.LoadAttribute("ViewAngle", 0.0)
                    PixelSize = xtr.LoadAttribute("PixelSize", Default_PixelSize)
                    Pixels.X = xtr.LoadAttribute("Pixels.X", Default_Pixels.X)
                    Pixels.Y = xtr.LoadAttribute("Pixels.Y", Default_Pixels.Y)

                    'Processing modes
                    ClassicProcessing = CType(xtr.LoadAttribute("ClassicProcessing", GetType(ProcessingMode), ProcessingMode.ActivateControllers), ProcessingMode)
                    OrbitTrapProcessing = CType(xtr.LoadAttribute("OrbitTrapProcessing", GetType(ProcessingMode), ProcessingMode.None), ProcessingMode)

                    'Classic Min and Max Count
                    ClassicMinDwell = xtr.LoadAttribute("ClassicMinDwell", CType(1, Int16))
                    ClassicMaxDwell = xtr.LoadAttribute("ClassicMaxDwell", CType(100, Int16))
                    'Orbit Trap Min and Max Count
                    OrbitTrapMinDwell = xtr.LoadAttribute("OrbitTrapMinDwell", CType(1, Int16))
                    OrbitTrapMaxDwell = xtr.LoadAttribute("OrbitTrapMaxDwell", CType(1, Int16))
                    OrbitTrapModDwell = xtr.LoadAttribute("OrbitTrapModDwell", CType(1, Int16))

                    'Magnitude
                    MagnitudeBailout = xtr.LoadAttribute("MagnitudeBailout", Default_MagnitudeBailout)
                    MagnitudeEpsilon = xtr.LoadAttribute("MagnitudeEpsilon", Default_MagnitudeEpsilon)
                    MagnitudeValueExpression = CType(xtr.LoadAttribute("MagnitudeValueExpression", GetType(MagnitudeValueExpressionMap), MagnitudeValueExpressionMap.X2addY2), MagnitudeValueExpressionMap)
                    MagnitudeReferencePoint = CType(xtr.LoadAttribute("MagnitudeReferencePoint", GetType(MagnitudeReferencePointMap), MagnitudeReferencePointMap.Origin), MagnitudeReferencePointMap)

                    AngleReferencePoint = CType(xtr.LoadAttribute("AngleReferencePoint", GetType(AngleReferencePointMap), AngleReferencePointMap.Origin), AngleReferencePointMap)

                    ApplyCosSmoothingToMagnitude = xtr.LoadAttribute("ApplyCosSmoothingToMagnitude", False)
                    SmoothOrbitAngle = xtr.LoadAttribute("SmoothOrbitAngle", False)

                    ' root and cycle detection
                    RootDetectionActive = xtr.LoadAttribute("RootDetectionActive", False)
                    RootDetectionEpsilon = xtr.LoadAttribute("RootDetectionEpsilon", Default_RootDetectionEpsilon)
                    RootDetectionThreshold = xtr.LoadAttribute("RootDetectionThreshold", Default_RootDetectionThreshold)
                    RootDetectionMaxRoots = xtr.LoadAttribute("RootDetectionMaxRoots", Default_RootDetectionMaxRoots)

                    CycleDetectionActive = xtr.LoadAttribute("CycleDetectionActive", True)
                    CycleFactor = xtr.LoadAttribute("CycleFactor", 0.5F)
                    CycleMax = xtr.LoadAttribute("CycleMax", CType(16, Int16))

                    ' guessing
                    SolidGuessing = CType(xtr.LoadAttribute("SolidGuessing", GetType(SolidGuessingMode), SolidGuessingMode.Box4x4), SolidGuessingMode)
                    AverageGuessedSamples = xtr.LoadAttribute("AverageGuessedSamples", True)

                    ' Load the notes
                    xtr.Read()
                    LoadNotes(xtr)

                    'Read in the fractal equation
                    xtr.Read()
                    FractalEquation.Load(xtr, True)

                    'Read in the orbit variation
                    xtr.Read()
                    OrbitVariation.Load(xtr, True)

                    'Read in the transformation array
                    xtr.Read()
                    TransformationArray.Load(xtr, True)

                    'Read in the Alternate Value listing
                    xtr.Read()
                    Alternate1.Load(xtr)
                    xtr.Read()
                    Alternate2.Load(xtr)

                    'Read in the Magnitude Instructions
                    If MagnitudeValueExpression = MagnitudeValueExpressionMap.MagnitudeExpression Then
                        xtr.Read()
                        If xtr.IsElement("MagnitudeInstructions") Then
                            MagnitudeInstructions = xtr.LoadCDATA()
                        Else
                            Throw New Exception("bad file format")
                        End If
                    End If

                    'Read in the classic stuff
                    If ClassicProcessing <> ProcessingMode.None Then
                        xtr.Read()
                        Classic.Load(xtr)
                    End If

                    'Read in the orbit stuff
                    If OrbitTrapProcessing <> ProcessingMode.None Then
                        xtr.Read()
                        OrbitTrap.Load(xtr)
                    End If

                    'Read in the orbit Transformations
                    xtr.Read()
                    OrbitTransformation.Load(xtr, True)

                    'Read in the triangle metric set
                    xtr.Read()
                    TriangleMetricSet.Load(xtr)
                ' The Orbital branch reads the same view attributes as Classic plus its count and
                ' buffer settings, then exactly five children: notes, orbital equation, orbital
                ' settings, orbit transformations and triangle metric set.
                Case FractalType.Orbital

                    ' Orbital loader
                    ViewCenter.X = xtr.LoadAttribute("ViewCenter.X", Default_ViewCenter.X)
                    ViewCenter.Y = xtr.LoadAttribute("ViewCenter.Y", Default_ViewCenter.Y)
                    ViewAngle = xtr.LoadAttribute("ViewAngle", 0.0)
                    PixelSize = xtr.LoadAttribute("PixelSize", Default_PixelSize)
                    Pixels.X = xtr.LoadAttribute("Pixels.X", Default_Pixels.X)
                    Pixels.Y = xtr.LoadAttribute("Pixels.Y", Default_Pixels.Y)
                    MinCount = xtr.LoadAttribute("MinCount", CType(1, Int16))
                    MaxCount = xtr.LoadAttribute("MaxCount", CType(1, Int16))
                    OrbitBufferSize = xtr.LoadAttribute("OrbitBufferSize", CType(8, Int16))

                    ' Load the notes
                    xtr.Read()
                    LoadNotes(xtr)

                    'Read in the orbital equation
                    xtr.Read()
                    OrbitalEquation.Load(xtr, True)

                    'Read in the orbital stuff
                    xtr.Read()
                    Orbital.Load(xtr)

                    'Read in the orbit Transformations
                    xtr.Read()
                    OrbitTransformation.Load(xtr, True)

                    'Read in the triangle metric set
                    xtr.Read()
                    TriangleMetricSet.Load(xtr)

                ' The LSystem branch reads only pixel dimensions, leaving view center, angle and
                ' pixel size as they were, then three children: notes, properties and the L-system
                ' itself.
                Case FractalType.LSystem

                    ' LSystem Loader
                    Pixels.X = xtr.LoadAttribute("Pixels.X", Default_Pixels.X)
                    Pixels.Y = xtr.LoadAttribute("Pixels.Y", Default_Pixels.Y)

                    ' Load the notes
                    xtr.Read()
                    LoadNotes(xtr)

                    'Read in the Fractal Properties
                    xtr.Read()
                    LSystemProperties.Load(xtr)

                    'Read in the LSystem
                    xtr.Read()
                    LSystem.Load(xtr)


            End Select

            ' Runs for every type; a Type matching no Case reads no children, so this Read follows
            ' the common attributes directly.
            xtr.Read()

        End Sub

#End Region

    End Class 'Fractal
End Namespace 'FractalTools
