Imports System.IO
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports MiveNex.FractalTools
Imports Xunit

''' <summary>
''' The object collections, their file format and the fractal file, run as the program runs them:
''' a Home folder with the example data files, built-in sets from the embedded files, renders
''' through GenerateFractalImage.
''' </summary>
<Collection("FractalTools")>
Public Class ModelTests

  ''' <summary>
  ''' This is the same setup as in EditorTests, with ComplexExpr.Key called first. Both classes
  ''' share the FractalTools collection, so their tests do not run in parallel.
  ''' </summary>
  Private Shared Sub Prepare()
    ComplexExpr.Key()
    ProductInfo.ResetProductHome(TestHome.Folder)
    Fractal.SetupDataFiles()
  End Sub

  ''' <summary>
  ''' With no file, returns an accessor over the built-in set of that kind; with a file, builds a
  ''' new array on it and loads it with LoadXML. Both transformation kinds share one array type,
  ''' told apart by the TransformationType passed in, and both alternate-value kinds load into
  ''' AlternateValueArray. Any unknown kind falls through to orbital master controllers.
  ''' </summary>
  Private Shared Function Collection(ByVal kind As String, Optional ByVal file As String = Nothing) As IObjectAccessor
    Select Case kind
      Case "FractalEquations"
        If file Is Nothing Then Return New FractalEquation.ObjectAccessor(FractalEquationArray.BuiltInEquations())
        Dim a As New FractalEquationArray(file) : a.LoadXML() : Return New FractalEquation.ObjectAccessor(a)
      Case "OrbitalEquations"
        If file Is Nothing Then Return New OrbitalEquation.ObjectAccessor(OrbitalEquationArray.BuiltInEquations())
        Dim a As New OrbitalEquationArray(file) : a.LoadXML() : Return New OrbitalEquation.ObjectAccessor(a)
      Case "Transformations", "SymmetryTransformations"
        Dim t As Transformation.TransformationType = If(kind = "Transformations", Transformation.TransformationType.Basic, Transformation.TransformationType.Symmetry)
        If file Is Nothing Then Return New Transformation.ObjectAccessor(If(kind = "Transformations", TransformationArray.BuiltInTransformations(), TransformationArray.BuiltInSymmetryTransformations()))
        Dim a As New TransformationArray(t, file) : a.LoadXML() : Return New Transformation.ObjectAccessor(a)
      Case "AlternateValues", "AlternateValueProperties"
        If file Is Nothing Then Return New AlternateValue.ObjectAccessor(If(kind = "AlternateValues", AlternateValueArray.BuiltInAlternateValues(), AlternateValueArray.BuiltInAlternateValueProperties()))
        Dim a As New AlternateValueArray(file) : a.LoadXML() : Return New AlternateValue.ObjectAccessor(a)
      Case "OrbitTraps"
        If file Is Nothing Then Return New OrbitTrapInstructions.ObjectAccessor(OrbitTrapInstructionsArray.BuiltInOrbitTraps())
        Dim a As New OrbitTrapInstructionsArray(file) : a.LoadXML() : Return New OrbitTrapInstructions.ObjectAccessor(a)
      Case "ClassicControllers"
        If file Is Nothing Then Return New ClassicController.ObjectAccessor(ClassicControllerArray.BuiltInControllers())
        Dim a As New ClassicControllerArray(file) : a.LoadXML() : Return New ClassicController.ObjectAccessor(a)
      Case "ClassicMasterControllers"
        If file Is Nothing Then Return New ClassicMasterController.ObjectAccessor(ClassicMasterControllerArray.BuiltInControllers())
        Dim a As New ClassicMasterControllerArray(file) : a.LoadXML() : Return New ClassicMasterController.ObjectAccessor(a)
      Case "OrbitTrapControllers"
        If file Is Nothing Then Return New OrbitTrapController.ObjectAccessor(OrbitTrapControllerArray.BuiltInControllers())
        Dim a As New OrbitTrapControllerArray(file) : a.LoadXML() : Return New OrbitTrapController.ObjectAccessor(a)
      Case "OrbitTrapMasterControllers"
        If file Is Nothing Then Return New OrbitTrapMasterController.ObjectAccessor(OrbitTrapMasterControllerArray.BuiltInControllers())
        Dim a As New OrbitTrapMasterControllerArray(file) : a.LoadXML() : Return New OrbitTrapMasterController.ObjectAccessor(a)
      Case "OrbitalControllers"
        If file Is Nothing Then Return New OrbitalController.ObjectAccessor(OrbitalControllerArray.BuiltInControllers())
        Dim a As New OrbitalControllerArray(file) : a.LoadXML() : Return New OrbitalController.ObjectAccessor(a)
      Case Else
        If file Is Nothing Then Return New OrbitalMasterController.ObjectAccessor(OrbitalMasterControllerArray.BuiltInControllers())
        Dim a As New OrbitalMasterControllerArray(file) : a.LoadXML() : Return New OrbitalMasterController.ObjectAccessor(a)
    End Select
  End Function

  ''' <summary>
  ''' A small fractal that uses obj where the program would put an object of this kind.
  ''' </summary>
  Private Shared Function FractalUsing(ByVal kind As String, ByVal obj As Object, ByVal index As Integer) As Fractal
    ' obj is copied into the member the kind selects. index is used only for
    ' AlternateValueProperties, where object i is used under the mapping whose value is i.
    Dim f As New Fractal
    ' 40 by 30 pixels keeps each of the many renders per kind small.
    f.Pixels = New Geometry.PointI(40, 30)
    Select Case kind
      Case "FractalEquations" : f.FractalEquation.Copy(obj)
      Case "Transformations" : f.TransformationArray(0).Copy(obj)
      Case "AlternateValues" : f.Alternate1.Mapping = AlternateValueInfo.AlternateMap.Instructions : f.Alternate1.AlternateValue.Copy(obj)
      Case "AlternateValueProperties" : f.Alternate1.Mapping = CType(index, AlternateValueInfo.AlternateMap) : f.Alternate1.AlternateValueProperties.Copy(obj)
      Case "ClassicControllers" : f.Classic.ControllerArray(0).Copy(obj)
      Case "ClassicMasterControllers" : f.Classic.MasterController.Copy(obj)
      ' A trap object is wrapped in a new instructions trap item; the two trap controller kinds
      ' get the default trap instead, and obj goes into the controller slot.
      Case "OrbitTraps", "OrbitTrapControllers", "OrbitTrapMasterControllers"
        f.OrbitTrapProcessing = Fractal.ProcessingMode.ActivateControllers
        f.OrbitTrap.OrbitTrapArray.Add(If(kind = "OrbitTraps", New OrbitTrapArray.OrbitTrapItem(New OrbitTrapInstructions(obj)), OrbitTrapArray.DefaultOrbitTrap()))
        If kind = "OrbitTrapControllers" Then f.OrbitTrap.ControllerArray(0).Copy(obj)
        If kind = "OrbitTrapMasterControllers" Then f.OrbitTrap.MasterController.Copy(obj)
      Case Else
        ' Every other kind, and any unknown one, renders as an orbital fractal; the If lines pick
        ' the slot obj is copied into.
        f.Type = Fractal.FractalType.Orbital
        If kind = "OrbitalEquations" Then f.OrbitalEquation.Copy(obj)
        If kind = "SymmetryTransformations" Then f.Orbital.SymmetryTransformation.Copy(obj)
        If kind = "OrbitalControllers" Then f.Orbital.ControllerArray(0).Copy(obj)
        If kind = "OrbitalMasterControllers" Then f.Orbital.MasterController.Copy(obj)
    End Select
    Return f
  End Function

  ''' <summary>
  ''' The 13 kinds shared by both theories below, one run each.
  ''' </summary>
  Public Shared ReadOnly Kinds As New TheoryData(Of String) From {
    "FractalEquations", "OrbitalEquations", "Transformations", "SymmetryTransformations", "AlternateValues",
    "AlternateValueProperties", "OrbitTraps", "ClassicControllers", "ClassicMasterControllers",
    "OrbitTrapControllers", "OrbitTrapMasterControllers", "OrbitalControllers", "OrbitalMasterControllers"}

  <Theory>
  <MemberData(NameOf(Kinds))>
  Public Sub EveryBuiltInObjectRenders(ByVal kind As String)
    Prepare()
    Dim objs As ArrayList = Collection(kind).Objects()
    Assert.NotEmpty(objs)
    ' There must be one built-in property object for each AlternateMap value, since FractalUsing
    ' pairs them by index.
    If kind = "AlternateValueProperties" Then Assert.Equal([Enum].GetValues(GetType(AlternateValueInfo.AlternateMap)).Length, objs.Count)
    Dim failed As New List(Of String)
    For i As Integer = 0 To objs.Count - 1
      Dim f As Fractal = FractalUsing(kind, objs(i), i)
      ' The output is cleared before each render so the text checked belongs to this object;
      ' "rror" matches both "Error" and "error". Every object is rendered before the assert, so
      ' one run lists all failures.
      DebugOutput.Clear()
      f.GenerateFractalImage(New Task)
      If Not f.IsValid OrElse f.FractalImage() Is Nothing OrElse DebugOutput.Text().Contains("rror") Then failed.Add(objs(i).ToString() & ": " & DebugOutput.Text())
    Next
    Assert.True(failed.Count = 0, String.Join(vbLf, failed))
  End Sub

  <Theory>
  <MemberData(NameOf(Kinds))>
  Public Sub MySetIsSavedAndReadBack(ByVal kind As String)
    Prepare()
    Dim builtins As IObjectAccessor = Collection(kind)
    ' The built-ins are written to a per-kind file and read back through a new array built on that
    ' file, not through the built-in set.
    Dim file As String = ProductInfo.MyProgram("My " & kind & ".xml")
    builtins.SaveToFile(file, builtins.Objects())
    Dim objs As ArrayList = Collection(kind, file).Objects()
    Assert.Equal(builtins.Objects().Count, objs.Count)
    ' Objects are compared pairwise in saved order, so the loaded set must keep both the count and
    ' the order.
    For i As Integer = 0 To objs.Count - 1
      ' The typed Equals(obj, checkProperties) of the object's own class.
      Assert.True(CallByName(objs(i), "Equals", CallType.Method, builtins.Objects()(i), True), objs(i).ToString())
    Next
  End Sub

  ''' <summary>
  ''' Serialises the fractal to a string, closing the writer before the builder is read so all
  ''' written output is in it.
  ''' </summary>
  Private Shared Function SaveText(ByVal f As Fractal) As String
    Dim sb As New Text.StringBuilder
    Dim xtw As New XmlTextWriterEx(sb)
    f.Save(xtw)
    xtw.Close()
    Return sb.ToString()
  End Function

  Private Shared Function LoadText(ByVal text As String) As Fractal
    ' Whitespace nodes are skipped, and the reader is moved to the root element before Load reads
    ' from it.
    Dim xtr As New XmlTextReaderEx(text)
    xtr.WhitespaceHandling = System.Xml.WhitespaceHandling.None
    xtr.MoveToContent()
    Dim f As New Fractal
    f.Load(xtr)
    xtr.Close()
    Return f
  End Function

  <Theory>
  <InlineData(Fractal.FractalType.Classic)>
  <InlineData(Fractal.FractalType.Orbital)>
  <InlineData(Fractal.FractalType.LSystem)>
  Public Sub AFractalSavedAndLoadedIsTheSame(ByVal type As Fractal.FractalType)
    Prepare()
    Dim f As New Fractal
    f.Type = type
    f.FractalNotes = "notes"
    ' Traps, both equations and a classic controller setting are set for every type; the checks
    ' below choose what each type is compared on.
    f.OrbitTrapProcessing = Fractal.ProcessingMode.ActivateControllers
    f.OrbitTrap.OrbitTrapArray.Add(OrbitTrapArray.DefaultOrbitTrap())
    ' Index 1 of the built-in equations is the one whose title is checked below as "Mandelbrot
    ' Power".
    f.FractalEquation.Copy(FractalEquationArray.BuiltInEquations()(1))
    f.OrbitalEquation.Copy(OrbitalEquationArray.BuiltInEquations()(1))
    f.Classic.ControllerArray(0).ApplyDepth = True
    f.Classic.ControllerArray(0).DepthPower = 0.7
    f.EmbossImage = True
    f.ViewCenter = New Geometry.PointR(-0.5, 0.25)
    Dim g As Fractal = LoadText(SaveText(f))
    Assert.Equal(type, g.Type)
    Assert.Equal("notes", g.FractalNotes)
    ' ViewCenter is compared for every type except LSystem.
    If type <> Fractal.FractalType.LSystem Then Assert.Equal(f.ViewCenter, g.ViewCenter)
    Assert.True(g.EmbossImage)
    If type = Fractal.FractalType.Classic Then
      Assert.Equal("Mandelbrot Power", g.FractalEquation.Title)
      ' 0.7 comes back here because ApplyDepth is on; DefaultsAreLeftOutAndRestored shows it is
      ' dropped otherwise.
      Assert.Equal(0.7F, g.Classic.ControllerArray(0).DepthPower)
    ElseIf type = Fractal.FractalType.Orbital Then
      Assert.Equal(f.OrbitalEquation.Title, g.OrbitalEquation.Title)
    End If
    ' Loaded objects have their properties compiled, so a second round trip is compared whole.
    Dim h As Fractal = LoadText(SaveText(g))
    Assert.Equal(SaveText(g), SaveText(h))
    Assert.True(h.Equals(g))
  End Sub

  <Fact>
  Public Sub OrbitalNormalizersCompareByTheirSettings()
    Dim a As New OrbitalSampleNormalizer("Speed", OrbitalSampleNormalizer.OrbitalSampleMember.Speed)
    ' Flipping one setting on the clone must make the two differ. This also shows the clone's
    ' Descriptor is not shared with a's, since a shared one would change both sides.
    Dim b As OrbitalSampleNormalizer = a.Clone()
    Assert.True(a.Descriptor.Equals(b.Descriptor))
    Assert.True(a.Equals(b))
    b.Descriptor.MinCutoffActive = Not a.Descriptor.MinCutoffActive
    Assert.False(a.Descriptor.Equals(b.Descriptor))
    Assert.False(a.Equals(b))
  End Sub

  <Fact>
  Public Sub DefaultsAreLeftOutAndRestored()
    Prepare()
    ' Only each name followed by "=" is searched for, so a name that appears elsewhere in the text
    ' does not count.
    Dim xml As String = SaveText(New Fractal)
    ' A new fractal has every filter setting at its default, so none is written.
    For Each name As String In {"AntiAliasingMethod", "FilterWeight", "EmbossGrayscale", "EmbossDirection", "EmbossWeight", "ViewCenter.X", "PixelSize", "Pixels.X"}
      Assert.DoesNotContain(name & "=", xml)
    Next
    Dim f As New Fractal
    f.Classic.ControllerArray(0).DepthPower = 0.7   ' written only while ApplyDepth is on
    f.EmbossDirection = ImageTools.ImageEmbossingFilter.DirectionType.North
    ' DepthPower was not written, so it must come back as a new fractal's default; Pixels, never
    ' set, is restored to its default too. EmbossDirection was changed, so it must survive the
    ' round trip.
    Dim g As Fractal = LoadText(SaveText(f))
    Assert.Equal(f.EmbossDirection, g.EmbossDirection)
    Assert.Equal(New Fractal().Classic.ControllerArray(0).DepthPower, g.Classic.ControllerArray(0).DepthPower)
    Assert.Equal(New Fractal().Pixels, g.Pixels)
  End Sub

  <Fact>
  Public Sub PropertyOverridesTravelWithTheFractal()
    Prepare()
    Dim f As New Fractal
    f.FractalEquation.Copy(FractalEquationArray.BuiltInEquations().LookupEquationByTitle("Mandelbrot Power"))
    ' Sync runs before any option lookup, both on this equation and on the loaded one below.
    f.FractalEquation.Instructions.Properties.Sync()
    ' The spec is held as Object and its members are bound late; both its string and its value are
    ' set to 5.
    Dim k As Object = f.FractalEquation.Instructions.Properties.LookupOptionSpec("K")
    k.CurrentString = "5"
    k.CurrentValue = New ComplexNumber(5, 0)
    Dim g As Fractal = LoadText(SaveText(f))
    Assert.Equal("5", g.FractalEquation.Instructions.Properties.LookupOptionSpec("K").CurrentString)
    ' A set file is saved without overrides, so the equation there keeps its default.
    Dim file As String = ProductInfo.MyProgram("Overrides.xml")
    Dim accessor As New FractalEquation.ObjectAccessor(FractalEquationArray.BuiltInEquations())
    accessor.SaveToFile(file, New Object() {f.FractalEquation})
    Dim a As New FractalEquationArray(file)
    a.LoadXML()
    a(0).Instructions.Properties.Sync()
    ' "3" is the value K has after Sync on an equation loaded without overrides.
    Assert.Equal("3", a(0).Instructions.Properties.LookupOptionSpec("K").CurrentString)
  End Sub

  <Fact>
  Public Sub AnUnreadableFileGetsItsMessage()
    Prepare()
    Dim name As String = ProductInfo.MyProgram("Broken.xml")
    ' The file is well-formed XML, but it holds a Fractal element where the array expects its own
    ' entries.
    File.WriteAllText(name, "<FractalEquationArray><Fractal /></FractalEquationArray>")
    DebugOutput.Clear()
    Dim a As New FractalEquationArray(name)
    ' LoadXML does not throw here: it leaves the array empty and writes the message to
    ' DebugOutput. DebugOutput was cleared first, so only this load's output is checked.
    a.LoadXML()
    Assert.Empty(a)
    Assert.Contains("An error occurred while loading FractalEquationArray file", DebugOutput.Text())
  End Sub

End Class
