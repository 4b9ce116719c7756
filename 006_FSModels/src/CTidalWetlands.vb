' Computes tidal wetland results for a forecast run: inundation figures for each stratum and
' complete water year, and for the TW1 or TW2 measure the yearly wetland area lying between mean
' tide level and extreme high water, with average salinity and Good/OK/Bad colors. Run always runs
' RunTW3 first with the TW3 thresholds, then loads the TW1 or TW2 thresholds and runs the matching
' area routine. Each location is mapped to a stage station by GetWetlandNearestStationID, which
' also caches the nearest-station row and the historical year range that later steps read, so it
' must run first for each location. Tide statistics are filtered from the Stage and EC tables
' given to the constructor and kept in the EHW, MTL and ELW properties that GetWetlandArea reads.
' Result rows are buffered in a TidalWetlandsOutput and written once, at the end of each routine.
#Region "Imports"

Imports DataMaster 'MUtilities
Imports PhysicalModels

#End Region 'Imports

''' <summary>
''' Tidal wetlands model driven through IFSModel.Run; the constructor reads the settings once, and
''' the fields below hold per-location working state that is overwritten as each location and year
''' is processed.
''' </summary>
Public Class CTidalWetlands
    Inherits CFSBase
    Implements IFSModel
    Implements IDisposable
#Region "Structures"

    ''' <summary>
    ''' Buffers result rows in memory in two DataSets whose schemas come from the DataMaster, one
    ''' for area rows and one for inundation rows; nothing is saved until WriteToDB is called for
    ''' the matching output type.
    ''' </summary>
    Private Class TidalWetlandsOutput

#Region "Private Variables"

        Private m_DM As DataMasterFSModels
        ''' <summary>
        ''' Only table 0 of each DataSet is used, both for adding rows and for saving.
        ''' </summary>
        Private m_dsTWArea As DataSet
        Private m_dsTWInundation As DataSet
#End Region 'Private Variables

#Region "Constructors"

        ''' <summary>
        ''' Both output DataSets are built here, so AddArea and AddInundation depend on this
        ''' constructor having succeeded; a failure is passed to ProcessException.
        ''' </summary>
        Sub New(ByRef myDM As DataMasterFSModels)
            Try
                Me.m_DM = myDM
                Me.m_dsTWArea = Me.DataMaster.GetTWAreaOutputDSstructure("FSOut_TWArea")
                Me.m_dsTWInundation = Me.DataMaster.GetTWInundationOutputDSstructure("FSOut_TWInundation")
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub 'New

#End Region 'Constructors

#Region "Public Functions"

        ''' <summary>
        ''' Appends one area row. outItem is a structure passed by value, so the NaN replacements
        ''' below change only this copy and never the caller's value.
        ''' </summary>
        Public Sub AddArea(outItem As FSOut_TWArea)
            Try
                Dim row As DataRow
                row = Me.m_dsTWArea.Tables(0).NewRow

                row("RunID") = outItem.RunID
                row(LOCATIONID) = outItem.LocationID
                row("Date") = outItem.Date
                ' A NaN measure is stored as the NODATASng sentinel; for example a WetlandArea of
                ' NaN is written as -9999.
                If Single.IsNaN(outItem.WetlandArea) Then outItem.WetlandArea = NODATASng
                row("WetlandArea_m2") = outItem.WetlandArea
                If Single.IsNaN(outItem.AvgSalinity) Then outItem.AvgSalinity = NODATASng
                row("AvgSalinity_ppt") = outItem.AvgSalinity
                If Single.IsNaN(outItem.MTLOut) Then outItem.MTLOut = NODATASng
                row("MTL_m") = outItem.MTLOut
                If Single.IsNaN(outItem.EHWOut) Then outItem.EHWOut = NODATASng
                row("EHW_m") = outItem.EHWOut

                ' NewRow does not attach the row; it joins the table only here, after every column
                ' is filled, so an exception above leaves the table unchanged.
                Me.m_dsTWArea.Tables(0).Rows.Add(row)

            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub 'AddArea

        ''' <summary>
        ''' Appends one inundation row for a stratum, location and water year, following the same
        ''' pattern as AddArea, with NODATAInt for the count fields and NODATASng for the ratio.
        ''' </summary>
        Public Sub AddInundation(outItem As FSOut_TWInundation)
            Try
                Dim row As DataRow
                row = Me.m_dsTWInundation.Tables(0).NewRow

                row("RunID") = outItem.RunID
                row(LOCATIONID) = outItem.LocationID
                row("Date") = outItem.Date
                If Single.IsNaN(outItem.StratumNum) Then outItem.StratumNum = NODATAInt
                row(STRATUMNUM) = outItem.StratumNum
                If Single.IsNaN(outItem.HoursInundated) Then outItem.HoursInundated = NODATAInt
                row("HoursInundated") = outItem.HoursInundated
                If Single.IsNaN(outItem.DaysInundated) Then outItem.DaysInundated = NODATAInt
                row("DaysInundated") = outItem.DaysInundated
                If Single.IsNaN(outItem.PercentInundated) Then outItem.PercentInundated = NODATASng
                row("PercentInundated") = outItem.PercentInundated

                Me.m_dsTWInundation.Tables(0).Rows.Add(row)

            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub 'AddInundation

        ''' <summary>
        ''' Saves one buffered DataSet, chosen by OutputType, and returns the status the DataMaster
        ''' reports for that save.
        ''' </summary>
        Public Function WriteToDB(OutputType As enumOutputType) As DataMaster.DataMaster.enumOutputWriteStatus
            Try
                ' Because the result starts at WriteSuccess, an OutputType other than AREA or
                ' INUNDATION writes nothing and still reports success.
                WriteToDB = Global.DataMaster.DataMaster.enumOutputWriteStatus.WriteSuccess

                Select Case OutputType
                    Case enumOutputType.AREA
                        WriteToDB = Me.DataMaster.SaveTWAreaModelOutput(Me.m_dsTWArea)
                    Case enumOutputType.INUNDATION
                        WriteToDB = Me.DataMaster.SaveTWInundationModelOutput(Me.m_dsTWInundation)
                End Select

            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
                WriteToDB = Global.DataMaster.DataMaster.enumOutputWriteStatus.WriteSuccess
            End Try
        End Function 'WriteToDB

#End Region 'Public Functions

#Region "Public Properties"

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return Me.m_DM
            End Get
        End Property

        ''' <summary>
        ''' Returns the buffered DataSet itself, so rows added through AddArea are visible here
        ''' before WriteToDB runs.
        ''' </summary>
        Public ReadOnly Property TWAreaOutput() As DataSet
            Get
                Return Me.m_dsTWArea
            End Get
        End Property

        Public ReadOnly Property TWInundationOutput() As DataSet
            Get
                Return Me.m_dsTWInundation
            End Get
        End Property

#End Region 'Public Properties

    End Class

    ''' <summary>
    ''' One area result for a location and the end date of its window: wetland area, average
    ''' salinity, and MTL and EHW in metres.
    ''' </summary>
    Public Structure FSOut_TWArea
        Public RunID As Integer
        Public LocationID As Integer
        Public [Date] As Date
        Public WetlandArea As Single
        Public AvgSalinity As Single
        Public MTLOut As Single
        Public EHWOut As Single
    End Structure

    ''' <summary>
    ''' One inundation result for a stratum; PercentInundated holds hours inundated divided by hours
    ''' in the window, as a ratio rather than multiplied by 100.
    ''' </summary>
    Public Structure FSOut_TWInundation
        Public RunID As Integer
        Public LocationID As Integer
        Public [Date] As Date
        Public StratumNum As Integer
        Public HoursInundated As Int64
        Public DaysInundated As Int64
        Public PercentInundated As Single
    End Structure

#End Region 'Structures

#Region "Enums"

    ''' <summary>
    ''' Selects which buffered DataSet WriteToDB saves.
    ''' </summary>
    Public Enum enumOutputType
        AREA = 1
        INUNDATION = 2
    End Enum

    ''' <summary>
    ''' Chooses which station column GetWetlandNearestStationID reads from the nearest-station row;
    ''' the run routines set only DSM2 or HIST_STAGE.
    ''' </summary>
    Public Enum enumStationType
        DSM2 = 1
        HIST_STAGE = 2
        HIST_EC = 3
    End Enum

