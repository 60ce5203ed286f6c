' Holds an L-system as a title plus instruction text, compiles that text into an axiom command
' list, a turn-angle count and per-letter rewrite rules, and draws it by expanding those rules
' recursively to a requested order. Load, Save, Copy, Clone and Equals deal only with Title and
' Instructions, so Compile must run after loading or cloning and before Draw or ComputeBounds.
' Compile reads each line, and CreateSystemCommands turns each right-hand side into
' ILSystemCommand objects. Draw passes the axiom to ProcessCommands, which executes leaf commands
' on a LSystemStateStack built from the display and the angle count. ComputeBounds makes a trial
' pass into an LSystemScale to get the extent, the color range and the step total that later Draw
' calls use for progress.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Geometry

''' <summary>
''' The LinkDemand requires the immediate caller to carry the strong-name identity given by this
''' public key.
''' </summary>
<System.Security.Permissions.StrongNameIdentityPermission(System.Security.Permissions.SecurityAction.LinkDemand, PublicKey:= _
    "002400000480000094000000060200000024000052534131000400000100010055CAFD" & _
    "11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B8" & _
    "0824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7" & _
    "C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516B" & _
    "AC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")> _
Public Class LSystem
    Implements System.ICloneable

#Region "Private Constants"

    ''' <summary>
    ''' Both forms of each directive are six characters long, so ProcessAxiom and ProcessAngle cut
    ''' the Directive1 length off either form.
    ''' </summary>
    Private Const AngleDirective1 As String = "Angle "
    Private Const AxiomDirective1 As String = "Axiom "
    Private Const AngleDirective2 As String = "Angle="
    Private Const AxiomDirective2 As String = "Axiom="

    ''' <summary>
    ''' Angle count used when the instructions contain no Angle line; Compile restores it on every
    ''' run.
    ''' </summary>
    Private Const DefaultAngleCount As Int32 = 4

#End Region

#Region "Public Constants and Fields"

    Public Title As String
    Public Instructions As String

    Public Const ElementName As String = "LSystem"

    ''' <summary>
    ''' StepCount counts the commands visited by the latest Draw, at every expansion level;
    ''' StepTotal is the count from the last ComputeBounds pass, and zero means no total is known
    ''' yet.
    ''' </summary>
    Public StepCount As Int32
    Public StepTotal As Int32

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' These three fields are filled only by Compile and read by Draw and ProcessCommands.
    ''' </summary>
    Private m_Angle As Int32
    Private m_Axiom As LSystemCommands
    Private m_Symbols As LSystemSymbols

#End Region

#Region "Public Constructors"

    Public Sub New(ByVal source As LSystem)

        Copy(source)

    End Sub

    Public Sub New(ByVal title As String, ByVal instructions As String)

        Me.Title = title
        Me.Instructions = instructions

    End Sub

#End Region

#Region "Public Methods and Functions"

    ''' <summary>
    ''' Expects the reader to be on an LSystem element: reads its Title attribute, then requires the
    ''' next node to be an Instructions element whose CDATA becomes Instructions; any other layout
    ''' throws.
    ''' </summary>
    Public Sub Load(ByVal xtr As XmlTextReaderEx)

        If xtr.IsElement(ElementName) Then
            Title = xtr.GetAttribute("Title")
            xtr.Read()
            If xtr.IsElement("Instructions") Then
                Instructions = xtr.LoadCDATA()
            Else
                Throw New Exception("bad file format")
            End If
            xtr.Read()
        Else
            Throw New Exception("bad file format")
        End If

    End Sub

    ''' <summary>
    ''' Writes the same element, attribute and CDATA layout that Load reads back.
    ''' </summary>
    Public Sub Save(ByVal xtw As XmlTextWriterEx)

        xtw.WriteStartElement(ElementName)
        xtw.WriteAttributeString("Title", Title)
        xtw.WriteStartElement("Instructions")
        xtw.SaveCDATA(Instructions)
        xtw.WriteEndElement()
        xtw.WriteEndElement()

    End Sub

    Public Overloads Overrides Function ToString() As String
        Return Title
    End Function

#End Region

