' Computes egg-to-fry survival for each location and writes both per-spawning rows and water-year
' summary rows. The constructor loads the location, temperature-to-survival and threshold tables
' for the run, PMID and species, and records which data instance and threshold set were used. Run
' walks each location's spawning rows in order. For each weighted spawning day, it multiplies
' daily surviving proportions, looked up from the egg table by water temperature, over every day
' until emergence. It also accumulates weighted sums, which become one rollup row when the water
' year changes or the location ends. CEggSurvivalOutput buffers all rows in one DataSet that Run
' saves once before the database rollup, and AssignCategory colors each row against the day or
' season thresholds.
#Region "Imports"
Imports System.Reflection
Imports DataMaster
Imports DataMaster.DataMaster
Imports DataMaster.MUtilitiesGeneral
Imports DataMaster.FishStates
Imports DataMaster.EConst
Imports DataMaster.ETimeSeries
Imports PhysicalModels
#End Region

Partial Public Class CEggSurvival
    Inherits CCSBase
    Implements IFSModel

#Region "Fields"

    Private m_dsEggFrySurvicval As DataSet
    ''' <summary>
    ''' One output row: either a per-spawning row, or, with IsLifeHistoryRollup set, a water-year
    ''' summary whose Weight holds the weighted mean WUA proportion rather than a spawning weight.
    ''' </summary>
    Public Structure FSOut_EggFrySurvival
        Dim RunID As Integer
        Dim LocationID As Integer
        Dim SpeciesID As Integer
        Dim [Date] As DateTime
        Dim WaterYear As Integer
        Dim IsLifeHistoryRollup As Boolean
        Dim Weight As Single
        Dim WaterTempC As Single
        Dim Survival As Single
        Dim ColorID As MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        ''' <summary>
        ''' Nullable so that rows with no emergence are written as DBNull by CEggSurvivalOutput.Add.
        ''' </summary>
        Dim EmergenceDate As Date?
    End Structure
    Private m_dtLocations As DataTable
    Private m_dtEggDef As DataTable
    ''' <summary>
    ''' Per-location spawning table that Run reads right after passing it to SpawningDistribution;
    ''' Run treats successive rows as successive days of incubation.
    ''' </summary>
    Private m_dtEmergence As DataTable
    Private m_dtThresholds As DataTable
    ''' <summary>
    ''' Daily thresholds color the per-spawning rows and season thresholds color the water-year
    ''' rollups; all four are read from the first threshold row only.
    ''' </summary>
    Private m_fDayGoodOkThresh As Single
    Private m_fDayOkBadThresh As Single
    Private m_fSeasonGoodOkThresh As Single
    Private m_fSeasonOkBadThresh As Single


#End Region

#Region "Constructors"

    ''' <summary>
    ''' Any exception, including reading row 0 of an empty egg or threshold table, goes to
    ''' ProcessException and the object is still created, with the fields not yet set left as
    ''' Nothing or zero.
    ''' </summary>
    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As DateTime, ByVal dateSimEnd As DateTime,
                   ByVal nPMID As enumPMID, ByRef oFlowsIn As Flow, ByRef oWaterTempsIn As WaterTemperature,
                   ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, oFlowsIn, oWaterTempsIn, dtScenarioDetails)

        Try
            Dim dsEggSurvivalInputs As DataSet
            Dim nDefDataInstanceID As Integer
            dsEggSurvivalInputs = DataMaster.GetSurvivalSettings(nRunID, nPMID, SpeciesID)

            ' The tables are copied so they stay usable after the source DataSet is disposed at
            ' the end of the constructor.
            Locations = dsEggSurvivalInputs.Tables("FS_CSLocations").Copy()
            EggDef = dsEggSurvivalInputs.Tables("FS_CSEggDef").Copy()
            Thresholds = dsEggSurvivalInputs.Tables("CSEggSurvivalThresholds").Copy()

            ' The database columns OKBadTransValue and GoodOKTransValue feed the season
            ' thresholds, while DayOKBad and DayGoodOK feed the daily ones.
            DayOKBad = Convert.ToSingle(dsEggSurvivalInputs.Tables("CSEggSurvivalThresholds").Rows(0)("DayOKBad"))
            DayGoodOK = Convert.ToSingle(dsEggSurvivalInputs.Tables("CSEggSurvivalThresholds").Rows(0)("DayGoodOK"))
            SeasonOKBad = Convert.ToSingle(dsEggSurvivalInputs.Tables("CSEggSurvivalThresholds").Rows(0)("OKBadTransValue"))
            SeasonGoodOK = Convert.ToSingle(dsEggSurvivalInputs.Tables("CSEggSurvivalThresholds").Rows(0)("GoodOKTransValue"))

            'Use the threshold ID for the scenario meta data output
            Dim nDefThreshID As Integer = Convert.ToInt32(Thresholds.Rows(0)("ThreshEggSurvivalID"))
            ' The data instance of the first egg-definition row stands for the whole egg table in
            ' the scenario metadata.
            nDefDataInstanceID = Convert.ToInt32(EggDef.Rows(0)("DataInstanceID"))


            'Document what is run by this PhysicalModel
            DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, nPMID, enumMetaDataType.DataInstanceID, nDefDataInstanceID, True, False)
            DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(nPMID), enumMetaDataType.ThresholdID, nDefThreshID, False, True)

            dsEggSurvivalInputs.Dispose()
            dsEggSurvivalInputs = Nothing

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#Region "Properties"

    Public Property Locations As DataTable
        Get
            Return m_dtLocations
        End Get
        Set(ByVal value As DataTable)
            m_dtLocations = value
        End Set
    End Property

    Public Property EggDef As DataTable
        Get
            Return m_dtEggDef
        End Get
        Set(ByVal value As DataTable)
            m_dtEggDef = value
        End Set
    End Property

    Public Property dtEmergence As DataTable
        Get
            Return m_dtEmergence
        End Get
        Set(ByVal value As DataTable)
            m_dtEmergence = value
        End Set
    End Property

    Public Property Thresholds As DataTable
        Get
            Return m_dtThresholds
        End Get
        Set(ByVal value As DataTable)
            m_dtThresholds = value
        End Set
    End Property
    Public Property DayGoodOK() As Single
        Get
            Return m_fDayGoodOkThresh
        End Get
        Set(ByVal value As Single)
            m_fDayGoodOkThresh = value
        End Set
    End Property
    Public Property DayOKBad() As Single
        Get
            Return m_fDayOkBadThresh
        End Get
        Set(ByVal value As Single)
            m_fDayOkBadThresh = value
        End Set
    End Property
    Public Property SeasonGoodOK() As Single
        Get
            Return m_fSeasonGoodOkThresh
        End Get
        Set(ByVal value As Single)
            m_fSeasonGoodOkThresh = value
        End Set
    End Property
    Public Property SeasonOKBad() As Single
        Get
            Return m_fSeasonOkBadThresh
        End Get
        Set(ByVal value As Single)
            m_fSeasonOkBadThresh = value
        End Set
    End Property

