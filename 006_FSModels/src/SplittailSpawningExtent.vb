' Scores each simulated year by how far spawning coincides with lasting floodplain rearing area.
' The constructor reads the rule settings, the spawning window and an area-versus-flow table, and
' caches daily flows for the locations in LocationList, keyed by location and date. Run then walks
' every day of each year's window. For each day it sums the cached flows, turns that sum into a
' proportion of the largest tabulated area, takes the smallest such proportion over the following
' survival period, and weights it by that day's share of a normal spawning curve. Daily rows are
' saved through the nested SplittailOutput, and the yearly total is graded and passed to the
' threshold rollup.
Option Explicit On
Option Strict On

Imports PhysicalModels
Imports DataMaster.MUtilitiesGeneral
Imports DataMaster.DataMaster


Public Class SplittailSpawningExtent
    Inherits CFSBase

    Implements IFSModel

#Region "Fields"
    ''' <summary>
    ''' Location written on every daily output row; the flows themselves come from the ids in
    ''' LocationList, not from this one.
    ''' </summary>
    Private Const YoloLocationID As Integer = 317
    Private m_ThresholdId As Integer
    Private m_oFlowData As Flow
    Private m_StartDay As Date
    Private m_EndDay As Date
    Private m_MeanSpawnDay As Date
    Private m_SpawnDateSd As Single
    Private m_SurvivalPeriod As Integer
    ''' <summary>
    ''' Flow lookup filled once by PopulateLocationDateDictionary; keys come from
    ''' CreateLocationDateKey, so every reader must build its keys with that same function.
    ''' </summary>
    Private m_LocationDateDictionary As Dictionary(Of String, Single)
    Private m_LocationList As List(Of Integer)
    ''' <summary>
    ''' Largest Y in the rearing-area table; every interpolated area is divided by it, so
    ''' proportions top out at 1 when areas are positive.
    ''' </summary>
    Private m_AreaMax As Single
    ''' <summary>
    ''' Parallel X (flow) and Y (area) arrays; X must be ascending for the binary search in
    ''' GetAreaFromFlow.
    ''' </summary>
    Private m_AreaVsFlow As XYData
    Private m_ARollGoodOkTransValue As Single
    Private m_ARollOkBadTransValue As Single
#End Region

