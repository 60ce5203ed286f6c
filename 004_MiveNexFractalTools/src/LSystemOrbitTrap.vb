' Builds an orbit trap whose curves are drawn by an L-system, stores its settings as XML, and
' supplies property editor nodes for it. Solidify compiles the L-system. GenerateLSystem then
' measures its bounds to fit the drawing into a box spanning -1 to 1 and draws it at the chosen
' order through OrbitTrapLSystemDisplay. That display maps each drawn vector into trap space,
' joins vectors whose ends meet into polylines, and hands each finished polyline to the trap as a
' curve. The editor nodes give a trap page with one child page for the instructions.
Imports system.drawing.drawing2d

Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Geometry
Imports MiveNex.LSystemTools

Namespace MiveNex.FractalTools

Public Class LSystemOrbitTrap
    Inherits CurveOrbitTrap

#Region "Constants"

    Public Const ElementName As String = "LSystemOrbitTrap"

    Private Const Default_Order As Integer = 2
    Private Const Default_Reflect As Boolean = False

#End Region

#Region "Data Decls"

    Public Path As String = Default_Path

    Public Order As Integer = Default_Order
    Public Reflect As Boolean = Default_Reflect
    ''' <summary>
    ''' Starts as a copy of the first built-in L-system, so a new trap has something to draw before
    ''' anything is loaded.
    ''' </summary>
    Public LSystem As LSystemTools.LSystem = New LSystemTools.LSystem(LSystemTools.LSystemArray.BuiltInLSystems()(0))

    Private m_Fractal As Fractal

    Private Shared Default_Path As String = ProductInfo.MyFile("Examples.l")

#End Region

#Region "Construction"

    Public Sub New()
        MyBase.New("L-System")
    End Sub

#End Region

