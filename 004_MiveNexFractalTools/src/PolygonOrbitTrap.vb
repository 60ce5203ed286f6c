' Defines an orbit trap shaped as a regular polygon on top of the curve-trap base, adding only a
' vertex count and a corner style. These two settings are saved and loaded as XML attributes next
' to the inherited curve attributes, and they are copied, compared and cloned along with them.
' Solidify turns the settings into geometry by calling Initialize, placing the vertices evenly on
' the unit circle and passing them to AddCurve. A nested node lets a properties editor show the
' trap; the node has no children.
Imports MiveNex.FractalTools
Imports MiveNex.Utilities
Imports MiveNex.Geometry
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Public Class PolygonOrbitTrap
  Inherits CurveOrbitTrap

#Region "Attributes"

  Private Const Default_VertexCount As Integer = 4
  Private Const Default_CornerStyle As CurveTrap.CornerStyles = CurveTrap.CornerStyles.Sharp

  Public VertexCount As Integer = Default_VertexCount
  Public CornerStyle As CurveTrap.CornerStyles = Default_CornerStyle

#End Region

  Public Sub New()
    MyBase.New("Polygon")
  End Sub

#Region "Save/Load/Clone"

  Public Overrides ReadOnly Property XMLElementName() As String
    Get
      Return ElementName
    End Get
  End Property

  Public Const ElementName As String = "PolygonOrbitTrap"

  Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
    If (xtr.IsElement(ElementName)) Then
      LoadCurveAttributes(xtr)
      ' The shared curve attributes are read first, then the polygon's own; each read passes its
      ' default as the fallback value.
      VertexCount = xtr.LoadAttribute("VertexCount", Default_VertexCount)
      CornerStyle = xtr.LoadAttribute("CornerStyle", GetType(CurveTrap.CornerStyles), Default_CornerStyle)
    Else
      ' Load needs the reader to be on a PolygonOrbitTrap element, and any other element stops
      ' loading.
      Throw New Exception("bad file format")
    End If
  End Sub

  Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
    xtw.WriteStartElement(ElementName)
    SaveCurveAttributes(xtw)
    xtw.SaveAttribute("VertexCount", VertexCount, Default_VertexCount)
    xtw.SaveAttribute("CornerStyle", CornerStyle.ToString, Default_CornerStyle.ToString)
    xtw.WriteEndElement()
  End Sub

#End Region

  Public Overrides Function ToString() As String
    Return LongTrapName
  End Function

  Public Sub Copy(ByVal source As PolygonOrbitTrap)
    MyBase.Copy(source)
    VertexCount = source.VertexCount
    CornerStyle = source.CornerStyle
  End Sub

  Public Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
    ' A target of another type, or Nothing, is never equal.
    If (TypeOf target Is PolygonOrbitTrap) Then
      With DirectCast(target, PolygonOrbitTrap)
        ' Inherited curve settings are compared through the CurveOrbitTrap overload, then the two
        ' polygon settings; any mismatch returns False.
        If (Not Equals(DirectCast(target, CurveOrbitTrap))) OrElse (VertexCount <> .VertexCount) OrElse (CornerStyle <> .CornerStyle) Then Return False
        Return True
      End With
    End If
    Return False
  End Function

  Public Overrides Function Clone() As CurveOrbitTrap
    Dim result As PolygonOrbitTrap
    result = New PolygonOrbitTrap
    ' Clone depends on Copy, so a new field must be added to Copy, or clones will differ from
    ' their source.
    result.Copy(Me)
    Return result
  End Function

#Region "Editor"

  Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
    Return New PolygonOrbitTrapEditorNode(Me)
  End Function

  Friend Class PolygonOrbitTrapEditorNode
    Implements IPropertiesEditorNode
    Private m_Trap As PolygonOrbitTrap

    Public Sub New(ByVal trap As PolygonOrbitTrap)
      m_Trap = trap
    End Sub

    Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
      Return Nothing
    End Function

    Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
      Return New PolygonOrbitTrapEditor(Label, m_Trap)
    End Function

    Private Function Label() As String Implements IPropertiesEditorNode.Label
      Return m_Trap.LongTrapName
    End Function

    Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
      Return False
    End Function

    Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
      Return "proppage\otmpgn.htm"
    End Function

    Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
      ' The node makes a new editor on every CreateEditor call, and this disposes that editor's
      ' control.
      editor.Control.Dispose()
    End Sub

  End Class

#End Region

#Region "Solidify"

  Public Overrides Sub Solidify(ByVal f As Fractal)
    ' The array holds exactly VertexCount points, indexed from 0 to VertexCount minus 1.
    Dim points(VertexCount - 1) As PointR
    Initialize()

    GeneratePoints(points, VertexCount)
    AddPolygon(points, VertexCount, 0)
  End Sub

  Private Sub GeneratePoints(ByVal p0() As PointR, ByVal count As Integer)
    Dim slice As Double, i As Integer, dir As Double
    ' For four vertices the slice is pi/2, which gives (1,0), (0,1), (-1,0) and (0,-1): a square
    ' with one vertex on the positive real axis.
    slice = 2 * Math.PI / count
    For i = 0 To count - 1
      dir = slice * i
      p0(i).X = Math.Cos(dir)
      p0(i).Y = Math.Sin(dir)
    Next
  End Sub

  Public Sub AddPolygon(ByVal points() As PointR, ByVal pointCount As Integer, ByVal index As Short)
    ' Every polygon uses this trap's CornerStyle, while the caller's index is passed through
    ' unchanged.
    AddCurve(points, pointCount, True, CornerStyle, 1, 0, ComplexConstants.ComplexZero, 0, index, -1)
  End Sub

#End Region
End Class
End Namespace