#End Region 'Enums

#Region "Private Constants"

    ''' <summary>
    ''' Column names used both in DataView filters and in row reads; LOCATIONID is also the column
    ''' read from FSLocations and written to output rows.
    ''' </summary>
    Private Const LOCATIONID As String = "LocationID" 'field name exclusive to tblTWStrata
    Private Const MINELEV As String = "MinElev_m" 'field name exclusive to tblTWStrata
    Private Const MAXELEV As String = "MaxElev_m" 'field name exclusive to tblTWStrata
    Private Const AREA As String = "Area_m2" 'field name exclusive to tblTWStrata
    Private Const STRATUMNUM As String = "StratumNum" 'field name in tblFSTMStratum and other tables
    ''' <summary>
    ''' The -9999 sentinels mark missing values in output rows; AssignAnnualCategory also casts
    ''' NODATAInt to a color for a NaN TW3 area.
    ''' </summary>
    Private Const NODATASng As Single = -9999
    Private Const NODATAInt As Integer = -9999
    'Views and Temp Tables
    Private Const mk_sTblStrata As String = "TWStrata" 'Strata table
    ''' <summary>
    ''' Like mk_sTblStrata, this name is passed to the DataMaster and then used to pick the returned
    ''' table out of its DataSet.
    ''' </summary>
    Private Const mk_sTblNearestStations As String = "TWNearestStations" 'Nearest Station Table
    ''' <summary>
    ''' Columns of the nearest-station row: NearestLocationType decides which station ID column is
    ''' read, and the HistStage years are read only for HIST_STAGE.
    ''' </summary>
    Private Const DSM2StationID As String = "NearestStationID"
    Private Const HistStageStnID As String = "HistStageStnID"
    Private Const HistECStnID As String = "HistECStnID"
    Private Const HistStageEnd As String = "HistStageEnd"
    Private Const HistStageStart As String = "HistStageStart"

    ''' <summary>
    ''' Columns of the nearest-station row that hold the spatial thresholds for each location, read
    ''' by AssignAnnualSpatialCategory.
    ''' </summary>
    Private Const ARollGoodOkTransValue As String = "ARollGoodOkTransValue"
    Private Const ARollOkBadTransValue As String = "ARollOkBadTransValue"

#End Region 'Private Constants

#Region "Private Variables"

    Private disposed As Boolean = False
    Private m_DM As DataMasterFSModels
    Private o_Stage As PhysicalModels.Stage
    Private o_EC As PhysicalModels.EC
    ''' <summary>
    ''' Strata of the location last passed to StrataDataSet; GetWetlandArea reloads it for each
    ''' location, and RunTW3 for each location and year.
    ''' </summary>
    Private m_dtStrata As DataTable 'table holding strata information
    ''' <summary>
    ''' Row set for the location last given to GetWetlandNearestStationID;
    ''' AssignAnnualSpatialCategory reads its thresholds, so that lookup must come first for the
    ''' same location.
    ''' </summary>
    Private m_dtNearestStation As DataTable 'Table holding Nearest Stations
    Private m_StrataHeight As Single ' Height in meters defining the stratum height (e.g. 2m)
    Private m_WetlandStrataAreaID As Integer ' the DataInstanceID defining the Tidal Wetlands Area Strata Table
    Private m_AreaStart As Date 'TW Area Time Window Start Date
    Private m_AreaEnd As Date 'TW Area Time Window End Date
    Private m_InundationStart As Date 'TW Inundation Time Window Start Date
    Private m_InundationEnd As Date 'TW Inundation Time Window End Date
    ''' <summary>
    ''' EHW, MTL and ELW are set from the current window's stage before GetWetlandArea and the
    ''' strata filter in RunTW3 read them; they keep the previous location's or year's values until
    ''' overwritten.
    ''' </summary>
    Private m_EHW As Single 'Wetland Daily Extreme High Water (EHW) in Meters for the Year
    Private m_MTL As Single '  Wetland Daily Mean Tide Level (mtl) in Meters for the Year
    Private m_ELW As Single 'Wetland Daily Extreme Low Water (ELW) in Meters for the Year
    Private m_AvgSalinity As Single 'Zone average salinity (ppt)
    Private m_NearestStationID As Integer 'Closest Station ID used for returning outputs
    ''' <summary>
    ''' Historical year bounds, refreshed only when NearestLocationType is HIST_STAGE and set to -1
    ''' when the station lookup fails.
    ''' </summary>
    Private m_HistStageStart As Integer 'Start WY of History
    Private m_HistStageEnd As Integer 'End WY of History
    Private m_TWDataInstanceID As Integer
    Private m_TW1ThresholdID As Integer
    Private m_TW2ThresholdID As Integer
    Private m_TW3ThresholdID As Integer
    ''' <summary>
    ''' Added to both strata elevations in GetWetlandArea before they are compared with MTL and EHW.
    ''' </summary>
    Private m_DEMAdjustment_m As Double
    ''' <summary>
    ''' Good/OK and OK/Bad transition values for the annual color; Run fills them from the TW3 set
    ''' first and then overwrites them for TW1 or TW2; GoodYearThreshold and BadYearThreshold expose
    ''' them.
    ''' </summary>
    Private m_TWARollGoodOKTransValue As Integer
    Private m_TWARollOKBadTransValue As Integer
    ''' <summary>
    ''' Holds an enumStationType value that GetWetlandNearestStationID switches on.
    ''' </summary>
    Private m_NearestLocationType As Integer
    ''' <summary>
    ''' When True, stage comes from historical stations, and only water years inside HistStart to
    ''' HistEnd produce results.
    ''' </summary>
    Private m_IsUsingObservedData As Boolean
#End Region 'Private Variables

#Region "Constructors"

    ''' <summary>
    ''' Reads the tidal wetland settings for iTidalWetlandsID and this run from row 0 of two tables,
    ''' keeps the stage and EC models for later filtering, and records the settings, strata and
    ''' threshold sets in dtScenarioDetails.
    ''' </summary>
    Public Sub New(ByVal nRunID As Integer, _
                   ByVal dateSimStart As Date, _
                   ByVal dateSimEnd As Date, _
                   ByVal iPMID As DataMaster.DataMaster.enumPMID, _
                   iTidalWetlandsID As Integer, _
                   ByRef oSTIn As PhysicalModels.Stage, _
                   ByRef oECIn As PhysicalModels.EC, _
                   ByRef dtScenarioDetails As DataTable)
        ' The base class is built before the Try, so this constructor does not handle failures in
        ' the base class.
        MyBase.New(nRunID, dateSimStart, dateSimEnd, iPMID, dtScenarioDetails)

        Try
            Me.o_Stage = oSTIn
            Me.o_EC = oECIn
            Dim ds As DataSet
            'Get the Metadata for this run
            ds = Me.DataMaster.GetTWSettings(iTidalWetlandsID, nRunID, "FS_TWSettings", "FS_TWScenarioType")
            Dim bNoTWSettings As Boolean = False
            If ds.Tables(0).Rows.Count < 1 Then
                bNoTWSettings = True
            End If

            With ds.Tables("FS_TWSettings")
                Me.m_TWDataInstanceID = Convert.ToInt32(.Rows(0).Item("DataInstanceID"))
                Me.m_StrataHeight = Convert.ToSingle(.Rows(0).Item("StrataHeight"))
                Me.m_WetlandStrataAreaID = Convert.ToInt32(.Rows(0).Item("WetlandAreaDataInstanceID"))
                ' Only the month and day of these four dates are used; the run routines rebuild
                ' the windows for each water year.
                Me.m_AreaStart = Convert.ToDateTime(.Rows(0).Item("TimePeriodStart_Area"))
                Me.m_AreaEnd = Convert.ToDateTime(.Rows(0).Item("TimePeriodEnd_Area"))
                Me.m_InundationStart = Convert.ToDateTime(.Rows(0).Item("TimePeriodStart_Inundation"))
                Me.m_InundationEnd = Convert.ToDateTime(.Rows(0).Item("TimePeriodEnd_Inundation"))
                Me.m_TW1ThresholdID = Convert.ToInt32(.Rows(0).Item("TW1ThresholdID"))
                Me.m_TW2ThresholdID = Convert.ToInt32(.Rows(0).Item("TW2ThresholdID"))
                Me.m_TW3ThresholdID = Convert.ToInt32(.Rows(0).Item("TW3ThresholdID"))
                Me.m_DEMAdjustment_m = Convert.ToDouble(.Rows(0).Item("DEMAdjustment_m"))
            End With

            With ds.Tables("FS_TWScenarioType")
                Me.m_IsUsingObservedData = Convert.ToBoolean(.Rows(0).Item("IsUsingObservedData"))
            End With

            ' The settings and strata sets are recorded for every measure; below, only the
            ' threshold set of the measure named by iPMID is added.
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, CType(iPMID, Integer), Global.DataMaster.DataMaster.enumMetaDataType.FS_TWSettings, Me.m_TWDataInstanceID, True, False)
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, CType(iPMID, Integer), Global.DataMaster.DataMaster.enumMetaDataType.FS_Strata, Me.m_WetlandStrataAreaID, True, False)

            ' A PMID other than TW1, TW2 or TW3 records no threshold set.
            Select Case iPMID
                Case Global.DataMaster.DataMaster.enumPMID.PMID_TW1
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, CType(iPMID, Integer), Global.DataMaster.DataMaster.enumMetaDataType.FS_TWThresholds, Me.m_TW1ThresholdID, False, True)
                Case Global.DataMaster.DataMaster.enumPMID.PMID_TW2
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, CType(iPMID, Integer), Global.DataMaster.DataMaster.enumMetaDataType.FS_TWThresholds, Me.m_TW2ThresholdID, False, True)
                Case Global.DataMaster.DataMaster.enumPMID.PMID_TW3
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, CType(iPMID, Integer), Global.DataMaster.DataMaster.enumMetaDataType.FS_TWThresholds, Me.m_TW3ThresholdID, False, True)
            End Select

        Catch ex As Exception
            ' Any failure in reading or recording, such as a table with no rows, goes to
            ' ProcessException, and fields not yet read keep their default values.
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub 'New

