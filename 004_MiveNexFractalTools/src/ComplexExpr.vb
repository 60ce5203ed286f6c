' Builds and evaluates complex-number expressions. Shared helpers create the symbols an expression
' refers to: scalars, arrays, object instances and literals. Each instance binds a table of
' processing delegates, plus process and symbol stacks taken from a SharedResources object.
' Instances made with the parameterless constructor all take their stacks from one shared
' SharedResources, while the other constructor lets the caller supply its own. Controller arrays
' and the other public fields are attached by the owner, and Clear resets the tables and counters.
' Key derives a byte array once by chaining index computations over eight fixed complex parameters
' and evaluating the symbol they select.
Imports System.Text.RegularExpressions
Imports MiveNex.ImageTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
<System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.LinkDemand, PublicKey:="002400000480000094000000060200000024000052534131000400000100010055CAFD11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")> _
Partial Public Class ComplexExpr

#Region " Constants "

    Private Const NoMatch As Integer = -999
    ''' <summary>
    ''' Element types use negative codes so they never collide with object indexes, which start at
    ''' 0; ComplexType and ObjectContext share -1, the same value CreateComplexSymbol uses for "no
    ''' object context".
    ''' </summary>
    Private Const VoidType As Integer = -2
    Private Const ComplexType As Integer = -1
    Private Const ObjectContext As Integer = -1
    Private Const ByRefToken As String = "byref "
    Private Const DefaultVariable As String = "_reserved_"
    Private Const SwitchMax As Integer = 1023
    ''' <summary>
    ''' Arrays declared with upper bound StackMax hold StackMax + 1 = 501 entries.
    ''' </summary>
    Private Const StackMax As Integer = 500

    Private Const m_CounterMax As Integer = 65535
    Private Const m_2Pi As Double = 6.283185307179586
    Private Const m_PiD2 As Double = 1.5707963267948966
    ''' <summary>
    ''' Close to the natural log of Double.MaxValue; Math.Exp of anything larger returns positive
    ''' infinity.
    ''' </summary>
    Private Const m_ExpMax As Double = 709.782712893
    Private Const m_TrigMax As Double = 1.0E+18
    ''' <summary>
    ''' Equals 1/512 exactly, so it is representable without rounding in a Single.
    ''' </summary>
    Private Const m_RgbEps As Single = 0.001953125F
    Private Const m_Eps As Double = 1.0E-12

    ''' <summary>
    ''' Every pattern starts with \G, so it only matches at the exact position where matching
    ''' begins, which lets a scanner test for a number at a cursor; RealNum2 alone would take only
    ''' "2.5" of "2.5e3" and only "2" of "2i", so the exponent and imaginary forms must be tried
    ''' before it.
    ''' </summary>
    Private Const ImagNum1 As String = "(\G\d+\.?\d*[eE][+-]?\d+[iI])"
    Private Const ImagNum2 As String = "(\G\d+\.?\d*[iI])"
    Private Const ImagNum3 As String = "(\G\.\d+[eE][+-]?\d+[iI])"
    Private Const ImagNum4 As String = "(\G\.\d+[iI])"
    Private Const RealNum1 As String = "(\G\d+\.?\d*[eE][+-]?\d+)"
    Private Const RealNum2 As String = "(\G\d+\.?\d*)"
    Private Const RealNum3 As String = "(\G\.\d+[eE][+-]?\d+)"
    Private Const RealNum4 As String = "(\G\.\d+)"

    ''' <summary>
    ''' Result types of nodes and macros. An object type is its index, 0 or more.
    ''' </summary>
    Public Enum ElementType
        Void = VoidType
        ComplexScalar = ComplexType
    End Enum

#End Region


