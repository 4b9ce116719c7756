''' <summary>
''' A DataGridView-based grid that shows one column per output year and lets the user tick year
''' cells to choose annual reports for each row's run, indicator and ecoregion. Ticks live in
''' m_dictSelections, keyed by run, indicator and year. Mouse clicks toggle them and ask the
''' Document to select default indicator reports, while OnReportSelectionsChanged removes ticks
''' whose indicator has no selected reports left. GetSelectedReports turns every ticked cell into
''' single-year ReportDefinition entries. Column widths come from a measured four-digit label laid
''' on its side, and zoom steps scale that width, so Initialize must run before any zoom or paint.
''' </summary>
Public Class AnnualViewerGrid
    Inherits BaseViewerGrid

    ''' <summary>
    ''' Size of a measured four-digit label plus padding; the rotated pair swaps these, because
    ''' header text is drawn turned 90 degrees.
    ''' </summary>
    Private m_nColumnTextHeight As Integer = 0
    Private m_nColumnTextWidth As Integer = 0
    Private m_nRotatedColumnTextHeight As Integer = 0
    Private m_nRotatedColumnTextWidth As Integer = 0
    ''' <summary>
    ''' Extra pixels added to the measured text height and width; half of each is also used to
    ''' offset the rotated header text.
    ''' </summary>
    Private m_nHeightPadding As Integer = 2
    Private m_nWidthPadding As Integer = 4

    ' Zoom
    Private m_ZoomSteps(5) As Integer
    ''' <summary>
    ''' Index into m_ZoomSteps; PrepareGraphicsVariables fills indices 0 to 4, and Zoom clamps this
    ''' between the fully zoomed out and fully zoomed in steps.
    ''' </summary>
    Private m_CurZoomStep As Integer

    ''' <summary>
    ''' Set of ticked cells. Only the key's presence matters, and the key holds run, indicator and
    ''' year but not ecoregion, so rows sharing run and indicator share tick state for a year.
    ''' </summary>
    Private m_dictSelections As New Generic.Dictionary(Of String, Boolean)

    ''' <summary>
    ''' Base setup runs first; PrepareGraphicsVariables then measures text and builds the zoom table
    ''' that PerformZoom and the painters rely on.
    ''' </summary>
    Public Sub Initialize(ByVal cp As ColorProvider, ByVal Viewer As EFTViewer)
        MyBase.BaseInitialize(cp, Viewer)

        PrepareGraphicsVariables()

        Me.RefreshColors()
    End Sub

#Region "Selecting reports"

    ''' <summary>
    ''' Asks the Document to select reports for the current row's indicator and ecoregion, then
    ''' re-syncs ticks so cells whose indicator ended up with no reports are unticked.
    ''' </summary>
    Public Sub SelectReports()
        Dim nEcoRegionID As Integer = CType(Me.CurrentRow.Cells("EcoRegionDisplayID").Value, Integer)
        Dim nIndicatorID As Integer = CType(Me.CurrentRow.Cells("IndicatorID").Value, Integer)
        Dim lstIndicatorReportTypes As New Generic.List(Of InternalGlobals.XLReportType)

        lstIndicatorReportTypes.Add(XLReportType.AnnualIndicator)
        lstIndicatorReportTypes.Add(XLReportType.AnnualSpatialReport)

        Me.Document.SelectReportsForIndicator(lstIndicatorReportTypes, nIndicatorID, nEcoRegionID)
        OnReportSelectionsChanged()
    End Sub

#End Region

#Region "UI State"

    ''' <summary>
    ''' Skipped in preferences mode. Otherwise hides the rollup, threshold and all-data columns and
    ''' shows only the year columns whose YearSelected flag is set, each at the current rotated
    ''' width.
    ''' </summary>
    Public Sub UpdateUIForNewState()
        If (Me.PreferencesMode = True) Then
            Return
        End If

        Me.ConfigureCommonColumnsForNewData()

        Me.Columns("RollupReportSelected").Visible = False
        Me.Columns("RollupColorBar").Visible = False

        ' Annual viewer does not display thresholds
        Me.Columns("ThresholdBad").Visible = False
        Me.Columns("ThresholdWorrisome").Visible = False
        Me.Columns("ThresholdGood").Visible = False

        Me.Columns("AllDataShown").Visible = False
        Me.Columns("AllDataShownImage").Visible = False

        ' Resets each year column to m_nRotatedColumnTextWidth, which PerformZoom keeps equal to
        ' the zoomed width, so the zoom level is kept across data changes.
        For Each dr As DataRow In Me.Viewer.YearsTable.Rows
            With Me.Columns(CStr(dr("YearValue")))
                .Width = Me.m_nRotatedColumnTextWidth
                .Visible = CBool(dr("YearSelected"))
            End With
        Next

        ' Finds the leftmost visible year column, searching in YearsTable row order.
        Dim nFirstColumnIndex As Integer = -1
        For Each dr As DataRow In Me.Viewer.YearsTable.Rows
            With Me.Columns(CStr(dr("YearValue")))
                If (.Visible = True) Then
                    nFirstColumnIndex = .Index
                    Exit For
                End If
            End With
        Next

        ' Moves the current cell to the first row that allows selection, in that first visible
        ' year column, and stops there.
        For Each dgvr As DataGridViewRow In Me.Rows
            If Me.IsValidSelectionRow(dgvr.Index) Then
                Me.SetCurrentCellInPlace(Me.Item(nFirstColumnIndex, dgvr.Index))
                Return
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Appends to the caller's list without clearing it. Each ticked, selectable cell adds a
    ''' ReportDefinition for every selected indicator report and every selected diagnostic report,
    ''' with the cell's year as both start and end year.
    ''' </summary>
    Public Sub GetSelectedReports(ByVal lstReportDefinitions As Generic.List(Of ReportDefinition))
        If (Me.Columns.Count = 0) Then
            Return
        End If

        Dim nFirstYear As Integer = g_AppState.OutputDataYearMin
        Dim dgvc As DataGridViewColumn
        Dim nYear As Integer

        ' Columns are looked up by their name, the year as text, so every year from
        ' OutputDataYearMin to OutputDataYearMax is expected to have a column.
        For nYear = nFirstYear To g_AppState.OutputDataYearMax
            dgvc = Me.Columns(nYear.ToString())
            If (Me.IsValidSelectionCol(dgvc.Index) = False) Then
                Continue For
            End If

            For Each dgvr As DataGridViewRow In Me.Rows
                If (Me.IsSelectableCell(dgvr.Index, dgvc.Index) = False) Then
                    Continue For
                End If

                If Me.IsCellSelected(dgvr.Index, dgvc.Index) = False Then
                    Continue For
                End If

                ' Run, scenario and indicator values are read from the row and copied into every
                ' definition built for this cell.
                Dim nRunID As Integer = CInt(Me.Rows(dgvr.Index).Cells("RunID").Value)
                Dim nEcoRegionID As Integer = CInt(Me.Rows(dgvr.Index).Cells("EcoRegionDisplayID").Value)
                Dim nScenarioID As Integer = CInt(Me.Rows(dgvr.Index).Cells("ScenarioID").Value)
                Dim strScenarioName As String = CStr(Me.Rows(dgvr.Index).Cells("ScenarioName").Value)
                Dim nIndicatorID As Integer = CInt(Me.Rows(dgvr.Index).Cells("IndicatorID").Value)
                Dim strIndicatorName As String = CStr(Me.Rows(dgvr.Index).Cells("IndicatorName").Value)

                ' Add all selected indicator reports in this cell (indicator id) to the global list of selected reports
                Dim lstIndicatorReportTypes As New Generic.List(Of InternalGlobals.XLReportType)
                Dim netIndReportType As InternalGlobals.XLReportType
                lstIndicatorReportTypes.Add(XLReportType.AnnualIndicator)
                lstIndicatorReportTypes.Add(XLReportType.AnnualSpatialReport)
                ' Indicator reports are checked per indicator. For example, if indicator 12 has
                ' two available AnnualIndicator reports and one is selected in the Document, one
                ' definition is added for this cell's year.
                For Each netIndReportType In lstIndicatorReportTypes
                    Dim drIndicatorReports() As DataRow
                    drIndicatorReports = g_AppState.GetAvailableIndicatorReports(netIndReportType, nIndicatorID)

                    For Each dr As DataRow In drIndicatorReports
                        Dim nReportID As Integer
                        nReportID = CType(dr("XLReportID"), Integer)

                        If (Me.Document.IsReportSelected(netIndReportType, nIndicatorID, nReportID) = True) Then
                            Dim rd As New ReportDefinition(netIndReportType, nReportID, nRunID, nScenarioID, strScenarioName, nIndicatorID, strIndicatorName, nYear, nYear)
                            lstReportDefinitions.Add(rd)
                        End If
                    Next
                Next

                ' Add all selected diagnostic reports in this cell (ecoregion id) to the global list of selected reports
                Dim lstDiagnosticReportTypes As New Generic.List(Of InternalGlobals.XLReportType)
                Dim netDiagReportType As InternalGlobals.XLReportType
                lstDiagnosticReportTypes.Add(XLReportType.AnnualDiagnostic)
                lstDiagnosticReportTypes.Add(XLReportType.AnnualDiagnosticSpatial)
                Dim drDiagnosticReports() As DataRow
                ' Diagnostic reports are looked up by the row's ecoregion instead of its
                ' indicator. Each row's own XLReportTypeID is used, because one call covers both
                ' diagnostic types.
                drDiagnosticReports = g_AppState.GetAvailableDiagnosticReports(lstDiagnosticReportTypes, nEcoRegionID)

                For Each dr As DataRow In drDiagnosticReports
                    Dim nDiagReportID As Integer
                    nDiagReportID = CType(dr("XLReportID"), Integer)
                    netDiagReportType = CType(dr("XLReportTypeID"), XLReportType)

                    ' Diagnostic selections are stored under INDICATOR_NOT_APPLICABLE, so they are
                    ' shared by every indicator, and the definition carries "N/A" as the indicator
                    ' name.
                    If (Me.Document.IsReportSelected(netDiagReportType, INDICATOR_NOT_APPLICABLE, nDiagReportID) = True) Then
                        Dim rd As New ReportDefinition(netDiagReportType, nDiagReportID, nRunID, nScenarioID, strScenarioName, INDICATOR_NOT_APPLICABLE, "N/A", nYear, nYear)
                        lstReportDefinitions.Add(rd)
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Visits only cells that are already ticked, so it can untick a cell but never ticks a new
    ''' one. A cell keeps its tick only while the Document still has an indicator report selected
    ''' for its indicator and ecoregion.
    ''' </summary>
    Public Sub OnReportSelectionsChanged()
        If (Me.Columns.Count = 0) Then
            Return
        End If

        Dim nFirstYear As Integer = g_AppState.OutputDataYearMin
        Dim nYear As Integer

        For nYear = nFirstYear To g_AppState.OutputDataYearMax
            Dim dgvc As DataGridViewColumn = Me.Columns(nYear.ToString())
            If (Me.IsValidSelectionCol(dgvc.Index) = False) Then
                Continue For
            End If

            For Each dgvr As DataGridViewRow In Me.Rows
                If (Me.IsSelectableCell(dgvr.Index, dgvc.Index) = False) Then
                    Continue For
                End If

                If Me.IsCellSelected(dgvr.Index, dgvc.Index) = False Then
                    Continue For
                End If

                Dim nEcoRegionID As Integer = CInt(Me.Rows(dgvr.Index).Cells("EcoRegionDisplayID").Value)
                Dim nIndicatorID As Integer = CInt(Me.Rows(dgvr.Index).Cells("IndicatorID").Value)
                Dim lstIndicatorReportTypes As New Generic.List(Of InternalGlobals.XLReportType)
                lstIndicatorReportTypes.Add(XLReportType.AnnualIndicator)
                lstIndicatorReportTypes.Add(XLReportType.AnnualSpatialReport)
                ' SetCellSelected with True on an already ticked cell leaves the dictionary
                ' unchanged and only repaints it.
                Dim bThereAreReportsSelected As Boolean
                bThereAreReportsSelected = Me.Document.AnyReportsSelected(lstIndicatorReportTypes, nIndicatorID, nEcoRegionID)
                Me.SetCellSelected(dgvr.Index, dgvc.Index, bThereAreReportsSelected)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Clears every tick and repaints; the Document's report selections are left as they are.
    ''' </summary>
    Public Sub ClearSelections()
        m_dictSelections.Clear()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' With no current row nothing is returned, so the result is the Boolean default, False.
    ''' </summary>
    Public Function CanSelectReports() As Boolean
        If (Me.CurrentRow Is Nothing = False) Then
            Return Me.IsValidSelectionRow(CurrentRow.Index)
        End If
    End Function

