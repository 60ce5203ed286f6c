Option Explicit On
Option Strict On

Imports MiveNex.Utilities.XMLTools

Namespace MiveNex.FractalTools

  ''' <summary>
  ''' One shape of a ShapeTransformationSet: its type, its arguments R, S and N, and the Delta that
  ''' ComputeShapeDelta leaves for the last point.
  ''' </summary>
  Public Class ShapeTransformation

    ' member data
    Private Const Default_Type As ShapeType = ShapeType.Circle
    ''' <summary>
    ''' These defaults set the initial field values, and Load and Save pass them to LoadAttribute
    ''' and SaveAttribute as the default argument for each attribute.
    ''' </summary>
    Private Const Default_ArgR As Single = 1.0!
    Private Const Default_ArgS As Single = 1.0!
    Private Const Default_ArgN As Single = 1.0!

    ' public member data
    Public Type As ShapeType = Default_Type
    ''' <summary>
    ''' The fields are public and not checked, so any Single, including zero or negative, can be
    ''' stored. Copy and Equals cover exactly these four fields and Type, never Delta.
    ''' </summary>
    Public ArgR As Single = Default_ArgR
    Public ArgS As Single = Default_ArgS
    Public ArgN As Single = Default_ArgN

    ' set by ShapeTransformationSet.ComputeShapeDelta
    Public Delta As Double

    ' element name
    Public Const ElementName As String = "ShapeTransformation"

    '**************************************
    ' enumerations
    '**************************************
    Public Enum ShapeType
      ''' <summary>
      ''' Members take the implicit values 0 to 40 in declaration order. ShapeTypeDescriptors and
      ''' Name index by that value, so a new member needs a descriptor at the same position. For
      ''' example, Diamond is 12, and element 12 of the descriptor array is "Diamond".
      ''' </summary>
      Circle
      Ellipse
      Parabola1A
      Parabola1B
      Parabola2A
      Parabola2B
      HyperbolaA
      HyperbolaB
      Square
      Rectangle
      TriangleA
      TriangleB
      Diamond
      HexagonA
      HexagonB
      OctagonA
      OctagonB
      Astroid
      CardioidA
      CardioidB
      Flower1A
      Flower1B
      Flower2A
      Flower2B
      Flower3A
      Flower3B
      Flower4A
      Flower4B
      Star1A
      Star1B
      Star2A
      Star2B
      GearA
      GearB
      SuperEllipse
      ConicA
      ConicB
      CrossA
      CrossB
      HyperCrossA
      HyperCrossB
    End Enum ' ShapeType definition

    ''' <summary>
    ''' Pairs a display label with the RequiresAngle flag. ToString returns Text, so a descriptor
    ''' shows its label wherever it is displayed through ToString.
    ''' </summary>
    Public Class ShapeTypeDescriptor
      Public Text As String
      Public RequiresAngle As Boolean

      Public Sub New(ByVal text As String, ByVal requiresAngle As Boolean)
        Me.Text = text
        Me.RequiresAngle = requiresAngle
      End Sub

      Public Overrides Function ToString() As String
        Return Me.Text
      End Function
    End Class

    '**************************************
    ' static accessor functions
    '**************************************
    Public Shared Function ShapeTypeDescriptors() As ShapeTypeDescriptor()
      ' The index equals the ShapeType value. RequiresAngle marks the shapes whose delta reads the
      ' point's angle.
      Static descriptors As ShapeTypeDescriptor() = { _
        New ShapeTypeDescriptor("Circle", False), New ShapeTypeDescriptor("Ellipse", True), _
        New ShapeTypeDescriptor("Parabola 1A", True), New ShapeTypeDescriptor("Parabola 1B", True), _
        New ShapeTypeDescriptor("Parabola 2A", True), New ShapeTypeDescriptor("Parabola 2B", True), _
        New ShapeTypeDescriptor("Hyperbola A", True), New ShapeTypeDescriptor("Hyperbola B", True), _
        New ShapeTypeDescriptor("Square", False), New ShapeTypeDescriptor("Rectangle", False), _
        New ShapeTypeDescriptor("Triangle A", False), New ShapeTypeDescriptor("Triangle B", False), _
        New ShapeTypeDescriptor("Diamond", False), _
        New ShapeTypeDescriptor("Hexagon A", False), New ShapeTypeDescriptor("Hexagon B", False), _
        New ShapeTypeDescriptor("Octagon A", False), New ShapeTypeDescriptor("Octagon B", False), _
        New ShapeTypeDescriptor("Astroid", False), _
        New ShapeTypeDescriptor("Cardioid A", True), New ShapeTypeDescriptor("Cardioid B", True), _
        New ShapeTypeDescriptor("Flower 1A", True), New ShapeTypeDescriptor("Flower 1B", True), _
        New ShapeTypeDescriptor("Flower 2A", True), New ShapeTypeDescriptor("Flower 2B", True), _
        New ShapeTypeDescriptor("Flower 3A", True), New ShapeTypeDescriptor("Flower 3B", True), _
        New ShapeTypeDescriptor("Flower 4A", True), New ShapeTypeDescriptor("Flower 4B", True), _
        New ShapeTypeDescriptor("Star 1A", True), New ShapeTypeDescriptor("Star 1B", True), _
        New ShapeTypeDescriptor("Star 2A", True), New ShapeTypeDescriptor("Star 2B", True), _
        New ShapeTypeDescriptor("Gear A", True), New ShapeTypeDescriptor("Gear B", True), _
        New ShapeTypeDescriptor("Super Ellipse", True), _
        New ShapeTypeDescriptor("Conic A", True), New ShapeTypeDescriptor("Conic B", True), _
        New ShapeTypeDescriptor("Cross A", False), New ShapeTypeDescriptor("Cross B", False), _
        New ShapeTypeDescriptor("Hyper Cross A", False), New ShapeTypeDescriptor("Hyper Cross B", False)}
      ' The Static array is built on the first call only. Every caller then gets that same
      ' instance, not a copy, so changing an element affects all later lookups, including Name.
      Return descriptors
    End Function ' ShapeTypeDescriptors definition

    '**************************************
    ' load
    '**************************************
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
      ' The reader must already be positioned on a ShapeTransformation element. Any other element
      ' raises a plain Exception before any field is changed.
      If Not xtr.IsElement(ElementName) Then
        Throw New Exception("bad file format")
      End If
      ' Save writes Type as the enum member name, for example "Ellipse". Renaming an enum member
      ' therefore changes what files contain and what this read must match.
      Type = CType(xtr.LoadAttribute("Type", GetType(ShapeType), Default_Type), ShapeType)
      ArgR = xtr.LoadAttribute("ArgR", Default_ArgR)
      ArgS = xtr.LoadAttribute("ArgS", Default_ArgS)
      ArgN = xtr.LoadAttribute("ArgN", Default_ArgN)
      Return
    End Sub ' Load

    '**************************************
    ' save
    '**************************************
    Friend Sub Save(ByVal xtw As XmlTextWriterEx)
      ' Writes one element with the four settings, each paired with its default. Delta is not
      ' written, because ShapeTransformationSet.ComputeShapeDelta sets it.
      xtw.WriteStartElement(ElementName)
      xtw.SaveAttribute("Type", Type.ToString, Default_Type.ToString)
      xtw.SaveAttribute("ArgR", ArgR, Default_ArgR)
      xtw.SaveAttribute("ArgS", ArgS, Default_ArgS)
      xtw.SaveAttribute("ArgN", ArgN, Default_ArgN)
      xtw.WriteEndElement()
      Return
    End Sub ' Save

    ''' <summary>
    ''' Copies the four settings but leaves Delta as it was. The source must not be Nothing.
    ''' </summary>
    Public Sub Copy(ByVal source As ShapeTransformation)
      Type = source.Type
      ArgR = source.ArgR
      ArgS = source.ArgS
      ArgN = source.ArgN
      Return
    End Sub ' Copy

    ''' <summary>
    ''' This overloads Equals rather than overriding it, so Object.Equals and GetHashCode still use
    ''' reference identity. Collections that rely on them will not see two equal shapes as the same.
    ''' The Single values are compared exactly, Delta is ignored, and a Nothing target raises
    ''' NullReferenceException.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As ShapeTransformation) As Boolean
      Return Type = target.Type AndAlso ArgR = target.ArgR AndAlso ArgS = target.ArgS AndAlso ArgN = target.ArgN
    End Function ' Equals

    ''' <summary>
    ''' Looks up the label by the enum's integer value. Type is a public field, so CType can store a
    ''' value outside 0 to 40, and that value makes this index throw IndexOutOfRangeException.
    ''' </summary>
    Public Function Name() As String
      Return ShapeTypeDescriptors()(CInt(Type)).Text
    End Function ' Name

  End Class ' ShapeTransformation

End Namespace
