Partial Class FractalGenerator
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            m_HourglassArrowCursor.Dispose()
            m_HourglassArrowCursor = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FractalGenerator))
        Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.menuFile = New System.Windows.Forms.MenuItem()
        Me.menuFileNew = New System.Windows.Forms.MenuItem()
        Me.menuFileOpen = New System.Windows.Forms.MenuItem()
        Me.menuFileClose = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.menuFileSave = New System.Windows.Forms.MenuItem()
        Me.menuFileSaveFractalImage = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.menuFileReset = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.menuFileRegisterProduct = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.menuFileExit = New System.Windows.Forms.MenuItem()
        Me.menuView = New System.Windows.Forms.MenuItem()
        Me.menuViewPropertiesWindow = New System.Windows.Forms.MenuItem()
        Me.menuViewDataWindow = New System.Windows.Forms.MenuItem()
        Me.menuViewInformationWinodw = New System.Windows.Forms.MenuItem()
        Me.menuViewDebugWindow = New System.Windows.Forms.MenuItem()
        Me.MenuItem15 = New System.Windows.Forms.MenuItem()
        Me.menuViewResize = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.menuViewZoomIn = New System.Windows.Forms.MenuItem()
        Me.menuViewZoomOut = New System.Windows.Forms.MenuItem()
        Me.MenuItem14 = New System.Windows.Forms.MenuItem()
        Me.menuViewHome = New System.Windows.Forms.MenuItem()
        Me.menuTools = New System.Windows.Forms.MenuItem()
        Me.menuToolsPreviewJulia = New System.Windows.Forms.MenuItem()
        Me.menuToolsShowOrbit = New System.Windows.Forms.MenuItem()
        Me.menuToolsGetPoint = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.menuToolsPreviewFractal = New System.Windows.Forms.MenuItem()
        Me.menuToolsGenerateNew = New System.Windows.Forms.MenuItem()
        Me.menuToolsCompileAll = New System.Windows.Forms.MenuItem()
        Me.menuToolsGo = New System.Windows.Forms.MenuItem()
        Me.menuToolsStop = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.menuToolsGenerateScaledImage = New System.Windows.Forms.MenuItem()
        Me.menuToolsGenerateImageSet = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.menuToolsClearTextureCache = New System.Windows.Forms.MenuItem()
        Me.menuToolsClearSampleData = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.menuToolsBackupMyPrograms = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.menuToolsOptions = New System.Windows.Forms.MenuItem()
        Me.menuHelp = New System.Windows.Forms.MenuItem()
        Me.menuHelpOpenDocumentation = New System.Windows.Forms.MenuItem()
        Me.menuHelpOpenSitemap = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.menuHelpTutorials = New System.Windows.Forms.MenuItem()
        Me.menuHelpExamples = New System.Windows.Forms.MenuItem()
        Me.MenuItem13 = New System.Windows.Forms.MenuItem()
        Me.menuHelpAboutMiveNex = New System.Windows.Forms.MenuItem()
        Me.tbToolbar = New System.Windows.Forms.ToolBar()
        Me.tbNew = New System.Windows.Forms.ToolBarButton()
        Me.tbOpen = New System.Windows.Forms.ToolBarButton()
        Me.tbSave = New System.Windows.Forms.ToolBarButton()
        Me.tbSep1 = New System.Windows.Forms.ToolBarButton()
        Me.tbProperties = New System.Windows.Forms.ToolBarButton()
        Me.tbDataInfo = New System.Windows.Forms.ToolBarButton()
        Me.tbInfo = New System.Windows.Forms.ToolBarButton()
        Me.tbDebug = New System.Windows.Forms.ToolBarButton()
        Me.tbSep2 = New System.Windows.Forms.ToolBarButton()
        Me.tbResizeImage = New System.Windows.Forms.ToolBarButton()
        Me.tbSep3 = New System.Windows.Forms.ToolBarButton()
        Me.tbZoomIn = New System.Windows.Forms.ToolBarButton()
        Me.tbZoomOut = New System.Windows.Forms.ToolBarButton()
        Me.tbHome = New System.Windows.Forms.ToolBarButton()
        Me.tbSep4 = New System.Windows.Forms.ToolBarButton()
        Me.tbPreviewJulia = New System.Windows.Forms.ToolBarButton()
        Me.tbShowOrbit = New System.Windows.Forms.ToolBarButton()
        Me.tbGetPoint = New System.Windows.Forms.ToolBarButton()
        Me.tbSep5 = New System.Windows.Forms.ToolBarButton()
        Me.tbPreviewFractal = New System.Windows.Forms.ToolBarButton()
        Me.tbGenerateNew = New System.Windows.Forms.ToolBarButton()
        Me.tbGo = New System.Windows.Forms.ToolBarButton()
        Me.tbStop = New System.Windows.Forms.ToolBarButton()
        Me.tbSep6 = New System.Windows.Forms.ToolBarButton()
        Me.tbSaveImage = New System.Windows.Forms.ToolBarButton()
        Me.tbSep7 = New System.Windows.Forms.ToolBarButton()
        Me.tbOpenDocumentation = New System.Windows.Forms.ToolBarButton()
        Me.ilsToolbar = New System.Windows.Forms.ImageList(Me.components)
        Me.statusBar = New Utilities.StatusBarEx()
        Me.statusPanel = New System.Windows.Forms.StatusBarPanel()
        Me.progressPanel = New System.Windows.Forms.StatusBarPanel()
        Me.pnlFractal = New System.Windows.Forms.Panel()
        Me.picFractal = New ImageTools.PictureBoxEx()
        Me.tmrLoad = New System.Windows.Forms.Timer(Me.components)
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton()
        CType(Me.statusPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.progressPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFractal.SuspendLayout()
        CType(Me.picFractal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuView, Me.menuTools, Me.menuHelp})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFileNew, Me.menuFileOpen, Me.menuFileClose, Me.MenuItem4, Me.menuFileSave, Me.menuFileSaveFractalImage, Me.MenuItem1, Me.menuFileReset, Me.MenuItem6, Me.menuFileRegisterProduct, Me.MenuItem10, Me.menuFileExit})
        Me.menuFile.Text = "File"
        '
        'menuFileNew
        '
        Me.menuFileNew.Index = 0
        Me.menuFileNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.menuFileNew.Text = "New Window"
        '
        'menuFileOpen
        '
        Me.menuFileOpen.Index = 1
        Me.menuFileOpen.Text = "Open"
        '
        'menuFileClose
        '
        Me.menuFileClose.Index = 2
        Me.menuFileClose.Text = "Close"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.Text = "-"
        '
        'menuFileSave
        '
        Me.menuFileSave.Index = 4
        Me.menuFileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.menuFileSave.Text = "Save Fractal Properties..."
        '
        'menuFileSaveFractalImage
        '
        Me.menuFileSaveFractalImage.Index = 5
        Me.menuFileSaveFractalImage.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS
        Me.menuFileSaveFractalImage.Text = "Save Fractal Image..."
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 6
        Me.MenuItem1.Text = "-"
        '
        'menuFileReset
        '
        Me.menuFileReset.Index = 7
        Me.menuFileReset.Shortcut = System.Windows.Forms.Shortcut.CtrlU
        Me.menuFileReset.Text = "Reset to Defaults"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 8
        Me.MenuItem6.Text = "-"
        '
        'menuFileRegisterProduct
        '
        Me.menuFileRegisterProduct.Index = 9
        Me.menuFileRegisterProduct.Text = "Register Product..."
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 10
        Me.MenuItem10.Text = "-"
        '
        'menuFileExit
        '
        Me.menuFileExit.Index = 11
        Me.menuFileExit.Text = "Exit"
        '
        'menuView
        '
        Me.menuView.Index = 1
        Me.menuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuViewPropertiesWindow, Me.menuViewDataWindow, Me.menuViewInformationWinodw, Me.menuViewDebugWindow, Me.MenuItem15, Me.menuViewResize, Me.MenuItem3, Me.menuViewZoomIn, Me.menuViewZoomOut, Me.MenuItem14, Me.menuViewHome})
        Me.menuView.Text = "View"
        '
        'menuViewPropertiesWindow
        '
        Me.menuViewPropertiesWindow.Index = 0
        Me.menuViewPropertiesWindow.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.menuViewPropertiesWindow.Text = "Properties Window"
        '
        'menuViewDataWindow
        '
        Me.menuViewDataWindow.Index = 1
        Me.menuViewDataWindow.Shortcut = System.Windows.Forms.Shortcut.F6
        Me.menuViewDataWindow.Text = "Data Information Window"
        '
        'menuViewInformationWinodw
        '
        Me.menuViewInformationWinodw.Index = 2
        Me.menuViewInformationWinodw.Shortcut = System.Windows.Forms.Shortcut.F7
        Me.menuViewInformationWinodw.Text = "Information Window"
        '
        'menuViewDebugWindow
        '
        Me.menuViewDebugWindow.Index = 3
        Me.menuViewDebugWindow.Shortcut = System.Windows.Forms.Shortcut.F8
        Me.menuViewDebugWindow.Text = "Error/Debug Window"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 4
        Me.MenuItem15.Text = "-"
        '
        'menuViewResize
        '
        Me.menuViewResize.Index = 5
        Me.menuViewResize.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.menuViewResize.Text = "Resize..."
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 6
        Me.MenuItem3.Text = "-"
        '
        'menuViewZoomIn
        '
        Me.menuViewZoomIn.Index = 7
        Me.menuViewZoomIn.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.menuViewZoomIn.Text = "Zoom In"
        '
        'menuViewZoomOut
        '
        Me.menuViewZoomOut.Index = 8
        Me.menuViewZoomOut.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftZ
        Me.menuViewZoomOut.Text = "Zoom Out"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 9
        Me.MenuItem14.Text = "-"
        '
        'menuViewHome
        '
        Me.menuViewHome.Index = 10
        Me.menuViewHome.Shortcut = System.Windows.Forms.Shortcut.CtrlH
        Me.menuViewHome.Text = "Home"
        '
        'menuTools
        '
        Me.menuTools.Index = 2
        Me.menuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuToolsPreviewJulia, Me.menuToolsShowOrbit, Me.menuToolsGetPoint, Me.MenuItem11, Me.menuToolsPreviewFractal, Me.menuToolsGenerateNew, Me.menuToolsCompileAll, Me.menuToolsGo, Me.menuToolsStop, Me.MenuItem5, Me.menuToolsGenerateScaledImage, Me.menuToolsGenerateImageSet, Me.MenuItem7, Me.menuToolsClearTextureCache, Me.menuToolsClearSampleData, Me.MenuItem8, Me.menuToolsBackupMyPrograms, Me.MenuItem9, Me.menuToolsOptions})
        Me.menuTools.Text = "Tools"
        '
        'menuToolsPreviewJulia
        '
        Me.menuToolsPreviewJulia.Index = 0
        Me.menuToolsPreviewJulia.Shortcut = System.Windows.Forms.Shortcut.CtrlJ
        Me.menuToolsPreviewJulia.Text = "Preview Julia"
        '
        'menuToolsShowOrbit
        '
        Me.menuToolsShowOrbit.Index = 1
        Me.menuToolsShowOrbit.Shortcut = System.Windows.Forms.Shortcut.CtrlT
        Me.menuToolsShowOrbit.Text = "Show Orbit"
        '
        'menuToolsGetPoint
        '
        Me.menuToolsGetPoint.Index = 2
        Me.menuToolsGetPoint.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.menuToolsGetPoint.Text = "Copy Point to Clipboard"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 3
        Me.MenuItem11.Text = "-"
        '
        'menuToolsPreviewFractal
        '
        Me.menuToolsPreviewFractal.Index = 4
        Me.menuToolsPreviewFractal.Shortcut = System.Windows.Forms.Shortcut.CtrlF
        Me.menuToolsPreviewFractal.Text = "Preview Fractal"
        '
        'menuToolsGenerateNew
        '
        Me.menuToolsGenerateNew.Index = 5
        Me.menuToolsGenerateNew.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftD
        Me.menuToolsGenerateNew.Text = "Display Fractal in New Window"
        '
        'menuToolsCompileAll
        '
        Me.menuToolsCompileAll.Index = 6
        Me.menuToolsCompileAll.Text = "Display Fractal / Compile All"
        '
        'menuToolsGo
        '
        Me.menuToolsGo.Index = 7
        Me.menuToolsGo.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.menuToolsGo.Text = "Display Fractal"
        '
        'menuToolsStop
        '
        Me.menuToolsStop.Index = 8
        Me.menuToolsStop.Shortcut = System.Windows.Forms.Shortcut.CtrlQ
        Me.menuToolsStop.Text = "Cancel Display"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 9
        Me.MenuItem5.Text = "-"
        '
        'menuToolsGenerateScaledImage
        '
        Me.menuToolsGenerateScaledImage.Index = 10
        Me.menuToolsGenerateScaledImage.Text = "Generate Scaled Image..."
        '
        'menuToolsGenerateImageSet
        '
        Me.menuToolsGenerateImageSet.Index = 11
        Me.menuToolsGenerateImageSet.Text = "Generate Image Set..."
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 12
        Me.MenuItem7.Text = "-"
        '
        'menuToolsClearTextureCache
        '
        Me.menuToolsClearTextureCache.Index = 13
        Me.menuToolsClearTextureCache.Text = "Clear Texture Cache"
        '
        'menuToolsClearSampleData
        '
        Me.menuToolsClearSampleData.Index = 14
        Me.menuToolsClearSampleData.Text = "Clear Sample Data"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 15
        Me.MenuItem8.Text = "-"
        '
        'menuToolsBackupMyPrograms
        '
        Me.menuToolsBackupMyPrograms.Index = 16
        Me.menuToolsBackupMyPrograms.Text = "Backup My Programs"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 17
        Me.MenuItem9.Text = "-"
        '
        'menuToolsOptions
        '
        Me.menuToolsOptions.Index = 18
        Me.menuToolsOptions.Text = "Options..."
        '
        'menuHelp
        '
        Me.menuHelp.Index = 3
        Me.menuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuHelpOpenDocumentation, Me.menuHelpOpenSitemap, Me.MenuItem2, Me.menuHelpTutorials, Me.menuHelpExamples, Me.MenuItem13, Me.menuHelpAboutMiveNex})
        Me.menuHelp.Text = "Help"
        '
        'menuHelpOpenDocumentation
        '
        Me.menuHelpOpenDocumentation.Index = 0
        Me.menuHelpOpenDocumentation.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.menuHelpOpenDocumentation.Text = "Open Documentation..."
        '
        'menuHelpOpenSitemap
        '
        Me.menuHelpOpenSitemap.Index = 1
        Me.menuHelpOpenSitemap.Text = "Open Site Map..."
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "-"
        '
        'menuHelpTutorials
        '
        Me.menuHelpTutorials.Index = 3
        Me.menuHelpTutorials.Text = "MiveNex Tutorials..."
        '
        'menuHelpExamples
        '
        Me.menuHelpExamples.Index = 4
        Me.menuHelpExamples.Text = "MiveNex Examples..."
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 5
        Me.MenuItem13.Text = "-"
        '
        'menuHelpAboutMiveNex
        '
        Me.menuHelpAboutMiveNex.Index = 6
        Me.menuHelpAboutMiveNex.Text = "About MiveNex..."
        '
        'tbToolbar
        '
        Me.tbToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.tbToolbar.AutoSize = False
        Me.tbToolbar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbNew, Me.tbOpen, Me.tbSave, Me.tbSep1, Me.tbProperties, Me.tbDataInfo, Me.tbInfo, Me.tbDebug, Me.tbSep2, Me.tbResizeImage, Me.tbSep3, Me.tbZoomIn, Me.tbZoomOut, Me.tbHome, Me.tbSep4, Me.tbPreviewJulia, Me.tbShowOrbit, Me.tbGetPoint, Me.tbSep5, Me.tbPreviewFractal, Me.tbGenerateNew, Me.tbGo, Me.tbStop, Me.tbSep6, Me.tbSaveImage, Me.tbSep7, Me.tbOpenDocumentation})
        Me.tbToolbar.DropDownArrows = True
        Me.tbToolbar.ImageList = Me.ilsToolbar
        Me.tbToolbar.Location = New System.Drawing.Point(0, 0)
        Me.tbToolbar.Name = "tbToolbar"
        Me.tbToolbar.ShowToolTips = True
        Me.tbToolbar.Size = New System.Drawing.Size(600, 25)
        Me.tbToolbar.TabIndex = 0
        '
        'tbNew
        '
        Me.tbNew.ImageIndex = 0
        Me.tbNew.Name = "tbNew"
        Me.tbNew.ToolTipText = "New Window"
        '
        'tbOpen
        '
        Me.tbOpen.ImageIndex = 1
        Me.tbOpen.Name = "tbOpen"
        Me.tbOpen.ToolTipText = "Open File"
        '
        'tbSave
        '
        Me.tbSave.ImageIndex = 2
        Me.tbSave.Name = "tbSave"
        Me.tbSave.ToolTipText = "Save Fractal Properties"
        '
        'tbSep1
        '
        Me.tbSep1.Name = "tbSep1"
        Me.tbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbProperties
        '
        Me.tbProperties.ImageIndex = 3
        Me.tbProperties.Name = "tbProperties"
        Me.tbProperties.ToolTipText = "View Properties Window"
        '
        'tbDataInfo
        '
        Me.tbDataInfo.ImageIndex = 4
        Me.tbDataInfo.Name = "tbDataInfo"
        Me.tbDataInfo.ToolTipText = "View Data Information Window"
        '
        'tbInfo
        '
        Me.tbInfo.ImageIndex = 5
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.ToolTipText = "View Information Window"
        '
        'tbDebug
        '
        Me.tbDebug.ImageIndex = 6
        Me.tbDebug.Name = "tbDebug"
        Me.tbDebug.ToolTipText = "View Error/Debug Window"
        '
        'tbSep2
        '
        Me.tbSep2.Name = "tbSep2"
        Me.tbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbResizeImage
        '
        Me.tbResizeImage.ImageIndex = 7
        Me.tbResizeImage.Name = "tbResizeImage"
        Me.tbResizeImage.ToolTipText = "Resize"
        '
        'tbSep3
        '
        Me.tbSep3.Name = "tbSep3"
        Me.tbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbZoomIn
        '
        Me.tbZoomIn.ImageIndex = 8
        Me.tbZoomIn.Name = "tbZoomIn"
        Me.tbZoomIn.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbZoomIn.ToolTipText = "Zoom In"
        '
        'tbZoomOut
        '
        Me.tbZoomOut.ImageIndex = 9
        Me.tbZoomOut.Name = "tbZoomOut"
        Me.tbZoomOut.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbZoomOut.ToolTipText = "Zoom Out"
        '
        'tbHome
        '
        Me.tbHome.ImageIndex = 10
        Me.tbHome.Name = "tbHome"
        Me.tbHome.ToolTipText = "Home"
        '
        'tbSep4
        '
        Me.tbSep4.Name = "tbSep4"
        Me.tbSep4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbPreviewJulia
        '
        Me.tbPreviewJulia.ImageIndex = 11
        Me.tbPreviewJulia.Name = "tbPreviewJulia"
        Me.tbPreviewJulia.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbPreviewJulia.ToolTipText = "Preview Julia"
        '
        'tbShowOrbit
        '
        Me.tbShowOrbit.ImageIndex = 12
        Me.tbShowOrbit.Name = "tbShowOrbit"
        Me.tbShowOrbit.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbShowOrbit.ToolTipText = "Show Orbit"
        '
        'tbGetPoint
        '
        Me.tbGetPoint.ImageIndex = 13
        Me.tbGetPoint.Name = "tbGetPoint"
        Me.tbGetPoint.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.tbGetPoint.ToolTipText = "Copy Point to Clipboard"
        '
        'tbSep5
        '
        Me.tbSep5.Name = "tbSep5"
        Me.tbSep5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbPreviewFractal
        '
        Me.tbPreviewFractal.ImageIndex = 14
        Me.tbPreviewFractal.Name = "tbPreviewFractal"
        Me.tbPreviewFractal.ToolTipText = "Preview Fractal"
        '
        'tbGenerateNew
        '
        Me.tbGenerateNew.ImageIndex = 15
        Me.tbGenerateNew.Name = "tbGenerateNew"
        Me.tbGenerateNew.ToolTipText = "Display Fractal in New Window"
        '
        'tbGo
        '
        Me.tbGo.ImageIndex = 16
        Me.tbGo.Name = "tbGo"
        Me.tbGo.ToolTipText = "Display Fractal"
        '
        'tbStop
        '
        Me.tbStop.ImageIndex = 17
        Me.tbStop.Name = "tbStop"
        Me.tbStop.ToolTipText = "Cancel Display"
        '
        'tbSep6
        '
        Me.tbSep6.Name = "tbSep6"
        Me.tbSep6.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbSaveImage
        '
        Me.tbSaveImage.ImageIndex = 18
        Me.tbSaveImage.Name = "tbSaveImage"
        Me.tbSaveImage.ToolTipText = "Save Fractal Image"
        '
        'tbSep7
        '
        Me.tbSep7.Name = "tbSep7"
        Me.tbSep7.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbOpenDocumentation
        '
        Me.tbOpenDocumentation.ImageIndex = 19
        Me.tbOpenDocumentation.Name = "tbOpenDocumentation"
        Me.tbOpenDocumentation.ToolTipText = "Open Documentation"
        '
        'ilsToolbar
        '
        Me.ilsToolbar.ImageStream = CType(resources.GetObject("ilsToolbar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsToolbar.TransparentColor = System.Drawing.Color.Magenta
        Me.ilsToolbar.Images.SetKeyName(0, "")
        Me.ilsToolbar.Images.SetKeyName(1, "")
        Me.ilsToolbar.Images.SetKeyName(2, "")
        Me.ilsToolbar.Images.SetKeyName(3, "")
        Me.ilsToolbar.Images.SetKeyName(4, "")
        Me.ilsToolbar.Images.SetKeyName(5, "")
        Me.ilsToolbar.Images.SetKeyName(6, "")
        Me.ilsToolbar.Images.SetKeyName(7, "")
        Me.ilsToolbar.Images.SetKeyName(8, "")
        Me.ilsToolbar.Images.SetKeyName(9, "")
        Me.ilsToolbar.Images.SetKeyName(10, "")
        Me.ilsToolbar.Images.SetKeyName(11, "")
        Me.ilsToolbar.Images.SetKeyName(12, "")
        Me.ilsToolbar.Images.SetKeyName(13, "")
        Me.ilsToolbar.Images.SetKeyName(14, "")
        Me.ilsToolbar.Images.SetKeyName(15, "")
        Me.ilsToolbar.Images.SetKeyName(16, "")
        Me.ilsToolbar.Images.SetKeyName(17, "")
        Me.ilsToolbar.Images.SetKeyName(18, "")
        Me.ilsToolbar.Images.SetKeyName(19, "")
        '
        'statusBar
        '
        Me.statusBar.Location = New System.Drawing.Point(0, 475)
        Me.statusBar.Name = "statusBar"
        Me.statusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.statusPanel, Me.progressPanel})
        Me.statusBar.ProgressBarPanelIndex = 1
        Me.statusBar.ShowPanels = True
        Me.statusBar.Size = New System.Drawing.Size(600, 24)
        Me.statusBar.TabIndex = 4
        '
        'statusPanel
        '
        Me.statusPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.statusPanel.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.statusPanel.Name = "statusPanel"
        Me.statusPanel.Width = 383
        '
        'progressPanel
        '
        Me.progressPanel.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.progressPanel.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.progressPanel.Name = "progressPanel"
        Me.progressPanel.Style = System.Windows.Forms.StatusBarPanelStyle.OwnerDraw
        Me.progressPanel.Width = 200
        '
        'pnlFractal
        '
        Me.pnlFractal.AutoScroll = True
        Me.pnlFractal.Controls.Add(Me.picFractal)
        Me.pnlFractal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFractal.Location = New System.Drawing.Point(0, 25)
        Me.pnlFractal.Name = "pnlFractal"
        Me.pnlFractal.Size = New System.Drawing.Size(600, 450)
        Me.pnlFractal.TabIndex = 5
        '
        'picFractal
        '
        Me.picFractal.BackColor = System.Drawing.Color.Silver
        Me.picFractal.BackgroundImage = CType(resources.GetObject("picFractal.BackgroundImage"), System.Drawing.Image)
        Me.picFractal.Location = New System.Drawing.Point(0, 0)
        Me.picFractal.Name = "picFractal"
        Me.picFractal.Size = New System.Drawing.Size(272, 248)
        Me.picFractal.TabIndex = 0
        Me.picFractal.TabStop = False
        '
        'tmrLoad
        '
        Me.tmrLoad.Interval = 1
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.ImageIndex = 20
        Me.ToolBarButton1.Name = "ToolBarButton1"
        Me.ToolBarButton1.ToolTipText = "Resize"
        '
        'FractalGenerator
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(600, 499)
        Me.Controls.Add(Me.pnlFractal)
        Me.Controls.Add(Me.statusBar)
        Me.Controls.Add(Me.tbToolbar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu
        Me.Name = "FractalGenerator"
        Me.Text = "MiveNex"
        CType(Me.statusPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.progressPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFractal.ResumeLayout(False)
        CType(Me.picFractal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents menuFile As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileClose As System.Windows.Forms.MenuItem
    Friend WithEvents ilsToolbar As System.Windows.Forms.ImageList
    Friend WithEvents tbNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSave As System.Windows.Forms.ToolBarButton
    Friend WithEvents statusBar As Utilities.StatusBarEx
    Friend WithEvents statusPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents progressPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents tbSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbZoomIn As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbZoomOut As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents tbGo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbProperties As System.Windows.Forms.ToolBarButton
    Friend WithEvents pnlFractal As System.Windows.Forms.Panel
    Friend WithEvents picFractal As ImageTools.PictureBoxEx
    Friend WithEvents tbPreviewJulia As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSep3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tmrLoad As System.Windows.Forms.Timer
    Friend WithEvents menuFileSaveFractalImage As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbGenerateNew As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewResize As System.Windows.Forms.MenuItem
    Friend WithEvents tbShowOrbit As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbHome As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbGetPoint As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbStop As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDebug As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbInfo As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbDataInfo As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbSaveImage As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbResizeImage As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents menuView As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem14 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem15 As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewDataWindow As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewInformationWinodw As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewDebugWindow As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewZoomIn As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewZoomOut As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewHome As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewPropertiesWindow As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuTools As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsPreviewJulia As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsShowOrbit As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsGetPoint As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsGenerateNew As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsGo As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsStop As System.Windows.Forms.MenuItem
    Friend WithEvents tbPreviewFractal As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuToolsPreviewFractal As System.Windows.Forms.MenuItem
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuToolsCompileAll As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents tbSep7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents menuHelpOpenDocumentation As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelpAboutMiveNex As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents tbOpenDocumentation As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsOptions As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileRegisterProduct As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsClearSampleData As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileReset As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsBackupMyPrograms As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsGenerateScaledImage As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelpOpenSitemap As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelpTutorials As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsGenerateImageSet As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelpExamples As System.Windows.Forms.MenuItem
    Friend WithEvents menuToolsClearTextureCache As System.Windows.Forms.MenuItem

End Class
