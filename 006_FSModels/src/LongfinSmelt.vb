' Computes a yearly longfin smelt abundance index from average X2 values supplied by the EC
' physical model, rates each year against two transition values, and saves the results. The
' constructor loads the habitat window, the two equation parameters, the two transition values and
' the hazard threshold ID from the settings DataMaster returns for the longfin smelt ID, and
' records the data instance and threshold IDs in the scenario details table. Run then walks each
' water year of the simulation and averages X2 over that year's window. It converts the average to
' an index, passes the year's color to the threshold rollup manager, and buffers a row in the
' nested output class. After the loop the buffered rows are written to the database in one call,
' whose status decides the run outcome.
Imports DataMaster

Public Class LongfinSmelt
    Inherits CFSBase
    Implements IFSModel, IDisposable


Private disposed As Boolean = False

    Private m_DM As DataMasterFSModels

#Region " nested classes "
#Region " input classes "
#Region " file input classes "
#End Region   ' file input classes
#End Region   ' input members
#Region " output classes "

#Region " Output Classes "
    ''' <summary>
    ''' Buffers one DataRow per water year in a DataSet whose structure comes from DataMaster, then
    ''' saves them all at once; Run creates a fresh instance on each call, so each run's rows go
    ''' into their own buffer.
    ''' </summary>
    Private Class LongfinSmeltAbundanceIndexOutput
        Private m_DM As DataMasterFSModels
        Private m_dsLongfinSmeltAbundanceIndex As DataSet

        Public Sub New(ByRef myDM As DataMasterFSModels)
            Try
                m_DM = myDM
                ' The schema is fetched rather than built here, so the column names Add writes
                ' must match what GetLS1AbundanceIndexOutputDSstructure returns; if this call
                ' throws, the exception is logged and the DataSet stays Nothing.
                m_dsLongfinSmeltAbundanceIndex = Me.DataMaster.GetLS1AbundanceIndexOutputDSstructure("FSOut_LS1AbundanceIndex")
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            End Try
        End Sub

#Region " Properties "

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return m_DM
            End Get
        End Property

        Public ReadOnly Property Dataset() As DataSet
            Get
                Return m_dsLongfinSmeltAbundanceIndex
            End Get
        End Property

#End Region ' properties

        ''' <summary>
        ''' Nullable fields without a value become DBNull, which is how Run stores NaN years as
        ''' empty database values rather than NaN. Any exception is logged and swallowed, so a
        ''' failed row is dropped while the caller's loop carries on.
        ''' </summary>
        Public Sub Add(ByVal outItem As FSOut_LS1AbundanceIndex)
            Try
                Dim drNew As DataRow = m_dsLongfinSmeltAbundanceIndex.Tables(0).NewRow
                drNew.Item("RunID") = outItem.RunID
                drNew.Item("WaterYear") = outItem.WaterYear

                If outItem.AverageX2.HasValue Then
                    drNew.Item("AverageX2") = outItem.AverageX2
                Else
                    drNew.Item("AverageX2") = System.DBNull.Value
                End If

                If outItem.AbundanceIndex.HasValue Then
                    drNew.Item("AbundanceIndex") = outItem.AbundanceIndex
                Else
                    drNew.Item("AbundanceIndex") = System.DBNull.Value
                End If

                m_dsLongfinSmeltAbundanceIndex.Tables(0).Rows.Add(drNew)
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            End Try
        End Sub
        ''' <summary>
        ''' Returns whatever SaveLS1AbundanceIndexOutput reports; an exception from the save is
        ''' logged and turned into FAILURE, which Run maps to a failed run outcome.
        ''' </summary>
        Public Function WriteToDB() As DataMaster.DataMaster.enumOutputWriteStatus
            Dim iRetStatus As DataMaster.DataMaster.enumOutputWriteStatus
            Try
                iRetStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.FAILURE
                iRetStatus = Me.DataMaster.SaveLS1AbundanceIndexOutput(m_dsLongfinSmeltAbundanceIndex)
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
                iRetStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.FAILURE
            End Try
            Return iRetStatus
        End Function

    End Class

    ''' <summary>
    ''' One year of output; Run reuses a single instance and reassigns every field each year, and
    ''' Add receives a copy because a Structure is passed ByVal.
    ''' </summary>
    Public Structure FSOut_LS1AbundanceIndex
        Public RunID As Integer
        Public WaterYear As Integer
        Public AverageX2 As Nullable(Of Single)
        Public AbundanceIndex As Nullable(Of Single)
    End Structure
