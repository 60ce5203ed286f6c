Imports System.Reflection
Imports System.Windows.Forms
Imports MiveNex.FractalApplication
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' What the program's tests share: calls into its private handlers, its fields and designer controls,
''' the message loop, and the end of a program run inside the test host.
''' </summary>
Friend Module AppTestTools

  Friend ReadOnly StartUpType As Type = GetType(FractalGenerator).Assembly.GetType("MiveNex.FractalApplication.StartUp")
  Friend Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public

  ''' <summary>Calls a (private) method of target, or of StartUp when target is Nothing.</summary>
  Friend Function [Call](ByVal target As Object, ByVal name As String, ParamArray ByVal args() As Object) As Object
    Dim t As Type = If(target Is Nothing, StartUpType, target.GetType())
    Try
      Return t.GetMethods(Flags).First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length).Invoke(target, args)
    Catch ex As TargetInvocationException
      Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw() : Return Nothing
    End Try
  End Function

  ''' <summary>A field, or a designer control (a WithEvents property), of target or of a base class.</summary>
  Friend Function Fld(ByVal target As Object, ByVal name As String) As Object
    Dim t As Type = target.GetType()
    Do
      Dim p As PropertyInfo = t.GetProperty(name, Flags Or BindingFlags.DeclaredOnly)
      If p IsNot Nothing Then Return p.GetValue(target)
      Dim f As FieldInfo = If(t.GetField(name, Flags Or BindingFlags.DeclaredOnly), t.GetField("_" & name, Flags Or BindingFlags.DeclaredOnly))
      If f IsNot Nothing Then Return f.GetValue(target)
      t = t.BaseType
    Loop
  End Function

  ''' <summary>Runs the message loop until done holds, as Application.Run would between events.</summary>
  Friend Sub Pump(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 120)
    Dim limit As Date = Now.AddSeconds(seconds)
    Do Until done() OrElse Now > limit
      Application.DoEvents()
      Threading.Thread.Sleep(20)
    Loop
    Assert.True(done(), DebugOutput.Text())
  End Sub

  ''' <summary>
  ''' Stops a file dialog's thumbnail thread and waits for its lock, before an answer changes the filter
  ''' or closes the dialog: under Mono that thread holds the lock while it waits for the message loop,
  ''' and both stop it from the loop, which deadlocks on a folder with images.
  ''' </summary>
  Friend Sub StopThumbnails(ByVal dialog As FileDialog)
    Dim creator As Object = Fld(Fld(dialog, "mwfFileView"), "thumbCreator")
    If creator Is Nothing Then Return
    creator.GetType().GetField("stopped", Flags).SetValue(creator, True)
    Dim lock As Object = Fld(creator, "lockobject")
    Do Until Threading.Monitor.TryEnter(lock, 20)
      Application.DoEvents()
    Loop
    Threading.Monitor.Exit(lock)
  End Sub

  ''' <summary>Closes the running program's windows, as a user closing the last one, and ends it.</summary>
  Friend Sub CloseProgram()
    If Application.OpenForms.OfType(Of FractalGenerator)().Any() Then
      [Call](Nothing, "CloseAllGenerators")
      EndProgram()
    End If
  End Sub

  ''' <summary>
  ''' After the last window closed the program ends its message loop when idle: that runs now, which
  ''' also disposes the hidden preview and debug windows, and the test host's loop goes on. The ended
  ''' program's debug window stops listening, so the next start can hook a new one.
  ''' </summary>
  Friend Sub EndProgram()
    [Call](Nothing, "ExitWhenIdle", Nothing, EventArgs.Empty)
    Dim debug As Object = StartUpType.GetField("debugging", Flags).GetValue(Nothing)
    debug.GetType().GetProperty("m_DebugOutput", Flags).SetValue(debug, Nothing)
  End Sub

End Module
