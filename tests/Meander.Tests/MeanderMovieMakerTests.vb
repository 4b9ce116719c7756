' MeanderMovieMaker (View > Meander Visualization...) on the example database behind the SQL Server
' stand-in (scripts/db.sh start; EFT_TDS_PORT picks the port).
Imports UserInterface
Imports UserInterface.InternalGlobals

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a freshly connected global g_AppState and its own image folder from the
''' constructor. The assembly attribute keeps the tests sequential, because they share that global
''' and one database, and one test empties a table the others read.
''' </summary>
Public Class MeanderMovieMakerTests
    Implements IDisposable

    ''' <summary>
    ''' A GUID in the name keeps each instance's folder apart, and Dispose deletes it with
    ''' everything the movie maker cached there.
    ''' </summary>
    Private ReadOnly m_sFolder As String = Path.Combine(Path.GetTempPath(), "MeanderTests-" & Guid.NewGuid().ToString("N"))

    ''' <summary>The program's state, connected as AppState.ConnectToDatabase does from the settings.</summary>
    Public Sub New()
        UseTestSettings()
        ' The settings are applied first and the state is connected next, so DataMaster is usable
        ' before any test queries through it.
        g_AppState = New AppState()
        g_AppState.ConnectToDatabase()
        Directory.CreateDirectory(m_sFolder)
        ' Pointing the output folder here makes the movie maker's image cache land in the folder
        ' whose files the first test counts.
        g_AppState.MeanderVisualizationImagesOutputFolder = m_sFolder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_sFolder, True)
    End Sub

    ''' <summary>
    ''' Tries a non-public property first and then a field, since WithEvents controls are properties
    ''' in VB. A name that is neither makes GetField return Nothing, and the call throws.
    ''' </summary>
    Private Shared Function Member(mm As MeanderMovieMaker, sName As String) As Object
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim p = GetType(MeanderMovieMaker).GetProperty(sName, flags)
        Return If(p IsNot Nothing, p.GetValue(mm), GetType(MeanderMovieMaker).GetField(sName, flags).GetValue(mm))
    End Function

    <Fact>
    Public Sub StartLoadsTheLocationsFramesAndCachesTheirImages()
        Using mm As New MeanderMovieMaker()
            Assert.True(mm.Initialize())
            mm.ChangeMMScenario(-1)
            Dim segments As ComboBox = Member(mm, "cmbSegments")
            Assert.Equal({"Sacramento River at Bend Bridge", "Sacramento River at Hamilton City"}, segments.Items.Cast(Of MMComboItem).Select(Function(i) i.m_sName).ToArray())
            ' Index 1 is Sacramento River at Hamilton City, the second of the two names asserted
            ' above.
            segments.SelectedIndex = 1

            CType(Member(mm, "btnStopGo"), ToolStripButton).PerformClick()

            Dim frames = CType(Member(mm, "m_ArrMovieFrames"), ArrayList).Cast(Of MovieFrame)()
            Assert.Equal({2005, 2006, 2007, 2008, 2009}, frames.Select(Function(f) f.m_nYear).ToArray())
            Assert.Equal({2000, 2001, 2002, 2003, 2004}, frames.Select(Function(f) f.m_nAWYear).ToArray())
            Assert.NotNull(Member(mm, "m_bmpReferenceImage"))
            Assert.Equal("Stop", CType(Member(mm, "btnStopGo"), ToolStripButton).Text)

            ' Each image is downloaded once into the cache folder, byte for byte as stored.
            Assert.Equal(6, Directory.GetFiles(m_sFolder).Length)
            Dim stored As Byte() = g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIQueryForMovieImage", "Img",
                "@InDataInstanceID^131|@InLocationID^13|@InDate^2007-09-30").Rows(0)(0)
            ' The cached file name is built from the procedure's arguments: data instance 131,
            ' location 13, then the day, month and year of 2007-09-30.
            Assert.Equal(stored, File.ReadAllBytes(Path.Combine(m_sFolder, "MVImage-131-13-30-9-2007.jpg")))
            Assert.True(File.Exists(Path.Combine(m_sFolder, "MVRefImage-131-13-30-9-2004.jpg")))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutScenariosTheUserIsToldAndInitializeFails()
        Dim sql = g_AppState.DataMaster.oSQL
        Dim scens As DataTable = sql.MakeDataTable(CommandType.StoredProcedure, "spUIGetMVScens", "MVScens", "")
        ' All scenarios are read into scens first and the table is emptied before the movie maker
        ' is created, so Initialize finds none.
        sql.DoGeneralCommand(CommandType.Text, "DELETE FROM MeanderMigration", "", False)
        Dim nDialogs As Integer = 0
        ' The message box is modal: close it from a timer running inside its loop.
        Using t As New Timer With {.Interval = 300}, mm As New MeanderMovieMaker()
            AddHandler t.Tick, Sub()
                                   ' Only modal forms are closed and counted; the movie maker
                                   ' itself is never shown, so nDialogs counts the message boxes
                                   ' it raises.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList()
                                       nDialogs += 1
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            Try
                Assert.False(mm.Initialize())
            Finally
                ' The rows are restored in Finally, so a failed assertion still leaves the
                ' scenarios for the other tests; only ID and Title are put back.
                For Each r As DataRow In scens.Rows
                    sql.DoGeneralCommand(CommandType.Text, "INSERT INTO MeanderMigration (MeanderMigrationID, Title) VALUES (@ID, @Title)",
                                         "@ID^" & r("MeanderMigrationID") & "|@Title^" & r("Title"), False)
                Next
            End Try
            Assert.Equal(1, nDialogs)
            Assert.Equal(0, CType(Member(mm, "cmbScenarios"), ComboBox).Items.Count)
        End Using
    End Sub

End Class
