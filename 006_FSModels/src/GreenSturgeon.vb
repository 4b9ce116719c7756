' Runs a yearly green sturgeon egg temperature hazard model. For each water year it builds a daily
' water temperature series at each configured river location and turns each day's temperature into
' a mortality that rises between a low and a high threshold. Each spawning day's mortality is the
' mean over the EGG_PERIOD days its eggs spend in the stream, weighted by the spawning proportions
' in the timing table. The constructor loads settings, timing and locations; Run drives the helper
' methods, writes daily rows once per year through GreenSturgeonEggHazardOutput and rolls a yearly
' category up through Threshold_RollupMgr.
Imports DataMaster.DataMaster.ModelName
Public Class GreenSturgeon
    Inherits CFSBase
    Implements FSModels.IFSModel
    Implements IDisposable

    ''' <summary>
    ''' Days the eggs of one spawning day stay in the stream. It sets the averaging window for each
    ''' day's mortality and how many days the thermograph must reach past ModelEndDate.
    ''' </summary>
    Private Const EGG_PERIOD As Integer = 14

#Region "Class Level Variables"

    ''' <summary>
    ''' Set by CleanUp so that repeated Dispose calls only clear references once.
    ''' </summary>
    Private disposed As Boolean = False
    Private m_DM As DataMasterFSModels
    ''' <summary>
    ''' Water temperature source passed in by the caller. Run reads its Tables(1) for location
    ''' lookup, its Tables(0) for daily temperatures, and its unit setting for Fahrenheit
    ''' conversion.
    ''' </summary>
    Private o_WaterTemp As PhysicalModels.WaterTemperature
    Private m_RunID As Integer
    Private m_GreenSturgeonID As Integer
    Private m_PMID As DataMaster.DataMaster.enumPMID
    ''' <summary>
    ''' Hazard threshold key passed to Threshold_RollupMgr and recorded in the scenario details.
    ''' </summary>
    Private m_ThreshEggHazardID As Integer
    ''' <summary>
    ''' Temperature at or below which CalculateDailyMortality gives no mortality; together with
    ''' m_HighThresholdTemperature it bounds the linear ramp.
    ''' </summary>
    Private m_LowThresholdTemperature As Single
    Private m_HighThresholdTemperature As Single
    ''' <summary>
    ''' Annual survival cut-offs used by AssignAnnualCategory: above the high one is HIGHORSUCCESS,
    ''' above the low one MEDIUMORPROBLEM, otherwise LOWORFAILURE.
    ''' </summary>
    Private m_ALowThresholdSurvival As Single
    Private m_AHighThresholdSurvival As Single
    ''' <summary>
    ''' Copy of the timing rows (StartDate, EndDate, Proportion, DataInstanceID). Run takes the
    ''' first row's StartDate and the last row's EndDate, so the rows are read as stored in date
    ''' order.
    ''' </summary>
    Private m_Timing As DataTable
    ''' <summary>
    ''' Copy of the location rows; each row gives a location ID, a river mile "RM" and a river mile
    ''' tolerance, and becomes one column of the yearly mortality grid.
    ''' </summary>
    Private m_Location As DataTable
    Private oWaterYear As Int32()
    Private m_dsGreenSturgeonOutput As DataSet
    ''' <summary>
    ''' Day window of the current water year, set by SetModelStartEndDates and read by Run and
    ''' MakeThermograph.
    ''' </summary>
    Private m_ModelStartDate As DateTime
    Private m_ModelEndDate As DateTime

#End Region

    Enum eRUN_OUTCOME
        SUCCESS = 765
        FAILURE = 234
    End Enum
    Enum enumNeedsInterpolation
        NO = 1
        YES = 2
    End Enum

