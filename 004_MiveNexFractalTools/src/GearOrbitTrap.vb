' Defines a gear-shaped orbit trap that keeps three settings (point count, tooth count and tooth
' size) on top of the curve state it inherits. Load and Save read and write those settings as
' attributes inside one XML element, after the inherited curve attributes. Solidify calls
' Initialize and then turns the settings into a single gear curve for rendering. A nested editor
' node hands this same trap instance to a GearOrbitTrapEditor for property editing.
Option Strict On
Option Explicit On
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Geometry
Namespace MiveNex.FractalTools
''' <summary>
''' Trap object based on a gear curve
''' </summary>
Public Class GearOrbitTrap
    Inherits CurveOrbitTrap

    Private Const Default_Points As Integer = 200
    Private Const Default_Teeth As Integer = 6
    Private Const Default_TeethSize As Single = 0.5

#Region "Constructors"
    ''' <summary>
    ''' Passes "Gear" to the base constructor, then sets the three gear settings to the same
    ''' defaults that Load falls back on.
    ''' </summary>
    Public Sub New()
        MyBase.New("Gear")

        Me.Points = Default_Points
        Me.Teeth = Default_Teeth
        Me.TeethSize = Default_TeethSize
    End Sub
#End Region

#Region "IXMLStorable Interface"
    Public Const ElementName As String = "GearOrbitTrap"
    Public Overrides ReadOnly Property XMLElementName() As String
        Get
            Return ElementName
        End Get
    End Property

    Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
        ' The reader must already be on this trap's element; any other element throws before
        ' anything is read.
        If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")
        LoadCurveAttributes(xtr)

        ' Each attribute missing from the file takes its default, so older or partial files still
        ' load.
        Me.Points = xtr.LoadAttribute("Points", Default_Points)
        Me.Teeth = xtr.LoadAttribute("Teeth", Default_Teeth)
        Me.TeethSize = xtr.LoadAttribute("TeethSize", Default_TeethSize)
    End Sub

    Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        SaveCurveAttributes(xtw)

        ' Passes the same defaults as Load, so the constants serve both reading and writing.
        xtw.SaveAttribute("Points", Me.Points, Default_Points)
        xtw.SaveAttribute("Teeth", Me.Teeth, Default_Teeth)
        xtw.SaveAttribute("TeethSize", Me.TeethSize, Default_TeethSize)

        xtw.WriteEndElement()
    End Sub
#End Region

#Region "Public interface"
    ''' <summary>
    ''' Number of points in the curve
    ''' </summary>
    Public Points As Integer

    ''' <summary>
    ''' Number of gear teeth
    ''' </summary>
    Public Teeth As Integer

    ''' <summary>
    ''' Size of gear teeth
    ''' </summary>
    Public TeethSize As Single

    ''' <summary>
    ''' return the name of the trap
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Gives the same text that the editor node shows as its label.
        Return LongTrapName
    End Function

    ''' <summary>
    ''' Copy a trap over the current one
    ''' </summary>
    Public Overloads Sub Copy(ByVal source As GearOrbitTrap)
        ' The inherited curve state is copied first, then the three gear settings.
        MyBase.Copy(source)
        Points = source.Points
        Teeth = source.Teeth
        TeethSize = source.TeethSize
    End Sub

    Public Overloads Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
        ' Any trap that is not a GearOrbitTrap, including Nothing, compares unequal.
        If TypeOf (target) Is GearOrbitTrap Then
            Dim p As GearOrbitTrap = DirectCast(target, GearOrbitTrap)
            ' Equal only when the inherited curve part matches and all three gear settings match
            ' exactly, including the Single tooth size.
            Return Equals(DirectCast(p, CurveOrbitTrap)) AndAlso _
                Me.Points = p.Points AndAlso _
                Me.Teeth = p.Teeth AndAlso _
                Me.TeethSize = p.TeethSize
        Else
            Return False
        End If
    End Function

    Public Overrides Function Clone() As CurveOrbitTrap
        ' The new trap starts with defaults, and Copy then overwrites them with this trap's
        ' values.
        Dim n As New GearOrbitTrap()
        n.Copy(Me)
        Return n
    End Function

    Public Overrides Function Editor(ByVal f As Fractal) As Utilities.IPropertiesEditorNode
        Return New GearOrbitTrapEditorNode(Me)
    End Function

    ''' <summary>
    ''' Convert orbittrap to internal data structures needed for rendering
    ''' </summary>
    ''' <param name="f">fractal containing transforms</param>
    Public Overrides Sub Solidify(ByVal f As Fractal)
        ' Initialize runs before the curve is generated and added.
        Initialize()
        GenerateCurves()
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' Generate the curves for the trap
    ''' </summary>
    Private Sub GenerateCurves()
        ' The third argument scales inversely with TeethSize, so the default 0.5 gives 10 and 0.25
        ' gives 20. A TeethSize of zero yields infinity because the division is floating point.
        Dim c As New Gear(Teeth, 1, 5 / TeethSize)
        ' Generates one more point than Points (201 for the default 200), while AddCurve is still
        ' given Points.
        Dim pts As PointR() = c.GenerateCurve(Points + 1)
        AddCurve(pts, Points, True, CurveTrap.CornerStyles.Round, 1, 0, ComplexConstants.ComplexZero, 0, 0, -1)
    End Sub
#End Region

#Region "IPropertiesEditor"
    ''' <summary>
    ''' Trivial editor
    ''' </summary>
    Friend Class GearOrbitTrapEditorNode
        Implements MiveNex.Utilities.IPropertiesEditorNode

        ''' <summary>
        ''' Holds a reference to the live trap, so the editor it creates works on that object
        ''' directly.
        ''' </summary>
        Dim m_Trap As GearOrbitTrap
        Public Sub New(ByVal trap As GearOrbitTrap)
            m_Trap = trap
        End Sub

        Private Function Children() As Utilities.IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
            ' Has no child nodes.
            Return Nothing
        End Function

        Private Function CreateEditor(ByVal container As Utilities.IPropertiesEditorContainer) As Utilities.IPropertiesEditor Implements Utilities.IPropertiesEditorNode.CreateEditor
            Return New GearOrbitTrapEditor(Label(), m_Trap)
        End Function

        Private Function Label() As String Implements Utilities.IPropertiesEditorNode.Label
            Return m_Trap.LongTrapName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements Utilities.IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements Utilities.IPropertiesEditorNode.HelpPath
            Return "proppage\otmgr.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements Utilities.IPropertiesEditorNode.ReleaseEditor
            ' Releasing an editor disposes its control.
            editor.Control.Dispose()
        End Sub
    End Class

#End Region

End Class
End Namespace
