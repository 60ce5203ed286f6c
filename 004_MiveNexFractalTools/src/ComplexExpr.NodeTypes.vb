' Defines the building blocks of a complex-number expression compiler: enumerations that name
' every node kind, operator and built-in function, a tree node that flattens a parsed expression
' into a linear node list, and the macro, object and define-block records the compiler works with.
' Parsed expressions are held as ComplexExprTreeNode trees. Load walks a tree children-first and
' appends ComplexExprNode entries to an ArrayList, splicing in macro bodies and turning IIf into
' branch nodes with absolute positions. ComplexExprMacro keeps a macro's text and arguments and
' hands compilation to its owning ComplexExpr, whose node array and symbol table it then exposes.
' ComplexExprDefineBlock expands #name# placeholders in stored lines, and ComplexExprMacros keeps
' all macro source as one string that it reads from and writes to XML.
Imports MiveNex.Utilities.CommonTools
Imports System.Text.RegularExpressions
Imports MiveNex.Geometry
Imports MiveNex.Utilities.DebugOutput
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Public Class ComplexExpr
#Region "ComplexExpr.ComplexExprNode"
    Partial Public Class ComplexExprNode
#Region "Function1Type Enumeration"
        ''' <summary>
        ''' Selects which one-argument function a Function1 node applies; the choice is stored in
        ''' the node's Info.Function1 field.
        ''' </summary>
        Public Enum Function1Type
            OptAdd1
            OptSub1
            OptOneSubZ
            OptMul2
            OptDiv2
            OptMod2
            Ident
            Pow2
            Pow3
            Pow4
            Pow5
            Pow6
            Recip
            Recip2
            Recip3
            Recip4
            Recip5
            Recip6
            Sqrt
            Root3
            Root4
            Root5
            Root6
            Sin
            Cos
            Tan
            Sec
            Csc
            Cot
            Sinh
            Cosh
            Tanh
            Sech
            Csch
            Coth
            Asin
            Acos
            Atan
            Asinh
            Acosh
            Atanh
            Asec
            Acsc
            Acot
            Asech
            Acsch
            Acoth
            Versin
            Covers
            Haversin
            Hacovers
            Versinh
            Coversh
            Haversinh
            Hacoversh
            Sinc
            Tanc
            Sinhc
            Tanhc
            Cis
            Exp
            Log
            ComplexToPolar
            PolarToComplex
            DegreeToRadian
            RadianToDegree
            NormalizeAngle
            IsEven
            IsOdd
            IsZero
            IsReal
            IsInteger
            Bounce
            Wrap
            Clip
            Smooth
            SmoothBounce
            AbsSqr
            Abs
            AbsX
            AbsY
            AbsXY
            Arg
            Flip
            Conj
            ReflectAboutXAxis
            ReflectAboutYAxis
            ReflectAboutPositiveDiagonal
            ReflectAboutNegativeDiagonal
            ReflectAboutUnitCircle
            Reflect0
            Reflect30
            Reflect45
            Reflect60
            Reflect90
            Reflect120
            Reflect135
            Reflect150
            Rotate30
            Rotate45
            Rotate60
            Rotate90
            Rotate120
            Rotate135
            Rotate150
            Rotate180
            Rotate210
            Rotate225
            Rotate240
            Rotate270
            Rotate300
            Rotate315
            Rotate330
            Round
            Int
            Fix
            Floor
            Ceiling
            Sign
            IsInfinity
            IsNaN
            Re
            Im
            CoordX
            CoordY
            CoordAddXY
            CoordSubXY
            CoordSubYX
            CoordMulXY
            CoordDivXY
            CoordDivYX
        End Enum
