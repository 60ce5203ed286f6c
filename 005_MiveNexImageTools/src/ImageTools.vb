' Manages image textures that are referenced by file path, loaded through a shared cache, and
' sampled with bilinear filtering that wraps around the edges. A TextureArray holds Texture items
' and loads or saves their paths as XML, but reading XML only records paths. Solidify must run
' before ImageRgb or ImagePreview is used: it copies the items into the Texture() array, loads
' each image through TextureCache and sets the sizes. A file that cannot be loaded gets a shared
' 100x100 substitute image, and its m_Ok flag is set to False. TextureCache keys images by
' lowercased path, so textures whose paths differ only in case share one pixel array.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports MiveNex.FSKMath
Imports MiveNex.Drawing2D
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports System.Math
#Region "TextureArray"
Public Class Texture
    Implements ICloneable

#Region "Public variables"
    Public m_Path As String
    Public m_Name As String
    Public m_Image(,) As ImageRGB
    ''' <summary>
    ''' m_Image is indexed as (row y, column x), so m_YSize comes from dimension 0 and m_XSize from
    ''' dimension 1. The path-and-image constructor also sets both sizes.
    ''' </summary>
    Public m_XSize As Integer  'These will get set by TextureArray.Solidify
    Public m_YSize As Integer
    Public m_Ok As Boolean 'True if texture loaded successfully
#End Region

#Region "Public constants"
    Public Const ElementName As String = "Texture"
