' Builds display text for option specs, holds data-file specs and registers their table and header
' contents as literal symbols, and exposes property pages as a tree of editor nodes. ToolTip and
' Range turn an option's type and numeric limits into hover text. DataFileSpecArray wraps an
' ArrayList of DataFileSpec and deep-copies or compares its items in order. LoadLiterals compiles
' a spec's table against the shared literal list and then appends the spec's own symbols to that
' same list, so name clashes across specs show up as errors. Editor nodes find their child pages
' by matching each page spec's Parent against their own page name.
Imports MiveNex.Utilities
Imports MiveNex.ImageTools
Imports MiveNex.Geometry
Imports System.Windows.Forms

Namespace MiveNex.FractalTools
Partial Public Class ProcessingInstructionsProperties
    Implements ICloneable

#Region "OptionSpec Class"
    Partial Public Class OptionSpec
        Implements ICloneable

        ''' <summary>
        ''' Starts from a word for the option type, where a divider shows its caption instead, then
        ''' appends ": " and the Range text if there is any, then a CRLF and the Hint. For example,
        ''' an IntegerOption with range "0 &lt;= N &lt; 10" and hint "Step count" gives "Integer: 0
        ''' &lt;= N &lt; 10" on one line and "Step count" on the next. Hint must not be Nothing,
        ''' because its Length is read.
        ''' </summary>
        Public Function ToolTip() As String
            Dim s As String, r As String
            s = ""
            Select Case Type
            Case OptionSpecType.OptionDivider : s = Caption
            Case OptionSpecType.ComplexOption : s = "Complex"
            Case OptionSpecType.IntegerOption : s = "Integer"
            Case OptionSpecType.FloatOption : s = "Float"
            Case OptionSpecType.BooleanOption : s = "Boolean"
            Case OptionSpecType.EnumOption : s = "Choice"
            Case OptionSpecType.IndexedEnumOption : s = "Choice"
            Case OptionSpecType.IntegerEnumOption : s = "Integer"
            Case OptionSpecType.FunctionProxyOption : s = "Function"
            Case OptionSpecType.OptionMapOption : s = "Choice"
            Case OptionSpecType.SamplePointValueOption : s = "Choice"
            Case OptionSpecType.ColorOption : s = "Color"
            Case OptionSpecType.ColorSetOption : s = "ColorSet"
            Case OptionSpecType.GradientIndexOption : s = "Gradient"
            End Select
            ' Range is empty for every type except Float, Integer and IntegerEnum, so only those
            ' show a range part.
            r = Range()
            If r.Length <> 0 Then
                s = s + ": " + r
            End If
            If Hint.Length <> 0 Then
                s = s + ControlChars.CrLf & Hint
            End If
            Return s
        End Function   'ToolTip

        ''' <summary>
        ''' Returns a bound expression only for numeric option types that have at least one finite
        ''' limit; with both limits infinite the result is empty. The Allow flags choose "&lt;="
        ''' over "&lt;". For example, MinValue 0 with AllowMinValue True, MaxValue 10 with
        ''' AllowMaxValue False and Caption "N" give "0 &lt;= N &lt; 10", while a finite MaxValue
        ''' alone gives "N &lt;= 10" or "N &lt; 10".
        ''' </summary>
        Public Function Range() As String
            Dim s As String
            s = ""
            If Type = OptionSpecType.FloatOption OrElse Type = _
                OptionSpecType.IntegerOption OrElse Type = _
                OptionSpecType.IntegerEnumOption Then
                If (Not Double.IsNegativeInfinity(MinValue) OrElse _
                    Not Double.IsPositiveInfinity(MaxValue)) Then
                    If Not Double.IsNegativeInfinity(MinValue) Then
                        s = MinValue.ToString()
                        If AllowMinValue Then
                            s = s + " <= "
                        Else
                            s = s + " < "
                        End If
                    End If
                    ' The caption sits between the limits, and an infinite limit leaves only the
                    ' caption and the other side.
                    s = s + Caption
                    If Not Double.IsPositiveInfinity(MaxValue) Then
                        If AllowMaxValue Then
                            s = s + " <= "
                        Else
                            s = s + " < "
                        End If
                        s = s + MaxValue.ToString()
                    End If
                End If
            End If
            Return s
        End Function   'Range

        ''' <summary>
        ''' Splits EnumArray on commas each time it is read, so the names are not trimmed and a
        ''' caller looping over many items repeats the split.
        ''' </summary>
        Public ReadOnly Property SplitEnumArray() As String()
            Get
                Return Split(EnumArray, ",")
            End Get
        End Property

        ''' <summary>
        ''' Reads the comma-separated entry at a zero-based index. An index beyond the last entry
        ''' throws the usual array index exception.
        ''' </summary>
        Default Public ReadOnly Property EnumArrayItem(ByVal index As Integer) As String
            Get
                Dim s() As String = SplitEnumArray()
                Return s(index)
            End Get
        End Property

    End Class
