' Enables and shows a page's option and data-file controls from expressions, and parses Page,
' Divider and Option blocks into specs. The Compile*Expr methods hand each expression to
' CompileInlineExpr. It either stores a direct comparison (an option index, an operator and a
' number) on the spec, or raises the page's EvalRequired flag. UpdateEnabled and UpdateVisible
' read that flag to decide whether a literal table must be built. For each spec they then run the
' stored comparison through EvaluateInlineExpr or hand the text to the complex expression
' evaluator. The Create* parsers read "name = value" lines between a header index and an end
' index. On failure they return Nothing and leave a message in m_ErrorText and a line in
' m_ErrorIndex.
Imports System.Text.RegularExpressions

Imports MiveNex.Utilities.CommonTools
Imports MiveNex.LSystemTools
Imports MiveNex.FractalTools.Processing.FunctionTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Public Class ProcessingInstructionsProperties
  Implements System.ICloneable

#Region " Constructors & ICloneable "

#End Region

#Region " Private Data "

#End Region

#Region " Inline Option Dependencies "

#Region " Update Enabled Property "

  ''' <summary>
  ''' Recomputes Enabled for each option and data file on the named page whose Enabled expression is
  ''' non-empty; specs with an empty expression are not touched. Inline specs use their stored
  ''' comparison, and the rest are evaluated in full, where a nonzero real part means enabled.
  ''' </summary>
  Public Sub UpdateEnabled(ByVal pageName As String)

    ' A page that cannot be found (Nothing) is handled as if full evaluation were needed.
    Dim spec As PageSpec = LookupPageSpec(pageName)

    Dim literals As ArrayList = Nothing
    ' The literal table is built only when some expression on the page fell back to full
    ' evaluation. When the flag is clear, CompileInlineExpr inlined each expression compiled for
    ' this page, so literals stays Nothing. If LoadLiterals fails, the sub exits and no control is
    ' changed.
    If spec Is Nothing OrElse spec.EnabledExprEvalRequired Then
      literals = DefaultLiteralArray.Clone
      PrepareToAdd(literals, CountLiterals)
      If Not LoadLiterals(literals) Then Exit Sub
    End If

    Dim z As ComplexNumber
    For i As Integer = 0 To OptionSpecs.Count - 1
      Dim optionSpec As OptionSpec = OptionSpecs(i)
      If optionSpec.PageName = pageName AndAlso optionSpec.EnabledExpr.Length <> 0 Then
        Dim enabled As Boolean = True
        If optionSpec.EnabledInline Then
          ' The inline path reads the current value of the option at the stored index and does no
          ' parsing.
          enabled = EvaluateEnabledExpr(optionSpec)
        Else
          ' If evaluation fails, enabled keeps its initial True. Only the real part is tested, so
          ' a result of 0.5+0i enables the control and 0+2i disables it.
          If m_ComplexExpr.Evaluate(optionSpec.EnabledExpr, literals, z) Then
            enabled = z.R <> 0
          End If
        End If
        ' The caption, details and preview controls are optional, and each present one follows the
        ' main control's state.
        optionSpec.Control.Enabled = enabled
        If optionSpec.CaptionControl IsNot Nothing Then
          optionSpec.CaptionControl.Enabled = enabled
        End If
        If optionSpec.DetailsControl IsNot Nothing Then
          optionSpec.DetailsControl.Enabled = enabled
        End If
        If optionSpec.PreviewControl IsNot Nothing Then
          optionSpec.PreviewControl.Enabled = enabled
        End If
      End If
    Next

    ' Data files follow the same rules, but only their single Control is updated.
    For i As Integer = 0 To DataFileSpecs.Count - 1
      Dim dataFileSpec As DataFileSpec = DataFileSpecs(i)
      If dataFileSpec.PageName = pageName AndAlso dataFileSpec.EnabledExpr.Length <> 0 Then
        Dim enabled As Boolean = True
        If dataFileSpec.EnabledInline Then
          enabled = EvaluateEnabledExpr(dataFileSpec)
        Else
          If m_ComplexExpr.Evaluate(dataFileSpec.EnabledExpr, literals, z) Then
            enabled = z.R <> 0
          End If
        End If
        dataFileSpec.Control.Enabled = enabled
      End If
    Next

  End Sub

#End Region '  Update Enabled Property

#Region " Update Visible Property "

  ''' <summary>
  ''' Has the same structure as UpdateEnabled, but the result goes into IsVisible instead of any
  ''' control. Literal loading is governed by VisibleExprEvalRequired, which is separate from the
  ''' Enabled flag.
  ''' </summary>
  Public Sub UpdateVisible(ByVal pageName As String)

    Dim spec As PageSpec = LookupPageSpec(pageName)

    Dim literals As ArrayList = Nothing
    If spec Is Nothing OrElse spec.VisibleExprEvalRequired Then
      literals = DefaultLiteralArray.Clone
      PrepareToAdd(literals, CountLiterals)
      ' If the literals fail to load, the sub exits and every IsVisible value is left as it was.
      If Not LoadLiterals(literals) Then Exit Sub
    End If

    Dim z As ComplexNumber
    For i As Integer = 0 To OptionSpecs.Count - 1
      Dim optionSpec As OptionSpec = OptionSpecs(i)
      If optionSpec.PageName = pageName AndAlso optionSpec.VisibleExpr.Length <> 0 Then
        Dim visible As Boolean = True
        If optionSpec.VisibleInline Then
          visible = EvaluateVisibleExpr(optionSpec)
        Else
          ' A failed evaluation leaves visible at True, and a nonzero real part means visible.
          If m_ComplexExpr.Evaluate(optionSpec.VisibleExpr, literals, z) Then
            visible = z.R <> 0
          End If
        End If
        optionSpec.IsVisible = visible
      End If
    Next

    For i As Integer = 0 To DataFileSpecs.Count - 1
      Dim dataFileSpec As DataFileSpec = DataFileSpecs(i)
      If dataFileSpec.PageName = pageName AndAlso dataFileSpec.VisibleExpr.Length <> 0 Then
        Dim visible As Boolean = True
        If dataFileSpec.VisibleInline Then
          visible = EvaluateVisibleExpr(dataFileSpec)
        Else
          If m_ComplexExpr.Evaluate(dataFileSpec.VisibleExpr, literals, z) Then
            visible = z.R <> 0
          End If
        End If
        dataFileSpec.IsVisible = visible
      End If
    Next

  End Sub

