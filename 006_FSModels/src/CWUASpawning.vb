' Turns daily flows at each configured reach location into WUA values by interpolating that
' location's flow-to-WUA curve, scaling the result by a per-water-year scalar, and grading it
' against daily thresholds. The constructor only records in the scenario details which data set,
' data instances and threshold value the scenario uses; Run does the computation. Run clears
' earlier results and walks each location's flows in date order. It averages each water year's
' weighted in-window values into one rollup row and saves the daily and rollup rows for that
' location. A run-wide rollup call follows once every location has been saved.
Option Strict On
Option Explicit On
Option Compare Binary

Imports C = DataMaster.MConstantsFS
Imports PM = PhysicalModels
Imports DM = DataMaster.DataMaster
Imports UTL = DataMaster.MUtilitiesGeneral

Public Class CWUASpawning
	Inherits CCSBase
	Implements IFSModel

#Region "Constructors"


	''' <summary>
	''' Passes every input to CCSBase, then reads the first threshold row and the first
	''' time-definition row only to log their IDs into dtScenarioDetails; none of the values read
	''' here is kept on the instance.
	''' </summary>
	Public Sub New(ByVal nRunID As Integer, _
					ByVal dateSimStart As DateTime, _
					ByVal dateSimEnd As DateTime, _
					ByVal nPMID As DM.enumPMID, _
					ByRef oFlowsIn As PM.Flow, _
					ByRef oWaterTempsIn As PM.WaterTemperature, _
					ByRef dtScenarioDetails As DataTable)
		MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, oFlowsIn, oWaterTempsIn, dtScenarioDetails)

		Try

			Dim dsTmp As DataSet
			Dim nWUADataInstanceID As Integer
			Dim nATUDataInstanceID As Integer
			Dim nThresholdID As Integer
			Dim sTblLocations As String = "TblLocations"
			Dim sTblTUGSYears As String = "TblTUGSYears"
			Dim sTblTimeDefs As String = "TblTimDefs"
			Dim sTblThresholds As String = "TblThresholds"

			' Runs the same query as Run; these table names matter only inside this constructor.
			dsTmp = DataMaster.WUASpawningLocationsTUGSYears( _
						nRunID, _
						nPMID, _
						sTblLocations, _
						sTblTUGSYears, _
						sTblTimeDefs, _
						sTblThresholds)

			Dim dtThresholds As DataTable = dsTmp.Tables(sTblThresholds).Copy()
			Dim dtTimeDefs As DataTable = dsTmp.Tables(sTblTimeDefs).Copy()

			' Only row 0 is read. An empty thresholds or time-definitions table makes Rows(0)
			' throw, and that exception lands in the Catch below.
			nThresholdID = Convert.ToInt32(dtThresholds.Rows(0)("ThresholdID"))
			nWUADataInstanceID = Convert.ToInt32(dtThresholds.Rows(0)("WUADataInstanceID"))
			nATUDataInstanceID = Convert.ToInt32(dtThresholds.Rows(0)("ATUDataInstanceID"))
			Dim nTimeDef As Integer = Convert.ToInt32(dtTimeDefs.Rows(0)("DataInstanceID"))

			' Logs four entries: the WUA data set, the time-definition and ATU data instances, and
			' the threshold scalar value.
			DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, CInt(nPMID), DM.enumMetaDataType.DataSet, nWUADataInstanceID, True, False)
			DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, CInt(nPMID), DM.enumMetaDataType.DataInstance, nTimeDef, True, False)
			DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, CInt(nPMID), DM.enumMetaDataType.DataInstance, nATUDataInstanceID, True, False)
			DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, CInt(nPMID), DM.enumMetaDataType.ScalarValue, nThresholdID, False, True)

			dsTmp.Dispose()
			dtThresholds.Dispose()
			dtTimeDefs.Dispose()
			dsTmp = Nothing
			dtThresholds = Nothing
			dtTimeDefs = Nothing
		Catch ex As Exception
			' Logs the error with this type and method name through ProcessException.
			UTL.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
		End Try

	End Sub

#End Region 'Constructors

#Region "StartEndMessage"

	Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
		Get
			Return "Running WUA Spawning Model for PMID = " & Me.PMID.ToString() & "..."
		End Get
	End Property

	Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
		Get
			Return "Finished Running WUA Spawning Model for PMID = " & Me.PMID.ToString
		End Get
	End Property

#End Region 'StartEndMessage

#Region "Constants"
	''' <summary>
	''' Table names requested from the data layer by Run; the returned DataSets are indexed by these
	''' names.
	''' </summary>
	Protected Const mk_sTblLocations As String = "Locations"
	Protected Const mk_sTblTUGSWaterYears As String = "TUGSWaterYears"
	Protected Const mk_sTblTimeDefs As String = "TimeDefs"
	Protected Const mk_sTblThresholds As String = "Thresholds"
	Protected Const mk_sTblWUAData As String = "WUAData"
	Protected Const mk_sTblWUAScalars As String = "WUAScalars"

	''' <summary>
	''' Column names, in order, of the per-location results table passed to WUASpawningSave.
	''' </summary>
	Public Const mk_sTblColOutDate As String = "Date"
	Public Const mk_sTblColOutLifeHist As String = "IsLifeHistRollup"
	Public Const mk_sTblColOutWaterYear As String = "WaterYear"
	Public Const mk_sTblColOutFlow As String = "Flow"
	Public Const mk_sTblColOutWeight As String = "Weight"
	Public Const mk_sTblColOutWUA As String = "WUA_SqFt"
	Public Const mk_sTblColOutColorID As String = "ColorID"
