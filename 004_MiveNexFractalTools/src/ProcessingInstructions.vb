' Keeps a formula program as one text that is split into labelled sections, each of which may own
' a complex expression, together with a property block and an optional transformation array.
' Changes to the text go through Reset, which normalizes it and invalidates the properties when
' the part after a line-initial properties: changes. UpdateSections cuts the text into the
' sections by the positions of their labels. Compile then hands the transformation array to the
' sections and compiles them in array order. Clone passes the owner and the section array through
' unchanged, so clones share the same section objects.
#Region "imports"
Imports System
Imports System.Text.RegularExpressions
Imports MiveNex.Utilities
#End Region

Namespace MiveNex.FractalTools
Public Class ProcessingInstructions
	Implements ICloneable
#Region "fields"
	'default values
	Private Const Default_TransformationArrayActive As Boolean = False
	Private Const Default_ForceExecution As Boolean = False
	'processing options
	Public ForceExecution As Boolean = Default_ForceExecution
	Public TransformationArrayActive As Boolean = Default_TransformationArrayActive
	'instructions text
	Public Instructions As String = ""
	'program properties
	Public Properties As ProcessingInstructionsProperties
	'transformation array (used when active)
	Public TransformationArray As TransformationArray
	'owner of the processing instructions
	Private m_Owner As IProcessingInstructionsOwner
	'all of the processing sections (knows the order of the possible sections)
	Private m_Sections() As ProcessingSection
	'index of primary section
	Private m_PrimaryIndex As Integer
	'regular expression for finding the properties section
	Private Const PropertiesLabelPattern As String = "^(properties:)"
	''' <summary>
	''' Multiline makes ^ match at every line start, so properties: is found only where it begins a
	''' line.
	''' </summary>
	Private Shared rePropertiesLabel As Regex = New Regex(PropertiesLabelPattern, RegexOptions.Multiline Or RegexOptions.Compiled)
	'element name to locate in file
	Public Const ElementName As String = "Instructions"
#End Region

#Region "types"
	Public Enum OwnerType
		AlternateValue
		ClassicController
		ClassicMasterController
		FractalEquation
		OrbitalController
		OrbitalEquation
		OrbitalMasterController
		OrbitTrapController
		OrbitTrapInstructions
		OrbitTrapMasterController
		SymmetryTransformation
		Transformation
	End Enum
	''' <summary>
	''' One labelled part of the program text: it records where its label first appears, receives
	''' its text from UpdateSections, and compiles that text through its expression when it has one.
	''' </summary>
	Public Class ProcessingSection
		Implements IComplexExprOwner
#Region "constructor"
		''' <summary>
		''' A section built here has no expression, so it still claims its label in the text but
		''' compiles as a success with nothing to do, and IsGlobal stays False.
		''' </summary>
		Public Sub New(ByVal label As String)
			Me.Label = label
			InitializeRegex()
		End Sub
		Public Sub New(ByVal label As String, ByVal expr As ComplexExpr)
			Me.Label = label
			Me.ComplexExpr = expr
			' Only this constructor can make a section global, by matching its label against
			' global:.
			Me.IsGlobal = CommonTools.StringMatch(Me.Label, "global:")

			InitializeRegex()
		End Sub
#End Region

#Region "fields"
		'label for the section
		Public Label As String
		'owner of the section
		Public Owner As IProcessingInstructionsOwner
		'instructions within the section
		Public Instructions As String
		'complex expression for the section
		Public ComplexExpr As ComplexExpr
		'indicates the literals defined in the section are valid for all sections
		Public IsGlobal As Boolean
		'index of start of section in processing instruction strings
		Public Start As Integer 'used while updating processing sections

		'pattern for section's marker
		Private Const LabelPatternFormat As String = "^({0})"
		Private m_RegexLabel As Regex
#End Region

