''' <summary>
''' Shows one row per rollup result, each with a check box for requesting reports, a stacked colour
''' bar of poor, worrisome and good percentages, and an image showing whether all data was used.
''' UpdateUIForNewState first lets the base configure its common columns, then hides the per-year
''' columns and shows and formats the rollup ones. Checking a box, through either the dirty-state or
''' the content-click handler, commits the edit and asks the document to ensure that indicator and
''' spatial reports are selected for that row. OnReportSelectionsChanged unchecks rows whose reports
''' were deselected elsewhere, and GetSelectedReports turns the checked rows into report
''' definitions. Rows failing IsValidSelectionRow are skipped throughout.
''' </summary>
Public Class RollupViewerGrid
    Inherits BaseViewerGrid         'contains commonality for the three reporting modules (overview, otm, rollup)

#Region " Declarations "
    ''' <summary>
    ''' Width and minimum width for each of the three percentage columns; with Resizable turned off,
    ''' the user can neither shrink nor widen them.
    ''' </summary>
    Const PERCENT_COLUMN_WIDTH As Integer = 80
#End Region 'Declarations

#Region " Constructor "
    Public Sub New()
        MyBase.New()
    End Sub 'New
#End Region 'Constructor

#Region " Public Methods "
    ''' <summary>
    ''' Shadows rather than overrides, so a caller holding a BaseViewerGrid reference reaches the
    ''' base Initialize, not this one.
    ''' </summary>
    Public Shadows Sub Initialize(ByVal cp As ColorProvider, ByVal Viewer As EFTViewer)
        BaseInitialize(cp, Viewer)  'Viewer may be nothing
    End Sub 'Initialize

    ''' <summary>
    ''' Run each time new data arrives: it reapplies the rollup column layout and moves the current
    ''' cell to the colour bar of the first selectable row. In preferences mode it returns before
    ''' touching any column.
    ''' </summary>
    Public Sub UpdateUIForNewState()
        Dim cm As DataGridViewColumn
        Dim cb As DataGridViewColumn
        Dim colPoor As DataGridViewColumn        'poor
        Dim colGood As DataGridViewColumn        'good
        Dim colWorrisome As DataGridViewColumn        'worrisome
        Dim st As DataGridViewColumn
        Dim yr As DataGridViewColumn
        Dim r As DataRow
        Dim row As DataGridViewRow
        Dim col As Integer
        'doing a simple loop-through - no processing if not shown:

        If PreferencesMode Then Return      'don't update UI if in Prefs mode!

        ConfigureCommonColumnsForNewData()

        ' Each year value in the viewer's years table must name a column here; otherwise the
        ' lookup yields Nothing and setting Visible throws.
        For Each r In Viewer.YearsTable.Rows
            yr = Me.Columns(CStr(r.Item("YearValue")))
            yr.Visible = False
        Next
        ' The check box column is the one editable column this layout sets up; AllCells sizing
        ' fits it to its header text and values.
        cm = Me.Columns("RollupReportSelected")
        cm.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        cm.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        cm.Visible = True
        cm.ReadOnly = False
        cm.HeaderText = "Create Report"
        cb = Me.Columns("RollupColorBar")
        cb.Visible = True
        cb.HeaderText = "Multi-Year Rollup"
        cb.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' Fill sizing lets the colour bar take whatever width the fixed and auto-sized columns
        ' leave over.
        cb.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        cb.FillWeight = 100
        colPoor = Me.Columns("ThresholdBad")
        colPoor.Visible = True
        colPoor.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        colPoor.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        colPoor.HeaderText = "% Poor"
        colPoor.Width = PERCENT_COLUMN_WIDTH
        colPoor.MinimumWidth = PERCENT_COLUMN_WIDTH
        colPoor.Resizable = DataGridViewTriState.False

        colGood = Me.Columns("ThresholdGood")
        colGood.Visible = True
        colGood.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        colGood.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        colGood.HeaderText = "% Good"
        colGood.Width = PERCENT_COLUMN_WIDTH
        colGood.MinimumWidth = PERCENT_COLUMN_WIDTH
        colGood.Resizable = DataGridViewTriState.False

        colWorrisome = Me.Columns("ThresholdWorrisome")
        colWorrisome.Visible = True
        colWorrisome.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        colWorrisome.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        colWorrisome.HeaderText = "% Worrisome"
        colWorrisome.Width = PERCENT_COLUMN_WIDTH
        colWorrisome.MinimumWidth = PERCENT_COLUMN_WIDTH
        colWorrisome.Resizable = DataGridViewTriState.False

        ' The boolean column stays hidden but is still read by the tooltip handler; the image
        ' column beside it is what the user sees.
        st = Me.Columns("AllDataShown")
        st.Visible = False

        st = Me.Columns("AllDataShownImage")
        st.Visible = True
        st.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        st.HeaderText = "All Data Shown"
        st.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        st.Resizable = DataGridViewTriState.False

        ' Puts the current cell on the colour bar of the first selectable row and stops there; if
        ' no row is selectable, the current cell is left unchanged.
        For Each row In Me.Rows
            If IsValidSelectionRow(row.Index) Then
                col = Me.Columns("RollupColorBar").Index
                Me.SetCurrentCellInPlace(Me.Item(col, row.Index))
                Exit For
            Else
                Continue For
            End If
        Next

    End Sub 'UpdateUIForNewState


    ''' <summary>
    ''' Opens report selection, limited to the rollup indicator and spatial types, for the current
    ''' row's indicator and region. CurrentRow must not be Nothing, which callers can check first
    ''' with CanSelectReports.
    ''' </summary>
    Public Sub SelectReports()
        Dim nReg, nInd As Integer

        nReg = CType(CurrentRow.Cells("EcoRegionDisplayID").Value, Integer)
        nInd = CType(CurrentRow.Cells("IndicatorID").Value, Integer)
        Dim theTypes As New List(Of XLReportType)
        theTypes.Add(InternalGlobals.XLReportType.RollupIndicator)
        theTypes.Add(InternalGlobals.XLReportType.RollupSpatialReport)

        Me.Document.SelectReportsForIndicator(theTypes, nInd, nReg)
    End Sub

    ''' <summary>
    ''' Appends to the caller's list without clearing it. It exits at once when there are no
    ''' columns, since every named-cell lookup below would fail.
    ''' </summary>
    Public Sub GetSelectedReports(ByVal lstReportDefinitions As List(Of ReportDefinition))

        If Me.Columns.Count = 0 Then Exit Sub

        Dim Row As DataGridViewRow
        Dim bSelected As Boolean
        Dim drRepData() As DataRow
        Dim rtypes As List(Of XLReportType)
        Dim row_ind, row_reg, run_id, reg, scen, ind, yrst, yren As Integer
        Dim theTypes As List(Of XLReportType)
        Dim sc_nm, ind_nm As String
        Dim rt As XLReportType
        Dim ThisRow() As DataRow
        Dim nReportID As Integer
        Dim irow As DataRow
        Dim arep As ReportDefinition


        For Each Row In Me.Rows
            If IsValidSelectionRow(Row.Index) Then      'don't put in the yearrange rows
            Else
                Continue For
            End If
            bSelected = CType(Row.Cells("RollupReportSelected").Value, Boolean)
            If Not bSelected Then
                Continue For
            End If

            row_ind = Row.Index         'this pointer is the same for each row
            row_reg = Row.Index

            ' All of these come from the one checked row and are copied into every definition
            ' built for it.
            run_id = CType(Me.Rows(row_ind).Cells("RunID").Value, Integer)
            reg = CType(Me.Rows(row_ind).Cells("EcoRegionDisplayID").Value, Integer)
            scen = CType(Me.Rows(row_ind).Cells("ScenarioID").Value, Integer)
            sc_nm = CType(Me.Rows(row_ind).Cells("ScenarioName").Value, String)
            ind = CType(Me.Rows(row_ind).Cells("IndicatorID").Value, Integer)
            ind_nm = CType(Me.Rows(row_ind).Cells("IndicatorName").Value, String)
            yrst = CType(Me.Rows(row_ind).Cells("YearStart").Value, Integer)
            yren = CType(Me.Rows(row_ind).Cells("YearEnd").Value, Integer)

            'First get indicator/spatial reports for this indicator:
            theTypes = New List(Of XLReportType)
            theTypes.Add(XLReportType.RollupIndicator)
            theTypes.Add(XLReportType.RollupSpatialReport)

            ' Each report available for the indicator under either type is checked against the
            ' document's selection, so one checked row can give several definitions; for example,
            ' two selected indicator reports and one selected spatial report give three.
            For Each rt In theTypes
                drRepData = InternalGlobals.g_AppState.GetAvailableIndicatorReports(rt, ind)
                For Each irow In drRepData
                    nReportID = CType(irow("XLReportID"), Integer)
                    If Me.Document.IsReportSelected(rt, ind, nReportID) Then
                        arep = New ReportDefinition(rt, nReportID, run_id, scen, sc_nm, ind, ind_nm, yrst, yren)
                        lstReportDefinitions.Add(arep)
                    End If
                Next
            Next
            'Do the diagnostic pages:
            rtypes = New List(Of XLReportType)
            ' Diagnostic reports are found by region rather than by indicator and are recorded
            ' with INDICATOR_NOT_APPLICABLE and the name N/A. They are built once per checked row,
            ' each carrying that row's run, scenario and year range.
            rtypes.Add(XLReportType.RollupDiagnostic)
            ThisRow = InternalGlobals.g_AppState.GetAvailableDiagnosticReports(rtypes, reg)
            For Each ThisReportRow As DataRow In ThisRow
                nReportID = CType(ThisReportRow("XLReportID"), Integer)
                If Me.Document.IsReportSelected(XLReportType.RollupDiagnostic, INDICATOR_NOT_APPLICABLE, nReportID) Then
                    arep = New ReportDefinition(XLReportType.RollupDiagnostic, nReportID, run_id, scen, sc_nm, INDICATOR_NOT_APPLICABLE, "N/A", yrst, yren)
                    lstReportDefinitions.Add(arep)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Brings the check boxes back in step with the document: a checked row is cleared when neither
    ''' rollup indicator nor spatial reports remain selected for its indicator and region. Rows are
    ''' never checked here.
    ''' </summary>
    Public Sub OnReportSelectionsChanged()
        Dim Row As DataGridViewRow
        Dim bSelected As Boolean
        Dim ind, reg As Integer
        If Me.Columns.Count = 0 Then Exit Sub
        For Each Row In Me.Rows
            If Me.IsValidSelectionRow(Row.Index) Then

            Else
                Continue For
            End If
            bSelected = CType(Row.Cells("RollupReportSelected").Value, Boolean)
            If Not bSelected Then Continue For

            reg = CType(Row.Cells("EcoRegionDisplayID").Value, Integer)
            ind = CType(Row.Cells("IndicatorID").Value, Integer)

            Dim theTypes As New List(Of XLReportType)
            theTypes.Add(XLReportType.RollupIndicator)
            theTypes.Add(XLReportType.RollupSpatialReport)

            If Not Me.Document.AnyReportsSelected(theTypes, ind, reg) Then
                Row.Cells("RollupReportSelected").Value = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears every selectable row's box with the dirty-state handler detached, so these changes do
    ''' not reach OnGridCellDirtyStateChanged; the document's report selections are left as they
    ''' are.
    ''' </summary>
    Public Sub ClearSelections()
        Dim Row As DataGridViewRow
        RemoveHandler Me.CurrentCellDirtyStateChanged, AddressOf RollupViewerGrid_CurrentCellDirtyStateChanged        'rollup

        For Each Row In Me.Rows
            If Me.IsValidSelectionRow(Row.Index) Then
                Row.Cells("RollupReportSelected").Value = False
            Else
                Continue For
            End If
        Next
        AddHandler Me.CurrentCellDirtyStateChanged, AddressOf RollupViewerGrid_CurrentCellDirtyStateChanged        'rollup
    End Sub

    ''' <summary>
    ''' Returns False, the function's default, when there is no current row; otherwise returns
    ''' whether the current row is selectable.
    ''' </summary>
    Public Function CanSelectReports() As Boolean
        If Me.CurrentRow IsNot Nothing Then
            Return IsValidSelectionRow(CurrentRow.Index)
        End If
    End Function
