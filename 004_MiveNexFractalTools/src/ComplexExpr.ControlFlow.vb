Option Explicit On
Option Strict On

Imports MiveNex.LSystemTools
Imports MiveNex.ImageTools
Imports MiveNex.Geometry

Imports System.IO
Imports System.Math

Namespace MiveNex.FractalTools

REM ================================================================================
REM   ComplexExpr  (Complex Expression) Evaluator
REM ================================================================================

Partial Public Class ComplexExpr

REM ================================================================================

REM ================================================================================

    Private Sub GeneratePointsOnOscillator( _
            ByVal point As ComplexNumber(), _
            ByVal count As Integer, _
            ByVal amplitude As ComplexNumber, _
            ByVal frequency As ComplexNumber, _
            ByVal phaseDiff As Double, _
            ByVal shift As Double)

REM ================================================================================
REM   Generate 'count' points equally spaced in the curve parameter along the
REM   oscillator with the given amplitude, frequency and phase difference.
REM   The curve parameter starts at 'shift' parameter steps.
REM   Stores the points in point(0) to point(count - 1).
REM================================================================================

REM   Setup the oscillator
        Dim oscillator As New Oscillator( _
            amplitude.R, _
            amplitude.I, _
            frequency.R, _
            frequency.I, _
            phaseDiff _
            )
        
REM   Setup the indexing parameters
        Dim t As Double    REM Parameter along the curve
        Dim step_ As Double     REM Parameter step
        ' The points span one 2π period. For example, count 8 gives step = π/4. With count 0 the
        ' Double division yields Infinity without an exception, and the loop does not run.
        step_ = m_2Pi / count
        ' shift is measured in steps and may be fractional. With count 8 and shift 0.5, t starts
        ' at π/8.
        t = step_ * shift

REM   Draw through all the points
        For i As Integer = 0 To count - 1
            ' point must have at least count entries, because index count - 1 is written.
            Dim p As PointR = oscillator.CurvePoint(t + i * step_)
            point(i).R = p.X
            point(i).I = p.Y
        Next
    
    End Sub  REM GeneratePointsOnOscillator

REM ================================================================================

    Private Sub GeneratePointsOnRose( _
            ByVal point As ComplexNumber(), _
            ByVal count As Integer, _
            ByVal numerator As Integer, _
            ByVal denominator As Integer, _
            ByVal radius As Double, _
            ByVal shift As Double)

REM ================================================================================
REM   Generate 'count' points equally spaced in the curve parameter along the
REM   rose with the given numerator, denominator and radius.
REM   The curve parameter starts at 'shift' parameter steps.
REM   Stores the points in point(0) to point(count - 1).
REM================================================================================

REM   Setup the rose & its increment
        Dim period As Double = PI
        ' The period is π when numerator * denominator is odd, otherwise 2π. A negative odd
        ' product gives Mod -1, so it also keeps π. The product must fit in an Integer.
        If (numerator * denominator) Mod 2 = 0 Then
            period *= 2.0
        End If
        Dim rose As New Rose(numerator, denominator, radius)
        ' The parameter covers period * denominator in count steps. For example, numerator 1,
        ' denominator 2 and count 100 gives an even product, so step = 2π * 2 / 100.
        Dim step_ As Double = period * denominator / count
        ' shift is measured in steps and may be fractional. A shift of 0.5 starts halfway between
        ' two of the unshifted points.
        Dim t As Double = step_ * shift

REM   Draw the curve
        For i As Integer = 0 To count - 1
            ' point must have at least count entries, because index count - 1 is written.
            Dim p As PointR = rose.CurvePoint(t + i * step_)
            point(i).R = p.X
            point(i).I = p.Y
        Next

    End Sub

REM ================================================================================

    REM Process the block stream in 'block' starting at 
    REM line 'start' and going for 'count' lines.
    REM Returns True on success, False on failure.
    Private Function ProcessBlock( _
               ByVal block() As String, _
               ByVal start As Integer, _
               ByVal count As Integer, _
               ByVal nodeArray As ArrayList _
               ) As Boolean