#Region "methods"
		Private Sub InitializeRegex()
			' The label is placed into the pattern as is, so it is read as a regular expression
			' and matches only at the start of a line.
			m_RegexLabel = New Regex(String.Format(LabelPatternFormat, Label), RegexOptions.Multiline Or RegexOptions.Compiled)
		End Sub
		''' <summary>
		''' Must run before the section's text is assigned: it clears the text, records the first
		''' label match or -1 when absent, and makes the section the expression's owner so Title can
		''' name it.
		''' </summary>
		Public Sub Initialize(ByVal owner As IProcessingInstructionsOwner, ByVal instructions As String)
			'find start of the section in the instructions
			Dim m As Match = m_RegexLabel.Match(instructions)

			If m.Success Then
				Start = m.Index
			Else
				Start = -1
			End If

			'reset instructions
			Me.Instructions = ""
			Me.Owner = owner
			If ComplexExpr IsNot Nothing Then
				ComplexExpr.Owner = Me
			End If
		End Sub
		Public Function IsSymbolPresent(ByVal sym As ComplexExpr.ComplexSymbol) As Boolean
			' Returns False when either the symbol or the expression is Nothing.
			Return (sym IsNot Nothing) AndAlso (ComplexExpr IsNot Nothing) AndAlso ComplexExpr.IsSymbolPresent(sym)
		End Function
		Public Function Compile(ByVal globalSymbolTable As ComplexExpr.ComplexSymbolTable, ByVal symbolTable As ComplexExpr.ComplexSymbolTable, _
		 ByVal proxies() As ComplexExpr.FunctionProxy, ByVal macros As ComplexExpr.ComplexExprMacros) As Boolean
			Dim success As Boolean = True

			' A section without an expression counts as compiled.
			If ComplexExpr IsNot Nothing Then
				success = ComplexExpr.Compile(Instructions, globalSymbolTable, symbolTable, proxies, macros, IsGlobal)

				' Evaluation and the conversion of constants happen only after a successful
				' compile of a global section whose expression is not empty.
				If success AndAlso IsGlobal AndAlso Not ComplexExpr.IsEmpty Then
					ComplexExpr.Evaluate()
					'set constants to literals since their value will never change for the fractal
					symbolTable.SetConstToLiteral()
				End If
			End If


			Return success
		End Function
		Public Function CompileMacros(ByVal literals As ArrayList, ByVal proxies() As ComplexExpr.FunctionProxy) As ComplexExpr.ComplexExprMacros
			' The section's own text is wrapped as a set of local macros with an empty name before
			' it is compiled.
			Dim tmpMacros As ComplexExpr.ComplexExprMacros = New ComplexExpr.ComplexExprMacros("", ComplexExpr.ComplexExprMacros.MacroType.LocalMacros, Instructions)

			Return ComplexExpr.CompileMacros(Me, tmpMacros, literals, proxies)
		End Function
		'IComplexExprOwner interface
		Public Function Title() As String Implements IComplexExprOwner.Title
			' Owner is set by Initialize, so this needs Initialize to have run first.
			Return String.Format("the {0} section of {1}", Label, Owner.Name())
		End Function
#End Region
	End Class
#End Region

#Region "methods"
	''' <summary>
	''' The sections array is stored as given rather than copied, and Clone relies on this by
	''' handing the same array to the copy.
	''' </summary>
	Public Sub New(ByVal owner As IProcessingInstructionsOwner, ByVal sections() As ProcessingSection, ByVal primaryIndex As Integer)
		Properties = New ProcessingInstructionsProperties(owner)
		Me.m_Owner = owner
		m_Sections = sections
		m_PrimaryIndex = primaryIndex
	End Sub
	Public Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
		Dim instructions As String

		If xtr.IsElement(ElementName) Then
			' The flag is applied first so that, when it is active, an array exists before
			' TransformationArray.Load runs below.
			Dim ta As Boolean = xtr.LoadAttribute("TransformationArrayActive", Default_TransformationArrayActive)
			ResetTransformationArrayActive(ta)

			ForceExecution = xtr.LoadAttribute("ForceExecution", Default_ForceExecution)
			instructions = xtr.LoadCDATA()
			' Reset normalizes the text and invalidates the properties only if the part after
			' properties: changed.
			Reset(instructions)
			If includePropertyValueOverrides Then
				Properties.Sync()
				' The nodes are read in the order Save writes them: the properties come after the
				' element, then the transformation array, but only when the flag loaded above is
				' set.
				xtr.Read()
				Properties.Load(xtr, True)

				If TransformationArrayActive Then
					xtr.Read()
					TransformationArray.Load(xtr, True)
				End If
			End If
		Else
			Throw New Exception("bad file format")
		End If
	End Sub
	Public Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
		xtw.WriteStartElement(ElementName)
		xtw.SaveAttribute("TransformationArrayActive", TransformationArrayActive, Default_TransformationArrayActive)
		xtw.SaveAttribute("ForceExecution", ForceExecution, Default_ForceExecution)
		xtw.SaveCDATA(Instructions)
		xtw.WriteEndElement()

		' The properties and the array are written as siblings after the element closes, which is
		' the order Load reads them back.
		If includePropertyValueOverrides Then
			Properties.Save(xtw)
			If TransformationArrayActive Then
				TransformationArray.Save(xtw, True)
			End If
		End If
	End Sub
	Public Sub Copy(ByVal source As ProcessingInstructions, Optional ByVal copyProperties As Boolean = True)
		' Copying the flag may create a default array, which the copy below then overwrites when
		' properties are copied.
		ResetTransformationArrayActive(source.TransformationArrayActive)
		ForceExecution = source.ForceExecution

		' With copyProperties the text is taken verbatim, bypassing Reset, so no normalization or
		' invalidation happens; without it, Reset applies both and the property values change only
		' if the properties text differs.
		If copyProperties Then
			'copy the values without changes to the instructions
			Instructions = source.Instructions

			'copy the properties
			Properties.Copy(source.Properties)
			If TransformationArrayActive Then
				TransformationArray.Copy(source.TransformationArray)
			End If
		Else
			Reset(source.Instructions)
		End If
	End Sub
	''' <summary>
	''' The flags and the raw text are compared first, and only with checkProperties are the
	''' properties and the transformation array compared too; with ForceExecution set and
	''' checkProperties on, the result is always False, even against the same object.
	''' </summary>
	Public Overloads Function Equals(ByVal target As ProcessingInstructions, Optional ByVal checkProperties As Boolean = True) As Boolean
		Dim varsMatch As Boolean = ForceExecution = target.ForceExecution
		If varsMatch Then
			varsMatch = TransformationArrayActive = target.TransformationArrayActive AndAlso Instructions = target.Instructions
		End If

		If varsMatch Then
			If checkProperties Then
				'trivially false if force execution is on
				If ForceExecution Then
					Return False
				End If

				'compare properties
				If Not Properties.Equals(target.Properties) Then
					Return False
				End If

				' While the array is inactive its contents are ignored in the comparison.
				If TransformationArrayActive Then
					Return TransformationArray.Equals(target.TransformationArray)
				End If
			End If

			Return True
		End If

		Return False
	End Function
	Public Function Clone(Optional ByVal copyProperties As Boolean = True) As ProcessingInstructions
		' The new instance shares the owner and the sections, and Copy then fills in its flags,
		' text and properties.
		Dim pi As ProcessingInstructions = New ProcessingInstructions(m_Owner, m_Sections, m_PrimaryIndex)
		pi.Copy(Me, copyProperties)

		Return pi
	End Function
	Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
		Return Clone()
	End Function
	Public ReadOnly Property Owner() As IProcessingInstructionsOwner
		Get
			Return m_Owner
		End Get
	End Property
	Public Function Editors(ByVal f As Fractal) As IPropertiesEditorNode()
		'add transformation array to editors array if active
		If TransformationArrayActive Then
			Dim editors1() As IPropertiesEditorNode = Properties.Editors()
			' A Nothing result from Properties.Editors is treated as zero editors.
			Dim nEditors1 As Integer = If(editors1 Is Nothing, 0, editors1.Length)
			' A VB array bound makes this array one longer than editors1, so for example 3
			' property editors give indices 0 to 3, with the transformation array at index 0.
			Dim editors2(nEditors1) As IPropertiesEditorNode

			'set first element to transformation array
			editors2(0) = New TransformationArray.TransformationArrayEditorNode(f, Me.TransformationArray, "Transformation Array")

			'copy previous editors to remaining slots
			Dim i As Integer
			For i = 0 To nEditors1 - 1
				editors2(i + 1) = editors1(i)
			Next

			Return editors2
		End If

		Return Properties.Editors
	End Function

	''' <summary>
	''' Cuts Instructions into the sections' texts: each section found in the text gets the trimmed
	''' text between the end of its label and the start of the next found section in array order, or
	''' the end of the text. For example, with sections init: and loop:, a text of the lines init:,
	''' a, loop:, b gives init the text a and loop the text b. Sections that are not found keep the
	''' empty text set by Initialize.
	''' </summary>
	Public Function UpdateSections(ByVal owner As IProcessingInstructionsOwner) As Boolean
		Dim i, start, nextStart, nsec As Integer
		Dim found As Boolean = False

		' The length of the text is the end bound for the last section present.
		start = Instructions.Length

		'initialize the sections in order to find the start of each section
		nsec = m_Sections.Length
		For i = 0 To nsec - 1
			m_Sections(i).Initialize(owner, Instructions)
		Next

		nextStart = 0
		For i = 0 To nsec - 1
			Dim sec As ProcessingSection = m_Sections(i)

			If sec.Start >= 0 Then
				'find start of instructions for the section
				Dim instart As Integer = sec.Start + sec.Label.Length

				'find next section in list that comes after this one
				Dim j As Integer
				nextStart = start
				For j = i + 1 To nsec - 1
					Dim cstart As Integer = m_Sections(j).Start
					If cstart >= 0 Then
						' Sections must appear in the text in array order; a later-listed section
						' that starts before this one's text aborts with False, and any earlier
						' sections keep the text already assigned to them.
						If cstart < instart Then
							'found section out of order
							DebugOutput.Alert("The sections are out of order." & vbCrLf & "Please reorder your sections and try again.")
							Return False
						Else
							nextStart = cstart
							Exit For
						End If
					End If
				Next

				'found valid section, assign instructions
				sec.Instructions = Instructions.Substring(instart, nextStart - instart).Trim()
				found = True
			End If
		Next
		'if no section was defined then assign the instructions to the primary section
		If Not found Then
			Dim sec As ProcessingSection = m_Sections(m_PrimaryIndex)

			sec.Start = 0
			sec.Instructions = Instructions.Substring(0, start).Trim()
		End If

		Return True
	End Function
	''' <summary>
	''' Returns everything from after the first line-initial properties: to the end of the text, or
	''' an empty string when there is none.
	''' </summary>
	Private Function ProgramProperties(ByVal instructions As String) As String
		'find program properties section
		Dim m As Match = rePropertiesLabel.Match(instructions)

		If m.Success Then
			Dim start As Integer = m.Index + m.Length
			Return instructions.Substring(start)
		Else
			Return ""
		End If
	End Function
	Public Function NewDocumentInstructions() As String
		Dim instructions As String = ""

		Dim i As Integer
		Dim nsec As Integer = m_Sections.Length
		instructions = ""
		For i = 0 To nsec - 1
			' Each label gets its own line, followed by a line of GlobalState.SpacesToIndent
			' spaces, which gives an indented empty body.
			instructions &= m_Sections(i).Label & vbCrLf & Space(GlobalState.SpacesToIndent) & vbCrLf
		Next

		Return instructions
	End Function
	Public Sub Reset()
		Reset(NewDocumentInstructions())
	End Sub
	''' <summary>
	''' The old properties text must be read from Me.Instructions before that field is overwritten
	''' at the end; when old and new differ, the properties take the new text and are marked
	''' invalid.
	''' </summary>
	Public Sub Reset(ByVal instructions As String)
		're-format instructions
		instructions = CompilerTools.NormalizeInstructions(instructions)

		'get current program properties
		Dim p1 As String = ProgramProperties(Me.Instructions)

		'get new program properties
		Dim p2 As String = ProgramProperties(instructions)

		'compare program properties, if they are different then reset property overrides and values
		If p2 <> p1 Then
			Properties.Instructions = p2
			Properties.IsValid = False
		End If

		'assign new instructions
		Me.Instructions = instructions
	End Sub
	''' <summary>
	''' Only obj's text is normalized, while Me.Instructions is compared as stored, which is
	''' normalized when it was set through Reset.
	''' </summary>
	Public Function ProgramPropertiesMatch(ByVal obj As ProcessingInstructions) As Boolean
		're-format instructions (don't modify obj)
		Dim instructions As String = CompilerTools.NormalizeInstructions(obj.Instructions)

		'get current program properties
		Dim p1 As String = ProgramProperties(Me.Instructions)

		'get new program properties
		Dim p2 As String = ProgramProperties(instructions)

		Return p1 = p2
	End Function
	Public Sub ResetProperties()
		Properties.IsValid = False
	End Sub
	''' <summary>
	''' The three overloads differ only in the controller array type, and each skips sections that
	''' have no expression.
	''' </summary>
	Public Sub ResetControllers(ByVal controllers As ClassicControllerArray)
		Dim i As Integer
		For i = 0 To m_Sections.Length - 1
			If m_Sections(i).ComplexExpr IsNot Nothing Then
				m_Sections(i).ComplexExpr.SetControllerArray(controllers)
			End If
		Next
	End Sub
	Public Sub ResetControllers(ByVal controllers As OrbitTrapControllerArray)
		Dim i As Integer
		For i = 0 To m_Sections.Length - 1
			If m_Sections(i).ComplexExpr IsNot Nothing Then
				m_Sections(i).ComplexExpr.SetControllerArray(controllers)
			End If
		Next
	End Sub
	Public Sub ResetControllers(ByVal controllers As OrbitalControllerArray)
		Dim i As Integer
		For i = 0 To m_Sections.Length - 1
			If m_Sections(i).ComplexExpr IsNot Nothing Then
				m_Sections(i).ComplexExpr.SetControllerArray(controllers)
			End If
		Next
	End Sub
	Public Sub ResetTransformationArrayActive(ByVal active As Boolean)
		If active <> TransformationArrayActive Then
			TransformationArrayActive = active
			' The default array is built from the first built-in transformation on first
			' activation only; turning the flag off keeps the array, so turning it on again
			' restores its earlier contents.
			If active And TransformationArray Is Nothing Then
				TransformationArray = New TransformationArray(Transformation.TransformationType.Basic, _
				 TransformationArray.BuiltInTransformations()(0))
			End If
		End If
	End Sub
	Private Sub ResetTransformationArray()
		Dim ta As TransformationArray = Nothing

		' While the array is inactive the sections get Nothing rather than the stored array.
		If TransformationArrayActive Then
			ta = TransformationArray
		End If

		Dim i As Integer
		For i = 0 To m_Sections.Length - 1
			If m_Sections(i).ComplexExpr IsNot Nothing Then
				m_Sections(i).ComplexExpr.TransformationArray = ta
			End If
		Next
	End Sub
	''' <summary>
	''' Every parameter is optional and every one is assigned, so any argument left out clears that
	''' object on every section, and a call with no arguments detaches all of them.
	''' </summary>
	Public Sub ResetSpecialObjects(Optional ByVal fractal As Fractal = Nothing, _
	 Optional ByVal controller As Utilities.ITaskController = Nothing, _
	 Optional ByVal gradients As ImageTools.GradientArray = Nothing, _
	 Optional ByVal textures As ImageTools.TextureArray = Nothing, _
	 Optional ByVal curveTrap As CurveTrap = Nothing, _
	 Optional ByVal hyperbolicTiling As HyperbolicTiling = Nothing, _
	 Optional ByVal overrideValueProcessor As ComplexExpr.OverrideValue = Nothing)

		Dim i As Integer
		For i = 0 To m_Sections.Length - 1
			If m_Sections(i).ComplexExpr IsNot Nothing Then
				With m_Sections(i).ComplexExpr
					.Fractal = fractal
					.TaskController = controller
					.GradientArray = gradients
					.TextureArray = textures
					.CurveTrap = curveTrap
					.HyperbolicTiling = hyperbolicTiling
					.OverrideValueProcessor = overrideValueProcessor
				End With
			End If
		Next
	End Sub
	Public Function IsSymbolPresent(ByVal sym As ComplexExpr.ComplexSymbol) As Boolean
		If sym IsNot Nothing Then
			Dim i As Integer
			For i = 0 To m_Sections.Length - 1
				If m_Sections(i).IsSymbolPresent(sym) Then
					Return True
				End If
			Next
		End If
		Return False
	End Function
	Public Sub SyncProperties(ByVal f As Fractal)
		Properties.Sync()
		If TransformationArrayActive Then
			TransformationArray.SyncProperties(f)
		End If
	End Sub
	Public Sub Solidify(ByVal f As Fractal)
		If TransformationArrayActive Then
			TransformationArray.Solidify(f, False)
		End If
	End Sub
	Public Function Compile(ByVal globalSymbolTable As ComplexExpr.ComplexSymbolTable, ByVal symbolTable As ComplexExpr.ComplexSymbolTable, _
	 ByVal proxies() As ComplexExpr.FunctionProxy, ByVal macros As ComplexExpr.ComplexExprMacros) As Boolean
		Dim i As Integer
		' The array is handed to the sections first, so its active state at compile time decides
		' whether the expressions see it.
		ResetTransformationArray()
		For i = 0 To m_Sections.Length - 1
			With m_Sections(i)
				' Sections compile in array order, and the first failure stops the loop, leaving
				' the later sections uncompiled.
				If Not .Compile(globalSymbolTable, symbolTable, proxies, macros) Then
					Return False
				End If
			End With
		Next
		Return True
	End Function
#End Region
End Class
End Namespace
