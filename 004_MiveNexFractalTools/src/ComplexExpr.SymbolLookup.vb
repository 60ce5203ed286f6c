' Reads one piece of an expression string (an identifier, a special-function call, an operator or
' a number) at a position, builds a tree node for it and moves pos past what it read. Symbol
' lookup picks the global table for names that begin with '$' and the local table otherwise. It
' then tries ArrayIdentifierMatch and IdentifierMatch on each symbol, which detect index brackets,
' object member names and part suffixes and report them through objectReferenceContext and
' complexReferenceContext. ProcessSymbol creates unknown plain identifiers through CreateSymbol,
' which leaves its reason for any refusal in m_ErrorText. Failures come back as Nothing with
' errorFound and errorText set, while a plain Nothing lets the caller try another reader.
Imports System.Math

Imports MiveNex.Utilities  ' for CommonTools
Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.LSystemTools
Imports MiveNex.FractalTools.Animated2DMovieCurves
Imports MiveNex.FractalTools.SurfaceBuilders

Namespace MiveNex.FractalTools

    Partial Public Class ComplexExpr

        ' true if processing user-defined object's methods, macros then section

        ' presumes that identifier is at s(pos).
        Private Function ProcessSymbol(ByVal s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
            ' The result is an ArrayItem node with one child per index, a constant Literal node
            ' for literal symbols, or a Variable node. A Nothing result with errorFound unset
            ' means no identifier could be read or matched at pos, so the caller may try other
            ' readers.
            Dim arrayContext As Boolean
            Dim complexReferenceContext As ComplexExprNode.ComplexContext
            Dim objectReferenceContext As Integer
            Dim arrayIndex As String = ""
            ' The four ByRef outputs are only meaningful when a symbol comes back. On a match,
            ' LookupSymbol has already moved pos past the name, any brackets and any suffix.
            Dim sym As ComplexSymbol = LookupSymbol(s, pos, arrayContext, arrayIndex, objectReferenceContext, complexReferenceContext)
            If sym Is Nothing Then
                ' symbol is not in symbol tables, so ...
                Dim arrayName As String = ArrayIdentifierAtPosition(s, pos)
                If arrayName IsNot Nothing Then
                    errorFound = True
                    errorText = String.Format("Array '{0}' has not been declared. Arrays must " + _
                                              "be declared before they can be used.", arrayName)
                    Return Nothing
                End If
                Dim name As String = IdentifierAtPosition(s, pos)
                If name IsNot Nothing Then
                    ' check to see if symbol is reserved
                    If IsKeyword(name) Then
                        errorFound = True
                        errorText = String.Format("The name '{0}' is a keyword.", name)
                        Return Nothing
                    End If

                    ' create new complex symbol for this identifier and try again
                    sym = CreateSymbol(-1, name)
                    If sym Is Nothing Then
                        ' CreateSymbol reports its reason through m_ErrorText. The text is moved
                        ' here and cleared so it does not reappear in a later, unrelated message.
                        errorFound = True
                        errorText = m_ErrorText
                        m_ErrorText = ""
                        Return Nothing
                    End If

                    ' A second lookup is needed because CreateSymbol does not touch pos or the
                    ' context outputs. This lookup matches the new symbol, fills them, moves pos
                    ' past the name and counts the reference.
                    sym = LookupSymbol(s, pos, arrayContext, arrayIndex, objectReferenceContext, complexReferenceContext)
                End If
            End If

            If sym IsNot Nothing Then
                ' symbol was found ...
                If sym.IsArray <> arrayContext Then
                    ' array/variable usage mismatch
                    errorFound = True
                    errorText = String.Format("Symbol '{0}' is used as both array and variable.", sym.Name)
                    Return Nothing
                End If

                If sym.IsArray Then

                    ' create array referencing node
                    Dim indexObjects As ArrayList = SplitArguments(arrayIndex, True)
                    If indexObjects.Count = 0 Then
                        errorFound = True
                        errorText = String.Format("Missing array index for array '{0}'.", sym.Name)
                        Return Nothing
                    End If

                    ' The number of indices must equal the declared rank, so "a[3]" is rejected
                    ' for a rank 2 array.
                    If sym.ArrayRank <> indexObjects.Count Then
                        errorFound = True
                        errorText = String.Format("Array '{0}' rank does not match usage. Check that the number of indices is correct.", sym.Name)
                        Return Nothing
                    End If

                    Dim thisType As Integer
                    ' A member access on an element, such as a[i].m, yields one member value and
                    ' is typed Complex (-1). A bare element keeps the object type of the array.
                    If objectReferenceContext = -1 Then
                        thisType = sym.Type
                    Else
                        thisType = -1
                    End If
                    ' The third argument is the child count, one child per index expression.
                    Dim treenode As New ComplexExprTreeNode(ComplexExprNode.NodeType.ArrayItem, thisType, indexObjects.Count)

                    treenode.Node.Symbol = sym
                    treenode.Node.ObjectReferenceContext = objectReferenceContext
                    treenode.Node.ComplexReferenceContext = complexReferenceContext

                    Dim indexIndex As Integer

                    For indexIndex = 0 To indexObjects.Count - 1
                        Dim indexObject As String = CStr(indexObjects.Item(indexIndex))
                        ' Each index is parsed recursively as a full expression. It must produce a
                        ' Complex result (type -1); an index that yields an object is rejected
                        ' below.
                        treenode.Child(indexIndex) = GenerateTree(indexObject)
                        If treenode.Child(indexIndex) Is Nothing Then
                            errorFound = True
                            errorText = String.Format("Badly formed index '{0}' for array '{1}'.", indexObject, sym.Name)
                            Return Nothing
                        End If
                        If treenode.Child(indexIndex).ResultType <> -1 Then
                            errorFound = True
                            errorText = String.Format("Index '{0}' to array '{1}' is an object.", indexObject, sym.Name)
                            Return Nothing
                        End If
                    Next

                    treenode.Resolved = True
                    Return treenode

                End If ' IsArray

                ' Literal symbols are folded into constant nodes while parsing, so the tree holds
                ' their value instead of a reference to the symbol.
                If sym.IsLiteral Then
                    ' For a Complex literal the context picks what is copied. With Imag only the
                    ' real field is assigned, taking c.I, so for the literal 3+4i, "k.i" gives a
                    ' literal whose R is 4.
                    If sym.Type = -1 Then
                        ' create complex literal
                        Dim treenode As New ComplexExprTreeNode(ComplexExprNode.NodeType.Literal, -1, 0)
                        Dim c As ComplexNumber = sym.Data
                        Select Case complexReferenceContext
                            Case ComplexExprNode.ComplexContext.Complex
                                treenode.Node.Literal = c
                            Case ComplexExprNode.ComplexContext.Imag
                                treenode.Node.Literal.R = c.I
                            Case ComplexExprNode.ComplexContext.Real
                                treenode.Node.Literal.R = c.R
                        End Select
                        treenode.Resolved = True
                        Return treenode
                    End If

                    ' With no member selected, a one-slot literal becomes a constant, and a larger
                    ' literal object becomes a Variable reference to the whole symbol.
                    If objectReferenceContext = -1 Then
                        ' passes complexReferenceContext element from object or complex value
                        If sym.Size = 1 Then
                            ' create complex literal
                            Dim treenode As New ComplexExprTreeNode(ComplexExprNode.NodeType.Literal, -1, 0)
                            ' Size 1 means ArrayData(0) holds the only value, so the literal can
                            ' be folded like a Complex one.
                            Dim c As ComplexNumber = sym.ArrayData(0)
                            Select Case complexReferenceContext
                                Case ComplexExprNode.ComplexContext.Complex
                                    treenode.Node.Literal = c
                                Case ComplexExprNode.ComplexContext.Imag
                                    treenode.Node.Literal.R = c.I
                                Case ComplexExprNode.ComplexContext.Real
                                    treenode.Node.Literal.R = c.R
                            End Select
                            treenode.Resolved = True
                            Return treenode
                        End If
                        ' produce variable reference to type
                        Dim varnode As New ComplexExprTreeNode(ComplexExprNode.NodeType.Variable, sym.Type, 0)
                        varnode.Node.Symbol = sym
                        varnode.Node.ObjectReferenceContext = -1
                        varnode.Node.ComplexReferenceContext = ComplexExprNode.ComplexContext.Complex
                        varnode.Resolved = True
                        Return varnode
                    Else
                        ' return object.member value
                        Dim treenode As New ComplexExprTreeNode(ComplexExprNode.NodeType.Literal, -1, 0)
                        ' objectReferenceContext is the member index set by the matcher and is
                        ' used directly as the slot index. For example, member 2 reads
                        ' ArrayData(2).
                        Dim c As ComplexNumber = sym.ArrayData(objectReferenceContext)
                        Select Case complexReferenceContext
                            Case ComplexExprNode.ComplexContext.Complex
                                treenode.Node.Literal = c
                            Case ComplexExprNode.ComplexContext.Imag
                                treenode.Node.Literal.R = c.I
                            Case ComplexExprNode.ComplexContext.Real
                                treenode.Node.Literal.R = c.R
                        End Select
                        treenode.Resolved = True
                        Return treenode
                    End If
                End If

                ' variable or object.member

                ' register variable node
                Dim varType As Integer
                ' A whole variable keeps its own type. A member or part access
                ' (objectReferenceContext >= 0) is typed Complex.
                If objectReferenceContext = -1 Then
                    varType = sym.Type
                Else
                    varType = -1
                End If
                Dim expr As New ComplexExprTreeNode(ComplexExprNode.NodeType.Variable, varType, 0)
                expr.Node.Symbol = sym
                expr.Node.ObjectReferenceContext = objectReferenceContext
                expr.Node.ComplexReferenceContext = complexReferenceContext
                expr.Resolved = True
                Return expr
            End If

            ' Reached when no identifier was found at pos, or when the lookup after creation did
            ' not match. No error is set, so the caller can fall through to other readers.
            Return Nothing

        End Function

        ''' <summary>
        ''' Reads a call to a built-in special function at pos. Returns Nothing without an error when
        ''' no special function name followed by '(' is found.
        ''' </summary>
        Private Function ProcessSpecial(ByVal s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
            ' NoMatch means no special function begins at pos, and Nothing is returned with no
            ' error.
            Dim index As Integer = LookupSpecialFunction(s, pos)
            If index = NoMatch Then Return Nothing
            ' The arguments start right after the function's descriptor text. For example, with
            ' pos 3 and a descriptor of length 4, the arguments start at 7 and run to the
            ' parenthesis that MatchingCloseParenthesisIndex finds from there. pos itself is not
            ' moved here.
            Dim argIndexBeg As Integer = pos + ComplexExprNode.SpecialFunctionTypeDescriptors(index).Length
            Dim argIndexEnd As Integer = MatchingCloseParenthesisIndex(s, argIndexBeg)
            Return ProcessSpecialFunction(CType(index, ComplexExprNode.SpecialFunctionType), argIndexBeg, argIndexEnd, s, pos, errorFound, errorText)
        End Function

        ''' <summary>
        ''' Reads an operator at pos. The node is left unresolved for ProcessParts. A minus sign at
        ''' the start, or right after another operator or '~', is the unary minus.
        ''' </summary>
        Private Function ProcessOperator(ByVal s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
            Dim t As ComplexExprTreeNode
            ' Logical not is tested first and always takes one character.
            If IsLogicalNot(s, pos) Then
                t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Operator1, -1, 0)
                t.Node.Info.Operator1 = ComplexExprNode.Operator1Type.LogicalNot
                pos += 1
                Return t
            End If
            ' A minus is unary when it starts the string, when a binary operator ends right before
            ' it, or when it follows a logical not. In "a--b" the second '-' at pos 2 follows the
            ' binary '-' at 1, so it is unary; in "a-b" it follows 'a', so it is read below as
            ' binary.
            If IsMinusSign(s, pos) AndAlso (pos = 0 OrElse IsOperator2Before(s, pos) OrElse IsLogicalNot(s, pos - 1)) Then
                t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Operator1, -1, 0)
                t.Node.Info.Operator1 = ComplexExprNode.Operator1Type.UnaryMinus
                pos += 1
                Return t
            End If
            ' Operator2Index returns the first descriptor in table order that matches. A longer
            ' operator must come before any operator that is its prefix, or it would be read as
            ' the shorter one.
            Dim index As Integer = Operator2Index(s, pos)
            If index = NoMatch Then Return Nothing
            t = New ComplexExprTreeNode(ComplexExprNode.NodeType.Operator2, -1, 0)
            t.Node.Info.Operator2 = CType(index, ComplexExprNode.Operator2Type)
            ' pos moves by the length of the matched descriptor, for example 2 for a two-character
            ' operator.
            pos += ComplexExprNode.Operator2TypeDescriptors(index).Length
            Return t
        End Function

        ''' <summary>
        ''' Reads an unsigned real or imaginary number at pos, such as 2, 1.5e-3 or .5i, as a
        ''' literal. The imaginary forms are tried first, so "2i" is not read as 2.
        ''' </summary>
        Private Function ProcessNumber(ByVal s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
            ' The order matters: the four imaginary patterns sit at indices 0 to 3, which the i <
            ' 4 test relies on. Trying them first keeps "2i" from being read as the real 2.
            Dim patterns() As System.Text.RegularExpressions.Regex = {reImagNum1, reImagNum2, reImagNum3, reImagNum4, _
                reRealNum1, reRealNum2, reRealNum3, reRealNum4}
            For i As Integer = 0 To patterns.Length - 1
                ' pos += m.Length assumes the match starts exactly at pos. Regex.Match(string,
                ' Int32) starts searching at pos, so these patterns have to anchor at the start
                ' position.
                Dim m As System.Text.RegularExpressions.Match = patterns(i).Match(s, pos)
                If m.Success Then
                    Dim z As ComplexNumber
                    If i < 4 Then
                        ' The last character, the imaginary marker, is dropped before parsing, so
                        ' "1.5i" puts 1.5 into I. InvariantCulture makes '.' the decimal separator
                        ' whatever the system locale.
                        z.I = Double.Parse(m.Value.Substring(0, m.Length - 1), Globalization.CultureInfo.InvariantCulture)
                    Else
                        z.R = Double.Parse(m.Value, Globalization.CultureInfo.InvariantCulture)
                    End If
                    Dim t As ComplexExprTreeNode = ComplexExprTreeNode.CreateLiteral(z)
                    t.Resolved = True
                    pos += m.Length
                    Return t
                End If
            Next
            ' No pattern matched, so Nothing is returned without an error and the caller can try
            ' another reader.
            Return Nothing
        End Function

        ''' <summary>
        ''' The table is picked by a '$' at s(pos). When a global name is used and no global table
        ''' exists, the result is Nothing.
        ''' </summary>
        Private Function LookupSymbol(ByVal s As String, ByRef pos As Integer, ByRef arrayContext As Boolean, ByRef arrayIndex As String, ByRef objectReferenceContext As Integer, ByRef complexReferenceContext As ComplexExprNode.ComplexContext) As ComplexSymbol
            Dim isGlobal As Boolean = IsGlobalName(s, pos)
            If isGlobal And m_GlobalSymbolTable Is Nothing Then Return Nothing
            Dim st As ComplexSymbolTable
            If isGlobal Then
                st = m_GlobalSymbolTable
            Else
                st = m_SymbolTable
            End If
            Return LookupSymbol(st, s, pos, arrayContext, arrayIndex, objectReferenceContext, complexReferenceContext)
        End Function
        ''' <summary>
        ''' Symbols are tested in table order and the first match wins. Both matchers require an
        ''' end, an operator, a bracket or a suffix right after the name, so symbol "ab" does not
        ''' match inside "abc".
        ''' </summary>
        Private Function LookupSymbol(ByVal symbolTable As ComplexSymbolTable, ByVal s As String, ByRef pos As Integer, ByRef arrayContext As Boolean, ByRef arrayIndex As String, ByRef objectReferenceContext As Integer, ByRef complexReferenceContext As ComplexExprNode.ComplexContext) As ComplexSymbol
            ' test for arrays
            Dim i As Integer
            Dim sym As ComplexSymbol
            For i = 0 To symbolTable.Count - 1
                sym = symbolTable.Symbols(i)
                If ArrayIdentifierMatch(sym, s, pos, arrayIndex, objectReferenceContext, complexReferenceContext) Then
                    ' Each successful lookup raises ReferenceCount, so the count records uses
                    ' found while parsing.
                    sym.ReferenceCount += 1
                    arrayContext = True
                    Return sym
                End If
                If IdentifierMatch(sym, s, pos, objectReferenceContext, complexReferenceContext) Then
                    sym.ReferenceCount += 1
                    arrayContext = False
                    Return sym
                End If
            Next

            ' compare to identifier at current position
            Dim id As String
            ' This fallback finds a symbol by its full identifier when the matchers did not accept
            ' what follows the name. It sets the outputs to a plain whole-value use and moves pos
            ' by the identifier's length.
            id = IdentifierAtPosition(s, pos)
            If id IsNot Nothing Then
                sym = symbolTable.LookupSymbol(id)
                If sym IsNot Nothing Then
                    sym.ReferenceCount += 1
                    objectReferenceContext = -1
                    complexReferenceContext = ComplexExprNode.ComplexContext.Complex
                    arrayContext = False
                    pos += id.Length
                    Return sym
                End If
            End If

            Return Nothing
        End Function
        ''' <summary>
        ''' A name-only lookup used inside the parser. Unlike the public Symbol, it raises
        ''' ReferenceCount on a hit.
        ''' </summary>
        Private Function LookupSymbol(ByVal name As String) As ComplexSymbol
            Dim isGlobal As Boolean = IsGlobalName(name)
            If isGlobal And m_GlobalSymbolTable Is Nothing Then Return Nothing
            Dim sym As ComplexSymbol
            If isGlobal Then
                sym = m_GlobalSymbolTable.LookupSymbol(name)
            Else
                sym = m_SymbolTable.LookupSymbol(name)
            End If
            If sym IsNot Nothing Then
                sym.ReferenceCount += 1
            End If
            Return sym
        End Function
        ''' <summary>
        ''' This public lookup leaves ReferenceCount alone, so reads from outside the parser are not
        ''' counted as uses.
        ''' </summary>
        Public Function Symbol(ByVal name As String) As ComplexSymbol
            Dim isGlobal As Boolean = IsGlobalName(name)
            If isGlobal And m_GlobalSymbolTable Is Nothing Then Return Nothing
            Dim sym As ComplexSymbol
            If isGlobal Then
                sym = m_GlobalSymbolTable.LookupSymbol(name)
            Else
                sym = m_SymbolTable.LookupSymbol(name)
            End If
            Return sym
        End Function
        ''' <summary>
        ''' When the name is not found, a Complex symbol holding the default is built and returned.
        ''' It is not added to any table, so writes to it are not seen by the expression.
        ''' </summary>
        Public Function Symbol(ByVal name As String, ByVal defaultValue As ComplexNumber) As ComplexSymbol
            Dim z As ComplexSymbol = Symbol(name)
            If z Is Nothing Then
                z = New ComplexSymbol(-1, 1, name)
                z.Data = defaultValue
            End If
            Return z
        End Function
        ''' <summary>
        ''' The default becomes the real part, and the imaginary part is set to 0.
        ''' </summary>
        Public Function Symbol(ByVal name As String, ByVal defaultValue As Double) As ComplexSymbol
            Dim z As ComplexSymbol = Symbol(name)
            If z Is Nothing Then
                z = New ComplexSymbol(-1, 1, name)
                z.Data.R = defaultValue
                z.Data.I = 0
            End If
            Return z
        End Function

        ''' <summary>
        ''' A Boolean default is stored as 1 or 0 in the real part, with imaginary 0.
        ''' </summary>
        Public Function Symbol(ByVal name As String, ByVal defaultValue As Boolean) As ComplexSymbol
            Dim z As ComplexSymbol = Symbol(name)
            If z Is Nothing Then
                z = New ComplexSymbol(-1, 1, name)
                If defaultValue Then
                    z.Data.R = 1
                Else
                    z.Data.R = 0
                End If
                z.Data.I = 0
            End If
            Return z
        End Function

        ''' <summary>
        ''' The proxies are scanned in order and the first whose ProxyName StringMatch accepts is
        ''' returned. The result is Nothing when there are no proxies or none match.
        ''' </summary>
        Public Function Proxy(ByVal name As String) As FunctionProxy
            If m_Proxies IsNot Nothing Then
                Dim i As Integer
                Dim fp As FunctionProxy
                Dim s As String
                For i = 0 To m_Proxies.Length - 1
                    fp = m_Proxies(i)
                    s = fp.ProxyName
                    If StringMatch(name, s) Then
                        Return fp
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A Complex value takes 1 slot and an object takes one slot per member; for example, an
        ''' object with 3 members gives 3. Any other type value is used as an index into m_Objects.
        ''' </summary>
        Public Function SymbolSize(ByVal type As Integer) As Integer
            If type = -1 Then Return 1
            Return m_Objects(type).MemberCount
        End Function

        Public Function SymbolTypeName(ByVal type As Integer) As String
            If type = -1 Then Return "Complex"
            Return m_Objects(type).Name
        End Function

        ''' <summary>
        ''' The checks run in order: frozen local table, global name while compiling a macro,
        ''' missing global table, and a global name using an object type at or past
        ''' m_GlobalObjectCount. The frozen test comes first, so it blocks global names too. On
        ''' failure the result is Nothing and the reason is in m_ErrorText, which the caller must
        ''' read and clear.
        ''' </summary>
        Private Function CreateSymbol(ByVal type As Integer, ByVal name As String) As ComplexSymbol
            If m_SymbolTable.Frozen Then
                m_ErrorText = "This statement is invalid in this context."
                Return Nothing
            End If
            Dim isGlobal As Boolean = IsGlobalName(name)
            If isGlobal AndAlso m_CompilingMacro Then
                m_ErrorText = "You cannot access/create global symbols within functions/methods."
                Return Nothing
            End If
            If isGlobal AndAlso m_GlobalSymbolTable Is Nothing Then
                m_ErrorText = "You cannot access/create global symbols in this context."
            ElseIf isGlobal AndAlso type >= m_GlobalObjectCount Then
                m_ErrorText = "You cannot create global symbols based on an object declared in macros: section."
            Else
                ' The storage size comes from SymbolSize, so an object symbol gets one slot per
                ' member.
                Dim sym As New ComplexSymbol(type, SymbolSize(type), name)
                If isGlobal Then
                    m_GlobalSymbolTable.Add(sym)
                Else
                    m_SymbolTable.Add(sym)
                End If
                Return sym
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Follows the same acceptance rules as CreateSymbol. The symbol is also marked as an array
        ''' with the given rank; the dimensions are not set here.
        ''' </summary>
        Private Function CreateArray(ByVal type As Integer, ByVal name As String, ByVal rank As Integer) As ComplexSymbol
            If m_SymbolTable.Frozen Then
                m_ErrorText = "This statement is invalid in this context."
                Return Nothing
            End If
            Dim isGlobal As Boolean = IsGlobalName(name)
            If isGlobal AndAlso m_CompilingMacro Then
                m_ErrorText = "You cannot access/create global symbols within functions/methods."
                Return Nothing
            End If
            If isGlobal AndAlso m_GlobalSymbolTable Is Nothing Then
                m_ErrorText = "You cannot access/create global symbols in this context."
            ElseIf isGlobal AndAlso type >= m_GlobalObjectCount Then
                m_ErrorText = "You cannot create global symbols based on an object declared in macros: section."
            Else
                Dim sym As New ComplexSymbol(type, SymbolSize(type), name)
                sym.IsArray = True
                sym.ArrayRank = rank
                If isGlobal Then
                    m_GlobalSymbolTable.Add(sym)
                Else
                    m_SymbolTable.Add(sym)
                End If
                Return sym
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Accepts "z" followed by the end or an operator, "z.r"-style parts of a Complex, "o.m"
        ''' members, and "o.m.x" parts of a member. On success pos moves past all of it. On False,
        ''' pos and the context outputs are left as they were.
        ''' </summary>
        Private Function IdentifierMatch(ByVal sym As ComplexSymbol, ByVal s As String, ByRef pos As Integer, ByRef objectReferenceContext As Integer, ByRef complexReferenceContext As ComplexExprNode.ComplexContext) As Boolean
            Dim name As String = sym.Name
            If StringMatch(s, pos, name) Then
                Dim len As Integer = name.Length
                ' Requiring a delimiter after the name keeps symbol "z" from matching the start of
                ' "zz".
                If IsIdentifierDelimiter(s, pos + len) Then
                    objectReferenceContext = -1
                    complexReferenceContext = ComplexExprNode.ComplexContext.Complex
                    pos += len
                    Return True
                End If
                Dim p As Integer = pos + len
                ' test for member name if applicable
                If StringMatch(s, p, ".") Then
                    ' A Complex scalar accepts only the two-character part suffixes, hence pos +=
                    ' len + 2.
                    If sym.Type = -1 Then
                        'test for complex type
                        If IsComplexTypeSuffix(s, p, complexReferenceContext) Then
                            objectReferenceContext = -1
                            pos += len + 2
                            Return True
                        End If
                    Else
                        ' Each member has an array of alternative names, and any of them selects
                        ' it. objectReferenceContext is set to the member's index midx whichever
                        ' name matched, and the print methods show the first name.
                        Dim obj As ComplexExprObject = m_Objects(sym.Type)
                        Dim midx, i As Integer
                        For midx = 0 To obj.MemberCount - 1
                            Dim membernames() As String = obj.Members(midx)
                            For i = 0 To membernames.Length - 1
                                Dim m As String = "." + membernames(i)
                                ' A member name must be followed by a delimiter or a part suffix,
                                ' so a member "pos" does not match inside ".position".
                                If StringMatch(s, p, m) Then
                                    Dim mlen As Integer = m.Length
                                    If IsIdentifierDelimiter(s, p + mlen) Then
                                        objectReferenceContext = midx
                                        complexReferenceContext = ComplexExprNode.ComplexContext.Complex
                                        pos += len + mlen
                                        Return True
                                    End If
                                    ' For example, "c.m.y" selects member m with context Imag, and
                                    ' pos skips the name, the member and the two-character suffix.
                                    If IsComplexTypeSuffix(s, p + mlen, complexReferenceContext) Then
                                        objectReferenceContext = midx
                                        pos += len + mlen + 2
                                        Return True
                                    End If
                                End If
                            Next
                        Next
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Recognises name[index] followed by the end, an operator, a part suffix, or a member and
        ''' optional suffix, as in "a[i+1].r". If no matching close bracket is found (-1), the
        ''' result is False.
        ''' </summary>
        Private Function ArrayIdentifierMatch(ByVal sym As ComplexSymbol, ByVal s As String, ByRef pos As Integer, ByRef arrayIndex As String, ByRef objectReferenceContext As Integer, ByRef complexReferenceContext As ComplexExprNode.ComplexContext) As Boolean
            Dim name As String = sym.Name
            If StringMatch(s, pos, name) Then
                Dim len As Integer = name.Length
                If IsOpenBracket(s, pos + len) Then
                    ' get matching close bracket
                    Dim p As Integer = pos + len
                    Dim cb As Integer = MatchingCloseBracketIndex(s, p)
                    If cb <> -1 Then
                        ' check terminating condition
                        arrayIndex = s.Substring(p + 1, cb - p - 1)
                        If IsIdentifierDelimiter(s, cb + 1) Then
                            objectReferenceContext = -1
                            complexReferenceContext = ComplexExprNode.ComplexContext.Complex
                            pos = cb + 1
                            Return True
                        End If
                        Dim q As Integer = cb + 1
                        ' test for member name if applicable
                        If StringMatch(s, q, ".") Then
                            If sym.Type = -1 Then
                                'test for complex type
                                If IsComplexTypeSuffix(s, q, complexReferenceContext) Then
                                    objectReferenceContext = -1
                                    pos = q + 2
                                    Return True
                                End If
                            Else
                                ' Member handling matches IdentifierMatch, but positions are
                                ' counted from q, just after ']', and pos is set absolutely.
                                Dim obj As ComplexExprObject = m_Objects(sym.Type)
                                Dim midx, i As Integer
                                For midx = 0 To obj.MemberCount - 1
                                    Dim membernames() As String = obj.Members(midx)
                                    For i = 0 To membernames.Length - 1
                                        Dim m As String = "." + membernames(i)
                                        If StringMatch(s, q, m) Then
                                            Dim mlen As Integer = m.Length()
                                            If IsIdentifierDelimiter(s, q + mlen) Then
                                                objectReferenceContext = midx
                                                complexReferenceContext = ComplexExprNode.ComplexContext.Complex
                                                pos = q + mlen
                                                Return True
                                            End If
                                            If IsComplexTypeSuffix(s, q + mlen, complexReferenceContext) Then
                                                objectReferenceContext = midx
                                                pos = q + mlen + 2
                                                Return True
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' '$' marks a global name. pos must be inside s, since String.Chars throws for an index
        ''' out of range.
        ''' </summary>
        Private Function IsGlobalName(ByVal s As String, ByVal pos As Integer) As Boolean
            Return s.Chars(pos) = "$"c
        End Function
        ''' <summary>
        ''' s must be non-empty, since its first character is read.
        ''' </summary>
        Private Function IsGlobalName(ByVal s As String) As Boolean
            Return s.Chars(0) = "$"c
        End Function

        ''' <summary>
        ''' .r and .x select Real, while .i, .a and .y select Imag. Each suffix must be followed by
        ''' a delimiter, and context is written only when a suffix matches.
        ''' </summary>
        Private Function IsComplexTypeSuffix(ByVal s As String, ByVal pos As Integer, ByRef context As ComplexExprNode.ComplexContext) As Boolean
            ' valid suffixes are .r, .i, .a (alpha), .x, or .y
            If IsIdentifierSuffix(s, pos, ".r") Then
                context = ComplexExprNode.ComplexContext.Real
                Return True
            ElseIf IsIdentifierSuffix(s, pos, ".i") Then
                context = ComplexExprNode.ComplexContext.Imag
                Return True
            ElseIf IsIdentifierSuffix(s, pos, ".a") Then
                context = ComplexExprNode.ComplexContext.Imag
                Return True
            ElseIf IsIdentifierSuffix(s, pos, ".x") Then
                context = ComplexExprNode.ComplexContext.Real
                Return True
            ElseIf IsIdentifierSuffix(s, pos, ".y") Then
                context = ComplexExprNode.ComplexContext.Imag
                Return True
            End If
            Return False
        End Function

        Private Function IsIdentifierSuffix(ByVal s As String, ByVal pos As Integer, ByVal suffix As String) As Boolean
            If Not StringMatch(s, pos, suffix) Then Return False
            If Not IsIdentifierDelimiter(s, pos + suffix.Length) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' A delimiter is the end of the string or the start of any binary operator descriptor.
        ''' Every other character counts as part of the identifier.
        ''' </summary>
        Private Function IsIdentifierDelimiter(ByVal s As String, ByVal pos As Integer) As Boolean
            If pos = s.Length Then Return True
            If IsOperator2(s, pos) Then Return True
            Return False
        End Function

        Private Function IsOperator2(ByVal s As String, ByVal pos As Integer) As Boolean
            Return (Operator2Index(s, pos) >= 0)
        End Function
        ''' <summary>
        ''' Tests whether some binary operator descriptor ends exactly at pos. When pos is at or
        ''' past the end of s, the result is False.
        ''' </summary>
        Private Function IsOperator2Before(ByVal s As String, ByVal pos As Integer) As Boolean
            ' presumes pos is at position after operater
            If pos < s.Length Then
                Dim ocs() As String = ComplexExprNode.Operator2TypeDescriptors()
                Dim i As Integer
                For i = 0 To ocs.Length - 1
                    Dim oc As String = ocs(i)
                    Dim start As Integer = pos - oc.Length
                    If start >= 0 Then
                        If StringMatch(s, start, oc) Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the index of the first matching descriptor, which is cast to Operator2Type
        ''' elsewhere. The descriptor table order must therefore follow the enum order.
        ''' </summary>
        Private Function Operator2Index(ByVal s As String, ByVal pos As Integer) As Integer
            ' checks for double-character operator at s(pos)
            ' returns operator index or NoMatch
            If pos < s.Length Then
                Dim ocs() As String = ComplexExprNode.Operator2TypeDescriptors()
                Dim i As Integer
                For i = 0 To ocs.Length - 1
                    Dim oc As String = ocs(i)
                    If StringMatch(s, pos, oc) Then
                        Return i
                    End If
                Next
            End If
            Return NoMatch
        End Function

        ''' <summary>
        ''' The format arguments are count consecutive entries of m_ProcessStack starting at
        ''' stackIndex. For example, stackIndex 5 and count 2 fill {0} from entry 5 and {1} from
        ''' entry 6. With count 0 the format is returned as is, so its braces are not interpreted.
        ''' </summary>
        Private Function FormatMessage(ByVal format As String, ByVal stackIndex As Integer, ByVal count As Integer) As String
            If count <> 0 Then
                Dim a(count - 1) As Object
                Dim i As Integer
                For i = 0 To count - 1
                    a(i) = m_ProcessStack(stackIndex + i)
                Next
                Return String.Format(format, a)
            Else
                Return format
            End If
        End Function

        ' debugging methods:

        Private Sub PrintSymbol(ByVal sym As ComplexSymbol)
            ' A placeholder symbol stands for one part of another symbol. PlaceholderIndex is an
            ' element index when the target is an array and a member index when it is an object.
            With sym
                If .PlaceholderTarget Is Nothing Then
                    If .Type = -1 Then
                        DebugOutput.Show(String.Format("{0} = {1}", .Name, .Data), False)
                    Else
                        Dim o As ComplexExprObject = m_Objects(sym.Type)
                        Dim i As Integer
                        DebugOutput.Show(String.Format("{0} {1}:", o.Name, .Name), False)
                        For i = 0 To o.MemberCount - 1
                            DebugOutput.Show(String.Format("  .{0} = {1}", o.Members(i)(0), .ArrayData(i)), False)
                        Next
                    End If
                Else
                    ' print only part of split array
                    Dim k As Integer = .PlaceholderIndex
                    Dim t As ComplexSymbol = .PlaceholderTarget
                    If t.IsArray Then
                        If t.Type = -1 Then
                            DebugOutput.Show(String.Format("{0}[{1}] = {2}", t.Name, k, t.ArrayData(k)), False)
                        Else
                            Dim o As ComplexExprObject = m_Objects(t.Type)
                            ' Object elements are stored back to back. With 3 members, element k =
                            ' 2 occupies slots 6 to 8.
                            Dim pos As Integer = k * o.MemberCount
                            Dim i As Integer
                            DebugOutput.Show(String.Format("{0} {1}[{2}]:", o.Name, t.Name, k), False)
                            For i = 0 To o.MemberCount - 1
                                DebugOutput.Show(String.Format("  .{0} = {1}", o.Members(i)(0), t.ArrayData(pos + i)), False)
                            Next
                        End If
                    Else ' is complex object
                        Dim o As ComplexExprObject = m_Objects(t.Type)
                        DebugOutput.Show(String.Format("{0} {1}.{2} = {3}", o.Name, t.Name, o.Members(k)(0), t.ArrayData(k)), False)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' The element count is the slot count for Complex arrays, or slots divided by Size for
        ''' object arrays; for example, 30 slots with 3 members gives 10 elements. Up to 100
        ''' elements are printed in full, otherwise the first 50, "..." and the last 50.
        ''' </summary>
        Private Sub PrintArray(ByVal sym As ComplexSymbol)
            Dim indexString As String = ""
            With sym
                Dim total As Integer
                If .Type = -1 Then
                    total = .ArrayData.Length
                Else
                    total = CInt(.ArrayData.Length / sym.Size)
                End If
                If total <= 100 Then
                    Dim i As Integer
                    For i = 0 To CInt(total - 1)
                        ' For rank 2 the flat index is split using ArrayDim2 as the row length;
                        ' with ArrayDim2 = 4, i = 9 gives "2,1". Other ranks keep the previous
                        ' indexString, which starts empty.
                        Select Case .ArrayRank
                            Case 1
                                indexString = i.ToString
                            Case 2
                                Dim n As Integer = i \ .ArrayDim2
                                Dim c As Integer = i Mod .ArrayDim2
                                indexString = n.ToString + "," + c.ToString
                        End Select
                        If .Type = -1 Then
                            DebugOutput.Show(String.Format("{0}[{1}] = {2}", .Name, indexString, .ArrayData(i)), False)
                        Else
                            Dim o As ComplexExprObject = m_Objects(sym.Type)
                            DebugOutput.Show(String.Format("{0} {1}[{2}]:", o.Name, .Name, indexString), False)
                            Dim pos As Integer = i * o.MemberCount
                            Dim mi As Integer
                            For mi = 0 To o.MemberCount - 1
                                DebugOutput.Show(String.Format("  .{0} = {1}", o.Members(mi)(0), .ArrayData(mi + pos)), False)
                            Next
                        End If
                    Next
                Else
                    Dim firstNPrints As Integer = 50
                    Dim i As Integer
                    For i = 0 To CInt(firstNPrints - 1)
                        Select Case .ArrayRank
                            Case 1
                                indexString = i.ToString
                            Case 2
                                Dim n As Integer = i \ .ArrayDim2
                                Dim c As Integer = i Mod .ArrayDim2
                                indexString = n.ToString + "," + c.ToString
                        End Select
                        If .Type = -1 Then
                            DebugOutput.Show(String.Format("{0}[{1}] = {2}", .Name, indexString, .ArrayData(i)), False)
                        Else
                            Dim o As ComplexExprObject = m_Objects(sym.Type)
                            DebugOutput.Show(String.Format("{0} {1}[{2}]:", o.Name, .Name, indexString), False)
                            Dim pos As Integer = i * o.MemberCount
                            Dim mi As Integer
                            For mi = 0 To o.MemberCount - 1
                                DebugOutput.Show(String.Format("  .{0} = {1}", o.Members(mi)(0), .ArrayData(mi + pos)), False)
                            Next
                        End If
                    Next
                    DebugOutput.Show("...", False)
                    ' These are the last 50 elements; for example, total 120 prints 70 to 119.
                    For i = CInt(total - firstNPrints) To CInt(total - 1)
                        Select Case .ArrayRank
                            Case 1
                                indexString = i.ToString
                            Case 2
                                Dim n As Integer = i \ .ArrayDim2
                                Dim c As Integer = i Mod .ArrayDim2
                                indexString = n.ToString + "," + c.ToString
                        End Select
                        If .Type = -1 Then
                            DebugOutput.Show(String.Format("{0}[{1}] = {2}", .Name, indexString, .ArrayData(i)), False)
                        Else
                            Dim o As ComplexExprObject = m_Objects(sym.Type)
                            DebugOutput.Show(String.Format("{0} {1}[{2}]:", o.Name, .Name, indexString), False)
                            Dim pos As Integer = i * o.MemberCount
                            Dim mi As Integer
                            For mi = 0 To o.MemberCount - 1
                                DebugOutput.Show(String.Format("  .{0} = {1}", o.Members(mi)(0), .ArrayData(mi + pos)), False)
                            Next
                        End If
                    Next
                End If
            End With
        End Sub

        ''' <summary>
        ''' The real parts of the first three slots are read as red, green and blue in the range 0
        ''' to 1 and scaled to bytes with alpha 255. CByte rounds half to even, so 0.5 gives 127.5,
        ''' which becomes 128.
        ''' </summary>
        Private Sub PrintColor(ByVal sym As ComplexSymbol)
            Dim r, g, b As Double
            With sym
                r = .ArrayData(0).R
                g = .ArrayData(1).R
                b = .ArrayData(2).R
            End With
            Dim c As New ImageRGB(CByte(r * 255), CByte(g * 255), CByte(b * 255), 255)
            DebugOutput.Show(c.ToHexString(False), True)
        End Sub

        Private Sub PrintSymbols(ByVal symbolTable As ComplexSymbolTable)
            ' A missing table prints nothing.
            If symbolTable Is Nothing Then Return
            Dim i As Integer
            For i = 0 To symbolTable.Count - 1
                Dim sym As ComplexSymbol = symbolTable.Symbols(i)
                If sym.PlaceholderTarget Is Nothing Then
                    ' Whole arrays are not printed here; PrintArray shows them. Only scalars,
                    ' objects and placeholders produce output.
                    If Not sym.IsArray Then
                        If sym.Type = -1 Then
                            DebugOutput.Show(String.Format("{0} = {1}", sym.Name, sym.Data), False)
                        Else
                            Dim o As ComplexExprObject = m_Objects(sym.Type)
                            Dim mi As Integer
                            DebugOutput.Show(String.Format("{0} {1}:", o.Name, sym.Name), False)
                            For mi = 0 To o.MemberCount - 1
                                DebugOutput.Show(String.Format("  .{0} = {1}", o.Members(mi)(0), sym.ArrayData(mi)), False)
                            Next
                        End If
                    End If
                Else
                    ' print only part of split array
                    Dim k As Integer = sym.PlaceholderIndex
                    Dim t As ComplexSymbol = sym.PlaceholderTarget
                    If t.IsArray Then
                        If t.Type = -1 Then
                            DebugOutput.Show(String.Format("{0}[{1}] = {2}", t.Name, k, t.ArrayData(k)), False)
                        Else
                            Dim o As ComplexExprObject = m_Objects(t.Type)
                            Dim pos As Integer = k * o.MemberCount
                            Dim mi As Integer
                            DebugOutput.Show(String.Format("{0} {1}[{2}]:", o.Name, t.Name, k), False)
                            For mi = 0 To o.MemberCount - 1
                                DebugOutput.Show(String.Format("  .{0} = {1}", o.Members(mi)(0), t.ArrayData(pos + mi)), False)
                            Next
                        End If
                    Else ' is complex object
                        Dim o As ComplexExprObject = m_Objects(t.Type)
                        DebugOutput.Show(String.Format("{0} {1}.{2} = {3}", o.Name, t.Name, o.Members(k)(0), t.ArrayData(k)), False)
                    End If
                End If
            Next
        End Sub

        Private Sub AppendToErrorText(ByVal errorText As String)
            ' Messages build up in m_ErrorText one per line.
            AppendTo(m_ErrorText, errorText)
        End Sub
        Private Sub AppendTo(ByRef s As String, ByVal text As String)
            ' An empty or Nothing target takes the text alone, so the result never starts with a
            ' line break.
            If s Is Nothing OrElse s.Length = 0 Then
                s = text
            Else
                s += vbCrLf + text
            End If
        End Sub

        ' for FunctionProxy calling:
        Partial Private Class ArgumentDescriptor
            ''' <summary>
            ''' These fields describe one expected argument of a FunctionProxy call. The constructor
            ''' passes its three values on to Reset, and ArrayRank is not among them.
            ''' </summary>
            Public ArrayCheck As ArrayCheckMap
            Public ArrayRank As Integer
            Public TypeCheck As TypeCheckMap
            Public Type As Integer
            Public Sub New(ByVal arrayCheck As ArrayCheckMap, ByVal typeCheck As TypeCheckMap, ByVal type As Integer)
                Reset(arrayCheck, typeCheck, type)
            End Sub
        End Class

    End Class
End Namespace