REM   Setup parsing results
        Dim blockLevel As Integer = 0
        Dim blockType As WorkingBlockType = WorkingBlockType.OuterBlockStatement
        Dim caseList As New ArrayList(32)
        Dim elseIndex As Integer
        ' Block index of the opening line of the current outermost block.
        Dim index As Integer
        Dim line As String

        Dim i As Integer
        For i = start To start + count - 1

            REM   Get the line to process
            line = block(i)

            REM   Handle the BNF item
            REM      keyword | punctuation | expression

            REM   Skip blank lines
            If line.Length = 0 Then
            
            REM   --------------------------------------------------------------------------------------------------------
            REM   Handle a 'Switch' statement
            REM   --------------------------------------------------------------------------------------------------------
            ElseIf CompilerTools.IsSwitchStatement(line) Then
                ' Only the outermost opener starts a block record here. Nested openers just raise
                ' the level, and their bodies are compiled when this block recursively processes
                ' its own lines.
                If blockLevel = 0 Then
                    blockType = WorkingBlockType.SwitchStatement
                    ' Each top-level switch gets a fresh list because ProcessSwitchStatement
                    ' appends the end index to the list it is given.
                    caseList = New ArrayList(32)
                    index = i
                End If
                blockLevel += 1

            REM   --------------------------------------------------------------------------------------------------------
            REM   Handle a 'Case' statement
            REM   --------------------------------------------------------------------------------------------------------
            ElseIf CompilerTools.IsCaseStatement(line) Then
                ' A case at level 2 or deeper is left for the nested switch's own pass.
                If blockLevel = 0 Then
                    m_ErrorText = "Case statement found outside Switch statement."
                    GoTo ErrorIn_ProcessBlock
                ElseIf blockLevel = 1 Then
                    If blockType <> WorkingBlockType.SwitchStatement Then
                        m_ErrorText = "Case statement found outside Switch statement."
                        GoTo ErrorIn_ProcessBlock
                    End If
                    ' Only cases at level 1 belong to this switch. Deeper cases belong to a nested
                    ' switch and are collected when that switch's body is processed recursively.
                    caseList.Add(i)
                End If

            REM   --------------------------------------------------------------------------------------------------------
            REM   Handle a 'While' statement
            REM   --------------------------------------------------------------------------------------------------------
            ElseIf CompilerTools.IsWhileStatement(line) Then
                If blockLevel = 0 Then
                    blockType = WorkingBlockType.WhileStatement
                    index = i
                End If
                blockLevel += 1

            REM   --------------------------------------------------------------------------------------------------------
            REM   Handle a 'For' statement
            REM   --------------------------------------------------------------------------------------------------------
            ElseIf CompilerTools.IsForStatement(line) Then
                If blockLevel = 0 Then
                    blockType = WorkingBlockType.ForStatement
                    index = i
                End If
                blockLevel += 1

            REM   --------------------------------------------------------------------------------------------------------
            REM   Handle an 'If' statement
            REM   --------------------------------------------------------------------------------------------------------
            ElseIf CompilerTools.IsIfStatement(line) Then
                If blockLevel = 0 Then
                    blockType = WorkingBlockType.IfStatement
                    index = i
                    ' -1 means no else has been seen yet.
                    elseIndex = -1
                End If
                blockLevel += 1

            REM   --------------------------------------------------------------------------------------------------------
            REM   Handle an 'Else' statement
            REM   --------------------------------------------------------------------------------------------------------
            ElseIf CompilerTools.IsElseIfStatement(line) OrElse _
                   CompilerTools.IsElseStatement(line) Then
                If blockLevel = 0 Then
                    m_ErrorText = "Else statement found without matching If statement."
                    GoTo ErrorIn_ProcessBlock
                ElseIf blockLevel = 1 Then
                    If blockType <> WorkingBlockType.IfStatement _
                    AndAlso blockType <> WorkingBlockType.IfElseStatement Then
                        m_ErrorText = "Else statement found without matching If statement."
                        GoTo ErrorIn_ProcessBlock
                    End If
                    ' Only the first else at level 1 is recorded. Any later else or else-if lines
                    ' at this level belong to the chain that ProcessIfElseStatement handles by
                    ' rewriting the first else-if into an if, so they are passed over here.
                    If blockType = WorkingBlockType.IfStatement Then
                        blockType = WorkingBlockType.IfElseStatement
                        elseIndex = i
                    End If
                End If

            REM   --------------------------------------------------------------------------------------------------------
            REM   We found a '}' to close off a sub-block
            REM   --------------------------------------------------------------------------------------------------------
            ElseIf CompilerTools.IsEndBlockStatement(line) Then

                REM   Closing off some sort of sub-block
                blockLevel -= 1
                If blockLevel < 0 Then
                    m_ErrorText = "Block termination character ('}') found outside block."
                    GoTo ErrorIn_ProcessBlock
                End If

                REM   Process the sub-block
                If blockLevel = 0 Then
                    ' The outermost block has closed, so its whole span from index to i is
                    ' compiled recursively by the matching handler.
                    Select Case blockType
                    Case WorkingBlockType.OuterBlockStatement
                        m_ErrorText = "Block termination character ('}') found outside block."
                        GoTo ErrorIn_ProcessBlock
                    Case WorkingBlockType.IfStatement
                        If Not ProcessIfStatement(block, index, i, nodeArray) Then
                            GoTo ErrorIn_ProcessBlock
                        End If
                    Case WorkingBlockType.IfElseStatement
                        If Not ProcessIfElseStatement( _
                                block, index, elseIndex, i, nodeArray _
                                ) Then
                            GoTo ErrorIn_ProcessBlock
                        End If
                    Case WorkingBlockType.WhileStatement
                        If Not ProcessWhileStatement(block, index, i, nodeArray) Then
                            GoTo ErrorIn_ProcessBlock
                        End If
                    Case WorkingBlockType.ForStatement
                        If Not ProcessForStatement(block, index, i, nodeArray) Then
                            GoTo ErrorIn_ProcessBlock
                        End If
                    Case WorkingBlockType.SwitchStatement
                        If Not ProcessSwitchStatement( _
                                block, index, caseList, i, nodeArray _
                                ) Then
                            GoTo ErrorIn_ProcessBlock
                        End If
                    End Select
                    ' Reset so that the following top-level statements are compiled directly
                    ' again.
                    blockType = WorkingBlockType.OuterBlockStatement
                End If

            REM   --------------------------------------------------------------------------------------------------------
            REM   All other statements not in a block
            REM   --------------------------------------------------------------------------------------------------------
            Else

                REM   Process a statement
                If blockLevel = 0 Then
                    ' Lines inside an open block are skipped here and compiled when that block
                    ' closes.
                    If blockType = WorkingBlockType.OuterBlockStatement Then
                        If Not ProcessOtherStatement(line, nodeArray) Then
                            GoTo ErrorIn_ProcessBlock
                        End If
                    End If
                End If

            End If

        Next i

REM   Check that we did everything properly
        If blockLevel <> 0 OrElse blockType <> WorkingBlockType.OuterBlockStatement Then
            ' After the loop, i is start + count, one past the range. Stepping back tags the last
            ' line of the range.
            i -= 1
            m_ErrorText = "Unexpected end of program. Check for missing block termination character ('}')."
            GoTo ErrorIn_ProcessBlock
        End If

        Return True
REM   ----------------------------------------------------------------------------------