#Region "Constructors"

    Public Sub New(ByVal nRunID As Integer, _
                   ByVal dateSimStart As Date, _
                   ByVal dateSimEnd As Date, _
                   ByVal nPMID As DataMaster.DataMaster.enumPMID, _
                   ByRef oFlow As Flow, _
                   ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, dtScenarioDetails)
        Try
            m_oFlowData = oFlow

            'Setup Data
            Dim ds As DataSet = Me.DataMaster.GetSplittailSettings(nPMID, nRunID)
            ' Only the first row of each settings table is read, and only the month and day of
            ' MeanSpawnDay, StartDay and EndDay are used, reapplied to each simulated year.
            Me.MeanSpawnDay = CType(ds.Tables("RuleSet").Rows(0).Item("MeanSpawnDate"), Date)
            Me.SpawnDateSd = CType(ds.Tables("RuleSet").Rows(0).Item("SpawnDateSd"), Single)
            Me.SurvivalPeriod = CType(ds.Tables("RuleSet").Rows(0).Item("SurvivalPeriod"), Integer)
            Me.StartDay = CType(ds.Tables("PeriodOfInterest").Rows(0).Item("StartDate"), Date)
            Me.EndDay = CType(ds.Tables("PeriodOfInterest").Rows(0).Item("EndDate"), Date)
            Me.ARollGoodOkTransValue = CType(ds.Tables("RuleSet").Rows(0).Item("ARollGoodOkTransValue"), Single)
            Me.ARollOkBadTransValue = CType(ds.Tables("RuleSet").Rows(0).Item("ARollOkBadTransValue"), Single)
            Me.ThresholdId = CType(ds.Tables("RuleSet").Rows(0).Item("ThresholdId"), Integer)
            Dim nDataInstanceID As Integer = CType(ds.Tables("RuleSet").Rows(0).Item("DataInstanceID"), Integer)

            ' Uses Compute over the whole table (empty filter) on the same table that feeds
            ' SetupAreaFlowData, so proportions are relative to a tabulated area.
            Me.AreaMax = CType(ds.Tables("RearingArea").Compute("Max(Y)", ""), Single)
            Dim xyDataEmpty As XYData
            ' XYData is a structure; passing the property ByRef makes VB copy it into a temporary
            ' and write it back through the setter after the call, which is how the filled arrays
            ' reach m_AreaVsFlow.
            Me.AreaVsFlow = xyDataEmpty
            Me.SetupAreaFlowData(Me.AreaVsFlow, ds.Tables("RearingArea"))

            ' The list must exist before the dictionary is populated, because
            ' PopulateLocationDateDictionary selects flows only for these ids; their daily flows
            ' are added together in GetYoloFlow.
            Me.LocationList = New List(Of Integer)
            Me.LocationList.Add(85)
            Me.LocationList.Add(316)
            Me.LocationDateDictionary = New Dictionary(Of String, Single)
            ' Needs StartDay, EndDay and the simulation years already set; a repeated
            ' location/date row in the flow table makes Dictionary.Add throw, which lands in the
            ' Catch below and skips the remaining setup.
            Me.PopulateLocationDateDictionary()

            'Load Scenario Details
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, CInt(nPMID), enumMetaDataType.PM_Input, nDataInstanceID, True, False)
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, CInt(nPMID), enumMetaDataType.Threshold, Me.ThresholdId, False, True)

            ds.Dispose()
            ds = Nothing

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#Region "Properties"

    Public Property ThresholdId() As Integer
        Get
            Return m_ThresholdId
        End Get
        Set(ByVal value As Integer)
            m_ThresholdId = value
        End Set
    End Property

    Public Property ARollOkBadTransValue() As Single
        Get
            Return m_ARollOkBadTransValue
        End Get
        Set(ByVal value As Single)
            m_ARollOkBadTransValue = value
        End Set
    End Property

    Public Property ARollGoodOkTransValue() As Single
        Get
            Return m_ARollGoodOkTransValue
        End Get
        Set(ByVal value As Single)
            m_ARollGoodOkTransValue = value
        End Set
    End Property

    Public Property SurvivalPeriod() As Integer
        Get
            Return m_SurvivalPeriod
        End Get
        Set(ByVal value As Integer)
            m_SurvivalPeriod = value
        End Set
    End Property


    Public Property SpawnDateSd() As Single
        Get
            Return m_SpawnDateSd
        End Get
        Set(ByVal value As Single)
            m_SpawnDateSd = value
        End Set
    End Property


    Public Property MeanSpawnDay() As Date
        Get
            Return m_MeanSpawnDay
        End Get
        Set(ByVal value As Date)
            m_MeanSpawnDay = value
        End Set
    End Property

    Public Property StartDay() As Date
        Get
            Return m_StartDay
        End Get
        Set(ByVal value As Date)
            m_StartDay = value
        End Set
    End Property

    Public Property EndDay() As Date
        Get
            Return m_EndDay
        End Get
        Set(ByVal value As Date)
            m_EndDay = value
        End Set
    End Property

    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Splittail Model running..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Splittail Model finished"
        End Get
    End Property

    Public Property LocationDateDictionary() As Dictionary(Of String, Single)
        Get
            Return m_LocationDateDictionary
        End Get
        Set(ByVal value As Dictionary(Of String, Single))
            m_LocationDateDictionary = value
        End Set
    End Property


    Public Property LocationList() As List(Of Integer)
        Get
            Return m_LocationList
        End Get
        Set(ByVal value As List(Of Integer))
            m_LocationList = value
        End Set
    End Property

    Public Property AreaMax() As Single
        Get
            Return m_AreaMax
        End Get
        Set(ByVal value As Single)
            m_AreaMax = value
        End Set
    End Property

    Private Property AreaVsFlow() As XYData
        Get
            Return m_AreaVsFlow
        End Get
        Set(ByVal value As XYData)
            m_AreaVsFlow = value
        End Set
    End Property
#End Region

