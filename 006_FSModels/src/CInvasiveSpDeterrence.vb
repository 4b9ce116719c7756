' Scores how well salinity in each region supports deterring invasive species, for every simulated
' year. The constructor loads the rule set, period of interest, regions, their locations and their
' weights. Run then walks each year, checks that each region has EC data, and averages converted
' salinity over the region's locations day by day. From those daily values it takes centred
' running averages and sudden-change flags, and keeps their yearly extremes. Each region gets a
' colour category, and the weighted region categories roll up into one yearly category; daily rows
' are buffered per region in the nested output class and saved when the region finishes.
Imports PhysicalModels
Imports System.Globalization
Imports DataMaster.MUtilitiesGeneral
Imports DataMaster
Imports DataMaster.DataMaster

Public Class CInvasiveSpDeterrence : Inherits CFSBase : Implements IFSModel

    ''' <summary>
    ''' EC source shared by every salinity lookup; it supplies EC values, EC-to-salinity conversion,
    ''' water year types and the raw EC table used for availability checks.
    ''' </summary>
    Private m_oECData As EC

    ''' <summary>
    ''' One row per region; Run reads its RegionID column and processes the regions in row order.
    ''' </summary>
    Private m_Regions As DataTable
    ''' <summary>
    ''' Maps each RegionID to its InsideLocationID rows; filtered per region both for averaging and
    ''' for the EC availability test.
    ''' </summary>
    Private m_LocationsByRegion As DataTable

    ''' <summary>
    ''' Only the month of the period start is kept; the day is always taken as the 1st.
    ''' </summary>
    Private m_StartMonth As Int32
    Private m_EndMonth As Int32
    Private m_EndDay As Int32
    Private m_DurationOk As Int32
    Private m_DurationGood As Int32
    ''' <summary>
    ''' Tolerance bands compared against the yearly minimum and maximum running averages in
    ''' AssignRegionCategory; the Good pair is tested first, so a breach of it means HighRisk
    ''' whatever the Ok pair says.
    ''' </summary>
    Private m_ToleranceMinGood As Single
    Private m_ToleranceMaxGood As Single
    Private m_ToleranceMinOk As Single
    Private m_ToleranceMaxOk As Single
    Private m_MultiYearMinGood As Int32
    Private m_MultiYearMinOk As Int32
    Private m_SuddennessOkFromValue As Single
    Private m_SuddennessOkToValue As Single
    Private m_SuddennessGoodFromValue As Single
    Private m_SuddennessGoodToValue As Single
    Private m_SuddennessOkMaxDays As Int32
    Private m_SuddennessGoodMaxDays As Int32

    ''' <summary>
    ''' Weights keyed by the SpatialLocationID column but looked up in UpdateMultiRegionRollup with
    ''' a RegionID, so each region needs an entry here.
    ''' </summary>
    Private m_LocationWeightDictionary As Dictionary(Of Int32, Single)

    ''' <summary>
    ''' Buffers one region's daily rows in a DataSet shaped by the data layer, then saves them all
    ''' in one call; Run makes a new instance for each region.
    ''' </summary>
    Private Class InvasiveSpeciesDeterrenceOutput
        Private m_DM As DataMasterFSModels
        Private m_dsInvasiveSpeciesDeterrence As DataSet
        Public Sub New(ByRef myDM As DataMasterFSModels)
            Try
                m_DM = myDM
                ' The empty table structure comes from the data layer, so the column names used in
                ' Add must match it.
                m_dsInvasiveSpeciesDeterrence = Me.DataMaster.GetInvasiveDeterrenceOutputDSstructure()
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub
        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return m_DM
            End Get
        End Property
        Public ReadOnly Property OutputDataSet() As DataSet
            Get
                Return Me.m_dsInvasiveSpeciesDeterrence
            End Get
        End Property
        ''' <summary>
        ''' Copies one output structure into a new row of the first table; the RegionId goes into
        ''' the LocationID column.
        ''' </summary>
        Public Sub Add(ByVal outItem As FSOut_InvasiveSpeciesDeterrence)
            Try
                Dim dr As DataRow = Me.m_dsInvasiveSpeciesDeterrence.Tables(0).NewRow

                dr("RunID") = outItem.RunId
                dr("PmID") = outItem.PmId
                dr("LocationID") = outItem.RegionId
                dr("Date") = outItem.Date
                ' NaN values are skipped, so those columns keep whatever a new row holds by
                ' default rather than a NaN.
                If Not Single.IsNaN(Convert.ToSingle(outItem.SalinityDay)) Then dr("SalinityDay") = outItem.SalinityDay
                If Not Single.IsNaN(Convert.ToSingle(outItem.SalinityRunningAvgOk)) Then dr("SalinityRunningAvgOk") = outItem.SalinityRunningAvgOk
                If Not Single.IsNaN(Convert.ToSingle(outItem.SalinityRunningAvgGood)) Then dr("SalinityRunningAvgGood") = outItem.SalinityRunningAvgGood
                ' Flags are written only when True; a False flag leaves the column at its default.
                If outItem.SuddennessPoorToOk = True Then dr("SuddennessPoorToOk") = outItem.SuddennessPoorToOk
                If outItem.SuddennessOkToGood = True Then dr("SuddennessOkToGood") = outItem.SuddennessOkToGood
                dr("ColorID") = outItem.ColorID

                Me.m_dsInvasiveSpeciesDeterrence.Tables(0).Rows.Add(dr)

            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub
        Public Function WriteToDB() As DataMaster.DataMaster.enumOutputWriteStatus
            Try
                ' Fail is set first so that any path through the handler reports Fail unless the
                ' save itself returns a status.
                WriteToDB = enumOutputWriteStatus.Fail
                WriteToDB = Me.DataMaster.SaveInvasiveDeterrenceModelOutput(Me.m_dsInvasiveSpeciesDeterrence)
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
                WriteToDB = enumOutputWriteStatus.Fail
            End Try
        End Function
    End Class
    ''' <summary>
    ''' One daily output record; the two running averages use index 0 for the Ok window and index 1
    ''' for the Good window, matching the arrays built in CalculateSalinityRunningAverages.
    ''' </summary>
    Public Structure FSOut_InvasiveSpeciesDeterrence
        Public RunId As Int32
        Public PmId As DataMaster.DataMaster.enumPMID
        Public RegionId As Int32
        Public [Date] As DateTime
        Public SalinityDay As Nullable(Of Single)
        Public SalinityRunningAvgOk As Nullable(Of Single)
        Public SalinityRunningAvgGood As Nullable(Of Single)
        Public SuddennessPoorToOk As Boolean
        Public SuddennessOkToGood As Boolean
        Public ColorID As enumSummaryOut_ThresholdColors
    End Structure

    ''' <summary>
    ''' Reads all settings once, so Run depends on everything here being loaded. Any missing table,
    ''' empty RuleSet or PeriodOfInterest, or bad value throws, and the handler logs it, leaving the
    ''' remaining settings at their defaults.
    ''' </summary>
    Public Sub New(ByVal nRunID As Int32, ByVal dateSimStart As DateTime, ByVal dateSimEnd As DateTime, ByVal nPMID As DataMaster.DataMaster.enumPMID, ByRef oEC As EC, ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, dtScenarioDetails)
        Try
            m_oECData = oEC

            Dim dsSettings As DataSet

            Dim nRuleDataInstanceID As Int32

            ' Every RuleSet value below is read from the first row only.
            dsSettings = Me.DataMaster.GetInvasiveDeterrenceSettings(nPMID, nRunID)

            ' The tables are copied because the settings DataSet is disposed at the end of this
            ' constructor.
            Me.Regions = dsSettings.Tables("Regions").Copy
            Me.m_LocationsByRegion = dsSettings.Tables("LocationsByRegion").Copy
            Me.ThresholdId = dsSettings.Tables("RuleSet").Rows(0).Item("ThresholdID")
            nRuleDataInstanceID = dsSettings.Tables("RuleSet").Rows(0).Item("DataInstanceID")
            Me.ToleranceMinGood = Convert.ToSingle(dsSettings.Tables("RuleSet").Rows(0).Item("ToleranceMinGood"))
            Me.ToleranceMaxGood = Convert.ToSingle(dsSettings.Tables("RuleSet").Rows(0).Item("ToleranceMaxGood"))
            Me.ToleranceMinOk = Convert.ToSingle(dsSettings.Tables("RuleSet").Rows(0).Item("ToleranceMinOk"))
            Me.ToleranceMaxOk = Convert.ToSingle(dsSettings.Tables("RuleSet").Rows(0).Item("ToleranceMaxOk"))

            Me.DurationGood = dsSettings.Tables("RuleSet").Rows(0).Item("DurationGood")
            Me.DurationOk = dsSettings.Tables("RuleSet").Rows(0).Item("DurationOk")

            Me.MultiYearMinGood = dsSettings.Tables("RuleSet").Rows(0).Item("MultiYearMinGood")
            Me.MultiYearMinOk = dsSettings.Tables("RuleSet").Rows(0).Item("MultiYearMinOk")

            Me.SuddennessOkFromValue = Convert.ToSingle(dsSettings.Tables("RuleSet").Rows(0).Item("SuddennessOkFromValue"))
            Me.SuddennessOkToValue = Convert.ToSingle(dsSettings.Tables("RuleSet").Rows(0).Item("SuddennessOkToValue"))

            Me.SuddennessGoodFromValue = Convert.ToSingle(dsSettings.Tables("RuleSet").Rows(0).Item("SuddennessGoodFromValue"))
            Me.SuddennessGoodToValue = Convert.ToSingle(dsSettings.Tables("RuleSet").Rows(0).Item("SuddennessGoodToValue"))

            Me.SuddennessOkMaxDays = dsSettings.Tables("RuleSet").Rows(0).Item("SuddennessOkMaxDays")
            Me.SuddennessGoodMaxDays = dsSettings.Tables("RuleSet").Rows(0).Item("SuddennessGoodMaxDays")

            ' Only month and day are kept from the period dates; Run applies them to every
            ' simulated year.
            Dim dateStart As DateTime = Convert.ToDateTime(dsSettings.Tables("PeriodOfInterest").Rows(0).Item("StartDate"))
            Me.StartMonth = dateStart.Month
            Dim dateEnd As DateTime = Convert.ToDateTime(dsSettings.Tables("PeriodOfInterest").Rows(0).Item("EndDate"))
            Me.EndMonth = dateEnd.Month
            Me.EndDay = dateEnd.Day

            ' Must be created before PopulateLocationWeightDictionary, which clears and fills it
            ' through the property.
            Me.m_LocationWeightDictionary = New Dictionary(Of Int32, Single)
            PopulateLocationWeightDictionary(dsSettings.Tables("LocationWeights"))

            'Document Scen Details - RuleSet
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, nPMID, enumMetaDataType.RuleSet, nRuleDataInstanceID, True, False)

            'Document Scen Details - Threshold
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, nPMID, enumMetaDataType.Threshold, Me.ThresholdId, False, True)

            ' Safe to dispose here because the tables that are kept were copied above.
            dsSettings.Dispose()
            dsSettings = Nothing

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub

    Public Property ThresholdId() As Integer
        Get
            Return m_ThresholdId
        End Get
        Set(ByVal value As Integer)
            m_ThresholdId = value
        End Set
    End Property
    Private m_ThresholdId As Integer

    ''' <summary>
    ''' Exposes the same dictionary the constructor fills; replacing it changes the weights used by
    ''' later rollups.
    ''' </summary>
    Public Property LocationWeightDictionary() As Dictionary(Of Int32, Single)
        Get
            Return m_LocationWeightDictionary
        End Get
        Set(ByVal value As Dictionary(Of Int32, Single))
            m_LocationWeightDictionary = value
        End Set
    End Property

    Public Property Regions() As DataTable
        Get
            Return m_Regions
        End Get
        Set(ByVal value As DataTable)
            m_Regions = value
        End Set
    End Property

    Public Property LocationsByRegion() As DataTable
        Get
            Return m_LocationsByRegion
        End Get
        Set(ByVal value As DataTable)
            m_LocationsByRegion = value
        End Set
    End Property

    Public Property StartMonth() As Int32
        Get
            Return m_StartMonth
        End Get
        Set(ByVal value As Int32)
            m_StartMonth = value
        End Set
    End Property

    Public Property EndMonth() As Int32
        Get
            Return m_EndMonth
        End Get
        Set(ByVal value As Int32)
            m_EndMonth = value
        End Set
    End Property

    ''' <summary>
    ''' With EndMonth, sets the last day of the yearly period; Run builds it with DateSerial for
    ''' each year.
    ''' </summary>
    Public Property EndDay() As Int32
        Get
            Return m_EndDay
        End Get
        Set(ByVal value As Int32)
            m_EndDay = value
        End Set
    End Property

    Public Property DurationOk() As Int32
        Get
            Return m_DurationOk
        End Get
        Set(ByVal value As Int32)
            m_DurationOk = value
        End Set
    End Property

    Public Property DurationGood() As Int32
        Get
            Return m_DurationGood
        End Get
        Set(ByVal value As Int32)
            m_DurationGood = value
        End Set
    End Property

    Public Property ToleranceMinGood() As Single
        Get
            Return m_ToleranceMinGood
        End Get
        Set(ByVal value As Single)
            m_ToleranceMinGood = value
        End Set
    End Property

    Public Property ToleranceMaxGood() As Single
        Get
            Return m_ToleranceMaxGood
        End Get
        Set(ByVal value As Single)
            m_ToleranceMaxGood = value
        End Set
    End Property

    Public Property ToleranceMinOk() As Single
        Get
            Return m_ToleranceMinOk
        End Get
        Set(ByVal value As Single)
            m_ToleranceMinOk = value
        End Set
    End Property

    Public Property ToleranceMaxOk() As Single
        Get
            Return m_ToleranceMaxOk
        End Get
        Set(ByVal value As Single)
            m_ToleranceMaxOk = value
        End Set
    End Property

    Public Property MultiYearMinGood() As Int32
        Get
            Return m_MultiYearMinGood
        End Get
        Set(ByVal value As Int32)
            m_MultiYearMinGood = value
        End Set
    End Property

    Public Property MultiYearMinOk() As Int32
        Get
            Return m_MultiYearMinOk
        End Get
        Set(ByVal value As Int32)
            m_MultiYearMinOk = value
        End Set
    End Property

    Public Property SuddennessOkFromValue() As Single
        Get
            Return m_SuddennessOkFromValue
        End Get
        Set(ByVal value As Single)
            m_SuddennessOkFromValue = value
        End Set
    End Property

    Public Property SuddennessOkToValue() As Single
        Get
            Return m_SuddennessOkToValue
        End Get
        Set(ByVal value As Single)
            m_SuddennessOkToValue = value
        End Set
    End Property

    Public Property SuddennessGoodFromValue() As Single
        Get
            Return m_SuddennessGoodFromValue
        End Get
        Set(ByVal value As Single)
            m_SuddennessGoodFromValue = value
        End Set
    End Property

    Public Property SuddennessGoodToValue() As Single
        Get
            Return m_SuddennessGoodToValue
        End Get
        Set(ByVal value As Single)
            m_SuddennessGoodToValue = value
        End Set
    End Property

    Public Property SuddennessOkMaxDays() As Int32
        Get
            Return m_SuddennessOkMaxDays
        End Get
        Set(ByVal value As Int32)
            m_SuddennessOkMaxDays = value
        End Set
    End Property

    Public Property SuddennessGoodMaxDays() As Int32
        Get
            Return m_SuddennessGoodMaxDays
        End Get
        Set(ByVal value As Int32)
            m_SuddennessGoodMaxDays = value
        End Set
    End Property

    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Invasive Species Deterrence Model running..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Invasive Species Deterrence Model finished"
        End Get
    End Property

    ''' <summary>
    ''' Clears earlier output for this run and PM before writing anything, so a rerun does not
    ''' duplicate rows. Each year region results are saved as they finish, and the yearly rollup
    ''' comes last. An exception anywhere is logged and stops the run, leaving SUCCESS unset.
    ''' </summary>
    Public Function Run() As eRUN_OUTCOME Implements IFSModel.Run
        Try
            Me.m_DataMaster.InvasiveDeterrenceDelete(Me.RunID, Me.PMID)
            Dim currentYear, currentJulianDay, currentYearDays As Int32, multiRegionRollup, regionWeightedCount As Single
            Dim regionalAverageSalinity As Single, isRegionDataMissing As Boolean
            Dim dateStart, dateEnd, currentDate As DateTime
            Dim datesReturned As DateTime() = Nothing
            Dim salinityRunningAverages As Single(), annualSuddenness As Boolean()
            Dim regionCategory, annualCategory As enumSummaryOut_ThresholdColors
            Dim regionRow As DataRow
            Dim regionId As Int32
            Dim InvasiveSpeciesDeterrenceOutput As InvasiveSpeciesDeterrenceOutput

            Dim m_Threshold_RollupMgr As Threshold_RollupMgr

            ' Calendar years of the simulation; each one yields one period of interest and one
            ' yearly category.
            For currentYear = Me.SimStart.Year To Me.SimEnd.Year
                dateStart = DateSerial(currentYear, Me.StartMonth, 1)
                dateEnd = DateSerial(currentYear, Me.EndMonth, Me.EndDay)
                ' A period that ends in an earlier month wraps into the next year. Example: start
                ' October and end March 31 in year Y gives Oct 1 Y to Mar 31 Y+1.
                If dateEnd < dateStart Then
                    dateEnd = DateAdd(DateInterval.Year, 1, dateEnd)
                End If
                ' Inclusive day count; for Oct 1 to Mar 31 in a non-leap span DateDiff gives 181,
                ' so currentYearDays is 182 and day indexes run 0 to 181.
                currentYearDays = DateDiff(DateInterval.Day, dateStart, dateEnd, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                ' Rollup totals and the missing-data flag are reset every year, so each year's
                ' category depends only on that year's regions.
                multiRegionRollup = 0
                regionWeightedCount = 0
                isRegionDataMissing = False

                For Each regionRow In Me.Regions.Rows
                    regionId = regionRow("RegionID")
                    ' If any location in the region has even one EC row in the period, the region
                    ' counts as available. When none does, the remaining regions are skipped and
                    ' the year becomes Not_Analyzed.
                    If Not IsEcDataAvailable(dateStart, dateEnd, regionId) Then
                        isRegionDataMissing = True
                        Exit For
                    End If
                    ' The region id is matched as a quoted string in the filter; the view is
                    ' sorted by location so averaging visits locations in a stable order.
                    Dim rowFilter As String = "RegionID = '" & regionId.ToString & "'"
                    Dim locationView As DataView = New DataView(Me.LocationsByRegion, rowFilter, "InsideLocationID ASC", DataViewRowState.CurrentRows)
                    Dim maxSalinityRunningAvgOk As Single = Single.NaN
                    Dim maxSalinityRunningAvgGood As Single = Single.NaN
                    Dim minSalinityRunningAvgGood As Single = Single.NaN
                    Dim minSalinityRunningAvgOk As Single = Single.NaN
                    ' Index 0 latches the poor-to-ok flag and index 1 the ok-to-good flag over the
                    ' whole period for this region.
                    Dim annualSuddennessLoop(1) As Boolean
                    InvasiveSpeciesDeterrenceOutput = New InvasiveSpeciesDeterrenceOutput(Me.DataMaster)

                    For currentJulianDay = 0 To currentYearDays - 1
                        currentDate = DateAdd(DateInterval.Day, currentJulianDay, dateStart)
                        ' Days with no readable location are skipped entirely: no running
                        ' averages, no suddenness check and no output row.
                        regionalAverageSalinity = CalculateRegionalAverageSalinity(locationView, currentDate, WaterYearFromDate(currentDate))
                        If Not Single.IsNaN(regionalAverageSalinity) Then
                            salinityRunningAverages = CalculateSalinityRunningAverages(currentJulianDay, currentYearDays, locationView, dateStart, WaterYearFromDate(currentDate))
                            annualSuddenness = DetermineSuddennessOfChange(currentJulianDay, locationView, dateStart, WaterYearFromDate(currentDate))
                            UpdateAnnualSuddenness(annualSuddennessLoop, annualSuddenness)
                            ' Called once for each day with data, so the extremes cover only days
                            ' that have a regional average.
                            UpdateMinMaxRunningAverages(salinityRunningAverages, minSalinityRunningAvgGood, minSalinityRunningAvgOk, maxSalinityRunningAvgGood, maxSalinityRunningAvgOk)
                            UpdateDailyOutput(regionId, datesReturned, currentDate, regionalAverageSalinity, salinityRunningAverages, annualSuddenness, InvasiveSpeciesDeterrenceOutput)
                        End If
                    Next
                    ' AssignRegionCategory can set isRegionDataMissing through its ByRef argument
                    ' when no Ok running average was ever produced.
                    regionCategory = AssignRegionCategory(maxSalinityRunningAvgOk, maxSalinityRunningAvgGood, minSalinityRunningAvgGood, minSalinityRunningAvgOk, annualSuddennessLoop(0), annualSuddennessLoop(1), isRegionDataMissing)
                    ' The region that triggered missing data is neither saved nor written, and
                    ' later regions this year are not processed.
                    If isRegionDataMissing Then Exit For
                    ' Saves the region colour keyed by the water year of the period start, so a
                    ' period that wraps into the next year is reported under one year.
                    Me.DataMaster.SaveFSOut_ARollColorSpatial(Me.RunID, WaterYearFromDate(dateStart), PMID, regionId, regionCategory, Single.NaN)
                    ' Adds this region's weighted points before its daily rows are written; a
                    ' region without a weight entry throws here and ends the run.
                    UpdateMultiRegionRollup(multiRegionRollup, regionWeightedCount, regionCategory, regionId)
                    InvasiveSpeciesDeterrenceOutput.WriteToDB()
                Next

                ' Turns the weighted average of region points into the yearly category;
                ' Not_Analyzed if data was missing or no region added weight.
                annualCategory = AssignAnnualCategory(multiRegionRollup, regionWeightedCount, isRegionDataMissing)
                ' A new rollup manager is made every year from the same threshold id.
                m_Threshold_RollupMgr = New Threshold_RollupMgr(Me.ThresholdId, Me.DataMaster)
                m_Threshold_RollupMgr.AnnualRollup(Me.RunID, Threshold_RollupMgr.enumFSModelIs.InvasiveDeterrence, annualCategory, WaterYearFromDate(dateStart), Nothing)
            Next
            Run = eRUN_OUTCOME.SUCCESS
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Function
    ''' <summary>
    ''' Accumulates weighted colour points: Good 0, LowRisk 1, HighRisk 2. Example: region A
    ''' HighRisk with weight 2 and region B Good with weight 1 give rollup 4 and count 3;
    ''' AssignAnnualCategory then gets 4 / 3 ≈ 1.33, which is LowRisk.
    ''' </summary>
    Private Sub UpdateMultiRegionRollup(ByRef multiRegionRollup As Single, ByRef regionWeightedCount As Single, ByVal regionCategory As enumSummaryOut_ThresholdColors, ByVal regionId As Int32)
        ' Looked up before the ignored-category check, so even No_Data or Not_Analyzed regions
        ' need a weight entry.
        Dim locationWeight As Single = LocationWeightDictionary(regionId)
        Dim regionColorPoints As Single = 0.0
        ' These regions add nothing to either total, so they neither raise nor dilute the yearly
        ' average.
        If regionCategory = enumSummaryOut_ThresholdColors.No_Data Or regionCategory = enumSummaryOut_ThresholdColors.Not_Analyzed Then
            'Don't accumulate anything for ignored regions
            Exit Sub
        End If
        If regionCategory = enumSummaryOut_ThresholdColors.Good Then
            regionColorPoints = 0
        ElseIf regionCategory = enumSummaryOut_ThresholdColors.LowRisk Then
            regionColorPoints = 1
        ElseIf regionCategory = enumSummaryOut_ThresholdColors.HighRisk Then
            regionColorPoints = 2
        End If
        ' The weight counts once per scored region, so the later division gives a weighted mean of
        ' the points.
        regionWeightedCount += (1 * locationWeight)
        multiRegionRollup += (regionColorPoints * locationWeight)
    End Sub
    ''' <summary>
    ''' Clears first so the dictionary holds only this settings load; a repeated SpatialLocationID
    ''' makes Add throw, which the constructor's handler logs.
    ''' </summary>
    Private Sub PopulateLocationWeightDictionary(ByVal locationWeights As DataTable)
        LocationWeightDictionary.Clear()
        For Each locationRow As DataRow In locationWeights.Rows
            Dim locationId As Int32 = locationRow.Item("SpatialLocationID")
            Dim locationWeight As Single = Convert.ToSingle(locationRow.Item("LocationWeight"))
            LocationWeightDictionary.Add(locationId, locationWeight)
        Next

    End Sub

    ''' <summary>
    ''' Latches flags: once a day sets a flag it stays True for the rest of the region's period, and
    ''' False never clears it.
    ''' </summary>
    Private Sub UpdateAnnualSuddenness(ByRef annualSuddenness As Boolean(), ByVal suddenness As Boolean())
        If suddenness(0) Then
            annualSuddenness(0) = True
        End If
        If suddenness(1) Then
            annualSuddenness(1) = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps the yearly extremes of both running averages. NaN seeds mean the first value always
    ''' replaces them, even a NaN; after that, NaN inputs fail every comparison and are ignored.
    ''' Example: Ok averages NaN, NaN, 4, 6, NaN leave max 6 and min 4.
    ''' </summary>
    Private Sub UpdateMinMaxRunningAverages(ByVal salinityRunningAverages As Single(), ByRef minSalinityRunningAvgGood As Single, ByRef minSalinityRunningAvgOk As Single, _
                                            ByRef maxSalinityRunningAvgGood As Single, ByRef maxSalinityRunningAvgOk As Single)

        If salinityRunningAverages(0) > maxSalinityRunningAvgOk Or Single.IsNaN(maxSalinityRunningAvgOk) Then
            maxSalinityRunningAvgOk = salinityRunningAverages(0)
        End If
        If salinityRunningAverages(1) > maxSalinityRunningAvgGood Or Single.IsNaN(maxSalinityRunningAvgGood) Then
            maxSalinityRunningAvgGood = salinityRunningAverages(1)
        End If

        If salinityRunningAverages(0) < minSalinityRunningAvgOk Or Single.IsNaN(minSalinityRunningAvgOk) Then
            minSalinityRunningAvgOk = salinityRunningAverages(0)
        End If
        If salinityRunningAverages(1) < minSalinityRunningAvgGood Or Single.IsNaN(minSalinityRunningAvgGood) Then
            minSalinityRunningAvgGood = salinityRunningAverages(1)
        End If

    End Sub

    ''' <summary>
    ''' Converts each location's EC to salinity using the water year type, and averages only the
    ''' locations with a non-NaN value. Example: three locations with salinities 2, 4 and NaN give
    ''' (2 + 4) / 2 = 3. Returns NaN when no location has a value.
    ''' </summary>
    Private Function CalculateRegionalAverageSalinity(ByVal locationView As DataView, ByVal day As DateTime, ByVal waterYear As Int32) As Single
        'Return the average of the EC sites in the region for that date
        Dim locationId As Int32
        Dim workingDayAvg As Single = 0
        Dim validLocations As Int32 = 0
        Dim locationEc As Single

        For Each locationRowView As DataRowView In locationView
            locationId = locationRowView("InsideLocationID")
            locationEc = Me.m_oECData.GetMissingEcValue(locationId, day)
            If Not Single.IsNaN(locationEc) Then
                workingDayAvg += Me.m_oECData.ECToSalinity(locationEc, locationId, Me.m_oECData.GetWaterYearType(waterYear))
                validLocations += 1
            End If
        Next

        ' Guards against dividing by zero when no location reported on that day.
        If validLocations > 0 Then
            workingDayAvg /= validLocations
            Return workingDayAvg
        Else
            Return Single.NaN
        End If

    End Function

    Private Sub UpdateRegionOutput(ByVal regionId As Int32, ByVal simEndDate As DateTime, ByVal annualSuddenness As Boolean(), ByRef oOutput As InvasiveSpeciesDeterrenceOutput, ByVal regionCategory As enumSummaryOut_ThresholdColors)

        Dim sis As FSOut_InvasiveSpeciesDeterrence

        sis.RunId = Me.RunID
        sis.PmId = Me.PMID
        sis.RegionId = regionId
        sis.Date = simEndDate
        sis.SalinityDay = Single.NaN
        sis.SalinityRunningAvgOk = Single.NaN
        sis.SalinityRunningAvgGood = Single.NaN
        sis.SuddennessPoorToOk = annualSuddenness(0)
        sis.SuddennessOkToGood = annualSuddenness(1)
        sis.ColorID = regionCategory

        oOutput.Add(sis)

    End Sub

    ''' <summary>
    ''' Fills one daily row from that day's regional average, running averages and suddenness flags.
    ''' </summary>
    Private Sub UpdateDailyOutput(ByVal regionId As Int32, ByVal datesReturnedArray As DateTime(), ByVal day As DateTime, ByVal salinityDay As Single, ByVal salinityRunningAverages As Single(), ByVal suddenness As Boolean(), ByRef oOutput As InvasiveSpeciesDeterrenceOutput)

        Dim sis As FSOut_InvasiveSpeciesDeterrence

        sis.RunId = Me.RunID
        sis.PmId = Me.PMID
        sis.RegionId = regionId
        sis.Date = day
        sis.SalinityDay = salinityDay
        sis.SalinityRunningAvgOk = salinityRunningAverages(0)
        sis.SalinityRunningAvgGood = salinityRunningAverages(1)
        sis.SuddennessPoorToOk = suddenness(0)
        sis.SuddennessOkToGood = suddenness(1)
        ' Daily rows never carry a colour; the category is stored only per region through
        ' SaveFSOut_ARollColorSpatial.
        sis.ColorID = enumSummaryOut_ThresholdColors.No_Data

        oOutput.Add(sis)

    End Sub
    ''' <summary>
    ''' Builds centred running averages around the given day index, with index 0 for the Ok window
    ''' and index 1 for the Good window. A window too close to either end of the period stays NaN.
    ''' Each window day re-averages the region's locations, and a NaN day makes the sum and the
    ''' whole average NaN.
    ''' </summary>
    Private Function CalculateSalinityRunningAverages(ByVal day As Int32, ByVal simDays As Int32, ByVal locationView As DataView, ByVal firstECDay As DateTime, ByVal waterYear As Int32) As Single()

        Dim rAvgGood As Single = 0
        Dim rAvgOk As Single = 0
        Dim bothAvgs As Single() = Nothing
        Dim indexDate As DateTime
        Dim jdx, idx As Int32
        ReDim bothAvgs(1)

        bothAvgs(0) = Single.NaN
        bothAvgs(1) = Single.NaN

        ' Uses real division for the bounds. Example: DurationOk 7 and 100 period days give day >
        ' 2.5 and day < 96.5, so days 3 to 96; day 3 covers days 0 to 6 and day 96 covers 93 to
        ' 99, both inside the period.
        If day > (Me.DurationOk / 2 - 1) And day < (simDays - (Me.DurationOk / 2)) Then

            ' The Good window is computed only when it also fits. If it does not, the Good average
            ' stays NaN while the Ok average can still be set.
            If day > (Me.DurationGood / 2 - 1) And day < (simDays - (Me.DurationGood / 2)) Then

                ' Walks the Good window once and reuses its day averages for the Ok sum. Ok days
                ' are counted only where they also fall inside the Good window.
                For jdx = (day - (Me.DurationGood \ 2)) To ((day - (Me.DurationGood \ 2) + Me.DurationGood) - 1)
                    indexDate = DateAdd(DateInterval.Day, jdx, firstECDay)
                    rAvgGood += CalculateRegionalAverageSalinity(locationView, indexDate, waterYear)
                    ' Example: day 20 with DurationGood 14 and DurationOk 7 walks days 13 to 26
                    ' for Good and adds days 17 to 23 to the Ok sum.
                    If jdx >= (day - (Me.DurationOk \ 2)) And jdx < (day - (Me.DurationOk \ 2) + Me.DurationOk) Then
                        rAvgOk += CalculateRegionalAverageSalinity(locationView, indexDate, waterYear)
                    End If
                Next

            Else

                ' Marking the Good sum NaN makes its division below yield NaN too, so
                ' UpdateMinMaxRunningAverages and AssignRegionCategory see no Good value for this
                ' day.
                rAvgGood = Single.NaN

                For idx = (day - (Me.DurationOk \ 2)) To ((day - (Me.DurationOk \ 2) + Me.DurationOk) - 1)
                    indexDate = DateAdd(DateInterval.Day, idx, firstECDay)
                    rAvgOk += CalculateRegionalAverageSalinity(locationView, indexDate, waterYear)

                Next

            End If

            ' Each window holds exactly D days, starting D \ 2 days before the current day, so the
            ' sum is divided by D.
            bothAvgs(0) = rAvgOk / Me.DurationOk
            bothAvgs(1) = rAvgGood / Me.DurationGood

        End If

        Return bothAvgs

    End Function

    Private Function FillSalinityArrays(ByVal locationView As DataView, ByVal firstEcDay As DateTime, ByVal lastEcDay As DateTime, ByRef datesReturnedArray As DateTime()) As Dictionary(Of Int32, Single())
        Dim locationId As Int32
        Dim salinityGraph As Single() = Nothing
        Dim workingSalinityDictionary As New Dictionary(Of Int32, Single())
        For Each locationRowView As DataRowView In locationView
            datesReturnedArray = Nothing
            locationId = locationRowView("InsideLocationID")
            salinityGraph = Me.m_oECData.MakeSalinitygraph(locationId, firstEcDay, lastEcDay, Me.m_oECData.ECDataSet, datesReturnedArray)
            workingSalinityDictionary.Add(locationId, salinityGraph)
        Next
        Return workingSalinityDictionary

    End Function

    Private Function AssignDailyCategory(ByVal dSalinity As Single) As enumSummaryOut_ThresholdColors

        Dim summaryOut_ThresholdColor As enumSummaryOut_ThresholdColors

        If dSalinity < 3 Then
            summaryOut_ThresholdColor = enumSummaryOut_ThresholdColors.Good
        ElseIf dSalinity > 10 Then
            summaryOut_ThresholdColor = enumSummaryOut_ThresholdColors.HighRisk
        ElseIf dSalinity >= 3 Then
            summaryOut_ThresholdColor = enumSummaryOut_ThresholdColors.LowRisk
        Else
            summaryOut_ThresholdColor = enumSummaryOut_ThresholdColors.No_Data
        End If

        Return summaryOut_ThresholdColor

    End Function
    ''' <summary>
    ''' Divides the weighted points by the weighted count and bands the result: 1.5 or more is
    ''' HighRisk, 0.5 up to 1.5 is LowRisk, and below 0.5 is Good. Examples: 1.5 gives HighRisk, 0.4
    ''' gives Good.
    ''' </summary>
    Public Function AssignAnnualCategory(ByVal multiRegionRollup As Single, ByVal regionWeightedCount As Single, ByVal isRegionDataMissing As Boolean) As enumSummaryOut_ThresholdColors
        ' Missing data or a zero total weight means no division and Not_Analyzed, which also
        ' prevents dividing by zero.
        If regionWeightedCount > 0.0 And Not isRegionDataMissing Then
            multiRegionRollup = multiRegionRollup / regionWeightedCount
        Else
            Return enumSummaryOut_ThresholdColors.Not_Analyzed
        End If
        If multiRegionRollup >= 1.5 Then
            Return enumSummaryOut_ThresholdColors.HighRisk
        ElseIf multiRegionRollup >= 0.5 Then
            Return enumSummaryOut_ThresholdColors.LowRisk
        Else
            Return enumSummaryOut_ThresholdColors.Good
        End If

    End Function

    ''' <summary>
    ''' Checks the Good band first, then the Ok band, then whether any Ok average existed.
    ''' Suddenness flags can move a result one step worse. Any comparison with NaN is false, so a
    ''' region with no Good averages can still be judged on its Ok averages.
    ''' </summary>
    Private Function AssignRegionCategory(ByVal maxSalinityRunningAverageOk As Single, ByVal maxSalinityRunningAverageGood As Single, ByVal minSalinityRunningAverageGood As Single, _
                                          ByVal minSalinityRunningAverageOk As Single, ByVal bSuddennessPoorToOk As Boolean, ByVal bSuddennessOkToGood As Boolean, ByRef isRegionDataMissing As Boolean) As enumSummaryOut_ThresholdColors

        ' Breaking the Good band on either side is HighRisk regardless of suddenness.
        If maxSalinityRunningAverageGood > Me.ToleranceMaxGood Or minSalinityRunningAverageGood < Me.ToleranceMinGood Then
            Return enumSummaryOut_ThresholdColors.HighRisk
        ElseIf maxSalinityRunningAverageOk > Me.ToleranceMaxOk Or minSalinityRunningAverageOk < Me.ToleranceMinOk Then
            If bSuddennessOkToGood Then
                Return enumSummaryOut_ThresholdColors.HighRisk
            Else
                Return enumSummaryOut_ThresholdColors.LowRisk
            End If
        ElseIf Not Single.IsNaN(maxSalinityRunningAverageOk) Then
            If bSuddennessPoorToOk Then
                Return enumSummaryOut_ThresholdColors.LowRisk
            Else
                Return enumSummaryOut_ThresholdColors.Good
            End If
        Else
            ' No Ok running average was ever produced, so this flags the region as missing through
            ' the ByRef argument, which stops Run's region loop.
            isRegionDataMissing = True
            Return enumSummaryOut_ThresholdColors.Not_Analyzed

        End If

    End Function


    ''' <summary>
    ''' Returns two flags for the given day: index 0 is poor-to-ok and index 1 is ok-to-good. They
    ''' can be set only when today's regional average is above 5, by comparing it with each of the
    ''' previous five days in turn. Errors are logged and return the flags set so far.
    ''' </summary>
    Private Function DetermineSuddennessOfChange(ByVal day As Int32, ByVal locationView As DataView, ByVal firstECDay As DateTime, ByVal waterYear As Int32) As Boolean()

        Dim thisBool As Boolean()
        Dim thisSalinity, thisSuddennessLowPrev, thisSuddennessHighBefore, thisSuddennessHighCurr As Single
        Dim thisIdx As Int32
        Dim indexDate As DateTime

        ReDim thisBool(1)
        thisBool(0) = False
        thisBool(1) = False
        ' Fixed cut-offs: a previous day below 3 or below 5, and a current day at or above 10.
        thisSuddennessLowPrev = 3
        thisSuddennessHighBefore = 5
        thisSuddennessHighCurr = 10

        Try
            indexDate = DateAdd(DateInterval.Day, day, firstECDay)
            thisSalinity = CalculateRegionalAverageSalinity(locationView, indexDate, WaterYearFromDate(indexDate))

            If thisSalinity > thisSuddennessHighBefore Then

                ' thisIdx 0 to 4 looks back 1 to 5 days. The day > thisIdx test keeps the earlier
                ' day at index 0 or later, so looking back never reaches before the period start.
                For thisIdx = 0 To 4
                    If day > thisIdx Then
                        ' Example: today 11 and two days earlier 2.5 (thisIdx 1) sets index 1
                        ' because 11 ≥ 10, and index 0 because the gap is under five days.
                        If CalculateRegionalAverageSalinity(locationView, DateAdd(DateInterval.Day, 0 - (thisIdx + 1), indexDate), WaterYearFromDate(indexDate)) < thisSuddennessLowPrev Then
                            If CalculateRegionalAverageSalinity(locationView, indexDate, WaterYearFromDate(indexDate)) >= thisSuddennessHighCurr Then
                                thisBool(1) = True
                            End If
                            If thisIdx < 4 Then
                                thisBool(0) = True
                            End If
                        ElseIf CalculateRegionalAverageSalinity(locationView, indexDate, WaterYearFromDate(indexDate)) > thisSuddennessHighCurr And CalculateRegionalAverageSalinity(locationView, DateAdd(DateInterval.Day, 0 - (thisIdx + 1), indexDate), WaterYearFromDate(indexDate)) < thisSuddennessHighBefore Then
                            thisBool(1) = True
                        End If

                        ' Stops early once both flags are set, because later look-backs cannot
                        ' change either one.
                        If thisBool(0) And thisBool(1) Then
                            GoTo RETURN_boolean
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

