' Turns declaration and assignment statements into expression trees and loads them, in statement
' order, into the caller's node list. ProcessDeclarationOrAssignmentStatement handles array and
' object declarations. It emits any allocation node first, then rewrites an initializer or initial
' value as an assignment and passes it to ProcessAssignmentStatement, which also receives every
' other statement. GenerateTree splits expression text into a flat list of nodes using the
' Processors delegates, and ProcessParts builds the tree from that list by splitting at the
' lowest-precedence operator. Optimize folds literal subtrees before a tree is loaded, and every
' failure sets m_ErrorText and returns False or Nothing.
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports MiveNex.LSystemTools
Imports MiveNex.Geometry
Namespace MiveNex.FractalTools
Partial Public Class ComplexExpr

    ''' <summary>
    ''' Handles one statement and appends its nodes to nodeArray, returning False with m_ErrorText
    ''' set on any rejection. Array declarations are tried first, then object declarations, and
    ''' anything else is treated as a plain assignment. A declaration may name an existing symbol
    ''' again, but only when its kind, rank and type agree with that symbol.
    ''' </summary>
    Private Function ProcessDeclarationOrAssignmentStatement(ByVal s As String, ByVal nodeArray As ArrayList) As Boolean
        Dim Literal As Boolean

        Dim i As Integer
        Dim ObjectTypeText As String = ""
        Dim SymbolText As String = ""
        Dim DimensionsAndInitializers As String = ""
        Dim Assignment As String = ""
        Dim VariableName As String = ""
        Dim ExpressionText As String = ""
        Dim A As ArrayList

        ' IsArrayDeclaration fills the out parameters: the type text, the name, the text between
        ' the brackets, any text after '=' and whether the declaration is Const.
        If CompilerTools.IsArrayDeclaration(s, ObjectTypeText, SymbolText, DimensionsAndInitializers, Assignment, Literal) Then
            ' Each comma-separated entry in the bracket text is one dimension, so the entry count
            ' is the rank; for example "[10,20]" gives two entries and rank 2.
            A = CompilerTools.SplitArguments(DimensionsAndInitializers, False)
            If A.Count > 2 Then
                m_ErrorText = String.Format("The rank of array '{0}' is {1}. The maximum array rank is 2; i.e., Only 1 or 2-dimensional arrays are supported.", SymbolText, A.Count)
                Return False
            End If

            Dim ObjectTypeIndex As Integer
            ' An empty type means complex elements, stored as type index -1. Unlike the object
            ' branch below, the word "complex" is not mapped to -1 here and goes through
            ' LookupObjectIndex.
            If ObjectTypeText.Length = 0 Then
                ObjectTypeIndex = -1 ' We are declaring an array of complex numbers.
            Else
                ObjectTypeIndex = LookupObjectIndex(ObjectTypeText)
                If ObjectTypeIndex = NoMatch Then
                    m_ErrorText = String.Format("Object type '{0}' not found.", ObjectTypeText)
                    Return False
                End If
            End If
            If Literal AndAlso Not m_GlobalInstructions Then
                m_ErrorText = "A variable/array may be declared Const only in the global section."
                Return False
            End If
            ' A new name must not be a keyword. Once created, the symbol carries the rank taken
            ' from the dimension count.
            Dim Symbol As ComplexSymbol = LookupSymbol(SymbolText)
            If Symbol Is Nothing Then
                If (CompilerTools.IsKeyword(SymbolText)) Then
                    m_ErrorText = String.Format("The name '{0}' is a keyword.", SymbolText)
                    Return False
                End If
                ' CreateArray returning Nothing ends the statement. No message is set here, so any
                ' error text comes from CreateArray.
                Symbol = CreateArray(ObjectTypeIndex, SymbolText, A.Count)
                If Symbol Is Nothing Then
                    Return False
                End If
                Symbol.IsConst = Literal
            End If
            ' These checks run for both new and redeclared symbols. A redeclaration is accepted
            ' only if the symbol is an array of the same rank and type and is neither literal nor
            ' readonly.
            If Not Symbol.IsArray Then
                m_ErrorText = String.Format("Symbol '{0}' is used as both array and variable.", SymbolText)
                Return False
            End If
            If Symbol.ArrayRank <> A.Count Then
                m_ErrorText = String.Format("Array '{0}' rank does not match usage. Check that the number of dimensions is correct.", SymbolText)
                Return False
            End If
            If Symbol.Type <> ObjectTypeIndex Then
                m_ErrorText = String.Format("Type '{0}' is not consistent with type of existing variable '{1}'.", ObjectTypeText, Symbol.Name)
                Return False
            End If
            If Symbol.IsLiteral Then
                m_ErrorText = String.Format("Array '{0}' is a constant and cannot be changed.", SymbolText)
                Return False
            End If
            If Symbol.IsReadOnly Then
                m_ErrorText = String.Format("Array '{0}' is readonly and cannot be changed.", SymbolText)
                Return False
            End If

            ' Allocation code is emitted only when there is a size to allocate. A rank-1
            ' declaration with an empty dimension text declares the array without allocating it,
            ' while rank 2 always allocates.
            If A.Count = 2 OrElse CStr(A(0)).Length <> 0 Then
                ' Allocate/reallocate arrays as required.
                ' Generate array allocation code.
                If (A.Count = 2) Then
                    ' A 2-dimensional array cannot be left open, so "[,]" or "[5,]" is rejected
                    ' here, while "[5,7]" passes.
                    If CStr(A(0)).Length = 0 OrElse CStr(A(1)).Length = 0 Then
                        m_ErrorText = String.Format("Array '{0}' has rank 2 and the array dimension must be given for 2-dimensional arrays.", SymbolText)
                        Return False
                    End If
                End If
                ' The allocation node has one child per dimension, and each child evaluates that
                ' dimension's size at run time.
                Dim AllocationNode As New ComplexExprTreeNode(ComplexExprNode.NodeType.ArrayAllocation, _
                    -2, A.Count)
                AllocationNode.Node.Symbol = Symbol
                For i = 0 To A.Count - 1
                    Dim ArrayDimension As String = CStr(A(i))
                    Dim Child As ComplexExprTreeNode = Me.GenerateTree(ArrayDimension)
                    If Child Is Nothing Then
                        AppendToErrorText(String.Format("Badly formed array dimension '{0}' for array '{1}'.", _
                            ArrayDimension, SymbolText))
                        Return False
                    End If

                    ' A result type of -1 means a complex number. Any other value is an object
                    ' type and cannot serve as a size.
                    If Child.ResultType <> -1 Then
                        m_ErrorText = String.Format("Badly formed array dimension '{0}' for array '{1}'. The array dimension expression cannot return an object.", _
                            ArrayDimension, SymbolText)
                        Return False
                    End If

                    AllocationNode.Child(i) = Child
                Next
                ' The node is optimized before loading, so constant dimension expressions such as
                ' "2*5" are folded into literals.
                AllocationNode = Me.Optimize(AllocationNode)
                AllocationNode.Load(nodeArray)
            End If

            ' Because the allocation node is already in nodeArray, the initialization loaded next
            ' runs after allocation.
            If (Assignment.Length > 0) Then
                ' Process potential array initializers.
                Dim InitializerStatement As String = ""
                Select Case A.Count
                    Case 1
                        ' The initializer is rewritten in assignment form; for example "A[3] =
                        ' {1,2,3}" becomes "A[]={1,2,3}". This sends it through the
                        ' array-initialization branch of ProcessAssignmentStatement, and "[,]"
                        ' does the same for rank 2.
                        InitializerStatement = SymbolText & "[]" & "=" & Assignment
                    Case 2
                        InitializerStatement = SymbolText & "[,]" & "=" & Assignment
                End Select
                If Not ProcessAssignmentStatement(InitializerStatement, nodeArray) Then
                    Return False
                End If
            End If
            Return True
        ElseIf CompilerTools.IsObjectDeclaration(s, ObjectTypeText, VariableName, ExpressionText, Literal) Then
            Dim ObjectTypeIndex As Integer
            ' An empty type or the word "complex" both select type index -1; any other type must
            ' resolve through LookupObjectIndex.
            If ObjectTypeText.Length = 0 OrElse CommonTools.StringMatch(ObjectTypeText, "complex") Then
                ObjectTypeIndex = -1 ' We are declaring a complex number.
            Else
                ObjectTypeIndex = LookupObjectIndex(ObjectTypeText)
                If ObjectTypeIndex = NoMatch Then
                    m_ErrorText = String.Format("Object type '{0}' not found.", ObjectTypeText)
                    Return False
                End If
            End If
            If Literal AndAlso Not m_GlobalInstructions Then
                m_ErrorText = "A variable/array may be declared const only in the global section."
                Return False
            End If

            ' An existing symbol is reused only if its type matches and it is not an array. A new
            ' one is created after the keyword check.
            Dim Symbol As ComplexSymbol = LookupSymbol(VariableName)
            If Symbol Is Nothing Then
                If (CompilerTools.IsKeyword(VariableName)) Then
                    m_ErrorText = String.Format("The name '{0}' is a keyword.", VariableName)
                    Return False
                End If
                Symbol = CreateSymbol(ObjectTypeIndex, VariableName)
                If Symbol Is Nothing Then
                    Return False
                End If
                Symbol.IsConst = Literal
                ' Object symbols get their storage here, with ArrayData indexed from 0 to Size -
                ' 1. Complex variables get no ArrayData.
                If ObjectTypeIndex <> -1 Then
                    ReDim Symbol.ArrayData(0 To Symbol.Size - 1)
                End If
            Else
                If Symbol.Type <> ObjectTypeIndex Then
                    m_ErrorText = String.Format("Type '{0}' is not consistent with type of existing variable '{1}'.", ObjectTypeText, Symbol.Name)
                    Return False
                End If
                If Symbol.IsArray Then
                    m_ErrorText = String.Format("Symbol '{0}' is used as both array and variable.", VariableName)
                    Return False
                End If
            End If


            ' An initial value is rewritten as "name=expression" and handled as an ordinary
            ' assignment, so it passes the same type checks.
            If ExpressionText.Length > 0 Then
                Dim AssignmentStatement As String = VariableName & "=" & ExpressionText
                If Not ProcessAssignmentStatement(AssignmentStatement, nodeArray) Then
                    Return False
                End If
            End If

            Return True
        End If

        ' This statement is neither kind of declaration, so it is parsed as an assignment.
        Return Me.ProcessAssignmentStatement(s, nodeArray)
    End Function

    ''' <summary>
    ''' Returns the index of the special-method descriptor that matches s at pos and is directly
    ''' followed by an open parenthesis, or NoMatch. The parenthesis test means a name only counts
    ''' here when it is written as a call.
    ''' </summary>
    Private Function LookupSpecialMethod(ByVal s As String, ByVal pos As Integer) As Integer
        Dim i As Integer
        For i = 0 To ComplexExprNode.SpecialMethodTypeDescriptors.Length - 1
            Dim A As String = ComplexExprNode.SpecialMethodTypeDescriptors()(i)
            If CommonTools.StringMatch(s, pos, A) Then
                ' The parenthesis is checked at the position just past the matched descriptor
                ' text.
                If CompilerTools.IsOpenParenthesis(s, pos + A.Length) Then
                    Return i
                End If
            End If
        Next
        Return NoMatch
    End Function

    ''' <summary>
    ''' Matches the whole of s against each descriptor in turn, returning the first match's index or
    ''' NoMatch. Unlike the overload above, no parenthesis is required.
    ''' </summary>
    Private Function LookupSpecialMethod(ByVal s As String) As Integer
        Dim i As Integer
        For i = 0 To ComplexExprNode.SpecialMethodTypeDescriptors.Length - 1
            Dim A As String = ComplexExprNode.SpecialMethodTypeDescriptors()(i)
            If CommonTools.StringMatch(s, A) Then
                Return i
            End If
        Next
        Return NoMatch
    End Function

    ''' <summary>
    ''' Compiles "target = expression" into nodes appended to nodeArray and returns True on success.
    ''' The target may be a whole array (copy or initializer list), an indexed array element, or a
    ''' variable. A plain variable that does not exist yet is created as a complex variable, but
    ''' arrays must already be declared. Every failure jumps to LError, which adds a general message
    ''' after any specific one.
    ''' </summary>
    Private Function ProcessAssignmentStatement(ByVal s As String, ByVal nodeArray As ArrayList) As Boolean
        Dim i, j As Integer
        Dim ComplexReferenceContext As ComplexExprNode.ComplexContext

        ' Only the first '=' splits the statement. Zero means nothing stands to the left of '=',
        ' and -1 means there is no '=' at all.
        Dim n As Integer = s.IndexOf("="c)
        If n <= 0 Then ' No '=' present.
            m_ErrorText = "Badly formed statement."
            Return False
        End If
        Dim ExpressionText As String = s.Substring(0, n)
        Dim AssignmentText As String = s.Substring(n + 1)
        ' A compound operator is expanded into a plain assignment. For example, with "x+=2", n is
        ' 2, Op is "+", the target becomes "x" and the right side becomes "x+(2)". The parentheses
        ' keep the original right side grouped as one operand.
        If CompilerTools.IsArithmeticOperator(ExpressionText, n - 1) Then
            ' Handle operators such as '-=', etc.
            Dim Op As String = ExpressionText.Substring(n - 1)
            ExpressionText = ExpressionText.Substring(0, n - 1).Trim()
            AssignmentText = ExpressionText & Op & "(" & AssignmentText & ")"
            ' After trimming, a space left in the target means it is more than one name, which
            ' compound assignment does not allow.
            If ExpressionText.IndexOf(" "c) >= 0 Then
                ' Not a simple variable or array.
                GoTo LError
            End If
        End If
        Dim FinalTarget As Integer
        Dim FinalObjectReferenceContext As Integer
        Dim FinalIsArray As Boolean
        Dim TargetName As String = ""
        Dim TargetIndices As String = ""
        Dim AssignmentIndices As String = ""
        Dim Symbol As ComplexSymbol

        ' IsArraySpec recognises a whole-array target such as "A[]" or "A[,]", returning the name
        ' and the rank shown by the brackets: 1 for "[]" and 2 for "[,]".
        If CompilerTools.IsArraySpec(ExpressionText, TargetName, i) Then ' Array assignment 
            Symbol = LookupSymbol(TargetName)
            If Symbol Is Nothing Then
                m_ErrorText = String.Format("Array '{0}' has not been declared. Arrays must be declared before they can be used.", TargetName)
                GoTo LError
            End If
            If Not Symbol.IsArray Then
                m_ErrorText = String.Format("Symbol '{0}' is not an array.", TargetName)
                GoTo LError
            End If
            If Symbol.IsLiteral Then
                m_ErrorText = String.Format("Array '{0}' is a constant and cannot be changed.", TargetName)
                GoTo LError
            End If
            If Symbol.IsReadOnly Then
                m_ErrorText = String.Format("Array '{0}' is readonly and cannot be changed.", TargetName)
                GoTo LError
            End If

            If Symbol.ArrayRank <> i Then
                m_ErrorText = String.Format("Array '{0}' rank does not match usage. Use [] for 1-dimensional arrays and [,] for 2-dimensional arrays.", TargetName)
                GoTo LError
            End If

            ' When the right side is also a whole-array spec, such as "A[]=B[]", a single
            ' array-to-array assignment node is built instead of an initializer list.
            ' AssignmentIndices holds the source array's name here.
            If CompilerTools.IsArraySpec(AssignmentText, AssignmentIndices, j) Then ' Array assignment using two array identifiers.
                Dim AssignmentSymbol As ComplexSymbol = LookupSymbol(AssignmentIndices)
                If AssignmentSymbol Is Nothing Then
                    m_ErrorText = String.Format("Array '{0}' has not been declared. Arrays must be declared before they can be used.", AssignmentIndices)
                    GoTo LError
                End If
                If Not AssignmentSymbol.IsArray Then
                    m_ErrorText = String.Format("Symbol '{0}' is not an array.", AssignmentIndices)
                    GoTo LError
                End If
                If AssignmentSymbol.ArrayRank <> j Then
                    m_ErrorText = String.Format("Array '{0}' rank does not match usage. Use [] for 1-dimensional arrays and [,] for 2-dimensional arrays.", AssignmentIndices)
                    GoTo LError
                End If
                ' The assignment node has one child, an ArrayArgument leaf that refers to the
                ' source array and carries its element type.
                Dim ArrayAssignmentNode As New ComplexExprTreeNode(ComplexExprNode.NodeType.ArrayAssignment, _
                    -2, 1)
                ArrayAssignmentNode.Node.Symbol = Symbol ' Assigning to this symbol
                ArrayAssignmentNode.Child(0) = New ComplexExprTreeNode(ComplexExprNode.NodeType.ArrayArgument, _
                    AssignmentSymbol.Type, 0)
                ArrayAssignmentNode.Child(0).Node.Symbol = AssignmentSymbol ' Rhs symbol.
                ArrayAssignmentNode = Me.Optimize(ArrayAssignmentNode)
                ArrayAssignmentNode.Load(nodeArray)
                Return True
            End If ' Array assignment using two array identifiers.

            If i <> Symbol.ArrayRank Then
                m_ErrorText = String.Format("Array '{0}' rank does not match usage. Use [] for 1-dimensional arrays and [,] for 2-dimensional arrays.", TargetName)
                GoTo LError
            End If

            ' Otherwise the right side is an initializer list, split into one text per element.
            Dim InitializerText As ArrayList = CompilerTools.SplitArguments(AssignmentText, True)
            Dim InitializerCount As Integer = InitializerText.Count ' Number of initializers.
            ' An empty list such as "{}" produces zero entries and is rejected.
            If InitializerCount = 0 Then ' This test check for the case of empty initializers '{}'.
                m_ErrorText = String.Format("Missing initializers for array '{0}'.", TargetName)
                GoTo LError
            End If
            ' Array initialization using the array initializer.
            Dim ArrayInitializationNode As New ComplexExprTreeNode(ComplexExprNode.NodeType.ArrayInitialization, _
                -2, InitializerCount)
            ArrayInitializationNode.Node.Symbol = Symbol ' Assigning to this symbol
            ' The count is stored in the node's Info as well as being its number of children.
            ArrayInitializationNode.Node.Info.InitializerCount = InitializerCount ' The function knows the initializer count.

            ' Load the initializers.
            For i = 0 To InitializerCount - 1
                Dim Initializer As String = CStr(InitializerText(i))
                Dim Child As ComplexExprTreeNode = Me.GenerateTree(Initializer)
                If Child Is Nothing Then
                    AppendToErrorText(String.Format("Badly formed initializer '{0}' for array '{1}'.", _
                        Initializer, TargetName))
                    GoTo LError
                End If
                ' Each initializer must produce exactly the array's element type: a complex value
                ' for a complex array, or the same object type.
                If Child.ResultType <> Symbol.Type Then
                    m_ErrorText = String.Format("The type of the initializer '{0}' does not match the type of array '{1}'.", Initializer, TargetName)
                    GoTo LError
                End If
                ArrayInitializationNode.Child(i) = Child
            Next
            ArrayInitializationNode = Me.Optimize(ArrayInitializationNode)
            ArrayInitializationNode.Load(nodeArray)
            Return True
        Else

            Dim Expression As ComplexExprTreeNode

            ' LookupSymbol parses the target text. It returns the symbol plus FinalTarget (the
            ' position where parsing stopped), whether an indexed array element was named, the
            ' index text, and the reference contexts used by the assignment node.
            Symbol = LookupSymbol(ExpressionText, FinalTarget, FinalIsArray, TargetIndices, FinalObjectReferenceContext, ComplexReferenceContext)
            If Symbol Is Nothing Then

                ' When lookup fails, the text at the stop position decides the error. An
                ' array-style identifier reports an undeclared array, because arrays are never
                ' created implicitly.
                Dim Identifier As String = CompilerTools.ArrayIdentifierAtPosition(ExpressionText, FinalTarget)
                If Identifier IsNot Nothing Then ' We have a likely array assignment.
                    m_ErrorText = String.Format("Array '{0}' has not been declared. Arrays must be declared before they can be used.", Identifier)
                    GoTo LError
                End If


                ' A plain identifier is created on the spot as a complex variable (type -1), so "z
                ' = 1" declares z on first assignment.
                Identifier = CompilerTools.IdentifierAtPosition(ExpressionText, FinalTarget)
                If Identifier IsNot Nothing Then
                    If CompilerTools.IsKeyword(Identifier) Then
                        m_ErrorText = String.Format("The name '{0}' is a keyword.", Identifier)
                        GoTo LError
                    End If
                    Symbol = CreateSymbol(-1, Identifier)
                    If Symbol Is Nothing Then
                        GoTo LError
                    End If
                    ' Lookup runs again so that FinalTarget and the other out values describe the
                    ' newly created symbol.
                    Symbol = LookupSymbol(ExpressionText, FinalTarget, FinalIsArray, TargetIndices, FinalObjectReferenceContext, ComplexReferenceContext)
                End If
            End If
            If Symbol Is Nothing Then
                m_ErrorText = String.Format("Badly formed identifier '{0}' to left of '='.", ExpressionText)
                GoTo LError
            End If

            If Symbol.IsLiteral Then
                m_ErrorText = String.Format("Symbol '{0}' is a constant and cannot be changed.", ExpressionText)
                GoTo LError
            End If

            If Symbol.IsReadOnly Then
                m_ErrorText = String.Format("Symbol '{0}' is readonly and cannot be changed.", ExpressionText)
                GoTo LError
            End If

            ' This catches an array named without an index, or an index applied to a plain
            ' variable.
            If Symbol.IsArray <> FinalIsArray Then
                m_ErrorText = String.Format("Symbol '{0}' is used as both array and variable.", ExpressionText)
                GoTo LError
            End If

            ' Lookup stopping before the end means extra text follows the target, for example "x
            ' y".
            If FinalTarget < ExpressionText.Length Then
                m_ErrorText = String.Format("Badly formed identifier '{0}' to left of '='.", ExpressionText)
                GoTo LError
            End If

            ' An array element assignment has the value as child 0 and the indices as children 1
            ' to rank. For example, "M[i,j]=v" gives three children: v, i, j.
            If Symbol.IsArray Then
                Dim B As ArrayList = CompilerTools.SplitArguments(TargetIndices, True)
                If B.Count = 0 Then
                    m_ErrorText = String.Format("Missing index for array '{0}'.", ExpressionText)
                    GoTo LError
                End If
                If Symbol.ArrayRank <> B.Count Then
                    m_ErrorText = String.Format("Array '{0}' rank does not match usage. Check that the number of indices is correct.", ExpressionText)
                    GoTo LError
                End If

                Dim AssignmentNode As New ComplexExprTreeNode(ComplexExprNode.NodeType.ArrayItemAssignment, _
                    -2, B.Count + 1)
                AssignmentNode.Node.Symbol = Symbol
                AssignmentNode.Node.ObjectReferenceContext = FinalObjectReferenceContext
                AssignmentNode.Node.ComplexReferenceContext = ComplexReferenceContext
                AssignmentNode.Child(0) = Me.GenerateTree(AssignmentText)
                If AssignmentNode.Child(0) Is Nothing Then
                    AppendToErrorText("Badly formed expression to right of '='.")
                    GoTo LError
                Else
                    ' With no object reference context (-1), the value must have the symbol's own
                    ' type. With a context, the target is a complex value inside the object, so
                    ' the value must be complex.
                    If FinalObjectReferenceContext = -1 Then
                        If AssignmentNode.Child(0).ResultType <> Symbol.Type Then
                            m_ErrorText = "The type of the expression does not match the target of the assignment."
                            GoTo LError
                        End If
                    ElseIf AssignmentNode.Child(0).ResultType <> -1 Then
                        m_ErrorText = "The type of the expression does not match the target of the assignment."
                        GoTo LError
                    End If
                    ' Each index must be a complex expression, not an object. These children are
                    ' optimized together with the node at the end.
                    For i = 0 To B.Count - 1
                        Dim ArrayIndex As String = CStr(B(i))
                        Dim Child As ComplexExprTreeNode = Me.GenerateTree(ArrayIndex)
                        If Child Is Nothing Then
                            AppendToErrorText(String.Format("Badly formed index '{0}' for array '{1}'.", _
                                ArrayIndex, ExpressionText))
                            GoTo LError
                        End If
                        If Child.ResultType <> -1 Then
                            m_ErrorText = String.Format("Index '{0}' for array '{1}' cannot be an object.", _
                                ArrayIndex, ExpressionText)
                            GoTo LError
                        End If
                        AssignmentNode.Child(i + 1) = Child
                    Next
                    AssignmentNode = Me.Optimize(AssignmentNode)
                    AssignmentNode.Load(nodeArray)
                End If
            Else
                ' The value is optimized first, so that a constant right side such as "2*3"
                ' becomes a literal before the node kind is chosen below.
                Expression = Me.GenerateTree(AssignmentText)
                If Expression Is Nothing Then
                    AppendToErrorText("Badly formed expression to right of '='.")
                    GoTo LError
                Else
                    Expression = Me.Optimize(Expression)
                    ' This uses the same type rule as element assignment: the symbol's own type
                    ' without a context, and a complex value inside an object context.
                    If FinalObjectReferenceContext = -1 Then
                        If Expression.ResultType <> Symbol.Type Then
                            m_ErrorText = "The type of the expression does not match the target of the assignment."
                            GoTo LError
                        End If
                    ElseIf Expression.ResultType <> -1 Then
                        m_ErrorText = "The type of the expression does not match the target of the assignment."
                        GoTo LError
                    End If

                    Dim AssignmentNode As ComplexExprTreeNode
                    ' A complex literal is stored directly in a childless
                    ' VariableLiteralAssignment node. An object result or a computed value instead
                    ' gets a VariableAssignment node with the expression as its single child.
                    If Expression.IsLiteral() AndAlso Expression.ResultType = -1 Then
                        AssignmentNode = New ComplexExprTreeNode(ComplexExprNode.NodeType.VariableLiteralAssignment, _
                            -2, 0)
                        AssignmentNode.Node.Symbol = Symbol
                        AssignmentNode.Node.Literal = Expression.Node.Literal
                        AssignmentNode.Node.ObjectReferenceContext = FinalObjectReferenceContext
                        AssignmentNode.Node.ComplexReferenceContext = ComplexReferenceContext
                    Else
                        AssignmentNode = New ComplexExprTreeNode(ComplexExprNode.NodeType.VariableAssignment, _
                            -2, 1)
                        AssignmentNode.Node.Symbol = Symbol
                        AssignmentNode.Node.ObjectReferenceContext = FinalObjectReferenceContext
                        AssignmentNode.Node.ComplexReferenceContext = ComplexReferenceContext
                        AssignmentNode.Child(0) = Expression
                    End If
                    AssignmentNode.Load(nodeArray)
                End If
            End If

        End If

        Return True

