' Turns each sample point of a rendered fractal into an RGB color and an opacity by running a
' compiled color expression script. Solidify must run first: it binds the Fractal and caches its
' Classic and OrbitTrap parts, which CompileInstructions and Evaluate both read.
' CompileInstructions builds the literals and the property symbols, calls InitializeOperands to
' create one "Sample." symbol per enum member plus any symbols the script's properties define,
' compiles the macros section, and then compiles the script against a local symbol table.
' LookupOperand and CompressOperands work on that operand array, and Evaluate then fills the
' surviving operands from a SamplePoint for each pixel. Evaluate runs the color section and clamps
' its four outputs into a color and an opacity.
Imports MiveNex.ImageTools
Imports MiveNex.FractalTools.CompilerTools
Imports MiveNex.FractalTools.ComplexExpr
Imports MiveNex.FractalTools.ProcessingInstructions
Imports MiveNex.Utilities.CommonTools

Namespace MiveNex.FractalTools

    Public Class OrbitTrapControllerEx

        ''' <summary>
        ''' The ordinal of each member is its operand's ExternalId, and InitializeOperands casts
        ''' index i of SamplePointValueDescriptors to this enum, so members and descriptor strings
        ''' must stay in the same order.
        ''' </summary>
        Enum SamplePointValue
            TrapValue
            TrapAngle
            TrapAngleBounce
            TrapAngleCos
            TrapAngleRaw
            TrapDwell
            TrapDwellRaw
            TrapIndex
            TrapIndexRaw
            TrapDelta
            TrapDeltaRaw
            TrapCount
            TrapCountRaw
            TrapId
            Dwell
            DwellRaw
            Angle
            AngleBounce
            AngleCos
            AngleRaw
            Magnitude
            RootIndex
            RootIndexRaw
            SmoothingFactor
            Alternate1Value
            Alternate1ValueRaw
            Alternate1Angle
            Alternate1AngleBounce
            Alternate1AngleCos
            Alternate1AngleRaw
            Alternate1Index
            Alternate1IndexRaw
        End Enum

        ''' <summary>
        ''' The Static array is built once and the same instance is returned on every call, so its
        ''' length also fixes the count of built-in sample operands.
        ''' </summary>
        Public Shared Function SamplePointValueDescriptors() As String()
            Static descriptors() As String = { _
                "Trap Value", _
                "Trap Angle", _
                "Trap Angle (Bounce)", _
                "Trap Angle (Cos)", _
                "Trap Angle (Raw)", _
                "Trap Dwell", _
                "Trap Dwell (Raw)", _
                "Trap Index", _
                "Trap Index (Raw)", _
                "Trap Delta", _
                "Trap Delta (Raw)", _
                "Trap Count", _
                "Trap Count (Raw)", _
                "Trap Id", _
                "Dwell", _
                "Dwell (Raw)", _
                "Angle", _
                "Angle (Bounce)", _
                "Angle (Cos)", _
                "Angle (Raw)", _
                "Magnitude", _
                "Root Index", _
                "Root Index (Raw)", _
                "Smoothing Factor", _
                "Alternate 1 Value", _
                "Alternate 1 Value (Raw)", _
                "Alternate 1 Angle", _
                "Alternate 1 Angle (Bounce)", _
                "Alternate 1 Angle (Cos)", _
                "Alternate 1 Angle (Raw)", _
                "Alternate 1 Index", _
                "Alternate 1 Index (Raw)" _
            }

            Return descriptors
        End Function

        ''' <summary>
        ''' This has to run before CompileInstructions or Evaluate, because both dereference
        ''' m_Fractal, m_Classic and m_OrbitTrap.
        ''' </summary>
        Sub Solidify(ByVal f As Fractal)
            m_Fractal = f
            m_Classic = m_Fractal.Classic
            m_OrbitTrap = m_Fractal.OrbitTrap
        End Sub

        Function CreateInstructions(ByVal owner As IProcessingInstructionsOwner) As ProcessingInstructions
            ' m_PrimarySectionIndex selects the "color:" section in m_Section.
            Return New ProcessingInstructions(owner, m_Section, m_PrimarySectionIndex)
        End Function

        Function CompileInstructions( _
            ByVal Instructions As ProcessingInstructions, _
            Optional ByVal GradientArray As GradientArray = Nothing, _
            Optional ByVal TextureArray As TextureArray = Nothing, _
            Optional ByVal ControllerArray As OrbitTrapControllerArray = Nothing _
        ) As Boolean

            ' Returns False when section update fails, when the properties fail to solidify, or
            ' when the compiled macros are invalid, and returns the result of Instructions.Compile
            ' otherwise.
            Instructions.Solidify(m_Fractal)
            If Not Instructions.UpdateSections(Instructions.Owner) Then Return False
            ' The default literals are cloned so that adding ViewportMagnification does not grow
            ' the shared default list on every compile.
            Dim literalArray As ArrayList = CType(DefaultLiteralArray().Clone(), ArrayList)
            literalArray.Add(CreateLiteral("ViewportMagnification", m_Fractal.ViewportMagnification))
            Dim propertySymbols As New ArrayList()
            If Instructions.Properties.Solidify(literalArray, propertySymbols) Then
                ' The color, pixel and CompositeHeight symbols are cleared before a new compile,
                ' so they carry no state from an earlier script.
                ComplexSymbol.ClearSymbols(m_Operands)
                InitializeOperands(Instructions)
                Dim macros As ComplexExprMacros = _
                        m_Section(m_MacrosSectionIndex).CompileMacros(literalArray, Proxies(propertySymbols))

                If macros.IsValid Then
                    ' Symbols are added in this order: literals first, then sample operands, then
                    ' color, pixel and CompositeHeight.
                    Dim localSymbolTable As New ComplexSymbolTable()
                    localSymbolTable.Add(literalArray)
                    localSymbolTable.Add(m_SamplePointValueOperands)
                    localSymbolTable.Add(m_Operands)
                    ' Special objects are reset only when both a gradient array and a texture
                    ' array are supplied, and either one alone is ignored.
                    If Not (GradientArray Is Nothing) AndAlso Not (TextureArray Is Nothing) Then
                        Instructions.ResetSpecialObjects( _
                            Nothing, _
                            m_Fractal.Controller, _
                            GradientArray, _
                            TextureArray, _
                            Nothing, _
                            Nothing, _
                            Nothing _
                        )
                    End If

                    If ControllerArray IsNot Nothing Then
                        Instructions.ResetControllers(ControllerArray)
                    End If
                    Return Instructions.Compile( _
                        m_Fractal.GlobalSymbolTable, _
                        localSymbolTable, _
                        Proxies(propertySymbols), _
                        macros _
                    )
                End If
            End If

            Return False

        End Function

        ''' <summary>
        ''' Rebuilds the operand array each time a script is compiled. The built-ins come first,
        ''' named for example "Sample.TrapAngle" with ExternalId 1, and the operands defined by
        ''' properties follow them. Every operand starts with ExternalReferenceCount 1, which is the
        ''' baseline that CompressOperands compares against.
        ''' </summary>
        Private Sub InitializeOperands(ByVal Instructions As ProcessingInstructions)
            Dim count As Integer = SamplePointValueDescriptors.Length
            m_SamplePointValueCount = count + Instructions.Properties.SamplePointValueCount
            ReDim m_SamplePointValueOperands(0 To m_SamplePointValueCount - 1)

            For i As Integer = 0 To count - 1
                Dim value As SamplePointValue = CType(i, SamplePointValue)
                m_SamplePointValueOperands(i) = CreateComplexSymbol("Sample." + value.ToString(), True)
                With m_SamplePointValueOperands(i)
                    .ExternalId = CInt(value)
                    .ExternalReferenceCount = 1
                End With
            Next

            ' A property-defined operand takes its ExternalId from the real part of the option's
            ' current value, so it reuses one of the enum's computations in Evaluate under a name
            ' of its own.
            For i As Integer = 0 To Instructions.Properties.SamplePointValueCount - 1
                Dim spec As ProcessingInstructionsProperties.OptionSpec = Instructions.Properties.SamplePointValue(i)
                m_SamplePointValueOperands(count + i) = CreateComplexSymbol(spec.Name, True)
                With m_SamplePointValueOperands(count + i)
                    .ExternalId = CInt(spec.CurrentValue.R)
                    .ExternalReferenceCount = 1
                End With
            Next
        End Sub

        ''' <summary>
        ''' A linear, name-matched search. Each hit raises ExternalReferenceCount above its initial
        ''' 1, which keeps that operand alive through CompressOperands. Returns Nothing when no name
        ''' matches.
        ''' </summary>
        Public Function LookupOperand(ByVal name As String) As ComplexSymbol
            For i As Integer = 0 To m_SamplePointValueCount - 1
                Dim operand As ComplexSymbol = m_SamplePointValueOperands(i)
                If StringMatch(name, operand.Name) Then
                    operand.ExternalReferenceCount = operand.ExternalReferenceCount + 1
                    Return operand
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Keeps an operand that is either referenced and present in the compiled instructions, or
        ''' looked up externally at least once. The empty Then branch falls through to the keep
        ''' step. Any other operand is dropped, so Evaluate later computes only the values that are
        ''' actually used.
        ''' </summary>
        Sub CompressOperands(ByVal Instructions As ProcessingInstructions)
            Dim operands(0 To m_SamplePointValueCount - 1) As ComplexSymbol
            Dim count As Integer = 0
            For i As Integer = 0 To m_SamplePointValueCount - 1
                Dim symbol As ComplexSymbol = m_SamplePointValueOperands(i)
                If symbol.ReferenceCount <> 0 AndAlso Instructions.IsSymbolPresent(symbol) Then
                ElseIf symbol.ExternalReferenceCount > 1 Then
                Else
                    Continue For
                End If

                operands(count) = m_SamplePointValueOperands(i)
                count = count + 1
            Next

            ' With no operands kept, count is 0 and the bounds 0 To -1 give an empty array, so
            ' Evaluate's loop does not run.
            ReDim Preserve operands(0 To count - 1)
            m_SamplePointValueOperands = operands
            m_SamplePointValueCount = count
        End Sub

        ''' <summary>
        ''' For each kept operand, picks a computation by ExternalId and stores the result in the
        ''' operand's real part. It then runs the color expression and reads elements 0 to 3 of
        ''' m_Color as red, green, blue and opacity, each clamped to the range 0 to 1. The result is
        ''' always True.
        ''' </summary>
        Function Evaluate( _
            ByRef p As SamplePoint, _
            ByRef sampleRGB As ImageRGB, _
            ByRef opacity As Single _
        ) As Boolean

            Dim index As Integer
            Dim redFactor As Double
            Dim greenFactor As Double
            Dim blueFactor As Double

            For index = 0 To m_SamplePointValueCount - 1

                Dim Value As Double
                Select Case m_SamplePointValueOperands(index).ExternalId

                Case SamplePointValue.TrapValue
                    Value = p.TrapValue
                Case SamplePointValue.TrapAngle
                    ' After scaling, a negative angle is shifted up by 1, so angles of opposite
                    ' sign wrap around rather than mirror.
                    Value = p.TrapAngle * 1.5259254737998596E-05
                    If Value < 0 Then
                        Value = Value + 1
                    End If
                Case SamplePointValue.TrapAngleBounce
                    ' The bounce variant doubles the scaled angle and then takes its absolute
                    ' value, so two angles of equal size but opposite sign give the same value.
                    Value = 2 * p.TrapAngle * 1.5259254737998596E-05
                    If Value < 0 Then
                        Value = -Value
                    End If
                Case SamplePointValue.TrapAngleCos
                    ' The raw angle times PI/32767 gives radians, and 0.5 - cos/2 maps them
                    ' smoothly: angle 0 gives cos 1 and so 0, while angle 32767 gives cos(PI) = -1
                    ' and so 1.
                    Value = Math.Cos(p.TrapAngle * (Math.PI / 32767))
                    Value = 0.5 - Value / 2
                Case SamplePointValue.TrapAngleRaw
                    Value = p.TrapAngle * (Math.PI / 32767)

                Case SamplePointValue.TrapDelta
                    ' When the image is computed on the fly, normalization comes straight from
                    ' OrbitTrap for this point. Otherwise the prebuilt normalizer's Index is used.
                    If m_Fractal.ComputeOrbitTrapImageOnTheFly Then
                        Value = m_OrbitTrap.NormalizedTrapDelta(p)
                    Else
                        Value = m_OrbitTrap.TrapDeltaNormalizer.Index(p)
                    End If
                Case SamplePointValue.TrapDeltaRaw
                    Value = p.TrapDelta

                Case SamplePointValue.TrapCount
                    If m_Fractal.ComputeOrbitTrapImageOnTheFly Then
                        Value = m_OrbitTrap.NormalizedTrapCount(p)
                    Else
                        Value = m_OrbitTrap.TrapCountNormalizer.Index(p)
                    End If
                Case SamplePointValue.TrapCountRaw
                    Value = p.TrapCount

                Case SamplePointValue.TrapIndex
                    If m_Fractal.ComputeOrbitTrapImageOnTheFly Then
                        Value = m_OrbitTrap.NormalizedTrapIndex(p)
                    Else
                        Value = m_OrbitTrap.TrapIndexNormalizer.Index(p)
                    End If
                Case SamplePointValue.TrapIndexRaw
                    Value = p.TrapIndex

                Case SamplePointValue.TrapDwell
                    ' The +1 keeps the denominator nonzero when the minimum equals the maximum.
                    ' For example, with OTMinDwell 0, OTMaxDwell 99 and TrapDwell 50, the value is
                    ' 50 / 100 = 0.5.
                    Value = (p.TrapDwell - m_Fractal.OTMinDwell) / (m_Fractal.OTMaxDwell - m_Fractal.OTMinDwell + 1)
                Case SamplePointValue.TrapDwellRaw
                    Value = p.TrapDwell

                Case SamplePointValue.TrapId
                    Value = p.TrapId

                Case SamplePointValue.Dwell
                    ' The +2 leaves room for dwells one past MaxDwell. For example, with MinDwell
                    ' 0 and MaxDwell 98, dwell 99 gives 99 / 100 = 0.99, which stays below 1.
                    Value = (p.Dwell - m_Fractal.MinDwell) / (m_Fractal.MaxDwell - m_Fractal.MinDwell + 2)
                Case SamplePointValue.DwellRaw
                    Value = p.Dwell

                Case SamplePointValue.Angle
                    Value = p.Angle * 1.5259254737998596E-05
                    If Value < 0 Then
                        Value = Value + 1
                    End If
                Case SamplePointValue.AngleBounce
                    Value = 2 * p.Angle * 1.5259254737998596E-05
                    If Value < 0 Then
                        Value = -Value
                    End If
                Case SamplePointValue.AngleCos
                    Value = Math.Cos(p.Angle * (Math.PI / 32767))
                    Value = 0.5 - Value / 2
                Case SamplePointValue.AngleRaw
                    Value = p.Angle * (Math.PI / 32767)

                Case SamplePointValue.Magnitude
                    ' In on-the-fly mode, Magnitude and every Alternate1, RootIndex and
                    ' SmoothingFactor value is forced to 0 instead of being read.
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = m_Classic.NormalizedMagnitude(p)
                    End If

                Case SamplePointValue.Alternate1Value
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = m_Fractal.Alternate1.ValueNormalizer.Value(p)
                    End If
                Case SamplePointValue.Alternate1ValueRaw
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = p.Alternate1Value
                    End If
                Case SamplePointValue.Alternate1Angle
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = p.Alternate1Angle * 1.5259254737998596E-05
                        If Value < 0 Then
                            Value = Value + 1
                        End If
                    End If
                Case SamplePointValue.Alternate1AngleBounce
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = 2 * p.Alternate1Angle * 1.5259254737998596E-05
                        If Value < 0 Then
                            Value = -Value
                        End If
                    End If
                Case SamplePointValue.Alternate1AngleCos
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = Math.Cos(p.Alternate1Angle * (Math.PI / 32767))
                        Value = 0.5 - Value / 2
                    End If
                Case SamplePointValue.Alternate1AngleRaw
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = p.Alternate1Angle * (Math.PI / 32767)
                    End If
                Case SamplePointValue.Alternate1Index
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = m_Fractal.Alternate1.IndexNormalizer.Index(p)
                    End If
                Case SamplePointValue.Alternate1IndexRaw
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = p.Alternate1Index
                    End If

                Case SamplePointValue.RootIndex
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        ' The shift by one maps a root index of -1 to 0. For example, with
                        ' RootCount 3, index 0 gives 1/4 = 0.25 and index 2 gives 3/4 = 0.75.
                        Value = CDbl(m_Fractal.RootIndex(p) + 1) / CDbl(m_Fractal.RootCount + 1)
                    End If

                Case SamplePointValue.RootIndexRaw
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    Else
                        Value = m_Fractal.RootIndex(p)
                    End If

                Case SamplePointValue.SmoothingFactor
                    If (m_Fractal.ComputeOrbitTrapImageOnTheFly) Then
                        Value = 0
                    ElseIf p.Dwell > m_Fractal.MaxDwell Then
                        Value = 0
                    Else
                        Value = p.Magnitude
                    End If

                End Select

                ' The compiled expression reads each sample operand through its Data, so only the
                ' real part carries the value.
                m_SamplePointValueOperands(index).Data.R = Value
            Next

            ' The current pixel is copied only when the script references pixel, which skips the
            ' work for every other script.
            If m_Pixel.ReferenceCount <> 0 Then
                m_Pixel.Data = m_Fractal.CurrentPixel
            End If

            ' The color section writes into m_Color, whose array elements 0, 1, 2 and 3 are read
            ' below as red, green, blue and opacity.
            ColorProcessingSection.ComplexExpr.Evaluate()
            opacity = CSng(m_Color.ArrayData(3).R)
            If opacity < 0 Then
                opacity = 0
            End If

            If opacity > 1.0 Then
                opacity = 1.0
            End If

            redFactor = m_Color.ArrayData(0).R
            greenFactor = m_Color.ArrayData(1).R
            blueFactor = m_Color.ArrayData(2).R

            If redFactor < 0 Then redFactor = 0
            If redFactor > 1 Then redFactor = 1

            If greenFactor < 0 Then greenFactor = 0
            If greenFactor > 1 Then greenFactor = 1

            If blueFactor < 0 Then blueFactor = 0
            If blueFactor > 1 Then blueFactor = 1

            ' Math.Round uses round-half-to-even, so a factor of 0.5 gives 127.5, which rounds to
            ' 128. Clamping beforehand keeps CByte within 0 to 255.
            sampleRGB.Red = CByte(Math.Round(redFactor * 255))
            sampleRGB.Green = CByte(Math.Round(greenFactor * 255))
            sampleRGB.Blue = CByte(Math.Round(blueFactor * 255))

            Return True
        End Function

        ''' <summary>
        ''' Both expression sections share this instance, so the global and color code work on the
        ''' same resources.
        ''' </summary>
        Public SharedResources As New SharedResources(False)

        Public CommentProcessingSection As New ProcessingSection("comment:")
        Public MacrosProcessingSection As New ProcessingSection("macros:")
        Public GlobalProcessingSection As New ProcessingSection("global:", New ComplexExpr(SharedResources))
        Public ColorProcessingSection As New ProcessingSection("color:", New ComplexExpr(SharedResources))
        Public PropertiesProcessingSection As New ProcessingSection("properties:")

        ''' <summary>
        ''' Fields initialize in declaration order, so the section fields above already exist here.
        ''' The positions must match m_MacrosSectionIndex (1) and m_PrimarySectionIndex (3).
        ''' </summary>
        Private m_Section() As ProcessingSection = { _
                CommentProcessingSection, _
                MacrosProcessingSection, _
                GlobalProcessingSection, _
                ColorProcessingSection, _
                PropertiesProcessingSection _
        }

        Private m_PrimarySectionIndex As Integer = 3
        Private m_MacrosSectionIndex As Integer = 1

        Dim m_Color As ComplexSymbol = CreateComplexSymbol("Color color", False)
        Dim m_Pixel As ComplexSymbol = CreateComplexSymbol("pixel", True)

        Public CompositeHeight As ComplexSymbol = CreateComplexSymbol("CompositeHeight", False)
        ''' <summary>
        ''' This depends on m_Color, m_Pixel and CompositeHeight being declared above it, and
        ''' CompileInstructions adds these three to every local symbol table.
        ''' </summary>
        Private m_Operands() As ComplexSymbol = {m_Color, m_Pixel, CompositeHeight}

        ''' <summary>
        ''' InitializeOperands rebuilds this array and CompressOperands shrinks it.
        ''' m_SamplePointValueCount is its live length, which LookupOperand and Evaluate loop over.
        ''' </summary>
        Private m_SamplePointValueOperands() As ComplexSymbol
        Private m_SamplePointValueCount As Integer

        ''' <summary>
        ''' These are set only by Solidify, and m_Classic and m_OrbitTrap are cached from m_Fractal.
        ''' </summary>
        Private m_Fractal As Fractal
        Private m_Classic As Classic
        Private m_OrbitTrap As OrbitTrap
    End Class

End Namespace
