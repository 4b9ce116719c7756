' The run pipeline through RunController.RunEFTAll on the example data (001_DataMaster/database,
' 910_example_physical.sql), against the database behind the SQL Server stand-in (scripts/db.sh start).
Imports RunController.RunController

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs the whole pipeline under a fresh run ID, so the example runs in the database stay
''' untouched. The tests run sequentially because they share the database.
''' </summary>
Public Class RunPipelineTests

    ''' <summary>Records what the run reports, as the main window's status bar would show it.</summary>
    Private Class Recorder
        Implements Global.RunController.IRunControllerCallback
        ''' <summary>
        ''' Every message is kept in order, including Nothing, which the failing-model test expects
        ''' last.
        ''' </summary>
        Public ReadOnly Messages As New List(Of String)
        ''' <summary>
        ''' Overwritten on each thread start, so it holds the latest task count.
        ''' </summary>
        Public MaxTasks As Integer
        Public Finished As Integer
        ''' <summary>
        ''' -1 never cancels; a value of n cancels once n tasks have started, so 1 makes
        ''' IsModelRunCancelled return True from the first ModelTaskStarted on.
        ''' </summary>
        Public CancelAfterStarts As Integer = -1
        Private m_nStarts As Integer
        Public Sub ModelTaskThreadStarted(sMessage As String, nMaxTasks As Integer) Implements Global.RunController.IRunControllerCallback.ModelTaskThreadStarted
            MaxTasks = nMaxTasks : Messages.Add(sMessage)
        End Sub
        Public Sub ModelTaskThreadFinished(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskThreadFinished
            Messages.Add(sMessage)
        End Sub
        Public Sub ModelTaskStarted(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskStarted
            m_nStarts += 1 : Messages.Add(sMessage)
        End Sub
        Public Sub ModelTaskFinished(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskFinished
            Finished += 1 : Messages.Add(sMessage)
        End Sub
        Public Function IsModelRunCancelled() As Boolean Implements Global.RunController.IRunControllerCallback.IsModelRunCancelled
            Return CancelAfterStarts >= 0 AndAlso m_nStarts >= CancelAfterStarts
        End Function
        Public Sub SetStatusMessage(sMessage As String) Implements Global.RunController.IRunControllerCallback.SetStatusMessage
            Messages.Add(sMessage)
        End Sub
    End Class

    Private Shared ReadOnly AllData As enumData() = {enumData.FLOW, enumData.TEMPERATURE, enumData.EC, enumData.STAGE}

    Public Sub New()
        UseTestDatabase()
    End Sub

    ''' <summary>Runs a new run of the scenario (so the example runs stay as they are), then removes it.</summary>
    Private Shared Function Run(runID As Integer, scenarioID As Integer, pms As List(Of Integer), data As IEnumerable(Of enumData), cb As Recorder,
                                check As Action(Of Global.RunController.RunController)) As Global.RunController.RunController
        Dim cdt = New DataMaster.DataMaster().oSQL
        ' The same statements run before and after, so rows left by an aborted earlier run of this
        ' ID cannot break the insert or the counts.
        Dim sClean As String = "DELETE FROM DataOut_MetaData_ScenDetails WHERE RunID = " & runID & "; DELETE FROM FSOut_X2 WHERE RunID = " & runID &
                               "; DELETE FROM ModelRun_Runs WHERE RunID = " & runID
        cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        ' A new run row that is not completed; a successful run sets IsCompleted and
        ' DateCompleted, which CheckRun reads.
        cdt.DoGeneralCommand(CommandType.Text, "INSERT INTO ModelRun_Runs (RunID, ScenarioID, IsCompleted) VALUES (" & runID & ", " & scenarioID & ", false)", "", False)
        Try
            ' The period covers water years 2000 to 2004, from 1 October 1999 to 30 September
            ' 2004.
            Dim rc As New Global.RunController.RunController(runID, scenarioID, New Date(1999, 10, 1), New Date(2004, 9, 30), pms, data.ToList())
            rc.RunEFTAll(cb)
            ' check runs inside the Try, before the Finally deletes the run's rows that it
            ' queries.
            check(rc)
            Return rc
        Finally
            cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        End Try
    End Function

    <Fact>
    Public Sub RunWithAllPhysicalDataCompletesAndHoldsTheExampleValues()
        Dim cb As New Recorder()
        Run(9012, 1, New List(Of Integer), AllData, cb, Sub(rc) CheckRun(rc, cb))
    End Sub

    Private Shared Sub CheckRun(rc As Global.RunController.RunController, cb As Recorder)

        Dim runRow As DataRow = Query("SELECT IsCompleted, DateCompleted FROM ModelRun_Runs WHERE RunID = 9012").Rows(0)
        Assert.True(CBool(runRow("IsCompleted")))
        Assert.False(IsDBNull(runRow("DateCompleted")))
        Assert.Equal("All models have finished successfully: 9012", cb.Messages.Last())

        ' Scenario details: the four physical data sets of scenario 1, as data kind -> data set.
        Dim details = Query("SELECT DataKindID, DataInst_ThreshID FROM DataOut_MetaData_ScenDetails WHERE RunID = 9012 AND MetaDataTypeID = -1000 ORDER BY DataKindID")
        ' Each pair reads DataKindID:DataInst_ThreshID, sorted by kind.
        Assert.Equal({"1:101", "2:111", "500:131", "503:141"},
                     details.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString() & ":" & r(1).ToString()).ToArray())

        ' Keswick (11) on 1 October 2000: 8000 * (1 + 0.5 cos(-2.3)) * 0.8 (water year 2001).
        Dim q = rc.ScenarioData.Flows.FlowsTable.Select("LocationID = 11 AND Date = #10/01/2000#")
        ' The formula comes to about 4267.9, which the table holds as 4268.
        Assert.Equal(4268.0F, CSng(q(0)("Discharge")))
        Assert.Equal(New Date(1999, 10, 1), rc.ScenarioData.Flows.FirstDate)
        Assert.Equal("F", rc.ScenarioData.WaterTemperature.MyUnitsName)
        Assert.Equal(3, rc.ScenarioData.Stage.Locations.Rows.Count)

        ' X2 on 1 October 2001: EC 3600 at Emmaton (RKI 92) and 1800 at Rio Vista (RKI 101) give
        ' salinities 2.304 and 1.152, so X2 = 92 + 9 * 0.304 / 1.152 = 94.375 km.
        Assert.Equal(94.375, rc.ScenarioData.EC.GetAverageX2(New Date(2001, 10, 1), New Date(2001, 10, 1)), 2)
        Dim x2 = Query("SELECT X2, FromRKI, ToRKI FROM FSOut_X2 WHERE RunID = 9012 AND Date = '2001-10-01'")
        Assert.Equal(94.375, CDbl(x2.Rows(0)("X2")), 2)
        Assert.Equal(92.0F, CSng(x2.Rows(0)("FromRKI")))
        ' One X2 row per day: five years of 365 days plus 29 February in 2000 and in 2004 makes
        ' 1827.
        Assert.Equal(1827, CInt(Query("SELECT count(*) FROM FSOut_X2 WHERE RunID = 9012").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub AModelThatFailsEndsTheRunWithItsException()
        ' A scenario without a green sturgeon data set: building the GS1 model (PM 13) fails.
        Dim cdt = New DataMaster.DataMaster().oSQL
        ' The test scenario is deleted before it is inserted and again in Finally, so a row left
        ' by an aborted run cannot make the insert fail.
        Const sClean As String = "DELETE FROM ModelRun_Scenario WHERE ScenarioID = 9011"
        cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        cdt.DoGeneralCommand(CommandType.Text, "INSERT INTO ModelRun_Scenario (ScenarioID, ScenName, UserID, IsUsingObservedData, FlowID, WaterTemperatureID, SedimentID) VALUES (9011, 'No sturgeon', 1, true, 101, 111, 121)", "", False)
        Try
            Dim cb As New Recorder()
            ' Run's own Finally still removes run 9011's rows when RunEFTAll throws, and the empty
            ' check is never reached.
            Assert.ThrowsAny(Of Exception)(Sub() Run(9011, 9011, New List(Of Integer)({13}), {enumData.FLOW}, cb,
                Sub(rc)
                End Sub))
            ' The run's thread ends with no outcome message; one flow load and one model make the
            ' progress bar's range.
            Assert.Null(cb.Messages.Last())
            Assert.Equal(2, cb.MaxTasks)
        Finally
            cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        End Try
    End Sub

    <Fact>
    Public Sub ACancelledRunStopsBetweenTasksAndIsNotCompleted()
        ' Cancellation is reported once the first task has started, and IsModelRunCancelled
        ' returns True from then on.
        Dim cb As New Recorder() With {.CancelAfterStarts = 1}
        Run(9013, 2, New List(Of Integer), AllData, cb,
            Sub(rc)
                Assert.Equal("Model Run Cancelled: 9013", cb.Messages.Last())
                ' Exactly one task finished before the pipeline stopped, and the temperature data
                ' was never loaded.
                Assert.Equal(1, cb.Finished)
                Assert.Null(rc.ScenarioData.WaterTemperature)
                Assert.False(CBool(Query("SELECT IsCompleted FROM ModelRun_Runs WHERE RunID = 9013").Rows(0)(0)))
            End Sub)
    End Sub
End Class