#Region "Implement CurveOrbitTrap"

    Public Overrides ReadOnly Property XMLElementName() As String
        Get
            Return ElementName
        End Get
    End Property

    Public Overrides Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            Me.LoadCurveAttributes(xtr)

            ' The stored path is relative to the program's files and is turned back into a full
            ' path here; Save does the reverse.
            Me.Path = GlobalState.FullPathToMyFile(xtr.LoadAttribute("Path", Default_Path))
            Me.Order = xtr.LoadAttribute("Order", Default_Order)
            Me.Reflect = xtr.LoadAttribute("Reflect", Default_Reflect)

            ' Moves the reader from this element's attributes to the nested content that
            ' LSystem.Load reads; the second Read advances the reader once more after that load.
            xtr.Read()

            Me.LSystem.Load(xtr)

            xtr.Read()

        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    Public Overrides Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)

        xtw.WriteStartElement(ElementName)

        Me.SaveCurveAttributes(xtw)

        xtw.WriteAttributeString("Path", GlobalState.RelativePathToMyFile(Me.Path))
        xtw.SaveAttribute("Order", Me.Order, Default_Order)
        xtw.SaveAttribute("Reflect", Me.Reflect, Default_Reflect)

        Me.LSystem.Save(xtw)

        xtw.WriteEndElement()
    End Sub

    Public Overrides Function ToString() As String
        Return Me.LongTrapName
    End Function

    Public Overloads Sub Copy(ByVal source As LSystemOrbitTrap)
        MyBase.Copy(source)

        Me.Path = source.Path
        Me.Order = source.Order
        Me.Reflect = source.Reflect
        Me.LSystem.Copy(source.LSystem)
    End Sub

    ''' <summary>
    ''' True only when the other trap is also an LSystemOrbitTrap and the base curve settings, path,
    ''' order, reflection and L-system all match.
    ''' </summary>
    Public Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
        If TypeOf target Is LSystemOrbitTrap Then
            With CType(target, LSystemOrbitTrap)
                If Not MyBase.Equals(CType(target, CurveOrbitTrap)) Then Return False
                If Me.Path <> .Path Then Return False
                If Me.Order <> .Order Then Return False
                If Me.Reflect <> .Reflect Then Return False
                If Not Me.LSystem.Equals(.LSystem) Then Return False
                Return True
            End With
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The new instance already owns its own LSystem object, and Copy fills it through
    ''' LSystem.Copy, so the clone does not share the original's L-system.
    ''' </summary>
    Public Overrides Function Clone() As CurveOrbitTrap
        Dim Copy As LSystemOrbitTrap = New LSystemOrbitTrap
        Copy.Copy(Me)
        Return Copy
    End Function

    Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
        Return New LSystemOrbitTrapEditorNode(f, Me)
    End Function

    ''' <summary>
    ''' The fractal is stored first because GenerateLSystem uses its controller; a failed compile
    ''' aborts with the task-cancelled exception instead of drawing.
    ''' </summary>
    Public Overrides Sub Solidify(ByVal f As Fractal)
        Me.m_Fractal = f

        If Not Me.LSystem.Compile() Then
            Throw New MiveNex.Utilities.TaskCancelledException("LSystem Compile error")
        Else
            Me.Initialize()
            Me.GenerateLSystem()
        End If
    End Sub

    ''' <summary>
    ''' Each call uses a fresh display with an empty point list. The final Flush emits the last
    ''' polyline, which DrawVector keeps pending until a break.
    ''' </summary>
    Public Sub GenerateLSystem()
        Dim Display As OrbitTrapLSystemDisplay = New OrbitTrapLSystemDisplay(Me)

        If Me.InitializeLSystem(Me.m_Fractal.Controller, Display) Then
            Me.LSystem.Draw(Me.m_Fractal.Controller, Display, Me.Order)

            Display.Flush()
        End If
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Fits the bounds so the longer side spans -1 to 1 and the shorter side keeps the aspect
    ''' ratio. Bounds 4 wide by 2 high give aspect 2, so x runs -1..1 and y -0.5..0.5. Bounds 2 wide
    ''' by 4 high give aspect 0.5, so x runs -0.5..0.5 and y -1..1. If ComputeBounds fails, the
    ''' function ends without a Return and yields False, so nothing is drawn.
    ''' </summary>
    Private Function InitializeLSystem(ByVal controller As Utilities.ITaskController, ByVal display As OrbitTrapLSystemDisplay) As Boolean
        Dim bounds As RectangleR
        Dim numPieces, totalCount As Integer

        If Me.LSystem.ComputeBounds(controller, bounds, numPieces, totalCount, Me.Order) Then
            Dim aspect As Double = bounds.XSize / bounds.YSize
            Dim xmin, xmax, ymin, ymax As Double

            If aspect > 1 Then
                xmin = -1
                xmax = 1
                ymin = -1 / aspect
                ymax = 1 / aspect
            Else
                xmin = -aspect
                xmax = aspect
                ymin = -1
                ymax = 1
            End If

            ' Maps the data rectangle from origin to corner onto that box; DrawVector applies it
            ' through DataPointToScreenPoint.
            display.XYSpace.Reset(bounds.Origin.X, bounds.Corner.X, _
                bounds.Origin.Y, bounds.Corner.Y, xmin, xmax, ymin, ymax)

            Return True
        End If
    End Function

