Imports MiveNex.Utilities
Imports Xunit

Public Class CommonToolsTests
  <Fact>
  Public Sub MakePathJoinsFolderAndName()
    Assert.Equal(IO.Path.Combine("a", "b"), CommonTools.MakePath("a", "b"))
  End Sub
End Class
