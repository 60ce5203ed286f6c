' Traps fractal orbit points by their distance from a circle in the complex plane, keeping a
' centre, a radius and a line width that are read from and written to one XML element. Apply takes
' an orbit value z and writes into the sample point a signed distance from the circle measured in
' line widths, an angle about the centre, and a zero index and delta. The editor node wraps the
' live trap, so a property editor changes its fields directly. Clone builds a fresh trap and
' copies every field through Copy.
Imports MiveNex
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities

Namespace MiveNex.FractalTools

Public Class CircleOrbitTrap
    Implements ICloneable, IOrbitTrap


    Private Const Default_Center As String = "0"
    Private Const Default_Radius As Single = 1.0F
    Private Const Default_LineWidth As Single = 0.1F


    ''' <summary>
    ''' Center holds an expression: Save writes its Expr text and Load resets it from text, while
    ''' Apply reads its evaluated Data.
    ''' </summary>
    Public Center As ComplexValue = New ComplexValue(Default_Center)
    Public Radius As Single = Default_Radius
    Public LineWidth As Single = Default_LineWidth


#Region " Load/Save "

    Public Const ElementName As String = "CircleOrbitTrap"

    Public ReadOnly Property XMLElementName() As String _
         Implements IOrbitTrap.XMLElementName
        Get
            Return ElementName
        End Get
    End Property

    Public Sub Load(ByVal xtr As XmlTextReaderEx) _
         Implements IOrbitTrap.Load
        If xtr.IsElement(ElementName) Then
            ' Each LoadAttribute call takes the same default that Save passes for that attribute.
            Center.Reset(xtr.LoadAttribute("Center", Default_Center))
            Radius = xtr.LoadAttribute("Radius", Default_Radius)
            LineWidth = xtr.LoadAttribute("LineWidth", Default_LineWidth)
        Else
            ' Any other element at the reader's position ends loading with an exception instead of
            ' leaving the defaults in place.
            Throw New System.Exception("bad file format")
        End If
    End Sub

    Public Sub Save(ByVal xtw As XmlTextWriterEx) _
         Implements IOrbitTrap.Save
        xtw.WriteStartElement(ElementName)
        xtw.SaveAttribute("Center", Center.Expr, Default_Center)
        xtw.SaveAttribute("Radius", Radius, Default_Radius)
        xtw.SaveAttribute("LineWidth", LineWidth, Default_LineWidth)
        xtw.WriteEndElement()
    End Sub

#End Region

#Region " Copy/Equals/Clone "

    Public Sub Copy(ByVal source As CircleOrbitTrap)
        Center.Copy(source.Center)
        Radius = source.Radius
        LineWidth = source.LineWidth
    End Sub

    Public Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean _
         Implements IOrbitTrap.Equals
        ' Nothing or any other trap type gives False; Radius and LineWidth must match exactly as
        ' Single values.
        If TypeOf target Is CircleOrbitTrap Then
            Dim t As CircleOrbitTrap = CType(target, CircleOrbitTrap)
            If Not Center.Equals(t.Center) Then
                Return False
            ElseIf Radius <> t.Radius Then
                Return False
            ElseIf LineWidth <> t.LineWidth Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Function Clone() As CircleOrbitTrap
        ' The new trap gets its own Center object from the field initialiser, and Copy fills it
        ' through Center.Copy instead of taking the source's reference.
        Clone = New CircleOrbitTrap()
        Clone.Copy(Me)
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Private Function IOrbitTrap_Clone() As IOrbitTrap Implements IOrbitTrap.Clone
        Return Clone()
    End Function

#End Region

    Public Sub Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray) _
        Implements IOrbitTrap.Solidify
    End Sub

    Public Sub SyncProperties(ByVal f As Fractal) _
           Implements IOrbitTrap.SyncProperties
    End Sub

    Public Function Editor(ByVal f As Fractal) As IPropertiesEditorNode _
         Implements IOrbitTrap.Editor
        Return New CircleOrbitTrapEditorNode(Me)
    End Function

    Public ReadOnly Property TrapName() As String _
         Implements IOrbitTrap.TrapName
        Get
            Return "Circle"
        End Get
    End Property

    Public ReadOnly Property LongTrapName() As String _
         Implements IOrbitTrap.LongTrapName
        Get
            Return TrapName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return LongTrapName
    End Function

#Region " Concrete Editor Node "
    Friend Class CircleOrbitTrapEditorNode
        Implements IPropertiesEditorNode

        Private m_Trap As CircleOrbitTrap

        Public Sub New(ByVal trap As CircleOrbitTrap)
            m_Trap = trap
        End Sub

        Private Function IPropertiesEditorNode_Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
            Return Nothing
        End Function

        Private Function IPropertiesEditorNode_CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
            ' The editor gets this node's label and the trap itself, not a copy, so edits change
            ' the live trap.
            Return New CircleOrbitTrapEditor(IPropertiesEditorNode_Label(), m_Trap)
        End Function

        Private Function IPropertiesEditorNode_Label() As String Implements IPropertiesEditorNode.Label
            Return m_Trap.LongTrapName
        End Function

        Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
            Return False
        End Function

        Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
            Return "proppage\otmcir.htm"
        End Function

        Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
            ' The node ends each editor it handed out by disposing that editor's control.
            editor.Control.Dispose()
        End Sub
    End Class
#End Region

#Region " Matrix Transform functions can go here still "

    Public Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint) _
        Implements IOrbitTrap.Apply
        Dim theta As Double
        Dim r As Double
        ' dx and dy place z relative to the evaluated centre, so Atan2 gives the angle about the
        ' centre, in radians between -pi and pi.
        Dim dx As Double = z.R - Center.Data.R
        Dim dy As Double = z.I - Center.Data.I

        theta = Math.Atan2(dy, dx)
        r = Math.Sqrt(dx * dx + dy * dy)
        ' This is the signed distance from the circle in line widths. With centre 0, Radius 1 and
        ' LineWidth 0.1, z = 1.5 gives (1.5 - 1) / 0.1 = 5 and z = 0.95 gives -0.5, so points
        ' inside the circle are negative. A LineWidth of 0 makes the value infinite, or NaN on the
        ' circle itself, by Double division.
        Dim dist As Double = (r - Radius) / LineWidth
        p.TrapValue = CSng(dist)
        p.TrapAngle = CShort(theta * 10430.060040584269)
        ' This trap sets no index or delta, leaving both zero for every point.
        p.TrapIndex = 0
        p.TrapDelta = 0
    End Sub

    Public Sub Apply(ByVal z As ComplexNumber, _
                     ByVal p As SamplePoint, _
                     ByRef trapped As SamplePoint(), _
                     ByRef trappedCount As Integer) _
        Implements IOrbitTrap.Apply
    End Sub

    Public ReadOnly Property IsCompositeOrbitTrap() As Boolean _
         Implements IOrbitTrap.IsCompositeOrbitTrap
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property TrappedArrayCount() As Integer _
         Implements IOrbitTrap.TrappedArrayCount
        Get
            Return 1
        End Get
    End Property

#End Region

End Class

End Namespace