#End Region

#Region "DataFileSpec Class"
    ''' <summary>
    ''' Typed ArrayList of DataFileSpec items, whose order matters to Equals.
    ''' </summary>
    Public Class DataFileSpecArray
        Inherits System.Collections.ArrayList

        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        ''' <summary>
        ''' The default capacity is 16, which only presizes the list and does not limit it.
        ''' </summary>
        Public Sub New()
            MyBase.New(16)
        End Sub

        Default Public Property Item(ByVal index As Integer) As DataFileSpec
            Get
                Return CType(MyBase.Item(index), DataFileSpec)
            End Get
            Set(ByVal Value As DataFileSpec)
                MyBase.Item(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Two arrays are equal only when they have the same count and each pair at the same
        ''' position compares equal through DataFileSpec.Equals, so the same specs in a different
        ''' order are unequal.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As DataFileSpecArray) As Boolean
            Dim index As Integer
            If Count <> target.Count Then
                Return False
            End If
            For index = 0 To Count - 1
                If Me(index).Equals(target(index)) = False Then
                    Return False
                End If
            Next
            Return True
        End Function   'Equals()

        ''' <summary>
        ''' Scans the specs in order and returns True at the first one whose Name matches through
        ''' CommonTools.StringMatch.
        ''' </summary>
        Public Function Exists(ByVal name As String) As Boolean
            Dim index As Integer
            For index = 0 To Count - 1
                If MiveNex.Utilities.CommonTools.StringMatch(name, _
                    Me(index).Name) Then
                    Return True
                End If
            Next
        End Function    'Exists()

        ''' <summary>
        ''' Replaces the contents with clones of the source items, so later edits to either array's
        ''' specs do not reach the other. Capacity is raised first so the adds do not regrow the
        ''' list.
        ''' </summary>
        Public Sub Copy(ByVal source As DataFileSpecArray)
            Dim index As Integer
            Clear()
            If Capacity < source.Count Then
                Capacity = source.Count
            End If
            For index = 0 To source.Count - 1
                Add(source(index).Clone())
            Next
        End Sub   'Copy

        ''' <summary>
        ''' Presizes the new array to the current count, and Copy then fills it with cloned specs.
        ''' </summary>
        Public Overloads Function Clone() As DataFileSpecArray
            Dim target As New DataFileSpecArray(Count)
            target.Copy(Me)
            Return target
        End Function   'Clone

    End Class

    ''' <summary>
    ''' Describes one data file with its table, the conditions for enabling and showing it, and the
    ''' UI editor bound to it.
    ''' </summary>
    Public Class DataFileSpec
        Implements ICloneable
        Public PageName As String
        Public Name As String
        Public Path As String
        Public Type As String
        Public Suffix As String
        Public Columns As Integer
        Public Header As Boolean
        ''' <summary>
        ''' The Enabled and Visible groups are each copied by Copy and compared by Equals field by
        ''' field, so a new field here needs adding to both methods.
        ''' </summary>
        Public EnabledExpr As String = ""
        Public EnabledInline As Boolean = False
        Public EnabledComparisonOption As Integer = 0
        Public EnabledComparisonOperator As ComparisonOperator = ComparisonOperator.EqualTo
        Public EnabledComparisonValue As Double = 0
        Public VisibleExpr As String = ""
        Public VisibleInline As Boolean = False
        Public VisibleComparisonOption As Integer = 0
        Public VisibleComparisonOperator As ComparisonOperator = ComparisonOperator.EqualTo
        Public VisibleComparisonValue As Double = 0
        ''' <summary>
        ''' Copy writes into this table rather than replacing it, so it must be set before Copy
        ''' runs, as Clone does.
        ''' </summary>
        Public DataTbl As DataTable
        ''' <summary>
        ''' Control, IsVisible and ErrorText are neither copied nor compared, so clones start with
        ''' their defaults and equality ignores them.
        ''' </summary>
        Public Control As DataTableEditor
        Public IsVisible As Boolean = True
        Public ErrorText As String

        Sub New()
        End Sub 'New

        ''' <summary>
        ''' Only this subset is taken from the arguments; the Inline and comparison fields keep
        ''' their declared defaults.
        ''' </summary>
        Sub New(ByVal pageName As String, ByVal name As String, _
                ByVal path As String, ByVal type As String, _
                ByVal suffix As String, ByVal columns As Integer, _
                ByVal header As Boolean, ByVal enabledExpr As String, _
                ByVal visibleExpr As String, _
                ByVal dataTbl As DataTable)
            Me.PageName = pageName
            Me.Name = name
            Me.Path = path
            Me.Type = type
            Me.Suffix = suffix
            Me.Columns = columns
            Me.Header = header
            Me.EnabledExpr = enabledExpr
            Me.VisibleExpr = visibleExpr
            Me.DataTbl = dataTbl
        End Sub 'New

        Public Sub Copy(ByVal source As DataFileSpec)
            Me.PageName = source.PageName
            Me.Name = source.Name
            Me.Path = source.Path
            Me.Type = source.Type
            Me.Suffix = source.Suffix
            Me.Columns = source.Columns
            Me.Header = source.Header
            Me.EnabledExpr = source.EnabledExpr
            Me.EnabledInline = source.EnabledInline
            Me.EnabledComparisonOption = source.EnabledComparisonOption
            Me.EnabledComparisonOperator = source.EnabledComparisonOperator
            Me.EnabledComparisonValue = source.EnabledComparisonValue
            Me.VisibleExpr = source.VisibleExpr
            Me.VisibleInline = source.VisibleInline
            Me.VisibleComparisonOption = source.VisibleComparisonOption
            Me.VisibleComparisonOperator = source.VisibleComparisonOperator
            Me.VisibleComparisonValue = source.VisibleComparisonValue
            ' Delegates the table contents to DataTbl.Copy, which is why the target's DataTbl must
            ' already exist.
            Me.DataTbl.Copy(source.DataTbl)
        End Sub   'Copy

        ''' <summary>
        ''' Compares the tables first, then every copied field, and returns False on the first
        ''' difference.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As DataFileSpec) As Boolean
            If Me.DataTbl.Equals(target.DataTbl) = False Then
                Return False
            End If
            If Me.PageName <> target.PageName OrElse _
                Me.Name <> target.Name OrElse _
                Me.Path <> target.Path OrElse _
                Me.Type <> target.Type OrElse _
                Me.Suffix <> target.Suffix OrElse _
                Me.Columns <> target.Columns OrElse _
                Me.Header <> target.Header OrElse _
                Me.EnabledExpr <> target.EnabledExpr OrElse _
                Me.EnabledInline <> target.EnabledInline OrElse _
                Me.EnabledComparisonOption <> target.EnabledComparisonOption OrElse _
                Me.EnabledComparisonOperator <> target.EnabledComparisonOperator OrElse _
                Me.EnabledComparisonValue <> target.EnabledComparisonValue OrElse _
                Me.VisibleExpr <> target.VisibleExpr OrElse _
                Me.VisibleInline <> target.VisibleInline OrElse _
                Me.VisibleComparisonOption <> target.VisibleComparisonOption OrElse _
                Me.VisibleComparisonOperator <> target.VisibleComparisonOperator OrElse _
                Me.VisibleComparisonValue <> target.VisibleComparisonValue Then
                Return False
            End If
            Return True
        End Function   'Equals

        Public Overloads Function Clone() As DataFileSpec
            Dim target As New DataFileSpec
            ' The table is cloned before Copy so that Copy has a separate table to fill and the
            ' clone never shares the source table.
            target.DataTbl = DataTbl.Clone()
            target.Copy(Me)
            Return target
        End Function   'Clone

        ''' <summary>
        ''' Lets ICloneable callers reach the typed Clone, so they also get a separate table.
        ''' </summary>
        Private Overloads Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function   'Clone

        ''' <summary>
        ''' The order is fixed: the table is compiled against the current literals, then header
        ''' fields are added when Header is set, then the table symbol is added. On failure
        ''' ErrorText holds the reason and the method returns False, and any symbols added before
        ''' the failure remain in the list.
        ''' </summary>
        Public Function LoadLiterals(ByVal literals As System.Collections.ArrayList) As Boolean
            If DataTbl.Compile(literals) = False Then
                ErrorText = DataTbl.ErrorText
                Return False
            End If
            If Header Then
                If AddLiteralHeaderFields(literals) = False Then
                    Return False
                End If
            End If
            If AddLiteralDataTable(literals) = False Then
                Return False
            End If
            Return True
        End Function 'LoadLiterals

        ''' <summary>
        ''' Fails when the spec name is already present in the literals. Otherwise it creates a
        ''' symbol from the name plus "[,]", for example "Pts[,]" from "Pts", sized rows by columns
        ''' over the table's values.
        ''' </summary>
        Private Function AddLiteralDataTable(ByVal literals As System.Collections.ArrayList) As Boolean
            Dim tableName As String
            Dim symbName As String
            Dim cs As ComplexExpr.ComplexSymbol
            tableName = Me.Name
            symbName = tableName + "[,]"
            If LookupLiteral(tableName, literals) Is Nothing Then
                cs = ComplexExpr.CreateComplexSymbol(symbName, False)
                cs.ArrayData = DataTbl.DataValues
                cs.ArrayDim1 = DataTbl.Rows
                cs.ArrayDim2 = DataTbl.Columns
                cs.IsLiteral = True
                literals.Add(cs)
                Return True
            Else
                ' For a spec named "Pts" this gives the message "Symbol 'Pts' is already in use."
                ErrorText = String.Format("Symbol '{0}' is already in use.", _
                    tableName)
                Return False
            End If
        End Function 'AddLiteralDataTable

        ''' <summary>
        ''' Adds one literal per header field, named as the spec name, a dot and the field name, for
        ''' example "Pts.Scale". It stops at the first name already in use, and fields added before
        ''' that remain in the list.
        ''' </summary>
        Private Function AddLiteralHeaderFields(ByVal literals As System.Collections.ArrayList) As Boolean
            Dim head As DataTable.HeaderField
            Dim heads As System.Collections.ArrayList
            Dim index As Integer
            Dim symbName As String
            Dim cs As ComplexExpr.ComplexSymbol
            heads = Me.DataTbl.HeaderFields
            For index = 0 To heads.Count - 1
                head = CType(heads(index), DataTable.HeaderField)
                symbName = Name + "." + head.Name
                If LookupLiteral(symbName, literals) Is Nothing Then
                    cs = ComplexExpr.CreateComplexSymbol(symbName, False)
                    cs.Data = head.Data
                    cs.IsLiteral = True
                    literals.Add(cs)
                Else
                    ErrorText = String.Format("Symbol '{0}' is already in use.", _
                        symbName)
                    Return False
                End If
            Next
            Return True
        End Function 'AddLiteralHeaderFields

        ''' <summary>
        ''' Linear scan that returns the first symbol whose name matches under
        ''' CommonTools.StringMatch, or Nothing when none does.
        ''' </summary>
        Private Function LookupLiteral(ByVal name As String, _
                ByVal literals As System.Collections.ArrayList) As ComplexExpr.ComplexSymbol
            Dim index As Integer
            Dim cs As ComplexExpr.ComplexSymbol
            For index = 0 To literals.Count - 1
                cs = CType(literals(index), ComplexExpr.ComplexSymbol)
                If MiveNex.Utilities.CommonTools.StringMatch(name, cs.Name) Then
                    Return cs
                End If
            Next
            Return Nothing
        End Function 'LookupLiteral

    End Class
