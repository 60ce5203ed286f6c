' Parses the FunctionSet, Enum, Constants, OptionMap and Eval blocks of an array of instruction
' lines into spec objects. It also provides lookups over the parsed collections and the typed
' ArrayList classes that hold them. Each block-level Create method gets the whole line array and
' the indices of its header and end lines. It checks the header, walks the lines strictly between
' them, and builds the spec item by item. On failure these methods return Nothing, leave the
' message in m_ErrorText, and record the failing line in m_ErrorIndex only while that field is
' still negative, so an index already recorded is kept. The collection classes copy by cloning
' each element and compare element by element in order.
Imports System.Collections
Imports MiveNex.Utilities
Imports Geometry
Imports ImageTools
Imports LSystemTools
Imports System.Reflection
Imports System.IO


Namespace MiveNex.FractalTools
Partial Public Class ProcessingInstructionsProperties
    Implements ICloneable

    ''' <summary>
    ''' Builds a FunctionSet from the header line at indexFunctionSet and the item lines before
    ''' indexEndFunctionSet. Returns Nothing on a bad name or an empty block, with m_ErrorIndex
    ''' pointing at the header line.
    ''' </summary>
    Private Function CreateFunctionSet(ByVal block As String(), _
                                       ByVal indexFunctionSet As Integer, _
                                       ByVal indexEndFunctionSet As Integer _
                                      ) As FunctionSet

        Dim newFunctionSet As FunctionSet
        Dim functionSetName As String
        'Expected:FunctionSet <FunctionSetName>
        Dim s As String = block(indexFunctionSet)
        ' The name starts after the first 12 characters and the final character of the line is
        ' dropped, so the header must be at least 13 characters long; e.g. a 20-character line
        ' yields characters 12 through 18 before trimming.
        Dim k As Integer = 12
        Dim m As Integer = s.Length - 13
        functionSetName = s.Substring(k, m).Trim()

        ' i never moves, so any failure in this method reports the header line.
        Dim i As Integer = indexFunctionSet
        ' The Do is a breakable block, not a loop: success returns from inside it, and every Exit
        ' Do falls through to the shared error handling below.
        Do
            If (functionSetName.Length = 0) Then
                m_ErrorText = "FunctionSet name missing."
                Exit Do
            ElseIf (Not CompilerTools.IsValidIdentifierName(functionSetName)) Then
                m_ErrorText = String.Format("Badly formed FunctionSet name ('{0}' is not a valid identifier).", functionSetName)
                Exit Do
            ElseIf (CompilerTools.IsKeyword(functionSetName)) Then
                m_ErrorText = String.Format("Badly formed FunctionSet name ('{0}' is a keyword).", functionSetName)
                Exit Do
            End If

            ' Counts the lines strictly between header and end; header and end lines next to each
            ' other give 0 and are rejected.
            Dim numEntries As Integer = indexEndFunctionSet - indexFunctionSet - 1
            If (numEntries <= 0) Then
                m_ErrorText = "Empty FunctionSet block."
                Exit Do
            End If

            'Create functionSet
            newFunctionSet = New FunctionSet(functionSetName)

            'Add FunctionSet items
            Dim j As Integer = indexFunctionSet + 1
            ' Stops before the end line, which is never read here.
            Do While (j <= indexEndFunctionSet - 1)

                Dim entry As String = block(j).Trim()
                ' Whitespace-only lines are skipped without adding anything.
                If (entry.Length = 0) Then
                    j += 1
                    Continue Do
                End If

                'FunctionSetItems may be on same line separated by spaces
                Dim v() As String = Split(block(j), " ")
                Dim v0 As Integer = 0
                Dim v1 As Integer = v.Length - 1
                Dim k0 As Integer
                For k0 = v0 To v1
                    entry = v(k0).Trim()
                    If (entry.Length = 0) Then
                        Continue For
                    End If

                    'One FunctionSetItem
                    newFunctionSet.Add(entry)
                Next
                j = j + 1
            Loop
            Return newFunctionSet
        Loop

        ' The block name is prefixed only when it was parsed, so an error for a missing name reads
        ' without a label.
        If (functionSetName.Length <> 0) Then
            m_ErrorText = String.Format("FunctionSet '{0}': {1}", functionSetName, m_ErrorText)
        End If
        ' Keeps an error index already recorded by an earlier failure.
        If (m_ErrorIndex < 0) Then
            m_ErrorIndex = i
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an EnumSpec from the header at indexEnum and one item line per enum item. Every line
    ''' between header and end goes through CreateEnumSpecItem, so a blank line fails the block
    ''' because it has no comma.
    ''' </summary>
    Private Function CreateEnumSpec(ByVal block As String(), _
                                    ByVal indexEnum As Integer, _
                                    ByVal indexEndEnum As Integer _
                                   ) As EnumSpec

        Dim enumName As String
        'Expected:Enum <EnumName>
        Dim s As String = block(indexEnum)
        ' Skips the first 5 characters and drops the last one, so the header must be at least 6
        ' characters long.
        Dim j As Integer = 5
        Dim k As Integer = s.Length - 6
        enumName = s.Substring(j, k).Trim()

        ' n starts on the header line, so header failures report it; once item parsing starts it
        ' tracks the line being parsed.
        Dim n As Integer = indexEnum
        Do
            If (enumName.Length = 0) Then
                m_ErrorText = "Enum name missing."
                Exit Do
            ElseIf (Not CompilerTools.IsValidIdentifierName(enumName)) Then
                m_ErrorText = String.Format("Badly formed Enum name ('{0}' is not a valid identifier).", enumName)
                Exit Do
            ElseIf (CompilerTools.IsKeyword(enumName)) Then
                m_ErrorText = String.Format("Badly formed Enum name ('{0}' is a keyword).", enumName)
                Exit Do
            End If

            Dim numEntries As Integer = indexEndEnum - indexEnum - 1
            If (numEntries <= 0) Then
                m_ErrorText = "Empty Enum block."
                Exit Do
            End If

            'Create ENumSpec
            Dim newEnumSpec As New EnumSpec(enumName)

            'Parse Enum items
            n = indexEnum + 1
            Do While (n <= indexEndEnum - 1)

                Dim errorText As String = ""
                ' Item errors come back through errorText and are wrapped here, then wrapped again
                ' with the enum name at FAIL.
                Dim item As EnumSpecItem = CreateEnumSpecItem(block(n), errorText)
                If (item Is Nothing) Then
                    m_ErrorText = String.Format("Badly formed Enum item ({0}).", errorText)
                    ' GoTo rather than Exit Do, because Exit Do here would only leave the item
                    ' loop and return the partly filled spec.
                    GoTo FAIL
                End If

                'Empty strings are legal
                newEnumSpec.Add(item)

                n = n + 1
            Loop

            Return newEnumSpec
        Loop

