Imports DataMaster
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Reflection

''' <summary>
''' Holds the loaded tables, the settings wrappers and the cross-thread notifications. Worker
''' threads reach the UI only through MainWindow.Invoke or BeginInvoke here. Each Query method
''' replaces its table with a new object, so a caller holding an old reference keeps the old
''' table.
''' </summary>
Public Class AppState
    Implements RunController.IRunControllerCallback


#Region "Member Variables"

    ' thread sync object
    Private m_Lock As Object = New Object

    ' ui objects
    Private m_MainWindowForm As MainWindowForm

    ' DB-related
    Private m_DataMaster As DataMaster.DataMaster

    Private m_ColorProvider As ColorProvider = New ColorProvider

    ' state variables for various windows
    Private m_ExpandedScenarioDetailsNodes As Hashtable = New Hashtable
    Private m_ExpandedSpeciesReportsNodes As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
    Private m_ExpandedIndicatorReportsNodes As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
    Private m_ExpandedDiagnosticReportsNodes As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)

    ' state information related to excel
    Private m_nExcelInstancePID As Integer = -1
    ''' <summary>
    ''' Set only by TestForAutomationLibsInAnotherFunction during Initialize.
    ''' </summary>
    Private m_bExcelInstalled As Boolean = False
    ''' <summary>
    ''' Written under m_Lock by the report callbacks and ShutdownReportsThread. While no report
    ''' run is active, the Excel PID is -1.
    ''' </summary>
    Private m_bReportsRunning As Boolean = False
    Private m_bReportRunCancelled As Boolean = False

    ' state information related to models
    Private m_bModelsRunning As Boolean = False
    Private m_bModelRunCancelled As Boolean = False

    ' state information related to data being processed and output data range
    Private m_nOutputDataYearMin As Integer = 0
    ''' <summary>
    ''' Both stay 0 until QueryDateRanges finds annual data. A value of 0 means there is no
    ''' range.
    ''' </summary>
    Private m_nOutputDataYearMax As Integer = 0

    ' Database connection information
    Private m_bConnectedToDB As Boolean = False

    Private m_bEXEDBCompatible As Boolean = False

    ' Report and meander image variables
    Private m_sReportTemplatesOutputFolder As String
    Private m_sMeanderVisualizationImagesOutputFolder As String

    Private m_bSystemClosingViewers As Boolean = False

    Private m_bSynchronizeViewers As Boolean = False

    ''' <summary>
    ''' Nothing until the first spatial report is added.
    ''' </summary>
    Private m_MainSpatialReportsForm As MainSpatialReportsForm = Nothing
    Private m_sBasemapCacheFolder As String
    Private m_sShapefileFolder As String

    ' Data tables queried from the database
    Private m_dtRuns As DataTable
    Private m_dtEcoRegions As DataTable
    Private m_dtDataInstances As DataTable
    Private m_dtIndicators As DataTable
    Private m_dtScenarioDetails As DataTable
    Private m_dtIndicatorGroupInfo As DataTable
    Private m_dtIndicatorGroupMembershipInfo As DataTable
    Private m_dtIndicatorReports As DataTable
    Private m_dtAllReports As DataTable
    Private m_dtYears As DataTable
    Private m_dtAnnualRawData As DataTable
    Private m_dtBaseAnnualData As DataTable
    Private m_dtMeanderVisualizationScenarios As DataTable
    Private m_dtAllDataFiles As DataTable
    Private m_dtDataFileAssociations As DataTable
    Private m_dtAllReviews As DataTable
    Private m_dtDataReviewAssociations As DataTable
    Private m_dtThresholdReviewAssociations As DataTable
    Private m_dtReviewApplicabilityData As DataTable
    Private m_dtReviewRelevanceData As DataTable
    Private m_dtReviewRigorData As DataTable

#End Region


#Region "AppState Events"

    ' Occurs when preferences change.
    Public Event EFTEventPreferencesChanged As EventHandler

    ' Occurs when report selections change (generally when user returns from the Run Reports dialog box.
    Public Event EFTEventReportsChanged As EventHandler

    ' Occurs when a batch of model or data tasks begin.
    Public Event EFTEventTaskBatchStarted As EventHandler

    ' Occurs when a batch of model tasks end.
    Public Event EFTEventTaskBatchFinished As EventHandler

    ' Document state event changes

    ' Occurs when a viewer is created.
    Public Event EFTEventViewerCreated As EventHandler

    ' Occurs when a viewer is destroyed.
    Public Event EFTEventViewerDestroyed As EventHandler

    ' Occurs when a viewer is brought to the front.
    Public Event EFTEventViewerActivated As EventHandler

    ' Occurs when the mode (runs/reviews/meanders) of the viewer changes.
    Public Event EFTEventViewerModeChanged As EventHandler

    ' Occurs when a viewer is zoomed in or out.
    Public Event EFTEventViewerZoomed As EventHandler

    ' Occurs when a viewer begins refreshing the value set of its annual data.
    Public Event EFTEventStartRefreshAnnualData As EventHandler

    ' Occurs when a viewer is finished rebuilding the value set of its annual data.
    Public Event EFTEventEndRefreshAnnualData As EventHandler

    ' EFT Form UI Synchronization

    ' Synchronizes viewers when the viewer mode has changed.
    Public Event EFTEventSynchronizeViewers As EventHandler(Of SynchronizeViewersEventArgs)

    ' Occurs when activating the scenario details form.
    Public Event EFTScenarioDetailsFormActivated As EventHandler

    ' Spatial Report UI Synchronization
    Public Event EFTEventSynchronizeSpatialReportsExtent As EventHandler(Of SynchronizeSpatialReportsEventArgs)
    Public Event EFTEventSynchronizeSpatialReportsDate As EventHandler(Of SynchronizeSpatialReportsEventArgs)
    Public Event EFTEventSynchronizePopup As EventHandler(Of SynchronizeSpatialReportsEventArgs)

#End Region