#Region "Zoom"

    ''' <summary>
    ''' These three properties only compare m_CurZoomStep with the zoom step constants; they do not
    ''' change the zoom.
    ''' </summary>
    Public ReadOnly Property CanZoomIn() As Boolean
        Get
            Return m_CurZoomStep < ZOOM_STEP_FULLY_ZOOMED_IN
        End Get
    End Property

    Public ReadOnly Property CanZoomOut() As Boolean
        Get
            Return m_CurZoomStep > ZOOM_STEP_FULLY_ZOOMED_OUT
        End Get
    End Property

    Public ReadOnly Property CanRemoveZoom() As Boolean
        Get
            Return m_CurZoomStep <> ZOOM_STEP_NOT_ZOOMED
        End Get
    End Property

    Public Function GetZoom() As Integer
        Return m_CurZoomStep
    End Function

    Public Sub ApplyZoom()
        Me.PerformZoom()
    End Sub

    ''' <summary>
    ''' Only stores the step. ApplyZoom must follow for the columns to be resized.
    ''' </summary>
    Public Sub SetZoom(ByVal nZoom As Integer)
        m_CurZoomStep = nZoom
    End Sub

    ''' <summary>
    ''' Returns to the unzoomed step and resizes the columns at once.
    ''' </summary>
    Public Sub RemoveZoom()
        m_CurZoomStep = ZOOM_STEP_NOT_ZOOMED
        Me.PerformZoom()
    End Sub

    Public Sub ZoomIn()
        Me.Zoom(True)
    End Sub

    Public Sub ZoomOut()
        Me.Zoom(False)
    End Sub

    ''' <summary>
    ''' Moves one step up or down and clamps at either end, so repeated calls at a limit just
    ''' reapply the same width.
    ''' </summary>
    Private Sub Zoom(ByVal bZoomIn As Boolean)
        If (bZoomIn = True) Then
            m_CurZoomStep += 1
            If (m_CurZoomStep > ZOOM_STEP_FULLY_ZOOMED_IN) Then
                m_CurZoomStep = ZOOM_STEP_FULLY_ZOOMED_IN
            End If
        Else
            m_CurZoomStep -= 1
            If (m_CurZoomStep < ZOOM_STEP_FULLY_ZOOMED_OUT) Then
                m_CurZoomStep = ZOOM_STEP_FULLY_ZOOMED_OUT
            End If
        End If
        Me.PerformZoom()
    End Sub

    ''' <summary>
    ''' Looks up the pixel width for the current step. For example, with a rotated width of 18 the
    ''' table holds 4, 9, 18, 36 and 72.
    ''' </summary>
    Private Sub PerformZoom()
        Dim nWidth As Integer = m_ZoomSteps(m_CurZoomStep)

        ' Resize each year column
        Dim dgvc As DataGridViewColumn
        ' Only year columns, those after LastNonAnnualDataColumnIndex, are resized; descriptive
        ' columns keep their width.
        For Each dgvc In Me.Columns
            If (dgvc.Index > Me.LastNonAnnualDataColumnIndex) Then
                ' A width below the column's MinimumWidth is raised to it (as .NET does; Mono throws).
                dgvc.Width = Math.Max(nWidth, dgvc.MinimumWidth)
                ' Keeps the current width so the header painter and UpdateUIForNewState, which
                ' both reset year columns to this field, keep the zoom.
                m_nRotatedColumnTextWidth = dgvc.Width
            End If
        Next

        ' Broadcast the zoom
        g_AppState.BroadcastViewerZoomed()
    End Sub

