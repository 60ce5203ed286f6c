''' <summary>
''' Stores global state that persists and is shared across all users in the current session
''' </summary>
Public Class GlobalState
    'intiliasation defaults
    Private Const Default_PreviewImageFilterIndex As Integer = 1       'jpeg
    ''' <summary>
    ''' Each default below is used three ways: as the starting value of its public field, as the
    ''' fallback passed to LoadAttribute in Load, and as the value passed with the field to
    ''' SaveAttribute in Save, so changing one default changes all three uses.
    ''' </summary>
    Private Const Default_ImageFilterIndex As Integer = 1            'jpeg
    Private Const Default_ImageScaleFactor As Integer = 2           'twice output size if high resolution scan requested
    Private Const Default_ImageQuality As Integer = 100             '0-100 high is better
    ''' <summary>
    ''' This and the three batch defaults after it are Public, so code outside this class can read
    ''' them; the other defaults are Private.
    ''' </summary>
    Public Const Default_BatchSizeConstraint As Integer = 0         '0-(1/4)-(1/2)-(3/4)-1
    Public Const Default_BatchImageSize As Integer = 600
    Public Const Default_BatchOverrideOversampling As Boolean = False
    Public Const Default_BatchOversampling As Integer = 0
    Private Const Default_SpacesToIndent As Integer = 2
    Private Const Default_NotifyOnCompletion As Boolean = True
    Private Const Default_PromptForSave As Boolean = False
    Private Const Default_AutoSave As Boolean = False
    Private Const Default_ZoomBoxGrid As Boolean = False
    Private Const Default_PropertiesEditorClientWidth As Integer = 788
    Private Const Default_PropertiesEditorClientHeight As Integer = 558
    Private Const Default_PreviewWindowScale As Integer = 32
    Private Const Default_ConstrainAspectRatio As Boolean = False
    Private Const Default_AutoResize As Boolean = False
    Private Const Default_GFI_UniformSpacing As Boolean = False  'generate gradient from image
    Private Const Default_GFI_Count As Integer = 50
    Private Const Default_GFI_MinimumDistance As Integer = 4
    Private Const Default_GFI_MaximumDistance As Integer = 16
    ''' <summary>
    ''' The ! suffix makes 0.8 a Single literal, matching the type of GFI_Amplitude.
    ''' </summary>
    Private Const Default_GFI_Amplitude As Single = 0.8!
    Private Const Default_GFI_XFrequency As Integer = 1
    Private Const Default_GFI_YFrequency As Integer = 1
    Private Const Default_GFI_PhaseShift As Integer = 90
    Private Const Default_GFI_ImagePath As String = ""

    'preview defaults - set from app
    Private Shared Default_FilesFolder As String = ProductInfo.MyFiles
    ''' <summary>
    ''' These defaults are Shared variables rather than constants because their values come from
    ''' ProductInfo and MyDocuments when the class is first used; Load and Save still treat them as
    ''' defaults.
    ''' </summary>
    Private Shared Default_ImageFolder As String = ProductInfo.MyFractalImages
    Private Shared Default_BatchFolder As String = MyDocuments()
    ''' <summary>
    ''' This has the same source as Default_FilesFolder, so the preview and texture folders start
    ''' out equal.
    ''' </summary>
    Private Shared Default_PreviewFolder As String = ProductInfo.MyFiles

    'global state that persists across all users in the current session
    Public Shared TextureFolder As String = Default_FilesFolder
    ''' <summary>
    ''' Every field from here on is Public Shared and starts at its default; Load overwrites it,
    ''' Save reads it, and any caller can change it in between. TextureFolder starts from
    ''' Default_FilesFolder, since there is no separate texture default.
    ''' </summary>
    Public Shared ImageFolder As String = Default_ImageFolder
    Public Shared BatchFolder As String = Default_BatchFolder
    Public Shared PreviewFolder As String = Default_PreviewFolder
    Public Shared PreviewImageFilterIndex As Integer = Default_PreviewImageFilterIndex
    Public Shared ImageFilterIndex As Integer = Default_ImageFilterIndex
    Public Shared ImageScaleFactor As Integer = Default_ImageScaleFactor
    Public Shared ImageQuality As Integer = Default_ImageQuality
    Public Shared BatchSizeConstraint As Integer = Default_BatchSizeConstraint
    Public Shared BatchImageSize As Integer = Default_BatchImageSize
    Public Shared BatchOverrideOversampling As Boolean = Default_BatchOverrideOversampling
    Public Shared BatchOversampling As Integer = Default_BatchOversampling
    Public Shared SpacesToIndent As Integer = Default_SpacesToIndent
    Public Shared NotifyOnCompletion As Boolean = Default_NotifyOnCompletion
    Public Shared PromptForSave As Boolean = Default_PromptForSave
    Public Shared AutoSave As Boolean = Default_AutoSave
    Public Shared ZoomBoxGrid As Boolean = Default_ZoomBoxGrid
    Public Shared PropertiesEditorClientWidth As Integer = Default_PropertiesEditorClientWidth
    Public Shared PropertiesEditorClientHeight As Integer = Default_PropertiesEditorClientHeight
    Public Shared PreviewWindowScale As Integer = Default_PreviewWindowScale
    Public Shared ConstrainAspectRatio As Boolean = Default_ConstrainAspectRatio
    Public Shared AutoResize As Boolean = Default_AutoResize
    Public Shared GFI_UniformSpacing As Boolean = Default_GFI_UniformSpacing
    Public Shared GFI_Count As Integer = Default_GFI_Count
    Public Shared GFI_MinimumDistance As Integer = Default_GFI_MinimumDistance
    Public Shared GFI_MaximumDistance As Integer = Default_GFI_MaximumDistance
    Public Shared GFI_Amplitude As Single = Default_GFI_Amplitude
    Public Shared GFI_XFrequency As Integer = Default_GFI_XFrequency
    Public Shared GFI_YFrequency As Integer = Default_GFI_YFrequency
    Public Shared GFI_PhaseShift As Integer = Default_GFI_PhaseShift
    Public Shared GFI_ImagePath As String = Default_GFI_ImagePath

    'range of file and image locations
    Private Shared m_Folders As New Hashtable(100)

#Region "Load/Save"

    'xml element names used for load and save
    Private Const ElementName As String = "GlobalState"
    ''' <summary>
    ''' Save writes, and Load expects, a single Folders child holding zero or more Folder elements,
    ''' each with Type and Path attributes.
    ''' </summary>
    Private Const FoldersElementName As String = "Folders"
    Private Const FolderElementName As String = "Folder"

    ''' <summary>
    ''' The file path is per instance while the settings are shared, so every GlobalState object
    ''' loads and saves the same shared fields through its own path.
    ''' </summary>
    Private m_Path As String

    Public Sub New()
        ' The settings file is named My Global State.xml and is placed in ProductInfo.Home through
        ' MakePath.
        m_Path = MakePath(ProductInfo.Home, "My Global State.xml")
    End Sub

    Public Sub LoadXML()
        ' The private Load below is passed as the callback that XMLTools.Load hands a reader to.
        XMLTools.Load(ElementName, m_Path, Nothing, AddressOf Load)
    End Sub

    Private Sub Load(ByVal xtr As XMLTools.XmlTextReaderEx)
        ' The root must be the GlobalState element; any other root, a missing Folders element
        ' after it, or an unexpected node inside it throws the same bad file format exception.
        If xtr.IsElement(ElementName) Then
            Dim folder As String

            'load attributes
            folder = xtr.LoadAttribute("TextureFolder", Default_FilesFolder)
            If CommonTools.FolderExists(folder) Then TextureFolder = folder
            folder = xtr.LoadAttribute("ImageFolder", Default_ImageFolder)
            If CommonTools.FolderExists(folder) Then ImageFolder = folder
            folder = xtr.LoadAttribute("BatchFolder", Default_BatchFolder)
            If CommonTools.FolderExists(folder) Then BatchFolder = folder
            folder = xtr.LoadAttribute("PreviewFolder", Default_PreviewFolder)
            If CommonTools.FolderExists(folder) Then PreviewFolder = folder
            PreviewImageFilterIndex = xtr.LoadAttribute("PreviewImageFilterIndex", Default_PreviewImageFilterIndex)
            ImageFilterIndex = xtr.LoadAttribute("ImageFilterIndex", Default_ImageFilterIndex)
            ImageScaleFactor = xtr.LoadAttribute("ImageScaleFactor", Default_ImageScaleFactor)
            ImageQuality = xtr.LoadAttribute("ImageQuality", Default_ImageQuality)
            BatchSizeConstraint = xtr.LoadAttribute("BatchSizeConstraint", Default_BatchSizeConstraint)
            BatchImageSize = xtr.LoadAttribute("BatchImageSize", Default_BatchImageSize)
            BatchOverrideOversampling = xtr.LoadAttribute("BatchOverrideOversampling", Default_BatchOverrideOversampling)
            BatchOversampling = xtr.LoadAttribute("BatchOversampling", Default_BatchOversampling)
            SpacesToIndent = xtr.LoadAttribute("SpacesToIndent", Default_SpacesToIndent)
            NotifyOnCompletion = xtr.LoadAttribute("NotifyOnCompletion", Default_NotifyOnCompletion)
            PromptForSave = xtr.LoadAttribute("PromptForSave", Default_PromptForSave)
            AutoSave = xtr.LoadAttribute("AutoSave", Default_AutoSave)
            ZoomBoxGrid = xtr.LoadAttribute("ZoomBoxGrid", Default_ZoomBoxGrid)
            PropertiesEditorClientWidth = xtr.LoadAttribute("PropertiesEditorClientWidth", Default_PropertiesEditorClientWidth)
            PropertiesEditorClientHeight = xtr.LoadAttribute("PropertiesEditorClientHeight", Default_PropertiesEditorClientHeight)
            PreviewWindowScale = xtr.LoadAttribute("PreviewWindowScale", Default_PreviewWindowScale)
            ConstrainAspectRatio = xtr.LoadAttribute("ConstrainAspectRatio", Default_ConstrainAspectRatio)
            AutoResize = xtr.LoadAttribute("AutoResize", Default_AutoResize)
            GFI_UniformSpacing = xtr.LoadAttribute("GFI_UniformSpacing", Default_GFI_UniformSpacing)
            GFI_Count = xtr.LoadAttribute("GFI_Count", Default_GFI_Count)
            GFI_MinimumDistance = xtr.LoadAttribute("GFI_MinimumDistance", Default_GFI_MinimumDistance)
            GFI_MaximumDistance = xtr.LoadAttribute("GFI_MaximumDistance", Default_GFI_MaximumDistance)
            GFI_Amplitude = xtr.LoadAttribute("GFI_Amplitude", Default_GFI_Amplitude)
            GFI_XFrequency = xtr.LoadAttribute("GFI_XFrequency", Default_GFI_XFrequency)
            GFI_YFrequency = xtr.LoadAttribute("GFI_YFrequency", Default_GFI_YFrequency)
            GFI_PhaseShift = xtr.LoadAttribute("GFI_PhaseShift", Default_GFI_PhaseShift)
            GFI_ImagePath = xtr.LoadAttribute("GFI_ImagePath", Default_GFI_ImagePath)

            'load folder elements
            xtr.Read()
            If xtr.IsElement(FoldersElementName) Then
                ' An empty Folders element has no entries, so the loop is skipped and m_Folders
                ' keeps whatever it already held; loading never clears it.
                If Not xtr.IsEmptyElement Then
                    While xtr.Read()        'skips whitespace too
                        If xtr.IsElement(FolderElementName) Then
                            Dim suffix As String = xtr.GetAttribute("Type")
                            folder = xtr.GetAttribute("Path")
                            ' Entries go through UpdateFolder, so the Type is lowercased and a
                            ' later entry with the same Type replaces an earlier one; entries
                            ' whose folder no longer exists are dropped.
                            If CommonTools.FolderExists(folder) Then UpdateFolder(suffix, folder)
                        ElseIf xtr.IsEndElement Then
                            ' The first end tag reached is the closing Folders tag, which ends the
                            ' list.
                            Exit While
                        Else
                            Throw New Exception("bad file format")
                        End If
                    End While
                End If
            Else
                Throw New Exception("bad file format")
            End If
        Else
            Throw New Exception("bad file format")
        End If
    End Sub

    ''' <summary>
    ''' The private overload below is passed as the writer callback, in the same way LoadXML passes
    ''' Load.
    ''' </summary>
    Public Sub Save()
        XMLTools.Save(ElementName, m_Path, AddressOf Save)
    End Sub

    ''' <summary>
    ''' Writes one GlobalState element whose attributes follow the order Load reads them, each
    ''' paired with its default, then the Folders list.
    ''' </summary>
    Private Sub Save(ByVal xtw As XMLTools.XmlTextWriterEx)
        xtw.WriteStartElement(ElementName)
        xtw.SaveAttribute("TextureFolder", TextureFolder, Default_FilesFolder)
        xtw.SaveAttribute("ImageFolder", ImageFolder, Default_ImageFolder)
        xtw.SaveAttribute("BatchFolder", BatchFolder, Default_BatchFolder)
        xtw.SaveAttribute("PreviewFolder", PreviewFolder, Default_PreviewFolder)
        xtw.SaveAttribute("PreviewImageFilterIndex", PreviewImageFilterIndex, Default_PreviewImageFilterIndex)
        xtw.SaveAttribute("ImageFilterIndex", ImageFilterIndex, Default_ImageFilterIndex)
        xtw.SaveAttribute("ImageScaleFactor", ImageScaleFactor, Default_ImageScaleFactor)
        xtw.SaveAttribute("ImageQuality", ImageQuality, Default_ImageQuality)
        xtw.SaveAttribute("BatchSizeConstraint", BatchSizeConstraint, Default_BatchSizeConstraint)
        xtw.SaveAttribute("BatchImageSize", BatchImageSize, Default_BatchImageSize)
        xtw.SaveAttribute("BatchOverrideOversampling", BatchOverrideOversampling, Default_BatchOverrideOversampling)
        xtw.SaveAttribute("BatchOversampling", BatchOversampling, Default_BatchOversampling)
        xtw.SaveAttribute("SpacesToIndent", SpacesToIndent, Default_SpacesToIndent)
        xtw.SaveAttribute("NotifyOnCompletion", NotifyOnCompletion, Default_NotifyOnCompletion)
        xtw.SaveAttribute("PromptForSave", PromptForSave, Default_PromptForSave)
        xtw.SaveAttribute("AutoSave", AutoSave, Default_AutoSave)
        xtw.SaveAttribute("ZoomBoxGrid", ZoomBoxGrid, Default_ZoomBoxGrid)
        xtw.SaveAttribute("PropertiesEditorClientWidth", PropertiesEditorClientWidth, Default_PropertiesEditorClientWidth)
        xtw.SaveAttribute("PropertiesEditorClientHeight", PropertiesEditorClientHeight, Default_PropertiesEditorClientHeight)
        xtw.SaveAttribute("PreviewWindowScale", PreviewWindowScale, Default_PreviewWindowScale)
        xtw.SaveAttribute("ConstrainAspectRatio", ConstrainAspectRatio, Default_ConstrainAspectRatio)
        xtw.SaveAttribute("AutoResize", AutoResize, Default_AutoResize)
        xtw.SaveAttribute("GFI_UniformSpacing", GFI_UniformSpacing, Default_GFI_UniformSpacing)
        xtw.SaveAttribute("GFI_Count", GFI_Count, Default_GFI_Count)
        xtw.SaveAttribute("GFI_MinimumDistance", GFI_MinimumDistance, Default_GFI_MinimumDistance)
        xtw.SaveAttribute("GFI_MaximumDistance", GFI_MaximumDistance, Default_GFI_MaximumDistance)
        xtw.SaveAttribute("GFI_Amplitude", GFI_Amplitude, Default_GFI_Amplitude)
        xtw.SaveAttribute("GFI_XFrequency", GFI_XFrequency, Default_GFI_XFrequency)
        xtw.SaveAttribute("GFI_YFrequency", GFI_YFrequency, Default_GFI_YFrequency)
        xtw.SaveAttribute("GFI_PhaseShift", GFI_PhaseShift, Default_GFI_PhaseShift)
        xtw.SaveAttribute("GFI_ImagePath", GFI_ImagePath, Default_GFI_ImagePath)

        xtw.WriteStartElement(FoldersElementName)
        Dim de As DictionaryEntry
        ' Entries come out in Hashtable enumeration order, which need not match the order they
        ' were added.
        For Each de In m_Folders
            Dim suffix As String = CType(de.Key, String)
            Dim folder As String = CType(de.Value, String)
            ' The comparison ignores case, so a remembered folder that differs from
            ' Default_FilesFolder only in letter case is also left out; after the next Load,
            ' LookupFolder returns Default_FilesFolder for that suffix anyway.
            If String.Compare(folder, Default_FilesFolder, True) <> 0 Then  'don't save default folders
                xtw.WriteStartElement(FolderElementName)
                xtw.WriteAttributeString("Type", suffix)
                xtw.WriteAttributeString("Path", folder)
                xtw.WriteEndElement()
            End If
        Next
        ' This closes Folders, and the next call closes the GlobalState root, so the three end
        ' calls must stay paired with the three start calls.
        xtw.WriteEndElement()

        xtw.WriteEndElement()
    End Sub

#End Region

#Region "Locations"

    ''' <summary>
    ''' Keys are lowercased, so XML and xml share one entry; a suffix that was never browsed or
    ''' loaded falls back to Default_FilesFolder.
    ''' </summary>
    Private Shared Function LookupFolder(ByVal suffix As String) As String
        Dim key As String = suffix.ToLower
        If m_Folders.Contains(key) Then
            Return DirectCast(m_Folders.Item(key), String)
        Else
            Return Default_FilesFolder
        End If
    End Function

    ''' <summary>
    ''' Adds a new entry or overwrites an existing one, keeping one path per lowercased suffix; for
    ''' example, calling this with UGR and then with ugr leaves a single ugr entry holding the
    ''' second path.
    ''' </summary>
    Private Shared Sub UpdateFolder(ByVal suffix As String, ByVal path As String)
        Dim key As String = suffix.ToLower
        If m_Folders.Contains(key) Then
            m_Folders.Item(key) = path
        Else
            m_Folders.Add(key, path)
        End If
    End Sub

