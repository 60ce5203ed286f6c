' Turns each sample point of a classic fractal render into a color and opacity by running a
' user-written color expression over named sample values. Solidify binds the controller to a
' fractal, and CreateInstructions builds an instruction set from the five processing sections,
' with the color section as primary. CompileInstructions then prepares operands, compiles the
' macros and finally the whole instruction set. InitializeOperands, LookupOperand and
' CompressOperands build, mark and prune the "Sample.*" symbols. For every sample, Evaluate writes
' the kept symbols, runs the color expression and clamps its output into RGB and opacity.
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Public Class ClassicControllerEx

    ''' <summary>
    ''' The numeric value of each member is used as the operand's ExternalId and is the key Evaluate
    ''' switches on. Its position must match the label at the same index in
    ''' SamplePointValueDescriptors, because InitializeOperands casts that array's indexes to this
    ''' enum.
    ''' </summary>
    Enum SamplePointValue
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
        Alternate2Value
        Alternate2ValueRaw
        Alternate2Angle
        Alternate2AngleBounce
        Alternate2AngleCos
        Alternate2AngleRaw
        Alternate2Index
        Alternate2IndexRaw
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
    End Enum

    ''' <summary>
    ''' Returns one display label per enum member, in enum order. Its Length sets how many built-in
    ''' operands InitializeOperands creates, so a new enum member needs a label at the same
    ''' position. The Static array is built once and the same instance is returned on every call, so
    ''' changing an element changes it for all callers.
    ''' </summary>
    Public Shared Function SamplePointValueDescriptors() As String()
        Static value As String() = {
            "Dwell",
            "Dwell (Raw)",
            "Angle",
            "Angle (Bounce)",
            "Angle (Cos)",
            "Angle (Raw)",
            "Magnitude",
            "Root Index",
            "Root Index (Raw)",
            "Smoothing Factor",
            "Alternate 1 Value",
            "Alternate 1 Value (Raw)",
            "Alternate 1 Angle",
            "Alternate 1 Angle (Bounce)",
            "Alternate 1 Angle (Cos)",
            "Alternate 1 Angle (Raw)",
            "Alternate 1 Index",
            "Alternate 1 Index (Raw)",
            "Alternate 2 Value",
            "Alternate 2 Value (Raw)",
            "Alternate 2 Angle",
            "Alternate 2 Angle (Bounce)",
            "Alternate 2 Angle (Cos)",
            "Alternate 2 Angle (Raw)",
            "Alternate 2 Index",
            "Alternate 2 Index (Raw)",
            "Trap Value",
            "Trap Angle",
            "Trap Angle (Bounce)",
            "Trap Angle (Cos)",
            "Trap Angle (Raw)",
            "Trap Dwell",
            "Trap Dwell (Raw)",
            "Trap Index",
            "Trap Index (Raw)",
            "Trap Delta",
            "Trap Delta (Raw)",
            "Trap Count",
            "Trap Count (Raw)",
            "Trap Id"}
        Return value
    End Function

    ''' <summary>
    ''' The global and color sections each get their own ComplexExpr, and both are built on this one
    ''' SharedResources object.
    ''' </summary>
    Public SharedResources As New ComplexExpr.SharedResources(False)

    Public CommentProcessingSection As New ProcessingInstructions.ProcessingSection("comment:")
    Public MacrosProcessingSection As New ProcessingInstructions.ProcessingSection("macros:")
    Public GlobalProcessingSection As New ProcessingInstructions.ProcessingSection("global:", New ComplexExpr(SharedResources))
    Public ColorProcessingSection As New ProcessingInstructions.ProcessingSection("color:", New ComplexExpr(SharedResources))
    Public PropertiesProcessingSection As New ProcessingInstructions.ProcessingSection("properties:")

    ''' <summary>
    ''' Field initializers run in declaration order, so the section fields above already exist when
    ''' this array is filled. Position matters: index 1 must be the macros section and index 3 the
    ''' color section, to match the two index fields below.
    ''' </summary>
    Private m_Section() As ProcessingInstructions.ProcessingSection = {
        CommentProcessingSection,
        MacrosProcessingSection,
        GlobalProcessingSection,
        ColorProcessingSection,
        PropertiesProcessingSection}

    ''' <summary>
    ''' Both indexes point into m_Section and must be changed together with that array's order.
    ''' </summary>
    Private m_PrimarySectionIndex As Integer = 3
    Private m_MacrosSectionIndex As Integer = 1

    ''' <summary>
    ''' Evaluate reads elements 0 to 2 of this symbol's ArrayData as red, green and blue, and
    ''' element 3 as opacity.
    ''' </summary>
    Private m_Color As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("Color color", False)
    Private m_Pixel As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("pixel", True)
    Private m_IsInside As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("Sample.IsInside", True)
    Private m_IsTrapped As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("Sample.IsTrapped", True)

    Public CompositeHeight As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("CompositeHeight", False)
    Public CompositeDepth As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("CompositeDepth", False)

    ''' <summary>
    ''' Holds the same references as the fields above, so values Evaluate writes through m_Pixel or
    ''' m_IsInside are the ones the compiled expression sees. The array is cleared on each
    ''' successful properties solidify and added to the symbol table.
    ''' </summary>
    Private m_Operands() As ComplexExpr.ComplexSymbol = {m_Color, m_Pixel, m_IsInside, m_IsTrapped, CompositeHeight, CompositeDepth}
    ''' <summary>
    ''' Rebuilt by InitializeOperands and shrunk by CompressOperands. m_SamplePointValueCount is its
    ''' used length, and Evaluate loops only over that count.
    ''' </summary>
    Private m_SamplePointValueOperands() As ComplexExpr.ComplexSymbol
    Private m_SamplePointValueCount As Integer

    Private m_Fractal As Fractal
    Private m_Classic As Classic
    Private m_OrbitTrap As OrbitTrap

    ''' <summary>
    ''' Must be called before CompileInstructions or Evaluate, which both dereference the three
    ''' cached references without checking them.
    ''' </summary>
    Public Sub Solidify(f As Fractal)
        m_Fractal = f
        m_Classic = m_Fractal.Classic
        m_OrbitTrap = m_Fractal.OrbitTrap
    End Sub

    Public Function CreateInstructions(owner As IProcessingInstructionsOwner) As ProcessingInstructions

        ' The instruction set shares m_Section, and m_PrimarySectionIndex (3) makes the color
        ' section primary.
        Dim Instructions As ProcessingInstructions = New ProcessingInstructions(owner, m_Section, m_PrimarySectionIndex)

        Return Instructions

    End Function

    ' expects compiled instructions to be evaluated with the fractal property values
    ' then recompiles the options only if there were changed
    ' assume all parameters indexes are already set right
    Public Function CompileInstructions(Instructions As ProcessingInstructions,
                                        Optional GradientArray As ImageTools.GradientArray = Nothing,
                                        Optional TextureArray As ImageTools.TextureArray = Nothing,
                                        Optional ControllerArray As ClassicControllerArray = Nothing) As Boolean
        ' Stays False unless the final Compile call is reached and succeeds.
        Dim result As Boolean

        Instructions.Solidify(m_Fractal)

        ' Instructions.Solidify has to run first so the sections update against this fractal. If
        ' they fail to update, nothing is compiled.
        If Not Instructions.UpdateSections(Instructions.Owner) Then Return False

        ' Cloned so that appending ViewportMagnification does not grow the shared default list.
        ' ArrayList.Clone is shallow, so the existing literal objects are still shared.
        Dim RequiredExternalOperandList As ArrayList = CompilerTools.DefaultLiteralArray.Clone

        Dim lit As ComplexExpr.ComplexSymbol = ComplexExpr.CreateLiteral("ViewportMagnification", m_Fractal.ViewportMagnification)

        RequiredExternalOperandList.Add(lit)

        Dim OptionalExternalOperandList As New ArrayList

        ' When the properties section fails to solidify, result stays False and no operands are
        ' rebuilt.
        If Instructions.Properties.Solidify(RequiredExternalOperandList, OptionalExternalOperandList) Then

            ' Operands are reset and the sample symbols rebuilt on every compile, because the
            ' properties section can declare a different set of extra sample values each time.
            ComplexExpr.ComplexSymbol.ClearSymbols(m_Operands)

            InitializeOperands(Instructions)
            Dim M As ComplexExpr.ComplexExprMacros
            ' The same proxy array is passed to both the macro compile and the final compile, so
            ' macros and sections resolve optional operands the same way.
            Dim Proxy() As ComplexExpr.FunctionProxy = CompilerTools.Proxies(OptionalExternalOperandList)

            M = m_Section(m_MacrosSectionIndex).CompileMacros(RequiredExternalOperandList, Proxy)

            If M.IsValid Then
                ' Symbols are added in this order: required external literals, then sample-point
                ' operands, then the fixed color, pixel and flag operands.
                Dim SymbolTable As New ComplexExpr.ComplexSymbolTable
                SymbolTable.Add(RequiredExternalOperandList)
                SymbolTable.Add(m_SamplePointValueOperands)
                SymbolTable.Add(m_Operands)
                ' Special objects are reset only when both a gradient array and a texture array
                ' are given. Controllers are reset only when a controller array is given.
                ' Otherwise the instructions keep their current ones.
                If GradientArray IsNot Nothing AndAlso TextureArray IsNot Nothing Then
                    Instructions.ResetSpecialObjects(Nothing, m_Fractal.Controller, GradientArray, TextureArray)
                End If
                If ControllerArray IsNot Nothing Then
                    Instructions.ResetControllers(ControllerArray)
                End If

                result = Instructions.Compile(m_Fractal.GlobalSymbolTable, SymbolTable, Proxy, M)
            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Builds the operand array in two parts. The first part holds one built-in symbol per
    ''' descriptor, named "Sample." plus the enum name. The second holds the extra sample values
    ''' declared in the properties section. For example, with 40 descriptors and 2 declared values,
    ''' the count is 42 and the declared symbols sit at indexes 40 and 41.
    ''' </summary>
    Private Sub InitializeOperands(Instructions As ProcessingInstructions)
        Dim i As Integer
        Dim name As String

        Dim spdescCount As Integer = SamplePointValueDescriptors.Length
        m_SamplePointValueCount = spdescCount + Instructions.Properties.SamplePointValueCount
        ReDim m_SamplePointValueOperands(m_SamplePointValueCount - 1)

        For i = 0 To spdescCount - 1
            Dim id As ClassicControllerEx.SamplePointValue = i
            name = "Sample." & id.ToString
            m_SamplePointValueOperands(i) = ComplexExpr.CreateComplexSymbol(name, True)
            With m_SamplePointValueOperands(i)
                .ExternalId = id
                ' A starting ExternalReferenceCount of 1 is the baseline that CompressOperands
                ' compares against. Only a later LookupOperand raises it above 1.
                .ExternalReferenceCount = 1
            End With
        Next

        For i = 0 To Instructions.Properties.SamplePointValueCount - 1
            Dim p As ProcessingInstructionsProperties.OptionSpec = Instructions.Properties.SamplePointValue(i)
            m_SamplePointValueOperands(spdescCount + i) = ComplexExpr.CreateComplexSymbol(p.Name, True)
            With m_SamplePointValueOperands(spdescCount + i)
                ' A declared value's ExternalId comes from its current value, so Evaluate computes
                ' it with whichever enum case that number selects.
                .ExternalId = p.CurrentValue.R
                .ExternalReferenceCount = 1
            End With

        Next


    End Sub

    ''' <summary>
    ''' Linear search by name using CommonTools.StringMatch. Each hit increments
    ''' ExternalReferenceCount, which makes CompressOperands keep the symbol even if no compiled
    ''' expression uses it. Returns Nothing when no name matches.
    ''' </summary>
    Public Function LookupOperand(name As String) As ComplexExpr.ComplexSymbol
        Dim i As Integer

        For i = 0 To m_SamplePointValueCount - 1
            Dim S As ComplexExpr.ComplexSymbol = m_SamplePointValueOperands(i)
            If CommonTools.StringMatch(name, S.Name) Then
                With S
                    .ExternalReferenceCount += 1
                End With
                Return S
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Keeps a symbol if the compiled instructions reference it (ReferenceCount above 0 and present
    ''' in the instructions) or if LookupOperand has claimed it (ExternalReferenceCount above 1).
    ''' For example, an unused Sample.Dwell with an external count of 1 is dropped, but after one
    ''' lookup its count is 2 and it stays. Kept symbols stay in their original order, so Evaluate
    ''' computes only what is needed.
    ''' </summary>
    Public Sub CompressOperands(Instructions As ProcessingInstructions)
        Dim i, n As Integer
        Dim TempSymbol(m_SamplePointValueCount - 1) As ComplexExpr.ComplexSymbol

        n = 0
        For i = 0 To m_SamplePointValueCount - 1
            Dim S As ComplexExpr.ComplexSymbol = m_SamplePointValueOperands(i)
            If S.ReferenceCount = 0 OrElse Not Instructions.IsSymbolPresent(S) Then
                If S.ExternalReferenceCount <= 1 Then
                    Continue For
                End If
            End If

            TempSymbol(n) = m_SamplePointValueOperands(i)
            n += 1
        Next
        ' When nothing is kept, n is 0, and ReDim to an upper bound of -1 leaves an empty array,
        ' so Evaluate's loop does not run.
        ReDim Preserve TempSymbol(n - 1)
        m_SamplePointValueOperands = TempSymbol
        m_SamplePointValueCount = n

    End Sub

    ''' <summary>
    ''' Called once per sample. It fills every kept sample operand, sets the pixel and flag operands
    ''' only when they are referenced, runs the color expression, and returns the clamped color and
    ''' opacity through the ByRef arguments.
    ''' </summary>
    Public Function Evaluate(ByRef p As SamplePoint,
                                 ByRef sampleRGB As ImageTools.ImageRGB,
                                 ByRef opacity As Single) As Boolean

        Dim component(2) As Double, v As Double

        For i As Integer = 0 To m_SamplePointValueCount - 1
            Dim id As Integer = m_SamplePointValueOperands(i).ExternalId

            Select Case id
                Case SamplePointValue.Dwell
                    ' Scales dwell by the range plus 2, so outside points stay below 1. For
                    ' example, with MinDwell 0 and MaxDwell 100, a dwell of 50 gives 50/102, about
                    ' 0.49, and an inside dwell of 101 gives about 0.99.
                    v = (CShort(p.Dwell - m_Fractal.MinDwell) / (CShort(m_Fractal.MaxDwell - m_Fractal.MinDwell) + 2))
                Case SamplePointValue.DwellRaw
                    v = p.Dwell
                Case SamplePointValue.Angle
                    ' The factor maps ±32767 to ±0.5 turn, and adding 1 to negatives wraps the
                    ' result into [0, 1). For example, -16384 gives about -0.25, which becomes
                    ' 0.75.
                    v = p.Angle * (0.5 / ((1 << 15) - 1))
                    If v < 0 Then v += 1
                Case SamplePointValue.AngleBounce
                    ' Doubling and then taking the absolute value gives Angle/32767 folded to [0,
                    ' 1]. For example, both 16384 and -16384 give about 0.5, and 32767 gives 1.
                    v = 2 * p.Angle * (0.5 / ((1 << 15) - 1))
                    If v < 0 Then v = -v
                Case SamplePointValue.AngleCos
                    ' Converts to radians in ±π, then 0.5 - cos/2 maps angle 0 to 0 and ±π to 1
                    ' smoothly, with no jump at the wrap.
                    v = System.Math.Cos(p.Angle * ((0.5 / ((1 << 15) - 1)) * (2 * Math.PI)))
                    v = 0.5 - v / 2
                Case SamplePointValue.AngleRaw
                    v = p.Angle * ((0.5 / ((1 << 15) - 1)) * (2 * Math.PI))
                Case SamplePointValue.Magnitude
                    ' Uses the same inside test as Sample.IsInside (dwell above MaxDwell) to
                    ' choose between the outside and inside normalizers.
                    If p.Dwell <= m_Fractal.MaxDwell Then
                        v = m_Classic.ClassicOutsideNormalizer.Value(p)
                    Else
                        v = m_Classic.ClassicInsideNormalizer.Value(p)
                    End If
                Case SamplePointValue.Alternate1Value
                    v = m_Fractal.Alternate1.ValueNormalizer.Value(p)
                Case SamplePointValue.Alternate2Value
                    v = m_Fractal.Alternate2.ValueNormalizer.Value(p)
                Case SamplePointValue.Alternate1ValueRaw
                    v = p.Alternate1Value
                Case SamplePointValue.Alternate2ValueRaw
                    v = p.Alternate2Value
                Case SamplePointValue.Alternate1Angle
                    v = p.Alternate1Angle * (0.5 / ((1 << 15) - 1))
                    If v < 0 Then v += 1
                Case SamplePointValue.Alternate2Angle
                    v = p.Alternate2Angle * (0.5 / ((1 << 15) - 1))
                    If v < 0 Then v += 1
                Case SamplePointValue.Alternate1AngleBounce
                    v = 2 * p.Alternate1Angle * (0.5 / ((1 << 15) - 1))
                    If v < 0 Then v = -v
                Case SamplePointValue.Alternate2AngleBounce
                    v = 2 * p.Alternate2Angle * (0.5 / ((1 << 15) - 1))
                    If v < 0 Then v = -v
                Case SamplePointValue.Alternate1AngleCos
                    v = System.Math.Cos(p.Alternate1Angle * ((0.5 / ((1 << 15) - 1)) * (2 * Math.PI)))
                    v = 0.5 - v / 2
                Case SamplePointValue.Alternate2AngleCos
                    v = System.Math.Cos(p.Alternate2Angle * ((0.5 / ((1 << 15) - 1)) * (2 * Math.PI)))
                    v = 0.5 - v / 2
                Case SamplePointValue.Alternate1AngleRaw
                    v = p.Alternate1Angle * ((0.5 / ((1 << 15) - 1)) * (2 * Math.PI))
                Case SamplePointValue.Alternate2AngleRaw
                    v = p.Alternate2Angle * ((0.5 / ((1 << 15) - 1)) * (2 * Math.PI))
                Case SamplePointValue.Alternate1Index
                    v = m_Fractal.Alternate1.IndexNormalizer.Index(p)
                Case SamplePointValue.Alternate1IndexRaw
                    v = p.Alternate1Index
                Case SamplePointValue.Alternate2Index
                    v = m_Fractal.Alternate2.IndexNormalizer.Index(p)
                Case SamplePointValue.Alternate2IndexRaw
                    v = p.Alternate2Index
                Case SamplePointValue.RootIndex
                    ' Shifts the index by 1 and divides by the count plus 1. For example, with
                    ' RootCount 3, indexes 0 and 2 give 0.25 and 0.75, and an index of -1 gives 0.
                    v = (m_Fractal.RootIndex(p) + 1) / (m_Fractal.RootCount + 1)
                Case SamplePointValue.RootIndexRaw
                    v = m_Fractal.RootIndex(p)
                Case SamplePointValue.SmoothingFactor
                    ' Inside points get 0. Outside points get the raw p.Magnitude, which is not
                    ' normalized.
                    If p.Dwell > m_Fractal.MaxDwell Then
                        v = 0
                    Else
                        v = p.Magnitude
                    End If
                ' Every trap value except TrapValue reads 0 when TrapCount is 0, whatever the
                ' stored trap fields hold.
                Case SamplePointValue.TrapAngle
                    If p.TrapCount > 0 Then
                        v = p.TrapAngle * (0.5 / ((1 << 15) - 1))
                        If v < 0 Then v += 1
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapAngleBounce
                    If p.TrapCount > 0 Then
                        v = 2 * p.TrapAngle * (0.5 / ((1 << 15) - 1))
                        If v < 0 Then v = -v
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapAngleCos
                    If p.TrapCount > 0 Then
                        v = System.Math.Cos(p.TrapAngle * ((0.5 / ((1 << 15) - 1)) * (2 * Math.PI)))
                        v = 0.5 - v / 2
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapAngleRaw
                    If p.TrapCount > 0 Then
                        v = p.TrapAngle * ((0.5 / ((1 << 15) - 1)) * (2 * Math.PI))
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapDelta
                    If p.TrapCount > 0 Then
                        v = m_OrbitTrap.TrapDeltaNormalizer.Index(p)
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapDeltaRaw
                    If p.TrapCount > 0 Then
                        v = p.TrapDelta
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapCount
                    If p.TrapCount > 0 Then
                        v = m_OrbitTrap.TrapCountNormalizer.Index(p)
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapCountRaw
                    If p.TrapCount > 0 Then
                        v = p.TrapCount
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapIndex
                    If p.TrapCount > 0 Then
                        v = m_OrbitTrap.TrapIndexNormalizer.Index(p)
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapIndexRaw
                    If p.TrapCount > 0 Then
                        v = p.TrapIndex
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapDwell
                    If p.TrapCount > 0 Then
                        ' Unlike Dwell, this divides by the range plus 1. For example, with
                        ' OTMinDwell 0 and OTMaxDwell 9, a trap dwell of 9 gives 0.9.
                        v = CShort(p.TrapDwell - m_Fractal.OTMinDwell) / (CShort(m_Fractal.OTMaxDwell - m_Fractal.OTMinDwell) + 1)
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapDwellRaw
                    If p.TrapCount > 0 Then
                        v = p.TrapDwell
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapId
                    If p.TrapCount > 0 Then
                        v = p.TrapId
                    Else
                        v = 0
                    End If
                Case SamplePointValue.TrapValue
                    ' This is the only trap value not gated on TrapCount.
                    v = p.TrapValue
            End Select

            ' Only the real part of each symbol is written, and that is what the compiled color
            ' expression reads.
            m_SamplePointValueOperands(i).Data.R = v

        Next

        ' A nonzero ReferenceCount converts to True, so these operands are filled only when some
        ' expression uses them.
        If m_Pixel.ReferenceCount Then
            m_Pixel.Data = m_Fractal.CurrentPixel
        End If

        If m_IsInside.ReferenceCount Then
            If p.Dwell > m_Fractal.MaxDwell Then
                m_IsInside.Data.R = 1
            Else
                m_IsInside.Data.R = 0
            End If
        End If

        If m_IsTrapped.ReferenceCount Then
            If p.TrapCount = 0 Then
                m_IsTrapped.Data.R = 0
            Else
                m_IsTrapped.Data.R = 1
            End If
        End If

        ' Must run after all operand writes above, since the expression reads them in place.
        ColorProcessingSection.ComplexExpr.Evaluate()

        ' Opacity comes from the fourth color element and is clamped to [0, 1].
        opacity = CSng(m_Color.ArrayData(3).R)
        If opacity < 0 Then opacity = 0
        If opacity > 1 Then opacity = 1

        ' Each channel is clamped to [0, 1] before being scaled by 255. For example, 1.3 becomes
        ' 255 and -0.2 becomes 0.
        component(0) = m_Color.ArrayData(0).R
        component(1) = m_Color.ArrayData(1).R
        component(2) = m_Color.ArrayData(2).R
        If component(0) < 0 Then component(0) = 0
        If component(0) > 1 Then component(0) = 1
        If component(1) < 0 Then component(1) = 0
        If component(1) > 1 Then component(1) = 1
        If component(2) < 0 Then component(2) = 0
        If component(2) > 1 Then component(2) = 1

        sampleRGB.Red = 255 * component(0)
        sampleRGB.Green = 255 * component(1)
        sampleRGB.Blue = 255 * component(2)
        ' No path in this method returns False.
        Return True

    End Function

End Class

End Namespace