#End Region '  Update Visible Property

#Region " Condition Inline Expr "

  ''' <summary>
  ''' Tries to reduce an expression to one comparison of an option against a number, so it can be
  ''' evaluated without the expression engine. Four patterns are tried in order, and the first whose
  ''' checks pass wins. On success it writes exprInline, exprOption, exprOperator and exprValue and
  ''' leaves exprEvalRequired alone. On failure only exprEvalRequired is set to True. Because
  ''' nothing here sets a flag back to False, one expression that cannot be inlined keeps its page's
  ''' flag raised.
  ''' </summary>
  Private Sub CompileInlineExpr(ByVal literals As ArrayList, _
                                ByVal expr As String, _
                                ByRef exprEvalRequired As Boolean, _
                                ByRef exprInline As Boolean, _
                                ByRef exprOption As Integer, _
                                ByRef exprOperator As ComparisonOperator, _
                                ByRef exprValue As Double)

    Dim i As Integer
    ' The bare true form needs an existing Boolean option and compiles to option <> 0, so a
    ' current value of 1 gives true.
    Dim m As Match = reOptionTrueExpr.Match(expr)
    If m.Success Then
      Dim name As String = m.Groups("name").Value
      i = LookupOptionSpecIndex(name)
      ' An unknown name, or in the next check a non-Boolean option, falls back to full evaluation.
      If i < 0 Then GoTo evalRequired
      Dim spec As OptionSpec = OptionSpecs(i)
      If spec.Type <> OptionSpecType.BooleanOption Then GoTo evalRequired
      exprInline = True
      exprOption = i
      exprOperator = ComparisonOperator.NotEqualTo
      exprValue = 0
      Exit Sub
    End If

    ' The false form follows the same checks and compiles to option = 0, so a current value of 0
    ' gives true.
    m = reOptionFalseExpr.Match(expr)
    If m.Success Then
      Dim name As String = m.Groups("name").Value
      i = LookupOptionSpecIndex(name)
      If i < 0 Then GoTo evalRequired
      Dim spec As OptionSpec = OptionSpecs(i)
      If spec.Type <> OptionSpecType.BooleanOption Then GoTo evalRequired
      exprInline = True
      exprOption = i
      exprOperator = ComparisonOperator.EqualTo
      exprValue = 0
      Exit Sub
    End If

    ' In the first comparison form, the operator and the value are stored as matched, with no
    ' reordering.
    m = reOptionComparisonExpr1.Match(expr)
    If m.Success Then
      Dim name As String = m.Groups("name").Value
      i = LookupOptionSpecIndex(name)
      If i < 0 Then GoTo evalRequired
      Dim spec As OptionSpec = OptionSpecs(i)
      ' These four option types are never inlined; they always go to full evaluation.
      Select Case spec.Type
        Case OptionSpecType.SamplePointValueOption, _
             OptionSpecType.ColorOption, _
             OptionSpecType.ColorSetOption, _
             OptionSpecType.OptionDivider
          GoTo evalRequired
      End Select
      Dim op As String = m.Groups("operator").Value
      Dim val As String = m.Groups("value").Value

      ' get exprValue from val - might be a literal value,
      ' might be try to be a double value already...
      Dim literal As ComplexExpr.ComplexSymbol = LookupLiteral(val, literals)
      ' A literal must be a single real value to be inlined; an array or a value with an imaginary
      ' part falls back to full evaluation. Text that is not a literal is read with Double.Parse,
      ' using the invariant culture.
      Dim [double] As Double
      If literal Is Nothing Then
        Try : [double] = Double.Parse(val, System.Globalization.CultureInfo.InvariantCulture)
        Catch : GoTo evalRequired
        End Try
      Else
        If literal.IsArray Then GoTo evalRequired
        If literal.Data.I <> 0 Then GoTo evalRequired
        [double] = literal.Data.R
      End If

      exprInline = True
      exprOption = i
      ' The looked-up operator is stored unchecked, and any operator outside the six that
      ' EvaluateInlineExpr handles makes it return False.
      exprOperator = LookupComparisonOperator(op)
      exprValue = [double]
      Exit Sub
    End If

    ' The second comparison form uses the same name, operator and value groups, but its operator
    ' is mirrored before it is stored.
    m = reOptionComparisonExpr2.Match(expr)
    If m.Success Then
      Dim name As String = m.Groups("name").Value
      i = LookupOptionSpecIndex(name)
      If i >= 0 Then
        Dim spec As OptionSpec = OptionSpecs(i)
        Select Case spec.Type
          Case OptionSpecType.SamplePointValueOption, _
               OptionSpecType.ColorOption, _
               OptionSpecType.ColorSetOption, _
               OptionSpecType.OptionDivider
          ' The value is resolved as literal-or-number, as in the branch above. Any failure, an
          ' excluded type or an unknown name leaves the Select and falls through to evalRequired.
          Case Else
            Dim op As String = m.Groups("operator").Value
            Dim val As String = m.Groups("value").Value

            ' get exprValue from val - might be a literal value,
            ' might be try to be a double value already...
            Dim literal As ComplexExpr.ComplexSymbol = LookupLiteral(val, literals)
            Dim [double] As Double
            If literal Is Nothing Then
              Try : [double] = Double.Parse(val, System.Globalization.CultureInfo.InvariantCulture)
              Catch : Exit Select
              End Try
            Else
              If literal.IsArray Then Exit Select
              If literal.Data.I <> 0 Then Exit Select
              [double] = literal.Data.R
            End If

            exprInline = True
            exprOption = i
            exprOperator = LookupComparisonOperator(op)
            exprValue = [double]
            ' Mirroring turns a matched > with value 3 into option < 3, the same reading as "3 >
            ' option" with the option placed on the left. = and <> read the same either way and
            ' are left unchanged.
            Select Case exprOperator
              Case ComparisonOperator.EqualTo
                ' nop
              Case ComparisonOperator.GreaterThan
                exprOperator = ComparisonOperator.LessThan
              Case ComparisonOperator.GreaterThanOrEqualTo
                exprOperator = ComparisonOperator.LessThanOrEqualTo
              Case ComparisonOperator.LessThan
                exprOperator = ComparisonOperator.GreaterThan
              Case ComparisonOperator.LessThanOrEqualTo
                exprOperator = ComparisonOperator.GreaterThanOrEqualTo
              Case ComparisonOperator.NotEqualTo
                ' nop
            End Select
            Exit Sub
        End Select
      End If
    End If