ErrorIn_ProcessBlock:
        REM   <--- Error processing occured at index i
        REM   Tag the error line, if it hasn't been tagged already
        If m_ErrorIndex < 0 Then
            ' A negative m_ErrorIndex means no line has been tagged yet. The innermost failure
            ' tags its line first, and each outer level keeps that tag while it unwinds.
            m_ErrorIndex = i
        End If
        Return False

REM   ----------------------------------------------------------------------------------
    End Function REM ProcessBlock

REM   ================================================================================

    REM Process the 'count' lines of text in block(start) thru block(start + count - 1)
    REM into the fields of 'obj'.
    REM Returns true on success, false on failure.
    Private Function ProcessObject( _
               ByVal block() As String, _
               ByVal start As Integer, _
               ByVal count As Integer, _
               ByVal obj As ComplexExprObject _
               ) As Boolean

REM   Setup parsing results
        Dim i As Integer  REM True overall index
        Dim j As Integer
        Dim line As String
        Dim parts() As String
        Dim name As String

        For i = start To start + count - 1

            REM   Get the line to process
            line = block(i)
            If line.Length = 0 Then  REM Continue on blank line
                Continue For
            End If

            REM   Break the line up into its parts
            parts = Split(line, "|")
            
            REM   Scan thru the possibly many input variables
            REM   to verify that they are all a single valid
            REM   variable name.
            If parts.Length = 0 Then
                ' Lines with no parts add no member.
                Continue For
            End If
            For j = 0 To parts.Length - 1

                REM   Verify that this is a valid indentifier name
                name = parts(j).Trim()
                ' An empty field, as in "a||b", is rejected rather than skipped.
                If name.Length = 0 Then
                    m_ErrorText = _
                        String.Format("Missing field name in Object '{0}'.", obj.Name)
                    GoTo ErrorIn_ProcessObject
                End If
                ' The identifier check comes first, so the keyword message is given only for
                ' well-formed names.
                If Not CompilerTools.IsValidIdentifierName(name) Then
                    m_ErrorText = _
                        String.Format( _
                        "Badly formed field name '{0}' in Object '{1}'. The field name must be a valid identifier.", _
                        name, _
                        obj.Name)
                    GoTo ErrorIn_ProcessObject
                End If
                If CompilerTools.IsKeyword(name) Then
                    m_ErrorText = _
                        String.Format( _
                        "Badly formed field name '{0}' in Object '{1}'. The name '{0}' is a keyword.", _
                        name, _
                        obj.Name)
                    GoTo ErrorIn_ProcessObject
                End If

                REM   Store the name into the input list
                parts(j) = name

            Next j

            REM   Add this to the object
            obj.AddMember(parts)

        Next i

REM   Check that we did everything properly
        If obj.Members Is Nothing Then
            ' Tagged directly, because i has run past the body. The line before the body is start
            ' - 1.
            m_ErrorIndex = start - 1
            m_ErrorText = _
                String.Format("The Object '{0}' has no fields.", obj.Name)
            GoTo ErrorIn_ProcessObject
        End If

        Return True
REM   ----------------------------------------------------------------------------------

ErrorIn_ProcessObject:
        REM   <--- Error processing occured at index i
        REM   Tag the error line, if it hasn't been tagged already
        If m_ErrorIndex < 0 Then
            ' i is the line whose field failed.
            m_ErrorIndex = i
        End If
        Return False

REM   ----------------------------------------------------------------------------------
    End Function REM ProcessObject
    
REM ================================================================================

    REM Process a while statement.
    REM  Returns True on success, False on failure.
    Private Function ProcessWhileStatement( _
               ByVal block() As String, _
               ByVal indexWhile As Integer, _
               ByVal indexEndWhile As Integer, _
               ByVal nodeArray As ArrayList _
               ) As Boolean

REM   Extract the conditional expression
        Dim line As String = block(indexWhile)
        ' A while line is "while " + expression + " {". For example, "while x < 3 {" has length
        ' 13, so the expression is Substring(6, 5), which is "x < 3".
        Dim exprStart As Integer = 6  REM While statement is 6 chars long
        Dim exprLen As Integer = line.Length - 8  REM The '{' is not part of the expression, so leave it off
        Dim expr As String = line.Substring(exprStart, exprLen)

REM   Generate code for the conditional expression
        REM  Save the position at the start of the next set of instructions
        Dim indexStart As Integer = nodeArray.Count
        REM   Generate the expression
        Dim node As ComplexExprTreeNode = GenerateTree(expr)
        REM   Push a new record item
        m_LoopRecordStack.Push()
        ' The record was pushed before this check, so the error path's Pop stays balanced.
        If node Is Nothing Then
            AppendToErrorText("Badly formed While statement conditional expression.")
            m_ErrorIndex = indexWhile  REM Error on the while line
            GoTo ErrorIn_ProcessWhileStatement
        End If
        REM    The root node must return a single complex value
        If node.ResultType() <> -1 Then
            m_ErrorText = "Badly formed While statement conditional expression. The While statement conditional expression cannot return an object."
            m_ErrorIndex = indexWhile  REM Error on the while line
            GoTo ErrorIn_ProcessWhileStatement
        End If
        REM   Optimize the expression
        node = Optimize(node)
        REM   Load the expression instructions
        node.Load(nodeArray)
        REM   Add the conditional branch node
        Dim nodeCB As New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch)
        REM   Store the node initially in the break nodes
        m_LoopRecordStack.AddBreakNode(nodeCB)
        ' The conditional branch is registered with the break nodes. The end-of-loop index patched
        ' in below therefore also becomes its target, and a failing condition leaves the loop.
        nodeArray.Add(nodeCB)