#End Region
#Region "Function2Type Enumeration"
        ''' <summary>
        ''' Selects which two-argument function a Function2 node applies, stored in Info.Function2.
        ''' </summary>
        Public Enum Function2Type
            OptAddR
            OptSubR
            OptMulR
            OptDivR
            OptRAdd
            OptRSub
            OptRMul
            OptRDiv
            Complex
            Polar
            LShift
            RShift
            Min
            Max
            Cmin
            Cmax
            SectorIndex
            MulXY
            DivXY
            LRFold
            RLFold
            ResetArg
            ResetAbs
            Atan2
            Dot
            Scale
            Rotate
            Reflect
            Bucket
            WrapIndex
            WrapValue
            ClipValue
            IsEqual
            ShapeValue
        End Enum
#End Region
#Region "Function3Type Enumeration"
        ''' <summary>
        ''' Selects which three-argument function a Function3 node applies, stored in
        ''' Info.Function3.
        ''' </summary>
        Public Enum Function3Type
            IsInRange
            IsInBox
            Min3
            Max3
            CMin3
            CMax3
            Blend
            SmoothBlend
            Root
            WrapToRange
            ClipToRange
            Tent
            Ramp
            BoxFold
            CircleFoldIn
            CircleFoldOut
            DistanceMetric
        End Enum
#End Region
#Region "NodeType Enumeration"
        ''' <summary>
        ''' Kind of a ComplexExprNode. Load treats NoOp, MacroCall, MacroNodes and the IIf special
        ''' function specially; for every other kind it emits the node after the code of its
        ''' children.
        ''' </summary>
        Public Enum NodeType
            NoOp                         '  No operation
            MacroCall                    '  A macro call; holds the child expressions of the call

            MacroNodes                   '  Holds a collection of expression nodes corresponding to a macro body
            MacroBegin                   '  Marks the beginning of a collection of macro expression nodes
            MacroEnd                     '  Marks the end of a collection of macro expression nodes
            VariableAssignment           '  For performing the assignment sym1 = sym2
            VariableLiteralAssignment    '  For performing the assignment sym = lit
            Variable                     '  For accessing a symbol value
            ByRefArgument                '  A symbol argument that should be passed by reference (no optimization occurs)
            OptByValArgument             '  A symbol argument that should be optimized for fast dereference
            ArrayAllocation              '  An array redimension / initialization specifier; holds array index count
            ArrayInitialization          '  N child nodes that are assigned in reverse order to array items; holds array size info
            ArrayAssignment              '  An array assignment; does a by-ref array copy
            ArrayArgument
            ArrayItemAssignment          '  For assigning a value to a nested array item
            ArrayItem                    '  Nested array element access


            PlaceholderInitialize
            PlaceholderAssignment        '  Perform placeholder assignment
            PlaceholderLiteralAssignment '  Perform literal placeholder assignment
            Placeholder                  '  A placeholder reference

            Literal                      '  A complex number literal
            Operator1                    '  A one-argument operator, such as the unary minus
            Operator2                    '  A two-argument operator, such as the multiplication operator
            Function1                    '  A one-argument function
            Function2                    '  A two-argument function
            Function3                    '  A three-argument function
            SpecialFunction              '  A special function containing a variable number of arguments
            SpecialMethod                '  For implementing control flow methods that have side effects and don't return a value

            ConditionalBranch            '  Conditional branch instruction
            UnconditionalBranch          '  Unconditional branch instruction
            Switch                       '  Switch/select instruction

            ReturnStatement              '  Return statement without expr
            ReturnExpr                   '  Return statement with an expr to evaluate and return
            RuntimeError                 '  Marks a standalone runtime error in the execution path
        End Enum
#End Region
#Region "OptimizationCodeTypes Enumeration"
        Public Enum OptimizationCodeTypes
            None
            Z1IsLiteral
            Z2IsLiteral
        End Enum
#End Region
#Region "NodeTypeInfo Structure"
        ''' <summary>
        ''' All fields start at byte offset 0, so they overlay the same storage and only the one
        ''' matching the node's Type is meaningful. The enums are Integer-based by default, so each
        ''' field occupies the same four bytes.
        ''' </summary>
        <Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)> Structure NodeTypeInfo
            <Runtime.InteropServices.FieldOffset(0)> Public Function1 As Function1Type
            <Runtime.InteropServices.FieldOffset(0)> Public Function2 As Function2Type
            <Runtime.InteropServices.FieldOffset(0)> Public Function3 As Function3Type
            <Runtime.InteropServices.FieldOffset(0)> Public Operator1 As Operator1Type
            <Runtime.InteropServices.FieldOffset(0)> Public Operator2 As Operator2Type
            <Runtime.InteropServices.FieldOffset(0)> Public SpecialFunction As SpecialFunctionType
            <Runtime.InteropServices.FieldOffset(0)> Public SpecialMethod As SpecialMethodType
            ''' <summary>
            ''' InitializerCount and BranchIndex share those bytes with the selectors above, so
            ''' setting BranchIndex, as Load does for branch nodes, replaces whatever selector the
            ''' same bytes held.
            ''' </summary>
            <Runtime.InteropServices.FieldOffset(0)> Public InitializerCount As Integer
            <Runtime.InteropServices.FieldOffset(0)> Public BranchIndex As Integer
        End Structure