#End Region

#Region " Private Methods "

    Private Function IsColorBarColumn(ByVal nColIndex As Integer) As Boolean

        ' Compared with the column's index in the collection, which stays the same even if the
        ' column is shown in a different position.
        Return (nColIndex = Me.Columns("RollupColorBar").Index)

    End Function

    Private Function IsReportSelectedColumn(ByVal nColIndex As Integer) As Boolean

        Return (nColIndex = Me.Columns("RollupReportSelected").Index)

    End Function


    ''' <summary>
    ''' A row has data when any of its three percentages is nonzero. Each cell's text must convert
    ''' to an integer, or the CType throws.
    ''' </summary>
    Private Function AnyDataInRow(ByVal nRow As Integer) As Boolean
        Dim tGood, tPoor, tWorrisome As Integer
        tGood = CType(Me.Rows(nRow).Cells("ThresholdGood").Value.ToString, Integer)
        tPoor = CType(Me.Rows(nRow).Cells("ThresholdBad").Value.ToString, Integer)
        tWorrisome = CType(Me.Rows(nRow).Cells("ThresholdWorrisome").Value.ToString, Integer)
        If tGood = 0 And tPoor = 0 And tWorrisome = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Builds the stacked bar from the row's three percentages, each segment's width being that
    ''' share of the cell width. Dividing with / gives a Double, which CType rounds to the nearest
    ''' integer, with ties going to the even number.
    ''' </summary>
    Private Sub DrawPercentages(ByVal e As DataGridViewCellPaintingEventArgs)       'only needed here
        Dim tGood As Integer
        Dim tPoor As Integer
        Dim tWorrisome As Integer
        tGood = CType(Me.Rows(e.RowIndex).Cells("ThresholdGood").Value.ToString, Integer)
        tWorrisome = CType(Me.Rows(e.RowIndex).Cells("ThresholdWorrisome").Value.ToString, Integer)
        tPoor = CType(Me.Rows(e.RowIndex).Cells("ThresholdBad").Value.ToString, Integer)
        Dim wG As Integer = CType(((tGood * e.CellBounds.Width) / 100), Integer)
        Dim wW As Integer = CType(((tWorrisome * e.CellBounds.Width) / 100), Integer)
        Dim wB As Integer = CType(((tPoor * e.CellBounds.Width) / 100), Integer)

        Dim r2 As New Rectangle
        r2.Height = e.CellBounds.Height
        r2.Y = e.CellBounds.Y

        ' Filling the whole cell first means that percentages summing to less than 100 leave the
        ' rest in the no-data colour, and an all-zero row shows only that colour.
        e.Graphics.FillRectangle(Colors.BrushNoDataAvailable, e.CellBounds)

        ' Segments run left to right as poor, worrisome, good, each starting where the previous
        ' one ended. For example, a 200-pixel cell with 20, 30 and 40 percent gives widths 40, 60
        ' and 80 at offsets 0, 40 and 100, leaving 20 no-data pixels on the right.
        If wB > 0 Then
            r2.Width = wB
            r2.X = e.CellBounds.X
            ' Threshold values 3, 2 and 1 pick the brushes for the poor, worrisome and good
            ' segments.
            e.Graphics.FillRectangle(Me.GetBrushByThresholdValue(3), r2)
        End If

        If wW > 0 Then
            r2.Width = wW
            r2.X = e.CellBounds.X + wB
            e.Graphics.FillRectangle(Me.GetBrushByThresholdValue(2), r2)
        End If

        If wG > 0 Then
            r2.Width = wG
            r2.X = e.CellBounds.X + wB + wW
            e.Graphics.FillRectangle(Me.GetBrushByThresholdValue(1), r2)
        End If
    End Sub

    ''' <summary>
    ''' Because PaintRegularRowCell marks this cell handled, the grid draws none of its own lines
    ''' here, so the bottom and right grid lines are drawn by hand, one pixel inside the cell
    ''' bounds.
    ''' </summary>
    Private Sub DrawRollupCell(ByVal e As DataGridViewCellPaintingEventArgs)
        Me.DrawPercentages(e)
        e.Graphics.DrawLine(GridPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
        e.Graphics.DrawLine(GridPen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
    End Sub

    ''' <summary>
    ''' Shared by the dirty-state and content-click handlers. Comparing the edited value with the
    ''' stored value lets the work run once per click, whichever event comes first.
    ''' </summary>
    Private Sub OnGridCellDirtyStateChanged()
        If Me.PreferencesMode Then Return       ' No response to selections during preferences mode
        Dim bolData As Boolean
        Dim regID, indID As Integer
        Dim aReports As List(Of XLReportType)

        Dim nRow As Integer
        Dim nCol As Integer

        If IsReportSelectedColumn(Me.CurrentCell.ColumnIndex) Then      'Following logic is ONLY if reports column is clicked.

            ' Committing below raises this event again as the cell turns clean; this return stops
            ' that second pass (nothing left to commit) from repeating the work.
            If Object.Equals(Me.CurrentCell.EditedFormattedValue, Me.CurrentCell.Value) Then Exit Sub

            nRow = Me.CurrentCell.RowIndex
            nCol = Me.CurrentCell.ColumnIndex
            ' Value still holds the state from before this click because nothing has been
            ' committed yet; True means the box is being cleared.
            bolData = CType(Me.Rows(nRow).Cells(nCol).Value, Boolean)

            If bolData Then         ' It was selected and is being UNSELECTED -- That is OK.
                ' Unchecking only commits the edit; the document's report selection for this
                ' indicator and region is not changed. GetSelectedReports ignores unchecked rows.
                Me.CommitEdit(DataGridViewDataErrorContexts.Commit)
                Me.EndEdit()
                Exit Sub
            Else                '   It is being SELECTED -- 
                ' The region and indicator are read before the commit. The document is then asked
                ' to make sure rollup indicator and spatial reports are selected for them.
                regID = CType(Me.CurrentRow.Cells("EcoRegionDisplayID").Value, Integer)
                indID = CType(Me.CurrentRow.Cells("IndicatorID").Value, Integer)
                Me.CommitEdit(DataGridViewDataErrorContexts.Commit)
                Me.EndEdit()

                aReports = New List(Of XLReportType)
                aReports.Add(XLReportType.RollupIndicator)
                aReports.Add(XLReportType.RollupSpatialReport)
                Me.Document.EnsureReportsSelected(aReports, indID, regID)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Tooltips appear only over the colour bar and the all-data image of selectable rows. A row
    ''' whose percentages are all zero gets the no-data text; any other row is told whether its
    ''' percentages used all data.
    ''' </summary>
    Private Sub OnCellContentToolTipTextNeeded(ByVal e As DataGridViewCellToolTipTextNeededEventArgs)
        If PreferencesMode Then Return      'no tips if in Preferences mode
        If Not IsValidSelectionRow(e.RowIndex) Then Exit Sub        '-- criteria doesn't have data

        If IsColorBarColumn(e.ColumnIndex) Or _
                e.ColumnIndex = Columns("AllDataShownImage").Index Then

            If Not AnyDataInRow(e.RowIndex) Then
                e.ToolTipText = My.Resources.Resources.S_NO_DATA_AVAILABLE
            Else
                If CBool(Rows(e.RowIndex).Cells("AllDataShown").Value) Then
                    e.ToolTipText = My.Resources.Resources.S_UI_PERCENTAGE_CALCS_USE_ALL_DATA
                Else
                    e.ToolTipText = My.Resources.Resources.S_UI__PERCENTAGE_CALCS_DO_NOT_USE_ALL_DATA
                End If
            End If
        End If
    End Sub


#End Region 'Private Methods

#Region " Base Class Overrides "
    ''' <summary>
    ''' Only colour bar cells are painted here; setting Handled to False leaves every other cell to
    ''' the grid's normal painting.
    ''' </summary>
    Public Overrides Sub PaintRegularRowCell(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        'This routine is only called for regular rows.
        If Not IsColorBarColumn(e.ColumnIndex) Then     '-- this is the only way we paint, at least for now
            e.Handled = False
            Exit Sub
        End If
        Me.DrawRollupCell(e)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Returns True for every cell, without looking at the mouse arguments or the indexes.
    ''' </summary>
    Public Overrides Function MouseDownInCell(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal nRowIndex As Integer, ByVal nColumnIndex As Integer) As Boolean
        Return True
    End Function 'MouseDownInCell
#End Region 'Base Class Overrides

#Region " Event Handlers "
    Private Sub RollupOEGrid_CellToolTipTextNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellToolTipTextNeededEventArgs) Handles Me.CellToolTipTextNeeded
        Me.OnCellContentToolTipTextNeeded(e)
    End Sub



    Private Sub RollupViewerGrid_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.CurrentCellDirtyStateChanged
        Me.OnGridCellDirtyStateChanged()
    End Sub

    ' Mono raises no CurrentCellDirtyStateChanged for a check box click (its IsCurrentCellDirty stays
    ' False), so the click's change is handled here; where the event came first, nothing is left to commit.
    Private Sub RollupViewerGrid_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles Me.CellContentClick
        Me.OnGridCellDirtyStateChanged()
    End Sub
#End Region 'Event Handlers

End Class
