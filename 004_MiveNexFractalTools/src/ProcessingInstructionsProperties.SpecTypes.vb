' Defines the nested specification types that describe a processing-instruction property set:
' evaluation specs, enumerations, option maps, pages, option definitions and color sets. Each list
' type wraps an ArrayList and adds a typed default Item property, an ordered element-by-element
' Equals overload, a Copy that fills it with clones of the source's elements, and a Clone that
' builds an empty list sized to Count and then calls Copy. The element types follow the same Copy,
' Equals and Clone pattern, so cloning a top-level list produces new element objects all the way
' down. OptionSpec joins a single option's values, limits and enable/visible conditions with its
' on-screen controls. ColorSet stores a fixed-size color array and can write it as text, read it
' back, and expand it into a complex-number array symbol.
Imports MiveNex.Utilities
Imports MiveNex.ImageTools

Namespace MiveNex.FractalTools
Partial Public Class ProcessingInstructionsProperties
  Implements ICloneable

  Partial Public Class ConstSpecItem
    Implements ICloneable

    ''' <summary>
    ''' Builds a new item from the current Name and Expr, so later edits to either object do not
    ''' reach the other.
    ''' </summary>
    Public Overloads Function Clone() As ConstSpecItem
      Clone = New ConstSpecItem(Name, Expr)
    End Function

    ''' <summary>
    ''' Sends untyped ICloneable calls to the typed Clone, so both routes return the same kind of
    ''' copy.
    ''' </summary>
    Private Overloads Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return Clone()
    End Function
  End Class


  ''' <summary>
  ''' Ordered list of EvalSpec objects. The parameterless constructor only sets an initial capacity
  ''' of 16; the list still grows as items are added.
  ''' </summary>
  Public Class EvalSpecArray
    Inherits ArrayList

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    Public Sub New()
      MyBase.New(16)
    End Sub

    ''' <summary>
    ''' Shadows the untyped indexer and casts on read, so an object of another type added through
    ''' the base ArrayList methods raises InvalidCastException when it is read here.
    ''' </summary>
    Default Public Shadows Property Item(ByVal index As Integer) As EvalSpec
      Get
        Return CType(MyBase.Item(index), EvalSpec)
      End Get
      Set(ByVal value As EvalSpec)
        MyBase.Item(index) = value
      End Set
    End Property

    ''' <summary>
    ''' Takes part in overload resolution only when the argument's static type is EvalSpecArray; it
    ''' does not override Object.Equals, so ArrayList.Contains and IndexOf still compare references.
    ''' A Nothing target throws at target.Count. Two lists holding the same specs in a different
    ''' order are not equal.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As EvalSpecArray) As Boolean
      If Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Not Item(i).Equals(target(i)) Then Return False
      Next i
      Return True
    End Function

    ''' <summary>
    ''' Replaces this list's contents with clones of the source's elements, so the two lists share
    ''' no EvalSpec objects afterward.
    ''' </summary>
    Public Sub Copy(ByVal source As EvalSpecArray)
      ' Clear runs before source.Count is read, so passing this list as its own source leaves it
      ' empty.
      Clear()
      ' Raising the capacity ahead of the loop avoids repeated growth while adding; the capacity
      ' is never reduced.
      If Capacity < source.Count Then Capacity = source.Count
      For i As Integer = 0 To source.Count - 1
        Add(source(i).Clone)
      Next i
    End Sub

    ''' <summary>
    ''' Sizes the new list to Count and then fills it through Copy, so Clone and Copy give the same
    ''' deep result.
    ''' </summary>
    Public Overloads Function Clone() As EvalSpecArray
      Clone = New EvalSpecArray(Count)
      Clone.Copy(Me)
    End Function
  End Class

  ''' <summary>
  ''' One evaluation spec: a Code string plus an ordered list of EvalSpecIdentifier entries.
  ''' </summary>
  Public Class EvalSpec
    Inherits ArrayList

    Public Code As String

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    Public Sub New(ByVal code As String)
      MyBase.New(16)
      Me.Code = code
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As EvalSpecIdentifier
      Get
        Return CType(MyBase.Item(index), EvalSpecIdentifier)
      End Get
      Set(ByVal value As EvalSpecIdentifier)
        MyBase.Item(index) = value
      End Set
    End Property

    ''' <summary>
    ''' Compares Code first and then the identifiers in order. VB string comparison treats Nothing
    ''' and "" as equal, so a spec with no Code matches one with an empty Code.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As EvalSpec) As Boolean
      If Code <> target.Code Then Return False
      If Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Not Item(i).Equals(target(i)) Then Return False
      Next i
      Return True
    End Function

    ''' <summary>
    ''' Copies Code and then replaces the identifier list with clones, following the same
    ''' clear-then-add order as EvalSpecArray.Copy.
    ''' </summary>
    Public Sub Copy(ByVal source As EvalSpec)
      Code = source.Code
      Clear()
      If Capacity < source.Count Then Capacity = source.Count
      For i As Integer = 0 To source.Count - 1
        Add(source(i).Clone)
      Next i
    End Sub

    Public Overloads Function Clone() As EvalSpec
      Clone = New EvalSpec(Count)
      Clone.Copy(Me)
    End Function
  End Class

  ''' <summary>
  ''' Holds a single identifier name inside an EvalSpec.
  ''' </summary>
  Public Class EvalSpecIdentifier
    Implements ICloneable

    Public Name As String

    Public Sub New(ByVal name As String)
      Me.Name = name
    End Sub

    Public Sub Copy(ByVal source As EvalSpecIdentifier)
      Name = source.Name
    End Sub

    ''' <summary>
    ''' Equal when the names match under VB string comparison, where Nothing and "" count as the
    ''' same.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As EvalSpecIdentifier) As Boolean
      Equals = (Name = target.Name)
    End Function

    Public Overloads Function Clone() As EvalSpecIdentifier
      Clone = New EvalSpecIdentifier(Name)
    End Function

    Private Overloads Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return Clone()
    End Function
  End Class

  ''' <summary>
  ''' Ordered list of EnumSpec objects, with a starting capacity of 32 when no capacity is given.
  ''' </summary>
  Public Class EnumSpecArray
    Inherits ArrayList

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    Public Sub New()
      MyBase.New(32)
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As EnumSpec
      Get
        Return CType(MyBase.Item(index), EnumSpec)
      End Get
      Set(ByVal value As EnumSpec)
        MyBase.Item(index) = value
      End Set
    End Property

    Public Overloads Function Equals(ByVal target As EnumSpecArray) As Boolean
      If Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Not Item(i).Equals(target(i)) Then Return False
      Next i
      Return True
    End Function

    ''' <summary>
    ''' Scans from the start and returns True at the first spec whose Name passes StringMatch. If
    ''' the loop finds none, the function ends without a Return and gives Boolean's default, False,
    ''' which is also the result for an empty list.
    ''' </summary>
    Public Function Exists(ByVal name As String) As Boolean
      For i As Integer = 0 To Count - 1
        If StringMatch(name, Item(i).Name) Then Return True
      Next i
    End Function

    Public Sub Copy(ByVal source As EnumSpecArray)
      Clear()
      If Capacity < source.Count Then Capacity = source.Count
      For i As Integer = 0 To source.Count - 1
        Add(source(i).Clone)
      Next i
    End Sub

    Public Overloads Function Clone() As EnumSpecArray
      Clone = New EnumSpecArray(Count)
      Clone.Copy(Me)
    End Function
  End Class


  ''' <summary>
  ''' A named enumeration whose elements are EnumSpecItem entries, with a starting capacity of 64
  ''' when built from a name.
  ''' </summary>
  Public Class EnumSpec
    Inherits ArrayList

    Public Name As String

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    Public Sub New(ByVal name As String)
      MyBase.New(64)
      Me.Name = name
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As EnumSpecItem
      Get
        Return CType(MyBase.Item(index), EnumSpecItem)
      End Get
      Set(ByVal value As EnumSpecItem)
        MyBase.Item(index) = value
      End Set
    End Property

    ''' <summary>
    ''' Equal only when Name, the item count and every item in the same position all match.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As EnumSpec) As Boolean
      If Name <> target.Name Then Return False
      If Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Not Item(i).Equals(target(i)) Then Return False
      Next i
      Return True
    End Function

    Public Sub Copy(ByVal source As EnumSpec)
      Name = source.Name
      Clear()
      If Capacity < source.Count Then Capacity = source.Count
      For i As Integer = 0 To source.Count - 1
        Add(source(i).Clone)
      Next i
    End Sub

    Public Overloads Function Clone() As EnumSpec
      Clone = New EnumSpec(Count)
      Clone.Copy(Me)
    End Function
  End Class

  ''' <summary>
  ''' A single enumeration entry: an internal Name, the Label shown to the user, and a value held
  ''' both as expression text and as a ComplexNumber.
  ''' </summary>
  Public Class EnumSpecItem
    Implements ICloneable

    Public Name As String
    Public Label As String
    ''' <summary>
    ''' Starts as "" so that items built with the two-argument constructor still compare equal on
    ''' ValueExpr.
    ''' </summary>
    Public ValueExpr As String = ""
    Public ValueData As ComplexNumber

    ''' <summary>
    ''' Leaves ValueData at its default, so Equals compares that default value against the other
    ''' item's ValueData.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal label As String)
      MyBase.New()
      Me.Name = name
      Me.Label = label
    End Sub

    Public Sub New(ByVal name As String, ByVal label As String, ByVal valueExpr As String, ByVal valueData As ComplexNumber)
      MyBase.New()
      Me.Name = name
      Me.Label = label
      Me.ValueExpr = valueExpr
      Me.ValueData = valueData
    End Sub

    ''' <summary>
    ''' Returns Label, so anything that shows this object through ToString displays the label and
    ''' not the internal name.
    ''' </summary>
    Public Overrides Function ToString() As String
      ToString = Label
    End Function

    Public Sub Copy(ByVal source As EnumSpecItem)
      Name = source.Name
      Label = source.Label
      ValueExpr = source.ValueExpr
      ' ValueData is assigned, not cloned, in Copy and in Clone alike.
      ValueData = source.ValueData
    End Sub

    Public Overloads Function Equals(ByVal target As EnumSpecItem) As Boolean
      ' Checks the three strings with VB comparison and ValueData with its own Equals; any one
      ' difference makes the result False.
      If Name <> target.Name OrElse Label <> target.Label OrElse ValueExpr <> target.ValueExpr OrElse Not ValueData.Equals(target.ValueData) Then Return False
      Return True
    End Function

    Public Overloads Function Clone() As EnumSpecItem
      Clone = New EnumSpecItem(Name, Label, ValueExpr, ValueData)
    End Function

    Private Overloads Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return Clone()
    End Function
  End Class

  ''' <summary>
  ''' A set of colors stored in a fixed array, with a Count of colors in use and an optional
  ''' CountOption name.
  ''' </summary>
  Public Class ColorSet
    Implements ICloneable

    Public Const MaxColors As Integer = 20
    ''' <summary>
    ''' VB array bounds are inclusive, so the array has MaxColors + 1 slots (0 through 20). Every
    ''' loop in this class stops at Count - 1, so Count must stay within the array's bounds.
    ''' </summary>
    Public Colors(MaxColors) As Color
    Public Count As Integer
    Public FixedCount As Boolean
    Public CountOption As String

    Public Sub New(ByVal count As Integer, Optional ByVal countOption As String = "")
      Me.Count = count
      ' FixedCount is True exactly when no count option is given. A Nothing countOption throws
      ' here, because its Length is read.
      FixedCount = (countOption.Length = 0)
      Me.CountOption = countOption
      ' Sets the first MaxColors slots to white, so colors beyond Count begin as white rather than
      ' empty.
      For i As Integer = 0 To MaxColors - 1
        Colors(i) = Color.White
      Next i
    End Sub

    ''' <summary>
    ''' Copies only the first Count colors; slots at Count and above keep the values this set
    ''' already had.
    ''' </summary>
    Public Sub Copy(ByVal source As ColorSet)
      Count = source.Count
      FixedCount = source.FixedCount
      CountOption = source.CountOption
      For i As Integer = 0 To Count - 1
        Colors(i) = source.Colors(i)
      Next i
    End Sub

    ''' <summary>
    ''' Unlike the list types, this overload returns False for a Nothing target. Colors at or past
    ''' Count are ignored, so sets that differ only in unused slots are equal.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As ColorSet) As Boolean
      If target Is Nothing Then Return False
      If Count <> target.Count Then Return False
      If FixedCount <> target.FixedCount Then Return False
      If CountOption <> target.CountOption Then Return False
      For i As Integer = 0 To Count - 1
        If Not Colors(i).Equals(target.Colors(i)) Then Return False
      Next i
      Return True
    End Function

    ''' <summary>
    ''' Goes through the constructor, so the clone's FixedCount is recomputed from CountOption
    ''' instead of copied. If FixedCount was changed after construction, the clone can differ from
    ''' Copy's result and fail Equals against the original.
    ''' </summary>
    Public Overloads Function Clone() As ColorSet
      Clone = New ColorSet(Count, CountOption)
      For i As Integer = 0 To Count - 1
        Clone.Colors(i) = Colors(i)
      Next i
    End Function

    Private Overloads Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return Clone()
    End Function

    ''' <summary>
    ''' Reads colors(0) to colors(Count - 1) from the caller's array, which must hold at least Count
    ''' entries.
    ''' </summary>
    Public Sub ResetColors(ByVal colors() As Color)
      For i As Integer = 0 To Count - 1
        Me.Colors(i) = colors(i)
      Next i
    End Sub

    ''' <summary>
    ''' Writes one "ffffff" per color, joined by commas, so a Count of 3 gives
    ''' "ffffff,ffffff,ffffff" and a Count of 0 gives "".
    ''' </summary>
    Public Function DefaultString() As String
      Dim value As String
      value = ""
      For i As Integer = 0 To Count - 1
        If i <> 0 Then value &= ","
        value &= "ffffff"
      Next i
      Return value
    End Function

    ''' <summary>
    ''' Reuses a single ImageRGB to turn each color into hex text and joins the results with commas
    ''' in color order; the result has the same comma layout as DefaultString.
    ''' </summary>
    Public Function ConvertToString() As String
      Dim value As String = ""
      Dim c As New ImageRGB
      For i As Integer = 0 To Count - 1
        c.Color = Colors(i)
        If i <> 0 Then value &= ","
        value &= c.ToHexString(False)
      Next i
      Return value
    End Function

    ''' <summary>
    ''' Splits the text on commas and parses each part into the next color slot, stopping with False
    ''' at the first part that StringToImageRGB rejects.
    ''' </summary>
    Public Function InitializeFromString(ByVal value As String) As Boolean
      Dim parts() As String = Split(value, ",")
      Dim c As New ImageRGB
      ' Count is set before any part is parsed. After a False return, Count already reflects the
      ' new text and the colors before the failing part are already overwritten. Text with more
      ' parts than the array holds throws once i passes the last slot.
      Count = parts.Length
      For i As Integer = 0 To Count - 1
        If Not StringToImageRGB(parts(i), c) Then Return False
        Colors(i) = c.Color
      Next i
      Return True
    End Function

    ''' <summary>
    ''' Builds an array symbol named "Color " + name + "[]" and stores four ComplexNumber entries
    ''' per color, at indexes i*4 through i*4+3; ArrayDim1 is set to Count.
    ''' </summary>
    Public Function GenerateSymbol(ByVal name As String) As ComplexExpr.ComplexSymbol
      Dim s As String = "Color " & name & "[]"
      Dim sym As ComplexExpr.ComplexSymbol
      sym = ComplexExpr.CreateComplexSymbol(s, False)
      ' The upper bound is Count * 4, so the array has Count * 4 + 1 elements; the loop writes the
      ' first Count * 4.
      Dim dat(Count * 4) As ComplexNumber
      Dim j As Integer
      sym.ArrayData = dat
      sym.ArrayDim1 = Count
      For i As Integer = 0 To Count - 1
        j = i * 4
        ' Each channel is scaled from 0-255 to 0.0-1.0 and stored in the real part only, with 1.0
        ' in the fourth entry. A color of (255, 128, 0) gives 1.0, about 0.50196, 0.0 and 1.0.
        dat(j).R = Me.Colors(i).R / 255.0#
        dat(j + 1).R = Me.Colors(i).G / 255.0#
        dat(j + 2).R = Me.Colors(i).B / 255.0#
        dat(j + 3).R = 1.0#
      Next i
      Return sym
    End Function
  End Class


  ''' <summary>
  ''' Ordered list of OptionMap objects; Exists and the other members work the same way as in
  ''' EnumSpecArray.
  ''' </summary>
  Public Class OptionMapArray
    Inherits ArrayList

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    Public Sub New()
      MyBase.New(16)
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As OptionMap
      Get
        Return CType(MyBase.Item(index), OptionMap)
      End Get
      Set(ByVal value As OptionMap)
        MyBase.Item(index) = value
      End Set
    End Property

    Public Overloads Function Equals(ByVal target As OptionMapArray) As Boolean
      If Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Not Item(i).Equals(target(i)) Then Return False
      Next i
      Return True
    End Function

    Public Function Exists(ByVal name As String) As Boolean
      For i As Integer = 0 To Count - 1
        If StringMatch(name, Item(i).Name) Then Return True
      Next i
    End Function

    Public Sub Copy(ByVal source As OptionMapArray)
      Clear()
      If Capacity < source.Count Then Capacity = source.Count
      For i As Integer = 0 To source.Count - 1
        Add(source(i).Clone)
      Next i
    End Sub

    Public Overloads Function Clone() As OptionMapArray
      Clone = New OptionMapArray(Count)
      Clone.Copy(Me)
    End Function
  End Class

  ''' <summary>
  ''' A named map that holds an array of option names (OptionName) and a list of OptionMapItem rows.
  ''' </summary>
  Public Class OptionMap
    Inherits ArrayList

    Public Name As String
    Public OptionName() As String
    Public OptionCount As Integer

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    Public Sub New()
      MyBase.New(64)
    End Sub

    ''' <summary>
    ''' OptionCount is taken from the array's length, so opts must not be Nothing. The capacity-only
    ''' constructors leave OptionName as Nothing and OptionCount as 0.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal opts() As String)
      MyBase.New(64)
      Me.Name = name
      Me.OptionName = opts
      OptionCount = OptionName.Length
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As OptionMapItem
      Get
        Return CType(MyBase.Item(index), OptionMapItem)
      End Get
      Set(ByVal value As OptionMapItem)
        MyBase.Item(index) = value
      End Set
    End Property

    ''' <summary>
    ''' Compares Name, then the option names pairwise with StringMatch, then the items in order. The
    ''' option-name loop runs to this map's OptionCount and reads target.OptionName by the same
    ''' index, so the target's array must be at least that long.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As OptionMap) As Boolean
      If Name <> target.Name Then Return False
      If OptionCount <> target.OptionCount Then Return False
      For i As Integer = 0 To OptionCount - 1
        If Not StringMatch(OptionName(i), target.OptionName(i)) Then Return False
      Next i
      If Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Not Item(i).Equals(target(i)) Then Return False
      Next i
      Return True
    End Function

    Public Sub Copy(ByVal source As OptionMap)
      Name = source.Name
      ' Gives this map its own copy of the name array. A source whose OptionName is Nothing throws
      ' here.
      OptionName = CType(source.OptionName.Clone, String())
      OptionCount = source.OptionCount ' Should always be the same as OptionName.Length !!
      Clear()
      If Capacity < source.Count Then Capacity = source.Count
      For i As Integer = 0 To source.Count - 1
        Add(source(i).Clone)
      Next i
    End Sub

    Public Overloads Function Clone() As OptionMap
      Clone = New OptionMap(Count)
      Clone.Copy(Me)
    End Function
  End Class


  ''' <summary>
  ''' One row of an option map: an internal Name, a display Label, and an array of value strings
  ''' whose length is kept in Count.
  ''' </summary>
  Public Class OptionMapItem
    Implements ICloneable

    Public Name As String
    Public Label As String
    Public Value() As String
    Public Count As Integer

    Public Sub New(ByVal name As String, ByVal label As String, ByVal value() As String)
      MyBase.New()
      Me.Name = name
      Me.Label = label
      Me.Value = value
      ' Count is set from the array's length here; Copy takes Count from the source rather than
      ' recomputing it.
      Me.Count = value.Length
    End Sub

    Public Overrides Function ToString() As String
      ToString = Label
    End Function

    Public Sub Copy(ByVal source As OptionMapItem)
      Name = source.Name
      Label = source.Label
      Value = source.Value ' IF BOTH DEFINE THIS ITEM, THEY WILL SHARE THE STRING!!!!
      Count = source.Count
    End Sub

    Public Overloads Function Equals(ByVal target As OptionMapItem) As Boolean
      ' Stops early on a different Name, Label or Count, then compares the values position by
      ' position, so the same strings in another order count as different.
      If Name <> target.Name OrElse Label <> target.Label OrElse Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Value(i) <> target.Value(i) Then Return False
      Next i
      Return True
    End Function

    Public Overloads Function Clone() As OptionMapItem
      ' Unlike Copy, Clone passes a cloned Value array, so the new item can change its entries
      ' without touching the original's.
      Clone = New OptionMapItem(Name, Label, CType(Value.Clone, String()))
    End Function

    Private Overloads Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return Clone()
    End Function
  End Class

  ''' <summary>
  ''' Ordered list of PageSpec objects; the page most recently added is treated as the current one.
  ''' </summary>
  Public Class PageSpecArray
    Inherits ArrayList

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    Public Sub New()
      MyBase.New(16)
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As PageSpec
      Get
        Return CType(MyBase.Item(index), PageSpec)
      End Get
      Set(ByVal value As PageSpec)
        MyBase.Item(index) = value
      End Set
    End Property

    Public Overloads Function Equals(ByVal target As PageSpecArray) As Boolean
      If Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Not Item(i).Equals(target(i)) Then Return False
      Next i
      Return True
    End Function

    Public Function Exists(ByVal name As String) As Boolean
      For i As Integer = 0 To Count - 1
        If StringMatch(name, Item(i).Name) Then Return True
      Next i
    End Function

    Public Sub Copy(ByVal source As PageSpecArray)
      Clear()
      If Capacity < source.Count Then Capacity = source.Count
      For i As Integer = 0 To source.Count - 1
        Add(source(i).Clone)
      Next i
    End Sub

    Public Overloads Function Clone() As PageSpecArray
      Clone = New PageSpecArray(Count)
      Clone.Copy(Me)
    End Function

    ''' <summary>
    ''' Creates a page named "Properties" on first use, so the result is never Nothing, and returns
    ''' the last page in the list. Adding a page therefore makes it current.
    ''' </summary>
    Public Function CurrentPage() As PageSpec
      If Count = 0 Then Add(New PageSpec("Properties"))
      CurrentPage = Item(Count - 1)
    End Function
  End Class

  ''' <summary>
  ''' One page record: an optional Parent name, the page Name, a Count, and two evaluation flags.
  ''' </summary>
  Public Class PageSpec
    Implements ICloneable
    Public Parent As String
    Public Name As String
    Public Count As Integer
    ''' <summary>
    ''' Both flags start False in every constructor and are carried over by Copy and Clone.
    ''' </summary>
    Public EnabledExprEvalRequired As Boolean = False
    Public VisibleExprEvalRequired As Boolean = False

    Public Sub New()
      MyBase.New()
      Parent = Nothing
      Name = Nothing
      Count = 0
    End Sub

    Public Sub New(ByVal name As String)
      MyBase.New()
      Parent = Nothing
      Me.Name = name
      Count = 0
    End Sub

    Public Sub New(ByVal parent As String, ByVal name As String)
      MyBase.New()
      Me.Parent = parent
      Me.Name = name
      Count = 0
    End Sub

    Public Sub Copy(ByVal source As PageSpec)
      Parent = source.Parent
      Name = source.Name
      Count = source.Count
      EnabledExprEvalRequired = source.EnabledExprEvalRequired
      VisibleExprEvalRequired = source.VisibleExprEvalRequired
    End Sub

    ''' <summary>
    ''' Compares only Parent, Name and Count; the two evaluation flags are not part of equality.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As PageSpec) As Boolean
      If Parent <> target.Parent OrElse Name <> target.Name OrElse Count <> target.Count Then Return False
      Return True
    End Function

    Public Overloads Function Clone() As PageSpec
      Clone = New PageSpec()
      Clone.Copy(Me)
    End Function

    Private Overloads Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return Clone()
    End Function
  End Class


  ''' <summary>
  ''' Ordered list of OptionSpec objects, with a starting capacity of 256 when no capacity is given.
  ''' </summary>
  Public Class OptionSpecArray
    Inherits ArrayList

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    Public Sub New()
      MyBase.New(256)
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As OptionSpec
      Get
        Return CType(MyBase.Item(index), OptionSpec)
      End Get
      Set(ByVal value As OptionSpec)
        MyBase.Item(index) = value
      End Set
    End Property

    Public Overloads Function Equals(ByVal target As OptionSpecArray) As Boolean
      If Count <> target.Count Then Return False
      For i As Integer = 0 To Count - 1
        If Not Item(i).Equals(target(i)) Then Return False
      Next i
      Return True
    End Function

    ''' <summary>
    ''' Returns True for the first option whose Name passes StringMatch, or False by default once
    ''' the loop finishes.
    ''' </summary>
    Public Function Exists(ByVal name As String) As Boolean
      For i As Integer = 0 To Count - 1
        If StringMatch(name, Item(i).Name) Then Return True
      Next i
    End Function

    Public Sub Copy(ByVal source As OptionSpecArray)
      Clear()
      If Capacity < source.Count Then Capacity = source.Count
      For i As Integer = 0 To source.Count - 1
        Add(source(i).Clone)
      Next i
    End Sub

    Public Overloads Function Clone() As OptionSpecArray
      Clone = New OptionSpecArray(Count)
      Clone.Copy(Me)
    End Function
  End Class

  Partial Public Class OptionSpec
    Implements ICloneable

    Public PageName As String = "" ' Page on which control resides
    Public Name As String = "" ' Unique Identifier ("Name")
    Public [Type] As OptionSpecType = OptionSpecType.ComplexOption ' Type of option
    Public Size As OptionSpecSize = OptionSpecSize.Medium
    Public Caption As String = "" ' Display name ("Label")
    Public Details As String = "" ' More detailed explanation of this option
    Public DefaultString As String = "0" ' Initial value
    Public CurrentString As String = "0" ' Current value
    Public DefaultValue As ComplexNumber ' Initial value
    Public CurrentValue As ComplexNumber ' Current value
    ''' <summary>
    ''' Infinite defaults leave the range open until limits are set.
    ''' </summary>
    Public MinValue As Double = Double.NegativeInfinity
    Public MaxValue As Double = Double.PositiveInfinity
    Public AllowMinValue As Boolean = True
    Public AllowMaxValue As Boolean = True
    Public EnabledExpr As String = "" ' Expression used to evaluate "Enabled" state of this option
    Public EnabledInline As Boolean = False
    Public EnabledComparisonOption As Integer = 0
    Public EnabledComparisonOperator As ComparisonOperator = ComparisonOperator.EqualTo
    Public EnabledComparisonValue As Double = 0.0#
    Public VisibleExpr As String = "" ' Expression used to evaluate "Visible" state of this option
    Public VisibleInline As Boolean = False
    Public VisibleComparisonOption As Integer = 0
    Public VisibleComparisonOperator As ComparisonOperator = ComparisonOperator.EqualTo
    Public VisibleComparisonValue As Double = 0.0#
    ''' <summary>
    ''' These fields hold names as plain strings, so a copied option still points at the same named
    ''' map, enumeration or function set.
    ''' </summary>
    Public FunctionSet As String = ""
    Public OptionMap As String = ""
    Public EnumSpec As String = ""
    Public EnumIndex As String = ""
    Public EnumArray As String = ""
    Public Hint As String = ""
    ''' <summary>
    ''' Stays Nothing unless the option carries colors; IsDefault requires it to be set for
    ''' color-set options.
    ''' </summary>
    Public Colors As ColorSet = Nothing
    ''' <summary>
    ''' The control fields and IsVisible are runtime state: Copy, Clone and Equals all ignore them,
    ''' so a clone starts with no controls and IsVisible True.
    ''' </summary>
    Public Control As Control
    Public CaptionControl As Control
    Public DetailsControl As Control
    Public PreviewControl As Control
    Public IsVisible As Boolean = True

    ''' <summary>
    ''' Copies every definition field in declaration order; the ComplexNumber values are assigned
    ''' directly.
    ''' </summary>
    Public Sub Copy(ByVal source As OptionSpec)
      PageName = source.PageName
      Name = source.Name
      Type = source.Type
      Size = source.Size
      Caption = source.Caption
      Details = source.Details
      DefaultString = source.DefaultString
      CurrentString = source.CurrentString
      DefaultValue = source.DefaultValue
      CurrentValue = source.CurrentValue
      MinValue = source.MinValue
      MaxValue = source.MaxValue
      AllowMinValue = source.AllowMinValue
      AllowMaxValue = source.AllowMaxValue
      EnabledExpr = source.EnabledExpr
      EnabledInline = source.EnabledInline
      EnabledComparisonOption = source.EnabledComparisonOption
      EnabledComparisonOperator = source.EnabledComparisonOperator
      EnabledComparisonValue = source.EnabledComparisonValue
      VisibleExpr = source.VisibleExpr
      VisibleInline = source.VisibleInline
      VisibleComparisonOption = source.VisibleComparisonOption
      VisibleComparisonOperator = source.VisibleComparisonOperator
      VisibleComparisonValue = source.VisibleComparisonValue
      FunctionSet = source.FunctionSet
      OptionMap = source.OptionMap
      EnumSpec = source.EnumSpec
      EnumIndex = source.EnumIndex
      EnumArray = source.EnumArray
      Hint = source.Hint
      ' Clones the ColorSet rather than sharing it, so changing the copy's colors leaves the
      ' source unchanged.
      If source.Colors Is Nothing Then
        Colors = Nothing
      Else
        Colors = source.Colors.Clone
      End If
    End Sub

    ''' <summary>
    ''' Compares all definition fields with a single short-circuit OrElse chain, which stops at the
    ''' first difference; the ComplexNumber values use their own Equals.
    ''' </summary>
    Public Overloads Function Equals(ByVal target As OptionSpec) As Boolean
      If PageName <> target.PageName OrElse Name <> target.Name OrElse Type <> target.Type OrElse Size <> target.Size OrElse Caption <> target.Caption _
          OrElse Details <> target.Details OrElse DefaultString <> target.DefaultString OrElse CurrentString <> target.CurrentString OrElse Not DefaultValue.Equals(target.DefaultValue) OrElse _
          Not CurrentValue.Equals(target.CurrentValue) OrElse MinValue <> target.MinValue OrElse MaxValue <> target.MaxValue OrElse AllowMinValue <> target.AllowMinValue OrElse AllowMaxValue <> target.AllowMaxValue OrElse _
          EnabledExpr <> target.EnabledExpr OrElse EnabledInline <> target.EnabledInline OrElse EnabledComparisonOption <> target.EnabledComparisonOption OrElse EnabledComparisonOperator <> target.EnabledComparisonOperator OrElse EnabledComparisonValue <> target.EnabledComparisonValue OrElse _
          VisibleExpr <> target.VisibleExpr OrElse VisibleInline <> target.VisibleInline OrElse VisibleComparisonOption <> target.VisibleComparisonOption OrElse VisibleComparisonOperator <> target.VisibleComparisonOperator OrElse VisibleComparisonValue <> target.VisibleComparisonValue OrElse _
          FunctionSet <> target.FunctionSet OrElse OptionMap <> target.OptionMap OrElse EnumSpec <> target.EnumSpec OrElse EnumIndex <> target.EnumIndex OrElse EnumArray <> target.EnumArray OrElse Hint <> target.Hint Then Return False
      ' Two options with no ColorSet are equal here; when only this option has one,
      ' ColorSet.Equals returns False because the target is Nothing.
      If Colors Is Nothing Then
        Return (target.Colors Is Nothing)
      Else
        Return Colors.Equals(target.Colors)
      End If
    End Function

    Public Overloads Function Clone() As OptionSpec
      Clone = New OptionSpec()
      Clone.Copy(Me)
    End Function

    Private Overloads Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
      Return Clone()
    End Function

    ''' <summary>
    ''' Picks the comparison by option type: complex options compare their current and default text
    ''' with StringMatch, color-set options compare the ColorSet's text form with DefaultString, and
    ''' all other types compare CurrentValue with DefaultValue.
    ''' </summary>
    Public Function IsDefault() As Boolean
      Select Case Me.Type
        Case OptionSpecType.ComplexOption
          Return StringMatch(CurrentString, DefaultString)
        Case OptionSpecType.ColorSetOption
          ' Colors must not be Nothing here. A set of two colors is compared as text such as
          ' "ffffff,ffffff" when ConvertToString gives that form.
          Return StringMatch(Colors.ConvertToString, DefaultString)
        Case Else
          Return CurrentValue.Equals(DefaultValue)
      End Select
    End Function
  End Class


End Class
End Namespace
