' Computes, for one point of a fractal orbit, a complex vector and a non-negative real value from
' up to three triangle constructions built on orbit points near it or on the origin. Solidify must
' run first: it compiles the Instructions text over the symbols metric, p1, p2 and p3, marks which
' of the three Metric entries the expression references, and records for each entry how many
' construction steps it can skip because the previous required entry shares its inputs.
' ComputeTriangleMetric then builds each required triangle in turn: base points, partition points,
' chosen vertices, derived centre points, and the final metric. It stores each result in p1 to p3,
' evaluates the expression unless it is the default text, and reduces the resulting vector to a
' value with MetricValueExpr. Too few orbit points or degenerate geometry fall back to the orbit
' point, infinity or zero, while Load, Save, Copy, Equals and Clone deal only with the persisted
' settings and not with the compiled state.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
''' <summary>
''' The public settings (Instructions, MetricValueExpr, PointsRequired, the two fallback choices and
''' Metric) are what Load, Save, Copy and Equals handle; the m_ fields further down are runtime
''' state filled by Solidify and consumed by ComputeTriangleMetric.
''' </summary>
Public Class TriangleMetricSet
    Implements ICloneable
    ' Compute a value and a vector from an orbit index and fractal object.

    Const Default_Instructions As String = "metric = p1"
    ''' <summary>
    ''' The default reduction is the squared magnitude x² + y² of the final vector.
    ''' </summary>
    Const Default_MetricValueExpr As MetricValueExpression = MetricValueExpression.X2addY2
    ''' <summary>
    ''' With the default of 4, an orbit of fewer than four points gets the OnFewerReturnValue result
    ''' instead of a triangle metric.
    ''' </summary>
    Const Default_PointsRequired As Integer = 4
    ''' <summary>
    ''' OrbitPoint as a fallback means the orbit point itself is reduced through MetricValueExpr,
    ''' rather than a fixed value being returned.
    ''' </summary>
    Const Default_OnFewerReturnValue As ReturnValueType = ReturnValueType.OrbitPoint
    ''' <summary>
    ''' Used when a construction degenerates or the expression yields NaN; the same three choices
    ''' apply as for too few points.
    ''' </summary>
    Const Default_OnErrorReturnValue As ReturnValueType = ReturnValueType.OrbitPoint

    ''' <summary>
    ''' Display strings for MetricValueExpression; entry i describes the enum member whose integer
    ''' value is i, so the two lists must change together. The Static local builds the array on the
    ''' first call, and every later call returns that same array.
    ''' </summary>
    Public Shared Function MetricValueExpressionDescriptors() As String()
        Static descr() As String
        If descr Is Nothing Then
            descr = New String() { _
                "x^2 + y^2", _
                "x^2", _
                "y^2", _
                "Min( x^2, y^2 )", _
                "Max( x^2, y^2 )", _
                "Min( |x|, |y| )", _
                "Max( |x|, |y| )", _
                "( |x| + |y| )^2", _
                "( |x| - |y| )^2", _
                "| |x| + |y| |", _
                "| |x| - |y| |", _
                "| |x^3| + |y^3| |", _
                "| |x^3| - |y^3| |", _
                "| x^2 - y^2 |", _
                "| x * y |"}
        End If
        Return descr
    End Function
    ''' <summary>
    ''' Display strings in ReturnValueType order: index 0 OrbitPoint, 1 Infinity, 2 Zero.
    ''' </summary>
    Public Shared Function ReturnValueTypeDescriptors() As String()
        Static descr() As String
        If descr Is Nothing Then
            descr = New String() {"Orbit Point", "Infinity", "Zero"}
        End If
        Return descr
    End Function

    ''' <summary>
    ''' Expression text compiled by Solidify; it reads p1, p2 and p3 (the three metric results) and
    ''' its answer is taken from metric. Changing it has no effect until Solidify runs again.
    ''' </summary>
    Public Instructions As String = Default_Instructions
    ''' <summary>
    ''' Chooses how the final complex vector is reduced to the real value returned by
    ''' ComputeTriangleMetric.
    ''' </summary>
    Public MetricValueExpr As MetricValueExpression = Default_MetricValueExpr
    ''' <summary>
    ''' Minimum Fractal.OrbitCount for a triangle metric to be computed; it is compared with
    ''' OrbitCount on every call.
    ''' </summary>
    Public PointsRequired As Integer = Default_PointsRequired
    Public OnFewerReturnValue As ReturnValueType = Default_OnFewerReturnValue
    Public OnErrorReturnValue As ReturnValueType = Default_OnErrorReturnValue
    ''' <summary>
    ''' Three triangle metric definitions. Metric(i) feeds operand p(i+1) through the matching entry
    ''' of m_ValueOperandDescriptor and is computed only when that operand is referenced. The
    ''' constructor fills all three, and Load, Copy and Equals rely on that.
    ''' </summary>
    Public Metric(2) As TriangleMetric
    Public Const ElementName As String = "TriangleMetricSet"

    ''' <summary>
    ''' Compiled form of Instructions; each Solidify call recompiles it.
    ''' </summary>
    Public ComplexExpr As New ComplexExpr
    ''' <summary>
    ''' Receives the expression's result; ComputeTriangleMetric reads its Data after Evaluate.
    ''' </summary>
    Private m_MetricOperand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("metric", False)
    Private m_P1Operand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("p1", True)
    Private m_P2Operand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("p2", True)
    Private m_P3Operand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("p3", True)
    ''' <summary>
    ''' All four symbols, in the order they are added to the symbol table; they are cleared before
    ''' each compile.
    ''' </summary>
    Private m_Operands() As ComplexExpr.ComplexSymbol = {m_MetricOperand, m_P1Operand, m_P2Operand, m_P3Operand}
    ''' <summary>
    ''' Pairs one of p1, p2 and p3 with a flag telling whether the compiled expression uses it, so
    ''' unused metrics are never computed.
    ''' </summary>
    Private Class ValueOperandDescriptor
        Public Operand As ComplexExpr.ComplexSymbol
        Public IsRequired As Boolean = False
        Sub New(ByVal operand As ComplexExpr.ComplexSymbol)
            Me.Operand = operand
        End Sub
        Public Sub Solidify(ByVal expr As ComplexExpr)
            ' A symbol whose reference count is zero is not read by the expression, so its metric
            ' is skipped. Solidify calls this after Compile so the count reflects the current
            ' Instructions.
            IsRequired = (Me.Operand.ReferenceCount <> 0)
        End Sub
    End Class
    ''' <summary>
    ''' Index i here corresponds to Metric(i) and m_FirstStepRequired(i); the loops in Solidify and
    ''' ComputeTriangleMetric walk all three arrays with the same index.
    ''' </summary>
    Private m_ValueOperandDescriptor() As ValueOperandDescriptor = { _
        New ValueOperandDescriptor(m_P1Operand), _
        New ValueOperandDescriptor(m_P2Operand), _
        New ValueOperandDescriptor(m_P3Operand)}

    ''' <summary>
    ''' Member order must match MetricValueExpressionDescriptors; Save writes the member name, not
    ''' its number.
    ''' </summary>
    Public Enum MetricValueExpression
        X2addY2
        X2
        Y2
        MinX2Y2
        MaxX2Y2
        MinAbsXAbsY
        MaxAbsXAbsY
        AbsXaddAbsY2
        AbsXsubAbsY2
        AbsXaddAbsY
        AbsXsubAbsY
        AbsX3addAbsY3
        AbsX3subAbsY3
        X2subY2
        XmulY
    End Enum
    ''' <summary>
    ''' Member order must match ReturnValueTypeDescriptors; Save writes the member name.
    ''' </summary>
    Public Enum ReturnValueType
        OrbitPoint
        Infinity
        Zero
    End Enum

    ''' <summary>
    ''' Creates the three metrics up front; Load, Copy and Equals call into Metric(0) to Metric(2)
    ''' without checking for Nothing.
    ''' </summary>
    Sub New()
        Me.Metric(0) = New TriangleMetric
        Me.Metric(1) = New TriangleMetric
        Me.Metric(2) = New TriangleMetric
    End Sub

    ''' <summary>
    ''' Reads the layout Save writes. The attributes on the TriangleMetricSet element come first,
    ''' then an Instructions element holding CDATA, then the three TriangleMetric elements in index
    ''' order, with a Read between parts. A wrong outer element or a missing Instructions element
    ''' throws. Compiled state is not touched, so Solidify is needed afterward.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(TriangleMetricSet.ElementName) Then
            ' Get attributes.
            Me.MetricValueExpr = CType(xtr.LoadAttribute("MetricValueExpr", GetType(TriangleMetricSet.MetricValueExpression), TriangleMetricSet.MetricValueExpression.X2addY2), TriangleMetricSet.MetricValueExpression)
            ' Each attribute read uses the same default that Save passes alongside that value,
            ' which keeps the two methods in agreement.
            Me.PointsRequired = xtr.LoadAttribute("PointsRequired", Default_PointsRequired)
            Me.OnFewerReturnValue = CType(xtr.LoadAttribute("OnFewerReturnValue", GetType(TriangleMetricSet.ReturnValueType), TriangleMetricSet.ReturnValueType.OrbitPoint), TriangleMetricSet.ReturnValueType)
            Me.OnErrorReturnValue = CType(xtr.LoadAttribute("OnErrorReturnValue", GetType(TriangleMetricSet.ReturnValueType), TriangleMetricSet.ReturnValueType.OrbitPoint), TriangleMetricSet.ReturnValueType)
            ' Advance past opening tag.
            xtr.Read()
            ' Get Instructions.
            If xtr.IsElement("Instructions") Then
                Me.Instructions = xtr.LoadCDATA()
            Else
                ' Instructions must be the first child element; unlike the attributes, it has no
                ' fallback.
                Throw New Exception("bad file format")
            End If
            ' Advance past closing Instructions tag.
            xtr.Read()
            ' Metrics load in the same order Save writes them, and the Read between calls advances
            ' the reader from one metric to the next.
            Me.Metric(0).Load(xtr)
            xtr.Read()
            Me.Metric(1).Load(xtr)
            xtr.Read()
            Me.Metric(2).Load(xtr)
            ' Advance past closing TriangleMetricSet tag.
            xtr.Read()
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    ''' <summary>
    ''' Writes the layout Load expects, so the element order here and in Load must stay identical.
    ''' Each SaveAttribute call also receives the default that Load uses when reading the attribute
    ''' back.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(TriangleMetricSet.ElementName)
        xtw.SaveAttribute("MetricValueExpr", Me.MetricValueExpr.ToString, TriangleMetricSet.MetricValueExpression.X2addY2.ToString)
        xtw.SaveAttribute("PointsRequired", Me.PointsRequired, Default_PointsRequired)
        xtw.SaveAttribute("OnFewerReturnValue", Me.OnFewerReturnValue.ToString, TriangleMetricSet.ReturnValueType.OrbitPoint.ToString)
        xtw.SaveAttribute("OnErrorReturnValue", Me.OnErrorReturnValue.ToString, TriangleMetricSet.ReturnValueType.OrbitPoint.ToString)
        xtw.WriteStartElement("Instructions")
        xtw.SaveCDATA(Me.Instructions)
        xtw.WriteEndElement()
        Me.Metric(0).Save(xtw)
        Me.Metric(1).Save(xtw)
        Me.Metric(2).Save(xtw)
        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Copies every persisted setting, filling the existing Metric objects instead of replacing
    ''' them. The compiled expression, fractal reference and step table are not copied, so the
    ''' target needs Solidify before ComputeTriangleMetric.
    ''' </summary>
    Sub Copy(ByVal source As TriangleMetricSet)
        ' Used by undo and redo.
        Me.MetricValueExpr = source.MetricValueExpr
        Me.PointsRequired = source.PointsRequired
        Me.OnFewerReturnValue = source.OnFewerReturnValue
        Me.OnErrorReturnValue = source.OnErrorReturnValue
        Me.Metric(0).Copy(source.Metric(0))
        Me.Metric(1).Copy(source.Metric(1))
        Me.Metric(2).Copy(source.Metric(2))
        Me.Instructions = source.Instructions
    End Sub

    ''' <summary>
    ''' Compares the same fields that Copy transfers, so runtime state from Solidify does not affect
    ''' the result. This overload takes a TriangleMetricSet; calls through an Object-typed reference
    ''' use the inherited Equals instead.
    ''' </summary>
    Function Equals(ByVal target As TriangleMetricSet) As Boolean
        ' Used by undo and redo.
        If Me.MetricValueExpr <> target.MetricValueExpr Then Return False
        If Me.PointsRequired <> target.PointsRequired Then Return False
        If Me.OnFewerReturnValue <> target.OnFewerReturnValue Then Return False
        If Me.OnErrorReturnValue <> target.OnErrorReturnValue Then Return False
        If Not Me.Metric(0).Equals(target.Metric(0)) Then Return False
        If Not Me.Metric(1).Equals(target.Metric(1)) Then Return False
        If Not Me.Metric(2).Equals(target.Metric(2)) Then Return False
        If Me.Instructions <> target.Instructions Then Return False
        Return True
    End Function

    ''' <summary>
    ''' A new instance already owns three Metric objects, so Copy only fills them. The clone has no
    ''' fractal attached until Solidify is called.
    ''' </summary>
    Function Clone() As TriangleMetricSet
        Dim e As New TriangleMetricSet
        e.Copy(Me)
        Return e
    End Function
    ''' <summary>
    ''' Satisfies ICloneable by returning the typed Clone as Object.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.Clone
    End Function

#Region " Orbit Metric - Fractal Constants "

    ' Standard values.
    Const m_Sqr3 As Double = 1.7320508075688772 ' Square root of three.
    ''' <summary>
    ''' Tolerance for lengths, determinants and collinearity tests in ComputeTriangleMetric;
    ''' anything below it sends the call to the error fallback. Where squared lengths are tested
    ''' (the symmedian cases), the comparison is against the square.
    ''' </summary>
    Const m_Eps As Double = 1.0E-08

#End Region
    ''' <summary>
    ''' Source of orbit points. It is set only by Solidify, so ComputeTriangleMetric needs Solidify
    ''' to have run first.
    ''' </summary>
    Private m_Fractal As Fractal
    Private m_IsValid As Boolean
    ''' <summary>
    ''' Cached result of comparing Instructions with Default_Instructions, taken when Solidify runs.
    ''' </summary>
    Private m_IsDefaultInstructions As Boolean
    ''' <summary>
    ''' For each metric, the step ComputeTriangleMetric starts from: 1 base points, 2 partition, 3
    ''' partition vertex mapping, 4 group points, 5 final value. Any value above 1 reuses locals
    ''' left by the previous required metric in the same call.
    ''' </summary>
    Private m_FirstStepRequired(2) As Integer

    ''' <summary>
    ''' Binds the fractal, compiles Instructions, and prepares the per-metric flags and step codes.
    ''' Rerun it whenever Instructions, any Metric or the fractal changes, because Group and the
    ''' step codes are derived here.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal)
        ' Try to compile the instructions.
        ' Must be called once before any call to ComputeTriangleMetric.
        Dim iFirstRequired As Integer = -1
        Dim i As Integer

        Me.m_Fractal = f
        Me.m_IsDefaultInstructions = (Me.Instructions = Default_Instructions)
        With Me.ComplexExpr
            ' Build a table of operands.
            Dim symbols As ArrayList = CType(CompilerTools.DefaultLiteralArray().Clone, ArrayList)
            Dim symboltable As New ComplexExpr.ComplexSymbolTable
            ' Set operand value to zero (not required).
            ComplexExpr.ComplexSymbol.ClearSymbols(Me.m_Operands)
            ' Add our operands to the table.
            symboltable.Add(symbols)
            ' The four operands are added after the literals, so the compiled expression can refer
            ' to metric and to p1 through p3 by name.
            symboltable.Add(Me.m_Operands)
            ' Compile the expression.
            .Compile(Me.Instructions, symboltable)
            ' On failure, the required flags and step codes keep whatever an earlier successful
            ' Solidify left. ComputeTriangleMetric never reads m_IsValid; callers see it through
            ' IsValid.
            Me.m_IsValid = .IsValid
            If Me.m_IsValid = True Then
                ' All identified operands must be solved for.
                For i = 0 To 2
                    Me.m_ValueOperandDescriptor(i).Solidify(Me.ComplexExpr)
                Next

                ' Set the processing order.
                For i = 0 To 2
                    With Me.Metric(i)
                        If Me.m_ValueOperandDescriptor(i).IsRequired = True Then
                            ' Group is looked up from Type in the descriptor table and cached on
                            ' the metric; ComputeTriangleMetric branches on this cached value.
                            .Group = TriangleMetric.MetricTypeDescriptors()(.Type).Group
                            If iFirstRequired < 0 Then
                                ' The first required metric has nothing to reuse, so it always
                                ' starts from the base points.
                                Me.m_FirstStepRequired(i) = 1
                            ElseIf Me.Metric(iFirstRequired).BaseVertexA <> .BaseVertexA _
                                    OrElse Me.Metric(iFirstRequired).BaseVertexB <> .BaseVertexB _
                                    OrElse Me.Metric(iFirstRequired).BaseVertexC <> .BaseVertexC _
                                    OrElse Me.Metric(iFirstRequired).BasePedal <> .BasePedal Then
                                ' Different base vertices or pedal point mean different triangle
                                ' corners, so everything is recomputed.
                                Me.m_FirstStepRequired(i) = 1
                            ElseIf Me.Metric(iFirstRequired).Partition <> .Partition Then
                                ' Same base points, so z0, z1, z2 and z11 from the previous metric
                                ' are reused and work starts at the partition step.
                                Me.m_FirstStepRequired(i) = 2
                            ElseIf Me.Metric(iFirstRequired).PartitionVertexA <> .PartitionVertexA _
                                    OrElse Me.Metric(iFirstRequired).PartitionVertexB <> .PartitionVertexB _
                                    OrElse Me.Metric(iFirstRequired).PartitionVertexC <> .PartitionVertexC Then
                                ' Same partition as well, so the partition points z3 to z5 and z12
                                ' to z14 are reused and only the choice of triangle vertices is
                                ' redone.
                                Me.m_FirstStepRequired(i) = 3
                            ElseIf Me.Metric(iFirstRequired).Group <> .Group Then
                                ' Same vertices ptA to ptC but a different group, so the group
                                ' points are rebuilt from the previous metric's vertices.
                                Me.m_FirstStepRequired(i) = 4
                            Else
                                ' Everything up to the group matches, so only the final Type
                                ' selection runs, reusing distances and group points. Example: two
                                ' metrics that differ only in Type, with both types in one group,
                                ' give the second one code 5.
                                Me.m_FirstStepRequired(i) = 5
                            End If
                            ' Indicate as processed.
                            iFirstRequired = i
                        End If
                    End With
                Next i
            Else
                ' A compile failure is reported but not thrown, and m_IsValid stays False.
                DebugOutput.Alert("Compile of Triangle Metric failed.")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the last Solidify compiled Instructions.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return Me.m_IsValid
    End Function

    ''' <summary>
    ''' Fills value and z for the orbit point at orbitIndex; the wraparound below treats orbit
    ''' indices as running from 1 to OrbitCount. Locals start at zero on each call and persist
    ''' across the three loop iterations, which is what lets later metrics jump past steps via
    ''' m_FirstStepRequired.
    ''' </summary>
    Public Sub ComputeTriangleMetric(ByVal orbitIndex As Integer, ByRef value As Double, ByRef z As ComplexNumber)
        Dim outZ As ComplexNumber
        Dim outValue As Double
        Dim p1i As Integer
        ' z0, z1 and z2 are the base triangle corners A, B and C, and z11 is the base pedal point.
        ' z3, z4 and z5 and z12, z13 and z14 are the partition points offered as D, E, F and C1,
        ' C2, C3.
        Dim z0, z1, z2, z3, z4, z5 As ComplexNumber
        Dim z11, z12, z13, z14 As ComplexNumber
        ' ptA, ptB and ptC form the triangle actually measured. ptM, ptN and ptO are per-side
        ' derived points (midpoints, feet, excentres or apexes), and ptQ is a derived centre.
        Dim ptA, ptB, ptC, ptD, ptE, ptF As ComplexNumber
        Dim ptM, ptN, ptO, ptQ, ptMid As ComplexNumber
        Dim c0, c1, c2 As Double
        Dim prodSides, sumSides As Double
        Dim u0a, u0b As Double
        Dim denom As Double
        Dim vecAB, vecBC, vecCA As ComplexNumber
        ' In the group steps, distAB, distBC and distCA hold the lengths of the sides opposite
        ' ptA, ptB and ptC (|C−B|, |A−C|, |B−A|), whatever their names suggest.
        Dim distAB, distBC, distCA As Double
        Dim lineBC, lineCA, lineAB As LineR
        Dim perpBC, perpCA, perpAB As LineR

        ' Example: PointsRequired 4 with a three-point orbit takes this branch on every call.
        If Me.m_Fractal.OrbitCount < Me.PointsRequired Then
            Select Case Me.OnFewerReturnValue
                Case ReturnValueType.OrbitPoint
                    ' The orbit point still passes through the MetricValueExpr reduction at the
                    ' exit label, whereas Infinity and Zero return fixed results without it.
                    outZ = Me.m_Fractal.Orbit(orbitIndex).Point
                    GoTo lbl_ExitComputeTriangleMetric
                Case ReturnValueType.Infinity
                    value = Double.PositiveInfinity
                    z = ComplexConstants.ComplexInfinity
                    Exit Sub
                Case ReturnValueType.Zero
                    value = 0
                    z = ComplexConstants.ComplexZero
                    Exit Sub
            End Select
        End If
        ' Evaluate metric.
        Dim m As Integer
        ' Only metrics whose operand the expression references are computed; skipped ones keep
        ' their previous operand data.
        For m = 0 To 2
            With Me.Metric(m)
                If Me.m_ValueOperandDescriptor(m).IsRequired = True Then

                    ' Compute the requested triangle metric.
                    Select Case Me.m_FirstStepRequired(m)
                        ' Code 1, and any unset code, falls through to the base-point computation.
                        ' Codes 2 to 5 jump to later labels and reuse locals from the previous
                        ' required metric.
                        Case 1
                        Case 2
                            GoTo lbl_Partition
                        Case 3
                            GoTo lbl_PartitionVertex
                        Case 4
                            GoTo lbl_ValueGroup
                        Case 5
                            GoTo lbl_ValueFinal
                    End Select

                    ' Compute the base points.
                    If .BaseVertexA = TriangleMetric.BasePoint.Origin Then
                        z0.R = 0
                        z0.I = 0
                    Else
                        ' Maps the base vertex choice to an orbit index relative to orbitIndex,
                        ' from three before it to three after it.
                        Select Case .BaseVertexA
                            Case TriangleMetric.BasePoint.OrbitN
                                p1i = orbitIndex
                            Case TriangleMetric.BasePoint.OrbitNSub1
                                p1i = orbitIndex - 1
                            Case TriangleMetric.BasePoint.OrbitNSub2
                                p1i = orbitIndex - 2
                            Case TriangleMetric.BasePoint.OrbitNSub3
                                p1i = orbitIndex - 3
                            Case TriangleMetric.BasePoint.Orbit3
                                p1i = orbitIndex + 3
                            Case TriangleMetric.BasePoint.Orbit2
                                p1i = orbitIndex + 2
                            Case TriangleMetric.BasePoint.Orbit1
                                p1i = orbitIndex + 1
                        End Select
                        ' Wraps once in each direction to stay inside 1 to OrbitCount. Example:
                        ' OrbitCount 10, orbitIndex 2 and OrbitNSub3 give −1, then 9; orbitIndex 9
                        ' with Orbit3 gives 12, then 2. A single adjustment is enough when
                        ' OrbitCount is at least 3.
                        If p1i <= 0 Then
                            p1i = p1i + Me.m_Fractal.OrbitCount
                        End If
                        If p1i > Me.m_Fractal.OrbitCount Then
                            p1i = p1i - Me.m_Fractal.OrbitCount
                        End If
                        z0 = Me.m_Fractal.Orbit(p1i).Point
                    End If
                    ' Vertices B and C and the pedal point below repeat the same offset and
                    ' wraparound rules, filling z1, z2 and z11.
                    If .BaseVertexB = TriangleMetric.BasePoint.Origin Then
                        z1.R = 0
                        z1.I = 0
                    Else
                        Select Case .BaseVertexB
                            Case TriangleMetric.BasePoint.OrbitN
                                p1i = orbitIndex
                            Case TriangleMetric.BasePoint.OrbitNSub1
                                p1i = orbitIndex - 1
                            Case TriangleMetric.BasePoint.OrbitNSub2
                                p1i = orbitIndex - 2
                            Case TriangleMetric.BasePoint.OrbitNSub3
                                p1i = orbitIndex - 3
                            Case TriangleMetric.BasePoint.Orbit3
                                p1i = orbitIndex + 3
                            Case TriangleMetric.BasePoint.Orbit2
                                p1i = orbitIndex + 2
                            Case TriangleMetric.BasePoint.Orbit1
                                p1i = orbitIndex + 1
                        End Select
                        If p1i <= 0 Then
                            p1i = p1i + Me.m_Fractal.OrbitCount
                        End If
                        If p1i > Me.m_Fractal.OrbitCount Then
                            p1i = p1i - Me.m_Fractal.OrbitCount
                        End If
                        z1 = Me.m_Fractal.Orbit(p1i).Point
                    End If
                    If .BaseVertexC = TriangleMetric.BasePoint.Origin Then
                        z2.R = 0
                        z2.I = 0
                    Else
                        Select Case .BaseVertexC
                            Case TriangleMetric.BasePoint.OrbitN
                                p1i = orbitIndex
                            Case TriangleMetric.BasePoint.OrbitNSub1
                                p1i = orbitIndex - 1
                            Case TriangleMetric.BasePoint.OrbitNSub2
                                p1i = orbitIndex - 2
                            Case TriangleMetric.BasePoint.OrbitNSub3
                                p1i = orbitIndex - 3
                            Case TriangleMetric.BasePoint.Orbit3
                                p1i = orbitIndex + 3
                            Case TriangleMetric.BasePoint.Orbit2
                                p1i = orbitIndex + 2
                            Case TriangleMetric.BasePoint.Orbit1
                                p1i = orbitIndex + 1
                        End Select
                        If p1i <= 0 Then
                            p1i = p1i + Me.m_Fractal.OrbitCount
                        End If
                        If p1i > Me.m_Fractal.OrbitCount Then
                            p1i = p1i - Me.m_Fractal.OrbitCount
                        End If
                        z2 = Me.m_Fractal.Orbit(p1i).Point
                    End If
                    ' Base, pedal.
                    If .BasePedal = TriangleMetric.BasePoint.Origin Then
                        z11.R = 0
                        z11.I = 0
                    Else
                        Select Case .BasePedal
                            Case TriangleMetric.BasePoint.OrbitN
                                p1i = orbitIndex
                            Case TriangleMetric.BasePoint.OrbitNSub1
                                p1i = orbitIndex - 1
                            Case TriangleMetric.BasePoint.OrbitNSub2
                                p1i = orbitIndex - 2
                            Case TriangleMetric.BasePoint.OrbitNSub3
                                p1i = orbitIndex - 3
                            Case TriangleMetric.BasePoint.Orbit3
                                p1i = orbitIndex + 3
                            Case TriangleMetric.BasePoint.Orbit2
                                p1i = orbitIndex + 2
                            Case TriangleMetric.BasePoint.Orbit1
                                p1i = orbitIndex + 1
                        End Select
                        If p1i <= 0 Then
                            p1i = p1i + Me.m_Fractal.OrbitCount
                        End If
                        If p1i > Me.m_Fractal.OrbitCount Then
                            p1i = p1i - Me.m_Fractal.OrbitCount
                        End If
                        z11 = Me.m_Fractal.Orbit(p1i).Point
                    End If

                    ' Extra sub partitioned points.
