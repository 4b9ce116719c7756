Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.Reflection
Imports DataMaster
Imports DataMaster.DataMaster

Imports PhysicalModels

Partial Public Class CReddDewater
    Inherits CCSBase
    Implements IFSModel

#Region "Constants and Structures"

    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------
    '   DATA TABLES
    '
    '--------------------------------------------------------------------------------------------------------
    Protected Const mk_sTblThresholds As String = "Thresholds"
    ''' <summary>
    ''' Run reads these four columns from row 0 only. The Day pair colours each cohort row and
    ''' the Annual pair colours each water-year rollup row.
    ''' </summary>
    Protected Const mk_sTblColThreshDayGoodOk As String = "DayGoodOk"           'Single datatype (%)
    Protected Const mk_sTblColThreshDayOkBad As String = "DayOkBad"             'Single datatype (%)
    Protected Const mk_sTblColThreshAnnualGoodOk As String = "AnnualGoodOk"  'Single datatype (%)
    Protected Const mk_sTblColThreshAnnualOkBad As String = "AnnualOkBad"    'Single datatype (%)

    ''' <summary>
    ''' Each row gives the proportion lost for one reach, spawning flow and minimum incubation
    ''' flow. One reach's rows form the grid that the loss lookup interpolates over.
    ''' </summary>
    Protected Const mk_sTblData As String = "ReddDewaterData"
    Protected Const mk_sTblColDataReachID As String = "ReachLocationID"         'Int datatype
    Protected Const mk_sTblColDataSpawningFlow As String = "SpawningQ"          'Int datatype
    Protected Const mk_sTblColDataMinFlow As String = "MinIncubationQ"          'Int datatype
    Protected Const mk_sTblColDataPropLost As String = "ProportionLost"         'Double datatype

    ''' <summary>
    ''' Their row counts set the sizes of every reach's lookup grid in BuildTriangularMatrix.
    ''' </summary>
    Protected Const mk_sTblDistinctSpawningQ As String = "SpawningQ"                   'Int datatype
    Protected Const mk_sTblDistinctMinIncubationQ As String = "MinIncubationQ"         'Int datatype

    ''' <summary>
    ''' The column order below is the order of SetupOutputTable and of the positional Rows.Add
    ''' calls in Run.
    ''' </summary>
    Protected Const mk_sTblOutput As String = "ReddDewaterOutput"               'Will be passed to the environment file
    Public Const mk_sTblColOutLocID As String = "LocationID"                    'Int datatype
    Public Const mk_sTblColOutDate As String = "Date"                           'DateTime datatype
    Public Const mk_sTblColOutLifeHist As String = "IsLifeHistRollup"           'Boolean datatype
    Public Const mk_sTblColOutWaterYear As String = "WaterYear"                 'Int datatype
    Public Const mk_sTblColOutFlow As String = "Flow"                           'Float datatype
    Public Const mk_sTblColOutWeight As String = "Weight"                       'Double datatype
    Public Const mk_sTblColOutPropLost As String = "ProportionLost"             'Double datatype
    Public Const mk_sTblColOutCumPM As String = "CumulativePM"                  'Double datatype
    Public Const mk_sTblColOutColorID As String = "ColorID"                     'Int datatype

#End Region 'Constants and Structures

#Region "Class Data Members"

    ''' <summary>
    ''' Set once by the constructor and used for every reach's flow lookup.
    ''' </summary>
    Private m_oCSFlowData As CCSFlowData
    ''' <summary>
    ''' Run fills these three tables from one ReddDewaterData call and keeps them for the whole
    ''' run.
    ''' </summary>
    Private m_dtDewaterValues As System.Data.DataTable
    Private m_dtDistinctSpawnFlow As System.Data.DataTable
    Private m_dtDistinctCurrentFlow As System.Data.DataTable
    ''' <summary>
    ''' Rebuilt by BuildTriangularMatrix for each reach, so it holds only the current reach's
    ''' grid while that reach's cohorts are processed.
    ''' </summary>
    Private m_aXCoords As TableLookup.CXCoord()

#End Region 'Class Data Members

#Region "Constructors"

    ''' <summary>
    ''' Reads the thresholds table only to record the threshold and data-instance IDs as
    ''' scenario metadata. Run fetches the model inputs again.
    ''' </summary>
    Public Sub New(ByVal nRunID As Integer, _
                   ByVal dateSimStart As DateTime, _
                   ByVal dateSimEnd As DateTime, _
                   ByVal nPMID As enumPMID, _
                   ByRef oFlowsIn As Flow, _
                   ByRef oWaterTempsIn As WaterTemperature, _
                   ByRef oCSFlowData As CCSFlowData, _
                   ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, oFlowsIn, oWaterTempsIn, dtScenarioDetails)
        Try
            'Initialize Class Data Members
            m_oCSFlowData = oCSFlowData

            'Define local variables
            Dim sTempTable As String = "TmpTable"
            Dim sTblThresh As String
            Dim sTblData As String
            Dim sTblDistinctSpawnQ As String
            Dim sTblDistinctCurrentQ As String

            Dim dsTempRtn As System.Data.DataSet
            Dim tblTemp As DataTable
            Dim nThreshID As Integer
            Dim nDataInstanceID As Integer

            'Create temp string variables for input table names
            sTblThresh = "TblTHresholds"
            sTblData = "TblData"
            sTblDistinctSpawnQ = "TblDistinctSpawningQ"
            sTblDistinctCurrentQ = "TblDistinctMinIncubationQ"

            'Fetch model data from db
            dsTempRtn = Me.DataMaster.ReddDewaterData(nRunID, nPMID, sTblThresh, sTblData, sTblDistinctSpawnQ, sTblDistinctCurrentQ)
            ' DataTable.Copy gives an independent table, so disposing tblTemp below leaves the
            ' dataset's own table to the dataset's Dispose.
            tblTemp = dsTempRtn.Tables(sTblThresh).Copy

            'Get the Threshold ID and data instance ID
            nThreshID = Convert.ToInt32(tblTemp.Rows(0).Item("ThresholdID"))
            nDataInstanceID = Convert.ToInt32(tblTemp.Rows(0).Item("DataInstanceID"))

            'Document metadata for model parameters
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, nPMID, enumMetaDataType.mdt_DataTable, nDataInstanceID, True, False)
            ' Same scenario table as the call above; the two calls differ only in metadata
            ' type, ID and the last two flags.
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(nPMID), enumMetaDataType.mdt_Threshold, nThreshID, False, True)

            'Clean up
            dsTempRtn.Dispose()
            tblTemp.Dispose()
            dsTempRtn = Nothing
            tblTemp = Nothing

        Catch ex As Exception
            ' The exception is handed to ProcessException and not rethrown here.
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodBase.GetCurrentMethod.DeclaringType.FullName, MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub


#End Region 'Constructors

#Region "IFSModel Method Implementation"

    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running Redd Dewatering Model for PMID = " & PMID.ToString & "..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Redd Dewatering Model Finished for PMID = " & PMID.ToString
        End Get
    End Property
#End Region 'IFSModel Method Implementation

