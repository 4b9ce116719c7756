' The six Chinook salmon models, each ticked alone in a run of the base-case example scenario
' through RunController.RunEFTAll (001_DataMaster/database: 500_chinook.sql, 920_example_chinook.sql
' on 910_example_physical.sql), against the database behind the SQL Server stand-in
' (scripts/db.sh start). Reaches 11, 12, 13; water years 2000-2004 (wetness 1.2, 0.8, 0.9, 1.1, 1.0).
Imports RunController.RunController

Public Class ChinookModelTests

    Public Sub New()
        UseTestDatabase()
    End Sub

    Private Shared ReadOnly Outputs As String() = {"FSOut_CSWUASpawning", "FSOut_CSWUARearing", "FSOut_CSEggSurvival",
                                                   "FSOut_CSJuvStranding", "FSOut_ReddScour", "FSOut_CSReddDewater"}

    ''' <summary>
    ''' Runs a run of its own on scenario 1 with only PM ticked; returns its output rows of the table
    ''' ("N daily, N yearly") and the PM's annual colours ("year:colour ..."), then removes the run's rows.
    ''' </summary>
    Private Shared Function RunPM(runID As Integer, pm As Integer, table As String) As String
        Dim cdt = New DataMaster.DataMaster().oSQL
        Dim sClean As String = String.Join("; ", {"DataOut_MetaData_ScenDetails", "FSOut_ARollColor"}.Concat(Outputs).Concat({"ModelRun_Runs"}).
                                              Select(Function(t) "DELETE FROM " & t & " WHERE RunID = " & runID))
        cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        cdt.DoGeneralCommand(CommandType.Text, "INSERT INTO ModelRun_Runs (RunID, ScenarioID, SimStart, SimEnd) VALUES (" & runID &
                             ", 1, '1999-10-01', '2004-09-30')", "", False)
        Try
            Dim cb As New Recorder()
            Dim rc As New Global.RunController.RunController(runID, 1, New Date(1999, 10, 1), New Date(2004, 9, 30),
                                                            New List(Of Integer)({pm}), New List(Of enumData)({enumData.FLOW, enumData.TEMPERATURE}))
            rc.RunEFTAll(cb)
            Assert.Equal("All models have finished successfully: " & runID, cb.LastMessage)
            Return Scalar("SELECT count(*) FILTER (WHERE NOT IsLifeHistRollup) || ' daily, ' || count(*) FILTER (WHERE IsLifeHistRollup) || ' yearly' FROM " &
                          table & " WHERE RunID = " & runID) & " | " &
                   Scalar("SELECT coalesce(string_agg(Year || ':' || AnnualColorID, ' ' ORDER BY Year), '') FROM FSOut_ARollColor WHERE RunID = " &
                          runID & " AND PMID = " & pm)
        Finally
            cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        End Try
    End Function

    ' Mean over the reaches of the yearly WUA x spawning share (2626, 2714, 2690, 2580, 2584 ft2) against 2700 / 2600.
    <Fact>
    Public Sub WUASpawning()
        Assert.Equal("5481 daily, 15 yearly | 2000:2 2001:1 2002:2 2003:3 2004:3", RunPM(9121, 202, "FSOut_CSWUASpawning"))
    End Sub

    ' Yearly sum of rearing WUA weighted by the juveniles present against 41 / 40 million ft2.
    <Fact>
    Public Sub WUARearing()
        Assert.Equal("5478 daily, 15 yearly | 2000:2 2001:3 2002:2 2003:2 2004:1", RunPM(9122, 207, "FSOut_CSWUARearing"))
    End Sub

    ' A yearly row for every reach and year (the last year of each reach too); survival 0.82-0.84 above 0.825.
    <Fact>
    Public Sub EggSurvival()
        Assert.Equal("3115 daily, 15 yearly | 2000:1 2001:1 2002:1 2003:1 2004:1", RunPM(9123, 212, "FSOut_CSEggSurvival"))
    End Sub

    ' Share of juveniles stranded by falling spring flows (0.26, 0.19, 0.21, 0.24, 0.23) against 0.19 / 0.22.
    <Fact>
    Public Sub JuvenileStranding()
        Assert.Equal("3100 daily, 15 yearly | 2000:3 2001:1 2002:2 2003:3 2004:3", RunPM(9124, 217, "FSOut_CSJuvStranding"))
    End Sub

    ' Wet years (2000, 2003) carry incubating redds through flows above 17 000 cfs.
    <Fact>
    Public Sub ReddScour()
        Assert.Equal("3100 daily, 15 yearly | 2000:3 2001:1 2002:1 2003:3 2004:2", RunPM(9125, 222, "FSOut_ReddScour"))
        ' Reach 13's temperatures (so its spawn days) end with water year 2002 and its flows start after it: the other reaches are still rated.
        Dim cdt = New DataMaster.DataMaster().oSQL
        Dim sMove As String = "UPDATE DataImport_Flow SET Date = Date + interval '{0} year', WaterYear = WaterYear + {0} WHERE DataInstanceID = 101 AND LocationID = 13 AND {1}; " &
                              "UPDATE DataImport_Temperature SET Date = Date + interval '{0} year', WaterYear = WaterYear + {0} WHERE DataInstanceID = 111 AND LocationID = 13 AND {2}"
        cdt.DoGeneralCommand(CommandType.Text, String.Format(sMove, 400, "Date < '2002-10-01'", "Date >= '2002-10-01'"), "", False)
        Try
            Assert.Equal("2125 daily, 10 yearly | 2000:3 2001:1 2002:1 2003:2 2004:2", RunPM(9125, 222, "FSOut_ReddScour"))
        Finally
            cdt.DoGeneralCommand(CommandType.Text, String.Format(sMove, -400, "Date > '2300-01-01'", "Date > '2300-01-01'"), "", False)
        End Try
    End Sub

    ' Late-fall-run redds made January to March, dried as flows fall in spring (0.41, 0.39, 0.40, 0.41, 0.41) against 0.38 / 0.41.
    <Fact>
    Public Sub ReddDewatering()
        Assert.Equal("2426 daily, 15 yearly | 2000:3 2001:2 2002:2 2003:2 2004:3", RunPM(9126, 227, "FSOut_CSReddDewater"))
    End Sub
End Class