#Region " Shared Data Members "

    Private Shared m_BuiltInObjectCount As Integer
    Private Shared m_BuiltInObjects() As ComplexExprObject

    ''' <summary>
    ''' Upper bound StackMax gives 501 slots each; the constructors take their stacks from a
    ''' SharedResources object instead.
    ''' </summary>
    Private Shared m_SharedProcessStack(ComplexExpr.StackMax) As ComplexNumber
    Private Shared m_SharedSymbolStack(ComplexExpr.StackMax) As ComplexSymbol
    Private Shared m_SharedRandomNumberGenerator As New MersenneTwister()
    Private Shared m_SharedSharedResources As New SharedResources(True)
    Private Shared m_ColorHSL As New ColorHSL()
    Private Shared m_ColorHSV As New ColorHSV()
    Private Shared m_PerlinNoise As New PerlinNoise()
    ''' <summary>
    ''' Computed once when the type is initialised, then reused as constants.
    ''' </summary>
    Private Shared m_Sqrt3over2 As Double = Math.Sqrt(3) / 2
    Private Shared m_Sqrt2over2 As Double = Math.Sqrt(2) / 2
    Private Shared m_Answer As Integer = 0

    Private Shared reImagNum1 As New Regex(ImagNum1, RegexOptions.Compiled)
    Private Shared reImagNum2 As New Regex(ImagNum2, RegexOptions.Compiled)
    Private Shared reImagNum3 As New Regex(ImagNum3, RegexOptions.Compiled)
    Private Shared reImagNum4 As New Regex(ImagNum4, RegexOptions.Compiled)
    Private Shared reRealNum1 As New Regex(RealNum1, RegexOptions.Compiled)
    Private Shared reRealNum2 As New Regex(RealNum2, RegexOptions.Compiled)
    Private Shared reRealNum3 As New Regex(RealNum3, RegexOptions.Compiled)
    Private Shared reRealNum4 As New Regex(RealNum4, RegexOptions.Compiled)

#End Region


#Region " Symbols "

    ''' <summary>
    ''' Turns a declaration string into a symbol, recognising an optional leading built-in object
    ''' name and an optional array specification; symbols that name no object get context -1 and a
    ''' member count of 1.
    ''' </summary>
    Public Shared Function CreateComplexSymbol(ByVal name As String, _
        Optional ByVal isReadOnly As Boolean = False) As ComplexSymbol

        Dim arrayName As String = ""   ' actual name of the array
        Dim rank As Integer            ' rank of the array
        Dim context As Integer = -1    ' object context (-1 is none)
        Dim i As Integer               ' index
        Dim memberCount As Integer = 1 ' number of members in the object
        Dim symbol As ComplexSymbol    ' resulting symbol

        ' The first built-in object whose name plus one space prefixes the declaration wins, e.g.
        ' for an object named "obj", "obj  p" becomes name "p" after Substring and Trim; a name
        ' with no following space matches nothing.
        For i = 0 To m_BuiltInObjectCount - 1
            If CommonTools.StringMatch(name, 0, m_BuiltInObjects(i).Name & " ") Then
                context = i
                name = name.Substring(m_BuiltInObjects(i).Name.Length).Trim()
                memberCount = m_BuiltInObjects(i).MemberCount
                Exit For
            End If
        Next

        ' An array declaration keeps the rank and bare array name parsed out of the spec and gets
        ' no member storage here.
        If CompilerTools.IsArraySpec(name, arrayName, rank) Then
            symbol = New ComplexSymbol(context, memberCount, arrayName)
            symbol.ArrayRank = rank
            symbol.IsReadOnly = isReadOnly
            symbol.IsArray = True
        Else
            symbol = New ComplexSymbol(context, memberCount, name)
            symbol.IsReadOnly = isReadOnly
            symbol.IsArray = False
            ' A scalar object instance gets one ArrayData slot per member, e.g. member count 3
            ' gives indices 0 to 2; plain complex scalars get none.
            If context <> -1 Then
                symbol.ArrayData = New ComplexNumber(memberCount - 1) {}
            End If
        End If

        Return symbol

    End Function

    ''' <summary>
    ''' Builds a writable array symbol with no object context and one member per element.
    ''' </summary>
    Public Shared Function CreateComplexArray(ByVal arrayName As String, _
        Optional ByVal arrayRank As Integer = 1) As ComplexSymbol

        Dim symbol As New ComplexSymbol(ComplexExpr.ObjectContext, 1, arrayName)
        symbol.ArrayRank = arrayRank
        symbol.IsReadOnly = False
        symbol.IsArray = True
        Return symbol

    End Function

    ''' <summary>
    ''' A literal carries its value directly in Data and is flagged so it can be told apart from
    ''' variables.
    ''' </summary>
    Public Shared Function CreateLiteral(ByVal name As String, _
        ByVal data As ComplexNumber) As ComplexSymbol

        Dim symbol As New ComplexSymbol(ComplexExpr.ObjectContext, 1, name)
        symbol.Data = data
        symbol.IsLiteral = True
        symbol.IsArray = False
        Return symbol

    End Function

    Public Shared Function CreateLiteral(ByVal name As String, _
        ByVal r As Double) As ComplexSymbol

        ' A real literal has a zero imaginary part.
        Return CreateLiteral(name, New ComplexNumber(r, 0))

    End Function

    ''' <summary>
    ''' Booleans are stored as 1 or 0 in the real part, like the True and False literals.
    ''' </summary>
    Public Shared Function CreateLiteral(ByVal name As String, _
        ByVal b As Boolean) As ComplexSymbol

        Return CreateLiteral(name, New ComplexNumber(If(b, 1, 0), 0))

    End Function

