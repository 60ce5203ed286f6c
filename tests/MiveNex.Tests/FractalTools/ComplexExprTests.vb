Imports MiveNex.Utilities
Imports MiveNex.FractalTools
Imports MiveNex.FractalTools.ComplexExpr
Imports Xunit

''' <summary>
''' The expression language as the programs use it: compile into a symbol table holding the default
''' literals, evaluate, read the symbols back. Key() runs first, as it does at program start.
''' </summary>
<Collection("FractalTools")>
Public Class ComplexExprTests

  ''' <summary>
  ''' The shared constructor runs Key once, before any test in the class uses ComplexExpr.
  ''' </summary>
  Shared Sub New()
    ComplexExpr.Key()
  End Sub

  ''' <summary>Compiles with optimization (the programs' path) and returns the symbol's value.</summary>
  Private Shared Function Run(ByVal program As String, Optional ByVal name As String = "z", _
                              Optional ByVal macros As ComplexExprMacros = Nothing, _
                              Optional ByVal literals As ArrayList = Nothing, _
                              Optional ByVal proxies() As FunctionProxy = Nothing) As ComplexNumber
    ' Each run gets a new symbol table that holds the given literals or the defaults. Compile is
    ' called with the same arguments the programs use; if it fails, its messages are shown through
    ' the assert text.
    Dim expr As New ComplexExpr()
    Dim symbols As New ComplexSymbolTable()
    symbols.Add(If(literals, CompilerTools.DefaultLiteralArray()))
    Assert.True(expr.Compile(program, Nothing, symbols, proxies, macros, False), DebugOutput.Text())
    expr.Evaluate()
    ' After Evaluate, the named symbol, z unless given, holds the program's result.
    Return expr.Symbol(name).Data
  End Function

  ''' <summary>The messages shown while action runs; other tests may clear the shared text meanwhile.</summary>
  Private Shared Function Shown(ByVal action As Action) As String
    Dim sb As New Text.StringBuilder
    ' Collects the text of every change while action runs. Finally removes the handler even if
    ' action throws, so later tests do not add to this builder.
    Dim h As DebugOutput.TextChangedEventHandler = Sub(sender, e) sb.Append(e.Text)
    AddHandler DebugOutput.Hook.TextChanged, h
    Try
      action()
    Finally
      RemoveHandler DebugOutput.Hook.TextChanged, h
    End Try
    Return sb.ToString()
  End Function

  Private Shared Sub Near(ByVal r As Double, ByVal i As Double, ByVal z As ComplexNumber)
    ' The precision of 9 compares the values rounded to 9 decimal places.
    Assert.Equal(r, z.R, 9)
    Assert.Equal(i, z.I, 9)
  End Sub

  <Fact>
  Public Sub ProgramCompilesAndEvaluates()
    ' Abs(3+4i) = 5, and (1+2i)(3-i) = 3 - i + 6i - 2i² = 5 + 5i, so z is 10 + 5i.
    Dim z As ComplexNumber = Run("w = Complex(3, 4)" & vbLf & "z = (1 + 2i) * (3 - 1i) + Abs(w)")
    Near(10, 5, z)
  End Sub

  <Fact>
  Public Sub ProgramCallsMacros()
    Assert.True(ComplexExprMacros.BuiltInMacros().IsValid)
    ' Local macros in both forms, a one-line sq and a block twice, are compiled before use and
    ' passed to the program through macros.
    Dim local As New ComplexExprMacros("", ComplexExprMacros.MacroType.LocalMacros, _
      "sq(x) = x*x" & vbLf & "complex twice(x) {" & vbLf & "y = 2*x" & vbLf & "return y" & vbLf & "}")
    Assert.True(ComplexExpr.CompileMacros(local).IsValid, DebugOutput.Text())
    ' sq(3) = 9, twice(5) = 10 and sq(0) = 0, so the real part is 19.
    Near(19, 0, Run("a = 3" & vbLf & "z = sq(a) + twice(5) - sq(0)", macros:=local))
  End Sub

  <Fact>
  Public Sub ProxiesCallTheirFunctions()
    ' The proxies map f, g and h to library functions. f(-4) = Sqrt(-4) = 2i and g(2, 5) = 5,
    ' while 0 * h() removes the random value, giving 5 + 2i.
    Dim proxies() As FunctionProxy = {FunctionProxy.Create("f", "Sqrt"), FunctionProxy.Create("g", "Max"), _
                                      FunctionProxy.Create("h", "Random.Number")}
    Near(5, 2, Run("z = f(-4) + g(2, 5) + 0 * h()", proxies:=proxies))
    ' Create returns Nothing for a function name it cannot find.
    Assert.Null(FunctionProxy.Create("f", "NoSuchFunction"))
  End Sub

  <Fact>
  Public Sub SeededRandomNumbersRepeat()
    ' Seeding with 7 again repeats the sequence, so the second Random.Number equals a and the real
    ' part is exactly 0.
    Dim program As String = String.Join(vbLf, "Random.Seed(7)", "a = Random.Number()", _
      "b = Random.IntegerInRange(3, 6)", "Random.Seed(7)", "z = Complex(Random.Number() - a, b)")
    Dim z As ComplexNumber = Run(program)
    ' b must be a whole number in the inclusive range 3 to 6.
    Assert.Equal(0.0, z.R)
    Assert.InRange(z.I, 3.0, 6.0)
    Assert.Equal(Math.Floor(z.I), z.I)
  End Sub

  <Fact>
  Public Sub BuiltInObjectsAndFunctions()
    ComplexExprMacros.BuiltInMacros()
    Assert.Equal(4, ComplexExpr.CreateComplexSymbol("Color color").ArrayData.Length)
    Dim program As String = String.Join(vbLf, _
      "Complex t[3] = 2, 2, 2", "SymmetryTransformationInfo p[2]", "Affine a[2]", _
      "a[1].a = 2", "a[1].d = 3", "a[1].e = 1", _
      "Affine.GenerateSymmetryTransformationPoints(p[], a[], 2, 1 + 1i)", _
      "z = p[1].z + Geometry.MidPoint(1, 3i) * Math.GenerateIndex(t[]) + Object.Size(Color)")
    Near(8, 6, Run(program))
  End Sub

  <Theory>
  <InlineData("z = (1 + 2", "z=(1+2", "Missing closing parenthesis")>
  <InlineData("a = 1" & vbLf & "z = a +* 2", "z=a+*2", "Unable to parse")>
  <InlineData("z = Sqrt(1, 2)", "z=Sqrt(1,2)", "Too many arguments")>
  <InlineData("while(1 < 2){" & vbLf & "z = 1", "z=1", "Unexpected end of program")>
  Public Sub ErrorGetsMessageAndStatement(ByVal program As String, ByVal statement As String, ByVal message As String)
    Dim symbols As New ComplexSymbolTable()
    symbols.Add(CompilerTools.DefaultLiteralArray())
    Dim expr As New ComplexExpr()
    ' Shown collects the messages while Compile runs, because other tests may clear the shared
    ' debug text in the meantime.
    Dim text As String = Shown(Sub() Assert.False(expr.Compile(program, Nothing, symbols, Nothing, Nothing, False)))
    Assert.False(expr.IsValid)
    ' The failing statement is printed with its spaces removed, indented by three spaces and ended
    ' with CRLF; the error phrase may appear anywhere in the text.
    Assert.Contains("   " & statement & vbCrLf, text)
    Assert.Contains(message, text)
  End Sub

  <Theory>
  <InlineData("2 + 3 * 4", 14, 0)>
  <InlineData("5 - 3 - 1", 1, 0)>
  <InlineData("2 ^ 3 ^ 2", 64, 0)>
  <InlineData("-2 ^ 2", -4, 0)>
  <InlineData("2 * -3", -6, 0)>
  <InlineData("2 ^ -1", 0.5, 0)>
  <InlineData("10 % 4 + 1", 3, 0)>
  <InlineData("1 + 2 = 3", 1, 0)>
  <InlineData("1 < 2 && 2 < 1", 0, 0)>
  <InlineData("1 < 2 || 2 < 1", 1, 0)>
  <InlineData("~1 < 0", 1, 0)>
  <InlineData("1 <> 2", 1, 0)>
  <InlineData("(1 + 1.5e1i) * 2i", -30, 2)>
  Public Sub OperatorPrecedence(ByVal text As String, ByVal r As Double, ByVal i As Double)
    ' Traced cases: 2 ^ 3 ^ 2 = 64 shows that ^ groups from the left (8 ^ 2); -2 ^ 2 = -4 shows
    ' that ^ binds tighter than unary minus; "1 + 2 = 3" gives 1 because = compares after + is
    ' done; (1 + 15i) * 2i = -30 + 2i.
    Near(r, i, Run("z = " & text))
  End Sub

  <Theory>
  <InlineData("Sqrt(-4)", 0, 2)>
  <InlineData("Exp(0) + Log(1)", 1, 0)>
  <InlineData("Sin(Math.PIdiv2) + Cos(0)", 2, 0)>
  <InlineData("Abs(Complex(3, -4))", 5, 0)>
  <InlineData("Conj(1 + 2i)", 1, -2)>
  <InlineData("Max(2, 7) + Min(2, 7)", 9, 0)>
  <InlineData("Floor(2.7) + Ceiling(2.2)", 5, 0)>
  <InlineData("Re(3 + 4i) + Im(3 + 4i)", 7, 0)>
  <InlineData("IsInRange(2, 1, 3)", 1, 0)>
  <InlineData("Pow3(1i)", 0, -1)>
  <InlineData("IIf(1 > 2, 5, 6)", 6, 0)>
  Public Sub FunctionsGiveKnownValues(ByVal text As String, ByVal r As Double, ByVal i As Double)
    ' Sqrt(-4) = 2i, Pow3(1i) = i³ = -i, and IIf(1 > 2, 5, 6) takes the false branch, giving 6.
    Near(r, i, Run("z = " & text))
  End Sub

  <Theory>
  <InlineData("Sin(1) * Cos(2) + Exp(1i) / (3 - 2i)")>
  <InlineData("2 ^ 0.5 - Atan2(1, 2) * Math.PI % 3")>
  <InlineData("Root(8 + 1i, 3, 1) + Pow2(Complex(1, 2)) - 1 / 0")>
  <InlineData("IIf(2 < 3, Tanh(0.5), 0) + Max3(1, 5, 2) * -Sqrt(2)")>
  Public Sub OptimizeKeepsValue(ByVal text As String)
    Dim plain As ComplexNumber
    ' Evaluate(text, plain) gives the value without the optimised compile, and the optimised run
    ' must match it exactly.
    Assert.True(New ComplexExpr().Evaluate(text, plain))
    Dim folded As ComplexNumber = Run("z = " & text)
    Assert.Equal(plain.R, folded.R)
    Assert.Equal(plain.I, folded.I)
    ' With x = 1, x * v + (2 - x) equals v + 1. The variable puts part of the arithmetic outside
    ' the constant expression, so this result is compared to 12 places.
    Dim mixed As ComplexNumber = Run("x = 1" & vbLf & "z = x * (" & text & ") + (2 - x)")
    Assert.Equal(plain.R + 1, mixed.R, 12)
    Assert.Equal(plain.I, mixed.I, 12)
  End Sub

  <Theory>
  <InlineData("x = 5|if(x < 3){|z = 1|}elseif(x < 6){|z = 2|}else{|z = 3|}", 2)>
  <InlineData("x = 3|switch(x){|case 1|z = 10|case 2, 3|z = 20|case else|z = 30|}", 20)>
  <InlineData("z = 0|for(k = 0, k < 10, k += 1){|if(k % 2 = 0){|continue|}|z += k|}", 25)>
  Public Sub ControlFlow(ByVal program As String, ByVal expected As Double)
    ' Each | in the data marks a line break. Traces: x = 5 takes the elseif, giving 2; x = 3
    ' matches case 2, 3, giving 20; the loop adds the odd k, 1 + 3 + 5 + 7 + 9 = 25.
    Near(expected, 0, Run(program.Replace("|", vbLf)))
  End Sub

  <Fact>
  Public Sub LoopsAndArrays()
    Dim program As String = String.Join(vbLf, _
      "Complex a[5]", _
      "for(k = 0, k < 5, k += 1){", "a[k] = k * k", "}", _
      "z = 0", "k = 0", _
      "while(1){", "if(k >= Array.Dim1(a[])){", "break", "}", "z += a[k]", "k += 1", "}")
    ' a[k] = k² for k from 0 to 4, so the sum is 0 + 1 + 4 + 9 + 16 = 30. The while loop ends
    ' through break once k reaches Array.Dim1(a[]), which is 5.
    Near(30, 0, Run(program))
  End Sub

  ''' <summary>
  ''' Minimal owner for ProcessingInstructionsProperties: a fractal-equation type, the name test, no
  ''' data and an empty help path.
  ''' </summary>
  Private Class Owner
    Implements IProcessingInstructionsOwner
    Public Function Type() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
      Return ProcessingInstructions.OwnerType.FractalEquation
    End Function
    Public Function Name() As String Implements IProcessingInstructionsOwner.Name
      Return "test"
    End Function
    Public Function Data() As Object Implements IProcessingInstructionsOwner.Data
      Return Nothing
    End Function
    Public Function HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
      Return ""
    End Function
  End Class

  <Fact>
  Public Sub OptionsAndConstantsBecomeLiterals()
    Dim props As New ProcessingInstructionsProperties(New Owner())
    props.Compile(String.Join(vbLf, "option K {", "type = integer", "default = 3", "}", _
      "constants {", "a = K * 2 + 1i", "}", "constants C {", "b = a * a", "}"))
    Assert.True(props.IsValid, DebugOutput.Text())
    Dim literals As ArrayList = CType(CompilerTools.DefaultLiteralArray().Clone(), ArrayList)
    ' Solidify adds the option and the constants to a clone of the default literal list.
    Assert.True(props.Solidify(literals, New ArrayList()), DebugOutput.Text())
    ' K = 3 and a = 6 + 1i, so C.b = a² = 36 + 12i - 1 = 35 + 12i. The total K + a + C.b is then
    ' 44 + 13i.
    Near(44, 13, Run("z = K + a + C.b", literals:=literals))
  End Sub

  <Theory>
  <InlineData("constants {" & vbLf & "1a = 2" & vbLf & "}", "invalid identifier")>
  <InlineData("option K {" & vbLf & "type = integer" & vbLf & "default = 3" & vbLf & "}" & vbLf & "constants {" & vbLf & "K = 1" & vbLf & "}", "Constant")>
  Public Sub BadSpecsAreRefused(ByVal spec As String, ByVal message As String)
    Dim props As New ProcessingInstructionsProperties(New Owner())
    Dim ok As Boolean
    ' The first spec names a constant starting with a digit, and the second defines K both as an
    ' option and as a constant. AndAlso skips Solidify once the compile has failed, so ok ends
    ' False if either step fails.
    Dim text As String = Shown(Sub()
                                 props.Compile(spec)
                                 ok = props.IsValid AndAlso _
                                   props.Solidify(CType(CompilerTools.DefaultLiteralArray().Clone(), ArrayList), New ArrayList())
                               End Sub)
    Assert.False(ok)
    Assert.Contains(message, text)
  End Sub

End Class
