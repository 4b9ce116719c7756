' Backs a preferences dialog that edits application settings held in g_AppState and database
' connection settings held in My.Settings. Initialize fills every tab from those stores. Viewer
' colors are edited in a separate provider object, m_ColorProvider, and two preview grids repaint
' from it as the color combos change. Nothing is written back until OK, when the four Save methods
' run in turn; Cancel closes without calling any of them. The database values captured at load are
' compared with the controls, both to decide whether to warn about a restart and to set the
' DBChanged flag the caller reads after the dialog closes.
Imports System.Data.SqlClient

Public Class Preferences

    ''' <summary>
    ''' Working set of viewer colors. The combo handlers and ResetViewerTabValues change only this
    ''' object, and SaveViewerSettings copies its colors into g_AppState.Colors on OK.
    ''' </summary>
    Private m_ColorProvider As ColorProvider

    ''' <summary>
    ''' Database settings as read from My.Settings in LoadDatabaseSettings. IsDBModified and
    ''' SaveDatabaseSettings compare the trimmed control values against these to detect a change.
    ''' </summary>
    Private m_bOrgUseHosted As Boolean
    Private m_sOrgServer As String
    Private m_sOrgDatabase As String
    Private m_sOrgUserName As String
    Private m_sOrgPassword As String
    Private m_bOrgMakeReadOnly As Boolean
    ''' <summary>
    ''' Set only by SaveDatabaseSettings, when a connection field or the read-only option changed,
    ''' and exposed through DBChanged.
    ''' </summary>
    Private m_bRestartRequired As Boolean = False