REM   Generate code for the while block
        If Not ProcessBlock(block, indexWhile + 1, indexEndWhile - indexWhile - 1, nodeArray) Then
            AppendToErrorText("Badly formed While statement block.")
            GoTo ErrorIn_ProcessWhileStatement
        End If

REM   Add the unconditional branch node to go back to the start to check the condition
        Dim nodeUB As New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch)
        ' Jumps back to the first instruction of the condition, so the condition is re-tested on
        ' every pass.
        nodeUB.Info.BranchIndex = indexStart
        nodeArray.Add(nodeUB)

REM   Add target instruction to the end of the while statement
        m_LoopRecordStack.UpdateBreakNodes(nodeArray.Count) REM Now add the target instruction to the break nodes
        ' Continue nodes go back to the first condition instruction, so the condition is
        ' re-evaluated.
        m_LoopRecordStack.UpdateContinueNodes(indexStart) REM Now add the target instruction to the continue nodes
        ' Popped only after patching. Nested loops have already pushed and popped their own
        ' records inside the body.
        m_LoopRecordStack.Pop()
        Return True
REM   ----------------------------------------------------------------------------------

ErrorIn_ProcessWhileStatement:
        m_LoopRecordStack.Pop()
        Return False

REM   ----------------------------------------------------------------------------------
    End Function REM ProcessWhileStatement

REM ================================================================================

    REM Process a 'for' statement.
    REM Returns True on success, False on failure.
    Private Function ProcessForStatement(ByVal block() As String, ByVal indexFor As Integer, ByVal indexEndFor As Integer, ByVal nodeArray As ArrayList) As Boolean

REM   Extract the conditional expression
        Dim line As String = block(indexFor)
        ' A for line is "for " + arguments + " {". For example, "for a, b, c {" has length 13, so
        ' the arguments are Substring(4, 7), which is "a, b, c".
        Dim exprStart As Integer = 4  REM For statement is 4 chars long
        Dim exprLen As Integer = line.Length - 6  REM The '{' is not part of the expression, so leave it off
        Dim expr As String = line.Substring(exprStart, exprLen)
        ' The three arguments are the initialization, the condition and the iteration, in that
        ' order.
        Dim strList As ArrayList = CompilerTools.SplitArguments(expr, True)

REM   Create a mini-block for the 'for' statement condition expressions
        REM   Initialization, condition, iteration
        m_LoopRecordStack.Push()
        ' The record was pushed before this check, so the error path's Pop stays balanced.
        If strList.Count <> 3 Then
            m_ErrorText = "Badly formed For statement arguments; expecting 3 comma separated expressions."
            m_ErrorIndex = indexFor  REM Error on the 'for' line
            GoTo ErrorIn_ProcessForStatement
        End If
        ' Copied into a String array so that the initialization and iteration can each be compiled
        ' by ProcessBlock as a one-line block, at index 0 and index 2. The condition at index 1
        ' goes through GenerateTree instead.
        Dim exprBlock(2) As String
        Array.Copy(strList.ToArray(), exprBlock, 3)

REM   Generate code for the for block initialization
        If Not ProcessBlock(exprBlock, 0, 1, nodeArray) Then
            AppendToErrorText("Badly formed For statement initialization.")
            ' Overwrites whatever ProcessBlock tagged. That would be index 0 of exprBlock, which
            ' is not a line of block.
            m_ErrorIndex = indexFor  REM Error on the 'for' line
            GoTo ErrorIn_ProcessForStatement
        End If

REM   Generate code for the conditional expression
        REM  Save the position at the start of the next set of instructions
        REM   This points to the 'for statement condition' instructions
        Dim indexStartCondition As Integer = nodeArray.Count
        REM   Generate the expression
        Dim node As ComplexExprTreeNode = GenerateTree(CType(strList(1), String))
        If node Is Nothing Then
            AppendToErrorText("Badly formed For statement conditional expression.")
            m_ErrorIndex = indexFor  REM Error on the 'for' line
            GoTo ErrorIn_ProcessForStatement
        End If
        REM    The root node must return a single complex value
        If node.ResultType() <> -1 Then
            m_ErrorText = "Badly formed For statement conditional expression. The For statement conditional expression cannot return an object."
            m_ErrorIndex = indexFor  REM Error on the 'for' statement line
            GoTo ErrorIn_ProcessForStatement
        End If
        REM   Optimize the expression
        node = Optimize(node)
        REM   Load the expression instructions
        node.Load(nodeArray)
        REM   Add the conditional branch node
        Dim nodeCB As New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch)
        REM   Store the node initially in the break nodes
        m_LoopRecordStack.AddBreakNode(nodeCB)
        nodeArray.Add(nodeCB)

REM   Generate code for the for block
        If Not ProcessBlock(block, indexFor + 1, indexEndFor - indexFor - 1, nodeArray) Then
            AppendToErrorText("Badly formed For statement block.")
            GoTo ErrorIn_ProcessForStatement
        End If

REM   Generate code for the iteration expression
        REM  Save the position at the start of the next set of instructions
        REM   This points to the 'for statement iteration' instructions
        REM   If any continue instructions are found, they will branch to here
        Dim indexStartIteration As Integer = nodeArray.Count
        ' The iteration is emitted after the body, and continue nodes target it. A continue
        ' therefore still runs the iteration before the condition is tested again.
        If Not ProcessBlock(exprBlock, 2, 1, nodeArray) Then
            AppendToErrorText("Badly formed For statement iteration.")
            m_ErrorIndex = indexFor  REM Error on the 'for' statement line
            GoTo ErrorIn_ProcessForStatement
        End If

