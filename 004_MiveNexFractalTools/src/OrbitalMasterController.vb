' A master controller made of an Id, a Title and a ProcessingInstructions program, which can be
' saved as XML, compared and cloned. An OrbitalControllerEx compiles and evaluates the program
' against a Fractal to color each orbital sample. Solidify stores the Fractal and compiles the
' instructions, and GetColor uses that Fractal, so Solidify runs first. A nested node shows the
' controller in the properties tree and reuses its editor by key. A nested ObjectAccessor presents
' an OrbitalMasterControllerArray through IObjectAccessor.
Imports MiveNex.ImageTools
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Partial Public Class OrbitalMasterController
  Implements IProcessingInstructionsOwner, ICloneable

  Public Id As Guid
  Public Title As String = "My Master Controller"
  Public Instructions As ProcessingInstructions

  Friend Class OrbitalMasterControllerEditorNode
    Implements IPropertiesEditorNode

    Private m_Fractal As Fractal
    Private m_Controller As OrbitalMasterController
    ''' <summary>
    ''' Stays -1 until the first editor is created. After that it is the key under which the Fractal
    ''' holds the editor.
    ''' </summary>
    Private m_Key As Integer = -1

    Public Sub New(ByVal f As Fractal, ByVal controller As OrbitalMasterController)
      m_Fractal = f
      m_Controller = controller
    End Sub

    ''' <summary>
    ''' The first call builds the editor and registers it with the Fractal. Later calls fetch it by
    ''' key and only refresh its layout, so the container passed in is used only the first time.
    ''' </summary>
    Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
      Dim editor As OrbitalMasterControllerEditor
      If m_Key < 0 Then
        editor = New OrbitalMasterControllerEditor(container, m_Controller)
        m_Key = m_Fractal.AddPropertiesEditor(editor)
      Else
        editor = CType(m_Fractal.GetPropertiesEditor(m_Key), OrbitalMasterControllerEditor)
        editor.UpdateForDisplay()
      End If
      Return editor
    End Function

    Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
      Return m_Controller.Instructions.Editors(m_Fractal)
    End Function

    Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
      Return True
    End Function

    Private Function Label() As String Implements IPropertiesEditorNode.Label
      Return "Master Controller: " & m_Controller.Label()
    End Function

    Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
      Return "program\orbmct.htm"
    End Function

    ''' <summary>
    ''' Does nothing, so the editor stays registered with the Fractal for reuse.
    ''' </summary>
    Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
    End Sub
  End Class


  Private m_ControllerEx As OrbitalControllerEx
  Private m_Fractal As Fractal
  Private m_IsValid As Boolean

  ''' <summary>
  ''' The engine creates the instructions with this object as their owner, so every instance has a
  ''' program before any Copy or Load.
  ''' </summary>
  Public Sub New()
    m_ControllerEx = New OrbitalControllerEx()
    Instructions = m_ControllerEx.CreateInstructions(Me)
  End Sub

  ''' <summary>
  ''' Builds its own instructions first, then copies Id, Title and the program from the source,
  ''' including properties.
  ''' </summary>
  Public Sub New(ByVal source As OrbitalMasterController)
    m_ControllerEx = New OrbitalControllerEx()
    Instructions = m_ControllerEx.CreateInstructions(Me)
    Copy(source)
  End Sub

  Public Const ElementName As String = "OrbitalMasterController"

  ''' <summary>
  ''' Writes one element with Id and Title attributes, with the instructions nested inside it.
  ''' </summary>
  Friend Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
    xtw.WriteStartElement(ElementName)
    xtw.WriteAttributeString("Id", Id.ToString)
    xtw.WriteAttributeString("Title", Title)
    Instructions.Save(xtw, includePropertyValueOverrides)
    xtw.WriteEndElement()
  End Sub

  ''' <summary>
  ''' The reader must sit on the start element, and any other element throws. The Guid constructor
  ''' also throws on a malformed Id. The first Read moves to the first child, where
  ''' Instructions.Load begins.
  ''' </summary>
  Friend Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
    If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
    Id = New Guid(xtr.GetAttribute("Id"))
    Title = xtr.GetAttribute("Title")
    xtr.Read()
    Instructions.Load(xtr, includePropertyValueOverrides)
    ' Leaves the reader on the closing OrbitalMasterController element.
    xtr.Read()
  End Sub

  ''' <summary>
  ''' The Id is copied as well, so a copy still matches the source in Equals unless its Id is reset
  ''' afterwards.
  ''' </summary>
  Public Sub Copy(ByVal source As OrbitalMasterController, Optional ByVal copyProperties As Boolean = True)
    Id = source.Id
    Title = source.Title
    Instructions.Copy(source.Instructions, copyProperties)
  End Sub

  ''' <summary>
  ''' All four must hold. checkProperties is passed only to the instructions comparison.
  ''' </summary>
  Public Function Equals(ByVal target As OrbitalMasterController, Optional ByVal checkProperties As Boolean = True) As Boolean
    Return (Id.Equals(target.Id) AndAlso _
            Title = target.Title AndAlso _
            BuiltinPropertiesEqual(target) AndAlso _
            Instructions.Equals(target.Instructions, checkProperties))
  End Function

  ''' <summary>
  ''' Returns True for any target, so Equals rests on the Id, the Title and the instructions.
  ''' </summary>
  Public Function BuiltinPropertiesEqual(ByVal target As OrbitalMasterController) As Boolean
    Return True
  End Function

#Region "ICloneable Interface"

  ''' <summary>
  ''' The new instance owns separate instructions built by its constructor; Copy then fills them
  ''' from this one.
  ''' </summary>
  Public Function Clone(Optional ByVal copyProperties As Boolean = True) As OrbitalMasterController
    Dim copy As New OrbitalMasterController()
    copy.Copy(Me, copyProperties)
    Return copy
  End Function

  ''' <summary>
  ''' Uses the default copyProperties of True.
  ''' </summary>
  Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
    Return Clone()
  End Function

