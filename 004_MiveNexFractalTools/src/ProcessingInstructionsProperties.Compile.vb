' Compiles a processing-instructions text into the page, enum, constant, function set, option set,
' option map, option, divider, data file and eval spec collections held by this class. Compile
' runs three passes over the statement array from CompilerTools.GenerateBlock: ProcessDefines
' registers #define blocks in m_Macros, ProcessIncludes expands #include statements in place, and
' ProcessSection builds the specs from the expanded array. ProcessSection then cross-checks option
' maps, applies their default rows and compiles enabled/visible expressions. The passes share
' m_ErrorText and m_ErrorIndex, and Compile reports the first failure and sets IsValid. Sync
' recompiles only when IsValid is False, and Editors and the option map helpers work on the
' compiled collections.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Partial Public Class ProcessingInstructionsProperties
    Implements ICloneable

#Region "Processing Instructions"

#End Region

#Region "Compiler State"

#End Region

#Region "SamplePointValue Support"

#End Region    'SamplePointValue Support

#Region "Compiler Errors"

#End Region

#Region "Processing Instructions Utilities"

    ''' <summary>
    ''' Returns one editor node per top-level page, meaning a page whose Parent is Nothing, or
    ''' Nothing when there are no pages or none is top-level. The array is sized for every page and
    ''' then trimmed; for example, 3 pages where one has a parent fill 2 slots, and ReDim Preserve
    ''' cuts the array to 2 elements.
    ''' </summary>
    Public Function Editors() As IPropertiesEditorNode()
        ' Sync first, so the page list matches the current instructions rather than a stale
        ' compile.
        Sync()
        If PageSpecs.Count = 0 Then Return Nothing
        Dim nodes() As IPropertiesEditorNode = New IPropertiesEditorNode(PageSpecs.Count - 1) {}
        Dim n As Integer = 0
        For i As Integer = 0 To PageSpecs.Count - 1
            Dim pageSpec As PageSpec = PageSpecs(i)
            If pageSpec.Parent Is Nothing Then
                nodes(n) = New ProcessingInstructionsPropertiesEditorNode(Me, pageSpec.Name)
                n += 1
            End If
        Next
        If (n = 0) Then Return Nothing
        ReDim Preserve nodes(n - 1)
        Return nodes
    End Function
    ''' <summary>
    ''' Recompiles only when the compiled state is marked invalid, so repeated calls after a
    ''' successful compile do nothing.
    ''' </summary>
    Public Sub Sync()
        If IsValid Then Return

        ' Without the preserve flag, a plain recompile resets every spec to what the instructions
        ' define.
        If Not PreserveOptionSettings Then
            Compile(Instructions)
            Return
        End If

        ' With the flag set, the current settings are written to an in-memory XML string before
        ' Compile clears the collections.
        Dim stream As New System.Text.StringBuilder
        Dim writer As New XmlTextWriterEx(stream)
        Save(writer)
        writer.Close()
        ' Compile must come after Save and before Load: the snapshot holds the old state, and the
        ' reload then writes those saved values over the freshly built specs.
        Compile(Instructions)
        Dim xml As String = stream.ToString
        Dim reader As New XmlTextReaderEx(xml)
        ' Whitespace nodes are skipped and the reader is moved to the first content node, so Load
        ' starts on the saved root element.
        reader.WhitespaceHandling = System.Xml.WhitespaceHandling.None
        reader.MoveToContent()
        Load(reader, False)
        reader.Close()

        ' The preserve request is single-use; the next recompile starts from the instruction
        ' defaults unless the flag is set again.
        PreserveOptionSettings = False
    End Sub
    ''' <summary>
    ''' Rebuilds all compiled state from the text. Every collection is cleared first, so a failed
    ''' compile leaves only what was built before the failing statement. An empty string gives empty
    ''' collections and IsValid = True.
    ''' </summary>
    Public Sub Compile(instructions As String)
        Me.Instructions = instructions
        PageSpecs.Clear()
        EnumSpecs.Clear()
        ConstSpecs.Clear()
        FunctionSets.Clear()
        OptionSets.Clear()
        OptionMaps.Clear()
        OptionSpecs.Clear()
        DataFileSpecs.Clear()
        EvalSpecs.Clear()

        ' A new local macro set per compile, so #define blocks from an earlier compile can't be
        ' found by LookupDefineBlock or clash with new ones.
        m_Macros = New ComplexExpr.ComplexExprMacros("", ComplexExpr.ComplexExprMacros.MacroType.LocalMacros)

        ' -1 marks that no error position has been recorded. ProcessDefines and ProcessSection
        ' record their own index only while it is still negative, so the first recorded position
        ' is kept.
        m_ErrorIndex = -1
        m_ErrorText = ""
        Dim block() As String
        If instructions.Length <> 0 Then
            block = CompilerTools.GenerateBlock(instructions)
            ' The order matters. Defines must be registered before includes can look them up.
            ' ProcessIncludes takes block ByRef and replaces it with the expanded array, so
            ' ProcessSection parses the expanded statements, #define blocks included.
            If Not ProcessDefines(block) Then GoTo ErrorHandler
            If Not ProcessIncludes(block) Then GoTo ErrorHandler
            If Not ProcessSection(block) Then GoTo ErrorHandler
        End If
        ' Reached for empty instructions too, with every collection left empty.
        IsValid = True

        Return
ErrorHandler:
        ' m_ErrorIndex indexes whichever array block holds at this point. After a failed include
        ' expansion that is the unexpanded array, because ProcessIncludes only reassigns block on
        ' success.
        ShowSyntaxError(block(m_ErrorIndex), m_ErrorText)
        IsValid = False
    End Sub
    ''' <summary>
    ''' Formats an alert with the owner's name in place {1} and the supplied error text after it.
    ''' </summary>
    Private Sub ShowErrorMessage(errorText As String)
        DebugOutput.Alert(String.Format(vbCrLf + "An error occurred during the compile of the properties: section of {1}." + vbCrLf + "{0}", errorText, m_Owner.Name()))
    End Sub
    ''' <summary>
    ''' Places the failing statement ({0}), the error text ({1}) and the owner's name ({2}) in one
    ''' alert.
    ''' </summary>
    Private Sub ShowSyntaxError(statement As String, errorText As String)
        DebugOutput.Alert(String.Format(vbCrLf + "During the compile of the properties: section of {2}," + vbCrLf + "a syntax error occurred on the statement:" + vbCrLf + "   {0}" + vbCrLf + "{1}", statement, errorText, m_Owner.Name()))
    End Sub

    '-------------------------------------------------------------------------------
    'ProcessDefines()
    '-------------------------------------------------------------------------------
    Private Function ProcessDefines(block() As String) As Boolean
        ' Only 0 or 1: a second #define while one is open is an error, so this works as an
        ' open-block flag.
        Dim defineBlockCount As Integer = 0
        Dim blockName As String = ""
        Dim blockArguments As String = ""
        Dim blockStartIndex As Integer
        Dim nestedBlockName As String = ""
        Dim nestedBlockArguments As String = ""
        Dim defineBlock As ComplexExpr.ComplexExprDefineBlock = Nothing

        Dim statement As String
        Dim i As Integer

        ' Pass one registers macro definitions only. Statements outside #define blocks are skipped
        ' here and are checked later by ProcessSection.
        For i = 0 To block.Length - 1
            statement = block(i)
            If statement.Length = 0 Then Continue For

            ' Outside a define block, only an opening #define or a stray #end matters.
            If defineBlockCount = 0 Then
                If CompilerTools.IsDefineBlockEnd(statement) Then
                    m_ErrorText = "Unmatched #end encountered."
                    GoTo ErrorHandler

                ElseIf CompilerTools.IsDefineBlock(statement, blockName, blockArguments) Then
                    ' Validates the name and argument list. On Nothing, m_ErrorText is already set
                    ' and the error index becomes this #define line.
                    defineBlock = PrepareDefineBlock(blockName, blockArguments)
                    If defineBlock Is Nothing Then GoTo ErrorHandler
                    blockStartIndex = i
                    defineBlockCount += 1
                End If
            Else
                ' Inside a define block, a nested #define fails, #end closes the block, and any
                ' other statement belongs to the body.
                If CompilerTools.IsDefineBlock(statement, nestedBlockName, nestedBlockArguments) Then
                    m_ErrorText = String.Format("#define '{0}' found inside #define '{1}'. #define statements cannot be nested.", nestedBlockName, blockName)
                    GoTo ErrorHandler
                ElseIf CompilerTools.IsDefineBlockEnd(statement) Then
                    defineBlockCount -= 1
                    ' The body is the statements strictly between #define and #end. For example,
                    ' #define at index 4 and #end at 9 give start 5 and count 9 - 4 - 1 = 4, which
                    ' is indices 5 to 8.
                    defineBlock.InitializeSource(block, blockStartIndex + 1, i - blockStartIndex - 1)
                    ' Added only once complete, so an #include can only use a define whose #end
                    ' has been reached.
                    m_Macros.Add(defineBlock)
                End If
            End If
        Next
        ' Still open at the end of input, so the #end is missing.
        If defineBlockCount <> 0 Then
            ' After the loop finishes, i equals block.Length. Stepping back points the error at
            ' the last statement; for example, a length of 10 leaves i = 10, which becomes 9.
            i -= 1
            m_ErrorText = String.Format("Unexpected end of #define block '{0}'. Check for missing #end statement.", blockName)
            GoTo ErrorHandler
        End If
        Return True

