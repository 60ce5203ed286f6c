' Turns macro-library and expression source text into compiled macros, objects and expression
' trees for ComplexExpr. #include statements are expanded in place from stored define blocks, and
' define blocks are collected by their own pass. A top-level pass classifies each statement as a
' one-line function, a braced function, an object or a define block, and compiles each one as soon
' as its block closes. Every compiled macro is a node list framed by a MacroBegin node carrying a
' fresh symbol table and a closing MacroEnd node, built by InitializeMacro and FinalizeMacro
' around the body. Name lookups search the built-in set, then the user set, then the set in
' m_Macros, with the scope narrowed while a shared set is itself being compiled. Failures are
' reported through the shared m_ErrorText and m_ErrorIndex fields.
#Region "Imports statements"

Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports MiveNex.FractalTools.ComplexExprCustomization
Imports MiveNex.FractalTools.MathTools
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.CodeDom.Compiler
Imports Microsoft.CSharp
Imports System.Runtime.InteropServices
Imports MiveNex.LSystemTools
Imports System.Collections.Generic
Imports MiveNex.Geometry
Imports System.Windows.Forms

#End Region ' Imports statements

Namespace MiveNex.FractalTools

	Partial Public Class ComplexExpr

#Region "Method resolution"

#Region "Built-in special functions"

		''' <summary>
		''' Returns the index of the first special-function descriptor that matches s at pos and is
		''' directly followed by an opening parenthesis, so an identifier spelled like a function
		''' name but not called is not taken as one; NoMatch when none matches.
		''' </summary>
		Private Function LookupSpecialFunction(ByVal s As String, ByVal pos As Integer) As Integer
			For n As Integer = 0 To ComplexExprNode.SpecialFunctionTypeDescriptors.Length - 1
				Dim descriptor As String = ComplexExprNode.SpecialFunctionTypeDescriptors(n)
				If StringMatch(s, pos, descriptor) AndAlso IsOpenParenthesis(s, pos + descriptor.Length) Then
					Return n
				End If
			Next
			Return NoMatch
		End Function

		''' <summary>
		''' Whole-string variant: compares s against each descriptor with no parenthesis check, for
		''' checking names rather than positions inside an expression.
		''' </summary>
		Private Function LookupSpecialFunction(ByVal s As String) As Integer
			For n As Integer = 0 To ComplexExprNode.SpecialFunctionTypeDescriptors.Length - 1
				If StringMatch(s, ComplexExprNode.SpecialFunctionTypeDescriptors(n)) Then
					Return n
				End If
			Next
			Return NoMatch
		End Function

		''' <summary>
		''' Same as the whole-string lookup but skips descriptors flagged inline, so only non-inline
		''' special functions are found; IsNameOk uses this to decide which special-function names a
		''' user definition may not reuse.
		''' </summary>
		Private Function LookupNonInlineSpecialFunction(ByVal s As String) As Integer
			For n As Integer = 0 To ComplexExprNode.SpecialFunctionTypeDescriptors.Length - 1
				If Not ComplexExprNode.IsInlineSpecialFunction(n) AndAlso StringMatch(s, ComplexExprNode.SpecialFunctionTypeDescriptors(n)) Then
					Return n
				End If
			Next
			Return NoMatch
		End Function

#End Region ' Built-in special functions

		''' <summary>
		''' Handles a parenthesised sub-expression at pos by compiling the text between the
		''' parentheses as its own tree. Example: s = "(a+b)*c", pos = 0: the matching ')' is at 4,
		''' length = 4-0-1 = 3, the subtree is built from "a+b" and pos becomes 5. Without a '(' at
		''' pos the result is Nothing with errorFound untouched, which tells the caller this form
		''' does not apply.
		''' </summary>
		Private Function ProcessExpression(ByVal s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode

			If IsOpenParenthesis(s, pos) Then
				Dim index As Integer = pos
				Dim last As Integer = MatchingCloseParenthesisIndex(s, index)
				' -1 means no balancing ')' was found; pos is left unchanged on every failure
				' path.
				If last <> -1 Then
					Dim length As Integer = last - index - 1
					Dim subtree As ComplexExprTreeNode = GenerateTree(s.Substring(index + 1, length))
					If Not subtree Is Nothing Then
						pos = last + 1
						Return subtree
					Else
						errorFound = True
						errorText = "Badly formed expression."
					End If
				Else
					errorFound = True
					errorText = "Missing closing parenthesis."
				End If
			End If

			Return Nothing

		End Function


#Region "#defines"

		''' <summary>
		''' Collects define blocks in one pass using a depth counter that only reaches 1: a header
		''' opens a block, #end closes it and hands it the enclosed lines, and the block is then
		''' added to m_Macros. Blank statements are skipped, while a nested header or an #end
		''' outside a block is an error. Returns False with m_ErrorText set and m_ErrorIndex
		''' pointing at the offending statement.
		''' </summary>
		Private Function ProcessDefines(ByVal block() As String) As Boolean

			Dim n As Integer
			Dim level As Integer = 0
			Dim defineBlockStartIndex As Integer
			Dim workingDefineBlock As ComplexExprDefineBlock = Nothing

			Dim statement As String
			Dim defineName As String = ""
			Dim defineArguments As String = ""
			Dim keywordDefine As String = ""
			Dim keywordArguments As String = ""

			For n = 0 To block.Length - 1
				statement = block(n)
				If statement.Length <> 0 Then
					If level = 0 Then
						If IsDefineBlockEnd(statement) Then
							m_ErrorText = "Unmatched #end encountered."
							GoTo ErrorExit
						End If
						If IsDefineBlock(statement, defineName, defineArguments) Then
							workingDefineBlock = PrepareDefineBlock(defineName, defineArguments)
							If workingDefineBlock Is Nothing Then
								GoTo ErrorExit
							End If
							' Remembered so the body range can be computed when the matching #end
							' arrives.
							defineBlockStartIndex = n
							level += 1
						End If
					Else
						If IsDefineBlock(statement, keywordDefine, keywordArguments) Then
							m_ErrorText = String.Format("#define '{0}' found inside #define '{1}'. #define statements cannot be nested.", keywordDefine, defineName)
							GoTo ErrorExit
						End If
						If IsDefineBlockEnd(statement) Then
							level -= 1
							workingDefineBlock.InitializeSource(block, defineBlockStartIndex + 1, n - defineBlockStartIndex - 1)
							m_Macros.Add(workingDefineBlock)
						End If
					End If
				End If

			Next

			If level <> 0 Then
				' After a completed For loop n equals block.Length, so stepping back once reports
				' the last statement; with 5 statements the error index becomes 4.
				n -= 1
				m_ErrorText = String.Format("Unexpected end of #define block '{0}'. Check for missing #end statement.", defineName)
			Else
				Return True
			End If

