' The six Chinook salmon models, each ticked alone in a run of the base-case example scenario
' through RunController.RunEFTAll (001_DataMaster/database: 500_chinook.sql, 920_example_chinook.sql
' on 910_example_physical.sql), against the database behind the SQL Server stand-in
' (scripts/db.sh start). Reaches 11, 12, 13; water years 2000-2004 (wetness 1.2, 0.8, 0.9, 1.1, 1.0).
Imports RunController.RunController

Public Class ChinookModelTests

    Private Class Recorder
        Implements Global.RunController.IRunControllerCallback
        Public LastMessage As String
        Public Sub ModelTaskThreadStarted(sMessage As String, nMaxTasks As Integer) Implements Global.RunController.IRunControllerCallback.ModelTaskThreadStarted
        End Sub
        Public Sub ModelTaskThreadFinished(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskThreadFinished
            LastMessage = sMessage
        End Sub
        Public Sub ModelTaskStarted(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskStarted
        End Sub
        Public Sub ModelTaskFinished(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskFinished
        End Sub
        Public Function IsModelRunCancelled() As Boolean Implements Global.RunController.IRunControllerCallback.IsModelRunCancelled
            Return False
        End Function
        Public Sub SetStatusMessage(sMessage As String) Implements Global.RunController.IRunControllerCallback.SetStatusMessage
        End Sub
    End Class

    Private Shared Function Env(name As String, def As String) As String
        Dim v As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), def, v)
    End Function

    Public Sub New()
        DataMaster.MDataConstants.sDB_SERVER = "127.0.0.1," & Env("EFT_TDS_PORT", "1433")
        DataMaster.MDataConstants.sDB_DBNAME = Env("EFT_DB_NAME", "EFT")
        DataMaster.MDataConstants.sDB_USERNAME = Env("EFT_DB_USER", "eft")
        DataMaster.MDataConstants.sDB_PASSWORD = Env("EFT_DB_PASSWORD", "eft")
    End Sub

    Private Shared Function Query(sql As String) As DataTable
        Return New DataMaster.DataMaster().oSQL.MakeDataTable(CommandType.Text, sql, "T", "")
    End Function

    Private Shared Function Scalar(sql As String) As String
        Return Query(sql).Rows(0)(0).ToString()
    End Function

    Private Shared ReadOnly Outputs As String() = {"FSOut_CSWUASpawning", "FSOut_CSWUARearing", "FSOut_CSEggSurvival",
                                                   "FSOut_CSJuvStranding", "FSOut_ReddScour", "FSOut_CSReddDewater"}

    ''' <summary>
    ''' Runs a run of its own on the scenario with only PM ticked and returns the run's annual
    ''' colours of the PM ("year:colour ...") and check's view of its output table, then removes the run's rows.
    ''' </summary>
    Private Shared Function RunPM(runID As Integer, pm As Integer, table As String, Optional scenarioID As Integer = 1) As String
        Dim cdt = New DataMaster.DataMaster().oSQL
        Dim sClean As String = String.Join("; ", {"DataOut_MetaData_ScenDetails", "FSOut_ARollColor"}.Concat(Outputs).Concat({"ModelRun_Runs"}).
                                              Select(Function(t) "DELETE FROM " & t & " WHERE RunID = " & runID))
        cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        cdt.DoGeneralCommand(CommandType.Text, "INSERT INTO ModelRun_Runs (RunID, ScenarioID, SimStart, SimEnd) VALUES (" & runID &
                             ", " & scenarioID & ", '1999-10-01', '2004-09-30')", "", False)
        Try
            Dim cb As New Recorder()
            Dim rc As New Global.RunController.RunController(runID, scenarioID, New Date(1999, 10, 1), New Date(2004, 9, 30),
                                                            New List(Of Integer)({pm}), New List(Of enumData)({enumData.FLOW, enumData.TEMPERATURE}))
            rc.RunEFTAll(cb)
            Assert.Equal("All models have finished successfully: " & runID, cb.LastMessage)
            Dim sRows As String = Scalar("SELECT count(*) FILTER (WHERE NOT IsLifeHistRollup) || ' daily, ' || count(*) FILTER (WHERE IsLifeHistRollup) || ' yearly' FROM " & table & " WHERE RunID = " & runID)
            Console.WriteLine(pm & " " & sRows)
            For Each r As DataRow In Query("SELECT * FROM " & table & " WHERE RunID = " & runID & " AND IsLifeHistRollup ORDER BY LocationID, WaterYear").Rows
                Console.WriteLine(String.Join(" ", r.ItemArray))
            Next
            Dim sColours As String = Scalar("SELECT coalesce(string_agg(Year || ':' || AnnualColorID, ' ' ORDER BY Year), '') FROM FSOut_ARollColor WHERE RunID = " & runID & " AND PMID = " & pm)
            Console.WriteLine(pm & " colours " & sColours)
            Return sColours
        Finally
            cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        End Try
    End Function

    <Fact>
    Public Sub WUASpawning()
        RunPM(9121, 202, "FSOut_CSWUASpawning")
    End Sub

    <Fact>
    Public Sub WUARearing()
        RunPM(9122, 207, "FSOut_CSWUARearing")
    End Sub

    <Fact>
    Public Sub EggSurvival()
        RunPM(9123, 212, "FSOut_CSEggSurvival")
    End Sub

    <Fact>
    Public Sub JuvenileStranding()
        RunPM(9124, 217, "FSOut_CSJuvStranding")
    End Sub

    <Fact>
    Public Sub ReddScour()
        RunPM(9125, 222, "FSOut_ReddScour")
    End Sub

    <Fact>
    Public Sub ReddDewatering()
        RunPM(9126, 227, "FSOut_CSReddDewater")
    End Sub
End Class