#End Region
#Region "Operator1Type Enumeration"
        ''' <summary>
        ''' Selects the unary operator of an Operator1 node, stored in Info.Operator1.
        ''' </summary>
        Public Enum Operator1Type
            UnaryMinus
            LogicalNot
        End Enum
#End Region
#Region "Operator2Type Enumeration"
        ''' <summary>
        ''' Selects the binary operator of an Operator2 node, stored in Info.Operator2; the members
        ''' fall into arithmetic, comparison and logical groups.
        ''' </summary>
        Public Enum Operator2Type
            Add
            Subtract
            Multiply
            Divide
            Power
            Modulus

            EqualTo
            NotEqualTo
            LessThanOrEqualTo
            LessThan
            GreaterThanOrEqualTo
            GreaterThan

            LogicalOr
            LogicalAnd
        End Enum
#End Region
#Region "SpecialFunctionType"
        ''' <summary>
        ''' Selects the routine of a SpecialFunction node, which takes a variable number of
        ''' arguments and is stored in Info.SpecialFunction.
        ''' </summary>
        Public Enum SpecialFunctionType
            ArrayDim1
            ArrayDim2
            ArrayMin
            ArrayMax
            ArrayOffset
            ArrayProductSum
            MathUpdateMinArray
            MathUpdateMaxArray
            MathBlendValues

            MathWave

            GeometryIsInsidePolygon

            ObjectSize

            RandomNumber
            RandomNumberInRange
            RandomComplexNumber
            RandomComplexNumberInRange
            RandomBoolean
            RandomInteger
            RandomIntegerInRange
            RandomPointInUnitDisk

            PolynomialEvaluate
            PolynomialEvaluateDerivative

            HornerEvaluatePolynomial
            HornerEvaluatePolynomialDerivative
            HornerEvaluatePolynomialQuotient
            HornerEvaluatePolynomialQuotientDerivative

            SolverApply
            SolverApplyToPolynomial

            ColorFromValue
            ColorToValue
            ColorLuminance
            ColorRGBToHSL
            ColorHSLToRGB
            ColorRGBToHSV
            ColorHSVToRGB
            ColorToGrayscale
            ColorAdjustBrightness
            ColorAdjustContrast
            ColorAdjustGamma
            ColorAlphaBlend
            ColorLinearBlend
            ColorPowerBlend
            ColorBlend

            GradientCount
            GradientColor
            GradientOpacity
            TextureCount
            TextureColor
            TextureSize

            CurveTrapApply
            CurveTrapCircleExists
            CurveTrapSegmentExists

            HyperbolicTilingApply
            HyperbolicTilingIsOdd
            HyperbolicTilingIndex
            HyperbolicTilingIsInCentralPolygon
            HyperbolicTilingSymmetryCount
            HyperbolicTilingPopulateSymmetryArray

            TransformationCount
            TransformationApply
            TransformationApplyAll

            OrbitCount
            OrbitPoint
            OrbitZ0
            OrbitC
            TrapCount
            TrapValue
            TrapAngle
            TrapIndex
            TrapDelta
            TrapId

            ControllerCount
            ControllerColor
            ControllerColorByOpacity

            PerlinNoiseSum2D
            PerlinNoiseSumAbs2D
            PerlinNoiseSum3D
            PerlinNoiseSumAbs3D

            CircleReflectPoint
            MobiusTransformPoint
            MobiusInverseTransformPoint
            AffineTransformPoint
            AffineInverseTransformPoint

            ''' <summary>
            ''' Load never emits an IIf node; it rewrites it into a ConditionalBranch and
            ''' UnconditionalBranch placed around the code of its second and third arguments.
            ''' </summary>
            IIf

            CreateObject ' create object member
        End Enum
#End Region
#Region "SpecialMethodType Enumeration"
        ''' <summary>
        ''' Selects the side-effecting routine of a SpecialMethod node, stored in
        ''' Info.SpecialMethod; per NodeType these produce no value.
        ''' </summary>
        Public Enum SpecialMethodType
            ArrayAppend
            ArrayAppendArray
            ArrayAppendValue
            ArrayCopy
            ArrayClear
            ArrayReverse
            ArrayFill
            ArrayReDim
            RandomSeed
            DebugAlert
            DebugPrint
            DebugError
            DebugPrintString
            DebugPrintProxy
            DebugPrintEnum
            DebugPrintColor
            DebugPrintSymbols
            DebugPrintArray
            FSKOverrideValue
            GeometryGeneratePointsOnEpicycloid
            GeometryGeneratePointsOnHypocycloid
            GeometryGeneratePointsOnOscillator
            GeometryGeneratePointsOnRose
            CurveTrapInitialize
            CurveTrapInitializeSolidPolygonOptions
            CurveTrapAddCircle
            CurveTrapAddShape
            CurveTrapAddShape2
            CurveTrapAddSolidPolygon
            CurveTrapAddCurve
            CurveTrapAddCurve2
            CurveTrapAddKnot
            CurveTrapAddLine
            CurveTrapAddSegment
            CurveTrapPrintCircleStatistics
            HyperbolicTilingInitialize
            HyperbolicTilingInitializeTransformations
            HyperbolicTilingInitializeSymmetry
            HyperbolicTilingInitializeWeights
            HornerEvaluatePolynomialAndDerivative
            HornerEvaluatePolynomialQuotientAndDerivative
        End Enum
#End Region
    End Class
#End Region
#Region "ComplexExprTreeNode Class"
    ''' <summary>
    ''' A parse-tree node: one ComplexExprNode plus an array of child trees that supply its
    ''' arguments, flattened into executable order by Load.
    ''' </summary>
    Public Class ComplexExprTreeNode
        Public Shared Function CreateLiteral(ByVal z As ComplexNumber) As ComplexExprTreeNode
            ' A result type of -1 means no fixed result type, and ResultType() reports -1 for such
            ' nodes.
            Dim eet As New ComplexExprTreeNode(ComplexExprNode.NodeType.Literal, -1, 0)

            ' A literal has nothing left to fold, so it starts out optimized while Resolved keeps
            ' its False default.
            eet.Optimized = True
            eet.Node.Literal = z
            Return eet
        End Function

        Public Shared Function CreateLiteral(ByVal r As Double) As ComplexExprTreeNode
            Dim eet As New ComplexExprTreeNode(ComplexExprNode.NodeType.Literal, -1, 0)

            eet.Optimized = True
            ' Only the real part is assigned here; the imaginary part is whatever the freshly
            ' created node's Literal already holds.
            eet.Node.Literal.R = r
            Return eet
        End Function

#Region "Constructors/Initializers"
        Public Sub New(ByVal node As ComplexExprNode, ByVal numberOfChildren As Integer)
            Reset(node, numberOfChildren)
        End Sub

        Public Sub New(ByVal type As ComplexExprNode.NodeType, ByVal resultType As Integer, ByVal numberOfChildren As Integer)
            Reset(type, resultType, numberOfChildren)
        End Sub

        ''' <summary>
        ''' Reuses the supplied node object as is, and any earlier children are dropped by
        ''' ResetNumberOfChildren.
        ''' </summary>
        Public Sub Reset(ByVal node As ComplexExprNode, ByVal numberOfChildren As Integer)
            Me.Node = node
            ResetNumberOfChildren(numberOfChildren)
        End Sub

        Public Sub Reset(ByVal type As ComplexExprNode.NodeType, ByVal resultType As Integer, ByVal numberOfChildren As Integer)
            Node = New ComplexExprNode(type, resultType)
            ResetNumberOfChildren(numberOfChildren)
        End Sub

        ''' <summary>
        ''' ReDim without Preserve allocates a fresh array, so every earlier child reference is
        ''' discarded. With a count of zero Child becomes Nothing rather than an empty array, so
        ''' code must consult NumberOfChildren before indexing Child.
        ''' </summary>
        Public Sub ResetNumberOfChildren(ByVal numberOfChildren As Integer)
            Me.NumberOfChildren = numberOfChildren
            If numberOfChildren = 0 Then
                Child = Nothing
            Else
                ReDim Child(numberOfChildren - 1)
            End If
        End Sub

        Public Sub ClearChildren()
            ResetNumberOfChildren(0)
        End Sub

        ''' <summary>
        ''' Each ResetChildren overload replaces all children with exactly the one, two or three
        ''' nodes given.
        ''' </summary>
        Public Sub ResetChildren(ByVal c0 As ComplexExprTreeNode)
            ResetNumberOfChildren(1)
            Child(0) = c0
        End Sub

        Public Sub ResetChildren(ByVal c0 As ComplexExprTreeNode, ByVal c1 As ComplexExprTreeNode)
            ResetNumberOfChildren(2)
            Child(0) = c0
            Child(1) = c1
        End Sub

        Public Sub ResetChildren(ByVal c0 As ComplexExprTreeNode, ByVal c1 As ComplexExprTreeNode, ByVal c2 As ComplexExprTreeNode)
            ResetNumberOfChildren(3)
            Child(0) = c0
            Child(1) = c1
            Child(2) = c2
        End Sub
