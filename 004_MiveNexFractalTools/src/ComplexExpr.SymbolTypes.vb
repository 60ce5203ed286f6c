Imports MiveNex.Geometry
Imports MiveNex.ImageTools
Imports MiveNex.LSystemTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Partial Public Class ComplexExpr

#Region "ComplexExpr"

  Partial Private Class ArgumentDescriptor

    '---------------------------------------------------------------------------
    'DATA


    '---------------------------------------------------------------------------
    'METHODS

    Public Sub Reset(ByVal arrayCheck As ArrayCheckMap, ByVal arrayRank As Integer, Optional ByVal typeCheck As TypeCheckMap = TypeCheckMap.Require, Optional ByVal type As Integer = -1)
      ' Overload that takes an explicit array rank. All four descriptor fields are overwritten, so
      ' nothing from an earlier use of the descriptor survives. With only two arguments, e.g.
      ' Reset(ArrayCheckMap.Require, 2), type checking falls back to Require and Type to -1.
      Me.ArrayCheck = arrayCheck
      Me.ArrayRank = arrayRank
      Me.TypeCheck = typeCheck
      Me.Type = type
    End Sub
    ''' <summary>
    ''' Overload for non-array use: ArrayRank is forced to 0 whatever array-check mode is passed.
    ''' Every parameter is optional, so Reset() alone gives Prevent, Require and -1. Passing an
    ''' Integer as the second argument selects the other overload, because its second parameter is
    ''' the rank.
    ''' </summary>
    Public Sub Reset(Optional ByVal arrayCheck As ArrayCheckMap = ArrayCheckMap.Prevent, Optional ByVal typeCheck As TypeCheckMap = TypeCheckMap.Require, Optional ByVal type As Integer = -1)
      Me.ArrayCheck = arrayCheck
      Me.ArrayRank = 0
      Me.TypeCheck = typeCheck
      Me.Type = type
    End Sub
    ''' <summary>
    ''' Builds count separate descriptors that all start with the same check settings. A count of 0
    ''' yields an empty array because the upper bound becomes -1.
    ''' </summary>
    Public Shared Function CreateArray(ByVal count As Integer, Optional ByVal arrayCheck As ArrayCheckMap = ArrayCheckMap.Prevent, Optional ByVal typeCheck As TypeCheckMap = TypeCheckMap.Require, Optional ByVal type As Integer = -1) As ArgumentDescriptor()
      Dim a As ArgumentDescriptor() = New ArgumentDescriptor(count - 1) {}
      Dim i As Integer
      For i = 0 To count - 1
        ' A new instance for each slot. Because of that, a later Reset on one argument's
        ' descriptor leaves the others unchanged.
        a(i) = New ArgumentDescriptor(arrayCheck, typeCheck, type)
      Next

      Return a
    End Function


    '---------------------------------------------------------------------------
    'ENUMERATIONS

    Public Enum ArrayCheckMap
      ''' <summary>
      ''' The values are explicit. Because Prevent is 0, a field of this type that was never
      ''' assigned reads as Prevent.
      ''' </summary>
      Prevent = 0
      Require = 1
      Skip = 2
    End Enum
    Public Enum TypeCheckMap
      ''' <summary>
      ''' Require is 0, so an unassigned TypeCheckMap field means type checking is required.
      ''' </summary>
      Require = 0
      Skip = 1
    End Enum

  End Class

  ''' <summary>
  ''' Result of resolving a function name. It records which table matched (Type), the position
  ''' within that table (Index), how many arguments the function takes and, for macros, the macro
  ''' itself. ProxyName is stored as given and plays no part in the lookup.
  ''' </summary>
  Public Class FunctionProxy

    '---------------------------------------------------------------------------
    'DATA

    Public Type As ProxyType
    Public ProxyName As String
    Public FunctionName As String
    ''' <summary>
    ''' Set only for macro proxies. It stays Nothing for built-in and special functions.
    ''' </summary>
    Public Macro As ComplexExprMacro
    ''' <summary>
    ''' For special functions this is recorded as 0 rather than as a fixed argument count.
    ''' </summary>
    Public ArgumentCount As Integer
    ''' <summary>
    ''' A position within whichever table matched, so it means something only together with Type.
    ''' For macros it does not say whether the built-in list or the user list matched.
    ''' </summary>
    Public Index As Integer


    '---------------------------------------------------------------------------
    'METHODS

    Public Shared Function Create(ByVal proxyName As String, ByVal functionName As String) As FunctionProxy

      ' Searches in a fixed order and stops at the first hit: one-, two- and three-argument
      ' built-ins, then special functions, built-in macros and finally user macros. A name present
      ' in several places always resolves to the earliest table, so a user macro named "Sin" is
      ' never reached. If no table has the name, the result is Nothing.
      Dim index As Integer
      ' Type is only assigned once a match is found. Until then it holds Function1, the zero value
      ' of ProxyType.
      Dim fproxy As New FunctionProxy
      fproxy.ProxyName = proxyName
      fproxy.FunctionName = functionName

      'Check for a builtin function...
      index = LookupFunctionIndex(functionName, ComplexExprNode.Function1TypeDescriptors())
      If index <> NoMatch Then
        fproxy.Type = ProxyType.Function1
        fproxy.ArgumentCount = 1
        fproxy.Index = index
        Return fproxy
      End If
      index = LookupFunctionIndex(functionName, ComplexExprNode.Function2TypeDescriptors())
      If index <> NoMatch Then
        fproxy.Type = ProxyType.Function2
        fproxy.ArgumentCount = 2
        fproxy.Index = index
        Return fproxy
      End If
      index = LookupFunctionIndex(functionName, ComplexExprNode.Function3TypeDescriptors())
      If index <> NoMatch Then
        fproxy.Type = ProxyType.Function3
        fproxy.ArgumentCount = 3
        fproxy.Index = index
        Return fproxy
      End If
      index = LookupFunctionIndex(functionName, ComplexExprNode.SpecialFunctionTypeDescriptors())
      If index <> NoMatch Then
        fproxy.Type = ProxyType.SpecialFunction
        fproxy.ArgumentCount = 0
        fproxy.Index = index
        Return fproxy
      End If

      'Check for a macro function...
      index = LookupMacroIndex(functionName, ComplexExprMacros.BuiltInMacros())
      If index <> NoMatch Then
        ' ArgumentCount comes from the matched macro entry, so the proxy reports however many
        ' parameters that macro declares.
        With ComplexExprMacros.BuiltInMacros.Macros(index)
          fproxy.Type = ProxyType.Macro
          fproxy.Macro = ComplexExprMacros.BuiltInMacros.Macros(index)
          fproxy.ArgumentCount = .ArgumentCount
          fproxy.Index = index
          Return fproxy
        End With
      End If
      ' User macros come last, so a user macro whose name matches a built-in macro is shadowed by
      ' the built-in one.
      index = LookupMacroIndex(functionName, ComplexExprMacros.MyMacros())
      If index <> NoMatch Then
        With ComplexExprMacros.MyMacros.Macros(index)
          fproxy.Type = ProxyType.Macro
          fproxy.Macro = ComplexExprMacros.MyMacros.Macros(index)
          fproxy.ArgumentCount = .ArgumentCount
          fproxy.Index = index
          Return fproxy
        End With
      End If

      'Function not found!
      Return Nothing

    End Function
    ''' <summary>
    ''' Linear scan that returns the first position whose descriptor satisfies
    ''' CommonTools.StringMatch against the name. A Nothing array or an empty array returns NoMatch
    ''' instead of throwing.
    ''' </summary>
    Private Shared Function LookupFunctionIndex(ByVal name As String, ByVal descriptors As String()) As Integer

      Dim index As Integer
      If descriptors IsNot Nothing Then
        For index = 0 To descriptors.Length - 1
          If CommonTools.StringMatch(name, descriptors(index)) Then
            Return index
          End If
        Next
      End If
      Return NoMatch

    End Function
    ''' <summary>
    ''' The same first-match scan over a macro collection, comparing each macro's Name. A Nothing
    ''' collection, or one whose Macros array is Nothing, returns NoMatch.
    ''' </summary>
    Private Shared Function LookupMacroIndex(ByVal name As String, ByVal macros As ComplexExprMacros) As Integer

      Dim index As Integer
      If macros IsNot Nothing AndAlso macros.Macros IsNot Nothing Then
        For index = 0 To macros.Macros.Length - 1
          If CommonTools.StringMatch(name, macros.Macros(index).Name) Then
            Return index
          End If
        Next
      End If
      Return NoMatch

    End Function


    '---------------------------------------------------------------------------
    'ENUMERATIONS

    Public Enum ProxyType
      Function1
      Function2
      Function3
      SpecialFunction
      Macro
    End Enum

  End Class
  ''' <summary>
  ''' Named value slot for expressions. It holds either a single complex value in Data, or array
  ''' storage in ArrayData with a rank and two dimensions, plus flags and reference counters. Type,
  ''' Size and Name are ReadOnly, so they can only be set in a constructor. That is why the Clone
  ''' overload takes type and size as parameters.
  ''' </summary>
  Public Class ComplexSymbol

    '---------------------------------------------------------------------------
    'DATA

    Public Data As ComplexNumber

    ''' <summary>
    ''' Only the five-argument constructor allocates this, with Size elements, and only for
    ''' non-array symbols whose type is not -1. Symbols marked as arrays get no storage from any
    ''' constructor.
    ''' </summary>
    Public ArrayData As ComplexNumber()
    Public ArrayRank As Integer
    Public ArrayDim1 As Integer
    Public ArrayDim2 As Integer

    Public PlaceholderTarget As ComplexSymbol
    Public PlaceholderIndex As Integer

    Public IsReadOnly As Boolean
    Public IsLiteral As Boolean
    Public IsArray As Boolean
    Public IsConst As Boolean
    Public IsByRef As Boolean

    ''' <summary>
    ''' Clear zeroes both counters and Clone copies them.
    ''' </summary>
    Public ReferenceCount As Integer
    Public ExternalReferenceCount As Integer

    Public ExternalId As Integer


    '---------------------------------------------------------------------------
    'METHODS

    Public Shared Sub ClearSymbols(ByVal symbols As ComplexExpr.ComplexSymbol())
      ' Calls Clear on each element up to the upper bound, so every slot must hold a symbol. A
      ' Nothing slot would make the call fail.
      Dim i As Integer
      For i = 0 To symbols.GetUpperBound(0)
        symbols(i).Clear()
      Next
    End Sub
    ''' <summary>
    ''' Resets only the complex value, the two dimensions and the counters. The flags, ArrayRank,
    ''' ArrayData and its contents, and the placeholder link are left as they are.
    ''' </summary>
    Public Sub Clear()
      Me.Data.R = 0.0
      Me.Data.I = 0.0
      Me.ArrayDim1 = 0
      Me.ArrayDim2 = 0
      Me.ReferenceCount = 0
      Me.ExternalReferenceCount = 0
    End Sub
    Public Function Clone() As ComplexSymbol
      ' Keeps the same Type and Size, so the copy matches the original in every field listed here.
      Return Me.Clone(Me.Type, Me.Size) 'Array size >= 0
    End Function
    ''' <summary>
    ''' Built through the three-argument constructor, which allocates nothing. The copy is then
    ''' given the same ArrayData array reference, so writing an element through either symbol is
    ''' visible through the other. Every other field is copied one by one, including counters and
    ''' ExternalId.
    ''' </summary>
    Public Function Clone(ByVal type As Integer, ByVal size As Integer) As ComplexSymbol
      Dim s As New ComplexSymbol(type, size, Me.Name) 'Array size >= 0
      With s
        .Data = Me.Data
        .ArrayData = Me.ArrayData
        .ArrayRank = Me.ArrayRank
        .ArrayDim1 = Me.ArrayDim1
        .ArrayDim2 = Me.ArrayDim2
        .PlaceholderTarget = Me.PlaceholderTarget
        .PlaceholderIndex = Me.PlaceholderIndex
        .IsReadOnly = Me.IsReadOnly
        .IsLiteral = Me.IsLiteral
        .IsArray = Me.IsArray
        .IsConst = Me.IsConst
        .IsByRef = Me.IsByRef
        .ReferenceCount = Me.ReferenceCount
        .ExternalReferenceCount = Me.ExternalReferenceCount
        .ExternalId = Me.ExternalId
      End With
      Return s
    End Function
    ''' <summary>
    ''' Sets only the read-only identity. Every other field keeps its default: no array storage,
    ''' rank 0, all flags False and counters 0.
    ''' </summary>
    Public Sub New(ByVal type As Integer, ByVal size As Integer, ByVal name As String)
      Me.Type = type
      Me.Size = size
      Me.Name = name
    End Sub
    ''' <summary>
    ''' Example: rank 2 sets IsArray and ArrayRank but leaves ArrayData Nothing and both dimensions
    ''' at 0. Rank 0 with type 3 and size 4 allocates a four-element ArrayData with indexes 0 to 3,
    ''' while size 0 gives an empty array. Rank 0 with type -1 allocates nothing. IsByRef is stored
    ''' in every case.
    ''' </summary>
    Public Sub New(ByVal type As Integer, ByVal size As Integer, ByVal name As String, ByVal rank As Integer, ByVal isByRef As Boolean)
      Me.Type = type
      Me.Size = size
      Me.Name = name
      If rank <> 0 Then
        Me.ArrayRank = rank
        Me.IsArray = True
      Else
        If type <> -1 Then
          Me.ArrayData = New ComplexNumber(size - 1) {}
        End If
      End If
      Me.IsByRef = isByRef
    End Sub


    '---------------------------------------------------------------------------
    'DATA

    Public ReadOnly Type As Integer
    Public ReadOnly Size As Integer
    Public ReadOnly Name As String

  End Class
  ''' <summary>
  ''' Growable list of symbols with unique names. It also keeps a separate record of the symbols
  ''' passed by reference, which may repeat.
  ''' </summary>
  Public Class ComplexSymbolTable

    '---------------------------------------------------------------------------
    'DATA

    Private Const InitialSize As Integer = 32
    ''' <summary>
    ''' Only indexes 0 to Count-1 hold entries. Slots from Count up to Size-1 are spare capacity,
    ''' and Size always equals the array's length.
    ''' </summary>
    Public Symbols As ComplexSymbol()
    Public Frozen As Boolean
    Public Count As Integer
    Public Size As Integer

    ''' <summary>
    ''' ByRefArgument stays Nothing until the first AddByRefArgument call.
    ''' </summary>
    Public ByRefArgumentCount As Integer = 0
    Public ByRefArgument As ComplexSymbol()


    '---------------------------------------------------------------------------
    'METHODS

    Public Sub New()
      ' The table starts with 32 empty slots and nothing recorded as by-reference.
      Me.Size = InitialSize
      Me.Symbols = New ComplexSymbol(Me.Size - 1) {}
      Me.Frozen = False
      Me.Count = 0
      Me.ByRefArgumentCount = 0
    End Sub
    ''' <summary>
    ''' Capacity is checked before the duplicate test, so the array can double even when the symbol
    ''' is then rejected. Example: Count 32 and Size 32 gives Size 64. A symbol whose name is
    ''' already present is ignored without notice, and the earlier entry stays.
    ''' </summary>
    Public Sub Add(ByVal sym As ComplexSymbol)
      If Me.Count >= Me.Size Then
        Me.Size *= 2
        ReDim Preserve Me.Symbols(Me.Size - 1)
      End If
      If Me.AddOk(sym) Then
        Me.Symbols(Count) = sym
        Me.Count += 1
      End If
    End Sub
    ''' <summary>
    ''' Reserves room for the whole batch up front. Example: Count 10, Size 32 and 30 new symbols
    ''' gives 40 &gt; 32, so Size becomes 80. Each element is checked against the table as it fills,
    ''' so a name repeated inside the batch keeps only its first occurrence. A Nothing or empty
    ''' array changes nothing.
    ''' </summary>
    Public Sub Add(ByVal syms As ComplexSymbol())
      Dim i As Integer
      If syms IsNot Nothing AndAlso syms.Length > 0 Then
        If Me.Count + syms.Length > Me.Size Then
          Me.Size = (Me.Count + syms.Length) * 2
          ReDim Preserve Me.Symbols(Me.Size - 1)
        End If
        For i = 0 To syms.Length - 1
          If Me.AddOk(syms(i)) Then
            Me.Symbols(Me.Count) = syms(i)
            Me.Count += 1
          End If
        Next
      End If
    End Sub
    ''' <summary>
    ''' Same growth and duplicate rules as the array overload, but reads from an ArrayList. Each
    ''' item goes through CType, so an item that is not a ComplexSymbol raises InvalidCastException.
    ''' </summary>
    Public Sub Add(ByVal syms As ArrayList)
      Dim i As Integer
      Dim sym As ComplexSymbol
      If syms IsNot Nothing Then
        If Me.Count + syms.Count > Me.Size Then
          Me.Size = (Me.Count + syms.Count) * 2
          ReDim Preserve Me.Symbols(Me.Size - 1)
        End If
        For i = 0 To syms.Count - 1
          sym = CType(syms(i), ComplexSymbol)
          If Me.AddOk(sym) Then
            Me.Symbols(Me.Count) = sym
            Me.Count += 1
          End If
        Next
      End If
    End Sub
    ''' <summary>
    ''' Uniqueness uses the same CommonTools.StringMatch comparison as LookupSymbol. Any name that
    ''' LookupSymbol would find is therefore rejected.
    ''' </summary>
    Private Function AddOk(ByVal sym As ComplexSymbol) As Boolean
      Dim s As ComplexSymbol = LookupSymbol(sym.Name)
      If s Is Nothing Then
        Return True
      Else
        Return False
      End If
    End Function
    ''' <summary>
    ''' Searches only the filled entries, 0 to Count-1, and returns the first match or Nothing.
    ''' </summary>
    Public Function LookupSymbol(ByVal name As String) As ComplexSymbol
      Dim i As Integer
      For i = 0 To Me.Count - 1
        If CommonTools.StringMatch(name, Me.Symbols(i).Name) Then Return Me.Symbols(i)
      Next
      Return Nothing
    End Function
    ''' <summary>
    ''' One-way change: every const symbol becomes literal, but IsLiteral is never cleared on any
    ''' symbol. A second call has no further effect.
    ''' </summary>
    Public Sub SetConstToLiteral()
      Dim i As Integer
      For i = 0 To Me.Count - 1
        If Me.Symbols(i).IsConst Then
          Me.Symbols(i).IsLiteral = True
        End If
      Next
    End Sub

    ''' <summary>
    ''' Grows the array by exactly one slot per call; on the first call ReDim Preserve creates it.
    ''' Unlike Add, there is no duplicate check, so the same symbol can be recorded twice.
    ''' </summary>
    Public Sub AddByRefArgument(ByVal sym As ComplexSymbol)
      ReDim Preserve Me.ByRefArgument(Me.ByRefArgumentCount)
      Me.ByRefArgument(Me.ByRefArgumentCount) = sym
      Me.ByRefArgumentCount += 1
    End Sub
    ''' <summary>
    ''' Compares identity with Is, not names. A clone, or another symbol with the same name, is not
    ''' recognised.
    ''' </summary>
    Public Function IsByRefArgument(ByVal sym As ComplexSymbol) As Boolean
      Dim i As Integer
      For i = 0 To Me.ByRefArgumentCount - 1
        If Me.ByRefArgument(i) Is sym Then Return True
      Next
      Return False
    End Function

  End Class
  Partial Public Class ComplexExprNode

    '---------------------------------------------------------------------------
    'DATA

    Public Type As NodeType
    Public Info As NodeTypeInfo
    ''' <summary>
    ''' Set to -2 by the one-argument constructor. The two-argument constructor stores whatever it
    ''' is given.
    ''' </summary>
    Public ResultType As Integer
    Public OptimizationCode As OptimizationCodeTypes

    Public Literal As ComplexNumber
    Public ObjectReferenceContext As Integer
    ''' <summary>
    ''' Both constructors start this at Complex.
    ''' </summary>
    Public ComplexReferenceContext As ComplexContext

    Public Symbol As ComplexSymbol

    Public SwitchIndex As Integer()
    Public MessageString As String

    Public SymbolTable As ComplexSymbolTable
    Public MacroNodes As ComplexExprNode()


    '---------------------------------------------------------------------------
    'CONSTRUCTORS
    Public Shared Function Operator2TypeDescriptors() As String()

      ' The Static local is filled on the first call, and the same array instance is returned from
      ' then on. Every caller therefore shares it, and changing an element would affect them all.
      ' Two-character comparison operators sit before their one-character counterparts ("<="
      ' before "<"), and each operator's index is its position here.
      Static descriptors As String()
      If descriptors Is Nothing Then
        descriptors = New String() {"+", _
                                    "-", _
                                    "*", _
                                    "/", _
                                    "^", _
                                    "%", _
                                    "=", _
                                    "<>", _
                                    "<=", _
                                    "<", _
                                    ">=", _
                                    ">", _
                                    "||", _
                                    "&&" _
                                   }
      End If
      Return descriptors

    End Function
    Public Shared Function Function1TypeDescriptors() As String()

      ' A position in this list is the Index that FunctionProxy.Create records for a Function1
      ' proxy. Appending keeps existing indexes stable, while inserting shifts every later one.
      ' The six "_Opt" entries occupy 0 to 5, "Ident" is 6, and "Sin" is 23.
      Static descriptors As String()
      If descriptors Is Nothing Then
        descriptors = New String() {"_OptAdd1", _
                                    "_OptSub1", _
                                    "_OptOneSubZ", _
                                    "_OptMul2", _
                                    "_OptDiv2", _
                                    "_OptMod2", _
                                    "Ident", _
                                    "Pow2", _
                                    "Pow3", _
                                    "Pow4", _
                                    "Pow5", _
                                    "Pow6", _
                                    "Recip", _
                                    "Recip2", _
                                    "Recip3", _
                                    "Recip4", _
                                    "Recip5", _
                                    "Recip6", _
                                    "Sqrt", _
                                    "Root3", _
                                    "Root4", _
                                    "Root5", _
                                    "Root6", _
                                    "Sin", _
                                    "Cos", _
                                    "Tan", _
                                    "Sec", _
                                    "Csc", _
                                    "Cot", _
                                    "Sinh", _
                                    "Cosh", _
                                    "Tanh", _
                                    "Sech", _
                                    "Csch", _
                                    "Coth", _
                                    "Asin", _
                                    "Acos", _
                                    "Atan", _
                                    "Asinh", _
                                    "Acosh", _
                                    "Atanh", _
                                    "Asec", _
                                    "Acsc", _
                                    "Acot", _
                                    "Asech", _
                                    "Acsch", _
                                    "Acoth", _
                                    "Versin", _
                                    "Covers", _
                                    "Haversin", _
                                    "Hacovers", _
                                    "Versinh", _
                                    "Coversh", _
                                    "Haversinh", _
                                    "Hacoversh", _
                                    "Sinc", _
                                    "Tanc", _
                                    "Sinhc", _
                                    "Tanhc", _
                                    "Cis", _
                                    "Exp", _
                                    "Log", _
                                    "ComplexToPolar", _
                                    "PolarToComplex", _
                                    "DegreeToRadian", _
                                    "RadianToDegree", _
                                    "NormalizeAngle", _
                                    "IsEven", _
                                    "IsOdd", _
                                    "IsZero", _
                                    "IsReal", _
                                    "IsInteger", _
                                    "Bounce", _
                                    "Wrap", _
                                    "Clip", _
                                    "Smooth", _
                                    "SmoothBounce", _
                                    "AbsSqr", _
                                    "Abs", _
                                    "AbsX", _
                                    "AbsY", _
                                    "AbsXY", _
                                    "Arg", _
                                    "Flip", _
                                    "Conj", _
                                    "ReflectAboutXAxis", _
                                    "ReflectAboutYAxis", _
                                    "ReflectAboutPositiveDiagonal", _
                                    "ReflectAboutNegativeDiagonal", _
                                    "ReflectAboutUnitCircle", _
                                    "Reflect0", _
                                    "Reflect30", _
                                    "Reflect45", _
                                    "Reflect60", _
                                    "Reflect90", _
                                    "Reflect120", _
                                    "Reflect135", _
                                    "Reflect150", _
                                    "Rotate30", _
                                    "Rotate45", _
                                    "Rotate60", _
                                    "Rotate90", _
                                    "Rotate120", _
                                    "Rotate135", _
                                    "Rotate150", _
                                    "Rotate180", _
                                    "Rotate210", _
                                    "Rotate225", _
                                    "Rotate240", _
                                    "Rotate270", _
                                    "Rotate300", _
                                    "Rotate315", _
                                    "Rotate330", _
                                    "Round", _
                                    "Int", _
                                    "Fix", _
                                    "Floor", _
                                    "Ceiling", _
                                    "Sign", _
                                    "IsInfinity", _
                                    "IsNaN", _
                                    "Re", _
                                    "Im", _
                                    "CoordX", _
                                    "CoordY", _
                                    "CoordAddXY", _
                                    "CoordSubXY", _
                                    "CoordSubYX", _
                                    "CoordMulXY", _
                                    "CoordDivXY", _
                                    "CoordDivYX"}
      End If
      Return descriptors

    End Function
    Public Shared Function Function2TypeDescriptors() As String()

      ' The eight "_Opt" entries take indexes 0 to 7, so "Complex" is 8 and "Polar" is 9.
      ' Create(p, "Polar") returns a Function2 proxy with ArgumentCount 2 and Index 9. The list is
      ' shared the same way as the other descriptor arrays.
      Static descriptors As String()
      If descriptors Is Nothing Then
        descriptors = New String() {"_OptAddR", _
                                    "_OptSubR", _
                                    "_OptMulR", _
                                    "_OptDivR", _
                                    "_OptRAdd", _
                                    "_OptRSub", _
                                    "_OptRMul", _
                                    "_OptRDiv", _
                                    "Complex", _
                                    "Polar", _
                                    "LShift", _
                                    "RShift", _
                                    "Min", _
                                    "Max", _
                                    "Cmin", _
                                    "Cmax", _
                                    "SectorIndex", _
                                    "MulXY", _
                                    "DivXY", _
                                    "LRFold", _
                                    "RLFold", _
                                    "ResetArg", _
                                    "ResetAbs", _
                                    "Atan2", _
                                    "Dot", _
                                    "Scale", _
                                    "Rotate", _
                                    "Reflect", _
                                    "Bucket", _
                                    "WrapIndex", _
                                    "WrapValue", _
                                    "ClipValue", _
                                    "IsEqual", _
                                    "Shape.Value"}
      End If
      Return descriptors

    End Function
    Public Shared Function Function3TypeDescriptors() As String()

      ' Lazily built and shared like the other lists. "IsInRange" is index 0 and "Root" is index
      ' 8. The one-argument list is searched first, so a name only reaches this list if none of
      ' the one- or two-argument entries matched it.
      Static descriptors As String()
      If descriptors Is Nothing Then
        descriptors = New String() {"IsInRange", _
                                    "IsInBox", _
                                    "Min3", _
                                    "Max3", _
                                    "CMin3", _
                                    "CMax3", _
                                    "Blend", _
                                    "SmoothBlend", _
                                    "Root", _
                                    "WrapToRange", _
                                    "ClipToRange", _
                                    "Tent", _
                                    "Ramp", _
                                    "BoxFold", _
                                    "CircleFoldIn", _
                                    "CircleFoldOut", _
                                    "DistanceMetric"}
      End If
      Return descriptors

    End Function
    ''' <summary>
    ''' The Integer is cast to SpecialFunctionType and compared with five members. The cast does not
    ''' validate the value, so any other number, including one outside the enum's members, returns
    ''' False.
    ''' </summary>
    Public Shared Function IsInlineSpecialFunction(ByVal i As Integer) As Boolean
      Select Case CType(i, SpecialFunctionType)
        Case SpecialFunctionType.CircleReflectPoint, SpecialFunctionType.MobiusTransformPoint, SpecialFunctionType.MobiusInverseTransformPoint, SpecialFunctionType.AffineTransformPoint, SpecialFunctionType.AffineInverseTransformPoint
          Return True
        Case Else
          Return False
      End Select
    End Function

    Public Shared Function SpecialFunctionTypeDescriptors() As String()

      ' Create gives names in this list ProxyType.SpecialFunction with ArgumentCount 0.
      ' "Array.Dim1" is index 0, and the positions follow the list order like the other descriptor
      ' arrays.
      Static descriptors As String()
      If descriptors Is Nothing Then
        descriptors = New String() {"Array.Dim1", _
                                    "Array.Dim2", _
                                    "Array.Min", _
                                    "Array.Max", _
                                    "Array.Offset", _
                                    "Array.ProductSum", _
                                    "Math.UpdateMinArray", _
                                    "Math.UpdateMaxArray", _
                                    "Math.BlendValues", _
                                    "Math.Wave", _
                                    "Geometry.IsInsidePolygon", _
                                    "Object.Size", _
                                    "Random.Number", _
                                    "Random.NumberInRange", _
                                    "Random.ComplexNumber", _
                                    "Random.ComplexNumberInRange", _
                                    "Random.Boolean", _
                                    "Random.Integer", _
                                    "Random.IntegerInRange", _
                                    "Random.PointInUnitDisk", _
                                    "Polynomial.Evaluate", _
                                    "Polynomial.EvaluateDerivative", _
                                    "Horner.EvaluatePolynomial", _
                                    "Horner.EvaluatePolynomialDerivative", _
                                    "Horner.EvaluatePolynomialQuotient", _
                                    "Horner.EvaluatePolynomialQuotientDerivative", _
                                    "Solver.Apply", _
                                    "Solver.ApplyToPolynomial", _
                                    "Color.FromValue", _
                                    "Color.ToValue", _
                                    "Color.Luminance", _
                                    "Color.RGBToHSL", _
                                    "Color.HSLToRGB", _
                                    "Color.RGBToHSV", _
                                    "Color.HSVToRGB", _
                                    "Color.ToGrayscale", _
                                    "Color.AdjustBrightness", _
                                    "Color.AdjustContrast", _
                                    "Color.AdjustGamma", _
                                    "Color.AlphaBlend", _
                                    "Color.LinearBlend", _
                                    "Color.PowerBlend", _
                                    "Color.Blend", _
                                    "Gradient.Count", _
                                    "Gradient.Color", _
                                    "Gradient.Opacity", _
                                    "Texture.Count", _
                                    "Texture.Color", _
                                    "Texture.Size", _
                                    "CurveTrap.Apply", _
                                    "CurveTrap.CircleExists", _
                                    "CurveTrap.SegmentExists", _
                                    "HyperbolicTiling.Apply", _
                                    "HyperbolicTiling.IsOdd", _
                                    "HyperbolicTiling.Index", _
                                    "HyperbolicTiling.IsInCentralPolygon", _
                                    "HyperbolicTiling.SymmetryCount", _
                                    "HyperbolicTiling.PopulateSymmetryArray", _
                                    "Transformation.Count", _
                                    "Transformation.Apply", _
                                    "Transformation.ApplyAll", _
                                    "Orbit.Count", _
                                    "Orbit.Point", _
                                    "Orbit.Z0", _
                                    "Orbit.C", _
                                    "Trap.Count", _
                                    "Trap.Value", _
                                    "Trap.Angle", _
                                    "Trap.Index", _
                                    "Trap.Delta", _
                                    "Trap.Id", _
                                    "Controller.Count", _
                                    "Controller.Color", _
                                    "Controller.ColorByOpacity", _
                                    "PerlinNoise.Sum2D", _
                                    "PerlinNoise.SumAbs2D", _
                                    "PerlinNoise.Sum3D", _
                                    "PerlinNoise.SumAbs3D", _
                                    "Circle.ReflectPoint", _
                                    "Mobius.TransformPoint", _
                                    "Mobius.InverseTransformPoint", _
                                    "Affine.TransformPoint", _
                                    "Affine.InverseTransformPoint", _
                                    "IIf"}
      End If
      Return descriptors

    End Function
    Public Shared Function SpecialMethodTypeDescriptors() As String()

      ' Lazily filled and shared like the other descriptor arrays. FunctionProxy.Create never
      ' searches this list, so these names cannot produce a FunctionProxy.
      Static descriptors As String()
      If descriptors Is Nothing Then
        descriptors = New String() {"Array.Append", _
                                    "Array.AppendArray", _
                                    "Array.AppendValue", _
                                    "Array.Copy", _
                                    "Array.Clear", _
                                    "Array.Reverse", _
                                    "Array.Fill", _
                                    "Array.ReDim", _
                                    "Random.Seed", _
                                    "Debug.Alert", _
                                    "Debug.Print", _
                                    "Debug.Error", _
                                    "Debug.PrintString", _
                                    "Debug.PrintProxy", _
                                    "Debug.PrintEnum", _
                                    "Debug.PrintColor", _
                                    "Debug.PrintSymbols", _
                                    "Debug.PrintArray", _
                                    "FSK.OverrideValue", _
                                    "Geometry.GeneratePointsOnEpicycloid", _
                                    "Geometry.GeneratePointsOnHypocycloid", _
                                    "Geometry.GeneratePointsOnOscillator", _
                                    "Geometry.GeneratePointsOnRose", _
                                    "CurveTrap.Initialize", _
                                    "CurveTrap.InitializeSolidPolygonOptions", _
                                    "CurveTrap.AddCircle", _
                                    "CurveTrap.AddShape", _
                                    "CurveTrap.AddShape2", _
                                    "CurveTrap.AddSolidPolygon", _
                                    "CurveTrap.AddCurve", _
                                    "CurveTrap.AddCurve2", _
                                    "CurveTrap.AddKnot", _
                                    "CurveTrap.AddLine", _
                                    "CurveTrap.AddSegment", _
                                    "CurveTrap.PrintCircleStatistics", _
                                    "HyperbolicTiling.Initialize", _
                                    "HyperbolicTiling.InitializeTransformations", _
                                    "HyperbolicTiling.InitializeSymmetry", _
                                    "HyperbolicTiling.InitializeWeights", _
                                    "Horner.EvaluatePolynomialAndDerivative", _
                                    "Horner.EvaluatePolynomialQuotientAndDerivative"}
      End If
      Return descriptors

    End Function
    Public Sub New(ByVal type As NodeType)
      ' Without a result type, ResultType starts at -2. Both constructors set
      ' ObjectReferenceContext to -1 and ComplexReferenceContext to Complex, so the two differ
      ' only in ResultType.
      Me.Type = type
      Me.ResultType = -2
      Me.ObjectReferenceContext = -1
      Me.ComplexReferenceContext = ComplexContext.Complex
    End Sub
    Public Sub New(ByVal type As NodeType, ByVal resultType As Integer)
      Me.Type = type
      Me.ResultType = resultType
      Me.ObjectReferenceContext = -1
      Me.ComplexReferenceContext = ComplexContext.Complex
    End Sub


    '---------------------------------------------------------------------------
    'ENUMERATIONS

    Public Enum ComplexContext
      ''' <summary>
      ''' Complex is 0, so an unset field of this enum already equals the value both constructors
      ''' assign.
      ''' </summary>
      Complex
      Real
      Imag
    End Enum

  End Class

#End Region

End Class
End Namespace
