' Holds the parsed parts of a set of processing instructions (pages, enums, constants, function
' sets, option sets, maps, option specs, data files and eval statements) and turns them into
' literal symbols for the expression evaluator. Load and Save round-trip only per-document
' overrides: non-default option values and full data file contents, all under one
' PropertyValueOverrides element. Solidify fills a caller's literal list in a fixed order, so that
' each later expression can refer to names added earlier: enum and map items, plain options, enum
' values, constants, colors, option arrays, eval results, and finally data files, with function
' proxies going into a separate list. The Count helpers size those lists beforehand. Failures
' store text in m_ErrorText and leave through one label that shows it.
Imports System.Text.RegularExpressions

Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.ImageTools

#Region " ProcessingInstructionsProperties (Main Class) "

Namespace MiveNex.FractalTools

Partial Public Class ProcessingInstructionsProperties
  Implements ICloneable

  ' variables
  Private Shared m_ComplexExpr As New ComplexExpr           ' shared member used for parsing option maps and const exprs

  Public Instructions As String = ""                        ' actual instructions (Content of ProcessingInstructions node)
  Public PageSpecs As New PageSpecArray                     ' property pages
  ''' <summary>
  ''' These collections hold the parsed instruction parts; Solidify, Copy and Equals all work over
  ''' them.
  ''' </summary>
  Public EnumSpecs As New EnumSpecArray
  Public ConstSpecs As New ConstSpecArray
  Public FunctionSets As New FunctionSetArray
  Public OptionSets As New OptionSetArray
  Public OptionMaps As New OptionMapArray
  Public OptionSpecs As New OptionSpecArray
  Public DataFileSpecs As New DataFileSpecArray
  Public EvalSpecs As New EvalSpecArray

  ''' <summary>
  ''' Solidify does nothing and returns False while this is False; Copy and Equals both include it.
  ''' </summary>
  Public IsValid As Boolean = False
  Public PreserveOptionSettings As Boolean = False          ' don't reset opt values when processing new instructions

  ''' <summary>
  ''' Load throws a format error unless the reader is positioned on an element with this name.
  ''' </summary>
  Public Const ElementName As String = "PropertyValueOverrides"  ' save/load

  ' constructor
  Public Sub New(ByVal owner As IProcessingInstructionsOwner)
    ' The owner reference is kept and passed on to clones, so copies report errors under the same
    ' owner name.
    MyBase.New()
    m_Owner = owner
    m_Macros = New ComplexExpr.ComplexExprMacros("", ComplexExpr.ComplexExprMacros.MacroType.LocalMacros)
  End Sub

  ' load
  Friend Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx, Optional ByVal showOptionErrors As Boolean = True)
    ' An empty override element means there is nothing to apply, and every option keeps its
    ' current value.
    If xtr.IsElement(ElementName) Then
      If Not xtr.IsEmptyElement Then
        ' Moves from the start tag to the first child; the loop then handles one child element per
        ' pass.
        xtr.Read()
        Dim opt As OptionSpec
        While Not xtr.IsEndElement(ElementName)
          If xtr.Name.Equals("Option") Then
            Dim id As String = xtr.GetAttribute("Name")
            Dim optType As OptionSpecType
            Try
              ' A missing Type attribute or an unknown type name makes Enum.Parse throw, and this
              ' is turned into the generic format error.
              optType = CType([Enum].Parse(GetType(OptionSpecType), xtr.GetAttribute("Type")), OptionSpecType)
            Catch e As Exception
              Throw New Exception("bad file format")
            End Try
            ' A saved override is applied only when an option with that name still exists and has
            ' the same type; otherwise it is skipped, with an alert only when showOptionErrors is
            ' set.
            opt = LookupOptionSpec(id)
            If (Not opt Is Nothing) AndAlso (opt.Type = optType) Then
              Dim errorText As String = String.Empty
              ' The raw text is kept in CurrentString before it is resolved into CurrentValue. On
              ' failure the value is reset to zero only when errors are being shown.
              opt.CurrentString = xtr.GetAttribute("Value")
              If Not ResolveOptionValue(opt, opt.CurrentString, opt.CurrentValue, errorText) Then
                If showOptionErrors Then
                  opt.CurrentValue = ComplexConstants.ComplexZero
                  Dim txt As String = String.Format("While processing the properties for {0}, an error was encountered loading option {1}, {2}", m_Owner.Name(), id, errorText)
                  DebugOutput.Alert(txt)
                End If
              End If
            ElseIf showOptionErrors Then
              Dim txt As String = String.Format("While processing the properties for {0}, an error was encountered loading option {1}, option not found or of incorrect type", m_Owner.Name(), id)
              DebugOutput.Alert(txt)
            End If

          ElseIf xtr.Name.Equals("DataFileSpec") Then
            Dim data As String
            Dim id As String = xtr.GetAttribute("Name")
            ' Save writes the path relative to the current file, so it is expanded back to a full
            ' path here.
            Dim path As String = GlobalState.FullPathToMyFile(xtr.GetAttribute("Path"))
            Dim title As String = xtr.GetAttribute("Title")
            ' A DataFileSpec must be followed directly by a Data child holding CDATA; any other
            ' node is a format error.
            xtr.Read()
            If xtr.IsElement("Data") Then
              data = xtr.LoadCDATA()
            Else
              Throw New Exception("bad file format")
            End If
            Dim dataFile As DataFileSpec = LookupDataFileSpec(id)
            ' Unlike an unknown option, which only raises an alert, an unknown data file name
            ' aborts the whole load.
            If dataFile Is Nothing Then
              Throw New Exception("bad file format")
            Else      ' update data parameters 
              With dataFile
                .Path = path
                .DataTbl.Title = title
                .DataTbl.Data = data
              End With
            End If
            xtr.Read()

          Else        ' error
            ' Any child other than Option or DataFileSpec aborts the load.
            Throw New Exception("bad file format")

          End If
          ' Advances to the next child, or to the closing override element, which ends the loop.
          xtr.Read()
        End While
      End If
    Else
      Throw New Exception("bad file format")
    End If
  End Sub

  ' save 
  Friend Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
    ' Options still at their default are left out, so a document stores only the values the user
    ' changed.
    xtw.WriteStartElement(ElementName)
    For i As Integer = 0 To OptionSpecs.Count - 1
      Dim opt As OptionSpec = OptionSpecs(i)
      If Not opt.IsDefault() Then
        xtw.WriteStartElement("Option")
        xtw.WriteAttributeString("Name", opt.Name)
        xtw.WriteAttributeString("Type", opt.Type.ToString())
        xtw.WriteAttributeString("Value", OptionValueString(opt))
        xtw.WriteEndElement()
      End If
    Next i
    ' Every data file is written in full, with its path made relative and its table data wrapped
    ' in CDATA.
    For i As Integer = 0 To DataFileSpecs.Count - 1
      Dim file As DataFileSpec = DataFileSpecs(i)
      With file
        xtw.WriteStartElement("DataFileSpec")
        xtw.WriteAttributeString("Name", .Name)
        xtw.WriteAttributeString("Path", GlobalState.RelativePathToMyFile(.Path))
        xtw.WriteAttributeString("Title", .DataTbl.Title)
        xtw.WriteStartElement("Data")
        xtw.SaveCDATA(.DataTbl.Data)
        xtw.WriteEndElement()
        xtw.WriteEndElement()

      End With
    Next
    xtw.WriteEndElement()
  End Sub

  ' copy
  Public Sub Copy(ByVal source As ProcessingInstructionsProperties)
    ' Each collection copies its contents through its own Copy method; the owner set at
    ' construction stays as it was.
    Instructions = source.Instructions
    PageSpecs.Copy(source.PageSpecs)
    EnumSpecs.Copy(source.EnumSpecs)
    ConstSpecs.Copy(source.ConstSpecs)
    FunctionSets.Copy(source.FunctionSets)
    OptionSets.Copy(source.OptionSets)
    OptionMaps.Copy(source.OptionMaps)
    OptionSpecs.Copy(source.OptionSpecs)
    DataFileSpecs.Copy(source.DataFileSpecs)
    EvalSpecs.Copy(source.EvalSpecs)
    IsValid = source.IsValid
  End Sub

  ' equals
  Public Overloads Function Equals(ByVal target As ProcessingInstructionsProperties) As Boolean
    ' Compares the instruction text first and stops at the first part that differs.
    Return ((Instructions = target.Instructions) AndAlso _
            PageSpecs.Equals(target.PageSpecs) AndAlso _
            EnumSpecs.Equals(target.EnumSpecs) AndAlso _
            ConstSpecs.Equals(target.ConstSpecs) AndAlso _
            FunctionSets.Equals(target.FunctionSets) AndAlso _
            OptionSets.Equals(target.OptionSets) AndAlso _
            OptionMaps.Equals(target.OptionMaps) AndAlso _
            OptionSpecs.Equals(target.OptionSpecs) AndAlso _
            DataFileSpecs.Equals(target.DataFileSpecs) AndAlso _
            EvalSpecs.Equals(target.EvalSpecs) AndAlso _
            IsValid = target.IsValid)
  End Function

  ' clone
  Public Function Clone() As ProcessingInstructionsProperties
    ' The clone shares this instance's owner; Copy then fills in all the collections and the
    ' IsValid flag.
    Dim result As New ProcessingInstructionsProperties(m_Owner)
    result.Copy(Me)
    Return result
  End Function

  ''' <summary>
  ''' The ICloneable implementation returns the strongly typed clone.
  ''' </summary>
  Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
    Return Clone()
  End Function

  ' owner
  Public ReadOnly Property Owner() As IProcessingInstructionsOwner
    Get
      Return m_Owner
    End Get
  End Property

  ' solidify
  Public Function Solidify(ByVal literals As ArrayList, ByVal proxies As ArrayList) As Boolean

    ' goal is to transform definitions into literals, i.e., compiled symbols that cannot be modified at runtime.

    ' things to consider:
    '   1) Constants
    '   2) Options (already literals) 
    '   3) Option Function Proxies (must make sure new literal name unused, then create the literal)
    '   4) Option Arrays (need to create Option Array literals)
    '   5) Literal Eval statements, e.g., "Eval[c1 = cadd(a, b)]"

    ' note: Constants, notably user-defined constants, are loaded first so they can be used as parameters in evalSpecs
    '   defined next.

    If Not IsValid Then Return False

    ' prepare the scope for the addition of literals (Consts, Options, and Option Arrays)
    Dim count As Integer = CountLiterals() + CountConsts() + CountColorOptions() + CountOptionSets() + CountEvalSpecOptions() + 32
    ' The count covers every literal added to the list below (enum and map items, options plus one
    ' EnumValue per enum option, constants, colors, option arrays and eval names), plus 32 spare.
    ' Proxies are not counted here because they go into their own list. For example, 4 enum items,
    ' 4 option literals, 2 constants, 1 color and 1 option set give 12 + 32 = 44, and PrepareToAdd
    ' then ensures a capacity of at least the existing count + 44 + 32.
    PrepareToAdd(literals, count)

    ' load Enums, Maps, Options. These will be needed by the constants defined next
    Dim result As Boolean = LoadLiterals(literals)
    ' LoadLiterals sets m_ErrorText itself, so the shared exit only has to display it.
    If Not result Then GoTo SolidifyFailed

    ' load variable constants
    If ConstSpecs.Count <> 0 Then
      For i As Integer = 0 To ConstSpecs.Count - 1
        Dim cSpec As ConstSpec = ConstSpecs(i)
        For j As Integer = 0 To cSpec.Count - 1
          Dim constItem As ConstSpecItem = cSpec(j)
          Dim id As String
          ' Constants in an unnamed ConstSpec keep their bare names; in a named spec they are
          ' qualified, e.g. spec "Lim" with item "max" becomes "Lim.max".
          If cSpec.Name.Length = 0 Then
            id = constItem.Name
          Else
            id = cSpec.Name & "." & constItem.Name
          End If
          Dim value As ComplexNumber
          ' Each constant is evaluated against the literals present so far. It can therefore use
          ' enum items, map items, options and constants added before it, but not constants that
          ' come later.
          If Not m_ComplexExpr.Evaluate(constItem.Expr, literals, value) Then
            m_ErrorText = String.Format("Badly formed Constant '{0}'.", id)
            GoTo SolidifyFailed
          End If
          ' An AddLiteral failure is reported as a naming error for this constant.
          If Not AddLiteral(id, value, literals) Then
            m_ErrorText = NamingError("Constant", id)
            GoTo SolidifyFailed
          End If
        Next j
      Next i
    End If

    ' load color options
    If OptionSpecs.Count <> 0 Then
      For i As Integer = 0 To OptionSpecs.Count - 1
        Dim opt As OptionSpec = OptionSpecs(i)
        ' A color option keeps its packed color as an integer in the real part. It becomes a
        ' symbol named "Color " plus the option name, holding channels scaled to 0..1.
        If opt.Type = OptionSpecType.ColorOption Then                ' handle color options defined differently
          Dim c As ImageRGB = ImageRGB.FromValue(CInt(opt.CurrentValue.R))
          Dim d As ComplexExpr.ComplexSymbol = GenerateColorSymbol(c, opt.Name)
          d.IsLiteral = True
          literals.Add(d)
        End If
        ' Color set options build their own symbol from their Colors collection instead of going
        ' through GenerateColorSymbol.
        If opt.Type = OptionSpecType.ColorSetOption Then                ' handle colorset options defined differently
          Dim d As ComplexExpr.ComplexSymbol = opt.Colors.GenerateSymbol(opt.Name)
          d.IsLiteral = True
          literals.Add(d)
        End If
      Next i
    End If

    ' load option arrays: creates option array symbols
    If OptionSets.Count <> 0 Then
      For i As Integer = 0 To OptionSets.Count - 1
        Dim optionArray As OptionSet = OptionSets(i)
        Dim id As String = optionArray.Name
        ' The array symbol is registered under the set name followed by "[]".
        Dim id1 As String = id & "[]"
        If LookupLiteral(id, literals) Is Nothing Then            ' id not yet in use
          Dim d As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol(id1, False)
          ' The data array gets one slot per item, and ArrayDim1 records that length.
          ReDim d.ArrayData(optionArray.Count - 1)
          d.ArrayDim1 = optionArray.Count
          d.IsLiteral = True
          For j As Integer = 0 To optionArray.Count - 1
            Dim literal As Boolean = True
            Dim s As String = optionArray(j)
            Dim value As ComplexNumber
            ' An item that is a plain identifier naming an existing scalar literal has its value
            ' copied directly, without calling the evaluator. For example "radius" is copied,
            ' while "2*radius", numbers and array names go through Evaluate.
            If CompilerTools.IsValidIdentifierName(s) Then      ' improve speed
              Dim s2 As ComplexExpr.ComplexSymbol = LookupLiteral(s, literals)
              If (s2 IsNot Nothing) AndAlso (Not s2.IsArray) Then
                value = s2.Data
                literal = False
              End If
            End If
            If literal AndAlso Not m_ComplexExpr.Evaluate(s, literals, value) Then
              m_ErrorText = String.Format("Badly formed Item '{0}' of OptionArray '{1}'.", optionArray(j), id)
              GoTo SolidifyFailed
            End If
            d.ArrayData(j) = value
          Next j
          literals.Add(d)
        Else              ' name used, should not happen but just in case
          m_ErrorText = NamingError("OptionArray", id)
          GoTo SolidifyFailed
        End If
      Next i
    End If

    ' load eval statements
    If EvalSpecs.Count <> 0 Then
      For i As Integer = 0 To EvalSpecs.Count - 1
        Dim eSpec As EvalSpec = EvalSpecs(i)
        Dim code As String = eSpec.Code
        ' The code runs in the shared evaluator against the current literals. The names it defines
        ' are then read back from that evaluator's symbol table.
        If Not m_ComplexExpr.Evaluate(code, literals) Then
          m_ErrorText = String.Format("Badly formed Eval statement '{0}'.", code)
          GoTo SolidifyFailed
        End If
        For j As Integer = 0 To eSpec.Count - 1
          Dim name As String = eSpec(j).Name
          ' Each name the EvalSpec lists must have been defined by its code. It is marked as a
          ' literal and added only if no literal with that name exists yet.
          Dim symbol As ComplexExpr.ComplexSymbol = m_ComplexExpr.SymbolTable().LookupSymbol(name)
          If symbol Is Nothing Then
            m_ErrorText = String.Format("Eval identifier '{0}' not defined.", name)
            GoTo SolidifyFailed
          End If
          symbol.IsLiteral = True
          If LookupLiteral(name, literals) Is Nothing Then
            literals.Add(symbol)
          Else
            m_ErrorText = String.Format("Unable to create Eval identifier '{0}'. A variable with this name is already defined.", name)
            GoTo SolidifyFailed
          End If
        Next j
      Next
    End If

    ' add function proxy options = literals of type func
    Dim c2 As Integer = CountProxies()
    ' Proxies go into the caller's separate proxy list, whose capacity is first raised to the
    ' number of proxy options.
    If c2 <> 0 Then
      If proxies.Capacity < c2 Then proxies.Capacity = c2
      For i As Integer = 0 To OptionSpecs.Count - 1
        Dim optSpec As OptionSpec = OptionSpecs(i)
        If optSpec.Type = OptionSpecType.FunctionProxyOption Then
          Dim fSet As FunctionSet = LookupFunctionSet(optSpec.FunctionSet)
          If fSet Is Nothing Then
            m_ErrorText = String.Format("FunctionSet '{0}' not found.", optSpec.FunctionSet)
            GoTo SolidifyFailed
          End If
          ' The option's real part, rounded by CInt, selects the function in the set; for example
          ' 2.6 gives index 3, which requires a set with at least 4 entries.
          Dim j As Integer = CInt(optSpec.CurrentValue.R)
          If j >= fSet.Count Then
            m_ErrorText = String.Format("Invalid index '{0}' when referencing FunctionSet '{1}'.", j.ToString, optSpec.FunctionSet)
            GoTo SolidifyFailed
          End If
          Dim functionName As String = fSet(j)
          ' A proxy name that already exists in the list is fatal rather than replaced.
          If LookupFunctionProxy(optSpec.Name, proxies) IsNot Nothing Then            ' fatality
            m_ErrorText = NamingError("Function Proxy", optSpec.Name)
            GoTo SolidifyFailed
          ElseIf Not AddFunctionProxy(optSpec.Name, functionName, proxies) Then
            m_ErrorText = String.Format("Function '{0}' given in FunctionSet '{1}', does not exist.", functionName, optSpec.FunctionSet)
            GoTo SolidifyFailed
          End If
        End If
      Next
    End If

    ' load sample point values
    If IsController() Then
      ' Only controller owners collect sample point options. The array is created with count + 1
      ' slots, the counter is reset to zero, and it is then reused as the fill index. For example,
      ' 2 such options give slots 0..2, fill 0 and 1, and leave the count at 2.
      SamplePointValueCount = CountSamplePointValueOptions()
      If SamplePointValueCount <> 0 Then
        ReDim SamplePointValue(SamplePointValueCount)
        SamplePointValueCount = 0
        For i As Integer = 0 To OptionSpecs.Count - 1
          Dim optSpec As OptionSpec = OptionSpecs(i)
          If optSpec.Type = OptionSpecType.SamplePointValueOption Then
            SamplePointValue(SamplePointValueCount) = optSpec
            SamplePointValueCount += 1
          End If
        Next i
      End If
    End If

    ' load DataFile literals
    If DataFileSpecs.Count <> 0 Then
      For i As Integer = 0 To DataFileSpecs.Count - 1
        Dim dfSpec As DataFileSpec = DataFileSpecs(i)
        ' Each data file adds its own literals, and its error text is passed on unchanged when
        ' that fails.
        If Not dfSpec.LoadLiterals(literals) Then
          m_ErrorText = dfSpec.ErrorText
          GoTo SolidifyFailed
        End If
      Next i
    End If

    ' On success m_ErrorText is left untouched.
    Return True

' The single failure exit: every error path sets m_ErrorText before jumping here.
SolidifyFailed:
    ShowErrorMessage(m_ErrorText)
    Return False
  End Function

  ' prepare to add literals: assume count already known
  Private Sub PrepareToAdd(ByVal literals As ArrayList, ByVal count As Integer)
    ' Only ever grows the capacity; existing entries are kept. The extra 32 adds to the slack
    ' already included by the caller.
    Dim c As Integer = literals.Count + count + 32
    If literals.Capacity < c Then literals.Capacity = c
  End Sub

  ' count number of function proxies for initiation
  Private Function CountProxies() As Integer
    ' Sizes the proxy list only; it counts FunctionProxyOption specs.
    Dim c1 As Integer = 0
    If OptionSpecs.Count <> 0 Then
      For i As Integer = 0 To OptionSpecs.Count - 1
        Dim optSpec As OptionSpec = OptionSpecs(i)
        If optSpec.Type = OptionSpecType.FunctionProxyOption Then c1 += 1
      Next i
    End If
    Return c1
  End Function

  ' count the number of sample point value options
  Private Function CountSamplePointValueOptions() As Integer
    Dim c1 As Integer = 0
    ' Returns zero for owners that are not controllers, matching the guard in Solidify.
    If (IsController()) AndAlso (OptionSpecs.Count <> 0) Then
      For i As Integer = 0 To OptionSpecs.Count - 1
        Dim optSpec As OptionSpec = OptionSpecs(i)
        If optSpec.Type = OptionSpecType.SamplePointValueOption Then c1 += 1
      Next i
    End If
    Return c1
  End Function

  ' count consts
  Private Function CountConsts() As Integer
    Dim c1 As Integer = 0
    If ConstSpecs.Count <> 0 Then
      For i As Integer = 0 To ConstSpecs.Count - 1
        Dim cs As ConstSpec = ConstSpecs(i)
        c1 += cs.Count
      Next i
    End If
    Return c1
  End Function

  ' count color and colorset options
  Private Function CountColorOptions() As Integer
    Dim c1 As Integer = 0
    If OptionSpecs.Count <> 0 Then
      For i As Integer = 0 To OptionSpecs.Count - 1
        Dim opt As OptionSpec = OptionSpecs(i)
        If (opt.Type = OptionSpecType.ColorOption) OrElse (opt.Type = OptionSpecType.ColorSetOption) Then c1 += 1     'Colorset and colorOptions use different scheme
      Next i
    End If
    Return c1
  End Function

  ' count option sets
  Private Function CountOptionSets() As Integer
    Dim c1 As Integer = 0
    If OptionSets.Count <> 0 Then
      c1 = OptionSets.Count
    End If
    Return c1
  End Function

  ' count eval spec defined literals
  Private Function CountEvalSpecOptions() As Integer
    Dim c1 As Integer = 0
    If EvalSpecs.Count <> 0 Then
      For i As Integer = 0 To EvalSpecs.Count - 1
        Dim eval1 As EvalSpec = EvalSpecs(i)
        ' Counts the names each eval statement declares, not the statements themselves, because
        ' each declared name becomes one literal.
        c1 += eval1.Count
      Next i
    End If
    Return c1
  End Function

  ''' <summary>
  ''' Writes four entries into the new symbol: each 0..255 channel divided by 255 (e.g. 128 gives
  ''' about 0.502), and alpha fixed at 1.
  ''' </summary>
  Public Function GenerateColorSymbol(ByVal color As ImageRGB, ByVal name As String) As ComplexExpr.ComplexSymbol
    'creates a color complexSymbol
    Dim result As ComplexExpr.ComplexSymbol
    Dim id1 As String = "Color " & name
    result = ComplexExpr.CreateComplexSymbol(id1, False)
    result.ArrayData(0).R = CDbl(color.Red) / 255
    result.ArrayData(1).R = CDbl(color.Green) / 255
    result.ArrayData(2).R = CDbl(color.Blue) / 255
    result.ArrayData(3).R = 1
    Return result
  End Function

  ' is non-master controller: ClassicController, OrbitTrapController, OrbitalController            ' !!! Remember to handle new controller types here !!!
  Private Function IsNonMasterController() As Boolean
    ' True only for the three non-master controller owner types.
    If (m_Owner.Type = ProcessingInstructions.OwnerType.ClassicController) OrElse (m_Owner.Type = ProcessingInstructions.OwnerType.OrbitTrapController) OrElse (m_Owner.Type = ProcessingInstructions.OwnerType.OrbitalController) Then
      Return True
    Else
      Return False
    End If
  End Function

  ' is controller: ClassicController, ClassicMasterController, OrbitTrapController, OrbitTrapMasterController, OrbitalController, OrbitalMasterController ' !!! Remember to handle new controller types here !!!    
  Private Function IsController() As Boolean
    ' True for the six controller owner types, master and non-master.
    If (m_Owner.Type = ProcessingInstructions.OwnerType.ClassicController) OrElse (m_Owner.Type = ProcessingInstructions.OwnerType.ClassicMasterController) OrElse (m_Owner.Type = ProcessingInstructions.OwnerType.OrbitTrapController) OrElse (m_Owner.Type = ProcessingInstructions.OwnerType.OrbitTrapMasterController) OrElse (m_Owner.Type = ProcessingInstructions.OwnerType.OrbitalController) OrElse (m_Owner.Type = ProcessingInstructions.OwnerType.OrbitalMasterController) Then
      Return True
    Else
      Return False
    End If
  End Function

  ' should not be called until solidification
  Private Function LoadLiterals(ByVal literals As ArrayList) As Boolean
    ' Enum and map items go first so that enum values and constant expressions can resolve them.
    ' Enum values are added only after every plain option, because an indexed enum reads another
    ' option's current value.
    If Not LoadEnumItems(literals) Then Return False

    ' load option maps. These literals will be needed by the const expressions
    If Not LoadOptionMapItems(literals) Then Return False

    ' load variable options
    If OptionSpecs.Count <> 0 Then
      For i As Integer = 0 To OptionSpecs.Count - 1
        Dim opt As OptionSpec = OptionSpecs(i)
        ' These five types are excluded because they are handled elsewhere (proxies, sample
        ' points, colors, color sets) or carry no value (dividers); CountOptions uses the same
        ' filter.
        If (opt.Type <> OptionSpecType.FunctionProxyOption) AndAlso (opt.Type <> OptionSpecType.SamplePointValueOption) AndAlso (opt.Type <> OptionSpecType.ColorOption) AndAlso (opt.Type <> OptionSpecType.ColorSetOption) AndAlso (opt.Type <> OptionSpecType.OptionDivider) Then
          If Not AddLiteral(opt.Name, opt.CurrentValue, literals) Then         ' assign actual option values
            m_ErrorText = NamingError("Option", opt.Name)
            Return False
          End If
        End If
      Next i
    End If

    ' load option value for enum options 
    If OptionSpecs.Count <> 0 Then
      For i As Integer = 0 To OptionSpecs.Count - 1
        Dim optSpec As OptionSpec = OptionSpecs(i)
        ' Enum options get one extra "<name>.EnumValue" literal, which matches the +1 in
        ' CountOptions.
        If ((optSpec.Type = OptionSpecType.EnumOption) OrElse (optSpec.Type = OptionSpecType.IndexedEnumOption)) AndAlso _
            (Not LoadEnumValue(literals, optSpec)) Then Return False
      Next i
    End If

    Return True
  End Function

  ' count options including enum, maps
  Private Function CountLiterals() As Integer
    Dim c As Integer = CountEnumItems() + CountOptionMapItems() + CountOptions()
    Return c
  End Function

  ' count options
  Private Function CountOptions() As Integer
    Dim c1 As Integer = 0
    ' option variables
    If OptionSpecs.Count <> 0 Then
      For i As Integer = 0 To OptionSpecs.Count - 1
        Dim opt As OptionSpec = OptionSpecs(i)
        If (opt.Type <> OptionSpecType.FunctionProxyOption) AndAlso (opt.Type <> OptionSpecType.SamplePointValueOption) AndAlso (opt.Type <> OptionSpecType.ColorOption) AndAlso (opt.Type <> OptionSpecType.ColorSetOption) AndAlso (opt.Type <> OptionSpecType.OptionDivider) Then
          c1 += 1
          ' The second increment accounts for the EnumValue literal that LoadEnumValue adds.
          If (opt.Type = OptionSpecType.EnumOption) OrElse (opt.Type = OptionSpecType.IndexedEnumOption) Then c1 += 1
        End If
      Next i
    End If
    Return c1
  End Function

  ' count enum items
  Private Function CountEnumItems() As Integer
    Dim c1 As Integer = 0
    If EnumSpecs.Count <> 0 Then
      For i As Integer = 0 To EnumSpecs.Count - 1
        Dim eSpec As EnumSpec = EnumSpecs(i)
        c1 += eSpec.Count
      Next i
    End If
    Return c1
  End Function

  ' load enum items: 
  Private Function LoadEnumItems(ByVal literals As ArrayList) As Boolean   ' needed to solidify constants
    If EnumSpecs.Count <> 0 Then
      For i As Integer = 0 To EnumSpecs.Count - 1
        Dim eSpec As EnumSpec = EnumSpecs(i)
        For j As Integer = 0 To eSpec.Count - 1
          Dim item As EnumSpecItem = eSpec(j)
          ' Each enum item becomes "Enum.Item" with its zero-based position as the value; for
          ' example, in enum Shape with items Circle and Square, Shape.Square is 1.
          Dim id As String = eSpec.Name & "." & item.Name
          If Not AddLiteral(id, CDbl(j), literals) Then
            m_ErrorText = NamingError("Enum Item", id)
            Return False
          End If
        Next j
      Next i
    End If
    Return True
  End Function

  ' count option map items
  Private Function CountOptionMapItems() As Integer
    Dim c1 As Integer = 0
    If OptionMaps.Count <> 0 Then
      For i As Integer = 0 To OptionMaps.Count - 1
        Dim map As OptionMap = OptionMaps(i)
        c1 += map.Count
      Next i
    End If
    Return c1
  End Function

  ' load option map items: needed to solidify constants
  Private Function LoadOptionMapItems(ByVal literals As ArrayList) As Boolean
    If OptionMaps.Count <> 0 Then
      For i As Integer = 0 To OptionMaps.Count - 1
        Dim map As OptionMap = OptionMaps(i)
        For j As Integer = 0 To map.Count - 1
          Dim item As OptionMapItem = map(j)
          Dim id As String = map.Name & "." & item.Name
          ' Map items follow the same scheme as enum items: "Map.Item" is given its zero-based
          ' position.
          If Not AddLiteral(id, CDbl(j), literals) Then
            m_ErrorText = NamingError("OptionMap Item", id)
            Return False
          End If
        Next j
      Next i
    End If
    Return True
  End Function

  ' Load Enum Value: must be loaded last since could be an OptFunc
  Private Function LoadEnumValue(ByVal literals As ArrayList, ByVal spec As OptionSpec) As Boolean

    ' lookup the enum name
    Dim eSpec As EnumSpec = Nothing
    Select Case spec.Type
      Case OptionSpecType.EnumOption
        eSpec = LookupEnumSpec(spec.EnumSpec)
      Case OptionSpecType.IndexedEnumOption
        ' For an indexed enum, another option (named by EnumIndex) picks which enum name to use
        ' from this spec's list, and this option's own value then picks the item. For example, an
        ' index option at 1 selects the second listed enum, and a value of 0 takes that enum's
        ' first item.
        Dim indexSpec As OptionSpec = LookupOptionSpec(spec.EnumIndex)
        Dim index As Integer = CInt(indexSpec.CurrentValue.R)
        eSpec = LookupEnumSpec(spec(index))
    End Select

    ' get object
    Dim index2 As Integer = CInt(spec.CurrentValue.R)                          ' rounded index [0 .. eSpec.Count - 1]
    ' CInt rounds the option value; an index past the last item is reported as an error.
    If index2 >= eSpec.Count Then
      m_ErrorText = String.Format("Invalid index '{0}' when referencing Enum '{1}'.", index2.ToString, eSpec.Name)
      Return False
    Else
      Dim item As EnumSpecItem = eSpec(index2)

      ' add enum value: indexed within enum
      Dim id As String = spec.Name & ".EnumValue"
      ' The literal holds the item's ValueData, not its position, which is what distinguishes it
      ' from the "Enum.Item" literals.
      If Not AddLiteral(id, item.ValueData, literals) Then
        m_ErrorText = NamingError("EnumValue", id)
        Return False
      End If
    End If

    Return True
  End Function

  ' Main data variables
  Private m_Macros As ComplexExpr.ComplexExprMacros                ' macro definitions
  Private m_Owner As IProcessingInstructionsOwner                  ' owner
  Friend SamplePointValueCount As Integer
  ''' <summary>
  ''' Filled by Solidify for controller owners; only the first SamplePointValueCount entries are
  ''' used.
  ''' </summary>
  Friend SamplePointValue() As ProcessingInstructionsProperties.OptionSpec

  Private m_ErrorIndex As Integer
  Private m_ErrorText As String

  ' regular expressions
  Private Const OptionTrueExpr As String = "^(?<name>[_a-zA-Z][_a-zA-Z0-9]*)$"
  ''' <summary>
  ''' Matches a negated flag, e.g. "~smooth" captures the name smooth.
  ''' </summary>
  Private Const OptionFalseExpr As String = "^\~(?<name>[_a-zA-Z][_a-zA-Z0-9]*)$"
  ''' <summary>
  ''' Matches "name operator value", e.g. "iter&gt;=10" captures iter, &gt;= and 10.
  ''' </summary>
  Private Const OptionComparisonExpr1 As String = "^(?<name>[_a-zA-Z][_a-zA-Z0-9]*)(?<operator>=|<>|<=|<|>=|>)(?<value>[_a-zA-Z0-9.]+)$"
  ''' <summary>
  ''' The same comparison written with the value first, e.g. "10&lt;iter".
  ''' </summary>
  Private Const OptionComparisonExpr2 As String = "^(?<value>[_a-zA-Z0-9.]+)(?<operator>=|<>|<=|<|>=|>)(?<name>[_a-zA-Z][_a-zA-Z0-9]*)$"
  ''' <summary>
  ''' A color set with a literal size, e.g. "colorset[16]" captures 16.
  ''' </summary>
  Private Const FixedColorSet As String = "^colorset\[(?<count>[0-9][0-9]*)\]$"
  ''' <summary>
  ''' A color set sized by an identifier, e.g. "colorset[n]" captures n.
  ''' </summary>
  Private Const VariableColorSet As String = "^colorset\[(?<count>[_a-zA-Z][_a-zA-Z0-9]*)\]$"

  ''' <summary>
  ''' Shared and compiled once for all instances. IgnoreCase lets "ColorSet[8]" match as well.
  ''' </summary>
  Private Shared reOptionTrueExpr As New Regex(OptionTrueExpr, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
  Private Shared reOptionFalseExpr As New Regex(OptionFalseExpr, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
  Private Shared reOptionComparisonExpr1 As New Regex(OptionComparisonExpr1, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
  Private Shared reOptionComparisonExpr2 As New Regex(OptionComparisonExpr2, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
  Private Shared reFixedColorSet As New Regex(FixedColorSet, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
  Private Shared reVariableColorSet As New Regex(VariableColorSet, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
End Class

End Namespace

#End Region
