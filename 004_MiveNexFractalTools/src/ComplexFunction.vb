' Maps a complex value through one of 212 transforms chosen by an enum, either by name or by
' value. TypeDescriptors lazily builds a cached name table whose index equals each enum value.
' Lookup scans that table to turn a name into an enum value. Apply then rewrites its ByRef
' argument in place with the chosen transform. Most cases delegate to ComplexNumber functions,
' while the CpxF and ZTrans families combine squaring, shifts, reciprocals, products and quotients
' inline and often finish by negating or conjugating the result. Both the name table and the
' To-range cases in Apply depend on the enum's declaration order.
Option Strict On
Option Explicit On
Imports MiveNex.Utilities.CommonTools

Namespace MiveNex.FractalTools

''' <summary>
''' Holds only shared members: the enum, its cached name table, and the lookup and apply routines,
''' so there is no per-instance state.
''' </summary>
Public Class ComplexFunction

  ''' <summary>
  ''' Only Ident has an explicit value, so the members count up from it: Ident is 0 and ZTrans50 is
  ''' 211. TypeDescriptors stores names by these values and Apply selects whole families with To
  ''' ranges, so inserting a member shifts every later value and requires both places to be updated
  ''' together.
  ''' </summary>
  Public Enum Type
    Ident = 0
    ReflectAboutXAxis
    ReflectAboutYAxis
    ReflectAboutPositiveDiagonal
    ReflectAboutNegativeDiagonal
    ReflectAboutUnitCircle
    Rotate90
    Rotate180
    Rotate270
    Pow2
    Pow3
    Pow4
    Pow5
    Pow6
    Recip
    Recip2
    Recip3
    Recip4
    Recip5
    Recip6
    Sqrt
    Root3
    Root4
    Root5
    Root6
    Exp
    Log
    Cis
    Sin
    Cos
    Tan
    Sec
    Csc
    Cot
    Sinh
    Cosh
    Tanh
    Sech
    Csch
    Coth
    Asin
    Acos
    Atan
    Asec
    Acsc
    Acot
    Asinh
    Acosh
    Atanh
    Asech
    Acsch
    Acoth
    Versin
    Covers
    Haversin
    Hacovers
    Versinh
    Coversh
    Haversinh
    Hacoversh
    Sinc
    Tanc
    Sinhc
    Tanhc
    Arsh
    Arch
    Arth
    Sigmoid
    Logit
    Expm1
    Log1p
    Bifurcate
    Cardioid
    Convex
    Cayley
    Poisson
    Airfoil
    Airfoil2
    Bipole
    Dipole
    Gudermannian
    AGudermannian
    CpxF1
    CpxF2
    CpxF3
    CpxF4
    CpxF5
    CpxF6
    CpxF7
    CpxF8
    CpxF9
    CpxF10
    CpxF11
    CpxF12
    CpxF13
    CpxF14
    CpxF15
    CpxF16
    CpxF17
    CpxF18
    CpxF19
    CpxF20
    CpxF21
    CpxF22
    CpxF23
    CpxF24
    CpxF25
    CpxF26
    CpxF27
    CpxF28
    CpxF29
    CpxF30
    CpxF31
    CpxF32
    CpxF33
    CpxF34
    CpxF35
    CpxF36
    CpxF37
    CpxF38
    CpxF39
    CpxF40
    CpxF41
    CpxF42
    CpxF43
    CpxF44
    CpxF45
    CpxF46
    CpxF47
    CpxF48
    CpxF49
    CpxF50
    CpxF51
    CpxF52
    CpxF53
    CpxF54
    CpxF55
    CpxF56
    CpxF57
    CpxF58
    CpxF59
    CpxF60
    CpxF61
    CpxF62
    CpxF63
    CpxF64
    CpxF65
    CpxF66
    CpxF67
    CpxF68
    CpxF69
    CpxF70
    CpxF71
    CpxF72
    CpxF73
    CpxF74
    CpxF75
    CpxF76
    CpxF77
    CpxF78
    CpxF79
    CpxF80
    ZTrans1
    ZTrans2
    ZTrans3
    ZTrans4
    ZTrans5
    ZTrans6
    ZTrans7
    ZTrans8
    ZTrans9
    ZTrans10
    ZTrans11
    ZTrans12
    ZTrans13
    ZTrans14
    ZTrans15
    ZTrans16
    ZTrans17
    ZTrans18
    ZTrans19
    ZTrans20
    ZTrans21
    ZTrans22
    ZTrans23
    ZTrans24
    ZTrans25
    ZTrans26
    ZTrans27
    ZTrans28
    ZTrans29
    ZTrans30
    ZTrans31
    ZTrans32
    ZTrans33
    ZTrans34
    ZTrans35
    ZTrans36
    ZTrans37
    ZTrans38
    ZTrans39
    ZTrans40
    ZTrans41
    ZTrans42
    ZTrans43
    ZTrans44
    ZTrans45
    ZTrans46
    ZTrans47
    ZTrans48
    ZTrans49
    ZTrans50
  End Enum

  ''' <summary>
  ''' Name table built on the first TypeDescriptors call and reused afterwards; Nothing until then.
  ''' </summary>
  Private Shared am() As String
  
  ''' <summary>
  ''' Returns the cached array itself rather than a copy, so a caller that writes into it changes
  ''' what every later Lookup call matches against.
  ''' </summary>
  Public Shared Function TypeDescriptors() As String()
    If am Is Nothing Then
      ' Upper bound 211 gives 212 slots, one per enum member; slot i must hold the name of the
      ' member whose value is i, or Lookup returns the wrong member.
      Dim tmp(211) As String
      tmp(0) = "Ident"
      tmp(1) = "ReflectAboutXAxis"
      tmp(2) = "ReflectAboutYAxis"
      tmp(3) = "ReflectAboutPositiveDiagonal"
      tmp(4) = "ReflectAboutNegativeDiagonal"
      tmp(5) = "ReflectAboutUnitCircle"
      tmp(6) = "Rotate90"
      tmp(7) = "Rotate180"
      tmp(8) = "Rotate270"
      tmp(9) = "Pow2"
      tmp(10) = "Pow3"
      tmp(11) = "Pow4"
      tmp(12) = "Pow5"
      tmp(13) = "Pow6"
      tmp(14) = "Recip"
      tmp(15) = "Recip2"
      tmp(16) = "Recip3"
      tmp(17) = "Recip4"
      tmp(18) = "Recip5"
      tmp(19) = "Recip6"
      tmp(20) = "Sqrt"
      tmp(21) = "Root3"
      tmp(22) = "Root4"
      tmp(23) = "Root5"
      tmp(24) = "Root6"
      tmp(25) = "Exp"
      tmp(26) = "Log"
      tmp(27) = "Cis"
      tmp(28) = "Sin"
      tmp(29) = "Cos"
      tmp(30) = "Tan"
      tmp(31) = "Sec"
      tmp(32) = "Csc"
      tmp(33) = "Cot"
      tmp(34) = "Sinh"
      tmp(35) = "Cosh"
      tmp(36) = "Tanh"
      tmp(37) = "Sech"
      tmp(38) = "Csch"
      tmp(39) = "Coth"
      tmp(40) = "Asin"
      tmp(41) = "Acos"
      tmp(42) = "Atan"
      tmp(43) = "Asec"
      tmp(44) = "Acsc"
      tmp(45) = "Acot"
      tmp(46) = "Asinh"
      tmp(47) = "Acosh"
      tmp(48) = "Atanh"
      tmp(49) = "Asech"
      tmp(50) = "Acsch"
      tmp(51) = "Acoth"
      tmp(52) = "Versin"
      tmp(53) = "Covers"
      tmp(54) = "Haversin"
      tmp(55) = "Hacovers"
      tmp(56) = "Versinh"
      tmp(57) = "Coversh"
      tmp(58) = "Haversinh"
      tmp(59) = "Hacoversh"
      tmp(60) = "Sinc"
      tmp(61) = "Tanc"
      tmp(62) = "Sinhc"
      tmp(63) = "Tanhc"
      tmp(64) = "Arsh"
      tmp(65) = "Arch"
      tmp(66) = "Arth"
      tmp(67) = "Sigmoid"
      tmp(68) = "Logit"
      tmp(69) = "Expm1"
      tmp(70) = "Log1p"
      tmp(71) = "Bifurcate"
      tmp(72) = "Cardioid"
      tmp(73) = "Convex"
      tmp(74) = "Cayley"
      tmp(75) = "Poisson"
      tmp(76) = "Airfoil"
      tmp(77) = "Airfoil2"
      tmp(78) = "Bipole"
      tmp(79) = "Dipole"
      tmp(80) = "Gudermannian"
      tmp(81) = "AGudermannian"
      tmp(82) = "CpxF1"
      tmp(83) = "CpxF2"
      tmp(84) = "CpxF3"
      tmp(85) = "CpxF4"
      tmp(86) = "CpxF5"
      tmp(87) = "CpxF6"
      tmp(88) = "CpxF7"
      tmp(89) = "CpxF8"
      tmp(90) = "CpxF9"
      tmp(91) = "CpxF10"
      tmp(92) = "CpxF11"
      tmp(93) = "CpxF12"
      tmp(94) = "CpxF13"
      tmp(95) = "CpxF14"
      tmp(96) = "CpxF15"
      tmp(97) = "CpxF16"
      tmp(98) = "CpxF17"
      tmp(99) = "CpxF18"
      tmp(100) = "CpxF19"
      tmp(101) = "CpxF20"
      tmp(102) = "CpxF21"
      tmp(103) = "CpxF22"
      tmp(104) = "CpxF23"
      tmp(105) = "CpxF24"
      tmp(106) = "CpxF25"
      tmp(107) = "CpxF26"
      tmp(108) = "CpxF27"
      tmp(109) = "CpxF28"
      tmp(110) = "CpxF29"
      tmp(111) = "CpxF30"
      tmp(112) = "CpxF31"
      tmp(113) = "CpxF32"
      tmp(114) = "CpxF33"
      tmp(115) = "CpxF34"
      tmp(116) = "CpxF35"
      tmp(117) = "CpxF36"
      tmp(118) = "CpxF37"
      tmp(119) = "CpxF38"
      tmp(120) = "CpxF39"
      tmp(121) = "CpxF40"
      tmp(122) = "CpxF41"
      tmp(123) = "CpxF42"
      tmp(124) = "CpxF43"
      tmp(125) = "CpxF44"
      tmp(126) = "CpxF45"
      tmp(127) = "CpxF46"
      tmp(128) = "CpxF47"
      tmp(129) = "CpxF48"
      tmp(130) = "CpxF49"
      tmp(131) = "CpxF50"
      tmp(132) = "CpxF51"
      tmp(133) = "CpxF52"
      tmp(134) = "CpxF53"
      tmp(135) = "CpxF54"
      tmp(136) = "CpxF55"
      tmp(137) = "CpxF56"
      tmp(138) = "CpxF57"
      tmp(139) = "CpxF58"
      tmp(140) = "CpxF59"
      tmp(141) = "CpxF60"
      tmp(142) = "CpxF61"
      tmp(143) = "CpxF62"
      tmp(144) = "CpxF63"
      tmp(145) = "CpxF64"
      tmp(146) = "CpxF65"
      tmp(147) = "CpxF66"
      tmp(148) = "CpxF67"
      tmp(149) = "CpxF68"
      tmp(150) = "CpxF69"
      tmp(151) = "CpxF70"
      tmp(152) = "CpxF71"
      tmp(153) = "CpxF72"
      tmp(154) = "CpxF73"
      tmp(155) = "CpxF74"
      tmp(156) = "CpxF75"
      tmp(157) = "CpxF76"
      tmp(158) = "CpxF77"
      tmp(159) = "CpxF78"
      tmp(160) = "CpxF79"
      tmp(161) = "CpxF80"
      tmp(162) = "ZTrans1"
      tmp(163) = "ZTrans2"
      tmp(164) = "ZTrans3"
      tmp(165) = "ZTrans4"
      tmp(166) = "ZTrans5"
      tmp(167) = "ZTrans6"
      tmp(168) = "ZTrans7"
      tmp(169) = "ZTrans8"
      tmp(170) = "ZTrans9"
      tmp(171) = "ZTrans10"
      tmp(172) = "ZTrans11"
      tmp(173) = "ZTrans12"
      tmp(174) = "ZTrans13"
      tmp(175) = "ZTrans14"
      tmp(176) = "ZTrans15"
      tmp(177) = "ZTrans16"
      tmp(178) = "ZTrans17"
      tmp(179) = "ZTrans18"
      tmp(180) = "ZTrans19"
      tmp(181) = "ZTrans20"
      tmp(182) = "ZTrans21"
      tmp(183) = "ZTrans22"
      tmp(184) = "ZTrans23"
      tmp(185) = "ZTrans24"
      tmp(186) = "ZTrans25"
      tmp(187) = "ZTrans26"
      tmp(188) = "ZTrans27"
      tmp(189) = "ZTrans28"
      tmp(190) = "ZTrans29"
      tmp(191) = "ZTrans30"
      tmp(192) = "ZTrans31"
      tmp(193) = "ZTrans32"
      tmp(194) = "ZTrans33"
      tmp(195) = "ZTrans34"
      tmp(196) = "ZTrans35"
      tmp(197) = "ZTrans36"
      tmp(198) = "ZTrans37"
      tmp(199) = "ZTrans38"
      tmp(200) = "ZTrans39"
      tmp(201) = "ZTrans40"
      tmp(202) = "ZTrans41"
      tmp(203) = "ZTrans42"
      tmp(204) = "ZTrans43"
      tmp(205) = "ZTrans44"
      tmp(206) = "ZTrans45"
      tmp(207) = "ZTrans46"
      tmp(208) = "ZTrans47"
      tmp(209) = "ZTrans48"
      tmp(210) = "ZTrans49"
      tmp(211) = "ZTrans50"
      ' The table is filled in a local and stored to am only at the end, so am is either Nothing
      ' or a complete table. Two first calls racing may each build a table, and the last
      ' assignment wins with identical contents.
      am = tmp
    End If
    Return am
  End Function

  ''' <summary>
  ''' Linear scan over all 212 names. The first index for which StringMatch succeeds is cast
  ''' straight back to the enum, which is valid only because index and enum value coincide.
  ''' </summary>
  Public Shared Function Lookup(ByVal name As String) As ComplexFunction.Type
    ' Calling TypeDescriptors here builds the table on first use, so Lookup needs no separate
    ' setup call.
    Dim descriptors As String() = ComplexFunction.TypeDescriptors
    For i As Integer = 0 To descriptors.Length - 1
      ' The comparison rule is whatever StringMatch applies; a name that matches more than one
      ' entry resolves to the lowest index.
      If StringMatch(name, descriptors(i)) Then
        Return CType(i, ComplexFunction.Type)
      End If
    Next i
    ' A name that matches nothing yields Ident, so Apply then leaves the value unchanged instead
    ' of raising an error.
    Return ComplexFunction.Type.Ident
  End Function

  ''' <summary>
  ''' Overwrites z in place with f(z); a, b, c and d are scratch values reused by several cases. An
  ''' integer outside the enum's range matches no Case and leaves z unchanged.
  ''' </summary>
  Public Shared Sub Apply(ByVal f As ComplexFunction.Type, ByRef z As ComplexNumber)
    Dim a As Double, b As Double, c As ComplexNumber, d As ComplexNumber
    Select Case f
    ' Empty case: z is returned exactly as passed.
    Case ComplexFunction.Type.Ident
    Case ComplexFunction.Type.ReflectAboutXAxis
      ' a + bi  --->  a  - bi
      z.I = -z.I
    Case ComplexFunction.Type.ReflectAboutYAxis
      ' a + bi  --->  -a  + bi
      z.R = -z.R
    Case ComplexFunction.Type.ReflectAboutPositiveDiagonal
      ' a + bi  --->   b + ai
      a = z.R
      z.R = z.I
      z.I = a
    ' a stores the negated real part before z.R is overwritten; for example, 1+2i becomes -2-i.
    Case ComplexFunction.Type.ReflectAboutNegativeDiagonal
      ' a + bi  --->   -b - ai     
      a = -z.R
      z.R = -z.I
      z.I = a
    ' Inversion in the unit circle: the result is z divided by its squared modulus. For z = 2+2i,
    ' a = 8 and z becomes 0.25+0.25i. The origin has no image and maps to
    ' ComplexConstants.ComplexInfinity.
    Case ComplexFunction.Type.ReflectAboutUnitCircle
      ' a + bi  --->   ( a + bi ) / ( a^2 + b^2 ) 
      c = z
      c.I = -c.I
      ' A purely real value skips the modulus sum and inverts the real part directly, so z = -4
      ' gives -0.25.
      If c.I = 0 Then
        If c.R = 0 Then
          z = ComplexConstants.ComplexInfinity
        Else
          z.R = 1 / c.R
          z.I = 0
        End If
      Else
        a = c.R * c.R + c.I * c.I
        z.R = c.R / a
        z.I = -c.I / a
      End If
    ' Same as multiplying by i: 1+2i becomes -2+i.
    Case ComplexFunction.Type.Rotate90
      ' a + bi  --->  bi + a  --->  -b + ai
      a = z.R
      z.R = -z.I
      z.I = a
    Case ComplexFunction.Type.Rotate180
      ' a + bi  --->  a + bi  --->  -a - bi
      z.R = -z.R
      z.I = -z.I
    ' Same as multiplying by -i, which undoes Rotate90: -2+i returns to 1+2i.
    Case ComplexFunction.Type.Rotate270
      ' a + bi  --->  b - ai
      a = -z.R
      z.R = z.I
      z.I = a
    ' Positive and negative integer powers go through ComplexNumber.Power, while Recip uses the
    ' dedicated reciprocal routine rather than Power(z, -1).
    Case ComplexFunction.Type.Pow2
      z = ComplexNumber.Power(z, 2)
    Case ComplexFunction.Type.Pow3
      z = ComplexNumber.Power(z, 3)
    Case ComplexFunction.Type.Pow4
      z = ComplexNumber.Power(z, 4)
    Case ComplexFunction.Type.Pow5
      z = ComplexNumber.Power(z, 5)
    Case ComplexFunction.Type.Pow6
      z = ComplexNumber.Power(z, 6)
    Case ComplexFunction.Type.Recip
      z = ComplexNumber.Recip(z)
    Case ComplexFunction.Type.Recip2
      z = ComplexNumber.Power(z, -2)
    Case ComplexFunction.Type.Recip3
      z = ComplexNumber.Power(z, -3)
    Case ComplexFunction.Type.Recip4
      z = ComplexNumber.Power(z, -4)
    Case ComplexFunction.Type.Recip5
      z = ComplexNumber.Power(z, -5)
    Case ComplexFunction.Type.Recip6
      z = ComplexNumber.Power(z, -6)
    Case ComplexFunction.Type.Sqrt
      z = ComplexNumber.Sqrt(z)
    ' Every root passes 0 as the third argument to ComplexNumber.Root, while Sqrt uses its own
    ' routine.
    Case ComplexFunction.Type.Root3
      z = ComplexNumber.Root(z, 3, 0)
    Case ComplexFunction.Type.Root4
      z = ComplexNumber.Root(z, 4, 0)
    Case ComplexFunction.Type.Root5
      z = ComplexNumber.Root(z, 5, 0)
    Case ComplexFunction.Type.Root6
      z = ComplexNumber.Root(z, 6, 0)
    Case ComplexFunction.Type.Exp
      z = ComplexNumber.Exp(z)
    Case ComplexFunction.Type.Log
      z = ComplexNumber.Log(z)
    Case ComplexFunction.Type.Cis
      z = ComplexNumber.Cis(z)
    Case ComplexFunction.Type.Sin
      z = ComplexNumber.Sin(z)
    Case ComplexFunction.Type.Cos
      z = ComplexNumber.Cos(z)
    Case ComplexFunction.Type.Tan
      z = ComplexNumber.Tan(z)
    ' Secant, cosecant and cotangent are built here as reciprocals of cos, sin and tan. The CpxF
    ' cases further down call ComplexNumber.Sec, Csc and Cot directly instead.
    Case ComplexFunction.Type.Sec
      z = ComplexNumber.Recip(ComplexNumber.Cos(z))
    Case ComplexFunction.Type.Csc
      z = ComplexNumber.Recip(ComplexNumber.Sin(z))
    Case ComplexFunction.Type.Cot
      z = ComplexNumber.Recip(ComplexNumber.Tan(z))
    Case ComplexFunction.Type.Sinh
      z = ComplexNumber.Sinh(z)
    Case ComplexFunction.Type.Cosh
      z = ComplexNumber.Cosh(z)
    Case ComplexFunction.Type.Tanh
      z = ComplexNumber.Tanh(z)
    Case ComplexFunction.Type.Sech
      z = ComplexNumber.Recip(ComplexNumber.Cosh(z))
    Case ComplexFunction.Type.Csch
      z = ComplexNumber.Recip(ComplexNumber.Sinh(z))
    Case ComplexFunction.Type.Coth
      z = ComplexNumber.Recip(ComplexNumber.Tanh(z))
    Case ComplexFunction.Type.Asin
      z = ComplexNumber.Asin(z)
    Case ComplexFunction.Type.Acos
      z = ComplexNumber.Acos(z)
    Case ComplexFunction.Type.Atan
      z = ComplexNumber.Atan(z)
    ' The inverse reciprocal functions use asec(z) = acos(1/z) and its siblings, so their value at
    ' z = 0 depends on what ComplexNumber.Recip returns for zero.
    Case ComplexFunction.Type.Asec
      z = ComplexNumber.Acos(ComplexNumber.Recip(z))
    Case ComplexFunction.Type.Acsc
      z = ComplexNumber.Asin(ComplexNumber.Recip(z))
    Case ComplexFunction.Type.Acot
      z = ComplexNumber.Atan(ComplexNumber.Recip(z))
    Case ComplexFunction.Type.Asinh
      z = ComplexNumber.Asinh(z)
    Case ComplexFunction.Type.Acosh
      z = ComplexNumber.Acosh(z)
    Case ComplexFunction.Type.Atanh
      z = ComplexNumber.Atanh(z)
    Case ComplexFunction.Type.Asech
      z = ComplexNumber.Acosh(ComplexNumber.Recip(z))
    Case ComplexFunction.Type.Acsch
      z = ComplexNumber.Asinh(ComplexNumber.Recip(z))
    Case ComplexFunction.Type.Acoth
      z = ComplexNumber.Atanh(ComplexNumber.Recip(z))
    ' From here through AGudermannian, each member delegates to the ComplexNumber method of the
    ' same name with no extra handling.
    Case ComplexFunction.Type.Versin
      z = ComplexNumber.Versin(z)
    Case ComplexFunction.Type.Covers
      z = ComplexNumber.Covers(z)
    Case ComplexFunction.Type.Haversin
      z = ComplexNumber.Haversin(z)
    Case ComplexFunction.Type.Hacovers
      z = ComplexNumber.Hacovers(z)
    Case ComplexFunction.Type.Versinh
      z = ComplexNumber.Versinh(z)
    Case ComplexFunction.Type.Coversh
      z = ComplexNumber.Coversh(z)
    Case ComplexFunction.Type.Haversinh
      z = ComplexNumber.Haversinh(z)
    Case ComplexFunction.Type.Hacoversh
      z = ComplexNumber.Hacoversh(z)
    Case ComplexFunction.Type.Sinc
      z = ComplexNumber.Sinc(z)
    Case ComplexFunction.Type.Tanc
      z = ComplexNumber.Tanc(z)
    Case ComplexFunction.Type.Sinhc
      z = ComplexNumber.Sinhc(z)
    Case ComplexFunction.Type.Tanhc
      z = ComplexNumber.Tanhc(z)
    Case ComplexFunction.Type.Arsh
      z = ComplexNumber.Arsh(z)
    Case ComplexFunction.Type.Arch
      z = ComplexNumber.Arch(z)
    Case ComplexFunction.Type.Arth
      z = ComplexNumber.Arth(z)
    Case ComplexFunction.Type.Sigmoid
      z = ComplexNumber.Sigmoid(z)
    Case ComplexFunction.Type.Logit
      z = ComplexNumber.Logit(z)
    Case ComplexFunction.Type.Expm1
      z = ComplexNumber.Expm1(z)
    Case ComplexFunction.Type.Log1p
      z = ComplexNumber.Log1p(z)
    Case ComplexFunction.Type.Bifurcate
      z = ComplexNumber.Bifurcate(z)
    Case ComplexFunction.Type.Cardioid
      z = ComplexNumber.Cardioid(z)
    Case ComplexFunction.Type.Convex
      z = ComplexNumber.Convex(z)
    Case ComplexFunction.Type.Cayley
      z = ComplexNumber.Cayley(z)
    Case ComplexFunction.Type.Poisson
      z = ComplexNumber.Poisson(z)
    Case ComplexFunction.Type.Airfoil
      z = ComplexNumber.Airfoil(z)
    Case ComplexFunction.Type.Airfoil2
      z = ComplexNumber.Airfoil2(z)
    Case ComplexFunction.Type.Bipole
      z = ComplexNumber.Bipole(z)
    Case ComplexFunction.Type.Dipole
      z = ComplexNumber.Dipole(z)
    Case ComplexFunction.Type.Gudermannian
      z = ComplexNumber.Gudermannian(z)
    Case ComplexFunction.Type.AGudermannian
      z = ComplexNumber.AGudermannian(z)
    ' CpxF1 to CpxF4 multiply a base by a factor built from y, the imaginary part of z. The base
    ' is z for 1 and 3 and z squared for 2 and 4. The factor is i raised to y for 1 and 2, and
    ' e^(iy) for 3 and 4.
    Case ComplexFunction.Type.CpxF1 To ComplexFunction.Type.CpxF4
      Select Case f
      Case ComplexFunction.Type.CpxF1, ComplexFunction.Type.CpxF3
        c = z
      Case ComplexFunction.Type.CpxF2, ComplexFunction.Type.CpxF4
        ' Real part of z squared, computed as (x+y)(x-y); with 2xy below, this is the squaring
        ' pattern used throughout Apply. For z = 1+2i it gives c = (3)(-1) = -3 and c.I = 4, so c
        ' = -3+4i.
        c.R = (z.R + z.I) * (z.R - z.I)
        c.I = 2 * z.R * z.I
      End Select
      Select Case f
      Case ComplexFunction.Type.CpxF1, ComplexFunction.Type.CpxF2
        ' ComplexNumber.Power receives the real exponent y directly, with i as the base.
        d = ComplexNumber.Power(ComplexConstants.ComplexI, z.I)
      Case ComplexFunction.Type.CpxF3, ComplexFunction.Type.CpxF4
        ' Builds the purely imaginary value iy so that Exp yields cos y + i sin y.
        d.R = 0
        d.I = z.I
        d = ComplexNumber.Exp(d)
      End Select
      ' Complex product c times d; these two lines read only c and d to form the result.
      z.R = c.R * d.R - c.I * d.I
      z.I = c.R * d.I + c.I * d.R
    ' CpxF5 to CpxF28 compute g(c) divided by d. Here c is z, z-π/4, z squared, or z squared minus
    ' π/4; g is one of eight trig or hyperbolic functions; and d is z or z squared. The quotient
    ' is then conjugated, reflected or shifted depending on the member.
    Case ComplexFunction.Type.CpxF5 To ComplexFunction.Type.CpxF28
      Select Case f
      Case ComplexFunction.Type.CpxF5 To ComplexFunction.Type.CpxF12 ' Co-function / Power
        c = z
      Case ComplexFunction.Type.CpxF13 To ComplexFunction.Type.CpxF16  ' Cos(z-Pi/4) / Power
        c.R = z.R - 0.7853981633974483
        c.I = z.I
      Case ComplexFunction.Type.CpxF17 To ComplexFunction.Type.CpxF24  ' Co-function(z^2) / Power
        c.R = (z.R + z.I) * (z.R - z.I)
        c.I = 2 * z.R * z.I
      Case ComplexFunction.Type.CpxF25 To ComplexFunction.Type.CpxF28  ' Cos(z^2-Pi/4) / Power
        c.R = (z.R + z.I) * (z.R - z.I) - 0.7853981633974483
        c.I = 2 * z.R * z.I
      End Select
      Select Case f
      ' Functions are assigned by position. In 5–12 and 17–24 the order is Cos, Cosh, Sin, Sinh,
      ' Tan, Tanh, Sec, Sech. In 13–16 and 25–28 only Cos, Sin, Cosh and Sinh are used, in that
      ' order.
      Case ComplexFunction.Type.CpxF5, ComplexFunction.Type.CpxF13, ComplexFunction.Type.CpxF17, ComplexFunction.Type.CpxF25
        c = ComplexNumber.Cos(c)
      Case ComplexFunction.Type.CpxF6, ComplexFunction.Type.CpxF15, ComplexFunction.Type.CpxF18, ComplexFunction.Type.CpxF27
        c = ComplexNumber.Cosh(c)
      Case ComplexFunction.Type.CpxF7, ComplexFunction.Type.CpxF14, ComplexFunction.Type.CpxF19, ComplexFunction.Type.CpxF26
        c = ComplexNumber.Sin(c)
      Case ComplexFunction.Type.CpxF8, ComplexFunction.Type.CpxF16, ComplexFunction.Type.CpxF20, ComplexFunction.Type.CpxF28
        c = ComplexNumber.Sinh(c)
      Case ComplexFunction.Type.CpxF9, ComplexFunction.Type.CpxF21
        c = ComplexNumber.Tan(c)
      Case ComplexFunction.Type.CpxF10, ComplexFunction.Type.CpxF22
        c = ComplexNumber.Tanh(c)
      Case ComplexFunction.Type.CpxF11, ComplexFunction.Type.CpxF23
        c = ComplexNumber.Sec(c)
      Case ComplexFunction.Type.CpxF12, ComplexFunction.Type.CpxF24
        c = ComplexNumber.Sech(c)
      End Select
      ' Only CpxF7 to CpxF10 divide by z squared; every other member in this block divides by z
      ' itself.
      Select Case f
      Case ComplexFunction.Type.CpxF5, ComplexFunction.Type.CpxF6, ComplexFunction.Type.CpxF11, ComplexFunction.Type.CpxF12, _
           ComplexFunction.Type.CpxF13, ComplexFunction.Type.CpxF14, ComplexFunction.Type.CpxF15, ComplexFunction.Type.CpxF16, _
           ComplexFunction.Type.CpxF17, ComplexFunction.Type.CpxF18, ComplexFunction.Type.CpxF19, ComplexFunction.Type.CpxF20, _
           ComplexFunction.Type.CpxF21, ComplexFunction.Type.CpxF22, ComplexFunction.Type.CpxF23, ComplexFunction.Type.CpxF24, _
           ComplexFunction.Type.CpxF25, ComplexFunction.Type.CpxF26, ComplexFunction.Type.CpxF27, ComplexFunction.Type.CpxF28
        d = z ' exponent of power
      Case ComplexFunction.Type.CpxF7, ComplexFunction.Type.CpxF8, ComplexFunction.Type.CpxF9, ComplexFunction.Type.CpxF10
        d.R = (z.R + z.I) * (z.R - z.I)
        d.I = 2 * z.R * z.I
      End Select
      ' Complex division z = c / d. A divisor of exactly 0+0i yields ComplexInfinity, and a purely
      ' real or purely imaginary divisor is handled part by part. Otherwise Smith's method divides
      ' by the larger divisor part, so no squared magnitude is formed and large or tiny parts do
      ' not overflow or underflow.
      If d.I = 0 Then
        If d.R = 0 Then
          z = ComplexConstants.ComplexInfinity
        Else
          z.R = c.R / d.R
          ' Sets the imaginary part to a plain 0 rather than dividing, so a zero numerator never
          ' becomes a negative zero when d.R is negative.
          If c.I = 0 Then
            z.I = 0
          Else
            z.I = c.I / d.R
          End If
        End If
      ElseIf d.R = 0 Then
        ' The divisor is iy, so (p+qi)/(iy) = q/y - (p/y)i. For c = 2+4i and d = 2i this gives
        ' 2-i.
        z.R = c.I / d.I
        z.I = -c.R / d.I
      Else
        a = d.R : b = d.I
        If a < 0 Then a = -a
        If b < 0 Then b = -b
        ' Worked case c = 1, d = 1+2i: since |1| < |2|, a = 0.5 and b = 2 + 0.5·1 = 2.5, giving
        ' 0.2-0.4i, which is 1/(1+2i).
        If a < b Then
          a = d.R / d.I
          b = d.I + a * d.R
          z.R = (c.R * a + c.I) / b
          z.I = (c.I * a - c.R) / b
        Else
          ' Mirror branch, taken when the real part is at least as large as the imaginary part:
          ' the ratio is d.I/d.R and the scaled denominator is d.R + a·d.I.
          a = d.I / d.R
          b = d.R + a * d.I
          z.R = (c.R + c.I * a) / b
          z.I = (c.I - c.R * a) / b
        End If
      End If
      ' Final adjustment per member. CpxF13 subtracts π/4 and conjugates, CpxF15 adds π/4 and
      ' conjugates, and CpxF14 and CpxF16 replace x with π/4 - x. CpxF26 and CpxF28 reflect the
      ' real part, and the large group conjugates.
      Select Case f
      ' An empty case keeps these four members out of the conjugating group below, so their
      ' quotient is returned as computed.
      Case ComplexFunction.Type.CpxF19, ComplexFunction.Type.CpxF20, ComplexFunction.Type.CpxF21, ComplexFunction.Type.CpxF22
      Case ComplexFunction.Type.CpxF5, ComplexFunction.Type.CpxF6, ComplexFunction.Type.CpxF7, ComplexFunction.Type.CpxF8, _
           ComplexFunction.Type.CpxF9, ComplexFunction.Type.CpxF10, ComplexFunction.Type.CpxF11, ComplexFunction.Type.CpxF12, _
           ComplexFunction.Type.CpxF17, ComplexFunction.Type.CpxF18, ComplexFunction.Type.CpxF23, ComplexFunction.Type.CpxF24, _
           ComplexFunction.Type.CpxF25, ComplexFunction.Type.CpxF27
        z.I = -z.I
      Case ComplexFunction.Type.CpxF26, ComplexFunction.Type.CpxF28
        z.R = -z.R
      Case ComplexFunction.Type.CpxF13
        z.R = z.R - 0.7853981633974483
        z.I = -z.I
      Case ComplexFunction.Type.CpxF14, ComplexFunction.Type.CpxF16
        z.R = 0.7853981633974483 - z.R
      Case ComplexFunction.Type.CpxF15
        z.R = z.R + 0.7853981633974483
        z.I = -z.I
      End Select
    ' CpxF29 to CpxF40 multiply g(z squared) by z. Here g runs in member order through Cos, Cosh,
    ' Sin, Sinh, Tan, Tanh, Sec, Sech, Csc, Csch, Cot and Coth, and a sign change follows.
    Case ComplexFunction.Type.CpxF29 To ComplexFunction.Type.CpxF40
      c.R = (z.R + z.I) * (z.R - z.I)
      c.I = 2 * z.R * z.I
      Select Case f
      Case ComplexFunction.Type.CpxF29
        c = ComplexNumber.Cos(c)
      Case ComplexFunction.Type.CpxF30
        c = ComplexNumber.Cosh(c)
      Case ComplexFunction.Type.CpxF31
        c = ComplexNumber.Sin(c)
      Case ComplexFunction.Type.CpxF32
        c = ComplexNumber.Sinh(c)
      Case ComplexFunction.Type.CpxF33
        c = ComplexNumber.Tan(c)
      Case ComplexFunction.Type.CpxF34
        c = ComplexNumber.Tanh(c)
      Case ComplexFunction.Type.CpxF35
        c = ComplexNumber.Sec(c)
      Case ComplexFunction.Type.CpxF36
        c = ComplexNumber.Sech(c)
      Case ComplexFunction.Type.CpxF37
        c = ComplexNumber.Csc(c)
      Case ComplexFunction.Type.CpxF38
        c = ComplexNumber.Csch(c)
      Case ComplexFunction.Type.CpxF39
        c = ComplexNumber.Cot(c)
      Case ComplexFunction.Type.CpxF40
        c = ComplexNumber.Coth(c)
      End Select
      d = z
      ' Complex product of g(z squared) and z. For z = i and CpxF29, z squared is -1 and cos(-1) ≈
      ' 0.5403, so the result is about 0.5403i.
      z.R = c.R * d.R - c.I * d.I
      z.I = c.R * d.I + c.I * d.R
      ' CpxF31 negates both parts; CpxF32 and CpxF33 reflect the real part; CpxF37 to CpxF40
      ' conjugate; all other members keep the product.
      Select Case f
      Case ComplexFunction.Type.CpxF29, ComplexFunction.Type.CpxF30
      Case ComplexFunction.Type.CpxF31
        z.R = -z.R
        z.I = -z.I
      Case ComplexFunction.Type.CpxF32, ComplexFunction.Type.CpxF33
        z.R = -z.R
      Case ComplexFunction.Type.CpxF34, ComplexFunction.Type.CpxF35, ComplexFunction.Type.CpxF36
      Case ComplexFunction.Type.CpxF37, ComplexFunction.Type.CpxF38, ComplexFunction.Type.CpxF39, ComplexFunction.Type.CpxF40
        z.I = -z.I
      End Select
    ' CpxF41 to CpxF64 compose two maps. First comes Bipole, Airfoil or Airfoil2, chosen by block
    ' of eight. Then comes Sin, Sinh, Tan, Tanh, Csc, Csch, Cot or Coth, chosen by position within
    ' the block, and a sign change follows.
    Case ComplexFunction.Type.CpxF41 To ComplexFunction.Type.CpxF64
      Select Case f
      Case ComplexFunction.Type.CpxF41 To ComplexFunction.Type.CpxF48
        z = ComplexNumber.Bipole(z)
      Case ComplexFunction.Type.CpxF49 To ComplexFunction.Type.CpxF56
        z = ComplexNumber.Airfoil(z)
      Case ComplexFunction.Type.CpxF57 To ComplexFunction.Type.CpxF64
        z = ComplexNumber.Airfoil2(z)
      End Select
      Select Case f
      Case ComplexFunction.Type.CpxF41, ComplexFunction.Type.CpxF49, ComplexFunction.Type.CpxF57
        z = ComplexNumber.Sin(z)
      Case ComplexFunction.Type.CpxF42, ComplexFunction.Type.CpxF50, ComplexFunction.Type.CpxF58
        z = ComplexNumber.Sinh(z)
      Case ComplexFunction.Type.CpxF43, ComplexFunction.Type.CpxF51, ComplexFunction.Type.CpxF59
        z = ComplexNumber.Tan(z)
      Case ComplexFunction.Type.CpxF44, ComplexFunction.Type.CpxF52, ComplexFunction.Type.CpxF60
        z = ComplexNumber.Tanh(z)
      Case ComplexFunction.Type.CpxF45, ComplexFunction.Type.CpxF53, ComplexFunction.Type.CpxF61
        z = ComplexNumber.Csc(z)
      Case ComplexFunction.Type.CpxF46, ComplexFunction.Type.CpxF54, ComplexFunction.Type.CpxF62
        z = ComplexNumber.Csch(z)
      Case ComplexFunction.Type.CpxF47, ComplexFunction.Type.CpxF55, ComplexFunction.Type.CpxF63
        z = ComplexNumber.Cot(z)
      Case ComplexFunction.Type.CpxF48, ComplexFunction.Type.CpxF56, ComplexFunction.Type.CpxF64
        z = ComplexNumber.Coth(z)
      End Select
      ' CpxF41–44 and CpxF61–64 negate, CpxF45–48 and CpxF57–60 reflect the real part, CpxF49–52
      ' conjugate, and CpxF53–56 keep the value.
      Select Case f
      Case ComplexFunction.Type.CpxF41, ComplexFunction.Type.CpxF42, ComplexFunction.Type.CpxF43, ComplexFunction.Type.CpxF44, ComplexFunction.Type.CpxF61, ComplexFunction.Type.CpxF62, ComplexFunction.Type.CpxF63, ComplexFunction.Type.CpxF64
        z.R = -z.R
        z.I = -z.I
      Case ComplexFunction.Type.CpxF45, ComplexFunction.Type.CpxF46, ComplexFunction.Type.CpxF47, ComplexFunction.Type.CpxF48, ComplexFunction.Type.CpxF57, ComplexFunction.Type.CpxF58, ComplexFunction.Type.CpxF59, ComplexFunction.Type.CpxF60
        z.R = -z.R
      Case ComplexFunction.Type.CpxF49, ComplexFunction.Type.CpxF50, ComplexFunction.Type.CpxF51, ComplexFunction.Type.CpxF52
        z.I = -z.I
      Case ComplexFunction.Type.CpxF53, ComplexFunction.Type.CpxF54, ComplexFunction.Type.CpxF55, ComplexFunction.Type.CpxF56
      End Select
    ' CpxF65 to CpxF76 reverse the order used above. Sin, Sinh, Tan or Tanh is applied first, by
    ' position in a block of four. Then Bipole, Airfoil or Airfoil2 is applied by block, each with
    ' its own fixed sign change.
    Case ComplexFunction.Type.CpxF65 To ComplexFunction.Type.CpxF76
      Select Case f
      Case ComplexFunction.Type.CpxF65, ComplexFunction.Type.CpxF69, ComplexFunction.Type.CpxF73
        z = ComplexNumber.Sin(z)
      Case ComplexFunction.Type.CpxF66, ComplexFunction.Type.CpxF70, ComplexFunction.Type.CpxF74
        z = ComplexNumber.Sinh(z)
      Case ComplexFunction.Type.CpxF67, ComplexFunction.Type.CpxF71, ComplexFunction.Type.CpxF75
        z = ComplexNumber.Tan(z)
      Case ComplexFunction.Type.CpxF68, ComplexFunction.Type.CpxF72, ComplexFunction.Type.CpxF76
        z = ComplexNumber.Tanh(z)
      End Select
      Select Case f
      Case ComplexFunction.Type.CpxF65, ComplexFunction.Type.CpxF66, ComplexFunction.Type.CpxF67, ComplexFunction.Type.CpxF68
        z = ComplexNumber.Bipole(z)
        z.R = -z.R
        z.I = -z.I
      Case ComplexFunction.Type.CpxF69, ComplexFunction.Type.CpxF70, ComplexFunction.Type.CpxF71, ComplexFunction.Type.CpxF72
        z = ComplexNumber.Airfoil(z)
        z.I = -z.I
      Case ComplexFunction.Type.CpxF73, ComplexFunction.Type.CpxF74, ComplexFunction.Type.CpxF75, ComplexFunction.Type.CpxF76
        z = ComplexNumber.Airfoil2(z)
        z.R = -z.R
      End Select
    ' CpxF77 to CpxF80 divide e^z by tan z, cot z, sin z + cos z, or sin z - cos z. They use the
    ' same division steps as the CpxF5 block, then conjugate for CpxF77 and CpxF80.
    Case ComplexFunction.Type.CpxF77 To ComplexFunction.Type.CpxF80
      c = ComplexNumber.Exp(z)
      Select Case f
      Case ComplexFunction.Type.CpxF77
        d = ComplexNumber.Tan(z)
      Case ComplexFunction.Type.CpxF78
        d = ComplexNumber.Cot(z)
      Case ComplexFunction.Type.CpxF79
        d = ComplexNumber.Sin(z)
        ' The With block evaluates Cos once and adds its parts to the sine already held in d.
        With ComplexNumber.Cos(z)
          d.R = d.R + .R
          d.I = d.I + .I
        End With
      Case ComplexFunction.Type.CpxF80
        d = ComplexNumber.Sin(z)
        With ComplexNumber.Cos(z)
          d.R = d.R - .R
          d.I = d.I - .I
        End With
      End Select
      ' Same zero and single-part divisor cases as the earlier division; a divisor of exactly 0+0i
      ' gives ComplexInfinity.
      If d.I = 0 Then
        If d.R = 0 Then
          z = ComplexConstants.ComplexInfinity
        Else
          z.R = c.R / d.R
          If c.I = 0 Then
            z.I = 0
          Else
            z.I = c.I / d.R
          End If
        End If
      ElseIf d.R = 0 Then
        z.R = c.I / d.I
        z.I = -c.R / d.I
      Else
        a = d.R : b = d.I
        If a < 0 Then
          a = -a
        End If
        If b < 0 Then
          b = -b
        End If
        If a < b Then
          a = d.R / d.I
          b = d.I + a * d.R
          z.R = (c.R * a + c.I) / b
          z.I = (c.I * a - c.R) / b
        Else
          a = d.I / d.R
          b = d.R + a * d.I
          z.R = (c.R + c.I * a) / b
          z.I = (c.I - c.R * a) / b
        End If
      End If
      Select Case f
      Case ComplexFunction.Type.CpxF77, ComplexFunction.Type.CpxF80
        z.I = -z.I
      Case ComplexFunction.Type.CpxF78, ComplexFunction.Type.CpxF79
      End Select
    ' These ZTrans members are single quotients c/d. Members 1 to 11 are linear fractional maps
    ' built from 1, z, 1+z, 1-z and z-1. Members 30 to 33 put z squared in either the numerator or
    ' the denominator, with 1+z or 1-z in the other place.
    Case ComplexFunction.Type.ZTrans1 To ComplexFunction.Type.ZTrans11, ComplexFunction.Type.ZTrans30 To ComplexFunction.Type.ZTrans33
      Select Case f
      Case ComplexFunction.Type.ZTrans1
        c.R = 1 : c.I = 0 : d = z
      Case ComplexFunction.Type.ZTrans2
        c.R = 1 : c.I = 0 : d.R = 1 + z.R : d.I = z.I
      Case ComplexFunction.Type.ZTrans3
        c.R = 1 : c.I = 0 : d.R = 1 - z.R : d.I = -z.I
      Case ComplexFunction.Type.ZTrans4
        c = z : d.R = 1 + z.R : d.I = z.I
      Case ComplexFunction.Type.ZTrans5
        c = z : d.R = 1 - z.R : d.I = -z.I
      Case ComplexFunction.Type.ZTrans6
        c.R = 1 + z.R : c.I = z.I : d = z
      Case ComplexFunction.Type.ZTrans7
        c.R = 1 - z.R : c.I = -z.I : d = z
      Case ComplexFunction.Type.ZTrans8
        ' At z = 3, ZTrans8 gives c = 4 and d = 2, so the real-divisor branch returns 2. At z = 1
        ' the divisor is 0 and the result is ComplexInfinity.
        c.R = z.R + 1 : c.I = z.I : d.R = z.R - 1 : d.I = z.I
      Case ComplexFunction.Type.ZTrans9
        c.R = z.R + 1 : c.I = z.I : d.R = 1 - z.R : d.I = -z.I
      Case ComplexFunction.Type.ZTrans10
        c.R = z.R - 1 : c.I = z.I : d.R = z.R + 1 : d.I = z.I
      Case ComplexFunction.Type.ZTrans11
        c.R = 1 - z.R : c.I = -z.I : d.R = z.R + 1 : d.I = z.I
      Case ComplexFunction.Type.ZTrans30
        ' ZTrans30 is z squared over 1+z, and ZTrans31 below is z squared over 1-z.
        c.R = (z.R + z.I) * (z.R - z.I)
        c.I = 2 * z.R * z.I
        d.R = 1 + z.R : d.I = z.I
      Case ComplexFunction.Type.ZTrans31
        c.R = (z.R + z.I) * (z.R - z.I)
        c.I = 2 * z.R * z.I
        d.R = 1 - z.R : d.I = -z.I
      Case ComplexFunction.Type.ZTrans32
        c.R = 1 + z.R : c.I = z.I
        d.R = (z.R + z.I) * (z.R - z.I)
        d.I = 2 * z.R * z.I
      Case ComplexFunction.Type.ZTrans33
        c.R = 1 - z.R : c.I = -z.I
        d.R = (z.R + z.I) * (z.R - z.I)
        d.I = 2 * z.R * z.I
      End Select
      ' Same division steps as in the CpxF blocks.
      If d.I = 0 Then
        If d.R = 0 Then
          z = ComplexConstants.ComplexInfinity
        Else
          z.R = c.R / d.R
          If c.I = 0 Then
            z.I = 0
          Else
            z.I = c.I / d.R
          End If
        End If
      ElseIf d.R = 0 Then
        z.R = c.I / d.I
        z.I = -c.R / d.I
      Else
        a = d.R : b = d.I
        If a < 0 Then
          a = -a
        End If
        If b < 0 Then
          b = -b
        End If
        If a < b Then
          a = d.R / d.I
          b = d.I + a * d.R
          z.R = (c.R * a + c.I) / b
          z.I = (c.I * a - c.R) / b
        Else
          a = d.I / d.R
          b = d.R + a * d.I
          z.R = (c.R + c.I * a) / b
          z.I = (c.I - c.R * a) / b
        End If
      End If
    ' These members add a reciprocal term to z or z squared, or subtract it. The term is 1/c, with
    ' c = z, 1+z or 1-z, and it is multiplied by z for 18–21 and 40–43. Members 34–43 replace the
    ' leading z with z squared, while the term is still formed from the original z.
    Case ComplexFunction.Type.ZTrans12 To ComplexFunction.Type.ZTrans21, _
         ComplexFunction.Type.ZTrans34 To ComplexFunction.Type.ZTrans43
      Select Case f
      Case ComplexFunction.Type.ZTrans12, ComplexFunction.Type.ZTrans13, ComplexFunction.Type.ZTrans34, ComplexFunction.Type.ZTrans35 ' z
        c = z
      Case ComplexFunction.Type.ZTrans14, ComplexFunction.Type.ZTrans15, _
           ComplexFunction.Type.ZTrans18, ComplexFunction.Type.ZTrans19, _
           ComplexFunction.Type.ZTrans36, ComplexFunction.Type.ZTrans37, _
           ComplexFunction.Type.ZTrans40, ComplexFunction.Type.ZTrans41
        c.R = 1 + z.R : c.I = z.I
      Case ComplexFunction.Type.ZTrans16, ComplexFunction.Type.ZTrans17, _
           ComplexFunction.Type.ZTrans20, ComplexFunction.Type.ZTrans21, _
           ComplexFunction.Type.ZTrans38, ComplexFunction.Type.ZTrans39, _
           ComplexFunction.Type.ZTrans42, ComplexFunction.Type.ZTrans43
        c.R = 1 - z.R : c.I = -z.I
      End Select
      ' d = 1/c is computed as conj(c) divided by the squared modulus of c. A purely real c is
      ' inverted directly, and c = 0 becomes ComplexInfinity, which then flows into the sum below.
      If c.I = 0 Then
        If c.R = 0 Then
          d = ComplexConstants.ComplexInfinity
        Else
          d.R = 1 / c.R
          d.I = 0
        End If
      Else
        a = c.R * c.R + c.I * c.I
        d.R = c.R / a
        d.I = -c.I / a
      End If
      Select Case f
      Case ComplexFunction.Type.ZTrans18, ComplexFunction.Type.ZTrans19, _
           ComplexFunction.Type.ZTrans20, ComplexFunction.Type.ZTrans21, _
           ComplexFunction.Type.ZTrans40, ComplexFunction.Type.ZTrans41, _
           ComplexFunction.Type.ZTrans42, ComplexFunction.Type.ZTrans43
        ' The temporary a holds the new real part, so d.R still has its old value when d.I is
        ' computed.
        a = z.R * d.R - z.I * d.I
        d.I = z.R * d.I + z.I * d.R
        d.R = a
      End Select
      ' Squaring happens only after d has been built from the original z, so ZTrans40 evaluates to
      ' z² + z/(1+z), not z² + z²/(1+z²).
      Select Case f
      Case ComplexFunction.Type.ZTrans34 To ComplexFunction.Type.ZTrans43 ' z^2
        ' The temporary a keeps the new real part until z.I has been computed from the old z.R.
        a = (z.R + z.I) * (z.R - z.I)
        z.I = 2 * z.R * z.I
        z.R = a
      End Select
      ' Even-numbered members add the term and odd-numbered ones subtract it. At z = 2, ZTrans12
      ' gives d = 0.5 and a result of 2.5; ZTrans34 squares first to 4 and gives 4.5.
      Select Case f
      Case ComplexFunction.Type.ZTrans12, ComplexFunction.Type.ZTrans14, _
           ComplexFunction.Type.ZTrans16, ComplexFunction.Type.ZTrans18, _
           ComplexFunction.Type.ZTrans20, ComplexFunction.Type.ZTrans34, _
           ComplexFunction.Type.ZTrans36, ComplexFunction.Type.ZTrans38, _
           ComplexFunction.Type.ZTrans40, ComplexFunction.Type.ZTrans42
        z.R += d.R : z.I += d.I
      Case ComplexFunction.Type.ZTrans13, ComplexFunction.Type.ZTrans15, _
           ComplexFunction.Type.ZTrans17, ComplexFunction.Type.ZTrans19, _
           ComplexFunction.Type.ZTrans21, ComplexFunction.Type.ZTrans35, _
           ComplexFunction.Type.ZTrans37, ComplexFunction.Type.ZTrans39, _
           ComplexFunction.Type.ZTrans41, ComplexFunction.Type.ZTrans43
        z.R -= d.R : z.I -= d.I
      End Select
    ' ZTrans22 to ZTrans29 combine c = 1/(1+z) and d = 1/(1-z) by sum or difference. Members 24,
    ' 25, 28 and 29 multiply c by z, members 26 to 29 multiply d by z, even members add and odd
    ' members subtract. At z = 0.5, ZTrans22 gives 1/1.5 + 1/0.5 ≈ 2.667, which equals 2/(1-z²).
    Case ComplexFunction.Type.ZTrans22 To ComplexFunction.Type.ZTrans29
      c.R = 1 + z.R : c.I = z.I
      d.R = 1 - z.R : d.I = -z.I
      ' Both reciprocals are formed before any multiplication, and z is not written until the
      ' final sum, so both products use the original z.
      If c.I = 0 Then
        If c.R = 0 Then
          ' At z = -1, c becomes ComplexInfinity; at z = 1, d does. The other term is still
          ' computed and combined with it.
          c = ComplexConstants.ComplexInfinity
        Else
          c.R = 1 / c.R
          c.I = 0
        End If
      Else
        a = c.R * c.R + c.I * c.I
        c.R = c.R / a
        c.I = -c.I / a
      End If
      If d.I = 0 Then
        If d.R = 0 Then
          d = ComplexConstants.ComplexInfinity
        Else
          d.R = 1 / d.R
          d.I = 0
        End If
      Else
        a = d.R * d.R + d.I * d.I
        d.R = d.R / a
        d.I = -d.I / a
      End If
      Select Case f
      Case ComplexFunction.Type.ZTrans24, ComplexFunction.Type.ZTrans25, _
           ComplexFunction.Type.ZTrans28, ComplexFunction.Type.ZTrans29
        ' The temporary a keeps the new real part of z·c until c.I has been computed from the old
        ' c.R.
        a = z.R * c.R - z.I * c.I
        c.I = z.R * c.I + z.I * c.R
        c.R = a
      End Select
      Select Case f
      Case ComplexFunction.Type.ZTrans26, ComplexFunction.Type.ZTrans27, _
           ComplexFunction.Type.ZTrans28, ComplexFunction.Type.ZTrans29
        a = z.R * d.R - z.I * d.I
        d.I = z.R * d.I + z.I * d.R
        d.R = a
      End Select
      Select Case f
      Case ComplexFunction.Type.ZTrans22, ComplexFunction.Type.ZTrans24, ComplexFunction.Type.ZTrans26, ComplexFunction.Type.ZTrans28
        z.R = c.R + d.R : z.I = c.I + d.I
      Case ComplexFunction.Type.ZTrans23, ComplexFunction.Type.ZTrans25, ComplexFunction.Type.ZTrans27, ComplexFunction.Type.ZTrans29
        z.R = c.R - d.R : z.I = c.I - d.I
      End Select
    Case ComplexFunction.Type.ZTrans44 To ComplexFunction.Type.ZTrans50
      ' c is z squared, computed once and shared by all seven polynomials. For z = 1+i, c = 0+2i,
      ' so ZTrans47 gives 1+2i and ZTrans44 gives 1+3i.
      c.R = (z.R + z.I) * (z.R - z.I)
      c.I = 2 * z.R * z.I
      Select Case f
      Case ComplexFunction.Type.ZTrans44  ' z + z^2
        z.R = z.R + c.R : z.I = z.I + c.I
      Case ComplexFunction.Type.ZTrans45  ' z - z^2
        z.R = z.R - c.R : z.I = z.I - c.I
      Case ComplexFunction.Type.ZTrans46 ' z^2 - z
        z.R = c.R - z.R : z.I = c.I - z.I
      Case ComplexFunction.Type.ZTrans47 ' z^2 + 1
        z.R = c.R + 1 : z.I = c.I
      Case ComplexFunction.Type.ZTrans48 ' z^2 - 1
        z.R = c.R - 1 : z.I = c.I
      Case ComplexFunction.Type.ZTrans49 ' 1 - z^2
        z.R = 1 - c.R : z.I = -c.I
      Case ComplexFunction.Type.ZTrans50 '  -1 - z^2
        z.R = -1 - c.R : z.I = -c.I
      End Select
    End Select
  End Sub
  
End Class

End Namespace
