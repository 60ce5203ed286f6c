' Holds an ordered list of ClassicController objects that reads from and writes to an XML element
' named ClassicControllerArray. Copy and Clone fill the list with clones of the source's
' controllers, and Equals compares two lists position by position. Two shared lists are created on
' first request: the built-in controllers, loaded with an embedded resource stream, and the user's
' controllers, loaded from their file path. Solidify copies the current list into a plain array
' tied to one Fractal. A nested editor node offers a master controller and then each controller of
' a Classic as property-editor children.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Namespace MiveNex.FractalTools
Public Class ClassicControllerArray
    Inherits System.Collections.ArrayList

    Public Event Saved As SavedEventHandler

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal item As ClassicController)
        MyBase.New()
        ' The list stores a clone of the argument rather than the caller's own object.
        Add(item.Clone(True))
    End Sub


    Public Const ElementName As String = "ClassicControllerArray"

    ''' <summary>
    ''' The path kept here is the one that LoadXML and Save pass to XMLTools.
    ''' </summary>
    Public sub New(ByVal path As String)
        m_Path = path
    End sub

    Private m_Path As String
    Public sub LoadXML(Optional ByVal stream As system.io.Stream = Nothing)
        XMLTools.Load(ElementName,m_Path,stream,AddressOf Load)
    End sub
    Private Sub Load(xtr As XmlTextReaderEx)
        Load(xtr, False)
    End  Sub

    ''' <summary>
    ''' The reader must sit on the ClassicControllerArray element. The list is cleared first, each
    ''' ClassicController child is read in turn, and the matching end element stops the loop. Any
    ''' other node throws, which leaves the list holding only the controllers read so far.
    ''' </summary>
    Public Sub Load(xtr as XmlTextReaderEx, ByVal includePropertyValueOverrides as boolean)
        clear

        if xtr.IsElement(ElementName) then
            while xtr.Read()
                if xtr.IsElement("ClassicController") then 
                    
                    dim c as new ClassicController
                    c.Load (xtr,includePropertyValueOverrides)
                    Add(c)
                
                elseif xtr.IsEndElement() then
                
                    exit while
                
                else
                
                    throw new exception("bad file format")                    
                
                end if
                
            end while
        else
            throw new exception("bad file format")
        end if
    end Sub

    ''' <summary>
    ''' Saved is raised only after XMLTools.Save returns, so an exception while saving means no
    ''' event.
    ''' </summary>
    Public Sub Save()
        XMLTools.Save(ElementName, m_Path, AddressOf Save)
        RaiseEvent Saved(Me, New EventArgs)
    End Sub
    Private Sub Save(xtw As XmlTextWriterEx)
        Save(xtw, False)
    End  Sub
    ''' <summary>
    ''' Controllers are written in index order inside one wrapper element, so an empty list gives an
    ''' empty element.
    ''' </summary>
    Public Sub Save(xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
        xtw.WriteStartElement(ElementName)

        For j As Integer = 0 To Count - 1
            Me(j).Save(xtw, includePropertyValueOverrides)
        Next
        xtw.WriteEndElement()
    End sub

    ''' <summary>
    ''' Existing items are dropped, then each source controller is cloned, so later edits to the
    ''' source don't reach this list.
    ''' </summary>
    Public Sub Copy(ByVal source As ClassicControllerArray)
        clear
        for j as integer = 0 to source.Count - 1        
            Add(source(j).Clone(True))
        Next
    End Sub

    ''' <summary>
    ''' Order matters: [A, B] against [B, A] has equal counts but fails at index 0.
    ''' </summary>
    Public Function Equals(ByVal target As ClassicControllerArray) As Boolean

        if count <> target.count then return false

        for j As Integer = 0 To target.Count - 1
            if not Me(j).Equals(target(j),True) then return false
        Next

        return true
        
    End Function

    Public Function Clone() As ClassicControllerArray
        Clone = New ClassicControllerArray
        Clone.Copy(Me)
    End Function


    ''' <summary>
    ''' The getter casts, so any non-ClassicController added through the base ArrayList throws here.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As ClassicController
        Get
            Item = DirectCast(MyBase.Item(index), ClassicController)
        End Get

        Set(ByVal Value As ClassicController)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Matching is by Id, not by reference, so a clone matches its original. The first match wins,
    ''' and -1 means none.
    ''' </summary>
    Public Function LookupIndex(ByVal obj As ClassicController) As Integer
        For j As integer = 0 To Count - 1
            if obj.Id.Equals(Me(j).Id) then Return j
        Next
        return -1
    End Function

    Public Function Path as string
        Return m_Path
    End function


    Public Sub SyncProperties(ByVal f As Fractal)
        For j As Integer = 0 To Count - 1
            Item(j).SyncProperties(f)
        Next

    End Sub

    ''' <summary>
    ''' These fields are a snapshot that Solidify sets. Adding or removing items afterwards leaves
    ''' them stale until Solidify runs again.
    ''' </summary>
    Friend Controller() As ClassicController
    Friend ControllerCount As Integer
    Friend Fractal As Fractal

    Public sub Solidify(byVal f as Fractal)
        Fractal = f

        ControllerCount = Count
        

        ' With zero controllers this is ReDim Controller(-1), which gives an empty array.
        ReDim Controller(ControllerCount - 1)

        For j As Integer = 0 To ControllerCount - 1
            Controller(j) = Item(j)

            With Controller(j)
                .Solidify(f)
            End With
        Next

         
    End sub

    Friend class ClassicControllerArrayEditorNode
        Implements IPropertiesEditorNode
        private m_Fractal as Fractal
        private m_Classic as Classic
        ''' <summary>
        ''' A key of -1 means no editor has been registered with the Fractal yet.
        ''' </summary>
        private m_Key as integer = -1

        Public sub New(ByVal f as Fractal, ByVal classic as Classic)
            m_Fractal = f
            m_Classic =classic
        End sub

        ''' <summary>
        ''' The master controller comes first, followed by the controllers in list order.
        ''' </summary>
        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Dim flatChildren As New ArrayList

            flatChildren.Add(New  ClassicMasterController.ClassicMasterControllerEditorNode(m_Fractal,m_Classic.MasterController))
            for j as integer = 0 to m_Classic.ControllerArray.Count -1
                flatChildren.Add(new ClassicController.ClassicControllerEditorNode(m_Fractal,m_Classic.ControllerArray(j)))
            Next

            return CommonTools.EditorNodeArray(flatChildren)

        End Function

        ''' <summary>
        ''' The first call creates an editor and registers it with the Fractal. Later calls fetch
        ''' the same editor by its key and refresh it instead of building a new one.
        ''' </summary>
        private function createeditor(byVal container as ipropertieseditorContainer) as IPropertiesEditor implements IPropertiesEditorNode.CreateEditor
            dim editor as ClassicControllerArrayEditor
            if m_Key < 0 then
                editor = new ClassicControllerArrayEditor(container,label,m_Classic.ControllerArray)
                m_Key = m_Fractal.AddPropertiesEditor(editor)

            else
                editor = directcast( m_Fractal.GetPropertiesEditor(m_Key), ClassicControllerArrayEditor)
                editor.UpdateForDisplay
            end if
            return editor
        end function


        private Function Label() As String Implements IPropertiesEditorNode.Label
            Label = "Controllers"
        End Function


        public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function
        public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            HelpPath = "proppage\ctrs.htm"
        End Function
        ''' <summary>
        ''' This does nothing, so the editor stays registered under m_Key for reuse.
        ''' </summary>
        public sub ReleaseEditor(ByVal editor as IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor

        End sub
    End Class

    Private shared m_BuiltInControllers As ClassicControllerArray

    ''' <summary>
    ''' The content comes from the resource stream, while the program-folder path is kept for any
    ''' later Save.
    ''' </summary>
    Public shared Function BuiltInControllers() As ClassicControllerArray
        If m_BuiltInControllers Is Nothing Then
            Dim path as string=   ProductInfo.MyProgram(  "BuiltIn Classic Controllers.xml")
            m_BuiltInControllers = New ClassicControllerArray(path)
            m_BuiltInControllers.LoadXML(Resource.GetResourceStream("BuiltIn Classic Controllers.xml"))
            Fractal.ValidateBuiltinObjects(New ClassicController.ObjectAccessor(m_BuiltInControllers))
        End If
        Return m_BuiltInControllers
    End Function


    Private shared m_MyControllers As ClassicControllerArray

    ''' <summary>
    ''' Calling LoadXML without a stream leaves XMLTools to read the list from the file path.
    ''' </summary>
    Public  Shared Function MyControllers() As ClassicControllerArray
        If m_MyControllers Is Nothing Then
            dim path as string=   ProductInfo.MyProgram("My Classic Controllers.xml")
            m_MyControllers= New ClassicControllerArray(path)
            m_MyControllers.LoadXML

            Fractal.ValidateMyObjects(New ClassicController.ObjectAccessor(m_MyControllers))

        End If
        Return m_MyControllers
    End Function

    Public Delegate Sub SavedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)


End Class
End Namespace