#Region "Class Constructor"

    ''' <summary>
    ''' Does no work. Setup happens in Initialize, and the tables stay Nothing until the Query
    ''' methods run.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region


#Region "Properties"

    Public Property SystemClosingViewers() As Boolean
        Get
            Return m_bSystemClosingViewers
        End Get
        Set(ByVal value As Boolean)
            m_bSystemClosingViewers = value
        End Set
    End Property

    Public Property SynchronizeViewers() As Boolean
        Get
            Return m_bSynchronizeViewers
        End Get
        Set(ByVal value As Boolean)
            m_bSynchronizeViewers = value
        End Set
    End Property

    Public ReadOnly Property Colors() As ColorProvider
        Get
            Return m_ColorProvider
        End Get
    End Property

    ' Exposes the table of eco regions representing runtype
    Public ReadOnly Property EcoRegions() As DataTable
        Get
            Return m_dtEcoRegions
        End Get
    End Property

    ' Exposes the table of data instances
    Public ReadOnly Property DataInstances() As DataTable
        Get
            Return m_dtDataInstances
        End Get
    End Property

    ' Exposes the table of indicators
    Public ReadOnly Property Indicators() As DataTable
        Get
            Return m_dtIndicators
        End Get
    End Property

    ' Exposes the table of scenario Details
    Public ReadOnly Property ScenarioDetails() As DataTable
        Get
            Return m_dtScenarioDetails
        End Get
    End Property

    Public ReadOnly Property IndicatorGroupInfo() As DataTable
        Get
            Return m_dtIndicatorGroupInfo
        End Get
    End Property

    Public ReadOnly Property IndicatorGroupMembershipInfo() As DataTable
        Get
            Return m_dtIndicatorGroupMembershipInfo
        End Get
    End Property

    Public ReadOnly Property IndicatorReports() As DataTable
        Get
            Return m_dtIndicatorReports
        End Get
    End Property

    Public ReadOnly Property AllReports() As DataTable
        Get
            Return m_dtAllReports
        End Get
    End Property

    ' Exposes the complete table of annual color/indicator data.
    Public ReadOnly Property AnnualRawData() As DataTable
        Get
            Return m_dtAnnualRawData
        End Get
    End Property

    ' Exposes the table of rows with 'base' annual color data values (indicators and color bars).
    Public ReadOnly Property BaseAnnualData() As DataTable
        Get
            Return m_dtBaseAnnualData
        End Get
    End Property
    ' Exposes the table of the runs in the database instellation
    Public ReadOnly Property Runs() As DataTable
        Get
            Return m_dtRuns
        End Get
    End Property

    ' Exposes the table of displayed (and shadow displayed for editing screen) years.
    Public ReadOnly Property Years() As DataTable
        Get
            Return m_dtYears
        End Get
    End Property

    ' Exposes whether Excel 2003 is available on the system that we can instantiate.
    Public ReadOnly Property ExcelInstalled() As Boolean
        Get
            Return m_bExcelInstalled
        End Get
    End Property


    ' Exposes the minimum year of data to be output.
    Public Property OutputDataYearMin() As Integer
        Get
            Return m_nOutputDataYearMin
        End Get
        Set(ByVal value As Integer)
            m_nOutputDataYearMin = value
        End Set
    End Property

    ' Exposes the maximum year of data to be output.
    Public Property OutputDataYearMax() As Integer
        Get
            Return m_nOutputDataYearMax
        End Get
        Set(ByVal value As Integer)
            m_nOutputDataYearMax = value
        End Set
    End Property

    Public ReadOnly Property DataMaster() As DataMaster.DataMaster
        Get
            Return m_DataMaster
        End Get
    End Property

    Public Property MainWindow() As MainWindowForm
        Get
            Return m_MainWindowForm
        End Get
        Set(ByVal value As MainWindowForm)
            m_MainWindowForm = value
        End Set
    End Property

#Region "Properties from My.Settings"

    Public Property LastOpenSaveFolder() As String
        Get
            Return My.Settings.LastOpenSaveFolder
        End Get
        Set(ByVal value As String)
            My.Settings.LastOpenSaveFolder = value
        End Set
    End Property

    Public Property ReportsOutputFolder() As String
        Get
            Return My.Settings.ReportsOutputFolder
        End Get
        Set(ByVal value As String)
            ' Goes through SetNewReportsOutputFolder, which substitutes the default for empty
            ' input and creates the folder before storing it.
            SetNewReportsOutputFolder(value)
        End Set
    End Property

    Public Property Basemap() As String
        Get
            Return My.Settings.Basemap
        End Get
        Set(ByVal value As String)
            My.Settings.Basemap = value
        End Set
    End Property

    Public Property BasemapCacheSize() As Integer
        Get
            Return My.Settings.BasemapCacheSize
        End Get
        Set(ByVal value As Integer)
            My.Settings.BasemapCacheSize = value
        End Set
    End Property



    Public Property BasemapTransparency() As Integer
        Get
            Return My.Settings.BasemapTransparency
        End Get
        Set(ByVal value As Integer)
            My.Settings.BasemapTransparency = value
        End Set
    End Property

    Public Property CleanCacheInterval() As Integer
        Get
            Return My.Settings.CleanCacheInterval
        End Get
        Set(ByVal value As Integer)
            My.Settings.CleanCacheInterval = value
        End Set
    End Property

    Public Property AnimationSpeedLevel() As Integer
        Get
            Return My.Settings.AnimationSpeedLevel
        End Get
        Set(ByVal value As Integer)
            My.Settings.AnimationSpeedLevel = value
        End Set
    End Property

    Public Property PopupWidth() As Integer
        Get
            Return My.Settings.PopupWidth
        End Get
        Set(ByVal value As Integer)
            My.Settings.PopupWidth = value
        End Set
    End Property

    Public Property PopupHeight() As Integer
        Get
            Return My.Settings.PopupHeight
        End Get
        Set(ByVal value As Integer)
            My.Settings.PopupHeight = value
        End Set
    End Property

    Public Property ChartTitleFontSize() As Integer
        Get
            Return My.Settings.ChartTitleFontSize
        End Get
        Set(ByVal value As Integer)
            My.Settings.ChartTitleFontSize = value
        End Set
    End Property

    Public Property ChartAxisFontSize() As Integer
        Get
            Return My.Settings.ChartAxisFontSize
        End Get
        Set(ByVal value As Integer)
            My.Settings.ChartAxisFontSize = value
        End Set
    End Property

    ''' <summary>
    ''' Set at startup by InitializeDefaultFolders and kept only in memory, unlike the
    ''' My.Settings properties around it.
    ''' </summary>
    Public Property BasemapCacheFolder() As String
        Get
            Return m_sBasemapCacheFolder
        End Get
        Set(ByVal value As String)
            m_sBasemapCacheFolder = value
        End Set
    End Property

    Public Property ShapefileFolder() As String
        Get
            Return m_sShapefileFolder
        End Get
        Set(ByVal value As String)
            m_sShapefileFolder = value
        End Set
    End Property

    Public Property ReportTemplatesOutputFolder() As String
        Get
            Return m_sReportTemplatesOutputFolder
        End Get
        Set(ByVal value As String)
            m_sReportTemplatesOutputFolder = value
        End Set
    End Property

    Public Property MeanderVisualizationImagesOutputFolder() As String
        Get
            Return m_sMeanderVisualizationImagesOutputFolder
        End Get
        Set(ByVal value As String)
            m_sMeanderVisualizationImagesOutputFolder = value
        End Set
    End Property

    Public Property ShowRepsInXL() As Boolean
        Get
            Return My.Settings.ShowReportsInXL
        End Get
        Set(ByVal value As Boolean)
            My.Settings.ShowReportsInXL = value
        End Set
    End Property

    Public Property AutoDeleteReps() As Boolean
        Get
            Return My.Settings.AutoDeleteReports
        End Get
        Set(ByVal value As Boolean)
            My.Settings.AutoDeleteReports = value
        End Set
    End Property

    Public Property AutoDeleteDays() As Integer
        Get
            Return My.Settings.AutoDeleteDays
        End Get
        Set(ByVal value As Integer)
            My.Settings.AutoDeleteDays = value
        End Set
    End Property

    Public Property MaxAllowedReports() As Integer
        Get
            Return My.Settings.MaxReportsAllowed
        End Get
        Set(ByVal value As Integer)
            My.Settings.MaxReportsAllowed = value
        End Set
    End Property

    Public Property MaxNumViewers() As Integer
        Get
            Return My.Settings.MaxNumViewers
        End Get
        Set(ByVal value As Integer)
            My.Settings.MaxNumViewers = value
        End Set
    End Property

    ''' <summary>
    ''' Read and written without m_Lock. ReportsStillRunning reads the same field under the
    ''' lock.
    ''' </summary>
    Public Property ReportsRunning() As Boolean
        Get
            Return m_bReportsRunning
        End Get
        Set(ByVal value As Boolean)
            m_bReportsRunning = value
        End Set
    End Property

    ''' <summary>
    ''' Read and written under m_Lock, so a value set on one thread is seen by a reader on
    ''' another.
    ''' </summary>
    Public Property ReportRunCancelled() As Boolean
        Get
            SyncLock m_Lock
                Return m_bReportRunCancelled
            End SyncLock
        End Get
        Set(ByVal value As Boolean)
            SyncLock m_Lock
                m_bReportRunCancelled = value
            End SyncLock
        End Set
    End Property

    Public Property ModelsRunning() As Boolean
        Get
            Return m_bModelsRunning
        End Get
        Set(ByVal value As Boolean)
            m_bModelsRunning = value
        End Set
    End Property

    ''' <summary>
    ''' Guarded by m_Lock like ReportRunCancelled. The run controller reads it through
    ''' IsModelRunCancelled.
    ''' </summary>
    Public Property ModelRunCancelled() As Boolean
        Get
            SyncLock m_Lock
                Return m_bModelRunCancelled
            End SyncLock
        End Get
        Set(ByVal value As Boolean)
            SyncLock m_Lock
                m_bModelRunCancelled = value
            End SyncLock
        End Set
    End Property

    Public Property LastRunInRunModelsDlg() As Integer
        Get
            Return My.Settings.LastModelRunID
        End Get
        Set(ByVal value As Integer)
            My.Settings.LastModelRunID = value
        End Set
    End Property


#End Region

    Public ReadOnly Property ReadOnlyMode() As Boolean
        Get
            ' True when either the read-only setting or the hosted setting is on.
            Return (My.Settings.DB_MakeReadOnly OrElse My.Settings.DB_UseHosted)
        End Get
    End Property

    Public Property ConnectedToDatabase() As Boolean
        Get
            Return m_bConnectedToDB
        End Get
        Set(ByVal value As Boolean)
            m_bConnectedToDB = value
        End Set
    End Property

    Public Property EXEDBCompatible() As Boolean
        Get
            Return m_bEXEDBCompatible
        End Get
        Set(ByVal value As Boolean)
            m_bEXEDBCompatible = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same lock the report callbacks hold when they change the flag.
    ''' </summary>
    Public ReadOnly Property ReportsStillRunning() As Boolean
        Get
            SyncLock m_Lock
                Return m_bReportsRunning
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property MeanderVisualizationScenariosTable() As DataTable
        Get
            Return m_dtMeanderVisualizationScenarios
        End Get
    End Property

    Public ReadOnly Property AllDataFiles() As DataTable
        Get
            Return m_dtAllDataFiles
        End Get
    End Property

    Public ReadOnly Property DataFileAssociations() As DataTable
        Get
            Return m_dtDataFileAssociations
        End Get
    End Property

    Public ReadOnly Property AllReviews() As DataTable
        Get
            Return m_dtAllReviews
        End Get
    End Property

    Public ReadOnly Property DataReviewAssociations() As DataTable
        Get
            Return m_dtDataReviewAssociations
        End Get
    End Property
    Public ReadOnly Property ThresholdReviewAssociations() As DataTable
        Get
            Return m_dtThresholdReviewAssociations
        End Get
    End Property

    Public ReadOnly Property ReviewApplicabilityData() As DataTable
        Get
            Return m_dtReviewApplicabilityData
        End Get
    End Property

    Public ReadOnly Property ReviewRelevanceData() As DataTable
        Get
            Return m_dtReviewRelevanceData
        End Get
    End Property

    Public ReadOnly Property ReviewRigorData() As DataTable
        Get
            Return m_dtReviewRigorData
        End Get
    End Property

    Public Property MainSpatialReportsWindow() As MainSpatialReportsForm
        Get
            Return m_MainSpatialReportsForm
        End Get
        Set(ByVal value As MainSpatialReportsForm)
            m_MainSpatialReportsForm = value
        End Set
    End Property


#End Region


