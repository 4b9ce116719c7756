' DataMaster's CDT against the database behind the SQL Server stand-in (scripts/db.sh start).
' The connection values are the ones scripts/db.sh sets up (EFT_* variables override both).

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CDTDatabaseTests

    ''' <summary>As DataMaster.New builds it from the program's DB_FullMode_* settings.</summary>
    Private Shared Function NewCDT() As DataMaster.CDT
        ' Every call builds a new CDT with a standard login, so a test that changes the database
        ' can open a second one and see the change.
        Return New DataMaster.CDT(DataMaster.CDT.enumSQLConnectionForced.NO_PassInfoDynamic, "",
                                  DataMaster.CDT.enumSQLConnectionType.StandardLogin,
                                  Env("EFT_DB_NAME", "EFT"), Env("EFT_DB_USER", "eft"), Env("EFT_DB_PASSWORD", "eft"),
                                  DbServer(), "SSPI", "False")
    End Function

    <Fact>
    Public Sub ConstructorReadsBothVersionsAndTheSeedIsCompatible()
        Dim cdt = NewCDT()
        ' The seed holds schema version 8 and data version 1 and requires the program to be
        ' version 1.0.18.
        Assert.Equal(8, cdt.VersionSchema)
        Assert.Equal(1, cdt.VersionData)
        Assert.Equal({1, 0, 18}, {cdt.EXEVersionMajorRequired, cdt.EXEVersionMinorRequired, cdt.EXEVersionBuildRequired})
        ' n starts at 99 so the assertion shows IsCompatible overwrites it, with 0 when the
        ' database fits.
        Dim n As Integer = 99
        Assert.True(cdt.IsCompatible(n))
        Assert.Equal(0, n)
    End Sub

    <Fact>
    Public Sub SchemaBelowEightIsNotCompatible()
        Dim cdt = NewCDT()
        ' This changes the shared database; the Finally puts 8 back, and the assembly attribute
        ' keeps other tests from running meanwhile.
        cdt.DoGeneralCommand(CommandType.Text, "UPDATE VersionSchema SET Version = 7", "", False)
        Try
            Dim n As Integer
            ' A second CDT is built after the update to read the lowered version; the test expects
            ' incompatible with n set to 1.
            Assert.False(NewCDT().IsCompatible(n))
            Assert.Equal(1, n)
        Finally
            cdt.DoGeneralCommand(CommandType.Text, "UPDATE VersionSchema SET Version = 8", "", False)
        End Try
    End Sub

    <Fact>
    Public Sub MakeDataTableReturnsAStartupLookup()
        Dim dt As DataTable = NewCDT().MakeDataTable(CommandType.StoredProcedure, "spUIGetEcoRegions", "EcoRegions", "")
        Assert.Equal({"EcoRegionDisplayID", "EcoRegionDisplayName", "EcoRegionDescription", "IsImplemented", "SortOrder"},
                     dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        ' Three of the seeded eco regions are implemented, and ID 2 is named Delta.
        Assert.Equal(3, New DataView(dt, "IsImplemented=1", "SortOrder", DataViewRowState.CurrentRows).Count)
        Assert.Equal("Delta", dt.Select("EcoRegionDisplayID=2")(0)("EcoRegionDisplayName"))
    End Sub

    <Fact>
    Public Sub CreateDataSetLoadsRunsWithDates()
        Dim ds As DataSet = NewCDT().CreateDataSet(CommandType.StoredProcedure, "spUIGetAllRuns", "Runs")
        Dim runs As DataTable = ds.Tables("Runs")
        Assert.Equal(2, runs.Select("IsCompleted=1").Length)
        ' SimEnd comes back as a Date, so a DataRow comparison against a Date holds.
        Assert.Equal(New Date(2004, 9, 30), runs.Select("RunID=1")(0)("SimEnd"))
    End Sub

    <Fact>
    Public Sub ParameterisedCallsRoundTrip()
        Dim cdt = NewCDT()
        Dim before As DataRow = cdt.MakeDataTable(CommandType.StoredProcedure, "spUIGetAllRuns", "Runs", "").Select("ScenarioID=2")(0)
        Try
            ' Parameters go as name^value pairs separated by "|"; a non-ASCII letter and single
            ' quotes in the values show they are stored as sent, not cut or escaped.
            cdt.DoGeneralCommand(CommandType.StoredProcedure, "spUIUpdateScenarioDetails",
                                 "@InScenarioID^2|@InScenarioName^Renamed ä|@InScenarioDescription^Text with 'quotes' is true|")
            Dim after As DataRow = cdt.MakeDataTable(CommandType.StoredProcedure, "spUIGetAllRuns", "Runs", "").Select("ScenarioID=2")(0)
            Assert.Equal("Renamed ä", after("ScenarioName"))
            Assert.Equal("Text with 'quotes' is true", after("ScenarioDescription"))
        Finally
            ' Restores the name and description read before the change, even when an assertion
            ' above fails.
            cdt.DoGeneralCommand(CommandType.StoredProcedure, "spUIUpdateScenarioDetails",
                                 "@InScenarioID^2|@InScenarioName^" & before("ScenarioName") & "|@InScenarioDescription^" & before("ScenarioDescription"))
        End Try
        ' Data instance 112 is the alternative temperature set, expected to be flagged as a draft.
        Dim md As DataTable = cdt.MakeDataTable(CommandType.StoredProcedure, "spUIGetMetaData", "MetaData", "@InDataInstanceID^112")
        Assert.Equal("Example water temperatures, alternative", md.Rows(0)("Title"))
        Assert.Equal(1, md.Rows(0)("IsDraft"))
    End Sub

    <Fact>
    Public Sub FailedCommandInATransactionRollsItBack()
        Dim cdt = NewCDT()
        ' The connection is opened by hand so both commands run inside the one transaction begun
        ' on it.
        cdt.DBServer.Open()
        Dim trn As SqlTransaction = cdt.DBServer.BeginTransaction()
        cdt.DoInsertCommand(CommandType.Text, "UPDATE ModelRun_Scenario SET ScenDescription = 'in transaction' WHERE ScenarioID = 1", "", False, True, trn, False)
        ' Setting the integer key to 'x' fails; the transaction is never committed, and closing
        ' the connection rolls it back, so the first update must be gone.
        Assert.Throws(Of SqlException)(Sub() cdt.DoInsertCommand(CommandType.Text, "UPDATE ModelRun_Scenario SET ScenarioID = 'x' WHERE ScenarioID = 1", "", False, True, trn, False))
        cdt.DBServer.Close()
        Dim row As DataRow = cdt.MakeDataTable(CommandType.StoredProcedure, "spUIGetAllRuns", "Runs", "").Select("ScenarioID=1")(0)
        Assert.NotEqual("in transaction", row("ScenarioDescription"))
    End Sub

    <Fact>
    Public Sub SqlErrorsReachTheCallerAsSqlException()
        Dim cdt = NewCDT()
        ' Deleting user 1 breaks a foreign key; the test expects error number 547 as a
        ' SqlException at the caller, not wrapped or swallowed.
        Dim ex = Assert.Throws(Of SqlException)(Sub() cdt.DoDelete(CommandType.Text, "DELETE FROM User_Users WHERE ID = 1", ""))
        Assert.Equal(547, ex.Number)
        Assert.Contains("foreign key", ex.Message)
    End Sub

End Class
