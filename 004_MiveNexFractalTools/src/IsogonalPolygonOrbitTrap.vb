' Builds an orbit trap from one or more closed polygons whose vertices lie on the unit circle, and
' reads, writes, compares and copies its settings. Solidify resets the curve set through
' Initialize, then calls the two GeneratePolygons overloads once per polygon. The control value
' for each polygon is interpolated between C0 and C1. The public fields are the state that Load,
' Save, Copy, Equals and the vertex maths all share. A nested node class hands the trap to a
' properties editor.
Imports System.Drawing
Imports System.Windows.Forms
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
  Public Class IsogonalPolygonOrbitTrap
    Inherits CurveOrbitTrap

#Region " Constants "
    Private Const Default_VertexCount As Integer = 10
    Private Const Default_B As Integer = 1
    Private Const Default_Count As Integer = 1
    Private Const Default_C0 As Single = 1.25F
    Private Const Default_C1 As Single = 0F
    Private Const Default_MergeMode As MergeModes = MergeModes.Blend
    Private Const Default_CornerStyle As CornerStyles = CornerStyles.Round
#End Region

#Region " Variables "
    Public VertexCount As Integer = Default_VertexCount
    Public B As Integer = Default_B
    ''' <summary>
    ''' Number of polygons Solidify generates; when it is zero or less, the loop in Solidify runs no
    ''' times.
    ''' </summary>
    Public Count As Integer = Default_Count
    Public C0 As Single = Default_C0
    Public C1 As Single = Default_C1
    Public MergeMode As MergeModes = Default_MergeMode
    Public CornerStyle As CornerStyles = Default_CornerStyle
