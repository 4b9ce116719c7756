Option Explicit On
Option Strict On

Imports PhysicalModels
Imports FSModels.CFSBase
Imports DataMaster
Imports DataMaster.DataMaster
Imports DataMaster.CDataMasterBase
Imports DataMaster.MUtilitiesGeneral

''' <summary>
''' Rearing habitat model. For each location it writes one row per WUA date and one rollup row
''' per water year. RunByCohort weights a rolling window average and takes the mean for each
''' year. Run weights the day's own value and sums each year.
''' </summary>
Public Class CWUARearing
    Inherits CCSBase
    Implements IFSModel

#Region "Constants"

    Protected Const mk_sTblWUAData As String = "WUAData"
    Protected Const mk_sTblThresholds As String = "Thresholds"

#End Region

#Region "Structures"

    Public Structure SFSOutWUARearing

        Public RunID As Integer
        Public LocationID As Integer
        Public SpeciesID As Integer
        Public DateOut As Date
        Public IsLifeHistoryRollup As Boolean
        Public WaterYear As Integer
        Public Weight As Single
        Public WUA_SqFt As Single

        Public ColorID As enumSummaryOut_ThresholdColors

    End Structure

#End Region

#Region "Members"

    Dim m_dtWUAValues As DataTable


#End Region

#Region "Constructors"

    Public Sub New( _
    ByVal nRunID As Integer, _
    ByVal dateSimStart As Date, ByVal dateSimEnd As Date, _
    ByVal nPMID As enumPMID, _
    ByRef oFlowsIn As PhysicalModels.Flow, _
    ByRef oWaterTempsIn As PhysicalModels.WaterTemperature, _
    ByRef dtScenarioDetails As DataTable)

        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, oFlowsIn, oWaterTempsIn, dtScenarioDetails)

        Try
            'Add Scenario Details for WUA_Data table (and DataInstanceID) to dtScenarioDetails)
            'Add Scenario Details for WUA_Threshold table to dtScenarioDetails)
            Dim sTblThresholds As String = "TblThresholds"
            Dim sTblWUAData As String = "TblWUAData"
            Dim oDataSetWUARearingTables As DataSet = Me.DataMaster.WUARearing(nRunID, nPMID, sTblThresholds, sTblWUAData)
            Dim dtThresholds As DataTable = oDataSetWUARearingTables.Tables(sTblThresholds).Copy
            ' Row 0 of the thresholds table supplies both IDs recorded in the scenario
            ' details. An empty table throws here, and the error goes to ProcessException
            ' before any details are documented.
            Dim nDataInstanceIDWUAData As Integer = CInt(dtThresholds.Rows(0)("DataInstanceID"))
            Dim nThresholdID As Integer = CInt(dtThresholds.Rows(0)("ThresholdID"))
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, nPMID, enumMetaDataType.DataInstance, nDataInstanceIDWUAData, True, False)
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(nPMID), enumMetaDataType.Threshold, nThresholdID, False, True)
            oDataSetWUARearingTables.Dispose()
            dtThresholds.Dispose()
            oDataSetWUARearingTables = Nothing
            dtThresholds = Nothing
        Catch excError As Exception
            ProcessException(excError, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Sub

#End Region

#Region "Methods"

    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running WUA Rearing Model for PMID = " & PMID.ToString & "..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "WUA Rearing Model Finished for PMID = " & PMID.ToString
        End Get
    End Property

    ''' <summary>
    ''' Not part of IFSModel. Its output table has no cumulative column, unlike Run.
    ''' </summary>
    Public Function RunByCohort() As eRUN_OUTCOME

        Try
            'cleanup up the results for this RunID, SpeciesID, LifeSegmentID prior to running
            m_DataMaster.WUARearingDelete(RunID, SpeciesID)

            'Get the modeling locations
            Dim oLocationTable As DataTable = FSLocations

            ' Earlier results for this RunID and SpeciesID are already deleted, so any early
            ' return leaves none stored.
            If oLocationTable.Rows.Count <= 0 Then
                Return eRUN_OUTCOME.NONE
            End If


            'Get the WUA Data tables
            Dim oRearingTables As DataSet = m_DataMaster.WUARearing(m_nRunID, m_nPMID, mk_sTblThresholds, mk_sTblWUAData)

            If oRearingTables Is Nothing Then
                Return eRUN_OUTCOME.FAILURE
            End If

            Dim oThresholdsTable As DataTable = oRearingTables.Tables(mk_sTblThresholds)

            If oThresholdsTable.Rows.Count <= 0 Then
                Return eRUN_OUTCOME.FAILURE
            End If

            'Pull out the WUA thresholds
            Dim fWUA_DayThresholdGoodOk As Single = CType(oThresholdsTable.Rows(0).Item("DayGoodOk"), Single)
            Dim fWUA_DayThresholdOkBad As Single = CType(oThresholdsTable.Rows(0).Item("DayOkBad"), Single)
            Dim fWUA_AnnualThresholdGoodOk As Single = CType(oThresholdsTable.Rows(0).Item("AnnualGoodOk"), Single)
            Dim fWUA_AnnualThresholdOkBad As Single = CType(oThresholdsTable.Rows(0).Item("AnnualOkBad"), Single)

            Dim oWUADataTable As DataTable = oRearingTables.Tables(mk_sTblWUAData)

            If oWUADataTable.Rows.Count <= 0 Then
                Return eRUN_OUTCOME.FAILURE
            End If


            'set up the out data table
            Dim dtWUARearing As New DataTable("WUARearingOutput")

            'add the columns
            dtWUARearing.Columns.Add(mk_sColLocationID, GetType(Integer))
            dtWUARearing.Columns.Add("Date", GetType(Date))
            dtWUARearing.Columns.Add("IsLifeHistRollup", GetType(Boolean))
            dtWUARearing.Columns.Add(mk_sTblColWaterYear, GetType(Integer))
            dtWUARearing.Columns.Add("Flow", GetType(Single))
            dtWUARearing.Columns.Add(mk_sTblColWeight, GetType(Single))
            dtWUARearing.Columns.Add("WUA_SqFt", GetType(Single))
            dtWUARearing.Columns.Add(mk_sTblColColorID, GetType(Integer))

            'Process the Rearing WUA for this pmid, speciesid, lifehistoryid
            Dim fDepRearMax As Single
            Dim nCountRows As Integer
            Dim OneRow As DataRow
            Dim dtEmergeDist As DataTable

            fDepRearMax = CType(oLocationTable.Rows(0)(mk_sColRMUp), Single)

            For Each OneRow In oLocationTable.Rows

                Dim nLocationID As Integer = CType(OneRow(mk_sColLocationID), Integer)
                Dim fTolerance As Single = CType(OneRow(mk_sColRMTolerance), Single)
                Dim fDepRearMaxLocation As Single

                ' If no cohorts emerge at this location, the overload without a location is
                ' tried. If that is empty too, the location is skipped and writes no rows.
                Dim nCohortCount As Integer = EmergenceDistribution(nLocationID, dtEmergeDist)

                If nCohortCount <= 0 Then
                    'If the passMigration table is empty for this location then a big fish must have already passed the location in a previous run.
                    'Grab another cohort and set the RM parameters to those of the first modeling location
                    'If no other modeling locations were provided then go back to the first location (this effectively a single location or big river run) 
                    'and run this segment.  If this is not done then the big fish from another run may pass through the big river during the rearing also
                    nCohortCount = EmergenceDistribution(dtEmergeDist)
                    If nCohortCount <= 0 Then
                        Continue For
                    Else
                        fDepRearMaxLocation = CType(OneRow(mk_sColRMUp), Single)
                    End If
                End If

                'one last check get the first location
                fDepRearMax = CType(OneRow(mk_sColRMUp), Single)

                'Need to get a DV since a order is imposed on the data
                Dim dv_WUA As New DataView(oWUADataTable, "ReachLocationID = " & nLocationID.ToString, "Date ASC", DataViewRowState.CurrentRows)
                ' The view keeps only this location's rows sorted by date, and the window and
                ' cohort pointers depend on that order. A location with no WUA rows writes
                ' nothing.
                If dv_WUA.Count > 0 Then

                    'two things happen at once 1) a rolling window average is calculated given the duration (x days) starting on a date 
                    '2) every date is processed and assigned a weighted average from emergence and rolling average WUA
                    Dim nPointerDateStart As Integer = 0
                    Dim dateStart As Date = CType(dv_WUA.Item(0).Item("Date"), Date)
                    Dim nPointer As Integer = 0
                    Dim dFracDay_SqFtSum As Double = 0
                    Dim nWYear As Integer = WaterYearFromDate(dateStart)
                    Dim nWYearCohort As Integer = nWYear
                    Dim nCountActualObservations As Integer = 0
                    Dim dateWinStart As Date = CType(dv_WUA.Item(0).Item("Date"), Date)
                    Dim dSumWUA As Double = 0
                    Dim nObservations As Integer = 0
                    Dim nPointerWindowStart As Integer = 0
                    Dim bFirstCohortFound As Boolean = False

                    Dim dateOld As Date 'date of the cohort row being checked
                    Dim dateRollupStart As Date 'first date of the water year rollup
                    Dim bDoProcess As Boolean
                    Dim nRating As Integer
                    Dim fWeight As Single
                    Dim fDurationWinDay As Single
                    Dim fFlowCenter As Single
                    Dim fWUA_Actual As Single

                    ' The last row of the view never becomes a start day, so no daily row is
                    ' written for the latest date. It can still enter the rolling window of
                    ' earlier days.
                    While nPointerDateStart < dv_WUA.Count - 1

                        ' Cohort rows must be in ascending order of emergence date, because
                        ' nPointer only moves forward. A matched row is not passed over here,
                        ' so its weight can be read below. On the next day that row is earlier
                        ' than dateStart and is skipped. If two cohort rows share a date, only
                        ' the first is used.
                        dateStart = CType(dv_WUA.Item(nPointerDateStart).Item("Date"), Date)
                        bDoProcess = False

                        'Do Nothing until >=
                        While nPointer < dtEmergeDist.Rows.Count
                            dateOld = CType(dtEmergeDist.Rows(nPointer).Item(mk_sTblColEmergeDate), Date)
                            If dateOld >= dateStart Then
                                If dateOld = dateStart Then
                                    bDoProcess = True
                                    nWYearCohort = CType(dtEmergeDist.Rows(nPointer).Item(mk_sTblColWaterYear), Integer)
                                End If
                                If bFirstCohortFound Then
                                    Exit While
                                End If
                                ' Set only for the first cohort row at or after the first WUA
                                ' date. Later rollup start dates are set when the water year
                                ' changes.
                                dateRollupStart = dateOld
                                bFirstCohortFound = True
                                Exit While
                            End If
                            nPointer = nPointer + 1
                        End While

                        'put out the water year rollup when the water year changes
                        If nWYearCohort <> nWYear Then
                            ' nWYearCohort changes only on a day matched to a cohort. So a
                            ' year's rollup is written when the first cohort of the next water
                            ' year is met, not at a calendar boundary. If no cohort days were
                            ' counted, the year is reset without a rollup row. That happens
                            ' when the first cohort falls in a later water year than the first
                            ' WUA date.
                            If nCountActualObservations > 0 Then
                                ' The annual value is the mean of the daily weighted values.
                                ' Daily values 200 and 400 give 300, which is then rated
                                ' against the annual thresholds.
                                dFracDay_SqFtSum = dFracDay_SqFtSum / CType(nCountActualObservations, Single)
                                If dFracDay_SqFtSum >= fWUA_AnnualThresholdGoodOk Then
                                    nRating = enumSummaryOut_ThresholdColors.colorGreen
                                ElseIf dFracDay_SqFtSum >= fWUA_AnnualThresholdOkBad Then
                                    nRating = enumSummaryOut_ThresholdColors.colorYellow
                                Else
                                    nRating = enumSummaryOut_ThresholdColors.colorRed
                                End If

                                ' Rollup row by column position: Flow is left empty, Weight is
                                ' fixed at 1.0 and the annual mean goes in WUA_SqFt.
                                dtWUARearing.Rows.Add(nLocationID, dateRollupStart, True, nWYear, Nothing, 1.0, dFracDay_SqFtSum, nRating)
                            End If

                            nWYear = nWYearCohort
                            ' dateOld is the matched cohort date here, so the new year's
                            ' rollup is dated by its first cohort day.
                            dateRollupStart = dateOld
                            dFracDay_SqFtSum = 0
                            nCountActualObservations = 0
                        End If

                        'Remove the days before the window start from the sum
                        While nPointerWindowStart < nPointerDateStart
                            ' Each row is added to dSumWUA once and removed once, so the
                            ' window moves forward without summing again. Every row before the
                            ' current start day is dropped.
                            dSumWUA = dSumWUA - CDbl(dv_WUA.Item(nPointerWindowStart).Item("ValInterp"))
                            nObservations = nObservations - 1
                            nPointerWindowStart = nPointerWindowStart + 1
                        End While

                        'sum to the end of window
                        While (nPointerWindowStart + nObservations) < dv_WUA.Count AndAlso DateDiff(DateInterval.Day, dateStart, CDate(dv_WUA.Item(nPointerWindowStart + nObservations).Item("Date"))) < RearingDuration
                            ' The window holds rows dated less than RearingDuration days after
                            ' dateStart. With daily rows and RearingDuration = 30 that is 30
                            ' rows. Near the end of the data fewer rows remain and the average
                            ' uses only those. If RearingDuration is zero or less, nothing is
                            ' summed and the average below is 0/0, which is NaN in Double.
                            dSumWUA = dSumWUA + CDbl(dv_WUA.Item(nPointerWindowStart + nObservations).Item("ValInterp"))
                            nObservations = nObservations + 1
                        End While

                        'calculate the average across time
                        fDurationWinDay = CType(dSumWUA / CDbl(nObservations), Single)

                        fFlowCenter = CType(dv_WUA.Item(nPointerDateStart).Item("FlowAvg"), Single)

                        'calc rating: >= good ok, >= ok bad else <,  -1111 when no cohort
                        If bDoProcess Then

                            ' nPointer still points at the matched cohort row, whose weight
                            ' scales the window average. A weight of 0.25 and a window average
                            ' of 800 give 200.
                            fWUA_Actual = CType(dtEmergeDist.Rows(nPointer).Item(mk_sTblColWeight), Single)

                            fWeight = fWUA_Actual * fDurationWinDay

                            ' A value equal to a threshold gets the better rating. The order
                            ' of checks assumes GoodOk is not below OkBad; otherwise rating 2
                            ' can never be given.
                            If fWeight >= fWUA_DayThresholdGoodOk Then
                                nRating = enumSummaryOut_ThresholdColors.colorGreen
                            ElseIf fWeight >= fWUA_DayThresholdOkBad Then
                                nRating = enumSummaryOut_ThresholdColors.colorYellow
                            Else
                                nRating = enumSummaryOut_ThresholdColors.colorRed
                            End If

                            ' Values are placed by column position. Weight holds the cohort
                            ' weight and WUA_SqFt holds the unweighted window average. The
                            ' weighted value feeds only the rating and the annual value.
                            dtWUARearing.Rows.Add(nLocationID, dateStart, False, nWYear, fFlowCenter, fWUA_Actual, fDurationWinDay, nRating)

                            dFracDay_SqFtSum = dFracDay_SqFtSum + fWeight
                            nCountActualObservations = nCountActualObservations + 1
                        Else
                            ' Days without a cohort still get a row, so every processed date
                            ' appears. These days do not count toward the annual value.
                            dtWUARearing.Rows.Add(nLocationID, dateStart, False, nWYear, fFlowCenter, Nothing, fDurationWinDay, enumSummaryOut_ThresholdColors.None)
                        End If

                        nPointerDateStart = nPointerDateStart + 1  'jump to the next start window

                    End While

                    'calc the last water year pop wua
                    If nCountActualObservations > 0 Then
                        'put out life history rollup
                        dFracDay_SqFtSum = dFracDay_SqFtSum / CType(nCountActualObservations, Single)
                        If dFracDay_SqFtSum >= fWUA_AnnualThresholdGoodOk Then
                            nRating = enumSummaryOut_ThresholdColors.colorGreen
                        ElseIf dFracDay_SqFtSum >= fWUA_AnnualThresholdOkBad Then
                            nRating = enumSummaryOut_ThresholdColors.colorYellow
                        Else
                            nRating = enumSummaryOut_ThresholdColors.colorRed
                        End If

                        dtWUARearing.Rows.Add(nLocationID, dateRollupStart, True, nWYear, Nothing, 1.0, dFracDay_SqFtSum, nRating)
                    End If
                End If

            Next

            'Save the Adult WUA Rearing PM
            If dtWUARearing.Rows.Count > 0 Then nCountRows = m_DataMaster.WUARearingSave(RunID, CType(PMID, enumPMID), SpeciesID, dtWUARearing)

            ' SUCCESS is returned even when no rows were produced; in that case nothing is
            ' saved.
            Return eRUN_OUTCOME.SUCCESS
        Catch excError As Exception
            ProcessException(excError, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

        ' Reached only after an exception has been reported through ProcessException.
        Return eRUN_OUTCOME.FAILURE

    End Function

    ''' <summary>
    ''' Entry point for IFSModel. It uses the juvenile distribution and each day's own WUA, with
    ''' no rolling window.
    ''' </summary>
    Public Function Run() As eRUN_OUTCOME Implements IFSModel.Run

        Try
            'cleanup up the results for this RunID, SpeciesID, LifeSegmentID prior to running
            m_DataMaster.WUARearingDelete(RunID, SpeciesID)

            'Get the modeling locations
            Dim oLocationTable As DataTable = FSLocations

            ' Earlier results for this RunID and SpeciesID are already deleted, so any early
            ' return leaves none stored.
            If oLocationTable.Rows.Count <= 0 Then
                Return eRUN_OUTCOME.NONE
            End If


            'Get the WUA Data tables
            Dim oRearingTables As DataSet = m_DataMaster.WUARearing(m_nRunID, m_nPMID, mk_sTblThresholds, mk_sTblWUAData)

            If oRearingTables Is Nothing Then
                Return eRUN_OUTCOME.FAILURE
            End If

            Dim oThresholdsTable As DataTable = oRearingTables.Tables(mk_sTblThresholds)

            If oThresholdsTable.Rows.Count <= 0 Then
                Return eRUN_OUTCOME.FAILURE
            End If

            'Pull out the WUA thresholds
            Dim fWUA_DayThresholdGoodOk As Single = CType(oThresholdsTable.Rows(0).Item("DayGoodOk"), Single)
            Dim fWUA_DayThresholdOkBad As Single = CType(oThresholdsTable.Rows(0).Item("DayOkBad"), Single)
            Dim fWUA_AnnualThresholdGoodOk As Single = CType(oThresholdsTable.Rows(0).Item("AnnualGoodOk"), Single)
            Dim fWUA_AnnualThresholdOkBad As Single = CType(oThresholdsTable.Rows(0).Item("AnnualOkBad"), Single)

            Dim oWUADataTable As DataTable = oRearingTables.Tables(mk_sTblWUAData)

            If oWUADataTable.Rows.Count <= 0 Then
                Return eRUN_OUTCOME.FAILURE
            End If


            'set up the out data table
            Dim dtWUARearing As New DataTable("WUARearingOutput")

            'add the columns
            dtWUARearing.Columns.Add(mk_sColLocationID, GetType(Integer))
            dtWUARearing.Columns.Add("Date", GetType(Date))
            dtWUARearing.Columns.Add("IsLifeHistRollup", GetType(Boolean))
            dtWUARearing.Columns.Add(mk_sTblColWaterYear, GetType(Integer))
            dtWUARearing.Columns.Add("Flow", GetType(Single))
            dtWUARearing.Columns.Add(mk_sTblColWeight, GetType(Single))
            dtWUARearing.Columns.Add("WUA_SqFt", GetType(Single))
            dtWUARearing.Columns.Add(mk_sTblColCumulativePM, GetType(Single))
            dtWUARearing.Columns.Add(mk_sTblColColorID, GetType(Integer))

            'Process the Rearing WUA for this pmid, speciesid, lifehistoryid
            Dim fDepRearMax As Single
            Dim nCountRows As Integer
            Dim OneRow As DataRow
            Dim dtJuvenileDist As DataTable

            Dim fDepRearMaxLocation As Single
            fDepRearMax = CType(oLocationTable.Rows(0)(mk_sColRMUp), Single)

            For Each OneRow In oLocationTable.Rows

                Dim nLocationID As Integer = CType(OneRow(mk_sColLocationID), Integer)
                Dim fTolerance As Single = CType(OneRow(mk_sColRMTolerance), Single)

                ' If no juveniles are found for this location, the overload without a location
                ' is tried. If that is empty too, the location is skipped and writes no rows.
                Dim nCohortCount As Integer = JuvenileDistribution(nLocationID, dtJuvenileDist)

                If nCohortCount <= 0 Then
                    'If the passMigration table is empty for this location then a big fish must have already passed the location in a previous run.
                    'Grab another cohort and set the RM parameters to those of the first modeling location
                    'If no other modeling locations were provided then go back to the first location (this effectively a single location or big river run) 
                    'and run this segment.  If this is not done then the big fish from another run may pass through the big river during the rearing also
                    nCohortCount = JuvenileDistribution(dtJuvenileDist)
                    If nCohortCount <= 0 Then
                        Continue For
                    Else
                        fDepRearMaxLocation = CType(OneRow(mk_sColRMUp), Single)
                    End If
                End If

                'one last check get the first location
                fDepRearMax = CType(OneRow(mk_sColRMUp), Single)

                'Need to get a DV since a order is imposed on the data
                Dim dv_WUA As New DataView(oWUADataTable, "ReachLocationID = " & nLocationID.ToString, "Date ASC", DataViewRowState.CurrentRows)
                ' The view keeps only this location's rows sorted by date, and the cohort
                ' pointer depends on that order. A location with no WUA rows writes nothing.
                If dv_WUA.Count > 0 Then

                    'every date is processed and assigned a weighted WUA from the juvenile distribution
                    Dim nPointerDateStart As Integer = 0
                    Dim dateStart As Date = CType(dv_WUA.Item(0).Item("Date"), Date)
                    Dim nPointer As Integer = 0
                    Dim nWYear As Integer = WaterYearFromDate(dateStart)
                    Dim nWYearCohort As Integer = nWYear
                    Dim nCountActualObservations As Integer = 0
                    Dim dateWinStart As Date = CType(dv_WUA.Item(0).Item("Date"), Date)
                    Dim dSumWUA As Double = 0
                    Dim nObservations As Integer = 0
                    Dim nPointerWindowStart As Integer = 0
                    Dim bFirstCohortFound As Boolean = False
                    Dim dFracDay_SqFtSum As Double = 0

                    Dim dateOld As Date 'date of the cohort row being checked
                    Dim dateRollupStart As Date 'first date of the water year rollup
                    Dim bDoProcess As Boolean
                    Dim nRating As Integer
                    Dim dWUA As Double
                    Dim fFlowCenter As Single
                    Dim dWUA_Actual As Double
                    Dim dWeight As Double

                    ' The last row of the view never becomes a day, so no daily row is written
                    ' for the latest date.
                    While nPointerDateStart < dv_WUA.Count - 1

                        ' Same cohort matching as RunByCohort: cohort rows must be in
                        ' ascending date order, and with two rows on one date only the first
                        ' is used.
                        dateStart = CType(dv_WUA.Item(nPointerDateStart).Item("Date"), Date)
                        bDoProcess = False

                        'Do Nothing until >=
                        While nPointer < dtJuvenileDist.Rows.Count
                            dateOld = CType(dtJuvenileDist.Rows(nPointer).Item(mk_sTblColEmergeDate), Date)
                            If dateOld >= dateStart Then
                                If dateOld = dateStart Then
                                    bDoProcess = True
                                    nWYearCohort = CType(dtJuvenileDist.Rows(nPointer).Item(mk_sTblColWaterYear), Integer)
                                End If
                                If bFirstCohortFound Then
                                    Exit While
                                End If
                                dateRollupStart = dateOld
                                bFirstCohortFound = True
                                Exit While
                            End If
                            nPointer = nPointer + 1
                        End While

                        'Do NOT do an AVG of weight because of the different distribution of weight in the wateryear vs cohort between histories
                        If nWYearCohort <> nWYear Then
                            ' Unlike RunByCohort, the annual value is the sum of the daily
                            ' weighted values, not their mean. Daily values 200 and 400 give
                            ' 600.
                            If nCountActualObservations > 0 Then
                                If dFracDay_SqFtSum >= fWUA_AnnualThresholdGoodOk Then
                                    nRating = enumSummaryOut_ThresholdColors.colorGreen
                                ElseIf dFracDay_SqFtSum >= fWUA_AnnualThresholdOkBad Then
                                    nRating = enumSummaryOut_ThresholdColors.colorYellow
                                Else
                                    nRating = enumSummaryOut_ThresholdColors.colorRed
                                End If

                                ' The annual sum goes in both WUA_SqFt and the cumulative
                                ' column, and Weight is fixed at 1.0.
                                dtWUARearing.Rows.Add(nLocationID, dateRollupStart, True, nWYear, Nothing, 1.0, dFracDay_SqFtSum, dFracDay_SqFtSum, nRating)
                            End If

                            nWYear = nWYearCohort
                            dateRollupStart = dateOld
                            dFracDay_SqFtSum = 0
                            nCountActualObservations = 0
                        End If

                        'Data recorded per date need to capture flow at this date nPointerDateStart
                        dWUA = CDbl(dv_WUA.Item(nPointerDateStart).Item("ValInterp"))
                        fFlowCenter = CType(dv_WUA.Item(nPointerDateStart).Item("FlowAvg"), Single)

                        'calc rating: >= good ok, >= ok bad else <,  -1111 when no cohort
                        If bDoProcess Then

                            dWUA_Actual = CDbl(dtJuvenileDist.Rows(nPointer).Item(mk_sTblColWeight))

                            ' Uses the day's own ValInterp, not a window average as
                            ' RunByCohort does. A weight of 0.25 and a WUA of 800 give 200.
                            dWeight = dWUA_Actual * dWUA

                            If dWeight >= fWUA_DayThresholdGoodOk Then
                                nRating = enumSummaryOut_ThresholdColors.colorGreen
                            ElseIf dWeight >= fWUA_DayThresholdOkBad Then
                                nRating = enumSummaryOut_ThresholdColors.colorYellow
                            Else
                                nRating = enumSummaryOut_ThresholdColors.colorRed
                            End If

                            ' The cumulative column gets the running sum before this day's
                            ' value is added. With daily values 200 then 400, the rows show 0
                            ' and 200 and the rollup shows 600.
                            dtWUARearing.Rows.Add(nLocationID, dateStart, False, nWYear, fFlowCenter, dWUA_Actual, dWUA, dFracDay_SqFtSum, nRating)

                            dFracDay_SqFtSum = dFracDay_SqFtSum + dWeight
                            nCountActualObservations = nCountActualObservations + 1
                        Else
                            ' DBNull in weight and cumulative marks a day with no cohort. Such
                            ' days add nothing to the annual sum.
                            dtWUARearing.Rows.Add(nLocationID, dateStart, False, nWYear, fFlowCenter, System.DBNull.Value, dWUA, System.DBNull.Value, enumSummaryOut_ThresholdColors.None)
                        End If

                        nPointerDateStart = nPointerDateStart + 1  'jump to the next date

                    End While

                    'calc the last water year pop wua
                    If nCountActualObservations > 0 Then
                        'put out life history rollup
                        If dFracDay_SqFtSum >= fWUA_AnnualThresholdGoodOk Then
                            nRating = enumSummaryOut_ThresholdColors.colorGreen
                        ElseIf dFracDay_SqFtSum >= fWUA_AnnualThresholdOkBad Then
                            nRating = enumSummaryOut_ThresholdColors.colorYellow
                        Else
                            nRating = enumSummaryOut_ThresholdColors.colorRed
                        End If

                        dtWUARearing.Rows.Add(nLocationID, dateRollupStart, True, nWYear, Nothing, 1.0, dFracDay_SqFtSum, dFracDay_SqFtSum, nRating)
                    End If
                End If


            Next

            'Save the Adult WUA Rearing PM
            If dtWUARearing.Rows.Count > 0 Then nCountRows = m_DataMaster.WUARearingSave(RunID, CType(PMID, enumPMID), SpeciesID, dtWUARearing)

            ' SUCCESS is returned even when no rows were produced; in that case nothing is
            ' saved.
            Return eRUN_OUTCOME.SUCCESS
        Catch excError As Exception
            ProcessException(excError, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

        ' Reached only after an exception has been reported through ProcessException.
        Return eRUN_OUTCOME.FAILURE

    End Function

#End Region

End Class