' Reached by GoTo from any failed check, or by falling through when no pattern matched.
evalRequired:

    exprEvalRequired = True

  End Sub

  ''' <summary>
  ''' Compiles the option's Enabled expression into its Enabled* fields; a fallback raises its
  ''' page's EnabledExprEvalRequired. Both the page flag and the spec fields are updated because
  ''' ByRef arguments are written back after the call. The spec's page must already be registered.
  ''' </summary>
  Private Sub CompileEnabledExpr(ByVal spec As OptionSpec, _
                                 ByVal literals As ArrayList)

    Dim pageSpec As PageSpec = LookupPageSpec(spec.PageName)
    CompileInlineExpr(literals, _
                      spec.EnabledExpr, _
                      pageSpec.EnabledExprEvalRequired, _
                      spec.EnabledInline, _
                      spec.EnabledComparisonOption, _
                      spec.EnabledComparisonOperator, _
                      spec.EnabledComparisonValue)

  End Sub

  ''' <summary>
  ''' The Visible counterpart, which fills the Visible* fields and raises VisibleExprEvalRequired on
  ''' fallback.
  ''' </summary>
  Private Sub CompileVisibleExpr(ByVal spec As OptionSpec, _
                                 ByVal literals As ArrayList)

    Dim pageSpec As PageSpec = LookupPageSpec(spec.PageName)
    CompileInlineExpr(literals, _
                      spec.VisibleExpr, _
                      pageSpec.VisibleExprEvalRequired, _
                      spec.VisibleInline, _
                      spec.VisibleComparisonOption, _
                      spec.VisibleComparisonOperator, _
                      spec.VisibleComparisonValue)

  End Sub

  ''' <summary>
  ''' The DataFileSpec overload shares the page flag with the options on the same page, so either
  ''' kind of fallback forces literal loading for both.
  ''' </summary>
  Private Sub CompileEnabledExpr(ByVal spec As DataFileSpec, _
                                 ByVal literals As ArrayList)

    Dim pageSpec As PageSpec = LookupPageSpec(spec.PageName)
    CompileInlineExpr(literals, _
                      spec.EnabledExpr, _
                      pageSpec.EnabledExprEvalRequired, _
                      spec.EnabledInline, _
                      spec.EnabledComparisonOption, _
                      spec.EnabledComparisonOperator, _
                      spec.EnabledComparisonValue)

  End Sub

  ''' <summary>
  ''' The DataFileSpec Visible overload, with the same shared page flag as the Enabled one.
  ''' </summary>
  Private Sub CompileVisibleExpr(ByVal spec As DataFileSpec, _
                                 ByVal literals As ArrayList)

    Dim pageSpec As PageSpec = LookupPageSpec(spec.PageName)
    CompileInlineExpr(literals, _
                      spec.VisibleExpr, _
                      pageSpec.VisibleExprEvalRequired, _
                      spec.VisibleInline, _
                      spec.VisibleComparisonOption, _
                      spec.VisibleComparisonOperator, _
                      spec.VisibleComparisonValue)

  End Sub

  ''' <summary>
  ''' Compares the current value of the option at the stored index with the stored number. Ordered
  ''' and equality tests need a zero imaginary part, while NotEqualTo is true whenever the imaginary
  ''' part is nonzero. For example, 2+0i with LessThan 3 gives True, and 2+1i gives False for
  ''' EqualTo 2 but True for NotEqualTo 2.
  ''' </summary>
  Private Function EvaluateInlineExpr(ByVal exprOption As Integer, _
                                      ByVal exprOperator As ComparisonOperator, _
                                      ByVal exprValue As Double) As Boolean

    ' The index was captured at compile time, so it stays correct only while OptionSpecs keeps the
    ' same order.
    Dim z As ComplexNumber = OptionSpecs(exprOption).CurrentValue

    Select Case exprOperator
      Case ComparisonOperator.EqualTo
        If z.R <> exprValue OrElse z.I <> 0 Then Return False
      Case ComparisonOperator.NotEqualTo
        If z.R = exprValue AndAlso z.I = 0 Then Return False
      Case ComparisonOperator.LessThanOrEqualTo
        ' The Not (a <= b) form makes a NaN real part fail every ordered test, because any
        ' comparison with NaN is false.
        If Not (z.R <= exprValue) OrElse z.I <> 0 Then Return False
      Case ComparisonOperator.LessThan
        If Not (z.R < exprValue) OrElse z.I <> 0 Then Return False
      Case ComparisonOperator.GreaterThanOrEqualTo
        If Not (z.R >= exprValue) OrElse z.I <> 0 Then Return False
      Case ComparisonOperator.GreaterThan
        If Not (z.R > exprValue) OrElse z.I <> 0 Then Return False
      ' An unrecognised operator counts as false.
      Case Else
        Return False
    End Select

    Return True

  End Function

  ''' <summary>
  ''' These four wrappers pass the matching set of stored comparison fields to EvaluateInlineExpr.
  ''' </summary>
  Private Function EvaluateEnabledExpr(ByVal spec As OptionSpec) As Boolean
    Return EvaluateInlineExpr(spec.EnabledComparisonOption, _
                              spec.EnabledComparisonOperator, _
                              spec.EnabledComparisonValue)
  End Function

  Private Function EvaluateVisibleExpr(ByVal spec As OptionSpec) As Boolean
    Return EvaluateInlineExpr(spec.VisibleComparisonOption, _
                              spec.VisibleComparisonOperator, _
                              spec.VisibleComparisonValue)
  End Function

  Private Function EvaluateEnabledExpr(ByVal spec As DataFileSpec) As Boolean
    Return EvaluateInlineExpr(spec.EnabledComparisonOption, _
                             spec.EnabledComparisonOperator, _
                             spec.EnabledComparisonValue)
  End Function

  Private Function EvaluateVisibleExpr(ByVal spec As DataFileSpec) As Boolean
    Return EvaluateInlineExpr(spec.VisibleComparisonOption, _
                              spec.VisibleComparisonOperator, _
                              spec.VisibleComparisonValue)
  End Function

#End Region '  Condition Inline Expr

#End Region '  Inline Option Dependencies

#Region " CreatePage(), CreateDivider(), CreateOptionSpec() "

  ''' <summary>
  ''' Parses the lines strictly between the header and end indices as Caption and Parent
  ''' assignments. It returns a new PageSpec, or Nothing with the error text and line recorded.
  ''' </summary>
  Private Function CreatePage(ByVal block() As String, _
                              ByVal indexPage As Integer, _
                              ByVal indexEndPage As Integer) As PageSpec

    Dim retVal As PageSpec = Nothing

    ' indexProperty is also the line reported on error, so it starts at the header, where an
    ' empty-block error points.
    Dim indexProperty As Integer = indexPage   ' ;_errorIndex

    ' For example, a header at 10 with its end at 11 gives 11 - 10 - 1 = 0 property lines, so the
    ' block is empty.
    If indexEndPage - indexPage - 1 <= 0 Then
      m_ErrorText = "Empty Page block."
      GoTo gotError
    End If

    retVal = New PageSpec

    For indexProperty = indexPage + 1 To indexEndPage - 1
      Dim str As String = block(indexProperty)

      ' get string name
      Dim index_eq As Integer = str.IndexOf("="c)
      If index_eq < 0 Then
        m_ErrorText = "Badly formed assignment."
        GoTo gotError
      End If
      Dim str_name As String = str.Substring(0, index_eq).Trim
      Dim str_value As String = str.Substring(index_eq + 1).Trim
      If str_name.Length = 0 OrElse str_value.Length = 0 Then
        m_ErrorText = "Badly formed assignment."
        GoTo gotError
      End If

      ' Property names are case-insensitive, and a repeated name overwrites the earlier value.
      Select Case str_name.ToLower
        Case "caption"
          If Not IsQuotedString(str_value) Then
            m_ErrorText = "Quotes required for Caption value."
            GoTo gotError
          End If
          retVal.Name = RemoveQuotes(str_value).Trim
        Case "parent"
          If Not IsQuotedString(str_value) Then
            m_ErrorText = "Quotes required for Parent value."
            GoTo gotError
          End If
          retVal.Parent = RemoveQuotes(str_value).Trim
        Case Else
          m_ErrorText = "Badly formed statement in Page block."
          GoTo gotError
      End Select

    Next

    ' After a completed loop indexProperty equals indexEndPage, so it is reset to point at the
    ' header for the checks after the loop.
    If retVal.Name.Length = 0 Then
      indexProperty = indexPage           ' ;_errorIndex
      m_ErrorText = "Missing Caption in Page block."
      GoTo gotError
    End If

    ' The parent must already be registered, so a parent page has to be created before its
    ' children.
    If retVal.Parent IsNot Nothing Then
      If LookupPageSpec(retVal.Parent) Is Nothing Then
        indexProperty = indexPage         ' ;_errorIndex
        m_ErrorText = String.Format("Parent page '{0}' not found.", _
                                    retVal.Parent)
        GoTo gotError
      End If
    End If

    Return retVal

' The page name is added only once a PageSpec exists, so the empty-block message has no prefix.
' m_ErrorIndex is set only while it is negative, which keeps the first reported line; it must be
' reset to a negative value before a new parse can record one.
gotError:

    If retVal IsNot Nothing Then
      m_ErrorText = String.Format("Page '{0}': {1}", retVal.Name, m_ErrorText)
    End If

    If m_ErrorIndex < 0 Then m_ErrorIndex = indexProperty

    Return Nothing

  End Function

  ''' <summary>
  ''' Builds an OptionDivider spec on the current page from Caption, Enabled, Visible and Hint
  ''' lines. The Enabled and Visible expressions are stored unquoted, as written, for later
  ''' compiling.
  ''' </summary>
  Private Function CreateDivider(ByVal block() As String, _
                                 ByVal indexDivider As Integer, _
                                 ByVal indexEndDivider As Integer) As OptionSpec

    Dim retVal As OptionSpec = Nothing

    Dim indexProperty As Integer = indexDivider   ' ;_errorIndex

    If indexEndDivider - indexDivider - 1 <= 0 Then
      m_ErrorText = "Empty Divider block."
      GoTo gotError
    End If

    retVal = New OptionSpec
    retVal.Type = OptionSpecType.OptionDivider
    ' PageSpecs.CurrentPage must be set, so a divider has to follow a page.
    retVal.PageName = PageSpecs.CurrentPage.Name

    For indexProperty = indexDivider + 1 To indexEndDivider - 1
      Dim str As String = block(indexProperty)

      ' get string name
      Dim index_eq As Integer = str.IndexOf("="c)
      If index_eq < 0 Then
        m_ErrorText = "Badly formed assignment."
        GoTo gotError
      End If
      Dim str_name As String = str.Substring(0, index_eq).Trim
      Dim str_value As String = str.Substring(index_eq + 1).Trim
      If str_name.Length = 0 OrElse str_value.Length = 0 Then
        m_ErrorText = "Badly formed assignment."
        GoTo gotError
      End If

      Select Case str_name.ToLower
        Case "caption"
          If Not IsQuotedString(str_value) Then
            m_ErrorText = "Quotes required for Caption value."
            GoTo gotError
          End If
          retVal.Caption = RemoveQuotes(str_value).Trim
        Case "enabled"
          retVal.EnabledExpr = str_value
        Case "visible"
          retVal.VisibleExpr = str_value
        Case "hint"
          If Not IsQuotedString(str_value) Then
            m_ErrorText = "Quotes required for Hint value."
            GoTo gotError
          End If
          retVal.Hint = RemoveQuotes(str_value).Trim
        Case Else
          m_ErrorText = "Badly formed statement in Divider block."
          GoTo gotError
      End Select

    Next

    ' A caption is required, and the line is reset to the header because the loop has left
    ' indexProperty at the end index.
    If retVal.Caption.Length = 0 Then
      indexProperty = indexDivider           ' ;_errorIndex
      m_ErrorText = "Missing Caption in Divider block."
      GoTo gotError
    End If

    Return retVal

