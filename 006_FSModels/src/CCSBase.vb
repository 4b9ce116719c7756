' Derives per-reach daily tables from a spawn-date table loaded through DataMaster. For each spawn
' day it adds up the daily DevProp values until they reach 1.0 to get an emergence date. It then
' groups days by emergence date, spreads cohort weight over the incubation or rearing window, and
' normalizes weights within each water year. The spawning table is the root that the emergence and
' juvenile methods build on, and every per-reach result is cached by reach location ID. The
' per-reach emergence and juvenile calls also merge into shared tables, so the parameterless
' overloads that combine reaches must run after every wanted reach.
Imports PhysicalModels
Imports DataMaster

Public Class CCSBase : Inherits CFSBase

#Region " Declarations "

	''' <summary>
	''' Names of the tables requested from DataMaster and then looked up by the same name in the
	''' returned DataSet.
	''' </summary>
	Private mk_sTblATUDailyWeight As String = "ATUDailyWeight"
	Private mk_sTblSpawnTimeDefs As String = "SpawnTimeDefs"
	Private mk_sTblTimeIncubationDuration As String = "TimeIncubationDuration"
	Private mk_sTblTimeRearingDuration As String = "TimeRearingDuration"
	''' <summary>
	''' Column names shared by the source tables and the tables built here; they are public so
	''' callers can read result columns by the same names.
	''' </summary>
	Public Const mk_sTblColReachLocationID As String = "ReachLocationID"
	Public Const mk_sTblColSpawnDate As String = "SpawnDate"
	Public Const mk_sTblColWaterYear As String = "WaterYear"
	Public Const mk_sTblColWeight As String = "Weight"
	Public Const mk_sTblColCohortWeight As String = "CohortWeight"
	Public Const mk_sTblColWaterTemp As String = "WaterTempCAvg"
	Public Const mk_sTblColDevProp As String = "DevProp"
	Public Const mk_sTblColEmergeDate As String = "EmergeDate"
	Public Const mk_sTblColDaysToEmerge As String = "DaysToEmerge"
	Public Const mk_sTblColDevPropSum As String = "DevPropSum"
	Public Const mk_sTblColWUAProp As String = "WUAProp"
	Public Const mk_sTblColWeightDotWUAPropSum As String = "WeightDotWUAPropSum"
	Public Const mk_sTblColCohortDotWUAPropSum As String = "CohortDotWUAPropSum"
	Public Const mk_sTblColWUAPropSum As String = "WUAPropSum"
	Public Const mk_sTblColCumulativePM As String = "CumulativePM"
	Public Const mk_sTblColColorID As String = "ColorID"

	Protected m_nSpeciesID As Integer
	Protected m_oFlows As PhysicalModels.Flow
	Protected m_oWaterTemps As PhysicalModels.WaterTemperature

	''' <summary>
	''' The time definition rows; the constructor takes species and spawn start from the first row
	''' and spawn end from the last row, so their order matters.
	''' </summary>
	Protected m_dtSpawnTimeDefs As DataTable
	Private m_dateSpawnStart, m_dateSpawnEnd As DateTime
	''' <summary>
	''' Loaded on first use by either SpawningDistribution or IncubationDistribution and then shared
	''' by both, so the data is fetched once per instance.
	''' </summary>
	Private m_dtATUDailyWeight As DataTable
	''' <summary>
	''' Per-reach caches keyed by reach location ID; a hit returns the stored table itself, so
	''' changes a caller makes to a returned table also change the cache.
	''' </summary>
	Private m_dictSpawnDistributions As Dictionary(Of Integer, DataTable)
	Private m_dictIncubationDistributions As Dictionary(Of Integer, DataTable)
	Private m_dictEmergeDistributions As Dictionary(Of Integer, DataTable)
	Private m_dictJuvenileDistributions As Dictionary(Of Integer, DataTable)
	''' <summary>
	''' Both counts are in days, each read from DaysInLifeHistory.
	''' </summary>
	Private m_nIncubationDuration, m_nRearingDuration As Integer

	''' <summary>
	''' Collect every reach's emergence or juvenile rows for the parameterless overloads; they only
	''' grow when a reach is computed for the first time.
	''' </summary>
	Private m_dtEmergeDistMerged As DataTable
	Private m_dtJuvenileDistMerged As DataTable

#End Region

#Region " Constructors "

	''' <summary>
	''' Stores the flow and temperature models, creates the empty caches, loads the time definitions
	''' and durations, and gives the merged tables the same columns as the per-reach results so
	''' Merge lines up.
	''' </summary>
	Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As DateTime, ByVal dateSimEnd As DateTime, ByVal nPMID As DataMaster.DataMaster.enumPMID, _
	  ByRef oFlowsIn As Flow, ByRef oWaterTempsIn As WaterTemperature, ByRef dtScenarioDetails As DataTable)
		MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, dtScenarioDetails)
		Dim oDS As DataSet

		Try
			m_oFlows = oFlowsIn
			m_oWaterTemps = oWaterTempsIn
			m_dictSpawnDistributions = New Dictionary(Of Integer, DataTable)
			m_dictIncubationDistributions = New Dictionary(Of Integer, DataTable)
			m_dictEmergeDistributions = New Dictionary(Of Integer, DataTable)
			m_dictJuvenileDistributions = New Dictionary(Of Integer, DataTable)

			' One DataMaster call returns all three tables; any of them being empty makes the
			' Rows(0) reads below throw, which the Catch passes to ProcessException.
			oDS = m_DataMaster.TimeDefs(RunID, PMID, mk_sTblSpawnTimeDefs, mk_sTblTimeIncubationDuration, mk_sTblTimeRearingDuration)
			m_dtSpawnTimeDefs = oDS.Tables(mk_sTblSpawnTimeDefs)
			m_nSpeciesID = CInt(m_dtSpawnTimeDefs.Rows(0).Item("SpeciesID"))
			m_dateSpawnStart = CDate(m_dtSpawnTimeDefs.Rows(0).Item("StartDate"))
			m_dateSpawnEnd = CDate(m_dtSpawnTimeDefs.Rows(m_dtSpawnTimeDefs.Rows.Count - 1).Item("EndDate"))
			m_nIncubationDuration = CInt(oDS.Tables(mk_sTblTimeIncubationDuration).Rows(0).Item("DaysInLifeHistory"))
			m_nRearingDuration = CInt(oDS.Tables(mk_sTblTimeRearingDuration).Rows(0).Item("DaysInLifeHistory"))

			' Set up here so the per-reach methods can always Merge into them.
			m_dtEmergeDistMerged = New DataTable : SetupEmergenceTable(m_dtEmergeDistMerged)
			m_dtJuvenileDistMerged = New DataTable : SetupJuvenileTable(m_dtJuvenileDistMerged)

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
		End Try
	End Sub

