' ClassicMasterController holds a Guid, a title and a ProcessingInstructions program, which it can
' write to and read from XML, copy, compare and compile against a Fractal so it can color sample
' points. Solidify stores the fractal, compiles the instructions against the fractal's classic
' controller array and reports the result; GetColor then evaluates through the same
' ClassicControllerEx and relies on that stored fractal. The nested editor node and ObjectAccessor
' let the properties-editor tree and the object-library interfaces work with a controller and a
' ClassicMasterControllerArray. That array is an ArrayList of controllers with XML load and save,
' deep copy, lookup by Id, and two lazily loaded shared collections.
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports System.Xml

Namespace MiveNex.FractalTools

Partial Public Class ClassicMasterController
    Implements IProcessingInstructionsOwner, ICloneable

    ''' <summary>
    ''' ClassicMasterControllerArray.LookupIndex and Equals identify controllers by this value; New
    ''' leaves it as Guid.Empty, while CreateObject and ResetObjectId assign a fresh Guid.
    ''' </summary>
    Public Id As Guid
    Public Title As String = "My Master Controller"

    ''' <summary>
    ''' Each constructor creates this through m_ControllerEx.CreateInstructions(Me), so the
    ''' instructions are bound to this owner through IProcessingInstructionsOwner.
    ''' </summary>
    Public Instructions As ProcessingInstructions

    Public Const ElementName As String = "ClassicMasterController"

    ''' <summary>
    ''' Each controller has its own instance, which prepares, compiles and evaluates this
    ''' controller's instructions.
    ''' </summary>
    Private m_ControllerEx As New ClassicControllerEx
    Private m_Fractal As Fractal
    ''' <summary>
    ''' Holds the result of the last compile in Solidify; operands are compressed only when it is
    ''' True.
    ''' </summary>
    Private m_IsValid As Boolean

    Public Sub New()
        Instructions = m_ControllerEx.CreateInstructions(Me)
    End Sub

    Public Sub New(ByVal source As ClassicMasterController)
        ' Instructions must exist before Copy runs, because Copy writes into the existing
        ' Instructions object instead of replacing it.
        Instructions = m_ControllerEx.CreateInstructions(Me)
        Copy(source)

    End Sub

    ''' <summary>
    ''' Writes Id and Title as attributes and then the nested instructions; Load reads them back in
    ''' the same order.
    ''' </summary>
    Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)

        xtw.WriteStartElement(ElementName)

        xtw.WriteAttributeString("Id", Id.ToString)
        xtw.WriteAttributeString("Title", Title)

        Instructions.Save(xtw, includePropertyValueOverrides)

        xtw.WriteEndElement()

    End Sub

    Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)

        ' The reader must already be on this controller's start element.
        If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")

        ' The Guid constructor throws if the Id attribute is missing or is not in a Guid format.
        Id = New Guid(xtr.GetAttribute("Id"))
        Title = xtr.GetAttribute("Title")

        ' Steps past the start element so that Instructions.Load begins on its own element.
        xtr.Read()
        Instructions.Load(xtr, includePropertyValueOverrides)

        ' Leaves the reader on the closing ClassicMasterController element.
        xtr.Read()

    End Sub

    ''' <summary>
    ''' Copies values into this controller's own Instructions, so source and target never share one
    ''' instructions object.
    ''' </summary>
    Public Sub Copy(ByVal source As ClassicMasterController,
                    Optional ByVal copyProperties As Boolean = True)

        Id = source.Id
        Title = source.Title

        Instructions.Copy(source.Instructions, copyProperties)

    End Sub

    ''' <summary>
    ''' This overload ignores Object.Equals; IsDefaultController passes checkProperties False, and
    ''' the flag goes straight to Instructions.Equals.
    ''' </summary>
    Public Function Equals(ByVal target As ClassicMasterController,
                           Optional ByVal checkProperties As Boolean = True) As Boolean

        If Not Id.Equals(target.Id) Then Return False
        If Title <> target.Title Then Return False

        If Not BuiltinPropertiesEqual(target) Then Return False
        If Not Instructions.Equals(target.Instructions, checkProperties) Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Returns True, so Equals is decided only by Id, Title and the instructions.
    ''' </summary>
    Public Function BuiltinPropertiesEqual(ByVal target As ClassicMasterController) As Boolean

        Return True

    End Function


    ''' <summary>
    ''' The clone keeps the source's Id, so LookupIndex and Equals treat it as the same controller
    ''' until ResetObjectId gives it a new one.
    ''' </summary>
    Public Function Clone(Optional ByVal copyProperties As Boolean = True) As ClassicMasterController

        Dim cnew As New ClassicMasterController

        cnew.Copy(Me, copyProperties)

        Return cnew

    End Function
    ''' <summary>
    ''' Through ICloneable, the clone always copies properties.
    ''' </summary>
    Private Function ICloneable_clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Function Label() As String

        Return Title

    End Function

    Public Overrides Function ToString() As String

        Return Label()

    End Function


    Public Sub SyncProperties(ByVal f As Fractal)

        Instructions.SyncProperties(f)

    End Sub

    ''' <summary>
    ''' The order matters: the fractal is stored first, because compiling needs
    ''' m_Fractal.Classic.ControllerArray, and GetColor later reads m_Fractal.BackColor.
    ''' ClassicMasterControllerArray.Solidify calls this for each element.
    ''' </summary>
    Public Sub Solidify(ByVal f As Fractal)

        m_Fractal = f

        m_ControllerEx.Solidify(m_Fractal)

        m_IsValid = m_ControllerEx.CompileInstructions(Instructions, Nothing, Nothing, m_Fractal.Classic.ControllerArray)

        ' Operands are compressed only when the compile succeeded.
        If m_IsValid Then m_ControllerEx.CompressOperands(Instructions)

        ' The fractal is told the outcome whether or not the compile succeeded.
        m_Fractal.RegisterProgramSuccess(m_IsValid)

    End Sub


    ''' <summary>
    ''' Compares with the first built-in controller while ignoring properties, yet Id and Title must
    ''' still match; a Clone of that controller keeps its Id and therefore counts as default.
    ''' </summary>
    Public Function IsDefaultController() As Boolean

        Dim objs As ClassicMasterControllerArray = ClassicMasterControllerArray.BuiltInControllers
        Return Equals(objs.Item(0), False)

    End Function

    Public Sub GetColor(ByRef p As SamplePoint, ByRef sampleRGB As ImageRGB, ByRef opacity As Single)

        ' When Evaluate fails, the sample becomes the fractal's back color at opacity 1; otherwise
        ' the ByRef values Evaluate wrote are kept.
        If Not m_ControllerEx.Evaluate(p, sampleRGB, opacity) Then
            sampleRGB = m_Fractal.BackColor
            opacity = 1
        End If

    End Sub

    Private Function [Type]() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
        Return ProcessingInstructions.OwnerType.ClassicMasterController
    End Function

    Private Function Name() As String Implements IProcessingInstructionsOwner.Name
        ' For a Title of Swirl this yields "ClassicMasterController 'Swirl'", because the enum's
        ' ToString gives the member name.
        Return [Type]().ToString & " '" & Title & "'"
    End Function

    Private Function Data() As Object Implements IProcessingInstructionsOwner.Data
        Return Me
    End Function


    Private Function HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath

        Return ""

    End Function


    ''' <summary>
    ''' Puts a controller into the properties-editor tree, with the editors of its instructions as
    ''' child nodes.
    ''' </summary>
    Friend Class ClassicMasterControllerEditorNode
        Implements IPropertiesEditorNode

        Private m_Fractal As Fractal
        Private m_Controller As ClassicMasterController

        ''' <summary>
        ''' -1 means no editor is registered yet. The first CreateEditor registers one with the
        ''' fractal and keeps the key; later calls fetch that editor and refresh it.
        ''' </summary>
        Private m_Key As Integer = -1


        Public Sub New(ByVal f As Fractal,
                       ByVal controller As ClassicMasterController)

            m_Fractal = f
            m_Controller = controller

        End Sub


        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children

            Return m_Controller.Instructions.Editors(m_Fractal)

        End Function

        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor

            Dim editor As ClassicMasterControllerEditor

            If m_Key < 0 Then
                editor = New ClassicMasterControllerEditor(container, m_Controller)
                m_Key = m_Fractal.AddPropertiesEditor(editor)
            Else
                editor = CType(m_Fractal.GetPropertiesEditor(m_Key), ClassicMasterControllerEditor)
                editor.UpdateForDisplay()
            End If

            Return editor

        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label

            Return "Master Controller: " & m_Controller.Label

        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor

            Return True

        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "program\clsmct.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor

        End Sub
    End Class

    ''' <summary>
    ''' Adapts a ClassicMasterControllerArray to the generic IObjectAccessor operations: create,
    ''' identify, rename, save and replace.
    ''' </summary>
    Public Class ObjectAccessor
        Implements IObjectAccessor

        ''' <summary>
        ''' Shared, so every accessor instance uses the same clipboard.
        ''' </summary>
        Public Shared ObjectClipboard As New ObjectClipboard

        ''' <summary>
        ''' WithEvents lets the array's Saved event be forwarded as ObjectsSaved.
        ''' </summary>
        Private WithEvents m_Objects As ClassicMasterControllerArray

        Public Sub New(ByVal objs As ClassicMasterControllerArray)

            m_Objects = objs

        End Sub


        Public Function Clipboard() As ObjectClipboard Implements IObjectAccessor.Clipboard
            Return ObjectClipboard
        End Function

        Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
            Return New ClassicMasterControllerControl
        End Function

        Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject

            Dim controller As New ClassicMasterController

            ' A new object gets a fresh Id and reset instructions, unlike New, which leaves Id
            ' empty.
            controller.Id = Guid.NewGuid
            controller.Instructions.Reset()

            Return controller

        End Function

        Public Function Objects() As ArrayList Implements IObjectAccessor.Objects
            Return m_Objects
        End Function

        Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
            m_Objects.Save()
        End Sub

        ''' <summary>
        ''' Writes the given objects through a separate array bound to path; m_Objects is left
        ''' untouched, and that array's Saved event is not forwarded.
        ''' </summary>
        Public Sub SaveToFile(ByVal path As String, ByVal objs As ICollection) Implements IObjectAccessor.SaveToFile
            Dim proOutputs As New ClassicMasterControllerArray(path)
            proOutputs.AddRange(objs)
            proOutputs.Save()
        End Sub

        Public Function BuiltInObjects() As ArrayList Implements IObjectAccessor.BuiltInObjects
            Return ClassicMasterControllerArray.BuiltInControllers
        End Function

        Public Function ObjectId(ByVal obj As Object) As Guid Implements IObjectAccessor.ObjectId

            ' The implicit conversion throws InvalidCastException if obj is not a
            ' ClassicMasterController.
            Dim controller As ClassicMasterController = obj

            Return controller.Id

        End Function

        Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId

            Dim controller As ClassicMasterController = obj

            controller.Id = Guid.NewGuid

        End Sub

        Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle

            Dim controller As ClassicMasterController = obj

            Return controller.Title

        End Function

        Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle

            Dim controller As ClassicMasterController = obj

            controller.Title = title

        End Sub

        Public Function Path() As String Implements IObjectAccessor.Path
            Return m_Objects.Path
        End Function

        Public Function Name() As String Implements IObjectAccessor.Name

            ' These are reference checks against the shared collections. Calling either accessor
            ' here loads that collection if it is not loaded yet.
            If m_Objects Is ClassicMasterControllerArray.MyControllers Then
                Return "My Classic Master Controllers"
            End If

            If m_Objects Is ClassicMasterControllerArray.BuiltInControllers Then
                Return "Built-in Classic Master Controllers"
            End If

            Return CommonTools.BaseName(Path()) & " [Classic Master Controllers]"

        End Function

        Public Sub ResetObjects(ByVal objs As ICollection) Implements IObjectAccessor.ResetObjects

            ' Replaces the contents in place, so every holder of this same array instance sees the
            ' new list.
            m_Objects.Clear()
            m_Objects.AddRange(objs)

        End Sub

        Public Event ObjectsSaved() Implements IObjectAccessor.ObjectsSaved


        Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Objects.Saved

            RaiseEvent ObjectsSaved()

        End Sub
    End Class

End Class

''' <summary>
''' An ArrayList of ClassicMasterController bound to one file path, used for both the built-in and
''' the user collections.
''' </summary>
Public Class ClassicMasterControllerArray
    Inherits ArrayList

    Public Event Saved(ByVal sender As Object, ByVal e As EventArgs)

    Public Const ElementName As String = "ClassicMasterControllerArray"

    Private m_Path As String

    ''' <summary>
    ''' A typed snapshot that Solidify fills from the list contents.
    ''' </summary>
    Friend Controller() As ClassicMasterController, ControllerCount As Integer

    Public Sub New(ByVal path As String)

        m_Path = path

    End Sub


    Public Sub LoadXML(Optional ByVal stream As IO.Stream = Nothing)

        ' Hands the element name, the path, an optional stream and the private Load callback to
        ' XMLTools.Load.
        XMLTools.Load(ElementName, m_Path, stream, AddressOf Load)

    End Sub

    Private Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)

        Load(xtr, False)

    End Sub

    Public Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)

        ' Cleared first, so if the format check fails the list is left empty, and a later failure
        ' leaves only the controllers read so far.
        Clear()

        If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")

        Dim controller As ClassicMasterController

        ' Each controller's Load consumes its own closing element, so the first end element met
        ' here is the array's own closing tag.
        While xtr.Read

            If xtr.IsElement(ClassicMasterController.ElementName) Then

                controller = New ClassicMasterController

                controller.Load(xtr, includePropertyValueOverrides)

                Add(controller)

            ElseIf xtr.IsEndElement Then

                Exit While

            Else

                ' Any other node inside the array, such as text, is rejected.
                Throw New Exception("bad file format")

            End If
        End While

    End Sub

    Public Sub Save()

        XMLTools.Save(ElementName, m_Path, AddressOf Save)

        ' Raised only after XMLTools.Save returns; if the save throws, no event is raised.
        RaiseEvent Saved(Me, New EventArgs)

    End Sub

    Private Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)

        Save(xtw, False)

    End Sub

    Public Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)

        xtw.WriteStartElement(ElementName)

        For i As Integer = 0 To Count - 1
            Me(i).Save(xtw, includePropertyValueOverrides)
        Next i

        xtw.WriteEndElement()

    End Sub

    Public Sub Copy(ByVal source As ClassicMasterControllerArray)

        Clear()
        For i As Integer = 0 To source.Count - 1
            ' Each entry is cloned, so the two arrays share no controllers, although their Ids
            ' match.
            Add(source(i).Clone)
        Next

    End Sub

    ''' <summary>
    ''' Compares element by element in order, using the full controller Equals with properties
    ''' included.
    ''' </summary>
    Public Function Equals(ByVal target As ClassicMasterControllerArray) As Boolean

        If Count <> target.Count Then Return False
        For i As Integer = 0 To target.Count - 1
            If Not Me(i).Equals(target(i)) Then Return False
        Next

        Return True

    End Function

    Default Public Overloads Property Item(ByVal index As Integer) As ClassicMasterController
        Get
            Return CType(MyBase.Item(index), ClassicMasterController)
        End Get
        Set(ByVal Value As ClassicMasterController)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Matches by Id rather than by reference; returns -1 if there is no match.
    ''' </summary>
    Public Function LookupIndex(ByVal obj As ClassicMasterController) As Integer

        For i As Integer = 0 To Count - 1
            If obj.Id.Equals(Me(i).Id) Then Return i
        Next

        Return -1

    End Function

    Public Function Path() As String

        Return m_Path

    End Function

    Public Sub Solidify(ByVal f As Fractal)

        ControllerCount = Count
        ' With Count 0 this gives a zero-length array, and the loop does not run.
        ReDim Controller(ControllerCount - 1)

        For i As Integer = 0 To ControllerCount - 1
            Controller(i) = Me(i)
            With Controller(i)
                .Solidify(f)
            End With
        Next i

    End Sub


    Private Shared m_BuiltInControllers As ClassicMasterControllerArray

    ''' <summary>
    ''' Loaded once from the embedded resource stream; the path is kept only for saving. The loaded
    ''' objects are validated on that first load.
    ''' </summary>
    Public Shared Function BuiltInControllers() As ClassicMasterControllerArray

        If m_BuiltInControllers Is Nothing Then

            Dim path As String = ProductInfo.MyProgram("BuiltIn Classic Master Controllers.xml")

            m_BuiltInControllers = New ClassicMasterControllerArray(path)

            m_BuiltInControllers.LoadXML(Resource.GetResourceStream("BuiltIn Classic Master Controllers.xml"))

            Fractal.ValidateBuiltinObjects(New ClassicMasterController.ObjectAccessor(m_BuiltInControllers))

        End If

        Return m_BuiltInControllers

    End Function

    Private Shared m_MyControllers As ClassicMasterControllerArray

    Public Shared Function MyControllers() As ClassicMasterControllerArray

        If m_MyControllers Is Nothing Then

            ' Unlike the built-in set, this one is read from the file at this path, with no stream
            ' passed.
            Dim path As String = ProductInfo.MyProgram("My Classic Master Controllers.xml")

            m_MyControllers = New ClassicMasterControllerArray(path)

            m_MyControllers.LoadXML()

            Fractal.ValidateMyObjects(New ClassicMasterController.ObjectAccessor(m_MyControllers))

        End If

        Return m_MyControllers

    End Function


End Class

End Namespace
