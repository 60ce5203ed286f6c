' Holds one user-editable transformation program and turns it into something a renderer can run
' for each point. The program text lives in five processing sections. Solidify compiles those
' sections against the fractal's symbol table. When the compiled program matches a recognized
' builtin or pattern, an Info helper copies its parameters out so that Apply can run native code
' instead of evaluating the expression. Basic transformations map one z through
' BasicTransformationInfo. Symmetry transformations expand z into SymmetryPoint arrays through
' ApplySymmetryTransformation. Save, Load, Copy and Clone move Id, Title and instructions. The two
' nested classes connect transformations to the property editor and to object library lists.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.CommonTools
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Partial Public Class Transformation
    Implements IProcessingInstructionsOwner
    Implements ICloneable

    ''' <summary>
    ''' Identity used by the object library and by Equals. Constructors leave it unassigned; it
    ''' comes from Copy, Load or ObjectAccessor.CreateObject.
    ''' </summary>
    Public Id As Guid
    Public Title As String
    ''' <summary>
    ''' Built in both constructors over m_Section, so every section field below must already exist
    ''' when a constructor body runs.
    ''' </summary>
    Public Instructions As ProcessingInstructions
    Public Type As TransformationType = TransformationType.Basic
    ''' <summary>
    ''' Set by DoSolidify to whether the transform section compiled to a non-empty expression;
    ''' ApplySymmetryTransformation does nothing while it is False.
    ''' </summary>
    Public IsRequired As Boolean
    ''' <summary>
    ''' Copied from whichever Info helper was initialized during Solidify; it selects native Apply
    ''' over expression evaluation.
    ''' </summary>
    Public IsInline As Boolean
    Public InlineBasicTransformation As New BasicTransformationInfo
    Public InlineSymmetryTransformation As New SymmetryTransformationInfo
    ''' <summary>
    ''' The global and transform section expressions are constructed over this one instance, so they
    ''' share its resources, including the random generator the inline helpers draw from.
    ''' </summary>
    Public SharedResources As New ComplexExpr.SharedResources(False)
    Public CommentProcessingSection As New ProcessingInstructions.ProcessingSection("comment:")
    Public MacrosProcessingSection As New ProcessingInstructions.ProcessingSection("macros:")
    Public GlobalProcessingSection As New ProcessingInstructions.ProcessingSection("global:", New ComplexExpr(SharedResources))
    Public TransformProcessingSection As New ProcessingInstructions.ProcessingSection("transform:", New ComplexExpr(SharedResources))
    Public PropertiesProcessingSection As New ProcessingInstructions.ProcessingSection("properties:")
    ''' <summary>
    ''' Upper bound on symmetryCount, taken from the first dimension of symmetryArray[] after a
    ''' successful symmetry Solidify; zero means not yet solidified or not dimensioned.
    ''' </summary>
    Public SymmetryCountMax As Integer
    ''' <summary>
    ''' Field initializers run in declaration order, so the five sections exist before this array
    ''' captures them. The array order fixes the section indices used below.
    ''' </summary>
    Private m_Section() As ProcessingInstructions.ProcessingSection = { _
        CommentProcessingSection, _
        MacrosProcessingSection, _
        GlobalProcessingSection, _
        TransformProcessingSection, _
        PropertiesProcessingSection}
    ''' <summary>
    ''' Shown through DebugOutput.Alert, with the title as {0}, when a symmetry program compiles but
    ''' leaves symmetryArray[] with a zero first dimension.
    ''' </summary>
    Private Const SymmetryMaxError As String = "Error in Symmetry Transformation {0}: You must dimension symmetryArray[] in the global section of your program."
    ''' <summary>
    ''' Index 3 of m_Section is TransformProcessingSection; reordering m_Section without updating
    ''' this breaks the primary section passed to ProcessingInstructions.
    ''' </summary>
    Private m_PrimarySectionIndex As Integer = 3
    ''' <summary>
    ''' Index 1 of m_Section is MacrosProcessingSection, whose CompileMacros DoSolidify calls.
    ''' </summary>
    Private m_MacrosSectionIndex As Integer = 1
    Public ZOperand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("z", False)
    ''' <summary>
    ''' The symbol text declares the array that a symmetry program fills with pairs: the point at
    ''' even slots and its index in the real part of the following odd slot.
    ''' </summary>
    Public SymmetryArrayOperand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("SymmetryTransformationInfo symmetryArray[]", False)
    Public SymmetryCountOperand As ComplexExpr.ComplexSymbol = ComplexExpr.CreateComplexSymbol("symmetryCount", False)
    ''' <summary>
    ''' Operand set handed to DoSolidify by the symmetry Solidify overload; it is cleared before
    ''' each compile so stale values do not survive.
    ''' </summary>
    Private m_SymmetryOperands() As ComplexExpr.ComplexSymbol = { _
        ZOperand, _
        SymmetryArrayOperand, _
        SymmetryCountOperand}
    ''' <summary>
    ''' Set only by DoSolidify and read afterwards by both Solidify overloads, so
    ''' RegisterProgramSuccess needs DoSolidify to have run first.
    ''' </summary>
    Private m_Fractal As Fractal
    ''' <summary>
    ''' Reset at the start of every compile and handed to ResetSpecialObjects, so each compile
    ''' starts from a fresh tiling state.
    ''' </summary>
    Private m_HyperbolicTiling As New HyperbolicTiling
    ''' <summary>
    ''' Cleared at the start of DoSolidify and set only by a successful compile. The symmetry
    ''' Solidify can clear it again.
    ''' </summary>
    Private m_IsValid As Boolean

    ''' <summary>
    ''' The default title depends on the type. Any other type value leaves Title as Nothing.
    ''' </summary>
    Public Sub New( _
            ByVal type As TransformationType)
        Select Case type
            Case TransformationType.Basic
                Title = "My Transformation"
            Case TransformationType.Symmetry
                Title = "My Symmetry Transformation"
        End Select
        ' Instructions receives Me as owner, so the IProcessingInstructionsOwner members below
        ' answer for this object.
        Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
        Me.Type = type
    End Sub

    ''' <summary>
    ''' Builds a new transformation of the given type and copies Id, Title and instructions from
    ''' source. The Type comes from the argument, not from source.
    ''' </summary>
    Public Sub New( _
            ByVal type As TransformationType, _
            ByVal source As Transformation)
        Instructions = New ProcessingInstructions(Me, m_Section, m_PrimarySectionIndex)
        Me.Type = type
        ' Copy runs after Instructions exists, because Copy writes into it.
        Copy(source)
    End Sub

    ''' <summary>
    ''' Maps the transformation kind to the owner kind that ProcessingInstructions reports. Unknown
    ''' values fall back to the basic Transformation owner.
    ''' </summary>
    Private Shared Function OwnerType(ByVal type As TransformationType) As ProcessingInstructions.OwnerType
        Select Case type
            Case TransformationType.Basic
                Return ProcessingInstructions.OwnerType.Transformation
            Case TransformationType.Symmetry
                Return ProcessingInstructions.OwnerType.SymmetryTransformation
            Case Else
                Return ProcessingInstructions.OwnerType.Transformation
        End Select
    End Function

    ''' <summary>
    ''' XML element name shared by Save and Load, so a file written for one type is rejected when
    ''' loaded as the other.
    ''' </summary>
    Public Shared Function ElementName(ByVal type As TransformationType) As String
        Select Case type
            Case TransformationType.Basic
                Return "Transformation"
            Case TransformationType.Symmetry
                Return "SymmetryTransformation"
            Case Else
                Return "UnknownTransformationType"
        End Select
    End Function

    ''' <summary>
    ''' Writes one element named for Type, with Id and Title attributes, and the instructions nested
    ''' inside; Load expects exactly this shape.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
        Dim tagName As String = ElementName(Type)
        xtw.WriteStartElement(tagName)
        xtw.WriteAttributeString("Id", Id.ToString())
        xtw.WriteAttributeString("Title", Title)
        Instructions.Save(xtw, includePropertyValueOverrides)
        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The reader must be positioned on the transformation's start element. A different element
    ''' name throws, and an Id attribute that is not a valid Guid string makes the Guid constructor
    ''' throw.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
        If Not xtr.IsElement(ElementName(Type)) Then Throw New Exception("bad file format")
        Id = New Guid(xtr.GetAttribute("Id"))
        Title = xtr.GetAttribute("Title")
        ' Steps past the start element so that Instructions.Load begins on the first nested node.
        xtr.Read()
        Instructions.Load(xtr, includePropertyValueOverrides)
        ' Leaves the reader on the closing transformation element.
        xtr.Read()
    End Sub

    ''' <summary>
    ''' Copies identity and instructions but not Type, IsRequired, IsInline or compiled state, so a
    ''' copy must be solidified again before use.
    ''' </summary>
    Public Sub Copy( _
            ByVal source As Transformation, _
            Optional ByVal copyProperties As Boolean = True)
        Id = source.Id
        Title = source.Title
        Instructions.Copy(source.Instructions, copyProperties)
    End Sub

    ''' <summary>
    ''' Overload taking a Transformation, not an override of Object.Equals. Type, Id, Title and
    ''' instructions must all match; checkProperties False ignores property values.
    ''' </summary>
    Public Function Equals( _
            ByVal target As Transformation, _
            Optional ByVal checkProperties As Boolean = True) As Boolean
        If Type <> target.Type OrElse _
           Not Id.Equals(target.Id) OrElse _
           Title <> target.Title OrElse _
           Not BuiltinPropertiesEqual(target) OrElse _
           Not Instructions.Equals(target.Instructions, checkProperties) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Has no builtin properties to compare, so it returns True and leaves Equals decided by the
    ''' other checks.
    ''' </summary>
    Public Function BuiltinPropertiesEqual(ByVal target As Transformation) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Creates a fresh object of the same Type and copies into it, so the clone carries the same
    ''' Id.
    ''' </summary>
    Public Function Clone(Optional ByVal copyProperties As Boolean = True) As Transformation
        Dim newTransform As New Transformation(Type)
        newTransform.Copy(Me, copyProperties)
        Return newTransform
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Overrides Function ToString() As String
        Return Title
    End Function

    ''' <summary>
    ''' Compares instructions while ignoring property values. The inline lookups use it to recognize
    ''' a builtin program whatever its current settings.
    ''' </summary>
    Public Function MatchingInstructions(ByVal target As Transformation) As Boolean
        Return Instructions.Equals(target.Instructions, False)
    End Function

    Public Sub SyncProperties(ByVal f As Fractal)
        Instructions.SyncProperties(f)
    End Sub

    ''' <summary>
    ''' Compile path for basic transformations. After DoSolidify, a valid, non-empty program is
    ''' offered to the inline helper. Only when orbit access is required does the helper receive the
    ''' fractal, which ZPrevious needs to read the previous orbit point.
    ''' </summary>
    Public Sub Solidify( _
            ByVal f As Fractal, _
            ByVal operands() As ComplexExpr.ComplexSymbol, _
            ByVal orbitAccessRequired As Boolean)
        DoSolidify(f, operands, orbitAccessRequired)
        ' An empty or failed program skips inline setup, and IsInline keeps its previous value;
        ' ApplySymmetryTransformation checks IsRequired before IsInline.
        If m_IsValid AndAlso IsRequired Then
            If orbitAccessRequired Then
                InlineBasicTransformation.Initialize(Me, m_Fractal)
            Else
                InlineBasicTransformation.Initialize(Me)
            End If
            IsInline = InlineBasicTransformation.IsInline
        End If
        ' Reports success or failure to the fractal on every path, including when the instructions
        ' fail to update.
        m_Fractal.RegisterProgramSuccess(m_IsValid)
    End Sub

    ''' <summary>
    ''' Compile path for symmetry transformations, always against the three symmetry operands and
    ''' without orbit access.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal)
        ' Clears z, symmetryArray[] and symmetryCount so that the array dimension read below comes
        ' from this compile only.
        ComplexExpr.ComplexSymbol.ClearSymbols(m_SymmetryOperands)
        SymmetryCountMax = 0
        DoSolidify(f, m_SymmetryOperands, False)
        If m_IsValid AndAlso IsRequired Then
            ' The first dimension of symmetryArray[] after compiling becomes the clamp for
            ' symmetryCount during evaluation; for example, symmetryArray[12] gives at most 12
            ' points.
            SymmetryCountMax = SymmetryArrayOperand.ArrayDim1
            If SymmetryCountMax = 0 Then
                DebugOutput.Alert(String.Format(vbCrLf & SymmetryMaxError, Title))
                m_IsValid = False
            End If
            If m_IsValid Then
                ' Runs only when the array was dimensioned, because the inline helper reads
                ' symmetryCount and the array data.
                InlineSymmetryTransformation.Initialize(Me)
                IsInline = InlineSymmetryTransformation.IsInline
            End If
        End If
        m_Fractal.RegisterProgramSuccess(m_IsValid)
    End Sub

    ''' <summary>
    ''' Shared compile sequence. It sets up the instruction sections, gathers macros and constants
    ''' from the properties, compiles macros, builds a symbol table, resets special objects and
    ''' compiles the whole program. Each stage runs only if the previous one succeeded, and
    ''' m_IsValid stays False unless the final compile succeeds.
    ''' </summary>
    Private Sub DoSolidify( _
            ByVal f As Fractal, _
            ByVal operands() As ComplexExpr.ComplexSymbol, _
            ByVal orbitAccessRequired As Boolean)
        m_Fractal = f
        m_IsValid = False
        ' Instructions is solidified against the fractal before sections update, since
        ' UpdateSections and the later stages work from the solidified instructions.
        Instructions.Solidify(m_Fractal)
        If Instructions.UpdateSections(Me) Then
            ' Clones the default literal list, so the macros added by Properties.Solidify go into
            ' this copy and not into the list DefaultLiteralArray returned.
            Dim macrosList As ArrayList = DirectCast(CompilerTools.DefaultLiteralArray().Clone(), ArrayList)
            Dim constantsList As New ArrayList()
            If Instructions.Properties.Solidify(macrosList, constantsList) Then
                ' Proxies are built from the constants the properties produced; the same proxies
                ' feed both macro compilation and the final compile.
                Dim proxies As ComplexExpr.FunctionProxy() = CompilerTools.Proxies(constantsList)
                ' Only the macros section is compiled here, through the index into m_Section; the
                ' other sections compile in Instructions.Compile.
                Dim macros As ComplexExpr.ComplexExprMacros = m_Section(m_MacrosSectionIndex).CompileMacros(macrosList, proxies)
                If macros.IsValid Then
                    Dim symbols As New ComplexExpr.ComplexSymbolTable()
                    ' Macro symbols are added before the operands, so the table holds both the
                    ' property-driven names and z or the symmetry operands.
                    symbols.Add(macrosList)
                    symbols.Add(operands)
                    m_HyperbolicTiling.Reset()
                    ' Passing the fractal as the first special object gives compiled code orbit
                    ' access; otherwise it gets Nothing there.
                    If orbitAccessRequired Then
                        Instructions.ResetSpecialObjects(m_Fractal, m_Fractal.Controller, Nothing, Nothing, Nothing, m_HyperbolicTiling, Nothing)
                    Else
                        Instructions.ResetSpecialObjects(Nothing, m_Fractal.Controller, Nothing, Nothing, Nothing, m_HyperbolicTiling, Nothing)
                    End If
                    m_IsValid = Instructions.Compile(m_Fractal.GlobalSymbolTable, symbols, proxies, macros)
                End If
            End If
            ' Set whenever the sections updated, even if a later stage failed, so IsRequired can
            ' be True while m_IsValid is False.
            IsRequired = Not IsEmpty()
        End If
    End Sub

    ''' <summary>
    ''' Emptiness is judged by the transform section's compiled expression only; other sections may
    ''' still hold text.
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Return TransformProcessingSection.ComplexExpr.IsEmpty
    End Function

    ''' <summary>
    ''' Fills pointArray with the symmetric images of z and sets pointCount. Callers must size
    ''' pointArray for the largest count the chosen path can produce. Nothing is written when
    ''' IsRequired is False, so pointCount keeps the caller's value.
    ''' </summary>
    Public Sub ApplySymmetryTransformation(ByVal z As ComplexNumber, ByRef pointArray() As SymmetryPoint, ByRef pointCount As Integer)
        If IsRequired Then
            If IsInline Then
                'Inline symmetry transformations
                InlineSymmetryTransformation.Apply(z, pointArray, pointCount)
                'Remove all invalid return values
                Dim src As Integer
                ' Compacts in place. Points whose real or imaginary part is NaN are dropped, and
                ' the later ones move down. For example, with three points where the second is
                ' NaN, the third moves to slot 1 and pointCount becomes 2.
                Dim dst As Integer = 0
                For src = 0 To pointCount - 1
                    Dim z1 As ComplexNumber = pointArray(src).Z
                    If Not Double.IsNaN(z1.R) Then
                        If Not Double.IsNaN(z1.I) Then
                            ' Skips the self-assignment while no point has been dropped yet.
                            If dst <> src Then pointArray(dst) = pointArray(src)
                            dst = dst + 1
                        End If
                    End If
                Next src
                pointCount = dst
            Else
                'Copy z into z-operand
                ZOperand.Data = z
                'Evaluate the expression
                TransformProcessingSection.ComplexExpr.Evaluate()
                'Read symmetryCount, at most SymmetryCountMax
                pointCount = Math.Min(CInt(SymmetryCountOperand.Data.R), SymmetryCountMax)
                ' A NaN, zero or negative symmetryCount leaves no points. Math.Min keeps a larger
                ' count from reading past the dimensioned array.
                If pointCount <= 0 Then
                    pointCount = 0
                Else
                    'Read the result array from symmetryArray[] into pointArray()
                    Dim src As Integer = 0
                    ' src walks symmetryArray[] two slots per point, while dst counts only the
                    ' points kept.
                    Dim dst As Integer = 0
                    Dim x As Integer
                    For x = 0 To pointCount - 1
                        ' Even slot holds the point; the odd slot after it carries the index in
                        ' its real part.
                        Dim z1 As ComplexNumber = SymmetryArrayOperand.ArrayData(src)
                        Dim index As Double = SymmetryArrayOperand.ArrayData(src + 1).R
                        'Remove all NaNs from target array
                        If Not Double.IsNaN(z1.R) AndAlso Not Double.IsNaN(z1.I) AndAlso Not Double.IsNaN(index) Then
                            ' Clamps to the Short range used by SymmetryPoint.Index, so CShort
                            ' cannot overflow; for example, 40000 becomes 32767 and -3 becomes 0.
                            If index < 0.0# Then index = 0.0#
                            If index > 32767.0# Then index = 32767.0#
                            Dim q As Integer = dst
                            pointArray(q).Z = z1
                            pointArray(q).Index = CShort(index)
                            dst = dst + 1
                        End If
                        ' Advances even when the point was dropped, so the pairs stay aligned with
                        ' the array layout.
                        src = src + 2
                    Next x
                    pointCount = dst
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the index stored with each pair in symmetryArray[] into pointArray, as it stands when
    ''' called. The inline affine and Mobius paths call it once and then reuse those indices. It
    ''' reads two slots per point, from the odd slot of each pair.
    ''' </summary>
    Public Sub InitializeSymmetryTransformationIndex( _
            ByRef pointArray() As SymmetryPoint, _
            ByVal pointCount As Integer)
        Dim src As Integer = 0
        Dim dst As Integer = 0
        Dim x As Integer
        For x = 0 To pointCount - 1
            Dim index As Double = SymmetryArrayOperand.ArrayData(src + 1).R
            ' A NaN index becomes 0. Other values are clamped to 0..32767 before CShort, as in
            ' ApplySymmetryTransformation.
            If Double.IsNaN(index) Then
                index = 0.0#
            Else
                If index < 0 Then index = 0
                If index > 32767 Then index = 32767
            End If
            pointArray(dst).Index = CShort(index)
            dst = dst + 1
            src = src + 2
        Next x
    End Sub

