' Models a rectangular orbit trap defined by a center, size, rotation angle, corner style and line
' width, and stores those settings as attributes of one XML element. Solidify turns the angle into
' a cached cosine and sine, which Apply then uses to rotate each orbit point into the trap's
' frame. Apply computes a signed, corner-shaped distance from the point to the rectangle's edge,
' scales it by the line width, and writes it together with the point's direction into the
' SamplePoint. An inner editor node exposes the trap to the properties editor, while Copy, Clone
' and Equals all cover the same five settings.
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
Public Class RectangleOrbitTrap
    Implements ICloneable, IOrbitTrap

    ''' <summary>
    ''' Load and Save pass these same constants as defaults, which keeps reading and writing paired.
    ''' </summary>
    Private Const Default_Center As String = "0"
    Private Shared Default_Size As New PointF(2, 2)
    Private Const Default_Angle As Single = 0.0!
    Private Const Default_CornerStyle As CornerStyles = CornerStyles.Sharp
    Private Const Default_LineWidth As Single = 0.1!

    Public Center As New ComplexValue(Default_Center)
    Public Size As PointF = Default_Size
    Public Angle As Single = Default_Angle
    Public CornerStyle As CornerStyles = Default_CornerStyle
    Public LineWidth As Single = Default_LineWidth

    Public Const ElementName As String = "RectangleOrbitTrap"


    Public Enum CornerStyles

        Sharp
        Round
        Hyper
    End Enum

    ''' <summary>
    ''' The Static array is built on the first call and the same instance is returned afterwards;
    ''' its order matches the enum values Sharp, Round, Hyper.
    ''' </summary>
    Public Shared Function CornerStylesDescriptors() As String()
        Static descriptors() As String
        If descriptors Is Nothing Then
            descriptors = New String() {"Sharp", "Round", "Hyper"}
        End If
        Return descriptors
    End Function

#Region "Persistence"

    Public ReadOnly Property XMLElementName() As String Implements IOrbitTrap.XMLElementName
        Get
            Return ElementName
        End Get
    End Property

    Sub Load(ByVal xtr As XmlTextReaderEx) Implements IOrbitTrap.Load

        ' The reader must be positioned on a RectangleOrbitTrap element; anything else throws.
        If xtr.IsElement(ElementName) Then
            Center.Reset(xtr.LoadAttribute("Center", Default_Center))
            Size.X = xtr.LoadAttribute("Size.X", Default_Size.X)
            Size.Y = xtr.LoadAttribute("Size.Y", Default_Size.Y)
            Angle = xtr.LoadAttribute("Angle", Default_Angle)
            CornerStyle = DirectCast(xtr.LoadAttribute("CornerStyle", GetType(CornerStyles), CornerStyles.Sharp), CornerStyles)
            LineWidth = xtr.LoadAttribute("LineWidth", Default_LineWidth)
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    Sub Save(ByVal xtw As XmlTextWriterEx) Implements IOrbitTrap.Save
        xtw.WriteStartElement(ElementName)
        xtw.SaveAttribute("Center", Center.Expr, Default_Center)
        xtw.SaveAttribute("Size.X", Size.X, Default_Size.X)
        xtw.SaveAttribute("Size.Y", Size.Y, Default_Size.Y)
        xtw.SaveAttribute("Angle", Angle, Default_Angle)
        xtw.SaveAttribute("CornerStyle", CornerStyle.ToString, Default_CornerStyle.ToString)
        xtw.SaveAttribute("LineWidth", LineWidth, Default_LineWidth)
        xtw.WriteEndElement()
    End Sub

#End Region

    ''' <summary>
    ''' Center is copied into this trap's own Center object rather than sharing the source's
    ''' instance.
    ''' </summary>
    Public Sub Copy(ByVal source As RectangleOrbitTrap)
        Me.Center.Copy(source.Center)
        Me.Size = source.Size
        Me.Angle = source.Angle
        Me.CornerStyle = source.CornerStyle
        Me.LineWidth = source.LineWidth
    End Sub

    ''' <summary>
    ''' Returns False for any other trap type; all five settings must match, with Angle and
    ''' LineWidth compared exactly.
    ''' </summary>
    Public Function Equals(ByVal target As IOrbitTrap) As Boolean Implements IOrbitTrap.Equals
        Dim t As RectangleOrbitTrap
        If TypeOf (target) Is RectangleOrbitTrap Then
            t = DirectCast(target, RectangleOrbitTrap)
            If _
               (Me.Center.Equals(t.Center)) AndAlso _
                (Me.Size.Equals(t.Size)) AndAlso _
                 (Me.Angle = t.Angle) AndAlso _
                  (Me.CornerStyle = t.CornerStyle) AndAlso _
                   (Me.LineWidth = t.LineWidth) Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Both interface Clone methods below route here, so every clone is built through Copy.
    ''' </summary>
    Public Function Clone() As RectangleOrbitTrap
        Dim ot As New RectangleOrbitTrap
        ot.Copy(Me)
        Return ot
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Private Function IOrbitTrap_Clone() As IOrbitTrap Implements IOrbitTrap.Clone
        Return Clone()
    End Function

