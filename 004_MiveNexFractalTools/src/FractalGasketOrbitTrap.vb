' Builds an orbit trap of nested regular polygons, the gasket pattern controlled by Order (sides),
' Depth (levels) and Fill (an extra centre polygon). Solidify derives a scale rate from Order,
' puts the first polygon on the unit circle, and GeneratePolygons recursively replaces each
' polygon with smaller copies at its corners, adding curves only at the deepest level. Load and
' Save keep the three values as attributes of one XML element with the base curve attributes.
' Copy, Clone and Equals extend the base class with these fields, and Editor hands out a node that
' creates the property page.
Imports MiveNex.Geometry
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools
Public Class FractalGasketOrbitTrap
    Inherits CurveOrbitTrap

#Region " Default values "
    Private Const Default_Order As Integer = 6
    Private Const Default_Depth As Integer = 3
    Private Const Default_Fill As Boolean = False
#End Region

#Region " Properties "
    Public Order As Integer = Default_Order
    Public Depth As Integer = Default_Depth
    Public Fill As Boolean = Default_Fill
#End Region

    Public Const ElementName As String = "FractalGasketOrbitTrap"
    Public Sub New()
        MyBase.New("Fractal Gasket")
    End Sub

    Public Overrides ReadOnly Property XMLElementName() As String
        Get
            Return ElementName
        End Get
    End Property

    ''' <summary>
    ''' Throws if the reader is not on this element; missing attributes fall back to the defaults.
    ''' </summary>
    Public Overrides Sub Load(ByVal xtr As Utilities.XMLTools.XmlTextReaderEx)
        If (xtr.IsElement(ElementName)) Then

            LoadCurveAttributes(xtr)

            Order = xtr.LoadAttribute("Order", Default_Order)
            Depth = xtr.LoadAttribute("Depth", Default_Depth)
            Fill = xtr.LoadAttribute("Fill", Default_Fill)

        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    Public Overrides Sub Save(ByVal xtw As Utilities.XMLTools.XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)

        SaveCurveAttributes(xtw)

        xtw.SaveAttribute("Order", Order, Default_Order)
        xtw.SaveAttribute("Depth", Depth, Default_Depth)
        xtw.SaveAttribute("Fill", Fill, Default_Fill)

        xtw.WriteEndElement()
    End Sub

    Public Overrides Function ToString() As String
        Return LongTrapName
    End Function

    Public Overloads Sub Copy(ByVal source As FractalGasketOrbitTrap)
        MyBase.Copy(source)

        Order = source.Order
        Depth = source.Depth
        Fill = source.Fill
    End Sub

    ''' <summary>
    ''' True only for another gasket trap whose base state and all three fields match.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
        If (TypeOf target Is FractalGasketOrbitTrap) Then
            Dim t As FractalGasketOrbitTrap = CType(target, FractalGasketOrbitTrap)
            If (Not MyBase.Equals(t)) OrElse _
                (Me.Order <> t.Order) OrElse _
                (Me.Depth <> t.Depth) OrElse _
                (Me.Fill <> t.Fill) Then
                Return False
            End If

            Return True
        End If
        Return False
    End Function

    Public Overrides Function Clone() As CurveOrbitTrap
        Dim n As New FractalGasketOrbitTrap
        n.Copy(Me)
        Return n
    End Function

    Public Overrides Function Editor(ByVal f As Fractal) As Utilities.IPropertiesEditorNode
        Return New FractalGasketOrbitTrapEditorNode(Me)
    End Function

    ''' <summary>
    ''' Both are set by Solidify before recursion and read by GeneratePolygons.
    ''' </summary>
    Private m_Rate As Double
    Private m_IsOrderEven As Boolean
    Public Overrides Sub Solidify(ByVal f As Fractal)

        Dim ptBases() As PointR = BasePoints()
        Dim ptCenter As PointR

        ' Order 3 gives 0.5 and Order 4 gives 1/3; otherwise rate = 1/(2(1+Σcos(2π(i+1)/Order)))
        ' over i < floor(Order/4), e.g. Order 6: cos(π/3)=0.5, so 1/3; Order 5: cos(72°)≈0.309, so
        ' ≈0.382.
        Select Case (Order)
            Case 3
                m_Rate = 0.5

            Case 4
                m_Rate = 1 / 3

            Case Else
                Dim n As Integer = CInt(Math.Floor(Order / 4))
                Dim i As Integer
                Dim total As Double = 0
                For i = 0 To n - 1
                    total += Math.Cos(((i + 1) * 2 * Math.PI) / Order)
                Next
                m_Rate = 1 / (2 * (1 + total))
        End Select
        m_IsOrderEven = ((Order Mod 2) = 0)

        ' ptCenter is never assigned, so it stays the default structure value at the origin, the
        ' centre of the base points; Depth 1 adds just the base polygon.
        Me.Initialize()
        GeneratePolygons(ptCenter, ptBases, Depth - 1, 0)
    End Sub
    ''' <summary>
    ''' At depth 0 the polygon is added as a closed curve with round corners, tagged with index.
    ''' Otherwise each vertex j gets a copy with all other vertices and the centre scaled toward it
    ''' by the rate, tagged (index+j) mod Order. Order 6, Depth 3 yields 36 polygons, or 49 with
    ''' Fill.
    ''' </summary>
    Private Sub GeneratePolygons(ByVal center As PointR, ByVal base() As PointR, ByVal depth As Integer, ByVal index As Integer)
        If (depth = 0) Then
            AddCurve(base, Order, True, CurveTrap.CornerStyles.Round, 1.0, 0.0, ComplexConstants.ComplexZero, 0, index, -1)
        Else
            Dim j As Integer
            Dim i As Integer
            Dim bases(Order - 1) As PointR

            For j = 0 To Order - 1
                For i = 0 To Order - 1
                    bases(i) = base(i)
                    If (i <> j) Then
                        bases(i).ScaleAbout(base(j), m_Rate)
                    End If
                Next
                Dim ptNext As PointR = center
                ptNext.ScaleAbout(base(j), m_Rate)
                GeneratePolygons(ptNext, bases, depth - 1, (index + j) Mod Order)
            Next

            ' The centre copy takes the vertices in reverse order, shrinks them toward the centre,
            ' and for odd orders turns them half a turn; its tag Order differs from every corner
            ' tag 0 to Order-1.
            If (Fill) Then
                For i = 0 To Order - 1
                    bases(i) = base(Order - 1 - i)
                    bases(i).ScaleAbout(center, m_Rate)
                    If (Not m_IsOrderEven) Then
                        bases(i).RotateAbout(center, Math.PI)
                    End If
                Next
                GeneratePolygons(center, bases, depth - 1, Order)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places Order vertices on the unit circle counterclockwise from (1,0); Order 4 gives (1,0),
    ''' (0,1), (-1,0), (0,-1).
    ''' </summary>
    Private Function BasePoints() As PointR()
        Dim da As Double = (2 * Math.PI) / Order
        Dim i As Integer
        Dim ptBases(Order - 1) As PointR
        For i = 0 To Order - 1
            With ptBases(i)
                Dim angle As Double = da * i
                .X = Math.Cos(angle)
                .Y = Math.Sin(angle)
            End With
        Next
        Return ptBases
    End Function

    ''' <summary>
    ''' Has no children; CreateEditor labels the editor with the trap's long name, and ReleaseEditor
    ''' disposes its control.
    ''' </summary>
    Friend Class FractalGasketOrbitTrapEditorNode
        Implements Utilities.IPropertiesEditorNode

        Private m_Trap As FractalGasketOrbitTrap
        Public Sub New(ByVal trap As FractalGasketOrbitTrap)
            m_Trap = trap
        End Sub

        Private Function IPropertiesEditorNode_Children() As Utilities.IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
            Return Nothing
        End Function

        Private Function IPropertiesEditorNode_CreateEditor(ByVal container As Utilities.IPropertiesEditorContainer) As Utilities.IPropertiesEditor Implements Utilities.IPropertiesEditorNode.CreateEditor
            Return New FractalGasketOrbitTrapEditor(Me.IPropertiesEditorNode_Label(), m_Trap)
        End Function

        Private Function IPropertiesEditorNode_Label() As String Implements Utilities.IPropertiesEditorNode.Label
            Return m_Trap.LongTrapName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements Utilities.IPropertiesEditorNode.IsInstructionsEditor
            Return (False)
        End Function

        Public Function HelpPath() As String Implements Utilities.IPropertiesEditorNode.HelpPath
            Return "proppage\otmgas.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements Utilities.IPropertiesEditorNode.ReleaseEditor
            editor.Control.Dispose()
        End Sub
    End Class
End Class
End Namespace
