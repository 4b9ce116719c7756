Imports DataMaster.MUtilitiesGeneral
Public Class RiparianInitiation
    Inherits FSModels.CFSBase
    Implements FSModels.IFSModel, IDisposable

    ''' <summary>
    ''' The two factors are reciprocals: 1 cfs is about 0.0283 m³/s, and 1 m³/s is about 35.31 cfs.
    ''' </summary>
    Public Const convertCFS_to_CMetersSec As Double = 0.0283168466 'to convert cfs to cubic meters per second
    Public Const convertCMetersSec_to_CFS As Double = 35.314666711511585 'to convert cubic meters per second to cfs
    Public Enum enumNeedsInterpolation
        NO = 1
        YES = 2
    End Enum
    Public Enum enumModelDateType
        enumStartDate
        enumEndDate
    End Enum
    Public Enum enumXSectionInfoType
        enumNodeDistance
        enumGroundElevation
        enumCapillaryFringe
    End Enum
    Public Enum enumSiteInfo
        DISTANCE_M
        GROUNDELEV_M
        ISHABITABLE
    End Enum

    ''' <summary>
    ''' These values are stored in the SeedlingStatusID column.
    ''' </summary>
    Public Enum enumSeedlingStatus
        DEAD = -9999
        NOT_PRESENT = -1
        ALIVE = 1
    End Enum

    ''' <summary>
    ''' Each field maps to the output column of the same name in RiparianOutput.Add.
    ''' </summary>
    Public Structure FSOut_Riparian
        Dim RunID As Integer
        Dim CrossSectionID As Integer
        Dim [Date] As DateTime
        Dim Distance As Single
        Dim Q As Single
        Dim WaterElevation As Single
        Dim CapillaryFringeElevation As Single
        Dim RootElevation As Single
        Dim SeedlingStatusID As FSModels.RiparianInitiation.enumSeedlingStatus
        Dim ColorID As Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors
    End Structure

#Region "Initialization region"

    ''' <summary>
    ''' Neither value is 0. A function of this type that exits without assigning returns a value
    ''' matching neither.
    ''' </summary>
    Public Enum enumRUN_OUTCOME
        SUCCESS = 765
        FAILURE = 234
    End Enum

    Private disposed As Boolean = False
    Private oFlows As PhysicalModels.Flow
    Private m_iFremontCottonID As Integer
    Private mSpeciesName As String
    Private m_iSpeciesID As Integer
    Private m_iFCRulesID As Integer
    Private m_iDataInstanceFC2 As Integer
    Private mSeedDispersalOnset As DateTime
    Private mSeedDispersalEnd As DateTime
    Private mDailyRootingDepth As Single
    Private mDroughtTolerance As Integer
    Private mCapillaryFringeHeight As Single
    Private mMinViabilityDate As DateTime
    Private m_ViableRootDepth As Single
    Private m_sngFC2ScourQRedThreshold As Single
    Private m_sngFC2ScourQYellowThreshold As Single
    Private m_iFC2YrsVulnerable As Integer
    Private m_iThreshSeedlingStatusID As Integer
    Private m_iCrossSectionDataInstance As Integer
    Private mModelStartDate As DateTime
    Private mModelEndDate As DateTime

    Public Sub New(ByVal nRunID As Integer, _
                   ByVal dateSimStart As DateTime, _
                   ByVal dateSimEnd As DateTime, _
                   ByVal iFremontCottonID As Integer, _
                   ByVal oFlowsIn As PhysicalModels.Flow, _
                   ByRef dtScenarioDetails As DataTable)

        'invoke generic constructor
        MyBase.New(nRunID, dateSimStart, dateSimEnd, Global.DataMaster.DataMaster.enumPMID.Riparian, dtScenarioDetails)

        Try
            Me.DataMaster.ScenarioDetails = dtScenarioDetails
            m_iFremontCottonID = iFremontCottonID
            ' Only the first settings row is read. No rows makes the indexing throw, and the
            ' fields that read the column directly need non-null values.
            Dim dsRiparianSettings As System.Data.DataSet = Me.DataMaster.GetRiparianSettings(iFremontCottonID, "FS_Riparian")

            mSpeciesName = dsRiparianSettings.Tables(0).Rows(0)("SpeciesName")
            m_iSpeciesID = dsRiparianSettings.Tables(0).Rows(0)("SpeciesID")
            m_iFCRulesID = dsRiparianSettings.Tables(0).Rows(0)("FCRulesID")
            mSeedDispersalOnset = dsRiparianSettings.Tables(0).Rows(0)("SeedDispersalOnset")
            mSeedDispersalEnd = dsRiparianSettings.Tables(0).Rows(0)("SeedDispersalEnd")
            mDailyRootingDepth = dsRiparianSettings.Tables(0).Rows(0)("DailyRootingDepth")
            mDroughtTolerance = NullSafetyWrap(dsRiparianSettings.Tables(0).Rows(0)("DroughtTolerance"), enumTYPES.enumInteger)
            mCapillaryFringeHeight = NullSafetyWrap(dsRiparianSettings.Tables(0).Rows(0)("CapillaryFringeHeight"), enumTYPES.enumSingle)
            mMinViabilityDate = dsRiparianSettings.Tables(0).Rows(0)("MinViabilityDate")
            m_ViableRootDepth = dsRiparianSettings.Tables(0).Rows(0)("ViableRootDepth")
            m_sngFC2ScourQRedThreshold = NullSafetyWrap(dsRiparianSettings.Tables(0).Rows(0)("FC2ScourQRedThreshold"), enumTYPES.enumSingle)
            m_sngFC2ScourQYellowThreshold = NullSafetyWrap(dsRiparianSettings.Tables(0).Rows(0)("FC2ScourQYellowThreshold"), enumTYPES.enumSingle)
            m_iFC2YrsVulnerable = NullSafetyWrap(dsRiparianSettings.Tables(0).Rows(0)("FC2YrsVulnerable"), enumTYPES.enumInteger)
            m_iDataInstanceFC2 = NullSafetyWrap(dsRiparianSettings.Tables(0).Rows(0)("DataInstanceFC2"), enumTYPES.enumInteger)
            m_iThreshSeedlingStatusID = NullSafetyWrap(dsRiparianSettings.Tables(0).Rows(0)("ThreshSeedlingStatusID"), enumTYPES.enumInteger)
            m_iCrossSectionDataInstance = dsRiparianSettings.Tables(0).Rows(0)("CrossSectionDataInstance")
            dsRiparianSettings.Dispose()
            dsRiparianSettings = Nothing

            oFlows = oFlowsIn

            'documenting scenarios for fc1
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, _
                                             Global.DataMaster.DataMaster.enumPMID.Riparian, Global.DataMaster.DataMaster.enumMetaDataType.DataInstance, _
                                             m_iFCRulesID, True, False)
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, _
                                             Global.DataMaster.DataMaster.enumPMID.Riparian, Global.DataMaster.DataMaster.enumMetaDataType.XSecInfoInstace, _
                                             m_iCrossSectionDataInstance, True, False)
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, _
                                             Global.DataMaster.DataMaster.enumPMID.Riparian, Global.DataMaster.DataMaster.enumMetaDataType.ThreshSeedStatus, _
                                             m_iThreshSeedlingStatusID, False, True)

            'documenting scenarios for fc2
            Me.DataMaster.DeleteScenDetails(RunID, Global.DataMaster.DataMaster.enumPMID.RiparianAnnualRollup_Mortality)
            ' The existing mortality scenario details for this run are deleted before being
            ' documented again.
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, _
                                            Global.DataMaster.DataMaster.enumPMID.RiparianAnnualRollup_Mortality, Global.DataMaster.DataMaster.enumMetaDataType.DataInstance, _
                                            m_iDataInstanceFC2, True, False)
            Me.DataMaster.DocumentScenDetails(dtScenarioDetails, Me.RunID, _
                                             Global.DataMaster.DataMaster.enumPMID.RiparianAnnualRollup_Mortality, Global.DataMaster.DataMaster.enumMetaDataType.XSecInfoInstace, _
                                             m_iCrossSectionDataInstance, True, False)

            'need to assign the new dt back to the data master object otherwise it will want to recurse back to 
            '-- the beginning of the stack...the first instance of the datamaster
            Me.DataMaster.ScenarioDetails = dtScenarioDetails

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub

    Public ReadOnly Property FremontCottonID() As Integer
        Get
            Return m_iFremontCottonID
        End Get
    End Property
    Public ReadOnly Property FlowsObject() As PhysicalModels.Flow
        Get
            Return oFlows
        End Get
    End Property

    Public Property SpeciesName() As String
        Get
            Return mSpeciesName
        End Get
        Set(ByVal value As String)
            mSpeciesName = value
        End Set
    End Property
    Public Property SpeciesID() As Integer
        Get
            Return m_iSpeciesID
        End Get
        Set(ByVal value As Integer)
            m_iSpeciesID = value
        End Set
    End Property
    Public Property FCRulesID() As Integer
        Get
            Return m_iFCRulesID
        End Get
        Set(ByVal value As Integer)
            m_iFCRulesID = value
        End Set
    End Property
    Public Property DataInstanceFC2() As Integer
        Get
            Return m_iDataInstanceFC2
        End Get
        Set(ByVal value As Integer)
            m_iDataInstanceFC2 = value
        End Set
    End Property
    Public Property SeedDispersalOnset() As DateTime
        Get
            Return mSeedDispersalOnset
        End Get
        Set(ByVal value As DateTime)
            mSeedDispersalOnset = value
        End Set
    End Property
    Public Property SeedDispersalEnd() As DateTime
        Get
            Return mSeedDispersalEnd
        End Get
        Set(ByVal value As DateTime)
            mSeedDispersalEnd = value
        End Set
    End Property
    Public Property DailyRootingDepth() As Single
        Get
            Return mDailyRootingDepth
        End Get
        Set(ByVal value As Single)
            mDailyRootingDepth = value
        End Set
    End Property
    Public Property DroughtTolerance() As Integer
        Get
            Return mDroughtTolerance
        End Get
        Set(ByVal value As Integer)
            mDroughtTolerance = value
        End Set
    End Property
    Public Property CapillaryFringeHeight() As Single
        Get
            Return mCapillaryFringeHeight
        End Get
        Set(ByVal value As Single)
            mCapillaryFringeHeight = value
        End Set
    End Property
    Public Property MinViabilityDate() As DateTime
        Get
            Return mMinViabilityDate
        End Get
        Set(ByVal value As DateTime)
            mMinViabilityDate = value
        End Set
    End Property
    Public Property ViableRootDepth() As Single
        Get
            Return m_ViableRootDepth
        End Get
        Set(ByVal value As Single)
            m_ViableRootDepth = value
        End Set
    End Property
    Public Property FC2ScourQRedThreshold() As Single
        Get
            Return m_sngFC2ScourQRedThreshold
        End Get
        Set(ByVal value As Single)
            m_sngFC2ScourQRedThreshold = value
        End Set
    End Property
    Public Property FC2ScourQYellowThreshold() As Single
        Get
            Return m_sngFC2ScourQYellowThreshold
        End Get
        Set(ByVal value As Single)
            m_sngFC2ScourQYellowThreshold = value
        End Set
    End Property
    Public Property FC2YrsVulnerable() As Integer
        Get
            Return m_iFC2YrsVulnerable
        End Get
        Set(ByVal value As Integer)
            m_iFC2YrsVulnerable = value
        End Set
    End Property
    Public Property ModelStartDate() As DateTime
        Get
            Return mModelStartDate
        End Get
        Set(ByVal value As DateTime)
            mModelStartDate = value
        End Set
    End Property
    Public Property ModelEndDate() As DateTime
        Get
            Return mModelEndDate
        End Get
        Set(ByVal value As DateTime)
            mModelEndDate = value
        End Set
    End Property

    Public Property ThreshSeedlingStatusID() As Integer
        Get
            Return m_iThreshSeedlingStatusID
        End Get
        Set(ByVal value As Integer)
            m_iThreshSeedlingStatusID = value
        End Set
    End Property
    Public Property CrossSectionDataInstance() As Integer
        Get
            Return m_iCrossSectionDataInstance
        End Get
        Set(ByVal value As Integer)
            m_iCrossSectionDataInstance = value
        End Set
    End Property

#End Region

#Region "Interface methods and properties"

    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running Riparian Initiation-Scour Model..."
        End Get
    End Property
    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Riparian Initiation-Scour Model Finished."
        End Get
    End Property

#End Region

#Region "Private Methods"

    Private Function CalculateWaterElevation(ByVal Q As Single, _
                                     ByRef arrQs() As Single, _
                                     ByRef arrWaterElevs() As Single) As Single

        Dim iLoc1 As Short
        Dim iLoc2 As Short
        Dim i As Short

        Try
            iLoc2 = -1
            iLoc1 = -1
            ' The first entry at or above Q closes the bracket, so arrQs must be in ascending
            ' order. For arrQs = {5, 10, 15} and Q = 12 the loop stops at i = 2, so rows 1 and 2
            ' bracket Q. Short indices limit the table to 32767 entries.
            For i = LBound(arrQs) To UBound(arrQs)
                If Q <= arrQs(i) Then
                    iLoc2 = i - 1
                    iLoc1 = i
                    If iLoc1 > UBound(arrQs) Then iLoc1 = UBound(arrQs)
                    Exit For
                End If
            Next i
            ' Q above every entry points both indices at the last row. Q at or below the first
            ' entry points both at the first row. Either way the result rests on a single rating
            ' pair.
            If iLoc1 = -1 Then
                iLoc1 = UBound(arrQs)
                iLoc2 = UBound(arrQs)
            End If
            If iLoc2 = -1 Then
                iLoc1 = LBound(arrQs)
                iLoc2 = LBound(arrQs)
            End If

            Return Interpolate(arrWaterElevs(iLoc1), _
                               arrWaterElevs(iLoc2), _
                               arrQs(iLoc1), _
                               arrQs(iLoc2), _
                               Q)
        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Function

    Private Sub SetModelStartEndDates(ByVal dtHydroStart As DateTime, _
                                      ByVal dtHydroEnd As DateTime, _
                                      ByVal dtSeedStart As DateTime, _
                                      ByVal dtSeedEnd As DateTime, _
                                      ByVal iYr As Integer)

        'sets the start and end dates for each year

        Dim dtEndTemp As DateTime
        Dim dtStartTemp As DateTime

        If dtHydroStart > dtSeedStart Then
            dtStartTemp = dtHydroStart
        Else
            dtStartTemp = dtSeedStart
        End If
        If dtHydroEnd < dtSeedEnd Then
            dtEndTemp = dtHydroEnd
        Else
            dtEndTemp = dtSeedEnd
        End If
        ' A start equal to the end gives 0 and still counts as valid. A negative span sets both
        ' dates to the same OA date, so later day counts come out as 0.
        If DateDiff(DateInterval.Day, dtStartTemp, dtEndTemp) < 0 Then
            'invalidate
            dtStartTemp = DateTime.FromOADate(-1.0)
            dtEndTemp = DateTime.FromOADate(-1.0)
        Else
            ' The overlap end is used only to test whether the window is empty. A non-empty window
            ' always runs to MinViabilityDate in year iYr, which can fall past SeedDispersalEnd.
            dtEndTemp = DateSerial(iYr, Month(MinViabilityDate), Microsoft.VisualBasic.Day(MinViabilityDate))
        End If
        ModelStartDate = dtStartTemp
        ModelEndDate = dtEndTemp

    End Sub

    Private Function MakeHydrograph(ByVal iNeedsInterpolation As enumNeedsInterpolation, _
                                    ByVal bestLocation As Global.DataMaster.MLocation.Location, _
                                    ByVal WaterYr As Integer, _
                                    ByVal dtStart As DateTime, _
                                    ByVal dtEnd As DateTime, _
                                    ByRef oFlows As System.Data.DataSet, _
                                    ByRef arrDatesReturned() As DateTime) As Single()
        Dim arrHydro() As Single = Nothing
        Dim drFlows() As System.Data.DataRow
        Dim drFlowsUp() As System.Data.DataRow
        Dim drFlowsDown() As System.Data.DataRow
        Dim i As Integer
        Dim N_up As Integer
        Dim N_down As Integer
        Dim strWhere As String
        Dim dr As System.Data.DataRow


        Try
            If iNeedsInterpolation = enumNeedsInterpolation.YES Then
                'get upstream flows
                strWhere = "LocationID = '" & bestLocation.UpstrLocID.ToString & "'" & _
                " AND WaterYear = '" & WaterYr.ToString & "'" & _
                " AND Date >= #" & dtStart.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#" & _
                " AND Date <= #" & dtEnd.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
                drFlowsUp = oFlows.Tables(0).Select(strWhere, "SortOrder ASC")
                N_up = drFlowsUp.Length

                'get downstream flows
                strWhere = "LocationID = '" & bestLocation.DownstrLocID.ToString & "'" & _
                " AND WaterYear = '" & WaterYr.ToString & "'" & _
                " AND Date >= #" & dtStart.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#" & _
                " AND Date <= #" & dtEnd.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
                drFlowsDown = oFlows.Tables(0).Select(strWhere, "SortOrder ASC")
                N_down = drFlowsDown.Length

                ' When the counts differ, no interpolation happens. The longer series is used as
                ' it stands.
                If N_up <> N_down Then
                    If N_up > N_down Then
                        ReDim arrHydro(N_up - 1)
                        ReDim arrDatesReturned(N_up - 1)
                        For i = 0 To N_up - 1

                            arrHydro(i) = drFlowsUp(i)("Discharge")
                            arrDatesReturned(i) = drFlowsUp(i)("Date")
                        Next i
                    ElseIf N_down > N_up Then
                        ReDim arrHydro(N_down - 1)
                        ReDim arrDatesReturned(N_down - 1)
                        For i = 0 To N_down - 1

                            arrHydro(i) = drFlowsDown(i)("Discharge")
                            arrDatesReturned(i) = drFlowsDown(i)("Date")
                        Next i
                    End If
                ElseIf N_up = N_down Then
                    ReDim arrHydro(N_up - 1)
                    ReDim arrDatesReturned(N_up - 1)
                    ' Upstream and downstream rows are paired by position after sorting on
                    ' SortOrder, so both series must cover the same dates in the same order. The
                    ' dates are taken from the upstream side.
                    For i = 0 To N_up - 1

                        'interpolates the hydrograph between the flow
                        arrHydro(i) = Interpolate(drFlowsUp(i)("Discharge"), _
                                    drFlowsDown(i)("Discharge"), _
                                    bestLocation.UpstrRM, _
                                    bestLocation.DownstrRM, _
                                    bestLocation.FS_RM_Interest)
                        arrDatesReturned(i) = drFlowsUp(i)("Date")
                    Next i
                End If

            ElseIf iNeedsInterpolation = enumNeedsInterpolation.NO Then
                'get the flows with the best Location ID
                strWhere = "LocationID = '" & bestLocation.BestLocID.ToString & "'" & _
                " AND WaterYear = '" & WaterYr.ToString & "'" & _
                " AND Date >= #" & dtStart.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#" & _
                " AND Date <= #" & dtEnd.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
                drFlows = oFlows.Tables(0).Select(strWhere, "SortOrder ASC")

                ' No matching rows gives ReDim (-1), which makes zero-length arrays rather than
                ' Nothing.
                ReDim arrHydro(drFlows.Length - 1)
                ReDim arrDatesReturned(drFlows.Length - 1)
                i = 0
                For Each dr In drFlows

                    arrHydro(i) = dr("Discharge")
                    arrDatesReturned(i) = dr("Date")
                    i += 1
                Next
            End If

            ' On an exception the function result is never assigned, so the caller receives
            ' Nothing.
            MakeHydrograph = arrHydro
        Catch ex As Exception
            arrHydro = Nothing
            ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Function

#End Region

#Region "RunFC1: Use near field flow data to do the riparian seedling survival analysis"

    Public Function Run() As FSModels.CFSBase.eRUN_OUTCOME Implements FSModels.IFSModel.Run
        Dim returnValue As CFSBase.eRUN_OUTCOME
        returnValue = RunFC1()
        If returnValue = CFSBase.eRUN_OUTCOME.FAILURE Then Return CFSBase.eRUN_OUTCOME.FAILURE
        ' RunFC1 already calls RunFC2. RunFC2 deletes its rows first, so this call replaces that
        ' output instead of duplicating it.
        returnValue = RunFC2(Me.RunID)
        Return returnValue
    End Function

    Public Function RunFC1() As enumRUN_OUTCOME
        Dim dtSeedStart As DateTime
        Dim dtSeedEnd As DateTime

        Dim arrHydrograph() As Single
        Dim arrDates() As DateTime
        Dim iNumDaysModelRun As Integer
        Dim iNumCrossSections As Integer
        Dim arrWaterElevs() As Single
        Dim arrQs() As Single
        Dim iXSectionID As Integer
        Dim arrXSectionsInfo(,) As Single
        Dim arrRootElevation() As Single
        Dim outItem As FSOut_Riparian
        Dim thisXSection As FSModels.RiparianInitiation.CrossSections
        Dim thisOutput As RiparianOutput
        Dim sng_DistanceThisXSection As Single
        Dim bestLocation As Global.DataMaster.MLocation.Location

        Dim penalty() As Integer
        Dim i As Integer
        Dim Q_Actual As Single
        Dim WaterElev_Actual As Single
        Dim arrSeedlingStatus() As enumSeedlingStatus
        Dim sng_ScourThisPeriod As Single
        Dim dtThisCellDate As DateTime

        Dim oThresholdAnnualRollupMgr As Threshold_RollupMgr
        Dim iYearOfOriginThisSeedling As Integer
        Dim yrStart As Integer = SimStart.Year + 1
        Dim yrEnd As Integer = SimEnd.Year
        Dim yrsNotApplicable() As Integer
        Dim iYEarOfOriginStartModel As Integer
        Dim iYEarOfOriginEndModel As Integer


        thisXSection = New FSModels.RiparianInitiation.CrossSections(Me.DataMaster, Me.CrossSectionDataInstance)
        thisOutput = New RiparianOutput(Me.DataMaster)

        Dim sbError As String = "" 'will hold the error message when preparing for riparian initiation 1.26.21

        Try
            'clean any existing records first
            m_DataMaster.RiparianDelete(Me.RunID, PMID)

            'iterate through each year
            If oFlows.FirstYear >= yrStart Then iYEarOfOriginStartModel = oFlows.FirstYear Else iYEarOfOriginStartModel = yrStart
            If oFlows.LastYear <= yrEnd Then iYEarOfOriginEndModel = oFlows.LastYear Else iYEarOfOriginEndModel = yrEnd
            ' The year-of-origin bounds are the overlap of the flow record with yrStart..yrEnd. The
            ' years outside those bounds are passed to the annual rollup.
            yrsNotApplicable = ARollNotApplicableYears(yrStart, yrEnd, iYEarOfOriginStartModel, iYEarOfOriginEndModel)

            ' Preset so that leaving through the outer Catch after this point returns FAILURE.
            RunFC1 = enumRUN_OUTCOME.FAILURE


            'iterate through each year of origin's data
            For iYearOfOriginThisSeedling = iYEarOfOriginStartModel To iYEarOfOriginEndModel
                'clear output
                thisOutput.OutputDataSet.Tables(0).Clear()

                ' The hydrology year of origin runs from 1 October of the previous year to 30
                ' September.
                dtSeedStart = DateSerial(iYearOfOriginThisSeedling - 1, 10, 1)
                dtSeedEnd = DateSerial(iYearOfOriginThisSeedling, 9, 30)
                ' Only month and day of the stored species dates are used. They are re-stamped
                ' into the year of origin on each pass, which overwrites these properties. After
                ' the run they hold the last year's dates.
                Me.SeedDispersalOnset = DateSerial(iYearOfOriginThisSeedling, Month(Me.SeedDispersalOnset), Microsoft.VisualBasic.Day(Me.SeedDispersalOnset))
                Me.SeedDispersalEnd = DateSerial(iYearOfOriginThisSeedling, Month(Me.SeedDispersalEnd), Microsoft.VisualBasic.Day(Me.SeedDispersalEnd))
                Me.MinViabilityDate = DateSerial(iYearOfOriginThisSeedling, Month(Me.MinViabilityDate), Microsoft.VisualBasic.Day(Me.MinViabilityDate))


                'set the Model start and end date for this run
                SetModelStartEndDates(dtSeedStart, dtSeedEnd, Me.SeedDispersalOnset, Me.SeedDispersalEnd, iYearOfOriginThisSeedling)

                'get information about this cross-section
                'get distance, elevations, and habitat information
                'NOTE: arrXSecInfo() contains distance, elevation for a particular cross-section
                'iterate through cross-sections
                For Each dr As System.Data.DataRow In thisXSection.CrossSectionsDataSet.Tables(1).Rows

                    iXSectionID = dr("CrossSectionID")

                    'get a list of flows based on the best location
                    bestLocation = Global.DataMaster.MLocation.BestLocationForFS(Global.DataMaster.MLocation.enumLookDirection.BOTH, _
                                                                        dr("RM"), _
                                                                         dr("RM"), _
                                                                        oFlows.Flows.Tables(1), 0.5)

                    ' -991199 is the no-single-location marker from BestLocationForFS. When
                    ' arrBestLocIDs(0) also holds it, the flows are interpolated between the
                    ' upstream and downstream locations.
                    If bestLocation.BestLocID <> Global.DataMaster.MUtilitiesGeneral.enumExists.NO Then
                        arrHydrograph = Me.MakeHydrograph(iNeedsInterpolation:=enumNeedsInterpolation.NO, _
                    bestLocation:=bestLocation, _
                    WaterYr:=iYearOfOriginThisSeedling, _
                    dtStart:=Me.ModelStartDate, _
                    dtEnd:=Me.ModelEndDate, _
                    oFlows:=oFlows.Flows, _
                    arrDatesReturned:=arrDates)
                    ElseIf (bestLocation.arrBestLocIDs(0) = Global.DataMaster.MUtilitiesGeneral.enumExists.NO) Then
                        arrHydrograph = Me.MakeHydrograph(iNeedsInterpolation:=enumNeedsInterpolation.YES, _
                    bestLocation:=bestLocation, _
                    WaterYr:=iYearOfOriginThisSeedling, _
                    dtStart:=Me.ModelStartDate, _
                    dtEnd:=Me.ModelEndDate, _
                    oFlows:=oFlows.Flows, _
                    arrDatesReturned:=arrDates)
                    End If

                    'compute total elapsed days between ModelStartDate and ModelEndDate for this cross-section
                    iNumDaysModelRun = DateDiff(DateInterval.Day, ModelStartDate, ModelEndDate) 'this gives us the number of cells for data arrays

                    'get cross-section data (node distance, ground elevation, habitat) for this cross-section
                    thisXSection.GetSiteInformation(Me.CrossSectionDataInstance, iXSectionID, arrXSectionsInfo, arrQs, arrWaterElevs)


                    'make an array to track the consecutive days that a seedling has been stressed...resets to zero when stress is non-consecutive
                    ReDim penalty(UBound(arrXSectionsInfo, 2))

                    'start at 9/30 and look at each cross-section
                    'seek out and identify the elevation of the riparian seedlings from the data file of the Q's and the Elevations.
                    For iNumCrossSections = LBound(arrXSectionsInfo, 2) To UBound(arrXSectionsInfo, 2)
                        ' iNumDaysModelRun is a day difference, so these arrays hold n + 1 cells
                        ' covering both end dates. Dates ten days apart give indices 0 to 10.
                        ReDim arrRootElevation(iNumDaysModelRun)  'holds the root elevation for this cell
                        ' ReDim leaves every status at 0, which matches no enumSeedlingStatus
                        ' member. Day 0 is set explicitly below so the first-day checks compare
                        ' against NOT_PRESENT.
                        ReDim arrSeedlingStatus(iNumDaysModelRun)  'this holds the seedling status for each cell on this day

                        'get cross-section's information
                        sng_DistanceThisXSection = arrXSectionsInfo(enumSiteInfo.DISTANCE_M, iNumCrossSections)

                        'loop through the days from Sept 30 to July 31...seedling is removed on Aug 1
                        For i = 0 To iNumDaysModelRun
                            ' A hydrograph shorter than the day count, or a missing one, throws
                            ' here. The jump skips the remaining nodes of this cross-section and
                            ' resumes with the next cross-section row.
                            Try
                                dtThisCellDate = arrDates(i)
                            Catch exBadArray As Exception
                                'WE have hit the end of the usable dataset...another file instance will be run for the next year...break out
                                GoTo PastWhileLoop
                            End Try

                            'convert the hydrograph flows to CMS if necessary
                            If oFlows.MyUnitsAre = PhysicalModels.Flow.enumFLOW_UNITS.CFS_IMPERIAL Then
                                ' The rating tables are looked up in cubic metres per second, so
                                ' cfs discharges are converted first. For example, 100 cfs becomes
                                ' about 2.83 m³/s.
                                Q_Actual = arrHydrograph(i) * convertCFS_to_CMetersSec
                            ElseIf oFlows.MyUnitsAre = PhysicalModels.Flow.enumFLOW_UNITS.M3SEC_METRIC Then
                                Q_Actual = arrHydrograph(i)
                            End If

                            'get water elevation for this Q
                            WaterElev_Actual = CalculateWaterElevation(Q_Actual, arrQs, arrWaterElevs)

                            If i = 0 Then arrSeedlingStatus(i) = enumSeedlingStatus.NOT_PRESENT  'init everything to false
                            'seedling colonization period during the year of origin
                            If dtThisCellDate >= SeedDispersalOnset Then
                                If dtThisCellDate <= SeedDispersalEnd Then
                                    'seedling period in effect, can have no live seedlings between SeedingOnset and SeedingEnd

                                    If i = 0 Then 'if inside seedling colonization period then we need to set "alive" for only the FIRST cell found
                                        'on the first day criteria---------------------
                                        'does the seedling initiate on the first day
                                        If arrSeedlingStatus(i) <> enumSeedlingStatus.ALIVE Then
                                            If WaterElev_Actual <= arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections) Then
                                                'found a good location for the seedling to initiate
                                                penalty(iNumCrossSections) = 0 'reset count of this seedling's stressed days to zero
                                                arrSeedlingStatus(i) = enumSeedlingStatus.ALIVE
                                                arrRootElevation(i) = arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections)

                                            Else
                                                penalty(iNumCrossSections) = 0 'reset count of this seedling's stressed days to zero
                                                arrSeedlingStatus(i) = enumSeedlingStatus.NOT_PRESENT
                                                ' 991199 marks a node with no seedling. It is
                                                ' written out as RootElevation for those rows.
                                                arrRootElevation(i) = 991199
                                            End If
                                        End If

                                    Else 'if this is the not first day check, then seedlings initiate only if yesterdays seedling status in not alive
                                        ' Inside the dispersal window, any day whose previous
                                        ' status is not ALIVE may initiate. That includes a node
                                        ' that died earlier in the window. A seedling initiates
                                        ' when the water is at or below ground.
                                        If arrSeedlingStatus(i - 1) <> enumSeedlingStatus.ALIVE Then  'if yesterday was not ALIVE, then seedling may initiate
                                            If arrSeedlingStatus(i) <> enumSeedlingStatus.ALIVE Then
                                                If WaterElev_Actual <= arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections) Then
                                                    'found a good location for the seedling to initiate
                                                    penalty(iNumCrossSections) = 0 'reset count of this seedling's stressed days to zero
                                                    arrSeedlingStatus(i) = enumSeedlingStatus.ALIVE
                                                    arrRootElevation(i) = arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections)

                                                Else
                                                    penalty(iNumCrossSections) = 0
                                                    arrSeedlingStatus(i) = enumSeedlingStatus.NOT_PRESENT
                                                    arrRootElevation(i) = 991199
                                                    'not a good location, seedling does not initiate this night
                                                End If
                                            End If
                                        Else 'if yesterday was ALIVE for the seedling, seedling may only be alive (still alive) today
                                            arrSeedlingStatus(i) = arrSeedlingStatus(i - 1)
                                        End If
                                    End If

                                    'seedling colonization period during the year of origin outside the timeframe
                                ElseIf i = 0 Then 'if the first cell is still outside the seedling period, return false for everything
                                    ' After SeedDispersalEnd no new seedling can start. ALIVE and
                                    ' DEAD carry forward, and only DEAD locks its root elevation.
                                    arrSeedlingStatus(i) = enumSeedlingStatus.NOT_PRESENT
                                ElseIf i > 0 Then 'is evaluating SUBSEQUENT DAYS
                                    'seedling attempts to initiate on subsequent days only if the SeedlingStatus = enumSeedlingStatus.NOT_PRESENT
                                    'once seedling status is ALIVE or DEAD, it remains so for the remainder
                                    If arrSeedlingStatus(i - 1) = enumSeedlingStatus.DEAD Then 'if the seedling died...take the root elevation of the seedling and liemin
                                        arrSeedlingStatus(i) = enumSeedlingStatus.DEAD
                                        arrRootElevation(i) = arrRootElevation(i - 1) 'for the dead/have died period...the rooting depth gets locked at death
                                    ElseIf arrSeedlingStatus(i - 1) = enumSeedlingStatus.ALIVE Then 'if seedling is still alive
                                        arrSeedlingStatus(i) = enumSeedlingStatus.ALIVE
                                    ElseIf arrSeedlingStatus(i - 1) = enumSeedlingStatus.NOT_PRESENT Then
                                        arrSeedlingStatus(i) = enumSeedlingStatus.NOT_PRESENT 'no red, yellow or green- nothing
                                        arrRootElevation(i) = 991199
                                    End If
                                End If  'if seedling is outside or inside the seedling onset period at the start


                                'if seeding period is outside the user-selected seedling period
                            Else
                                arrRootElevation(i) = 991199
                                arrSeedlingStatus(i) = enumSeedlingStatus.NOT_PRESENT
                            End If


                            'SET ROOT ELEVATION TO THE CELL BELOW HERE IF IT DIDN'T MOVE BY SCOUR OR ADDITION OF MORE ROOTS
                            'Daily Rooting Depth---------------------------
                            'run through each cell seedling...check if it is captured in the above loop and if water reached it or if it just goes to sleep cuz it's dead
                            If arrSeedlingStatus(i) = enumSeedlingStatus.ALIVE Then
                                'seedling is captured within a cell if it HASN'T move out of that cell
                                'check if the seedling moved
                                'release the seedling if the water elevation is higher or equal to the root elevation of the particular seedling
                                If i = 0 Then
                                    sng_ScourThisPeriod = 0.0
                                ElseIf arrRootElevation(i - 1) = 0 Then
                                    sng_ScourThisPeriod = 0.0
                                Else : sng_ScourThisPeriod = 0.5 * (arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections) - arrRootElevation(i - 1))
                                End If

                                '**********************
                                If WaterElev_Actual > arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, _
                                                                        iNumCrossSections) + sng_ScourThisPeriod Then
                                    ' If yesterday was not ALIVE, nothing is assigned here. A
                                    ' seedling that initiated today keeps the ground elevation it
                                    ' was given at initiation.
                                    If i <> 0 Then
                                        'if water reaches the seedling than the seedling is captured in that cell and relocates with water, all consecutive days
                                        If arrSeedlingStatus(i - 1) = enumSeedlingStatus.ALIVE Then 'if the seedling was also alive the day before...seedling period is continuing
                                            ' Under water the root does not grow; it holds
                                            ' yesterday's elevation. The seedling then survives
                                            ' only if that elevation is at or below ground minus
                                            ' ViableRootDepth. For example, ground 100 with
                                            ' ViableRootDepth 0.5 needs a root at 99.5 or lower.
                                            If arrRootElevation(i - 1) = 0.0 Then
                                                'in case the root elevation of the seedling was 0.0 for the first day seedling is captured
                                                arrRootElevation(i) = arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections)
                                                'this part of the code populates the non-observed scour area so that we do not have bold leaps in root elevation deductions
                                            Else : arrRootElevation(i) = arrRootElevation(i - 1)
                                            End If
                                            'root elevation of the seedling is calculated only if the seedling is not a relocated seedling
                                            If arrRootElevation(i) <= arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections) - ViableRootDepth Then
                                                'root depth has reached a drought tolerant level
                                                arrSeedlingStatus(i) = enumSeedlingStatus.ALIVE
                                            Else : arrSeedlingStatus(i) = enumSeedlingStatus.DEAD
                                            End If
                                        End If
                                    End If 'i<>0 'do nothing if this is the first day
                                Else 'go down rooting depth inch by inch
                                    If i <> 0 Then
                                        If arrSeedlingStatus(i - 1) = enumSeedlingStatus.ALIVE Then
                                            ' Once the root is viable-deep, growth drops to one
                                            ' eighth of DailyRootingDepth. For example,
                                            ' DailyRootingDepth 2 lowers the root 0.02 per day
                                            ' before and 0.0025 per day after.
                                            If arrRootElevation(i - 1) <= arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections) - ViableRootDepth Then
                                                'rooting depth slowed down to 1/8 of an inch per day when root depth reaches potential root depth
                                                arrRootElevation(i) = arrRootElevation(i - 1) - (DailyRootingDepth * CSng(1 / 8)) / 100
                                            Else
                                                ' Dividing by 100 converts DailyRootingDepth into
                                                ' elevation units. For example, 2 lowers the root
                                                ' 0.02 per day.
                                                arrRootElevation(i) = arrRootElevation(i - 1) - DailyRootingDepth / 100 'rooting depth adds DailyRootingDepth in cms every day
                                            End If
                                        Else : arrRootElevation(i) = arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections) - DailyRootingDepth / 100  ' the other day it was either not present or dead
                                        End If
                                    Else 'first cell for the model...day 0
                                        If i = 0 Then
                                            ' First-day seedling not flooded: its root starts one
                                            ' day's growth below ground.
                                            arrRootElevation(i) = arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections) - DailyRootingDepth / 100
                                        End If
                                    End If
                                End If
                                '******************
                            End If

                            'drought tolerance parameter
                            'if seedling is still alive and present on this day then subject it to the drought tolerance period check
                            If arrSeedlingStatus(i) = enumSeedlingStatus.ALIVE Then
                                'receives full moisture of the capillary fringe at the root, migrates upwards depending on the location
                                If WaterElev_Actual + CapillaryFringeHeight >= arrRootElevation(i) Then 'if there is even a capillary fringe top levitated capillary water it removes the drought deduction
                                    ' penalty holds one counter per node column of
                                    ' arrXSectionsInfo. It is recreated for every cross-section
                                    ' and year, and any day with water plus capillary fringe at or
                                    ' above the root resets it, so only consecutive dry days
                                    ' count.
                                    penalty(iNumCrossSections) = 0 'means that the seedling is removed from the category of stressed cottonwood
                                    arrSeedlingStatus(i) = enumSeedlingStatus.ALIVE
                                Else
                                    'no touch by water means a drying cell that can cause cotton to die
                                    penalty(iNumCrossSections) += 1 'count a new consecutive day to the number of days that the seedling has been stressed
                                    ' The check fires only when the count exceeds
                                    ' DroughtTolerance. A tolerance of 3 tests on the fourth
                                    ' consecutive dry day and again on each further dry day. Roots
                                    ' at or below ground minus ViableRootDepth survive any dry
                                    ' spell.
                                    If penalty(iNumCrossSections) > DroughtTolerance Then
                                        If arrRootElevation(i) <= arrXSectionsInfo(enumSiteInfo.GROUNDELEV_M, iNumCrossSections) - ViableRootDepth Then
                                            arrSeedlingStatus(i) = enumSeedlingStatus.ALIVE
                                        Else : arrSeedlingStatus(i) = enumSeedlingStatus.DEAD
                                        End If
                                    End If
                                End If
                            End If

                            'prepare  output object
                            outItem.RunID = Me.RunID
                            outItem.CrossSectionID = iXSectionID
                            outItem.Date = dtThisCellDate
                            outItem.Distance = sng_DistanceThisXSection
                            outItem.Q = Q_Actual
                            outItem.WaterElevation = WaterElev_Actual
                            outItem.CapillaryFringeElevation = WaterElev_Actual + CapillaryFringeHeight
                            outItem.RootElevation = arrRootElevation(i)
                            ' Uninhabitable nodes are still simulated, and their root elevation is
                            ' written. Only the status is masked to NOT_PRESENT here.
                            If arrXSectionsInfo(enumSiteInfo.ISHABITABLE, iNumCrossSections) = 0 Then 'this vegetation type is not allowed to establish
                                outItem.SeedlingStatusID = enumSeedlingStatus.NOT_PRESENT 'this vegetation type is not allowed to establish
                            ElseIf arrXSectionsInfo(enumSiteInfo.ISHABITABLE, iNumCrossSections) = 1 Then
                                'this vegetation type is ALLOWED to establish
                                'write the vegstatuses that were determined above
                                outItem.SeedlingStatusID = arrSeedlingStatus(i)
                            End If

                            'write status colors for each cell
                            If outItem.SeedlingStatusID = enumSeedlingStatus.ALIVE Then
                                outItem.ColorID = enumSummaryOut_ThresholdColors.GREEN
                            ElseIf outItem.SeedlingStatusID = enumSeedlingStatus.DEAD Then
                                outItem.ColorID = enumSummaryOut_ThresholdColors.RED
                            ElseIf outItem.SeedlingStatusID = enumSeedlingStatus.NOT_PRESENT Then
                                outItem.ColorID = enumSummaryOut_ThresholdColors.BLANK
                            End If

                            ' ModelEndDate is set to the minimum viability date, and arrDates
                            ' stops at ModelEndDate. So only cells dated on that day pass this
                            ' test. At most one row per node per year of origin is saved, and it
                            ' holds the state reached on that day.
                            If DateDiff(DateInterval.Day, dtThisCellDate, MinViabilityDate) <= 0 Then
                                thisOutput.Add(outItem)
                            End If
                        Next i
                    Next iNumCrossSections
PastWhileLoop:
                Next


                ' The output table is cleared at the top of each year, so each write saves only
                ' this year's rows.
                thisOutput.WriteToDB()

            Next iYearOfOriginThisSeedling

            'rollup to get annual colors only
            oThresholdAnnualRollupMgr = New Threshold_RollupMgr(m_iThreshSeedlingStatusID, Me.DataMaster)
            oThresholdAnnualRollupMgr.AnnualRollup(Me.RunID, FSModels.Threshold_RollupMgr.enumFSModelIs.Riparian, enumSummaryOut_ThresholdColors.BLANK, 0, yrsNotApplicable)
            thisXSection = Nothing
            thisOutput = Nothing
            oThresholdAnnualRollupMgr = Nothing

            'FC2------------------------
            Try
                ' A failure in RunFC2 is logged here, and RunFC1 still returns SUCCESS.
                Me.RunFC2(Me.RunID)
            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, False)
            End Try

            Return enumRUN_OUTCOME.SUCCESS
        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Function

    Private Function ARollNotApplicableYears(ByVal iyrStart As Integer, ByVal iyrEnd As Integer, _
                                            ByVal iYrStartMod As Integer, ByVal iYrEndMod As Integer) As Integer()
        'given the start and end years for the FS, and adjusts for differences between that and the
        '-- actual years used for the model run start and end dates

        Dim yrsReturned() As Integer
        Dim i As Integer
        Dim k As Integer

        Try
            k = 0
            ' The leading block is skipped only when the simulation spans one year. With
            ' simulation years Y..Y+9 and flow years Y+2..Y+7, the result is Y, Y+1, Y+8, Y+9.
            If iyrStart <> iyrEnd Then
                For i = iyrStart To iYrStartMod - 1
                    ReDim Preserve yrsReturned(k)
                    yrsReturned(k) = i
                    k += 1
                Next i
            End If

            If iyrEnd <> iYrEndMod Then
                For i = iYrEndMod + 1 To iyrEnd
                    ReDim Preserve yrsReturned(k)
                    yrsReturned(k) = i
                    k += 1
                Next
            End If

            ' If no year is listed, the array was never sized and Nothing is returned, not an
            ' empty array.
            ARollNotApplicableYears = yrsReturned
        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Function

    ''' <summary>
    ''' Buffers rows shaped like the FSOut_Riparian table and saves them in one call.
    ''' </summary>
    Private Class RiparianOutput