#End Region

#Region "Overrides"

  Public Function Label() As String
    Return Title
  End Function

  Public Overrides Function ToString() As String
    Return Label()
  End Function


#End Region

  Public Sub SyncProperties(ByVal f As Fractal)
    Instructions.SyncProperties(f)
  End Sub

  Public Sub Solidify(ByVal f As Fractal)
    m_Fractal = f
    m_ControllerEx.Solidify(m_Fractal)
    ' Compiles against the fractal's ControllerArray. Operands are compressed only after a
    ' successful compile, but the result is reported to the Fractal either way.
    m_IsValid = m_ControllerEx.CompileInstructions(Instructions, Nothing, Nothing, m_Fractal.Orbital.ControllerArray)
    If m_IsValid Then
      m_ControllerEx.CompressOperands(Instructions)
    End If
    m_Fractal.RegisterProgramSuccess(m_IsValid)
  End Sub

  Public Function IsDefaultController() As Boolean
    ' Equals also compares Id and Title, so this holds only for an object carrying the first
    ' built-in controller's Id and Title, with its program matching while ignoring properties.
    Return Equals(OrbitalMasterControllerArray.BuiltInControllers()(0), False)
  End Function

  ''' <summary>
  ''' Evaluates the entry one slot behind p.Position, wrapping so that 0 takes Info7; for example,
  ''' Position 3 uses Info2. A position outside 0 to 7 leaves info at its default.
  ''' </summary>
  Public Sub GetColor(ByRef p As OrbitalSample, ByRef sampleRGB As ImageRGB, ByRef opacity As Single)
    Dim info As OrbitalSample.OrbitInfo
    Select Case p.Position
      Case 0 : info = p.Info7
      Case 1 : info = p.Info0
      Case 2 : info = p.Info1
      Case 3 : info = p.Info2
      Case 4 : info = p.Info3
      Case 5 : info = p.Info4
      Case 6 : info = p.Info5
      Case 7 : info = p.Info6
    End Select

    ' When evaluation fails, the sample takes the fractal's BackColor at full opacity.
    If Not m_ControllerEx.Evaluate(p, 0, info, sampleRGB, opacity) Then
      sampleRGB = m_Fractal.BackColor
      opacity = 1.0F
    End If
  End Sub

#Region "IProcessingInstructionsOwner Implementation"

  Private Function [Type]() As ProcessingInstructions.OwnerType Implements IProcessingInstructionsOwner.Type
    Return ProcessingInstructions.OwnerType.OrbitalMasterController
  End Function

  Private Function Name() As String Implements IProcessingInstructionsOwner.Name
    ' Produces the enum member name followed by the quoted title, for example
    ' OrbitalMasterController 'My Master Controller'.
    Return String.Concat([Type]().ToString, " '", Title, "'")
  End Function

  Private Function Data() As Object Implements IProcessingInstructionsOwner.Data
    Return Me
  End Function

  Private Function HelpPath() As String Implements IProcessingInstructionsOwner.HelpPath
    Return ""
  End Function