#End Region


	''' <summary>
	''' Returns NO_INPUT_TO_USE when there are no locations or no water-year range. It returns
	''' FAILURE when the DataSet is missing, the time definitions or thresholds are empty, or any
	''' exception occurs. Otherwise it returns SUCCESS, even if every location was skipped.
	''' </summary>
	Public Function Run() As CFSBase.eRUN_OUTCOME Implements IFSModel.Run
		Try

			' Removes this run and species' earlier results before anything new is written.
			m_DataMaster.WUASpawningDelete(Me.RunID, Me.SpeciesID)

			Dim ds As DataSet = m_DataMaster.WUASpawningLocationsTUGSYears( _
						m_nRunID, _
						m_nPMID, _
						mk_sTblLocations, _
						mk_sTblTUGSWaterYears, _
						mk_sTblTimeDefs, _
						mk_sTblThresholds)
			If ds Is Nothing Then Return eRUN_OUTCOME.FAILURE

			Dim dtLocations As DataTable = ds.Tables(mk_sTblLocations)
			If dtLocations.Rows.Count <= 0 Then Return CCSBase.eRUN_OUTCOME.NO_INPUT_TO_USE
			Dim dt As DataTable = ds.Tables(mk_sTblTUGSWaterYears)
			If dt.Rows.Count <= 0 Then Return CCSBase.eRUN_OUTCOME.NO_INPUT_TO_USE
			' Only the first row's range is used; it bounds both the flow filter and the sizes of
			' the output arrays.
			Dim nWaterYearMin As Integer = Convert.ToInt32(dt.Rows(0)("WaterYearMin"))
			Dim nWaterYearMax As Integer = Convert.ToInt32(dt.Rows(0)("WaterYearMax"))
			Dim dtTimeDefs As DataTable = ds.Tables(mk_sTblTimeDefs)
			If dtTimeDefs.Rows.Count <= 0 Then Return CCSBase.eRUN_OUTCOME.FAILURE

			dt = ds.Tables(mk_sTblThresholds)
			If dt.Rows.Count <= 0 Then Return CCSBase.eRUN_OUTCOME.FAILURE
			' Annual thresholds grade the rollup rows and daily thresholds grade each in-window
			' day; both comparisons use >=, so a value equal to a threshold gets the better color.
			Dim nSpecies As Integer = Convert.ToInt32(dt.Rows(0)("SpeciesID"))
			Dim fThresoldGoodOk As Single = Convert.ToSingle(dt.Rows(0)("AnnualGoodOk"))
			Dim fThresholdOkBad As Single = Convert.ToSingle(dt.Rows(0)("AnnualOkBad"))
			Dim fThresholdDailyGoodOk As Single = Convert.ToSingle(dt.Rows(0)("DayGoodOk"))
			Dim fThresholdDailyOkBad As Single = Convert.ToSingle(dt.Rows(0)("DayOkBad"))

			Dim flows(3) As Single
			Dim nWaterYearNow As Integer
			Dim dtLocationsFlow As DataTable = m_oFlows.Locations
			Dim dtFlows As DataTable = m_oFlows.FlowsTable
			' Each location is loaded, computed and saved on its own; all per-location state below
			' is re-created inside this loop.
			For Each row As DataRow In dtLocations.Rows

				Dim nReachLocationID As Integer = Convert.ToInt32(row(mk_sTblColReachLocationID))
				Dim fReachRMUp As Single = Convert.ToSingle(row("ReachRMUp"))
				Dim fReachRMDn As Single = Convert.ToSingle(row("ReachRMDown"))
				Dim fReachRMTol As Single = Convert.ToSingle(row("ReachRMTolerance"))

				'Get the LocationIDs from the flow locations table....
				Dim sLocationIDs As String = GetFlowLocations(fReachRMUp, fReachRMDn, fReachRMTol, dtLocationsFlow)
				' A location with no matching flow locations produces no rows and no save call.
				If sLocationIDs.Length <= 0 Then Continue For
				' For years 2000 to 2002 and IDs 3,7 this gives ((WaterYear >= 2000) AND
				' (WaterYear <= 2002) AND (LocationID IN (3,7))). Sorting by Date puts rows from
				' several flow locations with the same date next to each other, which the
				' day-averaging loop relies on.
				Dim sFilter As String = "(" _
								& "(WaterYear >= " & nWaterYearMin.ToString & ") AND (WaterYear <= " & nWaterYearMax.ToString & ")" _
								& " AND " & "(LocationID IN (" & sLocationIDs & "))" _
								& ")"
				' OriginalRows shows the original version of unchanged and deleted rows, not added
				' rows or pending edits.
				Dim dvFlows As New DataView(dtFlows, sFilter, "Date ASC", DataViewRowState.OriginalRows)

				'---------------------------------------------------------------------------------
				'Fill out the array of output data 
				'.....SFSOutWUASpawning structure
				'---------------------------------------------------------------------------------
				Dim ds2 As DataSet = m_DataMaster.WUASpawningLoadAtLocation(m_nRunID, m_nPMID, nReachLocationID, _
																			mk_sTblWUAData, mk_sTblWUAScalars)
				' dtWUA is this location's flow-to-WUA curve with columns Q and Value;
				' dtWUAScalars holds WUAScalar values keyed by WaterYear.
				Dim dtWUA As DataTable = ds2.Tables(mk_sTblWUAData)
				Dim dtWUAScalars As DataTable = ds2.Tables(mk_sTblWUAScalars)

				'unrolled
				Dim out(CInt((nWaterYearMax - nWaterYearMin + 1) * 366)) As SFSOutWUASpawning
				'rollup
				Dim outRoll(CInt(nWaterYearMax - nWaterYearMin + 1)) As SFSOutWUASpawning

				' out has one slot per possible day, 366 per water year plus one from VB's
				' inclusive upper bound, and outRoll has one slot per water year plus one; nIndex
				' and nRollIndex count the filled slots. For example, years 2000 to 2002 give 1099
				' and 4 slots.
				Dim nIndex As Integer = 0
				Dim rollCount As Integer = 0
				Dim nRollIndex As Integer = 0

				' State carried across days: the current water year, its scalar and whether one
				' was found, the running weighted WUA sum, and the start date of the current
				' window.
				Dim nWaterYear As Integer = 0
				Dim fCurWUAScalar As Single = 0
				Dim bWaterYear As Boolean = False
				Dim fWUA_ft2 As Single = 0
				Dim dateOutStart As DateTime
				Dim bTempDefined As Boolean = False

				' nRunningIndex is also advanced inside the While loop, so each pass consumes
				' every row of one date.
				For nRunningIndex As Integer = 0 To dvFlows.Count - 1

					Dim dateOut As DateTime = Convert.ToDateTime(dvFlows(nRunningIndex)(mk_sTblColOutDate))
					Dim discharge As Double = Convert.ToDouble(dvFlows(nRunningIndex)("Discharge"))
					Dim countInDay As Integer = 1
					' Averages Discharge over consecutive rows that share a date; for example, 100
					' and 200 at two flow locations give 150.
					While nRunningIndex < dvFlows.Count - 1 AndAlso dateOut = Convert.ToDateTime(dvFlows(nRunningIndex + 1)(mk_sTblColOutDate))
						discharge += Convert.ToDouble(dvFlows(nRunningIndex + 1)("Discharge"))
						countInDay += 1
						nRunningIndex += 1
					End While
					Dim fFlowActual As Single = CSng(discharge / CDbl(countInDay))

					' This query and the next find the bracketing curve points: the largest Q at
					' or below the flow, then the smallest Q at or above it. Invariant-culture
					' formatting keeps the decimal point readable by the filter parser.
					Dim dvWUA As New DataView(dtWUA, "Q <= " & fFlowActual.ToString(System.Globalization.CultureInfo.InvariantCulture), "Q DESC", DataViewRowState.OriginalRows)
					Dim fFlowUp As Single
					Dim fFlowDn As Single
					Dim fWUA_ft_Dn As Single
					Dim fWUA_ft_Up As Single
					' Below the curve's lowest Q, the lower point is Q 0 with WUA 0.
					If dvWUA.Count <= 0 Then
						fFlowDn = 0.0F
						fWUA_ft_Dn = 0.0F
					Else
						fFlowDn = Convert.ToSingle(dvWUA(0)("Q"))
						fWUA_ft_Dn = Convert.ToSingle(dvWUA(0)("Value"))
					End If

					dvWUA = New DataView(dtWUA, "Q >= " & fFlowActual.ToString(System.Globalization.CultureInfo.InvariantCulture), "Q ASC", DataViewRowState.OriginalRows)
					If dvWUA.Count <= 0 Then
						' Above the curve's highest Q, the upper point is Q 60000 with WUA 0.
						fFlowUp = 60000.0F
						fWUA_ft_Up = 0.0F
					Else
						fFlowUp = Convert.ToSingle(dvWUA(0)("Q"))
						fWUA_ft_Up = Convert.ToSingle(dvWUA(0)("Value"))
					End If

					'Now we can start drilling down on getting what we want...
					Dim dWUA As Single = UTL.Interpolate(fWUA_ft_Up, fWUA_ft_Dn, fFlowUp, fFlowDn, fFlowActual)
					Dim dTUPropDaily As Single
					' Water year of the last row of the averaged date; the time-definition loop
					' below may shift it.
					Dim nRunningWaterYear As Integer = Convert.ToInt32(dvFlows(nRunningIndex)("WaterYear"))

					Dim bTUPropDay As Boolean = False
					dTUPropDaily = 0.0F
					' Only the first time-definition row whose month-day window contains the date
					' applies; outside every window the day's weight stays 0 and bTUPropDay stays
					' False.
					For i As Integer = 0 To dtTimeDefs.Rows.Count - 1
						Dim dtStart As DateTime = Convert.ToDateTime(dtTimeDefs.Rows(i)("StartDate"))
						Dim dtEnd As DateTime = Convert.ToDateTime(dtTimeDefs.Rows(i)("EndDate"))
						If UTL.IsWithinPeriodMonthDay(dtStart.Month, dtStart.Day, _
										dtEnd.Month, dtEnd.Day, _
										dateOut.Month, dateOut.Day) = True Then

							dTUPropDaily = Convert.ToSingle(dtTimeDefs.Rows(i)("PropDaily"))

							bTUPropDay = True

							'record start date
							If bTempDefined = False Then
								dateOutStart = dateOut
								bTempDefined = True
							End If

							' Dates from October to December keep their water year; earlier months
							' add the row's WaterYearAdd, so a window that crosses the calendar
							' year can be grouped under one water year.
							If dateOut.Month >= 10 Then Exit For
							Dim nThisWaterYearAdd As Integer = Convert.ToInt32(dtTimeDefs.Rows(i)("WaterYearAdd"))
							nRunningWaterYear += nThisWaterYearAdd
							Exit For
						End If
					Next

					'this is where the rollup happens
					If nWaterYear <> nRunningWaterYear Then

						'These are rollup values so the starting date needs to be added
						If rollCount > 0 Then
							' A change of water year closes the previous group. The weighted sum
							' is divided by the number of graded days; for example, 3000 over 3
							' days gives 1000, which is Ok if the annual thresholds are 1200 and
							' 800. Because nWaterYear starts at 0, the first day opens a group
							' without writing anything.
							fWUA_ft2 = CSng(fWUA_ft2 / CSng(rollCount))
							outRoll(nRollIndex).RunID = m_nRunID
							outRoll(nRollIndex).LocationID = nReachLocationID
							outRoll(nRollIndex).SpeciesID = nSpecies
							outRoll(nRollIndex).DateOut = dateOutStart
							outRoll(nRollIndex).IsLifeHistoryRollup = True
							outRoll(nRollIndex).WaterYear = nWaterYear
							outRoll(nRollIndex).Weight = 1.0F
							outRoll(nRollIndex).WUA_SqFt = fWUA_ft2
							'rollup colors
							If fWUA_ft2 >= fThresoldGoodOk Then
								outRoll(nRollIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumGood
							ElseIf fWUA_ft2 >= fThresholdOkBad Then
								outRoll(nRollIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumOk
							Else
								outRoll(nRollIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumBad
							End If

							nRollIndex += 1
						End If

						' The new group's start date is this day only if the day falls in a
						' window; otherwise the next in-window day sets it through bTempDefined.
						If bTUPropDay = True Then
							dateOutStart = dateOut
							bTempDefined = True
						Else
							bTempDefined = False
						End If

						nWaterYear = nRunningWaterYear
						rollCount = 0
						fWUA_ft2 = 0.0F

						'need to get the WUAScalar for this water year...
						Dim dvWUAScalar As New DataView(dtWUAScalars, "WaterYear = " & nWaterYear.ToString, "", _
													   DataViewRowState.OriginalRows)

						' A water year without a scalar gives WUA 0 for its days, colors them
						' NOT_SET and keeps them out of the rollup.
						If dvWUAScalar.Count <= 0 Then
							fCurWUAScalar = 0.0F
							bWaterYear = False
						Else
							fCurWUAScalar = Convert.ToSingle(dvWUAScalar(0)("WUAScalar"))
							bWaterYear = True
						End If

					End If


					'---------------------------------------
					'now we do the unrolled ....
					out(nIndex).RunID = m_nRunID
					' Every day gets a daily row, whether or not it falls in a window; its Weight
					' is the window's PropDaily, or 0 outside every window.
					out(nIndex).LocationID = nReachLocationID
					out(nIndex).SpeciesID = nSpecies
					out(nIndex).DateOut = dateOut
					out(nIndex).IsLifeHistoryRollup = False
					out(nIndex).WaterYear = nWaterYear
					out(nIndex).Flow = fFlowActual
					out(nIndex).Weight = dTUPropDaily
					out(nIndex).WUA_SqFt = dWUA * fCurWUAScalar

					'values for the daily threshold colors....
					'output for display
					If bWaterYear = False OrElse bTUPropDay = False Then
						out(nIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.NOT_SET
					Else
						' Daily grading uses the scaled WUA before weighting, while the rollup sum
						' adds that value multiplied by PropDaily.
						If out(nIndex).WUA_SqFt >= fThresholdDailyGoodOk Then
							out(nIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumGood
						ElseIf out(nIndex).WUA_SqFt >= fThresholdDailyOkBad Then
							out(nIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumOk
						Else
							out(nIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumBad
						End If

						fWUA_ft2 += dWUA * fCurWUAScalar * dTUPropDaily
						rollCount += 1
					End If

					nIndex += 1
				Next

				'take care of the last year....
				If rollCount > 0 Then
					' Flushes the last open water year, which no later change of year would close.
					fWUA_ft2 = CSng(fWUA_ft2 / CSng(rollCount))
					outRoll(nRollIndex).RunID = m_nRunID
					outRoll(nRollIndex).LocationID = nReachLocationID
					outRoll(nRollIndex).SpeciesID = nSpecies
					outRoll(nRollIndex).DateOut = dateOutStart
					outRoll(nRollIndex).IsLifeHistoryRollup = True
					outRoll(nRollIndex).WaterYear = nWaterYear
					outRoll(nRollIndex).Weight = 1.0F
					outRoll(nRollIndex).WUA_SqFt = fWUA_ft2
					'rollup colors
					If fWUA_ft2 >= fThresoldGoodOk Then
						outRoll(nRollIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumGood
					ElseIf fWUA_ft2 >= fThresholdOkBad Then
						outRoll(nRollIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumOk
					Else
						outRoll(nRollIndex).ColorID = UTL.enumSummaryOut_ThresholdColors.enumBad
					End If

					nRollIndex += 1
				End If

				' Daily rows are added first, then rollup rows, all in one table per location.
				Dim dtUnRoll As New DataTable
				dtUnRoll.Columns.Add(mk_sTblColOutDate, GetType(DateTime))
				dtUnRoll.Columns.Add(mk_sTblColOutLifeHist, GetType(Boolean))
				dtUnRoll.Columns.Add(mk_sTblColOutWaterYear, GetType(Int32))
				dtUnRoll.Columns.Add(mk_sTblColOutFlow, GetType(Single))
				dtUnRoll.Columns.Add(mk_sTblColOutWeight, GetType(Single))
				dtUnRoll.Columns.Add(mk_sTblColOutWUA, GetType(Single))
				dtUnRoll.Columns.Add(mk_sTblColOutColorID, GetType(Int32))

				Dim arValues(6) As Object
				For i As Integer = 0 To nIndex - 1
					arValues(0) = out(i).DateOut
					arValues(1) = out(i).IsLifeHistoryRollup
					arValues(2) = out(i).WaterYear
					arValues(3) = out(i).Flow
					arValues(4) = out(i).Weight
					arValues(5) = out(i).WUA_SqFt
					arValues(6) = CInt(out(i).ColorID)
					dtUnRoll.Rows.Add(arValues)
				Next

				For i As Integer = 0 To nRollIndex - 1
					arValues(0) = outRoll(i).DateOut
					arValues(1) = outRoll(i).IsLifeHistoryRollup
					arValues(2) = outRoll(i).WaterYear
					' Rollup rows have no single flow, so Flow is stored as DBNull.
					arValues(3) = DBNull.Value
					arValues(4) = outRoll(i).Weight
					arValues(5) = outRoll(i).WUA_SqFt
					arValues(6) = CInt(outRoll(i).ColorID)
					dtUnRoll.Rows.Add(arValues)
				Next

				'save it out...
				If dtUnRoll.Rows.Count > 0 Then
					Dim rc As Integer = m_DataMaster.WUASpawningSave(m_nRunID, nReachLocationID, nSpecies, dtUnRoll)
				End If

			Next

			' Runs once, after every location has been processed, for the whole run and PMID.
			Dim rc2 As Integer = m_DataMaster.WUASpawningRollup(m_nRunID, CInt(m_nPMID))

			Return eRUN_OUTCOME.SUCCESS

		Catch ex As Exception
			UTL.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
			Return eRUN_OUTCOME.FAILURE
		End Try
	End Function


	''' <summary>
	''' One output record, used both for daily rows (IsLifeHistoryRollup False) and for
	''' per-water-year rollups (True, Weight 1, no flow).
	''' </summary>
	Public Structure SFSOutWUASpawning
		Public RunID As Integer
		Public LocationID As Integer
		Public SpeciesID As Integer
		Public DateOut As Date '----use start date
		Public IsLifeHistoryRollup As Boolean
		Public WaterYear As Integer
		Public Flow As Single
		Public Weight As Single
		Public WUA_SqFt As Single
		Public ColorID As UTL.enumSummaryOut_ThresholdColors
	End Structure

End Class
