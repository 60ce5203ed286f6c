Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools

	Public Class KochTriangleOrbitTrap
		Inherits CurveOrbitTrap

        ' defaults
        Private Const Default_Depth As Integer = 3
        ''' <summary>
        ''' With this default a new trap, or a file without a Style attribute, builds the
        ''' outward-pointing snowflake described at Solidify.
        ''' </summary>
        Private Const Default_Style As KochTriangleOrbitTrap.GenerationStyle = KochTriangleOrbitTrap.GenerationStyle.Expand

        ' properties
        Public Depth As Integer
		Public Style As GenerationStyle

		''' <summary>
		''' The values 0 to 3 line up with the indices of GenerationStyleDescriptors, so a style can
		''' be shown as descriptors(CInt(style)).
		''' </summary>
		Enum GenerationStyle
			Expand
			Contract
            Alternate1
            Alternate2
        End Enum

        Shared Function GenerationStyleDescriptors() As String()
            ' The Static array is filled on the first call only, and every later call returns that
            ' same array instance.
            Static descriptors() As String
            If descriptors Is Nothing Then
                Dim arr(3) As String
                arr(0) = "Expand"
                arr(1) = "Contract"
                arr(2) = "Alternate (Out/In)"
                arr(3) = "Alternate (In/Out)"
                descriptors = arr
            End If
            Return descriptors
        End Function

        ' for internal calculations
        Private m_PointCount As Integer
		Private m_Point() As PointR
		''' <summary>
		''' m_Count is the write cursor into m_Point; GenerateTriangleSide fills it, and it must be
		''' reset to 0 before each build.
		''' </summary>
		Private m_Count As Integer

        ' construction and properties
        Public Sub New()
            MyBase.New("Koch Triangle")
            Depth = Default_Depth
            Style = Default_Style
        End Sub

        Public Overrides ReadOnly Property XMLElementName() As String
			Get
                Return ElementName
			End Get
		End Property
		Public Const ElementName As String = "KochTriangleOrbitTrap"

		' saving and loading
		Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
			' Anything other than a KochTriangleOrbitTrap element is rejected with an exception
			' rather than loaded partially.
			If xtr.IsElement(ElementName) Then

				' load attributes of parent
				LoadCurveAttributes(xtr)

				' load our attributes
				Depth = xtr.LoadAttribute("Depth", Default_Depth)
				' Style is read back through the enum type, matching the name string that Save
				' writes.
				Style = CType(xtr.LoadAttribute("Style", GetType(GenerationStyle), Default_Style), GenerationStyle)
			Else
				Throw New Exception("bad file format")
			End If
		End Sub
		Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)

			' open the element
            xtw.WriteStartElement(ElementName)

            ' save the parent attributes
            SaveCurveAttributes(xtw)

            ' save our attributes
            xtw.SaveAttribute("Depth", Depth, Default_Depth)
			' Defaults are passed along with the values, so unchanged Depth and Style may be left
			' out of the file, and Load restores the same defaults.
			xtw.SaveAttribute("Style", Style.ToString(), Default_Style.ToString())

			' close the element
            xtw.WriteEndElement()
		End Sub

		' string methods
		Public Overrides Function ToString() As String
			Return Me.LongTrapName
        End Function

        ' copying
        Public Overloads Sub Copy(ByVal source As KochTriangleOrbitTrap)

            ' copy parent members
            MyBase.Copy(source)

            ' copy this level members
            Me.Depth = source.Depth
            Me.Style = source.Style
        End Sub

        ' equality
        Public Overloads Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
            If TypeOf target Is KochTriangleOrbitTrap Then
                Dim sot As KochTriangleOrbitTrap = CType(target, KochTriangleOrbitTrap)
                ' The CurveOrbitTrap overload compares the inherited curve settings; Depth and
                ' Style must also match for the traps to be equal.
                If Not Me.Equals(CType(sot, CurveOrbitTrap)) OrElse _
                Me.Depth <> sot.Depth OrElse _
                Me.Style <> sot.Style Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function

        ' clone method
        Public Overrides Function Clone() As CurveOrbitTrap
            ' Clone goes through Copy, so any member added to Copy is cloned too.
            Dim sot As New KochTriangleOrbitTrap
            sot.Copy(Me)
            Return sot
        End Function

        ' editor node
        Public Overloads Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
            Return New KochTriangleOrbitTrapEditorNode(Me)
        End Function
		Friend Class KochTriangleOrbitTrapEditorNode
			Implements IPropertiesEditorNode

            Private m_Trap As KochTriangleOrbitTrap
			Public Sub New(ByVal trap As KochTriangleOrbitTrap)
                m_Trap = trap
			End Sub

			' IPropertiesEditorNode
			Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
				' Returning Nothing makes this node a leaf with no child editors.
				Return Nothing
			End Function
			Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
                Return New KochTriangleOrbitTrapEditor(Me.Label, m_Trap)
			End Function
			Private Function Label() As String Implements IPropertiesEditorNode.Label
                Return m_Trap.LongTrapName
			End Function
            Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
                Return False
            End Function
            Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
                Return "proppage\otmkt.htm"
            End Function
            Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements MiveNex.Utilities.IPropertiesEditorNode.ReleaseEditor
                ' The editor control created by CreateEditor is disposed here when the editor is
                ' released.
                editor.Control.Dispose()
            End Sub
		End Class

		' create the needed coordinates for drawing
        Public Overrides Sub Solidify(ByVal f As Fractal)

            ' create koch curve
            m_PointCount = CInt(3 * 4 ^ Depth)
            m_Count = 0
            ' Only segment end points are stored; each side starts at the point the previous side
            ' ended on, so the count holds no duplicates.
            ReDim m_Point(m_PointCount - 1)
            Dim basis() As PointR = BaseTriangle()
            GenerateTriangleSide(basis(0), basis(1), Me.Depth - 1)
            GenerateTriangleSide(basis(1), basis(2), Me.Depth - 1)
            GenerateTriangleSide(basis(2), basis(0), Me.Depth - 1)

            ' convert the point to a collection
            Me.Initialize()
            ' All m_PointCount points built above are handed to the base class as one curve.
            Me.AddCurve(m_Point, m_PointCount, True, CornerStyles.Round, 1, 0, ComplexZero, 0, 0, -1)

        End Sub
        Private Sub GenerateTriangleSide(ByVal pBeg As PointR, ByVal pEnd As PointR, ByVal depth As Integer)

            ' create side of the Koch triangle
            If depth < 0 Then

                ' just put the point
                m_Point(m_Count) = pEnd
                m_Count += 1

            Else

                ' decide whether we need to expand or contract triangle for this side
                Dim expand As Boolean
                ' The base triangle runs counterclockwise, so the clockwise turn used when expand
                ' is False puts the bump outside the triangle. For Alternate1 the top level has
                ' Me.Depth - depth = 1, which gives False (outward), and then levels alternate;
                ' Alternate2 is the reverse.
                Select Case Me.Style
                    Case GenerationStyle.Expand
                        expand = False
                    Case GenerationStyle.Contract
                        expand = True
                    Case GenerationStyle.Alternate1
                        expand = ((Me.Depth - depth) Mod 2) = 0
                    Case GenerationStyle.Alternate2
                        expand = ((Me.Depth - depth) Mod 2) <> 0
                End Select

                ' create the middle elements for the next level down
                Dim P2 As PointR = PointR.VectorPoint(pBeg, pEnd, 1 / 3)
                Dim P4 As PointR = PointR.VectorPoint(pBeg, pEnd, 2 / 3)
                Dim P3 As PointR = PointR.VectorPoint(pBeg, pEnd, 1 / 2)

                ' create the auxiliary point
                Dim V As PointR = PointR.VectorPoint(P3, P4, Math.Sqrt(3))
                ' Working on the offset from P3 lets the swap below rotate about P3: (x, y)
                ' becomes (-y, x), counterclockwise, or (y, -x), clockwise.
                V.Subtract(P3)
                If expand Then
                    Dim temp As Double = V.X
                    V.X = -V.Y
                    V.Y = temp

                Else
                    Dim temp As Double = -V.X
                    V.X = V.Y
                    V.Y = temp
                End If
                V.Add(P3)
                Dim P5 As PointR = V

                ' recursive call on next level down
                GenerateTriangleSide(pBeg, P2, depth - 1)
                GenerateTriangleSide(P2, P5, depth - 1)
                GenerateTriangleSide(P5, P4, depth - 1)
                GenerateTriangleSide(P4, pEnd, depth - 1)

            End If
        End Sub
		Private Function BaseTriangle() As PointR()
			Dim basis(2) As PointR
			For i As Integer = 0 To 2
				' The corners sit on the unit circle at 0, 120 and 240 degrees: (1, 0), (-0.5,
				' 0.866) and (-0.5, -0.866), in counterclockwise order.
				Dim angle As Double = 2 * Math.PI / 3 * i
				basis(i).X = Math.Cos(angle)
				basis(i).Y = Math.Sin(angle)
			Next
			Return basis
		End Function

	End Class

End Namespace
