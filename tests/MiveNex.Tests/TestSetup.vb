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
