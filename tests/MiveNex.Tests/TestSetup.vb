' Windows Forms under Mono is not safe to drive from several test threads at once.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: MiveNex.Tests.TestHomeFirst>

''' <summary>
''' Points Home at the tests' Home, with its example files, before the first test, so the built-in objects,
''' which are compiled once, never resolve their data files against the default Home.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)>
Public Class TestHomeFirstAttribute
  Inherits Xunit.Sdk.BeforeAfterTestAttribute
  Private Shared m_Done As Boolean

  Public Overrides Sub Before(ByVal methodUnderTest As Reflection.MethodInfo)
    If m_Done Then Return
    m_Done = True
    MiveNex.Utilities.ProductInfo.ResetProductHome(TestHome.Folder)
    MiveNex.FractalTools.Fractal.SetupDataFiles()
  End Sub
End Class

''' <summary>A task controller that lets every task run to its end.</summary>
Friend Class Task
  Implements MiveNex.Utilities.ITaskController
  Public Sub Start(ByVal task As String) Implements MiveNex.Utilities.ITaskController.Start
  End Sub
  Public Sub Update(ByVal percentDone As Double) Implements MiveNex.Utilities.ITaskController.Update
  End Sub
  Public Sub Yield() Implements MiveNex.Utilities.ITaskController.Yield
  End Sub
  Public Sub Finish() Implements MiveNex.Utilities.ITaskController.Finish
  End Sub
End Class
