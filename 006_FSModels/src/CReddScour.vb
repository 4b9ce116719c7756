' Scores redd scour hazard for each location in a run and saves daily and yearly hazard rows. The
' constructor copies the location, timing and threshold tables from the run's settings and caches
' the threshold values. Run, the IFSModel entry point, pairs each location's incubation spawn days
' with its reach flows and colors each day and each water year through AssignCategory. It buffers
' the rows in ReddScourHazardOutput and hands them to DataMaster for saving and a final rollup.
' RunByCohort is a second path: year by year it builds daily flow series up to emergence, colors
' each spawn row, and derives one annual color through MakeDayWeights and AssignAnnualCategory for
' Threshold_RollupMgr. RunByCohort needs SetModelStartEndDates to run each year before its filters
' read ModelStartDate and ModelEndDate, and both paths refill RSEmergence or dtIncubation per
' location before reading them.
Option Strict On
Imports DataMaster.MUtilitiesGeneral
Imports DataMaster.DataMaster
Imports PhysicalModels

''' <summary>
''' Members such as DataMaster, RunID, PMID, SpeciesID, SimStart, SimEnd, m_oFlows and
''' m_oWaterTemps, used without being declared here, are inherited through CCSBase.
''' </summary>
Public Class CReddScour
    Inherits CCSBase
    Implements IFSModel

#Region "Member Variables"
    Private m_nReddScourID As Int32
    ''' <summary>
    ''' Daily freeboard thresholds that AssignCategory uses when bDaily is True; a day's value at or
    ''' above this one can be OK.
    ''' </summary>
    Private m_DayGoodOK As Single
    ''' <summary>
    ''' Daily threshold at or above which a day can be Bad, together with FlowOKBad.
    ''' </summary>
    Private m_DayOKBad As Single
    ''' <summary>
    ''' Rollup threshold that AssignCategory uses when bDaily is False, filled from the
    ''' ARollGoodOKTransValue column rather than the GoodOKTransValue column.
    ''' </summary>
    Private m_GoodOKTransValue As Single
    ''' <summary>
    ''' Rollup counterpart of DayOKBad, filled from the ARollOKBadTransValue column.
    ''' </summary>
    Private m_OKBadTransValue As Single
    ''' <summary>
    ''' Timing periods, each with StartDate, EndDate and Proportion. RunByCohort reads the first
    ''' row's start and the last row's end, so the window depends on the table's row order.
    ''' </summary>
    Private m_Timing As Data.DataTable
    ''' <summary>
    ''' One row per location, with location ID, river miles up and down and a tolerance; every loop
    ''' in both run paths walks these rows in order.
    ''' </summary>
    Private m_Location As Data.DataTable
    Private m_Thresholds As Data.DataTable
    ''' <summary>
    ''' Emergence rows for one location at a time, refilled by SpawningDistribution inside
    ''' RunByCohort's location loop.
    ''' </summary>
    Private m_RSEmergence As Data.DataTable
    ''' <summary>
    ''' Incubation rows for one location at a time, refilled by IncubationDistribution inside Run's
    ''' location loop.
    ''' </summary>
    Private m_dtIncubation As Data.DataTable
    Private m_dsReddScourOutput As Data.DataSet
    ''' <summary>
    ''' Intersection of the flow window and the egg window for the current year, written by
    ''' SetModelStartEndDates and read by RunByCohort's filters.
    ''' </summary>
    Private m_ModelStartDate As Date
    Private m_ModelEndDate As Date
    Private m_nThreshReddScourID As Int32
    ''' <summary>
    ''' Supplies per-reach flow tables to Run; RunByCohort reads the base m_oFlows tables instead.
    ''' </summary>
    Private m_oCSFlowData As CCSFlowData
    ''' <summary>
    ''' Flow threshold filled from the GoodOKTransValue column. AssignCategory compares the flow
    ''' argument against it, and in Run it also decides whether a day's flow adds to the cumulative
    ''' total.
    ''' </summary>
    Private m_fFlowGoodOK As Single
    ''' <summary>
    ''' Flow threshold filled from the OKBadTransValue column; a flow at or above it is needed for a
    ''' Bad color, and it is passed on to the DataMaster rollup.
    ''' </summary>
    Private m_fFlowOKBad As Single
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal nRunID As Int32, ByVal dateSimStart As Date, ByVal dateSimEnd As Date,
                   ByVal nPMID As enumPMID, ByRef oFlowsIn As Flow, ByRef oWaterTempsIn As WaterTemperature,
                   ByRef oCSFlowData As CCSFlowData, ByRef dtScenarioDetails As DataTable)
        ' The base constructor receives the run, the simulation dates, the flows and the water
        ' temperatures that both run paths read later.
        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, oFlowsIn, oWaterTempsIn, dtScenarioDetails)

        ' Any failure, such as an empty threshold table making Rows(0) throw, goes to
        ' ProcessException, and the remaining fields keep their defaults.
        Try
            Dim bMissingSomeData As Boolean
            Dim nDID As Int32
            Dim dsReddScourSettings As DataSet
            ' The settings DataSet is read by table position in the loop below and by table name
            ' in the copies.
            dsReddScourSettings = Me.DataMaster.GetReddScourSettings(nRunID, nPMID)
            bMissingSomeData = False
            For d As Int32 = 0 To 2
                If dsReddScourSettings.Tables(d).Rows.Count < 1 Then
                    bMissingSomeData = True
                End If
            Next
            ''Because we're using the filter on the data views, have to copy the tables exactly like real tables
            Me.Location = dsReddScourSettings.Tables("FS_CSLocations").Copy
            ' The copies are independent DataTables, so they stay usable after the source DataSet
            ' is disposed below.
            Me.Timing = dsReddScourSettings.Tables("FS_CSTimeDef").Copy
            Me.Thresholds = dsReddScourSettings.Tables("FS_CSThresholds").Copy
            m_oCSFlowData = oCSFlowData
            ' Every threshold and ID is read from the first threshold row alone; any further rows
            ' are ignored.
            Me.DayGoodOK = Convert.ToSingle(Me.Thresholds.Rows(0).Item("DayGoodOk"))
            Me.DayOKBad = Convert.ToSingle(Me.Thresholds.Rows(0).Item("DayOkBad"))
            Me.GoodOKTransValue = Convert.ToSingle(Me.Thresholds.Rows(0).Item("ARollGoodOKTransValue"))
            Me.OKBadTransValue = Convert.ToSingle(Me.Thresholds.Rows(0).Item("ARollOKBadTransValue"))
            ' The flow thresholds come from the columns named GoodOKTransValue and
            ' OKBadTransValue, while the same-named properties above take the ARoll columns.
            Me.FlowGoodOK = Convert.ToSingle(Me.Thresholds.Rows(0).Item("GoodOKTransValue"))
            Me.FlowOKBad = Convert.ToSingle(Me.Thresholds.Rows(0).Item("OKBadTransValue"))
            Me.ThreshReddScourID = Convert.ToInt32(Me.Thresholds.Rows(0).Item("ThreshReddScourID"))

            'Added Metadata DataInstance to scenario output 
            nDID = Convert.ToInt32(Me.Thresholds.Rows(0).Item("DataInstanceID"))

            ' Disposed once its tables have been copied; nothing below reads it.
            dsReddScourSettings.Dispose()
            dsReddScourSettings = Nothing

            ' Records the data instance and then the threshold set used by this run in the
            ' scenario details table. The two calls pass opposite values for their last two flags.
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, nPMID, enumMetaDataType.DataInstanceDetail, nDID, True, False)
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, nPMID, enumMetaDataType.ThresholdSetDetail, Me.ThreshReddScourID, False, True)

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

    End Sub