FAIL:
        If (enumName.Length <> 0) Then
            m_ErrorText = String.Format("Enum '{0}': {1}", enumName, m_ErrorText)
        End If
        If (m_ErrorIndex < 0) Then
            m_ErrorIndex = n
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Parses one enum item in one of two shapes: Name, "Label" or Name, "Label", Expression. For
    ''' anything else it returns Nothing with a reason in errorText.
    ''' </summary>
    Private Function CreateEnumSpecItem(ByVal s As String, ByRef errorText As String) As EnumSpecItem
        'Expecting: a>, "b", <r>, i>, q>, ...

        Dim p As Integer = s.IndexOf(","c)
        ' p > 0 also rejects a line that starts with a comma, since the name before it would be
        ' empty.
        If (p > 0) Then
            Dim itemName As String = s.Substring(0, p).Trim()
            Dim theRest As String = s.Substring(p + 1).Trim()

            If (Not CompilerTools.IsValidIdentifierName(itemName)) Then
                errorText = String.Format("'{0}' is not a valid identifier", itemName)
                Return Nothing
            End If
            If (CompilerTools.IsKeyword(itemName)) Then
                errorText = String.Format("'{0}' is a keyword", itemName)
                Return Nothing
            End If

            ' A rest that both starts and ends with a quote is taken whole as the label, with no
            ' expression.
            If (theRest.Length >= 2 AndAlso theRest(0) = """"c) Then
                If (theRest(theRest.Length - 1) = """"c) Then
                    'Case: a> "b"
                    Dim itemLabel As String = CommonTools.RemoveQuotes(theRest).Trim()
                    If (itemLabel.Length = 0) Then
                        errorText = "empty ItemLabel"
                        Return Nothing
                    End If

                    Dim item As New EnumSpecItem(itemName, itemLabel)
                    Return item
                Else
                    'Case: a> "b>, <r>, i>, q>"
                    Dim k As Integer
                    ' Scans for the first quote after the opening one, and the character right
                    ' after it must be a comma; otherwise the loop stops and the generic format
                    ' error is returned. Example: for the rest "Crimson", 1+2i the closing quote
                    ' is at 8 and the comma at 9, giving label Crimson and expression 1+2i.
                    For k = 1 To theRest.Length - 1
                        If (theRest(k) = """"c) Then
                            'Got (end) quote => itemLabel
                            p = k + 1
                            If (theRest(p) <> ","c) Then
                                'Expecting a comma after closing quote (otherwise don't know ItemLabel is over).
                                'Whatever we have from here on should be 'expression'
                                Exit For
                            End If

                            Dim itemLabel As String = CommonTools.RemoveQuotes(theRest.Substring(0, p)).Trim()
                            Dim expr As String = theRest.Substring(p + 1).Trim()
                            Dim c As ComplexNumber = ComplexConstants.ComplexZero
                            If (itemLabel.Length = 0) Then
                                errorText = "empty ItemLabel"
                                Return Nothing
                            End If
                            If (expr.Length = 0) Then
                                errorText = "empty Expression"
                                Return Nothing
                            End If
                            ' The expression is first tried as a plain complex literal and only
                            ' then evaluated through m_ComplexExpr; either way c receives the
                            ' value stored with the item.
                            If (Not CompilerTools.ParseComplexNumber(expr, c) AndAlso Not m_ComplexExpr.Evaluate(expr, c)) Then
                                errorText = String.Format("invalid Expression '{0}'", expr)
                                Return Nothing
                            End If

                            'Got itemLabel and expr
                            Return New EnumSpecItem(itemName, itemLabel, expr, c)
                        End If
                    Next
                End If
            End If
        End If

        ' Reached for a missing or leading comma, a rest shorter than two characters or without an
        ' opening quote, a label with no closing quote, or a closing quote not followed by a
        ' comma.
        errorText = "expecting: <ItemName>, ""<ItemLabel>"" [, <Expression> ]"
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a ConstSpec from the header at indexConst and one Name=Expression line per constant.
    ''' Unlike the other blocks, the name is optional.
    ''' </summary>
    Private Function CreateConstSpec(ByVal block As String(), _
                                        ByVal indexConst As Integer, _
                                        ByVal indexEndConst As Integer _
                                       ) As ConstSpec

        Dim ConstName As String
        'Expected:Const <ConstName>
        Dim s As String = block(indexConst)
        ' Skips the first 10 characters and drops the last one; a header of 11 characters or fewer
        ' leaves k at 0 or below and the block unnamed.
        Dim j As Integer = 10
        Dim k As Integer = s.Length - 11
        ' Header-name failures jump to FAIL with n still on the header line.
        Dim n As Integer = indexConst
        ConstName = ""
        If (k > 0) Then
            ConstName = s.Substring(j, k).Trim()

            If Not (CompilerTools.IsValidIdentifierName(ConstName)) Then
                m_ErrorText = String.Format("Badly formed Constants name ('{0}' is not a valid identifier).", ConstName)
                GoTo FAIL
            ElseIf (CompilerTools.IsKeyword(ConstName)) Then
                m_ErrorText = String.Format("Badly formed Constants name ('{0}' is a keyword).", ConstName)
                GoTo FAIL
            End If
        End If

        Do
            Dim numEntries As Integer = indexEndConst - indexConst - 1
            If (numEntries <= 0) Then
                m_ErrorText = "Empty Constants block."
                Exit Do
            End If

            'Create ConstSpec
            Dim newConstSpec As New ConstSpec(ConstName)

            'Parse Constants items
            n = indexConst + 1
            ' Every line between header and end must contain an equals sign, so a blank line fails
            ' the block.
            Do While (n <= indexEndConst - 1)

                Dim errorText As String = ""
                Dim item As ConstSpecItem = CreateConstSpecItem(block(n), errorText)
                If (item Is Nothing) Then
                    m_ErrorText = String.Format("Badly formed Constant ({0}).", errorText)
                    ' GoTo rather than Exit Do, because Exit Do here would only leave the item
                    ' loop and return the partly filled spec.
                    GoTo FAIL
                End If

                'Empty strings are legal
                newConstSpec.Add(item)

                n = n + 1
            Loop

            Return newConstSpec
        Loop

FAIL:
        ' An unnamed block gets no prefix in its error text.
        If (ConstName.Length <> 0) Then
            m_ErrorText = String.Format("Constants '{0}': {1}", ConstName, m_ErrorText)
        End If
        If (m_ErrorIndex < 0) Then
            m_ErrorIndex = n
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Splits at the first equals sign, so later ones stay in the expression; e.g. "a = b = c"
    ''' gives name a and expression "b = c". The expression is not checked here and may be empty.
    ''' </summary>
    Private Function CreateConstSpecItem(ByVal s As String, ByRef errorText As String) As ConstSpecItem
        'Expecting: a=expr

        Dim p As Integer = s.IndexOf("="c)
        If (p >= 0) Then
            Dim itemName As String = s.Substring(0, p).Trim()
            Dim itemExpr As String = s.Substring(p + 1).Trim()

            If Not (CompilerTools.IsValidIdentifierName(itemName)) Then
                errorText = "invalid identifier"
                Return Nothing
            ElseIf (CompilerTools.IsKeyword(itemName)) Then
                errorText = String.Format("'{0}' is a keyword", itemName)
                Return Nothing
            End If

            Return New ConstSpecItem(itemName, itemExpr)
        Else
            ' Any line without an equals sign, including a blank one, ends here.
            errorText = "missing label"
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds an OptionMap whose name and comma-separated option list were already taken from the
    ''' header by the caller. Each body line becomes an OptionMapItem carrying one value per option.
    ''' </summary>
    Private Function CreateOptionMap(ByVal block As String(), _
                                     ByVal indexOptionMap As Integer, _
                                     ByVal indexEndOptionMap As Integer, _
                                     ByVal optionMapName As String, _
                                     ByVal optionMapOpts As String _
                                    ) As OptionMap

        ' q first marks the header, is then reused as the option index, and finally tracks the
        ' item line. It is put back on the header before the option-name jump to FAIL.
        Dim q As Integer = indexOptionMap
        optionMapName = optionMapName.Trim()
        optionMapOpts = optionMapOpts.Trim()

        Do
            If (optionMapName.Length = 0) Then
                m_ErrorText = "OptionMap name missing."
                Exit Do
            ElseIf (optionMapOpts.Length = 0) Then
                m_ErrorText = "Missing Option list."
                Exit Do
            ElseIf (Not CompilerTools.IsValidIdentifierName(optionMapName)) Then
                m_ErrorText = String.Format("Badly formed OptionMap name ('{0}' is not a valid identifier).", optionMapName)
                Exit Do
            ElseIf (CompilerTools.IsKeyword(optionMapName)) Then
                m_ErrorText = String.Format("Badly formed OptionMap name ('{0}' is a keyword).", optionMapName)
                Exit Do
            End If

            Dim numEntries As Integer = indexEndOptionMap - indexOptionMap - 1
            If (numEntries <= 0) Then
                m_ErrorText = "Empty OptionMap block."
                Exit Do
            End If

            ' Options are split on commas without trimming, so each piece is validated exactly as
            ' written.
            Dim options() As String = Split(optionMapOpts, ",")
            For q = 0 To options.GetUpperBound(0)
                If (Not CompilerTools.IsValidIdentifierName(options(q))) Then
                    m_ErrorText = String.Format("Badly formed OptionMap Option name ('{0}' is not a valid identifier).", options(q))
                    ' Puts the error index back on the header, since q was just used as an option
                    ' index.
                    q = indexOptionMap
                    GoTo FAIL
                End If
            Next

            'Create OptionMap with array of valid option string values
            Dim newOptionMap As OptionMap = New OptionMap(optionMapName, options)

            'Parse OptionMap items
            q = indexOptionMap + 1
            Do While (q <= indexEndOptionMap - 1)

                ' CreateOptionMapItem writes its own m_ErrorText, so this only jumps to FAIL,
                ' keeping q on the failing line.
                Dim itemOptionMap As OptionMapItem = CreateOptionMapItem(block(q), newOptionMap.OptionCount)
                If (itemOptionMap Is Nothing) Then
                    GoTo FAIL
                End If

                'Empty strings are legal
                newOptionMap.Add(itemOptionMap)

                q = q + 1
            Loop

            Return newOptionMap
        Loop

FAIL:
        If (optionMapName.Length <> 0) Then
            m_ErrorText = String.Format("OptionMap '{0}': {1}", optionMapName, m_ErrorText)
        End If
        If (m_ErrorIndex < 0) Then
            m_ErrorIndex = q
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Parses one OptionMap line through CompilerTools.IsOptionMapItem, which fills the three ByRef
    ''' strings with name, label and option values. On any failure it sets m_ErrorText directly and
    ''' returns Nothing.
    ''' </summary>
    Private Function CreateOptionMapItem(ByVal s As String, ByVal optionCount As Integer) As OptionMapItem
        'Expecting: a>, "b", <r>, i>, q>, ...
        Dim itemName As String = ""
        Dim label As String = ""
        Dim opts As String = ""
        If (CompilerTools.IsOptionMapItem(s, itemName, label, opts)) Then
            If (Not CompilerTools.IsValidIdentifierName(itemName)) Then
                m_ErrorText = String.Format("Badly formed OptionMap item name ('{0}' is not a valid identifier).", itemName)
                Return Nothing
            ElseIf (CompilerTools.IsKeyword(itemName)) Then
                m_ErrorText = String.Format("Badly formed OptionMap item name ('{0}' is a keyword).", itemName)
                Return Nothing
            ElseIf (label.Length = 0) Then
                m_ErrorText = String.Format("Badly formed OptionMap item '{0}' (empty ItemLabel).", itemName)
                Return Nothing
            End If

            ' The value count must equal the map's OptionCount; e.g. if OptionCount is 3, values
            ' "1,2" split into 2 pieces and are rejected, while "1,,2" gives 3 pieces and passes.
            Dim v() As String = Split(opts, ",")
            If (v.Length <> optionCount) Then
                m_ErrorText = String.Format("Badly formed OptionMap item '{0}' (Wrong number of Option values).", itemName)
                Return Nothing
            End If
            Return New OptionMapItem(itemName, label, v)
        Else
            m_ErrorText = "Badly formed OptionMap item (expecting: <ItemName>, <ItemLabel>, <OptValue>, <OptValue>, ...)."
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds an EvalSpec from a bracketed identifier list and the body lines between indexEval and
    ''' indexEndEval, which are joined into a single expression.
    ''' </summary>
    Private Function CreateEvalSpec(ByVal block As String(), _
                                    ByVal indexEval As Integer, _
                                    ByVal indexEndEval As Integer, _
                                    ByVal evalArgs As String _
                                   ) As EvalSpec

        Dim i As Integer = indexEval
        Dim k As Integer = 0
        ' Drops the first and last characters, so evalArgs must be at least two characters long;
        ' e.g. "[x,y]" becomes "x,y".
        evalArgs = evalArgs.Substring(1, evalArgs.Length - 2) 'Remove '[' ']'

        Do
            If (evalArgs.Length = 0) Then
                m_ErrorText = "Missing Identifier list."
                Exit Do
            End If

            Dim numEntries As Integer = indexEndEval - indexEval - 1
            If (numEntries <= 0) Then
                m_ErrorText = "Empty Eval block."
                Exit Do
            End If

            'Join block
            Dim v(numEntries - 1) As String
            ' Copies the body lines in order into v, whose size numEntries matches the line count
            ' exactly.
            For i = indexEval + 1 To indexEndEval - 1
                v(k) = block(i)
                k = k + 1
            Next
            ' Joins lines with colons; e.g. "a=1" and "b=a*2" become "a=1:b=a*2".
            Dim expression As String = Join(v, ":")

            'Create EvalSpec
            Dim spec As EvalSpec = New EvalSpec(expression)

            'Parse EvalSpecIdentifiers
            Dim a() As String = Split(evalArgs, ",")
            ' Identifiers are split on commas without trimming and, unlike the other blocks, are
            ' not checked against keywords.
            For i = 0 To a.GetUpperBound(0)
                If Not (CompilerTools.IsValidIdentifierName(a(i))) Then
                    m_ErrorText = String.Format("Badly formed Eval identifier ('{0}').", a(i))
                    ' Resets the error index to the header because i was reused as the identifier
                    ' index.
                    i = indexEval
                    GoTo FAIL
                End If
                Dim item As EvalSpecIdentifier = New EvalSpecIdentifier(a(i))
                spec.Add(item)
            Next

            Return spec
        Loop

FAIL:
        ' No name prefix is added here, since an Eval block has no name.
        If (m_ErrorIndex < 0) Then
            m_ErrorIndex = i
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first PageSpec whose Name matches by CommonTools.StringMatch, or Nothing. The
    ''' scan is linear, so with duplicate names the earlier entry wins; the other name lookups below
    ''' follow the same first-match rule.
    ''' </summary>
    Public Function LookupPageSpec(ByVal name As String) As PageSpec
        Dim i As Integer
        For i = 0 To PageSpecs.Count - 1
            Dim spec As PageSpec = PageSpecs(i)
            If CommonTools.StringMatch(spec.Name, name) Then
                Return spec
            End If
        Next
        Return Nothing
    End Function

    Public Function LookupFunctionSet(ByVal name As String) As FunctionSet
        Dim i As Integer
        Dim spec As FunctionSet
        For i = 0 To FunctionSets.Count - 1
            spec = FunctionSets(i)
            If CommonTools.StringMatch(spec.Name, name) Then
                Return spec
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the position of the first item matching functionName, or -1; items are bare function
    ''' names.
    ''' </summary>
    Private Function LookupFunctionSetItemIndex(ByVal spec As FunctionSet, ByVal functionName As String) As Integer
        Dim j As Integer
        For j = 0 To spec.Count - 1
            If (CommonTools.StringMatch(spec(j), functionName)) Then
                'Got item with same function name
                Return j
            End If
        Next
        Return -1
    End Function

    Public Function LookupEnumSpec(ByVal name As String) As EnumSpec
        Dim i As Integer
        Dim spec As EnumSpec
        For i = 0 To EnumSpecs.Count - 1
            spec = EnumSpecs(i)
            If (CommonTools.StringMatch(spec.Name, name)) Then
                Return spec
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Items are matched by their qualified name, so itemName must include the enum name; e.g. enum
    ''' Color with item Red matches "Color.Red", not "Red".
    ''' </summary>
    Private Function LookupEnumSpecItemIndex(ByVal spec As EnumSpec, ByVal itemName As String) As Integer
        Dim j As Integer
        For j = 0 To spec.Count - 1
            If (CommonTools.StringMatch(spec.Name + "." + spec(j).Name, itemName)) Then
                'Got item with same name
                Return j
            End If
        Next
        Return -1
    End Function

    Public Function LookupOptionMap(ByVal name As String) As OptionMap
        Dim i As Integer
        Dim spec As OptionMap
        For i = 0 To OptionMaps.Count - 1
            spec = OptionMaps(i)
            If (CommonTools.StringMatch(spec.Name, name)) Then
                Return spec
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same qualified matching as enum items: map name, a dot, then the item name.
    ''' </summary>
    Private Function LookupOptionMapItemIndex(ByVal map As OptionMap, ByVal itemName As String) As Integer
        Dim j As Integer
        For j = 0 To map.Count - 1
            If (CommonTools.StringMatch(map.Name + "." + map(j).Name, itemName)) Then
                'Got item with same name
                Return j
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' An empty name returns Nothing at once without scanning.
    ''' </summary>
    Public Function LookupOptionSpec(ByVal name As String) As OptionSpec
        If (name.Length = 0) Then
            Return Nothing
        End If

        Dim i As Integer
        For i = 0 To OptionSpecs.Count - 1
            Dim spec As OptionSpec = OptionSpecs(i)
            If CommonTools.StringMatch(spec.Name, name) Then
                Return spec
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Index counterpart of LookupOptionSpec, returning -1 for an empty or unmatched name.
    ''' </summary>
    Public Function LookupOptionSpecIndex(ByVal name As String) As Integer
        If (name.Length = 0) Then
            Return -1
        End If

        Dim i As Integer
        For i = 0 To OptionSpecs.Count - 1
            Dim spec As OptionSpec = OptionSpecs(i)
            If CommonTools.StringMatch(spec.Name, name) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' An empty name returns Nothing at once without scanning.
    ''' </summary>
    Public Function LookupDataFileSpec(ByVal name As String) As DataFileSpec
        If (name.Length = 0) Then
            Return Nothing
        End If

        Dim i As Integer
        For i = 0 To DataFileSpecs.Count - 1
            Dim spec As DataFileSpec = DataFileSpecs(i)
            If CommonTools.StringMatch(spec.Name, name) Then
                Return spec
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Index counterpart of LookupDataFileSpec, returning -1 for an empty or unmatched name.
    ''' </summary>
    Public Function LookupDataFileSpecIndex(ByVal name As String) As Integer
        If (name.Length = 0) Then
            Return -1
        End If

        Dim i As Integer
        For i = 0 To DataFileSpecs.Count - 1
            Dim spec As DataFileSpec = DataFileSpecs(i)
            If CommonTools.StringMatch(spec.Name, name) Then
                Return i
            End If
        Next
        Return -1
    End Function


    ''' <summary>
    ''' Scans a list of ComplexExpr.ComplexSymbol entries for the first whose Name matches. Every
    ''' entry must be of that type, or the CType cast throws.
    ''' </summary>
    Private Function LookupLiteral(ByVal name As String, _
                                   ByVal literals As ArrayList _
                                  ) As ComplexExpr.ComplexSymbol

        Dim j As Integer
        For j = 0 To literals.Count - 1
            Dim literal As ComplexExpr.ComplexSymbol = CType(literals(j), ComplexExpr.ComplexSymbol)
            If Not CommonTools.StringMatch(name, literal.Name) Then
                Continue For
            End If

            'Got literal with same name
            Return literal
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Real-valued overload that wraps value as a complex number with zero imaginary part; e.g. 2.5
    ''' becomes 2.5 + 0i.
    ''' </summary>
    Private Function AddLiteral(ByVal name As String, _
                                ByVal value As Double, _
                                ByVal literals As ArrayList _
                               ) As Boolean

        Return AddLiteral(name, New ComplexNumber(value, 0.0), literals)
    End Function

    ''' <summary>
    ''' Adds a literal only when none of that name is present, returning False for a duplicate so
    ''' the first value stays.
    ''' </summary>
    Private Function AddLiteral(ByVal name As String, _
                                ByVal value As ComplexNumber, _
                                ByVal literals As ArrayList _
                               ) As Boolean

        'Look for a literal with the same name
        Dim lookup As ComplexExpr.ComplexSymbol = LookupLiteral(name, literals)
        If (lookup IsNot Nothing) Then
            'Already present
            Return False
        End If

        literals.Add(ComplexExpr.CreateLiteral(name, value))
        Return True
    End Function

    ''' <summary>
    ''' Finds the first proxy in the list whose ProxyName matches, or Nothing.
    ''' </summary>
    Private Function LookupFunctionProxy(ByVal proxyName As String, _
                                         ByVal proxies As ArrayList _
                                        ) As ComplexExpr.FunctionProxy

        Dim j As Integer
        For j = 0 To proxies.Count - 1
            Dim proxy As ComplexExpr.FunctionProxy = CType(proxies(j), ComplexExpr.FunctionProxy)
            If Not CommonTools.StringMatch(proxyName, proxy.ProxyName) Then
                Continue For
            End If

            'Got proxy with same name
            Return proxy
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike AddLiteral, this makes no duplicate check. False means FunctionProxy.Create returned
    ''' Nothing and nothing was added.
    ''' </summary>
    Private Function AddFunctionProxy(ByVal proxyName As String, _
                                      ByVal functionName As String, _
                                      ByVal proxies As ArrayList _
                                     ) As Boolean

        Dim proxy As ComplexExpr.FunctionProxy
        proxy = ComplexExpr.FunctionProxy.Create(proxyName, functionName)
        If (proxy IsNot Nothing) Then
            proxies.Add(proxy)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Adds a line to m_ErrorText so that several messages can accumulate.
    ''' </summary>
    Private Sub AppendToErrorText(ByVal errorText As String)
        AppendTo(m_ErrorText, errorText)
    End Sub

    ''' <summary>
    ''' Puts a CRLF only between texts, so an empty or Nothing start simply takes text; e.g. "A"
    ''' then "B" gives "A", CRLF, "B" with no leading break.
    ''' </summary>
    Private Sub AppendTo(ByRef s As String, ByVal text As String)
        If (s Is Nothing OrElse s.Length = 0) Then
            s = text
            Return
        End If
        s = String.Concat(s, vbCrLf, text)
    End Sub

    ''' <summary>
    ''' The Static array is created once and the same instance is returned on every call, so a
    ''' caller changing its entries would change every later lookup.
    ''' </summary>
    Public Shared Function ComparisonOperatorDescriptors() As String()
        'Values must match ComparisonOperator enum in same order
        'Use this method for user laguage look'n'look
        Static s As String() = {"=", "<>", "<=", "<", ">=", ">"}
        Return s
    End Function

    Public Shared Function LookupComparisonOperator(ByVal name As String) As ComparisonOperator
        Dim relops As String() = ComparisonOperatorDescriptors()
        Dim j As Integer
        For j = 0 To relops.Length - 1
            ' Compares whole strings, so "<" never matches "<=". The index j is cast straight to
            ' the enum; e.g. ">=" at index 4 gives the fifth ComparisonOperator value.
            If name = relops(j) Then
                Return CType(j, ComparisonOperator)
            End If
        Next
        ' Unknown text falls back to EqualTo rather than failing, so an unrecognized operator
        ' behaves like "=".
        Return ComparisonOperator.EqualTo
    End Function

    ''' <summary>
    ''' Typed list of OptionSet entries over ArrayList. The Default Item property casts on read,
    ''' while the inherited Add still accepts any object.
    ''' </summary>
    Public Class OptionSetArray
        Inherits ArrayList

        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        Public Sub New()
            ' Starts with capacity 16; the list still grows past it.
            MyBase.New(16)
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As OptionSet
            Get
                Return CType(MyBase.Item(index), OptionSet)
            End Get

            Set(ByVal value As OptionSet)
                MyBase.Item(index) = value
            End Set
        End Property

        ''' <summary>
        ''' Two arrays are equal when they have the same count and each pair at the same position is
        ''' equal, so order matters.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As OptionSetArray) As Boolean

            If (Me.Count <> target.Count) Then
                Return False
            End If

            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Not (Me(i).Equals(target(i))) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Returns True on the first name match. When nothing matches, the function ends without
        ''' Return and yields False, the Boolean default.
        ''' </summary>
        Public Function Exists(ByVal name As String) As Boolean
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If (CommonTools.StringMatch(name, Me(i).Name)) Then
                    Return True
                End If
            Next
        End Function

        ''' <summary>
        ''' Clears first, raises capacity once to avoid repeated reallocation, then adds a clone of
        ''' each OptionSet.
        ''' </summary>
        Public Overloads Sub Copy(ByVal source As OptionSetArray)
            Me.Clear()

            If (Me.Capacity < source.Count) Then
                Me.Capacity = source.Count
            End If

            Dim i As Integer
            For i = 0 To source.Count - 1
                Me.Add(source(i).Clone())
            Next
        End Sub

        ''' <summary>
        ''' Shadows, not Overrides, so a call through an ArrayList reference gets ArrayList's
        ''' shallow Clone instead of this element-wise copy.
        ''' </summary>
        Public Shadows Function Clone() As OptionSetArray
            Dim target As OptionSetArray = New OptionSetArray(Me.Count)
            target.Copy(Me)
            Return target
        End Function
    End Class

    ''' <summary>
    ''' Named list of strings; Name takes part in Equals and is carried over by Copy.
    ''' </summary>
    Public Class OptionSet
        Inherits ArrayList

        Public Name As String

        ''' <summary>
        ''' This constructor leaves Name as Nothing; Clone relies on Copy to set it.
        ''' </summary>
        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(64)
            Me.Name = name
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As String

            Get
                Return CType(MyBase.Item(index), String)
            End Get

            Set(ByVal value As String)
                MyBase.Item(index) = value
            End Set
        End Property

        Public Overloads Function Equals(ByVal target As OptionSet) As Boolean

            ' Names are compared first, so two sets with different names are unequal even with
            ' identical entries.
            If (Me.Name <> target.Name) Then
                Return False
            End If
            If (Me.Count <> target.Count) Then
                Return False
            End If

            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Not (Me(i).Equals(target(i))) Then
                    Return False
                End If
            Next
            Return True
        End Function

        Public Overloads Sub Copy(ByVal source As OptionSet)
            Me.Name = source.Name
            Me.Clear()

            If (Me.Capacity < source.Count) Then
                Me.Capacity = source.Count
            End If

            Dim i As Integer
            For i = 0 To source.Count - 1
                ' Entries are strings, and String.Clone returns the same instance, which is fine
                ' because strings are immutable.
                Me.Add(source(i).Clone())
            Next
        End Sub

        Public Shadows Function Clone() As OptionSet
            Dim target As OptionSet = New OptionSet(Me.Count)
            target.Copy(Me)
            Return target
        End Function
    End Class

    ''' <summary>
    ''' Same typed-list pattern as OptionSetArray, holding FunctionSet entries.
    ''' </summary>
    Public Class FunctionSetArray
        Inherits ArrayList

        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        Public Sub New()
            MyBase.New(16)
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As FunctionSet
            Get
                Return CType(MyBase.Item(index), FunctionSet)
            End Get

            Set(ByVal value As FunctionSet)
                MyBase.Item(index) = value
            End Set
        End Property

        Public Overloads Function Equals(ByVal target As FunctionSetArray) As Boolean

            If (Me.Count <> target.Count) Then
                Return False
            End If

            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Not (Me(i).Equals(target(i))) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' As in OptionSetArray.Exists, no match falls off the end and returns the default False.
        ''' </summary>
        Public Function Exists(ByVal name As String) As Boolean
            Dim i As Integer
            For i = 0 To Me.Count - 1
                If (CommonTools.StringMatch(name, Me(i).Name)) Then
                    Return True
                End If
            Next
        End Function

        Public Overloads Sub Copy(ByVal source As FunctionSetArray)
            Me.Clear()

            If (Me.Capacity < source.Count) Then
                Me.Capacity = source.Count
            End If

            Dim i As Integer
            For i = 0 To source.Count - 1
                Me.Add(source(i).Clone())
            Next
        End Sub

        Public Shadows Function Clone() As FunctionSetArray
            Dim target As FunctionSetArray = New FunctionSetArray(Me.Count)
            target.Copy(Me)
            Return target
        End Function
    End Class

    ''' <summary>
    ''' Named list of function-name strings filled by CreateFunctionSet and searched by position in
    ''' LookupFunctionSetItemIndex.
    ''' </summary>
    Public Class FunctionSet
        Inherits ArrayList

        Public Name As String

        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(64)
            Me.Name = name
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As String
            Get
                Return CType(MyBase.Item(index), String)
            End Get
            Set(ByVal value As String)
                MyBase.Item(index) = value
            End Set
        End Property

        Public Overloads Function Equals(ByVal target As FunctionSet) As Boolean

            If (Me.Name <> target.Name) Then
                Return False
            End If
            If (Me.Count <> target.Count) Then
                Return False
            End If

            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Not (Me(i).Equals(target(i))) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Name is copied before the entries are cleared and re-added.
        ''' </summary>
        Public Overloads Sub Copy(ByVal source As FunctionSet)
            Me.Name = source.Name
            Me.Clear()

            If (Me.Capacity < source.Count) Then
                Me.Capacity = source.Count
            End If

            Dim i As Integer
            For i = 0 To source.Count - 1
                Me.Add(source(i).Clone())
            Next
        End Sub

        Public Shadows Function Clone() As FunctionSet
            Dim target As FunctionSet = New FunctionSet(Me.Count)
            target.Copy(Me)
            Return target
        End Function
    End Class

    ''' <summary>
    ''' Typed list of ConstSpec entries, with the same count-then-position Equals and
    ''' element-cloning Copy as the other arrays.
    ''' </summary>
    Public Class ConstSpecArray
        Inherits ArrayList

        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        Public Sub New()
            MyBase.New(16)
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As ConstSpec
            Get
                Return CType(MyBase.Item(index), ConstSpec)
            End Get

            Set(ByVal value As ConstSpec)
                MyBase.Item(index) = value
            End Set
        End Property

        Public Overloads Function Equals(ByVal target As ConstSpecArray) As Boolean

            If (Me.Count <> target.Count) Then
                Return False
            End If

            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Not (Me(i).Equals(target(i))) Then
                    Return False
                End If
            Next
            Return True
        End Function

        Public Overloads Sub Copy(ByVal source As ConstSpecArray)
            Me.Clear()

            If (Me.Capacity < source.Count) Then
                Me.Capacity = source.Count
            End If

            Dim i As Integer
            For i = 0 To source.Count - 1
                ' source(i) is typed ConstSpec, so this calls its shadowing Clone rather than
                ' ArrayList's.
                Me.Add(source(i).Clone())
            Next
        End Sub

        Public Shadows Function Clone() As ConstSpecArray
            Dim target As ConstSpecArray = New ConstSpecArray(Me.Count)
            target.Copy(Me)
            Return target
        End Function
    End Class

    ''' <summary>
    ''' Named list of ConstSpecItem entries, one per Name=Expression line of a Constants block. The
    ''' name may be empty for an unnamed block.
    ''' </summary>
    Public Class ConstSpec
        Inherits ArrayList

        Public Name As String

        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(64)
            Me.Name = name
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As ConstSpecItem
            Get
                Return CType(MyBase.Item(index), ConstSpecItem)
            End Get

            Set(ByVal value As ConstSpecItem)
                MyBase.Item(index) = value
            End Set
        End Property

        Public Overloads Function Equals(ByVal target As ConstSpec) As Boolean

            If (Me.Name <> target.Name) Then
                Return False
            End If
            If (Me.Count <> target.Count) Then
                Return False
            End If

            Dim i As Integer
            For i = 0 To Me.Count - 1
                If Not (Me(i).Equals(target(i))) Then
                    Return False
                End If
            Next

            Return True
        End Function

        Public Overloads Sub Copy(ByVal source As ConstSpec)
            Me.Name = source.Name
            Me.Clear()

            If (Me.Capacity < source.Count) Then
                Me.Capacity = source.Count
            End If

            Dim i As Integer
            For i = 0 To source.Count - 1
                ' Each ConstSpecItem is cloned through its own Clone.
                Me.Add(source(i).Clone())
            Next
        End Sub

        Public Shadows Function Clone() As ConstSpec
            Dim target As ConstSpec = New ConstSpec(Me.Count)
            target.Copy(Me)
            Return target
        End Function
    End Class

    Partial Public Class ConstSpecItem
        Implements ICloneable

        ''' <summary>
        ''' Name and Expr are public fields. Expr defaults to empty, so the one-argument constructor
        ''' gives an item with no expression.
        ''' </summary>
        Public Name As String
        Public Expr As String = ""

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Sub New(ByVal name As String, ByVal expr As String)
            Me.Name = name
            Me.Expr = expr
        End Sub

        Public Overloads Sub Copy(ByVal source As ConstSpecItem)
            Name = source.Name
            Expr = source.Expr
        End Sub

        ''' <summary>
        ''' Equal only when both name and expression text match. Expressions are compared as text,
        ''' not by value, so "1+1" and "2" differ.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As ConstSpecItem) As Boolean
            If (Me.Name <> target.Name OrElse Me.Expr <> target.Expr) Then
                Return False
            End If
            Return True
        End Function
    End Class

End Class
End Namespace
