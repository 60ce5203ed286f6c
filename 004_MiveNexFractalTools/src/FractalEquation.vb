' Holds one fractal equation: six built-in settings plus a program of six ordered processing
' sections, which it can save to and load from XML, copy, compare and clone. Solidify compiles
' that program against a Fractal in stages: it gathers literals and property proxies, compiles the
' macros, builds a symbol table and compiles the sections, then reports the result to the fractal.
' During compilation OverrideValue is handed to the instructions so the program can change
' equation and fractal settings within checked ranges. FractalEquationArray is a typed ArrayList
' stored as one XML element, with a built-in list and a user list that are each loaded on first
' use. ObjectAccessor wraps one array for the generic object UI and forwards the array's Saved
' event.
Imports System.Xml

Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

  Public Class FractalEquation
    Implements IProcessingInstructionsOwner, System.ICloneable

    ''' <summary>
    ''' These defaults serve three roles: field initial values, the defaults passed to
    ''' SaveAttribute, and the fallbacks LoadAttribute uses when reading, so changing one changes
    ''' how stored equations read back.
    ''' </summary>
    Private Const Default_Type As EquationType = EquationType.Divergent
    Private Const Default_IsJulia As Boolean = False
    Private Const Default_JuliaC As String = "0"
    Private Const Default_InitialZ As String = "0"
    Private Const Default_MaxPower As Double = 2.0#
    Private Const Default_PowerFactor As Double = 1.0#

    Public Enum EquationType
      Divergent
      Convergent
      ConvergentOrDivergent
    End Enum

    Public Shared Function EquationTypeDescriptors() As String()
      ' A Static local keeps the array between calls, so it is built on the first call and the
      ' same instance is returned afterwards. Its entries line up by index with EquationType: 0
      ' Divergent, 1 Convergent, 2 ConvergentOrDivergent.
      Static descriptors() As String
      If descriptors Is Nothing Then
        descriptors = New String() {"Divergent", "Convergent", "Convergent or Divergent"}
      End If
      Return descriptors
    End Function

    Public Id As Guid
    Public Title As String = "My Fractal Equation"
    Public Type As EquationType = Default_Type
    Public IsJulia As Boolean = Default_IsJulia
    Public JuliaC As New ComplexValue(Default_JuliaC)
    Public InitialZ As New ComplexValue(Default_InitialZ)
    Public MaxPower As Double = Default_MaxPower
    Public PowerFactor As Double = Default_PowerFactor

    Public Instructions As ProcessingInstructions

    Public Const ElementName As String = "FractalEquation"
    ''' <summary>
    ''' The global, initialize and iterate sections each get a ComplexExpr built on this one
    ''' SharedResources instance, so those three sections share it.
    ''' </summary>
    Public SharedResources As New ComplexExpr.SharedResources(False)
    ' predefined processing sections in order...
    Public CommentProcessingSection As New ProcessingInstructions.ProcessingSection("comment:")
    Public MacrosProcessingSection As New ProcessingInstructions.ProcessingSection("macros:")
    ''' <summary>
    ''' Field initializers run in declaration order, so SharedResources above is already assigned
    ''' here; moving its declaration below these lines would pass Nothing to the ComplexExpr
    ''' constructors.
    ''' </summary>
    Public GlobalProcessingSection As New ProcessingInstructions.ProcessingSection("global:", New ComplexExpr(Me.SharedResources))
    Public InitializeProcessingSection As New ProcessingInstructions.ProcessingSection("initialize:", New ComplexExpr(Me.SharedResources))
    Public IterateProcessingSection As New ProcessingInstructions.ProcessingSection("iterate:", New ComplexExpr(Me.SharedResources))
    Public PropertiesProcessingSection As New ProcessingInstructions.ProcessingSection("properties:")

    ''' <summary>
    ''' Array order defines the section indexes the next two fields rely on: comment 0, macros 1,
    ''' global 2, initialize 3, iterate 4, properties 5. It also depends on the section fields above
    ''' being initialized first.
    ''' </summary>
    Private m_Section() As ProcessingInstructions.ProcessingSection = {CommentProcessingSection, MacrosProcessingSection, GlobalProcessingSection, InitializeProcessingSection, IterateProcessingSection, PropertiesProcessingSection}
    ''' <summary>
    ''' Index 4 selects IterateProcessingSection as the primary section; this must be changed
    ''' whenever m_Section is reordered.
    ''' </summary>
    Private m_PrimarySectionIndex As Integer = 4
    ''' <summary>
    ''' Index 1 selects MacrosProcessingSection, which Solidify compiles before the other sections.
    ''' </summary>
    Private m_MacrosSectionIndex As Integer = 1

    ''' <summary>
    ''' Remains Nothing until Solidify runs, and CheckRegistration and most OverrideValue cases
    ''' dereference it, so they require Solidify to have been called first.
    ''' </summary>
    Private m_Fractal As Fractal ' set in Solidify

    ''' <summary>
    ''' One tiling object per equation, reset at each Solidify and then handed to the instructions
    ''' as a special object.
    ''' </summary>
    Private m_HyperbolicTiling As New HyperbolicTiling

    Public Sub New()
      ' Field initializers have already run at this point, so m_Section and the primary index are
      ' populated when the instructions are bound to this owner.
      Me.Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
    End Sub

    Public Sub New(ByVal source As FractalEquation)
      Me.Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
      ' Builds this equation's own sections first, then copies the contents of source into them,
      ' including property values by default.
      Me.Copy(source)
    End Sub

    ''' <summary>
    ''' Id and Title are always written. Every other setting is passed together with its default,
    ''' which matches the default Load falls back to.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)

      xtw.WriteStartElement(ElementName)
      xtw.WriteAttributeString("Id", Me.Id.ToString)
      xtw.WriteAttributeString("Title", Me.Title)
      ' Divergent is the same value as Default_Type, so this literal and the constant must be kept
      ' in step.
      xtw.SaveAttribute("Type", Me.Type.ToString, EquationType.Divergent.ToString)
      xtw.SaveAttribute("IsJulia", Me.IsJulia, Default_IsJulia)
      xtw.SaveAttribute("JuliaC", Me.JuliaC.Expr, Default_JuliaC)
      xtw.SaveAttribute("InitialZ", Me.InitialZ.Expr, Default_InitialZ)
      xtw.SaveAttribute("MaxPower", Me.MaxPower, Default_MaxPower)
      xtw.SaveAttribute("PowerFactor", Me.PowerFactor, Default_PowerFactor)
      Me.Instructions.Save(xtw, includePropertyValueOverrides)

      xtw.WriteEndElement()

    End Sub

    Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)

      ' Precondition: the reader must be positioned on a FractalEquation start element. The Guid
      ' constructor on the next line throws if the Id attribute is missing or malformed.
      If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")

      Me.Id = New Guid(xtr.GetAttribute("Id"))
      Me.Title = xtr.GetAttribute("Title")
      Me.Type = CType(xtr.LoadAttribute("Type", GetType(EquationType), Default_Type), EquationType)
      Me.IsJulia = xtr.LoadAttribute("IsJulia", Default_IsJulia)
      Me.JuliaC.Reset(xtr.LoadAttribute("JuliaC", Default_JuliaC))
      Me.InitialZ.Reset(xtr.LoadAttribute("InitialZ", Default_InitialZ))
      Me.MaxPower = xtr.LoadAttribute("MaxPower", Default_MaxPower)
      Me.PowerFactor = xtr.LoadAttribute("PowerFactor", Default_PowerFactor)
      ' Steps past the element's attributes into its first child so Instructions.Load begins on
      ' the section content.
      xtr.Read()
      Me.Instructions.Load(xtr, includePropertyValueOverrides)

      ' Leaves the reader on the closing FractalEquation element.
      xtr.Read()

    End Sub

    Public Overrides Function ToString() As String

      Return Me.Title

    End Function

    ''' <summary>
    ''' Copies values into this object's existing JuliaC, InitialZ and Instructions rather than
    ''' replacing them, so references to those members stay valid. Id is copied too, so the result
    ''' counts as the same equation.
    ''' </summary>
    Public Sub Copy(ByVal source As FractalEquation, Optional ByVal copyProperties As Boolean = True)

      Me.Id = source.Id
      Me.Title = source.Title
      Me.Type = source.Type
      Me.IsJulia = source.IsJulia
      Me.JuliaC.Copy(source.JuliaC)
      Me.InitialZ.Copy(source.InitialZ)
      Me.MaxPower = source.MaxPower
      Me.PowerFactor = source.PowerFactor
      Me.Instructions.Copy(source.Instructions, copyProperties)

    End Sub

    ''' <summary>
    ''' Identity comes first: a different Id returns False even when everything else matches. With
    ''' equal Ids, Title, the built-in settings and the instructions must all match. A Nothing
    ''' target throws when target.Id is read.
    ''' </summary>
    Public Function Equals(ByVal target As FractalEquation, Optional ByVal checkProperties As Boolean = True) As Boolean

      ' assume matching Id numbers are equal
      If Me.Id.Equals(target.Id) Then
        If Me.Title <> target.Title Then
          Return False
        End If
        If Not Me.BuiltinPropertiesEqual(target) Then
          Return False
        End If
        If Not Me.Instructions.Equals(target.Instructions, checkProperties) Then
          Return False
        End If
        Return True
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' Ignores Id, Title and the instructions. MaxPower and PowerFactor are compared as exact
    ''' Doubles, so 2.0 and 2.0000001 count as different.
    ''' </summary>
    Public Function BuiltinPropertiesEqual(ByVal target As FractalEquation) As Boolean

      If Me.Type <> target.Type Then Return False
      If Me.IsJulia <> target.IsJulia Then Return False
      If Not Me.JuliaC.Equals(target.JuliaC) Then Return False
      If Not Me.InitialZ.Equals(target.InitialZ) Then Return False
      If Me.MaxPower <> target.MaxPower Then Return False
      If Me.PowerFactor <> target.PowerFactor Then Return False
      Return True

    End Function

    ''' <summary>
    ''' The clone keeps the source's Id, so Equals and LookupIndex treat it as the same equation.
    ''' The ICloneable path below always copies properties.
    ''' </summary>
    Public Function Clone(Optional ByVal copyProperties As Boolean = True) As FractalEquation

      Dim obj As New FractalEquation
      obj.Copy(Me, copyProperties)
      Return obj

    End Function
    Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone

      Return Me.Clone

    End Function

    ''' <summary>
    ''' Compares only the program, without properties, and ignores Id, Title and the built-in
    ''' settings.
    ''' </summary>
    Public Function MatchingInstructions(ByVal target As FractalEquation) As Boolean

      Return Me.Instructions.Equals(target.Instructions, False)

    End Function

    Public Sub SyncProperties(ByVal f As Fractal)

      Me.Instructions.SyncProperties(f)

    End Sub

    ''' <summary>
    ''' Each stage runs only if the previous one succeeded. Any failure leaves m_IsValid False, and
    ''' RegisterProgramSuccess then receives that value. An exception, such as the one
    ''' CheckRegistration can throw, skips RegisterProgramSuccess entirely.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal, ByVal operands() As ComplexExpr.ComplexSymbol)

      Me.m_Fractal = f
      Me.m_IsValid = False ' assume failure ahead

      ' check the registration information
      Me.CheckRegistration()

      ' solidify...
      Me.Instructions.Solidify(Me.m_Fractal)

      ' update sections...
      If Me.Instructions.UpdateSections(Me) Then

        ' collect AutoLiterals and Proxies...

        ' collect AutoLiterals
        Dim autoLiterals As ArrayList = CType(CompilerTools.DefaultLiteralArray.Clone, ArrayList)
        ' The program can read these settings under the literal names IsJulia, JuliaConstant and
        ' InitialZ.
        autoLiterals.Add(ComplexExpr.CreateLiteral("IsJulia", Me.IsJulia))
        autoLiterals.Add(ComplexExpr.CreateLiteral("JuliaConstant", Me.JuliaC.Data))
        autoLiterals.Add(ComplexExpr.CreateLiteral("InitialZ", Me.InitialZ.Data))

        Dim proxies As New ArrayList

        ' The property definitions are solidified with both lists in hand, so macros and sections
        ' compiled afterwards can see whatever the properties contribute to them.
        If Me.Instructions.Properties.Solidify(autoLiterals, proxies) Then

          ' compile Macros
          Dim functionProxies() As ComplexExpr.FunctionProxy = CompilerTools.Proxies(proxies)
          ' Macros are compiled from m_Section(1) before the other sections, because their result
          ' is passed to Compile below.
          Dim macros As ComplexExpr.ComplexExprMacros = Me.m_Section(Me.m_MacrosSectionIndex).CompileMacros(autoLiterals, functionProxies)
          If macros.IsValid Then

            ' collect AutoLiterals, Proxies and Operands 
            Dim symbolTable As New ComplexExpr.ComplexSymbolTable
            ' Holds the local names: literals first, then the operands the caller supplied.
            ' Compile receives it together with the fractal's global symbol table.
            symbolTable.Add(autoLiterals)
            symbolTable.Add(operands)

            ' reset special objects that need to be set up fresh for each Solidify
            Me.m_HyperbolicTiling.Reset()

            ' reset special objects with a local handler for OverrideValue
            Me.Instructions.ResetSpecialObjects(m_Fractal, m_Fractal.Controller, Nothing, Nothing, Nothing, Me.m_HyperbolicTiling, AddressOf OverrideValue)

            ' compile Sections
            Me.m_IsValid = Me.Instructions.Compile(Me.m_Fractal.GlobalSymbolTable, symbolTable, functionProxies, macros)

          End If

        End If

      End If

      ' Called on both success and failure, reporting whatever m_IsValid ended up as.
      m_Fractal.RegisterProgramSuccess(Me.m_IsValid)

    End Sub

    ''' <summary>
    ''' Written only by Solidify; False until a Solidify call completes every stage.
    ''' </summary>
    Private m_IsValid As Boolean

    ''' <summary>
    ''' Builds a Registration from the fractal's encryptor. If that reports OK, a second
    ''' Registration is built from fixed literal values, and the application exits if that one also
    ''' reports OK. If the first reports not OK and the trial has expired, TaskCancelledException
    ''' propagates out of Solidify.
    ''' </summary>
    Private Sub CheckRegistration()

      ' check the registration information
      Dim registration As New MiveNex.Utilities.Registration(m_Fractal.Encryptor)
      If registration.IsRegistrationOk Then

        registration = New MiveNex.Utilities.Registration("Name", "registrant@mail.example", "12345678123456781234567812345678", m_Fractal.Encryptor)
        If registration.IsRegistrationOk Then
          System.Windows.Forms.Application.Exit()
        End If

      ElseIf registration.ProductTrialExpired Then
        Throw New TaskCancelledException
      End If

    End Sub

    ''' <summary>
    ''' The callback passed to ResetSpecialObjects. The name is matched case-insensitively.
    ''' errorText is set before validation, so it already holds the reason on a False return; a True
    ''' return leaves it set as well. Every Case returns, so only unmatched names reach "unknown
    ''' value".
    ''' </summary>
    Public Function OverrideValue(ByVal name As String, ByVal value As ComplexNumber, ByRef errorText As String) As Boolean

      Try

        Select Case name.ToLower

          Case "MaxPower".ToLower
            errorText = "value must be greater than or equal to 1"
            Dim newMaxPower As Double = value.R
            ' Written as Not (x >= 1) so a NaN real part is rejected too, since every comparison
            ' with NaN is False. The other range checks below use the same form.
            If Not (newMaxPower >= 1) Then Return False
            Me.MaxPower = newMaxPower
            Return True

          Case "PowerFactor".ToLower
            errorText = "value must be greater than 0"
            Dim newPowerFactor As Double = value.R
            If Not (newPowerFactor > 0) Then Return False
            Me.PowerFactor = newPowerFactor
            Return True

          Case "MagnitudeValueExpression".ToLower
            errorText = "value must be a valid MagnitudeValueExpression"
            ' The real part is converted implicitly to the map type, then checked by the Fractal
            ' validator before it is applied to the fractal.
            Dim magnitudeValueExpression As Fractal.MagnitudeValueExpressionMap = value.R
            If Fractal.IsValidMagnitudeValueExpression(magnitudeValueExpression) = False Then Return False
            Me.m_Fractal.MagnitudeValueExpression = magnitudeValueExpression
            Return True

          Case "MagnitudeReferencePoint".ToLower
            errorText = "value must be a valid MagnitudeReferencePoint"
            Dim magnitudeReferencePoint As Fractal.MagnitudeReferencePointMap = value.R
            If Fractal.IsValidMagnitudeReferencePoint(magnitudeReferencePoint) = False Then Return False
            Me.m_Fractal.MagnitudeReferencePoint = magnitudeReferencePoint
            Return True

          Case "AngleReferencePoint".ToLower
            errorText = "value must be a valid AngleReferencePoint"
            Dim angleReferencePoint As Fractal.AngleReferencePointMap = value.R
            If Fractal.IsValidAngleReferencePoint(angleReferencePoint) = False Then Return False
            Me.m_Fractal.AngleReferencePoint = angleReferencePoint
            Return True

          Case "Bailout".ToLower
            errorText = "value must be greater than 1"
            Dim bailout As Double = value.R
            If Not (bailout > 1) Then Return False
            Me.m_Fractal.MagnitudeBailout = bailout
            Return True

          Case "Epsilon".ToLower
            errorText = "value must be greater than 0 and less than 1"
            Dim epsilon As Double = value.R
            If Not (epsilon > 0) Then Return False
            If Not (epsilon < 1) Then Return False
            Me.m_Fractal.MagnitudeEpsilon = epsilon
            Return True

          Case "MinDwell".ToLower
            errorText = "value must be an integer greater than or equal to 1 and less than 32767"
            ' Converting to Int16 rounds half to even, so 2.5 becomes 2 and is accepted. A value
            ' of 40000 overflows and throws; the Catch then returns False with this message
            ' already set.
            Dim dwell As Int16 = value.R
            If dwell < 1 Then Return False
            ' Values from 1 to 32766 are accepted; exactly 32767 is rejected here.
            If dwell >= Short.MaxValue Then Return False
            Me.m_Fractal.ClassicMinDwell = dwell
            Return True

          Case "MaxDwell".ToLower
            errorText = "value must be an integer greater than or equal to 1 and less than 32767"
            Dim dwell As Int16 = value.R
            If dwell < 1 Then Return False
            If dwell >= Short.MaxValue Then Return False
            Me.m_Fractal.ClassicMaxDwell = dwell
            Return True

          Case "CycleDetection".ToLower
            ' no errorText needed...
            Me.m_Fractal.CycleDetectionActive = (value.R <> 0)
            Return True

          Case "CycleFactor".ToLower
            errorText = "value must be greater than 0 and less than or equal to 1"
            ' Single conversion keeps the fraction; 0 and values above 1 fail the checks below.
            Dim cycleFactor As Single = value.R
            If Not (cycleFactor > 0) Then Return False
            If Not (cycleFactor <= 1) Then Return False
            Me.m_Fractal.CycleFactor = cycleFactor
            Return True

          Case "CycleMax".ToLower
            errorText = "value must be an integer greater than or equal to 1 and less than 32767"
            Dim cycleMax As Int16 = value.R
            If cycleMax < 1 Then Return False
            If cycleMax >= Short.MaxValue Then Return False
            Me.m_Fractal.CycleMax = cycleMax
            Return True

          Case "RootDetection".ToLower
            ' no errorText needed...
            Me.m_Fractal.RootDetectionActive = (value.R <> 0)
            Return True

          Case "RootDetectionEpsilon".ToLower
            errorText = "value must be greater than 0"
            Dim rootDetectionEpsilon As Single = CType(value.R, Single)
            If Not (rootDetectionEpsilon > 0) Then Return False
            Me.m_Fractal.RootDetectionEpsilon = rootDetectionEpsilon
            Return True

          Case "RootDetectionThreshold".ToLower
            errorText = "value must be between 0 and 1 inclusive"
            ' Unlike the epsilon case, both ends are inclusive here, so 0 and 1 are both accepted.
            Dim rootDetectionThreshold As Single = CType(value.R, Single)
            If Not (rootDetectionThreshold >= 0) Then Return False
            If Not (rootDetectionThreshold <= 1) Then Return False
            Me.m_Fractal.RootDetectionThreshold = rootDetectionThreshold
            Return True

          Case "RootDetectionMaxRoots".ToLower
            errorText = "value must be an integer greater than or equal to 1 and less than 32767"
            Dim maxRoots As Int16 = value.R
            If maxRoots < 1 Then Return False
            If maxRoots >= Short.MaxValue Then Return False
            Me.m_Fractal.RootDetectionMaxRoots = maxRoots
            Return True

        End Select

        ' When a conversion throws, the empty Catch ends up at Return False with errorText holding
        ' that case's message.
        errorText = "unknown value"

      Catch

      End Try

      Return False

    End Function