#Region "Constructor"
    ''' <summary>
    ''' Loads the green sturgeon settings, timing and location tables for iGreenSturgeonID, keeps
    ''' copies of timing and locations, and records the thresholds and timing instance in the
    ''' scenario details. Any exception is logged and not rethrown, so a failed load leaves the
    ''' thresholds at zero and the tables unset.
    ''' </summary>
    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As Date, ByVal dateSimEnd As Date, _
     ByVal iGreenSturgeonID As Integer, ByRef oWaterTempsIn As PhysicalModels.WaterTemperature, _
     ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, Global.DataMaster.DataMaster.enumPMID.GreenSturgeon, dtScenarioDetails)
        Try
            Me.GreenSturgeonID = iGreenSturgeonID
            Dim dsS As DataSet = Me.DataMaster.GetGreenSturgeonSettings(iGreenSturgeonID, "FS_GreenSturgeonSettings", "FS_GreenSturgeonTiming", "FS_GreenSturgeonLocations")
            Dim bErr As Boolean = False
            ' Checks the three returned tables for rows, but the reads below still index row 0
            ' directly, so an empty table raises an exception handled by the Catch.
            For n As Integer = 0 To 2
                If dsS.Tables(n).Rows.Count < 1 Then
                    bErr = True
                End If
            Next

            ' Only the first settings row is used; its PMID keys the temperature thresholds
            ' written to the scenario details below.
            Dim ThresholdsForTemperatureKeyPMID As Integer = CInt(dsS.Tables("FS_GreenSturgeonSettings").Rows(0)(mk_sColPMID))
            Me.ThreshEggHazardID = CInt(dsS.Tables("FS_GreenSturgeonSettings").Rows(0)("ThreshEggHazardID"))
            Me.LowThresholdTemperature = CSng(dsS.Tables("FS_GreenSturgeonSettings").Rows(0)("LowThreshold"))
            Me.HighThresholdTemperature = CSng(dsS.Tables("FS_GreenSturgeonSettings").Rows(0)("HighThreshold"))
            Me.AHighThresholdSurvival = CSng(dsS.Tables("FS_GreenSturgeonSettings").Rows(0)("AHighThreshold"))
            Me.ALowThresholdSurvival = CSng(dsS.Tables("FS_GreenSturgeonSettings").Rows(0)("ALowThreshold"))
            ' Copies detach the tables from dsS, which is disposed at the end of the constructor.
            Me.Timing = dsS.Tables("FS_GreenSturgeonTiming").Copy
            ' The first timing row's DataInstanceID identifies the timing data recorded in the
            ' scenario details.
            Dim iGSturgeonTimingPMValue As Integer = CInt(Me.Timing.Rows(0)("DataInstanceID"))
            Me.Location = dsS.Tables("FS_GreenSturgeonLocations").Copy
            Me.o_WaterTemp = oWaterTempsIn
            ' Two scenario detail records are written: the threshold key with the timing instance,
            ' then the hazard threshold ID under the GreenSturgeon PMID.
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, ThresholdsForTemperatureKeyPMID, 1, iGSturgeonTimingPMValue, True, False)
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, Global.DataMaster.DataMaster.enumPMID.GreenSturgeon, Global.DataMaster.DataMaster.enumMetaDataType.eHazardThresholds, Me.ThreshEggHazardID, False, True)


            dsS.Dispose()
            dsS = Nothing
        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
           Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#Region "Public Properties"
    Public Property GreenSturgeonID() As Integer
        Get
            Return Me.m_GreenSturgeonID
        End Get
        Set(ByVal value As Integer)
            Me.m_GreenSturgeonID = value
        End Set
    End Property

    Public Property ThreshEggHazardID() As Integer
        Get
            Return Me.m_ThreshEggHazardID
        End Get
        Set(ByVal value As Integer)
            Me.m_ThreshEggHazardID = value
        End Set
    End Property

    Public Property HighThresholdTemperature() As Single
        Get
            Return Me.m_HighThresholdTemperature
        End Get
        Set(ByVal value As Single)
            Me.m_HighThresholdTemperature = value
        End Set
    End Property

    Public Property LowThresholdTemperature() As Single
        Get
            Return Me.m_LowThresholdTemperature
        End Get
        Set(ByVal value As Single)
            Me.m_LowThresholdTemperature = value
        End Set
    End Property

    Public Property AHighThresholdSurvival() As Single
        Get
            Return Me.m_AHighThresholdSurvival
        End Get
        Set(ByVal value As Single)
            Me.m_AHighThresholdSurvival = value
        End Set
    End Property

    Public Property ALowThresholdSurvival() As Single
        Get
            Return Me.m_ALowThresholdSurvival
        End Get
        Set(ByVal value As Single)
            Me.m_ALowThresholdSurvival = value
        End Set
    End Property
    Public Property ModelStartDate() As DateTime
        Get
            Return Me.m_ModelStartDate
        End Get
        Set(ByVal value As DateTime)
            Me.m_ModelStartDate = value
        End Set
    End Property

    Public Property ModelEndDate() As DateTime
        Get
            Return Me.m_ModelEndDate
        End Get
        Set(ByVal value As DateTime)
            Me.m_ModelEndDate = value
        End Set
    End Property


    Public Property Timing() As DataTable
        Get
            Return Me.m_Timing
        End Get
        Set(ByVal value As DataTable)
            Me.m_Timing = value
        End Set
    End Property

    Public Property Location() As DataTable
        Get
            Return Me.m_Location
        End Get
        Set(ByVal value As DataTable)
            Me.m_Location = value
        End Set
    End Property

    Public Property WaterYearObject() As Int32()
        Get
            Return Me.oWaterYear
        End Get
        Set(ByVal value As Int32())
            Me.oWaterYear = value
        End Set
    End Property

    Public Property GreenSturgeonOutput() As DataSet
        Get
            Return Me.m_dsGreenSturgeonOutput
        End Get
        Set(ByVal value As DataSet)
            Me.m_dsGreenSturgeonOutput = value
        End Set
    End Property


    Public ReadOnly Property StartMessage() As String _
       Implements FSModels.IFSModel.StartMessage
        Get
            Return "Running Green Sturgeon Model..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String _
       Implements FSModels.IFSModel.EndMessage
        Get
            Return "Green Sturgeon Model Finished."
        End Get
    End Property

