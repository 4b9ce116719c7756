' Viewers, viewer sets and preferences through the program's own classes, on the example
' data behind the SQL Server stand-in (scripts/db.sh start; EFT_TDS_PORT as there).
Imports System.Reflection
Imports UserInterface
Imports UserInterface.InternalGlobals

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds the program state from scratch in the shared global g_AppState and disposes the
''' main window in Finally. Because that state is shared, the assembly attribute above turns off
''' parallel test runs.
''' </summary>
Public Class ViewersTests

    ''' <summary>What Startup does before the main window opens: settings, connection, the data sets.</summary>
    Private Shared Function StartProgram() As MainWindowForm
        UseTestSettings()
        ' A new AppState on every call, so no colours, viewer limit or flags changed by an earlier
        ' test carry over.
        g_AppState = New AppState()
        ' The method is not public, so it is called by reflection. Tests below change
        ' g_AppState.Colors right after StartProgram and rely on it being set up here.
        GetType(AppState).GetMethod("InitializeColorProvider", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g_AppState, Nothing)
        g_AppState.ConnectToDatabase()
        ' Both flags are set directly, so this start skips the program-version check.
        g_AppState.ConnectedToDatabase = True
        g_AppState.EXEDBCompatible = True
        With g_AppState
            ' CreateBaseAnnualDataTable comes after all the queries.
            ' ARunNotCompletedWithColoursLeavesTheStartWhole checks the BaseAnnualData these calls
            ' produce.
            .QueryEcoRegionData() : .QueryDataInstances() : .QueryScenarioDetails() : .QueryIndicators()
            .QueryIndicatorGroupInfo() : .QueryIndicatorGroupMembershipInfo() : .QueryIndicatorReports()
            .QueryAllReports() : .QueryAnnualRawData() : .QueryRuns() : .QueryDateRanges() : .CreateBaseAnnualDataTable()
        End With
        Dim main As New MainWindowForm()
        ' Initialize runs before returning, so callers get a window that is ready to Show or to
        ' host viewer forms.
        main.Initialize()
        Return main
    End Function

    Private Shared Sub Choose(v As EFTViewer, nRunID As Integer, nIndicatorID As Integer, years As Integer())
        ' Select(...)(0) throws if the example data has no such run, indicator or year, so a
        ' missing row fails the test here. Choices are only ever added, never cleared.
        v.RunsTable.Select("RunID=" & nRunID)(0)("RunSelected") = True
        v.IndicatorsTable.Select("IndicatorID=" & nIndicatorID)(0)("IndicatorSelected") = True
        For Each y In years
            v.YearsTable.Select("YearValue=" & y)(0)("YearSelected") = True
        Next
    End Sub

    ''' <summary>The main window shown, File > New, its viewer on run 1, indicator 14, 2000-2001, in Annual.</summary>
    Private Shared Function NewViewerSetInAnnual(main As MainWindowForm) As EFTViewerForm
        main.Show()
        ' Menu items are found by their control names, so renaming an item breaks every test that
        ' clicks it.
        CType(main.MainMenuStrip.Items("MenuFile"), ToolStripMenuItem).DropDownItems("MenuFileNew").PerformClick()
        ' Single fails unless File > New opened exactly one viewer form.
        Dim v = main.MdiChildren.OfType(Of EFTViewerForm)().Single()
        Choose(v.Viewer, 1, 14, {2000, 2001})
        ' The criteria are marked changed before the switch, so Annual is built from the choices
        ' just made.
        v.SetCriteriaChanged()
        Assert.True(v.SetAnnualViewerMode())
        Return v
    End Function

    ''' <summary>Closes every message box the program shows while it runs, keeping their texts.</summary>
    Private Shared Function DismissBoxes(texts As List(Of String)) As Timer
        ' A Windows Forms timer ticks on the UI thread whenever messages are pumped, including
        ' inside a box's own message loop. It can therefore close a box that the clicked handler
        ' is still waiting on.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' ToList takes a snapshot first, because closing a form changes
                               ' Application.OpenForms during the loop. The type name and the
                               ' private msgbox_text field belong to the Forms implementation's
                               ' message box.
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                   texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                   f.Close()
                               Next
                           End Sub
        ' The caller must Stop the timer in Finally, or it keeps closing boxes in later tests.
        t.Start()
        Return t
    End Function

    Private Shared Function Resource(name As String) As String
        ' Expected texts are read from the program's own resources in the current UI culture, so a
        ' changed message does not break the comparison.
        Return New Resources.ResourceManager("UserInterface.Resources", GetType(AppState).Assembly).GetString(name)
    End Function

    <Fact>
    Public Sub ASavedViewerSetOpensWithItsViewersModesSelectionsAndNames()
        Dim main = StartProgram()
        ' A unique temporary name keeps runs apart. The file is deleted in Finally.
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".eft")
        Try
            Dim doc As New EFTDocument()
            Dim v1 = doc.CreateViewer() : v1.CreateViewerForm(main)
            Dim v2 = doc.CreateViewer() : v2.CreateViewerForm(main)
            ' Only v2 is renamed. v1 keeps its generated name, which the load is checked against.
            v2.Name = "Delta view"
            Choose(v1, 2, 14, {2001, 2003})
            ' v1 goes to Rollup and v2 stays in Criteria, so the load must bring back a different
            ' mode for each viewer.
            Assert.True(v1.ViewerForm.SetRollupViewerMode())
            doc.SetReportSelected(XLReportType.AnnualIndicator, 14, 1, True)
            doc.SetReportSelected(XLReportType.RollupIndicator, 14, 2, True)
            ' Selecting and then clearing the same roll-up report means the saved file must keep
            ' the last state, not the first.
            doc.SetReportSelected(XLReportType.RollupIndicator, 14, 2, False)
            Assert.True(doc.Save(sFile))

            Dim loaded As New EFTDocument()
            Assert.True(loaded.Load(sFile))
            Assert.Equal({v1.Name, "Delta view"}, loaded.Viewers.Select(Function(v) v.Name).ToArray())
            Assert.Equal({EFTViewerMode.Rollup, EFTViewerMode.Criteria}, loaded.Viewers.Select(Function(v) v.ViewerMode).ToArray())
            Assert.Equal({2}, loaded.Viewers(0).GetRunChoices().Keys.ToArray())
            Assert.Equal({14}, loaded.Viewers(0).GetIndicatorChoices().Keys.ToArray())
            Assert.Equal({2001, 2003}, loaded.Viewers(0).YearsTable.Select("YearSelected=True").Select(Function(r) CInt(r("YearValue"))).ToArray())
            ' v2 had no run chosen, and it must come back with none.
            Assert.Empty(loaded.Viewers(1).GetRunChoices())
            Assert.True(loaded.IsReportSelected(XLReportType.AnnualIndicator, 14, 1))
            Assert.False(loaded.IsReportSelected(XLReportType.RollupIndicator, 14, 2))
        Finally
            IO.File.Delete(sFile)
            main.Dispose()
        End Try
    End Sub

    ''' <summary>A cancelled or failed run is not completed but may have stored colours: the start leaves it
    ''' out and keeps the other runs' colours.</summary>
    <Fact>
    Public Sub ARunNotCompletedWithColoursLeavesTheStartWhole()
        UseTestDatabase()
        ' The cleanup runs before the inserts and again in Finally, so rows for 9022 left by an
        ' aborted run cannot skew the result. Colour rows are deleted before their run.
        Const sClean As String = "DELETE FROM FSOut_ARollColor WHERE RunID = 9022; DELETE FROM ModelRun_Runs WHERE RunID = 9022"
        Dim cdt = New DataMaster.DataMaster().oSQL
        cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
        ' Run 9022 copies run 2's scenario and dates, is marked not completed, and gets one stored
        ' colour (2001, PM 65, code 3). Only IsCompleted separates it from a normal run.
        cdt.DoGeneralCommand(CommandType.Text, "INSERT INTO ModelRun_Runs (RunID, ScenarioID, SimStart, SimEnd, IsCompleted) SELECT 9022, ScenarioID, SimStart, SimEnd, false FROM ModelRun_Runs WHERE RunID = 2; " &
                             "INSERT INTO FSOut_ARollColor (RunID, Year, PMID, AnnualColorID) VALUES (9022, 2001, 65, 3)", "", False)
        ' Kept Nothing until StartProgram succeeds, so Finally disposes only a window that exists.
        Dim main As MainWindowForm = Nothing
        Try
            main = StartProgram()
            Assert.Empty(g_AppState.BaseAnnualData.Select("RunID=9022"))
            ' Run 1's stored colour for 2002 (code 1) must still be in the base table next to the
            ' excluded run.
            Assert.Equal(1, CInt(g_AppState.BaseAnnualData.Select("RunID=1 AND IndicatorID=14")(0)("2002")))
        Finally
            cdt.DoGeneralCommand(CommandType.Text, sClean, "", False)
            If main IsNot Nothing Then main.Dispose()
        End Try
    End Sub

    ''' <summary>Good is the share of green years, bad of red ones, worrisome the rest; only selected years count.</summary>
    <Fact>
    Public Sub RollupPercentagesComeFromTheSelectedYearsColours()
        Dim main = StartProgram()
        Try
            Dim v = New EFTDocument().CreateViewer()
            v.CreateViewerForm(main)
            ' The colours are written straight into the viewer's colour row, using its first row
            ' that is not a scenario separator.
            Dim row = v.ColorDataTable.Select("RunID=1 AND IndicatorID=14 AND ScenarioSeparator=False")(0)
            row("RunSelected") = True
            ' With 2000 to 2003 selected, the codes are 1, 1, 2, 3: good 2/4 = 50, bad 1/4 = 25,
            ' worrisome 1/4 = 25. Year 2004 (-1111) is not selected and does not count.
            For Each c In {(2000, 1), (2001, 1), (2002, 2), (2003, 3), (2004, -1111)}
                row(c.Item1.ToString()) = c.Item2
            Next
            Choose(v, 1, 14, {2000, 2001, 2002, 2003})
            ' The percentages in the row change only through this call, so it follows every change
            ' of selection.
            v.ViewerForm.RecalculateForNewData()
            Assert.Equal({50.0, 25.0, 25.0}, {row("ThresholdGood"), row("ThresholdBad"), row("ThresholdWorrisome")})
            Assert.True(CBool(row("AllDataShown")))

            v.YearsTable.Select("YearValue=2003")(0)("YearSelected") = False
            v.ViewerForm.RecalculateForNewData()
            ' Without 2003 the codes are 1, 1, 2: good 2/3 → 67, bad 0, worrisome 1/3 → 33.
            Assert.Equal({67.0, 0.0, 33.0}, {row("ThresholdGood"), row("ThresholdBad"), row("ThresholdWorrisome")})
            Assert.False(CBool(row("AllDataShown")))
        Finally
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TheAnnualGridPaintsAStoredColourInThePreferenceColour()
        Dim main = StartProgram()
        Try
            ' The colour is changed before the viewer exists, so the grid must paint code 1 in
            ' Orange rather than its default green.
            g_AppState.Colors.ColorThresholdGood = Color.Orange
            main.Show()
            Dim doc As New EFTDocument()
            Dim v = doc.CreateViewer()
            v.CreateViewerForm(main)
            Choose(v, 1, 14, {2000, 2001, 2002, 2003, 2004})
            v.ViewerForm.Show()
            v.ViewerForm.SetCriteriaChanged()
            Assert.True(v.ViewerForm.SetAnnualViewerMode())
            ' DoEvents lets the grid lay out and paint before cell rectangles are measured.
            Application.DoEvents()
            ' The example colour of run 1, PM 14 is green (1) in every year.
            Dim grid = CType(v.ViewerForm.Controls.Find("AnnualViewerGrid", True)(0), DataGridView)
            Dim nRow = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) Not CBool(r.Cells("ScenarioSeparator").Value)).Index
            Assert.Equal(1, CInt(grid.Rows(nRow).Cells("2002").Value))
            Dim rc = grid.GetCellDisplayRectangle(grid.Columns("2002").Index, nRow, False)
            Using bmp As New Bitmap(grid.Width, grid.Height)
                ' The grid is drawn to an off-screen bitmap, so the pixel does not depend on what
                ' else is on screen. The centre pixel keeps clear of the cell borders.
                grid.DrawToBitmap(bmp, New Rectangle(0, 0, grid.Width, grid.Height))
                Assert.Equal(Color.Orange.ToArgb(), bmp.GetPixel(rc.X + rc.Width \ 2, rc.Y + rc.Height \ 2).ToArgb())
            End Using
        Finally
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PreferencesOkPutsTheChosenColoursAndViewerLimitIntoTheProgramState()
        Dim main = StartProgram()
        Try
            ' The dialog is shown so its controls exist. The combo boxes take colours by their
            ' item text.
            Using dlg As New Preferences()
                dlg.Initialize()
                dlg.Show()
                CType(dlg.Controls.Find("ThreshBadCmb", True)(0), ComboBox).SelectedItem = "Orange"
                CType(dlg.Controls.Find("HeadersCmb", True)(0), ComboBox).SelectedItem = "Khaki"
                CType(dlg.Controls.Find("udMaxNumViewers", True)(0), NumericUpDown).Value = 3
                CType(dlg.Controls.Find("OKBtn", True)(0), Button).PerformClick()
                ' Only colours and the viewer limit changed, so the database is reported as
                ' unchanged.
                Assert.False(dlg.DBChanged)
            End Using
            Assert.Equal(Color.Orange, g_AppState.Colors.ColorThresholdBad)
            Assert.Equal(Color.Khaki, g_AppState.Colors.ColorHeaderCellBackground)
            Assert.Equal(3, g_AppState.MaxNumViewers)
        Finally
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AddViewerPastTheMaximumIsRefused()
        Dim main = StartProgram()
        Dim texts As New List(Of String)
        Dim t = DismissBoxes(texts)
        Try
            ' The limit is set after StartProgram, whose new AppState would otherwise replace it.
            g_AppState.MaxNumViewers = 2
            main.Show()
            Dim addViewer = CType(main.MainMenuStrip.Items("MenuEdit"), ToolStripMenuItem).DropDownItems("MenuEditAddViewer")
            CType(main.MainMenuStrip.Items("MenuFile"), ToolStripMenuItem).DropDownItems("MenuFileNew").PerformClick()
            ' File > New opened one viewer, so this click makes two without a box. The next click
            ' would make three and must show the error once, leaving two.
            addViewer.PerformClick()
            Assert.Empty(texts)
            addViewer.PerformClick()
            Assert.Equal({Resource("S_UI_MAX_VIEWERS_ERROR")}, texts.ToArray())
            Assert.Equal(2, main.MdiChildren.OfType(Of EFTViewerForm)().Count())
        Finally
            t.Stop()
            ' Set before Dispose in each test that opened viewers through the main window's menus.
            g_AppState.SystemClosingViewers = True
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RenamingAViewerToANameInUseIsRefused()
        Dim main = StartProgram()
        Dim texts As New List(Of String)
        Dim t = DismissBoxes(texts)
        Try
            Dim doc As New EFTDocument()
            Dim v1 = doc.CreateViewer()
            Dim v2 = doc.CreateViewer()
            Using dlg As New RenameViewerDialog()
                ' The dialog gets v2's current name and the document, so it checks the new name
                ' against v1.
                dlg.Initialize(v2.Name, doc)
                dlg.Show()
                Dim txt = dlg.Controls.Find("txtViewerName", True)(0)
                Dim ok = CType(dlg.Controls.Find("btnOK", True)(0), Button)
                ' Spaces and upper case around v1's name are still refused, so the check trims the
                ' name and ignores case.
                txt.Text = "  " & v1.Name.ToUpper() & " "
                ok.PerformClick()
                Assert.Equal({Resource("S_UI_VIEWER_NAME_EXISTS")}, texts.ToArray())
                ' After the refusal the dialog stays open with no OK result, and a free name is
                ' then accepted.
                Assert.NotEqual(DialogResult.OK, dlg.DialogResult)
                txt.Text = "Delta view"
                ok.PerformClick()
                Assert.Equal(DialogResult.OK, dlg.DialogResult)
                Assert.Equal("Delta view", dlg.ViewerName)
            End Using
        Finally
            t.Stop()
            main.Dispose()
        End Try
    End Sub

    ''' <summary>Mono shows a box on every node of Reports > Select: only a report node takes a tick.</summary>
    <Fact>
    Public Sub InReportsSelectOnlyAReportNodeTakesATick()
        Dim main = StartProgram()
        Try
            Using f As New SelectReportsForm()
                ' The document field is not public, so it is set by reflection before
                ' InitializeTrees builds the nodes.
                GetType(SelectReportsForm).GetField("m_Document", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, New EFTDocument())
                f.InitializeTrees()
                Dim nodes = CType(f.Controls.Find("TreeViewSpeciesReports", True)(0), SRTreeView).GetAllNodesCollection()
                Dim typeNode = nodes.First(Function(n) n.Text = "Rollup Reports")
                typeNode.Checked = True
                ' The type node drops its tick at once, while the report node keeps one.
                Assert.False(typeNode.Checked)
                Dim report = nodes.OfType(Of SRReportNode)().First()
                report.Checked = True
                Assert.True(report.Checked)
            End Using
        Finally
            main.Dispose()
        End Try
    End Sub

    ''' <summary>Mono raises no dirty-state change for a check box: a click in the years grid and in the
    ''' roll-up's Create Report column counts at once, without the current cell moving.</summary>
    <Fact>
    Public Sub ACheckBoxClickCountsWithoutLeavingTheCell()
        Dim main = StartProgram()
        Try
            main.Show()
            Dim v = New EFTDocument().CreateViewer()
            v.CreateViewerForm(main)
            v.ViewerForm.Show()
            v.Document.SetReportSelected(XLReportType.RollupIndicator, 14, 2, True)
            Choose(v, 2, 14, {2000, 2001})
            ' The protected OnCellContentClick is called by reflection on the current cell. This
            ' raises the content click without a mouse or a change of cell, so the value must
            ' commit inside that handler.
            Dim click = Sub(g As DataGridView, sCol As String, nRow As Integer)
                            g.CurrentCell = g.Rows(nRow).Cells(sCol)
                            GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(g.Columns(sCol).Index, nRow)})
                        End Sub
            Dim years = CType(v.ViewerForm.Controls.Find("YearsDataGrid", True)(0), DataGridView)
            ' The 2004 row is found by its value, not by position.
            click(years, "YearSelected", years.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("YearValue").Value) = "2004").Index)
            Assert.True(CBool(v.YearsTable.Select("YearValue=2004")(0)("YearSelected")))
            v.ViewerForm.SetCriteriaChanged()
            Assert.True(v.ViewerForm.SetRollupViewerMode())
            Dim grid = CType(v.ViewerForm.Controls.Find("RollupViewerGrid", True)(0), RollupViewerGrid)
            ' Run 2 and PM 14's roll-up report was selected above. Clicking its Create Report cell
            ' must leave one report.
            click(grid, "RollupReportSelected", grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) Not CBool(r.Cells("ScenarioSeparator").Value)).Index)
            Dim reports As New List(Of ReportDefinition)
            grid.GetSelectedReports(reports)
            ' The selected years are 2000, 2001 and 2004, and the report spans the first to the
            ' last of them.
            Assert.Equal({2000, 2004}, {reports.Single().YearStart, reports.Single().YearEnd})
        Finally
            main.Dispose()
        End Try
    End Sub

    ''' <summary>A viewer brought to the front by the Window menu (Mono activates the child itself there, as for a
    ''' click on its title bar), also the one that was in front when Add Viewer was clicked (Mono raises no Activated
    ''' for it), sets the toolbar's mode buttons (which the View menu copies) to its mode.</summary>
    <Fact>
    Public Sub AViewerBroughtToTheFrontSetsTheModeButtons()
        Dim main = StartProgram()
        Try
            Dim first = NewViewerSetInAnnual(main)
            ' Focusing the grid makes the first viewer the active child before Add Viewer is
            ' clicked.
            first.Controls.Find("AnnualViewerGrid", True)(0).Focus() ' a click in its grid, as a user's
            Application.DoEvents()
            Dim addViewer = CType(main.MainMenuStrip.Items("MenuEdit"), ToolStripMenuItem).DropDownItems("MenuEditAddViewer")
            addViewer.PerformClick()
            Application.DoEvents()
            Dim added = main.MdiChildren.OfType(Of EFTViewerForm)().Last()
            Dim windowMenu = CType(main.MainMenuStrip.Items("MenuWindow"), ToolStripMenuItem)
            Dim buttons = CType(main.Controls.Find("MainToolStrip", True)(0), ToolStrip).Items
            ' Going first, added, first checks the buttons switching away from each mode and back.
            For Each f In {first, added, first}
                ' A Window menu item ends with its viewer's caption. Single fails if no item, or
                ' more than one, matches.
                windowMenu.DropDownItems.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Text.EndsWith(f.Text)).PerformClick()
                Application.DoEvents()
                Assert.Same(f, main.ActiveMdiChild)
                ' Exactly one mode button is checked, and it names the front viewer's mode.
                Assert.Equal({f.ViewerMode.ToString()}, {"Criteria", "Annual", "Rollup"}.Where(Function(m) CType(buttons("TBBtn" & m & "View"), ToolStripButton).Checked))
            Next
        Finally
            g_AppState.SystemClosingViewers = True
            main.Dispose()
        End Try
    End Sub

    ''' <summary>View > Zoom Out to the smallest step: the year columns keep their minimum width (Mono threw
    ''' where .NET raises a width below the minimum to it).</summary>
    <Fact>
    Public Sub ZoomOutToTheSmallestStepKeepsTheYearColumnsAtTheirMinimumWidth()
        Dim main = StartProgram()
        Try
            Dim v = NewViewerSetInAnnual(main)
            Application.DoEvents()
            Dim zoomOut = CType(main.MainMenuStrip.Items("MenuView"), ToolStripMenuItem).DropDownItems("MenuViewZoomOut")
            ' Two clicks reach the smallest step, after which Zoom Out must be unavailable.
            zoomOut.PerformClick() : zoomOut.PerformClick()
            Application.DoEvents()
            Assert.False(v.CanZoomOut)
            Dim year = CType(v.Controls.Find("AnnualViewerGrid", True)(0), DataGridView).Columns("2000")
            Assert.Equal(year.MinimumWidth, year.Width)
        Finally
            g_AppState.SystemClosingViewers = True
            main.Dispose()
        End Try
    End Sub

    ''' <summary>A viewer in Annual with the current cell in its Indicator Name column, View > EFT Criteria, a
    ''' criteria change, Show Annual: the reload leaves both grids at their first column. Mono scrolled to the
    ''' first year made current, counting the hidden columns' widths, and drew no frozen columns once scrolled.</summary>
    <Fact>
    Public Sub AnnualAfterACriteriaChangeStartsAtTheIndicatorColumns()
        Dim main = StartProgram()
        Try
            Dim v = NewViewerSetInAnnual(main)
            Dim annual = CType(v.Controls.Find("AnnualViewerGrid", True)(0), DataGridView)
            annual.Focus()
            ' The current cell goes to the Indicator Name column of row 1 before leaving Annual.
            annual.CurrentCell = annual("IndicatorName", 1)
            Application.DoEvents()
            CType(main.MainMenuStrip.Items("MenuView"), ToolStripMenuItem).DropDownItems("MenuViewCriteria").PerformClick()
            ' Selecting 2002 is the criteria change that makes Show Annual reload the grids.
            v.Viewer.YearsTable.Select("YearValue=2002")(0)("YearSelected") = True
            v.SetCriteriaChanged()
            CType(main.Controls.Find("MainToolStrip", True)(0), ToolStrip).Items("TBBtnAnnualView").PerformClick()
            Application.DoEvents()
            ' Both grids must be back at horizontal offset 0 after the reload.
            Assert.Equal({0, 0}, {annual.HorizontalScrollingOffset, CType(v.Controls.Find("RollupViewerGrid", True)(0), DataGridView).HorizontalScrollingOffset})
        Finally
            g_AppState.SystemClosingViewers = True
            main.Dispose()
        End Try
    End Sub

End Class