#Region "Methods"

    Public Function Run() As eRUN_OUTCOME Implements IFSModel.Run
        Try
            ' Only month and day are kept, so the window can be rebuilt in each year.
            Dim nStartMonth As Integer = Me.StartDay.Month
            Dim nStartDay As Integer = Me.StartDay.Day
            Dim nEndMonth As Integer = Me.EndDay.Month
            Dim nEndDay As Integer = Me.EndDay.Day

            ' Called once, before any year is saved.
            m_DataMaster.SplittailDelete(Me.RunID, Me.PMID)

            ' Years start one after SimStart, matching the first date cached by
            ' PopulateLocationDateDictionary, so each year's window falls inside the cached flows;
            ' look-ahead days past the final EndDay find none.
            For i As Integer = Me.SimStart.Year + 1 To Me.SimEnd.Year
                Dim dtSpawnStart As Date = DateSerial(i, nStartMonth, nStartDay)
                Dim dtSpawnEnd As Date = DateSerial(i, nEndMonth, nEndDay)
                Dim dtSpawnMean As Date = DateSerial(i, Me.MeanSpawnDay.Month, Me.MeanSpawnDay.Day)
                ' Day offset of the mean spawn date from the window start; a window from March 1
                ' with a mean of March 15 gives 14, the centre used for the spawn curve.
                Dim timeSpan1Start As Integer = dtSpawnMean.Subtract(dtSpawnStart).Days
                Dim timeSpawn As TimeSpan = dtSpawnEnd.Subtract(dtSpawnStart)
                Dim cummulativePM As Single = 0 'S1
                Dim oOutData As New SplittailOutput(Me.DataMaster)

                ' Inclusive loop: a March 1 to May 31 window spans 91 days and runs j = 0 to 91,
                ' which is 92 days. If EndDay's month and day fall before StartDay's, the span is
                ' negative, no days run and the yearly total stays 0.
                For j As Integer = 0 To timeSpawn.Days
                    Dim currDay As Date = dtSpawnStart.AddDays(j)
                    Dim yoloFlow As Single = Me.GetYoloFlow(currDay)
                    Dim proportionAMax As Single = Me.GetProportionOfMaxRearingArea(currDay)
                    Dim minProportionAMaxS As Single = Me.GetMinProportionOfMaxRearingArea(currDay)
                    ' Passes day j's one-day interval, j to j + 1, together with the mean offset
                    ' and SpawnDateSd, so each day's share is measured on the same day-offset
                    ' scale as j.
                    Dim spawnProportion As Single = CType(Global.DataMaster.EMath.NormalCdfInterval(j, j + 1, timeSpan1Start, Me.SpawnDateSd), Single)

                    ' Weights the worst habitat over the survival period by this day's spawning
                    ' share; a share of 0.1 with a minimum proportion of 0.6 adds 0.06 to the
                    ' running total.
                    Dim MinABySpawnProportion As Single = spawnProportion * minProportionAMaxS
                    cummulativePM = cummulativePM + MinABySpawnProportion

                    ' The SS1 value stored each day is the total so far, so the last row of a year
                    ' equals the total graded below.
                    Me.UpdateDailyOutput(YoloLocationID, currDay, yoloFlow, proportionAMax, minProportionAMaxS, spawnProportion, MinABySpawnProportion, cummulativePM, oOutData)
                Next
                ' One write per year; the output object is created anew each year, so each write
                ' carries only that year's window rows.
                oOutData.WriteToDB()
                Dim branchCode As enumSummaryOut_ThresholdColors = Me.AssignAnnualCategory(cummulativePM)
                Dim thresholdMgr As New Threshold_RollupMgr(Me.ThresholdId, Me.DataMaster)
                ' The year is reported as the water year of the window start and graded from the
                ' whole window's total.
                thresholdMgr.AnnualRollup(Me.RunID, Threshold_RollupMgr.enumFSModelIs.Splittail, branchCode, WaterYearFromDate(dtSpawnStart), Nothing)
            Next
            Return eRUN_OUTCOME.SUCCESS
        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Function

    ''' <summary>
    ''' Checks run from the top, so if ARollGoodOkTransValue is below ARollOkBadTransValue, tcOk can
    ''' never be returned. Boundaries are strict: with 0.5 and 0.2, a total of 0.5 is tcOk and 0.2
    ''' is tcBad. A negative or NaN total fails every test and returns colorNone_NotApplicable (-1111).
    ''' </summary>
    Public Function AssignAnnualCategory(ByVal cummulativePM As Single) As enumSummaryOut_ThresholdColors
        If cummulativePM > Me.ARollGoodOkTransValue Then
            Return enumSummaryOut_ThresholdColors.tcGood
        ElseIf cummulativePM > Me.ARollOkBadTransValue Then
            Return enumSummaryOut_ThresholdColors.tcOk
        ElseIf cummulativePM >= 0 Then
            Return enumSummaryOut_ThresholdColors.tcBad
        End If
        Return enumSummaryOut_ThresholdColors.colorNone_NotApplicable
    End Function

    Private Sub UpdateDailyOutput(ByVal locationId As Integer, _
                                    ByVal day As Date, _
                                    ByVal flow As Single, _
                                    ByVal proportionAMax As Single, _
                                    ByVal minProportionAMaxS As Single, _
                                    ByVal spawnProportion As Single, _
                                    ByVal MinABySpawnProportion As Single, _
                                    ByVal ss1 As Single, _
                                    ByRef oOutput As SplittailOutput)

        Dim budgetDetail As New FSOut_Splittail
        budgetDetail.RunId = Me.RunID
        budgetDetail.LocationId = locationId
        budgetDetail.Date = day
        budgetDetail.Flow = flow
        budgetDetail.ProportionAMax = proportionAMax
        budgetDetail.MinProportionAMaxS = minProportionAMaxS
        budgetDetail.SpawnProportion = spawnProportion
        budgetDetail.MinABySpawnProportion = MinABySpawnProportion
        budgetDetail.SS1 = ss1

        oOutput.Add(budgetDetail)
    End Sub

    ''' <summary>
    ''' Loads flows for all years at once, from StartDay in the first year after SimStart through
    ''' EndDay in SimEnd's year, for each location in LocationList, sorted by date.
    ''' </summary>
    Private Sub PopulateLocationDateDictionary()
        Dim nStartMonth As Integer = Me.StartDay.Month
        Dim nStartDay As Integer = Me.StartDay.Day
        Dim nEndMonth As Integer = Me.EndDay.Month
        Dim nEndDay As Integer = Me.EndDay.Day
        Dim dtStart As Date = DateSerial(Me.SimStart.Year + 1, nStartMonth, nStartDay)
        Dim dtEnd As Date = DateSerial(Me.SimEnd.Year, nEndMonth, nEndDay)
        Dim RowsFound() As DataRow
        Dim nLocationID As Integer
        Dim dtDate As Date
        Dim nFlow As Single
        Dim aFlowDateKey As String
        Dim sSelectString As String

        For Each nLocationID In Me.LocationList
            ' Dates are formatted with the invariant culture so the DataTable filter parses them
            ' the same way on any machine; both ends of the range are inclusive.
            sSelectString = "LocationID = '" & nLocationID.ToString() & _
            "' AND Date >= #" & dtStart.ToString(Globalization.DateTimeFormatInfo.InvariantInfo) & _
            "# AND Date <= #" & dtEnd.ToString(Globalization.DateTimeFormatInfo.InvariantInfo) & "#"
            RowsFound = Me.m_oFlowData.FlowsTable.Select(sSelectString, "Date ASC")
            For Each oRow As DataRow In RowsFound
                nLocationID = CType(oRow.Item(mk_sColLocationID), Integer)
                dtDate = CType(oRow.Item("Date"), Date)
                nFlow = CType(oRow.Item("Discharge"), Single)

                aFlowDateKey = CreateLocationDateKey(nLocationID, dtDate)

                Me.LocationDateDictionary.Add(aFlowDateKey, nFlow)
            Next
        Next
    End Sub

    Private Function CreateLocationDateKey(ByVal LocationID As Integer, ByVal Day As Date) As String
        ' Day.ToString() follows the current culture and includes the time of day, so a flow row
        ' with a non-midnight time never matches the midnight dates that Run looks up.
        Dim sKey As String = "Loc" & LocationID.ToString() & "Day" & Day.ToString()

        Return sKey
    End Function

    ''' <summary>
    ''' Copies the X and Y columns row by row, in the table's current order, into new parallel
    ''' arrays; nothing is sorted, so the table must already be in ascending X.
    ''' </summary>
    Private Sub SetupAreaFlowData(ByRef areaVsFlow As XYData, ByVal RearingArea As DataTable)
        Dim Index As Integer = 0
        Dim rs() As DataRow = RearingArea.Select()
        'Put the Data in arrays
        Dim dblX() As Single = Nothing
        Dim dblY() As Single = Nothing
        ReDim dblX(0 To rs.Length - 1)
        ReDim dblY(0 To rs.Length - 1)
        'Store the Column X and Column Y Data in arrays
        For Each dr As DataRow In rs
            dblX(Index) = CType(dr("X"), Single)
            dblY(Index) = CType(dr("Y"), Single)
            Index += 1
        Next
        areaVsFlow.X = dblX
        areaVsFlow.Y = dblY
    End Sub

    ''' <summary>
    ''' Linear interpolation of area from flow, clamped at both ends. Example: X = {0, 100, 200}, Y
    ''' = {0, 50, 80}, flow 150. BinarySearch misses and returns the complement of 2, so the pair is
    ''' indices 1 and 2, the fraction is (150 - 100) / 100 = 0.5, and the area is 50 + 0.5 * 30 =
    ''' 65. At least two points are needed, because the lowest case reads index 1.
    ''' </summary>
    Private Function GetAreaFromFlow(ByVal yoloFlow As Single) As Single
        ' Zero flow, including days with no cached flow, returns no area without searching.
        If yoloFlow = 0 Then Return 0
        Dim nLowCoord As Integer
        Dim nHighCoord As Integer
        Dim dIntopLate As Single
        Dim numCoords As Integer = Me.AreaVsFlow.Y.Length - 1
        nLowCoord = Array.BinarySearch(Me.AreaVsFlow.X, yoloFlow)

        If nLowCoord < 0 Then
            ' A miss returns the bitwise complement of the first larger index; Not recovers that
            ' insertion index.
            nLowCoord = Not nLowCoord
        End If

        ' A flow at or below the first X returns Y(0).
        If nLowCoord = 0 Then
            nLowCoord = 0
            nHighCoord = 1
            dIntopLate = 0
        ElseIf nLowCoord > numCoords Then
            nLowCoord = numCoords - 1
            nHighCoord = numCoords
            dIntopLate = 1
        Else
            ' An exact hit at index k above 0 also lands here, with fraction 1, and returns Y(k).
            nLowCoord = nLowCoord - 1
            nHighCoord = nLowCoord + 1
            dIntopLate = (yoloFlow - Me.AreaVsFlow.X(nLowCoord)) / (Me.AreaVsFlow.X(nHighCoord) - Me.AreaVsFlow.X(nLowCoord))
        End If

        Return Me.AreaVsFlow.Y(nLowCoord) + (dIntopLate * (Me.AreaVsFlow.Y(nHighCoord) - Me.AreaVsFlow.Y(nLowCoord)))
    End Function

    Private Function GetProportionOfMaxRearingArea(ByVal day As Date) As Single
        Dim currYoloFlow As Single = Me.GetYoloFlow(day)
        Dim areaFromFlow As Single = GetAreaFromFlow(currYoloFlow)
        ' A zero AreaMax gives NaN or infinity here; NaN values are later left unset by
        ' SplittailOutput.Add.
        Dim proportion As Single = areaFromFlow / Me.AreaMax

        Return proportion
    End Function

    Private Function GetMinProportionOfMaxRearingArea(ByVal day As Date) As Single
        ' Starting at 1.0 caps the result at 1. The loop covers the day through day +
        ' SurvivalPeriod inclusive, so a period of 3 checks four days; any day without flow gives
        ' 0, which drops the minimum to 0.
        Dim minAreaS As Single = 1.0
        Dim tempArea As Single
        For i As Integer = 0 To Me.SurvivalPeriod
            tempArea = Me.GetProportionOfMaxRearingArea(DateAdd(DateInterval.Day, i, day))
            If tempArea < minAreaS Then
                minAreaS = tempArea
            End If
        Next
        Return minAreaS
    End Function

    Private Function GetYoloFlow(ByVal day As Date) As Single
        'Index by location and by the date; add all locations together
        Dim YoloFlow As Single = 0
        Dim flow As Single = 0

        Dim aFlowDateKey As String
        For Each aLocID As Integer In Me.LocationList
            aFlowDateKey = Me.CreateLocationDateKey(aLocID, day)
            ' A location with no row for the day adds nothing, so missing data reads as lower flow
            ' rather than raising an error.
            If Me.LocationDateDictionary.TryGetValue(aFlowDateKey, flow) Then
                YoloFlow += flow
            End If
        Next

        Return YoloFlow
    End Function

    Private Function GetProportionSpawned(ByVal day As Date, ByVal startDay As Date) As Single
        Dim timeDiff As Integer = CInt(DateDiff(DateInterval.Day, day, startDay))

    End Function

#End Region


    ''' <summary>
    ''' Collects one year's daily rows in a DataSet whose table shape comes from
    ''' GetSplittailOutputDSstructure, then saves them in a single call; only table 0 is used, and
    ''' Add must come before WriteToDB.
    ''' </summary>
    Private Class SplittailOutput