#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Runs the model for each water year from the year after SimStart through SimEnd's year and
    ''' returns SUCCESS only if every year completes. A failure anywhere is logged and returns
    ''' FAILURE; years already written stay written.
    ''' </summary>
    Public Function Run() As CFSBase.eRUN_OUTCOME _
       Implements FSModels.IFSModel.Run
        Dim oOutGS As New GreenSturgeonEggHazardOutput(Me.DataMaster)
        Dim oT As New Threshold_RollupMgr(Me.ThreshEggHazardID, Me.DataMaster)
        Run = CFSBase.eRUN_OUTCOME.FAILURE
        Dim fOneDayMortality As Single
        Dim arrDayWeights, ThermoWt As Single()
        Dim arrDays, arrTempTimes As DateTime()
        Dim arrMortality_Annual(,) As Single = Nothing
        Dim dateTimingStart As DateTime
        Dim dateTimingEnd As DateTime
        Dim dateEggInStream As DateTime
        Dim dateEggOutOfStream As DateTime
        Dim dateEggStartThisYear As DateTime
        Dim dateEggEndThisYear As DateTime
        Dim iNumModelDays As Integer
        Dim bestLocation As DataMaster.MLocation.Location
        Dim dValAnnualSurvival As Single
        Dim sThermographThisYear() As Single
        Dim dateTempTimesThisYear As DateTime
        ' Water years are named by their ending year. For example, a simulation starting in year Y
        ' and ending in Y+3 covers water years Y+1 to Y+3.
        Dim iModelStartYear As Integer = Me.SimStart.Year + 1
        Dim iModelEndYear As Integer = Me.SimEnd.Year
        Dim eAnnualColor As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable
        Dim iLocationID As Integer
        Dim iNumMissingTempDays As Integer
        'Phase 1: 
        'Get first and last days of timing
        'loop water years between those dates
        '     Get locations
        '     loop through locations
        '   call CalculateDailyMortality()
        '       put results into arrays
        'Phase 2:
        '   call CalculateAnnualSurvival on arrays of dailysurvival and Weights
        Try
            ' Called once before any year is processed, so it runs even when the checks below end
            ' the run early.
            CFSBase.m_DataMaster.GSturgeonDelete(Me.RunID, Me.PMID)
            ' At least two water years are needed. If SimEnd's year is only one past SimStart's,
            ' start and end water years match, the difference is 0, and the run fails with no
            ' output.
            If Me.Location.Rows.Count < 1 Or Me.Timing.Rows.Count < 1 Or iModelEndYear - iModelStartYear < 1 Then
                Run = CFSBase.eRUN_OUTCOME.FAILURE   'No results to roll-up.
                Exit Function
            End If
            dateTimingStart = CDate(Me.Timing.Rows(0)("StartDate"))
            dateTimingEnd = CDate(Me.Timing.Rows(Me.Timing.Rows.Count - 1)("EndDate"))
            '-----------------------------Day 1 of Phase 1------------------------------
            For iWY = iModelStartYear To iModelEndYear
                ' The output table is cleared each year because WriteToDB sends the whole table;
                ' rows left from the previous year would be written again.
                Call oOutGS.OutputDataSet.Tables(0).Clear()
                ' A water year runs from October 1 of the prior calendar year to September 30 of
                ' iWY; this span is clipped against the spawning window.
                dateEggInStream = DateSerial(iWY - 1, 10, 1)
                dateEggOutOfStream = DateSerial(iWY, 9, 30)
                ' The timing window's month and day are moved into iWY, so every year uses the
                ' same calendar span.
                dateEggStartThisYear = DateSerial(iWY, Month(dateTimingStart), Day(dateTimingStart))
                dateEggEndThisYear = DateSerial(iWY, Month(dateTimingEnd), Day(dateTimingEnd))
                ' Inclusive day count. For example, a 45-day timing window gives iNumModelDays 45
                ' and mortality rows 0 to 44.
                iNumModelDays = CShort(DateDiff(DateInterval.Day, dateEggStartThisYear, dateEggEndThisYear)) + 1
                ' Rows are spawning days and columns are locations. Cells start as NaN so a
                ' location with no usable temperatures stays NaN and CalculateAnnualSurvival skips
                ' it.
                ReDim arrMortality_Annual(0 To iNumModelDays - 1, 0 To Me.Location.Rows.Count - 1)
                For iRow = 0 To iNumModelDays - 1
                    For iCol = 0 To Me.Location.Rows.Count - 1
                        arrMortality_Annual(iRow, iCol) = Single.NaN
                    Next
                Next
                '-----------------------------Day 2 of Phase 1------------------------------
                Call Me.SetModelStartEndDates(dateEggInStream, dateEggOutOfStream, _
                                     dateEggStartThisYear, dateEggEndThisYear, iWY)
                ' The thermograph runs EGG_PERIOD days past the last spawning day so eggs laid on
                ' that day have temperatures for their whole stay. With 45 spawning days it holds
                ' 59 days.
                dateTempTimesThisYear = DateAdd(DateInterval.Day, EGG_PERIOD, Me.ModelEndDate)
                For iCol2 = 0 To Me.Location.Rows.Count - 1
                    iLocationID = CInt(Me.Location.Rows(iCol2)(mk_sColLocationID))
                    Dim rm As Single = CSng(Me.Location.Rows(iCol2)("RM"))
                    Dim rmTolerance As Single = CSng(Me.Location.Rows(iCol2)(mk_sColRMTolerance))
                    ' Searches the temperature locations in Tables(1) around the river mile within
                    ' its tolerance. An exact match gives BestLocID; otherwise the upstream and
                    ' downstream neighbours are used for interpolation.
                    bestLocation = Global.DataMaster.MLocation.BestLocationForFS(Global.DataMaster.MLocation.enumLookDirection.UPSTREAM, rm, rm, _
                                   Me.o_WaterTemp.WaterTemperatures.Tables(1), rmTolerance)
                    If Not bestLocation.BestLocID = Global.DataMaster.MUtilitiesGeneral.enumExists.NO Then
                        sThermographThisYear = Me.MakeThermograph(GreenSturgeon.enumNeedsInterpolation.NO, bestLocation, iWY, Me.ModelStartDate, _
                                                                  dateTempTimesThisYear, Me.o_WaterTemp.WaterTemperatures, arrTempTimes)
                    ElseIf bestLocation.arrBestLocIDs(0) = Global.DataMaster.MUtilitiesGeneral.enumExists.NO Then
                        sThermographThisYear = Me.MakeThermograph(GreenSturgeon.enumNeedsInterpolation.YES, bestLocation, iWY, Me.ModelStartDate, _
                                                                  dateTempTimesThisYear, Me.o_WaterTemp.WaterTemperatures, arrTempTimes)
                    End If
                    ' Weights depend only on the timing table and the date series, which start at
                    ' ModelStartDate for every location, so each location gets the same weights.
                    arrDayWeights = Me.MakeDayWeights(Me.Timing, arrTempTimes)
                    '---------------------------------------------------
                    iNumMissingTempDays = 0
                    ' Counts missing days; a location whose whole thermograph is NaN gets no
                    ' output rows and keeps its NaN column.
                    For iTemp = 0 To sThermographThisYear.Length - 1
                        If Single.IsNaN(sThermographThisYear(iTemp)) Then iNumMissingTempDays = iNumMissingTempDays + 1
                    Next
                    If iNumMissingTempDays < sThermographThisYear.Length Then

                        'Rare case specific to 2007: NOTE:  If the thermograph is all NA, skip mortality calcula!
                        If Me.o_WaterTemp.MyUnitsAre = PhysicalModels.WaterTemperature.enumTEMPERATURE_UNITS.F_FAHRENHEIT Then
                            For iTempCon = 0 To sThermographThisYear.Length - 1
                                sThermographThisYear(iTempCon) = Me.o_WaterTemp.FahrenheitToCELSIUS(sThermographThisYear(iTempCon))
                            Next
                        End If
                        For iRowOut = 0 To iNumModelDays - 1
                            ' The eggs of day iRowOut spend the EGG_PERIOD days from it in the
                            ' stream, each day a like share of their incubation, so their mortality
                            ' is the mean of those days' mortalities.
                            fOneDayMortality = 0
                            ' Window for spawning day iRowOut is thermograph days iRowOut to
                            ' iRowOut+13. The last spawning day (44 of 45) reads up to index 57,
                            ' within the 59-day thermograph. A NaN day makes the whole mean NaN,
                            ' because CalculateDailyMortality passes NaN through.
                            For iModelDay = iRowOut To iRowOut + EGG_PERIOD - 1
                                fOneDayMortality = fOneDayMortality + Me.CalculateDailyMortality(sThermographThisYear(iModelDay)) / EGG_PERIOD
                            Next
                            arrMortality_Annual(iRowOut, iCol2) = fOneDayMortality
                        Next
                        ' One structure is reused for every row; Add copies its fields into a new
                        ' DataRow each time, so later changes do not touch rows already added.
                        Dim oItem As GreenSturgeon.FSOut_GreenSturgeonEggHazard
                        oItem.RunID = Me.RunID
                        oItem.LocationID = iLocationID
                        Dim fCumulativeMortality As Single = 0
                        For iModelDay = 0 To iNumModelDays - 1
                            oItem.Date = arrTempTimes(iModelDay)
                            oItem.WaterTemperature = sThermographThisYear(iModelDay)
                            ' Colour uses survival, one minus the averaged mortality; a NaN
                            ' mortality falls to LOWORFAILURE in AssignDailyCategory.
                            oItem.ColorID = Me.AssignDailyCategory(1 - arrMortality_Annual(iModelDay, iCol2))
                            oItem.Weight = arrDayWeights(iModelDay)
                            oItem.DailyMortality = arrMortality_Annual(iModelDay, iCol2)
                            ' Running total of weighted mortality across spawning days. For
                            ' example, mortalities 0.2 and 0.4 with weights 0.03 each give 0.006,
                            ' then 0.018.
                            fCumulativeMortality = fCumulativeMortality + (arrMortality_Annual(iModelDay, iCol2) * arrDayWeights(iModelDay))
                            oItem.CumulativeMortality = fCumulativeMortality
                            Call oOutGS.Add(oItem)
                        Next

                        'the WaterTemps are less than 14-days, write frozen daily output for 14-days.

                        For iModelDay = iNumModelDays To iNumModelDays + EGG_PERIOD - 1
                            oItem.Date = arrTempTimes(iModelDay)
                            oItem.WaterTemperature = sThermographThisYear(iModelDay)
                            oItem.ColorID = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable
                            oItem.Weight = 0
                            oItem.DailyMortality = Nothing
                            oItem.CumulativeMortality = Nothing
                            Call oOutGS.Add(oItem)
                        Next
                    End If
                Next
                ' Writes all locations for this water year in one call; its status is not checked.
                oOutGS.WriteToDB()
                ' Uses the weights of the last location processed, which match every location
                ' because all share the same dates.
                dValAnnualSurvival = CalculateAnnualSurvival(arrMortality_Annual, arrDayWeights)
                ' CalculateAnnualSurvival returns a weighted mortality, so one minus it is the
                ' survival that is categorised. A NaN result stays NaN and maps to not applicable.
                eAnnualColor = Me.AssignAnnualCategory(1 - dValAnnualSurvival)
                oT.AnnualRollup(Me.RunID, Threshold_RollupMgr.enumFSModelIs.GSturgeon, eAnnualColor, iWY, Nothing)
            Next
            Run = CFSBase.eRUN_OUTCOME.SUCCESS
        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                 Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Run = CFSBase.eRUN_OUTCOME.FAILURE
        End Try

    End Function

    ''' <summary>
    ''' Maps a temperature to a daily mortality that is 0 below the low threshold, 1 above the high
    ''' threshold and linear in between. For example, with thresholds 14 and 20, 17 degrees gives
    ''' survival 1 - 3/6 = 0.5 and mortality 0.5. NaN fails both comparisons and reaches the linear
    ''' case, so it comes back as NaN. A temperature equal to a threshold also takes the linear case
    ''' and gives 0 or 1 there. The argument is ByRef but not changed.
    ''' </summary>
    Private Function CalculateDailyMortality(ByRef WT As Single) As Single
        Dim fCumDailySurvival As Single = Nothing
        Select Case WT
            Case Is < Me.LowThresholdTemperature
                fCumDailySurvival = 1
            Case Is > Me.HighThresholdTemperature
                fCumDailySurvival = 0
            Case Else
                fCumDailySurvival = 1 - ((WT - Me.LowThresholdTemperature) / (Me.HighThresholdTemperature - Me.LowThresholdTemperature))
        End Select
        CalculateDailyMortality = 1 - fCumDailySurvival
    End Function

    ''' <summary>
    ''' A NaN argument is caught first because NaN fails every comparison and would otherwise land
    ''' in LOWORFAILURE. The cut-offs are strict, so survival exactly at AHighThresholdSurvival is
    ''' only MEDIUMORPROBLEM.
    ''' </summary>
    Private Function AssignAnnualCategory(ByRef sAnnualSurvival As Single) As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        If Single.IsNaN(sAnnualSurvival) Then
            AssignAnnualCategory = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable
        Else
            Select Case sAnnualSurvival
                Case Is > Me.AHighThresholdSurvival
                    AssignAnnualCategory = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.HIGHORSUCCESS
                Case Is > Me.ALowThresholdSurvival
                    AssignAnnualCategory = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.MEDIUMORPROBLEM
                Case Else
                    AssignAnnualCategory = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.LOWORFAILURE
            End Select
        End If
    End Function

    ''' <summary>
    ''' For each location column, sums mortality times day weight over the non-NaN days, divides by
    ''' the number of locations, and adds the results, giving the mean weighted mortality across
    ''' locations. For example, two columns summing to 0.2 and 0.4 give 0.1 + 0.2 = 0.3. An all-NaN
    ''' column adds 0 but still counts in the divisor.
    ''' </summary>
    Private Function CalculateAnnualSurvival(ByRef DailyMortality(,) As Single, ByRef arrDayWeights() As Single) As Single
        Dim iRowW, iColL, iRowWidth, iColLength, iRowLength, numRows As Integer
        Dim SpeciesSurvival As Double = 0
        Dim dSurvivalTotal As Double = 0
        Dim dayMortality As Double
        Try
            iColLength = DailyMortality.GetUpperBound(1)
            iRowWidth = DailyMortality.GetLength(1)
            ' GetUpperBound gives the last index, so the loops below run inclusive of it.
            iRowLength = DailyMortality.GetUpperBound(0)
            numRows = 0
            For iColL = 0 To iColLength
                dayMortality = 0
                For iRowW = 0 To iRowLength
                    If Single.IsNaN(DailyMortality(iRowW, iColL)) Then
                        numRows = numRows + 1
                    Else
                        dayMortality = dayMortality + (DailyMortality(iRowW, iColL) * arrDayWeights(iRowW))
                    End If
                Next
                dSurvivalTotal = dSurvivalTotal + (dayMortality / iRowWidth)
            Next
            ' NaN is returned only when every cell of the grid is NaN, meaning no location had
            ' usable temperatures.
            If numRows = DailyMortality.Length Then Return Single.NaN
            ' Rounded to three decimals before categorising; on an exception -9999 is returned
            ' instead.
            CalculateAnnualSurvival = CSng(Math.Round(dSurvivalTotal, 3))
        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
             Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            CalculateAnnualSurvival = -9999
        End Try

    End Function
    ''' <summary>
    ''' Fixed daily bands on survival: above 0.95 HIGHORSUCCESS, above 0.9 MEDIUMORPROBLEM, else
    ''' LOWORFAILURE. NaN fails both tests and lands in LOWORFAILURE.
    ''' </summary>
    Private Function AssignDailyCategory(ByVal dCumulativeDailySurvival As Double) As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        Select Case dCumulativeDailySurvival
            Case Is > 0.95
                AssignDailyCategory = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.HIGHORSUCCESS
            Case Is > 0.9
                AssignDailyCategory = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.MEDIUMORPROBLEM
            Case Else
                AssignDailyCategory = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.LOWORFAILURE
        End Select
    End Function
    ''' <summary>
    ''' Gives each date in arrDatesReturned the share of spawning that timing row assigns to that
    ''' day: the row's Proportion spread evenly over its inclusive day count. For example,
    ''' Proportion 0.3 over a 10-day row gives 0.03 a day. Dates outside every row keep the default
    ''' 0. On an exception the partly filled array is returned.
    ''' </summary>
    Private Function MakeDayWeights(ByRef Timing As DataTable, ByRef arrDatesReturned() As DateTime) As Single()
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim daysEggs() As Single = New Single(Timing.Rows.Count - 1) {}
        Dim dtStartEgg() As DateTime = New DateTime(Timing.Rows.Count - 1) {}
        Dim dtEndEgg() As DateTime = New DateTime(Timing.Rows.Count - 1) {}
        Dim arrDayWeights() As Single = New Single(arrDatesReturned.Length - 1) {}
        Dim sReturnDayWeights() As Single
        Dim thisRow As DataRow
        Try
            i = 0
            For Each thisRow In Timing.Rows
                ' Row ranges are moved into the year of the first returned date, so a row whose
                ' range crosses into the next calendar year would not match dates after the year
                ' change.
                dtStartEgg(i) = DateSerial(arrDatesReturned(0).Year, _
                                           CInt(CDate(thisRow("StartDate")).Month), _
                                           CInt(CDate(thisRow("StartDate")).Day))
                dtEndEgg(i) = DateSerial(arrDatesReturned(0).Year, _
                                         CInt(CDate(thisRow("EndDate")).Month), _
                                         CInt(CDate(thisRow("EndDate")).Day))
                ' The day count uses the row's own dates, not the moved ones, so the per-day share
                ' does not depend on the model year.
                daysEggs(i) = CSng(thisRow("Proportion")) / CSng(DateDiff(DateInterval.Day, CDate(thisRow("StartDate")), _
                                                                               CDate(thisRow("EndDate"))) + 1)
                i = i + 1
            Next
            For i = 0 To arrDatesReturned.Length - 1
                ' The first timing row whose range contains the date sets its weight; a date in
                ' two overlapping rows gets only the earlier row's share.
                For j = 0 To daysEggs.Length - 1
                    If arrDatesReturned(i) >= dtStartEgg(j) And arrDatesReturned(i) <= dtEndEgg(j) Then
                        arrDayWeights(i) = daysEggs(j)
                        Exit For
                    End If
                Next
            Next
            sReturnDayWeights = arrDayWeights
        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
             Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            sReturnDayWeights = arrDayWeights
        End Try
        Return sReturnDayWeights
    End Function

    ''' <summary>
    ''' Builds a daily temperature series from dtStart to dtEnd inclusive for one location and
    ''' returns its dates through arrDatesReturned2. Days with no matching row in Tables(0) are NaN.
    ''' With interpolation, upstream and downstream rows are combined at the point of interest when
    ''' both series have the same count; otherwise the longer series is used as it is. On an
    ''' exception Nothing is returned.
    ''' </summary>
    Private Function MakeThermograph(ByVal iNeedsInterpolation As GreenSturgeon.enumNeedsInterpolation, _
                                     ByVal bestLocation As DataMaster.MLocation.Location, _
                                     ByVal WaterYr As Integer, ByVal dtStart As DateTime, _
                                     ByVal dtEnd As DateTime, ByRef oTemps As DataSet, ByRef arrDatesReturned2() As DateTime) As Single()
        Dim arrDatesThermo() As DateTime = Nothing
        Dim sSetThermo() As Single = Nothing
        Dim sReturnThermograph() As Single = Nothing
        Dim sReturnThermo() As Single = Nothing
        Dim iCounter1, iCounter3, iCounterA, iCounterBTemp, nrowsUpstrData, nrowsDowntrData As Integer
        Try
            Dim strsU(8) As String
            Dim strsD(8) As String
            ' Filter strings are assembled for DataTable.Select; dates use the invariant format
            ' inside # delimiters, as Select expressions require.
            If iNeedsInterpolation = enumNeedsInterpolation.YES Then
                strsU(0) = "LocationID = '"
                strsU(1) = bestLocation.UpstrLocID.ToString()
                strsU(2) = "' AND WaterYear = '"
                strsU(3) = WaterYr.ToString()
                strsU(4) = "' AND Date >= #"
                strsU(5) = dtStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)
                strsU(6) = "# AND Date <= #"
                strsU(7) = dtEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)
                strsU(8) = "#"
                Dim rows0up() As System.Data.DataRow = oTemps.Tables(0).Select(String.Join("", strsU), "SortOrder ASC")
                nrowsUpstrData = rows0up.Length

                strsD(0) = "LocationID = '"
                strsD(1) = bestLocation.DownstrLocID.ToString()
                strsD(2) = "' AND WaterYear = '"
                strsD(3) = WaterYr.ToString()
                strsD(4) = "' AND Date >= #"
                strsD(5) = dtStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)
                strsD(6) = "# AND Date <= #"
                strsD(7) = dtEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)
                strsD(8) = "#"
                Dim rows0down() As System.Data.DataRow = oTemps.Tables(0).Select(String.Join("", strsD), "SortOrder ASC")
                nrowsDowntrData = rows0down.Length

                ' With unequal counts the rows cannot be paired day by day, so the longer series
                ' is copied without interpolation.
                If nrowsUpstrData <> nrowsDowntrData Then
                    If nrowsUpstrData > nrowsDowntrData Then
                        ReDim sSetThermo(nrowsUpstrData - 1)
                        ReDim arrDatesThermo(nrowsUpstrData - 1)
                        For iCounter1 = 0 To nrowsUpstrData - 1
                            sSetThermo(iCounter1) = CSng(rows0up(iCounter1)("WaterTemperature"))
                            arrDatesThermo(iCounter1) = CDate(rows0up(iCounter1)("Date"))
                        Next
                    ElseIf nrowsDowntrData > nrowsUpstrData Then
                        ReDim sSetThermo(nrowsDowntrData - 1)
                        ReDim arrDatesThermo(nrowsDowntrData - 1)
                        For iCounter1 = 0 To nrowsDowntrData - 1
                            sSetThermo(iCounter1) = CSng(rows0down(iCounter1)("WaterTemperature"))
                            arrDatesThermo(iCounter1) = CDate(rows0down(iCounter1)("Date"))
                        Next
                    End If
                ElseIf nrowsUpstrData = nrowsDowntrData Then
                    ReDim sSetThermo(nrowsUpstrData - 1)
                    ReDim arrDatesThermo(nrowsUpstrData - 1)
                    For iCounter1 = 0 To nrowsUpstrData - 1
                        ' Rows are paired by position after both sorts on SortOrder, so equal
                        ' counts are taken to mean matching dates. Dates come from the upstream
                        ' rows.
                        sSetThermo(iCounter1) = Global.DataMaster.MUtilitiesGeneral.Interpolate(CSng(rows0up(iCounter1)("WaterTemperature")), _
                                    CSng(rows0down(iCounter1)("WaterTemperature")), bestLocation.UpstrRM, bestLocation.DownstrRM, bestLocation.FS_RM_Interest)
                        arrDatesThermo(iCounter1) = CDate(rows0up(iCounter1)("Date"))
                    Next
                End If
                'Beyond the scope of the GS interpolation window size; no linear interpolation.
            ElseIf iNeedsInterpolation = enumNeedsInterpolation.NO Then

                strsU(0) = "LocationID = '"
                strsU(1) = bestLocation.BestLocID.ToString()
                strsU(2) = "' AND WaterYear = '"
                strsU(3) = WaterYr.ToString()
                strsU(4) = "' AND Date >= #"
                strsU(5) = dtStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)
                strsU(6) = "# AND Date <= #"
                strsU(7) = dtEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo)
                strsU(8) = "#"
                Dim rows0up() As System.Data.DataRow = oTemps.Tables(0).Select(String.Join("", strsU), "SortOrder ASC")
                ReDim sSetThermo(rows0up.Length - 1)
                ReDim arrDatesThermo(rows0up.Length - 1)
                iCounter1 = 0
                For Each drow In rows0up
                    sSetThermo(iCounter1) = CSng(drow("WaterTemperature"))
                    arrDatesThermo(iCounter1) = CDate(drow("Date"))
                    iCounter1 = iCounter1 + 1
                Next
            End If

            ' Inclusive day span of the series. For example, a 45-day egg window plus EGG_PERIOD
            ' gives dtEnd 59 days after dtStart and 60 slots.
            iCounterA = CShort(DateDiff(DateInterval.Day, dtStart, dtEnd)) + 1

            ReDim sReturnThermo(iCounterA - 1)
            ReDim arrDatesReturned2(iCounterA - 1)
            For iCounter3 = 0 To iCounterA - 1
                sReturnThermo(iCounter3) = Single.NaN
                arrDatesReturned2(iCounter3) = DateAdd(DateInterval.Day, iCounter3, dtStart)
            Next
            ' Each day takes the first row with exactly the same date; rows whose date carries a
            ' time part never match and leave that day NaN.
            For iCounter3 = 0 To iCounterA - 1
                For iCounterBTemp = 0 To arrDatesThermo.Length - 1
                    If arrDatesReturned2(iCounter3) = arrDatesThermo(iCounterBTemp) Then
                        sReturnThermo(iCounter3) = sSetThermo(iCounterBTemp)
                        Exit For
                    End If
                Next
            Next
            sReturnThermograph = sReturnThermo
        Catch ex As Exception
            sSetThermo = Nothing
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
             Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            sReturnThermograph = sSetThermo
        End Try
        Return sReturnThermograph
    End Function
    ''' <summary>
    ''' Sets ModelStartDate and ModelEndDate to the overlap of the water year window and the egg
    ''' window. If they do not overlap, both are set to the same sentinel from FromOADate(-1).
    ''' Otherwise the end is reset to the egg end in iYr, so it is not clipped to September 30. Must
    ''' run before each year's thermographs, which read these dates.
    ''' </summary>
    Private Sub SetModelStartEndDates(ByVal dtTempStart As DateTime, ByVal dtTempEnd As DateTime, _
                                 ByVal dtEggStart As DateTime, ByVal dtEggEnd As DateTime, ByVal iYr As Integer)

        Dim dtWindowEnd, dtWindowStart As DateTime
        If dtTempStart > dtEggStart Then
            dtWindowStart = dtTempStart
        Else
            dtWindowStart = dtEggStart
        End If
        If dtTempEnd < dtEggEnd Then
            dtWindowEnd = dtTempEnd
        Else
            dtWindowEnd = dtEggEnd
        End If

        If DateDiff(DateInterval.Day, dtWindowStart, dtWindowEnd) < 0 Then 'this is correcting for the rare case when the end date is before the start date and the Thermograph is all NA.
            dtWindowStart = DateTime.FromOADate(-1)
            dtWindowEnd = DateTime.FromOADate(-1)
        Else
            ' The egg end date is rebuilt from iYr's month and day and matches dtEggEnd when it is
            ' passed from Run.
            dtWindowEnd = DateSerial(iYr, Month(dtEggEnd), Day(dtEggEnd))
        End If
        Me.ModelStartDate = dtWindowStart
        Me.ModelEndDate = dtWindowEnd

    End Sub

