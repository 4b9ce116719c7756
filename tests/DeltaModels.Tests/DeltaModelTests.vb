' The Delta models, each ticked alone in a run of an example scenario through
' RunController.RunEFTAll (001_DataMaster/database: 700_delta.sql, 940_example_delta.sql on
' 910_example_physical.sql), against the database behind the SQL Server stand-in (scripts/db.sh start).
Imports RunController.RunController

Public Class DeltaModelTests

    Public Sub New()
        UseTestDatabase()
    End Sub

    Private Shared Function Rows(sql As String) As String
        Return String.Join(" ", Query(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray)))
    End Function

    Private Shared ReadOnly Outputs() As String = {"DataOut_MetaData_ScenDetails", "FSOut_ARollColor", "FSOut_ARollColorSpatial", "FSOut_X2",
        "FSOut_DS1Spawning", "FSOut_DS2Habitat", "FSOut_OMRFlow", "FSOut_DS4Entrainment", "FSOut_LS1AbundanceIndex", "FSOut_TWArea",
        "FSOut_TWInundation", "FSOut_InvasiveDeterrence", "FSOut_SS1SpawningHabitatExtent", "FSOut_CSSmoltDeltaPMs", "ModelRun_Runs"}

    ''' <summary>
    ''' Runs a run of its own (water years 2000-2004) on scenario scen with only PM ticked and all
    ''' physical data loaded, hands check the run's ID, then removes the run's rows.
    ''' </summary>
    Private Shared Sub RunPM(runID As Integer, scen As Integer, pm As Integer, check As Action(Of Integer))
        Dim cdt = New DataMaster.DataMaster().oSQL
        Dim sClean As String = String.Join("; ", Outputs.Select(Function(t) "DELETE FROM " & t & " WHERE RunID = " & runID))
        cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        cdt.DoGeneralCommand(CommandType.Text, "INSERT INTO ModelRun_Runs (RunID, ScenarioID, SimStart, SimEnd) VALUES (" & runID &
                             ", " & scen & ", '1999-10-01', '2004-09-30')", "", False)
        Try
            Dim cb As New Recorder()
            Dim rc As New Global.RunController.RunController(runID, scen, New Date(1999, 10, 1), New Date(2004, 9, 30), New List(Of Integer)({pm}),
                New List(Of enumData)({enumData.FLOW, enumData.TEMPERATURE, enumData.EC, enumData.STAGE}))
            rc.RunEFTAll(cb)
            Assert.Equal("All models have finished successfully: " & runID, cb.LastMessage)
            check(runID)
        Finally
            cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        End Try
    End Sub

    ''' <summary>The run's annual colours of a PM, "year:colour ...".</summary>
    Private Shared Function Colours(runID As Integer, pmid As Integer) As String
        Return Rows("SELECT Year, AnnualColorID FROM FSOut_ARollColor WHERE RunID = " & runID & " AND PMID = " & pmid & " ORDER BY Year")
    End Function

    ''' <summary>Runs PM on scenario scen and checks its colours and one query on the run's rows ({0} = RunID).</summary>
    Private Shared Sub Check(runID As Integer, scen As Integer, pm As Integer, sColours As String, sQuery As String, sExpected As String)
        RunPM(runID, scen, pm, Sub(r)
                                   Assert.Equal(sColours, Colours(r, pm))
                                   Assert.Equal(sExpected, Rows(String.Format(sQuery, r)))
                               End Sub)
    End Sub

    ' DS1: Chipps Island's salinity allows 56 suitable days in a row (yellow there), Emmaton's 84-85;
    ' their mean is above the 60 days for green.
    <Fact>
    Public Sub DeltaSmeltDS1()
        Check(9141, 1, 65, "2000:1 2001:1 2002:1 2003:1 2004:1",
              "SELECT LocationID, min(m), max(m), min(c), max(c) FROM (SELECT o.LocationID, max(CumulativeDS1) AS m, max(s.AnnualSpatialColorID) AS c FROM FSOut_DS1Spawning o " &
              "JOIN FSOut_ARollColorSpatial s ON s.RunID = o.RunID AND s.LocationID = o.LocationID AND s.Year = extract(year FROM o.Date) WHERE o.RunID = {0} GROUP BY 1, s.Year) y GROUP BY 1 ORDER BY 1",
              "403:56:56:2:2 405:84:85:1:1")
    End Sub

    ' DS2 on the alternative (EC x 1.1): X2 near 80 km gives a habitat index near 0.35, below the 0.4
    ' of the red limit, interpolated between (70, 0.7) and (80, 0.35).
    <Fact>
    Public Sub DeltaSmeltDS2()
        Check(9142, 2, 66, "2000:3 2001:3 2002:3 2003:3 2004:3",
              "SELECT count(*), bool_and(abs(HabitatIndex - (0.7 - 0.035 * (AverageX2 - 70))) < 0.0001 AND AverageX2 BETWEEN 79.9 AND 80) FROM FSOut_DS2Habitat WHERE RunID = {0}",
              "5:True")
    End Sub

    ' DS4: the wetter the year, the more Old and Middle River flow towards the pumps (1.2, 0.8, 0.9, 1.1, 1.0).
    <Fact>
    Public Sub DeltaSmeltDS4()
        Check(9143, 1, 68, "2000:3 2001:1 2002:1 2003:2 2004:2",
              "SELECT count(*), (SELECT count(*) FROM FSOut_OMRFlow WHERE RunID = {0}), round(min(EIRatio)::numeric, 3), round(max(EIRatio)::numeric, 3) FROM FSOut_DS4Entrainment WHERE RunID = {0}",
              "15:455:0.211:0.429")
        ' Weights that sum to 2 weigh the days alike: the year's OMR flow is still their weighted mean.
        Dim cdt = New DataMaster.DataMaster().oSQL
        cdt.DoGeneralCommand(CommandType.Text, "UPDATE FS_DS4_Temporal_Weights SET TemporalWeight = TemporalWeight * 2", "", False)
        Try
            Check(9143, 1, 68, "2000:3 2001:1 2002:1 2003:2 2004:2",
                  "SELECT round(min(EIRatio)::numeric, 3), round(max(EIRatio)::numeric, 3) FROM FSOut_DS4Entrainment WHERE RunID = {0}", "0.211:0.429")
        Finally
            cdt.DoGeneralCommand(CommandType.Text, "UPDATE FS_DS4_Temporal_Weights SET TemporalWeight = TemporalWeight / 2", "", False)
        End Try
    End Sub

    <Fact>
    Public Sub LongfinSmeltLS1()
        Check(9144, 1, 105, "2000:2 2001:2 2002:2 2003:2 2004:2",
              "SELECT count(*), bool_and(abs(AbundanceIndex / 10 ^ (6 - 0.05 * AverageX2) - 1) < 0.0001 AND AbundanceIndex BETWEEN 100 AND 200) FROM FSOut_LS1AbundanceIndex WHERE RunID = {0}",
              "5:True")
    End Sub

    ' TW1: strata between mean tide and extreme high water, 110 000 m2 at 501 and 96 000 m2 at 502.
    <Fact>
    Public Sub TidalWetlandsTW1()
        Check(9145, 1, 71, "2000:1 2001:1 2002:1 2003:1 2004:1",
              "SELECT LocationID, count(*), max(WetlandArea_m2), (SELECT count(DISTINCT StratumNum) FROM FSOut_TWInundation i WHERE i.RunID = {0} AND i.LocationID = a.LocationID) " &
              "FROM FSOut_TWArea a WHERE RunID = {0} GROUP BY 1 ORDER BY 1",
              "501:5:110000:8 502:5:96000:8")
    End Sub

    ' Invasive deterrence: both regions leave the 14-day OK tolerances (yellow); 1999 has no EC.
    <Fact>
    Public Sub InvasiveDeterrence()
        Check(9146, 1, 263, "1999:-9999 2000:2 2001:2 2002:2 2003:2 2004:2",
              "SELECT LocationID, count(*), round(max(SalinityRunningAvgOk)::numeric, 2) FROM FSOut_InvasiveDeterrence WHERE RunID = {0} GROUP BY 1 ORDER BY 1",
              "601:915:4.15 602:915:1.72")
    End Sub

    ' Splittail: the dry year 2001 (wetness 0.8) floods less of the bypass.
    <Fact>
    Public Sub SplittailSS1()
        Check(9147, 1, 256, "2000:1 2001:2 2002:1 2003:1 2004:1",
              "SELECT count(*), round(max(SS1)::numeric, 2) FROM FSOut_SS1SpawningHabitatExtent WHERE RunID = {0} AND Date < '2001-01-01' AND LocationID = 317",
              "121:0.88")
    End Sub

    ' Delta smolt: faster water in the wet years 2000 and 2003 leaves less rearing area (CH7 yellow);
    ' predation and thermal losses stay small (green).
    <Fact>
    Public Sub DeltaSmoltCH7CH9CH10()
        RunPM(9148, 1, 270, Sub(r)
                                Assert.Equal("2000:2 2001:1 2002:1 2003:2 2004:1|2000:1 2001:1 2002:1 2003:1 2004:1|2000:1 2001:1 2002:1 2003:1 2004:1",
                                             Colours(r, 86) & "|" & Colours(r, 91) & "|" & Colours(r, 96))
                                Assert.Equal("86:602:5 91:602:5 96:602:5", Rows("SELECT MeasurePMID, count(*) FILTER (WHERE NOT IsLifeHistRollup), " &
                                             "count(*) FILTER (WHERE IsLifeHistRollup) FROM FSOut_CSSmoltDeltaPMs WHERE RunID = " & r & " AND PMID = 270 GROUP BY 1 ORDER BY 1"))
                            End Sub)
    End Sub
End Class