#End Region

	Protected ReadOnly Property SpeciesID() As Integer
		Get
			SpeciesID = m_nSpeciesID
		End Get
	End Property

	Protected ReadOnly Property SpawnStart() As DateTime
		Get
			SpawnStart = m_dateSpawnStart
		End Get
	End Property

	Protected ReadOnly Property SpawnEnd() As DateTime
		Get
			SpawnEnd = m_dateSpawnEnd
		End Get
	End Property

	''' <summary>
	''' The longest span, in days, that the incubation window may cover from one spawn day.
	''' </summary>
	Protected ReadOnly Property IncubationDuration() As Integer
		Get
			IncubationDuration = m_nIncubationDuration
		End Get
	End Property

	''' <summary>
	''' The number of daily rows a juvenile cohort's weight is spread over.
	''' </summary>
	Protected ReadOnly Property RearingDuration() As Integer
		Get
			RearingDuration = m_nRearingDuration
		End Get
	End Property


	''' <summary>
	''' Returns a comma-separated list of location IDs from dtFlowLocations for the reach between
	''' fRMDown and fRMUp. Point and segment searches come first; the tolerance-based fallback is
	''' used only when both find nothing, and an empty string means no location was found.
	''' </summary>
	Protected Function GetFlowLocations(ByVal fRMUp As Single, ByVal fRMDown As Single, ByVal fRMTolerance As Single, ByVal dtFlowLocations As DataTable) As String

		Dim oLocation As MLocation.Location
		Dim nCount, nNumPoints As Integer
		GetFlowLocations = ""

		' Searches both ways from the reach midpoint with a distance of half the reach length, so
		' the reach is covered. For example, fRMUp 12 and fRMDown 10 search around 11 with a
		' distance of 1 each way.
		nNumPoints = MLocation.FindPointsNearPoint(MLocation.enumLookDirection.Both, (fRMUp + fRMDown) / 2.0F, (fRMUp - fRMDown) / 2.0F, (fRMUp - fRMDown) / 2.0F, dtFlowLocations, oLocation)

		If nNumPoints = 1 Then
			GetFlowLocations = oLocation.BestLocID.ToString()
		ElseIf nNumPoints > 1 Then
			For nCount = 0 To nNumPoints - 1
				If GetFlowLocations.Length > 0 Then GetFlowLocations += ","
				GetFlowLocations &= oLocation.arrBestLocIDs(nCount).ToString()
			Next
		End If

		' Adds segments that lie within the reach to any points already found, keeping the comma
		' separator rule.
		nNumPoints = MLocation.FindSegmentsWithinSegment(fRMDown, fRMUp, dtFlowLocations, oLocation)

		If nNumPoints = 1 Then
			If GetFlowLocations.Length > 0 Then GetFlowLocations &= ","
			GetFlowLocations &= oLocation.BestLocID.ToString()
		ElseIf nNumPoints > 1 Then
			For nCount = 0 To nNumPoints - 1
				If GetFlowLocations.Length > 0 Then GetFlowLocations &= ","
				GetFlowLocations &= oLocation.arrBestLocIDs(nCount).ToString()
			Next
		End If

		' Any hit from the two searches ends the function, so the fallback below is never mixed
		' with them.
		If GetFlowLocations.Length > 0 Then
			Exit Function
		End If

		' Fallback: a downstream search from the reach bounds within fRMTolerance.
		oLocation = MLocation.BestLocationForFS2(MLocation.enumLookDirection.DOWNSTREAM, fRMDown, fRMUp, dtFlowLocations, fRMTolerance)

		' A zero FS_RM_Interest is treated as no match, and the result stays empty.
		If oLocation.FS_RM_Interest = 0 Then
			GetFlowLocations = ""

		ElseIf oLocation.BestLocID = Global.DataMaster.MUtilitiesGeneral.enumExists.NO Then

			' With no single best ID, the array is used when its first entry is a real ID.
			' Otherwise the bracketing upstream and downstream IDs are both returned.
			If oLocation.arrBestLocIDs.Length > 0 AndAlso Not oLocation.arrBestLocIDs(0) = Global.DataMaster.MUtilitiesGeneral.enumExists.NO Then
				For nCount = 0 To oLocation.arrBestLocIDs.Length - 1
					If GetFlowLocations.Length > 0 Then GetFlowLocations += ","
					GetFlowLocations &= oLocation.arrBestLocIDs(nCount).ToString()
				Next
			Else
				If GetFlowLocations.Length > 0 Then GetFlowLocations &= ","
				GetFlowLocations &= oLocation.UpstrLocID.ToString()
				GetFlowLocations += ","
				GetFlowLocations &= oLocation.DownstrLocID.ToString()
			End If

		Else
			If GetFlowLocations.Length > 0 Then GetFlowLocations += ","
			GetFlowLocations &= oLocation.BestLocID.ToString()
		End If
	End Function

	''' <summary>
	''' Builds, or returns from cache, the spawn-date table for one reach and fills EmergeDate,
	''' DaysToEmerge and DevPropSum for each spawn day whose DevProp reaches 1.0 within
	''' IncubationDuration days. Returns the row count, or -1 after an exception, when dtSpawnDist
	''' may not hold a usable table.
	''' </summary>
	Protected Function SpawningDistribution(ByVal nReachLocationID As Integer, ByRef dtSpawnDist As DataTable) As Integer

		Dim oDS As DataSet
		Dim dateLastAssignedDate As DateTime
		Dim dateCompletionDate As DateTime

		Try
			If m_dictSpawnDistributions.TryGetValue(nReachLocationID, dtSpawnDist) Then
				Return dtSpawnDist.Rows.Count
			End If

			' Lazy load shared with IncubationDistribution.
			If m_dtATUDailyWeight Is Nothing Then oDS = m_DataMaster.ATUDailyWeight(RunID, PMID, mk_sTblATUDailyWeight) : m_dtATUDailyWeight = oDS.Tables(mk_sTblATUDailyWeight)

			' Sorting by SpawnDate is required: the window below walks rows in order and assumes
			' later rows are later days.
			Dim oUnfilteredView As New DataView(m_dtATUDailyWeight, mk_sTblColReachLocationID & " = " & nReachLocationID.ToString(), mk_sTblColSpawnDate & " ASC", DataViewRowState.CurrentRows)

			dtSpawnDist = oUnfilteredView.ToTable()
			' The reach filter makes this column constant, so it is dropped; the three result
			' columns stay DBNull for days that never reach 1.0.
			dtSpawnDist.Columns.Remove(mk_sTblColReachLocationID)

			dtSpawnDist.Columns.Add(mk_sTblColEmergeDate, GetType(System.DateTime))
			dtSpawnDist.Columns.Add(mk_sTblColDaysToEmerge, GetType(System.Int32))
			dtSpawnDist.Columns.Add(mk_sTblColDevPropSum, GetType(Double))
			' An empty reach is still cached, so later calls skip the query and the filtering.
			If dtSpawnDist.Rows.Count <= 0 Then m_dictSpawnDistributions.Add(nReachLocationID, dtSpawnDist) : Return dtSpawnDist.Rows.Count

			Dim nStartIndex, nEndIndex As Integer
			Dim dblDevCumulative, dblDevProp As Double
			Dim dateTodaysDate, dateEndOfIncubation As DateTime
			nStartIndex = 0 : nEndIndex = 0
			dblDevCumulative = 0.0 : dateTodaysDate = CDate(dtSpawnDist.Rows(0).Item(mk_sTblColSpawnDate))

			' Sliding window: nEndIndex and dblDevCumulative carry over from one start row to the
			' next, and the start row's DevProp is subtracted after use. Each row therefore adds
			' its DevProp only once, and the whole scan stays linear.
			While nStartIndex < dtSpawnDist.Rows.Count
				dateLastAssignedDate = CDate(dtSpawnDist.Rows(nStartIndex).Item(mk_sTblColSpawnDate))
				dateEndOfIncubation = dateLastAssignedDate.AddDays(m_nIncubationDuration)

				' The window grows only while the next row is before the start day plus
				' IncubationDuration and the sum is still under 1.0. If the sum is already 1.0 or
				' more after the subtraction, the window does not grow, and this start row keeps
				' the previous completion date.
				While nEndIndex < dtSpawnDist.Rows.Count AndAlso CDate(dtSpawnDist.Rows(nEndIndex).Item(mk_sTblColSpawnDate)) < dateEndOfIncubation AndAlso dblDevCumulative < 1.0
					dblDevProp = CDbl(dtSpawnDist.Rows(nEndIndex).Item(mk_sTblColDevProp)) : dblDevCumulative += dblDevProp
					nEndIndex += 1
					If dblDevCumulative >= 1.0 Then
						' Emergence is the day after the last day whose DevProp took the sum to
						' 1.0. With DevProp 0.4 on each day, start 0 takes rows 0 to 2 (sum 1.2),
						' so EmergeDate is day 2 plus one and DaysToEmerge is 3.
						dateCompletionDate = CDate(dtSpawnDist.Rows(nEndIndex - 1).Item(mk_sTblColSpawnDate)).AddDays(1.0)
						Exit While
					End If
				End While

				' DaysToEmerge counts rows in the window, which equals days only when spawn dates
				' are consecutive.
				If dblDevCumulative >= 1.0 Then
					dtSpawnDist.Rows(nStartIndex).Item(mk_sTblColEmergeDate) = dateCompletionDate
					dtSpawnDist.Rows(nStartIndex).Item(mk_sTblColDaysToEmerge) = nEndIndex - nStartIndex
					dtSpawnDist.Rows(nStartIndex).Item(mk_sTblColDevPropSum) = dblDevCumulative
				End If

				' Removes the start day from the window before moving on. In the 0.4 example the
				' sum falls to 0.8, and start 1 adds row 3 to reach 1.2.
				dblDevCumulative -= CDbl(dtSpawnDist.Rows(nStartIndex).Item(mk_sTblColDevProp))

				nStartIndex += 1 : dateTodaysDate = dateLastAssignedDate
			End While

			m_dictSpawnDistributions.Add(nReachLocationID, dtSpawnDist)
			Return dtSpawnDist.Rows.Count

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Like SpawningDistribution, but the source Weight becomes CohortWeight and a new Weight
	''' column collects, on each day, the cohort weight of every earlier spawn day whose incubation
	''' window covers it. Returns the row count, or -1 after an exception.
	''' </summary>
	Protected Function IncubationDistribution(ByVal nReachLocationID As Integer, ByRef dtIncubationDist As DataTable) As Integer

		Dim oDS As DataSet

		Try
			If m_dictIncubationDistributions.TryGetValue(nReachLocationID, dtIncubationDist) Then
				Return dtIncubationDist.Rows.Count
			End If

			If m_dtATUDailyWeight Is Nothing Then oDS = m_DataMaster.ATUDailyWeight(RunID, PMID, mk_sTblATUDailyWeight) : m_dtATUDailyWeight = oDS.Tables(mk_sTblATUDailyWeight)

			Dim oUnfilteredView As New DataView(m_dtATUDailyWeight, mk_sTblColReachLocationID & " = " & nReachLocationID.ToString(), mk_sTblColSpawnDate & " ASC", DataViewRowState.CurrentRows)

			dtIncubationDist = oUnfilteredView.ToTable()
			dtIncubationDist.Columns.Remove(mk_sTblColReachLocationID)
			' The rename frees the Weight name for the accumulated column added below.
			dtIncubationDist.Columns(mk_sTblColWeight).ColumnName = mk_sTblColCohortWeight

			dtIncubationDist.Columns.Add(mk_sTblColEmergeDate, GetType(System.DateTime))
			dtIncubationDist.Columns.Add(mk_sTblColDaysToEmerge, GetType(System.Int32))
			dtIncubationDist.Columns.Add(mk_sTblColDevPropSum, GetType(Double))
			dtIncubationDist.Columns.Add(mk_sTblColWeight, GetType(Double))

			' An empty reach is cached as an empty table with the added columns.
			If dtIncubationDist.Rows.Count <= 0 Then m_dictIncubationDistributions.Add(nReachLocationID, dtIncubationDist) : Return dtIncubationDist.Rows.Count

			Dim nStartIndex, nEndIndex, nWaterYear As Integer
			Dim dblCohortWeight, dblDevCumulative, dblDevProp As Double
			Dim dateCompletionDate As DateTime
			nStartIndex = 0 : nEndIndex = 0

			While nStartIndex < dtIncubationDist.Rows.Count

				nEndIndex = nStartIndex
				' The window below overwrites WaterYear on later rows, so the value read here can
				' be one written by an earlier cohort's window rather than the source value.
				nWaterYear = CInt(dtIncubationDist.Rows(nStartIndex).Item(mk_sTblColWaterYear))

				' Days without a cohort weight start no window, but they can still receive weight
				' from earlier cohorts.
				If dtIncubationDist.Rows(nStartIndex).Item(mk_sTblColCohortWeight).Equals(DBNull.Value) Then
					nStartIndex += 1
				Else

					dblCohortWeight = CDbl(dtIncubationDist.Rows(nStartIndex).Item(mk_sTblColCohortWeight))
					' The cohort weight is scaled by WUAProp; a missing WUAProp makes this cohort
					' add 0 to each day it covers.
					If dtIncubationDist.Rows(nStartIndex).Item(mk_sTblColWUAProp).Equals(DBNull.Value) Then
						dblCohortWeight = 0.0
					Else
						dblCohortWeight *= CDbl(dtIncubationDist.Rows(nStartIndex).Item(mk_sTblColWUAProp))
					End If

					dblDevCumulative = 0.0

					' Unlike the spawn table, each start row restarts the sum at 0 and walks its
					' own window of at most IncubationDuration rows, stopping early once the
					' DevProp sum reaches 1.0.
					While nEndIndex - nStartIndex < m_nIncubationDuration AndAlso dblDevCumulative < 1.0 AndAlso nEndIndex < dtIncubationDist.Rows.Count
						If dtIncubationDist.Rows(nEndIndex).Item(mk_sTblColWeight).Equals(DBNull.Value) Then
							dtIncubationDist.Rows(nEndIndex).Item(mk_sTblColWeight) = dblCohortWeight
						Else
							dtIncubationDist.Rows(nEndIndex).Item(mk_sTblColWeight) = CDbl(dtIncubationDist.Rows(nEndIndex).Item(mk_sTblColWeight)) + dblCohortWeight
						End If
						' Every day in the window is tagged with the starting day's water year.
						dtIncubationDist.Rows(nEndIndex).Item(mk_sTblColWaterYear) = nWaterYear

						dblDevProp = CDbl(dtIncubationDist.Rows(nEndIndex).Item(mk_sTblColDevProp)) : dblDevCumulative += dblDevProp : nEndIndex += 1

						If dblDevCumulative >= 1.0 Then
							dateCompletionDate = CDate(dtIncubationDist.Rows(nEndIndex - 1).Item(mk_sTblColSpawnDate)).AddDays(1.0)
							Exit While
						End If

					End While

					' Days whose window runs out before the sum reaches 1.0 keep DBNull emergence
					' columns.
					If dblDevCumulative >= 1.0 Then
						dtIncubationDist.Rows(nStartIndex).Item(mk_sTblColEmergeDate) = dateCompletionDate
						dtIncubationDist.Rows(nStartIndex).Item(mk_sTblColDaysToEmerge) = nEndIndex - nStartIndex
						dtIncubationDist.Rows(nStartIndex).Item(mk_sTblColDevPropSum) = dblDevCumulative
					End If
					nStartIndex += 1
				End If

			End While

			m_dictIncubationDistributions.Add(nReachLocationID, dtIncubationDist)
			Return dtIncubationDist.Rows.Count

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Collapses the reach's spawn table into one row per emergence date: summed Weight, sum of
	''' Weight times WUAProp, and sum of WUAProp. The first computation for a reach also appends the
	''' rows to the merged emergence table.
	''' </summary>
	Protected Function EmergenceDistribution(ByVal nReachLocationID As Integer, ByRef dtEmergeDist As DataTable) As Integer

		Dim nReturnVal As Integer

		Try
			If m_dictEmergeDistributions.TryGetValue(nReachLocationID, dtEmergeDist) Then
				Return dtEmergeDist.Rows.Count
			End If

			Dim dtSpawnDistribution As DataTable
			' The count returned here is not checked.
			nReturnVal = SpawningDistribution(nReachLocationID, dtSpawnDistribution)
			' Only days with a weight, an emergence date and a WUAProp take part, so days that
			' never reached 1.0 drop out.
			Dim oFilteredView As New DataView(dtSpawnDistribution,
			  "((" & mk_sTblColWeight & " IS NOT NULL) AND (" & mk_sTblColEmergeDate & " IS NOT NULL) AND (" & mk_sTblColWUAProp & " IS NOT NULL))",
			  mk_sTblColSpawnDate & " ASC", DataViewRowState.CurrentRows)

			dtEmergeDist = New DataTable : SetupEmergenceTable(dtEmergeDist)
			' Empty results are cached but not merged.
			If oFilteredView.Count <= 0 Then m_dictEmergeDistributions.Add(nReachLocationID, dtEmergeDist) : Return dtEmergeDist.Rows.Count

			Dim nStartIndex, nWaterYear As Integer
			Dim dblCohortWeight As Double
			Dim dateEmergeDate, dateCurrentEmergeDate As DateTime
			' Grouping works on runs of equal EmergeDate in SpawnDate order; a date that reappears
			' after a different one starts a new row.
			nStartIndex = 0 : dblCohortWeight = 0.0 : dateCurrentEmergeDate = CDate(oFilteredView(0).Item(mk_sTblColEmergeDate)) : nWaterYear = CInt(oFilteredView(0).Item(mk_sTblColWaterYear))
			Dim dblNumerator, dblDenominator, dblWeight, dblWUAProp As Double : dblNumerator = 0.0 : dblDenominator = 0.0

			While nStartIndex < oFilteredView.Count

				dateEmergeDate = CDate(oFilteredView(nStartIndex).Item(mk_sTblColEmergeDate))
				dblWeight = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWeight))

				' WaterYear for the group comes from its first row.
				If dateEmergeDate = dateCurrentEmergeDate Then
					dblCohortWeight += dblWeight
					dblWUAProp = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWUAProp))
					dblNumerator += dblWeight * dblWUAProp
					dblDenominator += dblWUAProp
				Else

					' A new emergence date closes the current group. For example, two days with
					' Weight 2 and 4 and WUAProp 0.5 and 0.25 give Weight 6, WeightDotWUAPropSum
					' 2.0 and WUAPropSum 0.75.
					dtEmergeDist.Rows.Add(dateCurrentEmergeDate, nWaterYear, dblCohortWeight, dblNumerator, dblDenominator)
					dblCohortWeight = dblWeight
					dblWUAProp = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWUAProp))
					dblNumerator = dblWeight * dblWUAProp
					dblDenominator = dblWUAProp
					dateCurrentEmergeDate = dateEmergeDate
					nWaterYear = CInt(oFilteredView(nStartIndex).Item(mk_sTblColWaterYear))
				End If

				nStartIndex += 1
			End While

			' Writes the last open group, which the loop never closes.
			dtEmergeDist.Rows.Add(dateCurrentEmergeDate, nWaterYear, dblCohortWeight, dblNumerator, dblDenominator)

			m_dictEmergeDistributions.Add(nReachLocationID, dtEmergeDist)
			' The merged table has no primary key, so Merge appends these rows. The cache check
			' above keeps a reach from being appended twice.
			m_dtEmergeDistMerged.Merge(dtEmergeDist)

			Return dtEmergeDist.Rows.Count

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Combines the merged per-reach emergence rows across reaches. Each date's Weight is the sum
	''' of WeightDotWUAPropSum over the sum of WUAPropSum, a WUAProp-weighted mean. Weights are then
	''' normalized within each water year. Returns 0 when no reach has been merged yet.
	''' </summary>
	Protected Function EmergenceDistribution(ByRef dtEmergeDist As DataTable) As Integer

		Dim dateCurrentEmergeDate As DateTime
		Dim dateEmergeDate As DateTime
		Dim dblNumerator, dblDenominator As Double
		Dim nStartIndex, nWaterYear As Integer

		Try
			dtEmergeDist = New DataTable : SetupEmergenceTable(dtEmergeDist)
			If m_dtEmergeDistMerged.Rows.Count <= 0 Then Return 0

			' Sorting by EmergeDate puts all reaches' rows for one date next to each other, so one
			' pass groups them.
			Dim oFilteredView As New DataView(m_dtEmergeDistMerged, "", mk_sTblColEmergeDate & " ASC", DataViewRowState.CurrentRows)
			If oFilteredView.Count <= 0 Then Return 0

			nStartIndex = 0 : dateCurrentEmergeDate = CDate(oFilteredView(0).Item(mk_sTblColEmergeDate)) : nWaterYear = CInt(oFilteredView(0).Item(mk_sTblColWaterYear))
			dblNumerator = 0.0 : dblDenominator = 0.0

			While nStartIndex < oFilteredView.Count

				dateEmergeDate = CDate(oFilteredView(nStartIndex).Item(mk_sTblColEmergeDate))

				' For example, a date with (1.0, 0.5) from one reach and (1.0, 0.25) from another
				' gets Weight 2.0 / 0.75, about 2.667.
				If dateEmergeDate = dateCurrentEmergeDate Then
					dblNumerator += CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWeightDotWUAPropSum))
					dblDenominator += CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWUAPropSum))
				Else
					' A zero WUAPropSum gives Weight 0 instead of dividing by zero.
					If dblDenominator = 0.0 Then
						dtEmergeDist.Rows.Add(dateCurrentEmergeDate, nWaterYear, 0.0, dblNumerator, dblDenominator)
					Else
						dtEmergeDist.Rows.Add(dateCurrentEmergeDate, nWaterYear, dblNumerator / dblDenominator, dblNumerator, dblDenominator)
					End If

					dblNumerator = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWeightDotWUAPropSum))
					dblDenominator = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWUAPropSum))
					dateCurrentEmergeDate = dateEmergeDate
					nWaterYear = CInt(oFilteredView(nStartIndex).Item(mk_sTblColWaterYear))
				End If

				nStartIndex += 1
			End While
			If dblDenominator = 0.0 Then
				dtEmergeDist.Rows.Add(dateCurrentEmergeDate, nWaterYear, 0.0, dblNumerator, dblDenominator)
			Else
				dtEmergeDist.Rows.Add(dateCurrentEmergeDate, nWaterYear, dblNumerator / dblDenominator, dblNumerator, dblDenominator)
			End If

			' Water-year groups must be contiguous for the normalization, which holds here because
			' rows are in date order.
			NormalizeWeights(dtEmergeDist)
			Return dtEmergeDist.Rows.Count

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Builds the reach's juvenile table: one row per emergence date, with CohortWeight and the two
	''' WUAProp sums, padded with zero rows. It then spreads each row's CohortWeight over
	''' RearingDuration rows into Weight. The first computation for a reach also appends the result
	''' to the merged juvenile table.
	''' </summary>
	Protected Function JuvenileDistribution(ByVal nReachLocationID As Integer, ByRef dtJuvenileDist As DataTable) As Integer

		Dim oFilteredView As DataView
		Dim dtSpawnDistribution As DataTable
		Dim nStartIndex, nEndIndex, nTooLateEndIndex, nWaterYear, nNewWaterYear, nCount As Integer
		Dim dblCohortWeight, dblWeight, dblWUAProp As Double
		Dim dateFirstEmergeDate, dateEmergeDate, dateStartPrevWaterYear As DateTime

		Try
			If m_dictJuvenileDistributions.TryGetValue(nReachLocationID, dtJuvenileDist) Then
				Return dtJuvenileDist.Rows.Count
			End If

			nCount = SpawningDistribution(nReachLocationID, dtSpawnDistribution)
			' Stricter than the emergence filter: Weight and WUAProp must also be greater than
			' zero.
			oFilteredView = New DataView(dtSpawnDistribution,
			  "((" & mk_sTblColWeight & " IS NOT NULL) AND (" & mk_sTblColWeight & " > 0.0) AND (" &
			  mk_sTblColEmergeDate & " IS NOT NULL) AND (" & mk_sTblColWUAProp & " IS NOT NULL) AND (" & mk_sTblColWUAProp & " > 0.0))",
			  mk_sTblColSpawnDate & " ASC", DataViewRowState.CurrentRows)

			dtJuvenileDist = New DataTable : SetupJuvenileTable(dtJuvenileDist)
			If oFilteredView.Count <= 0 Then m_dictJuvenileDistributions.Add(nReachLocationID, dtJuvenileDist) : Return dtJuvenileDist.Rows.Count

			' dateFirstEmergeDate holds the emergence date of the group being built.
			nStartIndex = 0 : dblCohortWeight = 0.0 : dateFirstEmergeDate = CDate(oFilteredView(0).Item(mk_sTblColEmergeDate))
			nWaterYear = CInt(oFilteredView(0).Item(mk_sTblColWaterYear))
			Dim dblNumerator, dblDenominator, dblNewWUAProp As Double : dblNumerator = 0.0 : dblDenominator = 0.0

			While nStartIndex < oFilteredView.Count

				dateEmergeDate = CDate(oFilteredView(nStartIndex).Item(mk_sTblColEmergeDate))
				dblWeight = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWeight))

				' Rows with the same emergence date are summed into one cohort, as in
				' EmergenceDistribution.
				If dateEmergeDate = dateFirstEmergeDate Then
					dblCohortWeight += dblWeight
					dblWUAProp = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWUAProp))
					dblNumerator += dblWeight * dblWUAProp
					dblDenominator += dblWUAProp
				Else

					' Weight starts at 0.0 so the spreading pass below can add to it.
					dtJuvenileDist.Rows.Add(dateFirstEmergeDate, nWaterYear, dblCohortWeight, dblNumerator, dblDenominator, 0.0)

					nNewWaterYear = CInt(oFilteredView(nStartIndex).Item(mk_sTblColWaterYear))

					' When the water year changes, a fixed RearingDuration - 1 daily zero rows
					' follow the closed group, whatever the gap to the next emergence date.
					If nWaterYear <> nNewWaterYear Then
						dateStartPrevWaterYear = dateFirstEmergeDate.AddDays(1.0)

						For nCount = 1 To RearingDuration - 1
							dtJuvenileDist.Rows.Add(dateStartPrevWaterYear, nWaterYear, 0.0, 0.0, 0.0, 0.0)
							dateStartPrevWaterYear = dateStartPrevWaterYear.AddDays(1.0)
						Next
					Else
						' Within a water year, zero rows fill each missing day up to, but not
						' including, the next emergence date, giving one row per day.
						dateStartPrevWaterYear = dateFirstEmergeDate.AddDays(1.0)

						While dateEmergeDate > dateStartPrevWaterYear
							dtJuvenileDist.Rows.Add(dateStartPrevWaterYear, nWaterYear, 0.0, 0.0, 0.0, 0.0)
							dateStartPrevWaterYear = dateStartPrevWaterYear.AddDays(1.0)
						End While
					End If

					dblCohortWeight = dblWeight
					dblNewWUAProp = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWUAProp))
					dblNumerator = dblWeight * dblNewWUAProp
					dblDenominator = dblNewWUAProp
					dateFirstEmergeDate = dateEmergeDate
					nWaterYear = nNewWaterYear
				End If

				nStartIndex += 1
			End While

			' Closes the last group and pads RearingDuration - 1 zero rows after it, so the last
			' cohort has a full rearing window.
			dtJuvenileDist.Rows.Add(dateFirstEmergeDate, nWaterYear, dblCohortWeight, dblNumerator, dblDenominator, 0.0)
			dateStartPrevWaterYear = dateEmergeDate.AddDays(1.0)

			For nCount = 1 To RearingDuration - 1
				dtJuvenileDist.Rows.Add(dateStartPrevWaterYear, nWaterYear, 0.0, 0.0, 0.0, 0.0)
				dateStartPrevWaterYear = dateStartPrevWaterYear.AddDays(1.0)
			Next

			' The last start row whose window still fits; the trailing pad rows start no window of
			' their own.
			nTooLateEndIndex = dtJuvenileDist.Rows.Count - RearingDuration

			' Adds each row's CohortWeight to itself and the next RearingDuration - 1 rows. With
			' RearingDuration 3, cohort weights 5 and 3 followed by two pad rows give Weight 5, 8,
			' 8, 3.
			For nStartIndex = 0 To nTooLateEndIndex
				dateFirstEmergeDate = CDate(dtJuvenileDist.Rows(nStartIndex).Item(mk_sTblColEmergeDate))
				dblCohortWeight = CDbl(dtJuvenileDist.Rows(nStartIndex).Item(mk_sTblColCohortWeight))

				For nEndIndex = 0 To RearingDuration - 1
					dtJuvenileDist.Rows(nStartIndex + nEndIndex).Item(mk_sTblColWeight) = CDbl(dtJuvenileDist.Rows(nStartIndex + nEndIndex).Item(mk_sTblColWeight)) + dblCohortWeight
					dateFirstEmergeDate = CDate(dtJuvenileDist.Rows(nStartIndex + nEndIndex).Item(mk_sTblColEmergeDate))
				Next
			Next

			m_dictJuvenileDistributions.Add(nReachLocationID, dtJuvenileDist)
			m_dtJuvenileDistMerged.Merge(dtJuvenileDist)

			Return dtJuvenileDist.Rows.Count

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Combines the merged per-reach juvenile rows by emergence date. Each date's CohortWeight is
	''' the sum of CohortDotWUAPropSum over the sum of WUAPropSum. CohortWeight is then normalized
	''' within each water year and spread over RearingDuration rows, as in the per-reach overload.
	''' Returns 0 when nothing has been merged.
	''' </summary>
	Protected Function JuvenileDistribution(ByRef dtJuvenileDist As DataTable) As Integer

		Dim oFilteredView As DataView
		Dim nStartIndex, nEndIndex, nTooLateEndIndex, nWaterYear As Integer
		Dim dblCohortWeight, dblDenominator, dblNumerator As Double
		Dim dateFirstEmergeDate, dateEmergeDate As DateTime

		Try

			dtJuvenileDist = New DataTable : SetupJuvenileTable(dtJuvenileDist)
			If m_dtJuvenileDistMerged.Rows.Count <= 0 Then Return 0

			' Pad rows from each reach add 0 to both sums, so a date with only pad rows still gets
			' a row, with CohortWeight 0.
			oFilteredView = New DataView(m_dtJuvenileDistMerged, "", mk_sTblColEmergeDate & " ASC", DataViewRowState.CurrentRows)
			If oFilteredView.Count <= 0 Then Return 0

			nStartIndex = 0 : dateFirstEmergeDate = CDate(oFilteredView(0).Item(mk_sTblColEmergeDate))
			nWaterYear = CInt(oFilteredView(0).Item(mk_sTblColWaterYear))

			dblNumerator = 0.0 : dblDenominator = 0.0

			While nStartIndex < oFilteredView.Count
				dateEmergeDate = CDate(oFilteredView(nStartIndex).Item(mk_sTblColEmergeDate))

				' WaterYear for a date comes from the first row the sorted view yields for it.
				If dateEmergeDate = dateFirstEmergeDate Then
					dblNumerator += CDbl(oFilteredView(nStartIndex).Item(mk_sTblColCohortDotWUAPropSum))
					dblDenominator += CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWUAPropSum))
				Else
					If dblDenominator = 0.0 Then
						dtJuvenileDist.Rows.Add(dateFirstEmergeDate, nWaterYear, 0.0, dblNumerator, dblDenominator, 0.0)
					Else
						dtJuvenileDist.Rows.Add(dateFirstEmergeDate, nWaterYear, dblNumerator / dblDenominator, dblNumerator, dblDenominator, 0.0)
					End If

					dblNumerator = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColCohortDotWUAPropSum))
					dblDenominator = CDbl(oFilteredView(nStartIndex).Item(mk_sTblColWUAPropSum))
					dateFirstEmergeDate = dateEmergeDate
					nWaterYear = CInt(oFilteredView(nStartIndex).Item(mk_sTblColWaterYear))
				End If

				nStartIndex += 1
			End While

			If dblDenominator = 0.0 Then
				dtJuvenileDist.Rows.Add(dateFirstEmergeDate, nWaterYear, 0.0, dblNumerator, dblDenominator, 0.0)
			Else
				dtJuvenileDist.Rows.Add(dateFirstEmergeDate, nWaterYear, dblNumerator / dblDenominator, dblNumerator, dblDenominator, 0.0)
			End If

			' Normalization runs before the spreading, so each Weight is a sum of normalized
			' cohort shares.
			NormalizeDailyTable(mk_sTblColWaterYear, mk_sTblColCohortWeight, dtJuvenileDist)
			' The spreading moves by rows, not dates, so it relies on one row per date, which the
			' grouping above gives.
			nTooLateEndIndex = dtJuvenileDist.Rows.Count - RearingDuration

			For nStartIndex = 0 To nTooLateEndIndex
				dateFirstEmergeDate = CDate(dtJuvenileDist.Rows(nStartIndex).Item(mk_sTblColEmergeDate))
				dblCohortWeight = CDbl(dtJuvenileDist.Rows(nStartIndex).Item(mk_sTblColCohortWeight))

				For nEndIndex = 0 To RearingDuration - 1
					dtJuvenileDist.Rows(nStartIndex + nEndIndex).Item(mk_sTblColWeight) = CDbl(dtJuvenileDist.Rows(nStartIndex + nEndIndex).Item(mk_sTblColWeight)) + dblCohortWeight
					dateFirstEmergeDate = CDate(dtJuvenileDist.Rows(nStartIndex + nEndIndex).Item(mk_sTblColEmergeDate))
				Next
			Next

			Return dtJuvenileDist.Rows.Count

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Returns in dtEggPeriodDist a copy of the reach's spawn table with a row inserted for each
	''' missing day between spawn dates. The source Weight column is kept as CohortWeight, and an
	''' empty Weight column is added. Returns 0 on success, the negative spawn result if that
	''' failed, or -1 after an exception.
	''' </summary>
	Protected Function TestEggPeriodDistribution(ByVal nReachLocationID As Integer, ByRef dtEggPeriodDist As DataTable) As Integer

		Try

			Dim nCount As Integer
			' This starts as the cached spawn table for the reach. The column changes below are made
			' on a copy, so that cache keeps its columns.
			nCount = SpawningDistribution(nReachLocationID, dtEggPeriodDist)
			If nCount < 0 Then Return nCount

			dtEggPeriodDist = dtEggPeriodDist.Copy()
			dtEggPeriodDist.Columns(mk_sTblColWeight).ColumnName = mk_sTblColCohortWeight
			dtEggPeriodDist.Columns.Add(mk_sTblColWeight, GetType(Double))
			If dtEggPeriodDist.Rows.Count <= 0 Then Return 0

			Dim nStartIndex As Integer
			Dim dateDateToInsert As DateTime
			Dim bDoneInserting As Boolean
			Dim oDataRow As DataRow

			' dateDateToInsert is the next day the table should contain.
			nStartIndex = 0 : dateDateToInsert = CDate(dtEggPeriodDist.Rows(0).Item(mk_sTblColSpawnDate)) : bDoneInserting = False

			While nStartIndex < dtEggPeriodDist.Rows.Count
				'we are going to insert another row into the datatable but haven't added anything yet
				While dateDateToInsert < CDate(dtEggPeriodDist.Rows(nStartIndex).Item(mk_sTblColSpawnDate))
					oDataRow = dtEggPeriodDist.NewRow()
					oDataRow.ItemArray = dtEggPeriodDist.Rows(nStartIndex).ItemArray
					oDataRow(0) = dateDateToInsert
					dtEggPeriodDist.Rows.InsertAt(oDataRow, nStartIndex)
					nStartIndex += 1
					dateDateToInsert = dateDateToInsert.AddDays(1.0)
				End While

				' Skips past the existing row and expects the following day next.
				dateDateToInsert = CDate(dtEggPeriodDist.Rows(nStartIndex).Item(mk_sTblColSpawnDate)).AddDays(1.0)
				nStartIndex += 1
			End While

			Return 0

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Column order matters: callers add rows by position as EmergeDate, WaterYear, Weight,
	''' WeightDotWUAPropSum, WUAPropSum.
	''' </summary>
	Private Sub SetupEmergenceTable(ByRef dtEmergence As DataTable)

		dtEmergence.Columns.Add(mk_sTblColEmergeDate, GetType(System.DateTime))
		dtEmergence.Columns.Add(mk_sTblColWaterYear, GetType(Integer))
		dtEmergence.Columns.Add(mk_sTblColWeight, GetType(Double))
		dtEmergence.Columns.Add(mk_sTblColWeightDotWUAPropSum, GetType(Double))
		dtEmergence.Columns.Add(mk_sTblColWUAPropSum, GetType(Double))

	End Sub

	''' <summary>
	''' Positional order for Rows.Add: EmergeDate, WaterYear, CohortWeight, CohortDotWUAPropSum,
	''' WUAPropSum, Weight.
	''' </summary>
	Private Sub SetupJuvenileTable(ByRef dtJuvenile As DataTable)

		dtJuvenile.Columns.Add(mk_sTblColEmergeDate, GetType(System.DateTime))
		dtJuvenile.Columns.Add(mk_sTblColWaterYear, GetType(Integer))
		dtJuvenile.Columns.Add(mk_sTblColCohortWeight, GetType(Double))
		dtJuvenile.Columns.Add(mk_sTblColCohortDotWUAPropSum, GetType(Double))
		dtJuvenile.Columns.Add(mk_sTblColWUAPropSum, GetType(Double))
		dtJuvenile.Columns.Add(mk_sTblColWeight, GetType(Double))

	End Sub

	''' <summary>
	''' Same per-year normalization as NormalizeDailyTable, fixed to WaterYear and Weight, but
	''' summing values as Double instead of Single.
	''' </summary>
	Private Sub NormalizeWeightsV1(ByRef dtWeights As DataTable)

		Try
			If dtWeights.Rows.Count <= 0 Then Exit Sub

			Dim nStartIndex, nEndIndex, nCurrentWaterYear As Integer
			Dim dblSumWeights As Double
			nStartIndex = 0 : nCurrentWaterYear = CInt(dtWeights.Rows(0).Item(mk_sTblColWaterYear))

			While nStartIndex < dtWeights.Rows.Count

				dblSumWeights = 0.0 : nEndIndex = nStartIndex

				While nEndIndex < dtWeights.Rows.Count AndAlso nCurrentWaterYear = CInt(dtWeights.Rows(nEndIndex).Item(mk_sTblColWaterYear))
					If Not dtWeights.Rows(nEndIndex).Item(mk_sTblColWeight).Equals(DBNull.Value) Then dblSumWeights += CDbl(dtWeights.Rows(nEndIndex).Item(mk_sTblColWeight))
					nEndIndex += 1
				End While

				While nStartIndex < nEndIndex
					If Not dtWeights.Rows(nStartIndex).Item(mk_sTblColWeight).Equals(DBNull.Value) Then
						If dblSumWeights = 0.0 Then
							dtWeights.Rows(nStartIndex).Item(mk_sTblColWeight) = 0.0
						Else
							dtWeights.Rows(nStartIndex).Item(mk_sTblColWeight) = CSng(dtWeights.Rows(nStartIndex).Item(mk_sTblColWeight)) / dblSumWeights
						End If
					End If
					nStartIndex += 1
				End While

				If nEndIndex < dtWeights.Rows.Count Then nCurrentWaterYear = CInt(dtWeights.Rows(nEndIndex).Item(mk_sTblColWaterYear))
			End While

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
		End Try

	End Sub

	''' <summary>
	''' Normalizes the Weight column within each run of equal WaterYear.
	''' </summary>
	Private Sub NormalizeWeights(ByRef dtWeights As DataTable)

		Try
			NormalizeDailyTable(mk_sTblColWaterYear, mk_sTblColWeight, dtWeights)
		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
		End Try

	End Sub

	''' <summary>
	''' Divides each non-null sColNormalize value by the sum of that column over its run of equal
	''' sColYear values, so each run sums to 1. For example, two rows of one year holding 1 and 3
	''' become 0.25 and 0.75. Runs are found by scanning, so rows of one year must be contiguous; a
	''' year that reappears later is normalized separately.
	''' </summary>
	Private Sub NormalizeDailyTable(ByVal sColYear As String, ByVal sColNormalize As String, ByRef dtDailyData As DataTable)

		Try
			If dtDailyData.Rows.Count <= 0 Then Exit Sub

			Dim nStartIndex, nEndIndex, nCurrentYear As Integer
			Dim dblSumWeights As Double
			nStartIndex = 0 : nCurrentYear = CInt(dtDailyData.Rows(0).Item(sColYear))

			While nStartIndex < dtDailyData.Rows.Count

				' First pass: finds where the run ends and sums its non-null values, read as
				' Single.
				dblSumWeights = 0.0 : nEndIndex = nStartIndex

				While nEndIndex < dtDailyData.Rows.Count AndAlso nCurrentYear = CInt(dtDailyData.Rows(nEndIndex).Item(sColYear))
					If Not dtDailyData.Rows(nEndIndex).Item(sColNormalize).Equals(DBNull.Value) Then dblSumWeights += CSng(dtDailyData.Rows(nEndIndex).Item(sColNormalize))
					nEndIndex += 1
				End While

				' Second pass over the same run. DBNull values stay DBNull, and an all-zero run is
				' set to 0 instead of dividing by zero.
				While nStartIndex < nEndIndex
					If Not dtDailyData.Rows(nStartIndex).Item(sColNormalize).Equals(DBNull.Value) Then
						If dblSumWeights = 0.0 Then
							dtDailyData.Rows(nStartIndex).Item(sColNormalize) = 0.0
						Else
							dtDailyData.Rows(nStartIndex).Item(sColNormalize) = CSng(dtDailyData.Rows(nStartIndex).Item(sColNormalize)) / dblSumWeights
						End If
					End If


					nStartIndex += 1
				End While

				' Starts the next run from the first row of a different year.
				If nEndIndex < dtDailyData.Rows.Count Then nCurrentYear = CInt(dtDailyData.Rows(nEndIndex).Item(sColYear))

			End While

		Catch ex As Exception
			Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
		End Try

	End Sub

End Class
