' Keeps an ordered list of OrbitalMasterController objects tied to one XML file path. LoadXML and
' the parameterless Save pass the private one-argument Load and Save overloads to
' Utilities.XMLTools as callbacks, and those forward with includePropertyValueOverrides set to
' False. Solidify copies the list into the Controller array and ControllerCount before each
' controller solidifies against a Fractal. Two shared instances are built lazily on first request:
' the built-in set, read from an embedded resource, and the user set, read from its file path.
Namespace MiveNex.FractalTools
Public Class OrbitalMasterControllerArray : Inherits System.Collections.ArrayList
  Public Const ElementName As String = "OrbitalMasterControllerArray"
  Private m_Path As String
  ''' <summary>
  ''' Filled only by Solidify, so this is a snapshot; later Add or Clear calls do not change it
  ''' until Solidify runs again.
  ''' </summary>
  Friend Controller() As OrbitalMasterController
  Friend ControllerCount As Integer
  Private Shared m_BuiltInControllers As OrbitalMasterControllerArray
  Private Shared m_MyControllers As OrbitalMasterControllerArray

  Public Event Saved(ByVal sender As Object, ByVal e As System.EventArgs)

  Public Sub New(ByVal path As String)
    m_Path = path
  End Sub
  Public Sub LoadXML(Optional ByVal stream As System.IO.Stream = Nothing)
    Utilities.XMLTools.Load(ElementName, m_Path, stream, AddressOf Load)
  End Sub
  Private Sub Load(ByVal xtr As Utilities.XMLTools.XmlTextReaderEx)
    Load(xtr, False)
  End Sub
  ''' <summary>
  ''' The list is cleared before reading. Each child must be an OrbitalMasterController element, and
  ''' reading stops at the first end element. Any other node, or a root with the wrong name, throws,
  ''' leaving whatever controllers were already added.
  ''' </summary>
  Public Sub Load(ByVal xtr As Utilities.XMLTools.XmlTextReaderEx, ByVal includePropertyValueOverrides As Boolean)
    Clear()
    If xtr.IsElement(ElementName) Then
      While xtr.Read
        If xtr.IsElement("OrbitalMasterController") Then
          Dim controller As New OrbitalMasterController()
          controller.Load(xtr, includePropertyValueOverrides)
          Add(controller)
        ElseIf xtr.IsEndElement() Then
          Exit While
        Else
          Throw New System.Exception("bad file format")
        End If
      End While
    Else
      Throw New System.Exception("bad file format")
    End If
  End Sub
  ''' <summary>
  ''' Saved is raised only after XMLTools.Save returns, so a throwing save raises no event.
  ''' </summary>
  Public Sub Save()
    Utilities.XMLTools.Save(ElementName, m_Path, AddressOf Save)
    RaiseEvent Saved(Me, New System.EventArgs())
  End Sub
  Private Sub Save(ByVal xtw As Utilities.XMLTools.XmlTextWriterEx)
    Save(xtw, False)
  End Sub
  Public Sub Save(ByVal xtw As Utilities.XMLTools.XmlTextWriterEx, ByVal includePropertyValueOverrides As Boolean)
    xtw.WriteStartElement(ElementName)
    For i As Integer = 0 To Count - 1
      Me(i).Save(xtw, includePropertyValueOverrides)
    Next
    xtw.WriteEndElement()
  End Sub
  ''' <summary>
  ''' Replaces the contents with Clone(True) of each source item, keeping the source order.
  ''' </summary>
  Public Sub Copy(ByVal source As OrbitalMasterControllerArray)
    Clear()
    For i As Integer = 0 To source.Count - 1
      Add(source(i).Clone(True))
    Next
  End Sub
  ''' <summary>
  ''' Order matters: two lists are equal only with the same count and pairwise Equals(..., True) at
  ''' each index. A Nothing target throws on Count.
  ''' </summary>
  Public Overloads Function Equals(ByVal target As OrbitalMasterControllerArray) As Boolean
    If Count <> target.Count Then
      Return False
    End If
    For i As Integer = 0 To target.Count - 1
      If Not Me(i).Equals(target(i), True) Then
        Return False
      End If
    Next
    Return True
  End Function
  ''' <summary>
  ''' Shadows the untyped indexer so callers get a typed controller; the cast throws if some other
  ''' type was stored through the base class.
  ''' </summary>
  Default Public Shadows Property Item(ByVal index As Integer) As OrbitalMasterController
    Get
      Return CType(MyBase.Item(index), OrbitalMasterController)
    End Get
    Set(ByVal value As OrbitalMasterController)
      MyBase.Item(index) = value
    End Set
  End Property
  ''' <summary>
  ''' Matches by Id rather than by reference and returns the first hit, or -1 when none matches.
  ''' </summary>
  Public Function LookupIndex(ByVal obj As OrbitalMasterController) As Integer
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
  Public Sub Solidify(ByVal f As Fractal)
    ControllerCount = Count
    ' With an empty list this is ReDim Controller(-1), which yields a zero-length array.
    ReDim Controller(ControllerCount - 1)
    For i As Integer = 0 To ControllerCount - 1
      Controller(i) = Me(i)
      With Controller(i)
        .Solidify(f)
      End With
    Next
  End Sub
  ''' <summary>
  ''' The program-folder file name becomes the path for any later Save, but the contents are read
  ''' from the embedded resource stream.
  ''' </summary>
  Public Shared Function BuiltInControllers() As OrbitalMasterControllerArray
    If m_BuiltInControllers Is Nothing Then
      Dim fileName As String = Utilities.ProductInfo.MyProgram("BuiltIn Orbital Master Controllers.xml")
      m_BuiltInControllers = New OrbitalMasterControllerArray(fileName)
      m_BuiltInControllers.LoadXML(Resource.GetResourceStream("BuiltIn Orbital Master Controllers.xml"))
      Fractal.ValidateBuiltinObjects(New OrbitalMasterController.ObjectAccessor(m_BuiltInControllers))
    End If
    Return m_BuiltInControllers
  End Function
  Public Shared Function MyControllers() As OrbitalMasterControllerArray
    If m_MyControllers Is Nothing Then
      Dim fileName As String = Utilities.ProductInfo.MyProgram("My Orbital Master Controllers.xml")
      m_MyControllers = New OrbitalMasterControllerArray(fileName)
      ' With no stream, XMLTools reads from the file path given to the constructor.
      m_MyControllers.LoadXML(Nothing)
      Fractal.ValidateMyObjects(New OrbitalMasterController.ObjectAccessor(m_MyControllers))
    End If
    Return m_MyControllers
  End Function
End Class
End Namespace