#Region " IProcessingInstructionsOwner Interface Implementation "

    ''' <summary>
    ''' Owner kind follows Type through OwnerType, so an unknown type reports as a basic
    ''' transformation.
    ''' </summary>
    Private Function IProcessingInstructionsOwner_Type() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
        Return OwnerType(Type)
    End Function

    Private Function IProcessingInstructionsOwner_Name() As String Implements IProcessingInstructionsOwner.Name
        ' Combines the owner kind's enum name with the quoted title; for example, a basic
        ' transformation titled Spin reports Transformation 'Spin'.
        Return OwnerType(Type).ToString & " '" & Title & "'"
    End Function

    Private Function IProcessingInstructionsOwner_Data() As Object Implements IProcessingInstructionsOwner.Data
        Return Me
    End Function

    Private Function IProcessingInstructionsOwner_HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
        Return ""
    End Function

#End Region

#Region " TransformationEditorNode member class "

    ''' <summary>
    ''' Tree node for the properties editor. It creates one TransformationEditor per node the first
    ''' time and reuses that editor afterwards through a key registered with the fractal.
    ''' </summary>
    Friend Class TransformationEditorNode
        Implements IPropertiesEditorNode

        Public Sub New( _
                ByVal f As Fractal, _
                ByVal obj As Transformation, _
                Optional ByVal title As String = Nothing)
            m_Fractal = f
            m_Transformation = obj
            m_Title = title
        End Sub

        ''' <summary>
        ''' Children are the editors Instructions offers for the fractal, so the tree shows the
        ''' program's sections and properties below this node.
        ''' </summary>
        Private Function ChildEditorNodes() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Return m_Transformation.Instructions.Editors(m_Fractal)
        End Function

        ''' <summary>
        ''' The first call creates and registers the editor and stores its key. Later calls fetch
        ''' the editor by that key and refresh it for display instead of building a new one.
        ''' </summary>
        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            Dim editor As TransformationEditor
            If m_Key < 0 Then
                editor = New TransformationEditor( _
                        container, _
                        m_Transformation)
                m_Key = m_Fractal.AddPropertiesEditor(editor)
            Else
                editor = DirectCast(m_Fractal.GetPropertiesEditor(m_Key), TransformationEditor)
                editor.UpdateForDisplay()
            End If
            Return editor
        End Function

        ''' <summary>
        ''' Without a title the node shows the transformation title; with title Outer and
        ''' transformation title Spin it shows Outer: Spin.
        ''' </summary>
        Private Function NodeLabel() As String Implements IPropertiesEditorNode.Label
            If m_Title Is Nothing Then
                Return m_Transformation.Title
            End If
            Return m_Title & ": " & m_Transformation.Title
        End Function

        Public Function IsInstructionsEditor() As Boolean _
                Implements IPropertiesEditorNode.IsInstructionsEditor
            Return True
        End Function

        Public Function HelpPath() As String _
                Implements IPropertiesEditorNode.HelpPath
            Select Case m_Transformation.Type
                Case TransformationType.Basic
                    Return "program\trn.htm"
                Case TransformationType.Symmetry
                    Return "program\symtrn.htm"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Does nothing, so the editor stays registered under m_Key and is found again by the next
        ''' CreateEditor.
        ''' </summary>
        Public Sub ReleaseEditor( _
                ByVal editor As IPropertiesEditor) _
                Implements IPropertiesEditorNode.ReleaseEditor
        End Sub

        Private m_Fractal As Fractal
        Private m_Transformation As Transformation
        Private m_Title As String
        ''' <summary>
        ''' -1 marks that no editor has been registered for this node yet.
        ''' </summary>
        Private m_Key As Integer = -1

    End Class

#End Region

#Region " Transformation member class "

    ''' <summary>
    ''' Adapts one TransformationArray to the generic object library interface. Creation, naming,
    ''' saving and clipboard selection all follow the array's transformation type, and the array's
    ''' Saved event is forwarded as ObjectsSaved.
    ''' </summary>
    Public Class ObjectAccessor
        Implements IObjectAccessor

