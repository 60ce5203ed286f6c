Imports System.IO
Imports System.Text
Imports MiveNex.Geometry
Imports MiveNex.LSystemTools
Imports MiveNex.Utilities
Imports MiveNex.Utilities.XMLTools
Imports Xunit

Public Class LSystemTests

  ''' <summary>
  ''' Recorder serves as both the display and the task controller, so one object is passed twice to
  ''' Draw. Each segment is written as "tailX,tailY-headX,headY", rounded to 6 places, and each
  ''' colour change as "C" plus its index, in drawing order.
  ''' </summary>
  Private Class Recorder
    Implements ILSystemDisplay, ITaskController
    Public Segments As New List(Of String)
    ''' <summary>
    ''' The space returned is a default XYSpace that the tests never configure.
    ''' </summary>
    Private m_Space As New XYSpace
    Public Sub DrawVector(v As VectorR) Implements ILSystemDisplay.DrawVector
      ' Adding 0 turns a rounded -0 into 0.
      Segments.Add(String.Format("{0},{1}-{2},{3}", Math.Round(v.Tail.X, 6) + 0, Math.Round(v.Tail.Y, 6) + 0, Math.Round(v.Head.X, 6) + 0, Math.Round(v.Head.Y, 6) + 0))
    End Sub
    Public Sub ChangeColor(colorIndex As Integer) Implements ILSystemDisplay.ChangeColor
      Segments.Add("C" & colorIndex)
    End Sub
    Public ReadOnly Property XYSpace As XYSpace Implements ILSystemDisplay.XYSpace
      Get
        Return m_Space
      End Get
    End Property
    ''' <summary>
    ''' The task callbacks do nothing, so a draw runs straight through.
    ''' </summary>
    Public Sub Start(task As String) Implements ITaskController.Start
    End Sub
    Public Sub Update(percentDone As Double) Implements ITaskController.Update
    End Sub
    Public Sub Yield() Implements ITaskController.Yield
    End Sub
    Public Sub Finish() Implements ITaskController.Finish
    End Sub
  End Class

  ''' <summary>
  ''' Lines are joined with CRLF into one source text. The debug output becomes the assert message,
  ''' so a failing compile shows its own error.
  ''' </summary>
  Private Shared Function Compiled(ParamArray lines() As String) As LSystem
    Dim l As New LSystem("T", String.Join(vbCrLf, lines))
    Assert.True(l.Compile(), DebugOutput.Text())
    Return l
  End Function

  ''' <summary>
  ''' The recorded tokens are joined with single spaces, which lets callers count segments with
  ''' Split.
  ''' </summary>
  Private Shared Function Drawn(l As LSystem, order As Integer) As String
    Dim r As New Recorder
    Assert.True(l.Draw(r, r, order))
    Return String.Join(" ", r.Segments)
  End Function

  <Theory>
  <InlineData(0, 1)>
  <InlineData(1, 1)>
  <InlineData(2, 4)>
  <InlineData(3, 16)>
  Public Sub RulesExpandOncePerOrderAboveOne(order As Integer, segments As Integer)
    ' F=F+F--F+F has four F's. Orders 0 and 1 draw the bare axiom (1 segment), order 2 draws 4 and
    ' order 3 draws 16, so there are 4^(order-1) segments from order 1 up.
    Dim l As LSystem = Compiled("; Koch curve", "Angle 6", "Axiom F", "F=F+F--F+F")
    Assert.Equal(segments, Drawn(l, order).Split(" "c).Length)
  End Sub

  <Theory>
  <InlineData("Axiom F+F", "0,0-1,0 1,0-1,1")>
  <InlineData("Axiom F2-F|F", "0,0-1,0 1,0-0,0 0,0-1,0")>
  <InlineData("Axiom F[+F]F", "0,0-1,0 1,0-1,1 1,0-2,0")>
  <InlineData("Axiom !+FG-F", "0,0-0,-1 0,-2-1,-2")>
  <InlineData("Axiom \90D@2F", "0,0-0,1 0,1-2,1")>
  <InlineData("Axiom C3F<2F>4F", "C3 0,0-1,0 C5 1,0-2,0 C1 2,0-3,0")>
  Public Sub TurtleCommandsMoveTurnStackAndColour(axiom As String, expected As String)
    ' With Angle 4 each turn is 90 degrees, and the turtle starts at (0, 0) facing +x with step 1.
    ' For "F[+F]F" the branch draws up to (1, 1), the pop goes back to (1, 0) facing +x, and the
    ' last F reaches (2, 0). For the colour case, C3 sets 3, <2 raises it to 5 and >4 lowers it to
    ' 1.
    Assert.Equal(expected, Drawn(Compiled("Angle 4", axiom), 1))
  End Sub

  <Fact>
  Public Sub DecimalPointReadsTheSameInACommaCulture()
    Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Dim l As LSystem
    ' A German culture reads a comma as the decimal separator, so this checks that "@1.5" still
    ' parses as 1.5. Drawing happens after the culture is restored, so the Recorder's formatting
    ' does not write commas.
    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    Try
      l = Compiled("Angle 4", "Axiom @1.5F")
    Finally
      Threading.Thread.CurrentThread.CurrentCulture = culture
    End Try
    Assert.Equal("0,0-1.5,0", Drawn(l, 1))
  End Sub

  <Fact>
  Public Sub ScaleMeasuresBoundsAndColours()
    Dim r As RectangleR, minColor, maxColor As Integer
    ' Trace: F goes to (1, 0) and F to (1, 1). <3 makes colour 2 + 3 = 5, then FF goes to (-1, 1)
    ' and F to (-1, 0). The final G move to (-2, 0) is not counted, which gives bounds (-1, 0) to
    ' (1, 1) and colours 2 to 5.
    Assert.True(Compiled("Angle 4", "Axiom C2F+F+<3FF+F-G").ComputeBounds(New Recorder, r, minColor, maxColor, 1))
    Assert.Equal(-1.0, r.Origin.X, 9) : Assert.Equal(0.0, r.Origin.Y, 9)
    Assert.Equal(1.0, r.Corner.X, 9) : Assert.Equal(1.0, r.Corner.Y, 9)
    Assert.Equal(2, minColor) : Assert.Equal(5, maxColor)
  End Sub

  <Theory>
  <InlineData("Angle x", "Axiom F")>
  <InlineData("Axiom F$", "Angle 4")>
  <InlineData("Axiom F", "1=F")>
  <InlineData("Axiom F", "c=F")>
  <InlineData("Axiom F", "F F")>
  <InlineData("Angle 4", "F=F")>
  Public Sub MalformedLSystemIsReported(line1 As String, line2 As String)
    ' Clearing first means the Contains check sees only this compile's message, which must name
    ' the LSystem in quotes. Each pair of lines holds one fault.
    DebugOutput.Clear()
    Assert.False(New LSystem("Bad", line1 & vbCrLf & line2).Compile())
    Assert.Contains("'Bad'", DebugOutput.Text())
  End Sub

  <Fact>
  Public Sub UnmatchedBracketFailsTheDraw()
    DebugOutput.Clear()
    Dim r As New Recorder
    ' The source compiles, and only the draw rejects the stray ']', so brackets are matched while
    ' drawing.
    Assert.False(Compiled("Axiom F]").Draw(r, r, 1))
    Assert.Contains("unmatched ']'", DebugOutput.Text())
  End Sub

  <Fact>
  Public Sub ArrayReadsBlocksFromText()
    Dim a As New LSystemArray
    ' A block is a title followed by braces and may span lines, and ';' starts a comment that runs
    ' to the end of the line. The title "B.2" keeps its dot.
    Assert.True(a.Initialize("; two" & vbLf & "A { Angle 4" & vbLf & "Axiom F+F }" & vbLf & "B.2 {" & vbLf & "Axiom FF ; c" & vbLf & "}"))
    Assert.Equal(2, a.Count)
    Assert.Equal("B.2", a(1).Title)
    Assert.True(a(1).Compile())
    Assert.Equal("0,0-1,0 1,0-2,0", Drawn(a(1), 1))
    ' The LSystem titled "A" with empty source still finds index 0, so the lookup does not depend
    ' on matching the source text.
    Assert.Equal(0, a.LookupLSystemIndex(New LSystem("A", "")))
  End Sub

  <Fact>
  Public Sub BuiltInLSystemsLoadAndDraw()
    ' Reading TestHome.Folder runs the module initializer, so the test Home exists before the
    ' built-in list is read.
    Dim home As String = TestHome.Folder
    Dim a As LSystemArray = LSystemArray.BuiltInLSystems()
    Assert.True(a.Count > 0)
    For Each l As LSystem In a
      Assert.True(l.Compile(), l.Title)
      Assert.NotEmpty(Drawn(l, 3))
    Next
  End Sub

  <Fact>
  Public Sub SaveAndLoadXmlKeepsTheLSystem()
    Dim l As LSystem = Compiled("Angle 4", "Axiom F+F")
    Dim sb As New StringBuilder
    Dim w As New XmlTextWriterEx(sb)
    l.Save(w)
    w.Close()
    Dim x As New XmlTextReaderEx(sb.ToString())
    ' Read moves the reader onto the first node before Load starts.
    x.Read()
    Dim l2 As New LSystem("", "")
    l2.Load(x)
    Assert.True(l2.Equals(l))
    Assert.True(l2.Compile())
    Assert.Equal(Drawn(l, 1), Drawn(l2, 1))
  End Sub
End Class