ErrorExit:
			' Only fills in the index when none was recorded earlier, a negative value meaning
			' unset.
			If m_ErrorIndex < 0 Then m_ErrorIndex = n
			Return False

		End Function

		''' <summary>
		''' Validates a define header and builds the block object; the body is attached later
		''' through InitializeSource. The name may be neither a keyword nor the name of a define
		''' already visible through LookupDefineBlock, and each argument must be a valid identifier
		''' that is not a keyword. Returns Nothing with m_ErrorText set on any failure.
		''' </summary>
		Private Function PrepareDefineBlock(ByVal name As String, ByVal arguments As String) As ComplexExprDefineBlock
			If IsKeyword(name) Then
				m_ErrorText = String.Format("Badly formed #define name. The name '{0}' is a keyword.", name)
				Return Nothing
			End If
			If Not LookupDefineBlock(name) Is Nothing Then
				m_ErrorText = String.Format("A #define named '{0}' already exists.", name)
				Return Nothing
			End If

			' Set up argument list
			arguments = arguments.Substring(1, arguments.Length - 2)
			' The Substring above drops the first and last character of the argument text, e.g.
			' "(a, b)" becomes "a, b", before the text is split into names.
			Dim ar As ArrayList = SplitArguments(arguments, True)

			' A define with no arguments is created with a Nothing argument array and a count of
			' 0.
			If ar.Count = 0 Then
				Return New ComplexExprDefineBlock(name, Nothing, 0)
			Else
				Dim args(ar.Count - 1) As String
				For n As Integer = 0 To ar.Count - 1
					Dim s As String = CType(ar(n), String)
					If Not IsValidIdentifierName(s) Then
						m_ErrorText = String.Format("Badly formed argument name '{0}' for #define block '{1}'. The name '{0}' is not a valid identifier.", s, name)
						Return Nothing
					End If
					If IsKeyword(s) Then
						m_ErrorText = String.Format("Badly formed argument name '{0}' for #define block '{1}'. The name '{0}' is a keyword.", s, name)
						Return Nothing
					End If
					args(n) = s
				Next
				Return New ComplexExprDefineBlock(name, args, ar.Count)
			End If

		End Function

#End Region ' #defines

#Region "#includes"

		''' <summary>
		''' Replaces each #include statement with the code its named define block generates for the
		''' given arguments, and rewrites block through ByRef. The first scan lets a block without
		''' includes return unchanged and uncopied. Generated code is expanded recursively before it
		''' is spliced in, so includes inside a define's body are resolved too. On failure
		''' m_ErrorIndex is set to the current statement index and False is returned.
		''' </summary>
		Private Function ProcessIncludes(ByRef block() As String) As Boolean

			Dim n As Integer
			Dim foundIncludes As Boolean = False
			Dim keywordDefine As String = ""
			Dim keywordArguments As String = ""

			' First, check if we have to do any include work
			For n = 0 To block.Length - 1
				If IsIncludeStatement(block(n), keywordDefine, keywordArguments) Then
					foundIncludes = True
					Exit For
				End If
			Next

			If foundIncludes Then

				' Output grows independently of the input index, since one #include can expand to
				' many lines; the extra 32 only sizes the initial capacity.
				Dim a As New ArrayList(block.Length + 32)
				Dim s As String
				Dim argArray() As String
				Dim argList As ArrayList
				Dim includeBlock() As String

				For n = 0 To block.Length - 1
					s = block(n)

					If IsIncludeStatement(block(n), keywordDefine, keywordArguments) Then

						Dim dfb As ComplexExprDefineBlock = LookupDefineBlock(keywordDefine)
						If dfb Is Nothing Then
							m_ErrorText = String.Format("A #define named '{0}' does not exist.", keywordDefine)
							GoTo ErrorExit
						End If

						' Set up argument list
						keywordArguments = keywordArguments.Substring(1, keywordArguments.Length - 2)
						argList = SplitIncludeArguments(keywordArguments)
						' The count must equal the define's declared argument count exactly; a
						' define with two arguments needs exactly two quoted strings.
						If argList.Count <> dfb.ArgumentCount Then
							m_ErrorText = String.Format("Incorrect number of argument to #include '{0}'; expecting {1} arguments, got {2}.", keywordDefine, dfb.ArgumentCount, argList.Count)
							GoTo ErrorExit
						End If

						ReDim argArray(argList.Count - 1)
						For n2 As Integer = 0 To argList.Count - 1
							Dim arg As String = CType(argList(n2), String)
							' Every argument must be a quoted string; the quotes are stripped
							' before it is substituted into the define.
							If Not IsQuotedString(arg) Then
								m_ErrorText = String.Format("Badly formed argument '{0}' to #include '{1}'; quotes are required for #include arguments.", arg, keywordDefine)
								GoTo ErrorExit
							End If
							argArray(n2) = RemoveQuotes(arg)
						Next

						' Apply arguments to #define 
						' to create inlined code
						' which will completely replace #include statement
						includeBlock = dfb.GenerateCode(argArray)

						' Now, this inline code might in turn
						' include other define blocks so we
						' have to check this and eventually parse
						' one more time.
						If Not ProcessIncludes(includeBlock) Then
							' The outer ErrorExit then sets m_ErrorIndex to this #include's index,
							' so an error inside expanded code is reported at the include line.
							GoTo ErrorExit
						End If

						' Finally add new code to the original array
						For n2 As Integer = 0 To includeBlock.Length - 1
							a.Add(includeBlock(n2))
						Next

					Else
						' Add this to hold pace with block insertions
						a.Add(s)
					End If

				Next

				' Replaces the caller's array with the expanded list; block now refers to a new
				' array.
				ReDim block(a.Count - 1)
				Array.Copy(a.ToArray(), block, a.Count)

			End If

			Return True

ErrorExit:
			m_ErrorIndex = n
			Return False

		End Function

#End Region ' #includes

#Region "Simple macros"

		''' <summary>
		''' Top-level pass over a macro source block. At depth 0 each non-empty statement must open
		''' one of four forms: a one-line function, compiled at once; a braced function or an
		''' object, whose lines are gathered until the depth returns to 0 on '}'; or a define block,
		''' stepped over until its #end. Each compiled macro or object is added to m_Macros as soon
		''' as it closes, and objects also go into m_Objects, so later definitions can use earlier
		''' object types. Returns False with m_ErrorText and m_ErrorIndex describing the first
		''' failure.
		''' </summary>
		Private Function ProcessMacros(ByVal block() As String, ByVal literals As ArrayList, ByVal proxies() As FunctionProxy) As Boolean

