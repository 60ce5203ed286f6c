' Describes an orbit trap made of rose curves. It keeps the rose parameters, writes them as XML
' attributes and reads them back, and supports copy, comparison, cloning and an editor node.
' Solidify calls Initialize and then GenerateCurves. For each of Curves curves, GenerateCurves
' produces points with Rose or RoseParallel. It registers them through the inherited AddCurve,
' either as one curve or, when PointStep exceeds 1, as several interleaved subsets. MergeMode
' decides the index passed to AddCurve for each curve.
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools

  Public Class RoseOrbitTrap
    Inherits CurveOrbitTrap

#Region " Constants & Fields "
    ''' <summary>
    ''' These defaults feed the field initializers, the fallbacks in Load and the defaults passed to
    ''' Save, so changing one changes how a missing attribute is read.
    ''' </summary>
    Private Const Default_Points As Integer = 200
    Private Const Default_PointStep As Integer = 1
    Private Const Default_Numerator As Integer = 3
    Private Const Default_Denominator As Integer = 1
    Private Const Default_Radius As Single = 1.0!
    Private Const Default_Curves As Integer = 1
    Private Const Default_CurveK0 As Single = 0.0!
    Private Const Default_CurveK1 As Single = 0.0!
    Private Const Default_MergeMode As MergeModes = MergeModes.Blend

    ''' <summary>
    ''' Points is the point count given to AddCurve per curve, and PointStep is the interleave
    ''' stride. CurveK0 to CurveK1 is the range spread over Curves values of the r given to
    ''' RoseParallel.
    ''' </summary>
    Public Points As Integer = Default_Points
    Public PointStep As Integer = Default_PointStep
    Public Numerator As Integer = Default_Numerator
    Public Denominator As Integer = Default_Denominator
    Public Radius As Single = Default_Radius
    Public Curves As Integer = Default_Curves
    Public CurveK0 As Single = Default_CurveK0
    Public CurveK1 As Single = Default_CurveK1
    Public MergeMode As MergeModes = Default_MergeMode
#End Region

    Public Sub New()
      MyBase.New("Rose")
    End Sub

#Region " File Input/Output "
    Public Const ElementName As String = "RoseOrbitTrap"
    Public Overrides ReadOnly Property XMLElementName() As String
      Get
        Return ElementName
      End Get
    End Property

    Public Overrides Sub Load(ByVal xtr As XmlTextReaderEx)
      ' The reader must be on a RoseOrbitTrap element, or an exception is thrown. The base
      ' attributes are read before this class's own.
      If xtr.IsElement(ElementName) Then
        LoadCurveAttributes(xtr)
        Points = xtr.LoadAttribute("Points", Default_Points)
        ' The literal 1 here equals Default_PointStep, which Save passes. Load and Save must pass the
        ' same default for each attribute.
        PointStep = xtr.LoadAttribute("PointStep", 1)
        Numerator = xtr.LoadAttribute("Numerator", Default_Numerator)
        Denominator = xtr.LoadAttribute("Denominator", Default_Denominator)
        Radius = xtr.LoadAttribute("Radius", Default_Radius)
        Curves = xtr.LoadAttribute("Curves", Default_Curves)
        CurveK0 = xtr.LoadAttribute("CurveK0", Default_CurveK0)
        CurveK1 = xtr.LoadAttribute("CurveK1", Default_CurveK1)
        ' MergeMode is read back as an enum value but saved as its name string.
        MergeMode = DirectCast(xtr.LoadAttribute("MergeMode", GetType(MergeModes), Default_MergeMode), MergeModes)

      Else
        Throw New Exception("bad file format")
      End If
    End Sub

    Public Overrides Sub Save(ByVal xtw As XmlTextWriterEx)
      xtw.WriteStartElement(ElementName)

      SaveCurveAttributes(xtw)
      xtw.SaveAttribute("Points", Points, Default_Points)
      xtw.SaveAttribute("PointStep", PointStep, Default_PointStep)
      xtw.SaveAttribute("Numerator", Numerator, Default_Numerator)
      xtw.SaveAttribute("Denominator", Denominator, Default_Denominator)
      xtw.SaveAttribute("Radius", Radius, Default_Radius)
      xtw.SaveAttribute("Curves", Curves, Default_Curves)
      xtw.SaveAttribute("CurveK0", CurveK0, Default_CurveK0)
      xtw.SaveAttribute("CurveK1", CurveK1, Default_CurveK1)
      xtw.SaveAttribute("MergeMode", MergeMode.ToString(), Default_MergeMode.ToString())

      xtw.WriteEndElement()
    End Sub
#End Region

#Region " Import/Copy/Clone/Equals/Compare "
    Public Overrides Function ToString() As String
      Return LongTrapName
    End Function

    ''' <summary>
    ''' Copies the base part first, then each field of this class.
    ''' </summary>
    Public Overloads Sub Copy(ByVal source As RoseOrbitTrap)
      MyBase.Copy(source)
      Points = source.Points
      PointStep = source.PointStep
      Numerator = source.Numerator
      Denominator = source.Denominator
      Radius = source.Radius
      Curves = source.Curves
      CurveK0 = source.CurveK0
      CurveK1 = source.CurveK1
      MergeMode = source.MergeMode
    End Sub

    Public Overloads Overrides Function Equals(ByVal target As IOrbitTrap) As Boolean
      If TypeOf target Is RoseOrbitTrap Then
        Dim trap As RoseOrbitTrap = DirectCast(target, RoseOrbitTrap)
        ' The base part is compared through the CurveOrbitTrap overload. Any target that is not a
        ' RoseOrbitTrap returns False.
        If Not Equals(DirectCast(trap, CurveOrbitTrap)) _
        OrElse Points <> trap.Points _
        OrElse PointStep <> trap.PointStep _
        OrElse Numerator <> trap.Numerator _
        OrElse Denominator <> trap.Denominator _
        OrElse Radius <> trap.Radius _
        OrElse Curves <> trap.Curves _
        OrElse CurveK0 <> trap.CurveK0 _
        OrElse CurveK1 <> trap.CurveK1 _
        OrElse MergeMode <> trap.MergeMode Then
          Return False
        End If
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Builds a fresh trap with default values and overwrites every field through Copy.
    ''' </summary>
    Public Overrides Function Clone() As CurveOrbitTrap
      Dim trap As New RoseOrbitTrap
      trap.Copy(Me)
      Return trap
    End Function
#End Region

#Region " IFractalPropertiesEditor Members "
    Public Overrides Function Editor(ByVal f As Fractal) As IPropertiesEditorNode
      Return New RoseOrbitTrapEditorNode(Me)
    End Function
#End Region

#Region " Trap Button "
    Friend Class RoseOrbitTrapEditorNode
      Implements IPropertiesEditorNode

      Private m_Trap As RoseOrbitTrap

      Public Sub New(ByVal trap As RoseOrbitTrap)
        m_Trap = trap
      End Sub

      ''' <summary>
      ''' Nothing means this node has no child nodes.
      ''' </summary>
      Private Function Children() As IPropertiesEditorNode() Implements IPropertiesEditorNode.Children
        Return Nothing
      End Function

      Private Function CreateEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
        Return New RoseOrbitTrapEditor(Label(), m_Trap)
      End Function

      Private Function Label() As String Implements IPropertiesEditorNode.Label
        Return m_Trap.LongTrapName
      End Function

      Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
        Return False
      End Function

      Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
        Return "proppage\otmros.htm"
      End Function

      ''' <summary>
      ''' Disposes the control of the editor that CreateEditor made.
      ''' </summary>
      Public Sub ReleaseEditor(ByVal editor As IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
        editor.Control.Dispose()
      End Sub
    End Class
#End Region

#Region " Calculations "
    ''' <summary>
    ''' Initialize always runs before GenerateCurves adds curves; the fractal argument is not read.
    ''' </summary>
    Public Overrides Sub Solidify(ByVal f As Fractal)
      Initialize()
      GenerateCurves()
    End Sub

    Private Sub GenerateCurves()
      Dim dR As Double
      ' dR spreads Curves values evenly from CurveK0 to CurveK1. Example: Curves = 3, CurveK0 = 0,
      ' CurveK1 = 1 gives r = 0, 0.5, 1. Curves = 1 uses only CurveK0 and avoids dividing by zero.
      If (Curves = 1) Then
        dR = 0
      Else
        dR = (CurveK1 - CurveK0) / (Curves - 1)
      End If

      Dim k As Integer
      For k = 0 To Curves - 1
        Dim r As Double = CurveK0 + dR * k
        Dim p0() As PointR
        If (r = 0) Then
          'Use faster fixed radius generator
          Dim c As New Rose(Numerator, Denominator, Radius)
          ' Points + 1 points are generated, but AddCurve and the interleaving below read only the
          ' first Points of them.
          p0 = c.GenerateCurve(Points + 1)
        Else
          Dim c As New RoseParallel(Numerator, Denominator, Radius, r)
          p0 = c.GenerateCurve(Points + 1)
        End If
        ' With PointStep = 1 the whole array becomes a single curve.
        If (PointStep = 1) Then
          'Only generate each point once.
          Dim Index As Integer = 0
          ' The index is k for NewAbove and Curves − k − 1 for NewBelow, and stays 0 for any other
          ' mode such as Blend. Example: Curves = 3 with NewBelow gives 2, 1, 0.
          Select Case MergeMode
            Case MergeModes.NewAbove
              Index = k
            Case MergeModes.NewBelow
              Index = Curves - k - 1
          End Select
          AddCurve(p0, Points, True, CornerStyles.Round, 1.0#, 0.0#, ComplexConstants.ComplexZero, Index, k, -1)
        Else
          GenerateCurves(p0, 1.0!, k)
        End If
      Next k
    End Sub

    ''' <summary>
    ''' Splits the points into PointStep curves, each holding every PointStep-th point. Example:
    ''' Points = 6, PointStep = 2 adds {p0(0), p0(2), p0(4)} and then {p0(1), p0(3), p0(5)}.
    ''' </summary>
    Private Sub GenerateCurves(ByVal p0() As PointR, ByVal scale As Single, ByVal index As Integer)
      Dim tempP(Points - 1) As PointR
      Dim i As Integer
      Dim Source As Integer = 0
      Dim pass As Integer = 0
      Dim Dest As Integer = 0
      Dim Curve As Integer = 0
      Select Case MergeMode
        Case MergeModes.NewAbove
          Curve = index
        Case MergeModes.NewBelow
          Curve = Curves - index - 1
      End Select
      For i = 0 To Points - 1
        'Interleave points. (Points MOD PointStep) = 0
        tempP(Dest) = p0(Source + pass)
        Dest += 1
        ' Source wraps to 0 after a full stride through the points. That ends one pass: the
        ' collected points become a curve, and pass shifts the next pass by one point.
        Source = (Source + PointStep) Mod Points
        If (Source = 0) Then
          AddCurve(tempP, Dest, True, CornerStyles.Round, scale, 0.0#, ComplexConstants.ComplexZero, Curve, index, -1)
          Dest = 0
          pass += 1
        End If
      Next i
    End Sub
#End Region

  End Class
End Namespace