REM   Add the unconditional branch node to go back to start 'for statement condition' instructions
        Dim nodeUB As New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch)
        ' Branches back to the condition, not to the initialization, which was emitted before
        ' indexStartCondition and so runs only once.
        nodeUB.Info.BranchIndex = indexStartCondition
        nodeArray.Add(nodeUB)

REM   Add target instruction to the end of the for statement
        m_LoopRecordStack.UpdateBreakNodes(nodeArray.Count) REM Now add the target instruction to the break nodes
        m_LoopRecordStack.UpdateContinueNodes(indexStartIteration) REM Now add the target instruction to the continue nodes
        m_LoopRecordStack.Pop()
        Return True
REM   ----------------------------------------------------------------------------------

ErrorIn_ProcessForStatement:
        m_LoopRecordStack.Pop()
        Return False

REM   ----------------------------------------------------------------------------------
    End Function REM ProcessForStatement

REM ================================================================================

    REM Process an if statement.
    REM Returns True on success, False on failure.
    Private Function ProcessIfStatement(ByVal block() As String, ByVal indexIf As Integer, ByVal indexEndIf As Integer, ByVal nodeArray As ArrayList) As Boolean

REM   Extract the conditional expression
        Dim line As String = block(indexIf)
        ' An if line is "if " + expression + " {". For example, "if x {" has length 6, so the
        ' expression is Substring(3, 1), which is "x".
        Dim exprStart As Integer = 3  REM If statement is 3 chars long
        Dim exprLen As Integer = line.Length - 5  REM The '{' is not part of the expression, so leave it off
        Dim expr As String = line.Substring(exprStart, exprLen)
        
REM   Generate code for the conditional expression
        REM   Generate the expression
        Dim node As ComplexExprTreeNode = GenerateTree(expr)
        If node Is Nothing Then
            AppendToErrorText("Badly formed If statement conditional expression.")
            m_ErrorIndex = indexIf  REM Error on the 'if' line
            Return False
        End If
        REM    The root node must return a single complex value
        If node.ResultType() <> -1 Then
            m_ErrorText = "Badly formed If statement conditional expression. The If statement conditional expression cannot return an object."
            m_ErrorIndex = indexIf  REM Error on the 'if' statement line
            Return False
        End If
        REM   Optimize the expression
        node = Optimize(node)

REM   Check for a constant conditional expression
        If node.IsLiteral() Then

REM     Process the enclosed block only if it evaluates to true
            If node.Node.Literal.R <> 0.0 Then
                ' Only the real part decides a constant condition. A nonzero value inlines the
                ' body with no branch. Zero emits nothing, and the body's lines are never compiled
                ' or checked.
                If Not ProcessBlock(block, indexIf + 1, indexEndIf - indexIf - 1, nodeArray) Then
                    AppendToErrorText("Badly formed If statement block.")
                    Return False
                End If
            End If

REM     Return success
            Return True

REM   Otherwise code the regular if statement
        End If

REM   Load the expression instruction
        node.Load(nodeArray)

REM   Add the conditional branch node
        Dim nodeCB As New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch)
        ' Its target is patched to the first instruction after the body, which is where control
        ' goes when the condition is false.
        nodeArray.Add(nodeCB)

REM   Generate code for the if block
        If Not ProcessBlock(block, indexIf + 1, indexEndIf - indexIf - 1, nodeArray) Then
            AppendToErrorText("Badly formed If statement block.")
            Return False
        End If

REM   Add target instruction to the end of the if statement
        nodeCB.Info.BranchIndex = nodeArray.Count
        Return True

REM   ----------------------------------------------------------------------------------
    End Function REM ProcessIfStatement

REM ================================================================================

    REM Process an if/else statement.
    REM Returns True on success, False on failure.
    Private Function ProcessIfElseStatement(ByVal block() As String, ByVal indexIf As Integer, ByVal indexElse As Integer, ByVal indexEndIf As Integer, ByVal nodeArray As ArrayList) As Boolean

REM   Extract the conditional expression
        Dim line As String = block(indexIf)
        ' This is the same layout as a plain if line: "if " + expression + " {".
        Dim exprStart As Integer = 3  REM If statement is 3 chars long
        Dim exprLen As Integer = line.Length - 5  REM The '{' is not part of the expression, so leave it off
        Dim expr As String = line.Substring(exprStart, exprLen)
        
REM   Generate code for the conditional expression
        REM   Generate the expression
        Dim node As ComplexExprTreeNode = GenerateTree(expr)
        If node Is Nothing Then
            AppendToErrorText("Badly formed If statement conditional expression.")
            m_ErrorIndex = indexIf  REM Error on the 'if' line
            Return False
        End If
        REM    The root node must return a single complex value
        If node.ResultType() <> -1 Then
            m_ErrorText = "Badly formed If statement conditional expression. The If statement conditional expression cannot return an object."
            m_ErrorIndex = indexIf  REM Error on the 'if' statement line
            Return False
        End If
        REM   Optimize the expression
        node = Optimize(node)

