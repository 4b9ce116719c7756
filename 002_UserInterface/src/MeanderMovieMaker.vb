''' <summary>
''' Plays a scenario's meander visualization as an image sequence for one chosen segment. Initialize
''' fills the scenario list and the speed choices, and picking a scenario reloads its segments; a
''' change of scenario or segment resets the player. The first Start loads every data row for the
''' selection, caches each image in the output folder, and turns it into either the reference bitmap
''' or a MovieFrame in m_ArrMovieFrames. MainTimer then steps m_nCurMovieFrame around that list
''' while playing and not paused, and Rewind and Fast Forward step it by hand only while paused.
''' Cached image files are deleted when the form loads and when it closes.
''' </summary>
Public Class MeanderMovieMaker

    ''' <summary>
    ''' Holds the rows returned for the current scenario and segment, and is replaced on each load.
    ''' </summary>
    Private m_dsMovieData As DataSet = Nothing
    Private m_bmpReferenceImage As Bitmap = Nothing
    ''' <summary>
    ''' Index into m_ArrMovieFrames of the frame shown. It is set to the last frame after loading,
    ''' so the first tick wraps to frame 0.
    ''' </summary>
    Private m_nCurMovieFrame As Integer = 0
    Private m_ArrMovieFrames As New ArrayList
    ''' <summary>
    ''' Stays True through Stop and Start, so restarting reuses the frames. Only ResetPlayerState
    ''' clears it, which forces the next Start to reload.
    ''' </summary>
    Private m_bMovieLoaded As Boolean = False
    Private m_bMoviePlaying As Boolean = False
    Private m_bMoviePaused As Boolean = False
    ''' <summary>
    ''' Starts at -1 so that the first real selection, at index 0 or more, is never mistaken for the
    ''' current one.
    ''' </summary>
    Private m_nOldScenIndex As Integer = -1
    Private m_nOldSegmentIndex As Integer = -1

#Region "Form Handlers"
    Private Sub MeanderMovieMaker_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The bitmaps are disposed before the folder is emptied. A Bitmap built from a file keeps
        ' that file open, which would make its deletion fail.
        ResetPlayerState()
        DeleteMovieFiles()
    End Sub

    Private Sub MeanderMovieMaker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ResetYearsLabel()
        ResetLoadingPanel()
        ' Empties the image cache at startup, so PrepareMovieImage only reuses files downloaded
        ' during this session.
        DeleteMovieFiles()
    End Sub

    Private Sub btnRewind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRewind.Click
        DoRewind()
    End Sub

    Private Sub btnFastForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFastForward.Click
        DoFastForward()
    End Sub

    Private Sub btnPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPause.Click
        TogglePauseMovie()
    End Sub

    Private Sub btnStopGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopGo.Click
        DoStopGo()
    End Sub

    Private Sub cmbSpeed_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSpeed.SelectedIndexChanged
        UpdateTimerInterval()
    End Sub

    Private Sub cmbSegments_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSegments.SelectedIndexChanged
        ChangeSegmentIndex()
    End Sub

    Private Sub cmbScenarios_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbScenarios.SelectedIndexChanged
        ChangeScenarioIndex()
    End Sub

    Private Sub MainTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainTimer.Tick
        DoTimerTick()
    End Sub
#End Region '  Form Handlers

