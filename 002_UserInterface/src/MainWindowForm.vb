' Runs the application's MDI main window: it holds the one open document of viewers, turns menu
' and toolbar clicks into document, viewer, model and report actions, and keeps command enabled
' and checked states in step with the shared g_AppState. The Click handlers route to shared On*
' action methods, and after most actions and g_AppState events UpdateUIForNewState recomputes the
' enable flags from scratch from database status, m_Document, the active viewer and whether models
' or reports are running. The constructor does not call Initialize, so it must be called after
' construction; the Load event separately subscribes to g_AppState events. Closing runs a chain of
' checks (running jobs, scenario details forms, validation, save prompt), where any refusal
' cancels the close, and only after all pass does it shut down and persist settings.
Option Explicit On

Imports DataMaster
Imports System.IO

Public Class MainWindowForm

    ''' <summary>
    ''' The open document, or Nothing when no document is open; DocumentValid, ViewersExist, the
    ''' title bar and the enable rules all key off this, and CloseCurrentDocument is the only place
    ''' shown that clears it.
    ''' </summary>
    Private m_Document As EFTDocument

#Region "Initialization"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ' Initialization code
    Public Sub Initialize()

        ' Initialize the Application State object
        Call InitializeAppState()

        ' Initialize the Toolbar
        Call InitializeToolbar()

        ' Initialize the Status Strip
        Call InitializeStatusBar()

        ' Update UI to reflect new state
        Call UpdateUIForNewState()

        ' Menu Visibility
        Call SetMenuVisibility()

        ' Restore the main state
        Call RestoreMainWindowState()
    End Sub

    ''' <summary>
    ''' Runs first in Initialize so g_AppState.MainWindow already points at this form before any
    ''' later step or event handler reads g_AppState.
    ''' </summary>
    Private Sub InitializeAppState()
        g_AppState.MainWindow = Me
    End Sub

    Private Sub InitializeToolbar()
        ' Restores the saved toolbar layout first; the visibility setting is applied after it, so
        ' the saved ToolbarVisible value is the one that ends up in effect.
        Call ToolStripManager.LoadSettings(Me)
        MainToolStrip.Visible = My.Settings.ToolbarVisible
        MenuViewToolbar.Checked = My.Settings.ToolbarVisible
    End Sub

    Private Sub InitializeStatusBar()
        StatusBarUserName.Text = GetWindowsUserID()
        StatusBarDate.Text = Now.ToLongDateString()
        StatusBarLabel.Text = "Ready"
    End Sub

    ''' <summary>
    ''' In read-only mode the Models menu, its separator and the scenario-details edit item are
    ''' hidden rather than only disabled, so their enable rules have no visible effect then.
    ''' </summary>
    Private Sub SetMenuVisibility()
        MenuModels.Visible = Not g_AppState.ReadOnlyMode
        ToolStripSeparatorSDEditMode.Visible = Not g_AppState.ReadOnlyMode
        MenuEditScenarioDetails.Visible = Not g_AppState.ReadOnlyMode
    End Sub

#End Region

#Region "Determine User Interface State"

    ''' <summary>
    ''' Picks one of three titles: only the product name with no document, "Untitled" for a document
    ''' that has never been saved, and otherwise the document's file name.
    ''' </summary>
    Private Sub UpdateTitleBar()
        If (m_Document Is Nothing) Then
            Me.Text = My.Application.Info.ProductName
        Else
            If String.IsNullOrEmpty(m_Document.FileName) Then
                Me.Text = My.Application.Info.ProductName & " - Untitled"
            Else
                Me.Text = My.Application.Info.ProductName & " - " & m_Document.FileName
            End If
        End If
    End Sub

    Private Sub UpdateLastOpenSaveFolder(ByVal sFileName As String)
        ' Keeps only the folder part, so opening or saving C:\Work\plan.eft makes C:\Work the
        ' starting folder of the next open or save dialog.
        g_AppState.LastOpenSaveFolder = IO.Path.GetDirectoryName(sFileName)
    End Sub

    ' Check whether all open scenario details forms can be closed
    Private Function CanCloseScenarioDetailsForms() As Boolean
        ' Stops at the first scenario details form that refuses, so forms after it are not asked;
        ' other MDI children are ignored.
        For Each f As Form In MdiChildren
            If TypeOf f Is ScenarioDetailsForm _
            AndAlso Not DirectCast(f, ScenarioDetailsForm).CanClose() Then
                Return False
            End If
        Next
        Return True ' all forms okay to close
    End Function

    ' Close any open scenario details forms
    Private Sub CloseScenarioDetailsForms()
        ' Closes without asking again, so it is meant to run only after
        ' CanCloseScenarioDetailsForms has returned True.
        For Each f As Form In MdiChildren
            If TypeOf f Is ScenarioDetailsForm Then
                DirectCast(f, ScenarioDetailsForm).CloseNoPrompt()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Validates every MDI child, viewers included, and stops at the first failure; used before
    ''' saving, before closing, and on every toolbar click.
    ''' </summary>
    Private Function ValidateOpenForms() As Boolean
        For Each f As Form In MdiChildren
            If Not f.Validate() Then
                Return False
            End If
        Next
        Return True ' all forms validated fine
    End Function

#End Region

#Region "Update the User Interface"

    ''' <summary>
    ''' Recomputes each command's enabled state from current conditions rather than from what
    ''' changed, so it can be called after any event in any order with the same result.
    ''' </summary>
    Public Sub UpdateUIForNewState()
        Call EnableNewDocument()
        Call EnableOpenDocument()
        Call EnableCloseDocument()
        Call EnableSaveDocument()

        Call EnableAddViewer()
        Call EnableRenameViewer()
        Call EnableEditUsers()
        Call EnableEditPreferences()
        Call EnableEditScenarioDetails()
        Call EnableViewerZoomIn()
        Call EnableViewerZoomOut()
        Call EnableRemoveZoom()

        Call EnableCriteriaView()
        Call EnableDetailsView()
        Call EnableSummaryView()

        Call EnableSynchronizeViewers()

        Call EnableVisualization()
        Call EnableViewScenarioDetails()
        Call EnableRunModels()
        Call EnableCancelModels()
        Call EnableCreateReports()

        Call EnableSelectReports()
        Call EnableShowFinishedReports()
        Call EnableCancelReports()
        Call EnableWindowMenus()

    End Sub

    ''' <summary>
    ''' Runs on Load, so g_AppState events raised before the form loads are not seen here; after
    ''' this each listed event refreshes the commands or the status bar.
    ''' </summary>
    Private Sub OnLoadMainWindow()
        ' Initialization
        AddHandler g_AppState.EFTEventViewerCreated, AddressOf OnViewerCreated
        AddHandler g_AppState.EFTEventViewerDestroyed, AddressOf OnViewerDestroyed
        AddHandler g_AppState.EFTEventViewerActivated, AddressOf OnViewerActivated
        AddHandler g_AppState.EFTEventViewerModeChanged, AddressOf OnViewerModeChanged
        AddHandler g_AppState.EFTEventViewerZoomed, AddressOf OnViewerZoomed
        AddHandler g_AppState.EFTEventStartRefreshAnnualData, AddressOf OnStartRefreshAnnualData
        AddHandler g_AppState.EFTEventEndRefreshAnnualData, AddressOf OnEndRefreshAnnualData
        AddHandler g_AppState.EFTEventTaskBatchStarted, AddressOf OnTaskBatchStarted
        AddHandler g_AppState.EFTEventTaskBatchFinished, AddressOf OnTaskBatchFinished
        AddHandler g_AppState.EFTScenarioDetailsFormActivated, AddressOf OnScenarioDetailsFormActivated
    End Sub

    ' Event Handlers
    Private Sub OnViewerCreated(ByVal s As Object, ByVal e As System.EventArgs)
        ' Viewer created, update user interface
        Call UpdateUIForNewState()
    End Sub

    ''' <summary>
    ''' MdiChildren counts scenario details forms too, so the viewer-mode buttons are only cleared
    ''' once no MDI child of any kind is left.
    ''' </summary>
    Private Sub OnViewerDestroyed(ByVal s As Object, ByVal e As System.EventArgs)
        ' Viewer destroyed, update user interface
        Call UpdateUIForNewState()

        ' If reaching zero children, then uncheck viewer modes
        If MdiChildren.Length = 0 Then
            ' No viewer remains to report a mode, so the toolbar buttons are unchecked here; they
            ' would otherwise keep showing the last viewer's mode.
            TBBtnCriteriaView.Checked = False
            TBBtnAnnualView.Checked = False
            TBBtnRollupView.Checked = False
        End If
    End Sub

    Private Sub OnViewerModeChanged(ByVal s As Object, ByVal e As System.EventArgs)
        ' Viewer mode changed, update user interface
        Call UpdateUIForNewState()
    End Sub

    Private Sub OnViewerZoomed(ByVal s As Object, ByVal e As System.EventArgs)
        ' Viewer zoomed, update the user interface
        Call UpdateUIForNewState()
    End Sub

    ''' <summary>
    ''' When the newly active child is not a viewer (for example a scenario details form), nothing
    ''' is changed here, and the mode buttons keep the previous viewer's state.
    ''' </summary>
    Private Sub OnViewerActivated(ByVal s As Object, ByVal e As System.EventArgs)
        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()

        If Not viewer Is Nothing Then
            ' Exactly one of the three buttons ends up checked, matching the active viewer's mode;
            ' the View menu copies these when it opens.
            TBBtnCriteriaView.Checked = (viewer.ViewerMode = EFTViewerMode.Criteria)
            TBBtnAnnualView.Checked = (viewer.ViewerMode = EFTViewerMode.Annual)
            TBBtnRollupView.Checked = (viewer.ViewerMode = EFTViewerMode.Rollup)
            Call UpdateUIForNewState()
        End If
    End Sub

    Private Sub OnScenarioDetailsFormActivated(ByVal s As Object, ByVal e As System.EventArgs)
        Call UpdateUIForNewState()
    End Sub

    ''' <summary>
    ''' Only the status text changes here; the commands are not refreshed for a data refresh.
    ''' </summary>
    Private Sub OnStartRefreshAnnualData(ByVal s As Object, ByVal e As System.EventArgs)
        ' Update the status bar that the app is refreshing
        StatusBarLabel.Text = My.Resources.S_UI_START_REFRESH_ANNUAL_DATA
    End Sub

    Private Sub OnEndRefreshAnnualData(ByVal s As Object, ByVal e As System.EventArgs)
        ' Update the status bar that the app is ready
        StatusBarLabel.Text = My.Resources.S_UI_READY_STATE
    End Sub

    Private Sub OnTaskBatchStarted(ByVal s As Object, ByVal e As System.EventArgs)
        Call UpdateUIForNewState()
    End Sub

    Private Sub OnTaskBatchFinished(ByVal s As Object, ByVal e As System.EventArgs)
        Call UpdateUIForNewState()
    End Sub

    ''' <summary>
    ''' Every enable rule except preferences and finished reports depends on this: without a
    ''' database connection, or with a program and database that are not compatible, those commands
    ''' stay disabled.
    ''' </summary>
    Private Function UIEnabled() As Boolean
        If g_AppState.ConnectedToDatabase = False Then Return False
        If g_AppState.EXEDBCompatible = False Then Return False
        Return True
    End Function

    Private Function ViewerActive() As Boolean
        If g_AppState.GetActiveViewer() Is Nothing Then Return False
        Return True
    End Function

    Private Function ViewersExist() As Boolean
        Return (m_Document IsNot Nothing) AndAlso (m_Document.Viewers.Count > 0)
    End Function

    ''' <summary>
    ''' Zoom applies only to a viewer in Annual mode; in Criteria or Rollup mode, or with no active
    ''' viewer, the command is disabled whatever the viewer reports.
    ''' </summary>
    Private Function ShouldEnableZoomIn() As Boolean
        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()

        If viewer Is Nothing Then _
            Return False

        If viewer.ViewerMode <> EFTViewerMode.Annual Then _
            Return False

        Return viewer.CanZoomIn
    End Function

    Private Function ShouldEnableZoomOut() As Boolean
        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()

        If viewer Is Nothing Then _
            Return False

        If viewer.ViewerMode <> EFTViewerMode.Annual Then _
            Return False

        Return viewer.CanZoomOut
    End Function

    Private Function ShouldEnableRemoveZoom() As Boolean
        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()

        If viewer Is Nothing Then _
            Return False

        If viewer.ViewerMode <> EFTViewerMode.Annual Then _
            Return False

        Return viewer.CanRemoveZoom
    End Function

    ''' <summary>
    ''' The toolbar buttons are the record of the current viewer mode; the menu items are synced
    ''' from them each time the View menu opens.
    ''' </summary>
    Private Sub OnViewMenuOpening()
        ' Synchronize the viewer mode menus
        MenuViewCriteria.Checked = TBBtnCriteriaView.Checked
        MenuViewAnnual.Checked = TBBtnAnnualView.Checked
        MenuViewRollup.Checked = TBBtnRollupView.Checked
    End Sub

    ''' <summary>
    ''' Enabled is set here only from the active child's type, overriding the value
    ''' EnableEditScenarioDetails set; Checked shows the active form's edit mode, and with no
    ''' scenario details form active the item is both unchecked and disabled.
    ''' </summary>
    Private Sub OnEditMenuOpening()
        ' Handle change for ensuring that enabled edit mode cannot
        ' be confused with save state in the main menu.
        If (MdiChildren.Length = 0) OrElse Not (TypeOf ActiveMdiChild Is ScenarioDetailsForm) Then
            MenuEditScenarioDetails.Enabled = False
            MenuEditScenarioDetails.Checked = False
        Else
            MenuEditScenarioDetails.Enabled = True
            MenuEditScenarioDetails.Checked = DirectCast(ActiveMdiChild, ScenarioDetailsForm).EditMode
        End If
    End Sub

    ''' <summary>
    ''' Matches viewers by name, restoring a minimized one before activating it; if several viewers
    ''' had the same name, each would be activated in turn and the last would remain active.
    ''' </summary>
    Private Sub ActivateWindowMenuViewer(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mwi As ViewerWindowMenuItem = DirectCast(sender, ViewerWindowMenuItem)
        For Each f As Form In MdiChildren
            If TypeOf f Is EFTViewerForm Then
                If DirectCast(f, EFTViewerForm).Viewer.Name = mwi.ViewerName Then
                    If f.WindowState = FormWindowState.Minimized Then _
                        f.WindowState = FormWindowState.Normal
                    f.Activate()
                End If
            End If
        Next
    End Sub

    Private Function DocumentValid() As Boolean
        Return Not (m_Document Is Nothing)
    End Function

    Private Function RepsOrModelsRunning() As Boolean
        ' Uses Or rather than OrElse, so both flags are always read; the result is True if either
        ' a report or a model run is in progress.
        Return g_AppState.ReportsRunning Or g_AppState.ModelsRunning
    End Function

    Private Sub EnableNewDocument()
        ' New and Open replace the document, so they are blocked while models or reports are
        ' running, in addition to the database check.
        Dim bEnable As Boolean = UIEnabled() And Not (RepsOrModelsRunning())

        TBBtnNewDocument.Enabled = bEnable
        MenuFileNew.Enabled = bEnable
    End Sub

    Private Sub EnableOpenDocument()
        Dim bEnable As Boolean = UIEnabled() And Not (RepsOrModelsRunning())

        TBBtnOpenDocument.Enabled = bEnable
        MenuFileOpen.Enabled = bEnable
    End Sub

    Private Sub EnableCloseDocument()
        Dim bEnable As Boolean = UIEnabled() And DocumentValid() And Not (RepsOrModelsRunning())

        MenuFileClose.Enabled = bEnable
    End Sub

    Private Sub EnableSaveDocument()
        ' Unlike New, Open and Close, saving is still allowed while models or reports are running.
        Dim bEnable As Boolean = UIEnabled() And DocumentValid()

        TBBtnSaveDocument.Enabled = bEnable
        MenuFileSaveViewers.Enabled = bEnable
        MenuFileSaveViewersAs.Enabled = bEnable
    End Sub

    Private Sub EnableAddViewer()
        Dim bEnable As Boolean = UIEnabled() And DocumentValid()

        TBBtnAddViewer.Enabled = bEnable
        MenuEditAddViewer.Enabled = bEnable
    End Sub

    Private Sub EnableRenameViewer()
        ' Rename needs an active viewer, because OnRenameViewer reads the active viewer without a
        ' null check.
        Dim bEnable As Boolean = (UIEnabled() AndAlso ViewerActive())

        MenuEditViewerName.Enabled = bEnable
    End Sub

    Private Sub EnableEditUsers()
        ' disable if connected to shared DB since users are defined by AD
        Dim bEnable As Boolean = (UIEnabled() And Not My.Settings.DB_UseHosted)

        MenuEditUsers.Enabled = bEnable
    End Sub

    Private Sub EnableEditPreferences()
        ' Does not depend on UIEnabled, so preferences stay available while disconnected or
        ' incompatible; only a running model or report batch disables them.
        Dim bEnable As Boolean = (Not RepsOrModelsRunning())

        MenuEditPreferences.Enabled = bEnable
    End Sub

    Private Sub EnableEditScenarioDetails()
        Dim bEnable As Boolean = UIEnabled() And Not g_AppState.ReadOnlyMode
        Dim bChecked As Boolean = (TypeOf ActiveMdiChild Is ScenarioDetailsForm)

        ' Enabled only when the active MDI child is a scenario details form and the program is not
        ' read-only, which also guards the DirectCast in OnToggleScenarioDetailsEditMode.
        MenuEditScenarioDetails.Enabled = bEnable And bChecked

    End Sub

    Private Sub EnableRunModels()
        Dim bEnable As Boolean = UIEnabled() And Not (RepsOrModelsRunning())

        MenuModelsRun.Enabled = bEnable
    End Sub

    Private Sub EnableCancelModels()
        ' Once a cancel has been requested, ModelRunCancelled keeps the command disabled while the
        ' run continues.
        Dim bEnable As Boolean = UIEnabled() And g_AppState.ModelsRunning And Not g_AppState.ModelRunCancelled

        MenuModelsCancel.Enabled = bEnable
    End Sub

    Private Sub EnableViewerZoomIn()
        Dim bEnable As Boolean = (UIEnabled() AndAlso ShouldEnableZoomIn())

        MenuViewZoomIn.Enabled = bEnable
    End Sub

    Private Sub EnableViewerZoomOut()
        Dim bEnable As Boolean = (UIEnabled() AndAlso ShouldEnableZoomOut())

        MenuViewZoomOut.Enabled = bEnable
    End Sub

    Private Sub EnableRemoveZoom()
        Dim bEnable As Boolean = (UIEnabled() AndAlso ShouldEnableRemoveZoom())

        MenuViewZoomRemove.Enabled = bEnable
    End Sub

    Private Sub EnableCriteriaView()
        Dim bEnable As Boolean = (UIEnabled() AndAlso ViewerActive())

        TBBtnCriteriaView.Enabled = bEnable
        MenuViewCriteria.Enabled = bEnable
    End Sub

    Private Sub EnableDetailsView()
        Dim bEnable As Boolean = (UIEnabled() AndAlso ViewerActive())

        TBBtnAnnualView.Enabled = bEnable
        MenuViewAnnual.Enabled = bEnable
    End Sub

    Private Sub EnableSummaryView()
        Dim bEnable As Boolean = (UIEnabled() AndAlso ViewerActive())

        TBBtnRollupView.Enabled = bEnable
        MenuViewRollup.Enabled = bEnable
    End Sub

    Private Sub EnableSynchronizeViewers()
        Dim bEnable As Boolean = (UIEnabled() AndAlso ViewerActive())

        MenuViewSynchronize.Enabled = bEnable
    End Sub

    Private Sub EnableViewScenarioDetails()
        Dim bEnable As Boolean = False

        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()
        Dim bScenariosSelected As Boolean = False

        ' Enabled only when the active viewer reports at least one selected run; with no active
        ' viewer it stays False.
        If Not viewer Is Nothing Then bScenariosSelected = viewer.AnyRunSelected()
        MenuViewScenarioDetails.Enabled = UIEnabled() And bScenariosSelected

    End Sub

    Private Sub EnableVisualization()
        Dim bEnable As Boolean = UIEnabled()

        TBBtnVisualization.Enabled = bEnable
        MenuViewVisualization.Enabled = bEnable
    End Sub

    Private Sub EnableCreateReports()
        ' Creating reports needs at least one viewer in the document, not just an open document,
        ' and no model or report run in progress.
        Dim bEnable As Boolean = UIEnabled() And ViewersExist() And Not (RepsOrModelsRunning())

        TBBtnCreateReports.Enabled = bEnable
        MenuReportsCreate.Enabled = bEnable
    End Sub

    Private Sub EnableSelectReports()
        Dim bEnable As Boolean = UIEnabled() And DocumentValid()

        TBBtnSelectReports.Enabled = bEnable
        MenuReportsSelect.Enabled = bEnable
    End Sub

    Private Sub EnableShowFinishedReports()
        ' Always enabled, since it only opens the output folder and needs neither a document nor a
        ' database.
        TBBtnFinishedReports.Enabled = True
        MenuReportsFinished.Enabled = True
    End Sub

    Private Sub EnableCancelReports()
        ' Like model cancel, this disables itself once a cancel has been requested and stays so
        ' until ReportRunCancelled is reset.
        Dim bEnable As Boolean = UIEnabled() And g_AppState.ReportsRunning And Not g_AppState.ReportRunCancelled

        MenuReportsCancel.Enabled = bEnable
    End Sub

    Private Sub EnableWindowMenus()
        Dim bEnable As Boolean = UIEnabled() And MdiChildren.Length > 0

        MenuWindowCascade.Enabled = bEnable
        MenuWindowTileVertically.Enabled = bEnable
        MenuWindowTileHorizontally.Enabled = bEnable
    End Sub

#End Region

#Region "Handle Closing the Form"

    ''' <summary>
    ''' Returns True to mean "keep the window open". Answering Yes (close anyway) or having no
    ''' reports running returns False; answering No returns True.
    ''' </summary>
    Private Function WaitForRunningReports() As Boolean
        If g_AppState.ReportsStillRunning Then
            If UIUtils.ShowMessageBox(My.Resources.S_REPORTS_STILL_RUNNING, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                ' User requests to wait for running reports, return True so main window doesn't close.
                Return True
            End If
        End If
        Return False
    End Function

    Private Function WaitForRunningModels() As Boolean
        If g_AppState.ModelsRunning Then
            If UIUtils.ShowMessageBox(My.Resources.S_MODELS_STILL_RUNNING, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                ' User requests to wait for running models, return True so main window doesn't close.
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Each check can veto the close by setting e.Cancel, in this order: running reports, running
    ''' models, scenario details forms, form validation, then the save prompt; a veto returns before
    ''' anything has been closed or saved.
    ''' </summary>
    Private Sub OnMainWindowClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If WaitForRunningReports() Then
            e.Cancel = True
            Return
        End If

        If WaitForRunningModels() Then
            e.Cancel = True
            Return
        End If

        If Not CanCloseScenarioDetailsForms() Then
            e.Cancel = True
            ' cancel so main window doesn't close.
            Return
        End If

        If Not ValidateOpenForms() Then
            e.Cancel = True
            ' cancel so main window doesn't close.
            Return
        End If

        If Not SaveCurrentDocument() Then
            e.Cancel = True
            ' cancel so main window doesn't close.
            Return
        End If

        ' Close any Scenario Details Forms that remain open
        Call CloseScenarioDetailsForms()

        Call CloseCurrentDocument()
        g_AppState.Shutdown()

        ' Settings are gathered here and written only by My.Settings.Save at the end, so values
        ' set by SaveMainWindowState and OnShowToolbar persist only after a close that is not
        ' cancelled.
        Call ToolStripManager.SaveSettings(Me)
        Call SaveMainWindowState()

        My.Settings.Save()
    End Sub

    Private Sub SaveMainWindowState()
        ' A minimized window's Bounds are not its normal size, so RestoreBounds is used then; a
        ' maximized window stores -1 in all four values, which RestoreMainWindowState treats as no
        ' saved bounds.
        Dim b As Rectangle = If(WindowState = FormWindowState.Minimized, RestoreBounds, Bounds)
        If WindowState <> FormWindowState.Maximized Then
            My.Settings.MainWindowMaximized = False
            My.Settings.MainWindowX = b.X
            My.Settings.MainWindowY = b.Y
            My.Settings.MainWindowWidth = b.Width
            My.Settings.MainWindowHeight = b.Height
        Else
            My.Settings.MainWindowMaximized = True
            My.Settings.MainWindowX = -1
            My.Settings.MainWindowY = -1
            My.Settings.MainWindowWidth = -1
            My.Settings.MainWindowHeight = -1
        End If
    End Sub

    ''' <summary>
    ''' A maximized flag, or saved bounds that fail the checks, both open the window maximized and
    ''' reset the saved bounds to -1, so a bad saved size is dropped instead of tried again.
    ''' </summary>
    Private Sub RestoreMainWindowState()
        If My.Settings.MainWindowMaximized Then
            WindowState = FormWindowState.Maximized
            My.Settings.MainWindowX = -1
            My.Settings.MainWindowY = -1
            My.Settings.MainWindowWidth = -1
            My.Settings.MainWindowHeight = -1
        Else
            WindowState = FormWindowState.Normal
            ' Manual start position lets the Bounds set below take effect instead of the default
            ' placement.
            StartPosition = FormStartPosition.Manual
            ' X and Y may be 0, and the width and height must each exceed 10. For example, X=0,
            ' Y=50, W=800, H=600 passes; -1 in all four marks "no saved bounds" and fails.
            If (My.Settings.MainWindowX >= 0) And _
               (My.Settings.MainWindowY >= 0) And _
               (My.Settings.MainWindowWidth > 0) And _
               (My.Settings.MainWindowHeight > 0) And _
               (My.Settings.MainWindowWidth > 10) And _
               (My.Settings.MainWindowHeight > 10) Then

                Bounds = New Rectangle(My.Settings.MainWindowX, _
                                       My.Settings.MainWindowY, _
                                       My.Settings.MainWindowWidth, _
                                       My.Settings.MainWindowHeight)
            Else
                WindowState = FormWindowState.Maximized
                My.Settings.MainWindowX = -1
                My.Settings.MainWindowY = -1
                My.Settings.MainWindowWidth = -1
                My.Settings.MainWindowHeight = -1
            End If
        End If
    End Sub

#End Region

#Region "Handle Actions"
    Private Function GetEFTFileFilter() As String
        ' Standard file dialog filter of description and pattern separated by a pipe, shared by
        ' the open and save dialogs.
        Return "EFT File (*.eft)|*.eft"
    End Function

    ''' <summary>
    ''' Assumes a document is open (the command is only enabled then). The viewer count is checked
    ''' for equality with the maximum before a new viewer is created.
    ''' </summary>
    Private Sub OnAddViewer()
        If m_Document.Viewers.Count = g_AppState.MaxNumViewers Then
            UIUtils.ShowMessageBox(My.Resources.S_UI_MAX_VIEWERS_ERROR, MsgBoxStyle.OkCancel)
            Exit Sub
        End If

        g_AppState.SetWaitState(True)

        ' Captured before the new viewer is shown, because showing it makes it the active viewer;
        ' the old one is then the source the new viewer is synchronized to.
        Dim oldViewer As EFTViewerForm = g_AppState.GetActiveViewer()

        ' create the new viewer object
        Dim viewer As EFTViewer = m_Document.CreateViewer()

        ' initialize its sub-forms of viewer form
        viewer.CreateViewerForm(Me)

        ' new viewers are always created in the basic criteria mode.
        viewer.ViewerForm.SetCriteriaViewerMode()

        ' Show the form
        viewer.ViewerForm.Show()
        ' Adding a viewer marks the document changed, so even a fresh document from OnNewDocument
        ' prompts to save on close.
        m_Document.HasChanges = True

        If Not oldViewer Is Nothing Then
            ' After creation of new viewer, need to synchronize to old viewer if synchronized
            g_AppState.BroadcastSynchronizeViewers(oldViewer)
        End If

        g_AppState.SetWaitState(False)
    End Sub

    ''' <summary>
    ''' A Cancel at the save prompt leaves the current document untouched; otherwise the old
    ''' document is closed, pending messages are pumped so its windows finish closing, and a new
    ''' untitled document gets one viewer in criteria mode.
    ''' </summary>
    Private Sub OnNewDocument()
        If Not SaveCurrentDocument() Then Exit Sub

        Call CloseCurrentDocument()
        Application.DoEvents()

        m_Document = New EFTDocument()

        Call OnAddViewer()
        Call UpdateTitleBar()
        Call UpdateUIForNewState()
    End Sub

    ''' <summary>
    ''' Safe to call with no document open; the mode buttons are reset in both cases because no
    ''' viewer is left to show a mode.
    ''' </summary>
    Private Sub CloseCurrentDocument()
        If Not m_Document Is Nothing Then
            m_Document.Close()
            m_Document = Nothing
        End If

        TBBtnCriteriaView.Checked = False
        TBBtnAnnualView.Checked = False
        TBBtnRollupView.Checked = False
    End Sub

    ''' <summary>
    ''' The new file is loaded into a separate EFTDocument before the current one is closed, so a
    ''' failed load leaves the open document as it was; choosing the already open file does nothing.
    ''' </summary>
    Private Sub OnOpenDocument()
        Dim ofd As New OpenFileDialog()
        ofd.InitialDirectory = g_AppState.LastOpenSaveFolder
        ofd.Filter = GetEFTFileFilter()

        If ofd.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        If Not m_Document Is Nothing AndAlso ofd.FileName = m_Document.FileName Then Exit Sub

        If Not SaveCurrentDocument() Then Exit Sub

        g_AppState.SetWaitState(True)

        Dim doc As New EFTDocument()

        If Not doc.Load(ofd.FileName) Then
            g_AppState.SetWaitState(False)
            Exit Sub
        End If

        Call CloseCurrentDocument()
        m_Document = doc

        StatusBarLabel.Text = "Loading Document: " & ofd.FileName
        Application.DoEvents()

        ' The progress bar counts viewers: with 3 viewers, Maximum is 3 and the bar advances by 1
        ' as each viewer form is set up.
        StatusBarProgress.Value = 0
        StatusBarProgress.Maximum = doc.Viewers.Count

        ' Show UI elements
        For Each viewer As EFTViewer In doc.Viewers

            ' Each viewer form is first set up from its saved state (bounds, minimized, mode,
            ' zoom), and all forms are shown only in the second loop below.
            viewer.CreateViewerForm(Me)

            ' Saved bounds are applied only when the viewer asks for it; Manual start position is
            ' needed for them to take effect.
            If viewer.RestoreBounds Then
                viewer.ViewerForm.StartPosition = FormStartPosition.Manual
                viewer.ViewerForm.Bounds = New Rectangle(viewer.BoundsX, viewer.BoundsY, viewer.BoundsWidth, viewer.BoundsHeight)
            End If

            If viewer.Minimized Then _
                viewer.ViewerForm.WindowState = FormWindowState.Minimized

            viewer.ViewerForm.ViewerMode = viewer.ViewerMode

            If viewer.ViewerForm.ViewerMode = EFTViewerMode.Criteria Then
                ' Since criteria is the default view mode, load the UI with the
                ' defaults.  This function also loads the default data in the
                ' criteria grids.
                viewer.ViewerForm.SetCriteriaViewerMode()
                viewer.ViewerForm.SetCriteriaChanged()
            Else
                ' Ensuring that criteria is refreshed if summary is saved as the
                ' viewer mode.
                viewer.ViewerForm.SetCriteriaChanged()
                ' ApplyViewerMode is called only for non-criteria modes, after marking criteria
                ' changed so the saved mode is built from refreshed criteria.
                viewer.ViewerForm.ApplyViewerMode()

            End If

            ' Zoom is restored for every viewer whatever its mode, after the mode has been
            ' applied.
            viewer.ViewerForm.SetZoom(viewer.Zoom)

            viewer.ViewerForm.ApplyZoom()

            StatusBarProgress.Value += 1
        Next

        ' Show forms
        For Each viewer As EFTViewer In doc.Viewers
            ' Pumps messages before each Show so each form can paint while later ones open.
            Application.DoEvents()
            viewer.ViewerForm.Show()
        Next

        Call UpdateTitleBar()
        Call UpdateLastOpenSaveFolder(ofd.FileName)
        Call UpdateUIForNewState()

        g_AppState.SetWaitState(False)

        StatusBarProgress.Value = 0
        StatusBarLabel.Text = My.Resources.S_UI_READY_STATE

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A Cancel at the save prompt keeps the document open; otherwise it is closed and the title
    ''' and commands reset to the no-document state.
    ''' </summary>
    Private Sub OnCloseDocument()
        If Not SaveCurrentDocument() Then Exit Sub

        CloseCurrentDocument()

        UpdateTitleBar()
        UpdateUIForNewState()
    End Sub

    ''' <summary>
    ''' Returns True when the caller may go on to discard the document: when none is open, when
    ''' nothing changed, when the user answers No, or when a requested save succeeds. Failed
    ''' validation, Cancel, or a failed or cancelled save return False.
    ''' </summary>
    Private Function SaveCurrentDocument() As Boolean
        If (m_Document Is Nothing) Then Return True

        ' Handle case of active form that needs to be validated
        If Not ValidateOpenForms() Then Return False

        If m_Document.HasChanges Then
            Dim result As MsgBoxResult = UIUtils.ShowMessageBox(My.Resources.S_UI_ASK_SAVE_VIEWERS, MsgBoxStyle.YesNoCancel)
            If (result = MsgBoxResult.Cancel) Then Return False
            If (result = MsgBoxResult.Yes) Then Return OnSaveDocument()
        End If
        Return True
    End Function

    ''' <summary>
    ''' A document that has never been saved has no file name, so saving goes through Save As.
    ''' </summary>
    Private Function OnSaveDocument() As Boolean
        If String.IsNullOrEmpty(m_Document.FileName) Then
            Return OnSaveFileAs()
        End If

        Return CallFileSave(m_Document.FileName)
    End Function

    ''' <summary>
    ''' The title bar and last folder are updated only after the save succeeds; a dialog cancel or a
    ''' failed save returns False, which makes SaveCurrentDocument abort the pending close, new or
    ''' open.
    ''' </summary>
    Private Function OnSaveFileAs() As Boolean
        Dim dlg = New SaveFileDialog
        dlg.InitialDirectory = g_AppState.LastOpenSaveFolder

        dlg.Filter = GetEFTFileFilter()

        If (dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
            If Not CallFileSave(dlg.FileName) Then Return False
            UpdateTitleBar()
            UpdateLastOpenSaveFolder(dlg.FileName)
            Return True
        Else
            ' user cancelled save
            Return False
        End If
    End Function

    ''' <summary>
    ''' The Finally clears the wait state even when Save throws, and also after the Return inside
    ''' Try; an exception still reaches the caller.
    ''' </summary>
    Private Function CallFileSave(ByVal sFileName As String) As Boolean
        Try
            g_AppState.SetWaitState(True)
            Return m_Document.Save(sFileName)
        Finally
            g_AppState.SetWaitState(False)
        End Try
    End Function

    Private Sub OnExitApplication()
        Call Me.Close()
    End Sub

    Private Sub OnEditUsers()
        ' If Initialize returns False the dialog is never shown; Using disposes it on both paths.
        Using dlg As New UserManager()
            If Not dlg.Initialize() Then Exit Sub
            Call dlg.ShowDialog()
        End Using
    End Sub

    Private Sub OnEditPreferences()
        Using dlg As New Preferences()
            Call dlg.Initialize()

            ' Show the dialog
            Dim result = dlg.ShowDialog()

            ' Update Preferences on OK
            If result = Windows.Forms.DialogResult.OK Then
                ' A changed database setting closes the main window through the full closing
                ' sequence, which the user can still cancel; otherwise the other windows are told
                ' to refresh.
                If dlg.DBChanged Then
                    Call Me.Close()
                Else
                    ' refresh UI based on possible changes to default annual reporting year, includes color, etc
                    Call g_AppState.BroadcastPreferencesChanged()
                End If
            End If
        End Using
    End Sub

    ' Toggles the edit mode of the active scenario details form
    Public Sub OnToggleScenarioDetailsEditMode()
        ' DirectCast throws if the active child is not a scenario details form; the menu item is
        ' enabled only in that case, which keeps this from running otherwise.
        Dim f = DirectCast(Me.ActiveMdiChild, ScenarioDetailsForm)
        f.EditMode = Not f.EditMode
    End Sub

    Public Sub OnRenameViewer()
        ' Assumes an active viewer; the Rename command is enabled only when one exists. The
        ' document is passed to the dialog together with the current name.
        Dim viewer = g_AppState.GetActiveViewer
        Dim result As DialogResult
        Dim renameViewer As EFTViewer = viewer.Viewer
        Using dlg = New RenameViewerDialog()
            Call dlg.Initialize(viewer.Viewer.Name, m_Document)
            result = dlg.ShowDialog()

            If result = Windows.Forms.DialogResult.OK Then
                ' update viewer
                renameViewer.Name = dlg.ViewerName

                ' update the viewer form so that the viewer name updates
                Call renameViewer.ViewerForm.UpdateTitleBar()
                ' The document is marked changed only when the dialog returns OK.
                m_Document.HasChanges = True
            End If
        End Using
    End Sub

    Private Sub OnShowToolbar()
        ' Toggles visibility and records it in settings; the setting is written to disk only by
        ' My.Settings.Save when the window closes.
        MainToolStrip.Visible = Not MainToolStrip.Visible
        My.Settings.ToolbarVisible = MainToolStrip.Visible
        MenuViewToolbar.Checked = MainToolStrip.Visible
    End Sub

    ''' <summary>
    ''' Assumes an active viewer in Annual mode, which is when the zoom command is enabled; after
    ''' zooming, all viewers are synchronized.
    ''' </summary>
    Private Sub OnZoomIn()
        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()

        viewer.ZoomIn()
        g_AppState.BroadcastSynchronizeViewers()
    End Sub

    Private Sub OnZoomOut()
        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()

        viewer.ZoomOut()
        g_AppState.BroadcastSynchronizeViewers()
    End Sub

    Private Sub OnRemoveZoom()
        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()

        viewer.RemoveZoom()
        g_AppState.BroadcastSynchronizeViewers()
    End Sub

    Private Sub OnShowCriteriaViewerMode()
        ' Does nothing if criteria mode is already checked. The buttons switch only if the viewer
        ' accepts the mode, but synchronization, the mode-changed broadcast and marking the
        ' document changed happen either way.
        If Not TBBtnCriteriaView.Checked Then
            Dim viewer = g_AppState.GetActiveViewer()

            ' Wait state
            g_AppState.SetWaitState(True)

            ' Set the viewer mode
            If (viewer.SetCriteriaViewerMode()) Then
                TBBtnCriteriaView.Checked = True
                TBBtnAnnualView.Checked = False
                TBBtnRollupView.Checked = False
            End If

            ' After creation of viewer mode, need to synchronize viewer
            g_AppState.BroadcastSynchronizeViewers()

            ' Raises the mode-changed event, whose handler here refreshes the commands for the new
            ' mode.
            g_AppState.BroadcastViewerModeChanged()
            m_Document.HasChanges = True

            ' Unset the wait state
            g_AppState.SetWaitState(False)
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as criteria mode: buttons change only on success, but the document is marked
    ''' changed even when the viewer refuses Annual mode.
    ''' </summary>
    Private Sub OnShowAnnualView()
        If Not TBBtnAnnualView.Checked Then
            Dim viewer = g_AppState.GetActiveViewer()

            ' Set wait state
            g_AppState.SetWaitState(True)

            ' try to set the new view
            If (viewer.SetAnnualViewerMode()) Then
                TBBtnCriteriaView.Checked = False
                TBBtnAnnualView.Checked = True
                TBBtnRollupView.Checked = False
            End If

            ' After creation of viewer mode, need to synchronize viewer
            g_AppState.BroadcastSynchronizeViewers()

            g_AppState.BroadcastViewerModeChanged()
            m_Document.HasChanges = True

            ' unset the wait state
            g_AppState.SetWaitState(False)
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as the other two modes, for Rollup; the guard on the button's checked state
    ''' skips the work when Rollup is already shown.
    ''' </summary>
    Private Sub OnShowRollupView()
        If Not TBBtnRollupView.Checked Then
            Dim viewer = g_AppState.GetActiveViewer()

            ' Wait state
            g_AppState.SetWaitState(True)

            If (viewer.SetRollupViewerMode()) Then
                TBBtnCriteriaView.Checked = False
                TBBtnAnnualView.Checked = False
                TBBtnRollupView.Checked = True
            End If

            ' After creation of viewer mode, need to synchronize viewer
            g_AppState.BroadcastSynchronizeViewers()

            g_AppState.BroadcastViewerModeChanged()
            m_Document.HasChanges = True

            ' Unset wait state
            g_AppState.SetWaitState(False)
        End If
    End Sub

    ''' <summary>
    ''' Flips the global flag and the menu check together, then broadcasts at once so turning it on
    ''' brings viewers into line immediately.
    ''' </summary>
    Private Sub OnSynchronizeViewers()
        ' Toggles on/off synchronizing viewers
        g_AppState.SynchronizeViewers = Not g_AppState.SynchronizeViewers
        MenuViewSynchronize.Checked = g_AppState.SynchronizeViewers

        Call g_AppState.BroadcastSynchronizeViewers()
    End Sub

    Private Sub OnShowVisualization()
        Using dlg = New MeanderMovieMaker()
            If Not dlg.Initialize() Then Exit Sub
            dlg.ChangeMMScenario(-1) ' -1 will default to the active queries position
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Works only for the active viewer in criteria mode. An open scenario details form with the
    ''' selected run ID is brought forward instead of opening a second one.
    ''' </summary>
    Public Sub OnShowScenarioDetails()
        Dim viewer As EFTViewerForm = g_AppState.GetActiveViewer()

        If viewer Is Nothing Then Exit Sub
        If viewer.ViewerMode <> EFTViewerMode.Criteria Then Exit Sub

        For Each m As Form In MdiChildren
            If TypeOf m Is ScenarioDetailsForm Then
                If DirectCast(m, ScenarioDetailsForm).RunID = viewer.GetSelectedRunID Then
                    ' activate existing form
                    m.Activate()
                    Exit Sub
                End If
            End If
        Next

        Dim sdf = New ScenarioDetailsForm()
        ' A form that fails to initialize is closed and disposed without being shown or attached
        ' to this window.
        If (sdf.Initialize(viewer.GetSelectedRunID(), viewer.GetSelectedScenarioID(), -1)) Then
            sdf.MdiParent = Me
            sdf.Show()
        Else
            sdf.Close()
            sdf.Dispose()
        End If

    End Sub

    Private Sub OnRunModels()
        Using dlg As New RunModelsDialog()
            ' If Initialize returns False the dialog is not shown; the run itself is started from
            ' the dialog.
            If Not dlg.Initialize() Then Exit Sub
            Call dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Only sets the shared cancel flag and the status text; nothing here stops the run, and
    ''' EnableCancelModels then keeps the command disabled.
    ''' </summary>
    Private Sub OnCancelModels()
        StatusBarLabel.Text = "Cancelling Models - Please wait..."
        g_AppState.ModelRunCancelled = True
    End Sub

    Private Sub OnCreateReports()
        ' Collects the selected reports from every viewer form into one list, then removes
        ' duplicates into a preview table, lets the user confirm or untick rows, and rebuilds the
        ' list from the ticked rows for the generator.
        Dim ReportList As New List(Of ReportDefinition)

        For Each m As Form In MdiChildren
            If TypeOf m Is EFTViewerForm Then
                Dim viewer As EFTViewerForm = DirectCast(m, EFTViewerForm)
                viewer.GetSelectedReports(ReportList)
            End If
        Next

        ' With nothing selected in any viewer the user is told so and no preview is shown.
        If ReportList.Count = 0 Then
            UIUtils.ShowMessageBox(My.Resources.S_UI_AT_LEAST_ONE_INDICATOR, MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        Dim ReportsDT As DataTable = ReportsPreviewDialog.CreateReportPreviewDataTable()

        For Each rd As ReportDefinition In ReportList
            ' RunID is not part of the duplicate key: two entries with the same scenario, report,
            ' indicator and years, for example scenario 5, report 2, indicator 7, 2020 to 2030,
            ' become one row even if their RunIDs differ, and the first one's RunID is kept.
            If Not ReportAlreadyAdded(ReportsDT, rd.ScenarioID, rd.ReportID, rd.IndicatorID, rd.YearStart, rd.YearEnd) Then
                Dim row As DataRow = ReportsDT.NewRow()
                ' Each row starts ticked; the preview dialog lets the user untick rows, and only
                ' ticked rows are generated.
                row("XLReportSelected") = True
                row("RunID") = rd.RunID
                row("ScenarioID") = rd.ScenarioID
                row("XLReportTypeID") = CInt(rd.ReportType)
                row("XLReportID") = rd.ReportID
                row("IndicatorID") = rd.IndicatorID

                row("ScenarioName") = rd.ScenarioName
                row("XLReportName") = g_AppState.GetReportName(rd.ReportID)
                row("XLReportTypeName") = g_AppState.GetReportTypeName(rd.ReportType)
                row("IndicatorName") = rd.IndicatorName

                row("YearStart") = rd.YearStart
                row("YearEnd") = rd.YearEnd
                ReportsDT.Rows.Add(row)
            End If
        Next

        Using previewDialog = New ReportsPreviewDialog()
            previewDialog.Initialize(ReportsDT)
            ' Any result other than OK cancels report creation; the table is read only after the
            ' dialog accepted it.
            If previewDialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        End Using

        ' The list is reused to hold the confirmed reports, rebuilt from the preview table so
        ' edits made in the dialog take effect.
        ReportList.Clear()
        Dim RepGenerator As ReportGenerator

        For Each row As DataRow In ReportsDT.Rows

            Dim selected As Boolean = CType(row("XLReportSelected"), Boolean)
            Dim runID As Integer = CType(row("RunID"), Integer)
            Dim scenarioID As Integer = CType(row("ScenarioID"), Integer)
            Dim xlReportTypeID As Integer = CType(row("XLReportTypeID"), Integer)
            Dim xlReportID As Integer = CType(row("XLReportID"), Integer)
            Dim indicatorID As Integer = CType(row("IndicatorID"), Integer)

            Dim scenarioName As String = CType(row("ScenarioName"), String)
            Dim xlReportName As String = CType(row("XLReportName"), String)
            Dim xlReportTypeName As String = CType(row("XLReportTypeName"), String)
            Dim indicatorName As String = CType(row("IndicatorName"), String)

            Dim YearStart As Integer = CType(row("YearStart"), Integer)
            Dim YearEnd As Integer = CType(row("YearEnd"), Integer)

            Dim TypeEnum As InternalGlobals.XLReportType = CType(xlReportTypeID, InternalGlobals.XLReportType)

            If selected Then

                Dim tmpRD As New ReportDefinition(TypeEnum, xlReportID, runID, scenarioID, scenarioName, _
                                                    indicatorID, indicatorName, YearStart, YearEnd)
                ReportList.Add(tmpRD)
            End If

        Next

        RepGenerator = New ReportGenerator
        RepGenerator.CreateReports(ReportList)

    End Sub


    ''' <summary>
    ''' Linear scan over the rows on each call, so building a table of n reports costs about n
    ''' squared comparisons; uses And rather than AndAlso, so all five fields are compared on every
    ''' row.
    ''' </summary>
    Private Function ReportAlreadyAdded(ByVal dtReports As DataTable, ByVal nScenarioID As Integer, ByVal nReportID As Integer, ByVal nIndicatorID As Integer, ByVal nStartYear As Integer, ByVal nEndYear As Integer) As Boolean

        ' NOTE: This is kind of slow.  An alternative would be adding
        ' ScenarioID, XLReportID, IndicatorID as PKEYs.

        For Each row As DataRow In dtReports.Rows
            Dim intScenarioID As Integer = CType(row("ScenarioID"), Integer)
            Dim intXLReportID As Integer = CType(row("XLReportID"), Integer)
            Dim intIndicatorID As Integer = CType(row("IndicatorID"), Integer)
            Dim intStartYear As Integer = CType(row("YearStart"), Integer)
            Dim intEndYear As Integer = CType(row("YearEnd"), Integer)

            If (intScenarioID = nScenarioID And intXLReportID = nReportID And intIndicatorID = nIndicatorID And intStartYear = nStartYear And intEndYear = nEndYear) Then
                Return True

            End If

        Next

        Return False


    End Function

    Private Sub OnSelectReports()
        SelectReportsForm.ShowForm(m_Document)
    End Sub

    Private Sub OnShowFinishedReports()
        ' Opens the output folder in Windows Explorer as a separate process.
        Process.Start("explorer.exe", g_AppState.ReportsOutputFolder)
    End Sub

    Private Sub OnCancelReports()
        StatusBarLabel.Text = My.Resources.S_UI_CANCELLING_REPORTS
        ' Only flags the cancel; EnableCancelReports then disables the command until the flag is
        ' cleared.
        g_AppState.ReportRunCancelled = True
    End Sub

    Private Sub OnCascadeWindows()
        LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub OnTileVertically()
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub OnTileHorizontally()
        LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub OnShowHelpOn()

        ' Shell execute with the open verb hands the help resource string to whatever the system
        ' associates with it.
        Dim objProcess As New Process   '---for calling the file
        Dim strPathName As String = My.Resources.S_HELP_URL1
        With objProcess.StartInfo
            .FileName = strPathName
            .UseShellExecute = True
            .Verb = "open"
        End With

        objProcess.Start()


    End Sub
    Private Sub OnShowAboutBox()
        Using about As New AboutBox()
            about.ShowDialog(Me)
        End Using
    End Sub

#End Region

#Region "Menu and Toolbar Handlers"
    ''' <summary>
    ''' Menu and toolbar handlers below only forward to the On* methods above, so a menu item and
    ''' its toolbar button behave identically.
    ''' </summary>
    Private Sub MenuFileNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileNew.Click
        Call OnNewDocument()
    End Sub

    Private Sub MenuOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileOpen.Click
        Call OnOpenDocument()
    End Sub

    Private Sub MenuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileClose.Click
        Call OnCloseDocument()
    End Sub

    Private Sub MenuSaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileSaveViewers.Click
        Call OnSaveDocument()
    End Sub

    Private Sub MenuSaveFileAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileSaveViewersAs.Click
        Call OnSaveFileAs()
    End Sub

    Private Sub MenuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileExit.Click
        Call OnExitApplication()
    End Sub

    Private Sub MenuEditAddViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditAddViewer.Click
        Call OnAddViewer()
    End Sub

    Private Sub MenuEditRenameViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditViewerName.Click
        Call OnRenameViewer()
    End Sub

    Private Sub MenuEditUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditUsers.Click
        Call OnEditUsers()
    End Sub

    Private Sub MenuEditPreferences_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditPreferences.Click
        Call OnEditPreferences()
    End Sub

    Private Sub MenuEditScenarioDetailsAndReviews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditScenarioDetails.Click
        Call OnToggleScenarioDetailsEditMode()
    End Sub

    Private Sub MenuShowToolbar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewToolbar.Click
        Call OnShowToolbar()
    End Sub

    Private Sub MenuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewZoomIn.Click
        Call OnZoomIn()
    End Sub

    Private Sub MenuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewZoomOut.Click
        Call OnZoomOut()
    End Sub

    Private Sub MenuShowCriteriaView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewCriteria.Click
        Call OnShowCriteriaViewerMode()
    End Sub

    Private Sub MenuShowAnnualView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewAnnual.Click
        Call OnShowAnnualView()
    End Sub

    Private Sub MenuShowRollupView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewRollup.Click
        Call OnShowRollupView()
    End Sub

    Private Sub MenuSynchronizeViewers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewSynchronize.Click
        Call OnSynchronizeViewers()
    End Sub

    Private Sub MenuVisualization_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewVisualization.Click
        Call OnShowVisualization()
    End Sub

    Private Sub MenuViewScenarioDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewScenarioDetails.Click
        Call OnShowScenarioDetails()
    End Sub

    Private Sub MenuModelsRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuModelsRun.Click
        Call OnRunModels()
    End Sub

    Private Sub MenuModelsCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuModelsCancel.Click
        Call OnCancelModels()
    End Sub

    Private Sub MenuReportsCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuReportsCreate.Click
        Call OnCreateReports()
    End Sub

    Private Sub MenuReportsConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuReportsSelect.Click
        Call OnSelectReports()
    End Sub

    Private Sub MenuFinishedReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuReportsFinished.Click
        Call OnShowFinishedReports()
    End Sub

    Private Sub MenuReportsCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuReportsCancel.Click
        Call OnCancelReports()
    End Sub

    Private Sub MenuWindowCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWindowCascade.Click
        Call OnCascadeWindows()
    End Sub

    Private Sub MenuTileVertically_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWindowTileVertically.Click
        Call OnTileVertically()
    End Sub

    Private Sub MenuTileHorizontally_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWindowTileHorizontally.Click
        Call OnTileHorizontally()
    End Sub

    Private Sub MenuHelpOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpOn.Click
        Call OnShowHelpOn()
    End Sub

    Private Sub MenuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpAbout.Click
        Call OnShowAboutBox()
    End Sub

    Private Sub TBBtnNewDocument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnNewDocument.Click
        Call OnNewDocument()
    End Sub

    Private Sub TBBtnOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnOpenDocument.Click
        Call OnOpenDocument()
    End Sub

    Private Sub TBBtnSaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnSaveDocument.Click
        Call OnSaveDocument()
    End Sub

    Private Sub TBBtnAddViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnAddViewer.Click
        Call OnAddViewer()
    End Sub

    Private Sub TBBtnCriteriaView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnCriteriaView.Click
        Call OnShowCriteriaViewerMode()
    End Sub

    Private Sub TBBtnAnnualView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnAnnualView.Click
        Call OnShowAnnualView()
    End Sub

    Private Sub TBBtnRollupView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnRollupView.Click
        Call OnShowRollupView()
    End Sub

    Private Sub TBBtnCreateReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnCreateReports.Click
        Call OnCreateReports()
    End Sub

    Private Sub TBBtnSelectReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnSelectReports.Click
        Call OnSelectReports()
    End Sub

    Private Sub TBBtnFinishedReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnFinishedReports.Click
        Call OnShowFinishedReports()
    End Sub

    Private Sub TBBtnVisualization_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBBtnVisualization.Click
        Call OnShowVisualization()
    End Sub

    Private Sub MainWnd_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call OnLoadMainWindow()
    End Sub

    Private Sub MainWnd_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate
        ' Mono raises this only for a child that is shown or whose Activate is called (not for a title
        ' bar click or the Window menu, which the viewer's own Activated and Deactivate follow).
        g_AppState.BroadcastViewerActivated()
    End Sub

    Private Sub MainToolStrip_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MainToolStrip.ItemClicked
        ' Toolstrip clicks do not move focus, so the active form's validation is forced here; the
        ' result is ignored and does not stop the clicked action.
        Call ValidateOpenForms()
    End Sub

    Private Sub MainWnd_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Setting e.Cancel inside OnMainWindowClosing is what keeps the window open.
        OnMainWindowClosing(e)
    End Sub

    Private Sub MenuViewZoomRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewZoomRemove.Click
        Call OnRemoveZoom()
    End Sub

    Private Sub MenuView_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuView.DropDownOpening
        ' Syncs the View menu checks from the toolbar just before the menu is shown.
        Call OnViewMenuOpening()
    End Sub

    Private Sub MenuEdit_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEdit.DropDownOpening
        ' Recomputes the scenario-details edit item each time the Edit menu opens, so its check
        ' matches the active form.
        Call OnEditMenuOpening()
    End Sub
#End Region

End Class
