' An orbit-trap master controller with an Id, a Title and a program of processing instructions.
' The program is created by, and later compiled and evaluated through, the controller's own
' OrbitTrapControllerEx. It serializes to a single XML element. Solidify must run before GetColor,
' because it stores the fractal that GetColor reads and compiles the program. The nested
' ObjectAccessor adapts an OrbitTrapMasterControllerArray to the generic IObjectAccessor interface
' used to manage object lists. The nested editor node exposes a controller in the
' properties-editor tree, creating its editor once and reusing it through a key registered with
' the fractal.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Collections

Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools

    Public Class OrbitTrapMasterController
        Implements IProcessingInstructionsOwner
        Implements ICloneable

        Public Class ObjectAccessor
            Implements IObjectAccessor

            ''' <summary>
            ''' Shared, so every accessor of this type uses the same clipboard.
            ''' </summary>
            Public Shared ObjectClipboard As New ObjectClipboard
            ''' <summary>
            ''' Declared WithEvents so that the array's Saved event is relayed as ObjectsSaved.
            ''' </summary>
            Private WithEvents m_Objects As OrbitTrapMasterControllerArray

            Public Sub New(ByVal objs As OrbitTrapMasterControllerArray)
                MyBase.New()
                m_Objects = objs
            End Sub

            Public Function Clipboard() As ObjectClipboard Implements IObjectAccessor.Clipboard
                Return ObjectClipboard
            End Function

            Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
                Return New OrbitTrapMasterControllerControl
            End Function

            Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
                Dim ctl As OrbitTrapMasterController
                ctl = New OrbitTrapMasterController
                ' A new object gets a fresh Guid and reset instructions; its title is the
                ' constructor default.
                ctl.Id = System.Guid.NewGuid()
                ctl.Instructions.Reset()
                Return ctl
            End Function

            Public Function Objects() As ArrayList Implements IObjectAccessor.Objects
                Return m_Objects
            End Function

            Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
                m_Objects.Save()
            End Sub

            Public Sub SaveToFile(ByVal path As String, ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.SaveToFile
                ' Writes the given objects to another path through a fresh array, leaving
                ' m_Objects untouched.
                Dim arr As OrbitTrapMasterControllerArray = New OrbitTrapMasterControllerArray(path)
                arr.AddRange(objs)
                arr.Save()
            End Sub

            Public Function BuiltInObjects() As ArrayList Implements IObjectAccessor.BuiltInObjects
                Return OrbitTrapMasterControllerArray.BuiltInControllers()
            End Function

            Public Function ObjectId(ByVal obj As Object) As Guid Implements IObjectAccessor.ObjectId
                Return DirectCast(obj, OrbitTrapMasterController).Id
            End Function

            Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
                DirectCast(obj, OrbitTrapMasterController).Id = System.Guid.NewGuid
            End Sub

            Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
                Return DirectCast(obj, OrbitTrapMasterController).Title
            End Function

            Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
                DirectCast(obj, OrbitTrapMasterController).Title = title
            End Sub

            Public Function Path() As String Implements IObjectAccessor.Path
                Return m_Objects.Path
            End Function

            Public Function Name() As String Implements IObjectAccessor.Name
                ' Reference comparisons against the two shared arrays pick a fixed name; any other
                ' array is named after its file's base name.
                If (m_Objects Is OrbitTrapMasterControllerArray.MyControllers()) Then
                    Return "My Orbit Trap Master Controllers"
                ElseIf (m_Objects Is OrbitTrapMasterControllerArray.BuiltInControllers()) Then
                    Return "Built-in Orbit Trap Master Controllers"
                Else
                    Return CommonTools.BaseName(Path()) + " [Orbit Trap Master Controllers]"
                End If
            End Function

            Public Sub ResetObjects(ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.ResetObjects
                ' Replaces the contents in place, so anything else holding this array sees the
                ' change.
                m_Objects.Clear()
                m_Objects.AddRange(objs)
            End Sub

            Public Event ObjectsSaved As IObjectAccessor.ObjectsSavedEventHandler Implements IObjectAccessor.ObjectsSaved

            Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Objects.Saved
                RaiseEvent ObjectsSaved()
            End Sub
        End Class

        Public Const ElementName As String = "OrbitTrapMasterController"

        ''' <summary>
        ''' Each controller owns its own engine, which creates, compiles and evaluates its
        ''' instructions.
        ''' </summary>
        Private m_ControllerEx As New OrbitTrapControllerEx
        Private m_Fractal As Fractal
        Private m_IsValid As Boolean

        Public Id As Guid
        Public Title As String
        Public Instructions As ProcessingInstructions

        Public Sub New()
            Title = "My Master Controller"
            ' The instructions are created by m_ControllerEx with this controller as their owner,
            ' so the engine and the program stay paired.
            Instructions = m_ControllerEx.CreateInstructions(Me)
        End Sub

        Public Sub New(ByVal source As OrbitTrapMasterController)
            Instructions = m_ControllerEx.CreateInstructions(Me)
            ' Copies the source's Id, Title and instruction contents, including property values.
            Copy(source, True)
        End Sub

        Friend Sub Save(ByVal xtw As XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
            xtw.WriteStartElement(ElementName)
            ' The Id is written as text; Load parses it back with New Guid, which throws on
            ' malformed text.
            xtw.WriteAttributeString("Id", Me.Id.ToString())
            xtw.WriteAttributeString("Title", Me.Title)
            Me.Instructions.Save(xtw, includePropertyValueOverrides)
            xtw.WriteEndElement()
        End Sub

        Friend Sub Load(ByVal xtr As XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
            ' The reader must be positioned on this element's start tag; anything else throws.
            If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
            Id = New Guid(xtr.GetAttribute("Id"))
            Title = xtr.GetAttribute("Title")
            ' Steps past the start tag before the instructions read their own content.
            xtr.Read()
            Instructions.Load(xtr, includePropertyValueOverrides)
            ' Leaves the reader on the closing OrbitTrapMasterController element.
            xtr.Read()
        End Sub

        Public Sub Copy(ByVal source As OrbitTrapMasterController, Optional ByVal copyProperties As Boolean = True)
            Id = source.Id
            Title = source.Title
            ' The existing Instructions object is kept, and copying its contents is delegated to
            ' it.
            Instructions.Copy(source.Instructions, copyProperties)
        End Sub

        Public Overloads Function Equals(ByVal target As OrbitTrapMasterController, Optional ByVal checkProperties As Boolean = True) As Boolean
            ' Checks Id, Title, built-in properties and then instructions, returning False at the
            ' first mismatch.
            If (Id.Equals(target.Id) = False) Then
                Return False
            End If

            If (Title <> target.Title) Then
                Return False
            End If

            If (Not BuiltinPropertiesEqual(target)) Then
                Return False
            End If

            If (Not Instructions.Equals(target.Instructions, checkProperties)) Then
                Return False
            End If

            Return True
        End Function

        Public Function BuiltinPropertiesEqual(ByVal target As OrbitTrapMasterController) As Boolean
            ' Always True, so Equals depends only on Id, Title and instructions.
            Return True
        End Function

        Public Function Clone(Optional ByVal copyProperties As Boolean = True) As OrbitTrapMasterController
            ' The new controller gets its own instructions from its constructor; Copy then fills
            ' in Id, Title and instruction contents.
            Dim omc As New OrbitTrapMasterController
            omc.Copy(Me, copyProperties)
            Return omc
        End Function

        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Clone(True)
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

        Public Sub Solidify(ByVal f As Fractal)
            m_Fractal = f
            m_ControllerEx.Solidify(m_Fractal)
            ' Compiles against the fractal's orbit-trap controller array; operands are compressed
            ' only for a valid program, and the result is reported to the fractal either way.
            m_IsValid = m_ControllerEx.CompileInstructions(Instructions, Nothing, Nothing, m_Fractal.OrbitTrap.ControllerArray)
            If (m_IsValid) Then
                m_ControllerEx.CompressOperands(Instructions)
            End If
            m_Fractal.RegisterProgramSuccess(m_IsValid)
        End Sub

        Public Function IsDefaultController() As Boolean
            ' Because Id and Title are compared too, only a controller carrying the first
            ' built-in's Id and Title can match.
            Return Me.Equals(OrbitTrapMasterControllerArray.BuiltInControllers()(0), False)
        End Function

        Public Sub GetColor(ByRef p As SamplePoint, ByRef sampleRGB As ImageRGB, ByRef opacity As Single)
            ' When Evaluate returns False, the sample takes the fractal's back colour, fully
            ' opaque.
            If (m_ControllerEx.Evaluate(p, sampleRGB, opacity) = False) Then
                sampleRGB = m_Fractal.BackColor
                opacity = 1.0F
            End If
        End Sub

        Private Function Type() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
            Return ProcessingInstructions.OwnerType.OrbitTrapMasterController
        End Function

        Private Function Name() As String Implements IProcessingInstructionsOwner.Name
            ' For example, with the default title this gives "OrbitTrapMasterController 'My Master
            ' Controller'".
            Return Me.Type.ToString() + " '" + Me.Title + "'"
        End Function

        Private Function Data() As Object Implements IProcessingInstructionsOwner.Data
            Return Me
        End Function

        Private Function HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
            Return ""
        End Function

        Friend Class OrbitTrapMasterControllerEditorNode
            Implements IPropertiesEditorNode

            Private m_Fractal As Fractal
            Private m_Controller As OrbitTrapMasterController
            ''' <summary>
            ''' -1 means no editor has been registered with the fractal yet.
            ''' </summary>
            Private m_Key As Integer = -1

            Public Sub New(ByVal f As Fractal, ByVal controller As OrbitTrapMasterController)
                m_Fractal = f
                m_Controller = controller
            End Sub

            Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
                Return m_Controller.Instructions.Editors(m_Fractal)
            End Function

            Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
                Dim ope As OrbitTrapMasterControllerEditor
                ' The first call creates the editor and registers it with the fractal, keeping the
                ' returned key; later calls fetch that same editor by key and call
                ' UpdateForDisplay on it instead of building a new one.
                If (m_Key < 0) Then
                    ope = New OrbitTrapMasterControllerEditor(container, m_Controller)
                    m_Key = m_Fractal.AddPropertiesEditor(ope)
                Else
                    ope = CType(m_Fractal.GetPropertiesEditor(m_Key), OrbitTrapMasterControllerEditor)
                    ope.UpdateForDisplay()
                End If
                Return ope
            End Function

            Private Function Label() As String Implements IPropertiesEditorNode.Label
                Return "Master Controller: " + m_Controller.Label()
            End Function

            Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
                Return True
            End Function

            Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
                Return "program\otpmct.htm"
            End Function

            ''' <summary>
            ''' Does nothing, so m_Key keeps referring to the editor registered with the fractal.
            ''' </summary>
            Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            End Sub
        End Class

    End Class

End Namespace
