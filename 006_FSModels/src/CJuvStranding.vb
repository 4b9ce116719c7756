' Computes juvenile stranding losses for each location and day from flow-derived daily proportions
' lost and an emergence or juvenile distribution. It classifies the losses against daily and
' annual thresholds and saves them in one table per run, with daily rows plus one rollup row per
' water year. The constructor keeps the flow data source and records in the scenario details which
' data instance and threshold set the run uses. Run, the IFSModel entry point, and RunByCohort
' follow the same path: clear prior results, read the thresholds, loop over locations with a
' fallback distribution, fetch flows, build rows and save through JuvStrandingSave.
Imports System
Imports System.Data
Imports DataMaster
Imports PhysicalModels

''' <summary>
''' Members used below but not declared here, such as RunID, PMID, SpeciesID, FSLocations,
''' RearingDuration, the distribution lookups and m_DataMaster, are inherited.
''' </summary>
Public Class CJuvStranding
    Inherits CCSBase
    Implements IFSModel

    Protected Const mk_sTblWUAData As String = "WUAData"
    ''' <summary>
    ''' Used both as the table name requested from JuvStrandingData and as the key for reading that
    ''' table back from the returned DataSet.
    ''' </summary>
    Protected Const mk_sTblThresholds As String = "Thresholds"
    ''' <summary>
    ''' Column names shared by the output tables of both run methods; Run's Merge also matches
    ''' dcopy1 columns to dtOutput by these names, so a rename affects both sides.
    ''' </summary>
    Public Const mk_sTblColOutLocID As String = "LocationID"
    Public Const mk_sTblColOutDate As String = "Date"
    Public Const mk_sTblColOutLifeHist As String = "IsLifeHistRollup"
    Public Const mk_sTblColOutWaterYear As String = "WaterYear"
    Public Const mk_sTblColOutFlow As String = "Flow"
    Public Const mk_sTblColOutWeight As String = "Weight"
    Public Const mk_sTblColOutPotLost As String = "PotentialLost"
    Public Const mk_sTblColOutCumPM As String = "CumulativePM"
    Public Const mk_sTblColOutColorID As String = "ColorID"

    ''' <summary>
    ''' Flow source set once by the constructor and queried per location with FlowsForReach by both
    ''' run methods.
    ''' </summary>
    Private m_oCSFlowData As CCSFlowData
    Private m_dtWUAValues As DataTable

    ''' <summary>
    ''' Reads the first row of this run's juvenile stranding data to learn the threshold set and
    ''' data instance, then records the WUA instance and then the threshold in dtScenarioDetails.
    ''' Exceptions are logged through ProcessException and not rethrown. m_oCSFlowData is assigned
    ''' before any lookup, so it is set even when the lookup fails.
    ''' </summary>
    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As Date, ByVal dateSimEnd As Date, ByVal nPMID As DataMaster.DataMaster.enumPMID, ByRef oFlowsIn As PhysicalModels.Flow, ByRef oWaterTempsIn As PhysicalModels.WaterTemperature, ByRef oCSFlowData As CCSFlowData, ByRef dtScenarioDetails As Data.DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, oFlowsIn, oWaterTempsIn, dtScenarioDetails)

        Try
            m_oCSFlowData = oCSFlowData

            Dim nDataInstanceID As Integer
            Dim nThresholdID As Integer

            'get the data instance used for WUA
            Dim dsTemp As DataSet = Me.DataMaster.JuvStrandingData(nRunID, nPMID, "TmpTable")
            Dim dtTemp As DataTable = dsTemp.Tables("TmpTable").Copy

            ' Only row 0 is read; an empty table throws here and goes to the Catch, so neither
            ' detail is documented.
            nThresholdID = Convert.ToInt32(dtTemp.Rows(0).Item("ThresholdID"))
            nDataInstanceID = Convert.ToInt32(dtTemp.Rows(0).Item("DataInstanceID"))

            'document data instance used
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, nPMID, Global.DataMaster.DataMaster.enumMetaDataType.wua, nDataInstanceID, _
                                True, False)

            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(nPMID), Global.DataMaster.DataMaster.enumMetaDataType.threshold, nThresholdID, _
                                             False, True)

            dsTemp.Dispose()
            dtTemp.Dispose()
            dsTemp = Nothing
            dtTemp = Nothing

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)

        End Try
    End Sub

    ''' <summary>
    ''' Status text reported around a run; both messages include the PMID so runs for different PMs
    ''' can be told apart.
    ''' </summary>
    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running Juvenile Stranding Model for PMID = " & Me.PMID.ToString & "..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Juvenile Stranding Model Finished for PMID = " & Me.PMID.ToString
        End Get
    End Property

    ''' <summary>
    ''' Record layout for one WUA rearing output row: output columns plus RunID, SpeciesID and a WUA
    ''' area in square feet.
    ''' </summary>
    Public Structure SFSOutWUARearing
        Public RunID As Integer
        Public LocationID As Integer
        Public SpeciesID As Integer
        Public DateOut As Date
        Public IsLifeHistoryRollup As Boolean
        Public WaterYear As Integer
        Public Weight As Single
        Public WUA_SqFt As Single
        Public ColorID As MUtilitiesGeneral.enumSummaryOut_ThresholdColors
    End Structure

    ''' <summary>
    ''' Runs the suitability version of the model
    ''' </summary>
    Public Overloads Function RunByCohort() As CFSBase.eRUN_OUTCOME
        ' Walks each location's flow days in date order alongside its emergence distribution and
        ' keeps a rolling ProportionLost sum over the next RearingDuration days. On a day that
        ' matches an emergence date, the emergence Weight times that window sum is the weighted
        ' loss. This loss is colored with the daily thresholds and summed per water year for the
        ' annual rollup row.
        Try
            Dim oTableData As DataSet
            Dim dtData As DataTable
            Dim dtEmerge As DataTable
            Dim dtFlow As DataTable
            Dim dtThresholds As DataTable
            Dim dtOutput As DataTable
            Dim nLossColor As Integer
            Dim nThreshAnnGoodOk As Single
            Dim nThreshAnnOkBad As Single
            Dim nThreshGoodOk As Single
            Dim nThreshOkBad As Single
            Dim nRetVal As Integer
            Dim rowData As DataRow
            Dim dateStartFlowDay1 As Date
            Dim dateStartStrandTest As Date
            Dim dateEmerge As Date
            Dim nCohortTolerance As Single

            'delete any data from a prior run in the database
            m_DataMaster.JuvStrandingDelete(Me.RunID, Me.SpeciesID)

            'get the locations to process
            dtData = FSLocations
            ' Prior results were already deleted above, so an empty location list returns enum
            ' value 0 and leaves nothing stored for this run and species.
            If dtData.Rows.Count <= 0 Then Return CType(0, eRUN_OUTCOME)

            'get WTARearing Data
            oTableData = m_DataMaster.JuvStrandingData(Me.RunID, Me.PMID, mk_sTblThresholds)
            ' A missing DataSet or an empty thresholds table fails the run before any output is
            ' built.
            If oTableData Is Nothing Then Return eRUN_OUTCOME.FAILURE
            dtThresholds = oTableData.Tables(mk_sTblThresholds)

            If dtThresholds.Rows.Count <= 0 Then Return eRUN_OUTCOME.FAILURE

            'thresholds for human activity
            nThreshGoodOk = Convert.ToSingle(dtThresholds.Rows(0).Item("DayGoodOk"))
            ' Day thresholds classify single-day values and Annual thresholds classify water-year
            ' sums. In both cases a value at or below GoodOk is green, at or below OkBad yellow,
            ' otherwise red, so GoodOk is expected to be no larger than OkBad.
            nThreshOkBad = Convert.ToSingle(dtThresholds.Rows(0).Item("DayOkBad"))

            'thresholds for on river salmon
            nThreshAnnGoodOk = Convert.ToSingle(dtThresholds.Rows(0).Item("AnnualGoodOk"))
            nThreshAnnOkBad = Convert.ToSingle(dtThresholds.Rows(0).Item("AnnualOkBad"))

            ' Column order matters: the positional Rows.Add calls below fill these eight columns
            ' in this order.
            dtOutput = New DataTable("JuvStrandingOutput")
            dtOutput.Columns.Add(mk_sTblColOutLocID, GetType(Integer))
            dtOutput.Columns.Add(mk_sTblColOutDate, GetType(Date))
            dtOutput.Columns.Add(mk_sTblColOutLifeHist, GetType(Boolean))
            dtOutput.Columns.Add(mk_sTblColOutWaterYear, GetType(Integer))
            dtOutput.Columns.Add(mk_sTblColOutFlow, GetType(Single))
            dtOutput.Columns.Add(mk_sTblColOutWeight, GetType(Single))
            dtOutput.Columns.Add("ProportionStranded", GetType(Single))
            dtOutput.Columns.Add(mk_sTblColOutColorID, GetType(Integer))

            nCohortTolerance = Convert.ToSingle(dtData.Rows(0).Item(mk_sColRMUp))
            'step through each reach
            For Each rowData In dtData.Rows
                Dim nLocationID As Integer = Convert.ToInt32(rowData(mk_sTblColOutLocID))
                Dim nTolerance As Single = Convert.ToSingle(rowData(mk_sColRMTolerance))
                Dim nFrecLifeHistory As Single
                ' The location-specific emergence distribution is tried first; if it returns no
                ' rows the general one is used, and the location is skipped when both are empty.
                nRetVal = Me.EmergenceDistribution(nLocationID, dtEmerge)
                If nRetVal <= 0 Then
                    'no distribution for this location
                    nRetVal = EmergenceDistribution(dtEmerge)
                    If nRetVal <= 0 Then
                        Continue For
                    End If
                    nFrecLifeHistory = Convert.ToSingle(rowData.Item(mk_sColRMUp))
                End If

                nCohortTolerance = Convert.ToSingle(rowData.Item(mk_sColRMUp))
                ' Locations with no flow rows are skipped and get no output rows at all.
                nRetVal = m_oCSFlowData.FlowsForReach(nLocationID, nTolerance, dtFlow)
                If nRetVal <= 0 Then
                    Continue For
                End If

                ' Flow rows and emergence rows are both walked forward by index only, so both
                ' tables must be sorted ascending by date for the merge below to find matches.
                Dim rowFlow As Integer = 0
                dateStartFlowDay1 = Convert.ToDateTime(dtFlow.Rows(0).Item(mk_sTblColOutDate))
                'place to start looking to determine if a matching record exists in dtEmerge
                Dim rowEmergeStart As Integer = 0
                ' Both water-year trackers start at the first flow day's water year, so the first
                ' rollup can trigger only once an emergence match reports a different year.
                Dim nLastWY As Integer = MUtilitiesGeneral.WaterYearFromDate(dateStartFlowDay1)
                Dim nEmergeWY As Integer = nLastWY

                ' Per-water-year running sum of weighted daily losses; the rollup row is written
                ' only if at least one emergence day was matched in that year.
                Dim nWeightedDailyFraction_Sum As Double = 0
                Dim nWeight As Double

                'number of emergence days found in the current water year
                Dim nCountDaysBelowTolerance As Integer = 0
                'first row of the rearing window in dtFlow
                Dim rowWindowStart As Integer = 0
                'sum of the proportion lost over the rearing window
                Dim nWindowLostSum As Double = 0
                'number of days in the rearing window
                Dim nWindowDays As Integer = 0
                ' Set the first time the emergence pointer stops, so dateStartStrandTest keeps the
                ' first emergence date on or after the first flow day.
                Dim bFoundFirstEmerge As Boolean = False
                Dim bFoundMatchingReachEmergeDate As Boolean

                While rowFlow < dtFlow.Rows.Count
                    'start of simulation day
                    dateStartFlowDay1 = Convert.ToDateTime(dtFlow.Rows(rowFlow).Item(mk_sTblColOutDate))
                    bFoundMatchingReachEmergeDate = False
                    'look for a matching record in dtEmerge.
                    While rowEmergeStart < dtEmerge.Rows.Count
                        dateEmerge = Convert.ToDateTime(dtEmerge.Rows(rowEmergeStart).Item(mk_sTblColEmergeDate))
                        If dateEmerge >= dateStartFlowDay1 Then
                            If dateEmerge = dateStartFlowDay1 Then
                                'match found
                                bFoundMatchingReachEmergeDate = True
                                ' nEmergeWY changes only on matching days, so a new water year is
                                ' noticed on its first matched emergence date, not on its first
                                ' flow day.
                                nEmergeWY = Convert.ToInt32(dtEmerge.Rows(rowEmergeStart).Item("WaterYear"))
                            End If
                            If bFoundFirstEmerge Then
                                Exit While
                            End If
                            dateStartStrandTest = dateEmerge
                            bFoundFirstEmerge = True
                            Exit While
                        End If
                        rowEmergeStart += 1
                    End While 'rowEmerge

                    'the water year has changed so write the annual rollup and restart the totals
                    If nEmergeWY <> nLastWY Then
                        ' The finished year's rollup is written before today's daily row, dated at
                        ' that year's first strand-test date, with no flow and Weight 1.0.
                        If nCountDaysBelowTolerance > 0 Then
                            If nWeightedDailyFraction_Sum <= nThreshAnnGoodOk Then
                                nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
                            ElseIf nWeightedDailyFraction_Sum <= nThreshAnnOkBad Then
                                nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
                            Else
                                nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
                            End If
                            dtOutput.Rows.Add(nLocationID, dateStartStrandTest, True, nLastWY, Nothing, 1.0, nWeightedDailyFraction_Sum, nLossColor)
                        End If
                        nLastWY = nEmergeWY
                        ' The next year's rollup will be dated at today's emergence date.
                        dateStartStrandTest = dateEmerge
                        nWeightedDailyFraction_Sum = 0
                        nCountDaysBelowTolerance = 0
                    End If

                    'drop the days before today from the rearing window
                    While rowWindowStart < rowFlow
                        ' The window covers rows rowWindowStart up to rowWindowStart + nWindowDays
                        ' - 1, and nWindowLostSum is their ProportionLost total, updated
                        ' incrementally instead of re-summed each day.
                        nWindowLostSum -= Convert.ToDouble(dtFlow.Rows(rowWindowStart).Item("ProportionLost"))
                        nWindowDays -= 1
                        rowWindowStart += 1
                    End While

                    'add the days within the rearing duration from today
                    While rowWindowStart + nWindowDays < dtFlow.Rows.Count AndAlso DateDiff(DateInterval.Day, dateStartFlowDay1, Convert.ToDateTime(dtFlow.Rows(rowWindowStart + nWindowDays).Item(mk_sTblColOutDate))) < RearingDuration
                        ' Rows dated fewer than RearingDuration days after today join the window.
                        ' Example with RearingDuration 3 and daily ProportionLost 0.1, 0.2, 0.0,
                        ' 0.3: day 1 sums 0.1 + 0.2 + 0.0 = 0.3; on day 2 the first row leaves and
                        ' the fourth joins, giving 0.5. Date gaps shorten the window because the
                        ' test counts calendar days, not rows.
                        nWindowLostSum += Convert.ToDouble(dtFlow.Rows(rowWindowStart + nWindowDays).Item("ProportionLost"))
                        nWindowDays += 1
                    End While

                    Dim nFlow As Single = Convert.ToSingle(dtFlow.Rows(rowFlow).Item("FlowAvg"))

                    If bFoundMatchingReachEmergeDate Then
                        ' rowEmergeStart still points at the matched row because the search loop
                        ' exits without advancing on a match.
                        nWeight = Convert.ToDouble(dtEmerge.Rows(rowEmergeStart).Item("Weight"))
                        ' Example: Weight 0.05 and a window sum of 0.4 give 0.02, which is
                        ' compared with DayGoodOk and DayOkBad; the row stores the unweighted
                        ' window sum with that color.
                        Dim nWeightedDailyFraction As Double = nWeight * nWindowLostSum

                        If nWeightedDailyFraction <= nThreshGoodOk Then
                            nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
                        ElseIf nWeightedDailyFraction <= nThreshOkBad Then
                            nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
                        Else
                            nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
                        End If

                        dtOutput.Rows.Add(nLocationID, dateStartFlowDay1, False, nLastWY, nFlow, nWeight,
                                         nWindowLostSum, nLossColor)
                        nWeightedDailyFraction_Sum += nWeightedDailyFraction
                        ' Counts matched emergence days since the last rollup; reset when the
                        ' water year changes.
                        nCountDaysBelowTolerance += 1
                    Else
                        'no emergence on this day so there is no weight to test
                        dtOutput.Rows.Add(nLocationID, dateStartFlowDay1, False, nLastWY, nFlow, Nothing, nWindowLostSum, MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable)
                    End If

                    rowFlow += 1
                End While

                ' Writes the rollup for the last water year reached at this location, which the
                ' day loop never closes itself.
                If nCountDaysBelowTolerance > 0 Then
                    If nWeightedDailyFraction_Sum <= nThreshAnnGoodOk Then
                        nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
                    ElseIf nWeightedDailyFraction_Sum <= nThreshAnnOkBad Then
                        nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
                    Else
                        nLossColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
                    End If
                    dtOutput.Rows.Add(nLocationID, dateStartStrandTest, True, nLastWY, Nothing, 1.0, nWeightedDailyFraction_Sum, nLossColor)
                End If
            Next

            'Write Output
            If dtOutput.Rows.Count > 0 Then
                ' When every location was skipped nothing is saved, and the prior results deleted
                ' at the start stay gone.
                nRetVal = m_DataMaster.JuvStrandingSave(Me.RunID, Me.PMID, Me.SpeciesID, dtOutput)
            End If

            Return eRUN_OUTCOME.SUCCESS

        Catch ex As Exception
            ' Any exception is logged and the method falls through to return FAILURE.
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)

        End Try

        Return eRUN_OUTCOME.FAILURE

    End Function

    ''' <summary>
    ''' Runs the deterministic version of IFIM
    ''' </summary>
    Public Overloads Function Run() As CFSBase.eRUN_OUTCOME Implements IFSModel.Run
        ' Spreads each distribution row's cohort weight over the following RearingDuration days as
        ' a shrinking cohort. Each day, the amount still present times that day's ProportionLost
        ' is lost and removed, and a day's LostOnDay sums the losses of all cohorts present on it.
        ' Daily rows come from a reshaped copy of the juvenile distribution merged into dtOutput,
        ' while annual rollup rows are added directly.
        Try
            Dim oTableData As DataSet
            Dim dtData As DataTable
            Dim dtFlow As DataTable
            Dim dtThresholds As DataTable
            Dim dtOutput As DataTable
            Dim nAnnualColor As Integer
            Dim nThreshAnnGoodOk As Single
            Dim nThreshAnnOkBad As Single
            Dim nThreshGoodOk As Single
            Dim nThreshOkBad As Single
            Dim nRetVal As Integer
            Dim rowData As DataRow
            Dim colNew As DataColumn
            Dim dtJuvDist As DataTable
            Dim nCohortTolerance As Single
            Dim nLocationID As Integer
            Dim nLostOnDay As Double

            'delete any data from a prior run in the database
            m_DataMaster.JuvStrandingDelete(Me.RunID, Me.SpeciesID)

            'get the locations to process
            dtData = FSLocations
            If dtData.Rows.Count <= 0 Then Return CType(0, eRUN_OUTCOME)

            'get WTARearing Data
            oTableData = m_DataMaster.JuvStrandingData(Me.RunID, Me.PMID, mk_sTblThresholds)
            If oTableData Is Nothing Then Return eRUN_OUTCOME.FAILURE
            dtThresholds = oTableData.Tables(mk_sTblThresholds)

            If dtThresholds.Rows.Count <= 0 Then Return eRUN_OUTCOME.FAILURE

            'thresholds for human activity
            nThreshGoodOk = Convert.ToSingle(dtThresholds.Rows(0).Item("DayGoodOk"))
            nThreshOkBad = Convert.ToSingle(dtThresholds.Rows(0).Item("DayOkBad"))

            'thresholds for on river salmon
            nThreshAnnGoodOk = Convert.ToSingle(dtThresholds.Rows(0).Item("AnnualGoodOk"))
            nThreshAnnOkBad = Convert.ToSingle(dtThresholds.Rows(0).Item("AnnualOkBad"))

            dtOutput = New DataTable("JuvStrandingOutput")

            ' dtOutput takes the nine-column layout whose names the reshaped dcopy1 must match for
            ' Merge.
            SetupOutputTable(dtOutput)

            nCohortTolerance = Convert.ToSingle(dtData.Rows(0).Item(mk_sColRMUp))
            'step through each reach
            For Each rowData In dtData.Rows
                nLocationID = Convert.ToInt32(rowData(mk_sTblColOutLocID))
                Dim nTolerance As Single = Convert.ToSingle(rowData(mk_sColRMTolerance))
                Dim nFrecLifeHistory As Single

                ' Same fallback as RunByCohort: the location-specific juvenile distribution first,
                ' then the general one, otherwise the location is skipped.
                nRetVal = JuvenileDistribution(nLocationID, dtJuvDist)
                If nRetVal <= 0 Then
                    nRetVal = JuvenileDistribution(dtJuvDist)
                    If nRetVal <= 0 Then
                        Continue For 'nothing to process for this reach.
                    End If
                    nFrecLifeHistory = Convert.ToSingle(rowData.Item(mk_sColRMUp))
                End If

                nCohortTolerance = Convert.ToSingle(rowData.Item(mk_sColRMUp))

                ' All reshaping is done on this copy, leaving dtJuvDist itself unchanged.
                Dim dcopy1 As DataTable = dtJuvDist.Copy

                'get flows for this location
                nRetVal = m_oCSFlowData.FlowsForReach(nLocationID, nTolerance, dtFlow)
                If nRetVal <= 0 Then
                    Continue For
                End If

                ' The source Weight is renamed so a new Weight column can accumulate the cohort
                ' amount present each day. Columns added with a DefaultValue fill the existing
                ' rows, so every row starts with this LocationID, IsLifeHistRollup False, Weight
                ' 0, CumulativePM 0 and LostOnDay 0. Flow and PotentialLost start as DBNull, and
                ' DBNull in PotentialLost later means that day's flow has not been looked up yet.
                dcopy1.Columns("Weight").ColumnName = "WeightNoLoss"
                colNew = New DataColumn(mk_sTblColOutLocID, GetType(Integer))
                colNew.DefaultValue = nLocationID
                dcopy1.Columns.Add(colNew)
                dcopy1.Columns(mk_sTblColOutLocID).SetOrdinal(0)
                dcopy1.Columns(mk_sTblColEmergeDate).ColumnName = mk_sTblColOutDate
                colNew = New DataColumn(mk_sTblColOutLifeHist, GetType(Boolean))
                colNew.DefaultValue = False
                dcopy1.Columns.Add(colNew)
                dcopy1.Columns(mk_sTblColOutLifeHist).SetOrdinal(2)
                dcopy1.Columns.Add(mk_sTblColOutFlow, GetType(Double))
                dcopy1.Columns(mk_sTblColOutFlow).SetOrdinal(4)
                colNew = New DataColumn(mk_sTblColOutWeight, GetType(Double))
                colNew.DefaultValue = 0.0
                dcopy1.Columns.Add(colNew)
                dcopy1.Columns(mk_sTblColOutWeight).SetOrdinal(5)
                'Add a couple more
                dcopy1.Columns.Add(mk_sTblColOutPotLost, GetType(Double))
                dcopy1.Columns(mk_sTblColOutPotLost).SetOrdinal(6)
                colNew = New DataColumn(mk_sTblColOutCumPM, GetType(Double))
                colNew.DefaultValue = 0.0
                dcopy1.Columns.Add(colNew)
                dcopy1.Columns(mk_sTblColOutCumPM).SetOrdinal(7)
                dcopy1.Columns.Add(mk_sTblColOutColorID, GetType(Integer))
                dcopy1.Columns(mk_sTblColOutColorID).SetOrdinal(8)
                'Add a temp one
                colNew = New DataColumn("LostOnDay", GetType(Double))
                colNew.DefaultValue = 0.0
                dcopy1.Columns.Add(colNew)

                Dim rowFlow As Integer = 0
                ' Reads row 0, so the distribution must have at least one row; an empty one raises
                ' an exception that the Catch turns into FAILURE.
                Dim nEmergeWY As Integer = Convert.ToInt32(dcopy1.Rows(0).Item(mk_sTblColOutWaterYear))
                Dim thisDate As Date = Convert.ToDateTime(dcopy1.Rows(0).Item(mk_sTblColOutDate))
                Dim lastStrandDate As Date = thisDate
                ' Running total of LostOnDay within the current water year, written to each row's
                ' CumulativePM and to the rollup row.
                Dim cumProportionStranded As Double = 0

                Dim tempWaterYear As Integer
                Dim Weight_PotentialAmountLostToday As Double
                Dim thisWeightedDailyFraction As Double
                Dim nMaxRecord As Integer

                'Note dcopy1 has all data needed for output in single table.
                For rowCopy1 As Integer = 0 To dcopy1.Rows.Count - 1
                    thisDate = Convert.ToDateTime(dcopy1.Rows(rowCopy1)(mk_sTblColOutDate))
                    tempWaterYear = Convert.ToInt32(dcopy1.Rows(rowCopy1)(mk_sTblColOutWaterYear))
                    ' On a water-year change the finished year's rollup row goes straight into
                    ' dtOutput, the total resets, and rowFlow rewinds to 0 so the flow scan
                    ' restarts from the first flow row.
                    If tempWaterYear <> nEmergeWY Then
                        If cumProportionStranded <= nThreshAnnGoodOk Then
                            nAnnualColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
                        ElseIf cumProportionStranded <= nThreshAnnOkBad Then
                            nAnnualColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
                        Else
                            nAnnualColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
                        End If
                        dtOutput.Rows.Add(nLocationID, lastStrandDate, True, nEmergeWY, DBNull.Value, 1.0, DBNull.Value, cumProportionStranded, nAnnualColor)
                        nEmergeWY = tempWaterYear
                        lastStrandDate = thisDate
                        cumProportionStranded = 0
                        rowFlow = 0
                    End If

                    'Loss Today is the potential loss today * weight.
                    Weight_PotentialAmountLostToday = Convert.ToDouble(dcopy1.Rows(rowCopy1).Item(mk_sTblColCohortWeight))
                    ' Only rows with a positive cohort weight start a cohort; rows with zero
                    ' weight are still colored from losses spilled in by earlier cohorts.
                    If Weight_PotentialAmountLostToday > 0 Then
                        'Do look ahead over the rearing duration
                        nMaxRecord = Math.Min(RearingDuration, dcopy1.Rows.Count - rowCopy1) - 1
                        ' nMaxRecord caps the look-ahead at RearingDuration days and at the last
                        ' row. Row rowCopy1 + pmTotalRest is paired with date thisDate +
                        ' pmTotalRest, so the distribution must hold one row per consecutive day.
                        For pmTotalRest As Integer = 0 To nMaxRecord
                            thisWeightedDailyFraction = 0
                            ' Each day's ProportionLost and FlowAvg are looked up once and cached
                            ' in PotentialLost and Flow, and later cohorts reuse them. If no flow
                            ' row has that exact date, the fraction stays 0 and the cell stays
                            ' DBNull.
                            If dcopy1.Rows(rowCopy1 + pmTotalRest).Item("PotentialLost").Equals(System.DBNull.Value) Then
                                ' rowFlow only moves forward, so this scan stays linear as long as
                                ' each day needed is not earlier than the last one found.
                                While (rowFlow < dtFlow.Rows.Count)
                                    Dim dateTemp As Date = Convert.ToDateTime(dtFlow.Rows(rowFlow).Item(mk_sTblColOutDate))
                                    If dateTemp >= thisDate.AddDays(pmTotalRest) Then
                                        If dateTemp = thisDate.AddDays(pmTotalRest) Then
                                            'match
                                            thisWeightedDailyFraction = Convert.ToDouble(dtFlow.Rows(rowFlow).Item("ProportionLost"))
                                            dcopy1.Rows(rowCopy1 + pmTotalRest).Item("PotentialLost") = thisWeightedDailyFraction
                                            dcopy1.Rows(rowCopy1 + pmTotalRest).Item(mk_sTblColOutFlow) = dtFlow.Rows(rowFlow).Item("FlowAvg")
                                        End If
                                        Exit While
                                    End If
                                    rowFlow = rowFlow + 1
                                End While
                            Else
                                thisWeightedDailyFraction = Convert.ToDouble(dcopy1.Rows(rowCopy1 + pmTotalRest).Item("PotentialLost"))
                            End If

                            ' Weight accumulates the amount of every cohort still present on that
                            ' day, before that day's loss is taken.
                            dcopy1.Rows(rowCopy1 + pmTotalRest).Item("Weight") = Convert.ToDouble(dcopy1.Rows(rowCopy1 + pmTotalRest).Item("Weight")) + Weight_PotentialAmountLostToday
                            ' Example: cohort weight 0.1 with ProportionLost 0.2 then 0.5. Day 0
                            ' loses 0.02, leaving 0.08; day 1 loses 0.04, leaving 0.04. LostOnDay
                            ' gets 0.02 and 0.04 from this cohort.
                            thisWeightedDailyFraction = thisWeightedDailyFraction * Weight_PotentialAmountLostToday
                            dcopy1.Rows(rowCopy1 + pmTotalRest).Item("LostOnDay") = Convert.ToDouble(dcopy1.Rows(rowCopy1 + pmTotalRest).Item("LostOnDay")) + thisWeightedDailyFraction
                            Weight_PotentialAmountLostToday = Weight_PotentialAmountLostToday - thisWeightedDailyFraction
                        Next
                    End If

                    ' This row's LostOnDay is complete here, since only cohorts starting on this
                    ' or earlier rows can add to it and all of them have been processed.
                    nLostOnDay = Convert.ToDouble(dcopy1.Rows(rowCopy1).Item("LostOnDay"))
                    ' Daily coloring uses the Good, Ok and Bad values with the same at-or-below
                    ' rule as the annual colors.
                    If nLostOnDay <= nThreshGoodOk Then
                        dcopy1.Rows(rowCopy1)(mk_sTblColOutColorID) = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good
                    ElseIf nLostOnDay <= nThreshOkBad Then
                        dcopy1.Rows(rowCopy1)(mk_sTblColOutColorID) = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Ok
                    Else
                        dcopy1.Rows(rowCopy1)(mk_sTblColOutColorID) = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad
                    End If

                    cumProportionStranded = cumProportionStranded + nLostOnDay
                    dcopy1.Rows(rowCopy1).Item("CumulativePM") = cumProportionStranded
                Next

                'create the coloring
                If cumProportionStranded <= nThreshAnnGoodOk Then
                    nAnnualColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
                ElseIf cumProportionStranded <= nThreshAnnOkBad Then
                    nAnnualColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
                Else
                    nAnnualColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
                End If

                'finally add the last record in
                dtOutput.Rows.Add(nLocationID, lastStrandDate, True, nEmergeWY, DBNull.Value, 1.0, DBNull.Value, cumProportionStranded, nAnnualColor)
                'combine into a single table.
                dcopy1.Columns.Remove(mk_sTblColCohortWeight)
                ' Drops the distribution's weight and WUA sum columns and the working columns.
                ' Merge matches columns by name and would add any unmatched column to dtOutput;
                ' the daily rows then join the rollup rows already there.
                dcopy1.Columns.Remove(mk_sTblColCohortDotWUAPropSum)
                dcopy1.Columns.Remove(mk_sTblColWUAPropSum)
                dcopy1.Columns.Remove("WeightNoLoss")
                dcopy1.Columns.Remove("LostOnDay")
                dtOutput.Merge(dcopy1)
            Next

            'Write Output
            If dtOutput.Rows.Count > 0 Then
                ' Results for all locations are saved in one call after the loop.
                nRetVal = m_DataMaster.JuvStrandingSave(Me.RunID, Me.PMID, Me.SpeciesID, dtOutput)
            End If


            Return eRUN_OUTCOME.SUCCESS

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)

        End Try

        Return eRUN_OUTCOME.FAILURE

    End Function

    ''' <summary>
    ''' Defines the nine output columns in the order the positional rollup Rows.Add calls in Run
    ''' expect; daily rows reach these columns by name through Merge.
    ''' </summary>
    Private Sub SetupOutputTable(ByRef dtOutput As DataTable)
        dtOutput.Columns.Add(mk_sTblColOutLocID, GetType(Integer))
        dtOutput.Columns.Add(mk_sTblColOutDate, GetType(Date))
        dtOutput.Columns.Add(mk_sTblColOutLifeHist, GetType(Boolean))
        dtOutput.Columns.Add(mk_sTblColOutWaterYear, GetType(Integer))
        dtOutput.Columns.Add(mk_sTblColOutFlow, GetType(Double))
        dtOutput.Columns.Add(mk_sTblColOutWeight, GetType(Double))
        dtOutput.Columns.Add(mk_sTblColOutPotLost, GetType(Double))
        dtOutput.Columns.Add(mk_sTblColOutCumPM, GetType(Double))
        dtOutput.Columns.Add(mk_sTblColOutColorID, GetType(Integer))
    End Sub

End Class