#Region "Constructors"

        Public Sub New(ByRef myDM As DataMasterFSModels)
            'Constructor for SplittailOutput Class
            Try
                ' Refer to the calling instance of DataMaster (data access class)
                m_DM = myDM
                'Create a new data set for Physical Model outputs.  Calling this here 
                'gaurantees that the structure of the data set is fresh
                m_dsSplittail = DataMaster.GetSplittailOutputDSstructure()

            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

#End Region

#Region "Fields"

        'Referenced "parent" DataMaster (the "calling" instance (VB.NET Class)
        Private m_DM As DataMasterFSModels

        ' This is the dataset that we fill with new data
        Private m_dsSplittail As DataSet

#End Region

#Region "Properties"

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return m_DM
            End Get
        End Property

        Public ReadOnly Property OutputDataSet() As DataSet
            Get
                Return m_dsSplittail
            End Get
        End Property

#End Region


#Region "Methods"

        Public Sub Add(ByVal outItem As FSOut_Splittail)
            Try
                Dim r As DataRow = m_dsSplittail.Tables(0).NewRow

                r("RunID") = outItem.RunId
                r("LocationID") = outItem.LocationId
                r("Date") = outItem.Date

                ' Each measure is written only when it is not NaN; a NaN leaves that column at its
                ' default in the new row.
                If Not Single.IsNaN(Convert.ToSingle(outItem.Flow)) Then
                    r("Flow") = outItem.Flow
                End If

                If Not Single.IsNaN(Convert.ToSingle(outItem.ProportionAMax)) Then
                    r("ProportionAMax") = outItem.ProportionAMax
                End If

                If Not Single.IsNaN(Convert.ToSingle(outItem.MinProportionAMaxS)) Then
                    r("MinProportionAMaxS") = outItem.MinProportionAMaxS
                End If

                If Not Single.IsNaN(Convert.ToSingle(outItem.SpawnProportion)) Then
                    r("SpawnProportion") = outItem.SpawnProportion
                End If

                If Not Single.IsNaN(Convert.ToSingle(outItem.MinABySpawnProportion)) Then
                    r("MinABySpawnProportion") = outItem.MinABySpawnProportion
                End If

                If Not Single.IsNaN(Convert.ToSingle(outItem.SS1)) Then
                    r("SS1") = outItem.SS1
                End If

                m_dsSplittail.Tables(0).Rows.Add(r)
            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the save status, or Failure once an exception has been handed to
        ''' ProcessException.
        ''' </summary>
        Public Function WriteToDB() As enumOutputWriteStatus

            Try
                Dim en As enumOutputWriteStatus = enumOutputWriteStatus.Failure
                en = Me.DataMaster.SplittailSave("FSOut_SS1SpawningHabitatExtent", m_dsSplittail.Tables(0))
                Return en

            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
                Return enumOutputWriteStatus.Failure
            End Try
        End Function
#End Region

    End Class

    ''' <summary>
    ''' One daily output row; UpdateDailyOutput fills the nullable measures, and SplittailOutput.Add
    ''' skips those that are NaN.
    ''' </summary>
    Public Structure FSOut_Splittail
        Dim RunId As Integer
        Dim LocationId As Integer
        Dim [Date] As Date
        Dim Flow As Single?
        Dim ProportionAMax As Single?
        Dim MinProportionAMaxS As Single?
        Dim SpawnProportion As Single?
        Dim MinABySpawnProportion As Single?
        Dim SS1 As Single?
    End Structure

    ''' <summary>
    ''' Parallel arrays of equal length built by SetupAreaFlowData; index i pairs flow X(i) with
    ''' area Y(i).
    ''' </summary>
    Public Structure XYData
        Dim X() As Single
        Dim Y() As Single
    End Structure

End Class