#Region "Input data structures, processing metadata"

			' Working cache
			Dim s As New ArrayList(16 + block.Length * 8)

			' Find macro defs first
			Dim returnType As String = ""
			Dim macroName As String = ""
			Dim argumentList As String = ""
			Dim keywordArguments As String = ""
			Dim level As Integer = 0
			' Added to m_ErrorIndex on exit when an index was recorded relative to a braced
			' function's own text rather than to block.
			Dim errorIndexOffset As Integer = 0
			Dim workingMacroType As WorkingBlockType = WorkingBlockType.OuterBlockStatement
			Dim macroBlockStartPos As Integer = 0

			Dim n As Integer
			Dim statement As String

#End Region ' Input data structures, processing metadata

#Region "Find all macro definitions, macro objects"

			For n = 0 To block.Length - 1
				statement = block(n)

				If statement.Length <> 0 Then

					If level = 0 Then

						If IsSimpleMacroDefinition(statement, returnType, macroName, argumentList, keywordArguments) Then

							Me.m_WorkingMacro = PrepareMacro(returnType, macroName, argumentList, literals, proxies)
							If m_WorkingMacro Is Nothing Then
								GoTo ErrorExit
							End If

							' One-line form: the keyword arguments text is cached in the macro and
							' its body is compiled immediately from that cache.
							m_WorkingMacro.Initialize(CreateMacroProcessor(m_WorkingMacro), keywordArguments) ' cache statement to avoid reparsing
							If Not ProcessSimpleMacroDefinition(m_WorkingMacro, m_WorkingMacro.ArgumentArray, Nothing) Then
								GoTo ErrorExit
							End If

							' Flags are computed only after the body has compiled, from the node
							' list held in Me.m_Nodes.
							SetMacroOptimizationFlags(m_WorkingMacro, Me.m_Nodes)
							m_Macros.Add(m_WorkingMacro)

						ElseIf IsExtendedMacroDefinition(statement, returnType, macroName, argumentList) Then

							' Braced function, object and define headers only record the block
							' kind and start line; the real work happens when the block closes.
							workingMacroType = WorkingBlockType.MacroDefinition
							macroBlockStartPos = n
							level += 1

						ElseIf IsObjectDefinition(statement, macroName) Then

							workingMacroType = WorkingBlockType.ObjectDefinition
							macroBlockStartPos = n
							level += 1

						ElseIf IsDefineBlock(statement, macroName, argumentList) Then

							workingMacroType = WorkingBlockType.DefineBlock
							macroBlockStartPos = n
							level += 1

						Else

							m_ErrorText = "Unrecognized statement."
							GoTo ErrorExit

						End If 'IsSimpleMacroDefinition

					Else

						' Inside a define block braces are not counted; only #end closes it.
						If workingMacroType = WorkingBlockType.DefineBlock Then

#Region "#define"

							If IsDefineBlockEnd(statement) Then
								level -= 1
							End If

#End Region ' #define

						Else

							If IsEndBlockStatement(statement) Then