#End Region

#Region "Public Properties"
    Public Property ReddScourID() As Int32
        Get
            Return m_nReddScourID
        End Get
        Set(ByVal Value As Int32)
            m_nReddScourID = Value
        End Set
    End Property
    Public Property ThreshReddScourID() As Int32
        Get
            Return m_nThreshReddScourID
        End Get
        Set(ByVal Value As Int32)
            m_nThreshReddScourID = Value
        End Set
    End Property
    Public Property Location() As Data.DataTable
        Get
            Return m_Location
        End Get
        Set(ByVal Value As Data.DataTable)
            m_Location = Value
        End Set
    End Property
    Public Property DayOKBad() As Single
        Get
            Return m_DayOKBad
        End Get
        Set(ByVal Value As Single)
            m_DayOKBad = Value
        End Set
    End Property
    Public Property DayGoodOK() As Single
        Get
            Return m_DayGoodOK
        End Get
        Set(ByVal Value As Single)
            m_DayGoodOK = Value
        End Set
    End Property
    Public Property GoodOKTransValue() As Single
        Get
            Return m_GoodOKTransValue
        End Get
        Set(ByVal Value As Single)
            m_GoodOKTransValue = Value
        End Set
    End Property
    Public Property OKBadTransValue() As Single
        Get
            Return m_OKBadTransValue
        End Get
        Set(ByVal Value As Single)
            m_OKBadTransValue = Value
        End Set
    End Property
    Public Property FlowGoodOK() As Single
        Get
            Return m_fFlowGoodOK
        End Get
        Set(ByVal Value As Single)
            m_fFlowGoodOK = Value
        End Set
    End Property
    Public Property FlowOKBad() As Single
        Get
            Return m_fFlowOKBad
        End Get
        Set(ByVal Value As Single)
            m_fFlowOKBad = Value
        End Set
    End Property
    Public Property ReddScourOutput() As Data.DataSet
        Get
            Return m_dsReddScourOutput
        End Get
        Set(ByVal Value As Data.DataSet)
            m_dsReddScourOutput = Value
        End Set
    End Property
    Public Property Timing() As Data.DataTable
        Get
            Return m_Timing
        End Get
        Set(ByVal Value As Data.DataTable)
            m_Timing = Value
        End Set
    End Property
    Public Property RSEmergence() As Data.DataTable
        Get
            Return m_RSEmergence
        End Get
        Set(ByVal Value As Data.DataTable)
            m_RSEmergence = Value
        End Set
    End Property
    Public Property dtIncubation() As Data.DataTable
        Get
            Return m_dtIncubation
        End Get
        Set(ByVal Value As Data.DataTable)
            m_dtIncubation = Value
        End Set
    End Property
    Public Property Thresholds() As Data.DataTable
        Get
            Return m_Thresholds
        End Get
        Set(ByVal Value As Data.DataTable)
            m_Thresholds = Value
        End Set
    End Property
    Public Property ModelStartDate() As Date
        Get
            Return m_ModelStartDate
        End Get
        Set(ByVal Value As Date)
            m_ModelStartDate = Value
        End Set
    End Property
    Public Property ModelEndDate() As Date
        Get
            Return m_ModelEndDate
        End Get
        Set(ByVal Value As Date)
            m_ModelEndDate = Value
        End Set
    End Property
#End Region