gotError:

    If retVal IsNot Nothing Then
      ' The Divider prefix is added only after the spec exists, and the first recorded line is
      ' kept.
      m_ErrorText = String.Format("Divider: {0}", m_ErrorText)
    End If

    If m_ErrorIndex < 0 Then m_ErrorIndex = indexProperty

    Return Nothing

  End Function

  Private Function CreateOptionSpec(ByVal block() As String, _
                                    ByVal indexOption As Integer, _
                                    ByVal indexEndOption As Integer) As OptionSpec

    ' get option name
    Dim str As String = block(indexOption)   ' <Option "foo">
    ' The name is the header minus its first seven characters and its last character, then
    ' trimmed. "<Option Width>" has 14 characters, so Substring(7, 6) gives " Width", which trims
    ' to "Width"; "<Option>" gives an empty name.
    Dim indexFirst As Integer = 7
    Dim length As Integer = str.Length - 8
    Dim strOption As String = str.Substring(indexFirst, length).Trim

    Dim indexDefault As Integer = 0
    Dim indexProperty As Integer = indexOption
    ' The name is checked for presence, then identifier form, then keywords, with errors pointing
    ' at the header. These run before the empty-block check, so a bad name is reported first.
    If strOption.Length = 0 Then
      m_ErrorText = "Option name missing."
      GoTo gotError
    ElseIf Not IsValidIdentifierName(strOption) Then
      m_ErrorText = String.Format("Badly formed Option name " & _
                                  "('{0}' is not a valid identifier).", _
                                  strOption)
      GoTo gotError
    ElseIf IsKeyword(strOption) Then
      m_ErrorText = String.Format("Badly formed Option name " & _
                                  "('{0}' is a keyword).", _
                                  strOption)
      GoTo gotError
    End If

    If indexEndOption - indexOption - 1 <= 0 Then
      m_ErrorText = "Empty Option block."
      GoTo gotError
    End If

    Dim retVal As New OptionSpec
    retVal.Name = strOption
    retVal.PageName = PageSpecs.CurrentPage.Name
    ' typeSet makes Type the first property of every Option block.
    Dim typeSet As Boolean = False

    For indexProperty = indexOption + 1 To indexEndOption - 1
      Dim s As String = block(indexProperty)

      ' get string name
      Dim i As Integer = s.IndexOf("="c)
      If i < 0 Then
        m_ErrorText = "Badly formed assignment."
        GoTo gotError
      End If
      Dim n As String = s.Substring(0, i).Trim
      Dim v As String = s.Substring(i + 1).Trim
      Dim args As String = ""
      If n.Length = 0 OrElse v.Length = 0 Then
        m_ErrorText = "Badly formed assignment."
        GoTo gotError
      End If

      ' Any property before Type is rejected. A Type line is always accepted, and a second one
      ' runs the type Select again and replaces the type.
      If Not typeSet AndAlso Not StringMatch(n, "type") Then
        m_ErrorText = "Type must be set before setting any other field."
        GoTo gotError
      End If

      Select Case n.ToLower
        Case "type"

          Select Case v.ToLower
            Case "complex"
              retVal.Type = OptionSpecType.ComplexOption
            Case "boolean"
              retVal.Type = OptionSpecType.BooleanOption
            Case "integer"
              retVal.Type = OptionSpecType.IntegerOption
            Case "float"
              retVal.Type = OptionSpecType.FloatOption
            Case "color"
              retVal.Type = OptionSpecType.ColorOption
            Case "samplepointvalue"
              ' SamplePointValue requires IsController, and GradientIndex below requires
              ' IsNonMasterController.
              If Not IsController() Then
                m_ErrorText = "SamplePointValue options " & _
                              "are only valid for Controllers."
                GoTo gotError
              End If
              retVal.Type = OptionSpecType.SamplePointValueOption
            Case "gradientindex"
              If Not IsNonMasterController() Then
                m_ErrorText = "GradientIndex options " & _
                              "are only valid for Controllers."
                GoTo gotError
              End If
              retVal.Type = OptionSpecType.GradientIndexOption
            Case Else
              ' Named types are tried in a fixed order: IntegerEnum, IndexedEnum, fixed color set,
              ' variable color set, function set, option map, enum spec. The first match wins, so
              ' a name known both as a function set and as an option map becomes a function proxy.
              If IsIntegerEnum(v, args) Then
                If InitializeIntegerEnumOption(retVal, args, m_ErrorText) Then
                  GoTo goodOption
                Else
                  GoTo gotError
                End If
              ElseIf IsIndexedEnum(v, args) Then
                If InitializeIndexedEnumOption(retVal, args, m_ErrorText) Then
                  GoTo goodOption
                Else
                  GoTo gotError
                End If
              ElseIf IsFixedColorSet(v, args) Then
                ' Fixed color sets take 1 to 20 entries, so 0 or 21 is rejected. DefaultString is
                ' seeded from the set and can be replaced by a later Default line.
                Dim setSize As Integer = Integer.Parse(args)
                If setSize < 1 OrElse setSize > 20 Then
                  m_ErrorText = "ColorSet options must be dimensioned 1-20."
                  GoTo gotError
                End If
                retVal.Type = OptionSpecType.ColorSetOption
                retVal.Colors = New ColorSet(setSize, "")
                retVal.DefaultString = retVal.Colors.DefaultString
              ElseIf IsVariableColorSet(v, args) Then
                Dim setSizeRef As Integer
                ' The set size comes from the referenced option, and args is kept in the ColorSet
                ' as that reference.
                If Not IsValidColorSetRef(retVal, args, setSizeRef, m_ErrorText) Then GoTo gotError
                retVal.Type = OptionSpecType.ColorSetOption
                retVal.Colors = New ColorSet(setSizeRef, args)
                retVal.DefaultString = retVal.Colors.DefaultString
              ElseIf LookupFunctionSet(v) IsNot Nothing Then
                retVal.Type = OptionSpecType.FunctionProxyOption
                retVal.FunctionSet = v
              ElseIf LookupOptionMap(v) IsNot Nothing Then
                retVal.Type = OptionSpecType.OptionMapOption
                retVal.OptionMap = v
              ElseIf LookupEnumSpec(v) IsNot Nothing Then
                retVal.Type = OptionSpecType.EnumOption
                retVal.EnumSpec = v
              Else
                m_ErrorText = "Unknown Option type."
                GoTo gotError
              End If