#End Region

#Region "File Browsing"

    ''' <summary>
    ''' Shows an open dialog limited to one extension and starting in the last folder used for that
    ''' suffix. On OK it remembers the chosen file's folder, returns the path through RelativePath
    ''' against Default_FilesFolder, and gives True. Cancel or an exception gives False, an
    ''' exception's message is shown, and the dialog is disposed in every case.
    ''' </summary>
    Public Shared Function BrowseForFile(ByVal type As String, ByVal suffix As String, ByRef path As String) As Boolean
        Dim ofd As New OpenFileDialog
        Try
            With ofd
                ' For type Gradient and suffix ugr the filter becomes Gradient Files(*.ugr)|*.ugr,
                ' with the suffix filling both {1} places.
                .Filter = String.Format("{0} Files(*.{1})|*.{1}", type, suffix)
                .FilterIndex = 1
                .Title = String.Format("Open {0} File", type)
                .RestoreDirectory = True
                .InitialDirectory = LookupFolder(suffix)
                If .ShowDialog() = DialogResult.OK Then
                    Dim folder As String = CommonTools.Directory(.FileName)
                    ' A Nothing folder leaves the remembered folder unchanged, but the path is
                    ' still returned.
                    If Not folder Is Nothing Then UpdateFolder(suffix, folder)
                    path = RelativePath(.FileName, Default_FilesFolder)
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            ShowError(ex.Message)
        Finally
            ofd.Dispose()
        End Try
        ' Reached only after an exception has been caught and shown, because both dialog outcomes
        ' return inside the Try.
        Return False
    End Function

    ''' <summary>
    ''' Works like the other overload but with a fixed XML and gradient filter; whichever type is
    ''' picked, the folder is remembered under the xml key, so both file types share one starting
    ''' folder.
    ''' </summary>
    Public Shared Function BrowseForFile(ByRef path As String) As Boolean
        Dim ofd As New OpenFileDialog
        Try
            With ofd
                .Filter = "All Files(*.xml;*.ugr)|*.xml;*.ugr|XML Files(*.xml)|*.xml|Gradient Files(*.ugr)|*.ugr"
                .FilterIndex = 1
                .Title = "Open File"
                .RestoreDirectory = True
                .InitialDirectory = LookupFolder("xml")
                If .ShowDialog() = DialogResult.OK Then
                    Dim folder As String = CommonTools.Directory(.FileName)
                    If Not folder Is Nothing Then UpdateFolder("xml", folder)
                    path = RelativePath(.FileName, Default_FilesFolder)
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            ShowError(ex.Message)
        Finally
            ofd.Dispose()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The optional filename primes the dialog; on OK the chosen folder is remembered under xml and
    ''' the path is returned relative to Default_FilesFolder, as in BrowseForFile.
    ''' </summary>
    Public Shared Function SaveFile(ByVal title As String, ByRef path As String, Optional ByVal filename As String = "") As Boolean
        Dim sfd As New SaveFileDialog
        Try
            With sfd
                .Filter = "XML Files (*.xml)|*.xml"
                .Title = title
                .OverwritePrompt = True
                .RestoreDirectory = True
                ' With DefaultExt set, the dialog adds .xml to a name typed without an extension.
                .DefaultExt = "xml"
                If String.IsNullOrEmpty(filename) Then      'no filename - use folder of last reference
                    .InitialDirectory = LookupFolder("xml")
                    .FileName = ""
                Else                                        'use filename to prime dialog
                    If IO.Path.IsPathRooted(filename) Then  '(filename is an absolute path)
                        .InitialDirectory = CommonTools.Directory(filename)
                    Else                                    'assume relative
                        .InitialDirectory = LookupFolder("xml")
                    End If
                    ' Only BaseName of the given filename goes in the name box, whichever folder
                    ' the dialog opens in.
                    .FileName = BaseName(filename)
                End If
                If .ShowDialog() = DialogResult.OK Then
                    Dim folder As String = CommonTools.Directory(.FileName)
                    If Not folder Is Nothing Then UpdateFolder("xml", folder)
                    path = RelativePath(.FileName, Default_FilesFolder)
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            ShowError(ex.Message)
        Finally
            sfd.Dispose()
        End Try
        Return False
    End Function

#End Region

#Region "XML File Handling"

    ''' <summary>
    ''' This uses the same base folder that the browse and save dialogs make their returned paths
    ''' relative to.
    ''' </summary>
    Public Shared Function FullPathToMyFile(ByVal path As String) As String
        'converts a path into a path with a base of folder for this application
        Return FullPath(path, Default_FilesFolder)
    End Function

    Public Shared Function RelativePathToMyFile(ByVal path As String) As String
        'converts a path into a path relative to folder for this application
        Return RelativePath(path, Default_FilesFolder)
    End Function

#End Region

End Class