#Region "Public Clone and Copy Methods"

    ''' <summary>
    ''' Only the source text is copied, not the compiled axiom, angle or rules, so a copy must be
    ''' compiled before drawing.
    ''' </summary>
    Public Sub Copy(ByVal source As LSystem)

        Title = source.Title
        Instructions = source.Instructions

    End Sub

    ''' <summary>
    ''' Compares only Title and Instructions; target must not be Nothing, since its fields are read
    ''' directly.
    ''' </summary>
    Overloads Function Equals(ByVal target As LSystem) As Boolean

        If Not Me.Title = target.Title OrElse Not Me.Instructions = target.Instructions Then Return False
        Return True

    End Function

    Public Function Clone() As LSystem

        Clone = New LSystem(Me)

    End Function

    Private Function System_ICloneable_Clone() As Object Implements System.ICloneable.Clone

        Return Clone()

    End Function

#End Region

#Region "Compilation"

    ''' <summary>
    ''' Rebuilds all compiled state from Instructions and returns True on success; on any exception
    ''' it reports through DebugOutput.Alert and falls out, returning the default False.
    ''' </summary>
    Public Function Compile() As Boolean

        Try

            ' Lines are split on CR LF pairs only.
            Dim lns As String() = Split(Instructions, vbCrLf, -1, CompareMethod.Binary)

            StepCount = 0
            StepTotal = 0

            ' Resetting here keeps rules and axiom text from an earlier compile from being
            ' appended to.
            m_Symbols = New LSystemSymbols
            m_Axiom = Nothing
            m_Angle = LSystem.DefaultAngleCount

            For i As Int32 = 0 To lns.Length - 1

                Dim ln As String = lns(i)

                ' A semicolon starts a comment that runs to the end of the line, so "F=F+F ; grow"
                ' keeps only "F=F+F".
                Dim chComment As Int32 = ln.IndexOf(";"c)
                If chComment >= 0 Then
                    ln = ln.Substring(0, chComment)
                End If

                ln = ln.Trim()

                If ln.Length <> 0 Then
                    ' Directives are tested before rules, so a line starting with "Axiom " or
                    ' "Angle=" is never read as a rule for A.
                    If IsAxiom(ln) Then
                        ProcessAxiom(ln)
                    ElseIf IsAngle(ln) Then
                        ProcessAngle(ln)
                    Else
                        ProcessSymbol(ln)
                    End If
                End If

            Next i

            ' If no Axiom line appeared, m_Axiom is still Nothing, so this call throws and Compile
            ' returns False.
            m_Axiom.Solidfy()
            m_Symbols.Solidfy()

            Return True

        Catch ex As Exception

            DebugOutput.Alert(String.Format("An error occurred while compiling L-System '{0}' ({1}).", Title, ex.Message))

        End Try

    End Function

#End Region