#Region "Initialization"
        Private m_DM As DataMasterFSModels
        Private m_dsRiparianOutput As System.Data.DataSet
        Public Sub New(ByRef myDM As DataMasterFSModels)
            Try
                m_DM = myDM
                m_dsRiparianOutput = Me.DataMaster.GetRiparianOutputDSstructure("FSOut_Riparian")
            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub
#End Region

#Region " Public Propeties "
        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return m_DM
            End Get
        End Property
        Public ReadOnly Property OutputDataSet() As System.Data.DataSet
            Get
                Return m_dsRiparianOutput
            End Get
        End Property
#End Region

#Region "Public Methods"
        Public Sub Add(ByVal outItem As FSOut_Riparian)
            Try
                Dim newRow As System.Data.DataRow
                newRow = m_dsRiparianOutput.Tables(0).NewRow
                newRow("RunID") = outItem.RunID
                newRow("CrossSectionID") = outItem.CrossSectionID
                newRow("Date") = outItem.Date
                newRow("Distance") = outItem.Distance
                newRow("Q") = outItem.Q
                newRow("WaterElevation") = outItem.WaterElevation
                newRow("CapillaryFringeElevation") = outItem.CapillaryFringeElevation
                newRow("RootElevation") = outItem.RootElevation
                newRow("SeedlingStatusID") = outItem.SeedlingStatusID
                newRow("ColorID") = outItem.ColorID
                m_dsRiparianOutput.Tables(0).Rows.Add(newRow)
            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        Public Function WriteToDB() As Global.DataMaster.DataMaster.enumOutputWriteStatus
            'Saves the ds values into the database
            Try
                ' Preset so that a thrown save returns the failed-writes status.
                WriteToDB = Global.DataMaster.DataMaster.enumOutputWriteStatus.FINISHED_WITH_FAILED_WRITES
                WriteToDB = Me.DataMaster.SaveRiparianModelOutput(OutputDataSet)
            Catch ex As Exception
                WriteToDB = Global.DataMaster.DataMaster.enumOutputWriteStatus.FINISHED_WITH_FAILED_WRITES
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Function
        Public Function WriteFC2_FSOutARollColors(ByRef dsOut As System.Data.DataSet) As Global.DataMaster.DataMaster.enumOutputWriteStatus
            Try
                WriteFC2_FSOutARollColors = Global.DataMaster.DataMaster.enumOutputWriteStatus.FINISHED_WITH_FAILED_WRITES
                ' Any status other than all writes succeeding returns FINISHED_WITH_FAILED_WRITES.
                If Me.DataMaster.SaveFSOut_ARollColors(dsOut) = Global.DataMaster.DataMaster.enumOutputWriteStatus.FINISHED_WITH_ALL_SUCCESSFULL_WRITES Then
                    WriteFC2_FSOutARollColors = Global.DataMaster.DataMaster.enumOutputWriteStatus.FINISHED_WITH_ALL_SUCCESSFULL_WRITES
                    Exit Function
                End If
            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Function
