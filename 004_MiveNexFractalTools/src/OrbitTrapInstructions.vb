' Wraps a user-written orbit-trap program so the fractal renderer can compile it and run it for
' each orbit point, and keeps lists of such programs in XML files. Solidify must run before Apply:
' it compiles the macros, global and trap sections against the fractal's symbols and decides
' whether the trap section is only a direct curve-trap call. Apply then either calls the curve
' trap or evaluates the compiled trap section. It reads the four trappedPoint results, clamps them
' and packs them into the sample point. OrbitTrapInstructionsArray loads and saves lists of traps,
' and ObjectAccessor exposes such a list, and two lazily loaded shared lists, to generic
' object-management code.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools

    Partial Public Class OrbitTrapInstructions
        Implements IProcessingInstructionsOwner
        Implements IOrbitTrap
        Implements ICloneable

        ''' <summary>
        ''' Identity used by Equals and LookupIndex; Copy and Clone carry it over unchanged, so a
        ''' clone matches its source by Id.
        ''' </summary>
        Public Id As Guid
        Public Title As String
        ''' <summary>
        ''' Created in both constructors over m_Section with the trap section as primary; Copy,
        ''' Save, Load and Solidify all delegate to it.
        ''' </summary>
        Public Instructions As ProcessingInstructions
        Public Const ElementName As String = "OrbitTrap"

        ' Local resources
        Public SharedResources As New ComplexExpr.SharedResources(False)
        Public CommentProcessingSection As New ProcessingInstructions.ProcessingSection("comment:")
        Public MacrosProcessingSection As New ProcessingInstructions.ProcessingSection("macros:")
        ''' <summary>
        ''' Field initializers run in declaration order, so SharedResources already exists when the
        ''' global and trap sections build their expressions on it, and both sections share that one
        ''' instance.
        ''' </summary>
        Public GlobalProcessingSection As New ProcessingInstructions.ProcessingSection("global:", New ComplexExpr(SharedResources))
        Public TrapProcessingSection As New ProcessingInstructions.ProcessingSection("trap:", New ComplexExpr(SharedResources))
        Public PropertiesProcessingSection As New ProcessingInstructions.ProcessingSection("properties:")

        ''' <summary>
        ''' The order matters: m_PrimarySectionIndex (3) selects the trap section and
        ''' m_MacrosSectionIndex (1) the macros section, so reordering this array means updating
        ''' both indices. Each section field must be declared above this line, or it would still be
        ''' Nothing here.
        ''' </summary>
        Private m_Section() As ProcessingInstructions.ProcessingSection = {CommentProcessingSection, MacrosProcessingSection, GlobalProcessingSection, TrapProcessingSection, PropertiesProcessingSection}
        Private m_PrimarySectionIndex As Integer = 3
        Private m_MacrosSectionIndex As Integer = 1

        ''' <summary>
        ''' Set to the orbit point before each evaluation of the trap section in Apply.
        ''' </summary>
        Private m_ZOperand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("z", False)

        ''' <summary>
        ''' Apply reads elements 0 to 3 of this symbol's array data as value, angle, index and
        ''' delta.
        ''' </summary>
        Private m_TrappedPointOperand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("TrappedPointInfo trappedPoint", False)

        ''' <summary>
        ''' These are the operands the trap program sees beyond literals and properties; they are
        ''' cleared and added to a new symbol table on each Solidify that gets past macro
        ''' compilation.
        ''' </summary>
        Private m_OrbitTrapOperands() As ComplexExpr.ComplexSymbol = {m_ZOperand, m_TrappedPointOperand}

        Private m_Fractal As Fractal
        Private m_CurveTrap As CurveTrap = New CurveTrap
        ''' <summary>
        ''' Set by Solidify; when True, Apply skips expression evaluation and calls m_CurveTrap
        ''' directly.
        ''' </summary>
        Private m_CurveTrapInline As Boolean
        Private m_HyperbolicTiling As New HyperbolicTiling
        ''' <summary>
        ''' Reset to False at the start of Solidify and set only from Compile's result; reported to
        ''' the fractal at the end of Solidify.
        ''' </summary>
        Private m_IsValid As Boolean

        Public Sub New()
            Title = "My Orbit Trap"
            Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
        End Sub

        ''' <summary>
        ''' Title is not defaulted here because Copy overwrites both Id and Title from source.
        ''' </summary>
        Public Sub New(ByVal source As OrbitTrapInstructions)
            Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
            Copy(source)
        End Sub