#End Region

#Region "ProcessingInstructionsPropertiesEditorNode Class"
    ''' <summary>
    ''' Tree node for one property page, identified by its page name, with all nodes sharing the
    ''' same properties object.
    ''' </summary>
    Friend Class ProcessingInstructionsPropertiesEditorNode
        Implements IPropertiesEditorNode

        Private m_ProcessingInstructionsProperties As ProcessingInstructionsProperties
        Private m_PageName As String

        Public Sub New(ByVal properties As ProcessingInstructionsProperties, ByVal pageName As String)
            m_ProcessingInstructionsProperties = properties
            m_PageName = pageName
        End Sub 'New

        ''' <summary>
        ''' Sizes the array for every page spec, fills it only with pages whose Parent matches this
        ''' page name, then trims it to the number found. It returns Nothing, not an empty array,
        ''' when there are no page specs or none match.
        ''' </summary>
        Private Function Children() As MiveNex.Utilities.IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
            Dim pageSpecs As ProcessingInstructionsProperties.PageSpecArray
            Dim childNodes() As MiveNex.Utilities.IPropertiesEditorNode
            Dim index As Integer
            Dim childIndex As Integer
            Dim pageSpec As ProcessingInstructionsProperties.PageSpec
            pageSpecs = m_ProcessingInstructionsProperties.PageSpecs
            If pageSpecs.Count <> 0 Then
                ReDim childNodes(pageSpecs.Count - 1)
                childIndex = 0
                For index = 0 To pageSpecs.Count - 1
                    pageSpec = pageSpecs(index)
                    If CommonTools.StringMatch(pageSpec.Parent, _
                        m_PageName) Then
                        childNodes(childIndex) = _
                            New ProcessingInstructionsPropertiesEditorNode( _
                                m_ProcessingInstructionsProperties, _
                                pageSpec.Name)
                        childIndex += 1
                    End If
                Next
                If childIndex <> 0 Then
                    ReDim Preserve childNodes(childIndex - 1)
                    Return childNodes
                End If
            End If
            Return Nothing
        End Function 'Children

        Private Function CreateEditor( _
                ByVal container As Utilities.IPropertiesEditorContainer) _
                As Utilities.IPropertiesEditor Implements Utilities.IPropertiesEditorNode.CreateEditor
            ' Sync runs before the editor is built, so the editor starts from state that Sync has
            ' updated.
            m_ProcessingInstructionsProperties.Sync()
            Return New ProcessingInstructionsPropertiesEditor( _
                Label(), m_ProcessingInstructionsProperties, m_PageName)
        End Function  'CreateEditor

        ''' <summary>
        ''' The page name doubles as the node's label and as the editor title passed in
        ''' CreateEditor.
        ''' </summary>
        Private Function Label() As String Implements Utilities.IPropertiesEditorNode.Label
            Return m_PageName
        End Function 'Label

        Public Function IsInstructionsEditor() As Boolean Implements Utilities.IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function 'IsInstructionsEditor

        ''' <summary>
        ''' Uses the owner's help path when it is neither Nothing nor empty, and otherwise falls
        ''' back to the default page path.
        ''' </summary>
        Public Function HelpPath() As String Implements Utilities.IPropertiesEditorNode.HelpPath
            Dim path As String
            path = m_ProcessingInstructionsProperties.Owner.HelpPath()
            If Not path Is Nothing AndAlso path.Length <> 0 Then
                Return path
            End If
            Return "proppage\props.htm"
        End Function 'HelpPath

        ''' <summary>
        ''' Disposing the editor's control frees the UI that CreateEditor created for this node.
        ''' </summary>
        Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements Utilities.IPropertiesEditorNode.ReleaseEditor
            editor.Control.Dispose()
        End Sub 'ReleaseEditor

    End Class
