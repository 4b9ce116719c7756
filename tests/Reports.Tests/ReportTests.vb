' Reports through the program's classes: ReportDefinition with DataMaster against the
' database behind the SQL Server stand-in (EFT_TDS_PORT), XLApplication with the Excel stand-in,
' and the preview dialog's checks. Needs scripts/db.sh start and a display (xvfb-run).
Imports UserInterface
Imports UserInterface.InternalGlobals
Imports DataMaster.XL_Manager

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds a new global AppState with a real main window and output folders under its own
''' temporary directory. The assembly attribute keeps the tests sequential because they share that
''' global state and the database.
''' </summary>
Public Class ReportTests
    Implements IDisposable

    Private ReadOnly m_sDir As String
    Private ReadOnly m_Main As MainWindowForm

    Public Sub New()
        UseTestDatabase()
        m_sDir = Path.Combine(Path.GetTempPath(), "eft-reports-" & Guid.NewGuid().ToString("N"))
        g_AppState = New AppState()
        m_Main = New MainWindowForm()
        g_AppState.MainWindow = m_Main
        ' The status bar is updated through BeginInvoke, which needs the window's handle.
        Assert.NotEqual(IntPtr.Zero, m_Main.Handle)
        ' Both output folders sit under m_sDir, so Dispose removes everything a test wrote.
        g_AppState.ReportTemplatesOutputFolder = Path.Combine(m_sDir, "XLTemplates")
        g_AppState.ReportsOutputFolder = Path.Combine(m_sDir, "Reports")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Main.Dispose()
        ' A file still held open leaves the directory behind rather than failing the run.
        Try
            Directory.Delete(m_sDir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>Runs act while closing every dialog it opens; returns the dialogs' texts.</summary>
    Private Function Dialogs(ByVal act As Action) As List(Of String)
        Dim lst As New List(Of String)
        ' The timer ticks on this thread, inside the modal loop of any dialog that act opens. Each
        ' tick closes every open modal form except the main window.
        Using t As New Timer() With {.Interval = 100}
            AddHandler t.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If f Is m_Main OrElse Not f.Modal Then Continue For
                        ' Where the form has a non-public msgbox_text field, its value is
                        ' recorded; otherwise the form's title is recorded.
                        Dim fi = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        lst.Add(If(fi Is Nothing, f.Text, CStr(fi.GetValue(f))))
                        f.Close()
                    Next
                End Sub
            t.Start()
            act()
        End Using
        ' The list is empty when act opened no modal dialog. The Using block disposes the timer
        ' before returning, so no tick runs after act has finished.
        Return lst
    End Function

    Private Function NewReport(ByVal nReportID As Integer, ByVal nYearStart As Integer, ByVal nYearEnd As Integer) As ReportDefinition
        ' The same start and end year makes an annual report and anything else a rollup, so 2001
        ' to 2001 gives AnnualIndicator.
        Dim rd As New ReportDefinition(If(nYearStart = nYearEnd, XLReportType.AnnualIndicator, XLReportType.RollupIndicator),
                                       nReportID, 1, 1, "Example base case", 14, "CH1 fall-run Chinook", nYearStart, nYearEnd)
        Dim xl As New XLApplication()
        ' The Excel instance is started before it is handed to Initialize along with a fresh
        ' DataMaster.
        xl.StartExcelInstance()
        rd.Initialize(New DataMaster.DataMaster(), xl)
        Return rd
    End Function

    Private Function TemplateRevision(ByVal sFile As String) As Integer
        ' The bytes are read into memory first, so the workbook does not hold the file open while
        ' it is read.
        Using wb As New XLWorkbook(New MemoryStream(File.ReadAllBytes(sFile)))
            ' The revision is the value in B1 of _Revisions, the cell that the out-of-date test
            ' names TemplateRevision.
            Return CInt(wb.Worksheet("_Revisions").Cell(1, 2).Value)
        End Using
    End Function

    <Fact>
    Public Sub CreateExcelReportWritesTheQueryRowsIntoTheWorkbook()
        Dim rd As ReportDefinition = NewReport(1, 2001, 2001)
        Assert.Empty(Dialogs(Sub() rd.CreateExcelReport()))

        ' The name carries the report type, the run and scenario numbers, the PM name with 14, and
        ' the year, here 2001.
        Assert.EndsWith("AnnualIndicator-Run(1)-Scenario(1)-CH1 fall-run Chinook(14)-2001.xlsm", rd.ReportFileName)
        Using wb As New XLWorkbook(New MemoryStream(File.ReadAllBytes(rd.ReportFileName)))
            Dim ws As IXLWorksheet = wb.Worksheet("Report")
            Assert.Equal("CH1 fall-run Chinook annual colours", ws.Cell("A1").GetString())
            ' spRptRunInfo (run ID only) at A3, spRptIndicatorAnnualColors at A6, thresholds at A9,
            ' the legend (no parameters) at G6: captions in the target row, rows below.
            Assert.Equal({"Run", "Scenario"}, {ws.Cell("A3").GetString(), ws.Cell("B3").GetString()})
            Assert.Equal({"1", "Example base case"}, {ws.Cell("A4").GetString(), ws.Cell("B4").GetString()})
            Assert.Equal({"Year", "PM", "Colour code", "Colour"}, Enumerable.Range(1, 4).Select(Function(c) ws.Cell(6, c).GetString()).ToArray())
            Assert.Equal({"2001", "CH1 fall-run Chinook", "1", "Good"}, Enumerable.Range(1, 4).Select(Function(c) ws.Cell(7, c).GetString()).ToArray())
            ' The blank row A8 separates the annual rows from the thresholds block that starts at
            ' A9.
            Assert.Equal("", ws.Cell("A8").GetString())
            Assert.Equal({"Threshold set", "CH1 fall-run Chinook", "0.75"}, {ws.Cell("A9").GetString(), ws.Cell("A10").GetString(), ws.Cell("B10").GetString()})
            Assert.Equal({"Colour code", "3", "Bad"}, {ws.Cell("G6").GetString(), ws.Cell("G9").GetString(), ws.Cell("H9").GetString()})
        End Using
    End Sub

    <Fact>
    Public Sub AnOutOfDateTemplateIsFetchedAgainAndACurrentCustomOneIsUsed()
        ' Report 1 needs template revision 2: a revision 1 copy in the Default folder is replaced.
        Dim sDefault As String = Path.Combine(g_AppState.GetReportsTemplateDefaultSubFolder(), "ReportTemplate1.xlt")
        ' A minimal revision-1 template: a Report sheet, plus a _Revisions sheet whose cells B1 to
        ' B4 are named and filled below.
        Using wb As New XLWorkbook()
            wb.Worksheets.Add("Report").Cell(1, 1).Value = "old template"
            Dim rev As IXLWorksheet = wb.Worksheets.Add("_Revisions")
            rev.Cell(1, 2).Value = 1
            rev.NamedRanges.Add("TemplateRevision", rev.Range("B1"))
            rev.NamedRanges.Add("TemplateDate", rev.Range("B2"))
            rev.NamedRanges.Add("DBVersionSchema", rev.Range("B3"))
            rev.NamedRanges.Add("EXEVersion", rev.Range("B4"))
            rev.Cell(2, 2).Value = "2000-01-01" : rev.Cell(3, 2).Value = 8 : rev.Cell(4, 2).Value = "1.0.18"
            wb.SaveAs(Path.Combine(m_sDir, "old.xlsx"))
        End Using
        ' The file is saved as .xlsx and copied under the .xlt name that the report looks for in
        ' the Default folder.
        File.Copy(Path.Combine(m_sDir, "old.xlsx"), sDefault)
        Dim rd As ReportDefinition = NewReport(1, 2002, 2002)
        ' TemplateIsCurrent gives -1 for this older revision before any report runs.
        Assert.Equal(-1, rd.TemplateIsCurrent(sDefault))
        Assert.Empty(Dialogs(Sub() rd.CreateExcelReport()))
        Assert.Equal(2, TemplateRevision(sDefault))
        Using wb As New XLWorkbook(New MemoryStream(File.ReadAllBytes(rd.ReportFileName)))
            Assert.Equal("CH1 fall-run Chinook annual colours", wb.Worksheet("Report").Cell("A1").GetString())
            ' A7 is the first data row under the captions in row 6, so it holds the report year,
            ' 2002.
            Assert.Equal("2002", wb.Worksheet("Report").Cell("A7").GetString())
        End Using

        ' A current template in the Custom folder comes first and is not replaced.
        Dim sCustom As String = Path.Combine(g_AppState.GetReportsTemplateCustomSubFolder(), "ReportTemplate1.xlt")
        ' The custom copy is made from the refreshed Default file, so it carries revision 2 and
        ' counts as current; only A1 is changed to tell it apart.
        Using wb As New XLWorkbook(New MemoryStream(File.ReadAllBytes(sDefault)))
            wb.Worksheet("Report").Cell(1, 1).Value = "custom layout"
            wb.SaveAs(Path.Combine(m_sDir, "custom.xlsx"))
        End Using
        File.Copy(Path.Combine(m_sDir, "custom.xlsx"), sCustom)
        rd = NewReport(1, 2003, 2003)
        Assert.Empty(Dialogs(Sub() rd.CreateExcelReport()))
        Using wb As New XLWorkbook(New MemoryStream(File.ReadAllBytes(rd.ReportFileName)))
            Assert.Equal("custom layout", wb.Worksheet("Report").Cell("A1").GetString())
            Assert.Equal("2003", wb.Worksheet("Report").Cell("A7").GetString())
        End Using
    End Sub

    ''' <summary>Pumps the window's messages (the report thread's status calls) until done() or 60 s.</summary>
    Private Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim t0 As Date = Date.Now
        ' DoEvents runs the status calls that the report thread posts with BeginInvoke; without
        ' pumping, those posted calls would not run on this thread.
        Do Until done()
            Assert.True(Date.Now - t0 < TimeSpan.FromSeconds(60), "timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub ACancelledRunWritesNoReportAndTheNextRunDoes()
        g_AppState.ShowRepsInXL = False
        Dim sOut As String = g_AppState.ReportsOutputFolder
        ' A function, so that each run gets its own ReportDefinition object rather than one a
        ' previous run already used.
        Dim lst = Function() New List(Of ReportDefinition) From {
            New ReportDefinition(XLReportType.AnnualDiagnostic, 4, 2, 2, "Example alternative", -1, "N/A", 2003, 2003)}
        Assert.Empty(Dialogs(
            Sub()
                ' The flag is set before the run starts. The test then waits for the flag to be
                ' cleared and for the run to end, and expects no file.
                g_AppState.ReportRunCancelled = True
                Call New ReportGenerator().CreateReports(lst())
                WaitFor(Function() Not g_AppState.ReportRunCancelled)
                WaitFor(Function() Not g_AppState.ReportsStillRunning)
                Assert.Empty(Directory.GetFiles(sOut))

                ' The second run starts with the flag cleared and writes exactly one file. Waiting
                ' for ReportsStillRunning to clear as well lets the run finish before the file is
                ' read.
                Call New ReportGenerator().CreateReports(lst())
                WaitFor(Function() Directory.GetFiles(sOut).Length = 1)
                WaitFor(Function() Not g_AppState.ReportsStillRunning)
            End Sub))
        Using wb As New XLWorkbook(New MemoryStream(File.ReadAllBytes(Directory.GetFiles(sOut)(0))))
            ' Report 4 writes spRptSacramentoColorSummary to its Summary sheet: run 2's Sacramento River PMs in 2003.
            Dim ws As IXLWorksheet = wb.Worksheet("Summary")
            Assert.Equal({"PM", "GS1 green sturgeon", "1"}, {ws.Cell("A1").GetString(), ws.Cell("A2").GetString(), ws.Cell("B2").GetString()})
            Assert.Equal("Example alternative", wb.Worksheet("Report").Cell("B4").GetString())
        End Using
    End Sub

    <Fact>
    Public Sub AutocleanDeletesReportsOlderThanTheSetDaysOnlyWhenOn()
        Dim sOut As String = g_AppState.ReportsOutputFolder
        Dim sOld As String = Path.Combine(sOut, "old.xlsm"), sNew As String = Path.Combine(sOut, "new.xlsm")
        File.WriteAllText(sOld, "") : File.WriteAllText(sNew, "")
        ' Both times are set ten days back, beyond the seven-day limit set below, while the new
        ' file keeps today's times.
        File.SetCreationTime(sOld, Date.Now.AddDays(-10)) : File.SetLastWriteTime(sOld, Date.Now.AddDays(-10))
        g_AppState.AutoDeleteDays = 7
        g_AppState.AutoDeleteReps = False
        ' With AutoDeleteReps off, the old file survives; once it is on, the old file is deleted
        ' and the recent one is kept.
        ReportGenerator.AutocleanOldReports()
        Assert.True(File.Exists(sOld))
        g_AppState.AutoDeleteReps = True
        ReportGenerator.AutocleanOldReports()
        Assert.False(File.Exists(sOld))
        Assert.True(File.Exists(sNew))
        g_AppState.AutoDeleteReps = False
    End Sub

    ''' <summary>The preview dialog's Continue with n of the rows ticked: the dialog result and any messages.</summary>
    Private Function Continue_(ByVal nRows As Integer, ByVal nTicked As Integer, ByRef result As DialogResult) As List(Of String)
        ' Each row is ticked when its index is at most nTicked, and it covers the single year 1999
        ' + i, so row 1 is 2000.
        Dim dt As DataTable = ReportsPreviewDialog.CreateReportPreviewDataTable()
        For i As Integer = 1 To nRows
            dt.Rows.Add(i <= nTicked, 1, 1, CInt(XLReportType.AnnualIndicator), 1, 14, "Example base case",
                        "CH1 fall-run Chinook annual colours", "Annual", "CH1 fall-run Chinook", (1999 + i).ToString(), (1999 + i).ToString())
        Next
        Using dlg As New ReportsPreviewDialog()
            dlg.Initialize(dt)
            ' The dialog is shown non-modal with the main window as owner, so the Dialogs filter
            ' skips the preview and closes only the messages it raises.
            dlg.Show(m_Main)
            Dim msgs As List(Of String) = Dialogs(
                Sub() dlg.GetType().GetMethod("OnContinueButtonClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, Nothing))
            result = dlg.DialogResult
            Return msgs
        End Using
    End Function

    <Fact>
    Public Sub PreviewRefusesNoReportAndTooManyReports()
        ' The expected texts come from the same resource file the program reads, so the checks do
        ' not depend on the wording.
        Dim res As New Resources.ResourceManager("UserInterface.Resources", GetType(AppState).Assembly)
        ' Reports > Create... with no viewer's reports selected stops before the preview.
        Assert.Equal({res.GetString("S_UI_AT_LEAST_ONE_INDICATOR")}, Dialogs(
            Sub() m_Main.GetType().GetMethod("OnCreateReports", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m_Main, Nothing)))
        Dim result As DialogResult
        ' Three rows with none ticked give exactly one message, asking for a report, and the
        ' result is not OK.
        Assert.Equal({res.GetString("S_UI_MUST_SELECT_ONE_REPORT")}, Continue_(3, 0, result))
        Assert.NotEqual(DialogResult.OK, result)
        Dim nMax As Integer = g_AppState.MaxAllowedReports
        ' With nMax + 1 rows ticked, the limit message names nMax. With nMax ticked out of nMax +
        ' 1 rows, the check passes with no message, so the limit counts ticked rows.
        Assert.Equal({String.Format(res.GetString("S_TOO_MANY_REPORTS"), nMax)}, Continue_(nMax + 1, nMax + 1, result))
        Assert.NotEqual(DialogResult.OK, result)
        Assert.Empty(Continue_(nMax + 1, nMax, result))
        Assert.Equal(DialogResult.OK, result)
    End Sub

End Class