#Region "Serialization"
        Public ReadOnly Property XMLElementName() As String Implements IOrbitTrap.XMLElementName
            Get
                Return ElementName
            End Get
        End Property

        ''' <summary>
        ''' Writes an OrbitTrap element with Id and Title attributes and the instructions as
        ''' content. The flag decides whether property value overrides are written: the IOrbitTrap
        ''' Save passes True, while OrbitTrapInstructionsArray passes False.
        ''' </summary>
        Friend Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
            xtw.WriteStartElement(ElementName)
            xtw.WriteAttributeString("Id", Id.ToString)
            xtw.WriteAttributeString("Title", Title)

            Instructions.Save(xtw, includePropertyValueOverrides)

            xtw.WriteEndElement()

        End Sub

        ''' <summary>
        ''' The reader must be on an OrbitTrap element or this throws; after reading the attributes
        ''' it steps into the content so Instructions.Load starts at the first child.
        ''' </summary>
        Friend Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
            If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
            ' The Guid constructor throws if the Id attribute is missing or is not a valid GUID
            ' string.
            Id = New Guid(xtr.GetAttribute("Id"))
            Title = xtr.GetAttribute("Title")
            xtr.Read()
            Instructions.Load(xtr, includePropertyValueOverrides)
            ' Leaves the reader on the closing OrbitTrap element.
            xtr.Read()
        End Sub

        Public Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx) Implements IOrbitTrap.Load
            Load(xtr, True)
        End Sub

        Public Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx) Implements IOrbitTrap.Save
            Save(xtw, True)
        End Sub
#End Region

        Public Overrides Function ToString() As String
            Return Title
        End Function

        ''' <summary>
        ''' Only the Id, Title and instructions are copied; m_IsValid, m_Fractal and the curve-trap
        ''' state are not, so a copy needs its own Solidify before Apply.
        ''' </summary>
        Public Sub Copy(ByVal source As OrbitTrapInstructions, Optional ByVal copyProperties As Boolean = True)
            Id = source.Id
            Title = source.Title
            Instructions.Copy(source.Instructions, copyProperties)
        End Sub

        ''' <summary>
        ''' OrElse stops at the first mismatch, so when the Ids differ the instructions are never
        ''' compared.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As OrbitTrapInstructions, Optional ByVal checkProperties As Boolean = True) As Boolean
            If Not Id.Equals(target.Id) OrElse Not (Title = target.Title) OrElse Not BuiltinPropertiesEqual(target) OrElse Not Instructions.Equals(target.Instructions, checkProperties) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns True, so Equals depends only on Id, Title and the instructions.
        ''' </summary>
        Public Function BuiltinPropertiesEqual(ByVal target As OrbitTrapInstructions) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Builds a fresh instance and copies into it, so the clone has its own sections and
        ''' expressions but keeps this trap's Id.
        ''' </summary>
        Public Overloads Function Clone(Optional ByVal copyProperties As Boolean = True) As OrbitTrapInstructions
            Dim copy As New OrbitTrapInstructions
            copy.Copy(Me, copyProperties)
            Return copy
        End Function

        Private Function CloneIt() As Object Implements ICloneable.Clone
            Return Clone(True)
        End Function

        ''' <summary>
        ''' Compiles in stages, each needing the previous one: bind to the fractal, update sections,
        ''' solidify properties into symbols, compile macros, then compile all sections. A failed
        ''' stage skips the rest and leaves m_IsValid False, and the outcome is always passed to
        ''' RegisterProgramSuccess.
        ''' </summary>
        Public Sub Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray) Implements IOrbitTrap.Solidify
            m_Fractal = f
            m_IsValid = False
            Instructions.Solidify(m_Fractal)
            If Instructions.UpdateSections(Me) Then
                ' Works on a clone so the symbols that Properties.Solidify adds do not enter the
                ' shared default literal list.
                Dim symbs As ArrayList = CType(CompilerTools.DefaultLiteralArray.Clone, ArrayList)
                Dim propSymbs As ArrayList = New ArrayList
                If Instructions.Properties.Solidify(symbs, propSymbs) Then
                    Dim macros As ComplexExpr.ComplexExprMacros
                    ' The proxies built from the property symbols go to both the macro compiler
                    ' and the final Compile, so both see the same property functions.
                    Dim proxies As ComplexExpr.FunctionProxy() = CompilerTools.Proxies(propSymbs)
                    macros = m_Section(m_MacrosSectionIndex).CompileMacros(symbs, proxies)
                    If macros.IsValid Then

                        Dim cxSymbolTable As New ComplexExpr.ComplexSymbolTable
                        ComplexExpr.ComplexSymbol.ClearSymbols(m_OrbitTrapOperands)
                        cxSymbolTable.Add(symbs)
                        cxSymbolTable.Add(m_OrbitTrapOperands)

                        ' special objects
                        m_CurveTrap.Initialize()
                        ' The special objects are reset before Compile so the program binds to
                        ' fresh curve-trap and tiling state.
                        m_HyperbolicTiling.Reset()
                        Instructions.ResetSpecialObjects(Nothing, m_Fractal.Controller, Nothing, Nothing, m_CurveTrap, m_HyperbolicTiling, Nothing)

                        m_IsValid = Instructions.Compile(m_Fractal.GlobalSymbolTable, cxSymbolTable, proxies, macros)
                        ' Runs after Compile, using the owning array's optimization flag.
                        m_CurveTrap.Solidify(m_Fractal, owner.CurveTrapOptimizationOk)
                        ' Inline mode applies only when the trap section, with all whitespace
                        ' removed, matches this single statement; any extra statement or other
                        ' spelling keeps the general evaluation path.
                        m_CurveTrapInline = CommonTools.StringMatch(CompilerTools.RemoveWhiteSpace(TrapProcessingSection.Instructions), "trappedPoint=CurveTrap.Apply(z)")
                    End If
                End If
            End If
            ' Reached on every path, including early failures, so the fractal always learns
            ' whether this trap compiled.
            m_Fractal.RegisterProgramSuccess(m_IsValid)
        End Sub

        Public Sub SyncProperties(ByVal f As Fractal) Implements IOrbitTrap.SyncProperties
            Instructions.SyncProperties(f)
        End Sub

#Region "IOrbitTrap Implementation"
        Private Function IOrbitTrap_Clone() As IOrbitTrap Implements IOrbitTrap.Clone
            Return Clone(True)
        End Function

        ''' <summary>
        ''' Returns False for any target that is not an OrbitTrapInstructions, including Nothing;
        ''' otherwise compares with properties included.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean Implements IOrbitTrap.Equals
            If TypeOf target Is OrbitTrapInstructions Then
                Return Equals(CType(target, OrbitTrapInstructions), True)
            End If
            Return False
        End Function

        Function Editor(ByVal f As Fractal) As IPropertiesEditorNode Implements IOrbitTrap.Editor
            Return New OrbitTrapInstructionsEditorNode(f, Me)
        End Function

        ReadOnly Property TrapName() As String Implements IOrbitTrap.TrapName
            Get
                Return "Instructions"
            End Get
        End Property

        ReadOnly Property LongTrapName() As String Implements IOrbitTrap.LongTrapName
            Get
                Return "Instructions: " & Title
            End Get
        End Property

        ''' <summary>
        ''' Needs a prior successful Solidify. Both paths yield four doubles, and a point counts as
        ''' trapped only when none of them is NaN. Trapped values are clamped to what the
        ''' SamplePoint fields can hold; an untrapped point gets TrapValue Single.MaxValue and zero
        ''' for the rest.
        ''' </summary>
        Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint) Implements IOrbitTrap.Apply
            Dim tpValue As Double
            Dim tpAngle As Double
            Dim tpIndex As Double
            Dim tpDelta As Double
            If m_CurveTrapInline Then
                m_CurveTrap.Apply(z, tpValue, tpAngle, tpIndex, tpDelta)
            Else
                ' Writing z into the operand is how the compiled trap section receives the point;
                ' Evaluate then fills m_TrappedPointOperand.
                m_ZOperand.Data = z
                TrapProcessingSection.ComplexExpr.Evaluate()
                With m_TrappedPointOperand
                    tpValue = .ArrayData(0).R
                    tpAngle = .ArrayData(1).R
                    tpIndex = .ArrayData(2).R
                    tpDelta = .ArrayData(3).R
                End With
            End If

            ' Point is trapped if none of the 4 parts is NaN
            If Not Double.IsNaN(tpValue) AndAlso Not Double.IsNaN(tpAngle) AndAlso Not Double.IsNaN(tpIndex) AndAlso Not Double.IsNaN(tpDelta) Then
                ' Clamping keeps CSng below from producing an infinity; positive infinity, for
                ' example, is stored as Single.MaxValue.
                If tpValue < -Single.MaxValue Then tpValue = -Single.MaxValue
                If tpValue > Single.MaxValue Then tpValue = Single.MaxValue
                ' Wraps angles outside (-π, π] into [0, 2π) by keeping the fractional part of the
                ' turn count. Example: 3π/2 is 0.75 turns, stays 0.75, becomes 3π/2 again, and the
                ' next step turns it into -π/2. For -π, -0.5 turns becomes 0.5, giving π, which is
                ' kept.
                If tpAngle <= -Math.PI OrElse tpAngle > Math.PI Then
                    tpAngle /= 2 * Math.PI
                    If Not tpAngle = 0 Then
                        tpAngle = (tpAngle - Math.Floor(tpAngle)) * 2 * Math.PI
                    End If
                End If
                ' Moves the upper half of [0, 2π) down by one turn so the angle ends in (-π, π].
                If tpAngle > Math.PI Then tpAngle -= 2 * Math.PI
                ' Index and delta are clamped to 0..Short.MaxValue so the CShort conversions below
                ' cannot overflow; CShort rounds halves to the even number, so 2.5 becomes 2.
                If tpIndex < 0 Then tpIndex = 0
                If tpIndex > Short.MaxValue Then tpIndex = Short.MaxValue
                If tpDelta < 0 Then tpDelta = 0
                If tpDelta > Short.MaxValue Then tpDelta = Short.MaxValue

                p.TrapValue = CSng(tpValue)
                ' With the angle in (-π, π], this product stays within Short range.
                p.TrapAngle = CShort(tpAngle * 10430.060040584269)
                p.TrapIndex = CShort(tpIndex)
                p.TrapDelta = CShort(tpDelta)

            Else
                ' Untrapped marker: the largest value, with zero angle, index and delta.
                p.TrapValue = Single.MaxValue
                p.TrapAngle = 0
                p.TrapIndex = 0
                p.TrapDelta = 0
            End If
        End Sub

        Sub Apply( _
              ByVal z As ComplexNumber, _
              ByVal p As SamplePoint, _
              ByRef trapped() As SamplePoint, _
              ByRef trappedCount As Integer) _
              Implements IOrbitTrap.Apply
        End Sub

        ''' <summary>
        ''' A single trap rather than a composite one; TrappedArrayCount likewise reports one entry.
        ''' </summary>
        ReadOnly Property IsCompositeOrbitTrap() As Boolean Implements IOrbitTrap.IsCompositeOrbitTrap
            Get
                Return False
            End Get
        End Property

        ReadOnly Property TrappedArrayCount() As Integer Implements IOrbitTrap.TrappedArrayCount
            Get
                Return 1
            End Get
        End Property
#End Region

        ''' <summary>
        ''' These members identify this object to ProcessingInstructions as an orbit-trap owner.
        ''' </summary>
        Private Function OwnerType() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
            Return ProcessingInstructions.OwnerType.OrbitTrapInstructions
        End Function

        Private Function OwnerName() As String Implements IProcessingInstructionsOwner.Name
            ' Example: a title Spiral gives "OrbitTrapInstructions 'Spiral'".
            Return OwnerType.ToString & " '" & Title & "'"
        End Function

        Private Function OwnerData() As Object Implements IProcessingInstructionsOwner.Data
            Return Me
        End Function

        Private Function IProcessingInstructionsOwner_HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
            Return ""
        End Function

        ''' <summary>
        ''' Properties-editor tree node for one trap; its children come from the instructions' own
        ''' editors.
        ''' </summary>
        Friend Class OrbitTrapInstructionsEditorNode
            Implements IPropertiesEditorNode

            Private m_Fractal As Fractal
            Private m_OrbitTrapInstructions As OrbitTrapInstructions
            ''' <summary>
            ''' -1 means no editor is registered yet; afterwards it holds the key returned by
            ''' AddPropertiesEditor.
            ''' </summary>
            Private m_Key As Integer = -1

            Public Sub New(ByVal f As Fractal, ByVal trap As OrbitTrapInstructions)
                m_Fractal = f
                m_OrbitTrapInstructions = trap
            End Sub

            Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
                Return m_OrbitTrapInstructions.Instructions.Editors(m_Fractal)
            End Function

            Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
                Dim ed As OrbitTrapInstructionsEditor
                ' The first call creates and registers the editor; later calls fetch the
                ' registered one and refresh it, so each node keeps one editor.
                If m_Key < 0 Then
                    ed = New OrbitTrapInstructionsEditor(container, m_OrbitTrapInstructions)
                    m_Key = m_Fractal.AddPropertiesEditor(ed)
                Else
                    ed = CType(m_Fractal.GetPropertiesEditor(m_Key), OrbitTrapInstructionsEditor)
                    ed.UpdateForDisplay()
                End If
                Return ed
            End Function

            Private Function Label() As String Implements IPropertiesEditorNode.Label
                Return m_OrbitTrapInstructions.LongTrapName
            End Function

            Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
                Return True
            End Function

            Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
                Return "program\otp.htm"
            End Function

            Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            End Sub

        End Class

        Public Class ObjectAccessor
            Implements IObjectAccessor

            ''' <summary>
            ''' WithEvents lets m_Objects_Saved pass the list's Saved event on as ObjectsSaved.
            ''' </summary>
            Private WithEvents m_Objects As OrbitTrapInstructionsArray

            ''' <summary>
            ''' Shared, so every orbit-trap accessor uses the same clipboard.
            ''' </summary>
            Public Shared ObjectClipboard As New ObjectClipboard

            Public Sub New(ByVal objs As OrbitTrapInstructionsArray)
                m_Objects = objs
            End Sub

            Public Function Clipboard() As ObjectClipboard Implements IObjectAccessor.Clipboard
                Return ObjectClipboard
            End Function

            Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
                Return New OrbitTrapInstructionsControl
            End Function

            ''' <summary>
            ''' A new trap gets a fresh Guid and reset instructions, while Title keeps the
            ''' constructor's default.
            ''' </summary>
            Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
                Dim newOrbitTrap As New OrbitTrapInstructions
                newOrbitTrap.Id = Guid.NewGuid
                newOrbitTrap.Instructions.Reset()
                Return newOrbitTrap
            End Function

            Public Function Objects() As ArrayList Implements IObjectAccessor.Objects
                Return m_Objects
            End Function

            Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
                m_Objects.Save()
            End Sub

            ''' <summary>
            ''' Writes to path through a temporary array, leaving the accessor's own list untouched;
            ''' that array's Saved event is not handled, so ObjectsSaved is not raised.
            ''' </summary>
            Public Sub SaveToFile(ByVal path As String, ByVal objs As ICollection) Implements IObjectAccessor.SaveToFile
                Dim Objects As New OrbitTrapInstructionsArray(path)
                Objects.AddRange(objs)
                Objects.Save()
            End Sub

            Public Function BuiltInObjects() As ArrayList Implements IObjectAccessor.BuiltInObjects
                Return OrbitTrapInstructionsArray.BuiltInOrbitTraps()
            End Function

            Public Function ObjectId(ByVal obj As Object) As Guid Implements IObjectAccessor.ObjectId
                Return CType(obj, OrbitTrapInstructions).Id
            End Function

            Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
                CType(obj, OrbitTrapInstructions).Id = Guid.NewGuid
            End Sub

            Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
                Return CType(obj, OrbitTrapInstructions).Title
            End Function

            Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
                CType(obj, OrbitTrapInstructions).Title = title
            End Sub

            Public Function Path() As String Implements IObjectAccessor.Path
                Return m_Objects.Path
            End Function

            Public Function Name() As String Implements IObjectAccessor.Name
                ' Compares by reference against the two shared lists; calling these functions
                ' loads them on first use.
                If m_Objects Is OrbitTrapInstructionsArray.MyOrbitTraps Then
                    Return "My Orbit Traps"
                ElseIf m_Objects Is OrbitTrapInstructionsArray.BuiltInOrbitTraps Then
                    Return "Built-in Orbit Traps"
                Else
                    Return CommonTools.BaseName(Path) & " [Orbit Traps]"
                End If
            End Function

            ''' <summary>
            ''' Replaces the contents in place, so the same list object and its Saved handler stay
            ''' in use.
            ''' </summary>
            Public Sub ResetObjects(ByVal objs As ICollection) Implements IObjectAccessor.ResetObjects
                m_Objects.Clear()
                m_Objects.AddRange(objs)
            End Sub

            Public Event ObjectsSaved As IObjectAccessor.ObjectsSavedEventHandler Implements IObjectAccessor.ObjectsSaved

            Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Objects.Saved
                RaiseEvent ObjectsSaved()
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' ArrayList of traps tied to one XML file path; Save writes the whole list and then raises
    ''' Saved.
    ''' </summary>
    Public Class OrbitTrapInstructionsArray
        Inherits ArrayList

        Public Event Saved As SavedEventHandler

        Public Const ElementName As String = "OrbitTrapArray"
        Private m_Path As String

        Public Sub New(ByVal path As String)
            m_Path = path
        End Sub

        Public Sub LoadXML(Optional ByVal stream As System.IO.Stream = Nothing)
            ' Load is passed as the callback that XMLTools.Load calls with the reader.
            XMLTools.Load(ElementName, m_Path, stream, AddressOf Load)
        End Sub

        Private Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
            ' List files load without property value overrides, matching Save, which writes
            ' without them.
            Load(xtr, False)
        End Sub

        ''' <summary>
        ''' Throws unless the reader is on an OrbitTrapArray element. Each child must be an
        ''' OrbitTrap element, which is loaded and added; the first end element stops the loop, and
        ''' any other node throws. Clear runs first so the list holds only what this read added.
        ''' </summary>
        Private Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
            Clear()
            If xtr.IsElement(ElementName) Then
                While xtr.Read
                    If xtr.IsElement(OrbitTrapInstructions.ElementName) Then
                        Dim newOrbitTrap As New OrbitTrapInstructions
                        newOrbitTrap.Load(xtr, includePropertyValueOverrides)
                        Add(newOrbitTrap)
                    ElseIf xtr.IsEndElement Then
                        Exit While
                    Else
                        Throw New Exception("bad file format")
                    End If
                End While
            Else
                Throw New Exception("bad file format")
            End If
        End Sub

        Public Sub Save()
            ' Saved is raised only after XMLTools.Save returns, so an exception there skips the
            ' event.
            XMLTools.Save(ElementName, m_Path, AddressOf Save)
            RaiseEvent Saved(Me, New System.EventArgs)
        End Sub

        Private Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
            Save(xtw, False)
        End Sub

        Private Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
            xtw.WriteStartElement(ElementName)
            For i As Integer = 0 To Count - 1
                Me(i).Save(xtw, includePropertyValueOverrides)
            Next
            xtw.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Typed indexer over the base list; reading an item that is not an OrbitTrapInstructions
        ''' throws InvalidCastException.
        ''' </summary>
        Default Public Shadows Property Item(ByVal index As Integer) As OrbitTrapInstructions
            Get
                Return CType(MyBase.Item(index), OrbitTrapInstructions)
            End Get
            Set(ByVal Value As OrbitTrapInstructions)
                MyBase.Item(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Linear search by Id that returns the first match or -1; a clone matches its source
        ''' because they share the Id.
        ''' </summary>
        Public Function LookupIndex(ByVal obj As OrbitTrapInstructions) As Integer
            For i As Integer = 0 To Count - 1
                If obj.Id.Equals(Me(i).Id) Then
                    Return i
                End If
            Next
            Return -1
        End Function

        Public Function Path() As String
            Return m_Path
        End Function

        Private Shared m_BuiltInOrbitTraps As OrbitTrapInstructionsArray
        ''' <summary>
        ''' Built and validated on first call from the embedded resource stream, then cached in the
        ''' shared field for later calls.
        ''' </summary>
        Public Shared Function BuiltInOrbitTraps() As OrbitTrapInstructionsArray
            If m_BuiltInOrbitTraps Is Nothing Then
                Dim thePath As String = ProductInfo.MyProgram("BuiltIn Orbit Traps.xml")
                m_BuiltInOrbitTraps = New OrbitTrapInstructionsArray(thePath)
                m_BuiltInOrbitTraps.LoadXML(Resource.GetResourceStream("BuiltIn Orbit Traps.xml"))
                Fractal.ValidateBuiltinObjects(New OrbitTrapInstructions.ObjectAccessor(m_BuiltInOrbitTraps))
            End If
            Return m_BuiltInOrbitTraps
        End Function

        Private Shared m_MyOrbitTraps As OrbitTrapInstructionsArray
        ''' <summary>
        ''' Built on first call from the path given by ProductInfo.MyProgram, validated, then cached
        ''' in the shared field.
        ''' </summary>
        Public Shared Function MyOrbitTraps() As OrbitTrapInstructionsArray
            If m_MyOrbitTraps Is Nothing Then
                Dim thePath As String = ProductInfo.MyProgram("My Orbit Traps.xml")
                m_MyOrbitTraps = New OrbitTrapInstructionsArray(thePath)
                m_MyOrbitTraps.LoadXML()
                Fractal.ValidateMyObjects(New OrbitTrapInstructions.ObjectAccessor(m_MyOrbitTraps))
            End If
            Return m_MyOrbitTraps
        End Function

        Public Delegate Sub SavedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    End Class

End Namespace