#Region "Multi-statement blocks (extended (i.e. macro) and objects)"

								level -= 1

								' A negative depth means a '}' with no open block.
								If level < 0 Then
									m_ErrorText = "Block termination character ('}') found outside block."
									GoTo ErrorExit
								End If

								If level = 0 Then
									Select Case workingMacroType

										Case WorkingBlockType.MacroDefinition
											m_WorkingMacro = PrepareMacro(returnType, macroName, argumentList, literals, proxies)
											If m_WorkingMacro Is Nothing Then
												' Errors from PrepareMacro are reported at the
												' header line of the block.
												m_ErrorIndex = macroBlockStartPos
												GoTo ErrorExit
											End If
											' The body is the lines strictly between the header
											' and the closing '}', with the same arithmetic as for
											' define blocks.
											m_WorkingMacro.Initialize(CreateMacroProcessor(m_WorkingMacro), block, macroBlockStartPos + 1, n - macroBlockStartPos - 1)
											If Not ProcessExtendedMacroDefinition(m_WorkingMacro, m_WorkingMacro.ArgumentArray, Nothing) Then
												errorIndexOffset = macroBlockStartPos + 1
												GoTo ErrorExit
											End If
											SetMacroOptimizationFlags(m_WorkingMacro, Me.m_Nodes)
											m_Macros.Add(m_WorkingMacro)

										Case WorkingBlockType.ObjectDefinition
											' Object names must not collide with any built-in,
											' macro, object or keyword name.
											If Not IsNameOk(macroName) Then
												m_ErrorIndex = macroBlockStartPos
												GoTo ErrorExit
											End If
											Dim obj As ComplexExprObject = New ComplexExprObject(macroName)
											If Not ProcessObject(block, macroBlockStartPos + 1, n - macroBlockStartPos - 1, obj) Then
												GoTo ErrorExit
											End If
											m_Macros.Add(obj)
											' for compatibility
											ReDim Preserve m_Objects(m_ObjectCount)
											m_Objects(m_ObjectCount) = obj
											m_ObjectCount += 1
									End Select
								End If

#End Region ' Multi-statement blocks (extended (i.e. macro) and objects)

							Else
								' A body line that closes a nested block lowers the depth; if that
								' reaches 0 the definition would end on a line that
								' IsEndBlockStatement did not accept, and this is reported as an
								' error.
								If IsEndingBlockStatement(statement) Then
									' block termination encountered
									' without a block start required
									' for binary operators
									level -= 1
									If level < 0 Then
										m_ErrorText = "Block termination character ('}') found outside block."
										GoTo ErrorExit
									End If
									If level = 0 Then
										m_ErrorText = "Unexpected statement, expecting '}'."
										GoTo ErrorExit
									End If
								End If
								' Checked after the ending test, so a line that both closes and
								' opens a block leaves the depth unchanged.
								If IsStartingBlockStatement(statement) Then
									' block start encountered (i.e. for operators)
									level += 1
								End If
							End If

						End If 'DefineBlock

					End If 'level

				End If 'statement.length<>0

			Next 'n = 0 To block.Length - 1

			' Calling block check
			If level <> 0 Then
				' As in ProcessDefines, n is one past the end after the loop, so this points at
				' the last statement.
				n -= 1
				m_ErrorText = "Unexpected end of macros. Check for missing block termination character ('}')."
			Else
				' Exiting with success
				Return True
			End If

#End Region ' Find all macro definitions, macro objects

#Region "Exiting with error"

ErrorExit:
			' If error is found but error info not set locally, set it here
			If m_ErrorIndex < 0 Then
				m_ErrorIndex = n
			Else
				' An index already recorded is kept and shifted by errorIndexOffset, which stays 0
				' except after a failed braced function body.
				m_ErrorIndex += errorIndexOffset
			End If
			' Exiting with error
			Return False

