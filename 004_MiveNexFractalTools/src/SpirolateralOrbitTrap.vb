' Builds an orbit trap whose shape is a spirolateral, a closed path made by repeating a fixed
' sequence of steps, each turning by the same angle left or right. Load and Save move the turn
' angle, step count, per-step sizes, reverse flags and corner style through XML attributes, and
' Steps must be set before the step-size and reverse strings are parsed. Solidify is the path from
' these settings to geometry: it traces the path, finds a bounding circle, normalizes the points
' and stores them as one curve. A nested editor node connects the trap to the properties editor.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools

    '****************************************************************************************
    Public Class SpirolateralOrbitTrap
        Inherits CurveOrbitTrap

        '============================================
#Region "Constants"
        ''' <summary>
        ''' Turn angle in degrees; ComputePoints converts it to radians.
        ''' </summary>
        Const Default_TurnAngle As Single = 45
        Const Default_Steps As Integer = 2
        ''' <summary>
        ''' Shared default arrays; each instance gets its own clone so that editing one trap never
        ''' changes the defaults. The sizes follow the same "step i has size i+1" rule the string
        ''' parsers use.
        ''' </summary>
        Private Shared Default_StepSize() As Single = {1, 2}
        Private Shared Default_Reverse() As Boolean = {False, False}

        ''' <summary>
        ''' XML default text for StepSize and Reverse, passed to the reader and writer alongside
        ''' each value.
        ''' </summary>
        Const Default_StepSizeAttr As String = "1,2"
        Const Default_ReverseAttr As String = ""

        Const Default_CornerStyle As CurveTrap.CornerStyles = CurveTrap.CornerStyles.Round

#End Region

        '============================================
#Region "Data"
        Public Const ElementName As String = "SpirolateralOrbitTrap"

        Public TurnAngle As Single = Default_TurnAngle
        Public Steps As Integer = Default_Steps
        Public StepSize() As Single = CType(Default_StepSize.Clone(), Single())
        Public Reverse() As Boolean = CType(Default_Reverse.Clone(), Boolean())
        Public CornerStyle As CurveTrap.CornerStyles = Default_CornerStyle

#End Region

        '============================================
#Region "Constructor"
        Public Sub New()
            MyBase.New("Spirolateral")
        End Sub
#End Region

        '============================================
