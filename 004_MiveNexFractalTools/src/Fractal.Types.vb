' Declares the nested enumerations, structures and delegate types that the Fractal class uses to
' describe the fractal kind, distance and magnitude metrics, orbit reference points, built-in
' iteration formulas and rendering settings. It also declares a group of property-editor nodes.
' Each node answers the IPropertiesEditorNode members: its child nodes, a label, a help page path,
' an editor factory and a release hook. The nodes keep the Fractal, or one of its parts, that they
' were given, and read its current properties when an editor is created.
' AlternateMappingEditorNode picks its children from the current mapping. LSystemEditorNode builds
' its single child once. That child registers its editor with the fractal on first use and reuses
' it by key afterwards.
Imports System.ComponentModel
Imports MiveNex.LSystemTools
Imports MiveNex.Utilities
Imports MiveNex.Geometry

Namespace MiveNex.FractalTools
Partial Public Class Fractal
  ''' <summary>
  ''' Three kinds of fractal. Members get implicit values 0, 1 and 2 in declaration order.
  ''' </summary>
  Public Enum FractalType
    Classic
    Orbital
    LSystem
  End Enum
  ''' <summary>
  ''' Fifteen metric choices with implicit values 0 through 14. MagnitudeValueExpressionMap repeats
  ''' them in the same order, so a cast between the two enumerations keeps matching names for values
  ''' 0 to 14.
  ''' </summary>
  Public Enum DistanceMetricTypes
    X2addY2
    X2
    Y2
    MinX2Y2
    MaxX2Y2
    MinAbsXAbsY
    MaxAbsXAbsY
    AbsXaddAbsY2
    AbsXsubAbsY2
    AbsXaddAbsY
    AbsXsubAbsY
    AbsX3addAbsY3
    AbsX3subAbsY3
    X2subY2
    XmulY
  End Enum
  ''' <summary>
  ''' Values follow declaration order, from Origin = 0 to SecondPreviousOrbitPoint = 2, so inserting
  ''' a member shifts every later value.
  ''' </summary>
  Public Enum AngleReferencePointMap
    Origin
    PreviousOrbitPoint
    SecondPreviousOrbitPoint
  End Enum
  ''' <summary>
  ''' Origin is 0 and PreviousAngleCurrentMagnitude is 3. Any stored or cast integer depends on this
  ''' order.
  ''' </summary>
  Public Enum MagnitudeReferencePointMap
    Origin
    PreviousOrbitPoint
    PreviousMagnitudeCurrentAngle
    PreviousAngleCurrentMagnitude
  End Enum
  ''' <summary>
  ''' The first fifteen members mirror DistanceMetricTypes value for value. MagnitudeExpression is
  ''' the extra member with value 15, for example XmulY is 14 in both enumerations.
  ''' </summary>
  Public Enum MagnitudeValueExpressionMap
    X2addY2
    X2
    Y2
    MinX2Y2
    MaxX2Y2
    MinAbsXAbsY
    MaxAbsXAbsY
    AbsXaddAbsY2
    AbsXsubAbsY2
    AbsXaddAbsY
    AbsXsubAbsY
    AbsX3addAbsY3
    AbsX3subAbsY3
    X2subY2
    XmulY
    MagnitudeExpression
  End Enum
  ''' <summary>
  ''' Private list of built-in iteration formulas, each described by its trailing comment. Values
  ''' are implicit, so a member's position in the list is its integer value.
  ''' </summary>
  Private Enum InlineFractalEquation
    Mandelbrot             ' z^2 + C
    MandelbrotPower        ' z^2 + C^C
    Mandelbar              ' z^2 + barC
    MandelbarPower         ' z^2 + barC^barC
    Lambda                 ' z^2 - C^z      = z^2-C*Exp[log[C]*z]
    Phoenix                ' z^2 + Re[C] + C2*Im[C]      ' Dierk Peitgen & Deter Saupe 1988 page 657 & Paul Derbyshire's paper on the Phoenix Fractal 'z=zre^2 - zimag^2 + cre + y * cimag;  zimag = 2 * zre * zimag + x * cimag + y * cre; '
    PhoenixMap             ' z^2 + c[0] + c[1]*|z|^2 + c[2]*z + c[3]*barz + i*c[4]*|z|^2 + i*c[5]*z + i*C[6]*barz
    Quartet                ' z^2 + cbc^2 +(c)*z + c*c
                           ' Tetration
    Tetrate                ' z^z + c
    SuperTetrate           ' z^((z-1)^((z-1)^((z-1)^(z-1)^(z-1)))) ' uh-oh very sensitive sometimes
                           ' Relaxed Newton's method iteration formulas for:
    Newton4                ' z^4 - 1
    Barnsley1              ' (z^3 - 1)*C / (3*z^2)
    Barnsley2              ' (z^4 - 1)*C / (4*z^3)
    Barnsley3              ' (z^4 - a^2*z^3 - 2*c*z^3 -2*c*4*z - 2*c*2*z + c*c - 1)*C / (4*z^3 - 3*a^2*z^2 - 6*c*z^2 - 2*c*4 - 2*c*2)
                           ' Root Finding Methods (Devaney's Chaos):
    Devaney1               ' = ((A*z^n +B* z^(n-1) ... R)/S( +T)) * C
                           ' Others:
    Devaney2               ' = ((A*z^n +B* z^(n-1) ... R)/S( +T)) * C(z)
    Tricorn                ' conj(z)^2 + c
    Pokorny1               ' z=z-c/(1-Exp[-z^2/c] - z)
    Pokorny2               ' z=z-c/(1-z^2+z^3/c-z)
                           ' Fractal Domains:
    FractalDomains1        ' z = z^2 + c1 + c2*z
    FractalDomains2        ' z = z^2 - z^-1 + c1 + c2*z
    FractalDomains3        ' z = z*Exp[c1+ c2*z]
    FractalDomains4        ' z = z^2 + c1 + c2*z * c3*z^2    'Julia Map
    FractalDomains5        ' z = z^2 - Conjugate[c]
    FractalDomains6        ' z = z*Exp[-az-c]/z^2+c     'Julia
    FractalDomains7        ' z = z^2+ c[0] + c[1]*Cos[c[2]/|z|]
    FractalDomains8        ' z = z^2 + c[1]*Exp[-c[2]*Exp[c[3]*|z|*Exp[i*c[4]/|z|]]] 'Sine
    FractalDomains9        ' z = z^2 + c[1]*Exp[-c[2]*Exp[i*c[4]/|z|]] ' cosine
                           ' More Convergent Maps
    ConvergentMap1         ' z = (1 - az)*Exp[i*c]
    ConvergentMap2         ' z = (1 - az)*Exp[c*|z|]
    ConvergentMap3         ' z = (1 - az)*Exp[i*c/|z|]
    ConvergentMap4         ' z = (1 - az)*Exp[c/z]
    ConvergentMap5         ' z = (1+ az)*Exp[c/(2|z|)]
    ConvergentMap6         ' z = (1+ az)*Exp[ci*|z|^bi/|z|]
    ConvergentMap7         ' z = (1+ az)*Exp[ci*(|z|^bi)/(2*|z|)]
    ConvergentMap8         ' z = (1+ az)*Exp[ci*|z|/(2|z|)]
    ConvergentMap9         ' z = (1+ az)*Exp[ci*(|z|^bi)]
    ConvergentMap10        ' z = (1+ az)*Exp[ci/(2*|z|)]
    ConvergentMap11        ' z = (1+ az)*Exp[c*(|z|^bi)]
    ConvergentMap12        ' z = (1+ az)*Exp[c*(|z|^bi/|z|)]
    ConvergentMap13        ' z = (1+ az)*Exp[c*(|z|^bi)]
    ConvergentMap14        ' z = (1+ az)*Exp[ci/z]
                           ' Biomorph
    Biomorph1              ' z^2 + Re[C] + Im[C]
    Biomorph2              ' z^2 + Re[c] + i*Im[c]
    Biomorph3              ' z^3 + Re[c]
    Biomorph4              ' z^2 + |Re[c]| + i*Im[c]   * 'Clouds'
    Biomorph5              ' z^3 + Re[C] + Im[C]                                      ' also known as Spider
                           ' Biomorph - Trees & Bushes
    BiomorphTree           ' z < r?z^2 + C + i*barC    :   z > r? z^2 + C - i*barC
                           ' Julia Map
    Manowar                ' z = z^2 + z + C
    SqrtZ4                 ' z = z^2 - Sqrt[C]
    Fractovia              ' z = z^2 + C[1]*Cos[C[2]*(z + C[3] +z^2*C[4] + z^3*C[5] + z^4*C[6]]
    Pinwheels              ' z = z^-3 + z^3 - z^-2 - z^2 - z^-1 + z + C
    Volcano                ' z = z^2-z/(z^3+z^2)  + 2-i + C
    JuliaMap1              ' z^2-1 /2*z + C
    JuliaMap2              ' z^2-1 /3*z + C
    JuliaMap3              ' z^2-1 /4*z + C
    JuliaMap4              ' z^2-1 /5*z + C
    JuliaMap5              ' z^2-1 /6*z + C
    JuliaMap6              ' z^2-1 /7*z + C
    JuliaMap7              ' z^2-1 /8*z + C
    JuliaMap8              ' z^2-1 /9*z + C
                           ' Polynomials
    Polynomial1            ' z^n + d1*z^(n-1) + .. + d0 = 0 for c^z=(z^r+...+a0)/(z^s+..+b0)
    Polynomial2            ' z=z-(z^m*c-1)/(c*m*z^(m-1)) = m*z^m-m*z+z-z^(m+1)*c          'Schmitt
                           ' z = P(z)/Q(z)
    CompositeFunction
                           ' Trig
    Trig1
    Trig2
    Trig3
    Trig4
    Trig5
    Trig6
    Trig7
    Trig8
    Trig9
    Trig10
    Trig11
    Trig12
    Trig13
    Trig14
    Trig15  ' get Lenses plus log(Cos(z)) & log(Sin(z)) lenses
    Trig16
    Trig17  ' IBP series
    Exp1
    Exp2
    Exp3
    Exp4
    Exp5
    Exp6
    Exp7
    Exp8
    Exp9
    Exp10
    Exp11
    Exp12
    Exp13 ' 'z=(2*z^3* Log[C]*exp[z] - (z-C)/(3.0*z^2*Log[C]*exp[z] +1
    ZPower1
    ZPower2
    PoissonZ
    Airfoil1
    Airfoil2
    Airfoil3
    Pixel
    ' Leave this at the bottom of this list
    NoMatch

    ''' <summary>
    ''' These members come in pairs: each Horner, Newton and Solver operation has a PlusC variant
    ''' declared right after it.
    ''' </summary>
    HornerEvaluatePolynomial
    HornerEvaluatePolynomialPlusC
    HornerEvaluatePolynomialQuotient
    HornerEvaluatePolynomialQuotientPlusC
    NewtonApplyToPolynomial
    NewtonApplyToPolynomialPlusC
    SolverApplyToPolynomial
    SolverApplyToPolynomialPlusC

  End Enum
  ''' <summary>
  ''' None is 0, GenerateData is 1 and ActivateControllers is 2.
  ''' </summary>
  Public Enum ProcessingMode
    None
    GenerateData
    ActivateControllers
  End Enum
  ''' <summary>
  ''' GenerateSamples is 0 and ProcessImage is 3. Values follow declaration order.
  ''' </summary>
  Public Enum ProcessingStep
    GenerateSamples
    NormalizeData
    MapToImage
    ProcessImage
  End Enum
  ''' <summary>
  ''' Apart from None, a member with value n names an (n+1) by (n+1) grid. For example, Sample3x3
  ''' has value 2, and 2 + 1 = 3.
  ''' </summary>
  Public Enum OverSamplingMode
    None
    Sample2x2
    Sample3x3
    Sample4x4
  End Enum
  ''' <summary>
  ''' Apart from None, a member's box side is 2 raised to its value. For example, Box8x8 has value
  ''' 3, giving 2^3 = 8.
  ''' </summary>
  Public Enum SolidGuessingMode
    None
    Box2x2
    Box4x4
    Box8x8
  End Enum
  ''' <summary>
  ''' Per-point orbit record. As a Structure it is copied on assignment, so changing a field of a
  ''' local copy leaves the original untouched.
  ''' </summary>
  Public Structure OrbitPointInfo
    Public Point As ComplexNumber
    Public OrbitTransformationPoint As ComplexNumber
    Public TriangleMetricPoint As ComplexNumber
    Public TriangleMetricValue As Double
    Public Angle As Double
    Public Value As Double
    Public DistanceToPreviousPoint As Double
    Public AttractorIndex As Double
  End Structure
  ''' <summary>
  ''' Index is an Int16, limited to -32768 through 32767, while Count is a full Integer.
  ''' </summary>
  Public Structure RootInfo
    Public Point As ComplexNumber
    Public Count As Integer
    Public Index As Int16
    Public Angle As Double
    Public Magnitude As Double
  End Structure
  ''' <summary>
  ''' These four handlers share the plain (Object, EventArgs) signature and differ only in name.
  ''' </summary>
  Public Delegate Sub FractalChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Delegate Sub FractalViewChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Delegate Sub CheckModifiedFlagEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Delegate Sub ResetPropertiesEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

  ''' <summary>
  ''' Unlike the handlers above, this one carries an InfoChangedEventArgs payload.
  ''' </summary>
  Public Delegate Sub InfoChangedEventHandler(ByVal sender As Object, ByVal e As InfoChangedEventArgs)

  Partial Friend Class AlternateMappingEditorNode
    Implements MiveNex.Utilities.IPropertiesEditorNode
    ''' <summary>
    ''' Builds the child list from the current Mapping, in two passes. For example,
    ''' TransformedValueMinimum yields a shape node, a transformation array and Properties (three
    ''' children). MinimumValue yields a shape node and Properties. OrbitTrap yields five children.
    ''' </summary>
    Private Function Children() As Utilities.IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
      Dim list As New ArrayList

      ' With Mapping = None nothing is added and the list stays empty.
      If m_AlternateValueInfo.Mapping <> AlternateValueInfo.AlternateMap.None Then

        ' This first Select only adds the shape transformation node. It is separate from the next
        ' Select so that TransformedValueMinimum can match both.
        Select Case m_AlternateValueInfo.Mapping
          Case AlternateValueInfo.AlternateMap.MinimumValue, AlternateValueInfo.AlternateMap.TransformedValueMinimum
            list.Add(New ShapeTransformationSetEditorNode(m_AlternateValueInfo.ShapeTransformationSet))
        End Select

        Select Case m_AlternateValueInfo.Mapping
          ' Instructions delegates to the alternate value's own editor node and gets no Properties
          ' node.
          Case AlternateValueInfo.AlternateMap.Instructions
            list.Add(m_AlternateValueInfo.AlternateValue.Editor(m_Fractal))
          Case AlternateValueInfo.AlternateMap.TransformedValueMinimum, AlternateValueInfo.AlternateMap.TransformedValueAverage

            list.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_AlternateValueInfo.TransformationArray, "Transformation"))
            list.Add(New ProcessingInstructionsProperties.ProcessingInstructionsPropertiesEditorNode(m_AlternateValueInfo.AlternateValueProperties.Instructions.Properties, "Properties"))

          ' Both orbit trap mappings add the trap array, the first transformation array, the
          ' symmetry transformation, the second transformation array and Properties, in that
          ' order.
          Case AlternateValueInfo.AlternateMap.OrbitTrap, AlternateValueInfo.AlternateMap.OrbitTrapMinimum
            list.Add(New OrbitTrapArray.OrbitTrapArrayEditorNode(m_Fractal, m_AlternateValueInfo.OrbitTrapArray, False))
            list.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_AlternateValueInfo.OrbitTrapArray.TransformationArray1, "Transformation 1"))
            list.Add(New Transformation.TransformationEditorNode(m_Fractal, m_AlternateValueInfo.OrbitTrapArray.SymmetryTransformation, "Symmetry Transformation"))
            list.Add(New TransformationArray.TransformationArrayEditorNode(m_Fractal, m_AlternateValueInfo.OrbitTrapArray.TransformationArray2, "Transformation 2"))
            list.Add(New ProcessingInstructionsProperties.ProcessingInstructionsPropertiesEditorNode(m_AlternateValueInfo.AlternateValueProperties.Instructions.Properties, "Properties"))
          ' This branch also catches MinimumValue, which then ends up with its shape node followed
          ' by Properties.
          Case Else
            list.Add(New ProcessingInstructionsProperties.ProcessingInstructionsPropertiesEditorNode(m_AlternateValueInfo.AlternateValueProperties.Instructions.Properties, "Properties"))
        End Select
      End If
      ' The untyped ArrayList is handed to CommonTools.EditorNodeArray to produce the returned
      ' array.
      Return CommonTools.EditorNodeArray(list)
    End Function
    ''' <summary>
    ''' Creates a new editor on each call. Nothing is cached, unlike LSystemInstructionsEditorNode.
    ''' </summary>
    Private Function createEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
      Return New AlternateMappingEditor(container, m_Title, m_AlternateValueInfo)
    End Function

    Private Function label() As String Implements IPropertiesEditorNode.Label
      ' Indexes AlternateMapDescriptors by the integer value of Mapping, so that array must stay
      ' in the same order as the AlternateMap enumeration.
      Return m_Title + ": " + AlternateValueInfo.AlternateMapDescriptors(CInt(m_AlternateValueInfo.Mapping))
    End Function
    Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
      Return False
    End Function
    Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
      Return "proppage\altmap.htm"
    End Function
    ''' <summary>
    ''' Disposes the control of whichever editor is passed in.
    ''' </summary>
    Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
      editor.Control.Dispose()
    End Sub
  End Class
  ''' <summary>
  ''' Leaf node wrapping a ShapeTransformationSet supplied by its creator.
  ''' </summary>
  Friend Class ShapeTransformationSetEditorNode
    Implements IPropertiesEditorNode
    Private m_ShapeTransformationSet As ShapeTransformationSet
    Public Sub New(ByVal shapeTransformationSet As ShapeTransformationSet)
      m_ShapeTransformationSet = shapeTransformationSet
    End Sub
    Private Function children() As IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
      ' Returns Nothing rather than an empty array to mark a leaf.
      Return Nothing
    End Function
    Private Function createEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
      ' The container argument is not used. The node's own label is passed as the editor title.
      Return New ShapeTransformationSetEditor(Label, m_ShapeTransformationSet)
    End Function

    Private Function label() As String Implements IPropertiesEditorNode.Label
      Return "Shape Transformation"
    End Function
    Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
      Return False
    End Function
    Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
      Return "proppage\shptrn.htm"
    End Function
    Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
      editor.Control.Dispose()
    End Sub
  End Class
  ''' <summary>
  ''' Leaf node that edits the fractal's TriangleMetricSet.
  ''' </summary>
  Friend Class TriangleMetricSetEditorNode
    Implements IPropertiesEditorNode
    Private m_Fractal As Fractal
    Public Sub New(ByVal fractal As Fractal)
      m_Fractal = fractal
    End Sub
    Private Function children() As IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
      Return Nothing
    End Function
    Private Function createEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
      ' Reads m_Fractal.TriangleMetricSet when the editor is created, so the editor gets whatever
      ' set the fractal holds at that moment.
      Return New TriangleMetricSetEditor(Label, m_Fractal.TriangleMetricSet)
    End Function

    Private Function label() As String Implements IPropertiesEditorNode.Label
      Return "Triangle Metric"
    End Function
    Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
      Return False
    End Function
    Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
      Return "proppage\trimtr.htm"
    End Function
    Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
      editor.Control.Dispose()
    End Sub
  End Class
  ''' <summary>
  ''' Leaf node whose editor receives the whole Fractal rather than one part of it.
  ''' </summary>
  Friend Class MagnitudeExpressionEditorNode
    Implements IPropertiesEditorNode
    Private m_Fractal As Fractal
    Public Sub New(ByVal f As Fractal)
      m_Fractal = f
    End Sub
    Private Function children() As IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
      Return Nothing
    End Function
    Private Function createEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
      ' The container argument is ignored, as in the other leaf nodes.
      Return New MagnitudeExpressionEditor(Label, m_Fractal)
    End Function


    Private Function label() As String Implements IPropertiesEditorNode.Label
      Return "Magnitude Expression"
    End Function
    Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
      Return False
    End Function
    Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
      Return "proppage\magexp.htm"
    End Function
    Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
      editor.Control.Dispose()
    End Sub
  End Class
  ''' <summary>
  ''' Parent node for L-System settings, with exactly one child for the instructions.
  ''' </summary>
  Friend Class LSystemEditorNode
    Implements IPropertiesEditorNode
    Private m_Fractal As Fractal
    ''' <summary>
    ''' Caches the child array after the first call to Children.
    ''' </summary>
    Private m_Children As IPropertiesEditorNode()
    Public Sub New(ByVal fractal As Fractal)
      m_Fractal = fractal
    End Sub
    Private Function children() As IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
      ' Lazy creation makes later calls return the same LSystemInstructionsEditorNode instance.
      ' That keeps its m_Key, so its registered editor is reused instead of being registered
      ' again.
      If m_Children Is Nothing Then
        m_Children = New IPropertiesEditorNode() {New LSystemInstructionsEditorNode(m_Fractal)}
      End If
      Return m_Children
    End Function
    Private Function createEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
      ' Reads m_Fractal.LSystemProperties at creation time.
      Return New LSystemEditor(Label, m_Fractal.LSystemProperties)
    End Function

    Private Function label() As String Implements IPropertiesEditorNode.Label
      Return "L-System"
    End Function
    Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
      Return False
    End Function
    Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
      Return "proppage\lsys.htm"
    End Function
    Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
      editor.Control.Dispose()
    End Sub
  End Class
  ''' <summary>
  ''' Node whose editor is registered with the fractal once and then reused through the key it was
  ''' given.
  ''' </summary>
  Friend Class LSystemInstructionsEditorNode
    Implements IPropertiesEditorNode
    Private m_Fractal As Fractal
    ''' <summary>
    ''' A value of -1 means no editor has been registered yet. A non-negative value is the key
    ''' returned by AddPropertiesEditor.
    ''' </summary>
    Private m_Key As Integer = -1
    Public Sub New(ByVal fractal As Fractal)
      m_Fractal = fractal
    End Sub
    Private Function children() As IPropertiesEditorNode() Implements Utilities.IPropertiesEditorNode.Children
      Return Nothing
    End Function
    Private Function createEditor(ByVal container As IPropertiesEditorContainer) As IPropertiesEditor Implements IPropertiesEditorNode.CreateEditor
      ' Resolves the list of L-Systems first, then either builds and registers the editor or
      ' resets the registered one.
      Dim tEditor As LSystemInstructionsEditor

      ' Starts from the built-in L-Systems as the default list.
      Dim tBuiltInLSystemArray As LSystemArray = LSystemArray.BuiltInLSystems()
      Dim path As String = m_Fractal.LSystemProperties.Path
      ' An empty path keeps the built-in list without loading a file.
      If (path.Length <> 0) Then
        Dim LSystemArray As New LSystemArray(path)
        LSystemArray.Load()
        ' A file that loads zero entries also falls back to the built-in list.
        If LSystemArray.Count <> 0 Then
          tBuiltInLSystemArray = LSystemArray
        End If
      End If

      ' On the first call, constructs the editor and stores its registration key.
      If m_Key < 0 Then
        tEditor = New LSystemInstructionsEditor(container, label, m_Fractal.LSystem, tBuiltInLSystemArray)
        m_Key = m_Fractal.AddPropertiesEditor(tEditor)
      Else
        ' Later calls fetch the registered editor by key. CType throws InvalidCastException if the
        ' stored editor is not an LSystemInstructionsEditor.
        tEditor = CType(m_Fractal.GetPropertiesEditor(m_Key), LSystemInstructionsEditor)
        ' Reset applies the current container, label, LSystem and list, so a reused editor
        ' reflects the fractal's present state.
        tEditor.Reset(container, label, m_Fractal.LSystem, tBuiltInLSystemArray)
      End If
      Return tEditor
    End Function

    Private Function label() As String Implements IPropertiesEditorNode.Label
      Return "L-System Instructions"
    End Function
    Public Function IsInstructionsEditor() As Boolean Implements IPropertiesEditorNode.IsInstructionsEditor
      Return False
    End Function
    Public Function HelpPath() As String Implements IPropertiesEditorNode.HelpPath
      Return "proppage\lsysed.htm"
    End Function
    ''' <summary>
    ''' Does nothing, which leaves the control undisposed so the registered editor can be fetched
    ''' again by m_Key.
    ''' </summary>
    Public Sub ReleaseEditor(ByVal editor As Utilities.IPropertiesEditor) Implements IPropertiesEditorNode.ReleaseEditor
    End Sub
  End Class

End Class
End Namespace