REM   Check for a constant conditional expression
        If node.IsLiteral() Then
            REM   Generate only the 'if' statement or 'else' statement
            REM   depending on the value of the literal
            REM     Evaluate the literal
            If node.Node.Literal.R <> 0.0 Then
                ' With a constant true condition, only the if body is compiled, from indexIf + 1
                ' to indexElse - 1, and the else part is never compiled or checked.
                If Not ProcessBlock(block, indexIf + 1, indexElse - indexIf - 1, nodeArray) Then
                    AppendToErrorText("Badly formed If statement block.")
                    Return False
                End If
            Else
                If CompilerTools.IsElseIfStatement(block(indexElse)) Then
                    REM   Generate a new statement for the else statement
                    REM   with "else " removed from it
                    Dim newBlock As String = block(indexElse)
                    ' Drops the five characters of "else ", so "else if x {" becomes "if x {". The
                    ' block array is shared with every caller, so the original text is put back on
                    ' both exit paths.
                    block(indexElse) = newBlock.Substring(5)
                    ' The count reaches indexEndIf so that the closing '}' ends the rewritten if.
                    ' That line then goes through ProcessBlock like any top-level if, and any
                    ' further else-if lines in the chain are picked up by that recursion.
                    If Not ProcessBlock(block, indexElse, indexEndIf - indexElse + 1, nodeArray) Then
                        block(indexElse) = newBlock
                        Return False
                    End If
                    REM   Store the block back where it was
                    block(indexElse) = newBlock
                Else
                    REM   Process the Else block normally
                    If Not ProcessBlock(block, indexElse + 1, indexEndIf - indexElse - 1, nodeArray) Then
                        AppendToErrorText("Badly formed Else statement block.")
                        Return False
                    End If
                End If
            End If

REM     Return success
            Return True

REM   Otherwise code the if/then/else statement
        End If

REM   Load the expression instructions
        node.Load(nodeArray)

REM   Add the conditional branch node
        Dim nodeCB As New ComplexExprNode(ComplexExprNode.NodeType.ConditionalBranch)
        ' Its target is set after the unconditional branch below is added, so a false condition
        ' lands on the first else instruction.
        nodeArray.Add(nodeCB)

REM   Generate code for the if block
        If Not ProcessBlock(block, indexIf + 1, indexElse - indexIf - 1, nodeArray) Then
            AppendToErrorText("Badly formed If statement block.")
            Return False
        End If

REM   Add the unconditional branch node
        Dim nodeUB As New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch)
        ' Ends the if body by jumping over the else code. Its target is patched once the else
        ' block is emitted.
        nodeArray.Add(nodeUB)

REM   Add target branch instruction to the end of the if block
        REM   This sets the Else Block branch if the conditional is false;
        REM   which terminates with the unconditional branch that gets set below
        nodeCB.Info.BranchIndex = nodeArray.Count

REM   Generate code for the else block
        If CompilerTools.IsElseIfStatement(block(indexElse)) Then
            REM   Generate a new statement for the else statement
            REM   with "else " removed from it
            Dim newBlock As String = block(indexElse)
            ' The original line is restored on both exit paths because block is shared with the
            ' callers.
            block(indexElse) = newBlock.Substring(5)
            ' Same else-if rewrite as the constant case. The count includes the closing '}' at
            ' indexEndIf.
            If Not ProcessBlock(block, indexElse, indexEndIf - indexElse + 1, nodeArray) Then
                block(indexElse) = newBlock
                Return False
            End If
            REM   Store the block back where it was
            block(indexElse) = newBlock
        Else
            REM   Process the Else block normally
            If Not ProcessBlock(block, indexElse + 1, indexEndIf - indexElse - 1, nodeArray) Then
                AppendToErrorText("Badly formed Else statement block.")
                Return False
            End If
        End If

REM   Add target branch instruction to the end of the else block
        nodeUB.Info.BranchIndex = nodeArray.Count
        Return True

REM   ----------------------------------------------------------------------------------
    End Function REM ProcessIfElseStatement

REM ================================================================================

    REM Process the cases for a switch statement.
    REM indexSwitch = index in block() where the 'switch' statement occurs
    REM indexArray() = array of indices in block() where 'case' statements occur
    REM indexEndSwitch = index in block() where the closing '}' of the switch statement resides
    REM nodeArray = array where instructions are to be stored.
    REM Returns True on success, False on failure.
    Private Function ProcessSwitchStatement(ByVal block() As String, ByVal indexSwitch As Integer, ByVal indexArray As ArrayList, ByVal indexEndSwitch As Integer, ByVal nodeArray As ArrayList) As Boolean

REM   Get the number of entries in the case array
        Dim count As Integer = indexArray.Count

REM   If there are no case statements, report an error
        If count <= 0 Then
            m_ErrorText = "The Switch statement must contain at least 1 case statement."
            m_ErrorIndex = indexSwitch  REM Error on the 'switch' line
            GoTo ErrorIn_ProcessSwitchStatement
        End If

REM   Verify that the initial section of the block
REM   contains no code.
        Dim i, i2, i3 As Integer
        ' indexArray(0) is the line of the first case. Everything between the switch line and that
        ' case must be blank.
        For i = indexSwitch + 1 To CType(indexArray(0), Integer) - 1
            ' Only blank lines may appear before the first case.
            If block(i).Length <> 0 Then
                m_ErrorText = "The Switch statement cannot contain statements prior to 1st case statement."
                m_ErrorIndex = i
                GoTo ErrorIn_ProcessSwitchStatement
            End If
        Next i

REM   Append a Case(End) value at the end of the array to signifiy the end of the block
        indexArray.Add(indexEndSwitch)

REM   Extract the switch index expression
        Dim line As String = block(indexSwitch)
        ' A switch line is "switch " + expression + " {". For example, "switch x {" has length 10,
        ' so the expression is Substring(7, 1), which is "x".
        Dim exprStart As Integer = 7  REM Switch statement is 7 chars long
        Dim exprLen As Integer = line.Length - 9  REM The '{' is not part of the expression, so leave it off
        Dim expr As String = line.Substring(exprStart, exprLen)

REM   Generate code for the conditional expression
        REM   Generate the expression
        Dim node As ComplexExprTreeNode = GenerateTree(expr)
        If node Is Nothing Then
            AppendToErrorText("Badly formed Switch statement expression.")
            m_ErrorIndex = indexSwitch  REM Error on the 'switch' line
            GoTo ErrorIn_ProcessSwitchStatement
        End If
        REM    The root node must return a single complex value
        If node.ResultType() <> -1 Then
            m_ErrorText = "Badly formed Switch statement expression. The Switch statement expression cannot return an object."
            m_ErrorIndex = indexSwitch  REM Error on the 'switch' line
            Return False
        End If
        REM   Optimize the expression
        node = Optimize(node)