lbl_Partition:
                    ' Partition points are built from the base triangle z0, z1, z2. Each case
                    ' leaves D, E, F in z3 to z5 and its centres in z12 and z13.
                    Select Case .Partition
                        ' Leaves the partition points as they were: zero at the start of a call,
                        ' or whatever an earlier metric in this call set.
                        Case TriangleMetric.PartitionType.None
                            ' Does nothing - but this Case statement provides a symatic for
                            ' readability.
                        Case TriangleMetric.PartitionType.Centroid
                            ' Midpoints.
                            z3.R = (z1.R + z2.R) / 2
                            z3.I = (z1.I + z2.I) / 2
                            z4.R = (z0.R + z2.R) / 2
                            z4.I = (z0.I + z2.I) / 2
                            z5.R = (z0.R + z1.R) / 2
                            z5.I = (z0.I + z1.I) / 2
                            ' Centroid.
                            z12.R = (z0.R + z1.R + z2.R) / 3
                            ' D, E and F are the midpoints of the sides opposite z0, z1 and z2,
                            ' and C1 is the centroid; for corners (0,0), (2,0) and (0,2) the
                            ' centroid is (2/3, 2/3).
                            z12.I = (z0.I + z1.I + z2.I) / 3
                        Case TriangleMetric.PartitionType.CircumCenter
                            ' Midpoints.
                            z3.R = (z1.R + z2.R) / 2
                            z3.I = (z1.I + z2.I) / 2
                            z4.R = (z0.R + z2.R) / 2
                            z4.I = (z0.I + z2.I) / 2
                            z5.R = (z0.R + z1.R) / 2
                            z5.I = (z0.I + z1.I) / 2
                            ' Circum Center.
                            c0 = (z0.R - z1.R) * (z0.R + z1.R) + (z0.I - z1.I) * (z0.I + z1.I)
                            c1 = (z1.R - z2.R) * (z1.R + z2.R) + (z1.I - z2.I) * (z1.I + z2.I)
                            c2 = (((z0.R - z1.R) * (z1.I - z2.I)) - ((z1.R - z2.R) * (z0.I - z1.I))) * 2
                            ' A c2 near zero means the three corners are collinear, so no
                            ' circumcentre exists and the error fallback is used.
                            If Math.Abs(c2) < m_Eps Then GoTo tagOrbit
                            z12.R = ((c0 * (z1.I - z2.I)) - (c1 * (z0.I - z1.I))) / c2
                            z12.I = ((c1 * (z0.R - z1.R)) - (c0 * (z1.R - z2.R))) / c2
                            ' Orbit Centroid.
                            z13.R = (z0.R + z1.R + z2.R) / 3
                            ' C2 is the centroid here, since C1 holds the circumcentre.
                            z13.I = (z0.I + z1.I + z2.I) / 3
                        ' These four cases share one construction: cevian feet that divide each
                        ' side by weights taken from the adjacent sides, followed by the
                        ' intersection of two cevians.
                        Case TriangleMetric.PartitionType.InCenter, _
                                TriangleMetric.PartitionType.ExCenter, _
                                TriangleMetric.PartitionType.SymmedianPoint, _
                                TriangleMetric.PartitionType.GergonnePoint
                            ' Line AB.
                            vecAB.R = z2.R - z1.R
                            vecAB.I = z2.I - z1.I
                            ' Line BC.
                            vecBC.R = z0.R - z2.R
                            vecBC.I = z0.I - z2.I
                            ' Line CA.
                            vecCA.R = z1.R - z0.R
                            vecCA.I = z1.I - z0.I
                            ' Calculate line distances.
                            distAB = (vecAB.R * vecAB.R) + (vecAB.I * vecAB.I)
                            distBC = (vecBC.R * vecBC.R) + (vecBC.I * vecBC.I)
                            distCA = (vecCA.R * vecCA.R) + (vecCA.I * vecCA.I)
                            ' Squared lengths are kept for the symmedian point, whose feet divide
                            ' each side in the ratio of the squared adjacent sides; the other
                            ' cases use plain lengths, which gives angle bisector feet. Here
                            ' distAB is |z2−z1|, the side opposite z0.
                            If .Partition <> TriangleMetric.PartitionType.SymmedianPoint Then
                                distAB = Math.Sqrt(distAB)
                                distBC = Math.Sqrt(distBC)
                                distCA = Math.Sqrt(distCA)
                            End If
                            ' Any side shorter than m_Eps (compared as a squared length in the
                            ' symmedian case) is treated as degenerate.
                            If distAB < m_Eps Then GoTo tagOrbit
                            If distBC < m_Eps Then GoTo tagOrbit
                            If distCA < m_Eps Then GoTo tagOrbit
                            ' z3 lies on z1→z2 at the fraction distCA/(distBC+distCA), that is
                            ' |z0z1| weighed against |z0z2|. Example: with |z1z2| = 3, |z0z1| = 5
                            ' and |z0z2| = 4, z3 sits 5/9 of the way from z1.
                            denom = distCA / (distBC + distCA)
                            z3.R = z1.R + ((z2.R - z1.R) * denom)
                            z3.I = z1.I + ((z2.I - z1.I) * denom)
                            denom = distAB / (distCA + distAB)
                            z4.R = z2.R + ((z0.R - z2.R) * denom)
                            z4.I = z2.I + ((z0.I - z2.I) * denom)
                            denom = distBC / (distAB + distBC)
                            z5.R = z0.R + ((z1.R - z0.R) * denom)
                            z5.I = z0.I + ((z1.I - z0.I) * denom)
                            ' Each line is stored as A·x + B·y + C = 0 through two points. lineAB
                            ' runs through z0 and z3, lineBC through z1 and z4, and lineCA through
                            ' z2 and z5.
                            lineAB.A = (z0.I - z3.I)
                            lineAB.B = (z3.R - z0.R)
                            lineAB.C = (z0.R * z3.I) - (z0.I * z3.R)
                            lineBC.A = (z1.I - z4.I)
                            lineBC.B = (z4.R - z1.R)
                            lineBC.C = (z1.R * z4.I) - (z1.I * z4.R)
                            lineCA.A = (z2.I - z5.I)
                            lineCA.B = (z5.R - z2.R)
                            lineCA.C = (z2.R * z5.I) - (z2.I * z5.R)
                            ' For excentres, the line perpendicular to an interior bisector at a
                            ' vertex is that vertex's exterior bisector. Intersecting it with
                            ' another corner's interior bisector gives an excentre, which replaces
                            ' the foot in z3, z4 or z5.
                            If .Partition = TriangleMetric.PartitionType.ExCenter Then
                                ' Get exterior bisectors.
                                perpAB.A = lineBC.B
                                perpAB.B = -lineBC.A
                                ' perpAB passes through z1 perpendicular to lineBC; where it meets
                                ' lineAB (the bisector from z0) is the excentre opposite z0.
                                perpAB.C = (lineBC.A * z1.I) - (lineBC.B * z1.R)
                                denom = (perpAB.A * lineAB.B) - (perpAB.B * lineAB.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                z3.R = ((perpAB.B * lineAB.C) - (perpAB.C * lineAB.B)) / denom
                                z3.I = ((perpAB.C * lineAB.A) - (perpAB.A * lineAB.C)) / denom
                                perpBC.A = lineCA.B
                                perpBC.B = -lineCA.A
                                perpBC.C = (lineCA.A * z2.I) - (lineCA.B * z2.R)
                                denom = (perpBC.A * lineBC.B) - (perpBC.B * lineBC.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                z4.R = ((perpBC.B * lineBC.C) - (perpBC.C * lineBC.B)) / denom
                                z4.I = ((perpBC.C * lineBC.A) - (perpBC.A * lineBC.C)) / denom
                                perpCA.A = lineAB.B
                                perpCA.B = -lineAB.A
                                perpCA.C = (lineAB.A * z0.I) - (lineAB.B * z0.R)
                                denom = (perpCA.A * lineCA.B) - (perpCA.B * lineCA.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                z5.R = ((perpCA.B * lineCA.C) - (perpCA.C * lineCA.B)) / denom
                                z5.I = ((perpCA.C * lineCA.A) - (perpCA.A * lineCA.C)) / denom
                            End If
                            ' Intersecting lines.
                            denom = (lineAB.A * lineBC.B) - (lineAB.B * lineBC.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            ' Cramer's rule for the two line equations; every line intersection in
                            ' this method uses the same pattern. z12 is where the cevians from z0
                            ' and z1 meet. In the ExCenter case it is still the interior-bisector
                            ' point, because lineAB and lineBC were not replaced.
                            z12.R = ((lineAB.B * lineBC.C) - (lineAB.C * lineBC.B)) / denom
                            z12.I = ((lineAB.C * lineBC.A) - (lineAB.A * lineBC.C)) / denom
                            ' Gergonne: drop perpendiculars from the incentre in z12 onto each
                            ' side to find the touch points, then intersect the cevians from z0
                            ' and z1 to those points.
                            If .Partition = TriangleMetric.PartitionType.GergonnePoint Then
                                ' Line AB.
                                perpAB.A = z1.I - z2.I
                                perpAB.B = z2.R - z1.R
                                ' perpAB is the side line z1–z2 itself, and lineAB becomes the
                                ' perpendicular to it through z12; their intersection is the foot
                                ' z3.
                                perpAB.C = (z1.R * z2.I) - (z1.I * z2.R)
                                lineAB.A = perpAB.B
                                lineAB.B = -perpAB.A
                                lineAB.C = (perpAB.A * z12.I) - (perpAB.B * z12.R)
                                denom = (perpAB.A * lineAB.B) - (perpAB.B * lineAB.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                z3.R = ((perpAB.B * lineAB.C) - (perpAB.C * lineAB.B)) / denom
                                z3.I = ((perpAB.C * lineAB.A) - (perpAB.A * lineAB.C)) / denom
                                ' Line BC.
                                perpBC.A = z0.I - z2.I
                                perpBC.B = z2.R - z0.R
                                perpBC.C = (z0.R * z2.I) - (z0.I * z2.R)
                                lineBC.A = perpBC.B
                                lineBC.B = -perpBC.A
                                lineBC.C = (perpBC.A * z12.I) - (perpBC.B * z12.R)
                                denom = (perpBC.A * lineBC.B) - (perpBC.B * lineBC.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                z4.R = ((perpBC.B * lineBC.C) - (perpBC.C * lineBC.B)) / denom
                                z4.I = ((perpBC.C * lineBC.A) - (perpBC.A * lineBC.C)) / denom
                                ' Line CA.
                                perpCA.A = z0.I - z1.I
                                perpCA.B = z1.R - z0.R
                                perpCA.C = (z0.R * z1.I) - (z0.I * z1.R)
                                lineCA.A = perpCA.B
                                lineCA.B = -perpCA.A
                                lineCA.C = (perpCA.A * z12.I) - (perpCA.B * z12.R)
                                denom = (perpCA.A * lineCA.B) - (perpCA.B * lineCA.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                z5.R = ((perpCA.B * lineCA.C) - (perpCA.C * lineCA.B)) / denom
                                z5.I = ((perpCA.C * lineCA.A) - (perpCA.A * lineCA.C)) / denom

                                ' Line AD.
                                lineAB.A = (z0.I - z3.I)
                                lineAB.B = (z3.R - z0.R)
                                lineAB.C = (z0.R * z3.I) - (z0.I * z3.R)
                                ' Line BE.
                                lineBC.A = (z1.I - z4.I)
                                lineBC.B = (z4.R - z1.R)
                                lineBC.C = (z1.R * z4.I) - (z1.I * z4.R)
                                ' Intersection.
                                denom = (lineAB.A * lineBC.B) - (lineAB.B * lineBC.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                ' The incentre moves to z13 (C2) before z12 (C1) is overwritten
                                ' with the Gergonne point.
                                z13 = z12
                                z12.R = ((lineAB.B * lineBC.C) - (lineAB.C * lineBC.B)) / denom
                                z12.I = ((lineAB.C * lineBC.A) - (lineAB.A * lineBC.C)) / denom
                            End If
                        Case TriangleMetric.PartitionType.OrthoCenter, _
                                TriangleMetric.PartitionType.Pedal
                            ' The orthocentre case drops perpendiculars from each opposite corner,
                            ' while Pedal drops all three from the pedal point z11, so D, E and F
                            ' become the pedal triangle.
                            If .Partition = TriangleMetric.PartitionType.OrthoCenter Then
                                ' Perpendicular.
                                z3 = z0
                                z4 = z1
                                z5 = z2
                            Else
                                ' Pedal.
                                z3 = z11
                                z4 = z11
                                z5 = z11
                            End If
                            ' Get altitude lines.
                            perpAB.A = (z1.I - z2.I)
                            perpAB.B = (z2.R - z1.R)
                            perpAB.C = (z1.R * z2.I) - (z1.I * z2.R)
                            lineAB.A = perpAB.B
                            lineAB.B = -perpAB.A
                            ' lineAB is perpendicular to side z1–z2 and passes through z3, which
                            ' at this point holds the corner or pedal point chosen above.
                            lineAB.C = (perpAB.A * z3.I) - (perpAB.B * z3.R)
                            perpBC.A = (z0.I - z2.I)
                            perpBC.B = (z2.R - z0.R)
                            perpBC.C = (z0.R * z2.I) - (z0.I * z2.R)
                            lineBC.A = perpBC.B
                            lineBC.B = -perpBC.A
                            lineBC.C = (perpBC.A * z4.I) - (perpBC.B * z4.R)
                            perpCA.A = (z0.I - z1.I)
                            perpCA.B = (z1.R - z0.R)
                            perpCA.C = (z0.R * z1.I) - (z0.I * z1.R)
                            lineCA.A = perpCA.B
                            lineCA.B = -perpCA.A
                            lineCA.C = (perpCA.A * z5.I) - (perpCA.B * z5.R)
                            ' Get perpendicular foot points.
                            denom = (perpAB.A * lineAB.B) - (perpAB.B * lineAB.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            ' Each side's foot replaces z3, z4 or z5 once its perpendicular is
                            ' solved; a near-zero determinant means a zero-length side.
                            z3.R = ((perpAB.B * lineAB.C) - (perpAB.C * lineAB.B)) / denom
                            z3.I = ((perpAB.C * lineAB.A) - (perpAB.A * lineAB.C)) / denom
                            denom = (perpBC.A * lineBC.B) - (perpBC.B * lineBC.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            z4.R = ((perpBC.B * lineBC.C) - (perpBC.C * lineBC.B)) / denom
                            z4.I = ((perpBC.C * lineBC.A) - (perpBC.A * lineBC.C)) / denom
                            denom = (perpCA.A * lineCA.B) - (perpCA.B * lineCA.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            z5.R = ((perpCA.B * lineCA.C) - (perpCA.C * lineCA.B)) / denom
                            z5.I = ((perpCA.C * lineCA.A) - (perpCA.A * lineCA.C)) / denom
                            ' Two altitudes are enough for the orthocentre; for Pedal, C1 is the
                            ' pedal point itself.
                            If .Partition = TriangleMetric.PartitionType.OrthoCenter Then
                                ' Intersectiion of altitude lines.
                                denom = (lineAB.A * lineBC.B) - (lineAB.B * lineBC.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                z12.R = ((lineAB.B * lineBC.C) - (lineAB.C * lineBC.B)) / denom
                                z12.I = ((lineAB.C * lineBC.A) - (lineAB.A * lineBC.C)) / denom
                            Else
                                ' Pedal.
                                z12 = z11
                            End If
                            ' Centroid.
                            z13.R = (z0.R + z1.R + z2.R) / 3
                            ' C2 is the centroid in both cases.
                            z13.I = (z0.I + z1.I + z2.I) / 3
                    End Select

                    ' Map the partition vertexes.
lbl_PartitionVertex:
                    ' Picks the measured triangle from the nine points. What D, E, F, C1 and C2
                    ' hold depends on which partition ran; with None they keep earlier values.
                    Select Case .PartitionVertexA
                        Case TriangleMetric.PartitionPoint.A
                            ptA = z0
                        Case TriangleMetric.PartitionPoint.B
                            ptA = z1
                        Case TriangleMetric.PartitionPoint.C
                            ptA = z2
                        Case TriangleMetric.PartitionPoint.D
                            ptA = z3
                        Case TriangleMetric.PartitionPoint.E
                            ptA = z4
                        Case TriangleMetric.PartitionPoint.F
                            ptA = z5
                        Case TriangleMetric.PartitionPoint.C1
                            ptA = z12
                        Case TriangleMetric.PartitionPoint.C2
                            ptA = z13
                        Case TriangleMetric.PartitionPoint.C3
                            ptA = z14
                    End Select
                    Select Case .PartitionVertexB
                        Case TriangleMetric.PartitionPoint.A
                            ptB = z0
                        Case TriangleMetric.PartitionPoint.B
                            ptB = z1
                        Case TriangleMetric.PartitionPoint.C
                            ptB = z2
                        Case TriangleMetric.PartitionPoint.D
                            ptB = z3
                        Case TriangleMetric.PartitionPoint.E
                            ptB = z4
                        Case TriangleMetric.PartitionPoint.F
                            ptB = z5
                        Case TriangleMetric.PartitionPoint.C1
                            ptB = z12
                        Case TriangleMetric.PartitionPoint.C2
                            ptB = z13
                        Case TriangleMetric.PartitionPoint.C3
                            ptB = z14
                    End Select
                    Select Case .PartitionVertexC
                        Case TriangleMetric.PartitionPoint.A
                            ptC = z0
                        Case TriangleMetric.PartitionPoint.B
                            ptC = z1
                        Case TriangleMetric.PartitionPoint.C
                            ptC = z2
                        Case TriangleMetric.PartitionPoint.D
                            ptC = z3
                        Case TriangleMetric.PartitionPoint.E
                            ptC = z4
                        Case TriangleMetric.PartitionPoint.F
                            ptC = z5
                        Case TriangleMetric.PartitionPoint.C1
                            ptC = z12
                        Case TriangleMetric.PartitionPoint.C2
                            ptC = z13
                        Case TriangleMetric.PartitionPoint.C3
                            ptC = z14
                    End Select

                    ' Compute group points.
lbl_ValueGroup:
                    ' Builds the helper points each metric type reads: side lengths for Scalar,
                    ' and for the other groups per-side points in ptM, ptN and ptO plus a centre
                    ' in ptQ.
                    Select Case .Group
                        Case TriangleMetric.MetricGroup.Scalar
                            ' Triangle.
                            vecAB.R = ptC.R - ptB.R
                            vecAB.I = ptC.I - ptB.I
                            vecBC.R = ptA.R - ptC.R
                            vecBC.I = ptA.I - ptC.I
                            vecCA.R = ptB.R - ptA.R
                            vecCA.I = ptB.I - ptA.I
                            ' distAB = |ptC−ptB|, distBC = |ptA−ptC| and distCA = |ptB−ptA|; these
                            ' are the sides opposite ptA, ptB and ptC, called a, b and c in the
                            ' comments below.
                            distAB = Math.Sqrt((vecAB.R * vecAB.R) + (vecAB.I * vecAB.I))
                            distBC = Math.Sqrt((vecBC.R * vecBC.R) + (vecBC.I * vecBC.I))
                            distCA = Math.Sqrt((vecCA.R * vecCA.R) + (vecCA.I * vecCA.I))
                            If distAB < m_Eps Then GoTo tagOrbit
                            If distBC < m_Eps Then GoTo tagOrbit
                            If distCA < m_Eps Then GoTo tagOrbit
                            ' A cross product of two sides near zero means the corners are
                            ' collinear.
                            If Math.Abs((vecAB.I * vecBC.R) - (vecAB.R * vecBC.I)) < m_Eps Then GoTo tagOrbit
                            ' c0, c1 and c2 are b+c−a, c+a−b and a+b−c, which is twice s−a, s−b
                            ' and s−c for semiperimeter s, and all three must be positive. Example
                            ' 3-4-5 (a = 3, b = 4, c = 5): 6, 4 and 2.
                            c0 = (distBC + distCA - distAB)
                            c1 = (distCA + distAB - distBC)
                            c2 = (distAB + distBC - distCA)
                            If c0 <= 0.0# Then GoTo tagOrbit
                            If c1 <= 0.0# Then GoTo tagOrbit
                            If c2 <= 0.0# Then GoTo tagOrbit
                            ' Example 3-4-5: prodSides = 48 and sumSides = 12. Both feed the
                            ' radius formulas in the final step.
                            prodSides = (c0 * c1 * c2)
                            sumSides = (distAB + distBC + distCA)
                        ' Nothing extra is needed, because the final step reads ptA, ptB and ptC
                        ' directly.
                        Case TriangleMetric.MetricGroup.Triangle
                            ' Maps with input (points).
                        Case TriangleMetric.MetricGroup.Centroid
                            ' Midpoints.
                            ptM.R = (ptB.R + ptC.R) / 2
                            ' ptM, ptN and ptO are the midpoints of the sides opposite ptA, ptB
                            ' and ptC; the median types subtract the vertex from these.
                            ptM.I = (ptB.I + ptC.I) / 2
                            ptN.R = (ptA.R + ptC.R) / 2
                            ptN.I = (ptA.I + ptC.I) / 2
                            ptO.R = (ptA.R + ptB.R) / 2
                            ptO.I = (ptA.I + ptB.I) / 2
                        Case TriangleMetric.MetricGroup.CircumCenter
                            ' Circum Center.
                            c0 = (ptA.R - ptB.R) * (ptA.R + ptB.R) + (ptA.I - ptB.I) * (ptA.I + ptB.I)
                            c1 = (ptB.R - ptC.R) * (ptB.R + ptC.R) + (ptB.I - ptC.I) * (ptB.I + ptC.I)
                            c2 = (((ptA.R - ptB.R) * (ptB.I - ptC.I)) - ((ptB.R - ptC.R) * (ptA.I - ptB.I))) * 2
                            ' Same circumcentre formula as in the partition step, now applied to
                            ' ptA, ptB and ptC; collinear corners take the error path.
                            If Math.Abs(c2) < m_Eps Then GoTo tagOrbit
                            ptQ.R = ((c0 * (ptB.I - ptC.I)) - (c1 * (ptA.I - ptB.I))) / c2
                            ptQ.I = ((c1 * (ptA.R - ptB.R)) - (c0 * (ptB.R - ptC.R))) / c2
                            ' Midpoints.
                            ptM.R = (ptB.R + ptC.R) / 2
                            ptM.I = (ptB.I + ptC.I) / 2
                            ptN.R = (ptA.R + ptC.R) / 2
                            ptN.I = (ptA.I + ptC.I) / 2
                            ptO.R = (ptA.R + ptB.R) / 2
                            ptO.I = (ptA.I + ptB.I) / 2
                        Case TriangleMetric.MetricGroup.NinePointCenter
                            ' Midpoints.
                            ptM.R = (ptB.R + ptC.R) / 2
                            ptM.I = (ptB.I + ptC.I) / 2
                            ptN.R = (ptA.R + ptC.R) / 2
                            ptN.I = (ptA.I + ptC.I) / 2
                            ptO.R = (ptA.R + ptB.R) / 2
                            ptO.I = (ptA.I + ptB.I) / 2
                            ' Circum-center of the midpoints.
                            c0 = (ptM.R - ptN.R) * (ptM.R + ptN.R) + (ptM.I - ptN.I) * (ptM.I + ptN.I)
                            ' The nine-point centre is the circumcentre of the medial triangle, so
                            ' the same formula runs on the three midpoints.
                            c1 = (ptN.R - ptO.R) * (ptN.R + ptO.R) + (ptN.I - ptO.I) * (ptN.I + ptO.I)
                            c2 = (((ptM.R - ptN.R) * (ptN.I - ptO.I)) - ((ptN.R - ptO.R) * (ptM.I - ptN.I))) * 2
                            If Math.Abs(c2) < m_Eps Then GoTo tagOrbit
                            ptQ.R = ((c0 * (ptN.I - ptO.I)) - (c1 * (ptM.I - ptN.I))) / c2
                            ptQ.I = ((c1 * (ptM.R - ptN.R)) - (c0 * (ptN.R - ptO.R))) / c2
                        Case TriangleMetric.MetricGroup.InCenter, _
                                TriangleMetric.MetricGroup.ExCenter, _
                                TriangleMetric.MetricGroup.SymmedianPoint, _
                                TriangleMetric.MetricGroup.SpiekerCenter, _
                                TriangleMetric.MetricGroup.GergonnePoint
                            ' The Spieker centre is the incentre of the medial triangle, so the
                            ' bisector construction runs on the midpoints D, E and F; the other
                            ' groups use the vertices themselves.
                            If .Group = TriangleMetric.MetricGroup.SpiekerCenter Then
                                ' Midpoints.
                                ptD.R = (ptB.R + ptC.R) / 2
                                ptD.I = (ptB.I + ptC.I) / 2
                                ptE.R = (ptA.R + ptC.R) / 2
                                ptE.I = (ptA.I + ptC.I) / 2
                                ptF.R = (ptA.R + ptB.R) / 2
                                ptF.I = (ptA.I + ptB.I) / 2
                            Else
                                ' Line Vertexies.
                                ptD = ptA
                                ptE = ptB
                                ptF = ptC
                            End If
                            ' Line AB.
                            vecAB.R = ptF.R - ptE.R
                            vecAB.I = ptF.I - ptE.I
                            ' Line BC.
                            vecBC.R = ptD.R - ptF.R
                            vecBC.I = ptD.I - ptF.I
                            ' Line CA.
                            vecCA.R = ptE.R - ptD.R
                            vecCA.I = ptE.I - ptD.I
                            ' Calculate distances.
                            distAB = (vecAB.R * vecAB.R) + (vecAB.I * vecAB.I)
                            distBC = (vecBC.R * vecBC.R) + (vecBC.I * vecBC.I)
                            distCA = (vecCA.R * vecCA.R) + (vecCA.I * vecCA.I)
                            ' Lengths are handled as in the partition step: vecAB is E→F, the side
                            ' opposite D, and the lengths stay squared for the symmedian group.
                            If .Group <> TriangleMetric.MetricGroup.SymmedianPoint Then
                                distAB = Math.Sqrt(distAB)
                                distBC = Math.Sqrt(distBC)
                                distCA = Math.Sqrt(distCA)
                            End If
                            ' Calculate partial triangle vertexies.
                            If distAB < m_Eps Then GoTo tagOrbit
                            If distBC < m_Eps Then GoTo tagOrbit
                            If distCA < m_Eps Then GoTo tagOrbit
                            ' ptM, ptN and ptO are the bisector or symmedian feet on the sides
                            ' opposite D, E and F, weighted the same way as z3 to z5 above.
                            denom = distCA / (distBC + distCA)
                            ptM.R = ptE.R + (vecAB.R * denom)
                            ptM.I = ptE.I + (vecAB.I * denom)
                            denom = distAB / (distCA + distAB)
                            ptN.R = ptF.R + (vecBC.R * denom)
                            ptN.I = ptF.I + (vecBC.I * denom)
                            denom = distBC / (distAB + distBC)
                            ptO.R = ptD.R + (vecCA.R * denom)
                            ptO.I = ptD.I + (vecCA.I * denom)

                            ' Calculate the intersecting lines.
                            lineAB.A = (ptD.I - ptM.I)
                            lineAB.B = (ptM.R - ptD.R)
                            lineAB.C = (ptD.R * ptM.I) - (ptD.I * ptM.R)
                            lineBC.A = (ptE.I - ptN.I)
                            lineBC.B = (ptN.R - ptE.R)
                            lineBC.C = (ptE.R * ptN.I) - (ptE.I * ptN.R)
                            lineCA.A = (ptF.I - ptO.I)
                            lineCA.B = (ptO.R - ptF.R)
                            lineCA.C = (ptF.R * ptO.I) - (ptF.I * ptO.R)
                            ' Excentres: the exterior bisector at ptB meets the bisector from ptA
                            ' at the excentre opposite ptA (ptM), and likewise for ptN and ptO.
                            ' This uses ptA to ptC, which equal D to F outside the Spieker group.
                            If .Group = TriangleMetric.MetricGroup.ExCenter Then
                                ' Get exterior bisectors.
                                perpAB.A = lineBC.B
                                perpAB.B = -lineBC.A
                                perpAB.C = (lineBC.A * ptB.I) - (lineBC.B * ptB.R)
                                denom = (perpAB.A * lineAB.B) - (perpAB.B * lineAB.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                ptM.R = ((perpAB.B * lineAB.C) - (perpAB.C * lineAB.B)) / denom
                                ptM.I = ((perpAB.C * lineAB.A) - (perpAB.A * lineAB.C)) / denom
                                perpBC.A = lineCA.B
                                perpBC.B = -lineCA.A
                                perpBC.C = (lineCA.A * ptC.I) - (lineCA.B * ptC.R)
                                denom = (perpBC.A * lineBC.B) - (perpBC.B * lineBC.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                ptN.R = ((perpBC.B * lineBC.C) - (perpBC.C * lineBC.B)) / denom
                                ptN.I = ((perpBC.C * lineBC.A) - (perpBC.A * lineBC.C)) / denom
                                perpCA.A = lineAB.B
                                perpCA.B = -lineAB.A
                                perpCA.C = (lineAB.A * ptA.I) - (lineAB.B * ptA.R)
                                denom = (perpCA.A * lineCA.B) - (perpCA.B * lineCA.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                ptO.R = ((perpCA.B * lineCA.C) - (perpCA.C * lineCA.B)) / denom
                                ptO.I = ((perpCA.C * lineCA.A) - (perpCA.A * lineCA.C)) / denom
                            End If

                            ' Centers.
                            If .Group = TriangleMetric.MetricGroup.ExCenter Then
                                ' Intersecting lines.
                                ptMid.R = (ptB.R + ptC.R) / 2
                                ptMid.I = (ptB.I + ptC.I) / 2
                                ' Lines from each excentre through the midpoint of the matching
                                ' side meet at the Mittenpunkt; two of them are intersected below
                                ' to give ptQ.
                                lineAB.A = (ptM.I - ptMid.I)
                                lineAB.B = (ptMid.R - ptM.R)
                                lineAB.C = (ptM.R * ptMid.I) - (ptM.I * ptMid.R)
                                ptMid.R = (ptA.R + ptC.R) / 2
                                ptMid.I = (ptA.I + ptC.I) / 2
                                lineBC.A = (ptN.I - ptMid.I)
                                lineBC.B = (ptMid.R - ptN.R)
                                lineBC.C = (ptN.R * ptMid.I) - (ptN.I * ptMid.R)
                            End If
                            ' Intersection.
                            denom = (lineAB.A * lineBC.B) - (lineAB.B * lineBC.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            ' ptQ is where the cevians from D and E meet. That is the incentre,
                            ' the symmedian point or the Spieker centre, or the Mittenpunkt in the
                            ' ExCenter group; it is also the incentre that the Gergonne branch
                            ' starts from.
                            ptQ.R = ((lineAB.B * lineBC.C) - (lineAB.C * lineBC.B)) / denom
                            ptQ.I = ((lineAB.C * lineBC.A) - (lineAB.A * lineBC.C)) / denom
                            ' Touch points on sides BC and CA come from perpendiculars through the
                            ' incentre ptQ. Cevians from ptA and ptB to those points meet at the
                            ' Gergonne point, which replaces ptQ, while ptO keeps its bisector
                            ' foot.
                            If .Group = TriangleMetric.MetricGroup.GergonnePoint Then
                                ' Get line.
                                perpAB.A = (ptB.I - ptC.I)
                                perpAB.B = (ptC.R - ptB.R)
                                perpAB.C = (ptB.R * ptC.I) - (ptB.I * ptC.R)
                                lineAB.A = perpAB.B
                                lineAB.B = -perpAB.A
                                lineAB.C = (perpAB.A * ptQ.I) - (perpAB.B * ptQ.R)
                                denom = (perpAB.A * lineAB.B) - (perpAB.B * lineAB.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                ptM.R = ((perpAB.B * lineAB.C) - (perpAB.C * lineAB.B)) / denom
                                ptM.I = ((perpAB.C * lineAB.A) - (perpAB.A * lineAB.C)) / denom
                                ' Get line.
                                perpBC.A = (ptA.I - ptC.I)
                                perpBC.B = (ptC.R - ptA.R)
                                perpBC.C = (ptA.R * ptC.I) - (ptA.I * ptC.R)
                                lineBC.A = perpBC.B
                                lineBC.B = -perpBC.A
                                lineBC.C = (perpBC.A * ptQ.I) - (perpBC.B * ptQ.R)
                                denom = (perpBC.A * lineBC.B) - (perpBC.B * lineBC.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                ptN.R = ((perpBC.B * lineBC.C) - (perpBC.C * lineBC.B)) / denom
                                ptN.I = ((perpBC.C * lineBC.A) - (perpBC.A * lineBC.C)) / denom
                                ' Intersecting lines.
                                lineAB.A = (ptA.I - ptM.I)
                                lineAB.B = (ptM.R - ptA.R)
                                lineAB.C = (ptA.R * ptM.I) - (ptA.I * ptM.R)
                                lineBC.A = (ptB.I - ptN.I)
                                lineBC.B = (ptN.R - ptB.R)
                                lineBC.C = (ptB.R * ptN.I) - (ptB.I * ptN.R)
                                denom = (lineAB.A * lineBC.B) - (lineAB.B * lineBC.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                ptQ.R = ((lineAB.B * lineBC.C) - (lineAB.C * lineBC.B)) / denom
                                ptQ.I = ((lineAB.C * lineBC.A) - (lineAB.A * lineBC.C)) / denom
                            End If
                        ' perpAB, perpBC and perpCA are the side lines opposite ptA, ptB and ptC.
                        ' The perpendiculars drop from the opposite vertex for OrthoCenter, or
                        ' from z11 for Pedal.
                        Case TriangleMetric.MetricGroup.OrthoCenter, _
                                TriangleMetric.MetricGroup.Pedal
                            ' Get altitude lines.
                            perpAB.A = (ptB.I - ptC.I)
                            perpAB.B = (ptC.R - ptB.R)
                            perpAB.C = (ptB.R * ptC.I) - (ptB.I * ptC.R)
                            If .Group = TriangleMetric.MetricGroup.OrthoCenter Then
                                lineAB.A = perpAB.B
                                lineAB.B = -perpAB.A
                                lineAB.C = (perpAB.A * ptA.I) - (perpAB.B * ptA.R)
                            Else
                                lineAB.A = perpAB.B
                                lineAB.B = -perpAB.A
                                ' The pedal point is the base pedal z11, not one of the mapped
                                ' vertices, so the PartitionVertex choices do not move it.
                                lineAB.C = (perpAB.A * z11.I) - (perpAB.B * z11.R)
                            End If
                            perpBC.A = (ptA.I - ptC.I)
                            perpBC.B = (ptC.R - ptA.R)
                            perpBC.C = (ptA.R * ptC.I) - (ptA.I * ptC.R)
                            If .Group = TriangleMetric.MetricGroup.OrthoCenter Then
                                lineBC.A = perpBC.B
                                lineBC.B = -perpBC.A
                                lineBC.C = (perpBC.A * ptB.I) - (perpBC.B * ptB.R)
                            Else
                                lineBC.A = perpBC.B
                                lineBC.B = -perpBC.A
                                lineBC.C = (perpBC.A * z11.I) - (perpBC.B * z11.R)
                            End If
                            perpCA.A = (ptA.I - ptB.I)
                            perpCA.B = (ptB.R - ptA.R)
                            perpCA.C = (ptA.R * ptB.I) - (ptA.I * ptB.R)
                            If .Group = TriangleMetric.MetricGroup.OrthoCenter Then
                                lineCA.A = perpCA.B
                                lineCA.B = -perpCA.A
                                lineCA.C = (perpCA.A * ptC.I) - (perpCA.B * ptC.R)
                            Else
                                lineCA.A = perpCA.B
                                lineCA.B = -perpCA.A
                                lineCA.C = (perpCA.A * z11.I) - (perpCA.B * z11.R)
                            End If
                            ' Get foot points.
                            denom = (perpAB.A * lineAB.B) - (perpAB.B * lineAB.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            ' Feet on each side: ptM on BC, ptN on CA and ptO on AB.
                            ptM.R = ((perpAB.B * lineAB.C) - (perpAB.C * lineAB.B)) / denom
                            ptM.I = ((perpAB.C * lineAB.A) - (perpAB.A * lineAB.C)) / denom
                            denom = (perpBC.A * lineBC.B) - (perpBC.B * lineBC.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            ptN.R = ((perpBC.B * lineBC.C) - (perpBC.C * lineBC.B)) / denom
                            ptN.I = ((perpBC.C * lineBC.A) - (perpBC.A * lineBC.C)) / denom
                            denom = (perpCA.A * lineCA.B) - (perpCA.B * lineCA.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            ptO.R = ((perpCA.B * lineCA.C) - (perpCA.C * lineCA.B)) / denom
                            ptO.I = ((perpCA.C * lineCA.A) - (perpCA.A * lineCA.C)) / denom
                            ' Only the orthocentre needs ptQ; the Pedal group leaves ptQ
                            ' unchanged.
                            If .Group = TriangleMetric.MetricGroup.OrthoCenter Then
                                ' Line intersections
                                denom = (lineAB.A * lineBC.B) - (lineAB.B * lineBC.A)
                                If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                                ptQ.R = ((lineAB.B * lineBC.C) - (lineAB.C * lineBC.B)) / denom
                                ptQ.I = ((lineAB.C * lineBC.A) - (lineAB.A * lineBC.C)) / denom
                            End If
                        ' Nagel point: cevians to the points where the excircles touch the sides.
                        Case TriangleMetric.MetricGroup.NagelPoint
                            ' Triangle.
                            vecAB.R = ptC.R - ptB.R
                            vecAB.I = ptC.I - ptB.I
                            vecBC.R = ptA.R - ptC.R
                            vecBC.I = ptA.I - ptC.I
                            vecCA.R = ptB.R - ptA.R
                            vecCA.I = ptB.I - ptA.I
                            ' Calculate distances.
                            distAB = Math.Sqrt((vecAB.R * vecAB.R) + (vecAB.I * vecAB.I))
                            distBC = Math.Sqrt((vecBC.R * vecBC.R) + (vecBC.I * vecBC.I))
                            distCA = Math.Sqrt((vecCA.R * vecCA.R) + (vecCA.I * vecCA.I))
                            If distAB < m_Eps Then GoTo tagOrbit
                            If distBC < m_Eps Then GoTo tagOrbit
                            If distCA < m_Eps Then GoTo tagOrbit
                            ' The fraction (a+b−c)/(2a) places ptM at distance s−c from ptB along
                            ' BC; ptN and ptO sit at s−a from ptC and s−b from ptA. Example 3-4-5:
                            ' 2/6, one third of the way from ptB to ptC.
                            denom = (distAB + distBC - distCA) / (2 * distAB)
                            ptM.R = ptB.R + (vecAB.R * denom)
                            ptM.I = ptB.I + (vecAB.I * denom)
                            denom = (distBC + distCA - distAB) / (2 * distBC)
                            ptN.R = ptC.R + (vecBC.R * denom)
                            ptN.I = ptC.I + (vecBC.I * denom)
                            denom = (distCA + distAB - distBC) / (2 * distCA)
                            ptO.R = ptA.R + (vecCA.R * denom)
                            ptO.I = ptA.I + (vecCA.I * denom)
                            ' Get line vectors.
                            lineAB.A = (ptA.I - ptM.I)
                            lineAB.B = (ptM.R - ptA.R)
                            lineAB.C = (ptA.R * ptM.I) - (ptA.I * ptM.R)
                            lineBC.A = (ptB.I - ptN.I)
                            lineBC.B = (ptN.R - ptB.R)
                            lineBC.C = (ptB.R * ptN.I) - (ptB.I * ptN.R)
                            lineCA.A = (ptC.I - ptO.I)
                            lineCA.B = (ptO.R - ptC.R)
                            lineCA.C = (ptC.R * ptO.I) - (ptC.I * ptO.R)
                            ' Get intersection.
                            denom = (lineAB.A * lineBC.B) - (lineAB.B * lineBC.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            ptQ.R = ((lineAB.B * lineBC.C) - (lineAB.C * lineBC.B)) / denom
                            ptQ.I = ((lineAB.C * lineBC.A) - (lineAB.A * lineBC.C)) / denom
                        ' Equilateral triangles are raised on each side. Lines from each vertex to
                        ' the opposite apex (isogonic) or to the opposite triangle's centre
                        ' (Napoleon) meet at ptQ.
                        Case TriangleMetric.MetricGroup.FirstIsogonicCenter, _
                                TriangleMetric.MetricGroup.SecondIsogonicCenter, _
                                TriangleMetric.MetricGroup.FirstNapoleonPoint, _
                                TriangleMetric.MetricGroup.SecondNapoleonPoint
                            ' c1 − c0 is the cross product (B−A)×(C−A). denom becomes −1 for a
                            ' counter-clockwise triangle and 1 otherwise, which places the First
                            ' variants' apexes outside the triangle.
                            c0 = (ptB.I - ptA.I) * (ptC.R - ptA.R)
                            c1 = (ptB.R - ptA.R) * (ptC.I - ptA.I)
                            If c0 < c1 Then
                                denom = -1
                            Else
                                denom = 1
                            End If
                            ' The Second variants flip the side, raising the equilateral triangles
                            ' inward.
                            If .Group = TriangleMetric.MetricGroup.SecondIsogonicCenter OrElse .Group = TriangleMetric.MetricGroup.SecondNapoleonPoint Then
                                denom = -denom
                            End If
                            ' AB build pt.
                            ptMid.R = (ptB.R + ptC.R) / 2
                            ptMid.I = (ptB.I + ptC.I) / 2
                            ' The apex sits sqrt(3) times the half side away from the midpoint, at
                            ' a right angle to the side. Example: ptB = (0,0) and ptC = (2,0) give
                            ' midpoint (1,0) and apex (1, ±1.732), two units from each end.
                            vecAB.R = (ptC.R - ptMid.R) * m_Sqr3
                            vecAB.I = (ptC.I - ptMid.I) * m_Sqr3
                            ptM.R = ptMid.R - (vecAB.I * denom)
                            ptM.I = ptMid.I + (vecAB.R * denom)
                            ' BC build pt.
                            ptMid.R = (ptC.R + ptA.R) / 2
                            ptMid.I = (ptC.I + ptA.I) / 2
                            vecBC.R = (ptA.R - ptMid.R) * m_Sqr3
                            vecBC.I = (ptA.I - ptMid.I) * m_Sqr3
                            ptN.R = ptMid.R - (vecBC.I * denom)
                            ptN.I = ptMid.I + (vecBC.R * denom)
                            ' CA build pt.
                            ptMid.R = (ptA.R + ptB.R) / 2
                            ptMid.I = (ptA.I + ptB.I) / 2
                            vecCA.R = (ptB.R - ptMid.R) * m_Sqr3
                            vecCA.I = (ptB.I - ptMid.I) * m_Sqr3
                            ptO.R = ptMid.R - (vecCA.I * denom)
                            ptO.I = ptMid.I + (vecCA.R * denom)
                            ' Polygon points.
                            If .Group = TriangleMetric.MetricGroup.FirstNapoleonPoint OrElse .Group = TriangleMetric.MetricGroup.SecondNapoleonPoint Then
                                ' For the Napoleon points, each apex is replaced by the centroid
                                ' of its equilateral triangle.
                                ptM.R = (ptM.R + ptB.R + ptC.R) / 3
                                ptM.I = (ptM.I + ptB.I + ptC.I) / 3
                                ptN.R = (ptA.R + ptN.R + ptC.R) / 3
                                ptN.I = (ptA.I + ptN.I + ptC.I) / 3
                                ptO.R = (ptA.R + ptB.R + ptO.R) / 3
                                ptO.I = (ptA.I + ptB.I + ptO.I) / 3
                            End If
                            ' Intersecting lines.
                            lineAB.A = (ptA.I - ptM.I)
                            lineAB.B = (ptM.R - ptA.R)
                            lineAB.C = (ptA.R * ptM.I) - (ptA.I * ptM.R)
                            lineBC.A = (ptB.I - ptN.I)
                            lineBC.B = (ptN.R - ptB.R)
                            lineBC.C = (ptB.R * ptN.I) - (ptB.I * ptN.R)
                            lineCA.A = (ptC.I - ptO.I)
                            lineCA.B = (ptO.R - ptC.R)
                            lineCA.C = (ptC.R * ptO.I) - (ptC.I * ptO.R)
                            denom = (lineAB.A * lineBC.B) - (lineAB.B * lineBC.A)
                            If Math.Abs(denom) < m_Eps Then GoTo tagOrbit
                            ptQ.R = ((lineAB.B * lineBC.C) - (lineAB.C * lineBC.B)) / denom
                            ptQ.I = ((lineAB.C * lineBC.A) - (lineAB.A * lineBC.C)) / denom
                    End Select

' Chooses the result from Type: scalar types set outValue, which is later turned into a vector,
' and the other types set outZ directly. Types that read c0 to c2, prodSides or sumSides get those
' values only from the Scalar branch above.
lbl_ValueFinal:
                    ' Compute the metric values.
                    Select Case .Type
                        Case TriangleMetric.MetricType.Perimeter
                            ' Perimeter = dist(ab)+dist(bc)+dist(ca)
                            outValue = distAB + distBC + distCA
                        Case TriangleMetric.MetricType.Area
                            ' Area.
                            outValue = Math.Abs(0.5 * ((ptA.R * (ptB.I - ptC.I)) + (ptB.R * (ptC.I - ptA.I)) + (ptC.R * (ptA.I - ptB.I))))
                        ' Circumradius abc/(4K), with area K = r·s, where u0a is the inradius r.
                        ' Example 3-4-5: r = 1, so 60/(2·1·12) = 2.5.
                        Case TriangleMetric.MetricType.CircumRadius
                            ' Circum Radius.
                            u0a = Math.Sqrt(prodSides / sumSides) / 2
                            outValue = distAB * distBC * distCA / (2 * u0a * sumSides)
                        ' Half the circumradius: 1.25 for the 3-4-5 example.
                        Case TriangleMetric.MetricType.NinePointRadius
                            u0a = Math.Sqrt(prodSides / sumSides) / 2
                            outValue = distAB * distBC * distCA / (4 * u0a * sumSides)
                        ' sqrt(prodSides/sumSides)/2 equals sqrt((s−a)(s−b)(s−c)/s), the inradius.
                        ' Example 3-4-5: sqrt(48/12)/2 = 1.
                        Case TriangleMetric.MetricType.InRadius
                            outValue = Math.Sqrt(prodSides / sumSides) / 2
                        ' abc divided by the perimeter, which equals 2Rr; 60/12 = 5 for the 3-4-5
                        ' example.
                        Case TriangleMetric.MetricType.CirclePower
                            outValue = distAB * distBC * distCA / sumSides
                        ' u0a is the inradius and u0b the semiperimeter, so the 3-4-5 example
                        ' gives (1 + 36)/4 = 9.25.
                        Case TriangleMetric.MetricType.ApolloniusCircleRadius
                            u0a = Math.Sqrt(prodSides / sumSides) / 2
                            u0b = sumSides / 2
                            ' Apollonius Centre radius.
                            outValue = (u0a * u0a + u0b * u0b) / (4 * u0a)
                        ' Exradius K/(s−a), computed as 2K over c0, c1 or c2. Example 3-4-5: area
                        ' 6 and c0 = 6, so ExRadiusA = 2.
                        Case TriangleMetric.MetricType.ExRadiusA, _
                                TriangleMetric.MetricType.ExRadiusB, _
                                TriangleMetric.MetricType.ExRadiusC
                            Select Case .Type
                                Case TriangleMetric.MetricType.ExRadiusA
                                    u0a = c0
                                Case TriangleMetric.MetricType.ExRadiusB
                                    u0a = c1
                                Case TriangleMetric.MetricType.ExRadiusC
                                    u0a = c2
                            End Select
                            u0b = Math.Abs(0.5 * ((ptA.R * (ptB.I - ptC.I)) + (ptB.R * (ptC.I - ptA.I)) + (ptC.R * (ptA.I - ptB.I))))
                            outValue = 2.0# * u0b / u0a
                        ' Ratios of side differences to side sums, using a, b and c in dist order;
                        ' 3-4-5 gives TangentAB = −1/7.
                        Case TriangleMetric.MetricType.TangentAB
                            outValue = (distAB - distBC) / (distAB + distBC)
                        Case TriangleMetric.MetricType.TangentBC
                            outValue = (distBC - distCA) / (distBC + distCA)
                        Case TriangleMetric.MetricType.TangentCA
                            outValue = (distCA - distAB) / (distCA + distAB)
                        ' (b − c)/a and its rotations. The result can be negative, and in the
                        ' Scalar group a negative value reverses the direction of the scaled
                        ' vector below.
                        Case TriangleMetric.MetricType.MollweideA
                            outValue = (distBC - distCA) / distAB
                        Case TriangleMetric.MetricType.MollweideB
                            outValue = (distCA - distAB) / distBC
                        Case TriangleMetric.MetricType.MollweideC
                            outValue = (distAB - distBC) / distCA
                        ' (b + c)/a and its rotations; 3-4-5 gives NewtonA = 3.
                        Case TriangleMetric.MetricType.NewtonA
                            outValue = (distBC + distCA) / distAB
                        Case TriangleMetric.MetricType.NewtonB
                            outValue = (distCA + distAB) / distBC
                        Case TriangleMetric.MetricType.NewtonC
                            outValue = (distAB + distBC) / distCA
                        ' Law of cosines, giving the angle at ptA opposite side a, in radians.
                        ' Example 3-4-5: acos(32/40) ≈ 0.6435.
                        Case TriangleMetric.MetricType.AngleA
                            outValue = Math.Acos(((distBC * distBC) + (distCA * distCA) - (distAB * distAB)) / (2 * distBC * distCA))
                        Case TriangleMetric.MetricType.AngleB
                            outValue = Math.Acos(((distAB * distAB) + (distCA * distCA) - (distBC * distBC)) / (2 * distAB * distCA))
                        Case TriangleMetric.MetricType.AngleC
                            outValue = Math.Acos(((distAB * distAB) + (distBC * distBC) - (distCA * distCA)) / (2 * distAB * distBC))
                        ' Vector types set outZ to a point or a difference, and outValue is
                        ' produced later by the reduction at the exit label.
                        Case TriangleMetric.MetricType.VertexA
                            outZ = ptA
                        Case TriangleMetric.MetricType.VertexB
                            outZ = ptB
                        Case TriangleMetric.MetricType.VertexC
                            outZ = ptC
                        ' Side vectors: SideA runs from ptB to ptC, the side opposite ptA.
                        Case TriangleMetric.MetricType.SideA
                            outZ.R = ptC.R - ptB.R
                            outZ.I = ptC.I - ptB.I
                        Case TriangleMetric.MetricType.SideB
                            outZ.R = ptA.R - ptC.R
                            outZ.I = ptA.I - ptC.I
                        Case TriangleMetric.MetricType.SideC
                            outZ.R = ptB.R - ptA.R
                            outZ.I = ptB.I - ptA.I
                        Case TriangleMetric.MetricType.Centroid
                            outZ.R = (ptA.R + ptB.R + ptC.R) / 3
                            outZ.I = (ptA.I + ptB.I + ptC.I) / 3
                        Case TriangleMetric.MetricType.CircumCenter
                            ' Circum Centre.
                            outZ = ptQ
                        ' Vector from the circumcentre to the midpoint of each side.
                        Case TriangleMetric.MetricType.PerpendicularBisectorA
                            outZ.R = ptM.R - ptQ.R
                            outZ.I = ptM.I - ptQ.I
                        Case TriangleMetric.MetricType.PerpendicularBisectorB
                            outZ.R = ptN.R - ptQ.R
                            outZ.I = ptN.I - ptQ.I
                        Case TriangleMetric.MetricType.PerpendicularBisectorC
                            outZ.R = ptO.R - ptQ.R
                            outZ.I = ptO.I - ptQ.I
                        Case TriangleMetric.MetricType.NinePointCenter
                            outZ = ptQ
                        Case TriangleMetric.MetricType.InCenter
                            outZ = ptQ
                        ' Excentres come from the per-side points of the ExCenter group.
                        Case TriangleMetric.MetricType.ExCenterA
                            outZ = ptM
                        Case TriangleMetric.MetricType.ExCenterB
                            outZ = ptN
                        Case TriangleMetric.MetricType.ExCenterC
                            outZ = ptO
                        Case TriangleMetric.MetricType.SymmedianPoint
                            outZ = ptQ
                        ' In the ExCenter group, ptQ holds the Mittenpunkt.
                        Case TriangleMetric.MetricType.Mittenpunkt
                            outZ = ptQ
                        Case TriangleMetric.MetricType.SpiekerCenter
                            outZ = ptQ
                        Case TriangleMetric.MetricType.GergonnePoint
                            outZ = ptQ
                        Case TriangleMetric.MetricType.OrthoCenter
                            outZ = ptQ
                        Case TriangleMetric.MetricType.NagelPoint
                            outZ = ptQ
                        Case TriangleMetric.MetricType.FirstIsogonicCenter, _
                                TriangleMetric.MetricType.SecondIsogonicCenter
                            outZ = ptQ
                        Case TriangleMetric.MetricType.FirstNapoleonPoint, _
                                TriangleMetric.MetricType.SecondNapoleonPoint
                            outZ = ptQ
                        ' Vector from ptA to its foot ptM; which foot it is depends on the group
                        ' (midpoint, bisector, symmedian or altitude).
                        Case TriangleMetric.MetricType.MedianA, _
                                TriangleMetric.MetricType.AngleBisectorA, _
                                TriangleMetric.MetricType.SymmedianA, _
                                TriangleMetric.MetricType.AltitudeA
                            outZ.R = ptM.R - ptA.R
                            outZ.I = ptM.I - ptA.I
                        ' Pedal vectors start at the base pedal point z11 rather than at a vertex.
                        Case TriangleMetric.MetricType.PedalA
                            outZ.R = ptM.R - z11.R
                            outZ.I = ptM.I - z11.I
                        ' The foot points themselves, as built by the group step.
                        Case TriangleMetric.MetricType.MedianAFoot, _
                                TriangleMetric.MetricType.AngleBisectorAFoot, _
                                TriangleMetric.MetricType.SymmedianAFoot, _
                                TriangleMetric.MetricType.AltitudeAFoot, _
                                TriangleMetric.MetricType.PedalAFoot
                            outZ = ptM
                        Case TriangleMetric.MetricType.MedianB, _
                                TriangleMetric.MetricType.AngleBisectorB, _
                                TriangleMetric.MetricType.SymmedianB, _
                                TriangleMetric.MetricType.AltitudeB
                            outZ.R = ptN.R - ptB.R
                            outZ.I = ptN.I - ptB.I
                        Case TriangleMetric.MetricType.PedalB
                            outZ.R = ptN.R - z11.R
                            outZ.I = ptN.I - z11.I
                        Case TriangleMetric.MetricType.MedianBFoot, _
                                TriangleMetric.MetricType.AngleBisectorBFoot, _
                                TriangleMetric.MetricType.SymmedianBFoot, _
                                TriangleMetric.MetricType.AltitudeBFoot, _
                                TriangleMetric.MetricType.PedalBFoot
                            outZ = ptN
                        Case TriangleMetric.MetricType.MedianC, _
                                TriangleMetric.MetricType.AngleBisectorC, _
                                TriangleMetric.MetricType.SymmedianC, _
                                TriangleMetric.MetricType.AltitudeC
                            outZ.R = ptO.R - ptC.R
                            outZ.I = ptO.I - ptC.I
                        Case TriangleMetric.MetricType.PedalC
                            outZ.R = ptO.R - z11.R
                            outZ.I = ptO.I - z11.I
                        Case TriangleMetric.MetricType.MedianCFoot, _
                                TriangleMetric.MetricType.AngleBisectorCFoot, _
                                TriangleMetric.MetricType.SymmedianCFoot, _
                                TriangleMetric.MetricType.AltitudeCFoot, _
                                TriangleMetric.MetricType.PedalCFoot
                            outZ = ptO
                    End Select

                    ' "Scale" the vector when required.
                    If .Group = TriangleMetric.MetricGroup.Scalar Then
                        ' A scalar result becomes a vector of length |outValue| along the orbit
                        ' point's direction, pointing the other way when the value is negative.
                        ' Example: orbit point (3,4) and outValue 2 give (1.2, 1.6).
                        outZ = Me.m_Fractal.Orbit(orbitIndex).Point
                        denom = Math.Sqrt(outZ.R * outZ.R + outZ.I * outZ.I)
                        ' An orbit point at the origin has no direction, so the value is placed on
                        ' the real axis.
                        If denom = 0.0# Then
                            outZ.R = outValue
                            outZ.I = 0.0#
                        Else
                            outZ.R = outZ.R * (outValue / denom)
                            outZ.I = outZ.I * (outValue / denom)
                        End If
                    End If
                    ' Publishes this metric's vector as p1, p2 or p3 for the expression. outZ also
                    ' remains the candidate result when the default instructions skip evaluation.
                    Me.m_ValueOperandDescriptor(m).Operand.Data = outZ
                End If
            End With
        Next m

        ' With the default text the expression is skipped, and outZ keeps the vector of the last
        ' required metric computed in the loop.
        If Me.m_IsDefaultInstructions = False Then
            ' User supplies his metric in z.
            Me.ComplexExpr.Evaluate()
            With Me.m_MetricOperand
                ' A NaN component in the expression's result sends the call to the error fallback.
                If Double.IsNaN(.Data.R) Then GoTo tagOrbit
                If Double.IsNaN(.Data.I) Then GoTo tagOrbit
                outZ.R = .Data.R
                outZ.I = .Data.I
            End With
        End If

        ' Use triangle metric point.
lbl_ExitComputeTriangleMetric:
        ' Reduces outZ to the returned value. Normal completion reaches this point, and so do the
        ' OrbitPoint fallbacks, with the orbit point in outZ.
        Dim Rx As Double = outZ.R
        Dim Ry As Double = outZ.I
        Dim reSqr As Double 'Real part squared.
        Dim imSqr As Double 'Imaginary part squared.
        Dim tmp As Double

        ' Working with |x| and |y| makes every choice except the three subtraction-based ones
        ' non-negative.
        If Rx < 0.0# Then Rx = -Rx
        If Ry < 0.0# Then Ry = -Ry
        reSqr = Rx * Rx
        imSqr = Ry * Ry

        ' Example outZ = (−3, 4): X2addY2 gives 25, MinAbsXAbsY 3, AbsXaddAbsY2 49 and XmulY 12.
        Select Case Me.MetricValueExpr
            Case MetricValueExpression.X2addY2
                outValue = reSqr + imSqr
            Case MetricValueExpression.X2
                outValue = reSqr
            Case MetricValueExpression.Y2
                outValue = imSqr
            Case MetricValueExpression.MinX2Y2
                If reSqr < imSqr Then outValue = reSqr Else outValue = imSqr
            Case MetricValueExpression.MaxX2Y2
                If reSqr > imSqr Then outValue = reSqr Else outValue = imSqr
            Case MetricValueExpression.MinAbsXAbsY
                If Rx < Ry Then outValue = Rx Else outValue = Ry
            Case MetricValueExpression.MaxAbsXAbsY
                If Rx > Ry Then outValue = Rx Else outValue = Ry
            Case MetricValueExpression.AbsXaddAbsY2
                tmp = Rx + Ry
                outValue = tmp * tmp
            Case MetricValueExpression.AbsXsubAbsY2
                tmp = Rx - Ry
                outValue = tmp * tmp
            Case MetricValueExpression.AbsXaddAbsY
                outValue = Rx + Ry
            Case MetricValueExpression.AbsXsubAbsY
                ' Subtractions can go negative, for example 3 − 4 = −1 for (−3, 4); the sign is
                ' dropped after the Select, so this returns 1.
                outValue = Rx - Ry
            Case MetricValueExpression.AbsX3addAbsY3
                outValue = (reSqr * Rx) + (imSqr * Ry)
            Case MetricValueExpression.AbsX3subAbsY3
                outValue = (reSqr * Rx) - (imSqr * Ry)
            Case MetricValueExpression.X2subY2
                outValue = reSqr - imSqr
            Case MetricValueExpression.XmulY
                outValue = Rx * Ry
        End Select

        ' Return result.
        If outValue < 0.0# Then outValue = -outValue
        value = outValue
        z = outZ
        Exit Sub

' Reached from every degeneracy test and from a NaN expression result. OnErrorReturnValue is
' applied here the same way OnFewerReturnValue is applied at the top.
tagOrbit:
        Select Case Me.OnErrorReturnValue
            Case ReturnValueType.OrbitPoint
                outZ = Me.m_Fractal.Orbit(orbitIndex).Point
                GoTo lbl_ExitComputeTriangleMetric
            Case ReturnValueType.Infinity
                value = Double.PositiveInfinity
                z = ComplexConstants.ComplexInfinity
                Exit Sub
            Case ReturnValueType.Zero
                value = 0
                z = ComplexConstants.ComplexZero
                Exit Sub
        End Select
    End Sub

End Class
End Namespace