#End Region

    End Class 'RiparianOutput

    ''' <summary>
    ''' Loads the cross-section list for one data instance. RunFC1 iterates over q.Tables(1).
    ''' </summary>
    Private Class CrossSections

#Region "Initialization"
        Private m_iCrossSectionDataInstance As Integer
        Private m_DM As DataMasterFSModels
        Private m_dsCrossSections As System.Data.DataSet
        Public Sub New(ByRef myDM As DataMasterFSModels, _
                       ByVal CrossSectionDataInstance As Integer)
            Try
                m_iCrossSectionDataInstance = CrossSectionDataInstance
                m_DM = myDM
                m_dsCrossSections = myDM.GetRiparianCrossSections(Me.CrossSectionDataInstance, "FS_RiparianCrossSections", "FS_UniqueCrossSections")
            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub
#End Region

#Region " Public Properties "
        Public ReadOnly Property CrossSectionDataInstance() As Integer
            Get
                Return m_iCrossSectionDataInstance
            End Get
        End Property
        Public ReadOnly Property CrossSectionsDataSet() As System.Data.DataSet
            Get
                Return m_dsCrossSections
            End Get
        End Property
        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return m_DM
            End Get
        End Property
#End Region

#Region "Public Methods"
        Public Sub GetSiteInformation(ByVal DataInstanceID As Integer, _
                                        ByVal iXSectionIDNow As Integer, _
                                        ByRef arrOut(,) As Single, _
                                        ByRef arrRatingTable_Q() As Single, _
                                        ByRef arrRatingTable_H2OElev() As Single)
            Try
                'given a cross-section ID, returns the sql table of site combos

                Dim dr As System.Data.DataRow
                Dim dsSites As System.Data.DataSet
                Dim n As Integer

                dsSites = Me.DataMaster.GetXSecSiteInformation(DataInstanceID, iXSectionIDNow, "Physical_XSecSiteInformation")
                ' Node rows come from table 0 and the rating table from table 1. An empty table
                ' gives a zero-length dimension.
                ReDim arrOut(2, dsSites.Tables(0).Rows.Count - 1)
                ReDim arrRatingTable_Q(dsSites.Tables(1).Rows.Count - 1)
                ReDim arrRatingTable_H2OElev(dsSites.Tables(1).Rows.Count - 1)

                n = 0
                For Each dr In dsSites.Tables(0).Rows
                    ' Row 0, 1 and 2 must follow the enumSiteInfo values DISTANCE_M, GROUNDELEV_M
                    ' and ISHABITABLE, because the model reads them by those indices.
                    arrOut(0, n) = dr("Distance")
                    arrOut(1, n) = dr("Elevation")
                    arrOut(2, n) = Convert.ToSingle(dr("IsHabitable"))
                    n += 1
                Next


                n = 0
                For Each dr In dsSites.Tables(1).Rows
                    ' Rows become indices in query order. CalculateWaterElevation needs the
                    ' discharges ascending.
                    arrRatingTable_Q(n) = dr("Discharge")
                    arrRatingTable_H2OElev(n) = dr("WaterElevation")
                    n += 1
                Next

                dsSites.Dispose()
                dsSites = Nothing
            Catch ex As Exception
                ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

#End Region

    End Class

#End Region

#Region "Fremont Cottonwood Rule #2"

    Public Function RunFC2(ByVal iRunID As Integer) As enumRUN_OUTCOME
        Try
            ' Preset so that an exception returns FAILURE. The delete that follows removes this
            ' run's earlier mortality colors so a rerun does not add duplicate years.
            RunFC2 = enumRUN_OUTCOME.FAILURE

            'capillary fringe rule...pastes a green inch over the scour red rule for an interval in space and time...
            Me.DataMaster.oSQL.DoDelete(CommandType.Text, "DELETE FROM FSOut_ARollColor WHERE ((RunID = " & iRunID.ToString & ") AND (PMID = " & Convert.ToInt32(Global.DataMaster.DataMaster.enumPMID.RiparianAnnualRollup_Mortality).ToString & "))", "", False, Nothing, False)

            'load the colors for each year based on the results of fc2
            Dim drYrs As DataRow
            Dim dsYrs As DataSet
            Dim dsTemp As DataSet
            Dim MaxQDuringVulnerability As Single
            Dim dtMinViabilityDateThisYr As DateTime
            Dim dtMaxVulnerabilityEndDate As DateTime
            Dim thisOutput As RiparianOutput
            Dim colorIDThisYr As enumSummaryOut_ThresholdColors
            Dim dtOut As DataSet
            dsYrs = New DataSet
            dsTemp = New DataSet
            thisOutput = New RiparianOutput(Me.DataMaster)
            dtOut = New DataSet
            dtOut = Me.DataMaster.GetFSOut_ARollColorDSstructure("FSOut_ARollColor")
            dsYrs = Me.DataMaster.GetRiparianSuccessfulInitYrs(iRunID, "SuccessfulInitYrs")
            For Each drYrs In dsYrs.Tables(0).Rows
                ' Only month and day of MinViabilityDate are used, so the year RunFC1 stamped into
                ' it does not matter here.
                dtMinViabilityDateThisYr = DateSerial(drYrs("Year"), Month(Me.MinViabilityDate), Day(Me.MinViabilityDate))
                ' The vulnerability window starts on the year's minimum viability date. With
                ' FC2YrsVulnerable = 2 it ends two years later.
                dtMaxVulnerabilityEndDate = DateAdd(DateInterval.Year, Me.FC2YrsVulnerable, dtMinViabilityDateThisYr)

                'returns the max day's discharge within the given period
                dsTemp = Me.DataMaster.GetRiparianScourVulnerabilityMaxQ(iRunID, dtMinViabilityDateThisYr, dtMaxVulnerabilityEndDate, "MaxQDuringVulnerability")

                'convert the discharge to CMS
                Try
                    ' This discharge is always treated as cfs, whatever oFlows.MyUnitsAre says. A
                    ' query with no rows throws, which is logged and leaves the year without a color.
                    MaxQDuringVulnerability = dsTemp.Tables(0).Rows(0)("Discharge") * convertCFS_to_CMetersSec 'make sure that the Data is stored in CMS always
                Catch ex As Exception
                    MaxQDuringVulnerability = 0.0
                    ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, False)
                    Continue For
                End Try

                'set ARoll color for this year
                If MaxQDuringVulnerability >= Me.FC2ScourQRedThreshold Then
                    'red
                    colorIDThisYr = enumSummaryOut_ThresholdColors.RED
                ElseIf MaxQDuringVulnerability >= Me.FC2ScourQYellowThreshold Then
                    ' The red test runs first, so yellow needs a red threshold above the yellow
                    ' one. With red 500 and yellow 300, a peak of 400 is YELLOW. If the red
                    ' threshold is at or below the yellow one, YELLOW never occurs.
                    colorIDThisYr = enumSummaryOut_ThresholdColors.YELLOW
                Else
                    colorIDThisYr = enumSummaryOut_ThresholdColors.GREEN
                End If

                'Add the arollcolor value associated with this year to out table
                Dim drNew As DataRow
                drNew = dtOut.Tables(0).NewRow
                drNew("RunID") = iRunID
                drNew("Year") = drYrs("Year")
                ' mk_sColPMID supplies the PMID column name.
                drNew(mk_sColPMID) = Convert.ToInt32(Global.DataMaster.DataMaster.enumPMID.RiparianAnnualRollup_Mortality)
                drNew("AnnualColorID") = colorIDThisYr
                dtOut.Tables(0).Rows.Add(drNew)
            Next

            'write to the output dataset
            If thisOutput.WriteFC2_FSOutARollColors(dtOut) = Global.DataMaster.DataMaster.enumOutputWriteStatus.FINISHED_WITH_ALL_SUCCESSFULL_WRITES Then
                RunFC2 = enumRUN_OUTCOME.SUCCESS
            End If

            'get rid of disposables
            Try
                dsYrs.Clear()
                dsYrs = Nothing
                thisOutput = Nothing
                dtOut.Clear()
                dtOut = Nothing
            Catch ex As Exception
            End Try

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodInfo.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Function

#End Region

#Region "Dispose"
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Cleanup all managed and unmanaged resources 
        CleanUp(True)

        ' Take yourself off the finalization queue 
        ' to prevent finalization code for this object 
        ' from executing a second time. 
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag makes a second call a no-op.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        ' Be sure we have not already been disposed! 
        If (Not Me.disposed) Then
            ' The Flow passed to the constructor is disposed here, so the caller must not use it
            ' after this object is disposed.
            If disposing Then
                'dispose managed resources
                oFlows.Dispose()
                oFlows = Nothing
                m_DataMaster = Nothing
            End If
        End If
        Me.disposed = True
    End Sub

#End Region

End Class
