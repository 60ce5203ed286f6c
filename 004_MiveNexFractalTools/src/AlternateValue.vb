' Defines an alternate-value program: a titled set of processing instructions with an Id, split
' into seven named sections, which can be written to and read from XML, copied, compared, cloned
' and compiled against a fractal. Solidify takes the instructions through several stages in order:
' solidifying, section update, property solidifying, macro compilation and final compilation. It
' then reports the outcome to the fractal. A nested editor node exposes the instructions to a
' properties editor and caches its editor in the fractal by key. A nested accessor lets generic
' object-management code create, name, save and list these objects held in an AlternateValueArray.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Public Class AlternateValue
    Implements IProcessingInstructionsOwner, ICloneable

    Private Const Default_HelpPath As String = ""

    Public Overrides Function ToString() As String
        Return Title
    End Function

    Public Sub New()
        ' Field initializers run before the constructor body, so m_Section and
        ' m_PrimarySectionIndex already hold the seven sections and 5 when they reach
        ' ProcessingInstructions.
        Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
    End Sub

    Public Sub New(ByVal source As AlternateValue)
        Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
        ' Instructions must exist before Copy runs, because Copy hands the section content to
        ' Instructions.Copy.
        Copy(source)
    End Sub

    Public Id As Guid
    Public Title As String = "My Alternate Value"
    Public HelpPath As String = Default_HelpPath
    Public Instructions As ProcessingInstructions
    Public Const ElementName As String = "AlternateValue"
    ''' <summary>
    ''' One SharedResources object is given to the ComplexExpr of the global, initialize, iterate
    ''' and finalize sections, so those four expressions share it. It is declared above them so its
    ''' initializer has already run when theirs do.
    ''' </summary>
    Public SharedResources As New ComplexExpr.SharedResources(False)

    Public CommentProcessingSection As New ProcessingInstructions.ProcessingSection("comment:")
    Public MacrosProcessingSection As New ProcessingInstructions.ProcessingSection("macros:")
    Public GlobalProcessingSection As New ProcessingInstructions.ProcessingSection("global:", New ComplexExpr(SharedResources))
    Public InitializeProcessingSection As New ProcessingInstructions.ProcessingSection("initialize:", New ComplexExpr(SharedResources))
    Public IterateProcessingSection As New ProcessingInstructions.ProcessingSection("iterate:", New ComplexExpr(SharedResources))
    Public FinalizeProcessingSection As New ProcessingInstructions.ProcessingSection("finalize:", New ComplexExpr(SharedResources))
    Public PropertiesProcessingSection As New ProcessingInstructions.ProcessingSection("properties:")

    ''' <summary>
    ''' Array order fixes the indices used below: 0 comment, 1 macros, 2 global, 3 initialize, 4
    ''' iterate, 5 finalize, 6 properties.
    ''' </summary>
    Private m_Section() As ProcessingInstructions.ProcessingSection = New ProcessingInstructions.ProcessingSection() _
    {CommentProcessingSection, MacrosProcessingSection, GlobalProcessingSection, InitializeProcessingSection, IterateProcessingSection, FinalizeProcessingSection, PropertiesProcessingSection}

    ''' <summary>
    ''' Index 5 is the finalize section, which is handed to ProcessingInstructions as the primary
    ''' section.
    ''' </summary>
    Private m_PrimarySectionIndex As Integer = 5
    ''' <summary>
    ''' Index 1 is the macros section that Solidify compiles macros from. Reordering m_Section means
    ''' changing both indices.
    ''' </summary>
    Private m_MacrosSectionIndex As Integer = 1

    '************************************************************************************************************************
    '************************************************************************************************************************
    ' Load and Save


    Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
        xtw.WriteStartElement(ElementName)
        xtw.WriteAttributeString("Id", Id.ToString())
        xtw.WriteAttributeString("Title", Title)
        xtw.SaveAttribute("HelpPath", HelpPath, Default_HelpPath)
        ' The instructions are written nested inside the AlternateValue element, and HelpPath uses
        ' the same default as Load, so Load can read back exactly this layout.
        Instructions.Save(xtw, includePropertyValueOverrides)
        xtw.WriteEndElement()
    End Sub

    Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
        If xtr.IsElement(ElementName) Then
            ' The Id attribute must hold a GUID string, otherwise the Guid constructor throws
            ' before Title or HelpPath change.
            Id = New Guid(xtr.GetAttribute("Id"))
            Title = xtr.GetAttribute("Title")
            HelpPath = xtr.LoadAttribute("HelpPath", Default_HelpPath)
            ' Moves off the start element so that Instructions.Load begins at the first child.
            xtr.Read()
            Instructions.Load(xtr, includePropertyValueOverrides)
            ' Leaves the reader on the closing AlternateValue element.
            xtr.Read()
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    '****************************************************************************************************************
    '****************************************************************************************************************
    ' Copy


    Public Sub Copy(ByVal source As AlternateValue, Optional ByVal copyProperties As Boolean = True)
        Id = source.Id
        Title = source.Title
        HelpPath = source.HelpPath

        ' copyProperties is passed straight through. Clone and the ICloneable path default it to
        ' True.
        Instructions.Copy(source.Instructions, copyProperties)
    End Sub

    '****************************************************************************************************************
    '****************************************************************************************************************
    ' Equals


    Public Overloads Function Equals(ByVal target As AlternateValue, Optional ByVal checkProperties As Boolean = True) As Boolean
        ' Checks run cheapest first and the first difference returns False. checkProperties only
        ' affects the final instructions comparison.
        If Not Id.Equals(target.Id) Then Return False
        If Not Title = target.Title Then Return False
        If Not HelpPath = target.HelpPath Then Return False
        ' BuiltinPropertiesEqual returns True for any target, so only the other checks decide the
        ' result.
        If Not BuiltinPropertiesEqual(target) Then Return False
        If Not Instructions.Equals(target.Instructions, checkProperties) Then Return False

        Return True
    End Function

    '****************************************************************************************************************
    'BuiltinPropertiesEqual

    Public Function BuiltinPropertiesEqual(ByVal target As AlternateValue) As Boolean
        Return True
    End Function


    '****************************************************************************************************************
    '****************************************************************************************************************
    ' Clone

    Public Function Clone(Optional ByVal copyProperties As Boolean = True) As AlternateValue
        ' The new instance builds its own sections and Instructions in its constructor before Copy
        ' fills them from this one.
        Dim newsettings As New AlternateValue
        newsettings.Copy(Me, copyProperties)
        Return newsettings
    End Function
    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        ' Goes through the typed Clone with copyProperties True.
        Return Clone()
    End Function


    '****************************************************************************************************************
    '****************************************************************************************************************
    ' SyncProperties
    Public Sub SyncProperties(ByVal f As Fractal)
        Instructions.SyncProperties(f)
    End Sub


    '****************************************************************************************************************
    '****************************************************************************************************************
    ' Solidify

    Public Sub Solidify(ByVal f As Fractal, Optional ByVal operands() As ComplexExpr.ComplexSymbol = Nothing)
        Dim success As Boolean

        m_Fractal = f

        ' Cleared before any work, so every early exit below reports failure to the fractal at the
        ' end.
        m_IsValid = False

        Instructions.Solidify(m_Fractal)
        ' Each later stage runs only if the previous one succeeded. A failure at any stage leaves
        ' m_IsValid False.
        If Instructions.UpdateSections(Me) Then
            ' The default literal list is cloned so that the fractal-specific literals added here
            ' do not go into the shared default list.
            Dim builtinLiterals As ArrayList = CType(CompilerTools.DefaultLiteralArray().Clone(), ArrayList)
            builtinLiterals.Add(ComplexExpr.CreateLiteral("MagnitudeBailout", m_Fractal.MagnitudeBailout))
            builtinLiterals.Add(ComplexExpr.CreateLiteral("MagnitudeEpsilon", m_Fractal.MagnitudeEpsilon))
            ' Enum-valued settings are converted to their Integer values so they can be stored as
            ' literals.
            builtinLiterals.Add(ComplexExpr.CreateLiteral("MagnitudeValueExpression", CInt(m_Fractal.MagnitudeValueExpression)))
            builtinLiterals.Add(ComplexExpr.CreateLiteral("MagnitudeReferencePoint", CInt(m_Fractal.MagnitudeReferencePoint)))
            builtinLiterals.Add(ComplexExpr.CreateLiteral("AngleReferencePoint", CInt(m_Fractal.AngleReferencePoint)))
            builtinLiterals.Add(ComplexExpr.CreateLiteral("FractalEquationType", CInt(m_Fractal.FractalEquation.Type)))
            builtinLiterals.Add(ComplexExpr.CreateLiteral("FractalEquationPowerFactor", m_Fractal.FractalEquation.PowerFactor))
            builtinLiterals.Add(ComplexExpr.CreateLiteral("FractalEquationMaxPower", m_Fractal.FractalEquation.MaxPower))
            builtinLiterals.Add(ComplexExpr.CreateLiteral("ViewportMagnification", m_Fractal.ViewportMagnification))

            Dim builtinVariables As New ArrayList
            ' Solidifying the properties fills builtinVariables, which then become the function
            ' proxies used for both macros and the main compile.
            If Instructions.Properties.Solidify(builtinLiterals, builtinVariables) Then
                Dim proxies() As ComplexExpr.FunctionProxy = CompilerTools.Proxies(builtinVariables)

                ' Macros are compiled from the macros section (index 1) with the same literals and
                ' proxies the main compile uses.
                Dim macros As ComplexExpr.ComplexExprMacros = m_Section(m_MacrosSectionIndex).CompileMacros(builtinLiterals, proxies)
                If macros.IsValid Then
                    Dim symboltable As New ComplexExpr.ComplexSymbolTable
                    symboltable.Add(builtinLiterals)
                    symboltable.Add(m_Fractal.AlternateValueOperands)
                    ' Symbols are added in this order: the literals, then the fractal's
                    ' alternate-value operands, then the caller's operands, which are Nothing when
                    ' the caller passes none.
                    symboltable.Add(operands)

                    Instructions.ResetSpecialObjects(m_Fractal, m_Fractal.Controller, Nothing, Nothing, Nothing, Nothing, Nothing)

                    ' Only this compile's result can set m_IsValid True. A properties or macros
                    ' failure skips it.
                    success = Instructions.Compile(m_Fractal.GlobalSymbolTable, symboltable, proxies, macros)
                    m_IsValid = success
                End If
            End If
        End If
        ' Runs on every path, failures included, so the fractal always receives the outcome.
        m_Fractal.RegisterProgramSuccess(m_IsValid)
    End Sub

    Private m_Fractal As Fractal
    Private m_IsValid As Boolean

    ''' <summary>
    ''' Adapts one AlternateValue to the properties-editor tree. Its children are the instruction
    ''' editors, and its own editor is created once and then reused.
    ''' </summary>
    Friend Class AlternateValueEditorNode
        Implements IPropertiesEditorNode

        Public Sub New(ByVal f As Fractal, ByVal obj As AlternateValue)
            m_Fractal = f
            m_AlternateValue = obj
        End Sub
        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Return m_AlternateValue.Instructions.Editors(m_Fractal)
        End Function
        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            Dim Editor As AlternateValueEditor
            ' m_Key starts at -1. The first call creates an editor, registers it with the fractal
            ' and keeps the returned key. Later calls fetch that same editor and refresh it
            ' instead of building a new one.
            If m_Key < 0 Then
                Editor = New AlternateValueEditor(container, m_AlternateValue)
                m_Key = m_Fractal.AddPropertiesEditor(Editor)
            Else
                Editor = DirectCast(m_Fractal.GetPropertiesEditor(m_Key), AlternateValueEditor)
                Editor.UpdateForDisplay()
            End If
            Return Editor
        End Function
        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return m_AlternateValue.Title
        End Function
        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return True
        End Function
        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "program\altval.htm"
        End Function
        ''' <summary>
        ''' Does nothing, so the editor stays registered in the fractal under m_Key.
        ''' </summary>
        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
        End Sub

        Private m_Fractal As Fractal
        Private m_AlternateValue As AlternateValue
        Private m_Key As Integer = -1
    End Class

    Public Class ObjectAccessor
        Implements IObjectAccessor

        ''' <summary>
        ''' Shared, so every accessor for alternate values uses one clipboard.
        ''' </summary>
        Public Shared ObjectClipboard As New ObjectClipboard

        Public Sub New(ByVal objs As AlternateValueArray)
            m_Objects = objs
        End Sub

        ''' <summary>
        ''' WithEvents lets m_Objects_Saved forward the array's Saved event as ObjectsSaved.
        ''' </summary>
        Private WithEvents m_Objects As AlternateValueArray

        Public Function Clipboard() As MiveNex.Utilities.ObjectClipboard Implements IObjectAccessor.Clipboard
            Return ObjectClipboard
        End Function
        Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
            Return New AlternateValueControl()
        End Function
        Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
            Dim a As New AlternateValue
            ' Gets a fresh Id and reset instructions, unlike the bare constructor, which assigns
            ' no Id.
            a.Id = Guid.NewGuid()
            a.Instructions.Reset()
            Return a
        End Function
        Public Function Objects() As ArrayList Implements IObjectAccessor.Objects
            Return m_Objects
        End Function
        Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
            m_Objects.Save()
        End Sub
        Public Sub SaveToFile(ByVal path As String, ByVal objs As ICollection) Implements IObjectAccessor.SaveToFile
            ' Writes objs to a new array at path and leaves m_Objects unchanged. Only the new
            ' array raises Saved, so ObjectsSaved is not raised.
            Dim alternatevalues As New AlternateValueArray(path)
            alternatevalues.AddRange(objs)
            alternatevalues.Save()
        End Sub
        Public Function BuiltInObjects() As ArrayList Implements IObjectAccessor.BuiltInObjects
            Return AlternateValueArray.BuiltInAlternateValues()
        End Function
        Public Function ObjectId(ByVal obj As Object) As System.Guid Implements IObjectAccessor.ObjectId
            Return DirectCast(obj, AlternateValue).Id
        End Function
        Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
            DirectCast(obj, AlternateValue).Id = System.Guid.NewGuid()
        End Sub
        Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
            Return DirectCast(obj, AlternateValue).Title
        End Function
        Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
            DirectCast(obj, AlternateValue).Title = title
        End Sub
        Public Function Path() As String Implements IObjectAccessor.Path
            Return m_Objects.Path
        End Function
        Public Function Name() As String Implements IObjectAccessor.Name
            ' Compares by reference with the shared arrays. Calling these functions loads any of
            ' them not yet loaded.
            If m_Objects Is AlternateValueArray.MyAlternateValues Then
                Return "My Alternate Values"
            ElseIf m_Objects Is AlternateValueArray.BuiltInAlternateValues Then
                Return "Built-in Alternate Values"
            ElseIf m_Objects Is AlternateValueArray.BuiltInAlternateValueProperties Then
                Return "Built-in Alternate Value Properties"
            Else
                ' Any other array is named from the base name of its file path.
                Return CommonTools.BaseName(Path) & " [Alternate Values]"
            End If
        End Function
        Public Sub ResetObjects(ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.ResetObjects
            ' Clear runs first so the array ends up holding exactly objs.
            m_Objects.Clear()
            m_Objects.AddRange(objs)
        End Sub

        Public Event ObjectsSaved() Implements IObjectAccessor.ObjectsSaved
        Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Objects.Saved
            RaiseEvent ObjectsSaved()
        End Sub

    End Class

    Public Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
        Return New AlternateValueEditorNode(f, Me)
    End Function

    Private Function OwnerType() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
        Return ProcessingInstructions.OwnerType.AlternateValue
    End Function

    Private Function Name() As String Implements IProcessingInstructionsOwner.Name
        ' With Title "My Alternate Value" this returns AlternateValue 'My Alternate Value', since
        ' OwnerType yields the AlternateValue enum member.
        Return OwnerType.ToString & " '" & Title & "'"
    End Function

    Private Function Data() As Object Implements IProcessingInstructionsOwner.Data
        Return Me
    End Function

    Private Function OwnerHelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
        Return HelpPath
    End Function

End Class
End Namespace
