' Compiles and runs source text for the ComplexExpr expression engine. The public entry points
' store symbol tables, proxies and macros in fields and then call one private Compile. That
' Compile splits the source into a block of statements, expands includes, turns the block into a
' node list, and copies it into m_Nodes with m_Count. The Evaluate overloads compile an assignment
' to DefaultVariable (or raw instructions), run the nodes through Evaluate(), and read results
' back from the symbol table. Macro sources go through CompileMacroInstructions, which handles
' defines, includes and macros in that order; KeySym instead writes a fixed 70-node program
' straight into m_Nodes.
Imports MiveNex.Utilities.MathTools
Imports MiveNex.GeometryTools
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports MiveNex.FractalTools.ComplexExpr


Namespace MiveNex.FractalTools
    Partial Public Class ComplexExpr

        ''' <summary>
        ''' Writes a fixed node program into m_Nodes without parsing any source, replacing whatever
        ''' was compiled before, and returns the array symbol arg that the program fills once
        ''' Evaluate runs it. Read as postfix steps, it first counts how many times argsym =
        ''' argsym^2 + zsym runs (zsym starting at c) before the AbsSqr of argsym reaches 256,
        ''' keeping the count in c1. It then uses that count to fill and rearrange two 32-element
        ''' arrays over 16 rounds. The inline comments use other names than the symbols the nodes
        ''' actually target.
        ''' </summary>
        Private Function KeySym(ByVal c As ComplexNumber) As ComplexSymbol
            Dim c1, temp, arg, zsym, argsym As ComplexSymbol, iteration As Integer

            'allocate variables
            c1 = CreateComplexSymbol("", False)
            ' arg and temp are sized again at run time by the ArrayAllocation nodes that follow
            ' the literal 32 (nodes 16 to 19), not by the 1 passed here.
            arg = CreateComplexArray("", 1)
            temp = CreateComplexArray("", 1)
            zsym = CreateComplexSymbol("", False)
            argsym = CreateComplexSymbol("", False)

            ' m_Count must equal the number of nodes written below, exactly 70 (indices 0 to 69).
            ' Every BranchIndex is an absolute index into this array, so inserting or removing a
            ' node shifts every later target; the outer loop exits by branching to 70, one past
            ' the last node.
            m_Count = 70
            ReDim m_Nodes(m_Count - 1)

            ' iteration is the index of the next free node slot; the comments below give each
            ' section's starting index so it can be matched against the BranchIndex values.
            iteration = 0

            'c1=c
            m_Answer = 42
            ' Node 0 sets zsym from the literal c. Statement nodes in this method pass -2 to the
            ' constructor, and nodes that yield a value pass -1.
            Dim node As New ComplexExprNode(ComplexExprNode.NodeType.VariableLiteralAssignment, -2)
            node.Symbol = zsym
            node.Literal = c
            m_Nodes(iteration) = node
            iteration += 1

            'Zz
            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableLiteralAssignment, -2)
            ' Node 1 assigns argsym with no literal set, so it takes the node's default literal;
            ' the 'Zz' comment above refers to this symbol.
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            'arg=0
            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableLiteralAssignment, -2)
            ' Node 2 resets c1, not arg; c1 is the iteration counter that nodes 12 to 14
            ' increment.
            node.Symbol = c1
            m_Nodes(iteration) = node
            iteration += 1

            'while abs(Zz)<256
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            ' Nodes 3 to 6 form the loop test: the AbsSqr of argsym is compared with 256, and node
            ' 6 leaves the loop by jumping to node 16.
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.AbsSqr
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            ' With Z2IsLiteral the second operand comes from node.Literal, here 256, so no
            ' separate literal node is needed.
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
            node.Literal.R = 256
            node.Info.Operator2 = ComplexExprNode.Operator2Type.LessThan
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch, -2)
            node.Info.BranchIndex = 16
            m_Nodes(iteration) = node
            iteration += 1

            '   Zz=Zz*Zz+c
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            ' Nodes 7 to 11 square argsym, add zsym and store the sum back in argsym; zsym still
            ' holds c at this point.
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.Pow2
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = zsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            node.Info.Operator2 = ComplexExprNode.Operator2Type.Add
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableAssignment, -2)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            '    arg=arg+1
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            ' Nodes 12 to 14 add one to c1, and node 15 jumps back to the test at node 3. For
            ' example, with c = 10 argsym goes 0 to 10 (c1 = 1), passes the test since 100 < 256,
            ' then goes to 110 (c1 = 2), and 12100 ends the loop with c1 = 2.
            node.Symbol = c1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.OptAdd1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableAssignment, -2)
            node.Symbol = c1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch, -2)
            node.Info.BranchIndex = 3
            m_Nodes(iteration) = node
            iteration += 1

            'esc=32
            node = New ComplexExprNode(ComplexExprNode.NodeType.Literal, -1)
            ' Nodes 16 to 19 push 32 and allocate arg, then push 32 and allocate temp.
            node.Literal.R = 32
            m_Nodes(iteration) = node
            iteration += 1

            'dim esc[32]
            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayAllocation, -2)
            node.Symbol = arg
            m_Nodes(iteration) = node
            iteration += 1

            'tmp=32
            node = New ComplexExprNode(ComplexExprNode.NodeType.Literal, -1)
            node.Literal.R = 32
            m_Nodes(iteration) = node
            iteration += 1

            'dim tmp[32]
            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayAllocation, -2)
            node.Symbol = temp
            m_Nodes(iteration) = node
            iteration += 1

            'k=0
            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableLiteralAssignment, -2)
            ' Node 20 reuses zsym, whose value c is no longer needed, as the round counter k.
            ' Nodes 21 to 23 run rounds while k is below 16 and leave through node 23 to index 70,
            ' the end of the program.
            node.Symbol = zsym
            m_Nodes(iteration) = node
            iteration += 1

            ' while k<16
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = zsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
            node.Literal.R = 16
            node.Info.Operator2 = ComplexExprNode.Operator2Type.LessThan
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch, -2)
            node.Info.BranchIndex = 70
            m_Nodes(iteration) = node
            iteration += 1

            '  kk=0
            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableLiteralAssignment, -2)
            ' Node 24 reuses argsym as the index kk for the first inner loop (nodes 25 to 43),
            ' which exits to node 44 once kk reaches 32.
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            ' while kk<32
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
            node.Literal.R = 32
            node.Info.Operator2 = ComplexExprNode.Operator2Type.LessThan
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch, -2)
            node.Info.BranchIndex = 44
            m_Nodes(iteration) = node
            iteration += 1

            '      j=137*arg+179
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            ' Nodes 28 to 32 step c1 to (137 * c1 + 179) mod 256 for each element, so the escape
            ' count seeds a sequence. For example, c1 = 2 gives (274 + 179) mod 256 = 453 - 256 =
            ' 197.
            node.Symbol = c1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function2, -1)
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
            node.Literal.R = 137
            node.Info.Function2 = ComplexExprNode.Function2Type.OptMulR
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function2, -1)
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
            node.Literal.R = 179
            node.Info.Function2 = ComplexExprNode.Function2Type.OptAddR
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
            node.Literal.R = 256
            node.Info.Operator2 = ComplexExprNode.Operator2Type.Modulus
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableAssignment, -2)
            node.Symbol = c1
            m_Nodes(iteration) = node
            iteration += 1

            ' Nodes 33 to 39 set arg[kk] to (arg[kk] + c1) mod 256. The index is pushed again at
            ' node 38, after the value and just before the ArrayItemAssignment.
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayItem, -1)
            node.Symbol = arg
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = c1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            node.Info.Operator2 = ComplexExprNode.Operator2Type.Add
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
            node.Literal.R = 256
            node.Info.Operator2 = ComplexExprNode.Operator2Type.Modulus
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayItemAssignment, -2)
            node.Symbol = arg
            m_Nodes(iteration) = node
            iteration += 1

            '    kk=kk+1
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            ' Nodes 40 to 42 increment kk, and node 43 jumps back to the inner test at node 25.
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.OptAdd1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableAssignment, -2)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch, -2)
            node.Info.BranchIndex = 25
            m_Nodes(iteration) = node
            iteration += 1

            '  kk=0
            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableLiteralAssignment, -2)
            ' Node 44 resets kk for the second inner loop (nodes 45 to 63), which runs 16 times
            ' and exits to node 64.
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            ' while kk<16
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
            node.Literal.R = 16
            node.Info.Operator2 = ComplexExprNode.Operator2Type.LessThan
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch, -2)
            node.Info.BranchIndex = 64
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            ' With Z1IsLiteral the literal 31 is the first operand, giving 31 - kk, so nodes 48 to
            ' 53 copy arg[31 - kk] into temp[2 * kk]. For kk = 0 that is arg[31] into temp[0]; for
            ' kk = 15 it is arg[16] into temp[30].
            node = New ComplexExprNode(ComplexExprNode.NodeType.Operator2, -1)
            node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z1IsLiteral
            node.Literal.R = 31
            node.Info.Operator2 = ComplexExprNode.Operator2Type.Subtract
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayItem, -1)
            node.Symbol = arg
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.OptMul2
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayItemAssignment, -2)
            node.Symbol = temp
            m_Nodes(iteration) = node
            iteration += 1

            ' Nodes 54 to 59 copy arg[kk] into temp[2 * kk + 1]. Over 16 steps the two copies fill
            ' all 32 slots of temp, interleaving the back half reversed with the front half, e.g.
            ' temp[0..3] = arg[31], arg[0], arg[30], arg[1].
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayItem, -1)
            node.Symbol = arg
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.OptMul2
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.OptAdd1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayItemAssignment, -2)
            node.Symbol = temp
            m_Nodes(iteration) = node
            iteration += 1

            '     kk=kk+1
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            ' Nodes 60 to 62 increment kk, and node 63 jumps back to node 45.
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.OptAdd1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableAssignment, -2)
            node.Symbol = argsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch, -2)
            node.Info.BranchIndex = 45
            m_Nodes(iteration) = node
            iteration += 1

            '  esc=tmp
            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayArgument, -2)
            ' Nodes 64 and 65 assign the whole temp array to arg, so the next round works on the
            ' interleaved order.
            node.Symbol = temp
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.ArrayAssignment, -2)
            node.Symbol = arg
            m_Nodes(iteration) = node
            iteration += 1

            '  k=k+1
            node = New ComplexExprNode(ComplexExprNode.NodeType.Variable, -1)
            ' Nodes 66 to 68 add one to k, and node 69 jumps back to the round test at node 21.
            node.Symbol = zsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.Function1, -1)
            node.Info.Function1 = ComplexExprNode.Function1Type.OptAdd1
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.VariableAssignment, -2)
            node.Symbol = zsym
            m_Nodes(iteration) = node
            iteration += 1

            node = New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch, -2)
            node.Info.BranchIndex = 21
            m_Nodes(iteration) = node
            iteration += 1

            ' Only the symbol is returned here; its contents are produced when the nodes are
            ' evaluated.
            Return arg
        End Function

        ' === PUBLIC COMPILER METHODS ===============================================

        Public Function Compile(ByVal instructions As String, ByVal globalSymbolTable As ComplexSymbolTable, ByVal symbolTable As ComplexSymbolTable, ByVal proxies() As FunctionProxy, ByVal macros As ComplexExprMacros, ByVal globalInstructions As Boolean) As Boolean
            ' Stores the caller's tables, proxies and macros for the shared Compile, with
            ' optimization on, syntax errors shown and globalInstructions passed through.
            m_GlobalSymbolTable = globalSymbolTable
            m_SymbolTable = symbolTable
            m_Proxies = proxies
            m_Macros = macros
            m_Optimize = True
            Return Compile(instructions, False, globalInstructions)
        End Function

        Public Function Compile(ByVal instructions As String, ByVal symbolTable As ComplexSymbolTable) As Boolean
            ' Works like the overload above but clears global symbols, proxies and macros, so
            ' nothing from an earlier compile on this instance carries over.
            m_GlobalSymbolTable = Nothing
            m_SymbolTable = symbolTable
            m_Proxies = Nothing
            m_Macros = Nothing
            m_Optimize = True
            Return Compile(instructions, False, False)
        End Function

        Public Function Evaluate(ByVal expression As String, ByRef result As ComplexNumber) As Boolean
            ' Wraps the expression as an assignment to DefaultVariable. When compiling fails, the
            ' Function returns its default False and result is left untouched.
            If Compile(DefaultVariable & "=" & expression) Then
                Evaluate()
                ' Symbols(0) is the DefaultVariable symbol because the private Compile adds it to
                ' the table first.
                result = m_SymbolTable.Symbols(0).Data
                Return True
            End If
        End Function

        Private Function Compile(ByVal instructions As String) As Boolean
            m_GlobalSymbolTable = Nothing
            ' Builds a fresh table holding DefaultVariable followed by the default literals and
            ' freezes it. The compile is quiet and unoptimized, so a failure returns False without
            ' an alert.
            m_SymbolTable = New ComplexSymbolTable
            m_SymbolTable.Add(New ComplexSymbol(-1, 1, DefaultVariable))
            m_SymbolTable.Add(CompilerTools.DefaultLiterals)
            m_SymbolTable.Frozen = True
            m_Proxies = Nothing
            m_Macros = Nothing

            m_Optimize = False
            Return Compile(instructions, True, False)
        End Function

        Public Function Evaluate(ByVal expression As String, ByVal literalArray As ArrayList, ByRef result As ComplexNumber) As Boolean
            ' Works like the Evaluate above, but the literals come from the caller.
            If Compile(DefaultVariable & "=" & expression, literalArray) Then
                Evaluate()
                result = m_SymbolTable.Symbols(0).Data
                Return True
            End If
        End Function

        Private Function Compile(ByVal instructions As String, ByVal literalArray As ArrayList) As Boolean
            m_GlobalSymbolTable = Nothing
            m_SymbolTable = New ComplexSymbolTable
            m_SymbolTable.Add(New ComplexSymbol(-1, 1, DefaultVariable))
            ' Unlike the overload above, this one leaves m_Optimize unset, so it keeps whatever
            ' value the previous compile on this instance left.
            m_SymbolTable.Add(literalArray)
            m_SymbolTable.Frozen = True
            m_Proxies = Nothing
            m_Macros = Nothing

            Return Compile(instructions, True, False)
        End Function

        Public Function Evaluate(ByVal instructions As String, ByVal literalArray As ArrayList) As Boolean
            m_GlobalSymbolTable = Nothing
            ' Runs arbitrary instructions against a new, unfrozen table that holds only the given
            ' literals and no DefaultVariable. Syntax errors are shown, m_Optimize is left as it
            ' was, and the Function returns False if compiling fails.
            m_SymbolTable = New ComplexSymbolTable
            m_SymbolTable.Add(literalArray)
            m_Proxies = Nothing
            m_Macros = Nothing

            If Compile(instructions, False, False) Then
                Evaluate()
                Return True
            End If
        End Function

        Public Function SymbolTable() As ComplexSymbolTable
            ' Returns the table from the most recent compile; each Compile or Evaluate call may
            ' replace it.
            Return m_SymbolTable
        End Function

        ' === MACRO COMPILER METHODS ===============================================

        Public Shared Function CompileMacros(ByVal owner As IComplexExprOwner, ByVal macros As ComplexExprMacros, _
                                             Optional ByVal literals As ArrayList = Nothing, _
                                             Optional ByVal proxies() As FunctionProxy = Nothing) As ComplexExprMacros
            ' Each call uses a new compiler instance, so its fields do not mix with any other
            ' compile. Missing literals fall back to the default literal array.
            Dim CompilerPointer As New ComplexExpr
            If literals Is Nothing Then literals = CompilerTools.DefaultLiteralArray()
            CompilerPointer.Owner = owner
            Return CompilerPointer.CompileMacroInstructions(macros, literals, proxies)
        End Function

        Public Shared Function CompileMacros(ByVal macros As ComplexExprMacros) As ComplexExprMacros
            Dim CompilerPointer As New ComplexExpr
            ' The macros object itself serves as the owner, so its Title is what a syntax error
            ' reports.
            CompilerPointer.Owner = macros
            Return CompilerPointer.CompileMacroInstructions(macros, CompilerTools.DefaultLiteralArray, Nothing)
        End Function

        Private Function CompileMacroInstructions(ByVal macros As ComplexExprMacros, ByVal literals As ArrayList, ByVal proxies() As FunctionProxy) As ComplexExprMacros
            Dim Block() As String

            'Initialization
            m_Optimize = True

            m_Macros = macros
            ' The macros are reset and marked valid before compiling; only the SyntaxError path
            ' below clears IsValid.
            m_Macros.Initialize()
            m_Macros.IsValid = True
            m_CompilingMacro = True

            'Compile macros
            If m_Macros.Source.Length <> 0 Then

                ' Fresh loop stack and error state. The SyntaxError path indexes Block with
                ' m_ErrorIndex, so a failing step must leave it pointing at a statement.
                m_LoopRecordStack = New LoopRecordStack
                m_ErrorIndex = -1
                m_ErrorText = ""

                'Load fractal objects
                LoadObjects()

                'Get all of the macro statents
                Block = CompilerTools.GenerateBlock(m_Macros.Source)

                'Get defines
                If Not ProcessDefines(Block) Then GoTo SyntaxError

                'Process includes
                If Not ProcessIncludes(Block) Then GoTo SyntaxError

                'Load all of the macros
                If Not ProcessMacros(Block, literals, proxies) Then GoTo SyntaxError
            End If

            'Macro compile came out on the up and up
            Return m_Macros

SyntaxError:
            ' The macros object is returned even after an error, with IsValid False, so callers
            ' have to check IsValid rather than the return value.
            ShowSyntaxError(Block(m_ErrorIndex), m_ErrorText)
            m_Macros.IsValid = False
            Return m_Macros
        End Function

        Private Function CreateMacroProcessor(ByVal macro As ComplexExprMacro) As ComplexExpr
            Dim Result As ComplexExpr
            ' Builds a separate compiler for one macro. It shares this instance's macros and
            ' loaded objects but has its own loop stack, error state and nodes, so compiling a
            ' macro body does not touch the caller's node list.
            Result = New ComplexExpr()
            With Result
                .Owner = Owner
                .m_Macros = m_Macros
                .m_Objects = m_Objects
                .m_ObjectCount = m_ObjectCount
                .m_CompilingMacro = True
                .m_WorkingMacro = macro
                .m_LoopRecordStack = New LoopRecordStack
                .m_ErrorIndex = -1
                .m_ErrorText = ""
            End With
            Return Result
        End Function

        ' === STANDARD COMPILER PROCESSING =========================================

        Private Function Compile(ByVal instructions As String, ByVal quiet As Boolean, ByVal globalInstructions As Boolean) As Boolean
            Dim Block() As String, NodeArray As ArrayList

            'Initialization
            m_GlobalInstructions = globalInstructions
            ' Resets state first, so a failed or empty compile never reports a prior compile's
            ' results. IsEmpty stays True when instructions is empty.
            m_Count = 0
            IsValid = True
            IsEmpty = True

            'Compile instruction set
            If instructions.Length <> 0 Then
                'Initialization
                m_LoopRecordStack = New LoopRecordStack
                m_ErrorIndex = -1
                m_ErrorText = ""

                'Generate instruction set
                LoadObjects()
                Block = CompilerTools.GenerateBlock(instructions)

                'Replace all objects with their actual instructions, includes add macros, loop unwrapping, and variable renaming
                If Not ProcessIncludes(Block) Then GoTo SyntaxError

                'Process a code block
                NodeArray = New ArrayList(16 + Block.Length * 8)
                ' ProcessBlock fills NodeArray from the whole block, statements 0 to Block.Length.
                ' The initial capacity is 16 plus 8 per statement (e.g. 10 statements reserve 96
                ' entries) and is only a size hint.
                If Not ProcessBlock(Block, 0, Block.Length, NodeArray) Then GoTo SyntaxError

                'Copy the instructions to the execute array
                ResetNodes(NodeArray)

                'Test if lhs is now empty
                IsEmpty = m_Count = 0
            Else

                'lhs (instructions) is empty
            End If
            ' Reached both after a successful compile and for empty instructions; in the empty
            ' case m_Count is 0 and IsEmpty is True.
            Return True

SyntaxError:
            ' quiet suppresses only the alert. IsValid and IsEmpty are set False either way, and
            ' the error details stay in m_ErrorIndex and m_ErrorText.
            If Not quiet Then ShowSyntaxError(Block(m_ErrorIndex), m_ErrorText)
            IsEmpty = False
            IsValid = False
            Return False
        End Function

        Private Sub ShowSyntaxError(ByVal statement As String, ByVal errorText As String)
            ' When an owner is set, its Title names the source being compiled in the alert.
            If Owner Is Nothing Then
                DebugOutput.Alert(String.Format(vbCrLf & "A syntax error occurred on the statement:" & vbCrLf & "   {0}" & vbCrLf & "{1}", statement, errorText))
            Else
                DebugOutput.Alert(String.Format(vbCrLf & "During the compile of {2}," & vbCrLf & "a syntax error occurred on the statement:" & vbCrLf & "   {0}" & vbCrLf & "{1}", statement, errorText, Owner.Title))
            End If
        End Sub

        Private Sub ResetNodes(ByVal nodeArray As ArrayList)
            m_Count = nodeArray.Count
            ' Sized exactly to the list. A zero-count list gives ReDim m_Nodes(-1), an empty
            ' array, and Array.Copy with length 0 copies nothing.
            ReDim m_Nodes(m_Count - 1)

            Array.Copy(nodeArray.ToArray, m_Nodes, m_Count)
        End Sub


        ' === RESET NODE COMPILER PROCESSING =======================================


        Private Sub ResetNodes(ByVal ParamArray nodes() As ComplexExprNode)
            Dim iteration As Integer

            m_Count = nodes.Length
            ' Reallocates only when the array is missing or too small, so old nodes past m_Count
            ' can remain, and code reading m_Nodes must stop at m_Count. For example, passing 4
            ' nodes into a 10-slot array leaves slots 4 to 9 holding earlier nodes.
            If m_Nodes Is Nothing OrElse m_Count > m_Nodes.Length Then ReDim m_Nodes(m_Count - 1)

            For iteration = 0 To m_Count - 1

                'Copy node over
                m_Nodes(iteration) = nodes(iteration)

            Next iteration
        End Sub

        Public Function IsSymbolPresent(ByVal sym As ComplexSymbol) As Boolean
            Dim iteration As Integer

            ' Compares by reference with Is, so a different symbol with the same name does not
            ' match. Nothing or no match gives False, and only the first m_Count nodes are
            ' searched.
            If Not sym Is Nothing Then

                'Search for a node that uses sym
                For iteration = 0 To m_Count - 1
                    If m_Nodes(iteration).Symbol Is sym Then Return True
                Next
            End If
        End Function
    End Class
End Namespace