#Region "Outflow Model"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Runs the redd dewatering model for each reach over the simulation period.
    ''' </summary>
    ''' <returns>The run outcome</returns>
    ''' -----------------------------------------------------------------------------
    Public Function Run() As eRUN_OUTCOME Implements IFSModel.Run
        'Initialize variables
        Dim dsTempRtn As System.Data.DataSet
        Dim tblTemp As DataTable
        Dim dtDewater As DataTable
        Dim tblThresholds As DataTable
        Dim dThreshAnnualOkBad As Single
        Dim dThreshAnnualGoodOk As Single
        Dim dThreshDayOkBad As Single
        Dim dThreshDayGoodOk As Single
        Dim dDefaultRMUp As Single
        Dim nRowCount As Integer
        Dim drReach As DataRow
        Dim dtFlowsSimPeriod As DataTable = Nothing
        Dim dtSpawnIncubation As DataTable = Nothing
        Dim nLocationID As Integer
        Dim dIncubationRMTol As Single
        Dim dIncubationRMUp As Single
        Dim dateStart As Date

        ' The delete runs before every early return below, so even a run that stops on empty
        ' input has already issued it.
        Try
            'Initialize/zero the output table at SessionID
            m_DataMaster.ReddDewaterDelete(RunID, SpeciesID)

            'Process reaches (for each reach, get flows for sim period)
            tblTemp = FSLocations
            ' An empty location list ends the run with outcome value 0 before any input data
            ' is fetched.
            If tblTemp.Rows.Count <= 0 Then
                Return CType(0, eRUN_OUTCOME)
            End If

            'Get input data from db
            dsTempRtn = m_DataMaster.ReddDewaterData(RunID, PMID, mk_sTblThresholds, mk_sTblData, mk_sTblDistinctSpawningQ, mk_sTblDistinctMinIncubationQ)
            If dsTempRtn Is Nothing Then
                Return eRUN_OUTCOME.FAILURE
            End If

            'Check that the return table has rows
            m_dtDewaterValues = dsTempRtn.Tables(mk_sTblData)
            ' An empty data table or an empty thresholds table fails the whole run, not just
            ' one reach.
            If (m_dtDewaterValues.Rows.Count <= 0) Then
                Return eRUN_OUTCOME.FAILURE
            End If
            tblThresholds = dsTempRtn.Tables(mk_sTblThresholds)
            If (tblThresholds.Rows.Count <= 0) Then
                Return eRUN_OUTCOME.FAILURE
            End If

            'Fetch the Threshold values and convert to single.  Threshold values are % as integers (b/c left table factor = 100)
            dThreshDayGoodOk = Convert.ToSingle(tblThresholds.Rows(0).Item(mk_sTblColThreshDayGoodOk))
            dThreshDayOkBad = Convert.ToSingle(tblThresholds.Rows(0).Item(mk_sTblColThreshDayOkBad))
            dThreshAnnualGoodOk = Convert.ToSingle(tblThresholds.Rows(0).Item(mk_sTblColThreshAnnualGoodOk))
            dThreshAnnualOkBad = Convert.ToSingle(tblThresholds.Rows(0).Item(mk_sTblColThreshAnnualOkBad))

            'Keep this data in a module level structure for the remainder of this model run (for when looping through each location)
            m_dtDistinctSpawnFlow = dsTempRtn.Tables(mk_sTblDistinctSpawningQ)
            m_dtDistinctCurrentFlow = dsTempRtn.Tables(mk_sTblDistinctMinIncubationQ)

            ' The table takes the input data table's name, but its columns come from
            ' SetupOutputTable.
            dtDewater = New DataTable(mk_sTblData)

            'Setup the output table
            SetupOutputTable(dtDewater)

            'Set the rm up to some default value.  If the table does not contain reach, then we'll use the up
            'value of the reach in the region table
            dDefaultRMUp = Convert.ToSingle(tblTemp.Rows(0).Item(mk_sColRMUp))

            For Each drReach In tblTemp.Rows
                'Fetch the location ID
                nLocationID = Convert.ToInt32(drReach.Item("LocationID"))

                'Fetch the RM tolerance and RM up settings for the reach
                dIncubationRMTol = Convert.ToSingle(drReach.Item(mk_sColRMTolerance))
                dIncubationRMUp = Convert.ToSingle(drReach.Item(mk_sColRMUp))
                'Use the reach's setting
                dDefaultRMUp = dIncubationRMUp

                'Determine if the reach is contained in the redd table
                Dim dvTemp As DataView
                ' Only reaches with at least one row in the dewater data are modelled. Any
                ' other reach adds no output rows, not even a rollup.
                dvTemp = New DataView(m_dtDewaterValues, mk_sTblColDataReachID & " = " & nLocationID.ToString, "", DataViewRowState.CurrentRows)

                If dvTemp.Count >= 1 Then
                    'The reach is contained in the redd table.  Get the flows for the sim period for this rearing reach
                    nRowCount = m_oCSFlowData.FlowsForReach(nLocationID, dIncubationRMTol, dtFlowsSimPeriod)
                    ' A reach with no flows for the simulation period produces no output rows.
                    If nRowCount <= 0 Then
                        'Did not find flows for sim period for the rearing reach
                        'Go on to next reach
                        Continue For
                    End If

                    'Get the Simulation Start Date 
                    dateStart = Convert.ToDateTime(dtFlowsSimPeriod.Rows.Item(0).Item(mk_sTblColOutDate))

                    'Get the incubation distribution for this reach
                    nRowCount = IncubationDistribution(nLocationID, dtSpawnIncubation)
                    If nRowCount <= 0 Then
                        'Couldn't find any EM information for the simulation period
                        'Go on the next reach
                        Continue For
                    End If

                    'Filter out null weight values
                    Dim sFilter As String
                    ' Cohorts spawned before the first flow date are dropped, because their
                    ' days precede every date in dtFlowsSimPeriod. The ascending SpawnDate
                    ' sort gives the day order that the cohort loop depends on.
                    sFilter = "((" & mk_sTblColOutWeight & " IS NOT NULL) AND " & _
                              "(SpawnDate >= '" & dateStart.ToString("yyyy-MM-ddTHH:mm:ss") & "'))"

                    dvTemp = New DataView(dtSpawnIncubation, sFilter, "SpawnDate ASC", DataViewRowState.CurrentRows)
                    ' ToTable makes a separate table, so the renames and added columns below
                    ' leave dtSpawnIncubation unchanged.
                    Dim dt As DataTable = dvTemp.ToTable
                    ' A reach skipped here never rebuilds m_aXCoords. The rebuild comes only
                    ' after every skip check and before the cohort loop that reads the grid.
                    If dt.Rows.Count <= 0 Then
                        'Go on the next reach
                        Continue For
                    End If

                    'Build the 2d array of (Q, YPos, Z)
                    BuildTriangularMatrix(nLocationID)

                    'There is not any flow in the spawn incubation table (yet), process the table so we can use it directly for
                    'output.  We will then append the flow direct to this table (should already be sorted)

                    'Rename the incoming weight column
                    dt.Columns.Item(mk_sTblColOutWeight).ColumnName = "WeightNoLoss"


                    'Add a column to store the LocationID
                    Dim dc As DataColumn
                    dc = New DataColumn(mk_sTblColOutLocID, GetType(Int32))
                    ' DefaultValue fills the new column for every existing row, so every row
                    ' carries this reach's ID.
                    dc.DefaultValue = nLocationID
                    dt.Columns.Add(dc)
                    ' The positions set here and below (0, 2 and 4 to 8) follow
                    ' SetupOutputTable. Merge matches columns by name, so these positions only
                    ' keep dt laid out like dtDewater.
                    dt.Columns(mk_sTblColOutLocID).SetOrdinal(0)

                    'Change the Date column to the output column name
                    dt.Columns(mk_sTblColSpawnDate).ColumnName = mk_sTblColOutDate

                    'Add the life history rollup column
                    dc = New DataColumn(mk_sTblColOutLifeHist, GetType(Boolean))
                    ' Cohort rows are daily rows. Only the water-year rollup rows added to
                    ' dtDewater carry True.
                    dc.DefaultValue = False
                    dt.Columns.Add(dc)
                    dt.Columns(mk_sTblColOutLifeHist).SetOrdinal(2)

                    'Add a column to store the flow at end of the incubation period (Flow)
                    dt.Columns.Add(mk_sTblColOutFlow, GetType(System.Double))
                    ' Flow starts null. It is filled from dtFlowsSimPeriod the first time a
                    ' cohort's window reaches the row.
                    dt.Columns(mk_sTblColOutFlow).SetOrdinal(4)

                    'Add the weight column
                    dc = New DataColumn(mk_sTblColOutWeight, GetType(System.Double))
                    ' Starts at 0 because every cohort adds its surviving weight to each row
                    ' in its window.
                    dc.DefaultValue = 0.0
                    ' This add only works because the incoming Weight column was renamed to
                    ' WeightNoLoss above. A DataTable rejects a duplicate column name.
                    dt.Columns.Add(dc)
                    dt.Columns(mk_sTblColOutWeight).SetOrdinal(5)

                    'Add the proportion lost column
                    dc = New DataColumn(mk_sTblColOutPropLost, GetType(System.Double))
                    ' Starts at 0 because losses from several cohorts are added onto the same
                    ' row.
                    dc.DefaultValue = 0.0
                    dt.Columns.Add(dc)
                    dt.Columns(mk_sTblColOutPropLost).SetOrdinal(6)

                    'Add the cumulative PM column
                    dc = New DataColumn(mk_sTblColOutCumPM, GetType(System.Double))
                    dc.DefaultValue = 0.0
                    dt.Columns.Add(dc)
                    dt.Columns(mk_sTblColOutCumPM).SetOrdinal(7)

                    'Add the color id column
                    dt.Columns.Add(mk_sTblColOutColorID, GetType(Int32))
                    ' No default is set here. The loop below gives every row a ColorID.
                    dt.Columns(mk_sTblColOutColorID).SetOrdinal(8)

                    'Add YPosition Field
                    dt.Columns.Add("YPosition", GetType(Integer))

                    'Setup variables to identify when we hit a new water year
                    Dim nRowNew As Integer = 0
                    ' The water year and cohort start come from the first row, which is the
                    ' earliest because dt is sorted by SpawnDate.
                    Dim nCurrentWaterYear As Integer = Convert.ToInt32(dt.Rows.Item(0).Item(mk_sTblColOutWaterYear))
                    Dim dateCohortStart As Date = Convert.ToDateTime(dt.Rows.Item(0).Item(mk_sTblColOutDate))
                    Dim dateCohortEnd As Date = dateCohortStart

                    Dim dCumPM As Double = 0                'reset the cummulative PM value at the start of a water year
                    Dim nColorIDCumPM As Integer

                    Dim i As Integer
                    ' Row i is cohort i, and row i+z is taken as day z of its incubation. So
                    ' dt needs one row per consecutive day.
                    For i = 0 To dt.Rows.Count - 1

                        'Check if the date is in a new water year
                        dateCohortEnd = Convert.ToDateTime(dt.Rows.Item(i).Item(mk_sTblColOutDate))
                        Dim nWaterYear As Integer = Convert.ToInt32(dt.Rows.Item(i).Item(mk_sTblColOutWaterYear))

                        'Check if the date is in a new water year
                        If nWaterYear <> nCurrentWaterYear Then
                            'The cohort is from a new water year.  Store the old audit information and start a new one
                            '--------------  Add a row to the output redd dewater table
                            If dCumPM <= dThreshAnnualGoodOk Then
                                nColorIDCumPM = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
                            ElseIf dCumPM <= dThreshAnnualOkBad Then
                                nColorIDCumPM = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
                            Else
                                nColorIDCumPM = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
                            End If
                            ' The finished year's rollup is appended before row i's loss is
                            ' added to dCumPM, so row i counts toward the new year. By
                            ' position the values are: LocationID, first cohort date of the
                            ' year, rollup flag, water year, no flow, weight 1.0, no
                            ' proportion, year total and colour. Example: rows in one water
                            ' year with ProportionLost 0.5, 1.2 and 0.3 give one rollup row
                            ' with CumulativePM 2.0.
                            dtDewater.Rows.Add(nLocationID, _
                                               dateCohortStart, _
                                               True, _
                                               nCurrentWaterYear, _
                                               DBNull.Value, _
                                               1.0, _
                                               DBNull.Value, _
                                               dCumPM, _
                                               nColorIDCumPM)

                            'Start a new row in the audit table
                            nCurrentWaterYear = nWaterYear
                            ' The new year's rollup date is the date of this, its first row.
                            dateCohortStart = dateCohortEnd
                            dCumPM = 0
                        End If

                        'get the weight for the current row
                        Dim dWeight As Double
                        ' A null cohort weight or a null WUA proportion gives weight 0. That
                        ' skips the loss loop, but the row is still coloured and summed.
                        If dt.Rows.Item(i).Item(mk_sTblColCohortWeight).Equals(DBNull.Value) Then
                            dWeight = 0
                        Else
                            dWeight = Convert.ToDouble(dt.Rows.Item(i).Item(mk_sTblColCohortWeight))
                            If (dt.Rows.Item(i).Item(mk_sTblColWUAProp).Equals(DBNull.Value)) Then
                                dWeight = 0
                            Else
                                ' Example: cohort weight 200 times WUA proportion 0.25 gives
                                ' 50.
                                dWeight = dWeight * Convert.ToDouble(dt.Rows.Item(i).Item(mk_sTblColWUAProp))
                            End If
                        End If

                        ' Only cohorts with positive weight write to later rows.
                        If (dWeight > 0) Then
                            'Initialize values for the loop
                            Dim dZ3Prev As Double = 0
                            Dim dPMLocMin As Double = Double.MaxValue
                            ' dStartWeight stays fixed while dWeight shrinks, so every
                            ' loss step is charged on the starting weight. Example: weight 10
                            ' with loss values 0.2 and then 0.5 gives losses of 2 and then 3.
                            ' The total is 5, which is 10 times 0.5, and the surviving weight
                            ' goes 8 and then 5.
                            Dim dStartWeight As Double = dWeight

                            ' The days to emerge, or IncubationDuration when that is null, are
                            ' clipped to the rows left and reduced by one to give the last z
                            ' offset. Example: 5 days with 100 rows left gives z = 0 to 4, and
                            ' 5 days with 3 rows left gives z = 0 to 2. A value of 0 days
                            ' gives -1, so the loop does not run.
                            Dim nDays As Integer
                            'Determine number of incubation days for this cohort
                            If dt.Rows.Item(i).Item(mk_sTblColDaysToEmerge).Equals(DBNull.Value) Then
                                'Current row's days to emerge is null.  Force the nDays to the incubation duration
                                nDays = IncubationDuration
                            Else
                                'Current row's days to emerge is not null.  Fetch the value
                                nDays = Convert.ToInt32(dt.Rows.Item(i).Item(mk_sTblColDaysToEmerge))
                            End If
                            'Ensure nDays is within bounds (column exists, etc)
                            nDays = Math.Min(nDays, dt.Rows.Count - i) - 1

                            Dim nXPos As Integer
                            Dim nYPos As Integer
                            Dim dPL As Double
                            nXPos = m_aXCoords.Length - 1
                            Dim dPMLocMax As Double = Double.MinValue

                            ' Weight is added before that day's loss is taken, so each row
                            ' shows the cohort weight alive at the start of the day.
                            For z As Integer = 0 To nDays
                                'Accumulate weight
                                dt.Rows.Item(i + z).Item(mk_sTblColOutWeight) = Convert.ToDouble(dt.Rows.Item(i + z).Item(mk_sTblColOutWeight)) + dWeight

                                'Fetch the flow value for this row (nextday)
                                Dim dFlow As Double = -1.0
                                ' Flow is looked up once per row. Later cohorts whose windows
                                ' cover the row read the stored value.
                                If dt.Rows.Item(i + z).Item(mk_sTblColOutFlow).Equals(DBNull.Value) Then
                                    'The flow has not yet been assigned to this cohort.  Find it in the dtFLowsSimPeriodTable.
                                    'Advance to the correct date row
                                    Dim dateTemp As Date
                                    ' nRowNew only moves forward and is never reset between
                                    ' cohorts, so dtFlowsSimPeriod must be sorted by Date
                                    ' ascending. A date missing from it leaves the row's flow
                                    ' null.
                                    Do While nRowNew < dtFlowsSimPeriod.Rows.Count
                                        dateTemp = Convert.ToDateTime(dtFlowsSimPeriod.Rows.Item(nRowNew).Item(mk_sTblColOutDate))
                                        If dateTemp >= dateCohortEnd.AddDays(z) Then
                                            'We found the row that contains data for the current cohort day
                                            If dateTemp = dateCohortEnd.AddDays(z) Then
                                                'Found the exact row
                                                dFlow = Convert.ToDouble(dtFlowsSimPeriod.Rows.Item(nRowNew).Item("FlowAvg"))
                                                dt.Rows.Item(i + z).Item(mk_sTblColOutFlow) = dFlow
                                            End If
                                            Exit Do
                                        End If
                                        nRowNew = nRowNew + 1
                                    Loop
                                Else
                                    dFlow = Convert.ToDouble(dt.Rows.Item(i + z).Item(mk_sTblColOutFlow))
                                End If
                                ' Day 0 fixes the cohort's spawning flow. That flow is the
                                ' reference for every later day and the first running minimum,
                                ' and day 0 never produces a loss.
                                If z = 0 Then
                                    'Flow for a new cohort
                                    dPMLocMax = dFlow
                                    dPMLocMin = dFlow
                                    ' Convert.ToInt32 rounds to the nearest integer with ties
                                    ' to even, so a flow of 12.5 searches as 12 and a flow of
                                    ' 13.5 searches as 14.
                                    Dim xCoord As TableLookup.CXCoord = New TableLookup.CXCoord(Convert.ToInt32(dPMLocMax))
                                    ' Array.BinarySearch needs m_aXCoords sorted with the same
                                    ' default comparison. Array.Sort does this at the end of
                                    ' BuildTriangularMatrix.
                                    nXPos = Array.BinarySearch(m_aXCoords, xCoord)
                                ElseIf Not dt.Rows.Item(i + z).Item(mk_sTblColOutFlow).Equals(DBNull.Value) AndAlso dFlow < dPMLocMin Then
                                    'A new minimum flow
                                    If dt.Rows.Item(i + z).Item("YPosition").Equals(DBNull.Value) Then
                                        'Bin Search the YPosition
                                        Dim yzCoord As TableLookup.CYZCoord = New TableLookup.CYZCoord(Convert.ToInt32(dFlow))
                                        nYPos = Array.BinarySearch(m_aXCoords(nXPos).m_aYZCoords, yzCoord)
                                        ' The Y position is stored on the row and read back by
                                        ' later cohorts that reach this row.
                                        dt.Rows.Item(i + z).Item("YPosition") = nYPos
                                    Else
                                        nYPos = Convert.ToInt32(dt.Rows.Item(i + z).Item("YPosition"))
                                    End If

                                    ' The loss depends only on the spawning flow and the
                                    ' lowest flow so far. A day that does not set a new
                                    ' minimum adds nothing.
                                    dPL = CalcProportionLost(nXPos, nYPos, dPMLocMax, dFlow)
                                    ' Negative interpolated values are clamped to 0.
                                    dPL = Math.Max(dPL, 0)
                                    ' A cohort's loss only ratchets upward. A new low whose
                                    ' table value is below the earlier peak adds nothing, and
                                    ' each increase over the peak is charged once.
                                    If (dPL >= dZ3Prev) Then
                                        'Adjust the Proportion dead and weight for the current day
                                        Dim dP As Double = (dPL - dZ3Prev) * dStartWeight
                                        dt.Rows.Item(i + z).Item(mk_sTblColOutPropLost) = Convert.ToDouble(dt.Rows.Item(i + z).Item(mk_sTblColOutPropLost)) + dP
                                        dWeight = dWeight - dP
                                        dZ3Prev = dPL
                                    End If

                                    dPMLocMin = dFlow
                                End If
                            Next z
                        End If

                        '----------------------------------------------
                        'Determine the ColorID for this Proportion Lost
                        Dim nColorID As Integer
                        Dim dPropLost As Double
                        ' Row i is final here. Cohort j only writes rows j and later, and
                        ' cohort i's day 0 adds no loss, so every contribution to row i came
                        ' from earlier cohorts.
                        dPropLost = Convert.ToDouble(dt.Rows.Item(i).Item(mk_sTblColOutPropLost))
                        ' The daily colour uses the DayGoodOk and DayOkBad values: 1 up to the
                        ' first, 2 up to the second, 3 above both.
                        If dPropLost <= dThreshDayGoodOk Then
                            nColorID = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
                        ElseIf dPropLost <= dThreshDayOkBad Then
                            nColorID = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
                        Else
                            nColorID = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
                        End If
                        dt.Rows.Item(i).Item(mk_sTblColOutColorID) = nColorID

                        'Set the cummulative PM value and IDs
                        dCumPM = dCumPM + dPropLost
                        ' CumulativePM is a running sum within the water year, so the year's
                        ' last daily row equals its rollup row's value.
                        dt.Rows.Item(i).Item(mk_sTblColOutCumPM) = dCumPM
                    Next i
                    'Close off the last row

                    '--------------------Add a row to the output redd dewater table
                    If dCumPM <= dThreshAnnualGoodOk Then
                        nColorIDCumPM = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
                    ElseIf dCumPM <= dThreshAnnualOkBad Then
                        nColorIDCumPM = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
                    Else
                        nColorIDCumPM = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
                    End If
                    ' The last water year has no following change to trigger its rollup, so it
                    ' is closed here. Every reach that gets this far gets at least one rollup
                    ' row.
                    dtDewater.Rows.Add(nLocationID, _
                                       dateCohortStart, _
                                       True, _
                                       nCurrentWaterYear, _
                                       DBNull.Value, _
                                       1.0, _
                                       DBNull.Value, _
                                       dCumPM, _
                                       nColorIDCumPM)

                    'Remove the columns we do not want to output
                    dt.Columns.Remove(mk_sTblColCohortWeight)
                    ' These columns are not in dtDewater. Merge's default schema action would
                    ' add them to the output table rather than drop them.
                    dt.Columns.Remove(mk_sTblColWaterTemp)
                    dt.Columns.Remove(mk_sTblColDevProp)
                    dt.Columns.Remove(mk_sTblColWUAProp)
                    dt.Columns.Remove(mk_sTblColEmergeDate)
                    dt.Columns.Remove(mk_sTblColDaysToEmerge)
                    dt.Columns.Remove(mk_sTblColDevPropSum)
                    ' WeightNoLoss and YPosition were working columns for this reach only.
                    dt.Columns.Remove("WeightNoLoss")
                    dt.Columns.Remove("YPosition")

                    'Add this row to the output dewater table
                    dtDewater.Merge(dt)

                End If
            Next drReach

            '------ Save the output dewater table ----------------
            If dtDewater.Rows.Count > 0 Then
                ' Nothing is saved when every reach was skipped, and the saved-row count is
                ' not checked.
                nRowCount = CInt(m_DataMaster.ReddDewaterSave(RunID, PMID, SpeciesID, dtDewater))
            End If


            ' SUCCESS is returned even when every reach was skipped.
            Return eRUN_OUTCOME.SUCCESS
        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodBase.GetCurrentMethod.DeclaringType.FullName, MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
        'Reached only when an exception occurred
        Return eRUN_OUTCOME.FAILURE
    End Function

#End Region 'Outflow Model

#Region "Routines"

    ''' <summary>
    ''' Run's dtDewater.Rows.Add calls pass values by position. Changing this column order
    ''' changes which value lands in which column.
    ''' </summary>
    Private Sub SetupOutputTable(ByRef dtOutput As DataTable)
        'Add the output columns to the data table and set to proper datatypes
        dtOutput.Columns.Add(mk_sTblColOutLocID, GetType(Integer))                  'Int datatype
        dtOutput.Columns.Add(mk_sTblColOutDate, GetType(DateTime)) 'Date datatype
        dtOutput.Columns.Add(mk_sTblColOutLifeHist, GetType(Boolean))               'Boolean datatype
        dtOutput.Columns.Add(mk_sTblColOutWaterYear, GetType(Integer))              'Int datatype
        dtOutput.Columns.Add(mk_sTblColOutFlow, GetType(Double))                    'Double datatype
        dtOutput.Columns.Add(mk_sTblColOutWeight, GetType(Double))                  'Double datatype
        dtOutput.Columns.Add(mk_sTblColOutPropLost, GetType(Double))                'Double datatype
        dtOutput.Columns.Add(mk_sTblColOutCumPM, GetType(Double))                   'Double datatype
        dtOutput.Columns.Add(mk_sTblColOutColorID, GetType(Integer))                'Int datatype
    End Sub

    ''' <summary>
    ''' Interpolates the loss for one spawning flow and current flow in the grid cell whose
    ''' lower corner is at (nXPosition, nYPosition). nXPosition + 1 and nYPosition + 1 must both
    ''' be valid indexes in m_aXCoords and in the YZ arrays used.
    ''' </summary>
    Private Function CalcProportionLost(ByVal nXPosition As Integer, _
                                        ByVal nYPosition As Integer, _
                                        ByVal dSpawningFlow As Double, _
                                        ByVal dCurrentFlow As Double) As Double

        ' A current flow at or above the spawning flow means no drop, so there is no loss.
        If (dCurrentFlow >= dSpawningFlow) Then
            Return 0
        End If

        Dim dRtn As Double

        'Get the XY coordinates
        Dim dX1 As Double = m_aXCoords(nXPosition).m_nXLow
        Dim dX2 As Double = m_aXCoords(nXPosition + 1).m_nXLow
        Dim dY1 As Double = m_aXCoords(nXPosition + 1).m_aYZCoords(nYPosition).m_nYLow
        Dim dY2 As Double = m_aXCoords(nXPosition + 1).m_aYZCoords(nYPosition + 1).m_nYLow
        ' Corner Z1 is at (X1, Y1), Z2 at (X2, Y1), Z3 at (X2, Y2) and Z4 at (X1, Y2). Both Y
        ' bounds come from the column at nXPosition + 1.
        Dim dZ1 As Double = m_aXCoords(nXPosition).m_aYZCoords(nYPosition).m_dZ                       'Prop Lost at 0 Place
        Dim dZ2 As Double = m_aXCoords(nXPosition + 1).m_aYZCoords(nYPosition).m_dZ                'Prop Lost at 1 Place
        Dim dZ3 As Double = m_aXCoords(nXPosition + 1).m_aYZCoords(nYPosition + 1).m_dZ         'Prop Lost at 2 Place
        Dim dZ4 As Double = m_aXCoords(nXPosition).m_aYZCoords(nYPosition + 1).m_dZ            'Prop Lost at 3 Place

        'Check for 2 best case scenarios - 2 points will be equal
        If EMath.IsEqual(dX1, dX2, 0.000001F) Then
            ' A cell of zero width in X or in Y has no defined bilinear weights, so one linear
            ' interpolation is used instead. The tolerance is a Single literal.
            If dX1 <= dSpawningFlow Then
                dRtn = EMath.LinearInterpolation(dY1, dZ2, dY2, dZ3, dCurrentFlow)
            Else
                dRtn = EMath.LinearInterpolation(dY1, dZ2, dY2, dZ4, dCurrentFlow)
            End If
            Return dRtn
        ElseIf EMath.IsEqual(dY1, dY2, 0.000001F) Then
            If dY1 <= dCurrentFlow Then
                dRtn = EMath.LinearInterpolation(dX1, dZ4, dX2, dZ3, dSpawningFlow)
            Else
                dRtn = EMath.LinearInterpolation(dX1, dZ1, dX2, dZ2, dSpawningFlow)
            End If
            Return dRtn
        End If

        'Check for the point lying on an edge of the cell
        If EMath.IsEqual(dX1, dSpawningFlow, 0.000001F) Then
            ' On a cell edge the bilinear result equals a linear interpolation between that
            ' edge's two corners: Z1 to Z4 on the left, Z2 to Z3 on the right, Z1 to Z2 at the
            ' bottom and Z4 to Z3 at the top.
            dRtn = EMath.LinearInterpolation(dY1, dZ1, dY2, dZ4, dCurrentFlow)
            Return dRtn
        End If
        If EMath.IsEqual(dX2, dSpawningFlow, 0.000001F) Then
            dRtn = EMath.LinearInterpolation(dY1, dZ2, dY2, dZ3, dCurrentFlow)
            Return dRtn
        End If
        If EMath.IsEqual(dY1, dCurrentFlow, 0.000001F) Then
            dRtn = EMath.LinearInterpolation(dX1, dZ1, dX2, dZ2, dSpawningFlow)
            Return dRtn
        End If
        If EMath.IsEqual(dY2, dCurrentFlow, 0.000001F) Then
            dRtn = EMath.LinearInterpolation(dX1, dZ4, dX2, dZ3, dSpawningFlow)
            Return dRtn
        End If

        'Worst case - do a bilinear interpolation
        dRtn = EMath.BilinearInterpolation(dX1, dX2, dY1, dY2, dZ1, dZ2, dZ3, dZ4, dSpawningFlow, dCurrentFlow)

        Return dRtn
    End Function


    ''' <summary>
    ''' Uses the same corner scheme and zero-width handling as CalcProportionLost. The four Z
    ''' values come from DataView queries through PropLostZ1 to PropLostZ4 instead of the
    ''' prebuilt grid, and there are no edge checks.
    ''' </summary>
    Private Function CalcProportionLostV2(ByVal nReachLocationID As Integer, _
                                          ByVal dX1 As Double, _
                                          ByVal dY1 As Double, _
                                          ByVal dX2 As Double, _
                                          ByVal dY2 As Double, _
                                          ByVal nXPosition As Integer, _
                                          ByVal nYPosition As Integer, _
                                          ByVal dSpawningFlow As Double, _
                                          ByVal dCurrentFlow As Double) _
                                          As Double
        If (dCurrentFlow >= dSpawningFlow) Then
            Return 0
        End If

        Dim bTemp As Boolean
        Dim dRtn As Double

        'Get the XY coordinates and 4 z values
        Dim dZ1 As Double
        bTemp = PropLostZ1(nReachLocationID, dX1, dY1, dX2, dY2, nXPosition, nYPosition, dZ1)
        Dim dZ2 As Double
        bTemp = PropLostZ2(nReachLocationID, dX1, dY1, dX2, dY2, nXPosition, nYPosition, dZ2)
        Dim dZ3 As Double
        bTemp = PropLostZ3(nReachLocationID, dX1, dY1, dX2, dY2, nXPosition, nYPosition, dZ3)
        Dim dZ4 As Double
        bTemp = PropLostZ4(nReachLocationID, dX1, dY1, dX2, dY2, nXPosition, nYPosition, dZ4)

        'Check for 2 best case scenarios - 2 points will be equal
        If EMath.IsEqual(dX1, dX2, 0.000001F) Then
            If dX1 <= dSpawningFlow Then
                dRtn = EMath.LinearInterpolation(dY1, dZ2, dY2, dZ3, dCurrentFlow)
            Else
                dRtn = EMath.LinearInterpolation(dY1, dZ2, dY2, dZ4, dCurrentFlow)
            End If
            Return dRtn
        ElseIf EMath.IsEqual(dY1, dY2, 0.000001F) Then
            If dY1 <= dCurrentFlow Then
                dRtn = EMath.LinearInterpolation(dX1, dZ4, dX2, dZ3, dSpawningFlow)
            Else
                dRtn = EMath.LinearInterpolation(dY1, dZ1, dX2, dZ2, dSpawningFlow)
            End If
            Return dRtn
        End If

        'Worst case - do a bilinear interpolation
        dRtn = EMath.BilinearInterpolation(dX1, dX2, dY1, dY2, dZ1, dZ2, dZ3, dZ4, dSpawningFlow, dCurrentFlow)
        Return dRtn
    End Function

    ''' <summary>
    ''' Find the lower/upper x coordinates for bilinear interpolation
    ''' </summary>
    ''' <param name="nReachLocationID"></param>
    ''' <param name="dSpawningFlow"></param>
    ''' <param name="dX1">lower coordinate found</param>
    ''' <param name="dX2">upper coordinate found</param>
    ''' <param name="nXPosition">
    ''' 0  when dX1 and dX2 are not equal
    ''' -1 when dX1 and dX2 are both the lowest in the table (i.e. SpawningQ &lt; all rows)
    ''' 1  when dX1 and dX2 are both the highest in the table (i.e. SpawningQ &gt; all rows)
    ''' </param>
    ''' <returns>True/false successful completion</returns>
    ''' <remarks>2 Rules
    ''' 1) Return the nearest neighbor when the flow falls outside the ranges of the data table
    ''' 2) Give the lower coordinate on a tie (i.e. look for lower coordinate first)
    ''' </remarks>
    Private Function PropLostXCoords(ByVal nReachLocationID As Integer, _
                                      ByVal dSpawningFlow As Double, _
                                      ByRef dX1 As Double, _
                                      ByRef dX2 As Double, _
                                      ByRef nXPosition As Integer) As Boolean
        Dim dv As DataView
        ' The flow is rounded, with ties to even, before it is compared with the integer
        ' SpawningQ column. A flow that equals a table value gives dX1 = dX2 with nXPosition
        ' 0.
        Dim nSpawningFlow As Integer = Convert.ToInt32(dSpawningFlow)
        'Initialize return value
        nXPosition = 0

        'Rule 1: Find the lower x value first.  First sort desc, then take the first occurrence.
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " <= " & nSpawningFlow.ToString, _
                          mk_sTblColDataSpawningFlow & " DESC", _
                          DataViewRowState.CurrentRows)
        If (dv.Count < 1) Then
            dX1 = 0
            nXPosition = -1
        Else
            dX1 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataSpawningFlow))
        End If

        'Find the upper x value next.  Sort asc and take the first occurrence
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " >= " & nSpawningFlow.ToString, _
                          mk_sTblColDataSpawningFlow & " ASC", _
                          DataViewRowState.CurrentRows)
        ' This check runs last, so when both views are empty nXPosition ends at 1, not -1.
        If (dv.Count < 1) Then
            dX2 = dSpawningFlow
            nXPosition = 1
        Else
            dX2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataSpawningFlow))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Find the lower/upper y coordinates for bilinear interpolation
    ''' </summary>
    ''' <param name="nReachLocationID"></param>
    ''' <param name="dCurrentFlow"></param>
    ''' <param name="dY1">lower ycoordinate found</param>
    ''' <param name="dY2">upper ycoordinate found</param>
    ''' <param name="nYPosition">
    ''' 0  when dY1 and dY2 are not equal
    ''' -1 when dY1 and dY2 are both the lowest in the table (i.e. CurrentQ &lt; all rows)
    ''' 1  when dY1 and dY2 are both the highest in the table (i.e. CurrentQ &gt; all rows)
    ''' </param>
    ''' <returns>True/false successful completion</returns>
    ''' <remarks>2 Rules
    ''' 1) Return the nearest neighbor when the flow falls outside the ranges of the data table
    ''' 2) Give the lower coordinate on a tie (i.e. look for lower coordinate first)
    ''' </remarks>
    Private Function PropLostYCoords(ByVal nReachLocationID As Integer, _
                                      ByVal dCurrentFlow As Double, _
                                      ByRef dY1 As Double, _
                                      ByRef dY2 As Double, _
                                      ByRef nYPosition As Integer) As Boolean
        Dim dv As DataView
        Dim nCurrentFlow As Integer = Convert.ToInt32(dCurrentFlow)
        'Initialize return value
        nYPosition = 0

        'Find the lower y value first.  First sort desc, then take the first occurrence.
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataMinFlow & " <= " & nCurrentFlow.ToString, _
                          mk_sTblColDataMinFlow & " DESC", _
                          DataViewRowState.CurrentRows)
        If (dv.Count < 1) Then
            dY1 = 0
            nYPosition = -1
        Else
            dY1 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataMinFlow))
        End If

        'Find the upper y value next.  Sort asc and take the first occurrence
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataMinFlow & " >= " & nCurrentFlow.ToString, _
                          mk_sTblColDataMinFlow & " ASC", _
                          DataViewRowState.CurrentRows)
        ' This check runs last, so when both views are empty nYPosition ends at 1, not -1.
        If (dv.Count < 1) Then
            dY2 = dCurrentFlow
            nYPosition = 1
        Else
            dY2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataMinFlow))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Z1 is the lower-left corner (X1, Y1). An X below the table gives 0 unless Y is also
    ''' below the table, and a missing exact row also gives 0. Always returns True.
    ''' </summary>
    Private Function PropLostZ1(ByVal nReachLocationID As Integer, _
                                 ByVal dX1 As Double, _
                                 ByVal dY1 As Double, _
                                 ByVal dX2 As Double, _
                                 ByVal dY2 As Double, _
                                 ByVal nXPosition As Integer, _
                                 ByVal nYPosition As Integer, _
                                 ByRef dZ1 As Double) As Boolean
        'Return Z value = 0 if dX1 is < all rows in redd table and dY1 is not
        If nXPosition = -1 AndAlso nYPosition > -1 Then
            dZ1 = 0
            Return True
        End If
        Dim dv As DataView
        Dim sTmp As String
        sTmp = "ReachLocationID = " & nReachLocationID.ToString
        If nXPosition > -1 Then
            sTmp = sTmp & " AND " & mk_sTblColDataSpawningFlow & " = " & dX1.ToString
        Else
            sTmp = sTmp & " AND " & mk_sTblColDataSpawningFlow & " = " & dX2.ToString
        End If
        If nYPosition > -1 Then
            sTmp = sTmp & " AND " & mk_sTblColDataMinFlow & " = " & dY1.ToString
        Else
            sTmp = sTmp & " AND " & mk_sTblColDataMinFlow & " = " & dY2.ToString
        End If
        dv = New DataView(m_dtDewaterValues, _
                          sTmp, _
                          "", _
                          DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            dZ1 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
        Else
            dZ1 = 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' Z2 is the lower-right corner (X2, Y1), and only nXPosition = 1 switches it to dX1.
    ''' Unlike the other three, this function returns False and leaves dZ2 unchanged when no row
    ''' matches.
    ''' </summary>
    Private Function PropLostZ2(ByVal nReachLocationID As Integer, _
                                  ByVal dX1 As Double, _
                                  ByVal dY1 As Double, _
                                  ByVal dX2 As Double, _
                                  ByVal dY2 As Double, _
                                  ByVal nXPosition As Integer, _
                                  ByVal nYPosition As Integer, _
                                  ByRef dZ2 As Double) As Boolean
        Dim dv As DataView
        Dim sTmp As String
        sTmp = "ReachLocationID = " & nReachLocationID.ToString
        If nXPosition > 0 Then
            sTmp = sTmp & " AND " & mk_sTblColDataSpawningFlow & " = " & dX1.ToString
        Else
            sTmp = sTmp & " AND " & mk_sTblColDataSpawningFlow & " = " & dX2.ToString
        End If
        If nYPosition > -1 Then
            sTmp = sTmp & " AND " & mk_sTblColDataMinFlow & " = " & dY1.ToString
        Else
            sTmp = sTmp & " AND " & mk_sTblColDataMinFlow & " = " & dY2.ToString
        End If
        dv = New DataView(m_dtDewaterValues, _
                          sTmp, _
                          "", _
                          DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            dZ2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Z3 is the upper-right corner (X2, Y2). A Y above the table with X not above it gives 0,
    ''' and so does a missing row.
    ''' </summary>
    Private Function PropLostZ3(ByVal nReachLocationID As Integer, _
                                 ByVal dX1 As Double, _
                                 ByVal dY1 As Double, _
                                 ByVal dX2 As Double, _
                                 ByVal dY2 As Double, _
                                 ByVal nXPosition As Integer, _
                                 ByVal nYPosition As Integer, _
                                 ByRef dZ3 As Double) As Boolean
        'Return Z value = 0 if dY is > than all rows in redd table and dX is not
        If nYPosition = 1 AndAlso nXPosition < 1 Then
            dZ3 = 0
            Return True
        End If
        Dim dv As DataView
        Dim sTmp As String
        sTmp = "ReachLocationID = " & nReachLocationID.ToString
        If nXPosition > 0 Then
            sTmp = sTmp & " AND " & mk_sTblColDataSpawningFlow & " = " & dX1.ToString
        Else
            sTmp = sTmp & " AND " & mk_sTblColDataSpawningFlow & " = " & dX2.ToString
        End If
        If nYPosition > 0 Then
            sTmp = sTmp & " AND " & mk_sTblColDataMinFlow & " = " & dY1.ToString
        Else
            sTmp = sTmp & " AND " & mk_sTblColDataMinFlow & " = " & dY2.ToString
        End If
        dv = New DataView(m_dtDewaterValues, _
                          sTmp, _
                          "", _
                          DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            dZ3 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
        Else
            dZ3 = 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' Z4 is the upper-left corner (X1, Y2). It is 0 when X is below the table, when Y is above
    ''' the table with X not below it, or when no row matches.
    ''' </summary>
    Private Function PropLostZ4(ByVal nReachLocationID As Integer, _
                                 ByVal dX1 As Double, _
                                 ByVal dY1 As Double, _
                                 ByVal dX2 As Double, _
                                 ByVal dY2 As Double, _
                                 ByVal nXPosition As Integer, _
                                 ByVal nYPosition As Integer, _
                                 ByRef dZ4 As Double) As Boolean
        'Return Z value = 0 if dX1,dY1 is < all rows or if spawnflow is > than all rows and dY1 is less than the min pts for this flow
        If (nXPosition = -1) OrElse (nXPosition > -1 AndAlso nYPosition = 1) Then
            dZ4 = 0
            Return True
        End If
        Dim dv As DataView
        Dim sTmp As String
        sTmp = "ReachLocationID = " & nReachLocationID.ToString
        If nXPosition > -1 Then
            sTmp = sTmp & " AND " & mk_sTblColDataSpawningFlow & " = " & dX1.ToString
        Else
            sTmp = sTmp & " AND " & mk_sTblColDataSpawningFlow & " = " & dX2.ToString
        End If
        If nYPosition > 0 Then
            sTmp = sTmp & " AND " & mk_sTblColDataMinFlow & " = " & dY1.ToString
        Else
            sTmp = sTmp & " AND " & mk_sTblColDataMinFlow & " = " & dY2.ToString
        End If
        dv = New DataView(m_dtDewaterValues, _
                          sTmp, _
                          "", _
                          DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            dZ4 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
        Else
            dZ4 = 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each corner comes from its own nearest-neighbour search in m_dtDewaterValues, so the
    ''' corners can come from different spawning flows. The zero-width tests then follow
    ''' CalcProportionLost.
    ''' </summary>
    Private Function CalcProportionLostV1(ByVal nReachLocationID As Integer, _
                                          ByVal dSpawningFlow As Double, _
                                          ByVal dCurrentFlow As Double) _
                                          As Double
        If (dCurrentFlow >= dSpawningFlow) Then
            Return 0
        End If

        Dim bTemp As Boolean
        Dim dRtn As Double
        Dim dX1 As Double
        Dim dY1 As Double
        Dim dZ1 As Double
        bTemp = PropLostZ1V1(nReachLocationID, dSpawningFlow, dCurrentFlow, dX1, dY1, dZ1)

        Dim dX2 As Double
        Dim dY2 As Double
        Dim dZ2 As Double
        bTemp = PropLostZ2V1(nReachLocationID, dSpawningFlow, dCurrentFlow, dX2, dY2, dZ2)

        Dim dX3 As Double
        Dim dY1B As Double
        Dim dZ3 As Double
        bTemp = PropLostZ3V1(nReachLocationID, dSpawningFlow, dCurrentFlow, dX3, dY1B, dZ3)

        Dim dX1B As Double
        Dim dY2B As Double
        Dim dZ4 As Double
        bTemp = PropLostZ4V1(nReachLocationID, dSpawningFlow, dCurrentFlow, dX1B, dY2B, dZ4)

        'Check for 2 best case scenarios - 2 points will be equal
        If EMath.IsEqual(dX1, dX3, 0.000001F) Then
            If dX1 <= dSpawningFlow Then
                dRtn = EMath.LinearInterpolation(dY1, dZ2, dY1B, dZ3, dCurrentFlow)
            Else
                dRtn = EMath.LinearInterpolation(dY1, dZ2, dY1B, dZ4, dCurrentFlow)
            End If
            Return dRtn
        ElseIf EMath.IsEqual(dY1, dY1B, 0.000001F) Then
            If dY1 <= dCurrentFlow Then
                dRtn = EMath.LinearInterpolation(dX1, dZ4, dX3, dZ3, dSpawningFlow)
            Else
                dRtn = EMath.LinearInterpolation(dY1, dZ1, dX3, dZ2, dSpawningFlow)
            End If
            Return dRtn
        End If

        'Worst case - do a bilinear interpolation

        dRtn = EMath.BilinearInterpolation(dX1, dX3, dY1, dY1B, dZ1, dZ2, dZ3, dZ4, dSpawningFlow, dCurrentFlow)

        Return dRtn
    End Function


    ''' <summary>
    ''' Takes the largest SpawningQ at or below the spawning flow, falling back to the smallest
    ''' one above. For that SpawningQ it then takes the largest MinIncubationQ at or below the
    ''' current flow, falling back to the smallest one above. Returns False only when a fallback
    ''' also finds nothing.
    ''' </summary>
    Private Function PropLostZ1V1(ByVal nReachLocationID As Integer, _
                                ByVal dSpawningFlow As Double, _
                                ByVal dCurrentFlow As Double, _
                                ByRef dX1 As Double, _
                                ByRef dY1 As Double, _
                                ByRef dZ1 As Double) As Boolean

        Dim bFound As Boolean = False
        Dim bYNotFound As Boolean
        Dim dv As DataView

        'Z1 is the bottom left corner of min incubation q
        'Find the x coordinate
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " <= " & dSpawningFlow.ToString, _
                          mk_sTblColDataSpawningFlow & " DESC", _
                          DataViewRowState.CurrentRows)
        If (dv.Count < 1) Then
            'Cannot find next min Q.  Find the next max Q
            dv = New DataView(m_dtDewaterValues, _
                              mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                                mk_sTblColDataSpawningFlow & " >= " & dSpawningFlow.ToString, _
                              mk_sTblColDataSpawningFlow & " ASC", _
                              DataViewRowState.CurrentRows)
            If dv.Count < 1 Then
                Return False
            Else
                bFound = True
            End If
        End If
        'Put the Spawning Flow in the output variable
        dX1 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataSpawningFlow))

        'Find the y coordinate
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " = " & dX1.ToString & " AND " & _
                            mk_sTblColDataMinFlow & " <= " & dCurrentFlow.ToString, _
                          mk_sTblColDataMinFlow & " DESC", _
                          DataViewRowState.CurrentRows)
        If dv.Count < 1 Then
            'Cannot find next min Q.  Find the next max Q
            dv = New DataView(m_dtDewaterValues, _
                              mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                                mk_sTblColDataSpawningFlow & " = " & dX1.ToString & " AND " & _
                                mk_sTblColDataMinFlow & " >= " & dCurrentFlow.ToString, _
                              mk_sTblColDataMinFlow & " ASC", _
                              DataViewRowState.CurrentRows)
            If dv.Count < 1 Then
                Return False
            End If
            dY1 = 0
            bYNotFound = True
        Else
            dY1 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataMinFlow))
            bYNotFound = False
        End If

        'Put the Proportion Lost in the output variable
        dZ1 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
        'Determine if the spawnQ < min Q for the reach
        If bFound Then
            ' After the X fallback dX1 is reported as 0, and Z1 is 0 unless the Y fallback was
            ' also used. After the Y fallback dY1 is 0, but dZ1 keeps the found row's loss.
            dX1 = 0
            If Not bYNotFound Then
                dZ1 = 0
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Finds the Z2 coordinate, Z1's neighbor to the upper right
    ''' </summary>
    ''' <param name="nReachLocationID">Reach ID</param>
    ''' <param name="dSpawningFlow">The selected spawning flow for this cohort</param>
    ''' <param name="dCurrentFlow">The current flow (NonTrib Q)</param>
    ''' <param name="dX2">Returns the upper bound on the spawn flow (Max Spawn) in keeping with Bilinear interpolation</param>
    ''' <param name="dY1">Returns the lower bound on the current flow (Min Incubation) in keeping with Bilinear interpolation</param>
    ''' <param name="dZ2">Returns the proportion lost for the max spawn flow and min incubation flow pair</param>
    ''' <returns>Function succesful completion</returns>
    ''' <remarks></remarks>
    Private Function PropLostZ2V1(ByVal nReachLocationID As Integer, _
                                 ByVal dSpawningFlow As Double, _
                                 ByVal dCurrentFlow As Double, _
                                 ByRef dX2 As Double, _
                                 ByRef dY1 As Double, _
                                 ByRef dZ2 As Double) As Boolean

        'Find the x coordinate
        Dim bFound As Boolean
        Dim dv As DataView
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " >= " & dSpawningFlow.ToString, _
                          mk_sTblColDataSpawningFlow & " ASC", _
                          DataViewRowState.CurrentRows)
        bFound = False
        ' When no SpawningQ is at or above the flow, the largest one below is used, and dX2 is
        ' later replaced by the flow itself.
        If dv.Count < 1 Then
            'The x coordinate is greater than any coords in the table, want the next lesser Q.  Find the previous Q
            dv = New DataView(m_dtDewaterValues, _
                              mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                                mk_sTblColDataSpawningFlow & " <= " & dSpawningFlow.ToString, _
                              mk_sTblColDataSpawningFlow & " DESC", _
                              DataViewRowState.CurrentRows)
            bFound = True
        End If
        'Fill value
        dX2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataSpawningFlow))

        'Find the y coordinate
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " = " & dX2.ToString & " AND " & _
                            mk_sTblColDataMinFlow & " <= " & dCurrentFlow.ToString, _
                          mk_sTblColDataMinFlow & " DESC", _
                          DataViewRowState.CurrentRows)
        If dv.Count < 1 Then
            'The y coordinate is less than the y coordinates in the table.  Want the next min Q.  Find the next min Q
            dv = New DataView(m_dtDewaterValues, _
                              mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                                mk_sTblColDataSpawningFlow & " = " & dX2.ToString & " AND " & _
                                mk_sTblColDataMinFlow & " >= " & dCurrentFlow.ToString, _
                              mk_sTblColDataMinFlow & " ASC", _
                              DataViewRowState.CurrentRows)
            If dv.Count < 1 Then
                Return False
            End If
            ' The smallest MinIncubationQ above the flow supplies Z2, but dY1 is reported as
            ' 0.
            dY1 = 0
        Else
            dY1 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataMinFlow))
        End If

        'Put the Proportion Lost in the output variable
        dZ2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
        If bFound Then
            dX2 = dSpawningFlow
        End If
        Return True
    End Function

    ''' <summary>
    ''' Z3 uses the smallest MinIncubationQ at or above the current flow on the upper X side. If
    ''' there is none, the largest one below is used, and Z3 is 0 unless the spawning flow is
    ''' above every SpawningQ.
    ''' </summary>
    Private Function PropLostZ3V1(ByVal nReachLocationID As Integer, _
                                ByVal dSpawningFlow As Double, _
                                ByVal dCurrentFlow As Double, _
                                ByRef dX2 As Double, _
                                ByRef dY2 As Double, _
                                ByRef dZ3 As Double) As Boolean

        'Find the x coordinate
        Dim dv As DataView

        Dim bFound As Boolean
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " >= " & dSpawningFlow.ToString, _
                          mk_sTblColDataSpawningFlow & " ASC", _
                          DataViewRowState.CurrentRows)
        bFound = False
        If dv.Count < 1 Then
            'Spawn Q > all spawn Q coords in table. Want next lesser Q.  Find prev Q
            dv = New DataView(m_dtDewaterValues, _
                              mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                                mk_sTblColDataSpawningFlow & " <= " & dSpawningFlow.ToString, _
                              mk_sTblColDataSpawningFlow & " DESC", _
                              DataViewRowState.CurrentRows)
            bFound = True
        End If
        dX2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataSpawningFlow))

        'Find the y coordinate.
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " = " & dX2.ToString & " AND " & _
                            mk_sTblColDataMinFlow & " >= " & dCurrentFlow.ToString, _
                          mk_sTblColDataMinFlow & " ASC", _
                          DataViewRowState.CurrentRows)

        If dv.Count > 0 Then
            'Found points to left either above or below
            'Put the Proportion Lost in the output variable
            If bFound Then
                dX2 = dSpawningFlow
            End If
            dY2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataMinFlow))
            dZ3 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
            Return True
        End If

        'We did not find next min Q for y coordinate.  Search for previous min Q for y coordinate.
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " = " & dX2.ToString & " AND " & _
                            mk_sTblColDataMinFlow & " <= " & dCurrentFlow.ToString, _
                          mk_sTblColDataMinFlow & " DESC", _
                          DataViewRowState.CurrentRows)

        If dv.Count > 0 Then
            'We found lower Y coordinate
            dY2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataMinFlow))
            If bFound Then
                'Spawning flow > max rows
                dX2 = dSpawningFlow
                dZ3 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
            Else
                'Spawning flow within the table rows.  Set prop lost = 0
                dZ3 = 0
            End If
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Z4 pairs the lower X with the smallest MinIncubationQ at or above the current flow. If
    ''' there is none, dY2 takes the largest one below and Z4 is 0. After the X fallback dX1 is
    ''' reported as 0.
    ''' </summary>
    Private Function PropLostZ4V1(ByVal nReachLocationID As Integer, _
                                ByVal dSpawningFlow As Double, _
                                ByVal dCurrentFlow As Double, _
                                ByRef dX1 As Double, _
                                ByRef dY2 As Double, _
                                ByRef dZ4 As Double) As Boolean

        'Find the x coordinate
        Dim dv As DataView
        Dim bFound As Boolean
        bFound = False

        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " <= " & dSpawningFlow.ToString, _
                          mk_sTblColDataSpawningFlow & " DESC", _
                          DataViewRowState.CurrentRows)
        If dv.Count < 1 Then
            'Spawn Flow < all rows. Want next max Q.  Find next max Q
            dv = New DataView(m_dtDewaterValues, _
                              mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                                mk_sTblColDataSpawningFlow & " >= " & dSpawningFlow.ToString, _
                              mk_sTblColDataSpawningFlow & " ASC", _
                              DataViewRowState.CurrentRows)
            bFound = True
        End If
        'Fill value
        dX1 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataSpawningFlow))

        'Find the y coordinate
        dv = New DataView(m_dtDewaterValues, _
                          mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                            mk_sTblColDataSpawningFlow & " = " & dX1.ToString & " AND " & _
                            mk_sTblColDataMinFlow & " >= " & dCurrentFlow.ToString, _
                          mk_sTblColDataMinFlow & " ASC", _
                          DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            'Found points to left either above or below
            'Put the Proportion Lost in the output variable
            dY2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataMinFlow))
            dZ4 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataPropLost))
        Else
            'Min Q not found to the right.  Get Prop Lost for min Q to left
            dv = New DataView(m_dtDewaterValues, _
                              mk_sTblColDataReachID & " = " & nReachLocationID.ToString & " AND " & _
                                mk_sTblColDataSpawningFlow & " = " & dX1.ToString & " AND " & _
                                mk_sTblColDataMinFlow & " <= " & dCurrentFlow.ToString, _
                              mk_sTblColDataMinFlow & " DESC", _
                              DataViewRowState.CurrentRows)
            dY2 = Convert.ToDouble(dv.Item(0).Item(mk_sTblColDataMinFlow))
            dZ4 = 0
        End If

        If bFound Then
            dX1 = 0
        End If


        Return True
    End Function

    ''' <summary>
    ''' Builds the current reach's grid in m_aXCoords from its rows sorted by SpawningQ
    ''' descending, then MinIncubationQ ascending. Each CXCoord is one SpawningQ band holding
    ''' MinIncubationQ bands, and each lower SpawningQ gets one YZ slot fewer than the one
    ''' above. The reach must have as many distinct SpawningQ values as m_dtDistinctSpawnFlow
    ''' has rows. The groups then fill indexes 1 to n, and index 0 is left for the band below
    ''' the lowest SpawningQ.
    ''' </summary>
    Private Function BuildTriangularMatrix(ByVal nReachLocationID As Integer) As Boolean
        Try
            Dim dv As DataView
            dv = New DataView(m_dtDewaterValues, _
                  mk_sTblColDataReachID & " = " & nReachLocationID.ToString, _
                  mk_sTblColDataSpawningFlow & " DESC, " & mk_sTblColDataMinFlow & " ASC", _
                  DataViewRowState.CurrentRows)

            'Initialize the dimensions of the result arrays
            Dim nXDim As Integer = m_dtDistinctSpawnFlow.Rows.Count + 1    '+1 for the extra coordinates for upside down L representation
            'Set the # of yzcoords for the first xcoord row.  Bump extra spaces for moving the bottom right most coord
            'to the penultimate place (and making its loc a dummy "error" tag, bump extra spaces for the (0,?) coord
            '(will remain in last place), and bump extra spaces for (?,0) row if 0 is not in m_dtDistinctCurrentFlow
            Dim nYDim As Integer = m_dtDistinctCurrentFlow.Rows.Count + 3

            'Initialize the vars for counting (2-D)
            Dim nXCount As Integer
            Dim nYCount As Integer
            'Create the array objects and initialize last element (it will remain the last)
            ReDim m_aXCoords(nXDim)
            Dim nSpawnFlow As Integer = Convert.ToInt32(dv.Item(0).Item(mk_sTblColDataSpawningFlow))
            Dim nSpawnFlowPrev As Integer = nSpawnFlow
            ' The top band runs from the highest SpawningQ to Integer.MaxValue, so any larger
            ' spawning flow still finds a band. Its YZ entries are filled from its neighbour
            ' at the end.
            m_aXCoords(nXDim) = New TableLookup.CXCoord(nSpawnFlow, Integer.MaxValue, nYDim)
            nXDim = nXDim - 1
            Dim nXBottomRightPrev As Integer = Integer.MaxValue
            Dim nYLarge As Integer = Integer.MaxValue
            'For loop for all potential remaining rows (but will break off early)
            nXCount = 0
            ' One pass per SpawningQ group. nXCount + nYCount is the index of the next unread
            ' row in dv.
            Do While nXCount + nYCount < dv.Count
                'Create the current row
                m_aXCoords(nXDim) = New TableLookup.CXCoord(nSpawnFlowPrev, nSpawnFlow, nYDim)
                nYDim = nYDim - 1           'Up the count for the next temp array for the next coord
                'Set the previous = current
                nSpawnFlow = nSpawnFlowPrev
                'Initialize bottom right element in the row for the center coordinate
                Dim nYBottomRight As Integer = Convert.ToInt32(dv.Item(nXCount + nYCount).Item(mk_sTblColDataMinFlow))
                Dim nYBottomRightPrev As Integer = nYBottomRight
                Dim dZBottomRightPrev As Double = Convert.ToDouble(dv.Item(nXCount + nYCount).Item(mk_sTblColDataPropLost))
                'Create the next one - for the lower right element
                m_aXCoords(nXDim).m_aYZCoords(nYCount + 1) = New TableLookup.CYZCoord(nYBottomRight, nYBottomRightPrev, dZBottomRightPrev)
                nYCount = nYCount + 1
                'For loop for remaining yzcoords for this xcoord (will break off early)
                Do While nXCount + nYCount < dv.Count
                    'Move the previous element data to the current for the next entry
                    nSpawnFlowPrev = Convert.ToInt32(dv.Item(nXCount + nYCount).Item(mk_sTblColDataSpawningFlow))
                    ' A change in SpawningQ ends the group. nSpawnFlowPrev already holds the
                    ' next group's SpawningQ, which becomes the next band's lower bound.
                    If nSpawnFlowPrev <> nSpawnFlow Then
                        Exit Do
                    End If
                    nYBottomRightPrev = Convert.ToInt32(dv.Item(nXCount + nYCount).Item(mk_sTblColDataMinFlow))
                    'set the yzcoord
                    m_aXCoords(nXDim).m_aYZCoords(nYCount) = New TableLookup.CYZCoord(nYBottomRight, nYBottomRightPrev, dZBottomRightPrev)
                    'Move the current array data into previous
                    dZBottomRightPrev = Convert.ToDouble(dv.Item(nXCount + nYCount).Item(mk_sTblColDataPropLost))
                    nYBottomRight = nYBottomRightPrev
                    'Up the count for the next temp array for the next coord
                    nYCount = nYCount + 1
                Loop
                'Set the first element of the array to a dummy for the next x coord group
                m_aXCoords(nXDim).m_aYZCoords(0) = New TableLookup.CYZCoord(0, m_aXCoords(nXDim).m_aYZCoords(1).m_nYLow, m_aXCoords(nXDim).m_aYZCoords(1).m_dZ)
                'create the novel point approx the max min value in the table
                m_aXCoords(nXDim).m_aYZCoords(nYCount) = New TableLookup.CYZCoord(nYBottomRight, nYLarge, dZBottomRightPrev)
                ' The band above the group's largest MinIncubationQ keeps the last loss up to
                ' the previous group's largest MinIncubationQ. The two bands beyond it carry
                ' loss 0 and end at Integer.MaxValue. For the first group all of these bounds
                ' are Integer.MaxValue.
                m_aXCoords(nXDim).m_aYZCoords(nYCount + 1) = New TableLookup.CYZCoord(nYLarge, nXBottomRightPrev, 0)
                m_aXCoords(nXDim).m_aYZCoords(nYCount + 2) = New TableLookup.CYZCoord(nXBottomRightPrev, Integer.MaxValue, 0)
                'Sort the yzcoords for the next loop
                Array.Sort(m_aXCoords(nXDim).m_aYZCoords)
                ' Shifts both upper bounds down one group for the next, lower SpawningQ.
                nXBottomRightPrev = nYLarge
                nYLarge = nYBottomRightPrev

                nXDim = nXDim - 1            'Decrement the array count for the next row
                ' nYCount now counts this group's rows, so adding it moves to the next group's
                ' first row.
                nXCount = nXCount + nYCount         'Up the 2-d count
                nYCount = 0                         'reinitialize index in the second dimension
            Loop
            'Set the last yzcoord remaining in teh last row (which is the first in the table, last coord)
            'set the new coordinate point at the max and first spawning flow and a min incubation = 0
            m_aXCoords(0) = New TableLookup.CXCoord(0, m_aXCoords(1).m_nXLow, 3)
            nYCount = 0
            Do While nYCount <= 2
                m_aXCoords(0).m_aYZCoords(nYCount) = New TableLookup.CYZCoord(m_aXCoords(1).m_aYZCoords(nYCount).m_nYLow, _
                                                                  m_aXCoords(1).m_aYZCoords(nYCount).m_nYHigh, _
                                                                  m_aXCoords(1).m_aYZCoords(nYCount).m_dZ)
                nYCount = nYCount + 1
            Loop
            Array.Sort(m_aXCoords(0).m_aYZCoords)

            'Set last column values from the previous column
            nYCount = 0
            ' The top band copies the highest band's YZ entries. Its second-to-last entry then
            ' takes the loss of the entry below it before sorting.
            Do While nYCount <= m_aXCoords(m_aXCoords.Length - 2).m_aYZCoords.Length - 1
                m_aXCoords(m_aXCoords.Length - 1).m_aYZCoords(nYCount) = New TableLookup.CYZCoord(m_aXCoords(m_aXCoords.Length - 2).m_aYZCoords(nYCount).m_nYLow, _
                                                                                      m_aXCoords(m_aXCoords.Length - 2).m_aYZCoords(nYCount).m_nYHigh, _
                                                                                      m_aXCoords(m_aXCoords.Length - 2).m_aYZCoords(nYCount).m_dZ)
                nYCount = nYCount + 1
            Loop
            nYCount = m_aXCoords(m_aXCoords.Length - 1).m_aYZCoords.Length - 2
            m_aXCoords(m_aXCoords.Length - 1).m_aYZCoords(nYCount).m_dZ = m_aXCoords(m_aXCoords.Length - 2).m_aYZCoords(nYCount - 1).m_dZ
            Array.Sort(m_aXCoords(m_aXCoords.Length - 1).m_aYZCoords)

            'Now lets sort the full array on Spawningq for the binary search method (as the array is necessary to be fully sorted for a binary search)
            Array.Sort(m_aXCoords)

        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodBase.GetCurrentMethod.DeclaringType.FullName, MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Function


    Private Function BuildTriangularMatrixV1(ByVal nReachLocationID As Integer) As Boolean
        Try
            Dim dv As DataView
            dv = New DataView(m_dtDewaterValues, _
                  mk_sTblColDataReachID & " = " & nReachLocationID.ToString, _
                  mk_sTblColDataSpawningFlow & " DESC, " & mk_sTblColDataMinFlow & " ASC", _
                  DataViewRowState.CurrentRows)

            'Initialize the dimensions of the result arrays
            Dim nXDim As Integer = m_dtDistinctSpawnFlow.Rows.Count - 1
            Dim nYDim As Integer = m_dtDistinctCurrentFlow.Rows.Count + 1

            'Initialize the vars for counting (2-D)
            Dim nXCount As Integer
            Dim nYCount As Integer
            Dim nSpawnFlow As Integer
            Dim nSpawnFlowPrev As Integer
            Dim nMinFlow As Integer
            Dim nMinFlowPrev As Integer
            Dim dPropLost As Double

            'Create the array objects
            ReDim m_aXCoords(nXDim)
            nSpawnFlow = Convert.ToInt32(dv.Item(nXCount).Item(mk_sTblColDataSpawningFlow))
            nSpawnFlowPrev = nSpawnFlow

            For nXCount = 0 To dv.Count - 1
                If nXCount = 0 Then
                    m_aXCoords(nXCount) = New TableLookup.CXCoord(nSpawnFlow, Integer.MaxValue, nYDim)
                Else
                    m_aXCoords(nXCount) = New TableLookup.CXCoord(nSpawnFlow, nSpawnFlowPrev, nYDim)
                End If
                nYDim = nYDim - 1
                nSpawnFlow = nSpawnFlowPrev
                nYCount = 0

                'Get the min incubation flow and the prop lost for this row for the 1st element
                nMinFlow = Convert.ToInt32(dv.Item(nXCount + nYCount).Item(mk_sTblColDataMinFlow))
                nMinFlowPrev = nMinFlow
                dPropLost = Convert.ToDouble(dv.Item(nXCount + nYCount).Item(mk_sTblColDataPropLost))
                'Add the 1st element for the first y in the row
                m_aXCoords(nXCount).m_aYZCoords(0) = New TableLookup.CYZCoord(0, nMinFlow, dPropLost)
                'Up the count for the next element
                nYCount = nYCount + 1

                'Loop through the rest of the elements for the row
                'Column counten will keep count of the total number of rows from the reach table looped through
                'for this reach so we can advance to the next row in the base table for processing
                Do While nXCount + nYCount < dv.Count
                    'Move the previous element data to the current for the next entry
                    nSpawnFlowPrev = Convert.ToInt32(dv.Item(nXCount + nYCount).Item(mk_sTblColDataSpawningFlow))
                    If nSpawnFlowPrev <> nSpawnFlow Then
                        Exit Do
                    End If
                    nMinFlowPrev = Convert.ToInt32(dv.Item(nXCount + nYCount).Item(mk_sTblColDataMinFlow))
                    m_aXCoords(nXCount).m_aYZCoords(nYCount) = New TableLookup.CYZCoord(0, nMinFlow, dPropLost)
                    If nYCount = 0 Then
                        m_aXCoords(nXCount).m_aYZCoords(0) = New TableLookup.CYZCoord(0, nMinFlow, dPropLost)
                    End If
                    dPropLost = Convert.ToDouble(dv.Item(nXCount + nYCount).Item(mk_sTblColDataPropLost))
                    nYCount = nYCount + 1
                Loop
            Next nXCount
        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, MethodBase.GetCurrentMethod.DeclaringType.FullName, MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Function

#End Region 'Routines


End Class