#Region "Model Run Methods"

    ''' <summary>
    ''' The progress messages embed the PMID so runs over several PMIDs can be told apart.
    ''' </summary>
    Public ReadOnly Property StartMessage As String Implements IFSModel.StartMessage
        Get
            Return ("Running Redd Scour Model for PMID = " & Me.PMID.ToString & "...")
        End Get
    End Property

    Public ReadOnly Property EndMessage As String Implements IFSModel.EndMessage
        Get
            Return ("Redd Scour Model Finished for PMID = " & Me.PMID.ToString)
        End Get
    End Property


    ''' <summary>
    ''' Runs each year in the overlap of simulation, flow and temperature years. For each location
    ''' it colors every spawn row over its days to emergence and writes one daily row per spawn row.
    ''' It then rolls the year's colors, weighted by timing proportion and WUA proportion, into one
    ''' annual color for Threshold_RollupMgr. It is not part of IFSModel.
    ''' </summary>
    Public Function RunByCohort() As eRUN_OUTCOME
        Dim nWY As Integer
        Dim oReddScourHazard As FSOut_ReddScourHazard
        Dim arrDatesReturned() As Date = Nothing
        Dim arrColorInfo(,) As enumSummaryOut_ThresholdColors = Nothing
        Dim arrWeightedDays(,) As Single = Nothing
        Dim arrFlow() As Single = Nothing
        Dim arrDayWeights(,) As Single = Nothing
        Dim dateTemp3 As DateTime
        Dim oX As Data.DataTable = Me.m_oFlows.Locations
        Dim oQ As Data.DataTable = Me.m_oFlows.FlowsTable
        Dim dateTemp As DateTime
        Dim dtStart As Date
        Dim dateAdultStart As DateTime
        Dim nToR As Integer
        Dim k As Int32
        Dim i As Int32
        Dim nR As Int32
        Dim j As Int32
        Dim i_first As Int32
        Dim i_last As Int32
        ' Each year j also reads flows from October 1 of j-1, so the first simulated calendar year
        ' cannot be a j.
        Dim nStartYear As Int32 = Me.SimStart.Year + 1 'can't run the year of the start date; need prev year
        Dim nEndYear As Int32 = Me.SimEnd.Year
        Dim dateTempEnd As DateTime
        Dim dtEnd As Date
        Dim dateEmerge As DateTime
        Dim dateAdult As DateTime
        Dim nRow As Int32
        Dim daily As ReddScourHazardOutput
        Dim outRollup As Threshold_RollupMgr
        Dim dclrRollup As enumSummaryOut_ThresholdColors = enumSummaryOut_ThresholdColors.NotDefined
        Dim fDayWeight As Single = 0.0!
        Dim fFlow As Single = 0.0!
        Dim nLastYr As Int32
        Dim nFirstYr As Int32
        Dim dvWUA As Data.DataView
        Dim fRMDown As Single
        Dim fTolerance As Single
        Dim fRMUP As Single
        Dim str As String
        Dim strlI As String
        Dim dateCurrent As Date
        Dim dvFlows As Data.DataView
        Dim nIndex As Int32
        Dim sSQLW As String
        Dim fQ As Single
        Dim nDups As Int32

        ' One output buffer and one rollup manager serve every year; the buffered daily rows are
        ' written once after the year loop.
        daily = New ReddScourHazardOutput(Me.DataMaster)
        outRollup = New Threshold_RollupMgr(Me.ThreshReddScourID, Me.DataMaster)
        Try
            'Delete any outputs that were created as a result of a previous run.
            m_DataMaster.ReddScourDelete(Me.RunID, Me.PMID, Me.SpeciesID)

            ' Narrows the year range to the overlap of the simulation with the flow and
            ' temperature data. Example: simulation 0 to 10 with flows covering 3 to 8 gives first
            ' 3 and last 8 (nFirstYr starts at 1, then rises to 3).
            nFirstYr = nStartYear
            nLastYr = nEndYear
            If m_oFlows.FirstYear >= nFirstYr Then nFirstYr = m_oFlows.FirstYear
            If m_oWaterTemps.FirstYear >= nFirstYr Then nFirstYr = m_oWaterTemps.FirstYear
            ' Checked before the last-year clamps below, so only the start-side narrowing can end
            ' the run here, and it does so after the old outputs were already deleted.
            If nFirstYr > nLastYr Then
                RunByCohort = eRUN_OUTCOME.FAILURE
                GoTo GetOut
            End If
            ' The last year can only move down, to the last year both data sets cover.
            If m_oFlows.LastYear <= nLastYr Then nLastYr = m_oFlows.LastYear
            If m_oWaterTemps.LastYear <= nLastYr Then nLastYr = m_oWaterTemps.LastYear

            'For the whole timing table, determine the min start date and the max end date.
            'Then we can evaluate if there is any timing overlap for emergence to model 
            'conditions and look for and prorate the overlap
            dtStart = Convert.ToDateTime(Me.Timing.Rows(0).Item("StartDate"))
            ' Only month and day of these two dates are used below; their years are replaced for
            ' each j.
            dtEnd = Convert.ToDateTime(Me.Timing.Rows(Me.Timing.Rows.Count - 1).Item("EndDate"))
            For j = nFirstYr To nLastYr
                fDayWeight = 0.0!
                fFlow = 0.0!
                ' The default flow window runs from October 1 of j-1 to September 30 of j.
                dateAdultStart = DateSerial(j - 1, 10, 1)
                dateAdult = DateSerial(j, 9, 30) 'need one year's flows - go back to start of one year's spawning
                ' Picks the years of the egg window by whether its start and end months fall in
                ' October to December. Example: start Nov 15 and end Mar 31 give Nov 15 of j-1 to
                ' Mar 31 of j. When both months are in October to December, both dates fall in
                ' j-1.
                If dtStart.Month >= 10 AndAlso dtEnd.Month >= 10 Then
                    dateTemp = DateSerial(j - 1, dtStart.Month, dtStart.Day)
                    dateTempEnd = DateSerial(j - 1, dtEnd.Month, dtEnd.Day)
                ElseIf dtStart.Month >= 10 AndAlso dtEnd.Month < 10 Then
                    dateTemp = DateSerial(j - 1, dtStart.Month, dtStart.Day)
                    dateTempEnd = DateSerial(j, dtEnd.Month, dtEnd.Day)
                ElseIf dtStart.Month < 10 AndAlso dtEnd.Month >= 10 Then
                    'End Month is winter, Start Month is spring
                    dateTemp = DateSerial(j, dtStart.Month, dtStart.Day)
                    ' With a spring start and a late-year end, both dates fall in year j, and the
                    ' flow window end is moved out to that end date.
                    dateTempEnd = DateSerial(j, dtEnd.Month, dtEnd.Day)
                    dateAdult = dateTempEnd
                Else
                    dateTemp = DateSerial(j, dtStart.Month, dtStart.Day)
                    dateTempEnd = DateSerial(j, dtEnd.Month, dtEnd.Day)
                End If
                'do not go past the last available flow
                If dateTempEnd > Convert.ToDateTime(oQ.Rows(oQ.Rows.Count - 1).Item("Date")) Then
                    ' The last row of the flows table is taken as the latest flow date, so this
                    ' clamp relies on that table being in date order.
                    dateTempEnd = Convert.ToDateTime(oQ.Rows(oQ.Rows.Count - 1).Item("Date"))
                End If
                'determine the max number of days
                nToR = Convert.ToInt16(DateDiff(DateInterval.Day, dateTemp, dateTempEnd)) + 1
                ' Weights are sized for 366 days per location whatever the window, so day offsets
                ' up to 365 fit; the array is rebuilt each year and starts at zero.
                arrDayWeights = New Single(365, Me.Location.Rows.Count - 1) {}
                ' One color per day offset and location; NotApplicable marks cells that no spawn
                ' row fills, and AssignAnnualCategory counts those in its undefined bucket.
                arrColorInfo = New enumSummaryOut_ThresholdColors(nToR - 1, Me.Location.Rows.Count - 1) {}
                For i_first = 0 To nToR - 1
                    For i_last = 0 To Me.Location.Rows.Count - 1
                        arrColorInfo(i_first, i_last) = enumSummaryOut_ThresholdColors.NotApplicable
                    Next
                Next
                ' Sets ModelStartDate and ModelEndDate for this year before any filter reads them.
                Me.SetModelStartEndDates(dateAdultStart, dateAdult, dateTemp, dateTempEnd, j)


                'For each location
                For i = 0 To Me.Location.Rows.Count - 1
                    fDayWeight = 0.0!
                    nR = Convert.ToInt32(Me.Location.Rows(i).Item(mk_sColLocationID))

                    'Fetch the emergence dates for the species of interest for each location
                    Me.SpawningDistribution(nR, Me.RSEmergence)

                    ' Dates are written in the sortable ISO form so the DataView filter compares
                    ' them as dates; rows come back sorted by spawn date.
                    str = "((SpawnDate >= '" & _
                                   Me.ModelStartDate.ToString("yyyy-MM-ddTHH:mm:ss") & "') AND (SpawnDate <= '" & _
                                   Me.ModelEndDate.ToString("yyyy-MM-ddTHH:mm:ss") & "'))"
                    dvWUA = New Data.DataView(Me.RSEmergence, str, mk_sTblColSpawnDate, Data.DataViewRowState.CurrentRows)
                    ' A location with no spawn rows in the window is skipped, and its color cells
                    ' stay NotApplicable.
                    If dvWUA.Count = 0 Then
                        Continue For
                    End If
                    ' The water year written on this location's rows comes from its last spawn row
                    ' in the window.
                    nWY = Convert.ToInt32(dvWUA.Item(dvWUA.Count - 1).Item(mk_sTblColWaterYear))
                    ' Walks back from the last spawn row to the last one that has an emergence
                    ' date. If k reaches 0, the location is skipped, so row 0 is never used as the
                    ' emergence row.
                    k = dvWUA.Count - 1
                    Do While dvWUA.Item(k).Item(mk_sTblColEmergeDate).Equals(System.DBNull.Value)
                        k -= 1
                        If k <= 0 Then Continue For
                    Loop
                    ' The flow series for this location runs from ModelStartDate up to this
                    ' emergence date.
                    dateEmerge = Convert.ToDateTime(dvWUA.Item(k).Item(mk_sTblColEmergeDate))

                    'LOCATION HAS A NUMBER OF FLOW LOCATIONS.
                    fRMUP = Convert.ToSingle(Me.Location.Rows(i).Item(mk_sColRMUp))
                    ' The river-mile span and tolerance pick the flow locations for this reach.
                    ' GetFlowLocations returns them as a list that goes into the IN clause below,
                    ' and an empty list skips the location.
                    fRMDown = Convert.ToSingle(Me.Location.Rows(i).Item(mk_sColRMDown))
                    fTolerance = Convert.ToSingle(Me.Location.Rows(i).Item(mk_sColRMTolerance))
                    strlI = GetFlowLocations(fRMUP, fRMDown, fTolerance, oX)
                    If strlI.Length <= 0 Then Continue For

                    ' Takes flows from every matching flow location between the model start and
                    ' the emergence date, sorted by date so the merge below can average rows that
                    ' share a date.
                    sSQLW = "((Date >= '" & _
                        Me.ModelStartDate.ToString("yyyy-MM-ddTHH:mm:ss") & "') AND (Date <= '" & _
                        dateEmerge.ToString("yyyy-MM-ddTHH:mm:ss") & "') AND (LocationID IN (" & strlI & ")))"
                    dvFlows = New Data.DataView(oQ, sSQLW, "Date ASC", Data.DataViewRowState.OriginalRows)
                    'MUST HAVE FLOWS FOR ALL FLOW LOCATIONS FOR THIS REACH FOR THE MODEL START DATE 
                    'WHICH IS THE MIN(ADULT STARTDATE FOR ALL SPECIES, MIN(STARTDATE) FOR ALL LIFE STAGES) AND 
                    '(MAX(EMERGEDATELAST))
                    If dvFlows.Count < nToR Then
                        nToR = dvFlows.Count
                    End If

                    'Following code creates an array of daily flows with a corresponding array of dates.
                    'Days without flows get NaN.
                    ReDim arrFlow(Convert.ToInt32(DateDiff(DateInterval.Day, Me.ModelStartDate, dateEmerge)))
                    ReDim arrDatesReturned(Convert.ToInt32(DateDiff(DateInterval.Day, Me.ModelStartDate, dateEmerge)))
                    dateCurrent = Me.ModelStartDate
                    nIndex = 0
                    For nRow = 0 To dvFlows.Count - 1
                        dateTemp3 = Convert.ToDateTime(dvFlows.Item(nRow).Item("Date"))
                        fQ = Convert.ToSingle(dvFlows.Item(nRow).Item("Discharge"))
                        ' Fills days with no flow row with NaN, so index and day offset stay
                        ' aligned; AssignCategory turns NaN days into NotDefined.
                        Do While dateTemp3 > dateCurrent
                            arrFlow(nIndex) = Single.NaN
                            arrDatesReturned(nIndex) = dateCurrent
                            dateCurrent = dateCurrent.AddDays(1)
                            nIndex += 1
                        Loop
                        ' Rows for the same date from several flow locations are averaged.
                        ' Example: 300 and 500 give 400. The inner loop advances nRow so the outer
                        ' For does not read those rows again.
                        nDups = 1
                        Do While nRow < dvFlows.Count - 1 AndAlso dateTemp3 = Convert.ToDateTime(dvFlows.Item(nRow + 1).Item("Date"))
                            fQ = fQ + Convert.ToSingle(dvFlows.Item(nRow + 1).Item("Discharge"))
                            nDups += 1
                            nRow += 1
                        Loop
                        fQ = fQ / Convert.ToSingle(nDups)
                        arrFlow(nIndex) = fQ
                        arrDatesReturned(nIndex) = dateCurrent
                        dateCurrent = dateCurrent.AddDays(1)
                        nIndex += 1
                    Next
                    ' Days after the last flow row get NaN too.
                    Do While nIndex < arrFlow.Length
                        arrFlow(nIndex) = Single.NaN
                        arrDatesReturned(nIndex) = dateCurrent
                        dateCurrent = dateCurrent.AddDays(1)
                        nIndex += 1
                    Loop


                    ' For each spawn row up to k, the row index is used as the day offset into
                    ' arrFlow. The color is folded over DaysToEmerge days from that offset;
                    ' example: row 2 with DaysToEmerge 3 covers offsets 2, 3 and 4. Passing
                    ' Single.MaxValue as the flow makes the flow conditions in AssignCategory
                    ' hold, so only the daily thresholds decide.
                    For i_first = 0 To k
                        If Not dvWUA.Item(i_first).Item(mk_sTblColDaysToEmerge).Equals(System.DBNull.Value) Then
                            For i_last = i_first To i_first + Convert.ToInt32(dvWUA.Item(i_first).Item(mk_sTblColDaysToEmerge)) - 1
                                arrColorInfo(i_first, i) = AssignCategory(arrColorInfo(i_first, i), arrFlow(i_last), True, Single.MaxValue)
                            Next
                        Else
                            ' A row with no DaysToEmerge is marked NotDefined.
                            arrColorInfo(i_first, i) = enumSummaryOut_ThresholdColors.NotDefined
                        End If
                        ' The WUA proportion becomes the raw weight of this row and location; a
                        ' null leaves the cell at zero.
                        If Not dvWUA.Item(i_first).Item(mk_sTblColWUAProp).Equals(System.DBNull.Value) Then
                            arrDayWeights(i_first, i) = Convert.ToSingle(dvWUA.Item(i_first).Item(mk_sTblColWUAProp))
                        End If

                        'add non exceedence to total weights of the location
                        fDayWeight += arrDayWeights(i_first, i)
                    Next

                    'create output record using information extracted above.
                    oReddScourHazard.RunID = Me.m_nRunID
                    ' oReddScourHazard is a structure whose fields persist between rows.
                    ' CumulativePM is never assigned in this method, so it is written as the
                    ' structure's default of zero.
                    oReddScourHazard.LocationID = nR
                    oReddScourHazard.SpeciesID = Convert.ToInt32(Me.Thresholds.Rows(0).Item("SpeciesID"))
                    oReddScourHazard.IsLifeHistoryRollup = False
                    oReddScourHazard.WaterYear = nWY
                    ' One daily row is written per spawn row up to k, with the date and flow at
                    ' the same offset.
                    For i_first = 0 To k
                        oReddScourHazard.Date = arrDatesReturned(i_first)
                        oReddScourHazard.Flow = arrFlow(i_first)
                        oReddScourHazard.Weight = Convert.ToSingle(dvWUA.Item(i_first).Item(mk_sTblColWeight))
                        oReddScourHazard.ColorID = arrColorInfo(i_first, i)
                        daily.Add(oReddScourHazard)
                    Next
                Next

                ' A failure while rolling up one year is caught here, so the loop goes on to the
                ' next year.
                Try
                    ' Uses the date array of the last location that reached the flow step; its
                    ' length sets the rows of the weight grid.
                    arrWeightedDays = Me.MakeDayWeights(Me.Timing, arrDatesReturned, arrDayWeights)
                    dclrRollup = AssignAnnualCategory(arrColorInfo, arrWeightedDays)
                    ' The annual color is rolled up under the water year of the last location that
                    ' set nWY.
                    outRollup.AnnualRollup(Me.RunID, Threshold_RollupMgr.enumFSModelIs.ChinookSteelhead, dclrRollup, nWY, Nothing)

                    ' Clearing the dates means that a later year in which no location reaches the
                    ' flow step passes Nothing to MakeDayWeights. The resulting exception is
                    ' handled quietly by the catch below.
                    arrDatesReturned = Nothing
                Catch ex As Exception
                    ' When one of the arrays is missing, the year is marked NotDefined without
                    ' logging; any other failure is logged through ProcessException.
                    If arrDatesReturned Is Nothing Or arrColorInfo Is Nothing Or arrWeightedDays Is Nothing Then
                        dclrRollup = enumSummaryOut_ThresholdColors.NotDefined
                        nWY = j
                    Else
                        ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
                    End If
                End Try
            Next
            'The following code will write the most recent outputs to the daily output table
            daily.WriteToDB()
            ' Clears the buffered rows once written, so the buffer does not keep them.
            daily.OutputDataSet.Tables(0).Clear()
            ' Success is reported even if some years failed their rollup in the inner catch.
            RunByCohort = eRUN_OUTCOME.SUCCESS
        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            RunByCohort = eRUN_OUTCOME.FAILURE
            GoTo GetOut
        End Try

' Both the early failure exit and the outer catch jump here; the function returns whatever value
' was last assigned to RunByCohort.
GetOut:

    End Function




    ''' <summary>
    ''' For each location, pairs spawn days from the incubation distribution with the reach's daily
    ''' flows. For each paired day it writes a daily row, with cumPM adding flow times weight for
    ''' flows at or above FlowGoodOK. On each change of water year and at the end of a location it
    ''' writes a rollup row. All rows are saved together, and then DataMaster builds its own rollup.
    ''' </summary>
    Public Function Run() As eRUN_OUTCOME Implements IFSModel.Run
        Dim nWaterYear As Int32 = 0
        Dim nIndex As Int32 = 0
        Dim fWeightSum As Single = 0.0!
        Dim FlowMax As Single = 0.0!
        Dim tblFlow As Data.DataTable
        Dim dateCurrentFlow As Date
        Dim dateSpawn As Date
        Dim cumPM As Single
        Dim avgFlow As Single
        Dim result As Single
        Dim wta As Single
        Dim nIncubationIndex As Int32
        Dim i As Int32
        Dim nLocationID As Int32
        Dim dayOutput As ReddScourHazardOutput
        Dim outRollup As Threshold_RollupMgr
        Dim oneRecord As FSOut_ReddScourHazard
        Dim dvFlows As Data.DataView
        Dim str As String
        Dim ex As Exception


        ' One output buffer holds the rows of every location until the single write after the
        ' loop.
        dayOutput = New ReddScourHazardOutput(Me.DataMaster)
        outRollup = New Threshold_RollupMgr(Me.ThreshReddScourID, Me.DataMaster)
        Try
            'Delete any outputs that were created as a result of a previous run.
            m_DataMaster.ReddScourDelete(Me.RunID, Me.PMID, Me.SpeciesID)
            ' oneRecord is a structure, so each Add takes a copy. RunID and SpeciesID set here
            ' stay on every row, and other fields keep their last values until reassigned.
            With oneRecord
                .RunID = Me.m_nRunID
                .SpeciesID = Me.SpeciesID
                For i = 0 To Me.Location.Rows.Count - 1
                    nLocationID = Convert.ToInt32(Me.Location.Rows(i).Item(mk_sColLocationID))
                    .LocationID = nLocationID
                    ' The filter keeps this reach's rows from one year before the simulation start
                    ' to one year after its end, so spawn days near the ends still find flows.
                    str = "((ReachLocationID = '" & CStr(nLocationID) & "') AND " & _
                            "(Date >= '" & _
                                Me.SimStart.AddYears(-1).ToString("yyyy-MM-ddTHH:mm:ss") & "') AND (Date <= '" & _
                                Me.SimEnd.AddYears(1).ToString("yyyy-MM-ddTHH:mm:ss") & "'))"
                    ' The table filtered below is the one FlowsForReach leaves in tblFlow for this
                    ' location and tolerance.
                    m_oCSFlowData.FlowsForReach(nLocationID, Convert.ToSingle(Me.Location.Rows(i).Item(mk_sColRMTolerance)), tblFlow)
                    dvFlows = New Data.DataView(tblFlow, str, "Date ASC", Data.DataViewRowState.OriginalRows)
                    ' A location with no flows in range gets no rows.
                    If dvFlows.Count < 1 Then
                        GoTo NextLocation
                    End If

                    ' The flow pointer and the weight and cumPM totals start again for each
                    ' location; nWaterYear carries over from the previous location.
                    nIndex = 0
                    fWeightSum = 0.0!
                    cumPM = 0.0!

                    ' The merge below steps through this table and dvFlows in parallel, so both
                    ' need ascending dates.
                    Call IncubationDistribution(nLocationID, Me.dtIncubation)
                    If Me.dtIncubation.Rows.Count = 0 Then
                        GoTo NextLocation
                    End If

                    For nIncubationIndex = 0 To Me.dtIncubation.Rows.Count - 1
                        dateSpawn = Convert.ToDateTime(Me.dtIncubation.Rows(nIncubationIndex).Item(mk_sTblColSpawnDate))
                        ' Starts from the flow pointer left by the previous spawn row, so flows
                        ' are never rescanned.
                        dateCurrentFlow = Convert.ToDateTime(dvFlows.Item(nIndex).Item("Date"))
                        'Move forward to the first flow on or after the spawn date
                        Do While dateSpawn > dateCurrentFlow AndAlso dateCurrentFlow <> Date.MinValue
                            nIndex += 1
                            If nIndex > dvFlows.Count - 1 Then
                                'NO MORE FLOW RECORDS FOR THIS REACH.
                                dateCurrentFlow = Nothing
                            Else
                                dateCurrentFlow = Convert.ToDateTime(dvFlows.Item(nIndex).Item("Date"))
                            End If
                        Loop

                        'Move forward to the first spawn date on or after the flow date
                        Do While dateCurrentFlow > dateSpawn AndAlso dateCurrentFlow <> Date.MinValue
                            nIncubationIndex += 1
                            If nIncubationIndex > Me.dtIncubation.Rows.Count - 1 Then Exit For 'NO MORE SPAWN DAYS FOR THIS REACH.
                            dateSpawn = Convert.ToDateTime(Me.dtIncubation.Rows(nIncubationIndex).Item(mk_sTblColSpawnDate))
                        Loop

                        'Skip days without a weight
                        If Me.dtIncubation.Rows(nIncubationIndex).Item(mk_sTblColWeight).Equals(System.DBNull.Value) Then
                            Continue For
                        End If

                        'Rollup the information through the life history, if applicable
                        If nWaterYear <> Convert.ToInt32(Me.dtIncubation.Rows(nIncubationIndex).Item(mk_sTblColWaterYear)) Then
                            'Rollup last water year's results:
                            If nWaterYear > 0 AndAlso fWeightSum > 0.0! Then
                                .WaterYear = nWaterYear
                                ' The rollup row is dated October 1 of the calendar year before
                                ' its water year; water year Y gives October 1 of Y-1.
                                .Date = DateSerial(nWaterYear - 1, 10, 1) 'the beginning of the rollup interval
                                .IsLifeHistoryRollup = True
                                .Weight = fWeightSum
                                .Flow = FlowMax
                                .CumulativePM = cumPM
                                ' The rollup color compares cumPM with the rollup thresholds and
                                ' the year's highest flow with the flow thresholds. Starting from
                                ' Good, the result depends only on those values.
                                .ColorID = Me.AssignCategory(enumSummaryOut_ThresholdColors.Good,
                                                                cumPM, False, FlowMax)
                                dayOutput.Add(oneRecord)
                            End If
                            ' Totals restart for the new water year.
                            nWaterYear = Convert.ToInt32(Me.dtIncubation.Rows(nIncubationIndex).Item(mk_sTblColWaterYear))
                            fWeightSum = 0.0!
                            FlowMax = 0.0!
                            cumPM = 0.0!
                        End If

                        'record the results for this day
                        If dateCurrentFlow = Date.MinValue Then
                            Exit For 'no more flows for this location
                        End If

                        ' Daily rows read the FlowAvg column of the reach table, not Discharge.
                        avgFlow = Convert.ToSingle(dvFlows.Item(nIndex).Item("FlowAvg"))
                        wta = Convert.ToSingle(Me.dtIncubation.Rows(nIncubationIndex).Item(mk_sTblColWeight))
                        ' Only flows at or above FlowGoodOK add to cumPM, but every weight adds to
                        ' fWeightSum. Example: flow 500 with weight 0.02 adds 10.
                        If avgFlow >= Me.FlowGoodOK Then
                            cumPM = cumPM + (avgFlow * wta)
                            ' result is the day's contribution to cumPM, or zero below FlowGoodOK.
                            ' Example: flow 500, weight 0.02, DayGoodOK 5, DayOKBad 20, FlowGoodOK
                            ' 400 give result 10 and an OK day.
                            result = avgFlow * wta
                        Else
                            result = 0.0!
                        End If
                        ' FlowMax tracks the year's highest flow, including days below FlowGoodOK,
                        ' for the rollup row.
                        If avgFlow > FlowMax Then FlowMax = avgFlow
                        fWeightSum = fWeightSum + wta

                        .IsLifeHistoryRollup = False
                        .WaterYear = nWaterYear
                        .Date = dateSpawn
                        .Flow = avgFlow
                        .Weight = wta
                        .CumulativePM = cumPM
                        .ColorID = Me.AssignCategory(enumSummaryOut_ThresholdColors.Good, result, True, avgFlow)
                        dayOutput.Add(oneRecord)


                    Next
                    ' The location's last water year is rolled up here, as a change of water year rolls
                    ' up the ones before it, so it is written under its own location.
                    If nWaterYear > 0 AndAlso fWeightSum > 0.0! Then
                        .WaterYear = nWaterYear
                        .Date = DateSerial(nWaterYear - 1, 10, 1)
                        .IsLifeHistoryRollup = True
                        .Weight = fWeightSum
                        .Flow = FlowMax
                        .CumulativePM = cumPM
                        .ColorID = Me.AssignCategory(enumSummaryOut_ThresholdColors.Good, cumPM, False, FlowMax)
                        dayOutput.Add(oneRecord)
                    End If
                    ' Resets the highest flow before the next location; locations skipped through
                    ' NextLocation do not reach this line.
                    FlowMax = 0.0!
NextLocation:
                Next

            End With

            'The following code will write the most recent outputs...
            dayOutput.WriteToDB()
            ' Clears the written rows from the buffer before the DataMaster rollup runs.
            dayOutput.OutputDataSet.Tables(0).Clear()
            ' DataMaster builds its own rollup from the saved rows using the two flow thresholds.
            Me.DataMaster.ReddScourRollup(Me.RunID, Me.PMID, Me.FlowGoodOK, Me.FlowOKBad)
            ' On an exception the catch below does not set Run, so the result is the default value
            ' of eRUN_OUTCOME.
            Run = eRUN_OUTCOME.SUCCESS
        Catch ex
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try

    End Function


    ''' <summary>
    ''' Returns a color from a value fQ and a flow fFlow, keeping the worst color seen so far.
    ''' bDaily picks the daily or the rollup freeboard pair. NaN or infinite fQ, or a NotDefined
    ''' CurrentCategory, gives NotDefined, so NotDefined sticks once reached. Bad wins whenever both
    ''' Bad conditions hold. OK never falls back to Good. Example with daily thresholds 1000 and
    ''' 2000: values 800, 1500 and 2500 give Good, OK, then Bad, and 2500 followed by 800 stays Bad.
    ''' </summary>
    Private Function AssignCategory(ByRef CurrentCategory As enumSummaryOut_ThresholdColors, ByRef fQ As Single,
                                    ByVal bDaily As Boolean, Optional ByVal fFlow As Single = Single.MaxValue) _
                                        As enumSummaryOut_ThresholdColors

        Dim freeBoardOK As Single
        Dim freeBoardBad As Single
        Try

            If bDaily Then
                freeBoardOK = DayGoodOK
                freeBoardBad = DayOKBad
            Else
                freeBoardOK = GoodOKTransValue
                freeBoardBad = OKBadTransValue
            End If

            If Single.IsNaN(fQ) Then GoTo NoData
            If Single.IsInfinity(fQ) Then GoTo NoData
            If CurrentCategory = enumSummaryOut_ThresholdColors.NotDefined Then GoTo NoData

            ' Bad needs both the value at or above the Bad freeboard and the flow at or above
            ' FlowOKBad; Bad is returned without looking at CurrentCategory.
            If fQ >= freeBoardBad AndAlso fFlow >= Me.FlowOKBad Then
                Return enumSummaryOut_ThresholdColors.Bad
            ElseIf fQ >= freeBoardOK AndAlso fFlow >= Me.FlowGoodOK Then
                'Bad colors stay bad
                If CurrentCategory = enumSummaryOut_ThresholdColors.Bad Then
                    Return CurrentCategory
                Else
                    Return enumSummaryOut_ThresholdColors.OK
                End If
            ElseIf fQ < freeBoardOK Or fFlow < FlowGoodOK Then 'success, too low!
                If CurrentCategory = enumSummaryOut_ThresholdColors.Bad Or CurrentCategory = enumSummaryOut_ThresholdColors.OK Then
                    Return CurrentCategory
                Else
                    Return enumSummaryOut_ThresholdColors.Good
                End If
            End If
            ' Reached when no branch's comparisons hold, as with a NaN fFlow, where every
            ' comparison is false.
            Return enumSummaryOut_ThresholdColors.NotDefined
