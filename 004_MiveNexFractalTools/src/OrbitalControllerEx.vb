' Compiles a user-written colour script and evaluates it once per orbital sample to produce a
' clamped RGB colour and an opacity. The class owns five processing sections, and every
' ProcessingInstructions made by CreateInstructions shares them. Solidify binds the fractal and
' caches the normalizer lookup tables, so it has to run before CompileInstructions or Evaluate.
' CompileInstructions builds the sample-point operands and a symbol table, then compiles the
' macros and the expressions. CompressOperands trims the operand list to the ones the script uses.
' Each Evaluate call writes sample values into the operands' Data.R, runs the colour section's
' expression and reads red, green, blue and opacity out of the four elements of color.
Imports MiveNex.ImageTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
    Public Class OrbitalControllerEx

        ' needed for compiling color expressions
        Public SharedResources As New ComplexExpr.SharedResources(False)
        Public CommentProcessingSection As New ProcessingInstructions.ProcessingSection("comment:")
        Public MacrosProcessingSection As New ProcessingInstructions.ProcessingSection("macros:")
        ''' <summary>
        ''' The global and colour sections each get their own ComplexExpr, and both are built over
        ''' the single SharedResources above; Evaluate later runs only the colour section's
        ''' expression.
        ''' </summary>
        Public GlobalProcessingSection As New ProcessingInstructions.ProcessingSection("global:", New ComplexExpr(SharedResources))
        Public ColorProcessingSection As New ProcessingInstructions.ProcessingSection("color:", New ComplexExpr(SharedResources))
        Public PropertiesProcessingSection As New ProcessingInstructions.ProcessingSection("properties:")
        ''' <summary>
        ''' The position in this array is what the two indices below refer to: 3 is the colour
        ''' section (the primary one) and 1 is the macros section. Reordering the array means
        ''' updating both indices.
        ''' </summary>
        Private m_Section As ProcessingInstructions.ProcessingSection() = {CommentProcessingSection, MacrosProcessingSection, GlobalProcessingSection, ColorProcessingSection, PropertiesProcessingSection}
        ''' <summary>
        ''' Passed to every ProcessingInstructions created by CreateInstructions.
        ''' </summary>
        Private m_PrimarySectionIndex As Integer = 3
        Private m_MacrosSectionIndex As Integer = 1

        ''' <summary>
        ''' Evaluate reads ArrayData(0..2) of this symbol as red, green and blue and ArrayData(3) as
        ''' opacity.
        ''' </summary>
        Private m_Color As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("Color color", False)
        ''' <summary>
        ''' Evaluate fills this symbol from the fractal's current pixel only when the compiled
        ''' script references it.
        ''' </summary>
        Private m_Pixel As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("pixel", True)
        ''' <summary>
        ''' Cleared before each compile and added to the symbol table after the literals and sample
        ''' operands.
        ''' </summary>
        Private m_Operands As ComplexExpr.ComplexSymbol() = {m_Color, m_Pixel}

        ''' <summary>
        ''' Rebuilt by InitializeOperands and trimmed by CompressOperands. m_SamplePointValueCount
        ''' is the length that every loop over this array uses.
        ''' </summary>
        Private m_SamplePointValueOperands As ComplexExpr.ComplexSymbol()
        Private m_SamplePointValueCount As Integer
        ''' <summary>
        ''' Set by CompressOperands when any kept operand varies per orbit point (speed,
        ''' acceleration or angle).
        ''' </summary>
        Private m_FullSamplePointRequired As Boolean

        ''' <summary>
        ''' These three lookup tables are cached by Solidify. Evaluate indexes them directly with
        ''' values taken from OrbitInfo.
        ''' </summary>
        Private m_AttractorIndex() As Double
        Private m_Speed() As Double
        Private m_Acceleration() As Double

        Private m_Fractal As Fractal
        Private m_Orbital As Orbital

        ' the names of the various sample point values
        Public Shared Function SamplePointValueDescriptors() As String()
            ' Static, so the same array instance is returned on every call. The order matches the
            ' enum below, and InitializeOperands uses this length as the number of basic values,
            ' casting each position to the enum.
            Static s_ColorDescriptors() As String = {"Attractor Index", "Attractor Index (Raw)", "Symmetry Index", "Symmetry Index (Raw)", "Count", "Count (Raw)", "Speed", "Acceleration", "Angle", "Angle (Raw)"}
            Return s_ColorDescriptors
        End Function

        ''' <summary>
        ''' Each value doubles as the ExternalId of its operand, and its name gives the symbol name:
        ''' Speed becomes "Sample.Speed" with id 6.
        ''' </summary>
        Enum SamplePointValue As Integer
            AttractorIndex
            AttractorIndexRaw
            SymmetryIndex
            SymmetryIndexRaw
            Count
            CountRaw ' normalized over pixel count
            Speed
            Acceleration
            Angle
            AngleRaw
        End Enum

        ''' <summary>
        ''' Must run before compiling or evaluating, because both read m_Fractal, m_Orbital and the
        ''' cached tables.
        ''' </summary>
        Public Sub Solidify(ByVal f As Fractal)
            ' remember the fractal
            m_Fractal = f
            m_Orbital = m_Fractal.Orbital

            m_AttractorIndex = m_Orbital.AttractorIndexNormalizer.OrbitValueLUT
            m_Speed = m_Orbital.SpeedNormalizer.OrbitValueLUT
            m_Acceleration = m_Orbital.AccelerationNormalizer.OrbitValueLUT
        End Sub

        '
        ' ----------
        ' compilation
        ' ----------

        Public Function CompileInstructions(ByVal Instructions As ProcessingInstructions, Optional ByVal GradientArray As GradientArray = Nothing, Optional ByVal TextureArray As TextureArray = Nothing, Optional ByVal ControllerArray As OrbitalControllerArray = Nothing) As Boolean
            ' solidify the instructions
            Instructions.Solidify(m_Fractal)

            ' update the sections
            If Not Instructions.UpdateSections(Instructions.Owner) Then Return False

            ' complile and cache the macros
            Dim SymbolArray As ArrayList = CType(CompilerTools.DefaultLiteralArray().Clone, ArrayList)
            ' The default literal list is cloned, so adding ViewportMagnification and the property
            ' symbols does not change the shared default list.
            SymbolArray.Add(ComplexExpr.CreateLiteral("ViewportMagnification", m_Fractal.ViewportMagnification))

            Dim ProxyArray As New ArrayList
            ' Appends property symbols to SymbolArray and function proxies to ProxyArray. A
            ' failure returns False before any operand is touched.
            If Not Instructions.Properties.Solidify(SymbolArray, ProxyArray) Then Return False

            ' initialize the operands for the color expressions
            ComplexExpr.ComplexSymbol.ClearSymbols(m_Operands)
            ' The operands are rebuilt on each compile because the number of extended values comes
            ' from Instructions.Properties, which was solidified just above.
            InitializeOperands(Instructions)

            Dim Proxies As ComplexExpr.FunctionProxy() = CompilerTools.Proxies(ProxyArray)
            ' Macros are compiled against the literals and proxies only, before the sample
            ' operands join the symbol table.
            Dim CompiledMacros As ComplexExpr.ComplexExprMacros = m_Section(m_MacrosSectionIndex).CompileMacros(SymbolArray, Proxies)
            If Not CompiledMacros.IsValid Then Return False

            ' create the symbol table
            Dim SymbolTable As New ComplexExpr.ComplexSymbolTable

            ' cache the symbols and operands
            SymbolTable.Add(SymbolArray)
            ' The table holds the literals first, then the sample-point operands, then color and
            ' pixel.
            SymbolTable.Add(m_SamplePointValueOperands)
            SymbolTable.Add(m_Operands)

            ' reset the special objects
            If GradientArray IsNot Nothing AndAlso TextureArray IsNot Nothing Then
                ' Special objects are reset only when both a gradient array and a texture array
                ' are supplied; passing only one leaves them as they are.
                Instructions.ResetSpecialObjects(Nothing, m_Fractal.Controller, GradientArray, TextureArray, Nothing, Nothing, Nothing)
            End If

            ' reset the controller array
            If ControllerArray IsNot Nothing Then
                Instructions.ResetControllers(ControllerArray)
            End If

            ' compile the expressions
            Return Instructions.Compile(m_Fractal.GlobalSymbolTable, SymbolTable, Proxies, CompiledMacros)
        End Function

        Public Function CreateInstructions(ByVal owner As IProcessingInstructionsOwner) As ProcessingInstructions
            ' The new instructions share this controller's section objects, with the colour
            ' section as primary.
            Return New ProcessingInstructions(owner, m_Section, m_PrimarySectionIndex)
        End Function

        ''' <summary>
        ''' Sizes the array to the basic values plus the extended ones: with 2 extended options
        ''' there are 12 operands, and the extended ones sit at indices 10 and 11. Every operand
        ''' starts with ExternalReferenceCount 1, the baseline that CompressOperands compares
        ''' against.
        ''' </summary>
        Private Sub InitializeOperands(ByVal Instructions As ProcessingInstructions)
            ' initialize the samplepoint value operands
            ' the standard ones
            Dim BasicSamplePointValueCount As Integer = SamplePointValueDescriptors.Length
            m_SamplePointValueCount = BasicSamplePointValueCount + Instructions.Properties.SamplePointValueCount
            ReDim m_SamplePointValueOperands(m_SamplePointValueCount - 1)

            ' the standard samplepoint values
            Dim spop As SamplePointValue
            Dim ColorOption As ProcessingInstructionsProperties.OptionSpec
            For i As Integer = 0 To BasicSamplePointValueCount - 1
                spop = CType(i, SamplePointValue)
                ' The name comes from the enum member, not the descriptor string, for example
                ' "Sample.AttractorIndexRaw".
                m_SamplePointValueOperands(i) = ComplexExpr.CreateComplexSymbol("Sample." & spop.ToString, True)
                With m_SamplePointValueOperands(i)
                    .ExternalId = spop
                    .ExternalReferenceCount = 1
                End With
            Next i

            ' the extended (options defined) samplepoint values
            For i As Integer = 0 To Instructions.Properties.SamplePointValueCount - 1
                ColorOption = Instructions.Properties.SamplePointValue(i)
                m_SamplePointValueOperands(BasicSamplePointValueCount + i) = ComplexExpr.CreateComplexSymbol(ColorOption.Name, True)
                With m_SamplePointValueOperands(BasicSamplePointValueCount + i)
                    ' The ExternalId comes from the real part of the option's current value, and
                    ' Evaluate dispatches on that number exactly as it does for a basic value. An
                    ' option whose value is 6 is therefore read as Speed.
                    .ExternalId = CInt(ColorOption.CurrentValue.R)
                    .ExternalReferenceCount = 1
                End With
            Next i
        End Sub

        ''' <summary>
        ''' A linear search over the live operands. Each hit raises ExternalReferenceCount, which
        ''' makes CompressOperands keep that operand. Returns Nothing when no name matches.
        ''' </summary>
        Public Function LookupOperand(ByVal name As String) As ComplexExpr.ComplexSymbol
            ' look for a samplepoint value
            For i As Integer = 0 To m_SamplePointValueCount - 1
                Dim sym As ComplexExpr.ComplexSymbol = m_SamplePointValueOperands(i)
                If StringMatch(name, sym.Name) Then
                    sym.ExternalReferenceCount += 1
                    Return sym
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Keeps an operand when it has references and Instructions reports it present, or when
        ''' LookupOperand has raised its external count above 1. Kept operands stay in their
        ''' original relative order.
        ''' </summary>
        Public Sub CompressOperands(ByVal Instructions As ProcessingInstructions)
            ' compress operands
            Dim j As Integer
            Dim NewList(m_SamplePointValueCount - 1) As ComplexExpr.ComplexSymbol
            j = 0
            For i As Integer = 0 To m_SamplePointValueCount - 1
                ' we only care about displaying external symbols
                ' these get placed first, which allows for quick lookup
                Dim item As ComplexExpr.ComplexSymbol = m_SamplePointValueOperands(i)

                ' The empty Then branch means "keep"; the Else branch skips the operand only while
                ' its external count is still at the initial 1.
                If item.ReferenceCount <> 0 AndAlso Instructions.IsSymbolPresent(item) Then
                ElseIf item.ExternalReferenceCount <= 1 Then
                    Continue For
                End If

                NewList(j) = m_SamplePointValueOperands(i)
                j += 1
            Next
            ' When nothing is kept, j is 0 and this gives an empty array with a count of 0, so the
            ' Evaluate loops do nothing.
            ReDim Preserve NewList(j - 1)
            m_SamplePointValueOperands = NewList
            m_SamplePointValueCount = j

            m_FullSamplePointRequired = False
            For i As Integer = 0 To j - 1
                Dim sym As ComplexExpr.ComplexSymbol = NewList(i)
                ' The comparison is by ExternalId, so an extended operand whose id equals one of
                ' these four values also sets the flag.
                If sym.ExternalId = SamplePointValue.Speed OrElse sym.ExternalId = SamplePointValue.Acceleration OrElse sym.ExternalId = SamplePointValue.Angle OrElse sym.ExternalId = SamplePointValue.AngleRaw Then
                    m_FullSamplePointRequired = True
                End If
            Next
        End Sub

        '
        ' ----------
        ' evaluation
        ' ----------

        ' takes care of evalaluation of pixel color
        Public Function Evaluate(ByRef p As OrbitalSample, ByVal index As Integer, ByVal info As OrbitalSample.OrbitInfo, ByRef sampleRGB As ImageRGB, ByRef opacity As Single) As Boolean
            ' Index 0 refreshes every operand. Later indices refresh only the per-point values,
            ' and the others keep what index 0 wrote, so for each sample the index 0 call must
            ' come first.
            If index = 0 Then
                For i As Integer = 0 To m_SamplePointValueCount - 1
                    Dim v As Double
                    Select Case m_SamplePointValueOperands(i).ExternalId
                        Case SamplePointValue.Count
                            v = m_Orbital.CountNormalizer.Value(p)
                        Case SamplePointValue.CountRaw
                            v = p.Count

                        Case SamplePointValue.Speed
                            ' Speed, acceleration and attractor index are table lookups, using the
                            ' value in info as the index.
                            v = m_Speed(info.Speed)
                        Case SamplePointValue.Acceleration
                            v = m_Acceleration(info.Acceleration)
                        Case SamplePointValue.Angle
                            ' Angle maps 255 to 1.0 and 51 to 0.2, while AngleRaw maps 255 to π.
                            v = info.Angle * (1.0 / 255.0)
                        Case SamplePointValue.AngleRaw
                            v = info.Angle * (Math.PI / 255.0)
                        Case SamplePointValue.AttractorIndex
                            v = m_AttractorIndex(info.AttractorIndex)
                        Case SamplePointValue.AttractorIndexRaw
                            v = info.AttractorIndex
                        Case SamplePointValue.SymmetryIndex
                            ' Divides by max + 1: index 3 with a maximum of 7 gives 3/8 = 0.375,
                            ' so every index up to the maximum stays below 1.
                            v = CDbl(p.SymmetryIndex) / (m_Fractal.OrbitalSymmetryIndexMax + 1)
                        Case SamplePointValue.SymmetryIndexRaw
                            v = p.SymmetryIndex
                    End Select
                    m_SamplePointValueOperands(i).Data.R = v
                Next i
                ' The pixel is copied only when referenced, and only on the index 0 call.
                If m_Pixel.ReferenceCount <> 0 Then m_Pixel.Data = m_Fractal.CurrentPixel
            Else
                For i As Integer = 0 To m_SamplePointValueCount - 1
                    Dim v As Double
                    Select Case m_SamplePointValueOperands(i).ExternalId
                        Case SamplePointValue.Speed
                            v = m_Speed(info.Speed)
                        Case SamplePointValue.Acceleration
                            v = m_Acceleration(info.Acceleration)
                        Case SamplePointValue.Angle
                            v = info.Angle * (1.0 / 255.0)
                        Case SamplePointValue.AngleRaw
                            v = info.Angle * (Math.PI / 255.0)
                        Case SamplePointValue.AttractorIndex
                            v = m_AttractorIndex(info.AttractorIndex)
                        Case SamplePointValue.AttractorIndexRaw
                            v = info.AttractorIndex
                        ' Count, symmetry and extended values are skipped here, which leaves
                        ' Data.R as index 0 set it.
                        Case Else
                            Continue For
                    End Select
                    m_SamplePointValueOperands(i).Data.R = v
                Next i
            End If

            ' get the color
            ColorProcessingSection.ComplexExpr.Evaluate()

            ' retrieve the color data
            opacity = m_Color.ArrayData(3).R
            ' Opacity is clamped to 0..1: -0.2 becomes 0 and 1.3 becomes 1.
            If opacity < 0 Then opacity = 0
            If opacity > 1 Then opacity = 1

            ' Each channel is clamped to 0..1 and then scaled by 255: 0.5 gives 255*0.5, 1.7 gives
            ' 255 and -0.1 gives 0.
            Dim v1, v2, v3 As Double
            v1 = m_Color.ArrayData(0).R
            v2 = m_Color.ArrayData(1).R
            v3 = m_Color.ArrayData(2).R
            If v1 < 0.0 Then v1 = 0.0
            If v1 > 1.0 Then v1 = 1.0
            If v2 < 0.0 Then v2 = 0.0
            If v2 > 1.0 Then v2 = 1.0
            If v3 < 0.0 Then v3 = 0.0
            If v3 > 1.0 Then v3 = 1.0
            sampleRGB.Red = 255 * v1
            sampleRGB.Green = 255 * v2
            sampleRGB.Blue = 255 * v3

            ' There is no failure path; the result is always True.
            Return True
        End Function

        ''' <summary>
        ''' Takes precomputed values from OrbitPointData with no table lookups. Every operand and
        ''' the pixel are refreshed on each call, with no split by index.
        ''' </summary>
        Public Function Evaluate(ByRef p As OrbitalSample, ByVal data As OrbitalController.OrbitPointData, ByRef sampleRGB As ImageRGB, ByRef opacity As Single) As Boolean
            For i As Integer = 0 To m_SamplePointValueCount - 1
                Dim v As Double
                Select Case m_SamplePointValueOperands(i).ExternalId
                    Case SamplePointValue.Count
                        v = m_Orbital.CountNormalizer.Value(p)
                    Case SamplePointValue.CountRaw
                        v = p.Count

                    Case SamplePointValue.Speed
                        v = data.Speed
                    Case SamplePointValue.Acceleration
                        v = data.Acceleration
                    Case SamplePointValue.Angle
                        v = data.Angle
                    Case SamplePointValue.AngleRaw
                        ' AngleRaw is Angle multiplied by π, so an Angle of 0.5 gives π/2.
                        v = data.Angle * Math.PI
                    Case SamplePointValue.AttractorIndex
                        v = data.AttractorIndex
                    Case SamplePointValue.AttractorIndexRaw
                        v = data.AttractorIndexRaw
                    Case SamplePointValue.SymmetryIndex
                        v = CDbl(p.SymmetryIndex) / (m_Fractal.OrbitalSymmetryIndexMax + 1)
                    Case SamplePointValue.SymmetryIndexRaw
                        v = p.SymmetryIndex

                End Select
                m_SamplePointValueOperands(i).Data.R = v
            Next i
            If m_Pixel.ReferenceCount <> 0 Then m_Pixel.Data = m_Fractal.CurrentPixel

            ColorProcessingSection.ComplexExpr.Evaluate()

            ' retrieve the color data
            opacity = m_Color.ArrayData(3).R
            ' Clamping and scaling are the same as in the other overload: the components are
            ' limited to 0..1 before being multiplied by 255.
            If opacity < 0 Then opacity = 0
            If opacity > 1 Then opacity = 1

            Dim v1, v2, v3 As Double
            v1 = m_Color.ArrayData(0).R
            v2 = m_Color.ArrayData(1).R
            v3 = m_Color.ArrayData(2).R
            If v1 < 0.0 Then v1 = 0.0
            If v1 > 1.0 Then v1 = 1.0
            If v2 < 0.0 Then v2 = 0.0
            If v2 > 1.0 Then v2 = 1.0
            If v3 < 0.0 Then v3 = 0.0
            If v3 > 1.0 Then v3 = 1.0
            sampleRGB.Red = 255 * v1
            sampleRGB.Green = 255 * v2
            sampleRGB.Blue = 255 * v3

            ' This overload also has no failure path.
            Return True
        End Function

    End Class
End Namespace