#End Region

#Region "Enums"
    ''' <summary>
    ''' Comparison used by the Enabled and Visible operator fields of DataFileSpec; Copy and Equals
    ''' treat it as a plain value.
    ''' </summary>
    Public Enum ComparisonOperator As Integer
        EqualTo = 0
        NotEqualTo = 1
        LessThanOrEqualTo = 2
        LessThan = 3
        GreaterThanOrEqualTo = 4
        GreaterThan = 5
    End Enum

    Public Enum OptionSpecSize As Integer
        Tiny = 0
        Small = 1
        Medium = 2
        Large = 3
    End Enum

    ''' <summary>
    ''' ToolTip maps each member to a label word, with several choice types sharing "Choice" and the
    ''' divider using its caption instead.
    ''' </summary>
    Public Enum OptionSpecType As Integer
        ComplexOption = 0
        IntegerOption = 1
        FloatOption = 2
        BooleanOption = 3
        EnumOption = 4
        IndexedEnumOption = 5
        IntegerEnumOption = 6
        FunctionProxyOption = 7
        OptionMapOption = 8
        SamplePointValueOption = 9
        ColorOption = 10
        ColorSetOption = 11
        OptionDivider = 12
        GradientIndexOption = 13
    End Enum

    Private Enum WorkingBlockType As Integer
        OuterBlockStatement = 0
        DefineBlock = 1
        EnumStatement = 2
        ConstantsStatement = 3
        FunctionSetStatement = 4
        OptionSetStatement = 5
        OptionMapStatement = 6
        OptionStatement = 7
        DividerStatement = 8
        PageStatement = 9
        DataFileStatement = 10
        EvalStatement = 11
    End Enum
#End Region

End Class
End Namespace