#Region "Editing"

    Function Editor(ByVal f As Fractal) As IPropertiesEditorNode Implements IOrbitTrap.Editor
        Return New RectangleOrbitTrapEditorNode(Me)
    End Function

    Friend Class RectangleOrbitTrapEditorNode
        Implements IPropertiesEditorNode

        Private m_Trap As RectangleOrbitTrap

        Sub New(ByVal trap As RectangleOrbitTrap)
            m_Trap = trap
        End Sub

        ''' <summary>
        ''' Returns Nothing, so the node is a leaf in the editor tree.
        ''' </summary>
        Private Function IPropertiesEditorNode_Children() As MiveNex.Utilities.IPropertiesEditorNode() Implements MiveNex.Utilities.IPropertiesEditorNode.Children
            Return Nothing
        End Function

        Private Function IPropertiesEditorNode_CreateEditor(ByVal container As MiveNex.Utilities.IPropertiesEditorContainer) As MiveNex.Utilities.IPropertiesEditor Implements MiveNex.Utilities.IPropertiesEditorNode.CreateEditor
            Return New RectangleOrbitTrapEditor(IPropertiesEditorNode_Label(), m_Trap)
        End Function

        Private Function IPropertiesEditorNode_Label() As String Implements MiveNex.Utilities.IPropertiesEditorNode.Label
            Return m_Trap.LongTrapName
        End Function

        Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Function HelpPath() As String Implements MiveNex.Utilities.IPropertiesEditorNode.HelpPath
            Return "proppage\otmrec.htm"
        End Function

        ''' <summary>
        ''' Disposes the control of the editor that CreateEditor returned.
        ''' </summary>
        Sub ReleaseEditor(ByVal editor As MiveNex.Utilities.IPropertiesEditor) Implements MiveNex.Utilities.IPropertiesEditorNode.ReleaseEditor
            editor.Control.Dispose()
        End Sub

    End Class

#End Region

#Region "Trap Name"

    ReadOnly Property TrapName() As String Implements IOrbitTrap.TrapName
        Get
            Return "Rectangle"
        End Get
    End Property
    ReadOnly Property LongTrapName() As String Implements IOrbitTrap.LongTrapName
        Get
            Return TrapName
        End Get
    End Property

    Overrides Function ToString() As String
        Return LongTrapName
    End Function

