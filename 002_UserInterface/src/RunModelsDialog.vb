' A dialog lists the non-archived model runs, lets the user choose a run, its start and end water
' years and which PMs and data to include, and then starts a model run through RunController.
' Initialize must be called before the form is shown: it fills cmbScenarios with one RunInfo per
' run. On Load, the last run used is selected, and the selection handler copies that RunInfo's
' description and years into the controls. Year edits are written back onto the selected RunInfo,
' and DoModelRun reads them from there. The PM and data choices are kept in My.Settings as
' comma-separated integers, so they carry over to the next session.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports DataMaster
Imports RunController
Imports RunController.RunController
Public Class RunModelsDialog
    ''' <summary>
    ''' True while OnScensSelectionChanged loads a run's years into the up-down controls, so the
    ''' ValueChanged handlers do not write those values back onto the RunInfo.
    ''' </summary>
    Dim m_bInitializing As Boolean = False
    Public Property IncludedPMs As List(Of Integer) = New List(Of Integer)
    Public Property IncludedData As List(Of RunController.RunController.enumData) = New List(Of RunController.RunController.enumData)


#Region " EVENT METHODS "
    ''' <summary>
    ''' Remembers the selected run's ID in app state, so the next time the dialog opens SelectRun
    ''' can choose the same run.
    ''' </summary>
    Private Sub OnRunModelsFormClosing()
        If cmbScenarios.SelectedIndex < 0 Then Exit Sub
        Dim ri As RunInfo = cmbScenarios.Items(cmbScenarios.SelectedIndex)
        g_AppState.LastRunInRunModelsDlg = ri.m_nRunID
    End Sub
    Private Sub OnRunModelsLoad()
        ' Everything is going to be interdependent on the choice of what is in the start date control
        SelectRun(g_AppState.LastRunInRunModelsDlg)

        ' In read-only mode no run can be started and the PM/data settings cannot be changed.
        btnRun.Enabled = Not g_AppState.ReadOnlyMode
        btnSettings.Visible = Not g_AppState.ReadOnlyMode

        ' LoadSettings appends to IncludedPMs and IncludedData, so it relies on being called only
        ' once per dialog instance.
        LoadSettings()
    End Sub
    Private Sub OnScensSelectionChanged()
        ' Setting udStartDate and udEndDate below raises their ValueChanged events, which this
        ' flag silences.
        m_bInitializing = True

        Dim ri As RunInfo = cmbScenarios.Items(cmbScenarios.SelectedIndex)

        UpdateYearChooserRanges(ri)

        ' Run Description
        txtDescription.Text = ri.m_sDescription

        ' Dates
        udStartDate.Value = ri.m_nSelectedStartYear
        udEndDate.Value = ri.m_nSelectedEndYear

        m_bInitializing = False
    End Sub
    ''' <summary>
    ''' Records the chosen end year on the selected RunInfo; DoModelRun later builds the run's end
    ''' date from it.
    ''' </summary>
    Private Sub OnEndDateChanged()
        If Not m_bInitializing AndAlso cmbScenarios.SelectedIndex >= 0 Then
            Dim ri As RunInfo = cmbScenarios.Items(cmbScenarios.SelectedIndex)
            ri.m_nSelectedEndYear = udEndDate.Value
        End If
    End Sub
    Private Sub OnStartDateChanged()
        If Not m_bInitializing AndAlso cmbScenarios.SelectedIndex >= 0 Then
            Dim ri As RunInfo = cmbScenarios.Items(cmbScenarios.SelectedIndex)
            ri.m_nSelectedStartYear = udStartDate.Value
        End If
    End Sub
    Private Sub OnRunButtonClicked()
        ' there's an assumption here that the selection for start date and end date controls is 
        ' correctly set. Would be nice to verify this, and notify the user if there is a problem
        ' this would be an exception

        DoModelRun()

        Me.Close()
    End Sub
    Private Sub OnDetailsButtonClicked()
    End Sub

    Private Sub OnCancelButtonClicked()
        Me.Close()
    End Sub

    Private Sub OnSettingsButtonClicked()
        ' The tree view is seeded with the current PM list. Both lists are replaced only when it
        ' closes with OK.
        If cmbScenarios.SelectedIndex < 0 Then Exit Sub

        Dim ri As RunInfo = cmbScenarios.Items(cmbScenarios.SelectedIndex)
        Dim treeView = New ModelSettingsTreeView(ri, Me.IncludedPMs)
        Dim result As DialogResult = treeView.ShowDialog

        If result = DialogResult.OK Then
            Me.IncludedPMs = treeView.IncludedPMs
            Me.IncludedData = treeView.IncludedData
            ' Serializes the list as comma-separated IDs, e.g. {3, 7, 12} becomes "3,7,12".
            ' LoadSettings parses this format back.
            Dim newSettings As String = ""
            For Each n As Integer In Me.IncludedPMs
                If newSettings.Length > 0 Then newSettings &= ","
                newSettings &= n
            Next
            My.Settings.IncludedPMs = newSettings

            Dim newDataSettings As String = ""
            For Each n As RunController.RunController.enumData In Me.IncludedData
                If newDataSettings.Length > 0 Then newDataSettings &= ","
                ' Stored as the enum's integer value, so LoadSettings can convert each entry
                ' straight back to enumData.
                newDataSettings &= CType(n, Integer)
            Next
            My.Settings.IncludedData = newDataSettings
            My.Settings.Save()

        End If
        treeView.Dispose()

    End Sub