NoData:
            Return enumSummaryOut_ThresholdColors.NotDefined

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return enumSummaryOut_ThresholdColors.NotDefined
        End Try

    End Function


    ''' <summary>
    ''' Sets ModelStartDate and ModelEndDate to the overlap of the flow window and the egg window:
    ''' the later start and the earlier end. Example: flows from Oct 1 of j-1 to Sep 30 of j and
    ''' eggs from Nov 15 of j-1 to Mar 31 of j give Nov 15 to Mar 31.
    ''' </summary>
    Private Sub SetModelStartEndDates(ByVal dtFlowStart As Date, _
                                ByVal dtFlowEnd As Date, _
                                ByVal dtEggStart As DateTime, _
                                ByVal dtEggEnd As DateTime, _
                                ByVal iYr As Integer)


        Dim dtStart As DateTime
        Dim dtEnd As DateTime

        If dtFlowStart > dtEggStart Then
            dtStart = dtFlowStart
        Else
            dtStart = dtEggStart
        End If
        If dtFlowEnd < dtEggEnd Then
            dtEnd = dtFlowEnd
        Else
            dtEnd = dtEggEnd
        End If
        ' When the windows do not overlap, both bounds become the same fixed OLE Automation date,
        ' leaving a window of a single instant.
        If DateDiff(DateInterval.Day, dtStart, dtEnd) < 0 Then
            dtStart = Date.FromOADate(-1)
            dtEnd = Date.FromOADate(-1)
        End If

        Me.ModelStartDate = dtStart
        Me.ModelEndDate = dtEnd


    End Sub

    ''' <summary>
    ''' Sums the weights of every day and location cell into four buckets: undefined (NotDefined and
    ''' NotApplicable), Good, OK and Bad. It then returns the color of the heaviest bucket. Example:
    ''' undefined 0.1, Good 0.3, OK 0.5 and Bad 0.1 give OK. Ties go to the lower bucket, and a
    ''' heaviest undefined bucket gives NotDefined.
    ''' </summary>
    Private Function AssignAnnualCategory(ByRef DailyCategory(,) As enumSummaryOut_ThresholdColors, _
                            ByRef arrDayWeights(,) As Single) As enumSummaryOut_ThresholdColors


        Dim dictionaryIndex As Integer
        Dim arrAnnualColorData(3) As Single
        Dim iEmergencRow As Integer
        Dim lRows As Integer
        Dim iYRow As Integer
        Dim iLocColumn As Integer
        Dim lColumn As Integer
        Dim iColorProp As Integer
        Dim annualCategory As enumSummaryOut_ThresholdColors
        Dim lColorProp As Single = Single.MinValue
        Dim mColor As enumSummaryOut_ThresholdColors
        annualCategory = enumSummaryOut_ThresholdColors.NotDefined

        Try
            ' Rows and columns come from the color grid, so only that many rows of the weight grid
            ' are read.
            lColumn = UBound(DailyCategory, 2)
            lRows = UBound(DailyCategory)
            For iYRow = 0 To UBound(arrAnnualColorData)
                arrAnnualColorData(iYRow) = 0.0!
            Next
            iColorProp = 0
            For iEmergencRow = 0 To lRows
                For iLocColumn = 0 To lColumn
                    mColor = DailyCategory(iEmergencRow, iLocColumn)

                    Select Case mColor
                        Case enumSummaryOut_ThresholdColors.NotDefined
                            iColorProp += 1
                            dictionaryIndex = 0

                        Case enumSummaryOut_ThresholdColors.NotApplicable
                            dictionaryIndex = 0
                            iColorProp += 1

                        Case enumSummaryOut_ThresholdColors.Good
                            dictionaryIndex = 1

                        Case enumSummaryOut_ThresholdColors.OK
                            dictionaryIndex = 2

                        Case enumSummaryOut_ThresholdColors.Bad
                            dictionaryIndex = 3

                    End Select

                    arrAnnualColorData(dictionaryIndex) += arrDayWeights(iEmergencRow, iLocColumn)
                Next

            Next

            ' Every cell was undefined or not applicable, so there is no color to weigh and
            ' NotDefined is returned.
            If iColorProp = (DailyCategory.Length) Then
                'No day has a category
                Return annualCategory
            End If

            For iYRow = 0 To arrAnnualColorData.Length - 1
                'Find the max color category value and its corresponding category for WUA 
                If arrAnnualColorData(iYRow) > lColorProp Then
                    lColorProp = arrAnnualColorData(iYRow)
                    ' iEmergencRow is reused to hold the winning bucket index; lColorProp starts
                    ' at Single.MinValue, so bucket 0 is at least taken.
                    iEmergencRow = iYRow
                End If
            Next

            Select Case iEmergencRow
                Case 0
                    annualCategory = enumSummaryOut_ThresholdColors.NotDefined
                Case 1
                    annualCategory = enumSummaryOut_ThresholdColors.Good
                Case 2
                    annualCategory = enumSummaryOut_ThresholdColors.OK
                Case 3
                    annualCategory = enumSummaryOut_ThresholdColors.Bad
            End Select
            Return annualCategory

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            ' On an exception the annual color is NotApplicable rather than NotDefined.
            Return enumSummaryOut_ThresholdColors.NotApplicable

        End Try

    End Function

    ''' <summary>
    ''' Returns, for each returned date and location, the location weight times the daily share of
    ''' the timing period that holds the date. A period's Proportion is spread evenly over its
    ''' inclusive days; example: 0.3 over 30 days gives 0.01 per day, and a location weight of 0.5
    ''' makes that 0.005. Dates in no period get zero, and the first matching period wins.
    ''' </summary>
    Private Function MakeDayWeights(ByRef Timing As DataTable, ByRef arrDatesReturned() As Date, _
                            ByRef arrLocationWeights(,) As Single) As Single(,)

        Dim arrTdProp() As Single
        Dim arrTdPropReturn(,) As Single
        Dim sum As Single

        Dim i As Integer = 0
        Dim start As Integer = 0

        Dim arrEndDates() As Date
        Dim arrStartDates() As Date

        Dim summRows As DataRow
        Dim j As Integer = 0

        ReDim arrTdProp(Timing.Rows.Count - 1)
        ReDim arrStartDates(Timing.Rows.Count - 1)
        ReDim arrEndDates(Timing.Rows.Count - 1)
        ' Sized before the Try, so a Nothing date array throws to the caller instead of being
        ' logged here.
        ReDim arrTdPropReturn(arrDatesReturned.Length - 1, Me.Location.Rows.Count - 1)
        sum = 0

        Try
            'CONVERT START DATES AND END DATES TO DATES IN THE YEAR OF THE RETURNED DATES
            i = 0
            For Each summRows In Timing.Rows

                ' Period dates keep their stored years, moved by as many years as the first
                ' period's start is moved into the year of the first returned date, so a period
                ' after December 31 stays in the next year.
                arrStartDates(i) = Convert.ToDateTime(summRows.Item("StartDate")).AddYears(arrDatesReturned(0).Year - Convert.ToDateTime(Timing.Rows(0).Item("StartDate")).Year)
                arrEndDates(i) = Convert.ToDateTime(summRows.Item("EndDate")).AddYears(arrDatesReturned(0).Year - Convert.ToDateTime(Timing.Rows(0).Item("StartDate")).Year)
                ' The day count uses the stored dates, before any year shift; a shift keeps the
                ' span except across February 29.
                arrTdProp(i) = Convert.ToSingle(summRows.Item("Proportion")) / Convert.ToSingle(DateDiff(DateInterval.Day, Convert.ToDateTime(summRows.Item("StartDate")), Convert.ToDateTime(summRows.Item("EndDate"))) + 1)
                i = i + 1
            Next

            'For each location assign the appropriate proration of the day weight.
            For j = 0 To Me.Location.Rows.Count - 1
                For i = 0 To arrDatesReturned.Length - 1
                    For start = 0 To arrTdProp.Length - 1
                        ' Periods are checked in table order, and the first one containing the
                        ' date decides that cell.
                        If arrDatesReturned(i) >= arrStartDates(start) And arrDatesReturned(i) <= arrEndDates(start) Then
                            arrTdPropReturn(i, j) = (arrTdProp(start) * arrLocationWeights(i, j))
                            sum = sum + arrTdPropReturn(i, j)
                            Exit For
                        End If
                    Next
                Next
            Next

            Return arrTdPropReturn 'return the calculated day weight for each location.

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)

        End Try
        ' After a logged exception, the array is returned with whatever cells were filled before
        ' the failure.
        Return arrTdPropReturn

    End Function

    ''' <summary>
    ''' Collects the years from iyrStart to iYrStartMod-1, but only when iyrStart differs from
    ''' iyrEnd. It then appends the years from iYrEndMod+1 to iyrEnd when iyrEnd differs from
    ''' iYrEndMod. Example: 1, 10, 3 and 8 give 1, 2, 9, 10. With no years it returns Nothing, not
    ''' an empty array.
    ''' </summary>
    Private Function ARollNotApplicableYears(ByVal iyrStart As Integer, _
                                        ByVal iyrEnd As Integer, _
                                        ByVal iYrStartMod As Integer, _
                                        ByVal iYrEndMod As Integer) As Integer()

        Dim iArrYrsReturn() As Integer = Nothing
        Dim iArrYrs() As Integer = Nothing
        Dim I As Integer
        Dim j As Integer
        Try

            I = 0
            If iyrStart <> iyrEnd Then
                For j = iyrStart To iYrStartMod - 1
                    ReDim Preserve iArrYrs(I)
                    iArrYrs(I) = j
                    I = I + 1
                Next

            End If

            If iyrEnd <> iYrEndMod Then
                For j = iYrEndMod + 1 To iyrEnd
                    ReDim Preserve iArrYrs(I)
                    iArrYrs(I) = j
                    I = I + 1
                Next
            End If
            iArrYrsReturn = iArrYrs

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return iArrYrsReturn

    End Function
#End Region



#Region "Private Class"

    ''' <summary>
    ''' Buffers output rows in a DataSet shaped by GetReddScourOutputDSstructure. Add appends one
    ''' row per structure, and WriteToDB saves the whole DataSet; the callers clear table 0
    ''' afterwards.
    ''' </summary>
    Private Class ReddScourHazardOutput
        Private m_DM As DataMasterFSModels
        Private m_dsReddScourHazard As Data.DataSet

        Public Sub New(ByRef myDM As DataMasterFSModels)
            Try
                m_DM = myDM
                ' Table 0 of this DataSet receives every row; a failure here is logged and leaves
                ' the buffer as Nothing, so each later Add logs its own failure.
                m_dsReddScourHazard = Me.DataMaster.GetReddScourOutputDSstructure("FSOut_ReddScour")
            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return m_DM
            End Get
        End Property
        Public ReadOnly Property OutputDataSet() As Data.DataSet
            Get
                Return m_dsReddScourHazard
            End Get
        End Property


        Public Sub Add(ByVal outItem As FSOut_ReddScourHazard)
            Try
                ' Column names must match the DataSet structure fetched in the constructor; a
                ' mismatch is logged and that row is dropped.
                Dim dataRow As Data.DataRow = m_dsReddScourHazard.Tables(0).NewRow
                dataRow.Item("RunID") = outItem.RunID
                dataRow.Item("LocationID") = outItem.LocationID
                dataRow.Item("SpeciesID") = outItem.SpeciesID
                dataRow.Item("Date") = outItem.Date
                dataRow.Item("Flow") = outItem.Flow
                dataRow.Item("WaterYear") = outItem.WaterYear
                dataRow.Item("IsLifeHistRollup") = outItem.IsLifeHistoryRollup
                dataRow.Item("Weight") = outItem.Weight
                dataRow.Item("CumulativePM") = outItem.CumulativePM
                dataRow.Item("ColorID") = outItem.ColorID

                m_dsReddScourHazard.Tables(0).Rows.Add(dataRow)

            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            End Try

        End Sub

        Public Function WriteToDB() As enumOutputWriteStatus
            Try
                WriteToDB = enumOutputWriteStatus.Unknown
                ' The status returned by SaveReddScourModelOutput is passed through; an exception
                ' gives Unknown.
                WriteToDB = Me.DataMaster.SaveReddScourModelOutput(m_dsReddScourHazard)

            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
                WriteToDB = enumOutputWriteStatus.Unknown
            End Try

        End Function
    End Class
    ''' <summary>
    ''' A value type, so each Add receives a copy, and the caller can keep changing one instance
    ''' between rows.
    ''' </summary>
    Public Structure FSOut_ReddScourHazard
        Public RunID As Int32
        Public LocationID As Int32
        Public SpeciesID As Int32
        Public [Date] As DateTime
        Public WaterYear As Int32
        Public Flow As Single

        ''' <summary>
        ''' True marks a water-year rollup row, False a daily row.
        ''' </summary>
        Public IsLifeHistoryRollup As Boolean
        Public Weight As Single
        ''' <summary>
        ''' Running total of flow times weight for flows at or above FlowGoodOK within the water
        ''' year.
        ''' </summary>
        Public CumulativePM As Single
        Public ColorID As enumSummaryOut_ThresholdColors
    End Structure

    Public Enum enumNeedsInterpolation
        NO = 1
        YES = 2
    End Enum

#End Region

End Class
