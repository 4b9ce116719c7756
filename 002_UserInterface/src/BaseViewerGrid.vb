Imports Proscape.mapTools
Imports RunController

Partial Public Class BaseViewerGrid

    Inherits DoubleBufferedDataGrid

    Private m_GridPen As Pen
    Private m_SeparatorFont As Font
    Private m_Viewer As EFTViewer
    Private m_ColorProvider As ColorProvider
    Private m_bPreferencesMode As Boolean = False
    ''' <summary>
    ''' Stays 0 until ComputeLastNonAnnualDataCol runs.
    ''' </summary>
    Private m_nLastNonAnnualDataColumnIndex As Integer

    Private m_bRunIDColVisible As Boolean = False
    Private m_bScenarioIDColVisible As Boolean = False
    Private m_bIndicatorIDColVisible As Boolean = False
    Private m_bIndicatorNameColVisible As Boolean = True
    Private m_bIndicatorDescriptionColVisible As Boolean = True


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Must run before the first paint. Separator painting uses the font and colour provider set
    ''' here, and Document needs the viewer.
    ''' </summary>
    Public Sub BaseInitialize(ByVal cp As ColorProvider, ByVal Viewer As EFTViewer)
        Me.m_Viewer = Viewer
        Me.m_ColorProvider = cp
        '
        ' Support drawing logic
        '
        Me.m_GridPen = New Pen(Color.DarkSlateGray)
        Me.m_SeparatorFont = New Font("Verdana", 10.0!, FontStyle.Bold)
        Me.GridColor = Color.Black
        Me.DoubleBuffered = True
        MyBase.AllowUserToAddRows = False
        MyBase.AllowUserToDeleteRows = False
        MyBase.AllowUserToResizeRows = False
        MyBase.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.[Single]
        MyBase.EnableHeadersVisualStyles = False
        MyBase.RowHeadersVisible = False
        MyBase.MultiSelect = False
        MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        MyBase.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        MyBase.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.[False]

        ' Mono's grid binds its data source again, with new columns, when its handle is created;
        ' making the handle here keeps the column settings made before the grid is first shown.
        If Not Me.IsHandleCreated Then Me.CreateHandle()

    End Sub

    Public ReadOnly Property Document() As EFTDocument
        Get
            Return Me.m_Viewer.Document
        End Get
    End Property

    Public ReadOnly Property LastNonAnnualDataColumnIndex() As Integer
        Get
            Return Me.m_nLastNonAnnualDataColumnIndex
        End Get
    End Property

    Public Property PreferencesMode() As Boolean
        Get
            Return Me.m_bPreferencesMode
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bPreferencesMode = Value
        End Set
    End Property

    Public ReadOnly Property Viewer() As EFTViewer
        Get
            Return Me.m_Viewer
        End Get
    End Property

    Public ReadOnly Property Colors() As ColorProvider
        Get
            Return Me.m_ColorProvider
        End Get
    End Property

    Public ReadOnly Property GridPen() As Pen
        Get
            Return (Me.m_GridPen)
        End Get
    End Property

#Region "Redefine Column Visibility appropriate for all Viewers"

    Public Property RunIDColumnVisible() As Boolean
        Get
            ' With no columns the ID getters return False, but the name and description getters
            ' return True. This matches the field defaults, so a save before any data keeps them.
            Return (Me.Columns.Count > 0) AndAlso Me.Columns("RunID").Visible
        End Get
        Set(ByVal value As Boolean)
            ' Setters do nothing until columns exist, so a restore made before population is lost.
            ' Once columns exist, every named column must be present or the lookup throws.
            If Me.Columns.Count > 0 Then
                Me.Columns("RunID").Visible = value
            End If
        End Set
    End Property

    Public Property ScenarioIDColumnVisible() As Boolean
        Get
            Return ((Me.Columns.Count > 0) AndAlso Me.Columns("ScenarioID").Visible)
        End Get
        Set(ByVal value As Boolean)
            If Me.Columns.Count > 0 Then
                Me.Columns("ScenarioID").Visible = value
            End If
        End Set
    End Property

    Public Property IndicatorIDColumnVisible() As Boolean
        Get
            Return (Me.Columns.Count > 0) AndAlso Me.Columns("IndicatorID").Visible
        End Get
        Set(ByVal value As Boolean)
            If Me.Columns.Count > 0 Then
                Me.Columns("IndicatorID").Visible = value
            End If
        End Set
    End Property

    Public Property IndicatorNameColumnVisible() As Boolean
        Get
            Return (Me.Columns.Count <= 0) OrElse Me.Columns("IndicatorName").Visible
        End Get
        Set(ByVal value As Boolean)
            If Me.Columns.Count > 0 Then
                Me.Columns("IndicatorName").Visible = value
            End If
        End Set
    End Property

    Public Property IndicatorDescriptionColumnVisible() As Boolean
        Get
            Return (Me.Columns.Count <= 0) OrElse Me.Columns("IndicatorDescription").Visible
        End Get
        Set(ByVal value As Boolean)
            If Me.Columns.Count > 0 Then
                Me.Columns("IndicatorDescription").Visible = value
            End If
        End Set
    End Property

#End Region 'Redefine Column Visibility appropriate for all Viewers

#Region "Save/Restore ColVisibility"

    ''' <summary>
    ''' ConfigureCommonColumnsForNewData resets these columns to fixed visibility. Call
    ''' RestoreVisibleColumnState after it to keep the user's choice.
    ''' </summary>
    Public Sub SaveVisibleColumnState()

        Me.m_bRunIDColVisible = Me.RunIDColumnVisible
        Me.m_bScenarioIDColVisible = Me.ScenarioIDColumnVisible
        Me.m_bIndicatorIDColVisible = Me.IndicatorIDColumnVisible
        Me.m_bIndicatorNameColVisible = Me.IndicatorNameColumnVisible
        Me.m_bIndicatorDescriptionColVisible = Me.IndicatorDescriptionColumnVisible

    End Sub

    Public Sub RestoreVisibleColumnState()

        Me.RunIDColumnVisible = Me.m_bRunIDColVisible
        Me.ScenarioIDColumnVisible = Me.m_bScenarioIDColVisible
        Me.IndicatorIDColumnVisible = Me.m_bIndicatorIDColVisible
        Me.IndicatorNameColumnVisible = Me.m_bIndicatorNameColVisible
        Me.IndicatorDescriptionColumnVisible = Me.m_bIndicatorDescriptionColVisible

    End Sub

#End Region

    Public Sub ConfigureCommonColumnsForNewData()
        Dim dgc As DataGridViewColumn

        ' The height is fixed because header height resizing is turned off in BaseInitialize.
        Me.ColumnHeadersHeight = HEADER_ROW_HEIGHT

        ' Every named column must exist. A missing name yields Nothing and the next line throws.
        dgc = MyBase.Columns("RunSelected")
        dgc.Frozen = True
        dgc.Visible = False

        dgc = MyBase.Columns("EcoRegionDisplayImage")
        dgc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgc.HeaderText = LOCALIZED_BLANK_COL_HEADER_TEXT
        dgc.Frozen = True
        dgc.Visible = True

        dgc = MyBase.Columns("ScenarioSeparator")
        dgc.Frozen = True
        dgc.Visible = False

        dgc = MyBase.Columns("RunID")
        dgc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgc.Frozen = True
        dgc.Visible = False

        dgc = MyBase.Columns("EcoRegionDisplayID")
        dgc.Frozen = True
        dgc.Visible = False

        dgc = MyBase.Columns("ScenarioID")
        dgc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgc.Visible = True
        dgc.Frozen = True

        dgc = MyBase.Columns("ScenarioName")
        dgc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgc.Visible = False
        dgc.Frozen = True

        dgc = MyBase.Columns("EcoRegionDisplayID")
        dgc.Frozen = True
        dgc.Visible = False

        dgc = MyBase.Columns("IndicatorID")
        dgc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgc.Frozen = True
        dgc.Visible = False

        dgc = MyBase.Columns("IndicatorName")
        dgc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgc.HeaderText = "Indicator Name"
        dgc.Frozen = True
        dgc.Visible = True

        dgc = MyBase.Columns("IndicatorDescription")
        dgc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgc.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgc.HeaderText = "Indicator Description"
        dgc.Frozen = True
        dgc.Visible = True

        ' These stay in the data but are hidden. WaterYearEnd also marks the last non-annual
        ' column.
        MyBase.Columns("YearStart").Visible = False

        MyBase.Columns("YearEnd").Visible = False

        MyBase.Columns("WaterYearStart").Visible = False

        MyBase.Columns("WaterYearEnd").Visible = False

        '
        ' So it doesn't occur to anyone to waste development time adding sort capabilities
        '
        For Each dgc In MyBase.Columns
            ' Only columns present now are affected. Columns added later keep the default sorting
            ' and editing.
            dgc.SortMode = DataGridViewColumnSortMode.NotSortable
            dgc.ReadOnly = True
        Next

    End Sub

    Private Sub OnGridCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)

        ' Row index -1 is the column header row.
        If e.RowIndex = -1 Then
            Me.PaintHeaderRowCell(e)
            Return
        End If

        ' Separator rows take priority over the regular painting that subclasses override.
        If (Me.IsSeparatorRow(e.RowIndex)) Then
            Me.PaintSeparatorRowCell(e)
            Return
        End If

        Me.PaintRegularRowCell(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' In preferences mode every mouse-down is ignored, including those on headers.
        If Me.PreferencesMode Then
            Return
        End If

        Dim dgvHTI As DataGridView.HitTestInfo

        If Me.MouseDownInHeaders Then
            MyBase.OnMouseDown(e)
            Return
        End If

        dgvHTI = Me.HitTest(e.X, e.Y)

        '
        ' Make this row the current cell but don't perform the toggle
        ' if the row happens to already be selected. This prevents a
        ' bad instance where someone clicks the first cell of a row
        ' initiating a toggle, and then going to the cell to the right
        ' to uncheck the row.
        '
        If (Me.IsValidSelectionRow(dgvHTI.RowIndex)) Then
            ' The current cell is set before the subclass hook runs, so an override sees the
            ' clicked row as current.
            Me.CurrentCell = Me(dgvHTI.ColumnIndex, dgvHTI.RowIndex)
        End If

        ' When the subclass reports it consumed the click, the base grid never sees the
        ' mouse-down.
        If (dgvHTI.Type = DataGridViewHitTestType.Cell AndAlso Me.MouseDownInCell(e, dgvHTI.RowIndex, dgvHTI.ColumnIndex)) Then
            Return
        End If

        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Override and return True to stop the base grid from handling this mouse-down.
    ''' </summary>
    Public Overridable Function MouseDownInCell(ByVal e As MouseEventArgs, ByVal nRowIndex As Integer, ByVal nColumnIndex As Integer) As Boolean
        Return False
    End Function

    Private Sub BaseOEGrid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Me.CellPainting
        Me.OnGridCellPainting(e)
    End Sub

    Private Sub BaseViewerGrid_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles Me.CellFormatting
        ' An image not set yet (separator rows, rows not recalculated) is DBNull, which Mono's
        ' image cells can't format: it shows as no image.
        If TypeOf e.Value Is DBNull AndAlso TypeOf Columns(e.ColumnIndex) Is DataGridViewImageColumn Then
            e.Value = Nothing
            e.FormattingApplied = True
        End If
    End Sub

    Public Overridable Sub PaintRegularRowCell(ByVal e As DataGridViewCellPaintingEventArgs)
        e.Handled = False
    End Sub

    Public Overridable Sub PaintHeaderRowCell(ByVal e As DataGridViewCellPaintingEventArgs)
        e.Handled = False
    End Sub

    Public Overridable Sub PaintSeparatorRowCell(ByVal e As DataGridViewCellPaintingEventArgs)
        Const TEXT_SPACER As Integer = 6
        Const ICON_SPACER As Integer = 2
        Dim TextWidth As Integer
        Dim ScenarioName As String
        Dim EcoRegionDisplayID As Integer
        Dim IconImage As Image
        Dim IconLeftOffset As Integer
        Dim LineYAxis As Double
        Dim RowPadding2 As Integer

        ' Separator rows are always 38 pixels high, whatever the other rows use.
        Me.Rows(e.RowIndex).Height = SEPARATOR_ROW_HEIGHT
        '
        ' Row content for the separator rows includes a scenario name and an 
        ' EcoRegionDisplayID mapped to an image
        '
        ScenarioName = Me.Rows(e.RowIndex).Cells("ScenarioName").Value.ToString()
        EcoRegionDisplayID = CInt(Me.Rows(e.RowIndex).Cells("EcoRegionDisplayID").Value)
        IconImage = g_AppState.GetRunTypeImageHeightSmall_2(CType(EcoRegionDisplayID, InternalGlobals.EcoRegionType))
        TextWidth = CInt(e.Graphics.MeasureString(ScenarioName, Me.m_SeparatorFont).Width)
        '
        ' Default layout has the image left, the text right, separated by some empty space. We need
        ' to know whether or not the text is even part of the cell's visible bounds.
        '
        IconLeftOffset = ICON_SPACER
        ' This is the right edge of the icon and text, measured from the row's left side. For a
        ' 16-wide icon and 100-wide text: 2 + 16 + 6 + 100 = 124. Cells starting at or beyond that
        ' only get background.
        RowPadding2 = IconLeftOffset + IconImage.Width + TEXT_SPACER + TextWidth

        ' Each cell paints its own slice of one row-wide banner. Drawing at minus the cell's row
        ' position lines the slices up, and the bitmap clips to the cell.
        If (RowPadding2 > e.CellBounds.X) Then
            '
            ' Text is somewhat visible, paint the portion of it that is
            '
            Dim bm As New Bitmap(e.CellBounds.Width, e.CellBounds.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            Dim g As Graphics = Graphics.FromImage(bm)

            g.FillRectangle(Me.m_ColorProvider.BrushGridBackground(), 0, 0, e.CellBounds.Width, e.CellBounds.Height)
            '
            ' The icon - like the text - sometimes has its left border cut from view.
            '
            Dim sf As New StringFormat
            Dim IconX As Integer
            Dim IconYDouble As Double

            sf.LineAlignment = StringAlignment.Center
            '
            ' If the column is frozen to the user, don't adjust for horizontal scrolling drift.
            '
            If (Me.Columns(e.ColumnIndex).Frozen) Then
                IconX = e.CellBounds.X
            Else
                IconX = Me.HorizontalScrollingOffset + e.CellBounds.X
            End If

            LineYAxis = e.CellBounds.Height / 2.0
            IconYDouble = (e.CellBounds.Height / 2.0) - (IconImage.Height / 2.0)
            ' The icon is drawn at 22 by 22. Centring and the text offset use the image's own
            ' size.
            g.DrawImage(IconImage, -IconX + IconLeftOffset, CInt(IconYDouble), 22, 22)
            g.DrawString(ScenarioName, Me.m_SeparatorFont, Brushes.Black, -IconX + IconLeftOffset + IconImage.Width + TEXT_SPACER, Convert.ToSingle(LineYAxis), sf)

            e.Graphics.DrawImage(bm, e.CellBounds)
            sf.Dispose()
            g.Dispose()
            bm.Dispose()
        Else
            e.Graphics.FillRectangle(Me.m_ColorProvider.BrushGridBackground, e.CellBounds)
        End If

        ' Handled is set below, so the grid draws no borders here. The bottom line is drawn by
        ' hand.
        e.Graphics.DrawLine(System.Drawing.Pens.Black, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)

        '
        ' For some reason the entire left wall appears to 'disappear' (eventually); hence this hack
        '
        If (e.CellBounds.Left = 0) Then
            e.Graphics.DrawLine(System.Drawing.Pens.Black, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Left, e.CellBounds.Bottom - 1)
        End If
        ' 
        ' Twice now we've seen the internal initial population code NOT set the drawing for the right border on all grids.
        '
        If (e.ColumnIndex = Me.ColumnCount - 1) Then
            e.Graphics.DrawLine(System.Drawing.Pens.Black, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
        End If

        ' The grid adds nothing more to this cell, not even its selection colours.
        e.Handled = True
    End Sub


    ''' <summary>
    ''' The row must exist. A Nothing value counts as False, and DBNull throws.
    ''' </summary>
    Public Function IsSeparatorRow(ByVal row As Integer) As Boolean
        If CBool(MyBase.Rows(row).Cells("ScenarioSeparator").Value) = True Then
            Return (True)
        End If

        Return (False)
    End Function

    ''' <summary>
    ''' Only codes -2222, -9999, -1111, 1, 2 and 3 are mapped. Any other value breaks into an
    ''' attached debugger and returns White.
    ''' </summary>
    Public Function GetBrushByThresholdValue(ByVal nValue As Integer) As Brush
        Dim b As Brush = Nothing

        Select Case nValue 'CellValue  
            Case -2222
                '
                ' 'n/a' no data
                b = Me.m_ColorProvider.BrushNoDataAvailable()
            Case -9999
                '
                ' 'p/f' prediction failure
                b = Me.m_ColorProvider.BrushPredictionNotPossible
            Case -1111
                '
                ' 'n/a' Indicator does not apply
                b = Me.m_ColorProvider.BrushIndicatorDoesNotApply
            Case 1
                ' good
                b = Me.m_ColorProvider.BrushThresholdGood
            Case 2
                ' worrisome
                b = Me.m_ColorProvider.BrushThresholdWorrisome
            Case 3
                ' bad
                b = Me.m_ColorProvider.BrushThresholdBad
            Case Else
                If Debugger.IsAttached Then Debugger.Break()
                b = Brushes.White
        End Select

        Return (b)

    End Function

    Public Function GetBrushByThresholdValue(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) As Brush
        ' An empty cell converts to 0 and falls to Case Else. DBNull or a non-numeric value
        ' throws.
        Return (Me.GetBrushByThresholdValue(CType(e.Value, Integer)))
    End Function

    ''' <summary>
    ''' Unmapped values call Debugger.Break and return White.
    ''' </summary>
    Public Function GetColorByThresholdValue(ByVal nValue As Integer) As Color
        Dim c As Color = Color.White

        Select Case nValue
            Case -2222
                '
                ' 'n/a' no data
                c = Me.m_ColorProvider.ColorNoDataAvailable()
            Case -9999
                '
                ' 'p/f' prediction failure
                c = Me.m_ColorProvider.ColorPredictionNotPossible
            Case -1111
                '
                ' 'n/a' Indicator does not apply
                c = Me.m_ColorProvider.ColorIndicatorDoesNotApply
            Case 1
                ' good
                c = Me.m_ColorProvider.ColorThresholdGood
            Case 2
                ' worrisome
                c = Me.m_ColorProvider.ColorThresholdWorrisome
            Case 3
                ' bad
                c = Me.m_ColorProvider.ColorThresholdBad
            Case Else
                If Debugger.IsAttached Then Debugger.Break()
        End Select

        Return (c)
    End Function

    Public Function GetColorByThresholdValue(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) As Color
        Return (Me.GetColorByThresholdValue(CType(e.Value, Integer)))
    End Function

#Region "Cell Selection"

    Public Function IsValidSelectionRow(ByVal nRow As Integer) As Boolean

        ' The header row and hits outside any row both give -1.
        If (nRow < 0) Then
            Return (False)
        End If

        If (Me.IsSeparatorRow(nRow)) Then
            Return (False)
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Makes the cell current and leaves the grid scrolled where it was, as .NET does for a cell
    ''' that is displayed.
    ''' </summary>
    Public Sub SetCurrentCellInPlace(ByVal cell As DataGridViewCell)
        ' Mono's grid scrolls a new current cell into view by column index and counts the widths of
        ' hidden columns, so after a reload it scrolled to a first year or roll-up column that was
        ' displayed, and once scrolled it draws no frozen columns. A resize makes it read its scroll
        ' bar again.
        Dim nHorizontalScroll As Integer = Me.HorizontalScrollBar.Value

        Me.CurrentCell = cell
        If Me.HorizontalScrollBar.Value <> nHorizontalScroll Then
            Me.HorizontalScrollBar.Value = nHorizontalScroll
            Me.OnResize(EventArgs.Empty)
        End If
    End Sub

    Public Function IsValidSelectionCol(ByVal nCol As Integer) As Boolean
        ' nCol must be a valid column index. A value of -1 throws.
        If (Me.Columns(nCol).Visible = False) Then
            Return (False)
        End If

        Return (True)
    End Function

    Public Function IsValidSelectionCell(ByVal nRow As Integer, ByVal nCol As Integer) As Boolean
        If (Me.IsValidSelectionRow(nRow) = False) Then
            Return False
        End If

        If (Me.IsValidSelectionCol(nCol) = False) Then
            Return False
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Must run after the columns exist. The stored value is a collection index, not a display
    ''' position, so it holds when visibility changes but must be computed again after columns are
    ''' rebuilt.
    ''' </summary>
    Public Sub ComputeLastNonAnnualDataCol()
        '
        ' Used to relieve pain associated with having a revealing year column then needing to stuff
        ' everything to the left of that column with the individual run data. Now, as soon as we
        ' initially populate the grid, mark the column index such that in the event the column visibility
        ' is toggled - this way we always know what the final non-annual data column index is. We can then
        ' easily test for it in CellPainting and group our cells as needed during that event.
        '
        Me.m_nLastNonAnnualDataColumnIndex = MyBase.Columns("WaterYearEnd").Index
    End Sub

#End Region

End Class