#End Region ' output classes
#End Region  ' output members
#End Region

#Region " Properties "

    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running Longfin Smelt Model..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Longfin Smelt Model finished"
        End Get
    End Property

    ''' <summary>
    ''' The four day and month values form a window that Run applies inside each water year; they
    ''' are set only by the constructor.
    ''' </summary>
    Public ReadOnly Property HabitatFirstDay() As Integer
        Get
            Return m_iHabitatFirstDay
        End Get
    End Property

    Public ReadOnly Property HabitatFirstMonth() As Integer
        Get
            Return m_iHabitatFirstMonth
        End Get
    End Property

    Public ReadOnly Property HabitatLastDay() As Integer
        Get
            Return m_iHabitatLastDay
        End Get
    End Property

    Public ReadOnly Property HabitatLastMonth() As Integer
        Get
            Return m_iHabitatLastMonth
        End Get
    End Property

    Public ReadOnly Property AbundanceEquationParamA() As Double
        Get
            Return m_dAbundanceEquationParamA
        End Get
    End Property

    Public ReadOnly Property AbundanceEquationParamB() As Double
        Get
            Return m_dAbundanceEquationParamB
        End Get
    End Property

    ''' <summary>
    ''' Index values above this are rated GOOD; values above ARollOkBadTransValue but not above this
    ''' are MODERATE; the rest are POOR.
    ''' </summary>
    Public ReadOnly Property ARollGoodOkTransValue() As Double
        Get
            Return m_dARollGoodOkTransValue
        End Get
    End Property

    Public ReadOnly Property ARollOkBadTransValue() As Double
        Get
            Return m_dARollOkBadTransValue
        End Get
    End Property

    Public ReadOnly Property HazardThresholdID() As Integer
        Get
            Return m_iHazardThresholdID
        End Get
    End Property

#End Region ' properties

#Region " fields "
    Private m_iHabitatFirstDay As Integer
    Private m_iHabitatFirstMonth As Integer
    Private m_iHabitatLastDay As Integer
    Private m_iHabitatLastMonth As Integer
    Private m_dAbundanceEquationParamA As Double
    Private m_dAbundanceEquationParamB As Double
    Private m_dARollGoodOkTransValue As Double
    Private m_dARollOkBadTransValue As Double
    Private m_iHazardThresholdID As Integer