#Region "Methods to Draw L-Systems"

    ''' <summary>
    ''' Runs a full Draw into an LSystemScale instead of a real display; on success it returns the
    ''' extent and color range through the ByRef arguments and keeps the step count for progress
    ''' reporting.
    ''' </summary>
    Public Function ComputeBounds( _
        ByVal controller As ITaskController, _
        ByRef bounds As RectangleR, _
        ByRef minColor As Int32, _
        ByRef maxColor As Int32, _
        ByVal order As Int32 _
        ) As Boolean

        Dim scale As LSystemScale = New LSystemScale()

        ' With StepTotal at zero, ProcessCommands only calls Yield during this trial pass, because
        ' the total is not yet known.
        StepTotal = 0

        If Draw(controller, scale, order) Then
            ' The trial pass visits exactly the commands a later Draw at the same order visits, so
            ' its StepCount is that Draw's total.
            StepTotal = StepCount
            bounds = scale.Bounds
            minColor = scale.MinColor
            maxColor = scale.MaxColor
            Return True
        End If

    End Function

    ''' <summary>
    ''' Order counts the axiom as level 1: order 1 executes the axiom as written, and order 3
    ''' expands rules twice, because order - 1 is passed on.
    ''' </summary>
    Public Function Draw( _
        ByVal controller As ITaskController, _
        ByVal display As ILSystemDisplay, _
        ByVal order As Int32) As Boolean

        Try

            StepCount = 0
            ProcessCommands(controller, m_Axiom, New LSystemStateStack(display, m_Angle), order - 1)

            Return True

        Catch ex As Exception

            DebugOutput.Alert(String.Format("An error occurred while processing L-System '{0}' ({1}).", Title, ex.Message))

        End Try

    End Function

    ''' <summary>
    ''' Walks a command list depth first: a command whose symbol has a rule is replaced by that
    ''' rule's commands one level deeper, and every other command executes on the shared state
    ''' stack. Example: axiom F, rule F=F+F, iOrder 1 expands F into F+F, whose commands then
    ''' execute at iOrder 0.
    ''' </summary>
    Private Sub ProcessCommands( _
        ByVal controller As ITaskController, _
        ByVal commands As LSystemCommands, _
        ByVal stateStack As LSystemStateStack, _
        ByVal iOrder As Int32)

        For i As Int32 = 0 To commands.CommandCount - 1

            Dim command As ILSystemCommand = commands.Command(i)
            Dim variableDef As LSystemCommands = m_Symbols.Commands(command.Symbol())
            ' Expansion stops when no rule exists for the symbol or the depth budget is used up.
            If variableDef Is Nothing OrElse iOrder <= 0 Then
                command.Execute(stateStack)
            Else
                ProcessCommands(controller, variableDef, stateStack, iOrder - 1)
            End If

            ' Progress is reported when StepCount is a multiple of 4096, including the very first
            ' step.
            If (StepCount And 4095) = 0 Then
                If StepTotal = 0 Then
                    controller.Yield()
                Else
                    ' The / operator gives a floating-point fraction: with StepTotal 8192, step
                    ' 4096 reports 0.5.
                    controller.Update(StepCount / StepTotal)
                End If
            End If

            StepCount += 1

        Next i

    End Sub

#End Region

#Region "RPN Parser"

    ''' <summary>
    ''' Parses one rule or axiom body left to right into commands. A digit run sets a repeat count
    ''' for the next turn command: "3+F-" yields TurnL(3), a draw, then TurnR(1).
    ''' </summary>
    Private Function CreateSystemCommands(ByVal s As String) As LSystemCommands

        Dim commands As New LSystemCommands
        Dim count As Int32 = 1
        Dim pos As Int32 = 0

        While pos < s.Length

            Dim command As ILSystemCommand = Nothing
            Dim ch As Char = s(pos)

            Select Case ch
                ' Spaces are skipped without creating a command, so a count survives them: "2 +"
                ' still turns by 2.
                Case ChrW(32) '" "
                    pos += 1
                Case "0"c To "9"c
                    ' GetInteger moves pos past the digits itself, so no pos += 1 is needed here.
                    count = GetInteger(s, pos, "<Count>")
                Case "+"c
                    pos += 1
                    command = New LSysCmd_TurnL(count)
                Case "-"c
                    pos += 1
                    command = New LSysCmd_TurnR(count)
                Case "|"c
                    pos += 1
                    command = New LSysCmd_Turn180()
                Case "\"c
                    pos += 1
                    ' The angle must follow the backslash directly as digits and dots, for example
                    ' "\30" or "\12.5".
                    command = New LSysCmd_RotateL(GetFloat(s, pos, ch))
                Case "/"c
                    pos += 1
                    command = New LSysCmd_RotateR(GetFloat(s, pos, ch))
                Case "!"c
                    pos += 1
                    command = New LSysCmd_Reverse()
                Case "F"c, "f"c
                    pos += 1
                    command = New LSysCmd_DrawByIndex()
                Case "G"c, "g"c
                    pos += 1
                    command = New LSysCmd_MoveByIndex()
                Case "D"c, "d"c
                    pos += 1
                    command = New LSysCmd_DrawByAngle()
                Case "M"c, "m"c
                    pos += 1
                    command = New LSysCmd_MoveByAngle()
                Case "["c
                    pos += 1
                    command = New LSysCmd_PushState()
                Case "]"c
                    pos += 1
                    command = New LSysCmd_PopState()
                ' Scale forms: "@0.5" scales by 0.5, "@I2" by 1/2, "@Q2" by the square root of 2,
                ' and "@IQ2" or "@QI2" by 1 divided by the square root of 2.
                Case "@"c
                    pos += 1
                    ' When "@" ends the string this index is past the end and throws, which
                    ' Compile catches.
                    ch = s(pos)
                    Select Case ch
                        Case "i"c, "I"c
                            pos += 1
                            ch = s(pos)
                            Select Case ch
                                Case "q"c, "Q"c
                                    pos += 1
                                    command = New LSysCmd_ScaleBy( _
                                        1 / Math.Sqrt(GetFloat(s, pos, ch)))
                                Case Else
                                    command = New LSysCmd_ScaleBy( _
                                        1 / GetFloat(s, pos, ch))
                            End Select
                        Case "q"c, "Q"c
                            pos += 1
                            ch = s(pos)
                            Select Case ch
                                Case "i"c, "I"c
                                    pos += 1
                                    command = New LSysCmd_ScaleBy( _
                                        1 / Math.Sqrt(GetFloat(s, pos, ch)))
                                Case Else
                                    command = New LSysCmd_ScaleBy( _
                                        Math.Sqrt(GetFloat(s, pos, ch)))
                            End Select
                        Case Else
                            command = New LSysCmd_ScaleBy( _
                                GetFloat(s, pos, ch))
                    End Select
                Case "C"c, "c"c
                    pos += 1
                    command = New LSysCmd_ChangeColor(GetInteger(s, pos, ch))
                Case "<"c
                    pos += 1
                    command = New LSysCmd_IncrementColor(GetInteger(s, pos, ch))
                Case ">"c
                    pos += 1
                    command = New LSysCmd_DecrementColor(GetInteger(s, pos, ch))
                ' Letters C, D, F, G and M in either case are taken above, so only the other
                ' letters become LSysCmd_Symbol placeholders.
                Case Else
                    pos += 1
                    If Not IsLetter(ch) Then _
                        RaiseSyntaxError("invalid character '" & ch & "'")
                    command = New LSysCmd_Symbol(ch)
            End Select

            If Not command Is Nothing Then
                commands.Add(command)
                ' Any command resets the count, so "3F+" gives a draw and then TurnL(1).
                count = 1
            End If

        End While

        Return commands

    End Function

    ''' <summary>
    ''' Reads a run of digits and dots starting at pos, leaves pos on the first other character, and
    ''' parses it with invariant culture so "1.5" works under any locale; a run such as "1.2.3"
    ''' fails in Double.Parse.
    ''' </summary>
    Private Function GetFloat(ByVal s As String, ByRef pos As Int32, ByVal sym As String) As Double

        Dim start As Int32 = pos
        While pos < s.Length
            If Not IsDigitOrDecimal(s.Chars(pos)) Then Exit While
            pos += 1
        End While
        Dim length As Int32 = pos - start
        If length = 0 Then RaiseSyntaxError("missing number found while processing '" & sym & "'")
        Return Double.Parse(s.Substring(start, length), System.Globalization.CultureInfo.InvariantCulture)

    End Function

    ''' <summary>
    ''' Same scan as GetFloat but digits only; a run too large for Int32 throws an OverflowException
    ''' in Int32.Parse.
    ''' </summary>
    Private Function GetInteger(ByVal s As String, ByRef pos As Int32, ByVal sym As String) As Int32

        Dim start As Int32 = pos
        While pos < s.Length
            If Not IsDigit(s.Chars(pos)) Then Exit While
            pos += 1
        End While
        Dim length As Int32 = pos - start
        If length = 0 Then RaiseSyntaxError("missing number found while processing '" & sym & "'")
        Return Int32.Parse(s.Substring(start, length))

    End Function

    ''' <summary>
    ''' True when every character is a digit, so "0" passes and an empty string passes as well.
    ''' </summary>
    Private Function IsPositiveInteger(ByVal s As String) As Boolean

        For i As Int32 = 0 To s.Length - 1
            If Not IsDigit(s.Chars(i)) Then Return False
        Next i
        Return True

    End Function

    ''' <summary>
    ''' Accepts only ASCII letters a to z in either case, lowering the character before taking its
    ''' offset from "a".
    ''' </summary>
    Private Function IsLetter(ByVal c As Char) As Boolean

        Dim x As Int32 = Asc(Char.ToLower(c)) - Asc("a"c)
        If x < 0 OrElse x >= 26 Then Return False
        Return True

    End Function

    Private Function IsDigit(ByVal c As Char) As Boolean

        Dim x As Int32 = Asc(c) - Asc("0"c)
        If x < 0 OrElse x > 9 Then Return False
        Return True

    End Function

    Private Function IsDigitOrDecimal(ByVal c As Char) As Boolean

        If c = "."c Then Return True
        Dim x As Int32 = Asc(c) - Asc("0"c)
        If x < 0 OrElse x > 9 Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Case-insensitive test for either "Axiom " or "Axiom=" at the start of the trimmed line.
    ''' </summary>
    Private Function IsAxiom(ByVal s As String) As Boolean

        If Not StringMatch(s, 0, AxiomDirective1) AndAlso Not StringMatch(s, 0, AxiomDirective2) Then Return False
        Return True

    End Function

    Private Function IsAngle(ByVal s As String) As Boolean

        If Not StringMatch(s, 0, AngleDirective1) AndAlso Not StringMatch(s, 0, AngleDirective2) Then Return False
        Return True

    End Function

    Private Sub ProcessAxiom(ByVal s As String)

        Dim value As String = s.Substring(AxiomDirective1.Length).Trim()
        ' Several Axiom lines are joined in order: "Axiom F" followed by "Axiom +F" acts as "F+F".
        If Not m_Axiom Is Nothing Then
            m_Axiom.Append(CreateSystemCommands(value))
        Else
            m_Axiom = CreateSystemCommands(value)
        End If

    End Sub

    Private Sub ProcessAngle(ByVal s As String)

        Dim value As String = s.Substring(AngleDirective1.Length).Trim()
        If Not IsPositiveInteger(value) Then _
            RaiseSyntaxError("Angle must be a positive integer")
        ' An empty value passes IsPositiveInteger but fails here, and Compile reports the error.
        m_Angle = Integer.Parse(value)

    End Sub

    ''' <summary>
    ''' Splits "F = F+F" at the first "=" into the letter F and the body "F+F", checks the letter,
    ''' and stores or extends that letter's rule.
    ''' </summary>
    Private Sub ProcessSymbol(ByVal s As String)

        Dim iEqual As Int32 = s.IndexOf("="c)
        If iEqual < 0 Then
            RaiseSyntaxError("badly formed statement '" & s & "'")
        Else
            Dim symbol As String = s.Substring(0, iEqual).Trim()
            Dim value As String = s.Substring(iEqual + 1).Trim()
            If symbol.Length <> 1 Then
                RaiseSyntaxError("'" & symbol & "' variables must be a single letter")
            End If
            Dim ch As Char = symbol.Chars(0)
            If Not IsLetter(ch) Then
                RaiseSyntaxError("'" & symbol & "' variables must be a single letter")
            End If
            ' C is reserved because CreateSystemCommands always parses it as a color command, so a
            ' rule for it could never be applied.
            If ch = "c"c OrElse ch = "C"c Then
                RaiseSyntaxError("'c' and 'C' are reserved and may not be variables")
            End If
            Dim index As Int32 = LSystemSymbols.Index(ch)
            ' Repeating a rule for the same letter appends the new body to the existing one.
            If Not m_Symbols.Commands(index) Is Nothing Then
                m_Symbols.Commands(index).Append(CreateSystemCommands(value))
            Else
                m_Symbols.Commands(index) = CreateSystemCommands(value)
            End If
        End If

    End Sub

    Private Overloads Function StringMatch(ByVal s As String, ByVal stringToMatch As String) As Boolean

        Return String.Compare(s, stringToMatch, True) = 0

    End Function

    ''' <summary>
    ''' Case-insensitive test that stringToMatch appears at pos; a pos outside s returns the default
    ''' False.
    ''' </summary>
    Private Overloads Shared Function StringMatch( _
        ByVal s As String, _
        ByVal pos As Integer, _
        ByVal stringToMatch As String) As Boolean

        If pos >= 0 AndAlso pos < s.Length Then
            Return String.Compare(s, pos, stringToMatch, 0, stringToMatch.Length, True) = 0
        End If

    End Function

    ''' <summary>
    ''' Err.Raise throws, so the calling method stops here and the error reaches the Catch in
    ''' Compile.
    ''' </summary>
    Private Sub RaiseSyntaxError(ByVal sDescription As String)

        Err.Raise(999, ElementName, "Syntax error: " & sDescription)

    End Sub

#End Region

End Class