#End Region

    ''' <summary>
    ''' Measures "5555" in the grid font to size a rotated year label, then builds the five zoom
    ''' widths from it.
    ''' </summary>
    Private Sub PrepareGraphicsVariables()
        Dim g As Graphics = Graphics.FromHwnd(Me.Handle)

        ' allows for the border
        m_nColumnTextHeight = CInt(g.MeasureString("5555", Font).Height) + m_nHeightPadding
        m_nColumnTextWidth = CInt(g.MeasureString("5555", Font).Width) + m_nWidthPadding
        ' Height and width are swapped for the sideways label. The next step rounds an odd width
        ' up to an even one, for example 17 becomes 18 while 18 stays 18.
        m_nRotatedColumnTextHeight = m_nColumnTextWidth
        m_nRotatedColumnTextWidth = m_nColumnTextHeight

        ' this must be an even number
        m_nRotatedColumnTextWidth = m_nRotatedColumnTextWidth + m_nRotatedColumnTextWidth Mod 2

        g.Dispose()

        ' now calculate the zoom steps
        m_ZoomSteps(0) = CInt(m_nRotatedColumnTextWidth / 4)
        ' CInt rounds halves to even, so with a width of 18, step 0 is CInt(4.5) = 4 and step 1 is
        ' 9.
        m_ZoomSteps(1) = CInt(m_nRotatedColumnTextWidth / 2)
        m_ZoomSteps(2) = m_nRotatedColumnTextWidth
        m_ZoomSteps(3) = m_nRotatedColumnTextWidth * 2
        m_ZoomSteps(4) = m_nRotatedColumnTextWidth * 4
        ' The grid starts unzoomed, at the middle entry equal to the rotated text width.
        m_CurZoomStep = ZOOM_STEP_NOT_ZOOMED
    End Sub

