''' <summary>
''' This startup module is to be used for a windows gui application that
''' has a splash screen displayed during the startup intialization process.
''' </summary>
''' <remarks></remarks>
Module Startup

#Region "Class Variables"

    Private m_Splash As SplashScreen
    ''' <summary>
    ''' Startup makes 21 IncrementProgressBar calls when everything loads. The bar is full after 19,
    ''' and PerformStep holds it at the maximum after that.
    ''' </summary>
    Private Const NUM_PROGRESS_STEPS As Integer = 20

#End Region

#Region "Splash Screen Methods"

    ''' <summary>
    ''' Sets the Windows Visual Styles before the applicaiton starts.
    ''' </summary>
    Private Sub EnableVisualStyles()
        ' This must run before any form is created, which is why it comes before
        ' CreateSplashScreen.
        Application.EnableVisualStyles()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates a new splash screen and initializes and shows it.
    ''' </summary>
    Private Sub CreateSplashScreen()
        m_Splash = New SplashScreen
        m_Splash.Initialize(NUM_PROGRESS_STEPS)
        m_Splash.Show()
        ' Show is modeless and no message loop runs until Application.Run, so Refresh paints the
        ' splash now. Under Mono the window is shown by the pending messages, which DoEvents handles.
        m_Splash.Refresh()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Closes and disposes of the splash screen.
    ''' </summary>
    Private Sub DestroySplashScreen()
        ' Setting m_Splash to Nothing turns later calls here and in IncrementProgressBar into
        ' no-ops, so every failure path can destroy it without checking.
        If m_Splash IsNot Nothing Then
            m_Splash.Close()
            m_Splash.Dispose()
            m_Splash = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Increments the progress bar on the splash screen.
    ''' </summary>
    Private Sub IncrementProgressBar()
        If m_Splash IsNot Nothing Then
            m_Splash.IncrementProgressBar()
        End If

    End Sub

#End Region

#Region "Startup Methods"

    Private Function InitializeBasicState() As Boolean
        Try
            g_AppState = New AppState
            g_AppState.Initialize()

            IncrementProgressBar()

            Return True  'allow successful init
        Catch ex As Exception
            ' The splash is TopMost, so it is closed first to keep it from covering the error and
            ' message dialogs.
            DestroySplashScreen()
            ErrorHandling.UIHandleException(ex, _
              System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
              System.Reflection.MethodBase.GetCurrentMethod().Name, _
              False)
        End Try

        ShowMessageBox(My.Resources.S_APP_INIT_FAILED, MsgBoxStyle.OkOnly)
        Return False
    End Function


    ''' <summary>
    ''' Main ignores the return value and branches on g_AppState.ConnectedToDatabase, so a failed
    ''' connection skips loading data but still opens the main window.
    ''' </summary>
    Private Function ConnectToDatabase() As Boolean
        Try
            'connect to the db
            g_AppState.ConnectToDatabase()
            g_AppState.ConnectedToDatabase = True
            IncrementProgressBar()

            Return True   'allow successful init
        Catch ex As Exception
            DestroySplashScreen()
            ErrorHandling.UIHandleException(ex, _
              System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
              System.Reflection.MethodBase.GetCurrentMethod().Name, _
              False)
        End Try

        ' Set explicitly because the exception may come from g_AppState.ConnectToDatabase before
        ' the flag is set.
        g_AppState.ConnectedToDatabase = False
        ShowMessageBox(My.Resources.S_DBCONNECTION_FAILED, MsgBoxStyle.Critical)
        Return False
    End Function


    Private Function CreateRequiredDataSets() As Boolean
        'initial query data which gets used most all the time and is relatively small
        Try
            'get the lookup data needed by most forms in app
            g_AppState.QueryEcoRegionData()
            IncrementProgressBar()
            g_AppState.QueryDataInstances()
            IncrementProgressBar()
            g_AppState.QueryScenarioDetails()
            IncrementProgressBar()
            g_AppState.QueryIndicators() 'Names
            IncrementProgressBar()
            g_AppState.QueryIndicatorGroupInfo()
            IncrementProgressBar()
            g_AppState.QueryIndicatorGroupMembershipInfo()
            IncrementProgressBar()
            g_AppState.QueryIndicatorReports()
            IncrementProgressBar()
            g_AppState.QueryAllReports() 'Names
            IncrementProgressBar()
            g_AppState.QueryReviewOptions()
            IncrementProgressBar()
            g_AppState.QueryMeanderVisualizationScenarios()
            IncrementProgressBar()
            g_AppState.QueryAllDataFiles()
            IncrementProgressBar()
            g_AppState.QueryDataFileAssociations()
            IncrementProgressBar()
            g_AppState.QueryAllReviews()
            IncrementProgressBar()
            g_AppState.QueryDataReviewAssociations()
            IncrementProgressBar()
            g_AppState.QueryThresholdReviewAssociations()
            IncrementProgressBar()

            'This should be loaded all other dependant data is.  The dependant data
            'are based off both the Annual Raw Data and the run selections.
            g_AppState.QueryAnnualRawData()
            IncrementProgressBar()
            g_AppState.QueryRuns()
            IncrementProgressBar()

            g_AppState.QueryDateRanges()
            IncrementProgressBar()

            'Creates the base annual data table all the data is based on
            ' Now this has to be done all the time because runs affect data.  Without run selected, data also unavailable for selection dialogs.
            g_AppState.CreateBaseAnnualDataTable()
            IncrementProgressBar()

            Return True  'allow successful init
        Catch ex As Exception
            ' A failure part way through leaves the sets already queried in g_AppState.
            DestroySplashScreen()
            ErrorHandling.UIHandleException(ex, _
              System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
              System.Reflection.MethodBase.GetCurrentMethod().Name, _
              False)
        End Try

        ShowMessageBox(My.Resources.S_DBCONNECTION_FAILED, MsgBoxStyle.Critical)
        Return False
    End Function

    Private Function ValidateDatabaseAndEXECompatible() As String
        'compatibility in both sense of db version with app version and its back-end
        'project with this app (e.g. do SQL calls function or fail)

        Dim nVersionCompare As Integer
        ' The sign of nVersionCompare, read after the call, picks the message below.
        Dim bCompatible As Boolean = g_AppState.DataMaster.oSQL.IsCompatible(nVersionCompare)
        g_AppState.EXEDBCompatible = bCompatible

        If Not bCompatible Then
            Dim oCDT As DataMaster.CDT = g_AppState.DataMaster.oSQL
            'first ensure that the error message is set appropriately
            Dim s As String
            If nVersionCompare > 0 Then 'need to swap version numbers because database is more recent than this exe
                s = String.Format(My.Resources.S_DBVERSIONSCHEMA_OUTOFDATE, oCDT.VersionSchemaRequired, oCDT.VersionSchema)
            Else 'Schema in database is older than this exe, so this exe needs to be updated
                ' Versions are formatted as V, major, two-digit minor and four-digit build, so 2,
                ' 5 and 37 give "V2.05.0037".
                s = String.Format(My.Resources.S_DBVERSIONSCHEMA_UPDATEEXE, String.Format("V{0}.{1:00}.{2:0000}", oCDT.EXEVersionMajorRequired, oCDT.EXEVersionMinorRequired, oCDT.EXEVersionBuildRequired), String.Format("V{0}.{1:00}.{2:0000}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build))
            End If
            Return s
        End If
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for dialogs, the clipboard and drag and
    ''' drop.
    ''' </summary>
    <STAThread()> _
    Public Sub Main(ByVal args() As String)
        ' Enable Windows Visual Styles.
        EnableVisualStyles()

        ' Create and show the splash screen.
        CreateSplashScreen()

        'create the Application state
        If Not InitializeBasicState() Then
            ' InitializeBasicState has already closed the splash and told the user, so the app
            ' just ends.
            Exit Sub
        End If

        'Connect to database and set some app state related to this
        ConnectToDatabase()

        'if connection, then make sure the project is up to date and set PONDS database compatibility variables
        If g_AppState.ConnectedToDatabase Then
            Dim sCompatErrMsg As String = ValidateDatabaseAndEXECompatible()

            If sCompatErrMsg IsNot Nothing Then
                ' Closed before the modal dialog so the TopMost splash cannot hide it.
                DestroySplashScreen()
                Dim frm As New NewVersionForm()
                frm.ErrorMessage = sCompatErrMsg
                frm.ShowDialog()
                frm.Dispose()

                'once closed, start download of new version if requested
                If frm.DownloadNewVersion Then
                    ' Opens the download link with the default handler and ends the app. If the
                    ' user declines, no data sets load and the main window still opens.
                    System.Diagnostics.Process.Start(My.Resources.S_READER_DOWNLOAD_URL)
                    Exit Sub
                End If
            Else
                'create datasets that are db require AND project is up to date. (Version is equal or newer than what is in db) 
                CreateRequiredDataSets()
            End If

        End If

        'Make sure splash screen shows longer - only valid when version date is older than db version
        WaitForProgressBar()


        ' Close and dispose of the splash screen.  NOte need to pass call its parent form.  Was hiding others.
        DestroySplashScreen()

        'launch the main app GUI
        Try
            Dim frm As New MainWindowForm
            frm.Initialize()
            ' Application.Run returns when the main form closes. An exception from creating or
            ' initializing the form is reported here, and Main then returns, ending the app.
            Application.Run(frm)
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, _
                System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                System.Reflection.MethodBase.GetCurrentMethod().Name, _
                False)
        End Try

    End Sub

End Module