#End Region

#Region "MODEL Specific DataSet, FSOut_GreenSturgeon"
    ''' <summary>
    ''' Collects one water year's daily output rows in a DataSet whose structure comes from the data
    ''' layer and saves them in one call. Run clears its first table between years.
    ''' </summary>
    Private Class GreenSturgeonEggHazardOutput
        Private m_DM As DataMasterFSModels
        Private m_dsGreenSturgeonEggHazard As DataSet
        Public Sub New(ByRef myDM As DataMasterFSModels)
            Try
                Me.m_DM = myDM
                ' A failure here is logged only, leaving the DataSet unset so later Add calls fail
                ' and are logged in turn.
                Me.m_dsGreenSturgeonEggHazard = Me.DataMaster.GetGreenSturgeonOutputDSstructure("FSOut_GreenSturgeon")
            Catch ex As Exception
                Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                    Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return Me.m_DM
            End Get
        End Property

        ReadOnly Property OutputDataSet() As DataSet
            Get
                Return Me.m_dsGreenSturgeonEggHazard
            End Get
        End Property

        ''' <summary>
        ''' Copies one output item into a new row of the first table. A NaN temperature is stored as
        ''' -9999 and absent mortalities as DBNull. Failures are logged and the row is skipped.
        ''' </summary>
        Public Sub Add(ByVal outItem As GreenSturgeon.FSOut_GreenSturgeonEggHazard)
            Try
                Dim curRow As DataRow = Me.m_dsGreenSturgeonEggHazard.Tables(0).NewRow
                curRow("RunID") = outItem.RunID
                curRow("LocationID") = outItem.LocationID
                curRow("Date") = outItem.Date
                If Single.IsNaN(outItem.WaterTemperature) Then
                    outItem.WaterTemperature = -9999
                End If
                curRow("WaterTemperature") = outItem.WaterTemperature
                curRow("ColorID") = outItem.ColorID
                curRow("Weight") = outItem.Weight
                If outItem.DailyMortality.HasValue Then
                    curRow("DailyMortality") = outItem.DailyMortality
                Else
                    curRow("DailyMortality") = DBNull.Value
                End If
                If outItem.CumulativeMortality.HasValue Then
                    curRow("CumulativeMortality") = outItem.CumulativeMortality
                Else
                    curRow("CumulativeMortality") = DBNull.Value
                End If
                Me.m_dsGreenSturgeonEggHazard.Tables(0).Rows.Add(curRow)
            Catch ex As Exception
                Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                    Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the status from SaveGreenSturgeonModelOutput, or UNKNOWN if it throws.
        ''' </summary>
        Public Function WriteToDB() As DataMaster.DataMaster.enumOutputWriteStatus
            Try
                WriteToDB = Global.DataMaster.DataMaster.enumOutputWriteStatus.UNKNOWN
                WriteToDB = Me.DataMaster.SaveGreenSturgeonModelOutput(Me.m_dsGreenSturgeonEggHazard)
            Catch ex As Exception
                Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                   Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
                WriteToDB = Global.DataMaster.DataMaster.enumOutputWriteStatus.UNKNOWN
            End Try
        End Function
    End Class

    ''' <summary>
    ''' One daily output row for a location. The nullable mortalities let the extra EGG_PERIOD tail
    ''' days be stored without values.
    ''' </summary>
    Public Structure FSOut_GreenSturgeonEggHazard
        Public RunID As Integer
        Public LocationID As Integer
        Public [Date] As Date
        Public WaterTemperature As Single
        Public ColorID As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        Public Weight As Single
        Public DailyMortality As Nullable(Of Single)
        Public CumulativeMortality As Nullable(Of Single)
    End Structure

#End Region

#Region "Disposal Tasks"

    ''' <summary>
    ''' Releases references through CleanUp and suppresses finalization, since the class has no
    ''' finalizer work left to do.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' References are cleared only when called from Dispose; the disposed flag is set either way so
    ''' later calls do nothing.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                Me.m_DM = Nothing

            End If
        End If
        Me.disposed = True
    End Sub

#End Region

End Class