#Region " IProcessingInstructionsOwner Implementation "

    ' Implement IProcessingInstructionsOwner interface
    Private Function OwnerType() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
      ' OwnerName below calls this, giving for example "FractalEquation 'My Fractal Equation'".
      Return ProcessingInstructions.OwnerType.FractalEquation
    End Function
    Private Function OwnerName() As String Implements IProcessingInstructionsOwner.Name
      Return OwnerType.ToString & " '" & Me.Title & "'"
    End Function
    Private Function OwnerData() As Object Implements IProcessingInstructionsOwner.Data
      Return Me
    End Function
    Private Function OwnerHelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
      Return ""
    End Function

#End Region

#Region " Properties Editor Support "

    ''' <summary>
    ''' Node for the properties tree. m_Key stays -1 until the first CreateEditor registers an
    ''' editor with the fractal. Later calls fetch that editor by key and refresh it, and
    ''' ReleaseEditor does nothing, so the registered editor persists.
    ''' </summary>
    Friend Class FractalEquationEditorNode
      Implements IPropertiesEditorNode

      Private m_Fractal As Fractal
      Private m_FractalEquation As FractalEquation
      Private m_Key As Integer = -1
      Public Sub New(ByVal f As Fractal, ByVal fractalEquation As FractalEquation)
        Me.m_Fractal = f
        Me.m_FractalEquation = fractalEquation
      End Sub
      Private Function children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
        ' The node's children are the instructions' own editors for this fractal.
        Return Me.m_FractalEquation.Instructions.Editors(Me.m_Fractal)
      End Function
      Private Function createEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
        Dim editor As FractalEquationEditor
        If Me.m_Key < 0 Then
          editor = New FractalEquationEditor(container, Me.m_FractalEquation)
          Me.m_Key = Me.m_Fractal.AddPropertiesEditor(editor)
        Else
          editor = CType(Me.m_Fractal.GetPropertiesEditor(Me.m_Key), FractalEquationEditor)
          editor.UpdateForDisplay()
        End If
        Return editor
      End Function
      Private Function nodeLabel() As String Implements IPropertiesEditorNode.Label
        Return "Fractal Equation: " & Me.m_FractalEquation.Title
      End Function
      Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
        Return True
      End Function
      Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
        Return "program\maneqn.htm"
      End Function
      Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
      End Sub
    End Class

#End Region

#Region " ObjectAccessor class "

    ''' <summary>
    ''' Adapts one FractalEquationArray to IObjectAccessor. WithEvents lets the array's Saved event
    ''' be re-raised as ObjectsSaved, and the clipboard is shared by every accessor instance.
    ''' </summary>
    Public Class ObjectAccessor
      Implements IObjectAccessor

      Private WithEvents m_Objects As FractalEquationArray

      Public Shared ObjectClipboard As New ObjectClipboard

      Public Sub New(ByVal objs As FractalEquationArray)
        Me.m_Objects = objs
      End Sub

      ' IObjectAccessor methods

      Public Function Clipboard() As ObjectClipboard Implements IObjectAccessor.Clipboard
        Return ObjectAccessor.ObjectClipboard
      End Function

      Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
        Return New FractalEquationControl
      End Function
      Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
        ' Unlike New(), this assigns a fresh Id and resets the instructions, so each created
        ' object is distinct from existing ones under Equals.
        Dim eq As New FractalEquation()
        eq.Id = Guid.NewGuid
        eq.Instructions.Reset()
        Return eq
      End Function
      Public Function Objects() As ArrayList Implements IObjectAccessor.Objects
        Return Me.m_Objects
      End Function
      Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
        Me.m_Objects.Save()
      End Sub
      Public Sub SaveToFile(ByVal path As String, ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.SaveToFile
        ' Writes to a separate array at the given path, leaving m_Objects untouched. That array's
        ' Saved event has no handler here, so ObjectsSaved is not raised.
        Dim equations As New FractalEquationArray(path)
        equations.AddRange(objs)
        equations.Save()
      End Sub
      Public Function BuiltInObjects() As ArrayList Implements IObjectAccessor.BuiltInObjects
        Return FractalEquationArray.BuiltInEquations()
      End Function
      Public Function ObjectId(ByVal obj As Object) As System.Guid Implements IObjectAccessor.ObjectId
        Return CType(obj, FractalEquation).Id
      End Function
      Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
        CType(obj, FractalEquation).Id = Guid.NewGuid
      End Sub
      Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
        Return CType(obj, FractalEquation).Title
      End Function
      Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
        CType(obj, FractalEquation).Title = title
      End Sub
      Public Function Path() As String Implements IObjectAccessor.Path
        Return Me.m_Objects.Path
      End Function
      Public Function Name() As String Implements IObjectAccessor.Name
        ' Compares by reference with the shared lists; calling either accessor loads that list if
        ' it has not been loaded yet.
        If Me.m_Objects Is FractalEquationArray.MyEquations Then
          Return "My Fractal Equations"
        ElseIf Me.m_Objects Is FractalEquationArray.BuiltInEquations Then
          Return "Built-in Fractal Equations"
        Else
          Return CommonTools.BaseName(Me.Path) & " [Fractal Equations]"
        End If
      End Function
      ''' <summary>
      ''' Replaces the contents in place without saving them.
      ''' </summary>
      Public Sub ResetObjects(ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.ResetObjects
        Me.m_Objects.Clear()
        Me.m_Objects.AddRange(objs)
      End Sub

      Public Event ObjectsSaved As IObjectAccessor.ObjectsSavedEventHandler Implements IObjectAccessor.ObjectsSaved
      Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As EventArgs) Handles m_Objects.Saved
        RaiseEvent ObjectsSaved()
      End Sub
    End Class

