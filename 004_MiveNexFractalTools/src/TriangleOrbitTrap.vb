' Defines an orbit trap whose curve is a triangle given by three complex vertex expressions and a
' corner style. Load and Save read and write one XML element, using the same attribute names and
' defaults, so a saved trap reloads to the same values. Copy, Clone and Equals cover the base
' curve settings plus the vertices and corner style. Solidify turns the vertices into a
' three-point curve for the base class. The nested node class connects the trap to the
' properties-editor tree.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Geometry
Namespace MiveNex.FractalTools
Public Class TriangleOrbitTrap
    Inherits CurveOrbitTrap

#Region " class constants "
    Private Const Default_VertexA As String = "1"
    ''' <summary>
    ''' By default the three vertices are 1 and -0.5 ± (√3/2)i. All three lie on the unit circle,
    ''' 120° apart, so together they form an equilateral triangle centred on the origin.
    ''' </summary>
    Private Const Default_VertexB As String = "-0.5+Sqrt(3)/2*1i"
    Private Const Default_VertexC As String = "-0.5-Sqrt(3)/2*1i"

    Private Const Default_CornerStyle As CurveTrap.CornerStyles = CurveTrap.CornerStyles.Round
#End Region

    Public VertexA As New ComplexValue("1")
    Public VertexB As New ComplexValue(Default_VertexB)
    Public VertexC As New ComplexValue(Default_VertexC)

    Public CornerStyle As CornerStyles = Default_CornerStyle

    Public Sub New()
        MyBase.New("Triangle")
    End Sub

    Public Overrides ReadOnly Property XMLElementName() As String
        Get
            Return ElementName
        End Get
    End Property
    Public Const ElementName As String = "TriangleOrbitTrap"

    Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
        ' Any element name other than TriangleOrbitTrap throws. When an attribute is missing, its
        ' constant default is used, so an element holding only the base curve attributes loads as
        ' the default triangle.
        If xtr.IsElement(ElementName) Then
            LoadCurveAttributes(xtr)

            VertexA.Reset(xtr.LoadAttribute("VertexA", Default_VertexA))
            VertexB.Reset(xtr.LoadAttribute("VertexB", Default_VertexB))
            VertexC.Reset(xtr.LoadAttribute("VertexC", Default_VertexC))

            CornerStyle = xtr.LoadAttribute("CornerStyle", GetType(CornerStyles), Default_CornerStyle)
        Else
            Throw New Exception("bad file format")
        End If
    End Sub
    Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        SaveCurveAttributes(xtw)

        xtw.SaveAttribute("VertexA", VertexA.Expr, Default_VertexA)
        xtw.SaveAttribute("VertexB", VertexB.Expr, Default_VertexB)
        xtw.SaveAttribute("VertexC", VertexC.Expr, Default_VertexC)

        xtw.SaveAttribute("CornerStyle", CornerStyle.ToString, Default_CornerStyle.ToString)

        xtw.WriteEndElement()
    End Sub

    Public Overrides Function ToString() As String
        Return LongTrapName
    End Function

    Public Sub Copy(ByVal source As TriangleOrbitTrap)
        MyBase.Copy(source)

        VertexA.Copy(source.VertexA)
        VertexB.Copy(source.VertexB)
        VertexC.Copy(source.VertexC)

        CornerStyle = source.CornerStyle
    End Sub

    ''' <summary>
    ''' Returns False for any trap that is not a TriangleOrbitTrap. Otherwise it requires the
    ''' base-class fields, all three vertices and the corner style to match.
    ''' </summary>
    Public Overrides Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean
        If TypeOf target Is TriangleOrbitTrap Then
            Dim triangle As TriangleOrbitTrap = CType(target, TriangleOrbitTrap)

            If Not MyBase.Equals(triangle) Then Return False

            If Not VertexA.Equals(triangle.VertexA) OrElse _
                Not VertexB.Equals(triangle.VertexB) OrElse _
                Not VertexC.Equals(triangle.VertexC) OrElse _
                CornerStyle <> triangle.CornerStyle Then
                Return False
            End If

            Return True
        End If

        Return False
    End Function

    Public Overrides Function Clone() As CurveOrbitTrap
        Dim trap As New TriangleOrbitTrap
        trap.Copy(Me)
        Return trap
    End Function

    Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
        Return New TriangleOrbitTrapEditorNode(Me)
    End Function
    ''' <summary>
    ''' The vertex data is read here, after any expression evaluation the vertices hold. Initialize
    ''' runs before AddCurve, so each call builds the curve from these three points again.
    ''' </summary>
    Public Overrides Sub Solidify(ByVal f As Fractal)
        Dim pointArray(2) As PointR

        With VertexA.Data
            ' The real part becomes X and the imaginary part becomes Y. For example, the default
            ' vertex B gives X = -0.5 and Y ≈ 0.866.
            pointArray(0).X = .R
            pointArray(0).Y = .I
        End With
        With VertexB.Data
            pointArray(1).X = .R
            pointArray(1).Y = .I
        End With
        With VertexC.Data
            pointArray(2).X = .R
            pointArray(2).Y = .I
        End With

        Initialize()
        AddCurve(pointArray, 3, True, CornerStyle, 1, 0, ComplexZero, 0, 0, -1)
    End Sub

#Region " editor class "
    ''' <summary>
    ''' This node is a leaf because Children returns Nothing. Each call to CreateEditor builds a new
    ''' editor, labelled with the trap's long name. ReleaseEditor disposes that editor's control, so
    ''' the container must release the editors it creates.
    ''' </summary>
    Friend Class TriangleOrbitTrapEditorNode
        Implements IPropertiesEditorNode

        Private m_Trap As TriangleOrbitTrap

        Public Sub New(ByVal trap As TriangleOrbitTrap)
            m_Trap = trap
        End Sub

        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Return Nothing
        End Function
        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            Return New TriangleOrbitTrapEditor(Label, m_Trap)
        End Function
        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return m_Trap.LongTrapName
        End Function
        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function
        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\otmtri.htm"
        End Function
        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            editor.Control.Dispose()
        End Sub
    End Class
#End Region

End Class
End Namespace