#Region "Colors"

    Private Sub RefreshColors()
        Me.BackColor = InternalGlobals.g_AppState.Colors.ColorGridBackground
    End Sub

#End Region

#Region "Cell Painting"

    ''' <summary>
    ''' Cell tooltips are turned off over year columns and back on for every other column.
    ''' </summary>
    Private Sub OnViewerCellMouseEnter(ByVal e As DataGridViewCellEventArgs)
        If (Me.IsAnnualDataColumn(e.ColumnIndex) = True) Then
            ShowCellToolTips = False
            Return
        End If
        ShowCellToolTips = True
    End Sub

    Private Function IsAnnualDataColumn(ByVal nColIndex As Integer) As Boolean
        Return nColIndex > Me.LastNonAnnualDataColumnIndex
    End Function

    ''' <summary>
    ''' A year cell is selectable only if the base checks pass and its value is 1, 2 or 3; any other
    ''' value, such as 0, cannot be ticked.
    ''' </summary>
    Private Function IsSelectableCell(ByVal nRow As Integer, ByVal nCol As Integer) As Boolean
        If (Me.IsValidSelectionCell(nRow, nCol) = False) Then
            Return False
        End If

        If (Not Me.IsAnnualDataColumn(nCol)) Then
            Return False
        End If

        If CType(Me.Rows(nRow).Cells(nCol).Value, Integer) = 1 Then
            Return True
        End If

        If CType(Me.Rows(nRow).Cells(nCol).Value, Integer) = 2 Then
            Return True
        End If

        If CType(Me.Rows(nRow).Cells(nCol).Value, Integer) = 3 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Fills the cell with the threshold-based brush and draws only the bottom and right grid
    ''' lines. The -1 offsets keep both lines inside the cell bounds, so neighbouring cells supply
    ''' the other edges.
    ''' </summary>
    Private Sub DrawNormal(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        ' Draw the interior
        Dim br As Brush = GetBrushByThresholdValue(e)
        e.Graphics.FillRectangle(br, e.CellBounds)

        ' draw the bottom and right line of the cell
        e.Graphics.DrawLine(GridPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
        e.Graphics.DrawLine(GridPen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
    End Sub

    ''' <summary>
    ''' Year cells are painted fully here and marked handled. All other columns set Handled to False
    ''' so the grid paints them in the default way.
    ''' </summary>
    Public Overrides Sub PaintRegularRowCell(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        If Not IsAnnualDataColumn(e.ColumnIndex) Then
            e.Handled = False
            Return
        End If

        DrawNormal(e)

        Dim bCellIsSelected As Boolean = IsCellSelected(e.RowIndex, e.ColumnIndex)

        If (bCellIsSelected) Then
            ' now put a checkbox in the middle
            Dim nOverSize As Integer = 1

            Dim clrCheckBack As Color = GetColorByThresholdValue(e)

            ' The checkmark is drawn only at the unzoomed step or wider. Narrower zoomed-out
            ' columns show just the coloured fill, while the tick itself remains in
            ' m_dictSelections.
            If m_CurZoomStep >= ZOOM_STEP_NOT_ZOOMED Then
                ' The glyph fills the cell inset by one pixel on each side, on a background
                ' matching the threshold colour.
                Dim rectCheckbox As New Rectangle(e.CellBounds.X + nOverSize, e.CellBounds.Y + nOverSize,
                    e.CellBounds.Width - (2 * nOverSize), e.CellBounds.Height - (2 * nOverSize))

                ControlPaint.DrawMenuGlyph(e.Graphics, rectCheckbox, System.Windows.Forms.MenuGlyph.Checkmark,
                    Color.Black, clrCheckBack)
            End If

        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Year headers get a filled box with top, bottom and right lines and sideways year text; other
    ''' headers use default painting.
    ''' </summary>
    Public Overrides Sub PaintHeaderRowCell(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
        If Not IsAnnualDataColumn(e.ColumnIndex) Then
            e.Handled = False
            Return
        End If

        ' draw the box
        e.Graphics.FillRectangle(Colors.BrushCellHeaders, e.CellBounds)

        ' draw the top, bottom and right lines of the cell
        e.Graphics.DrawLine(GridPen, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Top)
        e.Graphics.DrawLine(GridPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1,
            e.CellBounds.Bottom - 1)
        e.Graphics.DrawLine(GridPen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)

        ' Forces the column to the current zoomed width on every header paint, which keeps year
        ' columns in step with PerformZoom.
        Me.Columns(e.ColumnIndex).Width = Me.m_nRotatedColumnTextWidth

        ' now a rotated header (both top and bottom - lots of all of these values
        ' are hardcoded, but the basic algorithm will work for any size so just
        ' modify the baseline values and the padding values to get the effect you want)
        If m_CurZoomStep >= ZOOM_STEP_NOT_ZOOMED Then
            Dim rotatedMatrix As New System.Drawing.Drawing2D.Matrix
            ' Centres the text's height across the column: with a width of 18 and a text height of
            ' 18, the shift is 18 before the padding adjustment.
            Dim fTranslate As Double = ((e.CellBounds.Width + m_nColumnTextHeight) / 2)

            ' Rotating by 90 degrees and then translating to the cell draws the string downward
            ' along the column. The transform is reset afterwards, so later painting is not
            ' rotated.
            rotatedMatrix.Rotate(90, System.Drawing.Drawing2D.MatrixOrder.Append)
            rotatedMatrix.Translate(CSng(fTranslate + e.CellBounds.X - (m_nWidthPadding / 2)),
                CSng(e.CellBounds.Y + (m_nHeightPadding / 2)), System.Drawing.Drawing2D.MatrixOrder.Append)

            e.Graphics.Transform = rotatedMatrix
            e.Graphics.DrawString(Me.Columns(e.ColumnIndex).HeaderText, e.CellStyle.Font, Brushes.Black,
                CSng(m_nHeightPadding / 2), 0, StringFormat.GenericDefault)
            e.Graphics.ResetTransform()

            rotatedMatrix.Dispose()
        End If

        e.Handled = True
    End Sub

#End Region

#Region "Cell selection"

    ''' <summary>
    ''' Builds the selection key. For example, run 7, indicator 12 and year 2005 give "R7I12Y2005".
    ''' </summary>
    Private Function MakeSelectedHash(ByVal nRunID As Integer, ByVal nIndicatorID As Integer,
                                      ByVal nYear As Integer) As String
        Dim strHash As String

        strHash = String.Format("R{0}I{1}Y{2}", nRunID, nIndicatorID, nYear)

        Return strHash
    End Function

    ''' <summary>
    ''' The year comes from the column name, not the cell value. Adding an existing key or removing
    ''' a missing one is skipped, so repeated calls are harmless.
    ''' </summary>
    Private Sub SetCellSelected(ByVal nRow As Integer, ByVal nCol As Integer, ByVal bSelected As Boolean)
        Dim nRunID As Integer = CType(Me.Rows(nRow).Cells("RunID").Value, Integer)
        Dim nIndicatorID As Integer = CType(Me.Rows(nRow).Cells("IndicatorID").Value, Integer)
        Dim nYear As Integer = CInt(Columns(nCol).Name)
        Dim strHash As String = Me.MakeSelectedHash(nRunID, nIndicatorID, nYear)

        If (bSelected = True) Then
            If (m_dictSelections.ContainsKey(strHash) = False) Then
                m_dictSelections.Add(strHash, True)
            End If
        Else
            If (m_dictSelections.ContainsKey(strHash) = True) Then
                m_dictSelections.Remove(strHash)
            End If
        End If

        ' Invalidate the whole cell
        Me.InvalidateCell(nCol, nRow)
    End Sub

    ''' <summary>
    ''' Uses the same key as SetCellSelected, so a cell counts as ticked whenever its run, indicator
    ''' and column year are in the dictionary.
    ''' </summary>
    Private Function IsCellSelected(ByVal nRow As Integer, ByVal nCol As Integer) As Boolean
        Dim nRunID As Integer = CType(Me.Rows(nRow).Cells("RunID").Value, Integer)
        Dim nIndicatorID As Integer = CType(Me.Rows(nRow).Cells("IndicatorID").Value, Integer)
        Dim nYear As Integer = CInt(Columns(nCol).Name)

        Dim strHash As String = Me.MakeSelectedHash(nRunID, nIndicatorID, nYear)

        Return m_dictSelections.ContainsKey(strHash)
    End Function

#End Region

#Region "Mouse"

    ''' <summary>
    ''' Returns False in preferences mode or for any button other than the left one. Clicks on cells
    ''' that cannot be selected return True and change nothing.
    ''' </summary>
    Public Overrides Function MouseDownInCell(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal nRowIndex As Integer,
                                              ByVal nColumnIndex As Integer) As Boolean
        If (Me.PreferencesMode = True) Then
            Return False
        End If

        If (e.Button <> Windows.Forms.MouseButtons.Left) Then
            Return False
        End If

        If (Me.IsSelectableCell(nRowIndex, nColumnIndex) = False) Then
            Return True
        End If

        ' A left click toggles the tick: a ticked cell is unticked without touching the Document's
        ' report selections.
        If (Me.IsCellSelected(nRowIndex, nColumnIndex) = True) Then
            Me.SetCellSelected(nRowIndex, nColumnIndex, False)
        Else
            Dim nYear As Integer = CType(Rows(nRowIndex).Cells(nColumnIndex).Value, Integer)
            Dim nEcoRegionID As Integer = CType(Rows(nRowIndex).Cells("EcoRegionDisplayID").Value, Integer)
            Dim nIndicatorID As Integer = CType(Rows(nRowIndex).Cells("IndicatorID").Value, Integer)

            ' Ticking also makes the Document select the default indicator and spatial reports, so
            ' a later OnReportSelectionsChanged finds reports for this indicator and keeps the
            ' tick.
            Me.SetCellSelected(nRowIndex, nColumnIndex, True)

            ' Make sure that default indicator and spatial reports get selected for this cell
            Dim lstIndicatorReportTypes As New Generic.List(Of InternalGlobals.XLReportType)
            lstIndicatorReportTypes.Add(XLReportType.AnnualIndicator)
            lstIndicatorReportTypes.Add(XLReportType.AnnualSpatialReport)
            Me.Document.EnsureReportsSelected(lstIndicatorReportTypes, nIndicatorID, nEcoRegionID)
        End If

        Return True
    End Function

    ' this just forwards the cell mouse enter event to the viewer
    Private Sub AnnualOEGrid_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
        Handles Me.CellMouseEnter
        ' Forwards the grid's CellMouseEnter event so tooltips can be switched per column.
        Me.OnViewerCellMouseEnter(e)
    End Sub

#End Region

End Class