#End Region

    Public Class OrbitTrapLSystemDisplay
        Implements LSystemTools.ILSystemDisplay

        Private m_Trap As LSystemOrbitTrap

        Public Sub New(ByVal trap As LSystemOrbitTrap)
            Me.m_Trap = trap
        End Sub


        ''' <summary>
        ''' Head of the last vector, compared with the next tail to decide whether that vector
        ''' continues the same polyline.
        ''' </summary>
        Private m_PreviousPoint As PointR
        Private m_PointArray As ArrayList = New ArrayList()

        Public Sub Reset()
            Me.m_PointArray.Clear()
            Me.m_CurrentColor = 0
        End Sub

        ''' <summary>
        ''' The polyline counts as closed when its first point lies within 1% of the last segment's
        ''' length of its last point, and the repeated last point is then dropped. For
        ''' (0,0),(1,0),(1,1),(0,0.005) the last segment is about 1 long and eps is 0.01, so the
        ''' ends match and three vertices go out as a closed curve. The list is cleared either way.
        ''' </summary>
        Public Sub Flush()
            Dim count As Integer = Me.m_PointArray.Count
            Dim vertices(count) As PointR

            If count > 1 Then
                Dim IsClosed As Boolean

                Array.Copy(Me.m_PointArray.ToArray(), vertices, count)

                Dim p1 As PointR = vertices(count - 1)
                Dim p2 As PointR = vertices(count - 2)
                Dim dx As Double = p1.X - p2.X
                Dim dy As Double = p1.Y - p2.Y
                Dim eps As Double = 0.01 * Math.Sqrt((dx * dx + dy * dy))
                IsClosed = Me.IsEqual(vertices(0), p1, eps)

                If IsClosed Then count -= 1

                Me.m_Trap.AddCurve(vertices, count, IsClosed, CurveTrap.CornerStyles.Round, _
                    1, 0, ComplexConstants.ComplexZero, 0, 0, -1)
            End If

            Me.m_PointArray.Clear()
        End Sub


        Private m_XYSpace As XYSpace = New XYSpace()
        Public ReadOnly Property XYSpace() As XYSpace Implements ILSystemDisplay.XYSpace
            Get
                Return Me.m_XYSpace
            End Get
        End Property

        Private m_CurrentColor As Short = 0
        Public Sub ChangeColor(ByVal colorIndex As Integer) Implements ILSystemDisplay.ChangeColor
            If colorIndex <> Me.m_CurrentColor Then
                Me.m_CurrentColor = CType(colorIndex, Short)
            End If
        End Sub

        Public Sub DrawVector(ByVal v As VectorR) Implements ILSystemDisplay.DrawVector
            Dim p0 As PointR = Me.m_XYSpace.DataPointToScreenPoint(v.Tail)
            Dim p1 As PointR = Me.m_XYSpace.DataPointToScreenPoint(v.Head)

            ' The mirror across the x axis is applied after mapping, so Reflect flips the trap
            ' shape rather than the L-system data.
            If Me.m_Trap.Reflect Then
                p0.Y = -p0.Y
                p1.Y = -p1.Y
            End If

            ' The first vector adds both ends. Later vectors add only their head when their tail
            ' meets the previous head within 1% of their own length; otherwise the current
            ' polyline is flushed and a new one starts.
            If Me.m_PointArray.Count = 0 Then
                Me.m_PointArray.Add(p0)
                Me.m_PointArray.Add(p1)
            Else
                Dim dx As Double = p0.X - p1.X
                Dim dy As Double = p0.Y - p1.Y
                Dim eps As Double = 0.01 * Math.Sqrt((dx * dx + dy * dy))

                If Me.IsEqual(p0, Me.m_PreviousPoint, eps) Then
                    Me.m_PointArray.Add(p1)
                Else
                    Me.Flush()

                    Me.m_PointArray.Add(p0)
                    Me.m_PointArray.Add(p1)
                End If
            End If

            Me.m_PreviousPoint = p1
        End Sub

        ''' <summary>
        ''' Points match only when both x and y differ by less than Eps, so an Eps of 0 never
        ''' matches.
        ''' </summary>
        Private Function IsEqual(ByVal p0 As PointR, ByVal p1 As PointR, ByVal Eps As Double) As Boolean
            If Math.Abs(p0.X - p1.X) >= Eps OrElse Math.Abs(p0.Y - p1.Y) >= Eps Then
                Return False
            Else
                Return True
            End If
        End Function

    End Class

    Friend Class LSystemOrbitTrapEditorNode
        Implements IPropertiesEditorNode

        Private m_Fractal As Fractal
        Private m_Trap As LSystemOrbitTrap

        Public Sub New(ByVal f As Fractal, ByVal trap As LSystemOrbitTrap)
            Me.m_Fractal = f
            Me.m_Trap = trap
        End Sub

        Private m_Children As IPropertiesEditorNode()

        ''' <summary>
        ''' Builds the child array on first use and returns the same nodes afterwards.
        ''' </summary>
        Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            If Me.m_Children Is Nothing Then
                Me.m_Children = New IPropertiesEditorNode() _
                {New LSystemInstructionsEditorNode(Me.m_Fractal, Me.m_Trap)}
            End If

            Return Me.m_Children
        End Function

        Private Function CreateEditor(ByVal container As MiveNex.Utilities.IPropertiesEditorContainer) As MiveNex.Utilities.IPropertiesEditor Implements MiveNex.Utilities.IPropertiesEditorNode.CreateEditor
            Return New LSystemOrbitTrapEditor(Me.Label, Me.m_Trap)
        End Function

        Private Function Label() As String Implements MiveNex.Utilities.IPropertiesEditorNode.Label
            Return Me.m_Trap.LongTrapName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements MiveNex.Utilities.IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements MiveNex.Utilities.IPropertiesEditorNode.HelpPath
            Return "proppage\otmls.htm"
        End Function

        ''' <summary>
        ''' Disposes the page's control, so every CreateEditor call builds a new
        ''' LSystemOrbitTrapEditor.
        ''' </summary>
        Public Sub ReleaseEditor(ByVal editor As MiveNex.Utilities.IPropertiesEditor) Implements MiveNex.Utilities.IPropertiesEditorNode.ReleaseEditor
            editor.Control.Dispose()
        End Sub

    End Class

    Friend Class LSystemInstructionsEditorNode
        Implements IPropertiesEditorNode

        Private m_Fractal As Fractal
        Private m_Trap As LSystemOrbitTrap
        ''' <summary>
        ''' -1 means no editor has been registered with the fractal yet.
        ''' </summary>
        Private m_Key As Integer = -1

        Public Sub New(ByVal f As Fractal, ByVal trap As LSystemOrbitTrap)
            Me.m_Fractal = f
            Me.m_Trap = trap
        End Sub

        Private Function Children() As IPropertiesEditorNode() Implements MiveNex.Utilities.IPropertiesEditorNode.Children
            Return Nothing
        End Function

        ''' <summary>
        ''' Offers the L-systems from the trap's file when its path is non-empty and the file yields
        ''' at least one entry, otherwise the built-in set. The first call creates the editor and
        ''' registers it with the fractal; later calls fetch that instance by m_Key and rebind it
        ''' with Reset.
        ''' </summary>
        Private Function CreateEditor(ByVal container As MiveNex.Utilities.IPropertiesEditorContainer) As MiveNex.Utilities.IPropertiesEditor Implements MiveNex.Utilities.IPropertiesEditorNode.CreateEditor
            Dim ed As LSystemInstructionsEditor
            Dim sa As LSystemArray = LSystemArray.BuiltInLSystems()
            Dim s As String = Me.m_Trap.Path

            If s.Length Then
                Dim la As LSystemArray = New LSystemArray(s)
                la.Load()

                If la.Count Then
                    sa = la
                End If
            End If

            If Me.m_Key < 0 Then
                ed = New LSystemInstructionsEditor(container, Me.Label(), Me.m_Trap.LSystem, sa)
                Me.m_Key = Me.m_Fractal.AddPropertiesEditor(ed)
            Else
                ed = CType(Me.m_Fractal.GetPropertiesEditor(Me.m_Key), LSystemInstructionsEditor)
                ed.Reset(container, Me.Label, Me.m_Trap.LSystem, sa)
            End If

            Return ed
        End Function

        Private Function Label() As String Implements MiveNex.Utilities.IPropertiesEditorNode.Label
            Return "L-System Instructions"
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements MiveNex.Utilities.IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements MiveNex.Utilities.IPropertiesEditorNode.HelpPath
            Return "proppage\lsysed.htm"
        End Function

        ''' <summary>
        ''' Leaves the editor undisposed, since CreateEditor takes the same instance back from the
        ''' fractal by m_Key.
        ''' </summary>
        Public Sub ReleaseEditor(ByVal editor As MiveNex.Utilities.IPropertiesEditor) Implements MiveNex.Utilities.IPropertiesEditorNode.ReleaseEditor

        End Sub
    End Class

End Class

End Namespace
