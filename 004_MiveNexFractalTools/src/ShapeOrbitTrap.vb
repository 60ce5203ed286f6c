' Implements an orbit trap that measures how an orbit point lies relative to a shape from a
' ShapeTransformationSet, placed at Center and rotated by Angle degrees. Its settings are loaded
' from and saved to an XML element, copied, compared and cloned, and edited through a nested
' editor node. Solidify must run before Apply, because it caches the cosine and sine of Angle and
' solidifies the transformation set. In solid mode Apply stores the radius relative to the shape,
' optionally reshaped around a hole. Otherwise it stores the distance beyond the shape, folded
' into rings and scaled by LineWidth.
Option Strict On
Imports System.Math
Imports MiveNex.FractalTools.XMLTools


Namespace MiveNex.FractalTools

    Public Class ShapeOrbitTrap
        Implements System.ICloneable, IOrbitTrap

        Public Solid As Boolean = Default_Solid
        Public Center As ComplexValue = New ComplexValue(Default_Center)
        Public Angle As Single = Default_Angle
        Public Count As Integer = Default_Count
        Public RadialSpacing As Single = Default_RadialSpacing
        Public PeakAtHole As Boolean = Default_PeakAtHole
        Public Hole As Single = Default_Hole
        Public LineWidth As Single = Default_LineWidth
        Public ShapeTransformationSet As ShapeTransformationSet = New ShapeTransformationSet

        Public ReadOnly Property XMLElementName() As String Implements IOrbitTrap.XMLElementName
            Get
                Return ElementName
            End Get
        End Property

        ''' <summary>
        ''' Expects the reader on this trap's start element, and any attribute missing from it takes
        ''' its default. The first Read moves onto the nested transformation-set element and the
        ''' second moves past it, so that child must be present. Any other element throws.
        ''' </summary>
        Public Sub Load(ByVal xtr As MiveNex.Utilities.XMLTools.XmlTextReaderEx) Implements IOrbitTrap.Load
            If xtr.IsElement(ElementName) Then
                Solid = xtr.LoadAttribute("Solid", Default_Solid)
                Center.Reset(xtr.LoadAttribute("Center", Default_Center))
                Angle = xtr.LoadAttribute("Angle", Default_Angle)
                Count = xtr.LoadAttribute("Count", Default_Count)
                RadialSpacing = xtr.LoadAttribute("RadialSpacing", Default_RadialSpacing)
                PeakAtHole = xtr.LoadAttribute("PeakAtHole", Default_PeakAtHole)
                Hole = xtr.LoadAttribute("Hole", Default_Hole)
                LineWidth = xtr.LoadAttribute("LineWidth", Default_LineWidth)
                xtr.Read()
                ShapeTransformationSet.Load(xtr)
                xtr.Read()
            Else
                Throw New Exception("bad file format")
            End If
        End Sub

        Public Sub Save(ByVal xtw As MiveNex.Utilities.XMLTools.XmlTextWriterEx) Implements IOrbitTrap.Save
            xtw.WriteStartElement(ElementName)
            xtw.SaveAttribute("Solid", Solid, Default_Solid)
            ' Center is saved as its expression text, the same form Load passes to Center.Reset.
            xtw.SaveAttribute("Center", Center.Expr, Default_Center)
            xtw.SaveAttribute("Angle", Angle, Default_Angle)
            xtw.SaveAttribute("Count", Count, Default_Count)
            xtw.SaveAttribute("RadialSpacing", RadialSpacing, Default_RadialSpacing)
            xtw.SaveAttribute("PeakAtHole", PeakAtHole, Default_PeakAtHole)
            xtw.SaveAttribute("Hole", Hole, Default_Hole)
            xtw.SaveAttribute("LineWidth", LineWidth, Default_LineWidth)
            ShapeTransformationSet.Save(xtw)
            xtw.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Values are copied into this trap's own Center and ShapeTransformationSet instances; the
        ''' cached cosine and sine are not copied, so Solidify must run on the copy.
        ''' </summary>
        Public Sub Copy(ByVal source As ShapeOrbitTrap)
            ShapeTransformationSet.Copy(source.ShapeTransformationSet)
            Solid = source.Solid
            Center.Copy(source.Center)
            Angle = source.Angle
            Count = source.Count
            RadialSpacing = source.RadialSpacing
            PeakAtHole = source.PeakAtHole
            Hole = source.Hole
            LineWidth = source.LineWidth
        End Sub

        ''' <summary>
        ''' Every comparison runs, because Or does not short-circuit; a trap of any other type is
        ''' never equal.
        ''' </summary>
        Public Overloads Function Equals(ByVal target As IOrbitTrap) As Boolean Implements IOrbitTrap.Equals
            If TypeOf target Is ShapeOrbitTrap Then
                Dim trap As ShapeOrbitTrap = CType(target, ShapeOrbitTrap)
                If (Not ShapeTransformationSet.Equals(trap.ShapeTransformationSet) Or _
                    Not (Solid = trap.Solid) Or _
                    Not Center.Equals(trap.Center) Or _
                    Not (Angle = trap.Angle) Or _
                    Not (Count = trap.Count) Or _
                    Not (RadialSpacing = trap.RadialSpacing) Or _
                    Not (PeakAtHole = trap.PeakAtHole) Or _
                    Not (Hole = trap.Hole) Or _
                    Not (LineWidth = trap.LineWidth)) Then Return False
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Starts from a default trap and overwrites its settings through Copy, so the clone still
        ''' needs Solidify.
        ''' </summary>
        Public Function Clone() As ShapeOrbitTrap
            Dim clonedTrap As ShapeOrbitTrap = New ShapeOrbitTrap
            clonedTrap.Copy(Me)
            Return clonedTrap
        End Function

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Clone()
        End Function

        Private Function IOrbitTrap_Clone() As IOrbitTrap Implements IOrbitTrap.Clone
            Return Clone()
        End Function

        Public Function Editor(ByVal f As Fractal) As Utilities.IPropertiesEditorNode Implements IOrbitTrap.Editor
            Return New ShapeOrbitTrapEditorNode(Me)
        End Function

        'sample point properties
        Public ReadOnly Property TrapName() As String Implements IOrbitTrap.TrapName
            Get
                Return "Shape"
            End Get
        End Property

        Public ReadOnly Property LongTrapName() As String Implements IOrbitTrap.LongTrapName
            Get
                Return (ShapeTransformationSet.Label)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return LongTrapName
        End Function

        Public Sub Solidify(ByVal f As Fractal, ByVal owner As OrbitTrapArray) Implements IOrbitTrap.Solidify
            'calculate static values

            Dim angleInRad As Double
            ' Angle is in degrees; for 90 the cached cosine is about 0 and the sine is 1.
            angleInRad = Angle * PI / 180
            m_CosAngle = Cos(angleInRad)
            m_SinAngle = Sin(angleInRad)

            ShapeTransformationSet.Solidify()

        End Sub

        Public Sub SyncProperties(ByVal f As Fractal) Implements IOrbitTrap.SyncProperties
        End Sub

        Public Sub Apply(ByVal z As ComplexNumber, ByRef p As SamplePoint) Implements IOrbitTrap.Apply
            Dim dOr, dAngle As Double
            Dim d, dR, dI As Double
            Dim dR2, dI2 As Double

            'orbit trap value
            dR = z.R - Center.Data.R
            ' Shifts the orbit point so that Center becomes the origin.
            dI = z.I - Center.Data.I

            If Angle <> 0.0# Then
                ' Rotates the offset by minus Angle into the trap's own frame: with Angle 90 and
                ' offset (0, 1), d is 1 and dI is 0, so the point lands on the positive real axis.
                d = dR * m_CosAngle + dI * m_SinAngle
                dI = dI * m_CosAngle - dR * m_SinAngle
                dR = d
            End If

            'have orbit trap angle
            dAngle = Atan2(dI, dR)

            d = ShapeTransformationSet.ComputeShapeDelta(p.Dwell, dR, dI)
            dR2 = dR * dR
            dI2 = dI * dI
            ' From here dI holds the squared distance from Center, not the imaginary part.
            dI = dR2 + dI2

            If (Solid) Then
                'have orbit trap distance
                If (d = 0.0#) Then
                    ' A zero delta gives the largest Single, so the value stays finite when it is
                    ' cast to Single below.
                    dOr = Single.MaxValue
                Else
                    ' With a squared radius of 1 and a delta of 4, the value is 0.5.
                    dOr = Sqrt(dI / d)
                End If

                'hole
                If (Hole <> 0.0#) Then
                    ' Inside the hole the value becomes 1 + Hole - dOr, above 1, so with Hole 0.2
                    ' a value of 0.1 becomes 1.1. Outside, it is rescaled so the hole edge maps to
                    ' 0, turning 0.6 into 0.5. Without PeakAtHole, values up to 1 are then
                    ' flipped, so 0.8 becomes 0.75 and then 0.25.
                    If (dOr < Hole) Then
                        dOr = 1.0# + Hole - dOr
                    Else
                        dOr = (dOr - Hole) / (1.0# - Hole)
                        If (Not PeakAtHole) Then
                            If (CType(dOr, Single) <= 1.0#) Then dOr = 1.0# - dOr
                        End If
                    End If
                End If
            Else
                Dim den, num As Double
                den = Sqrt(d)
                num = Sqrt(dI)
                dOr = num - den
                If (dOr > 0.0#) Then
                    Dim i As Int32
                    ' CType rounds to the nearest integer, not down. With spacing 0.25 and Count
                    ' 3, a value of 0.6 gives 2 and leaves 0.1, but 0.4 also gives 2 and leaves
                    ' -0.1. Values whose ring number reaches Count are left unchanged.
                    i = CType(dOr / RadialSpacing, Int32)
                    If (i < Count) Then
                        dOr -= RadialSpacing * i
                    End If
                End If
                ' With the default LineWidth of 0.1, an offset of 0.05 becomes 0.5.
                dOr /= LineWidth
            End If

            p.TrapValue = CType(dOr, Single)

            ' Atan2 returns -π to π, so the scaled angle stays within ±32767.
            p.TrapAngle = CType(dAngle * SamplePoint.AngleToShort, Int16)

            ' Index and delta are always cleared, because this trap produces neither.
            p.TrapIndex = 0
            p.TrapDelta = 0

        End Sub

        Public Sub Apply(ByVal z As ComplexNumber, ByVal p As SamplePoint, ByRef trapped() As SamplePoint, ByRef trappedCount As Int32) Implements IOrbitTrap.Apply

        End Sub

        Public ReadOnly Property IsCompositeOrbitTrap() As Boolean Implements IOrbitTrap.IsCompositeOrbitTrap
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property TrappedArrayCount() As Int32 Implements IOrbitTrap.TrappedArrayCount
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Leaf node of the properties tree: it has no children, and it creates a
        ''' ShapeOrbitTrapEditor that receives this same trap instance.
        ''' </summary>
        Friend Class ShapeOrbitTrapEditorNode
            Implements Utilities.IPropertiesEditorNode

            Private m_Trap As ShapeOrbitTrap

            Public Sub New(ByVal trap As ShapeOrbitTrap)
                m_Trap = trap
            End Sub

            Private Function Children() As Utilities.IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
                Return Nothing
            End Function

            Private Function CreateEditor(ByVal container As Utilities.IPropertiesEditorContainer) As Utilities.IPropertiesEditor Implements Utilities.IPropertiesEditorNode.CreateEditor
                Return New ShapeOrbitTrapEditor(container, Me.Label, m_Trap)
            End Function

            Private Function Label() As String Implements Utilities.IPropertiesEditorNode.Label
                Return m_Trap.LongTrapName
            End Function

            Public Function IsInstructionsEditor() As Boolean Implements Utilities.IPropertiesEditorNode.IsInstructionsEditor
                Return False
            End Function

            Public Function HelpPath() As String Implements Utilities.IPropertiesEditorNode.HelpPath
                Return "proppage\otmshp.htm"
            End Function

            Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements Utilities.IPropertiesEditorNode.ReleaseEditor
                editor.Control.Dispose()
            End Sub

        End Class

        ''' <summary>
        ''' Load and Save use these values for missing or default attributes, and new traps start
        ''' from them.
        ''' </summary>
        Private Const Default_Solid As Boolean = False
        Private Const Default_Center As String = "0"
        Private Const Default_Angle As Single = 0.0#
        Private Const Default_Count As Int32 = 1
        Private Const Default_RadialSpacing As Single = 0.25
        Private Const Default_PeakAtHole As Boolean = True
        Private Const Default_Hole As Single = 0.0#
        Private Const Default_LineWidth As Single = 0.1#

        'static values
        Private m_CosAngle As Double
        ''' <summary>
        ''' Set only by Solidify; both stay zero until it runs.
        ''' </summary>
        Private m_SinAngle As Double

        Public Const ElementName As String = "ShapeOrbitTrap"

    End Class

End Namespace