#Region "Save/Load/equals"

        Public Overrides ReadOnly Property XMLElementName() As String
            Get
                Return ElementName
            End Get
        End Property

        ''' <summary>
        ''' Rejects any element but this trap's own. Steps is read before StepSize and Reverse
        ''' because both parsers size their arrays from Steps.
        ''' </summary>
        Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
            If xtr.IsElement(ElementName) Then
                LoadCurveAttributes(xtr)
                TurnAngle = xtr.LoadAttribute("TurnAngle", Default_TurnAngle)
                Steps = xtr.LoadAttribute("Steps", Default_Steps)
                ' The upper bound keeps Steps * 100, the array bound in ComputePoints, from
                ' overflowing; out-of-range counts fall back to the default of 2.
                If Steps < 1 OrElse Steps > (Integer.MaxValue - 1) \ 100 Then
                    Steps = Default_Steps
                End If
                StepSize = SizeStringToArray(xtr.LoadAttribute("StepSize", Default_StepSizeAttr))
                Reverse = ReverseStringToArray(xtr.LoadAttribute("Reverse", Default_ReverseAttr))
                CornerStyle = CType(xtr.LoadAttribute("CornerStyle", GetType(CurveTrap.CornerStyles), Default_CornerStyle), CurveTrap.CornerStyles)
            Else
                Throw New Exception("bad file format")
            End If
        End Sub

        ''' <summary>
        ''' Writes the same attribute names and defaults that Load reads, so a saved trap reloads
        ''' with equal settings.
        ''' </summary>
        Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
            xtw.WriteStartElement(ElementName)
            SaveCurveAttributes(xtw)
            xtw.SaveAttribute("TurnAngle", TurnAngle, Default_TurnAngle)
            xtw.SaveAttribute("Steps", Steps, Default_Steps)
            xtw.SaveAttribute("StepSize", SizeArrayToString(), Default_StepSizeAttr)
            xtw.SaveAttribute("Reverse", ReverseArrayToString(), Default_ReverseAttr)
            xtw.SaveAttribute("CornerStyle", CornerStyle.ToString(), Default_CornerStyle.ToString())
            xtw.WriteEndElement()
        End Sub

        Public Overrides Function ToString() As String
            Return Me.LongTrapName
        End Function

        ''' <summary>
        ''' Arrays are cloned so the copy and the source do not share step data.
        ''' </summary>
        Public Overloads Sub Copy(ByVal source As SpirolateralOrbitTrap)
            MyBase.Copy(source)
            TurnAngle = source.TurnAngle
            Steps = source.Steps
            StepSize = CType(source.StepSize.Clone(), Single())
            Reverse = CType(source.Reverse.Clone(), Boolean())
            CornerStyle = source.CornerStyle
        End Sub

        Public Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
            If TypeOf target Is SpirolateralOrbitTrap Then
                Dim s As SpirolateralOrbitTrap = CType(target, SpirolateralOrbitTrap)
                Dim b As Boolean = ( _
                    MyBase.Equals(s) AndAlso _
                    TurnAngle = s.TurnAngle AndAlso _
                    Steps = s.Steps AndAlso _
                    CornerStyle = s.CornerStyle _
                )
                If Not b Then Return False
                ' Steps was already found equal, so both traps' arrays are indexed over the same
                ' range; entries past Steps are ignored.
                For i As Integer = 0 To Steps - 1
                    If Reverse(i) <> s.Reverse(i) OrElse _
                        StepSize(i) <> s.StepSize(i) Then Return False
                Next
                Return True
            End If
            Return False
        End Function

        Public Overrides Function Clone() As CurveOrbitTrap
            Dim copy As New SpirolateralOrbitTrap
            copy.Copy(Me)
            Return copy
        End Function

#End Region

        '=============================================================
#Region "Editors"

        Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
            Return New SpirolateralOrbitTrapEditorNode(Me)
        End Function

        ''' <summary>
        ''' Editor tree node for this trap: a leaf whose label is the trap's long name.
        ''' </summary>
        Friend Class SpirolateralOrbitTrapEditorNode
            Implements IPropertiesEditorNode
            Private m_Trap As SpirolateralOrbitTrap

            Public Sub New(ByVal trap As SpirolateralOrbitTrap)
                MyBase.New()
                m_Trap = trap
            End Sub

            Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
                Return Nothing
            End Function

            Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
                Return New SpirolateralOrbitTrapEditor(Label, m_Trap)
            End Function

            Private Function Label() As String Implements IPropertiesEditorNode.Label
                Return m_Trap.LongTrapName
            End Function

            Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
                Return False
            End Function

            Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
                Return "proppage\otmspi.htm"
            End Function

            ''' <summary>
            ''' Disposes the control of the editor created by CreateEditor.
            ''' </summary>
            Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
                editor.Control.Dispose()
            End Sub

        End Class


#End Region ' Editors

        '===========================================================================

#Region "Solidify"

        '=========================================================================
        Public Overrides Sub Solidify(ByVal f As Fractal)
            ' Solidify the trap. Current curve's points are centered and sized
            ' so that width = height = 1
            Dim pts() As PointR = ComputePoints()
            ' Find smallest bounding circle.
            Dim c As Circle = ComputeBoundingCircle(pts)
            ' The circle defines a square that we use to scale the shape.
            ' We center it and scale it so that width = height = 1.
            Dim center As PointR = c.Center
            ' Moving the circle center to the origin and scaling by 1 / radius maps the bounding
            ' radius to 1.
            Dim ratio As Double = 1 / c.Radius
            For i As Integer = 0 To pts.Length - 1
                With pts(i)
                    .Subtract(center)
                    .Scale(ratio)
                End With
            Next
            ' Save shape to trap
            Initialize()
            ' After Initialize, the normalized points are stored as a single curve using the
            ' selected CornerStyle.
            Me.AddCurve(pts, pts.Length, True, CornerStyle, 1.0, 0, ComplexConstants.ComplexZero, 0, 0, -1)
        End Sub

        ''' <summary>
        ''' p(0) is the start and each repetition adds Steps points, so p(k * Steps) starts
        ''' repetition k. With at least three repetitions, the circle through the starts of the
        ''' first three gives a center of symmetry. A zero radius, or fewer repetitions, falls back
        ''' to the axis-aligned bounding box.
        ''' </summary>
        Private Function ComputeBoundingCircle(ByVal p() As PointR) As Circle
            Dim nPts As Integer = p.Length - 1
            If nPts Mod Steps = 0 Then
                Dim nReps As Integer = nPts \ Steps
                If nReps >= 3 Then
                    Dim c As New Circle(p(0), p(Steps), p(2 * Steps))
                    '// if curve is a true spiro, all spokes are the same
                    '// length. If not, use a bounding circle instead.
                    If c.Radius <> 0 Then
                        Dim rmax As Double = 0
                        Dim r As Double
                        ' Only the points of the first repetition are measured; the radius becomes
                        ' the farthest of them from the center.
                        For i As Integer = 0 To (Steps - 1)
                            r = p(i).DistanceTo(c.Center)
                            If r > rmax Then rmax = r
                        Next
                        c.Radius = rmax
                        Return c
                    End If
                End If
            End If
            ' The fallback circle sits at the box center with half the larger side as its radius.
            Dim r0 As New RectangleR()
            Dim j As Integer
            For j = 0 To (p.Length - 1)
                r0.EnclosePoint(p(j))
            Next j
            Return New Circle(r0.Center, Math.Max(r0.XSize, r0.YSize) / 2)
        End Function

        ''' <summary>
        ''' Traces the path from the origin, one full step sequence per pass, for at most 100
        ''' passes. It stops after the first pass that ends back at the start. Example: TurnAngle
        ''' 45, Steps 2, sizes {1, 2}, no reversals. Each step turns 135 degrees, so each pass adds
        ''' 270 degrees and the fourth pass closes the path, giving 9 points.
        ''' </summary>
        Private Function ComputePoints() As PointR()
            Dim i As Integer
            Dim j As Integer

            Dim curPoint As New PointR()
            ' a2 is the exterior turn, pi minus the turn angle; 45 degrees gives 135 degrees. inc
            ' holds the accumulated heading.
            Dim a2 As Double = Math.PI - ((TurnAngle * Math.PI) / 180.0F)
            Dim inc As Double = Math.PI
            ' Bound Steps * 100 holds the start point plus up to 100 passes of Steps points each.
            Dim retArray(Steps * 100) As PointR
            Dim idx As Integer = 0
            retArray(idx) = curPoint
            idx = idx + 1

            For i = 0 To 99
                For j = 0 To Steps - 1
                    If (Reverse(j)) Then
                        inc = inc - a2
                    Else
                        inc = inc + a2
                    End If

                    Dim prevPoint As PointR = curPoint
                    ' A step of StepSize(j) along +x, rotated about the previous point by the
                    ' accumulated heading, moves StepSize(j) in direction inc.
                    curPoint.Add(StepSize(j), 0)
                    curPoint.RotateAbout(prevPoint, inc)
                    retArray(idx) = curPoint
                    idx = idx + 1
                Next

                ' Closure is tested only at pass ends, so a closed path always holds whole
                ' repetitions, which ComputeBoundingCircle relies on.
                If IsEqual(retArray(idx - 1), retArray(0)) Then
                    Exit For
                End If
            Next i

            ' Trims unused slots; an unclosed path keeps all 100 passes.
            ReDim Preserve retArray(idx - 1)
            Return retArray
        End Function

        Private Function IsEqual(ByVal p As PointR, ByVal q As PointR) As Boolean
            Return IsEqual(p.X, p.Y, q.X, q.Y)
        End Function

        ''' <summary>
        ''' Points match when both coordinates differ by less than 0.0001.
        ''' </summary>
        Private Function IsEqual(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double) As Boolean
            Const TOL As Double = 0.0001
            Return (Math.Abs(x0 - x1) < TOL AndAlso Math.Abs(y0 - y1) < TOL)
        End Function

        '=====================================================================
        Public Function ReverseArrayToString() As String
            ' Lists the 1-based numbers of reversed steps, for example {False, True, True} gives
            ' "2, 3"; no reversals gives "".
            Dim i As Integer
            Dim s As String = ""
            For i = 0 To Steps - 1
                If Reverse(i) Then
                    If s.Length <> 0 Then
                        s &= ", "
                    End If
                    s &= (i + 1).ToString()
                End If
            Next
            Return s
        End Function

        '=====================================================================
        Public Function ReverseStringToArray(ByVal text As String) As Boolean()
            ' Tokens that are not integers or fall outside 1..Steps are skipped, and repeats are
            ' harmless. Empty text gives a single blank token that fails to parse, so every step
            ' is left unreversed.
            Dim i As Integer
            Dim retArray(Steps - 1) As Boolean
            Dim list() As String = Split(text, ",")
            Dim num As Integer
            For i = 0 To list.Length - 1
                Try
                    num = Integer.Parse(Trim(list(i)))
                    If num >= 1 AndAlso num <= Steps Then
                        retArray(num - 1) = True
                    End If
                Catch
                End Try
            Next i
            Return retArray
        End Function

        '=====================================================================
        Public Function SizeArrayToString() As String
            ' Writes nothing when every size equals its 1-based index, since SizeStringToArray
            ' rebuilds that case from empty text. Otherwise all Steps sizes are written in
            ' invariant culture, for example {1, 3} gives "1, 3".
            Dim i As Integer
            Dim j As Integer
            Dim s As String = ""
            For i = 0 To Steps - 1
                If i + 1 = StepSize(i) Then
                    ' doesn't need to be saved
                Else
                    For j = 0 To Steps - 1
                        If s.Length <> 0 Then
                            s &= ", "
                        End If
                        s &= StepSize(j).ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Next
                    Return s
                End If
            Next
            ' no size line found different from line index
            Return ""
        End Function

        '=====================================================================
        Public Function SizeStringToArray(ByVal text As String) As Single()
            Dim i As Integer
            Dim retArray(Steps - 1) As Single
            ' Blank or whitespace text restores the index-based sizes.
            Dim s As String = Trim(text)
            If s.Length = 0 Then
                ' default apply, step size is line index
                For i = 0 To Steps - 1
                    retArray(i) = i + 1
                Next
                Return retArray
            End If
            Dim list() As String = Split(s, ",")
            ' Missing, unparsable or non-positive entries get the size i+1, and extra entries are
            ' ignored. Example with Steps 3: "2, x, -1" gives {2, 2, 3}.
            For i = 0 To Steps - 1
                Dim ok As Boolean = False
                Dim value As Single
                If i < list.Length Then
                    Try
                        value = Single.Parse(Trim(list(i)), System.Globalization.CultureInfo.InvariantCulture)
                        ok = (value > 0)
                    Catch
                    End Try
                End If
                If ok Then
                    retArray(i) = value
                Else
                    retArray(i) = i + 1
                End If
            Next i
            Return retArray
        End Function


#End Region ' Solidify

    End Class
End Namespace