#End Region

#Region "References"

  Public Class ObjectAccessor
    Implements IObjectAccessor

    ''' <summary>
    ''' Shared, so every accessor returns the same clipboard.
    ''' </summary>
    Public Shared ObjectClipboard As New ObjectClipboard()
    Private WithEvents m_Objects As OrbitalMasterControllerArray

    Public Sub New(ByVal objs As OrbitalMasterControllerArray)
      m_Objects = objs
    End Sub


    Public Function Clipboard() As ObjectClipboard Implements IObjectAccessor.Clipboard
      Return ObjectClipboard
    End Function

    Public Function CreateControl() As IObjectControl Implements IObjectAccessor.CreateControl
      Return New OrbitalMasterControllerControl()
    End Function
    ''' <summary>
    ''' New objects get a fresh Id and reset instructions.
    ''' </summary>
    Public Function CreateObject() As Object Implements IObjectAccessor.CreateObject
      Dim obj As New OrbitalMasterController()
      obj.Id = System.Guid.NewGuid
      obj.Instructions.Reset()
      Return obj
    End Function
    Public Function Objects() As System.Collections.ArrayList Implements IObjectAccessor.Objects
      Return m_Objects
    End Function
    Public Sub SaveToFile() Implements IObjectAccessor.SaveToFile
      m_Objects.Save()
    End Sub

    ''' <summary>
    ''' Writes the given objects to a separate array bound to path and saves it, leaving m_Objects
    ''' unchanged.
    ''' </summary>
    Public Sub SaveToFile(ByVal path As String, ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.SaveToFile
      Dim tempObjects As New OrbitalMasterControllerArray(path)
      tempObjects.AddRange(objs)
      tempObjects.Save()
    End Sub

    Public Function BuiltInObjects() As System.Collections.ArrayList Implements IObjectAccessor.BuiltInObjects
      Return OrbitalMasterControllerArray.BuiltInControllers
    End Function
    Public Function ObjectId(ByVal obj As Object) As System.Guid Implements IObjectAccessor.ObjectId
      Return CType(obj, OrbitalMasterController).Id
    End Function
    Public Sub ResetObjectId(ByVal obj As Object) Implements IObjectAccessor.ResetObjectId
      CType(obj, OrbitalMasterController).Id = System.Guid.NewGuid()
    End Sub
    Public Function ObjectTitle(ByVal obj As Object) As String Implements IObjectAccessor.ObjectTitle
      Return CType(obj, OrbitalMasterController).Title
    End Function
    Public Sub ResetObjectTitle(ByVal obj As Object, ByVal title As String) Implements IObjectAccessor.ResetObjectTitle
      CType(obj, OrbitalMasterController).Title = title
    End Sub
    Public Function Path() As String Implements IObjectAccessor.Path
      Return m_Objects.Path()
    End Function
    Public Function Name() As String Implements IObjectAccessor.Name
      ' Tests reference identity against the two known lists. Any other list is named after the
      ' base name of its path.
      If m_Objects Is OrbitalMasterControllerArray.MyControllers Then Return "My Orbital Master Controllers"
      If m_Objects Is OrbitalMasterControllerArray.BuiltInControllers Then Return "Built-in Orbital Master Controllers"
      Return CommonTools.BaseName(Path) & " [Orbital Master Controllers]"
    End Function

    ''' <summary>
    ''' Replaces the contents in place, so the list object stays the same and the identity checks in
    ''' Name still hold.
    ''' </summary>
    Public Sub ResetObjects(ByVal objs As System.Collections.ICollection) Implements IObjectAccessor.ResetObjects
      m_Objects.Clear()
      m_Objects.AddRange(objs)
    End Sub

    Public Event ObjectsSaved As IObjectAccessor.ObjectsSavedEventHandler Implements IObjectAccessor.ObjectsSaved

    ''' <summary>
    ''' Passes the list's Saved event on as ObjectsSaved.
    ''' </summary>
    Private Sub m_Objects_Saved(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Objects.Saved
      RaiseEvent ObjectsSaved()
    End Sub

  End Class

#End Region

End Class
End Namespace
