Imports System.IO
Imports System.Windows.Forms
Imports MiveNex.Utilities
Imports MiveNex.FractalTools
Imports Xunit

''' <summary>
''' The Properties window's editors and the object browser's controls, opened the way the program
''' opens them: editors through the fractal's node tree, controls through CreateControl.
''' </summary>
<Collection("FractalTools")>
Public Class EditorTests

  ''' <summary>
  ''' Stands in for the Properties window that hosts the editors. It keeps every service request in
  ''' the order raised, so a test can clear the list, make one change and check which requests that
  ''' change caused.
  ''' </summary>
  Private Class Container
    Implements IPropertiesEditorContainer
    Public Requests As New List(Of IPropertiesEditorContainer.ServiceRequestType)
    ''' <summary>
    ''' Returned by CodeViewActive; the second pass in EveryEditorInTheTreeOpens sets it to True to
    ''' open the tree the way the Code View does.
    ''' </summary>
    Public CodeView As Boolean
    Public Sub ServiceRequest(ByVal type As IPropertiesEditorContainer.ServiceRequestType) Implements IPropertiesEditorContainer.ServiceRequest
      Requests.Add(type)
    End Sub
    Public Function CodeViewActive() As Boolean Implements IPropertiesEditorContainer.CodeViewActive
      Return CodeView
    End Function
  End Class

  ''' <summary>
  ''' Points the product home at the shared test folder, then sets up the data files and calls
  ''' ComplexExpr.Key. The FractalTools collection makes xUnit run these tests one after another
  ''' together with ModelTests, which share this setup.
  ''' </summary>
  Private Shared Sub Prepare()
    ProductInfo.ResetProductHome(TestHome.Folder)
    Fractal.SetupDataFiles()
    ComplexExpr.Key()
  End Sub

  ''' <summary>
  ''' A classic fractal with one trap of every kind, or a fractal of the given kind.
  ''' </summary>
  Private Shared Function NewFractal(ByVal type As Fractal.FractalType) As Fractal
    ' Only the Classic type gets traps: one fresh clone of each trap descriptor, so the
    ' descriptors themselves stay untouched and each trap kind appears as a node. Orbital and
    ' LSystem fractals keep their defaults apart from the type.
    Dim f As New Fractal
    f.Type = type
    If type = Fractal.FractalType.Classic Then
      f.OrbitTrapProcessing = Fractal.ProcessingMode.ActivateControllers
      For Each t As IOrbitTrap In OrbitTrapArray.TrapDescriptors()
        f.OrbitTrap.OrbitTrapArray.Add(New OrbitTrapArray.OrbitTrapItem(t.Clone()))
      Next
    End If
    Return f
  End Function

  ''' <summary>
  ''' Opens every node below nodes as the Properties window does; failures are collected by label.
  ''' </summary>
  Private Shared Sub OpenAll(ByVal nodes As IPropertiesEditorNode(), ByVal c As Container, ByVal opened As List(Of IPropertiesEditor), ByVal failed As List(Of String))
    ' Walks the tree depth first and adds a parent's editor before its children's. An exception at
    ' any step records the node's label with the full exception text and skips that node's
    ' children, while its siblings are still opened.
    For Each n As IPropertiesEditorNode In nodes
      Try
        Dim ed As IPropertiesEditor = n.CreateEditor(c)
        Dim ctl As Control = ed.Control()
        ' The control is sized as the window would size it before UpdateData fills it from the
        ' fractal.
        ctl.Size = ed.ControlSize()
        ed.UpdateData()
        If n.IsInstructionsEditor() Then ed.HandleCommand(IPropertiesEditor.CommandType.Refresh)
        opened.Add(ed)
        Dim children As IPropertiesEditorNode() = n.Children()
        ' A node whose Children returns Nothing is treated as a leaf.
        If children IsNot Nothing Then OpenAll(children, c, opened, failed)
      Catch ex As Exception
        failed.Add(n.Label() & ": " & ex.ToString())
      End Try
    Next
  End Sub

  ''' <summary>
  ''' Opens the whole tree and returns the first editor of type T in depth-first order. Failures are
  ''' dropped here, and First throws if no editor of that type opened.
  ''' </summary>
  Private Shared Function Open(Of T As IPropertiesEditor)(ByVal f As Fractal, ByVal c As Container) As T
    Dim opened As New List(Of IPropertiesEditor), failed As New List(Of String)
    OpenAll(f.Editors(), c, opened, failed)
    Return opened.OfType(Of T)().First()
  End Function

  ''' <summary>
  ''' Searches all nested controls by name and takes the first hit. A missing name throws an index
  ''' error, and a control of another type throws an invalid cast.
  ''' </summary>
  Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
    Return DirectCast(parent.Controls.Find(name, True)(0), T)
  End Function

  <Theory>
  <InlineData(Fractal.FractalType.Classic)>
  <InlineData(Fractal.FractalType.Orbital)>
  <InlineData(Fractal.FractalType.LSystem)>
  Public Sub EveryEditorInTheTreeOpens(ByVal type As Fractal.FractalType)
    Prepare()
    Dim opened As New List(Of IPropertiesEditor), failed As New List(Of String)
    Dim f As Fractal = NewFractal(type)
    ' Both passes share one failure list, so a node that fails in either mode fails the test.
    ' Editors from the second pass are thrown away.
    OpenAll(f.Editors(), New Container, opened, failed)
    ' The program's Code View opens the same nodes again with the instructions alone.
    OpenAll(f.Editors(), New Container With {.CodeView = True}, New List(Of IPropertiesEditor), failed)
    Assert.True(failed.Count = 0, String.Join(vbLf, failed))
    If type = Fractal.FractalType.Classic Then
      ' Every trap kind has its own editor in the tree.
      For Each t As IOrbitTrap In OrbitTrapArray.TrapDescriptors()
        ' The expected editor class is the trap's type name plus "Editor". Any trap that is an
        ' OrbitTrapInstructions, including a subclass of it, is expected to use
        ' OrbitTrapInstructionsEditor instead.
        Dim name As String = TypeName(t) & "Editor"
        If TypeOf t Is OrbitTrapInstructions Then name = "OrbitTrapInstructionsEditor"
        Assert.Contains(opened, Function(e) TypeName(e) = name)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Serialises the whole fractal to a string; Close runs before the builder is read so all written
  ''' output is in it. Two results compare equal exactly when nothing saved has changed.
  ''' </summary>
  Private Shared Function SaveText(ByVal f As Fractal) As String
    Dim sb As New Text.StringBuilder
    Dim xtw As New XMLTools.XmlTextWriterEx(sb)
    f.Save(xtw)
    xtw.Close()
    Return sb.ToString()
  End Function

  ''' <summary>
  ''' In every editor of the tree, the first enabled number box is changed; after UpdateData the
  ''' saved fractal differs.
  ''' </summary>
  <Theory>
  <InlineData(Fractal.FractalType.Classic)>
  <InlineData(Fractal.FractalType.Orbital)>
  <InlineData(Fractal.FractalType.LSystem)>
  Public Sub EveryEditorWritesItsEditsBack(ByVal type As Fractal.FractalType)
    Prepare()
    Dim f As Fractal = NewFractal(type)
    Dim opened As New List(Of IPropertiesEditor), failed As New List(Of String)
    OpenAll(f.Editors(), New Container, opened, failed)
    For Each ed As IPropertiesEditor In opened
      ' Boxes yields boxes in control-tree order, so the first enabled box in that order is the
      ' one edited. Editors without an enabled box are skipped.
      Dim box As NumericTextBox = Boxes(ed.Control()).FirstOrDefault(Function(b) b.Enabled)
      If box Is Nothing Then Continue For
      Dim before As String = SaveText(f)
      Dim v As Single = box.Value
      ' Candidates are tried in order until the box reads back something other than v, so a box
      ' that limits or rejects a value gets another try. For v = 10 with MinValue 0 and MaxValue
      ' 10, if 11 reads back as 10 then 9 is kept. If all four read back as v, the last one stays,
      ' the save does not change and the editor is reported.
      For Each c As Single In {v + 1, v - 1, (v + box.MinValue) / 2, (v + box.MaxValue) / 2}
        box.Value = c
        If box.Value <> v Then Exit For
      Next
      ed.UpdateData()
      ' The failure entry names both the editor class and the box, so a maintainer can find the
      ' box that was not written back.
      If SaveText(f) = before Then failed.Add(TypeName(ed) & "." & box.Name)
    Next
    Assert.True(failed.Count = 0, String.Join(vbLf, failed))
  End Sub

  ''' <summary>
  ''' Yields every NumericTextBox below c, depth first: a box comes before its own descendants, and
  ''' siblings follow the Controls order. The recursion also looks inside boxes themselves.
  ''' </summary>
  Private Shared Iterator Function Boxes(ByVal c As Control) As IEnumerable(Of NumericTextBox)
    For Each child As Control In c.Controls
      If TypeOf child Is NumericTextBox Then Yield DirectCast(child, NumericTextBox)
      For Each b As NumericTextBox In Boxes(child)
        Yield b
      Next
    Next
  End Function

  ''' <summary>
  ''' Maps an InlineData kind to an accessor over that kind's built-in set. Any string not matched,
  ''' not only "OrbitalMasterControllers", gets the orbital master controllers.
  ''' </summary>
  Private Shared Function Accessor(ByVal kind As String) As IObjectAccessor
    Select Case kind
      Case "FractalEquations" : Return New FractalEquation.ObjectAccessor(FractalEquationArray.BuiltInEquations())
      Case "OrbitalEquations" : Return New OrbitalEquation.ObjectAccessor(OrbitalEquationArray.BuiltInEquations())
      Case "Transformations" : Return New Transformation.ObjectAccessor(TransformationArray.BuiltInTransformations())
      Case "SymmetryTransformations" : Return New Transformation.ObjectAccessor(TransformationArray.BuiltInSymmetryTransformations())
      Case "AlternateValues" : Return New AlternateValue.ObjectAccessor(AlternateValueArray.BuiltInAlternateValues())
      Case "OrbitTraps" : Return New OrbitTrapInstructions.ObjectAccessor(OrbitTrapInstructionsArray.BuiltInOrbitTraps())
      Case "ClassicControllers" : Return New ClassicController.ObjectAccessor(ClassicControllerArray.BuiltInControllers())
      Case "ClassicMasterControllers" : Return New ClassicMasterController.ObjectAccessor(ClassicMasterControllerArray.BuiltInControllers())
      Case "OrbitTrapControllers" : Return New OrbitTrapController.ObjectAccessor(OrbitTrapControllerArray.BuiltInControllers())
      Case "OrbitTrapMasterControllers" : Return New OrbitTrapMasterController.ObjectAccessor(OrbitTrapMasterControllerArray.BuiltInControllers())
      Case "OrbitalControllers" : Return New OrbitalController.ObjectAccessor(OrbitalControllerArray.BuiltInControllers())
      Case Else : Return New OrbitalMasterController.ObjectAccessor(OrbitalMasterControllerArray.BuiltInControllers())
    End Select
  End Function

  <Theory>
  <InlineData("FractalEquations")>
  <InlineData("OrbitalEquations")>
  <InlineData("Transformations")>
  <InlineData("SymmetryTransformations")>
  <InlineData("AlternateValues")>
  <InlineData("OrbitTraps")>
  <InlineData("ClassicControllers")>
  <InlineData("ClassicMasterControllers")>
  <InlineData("OrbitTrapControllers")>
  <InlineData("OrbitTrapMasterControllers")>
  <InlineData("OrbitalControllers")>
  <InlineData("OrbitalMasterControllers")>
  Public Sub EveryObjectControlShowsAndWritesBack(ByVal kind As String)
    Prepare()
    Dim a As IObjectAccessor = Accessor(kind)
    ' The first built-in object is cloned so the edit does not reach the built-in set; a second
    ' clone keeps the state from before the edit.
    Dim obj As Object = DirectCast(a.Objects()(0), ICloneable).Clone()
    Dim before As Object = DirectCast(obj, ICloneable).Clone()
    Dim ctl As IObjectControl = a.CreateControl()
    ctl.Reset(obj, False)
    Assert.Equal(a.ObjectId(obj), ctl.ObjectId())
    Assert.True(ctl.ObjectMatch(obj))
    ' Appending a line feed changes the instructions text without touching anything else, and the
    ' title gets a fixed new value. Both changes reach obj only through UpdateData.
    ctl.Instructions().Text &= vbLf
    ctl.Title = "Edited"
    ctl.UpdateData()
    Assert.Equal("Edited", a.ObjectTitle(obj))
    ' This call is bound late to the object's own Equals(other, checkProperties) with False. The
    ' object must now differ from the copy taken before, and the control must still match it.
    Assert.False(obj.Equals(before, False))
    Assert.True(ctl.ObjectMatch(obj))
  End Sub

  <Fact>
  Public Sub OrbitalControllerControlMatchesItsControllerWithOwnTransferCurves()
    Prepare()
    Dim c As New OrbitalController
    ' Both transfer curves are set on a new controller that is not from the accessor's built-in
    ' set, so the match can only hold if the control shows c's own curves.
    c.DepthTransferProcessor.TransferFunction = TransferFunction.TransferFunctionType.Linear
    c.LightnessTransferProcessor.TransferFunction = TransferFunction.TransferFunctionType.Linear
    Dim ctl As IObjectControl = New OrbitalController.ObjectAccessor(OrbitalControllerArray.BuiltInControllers()).CreateControl()
    ctl.Reset(c, False)
    Assert.True(ctl.ObjectMatch(c))
  End Sub

  <Fact>
  Public Sub ClassicControllerControlWritesItsOwnSettings()
    Prepare()
    Dim c As New ClassicController
    Dim ctl As IObjectControl = New ClassicController.ObjectAccessor(ClassicControllerArray.BuiltInControllers()).CreateControl()
    ctl.Reset(c, False)
    Find(Of NumericTextBox)(ctl.Control(), "txtPower").Value = 2
    Find(Of CheckBox)(ctl.Control(), "chkClearMSetPoints").Checked = False
    Find(Of CheckBox)(ctl.Control(), "chkInvertDepth").Checked = True
    ' SelectedIndex is set to the DepthMap value itself, so this relies on the items being listed
    ' in enum order.
    Find(Of ComboBox)(ctl.Control(), "cboDepthMapping").SelectedIndex = ClassicController.DepthMap.TrapDwell
    ctl.UpdateData()
    Assert.Equal(2.0F, c.Power)
    Assert.False(c.ClearMSetPoints)
    Assert.True(c.InvertDepth)
    Assert.Equal(ClassicController.DepthMap.TrapDwell, c.DepthMapping)
  End Sub

  <Fact>
  Public Sub ClassicControllerEditorEditsTheFractalAndAsksForChildren()
    Prepare()
    Dim f As Fractal = NewFractal(Fractal.FractalType.Classic)
    Dim c As New Container
    Dim ed As ClassicControllerEditor = Open(Of ClassicControllerEditor)(f, c)
    ' The editor is itself a Control, so Find searches it directly. These edits reach the first
    ' classic controller only once UpdateData runs.
    Find(Of CheckBox)(ed, "chkBounceValue").Checked = True
    Find(Of NumericTextBox)(ed, "txtBounceCenter").Value = 0.25
    DirectCast(ed, IPropertiesEditor).UpdateData()
    Assert.True(f.Classic.ControllerArray(0).BounceValue)
    Assert.Equal(0.25F, f.Classic.ControllerArray(0).BounceCenter)
    ' Earlier requests are dropped so the assertion sees only what the checkbox toggle raised. No
    ' UpdateData call follows the toggle.
    c.Requests.Clear()
    Dim chk As CheckBox = Find(Of CheckBox)(ed, "chkTransformationArrayActive")
    chk.Checked = Not chk.Checked
    Assert.Contains(IPropertiesEditorContainer.ServiceRequestType.UpdateChildren, c.Requests)
  End Sub

  <Fact>
  Public Sub ViewportEditorWritesTheView()
    Prepare()
    Dim f As Fractal = NewFractal(Fractal.FractalType.Classic)
    Dim ed As FractalEditor = Open(Of FractalEditor)(f, New Container)
    ' The angle is typed in degrees and stored in radians: 90 becomes π/2, compared to six
    ' decimals. The center is entered as the text of a ComplexNumber and read back as X = 0.25, Y
    ' = -0.5.
    Find(Of TextBox)(ed, "txtMagnification").Text = "4"
    Find(Of NumericTextBox)(ed, "txtAngle").Value = 90
    Find(Of ComplexExprTextBox)(ed, "txtCenter").Text = New ComplexNumber(0.25, -0.5).ToString()
    DirectCast(ed, IPropertiesEditor).UpdateData()
    Assert.Equal(4.0, f.Magnification)
    Assert.Equal(Math.PI / 2, f.ViewAngle, 6)
    Assert.Equal(0.25, f.ViewCenter.X, 6)
    Assert.Equal(-0.5, f.ViewCenter.Y, 6)
  End Sub

  <Fact>
  Public Sub ShapeTransformationEditorChangesTheShapeAndTheLabel()
    Prepare()
    Dim f As Fractal = NewFractal(Fractal.FractalType.Classic)
    Dim c As New Container
    Dim ed As ShapeOrbitTrapEditor = Open(Of ShapeOrbitTrapEditor)(f, c)
    ' The editor and the trap are each the first of their kind, the editor in tree order and the
    ' trap in array order.
    Dim trap As ShapeOrbitTrap = f.OrbitTrap.OrbitTrapArray.Cast(Of OrbitTrapArray.OrbitTrapItem)().Select(Function(i) i.Trap).OfType(Of ShapeOrbitTrap)().First()
    c.Requests.Clear()
    Dim shape1 As Control = Find(Of Control)(ed, "shape1")
    ' Changing the shape type writes it to the trap at once and asks for a label update, with no
    ' UpdateData. The ArgS box below needs UpdateData before the trap sees it.
    Find(Of ComboBox)(shape1, "cboType").SelectedIndex = ShapeTransformation.ShapeType.Astroid
    Assert.Equal(ShapeTransformation.ShapeType.Astroid, trap.ShapeTransformationSet.Shape(0).Type)
    Assert.Contains(IPropertiesEditorContainer.ServiceRequestType.UpdateLabel, c.Requests)
    Find(Of NumericTextBox)(shape1, "txtArgS").Value = 3
    DirectCast(ed, IPropertiesEditor).UpdateData()
    Assert.Equal(3.0F, trap.ShapeTransformationSet.Shape(0).ArgS)
  End Sub

  ''' <summary>
  ''' Writing the L-system instructions back keeps each line break a single CRLF.
  ''' </summary>
  <Fact>
  Public Sub LSystemInstructionsEditorKeepsTheLineBreaks()
    Prepare()
    Dim f As Fractal = NewFractal(Fractal.FractalType.LSystem)
    ' The instructions use CRLF breaks, and UpdateData runs without any edit, so the text must
    ' come back character for character. A break turned into a lone LF, or doubled, would fail the
    ' equality.
    f.LSystem.Instructions = "Koch {" & vbCrLf & "  Axiom F" & vbCrLf & "}"
    Dim ed As LSystemInstructionsEditor = Open(Of LSystemInstructionsEditor)(f, New Container)
    DirectCast(ed, IPropertiesEditor).UpdateData()
    Assert.Equal("Koch {" & vbCrLf & "  Axiom F" & vbCrLf & "}", f.LSystem.Instructions)
  End Sub

  ''' <summary>
  ''' The transfer box shows the curve: for Power 4 the middle column is drawn near the bottom.
  ''' </summary>
  <Theory>
  <InlineData(TransferFunction.TransferFunctionType.Linear, 0.5)>
  <InlineData(TransferFunction.TransferFunctionType.Power, 0.0625)>
  Public Sub TransferCurveIsDrawn(ByVal tf As TransferFunction.TransferFunctionType, ByVal atMiddle As Double)
    ' No Prepare call is made here: only the control and a transfer processor are built, and the
    ' picture is drawn to a bitmap without showing a form.
    Dim ctl As New TransferProcessorControl
    ctl.Reset(New TransferProcessor("Depth", tf, 4))
    Dim pic As PictureBox = Find(Of PictureBox)(ctl, "pic")
    Dim bmp As New Drawing.Bitmap(pic.Width, pic.Height)
    pic.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
    ' The darkest pixel of the middle column (inside the one-pixel border) lies on the curve.
    Dim x As Integer = 1 + 96, best As Integer = 1
    For y As Integer = 2 To 194
      If bmp.GetPixel(x, y).GetBrightness() < bmp.GetPixel(x, best).GetBrightness() Then best = y
    Next
    ' A value of 1 maps to row 1 and a value of 0 to row 194, so the expected row is 1 + 193·(1 −
    ' value). Linear gives 1 + CInt(96.5) = 97, since CInt rounds halves to even. Power gives
    ' 0.5^4 = 0.0625, so 1 + CInt(180.9375) = 182. Two rows of slack on either side allow for line
    ' width and rounding.
    Dim expected As Integer = 1 + CInt(193 * (1 - atMiddle))
    Assert.InRange(best, expected - 2, expected + 2)
  End Sub

End Class