#End Region 'Constructors

#Region "Private Functions"

    ''' <summary>
    ''' Always runs RunTW3 first with the TW3 thresholds and returns FAILURE if it fails. For TW1 or
    ''' TW2 it then reloads the two threshold values from that measure's set and returns the outcome
    ''' of the area routine; for TW3 or any other PMID it returns SUCCESS after RunTW3. There is no
    ''' Try here, so a failed threshold lookup throws to the caller.
    ''' </summary>
    Public Function Run() As CFSBase.eRUN_OUTCOME Implements IFSModel.Run
        Dim ds As DataSet
        ds = Me.DataMaster.GetTWThresholds(Me.m_TW3ThresholdID, "FS_TWThresholds")
        ' These two values back GoodYearThreshold and BadYearThreshold, which AssignAnnualCategory
        ' compares against.
        Me.m_TWARollGoodOKTransValue = Convert.ToInt32(ds.Tables("FS_TWThresholds").Rows(0).Item("ARollGoodOKTransValue"))
        Me.m_TWARollOKBadTransValue = Convert.ToInt32(ds.Tables("FS_TWThresholds").Rows(0).Item("ARollOKBadTransValue"))
        If RunTW3() = eRUN_OUTCOME.FAILURE Then Return eRUN_OUTCOME.FAILURE
        Select Case Me.PMID
            Case Global.DataMaster.DataMaster.enumPMID.PMID_TW1
                ' The TW3 values must be replaced here because RunTW1 colors its years with
                ' whatever thresholds these fields hold when it runs.
                ds = Me.DataMaster.GetTWThresholds(Me.m_TW1ThresholdID, "FS_TWThresholds")
                Me.m_TWARollGoodOKTransValue = Convert.ToInt32(ds.Tables("FS_TWThresholds").Rows(0).Item("ARollGoodOKTransValue"))
                Me.m_TWARollOKBadTransValue = Convert.ToInt32(ds.Tables("FS_TWThresholds").Rows(0).Item("ARollOKBadTransValue"))
                Return RunTW1()
            Case Global.DataMaster.DataMaster.enumPMID.PMID_TW2
                ds = Me.DataMaster.GetTWThresholds(Me.m_TW2ThresholdID, "FS_TWThresholds")
                Me.m_TWARollGoodOKTransValue = Convert.ToInt32(ds.Tables("FS_TWThresholds").Rows(0).Item("ARollGoodOKTransValue"))
                Me.m_TWARollOKBadTransValue = Convert.ToInt32(ds.Tables("FS_TWThresholds").Rows(0).Item("ARollOKBadTransValue"))
                Return RunTW2()
        End Select
        Return eRUN_OUTCOME.SUCCESS
    End Function 'Run

    ''' <summary>
    ''' For each water year from SimStart.Year + 1 to SimEnd.Year, filters each location's nearest
    ''' station to the area window and takes the stage maximum and mean as EHW and MTL. It sums the
    ''' strata lying between them as wetland area, adds an area row and saves a spatial color for
    ''' each location, then sums all locations into an annual color rolled up through
    ''' Threshold_RollupMgr. Rows are written once after the last year.
    ''' </summary>
    Private Function RunTW1() As CFSBase.eRUN_OUTCOME
        Try
            Dim colorAnnual As MUtilitiesGeneral.enumSummaryOut_ThresholdColors = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable
            Dim areaWetland(,) As Single = Nothing 'Annual wetland area for each location
            Dim dateStart As Date = Nothing
            Dim dateEnd As Date = Nothing
            Dim iLocation As Integer 'Loops through locations
            Dim iLocationID As Integer 'LocationID
            Dim iNearestStationID As Integer 'Nearest Station lookup 
            Dim iSimulationYear As Integer 'Current Simulation year (used for array index)
            ' Example: a simulation from 2000-10-01 to 2005-09-30 gives water years 2001 through
            ' 2005.
            Dim iStartYear As Integer = Me.SimStart.Year + 1
            Dim iEndYear As Integer = Me.SimEnd.Year
            Dim iYears As Integer = 0, iWY As Integer
            Dim out = New TidalWetlandsOutput(Me.DataMaster)
            Dim outArea As FSOut_TWArea
            Dim wetlandArea As Single = 0 'Area displayed is wetland area
            Dim strCriteria As String
            Dim colorSpatial As MUtilitiesGeneral.enumSummaryOut_ThresholdColors
            Dim intDateStartMonth, intDateEndMonth, intDateStartDay, intDateEndDay As Integer
            Dim oThresholdDataMgr As Threshold_RollupMgr
            Dim areaRegion As Single
            Dim dvStage, dvEC As DataView

            TW1ThresholdID = m_TW1ThresholdID
            ' Observed data uses the historical stage station and its year range; otherwise the
            ' DSM2 station is used.
            If Me.IsUsingObservedData Then
                Me.NearestLocationType = CTidalWetlands.enumStationType.HIST_STAGE
            Else
                Me.NearestLocationType = CTidalWetlands.enumStationType.DSM2
            End If

            ' iYears is one less than the number of water years, so at least two are needed;
            ' SimStart in 2000 and SimEnd in 2001 give iYears 0 and FAILURE.
            iYears = iEndYear - iStartYear
            If Me.FSLocations.Rows.Count < 1 Or iYears < 1 Then Return eRUN_OUTCOME.FAILURE
            ' Rows are indexed by iWY - iStartYear and columns by location position in
            ' FSLocations.
            ReDim areaWetland(iEndYear - iStartYear, (Me.FSLocations.Rows.Count - 1))
            ' All iYears + 1 rows, including the last water year's, are set to NaN until they
            ' are filled.
            For icounter1 As Integer = 0 To iYears
                For icounter2 As Integer = 0 To Me.FSLocations.Rows.Count - 1
                    areaWetland(icounter1, icounter2) = Single.NaN
                Next icounter2
            Next icounter1


            ' iSimulationYear stays 0 for the first year and grows by one for each later year, so
            ' it always equals iWY - iStartYear.
            iSimulationYear = 0
            For iWY = iStartYear To iEndYear 'For Each simulation year
                If iWY <> iStartYear Then iSimulationYear += 1
                ' The window runs from the AreaStart month and day in the previous calendar year
                ' to the AreaEnd month and day in iWY; with Oct 1 and Sep 30, water year 2001
                ' gives 2000-10-01 to 2001-09-30. A day missing from a given year, such as Feb 29,
                ' makes New Date throw, and the routine returns FAILURE.
                intDateStartMonth = m_AreaStart.Month
                intDateStartDay = m_AreaStart.Day
                intDateEndMonth = m_AreaEnd.Month
                intDateEndDay = m_AreaEnd.Day
                'Date Range
                dateStart = New Date(iWY - 1, intDateStartMonth, intDateStartDay)
                dateEnd = New Date(iWY, intDateEndMonth, intDateEndDay)
                For iLocation = 0 To Me.FSLocations.Rows.Count - 1 'Loop through landscape regions
                    'Get LocationID
                    iLocationID = Convert.ToInt32(Me.FSLocations.Rows(iLocation).Item(LOCATIONID))
                    ' Also refreshes HistStart, HistEnd and the nearest-station row that
                    ' AssignAnnualSpatialCategory reads below; a failed lookup returns -1 and sets
                    ' both years to -1.
                    iNearestStationID = Me.GetWetlandNearestStationID(iLocationID)

                    'If not using observed data, or if we are within the min/max historical period
                    If Not IsUsingObservedData OrElse (iWY >= Me.HistStart AndAlso iWY <= Me.HistEnd) Then
                        ' Reached when not using observed data, or when iWY lies within HistStart
                        ' to HistEnd. The filter compares LocationID as a quoted string and wraps
                        ' invariant-culture dates in # marks, the form that DataView and Compute
                        ' expressions accept; both ends of the window are inclusive.
                        strCriteria = "LocationID = '" & iNearestStationID.ToString & "' AND Date >= #" & dateStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) _
                         & "# AND Date <= #" & dateEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#"
                        dvStage = New DataView(o_Stage.STTable, strCriteria, "Date ASC", DataViewRowState.CurrentRows)
                        ' A station with no stage rows in the window adds no output row and leaves
                        ' its cell NaN.
                        If dvStage.Count > 0 Then
                            'Get the EHW, ELW, MTL for this Year and Location
                            EHW = o_Stage.STTable.Compute("Max(Stage_FT)", strCriteria)
                            ' Stage is kept in feet; the maximum as EHW and the mean as MTL are
                            ' converted to metres because GetWetlandArea compares them with the
                            ' MinElev_m and MaxElev_m strata columns.
                            EHW = o_Stage.StageFTtoM(EHW) 'Convert EHW to meters
                            MTL = o_Stage.STTable.Compute("Avg(Stage_FT)", strCriteria)
                            MTL = o_Stage.StageFTtoM(MTL)    'Convert MTL to meters
                            ELW = o_Stage.STTable.Compute("Min(Stage_FT)", strCriteria)
                            ELW = o_Stage.StageFTtoM(ELW)    'Convert ELW to meters
                            ' This call must follow the EHW and MTL assignments above, because
                            ' GetWetlandArea reads those properties.
                            wetlandArea = Me.GetWetlandArea(iLocationID) 'Get area strata coverage for each loc in zone
                            areaWetland(iSimulationYear, iLocation) = wetlandArea 'Store strata area for loc in zone rollup
                            ' The same filter is rebuilt and applied to the EC table, for the same
                            ' station and window.
                            strCriteria = "LocationID = '" & iNearestStationID.ToString & "' AND Date >= #" & dateStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) _
                            & "# AND Date <= #" & dateEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#"
                            dvEC = New DataView(o_EC.ECTable, strCriteria, "Date ASC", DataViewRowState.CurrentRows)
                            ' The average EC in the window is converted by ECToSalinity; when
                            ' there are no EC rows, the salinity is -9999.
                            If dvEC.Count > 0 Then
                                'Get the average salinity over the year for the given station.
                                AvgSalinity = o_EC.ECTable.Compute("Avg(EC_UMHOS_CM)", strCriteria)
                                AvgSalinity = o_EC.ECToSalinity(AvgSalinity)
                            Else
                                AvgSalinity = NODATASng
                            End If
                            ' outArea is reused across iterations; every field is overwritten
                            ' before each AddArea, which receives a copy.
                            With outArea
                                .RunID = Me.RunID
                                .LocationID = iLocationID
                                .Date = dateEnd
                                .WetlandArea = wetlandArea
                                .AvgSalinity = AvgSalinity
                                .MTLOut = MTL
                                .EHWOut = EHW
                            End With
                            out.AddArea(outArea)
                            ' Colors this location's own area against the spatial thresholds in
                            ' the nearest-station row loaded for this location, and saves the
                            ' color by year and location.
                            colorSpatial = Me.AssignAnnualSpatialCategory(wetlandArea) 'wetlandarea = region
                            Me.DataMaster.SaveFSOut_ARollColorSpatial(Me.RunID, _
                                                                         iWY, _
                                                                         Me.PMID, _
                                                                         iLocationID, _
                                                                         colorSpatial, _
                                                                         -1)
                        End If
                    Else
                        ' Years outside the historical range count as 0 rather than NaN, so the
                        ' regional sum stays a number.
                        areaWetland(iSimulationYear, iLocation) = 0
                    End If
                Next iLocation
                'Do sum across locations to get the summalry area total and color for each result year.
                'summary area is just area avail under region
                'sectional area is area available for each location
                areaRegion = 0
                ' A NaN left in any cell makes areaRegion NaN; every comparison in
                ' AssignAnnualCategory then fails and the year is NoCategory. Example: areas of
                ' 300, 0 and 450 sum to 750, which is OK with thresholds of 1000 and 500.
                Dim locationCount = Me.FSLocations.Rows.Count
                For ilocation = 0 To locationCount - 1
                    areaRegion += areaWetland(iSimulationYear, ilocation)
                Next
                colorAnnual = Me.AssignAnnualCategory(areaRegion)
                ' A new rollup manager is built each year with the TW1 threshold set, and it
                ' receives the annual color for iWY.
                oThresholdDataMgr = New Threshold_RollupMgr(Me.TW1ThresholdID, Me.DataMaster)
                oThresholdDataMgr.AnnualRollup(Me.RunID, _
                                               Threshold_RollupMgr.enumFSModelIs.TidalWetlands, _
                                               colorAnnual, _
                                               iWY, _
                                               Nothing)
            Next iWY
            'Commit output for this timestep to this scenario of database
            out.WriteToDB(enumOutputType.AREA)
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            ' Buffered area rows are not written on failure, but spatial colors and rollups
            ' already saved for earlier years remain.
            Return eRUN_OUTCOME.FAILURE
        End Try
        Return eRUN_OUTCOME.SUCCESS
    End Function 'RunTW1

    ''' <summary>
    ''' Follows the same steps as RunTW1, but uses the TW2 threshold set for the rollup, together
    ''' with the values Run loaded from that set; a change to the window, filter or area logic in
    ''' one routine has to be repeated in the other to keep the two measures alike.
    ''' </summary>
    Private Function RunTW2() As CFSBase.eRUN_OUTCOME
        Try
            Dim colorAnnual As MUtilitiesGeneral.enumSummaryOut_ThresholdColors = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable
            Dim areaWetland(,) As Single = Nothing 'Annual wetland area for each location
            Dim dateStart As Date = Nothing
            Dim dateEnd As Date = Nothing
            Dim iLocation As Integer 'Loops through locations
            Dim iLocationID As Integer 'LocationID
            Dim iNearestStationID As Integer 'Nearest Station lookup 
            Dim iSimulationYear As Integer 'Current Simulation year (used for array index)
            Dim iStartYear As Integer = Me.SimStart.Year + 1
            Dim iEndYear As Integer = Me.SimEnd.Year
            Dim iYears As Integer = 0, iWY As Integer
            Dim out = New TidalWetlandsOutput(Me.DataMaster)
            Dim outArea As FSOut_TWArea
            Dim wetlandArea As Single = 0 'Area displayed is wetland area
            Dim strCriteria As String
            Dim colorSpatial As MUtilitiesGeneral.enumSummaryOut_ThresholdColors
            Dim intDateStartMonth, intDateEndMonth, intDateStartDay, intDateEndDay As Integer
            Dim oThresholdDataMgr As Threshold_RollupMgr
            Dim areaRegion As Single
            Dim dvStage, dvEC As DataView

            TW2ThresholdID = m_TW2ThresholdID
            If Me.IsUsingObservedData Then
                Me.NearestLocationType = CTidalWetlands.enumStationType.HIST_STAGE
            Else
                Me.NearestLocationType = CTidalWetlands.enumStationType.DSM2
            End If

            iYears = iEndYear - iStartYear
            ' As in RunTW1, with no locations or fewer than two water years the routine fails
            ' before anything is saved.
            If Me.FSLocations.Rows.Count < 1 Or iYears < 1 Then Return eRUN_OUTCOME.FAILURE
            ReDim areaWetland(iEndYear - iStartYear, (Me.FSLocations.Rows.Count - 1))
            For icounter1 As Integer = 0 To iYears
                For icounter2 As Integer = 0 To Me.FSLocations.Rows.Count - 1
                    areaWetland(icounter1, icounter2) = Single.NaN
                Next icounter2
            Next icounter1


            iSimulationYear = 0
            ' iSimulationYear tracks iWY - iStartYear and indexes the area rows.
            For iWY = iStartYear To iEndYear 'For Each simulation year
                If iWY <> iStartYear Then iSimulationYear += 1
                intDateStartMonth = m_AreaStart.Month
                intDateStartDay = m_AreaStart.Day
                intDateEndMonth = m_AreaEnd.Month
                intDateEndDay = m_AreaEnd.Day
                'Date Range
                dateStart = New Date(iWY - 1, intDateStartMonth, intDateStartDay)
                ' The area window, not the inundation window, bounds both the stage and EC
                ' statistics.
                dateEnd = New Date(iWY, intDateEndMonth, intDateEndDay)
                For iLocation = 0 To Me.FSLocations.Rows.Count - 1 'Loop through landscape regions
                    'Get LocationID
                    iLocationID = Convert.ToInt32(Me.FSLocations.Rows(iLocation).Item(LOCATIONID))
                    ' Must run before the year test and the spatial coloring below, since both
                    ' read state this call sets.
                    iNearestStationID = Me.GetWetlandNearestStationID(iLocationID)

                    'If not using obs data, or if we are within the min/max historical period
                    If Not IsUsingObservedData OrElse (iWY >= Me.HistStart AndAlso iWY <= Me.HistEnd) Then
                        strCriteria = "LocationID = '" & iNearestStationID.ToString & "' AND Date >= #" & dateStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) _
                         & "# AND Date <= #" & dateEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#"
                        dvStage = New DataView(o_Stage.STTable, strCriteria, "Date ASC", DataViewRowState.CurrentRows)
                        If dvStage.Count > 0 Then
                            'Get the EHW, ELW, MTL for this Year and Location
                            EHW = o_Stage.STTable.Compute("Max(Stage_FT)", strCriteria)
                            EHW = o_Stage.StageFTtoM(EHW) 'Convert EHW to meters
                            MTL = o_Stage.STTable.Compute("Avg(Stage_FT)", strCriteria)
                            MTL = o_Stage.StageFTtoM(MTL)    'Convert MTL to meters
                            ELW = o_Stage.STTable.Compute("Min(Stage_FT)", strCriteria)
                            ELW = o_Stage.StageFTtoM(ELW)    'Convert ELW to meters
                            wetlandArea = Me.GetWetlandArea(iLocationID) 'Get area strata coverage for each loc in zone
                            areaWetland(iSimulationYear, iLocation) = wetlandArea 'Store strata area for loc in zone rollup
                            strCriteria = "LocationID = '" & iNearestStationID.ToString & "' AND Date >= #" & dateStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) _
                            & "# AND Date <= #" & dateEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#"
                            dvEC = New DataView(o_EC.ECTable, strCriteria, "Date ASC", DataViewRowState.CurrentRows)
                            If dvEC.Count > 0 Then
                                'Get the average salinity over the year for the given station.
                                AvgSalinity = o_EC.ECTable.Compute("Avg(EC_UMHOS_CM)", strCriteria)
                                AvgSalinity = o_EC.ECToSalinity(AvgSalinity)
                            Else
                                AvgSalinity = NODATASng
                            End If
                            With outArea
                                .RunID = Me.RunID
                                .LocationID = iLocationID
                                .Date = dateEnd
                                .WetlandArea = wetlandArea
                                .AvgSalinity = AvgSalinity
                                .MTLOut = MTL
                                .EHWOut = EHW
                            End With
                            out.AddArea(outArea)
                            colorSpatial = Me.AssignAnnualSpatialCategory(wetlandArea) 'wetlandarea = region
                            Me.DataMaster.SaveFSOut_ARollColorSpatial(Me.RunID, _
                                                                         iWY, _
                                                                         Me.PMID, _
                                                                         iLocationID, _
                                                                         colorSpatial, _
                                                                         -1)
                        End If
                    Else
                        ' Zero rather than NaN for years outside the historical range keeps the
                        ' regional sum a number.
                        areaWetland(iSimulationYear, iLocation) = 0
                    End If
                Next iLocation
                'Do sum across locations to get the summalry area total and color for each result year.
                'summary area is just area avail under region
                'sectional area is area available for each location
                areaRegion = 0
                Dim locationCount As Integer = Me.FSLocations.Rows.Count
                For ilocation = 0 To locationCount - 1
                    areaRegion += areaWetland(iSimulationYear, ilocation)
                Next
                ' An annual color comes from the summed area, compared with the TW2 values in
                ' GoodYearThreshold and BadYearThreshold.
                colorAnnual = Me.AssignAnnualCategory(areaRegion)
                ' A new rollup manager is built each year, keyed on the TW2 threshold set.
                oThresholdDataMgr = New Threshold_RollupMgr(Me.TW2ThresholdID, Me.DataMaster)
                oThresholdDataMgr.AnnualRollup(Me.RunID, _
                                               Threshold_RollupMgr.enumFSModelIs.TidalWetlands, _
                                               colorAnnual, _
                                               iWY, _
                                               Nothing)
            Next iWY
            'Commit output for this timestep to this scenario of database
            out.WriteToDB(enumOutputType.AREA)
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            Return eRUN_OUTCOME.FAILURE
        End Try
        Return eRUN_OUTCOME.SUCCESS
    End Function 'RunTW2

    ''' <summary>
    ''' For each location with a positive nearest-station ID, finds the complete water years covered
    ''' by that station's stage record. For each year it selects strata lying wholly between ELW and
    ''' EHW in the inundation window and records hours inundated, days inundated and the ratio of
    ''' inundated to window hours. All rows are written once at the end; an exception returns
    ''' FAILURE without writing them.
    ''' </summary>
    Private Function RunTW3() As CFSBase.eRUN_OUTCOME
        Try
            Dim WYStart As Integer = 0
            Dim WYEnd As Integer = 0
            Dim dateStart As Date
            Dim dateEnd As Date
            Dim WYMinActual As Integer = 9999
            Dim WYMaxActual As Integer = 0
            Dim minDateInundation As Date
            Dim maxDateInundation As Date
            Dim daysInundated, hoursInundated As Int64
            Dim numYears As Integer
            Dim stratumMaxElevFT As Single
            Dim iDateStartMonth, iDateStartDay, iDateEndMonth, iDateEndDay As Integer
            Dim iLocation As Integer
            Dim iLocationID As Integer
            Dim iNearestStationID As Integer
            Dim out = New TidalWetlandsOutput(Me.DataMaster)
            Dim outInundation As FSOut_TWInundation
            Dim pctInundated As Single
            Dim hoursInWindow As Int64
            Dim strCriteria As String

            Dim colorBepDays As MUtilitiesGeneral.enumSummaryOut_ThresholdColors = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable

            ' Called once with this run and PMID, before any location is processed.
            m_DataMaster.TWDelete(Me.RunID, Me.PMID)

            TW3ThresholdID = m_TW3ThresholdID

            If Me.IsUsingObservedData Then
                Me.NearestLocationType = CTidalWetlands.enumStationType.HIST_STAGE
            Else
                Me.NearestLocationType = CTidalWetlands.enumStationType.DSM2
            End If

            ' There is no year-count check here, unlike in RunTW1 and RunTW2, since the years come
            ' from each station's own stage record.
            If Me.FSLocations.Rows.Count < 1 Then Return eRUN_OUTCOME.FAILURE
            For iLocation = 0 To Me.FSLocations.Rows.Count - 1 'Loop through landscape regions

                'Get LocationID
                iLocationID = Convert.ToInt32(Me.FSLocations.Rows(iLocation).Item(LOCATIONID))

                iNearestStationID = Me.GetWetlandNearestStationID(iLocationID)

                ' A failed lookup returns -1, so such a location is skipped and produces no rows.
                If iNearestStationID > 0 Then
                    strCriteria = "LocationID = '" & iNearestStationID.ToString & "'"
                    Dim lookupCategoriesView As New DataView(o_Stage.STTable, strCriteria, "Date ASC", DataViewRowState.CurrentRows)
                    If lookupCategoriesView.Count > 0 Then

                        'find start and end dates
                        minDateInundation = o_Stage.STTable.Compute("Min(Date)", strCriteria)
                        ' The station's first and last stage dates bound its record; GetStartWY
                        ' and GetEndWY narrow them to complete water years.
                        maxDateInundation = o_Stage.STTable.Compute("Max(Date)", strCriteria)
                        WYStart = GetStartWY(minDateInundation)
                        WYEnd = GetEndWY(maxDateInundation)
                        numYears = WYEnd - WYStart

                        ' When the record holds no complete water year, WYStart is greater than
                        ' WYEnd and the loop body never runs.
                        For iWY As Integer = WYStart To WYEnd
                            If Not IsUsingObservedData OrElse (iWY >= Me.HistStart AndAlso iWY <= Me.HistEnd) Then

                                If iWY < WYMinActual Then
                                    WYMinActual = iWY
                                End If
                                If iWY > WYMaxActual Then
                                    WYMaxActual = iWY
                                End If

                                'Set boundaries of the inundation time window
                                iDateStartMonth = Me.m_InundationStart.Month
                                iDateStartDay = Me.m_InundationStart.Day
                                iDateEndMonth = Me.m_InundationEnd.Month
                                iDateEndDay = Me.m_InundationEnd.Day
                                ' The window runs from the InundationStart month and day in iWY -
                                ' 1 to the InundationEnd month and day in iWY, inclusive; Oct 1
                                ' and Sep 30 give 2000-10-01 to 2001-09-30 for 2001.
                                dateStart = New Date(iWY - 1, iDateStartMonth, iDateStartDay)
                                dateEnd = New Date(iWY, iDateEndMonth, iDateEndDay)

                                strCriteria = "LocationID = '" & iNearestStationID.ToString & "' AND Date >= #" & dateStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) _
                                & "# AND Date <= #" & dateEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#"

                                'If we have dates in our model range
                                Dim dvResults As DataView = New DataView(o_Stage.STTable, strCriteria, "Date ASC", DataViewRowState.CurrentRows)
                                If dvResults.Count > 0 Then

                                    'Get the EHW, ELW for this Year and Location
                                    EHW = o_Stage.STTable.Compute("Max(Stage_FT)", strCriteria)
                                    ' Only EHW and ELW are needed here; this routine does not use
                                    ' MTL.
                                    EHW = o_Stage.StageFTtoM(EHW) 'Convert EHW to meters
                                    ELW = o_Stage.STTable.Compute("Min(Stage_FT)", strCriteria)
                                    ELW = o_Stage.StageFTtoM(ELW)    'Convert ELW to meters

                                    ' Strata for the location are fetched again for each water
                                    ' year and replace m_dtStrata.
                                    Dim results As DataSet = m_DataMaster.StrataDataSet(RunID, iLocationID, Me.WetlandStrataAreaID, mk_sTblStrata)
                                    Me.m_dtStrata = results.Tables(mk_sTblStrata)

                                    ' Keeps strata whose bottom is at or above ELW and whose top
                                    ' is below EHW, using the stored elevations without the
                                    ' DEMAdjustment_m that GetWetlandArea adds. Example: with ELW
                                    ' -0.5 and EHW 1.8, a 0 to 1 m stratum is kept and a 1 to 2 m
                                    ' stratum is dropped.
                                    Dim sFilter As String = MINELEV & " >= " & ELW.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND " & MAXELEV & " < " & EHW.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                    Dim dvStrata As DataView = New DataView(m_dtStrata, sFilter, "StratumNum ASC", DataViewRowState.CurrentRows)

                                    For Each drvStrata As DataRowView In dvStrata
                                        Dim stratumNumber As Integer = drvStrata.Item(STRATUMNUM)
                                        Dim stratumMaxElevM As Single = drvStrata.Item(MAXELEV)
                                        ' The top is converted to feet so it can be compared with
                                        ' Stage_FT in the filter below.
                                        stratumMaxElevFT = o_Stage.StageMtoFT(stratumMaxElevM)

                                        ' Matches this station's stage rows inside the window that
                                        ' reach or exceed the stratum top.
                                        strCriteria = "LocationID = '" & iNearestStationID.ToString & "' AND (Date >= #" & dateStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) _
                                        & "# AND Date <= #" & dateEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#) AND (Stage_FT >= " & stratumMaxElevFT.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"

                                        Dim dv As DataView = New DataView(o_Stage.STTable, strCriteria, "Date ASC", DataViewRowState.CurrentRows)
                                        ' hoursInundated is the number of matching stage rows.
                                        hoursInundated = dv.Count
                                        ' Days come from a separate DataMaster query that uses the
                                        ' same station, top elevation and window.
                                        daysInundated = Me.GetDaysInundated(iNearestStationID, stratumMaxElevFT, dateStart, dateEnd)


                                        ' Whole hours between window start and end; 2000-10-01 to
                                        ' 2001-09-30 is 364 days, or 8736 hours, so 4368 matching
                                        ' rows give 0.5. The / operator divides as Double, so a
                                        ' zero-length window gives NaN or infinity instead of an
                                        ' exception, and AddInundation stores a NaN as -9999.
                                        hoursInWindow = DateDiff(DateInterval.Hour, dateStart, dateEnd)
                                        pctInundated = CType(hoursInundated / hoursInWindow, Single)

                                        'Add values to output object
                                        With outInundation
                                            .RunID = Me.RunID
                                            .LocationID = iLocationID
                                            .Date = dateEnd
                                            .StratumNum = stratumNumber
                                            .HoursInundated = hoursInundated
                                            .DaysInundated = daysInundated
                                            .PercentInundated = pctInundated
                                        End With

                                        ' Each stratum adds one row; nothing is saved here for
                                        ' colors or rollups.
                                        out.AddInundation(outInundation)
                                        ' TW3 does not go to Outlook.

                                    Next
                                End If
                            End If
                        Next 'iWY
                    End If
                End If
            Next 'iLocation

            'Commit output for this timestep to this scenario of database
            out.WriteToDB(enumOutputType.INUNDATION)
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            Return eRUN_OUTCOME.FAILURE
        End Try
        Return eRUN_OUTCOME.SUCCESS
    End Function 'RunTW3

    ''' <summary>
    ''' Returns the first water year wholly covered from dtStart, with a water year running from Oct
    ''' 1 of the previous year to Sep 30. A start before October or on Oct 1 gives the next year;
    ''' 2000-05-03 and 2000-10-01 give 2001, while 2000-10-15 gives 2002.
    ''' </summary>
    Private Function GetStartWY(dtStart As Date) As Integer
        'if before oct 1 then return iocts year else return next iocts year
        If dtStart.Month < 10 Or (dtStart.Month = 10 And dtStart.Day = 1) Then
            Return dtStart.Year + 1
        Else
            Return dtStart.Year + 2
        End If
    End Function 'GetStartWY

    ''' <summary>
    ''' Returns the last water year wholly covered up to dtEnd: an end on Sep 30 or later in the
    ''' year gives that year, so 2010-09-30 and 2010-12-31 give 2010, while 2010-09-29 gives 2009.
    ''' </summary>
    Private Function GetEndWY(dtEnd As Date) As Integer
        'if after sep 30 then return oscts year else return last ioscts year
        If dtEnd.Month > 9 Or (dtEnd.Month = 9 And dtEnd.Day = 30) Then
            Return dtEnd.Year
        Else
            Return dtEnd.Year - 1
        End If
    End Function 'GetEndWY

    'Get wetland area meeting criteria
    Private Function GetWetlandArea(ByVal iLocationID As Integer) As Single
        ' Sums the area of each stratum of the location whose DEM-adjusted bottom is at or above
        ' MTL and whose top is at or below EHW, so MTL and EHW must already hold the current
        ' window's values. Example: with an adjustment of 0.1, a 0.5 to 0.7 m stratum becomes 0.6
        ' to 0.8 and counts when MTL is 0.55 and EHW is 1.0. With no strata the result is 0.
        GetWetlandArea = 0

        Dim dblStrataLowerElev_m As Single
        Dim dblStrataUpperElev_m As Single
        Dim dblStrataArea_m2 As Single
        Dim iCounter As Integer
        Dim dblStrataAreaSum As Single
        ' Replaces m_dtStrata with this location's strata.
        Dim results As DataSet = m_DataMaster.StrataDataSet(RunID, iLocationID, Me.WetlandStrataAreaID, mk_sTblStrata)
        Me.m_dtStrata = results.Tables(mk_sTblStrata)

        'Loop through all strata and check if strata elevation (Zone Z) >= MTL (MTL in zone z) and less than ehw (ehw in zone z)
        'If so, Add the strata area to the wetland total area
        iCounter = 0
        dblStrataAreaSum = 0
        Do While iCounter < m_dtStrata.Rows.Count
            ' Both bounds are shifted by the same adjustment before the test, so a stratum keeps
            ' its height.
            dblStrataLowerElev_m = CSng(m_dtStrata.Rows(iCounter).Item(MINELEV)) + CSng(m_DEMAdjustment_m)
            dblStrataUpperElev_m = CSng(m_dtStrata.Rows(iCounter).Item(MAXELEV)) + CSng(m_DEMAdjustment_m)
            dblStrataArea_m2 = m_dtStrata.Rows(iCounter).Item(AREA)
            If dblStrataLowerElev_m >= Me.MTL And dblStrataUpperElev_m <= Me.EHW Then
                dblStrataAreaSum += dblStrataArea_m2
            End If
            iCounter += 1
        Loop

        Return dblStrataAreaSum

    End Function 'GetWetlandArea

    ''' <summary>
    ''' Reads DaysInundated from row 0 of a DataMaster query; RunTW3 passes the station ID in the
    ''' iLocationID parameter. There is no Try here, so an empty result throws to the handler in
    ''' RunTW3.
    ''' </summary>
    Private Function GetDaysInundated(ByVal iLocationID As Integer, _
                                      ByVal stratamaxelevFT As Single, _
                                      ByVal dtStart As Date, _
                                      ByVal dtEnd As Date) As Integer
        Dim iDaysInundated As Integer = 0
        Dim results As DataSet = Me.DataMaster.GetTWDaysInundated(iLocationID, stratamaxelevFT, dtStart, dtEnd, "FS_TWDaysInundated")
        iDaysInundated = Convert.ToInt32(results.Tables("FS_TWDaysInundated").Rows(0).Item("DaysInundated"))
        Return iDaysInundated
    End Function 'GetDaysInundated

    ''' <summary>
    ''' Colors an area against GoodYearThreshold and BadYearThreshold: at or above the first is
    ''' Good, at or above the second is OK, any other positive value is Bad, and zero or a negative
    ''' value is NoCategory. With 1000 and 500, an area of 1200 is Good, 700 is OK, 200 is Bad and 0
    ''' is NoCategory. Only TW3 checks for NaN first and returns -9999 as the color; a PMID outside
    ''' the three returns the enum's zero value.
    ''' </summary>
    Public Function AssignAnnualCategory(ByVal sArea As Single) As MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        Select Case Me.PMID
            Case Global.DataMaster.DataMaster.enumPMID.PMID_TW1
                If sArea >= GoodYearThreshold Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good
                End If
                If sArea >= BadYearThreshold Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.OK
                End If
                ' A NaN area fails every comparison and so reaches NoCategory for TW1 and TW2.
                If sArea > 0 Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad
                Else
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.NoCategory
                End If
            Case Global.DataMaster.DataMaster.enumPMID.PMID_TW2
                If sArea >= GoodYearThreshold Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good
                End If
                If sArea >= BadYearThreshold Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.OK
                End If
                If sArea > 0 Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad
                Else
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.NoCategory
                End If
            Case Global.DataMaster.DataMaster.enumPMID.PMID_TW3
                If Single.IsNaN(sArea) Then
                    Return CType(NODATAInt, MUtilitiesGeneral.enumSummaryOut_ThresholdColors)
                ElseIf sArea >= GoodYearThreshold Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good
                ElseIf sArea >= BadYearThreshold Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.OK
                ElseIf sArea > 0 Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad
                Else
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.NoCategory
                End If
        End Select
    End Function 'AssignAnnualCategory

    ''' <summary>
    ''' Colors one location's area against thresholds from row 0 of m_dtNearestStation, so
    ''' GetWetlandNearestStationID must already have run for that location. CInt rounds the stored
    ''' values to whole numbers before the comparison. The bands match AssignAnnualCategory; a PMID
    ''' other than TW1 or TW2 returns the enum's zero value.
    ''' </summary>
    Public Function AssignAnnualSpatialCategory(ByVal sArea As Single) As MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        Dim dblThresholdSpatialGood As Single = CInt(m_dtNearestStation.Rows(0).Item(ARollGoodOkTransValue))
        Dim dblThresholdSpatialOK As Single = CInt(m_dtNearestStation.Rows(0).Item(ARollOkBadTransValue))

        Select Case Me.PMID
            Case Global.DataMaster.DataMaster.enumPMID.PMID_TW1
                If sArea >= dblThresholdSpatialGood Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good
                ElseIf sArea >= dblThresholdSpatialOK Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.OK
                ElseIf sArea > 0 Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad
                Else
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.NoCategory
                End If
            Case Global.DataMaster.DataMaster.enumPMID.PMID_TW2
                If sArea >= dblThresholdSpatialGood Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Good
                ElseIf sArea >= dblThresholdSpatialOK Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.OK
                ElseIf sArea > 0 Then
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.Bad
                Else
                    Return MUtilitiesGeneral.enumSummaryOut_ThresholdColors.NoCategory
                End If
        End Select
    End Function 'AssignAnnualSpatialCategory

    'Return the nearest station to a given location.
    Private Function GetWetlandNearestStationID(ByVal iLocationID As Integer) As Integer
        ' Looks up a location's nearest-station row, caches it in m_dtNearestStation, and returns
        ' the station ID from the column that NearestLocationType selects; HIST_STAGE also
        ' refreshes HistStart and HistEnd. For a type outside the three it returns the ID left by
        ' the previous call. Any failure, such as an empty table, returns -1 and sets both years
        ' to -1, so the observed-data year test fails for every positive year.
        Dim ds As DataSet
        Try
            ds = m_DataMaster.NearestStation(iLocationID, mk_sTblNearestStations)
            Me.m_dtNearestStation = ds.Tables(mk_sTblNearestStations)

            Select Case Me.NearestLocationType
                Case enumStationType.DSM2
                    Me.m_NearestStationID = CInt(Me.m_dtNearestStation.Rows(0).Item(DSM2StationID))
                Case enumStationType.HIST_STAGE
                    Me.m_NearestStationID = CInt(Me.m_dtNearestStation.Rows(0).Item(HistStageStnID))
                    Me.m_HistStageStart = CInt(Me.m_dtNearestStation.Rows(0).Item(HistStageStart))
                    Me.m_HistStageEnd = CInt(Me.m_dtNearestStation.Rows(0).Item(HistStageEnd))
                Case enumStationType.HIST_EC
                    Me.m_NearestStationID = CInt(Me.m_dtNearestStation.Rows(0).Item(HistECStnID))
            End Select

            Return Me.m_NearestStationID
        Catch ex As Exception
            Me.HistStart = -1
            Me.HistEnd = -1
            Return -1
        End Try

    End Function 'GetWetlandNearestStationID