#End Region
#Region "Variables"
        Public Node As ComplexExprNode
        ''' <summary>
        ''' When NumberOfChildren is non-zero, Child has exactly that many slots; otherwise Child is
        ''' Nothing.
        ''' </summary>
        Public Child() As ComplexExprTreeNode
        Public NumberOfChildren As Integer

        Public Resolved As Boolean = False    '  Assumed false and set to true after resolution 
        Public Optimized As Boolean = False   '  Assumed false and set to true after optimization
#End Region
#Region "Helper Routines"
        Public Function IsLiteral() As Boolean
            Return (Node.Type = ComplexExprNode.NodeType.Literal)
        End Function

        ''' <summary>
        ''' Is true only for a Literal node whose value compares equal to v through
        ''' ComplexNumber.Equals.
        ''' </summary>
        Public Function IsLiteral(ByVal v As ComplexNumber) As Boolean
            If (Node.Type <> ComplexExprNode.NodeType.Literal) OrElse Not Node.Literal.Equals(v) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Same test against a Double, relying on the Double overload of the literal's Equals.
        ''' </summary>
        Public Function IsLiteral(ByVal r As Double) As Boolean
            If (Node.Type <> ComplexExprNode.NodeType.Literal) OrElse Not Node.Literal.Equals(r) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Requires an imaginary part of exactly 0; a literal 0 therefore passes both this test and
        ''' IsLiteralImag.
        ''' </summary>
        Public Function IsLiteralReal() As Boolean
            If (Node.Type <> ComplexExprNode.NodeType.Literal) OrElse (Node.Literal.I <> 0) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Requires a real part of exactly 0, so a literal such as 0+3i passes and 1+3i does not.
        ''' </summary>
        Public Function IsLiteralImag() As Boolean
            If (Node.Type <> ComplexExprNode.NodeType.Literal) OrElse (Node.Literal.R <> 0) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' True for a literal whose real or imaginary part is positive or negative infinity; NaN
        ''' parts do not count, and non-literal nodes always give False.
        ''' </summary>
        Public Function IsInfinity() As Boolean
            If (Node.Type <> ComplexExprNode.NodeType.Literal) OrElse (Not Double.IsInfinity(Node.Literal.R) AndAlso Not Double.IsInfinity(Node.Literal.I)) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Reports -1 either when the node has no fixed result type or when ObjectReferenceContext
        ''' holds anything other than -1, so an object-member reference never exposes a concrete
        ''' type.
        ''' </summary>
        Public Function ResultType() As Integer
            If (Node.ResultType = -1) OrElse (Node.ObjectReferenceContext <> -1) Then
                Return -1
            Else
                Return Node.ResultType
            End If
        End Function

        ''' <summary>
        ''' Flattens the tree into nodeArray in post-order, so each node follows the code that
        ''' computes its arguments. Branch indices written here are absolute positions in nodeArray,
        ''' which is why offsets are taken from nodeArray.Count at the moment a section is appended.
        ''' </summary>
        Public Sub Load(ByVal nodeArray As ArrayList)
            Dim n As Integer

            ' A NoOp contributes only its children's code; the NoOp node itself is never added.
            If Node.Type = ComplexExprNode.NodeType.NoOp Then
                '  Load child nodes
                For n = 0 To NumberOfChildren - 1
                    Child(n).Load(nodeArray)
                Next n
            ElseIf Node.Type = ComplexExprNode.NodeType.MacroCall Then
                '  Load child nodes for this macro call
                For n = 0 To NumberOfChildren - 1
                    ' As with NoOp, the MacroCall node itself is not added, only the code of its
                    ' child expressions.
                    Child(n).Load(nodeArray)
                Next n
            ElseIf Node.Type = ComplexExprNode.NodeType.MacroNodes Then
                '  Adjust branch indices
                Dim offset As Integer = nodeArray.Count - 1
                Dim length As Integer = Node.MacroNodes.Length
                ' The first and last entries of MacroNodes are never copied into nodeArray.
                For n = 1 To length - 2
                    Dim macroNode As ComplexExprNode = Node.MacroNodes(n)

                    Select Case macroNode.Type
                        Case ComplexExprNode.NodeType.ConditionalBranch
                            Dim node2 As ComplexExprNode = macroNode
                            ' Branch targets inside the body are positions within MacroNodes;
                            ' adding offset turns them into positions within nodeArray, since
                            ' entry n sits at offset + n.
                            node2.Info.BranchIndex += offset

                        Case ComplexExprNode.NodeType.UnconditionalBranch
                            Dim node2 As ComplexExprNode = macroNode
                            node2.Info.BranchIndex += offset

                        Case ComplexExprNode.NodeType.Switch
                            ' The loop includes SwitchMax itself. Only positive switch targets are
                            ' shifted; entries of zero or less are left as they are.
                            For i As Integer = 0 To SwitchMax
                                If macroNode.SwitchIndex(i) > 0 Then
                                    Dim node2 As ComplexExprNode = macroNode
                                    node2.SwitchIndex(i) += offset
                                End If
                            Next i
                            Dim node3 As ComplexExprNode = macroNode
                            ' The switch's own BranchIndex is shifted as well, like a plain branch
                            ' target.
                            node3.Info.BranchIndex += offset

                        Case ComplexExprNode.NodeType.ReturnStatement, ComplexExprNode.NodeType.ReturnExpr
                            '  Adjust return statements to branch to end of the macro
                            macroNode.Type = ComplexExprNode.NodeType.UnconditionalBranch
                            ' A return inside the body becomes a jump to offset + length - 1, the
                            ' position just after the last copied entry, which is whatever node
                            ' Load appends next. In the example above that is 9 + 5 - 1 = 13.
                            macroNode.Info.BranchIndex = offset + length - 1
                    End Select

                    ' Every copied entry is appended, including those rewritten above, keeping the
                    ' same order as in MacroNodes.
                    nodeArray.Add(macroNode)
                Next n
            ElseIf Node.Type = ComplexExprNode.NodeType.SpecialFunction AndAlso Node.Info.SpecialFunction = ComplexExprNode.SpecialFunctionType.IIf Then
                '  Conditional function
                Child(0).Load(nodeArray)

                ' Layout produced: condition code, ConditionalBranch, second-argument code,
                ' UnconditionalBranch, third-argument code. Example: condition at 0 to 2,
                ' ConditionalBranch at 3, second argument at 4 to 5, UnconditionalBranch at 6,
                ' third argument at 7 to 8; the ConditionalBranch then targets 7 and the
                ' UnconditionalBranch targets 9.
                Dim condNode As New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch)
                ' The branch target is unknown at this point and is patched once the second
                ' argument's code and the jump after it are in place.
                nodeArray.Add(condNode)

                Child(1).Load(nodeArray)

                Dim uncondNode As New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch)
                ' This jump ends the second argument's path so that execution skips over the third
                ' argument's code.
                nodeArray.Add(uncondNode)

                '  Adjust the branch indices
                condNode.Info.BranchIndex = nodeArray.Count

                ' nodeArray.Count read just before this line is the position of the first node of
                ' the third argument, which becomes the ConditionalBranch target.
                Child(2).Load(nodeArray)

                '  Adjust the branch indices
                uncondNode.Info.BranchIndex = nodeArray.Count
            Else
                '  Load child nodes
                For n = 0 To NumberOfChildren - 1
                    ' Ordinary nodes: children first, in index order, then the node itself, so
                    ' operands always precede their operator.
                    Child(n).Load(nodeArray)
                Next n

                '  Add the node
                nodeArray.Add(Node)
            End If
        End Sub