#Region "Public Methods"


    ' Initializes the application state's members.
    Public Sub Initialize()
        ' Thread.Name can be set only once, so a second call to Initialize throws
        ' InvalidOperationException here.
        InitializeMainThread()
        ' ReportsOutputFolder and LastOpenSaveFolder get defaults only when the saved setting
        ' is empty. The other folders are recomputed on every start.
        InitializeDefaultFolders()
        InitializeColorProvider()
        ' Starts and closes an Excel instance, so startup waits on Excel. Exceptions other
        ' than the two handled cases propagate out of Initialize.
        TestForAutomationLibs()

        ' Not reached when TestForAutomationLibs rethrows.
        ReportGenerator.AutocleanOldReports()
    End Sub


    ' Prepares application data to close the application
    ' (Threads need to be closed first -- otherwise COM objects
    ' serialized in the other thread will cause an unhandled exception.
    Public Sub Shutdown()
        ' Only assigns the colours to My.Settings. Nothing here calls Save.
        GetSettingsFromColorProvider()
        ' Kills the report Excel process if a report run is still marked as running.
        ShutdownReportsThread()
    End Sub


    ' Sets the wait cursor on or off.
    Public Sub SetWaitState(ByVal bOn As Boolean)
        ' Needs MainWindow to be set, and must run on the UI thread because it changes a
        ' control property.
        If bOn = True Then
            m_MainWindowForm.Cursor = Cursors.WaitCursor
        Else
            m_MainWindowForm.Cursor = Cursors.Default
        End If
    End Sub

    ' Notifies all forms of user preference settings.
    Public Sub BroadcastPreferencesChanged()
        RaiseEvent EFTEventPreferencesChanged(Me, New EventArgs)
    End Sub


    ' Notifies all forms of report selection/unselection by the user.
    Public Sub BroadcastReportSelectionsChanged()
        RaiseEvent EFTEventReportsChanged(Me, New EventArgs)
    End Sub

    ' Notifies all forms that a batch of tasks has begun.
    Public Sub BroadcastTaskBatchStarted()
        ' BeginInvoke queues the raise on the UI thread and returns at once, so workers may
        ' call this. Handlers run later, in the order the calls were queued. It throws
        ' InvalidOperationException while MainWindow has no window handle.
        MainWindow.BeginInvoke(New SubNoArgsDelegate(AddressOf BCTaskBatchStartedAsync))
    End Sub

    Private Sub BCTaskBatchStartedAsync()
        RaiseEvent EFTEventTaskBatchStarted(Me, New EventArgs)
    End Sub

    ' Notifies all forms that a batch of tasks has ended.
    Public Sub BroadcastTaskBatchFinished()
        MainWindow.BeginInvoke(New SubNoArgsDelegate(AddressOf BCTaskBatchFinishedAsync))
    End Sub

    Private Sub BCTaskBatchFinishedAsync()
        RaiseEvent EFTEventTaskBatchFinished(Me, New EventArgs)
    End Sub

    ' Notifies all forms that a viewer has been created.
    Public Sub BroadcastViewerCreated()
        ' Raised directly, unlike the queued broadcasts, so handlers run on the caller's
        ' thread before this returns.
        RaiseEvent EFTEventViewerCreated(Me, New EventArgs)
    End Sub

    ' Notifies all forms that a viewer has been destroyed.
    Public Sub BroadcastViewerDestroyed()
        MainWindow.BeginInvoke(New SubNoArgsDelegate(AddressOf BCVDestroyedAsync))
    End Sub

    Private Sub BCVDestroyedAsync()
        RaiseEvent EFTEventViewerDestroyed(Me, New EventArgs)
    End Sub

    Public Sub BroadcastViewerActivated()
        MainWindow.BeginInvoke(New SubNoArgsDelegate(AddressOf BCVActivatedAsync))
    End Sub

    Private Sub BCVActivatedAsync()
        RaiseEvent EFTEventViewerActivated(Me, New EventArgs)
    End Sub

    ' Notifies the application that the user brought a scenario details window to the fore.
    Public Sub BroadcastScenarioDetailsFormActivated()
        MainWindow.BeginInvoke(New SubNoArgsDelegate(AddressOf BCSDActivatedAsync))
    End Sub

    Private Sub BCSDActivatedAsync()
        RaiseEvent EFTScenarioDetailsFormActivated(Me, New EventArgs)
    End Sub

    ' Notifies all forms that the current viewer mode has changed.
    Public Sub BroadcastViewerModeChanged()
        ' Raised directly, so handlers run on the caller's thread before this returns.
        RaiseEvent EFTEventViewerModeChanged(Me, New EventArgs)
    End Sub

    ' Notifies all forms that a viewer is zoomed in or out.
    Public Sub BroadcastViewerZoomed()
        RaiseEvent EFTEventViewerZoomed(Me, New EventArgs)
    End Sub

    ' Notifies all forms that a viewer is undergoing recalculation of the value set of its annual data.
    Public Sub BroadcastStartRefreshAnnualData()
        RaiseEvent EFTEventStartRefreshAnnualData(Me, New EventArgs)
    End Sub

    ' Notifies all forms that a viewer is finished rebuilding the value set of its annual data.
    Public Sub BroadcastEndRefreshAnnualData()
        RaiseEvent EFTEventEndRefreshAnnualData(Me, New EventArgs)
    End Sub

    ' Notifies all forms that a new viewer is active and has calculated its annual data.
    Public Sub BroadcastSynchronizeViewers()
        Dim ActiveViewer As EFTViewerForm = GetActiveViewer()
        BroadcastSynchronizeViewers(ActiveViewer)
    End Sub

    Public Sub BroadcastSynchronizeViewers(ByVal ActiveViewer As EFTViewerForm)
        ' Nothing is queued while synchronisation is off. ActiveViewer may be Nothing when the
        ' active child is not a viewer.
        If Not SynchronizeViewers Then Return
        ' The args object is built on the calling thread and passed to the UI thread as the
        ' delegate's single argument.
        Dim args As SynchronizeViewersEventArgs = New SynchronizeViewersEventArgs(ActiveViewer)
        ' Next statement enables the application to invoke the main thread UI event handler
        MainWindow.BeginInvoke(New BroadcastSyncViewersAsyncDelegate(AddressOf BroadcastSyncViewersAsync), New Object() {args})
    End Sub


    Private Delegate Sub BroadcastSyncViewersAsyncDelegate(ByVal args As SynchronizeViewersEventArgs)
    Private Sub BroadcastSyncViewersAsync(ByVal args As SynchronizeViewersEventArgs)
        RaiseEvent EFTEventSynchronizeViewers(Me, args)
    End Sub

    ' Synchronize Spatial reports.
    Public Sub BroadcastSynchronizeSpatialReportsExtent(ByVal ActiveSpatialReport As SpatialReportForm)
        ' The SynchronizeViewers flag also gates spatial report extent, date and popup
        ' synchronisation.
        If Not SynchronizeViewers Then Return
        Dim args As SynchronizeSpatialReportsEventArgs = New SynchronizeSpatialReportsEventArgs(ActiveSpatialReport)
        ' Next statement enables the application to invoke the main thread UI event handler
        MainWindow.BeginInvoke(New BroadcastSyncSpatialReportsExtentAsyncDelegate(AddressOf BroadcastSyncSpatialReportsExtentAsync), New Object() {args})
    End Sub

    Private Delegate Sub BroadcastSyncSpatialReportsExtentAsyncDelegate(ByVal args As SynchronizeSpatialReportsEventArgs)
    Private Sub BroadcastSyncSpatialReportsExtentAsync(ByVal args As SynchronizeSpatialReportsEventArgs)
        RaiseEvent EFTEventSynchronizeSpatialReportsExtent(Me, args)
    End Sub

    Private Delegate Sub BroadcastSyncPopupAsyncDelegate(ByVal args As SynchronizeSpatialReportsEventArgs)
    Public Sub BroadcastSynchronizePopup(ByVal ActiveSpatialReport As SpatialReportForm)
        If Not SynchronizeViewers Then Return
        Dim args As SynchronizeSpatialReportsEventArgs = New SynchronizeSpatialReportsEventArgs(ActiveSpatialReport)
        ' Next statement enables the application to invoke the main thread UI event handler
        MainWindow.BeginInvoke(New BroadcastSyncPopupAsyncDelegate(AddressOf BroadcastSyncPopupAsync), New Object() {args})
    End Sub

    Private Sub BroadcastSyncPopupAsync(ByVal args As SynchronizeSpatialReportsEventArgs)
        RaiseEvent EFTEventSynchronizePopup(Me, args)
    End Sub

    Private Delegate Sub BroadcastSyncSpatialReportsDateAsyncDelegate(ByVal args As SynchronizeSpatialReportsEventArgs)
    Public Sub BroadcastSynchronizeSpatialReportsDate(ByVal ActiveSpatialReport As SpatialReportForm)
        If Not SynchronizeViewers Then Return
        Dim args As SynchronizeSpatialReportsEventArgs = New SynchronizeSpatialReportsEventArgs(ActiveSpatialReport)
        ' Next statement enables the application to invoke the main thread UI event handler
        MainWindow.BeginInvoke(New BroadcastSyncSpatialReportsDateAsyncDelegate(AddressOf BroadcastSyncSpatialReportsDateAsync), New Object() {args})
    End Sub

    Private Sub BroadcastSyncSpatialReportsDateAsync(ByVal args As SynchronizeSpatialReportsEventArgs)
        RaiseEvent EFTEventSynchronizeSpatialReportsDate(Me, args)
    End Sub

    ' Returns the folder in which default reports templates are stored.
    Public Function GetReportsTemplateDefaultSubFolder() As String
        ' ReportTemplatesOutputFolder must already be set by Initialize, because Path.Combine
        ' throws ArgumentNullException while it is Nothing. The subfolder is created on any
        ' call that finds it missing.
        Dim sDefaultXLTemplatesSubDir As String = Path.Combine(ReportTemplatesOutputFolder, "Default")
        If Not (Directory.Exists(sDefaultXLTemplatesSubDir)) Then
            Directory.CreateDirectory(sDefaultXLTemplatesSubDir)
        End If

        Return sDefaultXLTemplatesSubDir
    End Function


    ' Returns the folder in which custom reports templates are stored.
    Public Function GetReportsTemplateCustomSubFolder() As String
        Dim sCustomXLTemplatesSubDir As String = Path.Combine(ReportTemplatesOutputFolder, "Custom")
        If Not (Directory.Exists(sCustomXLTemplatesSubDir)) Then
            Directory.CreateDirectory(sCustomXLTemplatesSubDir)
        End If

        Return sCustomXLTemplatesSubDir
    End Function


    ''' <summary>
    ''' Throws IndexOutOfRangeException when no eco-region row has the display ID, and callers
    ''' such as QueryRuns do not catch it.
    ''' </summary>
    Public Function GetEcoRegionData(ByVal et As EcoRegionType, ByVal columnName As String) As String
        Dim sSel As String = String.Format("{0}={1}", "EcoRegionDisplayID", CInt(et))
        Dim dra As DataRow() = m_dtEcoRegions.Select(sSel)
        ' A DBNull in the column throws InvalidCastException when converted to String.
        Dim s As String = dra(0)(columnName)
        Return s
    End Function


    Public Function GetEcoRegionDisplayName(ByVal et As EcoRegionType) As String
        Return GetEcoRegionData(et, "EcoRegionDisplayName")
    End Function

    ''' <summary>
    ''' Throws IndexOutOfRangeException when Runs has no row for the scenario, including
    ''' scenarios whose runs QueryRuns dropped for lack of annual data. When several runs share
    ''' the scenario, the first match is returned.
    ''' </summary>
    Public Function GetScenarioRow(ByVal scenarioID As Integer) As DataRow
        ' Get scenario data
        Dim sSel As String = String.Format("{0}={1}", "ScenarioID", scenarioID)
        Dim dra As DataRow() = Runs.Select(sSel)

        Return dra(0)
    End Function

    ''' <summary>
    ''' Throws IndexOutOfRangeException for an unknown ID.
    ''' </summary>
    Public Function GetDataInstanceRow(ByVal dataInstanceID As Integer) As DataRow
        ' Get data instance data
        Dim sSel As String = String.Format("{0}={1}", "DataInstanceID", dataInstanceID)
        Dim dra As DataRow() = m_dtDataInstances.Select(sSel)
        Return dra(0)
    End Function

    Public Function GetMetaDataIDForDataInstanceID(ByVal dataInstanceID As Integer) As Integer
        ' Get data instance data
        Dim scenarioDataInstanceRow As DataRow = GetDataInstanceRow(dataInstanceID)
        ' A DBNull MetaDataID throws InvalidCastException, and there is no fallback.
        Dim metaDataID As Integer = scenarioDataInstanceRow("MetaDataID")
        Return metaDataID
    End Function


    ''' <summary>
    ''' Returns "" for a missing scenario, a missing column or a DBNull value, since each of
    ''' these throws inside the Try.
    ''' </summary>
    Public Function GetScenarioData(ByVal scenarioID As Integer, ByVal columnName As String) As String
        Dim s As String
        Try
            ' Get scenario data
            Dim dr As DataRow = GetScenarioRow(scenarioID)
            s = dr(columnName)
        Catch ex As Exception
            s = ""
        End Try

        Return s
    End Function


    ''' <summary>
    ''' Same fallback for indicators: "" when the ID or column is missing or the value is
    ''' DBNull.
    ''' </summary>
    Public Function GetIndicatorData(ByVal indicatorID As Integer, ByVal columnName As String) As String
        Dim s As String
        Try
            Dim sSel As String = String.Format("IndicatorID={0}", indicatorID)
            Dim dra As DataRow() = m_dtIndicators.Select(sSel)
            s = dra(0)(columnName)
        Catch ex As Exception
            s = ""
        End Try

        Return s
    End Function

    ''' <summary>
    ''' Returns 0 when the data instance is not found or its IndicatorID cannot be converted.
    ''' The name and description lookups then search for indicator 0.
    ''' </summary>
    Private Function GetIndicatorIDByDataInstanceID(ByVal dataInstanceID As Integer) As Integer
        Dim indicatorID As Integer

        Try
            ' Get data instance data
            Dim sDISel As String = String.Format("DataInstanceID={0}", dataInstanceID)
            Dim draDI As DataRow() = InternalGlobals.g_AppState.DataInstances.Select(sDISel)
            indicatorID = draDI(0)("IndicatorID")
        Catch ex As Exception
        End Try

        Return indicatorID
    End Function


    Public Function GetIndicatorName(ByVal indicatorID As Integer) As String
        Dim s As String
        Try
            s = GetIndicatorData(indicatorID, "IndicatorName")
        Catch ex As Exception
            s = ""
        End Try

        Return s
    End Function

    Public Function GetIndicatorDescription(ByVal indicatorID As Integer) As String
        Dim s As String
        Try
            s = GetIndicatorData(indicatorID, "IndicatorDescription")
        Catch ex As Exception
            s = ""
        End Try

        Return s
    End Function
    ''' <summary>
    ''' Returns "" unless both lookups succeed.
    ''' </summary>
    Public Function GetIndicatorNameByDataInstanceID(ByVal dataInstanceID As Integer) As String
        Dim s As String
        Try
            Dim indicatorID As Integer = GetIndicatorIDByDataInstanceID(dataInstanceID)
            s = GetIndicatorName(indicatorID)
        Catch ex As Exception
            s = ""
        End Try

        Return s
    End Function

    Public Function GetIndicatorDescriptionByDataInstanceID(ByVal dataInstanceID As Integer) As String
        Dim s As String
        Try
            Dim indicatorID As Integer = GetIndicatorIDByDataInstanceID(dataInstanceID)
            s = GetIndicatorDescription(indicatorID)
        Catch ex As Exception
            s = ""
        End Try

        Return s
    End Function

    Public Function GetDataFileRow(ByVal fileID As Integer) As DataRow
        ' Get data file data
        Dim sSel As String = String.Format("{0}={1}", "FileID", fileID)
        Dim dra As DataRow() = m_dtAllDataFiles.Select(sSel)

        Return dra(0)
    End Function
    Public Function GetDataReviewRow(ByVal reviewID As Integer) As DataRow
        ' Get review data
        Dim sSel As String = String.Format("{0}={1}", "ReviewID", reviewID)
        Dim dra As DataRow() = m_dtAllReviews.Select(sSel)

        Return dra(0)
    End Function

    ''' <summary>
    ''' Only ScenarioDetailsForm children are refreshed. Viewers and other MDI children ignore
    ''' the change.
    ''' </summary>
    Public Sub AnnounceDataFileChanged(ByVal fileID As Integer)
        ' Notify all scenario details forms of the change
        For Each oForm As Form In InternalGlobals.g_AppState.MainWindow.MdiChildren
            If TypeOf oForm Is ScenarioDetailsForm Then  ' Only interested in modifying grid for scenario details windows.
                CType(oForm, ScenarioDetailsForm).RefreshDataFiles(fileID)
            End If
        Next
    End Sub
    Public Sub AnnounceReviewChanged(ByVal reviewID As Integer)
        ' Notify all scenario details forms of the change
        For Each oForm As Form In InternalGlobals.g_AppState.MainWindow.MdiChildren
            If TypeOf oForm Is ScenarioDetailsForm Then  ' Only interested in modifying grid for scenario details windows.
                CType(oForm, ScenarioDetailsForm).RefreshDataReviews(reviewID)
            End If
        Next
    End Sub
    Public Sub AnnounceMetaDataChanged(ByVal metaDataID As Integer)
        ' Notify all scenario details forms of the change
        For Each oForm As Form In InternalGlobals.g_AppState.MainWindow.MdiChildren
            If TypeOf oForm Is ScenarioDetailsForm Then  ' Only interested in modifying grid for scenario details windows.
                CType(oForm, ScenarioDetailsForm).RefreshMetaData(metaDataID)
            End If
        Next
    End Sub

    Public Sub AnnounceHazardThresholdsChanged(ByVal hazardThresholdsID As Integer)
        ' Notify all scenario details forms of the change
        For Each oForm As Form In InternalGlobals.g_AppState.MainWindow.MdiChildren
            If TypeOf oForm Is ScenarioDetailsForm Then  ' Only interested in modifying grid for scenario details windows.
                CType(oForm, ScenarioDetailsForm).RefreshHazardThresholds(hazardThresholdsID)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Updates the cached Runs row in memory only. Viewers receive the new name and
    ''' description, and scenario details forms receive the name.
    ''' </summary>
    Public Sub AnnounceScenarioSummaryChanged(ByVal scenarioID As Integer, ByVal scenarioName As String, ByVal scenarioDescription As String)
        ' Get scenario data
        Dim scenarioRow As DataRow = GetScenarioRow(scenarioID)
        scenarioRow("ScenarioName") = scenarioName
        scenarioRow("ScenarioDescription") = scenarioDescription

        ' Notify all forms of the change
        For Each oForm As Form In m_MainWindowForm.MdiChildren
            If TypeOf oForm Is EFTViewerForm Then  ' Only interested in modifying viewer summary strip.
                CType(oForm, EFTViewerForm).ChangeScenarioDetails(scenarioID, scenarioName, scenarioDescription)
            ElseIf TypeOf oForm Is ScenarioDetailsForm Then
                CType(oForm, ScenarioDetailsForm).RefreshScenarioSummary(scenarioID, scenarioName)
            End If
        Next
    End Sub

    Public Sub RefreshDataFileNodesInAllForms()
        For Each oForm As Form In InternalGlobals.g_AppState.MainWindow.MdiChildren
            If TypeOf oForm Is ScenarioDetailsForm Then
                CType(oForm, ScenarioDetailsForm).RefreshAllDataFileNodes()
            End If
        Next
    End Sub
    Public Sub RefreshReviewNodesInAllForms()
        For Each oForm As Form In InternalGlobals.g_AppState.MainWindow.MdiChildren
            If TypeOf oForm Is ScenarioDetailsForm Then
                CType(oForm, ScenarioDetailsForm).RefreshAllReviewNodes()
            End If
        Next
    End Sub
    Public Sub RefreshUsersInAllForms()
        For Each oForm As Form In InternalGlobals.g_AppState.MainWindow.MdiChildren
            If TypeOf oForm Is ScenarioDetailsForm Then
                CType(oForm, ScenarioDetailsForm).RefreshUsers()
            End If
        Next
    End Sub

    Public Function GetAvailableIndicatorReports(ByVal ReportType As XLReportType, ByVal nIndicatorID As Integer) As DataRow()
        Dim sSel As String = GetIndicatorReportSelectString(ReportType, nIndicatorID)
        Return (IndicatorReports.Select(sSel))
    End Function
    ''' <summary>
    ''' Searches AllReports and filters by run type rather than by indicator.
    ''' </summary>
    Public Function GetAvailableDiagnosticReports(ByVal ReportTypes As List(Of XLReportType), ByVal nRunTypeID As Integer) As DataRow()
        Dim sSel As String = GetDiagnosticReportSelectString(ReportTypes, nRunTypeID)
        Return (AllReports.Select(sSel))
    End Function
    Public Function IndicatorReportsAvailable(ByVal ReportType As XLReportType, ByVal nIndicatorID As Integer) As Boolean
        Return (GetAvailableIndicatorReports(ReportType, nIndicatorID).Length > 0)
    End Function
    Public Function DiagnosticReportsAvailable(ByVal ReportTypes As List(Of XLReportType), ByVal nRunTypeID As Integer) As Boolean
        Return (GetAvailableDiagnosticReports(ReportTypes, nRunTypeID).Length > 0)
    End Function

    ' Returns true if there are any reports associated with the indicator and run type selected
    Public Function AnyReportsAvailable(ByVal ReportType As XLReportType, ByVal nIndicatorID As Integer, ByVal nRunTypeID As Integer) As Boolean
        ' AnnualIndicator pairs with both annual diagnostic types, and every other report type
        ' pairs with RollupDiagnostic only. The list is never empty, which the IN filter
        ' needs.
        Dim DiagnosticReportTypes As List(Of XLReportType) = New List(Of XLReportType)
        If ReportType = XLReportType.AnnualIndicator Then
            DiagnosticReportTypes.Add(XLReportType.AnnualDiagnostic)
            DiagnosticReportTypes.Add(XLReportType.AnnualDiagnosticSpatial)
        Else
            DiagnosticReportTypes.Add(XLReportType.RollupDiagnostic)
        End If

        If (IndicatorReportsAvailable(ReportType, nIndicatorID)) Then Return True
        If (DiagnosticReportsAvailable(DiagnosticReportTypes, nRunTypeID)) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' A linear scan of AllReports. Returns Nothing when no row has the ID.
    ''' </summary>
    Public Function GetReportName(ByVal nReportID As Integer) As String
        For Each dr As DataRow In AllReports.Rows
            If (CInt(dr("XLReportID")) = nReportID) Then
                Return (dr("XLReportName"))
            End If
        Next
        If Debugger.IsAttached Then Debugger.Break()
        Return Nothing
    End Function


    ' Returns the type of report.
    Public Function GetReportTypeName(ByVal ReportType As XLReportType) As String
        If ReportType = XLReportType.AnnualDiagnostic Then
            Return My.Resources.S_UI_ANNUAL_DIAGNOSTIC_REPORT_NAME
        ElseIf ReportType = XLReportType.AnnualIndicator Then
            Return My.Resources.S_UI_ANNUAL_INDICATOR_REPORT_NAME
        ElseIf ReportType = XLReportType.RollupDiagnostic Then
            Return My.Resources.S_UI_ROLLUP_DIAGNOSTIC_REPORT_NAME
        ElseIf ReportType = XLReportType.RollupIndicator Then
            Return My.Resources.S_UI_ROLLUP_INDICATOR_REPORT_NAME
        ElseIf ReportType = XLReportType.AnnualSpatialReport Then
            Return My.Resources.S_UI_ANNUAL_SPATIAL_REPORT_NAME
        ElseIf ReportType = XLReportType.RollupSpatialReport Then
            Return My.Resources.S_UI_ROLLUP_SPATIAL_REPORT_NAME
        ElseIf ReportType = XLReportType.AnnualDiagnosticSpatial Then
            Return My.Resources.S_UI_ANNUAL_DIAGNOSTIC_SPATIAL_REPORT_NAME
        End If

        ' Any report type not listed returns Nothing.
        Return Nothing
    End Function

    ' Returns the image for height = 1
    Public Function GetRunTypeImageHeightSmall_1(ByVal RunType As InternalGlobals.EcoRegionType) As Image
        If RunType = EcoRegionType.DeltaEFTOnly Then
            Return My.Resources.RunTypeDeltaEFTSmall_1
        ElseIf RunType = EcoRegionType.SacDeltaEFT Then
            Return My.Resources.RunTypeSacDeltaEFTSmall_1
        ElseIf RunType = EcoRegionType.SacEFTOnly Then
            Return My.Resources.RunTypeSacEFTSmall_1
        End If

        ' Any other eco-region value returns Nothing, and the image cell then stays empty.
        Return Nothing
    End Function


    ' Returns the image for height = 2
    Public Function GetRunTypeImageHeightSmall_2(ByVal RunType As InternalGlobals.EcoRegionType) As Image
        If RunType = EcoRegionType.DeltaEFTOnly Then
            Return My.Resources.RunTypeDeltaEFTSmall_2
        ElseIf RunType = EcoRegionType.SacDeltaEFT Then
            Return My.Resources.RunTypeSacDeltaEFTSmall_2
        ElseIf RunType = EcoRegionType.SacEFTOnly Then
            Return My.Resources.RunTypeSacEFTSmall_2
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing when no MDI child is active or the active child is not a viewer, such as a
    ''' scenario details form.
    ''' </summary>
    Public Function GetActiveViewer() As EFTViewerForm
        Dim frm As Form = MainWindow.ActiveMdiChild
        If frm Is Nothing OrElse Not TypeOf frm Is EFTViewerForm Then
            Return Nothing
        Else
            Return CType(frm, EFTViewerForm)
        End If
    End Function

    ' Returns the min/max year that data is valid.
    Public Function GetFlowDataMinMaxYears(ByVal nScenarioID As Integer, ByRef nYearMin As Integer, ByRef nYearMax As Integer) As Boolean
        ' Both outputs are 0 whenever False is returned. Rows(0) throws if the procedure
        ' returns no rows.
        nYearMin = 0
        nYearMax = 0

        ' Get the valid date range for the scenario.
        Dim dsDes As DataSet = InternalGlobals.g_AppState.DataMaster.oSQL.CreateDataSet(System.Data.CommandType.StoredProcedure, "spUIGetFlowDateRanges", "FlowDateRanges", "@InScenarioID^" + nScenarioID.ToString)

        ' Use the rollup data flow date range to gather the valid data years for the scenario.
        If dsDes.Tables(0).Rows(0)("FlowDateMin") Is DBNull.Value Then Return (False)
        Dim dtStart As DateTime = dsDes.Tables(0).Rows(0)("FlowDateMin")
        If dsDes.Tables(0).Rows(0)("FlowDateMax") Is DBNull.Value Then Return (False)
        Dim dtEnd As DateTime = dsDes.Tables(0).Rows(0)("FlowDateMax")
        ' Only the calendar year of each bound is kept. The month and day are dropped.
        nYearMin = dtStart.Year
        nYearMax = dtEnd.Year

        Return (True)
    End Function

    ''' <summary>
    ''' Loads all runs, adds derived columns and drops runs that have no annual colour data.
    ''' QueryAnnualRawData, QueryScenarioDetails and QueryEcoRegionData must have run first.
    ''' </summary>
    Public Sub QueryRuns()
        m_dtRuns = m_DataMaster.oSQL.MakeDataTable(System.Data.CommandType.StoredProcedure, "spUIGetAllRuns", "Runs", "")

        ' Augment table with derived fields.
        m_dtRuns.Columns.Add("RunSelected", GetType(Boolean))
        m_dtRuns.Columns.Add("EcoRegionDisplayName", GetType(String))
        m_dtRuns.Columns.Add("EcoRegionDisplayImage", GetType(Image))
        m_dtRuns.Columns.Add("YearMin", GetType(Integer))
        m_dtRuns.Columns.Add("YearMax", GetType(Integer))
        m_dtRuns.Columns.Add("HasScenarioDetailsData", GetType(Boolean))

        Dim dr As DataRow
        Dim rt As EcoRegionType
        Dim nRunYearMin As Integer
        Dim nRunYearMax As Integer

        ' Walking backwards means a Delete that removes the row at once, as it does for a row
        ' still in the Added state, cannot shift rows not yet visited.
        For i As Integer = m_dtRuns.Rows.Count - 1 To 0 Step -1
            dr = m_dtRuns.Rows(i)

            ' Does the run's scenario have Scenario Details data?
            Dim sSel As String = String.Format("{0}={1}", "RunID", CInt(dr("RunID")))
            Dim draRun As DataRow() = m_dtScenarioDetails.Select(sSel)
            dr("HasScenarioDetailsData") = (draRun.Length > 0)

            ' Determine start and end years for the runs based on available annual color data.
            nRunYearMin = 0
            nRunYearMax = 0
            ' Both years stay 0 when the run has no rows in AnnualRawData, and the next test
            ' relies on that.
            GetColorDataMinMaxYearsForRun(dr("RunID"), nRunYearMin, nRunYearMax)

            ' If no annual data available for this run, don't store run in runs table.
            If nRunYearMin = 0 Or nRunYearMax = 0 Then
                ' The deleted row stays in Rows until AcceptChanges below. None of its fields
                ' are read after this point.
                dr.Delete()
            Else
                ' Otherwise store run year range.
                dr("YearMin") = nRunYearMin
                dr("YearMax") = nRunYearMax

                ' Prepare the run type and image.
                rt = EcoRegionType.SacEFTOnly

                ' It is possible for one dataset to not have the DisplayRunTypeID value.
                ' This step will fix it if it is the case.
                If dr("EcoRegionDisplayID") IsNot DBNull.Value Then
                    ' For a null ID, rt keeps SacEFTOnly while the row is given ID 1. The
                    ' image and display name come from rt, not from the stored ID.
                    rt = dr("EcoRegionDisplayID")
                Else
                    dr("EcoRegionDisplayID") = CInt(EcoRegionType.SacEFTOnly)
                End If
                dr("RunSelected") = False
                dr("EcoRegionDisplayImage") = g_AppState.GetRunTypeImageHeightSmall_2(rt)
                ' GetEcoRegionDisplayName throws if rt has no row in EcoRegions. Nothing here
                ' catches it, so one unknown ID stops the whole query.
                dr("EcoRegionDisplayName") = GetEcoRegionDisplayName(rt)
            End If
        Next

        ' Commits the deletes and derived values, so deleted runs leave Rows and the table
        ' shows no pending changes.
        m_dtRuns.AcceptChanges()
    End Sub


    Public Sub QueryIndicators()
        ' QueryScenarioDetails must run first for HasScenarioDetailsData, and
        ' QueryEcoRegionData for the display names.
        m_dtIndicators = m_DataMaster.oSQL.MakeDataTable(System.Data.CommandType.StoredProcedure, "spUIGetIndicators", "Indicators", "")

        ' Augment table with derived fields.
        m_dtIndicators.Columns.Add("IndicatorSelected", GetType(Boolean))
        m_dtIndicators.Columns.Add("EcoRegionDisplayName", GetType(String))
        m_dtIndicators.Columns.Add("EcoRegionDisplayImage", GetType(Image))
        m_dtIndicators.Columns.Add("HasScenarioDetailsData", GetType(Boolean))

        Dim rt As EcoRegionType
        For Each dr As DataRow In m_dtIndicators.Rows

            ' Does the scenario data for this run have Scenario Details data for this indicator?  (based on MetaDataID).
            Dim sSel As String = String.Format("{0}={1}", "IndicatorID", CInt(dr("IndicatorID")))
            Dim draInd As DataRow() = (m_dtScenarioDetails.Select(sSel))
            dr("HasScenarioDetailsData") = (draInd.Length > 0)

            ' Prepare the run type and image.
            rt = EcoRegionType.SacEFTOnly

            ' It is possible for one dataset to not have the DisplayRunTypeID value.
            ' This step will fix it if it is the case.
            If dr("EcoRegionDisplayID") IsNot DBNull.Value Then
                rt = dr("EcoRegionDisplayID")
            Else
                dr("EcoRegionDisplayID") = CInt(EcoRegionType.SacEFTOnly)
            End If
            dr("IndicatorSelected") = False
            dr("EcoRegionDisplayImage") = g_AppState.GetRunTypeImageHeightSmall_2(rt)
            dr("EcoRegionDisplayName") = GetEcoRegionDisplayName(rt)
        Next

        ' Commits the derived values so the table shows no pending changes.
        m_dtIndicators.AcceptChanges()
    End Sub

    Public Sub QueryScenarioDetails()
        ' QueryEcoRegionData must run first for the display names. QueryRuns and
        ' QueryIndicators read this table, so it must load before them.
        m_dtScenarioDetails = m_DataMaster.oSQL.MakeDataTable(System.Data.CommandType.StoredProcedure, "spUIGetScenarioDetails", "ScenarioDetails", "")

        ' Augment table with derived fields.
        m_dtScenarioDetails.Columns.Add("EcoRegionDisplayName", GetType(String))
        m_dtScenarioDetails.Columns.Add("EcoRegionDescription", GetType(String))

        Dim rt As EcoRegionType
        For Each dr As DataRow In m_dtScenarioDetails.Rows

            ' Initialize run type fields.
            rt = EcoRegionType.SacEFTOnly

            ' It is possible for one dataset to not have the DisplayRunTypeID value.
            ' This step will fix it if it is the case.
            If dr("EcoRegionDisplayID") IsNot DBNull.Value Then
                rt = dr("EcoRegionDisplayID")
            Else
                dr("EcoRegionDisplayID") = CInt(EcoRegionType.SacEFTOnly)
            End If
            dr("EcoRegionDisplayName") = GetEcoRegionDisplayName(rt)
            dr("EcoRegionDescription") = GetEcoRegionDisplayName(rt)
        Next
        m_dtScenarioDetails.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Sets the global output year range from all annual colour data and builds one Years row
    ''' per year in it. CreateBaseAnnualDataTable uses the same range for its year columns, so
    ''' QueryAnnualRawData must run before this and this before that.
    ''' </summary>
    Public Sub QueryDateRanges()
        Dim nYearMin As Integer = 0
        Dim nYearMax As Integer = 0

        GetColorDataMinMaxYearsForFilter(nYearMin, nYearMax, Nothing)

        m_dtYears = New DataTable("Dates")
        m_dtYears.Columns.Add("YearSelected", GetType(Boolean))
        m_dtYears.Columns.Add("YearValue", GetType(String))

        OutputDataYearMin = nYearMin
        OutputDataYearMax = nYearMax

        ' With no annual data both years are 0 and the table stays empty.
        If nYearMin > 0 And nYearMax > 0 Then
            ' The range is inclusive: 1990 to 1992 gives three rows. YearValue is text, so it
            ' matches the year column names of the base table.
            For i As Integer = nYearMin To nYearMax
                m_dtYears.Rows.Add(New Object() {False, i.ToString})
            Next
        End If

        m_dtYears.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Returns an empty table with the fixed columns first, then one Integer column per year
    ''' from nStartYear to nEndYear inclusive, named by the year as text. Example: 2000 to 2002
    ''' adds "2000", "2001" and "2002".
    ''' </summary>
    Public Function CreateARollColorTableSchema(ByVal nStartYear As Integer, ByVal nEndYear As Integer) As DataTable
        Dim t As New DataTable("ColorData")

        ' Add fields not in the color data view.
        Dim rs As DataColumn = New DataColumn("RunSelected", GetType(Boolean))
        rs.DefaultValue = False

        Dim ss As DataColumn = New DataColumn("ScenarioSeparator", GetType(Boolean))
        ss.DefaultValue = False

        Dim rr As DataColumn = New DataColumn("RollupReportSelected", GetType(Boolean))
        rr.DefaultValue = False

        Dim rc As DataColumn = New DataColumn("RollupColorBar", GetType(Integer))
        rc.DefaultValue = 0

        Dim tb As DataColumn = New DataColumn("ThresholdBad", GetType(Double))
        tb.DefaultValue = 0.0

        Dim tw As DataColumn = New DataColumn("ThresholdWorrisome", GetType(Double))
        tw.DefaultValue = 0.0

        Dim tg As DataColumn = New DataColumn("ThresholdGood", GetType(Double))
        tg.DefaultValue = 0.0

        Dim ads As DataColumn = New DataColumn("AllDataShown", GetType(Boolean))
        ads.DefaultValue = False

        ' The image columns are typed Bitmap: Mono's DataGridView generates an image column only for Bitmap.
        Dim adsi As DataColumn = New DataColumn("AllDataShownImage", GetType(Bitmap))

        ads.DefaultValue = False

        t.Columns.Add(rs)
        t.Columns.Add("EcoRegionDisplayImage", GetType(Bitmap))
        t.Columns.Add(ss)
        t.Columns.Add("RunID", GetType(Integer))
        t.Columns.Add("ScenarioID", GetType(Integer))
        t.Columns.Add("ScenarioName", GetType(String))
        t.Columns.Add("IndicatorID", GetType(Integer))
        t.Columns.Add("EcoRegionDisplayID", GetType(Integer))
        t.Columns.Add("IndicatorName", GetType(String))
        t.Columns.Add("IndicatorDescription", GetType(String))
        t.Columns.Add(rr)
        t.Columns.Add(rc)
        t.Columns.Add(tb)
        t.Columns.Add(tw)
        t.Columns.Add(tg)
        t.Columns.Add(ads)
        t.Columns.Add(adsi)
        t.Columns.Add("YearStart", GetType(Integer))
        t.Columns.Add("YearEnd", GetType(Integer))
        t.Columns.Add("WaterYearStart", GetType(Integer))
        t.Columns.Add("WaterYearEnd", GetType(Integer))

        ' Add column for every year for all runs (many will include 'empty' data).
        Dim nNULLYear As Integer = -1111
        Dim dc As DataColumn
        ' No year columns are added when nStartYear is greater than nEndYear. When both are 0,
        ' as after QueryDateRanges finds no data, a single column named "0" is added.
        For i As Integer = nStartYear To nEndYear
            dc = New DataColumn(i.ToString, GetType(Integer))
            ' A new row starts at -1111 in every year cell, which marks a year with no colour
            ' data until an AnnualColorID is written there.
            dc.DefaultValue = nNULLYear
            t.Columns.Add(dc)
        Next
        Return t
    End Function

    ''' <summary>
    ''' Builds the grid table. Each run that passes the UI filter gets one separator row,
    ''' followed by one row per indicator; the year cells are then filled from AnnualRawData.
    ''' QueryRuns, QueryScenarioDetails, QueryAnnualRawData and QueryDateRanges must have run
    ''' first, because the year columns come from OutputDataYearMin and OutputDataYearMax.
    ''' </summary>
    Public Sub CreateBaseAnnualDataTable()
        ' Keep track of the index in an arralist for faster access in next step.
        Dim nRowIndex As Integer = 0
        ' Maps "R{RunID}I{IndicatorID}" to the row's position in m_dtBaseAnnualData, so each
        ' raw colour row goes straight to its row without a scan. Example: run 5 with
        ' indicators 3 and 7 puts its separator at row 0, "R5I3" at 1 and "R5I7" at 2, and the
        ' next run's separator at 3.
        Dim dictRunScenInd As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

        ' Create limited table of runs that is appropriate to screen content
        Dim sRunsFilter As String = UIUtils.CreateRunsUIFilter()
        ' Sorting on EcoRegionSortOrder, then ScenarioName, fixes the order of run blocks.
        ' Runs removed by the UI filter get no rows at all.
        Dim dvRuns As DataView = New DataView(m_dtRuns, sRunsFilter, "EcoRegionSortOrder, ScenarioName", DataViewRowState.CurrentRows)

        ' Derive a table to be bound to the data grid view.  This will be cleared and destroyed before the screen is discarded.
        m_dtBaseAnnualData = CreateARollColorTableSchema(g_AppState.OutputDataYearMin, g_AppState.OutputDataYearMax)
        For Each drv As DataRowView In dvRuns
            Dim dr As DataRow = drv.Row

            ' Get values for run.
            Dim nRunID As Integer = dr("RunID")
            Dim nScenarioID As Integer = dr("ScenarioID")
            Dim sScenarioName As String = dr("ScenarioName")
            ' Water years are worked out once per run and copied into each of its indicator
            ' rows.
            Dim nWaterYStart As Integer = WaterYearFromDate(Convert.ToDateTime(dr("SimStart")))
            Dim nWaterYEnd As Integer = WaterYearFromDate(Convert.ToDateTime(dr("SimEnd")))
            Dim rt As EcoRegionType = CType(dr("EcoRegionDisplayID"), EcoRegionType)

            ' Create row summarizing run
            Dim drRunSummary As DataRow = m_dtBaseAnnualData.NewRow
            drRunSummary("RunID") = nRunID
            drRunSummary("ScenarioID") = nScenarioID
            drRunSummary("EcoRegionDisplayID") = CInt(rt)
            drRunSummary("EcoRegionDisplayImage") = GetRunTypeImageHeightSmall_2(rt)
            drRunSummary("ScenarioName") = sScenarioName

            ' Indicate that run is summary.
            drRunSummary("ScenarioSeparator") = True
            ' The separator row takes a position too. nRowIndex must advance after it as well
            ' as after each indicator row, or every stored index would point one row off.
            m_dtBaseAnnualData.Rows.Add(drRunSummary)

            ' Indicate to index into annual data for the run.
            nRowIndex += 1

            '  Create rows representing all indicators related to the run's scenario.

            ' Extract limited table of indicators for the scenario associated with the current run.
            Dim sScenarioIndFilter As String = String.Format("{0}={1} AND {2}={3}", _
                    "RunID", nRunID, _
                    "MetaDataTypeID", CInt(MetaDataType.EFTIndicator))
            ' Only scenario details rows with MetaDataTypeID EFTIndicator become indicator rows. The sort
            ' fixes the order of indicator rows under each separator.
            Dim dvScenarioIndicators As DataView = New DataView(m_dtScenarioDetails, sScenarioIndFilter, "IndicatorSortOrder, IndicatorName", DataViewRowState.CurrentRows)

            ' Iterate thru the set of indicators associated with the run's scenario.
            ' Create an annual data row for each indicator.
            Dim nIndID As Integer
            Dim nRunTypeID As Integer
            For Each drv2 As DataRowView In dvScenarioIndicators
                Dim dr2 As DataRow = drv2.Row
                nIndID = dr2("IndicatorID")
                nRunTypeID = dr2("EcoRegionDisplayID")
                Dim drInd As DataRow = m_dtBaseAnnualData.NewRow
                drInd("RunID") = nRunID
                drInd("ScenarioID") = nScenarioID
                drInd("ScenarioName") = sScenarioName
                drInd("IndicatorID") = nIndID
                drInd("EcoRegionDisplayID") = nRunTypeID
                drInd("IndicatorName") = dr2("IndicatorName")
                drInd("IndicatorDescription") = dr2("IndicatorDescription")
                drInd("EcoRegionDisplayImage") = GetRunTypeImageHeightSmall_2(CType(nRunTypeID, EcoRegionType))
                ' YearStart and YearEnd hold the global output range on every indicator row.
                ' WaterYearStart and WaterYearEnd hold this run's own simulated span.
                drInd("YearStart") = g_AppState.OutputDataYearMin
                drInd("YearEnd") = g_AppState.OutputDataYearMax
                drInd("WaterYearStart") = nWaterYStart
                drInd("WaterYearEnd") = nWaterYEnd
                m_dtBaseAnnualData.Rows.Add(drInd)

                ' Index into annual data for the run.
                Dim sKey As String = String.Format("R{0}I{1}", nRunID, nIndID)
                ' Add throws ArgumentException if one indicator appears twice for the same run
                ' in the filtered scenario details. That view must hold at most one
                ' MetaDataTypeID EFTIndicator row per run and indicator.
                dictRunScenInd.Add(sKey, nRowIndex)
                nRowIndex += 1
            Next
        Next

        ' Store all color information in the rows of the table associated with the runs and indicators.
        Dim nAnnualColor As Integer, nIndex As Integer, nYear As Integer
        Dim nColorRunID As Integer, nColorIndID As Integer
        Dim sColorKey As String, sColorYear As String
        For Each dr As DataRow In AnnualRawData.Rows

            ' Get the index of the row in annual data corresponding to the data.
            nColorRunID = dr("RunID")
            nColorIndID = dr("PMID")
            nYear = dr("Year")
            ' Year columns are named by the year as text, so the raw year converted to a
            ' string picks the column directly. A year outside OutputDataYearMin to
            ' OutputDataYearMax has no column, and the assignment throws.
            sColorYear = dr("Year")
            nAnnualColor = dr("AnnualColorID")

            sColorKey = String.Format("R{0}I{1}", nColorRunID, nColorIndID)
            ' Every AnnualRawData row must match a run and indicator row built above, because
            ' Item throws KeyNotFoundException for a key that was never added. PMID in the raw
            ' data is matched against IndicatorID.
            nIndex = dictRunScenInd.Item(sColorKey)

            ' Enter color value into annual data table.
            m_dtBaseAnnualData.Rows(nIndex).Item(sColorYear) = nAnnualColor
        Next

        ' Set years before/after the start/end years of output data.
        Dim nWaterYearStart As Integer
        Dim nWaterYearEnd As Integer
        For Each dr As DataRow In m_dtBaseAnnualData.Rows
            ' Separator rows carry no water-year range, and converting their null
            ' WaterYearStart to Integer would fail.
            If CBool(dr("ScenarioSeparator")) Then Continue For
            nWaterYearStart = dr("WaterYearStart")
            nWaterYearEnd = dr("WaterYearEnd")
            For nYear = g_AppState.OutputDataYearMin To g_AppState.OutputDataYearMax
                ' This pass runs after the colour pass, so a year outside the run's water-year
                ' span becomes -2222 even where a colour was stored. Example: water years 1995
                ' to 2000 with output years 1990 to 2005 mark 1990-1994 and 2001-2005.
                If nYear < nWaterYearStart Or nYear > nWaterYearEnd Then
                    dr(nYear.ToString) = -2222
                End If
            Next

        Next
        m_dtBaseAnnualData.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Called by the run controller when a report run starts. The PID and the running flag
    ''' change together under m_Lock, so ShutdownReportsThread never sees one without the other.
    ''' </summary>
    Public Sub OnReportsThreadStarted(ByVal nXLPID As Integer, ByVal nMaxReports As Integer)
        SyncLock m_Lock
            m_nExcelInstancePID = nXLPID
            m_bReportsRunning = True
        End SyncLock

        ' Send a message to indicate that a file has been submitted.
        g_AppState.OnTaskBatchStarted(Nothing, nMaxReports)
    End Sub

    ''' <summary>
    ''' Puts the PID back to -1 together with clearing the flag, so a later shutdown does not
    ''' kill a process by an old PID.
    ''' </summary>
    Public Sub OnReportThreadEnded(ByVal sMessage As String)
        SyncLock m_Lock
            m_nExcelInstancePID = -1
            m_bReportsRunning = False
            ' Cleared as the run ends, so the next report run does not start already cancelled.
            m_bReportRunCancelled = False
        End SyncLock

        ' Send a message to indicate that the report run has ended.
        g_AppState.OnTaskBatchFinished(sMessage)
    End Sub

    ''' <summary>
    ''' Chooses the hosted or full-mode connection values, stores them in MDataConstants and
    ''' only then creates the DataMaster. Every Query method goes through m_DataMaster, so this
    ''' must run before any of them.
    ''' </summary>
    Public Sub ConnectToDatabase()
        Dim sDBServerName As String
        Dim sDBName As String
        Dim sDBUserName As String
        Dim sDBPassword As String

        ' Hosted mode also makes ReadOnlyMode true.
        If (My.Settings.DB_UseHosted) Then
            '  EFT Development Repository
            sDBServerName = "datahost.example\SQL2005x64,9999"
            sDBName = "EFTReader"
            sDBUserName = "EFTUser"
            sDBPassword = "<password>"
        Else
            sDBServerName = My.Settings.DB_FullMode_Server
            sDBName = My.Settings.DB_FullMode_Database
            sDBUserName = My.Settings.DB_FullMode_UserName
            sDBPassword = My.Settings.DB_FullMode_Password
        End If

        MDataConstants.sDB_SERVER = sDBServerName
        MDataConstants.sDB_DBNAME = sDBName
        MDataConstants.sDB_USERNAME = sDBUserName
        MDataConstants.sDB_PASSWORD = sDBPassword

        m_DataMaster = New DataMaster.DataMaster
    End Sub

    ' Queries database file information on eco regions of results
    Public Sub QueryEcoRegionData()
        m_dtEcoRegions = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetEcoRegions", "EcoRegions", "")
    End Sub

    ' Queries database for list of data instances
    Public Sub QueryDataInstances()
        m_dtDataInstances = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetDataInstances", "DataInstances", "")
    End Sub

    ' Queries database for list of indicator group info
    Public Sub QueryIndicatorGroupInfo()
        m_dtIndicatorGroupInfo = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetIndicatorGroupInfo", "IndicatorGroupInfo", "")
    End Sub

    ' Queries database for list of indicator group membership info
    Public Sub QueryIndicatorGroupMembershipInfo()
        m_dtIndicatorGroupMembershipInfo = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetIndicatorGroups", "IndicatorGroupMembershipInfo", "")
    End Sub

    Public Sub QueryIndicatorReports()
        m_dtIndicatorReports = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetIndicatorReports", "IndicatorReports", "")
    End Sub
    Public Sub QueryAllReports()
        m_dtAllReports = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetAllReports", "AllReports", "")
    End Sub

    Public Sub QueryMeanderVisualizationScenarios()
        m_dtMeanderVisualizationScenarios = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetMVScens", "MeanderVisualizationScenarios", "")
    End Sub

    Public Sub QueryAllDataFiles()
        m_dtAllDataFiles = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetAllDataFiles", "AllDataFiles", "")
    End Sub

    Public Sub QueryDataFileAssociations()
        m_dtDataFileAssociations = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetDataFileAssociations", "DataFileAssociations", "")
    End Sub

    Public Sub QueryAllReviews()
        m_dtAllReviews = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetAllReviews", "AllReviews", "")
    End Sub
    Public Sub QueryDataReviewAssociations()
        m_dtDataReviewAssociations = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetDataReviewAssociations", "DataReviewAssociations", "")
    End Sub
    Public Sub QueryThresholdReviewAssociations()
        m_dtThresholdReviewAssociations = m_DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetThresholdReviewAssociations", "ThresholdReviewAssociations", "")
    End Sub
    Public Sub QueryAnnualRawData()
        ' The flag is passed to the procedure as Boolean.ToString, which is "True" or "False".
        Dim sFilter As String = "@DB_UseHosted^" + My.Settings.DB_UseHosted.ToString
        m_dtAnnualRawData = m_DataMaster.oSQL.MakeDataTable(System.Data.CommandType.StoredProcedure, "spUIGetColorData", "ColorData", sFilter)
    End Sub
    Public Sub QueryReviewOptions()
        m_dtReviewApplicabilityData = InternalGlobals.g_AppState.DataMaster.oSQL.MakeDataTable(System.Data.CommandType.StoredProcedure, "spUIGetReviewApplicabilityData", "rdata", "")
        m_dtReviewRelevanceData = InternalGlobals.g_AppState.DataMaster.oSQL.MakeDataTable(System.Data.CommandType.StoredProcedure, "spUIGetReviewRelevanceData", "rdata", "")
        m_dtReviewRigorData = InternalGlobals.g_AppState.DataMaster.oSQL.MakeDataTable(System.Data.CommandType.StoredProcedure, "spUIGetReviewRigorData", "rdata", "")
    End Sub