ErrorHandler:
        ' Keeps any position recorded earlier and otherwise records the statement being examined.
        If m_ErrorIndex < 0 Then m_ErrorIndex = i
        Return False
    End Function
    ''' <summary>
    ''' Builds an empty define block from a name and a parenthesised argument list, or returns
    ''' Nothing with m_ErrorText set. The name may not be a keyword or match any built-in, shared or
    ''' local define.
    ''' </summary>
    Private Function PrepareDefineBlock(name As String, arguments As String) As ComplexExpr.ComplexExprDefineBlock
        If CompilerTools.IsKeyword(name) Then
            m_ErrorText = String.Format("Badly formed #define name. The name '{0}' is a keyword.", name)
            Return Nothing
        End If
        If Not LookupDefineBlock(name) Is Nothing Then
            m_ErrorText = String.Format("A #define named '{0}' already exists.", name)
            Return Nothing
        End If

        ' remove parenthesis
        arguments = arguments.Substring(1, arguments.Length - 2)

        ' The argument text arrives with its parentheses, and the first and last characters are
        ' dropped: "(a, b)" becomes "a, b". An empty list gives no names and an argument-less
        ' define.
        Dim names As ArrayList = CompilerTools.SplitArguments(arguments, True)
        If names.Count = 0 Then Return New ComplexExpr.ComplexExprDefineBlock(name, Nothing, 0)

        ' Each argument name must be a valid identifier and not a keyword. The first bad name
        ' stops the whole define.
        Dim argumentNames(names.Count - 1) As String
        For i As Integer = 0 To names.Count - 1
            Dim argumentName As String = CStr(names(i))
            If Not CompilerTools.IsValidIdentifierName(argumentName) Then
                m_ErrorText = String.Format("Badly formed argument '{0}' for #define block '{1}'. The name '{0}' is not a valid identifier.", argumentName, name)
                Return Nothing
            End If
            If CompilerTools.IsKeyword(argumentName) Then
                m_ErrorText = String.Format("Badly formed argument '{0}' for #define block '{1}'. The name '{0}' is a keyword.", argumentName, name)
                Return Nothing
            End If
            argumentNames(i) = argumentName
        Next
        Return New ComplexExpr.ComplexExprDefineBlock(name, argumentNames, names.Count)
    End Function

    '-------------------------------------------------------------------------------
    'ProcessIncludes()
    '-------------------------------------------------------------------------------
    Private Function ProcessIncludes(ByRef block() As String) As Boolean
        ' First scan: if no statement is an #include, the array is returned untouched and nothing
        ' is copied.
        Dim containsIncludes As Boolean = False
        Dim blockName As String = ""
        Dim blockArguments As String = ""
        Dim i As Integer

        For i = 0 To block.Length - 1
            If CompilerTools.IsIncludeStatement(block(i), blockName, blockArguments) Then
                containsIncludes = True
                Exit For
            End If
        Next
        If Not containsIncludes Then
            Return True
        End If

        Dim newBlockList As New ArrayList(block.Length + 256)
        For i = 0 To block.Length - 1
            Dim statement As String = block(i)

            ' Each #include is replaced by its define's generated statements. Every other
            ' statement, #define bodies included, is copied through unchanged.
            If CompilerTools.IsIncludeStatement(block(i), blockName, blockArguments) Then
                ' Searched in built-in, shared and local order. An #include can only use a define
                ' that ProcessDefines or a macro library has registered.
                Dim defineBlock As ComplexExpr.ComplexExprDefineBlock = LookupDefineBlock(blockName)
                If defineBlock Is Nothing Then
                    m_ErrorText = String.Format("A #define named '{0}' does not exist.", blockName)
                    GoTo ErrorHandler
                End If

                ' remove parenthesis
                blockArguments = blockArguments.Substring(1, blockArguments.Length - 2)

                ' After the parentheses are stripped, the argument count must equal the define's
                ' ArgumentCount exactly.
                Dim includeArguments As ArrayList = CompilerTools.SplitIncludeArguments(blockArguments)
                If includeArguments.Count <> defineBlock.ArgumentCount Then
                    m_ErrorText = String.Format("Incorrect number of arguments to #include '{0}'. Expecting {1}, got {2}.", blockName, defineBlock.ArgumentCount, includeArguments.Count)
                    GoTo ErrorHandler
                End If

                Dim argumentValues(includeArguments.Count - 1) As String
                For j As Integer = 0 To includeArguments.Count - 1
                    Dim includeArgument As String = CStr(includeArguments(j))
                    ' Every argument must be a quoted string. The quotes are removed before the
                    ' value is substituted into the define body.
                    If Not CommonTools.IsQuotedString(includeArgument) Then
                        m_ErrorText = String.Format("Badly formed argument '{0}' to #include '{1}'. Quotes are required for #include arguments.", includeArgument, blockName)
                        GoTo ErrorHandler
                    End If
                    argumentValues(j) = CommonTools.RemoveQuotes(includeArgument)
                Next

                ' The define produces its body with the argument values substituted. The result
                ' may itself contain #include statements.
                Dim processedBlock() As String = defineBlock.GenerateCode(argumentValues)
                ' The recursive call expands includes inside the generated code, so includes
                ' nested to any depth become plain statements before they are merged.
                If Not ProcessIncludes(processedBlock) Then
                    GoTo ErrorHandler
                End If
                ' When the merged list would overflow, capacity is doubled over the needed size.
                ' For example, 300 statements held, 100 incoming and capacity 350 give a new
                ' capacity of 800.
                If newBlockList.Count + processedBlock.Length > newBlockList.Capacity Then
                    newBlockList.Capacity = (newBlockList.Count + processedBlock.Length) * 2
                End If
                For j As Integer = 0 To processedBlock.Length - 1
                    newBlockList.Add(processedBlock(j))
                Next
            Else
                newBlockList.Add(statement)
            End If
        Next
        ' The caller's array is replaced only after full success, so on failure the caller still
        ' holds the unexpanded array.
        ReDim block(newBlockList.Count - 1)
        Array.Copy(newBlockList.ToArray(), block, newBlockList.Count)

        Return True

ErrorHandler:
        ' Set unconditionally, so when a nested expansion fails, the outer call overwrites the
        ' inner index with the index of its own #include statement. The final position therefore
        ' refers to the caller's array.
        m_ErrorIndex = i
        Return False
    End Function

    ''' <summary>
    ''' Search order is built-in macros, then the shared MyMacros set, then this compile's local
    ''' macros, and the first name match wins.
    ''' </summary>
    Private Function LookupDefineBlock(name As String) As ComplexExpr.ComplexExprDefineBlock
        Dim defineBlock As ComplexExpr.ComplexExprDefineBlock

        defineBlock = LookupDefineBlock(name, ComplexExpr.ComplexExprMacros.BuiltInMacros())
        If Not defineBlock Is Nothing Then Return defineBlock
        defineBlock = LookupDefineBlock(name, ComplexExpr.ComplexExprMacros.MyMacros())
        If Not defineBlock Is Nothing Then Return defineBlock
        defineBlock = LookupDefineBlock(name, Me.m_Macros)
        If Not defineBlock Is Nothing Then Return defineBlock

        Return Nothing
    End Function
    ''' <summary>
    ''' Linear scan of one macro set using CommonTools.StringMatch. A set whose Defines is Nothing
    ''' finds nothing.
    ''' </summary>
    Private Function LookupDefineBlock(name As String, macros As ComplexExpr.ComplexExprMacros) As ComplexExpr.ComplexExprDefineBlock
        If Not macros.Defines Is Nothing Then
            For i As Integer = 0 To macros.Defines.Length - 1
                If (CommonTools.StringMatch(name, macros.Defines(i).Name)) Then
                    Return macros.Defines(i)
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Message for a name already used by a variable.
    ''' </summary>
    Private Function NamingError(type As String, name As String) As String
        Return String.Format("Unable to create {0} '{1}'. A variable with this name is already defined.", type, name)
    End Function
    ''' <summary>
    ''' Message for a duplicate object name, used by ProcessSection when a page, enum, function set,
    ''' option set, option map, option or data file name repeats.
    ''' </summary>
    Private Function ObjectNamingError(type As String, name As String) As String
        Return String.Format("Unable to create {0} '{1}'. An object with this name is already defined.", type, name)
    End Function

    '-------------------------------------------------------------------------------
    ' ProcessSection()
    '-------------------------------------------------------------------------------
    Private Function ProcessSection(block() As String) As Boolean
        ' Blocks don't nest. Inside a block only its closing statement is checked, so depth moves
        ' between 0 and 1.
        Dim blockDepth As Integer = 0
        Dim blockType As WorkingBlockType = WorkingBlockType.OuterBlockStatement
        Dim blockStartIndex As Integer
        Dim i As Integer
        Dim j As Integer
        Dim identifier As String = ""

        Dim blockName As String = ""
        Dim blockArguments As String = ""

        Dim statement As String
        Dim pageSpec As PageSpec
        Dim enumSpec As EnumSpec
        Dim enumSpec2 As EnumSpec
        Dim constSpec As ConstSpec
        Dim functionSet As FunctionSet
        Dim functionSet2 As FunctionSet
        Dim optionSet As OptionSet
        Dim optionMap As OptionMap
        Dim optionSpec As OptionSpec
        Dim optionSpec2 As OptionSpec
        Dim dataFileSpec As DataFileSpec
        Dim evalSpec As EvalSpec

        For i = 0 To block.Length - 1
            statement = block(i)
            If statement.Length = 0 Then Continue For

            ' At the top level, every non-empty statement must open a known block, and the first
            ' matching test decides the block type. Anything else is a badly formed statement.
            If blockDepth = 0 Then
                If CompilerTools.IsDefineBlock(statement, blockName, blockArguments) Then
                    blockType = WorkingBlockType.DefineBlock
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsPageStatement(statement) Then
                    blockType = WorkingBlockType.PageStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsEnumStatement(statement) Then
                    blockType = WorkingBlockType.EnumStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsConstantsStatement(statement) Then
                    blockType = WorkingBlockType.ConstantsStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsFunctionSetStatement(statement) Then
                    blockType = WorkingBlockType.FunctionSetStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsOptionSetStatement(statement) Then
                    blockType = WorkingBlockType.OptionSetStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsOptionMapStatement(statement, blockName, blockArguments) Then
                    blockType = WorkingBlockType.OptionMapStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsOptionStatement(statement) Then
                    blockType = WorkingBlockType.OptionStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsDividerStatement(statement) Then
                    blockType = WorkingBlockType.DividerStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsDataFileStatement(statement) Then
                    blockType = WorkingBlockType.DataFileStatement
                    blockStartIndex = i
                    blockDepth += 1
                ElseIf CompilerTools.IsEvalStatement(statement, blockArguments) Then
                    blockType = WorkingBlockType.EvalStatement
                    blockStartIndex = i
                    blockDepth += 1
                Else
                    m_ErrorText = "Badly formed statement."
                    GoTo ErrorHandler
                End If
            Else
                ' Define blocks were already handled by ProcessDefines. Here their bodies are
                ' skipped until #end, so their statements never reach the other block parsers.
                If blockType = WorkingBlockType.DefineBlock Then
                    If CompilerTools.IsDefineBlockEnd(statement) Then
                        blockDepth -= 1
                        blockType = WorkingBlockType.OuterBlockStatement
                    End If
                Else
                    ' Other blocks close on the end-block statement. The statements in between are
                    ' parsed when the block closes, from the range blockStartIndex to i.
                    If CompilerTools.IsEndBlockStatement(statement) Then
                        blockDepth -= 1
                        Select Case blockType
                            Case WorkingBlockType.OuterBlockStatement
                                m_ErrorText = "Statement termination character ('}') found outside block."
                                GoTo ErrorHandler
                            Case WorkingBlockType.PageStatement
                                ' Each Create function gets the full range from the opening line
                                ' to the closing line. When it returns Nothing, the handler
                                ' records i, the closing line, unless an index was already
                                ' recorded.
                                pageSpec = CreatePage(block, blockStartIndex, i)
                                If pageSpec Is Nothing Then GoTo ErrorHandler
                                If PageSpecs.Exists(pageSpec.Name) Then
                                    m_ErrorText = ObjectNamingError("Page", pageSpec.Name)
                                    ' Duplicate-name errors point at the block's opening line, not
                                    ' at its closing brace.
                                    i = blockStartIndex
                                    GoTo ErrorHandler
                                End If
                                PageSpecs.Add(pageSpec)

                            Case WorkingBlockType.EnumStatement
                                enumSpec = CreateEnumSpec(block, blockStartIndex, i)
                                If enumSpec Is Nothing Then GoTo ErrorHandler
                                enumSpec2 = LookupEnumSpec(enumSpec.Name)
                                If Not enumSpec2 Is Nothing Then
                                    ' Redefining an enum is accepted when the new definition
                                    ' equals the existing one, and the repeat is dropped. Only a
                                    ' different definition under the same name fails.
                                    If enumSpec.Equals(enumSpec2) Then Exit Select
                                    m_ErrorText = ObjectNamingError("Enum", enumSpec.Name)
                                    i = blockStartIndex
                                    GoTo ErrorHandler
                                End If
                                EnumSpecs.Add(enumSpec)

                            Case WorkingBlockType.ConstantsStatement
                                constSpec = CreateConstSpec(block, blockStartIndex, i)
                                If constSpec Is Nothing Then GoTo ErrorHandler
                                ' Constant blocks are added without a name check, so several
                                ' constants blocks can coexist.
                                ConstSpecs.Add(constSpec)

                            Case WorkingBlockType.FunctionSetStatement
                                functionSet = CreateFunctionSet(block, blockStartIndex, i)
                                If functionSet Is Nothing Then GoTo ErrorHandler
                                functionSet2 = LookupFunctionSet(functionSet.Name)
                                If Not (functionSet2 Is Nothing) Then
                                    ' As with enums, an identical FunctionSet repeat is skipped
                                    ' and a different one with the same name fails.
                                    If functionSet.Equals(functionSet2) Then Exit Select
                                    m_ErrorText = ObjectNamingError("FunctionSet", functionSet.Name)
                                    i = blockStartIndex
                                    GoTo ErrorHandler
                                End If
                                FunctionSets.Add(functionSet)

                            Case WorkingBlockType.OptionSetStatement
                                optionSet = CreateOptionSet(block, blockStartIndex, i)
                                If optionSet Is Nothing Then GoTo ErrorHandler
                                If OptionSets.Exists(optionSet.Name) Then
                                    m_ErrorText = ObjectNamingError("OptionArray", optionSet.Name)
                                    i = blockStartIndex
                                    GoTo ErrorHandler
                                End If
                                OptionSets.Add(optionSet)

                            Case WorkingBlockType.OptionMapStatement
                                optionMap = CreateOptionMap(block, blockStartIndex, i, blockName, blockArguments)
                                If optionMap Is Nothing Then GoTo ErrorHandler
                                If OptionMaps.Exists(optionMap.Name) Then
                                    m_ErrorText = ObjectNamingError("OptionMap", optionMap.Name)
                                    i = blockStartIndex
                                    GoTo ErrorHandler
                                End If
                                OptionMaps.Add(optionMap)

                            Case WorkingBlockType.OptionStatement
                                optionSpec = CreateOptionSpec(block, blockStartIndex, i)
                                If optionSpec Is Nothing Then GoTo ErrorHandler
                                If OptionSpecs.Exists(optionSpec.Name) Then
                                    m_ErrorText = ObjectNamingError("Option", optionSpec.Name)
                                    i = blockStartIndex
                                    GoTo ErrorHandler
                                End If
                                OptionSpecs.Add(optionSpec)

                            Case WorkingBlockType.DividerStatement
                                optionSpec2 = CreateDivider(block, blockStartIndex, i)
                                If optionSpec2 Is Nothing Then GoTo ErrorHandler
                                ' Dividers go into OptionSpecs alongside real options without a
                                ' duplicate-name check.
                                OptionSpecs.Add(optionSpec2)

                            Case WorkingBlockType.DataFileStatement
                                dataFileSpec = CreateDataFileSpec(block, blockStartIndex, i)
                                If dataFileSpec Is Nothing Then GoTo ErrorHandler
                                If DataFileSpecs.Exists(dataFileSpec.Name) Then
                                    m_ErrorText = ObjectNamingError("DataFile", dataFileSpec.Name)
                                    i = blockStartIndex
                                    GoTo ErrorHandler
                                End If
                                DataFileSpecs.Add(dataFileSpec)

                            Case WorkingBlockType.EvalStatement
                                evalSpec = CreateEvalSpec(block, blockStartIndex, i, blockArguments)
                                If evalSpec Is Nothing Then GoTo ErrorHandler
                                EvalSpecs.Add(evalSpec)

                        End Select
                        ' Back to top level, so the next statement must open a new block.
                        blockType = WorkingBlockType.OuterBlockStatement
                    End If
                End If
            End If
        Next
        ' From here on, errors have no statement of their own, so they point at the last
        ' statement.
        i = block.Length - 1

        ' A block left open at the end of input means a closing brace is missing.
        If blockDepth <> 0 OrElse blockType <> WorkingBlockType.OuterBlockStatement Then
            m_ErrorText = "Unexpected end of program. Check for missing block termination character ('}')."
            GoTo ErrorHandler
        End If


        ' The name of an IndexedEnum option, and its EnumIndex, must not match the item name of
        ' any option map row.
        For j = 0 To OptionSpecs.Count - 1
            optionSpec = OptionSpecs(j)
            If optionSpec.Type = OptionSpecType.IndexedEnumOption Then
                If IsInOptionMap(optionSpec.Name) Then
                    m_ErrorText = String.Format("IndexedEnum Option '{0}' found in OptionMap.", optionSpec.Name)
                    GoTo ErrorHandler
                End If
                If IsInOptionMap(optionSpec.EnumIndex) Then
                    m_ErrorText = String.Format("IndexedEnum Option Index '{0}' found in OptionMap.", optionSpec.EnumIndex)
                    GoTo ErrorHandler
                End If
            End If
        Next

        ' Option maps are validated only after all blocks are built, because a map refers to
        ' options that may be defined later in the text.
        For j = 0 To OptionMaps.Count - 1
            If Not CheckOptionMap(OptionMaps(j)) Then GoTo ErrorHandler
        Next

        ' Each OptionMap option's default value selects a map row by its real part. For example,
        ' DefaultValue.R = 2 copies row 2's values into the mapped options and makes them their
        ' defaults as well.
        For j = 0 To OptionSpecs.Count - 1
            optionSpec = OptionSpecs(j)
            If optionSpec.Type = OptionSpecType.OptionMapOption Then
                UpdateOptionMapOptions(optionSpec, CInt(optionSpec.DefaultValue.R), True)
            End If
        Next

        Dim enumItems As ArrayList = Nothing
        ' Enum and option map items are gathered only when some option or data file has an enabled
        ' or visible expression, sized from the two counts. Otherwise enumItems stays Nothing, and
        ' the compile calls below are not reached.
        If EnabledOrVisibleExprPresent() Then
            enumItems = New ArrayList(CountEnumItems() + CountOptionMapItems())
            If Not LoadEnumItems(enumItems) Then GoTo ErrorHandler
            If Not LoadOptionMapItems(enumItems) Then GoTo ErrorHandler
        End If


        ' Expressions are compiled after the option map defaults are applied, against the gathered
        ' enum and option map items.
        If OptionSpecs.Count <> 0 Then
            For j = 0 To OptionSpecs.Count - 1
                optionSpec = OptionSpecs(j)
                If optionSpec.EnabledExpr.Length <> 0 Then
                    CompileEnabledExpr(optionSpec, enumItems)
                End If
                If optionSpec.VisibleExpr.Length <> 0 Then
                    CompileVisibleExpr(optionSpec, enumItems)
                End If
            Next
        End If

        If DataFileSpecs.Count <> 0 Then
            For j = 0 To DataFileSpecs.Count - 1
                dataFileSpec = DataFileSpecs(j)
                If dataFileSpec.EnabledExpr.Length <> 0 Then
                    CompileEnabledExpr(DataFileSpecs(j), enumItems)
                End If
                If dataFileSpec.VisibleExpr.Length <> 0 Then
                    CompileVisibleExpr(DataFileSpecs(j), enumItems)
                End If
            Next
        End If

        Return True