' Reached only by GoTo. Any specific message already in m_ErrorText is kept, and this general line
' is added to it.
LError:
        AppendToErrorText("Badly formed assignment.")
        Return False
    End Function

    ''' <summary>
    ''' Parses expression text into a tree and returns Nothing on failure, with m_ErrorText
    ''' describing the problem. First the text is turned into a flat list of nodes by the Processors
    ''' delegates; then ProcessParts arranges that list by operator precedence.
    ''' </summary>
    Private Function GenerateTree(ByVal s As String) As ComplexExprTreeNode
        Dim D As New ArrayList(16)
        Dim Terminate As Boolean = False
        Dim ErrorText As String = Nothing
        Dim j As Integer = 0 ' Parse position.
        ' j is changed only inside the delegate calls. The loop therefore ends only because a
        ' processor that returns a node moves j past the text it consumed.
        While j < s.Length
            Dim i As Integer
            ' Processors are tried in array order, and the first one that returns a node wins this
            ' position. Returning Nothing with Terminate set stops the search at once instead of
            ' trying the remaining processors.
            For i = 0 To Processors.Length - 1
                Dim pfunction As ProcessingFunction
                pfunction = Processors(i)
                Dim E As ComplexExprTreeNode = pfunction.Invoke(s, j, Terminate, ErrorText)
                If E Is Nothing Then
                    If Terminate Then
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    D.Add(E)
                    Exit For
                End If
            Next
            ' After a For loop runs to completion, i equals Processors.Length, so this test is
            ' true when no processor accepted the text at j.
            If i >= Processors.Length OrElse Terminate Then
                ' A message already set, for example by a processor, is kept. Otherwise the
                ' message quotes the unparsed rest of the text from j onward.
                If m_ErrorText.Length = 0 Then
                    Dim A As String = s.Substring(j)
                    If Not String.IsNullOrEmpty(A) Then
                        m_ErrorText = "Unable to parse the following ..." & "'" & A & "'."
                    Else
                        m_ErrorText = "Unable to parse the string '" & s & "'."
                    End If
                End If
                ' A processor's own error text is added after the main message.
                If ErrorText IsNot Nothing Then
                    AppendToErrorText(ErrorText)
                End If
                Return Nothing
            End If

        End While

        Dim Expression As ComplexExprTreeNode

        ' Empty text yields no parts and so no tree, which is reported below as a badly formed
        ' expression.
        If D.Count = 0 Then
            Expression = Nothing
        Else
            Dim N As Integer = D.Count
            Dim parts(0 To N - 1) As ComplexExprTreeNode
            ' The untyped ArrayList is copied into a typed array, because ProcessParts works on
            ' index ranges of a ComplexExprTreeNode array.
            Array.Copy(D.ToArray(), parts, N)
            Expression = Me.ProcessParts(parts, 0, N)
        End If

        ' When ProcessParts fails, any detail it left in m_ErrorText, such as the message about
        ' objects, becomes the second line. The first line names the whole string.
        If Expression Is Nothing Then
            If m_ErrorText.Length = 0 Then
                ErrorText = "Badly formed expression."
            Else
                ErrorText = m_ErrorText
            End If

            m_ErrorText = "Unable to parse the string '" & s & "'."
            AppendToErrorText(ErrorText)
        End If

        Return Expression
    End Function


    ''' <summary>
    ''' Builds a tree from nodes(start) to nodes(start+count-1) and returns Nothing if the range
    ''' cannot form one expression. Operators are searched from lowest to highest precedence: or,
    ''' and, not, relational, + and -, * / and modulus, unary minus, then ^. The first match becomes
    ''' the root, and the parts on each side are resolved by recursion. Nodes already marked
    ''' Resolved are treated as operands and are never chosen as a split point.
    ''' </summary>
    Private Function ProcessParts(ByVal nodes() As ComplexExprTreeNode, ByVal start As Integer, ByVal count As Integer) As ComplexExprTreeNode
        Dim i As Integer
        Dim E As ComplexExprNode
        Dim parent As ComplexExprTreeNode
        ' n is the last index in the range; for example start 2 and count 3 give n = 4.
        Dim n As Integer = start + count - 1 ' The last array index.

        ' Find logical or.
        For i = n To start Step -1 ' Scan the array backwards. Note that an inner product will scan backwards.
            ' Each loop scans right to left, so the rightmost operator of a level becomes the root
            ' and operators of equal level group from the left. For example, "a-b-c" splits at the
            ' second '-', giving (a-b)-c, and "a^b^c" gives (a^b)^c.
            parent = nodes(i)
            If Not parent.Resolved Then
                E = parent.Node
                If E.Type = ComplexExprNode.NodeType.Operator2 AndAlso _
                    E.Info.Operator2 = ComplexExprNode.Operator2Type.LogicalOr Then
                    GoTo LResolveTwoChild
                End If
            End If
        Next

        ' Find logical and.
        For i = n To start Step -1 ' Scan the array backwards. Note that an inner product will scan backwards.
            parent = nodes(i)
            If Not parent.Resolved Then
                E = parent.Node
                If E.Type = ComplexExprNode.NodeType.Operator2 AndAlso _
                    E.Info.Operator2 = ComplexExprNode.Operator2Type.LogicalAnd Then
                    GoTo LResolveTwoChild
                End If
            End If
        Next

        ' Find logical not.
        For i = n To start Step -1 ' Scan the array backwards. Note that an inner product will scan backwards.
            parent = nodes(i)
            If Not parent.Resolved Then
                E = parent.Node
                If E.Type = ComplexExprNode.NodeType.Operator1 AndAlso _
                    E.Info.Operator1 = ComplexExprNode.Operator1Type.LogicalNot Then
                    GoTo LResolveLogicalNot
                End If
            End If
        Next

        ' Find relational operator.
        For i = n To start Step -1 ' Scan the array backwards. Note that an inner product will scan backwards.
            parent = nodes(i)
            If Not parent.Resolved Then
                E = parent.Node
                If E.Type = ComplexExprNode.NodeType.Operator2 Then
                    Select Case E.Info.Operator2
                        Case ComplexExprNode.Operator2Type.EqualTo, _
                            ComplexExprNode.Operator2Type.NotEqualTo, _
                            ComplexExprNode.Operator2Type.LessThanOrEqualTo, _
                            ComplexExprNode.Operator2Type.LessThan, _
                            ComplexExprNode.Operator2Type.GreaterThanOrEqualTo, _
                            ComplexExprNode.Operator2Type.GreaterThan
                            GoTo LResolveTwoChild
                    End Select
                End If
            End If
        Next

        ' Find terms involving + or -.
        For i = n To start Step -1 ' Scan the array backwards. Note that an inner product will scan backwards.
            parent = nodes(i)
            If Not parent.Resolved Then
                E = parent.Node
                If E.Type = ComplexExprNode.NodeType.Operator2 Then
                    Select Case E.Info.Operator2
                        Case ComplexExprNode.Operator2Type.Add, _
                            ComplexExprNode.Operator2Type.Subtract
                            GoTo LResolveTwoChild
                    End Select
                End If
            End If
        Next

        ' Find terms involving * or /.
        For i = n To start Step -1 ' Scan the array backwards. Note that an inner product will scan backwards.
            parent = nodes(i)
            If Not parent.Resolved Then
                E = parent.Node
                If E.Type = ComplexExprNode.NodeType.Operator2 Then
                    Select Case E.Info.Operator2
                        Case ComplexExprNode.Operator2Type.Multiply, _
                            ComplexExprNode.Operator2Type.Divide, _
                            ComplexExprNode.Operator2Type.Modulus
                            GoTo LResolveTwoChild
                    End Select
                End If
            End If
        Next

        ' Find terms involving unary minus.
        For i = n To start Step -1 ' Scan the array backwards. Note that an inner product will scan backwards.
            parent = nodes(i)
            If Not parent.Resolved Then
                E = parent.Node
                If E.Type = ComplexExprNode.NodeType.Operator1 AndAlso _
                    E.Info.Operator1 = ComplexExprNode.Operator1Type.UnaryMinus Then
                    GoTo LResolveUnaryMinus
                End If
            End If
        Next

        ' Find terms involving ^.
        For i = n To start Step -1 ' Scan the array backwards. Note that an inner product will scan backwards.
            parent = nodes(i)
            If Not parent.Resolved Then
                E = parent.Node
                If E.Type = ComplexExprNode.NodeType.Operator2 AndAlso _
                    E.Info.Operator2 = ComplexExprNode.Operator2Type.Power Then
                    GoTo LResolveTwoChild
                End If
            End If
        Next

        ' No operator was found, so the range must be a single operand. Two operands side by side
        ' cannot form an expression, and Nothing is returned.
        If count = 1 Then ' A single node or a function node with 0 arguments.
            Return nodes(start)
        Else
            Return Nothing
        End If