#End Region

    Private m_CosAngle As Double
    Private m_SinAngle As Double

    ''' <summary>
    ''' Converts degrees to radians once per render; Apply reads the cached values whenever Angle is
    ''' non-zero, so Solidify must run first. For 90 degrees, cosine is about 0 and sine is 1.
    ''' </summary>
    Sub Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray) Implements IOrbitTrap.Solidify
        Dim AngleRad As Double = Me.Angle * Math.PI / 180
        m_CosAngle = CDbl(Math.Cos(AngleRad))
        m_SinAngle = CDbl(Math.Sin(AngleRad))
    End Sub

    Sub SyncProperties(ByVal f As Fractal) Implements IOrbitTrap.SyncProperties
    End Sub

    ''' <summary>
    ''' Worked example with the defaults (center 0, size 2 by 2, width 0.1): z = (1.5, 0.2) gives x
    ''' = 0.5 and y = -0.8, so dist = 0.5 and the value is 5; z = (0.3, -0.9) lies inside, gives
    ''' depths 0.7 and 0.1, and the value is -1.
    ''' </summary>
    Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint) Implements IOrbitTrap.Apply
        Dim sa As Double
        Dim trapAngle As Double
        Dim x As Double
        Dim y As Double
        Dim dist As Double
        Dim sign As Integer

        ' Move the origin
        x = CDbl(z.R - Me.Center.Data.R)
        y = CDbl(z.I - Me.Center.Data.I)

        ' Rotate to the trap's angle
        If (Me.Angle <> Default_Angle) Then
            ' Rotates by minus Angle; at 90 degrees the point (1, 0) becomes (0, -1).
            sa = x * m_CosAngle + y * m_SinAngle
            y = y * m_CosAngle - x * m_SinAngle
            x = sa
        End If

        'TrapAngle
        trapAngle = Math.Atan2(y, x)

        ' Folding into the first quadrant works because the rectangle is symmetric about its
        ' center; after the subtraction below, positive x or y means the point lies outside along
        ' that axis.
        If x < 0 Then x = -x
        If y < 0 Then y = -y
        x = x - 0.5 * Me.Size.X
        y = y - 0.5 * Me.Size.Y
        sign = 1

        ' Both outside means the point is off a corner: Sharp takes the larger overshoot, Round
        ' the straight distance to the corner, and Hyper the squared distance.
        If x > 0 Then
            If y > 0 Then
                Select Case Me.CornerStyle
                    Case CornerStyles.Round
                        sa = x * x + y * y
                        dist = Math.Sqrt(sa)
                    Case CornerStyles.Sharp
                        If x < y Then
                            dist = y
                        Else
                            dist = x
                        End If
                    Case CornerStyles.Hyper
                        sa = x * x + y * y
                        dist = sa
                End Select
            Else
                Select Case Me.CornerStyle
                    Case CornerStyles.Sharp, CornerStyles.Round
                        dist = x
                    Case CornerStyles.Hyper
                        sa = x * x + y * y
                        dist = Math.Sqrt(sa) * x
                End Select
            End If
        Else
            If y > 0 Then
                Select Case Me.CornerStyle
                    Case CornerStyles.Sharp, CornerStyles.Round
                        dist = y
                    Case CornerStyles.Hyper
                        sa = x * x + y * y
                        dist = Math.Sqrt(sa) * y
                End Select
            Else
                ' Inside the rectangle both values are negative or zero; negating them gives
                ' depths to the nearest edges, and the smaller depth is used with a negative sign.
                x = -x
                y = -y
                Select Case Me.CornerStyle
                    Case CornerStyles.Sharp, CornerStyles.Round
                        If x < y Then
                            dist = x
                        Else
                            dist = y
                        End If
                    Case CornerStyles.Hyper
                        dist = x * y
                End Select
                sign = -1
            End If
        End If

        dist *= sign / Me.LineWidth
        p.TrapValue = CSng(dist)

        ' trapAngle comes from Atan2 before the folding, so it keeps the full direction of the
        ' rotated point; it is scaled and converted to Short.
        p.TrapAngle = CShort(trapAngle * 10430.060040584269)
    End Sub

    ''' <summary>
    ''' This overload leaves trapped and trappedCount as they were passed in.
    ''' </summary>
    Sub Apply(ByVal z As ComplexNumber, ByVal p As SamplePoint, ByRef trapped() As SamplePoint, ByRef trappedCount As Integer) Implements IOrbitTrap.Apply
    End Sub

    ReadOnly Property IsCompositeOrbitTrap() As Boolean Implements IOrbitTrap.IsCompositeOrbitTrap
        Get
            Return False
        End Get
    End Property

    ReadOnly Property TrappedArrayCount() As Integer Implements IOrbitTrap.TrappedArrayCount
        Get
            Return 1
        End Get
    End Property

End Class
End Namespace