ErrorHandler:
        ' Keeps an index recorded earlier, for example by a failing Create function, and otherwise
        ' uses i.
        If m_ErrorIndex < 0 Then m_ErrorIndex = i
        Return False
    End Function

    ''' <summary>
    ''' True as soon as any option or data file has a non-empty enabled or visible expression. False
    ''' when both collections are empty.
    ''' </summary>
    Private Function EnabledOrVisibleExprPresent() As Boolean
        If OptionSpecs.Count <> 0 Then
            For i As Integer = 0 To OptionSpecs.Count - 1
                Dim optionSpec As OptionSpec = OptionSpecs(i)
                If optionSpec.EnabledExpr.Length <> 0 Then Return True
                If optionSpec.VisibleExpr.Length <> 0 Then Return True
            Next
        End If
        If DataFileSpecs.Count <> 0 Then
            For i As Integer = 0 To DataFileSpecs.Count - 1
                Dim dataFileSpec As DataFileSpec = DataFileSpecs(i)
                If dataFileSpec.EnabledExpr.Length <> 0 Then Return True
                If dataFileSpec.VisibleExpr.Length <> 0 Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Compares the name with the item (row) names of every option map, not with the option names a
    ''' map controls.
    ''' </summary>
    Private Function IsInOptionMap(name As String) As Boolean
        For i As Integer = 0 To OptionMaps.Count - 1
            Dim optionMap As OptionMap = OptionMaps(i)
            For j As Integer = 0 To optionMap.Count - 1
                Dim optionMapItem As OptionMapItem = optionMap(j)
                If CommonTools.StringMatch(name, optionMapItem.Name) Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function
    Private Function OptionMapOptionError(opt As String, map As String, details As String) As String
        Return String.Format("Error while processing Option '{0}' for OptionMap '{1}'. {2}", opt, map, details)
    End Function
    ''' <summary>
    ''' Validates one option map. Each option it names must exist and must not be a ColorSet,
    ''' SamplePointValue or OptionMap option, and all of them must share the first option's page.
    ''' Every row's value must resolve for its option and, for numeric types, lie within the
    ''' option's bounds. Any OptionMap option that uses this map must be on that same page too. On
    ''' the first failure, m_ErrorText is set and False is returned.
    ''' </summary>
    Private Function CheckOptionMap(map As OptionMap) As Boolean
        Dim pageName As String = ""

        For optionIndex As Integer = 0 To map.OptionCount - 1
            Dim rowIndex As Integer
            Dim optionSpec As OptionSpec = LookupOptionSpec(map.OptionName(optionIndex))
            If optionSpec Is Nothing Then
                m_ErrorText = OptionMapOptionError(map.OptionName(optionIndex), map.Name, "Option not found.")
                Return False
            End If

            If optionSpec.Type = OptionSpecType.ColorSetOption Then
                m_ErrorText = OptionMapOptionError(map.OptionName(optionIndex), map.Name, "ColorSet options are not supported.")
                Return False
            End If
            If optionSpec.Type = OptionSpecType.SamplePointValueOption Then
                m_ErrorText = OptionMapOptionError(map.OptionName(optionIndex), map.Name, "SamplePointValue options are not supported.")
                Return False
            End If
            If optionSpec.Type = OptionSpecType.OptionMapOption Then
                m_ErrorText = OptionMapOptionError(map.OptionName(optionIndex), map.Name, "OptionMap options are not supported.")
                Return False
            End If

            ' The first option fixes the page that every other option of the map, and every option
            ' using the map, must share.
            If optionIndex = 0 Then
                pageName = optionSpec.PageName
            ElseIf optionSpec.PageName <> pageName Then
                m_ErrorText = OptionMapOptionError(optionSpec.Name, map.Name, "The OptionMap and all the associated options must be on the same page.")
                Return False
            End If

            For rowIndex = 0 To map.Count - 1
                Dim optionMapItem As OptionMapItem = map(rowIndex)
                Dim details As String = ""
                Dim value As String = optionMapItem.Value(optionIndex)
                Dim real As ComplexNumber

                ' Each row's value for this option must resolve as that option would read it. The
                ' resolver's own message is appended to the error.
                If Not ResolveOptionValue(optionSpec, value, real, details) Then
                    details = String.Format("Badly formed expression '{0}' given for item '{1}'. {2}", value, optionMapItem.Name, details)
                    m_ErrorText = OptionMapOptionError(optionSpec.Name, map.Name, details)
                    Return False
                End If

                With optionSpec
                    If (.Type = OptionSpecType.FloatOption OrElse .Type = OptionSpecType.IntegerOption OrElse .Type = OptionSpecType.IntegerEnumOption) Then
                        ' Bounds apply to Float, Integer and IntegerEnum options. An infinite
                        ' bound means that side is open. AllowMinValue and AllowMaxValue pick an
                        ' inclusive or exclusive check: with MinValue 0 and AllowMinValue False, 0
                        ' is rejected and 0.001 passes.
                        If Not (Double.IsNegativeInfinity(.MinValue) AndAlso Double.IsPositiveInfinity(.MaxValue)) Then
                            If Not Double.IsNegativeInfinity(.MinValue) Then
                                If (.AllowMinValue) Then
                                    If (real.R < .MinValue) Then
                                        details = String.Format("The expression '{0}' given for item '{1}' is outside the valid range.", value, optionMapItem.Name)
                                        m_ErrorText = OptionMapOptionError(optionSpec.Name, map.Name, details)
                                        Return False
                                    End If
                                Else
                                    If (real.R <= .MinValue) Then
                                        details = String.Format("The expression '{0}' given for item '{1}' is outside the valid range.", value, optionMapItem.Name)
                                        m_ErrorText = OptionMapOptionError(optionSpec.Name, map.Name, details)
                                        Return False
                                    End If
                                End If
                            End If

                            If Not Double.IsPositiveInfinity(.MaxValue) Then
                                If (.AllowMaxValue) Then
                                    If (real.R > .MaxValue) Then
                                        details = String.Format("The expression '{0}' given for item '{1}' is outside the valid range.", value, optionMapItem.Name)
                                        m_ErrorText = OptionMapOptionError(optionSpec.Name, map.Name, details)
                                        Return False
                                    End If
                                Else
                                    If (real.R >= .MaxValue) Then
                                        details = String.Format("The expression '{0}' given for item '{1}' is outside the valid range.", value, optionMapItem.Name)
                                        m_ErrorText = OptionMapOptionError(optionSpec.Name, map.Name, details)
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            Next
        Next

        ' pageName is now the first mapped option's page, or "" when the map names no options.
        ' Every OptionMap option bound to this map must match it.
        For i As Integer = 0 To OptionSpecs.Count - 1
            Dim optionSpec As OptionSpec = OptionSpecs(i)
            If optionSpec.Type = OptionSpecType.OptionMapOption AndAlso
               CommonTools.StringMatch(map.Name, optionSpec.OptionMap) AndAlso
               optionSpec.PageName <> pageName Then

                m_ErrorText = OptionMapOptionError(optionSpec.Name, map.Name, "The OptionMap and all the associated options must be on the same page.")
                Return False
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Copies row itemIndex of the option map used by mapSpec into each option the map names. Each
    ''' option's CurrentString is set and its CurrentValue resolved, and with resetDefaultValues the
    ''' defaults are overwritten as well. Options that can't be found are skipped. The resolver's
    ''' result and message are ignored here, and itemIndex must be a valid row of the map.
    ''' </summary>
    Public Sub UpdateOptionMapOptions(mapSpec As OptionSpec, itemIndex As Integer, Optional resetDefaultValues As Boolean = False)
        Dim map As OptionMap = LookupOptionMap(mapSpec.OptionMap)
        Dim optionMapItem As OptionMapItem = map(itemIndex)
        Dim details As String = ""

        For i As Integer = 0 To map.OptionCount - 1
            Dim optionSpec As OptionSpec = LookupOptionSpec(map.OptionName(i))
            If Not optionSpec Is Nothing Then
                optionSpec.CurrentString = optionMapItem.Value(i)
                ResolveOptionValue(optionSpec, optionSpec.CurrentString, optionSpec.CurrentValue, details)
                If resetDefaultValues Then
                    optionSpec.DefaultString = optionSpec.CurrentString
                    optionSpec.DefaultValue = optionSpec.CurrentValue
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Finds the map row whose every value resolves to the current value of its option. This
    ''' reverses UpdateOptionMapOptions and shows which row the present settings correspond to.
    ''' </summary>
    Public Function OptionMapIndex(map As OptionMap) As Integer
        Dim mapIndices(map.Count) As Integer

        For i As Integer = 0 To map.Count - 1
            mapIndices(i) = i
        Next

        ' Rows are eliminated option by option: a row is marked -1 when any of its values differs
        ' from that option's current value. Options that can't be found don't narrow the search.
        ' For example, with 3 rows matching only at row 1, the marks end as -1, 1, -1 and the
        ' result is 1.
        For j As Integer = 0 To map.OptionCount - 1
            Dim option0 As OptionSpec = LookupOptionSpec(map.OptionName(j))
            If Not option0 Is Nothing Then
                For i As Integer = 0 To map.Count - 1
                    If mapIndices(i) >= 0 Then
                        Dim details As String = ""
                        Dim real As ComplexNumber
                        ResolveOptionValue(option0, map(i).Value(j), real, details)
                        ' The whole resolved ComplexNumber is compared, so a value must equal the
                        ' current value exactly to keep its row.
                        If Not real.Equals(option0.CurrentValue) Then
                            mapIndices(i) = -1
                        End If
                    End If
                Next
            End If
        Next

        ' Starts at row 0 so the first matching row wins; matching row 0 and matching
        ' nothing both give 0.
        For i As Integer = 0 To map.Count - 1
            If mapIndices(i) >= 0 Then Return i
        Next

        Return 0
    End Function

#End Region

End Class
End Namespace
