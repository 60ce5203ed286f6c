' Turns fractal instruction text into one normalised statement per line and then recognises
' statements and tokens by matching it against shared, precompiled regular expressions.
' PrepareInstructions drives the text pass. It joins backslash-continued lines and runs
' PrepareLine on each line to drop comments, strip blanks around operators outside string literals
' and break lines at "{", "}" and ":". It then collapses blank lines. GenerateBlock returns the
' result as an array of lines, and RemoveWhiteSpace rejoins it with ":" so that multi-statement
' idioms can be matched as one string. The Is* and Parse* recognisers expect that normalised form
' and report the captured parts through ByRef parameters. Lower-level helpers scan expression
' strings at a position for identifiers, operators and matching brackets, split argument lists,
' and convert literal text to numbers, booleans, colours and complex values.
Imports System.Text.RegularExpressions

Namespace MiveNex.FractalTools

'/ <summary>
'/ Utility methods for preparing fractal instruction sets for execution and detecting tokens.
'/ </summary>
Public Class CompilerTools
    ' composition
    Private Const ConstToken      As String  = "const "
    ''' <summary>
    ''' The const and byref tokens end in a blank, so a keyword counts as a prefix only when a blank
    ''' follows it. "byref x" is reduced to "x" by IsValidMacroArgument, and a name such as byrefx
    ''' cannot be taken for the prefix. The same holds for "const " in IsArrayDeclaration and
    ''' IsObjectDeclaration.
    ''' </summary>
    Private Const ByRefToken      As String  = "byref "
    ''' <summary>
    ''' ValidMethodName allows dots after the first character, so dotted names such as Math.PI or
    ''' Math.2PI from DefaultLiteralArray pass. A trailing dot or repeated dots also pass.
    ''' ValidIdentifierName allows no dot at all. Both are anchored at both ends, so any blank or
    ''' operator in the name makes it fail.
    ''' </summary>
    Private Const ValidMethodName As String  = "^[_a-zA-Z][_a-zA-Z0-9.]*$"
    Private Const ValidIdentifierName As String  = "^[_a-zA-Z][_a-zA-Z0-9]*$"
    ''' <summary>
    ''' This is the body of a character class listing every operator and punctuation mark that
    ''' PrepareString frees of surrounding blanks. The minus sign and both square brackets are
    ''' escaped so the text can be spliced inside [ ] here and in CaseStatement. The caret is
    ''' literal because it is not the first character of the class.
    ''' </summary>
    Private Const SpecialCharacters As String  = "+\-*/^%=<>&|~.,:;(){}\[\]"
    ''' <summary>
    ''' Matches one special character together with any blanks on either side. PrepareString
    ''' replaces the whole match with the captured character alone, so "z = z ^ 2 + c" becomes
    ''' "z=z^2+c". Blanks between two plain words, as in "Complex z", are left alone, which is why
    ''' the declaration patterns use \s+ between type and name.
    ''' </summary>
    Private Const SpecialCharacter As String   = "\s*(?<specialChar>[" & SpecialCharacters & "])\s*"
    ''' <summary>
    ''' These four patterns are the macro-argument shapes: a bare name, a name with an empty rank
    ''' bracket, a type and a name, and a type with a bracketed name. Unlike the declaration
    ''' patterns further down, none of them accepts a leading $ on the name.
    ''' </summary>
    Private Const ValidMacroArgument As String = "^(?<name>[_a-zA-Z][_a-zA-Z0-9]*)$"
    ''' <summary>
    ''' The rank group holds only commas, so the rank is the comma count plus one: "a[]" gives 1 and
    ''' "a[,]" gives 2. Any other text between the brackets, such as "a[3]", makes the argument fail
    ''' this pattern.
    ''' </summary>
    Private Const ValidMacroArrayArgument As String = "^(?<name>[_a-zA-Z][_a-zA-Z0-9]*)\[(?<rank>[,]*)\]$"
    Private Const ValidMacroObjectArgument As String = "^(?<type>[_a-zA-Z][_a-zA-Z0-9]*)\s+(?<name>[_a-zA-Z][_a-zA-Z0-9]*)$"
    Private Const ValidMacroObjectArrayArgument As String = "^(?<type>[_a-zA-Z][_a-zA-Z0-9]*)\s+(?<name>[_a-zA-Z][_a-zA-Z0-9]*)\[(?<rank>[,]*)\]$"
    ' symbols
    Private Const IdentifierName As String = "\G\$?[_a-zA-Z][_a-zA-Z0-9]*"
    ''' <summary>
    ''' The identifier patterns start with \G, which pins the match to the start position handed to
    ''' Regex.Match. IdentifierAtPosition and ArrayIdentifierAtPosition therefore never skip ahead
    ''' to a later name. The optional leading $ becomes part of the returned name.
    ''' </summary>
    Private Const ArrayIdentifierName As String = "\G(?<name>\$?[_a-zA-Z][_a-zA-Z0-9]*)\["
    ''' <summary>
    ''' Complex array declarations. The dims group takes everything up to the first closing bracket
    ''' and is returned raw, so "Complex pts[4,2]" yields dims "4,2" with no check that the sizes
    ''' are numbers. The =init form needs no blanks around "=", which PrepareLine has already
    ''' removed.
    ''' </summary>
    Private Const ArrayDeclaration  As String = "^Complex\s+(?<name>\$?[_a-zA-Z][_a-zA-Z0-9]*)\[(?<dims>[^\]]*)\]$"
    Private Const ArrayDeclarationAndInit   As String = "^Complex\s+(?<name>\$?[_a-zA-Z][_a-zA-Z0-9]*)\[(?<dims>[^\]]*)\]=(?<init>.*)$"
    Private Const ArraySpec   As String = "^(?<name>\$?[_a-zA-Z][_a-zA-Z0-9]*)\[(?<rank>[,]*)\]$"
    ''' <summary>
    ''' Object declarations of the form "type name" or "type name=init". Because the type may be any
    ''' identifier, "Complex z" also matches here with type "Complex". Only the array forms above
    ''' treat Complex specially.
    ''' </summary>
    Private Const ObjectDeclaration As String = "^(?<type>[_a-zA-Z][_a-zA-Z0-9]*)\s+(?<name>\$?[_a-zA-Z][_a-zA-Z0-9]*)$"
    Private Const ObjectDeclarationAndInit As String = "^(?<type>[_a-zA-Z][_a-zA-Z0-9]*)\s+(?<name>\$?[_a-zA-Z][_a-zA-Z0-9]*)=(?<init>.*)$"
    Private Const ObjectArrayDeclaration  As String = "^(?<type>[_a-zA-Z][_a-zA-Z0-9]*)\s+(?<name>\$?[_a-zA-Z][_a-zA-Z0-9]*)\[(?<dims>[^\]]*)\]$"
    Private Const ObjectArrayDeclarationAndInit   As String = "^(?<type>[_a-zA-Z][_a-zA-Z0-9]*)\s+(?<name>\$?[_a-zA-Z][_a-zA-Z0-9]*)\[(?<dims>[^\]]*)\]=(?<init>.*)$"
    ' methods
    Private Const DebugStatement As String = "^(?<name>Debug\.Error|Debug\.Alert|Debug\.Print|Debug\.PrintString)\(.*\)$"
    ''' <summary>
    ''' The Args form needs a quoted run, a comma and an argument list with no double quote in it.
    ''' The NoArgs form needs the whole parenthesised text to be one quoted run. The format group is
    ''' greedy, so for Debug.Print("a=%f, b=%f",a,b) it runs to the last quote that is followed by a
    ''' comma, and arguments becomes "a,b".
    ''' </summary>
    Private Const DebugStatementArgs As String = "^(?<name>Debug\.Error|Debug\.Alert|Debug\.Print|Debug\.PrintString)\((?<format>"".*""),(?<arguments>[^""]*)\)$"
    Private Const DebugStatementNoArgs As String = "^(?<name>Debug\.Error|Debug\.Alert|Debug\.Print|Debug\.PrintString)\((?<format>"".*"")\)$"
    ''' <summary>
    ''' PrintSymbolsStatement and every pattern with an args group capture the parentheses along
    ''' with their contents, so "Debug.PrintSymbols()" yields args "()". Because .* is greedy, args
    ''' runs to the last closing parenthesis on the line.
    ''' </summary>
    Private Const PrintSymbolsStatement As String = "^Debug\.PrintSymbols(?<args>\(.*\))$"
    Private Const PrintProxyStatement As String = "^Debug\.PrintProxy\((?<proxyName>[_a-zA-Z][_a-zA-Z0-9]*)\)$"
    Private Const PrintEnumStatement As String = "^Debug\.PrintEnum\((?<enumName>[_a-zA-Z][_a-zA-Z0-9]*),(?<enumExpr>.*)\)$"
    Private Const PrintColorStatement As String = "^Debug\.PrintColor\((?<colorName>[_a-zA-Z][_a-zA-Z0-9]*)\)$"
    Private Const PrintArrayStatement As String = "^Debug\.PrintArray\((?<arrayName>.*)\)$"
    ''' <summary>
    ''' Array.Append cannot also match Array.AppendValue or Array.AppendArray, since the pattern
    ''' requires "(" right after "Append". The same separation holds for CurveTrap.AddShape versus
    ''' AddShape2, AddCurve versus AddCurve2, and the Initialize patterns versus their longer
    ''' variants. These tests give the same answer whatever order they are tried in.
    ''' </summary>
    Private Const ArrayAppendStatement As String = "^Array\.Append(?<args>\(.*\))$"
    Private Const ArrayAppendValueStatement As String = "^Array\.AppendValue(?<args>\(.*\))$"
    Private Const ArrayAppendArrayStatement As String = "^Array\.AppendArray(?<args>\(.*\))$"
    Private Const ArrayCopyStatement As String = "^Array\.Copy(?<args>\(.*\))$"
    Private Const ArrayClearStatement As String = "^Array\.Clear(?<args>\(.*\))$"
    Private Const ArrayReverseStatement As String = "^Array\.Reverse(?<args>\(.*\))$"
    Private Const ArrayFillStatement As String = "^Array\.Fill(?<args>\(.*\))$"
    Private Const ArrayReDimStatement As String = "^Array\.ReDim(?<args>\(.*\))$"
    Private Const GeometryGeneratePointsOnEpicycloidStatement As String = "^Geometry\.GeneratePointsOnEpicycloid(?<args>\(.*\))$"
    Private Const GeometryGeneratePointsOnHypocycloidStatement As String = "^Geometry\.GeneratePointsOnHypocycloid(?<args>\(.*\))$"
    Private Const GeometryGeneratePointsOnOscillator As String = "^Geometry\.GeneratePointsOnOscillator(?<args>\(.*\))$"
    Private Const GeometryGeneratePointsOnRose As String = "^Geometry\.GeneratePointsOnRose(?<args>\(.*\))$"
    Private Const CurveTrapInitializeStatement As String = "^CurveTrap\.Initialize(?<args>\(.*\))$"
    Private Const CurveTrapInitializeSolidPolygonOptionsStatement As String = "^CurveTrap\.InitializeSolidPolygonOptions(?<args>\(.*\))$"
    Private Const CurveTrapAddCircleStatement As String = "^CurveTrap\.AddCircle(?<args>\(.*\))$"
    Private Const CurveTrapAddLineStatement As String = "^CurveTrap\.AddLine(?<args>\(.*\))$"
    Private Const CurveTrapAddSegmentStatement As String = "^CurveTrap\.AddSegment(?<args>\(.*\))$"
    Private Const CurveTrapAddShapeStatement As String = "^CurveTrap\.AddShape(?<args>\(.*\))$"
    Private Const CurveTrapAddShape2Statement As String = "^CurveTrap\.AddShape2(?<args>\(.*\))$"
    Private Const CurveTrapAddSolidPolygonStatement As String = "^CurveTrap\.AddSolidPolygon(?<args>\(.*\))$"
    Private Const CurveTrapAddCurveStatement As String = "^CurveTrap\.AddCurve(?<args>\(.*\))$"
    Private Const CurveTrapAddCurve2Statement As String = "^CurveTrap\.AddCurve2(?<args>\(.*\))$"
    Private Const CurveTrapAddKnotStatement As String = "^CurveTrap\.AddKnot(?<args>\(.*\))$"
    ''' <summary>
    ''' Only the exact empty call "CurveTrap.PrintCircleStatistics()" matches, so any argument text
    ''' makes the line fail.
    ''' </summary>
    Private Const CurveTrapPrintCircleStatisticsStatement As String = "^CurveTrap\.PrintCircleStatistics\(\)$"
    Private Const HyperbolicTilingInitializeStatement As String = "^HyperbolicTiling\.Initialize(?<args>\(.*\))$"
    Private Const HyperbolicTilingInitializeTransformationsStatement As String = "^HyperbolicTiling\.InitializeTransformations(?<args>\(.*\))$"
    Private Const HyperbolicTilingInitializeSymmetryStatement As String = "^HyperbolicTiling\.InitializeSymmetry(?<args>\(.*\))$"
    Private Const HyperbolicTilingInitializeWeightsStatement As String = "^HyperbolicTiling\.InitializeWeights(?<args>\(.*\))$"
    Private Const RandomSeedStatement As String = "^Random\.Seed(?<args>\(.*\))$"
    ''' <summary>
    ''' OverrideValueStatement checks only the call shape. OverrideValueStatementArgs then needs a
    ''' quoted name first, and that greedy name group runs to the last quote followed by a comma.
    ''' </summary>
    Private Const OverrideValueStatement  As String = "^FSK\.OverrideValue\(.*\)$"
    Private Const OverrideValueStatementArgs  As String = "^FSK\.OverrideValue\((?<name>"".*""),(?<expr>.*)\)$"
    ''' <summary>
    ''' MethodCallStart is anchored with \G like the identifier patterns and takes a possibly dotted
    ''' name directly followed by "(". At position 2 of "x+Math.Sin(z)" it yields "Math.Sin".
    ''' MethodCall instead needs the whole string to be name(...), ending in a closing parenthesis.
    ''' </summary>
    Private Const MethodCallStart As String = "\G(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)\("
    Private Const MethodCall As String = "^(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)(?<args>\(.*\))$"
    ''' <summary>
    ''' A simple macro definition is name(args)=expr, optionally preceded by a type and a blank. The
    ''' args group is greedy but must be followed by "=". For "f(x)=g(y)" it therefore backtracks to
    ''' "(x)", and expr is "g(y)".
    ''' </summary>
    Private Const SimpleMacroDefinition As String = "^(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)(?<args>\(.*\))=(?<expr>.*)$"
    Private Const SimpleMacroDefinitionWithType As String = "^(?<type>[_a-zA-Z][_a-zA-Z0-9.]*)\s+(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)(?<args>\(.*\))=(?<expr>.*)$"
    ''' <summary>
    ''' An extended macro definition opens a block, so the line must end in "{". PrepareString
    ''' always leaves "{" at the end of a line.
    ''' </summary>
    Private Const ExtendedMacroDefinition As String = "^(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)(?<args>\(.*\))\{$"
    Private Const ExtendedMacroDefinitionWithType As String = "^(?<type>[_a-zA-Z][_a-zA-Z0-9.]*)\s+(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)(?<args>\(.*\))\{$"
    Private Const ObjectDefinition As String = "^object\s+(?<name>[_a-zA-Z][_a-zA-Z0-9]*)\{$"
    ''' <summary>
    ''' These are the #define and #include headers. The blank after the keyword survives PrepareLine
    ''' because # is not a special character. The name may be dotted, and the optional argument list
    ''' is captured with its parentheses.
    ''' </summary>
    Private Const DefineBlockNoArgs As String = "^#define\s+(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)\s*$"
    Private Const DefineBlockWithArgs As String = "^#define\s+(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)\s*(?<args>\(.*\))\s*$"
    Private Const DefineBlockEnd As String = "^#end\s*$"
    Private Const IncludeStatementNoArgs As String = "^#include\s+(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)\s*$"
    Private Const IncludeStatementWithArgs As String = "^#include\s+(?<name>[_a-zA-Z][_a-zA-Z0-9.]*)\s*(?<args>\(.*\))\s*$"
    ''' <summary>
    ''' Control-flow headers must end in "{" and, after PrepareLine, have no blanks around their
    ''' parentheses, so "if (a) {" arrives as "if(a){".
    ''' </summary>
    Private Const SwitchStatement As String = "^switch\(.*\)\{$"
    ''' <summary>
    ''' A case label is "case" followed by a blank or any special character. "case 1", "case(x)" and
    ''' "case-1" match, while identifiers such as "cases" or "caseValue" do not.
    ''' </summary>
    Private Const CaseStatement As String = "^case[ " & SpecialCharacters & "].*$"
    Private Const WhileStatement As String = "^while\(.*\)\{$"
    Private Const ForStatement As String = "^for\(.*\)\{$"
    Private Const IfStatement As String = "^if\(.*\)\{$"
    ''' <summary>
    ''' ElseIf and Else lines start with "}" because PrepareString breaks a line before each "}" and
    ''' after each "{". For example, "} else {" ends up as a line holding exactly "}else{".
    ''' </summary>
    Private Const ElseIfStatement As String = "^}elseif\(.*\)\{$"
    Private Const ElseStatement As String = "^\}else\{$"
    ''' <summary>
    ''' ReturnStatement is a bare "return". MacroReturnStatement needs the character after "return"
    ''' to be something other than a letter, digit, underscore or dot. "return x", "return(x)" and
    ''' "return-1" therefore give an expression, while "returnValue=1" is not treated as a return.
    ''' </summary>
    Private Const ReturnStatement As String = "^return$"
    Private Const MacroReturnStatement As String = "^return(?<expr>[^_a-zA-Z0-9.].*)$"
    Private Const BreakStatement As String = "^break$"
    Private Const ContinueStatement As String = "^continue$"
    ''' <summary>
    ''' The Horner, Solver and Inline patterns recognise exact source idioms, word for word apart
    ''' from letter case and the captured names. Each PlusC variant differs only by the trailing
    ''' "+c". Since both forms are anchored, a line matches at most one of each pair.
    ''' </summary>
    Private Const HornerEvaluatePolynomialStatement As String = "^z=Horner\.EvaluatePolynomial\((?<coef>[_a-zA-Z][_a-zA-Z0-9]*)\[],z\)$"
    Private Const HornerEvaluatePolynomialPlusCStatement As String = "^z=Horner\.EvaluatePolynomial\((?<coef>[_a-zA-Z][_a-zA-Z0-9]*)\[],z\)\+c$"
    Private Const HornerEvaluatePolynomialQuotientStatement As String = "^z=Horner\.EvaluatePolynomial\((?<coef0>[_a-zA-Z][_a-zA-Z0-9]*)\[],(?<coef1>[_a-zA-Z][_a-zA-Z0-9]*)\[],z\)$"
    Private Const HornerEvaluatePolynomialQuotientPlusCStatement As String = "^z=Horner\.EvaluatePolynomial\((?<coef0>[_a-zA-Z][_a-zA-Z0-9]*)\[],(?<coef1>[_a-zA-Z][_a-zA-Z0-9]*)\[],z\)\+c$"
    Private Const HornerEvaluatePolynomialAndDerivativeStatement As String = "^Horner\.EvaluatePolynomialAndDerivative(?<args>\(.*\))$"
    Private Const HornerEvaluatePolynomialQuotientAndDerivativeStatement As String = "^Horner\.EvaluatePolynomialQuotientAndDerivative(?<args>\(.*\))$"
    Private Const SolverApplyToPolynomialStatement As String = "^z=Solver\.ApplyToPolynomial\((?<method>[_a-zA-Z][_a-zA-Z0-9]*),(?<arg>[_a-zA-Z][_a-zA-Z0-9]*),(?<coef>[_a-zA-Z][_a-zA-Z0-9]*)\[],z\)$"
    Private Const SolverApplyToPolynomialPlusCStatement As String = "^z=Solver\.ApplyToPolynomial\((?<method>[_a-zA-Z][_a-zA-Z0-9]*),(?<arg>[_a-zA-Z][_a-zA-Z0-9]*),(?<coef>[_a-zA-Z][_a-zA-Z0-9]*)\[],z\)\+c$"
    ''' <summary>
    ''' Only the exact text "z=Root(z,Power,Random.Integer(Power))" matches, and nothing is
    ''' captured.
    ''' </summary>
    Private Const InlineJuliaTransform As String = "^z=Root\(z,Power,Random\.Integer\(Power\)\)$"
    Private Const InlineAffineTransform1 As String = "^z=Affine\.TransformPoint\((?<arg0>[_a-zA-Z][_a-zA-Z0-9]*),z\)$"
    Private Const InlineAffineTransform2 As String = "^z=Affine\.TransformPoint\((?<arg0>[_a-zA-Z][_a-zA-Z0-9]*)\[Random\.Integer\((?<arg1>[_a-zA-Z][_a-zA-Z0-9]*)\)],z\)$"
    Private Const InlineAffineTransform3 As String = "^z=Affine\.TransformPoint\((?<arg0>[_a-zA-Z][_a-zA-Z0-9]*)\[Math.GenerateIndex\((?<arg1>[_a-zA-Z][_a-zA-Z0-9]*)\[]\)],z\)$"
    Private Const InlineMobiusTransform1 As String = "^z=Mobius\.TransformPoint\((?<arg0>[_a-zA-Z][_a-zA-Z0-9]*),z\)$"
    Private Const InlineMobiusTransform2 As String = "^z=Mobius\.TransformPoint\((?<arg0>[_a-zA-Z][_a-zA-Z0-9]*)\[Random\.Integer\((?<arg1>[_a-zA-Z][_a-zA-Z0-9]*)\)],z\)$"
    Private Const InlineMobiusTransform3 As String = "^z=Mobius\.TransformPoint\((?<arg0>[_a-zA-Z][_a-zA-Z0-9]*)\[Math.GenerateIndex\((?<arg1>[_a-zA-Z][_a-zA-Z0-9]*)\[]\)],z\)$"
    Private Const InlineCircleInversion As String = "^z=Circle\.ReflectPoint\((?<obj>[_a-zA-Z][_a-zA-Z0-9]*),z\)$"
    ''' <summary>
    ''' In the two symmetry-array patterns the names symmetryArray and symmetryCount are fixed text.
    ''' Only the second array name varies and is captured.
    ''' </summary>
    Private Const InlineAffineArray As String = "^Affine\.GenerateSymmetryTransformationPoints\(symmetryArray\[],(?<array>[_a-zA-Z][_a-zA-Z0-9]*)\[],symmetryCount,z\)$"
    Private Const InlineMobiusArray As String = "^Mobius\.GenerateSymmetryTransformationPoints\(symmetryArray\[],(?<array>[_a-zA-Z][_a-zA-Z0-9]*)\[],symmetryCount,z\)$"
    Private Const InlineTransformationShift As String = "^Mobius\.ApplyTransformationShift\(symmetryArray\[],(?<shiftArray>[_a-zA-Z][_a-zA-Z0-9]*)\[],(?<shiftCount>[_a-zA-Z][_a-zA-Z0-9]*),(?<indexMap>[_a-zA-Z][_a-zA-Z0-9]*),z\)$"
    ''' <summary>
    ''' This and the remaining Inline patterns span several statements joined by ":". That is the
    ''' shape RemoveWhiteSpace produces: each line break, including the one PrepareString puts after
    ''' "{" and before "}", becomes a colon, hence the "{:" and ":}" runs.
    ''' </summary>
    Private Const InlineSierpinskiTriangle As String = "^attractorIndex=Random\.Integer\(3\):z=Geometry\.MidPoint\(z,point\[attractorIndex]\)$"
    Private Const InlineApollonianGasketVariations  As String = "^if\(powerChain=0\)\{:attractorIndex=Math\.GenerateIndex\(indexLUT\[]\):powerChain=IIf\(Random\.Number\(\)\<weight,0,Random\.Integer\(power\)\):generator0Active=Random\.Boolean\(\):\}else\{:powerChain\-=1:\}:if\(generator0Active\)\{:z=Mobius\.TransformPoint\(generator0\[attractorIndex],z\):\}else\{:z=Mobius\.TransformPoint\(generator1\[attractorIndex],z\):\}$"
    Private Const InlineMobiusDragonIFS As String = "^if\(powerChain=0\)\{:powerChain=IIf\(Random\.Number\(\)\<Weight,0,Random\.Integer\(Power\)\):index=Math\.GenerateIndex\(indexLUT\[]\):idx=k\[index]:if\(idx\>=0\)\{:attractorIndex=idx:\}:\}else\{:powerChain\-=1:\}:z\.y\+=d\.y/2:if\(index\<count\)\{:if\(index=0\)\{:z=Mobius\.TransformPoint\(m,z\):\}else\{:z=Affine\.TransformPoint\(s\[index\-1],z\):\}:\}else\{:z\.y=pLine\[index\-count]:powerChain=0:\}:z\.y\-=d\.y/2$"
    Private Const InlineMobiusPatterns As String = "^if\(powerChain=0\)\{:powerChain=IIf\(Random\.Number\(\)\<Weight,0,Random\.Integer\(Power\)\):index=Math\.GenerateIndex\(indexLUT\[]\):generator0Active=Random\.Boolean\(\):idx=IIf\(generator0Active,k0\[index],k1\[index]\):if\(idx\>=0\)\{:attractorIndex=idx:\}:\}else\{:powerChain\-=1:\}:if\(index\<count\)\{:if\(generator0Active\)\{:z=Mobius\.TransformPoint\(generator0\[index],z\):\}else\{:z=Mobius\.TransformPoint\(generator1\[index],z\):\}:\}else\{:pL=pLine\[index\-count]:if\(generator0Active\)\{:z=IIf\(pL.r=0,Complex\(z\.x,pL\.i\),Complex\(pL\.i,z\.y\)\):\}else\{:z=Mobius\.TransformPoint\(R1,z\):z=IIf\(pL.r=0,Complex\(z\.x,pL\.i\),Complex\(pL\.i,z\.y\)\):z=Mobius\.TransformPoint\(R0,z\):\}:powerChain=0:\}$"
    Private Const InlineMobiusTransformation As String = "^if\(powerChain=0\)\{:attractorIndex=Math\.GenerateIndex\(indexLUT\[]\):powerChain=IIf\(Random\.Number\(\)\<weight,0,Random\.Integer\(power\)\):\}else\{:powerChain\-=1:\}:z=Mobius\.TransformPoint\(generator\[attractorIndex],z\)$"
    ''' <summary>
    ''' InlineAffineTransformation0 and 1 capture the count or index-table name and the transform
    ''' array name. Forms 2 and 3 match fixed text only.
    ''' </summary>
    Private Const InlineAffineTransformation0 As String = "^attractorIndex=Random\.Integer\((?<count>[_a-zA-Z][_a-zA-Z0-9]*)\):z=Affine\.TransformPoint\((?<array>[_a-zA-Z][_a-zA-Z0-9]*)\[attractorIndex],z\)$"
    Private Const InlineAffineTransformation1 As String = "^attractorIndex=Math\.GenerateIndex\((?<index>[_a-zA-Z][_a-zA-Z0-9]*)\[]\):z=Affine\.TransformPoint\((?<array>[_a-zA-Z][_a-zA-Z0-9]*)\[attractorIndex],z\)$"
    Private Const InlineAffineTransformation2 As String = "^i=Math\.GenerateIndex\(indexLUT\[]\):z=Affine\.TransformPoint\(s0\[i],z\):z=Transformation\.ApplyAll\(z\):z=Affine\.TransformPoint\(s1\[i],z\):attractorIndex=index\[i]$"
    Private Const InlineAffineTransformation3 As String = "^index=IIf\(Random\.Number\(\)\<Weight,0,1\):z=Affine\.TransformPoint\(s0\[index],z\):z=Transformation\.Apply\(index,z\):z=Affine\.TransformPoint\(s1\[index],z\):attractorIndex=IIf\(index=0,0,HighBit\)\+Int\(attractorIndex/2\)$"
    ''' <summary>
    ''' Block headers for enums, constants, option sets, pages, data files and eval all end in "{".
    ''' "optionArray x{" and "optionMap x(...){" cannot match OptionStatement, which needs a blank
    ''' right after "option".
    ''' </summary>
    Private Const EnumStatement As String = "^enum .*\{$"
    Private Const IndexedEnum As String = "^IndexedEnum(?<args>\(.*\))$"
    Private Const IntegerEnum As String = "^IntegerEnum(?<args>\(.*\))$"
    Private Const ConstantsStatement  As String  = "^constants\{$"
    Private Const NamedConstantsStatement  As String  = "^constants .*\{$"
    Private Const FunctionSetStatement  As String  = "^functionSet .*\{$"
    Private Const OptionSetStatement  As String  = "^optionArray .*\{$"
    ''' <summary>
    ''' The name group is greedy, so it stops just before the last "(" on the line. The opts group
    ''' takes the text between that parenthesis and the ")" before "{", without the parentheses
    ''' themselves.
    ''' </summary>
    Private Const OptionMapStatement  As String  = "^optionMap\s+(?<name>.*)\((?<opts>.*)\)\{$"
    ''' <summary>
    ''' An option map item has the form name,"label",values. The label must be a quoted run and,
    ''' being greedy, stretches to the last quote followed by a comma. For red,"Red",255,0,0 the
    ''' name is red, the label group is "Red" with its quotes, and values is 255,0,0.
    ''' </summary>
    Private Const OptionMapItem  As String  = "^(?<name>.*),(?<label>"".*""),(?<values>.*)$"
    Private Const OptionStatement  As String  = "^option\s+.*\{$"
    Private Const DividerStatement  As String  = "^divider\s*\{$"
    Private Const PageStatement  As String  = "^page\{$"
    Private Const DataFileStatement  As String  = "^dataFile\s+.*\{$"
    Private Const EvalStatement As String = "^eval(?<args>\(.*\))\{$"
    ''' <summary>
    ''' EndBlockStatement matches a line that is exactly "}". EndingBlockStatement matches any line
    ''' starting with "}", and StartingBlockStatement any line ending with "{". A line such as
    ''' "}else{" therefore counts as both ending and starting a block, but not as a plain end.
    ''' </summary>
    Private Const EndBlockStatement As String = "^\}$"
    Private Const StartingBlockStatement As String = "^.*\{$"
    Private Const EndingBlockStatement As String = "^\}.*$"
    ''' <summary>
    ''' Collapses a line break followed by one or more lines that are empty or hold only blanks into
    ''' a single line break, so "a", an empty line, a blank-only line and "b" become "a" and "b" on
    ''' consecutive lines.
    ''' </summary>
    Private Const MultipleLFs As String  = "\n( *\n)+"
    ''' <summary>
    ''' Matches a backslash, a line break and the leading blanks of the next line. Removing the
    ''' match joins a continued line to the next one with no gap.
    ''' </summary>
    Private Const LineContinuation As String = "\\\n *"
    ''' <summary>
    ''' Each pattern is compiled once into a Shared Regex that every call below reuses, so no
    ''' recogniser builds a pattern at call time.
    ''' </summary>
    Private Shared reValidMethodName As Regex = _
        new Regex(ValidMethodName, RegexOptions.Compiled)
    Private Shared reValidIdentifierName As Regex = _
        new Regex(ValidIdentifierName, RegexOptions.Compiled)
    Private Shared reIdentifierName As Regex = _
        new Regex(IdentifierName, RegexOptions.Compiled)
    Private Shared reArrayIdentifierName As Regex = _
        new Regex(ArrayIdentifierName, RegexOptions.Compiled)
    Private Shared reValidMacroArgument As Regex = _
        new Regex(ValidMacroArgument, RegexOptions.Compiled)
    Private Shared reValidMacroArrayArgument As Regex = _
        new Regex(ValidMacroArrayArgument, RegexOptions.Compiled)
    Private Shared reValidMacroObjectArgument As Regex = _
        new Regex(ValidMacroObjectArgument, RegexOptions.Compiled)
    Private Shared reValidMacroObjectArrayArgument As Regex = _
        new Regex(ValidMacroObjectArrayArgument, RegexOptions.Compiled)
    Private Shared reSpecialCharacter As Regex = _
        new Regex(SpecialCharacter, RegexOptions.Compiled)
    ''' <summary>
    ''' The statement patterns use IgnoreCase, so "complex a[3]" or "DEBUG.PRINT(...)" match as
    ''' well. That is why ParseDebugStatement lowercases the name before comparing it. The lexical
    ''' patterns above and the block-structure patterns near the end are case-sensitive.
    ''' </summary>
    Private Shared reArrayDeclaration As Regex = _
        new Regex(ArrayDeclaration, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayDeclarationAndInit As Regex = _
        new Regex(ArrayDeclarationAndInit, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArraySpec As Regex = _
        new Regex(ArraySpec, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reObjectDeclaration As Regex = _
        new Regex(ObjectDeclaration, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reObjectDeclarationAndInit As Regex = _
        new Regex(ObjectDeclarationAndInit, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reObjectArrayDeclaration As Regex = _
        new Regex(ObjectArrayDeclaration, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reObjectArrayDeclarationAndInit As Regex = _
        new Regex(ObjectArrayDeclarationAndInit, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reDebugStatement As Regex = _
        new Regex(DebugStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reDebugStatementArgs As Regex = _
        new Regex(DebugStatementArgs, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reDebugStatementNoArgs As Regex = _
        new Regex(DebugStatementNoArgs, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared rePrintSymbolsStatement As Regex = _
        new Regex(PrintSymbolsStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared rePrintProxyStatement As Regex = _
        new Regex(PrintProxyStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared rePrintEnumStatement As Regex = _
        new Regex(PrintEnumStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared rePrintColorStatement As Regex = _
        new Regex(PrintColorStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared rePrintArrayStatement As Regex = _
        new Regex(PrintArrayStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayAppendStatement As Regex = _
        new Regex(ArrayAppendStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayAppendValueStatement As Regex = _
        new Regex(ArrayAppendValueStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayAppendArrayStatement As Regex = _
        new Regex(ArrayAppendArrayStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayCopyStatement As Regex = _
        new Regex(ArrayCopyStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayClearStatement As Regex = _
        new Regex(ArrayClearStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayReverseStatement As Regex = _
        new Regex(ArrayReverseStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayFillStatement As Regex = _
        new Regex(ArrayFillStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reArrayReDimStatement As Regex = _
        new Regex(ArrayReDimStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reGeometryGeneratePointsOnEpicycloidStatement As Regex = _
        new Regex(GeometryGeneratePointsOnEpicycloidStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reGeometryGeneratePointsOnHypocycloidStatement As Regex = _
        new Regex(GeometryGeneratePointsOnHypocycloidStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reGeometryGeneratePointsOnOscillator As Regex = _
        new Regex(GeometryGeneratePointsOnOscillator, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reGeometryGeneratePointsOnRose As Regex = _
        new Regex(GeometryGeneratePointsOnRose, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapInitializeStatement As Regex = _
        new Regex(CurveTrapInitializeStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapInitializeSolidPolygonOptionsStatement As Regex = _
        new Regex(CurveTrapInitializeSolidPolygonOptionsStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddCircleStatement As Regex = _
        new Regex(CurveTrapAddCircleStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddLineStatement As Regex = _
        new Regex(CurveTrapAddLineStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddSegmentStatement As Regex = _
        new Regex(CurveTrapAddSegmentStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddShapeStatement As Regex = _
        new Regex(CurveTrapAddShapeStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddShape2Statement As Regex = _
        new Regex(CurveTrapAddShape2Statement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddSolidPolygonStatement As Regex = _
        new Regex(CurveTrapAddSolidPolygonStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddCurveStatement As Regex = _
        new Regex(CurveTrapAddCurveStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddCurve2Statement As Regex = _
        new Regex(CurveTrapAddCurve2Statement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapAddKnotStatement As Regex = _
        new Regex(CurveTrapAddKnotStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCurveTrapPrintCircleStatisticsStatement As Regex = _
        new Regex(CurveTrapPrintCircleStatisticsStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHyperbolicTilingInitializeStatement As Regex = _
        new Regex(HyperbolicTilingInitializeStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHyperbolicTilingInitializeTransformationsStatement As Regex = _
        new Regex(HyperbolicTilingInitializeTransformationsStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHyperbolicTilingInitializeSymmetryStatement As Regex = _
        new Regex(HyperbolicTilingInitializeSymmetryStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHyperbolicTilingInitializeWeightsStatement As Regex = _
        new Regex(HyperbolicTilingInitializeWeightsStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reRandomSeedStatement As Regex = _
        new Regex(RandomSeedStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reOverrideValueStatement As Regex = _
        new Regex(OverrideValueStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reOverrideValueStatementArgs As Regex = _
        new Regex(OverrideValueStatementArgs, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reMethodCallStart As Regex = _
        new Regex(MethodCallStart, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reMethodCall As Regex = _
        new Regex(MethodCall, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reSimpleMacroDefinition As Regex = _
        new Regex(SimpleMacroDefinition, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reSimpleMacroDefinitionWithType As Regex = _
        new Regex(SimpleMacroDefinitionWithType, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reExtendedMacroDefinition As Regex = _
        new Regex(ExtendedMacroDefinition, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reExtendedMacroDefinitionWithType As Regex = _
        new Regex(ExtendedMacroDefinitionWithType, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reObjectDefinition As Regex = _
        new Regex(ObjectDefinition, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reDefineBlockNoArgs As Regex = _
        new Regex(DefineBlockNoArgs, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reDefineBlockWithArgs As Regex = _
        new Regex(DefineBlockWithArgs, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reDefineBlockEnd As Regex = _
        new Regex(DefineBlockEnd, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reIncludeStatementNoArgs As Regex = _
        new Regex(IncludeStatementNoArgs, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reIncludeStatementWithArgs As Regex = _
        new Regex(IncludeStatementWithArgs, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reSwitchStatement As Regex = _
        new Regex(SwitchStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reCaseStatement As Regex = _
        new Regex(CaseStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reWhileStatement As Regex = _
        new Regex(WhileStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reForStatement As Regex = _
        new Regex(ForStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reIfStatement As Regex = _
        new Regex(IfStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reElseIfStatement As Regex = _
        new Regex(ElseIfStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reElseStatement As Regex = _
        new Regex(ElseStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reReturnStatement As Regex = _
        new Regex(ReturnStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reMacroReturnStatement As Regex = _
        new Regex(MacroReturnStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reBreakStatement As Regex = _
        new Regex(BreakStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reContinueStatement As Regex = _
        new Regex(ContinueStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHornerEvaluatePolynomialStatement As Regex = _
        new Regex(HornerEvaluatePolynomialStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHornerEvaluatePolynomialPlusCStatement As Regex = _
        new Regex(HornerEvaluatePolynomialPlusCStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHornerEvaluatePolynomialQuotientStatement As Regex = _
        new Regex(HornerEvaluatePolynomialQuotientStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHornerEvaluatePolynomialQuotientPlusCStatement As Regex = _
        new Regex(HornerEvaluatePolynomialQuotientPlusCStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHornerEvaluatePolynomialAndDerivativeStatement As Regex = _
        new Regex(HornerEvaluatePolynomialAndDerivativeStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reHornerEvaluatePolynomialQuotientAndDerivativeStatement As Regex = _
        new Regex(HornerEvaluatePolynomialQuotientAndDerivativeStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reSolverApplyToPolynomialStatement As Regex = _
        new Regex(SolverApplyToPolynomialStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reSolverApplyToPolynomialPlusCStatement As Regex = _
        new Regex(SolverApplyToPolynomialPlusCStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineJuliaTransform As Regex = _
        new Regex(InlineJuliaTransform, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineAffineTransform1 As Regex = _
        new Regex(InlineAffineTransform1, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineAffineTransform2 As Regex = _
        new Regex(InlineAffineTransform2, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineAffineTransform3 As Regex = _
        new Regex(InlineAffineTransform3, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineMobiusTransform1 As Regex = _
        new Regex(InlineMobiusTransform1, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineMobiusTransform2 As Regex = _
        new Regex(InlineMobiusTransform2, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineMobiusTransform3 As Regex = _
        new Regex(InlineMobiusTransform3, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineCircleInversion As Regex = _
        new Regex(InlineCircleInversion, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineAffineArray As Regex = _
        new Regex(InlineAffineArray, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineMobiusArray As Regex = _
        new Regex(InlineMobiusArray, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineTransformationShift As Regex = _
        new Regex(InlineTransformationShift, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineSierpinskiTriangle As Regex = _
        new Regex(InlineSierpinskiTriangle, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineApollonianGasketVariations As Regex = _
        new Regex(InlineApollonianGasketVariations, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineMobiusDragonIFS As Regex = _
        new Regex(InlineMobiusDragonIFS, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineMobiusPatterns As Regex = _
        new Regex(InlineMobiusPatterns, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineMobiusTransformation As Regex = _
        new Regex(InlineMobiusTransformation, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineAffineTransformation0 As Regex = _
        new Regex(InlineAffineTransformation0, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineAffineTransformation1 As Regex = _
        new Regex(InlineAffineTransformation1, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineAffineTransformation2 As Regex = _
        new Regex(InlineAffineTransformation2, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reInlineAffineTransformation3 As Regex = _
        new Regex(InlineAffineTransformation3, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reEnumStatement As Regex = _
        new Regex(EnumStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reIndexedEnum As Regex = _
        new Regex(IndexedEnum, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reIntegerEnum As Regex = _
        new Regex(IntegerEnum, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reConstantsStatement As Regex = _
        new Regex(ConstantsStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reNamedConstantsStatement As Regex = _
        new Regex(NamedConstantsStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reFunctionSetStatement As Regex = _
        new Regex(FunctionSetStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reOptionSetStatement As Regex = _
        new Regex(OptionSetStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reOptionMapStatement As Regex = _
        new Regex(OptionMapStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    ''' <summary>
    ''' Built without IgnoreCase, which changes nothing here because the pattern contains no
    ''' letters.
    ''' </summary>
    Private Shared reOptionMapItem As Regex = _
        new Regex(OptionMapItem, RegexOptions.Compiled)
    Private Shared reOptionStatement As Regex = _
        new Regex(OptionStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reDividerStatement As Regex = _
        new Regex(DividerStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared rePageStatement As Regex = _
        new Regex(PageStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reDataFileStatement As Regex = _
        new Regex(DataFileStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reEvalStatement As Regex = _
        new Regex(EvalStatement, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    Private Shared reEndBlockStatement As Regex = _
        new Regex(EndBlockStatement, RegexOptions.Compiled)
    Private Shared reStartingBlockStatement As Regex = _
        new Regex(StartingBlockStatement, RegexOptions.Compiled)
    Private Shared reEndingBlockStatement As Regex = _
        new Regex(EndingBlockStatement, RegexOptions.Compiled)
    Private Shared reMultipleLFs As Regex = _
        new Regex(MultipleLFs, RegexOptions.Compiled)
    Private Shared reLineContinuation As Regex = _
        new Regex(LineContinuation, RegexOptions.Compiled)
    ''' <summary>
    ''' Used only by RemoveWhiteSpace, to turn each remaining line break into ":".
    ''' </summary>
    Private Shared reNewlines As Regex = _
        new Regex("\n", RegexOptions.Compiled)
    ''' <summary>
    ''' Lazily built caches shared by all callers: the ArrayList of default literals and a typed
    ''' array snapshot taken from it.
    ''' </summary>
    Private Shared m_DefaultLiteralArray  As ArrayList
    Private Shared m_DefaultLiterals As ComplexExpr.ComplexSymbol()
    ''' <summary>
    ''' The imaginary-literal patterns cover digits with an exponent, plain digits, and the two
    ''' leading-dot forms, each ending in i or I. Like the identifier patterns they start with \G,
    ''' so ParseImagNumber tests the text at pos and never skips ahead.
    ''' </summary>
    Private Const ImagNum1 As String = "(\G[+-]?\d+\.?\d*[eE][+-]?\d+[iI])"
    Private Const ImagNum2 As String = "(\G[+-]?\d+\.?\d*[iI])"
    Private Const ImagNum3 As String = "(\G[+-]?\.\d+[eE][+-]?\d+[iI])"
    Private Const ImagNum4 As String = "(\G[+-]?\.\d+[iI])"
    ''' <summary>
    ''' The real patterns mirror the imaginary ones without the suffix. The exponent forms are tried
    ''' first in ParseRealNumber because RealNum2 alone would stop at "1" in "1e5" and leave "e5"
    ''' unparsed, which would make ParseComplexNumber fail.
    ''' </summary>
    Private Const RealNum1 As String = "(\G[+-]?\d+\.?\d*[eE][+-]?\d+)"
    Private Const RealNum2 As String = "(\G[+-]?\d+\.?\d*)"
    Private Const RealNum3 As String = "(\G[+-]?\.\d+[eE][+-]?\d+)"
    Private Const RealNum4 As String = "(\G[+-]?\.\d+)"
    Private Shared reImagNum1 As Regex = _
        new Regex(ImagNum1, RegexOptions.Compiled)
    Private Shared reImagNum2 As Regex = _
        new Regex(ImagNum2, RegexOptions.Compiled)
    Private Shared reImagNum3 As Regex = _
        new Regex(ImagNum3, RegexOptions.Compiled)
    Private Shared reImagNum4 As Regex = _
        new Regex(ImagNum4, RegexOptions.Compiled)
    Private Shared reRealNum1 As Regex = _
        new Regex(RealNum1, RegexOptions.Compiled)
    Private Shared reRealNum2 As Regex = _
        new Regex(RealNum2, RegexOptions.Compiled)
    Private Shared reRealNum3 As Regex = _
        new Regex(RealNum3, RegexOptions.Compiled)
    Private Shared reRealNum4 As Regex = _
        new Regex(RealNum4, RegexOptions.Compiled)

    ''' <summary>
    ''' Converting CRLF to LF first and then every LF to CRLF makes mixed line endings uniform
    ''' without doubling them. "a", CRLF, "b", LF, "c" becomes "a", LF, "b", LF, "c", then "a",
    ''' CRLF, "b", CRLF, "c". Nothing or an empty string is returned as given.
    ''' </summary>
    Public Shared Function NormalizeInstructions(instructions As string) As string
        If Not String.IsNullOrEmpty(instructions) Then
            instructions = Utilities.CommonTools.StringReplace(instructions, ControlChars.CrLf, ControlChars.Lf)
            instructions = Utilities.CommonTools.StringReplace(instructions, ControlChars.Lf, ControlChars.CrLf)
        End If
        Return instructions
    End Function

    ''' <summary>
    ''' Produces the one-line form the multi-statement Inline patterns expect. The prepared lines
    ''' "if(a){", "b=1" and "}" become "if(a){:b=1:}".
    ''' </summary>
    Public Shared Function RemoveWhiteSpace(instructions As string) As string
        Return reNewlines.Replace(PrepareInstructions(instructions), ":")
    End Function

    ''' <summary>
    ''' Returns one element per prepared statement. Blank runs are collapsed, but a single trailing
    ''' line break survives, so "a" followed by a newline yields two elements: "a" and an empty
    ''' string.
    ''' </summary>
    Public Shared Function GenerateBlock(instructions As string) As String()
        Return Split(PrepareInstructions(instructions), Constants.vbLf)
    End Function

    ''' <summary>
    ''' The order of steps matters. Continuations are joined before the text is split, so a
    ''' statement broken with a trailing backslash reaches PrepareLine whole. PrepareLine then
    ''' splits at braces and colons, and the empty lines this leaves are what the final collapse
    ''' removes. For example, "if(a){:b=1:}" becomes "if(a){", two breaks, "b=1", two breaks, "}",
    ''' and is then reduced to single breaks.
    ''' </summary>
    Private Shared Function PrepareInstructions(instructions As string) As string
        ' The continuation pattern matches a backslash followed by LF only, so CRLF must be
        ' reduced to LF first or the CR would sit between them.
        instructions = Utilities.CommonTools.StringReplace(instructions, ControlChars.CrLf, ControlChars.Lf)
        instructions = reLineContinuation.Replace(instructions, "")
        Dim lines As String() = Split(instructions, Constants.vbLf)
        Dim n As Integer
        Dim temp As String
        For n = 0 To lines.Length - 1
            temp = lines(n)
            lines(n) = PrepareLine(temp)
        Next
        instructions = Join(lines, vbLf)
        Return reMultipleLFs.Replace(instructions, ControlChars.Lf)
    End Function

    ''' <summary>
    ''' Strips a trailing comment and normalises one source line while leaving double-quoted
    ''' literals verbatim. A line without any quote takes the short path. Otherwise the characters
    ''' are walked: unquoted runs go through PrepareString and quoted runs are copied as they are.
    ''' For example, Debug.Print("a: b", x) ; note becomes Debug.Print("a: b",x), with the colon
    ''' inside the literal neither split nor despaced.
    ''' </summary>
    Public Shared Function PrepareLine(s As String) As String
        '! comments may be delimited by ' single quote or ; semicolon
        Dim pos As Integer = s.IndexOf(""""c)
        If pos < 0 Then
            pos = CommentIndex(s)
            If pos >= 0 Then
                s = s.Substring(0, pos)
            End If
            ' PrepareString may add line breaks at the ends, such as the one after a final "{".
            ' Trim removes them, so "if(a){" comes back as "if(a){".
            Return PrepareString(s).Trim()
        End If

        ' preparedString accumulates the output, literal holds the current quoted run including
        ' its quotes, and unquoted holds the pending text outside quotes. unquoted is flushed
        ' through PrepareString whenever a quote opens and once more after the loop.
        Dim preparedString As New String("")
        Dim inQuoted As Boolean = False
        Dim literal As New String("")
        Dim unquoted As New String("")
        For n As Integer = 0 To s.Length - 1
            Dim c As Char = s.Chars(n)
            If inQuoted Then
                If c.Equals(""""c) Then
                    literal += c
                    preparedString += literal
                    literal = ""
                    inQuoted = False
                ElseIf c.Equals("\"c) Then
                    Dim peek As Integer = n + 1
                    If peek < s.Length Then
                        If s.Chars(peek).Equals(""""c) Then
                            literal += c
                            c = """"c
                            n += 1
                        End If
                    End If
                    literal += c
                Else
                    literal += c
                End If
            Else
                ' At an opening quote, the text collected so far is prepared before the literal
                ' starts, so blank stripping and line breaking stop at the quote.
                If c.Equals(""""c) Then
                    preparedString += PrepareString(unquoted)
                    unquoted = ""
                    literal = """"
                    inQuoted = True
                Else
                    ' A ' or ; outside quotes ends the line. Inside a literal both are kept, so a
                    ' string such as "a;b" survives intact.
                    If c.Equals("'"c) Then
                        Exit For
                    ElseIf c.Equals(";"c) Then
                        Exit For
                    Else
                        unquoted += c
                    End If
                End If
            End If
        Next
        ' An unterminated literal is kept as it stands rather than dropped. Any unquoted text
        ' before it was already flushed when the quote opened.
        If inQuoted Then
            preparedString += literal
        Else
            preparedString += PrepareString(unquoted)
        End If
        Return preparedString.Trim()
    End Function

    ''' <summary>
    ''' Returns the smaller non-negative index of ' and ;, or -1 when neither occurs. For "x=1 ; y '
    ''' z" it returns 4, the semicolon, even though a quote follows later.
    ''' </summary>
    Private Shared Function CommentIndex(s As string) As Integer
                    Dim squote As Integer = s.IndexOf("'"c)
                    Dim semicolon As Integer = s.IndexOf(";"c)
                    If squote >= 0 Then
                        If semicolon >= 0 Then
                            If squote < semicolon Then
                                Return squote
                            Else
                                Return semicolon
                            End If
                        Else
                            Return squote
                        End If
                    Else
                        Return semicolon
                    End If
            End Function

    ''' <summary>
    ''' Strips blanks around special characters first, then puts a line break after each "{", before
    ''' each "}" and in place of each ":". Because "{" is handled before "}", "}else{" becomes a
    ''' break, "}else{", a break, which keeps the brace-else-brace shape on one line as
    ''' ElseStatement expects.
    ''' </summary>
    Private Shared Function PrepareString(s As string) As string
        ' strip out blanks around special characters
        s = reSpecialCharacter.Replace(s, "${specialChar}")
        Dim pos As Integer = s.IndexOf("{"c)
        If pos >= 0 Then
            s = Utilities.CommonTools.StringReplace(s, "{", "{" & ControlChars.Lf)
        End If

        pos = s.IndexOf("}"c)
        If pos >= 0 Then
            s = Utilities.CommonTools.StringReplace(s, "}", ControlChars.Lf & "}")
        End If

        pos = s.IndexOf(":"c)
        If pos >= 0 Then
            s = Utilities.CommonTools.StringReplace(s, ":", ControlChars.Lf)
        End If

        Return s
    End Function

    ' static methods
    Public Shared Function DefaultLiteralArray() As ArrayList
        ' The list is built on the first call, and the same instance is returned from then on.
        ' Anything a caller adds or removes is therefore seen by every later caller, and by
        ' DefaultLiterals if it has not run yet. True and False map to 1 and 0, and Math.Phi is
        ' computed as (1+sqrt 5)/2, about 1.618.
        If m_DefaultLiteralArray Is Nothing Then
            m_DefaultLiteralArray = new ArrayList()
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("True", 1))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("False", 0))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("Math.PI", 3.141592653589793))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("Math.2PI", 6.283185307179586))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("Math.PIdiv2", 1.5707963267948966))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("Math.1divPI", 0.3183098861837907))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("Math.E", 2.718281828459045))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("Math.Phi", (1+Math.Sqrt(5))/2))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("Infinity", Double.PositiveInfinity))
            m_DefaultLiteralArray.Add(ComplexExpr.CreateLiteral("NaN", Double.NaN))
        End If
        Return m_DefaultLiteralArray
    End Function

    ''' <summary>
    ''' Calling DefaultLiteralArray() in the size expression ensures m_DefaultLiteralArray exists
    ''' before Array.Copy reads the field directly. The array is a snapshot taken once: with the ten
    ''' default entries its upper bound is 9, and later changes to the list are not reflected.
    ''' </summary>
    Public Shared Function DefaultLiterals() As ComplexExpr.ComplexSymbol()
        If m_DefaultLiterals Is Nothing Then
            m_DefaultLiterals = new ComplexExpr.ComplexSymbol(DefaultLiteralArray().Count-1) {}
            Array.Copy(m_DefaultLiteralArray.ToArray(), m_DefaultLiterals, m_DefaultLiteralArray.Count)
        End If
        Return m_DefaultLiterals
    End Function

    ''' <summary>
    ''' Copies an ArrayList into a typed array. An empty list gives upper bound -1, which is an
    ''' empty array. Array.Copy throws InvalidCastException if an element cannot be stored as a
    ''' FunctionProxy.
    ''' </summary>
    Public Shared Function Proxies(proxyArray As System.Collections.ArrayList) As ComplexExpr.FunctionProxy()
        Dim a As ComplexExpr.FunctionProxy() = _
            new ComplexExpr.FunctionProxy(proxyArray.Count-1) {}
        Array.Copy(proxyArray.ToArray(), a, proxyArray.Count)
        Return a
    End Function

    ''' <summary>
    ''' The rules are those of ValidMethodName: dotted names pass, but blanks, operators and a
    ''' leading digit fail.
    ''' </summary>
    Public Shared Function IsValidMethodName(s As String) As Boolean
        Return reValidMethodName.Match(s).Success
    End Function

    Public Shared Function IsValidIdentifierName(s As string) As Boolean
        Return reValidIdentifierName.Match(s).Success
    End Function

    ''' <summary>
    ''' Compares name against the 15 reserved words one by one with StringMatch and stops at the
    ''' first hit. The array is rebuilt on every call. Complex, const and byref are reserved even
    ''' though declarations and macro arguments use them as type names or prefixes.
    ''' </summary>
    Public Shared Function IsKeyword(name As String) As Boolean
        Dim keywords As string() = _
            new String(14) {"if", "else", "elseif", "while", "for", _
                            "switch", "case", "return", "break", "continue", _
                            "object", "complex", "void", "byref", "const"}
        For n As Integer = 0 To keywords.Length -1
                    If Utilities.CommonTools.StringMatch(name, keywords(n)) Then
                        Return True
                    End If
            Next
        Return False
    End Function

    ''' <summary>
    ''' Reads the identifier that begins exactly at pos, including an optional $, and returns
    ''' Nothing if another character is there. For "3*$abc+1", pos 2 gives "$abc" and pos 0 gives
    ''' Nothing. A failed Match has Length 0, which is what the test relies on.
    ''' </summary>
    Public Shared Function IdentifierAtPosition(s As string, pos As Integer) As String
        Dim Match As Match = reIdentifierName.Match(s, pos)
        If Match.Length = 0 Then
            Return Nothing
        Else
            Return Match.ToString()
        End If
        
    End Function

    ''' <summary>
    ''' Returns the name only when "[" follows it directly. The bracket is part of the match but not
    ''' of the result, so for "x=arr[2]" at pos 2 the result is "arr" and the bracket lies at pos
    ''' plus the name's length.
    ''' </summary>
    Public Shared Function ArrayIdentifierAtPosition(s As string, pos As Integer) As String
        Dim Match As Match = reArrayIdentifierName.Match(s, pos)
        If Match.Success Then
           Return Match.Groups("name").Value
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Classifies one macro parameter. The byref prefix is removed first, then the four shapes are
    ''' tried from plainest to most detailed, and an untyped argument gets type "Complex". For
    ''' example, "byref c[,]" gives isByRef True, type Complex, name c and rank 2, while "Color col"
    ''' gives rank 0. When nothing matches, only isByRef has been assigned.
    ''' </summary>
    Public Shared Function IsValidMacroArgument( _
        s As string, _
        ByRef isByRef As Boolean, _
        ByRef type As string, _
        ByRef name As String, _
        ByRef rank As Integer) As Boolean
        isByRef = Utilities.CommonTools.StringMatch(s, 0, ByRefToken)
        If isByRef Then
            ' TrimStart drops any extra blanks left after "byref ", so "byref   x" still reduces
            ' to "x".
            s = s.Substring(ByRefToken.Length).TrimStart()
        End If

        Dim Match As Match = reValidMacroArgument.Match(s)
        If Match.Success Then
            type = "Complex"
            name = Match.Groups("name").Value
            rank = 0
            Return True
        End If

        Match = reValidMacroArrayArgument.Match(s)
        If Match.Success Then
            type = "Complex"
            name = Match.Groups("name").Value
            ' The rank is the number of commas plus one, so "[]" is 1 and "[,,]" is 3.
            rank = Match.Groups("rank").Value.Length() + 1
            Return True
        End If

        Match = reValidMacroObjectArgument.Match(s)
        If Match.Success Then
            type = Match.Groups("type").Value
            name = Match.Groups("name").Value
            rank = 0
            Return True
        End If

        Match = reValidMacroObjectArrayArgument.Match(s)
        If Match.Success Then
            type = Match.Groups("type").Value
            name = Match.Groups("name").Value
            rank = Match.Groups("rank").Value.Length() + 1
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Tries the Complex forms before the typed forms because "Complex a[3]" also fits
    ''' ObjectArrayDeclaration. Taking the Complex branch first is what makes type come back empty
    ''' for Complex arrays. For example, "const Complex pts[4,2]=v" gives isConst True, name pts,
    ''' dims "4,2" and init v, while "Color c[n]" gives type Color. When nothing matches, only
    ''' isConst has been assigned.
    ''' </summary>
    Public Shared Function IsArrayDeclaration( _
        s As String, _
        ByRef type As String, _
        ByRef name As String, _
        ByRef dims As String, _
        ByRef init As String, _
        ByRef isConst As Boolean) As Boolean
        isConst = Utilities.CommonTools.StringMatch(s, 0, ConstToken)
        If isConst Then
            s = s.Substring(ConstToken.Length).TrimStart()
        End If

        Dim Match As Match = reArrayDeclaration.Match(s)
        If Match.Success Then
            ' An empty type string tells the caller that the element type is Complex, as opposed
            ' to a named object type.
            type = ""
            name = Match.Groups("name").Value
            dims = Match.Groups("dims").Value
            init = ""
            Return True
        End If

        Match = reArrayDeclarationAndInit.Match(s)
        If Match.Success Then
            type = ""
            name = Match.Groups("name").Value
            dims = Match.Groups("dims").Value
            init = Match.Groups("init").Value
            Return True
        End If

        Match = reObjectArrayDeclaration.Match(s)
        If Match.Success Then
            type = Match.Groups("type").Value
            name = Match.Groups("name").Value
            dims = Match.Groups("dims").Value
            init = ""
            Return True
        End If

        Match = reObjectArrayDeclarationAndInit.Match(s)
        If Match.Success Then
            type = Match.Groups("type").Value
            name = Match.Groups("name").Value
            dims = Match.Groups("dims").Value
            init = Match.Groups("init").Value
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Accepts only an empty rank bracket, so "a[,]" gives name a and rank 2 while "a[3]" fails.
    ''' The name may carry a leading $.
    ''' </summary>
    Public Shared Function IsArraySpec( _
        s As String, _
        ByRef name As String, _
        ByRef rank As Integer) As Boolean
        Dim Match As Match = reArraySpec.Match(s)
        If Match.Success Then
            name = Match.Groups("name").Value
            rank = Match.Groups("rank").Value.Length() + 1
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The form without an initialiser is tried first. The two forms are exclusive because the
    ''' first must end at the name and the second needs "=" right after it. "Complex z=0" matches
    ''' with type "Complex", and a bracketed name fails both patterns, so array declarations never
    ''' come through here.
    ''' </summary>
    Public Shared Function IsObjectDeclaration( _
        s As String, _
        ByRef type As string, _
        ByRef name As String, _
        ByRef init As String, _
        ByRef isConst As Boolean) As Boolean
        isConst = Utilities.CommonTools.StringMatch(s, 0, ConstToken)
        If isConst Then
            s = s.Substring(ConstToken.Length).TrimStart()
        End If

        Dim Match As Match = reObjectDeclaration.Match(s)
        If Match.Success Then
            type = Match.Groups("type").Value
            name = Match.Groups("name").Value
            init = ""
            Return True
        End If

        Match = reObjectDeclarationAndInit.Match(s)
        If Match.Success Then
            type = Match.Groups("type").Value
            name = Match.Groups("name").Value
            init = Match.Groups("init").Value
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Checks only the call name and parentheses. ParseDebugStatement can still fail for a line
    ''' this accepts, for example one whose first argument is not a quoted string.
    ''' </summary>
    Public Shared Function IsDebugStatement(s As string) As Boolean
        Return reDebugStatement.Match(s).Success
    End Function

    ''' <summary>
    ''' Tries the form without arguments first, then the form with arguments. The four names in the
    ''' pattern each have a Case branch, so type is always assigned on success. The format group,
    ''' quotes included, goes through RemoveQuotes, and each backslash-quote pair is then turned
    ''' into a plain quote. For example, Debug.Print("z=%f",z) gives DebugPrint, the quoted group
    ''' "z=%f" and arguments z.
    ''' </summary>
    Public Shared Function ParseDebugStatement(s As string, ByRef format As string, ByRef arguments As string, ByRef type As ComplexExpr.ComplexExprNode.SpecialMethodType) As Boolean
        Dim Match As Match = reDebugStatementNoArgs.Match(s)
        If Match.Success Then
            Select Case Match.Groups("name").Value.ToLower()
                Case "debug.error"
                    type = ComplexExpr.ComplexExprNode.SpecialMethodType.DebugError
                Case "debug.alert"
                    type = ComplexExpr.ComplexExprNode.SpecialMethodType.DebugAlert
                Case "debug.print"
                    type = ComplexExpr.ComplexExprNode.SpecialMethodType.DebugPrint
                Case "debug.printstring"
                    type = ComplexExpr.ComplexExprNode.SpecialMethodType.DebugPrintString
            End Select
            format = Utilities.CommonTools.RemoveQuotes(Match.Groups("format").Value)
            format = Utilities.CommonTools.StringReplace(format, "\""", """")
            ' When there is no argument list, arguments is set to an empty string rather than left
            ' unassigned.
            arguments = ""
            Return True
        End If

        Match = reDebugStatementArgs.Match(s)
        If Match.Success Then
            Select Case Match.Groups("name").Value.ToLower()
                Case "debug.error"
                    type = ComplexExpr.ComplexExprNode.SpecialMethodType.DebugError
                Case "debug.alert"
                    type = ComplexExpr.ComplexExprNode.SpecialMethodType.DebugAlert
                Case "debug.print"
                    type = ComplexExpr.ComplexExprNode.SpecialMethodType.DebugPrint
                Case "debug.printstring"
                    type = ComplexExpr.ComplexExprNode.SpecialMethodType.DebugPrintString
            End Select
            format = Utilities.CommonTools.RemoveQuotes(Match.Groups("format").Value)
            format = Utilities.CommonTools.StringReplace(format, "\""", """")
            ' Blanks around the argument list are trimmed. The format keeps its inner spacing
            ' because PrepareLine left the literal untouched.
            arguments = Match.Groups("arguments").Value.Trim()
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' args keeps its parentheses, for example "(a,b)" or "()".
    ''' </summary>
    Public Shared Function IsPrintSymbolsStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = rePrintSymbolsStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The proxy name must be one plain identifier, with no dots, $ or expression.
    ''' </summary>
    Public Shared Function IsPrintProxyStatement(s As string, ByRef proxyName As string) As Boolean
        Dim Match As Match = rePrintProxyStatement.Match(s)
        if Match.Success Then
                proxyName = Match.Groups("proxyName").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The enum name ends at the first comma because it cannot contain one, and everything after
    ''' it, commas included, is the expression. Debug.PrintEnum(Mode,a+b) gives Mode and a+b.
    ''' </summary>
    Public Shared Function IsPrintEnumStatement(s As string, ByRef enumName As string, ByRef enumExpr As string) As Boolean
        Dim Match As Match = rePrintEnumStatement.Match(s)
        if Match.Success Then
            enumName = Match.Groups("enumName").Value
            enumExpr = Match.Groups("enumExpr").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsPrintColorStatement(s As string, ByRef colorName As string) As Boolean
        Dim Match As Match = rePrintColorStatement.Match(s)
        if Match.Success Then
            colorName = Match.Groups("colorName").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The array name is whatever lies between the outer parentheses, handed back without any
    ''' check.
    ''' </summary>
    Public Shared Function IsPrintArrayStatement(s As string, ByRef arrayName As string) As Boolean
        Dim Match As Match = rePrintArrayStatement.Match(s)
        if Match.Success Then
            arrayName = Match.Groups("arrayName").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' This and the helpers that follow, up to the Horner derivative tests, share one form: a
    ''' prefix test, with the parenthesised argument text handed back through args and args left
    ''' unassigned on failure.
    ''' </summary>
    Public Shared Function IsArrayAppendStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reArrayAppendStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsArrayAppendValueStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reArrayAppendValueStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsArrayAppendArrayStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reArrayAppendArrayStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsArrayCopyStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reArrayCopyStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsArrayClearStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reArrayClearStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsArrayReverseStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reArrayReverseStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsArrayFillStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reArrayFillStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsArrayReDimStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reArrayReDimStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsGeometryGeneratePointsOnEpicycloidStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reGeometryGeneratePointsOnEpicycloidStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsGeometryGeneratePointsOnHypocycloidStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reGeometryGeneratePointsOnHypocycloidStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsGeometryGeneratePointsOnOscillator(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reGeometryGeneratePointsOnOscillator.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsGeometryGeneratePointsOnRose(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reGeometryGeneratePointsOnRose.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapInitializeStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapInitializeStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapInitializeSolidPolygonOptionsStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapInitializeSolidPolygonOptionsStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddCircleStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddCircleStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddLineStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddLineStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddSegmentStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddSegmentStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddShapeStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddShapeStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddShape2Statement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddShape2Statement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddSolidPolygonStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddSolidPolygonStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddCurveStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddCurveStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddCurve2Statement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddCurve2Statement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsCurveTrapAddKnotStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reCurveTrapAddKnotStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' There is no args parameter because the pattern accepts only empty parentheses.
    ''' </summary>
    Public Shared Function IsCurveTrapPrintCircleStatisticsStatement(s As string) As Boolean
        Dim Match As Match = reCurveTrapPrintCircleStatisticsStatement.Match(s)
        if Match.Success Then
                       Return True
           End If
           Return False
    End Function

    Public Shared Function IsHyperbolicTilingInitializeStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reHyperbolicTilingInitializeStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsHyperbolicTilingInitializeTransformationsStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reHyperbolicTilingInitializeTransformationsStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsHyperbolicTilingInitializeSymmetryStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reHyperbolicTilingInitializeSymmetryStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsHyperbolicTilingInitializeWeightsStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reHyperbolicTilingInitializeWeightsStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsHornerEvaluatePolynomialAndDerivativeStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reHornerEvaluatePolynomialAndDerivativeStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsHornerEvaluatePolynomialQuotientAndDerivative(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reHornerEvaluatePolynomialQuotientAndDerivativeStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsRandomSeedStatement(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reRandomSeedStatement.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' This is a shape check only. ParseOverrideValueStatement can still fail if the first argument
    ''' is not a quoted string.
    ''' </summary>
    Public Shared Function IsOverrideValueStatement(s As string) As Boolean
        Return reOverrideValueStatement.Match(s).Success
    End Function

    ''' <summary>
    ''' The quoted name group goes through RemoveQuotes, and the text after the comma becomes expr
    ''' as written. FSK.OverrideValue("iter",n*2) gives the quoted group "iter" and expr n*2.
    ''' </summary>
    Public Shared Function ParseOverrideValueStatement(s As string, ByRef name As string, ByRef expr As string) As Boolean
        Dim Match As Match = reOverrideValueStatementArgs.Match(s)
        If Match.Success Then
            name = Utilities.CommonTools.RemoveQuotes(Match.Groups("name").Value)
            expr = Match.Groups("expr").Value
            Return True
        End If
        Return false
    End Function

    ''' <summary>
    ''' Tests for name( at exactly pos and reports the possibly dotted name. The parenthesis is not
    ''' part of name, so it lies at pos plus the name's length.
    ''' </summary>
    Public Shared Function IsMethodCallStart(s As string, pos As Integer, ByRef name As string) As Boolean
        Dim Match As Match  = reMethodCallStart.Match(s, pos)
                    If Match.Success Then
                        name = Match.Groups("name").Value
                        Return True
                    End If
                    Return False
    End Function

    ''' <summary>
    ''' Splits a whole line of the form name(...) into the name and the parenthesised args. A macro
    ''' definition whose expression ends in ")", such as f(x)=g(y), also matches here with args
    ''' "(x)=g(y)", so this test does not rule out definitions.
    ''' </summary>
    Public Shared Function IsMethodCall(s As string, ByRef name As string, ByRef args As string) As Boolean
        Dim Match As Match = reMethodCall.Match(s)
                    If Match.Success Then
                        name = Match.Groups("name").Value
                        args = Match.Groups("args").Value
                        Return True
                    End If
                    Return False
    End Function

    ''' <summary>
    ''' Without an argument list, args is set to "()" so that both forms hand back the same
    ''' parenthesised shape. "#define Setup" gives Setup and "()", and "#define Scale(k)" gives
    ''' Scale and "(k)".
    ''' </summary>
    Public Shared Function IsDefineBlock(s As string, ByRef name As string, ByRef args As string) As Boolean
        Dim Match As Match = reDefineBlockNoArgs.Match(s)
        If Match.Success Then
                        name = Match.Groups("name").Value
                        args = "()"
                        Return True
                    End If
                    Match = reDefineBlockWithArgs.Match(s)
                    If Match.Success Then
                        name = Match.Groups("name").Value
                        args = Match.Groups("args").Value
                        Return True
                    End If
                    Return False
    End Function

    ''' <summary>
    ''' Matches a line that is #end, with trailing blanks allowed.
    ''' </summary>
    Public Shared Function IsDefineBlockEnd(s As string) As Boolean
        Return reDefineBlockEnd.Match(s).Success
    End Function

    ''' <summary>
    ''' Follows the same contract as IsDefineBlock, for #include lines: a missing argument list is
    ''' reported as "()".
    ''' </summary>
    Public Shared Function IsIncludeStatement(s As string, ByRef name As string, ByRef args As string) As Boolean
        Dim Match As Match = reIncludeStatementNoArgs.Match(s)
        If Match.Success Then
                        name = Match.Groups("name").Value
                        args = "()"
                        Return True
                    End If
                    Match = reIncludeStatementWithArgs.Match(s)
                    If Match.Success Then
                        name = Match.Groups("name").Value
                        args = Match.Groups("args").Value
                        Return True
                    End If
                    Return False
    End Function

    ''' <summary>
    ''' The typed form is tried first. An untyped definition reports type "complex" in lower case,
    ''' whereas IsValidMacroArgument reports "Complex", so the two spellings differ only in case.
    ''' "Complex f(x)=x*x" and "f(x)=x*x" give the same name, args and expr.
    ''' </summary>
    Public Shared Function IsSimpleMacroDefinition(s As string, ByRef type As string, ByRef name As string, ByRef args As String, ByRef expr As String) As Boolean
        Dim Match As Match = reSimpleMacroDefinitionWithType.Match(s)
        If Match.Success Then
            type = Match.Groups("type").Value
            name = Match.Groups("name").Value
            args = Match.Groups("args").Value
            expr = Match.Groups("expr").Value
            Return True
        End If
        Match = reSimpleMacroDefinition.Match(s)
        If Match.Success Then
            type = "complex"
            name = Match.Groups("name").Value
            args = Match.Groups("args").Value
            expr = Match.Groups("expr").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Follows the same typing rule as IsSimpleMacroDefinition, but there is no expression, since
    ''' the body follows in the block opened by "{".
    ''' </summary>
    Public Shared Function IsExtendedMacroDefinition(s As string, ByRef type As string, ByRef name As string, ByRef args As String) As Boolean
        Dim Match As Match = reExtendedMacroDefinitionWithType.Match(s)
        If Match.Success Then
            type = Match.Groups("type").Value
            name = Match.Groups("name").Value
            args = Match.Groups("args").Value
            Return True
        End If
        Match = reExtendedMacroDefinition.Match(s)
        If Match.Success Then
            type = "complex"
            name = Match.Groups("name").Value
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Accepts only "object name{", where the name has no dots or $.
    ''' </summary>
    Public Shared Function IsObjectDefinition(s As string, ByRef name As String) As Boolean
        Dim Match As Match = reObjectDefinition.Match(s)
        If Match.Success Then
            name = Match.Groups("name").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsSwitchStatement(s As string) As Boolean
        Return reSwitchStatement.Match(s).Success
    End Function

    ''' <summary>
    ''' The label text after case is not captured. Only the shape described at CaseStatement is
    ''' checked.
    ''' </summary>
    Public Shared Function IsCaseStatement(s As string) As Boolean
        Return reCaseStatement.Match(s).Success
    End Function

    Public Shared Function IsWhileStatement(s As string) As Boolean
        Return reWhileStatement.Match(s).Success
    End Function

    Public Shared Function IsForStatement(s As string) As Boolean
        Return reForStatement.Match(s).Success
    End Function

    Public Shared Function IsIfStatement(s As string) As Boolean
        Return reIfStatement.Match(s).Success
    End Function

    Public Shared Function IsElseIfStatement(s As string) As Boolean
        Return reElseIfStatement.Match(s).Success
    End Function

    Public Shared Function IsElseStatement(s As string) As Boolean
        Return reElseStatement.Match(s).Success
    End Function

    Public Shared Function IsReturnStatement(s As string) As Boolean
        Return reReturnStatement.Match(s).Success
    End Function

    ''' <summary>
    ''' The captured expression is trimmed, so "return x" gives "x". A bare "return" fails here
    ''' because the pattern needs at least one character after the keyword.
    ''' </summary>
    Public Shared Function IsMacroReturnStatement(s As string, ByRef expr As String) As Boolean
        Dim Match As Match = reMacroReturnStatement.Match(s)
                    If Match.Success Then
                        expr = Match.Groups("expr").Value.Trim()
                        Return True
                    End If
                    Return False
    End Function

    Public Shared Function IsBreakStatement(s As string) As Boolean
        Return reBreakStatement.Match(s).Success
    End Function

    Public Shared Function IsContinueStatement(s As string) As Boolean
        Return reContinueStatement.Match(s).Success
    End Function

    ''' <summary>
    ''' Matches exactly z=Horner.EvaluatePolynomial(coef[],z) and reports coef without its brackets,
    ''' so "z=Horner.EvaluatePolynomial(p[],z)" gives p.
    ''' </summary>
    Public Shared Function IsHornerEvaluatePolynomialStatement(s As string, ByRef coef As string) As Boolean
        Dim Match As Match = reHornerEvaluatePolynomialStatement.Match(s)
                    If Match.Success Then
                        coef = Match.Groups("coef").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    Public Shared Function IsHornerEvaluatePolynomialPlusCStatement(s As string, ByRef coef As string) As Boolean
        Dim Match As Match = reHornerEvaluatePolynomialPlusCStatement.Match(s)
                    If Match.Success Then
                        coef = Match.Groups("coef").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' coef0 is the first array named in the call and coef1 the second. Both must be written with
    ''' empty brackets.
    ''' </summary>
    Public Shared Function IsHornerEvaluatePolynomialQuotientStatement(s As string, ByRef coef0 As string, ByRef coef1 As string) As Boolean
        Dim Match As Match = reHornerEvaluatePolynomialQuotientStatement.Match(s)
                    If Match.Success Then
                        coef0 = Match.Groups("coef0").Value.Trim()
						coef1 = Match.Groups("coef1").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    Public Shared Function IsHornerEvaluatePolynomialQuotientPlusCStatement(s As string, ByRef coef0 As string, ByRef coef1 As string) As Boolean
        Dim Match As Match = reHornerEvaluatePolynomialQuotientPlusCStatement.Match(s)
                    If Match.Success Then
                        coef0 = Match.Groups("coef0").Value.Trim()
						coef1 = Match.Groups("coef1").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' Reports the method name, the extra argument and the coefficient array of
    ''' z=Solver.ApplyToPolynomial(method,arg,coef[],z). All three must be plain identifiers.
    ''' </summary>
    Public Shared Function IsSolverApplyToPolynomialStatement(s As string, ByRef method As string, ByRef arg As string, ByRef coef As string) As Boolean
        Dim Match As Match = reSolverApplyToPolynomialStatement.Match(s)
                    If Match.Success Then
                        method = Match.Groups("method").Value.Trim()
                        arg = Match.Groups("arg").Value.Trim()
                        coef = Match.Groups("coef").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    Public Shared Function IsSolverApplyToPolynomialPlusCStatement(s As string, ByRef method As string, ByRef arg As string, ByRef coef As string) As Boolean
        Dim Match As Match = reSolverApplyToPolynomialPlusCStatement.Match(s)
                    If Match.Success Then
                        method = Match.Groups("method").Value.Trim()
                        arg = Match.Groups("arg").Value.Trim()
                        coef = Match.Groups("coef").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' A pure text test with nothing captured.
    ''' </summary>
    Public Shared Function IsInlineJuliaTransform(s As string) As Boolean
        Dim Match As Match = reInlineJuliaTransform.Match(s)
                    Return Match.Success
    End Function

    Public Shared Function IsInlineAffineTransform1(s As string, ByRef arg0 As string) As Boolean
        Dim Match As Match = reInlineAffineTransform1.Match(s)
                    If Match.Success Then
                        arg0 = Match.Groups("arg0").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' arg0 is the transform array and arg1 the name passed to Random.Integer for the index.
    ''' z=Affine.TransformPoint(t[Random.Integer(n)],z) gives t and n.
    ''' </summary>
    Public Shared Function IsInlineAffineTransform2(s As string, ByRef arg0 As string, ByRef arg1 As string) As Boolean
        Dim Match As Match = reInlineAffineTransform2.Match(s)
                    If Match.Success Then
                        arg0 = Match.Groups("arg0").Value.Trim()
						arg1 = Match.Groups("arg1").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' Same shape as form 2, except the index comes from Math.GenerateIndex over an array.
    ''' z=Affine.TransformPoint(t[Math.GenerateIndex(w[])],z) gives t and w.
    ''' </summary>
    Public Shared Function IsInlineAffineTransform3(s As string, ByRef arg0 As string, ByRef arg1 As string) As Boolean
        Dim Match As Match = reInlineAffineTransform3.Match(s)
                    If Match.Success Then
                        arg0 = Match.Groups("arg0").Value.Trim()
						arg1 = Match.Groups("arg1").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' The Mobius forms 1 to 3 capture the same parts as the Affine forms 1 to 3, with
    ''' Mobius.TransformPoint in place of Affine.TransformPoint.
    ''' </summary>
    Public Shared Function IsInlineMobiusTransform1(s As string, ByRef arg0 As string) As Boolean
        Dim Match As Match = reInlineMobiusTransform1.Match(s)
                    If Match.Success Then
                        arg0 = Match.Groups("arg0").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    Public Shared Function IsInlineMobiusTransform2(s As string, ByRef arg0 As string, ByRef arg1 As string) As Boolean
        Dim Match As Match = reInlineMobiusTransform2.Match(s)
                    If Match.Success Then
                        arg0 = Match.Groups("arg0").Value.Trim()
						arg1 = Match.Groups("arg1").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    Public Shared Function IsInlineMobiusTransform3(s As string, ByRef arg0 As string, ByRef arg1 As string) As Boolean
        Dim Match As Match = reInlineMobiusTransform3.Match(s)
                    If Match.Success Then
                        arg0 = Match.Groups("arg0").Value.Trim()
						arg1 = Match.Groups("arg1").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' obj is the circle name in z=Circle.ReflectPoint(obj,z).
    ''' </summary>
    Public Shared Function IsInlineCircleInversion(s As string, ByRef obj As string) As Boolean
        Dim Match As Match = reInlineCircleInversion.Match(s)
                    If Match.Success Then
                        obj = Match.Groups("obj").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' Only the second array name varies and is returned, because symmetryArray and symmetryCount
    ''' are fixed text.
    ''' </summary>
    Public Shared Function IsInlineAffineArray(s As string, ByRef array As string) As Boolean
        Dim Match As Match = reInlineAffineArray.Match(s)
                    If Match.Success Then
                        array = Match.Groups("array").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    Public Shared Function IsInlineMobiusArray(s As string, ByRef array As string) As Boolean
        Dim Match As Match = reInlineMobiusArray.Match(s)
                    If Match.Success Then
                        array = Match.Groups("array").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' Returns the three variable names. The first argument must be symmetryArray[] and the last
    ''' must be z.
    ''' </summary>
    Public Shared Function IsInlineTransformationShift(s As string, ByRef shiftArray As string, ByRef shiftCount As String, ByRef indexMap As string) As Boolean
        Dim Match As Match = reInlineTransformationShift.Match(s)
                    If Match.Success Then
                        shiftArray = Match.Groups("shiftArray").Value.Trim()
                        shiftCount = Match.Groups("shiftCount").Value.Trim()
                        indexMap = Match.Groups("indexMap").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    ''' <summary>
    ''' Fixed text using Random.Integer(3) and the point array. Nothing is captured.
    ''' </summary>
    Public Shared Function IsInlineSierpinskiTriangle(s As string) As Boolean
        Return reInlineSierpinskiTriangle.Match(s).Success
    End Function

    ''' <summary>
    ''' These long patterns are compared with the colon-joined text from RemoveWhiteSpace, so the
    ''' block must match statement for statement. A renamed variable or reordered line makes them
    ''' fail.
    ''' </summary>
    Public Shared Function IsInlineApollonianGasketVariations(s As string) As Boolean
        Dim Match As Match = reInlineApollonianGasketVariations.Match(s)
                    Return Match.Success
    End Function

    Public Shared Function IsInlineMobiusDragonIFS(s As string) As Boolean
        Dim Match As Match = reInlineMobiusDragonIFS.Match(s)
                    Return Match.Success
    End Function

    Public Shared Function IsInlineMobiusPatterns(s As string) As Boolean
        Dim Match As Match = reInlineMobiusPatterns.Match(s)
                    Return Match.Success
    End Function

    Public Shared Function IsInlineMobiusTransformation(s As string) As Boolean
        Dim Match As Match = reInlineMobiusTransformation.Match(s)
                    Return Match.Success
    End Function

    ''' <summary>
    ''' count is the name passed to Random.Integer, and array is the transform array indexed by
    ''' attractorIndex.
    ''' </summary>
    Public Shared Function IsInlineAffineTransformation0(s As string, ByRef count As string, ByRef array As string) As Boolean
        Dim Match As Match = reInlineAffineTransformation0.Match(s)
                    If Match.Success Then
                        count = Match.Groups("count").Value.Trim()
						array = Match.Groups("array").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    Public Shared Function IsInlineAffineTransformation1(s As string, ByRef index As string, ByRef array As string) As Boolean
        Dim Match As Match = reInlineAffineTransformation1.Match(s)
                    If Match.Success Then
                        index = Match.Groups("index").Value.Trim()
						array = Match.Groups("array").Value.Trim()
					     Return True
                    End If
            Return False
    End Function

    Public Shared Function IsInlineAffineTransformation2(s As string) As Boolean
        Dim Match As Match = reInlineAffineTransformation2.Match(s)
                    Return Match.Success
    End Function

    Public Shared Function IsInlineAffineTransformation3(s As string) As Boolean
        Dim Match As Match = reInlineAffineTransformation3.Match(s)
                    Return Match.Success
    End Function

    ''' <summary>
    ''' Matches any line starting "enum " and ending with "{". The enum name is not captured.
    ''' </summary>
    Public Shared Function IsEnumStatement(s As string) As Boolean
        Return reEnumStatement.Match(s).Success
    End Function

    ''' <summary>
    ''' IndexedEnum and IntegerEnum hand back their argument text with its parentheses.
    ''' </summary>
    Public Shared Function IsIndexedEnum(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reIndexedEnum.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    Public Shared Function IsIntegerEnum(s As string, ByRef args As string) As Boolean
        Dim Match As Match = reIntegerEnum.Match(s)
        if Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Accepts both the anonymous "constants{" header and a named "constants name{" header.
    ''' </summary>
    Public Shared Function IsConstantsStatement(s As string) As Boolean
           if reConstantsStatement.Match(s).Success orElse _
               reNamedConstantsStatement.Match(s).Success then
               Return True
           End If
           Return False
    End Function

    Public Shared Function IsFunctionSetStatement(s As string) As Boolean
           Return reFunctionSetStatement.Match(s).Success
    End Function

    Public Shared Function IsOptionSetStatement(s As string) As Boolean
           Return reOptionSetStatement.Match(s).Success
    End Function

    ''' <summary>
    ''' Unlike the args groups, opts comes back without its parentheses: "optionMap m(a,b){" gives m
    ''' and "a,b".
    ''' </summary>
    Public Shared Function IsOptionMapStatement(s As string, ByRef name As string, ByRef opts As string) As Boolean
        Dim Match As Match = reOptionMapStatement.Match(s)
        if Match.Success Then
            name = Match.Groups("name").Value
            opts = Match.Groups("opts").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' name and values are returned as matched, and the quoted label goes through RemoveQuotes.
    ''' </summary>
    Public Shared Function IsOptionMapItem(s As string, ByRef name As string, ByRef label as string, ByRef values As string) As Boolean
        Dim Match As Match = reOptionMapItem.Match(s)
        if Match.Success Then
            name = Match.Groups("name").Value
                        label = Utilities.CommonTools.RemoveQuotes(Match.Groups("label").Value)
            values = Match.Groups("values").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Needs a blank after "option", so optionArray and optionMap headers do not count here.
    ''' </summary>
    Public Shared Function IsOptionStatement(s As string) As Boolean
           Return reOptionStatement.Match(s).Success
    End Function

    Public Shared Function IsDividerStatement(s As string) As Boolean
           Return reDividerStatement.Match(s).Success
    End Function

    Public Shared Function IsPageStatement(s As string) As Boolean
           Return rePageStatement.Match(s).Success
    End Function

    Public Shared Function IsDataFileStatement(s As string) As Boolean
           Return reDataFileStatement.Match(s).Success
    End Function

    Public Shared Function IsEvalStatement(s As String, ByRef args As string) As Boolean
        Dim Match As Match = reEvalStatement.Match(s)
        If Match.Success Then
            args = Match.Groups("args").Value
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' These three tests use the case-sensitive block patterns. See EndBlockStatement for how a
    ''' line such as "}else{" is classified by each.
    ''' </summary>
    Public Shared Function IsEndBlockStatement(s As string) As Boolean
           Return reEndBlockStatement.Match(s).Success
    End Function

    Public Shared Function IsStartingBlockStatement(s As string) As Boolean
           Return reStartingBlockStatement.Match(s).Success
    End Function

    Public Shared Function IsEndingBlockStatement(s As string) As Boolean
           Return reEndingBlockStatement.Match(s).Success
    End Function

    ''' <summary>
    ''' Each of these single-character tests returns False when pos is at or past the end. Scanners
    ''' can therefore probe one position beyond the last character without a range check of their
    ''' own.
    ''' </summary>
    Public Shared Function IsOpenBracket(s As string, pos As Integer) As Boolean
        If pos < s.Length then
            Return Utilities.CommonTools.StringMatch(s, pos, "[")
        Else
            Return false
        End If
    End Function

    Public Shared Function IsCloseBracket(s As string, pos As Integer) As Boolean
        If pos < s.Length then
            Return Utilities.CommonTools.StringMatch(s, pos, "]")
        Else
            Return false
        End If
    End Function

    Public Shared Function IsPower(s As string, pos As Integer) As Boolean
        If pos < s.Length then
            Return Utilities.CommonTools.StringMatch(s, pos, "^")
        Else
            Return false
        End If
    End Function

    Public Shared Function IsLogicalNot(s as string, pos As Integer) As Boolean
        If pos < s.Length then
            Return Utilities.CommonTools.StringMatch(s, pos, "~")
        Else
            Return false
        End If
    End Function

    Public Shared Function IsMinusSign(s As string, pos As Integer) As Boolean
        If pos < s.Length then
            Return Utilities.CommonTools.StringMatch(s, pos, "-")
        Else
            Return false
        End If
    End Function

    Public Shared Function IsComma(s As String, pos As Integer) As Boolean
        If pos < s.Length then
            Return Utilities.CommonTools.StringMatch(s, pos, ",")
        Else
            Return false
        End If
    End Function


    ''' <summary>
    ''' Only the character at pos is checked, so the test cannot tell a leading sign from a binary
    ''' plus or minus.
    ''' </summary>
    Public Shared Function IsPlusMinus(s As string, pos As Integer) As Boolean
        If pos < s.Length Then
            If Utilities.CommonTools.StringMatch(s, pos, "+") OrElse _
                Utilities.CommonTools.StringMatch(s, pos, "-") Then
                Return True
            Else
                Return False
            End If
        Else
            Return false
        End If
    End Function

    ''' <summary>
    ''' Accepts the six characters + - * / ^ %. Comparison, logical and assignment characters are
    ''' not included.
    ''' </summary>
    Public Shared Function IsArithmeticOperator(s As string, pos As Integer) As Boolean
        If pos < s.Length Then
            If Utilities.CommonTools.StringMatch(s, pos, "+") OrElse _
                Utilities.CommonTools.StringMatch(s, pos, "-") OrElse _
                Utilities.CommonTools.StringMatch(s, pos, "*") OrElse _
                Utilities.CommonTools.StringMatch(s, pos, "/") OrElse _
                Utilities.CommonTools.StringMatch(s, pos, "^") OrElse _
                Utilities.CommonTools.StringMatch(s, pos, "%") Then
                Return True
            Else
                Return False
            End If
        Else
            Return false
        End If
    End Function

    Public Shared Function IsOpenParenthesis(s As string, pos As Integer) As Boolean
        If pos < s.Length then
            Return Utilities.CommonTools.StringMatch(s, pos, "(")
        Else
            Return false
        End If
    End Function

    Public Shared Function IsCloseParenthesis(s As String, pos As Integer) As Boolean
        If pos < s.Length then
            Return Utilities.CommonTools.StringMatch(s, pos, ")")
        Else
            Return false
        End If
    End Function

    ''' <summary>
    ''' Scans from pos+1, so pos is expected to hold the opening parenthesis, and nested pairs raise
    ''' and lower openCount. For "f(a(b)c)" with pos 1, the inner pair takes openCount to 1 and back
    ''' to 0 at index 5, and index 7 is returned. -1 means no balancing parenthesis was found.
    ''' </summary>
    Public Shared Function MatchingCloseParenthesisIndex(s As string, pos As Integer) As Integer
        Dim openCount As Integer = 0
        Dim i As Integer
        For i = pos+1 to s.Length - 1
            If IsCloseParenthesis(s, i) Then
                If openCount = 0 Then
                    Return i
                Else
                    openCount -= 1
                End If
            End If
            If IsOpenParenthesis(s, i) Then
                openCount += 1
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Performs the same scan for square brackets. For "a[b[1]]" with pos 1, the inner pair is
    ''' skipped and index 6 is returned.
    ''' </summary>
    Public Shared Function MatchingCloseBracketIndex(s As string, pos As Integer) As Integer
        Dim openCount As Integer = 0
        Dim i As Integer
        For i = pos+1 to s.Length - 1
            If IsCloseBracket(s, i) Then
                If openCount = 0 Then
                    Return i
                Else
                    openCount -= 1
                End If
            End If
            If IsOpenBracket(s, i) Then
                openCount += 1
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Finds the next comma at depth zero from pos on, counting parentheses and brackets
    ''' separately. A closing parenthesis or bracket that would take its count below zero ends the
    ''' search with -1, so scanning stops at the end of the enclosing list. For "x,f(y,z),w", a
    ''' start at 0 returns 1, and a start at 2 returns 8, skipping the comma inside f(y,z).
    ''' </summary>
    Public Shared Function ArgumentSeparatorIndex(s As String, pos As Integer) As Integer
        Dim openParenthesisCt As Integer = 0
        Dim openBracketCt As Integer = 0
        Dim i As Integer
        For i = pos To s.Length - 1
            If IsOpenParenthesis(s, i) Then
                openParenthesisCt += 1
            End If
            If IsCloseParenthesis(s,i) Then
                openParenthesisCt -= 1
                If openParenthesisCt < 0 Then
                    Return -1
                End If
            End If
            If IsOpenBracket(s, i) Then
                openBracketCt += 1
            End If
            If IsCloseBracket(s, i) Then
                openBracketCt -= 1
                If openBracketCt < 0 Then
                    Return -1
                End If
            End If

            If IsComma(s, i) AndAlso openParenthesisCt = 0 AndAlso openBracketCt = 0 Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Cuts s at each top-level comma and trims the pieces. The last piece is whatever follows the
    ''' final comma. "x, f(y,z), w[1,2]" gives x, f(y,z) and w[1,2]. A string that still carries its
    ''' outer parentheses, such as "(a,b)", comes back as the single element "(a,b)".
    ''' </summary>
    Public Shared Function SplitArguments(s As String, Optional clearArgsIfEmpty As Boolean = True) As ArrayList
        Dim args As new ArrayList()
        Dim pos As Integer = 0
        Dim [next] As Integer = ArgumentSeparatorIndex(s, pos)
        While [next] >= 0
            args.Add(s.Substring(pos, [next]-pos).Trim())
            pos = [next]+1
            [next] = ArgumentSeparatorIndex(s, pos)
        End While
        args.Add(s.Substring(pos).Trim())
        ' An empty s gives one empty element, which is dropped when clearArgsIfEmpty is True. "a,"
        ' still yields two elements: "a" and an empty one.
        If clearArgsIfEmpty AndAlso args.Count = 1 AndAlso ctype(args(0), string).Length = 0 Then
            args.Clear()
        End If
        Return args
    End Function

    ''' <summary>
    ''' Like SplitArguments, but it splits only on commas outside double-quoted text and pays no
    ''' attention to parentheses. The input "a,b" in quotes, then ,f(1,2) gives the quoted "a,b",
    ''' then "f(1" and "2)".
    ''' </summary>
    Public Shared Function SplitIncludeArguments(s As String) As ArrayList
        Dim args As new ArrayList()
        Dim pos As Integer = 0
        Dim [next] As Integer = IncludeArgumentSeparatorIndex(s, pos)
        While [next] >= 0
            args.Add(s.Substring(pos, [next]-pos).Trim())
            pos = [next]+1
            [next] = IncludeArgumentSeparatorIndex(s, pos)
        End While
        args.Add(s.Substring(pos).Trim())
        ' A lone empty element is always cleared here, with no option to keep it.
        If args.Count = 1 AndAlso ctype(args(0), string).Length = 0 Then
            args.Clear()
        End If
        Return args
    End Function

    ''' <summary>
    ''' Walks from pos, tracking whether it is inside a quoted run. Inside a run, a backslash
    ''' followed by a quote is stepped over so it does not close the run. Returns the first comma
    ''' outside quotes, or -1.
    ''' </summary>
    Private Shared Function IncludeArgumentSeparatorIndex(s As string, pos As Integer) As Integer
        Dim inQuoted As Boolean = False
        Dim i As Integer
        For i = pos to s.Length - 1
            Dim c As Char = s.Chars(i)
            If inQuoted Then
                If c.Equals(""""c) Then
                    inQuoted = False
                ElseIf c.Equals("\"c) Then
                    Dim peek As Integer = i + 1
                    If peek < s.Length Then
                        If s.Chars(peek).Equals(""""c) Then
                            i = peek
                        End If
                    End If
                End If
                Continue For
            End If
            If c.Equals(","c) Then
                Return i
            End If
            If c.Equals(""""c) Then
                inQuoted = True
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Empty input returns False before parsing. Double.TryParse without a provider uses the
    ''' current culture, unlike ParseRealNumber, which forces the invariant one, so how "1,5" is
    ''' read depends on the machine's settings. A Nothing string throws at the length check, which
    ''' lies outside the Try.
    ''' </summary>
    Public Shared Function StringToFloat(s As string, ByRef v As double) As boolean
        If s.Length = 0 Then
            Return false
        End If
        Try
            return double.TryParse(s, v)
        Catch
            return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same empty-string and current-culture rules as the Double overload, with the
    ''' parsed result stored as a Single.
    ''' </summary>
    Public Shared Function StringToFloat(s As string, ByRef v As Single) As boolean
        If s.Length = 0 Then
            Return false
        End If
        Try
            return Single.TryParse(s, v)
        Catch
            return False
        End Try
    End Function

    ''' <summary>
    ''' Integer.TryParse returns False for text outside Integer's range, such as "3000000000", and
    ''' for fractional text such as "1.5".
    ''' </summary>
    Public Shared Function StringToInteger(s As string, ByRef v As Integer) As Boolean
        If s.Length = 0 Then
            Return False
        End If
        Try
            return integer.TryParse(s, v)
        Catch
            return False
        End Try
  End Function

    ''' <summary>
    ''' v is assigned only when one of the two words is recognised. Any other text returns False and
    ''' leaves v as it was.
    ''' </summary>
    Public Shared Function StringToBoolean(s As string, ByRef v As Boolean) As Boolean
        If Utilities.CommonTools.StringMatch(s, "true") Then
            v = True
            Return True
        ElseIf Utilities.CommonTools.StringMatch(s, "false") Then
            v = False
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only six-character strings reach ResetFromHexString, and any exception it throws becomes
    ''' False. "FF8000" is passed on, while "#FF8000" is rejected by its length.
    ''' </summary>
    Public Shared Function StringToImageRGB(s As String, ByRef v As ImageTools.ImageRGB) As Boolean
        If s.Length <> 6 Then
            Return False
        End If
        Try
            v.ResetFromHexString(s)
		Catch
            Return false
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Tries an imaginary literal first because the real patterns would match the digits of "2i"
    ''' and leave the "i" behind. A real part may be followed by a signed imaginary part, and the
    ''' whole string must be consumed. For "1.5-2e3i", the imaginary patterns fail at 0, RealNum2
    ''' takes "1.5" and pos becomes 3, then ImagNum1 takes "-2e3i", giving -2000 and pos 8, the full
    ''' length. For a pure imaginary input only num.I is assigned.
    ''' </summary>
    Public Shared Function ParseComplexNumber(s As String, ByRef result As ComplexNumber) As Boolean
        If Not String.IsNullOrEmpty(s) Then
            Dim pos As Integer
            Dim num As ComplexNumber
            If ParseImagNumber(s, pos, num.I) Then
                ' 1.0i, -1.0i, .1i, 1.0e3i, etc..
                If pos = s.Length Then
                    result = num
                    Return True
                End If
            ElseIf ParseRealNumber(s, pos, num.R) Then
                ' 1.0, -1.0, .1, 1.0e3, 1.0+1.0i, .1-1.0i, etc..
                If pos = s.Length Then
                    result = num
                    Return True
                End If
                ' 1.0+1.0I, .1-1.0I, etc..
                If ParseImagNumber(s, pos, num.I) Then
                    If pos = s.Length Then
                        result = num
                        Return True
                    End If
                End If
            End If
        End If
        ' Leftover text, an empty string or Nothing all end here with False. result is assigned
        ' only on success, so "1.5+" fails because nothing parses at position 3.
        Return false
    End Function

    ''' <summary>
    ''' Tries the four real patterns at pos in order, exponent forms first. It then parses the
    ''' matched slice and advances pos past it. When no pattern matches, pos and result are left
    ''' untouched.
    ''' </summary>
    Private Shared Function ParseRealNumber(s As string, ByRef pos As Integer, ByRef result As Double) As Boolean
        Dim M As Match = reRealNum1.Match(s, pos)
        If Not M.Success Then
            M = reRealNum2.Match(s, pos)
            If Not M.Success Then
                M = reRealNum3.Match(s, pos)
                If Not M.Success Then
                    M = reRealNum4.Match(s, pos)
                    If Not M.Success Then
                        Return False
                    End If
                End If
            End If
        End If
        ' Double.Parse uses the invariant culture, since the patterns accept only '.' as the decimal
        ' point. On .NET Framework an out-of-range value such as "1e400" throws OverflowException,
        ' which propagates out of ParseComplexNumber.
        result = Double.Parse(s.Substring(pos, M.Length), System.Globalization.CultureInfo.InvariantCulture)
        pos += M.Length
        Return True
    End Function

    ''' <summary>
    ''' Works like ParseRealNumber, except the parsed slice is one character shorter so the trailing
    ''' i is left out: "-2e3i" parses "-2e3". pos still advances over the whole match, suffix
    ''' included, so the caller's end-of-string check sees the i as consumed.
    ''' </summary>
    Private Shared Function ParseImagNumber(s As string, ByRef pos As Integer, ByRef result As Double) As Boolean
        Dim M As Match = reImagNum1.Match(s, pos)
        If Not M.Success Then
            M = reImagNum2.Match(s, pos)
            If Not M.Success Then
                M = reImagNum3.Match(s, pos)
                If Not M.Success Then
                    M = reImagNum4.Match(s, pos)
                    If Not M.Success Then
                        Return False
                    End If
                End If
            End If
        End If
        result = Double.Parse(s.Substring(pos, M.Length-1), System.Globalization.CultureInfo.InvariantCulture)
        pos += M.Length
        Return True
    End Function

End Class

End Namespace