#End Region


#Region "Constructors"

    Public Sub New()

        ' The position of each delegate fixes its index, so reordering this list changes which
        ' handler an index selects; both constructors must list them identically.
        Processors = New ProcessingFunction() {AddressOf Me.ProcessSpecial, _
            AddressOf Me.ProcessOperator, AddressOf Me.ProcessExpression, _
            AddressOf Me.ProcessFunctionProxy, AddressOf Me.ProcessFunction1, _
            AddressOf Me.ProcessFunction2, AddressOf Me.ProcessFunction3, _
            AddressOf Me.ProcessMacro, AddressOf Me.ProcessNumber, AddressOf Me.ProcessSymbol}
        ' All instances built with this constructor share one SharedResources and therefore the
        ' same process and symbol stack arrays.
        Me.m_SharedResources = m_SharedSharedResources
        Me.m_ProcessStack = m_SharedResources.ProcessStack
        Me.m_SymbolStack = m_SharedResources.SymbolStack

    End Sub

    Public Sub New(ByVal sharedResources As SharedResources)

        Processors = New ProcessingFunction() {AddressOf Me.ProcessSpecial, _
            AddressOf Me.ProcessOperator, AddressOf Me.ProcessExpression, _
            AddressOf Me.ProcessFunctionProxy, AddressOf Me.ProcessFunction1, _
            AddressOf Me.ProcessFunction2, AddressOf Me.ProcessFunction3, _
            AddressOf Me.ProcessMacro, AddressOf Me.ProcessNumber, AddressOf Me.ProcessSymbol}
        ' The caller-supplied object provides the stacks, so separate SharedResources give
        ' separate stack storage.
        Me.m_SharedResources = sharedResources
        Me.m_ProcessStack = m_SharedResources.ProcessStack
        Me.m_SymbolStack = m_SharedResources.SymbolStack

    End Sub

    ''' <summary>
    ''' Each overload stores its own array kind and switches ControllerType to match; arrays set by
    ''' the other overloads are left in place.
    ''' </summary>
    Public Sub SetControllerArray(ByVal controllerArray As ClassicControllerArray)

        Me.ClassicControllerArray = controllerArray
        Me.ControllerType = ControllerTypes.Classic

    End Sub

    Public Sub SetControllerArray(ByVal controllerArray As OrbitTrapControllerArray)

        Me.OrbitTrapControllerArray = controllerArray
        Me.ControllerType = ControllerTypes.OrbitTrap

    End Sub

    Public Sub SetControllerArray(ByVal controllerArray As OrbitalControllerArray)

        Me.OrbitalControllerArray = controllerArray
        Me.ControllerType = ControllerTypes.Orbital

    End Sub

    ''' <summary>
    ''' Drops the symbol tables, proxies and macros and marks the expression as valid but empty.
    ''' </summary>
    Public Sub Clear()

        m_GlobalSymbolTable = Nothing
        m_SymbolTable = Nothing
        m_Proxies = Nothing
        m_Macros = Nothing
        m_GlobalInstructions = False
        m_Count = 0
        IsValid = True
        IsEmpty = True

    End Sub


#End Region


#Region "Data Members"
    Public IsEmpty As Boolean
    Public IsValid As Boolean
    Private m_ProcessStack() As ComplexNumber
    Private m_SymbolStack() As ComplexSymbol
    Private m_GlobalSymbolTable As ComplexSymbolTable
    Private m_SymbolTable As ComplexSymbolTable
    Private m_GlobalObjectCount As Integer
    Private m_ObjectCount As Integer
    Private m_Objects() As ComplexExprObject
    Private m_Proxies() As FunctionProxy
    Private m_Macros As ComplexExprMacros
    Private m_Nodes() As ComplexExprNode
    Private m_Count As Integer
    Private m_ErrorIndex As Integer
    Private m_ErrorText As String
    Private m_SharedResources As SharedResources
    Private m_LoopRecordStack As LoopRecordStack
    Private m_GlobalInstructions As Boolean
    Private m_CompilingMacro As Boolean
    Private m_WorkingMacro As ComplexExprMacro
    Private m_Optimize As Boolean = True
    Private Processors() As ProcessingFunction
#End Region

#Region "Public Data Members"
    Public Owner As IComplexExprOwner
    Public GradientArray As GradientArray
    Public TextureArray As TextureArray
    Public CurveTrap As CurveTrap
    Public HyperbolicTiling As HyperbolicTiling
    Public TransformationArray As TransformationArray
    Public TaskController As Utilities.ITaskController

    ' Used to find iterator parameters for Default level.
    Public Fractal As Fractal

    ' Used by "control(n)" and finding default iterator parameters.
    Public ControllerType As ControllerTypes = ControllerTypes.None
    Public ClassicControllerArray As ClassicControllerArray
    Public OrbitTrapControllerArray As OrbitTrapControllerArray
    Public OrbitalControllerArray As OrbitalControllerArray
    Public OverrideValueProcessor As OverrideValue
#End Region

#Region "Error Message Data"
    Private m_RuntimeErrorMessage As String = ""
#End Region

#Region " Keys "

    ''' <summary>
    ''' The key is derived on the first call only; later calls return the same cached array.
    ''' </summary>
    Public Shared Function Key() As Byte()

        Static cachedKey As Byte() = Nothing

        If cachedKey Is Nothing Then
            Dim expr As New ComplexExpr()
            cachedKey = expr.GenKey()
        End If

        Return cachedKey

    End Function

    ''' <summary>
    ''' Selects one of eight fixed parameters by chaining three index computations, looks up a
    ''' symbol for it, evaluates, and converts the symbol's array data to bytes.
    ''' </summary>
    Private Function GenKey() As Byte()

        ' Create a key using an array of 8 parameters.

        Dim args(7) As ComplexNumber

        args(0) = New ComplexNumber(-0.738054320987654, 0.441679012345679)
        args(1) = New ComplexNumber(-0.789293827160494, 0.260069135802469)
        args(2) = New ComplexNumber(-0.786366283524904, -0.239171856495994)
        args(3) = New ComplexNumber(-0.606118510262187, 0.480504152791582)
        args(4) = New ComplexNumber(-1.24879012345679, -0.221432098765432)
        args(5) = New ComplexNumber(-0.771595061728395, 0.195595061728395)
        args(6) = New ComplexNumber(-1.09471604938272, -0.289777777777778)
        args(7) = New ComplexNumber(0.364444444444445, 0.46962962962963)

        ' Compute index for first argument
        Dim i As Integer = 0
        ' Each result is 0 to 7 and picks the next argument, so the first lookup always uses
        ' args(0) and the final index picks the one handed to KeySym.
        i = ComputeIndex(args(i))

        ' Compute index for second argument
        i = ComputeIndex(args(i))

        ' Compute index for third argument
        i = ComputeIndex(args(i))

        ' Get symbolic key using last computed index
        Dim c As ComplexSymbol = KeySym(args(i))

        ' Get array of complex numbers from symbol
        Evaluate()
        ' The array is read only after Evaluate runs, so its contents reflect that evaluation.
        Dim sd() As ComplexNumber = c.ArrayData
        Dim l As Integer = sd.Length

        ' Create key and return it
        Dim keyBytes(l - 1) As Byte
        For i = 0 To l - 1
            ' CType rounds the real part to the nearest integer, ties to even, and throws
            ' OverflowException if it falls outside 0 to 255.
            keyBytes(i) = CType(sd(i).R, Byte)
        Next i
        Return keyBytes

    End Function

    ''' <summary>
    ''' Derives an index in the range 0 to 7 from a complex value by chaining complex operations
    ''' written out inline, then reducing the final magnitude.
    ''' </summary>
    Private Function ComputeIndex(ByVal v As ComplexNumber) As Integer
        Dim n As Integer, d As Integer
        Dim m As Double, m2 As Double, m3 As Double
		Dim a As ComplexNumber
		a = v
		Dim b As ComplexNumber
        ' Cubes the value; a purely real input skips the general formula R(R²−3I²), I(3R²−I²).
        If a.I = 0 Then
            a.R = a.R * a.R * a.R
            a.I = 0
        Else
            m2 = a.R * a.R
            m3 = a.I * a.I
            a.R = a.R * (m2 - 3 * m3)
            a.I = a.I * (3 * m2 - m3)
        End If
		b = a
		Dim c As ComplexNumber, d2 As ComplexNumber
        ' Forms b² + 1, with the real part computed as (R+I)(R−I)+1 and the imaginary part as 2RI.
        d2.R = (b.R + b.I) * (b.R - b.I) + 1
        d2.I = 2 * b.R * b.I
        m = Math.Sqrt(d2.R * d2.R + d2.I * d2.I)
        ' Principal square root via the half-angle formulas; the imaginary sign follows the sign
        ' of the radicand's imaginary part.
        c.R = Math.Sqrt((m + d2.R) * 0.5)
        c.I = Math.Sqrt((m - d2.R) * 0.5)
        If d2.I < 0 Then c.I = -c.I
        d2.R = c.R + b.R
        d2.I = c.I + b.I
        m = d2.R * d2.R + d2.I * d2.I
        If m = 0 Then
            a = ComplexConstants.ComplexInfinity
        Else
            ' Complex logarithm of b plus that root: 0.5·ln(|w|²) gives ln|w| without a second
            ' square root, and Atan2 gives the angle.
            a.R = 0.5 * Math.Log(m)
            a.I = Math.Atan2(d2.I, d2.R)
        End If
		c = a
		' Divides (c − i) by (c + i), with separate branches for a zero real or zero imaginary
		' denominator.
		b.R = c.R
		b.I = c.I - 1
		d2.R = c.R
		d2.I = c.I + 1
		If d2.I = 0 Then
			If d2.R = 0 Then
				a = ComplexConstants.ComplexInfinity
			Else
				a.R = b.R / d2.R
				If b.I = 0 Then
					a.I = 0
				Else
					a.I = b.I / d2.R
				End If
			End If
		Else
			If d2.R = 0 Then
				a.R = b.I / d2.I
				a.I = -b.R / d2.I
			Else
				m = d2.R
				m2 = d2.I
				If m < 0 Then m = -m
				If m2 < 0 Then m2 = -m2
				' Scales by the ratio of the smaller to the larger denominator part to limit
				' overflow; e.g. 1 / (1 + 2i): m = 0.5, m2 = 2.5, giving 0.2 − 0.4i.
				If m < m2 Then
					m = d2.R / d2.I
					m2 = d2.I + m * d2.R
					a.R = (b.R * m + b.I) / m2
					a.I = (b.I * m - b.R) / m2
				Else
					m = d2.I / d2.R
					m2 = d2.R + m * d2.I
					a.R = (b.R + b.I * m) / m2
					a.I = (b.I - b.R * m) / m2
				End If
			End If
		End If
		b = a
		' Multiplies b by (1 − b).
		d2.R = 1 - b.R
		d2.I = -b.I
		a.R = (b.R * d2.R) - (b.I * d2.I)
		a.I = (b.R * d2.I) + (b.I * d2.R)
		b = a
		' Adds b to its reciprocal, which is computed as the conjugate divided by |b|² when the
		' imaginary part is nonzero.
		If b.I = 0 Then
			If b.R = 0 Then
				a = ComplexConstants.ComplexInfinity
			Else
				d2.R = 1 / b.R
				d2.I = 0
			End If
		Else
			m = b.R * b.R + b.I * b.I
			d2.R = b.R / m
			d2.I = -b.I / m
		End If
		a.R = b.R + d2.R
		a.I = b.I + d2.I
        ' Takes the floor of the magnitude, then reduces it modulo 8, e.g. magnitude 13.4 gives 13
        ' and 13 Mod 8 = 5.
        n = CInt(Math.Floor(Math.Sqrt(a.R * a.R + a.I * a.I)))
        Return n Mod 8

    End Function

#End Region

End Class
End Namespace