LResolveLogicalNot:
        ' The operator must not be the last node in the range, because it needs an operand to its
        ' right.
        If i < start OrElse i >= start + count - 1 Then ' Make sure that we have a right child.
            Return Nothing
        End If

        ' A not at the start of the range applies to everything after it. Its one operand must be
        ' complex.
        If i = start Then ' Don't fold into a preceding left operand.
            parent = New ComplexExprTreeNode(E, 1) ' One child node.
            parent.Child(0) = Me.ProcessParts(nodes, i + 1, start + count - i - 1) ' Resolve the right operand.

            If parent.Child(0) Is Nothing Then
                Return Nothing
            End If
            If parent.Child(0).ResultType <> -1 Then
                m_ErrorText = "Operations cannot be applied to objects."
                Return Nothing
            End If
            parent.Resolved = True
            Return parent
        End If

        ' At this point no unresolved and/or remains in the range. A not after another binary
        ' operator is handled by splitting at that operator instead. For example, in "a==!b" the
        ' split is at "==", and the right part "!b" then starts its own range.
        E = nodes(i - 1).Node
        If E.Type = ComplexExprNode.NodeType.Operator2 AndAlso _
            E.Info.Operator2 <> ComplexExprNode.Operator2Type.LogicalAnd AndAlso _
            E.Info.Operator2 <> ComplexExprNode.Operator2Type.LogicalOr Then
            ' Fold into a preceding Operator2
            i -= 1
            GoTo LResolveTwoChild
        End If
        Return Nothing