#End Region ' Exiting with error

		End Function

		''' <summary>
		''' Builds a macro object from a header: checks the name, resolves the return type to -1 for
		''' complex, -2 for void or an index into m_Objects, then turns each comma-separated
		''' argument into a ComplexSymbol. Object types must already be in m_Objects, so an object
		''' has to be defined before any function that uses it. Returns Nothing with m_ErrorText set
		''' on any failure; the body is not compiled here.
		''' </summary>
		Private Function PrepareMacro(ByVal returnType As String, ByVal name As String, ByVal arguments As String, ByVal literals As ArrayList, ByVal proxies() As FunctionProxy) As ComplexExprMacro

#Region "Set up macro"

			Dim FoundByRefArgument As Boolean
			Dim ArrayRank As Integer
			Dim ArgumentObjectIndex As Integer

			If Not IsNameOk(name) Then
				Return Nothing
			End If

			' Set up return type
			Dim type As Integer
			' Member count per argument: 1 for complex, otherwise the member count of the object
			' type.
			Dim members As Integer
			If StringMatch(returnType, "complex") Then
				type = -1
			ElseIf StringMatch(returnType, "void") Then
				type = -2
			Else
				type = LookupObjectIndex(returnType)
				If type = NoMatch Then
					m_ErrorText = String.Format("Unknown return type '{0}' for function/method '{1}'.", returnType, name)
					Return Nothing
				End If
			End If

			' Set up argument list
			arguments = arguments.Substring(1, arguments.Length - 2)
			Dim ar As ArrayList = SplitArguments(arguments, True)

			' Set up macro
			Dim macro As ComplexExprMacro = New ComplexExprMacro(type, name, ar.Count, literals, proxies)
			If Not macro.ArgumentCount = 0 Then

#End Region ' Set up macro

#Region "Set up arguments"

				For n As Integer = 0 To macro.ArgumentCount - 1

					Dim arg As String = CType(ar(n), String)
					Dim identifier As String = ""
					Dim objectName As String = ""

					' IsValidMacroArgument splits one argument into the by-reference flag, type
					' name, identifier and array rank; ranks above 2 are rejected below.
					If Not IsValidMacroArgument(arg, FoundByRefArgument, objectName, identifier, ArrayRank) Then
						m_ErrorText = String.Format("Badly formed argument '{0}' for function/method '{1}'.", arg, name)
						Return Nothing
					End If
					If IsKeyword(identifier) Then
						m_ErrorText = String.Format("Badly formed argument '{0}' for function/method '{1}'. The name '{2}' is a keyword.", arg, name, identifier)
						Return Nothing
					End If
					If StringMatch(objectName, "complex") Then
						ArgumentObjectIndex = -1
						members = 1
					Else
						ArgumentObjectIndex = LookupObjectIndex(objectName)
						If ArgumentObjectIndex = NoMatch Then
							m_ErrorText = String.Format("Unknown argument type '{0}' for function/method '{1}'.", objectName, name)
							Return Nothing
						End If
						members = m_Objects(ArgumentObjectIndex).MemberCount
					End If
					If ArrayRank > 2 Then
						m_ErrorText = String.Format("Badly formed argument '{0}' for function/method '{1}'. The maximum array rank is 2.", arg, name)
						Return Nothing
					End If
					macro.ArgumentArray(n) = New ComplexSymbol(ArgumentObjectIndex, members, identifier, ArrayRank, FoundByRefArgument)

				Next

			End If

			Return macro

#End Region ' Set up arguments

		End Function

		''' <summary>
		''' Decides whether a new function or object name is free. It checks, in order, the one-,
		''' two- and three-argument built-in functions, non-inline special functions, special
		''' methods, visible macros, object names and keywords; the first conflict sets m_ErrorText
		''' and returns False.
		''' </summary>
		Private Function IsNameOk(ByVal name As String) As Boolean
			If _
			 LookupFunction1(name) <> NoMatch OrElse _
			 LookupFunction2(name) <> NoMatch OrElse _
			 LookupFunction3(name) <> NoMatch OrElse _
			 LookupNonInlineSpecialFunction(name) <> NoMatch OrElse _
			 LookupSpecialMethod(name) <> NoMatch Then
				' internal built-in function/method
				m_ErrorText = String.Format("A built-in function/method named '{0}' exists.", name)
				Return False
			End If
			If Not LookupMacro(name) Is Nothing Then
				' External function/method
				m_ErrorText = String.Format("A function/method with the name '{0}' exists.", name)
				Return False
			End If
			If LookupObjectIndex(name) <> NoMatch Then
				' Object name
				m_ErrorText = String.Format("An Object with the name '{0}' exists.", name)
				Return False
			End If
			If IsKeyword(name) Then
				' Keyword
				m_ErrorText = String.Format("The name '{0}' is a keyword.", name.ToLower)
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Compiles a one-line function: the whole body is the single expression in macro.Text(0),
		''' and its result type must equal the declared type, so a void return is rejected up front.
		''' The node list is the MacroBegin and argument setup from InitializeMacro, then the
		''' optimised expression's nodes, then MacroEnd from FinalizeMacro. Returns False with error
		''' text set on failure.
		''' </summary>
		Private Function ProcessSimpleMacroDefinition(ByVal macro As ComplexExprMacro, ByVal args() As ComplexSymbol, ByVal directive() As ArgumentProcessingDirective) As Boolean

			' Prepare cache
			Dim ar As New ArrayList(256)

			If macro.Type = -2 Then
				m_ErrorText = String.Format("Badly formed function '{0}'. Return type of this form of function definition may not be void.", macro.Name)
				Return False
			End If


#Region "Initialize macro with symbol table and arguments"

			InitializeMacro(macro, args, directive, ar)

#End Region ' Initialize macro with symbol table and arguments

#Region "Calculate output for existing eventual named arguments"

			Dim tree As ComplexExprTreeNode = GenerateTree(macro.Text(0))
			If tree Is Nothing Then

				' tree.Generate sets error info

				AppendToErrorText(String.Format("Badly formed definition of function/method '{0}'.", macro.Name))

			Else

				' Check for correct type of macro
				If tree.ResultType <> macro.Type Then
					' Type codes follow PrepareMacro, -1 for complex and an object index
					' otherwise; a complex expression in a function declared with an object type
					' fails here.
					m_ErrorText = String.Format("Return type does not match type of function '{0}'.", macro.Name)
				Else

					' Optimize example and fix all var addresses 
					tree = Optimize(tree)
					' Load appends the optimised tree's nodes to ar, after the prologue written by
					' InitializeMacro.
					tree.Load(ar)

#End Region ' Calculate output for existing eventual named arguments

#Region "Finish off macro"

					FinalizeMacro(macro, ar)

					Return True

#End Region ' Finish off macro

				End If

			End If

			Return False

		End Function

#End Region ' Simple macros

#Region "Extended macros"

		''' <summary>
		''' Compiles a braced function body line by line with ProcessBlock, inside the same
		''' MacroBegin/MacroEnd frame as a one-line function.
		''' </summary>
		Private Function ProcessExtendedMacroDefinition(ByVal macro As ComplexExprMacro, ByVal args() As ComplexSymbol, ByVal directive() As ArgumentProcessingDirective) As Boolean

			' Code cache
			Dim ar As New ArrayList(16 + macro.Text.Length * 8)

			InitializeMacro(macro, args, directive, ar)

			If Not ProcessBlock(macro.Text, 0, macro.Text.Length, ar) Then

				' tree.Generate sets error info

				AppendToErrorText(String.Format("Badly formed definition of function/method '{0}'.", macro.Name))

			Else

				' Set up macro closure
				' Add final fallthrough to handle
				' functions that do not return a value
				If Not (macro.Type = -2) Then
					' Void functions get no such node, so for them reaching MacroEnd after the
					' body is the normal exit.
					Dim node As New ComplexExprNode(ComplexExprNode.NodeType.RuntimeError)
					node.MessageString = String.Format("function '{0}' failed to return a value.", macro.Name)
					ar.Add(node)
				End If

				FinalizeMacro(macro, ar)

				Return True

			End If

			Return False

		End Function

#End Region ' Extended macros