#End Region

    Public Sub New()

    End Sub

    ''' <summary>
    ''' If image is Nothing, the sizes stay 0 until Solidify runs.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal image(,) As ImageRGB, ByVal ok As Boolean)
        m_Path = path
        m_Name = System.IO.Path.GetFileNameWithoutExtension(m_Path)
        m_Image = image
        m_Ok = ok
        If Not m_Image Is Nothing Then
            m_YSize = m_Image.GetUpperBound(0) + 1
            m_XSize = m_Image.GetUpperBound(1) + 1
        End If
    End Sub

    ''' <summary>
    ''' Only the Path attribute is read, and it is resolved to a full path. The image itself is not
    ''' loaded until Solidify.
    ''' </summary>
    Friend Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            m_Path = GlobalState.FullPathToMyFile(xtr.LoadAttribute("Path", ""))
            m_Name = System.IO.Path.GetFileNameWithoutExtension(m_Path)
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    ''' <summary>
    ''' The path is written relative, so it is the reverse of the full-path resolution done in Load.
    ''' </summary>
    Public Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        xtw.WriteAttributeString("Path", GlobalState.RelativePathToMyFile(m_Path))
        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The clone gets the same pixel array reference, not a copy, so changing pixels through one
    ''' texture affects the other.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New Texture(m_Path, m_Image, m_Ok)
    End Function

    ''' <summary>
    ''' Paths are compared case-insensitively, which matches how TextureCache lowercases its keys.
    ''' </summary>
    Public Overloads Function Equals(ByVal obj As Texture) As Boolean
        Return (String.Compare(m_Path, obj.m_Path, True) = 0)
    End Function

#Region "Overloads"
    Public Overrides Function ToString() As String
        If m_Ok Then
            Return m_Name
        Else
            Return m_Name & " [error loading file]"
        End If
    End Function
#End Region

    ''' <summary>
    ''' A failed load falls back to one shared placeholder image. The placeholder is built on first
    ''' need and filled with ImageRGB(255,255,255).
    ''' </summary>
    Public Sub Solidify()
        m_Image = TextureCache.LoadImage(m_Path)
        If m_Image Is Nothing Then
            If imageOnError Is Nothing Then
                imageOnError = MiveNex.ImageTools.ImageRGB.CreateImage(100, 100)
                MiveNex.ImageTools.ImageRGB.SetImage(imageOnError, New ImageRGB(255, 255, 255))
            End If
            m_Image = imageOnError
            m_Ok = False
        Else
            m_Ok = True
        End If
        m_YSize = m_Image.GetUpperBound(0) + 1
        m_XSize = m_Image.GetUpperBound(1) + 1
    End Sub

    Public Shared Function Load(ByVal path As String) As Texture
        Dim image(,) As ImageRGB = TextureCache.LoadImage(path)
        If Not image Is Nothing Then
            Return New Texture(path, image, True)
        Else
            Return Nothing
        End If
    End Function

#Region "Render"
    ''' <summary>
    ''' Coordinates wrap modulo 1 before scaling. For example, with m_XSize=4 and x=1.3, the
    ''' fractional part is 0.3, which scales to 1.2, giving xMin=1, xMax=2 and xFrac=0.2. With
    ''' x=-0.1, x-Floor(x) is 0.9, which scales to 3.6, giving xMin=3, xMax=4 (wrapped to 0) and
    ''' xFrac=0.6.
    ''' </summary>
    Public Function ImageRgb(ByVal x As Double, ByVal y As Double) As ImageRGB
        Dim xMin As Integer
        Dim xMax As Integer
        Dim xFrac As Double
        ' Floor of infinity is infinity, and subtracting the two would give NaN, so infinite
        ' inputs are pinned to pixel 0 instead.
        If Double.IsInfinity(x) Then
            xMin = 0
            xMax = 0
            xFrac = 0.0
        Else
            x -= Floor(x)
            x *= m_XSize
            xMin = Round(Floor(x))
            ' This can happen when x-Floor(x) rounds up to exactly 1.0 in double precision, for
            ' example when x=-1e-20. The scaled value then equals m_XSize and would index out of
            ' bounds.
            If xMin >= m_XSize Then
                xMin = 0
                xMax = 0
                xFrac = 0.0
            Else
                xMax = xMin + 1
                If xMax = m_XSize Then xMax = 0
                xFrac = x - xMin
            End If
        End If

        Dim yMin As Integer
        Dim yMax As Integer
        Dim yFrac As Double
        If Double.IsInfinity(y) Then
            yMin = 0
            yMax = 0
            yFrac = 0.0
        Else
            y -= Floor(y)
            y *= m_YSize
            yMin = Round(Floor(y))
            If yMin >= m_YSize Then
                yMin = 0
                yMax = 0
                yFrac = 0.0
            Else
                yMax = yMin + 1
                If yMax = m_YSize Then yMax = 0
                yFrac = y - yMin
            End If
        End If

        ' The first digit of each name is the row (y) and the second is the column (x). The four
        ' weights below sum to 1.
        Dim c00 As ImageRGB = m_Image(yMin, xMin)
        Dim c10 As ImageRGB = m_Image(yMax, xMin)
        Dim c01 As ImageRGB = m_Image(yMin, xMax)
        Dim c11 As ImageRGB = m_Image(yMax, xMax)

        Dim xFracNeg As Double = 1.0 - xFrac
        Dim yFracNeg As Double = 1.0 - yFrac

        Dim r As Double = yFracNeg * xFracNeg * c00.Red + yFrac * xFracNeg * c10.Red + yFracNeg * xFrac * c01.Red + yFrac * xFrac * c11.Red
        Dim g As Double = yFracNeg * xFracNeg * c00.Green + yFrac * xFracNeg * c10.Green + yFracNeg * xFrac * c01.Green + yFrac * xFrac * c11.Green
        Dim b As Double = yFracNeg * xFracNeg * c00.Blue + yFrac * xFracNeg * c10.Blue + yFracNeg * xFrac * c01.Blue + yFrac * xFrac * c11.Blue
        Dim a As Double = yFracNeg * xFracNeg * c00.Alpha + yFrac * xFracNeg * c10.Alpha + yFracNeg * xFrac * c01.Alpha + yFrac * xFrac * c11.Alpha


        ' CByte rounds each channel to the nearest whole number.
        Dim imc As New ImageRGB(CByte(r), CByte(g), CByte(b), CByte(a))
        Return imc
    End Function
    ''' <summary>
    ''' This array is shared by every Texture whose file failed to load.
    ''' </summary>
    Private Shared imageOnError As ImageRGB(,)

    ''' <summary>
    ''' Scales the image to fit inside xSize by ySize while keeping its aspect ratio. For example, a
    ''' 200x100 image in a 50x50 box has 200*50 &gt; 100*50, so xFrac=1 and yFrac=0.5, giving a
    ''' 50x25 bitmap. The result is Nothing if no bitmap could be created.
    ''' </summary>
    Public Function ImagePreview(ByVal xSize As Integer, ByVal ySize As Integer) As Bitmap
        Dim b As Image = MiveNex.ImageTools.ImageRGB.CreateBitmap(m_Image, False)
        If Not b Is Nothing Then
            Dim xFrac As Double
            Dim yFrac As Double
            If m_XSize * ySize > m_YSize * xSize Then
                xFrac = 1.0
                yFrac = m_YSize * xSize / (m_XSize * ySize)
            Else
                xFrac = m_XSize * ySize / (m_YSize * xSize)
                yFrac = 1.0
            End If
            Dim bm As New Bitmap(b, CInt(xSize * xFrac), CInt(ySize * yFrac))
            ' The scaled Bitmap is a separate image, so the intermediate one can be disposed.
            b.Dispose()
            Return bm
        End If
        Return Nothing
    End Function
#End Region

    Public Shared Clipboard As New ObjectClipboard

End Class

Public Class TextureArray
    Inherits ArrayList

#Region "Public constants"
    Public Const ElementName As String = "TextureArray"
#End Region

#Region "Public variables"
    Private m_FileName As String
    ''' <summary>
    ''' This array is filled only by Solidify. It holds the same Texture objects as the list.
    ''' </summary>
    Public Texture() As Texture
    Public TextureCount As Integer