#End Region

    Public Sub New()
      MyBase.New("Isogonal Polygon")
    End Sub

    Public Const ElementName As String = "IsogonalPolygonOrbitTrap"
    Public Overrides ReadOnly Property XMLElementName() As String
      Get
        Return ElementName
      End Get
    End Property

    ''' <summary>
    ''' Base curve attributes are read first, then each field with its Default_ constant passed
    ''' along; an element with any other name throws.
    ''' </summary>
    Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
      If xtr.IsElement(ElementName) Then
        LoadCurveAttributes(xtr)
        VertexCount = xtr.LoadAttribute("VertexCount", Default_VertexCount)
        B = xtr.LoadAttribute("B", Default_B)
        Count = xtr.LoadAttribute("Count", Default_Count)
        C0 = xtr.LoadAttribute("C0", Default_C0)
        C1 = xtr.LoadAttribute("C1", Default_C1)
        MergeMode = xtr.LoadAttribute("MergeMode", GetType(MergeModes), Default_MergeMode)
        CornerStyle = xtr.LoadAttribute("CornerStyle", GetType(CornerStyles), Default_CornerStyle)
      Else
        Throw New Exception("bad file format")
      End If
    End Sub

    ''' <summary>
    ''' Attributes are written in the same order Load reads them, and enums are written as their
    ''' names so that Load can parse them back by type.
    ''' </summary>
    Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
      xtw.WriteStartElement(ElementName)
      SaveCurveAttributes(xtw)
      xtw.SaveAttribute("VertexCount", VertexCount, Default_VertexCount)
      xtw.SaveAttribute("B", B, Default_B)
      xtw.SaveAttribute("Count", Count, Default_Count)
      xtw.SaveAttribute("C0", C0, Default_C0)
      xtw.SaveAttribute("C1", C1, Default_C1)
      xtw.SaveAttribute("MergeMode", MergeMode.ToString, Default_MergeMode.ToString)
      xtw.SaveAttribute("CornerStyle", CornerStyle.ToString, Default_CornerStyle.ToString)
      xtw.WriteEndElement()
    End Sub

    Public Overrides Function ToString() As String
      Return LongTrapName
    End Function

    Public Overloads Sub Copy(ByVal source As IsogonalPolygonOrbitTrap)
      MyBase.Copy(source)
      VertexCount = source.VertexCount
      B = source.B
      Count = source.Count
      C0 = source.C0
      C1 = source.C1
      MergeMode = source.MergeMode
      CornerStyle = source.CornerStyle
    End Sub

    ''' <summary>
    ''' Equal only when the base curve state and all seven fields match; any other trap type gives
    ''' False.
    ''' </summary>
    Public Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
      If TypeOf target Is IsogonalPolygonOrbitTrap Then
        Dim t As IsogonalPolygonOrbitTrap = CType(target, IsogonalPolygonOrbitTrap)
        Return _
         MyBase.Equals(CType(t, CurveOrbitTrap)) AndAlso _
         VertexCount = t.VertexCount AndAlso _
         B = t.B AndAlso _
         Count = t.Count AndAlso _
         C0 = t.C0 AndAlso _
         C1 = t.C1 AndAlso _
         MergeMode = t.MergeMode AndAlso _
         CornerStyle = t.CornerStyle
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Builds a fresh trap and pulls every field, base state included, into it through Copy.
    ''' </summary>
    Public Overrides Function Clone() As CurveOrbitTrap
      Dim clonedTrap As New IsogonalPolygonOrbitTrap()
      clonedTrap.Copy(Me)
      Return clonedTrap
    End Function

    Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
      Return New IsogonalPolygonOrbitTrapEditorNode(Me)
    End Function


    Public Overrides Sub Solidify(ByVal f As Fractal)
      Initialize()
      ' A single polygon takes C0 directly, which also avoids dividing by Count - 1 = 0 below.
      If Count = 1 Then
        GeneratePolygons(CType(C0, Double), 0)
      Else
        Dim u As Integer
        Dim c As Double
        For u = 0 To Count - 1
          ' The fraction runs from 0 to 1, so control runs from C0 to C1; with Count = 3, C0 =
          ' 1.25 and C1 = 0, the controls are 1.25, 0.625 and 0.
          c = u / (Count - 1)
          GeneratePolygons(C0 + (C1 - C0) * c, u)
        Next
      End If
    End Sub

    Private Sub GeneratePolygons(ByVal control As Double, ByVal index As Integer)
      ' Wraps B into 1 to (VertexCount - 2) \ 4; with VertexCount = 10 the range is 1 to 2, so B =
      ' 3 gives 1. VertexCount must be at least 6 for the divisor to be nonzero.
      Dim vertexGroup As Integer = (B - 1) Mod ((VertexCount - 2) \ 4) + 1
      GeneratePolygons(VertexCount, vertexGroup, control, index)
    End Sub

    Private Sub GeneratePolygons( _
     ByVal polygonVertexCount As Integer, _
     ByVal group As Integer, _
     ByVal control As Double, _
     ByVal index As Integer)
      Dim n As Integer
      Dim m As Double
      Dim P() As PointR = New PointR(polygonVertexCount - 1) {}
      ' Angle step of one full turn divided by VertexCount.
      Dim k As Double = 6.2831853071795862 / VertexCount
      Dim d As Boolean = False
      Dim q As Integer = 0
      ' Blend leaves q at 0 for every polygon, NewAbove passes index, and NewBelow passes the
      ' reversed index; q goes to AddCurve just before index.
      Select Case MergeMode
        Case MergeModes.Blend
        Case MergeModes.NewAbove
          q = index
        Case MergeModes.NewBelow
          q = Count - index - 1
      End Select
      For n = 0 To polygonVertexCount - 1
        ' Vertices alternate between being shifted back and forward by control steps around the
        ' base angle group·(n+1)·k. With VertexCount = 10, group = 1 and control = 1.25, the first
        ' angles are -9°, 117°, 63° and 189°.
        If d Then
          m = (k * ((group * (n + 1)) + control))
        Else
          m = (k * ((group * (n + 1)) - control))
        End If
        d = Not d
        With P(n)
          .X = Math.Cos(m)
          .Y = Math.Sin(m)
        End With
      Next
      AddCurve(P, polygonVertexCount, True, CornerStyle, 1, 0, ComplexConstants.ComplexZero, q, index, -1)
    End Sub

    ''' <summary>
    ''' Exposes one trap to the properties editor as a leaf with no children, labelled with the
    ''' trap's long name.
    ''' </summary>
    Friend Class IsogonalPolygonOrbitTrapEditorNode
      Implements IPropertiesEditorNode

      Private m_Trap As IsogonalPolygonOrbitTrap
      Public Sub New(ByVal trap As IsogonalPolygonOrbitTrap)
        m_Trap = trap
      End Sub

      Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
        Return Nothing
      End Function

      Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
        Return New IsogonalPolygonOrbitTrapEditor(Label, m_Trap)
      End Function

      Private Function Label() As String Implements IPropertiesEditorNode.Label
        Return m_Trap.LongTrapName
      End Function

      Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
        Return False
      End Function

      Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
        Return "proppage\otmiso.htm"
      End Function

      Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
        ' The editor's control is disposed when the editor is released.
        editor.Control.Dispose()
      End Sub

    End Class

  End Class

End Namespace
