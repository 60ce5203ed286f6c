' Builds an orbit trap whose curves form a Sierpinski triangle. Solidify makes an equilateral
' triangle on the unit circle, adds it as the first curve, and then recursively adds one midpoint
' triangle per sub-triangle for Depth - 1 further levels. Depth is the only state this class adds
' to CurveOrbitTrap, so Load, Save, Copy, Equals and Clone handle it on top of the curve
' attributes. A nested editor node supplies the property editor.
Imports MiveNex.Geometry
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools
Public Class SierpinskiTriangleOrbitTrap
    Inherits CurveOrbitTrap

    Private Const Default_Depth As Int16 = 3
    Public Depth As Int16 = Default_Depth
    Public Shadows Const ElementName As String = "SierpinskiTriangleOrbitTrap"


    Public Overrides ReadOnly Property XMLElementName() As String
        Get
            Return ElementName
        End Get
    End Property

    Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            LoadCurveAttributes(xtr)
            ' A missing Depth attribute falls back to 3.
            Depth = xtr.LoadAttribute("Depth", Default_Depth)
        Else
            ' Any element other than this trap's is rejected.
            Throw New System.Exception("bad file format")
        End If
    End Sub
    Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        SaveCurveAttributes(xtw)
        xtw.SaveAttribute("Depth", Depth, Default_Depth)
        xtw.WriteEndElement()
    End Sub

    Public Sub New()
        MyBase.New("Sierpinski Triangle")
    End Sub

    Public Overrides Function ToString() As String
        Return LongTrapName
    End Function

    ''' <summary>
    ''' This is Shadows, not Overrides, so a call made through a CurveOrbitTrap reference runs only
    ''' the base Copy. Clone calls it on the concrete type, so Depth is copied.
    ''' </summary>
    Public Shadows Sub Copy(ByVal source As SierpinskiTriangleOrbitTrap)
        MyBase.Copy(source)
        Depth = source.Depth
    End Sub

    Public Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
        If TypeOf target Is SierpinskiTriangleOrbitTrap Then
            With CType(target, SierpinskiTriangleOrbitTrap)
                ' Curve-level equality is checked first, then Depth, and any target that is not a
                ' Sierpinski trap is unequal.
                If Not Equals(CType(target, CurveOrbitTrap)) OrElse
                   Depth <> .Depth Then
                    Return False
                End If
            End With
        Else
            Return False
        End If
        Return True
    End Function
    Public Overrides Function Clone() As CurveOrbitTrap
        Dim c As New SierpinskiTriangleOrbitTrap
        c.Copy(Me)
        Return c
    End Function

    Public Overrides Function Editor(ByVal f As Fractal) As Utilities.IPropertiesEditorNode
        Return New SierpinskiTriangleOrbitTrapEditorNode(Me)
    End Function

    Public Overrides Sub Solidify(ByVal f As Fractal)
        Dim base As PointR() = BaseTriangle()
        Initialize()
        ' The base triangle gets 0 in the argument where midpoint triangles get Depth - level.
        AddCurve(base, 3, True, CornerStyles.Round, 1, 0, ComplexConstants.ComplexZero, 0, 0, -1)
        ' With Depth 3, the levels run 2, 1, 0, which adds 1 + 3 + 9 = 13 midpoint triangles
        ' tagged 1, 2, 3, for 14 curves in all. With Depth 0 or less, only the base triangle is
        ' added.
        GenerateTriangles(base, Depth - 1)
    End Sub

    ''' <summary>
    ''' Each call adds the triangle joining the edge midpoints of base. It then recurses into the
    ''' three corner triangles, each made by swapping one midpoint for the base vertex opposite it.
    ''' </summary>
    Private Sub GenerateTriangles(ByVal base As PointR(), ByVal level As Int16)

        Dim vertices(0 To 2) As PointR
        If level >= 0 Then
            vertices(0) = PointR.MidPoint(base(0), base(1))
            vertices(1) = PointR.MidPoint(base(1), base(2))
            vertices(2) = PointR.MidPoint(base(2), base(0))

            AddCurve(vertices, 3, True, CornerStyles.Round, 1, 0, ComplexConstants.ComplexZero, 0, Depth - level, -1)

            ' The same vertices array serves all three corner calls, so each swapped midpoint is
            ' restored before the next corner is built.
            Dim save As PointR = vertices(0)
            vertices(0) = base(2)
            GenerateTriangles(vertices, level - 1)
            vertices(0) = save

            save = vertices(1)
            vertices(1) = base(0)
            GenerateTriangles(vertices, level - 1)
            vertices(1) = save

            save = vertices(2)
            vertices(2) = base(1)
            GenerateTriangles(vertices, level - 1)
            vertices(2) = save
        End If

    End Sub

    Private Function BaseTriangle() As PointR()
        Dim v(0 To 2) As PointR

        Dim i As Integer
        For i = 0 To 2
            ' The angles are 0, 120 and 240 degrees, giving the vertices (1, 0), (-0.5, 0.866) and
            ' (-0.5, -0.866).
            Dim a As Double = Math.PI * 2 / 3 * i
            v(i).X = Math.Cos(a)
            v(i).Y = Math.Sin(a)

        Next

        Return v

    End Function

    ''' <summary>
    ''' Exposes a trap to the properties tree as a single leaf node whose editor edits that trap.
    ''' </summary>
    Friend Class SierpinskiTriangleOrbitTrapEditorNode
        Implements Utilities.IPropertiesEditorNode

        Public Sub New(ByVal trap As SierpinskiTriangleOrbitTrap)
            m_Trap = trap
        End Sub

        Private Function Label() As String Implements Utilities.IPropertiesEditorNode.Label
            Return m_Trap.LongTrapName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements Utilities.IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function
        Public Function HelpPath() As String Implements Utilities.IPropertiesEditorNode.HelpPath
            Return "proppage\otmst.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements Utilities.IPropertiesEditorNode.ReleaseEditor
            ' The node disposes the editor's control when the editor is released.
            editor.Control.Dispose()
        End Sub

        Private m_Trap As SierpinskiTriangleOrbitTrap

        Private Function Children() As Utilities.IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
            ' Nothing means this node has no child nodes.
            Return Nothing
        End Function

        Private Function CreateEditor(ByVal container As Utilities.IPropertiesEditorContainer) As Utilities.IPropertiesEditor Implements Utilities.IPropertiesEditorNode.CreateEditor
            ' The trap's long name becomes the editor's label.
            Dim ed As SierpinskiTriangleOrbitTrapEditor = New SierpinskiTriangleOrbitTrapEditor(Label, m_Trap)

            Return ed
        End Function


    End Class

End Class
End Namespace