#Region " Public Methods "

    ''' <summary>
    ''' The designer builds the controls here, but no values are loaded until the caller invokes
    ''' Initialize.
    ''' </summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    ''' <summary>
    ''' Must run before the dialog is used: it fills every tab from g_AppState and My.Settings, and
    ''' the Save methods and IsDBModified rely on the fields it sets.
    ''' </summary>
    Public Sub Initialize()

        'let user know system is working
        g_AppState.SetWaitState(True)

        ' Viewer settings load first because they create m_ColorProvider, which the combo handlers
        ' and both preview grids use.
        LoadViewerSettings()
        LoadReportsSettings()
        LoadSpatialReportsSettings()
        LoadDatabaseSettings()

        g_AppState.SetWaitState(False)

    End Sub

    ''' <summary>
    ''' True once OK has saved database settings that differ from the originals. It stays False
    ''' after Cancel or when nothing changed, so the caller can read it after closing to decide on a
    ''' restart.
    ''' </summary>
    Public ReadOnly Property DBChanged() As Boolean
        Get
            Return m_bRestartRequired
        End Get

    End Property

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' The restart prompt comes before any Save call, so answering No leaves every setting
    ''' untouched and the dialog open.
    ''' </summary>
    Private Sub OnOKButtonPressed()

        ' If DB has been modified then ask user if they want to proceed as they could lose their current data.
        ' They must restart the application for the new system to load.
        If (IsDBModified() AndAlso UIUtils.ShowMessageBox(My.Resources.S_CHANGES_REQUIRE_RESTART, MsgBoxStyle.YesNo Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.No) Then
            ' Returning without closing keeps the user's edits in the controls, so they can revise
            ' them or cancel.
            Return
        End If

        'save all settings
        SaveViewerSettings()
        SaveReportsSettings()
        SaveSpatialReportsSettings()
        ' Runs after the prompt. It compares the controls with the originals again and sets
        ' m_bRestartRequired, which DBChanged reports.
        SaveDatabaseSettings()

        ' Close is reached only on the path where all four Save methods have run.
        MyBase.Close()

    End Sub

    Private Sub OnCancelButtonPressed()

        ' Cancel discards all edits: no Save method runs, and colors changed in m_ColorProvider
        ' are never copied into g_AppState.Colors.
        MyBase.Close()

    End Sub

    ''' <summary>
    ''' Copies the report options from g_AppState into the controls. The two radio buttons are set
    ''' as complements, so exactly one of them reflects AutoDeleteReps.
    ''' </summary>
    Private Sub LoadReportsSettings()

        ReportsDirTextBox.Text = g_AppState.ReportsOutputFolder
        AutoDelBtn.Checked = g_AppState.AutoDeleteReps
        DoNotDelBtn.Checked = Not g_AppState.AutoDeleteReps
        DayCounter.Value = g_AppState.AutoDeleteDays
        ShowInExcelChkBox.Checked = g_AppState.ShowRepsInXL
        ' DayCounter starts enabled only when auto-delete is on; AutoDelBtn_CheckedChanged keeps
        ' it in step afterwards.
        DayCounter.Enabled = AutoDelBtn.Checked
        MaxReportsBox.Value = g_AppState.MaxAllowedReports
        MaxReportsBox.Maximum = MAX_POSSIBLE_REPORTS ' ensures that MaxReportsBox.Max >= MaxReportsBox.Min

    End Sub

    ''' <summary>
    ''' Pushes the map and chart display values from g_AppState into their controls.
    ''' SaveSpatialReportsSettings reads the same controls back one to one.
    ''' </summary>
    Private Sub LoadSpatialReportsSettings()
        cboBasemap.Text = g_AppState.Basemap
        numBasemapCacheSize.Value = g_AppState.BasemapCacheSize
        numBasemapTransparency.Value = g_AppState.BasemapTransparency
        numCleanCacheInterval.Value = g_AppState.CleanCacheInterval
        sliderAnimationSpeed.Value = g_AppState.AnimationSpeedLevel

        numPopupWidth.Value = g_AppState.PopupWidth
        numPopupHeight.Value = g_AppState.PopupHeight
        numChartTitleFontSize.Value = g_AppState.ChartTitleFontSize
        numChartAxisFontSize.Value = g_AppState.ChartAxisFontSize

    End Sub
    Private Sub SaveReportsSettings()

        g_AppState.ReportsOutputFolder = ReportsDirTextBox.Text
        g_AppState.AutoDeleteReps = AutoDelBtn.Checked
        ' With auto-delete off, AutoDeleteDays keeps its stored value, so turning the option back
        ' on later shows the previous day count again.
        If AutoDelBtn.Checked Then
            g_AppState.AutoDeleteDays = DayCounter.Value
        End If
        g_AppState.ShowRepsInXL = ShowInExcelChkBox.Checked
        g_AppState.MaxAllowedReports = MaxReportsBox.Value


    End Sub
    ''' <summary>
    ''' Mirror of LoadSpatialReportsSettings: each control value is assigned straight back to the
    ''' matching g_AppState property.
    ''' </summary>
    Private Sub SaveSpatialReportsSettings()

        g_AppState.Basemap = cboBasemap.Text
        g_AppState.BasemapCacheSize = numBasemapCacheSize.Value
        g_AppState.BasemapTransparency = numBasemapTransparency.Value
        g_AppState.CleanCacheInterval = numCleanCacheInterval.Value
        g_AppState.AnimationSpeedLevel = sliderAnimationSpeed.Value

        g_AppState.PopupWidth = numPopupWidth.Value
        g_AppState.PopupHeight = numPopupHeight.Value
        g_AppState.ChartTitleFontSize = numChartTitleFontSize.Value
        g_AppState.ChartAxisFontSize = numChartAxisFontSize.Value


    End Sub
    ''' <summary>
    ''' Prepares the viewer tab. It fills the nine color combos with KnownColor names, selects the
    ''' current colors, binds the two preview grids and loads the viewer limit.
    ''' </summary>
    Private Sub LoadViewerSettings()

        'Copy all colors to our member variable
        m_ColorProvider = g_AppState.Colors.Copy

        'Set Combo Box color dropdown items
        ThreshBadCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))
        ThreshGoodCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))
        ThreshWorCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))
        WorkspaceCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))
        CellBkCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))
        PredNotPossCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))
        PMNotApplyCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))
        NoDataCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))
        HeadersCmb.Items.AddRange(System.Enum.GetNames(GetType(KnownColor)))

        ' remove Transparent since it is invalid
        ThreshBadCmb.Items.RemoveAt(ThreshBadCmb.FindStringExact("Transparent"))
        ThreshGoodCmb.Items.RemoveAt(ThreshGoodCmb.FindStringExact("Transparent"))
        ThreshWorCmb.Items.RemoveAt(ThreshWorCmb.FindStringExact("Transparent"))
        WorkspaceCmb.Items.RemoveAt(WorkspaceCmb.FindStringExact("Transparent"))
        CellBkCmb.Items.RemoveAt(CellBkCmb.FindStringExact("Transparent"))
        PredNotPossCmb.Items.RemoveAt(PredNotPossCmb.FindStringExact("Transparent"))
        PMNotApplyCmb.Items.RemoveAt(PMNotApplyCmb.FindStringExact("Transparent"))
        NoDataCmb.Items.RemoveAt(NoDataCmb.FindStringExact("Transparent"))
        HeadersCmb.Items.RemoveAt(HeadersCmb.FindStringExact("Transparent"))


        'Initialize Color Combos
        InitializeColorCombos()

        ' The grids are set up after the combos have been filled and selected. Both receive
        ' m_ColorProvider, the same object the combo handlers edit.
        InitAnnualGrid()
        InitRollupGrid()

        'Initialize Max Num Viewers Up/Down
        udMaxNumViewers.Value = g_AppState.MaxNumViewers


    End Sub
    ''' <summary>
    ''' Selects each combo's item by the name of the matching working color; for example Color.Red
    ''' gives GetClrStr "Red", which FindStringExact locates. Setting SelectedIndex raises
    ''' SelectedIndexChanged, so each handler parses the name again, writes it into m_ColorProvider
    ''' and invalidates the grids. This is also how a reset reaches the preview.
    ''' </summary>
    Private Sub InitializeColorCombos()

        'Initialize all the combobox boxes
        ThreshBadCmb.SelectedIndex = ThreshBadCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorThresholdBad))
        ThreshGoodCmb.SelectedIndex = ThreshGoodCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorThresholdGood))
        ThreshWorCmb.SelectedIndex = ThreshWorCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorThresholdWorrisome))
        WorkspaceCmb.SelectedIndex = WorkspaceCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorGridBackground))
        CellBkCmb.SelectedIndex = CellBkCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorCellBackground))
        PredNotPossCmb.SelectedIndex = PredNotPossCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorPredictionNotPossible))
        PMNotApplyCmb.SelectedIndex = PMNotApplyCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorIndicatorDoesNotApply))
        NoDataCmb.SelectedIndex = NoDataCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorNoDataAvailable))
        HeadersCmb.SelectedIndex = HeadersCmb.FindStringExact(GetClrStr(m_ColorProvider.ColorHeaderCellBackground))

    End Sub
    ''' <summary>
    ''' Only m_ColorProvider and the viewer count are reset here. The combos are not updated,
    ''' so OnViewerTabReset must call InitializeColorCombos after this.
    ''' </summary>
    Private Sub ResetViewerTabValues()

        'Reset Color Signature
        m_ColorProvider.ColorThresholdBad = Color.Red
        m_ColorProvider.ColorThresholdGood = Color.LimeGreen
        m_ColorProvider.ColorThresholdWorrisome = Color.Yellow
        m_ColorProvider.ColorGridBackground = Color.White
        m_ColorProvider.ColorCellBackground = Color.LemonChiffon
        m_ColorProvider.ColorHeaderCellBackground = Color.LightSkyBlue
        m_ColorProvider.ColorPredictionNotPossible = Color.Gray
        m_ColorProvider.ColorIndicatorDoesNotApply = Color.White
        m_ColorProvider.ColorNoDataAvailable = Color.Cyan

        'Reset numeric value for Max Num Viewers
        udMaxNumViewers.Value = 10

    End Sub
    ''' <summary>
    ''' Copies each working color into the existing g_AppState.Colors object one property at a time,
    ''' rather than replacing that object with m_ColorProvider.
    ''' </summary>
    Private Sub SaveViewerSettings()

        'Copy color signature back to g_Appstate
        g_AppState.Colors.ColorThresholdBad = m_ColorProvider.ColorThresholdBad
        g_AppState.Colors.ColorThresholdGood = m_ColorProvider.ColorThresholdGood
        g_AppState.Colors.ColorThresholdWorrisome = m_ColorProvider.ColorThresholdWorrisome
        g_AppState.Colors.ColorGridBackground = m_ColorProvider.ColorGridBackground
        g_AppState.Colors.ColorCellBackground = m_ColorProvider.ColorCellBackground
        g_AppState.Colors.ColorHeaderCellBackground = m_ColorProvider.ColorHeaderCellBackground
        g_AppState.Colors.ColorPredictionNotPossible = m_ColorProvider.ColorPredictionNotPossible
        g_AppState.Colors.ColorIndicatorDoesNotApply = m_ColorProvider.ColorIndicatorDoesNotApply
        g_AppState.Colors.ColorNoDataAvailable = m_ColorProvider.ColorNoDataAvailable

        'Copy numeric value back to g_Appstate
        g_AppState.MaxNumViewers = CInt(udMaxNumViewers.Value)

    End Sub
    ''' <summary>
    ''' Builds a three-row sample table for the annual preview grid. It spans the nine years 1997 to
    ''' 2005, so nine value cells follow the WaterYearEnd column.
    ''' </summary>
    Private Function CreateAnnualDataTable() As DataTable

        'Create Datatable Schema
        Dim dt As DataTable = g_AppState.CreateARollColorTableSchema(1997, 2005)
        Dim iWIndex As Integer
        Dim irow As Integer
        Dim dr As DataRow
        Dim dc As DataColumn

        'Create Rows
        For irow = 1 To 3
            ' Every column except the two image columns is set to 0 first, so each of those cells
            ' has a value before the specific ones below are filled in.
            dr = dt.NewRow()
            For Each dc In dt.Columns
                If dc.ColumnName <> "AllDataShownImage" And dc.ColumnName <> "EcoRegionDisplayImage" Then
                    dr(dc.ColumnName) = 0
                End If

            Next
            dt.Rows.Add(dr)
        Next

        ' Year cells are addressed by position relative to WaterYearEnd: iWIndex + 1 through
        ' iWIndex + 9 are the nine cells after it. If WaterYearEnd were at ordinal 4, they would
        ' be ordinals 5 to 13.
        iWIndex = dt.Columns("WaterYearEnd").Ordinal

        'Build Annual DataTable

        'Set first row (pattern, variant1, variant2, variant3
        dt.Rows(0).Item("IndicatorName") = "Text"
        ' The first row cycles 1, 2, 3 across the nine cells, so neighbouring cells always differ.
        dt.Rows(0).Item(iWIndex + 1) = 1
        dt.Rows(0).Item(iWIndex + 2) = 2
        dt.Rows(0).Item(iWIndex + 3) = 3
        dt.Rows(0).Item(iWIndex + 4) = 1
        dt.Rows(0).Item(iWIndex + 5) = 2
        dt.Rows(0).Item(iWIndex + 6) = 3
        dt.Rows(0).Item(iWIndex + 7) = 1
        dt.Rows(0).Item(iWIndex + 8) = 2
        dt.Rows(0).Item(iWIndex + 9) = 3
        dt.Rows(0).Item("ScenarioSeparator") = False
        dt.Rows(0).Item("RollupReportSelected") = False

        'Set second row (pattern, variant1, variant2, variant3
        dt.Rows(1).Item("IndicatorName") = "Text"
        ' The second row groups the same three values in runs of three: 1,1,1 then 2,2,2 then
        ' 3,3,3.
        dt.Rows(1).Item(iWIndex + 1) = 1
        dt.Rows(1).Item(iWIndex + 2) = 1
        dt.Rows(1).Item(iWIndex + 3) = 1
        dt.Rows(1).Item(iWIndex + 4) = 2
        dt.Rows(1).Item(iWIndex + 5) = 2
        dt.Rows(1).Item(iWIndex + 6) = 2
        dt.Rows(1).Item(iWIndex + 7) = 3
        dt.Rows(1).Item(iWIndex + 8) = 3
        dt.Rows(1).Item(iWIndex + 9) = 3
        dt.Rows(1).Item("ScenarioSeparator") = False
        dt.Rows(1).Item("RollupReportSelected") = False

        'Set third row (pattern, variant1, variant2, variant3
        dt.Rows(2).Item("IndicatorName") = "Text"
        ' The third row uses three negative values in runs of three, so each value fills three
        ' adjacent cells.
        dt.Rows(2).Item(iWIndex + 1) = -9999
        dt.Rows(2).Item(iWIndex + 2) = -9999
        dt.Rows(2).Item(iWIndex + 3) = -9999
        dt.Rows(2).Item(iWIndex + 4) = -1111
        dt.Rows(2).Item(iWIndex + 5) = -1111
        dt.Rows(2).Item(iWIndex + 6) = -1111
        dt.Rows(2).Item(iWIndex + 7) = -2222
        dt.Rows(2).Item(iWIndex + 8) = -2222
        dt.Rows(2).Item(iWIndex + 9) = -2222
        dt.Rows(2).Item("ScenarioSeparator") = False
        dt.Rows(2).Item("RollupReportSelected") = False

        Return dt

    End Function
    ''' <summary>
    ''' Builds a one-row table for the rollup preview. Passing 1997 as both years gives a
    ''' single-year schema, and every non-image column is zeroed as in CreateAnnualDataTable.
    ''' </summary>
    Private Function CreateRollupDataTable() As DataTable

        'Create Datatable Schema
        Dim dt As DataTable = g_AppState.CreateARollColorTableSchema(1997, 1997)
        Dim dr As DataRow
        Dim dc As DataColumn

        'Create Row
        dr = dt.NewRow()
        For Each dc In dt.Columns
            If dc.ColumnName <> "AllDataShownImage" And dc.ColumnName <> "EcoRegionDisplayImage" Then
                dr(dc.ColumnName) = 0
            End If

        Next
        dt.Rows.Add(dr)

        Return dt

    End Function
    ''' <summary>
    ''' Binds the annual preview grid. PreferencesMode and Initialize are applied before DataSource
    ''' is set. The column loop runs only after ComputeLastNonAnnualDataCol because it depends on
    ''' the LastNonAnnualDataColumnIndex that method sets.
    ''' </summary>
    Private Sub InitAnnualGrid()

        'Set Column Header Height for proper resizing
        PrefsAnnualGrid.ColumnHeadersHeight = HEADER_ROW_HEIGHT

        'Set Preference Mode to hide some signature colors
        PrefsAnnualGrid.PreferencesMode = True

        'Create DataTable
        Dim dt As DataTable = CreateAnnualDataTable()

        'Initialize Grid
        PrefsAnnualGrid.Initialize(m_ColorProvider, Nothing)
        PrefsAnnualGrid.DataSource = dt.DefaultView

        'Calculate index of the last non-annual data column
        PrefsAnnualGrid.ComputeLastNonAnnualDataCol()

        'Set the left most (non-annual data) Columns to be invisible since
        'they only contain index values and other internal data
        For Each dc As DataGridViewColumn In PrefsAnnualGrid.Columns
            dc.SortMode = DataGridViewColumnSortMode.NotSortable
            dc.ReadOnly = True
            ' Only columns to the right of the last non-annual column stay visible: with
            ' LastNonAnnualDataColumnIndex = 5, columns 0 to 5 are hidden and column 6 onward is
            ' shown. Every column is made read-only and unsortable, so the sample layout cannot be
            ' edited or reordered.
            dc.Visible = dc.Index > Me.PrefsAnnualGrid.LastNonAnnualDataColumnIndex
        Next

        'Set Column properties
        PrefsAnnualGrid.Columns("EcoRegionDisplayImage").Visible = False
        PrefsAnnualGrid.Columns("IndicatorName").Width = 50
        PrefsAnnualGrid.Columns("IndicatorName").Visible = True
        PrefsAnnualGrid.Columns("IndicatorName").HeaderText = Nothing

    End Sub
    ''' <summary>
    ''' Binds the rollup preview grid with every column hidden except RollupColorBar, which is
    ''' stretched to the grid's width less 3 pixels.
    ''' </summary>
    Private Sub InitRollupGrid()

        'Set Column Header Height for proper resizing
        PrefsRollupGrid.ColumnHeadersHeight = HEADER_ROW_HEIGHT

        'Set Preference Mode to hide some signature colors
        PrefsRollupGrid.PreferencesMode = True

        'Create DataTable 
        Dim dt As DataTable = CreateRollupDataTable()

        'Initialize Grid
        PrefsRollupGrid.Initialize(m_ColorProvider, Nothing)
        PrefsRollupGrid.DataSource = dt.DefaultView

        'Set the left most Columns to be invisible
        For Each dc As DataGridViewColumn In PrefsRollupGrid.Columns
            dc.SortMode = DataGridViewColumnSortMode.NotSortable
            dc.ReadOnly = True
            dc.Visible = False
        Next

        'Set Column properties
        PrefsRollupGrid.Columns("RollupColorBar").Width = PrefsRollupGrid.Width - 3
        PrefsRollupGrid.Columns("RollupColorBar").Visible = True
        PrefsRollupGrid.Columns("RollupColorBar").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        'Set static Cell values
        PrefsRollupGrid.Rows(0).Cells("ThresholdBad").Value = "33"
        PrefsRollupGrid.Rows(0).Cells("ThresholdGood").Value = "33"
        PrefsRollupGrid.Rows(0).Cells("ThresholdWorrisome").Value = "34"

        'I don't want to see the scenario separator column
        PrefsRollupGrid.Rows(0).Cells("ScenarioSeparator").Value = False

        'I don't want to see the Rollup Selected column
        PrefsRollupGrid.Rows(0).Cells("RollupReportSelected").Value = False


    End Sub
   
    ''' <summary>
    ''' Converts a combo item back to a Color. Enum.Parse is case-sensitive here and throws
    ''' ArgumentException for a name not in KnownColor. The items come from Enum.GetNames, so any
    ''' name picked from a combo parses.
    ''' </summary>
    Private Function ColorFromString(ByVal sColor As String) As Color

        Return Color.FromKnownColor(CType(System.Enum.Parse(GetType(KnownColor), sColor), KnownColor))

    End Function
    ''' <summary>
    ''' Extracts the text between the brackets of Color.ToString, which is the KnownColor name for a
    ''' named color. For "Color [Red]", i = 6 and j = 10, so Substring(7, 3) returns "Red". For an
    ''' unnamed color the result is the A, R, G, B list, which matches no combo item.
    ''' </summary>
    Private Function GetClrStr(ByVal clr As Color) As String

        Dim sClrName As String
        Dim sTemp As String
        Dim i, j As Integer

        'ex of the format that is used for toString -  "Color [XXX]"  or "Color [A=0, R=255, G=255, B=255]"
        sClrName = clr.ToString()
        i = sClrName.IndexOf("[")
        j = sClrName.IndexOf("]")
        sTemp = sClrName.Substring(i + 1, j - i - 1)

        Return sTemp

    End Function

    ''' <summary>
    ''' Each color handler follows the same pattern: parse the selected name, store it in the
    ''' matching m_ColorProvider property, then invalidate both grids so they repaint. No grid
    ''' property is changed here, so the preview can only show the new color through
    ''' m_ColorProvider, the object passed to both grids' Initialize.
    ''' </summary>
    Private Sub ThreshBadCmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThreshBadCmb.SelectedIndexChanged

        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(ThreshBadCmb.SelectedItem, String))
        m_ColorProvider.ColorThresholdBad = clr

        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.Invalidate()
    End Sub
    Private Sub ThreshGoodCmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThreshGoodCmb.SelectedIndexChanged

        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(ThreshGoodCmb.SelectedItem, String))
        m_ColorProvider.ColorThresholdGood = clr
        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.Invalidate()
    End Sub
    Private Sub ThreshWorCmb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThreshWorCmb.SelectedIndexChanged

        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(ThreshWorCmb.SelectedItem, String))
        m_ColorProvider.ColorThresholdWorrisome = clr
        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.Invalidate()
    End Sub
    ''' <summary>
    ''' Besides going into the provider, this color is set directly as BackgroundColor on both
    ''' grids, the area outside the cells.
    ''' </summary>
    Private Sub BkColorComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkspaceCmb.SelectedIndexChanged

        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(WorkspaceCmb.SelectedItem, String))
        m_ColorProvider.ColorGridBackground = clr
        PrefsAnnualGrid.BackgroundColor = clr
        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.BackgroundColor = clr
        PrefsRollupGrid.Invalidate()


    End Sub
    ''' <summary>
    ''' Also set as DefaultCellStyle.BackColor on both grids, so cells without a style of their own
    ''' pick it up.
    ''' </summary>
    Private Sub CellColorComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CellBkCmb.SelectedIndexChanged

        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(CellBkCmb.SelectedItem, String))
        m_ColorProvider.ColorCellBackground = clr

        'Sets CellStyle BackColor to new value
        PrefsAnnualGrid.DefaultCellStyle.BackColor = clr
        PrefsRollupGrid.DefaultCellStyle.BackColor = clr

        'The 2 lines below force changes since the entire grid may not be in focus
        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.Invalidate()

    End Sub
    Private Sub PredictionComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PredNotPossCmb.SelectedIndexChanged

        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(PredNotPossCmb.SelectedItem, String))
        m_ColorProvider.ColorPredictionNotPossible = clr

        'invalidate the grid to force the paint 
        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.Invalidate()
    End Sub

    Private Sub PMNotExistComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PMNotApplyCmb.SelectedIndexChanged

        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(PMNotApplyCmb.SelectedItem, String))
        m_ColorProvider.ColorIndicatorDoesNotApply = clr

        'invalidate the grid to force the paint 
        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.Invalidate()
    End Sub
    Private Sub NoDataComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoDataCmb.SelectedIndexChanged

        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(NoDataCmb.SelectedItem, String))
        m_ColorProvider.ColorNoDataAvailable = clr

        'invalidate the grid to force the paint 
        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.Invalidate()
    End Sub
    ''' <summary>
    ''' The header color is also copied to ColumnHeadersDefaultCellStyle on both grids, since header
    ''' cells draw from that style.
    ''' </summary>
    Private Sub HeaderCellColorComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HeadersCmb.SelectedIndexChanged


        Dim clr As Color

        'get user selected color and apply changed it
        clr = ColorFromString(CType(HeadersCmb.SelectedItem, String))
        m_ColorProvider.ColorHeaderCellBackground = clr

        PrefsAnnualGrid.ColumnHeadersDefaultCellStyle.BackColor = clr
        PrefsAnnualGrid.Invalidate()
        PrefsRollupGrid.ColumnHeadersDefaultCellStyle.BackColor = clr
        PrefsRollupGrid.Invalidate()

    End Sub

    ''' <summary>
    ''' The dialog opens at the saved g_AppState folder, not at the text box value, so a folder
    ''' picked earlier in this session but not yet saved is not the starting point.
    ''' </summary>
    Private Sub ChooseFolderBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChooseFolderBtn.Click

        'have the dialog box point to the current selected folder
        ChooseFolderDlg.SelectedPath = g_AppState.ReportsOutputFolder

        'Show the dialog box
        Dim chosenDirectory As DialogResult = ChooseFolderDlg.ShowDialog()

        'if user clicks the cancel button don't change anything
        If chosenDirectory = DialogResult.OK Then
            ' Only the text box changes here; g_AppState.ReportsOutputFolder is updated in
            ' SaveReportsSettings on OK.
            ReportsDirTextBox.Text = ChooseFolderDlg.SelectedPath
        End If

    End Sub

    Private Sub AutoDelBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoDelBtn.CheckedChanged

        DayCounter.Enabled = AutoDelBtn.Checked

    End Sub

    ''' <summary>
    ''' Returns True when any connection field or the read-only option differs from the values
    ''' captured at load. Text fields are trimmed before comparing, so " srv " against a stored
    ''' "srv" counts as unchanged. The nested Ifs reach AllCheck only when all five match; any
    ''' mismatch falls through to Return True.
    ''' </summary>
    Private Function IsDBModified() As Boolean

        Dim bUseHosted As Boolean = optDBUseHosted.Checked
        Dim sServer As String = txtDBServer.Text.Trim
        Dim sDatabase As String = txtDBName.Text.Trim
        Dim sUserName As String = txtDBUserName.Text.Trim
        Dim sPassword As String = txtDBPassword.Text.Trim

        If (bUseHosted = m_bOrgUseHosted) Then
            If (sServer = m_sOrgServer) Then
                If (sDatabase = m_sOrgDatabase) Then
                    If (sUserName = m_sOrgUserName) Then
                        If (sPassword = m_sOrgPassword) Then
                            GoTo AllCheck
                        End If
                    End If
                End If
            End If
        End If

        Return True