#End Region

    ''' <summary>
    ''' Picks the combo entry whose RunInfo has the given run ID. When the ID is -1 or not found, it
    ''' falls back to the first entry. Setting SelectedIndex raises OnScensSelectionChanged, which
    ''' loads that run into the controls.
    ''' </summary>
    Private Sub SelectRun(ByVal nRunID As Integer)

        If cmbScenarios.Items.Count = 0 Then Exit Sub
        If nRunID = -1 Then
            cmbScenarios.SelectedIndex = 0
            Exit Sub
        End If

        For i As Integer = 0 To cmbScenarios.Items.Count - 1
            Dim ri As RunInfo = cmbScenarios.Items(i)
            If ri.m_nRunID = nRunID Then
                cmbScenarios.SelectedIndex = i
                Exit Sub
            End If
        Next
        cmbScenarios.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Returns Nothing if the query throws. Initialize treats Nothing as a failure.
    ''' </summary>
    Private Function GetRuns() As DataSet
        Dim ds As DataSet = Nothing
        Try
            ds = g_AppState.DataMaster.oSQL.CreateDataSet(CommandType.StoredProcedure, "spUINonArchivedRuns", "AllRuns", "")
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return ds
    End Function
    Private Sub UpdateYearChooserRanges(ByVal ri As RunInfo)
        ' There's nothing to do here for this dialog
    End Sub
    ''' <summary>
    ''' True only when the procedure returns at least one row for the run. On an exception the error
    ''' is reported and False is returned.
    ''' </summary>
    Private Function FSOutDataExists(ByVal nRunID As Integer) As Boolean
        Dim bRetVal As Boolean = False
        Try
            Dim ds As DataSet = Nothing
            ds = g_AppState.DataMaster.oSQL.CreateDataSet(CommandType.StoredProcedure, "spUIGetFirstFSOutDataRecord", "FSOutData", "@InRunID^" & nRunID.ToString)
            If ds.Tables(0).Rows.Count > 0 Then bRetVal = True
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
        Return bRetVal
    End Function
    Private Sub UpdateRunDatesInDB(ByVal nRunID As Integer, ByVal dtStart As Date, ByVal dtEnd As Date)
        Try
            Dim sStartDate As String = "@InDateStart^" & dtStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)
            Dim sEndDate As String = "@InDateEnd^" & dtEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)
            Dim sCommand As String = "@InRunID^" & nRunID.ToString & "|" & sStartDate & "|" & sEndDate
            g_AppState.DataMaster.oSQL.DoInsertCommand(CommandType.StoredProcedure, "spUIUpdateRunDates", sCommand)
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, True)
        End Try
    End Sub
    Private Sub DoModelRun()


        ' Update the run dates, prior to doing the run
        Dim dtStartDate As Date
        Dim dtEndDate As Date

        ' This notice is shown before any of the checks below, so it appears even when the run is
        ' then refused.
        Dim sWarning As String = "Note: When the model run finishes, you must restart the application to refresh the data."
        UIUtils.ShowMessageBox(sWarning, MsgBoxStyle.Information + MsgBoxStyle.OkOnly)

        If g_AppState.ReportsRunning Then
            UIUtils.ShowMessageBox(My.Resources.S_NOT_WHILE_REPORTS_RUNNING, MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        If cmbScenarios.SelectedIndex < 0 Then Exit Sub
        Dim ri As RunInfo = cmbScenarios.Items(cmbScenarios.SelectedIndex)

        ' Equal years are allowed and give a one-water-year run.
        If ri.m_nSelectedStartYear > ri.m_nSelectedEndYear Then
            UIUtils.ShowMessageBox(My.Resources.S_INVALID_MINMAX_RUNYEARS, MsgBoxStyle.OkOnly)
            Exit Sub
        End If

        ' Existing output for this run would be overwritten, so answering No stops the run before
        ' anything is written to the database.
        If FSOutDataExists(ri.m_nRunID) Then
            ' Warn the user that data will be overwritten and ask if they want to continue:
            Dim nRetVal As Microsoft.VisualBasic.MsgBoxResult = UIUtils.ShowMessageBox(My.Resources.S_RUN_DATA_EXISTS, MsgBoxStyle.YesNo)
            If nRetVal = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        ' Selected years are water years running October to September. For example, start 2005 and
        ' end 2010 give 1 Oct 2004 through 30 Sep 2010.
        dtStartDate = New Date(ri.m_nSelectedStartYear - 1, 10, 1)
        dtEndDate = New Date(ri.m_nSelectedEndYear, 9, 30)

        ' The database dates are updated before RunController is created, so the stored run
        ' carries the same range that is passed to it.
        UpdateRunDatesInDB(ri.m_nRunID, dtStartDate, dtEndDate)

        ' Make new run controller and start the run
        Dim rc As RunController.RunController
        rc = New RunController.RunController(ri.m_nRunID, ri.m_nScenarioID, dtStartDate, dtEndDate, Me.IncludedPMs, IncludedData)

        ' EFT complete will run the rest of the code, so all code after this point should be put there
        rc.RunEFT(g_AppState)

    End Sub

    ''' <summary>
    ''' Runs every listed run in turn with its stored years. It skips the reports-running,
    ''' year-order and existing-output checks that DoModelRun makes.
    ''' </summary>
    Private Sub DoModelRunAll()
        For i As Integer = 0 To cmbScenarios.Items.Count - 1
            Dim ri As RunInfo = cmbScenarios.Items(i)
            Dim dtStartDate As New Date(ri.m_nSelectedStartYear - 1, 10, 1)
            Dim dtEndDate As New Date(ri.m_nSelectedEndYear, 9, 30)
            UpdateRunDatesInDB(ri.m_nRunID, dtStartDate, dtEndDate)
            Dim rc As RunController.RunController = New RunController.RunController(ri.m_nRunID, ri.m_nScenarioID, dtStartDate, dtEndDate, Me.IncludedPMs, IncludedData)
            rc.RunEFTAll(g_AppState)
            ' Lets the form process pending messages between runs, so the UI keeps repainting
            ' during the loop.
            System.Windows.Forms.Application.DoEvents()
        Next
        MsgBox("Done!")
    End Sub

#Region " PUBLIC METHODS "
    ''' <summary>
    ''' Fills cmbScenarios and returns True on success. It returns False when the query fails,
    ''' returns no rows, or the fill throws; the caller decides whether to show the dialog.
    ''' </summary>
    Public Function Initialize() As Boolean

        Dim ds As DataSet = GetRuns()
        Dim dt As DataTable

        If ds Is Nothing Then Return False
        dt = ds.Tables(0)
        If dt.Rows.Count <= 0 Then

            UIUtils.ShowMessageBox(My.Resources.S_NO_RUNS_AT_ALL, MsgBoxStyle.OkOnly)

            Return False
        End If

        ' Populate the choosers
        g_AppState.SetWaitState(True)
        Try
            ' Add all of the runs/scenarios to the combobox, along with their run ID and scenario ID
            Dim dr As DataRow
            For Each dr In dt.Rows
                Dim nStartFlowYear As Integer = 0
                Dim nEndFlowYear As Integer = 0

                ' If new scenario, don't add it to the dropdown
                If g_AppState.GetFlowDataMinMaxYears(dr("ScenarioID"), nStartFlowYear, nEndFlowYear) = False Then
                    Continue For
                End If

                Dim nSimStartYear As Integer = 0
                Dim nSimEndYear As Integer = 0
                ' A null simulation date leaves the year at 0, which then becomes both that run's
                ' range and its selected year.
                If (dr("SimStartDate") IsNot DBNull.Value) Then
                    Dim dtSimStartDate As Date = dr("SimStartDate")
                    nSimStartYear = MUtilitiesGeneral.WaterYearFromDate(dtSimStartDate)
                End If
                If (dr("SimEndDate") IsNot DBNull.Value) Then
                    Dim dtSimEndDate As Date = dr("SimEndDate")
                    nSimEndYear = MUtilitiesGeneral.WaterYearFromDate(dtSimEndDate)
                End If

                ' The selected years start equal to the run's simulated range and change only
                ' through the up-down controls.
                Dim nSelectedStartYear As Integer = nSimStartYear
                Dim nSelectedEndYear As Integer = nSimEndYear

                ' A null description becomes an empty string so txtDescription always receives
                ' text.
                Dim sDescription As String = IIf(dr("ScenarioDescription") Is DBNull.Value, "", dr("ScenarioDescription"))

                ' The same years are passed twice, once as the run's range and once as the initial
                ' selection.
                cmbScenarios.Items.Add(New RunInfo(dr("ScenarioName"), dr("RunID"), dr("ScenarioID"), sDescription, nSelectedStartYear, nSelectedEndYear, nSelectedStartYear, nSelectedEndYear))
            Next

            Return True
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            g_AppState.SetWaitState(False)
        End Try

        Return False
    End Function
#End Region

    Private Sub RunModelsDlg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        OnRunModelsFormClosing()
    End Sub

    Private Sub RunModelsDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        OnRunModelsLoad()
    End Sub

    Private Sub cmbScenarios_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbScenarios.SelectedIndexChanged
        OnScensSelectionChanged()
    End Sub

    Private Sub udEndDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles udEndDate.ValueChanged
        OnEndDateChanged()
    End Sub


    Private Sub udStartDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles udStartDate.ValueChanged
        OnStartDateChanged()
    End Sub

    Private Sub btnRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRun.Click
        OnRunButtonClicked()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnCancelButtonClicked()
    End Sub

    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click
        OnSettingsButtonClicked()
    End Sub

    ''' <summary>
    ''' Runs all listed runs through DoModelRunAll and then closes the dialog.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        DoModelRunAll()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Restores IncludedPMs and IncludedData from the comma-separated strings written by
    ''' OnSettingsButtonClicked. An empty setting leaves its list empty.
    ''' </summary>
    Private Sub LoadSettings()
        ' initialize with saved settings
        ' included PMs. We are saving the settings here, not in the form.
        Dim sIPMs As String = My.Settings.IncludedPMs
        Dim arrayPMs As String()
        Dim sPMID As String
        Dim nPMID As Integer
        If sIPMs.Length > 0 Then
            arrayPMs = sIPMs.Split(",")
            For Each sPMID In arrayPMs
                ' The string is converted implicitly to Integer, so each entry must be a whole
                ' number.
                nPMID = sPMID
                IncludedPMs.Add(nPMID)
            Next
        End If
        ' Included data
        Dim sIncludedData As String = My.Settings.IncludedData
        Dim arrayData As String()
        Dim value As String
        Dim nData As RunController.RunController.enumData
        If sIncludedData.Length > 0 Then
            arrayData = sIncludedData.Split(",")
            For Each value In arrayData
                ' Each entry is converted from its integer text to the matching enumData value.
                nData = value
                IncludedData.Add(nData)
            Next
        End If
    End Sub
End Class