#Region "Macro utilities"


		''' <summary>
		''' Starts a macro's node list and resets shared compile state: nodeArray is cleared,
		''' m_Proxies is taken from the macro, and m_SymbolTable is replaced by a new table holding
		''' only the arguments followed by the macro's literals. A MacroBegin node carrying that
		''' table is then appended, followed by setup nodes for the arguments.
		''' </summary>
		Private Sub InitializeMacro(ByVal macro As ComplexExprMacro, ByVal args() As ComplexSymbol, ByVal directive() As ArgumentProcessingDirective, ByVal nodeArray As ArrayList)

			' Cache work area to avoid thrashing
			' the GC when procesing many complex macros
			nodeArray.Clear()

			' Save proxy array
			m_Proxies = macro.Proxies

			' Make local symbol table for macro
			m_SymbolTable = New ComplexSymbolTable

			' Add arguments
			Dim n As Integer
			For n = 0 To macro.ArgumentCount - 1
				m_SymbolTable.Add(args(n))
			Next

			' Add literals
			m_SymbolTable.Add(macro.Literals)

			' Initialize macro with symbol table
			Dim macroNode As New ComplexExprNode(ComplexExprNode.NodeType.MacroBegin)
			macroNode.SymbolTable = m_SymbolTable
			nodeArray.Add(macroNode)

			' Take care of variableAssignments and PlaceholderInitializers 
			Dim argumentNode As ComplexExprNode
			' Arguments are emitted last to first, so with three arguments the nodes are for
			' arguments 2, 1, 0. With no directive array every argument gets a VariableAssignment;
			' with one, an argument whose directive is neither VariableAssignment nor
			' PlaceholderInitialize gets no node.
			For n = macro.ArgumentCount - 1 To 0 Step -1
				If directive Is Nothing OrElse directive(n) = ArgumentProcessingDirective.VariableAssignment Then
					argumentNode = New ComplexExprNode(ComplexExprNode.NodeType.VariableAssignment)
					argumentNode.Symbol = args(n)
					nodeArray.Add(argumentNode)
				ElseIf directive(n) = ArgumentProcessingDirective.PlaceholderInitialize Then
					argumentNode = New ComplexExprNode(ComplexExprNode.NodeType.PlaceholderInitialize)
					argumentNode.Symbol = args(n)
					nodeArray.Add(argumentNode)
				End If
			Next

		End Sub

		''' <summary>
		''' Must run after all body nodes are in nodeArray, since MacroEnd has to be the last node
		''' before ResetNodes processes the list.
		''' </summary>
		Private Sub FinalizeMacro(ByVal macro As ComplexExprMacro, ByVal nodeArray As ArrayList)

			' Set up macro closure
			' Add final fallthrough to handle
			' functions that do not return a value
			' to handle exit of block
			Dim macroNode As New ComplexExprNode(ComplexExprNode.NodeType.MacroEnd)
			nodeArray.Add(macroNode)

			ResetNodes(nodeArray)

		End Sub

		''' <summary>
		''' Marks, for each argument, whether it is never written in this macro's own body. The scan
		''' skips the first ArgumentCount+1 nodes, the size of the MacroBegin plus argument prologue
		''' that InitializeMacro writes with no directive, and it skips the final node. cr counts
		''' nested MacroBegin/MacroEnd pairs from inlined calls; writes are only checked at depth 0,
		''' where an inlined call whose symbol table takes the argument by reference also clears the
		''' flag.
		''' </summary>
		Private Sub SetMacroOptimizationFlags(ByVal macro As ComplexExprMacro, ByVal nodes() As ComplexExprNode)

			Dim n, n2 As Integer
			Dim cr As Integer
			Dim FoundSymbol As ComplexSymbol
			Dim nt As ComplexExprNode.NodeType

			' Default to true unless we find a reset or alias of one of the arguments
			' in which case we set the variable to false
			' The variable should stay true only if the argument is never assigned-to 

			For n = 0 To macro.ArgumentCount - 1
				macro.ArgumentOptimizationOk(n) = True
				FoundSymbol = macro.ArgumentArray(n)
				cr = 0
				' Note: this logic fails if the code is
				' written to alias any of the variables
				' at macro instantiation level.
				' But we don't have to worry about this,
				' since this creates very bad obfuscated code
				' and will not be used in any decent
				' programmign model.
				For n2 = macro.ArgumentCount + 1 To nodes.Length - 2
					' Example: a body "z = z*z" on argument z has a VariableAssignment for z at
					' depth 0 and clears its flag; the same assignment inside an inlined call's
					' body, at cr = 1, is ignored.
					nt = nodes(n2).Type
					If cr = 0 Then
						If nt = ComplexExprNode.NodeType.VariableAssignment OrElse nt = ComplexExprNode.NodeType.VariableLiteralAssignment OrElse nt = ComplexExprNode.NodeType.ByRefArgument Then
							If nodes(n2).Symbol Is FoundSymbol Then
								macro.ArgumentOptimizationOk(n) = False
								Exit For
							End If
						End If
					End If
					If nt = ComplexExprNode.NodeType.MacroBegin Then
						If cr = 0 Then
							' if declared as byref thern
							' it's not optimizable away
							' because the alias might be set
							' from outside the macro evaluation
							If nodes(n2).SymbolTable.IsByRefArgument(FoundSymbol) Then
								macro.ArgumentOptimizationOk(n) = False
								Exit For
							End If
						End If
						cr += 1
					ElseIf nt = ComplexExprNode.NodeType.MacroEnd Then
						cr -= 1
					End If
				Next
			Next

		End Sub

		''' <summary>
		''' Tries to compile a call to a visible macro starting at pos. index is the position right
		''' after the name, where the argument list's '(' must be; CompileMacro compiles the call
		''' and on success pos moves past the ')'. Example: s = "f(z)+1", pos = 0, name "f": index =
		''' 1, last = 3, pos becomes 4.
		''' </summary>
		Private Function ProcessMacro(ByVal s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode
			Dim macro As ComplexExprMacro
			macro = LookupMacro(s, pos)
			If Not macro Is Nothing Then
				Dim name As String = macro.Name
				Dim index As Integer = pos + name.Length
				Dim last As Integer = MatchingCloseParenthesisIndex(s, index)
				Dim result As ComplexExprTreeNode = CompileMacro(macro, s, index, last, errorFound, errorText)
				If Not result Is Nothing Then
					result.Resolved = True
					pos = last + 1
					Return result
				Else
					Return Nothing
				End If
			Else
				Dim name As String = ""
				' Without a matching macro, only text that looks like a call is reported as an
				' error; otherwise errorFound stays unset and Nothing means this is not a macro
				' call.
				If IsMethodCallStart(s, pos, name) Then
					errorFound = True
					errorText = String.Format("Function/method '{0}' not found or incorrect arguments.", name)
				End If
				Return Nothing
			End If
		End Function

#End Region ' Macro utilities

#Region "#defines, simple macros, extended macros, objects, methods, properties; member lookup"

		''' <summary>
		''' Finds a macro by name (pos &lt; 0) or as a call at pos, searching sets in priority
		''' order, built-ins, then user macros, then m_Macros, where the first match wins. While the
		''' built-in set is compiled it sees only itself, the user set sees built-ins and itself,
		''' and a local set sees all three, as outside macro compilation.
		''' </summary>
		Private Function LookupMacro(ByVal s As String, Optional ByVal pos As Integer = -1) As ComplexExprMacro
			If (m_CompilingMacro) Then
				Select Case m_Macros.Type
					Case ComplexExprMacros.MacroType.BuiltInMacros
#Region "m_CompilingMacro=True; m_Macros.Type=BuiltInMacros"
						Dim result As ComplexExprMacro
						result = LookupMacro(s, pos, m_Macros)
						If Not result Is Nothing Then
							Return result
						End If
#End Region ' m_CompilingMacro=True; m_Macros.Type=BuiltInMacros
					Case ComplexExprMacros.MacroType.MyMacros
#Region "m_CompilingMacro=True; m_Macros.Type=MyMacros"
						Dim result As ComplexExprMacro
						result = LookupMacro(s, pos, ComplexExprMacros.BuiltInMacros)
						If Not result Is Nothing Then
							Return result
						End If
						result = LookupMacro(s, pos, m_Macros)
						If Not result Is Nothing Then
							Return result
						End If
#End Region ' m_CompilingMacro=True; m_Macros.Type=MyMacros
					Case ComplexExprMacros.MacroType.LocalMacros
#Region "m_CompilingMacro=True; m_Macros.Type=LocalMacro"
						Dim result As ComplexExprMacro
						result = LookupMacro(s, pos, ComplexExprMacros.BuiltInMacros)
						If Not result Is Nothing Then
							Return result
						End If
						result = LookupMacro(s, pos, ComplexExprMacros.MyMacros)
						If Not result Is Nothing Then
							Return result
						End If
						result = LookupMacro(s, pos, m_Macros)
						If Not result Is Nothing Then
							Return result
						End If
#End Region ' m_CompilingMacro=True; m_Macros.Type=LocalMacro
				End Select
			Else
#Region "m_CompilingMacro=False"
				Dim result As ComplexExprMacro
				result = LookupMacro(s, pos, ComplexExprMacros.BuiltInMacros)
				If Not result Is Nothing Then
					Return result
				End If
				result = LookupMacro(s, pos, ComplexExprMacros.MyMacros)
				If Not result Is Nothing Then
					Return result
				End If
				result = LookupMacro(s, pos, m_Macros)
				If Not result Is Nothing Then
					Return result
				End If
#End Region ' m_CompilingMacro=False
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Scans one set in array order. With pos &lt; 0 the whole string is compared to each name;
		''' otherwise the name must match at pos and be followed by '('. A Nothing set or Macros
		''' array yields Nothing.
		''' </summary>
		Private Function LookupMacro(ByVal s As String, ByVal pos As Integer, ByVal macros As ComplexExprMacros) As ComplexExprMacro
			If Not macros Is Nothing AndAlso Not macros.Macros Is Nothing Then
				For n As Integer = 0 To macros.Macros.Length - 1
					Dim macro As ComplexExprMacro = macros.Macros(n)
					Dim name As String = macro.Name
					If pos < 0 Then
						If StringMatch(s, name) Then
							Return macro
						End If
					Else
						If StringMatch(s, pos, name) AndAlso IsOpenParenthesis(s, pos + name.Length) Then
							Return macro
						End If
					End If
				Next
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Same search order and scoping as LookupMacro, applied to define blocks;
		''' PrepareDefineBlock uses it to reject duplicate names and ProcessIncludes to resolve
		''' #include names.
		''' </summary>
		Private Function LookupDefineBlock(ByVal name As String) As ComplexExprDefineBlock
			If (m_CompilingMacro) Then
				Select Case m_Macros.Type
					Case ComplexExprMacros.MacroType.BuiltInMacros
#Region "m_CompilingMacro=True; m_Macros.Type=BuiltInMacros"
						Dim result As ComplexExprDefineBlock
						result = LookupDefineBlock(name, m_Macros)
						If Not result Is Nothing Then
							Return result
						End If
#End Region ' m_CompilingMacro=True; m_Macros.Type=BuiltInMacros
					Case ComplexExprMacros.MacroType.MyMacros
#Region "m_CompilingMacro=True; m_Macros.Type=MyMacros"
						Dim result As ComplexExprDefineBlock
						result = LookupDefineBlock(name, ComplexExprMacros.BuiltInMacros)
						If Not result Is Nothing Then
							Return result
						End If
						result = LookupDefineBlock(name, m_Macros)
						If Not result Is Nothing Then
							Return result
						End If
#End Region ' m_CompilingMacro=True; m_Macros.Type=MyMacros
					Case ComplexExprMacros.MacroType.LocalMacros
#Region "m_CompilingMacro=True; m_Macros.Type=LocalMacro"
						Dim result As ComplexExprDefineBlock
						result = LookupDefineBlock(name, ComplexExprMacros.BuiltInMacros)
						If Not result Is Nothing Then
							Return result
						End If
						result = LookupDefineBlock(name, ComplexExprMacros.MyMacros)
						If Not result Is Nothing Then
							Return result
						End If
						result = LookupDefineBlock(name, m_Macros)
						If Not result Is Nothing Then
							Return result
						End If
#End Region ' m_CompilingMacro=True; m_Macros.Type=LocalMacro
				End Select
			Else
#Region "m_CompilingMacro=False"
				Dim result As ComplexExprDefineBlock
				result = LookupDefineBlock(name, ComplexExprMacros.BuiltInMacros)
				If Not result Is Nothing Then
					Return result
				End If
				result = LookupDefineBlock(name, ComplexExprMacros.MyMacros)
				If Not result Is Nothing Then
					Return result
				End If
				result = LookupDefineBlock(name, m_Macros)
				If Not result Is Nothing Then
					Return result
				End If
#End Region ' m_CompilingMacro=False
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Linear scan of one set's Defines; Nothing when the set or the array is absent.
		''' </summary>
		Private Function LookupDefineBlock(ByVal name As String, ByVal macros As ComplexExprMacros) As ComplexExprDefineBlock
			If Not macros Is Nothing AndAlso Not macros.Defines Is Nothing Then
				For n As Integer = 0 To macros.Defines.Length - 1
					If StringMatch(name, macros.Defines(n).Name) Then
						Return macros.Defines(n)
					End If
				Next
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Returns an index into m_Objects, searched only below m_ObjectCount; PrepareMacro stores
		''' this index as a return type or argument type.
		''' </summary>
		Private Function LookupObjectIndex(ByVal s As String) As Integer
			For n As Integer = 0 To m_ObjectCount - 1
				If StringMatch(s, m_Objects(n).Name) Then
					Return n
				End If
			Next
			Return NoMatch
		End Function

		''' <summary>
		''' Positional form: the object name must match at pos and be followed by '('.
		''' </summary>
		Private Function LookupObjectIndex(ByVal s As String, ByVal pos As Integer) As Integer
			For n As Integer = 0 To m_ObjectCount - 1
				Dim objectName As String = m_Objects(n).Name
				If StringMatch(s, pos, objectName) AndAlso IsOpenParenthesis(s, pos + objectName.Length) Then
					Return n
				End If
			Next
			Return NoMatch
		End Function

		''' <summary>
		''' Rebuilds m_Objects from the object definitions visible to the current compile, in the
		''' order built-ins, user set, current set, after resetting m_ObjectCount to 0. While a
		''' shared set is compiled its own objects are not loaded here; ProcessMacros appends them
		''' as they are defined. m_GlobalObjectCount, the built-in plus user count, is updated only
		''' outside macro compilation. Example: 2 built-in, 3 user and 1 local object give c = 6 and
		''' m_Objects(0 To 5).
		''' </summary>
		Private Sub LoadObjects()
			Dim c As Integer = 0

			' Object lookup table

			If (m_CompilingMacro) Then
				Select Case m_Macros.Type
					Case ComplexExprMacros.MacroType.BuiltInMacros
					Case ComplexExprMacros.MacroType.MyMacros
						c = NumberOfObjectDefinitions(ComplexExprMacros.BuiltInMacros)
					Case ComplexExprMacros.MacroType.LocalMacros
						c = NumberOfObjectDefinitions(ComplexExprMacros.BuiltInMacros) + NumberOfObjectDefinitions(ComplexExprMacros.MyMacros)
				End Select
			Else
				m_GlobalObjectCount = NumberOfObjectDefinitions(ComplexExprMacros.BuiltInMacros) + NumberOfObjectDefinitions(ComplexExprMacros.MyMacros)
				c = NumberOfObjectDefinitions(ComplexExprMacros.BuiltInMacros) + NumberOfObjectDefinitions(ComplexExprMacros.MyMacros) + NumberOfObjectDefinitions(m_Macros)
			End If

			m_ObjectCount = 0
			' With no visible objects m_Objects is not reallocated, but m_ObjectCount is 0, so
			' object lookups find nothing.
			If Not c = 0 Then
				ReDim m_Objects(c - 1)
				If (m_CompilingMacro) Then
					Select Case m_Macros.Type
						Case ComplexExprMacros.MacroType.BuiltInMacros
						Case ComplexExprMacros.MacroType.MyMacros
							LoadObjects(ComplexExprMacros.BuiltInMacros)
						Case ComplexExprMacros.MacroType.LocalMacros
							LoadObjects(ComplexExprMacros.BuiltInMacros)
							LoadObjects(ComplexExprMacros.MyMacros)
					End Select
				Else
					LoadObjects(ComplexExprMacros.BuiltInMacros)
					LoadObjects(ComplexExprMacros.MyMacros)
					LoadObjects(m_Macros)
				End If
			End If

		End Sub

		''' <summary>
		''' Counts a set's objects, treating a missing set or a missing array as zero.
		''' </summary>
		Private Function NumberOfObjectDefinitions(ByVal macros As ComplexExprMacros) As Integer
			If Not macros Is Nothing AndAlso Not macros.Objects Is Nothing Then
				Return macros.Objects.Length
			Else
				Return 0
			End If
		End Function

#End Region ' #defines, simple macros, extended macros, objects, methods, properties


#End Region ' Method resolution


	End Class

End Namespace
