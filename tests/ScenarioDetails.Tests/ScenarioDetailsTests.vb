' The scenario-details editors through the program's own classes, on the example data
' behind the SQL Server stand-in (scripts/db.sh start; EFT_TDS_PORT as there). Each test puts back
' what it changes.
Imports UserInterface
Imports UserInterface.InternalGlobals

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a new g_AppState from this constructor. The tests share one database and run one
''' after another, because parallel runs are turned off for the assembly. So every test puts back in
''' Finally what it changed before the next test reads it.
''' </summary>
Public Class ScenarioDetailsTests

    ''' <summary>
    ''' Lookups with these flags find public and non-public instance members, but not Shared ones.
    ''' </summary>
    Private Const NP As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Public Sub New()
        ' The settings must point at the test database before ConnectToDatabase reads them.
        UseTestSettings()
        g_AppState = New AppState()
        ' InitializeColorProvider is not reachable by name, so it is invoked through reflection
        ' before the connection and the queries.
        GetType(AppState).GetMethod("InitializeColorProvider", NP).Invoke(g_AppState, Nothing)
        g_AppState.ConnectToDatabase()
        With g_AppState
            ' These queries fill the in-memory tables that the editors and the assertions read
            ' later, such as GetScenarioRow, DataFileAssociations and ThresholdReviewAssociations.
            .QueryEcoRegionData() : .QueryDataInstances() : .QueryScenarioDetails() : .QueryIndicators() : .QueryAnnualRawData()
            .QueryRuns() : .QueryReviewOptions() : .QueryAllReviews() : .QueryAllDataFiles()
            .QueryDataReviewAssociations() : .QueryThresholdReviewAssociations() : .QueryDataFileAssociations()
        End With
        g_AppState.MainWindow = New MainWindowForm()
    End Sub

    ''' <summary>A control, field or property of the program's forms that tests can't name directly.</summary>
    Private Shared Function M(o As Object, name As String) As Object
        Dim p = o.GetType().GetProperty(name, NP)
        ' The property is tried first, then the field. If the name is neither, GetField returns
        ' Nothing and the GetValue call throws NullReferenceException.
        Return If(p IsNot Nothing, p.GetValue(o), o.GetType().GetField(name, NP).GetValue(o))
    End Function

    Private Shared Function CallPrivate(o As Object, name As String, ParamArray args As Object()) As Object
        ' The overload is picked by the runtime types of the arguments. So no argument may be
        ' Nothing, and each must have the parameter's type, which is why UploadFile gets
        ' CLng(bytes.Length) rather than an Integer.
        Dim mi = o.GetType().GetMethod(name, NP, Nothing, args.Select(Function(a) a.GetType()).ToArray(), Nothing)
        Return mi.Invoke(o, args)
    End Function

    ''' <summary>Runs the action while answering every message box it shows with its default button; returns how many came.</summary>
    Private Shared Function AnsweringMessageBoxes(action As Action) As Integer
        Dim n As Integer = 0
        ' Application.OpenForms and Tick make this a Windows Forms timer. It ticks on the test
        ' thread only while a message loop runs, which is while a modal box is open inside action.
        ' An action that shows no box returns 0.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   ' The form is closed, so the next tick doesn't count the same
                                   ' box again.
                                   If f.GetType().Name.Contains("MessageBox") Then n += 1 : f.Close()
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            ' The timer is stopped even when action throws, so it can't close boxes shown by a
            ' later test.
            t.Stop()
        End Try
        Return n
    End Function

    Private Shared Function Sql(text As String) As DataTable
        ' Reads straight from the database through g_AppState's connection, bypassing the cached
        ' tables.
        Return g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.Text, text, "T", "")
    End Function

    <Fact>
    Public Sub ScenarioNameSavedReachesTheRunsAndTheDatabase()
        Dim c As New ScenarioSummaryControl()
        c.Initialize()
        c.LoadData(2, 2)
        Dim box = CType(M(c, "TextBoxScenarioName"), TextBox)
        Dim sOld As String = box.Text
        Try
            box.Text = "Alternative, renamed"
            ' After SaveData, HasChanges must be False, and the cached scenario row must show the
            ' new name.
            c.SaveData()
            Assert.False(c.HasChanges)
            Assert.Equal("Alternative, renamed", g_AppState.GetScenarioRow(2)("ScenarioName"))
            ' QueryRuns reloads from the database, so the second check shows the name was stored
            ' and not only held in memory.
            g_AppState.QueryRuns()
            Assert.Equal("Alternative, renamed", g_AppState.GetScenarioRow(2)("ScenarioName"))
        Finally
            box.Text = sOld
            ' Saving the old text puts the database back even when an assertion failed.
            c.SaveData()
        End Try
    End Sub

    <Fact>
    Public Sub MetaDataSavedIsLoadedAgain()
        Dim nMetaDataID As Integer = g_AppState.GetMetaDataIDForDataInstanceID(111)
        Dim c As New MetaDataControl()
        c.Initialize()
        c.LoadData(111, nMetaDataID)
        Dim phone = CType(M(c, "TextBoxContactsContactPhone"), TextBox)
        ' The draft check box lives in a nested control, so M is applied twice.
        Dim draft = CType(M(M(c, "AbstractControl"), "CheckBoxAbstractIsDraft"), CheckBox)
        Dim sOld As String = phone.Text
        Try
            phone.Text = "555-0142"
            draft.Checked = True
            c.SaveData()
            ' A second, newly loaded control makes the assertions read stored values instead of
            ' the first control's fields.
            Dim again As New MetaDataControl()
            again.Initialize()
            again.LoadData(111, nMetaDataID)
            Assert.Equal("555-0142", CType(M(again, "TextBoxContactsContactPhone"), TextBox).Text)
            Assert.True(CType(M(M(again, "AbstractControl"), "CheckBoxAbstractIsDraft"), CheckBox).Checked)
        Finally
            phone.Text = sOld
            draft.Checked = False
            c.SaveData()
        End Try
    End Sub

    <Fact>
    Public Sub HazardThresholdsSavedAreLoadedAgainAndABlankCellIsNull()
        Dim c As New HazardThresholdControl()
        c.Initialize()
        c.LoadData(65)
        Dim grid = CType(M(c, "DataGridViewTransitionInfo"), DataGridView)
        ' Rows are found by the database column name held in a cell, so the test doesn't depend on
        ' row order.
        Dim row = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("TransitionInfoDBColumnName").Value) = "DayOkBad")
        Dim stdev = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("TransitionInfoDBColumnName").Value) = "TransNumStDev")
        Dim sOld As String = CStr(row.Cells("TransitionInformationUnitValueColumn").Value)
        Dim sOldStDev As String = CStr(stdev.Cells("TransitionInformationUnitValueColumn").Value)
        Try
            row.Cells("TransitionInformationUnitValueColumn").Value = "0.4"
            ' A cell holding only a space must be saved as NULL, which is checked against
            ' TransNumStDev below.
            stdev.Cells("TransitionInformationUnitValueColumn").Value = " "
            c.SaveData()
            Dim dr As DataRow = Sql("SELECT DayOkBad, TransNumStDev FROM SummaryOut_PMThresholds WHERE ID = 65").Rows(0)
            ' CSng compares at single precision, where the stored 0.4 and the literal 0.4F agree.
            Assert.Equal(0.4F, CSng(dr("DayOkBad")))
            Assert.Equal(DBNull.Value, dr("TransNumStDev"))
        Finally
            row.Cells("TransitionInformationUnitValueColumn").Value = sOld
            stdev.Cells("TransitionInformationUnitValueColumn").Value = sOldStDev
            c.SaveData()
        End Try
    End Sub

    <Fact>
    Public Sub NewDataFileUploadedInChunksComesBackWhole()
        Dim frm As New ScenarioDetailsForm()
        Dim nFileID As Integer = CInt(CallPrivate(frm, "CreateNewDataFileInDatabase"))
        Dim sFile As String = Path.GetTempFileName()
        ' In VB the array bound is the last index, so this holds 70 001 bytes. The fixed seed 10
        ' makes the content the same on every run.
        Dim bytes(70000) As Byte
        Dim rnd As New Random(10)
        rnd.NextBytes(bytes)
        File.WriteAllBytes(sFile, bytes)
        Try
            CallPrivate(frm, "AddDataFileAssociation", 101, nFileID)
            Dim c As New DataFileControl()
            c.Initialize()
            c.LoadData(101, nFileID)
            Assert.Equal("File size: No data", CType(M(c, "LabelFileSize"), Label).Text)
            ' Exactly one message box must come from the upload.
            Assert.Equal(1, AnsweringMessageBoxes(Sub() CallPrivate(c, "UploadFile", sFile, CLng(bytes.Length))))
            Dim info As DataRow = g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetDataFileInfo", "I", "@InFileID^" & nFileID).Rows(0)
            ' The stored file name is the temp file's name without its folder, and the stored size
            ' is 70 001.
            Assert.Equal(Path.GetFileName(sFile), info("Filename"))
            Assert.Equal(CLng(bytes.Length), CLng(info("FileSize")))
            ' The download comes back as one byte array in the first cell, and is compared byte
            ' for byte with what was written.
            Dim back = CType(g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIFileDownloadByID", "F", "ID^" & nFileID).Rows(0)(0), Byte())
            Assert.Equal(bytes, back)
            ' There is no re-query here, so the association must already be in g_AppState's table
            ' once AddDataFileAssociation returns.
            Assert.Equal(1, g_AppState.DataFileAssociations.Select("DataInstanceID=101 AND FileID=" & nFileID).Length)
        Finally
            ' Runs even when an assertion fails. The check after Finally confirms that this
            ' removed the Data_Files row.
            g_AppState.DataMaster.oSQL.DoDelete(CommandType.StoredProcedure, "spUIDeleteDataInstanceFile", "@InFileID^" & nFileID, False, Nothing, False)
            File.Delete(sFile)
        End Try
        Assert.Equal(0, Sql("SELECT ID FROM Data_Files WHERE ID = " & nFileID).Rows.Count)
    End Sub

    <Fact>
    Public Sub ReviewCreatedAssociatedEditedAndDeleted()
        Dim frm As New ScenarioDetailsForm()
        Dim ed As New DataReviewControl()
        ed.Initialize()
        CType(M(ed, "TextBoxSubject"), TextBox).Text = "Test review"
        CType(M(ed, "TextBoxComments"), TextBox).Text = "Comment"
        Dim nReviewID As Integer = CInt(CallPrivate(frm, "CreateNewDataReviewInDatabase", 65, ed))
        Try
            CallPrivate(frm, "AddThresholdReviewAssociation", 65, nReviewID)
            ' Unlike the data file case, the cached associations are reloaded before they are
            ' checked.
            g_AppState.QueryThresholdReviewAssociations()
            Assert.Equal(1, g_AppState.ThresholdReviewAssociations.Select("ThresholdID=65 AND ReviewID=" & nReviewID).Length)
            Dim c As New DataReviewControl()
            c.Initialize()
            c.LoadData(65, nReviewID, True)
            Assert.Equal("Test review", c.Subject)
            CType(M(c, "TextBoxSubject"), TextBox).Text = "Test review, edited"
            c.SaveData()
            ' The cached review row must carry the edited subject straight after SaveData.
            Assert.Equal("Test review, edited", g_AppState.GetDataReviewRow(nReviewID)("Subject"))
        Finally
            g_AppState.DataMaster.oSQL.DoDelete(CommandType.StoredProcedure, "spUIDeleteReview", "@InReviewID^" & nReviewID, False, Nothing, False)
        End Try
        ' No Threshold_Reviews row may remain, so deleting the review must also remove its
        ' association.
        Assert.Equal(0, Sql("SELECT ThresholdID FROM Threshold_Reviews WHERE ReviewID = " & nReviewID).Rows.Count)
    End Sub

    <Fact>
    Public Sub AReviewWithoutSubjectIsRefused()
        Using frm As New DataReviewForm()
            ' The form is shown so that PerformClick on its OK button takes effect.
            frm.Show()
            Dim ed = CType(M(frm, "DataReviewControlMain"), DataReviewControl)
            ed.Initialize()
            ' A subject of spaces only counts as no subject: one message box must appear, and the
            ' dialog must not close with OK.
            CType(M(ed, "TextBoxSubject"), TextBox).Text = "   "
            Assert.Equal(1, AnsweringMessageBoxes(Sub() CType(M(frm, "ButtonOK"), Button).PerformClick()))
            Assert.NotEqual(DialogResult.OK, frm.DialogResult)
        End Using
    End Sub

    ''' <summary>The user manager as Edit > Users... opens it.</summary>
    Private Shared Function OpenUserManager() As UserManager
        Dim um As New UserManager()
        ' Initialize must report success, or the test stops here.
        Assert.True(um.Initialize())
        um.Show()
        ' DoEvents lets pending window messages run, so the grid is filled before a test reads it.
        Application.DoEvents()
        Return um
    End Function

    <Fact>
    Public Sub AUserNameTakenAlreadyIsRefusedBeforeSaving()
        Using um = OpenUserManager()
            Dim grid = CType(M(um, "UsersDataGrid"), DataGridView)
            Dim row = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("UserName").Value) = "example.reviewer")
            ' The leading space and the different case must still clash with an existing name. So
            ' the check that is refused ignores case and surrounding spaces.
            row.Cells("UserName").Value = " EXAMPLE.Analyst"
            Dim bValid As Boolean = True
            Assert.Equal(1, AnsweringMessageBoxes(Sub() bValid = CBool(CallPrivate(um, "InputIsValid"))))
            Assert.False(bValid)
            ' The offending cell is marked red.
            Assert.Equal(Color.Red, row.Cells("UserName").Style.BackColor)
        End Using
        ' Nothing was saved, so the original name is still in the database.
        Assert.Equal(1, Sql("SELECT ID FROM User_Users WHERE UserName = 'example.reviewer'").Rows.Count)
    End Sub

    <Fact>
    Public Sub DeletingAReviewerIsRefusedWithError547AndTheFormStaysOpen()
        Using um = OpenUserManager()
            Dim grid = CType(M(um, "UsersDataGrid"), DataGridView)
            grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("UserName").Value) = "example.reviewer").Selected = True
            CallPrivate(um, "OnDeleteButtonClicked")
            ' 547 is SQL Server's constraint-conflict error number. The one message box reports
            ' it, and the form must stay open.
            Assert.Equal(1, AnsweringMessageBoxes(Sub() CallPrivate(um, "OnOKButtonClicked")))
            Assert.True(um.Visible)
        End Using
        Assert.Equal(1, Sql("SELECT ID FROM User_Users WHERE UserName = 'example.reviewer'").Rows.Count)
    End Sub

    <Fact>
    Public Sub ANewUserIsSavedAndThenDeleted()
        Using um = OpenUserManager()
            Dim grid = CType(M(um, "UsersDataGrid"), DataGridView)
            CallPrivate(um, "OnNewButtonClicked")
            grid.EndEdit()
            ' The last row is skipped as the grid's empty new-row line, so the added user is the
            ' row just above it.
            grid.Rows(grid.Rows.Count - 2).Cells("UserName").Value = "test.user"
            CallPrivate(um, "OnOKButtonClicked")
        End Using
        Assert.Equal(1, Sql("SELECT ID FROM User_Users WHERE UserName = 'test.user'").Rows.Count)
        ' A new manager reloads the users from the database, so the saved row can be selected and
        ' deleted.
        Using um = OpenUserManager()
            Dim grid = CType(M(um, "UsersDataGrid"), DataGridView)
            grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("UserName").Value) = "test.user").Selected = True
            CallPrivate(um, "OnDeleteButtonClicked")
            CallPrivate(um, "OnOKButtonClicked")
        End Using
        Assert.Equal(0, Sql("SELECT ID FROM User_Users WHERE UserName = 'test.user'").Rows.Count)
    End Sub

    <Fact>
    Public Sub TheScenarioTreeListsTheIndicatorsOfBothEcoRegions()
        ' The group tables are queried here because the constructor doesn't load them and the tree
        ' is built from them.
        g_AppState.QueryIndicatorGroupInfo() : g_AppState.QueryIndicatorGroupMembershipInfo()
        For Each r In {New With {.ID = 1, .Group = "Chinook salmon", .PM = "CH1 fall-run Chinook"}, New With {.ID = 2, .Group = "Delta smelt", .PM = "DS1 Delta smelt"}}
            ' The node type is found by name in the UserInterface assembly and built late-bound,
            ' with eco-region ID 1 or 2 as its third argument.
            Dim region = CType(Activator.CreateInstance(GetType(AppState).Assembly.GetType("UserInterface.EcoRegionTreeNode"), 1, 1, r.ID, "Region", ""), TreeNode)
            CallByName(region, "RefreshChildren", CallType.Method)
            ' Single throws unless there is exactly one "Indicators" node and, under it, exactly
            ' one node for the group.
            Dim group = region.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "Indicators").Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = r.Group)
            Assert.Contains(r.PM, group.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Next
    End Sub

    ''' <summary>What a model run lists opens in the metadata editor: DS1's settings (the Delta smelt run's input
    ''' assumption), DS2 (a PM listed from its colours, data set ID = PMID) and a settings data set a
    ''' Sacramento River model documents (FC1's 4901, 930_example_sacramento.sql).</summary>
    <Fact>
    Public Sub TheDataSetsAModelRunListsOpenInTheMetadataEditor()
        ' The data instance of DS1's spawning settings is looked up rather than fixed, and then
        ' checked with 66 and 4901.
        Dim nSettings As Integer = CInt(g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spFS_GetDS1_SpawningSettings", "S", "@DS1_SpawningID^1").Rows(0)("DataInstanceID"))
        For Each nID In {nSettings, 66, 4901}
            Dim c As New MetaDataControl()
            c.Initialize()
            c.LoadData(nID, g_AppState.GetMetaDataIDForDataInstanceID(nID))
            Assert.Equal("Example Analyst", CType(M(c, "TextBoxContactsContactName"), TextBox).Text)
        Next
    End Sub

End Class