LResolveUnaryMinus:
        ' The same operand check as for not: a unary minus needs something to its right.
        If i < start OrElse i >= start + count - 1 Then ' Make sure that we have a right child.
            Return Nothing
        End If

        ' A leading minus negates the whole rest of the range. Every lower-precedence binary
        ' operator has already been taken, so, for example, in "a*-b" the right range is just
        ' "-b".
        If i = start Then ' Don't fold into a preceding left operand.
            parent = New ComplexExprTreeNode(E, 1) ' One child node.
            parent.Child(0) = Me.ProcessParts(nodes, i + 1, start + count - i - 1) ' Resolve the right operand.

            If parent.Child(0) Is Nothing Then
                Return Nothing
            End If
            If parent.Child(0).ResultType <> -1 Then
                m_ErrorText = "Operations cannot be applied to objects."
                Return Nothing
            End If
            parent.Resolved = True
            Return parent
        End If

        ' Away from the start, a unary minus is accepted only right after ^. For example, in
        ' "a^-b" (nodes a, ^, -, b) the minus is found at index 2 before ^ is searched, i moves to
        ' the ^ at index 1, E is the ^ node, and the code falls through to split there.
        E = nodes(i - 1).Node
        If E.Type = ComplexExprNode.NodeType.Operator2 AndAlso _
            E.Info.Operator2 = ComplexExprNode.Operator2Type.Power Then
            ' Fold into a preceding power operator.
            i -= 1
        Else
            Return Nothing
        End If

