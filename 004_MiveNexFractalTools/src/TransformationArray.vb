' Keeps an ordered list of fractal transformations of one kind (basic or symmetry), reads and
' writes it as XML, and applies it to complex numbers during rendering. Load and Save wrap each
' transformation's own XML element inside one array element whose name comes from Type. Solidify
' must run before Apply or ApplyAll: it snapshots the list into the Transformation array and binds
' every item to one shared "z" operand, which the apply methods use to pass values in and out.
' Shared functions load each library of transformations once on first use, and a nested editor
' node exposes the array to the properties editor.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Public Class TransformationArray
    Inherits ArrayList

    Public Event Saved(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Chooses the XML element names and the kind of Transformation that Load creates; Equals
    ''' treats arrays of different Type as unequal.
    ''' </summary>
    Public Type As Transformation.TransformationType = FractalTools.Transformation.TransformationType.Basic
    Private m_Path As String
    ''' <summary>
    ''' IsRequired, Transformation and TransformationCount are only filled in by Solidify, and Apply
    ''' and ApplyAll read them rather than the list itself.
    ''' </summary>
    Public IsRequired As Boolean
    Public Transformation() As Transformation
    Public TransformationCount As Integer
    Private m_Fractal As Fractal
    ''' <summary>
    ''' One "z" symbol for the whole array; the apply methods put the input in its Data, the
    ''' transformation works on it there, and the result is read back from it.
    ''' </summary>
    Private m_ZOperand As ComplexExpr.ComplexSymbol = _
            ComplexExpr.CreateComplexSymbol("z", False)
    ''' <summary>
    ''' Operand list holding only z; it is cleared and handed to each transformation at every
    ''' Solidify.
    ''' </summary>
    Private m_TransformationOperands() As ComplexExpr.ComplexSymbol = _
            {m_ZOperand}
    ''' <summary>
    ''' Library caches, each created and loaded on its first request and then returned unchanged.
    ''' </summary>
    Private Shared m_BuiltInTransformations As TransformationArray
    Private Shared m_MyTransformations As TransformationArray
    Private Shared m_BuiltInSymmetryTransformations As TransformationArray
    Private Shared m_MySymmetryTransformations As TransformationArray

    Public Sub New(ByVal type As Transformation.TransformationType)
        Me.Type = type
    End Sub
    ''' <summary>
    ''' Stores a clone of item, not item itself, so the caller's object stays separate from this
    ''' list.
    ''' </summary>
    Public Sub New(ByVal type As Transformation.TransformationType, ByVal item As Transformation)
        Me.Type = type
        Add(item.Clone(True))
    End Sub
    ''' <summary>
    ''' The path is used by LoadXML and Save; the other constructors leave it unset.
    ''' </summary>
    Public Sub New(ByVal type As Transformation.TransformationType, ByVal path As String)
        Me.Type = type
        m_Path = path
    End Sub
    Public Shared Function ElementName(ByVal type As Transformation.TransformationType) As String
        Select Case type
            Case FractalTools.Transformation.TransformationType.Basic
                Return "TransformationArray"
            Case FractalTools.Transformation.TransformationType.Symmetry
                Return "SymmetryTransformationArray"
            Case Else
                Return "UnknownTransformationType"
        End Select
    End Function
    ''' <summary>
    ''' Built-in libraries pass an embedded resource stream here; the user libraries pass none and
    ''' rely on m_Path.
    ''' </summary>
    Public Sub LoadXML(Optional ByVal stream As System.IO.Stream = Nothing)
        Dim arrayElementName As String = ElementName(Type)
        XMLTools.Load(arrayElementName, m_Path, stream, _
            New LoadElement(AddressOf Load))
    End Sub
    Private Sub Load(ByVal xtr As XmlTextReaderEx)
        Load(xtr, False)
    End Sub
    ''' <summary>
    ''' Expects the reader on the array element. The list is cleared first, so a format error leaves
    ''' it empty or partly filled. Each child transformation element is loaded and added, the first
    ''' end element stops the loop, and any other node throws.
    ''' </summary>
    Public Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
        Dim arrayElementName As String
        Dim pTransformationType As String

        arrayElementName = ElementName(Type)
        pTransformationType = FractalTools.Transformation.ElementName(Type)
        Clear()
        If xtr.IsElement(arrayElementName) Then
            Do While xtr.Read()
                If xtr.IsElement(pTransformationType) Then
                    Dim pTransformation As New Transformation(Type)
                    pTransformation.Load(xtr, includePropertyValueOverrides)
                    Add(pTransformation)
                ElseIf xtr.IsEndElement() Then
                    Exit Do
                Else
                    Throw New System.Exception("bad file format")
                End If
            Loop
        Else
            Throw New System.Exception("bad file format")
        End If
    End Sub
    ''' <summary>
    ''' Saved is raised after the write to m_Path completes.
    ''' </summary>
    Public Sub Save()
        Dim arrayElementName As String
        arrayElementName = ElementName(Type)
        XMLTools.Save(arrayElementName, m_Path, New SaveElement(AddressOf Save))
        RaiseEvent Saved(Me, New System.EventArgs)
    End Sub
    Private Sub Save(ByVal xtw As XmlTextWriterEx)
        Save(xtw, False)
    End Sub
    ''' <summary>
    ''' Mirrors Load: one array element containing each item's element in list order.
    ''' </summary>
    Public Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
        Dim i As Integer
        Dim arrayElementName As String

        arrayElementName = ElementName(Type)
        xtw.WriteStartElement(arrayElementName)
        For i = 0 To Count - 1
            Me(i).Save(xtw, includePropertyValueOverrides)
        Next i
        xtw.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Replaces the contents with clones of the source items; Type and path are not copied.
    ''' </summary>
    Public Sub Copy(ByVal source As TransformationArray)
        Dim i As Integer

        Clear()
        For i = 0 To source.Count - 1
            Add(source(i).Clone(True))
        Next i
    End Sub
    ''' <summary>
    ''' Order matters: equal counts and Type, then item by item using the Equals overload with True.
    ''' </summary>
    Public Function Equals(ByVal target As TransformationArray) As Boolean
        If Count <> target.Count OrElse Type <> target.Type Then Return False
        For i As Integer = 0 To target.Count - 1
            If Not Me(i).Equals(target(i), True) Then Return False
        Next
        Equals = True
    End Function
    ''' <summary>
    ''' The clone has the same Type and cloned items but no path, so it cannot be saved with Save().
    ''' </summary>
    Public Function Clone() As TransformationArray
        Clone = New TransformationArray(Type)
        Clone.Copy(Me)
    End Function
    ''' <summary>
    ''' Shadows the ArrayList indexer so callers get a Transformation without casting.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As Transformation
        Get
            Item = CType(MyBase.Item(index), Transformation)
        End Get
        Set(ByVal Value As Transformation)
            MyBase.Item(index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Matches by Id, not by reference, so a clone of an item finds the original's position;
    ''' returns the first match or -1.
    ''' </summary>
    Public Function LookupIndex(ByVal obj As Transformation) As Integer
        Dim i As Integer

        For i = 0 To Count - 1
            If obj.Id.Equals(Me(i).Id) Then
                LookupIndex = i
                Exit Function
            End If
        Next
        LookupIndex = -1
    End Function
    ''' <summary>
    ''' First item whose title matches by CommonTools.StringMatch, or Nothing.
    ''' </summary>
    Public Function LookupTransformationByTitle(ByVal title As String) _
            As Transformation
        Dim i As Integer
        Dim pTransformation As Transformation

        For i = 0 To Count - 1
            pTransformation = Me(i)
            If (CommonTools.StringMatch(pTransformation.Title, title)) Then
                Return pTransformation
            End If
        Next i
        Return Nothing
    End Function
    Public Function Path() As String
        Path = m_Path
    End Function
    Public Sub SyncProperties(ByVal f As Fractal)
        Dim i As Integer

        If Count <> 0 Then
            For i = 0 To Count - 1
                Me(i).SyncProperties(f)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' The snapshot holds the same objects as the list, so later list edits are seen by Apply only
    ''' after another Solidify. IsRequired becomes True when any item is required. With an empty
    ''' list the array is not resized and TransformationCount is 0.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal, ByVal orbitAccessRequired As Boolean)
        Dim i As Integer

        m_Fractal = f
        ComplexExpr.ComplexSymbol.ClearSymbols(m_TransformationOperands)
        TransformationCount = Count
        IsRequired = False
        If (TransformationCount <> 0) Then
            ReDim Transformation(TransformationCount - 1)
            For i = 0 To TransformationCount - 1
                Transformation(i) = Me(i)
                With Transformation(i)
                    .Solidify(m_Fractal, m_TransformationOperands, orbitAccessRequired)
                    If .IsRequired Then IsRequired = True
                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns True and leaves z as it is when nothing is required. Since IsRequired implies at
    ''' least one item, the Mod never divides by zero.
    ''' </summary>
    Public Function Apply(ByVal index As Integer, ByRef z As ComplexNumber) As Boolean
        Dim pTransformation As Transformation

        If IsRequired Then
            ' Out-of-range indexes wrap around: with 3 items, 7 Mod 3 gives 1, and -1 Mod 3 gives
            ' -1, which becomes 2.
            If index < 0 OrElse index >= TransformationCount Then
                index = index Mod TransformationCount
                If index < 0 Then index += TransformationCount
            End If
            pTransformation = Transformation(index)
            If pTransformation.IsRequired Then
                m_ZOperand.Data = z
                If pTransformation.IsInline Then
                    pTransformation.InlineBasicTransformation.Apply(m_ZOperand.Data)
                Else
                    pTransformation.TransformProcessingSection.ComplexExpr.Evaluate()
                End If
                With m_ZOperand
                    ' A NaN in either part returns False and leaves z unchanged.
                    If Double.IsNaN(.Data.R) OrElse Double.IsNaN(.Data.I) Then
                        Return False
                    Else
                        z = m_ZOperand.Data
                    End If
                End With
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Chains every required transformation in order, each working on the previous one's output
    ''' held in m_ZOperand. A NaN at any step returns False with z unchanged; z is written only
    ''' after all steps succeed.
    ''' </summary>
    Public Function ApplyAll(ByRef z As ComplexNumber) As Boolean
        Dim i As Integer
        Dim pTransformation As Transformation

        If IsRequired Then
            m_ZOperand.Data = z
            For i = 0 To TransformationCount - 1
                pTransformation = Transformation(i)
                If pTransformation.IsRequired Then
                    If pTransformation.IsInline Then
                        pTransformation.InlineBasicTransformation.Apply(m_ZOperand.Data)
                    Else
                        pTransformation.TransformProcessingSection.ComplexExpr.Evaluate()
                    End If
                    With m_ZOperand
                        If Double.IsNaN(.Data.R) OrElse Double.IsNaN(.Data.I) Then
                            Return False
                        End If
                    End With
                End If
            Next
            z = m_ZOperand.Data
        End If
        Return True
    End Function
    ''' <summary>
    ''' Reads from the embedded resource, but keeps the program file path as Path so a later Save
    ''' writes there. Validation runs once, on first load.
    ''' </summary>
    Public Shared Function BuiltInTransformations() As TransformationArray
        If m_BuiltInTransformations Is Nothing Then
            Dim filePath As String
            filePath = ProductInfo.MyProgram("BuiltIn Transformations.xml")
            m_BuiltInTransformations = New TransformationArray(FractalTools.Transformation.TransformationType.Basic, filePath)
            m_BuiltInTransformations.LoadXML(Resource.GetResourceStream("BuiltIn Transformations.xml"))
            Fractal.ValidateBuiltinObjects(New Transformation.ObjectAccessor(m_BuiltInTransformations))
        End If
        BuiltInTransformations = m_BuiltInTransformations
    End Function
    ''' <summary>
    ''' User libraries have no embedded copy and load from their file path alone.
    ''' </summary>
    Public Shared Function MyTransformations() As TransformationArray
        If m_MyTransformations Is Nothing Then
            Dim filePath As String
            filePath = ProductInfo.MyProgram("My Transformations.xml")
            m_MyTransformations = New TransformationArray(FractalTools.Transformation.TransformationType.Basic, filePath)
            m_MyTransformations.LoadXML()
            Fractal.ValidateMyObjects(New Transformation.ObjectAccessor(m_MyTransformations))
        End If
        MyTransformations = m_MyTransformations
    End Function
    Public Shared Function BuiltInSymmetryTransformations() As TransformationArray
        If m_BuiltInSymmetryTransformations Is Nothing Then
            Dim filePath As String
            filePath = ProductInfo.MyProgram("BuiltIn Symmetry Transformations.xml")
            m_BuiltInSymmetryTransformations = New TransformationArray(FractalTools.Transformation.TransformationType.Symmetry, filePath)
            m_BuiltInSymmetryTransformations.LoadXML(Resource.GetResourceStream("BuiltIn Symmetry Transformations.xml"))
            Fractal.ValidateBuiltinObjects(New Transformation.ObjectAccessor(m_BuiltInSymmetryTransformations))
        End If
        BuiltInSymmetryTransformations = m_BuiltInSymmetryTransformations
    End Function
    Public Shared Function MySymmetryTransformations() As TransformationArray
        If m_MySymmetryTransformations Is Nothing Then
            Dim filePath As String
            filePath = ProductInfo.MyProgram("My Symmetry Transformations.xml")
            m_MySymmetryTransformations = New TransformationArray(FractalTools.Transformation.TransformationType.Symmetry, filePath)
            m_MySymmetryTransformations.LoadXML()
            Fractal.ValidateMyObjects(New Transformation.ObjectAccessor(m_MySymmetryTransformations))
        End If
        MySymmetryTransformations = m_MySymmetryTransformations
    End Function
    ''' <summary>
    ''' Editor node for a whole array; the fractal holds its editor, and m_Key remembers which one.
    ''' </summary>
    Friend Class TransformationArrayEditorNode
        Implements IPropertiesEditorNode

        Private m_Fractal As Fractal
        Private m_TransformationArray As TransformationArray
        Private m_Label As String
        Private m_Key As Integer = -1

        Public Sub New(ByVal f As Fractal, ByVal ta As TransformationArray, ByVal label As String)
            m_Fractal = f
            m_TransformationArray = ta
            m_Label = label
        End Sub
        ''' <summary>
        ''' Child nodes are rebuilt on each call, one per current item, so they follow edits to the
        ''' list.
        ''' </summary>
        Private Function Children() As IPropertiesEditorNode() _
                Implements IPropertiesEditorNode.Children
            Dim i As Integer
            Dim childNodes As New ArrayList

            For i = 0 To m_TransformationArray.Count - 1
                childNodes.Add(New Transformation.TransformationEditorNode(m_Fractal, m_TransformationArray(i), Nothing))
            Next i
            Return CommonTools.EditorNodeArray(childNodes)
        End Function
        ''' <summary>
        ''' The first call creates the editor and registers it with the fractal. Later calls reuse
        ''' that editor and refresh it, so the container passed on later calls is ignored.
        ''' </summary>
        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            Dim editor As TransformationArrayEditor
            If m_Key < 0 Then
                editor = New TransformationArrayEditor(container, Label(), m_TransformationArray)
                m_Key = m_Fractal.AddPropertiesEditor(editor)
            Else
                editor = m_Fractal.GetPropertiesEditor(m_Key)
                editor.UpdateForDisplay()
            End If
            Return editor
        End Function
        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return m_Label
        End Function
        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function
        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\trnarr.htm"
        End Function
        ''' <summary>
        ''' Does nothing, so the editor stays registered with the fractal and CreateEditor can reuse
        ''' it.
        ''' </summary>
        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
        End Sub
    End Class
End Class
End Namespace
