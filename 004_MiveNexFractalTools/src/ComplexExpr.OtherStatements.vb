' Compiles one source statement into expression-tree nodes and appends them to the caller's node
' array. ProcessOtherStatement tries a fixed sequence of recognizers: the two Return forms, Break
' and Continue, FSK.OverrideValue, the Debug helpers, the Array, Geometry, CurveTrap,
' HyperbolicTiling, Horner and Random built-ins, and then user method calls. Anything left over
' goes to ProcessDeclarationOrAssignmentStatement. Most matched branches check their arguments,
' build a ComplexExprTreeNode (usually a SpecialMethod node tagged with a SpecialMethodType), pass
' it through Optimize and then call Load. Failures set or extend the shared m_ErrorText and return
' False. Throughout, the method reads compile state such as m_CompilingMacro, m_WorkingMacro,
' m_LoopRecordStack, m_GlobalInstructions and the symbol, object and proxy tables.
Option Strict On
Option Explicit On

Imports MiveNex.FractalTools.CompilerTools

Namespace MiveNex.FractalTools

#Region " ComplexExpr - Process Other Statements "


    Partial Public Class ComplexExpr

        ''' <summary>
        ''' Returns True once the statement has been turned into nodes and loaded into nodeArray.
        ''' Every failure leaves through Exit Function, so the result is the Boolean default False
        ''' and m_ErrorText holds the explanation. In the final Else branch the result is whatever
        ''' ProcessDeclarationOrAssignmentStatement returns. The branches are tried top to bottom,
        ''' and the first recognizer that accepts s decides how the statement is compiled.
        ''' </summary>
        Private Function ProcessOtherStatement( _
         ByVal s As String, _
         ByVal nodeArray As ArrayList) As Boolean

            ' Argument texts produced by SplitArguments for the Debug branch, one entry per
            ' comma-separated argument.
            Dim q As ArrayList
            ' Text of the single argument being compiled. The Debug and Array.Append loops reuse
            ' it, and their error messages quote it.
            Dim arg As String
            ' Symbol-table entry for the branches that take a named variable or array rather than
            ' an expression.
            Dim sym As ComplexSymbol
            ' Number of Debug data arguments. It is also the index of the extra trailing child
            ' that holds the data-slot total.
            Dim count As Integer
            ' Loop index in the Debug and PrintSymbols branches. In Array.Append it instead
            ' receives the rank that IsArraySpec parses.
            Dim i As Integer

            ' These text slots start empty and are filled as outputs by the recognizers and
            ' parsers below. Several branches share them: proxy_name carries an FSK.OverrideValue
            ' name, an enum name, a proxy name or a Color symbol name, depending on the branch.
            Dim object_name As String = ""
            Dim array_name As String = ""
            ' Filled by IsMethodCall and used only to name the method in error messages.
            Dim method_name As String = ""
            ' Format string returned by ParseDebugStatement and stored on the Debug node's
            ' MessageString.
            Dim message As String = ""
            ' Argument text returned by most recognizers. The descriptor-driven branches hand it
            ' whole to ProcessArgs.
            Dim s2 As String = ""
            Dim proxy_name As String = ""

            ' ArrayAppend
            Dim qText As ArrayList
            ' Number of comma-separated arguments to Array.Append, with the array itself counted.
            Dim qty As Integer
            ' Index over the value arguments only. Child qIndex is built from qText(qIndex + 1)
            ' because qText(0) is the array.
            Dim qIndex As Integer
            ' Child count of the Array.Append node. It equals qty because the array's own slot is
            ' replaced by the trailing data-count literal.
            Dim qLen As Integer

            ' Tree under construction. Optimize returns a tree that is assigned back here, so only
            ' the returned tree is loaded.
            Dim expr As ComplexExprTreeNode
            ' Debug variant chosen by ParseDebugStatement and copied onto the node's
            ' Info.SpecialMethod.
            Dim special_type As ComplexExprNode.SpecialMethodType
            ' Total scalar slots covered by Debug or Array.Append arguments. A complex scalar
            ' counts as 1 and an object counts as its type's MemberCount.
            Dim data_count As Integer

            ' Caution: Do the easily recognizable syntax before
            '	doing the more obscure "IsMethodCall()" and
            ' "IsDeclarationOrAssignmentStatement()" which
            ' are pretty much guaranteed to smash through.

            Dim expr_text As String = ""

            ' Return
            If (IsMacroReturnStatement(s, expr_text)) Then

                ' A Return with a value is legal only while a macro is being compiled.
                ' m_WorkingMacro is read only after this guard has passed.
                If (Not (m_CompilingMacro)) Then
                    m_ErrorText = "Only functions may return values."
                    Exit Function
                End If

                ' A macro declared with ElementType.Void may use only the bare Return handled in
                ' the next branch.
                If (m_WorkingMacro.Type = ElementType.Void) Then
                    m_ErrorText = "Methods declared void may not return values."
                    Exit Function
                End If

                ' GenerateTree yields Nothing when the expression cannot be built. The message is
                ' then added with AppendToErrorText instead of replacing m_ErrorText.
                expr = GenerateTree(expr_text)
                If (expr Is Nothing) Then
                    AppendToErrorText("Badly formed Return statement expression.")
                    Exit Function
                End If

                ' No conversion is attempted: the expression's ResultType must equal the
                ' function's declared Type exactly. For example, returning a ComplexScalar from a
                ' function declared with an object type fails here.
                If (expr.ResultType <> m_WorkingMacro.Type) Then
                    m_ErrorText = "The type of the return value does not match the declared function type."
                    Exit Function
                End If

                ' The value's nodes are loaded first, so in nodeArray they come before the
                ' ReturnExpr node that follows them.
                expr = Optimize(expr)
                expr.Load(nodeArray)

                ' The ReturnExpr node has no children and Void type. Unlike the value, it is
                ' loaded without passing through Optimize.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.ReturnExpr, _
                 ElementType.Void, _
                 0)

                expr.Load(nodeArray)

                ' Both the value tree and the ReturnExpr node have been appended at this point.
                Return True

            End If

            ' Return
            If (IsReturnStatement(s)) Then

                ' Outside a macro a bare Return is always accepted. Inside a macro it is accepted
                ' only when the macro's type is Void, because a typed function must use the value
                ' form above.
                If (m_CompilingMacro AndAlso (Not (m_WorkingMacro.Type = ElementType.Void))) Then
                    m_ErrorText = "Missing expression on function return statement."
                    Exit Function
                End If

                ' A bare Return becomes a childless ReturnStatement node, loaded directly without
                ' Optimize.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.ReturnStatement, _
                 ElementType.Void, _
                 0)

                expr.Load(nodeArray)

                Return True

            End If

            ' Break
            If (IsBreakStatement(s)) Then

                ' An empty m_LoopRecordStack means no enclosing While/For is being compiled, so
                ' there is nothing to break out of.
                If (m_LoopRecordStack.Count = 0) Then
                    m_ErrorText = "Break statement found outside While/For loop."
                    Exit Function
                End If

                ' Break compiles to a childless UnconditionalBranch of Void type. Nothing written
                ' here gives the branch a destination.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.UnconditionalBranch, _
                 ElementType.Void, _
                 0)
                ' expr.Node is registered with the loop record before Optimize and Load run. The
                ' Count check above guarantees a record exists to receive it.
                m_LoopRecordStack.AddBreakNode(expr.Node)

                ' Optimize runs after registration, so the node handed to the loop record is the
                ' one from the unoptimized tree.
                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Continue
            If (IsContinueStatement(s)) Then

                ' Same guard as Break: Continue is refused when no loop record is open.
                If (m_LoopRecordStack.Count = 0) Then
                    m_ErrorText = "Continue statement found outside While/For loop."
                    Exit Function
                End If

                ' The node is built exactly like a Break node.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.UnconditionalBranch, _
                 ElementType.Void, _
                 0)
                ' This call, AddContinueNode instead of AddBreakNode, is the only thing that
                ' distinguishes Continue from Break in the emitted node.
                m_LoopRecordStack.AddContinueNode(expr.Node)

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' FSK.OverrideValue
            If (IsOverrideValueStatement(s)) Then

                ' The statement is refused before any parsing when OverrideValueProcessor is
                ' Nothing for these Instructions.
                If (OverrideValueProcessor Is Nothing) Then
                    m_ErrorText = "FSK.OverrideValue is not supported by these Instructions."
                    Exit Function
                End If

                ' Accepted only while m_GlobalInstructions is set, so the statement cannot appear
                ' outside the global section.
                If (Not (m_GlobalInstructions)) Then
                    m_ErrorText = _
                     "FSK.OverrideValue may be used only in the global section."
                    Exit Function
                End If

                ' ParseOverrideValueStatement splits the call into the quoted name (proxy_name)
                ' and the value expression text (expr_text). The two emptiness checks that follow
                ' catch calls that parse but leave either part blank.
                If (Not (ParseOverrideValueStatement(s, proxy_name, expr_text))) Then
                    m_ErrorText = _
                     "FSK.OverrideValue - invalid arguments." & _
                     " Expecting 2 arguments: a name (quoted string)" & _
                     " and a complex value expression."
                    Exit Function
                End If

                ' An empty quoted name is refused here even though the argument list itself
                ' parsed.
                If (proxy_name.Length = 0) Then
                    m_ErrorText = "FSK.OverrideValue - name string is required."
                    Exit Function
                End If

                ' A missing value expression is refused before GenerateTree is asked to build
                ' anything.
                If (expr_text.Length = 0) Then
                    m_ErrorText = "FSK.OverrideValue - value expression is required."
                    Exit Function
                End If

                ' The node has one child, the value expression. The name is not a child: it
                ' travels in MessageString.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 1)
                ' The SpecialMethod tag selects which built-in this Void node stands for.
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.FSKOverrideValue

                ' Built from expr_text. Nothing means the expression could not be turned into a
                ' tree.
                expr.Child(0) = GenerateTree(expr_text)
                If (expr.Child(0) Is Nothing) Then
                    AppendToErrorText("Badly formed 2nd argument to FSK.OverrideValue.")
                    Exit Function
                End If

                ' Only a ComplexScalar value is accepted. Any ResultType that is an object type is
                ' refused.
                If (expr.Child(0).ResultType <> ElementType.ComplexScalar) Then
                    m_ErrorText = "The type of the value expression may not be an object."
                    Exit Function
                End If

                ' The name is attached to the node before Optimize runs and the tree is loaded.
                expr.Node.MessageString = proxy_name
                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Debug
            If (IsDebugStatement(s)) Then

                ' ParseDebugStatement fills message with the format string and s2 with the
                ' remaining argument text, which is empty when there is none. It also sets
                ' special_type to the Debug variant to emit.
                If (Not (ParseDebugStatement(s, message, s2, special_type))) Then
                    m_ErrorText = _
                     "Badly formed arguments to Debug method." & _
                     " Expecting a format string followed by 0 or more arguments."
                    Exit Function
                End If

                ' data_count stays 0 when there are no data arguments, so the trailing literal is
                ' 0 in that case.
                data_count = 0
                ' Two node shapes are built: with argument text there is one child per argument
                ' plus the literal, and without it only the literal.
                If (s2.Length > 0) Then

                    ' SplitArguments splits s2 into individual argument texts. Each entry becomes
                    ' one child tree.
                    q = SplitArguments(s2, True)
                    count = q.Count

                    ' The node gets count + 1 children: one per argument plus a trailing literal
                    ' for data_count. For example, two arguments give 3 children, with the
                    ' arguments at indices 0 and 1 and the literal at 2.
                    expr = New ComplexExprTreeNode( _
                     ComplexExprNode.NodeType.SpecialMethod, _
                     ElementType.Void, _
                     count + 1)
                    ' The node records the variant chosen by the parser rather than a fixed
                    ' SpecialMethodType.
                    expr.Node.Info.SpecialMethod = special_type

                    ' With count = 0 the loop would not run anyway, so this guard only skips
                    ' computing the bound.
                    If (count <> 0) Then
                        Dim p2 As Integer = count - 1
                        For i = 0 To p2

                            ' The argument text is kept so that a failure message can quote it.
                            arg = CStr(q(i))
                            ' Each argument is compiled as a full expression. One bad argument
                            ' stops the whole statement.
                            expr.Child(i) = GenerateTree(arg)
                            If (expr.Child(i) Is Nothing) Then
                                AppendToErrorText( _
                                 String.Format( _
                                  "Badly formed argument to Debug method '{0}'.", _
                                  arg _
                                 ) _
                                )
                                Exit Function
                            End If
                            ' ResultType is an integer type code. It is either
                            ' ElementType.ComplexScalar or, for objects, an index into m_Objects.
                            Dim expr_type As Integer = expr.Child(i).ResultType()
                            ' A scalar argument occupies one data slot.
                            If (expr_type = ElementType.ComplexScalar) Then
                                data_count += 1
                            Else
                                ' An object argument counts as all of its members. For example, a
                                ' scalar plus an object whose type has 3 members give data_count =
                                ' 1 + 3 = 4.
                                data_count += _
                                 m_Objects(expr_type).MemberCount
                            End If

                        Next i
                    End If

                Else

                    ' With no argument text, the node gets a single child, index 0, which will
                    ' hold the zero data count.
                    count = 0
                    expr = New ComplexExprTreeNode( _
                     ComplexExprNode.NodeType.SpecialMethod, _
                     ElementType.Void, _
                     count + 1)
                    ' The node is tagged the same way as in the argument-bearing case.
                    expr.Node.Info.SpecialMethod = special_type

                End If

                ' The format string is stored on the node rather than as a child, in both shapes.
                expr.Node.MessageString = message
                ' The last child, at index count, is a numeric literal holding the data-slot
                ' total, converted to Double for CreateLiteral. With no arguments this is child 0
                ' holding 0.
                expr.Child(count) = _
                 ComplexExprTreeNode.CreateLiteral(CDbl(data_count))

                ' Optimize runs only after every child, including the literal, is in place.
                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Debug.PrintProxy
            If _
             (IsPrintProxyStatement(s, proxy_name)) _
            Then

                ' LookupProxy returns a negative index when no proxy of that name is known.
                Dim proxy_index = LookupProxy(proxy_name)
                If (proxy_index < 0) Then

                    ' The unknown name is quoted back in the message.
                    m_ErrorText = _
                     String.Format( _
                      "Badly formed argument to Debug.PrintProxy." & _
                      " Unknown function proxy '{0}'.", _
                      proxy_name _
                     )
                    Exit Function

                End If

                ' A non-negative index is used directly into m_Proxies.
                Dim proxy = m_Proxies(proxy_index)

                ' The node has no children; all of its information is in MessageString.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 0)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.DebugPrintProxy
                ' The node records the proxy's FunctionName, not the text the user wrote in the
                ' call.
                expr.Node.MessageString = proxy.FunctionName

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Debug.PrintEnum
            If (IsPrintEnumStatement(s, proxy_name, expr_text)) Then

                ' IsPrintEnumStatement supplies the enum name in proxy_name and the value
                ' expression in expr_text. Both must be non-empty.
                If (proxy_name.Length = 0) Then
                    m_ErrorText = "Debug.PrintEnum - enum name is required."
                    Exit Function
                End If

                ' A missing value expression is refused before any tree is built.
                If (expr_text.Length = 0) Then
                    m_ErrorText = "Debug.PrintEnum - enum value expression is required."
                    Exit Function
                End If

                ' The node has one child, the value. As with FSK.OverrideValue, the enum name goes
                ' into MessageString.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 1)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.DebugPrintEnum

                ' A failure to build the value is reported as a bad 2nd argument, since the name
                ' counts as the first.
                expr.Child(0) = GenerateTree(expr_text)
                If (expr.Child(0) Is Nothing) Then
                    AppendToErrorText("Badly formed 2nd argument to Debug.PrintEnum.")
                    Exit Function
                End If

                ' As with FSK.OverrideValue, only a ComplexScalar value is accepted.
                If (expr.Child(0).ResultType <> ElementType.ComplexScalar) Then
                    m_ErrorText = "The type of the enum value expression may not be an object."
                    Exit Function
                End If

                ' The enum name is stored on the node and not checked here against any table.
                expr.Node.MessageString = proxy_name
                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Debug.PrintColor
            If (IsPrintColorStatement(s, proxy_name)) Then

                ' The argument must name an existing symbol. It is looked up, not compiled as an
                ' expression.
                sym = LookupSymbol(proxy_name)
                If (sym Is Nothing) Then

                    m_ErrorText = _
                     String.Format( _
                      "Badly formed argument to Debug.PrintColor." & _
                      " Unknown symbol '{0}'.", _
                      proxy_name _
                     )
                    Exit Function

                End If

                ' Object types are compared by index: the symbol's Type must equal the index
                ' LookupObjectIndex returns for "Color".
                If (sym.Type <> LookupObjectIndex("Color")) Then

                    m_ErrorText = _
                     String.Format( _
                      "Badly formed argument to Debug.PrintColor." & _
                      " Argument '{0}' is not a Color object.", _
                      proxy_name _
                     )
                    Exit Function

                End If

                ' The node has no children; the Color variable reaches it through Node.Symbol.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 0)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.DebugPrintColor
                expr.Node.Symbol = sym

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Debug.PrintArray
            If (IsPrintArrayStatement(s, array_name)) Then

                ' Receives the rank that IsArraySpec parses from the argument.
                Dim rank_out As Integer
                ' IsArraySpec splits array_name into the bare symbol name (object_name) and the
                ' rank written in the argument. If it fails, control falls to the Else below.
                If (IsArraySpec(array_name, object_name, rank_out)) Then

                    ' The array is looked up by the bare name, without the rank notation.
                    sym = LookupSymbol(object_name)
                    If (sym Is Nothing) Then
                        m_ErrorText = _
                         String.Format( _
                          "Array '{0}' does not exist.", _
                          object_name _
                         )
                        Exit Function
                    End If

                    ' The symbol must exist and be declared as an array.
                    If (Not sym.IsArray) Then
                        m_ErrorText = _
                         String.Format( _
                          "Symbol '{0}' is not an array.", _
                          object_name _
                         )
                        Exit Function
                    End If

                    ' The rank written in the call must equal the declared ArrayRank, so an array
                    ' is refused when it is named with the wrong rank.
                    If (sym.ArrayRank <> rank_out) Then
                        m_ErrorText = _
                         String.Format( _
                          "Rank of array '{0}' does not match argument.", _
                          object_name _
                         )
                        Exit Function
                    End If

                    ' The node has no children; the array is referenced through Node.Symbol.
                    expr = New ComplexExprTreeNode( _
                     ComplexExprNode.NodeType.SpecialMethod, _
                     ElementType.Void, _
                     0)
                    expr.Node.Info.SpecialMethod = _
                     ComplexExprNode.SpecialMethodType.DebugPrintArray
                    expr.Node.Symbol = sym

                Else

                    ' Reached when the argument is not in array-spec form at all.
                    m_ErrorText = "Badly formed call to Debug.PrintArray."
                    Exit Function

                End If

                ' This point is reached only from the successful IsArraySpec path, because the
                ' Else exits.
                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Debug.PrintSymbols
            If (IsPrintSymbolsStatement(s, s2)) Then

                Dim x As String
                Dim q2 As ArrayList
                Dim count2 As Integer

                ' s2 includes its surrounding delimiters. Substring(1, Length - 2) drops the first
                ' and last characters, so "(a, b)" becomes "a, b". s2 must therefore be at least
                ' two characters long.
                q2 = SplitArguments(s2.Substring(1, s2.Length - 2), True)

                count2 = q2.Count

                ' The node gets count2 + 1 children: one OptByValArgument per symbol and a
                ' trailing literal holding count2.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 count2 + 1)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.DebugPrintSymbols

                ' Inside a macro the node also carries the current m_SymbolTable. Outside a macro
                ' SymbolTable is not set here.
                If (m_CompilingMacro) Then
                    expr.Node.SymbolTable = _
                     m_SymbolTable
                End If

                ' An empty argument list skips the loop and leaves only the literal child.
                If (count2 <> 0) Then

                    Dim p2 As Integer = count2 - 1
                    For i = 0 To p2

                        x = CStr(q2(i))
                        ' Each argument must be a plain symbol name. It is looked up directly
                        ' rather than compiled as an expression.
                        sym = LookupSymbol(x)

                        If (sym Is Nothing) Then
                            m_ErrorText = _
                             String.Format( _
                              "Debug.PrintSymbols - symbol '{0}' not found.", _
                              x _
                             )
                            Exit Function
                        End If

                        ' Array symbols are refused here and must be printed with
                        ' Debug.PrintArray.
                        If (sym.IsArray) Then
                            m_ErrorText = _
                             "Debug.PrintSymbols - array arguments are not" & _
                             " supported. Use Debug.PrintArray instead."
                            Exit Function
                        End If

                        ' Each child references its symbol directly and is typed with the symbol's
                        ' Type, instead of being a compiled expression tree.
                        expr.Child(i) = _
                         New ComplexExprTreeNode( _
                          ComplexExprNode.NodeType.OptByValArgument, _
                          sym.Type, _
                          0)
                        expr.Child(i).Node.Symbol = sym

                    Next i
                End If

                ' Unlike Debug, this literal is the symbol count, not a member total.
                ' Debug.PrintSymbols(a, b) gives children 0 and 1 for a and b and child 2 holding
                ' 2.
                expr.Child(count2) = _
                 ComplexExprTreeNode.CreateLiteral(CDbl(count2))

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Array.Append
            If (IsArrayAppendStatement(s, s2)) Then

                ' Uses the same delimiter stripping as PrintSymbols. qText(0) is the array spec
                ' and the remaining entries are the values to append.
                qText = SplitArguments(s2.Substring(1, s2.Length - 2), True)
                qty = qText.Count

                ' The array plus one value is the minimum. For example, Array.Append(arr, x) gives
                ' qty = 2.
                If (qty < 2) Then
                    m_ErrorText = _
                     "The arguments to Array.Append must include" & _
                     " the array and at least 1 other argument."
                    Exit Function
                End If

                ' s is a ByVal parameter, so reusing it for the first argument does not affect the
                ' caller. i receives the parsed rank.
                s = CStr(qText(0))
                If (Not (IsArraySpec(s, array_name, i))) Then
                    m_ErrorText = _
                     "The 1st argument to Array.Append must be an array."
                    Exit Function
                End If

                ' The lookup uses the bare array name that IsArraySpec extracted.
                sym = LookupSymbol(array_name)
                If (sym Is Nothing) Then
                    m_ErrorText = _
                     String.Format( _
                      "Array '{0}' passed to Array.Append does not exist.", _
                      array_name _
                     )
                    Exit Function
                End If

                If (Not sym.IsArray) Then
                    m_ErrorText = _
                     String.Format( _
                      "Symbol '{0}' passed to Array.Append is not an array.", _
                      array_name _
                     )
                    Exit Function
                End If

                ' There are two separate rank checks. The written rank must match the declared
                ' rank, and the declared rank must then be 1.
                If (sym.ArrayRank <> i) Then
                    m_ErrorText = _
                     String.Format( _
                      "Rank of array '{0}' passed to Array.Append does not match argument.", _
                      array_name _
                     )
                    Exit Function
                End If

                ' Only one-rank arrays can be appended to, whatever rank was written.
                If (sym.ArrayRank <> 1) Then
                    m_ErrorText = _
                     String.Format( _
                      "Rank of array '{0}' passed to Array.Append must equal 1.", _
                      array_name _
                     )
                    Exit Function
                End If

                ' data_count totals the scalar slots of the appended values, as in the Debug
                ' branch.
                data_count = 0
                qLen = qty
                ' The node gets qLen children: qty - 1 value trees in slots 0 to qty - 2, then the
                ' data_count literal in slot qty - 1. For example, an array plus three values
                ' gives qty = 4, value children 0-2 and the literal at 3.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 qLen)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.ArrayAppend
                ' The target array is attached through Node.Symbol rather than as a child.
                expr.Node.Symbol = sym

                ' The loop bound qty - 2 covers exactly the value arguments.
                Dim p2 As Integer = qty - 2
                For qIndex = 0 To p2

                    ' qText(qIndex + 1) skips the array spec at qText(0).
                    arg = CStr(qText(qIndex + 1))
                    expr.Child(qIndex) = GenerateTree(arg)
                    If (expr.Child(qIndex) Is Nothing) Then
                        AppendToErrorText( _
                         String.Format( _
                          "Badly formed argument to Array.Append method '{0}'.", _
                          arg _
                         ) _
                        )
                        Exit Function
                    End If

                    ' Each value must have exactly the array's element Type, so sym.Type is
                    ' compared with each child's ResultType.
                    Dim expr_Type As Integer = expr.Child(qIndex).ResultType
                    If (sym.Type <> expr_Type) Then
                        m_ErrorText = _
                         String.Format( _
                          "Type of array '{0}' passed to Array.Append must match all other arguments.", _
                          array_name _
                         )
                        Exit Function
                    End If

                    ' An object value covers MemberCount slots. Appending two scalars gives 2;
                    ' appending two objects of a 3-member type gives 6.
                    If (expr_Type = ElementType.ComplexScalar) Then
                        data_count += 1
                    Else
                        data_count += m_Objects(expr_Type).MemberCount
                    End If

                Next qIndex

                ' The trailing literal is written after the loop, converted to Double for
                ' CreateLiteral.
                expr.Child(qty - 1) = _
                 ComplexExprTreeNode.CreateLiteral(CDbl(data_count))

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Array.AppendValue
            ElseIf (IsArrayAppendValueStatement(s, s2)) Then

                ' Array.AppendValue takes exactly three arguments, checked through
                ' ArgumentDescriptor entries instead of parsing them by hand here.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 3)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.ArrayAppendValue

                ' CreateArray gives every slot the same defaults: non-array, type check required,
                ' -1. The Reset calls below override only the slots that differ, so slot 2 keeps
                ' these defaults.
                Dim param_desc = ArgumentDescriptor.CreateArray(3, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                ' Slot 0 must be a rank-1 array. Its type check is skipped because slot 1 is
                ' compared with it explicitly below.
                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, _
                 ArgumentDescriptor.TypeCheckMap.Skip, _
                 -1)

                ' Slot 1 is a non-array value whose type check is skipped. It is checked against
                ' slot 0 after parsing instead.
                param_desc(1).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Skip, -1)

                ' ProcessArgs compiles the text of s2 from index 0 to s2.Length - 1 into
                ' expr.Child according to param_desc. It is handed m_ErrorText, and the generic
                ' message is then added with AppendToErrorText.
                If (Not ProcessArgs(expr.Child, 3, s2, 0, s2.Length - 1, m_ErrorText, param_desc)) Then
                    AppendToErrorText( _
                     "Badly formed call to Array.AppendValue." _
                    )
                    Exit Function
                End If

                ' Both type checks were skipped, so the array and the value must agree here: the
                ' array child's ResultType must equal the value's.
                If (expr.Child(0).ResultType <> expr.Child(1).ResultType) Then
                    m_ErrorText = _
                     "Argument types for the array and value arguments to Array.AppendValue must match."
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Array.AppendArray
            ElseIf (IsArrayAppendArrayStatement(s, s2)) Then

                ' Array.AppendArray takes two arguments, both rank-1 arrays whose type checks are
                ' skipped.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 2)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.ArrayAppendArray

                ' Both slots are reset below, so the CreateArray defaults do not survive for
                ' either slot.
                Dim param_desc = ArgumentDescriptor.CreateArray(2, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, _
                 ArgumentDescriptor.TypeCheckMap.Skip, _
                 -1)

                ' The source array has the same shape rules as the destination.
                param_desc(1).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, _
                 ArgumentDescriptor.TypeCheckMap.Skip, _
                 -1)

                If (Not ProcessArgs(expr.Child, 2, s2, 0, s2.Length - 1, m_ErrorText, param_desc)) Then
                    AppendToErrorText( _
                     "Badly formed call to Array.AppendArray." _
                    )
                    Exit Function
                End If

                ' The two arrays must share a ResultType, since neither type was checked by
                ' ProcessArgs.
                If (expr.Child(0).ResultType <> expr.Child(1).ResultType) Then
                    m_ErrorText = _
                     "Argument types for the arguments to Array.AppendArray must match."
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

            End If

            ' Array.Copy
            If (IsArrayCopyStatement(s, s2)) Then

                ' Array.Copy takes five arguments. Slots 0 and 2 are arrays, and slots 1, 3 and 4
                ' keep the non-array, type-required defaults.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 5)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.ArrayCopy

                ' The defaults cover the three slots that are not reset below.
                Dim param_desc = ArgumentDescriptor.CreateArray(5, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                ' This Reset form omits the rank argument that other branches pass as 1, so no
                ' rank is given for this slot.
                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 ArgumentDescriptor.TypeCheckMap.Skip, _
                 -1)

                ' The second array slot uses the same rank-less form.
                param_desc(2).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 ArgumentDescriptor.TypeCheckMap.Skip, _
                 -1)

                ' ProcessArgs does all the checking; nothing after it compares the two arrays'
                ' types.
                If (Not ProcessArgs(expr.Child, 5, s2, 0, s2.Length - 1, m_ErrorText, param_desc)) Then
                    AppendToErrorText( _
                     "Badly formed call to Array.Copy." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Array.Clear
            ElseIf (IsArrayClearStatement(s, s2)) Then

                ' Array.Clear takes one argument: an array given through the rank-less Reset form.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 1)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.ArrayClear

                ' The default set by CreateArray is immediately replaced for the only slot.
                Dim param_desc = ArgumentDescriptor.CreateArray(1, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 ArgumentDescriptor.TypeCheckMap.Skip, _
                 -1)

                If (Not ProcessArgs(expr.Child, 1, s2, 0, s2.Length - 1, m_ErrorText, param_desc)) Then
                    AppendToErrorText( _
                     "Badly formed call to Array.Clear." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Array.Reverse
            ElseIf (IsArrayReverseStatement(s, s2)) Then

                ' Array.Reverse takes one argument, which must be a rank-1 array with its type
                ' check skipped.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 1)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.ArrayReverse

                Dim param_desc = ArgumentDescriptor.CreateArray(1, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, _
                 ArgumentDescriptor.TypeCheckMap.Skip, _
                 -1)

                If (Not ProcessArgs(expr.Child, 1, s2, 0, s2.Length - 1, m_ErrorText, param_desc)) Then
                    AppendToErrorText( _
                     "Badly formed call to Array.Reverse." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Array.Fill
            ElseIf (IsArrayFillStatement(s, s2)) Then

                ' Array.Fill has two slots. Slot 0 is an array whose type check is required,
                ' unlike the other Array branches, and slot 1 is a non-array value.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 2)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.ArrayFill

                Dim param_desc = ArgumentDescriptor.CreateArray(2, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                ' This rank-less Reset keeps TypeCheckMap.Require for the array slot.
                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                If (Not ProcessArgs(expr.Child, 2, s2, 0, s2.Length - 1, m_ErrorText, param_desc)) Then
                    AppendToErrorText( _
                     "Badly formed call to Array.Fill." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Array.ReDim
            ElseIf (IsArrayReDimStatement(s, s2)) Then

                ' Array.ReDim has two slots: a rank-1 array in slot 0 and a non-array value with
                ' the default type check in slot 1.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 2)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.ArrayReDim

                Dim param_desc = ArgumentDescriptor.CreateArray(2, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                ' Only the array slot is reset; slot 1 keeps the CreateArray defaults.
                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, _
                 ArgumentDescriptor.TypeCheckMap.Skip, _
                 -1)

                If (Not ProcessArgs(expr.Child, 2, s2, 0, s2.Length - 1, m_ErrorText, param_desc)) Then
                    AppendToErrorText( _
                     "Badly formed call to Array.ReDim." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Geometry.GeneratePointsOnEpicycloid
            ElseIf _
             (IsGeometryGeneratePointsOnEpicycloidStatement _
              (s, s2) _
             ) _
            Then

                ' Seven arguments: a rank-1 array in slot 0 and six non-array values using the
                ' CreateArray defaults.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 7)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType. _
                  GeometryGeneratePointsOnEpicycloid

                ' The defaults apply to slots 1 to 6.
                Dim param_desc = ArgumentDescriptor.CreateArray(7, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                ' On failure the generic message is appended after whatever ProcessArgs wrote to
                ' m_ErrorText.
                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   7, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc)) _
                Then
                    AppendToErrorText( _
                     "Badly formed call to Geometry.GeneratePointsOnEpicycloid." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Geometry.GeneratePointsOnHypocycloid
            ElseIf _
             (IsGeometryGeneratePointsOnHypocycloidStatement _
              (s, s2) _
             ) _
            Then

                ' Uses the same layout as the epicycloid branch: seven arguments, with slot 0 a
                ' rank-1 array.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 7)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType. _
                  GeometryGeneratePointsOnHypocycloid

                ' Slots 1 to 6 are plain values checked by the defaults.
                Dim param_desc = ArgumentDescriptor.CreateArray(7, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   7, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc)) _
                Then
                    AppendToErrorText( _
                     "Badly formed call to Geometry.GeneratePointsOnHypocycloid." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Geometry.GeneratePointsOnOscillator
            ElseIf _
             (IsGeometryGeneratePointsOnOscillator _
              (s, s2) _
             ) _
            Then

                ' Six arguments: slot 0 a rank-1 array and the rest plain values.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 6)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType. _
                  GeometryGeneratePointsOnOscillator

                Dim param_desc = ArgumentDescriptor.CreateArray(6, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   6, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc)) _
                Then
                    AppendToErrorText( _
                     "Badly formed call to Geometry.GeneratePointsOnOscillator." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Geometry.GeneratePointsOnRose
            ElseIf _
             (IsGeometryGeneratePointsOnRose _
              (s, s2) _
             ) _
            Then

                ' Uses the same six-argument layout as the oscillator branch; only the
                ' SpecialMethodType differs.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 6)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.GeometryGeneratePointsOnRose

                Dim param_desc = ArgumentDescriptor.CreateArray(6, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   6, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc)) _
                Then
                    AppendToErrorText( _
                     "Badly formed call to Geometry.GeneratePointsOnRose." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.Initialize
            ElseIf (IsCurveTrapInitializeStatement(s, s2)) Then

                ' CurveTrap.Initialize takes seven arguments. Nothing is passed instead of
                ' descriptors, so the per-slot array and type rules are whatever ProcessArgs
                ' applies without them.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 7)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapInitialize

                ' No descriptor array is built, so every slot gets the same handling from
                ' ProcessArgs.
                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   7, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.Initialize." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.InitializeSolidPolygonOptions
            ElseIf (IsCurveTrapInitializeSolidPolygonOptionsStatement(s, s2)) Then

                ' Two arguments, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 2)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapInitializeSolidPolygonOptions

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   2, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.InitializeSolidPolygonOptions." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddCircle
            ElseIf (IsCurveTrapAddCircleStatement(s, s2)) Then

                ' Six arguments, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 6)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddCircle

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   6, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddCircle." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddShape
            ElseIf (IsCurveTrapAddShapeStatement(s, s2)) Then

                ' Eight arguments, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 8)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddShape

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   8, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddShape." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddShape2
            ElseIf (IsCurveTrapAddShape2Statement(s, s2)) Then

                ' Nine arguments, one more than CurveTrap.AddShape, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 9)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddShape2

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   9, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddShape2." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddLine
            ElseIf (IsCurveTrapAddLineStatement(s, s2)) Then

                ' Five arguments, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 5)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddLine

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   5, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddLine." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddSegment
            ElseIf (IsCurveTrapAddSegmentStatement(s, s2)) Then

                ' Uses the same five-argument, descriptor-less layout as CurveTrap.AddLine; only
                ' the SpecialMethodType differs.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 5)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddSegment

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   5, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddSegment." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddSolidPolygon
            ElseIf (IsCurveTrapAddSolidPolygonStatement(s, s2)) Then

                ' Nine arguments. Only slot 0 is described as a rank-1 array; the other eight keep
                ' the defaults.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 9)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddSolidPolygon

                ' Unlike the other CurveTrap shape calls, this one builds descriptors because it
                ' takes an array.
                Dim param_desc = ArgumentDescriptor.CreateArray(9, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   9, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc) _
                 ) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddSolidPolygon." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddCurve
            ElseIf (IsCurveTrapAddCurveStatement(s, s2)) Then

                ' Ten arguments, with slot 0 a rank-1 array.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 10)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddCurve

                Dim param_desc = ArgumentDescriptor.CreateArray(10, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   10, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc) _
                 ) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddCurve." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddCurve2
            ElseIf (IsCurveTrapAddCurve2Statement(s, s2)) Then

                ' Eleven arguments, one more than CurveTrap.AddCurve, with slot 0 a rank-1 array.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 11)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddCurve2

                Dim param_desc = ArgumentDescriptor.CreateArray(11, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   11, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc) _
                 ) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddCurve2." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.AddKnot
            ElseIf (IsCurveTrapAddKnotStatement(s, s2)) Then

                ' Ten arguments, with two array slots: 0 and 2.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 10)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapAddKnot

                Dim param_desc = ArgumentDescriptor.CreateArray(10, _
                 ArgumentDescriptor.ArrayCheckMap.Prevent, _
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1)

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                ' This is the second array slot; slots 1 and 3 to 9 keep the non-array defaults.
                param_desc(2).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   10, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc) _
                 ) Then

                    AppendToErrorText( _
                     "Badly formed call to CurveTrap.AddKnot." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' CurveTrap.PrintCircleStatistics
            ElseIf (IsCurveTrapPrintCircleStatisticsStatement(s)) Then

                ' The node has no children. The recognizer takes only s and is not given s2.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 0)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.CurveTrapPrintCircleStatistics

                If (s2.Length <> 0) Then
                    AppendToErrorText( _
                     "Unexpected argument in call to CurveTrap.PrintCircleStatistics()." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' HyperbolicTiling.Initialize
            ElseIf (IsHyperbolicTilingInitializeStatement(s, s2)) Then

                ' Four arguments, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 4)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.HyperbolicTilingInitialize

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   4, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to HyperbolicTiling.Initialize." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' HyperbolicTiling.InitializeTransformations
            ElseIf _
             (IsHyperbolicTilingInitializeTransformationsStatement _
              (s, s2) _
             ) _
            Then

                ' One argument, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 1)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode. _
                  SpecialMethodType.HyperbolicTilingInitializeTransformations

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   1, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                 Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to HyperbolicTiling.InitializeTransformations." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' HyperbolicTiling.InitializeSymmetry
            ElseIf _
             (IsHyperbolicTilingInitializeSymmetryStatement _
              (s, s2) _
             ) _
            Then

                ' Two arguments, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 2)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode. _
                  SpecialMethodType.HyperbolicTilingInitializeSymmetry

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   2, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                 Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to HyperbolicTiling.InitializeSymmetry." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' HyperbolicTiling.InitializeWeights
            ElseIf _
             (IsHyperbolicTilingInitializeWeightsStatement _
              (s, s2) _
             ) _
            Then

                ' Three arguments, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 3)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode. _
                  SpecialMethodType.HyperbolicTilingInitializeWeights

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   3, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                 Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to HyperbolicTiling.InitializeWeights." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Horner.EvaluatePolynomialAndDerivative()
            ElseIf _
             (IsHornerEvaluatePolynomialAndDerivativeStatement _
              (s, s2) _
             ) _
            Then

                ' Three arguments. Slots 0 and 2 are rank-1 arrays, and slot 1 keeps the
                ' plain-value defaults.
                expr = New ComplexExprTreeNode( _
                         ComplexExprNode.NodeType.SpecialMethod, _
                         ElementType.Void, _
                         3)
                expr.Node.Info.SpecialMethod = _
                         ComplexExprNode. _
                          SpecialMethodType.HornerEvaluatePolynomialAndDerivative

                ' After slots 0 and 2 are reset, the CreateArray defaults survive only in slot 1.
                Dim param_desc = ArgumentDescriptor.CreateArray(3, _
                     ArgumentDescriptor.ArrayCheckMap.Prevent, _
                     ArgumentDescriptor.TypeCheckMap.Require, _
                     -1)

                ' z parameter

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                ' valuePN parameter
                param_desc(2).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                ' Parse args

                If _
                 (Not _
                  ProcessArgs( _
                   expr.Child, _
                   3, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   param_desc)) _
                Then
                    ' This message is added to whatever ProcessArgs reported.
                    AppendToErrorText( _
                     "Badly formed call to Horner.EvaluatePolynomialAndDerivative." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Horner.EvaluatePolynomialQuotientAndDerivative
            ElseIf _
             (IsHornerEvaluatePolynomialQuotientAndDerivative _
              (s, s2) _
             ) _
            Then

                ' Four arguments. Slots 0, 1 and 3 are rank-1 arrays, and only slot 2 keeps the
                ' non-array defaults.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 4)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode. _
                  SpecialMethodType.HornerEvaluatePolynomialQuotientAndDerivative

                ' Three of the four slots are reset below.
                Dim param_desc = ArgumentDescriptor.CreateArray(4, _
                    ArgumentDescriptor.ArrayCheckMap.Prevent, _
                    ArgumentDescriptor.TypeCheckMap.Require, _
                    -1)

                ' valueQN parameter

                param_desc(0).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                ' valueC parameter

                param_desc(1).Reset( _
                     ArgumentDescriptor.ArrayCheckMap.Require, _
                     1, ' Array param must be a 1D array
                     ArgumentDescriptor.TypeCheckMap.Require, _
                     -1) ' Array element type must be ComplexScalar

                ' valueXN parameter
                param_desc(3).Reset( _
                 ArgumentDescriptor.ArrayCheckMap.Require, _
                 1, ' Array param must be a 1D array
                 ArgumentDescriptor.TypeCheckMap.Require, _
                 -1) ' Array element type must be ComplexScalar

                ' All array rank and element checks for the three array slots happen inside this
                ' call.
                If _
             (Not _
              ProcessArgs( _
               expr.Child, _
               4, _
               s2, _
               0, _
               s2.Length - 1, _
               m_ErrorText, _
               param_desc) _
             ) Then
                    AppendToErrorText( _
                     "Badly formed call to Horner.EvaluatePolynomialQuotientAndDerivative." _
                    )
                    Exit Function
                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Random.Seed
            ElseIf (IsRandomSeedStatement(s, s2)) Then

                ' Random.Seed takes one argument, parsed without descriptors.
                expr = New ComplexExprTreeNode( _
                 ComplexExprNode.NodeType.SpecialMethod, _
                 ElementType.Void, _
                 1)
                expr.Node.Info.SpecialMethod = _
                 ComplexExprNode.SpecialMethodType.RandomSeed

                If (Not _
                  ProcessArgs( _
                   expr.Child, _
                   1, _
                   s2, _
                   0, _
                   s2.Length - 1, _
                   m_ErrorText, _
                   Nothing _
                  )) Then

                    AppendToErrorText( _
                     "Badly formed call to Random.Seed." _
                    )
                    Exit Function

                End If

                expr = Optimize(expr)
                expr.Load(nodeArray)

                Return True

                ' Method
            ElseIf (IsMethodCall(s, method_name, s2)) Then

                ' Set by ProcessMacro when it recognised the call but reported an error of its
                ' own.
                Dim error_found As Boolean
                ' ProcessMacro is given the whole statement text. A Nothing result with
                ' error_found left False is reported with the generic not-found message below.
                expr = ProcessMacro(s, 0, error_found, m_ErrorText)
                If (error_found) Then
                    ' Error message is set by ProcessMacro()
                    Exit Function
                End If

                ' Covers both an unknown name and arguments that match no macro.
                If (expr Is Nothing) Then
                    m_ErrorText = String.Format( _
                     "Function/method '{0}' not found or incorrect arguments.", _
                     method_name _
                    )
                    Exit Function
                End If

                ' As a statement, the call is allowed only when its ResultType is -2. Any other
                ' result type is refused as a value-returning function.
                If (expr.Node.ResultType <> -2) Then
                    m_ErrorText = String.Format( _
                     "Function '{0}' returns a value." & _
                     " Only methods declared void may be used in this context.", _
                     method_name _
                    )
                    Exit Function
                End If

                ' Attempt to optimize the expression.
                expr = Optimize(expr)

                ' Load the expression into the node array.
                expr.Load(nodeArray)

                ' This statement has been processed.
                Return True

                ' Declaration or Assignment
            Else

                ' Anything no recognizer above claimed is treated as a declaration or assignment,
                ' and that routine's result becomes this method's result. New statement forms must
                ' be tested above this Else and above the IsMethodCall branch.
                Return _
                    ProcessDeclarationOrAssignmentStatement(s, nodeArray)

            End If

        End Function

    End Class

#End Region

End Namespace
