' The Sacramento River models other than Chinook salmon, each ticked alone in a run of the base-case
' example scenario through RunController.RunEFTAll (001_DataMaster/database: 600_sacramento.sql,
' 930_example_sacramento.sql on 910_example_physical.sql), against the database behind the SQL Server
' stand-in (scripts/db.sh start). Water years 2000-2004 have flow wetness 1.2, 0.8, 0.9, 1.1, 1.0.
Imports RunController.RunController

Public Class SacramentoModelTests

    Public Sub New()
        UseTestDatabase()
    End Sub

    ''' <summary>
    ''' Runs a run of its own on the scenario with only PM ticked and hands check the run's annual
    ''' colours of colourPMID ("year:colour ..."), then removes the run's rows. The run starts on
    ''' simStart, by default the first day of water year 2000.
    ''' </summary>
    Private Shared Sub RunPM(runID As Integer, scen As Integer, pm As Integer, colourPMID As Integer, check As Action(Of String),
                             Optional simStart As String = "1999-10-01")
        Dim cdt = New DataMaster.DataMaster().oSQL
        Dim sClean As String = String.Join("; ", {"DataOut_MetaData_ScenDetails", "FSOut_ARollColor", "FSOut_ARollColorSpatial", "FSOut_GreenSturgeon",
                                                 "FSOut_Riparian", "FSOut_LWD", "FSOut_BASW1", "FSOut_BASW2", "ModelRun_Runs"}.
                                              Select(Function(t) "DELETE FROM " & t & " WHERE RunID = " & runID))
        cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        cdt.DoGeneralCommand(CommandType.Text, "INSERT INTO ModelRun_Runs (RunID, ScenarioID, SimStart, SimEnd) VALUES (" & runID &
                             ", " & scen & ", '" & simStart & "', '2004-09-30')", "", False)
        Try
            Dim cb As New Recorder()
            Dim rc As New Global.RunController.RunController(runID, scen, Date.Parse(simStart, Globalization.CultureInfo.InvariantCulture), New Date(2004, 9, 30),
                                                            New List(Of Integer)({pm}), New List(Of enumData)({enumData.FLOW, enumData.TEMPERATURE}))
            rc.RunEFTAll(cb)
            Assert.Equal("All models have finished successfully: " & runID, cb.LastMessage)
            Dim colours = Query("SELECT Year, AnnualColorID FROM FSOut_ARollColor WHERE RunID = " & runID & " AND PMID = " & colourPMID & " ORDER BY Year")
            check(String.Join(" ", colours.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString() & ":" & r(1).ToString())))
        Finally
            cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        End Try
    End Sub

    ''' <summary>Base case all green (mean egg survival 0.972); the alternative's water, 1 F warmer, gives 0.937: yellow.</summary>
    <Theory>
    <InlineData(1, "2000:1 2001:1 2002:1 2003:1 2004:1")>
    <InlineData(2, "2000:2 2001:2 2002:2 2003:2 2004:2")>
    Public Sub GreenSturgeonRatesEggSurvivalEachYear(scen As Integer, expected As String)
        RunPM(9131, scen, 13, 13, Sub(c)
                                      Assert.Equal(expected, c)
                                      ' Two spawning sites, 91 egg days and 14 trailing days a year.
                                      Assert.Equal("1050", Scalar("SELECT count(*) FROM FSOut_GreenSturgeon WHERE RunID = 9131"))
                                      ' A day without mortality is green.
                                      Assert.Equal("1", Scalar("SELECT ColorID FROM FSOut_GreenSturgeon WHERE RunID = 9131 AND LocationID = 21 AND Date = '2000-04-01'"))
                                      ' An egg day's mortality is the mean, over the 14 days its eggs are in the stream, of the ramp from 15.5 to 18.5 C.
                                      Assert.Equal("910:true", Scalar("SELECT count(*) || ':' || bool_and(abs(g.DailyMortality - (SELECT avg(greatest(0, least(1, (t.WaterTemperature - 15.5) / 3))) " &
                                                                      "FROM FSOut_GreenSturgeon t WHERE t.RunID = g.RunID AND t.LocationID = g.LocationID AND t.Date >= g.Date AND t.Date < g.Date + interval '14 day')) < 0.0001) " &
                                                                      "FROM FSOut_GreenSturgeon g WHERE g.RunID = 9131 AND g.DailyMortality IS NOT NULL"))
                                  End Sub)
    End Sub

    ''' <summary>FC1: live seedlings on 15 September (2000 wet: 3, red; 2001: 6, green); FC2: peak flow in the two years after.</summary>
    <Fact>
    Public Sub RiparianInitiationRatesSeedlingsAndScour()
        RunPM(9132, 1, 236, 49, Sub(c)
                                    Assert.Equal("2000:3 2001:1 2002:1 2003:2 2004:2", c)
                                    Assert.Equal("2000:2 2001:3 2002:3 2003:2 2004:1", Scalar("SELECT string_agg(Year || ':' || AnnualColorID, ' ' ORDER BY Year) FROM FSOut_ARollColor WHERE RunID = 9132 AND PMID = 77"))
                                    ' 11 nodes on 2 cross-sections, 5 years.
                                    Assert.Equal("110", Scalar("SELECT count(*) FROM FSOut_Riparian WHERE RunID = 9132"))
                                End Sub)
        ' A run from 1 January 2000 rates the years of origin 2001-2004, where its years and the flows overlap.
        RunPM(9132, 1, 236, 49, Sub(c) Assert.Equal("2001:1 2002:1 2003:2 2004:2", c), "2000-01-01")
    End Sub

    ''' <summary>PM 49 builds the LWD roll-up: days at 15 000 cfs, rated per cell and for the reach (PMID 76).</summary>
    <Fact>
    Public Sub LargeWoodyDebrisRollup()
        RunPM(9133, 1, 49, 76, Sub(c)
                                   Assert.Equal("2000:1 2001:3 2002:3 2003:1 2004:1", c)
                                   Assert.Equal("15", Scalar("SELECT count(*) FROM FSOut_ARollColorSpatial WHERE RunID = 9133 AND PMID = 76"))
                               End Sub)
    End Sub

    <Fact>
    Public Sub BankSwallowBASW1RatesBankCuttingDays()
        RunPM(9134, 1, 9, 9, Sub(c) Assert.Equal("2000:1 2001:3 2002:3 2003:1 2004:1", c))
    End Sub

    ''' <summary>Four colonies placed between the flow locations; the share not flooded while nesting.</summary>
    <Fact>
    Public Sub BankSwallowBASW2RatesColoniesKept()
        RunPM(9135, 1, 10, 10, Sub(c)
                                   Assert.Equal("2000:3 2001:1 2002:1 2003:3 2004:2", c)
                                   Assert.Equal("4", Scalar("SELECT count(DISTINCT LocationID) FROM FSOut_BASW2 WHERE RunID = 9135"))
                               End Sub)
    End Sub
End Class
