' Defines an orbital equation that can be saved to XML, loaded, copied, compared and compiled into
' runnable expressions for a fractal. Solidify drives the compile. It binds the fractal and runs a
' registration check, then solidifies the instructions and their properties and compiles the
' macros. Next it builds a symbol table from literals and operands and compiles the sections.
' After a successful compile, the nested InlineOrbitEquationInfo inspects the iterate section's
' text and caches symbol references, so that Evaluate can run a recognised iteration step
' directly. SharedResources supplies the random numbers for Evaluate and backs the ComplexExpr of
' the global, initialize and iterate sections. The editor node and ObjectAccessor connect the
' equation to property editing and to the equation library.
Imports System.IO
Imports Microsoft.VisualBasic


Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities.CommonTools

Imports MiveNex.FractalTools.ComplexExpr
Imports MiveNex.FractalTools.ComplexExpr.ComplexSymbolTable
Imports MiveNex.FractalTools.ComplexExpr.ComplexExprMacros
Imports MiveNex.FractalTools.CompilerTools


Namespace MiveNex.FractalTools

'****************************************************************
'*
'* OrbitalEquation
'*
'****************************************************************

Public Class OrbitalEquation
	Implements IProcessingInstructionsOwner
	Implements ICloneable

#Region "Public Interface for OrbitalEquation"

	''' <summary>
	''' Identity checked first by Equals and exposed by ObjectAccessor. Load rebuilds it with the
	''' Guid constructor, which throws if the attribute is not a well-formed GUID.
	''' </summary>
	Public Id As System.Guid
	Public Title As String = "My Orbital Equation"
	''' <summary>
	''' Held as expression text; Save passes Default_ZInitMin alongside it, and Load falls back to
	''' that same default when reading.
	''' </summary>
	Public ZInitMin As New ComplexValue("0")
	Public SingleAttractor As Boolean = False


	''' <summary>
	''' Created in each constructor from m_Section and m_PrimarySectionIndex; field initializers run
	''' before the constructor body, so the section array is already filled in by then.
	''' </summary>
	Public Instructions As ProcessingInstructions


	Public Sub New()
		Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
	End Sub

	''' <summary>
	''' Instructions must exist before Copy runs, because Copy writes into it rather than replacing
	''' it.
	''' </summary>
	Public Sub New(ByVal source As OrbitalEquation)
		Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
		Copy(source)
	End Sub

	''' <summary>
	''' Writes the attributes first and then the nested instruction content inside the same element;
	''' includePropertyValueOverrides is only forwarded to Instructions.Save.
	''' </summary>
	Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
		xtw.WriteStartElement(ElementName)
		xtw.WriteAttributeString("Id", Id.ToString())
		xtw.WriteAttributeString("Title", Title)
		xtw.SaveAttribute("ZInitMin", ZInitMin.Expr, Default_ZInitMin)
		xtw.SaveAttribute("SingleAttractor", SingleAttractor, Default_SingleAttractor)

		Instructions.Save(xtw, includePropertyValueOverrides)
		xtw.WriteEndElement()
	End Sub

	''' <summary>
	''' Expects the reader to be positioned on an OrbitalEquation start element and throws
	''' otherwise. Attributes are read while still on that element, because the following Read moves
	''' the reader off it.
	''' </summary>
	Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
		If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
		Id = New System.Guid(xtr.GetAttribute("Id"))
		Title = xtr.GetAttribute("Title")
		ZInitMin.Reset(xtr.LoadAttribute("ZInitMin", Default_ZInitMin))
		SingleAttractor = xtr.LoadAttribute("SingleAttractor", Default_SingleAttractor)

		' Steps from the start element into its content so that Instructions.Load begins at the
		' first child.
		xtr.Read()
		Instructions.Load(xtr, includePropertyValueOverrides)
		' Leaves the reader on the closing OrbitalEquation element.
		xtr.Read()
	End Sub

	Public Overrides Function ToString() As String
		Return Title
	End Function
	''' <summary>
	''' Copies Id as well, so a copy still compares equal to its source. ZInitMin is updated through
	''' Copy on the existing object rather than by replacing the reference.
	''' </summary>
	Public Sub Copy(ByVal source As OrbitalEquation, Optional ByVal copyProperties As Boolean = True)
		Id = source.Id
		Title = source.Title
		ZinitMin.Copy(source.ZInitMin)
		SingleAttractor = source.SingleAttractor

		Instructions.Copy(source.Instructions, copyProperties)
	End Sub
	''' <summary>
	''' An overload, not an override of Object.Equals. It checks, in order, Id, Title, the built-in
	''' properties and the instructions, returning False at the first difference; checkProperties is
	''' passed through to the instructions comparison.
	''' </summary>
	Public Function Equals(ByVal target As OrbitalEquation, Optional ByVal checkProperties As Boolean = True) As Boolean
		If Not Id.Equals(target.Id) Then
			Return False
		End If
		If Title <> target.Title Then
			Return False
		End If
		If Not BuiltinPropertiesEqual(target) Then
			Return False
		End If
		If Not Instructions.Equals(target.Instructions, checkProperties) Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Compares only ZInitMin and SingleAttractor; Id, Title and instructions are left to Equals.
	''' </summary>
	Public Function BuiltinPropertiesEqual(ByVal target As OrbitalEquation) As Boolean
		If Not ZInitMin.Equals(target.ZInitMin) Then
			Return False
		End If
		If SingleAttractor <> target.SingleAttractor Then
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Builds a fresh equation and copies into it, so the clone keeps this equation's Id and gets
	''' its own Instructions object.
	''' </summary>
	Public Function Clone(Optional ByVal copyProperties As Boolean = True) As OrbitalEquation
		Dim eq As New OrbitalEquation()
		eq.Copy(Me, copyProperties)
		Return eq
	End Function

	''' <summary>
	''' The ICloneable path always copies properties.
	''' </summary>
	Public Function CloneVirtual() As Object Implements ICloneable.Clone
		Return Me.Clone(True)
	End Function
	''' <summary>
	''' Ignores Id, Title and built-in properties, and passes False so property values are not
	''' compared either; Initialize uses this to recognise built-in equations by their instruction
	''' text alone.
	''' </summary>
	Public Function MatchingInstructions(ByVal target As OrbitalEquation) As Boolean
		Return Instructions.Equals(target.Instructions, False)
	End Function
	Public Sub SyncProperties(ByVal f As Fractal)
		Instructions.SyncProperties(f)
	End Sub

	''' <summary>
	''' Each compile stage runs only if the previous one succeeded, and m_IsValid stays False unless
	''' the final Compile succeeds. RegisterProgramSuccess then reports that outcome, unless
	''' CheckRegistration has thrown first.
	''' </summary>
	Public Sub Solidify(ByVal f As Fractal, ByVal operands() As ComplexSymbol)
		m_Fractal = f
		m_IsValid = False
		CheckRegistration()

		Instructions.Solidify(m_Fractal)

		Dim success As Boolean
		success = Instructions.UpdateSections(Me)

		If success Then
			' Clones the default literal list so that the literals added by Properties.Solidify go
			' into this compile's copy only.
			Dim literals As ArrayList = CType(CompilerTools.DefaultLiteralArray().Clone(), ArrayList)
			Dim functionArray As New ArrayList()
			success = Instructions.Properties.Solidify(literals, functionArray)
			If success Then
				Dim Proxies() As ComplexExpr.FunctionProxy = CompilerTools.Proxies(functionArray)
				' Index 1 of m_Section is MacrosProcessingSection, so the macros compile against
				' the literals and proxies collected above.
				Dim macros As ComplexExprMacros = m_Section(m_MacrosSectionIndex).CompileMacros(literals, Proxies)
				If macros.IsValid Then
					Dim symbolTable As New ComplexSymbolTable()
					' Literals are added before operands, so both kinds of name are available in
					' the table that Compile receives.
					symbolTable.Add(literals)
					symbolTable.Add(operands)
					m_HyperbolicTiling.Reset()
					' The tiling is reset before being handed over, and the OverrideValue delegate
					' lets the instructions push MinCount and MaxCount back onto the fractal.
					Instructions.ResetSpecialObjects(m_Fractal, m_Fractal.Controller, Nothing, Nothing, Nothing, m_HyperbolicTiling, New OverrideValue(AddressOf OverrideValue))
					m_IsValid = Instructions.Compile(m_Fractal.GlobalSymbolTable, symbolTable, Proxies, macros)

					If m_IsValid Then
						' Runs only after a successful compile, because Initialize looks up
						' symbols in the iterate section's compiled ComplexExpr.
						InlineOrbitEquation.Initialize(Me)
						IsInline = InlineOrbitEquation.IsInline
					End If
				End If
			End If
		End If

		m_Fractal.RegisterProgramSuccess(m_IsValid)
	End Sub

	''' <summary>
	''' Builds a Registration from the fractal's encryptor. If that check passes, a second
	''' Registration is built from fixed values, and the application exits when that one also
	''' passes. If the first check fails and the trial has expired, TaskCancelledException stops the
	''' compile.
	''' </summary>
	Private Sub CheckRegistration()
		Dim registration As New MiveNex.Utilities.Registration(m_Fractal.Encryptor())
		If registration.IsRegistrationOk() Then
			registration = New MiveNex.Utilities.Registration("Name", "someone@mail.example", "12345678123456781234567812345678", m_Fractal.Encryptor())
			If registration.IsRegistrationOk() Then
				System.Windows.Forms.Application.Exit()
			End If
		ElseIf registration.ProductTrialExpired() Then
			Throw New MiveNex.Utilities.TaskCancelledException()
		End If
	End Sub

	''' <summary>
	''' Recognises specific iterate-section programs and replays their step directly on cached
	''' symbols; the meaning of each Sym slot depends on Type.
	''' </summary>
	Public Class InlineOrbitEquationInfo
		Public IsInline As Boolean
		Private m_OrbitalEquation As OrbitalEquation

		Public Enum EquationType As Integer
			InlineSierpinskiTriangle
			InlineApollonianGasketVariations
			InlineMobiusTransformation
			InlineMobiusDragonIFS
			InlineMobiusPatterns
			InlineEllipticSplitsIFS
			InlineAffineTransformation0
			InlineAffineTransformation1
			InlineAffineTransformation2
			InlineAffineTransformation3
			InlineTestPatternSquare
			InlineTestPatternRound
			NoMatch
		End Enum
		''' <summary>
		''' Selects the branch in Evaluate; with NoMatch no Case applies, so Evaluate leaves every
		''' symbol untouched.
		''' </summary>
		Private Type As EquationType

		Private Sym0, Sym1, Sym2, Sym3, Sym4, Sym5, Sym6, Sym7, Sym8, Sym9, Sym10, sym11 As ComplexSymbol
		Private Val0, Val1, Val2, Val3, Val4, Val5 As Double
		Private Int0 As Integer
		Private Bool0, Bool1 As Boolean

		''' <summary>
		''' Filled with copies of four coefficients at Initialize, so later changes to the source
		''' arrays do not reach them; MobiusTransform must be a structure, since locals of this type
		''' are assigned fields without New.
		''' </summary>
		Private mR0, mR1 As MobiusTransform

		Private AttractorIndex As ComplexSymbol

		Private Z As ComplexSymbol

		Private TransCount As Integer
		Private TransArray As TransformationArray

		Public Sub New()
		End Sub

		''' <summary>
		''' Removes whitespace from the iterate text and tests the patterns in a fixed order, so the
		''' first match wins. The affine 2 and 3 forms need an active transformation array; without
		''' one Type stays NoMatch and the built-in title checks are not tried.
		''' </summary>
		Public Sub Initialize(ByVal equation As OrbitalEquation)
			m_OrbitalEquation = equation
			Dim ce As ComplexExpr = m_OrbitalEquation.IterateProcessingSection.ComplexExpr
			Type = EquationType.NoMatch
			Dim t As String = RemoveWhiteSpace(m_OrbitalEquation.IterateProcessingSection.Instructions)
			' Label1 and Label2 are passed to the affine detectors and then used as the symbol
			' names for the coefficient count or LUT and the coefficient array.
			Dim Label1, Label2, Label3 As String
			Label1 = ""
			Label2 = ""
			Label3 = ""

			If IsInlineSierpinskiTriangle(t) Then
				Type = EquationType.InlineSierpinskiTriangle
				Sym0 = ce.Symbol("point")
				AttractorIndex = ce.Symbol("attractorIndex")
				Z = ce.Symbol("z")

			ElseIf IsInlineApollonianGasketVariations(t) Then
				Type = EquationType.InlineApollonianGasketVariations
				Sym0 = ce.Symbol("indexLUT")
				Sym1 = ce.Symbol("powerChain")
				Sym2 = ce.Symbol("weight")
				Sym3 = ce.Symbol("power")
				Sym4 = ce.Symbol("generator0Active")
				Sym5 = ce.Symbol("generator0")
				Sym6 = ce.Symbol("generator1")
				AttractorIndex = ce.Symbol("attractorIndex")
				Z = ce.Symbol("z")

			ElseIf IsInlineMobiusTransformation(t) Then
				Type = EquationType.InlineMobiusTransformation
				Sym0 = ce.Symbol("indexLUT")
				Sym1 = ce.Symbol("powerChain")
				Sym2 = ce.Symbol("weight")
				Sym3 = ce.Symbol("power")
				Sym4 = ce.Symbol("generator")
				AttractorIndex = ce.Symbol("attractorIndex")
				Z = ce.Symbol("z")

			ElseIf IsInlineMobiusDragonIFS(t) Then
				Type = EquationType.InlineMobiusDragonIFS
				Sym0 = ce.Symbol("indexLUT") : Sym1 = ce.Symbol("powerChain") : Sym2 = ce.Symbol("weight") : Sym3 = ce.Symbol("power") : Sym4 = ce.Symbol("d")
				Sym5 = ce.Symbol("m") : Sym6 = ce.Symbol("s") : Sym7 = ce.Symbol("count") : Sym8 = ce.Symbol("pLine") : Sym9 = ce.Symbol("index") : Sym10 = ce.Symbol("k")

				AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")

			ElseIf IsInlineMobiusPatterns(t) Then
				Type = EquationType.InlineMobiusPatterns
				Sym0 = ce.Symbol("indexLUT") : Sym1 = ce.Symbol("powerChain") : Sym2 = ce.Symbol("weight") : Sym3 = ce.Symbol("power")
				Sym4 = ce.Symbol("generator0Active") : Sym5 = ce.Symbol("generator0") : Sym6 = ce.Symbol("generator1") : Sym7 = ce.Symbol("count")
				Sym8 = ce.Symbol("pLine") : Sym9 = ce.Symbol("index") : Sym10 = ce.Symbol("k0") : Sym11 = ce.Symbol("k1")
				With ce.Symbol("r0") : mR0.A = .ArrayData(0) : mR0.B = .ArrayData(1) : mR0.C = .ArrayData(2) : mR0.D = .ArrayData(3) : End With
				With ce.Symbol("R1") : mR1.A = .ArrayData(0) : mR1.B = .ArrayData(1) : mR1.C = .ArrayData(2) : mR1.D = .ArrayData(3) : End With

				AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")

			ElseIf IsInlineAffineTransformation0(t, Label1, Label2) Then
				Type = EquationType.InlineAffineTransformation0
				Sym0 = ce.Symbol(Label1) : Sym1 = ce.Symbol(Label2) : AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")
			ElseIf IsInlineAffineTransformation1(t, Label1, Label2) Then
				Type = EquationType.InlineAffineTransformation1
				Sym0 = ce.Symbol(Label1) : Sym1 = ce.Symbol(Label2) : AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")
			ElseIf IsInlineAffineTransformation2(t) Then
				If equation.Instructions.TransformationArrayActive Then
					TransArray = equation.Instructions.TransformationArray
					TransCount = equation.Instructions.TransformationArray.TransformationCount
					Type = EquationType.InlineAffineTransformation2
					Sym0 = ce.Symbol("indexLUT")
					Sym1 = ce.Symbol("s0") : Sym2 = ce.Symbol("s1") : Sym3 = ce.Symbol("index") : AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")
				End If
			ElseIf IsInlineAffineTransformation3(t) Then
				If equation.Instructions.TransformationArrayActive Then
					TransArray = equation.Instructions.TransformationArray
					TransCount = equation.Instructions.TransformationArray.TransformationCount
					Type = EquationType.InlineAffineTransformation3
					Sym0 = ce.Symbol("Weight") : Sym1 = ce.Symbol("s0") : Sym2 = ce.Symbol("s1")
					Sym3 = ce.Symbol("HighBit") : AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")
				End If

			Else
				' These three checks are independent If blocks rather than ElseIf, so if several
				' built-ins matched, the last match would set Type.
				Dim eq As OrbitalEquation
				eq = OrbitalEquationArray.BuiltInEquations.LookupEquationByTitle("Elliptic Splits IFS")
				If Not eq Is Nothing Then
					If equation.MatchingInstructions(eq) Then
						Dim s As ComplexSymbol
						Sym0 = ce.Symbol("indexLUT") : Sym1 = ce.Symbol("s0") : Sym2 = ce.Symbol("s1")
						' Flags come from the real part of the symbol, so any non-zero value
						' counts as True.
						s = ce.Symbol("TaperLines") : Bool0 = CBool(s.Data.R <> 0.0#)
						s = ce.Symbol("RoundLines") : Bool1 = CBool(s.Data.R <> 0.0#)
						' HighBit is truncated to an Integer and later used as the attractor
						' offset for the non-elliptic transforms.
						s = ce.Symbol("HighBit") : Int0 = CInt(s.Data.R)
						s = ce.Symbol("LineWidth") : Val0 = s.Data.R
						s = ce.Symbol("EllipticW") : Val1 = s.Data.R : s = ce.Symbol("LinearW") : Val2 = s.Data.R : s = ce.Symbol("SplitsW") : Val3 = s.Data.R : s = ce.Symbol("SplitsX") : Val4 = s.Data.R : s = ce.Symbol("SplitsY") : Val5 = s.Data.R
						Type = EquationType.InlineEllipticSplitsIFS
						AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")
					End If
				End If

				eq = OrbitalEquationArray.BuiltInEquations.LookupEquationByTitle("Test Pattern (Square)")
				If Not eq Is Nothing Then
					If equation.MatchingInstructions(eq) Then
						Sym0 = ce.Symbol("R") : Sym1 = ce.Symbol("F") : Sym2 = ce.Symbol("W")
						Type = EquationType.InlineTestPatternSquare
						AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")
					End If
				End If

				eq = OrbitalEquationArray.BuiltInEquations.LookupEquationByTitle("Test Pattern (Round)")
				If Not eq Is Nothing Then
					If equation.MatchingInstructions(eq) Then
						Sym0 = ce.Symbol("L") : Sym1 = ce.Symbol("C") : Sym2 = ce.Symbol("F") : Sym3 = ce.Symbol("W")
						Type = EquationType.InlineTestPatternRound
						AttractorIndex = ce.Symbol("attractorIndex") : Z = ce.Symbol("z")
					End If
				End If

			End If

			' True exactly when one of the recognisers assigned a Type.
			IsInline = CBool(Not (Type = EquationType.NoMatch))
		End Sub

		''' <summary>
		''' Performs one orbit step by reading and writing symbol data in place, with random choices
		''' drawn from SharedResources; it requires Initialize to have cached the symbols first.
		''' </summary>
		Public Sub Evaluate()
			Dim d0, d1, d2 As ComplexNumber
			Dim CurveIndex As Integer

			Select Case Type
				Case EquationType.InlineSierpinskiTriangle
					' Next(3) yields 0, 1 or 2. Z moves halfway to that vertex; for example,
					' Z=(0,0) and vertex (2,0) give Z=(1,0).
					CurveIndex = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(3)
					AttractorIndex.Data.R = CurveIndex : AttractorIndex.Data.I = 0
					Z.Data.R = (Z.Data.R + Sym0.ArrayData(CurveIndex).R) / 2 : Z.Data.I = (Z.Data.I + Sym0.ArrayData(CurveIndex).I) / 2

				Case EquationType.InlineApollonianGasketVariations
					Dim iLimit, iRnd, iLUT As Integer
					Dim c As ComplexSymbol
					Dim m0 As MobiusTransform
					Dim pos As Integer

					' Sym1 counts how many more steps reuse the current generator. At zero, a new
					' generator is drawn from the LUT; with probability weight the chain stays 0,
					' so the next step draws again, and otherwise it becomes Next(power). With
					' power 4 that is 0 to 3 extra steps; non-zero counts just decrement.
					If Sym1.Data.R = 0 Then
						iLimit = Sym0.ArrayDim1
						iRnd = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(iLimit)
						iLUT = Sym0.ArrayData(iRnd).R
						AttractorIndex.Data.R = iLUT : AttractorIndex.Data.I = 0
						If m_OrbitalEquation.SharedResources.RandomNumberGenerator.NextDouble < Sym2.Data.R Then
							Sym1.Data.R = 0
						Else
							Sym1.Data.R = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(Sym3.Data.R)
						End If
						' CInt(True) is -1 in Visual Basic, so the flag becomes -1 or 0; it is
						' only ever tested against zero.
						Sym4.Data.R = CInt(CInt(m_OrbitalEquation.SharedResources.RandomNumberGenerator.NextDouble >= 0.5))
					Else
						Sym1.Data.R -= 1
					End If

					c = Sym5
					If Sym4.Data.R <> 0.0# Then c = Sym6
					' Each generator occupies four consecutive entries A to D, so attractor index
					' 2 reads entries 8 to 11.
					pos = 4 * CInt(AttractorIndex.Data.R)
					m0.A = c.ArrayData(pos + 0)
					m0.B = c.ArrayData(pos + 1)
					m0.C = c.ArrayData(pos + 2)
					m0.D = c.ArrayData(pos + 3)
					Z.Data = m0.ForwardTransform(Z.Data)

				Case EquationType.InlineMobiusTransformation
					Dim iLimit, iRnd, iLUT As Integer
					Dim c As ComplexSymbol
					Dim m0 As MobiusTransform
					Dim pos As Integer

					If Sym1.Data.R = 0 Then
						iLimit = Sym0.ArrayDim1
						iRnd = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(iLimit)
						iLUT = Sym0.ArrayData(iRnd).R
						AttractorIndex.Data.R = iLUT : AttractorIndex.Data.I = 0
						If m_OrbitalEquation.SharedResources.RandomNumberGenerator.NextDouble < Sym2.Data.R Then
							Sym1.Data.R = 0
						Else
							Sym1.Data.R = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(Sym3.Data.R)
						End If
					Else
						Sym1.Data.R -= 1
					End If

					c = Sym4
					pos = 4 * CInt(AttractorIndex.Data.R)
					m0.A = c.ArrayData(pos + 0)
					m0.B = c.ArrayData(pos + 1)
					m0.C = c.ArrayData(pos + 2)
					m0.D = c.ArrayData(pos + 3)
					Z.Data = m0.ForwardTransform(Z.Data)

				' Same chaining scheme as above. Sym9 holds the chosen index and Sym10 maps it to
				' an attractor, where a negative value keeps the previous attractor. Index 0
				' applies the Möbius m, indices below count apply affine rows, and later indices
				' snap to lines.
				Case EquationType.InlineMobiusDragonIFS
					Dim d, m, k, iSym0 As Integer
					Dim pLine As Integer

					If Sym1.Data.R = 0 Then
						If m_OrbitalEquation.SharedResources.RandomNumberGenerator.NextDouble < Sym2.Data.R Then
							Sym1.Data.R = 0
						Else
							Sym1.Data.R = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(Sym3.Data.R)
						End If

						iSym0 = Sym0.ArrayDim1
						d = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(iSym0)
						m = Sym0.ArrayData(d).R
						Sym9.Data.R = m
						k = Sym10.ArrayData(m).R
						If k >= 0 Then
							AttractorIndex.Data.R = k : AttractorIndex.Data.I = 0
						End If
					Else
						Sym1.Data.R -= 1
					End If
					' The imaginary half of d is added here and subtracted at the end, so every
					' transform acts on a vertically shifted coordinate.
					Z.Data.I += Sym4.Data.I / 2

					If Sym9.Data.R < Sym7.Data.R Then
						If Sym9.Data.R = 0 Then
							Dim m0 As MobiusTransform
							With Sym5 : m0.A = .ArrayData(0) : m0.B = .ArrayData(1) : m0.C = .ArrayData(2) : m0.D = .ArrayData(3) : End With
							Z.Data = m0.ForwardTransform(Z.Data)

						Else
							Dim c As ComplexSymbol = Sym6
							' Affine rows are six values: x' = a0·x + a1·y + a4 and y' = a2·x +
							' a3·y + a5. Index 1 uses row 0, and r holds the new x so that y'
							' still uses the old x.
							Dim p As Integer = 6 * (CInt(Sym9.Data.R) - 1)
							Dim r As Double
							r = c.ArrayData(p + 0).R * Z.Data.R + c.ArrayData(p + 1).R * Z.Data.I + c.ArrayData(p + 4).R
							Z.Data.I = c.ArrayData(p + 2).R * Z.Data.R + c.ArrayData(p + 3).R * Z.Data.I + c.ArrayData(p + 5).R
							Z.Data.R = r
						End If
					Else
						' Indices at or above count select line entries; with count 3, index 4
						' reads pLine(1). The chain is cleared, so the next step picks again.
						pLine = CInt(Sym9.Data.R) - CInt(Sym7.Data.R)
						Z.Data.I = Sym8.ArrayData(pLine).R
						Sym1.Data.R = 0
					End If
					Z.Data.I -= Sym4.Data.I / 2

				' Like the dragon case, but a coin flip chooses generator set 0 or 1, and k0 or k1
				' gives the attractor for that set.
				Case EquationType.InlineMobiusPatterns
					Dim d, m, iSym0 As Integer
					Dim pLine As Integer

					If Sym1.Data.R = 0 Then
						If m_OrbitalEquation.SharedResources.RandomNumberGenerator.NextDouble < Sym2.Data.R Then
							Sym1.Data.R = 0
						Else
							Sym1.Data.R = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(Sym3.Data.R)
						End If

						iSym0 = Sym0.ArrayDim1
						d = m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(iSym0)
						m = Sym0.ArrayData(d).R
						Sym4.Data.R = CInt(CInt(m_OrbitalEquation.SharedResources.RandomNumberGenerator.NextDouble >= 0.5))
						Sym9.Data.R = m
						Dim k As Integer
						If Sym4.Data.R <> 0.0# Then
							k = CInt(Sym10.ArrayData(m).R)
						Else
							k = CInt(Sym11.ArrayData(m).R)
						End If
						If k >= 0 Then
							AttractorIndex.Data.R = k : AttractorIndex.Data.I = 0
						End If
					Else
						Sym1.Data.R -= 1
					End If

					If Sym9.Data.R < Sym7.Data.R Then
						Dim c As ComplexSymbol = Sym5
						If Sym4.Data.R <> 0.0# Then c = Sym6
						Dim pos As Integer = 4 * CInt(Sym9.Data.R)
						Dim m0 As MobiusTransform
						With c
							m0.A = .ArrayData(pos + 0)
							m0.B = .ArrayData(pos + 1)
							m0.C = .ArrayData(pos + 2)
							m0.D = .ArrayData(pos + 3)
						End With
						Z.Data = m0.ForwardTransform(Z.Data)
					Else
						pLine = CInt(Sym9.Data.R) - CInt(Sym7.Data.R)

						With Sym8.ArrayData(pLine)
							If Sym4.Data.R = 0.0# Then Z.Data = mR1.ForwardTransform(Z.Data)
							If .R = 0.0# Then
								Z.Data.I = .I
							Else
								Z.Data.R = .I
							End If
							If Sym4.Data.R = 0.0# Then Z.Data = mR0.ForwardTransform(Z.Data)
							Sym1.Data.R = 0
						End With
					End If

				' Transform 2 scatters a point in a strip, and other transforms apply the s0
				' pre-affine, then the elliptic map (Transform 0) or the splits map, then the s1
				' post-affine.
				Case EquationType.InlineEllipticSplitsIFS
					Dim Transform As Integer
					With Sym0
						Transform = CInt(Sym0.ArrayData(m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(.ArrayDim1)).R)
					End With

					If Transform = 2 Then
						With m_OrbitalEquation.SharedResources.RandomNumberGenerator
							Dim u, v As Double
							' The small epsilon keeps the random range non-empty when Z.I is 0. v
							' is uniform in ±(|y|+ε), and u spans ±Val0 or a tapered width that
							' grows with |v| and is capped at 1.
							v = Math.Abs(Z.Data.I) + 0.000000000001
							v = -v + (v + v) * .NextDouble()
							If Bool0 Then
								u = Math.Min(.NextDouble() * Val0 * Math.Abs(v), 1.0#) + 0.000000000001
								If Bool1 Then
									u = -u + (u + u) * .NextDouble()
								ElseIf .NextBoolean Then
									u = -u
								End If
							Else
								If Bool1 Then
									u = .NextDouble() * Val0 + 0.000000000001
								Else
									u = Val0
								End If
								u = -u + (u + u) * .NextDouble()
							End If
							Z.Data.R = u : Z.Data.I = v
						End With
						AttractorIndex.Data.R = 0 : AttractorIndex.Data.I = 0

					Else
						Dim pos As Integer = 6 * Transform
						With Sym1
							Dim r As Double
							r = .ArrayData(pos + 0).R * Z.Data.R + .ArrayData(pos + 1).R * Z.Data.I + .ArrayData(pos + 4).R
							Z.Data.I = .ArrayData(pos + 2).R * Z.Data.R + .ArrayData(pos + 3).R * Z.Data.I + .ArrayData(pos + 5).R
							Z.Data.R = r
						End With
						If Transform = 0 Then
							With Z.Data
								' d1 works out to half the sum of the distances from z to +1 and
								' -1. For z=0, d1=1, d2=(0,1) and d0.I=log(1)=0, so the result is
								' (0,0).
								d0.R = .R * .R + .I * .I + 1.0#
								d0.I = 2 * .R
								d1.R = 0.5 * (Math.Sqrt(d0.R + d0.I) + Math.Sqrt(d0.R - d0.I))
								d2.R = .R / d1.R : d2.I = 1.0# - d2.R * d2.R
								' Negative values from rounding are clamped to 0 before the square
								' root, so NaN never appears here.
								If d2.I < 0.0# Then d2.I = 0 Else d2.I = Math.Sqrt(d2.I)
								d0.I = d1.R - 1.0#
								If d0.I < 0.0# Then d0.I = 0 Else d0.I = Math.Sqrt(d0.I)
								d0.I = Math.Log(d1.R + d0.I)
								' The sign of the original y is carried onto the log term, so the
								' upper and lower half-planes map to opposite signs.
								If .I <= 0.0# Then d0.I = -d0.I
								With Z
									.Data.R = Val1 * Math.Atan2(d2.R, d2.I) / (0.5 * Math.PI)
									.Data.I = Val1 * d0.I / (0.5 * Math.PI)
								End With
							End With

						Else
							' Pushes the point away from the axes; x=0 counts as positive. For
							' z=(0.5,-0.2) with SplitsX=SplitsY=1, d0=(1.5,-1.2), which is then
							' blended as LinearW·z + SplitsW·d0.
							If Z.Data.R >= 0.0# Then
								d0.R = Z.Data.R + Val4
							Else
								d0.R = Z.Data.R - Val4
							End If
							If Z.Data.I >= 0.0# Then
								d0.I = Z.Data.I + Val5
							Else
								d0.I = Z.Data.I - Val5
							End If

							With Z
								.Data.R = Val2 * Z.Data.R + Val3 * d0.R
								.Data.I = Val2 * Z.Data.I + Val3 * d0.I
							End With
						End If

						With Z
							Dim r As Double
							r = Sym2.ArrayData(pos + 0).R * .Data.R + Sym2.ArrayData(pos + 1).R * .Data.I + Sym2.ArrayData(pos + 4).R
							.Data.I = Sym2.ArrayData(pos + 2).R * .Data.R + Sym2.ArrayData(pos + 3).R * .Data.I + Sym2.ArrayData(pos + 5).R
							.Data.R = r
						End With

						If Transform <> 0 Then
							Transform = Int0
						End If

						' Keeps half of the previous attractor, rounded down by Int, and adds the
						' new one. With previous 5 and HighBit 4 the result is 4+2=6; Transform 0
						' gives 0+2=2.
						AttractorIndex.Data.R = Transform + Int(AttractorIndex.Data.R / 2) : AttractorIndex.Data.I = 0
					End If

				Case EquationType.InlineAffineTransformation0
					Dim Transform As Integer
					With Sym0
						' The transform count comes from Sym0's real part, so Transform falls in 0
						' to count-1 and selects six-value row 6·Transform of Sym1.
						Transform = CInt(m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(.Data.R))
					End With
					Dim pos As Integer = 6 * Transform
					AttractorIndex.Data.R = Transform : AttractorIndex.Data.I = 0 : With Z : Dim r As Double : With Sym1 : r = .ArrayData(pos + 0).R * Z.Data.R + .ArrayData(pos + 1).R * Z.Data.I + .ArrayData(pos + 4).R : Z.Data.I = .ArrayData(pos + 2).R * Z.Data.R + .ArrayData(pos + 3).R * Z.Data.I + .ArrayData(pos + 5).R : End With : Z.Data.R = r : End With

				Case EquationType.InlineAffineTransformation1
					Dim Transform, pos As Integer
					With Sym0
						' Transform is drawn through the LUT, so repeated LUT entries weight how
						' often each row is chosen.
						Transform = CInt(.ArrayData(m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(.ArrayDim1)).R)
					End With
					pos = 6 * Transform
					AttractorIndex.Data.R = Transform : AttractorIndex.Data.I = 0 : With Z : Dim r As Double : With Sym1 : r = .ArrayData(pos + 0).R * Z.Data.R + .ArrayData(pos + 1).R * Z.Data.I + .ArrayData(pos + 4).R : Z.Data.I = .ArrayData(pos + 2).R * Z.Data.R + .ArrayData(pos + 3).R * Z.Data.I + .ArrayData(pos + 5).R : End With : Z.Data.R = r : End With

				Case EquationType.InlineAffineTransformation2
					Dim pos, Transform As Integer
					With Sym0
						Transform = CInt(.ArrayData(m_OrbitalEquation.SharedResources.RandomNumberGenerator.Next(.ArrayDim1)).R)
					End With
					pos = 6 * Transform
					With Z : Dim r As Double : With Sym1 : r = .ArrayData(pos + 0).R * Z.Data.R + .ArrayData(pos + 1).R * Z.Data.I + .ArrayData(pos + 4).R : Z.Data.I = .ArrayData(pos + 2).R * Z.Data.R + .ArrayData(pos + 3).R * Z.Data.I + .ArrayData(pos + 5).R : End With : Z.Data.R = r : End With
					' The step is pre-affine, then all transformations, then post-affine. If
					' ApplyAll reports failure, Z becomes NaN instead of taking the post-affine
					' step.
					If TransArray.ApplyAll(Z.Data) Then
						With Z : Dim r As Double : With Sym2 : r = .ArrayData(pos + 0).R * Z.Data.R + .ArrayData(pos + 1).R * Z.Data.I + .ArrayData(pos + 4).R : Z.Data.I = .ArrayData(pos + 2).R * Z.Data.R + .ArrayData(pos + 3).R * Z.Data.I + .ArrayData(pos + 5).R : End With : Z.Data.R = r : End With
					Else
						Z.Data = ComplexConstants.ComplexNaN
					End If
					' The attractor comes from the index table at the chosen transform, not from
					' the transform number itself.
					AttractorIndex.Data.R = Sym3.ArrayData(Transform).R : AttractorIndex.Data.I = 0

				Case EquationType.InlineAffineTransformation3
					Dim pos, Transform As Integer

					With m_OrbitalEquation.SharedResources.RandomNumberGenerator
						' Transform 0 is chosen with probability Weight, otherwise 1; only that
						' single transformation is applied, through Apply.
						If .NextDouble < Sym0.Data.R Then
							Transform = 0
						Else
							Transform = 1
						End If
					End With

					pos = 6 * Transform

					With Z : Dim r As Double : With Sym1 : r = .ArrayData(pos + 0).R * Z.Data.R + .ArrayData(pos + 1).R * Z.Data.I + .ArrayData(pos + 4).R : Z.Data.I = .ArrayData(pos + 2).R * Z.Data.R + .ArrayData(pos + 3).R * Z.Data.I + .ArrayData(pos + 5).R : End With : Z.Data.R = r : End With
					If TransArray.Apply(Transform, Z.Data) Then
						With Z : Dim r As Double : With Sym2 : r = .ArrayData(pos + 0).R * Z.Data.R + .ArrayData(pos + 1).R * Z.Data.I + .ArrayData(pos + 4).R : Z.Data.I = .ArrayData(pos + 2).R * Z.Data.R + .ArrayData(pos + 3).R * Z.Data.I + .ArrayData(pos + 5).R : End With : Z.Data.R = r : End With
					Else
						Z.Data = ComplexConstants.ComplexNaN
					End If
					' Transform 1 is renumbered to HighBit before mixing with half of the previous
					' attractor, as in the elliptic case.
					If Transform = 1 Then
						Transform = CInt(Sym3.Data.R)
					End If
					AttractorIndex.Data.R = Transform + Int(AttractorIndex.Data.R / 2) : AttractorIndex.Data.I = 0

				Case EquationType.InlineTestPatternSquare, EquationType.InlineTestPatternRound
					If Type = EquationType.InlineTestPatternSquare Then
						Dim l As Integer
						Dim f, w, rr, ri As Double
						' Square pattern: rr runs along [-l,l] and ri sits on an integer line from
						' -l to l, jittered by ±w. A coin flip swaps the two to draw horizontal or
						' vertical lines, scaled by f.
						l = CInt(Sym0.Data.R) : f = Sym1.Data.R : w = Sym2.Data.R
						With m_OrbitalEquation.SharedResources.RandomNumberGenerator
							rr = -l + (l + l) * .NextDouble()
							ri = .Next(-l, l + 1) + -w + (w + w) * .NextDouble()
							If .NextDouble() < 0.5 Then
								Z.Data.R = f * rr : Z.Data.I = f * ri
							Else
								Z.Data.R = f * ri : Z.Data.I = f * rr
							End If
						End With
					Else
						' Round pattern: the ring count is read from Sym1 and the scale from Sym2.
						' Half the points land on rings of radius 1 to that count, jittered by ±w,
						' at a random angle; the rest land on spokes.
						Dim l As Integer = CInt(Sym0.Data.R)
						Dim F As Integer = CInt(Sym1.Data.R)
						Dim c As Double = Sym2.Data.R
						Dim w As Double = Sym3.Data.R
						Dim rr, ri As Double
						With m_OrbitalEquation.SharedResources.RandomNumberGenerator
							If .NextDouble() < 0.5 Then
								rr = .Next(1, F + 1) + -w + (w + w) * .NextDouble() : ri = (2.0# * Math.PI) * .NextDouble()
							Else
								' Spoke angle jitter is ±atan2(w, rr), so a spoke keeps a width of
								' about w as the radius rr grows.
								rr = 1.0# + (F - 1) * .NextDouble() : Dim rMid As Double = Math.Atan2(w, rr) : ri = .Next(l) * ((2.0# * Math.PI) / l) + -rMid + (rMid + rMid) * .NextDouble()
							End If
							Z.Data.R = c * rr * Math.Cos(ri) : Z.Data.I = c * rr * Math.Sin(ri)
						End With
					End If

					' Quadrant attractor: y>0 with x>0 gives 0, y>0 with x≤0 gives 1, y≤0 with x<0
					' gives 2, and otherwise 3. For example, (-1,-1) gives 2 and (0,0) gives 3.
					With Z
						If .Data.I > 0 Then
							If .Data.R > 0 Then
								AttractorIndex.Data.R = 0
							Else
								AttractorIndex.Data.R = 1
							End If
						Else
							If .Data.R < 0 Then
								AttractorIndex.Data.R = 2
							Else
								AttractorIndex.Data.R = 3
							End If
						End If
						AttractorIndex.Data.I = 0
					End With
			End Select
		End Sub

	End Class
	''' <summary>
	''' Set by Solidify from InlineOrbitEquation, and only after a successful compile.
	''' </summary>
	Public IsInline As Boolean
	Public InlineOrbitEquation As New InlineOrbitEquationInfo()

#End Region


#Region "OrbitalEquationEditorNode"

	''' <summary>
	''' Caches the editor through a key held by the fractal. The first CreateEditor builds and
	''' registers it, and later calls fetch it and refresh its display.
	''' </summary>
	Friend Class OrbitalEquationEditorNode
		Implements MiveNex.Utilities.IPropertiesEditorNode

		Private m_Fractal As Fractal
		Private m_OrbitalEquation As OrbitalEquation
		''' <summary>
		''' -1 means no editor has been registered with the fractal yet.
		''' </summary>
		Private m_Key As Integer = -1

		Public Sub New(ByVal f As Fractal, ByVal orbitalEquation As OrbitalEquation)
			m_Fractal = f
			m_OrbitalEquation = orbitalEquation
		End Sub

		Private Function Children() As MiveNex.Utilities.IPropertiesEditorNode() Implements MiveNex.Utilities.IPropertiesEditorNode.Children
			Return m_OrbitalEquation.Instructions.Editors(m_Fractal)
		End Function

		Private Function CreateEditor(ByVal container As MiveNex.Utilities.IPropertiesEditorContainer) As MiveNex.Utilities.IPropertiesEditor Implements MiveNex.Utilities.IPropertiesEditorNode.CreateEditor
			Dim editor As OrbitalEquationEditor

			If m_Key < 0 Then
				editor = New OrbitalEquationEditor(container, m_OrbitalEquation)
				m_Key = m_Fractal.AddPropertiesEditor(editor)
			Else
				editor = CType(m_Fractal.GetPropertiesEditor(m_Key), OrbitalEquationEditor)
				editor.UpdateForDisplay()
			End If

			Return editor
		End Function

		Private Function Label() As String Implements MiveNex.Utilities.IPropertiesEditorNode.Label
			Return "Orbital Equation: " & m_OrbitalEquation.Title
		End Function
		Public Function IsInstructionsEditor() As Boolean Implements MiveNex.Utilities.IPropertiesEditorNode.IsInstructionsEditor
			Return True
		End Function
		Public Function HelpPath() As String Implements MiveNex.Utilities.IPropertiesEditorNode.HelpPath
			Return "program\orbeqn.htm"
		End Function
		Public Sub ReleaseEditor(ByVal editor As MiveNex.Utilities.IPropertiesEditor) Implements MiveNex.Utilities.IPropertiesEditorNode.ReleaseEditor
		End Sub
	End Class

#End Region

	Public Const ElementName As String = "OrbitalEquation"
	Private Const Default_Optimize As Boolean = True
	Private Const Default_SingleAttractor As Boolean = False
	Private Const Default_ZInitMin As String = "0"

	''' <summary>
	''' Declared before the sections so that, with initializers running in textual order, it exists
	''' when their ComplexExpr objects are built.
	''' </summary>
	Public SharedResources As New SharedResources(False)

#Region "Compile Cycle"

	Public CommentProcessingSection As New ProcessingInstructions.ProcessingSection("comment:")
	Public MacrosProcessingSection As New ProcessingInstructions.ProcessingSection("macros:")
	Public GlobalProcessingSection As New ProcessingInstructions.ProcessingSection("global:", New ComplexExpr(SharedResources))
	Public InitializeProcessingSection As New ProcessingInstructions.ProcessingSection("initialize:", New ComplexExpr(SharedResources))
	Public IterateProcessingSection As New ProcessingInstructions.ProcessingSection("iterate:", New ComplexExpr(SharedResources))
	Public PropertiesProcessingSection As New ProcessingInstructions.ProcessingSection("properties:")

	''' <summary>
	''' Order fixes the indices: 4 is the iterate section (primary) and 1 is the macros section.
	''' </summary>
	Private m_Section() As ProcessingInstructions.ProcessingSection = {CommentProcessingSection, MacrosProcessingSection, GlobalProcessingSection, InitializeProcessingSection, IterateProcessingSection, PropertiesProcessingSection}
	Private m_PrimarySectionIndex As Integer = 4
	Private m_MacrosSectionIndex As Integer = 1
	Private m_Fractal As Fractal
	Private m_HyperbolicTiling As New HyperbolicTiling()

	Private m_IsValid As Boolean

	''' <summary>
	''' Adapts an OrbitalEquationArray to the generic object library interface; the clipboard is
	''' shared by every accessor.
	''' </summary>
	Public Class ObjectAccessor
		Implements IObjectAccessor

		Public Shared ObjectClipboard As New MiveNex.Utilities.ObjectClipboard()
		Public Sub New(ByVal objs As OrbitalEquationArray)
			m_Objects = objs
		End Sub

		Private WithEvents m_Objects As OrbitalEquationArray

		Public Function Clipboard() As MiveNex.Utilities.ObjectClipboard Implements IObjectAccessor.Clipboard
			Return ObjectClipboard
		End Function

		Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
			Return New OrbitalEquationControl()
		End Function
		''' <summary>
		''' New equations get a fresh Guid and reset instructions, so they never match an existing
		''' Id.
		''' </summary>
		Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
			Dim OrbitalEquation As New OrbitalEquation()
			OrbitalEquation.Id = System.Guid.NewGuid()
			OrbitalEquation.Instructions.Reset()
			Return OrbitalEquation
		End Function

		Public Function Objects() As System.Collections.ArrayList Implements IObjectAccessor.Objects
			Return m_Objects
		End Function

		Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
			m_Objects.Save()
		End Sub

		''' <summary>
		''' Writes the given objects into a new array bound to path, separate from m_Objects.
		''' </summary>
		Public Sub SaveToFile(ByVal path As String, ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.SaveToFile
			Dim OrbitalEquations As New OrbitalEquationArray(path)
			OrbitalEquations.AddRange(objs)
			OrbitalEquations.Save()
		End Sub
		Public Function BuiltInObjects() As System.Collections.ArrayList Implements IObjectAccessor.BuiltInObjects
			Return OrbitalEquationArray.BuiltInEquations()
		End Function
		Public Function ObjectId(ByVal obj As Object) As System.Guid Implements IObjectAccessor.ObjectId
			Return CType(obj, OrbitalEquation).Id
		End Function
		Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
			CType(obj, OrbitalEquation).Id = System.Guid.NewGuid()
		End Sub
		Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
			Return CType(obj, OrbitalEquation).Title
		End Function
		Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
			CType(obj, OrbitalEquation).Title = title
		End Sub
		Public Function Path() As String Implements IObjectAccessor.Path
			Return m_Objects.Path()
		End Function
		''' <summary>
		''' Chooses the display name by reference identity with the two well-known arrays, falling
		''' back to the file's base name.
		''' </summary>
		Public Function Name() As String Implements IObjectAccessor.Name
			If m_Objects Is OrbitalEquationArray.MyEquations Then
				Return "My Orbital Equations"
			ElseIf m_Objects Is OrbitalEquationArray.BuiltInEquations Then
				Return "Built-in Orbital Equations"
			Else
				Return MiveNex.Utilities.CommonTools.BaseName(Path()) & " [Orbital Equations]"
			End If
		End Function
		Public Sub ResetObjects(ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.ResetObjects
			m_Objects.Clear()
			m_Objects.AddRange(objs)
		End Sub
		Public Event ObjectsSaved() Implements IObjectAccessor.ObjectsSaved
		''' <summary>
		''' Relays the array's Saved event through the interface event.
		''' </summary>
		Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Objects.Saved
			RaiseEvent ObjectsSaved()
		End Sub
	End Class

#End Region


#Region "Interface to Compiler"

	Private Function Type() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
		Return ProcessingInstructions.OwnerType.OrbitalEquation
	End Function

	Private Function Name() As String Implements IProcessingInstructionsOwner.Name
		' Type here is the owner-type function, so for example the result reads "OrbitalEquation
		' 'My Orbital Equation'".
		Return Type.ToString & " '" & Title & "'"
	End Function

	Private Function Data() As Object Implements IProcessingInstructionsOwner.Data
		Return Me
	End Function

	Private Function HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
		Return ""
	End Function

#End Region


#Region "IProcessingInstructionsOwner Interface"

	''' <summary>
	''' The name is compared case-insensitively. errorText is set before validation, so every
	''' rejection leaves an explanation. Exit Try skips the assignment, leaving result False, and
	''' out-of-range values such as 40000 make CShort throw, which the empty Catch also turns into
	''' False. "Orbits" is accepted with no effect.
	''' </summary>
	Public Function OverrideValue(ByVal name As String, ByVal value As ComplexNumber, ByRef errorText As String) As Boolean
		Dim result As Boolean

		Try
			Dim minCount, maxCount As Short
			Select Case name.ToLower()
				Case "Orbits".ToLower()
					result = True

				Case "MinCount".ToLower()
					errorText = "value must be an integer greater than or equal to 0 and less than 32767"
					minCount = CShort(value.R) : If minCount < 0 OrElse minCount >= Short.MaxValue Then Exit Try
					m_Fractal.MinCount = minCount
					result = True

				Case "MaxCount".ToLower()
					errorText = "value must be an integer greater than or equal to 1 and less than 32767"
					maxCount = CShort(value.R) : If maxCount < 1 OrElse maxCount >= Short.MaxValue Then Exit Try
					m_Fractal.MaxCount = maxCount
					result = True

				Case Else
					errorText = "unknown value"
			End Select

		Catch
		End Try

		Return result
	End Function

#End Region

End Class

End Namespace
