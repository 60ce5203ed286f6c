' Builds an orbit trap from star polygons: VertexCount points spaced evenly on the unit circle are
' joined by stepping VertexStep(i) vertices at a time, and each closed cycle is passed to the base
' class as a closed curve. Solidify chooses the generator: one polygon set per step value, or, for
' a single step with PointCount other than 1, edges subdivided into PointCount points and joined
' every PointStep points. Load and Save read and write the settings as attributes of one XML
' element, each paired with its default. Copy, Clone and Equals carry the same fields, and a
' nested node hands the trap to its property editor.
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports System.Xml


Namespace MiveNex.FractalTools
Public Class StarPolygonOrbitTrap : Inherits CurveOrbitTrap

    'Private member constants
    Private Const Default_VertexCount As Integer = 11
    ''' <summary>
    ''' Text form of the default step list as it appears in XML; when nothing parses,
    ''' LoadVertexSteps falls back to the array, not to this string.
    ''' </summary>
    Private Const Default_VertexStepsAttr As String = "2,5"
    ''' <summary>
    ''' Number of entries in Default_VertexStep.
    ''' </summary>
    Private Const Default_VertexSteps As Integer = 2
    Private Shared Default_VertexStep() As Integer = {2, 5}
    Private Const Default_PointCount As Integer = 1
    Private Const Default_PointStep As Integer = 1
    Private Const Default_CornerStyle As CurveTrap.CornerStyles = CurveTrap.CornerStyles.Round

    'Public member variables
    Public VertexCount As Integer
    ''' <summary>
    ''' Number of valid entries at the front of VertexStep. The array can be longer, because
    ''' LoadVertexSteps sizes it by VertexCount.
    ''' </summary>
    Public VertexSteps As Integer
    ''' <summary>
    ''' Step sizes; when VertexSteps &gt; 1, each one produces its own set of polygons.
    ''' </summary>
    Public VertexStep() As Integer
    ''' <summary>
    ''' Points placed along each polygon edge in the subdividing mode; a value of 1 keeps only the
    ''' vertices.
    ''' </summary>
    Public PointCount As Integer
    ''' <summary>
    ''' Stride through the subdivided points when they are joined into polygons.
    ''' </summary>
    Public PointStep As Integer
    Public CornerStyle As CurveTrap.CornerStyles

    Public Const ElementName As String = "StarPolygonOrbitTrap"

    ''' <summary>
    ''' Starts as an 11-point star with steps 2 and 5 and round corners.
    ''' </summary>
    Public Sub New()
        MyBase.New("Star Polygon")
        VertexCount = Default_VertexCount
        VertexSteps = Default_VertexSteps
        VertexStep = Default_VertexStep
        PointCount = Default_PointCount
        PointStep = Default_PointStep
        CornerStyle = Default_CornerStyle
    End Sub

    Public Overrides ReadOnly Property XMLElementName() As String
        Get
            Return ElementName
        End Get
    End Property

    'Code for loading from XML file
    Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
        ' VertexCount must be read before LoadVertexSteps, which limits and sizes the step list by
        ' it.
        If xtr.IsElement(ElementName) Then
            LoadCurveAttributes(xtr)
            VertexCount = xtr.LoadAttribute("VertexCount", Default_VertexCount)
            LoadVertexSteps(xtr.LoadAttribute("VertexSteps", Default_VertexStepsAttr))
            PointCount = xtr.LoadAttribute("PointCount", Default_PointCount)
            PointStep = xtr.LoadAttribute("PointStep", Default_PointStep)
            CornerStyle = CType(xtr.LoadAttribute("CornerStyle", GetType(CurveTrap.CornerStyles), Default_CornerStyle), CurveTrap.CornerStyles)
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    'Code for saving to XML file
    Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
        ' Writes the same attribute names that Load reads, each with its default.
        xtw.WriteStartElement(ElementName)
        SaveCurveAttributes(xtw)
        xtw.SaveAttribute("VertexCount", VertexCount, Default_VertexCount)
        xtw.SaveAttribute("VertexSteps", VertexStepsToString(), Default_VertexStepsAttr)
        xtw.SaveAttribute("PointCount", PointCount, Default_PointCount)
        xtw.SaveAttribute("PointStep", PointStep, Default_PointStep)
        xtw.SaveAttribute("CornerStyle", CornerStyle.ToString(), Default_CornerStyle.ToString())
        xtw.WriteEndElement()
    End Sub

    Public Overrides Function ToString() As String
        Return LongTrapName
    End Function

    'Code for copying the state of source to this object
    Public Shadows Sub Copy(ByVal source As StarPolygonOrbitTrap)
        ' Clones VertexStep so the two traps do not share one array.
        MyBase.Copy(source)
        VertexCount = source.VertexCount
        VertexSteps = source.VertexSteps
        VertexStep = CType(source.VertexStep.Clone(), Integer())
        PointCount = source.PointCount
        PointStep = source.PointStep
        CornerStyle = source.CornerStyle
    End Sub

    'Code for determining if this OrbitTrap is equal to target
    Public Overloads Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
        If TypeOf target Is StarPolygonOrbitTrap Then
            Dim spot As StarPolygonOrbitTrap = CType(target, StarPolygonOrbitTrap)
            ' The cast to CurveOrbitTrap selects the base-class overload, so the inherited curve
            ' settings are compared first.
            If Not (Equals(CType(spot, CurveOrbitTrap))) OrElse _
                spot.VertexCount <> VertexCount OrElse _
                spot.VertexSteps <> VertexSteps OrElse _
                spot.PointCount <> PointCount OrElse _
                spot.PointStep <> PointStep OrElse _
                spot.CornerStyle <> CornerStyle Then
                Return False
            End If
            ' Only the first VertexSteps entries are compared, and both traps have the same
            ' VertexSteps by this point. Any longer tail left by LoadVertexSteps is ignored.
            For i As Integer = 0 To VertexSteps - 1
                If spot.VertexStep(i) <> VertexStep(i) Then Return False
            Next i

            Return True
        Else
            Return False
        End If
    End Function

    'Code for creating a copy of this object
    Public Overrides Function Clone() As CurveOrbitTrap
        ' Goes through Copy, so the clone gets its own VertexStep array.
        Dim copy As New StarPolygonOrbitTrap
        copy.Copy(Me)
        Return copy
    End Function

    'Code for creating an editor for this object
    Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
        ' The node wraps this trap directly; f is not consulted.
        Return New StarPolygonOrbitTrapEditorNode(Me)
    End Function

    'Code for initializing the structures used by OrbitTrap to generate the orbit values
    Public Overrides Sub Solidify(ByVal f As Fractal)
        ' A single step with PointCount = 1 gives plain star polygons, and a single step with any
        ' other PointCount goes through the subdividing generator. Several steps give one polygon
        ' set per step, and in that case PointCount and PointStep play no part.
        Initialize()
        If VertexSteps = 1 Then
            If PointCount = 1 Then
                GeneratePolygons(0)
            Else
                GeneratePolygons()
            End If
        Else
            For i As Integer = 0 To VertexSteps - 1
                GeneratePolygons(i)
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Walks the circle points by VertexStep(index) modulo VertexCount. Each return to vertex 0
    ''' closes one polygon, and the next polygon starts one point further on. Example: with
    ''' VertexCount = 6 and step 2, the walk visits 0, 2, 4 and then 1, 3, 5, giving two triangles.
    ''' With VertexCount = 11, step 2 gives a single 11-point polygon.
    ''' </summary>
    Private Sub GeneratePolygons(ByVal index As Integer)
        'Generate the polygons starting at vertex index
        'index will be between 0 and VertexSteps
        Dim points((VertexCount) - 1) As PointR
        Dim shapePoints((VertexCount) - 1) As PointR

        Dim step_ As Integer = VertexStep(index)
        Dim vertexIndex As Integer = 0
        Dim pointIndex As Integer = 0
        Dim count As Integer = 0

        GeneratePoints(points, VertexCount)
        For i As Integer = 0 To VertexCount - 1
            ' vertexIndex is always a multiple of gcd(step, VertexCount) and pointIndex stays
            ' below that gcd, so the sum never passes the end of points.
            shapePoints(count) = points(vertexIndex + pointIndex)
            count += 1
            vertexIndex = (vertexIndex + step_) Mod (VertexCount)
            If vertexIndex = 0 Then 'done with polygon shapePoints 
                ' With several steps, the step number is passed on as the curve index; with a
                ' single step the index is 0.
                If VertexSteps > 1 Then
                    AddPolygon(shapePoints, count, index)
                Else
                    AddPolygon(shapePoints, count, 0)
                End If
                count = 0
                pointIndex += 1
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Uses the same vertex walk with VertexStep(0), but each closed polygon goes to the
    ''' subdividing overload instead of AddPolygon.
    ''' </summary>
    Private Sub GeneratePolygons()
        'Generate the polygons composed of disjoint points
        'Assume one vertex and multiple points per vertex
        Dim points((VertexCount) - 1) As PointR
        Dim shapePoints((VertexCount) - 1) As PointR

        Dim step_ As Integer = VertexStep(0)
        Dim vertexIndex As Integer = 0
        Dim pointIndex As Integer = 0
        Dim count As Integer = 0

        GeneratePoints(points, VertexCount)
        For i As Integer = 0 To VertexCount - 1
            shapePoints(count) = points(vertexIndex + pointIndex)
            count += 1
            vertexIndex = (vertexIndex + step_) Mod (VertexCount)
            If vertexIndex = 0 Then 'done with polygon shapePoints 
                GeneratePolygons(shapePoints, count)
                count = 0
                pointIndex += 1
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Places PointCount evenly spaced points along each edge of the polygon in p0, including the
    ''' closing edge, then joins every PointStep-th of the n points. Example: a triangle with
    ''' PointCount = 2 gives n = 6 points that alternate vertex and midpoint. With PointStep = 2
    ''' this yields triangle 0, 2, 4 and then the midpoint triangle 1, 3, 5.
    ''' </summary>
    Private Sub GeneratePolygons(ByVal p0() As PointR, ByVal count As Integer)
        'Generate polygons by taking every PointStep point
        'p0 contains count points evenly spaced around the unit circle
        Dim n As Integer = count * PointCount
        Dim p1((n) - 1), t((n) - 1) As PointR
        For i As Integer = 0 To count - 1
            Dim k As Integer = i * PointCount
            For j As Integer = 0 To PointCount - 1
                Dim r As Double = j / PointCount
                ' m wraps to 0, so the last vertex interpolates toward the first.
                Dim m As Integer = i + 1
                If m = count Then
                    m = 0
                End If
                Dim n1 As Integer = k + j
                p1(n1).X = p0(i).X + (p0(m).X - p0(i).X) * r
                p1(n1).Y = p0(i).Y + (p0(m).Y - p0(i).Y) * r
            Next j
        Next i

        Dim pointIndex As Integer = 0
        Dim pointCycle As Integer = 0
        Dim shapeIndex As Integer = 0
        For i As Integer = 0 To n - 1
            t(shapeIndex) = p1(pointIndex + pointCycle)
            shapeIndex += 1
            ' Each return to 0 closes a polygon. pointCycle then moves the start to the next
            ' point, and it also serves as the curve index.
            pointIndex = (pointIndex + PointStep) Mod (n)
            If pointIndex = 0 Then 'done with polygon shapeIndex 
                AddPolygon(t, shapeIndex, pointCycle)
                shapeIndex = 0
                pointCycle += 1
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Writes count points on the unit circle at angles 2*pi*i/count, starting at (1, 0) and
    ''' running counter-clockwise; p0 must hold at least count elements.
    ''' </summary>
    Private Sub GeneratePoints(ByVal p0() As PointR, ByVal count As Integer)
        Dim b As Double = 2 * Math.PI / count
        For i As Integer = 0 To count - 1
            Dim a As Double = b * i
            p0(i).X = Math.Cos(a)
            p0(i).Y = Math.Sin(a)
        Next i
    End Sub

    ''' <summary>
    ''' Passes the points to AddCurve as a closed curve with this trap's CornerStyle. numPoints
    ''' gives how many leading entries form the polygon, because callers reuse one VertexCount-sized
    ''' buffer.
    ''' </summary>
    Public Sub AddPolygon(ByVal points() As PointR, ByVal numPoints As Integer, ByVal index As Integer)
        AddCurve(points, numPoints, True, CornerStyle, 1.0, 0.0, ComplexConstants.ComplexZero, 0, index, -1)
    End Sub

    ''' <summary>
    ''' Joins the first VertexSteps entries with a comma and a space, so {2, 5} becomes "2, 5".
    ''' LoadVertexSteps trims each field, so the text reads back to the same steps.
    ''' </summary>
    Private Function VertexStepsToString() As String
        Dim s As String = ""
        For i As Integer = 0 To VertexSteps - 1
            If s.Length <> 0 Then
                s &= ", "
            End If
            s &= VertexStep(i).ToString()
        Next i
        Return s
    End Function

    ''' <summary>
    ''' Parses a comma-separated list, reading at most the first VertexCount fields. Zeros and
    ''' fields that Integer.Parse rejects are skipped, and if nothing remains the defaults {2, 5}
    ''' are restored. Example: with VertexCount = 11, "3, x, 0, 4" gives steps 3 and 4 and
    ''' VertexSteps = 2.
    ''' </summary>
    Private Sub LoadVertexSteps(ByVal text As String)
        Dim step_(VertexCount - 1) As Integer
        Dim count As Integer
        Dim t As String = Trim(text)
        Dim subText() As String = Split(t, ",")
        count = 0
        For i As Integer = 0 To VertexCount - 1
            If i >= subText.Length Then
                Exit For
            End If
            Try
                Dim value As Integer = Integer.Parse(Trim(subText(i)))
                If value <> 0 Then
                    step_(count) = value
                    count += 1
                End If
            Catch ex As Exception
                'Just eat the exception
            End Try
        Next i

        If count < 1 Then
            VertexSteps = Default_VertexSteps
            VertexStep = Default_VertexStep
        Else
            VertexSteps = count
            VertexStep = step_
        End If
    End Sub

    ''' <summary>
    ''' Leaf editor node: it has no children, opens a StarPolygonOrbitTrapEditor on this same trap
    ''' object, and is labelled with the trap's long name.
    ''' </summary>
    Friend Class StarPolygonOrbitTrapEditorNode : Implements IPropertiesEditorNode

        Private m_Trap As StarPolygonOrbitTrap

        Public Sub New(ByVal trap As StarPolygonOrbitTrap)
            m_Trap = trap
        End Sub

        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Return Nothing
        End Function

        Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            Return New StarPolygonOrbitTrapEditor(Label(), m_Trap)
        End Function

        Private Function Label() As String Implements IPropertiesEditorNode.Label
            Return m_Trap.LongTrapName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\otmsp.htm"
        End Function

        ''' <summary>
        ''' Releasing the editor disposes its control.
        ''' </summary>
        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            editor.Control().Dispose()
        End Sub

    End Class

End Class
End Namespace