' The enum initialisers already set the type, so the jump skips the remaining checks and reaches
' the point where typeSet is set.
goodOption:
          End Select
          typeSet = True

        Case "caption"
          If Not IsQuotedString(v) Then
            m_ErrorText = "Quotes required for Caption value."
            GoTo gotError
          End If
          retVal.Caption = RemoveQuotes(v).Trim

        Case "details"
          If Not IsQuotedString(v) Then
            m_ErrorText = "Quotes required for Details value."
            GoTo gotError
          End If
          retVal.Details = RemoveQuotes(v).Trim

        Case "default"
          ' Default is stored as written and its line is remembered. It is resolved after the
          ' loop, so Type and Range lines anywhere in the block are already applied.
          retVal.DefaultString = v
          indexDefault = indexProperty

        Case "range"
          ' Range needs an Integer or Float type already set, so it must come after Type.
          If retVal.Type <> OptionSpecType.IntegerOption AndAlso _
             retVal.Type <> OptionSpecType.FloatOption Then
            m_ErrorText = "Range is valid only for Integer or Float options."
            GoTo gotError
          End If
          If Not HandleRange(retVal, v) Then
            m_ErrorText = "Badly formed Option Range."
            GoTo gotError
          End If

        Case "enabled"
          retVal.EnabledExpr = v

        Case "visible"
          retVal.VisibleExpr = v

        Case "hint"
          If Not IsQuotedString(v) Then
            m_ErrorText = "Quotes required for Hint value."
            GoTo gotError
          End If
          retVal.Hint = RemoveQuotes(v).Trim

        Case "size"
          Select Case v.ToLower
            Case "tiny"
              retVal.Size = OptionSpecSize.Tiny
            Case "small"
              retVal.Size = OptionSpecSize.Small
            Case "medium"
              retVal.Size = OptionSpecSize.Medium
            Case "large"
              retVal.Size = OptionSpecSize.Large
            Case Else
              m_ErrorText = "Size must be Tiny, Small, Medium, or Large."
              GoTo gotError
          End Select

        Case Else
          m_ErrorText = "Badly formed statement in Option block."
          GoTo gotError
      End Select

    Next

    ' On failure the error points at the Default line when one exists; that line always lies after
    ' the header, so the nonzero test suffices. Otherwise indexProperty is used, which equals
    ' indexEndOption after the loop. Here m_ErrorIndex is assigned even when it already holds a
    ' value.
    If Not ResolveDefaultValue(retVal) Then
      If indexDefault Then m_ErrorIndex = indexDefault
      GoTo gotError
    End If

    Return retVal