#Region " Constructors "

        Public Sub New(ByVal objs As TransformationArray)
            m_Objects = objs
        End Sub

#End Region

#Region " IObjectAccessor Interface Implementation "

        ''' <summary>
        ''' Shared fields, so every accessor of the same type uses the same clipboard: copies made
        ''' from one list can be pasted into another list of that type.
        ''' </summary>
        Private Shared ObjectClipboard0 As New ObjectClipboard
        Private Shared ObjectClipboard1 As New ObjectClipboard

        ''' <summary>
        ''' Returns the clipboard for the array's type, or Nothing for an unknown type.
        ''' </summary>
        Public Function Clipboard() As ObjectClipboard Implements IObjectAccessor.Clipboard
            Select Case m_Objects.Type
                Case TransformationType.Basic
                    Return ObjectClipboard0
                Case TransformationType.Symmetry
                    Return ObjectClipboard1
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
            Return New TransformationControl()
        End Function

        ''' <summary>
        ''' New objects get a fresh Guid and reset instructions, so they never share identity with
        ''' existing entries.
        ''' </summary>
        Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
            Dim obj As New Transformation(m_Objects.Type)
            obj.Id = Guid.NewGuid
            obj.Instructions.Reset()
            Return obj
        End Function

        Public Function Objects() As ArrayList Implements IObjectAccessor.Objects
            Return m_Objects
        End Function

        Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
            m_Objects.Save()
        End Sub

        ''' <summary>
        ''' Saves the given objects to a separate array at path with the same type; m_Objects is
        ''' neither changed nor saved.
        ''' </summary>
        Public Sub SaveToFile(ByVal path As String, ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.SaveToFile
            Dim children As New TransformationArray(m_Objects.Type, path)
            children.AddRange(objs)
            children.Save()
        End Sub

        ''' <summary>
        ''' Builtin list for the array's type, or Nothing when the type is unknown.
        ''' </summary>
        Public Function BuiltInObjects() As ArrayList Implements IObjectAccessor.BuiltInObjects
            Select Case m_Objects.Type
                Case TransformationType.Basic
                    Return TransformationArray.BuiltInTransformations()
                Case TransformationType.Symmetry
                    Return TransformationArray.BuiltInSymmetryTransformations()
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Function ObjectId(ByVal obj As Object) As Guid Implements IObjectAccessor.ObjectId
            Return DirectCast(obj, Transformation).Id
        End Function

        Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
            DirectCast(obj, Transformation).Id = Guid.NewGuid
        End Sub

        Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
            Return DirectCast(obj, Transformation).Title
        End Function

        Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
            DirectCast(obj, Transformation).Title = title
        End Sub

        Public Function Path() As String Implements IObjectAccessor.Path
            Return m_Objects.Path
        End Function

        ''' <summary>
        ''' Library lists are recognized by reference against the shared My and Built-in arrays. Any
        ''' other list is named after its path plus a type tag, for example Extra [Symmetry
        ''' Transformations] for a symmetry array whose path base name is Extra.
        ''' </summary>
        Public Function Name() As String Implements IObjectAccessor.Name
            Select Case m_Objects.Type
                Case TransformationType.Basic
                    ' Is compares references, so a separate array with the same contents and path
                    ' still falls to the path-based name.
                    If m_Objects Is TransformationArray.MyTransformations() Then
                        Return "My Transformations"
                    ElseIf m_Objects Is TransformationArray.BuiltInTransformations() Then
                        Return "Built-in Transformations"
                    Else
                        Return BaseName(Path()) & " [Transformations]"
                    End If
                Case TransformationType.Symmetry
                    If m_Objects Is TransformationArray.MySymmetryTransformations() Then
                        Return "My Symmetry Transformations"
                    ElseIf m_Objects Is TransformationArray.BuiltInSymmetryTransformations() Then
                        Return "Built-in Symmetry Transformations"
                    Else
                        Return BaseName(Path()) & " [Symmetry Transformations]"
                    End If
                Case Else
                    Return BaseName(Path())
            End Select
        End Function

        ''' <summary>
        ''' Replaces the contents in place, so every holder of the same TransformationArray sees the
        ''' new objects.
        ''' </summary>
        Public Sub ResetObjects( _
                ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.ResetObjects
            m_Objects.Clear()
            m_Objects.AddRange(objs)
        End Sub

        Public Event ObjectsSaved() Implements IObjectAccessor.ObjectsSaved

        ''' <summary>
        ''' Bridges the array's Saved event to the interface event, which WithEvents on m_Objects
        ''' makes possible.
        ''' </summary>
        Private Sub m_Objects_Saved( _
                                 ByVal sender As Object, _
                                 ByVal e As EventArgs) _
                                 Handles m_Objects.Saved
            RaiseEvent ObjectsSaved()
        End Sub

#End Region

#Region " Member Variables "

        Private WithEvents m_Objects As TransformationArray

#End Region

    End Class

#End Region

#Region " Inline Symmetry Transformation Handlers "

    ''' <summary>
    ''' Kind of transformation program: Basic maps one z, and Symmetry produces a set of points with
    ''' indices.
    ''' </summary>
    Public Enum TransformationType
        Basic = 0
        Symmetry = 1
    End Enum

    ''' <summary>
    ''' One output of a symmetry transformation: the transformed point and an index clamped to the
    ''' Short range.
    ''' </summary>
    Public Structure SymmetryPoint
        Public Z As ComplexNumber
        Public Index As Short
    End Structure

    ''' <summary>
    ''' Inline runner for symmetry transformations. Initialize checks whether the compiled program
    ''' matches a builtin symmetry program or a recognized array pattern and copies out what Apply
    ''' needs. IsInline stays False when any required symbol or condition is missing.
    ''' </summary>
    Public Class SymmetryTransformationInfo
        Public IsInline As Boolean

        ''' <summary>
        ''' The first five values line up with the builtin lookup table's slots. NoMatch equals the
        ''' table length, which the lookup returns when nothing matches.
        ''' </summary>
        Public Enum TransformationType
            ComplexTransformations = 0
            TransformationPowers = 1
            AffineArray = 2
            MobiusArray = 3
            TransformationShift = 4
            NoMatch = 5
        End Enum

        ''' <summary>
        ''' Returns the slot of the first builtin whose instructions match t, ignoring property
        ''' values. The five-slot table is built once and cached in a Static local. When nothing
        ''' matches, the loop ends with i equal to 5, which is NoMatch.
        ''' </summary>
        Private Shared Function LookupInlineTransformation(ByVal t As Transformation) As TransformationType
            Static LookupInlineTransformationArray() As Transformation
            If LookupInlineTransformationArray Is Nothing Then
                Dim builtins As TransformationArray = TransformationArray.BuiltInSymmetryTransformations()
                ' New Transformation(4) has five elements, one per enum value before NoMatch;
                ' titles that find no builtin leave Nothing and are skipped.
                LookupInlineTransformationArray = New Transformation(4) { _
                    builtins.LookupTransformationByTitle("Complex Transformations"), _
                    builtins.LookupTransformationByTitle("Transformation Powers"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A")}
            End If
            Dim i As Integer
            For i = 0 To LookupInlineTransformationArray.Length - 1
                If Not LookupInlineTransformationArray(i) Is Nothing AndAlso _
                    t.MatchingInstructions(LookupInlineTransformationArray(i)) Then Exit For
            Next i
            Return CType(i, TransformationType)
        End Function

        Private Transform As Transformation
        Private Type As TransformationType

        Private InSeries As Boolean
        Private IndexMap As Integer
        Private SymmetryCount As Integer
        Private TransCount As Integer
        Private TransArray As TransformationArray

        Private MobiusCount As Integer
        Private MobiusArray() As MobiusTransform

        Private AffineCount As Integer
        Private AffineArray() As ComplexNumber

        Private GlobalsInitialized As Boolean

        ''' <summary>
        ''' Captures the program's parameters at this moment. Later changes to symbols need another
        ''' Initialize. The helper also resets GlobalsInitialized so that Apply reloads point
        ''' indices.
        ''' </summary>
        Public Sub Initialize(ByVal transform As Transformation)
            Dim c As ComplexExpr = transform.TransformProcessingSection.ComplexExpr

            Me.Transform = transform
            GlobalsInitialized = False
            IsInline = False
            ' The count comes from symmetryCount as it stands after compiling; zero or negative
            ' leaves IsInline False.
            SymmetryCount = CInt(transform.SymmetryCountOperand.Data.R)
            If SymmetryCount <= 0 Then Return

            Dim objectName As String
            Dim countName As String
            Dim indexName As String

            ' Matched builtins are checked for the symbols they need; otherwise the program text
            ' is tested against the array patterns in the Else branch.
            Type = LookupInlineTransformation(transform)
            If Type <> TransformationType.NoMatch Then
                'Check for matching function handlers
                Dim symbol As ComplexExpr.ComplexSymbol
                Select Case Type
                    Case TransformationType.TransformationPowers
                        ' Both builtin kinds work through the instructions' transformation array
                        ' and give up when it is not active.
                        If Not transform.Instructions.TransformationArrayActive Then Exit Sub
                        TransArray = transform.Instructions.TransformationArray
                        TransCount = transform.Instructions.TransformationArray.TransformationCount
                    Case TransformationType.ComplexTransformations
                        If Not transform.Instructions.TransformationArrayActive Then Exit Sub
                        TransArray = transform.Instructions.TransformationArray
                        TransCount = transform.Instructions.TransformationArray.TransformationCount
                        ' InSeries decides in Apply whether each transformation acts on the
                        ' previous result or on the original z.
                        symbol = c.Symbol("InSeries")
                        If symbol Is Nothing Then Exit Sub
                        InSeries = CInt(symbol.Data.R) <> 0
                End Select
                IsInline = True
            Else
                ' White space is removed so that the pattern tests see one normalized program text
                ' and return the array's name.
                Dim program As String = CompilerTools.RemoveWhiteSpace(transform.TransformProcessingSection.Instructions)
                objectName = ""
                countName = ""
                indexName = ""
                Dim countSymbol As ComplexExpr.ComplexSymbol
                Dim objectSymbol As ComplexExpr.ComplexSymbol
                ' Affine arrays hold six values per entry, and the array's first dimension must
                ' equal symmetryCount exactly.
                If CompilerTools.IsInlineAffineArray(program, objectName) Then
                    objectSymbol = c.Symbol(objectName)
                    If objectSymbol Is Nothing Then Exit Sub
                    ' A size mismatch leaves IsInline False, so the program is evaluated instead.
                    If objectSymbol.ArrayDim1 <> SymmetryCount Then Return
                    AffineArray = objectSymbol.ArrayData
                    Type = TransformationType.AffineArray
                ElseIf CompilerTools.IsInlineMobiusArray(program, objectName) Then
                    objectSymbol = c.Symbol(objectName)
                    If objectSymbol Is Nothing Then Exit Sub
                    If objectSymbol.ArrayDim1 <> SymmetryCount Then Return
                    ' The Mobius coefficients are copied into MobiusArray now, four per entry as
                    ' A, B, C and D, so later symbol changes do not reach Apply until Initialize
                    ' runs again.
                    MobiusCount = SymmetryCount
                    ReDim MobiusArray(MobiusCount - 1)
                    Dim i As Integer = 0
                    Dim index As Integer
                    For index = 0 To MobiusCount - 1
                        With MobiusArray(index)
                            .A = objectSymbol.ArrayData(i + 0)
                            .B = objectSymbol.ArrayData(i + 1)
                            .C = objectSymbol.ArrayData(i + 2)
                            .D = objectSymbol.ArrayData(i + 3)
                        End With
                        i = i + 4
                    Next index
                    Type = TransformationType.MobiusArray
                ElseIf CompilerTools.IsInlineTransformationShift(program, objectName, countName, indexName) Then
                    'Transformation shift
                    If Not transform.Instructions.TransformationArrayActive Then Exit Sub
                    ' Shift pattern: the pattern test returns the names of the Mobius array, its
                    ' count and the index mode.
                    TransArray = transform.Instructions.TransformationArray
                    TransCount = transform.Instructions.TransformationArray.TransformationCount
                    countSymbol = c.Symbol(indexName)
                    If countSymbol Is Nothing Then Exit Sub
                    ' Index mode 0, 1 or 2 picks how Apply numbers each point; any other value
                    ' leaves the program to evaluation.
                    IndexMap = CInt(countSymbol.Data.R)
                    If IndexMap < 0 Then Exit Sub
                    If IndexMap > 2 Then Return
                    countSymbol = c.Symbol(countName)
                    If countSymbol Is Nothing Then Exit Sub
                    ' The Mobius count comes from its own symbol, not symmetryCount, and must be
                    ' positive.
                    MobiusCount = CInt(countSymbol.Data.R)
                    If MobiusCount <= 0 Then Return
                    ReDim MobiusArray(MobiusCount - 1)
                    objectSymbol = c.Symbol(objectName)
                    If objectSymbol Is Nothing Then Exit Sub
                    ' Four coefficients per Mobius map; for example, a count of 3 needs at least
                    ' 12 array entries.
                    Dim size As Integer = MobiusCount * 4
                    If objectSymbol.ArrayData.Length < size Then Exit Sub
                    Dim i As Integer = 0
                    Dim index As Integer
                    For index = 0 To MobiusCount - 1
                        With MobiusArray(index)
                            .A = objectSymbol.ArrayData(i + 0)
                            .B = objectSymbol.ArrayData(i + 1)
                            .C = objectSymbol.ArrayData(i + 2)
                            .D = objectSymbol.ArrayData(i + 3)
                        End With
                        i = i + 4
                    Next index
                    Type = TransformationType.TransformationShift
                Else
                    Return
                End If
                IsInline = True
            End If
        End Sub

        ''' <summary>
        ''' Writes the images of z into pointArray and sets pointCount according to the type chosen
        ''' by Initialize. Types without a case leave both untouched.
        ''' </summary>
        Public Sub Apply( _
                    ByVal z As ComplexNumber, _
                    ByRef pointArray() As SymmetryPoint, _
                    ByRef pointCount As Integer)

            Select Case Type
                ' Each affine entry maps x and y with six real coefficients. Entry k uses slots 6k
                ' to 6k+5: x' = c0*x + c1*y + c4 and y' = c2*x + c3*y + c5.
                Case TransformationType.AffineArray
                    pointCount = SymmetryCount
                    ' Indices are loaded from symmetryArray[] only on the first call after
                    ' Initialize, since they do not depend on z.
                    If Not GlobalsInitialized Then
                        Transform.InitializeSymmetryTransformationIndex(pointArray, pointCount)
                        GlobalsInitialized = True
                    End If
                    Dim index As Integer
                    For index = 0 To pointCount - 1
                        Dim count As Integer = 6 * index
                        With pointArray(index)
                            .Z.R = AffineArray(count + 0).R * z.R + AffineArray(count + 1).R * z.I + AffineArray(count + 4).R
                            .Z.I = AffineArray(count + 2).R * z.R + AffineArray(count + 3).R * z.I + AffineArray(count + 5).R
                        End With
                    Next index
                ' Each point is z under one Mobius map, in array order, with indices loaded once
                ' as for affine arrays.
                Case TransformationType.MobiusArray
                    pointCount = SymmetryCount
                    If Not GlobalsInitialized Then
                        Transform.InitializeSymmetryTransformationIndex(pointArray, pointCount)
                        GlobalsInitialized = True
                    End If
                    Dim index As Integer
                    For index = 0 To pointCount - 1
                        pointArray(index).Z = MobiusArray(index).ForwardTransform(z)
                    Next index
                ' Failed transformations produce no point. The Index keeps the transformation
                ' number, so gaps can appear among the indices.
                Case TransformationType.ComplexTransformations
                    pointCount = 0
                    ' In series, z carries the result of each step into the next, and the first
                    ' failure ends the chain. The parallel branch below instead works on a fresh
                    ' copy z1 for each index.
                    If InSeries Then
                        Dim index As Integer
                        For index = 0 To SymmetryCount - 1
                            If Not TransArray.Apply(index, z) Then Exit For
                            With pointArray(pointCount)
                                .Z = z
                                .Index = CShort(index)
                            End With
                            pointCount = pointCount + 1
                        Next index
                    Else
                        ' Each transformation starts from the original z. For example, with three
                        ' transformations where the second fails, the points are (T0(z), 0) and
                        ' (T2(z), 2) and pointCount is 2.
                        Dim index As Integer
                        For index = 0 To SymmetryCount - 1
                            Dim z1 As ComplexNumber = z
                            If TransArray.Apply(index, z1) Then
                                With pointArray(pointCount)
                                    .Z = z1
                                    .Index = CShort(index)
                                End With
                                pointCount = pointCount + 1
                            End If
                        Next index
                    End If
                ' Point k is z after k+1 passes through all transformations, so the points are
                ' successive powers of the composite; the first failed pass stops the list.
                Case TransformationType.TransformationPowers
                    pointCount = 0
                    Dim index As Integer
                    For index = 0 To SymmetryCount - 1
                        If Not TransArray.ApplyAll(z) Then Exit For
                        With pointArray(pointCount)
                            .Z = z
                            .Index = CShort(index)
                        End With
                        pointCount = pointCount + 1
                    Next index
                ' For each Mobius map M and each transformation T, the point is M(T(M^-1(z))).
                ' That gives up to MobiusCount times TransCount points, and pointArray must have
                ' room for all of them.
                Case TransformationType.TransformationShift
                    pointCount = 0
                    Dim mtryIndex As Integer
                    For mtryIndex = 0 To MobiusCount - 1
                        Dim z1 As ComplexNumber = MobiusArray(mtryIndex).InverseTransform(z)
                        Dim transIndex As Integer
                        For transIndex = 0 To TransCount - 1
                            Dim z2 As ComplexNumber = z1
                            Dim index As Integer
                            ' Mode 0 numbers points by Mobius map, mode 1 by transformation, and
                            ' mode 2 by output position; for example, mode 2 gives 0, 1, 2 and so
                            ' on in the order points are kept.
                            Select Case IndexMap
                                Case 0 'Mobius
                                    index = mtryIndex
                                Case 1 'Transform
                                    index = transIndex
                                Case 2 'Appearance
                                    index = pointCount
                            End Select
                            If TransArray.Apply(transIndex, z2) Then
                                With pointArray(pointCount)
                                    ' The transformation's result is mapped forward through the
                                    ' same Mobius map that was inverted above, which conjugates T
                                    ' by M.
                                    .Z = MobiusArray(mtryIndex).ForwardTransform(z2)
                                    .Index = CShort(index)
                                End With
                                pointCount = pointCount + 1
                            End If
                        Next transIndex
                    Next mtryIndex
            End Select
        End Sub

    End Class

    ''' <summary>
    ''' Inline runner for basic transformations. Initialize recognizes a builtin program or a
    ''' pattern in the program text and caches its parameters. Apply then maps z natively, and parts
    ''' of the rotation setup are cached on first use.
    ''' </summary>
    Public Class BasicTransformationInfo
        Public IsInline As Boolean

        ''' <summary>
        ''' The first fifteen values line up with the builtin table's named slots. NoMatch equals
        ''' the table length of 23, and the pattern types are assigned directly by Initialize.
        ''' </summary>
        Private Enum TransformationType
            CompositeFunction = 0
            CombinedFunctions = 1
            ZRotate = 2
            ZRotateArgZ = 3
            ZReflect = 4
            ZShear = 5
            ZBend = 6
            ZShift = 7
            ZPrevious = 8
            CompositeTransform = 9
            WeightedAverage = 10
            WeightedLookup = 11
            PoincareDisk = 12
            ShapeValue = 13
            ShapeBlend = 14
            Julia = 15
            AffineTransformation1 = 16
            AffineTransformation2 = 17
            AffineTransformation3 = 18
            MobiusTransformation1 = 19
            MobiusTransformation2 = 20
            MobiusTransformation3 = 21
            CircleInversion = 22
            NoMatch = 23
        End Enum

        ''' <summary>
        ''' Returns the slot of the first builtin whose instructions match t, ignoring property
        ''' values. The 23-slot table is built once and cached in a Static local. No match yields
        ''' 23, which is NoMatch.
        ''' </summary>
        Private Shared Function LookupInlineTransformation(ByVal t As Transformation) As TransformationType
            Static LookupInlineTransformationArray() As Transformation
            If LookupInlineTransformationArray Is Nothing Then
                Dim builtins As TransformationArray = TransformationArray.BuiltInTransformations()
                ' New Transformation(22) has 23 elements; titles that find no builtin leave
                ' Nothing and are skipped by the loop.
                LookupInlineTransformationArray = New Transformation(22) { _
                    builtins.LookupTransformationByTitle("Composite Function"), _
                    builtins.LookupTransformationByTitle("Combined Functions"), _
                    builtins.LookupTransformationByTitle("Z Rotate"), _
                    builtins.LookupTransformationByTitle("Z Rotate Arg(z)"), _
                    builtins.LookupTransformationByTitle("Z Reflect"), _
                    builtins.LookupTransformationByTitle("Z Shear"), _
                    builtins.LookupTransformationByTitle("Z Bend"), _
                    builtins.LookupTransformationByTitle("Z Shift"), _
                    builtins.LookupTransformationByTitle("Z Previous"), _
                    builtins.LookupTransformationByTitle("Composite Transform"), _
                    builtins.LookupTransformationByTitle("Weighted Average"), _
                    builtins.LookupTransformationByTitle("Weighted Lookup"), _
                    builtins.LookupTransformationByTitle("Poincare Disk"), _
                    builtins.LookupTransformationByTitle("Shape Value"), _
                    builtins.LookupTransformationByTitle("Shape Blend"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A"), _
                    builtins.LookupTransformationByTitle("N/A")}
            End If
            Dim i As Integer
            For i = 0 To LookupInlineTransformationArray.Length - 1
                If Not LookupInlineTransformationArray(i) Is Nothing AndAlso _
                    t.MatchingInstructions(LookupInlineTransformationArray(i)) Then Exit For
            Next i
            Return CType(i, TransformationType)
        End Function

        ''' <summary>
        ''' Owning transformation, used in Apply to reach the shared random generator.
        ''' </summary>
        Private Transform As Transformation
        Private Type As TransformationType

        'CompositeFunction / CombinedFunctions
        Private ArgF As ComplexFunction.Type
        Private ArgG As ComplexFunction.Type
        Private MapF As MobiusTransform
        Private MapG As MobiusTransform
        Private ApplyMapF As Boolean
        Private ApplyMapG As Boolean
        Private ArgK As Double
        Private ArgL As Double
        Private ArgRadius As Double
        Private ArgAngle As Double
        Private ArgPower As Double
        Private ArgShift As Double
        Private ArgScale As Double
        Private ArgDirection As Integer
        Private ArgSpherical As Boolean
        Private ArgUseInverse As Boolean

        'CombinedFunctions
        Private Enum ExpressionType
            Add = 0
            Subtract = 1
            Multiply = 2
            Divide = 3
            Power = 4
            ArithmeticMean = 5
            GeometricMean = 6
            HarmonicMean = 7
            ContraHarmonicMean = 8
            LogarithmicMean = 9
            Power2Mean = 10
            Power3Mean = 11
        End Enum
        Private ArgExpression As ExpressionType

        'For Weighted Average
        Private Enum PowerMeanTypes
            PowerNeg3 = 0
            PowerNeg2 = 1
            PowerNeg1 = 2
            Power1 = 3
            Power2 = 4
            Power3 = 5
        End Enum
        Private ArgPowerMean As PowerMeanTypes

        'For Shape Value / Shape Blend
        Private ArgShape As CurveTrap.ShapeType
        Private ArgShape1 As CurveTrap.ShapeType
        Private ArgShape2 As CurveTrap.ShapeType
        Private ArgBlend As Double

        'Shape Value / Shape Blend / Inline Circle Inversion
        Private ArgCenter As ComplexNumber

        'For julia transform
        Private ArgIntPower As Integer

        'For Inline Affine and Mobius Transformations
        Private Sym0 As ComplexExpr.ComplexSymbol
        Private Sym1 As ComplexExpr.ComplexSymbol

        'For Weighted Lookup / Composite Transform
        Private TransCount As Integer
        Private TransArray As TransformationArray

        'For Weighted Average
        Private DataArray() As ComplexNumber
        Private DataCount As Integer

        'For Affine Transformations
        Private AffineObject() As ComplexNumber

        'For Mobius Transformations
        Private MobiusObject As MobiusTransform

        'Circle Inversion
        Private ArgIsLine As Integer

        'Globals
        Private m_GlobalsInitialized As Boolean
        Private m_CosAng As Double
        Private m_SinAng As Double

        'Orbit access for Z-Previous
        Private m_Fractal As Fractal

        ''' <summary>
        ''' Copies the parameters of a recognized program into fields. Any missing symbol or proxy
        ''' exits with IsInline False. f is given only when orbit access was requested, and
        ''' ZPrevious depends on it.
        ''' </summary>
        Public Sub Initialize(ByVal transform As Transformation, Optional ByVal f As Fractal = Nothing)
            Dim c As ComplexExpr = transform.TransformProcessingSection.ComplexExpr

            m_Fractal = f
            ' Clearing this makes the next Apply recompute the cached cosine and sine from the new
            ' angle.
            m_GlobalsInitialized = False
            Me.Transform = transform
            IsInline = False

            ' A builtin match picks a case below. Slot 15 and above, including NoMatch, falls to
            ' the text patterns in Case Else.
            Type = LookupInlineTransformation(transform)
            Select Case Type
                Case TransformationType.CompositeFunction, TransformationType.CombinedFunctions
                    Dim proxy As ComplexExpr.FunctionProxy
                    ' F and G are function proxies; their names are looked up to the
                    ' ComplexFunction types that Apply calls directly.
                    proxy = c.Proxy("F")
                    If proxy Is Nothing Then Exit Sub
                    ArgF = ComplexFunction.Lookup(proxy.FunctionName)
                    ' Map settings are read only for a non-identity function, because Apply skips
                    ' the function and its map entirely when it is Ident.
                    If ArgF <> ComplexFunction.Type.Ident Then
                        Dim symbol As ComplexExpr.ComplexSymbol
                        symbol = c.Symbol("ApplyMapF")
                        If symbol Is Nothing Then Exit Sub
                        ApplyMapF = symbol.Data.R <> 0.0#
                        If ApplyMapF Then
                            symbol = c.Symbol("MapF")
                            If symbol Is Nothing Then Exit Sub
                            ' A Mobius map stored as four complex entries A, B, C and D, used to
                            ' conjugate F in Apply.
                            MapF.A = symbol.ArrayData(0)
                            MapF.B = symbol.ArrayData(1)
                            MapF.C = symbol.ArrayData(2)
                            MapF.D = symbol.ArrayData(3)
                        End If
                    End If
                    proxy = c.Proxy("G")
                    If proxy Is Nothing Then Exit Sub
                    ArgG = ComplexFunction.Lookup(proxy.FunctionName)
                    If ArgG <> ComplexFunction.Type.Ident Then
                        Dim symbol As ComplexExpr.ComplexSymbol
                        symbol = c.Symbol("ApplyMapG")
                        If symbol Is Nothing Then Exit Sub
                        ApplyMapG = symbol.Data.R <> 0.0#
                        If ApplyMapG Then
                            symbol = c.Symbol("MapG")
                            If symbol Is Nothing Then Exit Sub
                            MapG.A = symbol.ArrayData(0)
                            MapG.B = symbol.ArrayData(1)
                            MapG.C = symbol.ArrayData(2)
                            MapG.D = symbol.ArrayData(3)
                        End If
                    End If
                    Dim s As ComplexExpr.ComplexSymbol
                    s = c.Symbol("Scale")
                    If s Is Nothing Then Exit Sub
                    ArgScale = s.Data.R
                    ' Only CombinedFunctions needs the combining expression. Its number maps onto
                    ' ExpressionType by value, for example 5 for ArithmeticMean.
                    If Type = TransformationType.CombinedFunctions Then
                        s = c.Symbol("Expression")
                        If s Is Nothing Then Exit Sub
                        ArgExpression = CType(CInt(s.Data.R), ExpressionType)
                    End If
                Case TransformationType.ZRotate
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Angle")
                    If symbol Is Nothing Then Exit Sub
                    ArgAngle = symbol.Data.R
                Case TransformationType.ZRotateArgZ
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("K")
                    If symbol Is Nothing Then Exit Sub
                    ArgK = symbol.Data.R
                Case TransformationType.ZReflect
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Angle")
                    If symbol Is Nothing Then Exit Sub
                    ArgAngle = symbol.Data.R
                Case TransformationType.ZShear
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Angle")
                    If symbol Is Nothing Then Exit Sub
                    ArgAngle = symbol.Data.R
                    symbol = c.Symbol("L")
                    If symbol Is Nothing Then Exit Sub
                    ArgL = symbol.Data.R
                Case TransformationType.ZBend
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Angle")
                    If symbol Is Nothing Then Exit Sub
                    ArgAngle = symbol.Data.R
                    symbol = c.Symbol("Power")
                    If symbol Is Nothing Then Exit Sub
                    ArgPower = symbol.Data.R
                Case TransformationType.ZShift
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Direction")
                    If symbol Is Nothing Then Exit Sub
                    ArgDirection = CInt(symbol.Data.R)
                    symbol = c.Symbol("L")
                    If symbol Is Nothing Then Exit Sub
                    ArgL = symbol.Data.R
                Case TransformationType.ZPrevious
                    Dim proxy As ComplexExpr.FunctionProxy
                    proxy = c.Proxy("F")
                    If proxy Is Nothing Then Exit Sub
                    ArgF = ComplexFunction.Lookup(proxy.FunctionName)
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("K")
                    If symbol Is Nothing Then Exit Sub
                    ArgK = symbol.Data.R
                ' Composite, weighted-average and weighted-lookup programs use the instructions'
                ' transformation array and give up when it is not active.
                Case TransformationType.CompositeTransform
                    If Not transform.Instructions.TransformationArrayActive Then Exit Sub
                    TransArray = transform.Instructions.TransformationArray
                    TransCount = transform.Instructions.TransformationArray.TransformationCount
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Scale")
                    If symbol Is Nothing Then Exit Sub
                    ArgScale = symbol.Data.R
                Case TransformationType.WeightedAverage
                    If Not transform.Instructions.TransformationArrayActive Then Exit Sub
                    TransArray = transform.Instructions.TransformationArray
                    TransCount = transform.Instructions.TransformationArray.TransformationCount
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("W")
                    If symbol Is Nothing Then Exit Sub
                    DataArray = symbol.ArrayData
                    DataCount = symbol.ArrayDim1
                    symbol = c.Symbol("Scale")
                    If symbol Is Nothing Then Exit Sub
                    ArgScale = symbol.Data.R
                    symbol = c.Symbol("Type")
                    If symbol Is Nothing Then Exit Sub
                    ' The Type symbol's value maps onto PowerMeanTypes; for example, 3 selects the
                    ' plain weighted sum.
                    ArgPowerMean = CType(CInt(symbol.Data.R), PowerMeanTypes)
                Case TransformationType.WeightedLookup
                    If Not transform.Instructions.TransformationArrayActive Then Exit Sub
                    TransArray = transform.Instructions.TransformationArray
                    TransCount = transform.Instructions.TransformationArray.TransformationCount
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("indexLUT")
                    If symbol Is Nothing Then Exit Sub
                    DataArray = symbol.ArrayData
                    DataCount = symbol.ArrayDim1
                    symbol = c.Symbol("Scale")
                    If symbol Is Nothing Then Exit Sub
                    ArgScale = symbol.Data.R
                ' The map m is read into MapF, reusing the CompositeFunction field, and Apply uses
                ' it for the disk fold.
                Case TransformationType.PoincareDisk
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Angle")
                    If symbol Is Nothing Then Exit Sub
                    ArgAngle = symbol.Data.R
                    symbol = c.Symbol("m")
                    If symbol Is Nothing Then Exit Sub
                    MapF.A = symbol.ArrayData(0)
                    MapF.B = symbol.ArrayData(1)
                    MapF.C = symbol.ArrayData(2)
                    MapF.D = symbol.ArrayData(3)
                Case TransformationType.ShapeValue
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Shape")
                    If symbol Is Nothing Then Exit Sub
                    ArgShape = CType(CInt(symbol.Data.R), CurveTrap.ShapeType)
                    symbol = c.Symbol("Center")
                    If symbol Is Nothing Then Exit Sub
                    ArgCenter = symbol.Data
                    symbol = c.Symbol("Angle")
                    If symbol Is Nothing Then Exit Sub
                    ArgAngle = symbol.Data.R
                    symbol = c.Symbol("Radius")
                    If symbol Is Nothing Then Exit Sub
                    ArgRadius = symbol.Data.R
                    symbol = c.Symbol("Spherical")
                    If symbol Is Nothing Then Exit Sub
                    ArgSpherical = symbol.Data.R <> 0.0#
                    symbol = c.Symbol("UseInverse")
                    If symbol Is Nothing Then Exit Sub
                    ArgUseInverse = symbol.Data.R <> 0.0#
                Case TransformationType.ShapeBlend
                    Dim symbol As ComplexExpr.ComplexSymbol
                    symbol = c.Symbol("Shape1")
                    If symbol Is Nothing Then Exit Sub
                    ArgShape1 = CType(CInt(symbol.Data.R), CurveTrap.ShapeType)
                    symbol = c.Symbol("Shape2")
                    If symbol Is Nothing Then Exit Sub
                    ArgShape2 = CType(CInt(symbol.Data.R), CurveTrap.ShapeType)
                    symbol = c.Symbol("Blend")
                    If symbol Is Nothing Then Exit Sub
                    ArgBlend = symbol.Data.R
                    symbol = c.Symbol("Center")
                    If symbol Is Nothing Then Exit Sub
                    ArgCenter = symbol.Data
                    symbol = c.Symbol("Angle")
                    If symbol Is Nothing Then Exit Sub
                    ArgAngle = symbol.Data.R
                    symbol = c.Symbol("Radius")
                    If symbol Is Nothing Then Exit Sub
                    ArgRadius = symbol.Data.R
                    symbol = c.Symbol("Spherical")
                    If symbol Is Nothing Then Exit Sub
                    ArgSpherical = symbol.Data.R <> 0.0#
                    symbol = c.Symbol("UseInverse")
                    If symbol Is Nothing Then Exit Sub
                    ArgUseInverse = symbol.Data.R <> 0.0#
                Case Else
                    'Check for basic function transforms
                    Dim program As String = CompilerTools.RemoveWhiteSpace(transform.TransformProcessingSection.Instructions)
                    ' Each pattern test reports the names of the symbols the program uses, and
                    ' those symbols are then looked up in the compiled expression.
                    Dim objectName As String = ""
                    Dim objectName1 As String = ""
                    ' Julia pattern: the Power symbol is truncated to an integer root count.
                    If CompilerTools.IsInlineJuliaTransform(program) Then
                        Dim symbol As ComplexExpr.ComplexSymbol
                        symbol = c.Symbol("Power")
                        If symbol Is Nothing Then Exit Sub
                        ArgIntPower = CInt(symbol.Data.R)
                        Type = TransformationType.Julia
                    ElseIf CompilerTools.IsInlineAffineTransform1(program, objectName) Then
                        Dim symbol As ComplexExpr.ComplexSymbol
                        symbol = c.Symbol(objectName)
                        If symbol Is Nothing Then Exit Sub
                        AffineObject = symbol.ArrayData
                        Type = TransformationType.AffineTransformation1
                    ElseIf CompilerTools.IsInlineAffineTransform2(program, objectName, objectName1) Then
                        Sym0 = c.Symbol(objectName)
                        If Sym0 Is Nothing Then Exit Sub
                        Sym1 = c.Symbol(objectName1)
                        If Sym1 Is Nothing Then Exit Sub
                        Type = TransformationType.AffineTransformation2
                    ElseIf CompilerTools.IsInlineAffineTransform3(program, objectName, objectName1) Then
                        Sym0 = c.Symbol(objectName)
                        If Sym0 Is Nothing Then Exit Sub
                        Sym1 = c.Symbol(objectName1)
                        If Sym1 Is Nothing Then Exit Sub
                        Type = TransformationType.AffineTransformation3
                    ElseIf CompilerTools.IsInlineMobiusTransform1(program, objectName) Then
                        Dim symbol As ComplexExpr.ComplexSymbol
                        symbol = c.Symbol(objectName)
                        If symbol Is Nothing Then Exit Sub
                        MobiusObject.A = symbol.ArrayData(0)
                        MobiusObject.B = symbol.ArrayData(1)
                        MobiusObject.C = symbol.ArrayData(2)
                        MobiusObject.D = symbol.ArrayData(3)
                        Type = TransformationType.MobiusTransformation1
                    ElseIf CompilerTools.IsInlineMobiusTransform2(program, objectName, objectName1) Then
                        Sym0 = c.Symbol(objectName)
                        If Sym0 Is Nothing Then Exit Sub
                        Sym1 = c.Symbol(objectName1)
                        If Sym1 Is Nothing Then Exit Sub
                        Type = TransformationType.MobiusTransformation2
                    ElseIf CompilerTools.IsInlineMobiusTransform3(program, objectName, objectName1) Then
                        Sym0 = c.Symbol(objectName)
                        If Sym0 Is Nothing Then Exit Sub
                        Sym1 = c.Symbol(objectName1)
                        If Sym1 Is Nothing Then Exit Sub
                        Type = TransformationType.MobiusTransformation3
                    ElseIf CompilerTools.IsInlineCircleInversion(program, objectName) Then
                        ' Circle-inversion objects hold a line flag, a center and a radius in
                        ' array slots 0, 1 and 2; for a line, Apply uses the radius slot as an
                        ' angle.
                        Dim symbol As ComplexExpr.ComplexSymbol
                        symbol = c.Symbol(objectName)
                        If symbol Is Nothing Then Exit Sub
                        ArgIsLine = CInt(symbol.ArrayData(0).R)
                        ArgCenter = symbol.ArrayData(1)
                        ArgRadius = symbol.ArrayData(2).R
                        Type = TransformationType.CircleInversion
                    End If
            End Select
            ' Reached only when no Exit Sub fired. If no text pattern matched, Type is still
            ' NoMatch and IsInline stays False.
            IsInline = (Type <> TransformationType.NoMatch)
        End Sub

        ''' <summary>
        ''' Transforms z in place according to the type chosen by Initialize. Several cases report
        ''' failure by setting z to ComplexNaN.
        ''' </summary>
        Public Sub Apply(ByRef z As ComplexNumber)
            Dim theta As Double
            Dim arg1 As Double
            Dim arg2 As Double

            Select Case Type
                ' Computes G(F(z)), with each function optionally conjugated by its Mobius map as
                ' inverse map, then function, then forward map, and finally scales the result.
                Case TransformationType.CompositeFunction
                    If ArgF <> ComplexFunction.Type.Ident Then
                        If ApplyMapF Then z = MapF.InverseTransform(z)
                        ComplexFunction.Apply(ArgF, z)
                        If ApplyMapF Then z = MapF.ForwardTransform(z)
                    End If
                    If ArgG <> ComplexFunction.Type.Ident Then
                        If ApplyMapG Then z = MapG.InverseTransform(z)
                        ComplexFunction.Apply(ArgG, z)
                        If ApplyMapG Then z = MapG.ForwardTransform(z)
                    End If
                    If ArgScale <> 1.0# Then
                        z.R = z.R * ArgScale
                        z.I = z.I * ArgScale
                    End If
                ' Evaluates F(z) and G(z) independently from the same z, then combines the two
                ' values, called a and b below, with the chosen expression and scale.
                Case TransformationType.CombinedFunctions
                    Dim arg As ComplexNumber = z
                    If ArgF <> ComplexFunction.Type.Ident Then
                        If ApplyMapF Then arg = MapF.InverseTransform(arg)
                        ComplexFunction.Apply(ArgF, arg)
                        If ApplyMapF Then arg = MapF.ForwardTransform(arg)
                    End If
                    ' arg holds F(z) and arg0 holds G(z), as a and b in the expressions below.
                    Dim arg0 As ComplexNumber = z
                    If ArgG <> ComplexFunction.Type.Ident Then
                        If ApplyMapG Then arg0 = MapG.InverseTransform(arg0)
                        ComplexFunction.Apply(ArgG, arg0)
                        If ApplyMapG Then arg0 = MapG.ForwardTransform(arg0)
                    End If
                    Select Case ArgExpression
                        Case ExpressionType.Add
                            z.R = arg.R + arg0.R
                            z.I = arg.I + arg0.I
                        Case ExpressionType.Subtract
                            z.R = arg.R - arg0.R
                            z.I = arg.I - arg0.I
                        Case ExpressionType.Multiply
                            z.R = arg.R * arg0.R - arg.I * arg0.I
                            z.I = arg.R * arg0.I + arg.I * arg0.R
                        Case ExpressionType.Divide
                            ' a divided by b, delegated to ComplexNumber.Divide.
                            z = ComplexNumber.Divide(arg, arg0)
                        Case ExpressionType.Power
                            z = ComplexNumber.Power(arg, arg0)
                        Case ExpressionType.ArithmeticMean
                            z.R = (arg.R + arg0.R) / 2.0#
                            z.I = (arg.I + arg0.I) / 2.0#
                        ' Principal square root of a times b.
                        Case ExpressionType.GeometricMean
                            Dim zz As New ComplexNumber()
                            zz.R = arg.R * arg0.R - arg.I * arg0.I
                            zz.I = arg.R * arg0.I + arg.I * arg0.R
                            z = ComplexNumber.Sqrt(zz)
                        ' 2ab/(a+b); a zero sum returns zero before the division. For example, a =
                        ' 2 and b = 4 give 16/6, about 2.667.
                        Case ExpressionType.HarmonicMean
                            z.R = arg.R + arg0.R
                            z.I = arg.I + arg0.I
                            If z.R = 0 AndAlso z.I = 0 Then
                                z = ComplexConstants.ComplexZero
                                Exit Sub
                            End If
                            Dim zz As New ComplexNumber()
                            zz.R = (arg.R * arg0.R - arg.I * arg0.I) * 2
                            zz.I = (arg.R * arg0.I + arg.I * arg0.R) * 2
                            z = ComplexNumber.Divide(zz, z)
                        ' (a² + b²)/(a + b), with the same zero-sum guard; a = 2 and b = 4 give
                        ' 20/6, about 3.333.
                        Case ExpressionType.ContraHarmonicMean
                            z.R = arg.R + arg0.R
                            z.I = arg.I + arg0.I
                            If z.R = 0 AndAlso z.I = 0 Then
                                z = ComplexConstants.ComplexZero
                                Exit Sub
                            End If
                            arg = ComplexNumber.Power(arg, 2)
                            arg0 = ComplexNumber.Power(arg0, 2)
                            Dim zz As New ComplexNumber()
                            zz.R = arg.R + arg0.R
                            zz.I = arg.I + arg0.I
                            z = ComplexNumber.Divide(zz, z)
                        ' (b − a)/(log b − log a). When a equals b the mean is a itself, which
                        ' avoids 0/0.
                        Case ExpressionType.LogarithmicMean
                            z.R = arg0.R - arg.R
                            z.I = arg0.I - arg.I
                            If z.R = 0 AndAlso z.I = 0 Then
                                z = arg
                                Exit Sub
                            End If
                            z = ComplexNumber.Divide(z, ComplexNumber.Subtract(ComplexNumber.Log(arg0), ComplexNumber.Log(arg)))
                        ' Principal square root of the average of the squares; a = 1 and b = 7
                        ' give the square root of 25, which is 5.
                        Case ExpressionType.Power2Mean
                            arg = ComplexNumber.Power(arg, 2)
                            arg0 = ComplexNumber.Power(arg0, 2)
                            Dim zz As New ComplexNumber()
                            zz.R = (arg.R + arg0.R) / 2.0#
                            zz.I = (arg.I + arg0.I) / 2.0#
                            z = ComplexNumber.Root(zz, 2, 0)
                        Case ExpressionType.Power3Mean
                            arg = ComplexNumber.Power(arg, 3)
                            arg0 = ComplexNumber.Power(arg0, 3)
                            Dim zz As New ComplexNumber()
                            zz.R = (arg.R + arg0.R) / 2.0#
                            zz.I = (arg.I + arg0.I) / 2.0#
                            z = ComplexNumber.Root(zz, 3, 0)
                    End Select
                    If ArgScale <> 1.0# Then
                        z.R = z.R * ArgScale
                        z.I = z.I * ArgScale
                    End If
                ' The cosine and sine are computed once from ArgAngle and reused until Initialize
                ' runs again.
                Case TransformationType.ZRotate
                    If Not m_GlobalsInitialized Then
                        theta = 0.017453292519943295 * ArgAngle
                        m_CosAng = Math.Cos(theta)
                        m_SinAng = Math.Sin(theta)
                        m_GlobalsInitialized = True
                    End If
                    ' Standard rotation. If the cached values were cos 0 and sin 1, z = 1 + 0i
                    ' would become 0 + 1i. arg1 holds the new real part so that z.R is still
                    ' unchanged when z.I is computed.
                    arg1 = z.R * m_CosAng - z.I * m_SinAng
                    z.I = z.I * m_CosAng + z.R * m_SinAng
                    z.R = arg1
                ' The rotation angle is K times arg(z). For example, z = i and K = 2 rotate by
                ' twice a quarter turn, giving −i.
                Case TransformationType.ZRotateArgZ
                    arg1 = Math.Atan2(z.I, z.R) * ArgK
                    arg2 = Math.Cos(arg1)
                    theta = Math.Sin(arg1)
                    arg1 = z.R * arg2 - z.I * theta
                    z.I = z.I * arg2 + z.R * theta
                    z.R = arg1
                Case TransformationType.ZReflect
                    If Not m_GlobalsInitialized Then
                        ' The factor here is twice the ZRotate factor. Conjugating and then
                        ' rotating by twice an angle reflects across the line through the origin
                        ' at that angle.
                        theta = 0.03490658503988659 * ArgAngle
                        m_CosAng = Math.Cos(theta)
                        m_SinAng = Math.Sin(theta)
                        m_GlobalsInitialized = True
                    End If
                    z.I = -z.I
                    ' With a zero angle the reflection is plain conjugation across the real axis.
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng - z.I * m_SinAng
                        z.I = z.I * m_CosAng + z.R * m_SinAng
                        z.R = arg1
                    End If
                ' Rotates into the shear frame, shears, then rotates back. Both rotations are
                ' skipped for a zero angle.
                Case TransformationType.ZShear
                    If Not m_GlobalsInitialized Then
                        theta = 0.017453292519943295 * ArgAngle
                        m_CosAng = Math.Cos(theta)
                        m_SinAng = Math.Sin(theta)
                        m_GlobalsInitialized = True
                    End If
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng + z.I * m_SinAng
                        z.I = z.I * m_CosAng - z.R * m_SinAng
                        z.R = arg1
                    End If
                    ' For |L| < 1, x moves by y times L, so L = 0.5 turns 1 + 2i into 2 + 2i.
                    ' Otherwise y moves by x divided by L, so L = 2 turns 4 + 1i into 4 + 3i. This
                    ' keeps the shear factor at or below 1 in both branches.
                    If ArgL > -1.0# AndAlso ArgL < 1.0# Then
                        z.R = z.R + z.I * ArgL
                    Else
                        z.I = z.I + z.R / ArgL
                    End If
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng - z.I * m_SinAng
                        z.I = z.I * m_CosAng + z.R * m_SinAng
                        z.R = arg1
                    End If
                ' In the rotated frame, negative coordinates are stretched or squeezed and
                ' positive ones are left alone.
                Case TransformationType.ZBend
                    If Not m_GlobalsInitialized Then
                        theta = 0.017453292519943295 * ArgAngle
                        m_CosAng = Math.Cos(theta)
                        m_SinAng = Math.Sin(theta)
                        m_GlobalsInitialized = True
                    End If
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng + z.I * m_SinAng
                        z.I = z.I * m_CosAng - z.R * m_SinAng
                        z.R = arg1
                    End If
                    ' With Power = 1 and a zero angle, −1 − 1i becomes −2 − 0.5i. x is multiplied
                    ' by 1 + Power while y is divided by it.
                    If z.R < 0 Then z.R = z.R * (1.0# + ArgPower)
                    If z.I < 0 Then z.I = z.I / (1.0# + ArgPower)
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng - z.I * m_SinAng
                        z.I = z.I * m_CosAng + z.R * m_SinAng
                        z.R = arg1
                    End If
                ' Moves the chosen coordinate L toward zero. Direction 0 uses the real part and
                ' any other value the imaginary part. With L = 1, 3 becomes 2, −3 becomes −2, and
                ' 0 counts as non-negative and becomes −1.
                Case TransformationType.ZShift
                    If ArgDirection = 0 Then
                        If z.R >= 0 Then
                            z.R = z.R - ArgL
                        Else
                            z.R = z.R + ArgL
                        End If
                    Else
                        If z.I >= 0 Then
                            z.I = z.I - ArgL
                        Else
                            z.I = z.I + ArgL
                        End If
                    End If
                ' Adds F(K times the previous orbit point) to z.
                Case TransformationType.ZPrevious
                    Dim arg0 As ComplexNumber
                    ' The previous orbit point is read only when Initialize got the fractal;
                    ' otherwise arg0 keeps the default value of the structure.
                    If Not m_Fractal Is Nothing Then
                        arg0 = m_Fractal.OrbitPoint(-1)
                    End If
                    arg0.R = arg0.R * ArgK
                    arg0.I = arg0.I * ArgK
                    If ArgF <> ComplexFunction.Type.Ident Then
                        ComplexFunction.Apply(ArgF, arg0)
                    End If
                    z.R = z.R + arg0.R
                    z.I = z.I + arg0.I
                ' Picks one of the ArgIntPower roots of z with the shared generator, so repeated
                ' calls land on different branches.
                Case TransformationType.Julia
                    Dim index As Integer = Transform.SharedResources.RandomNumberGenerator.Next(ArgIntPower)
                    z = ComplexNumber.Root(z, ArgIntPower, index)
                ' Runs all transformations in sequence; a failure gives NaN, otherwise the result
                ' is scaled.
                Case TransformationType.CompositeTransform
                    If Not TransArray.ApplyAll(z) Then
                        z = ComplexConstants.ComplexNaN
                    Else
                        If ArgScale <> 1.0# Then
                            z.R = z.R * ArgScale
                            z.I = z.I * ArgScale
                        End If
                    End If
                ' Weighted power mean over the transformed values T_k(z), with weights from the
                ' real parts of W. The sum of w times T_k(z)^p is taken back through the matching
                ' root or reciprocal. For example, p = 1 with weights 0.5 and 0.5 on values 2 and
                ' 4 gives 3.
                Case TransformationType.WeightedAverage
                    ' A structure local, so the sum starts from its default value on each call.
                    Dim sum As ComplexNumber
                    Dim index As Integer
                    For index = 0 To DataCount - 1
                        Dim z1 As ComplexNumber = z
                        If Not TransArray.Apply(index, z1) Then
                            z = ComplexConstants.ComplexNaN
                            Exit Sub
                        Else
                            ' For the negative powers, a zero value would be inverted, so the
                            ' whole result becomes zero instead.
                            Select Case ArgPowerMean
                                Case PowerMeanTypes.PowerNeg3
                                    If z1.R = 0 AndAlso z1.I = 0 Then
                                        z = ComplexConstants.ComplexZero
                                        Exit Sub
                                    End If
                                Case PowerMeanTypes.PowerNeg2
                                    If z1.R = 0 AndAlso z1.I = 0 Then
                                        z = ComplexConstants.ComplexZero
                                        Exit Sub
                                    End If
                                Case PowerMeanTypes.PowerNeg1
                                    If z1.R = 0 AndAlso z1.I = 0 Then
                                        z = ComplexConstants.ComplexZero
                                        Exit Sub
                                    End If
                            End Select
                            ' Raises each value to the mean's power p before weighting; Power1
                            ' leaves it unchanged.
                            Select Case ArgPowerMean
                                Case PowerMeanTypes.PowerNeg3
                                    z1 = ComplexNumber.Recip(ComplexNumber.Power(z1, 3))
                                Case PowerMeanTypes.PowerNeg2
                                    z1 = ComplexNumber.Recip(ComplexNumber.Power(z1, 2))
                                Case PowerMeanTypes.PowerNeg1
                                    z1 = ComplexNumber.Recip(z1)
                                Case PowerMeanTypes.Power1
                                Case PowerMeanTypes.Power2
                                    z1 = ComplexNumber.Power(z1, 2)
                                Case PowerMeanTypes.Power3
                                    z1 = ComplexNumber.Power(z1, 3)
                            End Select
                            Dim w As Double = DataArray(index).R
                            sum.R = sum.R + w * z1.R
                            sum.I = sum.I + w * z1.I
                        End If
                    Next index
                    ' Undoes the power on the weighted sum. For example, Power2 with weights 0.5
                    ' and 0.5 on 2 and 4 gives the square root of 10.
                    Select Case ArgPowerMean
                        Case PowerMeanTypes.PowerNeg3
                            z = ComplexNumber.Root(ComplexNumber.Recip(sum), 3, 0)
                        Case PowerMeanTypes.PowerNeg2
                            z = ComplexNumber.Root(ComplexNumber.Recip(sum), 2, 0)
                        Case PowerMeanTypes.PowerNeg1
                            z = ComplexNumber.Recip(sum)
                        Case PowerMeanTypes.Power1
                            z = sum
                        Case PowerMeanTypes.Power2
                            z = ComplexNumber.Root(sum, 2, 0)
                        Case PowerMeanTypes.Power3
                            z = ComplexNumber.Root(sum, 3, 0)
                    End Select
                    If ArgScale <> 1.0# Then
                        z.R = z.R * ArgScale
                        z.I = z.I * ArgScale
                    End If
                ' Chooses one transformation through indexLUT. Each LUT entry is one slot for the
                ' generator, so a transformation listed twice has two slots.
                Case TransformationType.WeightedLookup
                    Dim index As Integer
                    ' With one transformation or fewer there is nothing to choose, so index 0 is
                    ' used without calling the generator.
                    If TransCount > 1 Then
                        index = Transform.SharedResources.RandomNumberGenerator.Next(DataCount)
                        index = CInt(DataArray(index).R)
                    Else
                        index = 0
                    End If
                    ' A failed or out-of-list transformation gives NaN; otherwise the result is
                    ' scaled.
                    If Not TransArray.Apply(index, z) Then
                        z = ComplexConstants.ComplexNaN
                    Else
                        If ArgScale <> 1.0# Then
                            z.R = z.R * ArgScale
                            z.I = z.I * ArgScale
                        End If
                    End If
                ' Rotates into the frame, folds the lower half onto the upper, applies map m,
                ' unfolds, and rotates back. The map therefore acts symmetrically about the
                ' frame's real axis.
                Case TransformationType.PoincareDisk
                    If Not m_GlobalsInitialized Then
                        theta = 0.017453292519943295 * ArgAngle
                        m_CosAng = Math.Cos(theta)
                        m_SinAng = Math.Sin(theta)
                        m_GlobalsInitialized = True
                    End If
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng + z.I * m_SinAng
                        z.I = z.I * m_CosAng - z.R * m_SinAng
                        z.R = arg1
                    End If
                    ' Remembers which half z was in so that the same mirror can be undone after
                    ' the map.
                    Dim bb As Boolean = z.I < 0.0#
                    If bb Then
                        z.I = -z.I
                    End If
                    z = MapF.ForwardTransform(z)
                    If bb Then
                        z.I = -z.I
                    End If
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng - z.I * m_SinAng
                        z.I = z.I * m_CosAng + z.R * m_SinAng
                        z.R = arg1
                    End If
                ' Scales z radially about Center, in a frame rotated by Angle, so that its length
                ' follows the shape's value along that direction.
                Case TransformationType.ShapeValue
                    If Not m_GlobalsInitialized Then
                        theta = 0.017453292519943295 * ArgAngle
                        m_CosAng = Math.Cos(theta)
                        m_SinAng = Math.Sin(theta)
                        m_GlobalsInitialized = True
                    End If
                    ' Moves the center to the origin before rotating; the final steps rotate back
                    ' and then restore the center.
                    z.R = z.R - ArgCenter.R
                    z.I = z.I - ArgCenter.I
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng + z.I * m_SinAng
                        z.I = z.I * m_CosAng - z.R * m_SinAng
                        z.R = arg1
                    End If
                    Dim arg As Double
                    ' The origin has no direction, and dividing by |z| there would fail, so it is
                    ' left unchanged.
                    If z.R <> 0.0# OrElse z.I <> 0.0# Then
                        arg = CurveTrap.ShapeValue(ArgShape, z)
                        If ArgUseInverse Then
                            ' With UseInverse the scale factor is |z| times Radius over the shape
                            ' value; otherwise it is the shape value times Radius over |z|. For
                            ' example, a shape value of 2 at |z| = 1 with Radius 1 doubles z.
                            arg1 = Math.Sqrt(z.R * z.R + z.I * z.I) * ArgRadius / arg
                        Else
                            arg1 = arg * ArgRadius / Math.Sqrt(z.R * z.R + z.I * z.I)
                        End If
                        z.R = z.R * arg1
                        z.I = z.I * arg1
                        ' Spherical divides by |z|², which inverts through the unit circle; the
                        ' 0.000001 floor keeps the division finite near the origin.
                        If ArgSpherical Then
                            arg1 = z.R * z.R + z.I * z.I
                            If arg1 < 0.000001 Then arg1 = 0.000001
                            z.R = z.R / arg1
                            z.I = z.I / arg1
                        End If
                    End If
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng - z.I * m_SinAng
                        z.I = z.I * m_CosAng + z.R * m_SinAng
                        z.R = arg1
                    End If
                    z.R = z.R + ArgCenter.R
                    z.I = z.I + ArgCenter.I
                ' Same as ShapeValue, but the shape value is interpolated between two shapes.
                Case TransformationType.ShapeBlend
                    If Not m_GlobalsInitialized Then
                        theta = 0.017453292519943295 * ArgAngle
                        m_CosAng = Math.Cos(theta)
                        m_SinAng = Math.Sin(theta)
                        m_GlobalsInitialized = True
                    End If
                    z.R = z.R - ArgCenter.R
                    z.I = z.I - ArgCenter.I
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng + z.I * m_SinAng
                        z.I = z.I * m_CosAng - z.R * m_SinAng
                        z.R = arg1
                    End If
                    Dim arg As Double
                    Dim v1 As Double
                    Dim v2 As Double
                    If z.R <> 0.0# OrElse z.I <> 0.0# Then
                        v1 = CurveTrap.ShapeValue(ArgShape1, z)
                        v2 = CurveTrap.ShapeValue(ArgShape2, z)
                        ' Blend 0 gives the first shape and 1 the second; v1 = 1, v2 = 3 and Blend
                        ' 0.25 give 1.5.
                        arg = v1 + ArgBlend * (v2 - v1)
                        If ArgUseInverse Then
                            arg1 = Math.Sqrt(z.R * z.R + z.I * z.I) * ArgRadius / arg
                        Else
                            arg1 = arg * ArgRadius / Math.Sqrt(z.R * z.R + z.I * z.I)
                        End If
                        z.R = z.R * arg1
                        z.I = z.I * arg1
                        If ArgSpherical Then
                            arg1 = z.R * z.R + z.I * z.I
                            If arg1 < 0.000001 Then arg1 = 0.000001
                            z.R = z.R / arg1
                            z.I = z.I / arg1
                        End If
                    End If
                    If ArgAngle <> 0.0# Then
                        arg1 = z.R * m_CosAng - z.I * m_SinAng
                        z.I = z.I * m_CosAng + z.R * m_SinAng
                        z.R = arg1
                    End If
                    z.R = z.R + ArgCenter.R
                    z.I = z.I + ArgCenter.I
                ' Six real coefficients as in the symmetry affine arrays. The coefficients 2, 0,
                ' 0, 2, 1 and 0 turn 1 + 1i into 3 + 2i.
                Case TransformationType.AffineTransformation1
                    arg1 = AffineObject(0).R * z.R + AffineObject(1).R * z.I + AffineObject(4).R
                    z.I = AffineObject(2).R * z.R + AffineObject(3).R * z.I + AffineObject(5).R
                    z.R = arg1
                ' Sym1 holds how many six-value objects Sym0 contains; one is chosen at random for
                ' each call.
                Case TransformationType.AffineTransformation2
                    ' The count is read from the symbol on every call, so program changes to it
                    ' take effect without another Initialize.
                    Dim size As Integer = CInt(Sym1.Data.R)
                    Dim index As Integer = Transform.SharedResources.RandomNumberGenerator.Next(size)
                    Dim offset As Integer = 6 * index
                    arg1 = Sym0.ArrayData(offset + 0).R * z.R + Sym0.ArrayData(offset + 1).R * z.I + Sym0.ArrayData(offset + 4).R
                    z.I = Sym0.ArrayData(offset + 2).R * z.R + Sym0.ArrayData(offset + 3).R * z.I + Sym0.ArrayData(offset + 5).R
                    z.R = arg1
                ' Sym1 is a list of object numbers; a random slot picks which six-value object of
                ' Sym0 to apply, so repeated numbers weight the choice.
                Case TransformationType.AffineTransformation3
                    Dim size As Integer = Sym1.ArrayDim1
                    Dim index As Integer = Transform.SharedResources.RandomNumberGenerator.Next(size)
                    ' The slot's real part, converted with CInt, is the object number and is
                    ' multiplied by 6 to find its coefficients.
                    Dim objIndex As Integer = CInt(Sym1.ArrayData(index).R)
                    Dim offset As Integer = 6 * objIndex
                    arg1 = Sym0.ArrayData(offset + 0).R * z.R + Sym0.ArrayData(offset + 1).R * z.I + Sym0.ArrayData(offset + 4).R
                    z.I = Sym0.ArrayData(offset + 2).R * z.R + Sym0.ArrayData(offset + 3).R * z.I + Sym0.ArrayData(offset + 5).R
                    z.R = arg1
                ' Applies the single Mobius map whose coefficients Initialize copied.
                Case TransformationType.MobiusTransformation1
                    z = MobiusObject.ForwardTransform(z)
                ' Like AffineTransformation2 but with four-value Mobius objects, built fresh from
                ' Sym0 on each call.
                Case TransformationType.MobiusTransformation2
                    Dim size As Integer = CInt(Sym1.Data.R)
                    Dim index As Integer = Transform.SharedResources.RandomNumberGenerator.Next(size)
                    Dim offset As Integer = 4 * index
                    Dim obj As MobiusTransform
                    obj.A = Sym0.ArrayData(offset + 0)
                    obj.B = Sym0.ArrayData(offset + 1)
                    obj.C = Sym0.ArrayData(offset + 2)
                    obj.D = Sym0.ArrayData(offset + 3)
                    z = obj.ForwardTransform(z)
                ' Like AffineTransformation3, with the object number multiplied by 4 to locate the
                ' Mobius coefficients.
                Case TransformationType.MobiusTransformation3
                    Dim size As Integer = Sym1.ArrayDim1
                    Dim index As Integer = Transform.SharedResources.RandomNumberGenerator.Next(size)
                    Dim objIndex As Integer = CInt(Sym1.ArrayData(index).R)
                    Dim offset As Integer = 4 * objIndex
                    Dim obj As MobiusTransform
                    obj.A = Sym0.ArrayData(offset + 0)
                    obj.B = Sym0.ArrayData(offset + 1)
                    obj.C = Sym0.ArrayData(offset + 2)
                    obj.D = Sym0.ArrayData(offset + 3)
                    z = obj.ForwardTransform(z)
                ' Inverts z in a circle, or reflects it in a line, as chosen by the line flag.
                Case TransformationType.CircleInversion
                    Dim center As ComplexNumber = ArgCenter
                    Dim radius As Double = ArgRadius
                    ' Infinity maps to the center of a circle, while a line sends infinity back to
                    ' infinity.
                    If Double.IsInfinity(z.R) OrElse Double.IsInfinity(z.I) Then
                        If ArgIsLine <> 0 Then
                            z = ComplexConstants.ComplexInfinity
                        Else
                            z = center
                        End If
                    ElseIf ArgIsLine <> 0 Then
                        ' Line case: z' = center + e^(2i·r) times the conjugate of (z − center),
                        ' with r taken from the radius slot. This reflects across the line through
                        ' center at angle r.
                        Dim cosVal As New ComplexNumber
                        Dim sinVal As New ComplexNumber
                        ' The unit value e^(2i·r) is stored in cosVal.
                        cosVal.R = Math.Cos(2.0# * radius)
                        cosVal.I = Math.Sin(2.0# * radius)
                        ' sinVal is the conjugate of z − center.
                        sinVal.R = z.R - center.R
                        sinVal.I = center.I - z.I
                        z.R = center.R + (cosVal.R * sinVal.R - cosVal.I * sinVal.I)
                        z.I = center.I + (cosVal.R * sinVal.I + cosVal.I * sinVal.R)
                    Else
                        ' Circle case: z' = center + r²/conj(z − center). With center 0 and radius
                        ' 2, z = 1 maps to 4.
                        Dim zSave As New ComplexNumber
                        zSave.R = z.R - center.R
                        zSave.I = center.I - z.I
                        ' Points within 1e-12 of the center on both axes map to infinity instead
                        ' of dividing by nearly zero.
                        If Math.Abs(zSave.R) < 0.000000000001 AndAlso Math.Abs(zSave.I) < 0.000000000001 Then
                            z = ComplexConstants.ComplexInfinity
                        Else
                            ' zSave already holds the conjugate of z − center, so its reciprocal
                            ' scaled by r² is the inverted offset.
                            zSave = ComplexNumber.Recip(zSave)
                            radius = radius * radius
                            z.R = center.R + zSave.R * radius
                            z.I = center.I + zSave.I * radius
                        End If
                    End If
            End Select
        End Sub

    End Class

#End Region

End Class
End Namespace
