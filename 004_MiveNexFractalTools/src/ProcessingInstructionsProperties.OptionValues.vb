' Validates and converts the text of option specs: it builds IndexedEnum specs, parses range
' notation, checks and applies default values, turns option value strings into a ComplexNumber (an
' index, flag, color or number in the real part) and back into text, checks ColorSet dimension
' references, and parses DataFile and OptionArray blocks. Names are resolved through the Lookup*
' helpers, and parse failures are reported through m_ErrorText, with m_ErrorIndex recording the
' block line of the first failure. ResolveDefaultValue range-checks against the bounds HandleRange
' stores and seeds CurrentValue. The IndexedEnum branches read the current value of their index
' option, so that option must be resolved first.
#Region "Imports"

Imports System.Text.RegularExpressions

Imports MiveNex.ImageTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities

#End Region

Namespace MiveNex.FractalTools
  Partial Public Class ProcessingInstructionsProperties
    Implements ICloneable

#Region "Declarations and initializers"

    ' color sets

#End Region

#Region "Helpers - option spec"

#Region "Option spec - initialization"

    ''' <summary>
    ''' Turns a spec into an IndexedEnumOption. For example, "[Mode, EnumA, EnumB]" becomes the
    ''' parts "Mode", " EnumA" and " EnumB". Mode must be an EnumOption on the same page whose enum
    ''' has exactly 2 items. EnumA and EnumB must be existing enum specs, and they are stored as
    ''' "EnumA,EnumB".
    ''' </summary>
    Private Function InitializeIndexedEnumOption(ByVal spec As OptionSpec, ByVal args As String, _
                                                 ByRef errorText As String) As Boolean

      ' the format of the input is "[index1, e1, e2, ...]" where index1 == "Option.Index" to 
      ' an existing enum option spec, and e1, etc., . are names of enum specs
      If args.Length <= 2 Then
        errorText = "Badly formed IndexedEnum. No arguments given."
        Return False
      End If
      args = args.Substring(1, args.Length - 2)
      ' Only the enum names are trimmed later. The index name in a(0) is used as split, so a space
      ' after the opening bracket stays part of it.
      Dim a() As String = Split(args, ",") ' first element is the index pointer

      ' validate the option index
      Dim name As String = a(0)
      Dim spec1 As OptionSpec = LookupOptionSpec(name)
      If spec1 Is Nothing Then
        errorText = String.Format("Badly formed IndexedEnum. Option Index '{0}' does not exist.", name)
        Return False
      End If
      If spec1.Type <> OptionSpecType.EnumOption Then
        errorText = String.Format("Badly formed IndexedEnum. Option Index '{0}' is not an Enum option.", name)
        Return False
      End If
      ' The index option and this option must live on the same page.
      If spec1.PageName <> spec.PageName Then
        errorText = String.Format("IndexedEnum must be on the same page as the Option Index '{0}'.", name)
        Return False
      End If

      Dim espec As EnumSpec = LookupEnumSpec(spec1.EnumSpec)
      ' There must be one enum name per item of the index option's enum, because that option's
      ' current item index picks the enum that applies.
      Dim n As Integer = a.Length - 1
      If n <> espec.Count Then
        errorText = String.Format("Badly formed IndexedEnum. Number of items does not match Option Index '{0}'.", name)
        Return False
      End If

      ' collect the enum specs into a comma separated list
      Dim ename As String = ""
      Dim s As String
      For i As Integer = 0 To n - 1
        s = a(1 + i).Trim
        If LookupEnumSpec(s) Is Nothing Then
          errorText = String.Format("Badly formed IndexedEnum. Enum '{0}' does not exist.", s)
          Return False
        End If
        If ename.Length <> 0 Then
          ename += ","
        End If
        ename += s
      Next

      ' all is well, so commit
      spec.Type = OptionSpecType.IndexedEnumOption
      spec.EnumIndex = name
      spec.EnumArray = ename

      Return True
    End Function

    ''' <summary>
    ''' Returns True and the regex group "count" as text when s matches reFixedColorSet. When there
    ''' is no match the function falls through, returning the default False and leaving count
    ''' untouched.
    ''' </summary>
    Public Shared Function IsFixedColorSet(ByVal s As String, ByRef count As String) As Boolean
      ' Decompose a fixed color set string.
      Dim m As Match = reFixedColorSet.Match(s)
      If m.Success Then
        count = m.Groups("count").Value
        Return True
      End If
    End Function

    ''' <summary>
    ''' Works the same way as IsFixedColorSet but uses reVariableColorSet, again leaving count
    ''' untouched and returning False on no match.
    ''' </summary>
    Public Shared Function IsVariableColorSet(ByVal s As String, ByRef count As String) As Boolean
      ' Decompose a variable color set string.
      Dim m As Match = reVariableColorSet.Match(s)
      If m.Success Then
        count = m.Groups("count").Value
        Return True
      End If
    End Function

#End Region

#Region "Option spec - parsing, resolving and identifying"

    ''' <summary>
    ''' Parses spec.DefaultString into the spec, putting any error in m_ErrorText. ColorSet defaults
    ''' are written straight into spec.Colors. Every other type goes through ResolveOptionValue and,
    ''' for numeric types, a range check, and then becomes the current value.
    ''' </summary>
    Private Function ResolveDefaultValue(ByVal spec As OptionSpec) As Boolean
      If spec.Type = OptionSpecType.ColorSetOption Then
        ' The companion UniformColorSet option cannot have a default value "set", so the 
        ' ColorSet's default value must be a comma separated list of x RRGGBB settings.
        Dim cset As ColorSet = spec.Colors ' the default color is already set as the actual value of the ctrl prop
        ' With a ColorSet of 3 colors, "FF0000,00FF00,0000FF" sets the colors one by one. If a
        ' later entry fails, the earlier colors have already been overwritten.
        Dim args() As String = Split(spec.DefaultString, ",")
        If args.Length <> cset.Count Then
          m_ErrorText = String.Format("Badly formed ColorSet default. Expecting " _
                                      + "{0} comma separated color values.", cset.Count)
          Return False
        End If
        Dim c As ImageRGB
        For k As Integer = 0 To cset.Count - 1
          If StringToImageRGB(args(k), c) Then
            cset.Colors(k) = c.Color
          Else
            m_ErrorText = String.Format("Badly formed ColorSet default component '{0}'." _
                                        + " Expecting 6 Hex digits giving 'RRGGBB'.", args(k))
            Return False
          End If
        Next
        Return True
      End If

      ' Non ColorSet default ...
      If ResolveOptionValue(spec, spec.DefaultString, spec.DefaultValue, m_ErrorText) = False Then
        m_ErrorText = String.Format("Badly formed default '{0}'." _
                                    + " {1}", spec.DefaultString, m_ErrorText)
        Return False
      End If

      With spec

        ' Only Float, Integer and IntegerEnum defaults are compared with the bounds from
        ' HandleRange, using the real part. With "(0,10]", a default of 0 fails because 0 <= 0,
        ' while 10 passes because 10 > 10 is false.
        If .Type = OptionSpecType.FloatOption _
        OrElse .Type = OptionSpecType.IntegerOption _
        OrElse .Type = OptionSpecType.IntegerEnumOption Then
          ' Special case: Check default against the min/max range.
          If Double.IsNegativeInfinity(.MinValue) = False OrElse Double.IsPositiveInfinity(.MaxValue) = _
          False Then
            If Double.IsNegativeInfinity(.MinValue) = False Then
              If .AllowMinValue Then
                If .DefaultValue.R < .MinValue Then
                  m_ErrorText = String.Format("The default '{0}' is outside the valid range.", spec.DefaultString)
                  Return False
                End If
              ElseIf .DefaultValue.R <= .MinValue Then
                m_ErrorText = String.Format("The default '{0}' is outside the valid range.", spec.DefaultString)
                Return False
              End If
            End If
            If Double.IsPositiveInfinity(.MaxValue) = False Then
              If .AllowMaxValue Then
                If .DefaultValue.R > .MaxValue Then
                  m_ErrorText = String.Format("The default '{0}' is outside the valid range.", spec.DefaultString)
                  Return False
                End If
              ElseIf .DefaultValue.R >= .MaxValue Then
                m_ErrorText = String.Format("The default '{0}' is outside the valid range.", spec.DefaultString)
                Return False
              End If
            End If
          End If
        End If
      End With

      ' A successful non-ColorSet default also becomes the starting current value and its string.
      ' The ColorSet branch returns before this point.
      spec.CurrentString = spec.DefaultString
      spec.CurrentValue = spec.DefaultValue
      Return True
    End Function

    ''' <summary>
    ''' Type-driven parser shared by defaults and user input. Every scalar result is stored in z.R
    ''' with z.I set to 0: a number, an item index, 1 or 0 for a Boolean, or a packed color. A False
    ''' return leaves a message in errorText, and z may be left unchanged or partly set.
    ''' </summary>
    Private Function ResolveOptionValue(ByVal spec As OptionSpec, ByVal s As String, ByRef z As ComplexNumber, ByRef errorText As String) As Boolean
      ' Parse and resolve s as a value of the specified type. The value is stored in z. 
      Dim n As Integer, i As Integer, r As Double
      With spec
        Select Case .Type
          Case OptionSpecType.OptionDivider
            errorText = "Dividers do not have values."
            Return False
          Case OptionSpecType.ComplexOption
            ' Literal complex syntax is tried first. Only when it fails is the text evaluated as
            ' an expression by m_ComplexExpr.
            If ParseComplexNumber(s, z) = False Then
              If m_ComplexExpr.Evaluate(s, z) = False Then
                errorText = "Badly formed Complex value."
                Return False
              End If
            End If
          Case OptionSpecType.IntegerOption ' validate the input and convert it into a value
            If StringToInteger(s, n) Then
              z.R = n : z.I = 0.0
            Else
              errorText = "Badly formed Integer value."
              Return False
            End If
          ' Gradient indices must be non-negative integers, so "-1" is rejected even though it
          ' parses.
          Case OptionSpecType.GradientIndexOption
            If StringToInteger(s, i) = False Then
              errorText = "Badly formed Index value. Expecting an integer >= 0."
              Return False
            End If
            If i < 0 Then
              errorText = "Badly formed Index value. Expecting an integer >= 0."
              Return False
            End If
            z.R = i : z.I = 0.0
          ' No range check is done here. Bounds are applied only by ResolveDefaultValue for the
          ' default.
          Case OptionSpecType.IntegerEnumOption ' validate the input and convert it into a value
            If StringToInteger(s, i) Then
              z.R = i : z.I = 0.0
            Else
              errorText = "Badly formed IntegerEnum value."
              Return False
            End If
          Case OptionSpecType.FloatOption ' validate the input and convert it into a value
            If StringToFloat(s, r) Then
              z.R = r : z.I = 0.0
            Else
              errorText = "Badly formed Float value."
              Return False
            End If
          Case OptionSpecType.BooleanOption ' validate the input and convert it into a value
            ' Booleans are stored as 1 for "true" and 0 for "false". Any other text is an error.
            If StringMatch(s, "true") Then
              z.R = 1 : z.I = 0.0
            ElseIf StringMatch(s, "false") Then
              z.R = 0 : z.I = 0.0
            Else
              errorText = "Badly formed Boolean value. Expecting True or False."
              Return False
            End If
          Case OptionSpecType.EnumOption ' validate the input and convert it into a value
            Dim espec As EnumSpec = LookupEnumSpec(.EnumSpec)
            If espec Is Nothing Then
              errorText = String.Format("Enum '{0}' not found.", .EnumSpec)
              Return False
            End If
            ' The value stored is the item's position within the enum spec, not its name.
            ' OptionValueString turns the position back into "Enum.Item".
            i = LookupEnumSpecItemIndex(espec, s)
            If i < 0 Then
              errorText = String.Format("Badly formed Enum value. Expecting Enum '{0}' item.", .EnumSpec)
              Return False
            End If
            z.R = i : z.I = 0
          Case OptionSpecType.IndexedEnumOption 'Options are IndexedEnums only in FractalEquation edit wizards
            'Get the enum option that holds the current enum index.
            'Then get the current value of that option, which is an index into EnumArray.
            'That index tells us which enum spec applies to this option.
            Dim pspec As OptionSpec = LookupOptionSpec(.EnumIndex)
            ' The index option's current value selects the entry, so that option must already hold
            ' a resolved value before this option is parsed.
            Dim index As Integer = CInt(pspec.CurrentValue.R)
            ' The spec's default indexer is read at that position, and the name it yields is
            ' looked up as the enum spec for this option.
            Dim espec As EnumSpec = LookupEnumSpec(spec(index))
            If espec Is Nothing Then
              errorText = String.Format("Enum '{0}' not found.", spec(index))
              Return False
            End If
            index = LookupEnumSpecItemIndex(espec, s)
            If index < 0 Then
              errorText = String.Format("Badly formed Enum value. Expecting Enum '{0}' item.", espec.Name)
              Return False
            End If
            z.R = index : z.I = 0
          Case OptionSpecType.FunctionProxyOption ' validate the input and convert it into a value
            Dim fs As FunctionSet = LookupFunctionSet(.FunctionSet)
            If fs Is Nothing Then
              errorText = String.Format("FunctionSet '{0}' not found.", .FunctionSet)
              Return False
            End If
            i = LookupFunctionSetItemIndex(fs, s)
            If i < 0 Then
              errorText = String.Format("Badly formed FunctionSet value. Expecting FunctionSet '{0}' item.", .FunctionSet)
              Return False
            End If
            z.R = i : z.I = 0
          Case OptionSpecType.OptionMapOption ' validate the input and convert it into a value
            Dim map As OptionMap = LookupOptionMap(.OptionMap)
            If map Is Nothing Then
              errorText = String.Format("OptionMap '{0}' not found.", .OptionMap)
              Return False
            End If
            i = LookupOptionMapItemIndex(map, s)
            If i < 0 Then
              errorText = String.Format("Badly formed OptionMap value. Expecting OptionMap '{0}' item.", .OptionMap)
              Return False
            End If
            z.R = i : z.I = 0
          Case OptionSpecType.SamplePointValueOption
            Dim j As Integer = -1
            ' Values must have the form "Sample.Name". Without the prefix j stays -1 and the value
            ' is rejected. Enum.Parse also accepts a numeric string, and any parse failure is
            ' caught and turned into -1.
            If StringMatch(s, 0, "Sample.") Then
              s = s.Substring("Sample.".Length)
              ' The owner type picks which SamplePointValue enum names are valid. Owner types not
              ' listed leave j at -1.
              Select Case m_Owner.Type
                Case ProcessingInstructions.OwnerType.ClassicController, ProcessingInstructions.OwnerType.ClassicMasterController
                  Try
                    j = CInt([Enum].Parse(GetType(ClassicControllerEx.SamplePointValue), s))
                  Catch
                    j = -1
                  End Try
                Case ProcessingInstructions.OwnerType.OrbitTrapController, ProcessingInstructions.OwnerType.OrbitTrapMasterController
                  Try
                    j = CInt([Enum].Parse(GetType(OrbitTrapControllerEx.SamplePointValue), s))
                  Catch
                    j = -1
                  End Try
                Case ProcessingInstructions.OwnerType.OrbitalController, ProcessingInstructions.OwnerType.OrbitalMasterController
                  Try
                    j = CInt([Enum].Parse(GetType(OrbitalControllerEx.SamplePointValue), s))
                  Catch
                    j = -1
                  End Try
              End Select
            End If
            If j < 0 Then
              errorText = "Badly formed SamplePointValue."
              Return False
            End If
            z.R = j : z.I = 0
          Case OptionSpecType.ColorOption ' validate the input and convert it into a value
            Dim c As ImageRGB
            ' The color is stored as its packed ImageRGB.Value in the real part. OptionValueString
            ' unpacks it back to hex.
            If StringToImageRGB(s, c) Then
              z.R = c.Value : z.I = 0.0
            Else
              errorText = "Badly formed Color value. Expecting 6 Hex digits giving 'RRGGBB'."
              Return False
            End If
          Case OptionSpecType.ColorSetOption
            ' A ColorSet value is parsed into spec.Colors in place, and z is not touched.
            If spec.Colors.InitializeFromString(s) = False Then
              errorText = "Badly formed ColorSet value."
              Return False
            End If
        End Select
      End With
      ' Types with no case here, and every branch that succeeds, end here with True.
      Return True
    End Function

    ''' <summary>
    ''' Inverse of ResolveOptionValue, reading CurrentValue. Numbers come out as plain text, enum
    ''' and map items as "Name.Item", function set items as the bare item, and sample points as
    ''' "Sample.Name". Any lookup that fails or any index outside 0..Count-1 falls through to an
    ''' empty string.
    ''' </summary>
    Private Function OptionValueString(ByVal spec As OptionSpec) As String
      ' Export the current value of the option spec as a string compatible with
      ' conditional expression parsing. A name indicates the value ('True' and 'False' for a
      ' BooleanOption).
      Dim n As Integer, i As Integer
      With spec
        Select Case .Type
          Case OptionSpecType.OptionDivider
            Return String.Empty
          Case OptionSpecType.ComplexOption
            Return .CurrentString
          Case OptionSpecType.IntegerOption
            ' CInt rounds the stored real part to the nearest integer, with halves going to the
            ' even neighbour.
            n = CInt(.CurrentValue.R) : Return n.ToString
          Case OptionSpecType.GradientIndexOption
            n = CInt(.CurrentValue.R) : Return n.ToString
          Case OptionSpecType.IntegerEnumOption
            i = CInt(.CurrentValue.R) : Return i.ToString
          Case OptionSpecType.FloatOption
            Dim r As Double = .CurrentValue.R : Return r.ToString
          Case OptionSpecType.BooleanOption
            ' The Double is converted to Boolean, so any nonzero value gives "True".
            If .CurrentValue.R Then
              Return "True"
            Else
              Return "False"
            End If
          Case OptionSpecType.EnumOption
            Dim espec As EnumSpec = LookupEnumSpec(.EnumSpec)
            If espec Is Nothing = False Then
              i = CInt(.CurrentValue.R)
              If 0 <= i AndAlso i <= espec.Count - 1 Then
                ' An enum value at index 2 of enum Shape whose item is named Disc gives
                ' "Shape.Disc".
                Return String.Concat(espec.Name, ".", espec(i).Name)
              End If
            End If
          Case OptionSpecType.IndexedEnumOption
            Dim pspec As OptionSpec = LookupOptionSpec(.EnumIndex)
            ' The enum is chosen the same way as in ResolveOptionValue, through the index option's
            ' current value.
            n = CInt(pspec.CurrentValue.R)
            Dim espec As EnumSpec = LookupEnumSpec(spec(n))
            If espec Is Nothing = False Then
              i = CInt(.CurrentValue.R)
              If 0 <= i AndAlso i <= espec.Count - 1 Then
                Return String.Concat(espec.Name, ".", espec(i).Name)
              End If
            End If
          Case OptionSpecType.FunctionProxyOption
            Dim fs As FunctionSet = LookupFunctionSet(.FunctionSet)
            If fs Is Nothing = False Then
              i = CInt(.CurrentValue.R)
              If 0 <= i AndAlso i <= fs.Count - 1 Then
                ' Function set items are returned without a set-name prefix, unlike enums and
                ' option maps.
                Return fs(i)
              End If
            End If
          Case OptionSpecType.OptionMapOption
            Dim map As OptionMap = LookupOptionMap(.OptionMap)
            If map Is Nothing = False Then
              i = CInt(.CurrentValue.R)
              If 0 <= i AndAlso i <= map.Count - 1 Then
                Return String.Concat(map.Name, ".", map(i).Name)
              End If
            End If
          Case OptionSpecType.SamplePointValueOption
            ' The stored index is converted to the owner's SamplePointValue enum and written with
            ' the same "Sample." prefix that ResolveOptionValue expects.
            Dim L As Integer = CInt(.CurrentValue.R)
            Select Case m_Owner.Type
              Case ProcessingInstructions.OwnerType.ClassicController, _
                   ProcessingInstructions.OwnerType.ClassicMasterController
                ' Any exception from the conversion is swallowed, and the code then falls through
                ' to the empty string.
                Try
                  Dim val As ClassicControllerEx.SamplePointValue = L
                  Return "Sample." & val.ToString
                Catch
                End Try
              Case ProcessingInstructions.OwnerType.OrbitTrapController, _
                   ProcessingInstructions.OwnerType.OrbitTrapMasterController
                Try
                  Dim val As OrbitTrapControllerEx.SamplePointValue = L
                  Return "Sample." & val.ToString
                Catch
                End Try
              Case ProcessingInstructions.OwnerType.OrbitalController, _
                   ProcessingInstructions.OwnerType.OrbitalMasterController
                Try
                  Dim val As OrbitalControllerEx.SamplePointValue = L
                  Return "Sample." & val.ToString
                Catch
                End Try
            End Select
          Case OptionSpecType.ColorOption
            ' The packed color is rebuilt from the real part and written as hex.
            Dim rgb As New ImageRGB : rgb.Value = CInt(.CurrentValue.R)
            Return rgb.ToHexString(False)
          Case OptionSpecType.ColorSetOption
            Return .Colors.ConvertToString
        End Select
      End With
      ' Reached by dividers, failed lookups, out-of-range indices and unhandled types.
      Return String.Empty
    End Function

    ''' <summary>
    ''' Parses an interval such as "[0, 10)": the bracket at each end sets AllowMinValue and
    ''' AllowMaxValue, and the parts before and after the first comma become MinValue and MaxValue.
    ''' A string shorter than 3 characters, or one without a comma, returns False.
    ''' </summary>
    Private Function HandleRange(ByVal spec As OptionSpec, ByVal s As String) As Boolean
      ' Process the ranges for Integer and Double option specs.
      If s.Length < 3 Then Return False
      Dim left As String = s.Substring(0, 1)
      Dim right As String = s.Substring(s.Length - 1, 1)
      ' The inclusive flags are assigned before the numbers are parsed, so a later False return
      ' can leave them already changed.
      If left = "(" Then
        spec.AllowMinValue = False
      ElseIf left = "[" Then
        spec.AllowMinValue = True
      Else
        Return False
      End If
      If right = ")" Then
        spec.AllowMaxValue = False
      ElseIf right = "]" Then
        spec.AllowMaxValue = True
      Else
        Return False
      End If

      s = s.Substring(1, s.Length - 2)
      ' Only the first comma splits the bounds. In "[1,2,3]" the max text is "2,3", which fails to
      ' parse.
      Dim p As Integer = s.IndexOf(","c)
      If p < 0 Then Return False
      Dim smin As String = s.Substring(0, p).Trim
      Dim smax As String = s.Substring(p + 1).Trim

      ' An empty side, as in "(,5]", leaves that bound unchanged.
      If smin.Length Then
        Try
          ' Integer options parse with Integer.Parse and the current culture. Every other type
          ' uses Double.Parse with the invariant culture, so a decimal point is always "." there.
          If spec.Type = OptionSpecType.IntegerOption Then
            spec.MinValue = Integer.Parse(smin)
          Else
            spec.MinValue = Double.Parse(smin, System.Globalization.CultureInfo.InvariantCulture)
          End If
        Catch
          Return False
        End Try
      End If
      If smax.Length Then
        Try
          If spec.Type = OptionSpecType.IntegerOption Then
            spec.MaxValue = Integer.Parse(smax)
          Else
            spec.MaxValue = Double.Parse(smax, System.Globalization.CultureInfo.InvariantCulture)
          End If
        Catch
          Return False
        End Try
      End If
      Return True
    End Function

    ''' <summary>
    ''' Checks that arg names an Integer or IntegerEnum option on the same page whose default and
    ''' both bounds lie in 1..20. The default is returned as count. For example, a default of 4 with
    ''' range [1,8] passes with count 4, while a range of [0,8] fails.
    ''' </summary>
    Public Function IsValidColorSetRef(ByVal spec As OptionSpec, _
                                       ByVal arg As String, ByRef count As Integer, _
                                       ByRef errorText As String) As Boolean
      ' arg is the name of an existing Integer or IntegerEnum option that can be used to 
      ' specify how many colors a ColorSet supports.
      Dim limit As Integer
      Dim tspec As OptionSpec = LookupOptionSpec(arg)
      If tspec Is Nothing Then
        errorText = "ColorSet options must reference an existing Integer or IntegerEnum option."
        Return False
      End If
      If tspec.Type <> OptionSpecType.IntegerOption AndAlso tspec.Type <> OptionSpecType.IntegerEnumOption Then
        errorText = "ColorSet options must reference an existing Integer or IntegerEnum option."
        Return False
      End If
      If tspec.PageName <> spec.PageName Then
        errorText = String.Format("ColorSet must be on the same page as the option used for the ColorSet dimension '{0}'.", arg)
        Return False
      End If
      ' count is assigned before the default is checked, so it can hold a rejected value when
      ' False is returned.
      count = CInt(tspec.DefaultValue.R)
      If count < 1 OrElse count > 20 Then
        errorText = "The option used for the ColorSet dimension must have a default between 1 and 20."
        Return False
      End If
      ' An infinite bound is mapped to 0, which fails the 1..20 test, so an unbounded side is
      ' always rejected.
      If Double.IsInfinity(tspec.MinValue) Then limit = 0 Else limit = CInt(tspec.MinValue)
      If limit < 1 OrElse limit > 20 Then
        errorText = "The option used for the ColorSet dimension must restrict the range to an integer between 1 and 20."
        Return False
      End If
      If Double.IsInfinity(tspec.MaxValue) Then limit = 0 Else limit = CInt(tspec.MaxValue)
      If limit < 1 OrElse limit > 20 Then
        errorText = "The option used for the ColorSet dimension must restrict the range to an integer between 1 and 20."
        Return False
      End If
      Return True
    End Function

#End Region

#End Region

#Region "Helpers - page"

    ''' <summary>
    ''' Builds a DataFileSpec from the header line block(index) and the body lines
    ''' index+1..indexEnd-1. The name is taken by dropping "DataFile(" and the final character, so
    ''' "DataFile(Pts)" gives "Pts". On any failure it sets m_ErrorText and m_ErrorIndex and returns
    ''' Nothing.
    ''' </summary>
    Private Function CreateDataFileSpec(ByVal block() As String, ByVal index As Integer, ByVal indexEnd As Integer) As DataFileSpec
      ' parse block = block(index TO indexEnd), a "DataFile(name) block not enclosed in brackets
      Dim name As String = block(index)
      Dim i_code_start As Integer = ("DataFile" & "(").Length
      Dim i_name_length As Integer = name.Length - (i_code_start + 1)
      name = name.Substring(i_code_start, i_name_length).Trim

      Dim path As String = Nothing
      Dim suffix As String = Nothing
      Dim type As String = Nothing
      Dim columns As Integer = 0
      Dim header As Boolean = False
      Dim enabled As String = ""
      Dim visibility As String = ""
      Dim j As Integer = index

      Dim dt As DataTable
      Dim dataArray As DataTableArray

      ' Each failure in this chain skips the Else and reaches ParseError, with j still equal to
      ' index.
      If name.Length = 0 Then
        m_ErrorText = "DataFile name missing."
      ElseIf IsValidIdentifierName(name) = False Then
        m_ErrorText = String.Format("Badly formed DataFile name ('{0}' is not a valid identifier).", name)
      ElseIf IsKeyword(name) Then
        m_ErrorText = String.Format("Badly formed DataFile name ('{0}' is a keyword).", name)
      ElseIf indexEnd - index - 1 <= 0 Then
        m_ErrorText = "Empty DataFile block."
      Else
        ' Every body line must be "key = value" with both sides non-empty. The first bad line
        ' jumps to ParseError with j pointing at it.
        For j = index + 1 To indexEnd - 1
          Dim statement As String = block(j)
          Dim p As Integer = statement.IndexOf("="c)
          If p < 0 Then
            m_ErrorText = "Badly formed assignment."
            GoTo ParseError
          End If
          Dim key As String = statement.Substring(0, p).Trim
          Dim value As String = statement.Substring(p + 1).Trim
          If key.Length = 0 OrElse value.Length = 0 Then
            m_ErrorText = "Badly formed assignment."
            GoTo ParseError
          End If

          ' Keys are matched case-insensitively. A repeated key simply overwrites the earlier
          ' value.
          Select Case key.ToLower ' only these are legal
            Case "path"
              If IsQuotedString(value) = False Then
                m_ErrorText = "Quotes required for Path value."
                GoTo ParseError
              End If
              path = RemoveQuotes(value).Trim
              If path.Length = 0 Then
                m_ErrorText = "Path must not be empty."
                GoTo ParseError
              End If
              ' The unquoted, trimmed path is passed through FullPathToMyFile before it is stored.
              path = FullPathToMyFile(path)
            Case "type"
              If IsQuotedString(value) = False Then
                m_ErrorText = "Quotes required for Type value."
                GoTo ParseError
              End If
              type = RemoveQuotes(value).Trim
              If type.Length = 0 Then
                m_ErrorText = "Type must not be empty."
                GoTo ParseError
              End If
            Case "suffix"
              If IsQuotedString(value) = False Then
                m_ErrorText = "Quotes required for Suffix value."
                GoTo ParseError
              End If
              suffix = RemoveQuotes(value).Trim
              If suffix.Length < 1 Then
                m_ErrorText = "Suffix must contain at least 1 character."
                GoTo ParseError
              End If
            Case "columns"
              If StringToInteger(value, columns) = False Then
                m_ErrorText = "Badly formed Columns. Expecting Integer value >= 0."
                GoTo ParseError
              End If
              If columns < 0 Then
                m_ErrorText = "Columns must be >= 0."
                GoTo ParseError
              End If
            Case "header"
              If StringToBoolean(value, header) = False Then
                m_ErrorText = "Badly formed Header. Expecting True or False."
                GoTo ParseError
              End If
            ' Enabled and Visible are kept as raw text without validation here.
            Case "enabled"
              enabled = value
            Case "visible"
              visibility = value
            Case Else
              m_ErrorText = "Badly formed statement in DataFile block."
              GoTo ParseError
          End Select
        Next

        ' When the loop completes, j equals indexEnd, so a missing Path, Type or Suffix is
        ' reported at the block's closing line.
        If path Is Nothing Then
          m_ErrorText = "Missing Path in DataFile block."
        ElseIf type Is Nothing Then
          m_ErrorText = "Missing Type in DataFile block."
        ElseIf suffix Is Nothing Then
          m_ErrorText = "Missing Suffix in DataFile block."
        Else
          ' The data is loaded now. An empty result is replaced by a blank DataTable with the
          ' requested columns and header flag, so the spec always carries a table.
          dataArray = New DataTableArray(path, type, suffix, columns, header)
          dataArray.Load()
          If dataArray.Count = 0 Then
            dt = New DataTable("", "", columns, header)
          Else
            dt = dataArray(0)
          End If

          ' The spec is tied to whichever page is current in PageSpecs while the block is parsed.
          Dim pageName As String = PageSpecs.CurrentPage.Name
          Return New DataFileSpec(pageName, name, path, type, suffix, columns, header, _
                                  enabled, visibility, dt)
        End If
      End If

' Every failure path, whether a GoTo or a branch that falls out of the If chain, ends here.
ParseError:
      If name.Length Then
        m_ErrorText = String.Format("DataFile '{0}': {1}", name, m_ErrorText)
      End If
      ' Only the first error's line is kept. A later failure changes the message but not
      ' m_ErrorIndex.
      If m_ErrorIndex < 0 Then m_ErrorIndex = j

      Return Nothing ' indicate a parse error
    End Function

    ''' <summary>
    ''' Builds an OptionSet from an "OptionArray(name)" header line and its body lines. Each
    ''' non-blank line is split into arguments, which are added in order. "OptionArray(" is dropped
    ''' along with the final character to get the name.
    ''' </summary>
    Private Function CreateOptionSet(ByVal block() As String, ByVal indexOptionsSet As Integer, _
                                     ByVal indexEndOptionsSet As Integer) As OptionSet
      ' parse block = block(indexOptionsSet TO indexEndOptionsSet), an "OptionArray(name) block not enclosed in brackets
      Dim name As String = block(indexOptionsSet)
      Dim i_code_start As Integer = ("OptionArray" & "(").Length
      Dim i_name_length As Integer = name.Length - (i_code_start + 1)
      name = name.Substring(i_code_start, i_name_length).Trim

      Dim optarray As OptionSet = Nothing
      Dim j As Integer = indexOptionsSet

      If name.Length = 0 Then
        m_ErrorText = "OptionArray name missing."
      ElseIf IsValidIdentifierName(name) = False Then
        m_ErrorText = String.Format("Badly formed OptionArray name ('{0}' is not a valid identifier).", name)
      ElseIf IsKeyword(name) Then
        m_ErrorText = String.Format("Badly formed OptionArray name ('{0}' is a keyword).", name)
      ElseIf indexEndOptionsSet - indexOptionsSet - 1 <= 0 Then
        m_ErrorText = "Empty OptionArray block."
      Else
        optarray = New OptionSet(name)

        For j = indexOptionsSet + 1 To indexEndOptionsSet - 1
          Dim statement As String = block(j).Trim
          ' Blank lines are skipped. The original, untrimmed line is what gets split, with
          ' SplitArguments called with True.
          If statement.Length Then
            Dim al As ArrayList = SplitArguments(block(j), True)
            Dim n As Integer = al.Count
            If n = 0 Then
              m_ErrorText = "Missing OptionArray initializer(s)."
              GoTo ParseError
            End If
            For i As Integer = 0 To n - 1
              optarray.Add(al(i))
            Next
          End If
        Next
        ' If every body line is blank, an empty OptionSet is returned rather than an error.
        Return optarray
      End If

ParseError:
      If name.Length Then
        m_ErrorText = String.Format("OptionArray '{0}': {1}", name, m_ErrorText)
      End If
      ' j is the header index for name or empty-block errors, and the failing line for a missing
      ' initializer.
      If m_ErrorIndex < 0 Then m_ErrorIndex = j

      Return Nothing ' indicate a parse error
    End Function

#End Region

  End Class

End Namespace
