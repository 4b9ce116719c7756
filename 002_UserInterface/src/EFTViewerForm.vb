''' <summary>
''' Hosts one viewer window that stacks a criteria panel, an annual grid and a roll-up grid in the
''' same area, showing whichever was last brought to front. Initialize links the runs, indicators
''' and years controls and both grids to the viewer's tables, and subscribes to three application
''' events that RemoveEventHandlers must undo. Leaving criteria mode goes through
''' PrepareForViewSwitch. When any criteria control reports changes, it rewrites each color-table
''' row's RunSelected flag from the viewer's run and indicator choices and recalculates each row's
''' year range, completeness and threshold percentages. It then rebinds both grids to views filtered
''' on RunSelected=True. Column toggles broadcast a synchronize event, and the other viewers copy
''' the sender's mode, column visibility and annual zoom in OnSynchronizeViewers.
''' </summary>
Public Class EFTViewerForm
    ''' <summary>
    ''' The viewer whose tables feed the criteria controls and both grids; set in Initialize and
    ''' used by nearly every method here.
    ''' </summary>
    Private m_Viewer As EFTViewer
    ''' <summary>
    ''' Cached in Initialize, although the Document property reads m_Viewer.Document instead of this
    ''' field.
    ''' </summary>
    Private m_Document As EFTDocument
    ''' <summary>
    ''' Starts in criteria mode. Assigning ViewerMode alone does not change the panel; only the
    ''' Set*ViewerMode methods bring the matching panel to front.
    ''' </summary>
    Private m_ViewerMode As EFTViewerMode = EFTViewerMode.Criteria
    ''' <summary>
    ''' Row filter shared by both grid views, so they show only color rows whose RunSelected flag
    ''' UpdateUIForNewData set to True.
    ''' </summary>
    Private m_sRowFilter As String

    ''' <summary>
    ''' Set when the form is first shown; until then moves and resizes, such as the initial layout,
    ''' do not mark the document changed.
    ''' </summary>
    Private m_bShown As Boolean = False
    ''' <summary>
    ''' Last bounds the form had in the Normal window state, so maximizing or minimizing never
    ''' overwrites it; stays Empty until the first move or resize in Normal state.
    ''' </summary>
    Private m_rcNormalBounds As Rectangle = System.Drawing.Rectangle.Empty

    ''' <summary>
    ''' Must run before the form is shown. The AddHandler calls below make g_AppState hold delegates
    ''' to this form, so RemoveEventHandlers has to be called when the viewer goes away.
    ''' </summary>
    Public Sub Initialize(ByVal Viewer As EFTViewer)
        m_Viewer = Viewer

        ' Plain viewer name until UpdateTitleBar adds the mode suffix on the first mode switch.
        Me.Text = Viewer.Name
        m_Document = Viewer.Document

        ' The runs control receives the years and indicators controls before they are initialized
        ' themselves, so it can only keep the references at this point.
        Me.RunsControl.Initialize(m_Viewer.RunsTable, Me.YearsControl, Me.IndicatorsControl, m_Document)
        Me.IndicatorsControl.Initialize(m_Viewer.IndicatorsTable, m_Document, Me.RunsControl)
        Me.YearsControl.Initialize(m_Viewer.YearsTable, Me.RunsControl, m_Document)

        ' Both grids share the application's color set and the same viewer.
        Me.AnnualViewerGrid.Initialize(g_AppState.Colors, Viewer)
        Me.RollupViewerGrid.Initialize(g_AppState.Colors, Viewer)

        ' All three panels fill the same client area; visibility is decided only by z-order.
        CriteriaPanel.Dock = DockStyle.Fill

        AnnualGridPanel.Dock = DockStyle.Fill
        RollupGridPanel.Dock = DockStyle.Fill

        AddHandler g_AppState.EFTEventPreferencesChanged, AddressOf OnPreferencesChanged
        AddHandler g_AppState.EFTEventReportsChanged, AddressOf OnReportSelectionsChanged
        AddHandler g_AppState.EFTEventSynchronizeViewers, AddressOf OnSynchronizeViewers

        ' Yields "RunSelected=True", a DataView row filter expression.
        m_sRowFilter = String.Format("{0}={1}", "RunSelected", "True")
    End Sub

    ''' <summary>
    ''' Finds the runs-table row through a DataTable.Select filter such as "ScenarioID=4". With no
    ''' match, indexing the empty array throws IndexOutOfRangeException; with several matches the
    ''' first is used.
    ''' </summary>
    Private Function GetRunsTableScenarioRow(ByVal scenarioID As Integer) As DataRow
        Dim sFilter As String = String.Format("{0}={1}", "ScenarioID", scenarioID)
        Dim rowsScenario As DataRow() = m_Viewer.RunsTable.Select(sFilter)

        Return rowsScenario(0)
    End Function

    ''' <summary>
    ''' Returns all color-table rows of the scenario through the same kind of filter; the array is
    ''' empty when none match.
    ''' </summary>
    Private Function GetColorTableScenarioRows(ByVal scenarioID As Integer) As DataRow()
        Dim sFilter As String = String.Format("{0}={1}", "ScenarioID", scenarioID)
        Dim rowsScenario As DataRow() = m_Viewer.ColorDataTable.Select(sFilter)

        Return rowsScenario
    End Function

    ''' <summary>
    ''' Keeps the scenario name the same in the runs table and in every color-table row of that
    ''' scenario. The description is written to the runs table only.
    ''' </summary>
    Public Sub ChangeScenarioDetails(ByVal scenarioID As Integer, ByVal newName As String, ByVal newDescription As String)
        Dim rowRunsTable As DataRow = GetRunsTableScenarioRow(scenarioID)
        rowRunsTable("ScenarioName") = newName
        rowRunsTable("ScenarioDescription") = newDescription

        Dim rowsColorTable As DataRow() = GetColorTableScenarioRows(scenarioID)
        Dim rowColorData As DataRow
        For Each rowColorData In rowsColorTable
            rowColorData("ScenarioName") = newName
        Next

        ' Refresh repaints the bound rows with the new name without rebuilding the views.
        Me.AnnualViewerGrid.Refresh()
        Me.RollupViewerGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Undoes exactly the three subscriptions made in Initialize; RemoveHandler ignores a delegate
    ''' that is not subscribed, so a second call does nothing.
    ''' </summary>
    Public Sub RemoveEventHandlers()
        RemoveHandler g_AppState.EFTEventPreferencesChanged, AddressOf OnPreferencesChanged
        RemoveHandler g_AppState.EFTEventReportsChanged, AddressOf OnReportSelectionsChanged
        RemoveHandler g_AppState.EFTEventSynchronizeViewers, AddressOf OnSynchronizeViewers
    End Sub

    ''' <summary>
    ''' Right-clicks on the title bar arrive as WM_NCRBUTTONDOWN rather than as a client mouse
    ''' event, so they are caught here.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_NCRBUTTONDOWN Then
            'show my popup menu
            Me.Activate()
            ' Cursor.Position is in screen coordinates, which is what this Show overload expects.
            Me.CtxMenuTitleBar.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
        MyBase.WndProc(m)
    End Sub

    Public ReadOnly Property Viewer() As EFTViewer
        Get
            Return m_Viewer
        End Get
    End Property

    ''' <summary>
    ''' Keeps the last Normal-state bounds even while the form is maximized or minimized.
    ''' </summary>
    Public ReadOnly Property NormalBounds() As Rectangle
        Get
            Return m_rcNormalBounds
        End Get
    End Property

    Public ReadOnly Property Document() As EFTDocument
        Get
            Return m_Viewer.Document
        End Get
    End Property

    ''' <summary>
    ''' Storing a mode does not switch panels; ApplyViewerMode shows the stored mode.
    ''' </summary>
    Public Property ViewerMode() As EFTViewerMode
        Get
            Return m_ViewerMode
        End Get
        Set(ByVal eMode As EFTViewerMode)
            m_ViewerMode = eMode
        End Set
    End Property

    ''' <summary>
    ''' Zoom capabilities come only from the annual grid; the roll-up grid is never zoomed through
    ''' this form.
    ''' </summary>
    Public ReadOnly Property CanZoomIn() As Boolean
        Get
            Return Me.AnnualViewerGrid.CanZoomIn
        End Get
    End Property

    Public ReadOnly Property CanZoomOut() As Boolean
        Get
            Return Me.AnnualViewerGrid.CanZoomOut
        End Get
    End Property

    Public ReadOnly Property CanRemoveZoom() As Boolean
        Get
            Return Me.AnnualViewerGrid.CanRemoveZoom
        End Get
    End Property

    ''' <summary>
    ''' Never validates or reloads data, so it always returns True.
    ''' </summary>
    Public Function SetCriteriaViewerMode() As Boolean
        Me.CriteriaPanel.BringToFront()
        ViewerMode = EFTViewerMode.Criteria

        UpdateTitleBar()

        Return True
    End Function

    ''' <summary>
    ''' Returns False and leaves the current panel and mode untouched when criteria are incomplete;
    ''' otherwise any changed criteria are reloaded into both grids before the panel switches.
    ''' </summary>
    Public Function SetAnnualViewerMode() As Boolean
        If Not PrepareForViewSwitch() Then Return False

        AnnualGridPanel.BringToFront()
        ViewerMode = EFTViewerMode.Annual

        UpdateTitleBar()

        Return True
    End Function

    ''' <summary>
    ''' Same gate and reload as SetAnnualViewerMode, then shows the roll-up grid.
    ''' </summary>
    Public Function SetRollupViewerMode() As Boolean
        If Not PrepareForViewSwitch() Then Return False

        RollupGridPanel.BringToFront()
        ViewerMode = EFTViewerMode.Rollup

        UpdateTitleBar()

        Return True
    End Function

    ''' <summary>
    ''' Any mode other than Annual or Criteria is treated as Rollup. The Boolean results are
    ''' dropped, so with incomplete criteria the user sees the message, the front panel stays, and
    ''' ViewerMode keeps the value already stored.
    ''' </summary>
    Public Sub ApplyViewerMode()
        If ViewerMode = EFTViewerMode.Annual Then
            SetAnnualViewerMode()
        ElseIf ViewerMode = EFTViewerMode.Criteria Then
            SetCriteriaViewerMode()
        Else
            SetRollupViewerMode()
        End If
    End Sub

    ''' <summary>
    ''' ZoomIn, ZoomOut and RemoveZoom mark the document changed; SetZoom and ApplyZoom do not, so
    ''' restoring or synchronizing a zoom leaves the document flag alone.
    ''' </summary>
    Public Sub ZoomIn()
        Me.AnnualViewerGrid.ZoomIn()

        Document.HasChanges = True
    End Sub

    Public Sub ZoomOut()
        Me.AnnualViewerGrid.ZoomOut()

        Document.HasChanges = True
    End Sub

    Public Function GetZoom() As Integer
        Return Me.AnnualViewerGrid.GetZoom
    End Function

    ''' <summary>
    ''' SetZoom stores a level and ApplyZoom applies it; OnSynchronizeViewers calls them in that
    ''' order.
    ''' </summary>
    Public Sub SetZoom(ByVal nZoom As Integer)
        Me.AnnualViewerGrid.SetZoom(nZoom)
    End Sub

    Public Sub ApplyZoom()
        Me.AnnualViewerGrid.ApplyZoom()
    End Sub

    Public Sub RemoveZoom()
        Me.AnnualViewerGrid.RemoveZoom()

        Document.HasChanges = True
    End Sub

    ''' <summary>
    ''' Both grids append to the same caller-supplied list, annual selections first.
    ''' </summary>
    Public Sub GetSelectedReports(ByVal lstReportDefinitions As List(Of ReportDefinition))
        Me.AnnualViewerGrid.GetSelectedReports(lstReportDefinitions)
        Me.RollupViewerGrid.GetSelectedReports(lstReportDefinitions)
    End Sub

    ''' <summary>
    ''' Outside criteria mode this reports False even when the runs control still has selections.
    ''' </summary>
    Public Function AnyRunSelected() As Boolean
        If Me.ViewerMode = EFTViewerMode.Criteria Then
            Return Me.RunsControl.AnyRunSelected
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Pass-throughs to the runs control; unlike AnyRunSelected they answer in any mode.
    ''' </summary>
    Public Function GetSelectedRunID() As Integer
        Return Me.RunsControl.SelectedRunID
    End Function

    Public Function GetSelectedScenarioID() As Integer
        Return Me.RunsControl.SelectedScenarioID
    End Function

    ''' <summary>
    ''' Prompts only for a close the user started while the application is not closing all viewers
    ''' itself; any other close proceeds without a prompt.
    ''' </summary>
    Private Sub OnOutputViewerClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        'If already closing or don't want to prompt, do nothing
        If e.CloseReason <> CloseReason.UserClosing Then
            Return
        End If
        If g_AppState.SystemClosingViewers Then
            Return
        End If

        Dim mbrResult As MsgBoxResult = UIUtils.ShowMessageBox(My.Resources.S_UI_CONFIRM_CLOSE_VIEWER, MsgBoxStyle.YesNo)
        If mbrResult = MsgBoxResult.No Then
            e.Cancel = True
        Else
            'Close Viewer
            RemoveEventHandlers()
            ' Handlers are removed before the viewer is destroyed, so no application event reaches
            ' this form afterwards.
            Document.DestroyViewer(m_Viewer)
        End If
    End Sub

    ''' <summary>
    ''' Every open viewer receives this event and applies the shared colors itself.
    ''' </summary>
    Private Sub OnPreferencesChanged(ByVal s As Object, ByVal e As EventArgs)
        UpdateUIFromPreferences()
    End Sub

    ''' <summary>
    ''' Both grids are told, whichever panel is in front.
    ''' </summary>
    Private Sub OnReportSelectionsChanged(ByVal s As Object, ByVal e As EventArgs)
        Me.AnnualViewerGrid.OnReportSelectionsChanged()
        Me.RollupViewerGrid.OnReportSelectionsChanged()
    End Sub

    ''' <summary>
    ''' Other viewers raise this event through ToggleColumnVisible. This handler sets the columns
    ''' directly and never broadcasts, so the event does not bounce between viewers. The document is
    ''' marked changed before the criteria check, even when nothing ends up copied.
    ''' </summary>
    Private Sub OnSynchronizeViewers(ByVal s As Object, ByVal e As SynchronizeViewersEventArgs)
        'Only respond if other viewer broadcast event
        If e.ReferenceForm Is Me Then Return

        'Bring him to front, and set view mode
        Document.HasChanges = True
        ' Criteria mode is always copied. Copying Annual or Rollup needs this viewer's own
        ' criteria to be complete; otherwise this viewer keeps its current mode.
        Dim otherViewer As EFTViewerForm = e.ReferenceForm
        If otherViewer.ViewerMode = EFTViewerMode.Criteria Then
            Me.SetCriteriaViewerMode()
        Else
            If Not Viewer.CriteriaComplete() Then
                Return
            End If

            ' The criteria were just found complete, so the switch cannot fail validation; it can
            ' still reload data if this viewer's criteria changed. Only these five columns are
            ' mirrored; other columns keep per-viewer visibility.
            If otherViewer.ViewerMode = EFTViewerMode.Annual Then
                SetAnnualViewerMode()

                'Copy viewer column visibility
                Me.AnnualViewerGrid.Columns("IndicatorName").Visible = otherViewer.AnnualViewerGrid.Columns("IndicatorName").Visible
                Me.AnnualViewerGrid.Columns("IndicatorDescription").Visible = otherViewer.AnnualViewerGrid.Columns("IndicatorDescription").Visible
                Me.AnnualViewerGrid.Columns("RunID").Visible = otherViewer.AnnualViewerGrid.Columns("RunID").Visible
                Me.AnnualViewerGrid.Columns("ScenarioID").Visible = otherViewer.AnnualViewerGrid.Columns("ScenarioID").Visible
                Me.AnnualViewerGrid.Columns("IndicatorID").Visible = otherViewer.AnnualViewerGrid.Columns("IndicatorID").Visible

                'Apply their zoom level
                Me.AnnualViewerGrid.SetZoom(otherViewer.GetZoom())
                ' Zoom is mirrored only between annual grids; the roll-up branch copies column
                ' visibility alone.
                Me.AnnualViewerGrid.ApplyZoom()
            Else
                ' Reached for any sender mode other than Criteria or Annual.
                Me.SetRollupViewerMode()

                'Copy viewer column visibility
                Me.RollupViewerGrid.Columns("IndicatorName").Visible = otherViewer.RollupViewerGrid.Columns("IndicatorName").Visible
                Me.RollupViewerGrid.Columns("IndicatorDescription").Visible = otherViewer.RollupViewerGrid.Columns("IndicatorDescription").Visible
                Me.RollupViewerGrid.Columns("RunID").Visible = otherViewer.RollupViewerGrid.Columns("RunID").Visible
                Me.RollupViewerGrid.Columns("ScenarioID").Visible = otherViewer.RollupViewerGrid.Columns("ScenarioID").Visible
                Me.RollupViewerGrid.Columns("IndicatorID").Visible = otherViewer.RollupViewerGrid.Columns("IndicatorID").Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the colors fresh from g_AppState.Colors each time; Invalidate forces both grids to
    ''' repaint with them even when hidden behind another panel.
    ''' </summary>
    Private Sub UpdateUIFromPreferences()
        Me.BackColor = g_AppState.Colors.ColorGridBackground

        'Apply viewer colors
        Me.AnnualViewerGrid.BackgroundColor = g_AppState.Colors.ColorGridBackground
        Me.RollupViewerGrid.BackgroundColor = g_AppState.Colors.ColorGridBackground

        Me.AnnualViewerGrid.DefaultCellStyle.BackColor = g_AppState.Colors.ColorCellBackground
        Me.RollupViewerGrid.DefaultCellStyle.BackColor = g_AppState.Colors.ColorCellBackground

        Me.AnnualViewerGrid.ColumnHeadersDefaultCellStyle.BackColor = g_AppState.Colors.ColorHeaderCellBackground
        Me.RollupViewerGrid.ColumnHeadersDefaultCellStyle.BackColor = g_AppState.Colors.ColorHeaderCellBackground

        Me.AnnualViewerGrid.Invalidate()
        Me.RollupViewerGrid.Invalidate()
    End Sub

    ''' <summary>
    ''' Appends a mode suffix to the viewer name, e.g. "Viewer 1" in Annual mode becomes "Viewer 1 -
    ''' Annual". For any other mode it calls Debugger.Break and leaves the title unchanged.
    ''' </summary>
    Public Sub UpdateTitleBar()

        If Me.ViewerMode = EFTViewerMode.Criteria Then
            Me.Text = Me.Viewer.Name & " - EFT Criteria"
        ElseIf Me.ViewerMode = EFTViewerMode.Annual Then
            Me.Text = Me.Viewer.Name & " - Annual"
        ElseIf Me.ViewerMode = EFTViewerMode.Rollup Then
            Me.Text = Me.Viewer.Name & " - Roll-Up"
        Else
            Debugger.Break()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds both grids from the viewer's color table. It recomputes which rows are shown and
    ''' the derived columns, then rebinds each grid to a fresh filtered view. The keys of the two
    ''' choice maps are the chosen run and indicator IDs; only key presence is tested, never the
    ''' Boolean values.
    ''' </summary>
    Private Sub UpdateUIForNewData()
        ' Get display details
        Dim mapRunChoices As Dictionary(Of Integer, Boolean) = m_Viewer.GetRunChoices()
        Dim mapIndChoices As Dictionary(Of Integer, Boolean) = m_Viewer.GetIndicatorChoices()

        ' Save visible column state so we can re-apply it after adding new data
        Me.AnnualViewerGrid.SaveVisibleColumnState()
        Me.RollupViewerGrid.SaveVisibleColumnState()

        'Must clear data sources before setting column visible 
        Me.AnnualViewerGrid.DataSource = Nothing
        Me.RollupViewerGrid.DataSource = Nothing

        Dim newSelectionState As Boolean, newScenSeparatorState As Boolean
        Dim rowColorData As DataRow
        Dim runID As Integer
        Dim indID As Integer

        'Do these grid loads in 1 batch operation, more efficient
        m_Viewer.ColorDataTable.BeginLoadData()
        ' Example: if run 7 is chosen but indicator 12 is not, run 7's separator row stays visible
        ' while its indicator-12 data row is hidden; if run 7 is not chosen, both are hidden.
        For Each rowColorData In m_Viewer.ColorDataTable.Rows
            runID = CInt(rowColorData("RunID"))

            newScenSeparatorState = CBool(rowColorData("ScenarioSeparator"))
            newSelectionState = mapRunChoices.ContainsKey(runID)

            If newScenSeparatorState Then
                'Scenario separator row - must match run selection
                rowColorData("RunSelected") = newSelectionState
            Else
                'Output data row - run & ind must be selected
                indID = CInt(rowColorData("IndicatorID"))
                rowColorData("RunSelected") = newSelectionState And mapIndChoices.ContainsKey(indID)
            End If
        Next

        'Calculated columns
        RecalculateForNewData()

        ' RecalculateForNewData must run after the loop because it skips rows by the RunSelected
        ' values just written. AcceptChanges then marks every row Unchanged, so these derived
        ' edits do not remain as pending changes.
        m_Viewer.ColorDataTable.EndLoadData()
        m_Viewer.ColorDataTable.AcceptChanges()

        ' Now create the views - These views act like a high performance cursor over the data
        ' Create the filtered view of the color data table for the annual grid which shows only runs selected
        Dim annualDataView As DataView = New DataView(Me.Viewer.ColorDataTable)
        annualDataView.RowFilter = m_sRowFilter

        ' Create the filtered view of the color data table for the rollup grid which shows only runs selected
        Dim rollupDataView As DataView = New DataView(Me.Viewer.ColorDataTable)
        rollupDataView.RowFilter = m_sRowFilter

        ' Populate annual grid with latest data
        Me.AnnualViewerGrid.DataSource = annualDataView

        'To get rid of the NaN error must recompute last non annual data col
        'Based on what the startyr & endyr were
        Me.AnnualViewerGrid.ComputeLastNonAnnualDataCol()
        ' Runs only after binding, so it works on the columns of the new data source.
        Me.AnnualViewerGrid.UpdateUIForNewState()

        ' Populate rollup grid with latest data
        Me.RollupViewerGrid.DataSource = rollupDataView

        'To get rid of the NaN error must recompute last non annual data col
        'Based on what the startyr & endyr were
        Me.RollupViewerGrid.ComputeLastNonAnnualDataCol()
        Me.RollupViewerGrid.UpdateUIForNewState()

        ' Restore visible column state so it doesn't change after adding new data
        Me.AnnualViewerGrid.RestoreVisibleColumnState()
        Me.RollupViewerGrid.RestoreVisibleColumnState()
    End Sub

    ''' <summary>
    ''' Public, but it reads RunSelected, so it has to follow an update of those flags. It fills
    ''' YearStart, YearEnd, AllDataShown, its image and the three threshold percentages for every
    ''' selected non-separator row. If no year is selected, YearStart receives Integer.MaxValue and
    ''' YearEnd Integer.MinValue.
    ''' </summary>
    Public Sub RecalculateForNewData()
        ' Calculated columns for sorting purposes only

        ' Get min & max years
        Dim nYrMin As Integer = Integer.MaxValue
        Dim nYrMax As Integer = Integer.MinValue
        Dim yearSelectionMap As Dictionary(Of Integer, Boolean) = New Dictionary(Of Integer, Boolean)
        For Each rowYear As DataRow In Me.Viewer.YearsTable.Rows
            If CBool(rowYear("YearSelected")) Then
                Dim nYear As Integer = CInt(rowYear("YearValue"))
                nYrMin = Math.Min(nYrMin, nYear)
                nYrMax = Math.Max(nYrMax, nYear)
                ' Add throws ArgumentException if the years table marks the same year as selected
                ' twice.
                yearSelectionMap.Add(nYear, True)
            End If
        Next

        ' Determine if data is complete for all selected criteria (only works when all selected criteria are loaded)
        Dim nGood As Integer = 1
        Dim nBad As Integer = 3
        Dim nWorrisome As Integer = 2
        Dim yearColumn As DataColumn
        Dim cellValue As Integer
        Dim nWorrisomeCount As Integer
        Dim nGoodCount As Integer
        Dim nBadCount As Integer
        Dim bAllDataShown As Boolean

        For Each rowColorData As DataRow In Me.Viewer.ColorDataTable.Rows
            ' Skip data rows which are unselected
            If Not CBool(rowColorData("RunSelected")) Then Continue For

            ' Skip scenario separator rows
            If CBool(rowColorData("ScenarioSeparator")) Then Continue For

            ' Counters restart for each row, so each row's percentages depend only on its own year
            ' cells.
            bAllDataShown = True
            nWorrisomeCount = 0
            nGoodCount = 0
            nBadCount = 0


            ' Scans the whole output year range, not just the selected years, so that codes in
            ' unselected years can clear bAllDataShown. Each year needs a column named by its
            ' digits, e.g. "2005"; a missing column makes the row indexer throw.
            For nYear As Integer = g_AppState.OutputDataYearMin To g_AppState.OutputDataYearMax
                yearColumn = Me.Viewer.ColorDataTable.Columns(nYear.ToString)
                cellValue = CInt(rowColorData(yearColumn))

                ' Only cells holding nGood, nWorrisome or nBad are counted. Such a cell in a
                ' selected year adds to its counter, and in an unselected year it clears
                ' bAllDataShown instead. nWorrisomeCount only adds to the total, because the
                ' worrisome share is the remainder.
                If cellValue = nGood Or cellValue = nWorrisome Or cellValue = nBad Then
                    If yearSelectionMap.ContainsKey(nYear) Then
                        If cellValue = nGood Then
                            nGoodCount = nGoodCount + 1
                        ElseIf cellValue = nWorrisome Then
                            nWorrisomeCount = nWorrisomeCount + 1
                        ElseIf cellValue = nBad Then
                            nBadCount = nBadCount + 1
                        End If
                    Else
                        bAllDataShown = False
                    End If
                End If
            Next

            ' Every selected data row gets the same range, from the earliest to the latest
            ' selected year.
            rowColorData("YearStart") = nYrMin
            rowColorData("YearEnd") = nYrMax
            rowColorData("AllDataShown") = bAllDataShown

            If (bAllDataShown) Then
                rowColorData("AllDataShownImage") = My.Resources.CheckMark16x16
            Else
                rowColorData("AllDataShownImage") = My.Resources.Warning16x16
            End If

            ' Example: 3 good, 1 bad and 2 worrisome give CInt(50.0)=50 good, CInt(16.67)=17 bad
            ' and 100-67=33 worrisome. CInt rounds halves to even, so 1 good and 1 bad out of 8
            ' give 12 and 12, leaving 76 worrisome. A row with no counted cells keeps all three at
            ' 0.
            Dim nTotal As Integer = nBadCount + nGoodCount + nWorrisomeCount
            Dim nThresholdGood As Integer = 0
            Dim nThresholdBad As Integer = 0
            Dim nThresholdWorrisome As Integer = 0
            If nTotal <> 0 Then
                nThresholdGood = CInt(nGoodCount / nTotal * 100)
                nThresholdBad = CInt(nBadCount / nTotal * 100)
                nThresholdWorrisome = 100 - (nThresholdGood + nThresholdBad)
            End If

            rowColorData("ThresholdGood") = nThresholdGood
            rowColorData("ThresholdBad") = nThresholdBad
            rowColorData("ThresholdWorrisome") = nThresholdWorrisome
        Next
    End Sub

    ''' <summary>
    ''' Gate for leaving criteria mode; it fails only on incomplete criteria. The wait state and the
    ''' start and end refresh broadcasts bracket only the reload, not the validation.
    ''' </summary>
    Private Function PrepareForViewSwitch() As Boolean
        If Not ValidateCriteria() Then Return False

        'NOTE: if criteria hasn't changed, avoid the data reload
        If CriteriaChanged() Then
            g_AppState.SetWaitState(True)

            g_AppState.BroadcastStartRefreshAnnualData()
            Me.UpdateUIForNewData()
            g_AppState.BroadcastEndRefreshAnnualData()

            g_AppState.SetWaitState(False)
        End If

        ' Flags are cleared even without a reload, so the next switch reloads only after a
        ' criteria control reports new changes.
        SetCriteriaUnchanged()
        Return True
    End Function

    Public Sub SetCriteriaUnchanged()
        Me.RunsControl.HasChanges = False
        Me.IndicatorsControl.HasChanges = False
        Me.YearsControl.HasChanges = False
    End Sub

    ''' <summary>
    ''' Forces the next switch out of criteria mode to rebuild the grids even if the user changed
    ''' nothing.
    ''' </summary>
    Public Sub SetCriteriaChanged()
        Me.RunsControl.HasChanges = True
        Me.IndicatorsControl.HasChanges = True
        Me.YearsControl.HasChanges = True
    End Sub

    ''' <summary>
    ''' One control with changes is enough to trigger a reload.
    ''' </summary>
    Private Function CriteriaChanged() As Boolean
        Return (Me.RunsControl.HasChanges OrElse Me.IndicatorsControl.HasChanges OrElse Me.YearsControl.HasChanges)
    End Function

    ''' <summary>
    ''' Shows the message itself, so callers just return False.
    ''' </summary>
    Private Function ValidateCriteria() As Boolean
        If Not m_Viewer.CriteriaComplete Then
            UIUtils.ShowMessageBox(My.Resources.S_UI_CRITERIA_NOT_COMPLETE, MsgBoxStyle.OkOnly)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Skipped while the application closes all viewers itself, so no per-viewer destroyed notice
    ''' goes out during that batch close.
    ''' </summary>
    Private Sub OnOutputViewerClosed()
        If Not g_AppState.SystemClosingViewers Then
            g_AppState.BroadcastViewerDestroyed()
        End If
    End Sub

    ''' <summary>
    ''' Setting m_bShown first means later moves and resizes mark the document changed. The initial
    ''' colors are applied here because the preference event only reports later changes.
    ''' </summary>
    Private Sub OnOutputViewerShown()
        m_bShown = True

        g_AppState.BroadcastViewerCreated()
        UpdateUIFromPreferences()

        'Init stuff that must be done after map is already shown
        Me.RunsControl.OnParentFormShown()
        Me.IndicatorsControl.OnParentFormShown()
        Me.YearsControl.OnParentFormShown()
    End Sub

    ''' <summary>
    ''' Also reached on Deactivate through the handler below, so a broadcast goes out when this
    ''' viewer gains or loses activation.
    ''' </summary>
    Private Sub OnOutputViewerActivated()
        g_AppState.BroadcastViewerActivated()
    End Sub

    Private Sub OnAnnualGridClearAllSelections()
        Me.AnnualViewerGrid.ClearSelections()
    End Sub

    Private Sub OnAnnualGridSelectReports()
        Me.AnnualViewerGrid.SelectReports()
    End Sub

    ''' <summary>
    ''' Activating first makes this the active viewer before its menu acts. Selected Reports is
    ''' enabled only when the grid reports it can select reports.
    ''' </summary>
    Private Sub OnAnnualCtxMenuOpening()
        Me.Activate()

        AnnualCtxMenuSelectedReports.Enabled = Me.AnnualViewerGrid.CanSelectReports()
    End Sub

    Private Sub OnRollupGridClearAllSelections()
        Me.RollupViewerGrid.ClearSelections()
    End Sub

    Private Sub OnRollupGridSelectReports()
        Me.RollupViewerGrid.SelectReports()
    End Sub

    Private Sub OnRollupCtxMenuOpening()
        Me.Activate()
        RollupCtxMenuSelectedReports.Enabled = Me.RollupViewerGrid.CanSelectReports()
    End Sub

    ''' <summary>
    ''' For example, moving a maximized form leaves m_rcNormalBounds as it was. Any move after the
    ''' first showing marks the document changed, even a move back to the same place.
    ''' </summary>
    Private Sub OnViewerFormMoved()
        'Save position if changing
        If Me.WindowState = FormWindowState.Normal Then m_rcNormalBounds = Me.Bounds

        If m_bShown Then
            Document.HasChanges = True
        End If
    End Sub

    ''' <summary>
    ''' Same rule as a move: Normal-state bounds are recorded, and the document is marked changed
    ''' once the form has been shown.
    ''' </summary>
    Private Sub OnViewerFormResized()
        'Save position if changing
        If Me.WindowState = FormWindowState.Normal Then m_rcNormalBounds = Me.Bounds

        If m_bShown Then
            Document.HasChanges = True
        End If
    End Sub

    Private Sub OnTitleBarCtxMenuRenameViewer()
        g_AppState.MainWindow.OnRenameViewer()
    End Sub

    'Generic Methods
    Private Sub ToggleColumnVisible(ByVal grid As System.Windows.Forms.DataGridView, ByVal ts As ToolStripMenuItem, ByVal sColumnName As String)
        ' Flips one column, sets the menu item's check to the new state, then asks every viewer to
        ' synchronize. This form ignores its own broadcast; the others copy its mode, these five
        ' columns' visibility and, for Annual, its zoom.
        Dim bColumnVisible As Boolean = grid.Columns(sColumnName).Visible

        grid.Columns(sColumnName).Visible = Not bColumnVisible
        ts.Checked = Not bColumnVisible

        g_AppState.BroadcastSynchronizeViewers()
    End Sub

    ''' <summary>
    ''' The ten handlers below differ only in grid, menu item and column name. Each name must match
    ''' a grid column, or Columns() returns Nothing and the toggle throws.
    ''' </summary>
    Private Sub OnAnnualShowIndicatorName()
        ToggleColumnVisible(Me.AnnualViewerGrid, AnnualCtxMenuShowIndicatorName, "IndicatorName")
    End Sub

    Private Sub OnAnnualShowIndicatorDescription()
        ToggleColumnVisible(Me.AnnualViewerGrid, AnnualCtxMenuShowIndicatorDesc, "IndicatorDescription")
    End Sub

    Private Sub OnAnnualShowRunID()
        ToggleColumnVisible(Me.AnnualViewerGrid, AnnualCtxMenuShowRunID, "RunID")
    End Sub

    Private Sub OnAnnualShowScenarioID()
        ToggleColumnVisible(Me.AnnualViewerGrid, AnnualCtxMenuShowScenarioID, "ScenarioID")
    End Sub

    Private Sub OnAnnualShowIndicatorID()
        ToggleColumnVisible(Me.AnnualViewerGrid, AnnualCtxMenuShowIndicatorID, "IndicatorID")
    End Sub

    'Rollup
    Private Sub OnRollupShowIndicatorName()
        ToggleColumnVisible(Me.RollupViewerGrid, RollupCtxMenuShowIndicatorName, "IndicatorName")
    End Sub

    Private Sub OnRollupShowIndicatorDescription()
        ToggleColumnVisible(Me.RollupViewerGrid, RollupCtxMenuShowIndicatorDesc, "IndicatorDescription")
    End Sub

    Private Sub OnRollupShowRunID()
        ToggleColumnVisible(Me.RollupViewerGrid, RollupCtxMenuShowRunID, "RunID")
    End Sub

    Private Sub OnRollupShowScenarioID()
        ToggleColumnVisible(Me.RollupViewerGrid, RollupCtxMenuShowScenarioID, "ScenarioID")
    End Sub

    Private Sub OnRollupShowIndicatorID()
        ToggleColumnVisible(Me.RollupViewerGrid, RollupCtxMenuShowIndicatorID, "IndicatorID")
    End Sub

    ''' <summary>
    ''' The designer-wired handlers from here on each forward to the matching On* method above.
    ''' </summary>
    Private Sub OutputViewer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        OnOutputViewerClosing(e)
    End Sub

    Private Sub OutputViewer_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        OnOutputViewerShown()
    End Sub

    Private Sub OutputViewer_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        OnOutputViewerClosed()
    End Sub

    ' Mono raises no Activated for a viewer whose focused control took the main window's focus before it came to
    ' the front (the viewer that was in front when another was added); the viewer it covers still raises
    ' Deactivate, and the queued update reads the viewer that is then in front.
    Private Sub OutputViewer_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.Deactivate
        OnOutputViewerActivated()
    End Sub

    Private Sub AnnualCtxMenuClearAllSelections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnnualCtxMenuClearAllSelections.Click
        OnAnnualGridClearAllSelections()
    End Sub

    Private Sub AnnualCtxMenuSelectedReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnnualCtxMenuSelectedReports.Click
        OnAnnualGridSelectReports()
    End Sub

    Private Sub CtxMenuAnnual_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CtxMenuAnnual.Opening
        OnAnnualCtxMenuOpening()
    End Sub

    Private Sub RollupCtxMenuSelectedReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RollupCtxMenuSelectedReports.Click
        OnRollupGridSelectReports()
    End Sub

    Private Sub RollupCtxMenuClearAllSelections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RollupCtxMenuClearAllSelections.Click
        OnRollupGridClearAllSelections()
    End Sub

    Private Sub CtxMenuRollup_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CtxMenuRollup.Opening
        OnRollupCtxMenuOpening()
    End Sub

    Private Sub EFTViewerForm_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Move
        OnViewerFormMoved()
    End Sub

    Private Sub EFTViewerForm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        OnViewerFormResized()
    End Sub

    Private Sub AnnualCtxMenuShowIndicatorName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnnualCtxMenuShowIndicatorName.Click
        OnAnnualShowIndicatorName()
    End Sub

    Private Sub AnnualCtxMenuShowIndicatorDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnnualCtxMenuShowIndicatorDesc.Click
        OnAnnualShowIndicatorDescription()
    End Sub

    Private Sub AnnualCtxMenuShowRunID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnnualCtxMenuShowRunID.Click
        OnAnnualShowRunID()
    End Sub

    Private Sub AnnualCtxMenuShowScenarioID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnnualCtxMenuShowScenarioID.Click
        OnAnnualShowScenarioID()
    End Sub

    Private Sub AnnualCtxMenuShowIndicatorID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnnualCtxMenuShowIndicatorID.Click
        OnAnnualShowIndicatorID()
    End Sub

    Private Sub RollupCtxMenuShowIndicatorName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RollupCtxMenuShowIndicatorName.Click
        OnRollupShowIndicatorName()
    End Sub

    Private Sub RollupCtxMenuShowIndicatorDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RollupCtxMenuShowIndicatorDesc.Click
        OnRollupShowIndicatorDescription()
    End Sub

    Private Sub RollupCtxMenuShowRunID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RollupCtxMenuShowRunID.Click
        OnRollupShowRunID()
    End Sub

    Private Sub RollupCtxMenuShowScenarioID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RollupCtxMenuShowScenarioID.Click
        OnRollupShowScenarioID()
    End Sub

    Private Sub RollupCtxMenuShowIndicatorID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RollupCtxMenuShowIndicatorID.Click
        OnRollupShowIndicatorID()
    End Sub

    Private Sub TitleBarCtxMenuRenameViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TitleBarCtxMenuRenameViewer.Click
        OnTitleBarCtxMenuRenameViewer()
    End Sub

    Private Sub EFTViewerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
