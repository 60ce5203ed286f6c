' Parses calls inside a complex-expression string (built-in one-, two- and three-argument
' functions, named proxies and macros) and turns each call into a tree node whose children are the
' argument subtrees. ProcessFunction1/2/3 and ProcessFunctionProxy look for a name followed by an
' open parenthesis at pos, find the matching close parenthesis, and hand the text between them to
' ProcessArgs. ProcessArgs splits that text on argument separators, checks array and type rules
' for each argument, and builds each subtree through ProcessArrayRef or GenerateTree. On success
' pos moves just past the closing parenthesis; on failure errorFound is set and errorText collects
' messages. CompileMacro also decides, for each argument, whether the macro can bind the caller's
' symbol, a placeholder or a literal instead of an assignment, then compiles the macro and packs
' what remains into a MacroCall node.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.CommonTools

Namespace MiveNex.FractalTools
Partial Public Class ComplexExpr

#Region "Object Loading"

 ''' <summary>
 ''' Appends the macros' objects after those already held, writing from index m_ObjectCount, and
 ''' then advances the count. m_Objects is not resized here, so it must already have room. A Nothing
 ''' argument or a Nothing Objects array leaves the state unchanged.
 ''' </summary>
 Private Sub LoadObjects(ByVal macros As ComplexExprMacros)
  If (macros Is Nothing) Then Exit Sub
  If (macros.Objects Is Nothing) Then Exit Sub
  Dim i As Integer
  For i = 0 To macros.Objects.Length - 1
   m_Objects(m_ObjectCount + i) = macros.Objects(i)
  Next
  m_ObjectCount += macros.Objects.Length
 End Sub

 ''' <summary>
 ''' Shared state: each call replaces the built-in set rather than appending to it. An empty Objects
 ''' array gives a count of 0, and ReDim (0 To -1) then yields an empty array.
 ''' </summary>
 Private Shared Sub LoadBuiltInObjects(ByVal macros As ComplexExprMacros)
  If (macros Is Nothing) Then Exit Sub
  If (macros.Objects Is Nothing) Then Exit Sub
  m_BuiltInObjectCount = macros.Objects.Length
  ReDim m_BuiltInObjects(0 To m_BuiltInObjectCount - 1)
  Dim i As Integer
  For i = 0 To m_BuiltInObjectCount - 1
   m_BuiltInObjects(i) = macros.Objects(i)
  Next
 End Sub

#End Region

#Region "Instance Variables"

#End Region

#Region "Proxy and Macro Functions"

 ''' <summary>
 ''' While a macro body is being compiled, a symbol that is one of the working macro's arguments is
 ''' swapped for the symbol recorded for it in OptimizedArguments, so it resolves to what that
 ''' argument was bound to. The input symbol is returned unchanged outside macro compilation, for
 ''' non-arguments, and when no binding was recorded.
 ''' </summary>
 Private Function OptimizedArgument(ByVal sym As ComplexSymbol) As ComplexSymbol
  If (Not m_CompilingMacro) Then Return sym
  Dim i As Integer = m_WorkingMacro.LookupArgumentIndex(sym)
  If (i = NoMatch) Then Return sym
  Dim sym2 As ComplexSymbol = m_WorkingMacro.OptimizedArguments(i)
  If (sym2 Is Nothing) Then Return sym
  Return sym2
 End Function

 ''' <summary>
 ''' Returns a clone of the resolved symbol whose PlaceholderTarget points back at it. Later steps
 ''' in CompileMacro treat any symbol with a non-Nothing PlaceholderTarget as a placeholder.
 ''' </summary>
 Private Function PlaceholderArgument(ByVal sym As ComplexSymbol) As ComplexSymbol
  Dim s As ComplexSymbol = OptimizedArgument(sym)
  Dim placeholder As ComplexSymbol = s.Clone
  placeholder.PlaceholderTarget = s
  Return placeholder
 End Function

 ''' <summary>
 ''' Works like PlaceholderArgument but clones with (-1, 1); CompileMacro uses it for variables
 ''' reached through an object reference.
 ''' </summary>
 Private Function PlaceholderObjectMemberArgument(ByVal sym As ComplexSymbol) As ComplexSymbol
  Dim s As ComplexSymbol = OptimizedArgument(sym)
  Dim placeholder As ComplexSymbol = s.Clone(-1, 1)
  placeholder.PlaceholderTarget = s
  Return placeholder
 End Function

 ''' <summary>
 ''' Parses the arguments against the macro's declared signature and picks a directive for each one.
 ''' It then optimizes the argument trees, turns literal arguments into literal symbols and compiles
 ''' the macro. After that it binds the skipped arguments, rewrites top-level variable nodes that
 ''' refer to placeholders, and builds a MacroCall node. Any failure jumps to BadFunctionCall and
 ''' returns Nothing.
 ''' </summary>
 Private Function CompileMacro(macro As ComplexExprMacro, s As String, indexBeg As Integer, indexEnd As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
  Dim i, n As Integer
  Dim descriptors() As ArgumentDescriptor
  Dim dir(0 To macro.ArgumentCount - 1) As ArgumentProcessingDirective
  ' Scratch NoOp node with one child slot per declared argument; ProcessArgs fills these slots.
  Dim t As ComplexExprTreeNode : t = New ComplexExprTreeNode(ComplexExprNode.NodeType.NoOp, -2, macro.ArgumentCount)
  ' Defaults (no arrays, type required, type -1) are overwritten for every argument by the loop
  ' below.
  descriptors = ArgumentDescriptor.CreateArray(macro.ArgumentCount, ArgumentDescriptor.ArrayCheckMap.Prevent, ArgumentDescriptor.TypeCheckMap.Require, -1)

  Dim sym As ComplexSymbol
  For i = 0 To macro.ArgumentCount - 1
   sym = macro.ArgumentArray(i)
   ' An array argument must match the declared rank and element type. A scalar argument must not
   ' be an array and must match the declared type.
   If (sym.IsArray) Then descriptors(i).Reset(ArgumentDescriptor.ArrayCheckMap.Require,
                                               sym.ArrayRank,
                                               ArgumentDescriptor.TypeCheckMap.Require,
                                               sym.Type)
   If (Not sym.IsArray) Then descriptors(i).Reset(ArgumentDescriptor.ArrayCheckMap.Prevent,
                                                  ArgumentDescriptor.TypeCheckMap.Require,
                                                  sym.Type)
  Next

  If (Not ProcessArgs(t.Child, macro.ArgumentCount, s, indexBeg, indexEnd, errorText, descriptors)) Then GoTo BadFunctionCall

  Dim child As ComplexExprTreeNode
  Dim target As ComplexSymbol
  Dim arg As ComplexSymbol
  For i = 0 To macro.ArgumentCount - 1
   child = t.Child(i)
   arg = macro.ArgumentArray(i)
   ' By default the argument's tree becomes a child of the call. OptimizedArguments(i) is cleared
   ' so that a binding from an earlier compile of this macro does not carry over.
   dir(i) = ArgumentProcessingDirective.VariableAssignment
   macro.OptimizedArguments(i) = Nothing
   ' Array arguments are always bound directly to the caller's array symbol and never appear as
   ' call children.
   If (arg.IsArray) Then
    dir(i) = ArgumentProcessingDirective.Skip
    macro.OptimizedArguments(i) = OptimizedArgument(child.Node.Symbol)
    Continue For
   End If
   ' A ByRef argument needs a plain variable or array item: no object reference context (-1),
   ' Complex context, and not read-only. A variable is bound directly. An array item becomes a
   ' placeholder whose index subtrees are kept as call children.
   If (arg.IsByRef) Then
    If (child.Node.Type = ComplexExprNode.NodeType.Variable OrElse
        child.Node.Type = ComplexExprNode.NodeType.ArrayItem) Then
     If (child.Node.ObjectReferenceContext <> -1 OrElse
         child.Node.ComplexReferenceContext <> ComplexExprNode.ComplexContext.Complex) Then
      errorText = $"A non-qualified variable or array item is required for ByRef argument '{arg.Name}'."
      GoTo BadFunctionCall
     End If
     If (child.Node.Symbol.IsReadOnly) Then
      errorText = $"A read-only variable may not be passed for ByRef argument '{arg.Name}'."
      GoTo BadFunctionCall
     End If
     If (child.Node.Type = ComplexExprNode.NodeType.Variable) Then
      dir(i) = ArgumentProcessingDirective.Skip
      macro.OptimizedArguments(i) = OptimizedArgument(child.Node.Symbol)
      Continue For
     Else
      dir(i) = ArgumentProcessingDirective.PlaceholderInitialize
      macro.OptimizedArguments(i) = PlaceholderArgument(child.Node.Symbol)
      Continue For
     End If
    Else
     errorText = $"A non-qualified variable or array item is required for ByRef argument '{arg.Name}'."
     GoTo BadFunctionCall
    End If
   Else
    ' For ByVal arguments, each optimization applies only where ArgumentOptimizationOk(i) allows
    ' it. An unqualified plain variable is bound directly instead of copied.
    If (child.Node.Type = ComplexExprNode.NodeType.Variable AndAlso
        child.Node.ObjectReferenceContext = -1 AndAlso
        child.Node.ComplexReferenceContext = ComplexExprNode.ComplexContext.Complex AndAlso
        macro.ArgumentOptimizationOk(i)) Then
     dir(i) = ArgumentProcessingDirective.Skip
     macro.OptimizedArguments(i) = OptimizedArgument(child.Node.Symbol)
    End If

    ' An unqualified array item becomes a placeholder, so its index subtrees are kept rather than
    ' the whole item being assigned.
    If (child.Node.Type = ComplexExprNode.NodeType.ArrayItem AndAlso
        child.Node.ObjectReferenceContext = -1 AndAlso
        child.Node.ComplexReferenceContext = ComplexExprNode.ComplexContext.Complex AndAlso
        macro.ArgumentOptimizationOk(i)) Then
     dir(i) = ArgumentProcessingDirective.PlaceholderInitialize
     macro.OptimizedArguments(i) = PlaceholderArgument(child.Node.Symbol)
    End If

    ' A variable reached through an object reference becomes a placeholder unless its resolved
    ' symbol already is one. Its PlaceholderIndex is set later from ObjectReferenceContext.
    If (child.Node.Type = ComplexExprNode.NodeType.Variable AndAlso
        child.Node.ObjectReferenceContext <> -1 AndAlso
        child.Node.ComplexReferenceContext = ComplexExprNode.ComplexContext.Complex) Then
     target = OptimizedArgument(child.Node.Symbol)
     If (target.PlaceholderTarget Is Nothing AndAlso macro.ArgumentOptimizationOk(i)) Then
      dir(i) = ArgumentProcessingDirective.PlaceholderInitialize
      macro.OptimizedArguments(i) = PlaceholderObjectMemberArgument(child.Node.Symbol)
     End If
    End If

   End If
  Next

  ' Optimize runs before the literal check below, so an argument tree it reduces to a Literal node
  ' can be passed as a literal value.
  t = Optimize(t)
  ' Literal entries are replaced with clones, so the declared argument symbol itself is not
  ' altered.
  Dim arguments() As ComplexSymbol = macro.Arguments
  Dim skipCount As Integer = 0
  Dim placeholderCount As Integer = 0
  Dim argumentTextSym As ComplexSymbol
  For i = 0 To macro.ArgumentCount - 1
   child = t.Child(i)
   argumentTextSym = arguments(i)
   If (macro.ArgumentOptimizationOk(i)) Then
    Select Case child.Node.Type
     ' A literal argument becomes a literal symbol carrying the value, and Skip overrides whatever
     ' directive was chosen above.
     Case ComplexExprNode.NodeType.Literal
      argumentTextSym = argumentTextSym.Clone
      argumentTextSym.IsLiteral = True
      argumentTextSym.Data = child.Node.Literal
      arguments(i) = argumentTextSym
      dir(i) = ArgumentProcessingDirective.Skip
     Case ComplexExprNode.NodeType.Variable
      Dim sym2 As ComplexSymbol = child.Node.Symbol
      ' A variable whose symbol is literal passes on its ArrayData the same way.
      If (sym2.IsLiteral) Then
       argumentTextSym = argumentTextSym.Clone
       argumentTextSym.IsLiteral = True
       argumentTextSym.ArrayData = sym2.ArrayData
       arguments(i) = argumentTextSym
       dir(i) = ArgumentProcessingDirective.Skip
      End If
    End Select
   End If
   ' Skip and PlaceholderInitialize both remove an assignment slot. An array-item placeholder adds
   ' one slot per index subtree. An object-member placeholder stores the reference context as
   ' PlaceholderIndex and turns into Skip, adding no slots.
   Select Case dir(i)
    Case ArgumentProcessingDirective.Skip
     skipCount += 1
    Case ArgumentProcessingDirective.PlaceholderInitialize
     skipCount += 1
     Select Case child.Node.Type
      Case ComplexExprNode.NodeType.ArrayItem
       placeholderCount += child.NumberOfChildren
      Case ComplexExprNode.NodeType.Variable
       macro.OptimizedArguments(i).PlaceholderIndex = child.Node.ObjectReferenceContext
       dir(i) = ArgumentProcessingDirective.Skip
     End Select
   End Select
  Next

  ' Compiles the macro body using the substituted argument symbols and the directives. On failure
  ' the macro's own message becomes errorText.
  If (Not macro.Compile(arguments, dir)) Then
   errorText = macro.CompileErrorMessage
   GoTo BadFunctionCall
  End If

  ' For each argument that is neither assigned nor literal, the macro binds its optimized
  ' argument. ByRef ones also register the caller's symbol in the macro's symbol table.
  If (skipCount <> 0) Then
   For i = 0 To macro.ArgumentCount - 1
    child = t.Child(i)
    argumentTextSym = arguments(i)
    If (dir(i) = ArgumentProcessingDirective.VariableAssignment) Then Continue For
    If (argumentTextSym.IsLiteral) Then Continue For
    macro.OptimizeArgument(i)
    If (argumentTextSym.IsByRef) Then macro.SymbolTable.AddByRefArgument(child.Node.Symbol)
   Next
  End If

  ' Depth starts at -1 and is updated after each node is checked, so only nodes directly inside
  ' the outermost MacroBegin/MacroEnd pair are rewritten. For Begin x Begin y End z End, x and z
  ' are checked at depth 0, while y is at depth 1 and left alone.
  Dim n8 As Integer = macro.Nodes.Length
  Dim parenthesesDepth As Integer = -1
  Dim node As ComplexExprNode
  For i = 0 To n8 - 1
   node = macro.Nodes(i)
   If (parenthesesDepth = 0) Then
    If (node.Type = ComplexExprNode.NodeType.Variable) Then
     Dim s10 As ComplexSymbol = node.Symbol
     If (s10.PlaceholderTarget IsNot Nothing) Then node.Type = ComplexExprNode.NodeType.Placeholder
    End If
    If (node.Type = ComplexExprNode.NodeType.VariableAssignment) Then
     Dim s11 As ComplexSymbol = node.Symbol
     If (s11.PlaceholderTarget IsNot Nothing) Then node.Type = ComplexExprNode.NodeType.PlaceholderAssignment
    End If
    If (node.Type = ComplexExprNode.NodeType.VariableLiteralAssignment) Then
     Dim s12 As ComplexSymbol = node.Symbol
     If (s12.PlaceholderTarget IsNot Nothing) Then node.Type = ComplexExprNode.NodeType.PlaceholderLiteralAssignment
    End If
   End If
   If (node.Type = ComplexExprNode.NodeType.MacroBegin) Then parenthesesDepth += 1
   If (node.Type = ComplexExprNode.NodeType.MacroEnd) Then parenthesesDepth -= 1
  Next


  ' Child count is ArgumentCount - skipCount + placeholderCount + 1. For example, with 3 arguments
  ' (a bound variable, an assigned value and an array item with 2 indexes), skipCount is 2 and
  ' placeholderCount is 2. That gives 3 - 2 + 2 + 1 = 4 children: the value tree, the two index
  ' trees and the MacroNodes node.
  Dim result As New ComplexExprTreeNode(ComplexExprNode.NodeType.MacroCall, macro.Type, macro.ArgumentCount - skipCount + placeholderCount + 1)
  Dim k As Integer : k = 0
  For i = 0 To macro.ArgumentCount - 1
   Select Case dir(i)
    Case ArgumentProcessingDirective.VariableAssignment
     result.Child(k) = t.Child(i) : k += 1
    Case ArgumentProcessingDirective.PlaceholderInitialize
     Dim argTree As ComplexExprTreeNode = t.Child(i)
     For n = 0 To argTree.NumberOfChildren - 1
      result.Child(k) = argTree.Child(n) : k += 1
     Next
   End Select
  Next
  ' The last child holds the compiled node sequence in a new array of equal length filled by
  ' Array.Copy.
  Dim macroTree As New ComplexExprTreeNode(ComplexExprNode.NodeType.MacroNodes, -2, 0)
  macroTree.Node.MacroNodes = New ComplexExprNode(macro.Nodes.Length - 1) {}
  Array.Copy(macro.Nodes, macroTree.Node.MacroNodes, macro.Nodes.Length)
  result.Child(k) = macroTree
  result.Resolved = True
  Return result

' Every failure path ends here, with errorText already holding the specific reason.
BadFunctionCall:
  AppendTo(errorText, $"Badly formed call to function/method '{macro.Name}'.")
  errorFound = True
  Return Nothing

 End Function

 ''' <summary>
 ''' Returns Nothing without setting errorFound when no proxy name matches at pos, so the caller can
 ''' try other forms. Function proxies build a node whose function type comes from proxy.Index.
 ''' Macro proxies go through CompileMacro. Special functions are delegated entirely, including the
 ''' update of pos.
 ''' </summary>
 Private Function ProcessFunctionProxy(s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
  Dim index As Integer = LookupProxy(s, pos)
  If (index < 0) Then Return Nothing
  Dim proxy As FunctionProxy = m_Proxies(index)
  Dim proxyName As String = proxy.ProxyName
  Dim argIndexBeg As Integer = pos + proxyName.Length
  ' A result of -1 (no matching parenthesis) is reported later by ProcessArgs as a missing closing
  ' parenthesis.
  Dim argIndexEnd As Integer = CompilerTools.MatchingCloseParenthesisIndex(s, argIndexBeg)
  Dim t As ComplexExprTreeNode : t = Nothing

  Select Case proxy.Type
   Case FunctionProxy.ProxyType.Function1, FunctionProxy.ProxyType.Function2, FunctionProxy.ProxyType.Function3
    Select Case proxy.Type
     Case FunctionProxy.ProxyType.Function1
      t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Function1, -1, 1)
      t.Node.Info.Function1 = CType(proxy.Index, ComplexExprNode.Function1Type)
     Case FunctionProxy.ProxyType.Function2
      t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Function2, -1, 2)
      t.Node.Info.Function2 = CType(proxy.Index, ComplexExprNode.Function2Type)
     Case FunctionProxy.ProxyType.Function3
      t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Function3, -1, 3)
      t.Node.Info.Function3 = CType(proxy.Index, ComplexExprNode.Function3Type)
    End Select
    If (ProcessArgs(t.Child, proxy.ArgumentCount, s, argIndexBeg, argIndexEnd, errorText)) Then
     t.Resolved = True : pos = argIndexEnd + 1 : Return t
    End If
    errorFound = True

   Case FunctionProxy.ProxyType.Macro
    t = CompileMacro(proxy.Macro, s, argIndexBeg, argIndexEnd, errorFound, errorText)
    If (t IsNot Nothing) Then
     t.Resolved = True
     pos = argIndexEnd + 1
     Return t
    End If

   Case FunctionProxy.ProxyType.SpecialFunction
    Dim type As ComplexExprNode.SpecialFunctionType = CType(proxy.Index, ComplexExprNode.SpecialFunctionType)
    Return ProcessSpecialFunction(type, argIndexBeg, argIndexEnd, s, pos, errorFound, errorText)

  End Select
  ' For a failed macro, CompileMacro has already set errorFound and its own message, so this proxy
  ' message is appended after it.
  If (errorFound) Then
   AppendTo(errorText, $"Badly formed call to function proxy '{proxy.ProxyName}'")
  End If
  Return Nothing
 End Function

 ''' <summary>
 ''' Returns the first proxy, in array order, whose name matches at pos and is directly followed by
 ''' an open parenthesis. The parenthesis test stops ab from matching inside abc(.
 ''' </summary>
 Private Function LookupProxy(s As String, pos As Integer) As Integer
  If (m_Proxies Is Nothing) Then Return NoMatch
  For i As Integer = 0 To m_Proxies.Length - 1
   Dim proxy As FunctionProxy = m_Proxies(i)
   Dim proxyName As String = proxy.ProxyName
   If (StringMatch(s, pos, proxyName) AndAlso CompilerTools.IsOpenParenthesis(s, pos + proxyName.Length)) Then Return i
  Next
  Return NoMatch
 End Function


 ''' <summary>
 ''' Looks up a bare name with no parenthesis check; returns NoMatch when no proxies are loaded.
 ''' </summary>
 Private Function LookupProxy(name As String) As Integer
  If (m_Proxies Is Nothing) Then Return NoMatch
  For i As Integer = 0 To m_Proxies.Length - 1
   Dim proxy As FunctionProxy = m_Proxies(i)
   Dim proxyName As String = proxy.ProxyName
   If (StringMatch(name, proxyName)) Then Return i
  Next
  Return NoMatch
 End Function

#End Region

#Region "Function Helper Functions"

 ''' <summary>
 ''' Example: for "f(z+1)*2" with f matched at 0, argIndexBeg is 1 and argIndexEnd is 5, so "z+1" is
 ''' parsed and pos becomes 6, at '*'. Returns Nothing with errorFound unset when no name matches.
 ''' </summary>
 Private Function ProcessFunction1(s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
  Dim index As Integer = LookupFunction1(s, pos)
  If (index >= 0) Then
   Dim functionName As String = ComplexExprNode.Function1TypeDescriptors(index)
   Dim argIndexBeg As Integer = pos + functionName.Length
   Dim argIndexEnd As Integer = CompilerTools.MatchingCloseParenthesisIndex(s, argIndexBeg)
   Dim t As ComplexExprTreeNode : t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Function1, -1, 1)
   t.Node.Info.Function1 = CType(index, ComplexExprNode.Function1Type)
   If (ProcessArgs(t.Child, 1, s, argIndexBeg, argIndexEnd, errorText)) Then
    t.Resolved = True : pos = argIndexEnd + 1 : Return t
   End If
   AppendTo(errorText, $"Badly formed call to function '{functionName}'")
   errorFound = True
  End If
  Return Nothing
 End Function

 ''' <summary>
 ''' Index into Function1TypeDescriptors, which doubles as the Function1Type value; the name must be
 ''' followed by an open parenthesis.
 ''' </summary>
 Private Function LookupFunction1(s As String, pos As Integer) As Integer
  For i As Integer = 0 To ComplexExprNode.Function1TypeDescriptors.Length - 1
   Dim functionName As String = ComplexExprNode.Function1TypeDescriptors(i)
   If (StringMatch(s, pos, functionName) AndAlso CompilerTools.IsOpenParenthesis(s, pos + functionName.Length)) Then Return i
  Next
  Return NoMatch
 End Function

 ''' <summary>
 ''' Whole-name match with no parenthesis check.
 ''' </summary>
 Private Function LookupFunction1(s As String) As Integer
  For i As Integer = 0 To ComplexExprNode.Function1TypeDescriptors.Length - 1
   If (StringMatch(s, ComplexExprNode.Function1TypeDescriptors(i))) Then Return i
  Next
  Return NoMatch
 End Function

 ''' <summary>
 ''' Works the same way as ProcessFunction1 but for two-argument functions.
 ''' </summary>
 Private Function ProcessFunction2(s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
  Dim index As Integer = LookupFunction2(s, pos)
  If (index >= 0) Then
   Dim functionName As String = ComplexExprNode.Function2TypeDescriptors(index)
   Dim argIndexBeg As Integer = pos + functionName.Length
   Dim argIndexEnd As Integer = CompilerTools.MatchingCloseParenthesisIndex(s, argIndexBeg)
   Dim t As ComplexExprTreeNode : t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Function2, -1, 2)
   t.Node.Info.Function2 = CType(index, ComplexExprNode.Function2Type)
   If (ProcessArgs(t.Child, 2, s, argIndexBeg, argIndexEnd, errorText)) Then
    t.Resolved = True : pos = argIndexEnd + 1 : Return t
   End If
   AppendTo(errorText, $"Badly formed call to function '{functionName}'")
   errorFound = True
  End If
  Return Nothing
 End Function

 ''' <summary>
 ''' Index into Function2TypeDescriptors, used as the Function2Type value.
 ''' </summary>
 Private Function LookupFunction2(s As String, pos As Integer) As Integer
  For i As Integer = 0 To ComplexExprNode.Function2TypeDescriptors.Length - 1
   Dim functionName As String = ComplexExprNode.Function2TypeDescriptors(i)
   If (StringMatch(s, pos, functionName) AndAlso CompilerTools.IsOpenParenthesis(s, pos + functionName.Length)) Then Return i
  Next
  Return NoMatch
 End Function

 ''' <summary>
 ''' Whole-name match with no parenthesis check.
 ''' </summary>
 Private Function LookupFunction2(s As String) As Integer
  For i As Integer = 0 To ComplexExprNode.Function2TypeDescriptors.Length - 1
   If (StringMatch(s, ComplexExprNode.Function2TypeDescriptors(i))) Then Return i
  Next
  Return NoMatch
 End Function

 ''' <summary>
 ''' Works the same way as ProcessFunction1 but for three-argument functions.
 ''' </summary>
 Private Function ProcessFunction3(s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
  Dim index As Integer = LookupFunction3(s, pos)
  If (index >= 0) Then
   Dim functionName As String = ComplexExprNode.Function3TypeDescriptors(index)
   Dim argIndexBeg As Integer = pos + functionName.Length
   Dim argIndexEnd As Integer = CompilerTools.MatchingCloseParenthesisIndex(s, argIndexBeg)
   Dim t As ComplexExprTreeNode : t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Function3, -1, 3)
   t.Node.Info.Function3 = CType(index, ComplexExprNode.Function3Type)
   If (ProcessArgs(t.Child, 3, s, argIndexBeg, argIndexEnd, errorText)) Then
    t.Resolved = True : pos = argIndexEnd + 1 : Return t
   End If
   AppendTo(errorText, $"Badly formed call to function '{functionName}'")
   errorFound = True
  End If
  Return Nothing
 End Function

 ''' <summary>
 ''' Index into Function3TypeDescriptors, used as the Function3Type value.
 ''' </summary>
 Private Function LookupFunction3(s As String, pos As Integer) As Integer
  For i As Integer = 0 To ComplexExprNode.Function3TypeDescriptors.Length - 1
   Dim functionName As String = ComplexExprNode.Function3TypeDescriptors(i)
   If (StringMatch(s, pos, functionName) AndAlso CompilerTools.IsOpenParenthesis(s, pos + functionName.Length)) Then Return i
  Next
  Return NoMatch
 End Function

 ''' <summary>
 ''' Whole-name match with no parenthesis check.
 ''' </summary>
 Private Function LookupFunction3(s As String) As Integer
  For i As Integer = 0 To ComplexExprNode.Function3TypeDescriptors.Length - 1
   If (StringMatch(s, ComplexExprNode.Function3TypeDescriptors(i))) Then Return i
  Next
  Return NoMatch
 End Function

 ''' <summary>
 ''' indexBeg and indexEnd are the positions of the open and close parentheses; the returned text
 ''' lies strictly between them. For indexBeg 3 and indexEnd 7, length is 3 and the substring starts
 ''' at 4. "()" gives length 0, which is an error.
 ''' </summary>
 Private Function GetArgumentString(s As String, indexBeg As Integer, indexEnd As Integer, ByRef argumentString As String, ByRef errorText As String) As Boolean
  If (indexEnd <> -1) Then
   Dim length As Integer = indexEnd - indexBeg - 1
   If (length <= 0) Then
    errorText = "Missing argument(s)."
    Return False
   End If
   argumentString = s.Substring(indexBeg + 1, length)
   Return True
  Else
   errorText = "Missing closing parenthesis."
   Return False
  End If
 End Function

#End Region

#Region "Function Argument Processing"

 ''' <summary>
 ''' Fills nodes(0 To count - 1) from the comma-separated text between the parentheses. Without
 ''' descriptors, every argument must be a non-array whose ResultType equals -1.
 ''' </summary>
 Private Function ProcessArgs(nodes() As ComplexExprTreeNode, count As Integer, s As String, indexBeg As Integer, indexEnd As Integer, ByRef errorText As String, Optional ByVal descriptors() As ArgumentDescriptor = Nothing) As Boolean
  Dim i As Integer

  Dim arrayCheck As ArgumentDescriptor.ArrayCheckMap = ArgumentDescriptor.ArrayCheckMap.Prevent
  Dim arrayRank As Integer = 0
  Dim arraySymbol As ComplexSymbol
  Dim type As Integer = -1
  Dim typeCheck As ArgumentDescriptor.TypeCheckMap = ArgumentDescriptor.TypeCheckMap.Require

  If (indexEnd = -1) Then
   errorText = "Missing closing parenthesis to function/method call." : Return False
  End If
  ' With zero expected arguments, the text inside the parentheses is not examined.
  If (count = 0) Then Return True
  Dim length As Integer = indexEnd - indexBeg - 1
  If (length <= 0) Then
   errorText = "Missing argument(s) to function/method." : Return False
  End If
  Dim argString As String = s.Substring(indexBeg + 1, length)
  Dim argIndex1 As Integer = 0
  Dim argIndex2 As Integer
  For i = 0 To count - 1
   ' When no separator is left, the last argument runs to the end. Example: "a,b" with count 2
   ' gives "a", then "b" ending at length 3, and the final check passes. "a,b,c" with count 2
   ' stops the second argument at index 3, which is not 5, so it reports too many arguments.
   argIndex2 = CompilerTools.ArgumentSeparatorIndex(argString, argIndex1)
   If (argIndex2 < 0) Then
    If (i = count - 1) Then
     argIndex2 = length
    Else
     errorText = "Too few arguments to function/method." : Return False
    End If
   End If

   If (descriptors IsNot Nothing) Then
    With descriptors(i)
     arrayCheck = .ArrayCheck
     arrayRank = .ArrayRank
     typeCheck = .TypeCheck
     type = .Type
    End With
   End If

   Dim arg As String = argString.Substring(argIndex1, argIndex2 - argIndex1)
   Dim t As ComplexExprTreeNode = Nothing
   Dim qualified As Boolean = False
   Dim indexTmp As Integer = 0
   ' The array-reference form is tried first. Its errorFound output lands in qualified, so an
   ' error arises only when the text looked like an array reference but failed, or when text
   ' follows the closing ']'.
   t = ProcessArrayRef(arg, indexTmp, qualified, errorText)
   If (t Is Nothing) AndAlso (qualified) Then
    errorText = ArgumentErrorMsg(arg, errorText) : Return False
   ElseIf (t IsNot Nothing) AndAlso (indexTmp <> arg.Length) Then
    errorText = ArgumentErrorMsg(arg, Nothing) : Return False
   End If

   Select Case arrayCheck

    Case ArgumentDescriptor.ArrayCheckMap.Prevent
     If (t IsNot Nothing) Then
      errorText = ArgumentErrorMsg(arg, "Array parameter specified for non-array argument.")
      Return False
     End If

    Case ArgumentDescriptor.ArrayCheckMap.Require
     If (t Is Nothing) Then
      errorText = ArgumentErrorMsg(arg, "Non-array parameter specified for array argument. Add [] or [,] to the end of the argument.")
      Return False
     End If
     ' A descriptor rank of 0 accepts an array of any rank.
     If (arrayRank <> 0) Then
      arraySymbol = t.Node.Symbol
      If (arraySymbol.ArrayRank <> arrayRank) Then
       errorText = ArgumentErrorMsg(arg, $"An array of rank {arrayRank} is required.")
       Return False
      End If
     End If

    Case ArgumentDescriptor.ArrayCheckMap.Skip

   End Select

   ' Anything that is not an array reference is parsed as an ordinary expression.
   If (t Is Nothing) Then
    t = GenerateTree(arg)
    If (t Is Nothing) Then
     errorText = ArgumentErrorMsg(arg, Nothing)
     Return False
    End If
   End If

   ' The type check applies to array and scalar arguments alike. Only the wording of the message
   ' depends on whether an array was required.
   Select Case typeCheck
    Case ArgumentDescriptor.TypeCheckMap.Require
     If (t.ResultType <> type) Then
      If (arrayCheck = ArgumentDescriptor.ArrayCheckMap.Require) Then
       errorText = ArgumentErrorMsg(arg, $"An array of type '{SymbolTypeName(type)}' is required.")
      Else
       errorText = ArgumentErrorMsg(arg, $"An argument of type '{SymbolTypeName(type)}' is required.")
      End If
      Return False
     End If
    Case ArgumentDescriptor.TypeCheckMap.Skip
   End Select

   nodes(i) = t
   argIndex1 = argIndex2 + 1
  Next
  If (argIndex2 <> length) Then
   errorText = "Too many arguments to function/method." : Return False
  End If

  Return True
 End Function

 ''' <summary>
 ''' details is appended after a space only when it is non-empty.
 ''' </summary>
 Private Function ArgumentErrorMsg(arg As String, Optional details As String = Nothing) As String
  Dim result As String = $"Badly formed argument '{arg}' to function/method."
  If Not String.IsNullOrEmpty(details) Then result &= $" {details}"
  Return result
 End Function