gotError:

    ' A non-empty name prefixes the message, and the first recorded line is kept as in the other
    ' parsers.
    If strOption.Length Then
      m_ErrorText = String.Format("Option '{0}': {1}", strOption, m_ErrorText)
    End If

    If m_ErrorIndex < 0 Then m_ErrorIndex = indexProperty

    Return Nothing

  End Function

  ''' <summary>
  ''' Reads args as a bracketed "min, max" pair with its first and last characters stripped, so "(1,
  ''' 5)" gives Min 1 and Max 5. The type, Min/Max flags and Tiny size are set before validation, so
  ''' the spec is changed even on failure; the caller then returns Nothing.
  ''' </summary>
  Private Function InitializeIntegerEnumOption(ByVal spec As OptionSpec, _
                                               ByVal args As String, _
                                               ByRef errorText As String) As Boolean

    ' A length of 2 or less, such as "()", leaves nothing between the enclosing characters.
    If args.Length <= 2 Then
      errorText = "Badly formed IntegerEnum. No arguments given."
      Return False
    End If
    args = args.Substring(1, args.Length - 2)
    Dim tokens() As String = Split(args, ",")
    ' Exactly two comma-separated tokens are required, so "(4)" and "(1,2,3)" are rejected.
    If tokens.Length <> 2 Then
      m_ErrorText = _
        String.Format("Badly formed IntegerEnum. Expecting 2 arguments.")
      Return False
    End If

    spec.Type = OptionSpecType.IntegerEnumOption
    spec.AllowMinValue = True
    spec.AllowMaxValue = True
    spec.Size = OptionSpecSize.Tiny

    Dim strMin As String = tokens(0).Trim
    Dim strMax As String = tokens(1).Trim

    If strMin.Length Then
      Try
        spec.MinValue = Integer.Parse(strMin)
      Catch
        m_ErrorText = _
          String.Format("Badly formed IntegerEnum. Min value is not an integer.")
        Return False
      End Try
    Else
      m_ErrorText = _
        String.Format("Badly formed IntegerEnum. Min value missing.")
      Return False
    End If

    If strMax.Length Then
      Try
        m_ErrorText = _
          String.Format("Badly formed IntegerEnum. Max value is not an integer.")
        spec.MaxValue = Integer.Parse(strMax)
      Catch
        m_ErrorText = _
          String.Format("Badly formed IntegerEnum. Max value is not an integer.")
        Return False
      End Try
    Else
      m_ErrorText = _
        String.Format("Badly formed IntegerEnum. Max value missing.")
      Return False
    End If

    ' Min against Max is checked before the range limits, so "(5, -200)" reports Min greater than
    ' Max. Then each bound must lie in -99 to 99, so "(-100, 5)" fails on Min.
    If spec.MinValue > spec.MaxValue Then
      m_ErrorText = _
        String.Format("Badly formed IntegerEnum. Min value is greater than Max value.")
      Return False
    End If

    If spec.MinValue < -99 OrElse spec.MinValue > 99 Then
      m_ErrorText = _
        String.Format("Badly formed IntegerEnum. Valid range is -99 <= Min <= 99.")
      Return False
    End If

    If spec.MaxValue < -99 OrElse spec.MaxValue > 99 Then
      m_ErrorText = _
        String.Format("Badly formed IntegerEnum. Valid range is -99 <= Max <= 99.")
      Return False
    End If

    Return True

  End Function

#End Region '  CreatePage(), CreateDivider(), CreateOptionSpec()

End Class  ' ProcessingInstructionsProperties
End Namespace