AllCheck:

        ' With the connection fields unchanged, the read-only option alone decides, so toggling it
        ' still needs a restart.
        If (chkDBMakeReadOnly.Checked <> m_bOrgMakeReadOnly) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Records the stored database settings as the originals and shows them. Assigning
    ''' optDBUseHosted.Checked and optDBConfigure.Checked raises their CheckedChanged handlers when
    ''' the value changes. Those handlers call DBEnableControls, so the enabled state follows the
    ''' loaded mode.
    ''' </summary>
    Private Sub LoadDatabaseSettings()

        ' The mask state comes from the checkbox's initial value; chkPswdMask_CheckedChanged keeps
        ' it in sync afterwards.
        txtDBPassword.UseSystemPasswordChar = chkPswdMask.Checked

        'keep track of original settings
        Dim bUseHosted As Boolean = My.Settings.DB_UseHosted
        m_bOrgUseHosted = My.Settings.DB_UseHosted
        m_sOrgServer = My.Settings.DB_FullMode_Server
        m_sOrgDatabase = My.Settings.DB_FullMode_Database
        m_sOrgUserName = My.Settings.DB_FullMode_UserName
        m_sOrgPassword = My.Settings.DB_FullMode_Password
        m_bOrgMakeReadOnly = My.Settings.DB_MakeReadOnly

        optDBUseHosted.Checked = m_bOrgUseHosted
        optDBConfigure.Checked = Not m_bOrgUseHosted
        txtDBServer.Text = m_sOrgServer
        txtDBName.Text = m_sOrgDatabase
        txtDBUserName.Text = m_sOrgUserName
        txtDBPassword.Text = m_sOrgPassword
        chkDBMakeReadOnly.Checked = My.Settings.DB_MakeReadOnly

    End Sub

    ''' <summary>
    ''' Writes all five connection values together, and only when at least one differs from its
    ''' original, so an untouched dialog leaves them as stored. Values are saved trimmed, matching
    ''' how IsDBModified compares them.
    ''' </summary>
    Private Sub SaveDatabaseSettings()

        Dim bUseHosted As Boolean = optDBUseHosted.Checked
        Dim sServer As String = txtDBServer.Text.Trim
        Dim sDatabase As String = txtDBName.Text.Trim
        Dim sUserName As String = txtDBUserName.Text.Trim
        Dim sPassword As String = txtDBPassword.Text.Trim

        If (bUseHosted <> m_bOrgUseHosted) _
            Or (sServer <> m_sOrgServer) _
            Or (sDatabase <> m_sOrgDatabase) _
            Or (sUserName <> m_sOrgUserName) _
            Or (sPassword <> m_sOrgPassword) Then

            My.Settings.DB_UseHosted = bUseHosted
            My.Settings.DB_FullMode_Server = sServer
            My.Settings.DB_FullMode_Database = sDatabase
            My.Settings.DB_FullMode_UserName = sUserName
            My.Settings.DB_FullMode_Password = sPassword
            m_bRestartRequired = True

        End If

        If (m_bOrgMakeReadOnly <> chkDBMakeReadOnly.Checked) Then
            m_bRestartRequired = True
        End If

        ' The read-only option is written every time, but it flags a restart only when it differs
        ' from the original.
        My.Settings.DB_MakeReadOnly = chkDBMakeReadOnly.Checked

    End Sub

    ''' <summary>
    ''' Hosted mode disables every control that configures a custom server, including the read-only
    ''' option and the test button; choosing Configure enables them all.
    ''' </summary>
    Private Sub DBEnableControls()

        Dim bUseHosted As Boolean = optDBUseHosted.Checked

        chkDBMakeReadOnly.Enabled = Not bUseHosted
        txtDBServer.Enabled = Not bUseHosted
        txtDBName.Enabled = Not bUseHosted
        txtDBUserName.Enabled = Not bUseHosted
        txtDBPassword.Enabled = Not bUseHosted
        chkPswdMask.Enabled = Not bUseHosted
        btnTestDB.Enabled = Not bUseHosted

    End Sub

    ''' <summary>
    ''' Opens a SQL Server connection built from the trimmed text fields to check them, then reports
    ''' the result. Testing does not save the fields.
    ''' </summary>
    Private Sub OnTestDatabaseConnection()

        If optDBUseHosted.Checked Then
            Return
        End If

        Dim bSucceeded As Boolean = True
        Dim sErr As String = Nothing

        Dim oBuilder As New SqlConnectionStringBuilder()
        ' SqlConnectionStringBuilder escapes each value, so characters such as a semicolon in a
        ' password do not break the connection string.
        oBuilder.DataSource = txtDBServer.Text.Trim
        oBuilder.InitialCatalog = txtDBName.Text.Trim
        oBuilder.UserID = txtDBUserName.Text.Trim
        oBuilder.Password = txtDBPassword.Text.Trim
        Dim cn As New SqlConnection(oBuilder.ConnectionString)

        Try

            g_AppState.SetWaitState(True)
            cn.Open()

        Catch ex As SqlException

            ' Both catch blocks keep only the message, which is shown below.
            bSucceeded = False
            sErr = ex.Message

        Catch ex As Exception

            bSucceeded = False
            sErr = ex.Message

        Finally

            ' Finally closes the connection and clears the wait state on success or failure alike;
            ' Close on a connection that never opened does nothing.
            cn.Close()
            g_AppState.SetWaitState(False)

        End Try

        ' On failure the message is the resource text, a blank line, a label, then the exception
        ' message, shown under a fixed caption.
        If (Not bSucceeded) Then
            Dim sMsg As String = My.Resources.S_DBTEST_FAILED
            sMsg &= vbCrLf & vbCrLf
            sMsg &= "The error was:" & vbCrLf & vbCrLf
            sMsg &= sErr
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Test Database Connection")
        Else
            UIUtils.ShowMessageBox(My.Resources.S_DBTEST_SUCCEEDED, MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
        End If

    End Sub

    ''' <summary>
    ''' Restores the viewer defaults, then selects the combos again. Selecting them raises the color
    ''' handlers, and that is what repaints the grids with the defaults.
    ''' </summary>
    Private Sub OnViewerTabReset()
        ResetViewerTabValues()
        InitializeColorCombos()
    End Sub

    ''' <summary>
    ''' Runs on Shown, after the form is displayed, so any cell the grids selected during binding is
    ''' cleared.
    ''' </summary>
    Private Sub OnPreferencesShown()
        PrefsAnnualGrid.ClearSelection()
        PrefsRollupGrid.ClearSelection()
    End Sub

#End Region

    ''' <summary>
    ''' The remaining handlers only forward control events to the private methods above.
    ''' </summary>
    Private Sub chkPswdMask_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPswdMask.CheckedChanged
        txtDBPassword.UseSystemPasswordChar = chkPswdMask.Checked
    End Sub

    Private Sub btnTestDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestDB.Click
        OnTestDatabaseConnection()
    End Sub

    Private Sub optDBUseHosted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDBUseHosted.CheckedChanged
        DBEnableControls()
    End Sub

    Private Sub optDBConfigure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDBConfigure.CheckedChanged
        DBEnableControls()
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        OnCancelButtonPressed()
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        OnOKButtonPressed()
    End Sub

    Private Sub btnResetViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetViewer.Click
        OnViewerTabReset()
    End Sub

    Private Sub Preferences_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        OnPreferencesShown()
    End Sub

End Class