#End Region

#Region "Implicit Symbol Generation"

 ''' <summary>
 ''' Treats s from pos up to the first ']' as an array spec such as name[] or name[,]. It returns
 ''' Nothing with errorFound unset when there is no ']' or the text is not a spec. Undeclared names,
 ''' non-arrays and rank mismatches set errorFound. On success pos moves past ']', and the result is
 ''' a childless ArrayArgument node typed by the array's element type.
 ''' </summary>
 Private Function ProcessArrayRef(s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
  Dim indexEnd As Integer = s.IndexOf("]"c, pos)
  If (indexEnd < 0) Then Return Nothing
  Dim arrayText As String = s.Substring(pos, indexEnd - pos + 1)
  Dim arrayName As String : arrayName = ""
  Dim rank As Integer
  If Not (CompilerTools.IsArraySpec(arrayText, arrayName, rank)) Then Return Nothing
  Dim arraySymbol As ComplexSymbol : arraySymbol = LookupSymbol(arrayName)
  If (arraySymbol Is Nothing) Then
   errorFound = True
   errorText = $"Array '{arrayName}' has not been declared. Arrays must be declared before they can be used."
   Return Nothing
  End If
  If Not (arraySymbol.IsArray) Then
   errorFound = True
   errorText = $"Symbol '{arrayName}' is not an array."
   Return Nothing
  End If
  If (arraySymbol.ArrayRank <> rank) Then
   errorFound = True
   errorText = $"Array '{arrayName}' rank does not match usage. Use [] for 1-dimensional arrays and [,] for 2-dimensional arrays."
   Return Nothing
  End If
  pos = indexEnd + 1
  Dim t As New ComplexExprTreeNode(ComplexExprNode.NodeType.ArrayArgument, arraySymbol.Type, 0)
  t.Node.Symbol = arraySymbol
  t.Resolved = True
  Return t
 End Function

#End Region

End Class

End Namespace
