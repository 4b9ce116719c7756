Imports DataMaster
Imports PhysicalModels
Imports FSModels
Imports System.IO
Imports System.Threading

''' <summary>
''' Runs the scenario data loads, then each selected submodel, logging timings to CSV and recording
''' completion in the database.
''' </summary>
Public Class RunController
    Implements IDisposable
    Private disposed As Boolean = False

#Region " ENUMs "
    ''' <summary>
    ''' Outcome codes of a run.
    ''' </summary>
    Public Enum enumRUN_OUTCOME
        ''' <summary>
        ''' Outcome values are separate codes, not bit flags.
        ''' </summary>
        SUCCESS = 765
        FAILURE = 234
    End Enum
    ''' <summary>
    ''' Enumeration of all the data types for which data must be loaded (in order to run the submodels)
    ''' </summary>
    Public Enum enumData
        FLOW = 0
        TEMPERATURE
        EC
        STAGE
    End Enum
    ''' <summary>
    ''' Enumeration of individual submodels for control over those to run.
    ''' </summary>
    ''' <remarks>Order should match the data source sort order (sort column).</remarks>
    Public Enum enumSUBMODELS
        RIPARIAN_INITIATION = 0
        BANKSWALLOW
        WPT
        GREEN_STURGEON
        WUA_SPAWNING
        WUA_REARING
        EGG_SURVIVAL
        JUV_STRANDING
        REDD_SCOUR
        REDD_DEWATERING
        LWD
        DS
        INVASIVE_SPECIES_DETERRENT
    End Enum
#End Region

    ' Datamaster
    Private m_DataMaster As DataMasterRunController
    Private ReadOnly Property DataMaster() As DataMasterRunController
        Get
            Return m_DataMaster
        End Get
    End Property

    ' Run and Scenario Properties
    Private m_iRunID As Integer
    Public Property RunID() As Integer
        Get
            Return m_iRunID
        End Get
        Set(ByVal Value As Integer)
            m_iRunID = Value
        End Set
    End Property
    Private m_iScenarioID As Integer
    Public Property ScenarioID() As Integer
        Get
            Return m_iScenarioID
        End Get
        Set(ByVal Value As Integer)
            m_iScenarioID = Value
        End Set
    End Property
    Private m_dtSimStart As Date
    Public Property SimStartDate() As Date
        Get
            Return m_dtSimStart
        End Get
        Set(ByVal Value As Date)
            m_dtSimStart = Value
        End Set
    End Property
    Private m_dtSimEnd As Date
    Public Property SimEndDate() As Date
        Get
            Return m_dtSimEnd
        End Get
        Set(ByVal Value As Date)
            m_dtSimEnd = Value
        End Set
    End Property
    Private m_oScen As Scenario
    Public Property Scenario() As Scenario
        Get
            Return m_oScen
        End Get
        Set(ByVal value As Scenario)
            m_oScen = value
        End Set
    End Property
    Private m_dtScenarioDetails As DataTable
    Public Property ScenarioDetails() As DataTable
        Get
            Return m_dtScenarioDetails
        End Get
        Set(ByVal value As DataTable)
            m_dtScenarioDetails = value
        End Set
    End Property
    Private m_oScenData As ScenarioData
    Public Property ScenarioData() As ScenarioData
        Get
            Return m_oScenData
        End Get
        Set(ByVal value As ScenarioData)
            m_oScenData = value
        End Set
    End Property

    ' Mainform hooks for messaging
    Private m_IRCCallback As IRunControllerCallback = Nothing

    ' Physical Models for RC functions only
    Private m_oFlows As Flow
    Private m_oWatTemps As WaterTemperature
    ' Raw Log
    Private m_oRunLog As StreamWriter

    ' Inclusions for RC run
    Private m_lIncludedPMs As New List(Of Integer)
    Private m_lIncludedData As New List(Of enumData)

    ' Data table of indicators
    Private m_dtIndicators As DataTable

    ''' <summary>
    ''' Errors here are reported and not rethrown, so the object can come back half built. If
    ''' GetIndicators failed, m_dtIndicators is Nothing and the later indicator loop throws.
    ''' </summary>
    Public Sub New(ByVal RunID As Integer, ByVal ScenarioID As Integer, ByVal dtSimStart As Date, ByVal dtSimEnd As Date, ByVal IncludedPMs As List(Of Integer), ByVal IncludedData As List(Of enumData))
        Try
            m_DataMaster = New DataMasterRunController
            m_iRunID = RunID
            m_iScenarioID = ScenarioID
            m_dtSimStart = dtSimStart
            m_dtSimEnd = dtSimEnd
            ' The two lists are kept by reference, so a caller that changes them after
            ' construction changes what this run includes.
            m_lIncludedPMs = IncludedPMs
            m_lIncludedData = IncludedData
            m_oScen = New Scenario(RunID, ScenarioID, m_dtScenarioDetails)
            m_oScenData = New ScenarioData
            m_dtIndicators = m_DataMaster.GetIndicators
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#Region " Run EFT methods "
    ''' <summary>
    ''' Requires m_IRCCallback to be set first by RunEFT or RunEFTAll, because it is called
    ''' unconditionally, including in Finally.
    ''' </summary>
    Private Sub RunControllerThread()
        Dim ErrorText As String = Nothing
        Dim bCancelled As Boolean
        Dim bFailed As Boolean

        Try
            Dim sStartMsg As String = ""
            Dim sEndMsg As String = ""
            ' One task per data load and per ticked indicator, so the progress bar ends full.
            Dim nTasks As Integer = m_lIncludedData.Count
            For Each drInd As DataRow In m_dtIndicators.Rows
                If m_lIncludedPMs.Contains(CInt(drInd("IndicatorID"))) Then nTasks += 1
            Next
            m_IRCCallback.ModelTaskThreadStarted("Starting Model Run...", nTasks)

            ' Run timer
            Dim RunTimer As Stopwatch
            RunTimer = Stopwatch.StartNew

            ' IO for RC Log
            Dim sPath As String = AppDomain.CurrentDomain.BaseDirectory
            Dim sLogFileName As String = "RunController" & RunID & ".csv"
            ' The file name has no directory, so the log lands in the current working directory. A
            ' log for the same RunID is overwritten.
            m_oRunLog = File.CreateText(sLogFileName)
            ' Each row is flushed as it is written, so the log keeps what was done if the run dies
            ' part way.
            m_oRunLog.AutoFlush = True
            ' Six columns. RunLogEntry must emit fields in this same order.
            m_oRunLog.WriteLine("""Task"",""Phase"",""Model"",""RunOrPMID"",""Time"",""Elapsed""")
            RunLogEntry(False, True, "", RunID, Now.ToString)

            Dim oDataMaster As New DataMasterRunController

            ' Update run table
            UpdateRunStatus(False, Me.Scenario.ScenarioDetails)

            ' The run is marked not completed before any work, so a crash leaves the record
            ' incomplete rather than stale.
            bCancelled = False
            bFailed = False

            ' Data Load portion
            Dim nObjectID As Integer
            ' Data loads in the order of m_lIncludedData. Cancellation is checked only between
            ' loads, so a load already started runs to the end.
            For Each Data As enumData In m_lIncludedData
                ' Check first if the user cancelled
                bCancelled = m_IRCCallback.IsModelRunCancelled()
                If bCancelled Then
                    Exit For
                End If

                sStartMsg = m_oScenData.GetStartMessage(Data)
                sEndMsg = m_oScenData.GetEndMessage(Data)
                nObjectID = m_oScenData.GetDataKindID(Data, Me.Scenario)

                ' Log
                RunLogEntry(True, True, sStartMsg, nObjectID, Now.ToString, "")

                Dim ScenTimer As Stopwatch
                ScenTimer = Stopwatch.StartNew

                m_IRCCallback.ModelTaskStarted(sStartMsg)

                ' Run Data Load
                m_oScenData.LoadData(Data, m_oScen, Me.SimStartDate, Me.SimEndDate)

                m_IRCCallback.ModelTaskFinished(sEndMsg)

                ScenTimer.Stop()

                ' Log
                RunLogEntry(True, False, sEndMsg, nObjectID, Now.ToString, ScenTimer.Elapsed.ToString)

                ' Allow Progress bar showing
                Thread.Sleep(500)
            Next

            ' Species and habitat portion
            Dim oSMFact As New SubmodelFactory(RunID, SimStartDate, SimEndDate, Me.Scenario, Me.ScenarioData)  ' scenariodata object is used during each run cycle to ensure data still exists before running a model

            Dim oFSModel As FSModels.IFSModel
            Dim iPMID As DataMaster.DataMaster.enumPMID
            Dim lPMsAvailable As New List(Of Integer)

            ' Only indicators with available data for this scenario can run. Others still show as
            ' N/A in the detail report.
            lPMsAvailable = m_DataMaster.GetPMsAvailable(m_iScenarioID)
            ' Submodels run in the row order of the indicator table, which is the order the stored
            ' procedure returns.
            For Each dr As DataRow In m_dtIndicators.Rows
                iPMID = dr("IndicatorID") ' as enum vs dr("ID"), this makes the conversion to integer
                ' An indicator must be both ticked in the UI and have available data.
                If m_lIncludedPMs.Contains(iPMID) AndAlso lPMsAvailable.Contains(iPMID) Then
                    ' Already included checkbox in runcontroller UI, and has available data
                    ' Check first if the user cancelled
                    bCancelled = m_IRCCallback.IsModelRunCancelled()
                    If bCancelled Then
                        ' Break species and habitat otherwise factory will create all submodels
                        Exit For
                    End If

                    Dim ScenTimer As Stopwatch
                    ScenTimer = Stopwatch.StartNew

                    ' Run FS Model
                    oFSModel = oSMFact.GetFSModel(iPMID)
                    ' Detail rows for this RunID and indicator are deleted before Run, so rows
                    ' from an earlier attempt do not remain beside the new ones.
                    If oFSModel Is Nothing Then
                        ' Nothing.  Continue to next model.
                    Else
                        ' Delete detail rows for this run and PM
                        Me.DataMaster.DeleteScenDetails(RunID, CInt(iPMID))

                        sStartMsg = oFSModel.StartMessage
                        sEndMsg = oFSModel.EndMessage
                        ' Start rows for submodels carry -1 in the RunOrPMID column.
                        RunLogEntry(True, True, sStartMsg, -1, Now.ToString)

                        m_IRCCallback.ModelTaskStarted(sStartMsg)
                        ' Run blocks this thread. A cancel request is only seen before the next
                        ' indicator.
                        oFSModel.Run()
                        m_IRCCallback.ModelTaskFinished(sEndMsg)

                        ScenTimer.Stop()
                        RunLogEntry(True, False, sEndMsg, CInt(iPMID), Now.ToString, ScenTimer.Elapsed.ToString)

                        ' Allow Progress bar showing
                        Thread.Sleep(500)
                    End If
                    ' No available data still results in N/A in those HSUis in detail report
                End If
            Next

            ' END OF RUN MODELS. Cleanup
            If bCancelled Then
                ' Log 
                ErrorText = "Model Run Cancelled: " & m_iRunID.ToString
                ' Update ModelRun_Runs.  Completed = False and DateCompleted = Now 
                UpdateRunStatus(False, Me.Scenario.ScenarioDetails)
            ElseIf bFailed Then
                ' Log 
                ErrorText = "An error occurred while running the models: " & m_iRunID.ToString
                ' Update ModelRun_Runs.  Completed = False and DateCompleted = Now 
                UpdateRunStatus(False, Me.Scenario.ScenarioDetails)
            Else
                ' Update ModelRun_Runs.  Completed = True and DateCompleted = Now 
                UpdateRunStatus(True, Me.Scenario.ScenarioDetails)
                ' Log 
                ErrorText = "All models have finished successfully: " & m_iRunID.ToString
            End If

            ' Log 
            RunTimer.Stop()

            ' This is the run-level end row, with the total elapsed time for loads and submodels.
            RunLogEntry(False, False, "", RunID, Now.ToString, RunTimer.Elapsed.ToString)

            ' Close Log
            m_oRunLog.Close()

        Catch ex As Exception

            ' The status update gets its own Try so a second failure cannot replace the original
            ' exception that is reported below.
            Try
                ' Update ModelRun_Runs.  Completed = False and DateCompleted = Now 
                UpdateRunStatus(False, Me.Scenario.ScenarioDetails)
            Catch ex2 As Exception

            End Try

            If m_oRunLog IsNot Nothing Then
                m_oRunLog.Close()
            End If

            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)

        Finally

            ' This is always called. If an exception occurred, ErrorText is still Nothing here.
            m_IRCCallback.ModelTaskThreadFinished(ErrorText)

        End Try

    End Sub
    ''' <summary>
    ''' Returns at once. The work and every callback run on a background thread, so a Windows Forms
    ''' callback must marshal to the UI thread itself. Being a background thread, it does not keep
    ''' the process alive on exit.
    ''' </summary>
    Public Sub RunEFT(ByVal ircc As IRunControllerCallback)
        m_IRCCallback = ircc

        ' Start worker thread to do all the work
        Dim worker As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf RunControllerThread))
        worker.IsBackground = True
        worker.Name = "RunControllerThread"
        worker.Start()
    End Sub
    ''' <summary>
    ''' Runs on the caller's thread and returns only when the whole run has ended.
    ''' </summary>
    Public Sub RunEFTAll(ByVal ircc As IRunControllerCallback)
        m_IRCCallback = ircc
        RunControllerThread()
    End Sub
#End Region

    ''' <summary>
    ''' Scenario details are written only when bCompleted is True. If that write fails, the error is
    ''' reported and the status row is still updated.
    ''' </summary>
    Public Sub UpdateRunStatus(ByVal bCompleted As Boolean, ByRef dtScenarioDetails As DataTable)
        Dim sDate As String = Now.ToLongDateString
        Dim sTime As String = " "
        Dim sIsCompleted As String
        ' The date is culture-formatted text: long date, a space, then long time.
        Dim sDateCompleted As String = sDate & sTime & Now.ToLongTimeString

        If bCompleted = True Then
            sIsCompleted = "True"

            ' Write scenario details for this FlowID and/or TempID for this runid
            Try
                Me.DataMaster.WriteScenDetails(Me.DataMaster.oSQL.ConnectionString, dtScenarioDetails)
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        Else

            sIsCompleted = "False"

        End If
        ' Parameters are packed as name^value pairs joined by "|", for example
        ' "@InRunID^12|@InIsCompleted^False|@InDateCompleted^<text>".
        Try
            ' Update Content status
            Me.DataMaster.oSQL.DoInsertCommand(CommandType.StoredProcedure, "spRunController_UpdateRunStatus", "@InRunID^" + Me.RunID.ToString + _
                                                            "|@InIsCompleted^" + sIsCompleted + _
                                                            "|@InDateCompleted^" + sDateCompleted, False, False, Nothing, False)
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Sub

    ''' <summary>
    ''' Text fields are quoted and the ID is not. For example, (True, False, "Done", 7, t,
    ''' "00:00:01.5000000") gives "Model","End","Done",7,t,00:00:01.5000000. sName is not escaped,
    ''' so a double quote in it would break the row.
    ''' </summary>
    Private Sub RunLogEntry(ByVal bModel As Boolean, ByVal bStart As Boolean, ByVal sName As String, ByVal nID As Integer, ByVal sDateTime As String, Optional ByVal sTimeElapsed As String = "")
        ' Write runcontroller level log
        Dim sLogType As String
        If bModel Then
            sLogType = "Model"
        Else
            sLogType = "RUN"
        End If
        Dim sStartEnd As String
        If bStart Then
            sStartEnd = "Start"
        Else
            sStartEnd = "End"
        End If
        Dim sEntry As String = """" & sLogType & """,""" & sStartEnd & """,""" & sName & """," & nID.ToString & "," & sDateTime & "," & sTimeElapsed
        m_oRunLog.WriteLine(sEntry)
    End Sub

    Private Function IsDataIncluded(ByVal Data As enumData) As Boolean
        Return m_lIncludedData.Contains(Data)
    End Function

#Region " IDisposable implementation "
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Call overridden CleanUp 
        CleanUp(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposed flag makes repeat calls do nothing. DataMaster is only released, not disposed.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        If Not Me.disposed Then

            If disposing Then
                ' Dispose managed resources by calling their Dispose methods
                If Not m_oScen Is Nothing Then
                    m_oScen.Dispose()
                    m_oScen = Nothing
                End If
                If Not m_oFlows Is Nothing Then
                    ' Cleanup resources (Flow)
                    m_oFlows.Dispose()
                    m_oFlows = Nothing
                End If
                If Not m_oWatTemps Is Nothing Then
                    ' Cleanup resources (WaterTemperature)
                    m_oWatTemps.Dispose()
                    m_oWatTemps = Nothing
                End If
                If Not m_DataMaster Is Nothing Then
                    ' Release DataMaster
                    m_DataMaster = Nothing
                End If
            End If

        End If
        ' The flag is set even when disposing is False.
        disposed = True
    End Sub
#End Region

End Class