LResolveTwoChild:
        ' A binary operator needs at least one node on each side within the range, so it cannot be
        ' the first or last node.
        If i <= start OrElse i >= start + count - 1 Then
            ' Make sure that we have a left child and a right child.
            Return Nothing
        End If

        ' Left operand: from start up to but excluding i. Right operand: from i+1 to the end of
        ' the range, which is start+count-i-1 nodes.
        parent = New ComplexExprTreeNode(E, 2) ' Two child nodes.
        parent.Child(0) = Me.ProcessParts(nodes, start, i - start) ' Resolve the left operand.
        parent.Child(1) = Me.ProcessParts(nodes, i + 1, start + count - i - 1) ' Resolve the right operand.

        If parent.Child(0) Is Nothing OrElse parent.Child(1) Is Nothing Then
            Return Nothing
        End If
        ' Operators work only on complex values, so an object operand on either side fails the
        ' whole range.
        If parent.Child(0).ResultType <> -1 OrElse parent.Child(1).ResultType <> -1 Then
            m_ErrorText = "Operations cannot be applied to objects."
            Return Nothing
        End If
        parent.Resolved = True
        Return parent

    End Function

    ''' <summary>
    ''' Optimizes the children first. An operator or function whose operands are all literals is
    ''' then run on its own and replaced by a literal holding the result, so the value is the one
    ''' the program would compute. A two-operand node with one literal operand keeps that literal
    ''' in the node (OptimizationCode) instead of loading it. Other nodes keep their form. A node
    ''' that fails when run is kept, so its error still happens at run time.
    ''' </summary>
    Private Function Optimize(ByVal tree As ComplexExprTreeNode) As ComplexExprTreeNode
        ' Setting the Optimized flag first makes any later call on the same node return it
        ' unchanged.
        If Not m_Optimize OrElse tree.Optimized Then Return tree
        tree.Optimized = True
        Dim n As Integer
        Dim literalCount As Integer = 0
        For n = 0 To tree.NumberOfChildren - 1
            tree.Child(n) = Optimize(tree.Child(n))
            ' Children are optimized before they are counted, so a child that folds into a literal
            ' counts here. For example, in "(1+2)*x" the left child counts after folding to 3.
            If tree.Child(n).IsLiteral() Then literalCount += 1
        Next

        ' Only operator and function nodes are folded or given literal operands. Other node kinds,
        ' such as assignments and allocations, only get their children optimized.
        Select Case tree.Node.Type
            Case ComplexExprNode.NodeType.Operator1, ComplexExprNode.NodeType.Operator2, _
                ComplexExprNode.NodeType.Function1, ComplexExprNode.NodeType.Function2, _
                ComplexExprNode.NodeType.Function3
            Case Else
                Return tree
        End Select

        If literalCount = tree.NumberOfChildren Then
            ' Run on a stack of its own.
            Dim nodeArray As New ArrayList
            ' The subtree is loaded into its own node list and run by a separate ComplexExpr, so
            ' this instance's nodes and stack are not touched.
            tree.Load(nodeArray)
            Dim folder As New ComplexExpr()
            ' A VB array bound is the upper index, so this stack holds NumberOfChildren + 1
            ' entries.
            folder.m_ProcessStack = New ComplexNumber(tree.NumberOfChildren) {}
            folder.ResetNodes(nodeArray)
            Try
                folder.Evaluate()
            Catch ex As Exception
                Return tree
            End Try
            Return ComplexExprTreeNode.CreateLiteral(folder.EvaluateResult())
        End If

        ' For example, with "x*2" only the right operand is a literal. The node records
        ' Z2IsLiteral, keeps 2 in Literal, and keeps x as its only child.
        If literalCount = 1 AndAlso tree.NumberOfChildren = 2 Then
            If tree.Child(0).IsLiteral() Then
                tree.Node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z1IsLiteral
                tree.Node.Literal = tree.Child(0).Node.Literal
                tree.ResetChildren(tree.Child(1))
            Else
                tree.Node.OptimizationCode = ComplexExprNode.OptimizationCodeTypes.Z2IsLiteral
                tree.Node.Literal = tree.Child(1).Node.Literal
                tree.ResetChildren(tree.Child(0))
            End If
        End If
        Return tree
    End Function

End Class
End Namespace
