' Holds the settings used to draw an L-system: source path, order, line width, margin, rotation,
' quality flag and colour gradient. Every field starts from a private default constant. Copy is
' the single place that transfers settings, and Clone is built on it. Load and Save read and write
' one XML element named ElementName with each setting as an attribute and the gradient as a nested
' element. The path is written relative and read back as a full path.
Imports System.IO
Imports MiveNex.Utilities.TextTools
Imports MiveNex.Utilities.RandomTools
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.ImageTools
Imports MiveNex.Geometry
Imports MiveNex.Utilities
Imports LSystemTools

Namespace MiveNex.FractalTools
Public Class LSystemProperties
    Implements ICloneable

#Region " Private details "

    Private Shared Default_Path As String = ProductInfo.MyFile("Examples.l")
    Private Const Default_Order As Integer = 2
    Private Const Default_LineWidth As Single = 0.01
    Private Const Default_Margin As Single = 0.1
    Private Const Default_Rotation As RotationType = RotationType.Angle0
    Private Const Default_HighQuality As Boolean = True
    ''' <summary>
    ''' Instances take Default_Gradient.Clone rather than referring to this shared default object
    ''' directly.
    ''' </summary>
    Private Shared Default_Gradient As Gradient = GradientArray.BuiltInGradients()(0)

#End Region 'Private details

#Region " Public details "

    'settings
    Public Path As String = Default_Path
    Public Order As Integer = Default_Order
    Public LineWidth As Single = Default_LineWidth
    Public Margin As Single = Default_Margin
    Public Rotation As RotationType = Default_Rotation
    Public HighQuality As Boolean = Default_HighQuality
    Public Gradient As Gradient = Default_Gradient.Clone

    Public Overloads Sub Solidify(ByVal f As Fractal)
        m_Fractal = f
        Gradient.Solidify(ImageTools.ColorTools.EightBitColorSpace)
    End Sub

    ''' <summary>
    ''' Value fields are assigned directly. The gradient is copied into this instance's existing
    ''' Gradient object, so the Gradient reference itself never changes.
    ''' </summary>
    Public Sub Copy(ByVal source As LSystemProperties)
        Path = source.Path
        Order = source.Order
        LineWidth = source.LineWidth
        Margin = source.Margin
        Rotation = source.Rotation
        HighQuality = source.HighQuality
        Gradient.Copy(source.Gradient)
    End Sub

    ''' <summary>
    ''' Declared Overloads rather than Overrides, so Object.Equals and GetHashCode keep their
    ''' default behaviour. The gradients are compared through Gradient.Equals.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As LSystemProperties) As Boolean
        With Me
            If .Path <> target.Path OrElse _
            .Order <> target.Order OrElse _
            .LineWidth <> target.LineWidth OrElse _
            .Margin <> target.Margin OrElse _
            .Rotation <> target.Rotation OrElse _
            .HighQuality <> target.HighQuality OrElse _
            Not .Gradient.Equals(target.Gradient) Then
                Return False
            End If
            Return True
        End With
    End Function

    ''' <summary>
    ''' Starts from an instance holding all defaults, then Copy overwrites every setting.
    ''' </summary>
    Public Overloads Function Clone() As LSystemProperties
        Dim cp As New LSystemProperties
        cp.Copy(Me)
        Return cp
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    'serialization
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
        ' The reader must already be positioned on this element, or loading stops with an
        ' exception.
        If Not xtr.IsElement(ElementName) Then Throw New Exception("bad file format")

        ' Any missing attribute falls back to its default. The path, saved in relative form, is
        ' expanded here back to a full path.
        Path = GlobalState.FullPathToMyFile(xtr.LoadAttribute("Path", Default_Path))
        Order = xtr.LoadAttribute("Order", Default_Order)
        LineWidth = xtr.LoadAttribute("LineWidth", Default_LineWidth)
        Margin = xtr.LoadAttribute("Margin", Default_Margin)
        ' Rotation is parsed by enum type, matching the enum name that Save writes.
        Rotation = CType(xtr.LoadAttribute("Rotation", GetType(RotationType), Default_Rotation), RotationType)
        HighQuality = xtr.LoadAttribute("HighQuality", Default_HighQuality)

        ' The first Read moves past the element's attributes to the nested gradient element. The
        ' second Read steps on from wherever Gradient.Load leaves the reader.
        xtr.Read()
        Gradient.Load(xtr)
        xtr.Read()
    End Sub
    Friend Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        xtw.WriteAttributeString("Path", GlobalState.RelativePathToMyFile(Path)) 'store as relative path
        xtw.SaveAttribute("Order", Order, Default_Order)
        xtw.SaveAttribute("LineWidth", LineWidth, Default_LineWidth)
        xtw.SaveAttribute("Margin", Margin, Default_Margin)
        ' Saved as the enum name, for example "Angle90", not as its number.
        xtw.SaveAttribute("Rotation", Rotation.ToString, Default_Rotation.ToString)
        xtw.SaveAttribute("HighQuality", HighQuality, Default_HighQuality)

        ' The gradient must be the first child element, because Load expects it right after the
        ' start element.
        Gradient.Save(xtw)
        xtw.WriteEndElement()
    End Sub
    Public Const ElementName As String = "LSystemProperties"

#End Region 'Public details

#Region " Rotation "

    ''' <summary>
    ''' The enum values 0 to 3 match the positions in RotationTypeDescriptors, which gives "90" for
    ''' Angle90.
    ''' </summary>
    Public Enum RotationType
        Angle0 'index 0 
        Angle90 'index 1
        Angle180 'index 2
        Angle270 'index 3
    End Enum

    ''' <summary>
    ''' The Static array is created once, and the same instance is returned on every call. Changing
    ''' an entry would therefore affect all later callers.
    ''' </summary>
    Public Shared Function RotationTypeDescriptors() As String()
        Static descriptors() As String = New String() _
            {"0", "90", "180", "270"}
        Return descriptors
    End Function

#End Region 'Rotation

    Private m_Fractal As Fractal

End Class
End Namespace