#End Region

#Region "IRunControllerCallback Interface"

    Public Sub ShowExceptionDataDialogThreadSafe(ByVal ex As Exception, ByVal sModuleName As String, ByVal sMethodName As String)
        Dim objArray() As Object = New Object() {ex, sModuleName, sMethodName}
        ' Uses Invoke rather than BeginInvoke, so the calling worker blocks until the dialog
        ' has been shown and closed on the UI thread.
        MainWindow.Invoke(New ShowExceptionDataDialogThreadSafeDelegate(AddressOf ShowExDlgTH), objArray)
    End Sub

    Private Delegate Sub ShowExceptionDataDialogThreadSafeDelegate(ex As Exception, sModuleName As String, sMethodName As String)

    Private Sub ShowExDlgTH(ex As Exception, sModuleName As String, sMethodName As String)
        ErrorHandling.ShowExceptionDataDialog(ex, sModuleName, sMethodName)
    End Sub


    ' Sets the text of the status bar label in a tread-safe manner.
    Public Sub OnSetStatusBarLabelText(ByVal sText As String)
        ' Uses BeginInvoke even when already on the UI thread, so a call from a UI handler
        ' changes the label only after that handler returns.
        Dim objArray() As Object = New Object() {sText}
        MainWindow.BeginInvoke(New OnUpdateStatusBarLabelTextDelegate(AddressOf OnUpdateStatusBarLabelTextAsync), objArray)
    End Sub

    Private Delegate Sub OnUpdateStatusBarLabelTextDelegate(sText As String)

    Private Sub OnUpdateStatusBarLabelTextAsync(ByVal sText As String)
        MainWindow.StatusBarLabel.Text = sText
        ' DoEvents pumps pending messages so the label repaints during long work. It can also
        ' run other queued handlers, including further broadcasts, before this returns.
        Application.DoEvents()
    End Sub


    ' Notifies the window in a tread-safe manner that a batch of tasks has started.
    Public Sub OnTaskBatchStarted(ByVal sMessage As String, ByVal nMaxTasks As Integer)
        Dim objArray() As Object = New Object() {sMessage, nMaxTasks}
        MainWindow.BeginInvoke(New OnTaskBatchStartedDelegate(AddressOf OnTaskBatchStartedAsync), objArray)
    End Sub

    Private Delegate Sub OnTaskBatchStartedDelegate(sMessage As String, nMaxTasks As Integer)
    Private Sub OnTaskBatchStartedAsync(ByVal sMessage As String, ByVal nMaxTasks As Integer)
        ' Sets the range for the batch. OnTaskFinishedAsync adds 1 for each finished task.
        MainWindow.StatusBarProgress.Maximum = nMaxTasks
        ' Already on the UI thread here, so the label change is queued behind this handler.
        OnSetStatusBarLabelText(sMessage)
        RaiseEvent EFTEventTaskBatchStarted(Me, New EventArgs)
    End Sub


    ' Notifies the window in a tread-safe manner that a batch of tasks has finished.
    Public Sub OnTaskBatchFinished(ByVal sMessage As String)
        Dim objArray() As Object = New Object() {sMessage}
        MainWindow.BeginInvoke(New OnTaskBatchFinishedDelegate(AddressOf OnTaskBatchFinishedAsync), objArray)
    End Sub

    Private Delegate Sub OnTaskBatchFinishedDelegate(sMessage As String)
    Private Sub OnTaskBatchFinishedAsync(ByVal sMessage As String)
        ' Value returns to 0 so the next batch starts with an empty bar.
        MainWindow.StatusBarProgress.Value = 0
        OnSetStatusBarLabelText(sMessage)
        RaiseEvent EFTEventTaskBatchFinished(Me, New EventArgs)
    End Sub


    ' Notifies the window in a tread-safe manner that a task has started.
    Public Sub OnTaskStarted(ByVal sMessage As String)
        Dim objArray() As Object = New Object() {sMessage}
        MainWindow.BeginInvoke(New OnTaskStartedDelegate(AddressOf OnTaskStartedAsync), objArray)
    End Sub

    Private Delegate Sub OnTaskStartedDelegate(sMessage As String)
    Private Sub OnTaskStartedAsync(ByVal sMessage As String)
        OnSetStatusBarLabelText(sMessage)
    End Sub


    ' Notifies the window in a tread-safe manner that a task has finished.
    Public Sub OnTaskFinished(ByVal sMessage As String)
        Dim objArray() As Object = New Object() {sMessage}
        MainWindow.BeginInvoke(New OnTaskFinishedDelegate(AddressOf OnTaskFinishedAsync), objArray)
    End Sub

    Private Delegate Sub OnTaskFinishedDelegate(sMessage As String)
    Private Sub OnTaskFinishedAsync(ByVal sMessage As String)
        ' ProgressBar throws ArgumentOutOfRangeException if Value passes Maximum. A batch must
        ' report no more finished tasks than the nMaxTasks it started with.
        MainWindow.StatusBarProgress.Value += 1
        OnSetStatusBarLabelText(sMessage)
    End Sub

    ' Notifies the window that the model thread has started.
    Public Sub ModelTaskThreadStarted(ByVal sMessage As String, ByVal nMaxTasks As Integer) Implements RunController.IRunControllerCallback.ModelTaskThreadStarted
        ' Set on the calling thread before the start notice is queued, and without m_Lock.
        ModelsRunning = True

        OnTaskBatchStarted(sMessage, nMaxTasks)
    End Sub

    ' Notifies the window that the model thread has stopped.
    Public Sub ModelTaskThreadFinished(ByVal sMessage As String) Implements RunController.IRunControllerCallback.ModelTaskThreadFinished
        ModelsRunning = False
        ' Cleared as the run ends, so the next model run does not start already cancelled.
        ModelRunCancelled = False

        OnTaskBatchFinished(sMessage)
    End Sub

    ' Notifies the window that a model is about to start executing.
    Public Sub ModelTaskStarted(ByVal sMessage As String) Implements RunController.IRunControllerCallback.ModelTaskStarted
        OnTaskStarted(sMessage)
    End Sub

    ' Notifies the window that a model has finished executing.
    Public Sub ModelTaskFinished(ByVal sMessage As String) Implements RunController.IRunControllerCallback.ModelTaskFinished
        OnTaskFinished(sMessage)
    End Sub


    ' Notifies controller is desiring the current model run (if any) to cease execution.
    Public Function IsModelRunCancelled() As Boolean Implements RunController.IRunControllerCallback.IsModelRunCancelled
        Return (ModelRunCancelled)
    End Function


    Public Sub SetStatusMessage(ByVal sMessage As String) Implements RunController.IRunControllerCallback.SetStatusMessage
        OnSetStatusBarLabelText(sMessage)
    End Sub

    ' Add a spatial report to the UI.
    Public Sub AddSpatialReportThreadSafe(ByVal SpatialReportName As String, ByVal oReportDefinition As ReportDefinition, ByVal SpatialReportInfo As DataSet)
        Dim objArray() As Object = New Object() {SpatialReportName, oReportDefinition, SpatialReportInfo}
        ' Invoke blocks until the form exists, so a later SpatialReportExists call from the
        ' worker finds the new report.
        MainWindow.Invoke(New AddSpatialReportThreadSafeDelegate(AddressOf AddSpatialReportAsync), objArray)
    End Sub

    Private Delegate Sub AddSpatialReportThreadSafeDelegate(ByVal SpatialReportName As String, ByVal oReportDefinition As ReportDefinition, ByVal SpatialReportInfo As DataSet)
    ''' <summary>
    ''' Runs on the UI thread. Errors are handled here because an exception escaping this method
    ''' would be rethrown by Invoke on the waiting worker thread.
    ''' </summary>
    Private Sub AddSpatialReportAsync(ByVal SpatialReportName As String, ByVal oReportDefinition As ReportDefinition, ByVal SpatialReportInfo As DataSet)
        ' Attempt to load the form for the spatial report, and then initialize the form.

        Try
            ' If the spatial reports window is 'nothing', then instantiate it.
            If (MainSpatialReportsWindow Is Nothing) Then
                ' The container window is created on first use and shown before any report is
                ' parented to it.
                MainSpatialReportsWindow = New MainSpatialReportsForm
                MainSpatialReportsWindow.Show()
            End If

            ' Initialize and display spatial report.
            Dim oSpatialReportForm As New SpatialReportForm(SpatialReportName, oReportDefinition, SpatialReportInfo)
            oSpatialReportForm.Initialize()
            ' MdiParent is set after Initialize and before Show. The container's current
            ' cursor mode is copied so the new map matches the others.
            oSpatialReportForm.MdiParent = MainSpatialReportsWindow
            oSpatialReportForm.MapControl.CursorMode = MainSpatialReportsWindow.CursorMode
            oSpatialReportForm.Show()
        Catch ex As Exception
            ErrorHandling.UIHandleExceptionThreadSafe(ex, MethodBase.GetCurrentMethod.DeclaringType.FullName, MethodBase.GetCurrentMethod.Name, True)
        End Try
    End Sub

    ' Returns true if a spatial report exists with the definition.  This stops us from creating more than one spatial report with the same definition.
    Public Function SpatialReportExists(ByVal oReportDefinition As ReportDefinition) As Boolean
        ' Works with InvalidateSpatialReports and RemoveInvalidSpatialReportsThreadsafe as a
        ' mark-and-sweep. All reports are marked invalid, each report requested again is
        ' marked valid here, and the rest are closed.
        If MainSpatialReportsWindow Is Nothing Then Return False

        ' Loop thru spatial reports available in spatial report window, and determine if any have a duplicate report definition.
        For Each o As Form In MainSpatialReportsWindow.MdiChildren
            ' Every MDI child of the spatial reports window must be a SpatialReportForm, or
            ' CType throws InvalidCastException.
            Dim oSpatialReportForm As SpatialReportForm = CType(o, SpatialReportForm)
            Dim oRD As ReportDefinition = oSpatialReportForm.ReportDefinition

            ' A match needs IndicatorID, RunID, YearStart, YearEnd and ReportID all equal. And
            ' evaluates all five comparisons.
            If (oRD.IndicatorID = oReportDefinition.IndicatorID) And (oRD.RunID = oReportDefinition.RunID) And (oRD.YearStart = oReportDefinition.YearStart) And (oRD.YearEnd = oReportDefinition.YearEnd) And (oRD.ReportID = oReportDefinition.ReportID) Then
                ' The spatial report form exists - mark it as valid and return true.
                oSpatialReportForm.InvalidReport = False
                ' A match also clears InvalidReport, so the later sweep keeps this form.
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Only marks the forms. They are closed by RemoveInvalidSpatialReportsAsync.
    ''' </summary>
    Public Sub InvalidateSpatialReports()
        ' Make sure spatial reports window is active.
        If MainSpatialReportsWindow Is Nothing Then Exit Sub

        ' Mark all spatial reports as invalid.
        For Each o As Form In MainSpatialReportsWindow.MdiChildren
            Dim oSpatialReportForm As SpatialReportForm = CType(o, SpatialReportForm)
            oSpatialReportForm.InvalidReport = True
        Next
    End Sub

    Public Sub RemoveInvalidSpatialReportsThreadsafe()
        ' Invoke waits until the invalid reports are closed on the UI thread before the worker
        ' continues.
        MainWindow.Invoke(New RemoveInvalidSpatialReportsThreadsafeDelegate(AddressOf RemoveInvalidSpatialReportsAsync), Nothing)
    End Sub

    Private Delegate Sub RemoveInvalidSpatialReportsThreadsafeDelegate()
    Public Sub RemoveInvalidSpatialReportsAsync()
        ' Make sure spatial reports window is active.
        If MainSpatialReportsWindow Is Nothing Then Exit Sub

        ' Close all invalid spatial reports.
        For Each o As Form In MainSpatialReportsWindow.MdiChildren
            ' MdiChildren returns a new array, so closing forms inside the loop does not
            ' disturb the enumeration.
            Dim oSpatialReportForm As SpatialReportForm = CType(o, SpatialReportForm)
            If Not oSpatialReportForm.InvalidReport Then Continue For
            oSpatialReportForm.Close()
        Next
    End Sub

#End Region

#Region "Private Methods"

    Private Delegate Sub SubNoArgsDelegate()

    ' Returns the selection string for the indicator report selection.
    Private Function GetIndicatorReportSelectString(ByVal ReportType As XLReportType, ByVal nIndicatorID As Integer) As String
        ' Example result: "XLReportTypeID=t AND IndicatorID=i", where t is the report type's
        ' numeric value.
        Dim sSel As String
        sSel = String.Format("{0}={1} AND {2}={3}", _
            "XLReportTypeID", CInt(ReportType), _
            "IndicatorID", nIndicatorID)
        Return (sSel)
    End Function

    ' Returns the selection string for the diagnostic report selection.
    Private Function GetDiagnosticReportSelectString(ByVal ReportTypes As List(Of XLReportType), ByVal nRunTypeID As Integer) As String
        ' Example result: "XLReportTypeID IN (a,b) AND EcoRegionDisplayID=n". The enum values
        ' appear as numbers because & turns an enum into its numeric text. An empty list would
        ' give "IN ()", which Select rejects as a syntax error.
        Dim sBuilder As String = ""
        For Each rt As XLReportType In ReportTypes
            If (sBuilder.Length > 0) Then sBuilder = sBuilder & ","
            sBuilder = sBuilder & rt
        Next

        Dim sSel As String
        sSel = String.Format("{0} IN ({1}) AND {2}={3}", _
            "XLReportTypeID", sBuilder, _
            "EcoRegionDisplayID", nRunTypeID)
        Return (sSel)
    End Function

    ' Initialize threading information for EFT
    Private Sub InitializeMainThread()
        Thread.CurrentThread.Name = "MainThread"
    End Sub

    ' Initialize variables that may contain many defaults -- typically from registry and
    ' from well-known filesystem folders.
    Private Sub InitializeDefaultFolders()
        ReportTemplatesOutputFolder = GetReportsTemplateFolder()
        MeanderVisualizationImagesOutputFolder = GetMeanderVisualizationImagesFolder()
        BasemapCacheFolder = GetBasemapCacheFolder()
        ShapefileFolder = GetShapefileFolder()
        If String.IsNullOrEmpty(My.Settings.ReportsOutputFolder) Then ReportsOutputFolder = GetDefaultReportsOutputFolder()
        If String.IsNullOrEmpty(My.Settings.LastOpenSaveFolder) Then LastOpenSaveFolder = GetDefaultOpenSaveFolder()
    End Sub

    ' Initialize various color provider values.
    Private Sub InitializeColorProvider()
        m_ColorProvider.ColorCellBackground = My.Settings.ColorGridCellBackground
        m_ColorProvider.ColorGridBackground = My.Settings.ColorGridBackground
        m_ColorProvider.ColorHeaderCellBackground = My.Settings.ColorHeaderCellsBackground
        m_ColorProvider.ColorIndicatorDoesNotApply = My.Settings.ColorIndicatorDoesNotApply
        m_ColorProvider.ColorNoDataAvailable = My.Settings.ColorNoDataAvailable
        m_ColorProvider.ColorPredictionNotPossible = My.Settings.ColorPredictionNotPossible
        m_ColorProvider.ColorThresholdBad = My.Settings.ColorThresholdBad
        m_ColorProvider.ColorThresholdGood = My.Settings.ColorThresholdGood
        m_ColorProvider.ColorThresholdWorrisome = My.Settings.ColorThresholdWorrisome
    End Sub

    ' Location from which to save settings from color provider on shutdown.
    Private Sub GetSettingsFromColorProvider()
        My.Settings.ColorGridCellBackground = m_ColorProvider.ColorCellBackground
        My.Settings.ColorGridBackground = m_ColorProvider.ColorGridBackground
        My.Settings.ColorHeaderCellsBackground = m_ColorProvider.ColorHeaderCellBackground
        My.Settings.ColorIndicatorDoesNotApply = m_ColorProvider.ColorIndicatorDoesNotApply
        My.Settings.ColorNoDataAvailable = m_ColorProvider.ColorNoDataAvailable
        My.Settings.ColorPredictionNotPossible = m_ColorProvider.ColorPredictionNotPossible
        My.Settings.ColorThresholdBad = m_ColorProvider.ColorThresholdBad
        My.Settings.ColorThresholdGood = m_ColorProvider.ColorThresholdGood
        My.Settings.ColorThresholdWorrisome = m_ColorProvider.ColorThresholdWorrisome
    End Sub

    ' Shuts down the running reports thread (if any) and cleans up associated resources.
    Private Sub ShutdownReportsThread()
        ' Holding m_Lock stops the report callbacks from changing the PID or the flag between
        ' the check and the kill.
        SyncLock m_Lock
            If m_bReportsRunning Then
                Try
                    ' GetProcessById throws ArgumentException when no process has that PID,
                    ' for example if Excel has already exited, and that case is ignored.
                    Dim oProc As Process = Process.GetProcessById(m_nExcelInstancePID)
                    oProc.Kill()
                Catch ex As Exception
                    ' Do nothing
                Finally
                    ' Cleared in Finally, so the flag is false after shutdown whether or not
                    ' the kill succeeded.
                    m_bReportsRunning = False
                End Try
            End If
        End SyncLock
    End Sub

    ' Tests for the presence of .NET automation libraries for EFT.
    ' If not present, Application will gracefully inform user of
    ' the problem instead of just crashing and burning.
    Private Sub TestForAutomationLibsInAnotherFunction()
        ' The Excel-typed code sits in its own method. A missing interop assembly then fails
        ' when this method is compiled at its call, which lands inside the Try in
        ' TestForAutomationLibs. m_bExcelInstalled stays False on any failure.
        m_bExcelInstalled = False
        Dim oXL As XLApplication = Nothing
        Try
            oXL = New XLApplication
            oXL.StartExcelInstance()
            ' An instance is started only to prove Excel can be created. The Finally always
            ' closes it, whether the check succeeded or not.
            m_bExcelInstalled = (Not (oXL.GetExcelInstance() Is Nothing))
        Finally
            If (Not (oXL Is Nothing)) Then
                oXL.CloseExcelInstance()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A missing file or an unregistered COM class only warns and continues with ExcelInstalled
    ''' False. Any other error is shown and rethrown, which ends Initialize before the report
    ''' cleanup.
    ''' </summary>
    Private Sub TestForAutomationLibs()
        Dim sXLFailedError As String = My.Resources.S_UI_APPNAME_SHORT & " failed to start Microsoft Excel 2003 (or higher) - a requirement for the full functionality of the application.  Please ensure that Excel 2003 (or higher) is installed on the system.  While this message appears, generating reports will not be possible."
        Try
            TestForAutomationLibsInAnotherFunction()
        Catch ex As System.IO.FileNotFoundException
            MessageBox.Show(sXLFailedError & vbCrLf & vbCrLf & "Error: FileNotFoundException in TestForAutomationLibs()", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Runtime.InteropServices.COMException
            If ex.ErrorCode = &H80040154 Then 'A class not registered can be THE sign that Office is not installed!
                MessageBox.Show(sXLFailedError & vbCrLf & vbCrLf & "Error: COMException in TestForAutomationLibs()", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("COMException in TestForAutomationLibs(), ErrorCode = " & ex.ErrorCode.ToString & ", Message = " & ex.Message)
                Throw ex
            End If
        Catch ex As Runtime.InteropServices.ExternalException
            MessageBox.Show("ExternalException in TestForAutomationLibs(), ErrorCode = " & ex.ErrorCode.ToString & ", Message = " & ex.Message)
            Throw ex
        Catch ex As Exception
            MessageBox.Show("Error in TestForAutomationLibs(), error = " & ex.Message)
            Throw ex
        End Try
    End Sub

    ' Determines the range of data for a run.
    Private Sub GetColorDataMinMaxYearsForRun(ByVal nRunID As Integer, ByRef nYearMin As Integer, ByRef nYearMax As Integer)
        Dim sRunFilter As String = String.Format("RunID={0}", nRunID)
        GetColorDataMinMaxYearsForFilter(nYearMin, nYearMax, sRunFilter)
    End Sub

    ''' <summary>
    ''' Returns 0 for both years when no AnnualRawData row matches the filter. A filter of
    ''' Nothing covers the whole table.
    ''' </summary>
    Private Sub GetColorDataMinMaxYearsForFilter(ByRef nYearMin As Integer, ByRef nYearMax As Integer, ByVal filter As String)
        nYearMin = 0
        nYearMax = 0

        Dim oYearMin As Object = m_dtAnnualRawData.Compute("MIN(Year)", filter)
        Dim oYearMax As Object = m_dtAnnualRawData.Compute("MAX(Year)", filter)

        ' Compute returns DBNull when no row matches, and the 0 set above is then kept.
        If oYearMin IsNot DBNull.Value Then nYearMin = CInt(oYearMin)
        If oYearMax IsNot DBNull.Value Then nYearMax = CInt(oYearMax)
    End Sub

    ' Get application data folder for Windows XP as outlined here:
    ' http://www.firstobject.com/getfolderpath-special-folders.htm
    Private Function GetLocalApplicationDataFolder() As String
        Dim sDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        sDir = Path.Combine(sDir, My.Resources.S_UI_APPNAME_SHORT)

        If Not (Directory.Exists(sDir)) Then Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ' Returns the folder in which report templates are stored.
    Private Function GetReportsTemplateFolder() As String
        Dim sDir As String = GetLocalApplicationDataFolder()
        sDir = Path.Combine(sDir, "XLTemplates")

        If Not (Directory.Exists(sDir)) Then Directory.CreateDirectory(sDir)
        Return sDir
    End Function


    Private Function GetBasemapCacheFolder() As String
        Dim sDir As String = GetLocalApplicationDataFolder()
        sDir = Path.Combine(sDir, "BasemapCache")

        If Not (Directory.Exists(sDir)) Then Directory.CreateDirectory(sDir)
        Return sDir
    End Function


    Private Function GetShapefileFolder() As String
        Dim sDir As String = GetLocalApplicationDataFolder()
        sDir = Path.Combine(sDir, "Shapefiles")

        If Not (Directory.Exists(sDir)) Then Directory.CreateDirectory(sDir)
        Return sDir
    End Function


    ' Returns the folder in which meander visualization images are stored.
    Private Function GetMeanderVisualizationImagesFolder() As String
        Dim sDir As String = GetLocalApplicationDataFolder()
        sDir = Path.Combine(sDir, "MeanderImages")

        If Not (Directory.Exists(sDir)) Then Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    Private Function GetDefaultReportsOutputFolder() As String
        Dim sDir As String = GetLocalApplicationDataFolder()
        sDir = Path.Combine(sDir, "FinishedReports")

        If Not (Directory.Exists(sDir)) Then Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    Private Function GetDefaultOpenSaveFolder() As String
        ' Neither created nor checked here. It is the user's Documents folder.
        Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End Function

    ''' <summary>
    ''' An empty string or Nothing falls back to the default folder, since VB compares Nothing
    ''' as equal to "".
    ''' </summary>
    Private Sub SetNewReportsOutputFolder(ByVal sNewDir As String)
        ' Set the new directory -- if no value, then get a default application data path.
        Dim sNewReportDir As String = sNewDir
        If sNewReportDir = "" Then sNewReportDir = GetDefaultReportsOutputFolder()
        ' CreateDirectory throws for an invalid or inaccessible path. The setting then keeps
        ' its old value.
        If Not (Directory.Exists(sNewReportDir)) Then Directory.CreateDirectory(sNewReportDir)
        My.Settings.ReportsOutputFolder = sNewReportDir
    End Sub

#End Region


End Class
