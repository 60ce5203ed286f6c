Imports System.IO
Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' One Home folder for every test in this assembly, set before GlobalState first reads it.
''' </summary>
Friend Module TestHome
  ''' <summary>
  ''' Folder is set by Init the first time the module is touched. Init resets Home to a fresh temp
  ''' folder, then creates it, and that order makes CreateProductHome build under the new folder.
  ''' </summary>
  Public ReadOnly Folder As String = Init()

  Private Function Init() As String
    Dim f As String = Path.Combine(Path.GetTempPath(), "MiveNexTests-" & Guid.NewGuid().ToString("N"))
    ProductInfo.ResetProductHome(f)
    ProductInfo.CreateProductHome()
    Return f
  End Function

  Public Function NewFolder() As String
    ' Each caller gets its own GUID-named subfolder of Home, so files such as a.xml from different
    ' tests never meet.
    Dim f As String = Path.Combine(Folder, Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(f)
    Return f
  End Function
End Module

Public Class CommonToolsTests
  Private Shared ReadOnly Sep As String = Path.DirectorySeparatorChar

  <Theory>
  <InlineData("/docs", "/docs/a.xml", "a.xml")>
  <InlineData("/docs", "/DOCS/sub/a.xml", "sub/a.xml")>
  <InlineData("/docs", "/docsx/a.xml", "/docsx/a.xml")>
  <InlineData("/docs", "  rel/a.xml ", "rel/a.xml")>
  Public Sub RelativePathStripsOnlyTheFolderItself(folder As String, full As String, expected As String)
    ' The folder prefix is matched without regard to case and only up to a separator, so "/docsx"
    ' stays whole. Surrounding spaces are trimmed, and a path outside the folder is returned
    ' unchanged.
    Assert.Equal(expected, CommonTools.RelativePath(full, folder))
  End Sub

  <Fact>
  Public Sub FullPathJoinsRelativeAndKeepsRooted()
    ' The name is trimmed and joined to the folder with Path.Combine, while a rooted path comes
    ' back as is. Nothing gives an empty string.
    Assert.Equal(Path.Combine("/docs", "a.xml"), CommonTools.FullPath(" a.xml ", "/docs"))
    Assert.Equal("/x/a.xml", CommonTools.FullPath("/x/a.xml", "/docs"))
    Assert.Equal("", CommonTools.FullPath(Nothing, "/docs"))
  End Sub

  <Fact>
  Public Sub NameHelpers()
    ' BaseName keeps the extension, and Suffix drops the dot and is Nothing when there is no
    ' extension. The blocked-extension check ignores case on a file URL, and a single quote mark
    ' does not count as a quoted string.
    Assert.Equal("a.png", CommonTools.BaseName("/x/a.png"))
    Assert.Equal("png", CommonTools.Suffix("/x/a.png"))
    Assert.Null(CommonTools.Suffix("/x/noext"))
    Assert.True(CommonTools.IsBlockedExt("file:///x/run.EXE"))
    Assert.False(CommonTools.IsBlockedExt("file:///x/page.htm"))
    Assert.Equal("ab", CommonTools.RemoveQuotes("""ab"""))
    Assert.False(CommonTools.IsQuotedString(""""))
  End Sub

  <Fact>
  Public Sub TimestampReadsBack()
    Dim t As Date = CommonTools.TimestampToDate(CommonTools.Timestamp())
    ' The range starts at 0, so the time read back must not be later than now, and it may lag by
    ' up to 5 seconds.
    Assert.InRange((Now - t).TotalSeconds, 0, 5)
  End Sub

  <Fact>
  Public Sub ProductHomeHoldsTheFourFolders()
    Dim home As String = TestHome.Folder
    ' Resetting Home here undoes any move an earlier test made. Each of the four folders must then
    ' sit directly under Home and exist.
    ProductInfo.ResetProductHome(home)
    For Each f As String In {ProductInfo.MyFiles, ProductInfo.MyPrograms, ProductInfo.MyBackups, ProductInfo.MyFractalImages}
      Assert.Equal(home, Path.GetDirectoryName(f))
      Assert.True(Directory.Exists(f), f)
    Next
    Assert.Equal(Path.Combine(ProductInfo.MyPrograms, "p.xml"), ProductInfo.MyProgram("p.xml"))
    Assert.Equal(Path.Combine(ProductInfo.MyFiles, "f.xml"), GlobalState.FullPathToMyFile("f.xml"))
  End Sub
End Class

Public Class XMLToolsTests
  Private Shared Function SaveValue(file As String, value As String) As Boolean
    ' Save writes a single Item element holding the value. LoadValue turns a failed Load into
    ' Nothing.
    Return XMLTools.Save("Test", file, Sub(w) w.WriteElementString("Item", value))
  End Function

  Private Shared Function LoadValue(file As String) As String
    Dim v As String = Nothing
    If Not XMLTools.Load("Test", file, Nothing, Sub(r) v = r.ReadElementString("Item")) Then Return Nothing
    Return v
  End Function

  <Fact>
  Public Sub SaveKeepsBackupAndLoadReadsBack()
    Dim file As String = Path.Combine(TestHome.NewFolder(), "a.xml")
    Assert.True(SaveValue(file, "one"))
    ' The second save moves the first content into a .bak beside the file and leaves no .tmp
    ' behind.
    Assert.True(SaveValue(file, "two"))
    Assert.Equal("two", LoadValue(file))
    Assert.Equal("one", LoadValue(Path.ChangeExtension(file, "bak")))
    Assert.False(IO.File.Exists(Path.ChangeExtension(file, "tmp")))
  End Sub

  <Fact>
  Public Sub FailedSaveLeavesTheFileAndLoadRefusesBadFiles()
    Dim file As String = Path.Combine(TestHome.NewFolder(), "a.xml")
    Assert.True(SaveValue(file, "one"))
    ' A writer that throws makes Save return False, and the file keeps its earlier content. The
    ' exception message reaches DebugOutput.
    Assert.False(XMLTools.Save("Test", file, Sub(w) Throw New IOException("disk full")))
    Assert.Equal("one", LoadValue(file))
    Assert.Contains("disk full", DebugOutput.Text())
    ' Both a missing file and unclosed XML make Load fail, so LoadValue returns Nothing.
    Assert.Null(LoadValue(file & ".missing"))
    IO.File.WriteAllText(file, "<Item>unclosed")
    Assert.Null(LoadValue(file))
  End Sub

  <Fact>
  Public Sub NumbersReadBackTheSameInAnotherCulture()
    Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Dim sb As New Text.StringBuilder
    ' Numbers are written under a comma culture and read after the original culture is back. Equal
    ' values mean the attribute text does not depend on the culture.
    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    Try
      Dim w As New XMLTools.XmlTextWriterEx(sb)
      w.WriteStartElement("Item")
      w.SaveAttribute("D", 1.5, 0.0)
      w.SaveAttribute("S", 2.5F, 0.0F)
      w.WriteEndElement()
      w.Close()
    Finally
      Threading.Thread.CurrentThread.CurrentCulture = culture
    End Try
    Dim r As New XMLTools.XmlTextReaderEx(sb.ToString())
    r.MoveToContent()
    Assert.Equal(1.5, r.LoadAttribute("D", 0.0))
    Assert.Equal(2.5F, r.LoadAttribute("S", 0.0F))
  End Sub
End Class

Public Class GlobalStateTests
  <Fact>
  Public Sub SaveAndLoadKeepSettings()
    Dim home As String = TestHome.Folder
    ' Home is reset so that gs.Save writes "My Global State.xml" into the test Home.
    ProductInfo.ResetProductHome(home)
    Dim gs As New GlobalState
    Dim scale As Integer = GlobalState.PreviewWindowScale, texture As String = GlobalState.TextureFolder
    Try
      GlobalState.PreviewWindowScale = 55
      GlobalState.GFI_UniformSpacing = True
      GlobalState.GFI_Count = 77
      GlobalState.GFI_Amplitude = 0.25
      GlobalState.GFI_ImagePath = "/img/a.png"
      GlobalState.TextureFolder = home
      gs.Save()
      Dim xml As String = IO.File.ReadAllText(Path.Combine(home, "My Global State.xml"))
      Assert.DoesNotContain("GFI_PhaseShift", xml)  ' defaults are not written
      ' Every saved setting is overwritten before the load, so each assert below can only pass if
      ' LoadXML restores it.
      GlobalState.PreviewWindowScale = 1
      GlobalState.GFI_UniformSpacing = False
      GlobalState.GFI_Count = 2
      GlobalState.GFI_Amplitude = 1
      GlobalState.GFI_ImagePath = ""
      GlobalState.GFI_PhaseShift = 5
      GlobalState.TextureFolder = ""
      gs.LoadXML()
      Assert.Equal(55, GlobalState.PreviewWindowScale)
      Assert.True(GlobalState.GFI_UniformSpacing)
      Assert.Equal(77, GlobalState.GFI_Count)
      Assert.Equal(0.25F, GlobalState.GFI_Amplitude)
      Assert.Equal("/img/a.png", GlobalState.GFI_ImagePath)
      ' PhaseShift was 5 and is not in the file, yet it comes back as 90, so LoadXML sets a
      ' setting missing from the file back to 90.
      Assert.Equal(90, GlobalState.GFI_PhaseShift)
      Assert.Equal(home, GlobalState.TextureFolder)
    Finally
      ' PreviewWindowScale and TextureFolder get their saved values back, while the GFI settings
      ' are set to fixed values.
      GlobalState.PreviewWindowScale = scale
      GlobalState.TextureFolder = texture
      GlobalState.GFI_UniformSpacing = False
      GlobalState.GFI_Count = 50
      GlobalState.GFI_Amplitude = 0.8
      GlobalState.GFI_ImagePath = ""
    End Try
  End Sub
End Class