#End Region

#Region "Methods"

#Region "IFSModel Methods"

    ''' <summary>
    ''' Buffers every output row of a run in one DataSet table, so the database write happens once
    ''' at the end of Run.
    ''' </summary>
    Private Class CEggSurvivalOutput

        Private m_DM As DataMasterFSModels
        Private m_dsEggFrySurvival As DataSet

        Sub New(ByRef myDM As DataMasterFSModels)
            Try
                m_DM = myDM
                ' The table layout comes from the named output structure, and Add fills its
                ' columns by name, so those names must match it.
                m_dsEggFrySurvival = DataMaster.GetEggToFrySurvivalOutputDSstructure("FSOut_CSEggSurvival")
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                DataMaster = m_DM
            End Get
        End Property

        Public ReadOnly Property EggFrySurvivalOutput As DataSet
            Get
                Return m_dsEggFrySurvival
            End Get
        End Property

        ''' <summary>
        ''' Copies one structure into a new row of the first table; all fields are written as given,
        ''' so a caller that reuses one structure must keep every field current.
        ''' </summary>
        Public Sub Add(ByVal outItem As FSOut_EggFrySurvival)

            Try
                Dim myNewRow As DataRow
                myNewRow = m_dsEggFrySurvival.Tables(0).NewRow

                myNewRow.Item("RunID") = outItem.RunID
                myNewRow.Item("LocationID") = outItem.LocationID
                myNewRow.Item("SpeciesID") = outItem.SpeciesID
                myNewRow.Item("Date") = outItem.Date
                myNewRow.Item("WaterYear") = outItem.WaterYear
                myNewRow.Item("IsLifeHistRollup") = outItem.IsLifeHistoryRollup
                myNewRow.Item("Weight") = outItem.Weight
                myNewRow.Item("WaterTempC") = outItem.WaterTempC
                myNewRow.Item("EggToFrySurvival") = outItem.Survival

                myNewRow.Item("ColorID") = outItem.ColorID

                ' An empty nullable date is stored as DBNull rather than as a default date.
                If outItem.EmergenceDate.HasValue Then
                    myNewRow.Item("EmergenceDate") = outItem.EmergenceDate
                Else
                    myNewRow.Item("EmergenceDate") = DBNull.Value
                End If

                m_dsEggFrySurvival.Tables(0).Rows.Add(myNewRow)

            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            End Try

        End Sub

        ''' <summary>
        ''' Returns the save status; on an exception it reports the error and returns Undefined
        ''' instead of throwing.
        ''' </summary>
        Public Function WriteToDB() As enumOutputWriteStatus
            Try
                WriteToDB = enumOutputWriteStatus.Undefined

                WriteToDB = DataMaster.SaveEggToFrySurvivalModelOutput(m_dsEggFrySurvival)

            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
                WriteToDB = enumOutputWriteStatus.Undefined
            End Try

        End Function


    End Class

    ''' <summary>
    ''' Text shown before and after Run, identifying the model by PMID.
    ''' </summary>
    Public ReadOnly Property StartMessage As String Implements IFSModel.StartMessage
        Get
            Return "Running Egg Survival Model for PMID = " & PMID.ToString() & "..."
        End Get
    End Property

    Public ReadOnly Property EndMessage As String Implements IFSModel.EndMessage
        Get
            Return "Egg Survival Model Finished for PMID = " & PMID.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Returns SUCCESS once every location is processed, saved and rolled up; on any exception it
    ''' reports it and returns FAILURE, and rows buffered so far are not saved because the only
    ''' write comes after the location loop.
    ''' </summary>
    Public Function Run() As eRUN_OUTCOME Implements IFSModel.Run

        Dim nDaysToEmerge As Integer
        Dim fTemp As Single
        Dim fEggSurvivalDaily As Single
        Dim dateEmerge As DateTime
        ' Water year currently being accumulated; 0 means none is open yet, and that blocks a
        ' rollup row.
        Dim nWY_Check As Integer = 0
        ' Running sums for the open water year (survival × weight, temperature × weight, WUA
        ' proportion × weight); each is divided by the weight sum when the year closes.
        Dim fEggtoFrySurvivalWYA As Single
        Dim fAverageTemp As Single
        Dim fWeightSumWYA As Single
        Dim fAveWUAWtd As Single

        Dim lngSpn, lngLoc, nLocationID As Integer
        Dim lngLife, nRow As Integer

        fEggSurvivalDaily = 1.0
        ' Starting the weight sum at 1 lets the first water-year change skip the division, since
        ' nothing has been accumulated yet.
        fWeightSumWYA = 1.0

        Dim output As New CEggSurvivalOutput(DataMaster)
        Dim fsRow As FSOut_EggFrySurvival
        ' A default Date is the earliest date, so no unweighted row passes the spawn-date check
        ' until a weighted spawning row sets this.
        Dim dateLastEmerge As Date = New Date

        Try
            'Delete any existing survival model outputs
            MyBase.m_DataMaster.EggSurvivalDelete(RunID, PMID, SpeciesID)

            ' Run, species and rollup flag are set once here; fsRow is reused for every row, so
            ' each branch below sets the fields that vary.
            fsRow.RunID = m_nRunID
            fsRow.SpeciesID = SpeciesID
            fsRow.IsLifeHistoryRollup = False

            For lngLoc = 0 To Locations.Rows.Count - 1
                'load location information
                nLocationID = Convert.ToInt32(Locations.Rows(lngLoc)(mk_sColLocationID))
                fsRow.LocationID = nLocationID
                SpawningDistribution(nLocationID, dtEmergence)

                ' Comparing Count with Nothing compares it with 0: a location with no rows is
                ' skipped, including its end-of-location rollup.
                If dtEmergence.Rows.Count = Nothing Then
                    Continue For
                End If
                ' Reset per location so that emergence windows do not carry over from one location
                ' to the next.
                dateLastEmerge = New Date
                For lngSpn = 0 To dtEmergence.Rows.Count - 1

                    'Check if Weight is there or not
                    fEggSurvivalDaily = 1.0
                    ' A spawning date without a weight is written as a zero-survival,
                    ' not-applicable row only while it falls on or before the last emergence date
                    ' at this location. For example, a spawn with a 50-day incubation covers the
                    ' 50 days after it, and unweighted dates after that window are dropped.
                    If dtEmergence.Rows(lngSpn)(mk_sTblColWeight).Equals(DBNull.Value) Then
                        If Convert.ToDateTime(dtEmergence.Rows(lngSpn)(mk_sTblColSpawnDate)) <= dateLastEmerge Then
                            fsRow.WaterYear = Convert.ToInt32(dtEmergence.Rows(lngSpn)(mk_sTblColWaterYear))
                            fsRow.Date = Convert.ToDateTime(dtEmergence.Rows(lngSpn)(mk_sTblColSpawnDate))
                            fsRow.IsLifeHistoryRollup = False
                            fsRow.Weight = 0.0

                            fsRow.WaterTempC = Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWaterTemp))
                            fsRow.Survival = 0.0
                            fsRow.ColorID = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable
                            fsRow.EmergenceDate = Nothing

                            output.Add(fsRow)


                        End If

                    Else
                        If dtEmergence.Rows(lngSpn)(mk_sTblColDaysToEmerge).Equals(DBNull.Value) Then
                            If Convert.ToDateTime(dtEmergence.Rows(lngSpn)(mk_sTblColSpawnDate)) <= dateLastEmerge Then
                                fsRow.WaterYear = Convert.ToInt32(dtEmergence.Rows(lngSpn)(mk_sTblColWaterYear))
                                fsRow.Date = Convert.ToDateTime(dtEmergence.Rows(lngSpn)(mk_sTblColSpawnDate))
                                fsRow.IsLifeHistoryRollup = False
                                fsRow.Weight = 0.0

                                fsRow.WaterTempC = Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWaterTemp))
                                fsRow.Survival = 0.0
                                fsRow.ColorID = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable
                                fsRow.EmergenceDate = Nothing

                            End If

                        Else

                            'select yearly

                            If nWY_Check <> Convert.ToInt32(dtEmergence.Rows(lngSpn)(mk_sTblColWaterYear)) Then
                                ' A new water year closes the previous one: the sums become
                                ' weighted means by dividing by the weight sum. The division is
                                ' skipped when the sum is within 0.00001 of 1, since it would not
                                ' change them. Example: weights 2 and 3 with survivals 0.5 and 0.8
                                ' give (1.0 + 2.4) / 5 = 0.68.
                                If Not EMath.IsEqual(1.0, fWeightSumWYA, 0.00001) Then
                                    fEggtoFrySurvivalWYA = fEggtoFrySurvivalWYA / fWeightSumWYA
                                    fAveWUAWtd = fAveWUAWtd / fWeightSumWYA
                                    fAverageTemp = fAverageTemp / fWeightSumWYA
                                End If
                                ' A rollup row is written only for a real year (nWY_Check > 0)
                                ' whose weighted WUA mean is positive, so a year in which no row
                                ' had a positive WUA proportion gets no summary.
                                If (nWY_Check > 0 AndAlso fAveWUAWtd > 0.0) Then


                                    fsRow.WaterYear = nWY_Check
                                    ' Rollup rows are dated to the start of the water year: water
                                    ' year N gives 1 October of year N − 1.
                                    fsRow.Date = DateSerial((nWY_Check - 1), 10, 1)
                                    fsRow.IsLifeHistoryRollup = True
                                    fsRow.Weight = fAveWUAWtd
                                    fsRow.WaterTempC = fAverageTemp

                                    fsRow.Survival = fEggtoFrySurvivalWYA

                                    ' Season thresholds apply, and passing Good as the current
                                    ' category lets the survival value alone decide the color.
                                    fsRow.ColorID = AssignCategory(MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good, fEggtoFrySurvivalWYA, False)
                                    fsRow.EmergenceDate = Nothing

                                    output.Add(fsRow)

                                End If


                                ' The accumulators restart at 0 for the new year, so the weight
                                ' sum now counts only this year's rows.
                                nWY_Check = Convert.ToInt32(dtEmergence.Rows(lngSpn)(mk_sTblColWaterYear))
                                fEggtoFrySurvivalWYA = 0.0
                                fWeightSumWYA = 0.0
                                fAverageTemp = 0.0
                                fAveWUAWtd = 0.0
                            End If
                            ' Survival over incubation is the product of one daily proportion per
                            ' day, from the spawning row through DaysToEmerge − 1 rows later, each
                            ' using that row's temperature. The table must hold that many rows
                            ' past lngSpn, or the exception ends Run with FAILURE. Example with
                            ' egg temperatures 10, 12, 14 and proportions 1.0, 0.9, 0.5: three
                            ' days at 9, 15, 15 give 1.0 × 0.5 × 0.5 = 0.25.
                            For lngLife = lngSpn To (lngSpn + Convert.ToInt32(dtEmergence.Rows(lngSpn)(mk_sTblColDaysToEmerge)) - 1)
                                fTemp = Convert.ToSingle(dtEmergence.Rows(lngLife)(mk_sTblColWaterTemp))

                                ' EggDef must be sorted by ascending Temperature: below the first
                                ' entry the first proportion is used, and at or above the last
                                ' entry the last proportion is used.
                                If fTemp < Convert.ToSingle(EggDef.Rows(0)("Temperature")) Then
                                    fEggSurvivalDaily = fEggSurvivalDaily * Convert.ToSingle(EggDef.Rows(0)("SurvivingProportion"))
                                ElseIf fTemp >= Convert.ToSingle(EggDef.Rows(EggDef.Rows.Count - 1)("Temperature")) Then
                                    fEggSurvivalDaily = fEggSurvivalDaily * Convert.ToSingle(EggDef.Rows(EggDef.Rows.Count - 1)("SurvivingProportion"))
                                Else
                                    ' Between entries, the pair with lower ≤ fTemp < upper is
                                    ' found, and Interpolate receives the upper and lower
                                    ' proportions and temperatures together with fTemp; nRow + 1
                                    ' stays in range because fTemp is below the last temperature
                                    ' in this branch.
                                    For nRow = 0 To EggDef.Rows.Count - 1
                                        If fTemp >= Convert.ToSingle(EggDef.Rows(nRow)("Temperature")) AndAlso
                                            fTemp < Convert.ToSingle(EggDef.Rows(nRow + 1)("Temperature")) Then
                                            fEggSurvivalDaily = fEggSurvivalDaily * Interpolate(Convert.ToSingle(EggDef.Rows(nRow + 1)("SurvivingProportion")),
                                                                                       Convert.ToSingle(EggDef.Rows(nRow)("SurvivingProportion")),
                                                                                       Convert.ToSingle(EggDef.Rows(nRow + 1)("Temperature")),
                                                                                       Convert.ToSingle(EggDef.Rows(nRow)("Temperature")), fTemp)
                                            Exit For

                                        End If

                                    Next

                                End If


                            Next
                            ' The year's sums use the spawning row's own weight and temperature,
                            ' not the temperatures of the later incubation days.
                            fEggtoFrySurvivalWYA = fEggtoFrySurvivalWYA + fEggSurvivalDaily * Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWeight))
                            fAverageTemp = fAverageTemp + Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWaterTemp)) * Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWeight))
                            fWeightSumWYA = fWeightSumWYA + Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWeight))
                            ' A row without a WUA proportion still adds to the weight sum but not
                            ' to the WUA total, which lowers the weighted WUA mean.
                            If Not dtEmergence.Rows(lngSpn)(mk_sTblColWUAProp).Equals(DBNull.Value) Then
                                fAveWUAWtd = fAveWUAWtd + Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWeight)) * Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWUAProp))
                            End If
                            fsRow.WaterYear = Convert.ToInt32(dtEmergence.Rows(lngSpn)(mk_sTblColWaterYear))
                            fsRow.Date = Convert.ToDateTime(dtEmergence.Rows(lngSpn)(mk_sTblColSpawnDate))

                            nDaysToEmerge = Convert.ToInt32(dtEmergence.Rows(lngSpn)(mk_sTblColDaysToEmerge))
                            ' Emergence is the spawn date plus DaysToEmerge, e.g. a spawn on day 1
                            ' with 50 days emerges on day 51; this date also becomes the window
                            ' for later unweighted rows.
                            dateEmerge = DateAdd(DateInterval.Day, nDaysToEmerge, fsRow.Date)
                            dateLastEmerge = dateEmerge
                            fsRow.IsLifeHistoryRollup = False
                            fsRow.Weight = Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWeight))
                            fsRow.WaterTempC = Convert.ToSingle(dtEmergence.Rows(lngSpn)(mk_sTblColWaterTemp))
                            fsRow.Survival = fEggSurvivalDaily
                            ' Daily thresholds apply to per-spawning survival.
                            fsRow.ColorID = AssignCategory(MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good,
                                                           fEggSurvivalDaily, True)
                            fsRow.EmergenceDate = dateEmerge

                            output.Add(fsRow)
                        End If
                    End If
                Next
                ' The location's last water year is closed here, as a change of water year closes the
                ' ones before it, so it is written under its own location.
                If Not EMath.IsEqual(1.0, fWeightSumWYA, 0.00001) Then
                    fEggtoFrySurvivalWYA = fEggtoFrySurvivalWYA / fWeightSumWYA
                    fAveWUAWtd = fAveWUAWtd / fWeightSumWYA
                    fAverageTemp = fAverageTemp / fWeightSumWYA
                End If
                If (nWY_Check > 0 AndAlso fAveWUAWtd > 0.0) Then
                    fsRow.WaterYear = nWY_Check
                    fsRow.Date = DateSerial((nWY_Check - 1), 10, 1)
                    fsRow.IsLifeHistoryRollup = True
                    fsRow.Weight = fAveWUAWtd
                    fsRow.WaterTempC = fAverageTemp
                    fsRow.Survival = fEggtoFrySurvivalWYA
                    fsRow.ColorID = AssignCategory(MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good, fEggtoFrySurvivalWYA, False)
                    fsRow.EmergenceDate = Nothing
                    output.Add(fsRow)
                End If
                ' Reset so that the next location's first water-year change writes no rollup from
                ' this location's leftover sums, which are then cleared.
                nWY_Check = 0

            Next

            ' Rows from all locations are saved in one call, then the buffer is cleared and the
            ' database-side rollup runs for this run and PMID.
            output.WriteToDB()

            output.EggFrySurvivalOutput.Tables(0).Clear()
            DataMaster.EggSurvivalRollup(RunID, PMID)

            Return eRUN_OUTCOME.SUCCESS

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return eRUN_OUTCOME.FAILURE
    End Function

    ''' <summary>
    ''' Maps a survival value to Bad, OK or Good against the day or season thresholds without ever
    ''' raising the given category. At or below the OK/Bad value the result is Bad; at or below the
    ''' Good/OK value it is OK unless the input was Bad; above that, Bad or OK is kept and otherwise
    ''' the result is Good. NaN, infinity or an Undefined input give Undefined. Example with season
    ''' thresholds 0.3 and 0.6, called with Good: 0.3 gives Bad, 0.45 gives OK and 0.61 gives Good.
    ''' </summary>
    Private Function AssignCategory _
       (ByRef CurrentCategory As MUtilitiesGeneral.enumSummaryOut_ThresholdColors, ByRef fSurvival As Single,
       ByVal bDaily As Boolean) _
   As MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        'pass the current category (or the default color for that category)
        'pass the survival value and whether it is a daily or a season value
        'returns the color code for the category
        Try
            Dim dfGoodOKTransValue As Single
            Dim dfOKBadTransValue As Single

            If bDaily Then
                'Set the rules based on the Survival Patameter 
                dfGoodOKTransValue = DayGoodOK
                dfOKBadTransValue = DayOKBad
            Else
                'Set the rules based on the Cumulative Survival 
                dfGoodOKTransValue = SeasonGoodOK

                dfOKBadTransValue = SeasonOKBad
            End If

            If Not Single.IsNaN(fSurvival) AndAlso Not Single.IsInfinity(fSurvival) AndAlso Not _
                CurrentCategory = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Undefined Then

                    If fSurvival <= dfOKBadTransValue Then

                        Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad

                    ElseIf fSurvival <= dfGoodOKTransValue Then

                        'if the WUA proportion was Good then demote it to OK

                        If CurrentCategory = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad Then

                            Return CurrentCategory

                        Else

                            Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.OK

                        End If

                    ElseIf fSurvival > dfGoodOKTransValue Then

                        'If the WUA proportion was Bad or OK then preseve it 
                        'and set all Good to the highest reported category.

                        If CurrentCategory = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad Or _
                            CurrentCategory = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.OK Then

                            Return CurrentCategory

                        Else

                            Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good

                        End If

                    End If

            End If

            Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Undefined
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Undefined
        End Try
    End Function

#End Region

#End Region

End Class