#End Region 'Private Functions

#Region "Public Properties"

    ''' <summary>
    ''' The strata table last loaded, for whichever location GetWetlandArea or RunTW3 handled most
    ''' recently.
    ''' </summary>
    Protected ReadOnly Property WetlandStrata() As DataTable
        Get
            Return Me.m_dtStrata
        End Get
    End Property

    ''' <summary>
    ''' Set by the run routines from stage converted to metres; read by GetWetlandArea and by the
    ''' strata filter in RunTW3.
    ''' </summary>
    Public Property EHW() As Single
        Get
            Return Me.m_EHW
        End Get
        Set(ByVal Value As Single)
            Me.m_EHW = Value
        End Set
    End Property

    ''' <summary>
    ''' The window's mean stage in metres; GetWetlandArea uses it as the lower bound for strata.
    ''' </summary>
    Public Property MTL() As Single
        Get
            Return Me.m_MTL
        End Get
        Set(ByVal Value As Single)
            Me.m_MTL = Value
        End Set
    End Property
    ''' <summary>
    ''' The converted EC average for the current window, or -9999 when the window has no EC rows.
    ''' </summary>
    Public Property AvgSalinity() As Single
        Get
            Return m_AvgSalinity
        End Get
        Set(ByVal Value As Single)
            m_AvgSalinity = Value
        End Set
    End Property

    Public Property ELW() As Single
        Get
            Return Me.m_ELW
        End Get
        Set(ByVal Value As Single)
            Me.m_ELW = Value
        End Set
    End Property

    Public Property TWDataInstanceID() As Integer
        Get
            Return m_TWDataInstanceID
        End Get
        Set(ByVal Value As Integer)
            m_TWDataInstanceID = Value
        End Set
    End Property

    Public Property TW1ThresholdID() As Integer
        Get
            Return m_TW1ThresholdID
        End Get
        Set(ByVal Value As Integer)
            m_TW1ThresholdID = Value
        End Set
    End Property

    Public Property TW2ThresholdID() As Integer
        Get
            Return m_TW2ThresholdID
        End Get
        Set(ByVal Value As Integer)
            m_TW2ThresholdID = Value
        End Set
    End Property

    Public Property TW3ThresholdID() As Integer
        Get
            Return m_TW3ThresholdID
        End Get
        Set(ByVal Value As Integer)
            m_TW3ThresholdID = Value
        End Set
    End Property

    ''' <summary>
    ''' Metres added to both strata elevations in GetWetlandArea, but not in the strata filter in
    ''' RunTW3.
    ''' </summary>
    Public ReadOnly Property DEMAdjustment_m() As Double
        Get
            Return Me.m_DEMAdjustment_m
        End Get
    End Property

    ''' <summary>
    ''' Shares its field with the value Run loads from the threshold set, so setting it changes the
    ''' next AssignAnnualCategory result.
    ''' </summary>
    Public Property GoodYearThreshold() As Integer
        Get
            Return Me.m_TWARollGoodOKTransValue
        End Get
        Set(ByVal Value As Integer)
            Me.m_TWARollGoodOKTransValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Lower band edge for the annual color: areas at or above it, and below GoodYearThreshold, are
    ''' OK.
    ''' </summary>
    Public Property BadYearThreshold() As Integer
        Get
            Return Me.m_TWARollOKBadTransValue
        End Get
        Set(ByVal Value As Integer)
            Me.m_TWARollOKBadTransValue = Value
        End Set
    End Property

    Public Property WetlandStrataAreaID() As Integer
        Get
            Return Me.m_WetlandStrataAreaID
        End Get
        Set(ByVal Value As Integer)
            Me.m_WetlandStrataAreaID = Value
        End Set
    End Property

    Public Property StrataHeight() As Single
        Get
            Return Me.m_StrataHeight
        End Get
        Set(ByVal Value As Single)
            Me.m_StrataHeight = Value
        End Set
    End Property

    Public Property AreaStart() As Date
        Get
            Return m_AreaStart
        End Get
        Set(ByVal Value As Date)
            m_AreaStart = Value
        End Set
    End Property

    Public Property AreaEnd() As Date
        Get
            Return m_AreaEnd
        End Get
        Set(ByVal Value As Date)
            Me.m_AreaEnd = Value
        End Set
    End Property

    Public Property InundationStart() As Date
        Get
            Return Me.m_InundationStart
        End Get
        Set(ByVal Value As Date)
            Me.m_InundationStart = Value
        End Set
    End Property

    Public Property InundationEnd() As Date
        Get
            Return Me.m_InundationEnd
        End Get
        Set(ByVal Value As Date)
            Me.m_InundationEnd = Value
        End Set
    End Property

    ''' <summary>
    ''' The ID last returned by a successful GetWetlandNearestStationID; a failed lookup returns -1
    ''' without changing it.
    ''' </summary>
    Public Property NearestStationID() As Integer
        Get
            Return Me.m_NearestStationID
        End Get
        Set(ByVal Value As Integer)
            Me.m_NearestStationID = Value
        End Set
    End Property
    ''' <summary>
    ''' With HistEnd, bounds the water years processed when IsUsingObservedData is True; both are -1
    ''' after a failed station lookup.
    ''' </summary>
    Public Property HistStart() As Integer
        Get
            Return Me.m_HistStageStart
        End Get
        Set(ByVal Value As Integer)
            Me.m_HistStageStart = Value
        End Set
    End Property

    Public Property HistEnd() As Integer
        Get
            Return Me.m_HistStageEnd
        End Get
        Set(ByVal Value As Integer)
            Me.m_HistStageEnd = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores an enumStationType as Integer.
    ''' </summary>
    Public Property NearestLocationType() As Integer
        Get
            Return Me.m_NearestLocationType
        End Get
        Set(ByVal Value As Integer)
            Me.m_NearestLocationType = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by every run routine to choose the station type and whether years are limited to the
    ''' historical range.
    ''' </summary>
    Public Property IsUsingObservedData() As Boolean
        Get
            Return Me.m_IsUsingObservedData
        End Get
        Set(ByVal Value As Boolean)
            Me.m_IsUsingObservedData = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the message to be displayed when this model starts
    ''' </summary>
    ''' <value></value>
    ''' <returns>The message when this model starts</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running Tidal Wetlands Model..."
        End Get
    End Property

    ''' <summary>
    ''' Returns the message to be displayed when this model ends
    ''' </summary>
    ''' <value></value>
    ''' <returns>The message when this model ends</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Tidal Wetlands Model finished"
        End Get
    End Property
#End Region 'Public Properties


#Region "IDisposable Support"
    ''' <summary>
    ''' Dispose(Boolean) only sets this flag; the class releases nothing itself, so a repeated call
    ''' has no further effect.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region 'IDisposable Support

End Class 'CTidalWetlands