#End Region
    End Class
#End Region
#Region "ComplexExprMacro Class"
    ''' <summary>
    ''' One macro: its text, argument symbols and literals, together with the ComplexExpr processor
    ''' that compiles it and whose results it exposes.
    ''' </summary>
    Public Class ComplexExprMacro
        '  Basic information
        Public Type As Integer
        Public Name As String
        ''' <summary>
        ''' Set by whichever Initialize overload was used; Compile uses it to choose between simple
        ''' and extended processing.
        ''' </summary>
        Public ExpressionOnly As Boolean

        '  Argument information
        Public ArgumentCount As Integer
        Public ArgumentArray() As ComplexSymbol
        ''' <summary>
        ''' Parallel to ArgumentArray: per argument, ArgumentOptimizationOk flags a candidate for
        ''' substitution and OptimizedArguments holds the symbol that OptimizeArgument puts in its
        ''' place.
        ''' </summary>
        Public ArgumentOptimizationOk() As Boolean
        Public OptimizedArguments() As ComplexSymbol

        '  Literal information
        Public Literals As ArrayList

        '  Proxy information
        Public Proxies() As FunctionProxy

        '  Text source for macro
        Public Text() As String

#Region "Constructors/Initializers"
        '  CREATION
        '  This constructor saves the macro information except for
        '  the text of the macro body, which is initially set to NULL.
        '  It creates the argument arrays (but it doesn't populate them.)
        Public Sub New(ByVal type As Integer, ByVal name As String, ByVal argumentCount As Integer, ByVal literals As ArrayList, ByVal proxies() As FunctionProxy)
            Me.Type = type
            Me.Name = name
            Me.ArgumentCount = argumentCount
            Me.Literals = literals
            Me.Proxies = proxies

            ' With no arguments the three arrays stay Nothing rather than empty.
            If argumentCount <> 0 Then
                ReDim ArgumentArray(argumentCount - 1)
                ReDim ArgumentOptimizationOk(argumentCount - 1)
                ReDim OptimizedArguments(argumentCount - 1)
            End If
        End Sub

        '  INITIALIZE
        '  This routine is called to initialize a simple macro expression.
        '  After this call the compile routine is all that is necessary
        '  to compile this macro.
        Public Sub Initialize(ByVal macroProcessor As ComplexExpr, ByVal expression As String)
            ' The processor must be set through one of the Initialize overloads before Compile,
            ' Nodes, SymbolTable or CompileErrorMessage is called, since all of them go through
            ' it.
            m_MacroProcessor = macroProcessor

            '  Save the macro body text
            ReDim Text(0)
            Text(0) = expression
            ExpressionOnly = True
        End Sub

        '  INITIALIZE
        '  This routine is called to initialize an extended macro expression.
        '  The macro body is copied from the given range of the block.
        '  After this call the compile routine is all that is necessary
        '  to compile this macro.
        Public Sub Initialize(ByVal macroProcessor As ComplexExpr, ByVal block() As String, ByVal start As Integer, ByVal count As Integer)
            m_MacroProcessor = macroProcessor

            '  Save the macro body text
            ReDim Text(count - 1)
            ' Copies lines start to start + count - 1 of block; a count of 0 leaves Text as an
            ' empty array.
            For i As Integer = 0 To count - 1
                Text(i) = block(start + i)
            Next i
            ExpressionOnly = False
        End Sub
#End Region
#Region "Methods"
        Public Function Compile(ByVal args() As ComplexSymbol, ByVal directive() As ArgumentProcessingDirective) As Boolean
            ' Dispatches to the processor's simple or extended routine and returns its Boolean
            ' result.
            If ExpressionOnly Then
                Return m_MacroProcessor.ProcessSimpleMacroDefinition(Me, args, directive)
            Else
                Return m_MacroProcessor.ProcessExtendedMacroDefinition(Me, args, directive)
            End If
        End Function

        Public Function Nodes() As ComplexExprNode()
            ' Returns the processor's node array itself, so the result reflects the processor's
            ' most recent compilation and edits to it reach the processor.
            Return m_MacroProcessor.m_Nodes
        End Function

        Public Function SymbolTable() As ComplexSymbolTable
            Return m_MacroProcessor.m_SymbolTable
        End Function

        Public Function CompileErrorMessage() As String
            Return m_MacroProcessor.m_ErrorText
        End Function

        Public Function Arguments() As ComplexSymbol()
            Dim args() As ComplexSymbol

            ' Builds a new array each call, so replacing entries in the result leaves
            ' ArgumentArray unchanged; with no arguments it is empty.
            ReDim args(ArgumentCount - 1)
            For i As Integer = 0 To ArgumentCount - 1
                args(i) = ArgumentArray(i)
            Next i
            Return args
        End Function

        Public Function LookupArgumentIndex(ByVal sym As ComplexSymbol) As Integer
            For i As Integer = 0 To ArgumentCount - 1
                ' Matches by object identity, not by name, so only the exact symbol instance
                ' stored in ArgumentArray is found.
                If sym Is ArgumentArray(i) Then
                    Return i
                End If
            Next i
            ' NoMatch is returned when sym is not one of the stored argument instances.
            Return ComplexExpr.NoMatch
        End Function

        Public Sub OptimizeArgument(ByVal index As Integer)
            ' The same index addresses the symbol table and OptimizedArguments, so argument i must
            ' sit at symbol-table position i.
            Dim variable As ComplexSymbol = SymbolTable.Symbols(index)
            Dim literal As ComplexSymbol = OptimizedArguments(index)

            Dim nc As Integer = m_MacroProcessor.m_Nodes.Length
            ' Macro nesting depth, starting at -1 so that only nodes between one MacroBegin and
            ' its matching MacroEnd are at depth 0.
            Dim macro As Integer = -1
            For ni As Integer = 0 To nc - 1
                Dim node As ComplexExprNode = m_MacroProcessor.m_Nodes(ni)
                ' The depth is tested before this node updates it. Example: for A, MacroBegin, B,
                ' MacroBegin, C, MacroEnd, D, MacroEnd only B, D and the final MacroEnd are
                ' checked at depth 0; A and C are not.
                If macro = 0 AndAlso node.Symbol Is variable Then
                    node.Symbol = literal
                End If
                If node.Type = ComplexExprNode.NodeType.MacroBegin Then
                    macro += 1
                End If
                If node.Type = ComplexExprNode.NodeType.MacroEnd Then
                    macro -= 1
                End If
            Next ni
            ' After the node references are redirected, the symbol table slot itself is replaced,
            ' so later lookups by index also yield the substitute.
            SymbolTable.Symbols(index) = literal
        End Sub
#End Region
#Region "Variables"
        '  Parent expression
        Private m_MacroProcessor As ComplexExpr
#End Region
    End Class
#End Region
#Region "ComplexExprObject Class"
    ''' <summary>
    ''' A named object type whose members each carry a list of alternative names; a name resolves to
    ''' the member's position.
    ''' </summary>
    Public Class ComplexExprObject
        Public Name As String
        Public MemberCount As Integer
        Public Members()() As String

#Region "Constructors/Initializers"
        Public Sub New(ByVal name As String)
            Me.Name = name
            MemberCount = 0
        End Sub

        Public Sub AddMember(ByVal names() As String)
            ' ReDim Preserve copies the array on every call, growing it by one slot; the new
            ' member's index is the old MemberCount.
            ReDim Preserve Members(MemberCount)
            Members(MemberCount) = names
            MemberCount += 1
        End Sub
#End Region
#Region "Methods"
        ''' <summary>
        ''' Scans members in order and returns the first one any of whose names matches through
        ''' StringMatch, so with duplicate names the earliest member wins.
        ''' </summary>
        Public Function LookupMemberIndex(ByVal member As String) As Integer
            For i As Integer = 0 To MemberCount - 1
                Dim names() As String = Members(i)
                For j As Integer = 0 To names.Length - 1
                    If StringMatch(member, names(j)) Then
                        Return i
                    End If
                Next j
            Next i
            ' NoMatch is returned when no member has a matching name, including when there are no
            ' members at all.
            Return NoMatch
        End Function
#End Region
    End Class
#End Region
#Region "ComplexExprDefineBlock Class"
    ''' <summary>
    ''' A named block of source lines with #name# placeholders that GenerateCode replaces with
    ''' argument text.
    ''' </summary>
    Public Class ComplexExprDefineBlock
        Public Name As String
        Public Source() As String
        Public ArgumentNames() As String
        Public ArgumentCount As Integer
        ''' <summary>
        ''' One regex per argument, built once in the constructor and reused by every GenerateCode
        ''' call.
        ''' </summary>
        Private Exprs() As Regex

#Region "Constructors/Initializers"
        Public Sub New(ByVal name As String, ByVal argumentNames() As String, ByVal argumentCount As Integer)

            Me.Name = name
            Me.ArgumentNames = argumentNames
            Me.ArgumentCount = argumentCount
            ' argumentNames must hold at least argumentCount entries; with zero arguments Exprs
            ' stays Nothing.
            If argumentCount > 0 Then
                ReDim Exprs(argumentCount - 1)
                For i As Integer = 0 To argumentCount - 1
                    ' Each pattern is the argument name enclosed in # signs, matched regardless of
                    ' case, so #Scale# and #SCALE# both match an argument named scale. The name is
                    ' placed in the pattern without escaping.
                    Exprs(i) = New Regex("#" + argumentNames(i) + "#", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                Next i
            End If
        End Sub

        Public Sub InitializeSource(ByVal block() As String, ByVal start As Integer, ByVal count As Integer)
            ' Must be called before GenerateCode, which reads Source.Length; a count of 0 gives an
            ' empty Source.
            ReDim Source(count - 1)
            For i As Integer = 0 To count - 1
                Source(i) = block(start + i)
            Next i
        End Sub
#End Region
#Region "Methods"
        Public Function GenerateCode(ByVal arguments() As String) As String()
            Dim n As Integer

            ' If an argument count/list mismatch occurs, just return the source
            If arguments Is Nothing OrElse arguments.Length <> ArgumentCount Then
                Return Source
            End If

            Dim code() As String
            ReDim code(Source.Length - 1)
            For n = 0 To Source.Length - 1
                Dim src As String = Source(n)
                ' Arguments are substituted in order, so text inserted for one argument can be
                ' matched by a later pattern. Example: with names X and Y and arguments "#Y#" and
                ' "3", #X# first becomes #Y# and then 3.
                For a As Integer = 0 To ArgumentCount - 1
                    src = Exprs(a).Replace(src, arguments(a))
                Next a
                code(n) = src
            Next n
            ' The substituted lines are joined with line feeds and handed to
            ' CompilerTools.GenerateBlock, whose output array is returned.
            Return CompilerTools.GenerateBlock(String.Join(vbLf, code))
        End Function
#End Region
    End Class
#End Region
#Region "ComplexExprMacros Class"
    '---------------------------------------------------------------------------------------------------------------------
    '    A collection of macros (ComplexExprMacros) holds the macro source,
    '    either built in or loaded from a file, and loads/saves that source
    '    as XML.
    Partial Public Class ComplexExprMacros
        Implements IComplexExprOwner

#Region "Constructors/Initializers"
        Public Sub New(ByVal path As String, ByVal type As MacroType)
            Me.Path = path
            Me.Type = type
            ' Reset, defined elsewhere in this class, rebuilds the collection from a source
            ' string; here it starts empty.
            Reset("")
        End Sub

        Public Sub New(ByVal path As String, ByVal type As MacroType, ByVal source As String)
            Me.Path = path
            Me.Type = type
            Reset(source)
        End Sub
#End Region
#Region "Variables"
        '  Macros file
        Public Path As String
        Public Type As MacroType
        Public Source As String
        Public Macros() As ComplexExprMacro
        Public Objects() As ComplexExprObject

        '  Code blocks
        Public Defines() As ComplexExprDefineBlock

        '  Status variable
        Public IsValid As Boolean = False

        '  Built-in macros
        Private Shared m_BuiltInMacros As ComplexExprMacros

        '  User's macros
        Private Shared m_MyMacros As ComplexExprMacros

        '  XML Tools
        Public Const ElementName As String = "Macros"
#End Region
#Region "Methods"
        ''' <summary>
        ''' Without a stream the file at Path is read, and a missing file returns silently and
        ''' leaves the current contents. Other failures are reported through Alert rather than
        ''' thrown.
        ''' </summary>
        Public Sub LoadXML(Optional ByVal stream As IO.Stream = Nothing)
            Dim xtr As XmlTextReaderEx = Nothing

            Try
                If stream Is Nothing Then
                    If FileExists(Path) Then
                        xtr = New XmlTextReaderEx(New IO.StreamReader(Path))
                    Else
                        Return
                    End If
                Else
                    xtr = New XmlTextReaderEx(stream)
                End If

                ' Whitespace nodes are skipped so that the reads in LoadMacros land directly on
                ' elements.
                xtr.WhitespaceHandling = Xml.WhitespaceHandling.None
                xtr.MoveToContent()
                LoadMacros(xtr)
            Catch ex As IO.FileNotFoundException
            Catch ex As Exception
                ' FileNotFoundException is caught above with no action, so only other errors reach
                ' this message.
                Alert(String.Format("An error occurred while loading macros file '{0}' ({1}).", Path, ex.Message))
            Finally
                ' The reader is closed in every case, including after an error or when it was
                ' built over a caller's stream.
                If xtr IsNot Nothing Then
                    xtr.Close()
                End If
            End Try
        End Sub

        '  SAVE
        '  This routine saves macros info to an XmlTextWriter.
        '  see XMLTools.Save.
        Public Sub Save()
            ' Writes to Path, with XMLTools.Save calling the private Save overload to emit the
            ' element content.
            XMLTools.Save(ElementName, Path, New SaveElement(AddressOf Save))
        End Sub