#End Region


  End Class

  ''' <summary>
  ''' A list of FractalEquation objects with its own file path; the whole list is read and written
  ''' as one FractalEquationArray element.
  ''' </summary>
  Public Class FractalEquationArray

    Inherits ArrayList

    Public Event Saved(ByVal sender As Object, ByVal e As EventArgs)

    Public Const ElementName As String = "FractalEquationArray"

    Private m_Path As String
    Private Shared m_BuiltInEquations As FractalEquationArray
    Private Shared m_MyEquations As FractalEquationArray

    Public Sub New(ByVal path As String)

      Me.m_Path = path

    End Sub

#Region " Load and Save "

    Public Sub LoadXML(Optional ByVal stream As System.IO.Stream = Nothing)
      ' The optional stream is passed through with the path; XMLTools calls back into the
      ' single-argument Load.
      MiveNex.Utilities.XMLTools.Load(ElementName, m_Path, stream, AddressOf Me.Load)
    End Sub

    Private Sub Load(ByVal xtr As XmlTextReaderEx)

      Me.Load(xtr, False)

    End Sub
    ''' <summary>
    ''' Clears first, so a format error part way through leaves only the equations read so far. Each
    ''' child must be a FractalEquation element or the closing element; anything else throws. The
    ''' loop relies on FractalEquation.Load leaving the reader on its own closing element, so the
    ''' next Read reaches the following sibling.
    ''' </summary>
    Private Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)

      ' empty out the list as this replaces it...
      Me.Clear()

      If xtr.IsElement(ElementName) Then

        ' we are on an Array node
        While xtr.Read
          If xtr.IsElement(FractalEquation.ElementName) Then
            ' we encounter an FractalEquation
            Dim obj As New FractalEquation
            obj.Load(xtr, includePropertyValueOverrides)
            Me.Add(obj)
          ElseIf xtr.IsEndElement Then
            ' we are done 
            Exit While
          Else
            Throw New Exception("bad file format")
          End If
        End While

      Else
        Throw New Exception("bad file format")

      End If

    End Sub

    Public Overloads Sub Save()
      ' Saved is raised only after XMLTools.Save returns, so a failed write raises no event.
      MiveNex.Utilities.XMLTools.Save(ElementName, m_Path, AddressOf Me.Save)
      RaiseEvent Saved(Me, New EventArgs)
    End Sub

    Private Overloads Sub Save(ByVal xtw As XmlTextWriterEx)
      ' The public save path always passes False, so property value overrides are never written
      ' through it.
      Me.Save(xtw, False)
    End Sub
    Private Overloads Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)

      xtw.WriteStartElement(ElementName)

      Dim i As Integer
      For i = 0 To Count - 1
        Me.Item(i).Save(xtw, includePropertyValueOverrides)
      Next

      xtw.WriteEndElement()

    End Sub