RETURN_boolean:

        Return thisBool

    End Function

    ''' <summary>
    ''' Returns True at the first location with at least one EC row in the inclusive date range.
    ''' With RegionId ≤ -1 it checks every location in LocationsByRegion; otherwise it checks only
    ''' that region's locations. Returns False when no location matches or the region has none.
    ''' </summary>
    Private Function IsEcDataAvailable(ByVal DayStart As DateTime, ByVal DayEnd As DateTime, Optional ByVal RegionId As Int32 = -1) As Boolean
        Dim ecDataAvailable As Boolean = False
        Dim drArray() As DataRow
        Dim locationId As Int32
        Dim locationRow, locationRow2 As DataRow
        Dim thisFilterString As String
        Dim ecRows() As DataRow
        Dim ecFilterString As String
        Dim drArray2() As DataRow

        If RegionId <= -1 Then

            For Each locationRow In Me.LocationsByRegion.Rows
                locationId = locationRow("InsideLocationID")
                ' Dates are formatted with the invariant culture inside # delimiters, which
                ' DataTable.Select reads as date literals whatever the machine culture.
                thisFilterString = "LocationID = '" & locationId.ToString & "' AND " & "Date >= #" & DayStart.ToString(DateTimeFormatInfo.InvariantInfo) & "# AND Date <= #" & DayEnd.ToString(DateTimeFormatInfo.InvariantInfo) & "#"
                drArray = Me.m_oECData.ECTable.Select(thisFilterString, "SortOrder ASC")
                If drArray.GetLength(0) > 0 Then
                    ecDataAvailable = True
                    Return ecDataAvailable
                End If
            Next
        Else
            ecFilterString = "RegionID = '" & RegionId.ToString & "'"
            ' Narrows the check to the locations listed for this region before any EC rows are
            ' searched.
            ecRows = Me.LocationsByRegion.Select(ecFilterString, "RegionID ASC")

            For Each locationRow2 In ecRows
                locationId = locationRow2("InsideLocationID")
                thisFilterString = "LocationID = '" & locationId.ToString & "' AND " & "Date >= #" & DayStart.ToString(DateTimeFormatInfo.InvariantInfo) & "# AND Date <= #" & DayEnd.ToString(DateTimeFormatInfo.InvariantInfo) & "#"
                drArray2 = Me.m_oECData.ECTable.Select(thisFilterString, "SortOrder ASC")
                If drArray2.GetLength(0) > 0 Then
                    ecDataAvailable = True
                    Return ecDataAvailable
                End If
            Next

        End If

        Return ecDataAvailable

    End Function

End Class
