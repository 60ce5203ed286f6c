Imports MiveNex.Utilities.CommonTools
Imports MiveNex.Utilities.ProductInfo
Imports MiveNex.Utilities
Imports Utilities.MathTools
Imports Geometry
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections

Namespace MiveNex.FractalTools


Partial Public Class ComplexExpr

    Partial Public Class ComplexExprMacros
        Implements IComplexExprOwner

        ''' <summary>
        ''' Identifies which macro collection an instance holds; Name and the two shared factories
        ''' below choose their behaviour from it.
        ''' </summary>
        Public Enum MacroType
            BuiltInMacros
            MyMacros
            LocalMacros
        End Enum

#Region "File level content"

        ''' <summary>
        ''' Builds the display name from Type. A local collection with an empty Path is shown as
        ''' "macros:"; otherwise it is shown by the base name of its file. Any Type outside the
        ''' three listed values falls back to "My Macros".
        ''' </summary>
        Public Function Name() As String
            Select Case Type
            Case MacroType.BuiltInMacros
                Return "Built-in Macros"
            Case MacroType.MyMacros
                Return "My Macros"
            Case MacroType.LocalMacros
                If Path.Length = 0 Then Return "macros:"
                Return CommonTools.BaseName(Path)
            Case Else
                Return "My Macros"
            End Select
        End Function

        ''' <summary>
        ''' Clears all three lists. Each Add overload treats Nothing as an empty list, so the next
        ''' Add after this starts a fresh one-element array.
        ''' </summary>
        Public Sub Initialize()
            Objects = Nothing
            Macros = Nothing
            Defines = Nothing

        End Sub
        Public Sub Reset(ByVal source As String)
            source = CompilerTools.NormalizeInstructions(source)
            Me.Source = source
        End Sub
        ''' <summary>
        ''' Appends by growing the array by exactly one slot. With three objects, i is 3 and ReDim
        ''' Preserve Objects(3) gives four elements, so the new object lands at index 3. Every call
        ''' copies the whole array, so adding n items one by one copies on the order of n squared
        ''' elements.
        ''' </summary>
        Public Sub Add(ByVal obj As ComplexExprObject)
            Dim i As Integer = 0
            If Me.Objects Is Nothing Then
                i = 0
                ReDim Objects(i)
            Else
                i = Me.Objects.Length
                ReDim Preserve Objects(i)
            End If
            Objects(i) = obj
        End Sub
        ''' <summary>
        ''' Same one-slot growth as the object overload, applied to Macros.
        ''' </summary>
        Public Sub Add(ByVal macro As ComplexExprMacro)
            Dim i As Integer = 0
            If Me.Macros Is Nothing Then
                i = 0
                ReDim Macros(i)
            Else
                i = Me.Macros.Length
                ReDim Preserve Macros(i)
            End If
            Macros(i) = macro
        End Sub
        ''' <summary>
        ''' Same one-slot growth as the object overload, applied to Defines.
        ''' </summary>
        Public Sub Add(ByVal block As ComplexExprDefineBlock)
            Dim i As Integer = 0
            If Me.Defines Is Nothing Then
                i = 0
                ReDim Defines(i)
            Else
                i = Me.Defines.Length
                ReDim Preserve Defines(i)
            End If
            Defines(i) = block
        End Sub


#End Region

        ''' <summary>
        ''' Builds the built-in collection once and caches it in m_BuiltInMacros; later calls return
        ''' the same instance. The path is only recorded on the instance. The XML itself comes from
        ''' the embedded resource stream, after which the macros are compiled and the built-in
        ''' objects are loaded into the same instance.
        ''' </summary>
        Public Shared Function BuiltInMacros() As ComplexExprMacros
            If m_BuiltInMacros Is Nothing Then
                Dim path As String = MyProgram("BuiltIn Macros.xml")
                m_BuiltInMacros = New ComplexExprMacros(path, MacroType.BuiltInMacros)
                m_BuiltInMacros.LoadXML(Resource.GetResourceStream("BuiltIn Macros.xml"))
                CompileMacros(m_BuiltInMacros)
                LoadBuiltInObjects(m_BuiltInMacros)
            End If
            Return m_BuiltInMacros
        End Function

        ''' <summary>
        ''' Builds the user's collection once and caches it in m_MyMacros. Unlike BuiltInMacros, it
        ''' passes Nothing to LoadXML and runs no compile or object-loading step here.
        ''' </summary>
        Public Shared Function MyMacros() As ComplexExprMacros
            If m_MyMacros Is Nothing Then
                Dim path As String = MyProgram("My Macros.xml")
                m_MyMacros = New ComplexExprMacros(path, MacroType.MyMacros)
                m_MyMacros.LoadXML(Nothing)
            End If
            Return m_MyMacros
        End Function

#Region "IComplexExprOwner Members"
        ''' <summary>
        ''' Wraps the display name in single quotes, for example 'Built-in Macros'.
        ''' </summary>
        Public Function Title() As String Implements IComplexExprOwner.Title
            Return "'" & Name() & "'"
        End Function