#End Region

#Region " Shared "

    ''' <summary>
    ''' A typed indexer over the base list; an element that is not a FractalEquation, for example
    ''' one added through AddRange, throws InvalidCastException here.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As FractalEquation
      Get
        Return CType(MyBase.Item(index), FractalEquation)
      End Get
      Set(ByVal Value As FractalEquation)
        MyBase.Item(index) = Value
      End Set
    End Property

    Public Function Path() As String
      Return m_Path
    End Function

    ''' <summary>
    ''' Matches by Id alone, so a clone or a copy is found at the original's index.
    ''' </summary>
    Public Function LookupIndex(ByVal obj As FractalEquation) As Integer
      ' returns obj index in collection or -1 if not found
      Dim i As Integer
      For i = 0 To Me.Count - 1
        If obj.Id.Equals(Me.Item(i).Id) Then
          Return i
        End If
      Next
      Return -1
    End Function

    Public Function LookupEquationByTitle(ByVal title As String) As FractalEquation
      Dim i As Integer
      For i = 0 To Me.Count - 1
        Dim obj As FractalEquation = Me.Item(i)
        ' Returns the first equation whose title matches under CommonTools.StringMatch.
        If CommonTools.StringMatch(obj.Title, title) Then
          Return obj
        End If
      Next
      Return Nothing
    End Function

    ''' <summary>
    ''' Loaded once and cached. The contents come from an embedded resource stream, while the path
    ''' built from ProductInfo is where Save would write. Validation runs only on that first load.
    ''' </summary>
    Public Shared Function BuiltInEquations() As FractalEquationArray

      If m_BuiltInEquations Is Nothing Then

        Const name As String = "BuiltIn Fractal Equations.xml"

        m_BuiltInEquations = New FractalEquationArray(ProductInfo.MyProgram(name))

        m_BuiltInEquations.LoadXML(Resource.GetResourceStream(name))
        Fractal.ValidateBuiltinObjects(New FractalEquation.ObjectAccessor(m_BuiltInEquations))
      End If
      Return m_BuiltInEquations

    End Function

    Public Shared Function MyEquations() As FractalEquationArray

      If m_MyEquations Is Nothing Then

        Const name As String = "My Fractal Equations.xml"

        m_MyEquations = New FractalEquationArray(ProductInfo.MyProgram(name))

        ' Unlike the built-in list, no stream is given, so the list is read from its path.
        m_MyEquations.LoadXML()
        Fractal.ValidateMyObjects(New FractalEquation.ObjectAccessor(m_MyEquations))

      End If
      Return m_MyEquations

    End Function

#End Region

  End Class

End Namespace