#End Region  ' fields

    ''' <summary>
    ''' EC model captured by the constructor; Run asks it for each year's average X2.
    ''' </summary>
    Private o_EC As PhysicalModels.EC

#Region " CONSTRUCTORS "
    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As DateTime, ByVal dateSimEnd As DateTime, ByVal iPMID As DataMaster.DataMaster.enumPMID, ByVal iLongfinSmeltID As Integer, ByRef oWaterTempsIn As PhysicalModels.WaterTemperature, ByRef oECIn As PhysicalModels.EC, ByRef oFlowsIn As PhysicalModels.Flow, ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, iPMID, dtScenarioDetails)
        Try
            'all info now comes from physical models
            'us physical model for flows and ec in river - no other information needed (averaged for period, unit fixed (x2): output is in units of X2)
            o_EC = oECIn

            'backward compatibility ONLY with individual file inputs - this will eventually bedeleted and only take Longfin ID
            Dim bUsingOLDStyleInputFiles As Boolean
            Dim iFSLS1_AbundanceIndexID As Integer
            Dim dsLongfinSmeltSettings As DataSet

            ' All settings come from the first row of the FS_LS1_AbundanceIndex table in this
            ' DataSet; if a lookup or conversion throws, the Catch below logs it and any field not
            ' yet set keeps its default of zero.
            dsLongfinSmeltSettings = DataMaster.GetLongfinSmeltSettings(iLongfinSmeltID)
            bUsingOLDStyleInputFiles = False
            If dsLongfinSmeltSettings.Tables(0).Rows.Count < 1 Then
                bUsingOLDStyleInputFiles = True
            End If

            iFSLS1_AbundanceIndexID = Convert.ToInt32(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("DataInstanceID"))
            m_iHabitatFirstDay = Convert.ToInt16(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("StartDay"))
            m_iHabitatFirstMonth = Convert.ToInt16(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("StartMonth"))
            m_iHabitatLastDay = Convert.ToInt16(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("EndDay"))
            m_iHabitatLastMonth = Convert.ToInt16(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("EndMonth"))
            m_dAbundanceEquationParamA = Convert.ToDouble(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("AbundanceEquationParamA"))
            m_dAbundanceEquationParamB = Convert.ToDouble(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("AbundanceEquationParamB"))
            m_dARollGoodOkTransValue = Convert.ToDouble(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("ARollGoodOkTransValue"))
            m_dARollOkBadTransValue = Convert.ToDouble(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("ARollOkBadTransValue"))
            m_iHazardThresholdID = Convert.ToInt32(dsLongfinSmeltSettings.Tables("FS_LS1_AbundanceIndex").Rows(0).Item("HazardThresholdID"))

            ' Both IDs are written into dtScenarioDetails under the FSLS1_ABUNDANCE_INDEX model
            ' ID, so the run's metadata records which data instance and threshold set produced it.
            DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(Global.DataMaster.DataMaster.enumPMID.FSLS1_ABUNDANCE_INDEX), Global.DataMaster.DataMaster.enumMetaDataType.datainstanceid, iFSLS1_AbundanceIndexID, True, False)
            DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(Global.DataMaster.DataMaster.enumPMID.FSLS1_ABUNDANCE_INDEX), Global.DataMaster.DataMaster.enumMetaDataType.HazardThresholdID, HazardThresholdID, False, True)

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region


#Region " METHODS "

    Public Function Run() As CFSBase.eRUN_OUTCOME Implements IFSModel.Run

        Dim fThisValue As Single
        Dim fabundindex As Single
        Dim afAverageX2() As Single
        Dim afAbundanceIndex() As Single
        Dim dtWindowStart As DateTime
        Dim dtWindowEnd As DateTime
        Dim iStartYear As Integer
        Dim iEndYear As Integer
        Dim i As Integer
        Dim iLastIndex As Integer
        Dim Out As FSOut_LS1AbundanceIndex
        Dim outLS1AbundanceIndex As LongfinSmeltAbundanceIndexOutput
        Dim myThresholdMgr As Threshold_RollupMgr
        Dim eRetVal As eRUN_OUTCOME
        Dim eYearColor As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors

        Try

            eYearColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable

            ' The manager is built from the hazard threshold ID loaded in the constructor and
            ' receives one AnnualRollup call per water year.
            myThresholdMgr = New Threshold_RollupMgr(HazardThresholdID, Me.DataMaster)

            outLS1AbundanceIndex = New LongfinSmeltAbundanceIndexOutput(Me.DataMaster)

            'always do it for the entire period even if the run is only for a subperiod
            iStartYear = SimStart.Year + 1
            iEndYear = SimEnd.Year
            ' Years run from the year after SimStart to SimEnd's year; for example a start in 1921
            ' and an end in 2003 covers 1922 to 2003, giving iLastIndex 81 and 82 array slots. If
            ' both dates share a year, iLastIndex is -1, ReDim gives empty arrays and the loop
            ' below does nothing.
            iLastIndex = iEndYear - iStartYear
            ReDim afAverageX2(iLastIndex)
            ReDim afAbundanceIndex(iLastIndex)
            ' Stored abundance-index rows for this RunID and PMID are deleted just below, before
            ' any year is computed, so the single write after the loop goes in after this run's
            ' earlier rows are gone.
            dtWindowStart = DateTime.MinValue
            dtWindowEnd = DateTime.MinValue

            'perform DB CLEANUP
            m_DataMaster.LS1AbundanceIndexDelete(RunID, PMID)

            ' i starts at -1 and is bumped at the top of each pass, so it indexes the arrays from
            ' 0 alongside iYearCounter.
            i = -1
            For iYearCounter As Integer = iStartYear To iEndYear
                i = i + 1
                ' Both ends of the window use the same calendar year; a day that doesn't exist in
                ' that year, such as 29 February in a non-leap year, makes the DateTime
                ' constructor throw, which ends the loop and returns FAILURE through the outer
                ' Catch.
                dtWindowStart = New DateTime(iYearCounter, HabitatFirstMonth, HabitatFirstDay)
                dtWindowEnd = New DateTime(iYearCounter, HabitatLastMonth, HabitatLastDay)

                fThisValue = o_EC.GetAverageX2(dtWindowStart, dtWindowEnd)
                ' colorGrey_Invalid (-9999) marks a year with no rating and is what reaches
                ' AnnualRollup when the X2 average is NaN.
                eYearColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGrey_Invalid

                ' A NaN average carries straight through: the index is NaN too, and both fields
                ' are stored as null.
                If Single.IsNaN(fThisValue) Then
                    fabundindex = Single.NaN
                     eYearColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGrey_Invalid
                Else
                    '2013-04-03
                    fabundindex = Math.Pow(10, (AbundanceEquationParamA + (fThisValue * AbundanceEquationParamB)))
                    ' The index is 10 raised to A plus B times X2; for example A = 7, B = -0.05
                    ' and X2 = 70 give 10^3.5, about 3162, which with transition values 1000 and
                    ' 500 rates GOOD. Both tests are strict, so an index exactly equal to a
                    ' transition value falls to the lower rating.
                    If fabundindex > ARollGoodOkTransValue Then
                        eYearColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.GOOD
                    ElseIf fabundindex > ARollOkBadTransValue Then
                        eYearColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.MODERATE
                    Else
                        eYearColor = MUtilitiesGeneral.enumSummaryOut_ThresholdColors.POOR
                    End If

                End If

                afAverageX2(i) = fThisValue
                afAbundanceIndex(i) = fabundindex

                Out.RunID = RunID
                Out.WaterYear = iYearCounter
                If Single.IsNaN(fThisValue) Then
                    Out.AverageX2 = Nothing
                Else
                    Out.AverageX2 = fThisValue
                End If
                If Single.IsNaN(fabundindex) Then
                    Out.AbundanceIndex = Nothing
                Else
                    Out.AbundanceIndex = fabundindex
                End If
                outLS1AbundanceIndex.Add(Out)

                ' Each year's color reaches the rollup manager as soon as it is rated, before any
                ' buffered row is saved; an exception partway through leaves earlier years rolled
                ' up while no rows are written.
                myThresholdMgr.AnnualRollup(RunID, Threshold_RollupMgr.enumFSModelIs.LongfinSmelt, eYearColor, iYearCounter, Nothing)

            Next

            '2013-04-03 - NOT DOING OUTPUT IN OLD ASCII STYLE

            If outLS1AbundanceIndex.WriteToDB() = Global.DataMaster.DataMaster.enumOutputWriteStatus.FAILURE Then
                ' Success depends only on the database write; rows that Add dropped after logging
                ' an exception don't change the outcome.
                eRetVal = eRUN_OUTCOME.FAILURE
            Else
                eRetVal = eRUN_OUTCOME.SUCCESS
            End If

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            eRetVal = eRUN_OUTCOME.FAILURE
        End Try

        Return eRetVal

    End Function

#End Region ' methods

#Region " IDisposable Support "


    ''' <summary>
    ''' Dispose runs CleanUp with disposing True and skips finalization; the disposed flag means a
    ''' later call changes nothing further.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Releases only the m_DM reference; once disposed is True, repeated calls leave state
    ''' unchanged.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        If disposed = False Then
            If disposing Then
                m_DM = Nothing
            End If
        End If
        disposed = True
    End Sub
#End Region
End Class