#End Region

    End Class


    ''' <summary>
    ''' Keeps one LoopRecord per loop that is still open, with the innermost loop on top. Break and
    ''' continue nodes are collected on the top record until its branch index is known, and then
    ''' they are patched. Pop and Peek are declared Shadows, so a caller holding a plain Stack
    ''' reference gets the untyped base versions instead. Push(Object) also stays reachable, and
    ''' pushing anything other than a LoopRecord makes the typed casts fail.
    ''' </summary>
    Public Class LoopRecordStack
        Inherits System.Collections.Stack

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Opens a new loop scope with empty break and continue lists.
        ''' </summary>
        Public Overloads Sub Push()
            MyBase.Push(New LoopRecord())
        End Sub

        Public Shadows Function Pop() As LoopRecord
            Return CType(MyBase.Pop(), LoopRecord)
        End Function

        Public Shadows Function Peek() As LoopRecord
            Return CType(MyBase.Peek(), LoopRecord)
        End Function

        ''' <summary>
        ''' Records the node on the innermost open loop. On an empty stack, Peek throws
        ''' InvalidOperationException.
        ''' </summary>
        Public Sub AddBreakNode(ByVal node As ComplexExprNode)
            Peek().BreakNodes.Add(node)
        End Sub

        ''' <summary>
        ''' Sets the same branch index on every break node collected for the innermost loop. It does
        ''' not pop the record, so the caller decides when the loop scope closes.
        ''' </summary>
        Public Sub UpdateBreakNodes(ByVal branchIndex As Integer)
            Dim nodes As ArrayList = Peek().BreakNodes
            For i As Integer = 0 To nodes.Count - 1
                Dim node As ComplexExprNode = CType(nodes(i), ComplexExprNode)
                node.Info.BranchIndex = branchIndex
            Next
        End Sub

        Public Sub AddContinueNode(ByVal node As ComplexExprNode)
            Peek().ContinueNodes.Add(node)
        End Sub

        ''' <summary>
        ''' Same as UpdateBreakNodes, but for the continue nodes of the innermost loop.
        ''' </summary>
        Public Sub UpdateContinueNodes(ByVal branchIndex As Integer)
            Dim nodes As ArrayList = Peek().ContinueNodes
            For i As Integer = 0 To nodes.Count - 1
                Dim node As ComplexExprNode = CType(nodes(i), ComplexExprNode)
                node.Info.BranchIndex = branchIndex
            Next
        End Sub
    End Class


    Public Class LoopRecord
        Public BreakNodes As ArrayList
        Public ContinueNodes As ArrayList

        Public Sub New()
            BreakNodes = New ArrayList()
            ContinueNodes = New ArrayList()
        End Sub
    End Class


    Public Class SharedResources
        Public RandomNumberGenerator As MersenneTwister
        Public ProcessStack As ComplexNumber()
        Public SymbolStack As ComplexSymbol()
        ''' <summary>
        ''' With useSharedStacks true, the instance holds references to the shared arrays and
        ''' generator, so every such instance sees the same stack contents. Otherwise it gets
        ''' private stacks of 501 elements each, since 500 is the upper bound. Its generator is
        ''' seeded from the shared generator's Next(), which advances the shared sequence.
        ''' </summary>
        Public Sub New(ByVal useSharedStacks As Boolean)
            If (useSharedStacks) Then
                Me.ProcessStack = m_SharedProcessStack
                Me.SymbolStack = m_SharedSymbolStack
                Me.RandomNumberGenerator = m_SharedRandomNumberGenerator
            Else
                Me.ProcessStack = New ComplexNumber(500) {}
                Me.SymbolStack = New ComplexSymbol(500) {}
                Me.RandomNumberGenerator = New MersenneTwister(m_SharedRandomNumberGenerator.Next())
            End If
        End Sub
    End Class


    Public Enum ArgumentProcessingDirective
        VariableAssignment = 0
        PlaceholderInitialize = 1
        Skip = 2
    End Enum

    Public Enum ControllerTypes
        None = 0
        Classic = 1
        OrbitTrap = 2
        Orbital = 3
    End Enum

    ''' <summary>
    ''' Returns True on success. On failure it reports a message back through errorText.
    ''' </summary>
    Public Delegate Function OverrideValue(ByVal name As String, ByVal value As ComplexNumber, ByRef errorText As String) As Boolean

    Private Delegate Function ProcessingFunction(ByVal s As String, ByRef pos As Integer, ByRef errorFound As Boolean, ByRef errorText As String) As ComplexExprTreeNode

    Private Enum WorkingBlockType
        OuterBlockStatement = 0
        IfStatement = 1
        IfElseStatement = 2
        WhileStatement = 3
        ForStatement = 4
        SwitchStatement = 5
        ObjectDefinition = 6
        MacroDefinition = 7
        DefineBlock = 8
    End Enum

End Class

End Namespace