#End Region

    Public Sub New()
        m_FileName = "My Textures"
    End Sub

    Public Sub New(ByVal fileName As String)
        m_FileName = fileName
    End Sub

    Private Sub LoadXML(Optional ByVal fileName As String = "", Optional ByVal stream As System.IO.Stream = Nothing)
        XMLTools.Load(ElementName, fileName, stream, New LoadElement(AddressOf Load))
    End Sub

    ''' <summary>
    ''' The existing contents are replaced. Texture children are read until the closing element, and
    ''' any other node throws.
    ''' </summary>
    Public Sub Load(ByVal xtr As XmlTextReaderEx)
        If xtr.IsElement(ElementName) Then
            Clear()
            If Not xtr.IsEmptyElement Then
                While xtr.Read
                    If xtr.IsElement(MiveNex.ImageTools.Texture.ElementName) Then
                        Dim newTexture As New Texture
                        newTexture.Load(xtr)
                        Add(newTexture)
                    ElseIf xtr.IsEndElement Then
                        Exit While
                    Else
                        Throw New Exception("bad file format")
                    End If
                End While
            End If
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    ''' <summary>
    ''' Without a name, this writes to the file name given to the constructor, which defaults to "My
    ''' Textures".
    ''' </summary>
    Public Sub Save()
        Save(m_FileName)
    End Sub

    Public Sub Save(ByVal fileName As String)
        XMLTools.Save(ElementName, fileName, New SaveElement(AddressOf Save))
    End Sub

    Public Sub Save(ByVal xtw As XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        For n As Integer = 0 To Me.Count - 1
            Me(n).Save(xtw)
        Next
        xtw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Each Texture object is cloned, but the clones still share pixel arrays with the source
    ''' textures.
    ''' </summary>
    Public Sub Copy(ByVal source As TextureArray)
        Clear()
        For n As Integer = 0 To source.Count - 1
            Add(source(n).Clone)
        Next
    End Sub

    ''' <summary>
    ''' The comparison depends on order: the items are compared position by position by path.
    ''' </summary>
    Public Overloads Function Equals(ByVal t As TextureArray) As Boolean
        If Count <> t.Count Then Return False
        For n As Integer = 0 To Count - 1
            If Not Me(n).Equals(t(n)) Then Return False
        Next
        Return True
    End Function

    Public Function Clone() As TextureArray
        Dim t As New TextureArray
        t.Copy(Me)
        Return t
    End Function

    ''' <summary>
    ''' CType throws if an object that is not a Texture was added through the base ArrayList.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As Texture
        Get
            Return CType(MyBase.Item(index), Texture)
        End Get
        Set(ByVal Value As Texture)
            MyBase.Item(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' For an empty list, ReDim with -1 produces a zero-length array and the loop does not run.
    ''' </summary>
    Public Sub Solidify()
        TextureCount = Count
        ReDim Me.Texture(TextureCount - 1)
        For n As Integer = 0 To TextureCount - 1
            Me.Texture(n) = Me(n)
            Me.Texture(n).Solidify()
        Next
    End Sub
End Class
#End Region

#Region "TextureCache"
Public Class TextureCache
    Public Shared Event Cleared()

    ''' <summary>
    ''' Keys are lowercased paths and values are pixel arrays shared by every texture that loads
    ''' them.
    ''' </summary>
    Private Shared m_Cache As New Hashtable(100)

    ''' <summary>
    ''' Textures that already hold arrays keep them. Only later loads re-read from disk.
    ''' </summary>
    Public Shared Sub Clear()
        m_Cache.Clear()
        RaiseEvent Cleared()
    End Sub

    Public Shared Function LoadImage(ByVal path As String) As ImageRGB(,)
        Dim p As String = path.ToLower
        If m_Cache.Contains(p) Then
            Return CType(m_Cache(p), ImageRGB(,))
        Else
            Dim image(,) As ImageRGB = ImageRGB.LoadImage(path)
            ' Only successful loads are cached, so a path that fails is retried on every call.
            If Not image Is Nothing Then m_Cache.Add(path.ToLower, image)
            Return image
        End If
    End Function
End Class
#End Region