REM   Check for a constant switch expression
        If node.IsLiteral() Then

REM     Process the element with the given literal value, if it exists
            REM   First make sure the switch index doesn't go out
            REM   of the bounds of the case switch statement array
            Dim sw As Integer = CType(node.Node.Literal.R, Integer)
            ' CType rounds the real part to the nearest integer, with halves going to even (2.5
            ' becomes 2, 3.5 becomes 4). The imaginary part is ignored. A value outside 0 to
            ' SwitchMax skips the match loop and goes straight to the else search.
            If sw >= 0 AndAlso sw <= SwitchMax Then
                REM   Loop thru the element statements to find the matching case block
                Dim block1, block2 As Integer
                Dim caseValue() As Integer
                Dim ci As Integer
                ' count excludes the end index appended above, so indexArray(i + 1) is always
                ' valid.
                Dim n0 As Integer = count - 1
                For i = 0 To n0
                    block1 = CType(indexArray(i), Integer)
                    block2 = CType(indexArray(i + 1), Integer)
                    ' The case list is parsed again in each pass. Both the match search and the
                    ' else search report their own parse errors.
                    caseValue = CaseExpressionValue(block(block1))
                    If caseValue Is Nothing Then
                        REM   <--- CaseExpressionValue has set the error value
                        m_ErrorIndex = block1
                        Return False
                    End If
                    For ci = 0 To caseValue.Length - 1
                        ' The first case that lists sw is the one compiled, and no other case body
                        ' is emitted.
                        If caseValue(ci) = sw Then
                            REM   Process the switch statement block, then return
                            If Not ProcessBlock(block, block1 + 1, block2 - block1 - 1, nodeArray) Then
                                AppendToErrorText("Badly formed Case statement block.")
                                Return False
                            End If
                            REM   Return success
                            Return True
                        End If
                    Next ci
                Next i
            End If

REM       Not found; search thru the else statements, if they exist
            Dim n3 As Integer = count - 1
            ' This search also runs when sw was in range but matched no case. With no match and no
            ' else case, nothing is emitted and the switch still succeeds.
            For i = 0 To n3
                i2 = CType(indexArray(i), Integer)
                i3 = CType(indexArray(i + 1), Integer)
                Dim caseValue() As Integer = CaseExpressionValue(block(i2))
                If caseValue Is Nothing Then
                    REM   <--- CaseExpressionValue has set the error value
                    m_ErrorIndex = i2
                    Return False
                End If
                ' SwitchMax + 1 is the value CaseExpressionValue returns for "case else".
                If caseValue.Length = 1 AndAlso caseValue(0) = SwitchMax + 1 Then
                    REM   Process the switch statement block, then return
                    If Not ProcessBlock(block, i2 + 1, i3 - i2 - 1, nodeArray) Then
                        AppendToErrorText("Badly formed Case statement block.")
                        Return False
                    End If
                    REM   Return success
                    Return True
                End If
            Next i

REM       No corresponding switch statement found
            Return True

REM     Otherwise code the regular case statement process instructions
        End If

REM   --(1) Load the switch conditional expression instructions
        node.Load(nodeArray)

REM   --(2) Load the case branch node
        Dim nodeSW As New ComplexExprNode(ComplexExprNode.NodeType.Switch)
        ' New Integer(SwitchMax) gives indices 0 to SwitchMax, which is 1024 slots, one for each
        ' legal case value. The else value 1024 never indexes it because it is diverted before
        ' this loop.
        nodeSW.SwitchIndex = New Integer(SwitchMax) {}
        nodeArray.Add(nodeSW)

REM   --(3) Generate code for each of the Case blocks
        Dim blockList As New ArrayList(32)
        Dim elseIndex As Integer = -1
        Dim branchNode As ComplexExprNode
        Dim switchIndices() As Integer
        Dim switchBlock1, switchBlock2 As Integer
        Dim unc As ComplexExprNode
        For i = 0 To count - 1
            REM   Get the switch case index values
            switchBlock1 = CType(indexArray(i), Integer)
            switchBlock2 = CType(indexArray(i + 1), Integer)
            switchIndices = CaseExpressionValue(block(switchBlock1))
            If switchIndices Is Nothing Then
                REM   <--- CaseExpressionValue has set the error value
                m_ErrorIndex = switchBlock1
                Return False
            End If
            REM   Now map the switch indices into their instruction block targets
            REM   But first check for a Case:(Else) value
            If switchIndices.Length = 1 AndAlso switchIndices(0) = SwitchMax + 1 Then
                REM   Save the place in the instruction array where we must set the else statement index 
                REM   to point at the next free instruction
                elseIndex = nodeArray.Count
            Else
                REM   Process the switch indices into their code blocks
                For k As Integer = 0 To switchIndices.Length - 1
                    ' Each listed value maps to the first instruction of this case's body. A value
                    ' listed in more than one case ends up pointing at the last such case.
                    nodeSW.SwitchIndex(switchIndices(k)) = nodeArray.Count
                Next
            End If

REM     Generate code for the case block
            If Not ProcessBlock(block, switchBlock1 + 1, switchBlock2 - switchBlock1 - 1, nodeArray) Then
                AppendToErrorText("Badly formed Case statement block.")
                GoTo ErrorIn_ProcessSwitchStatement
            End If

REM     Generate an unconditional branch node to the end of the switch statement instruction block
            unc = New ComplexExprNode(ComplexExprNode.NodeType.UnconditionalBranch)
            ' Every case ends with a branch past the switch, so control never falls through into
            ' the next case.
            nodeArray.Add(unc)
            blockList.Add(unc)
        
        Next i