#Region "Private Utility Functions"
    Private Sub DoStopGo()
        Dim bContinue As Boolean = True
        Try
            StartStopMovie()
        Catch ex As Exception
            ' A failure while loading or starting is reported here, and the form is then closed.
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
            bContinue = False
        End Try
        If Not bContinue Then
            Close()
            Exit Sub
        End If
    End Sub

    Private Sub DoTimerTick()
        If Not NeedToUpdateFrame() Then Exit Sub
        IncrementFrame()
        UpdateCurrentFrame()
    End Sub

    Private Sub ChangeScenarioIndex()
        ' Selecting the same index again does nothing, so a loaded movie is not discarded.
        If cmbScenarios.SelectedIndex = m_nOldScenIndex Then Exit Sub
        StopMovie()
        ResetPlayer()
        ' Reloading the segments also selects the first one, if any, ready for the next Start.
        LoadSegmentData()
        m_nOldScenIndex = cmbScenarios.SelectedIndex
    End Sub

    Private Sub ChangeSegmentIndex()
        ' Any change of segment stops playback and discards the loaded frames; the new movie is
        ' loaded only on the next Start.
        If cmbSegments.SelectedIndex = m_nOldSegmentIndex Then Exit Sub
        StopMovie()
        ResetPlayer()
        m_nOldSegmentIndex = cmbSegments.SelectedIndex
    End Sub

    Private Sub DoRewind()
        DecrementFrame()
        UpdateCurrentFrame()
    End Sub

    Private Sub DoFastForward()
        IncrementFrame()
        UpdateCurrentFrame()
    End Sub

    Private Sub DeleteMovieFiles()
        ' Removes every file in the visualization output folder, whatever created it.
        Dim dInfo As New System.IO.DirectoryInfo(g_AppState.MeanderVisualizationImagesOutputFolder)
        Dim fInfos() As System.IO.FileInfo = dInfo.GetFiles("*.*")
        Dim fInfo As System.IO.FileInfo
        For Each fInfo In fInfos
            fInfo.Delete()
        Next
    End Sub

    Private Function LoadScenarioData() As Boolean
        Dim ds As DataSet = Nothing
        Dim bContinue As Boolean = True
        Try
            ' The empty last argument passes no parameters. Elsewhere, parameters are written as
            ' name^value pairs joined by |.
            ds = g_AppState.DataMaster.oSQL.CreateDataSet(CommandType.StoredProcedure, "spUIGetMVScens", "MVScens", "")
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
            bContinue = False
        End Try
        If Not bContinue Then Return False
        ' With no scenarios, a message is shown and False is returned, so Initialize stops before
        ' the speeds are loaded.
        If ds.Tables(0).Rows.Count = 0 Then
            UIUtils.ShowMessageBox(My.Resources.S_NO_SCENS_WITH_MIMAGES, MsgBoxStyle.OkOnly)
            Return False
        End If
        Dim dr As DataRow
        For Each dr In ds.Tables(0).Rows
            cmbScenarios.Items.Add(New MMComboItem(CType(dr("MeanderMigrationID"), Integer), CType(dr("Title"), String)))
        Next
        Return True
    End Function

    Private Function LoadSegmentData() As Boolean
        cmbSegments.Items.Clear()
        'Get the selected scenario
        Dim scenComboItem As MMComboItem = CType(Me.cmbScenarios.Items.Item(cmbScenarios.SelectedIndex), MMComboItem)
        Dim bContinue As Boolean = True
        Dim ds As DataSet = Nothing
        Try
            ' Segments are the locations of the selected scenario's data instance, looked up by
            ' its ID.
            ds = g_AppState.DataMaster.oSQL.CreateDataSet(CommandType.StoredProcedure, "spUIGetMSLocations", "MSLocations", "@InDataInstanceID^" & scenComboItem.m_nID.ToString)
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
            bContinue = False
        End Try
        If Not bContinue Then Return False
        Dim dr As DataRow
        For Each dr In ds.Tables(0).Rows
            cmbSegments.Items.Add(New MMComboItem(CType(dr("LocationID"), Integer), CType(dr("Name"), String)))
        Next
        If cmbSegments.Items.Count > 0 Then
            ' Setting the index fires cmbSegments_SelectedIndexChanged. With no rows, the list
            ' stays empty and nothing is selected.
            cmbSegments.SelectedIndex = 0
        End If
    End Function

    Private Sub LoadMovieSpeeds()
        cmbSpeed.Items.Add(New MMComboItem(250, "250 ms"))
        cmbSpeed.Items.Add(New MMComboItem(500, "500 ms"))
        cmbSpeed.Items.Add(New MMComboItem(1000, "1 Sec."))
        cmbSpeed.Items.Add(New MMComboItem(2000, "2 Sec."))
        cmbSpeed.Items.Add(New MMComboItem(5000, "5 Sec."))
        ' Index 1 selects 500 ms, and the resulting SelectedIndexChanged sets MainTimer.Interval
        ' through UpdateTimerInterval.
        cmbSpeed.SelectedIndex = 1
    End Sub

    Private Function GetMovieImageName(ByVal dr As DataRow) As String
        Dim dDate As DateTime = CType(dr("Date"), DateTime)
        Dim strDate As String = "-" & dDate.Day.ToString & "-" & dDate.Month.ToString & "-" & dDate.Year.ToString
        Dim strDefName, strImgName As String
        If CType(dr("IsReferenceImage"), Boolean) Then
            strDefName = "MVRefImage-"
        Else
            strDefName = "MVImage-"
        End If
        ' Day and month are not zero padded. For example, data instance 7, location 3, day 5 and
        ' month 3 give "MVImage-7-3-5-3-" followed by the year and ".jpg"; reference rows use the
        ' "MVRefImage-" prefix instead.
        strImgName = strDefName & dr("DataInstanceID").ToString & "-" & dr("LocationID").ToString & strDate & ".jpg"
        Return strImgName
    End Function

    Private Function GetMovieDownloadCmd(ByVal dr As DataRow) As SqlClient.SqlCommand
        Dim cmd As New SqlClient.SqlCommand
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = g_AppState.DataMaster.oSQL.DBServer
        cmd.CommandText = "spUIQueryForMovieImage"
        cmd.Parameters.Add(New SqlClient.SqlParameter("@InDataInstanceID", CType(dr("DataInstanceID"), Integer)))
        cmd.Parameters.Add(New SqlClient.SqlParameter("@InLocationID", CType(dr("LocationID"), Integer)))
        ' The three parameters are the same fields that GetMovieImageName uses, so each file name
        ' corresponds to one query.
        cmd.Parameters.Add(New SqlClient.SqlParameter("@InDate", CType(dr("Date"), Date)))
        Return cmd
    End Function

    Private Sub PrepareMovieImage(ByVal dr As DataRow)
        Dim bNoImageData As Boolean
        Dim bmpImg As Bitmap
        Dim datFrameDate As DateTime

        'Build the name of the movie file
        Dim strImageName As String = GetMovieImageName(dr)
        Dim strOutputFolder As String
        'Set the name of output folders
        strOutputFolder = g_AppState.MeanderVisualizationImagesOutputFolder

        Dim strOutputFileName As String = System.IO.Path.Combine(strOutputFolder, strImageName)

        ' An existing file with the same name is reused instead of downloaded again. The cache
        ' lasts until the next DeleteMovieFiles.
        If Not System.IO.File.Exists(strOutputFileName) Then
            'Download the bytes from Binary Image to hard drive in image format
            Dim cmd As SqlClient.SqlCommand = GetMovieDownloadCmd(dr)
            Try
                DownloadVarbinaryFromSQLDB(strOutputFileName, cmd)
            Finally
                cmd.Dispose()
            End Try
            System.Threading.Thread.Sleep(100)
        Else
            System.Threading.Thread.Sleep(200)
        End If

        'Get the movie frame date to display status to the user
        datFrameDate = CType(dr("Date"), DateTime)
        Dim fInfo As New System.IO.FileInfo(strOutputFileName)
        ' A zero-length file stands for a row with no image data and is shown as the
        ' noimageavailable resource.
        bNoImageData = (0 = fInfo.Length)
        If bNoImageData Then
            bmpImg = My.Resources.noimageavailable
        Else
            'Create image object
            bmpImg = New Bitmap(strOutputFileName)
        End If
        ' Reference rows only replace m_bmpReferenceImage. Every other row appends a frame, so the
        ' frame order follows the row order of the query.
        If CType(dr("IsReferenceImage"), Boolean) Then
            m_bmpReferenceImage = bmpImg
        Else
            m_ArrMovieFrames.Add(New MovieFrame(bmpImg, datFrameDate.Year, CType(dr("AlternateWaterYr"), Integer)))
        End If
    End Sub

    Private Sub EnableTools(ByVal bEnable As Boolean)
        BottomToolStrip.Enabled = bEnable
        cmbScenarios.Enabled = bEnable
        cmbSegments.Enabled = bEnable
    End Sub

    Private Sub LoadMovie()
        'Get the selected scenario
        Dim scenComboItem As MMComboItem = CType(Me.cmbScenarios.Items.Item(cmbScenarios.SelectedIndex), MMComboItem)
        'Get the selected segment
        Dim segComboItem As MMComboItem = CType(Me.cmbSegments.Items.Item(cmbSegments.SelectedIndex), MMComboItem)
        'Load the Meander data into the dataset
        m_dsMovieData = g_AppState.DataMaster.oSQL.CreateDataSet(CommandType.StoredProcedure, "spUIGetMeanderVisualizationData", "MVData", "@InDataInstanceID^" & scenComboItem.m_nID.ToString & "|@InLocationID^" & segComboItem.m_nID.ToString)

        ' Frees any earlier frames and clears the loaded flag before the new rows are read.
        ' m_bMovieLoaded is set again only after all rows are prepared.
        ResetPlayerState()

        LoadingPanel.BringToFront()
        btnLoading.Text = "Loading Visualization..."
        LoadingProgBar.Value = 0
        ' Math.Max keeps the maximum at 0 when no rows come back.
        LoadingProgBar.Maximum = Math.Max(0, m_dsMovieData.Tables(0).Rows.Count - 1)
        Application.DoEvents()
        ' Application.DoEvents below lets clicks run during loading, so the tools stay disabled
        ' until loading ends.
        EnableTools(False)
        Dim dr As DataRow
        For Each dr In m_dsMovieData.Tables(0).Rows
            PrepareMovieImage(dr)
            LoadingProgBar.PerformStep()
            Application.DoEvents()
        Next

        btnLoading.Text = "Visualization Ready"
        Application.DoEvents()
        ' The four half-second pauses keep "Visualization Ready" on screen for about two seconds
        ' while repaints still run.
        System.Threading.Thread.Sleep(500)
        Application.DoEvents()
        System.Threading.Thread.Sleep(500)
        Application.DoEvents()
        System.Threading.Thread.Sleep(500)
        Application.DoEvents()
        System.Threading.Thread.Sleep(500)
        Application.DoEvents()
        EnableTools(True)
        RefImgPicBox.Image = m_bmpReferenceImage
        ' With 5 frames this sets index 4, so the first tick wraps to 0 and playback starts at the
        ' first frame. With no frames it is -1, and no frame is ever drawn.
        m_nCurMovieFrame = m_ArrMovieFrames.Count - 1
        m_bMovieLoaded = True
    End Sub

    Private Sub UpdateTimerInterval()
        'Get the selected interval
        Dim cmbItem As MMComboItem = CType(Me.cmbSpeed.Items.Item(cmbSpeed.SelectedIndex), MMComboItem)
        'Set the new interval
        MainTimer.Interval = cmbItem.m_nID
    End Sub

    Private Sub StartMovie()
        btnStopGo.Text = "Stop"
        ImagesPanel.BringToFront()
        btnStopGo.Image = My.Resources.mmimg4
        btnPause.Enabled = True
        ' Only this flag lets MainTimer ticks advance frames; the timer's own Enabled state is not
        ' changed here.
        m_bMoviePlaying = True
    End Sub

    Private Sub ResetLoadingPanel()
        btnLoading.Text = "Use the buttons below to control the visualization"
        LoadingPanel.BringToFront()
    End Sub

    Private Sub ResetYearsLabel()
        txtYears.Text = ""
    End Sub

    Private Sub StopMovie()
        btnStopGo.Text = "Start"
        m_bMoviePlaying = False
        m_bMoviePaused = False
        btnPause.Text = "Pause"
        btnPause.Image = My.Resources.mmimg2
        btnPause.Enabled = False
        btnFastForward.Enabled = False
        btnRewind.Enabled = False
        ResetLoadingPanel()
        ResetYearsLabel()
        btnStopGo.Image = My.Resources.mmimg5
        ' The movie stays loaded. After Stop the first frame is shown, and the first tick after
        ' the next Start moves to frame 1.
        m_nCurMovieFrame = 0
        UpdateCurrentFrame()
    End Sub

    Private Sub TogglePauseMovie()
        ' Rewind and Fast Forward are enabled only while paused, so manual stepping never competes
        ' with the timer.
        m_bMoviePaused = Not m_bMoviePaused
        If m_bMoviePaused Then
            btnPause.Text = "Resume"
            btnPause.Image = My.Resources.mmimg6
            btnRewind.Enabled = True
            btnFastForward.Enabled = True
        Else
            btnPause.Text = "Pause"
            btnPause.Image = My.Resources.mmimg2
            btnRewind.Enabled = False
            btnFastForward.Enabled = False
        End If
    End Sub

    Private Sub ResetPlayerState()
        RefImgPicBox.Image = Nothing
        RegImgPicBox.Image = Nothing
        Dim frame As MovieFrame
        ' Frames are disposed before the list is cleared, so their resources are released rather
        ' than just dropped.
        For Each frame In m_ArrMovieFrames
            frame.Dispose()
        Next
        If Not m_bmpReferenceImage Is Nothing Then
            m_bmpReferenceImage.Dispose()
            m_bmpReferenceImage = Nothing
        End If
        m_bMovieLoaded = False
        m_bMoviePlaying = False
        m_bMoviePaused = False
        m_ArrMovieFrames.Clear()
        m_nCurMovieFrame = 0
        LoadingProgBar.Value = 0
        btnPause.Image = My.Resources.mmimg2
        btnRewind.Enabled = False
        btnFastForward.Enabled = False
        btnPause.Enabled = False
    End Sub

    Private Sub ResetPlayer()
        ResetPlayerState()
        ResetLoadingPanel()
        LoadingPanel.BringToFront()
    End Sub

    Private Sub StartStopMovie()
        ' The first Start loads the movie. Loading leaves m_bMoviePlaying False, so the same click
        ' then starts playback.
        If Not m_bMovieLoaded Then
            LoadMovie()
        End If
        If m_bMoviePlaying Then
            StopMovie()
        Else
            StartMovie()
        End If
    End Sub

    Private Function NeedToUpdateFrame() As Boolean
        ' Ticks do nothing when there are no frames, when stopped, or while paused.
        If m_ArrMovieFrames.Count = 0 Then Return False
        If m_bMoviePlaying = False Then Return False
        If m_bMoviePaused = True Then Return False
        Return True
    End Function

    Private Sub UpdateCurrentFrame()
        If m_ArrMovieFrames.Count <= 0 Then Exit Sub
        ' Relies on m_nCurMovieFrame being in range, which IncrementFrame and DecrementFrame keep
        ' by wrapping. A frame with year Y and alternate water year A is labelled "Y (A)".
        Dim frame As MovieFrame = CType(m_ArrMovieFrames.Item(m_nCurMovieFrame), MovieFrame)
        RegImgPicBox.Image = frame.m_bmpImg
        txtYears.Text = frame.m_nYear.ToString & " (" & frame.m_nAWYear.ToString & ")"
    End Sub

    Private Sub IncrementFrame()
        ' Wraps forward: with 5 frames, index 4 goes back to 0.
        If m_nCurMovieFrame = (m_ArrMovieFrames.Count - 1) Then
            m_nCurMovieFrame = 0
        Else
            m_nCurMovieFrame += 1
        End If
    End Sub

    Private Sub DecrementFrame()
        If m_nCurMovieFrame = 0 Then
            ' Wraps backward: at index 0 with 5 frames, the index moves to 4.
            m_nCurMovieFrame = m_ArrMovieFrames.Count - 1
        Else
            m_nCurMovieFrame -= 1
        End If
    End Sub

    Private Sub SelectScenario(ByVal nMMID As Integer)
        If cmbScenarios.Items.Count = 0 Then Exit Sub
        ' -1 selects the first scenario. An ID that is not in the list leaves the selection
        ' unchanged.
        If nMMID = -1 Then
            cmbScenarios.SelectedIndex = 0
            Exit Sub
        End If
        Dim i As Integer
        For i = 0 To cmbScenarios.Items.Count - 1
            Dim cmbItem As MMComboItem = CType(Me.cmbScenarios.Items.Item(i), MMComboItem)
            If cmbItem.m_nID = nMMID Then
                cmbScenarios.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub
#End Region '  Private Utility Functions

#Region "Public Interface Functions"
    Public Function Initialize() As Boolean
        ' Returns False when no scenarios could be loaded, and the speeds are then never added.
        If Not LoadScenarioData() Then Return False
        LoadMovieSpeeds()
        Return True
    End Function

    Public Sub ChangeMMScenario(ByVal nMMID As Integer)
        ' Activate brings the form forward before the selection changes. The change may then
        ' reload segments through cmbScenarios_SelectedIndexChanged.
        Activate()
        SelectScenario(nMMID)
    End Sub
#End Region '  Public Interface Functions

End Class