#End Region
#Region "Helper Methods"
        Private Sub LoadMacros(ByVal xtr As XmlTextReaderEx)
            ' Expects a Macros element whose first child is named Source, compared
            ' case-sensitively; otherwise nothing changes.
            If xtr.IsElement(ElementName) Then
                If xtr.Read() AndAlso xtr.Name.Equals("Source") Then
                    ' The CDATA text is the complete macro source, kept as one string.
                    Dim source As String = xtr.LoadCDATA
                    xtr.Read()
                    xtr.Read()
                    ' The reader is advanced twice after the CDATA is taken, and the collection is
                    ' then rebuilt from the loaded source.
                    Reset(source)
                End If
            End If
        End Sub

        '  SAVE
        '  This routine saves macros info to an XmlTextWriter.
        Private Sub Save(ByVal xtw As XmlTextWriterEx)
            ' Writes the same shape LoadMacros reads: a Macros element holding one Source element
            ' with the text as CDATA.
            xtw.WriteStartElement(ElementName)
            ' With no source, an empty Macros element is written, which LoadMacros accepts without
            ' changing anything.
            If Source IsNot Nothing Then
                xtw.WriteStartElement("Source")
                xtw.SaveCDATA(Source)
                xtw.WriteEndElement()
            End If
            xtw.WriteEndElement()
        End Sub
#End Region
    End Class
#End Region
End Class
End Namespace