REM   backpatch all the unconditional switch statement branches
        For i = 0 To blockList.Count - 1
            ' The end index is known only after all cases are emitted, so the branches are patched
            ' here.
            branchNode = CType(blockList(i), ComplexExprNode)
            branchNode.Info.BranchIndex = nodeArray.Count
        Next i

REM   Point to the start of the else block or
REM   the end of the entire switch block, whichever is appropriate
        If elseIndex >= 0 Then
            ' The switch's default target is the else block's first instruction, or the end of the
            ' switch when there is no else case.
            nodeSW.Info.BranchIndex = elseIndex
        Else
            nodeSW.Info.BranchIndex = nodeArray.Count
        End If

REM   Success
        Return True

REM   ----------------------------------------------------------------------------------

ErrorIn_ProcessSwitchStatement:
        Return False

REM   ----------------------------------------------------------------------------------
    End Function REM ProcessSwitchStatement

REM ================================================================================

    REM Parse the case() substring of the given switch statement
    REM caseStatment is usually "case (expression, expression, ...): {"
    REM This function returns the integer expression values as a zero-based 
    REM integer array.
    REM If and error occurs, m_ErrorText is set and 'Nothing' is returned.
    REM Therefore, 'Nothing' is not a valid return type for a parsed expression.
    Private Function CaseExpressionValue(ByVal caseStatement As String) As Integer()

REM   Get the case() substring
        Dim start As Integer = 4  REM Start after the "case"
        ' Everything after "case". Only one leading space is removed below.
        Dim len As Integer = caseStatement.Length - 4
        Dim expr As String = caseStatement.Substring(start, len)

REM   Ignore the leading whitespace from the case expression, if it exists
        If expr(0) = " "c Then
            expr = expr.Substring(1)
        End If

REM   Get the string listing of the case expressions
        Dim exprList As ArrayList = CompilerTools.SplitArguments(expr, True)
        ' An empty case expression list is reported here rather than by the else or value checks.
        If exprList.Count = 0 Then
            m_ErrorText = "Missing Case expression."
            Return Nothing
        End If

REM   Check the special 'else' case
        If exprList.Count = 1 AndAlso CType(exprList(0), String) = "else" Then
REM     Return in 'switch' value as 1024, which was set aside
REM     to represent the case:(else) block.
            Dim val(0) As Integer
            ' Returned as a single-element array, which callers test for with Length = 1.
            val(0) = SwitchMax + 1
            Return val
        End If

REM   The case expression(s) must resolve to an integer constant.
REM   Calculate each exprssion value and store it as an Integer.
REM   In this way we check whether the case expression(s) reduce to an integer constant value.
REM   If not, an error has occured and we report it.
        Dim queryExpr As String
        Dim queryInt As Integer
        Dim newNode As ComplexExprTreeNode
        ' Values are kept in the same order as the comma-separated expressions.
        Dim resultArray(exprList.Count - 1) As Integer  REM Collect the Integer() return value here
REM   Loop thru each comma separate case expression
        For j As Integer = 0 To exprList.Count - 1
REM   Generate the case expression
            queryExpr = CType(exprList(j), String)
            newNode = GenerateTree(queryExpr)
            If newNode Is Nothing Then
                AppendToErrorText("Badly formed Case expression.")
                Return Nothing
            End If
            REM    The root node must return a single complex value
            If newNode.ResultType() <> -1 Then
                m_ErrorText = CaseExpressionError(queryExpr)
                Return Nothing
            End If
REM     Optimize the expression
            newNode = Optimize(newNode)

REM   The expression must resolve to a literal
            If Not newNode.IsLiteral() Then
                m_ErrorText = CaseExpressionError(queryExpr)
                Return Nothing
            End If

REM   The imaginary value must evaluate to zero, and the real value
REM   must be an integer
            If newNode.Node.Literal.I <> 0.0 Then
                m_ErrorText = CaseExpressionError(queryExpr)
                Return Nothing
            End If
            queryInt = CType(newNode.Node.Literal.R, Integer)
            ' CType rounds, so a non-integer fails this comparison. For example, 3.0 gives 3 and
            ' passes, while 2.5 gives 2 and 2 <> 2.5 is rejected.
            If queryInt <> newNode.Node.Literal.R Then
                m_ErrorText = CaseExpressionError(queryExpr)
                Return Nothing
            End If

REM   Again, check that the value evaluates to a "case-able" entry
REM   Integers only between 0 to SwitchMax.
REM   NOTE:  We've already trapped for the 'case (Else)' condition,
REM          where Else = SwitchMax + 1
            If queryInt < 0 OrElse queryInt > SwitchMax Then
                ' The range check comes after the integer checks. A literal 1024 is rejected here,
                ' so it cannot pose as the else marker.
                m_ErrorText = String.Format( _
                        "The Case value '{0}' is outside the acceptable range of 0 to {1}.", _
                        queryInt, _
                        SwitchMax)
                Return Nothing
            End If

REM   Store the index in the result array
            resultArray(j) = queryInt

        Next j
REM   Return the processed index array
        Return resultArray

    End Function REM CaseExpressionValue

REM ================================================================================

    REM Returns the case expression error string
    Private Function CaseExpressionError(ByVal expr As String) As String
        ' The message spans two lines, joined by vbCrLf.
        Return String.Format( _
                    "The Case expression '{0}' does not resolve to an integer constant." & vbCrLf & _
                    "The Case expression must resolve to an integer constant between 0 and {1}.", _
                    expr, _
                    SwitchMax)
    End Function REM CaseExpressionError

REM ================================================================================

End Class

End Namespace
