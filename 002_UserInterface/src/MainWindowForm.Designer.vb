<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainWindowForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainWindowForm))
        Me.MainMenu = New System.Windows.Forms.MenuStrip
        Me.MenuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileNew = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuFileOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileClose = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuFileSaveViewers = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileSaveViewersAs = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuEditUsers = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuEditPreferences = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuEditAddViewer = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuEditViewerName = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparatorSDEditMode = New System.Windows.Forms.ToolStripSeparator
        Me.MenuEditScenarioDetails = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuView = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuViewToolbar = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuViewZoomIn = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuViewZoomOut = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuViewZoomRemove = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuViewCriteria = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuViewAnnual = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuViewRollup = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuViewSynchronize = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuViewVisualization = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuViewScenarioDetails = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuModels = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuModelsRun = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuModelsCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuReports = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuReportsSelect = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuReportsCreate = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuReportsFinished = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuReportsCancel = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuWindow = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuWindowCascade = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuWindowTileVertically = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuWindowTileHorizontally = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuHelpOn = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripPanelLeft = New System.Windows.Forms.ToolStripPanel
        Me.ToolStripPanelRight = New System.Windows.Forms.ToolStripPanel
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusBarProgress = New System.Windows.Forms.ToolStripProgressBar
        Me.StatusBarLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusBarSpringSeparator = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusBarUserName = New System.Windows.Forms.ToolStripStatusLabel
        Me.Separator = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusBarDate = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripPanelBottom = New System.Windows.Forms.ToolStripPanel
        Me.ToolStripPanelTop = New System.Windows.Forms.ToolStripPanel
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.TBBtnNewDocument = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.TBBtnOpenDocument = New System.Windows.Forms.ToolStripButton
        Me.TBBtnSaveDocument = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator
        Me.TBBtnAddViewer = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator
        Me.TBBtnCriteriaView = New System.Windows.Forms.ToolStripButton
        Me.TBBtnAnnualView = New System.Windows.Forms.ToolStripButton
        Me.TBBtnRollupView = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.TBBtnSelectReports = New System.Windows.Forms.ToolStripButton
        Me.TBBtnCreateReports = New System.Windows.Forms.ToolStripButton
        Me.TBBtnFinishedReports = New System.Windows.Forms.ToolStripButton
        Me.Sep3 = New System.Windows.Forms.ToolStripSeparator
        Me.TBBtnVisualization = New System.Windows.Forms.ToolStripButton
        Me.MainMenu.SuspendLayout()
        Me.MainStatusStrip.SuspendLayout()
        Me.ToolStripPanelTop.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFile, Me.MenuEdit, Me.MenuView, Me.MenuModels, Me.MenuReports, Me.MenuWindow, Me.MenuHelp})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.MdiWindowListItem = Me.MenuWindow
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(1429, 24)
        Me.MainMenu.TabIndex = 0
        Me.MainMenu.Text = "MenuStrip1"
        '
        'MenuFile
        '
        Me.MenuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFileNew, Me.ToolStripSeparator11, Me.MenuFileOpen, Me.MenuFileClose, Me.ToolStripSeparator12, Me.MenuFileSaveViewers, Me.MenuFileSaveViewersAs, Me.ToolStripSeparator7, Me.MenuFileExit})
        Me.MenuFile.MergeIndex = 1
        Me.MenuFile.Name = "MenuFile"
        Me.MenuFile.Size = New System.Drawing.Size(37, 20)
        Me.MenuFile.Text = "&File"
        '
        'MenuFileNew
        '
        Me.MenuFileNew.Image = My.Resources.Resources.NewDocument16x16
        Me.MenuFileNew.Name = "MenuFileNew"
        Me.MenuFileNew.Size = New System.Drawing.Size(180, 22)
        Me.MenuFileNew.Text = "&New Viewer Set"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(177, 6)
        '
        'MenuFileOpen
        '
        Me.MenuFileOpen.Image = My.Resources.Resources.OpenFile16x16
        Me.MenuFileOpen.Name = "MenuFileOpen"
        Me.MenuFileOpen.Size = New System.Drawing.Size(180, 22)
        Me.MenuFileOpen.Text = "&Open Viewer Set..."
        '
        'MenuFileClose
        '
        Me.MenuFileClose.Name = "MenuFileClose"
        Me.MenuFileClose.Size = New System.Drawing.Size(180, 22)
        Me.MenuFileClose.Text = "&Close Viewer Set"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(177, 6)
        '
        'MenuFileSaveViewers
        '
        Me.MenuFileSaveViewers.Image = My.Resources.Resources.FileSave16x16
        Me.MenuFileSaveViewers.Name = "MenuFileSaveViewers"
        Me.MenuFileSaveViewers.Size = New System.Drawing.Size(180, 22)
        Me.MenuFileSaveViewers.Text = "&Save Viewer Set"
        '
        'MenuFileSaveViewersAs
        '
        Me.MenuFileSaveViewersAs.Image = My.Resources.Resources.FileSaveAs16x16
        Me.MenuFileSaveViewersAs.Name = "MenuFileSaveViewersAs"
        Me.MenuFileSaveViewersAs.Size = New System.Drawing.Size(180, 22)
        Me.MenuFileSaveViewersAs.Text = "Save Viewer Set &As..."
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(177, 6)
        '
        'MenuFileExit
        '
        Me.MenuFileExit.Name = "MenuFileExit"
        Me.MenuFileExit.Size = New System.Drawing.Size(180, 22)
        Me.MenuFileExit.Text = "E&xit"
        '
        'MenuEdit
        '
        Me.MenuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuEditUsers, Me.ToolStripSeparator20, Me.MenuEditPreferences, Me.ToolStripSeparator8, Me.MenuEditAddViewer, Me.MenuEditViewerName, Me.ToolStripSeparatorSDEditMode, Me.MenuEditScenarioDetails})
        Me.MenuEdit.MergeIndex = 2
        Me.MenuEdit.Name = "MenuEdit"
        Me.MenuEdit.Size = New System.Drawing.Size(39, 20)
        Me.MenuEdit.Text = "&Edit"
        '
        'MenuEditUsers
        '
        Me.MenuEditUsers.Image = My.Resources.Resources.Users16x16
        Me.MenuEditUsers.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MenuEditUsers.Name = "MenuEditUsers"
        Me.MenuEditUsers.Size = New System.Drawing.Size(214, 22)
        Me.MenuEditUsers.Text = "&Users..."
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator20.Size = New System.Drawing.Size(211, 6)
        '
        'MenuEditPreferences
        '
        Me.MenuEditPreferences.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MenuEditPreferences.Name = "MenuEditPreferences"
        Me.MenuEditPreferences.Size = New System.Drawing.Size(214, 22)
        Me.MenuEditPreferences.Text = "&Preferences..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(211, 6)
        '
        'MenuEditAddViewer
        '
        Me.MenuEditAddViewer.Image = My.Resources.Resources.AddViewer16x16
        Me.MenuEditAddViewer.Name = "MenuEditAddViewer"
        Me.MenuEditAddViewer.Size = New System.Drawing.Size(214, 22)
        Me.MenuEditAddViewer.Text = "&Add Viewer"
        '
        'MenuEditViewerName
        '
        Me.MenuEditViewerName.Name = "MenuEditViewerName"
        Me.MenuEditViewerName.Size = New System.Drawing.Size(214, 22)
        Me.MenuEditViewerName.Text = "&Rename Viewer..."
        '
        'ToolStripSeparatorSDEditMode
        '
        Me.ToolStripSeparatorSDEditMode.Name = "ToolStripSeparatorSDEditMode"
        Me.ToolStripSeparatorSDEditMode.Size = New System.Drawing.Size(211, 6)
        '
        'MenuEditScenarioDetails
        '
        Me.MenuEditScenarioDetails.Name = "MenuEditScenarioDetails"
        Me.MenuEditScenarioDetails.Size = New System.Drawing.Size(214, 22)
        Me.MenuEditScenarioDetails.Text = "Scenario Details &Edit Mode"
        '
        'MenuView
        '
        Me.MenuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuViewToolbar, Me.ToolStripSeparator2, Me.MenuViewZoomIn, Me.MenuViewZoomOut, Me.MenuViewZoomRemove, Me.ToolStripSeparator5, Me.MenuViewCriteria, Me.MenuViewAnnual, Me.MenuViewRollup, Me.ToolStripSeparator13, Me.MenuViewSynchronize, Me.ToolStripSeparator4, Me.MenuViewVisualization, Me.ToolStripSeparator6, Me.MenuViewScenarioDetails})
        Me.MenuView.MergeIndex = 3
        Me.MenuView.Name = "MenuView"
        Me.MenuView.Size = New System.Drawing.Size(44, 20)
        Me.MenuView.Text = "&View"
        '
        'MenuViewToolbar
        '
        Me.MenuViewToolbar.Name = "MenuViewToolbar"
        Me.MenuViewToolbar.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewToolbar.Text = "&Toolbar"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(231, 6)
        '
        'MenuViewZoomIn
        '
        Me.MenuViewZoomIn.Image = My.Resources.Resources.ZoomIn16x16
        Me.MenuViewZoomIn.Name = "MenuViewZoomIn"
        Me.MenuViewZoomIn.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewZoomIn.Text = "Zoom &In"
        '
        'MenuViewZoomOut
        '
        Me.MenuViewZoomOut.Image = My.Resources.Resources.ZoomOut16x16
        Me.MenuViewZoomOut.Name = "MenuViewZoomOut"
        Me.MenuViewZoomOut.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewZoomOut.Text = "Zoom &Out"
        '
        'MenuViewZoomRemove
        '
        Me.MenuViewZoomRemove.Name = "MenuViewZoomRemove"
        Me.MenuViewZoomRemove.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewZoomRemove.Text = "Re&move Zoom"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(231, 6)
        '
        'MenuViewCriteria
        '
        Me.MenuViewCriteria.Image = My.Resources.Resources.EFTCriteria16x16
        Me.MenuViewCriteria.Name = "MenuViewCriteria"
        Me.MenuViewCriteria.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewCriteria.Text = "EFT &Criteria"
        '
        'MenuViewAnnual
        '
        Me.MenuViewAnnual.Image = My.Resources.Resources.Annual16x16
        Me.MenuViewAnnual.Name = "MenuViewAnnual"
        Me.MenuViewAnnual.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewAnnual.Text = "&Annual"
        '
        'MenuViewRollup
        '
        Me.MenuViewRollup.Image = My.Resources.Resources.Rollup16x16
        Me.MenuViewRollup.Name = "MenuViewRollup"
        Me.MenuViewRollup.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewRollup.Text = "&Roll-Up"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(231, 6)
        '
        'MenuViewSynchronize
        '
        Me.MenuViewSynchronize.Name = "MenuViewSynchronize"
        Me.MenuViewSynchronize.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewSynchronize.Text = "Synchronize Viewers"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(231, 6)
        '
        'MenuViewVisualization
        '
        Me.MenuViewVisualization.Image = My.Resources.Resources.Visualization16x16
        Me.MenuViewVisualization.Name = "MenuViewVisualization"
        Me.MenuViewVisualization.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewVisualization.Text = "Meander &Visualization..."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(231, 6)
        '
        'MenuViewScenarioDetails
        '
        Me.MenuViewScenarioDetails.Name = "MenuViewScenarioDetails"
        Me.MenuViewScenarioDetails.Size = New System.Drawing.Size(234, 22)
        Me.MenuViewScenarioDetails.Text = "&Scenario Details and Reviews..."
        '
        'MenuModels
        '
        Me.MenuModels.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuModelsRun, Me.ToolStripSeparator14, Me.MenuModelsCancel})
        Me.MenuModels.Name = "MenuModels"
        Me.MenuModels.Size = New System.Drawing.Size(58, 20)
        Me.MenuModels.Text = "&Models"
        '
        'MenuModelsRun
        '
        Me.MenuModelsRun.Name = "MenuModelsRun"
        Me.MenuModelsRun.Size = New System.Drawing.Size(110, 22)
        Me.MenuModelsRun.Text = "&Run..."
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(107, 6)
        '
        'MenuModelsCancel
        '
        Me.MenuModelsCancel.Image = My.Resources.Resources.Cancel16x16
        Me.MenuModelsCancel.Name = "MenuModelsCancel"
        Me.MenuModelsCancel.Size = New System.Drawing.Size(110, 22)
        Me.MenuModelsCancel.Text = "&Cancel"
        '
        'MenuReports
        '
        Me.MenuReports.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuReportsSelect, Me.ToolStripSeparator15, Me.MenuReportsCreate, Me.ToolStripSeparator16, Me.MenuReportsFinished, Me.ToolStripSeparator17, Me.MenuReportsCancel})
        Me.MenuReports.Name = "MenuReports"
        Me.MenuReports.Size = New System.Drawing.Size(59, 20)
        Me.MenuReports.Text = "&Reports"
        '
        'MenuReportsSelect
        '
        Me.MenuReportsSelect.Image = My.Resources.Resources.SelectReports16x16
        Me.MenuReportsSelect.Name = "MenuReportsSelect"
        Me.MenuReportsSelect.Size = New System.Drawing.Size(161, 22)
        Me.MenuReportsSelect.Text = "&Select..."
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(158, 6)
        '
        'MenuReportsCreate
        '
        Me.MenuReportsCreate.Image = My.Resources.Resources.CreateReports16x16
        Me.MenuReportsCreate.Name = "MenuReportsCreate"
        Me.MenuReportsCreate.Size = New System.Drawing.Size(161, 22)
        Me.MenuReportsCreate.Text = "C&reate..."
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(158, 6)
        '
        'MenuReportsFinished
        '
        Me.MenuReportsFinished.Image = My.Resources.Resources.FinishedReports16x16
        Me.MenuReportsFinished.Name = "MenuReportsFinished"
        Me.MenuReportsFinished.Size = New System.Drawing.Size(161, 22)
        Me.MenuReportsFinished.Text = "&Finished Reports"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(158, 6)
        '
        'MenuReportsCancel
        '
        Me.MenuReportsCancel.Image = My.Resources.Resources.Cancel16x16
        Me.MenuReportsCancel.Name = "MenuReportsCancel"
        Me.MenuReportsCancel.Size = New System.Drawing.Size(161, 22)
        Me.MenuReportsCancel.Text = "&Cancel"
        '
        'MenuWindow
        '
        Me.MenuWindow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuWindowCascade, Me.MenuWindowTileVertically, Me.MenuWindowTileHorizontally})
        Me.MenuWindow.Name = "MenuWindow"
        Me.MenuWindow.Size = New System.Drawing.Size(63, 20)
        Me.MenuWindow.Text = "&Window"
        '
        'MenuWindowCascade
        '
        Me.MenuWindowCascade.Name = "MenuWindowCascade"
        Me.MenuWindowCascade.Size = New System.Drawing.Size(160, 22)
        Me.MenuWindowCascade.Text = "&Cascade"
        '
        'MenuWindowTileVertically
        '
        Me.MenuWindowTileVertically.Name = "MenuWindowTileVertically"
        Me.MenuWindowTileVertically.Size = New System.Drawing.Size(160, 22)
        Me.MenuWindowTileVertically.Text = "Tile &Vertically"
        '
        'MenuWindowTileHorizontally
        '
        Me.MenuWindowTileHorizontally.Name = "MenuWindowTileHorizontally"
        Me.MenuWindowTileHorizontally.Size = New System.Drawing.Size(160, 22)
        Me.MenuWindowTileHorizontally.Text = "Tile &Horizontally"
        '
        'MenuHelp
        '
        Me.MenuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuHelpOn, Me.ToolStripSeparator1, Me.MenuHelpAbout})
        Me.MenuHelp.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.MenuHelp.MergeIndex = 4
        Me.MenuHelp.Name = "MenuHelp"
        Me.MenuHelp.Size = New System.Drawing.Size(44, 20)
        Me.MenuHelp.Text = "&Help"
        '
        'MenuHelpOn
        '
        Me.MenuHelpOn.Image = My.Resources.Resources.helpicon
        Me.MenuHelpOn.Name = "MenuHelpOn"
        Me.MenuHelpOn.Size = New System.Drawing.Size(244, 22)
        Me.MenuHelpOn.Text = "Application &Help"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(241, 6)
        '
        'MenuHelpAbout
        '
        Me.MenuHelpAbout.Name = "MenuHelpAbout"
        Me.MenuHelpAbout.Size = New System.Drawing.Size(244, 22)
        Me.MenuHelpAbout.Text = "About the Ecological Flows Tool"
        '
        'ToolStripPanelLeft
        '
        Me.ToolStripPanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.ToolStripPanelLeft.Location = New System.Drawing.Point(0, 24)
        Me.ToolStripPanelLeft.Name = "ToolStripPanelLeft"
        Me.ToolStripPanelLeft.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.ToolStripPanelLeft.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ToolStripPanelLeft.Size = New System.Drawing.Size(0, 661)
        '
        'ToolStripPanelRight
        '
        Me.ToolStripPanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStripPanelRight.Location = New System.Drawing.Point(1429, 24)
        Me.ToolStripPanelRight.Name = "ToolStripPanelRight"
        Me.ToolStripPanelRight.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.ToolStripPanelRight.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ToolStripPanelRight.Size = New System.Drawing.Size(0, 661)
        '
        'MainStatusStrip
        '
        Me.MainStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusBarProgress, Me.StatusBarLabel, Me.StatusBarSpringSeparator, Me.StatusBarUserName, Me.Separator, Me.StatusBarDate})
        Me.MainStatusStrip.Location = New System.Drawing.Point(0, 663)
        Me.MainStatusStrip.Name = "MainStatusStrip"
        Me.MainStatusStrip.Size = New System.Drawing.Size(1429, 22)
        Me.MainStatusStrip.TabIndex = 5
        Me.MainStatusStrip.Text = "StatusStrip1"
        '
        'StatusBarProgress
        '
        Me.StatusBarProgress.Name = "StatusBarProgress"
        Me.StatusBarProgress.Size = New System.Drawing.Size(100, 16)
        '
        'StatusBarLabel
        '
        Me.StatusBarLabel.Name = "StatusBarLabel"
        Me.StatusBarLabel.Size = New System.Drawing.Size(205, 17)
        Me.StatusBarLabel.Text = "Initializing Application - Please Wait..."
        '
        'StatusBarSpringSeparator
        '
        Me.StatusBarSpringSeparator.Name = "StatusBarSpringSeparator"
        Me.StatusBarSpringSeparator.Size = New System.Drawing.Size(998, 17)
        Me.StatusBarSpringSeparator.Spring = True
        '
        'StatusBarUserName
        '
        Me.StatusBarUserName.Name = "StatusBarUserName"
        Me.StatusBarUserName.Size = New System.Drawing.Size(62, 17)
        Me.StatusBarUserName.Text = "UserName"
        '
        'Separator
        '
        Me.Separator.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Separator.Image = My.Resources.Resources.tbspacer
        Me.Separator.Name = "Separator"
        Me.Separator.Size = New System.Drawing.Size(16, 17)
        Me.Separator.Text = "Separator"
        '
        'StatusBarDate
        '
        Me.StatusBarDate.Name = "StatusBarDate"
        Me.StatusBarDate.Size = New System.Drawing.Size(31, 17)
        Me.StatusBarDate.Text = "Date"
        '
        'ToolStripPanelBottom
        '
        Me.ToolStripPanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripPanelBottom.Location = New System.Drawing.Point(0, 663)
        Me.ToolStripPanelBottom.Name = "ToolStripPanelBottom"
        Me.ToolStripPanelBottom.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanelBottom.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanelBottom.Size = New System.Drawing.Size(1429, 0)
        '
        'ToolStripPanelTop
        '
        Me.ToolStripPanelTop.Controls.Add(Me.MainToolStrip)
        Me.ToolStripPanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStripPanelTop.Location = New System.Drawing.Point(0, 24)
        Me.ToolStripPanelTop.Name = "ToolStripPanelTop"
        Me.ToolStripPanelTop.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanelTop.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanelTop.Size = New System.Drawing.Size(1429, 54)
        '
        'MainToolStrip
        '
        Me.MainToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TBBtnNewDocument, Me.ToolStripSeparator9, Me.TBBtnOpenDocument, Me.TBBtnSaveDocument, Me.ToolStripSeparator18, Me.TBBtnAddViewer, Me.ToolStripSeparator19, Me.TBBtnCriteriaView, Me.TBBtnAnnualView, Me.TBBtnRollupView, Me.ToolStripSeparator10, Me.TBBtnSelectReports, Me.TBBtnCreateReports, Me.TBBtnFinishedReports, Me.Sep3, Me.TBBtnVisualization})
        Me.MainToolStrip.Location = New System.Drawing.Point(3, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(1309, 54)
        Me.MainToolStrip.TabIndex = 0
        '
        'TBBtnNewDocument
        '
        Me.TBBtnNewDocument.Enabled = False
        Me.TBBtnNewDocument.Image = My.Resources.Resources.NewDocument32x32
        Me.TBBtnNewDocument.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnNewDocument.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnNewDocument.Name = "TBBtnNewDocument"
        Me.TBBtnNewDocument.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.TBBtnNewDocument.Size = New System.Drawing.Size(132, 51)
        Me.TBBtnNewDocument.Tag = ""
        Me.TBBtnNewDocument.Text = "New Viewer Set"
        Me.TBBtnNewDocument.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnNewDocument.ToolTipText = "Create a New EFT Trade-Off Analysis Viewer Set"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 54)
        '
        'TBBtnOpenDocument
        '
        Me.TBBtnOpenDocument.Enabled = False
        Me.TBBtnOpenDocument.Image = My.Resources.Resources.OpenFile32x32
        Me.TBBtnOpenDocument.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnOpenDocument.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnOpenDocument.Name = "TBBtnOpenDocument"
        Me.TBBtnOpenDocument.Padding = New System.Windows.Forms.Padding(18, 0, 18, 0)
        Me.TBBtnOpenDocument.Size = New System.Drawing.Size(133, 51)
        Me.TBBtnOpenDocument.Tag = ""
        Me.TBBtnOpenDocument.Text = "Open Viewer Set"
        Me.TBBtnOpenDocument.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnOpenDocument.ToolTipText = "Open an Existing EFT Trade-Off Analysis Viewer Set"
        '
        'TBBtnSaveDocument
        '
        Me.TBBtnSaveDocument.Enabled = False
        Me.TBBtnSaveDocument.Image = My.Resources.Resources.FileSave32x32
        Me.TBBtnSaveDocument.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnSaveDocument.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnSaveDocument.Name = "TBBtnSaveDocument"
        Me.TBBtnSaveDocument.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.TBBtnSaveDocument.Size = New System.Drawing.Size(132, 51)
        Me.TBBtnSaveDocument.Text = "Save Viewer Set"
        Me.TBBtnSaveDocument.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnSaveDocument.ToolTipText = "Save the Current EFT Trade-Off Analysis Viewer Set"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(6, 54)
        '
        'TBBtnAddViewer
        '
        Me.TBBtnAddViewer.Enabled = False
        Me.TBBtnAddViewer.Image = My.Resources.Resources.AddViewer32x32
        Me.TBBtnAddViewer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnAddViewer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnAddViewer.Name = "TBBtnAddViewer"
        Me.TBBtnAddViewer.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TBBtnAddViewer.Size = New System.Drawing.Size(77, 51)
        Me.TBBtnAddViewer.Tag = ""
        Me.TBBtnAddViewer.Text = "Add Viewer"
        Me.TBBtnAddViewer.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnAddViewer.ToolTipText = "Add a New Viewer to Current Viewer Set"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(6, 54)
        '
        'TBBtnCriteriaView
        '
        Me.TBBtnCriteriaView.Enabled = False
        Me.TBBtnCriteriaView.Image = My.Resources.Resources.EFTCriteria32x32
        Me.TBBtnCriteriaView.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnCriteriaView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnCriteriaView.Name = "TBBtnCriteriaView"
        Me.TBBtnCriteriaView.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TBBtnCriteriaView.Size = New System.Drawing.Size(89, 51)
        Me.TBBtnCriteriaView.Text = "Show Criteria"
        Me.TBBtnCriteriaView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnCriteriaView.ToolTipText = "Show the EFT Criteria for the Current Viewer"
        '
        'TBBtnAnnualView
        '
        Me.TBBtnAnnualView.Enabled = False
        Me.TBBtnAnnualView.Image = My.Resources.Resources.Annual32x32
        Me.TBBtnAnnualView.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnAnnualView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnAnnualView.Name = "TBBtnAnnualView"
        Me.TBBtnAnnualView.Padding = New System.Windows.Forms.Padding(15, 0, 15, 0)
        Me.TBBtnAnnualView.Size = New System.Drawing.Size(111, 51)
        Me.TBBtnAnnualView.Text = "Show Annual"
        Me.TBBtnAnnualView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnAnnualView.ToolTipText = "Shows Annual View for the Current Viewer"
        '
        'TBBtnRollupView
        '
        Me.TBBtnRollupView.Enabled = False
        Me.TBBtnRollupView.Image = My.Resources.Resources.Rollup32x32
        Me.TBBtnRollupView.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnRollupView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnRollupView.Name = "TBBtnRollupView"
        Me.TBBtnRollupView.Padding = New System.Windows.Forms.Padding(14, 0, 14, 0)
        Me.TBBtnRollupView.Size = New System.Drawing.Size(111, 51)
        Me.TBBtnRollupView.Text = "Show Roll-Up"
        Me.TBBtnRollupView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnRollupView.ToolTipText = "Shows Roll-Up View for the Current Viewer"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 54)
        '
        'TBBtnSelectReports
        '
        Me.TBBtnSelectReports.Enabled = False
        Me.TBBtnSelectReports.Image = My.Resources.Resources.SelectReports32x32
        Me.TBBtnSelectReports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnSelectReports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnSelectReports.Name = "TBBtnSelectReports"
        Me.TBBtnSelectReports.Padding = New System.Windows.Forms.Padding(12, 0, 11, 0)
        Me.TBBtnSelectReports.Size = New System.Drawing.Size(108, 51)
        Me.TBBtnSelectReports.Text = "Select Reports"
        Me.TBBtnSelectReports.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'TBBtnCreateReports
        '
        Me.TBBtnCreateReports.Enabled = False
        Me.TBBtnCreateReports.Image = My.Resources.Resources.map_graph1
        Me.TBBtnCreateReports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnCreateReports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnCreateReports.Name = "TBBtnCreateReports"
        Me.TBBtnCreateReports.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.TBBtnCreateReports.Size = New System.Drawing.Size(108, 51)
        Me.TBBtnCreateReports.Text = "Create Reports"
        Me.TBBtnCreateReports.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'TBBtnFinishedReports
        '
        Me.TBBtnFinishedReports.Enabled = False
        Me.TBBtnFinishedReports.Image = My.Resources.Resources.FinishedReports32x32
        Me.TBBtnFinishedReports.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnFinishedReports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnFinishedReports.Name = "TBBtnFinishedReports"
        Me.TBBtnFinishedReports.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.TBBtnFinishedReports.Size = New System.Drawing.Size(108, 51)
        Me.TBBtnFinishedReports.Text = "Finished Reports"
        Me.TBBtnFinishedReports.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnFinishedReports.ToolTipText = "Show Finished Reports"
        '
        'Sep3
        '
        Me.Sep3.Name = "Sep3"
        Me.Sep3.Size = New System.Drawing.Size(6, 54)
        '
        'TBBtnVisualization
        '
        Me.TBBtnVisualization.Enabled = False
        Me.TBBtnVisualization.Image = My.Resources.Resources.Visualization32x32
        Me.TBBtnVisualization.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TBBtnVisualization.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TBBtnVisualization.Name = "TBBtnVisualization"
        Me.TBBtnVisualization.Size = New System.Drawing.Size(127, 51)
        Me.TBBtnVisualization.Text = "Meander Visualization"
        Me.TBBtnVisualization.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TBBtnVisualization.ToolTipText = "Show Meander Visualization"
        '
        'MainWindowForm
        '
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(1429, 685)
        Me.Controls.Add(Me.ToolStripPanelTop)
        Me.Controls.Add(Me.ToolStripPanelBottom)
        Me.Controls.Add(Me.MainStatusStrip)
        Me.Controls.Add(Me.ToolStripPanelRight)
        Me.Controls.Add(Me.ToolStripPanelLeft)
        Me.Controls.Add(Me.MainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MainMenu
        Me.MinimumSize = New System.Drawing.Size(600, 340)
        Me.Name = "MainWindowForm"
        Me.Text = "Ecological Flows Tool"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.MainStatusStrip.ResumeLayout(False)
        Me.MainStatusStrip.PerformLayout()
        Me.ToolStripPanelTop.ResumeLayout(False)
        Me.ToolStripPanelTop.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripPanelLeft As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ToolStripPanelRight As System.Windows.Forms.ToolStripPanel
    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusBarProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents StatusBarLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripPanelBottom As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ToolStripPanelTop As System.Windows.Forms.ToolStripPanel
    Friend WithEvents MenuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuHelpOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarSpringSeparator As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusBarUserName As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Separator As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusBarDate As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuModels As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEditUsers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEditPreferences As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuWindowCascade As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuWindowTileVertically As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuWindowTileHorizontally As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents TBBtnSelectReports As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnCriteriaView As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnFinishedReports As System.Windows.Forms.ToolStripButton
    Friend WithEvents Sep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TBBtnVisualization As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnOpenDocument As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnSaveDocument As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnAnnualView As System.Windows.Forms.ToolStripButton
    Friend WithEvents TBBtnRollupView As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TBBtnCreateReports As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuFileNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileSaveViewers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileSaveViewersAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuViewToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuViewZoomIn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuViewZoomOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuViewVisualization As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuModelsRun As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuModelsCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuReportsCreate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuReportsCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuReportsSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuReportsFinished As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuEditViewerName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuViewAnnual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuViewRollup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuViewSynchronize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuViewCriteria As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TBBtnAddViewer As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuViewZoomRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TBBtnNewDocument As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuFileClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEditAddViewer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuViewScenarioDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorSDEditMode As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuEditScenarioDetails As System.Windows.Forms.ToolStripMenuItem
End Class
