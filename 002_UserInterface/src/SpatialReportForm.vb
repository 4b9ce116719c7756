' Shows one spatial report as a map window. On load it reads the Spatial_Report, symbology, popup
' and report-data tables from the dataset given to the constructor, builds a renderer and a
' shapefile layer from them, sets the starting extent, and adds a cached tiled basemap. When popup
' data exists it also adds a popup layer. The window keeps in step with other open reports through
' g_AppState: its own extent, date and popup changes are broadcast, and matching handlers apply
' other forms' changes here while briefly detaching the local handler so the update is not
' broadcast back. Callers construct the form and call Initialize to subscribe to the shared
' events, and FormClosing unsubscribes through RemoveEventHandlers.
Imports OBSARIA.map
Imports System.IO

Public Class SpatialReportForm
    ''' <summary>
    ''' Dataset passed to the constructor. Every setup method reads its named tables, and most
    ''' settings come from the first row of Spatial_Report.
    ''' </summary>
    Dim _SpatialReportInfo As DataSet
    Private _BasemapLayer As BasemapLayer
    Private _TiledBasemapLayer As TiledBasemapLayer
    ''' <summary>
    ''' Shared by every form instance and created by the first SetupTiledBasemap call that finds it
    ''' missing. Later forms reuse it, so its cache folder, size and cleaning interval come from the
    ''' preferences current at that first creation.
    ''' </summary>
    Private Shared _CacheManager As CacheManager = Nothing
    Dim _ReportDefinition As ReportDefinition
    ''' <summary>
    ''' Starts False in the constructor and is changed only through InvalidReport; nothing else in
    ''' the form reads it.
    ''' </summary>
    Dim _Invalid As Boolean
    ''' <summary>
    ''' Shapefile layer that draws the report values; its CurrentDate is what the time control and
    ''' date synchronization move.
    ''' </summary>
    Dim _ReportLayer As ILayer
    Dim _PopupLayer As cPopupLayer
    ''' <summary>
    ''' Full path of the .shp file, set in the Load handler before InitializePopup uses it to build
    ''' the popup layer.
    ''' </summary>
    Dim _shapefilepath As String

    'Data
    Dim _ReportData As DataTable
    ''' <summary>
    ''' Earliest and latest values of the Date column in ReportData, set only for time-series
    ''' reports with at least one row; the initial date is always the start date.
    ''' </summary>
    Dim _StartDate As DateTime
    Dim _EndDate As DateTime
    Dim _InitialDate As DateTime

    Public ReadOnly Property ReportDefinition As ReportDefinition
        Get
            Return _ReportDefinition
        End Get
    End Property

    Public Property InvalidReport() As Boolean
        Get
            Return _Invalid
        End Get
        Set(ByVal value As Boolean)
            _Invalid = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the title, definition and dataset only. Map work waits for the Load event, and
    ''' shared-event subscription waits for Initialize.
    ''' </summary>
    Public Sub New(ByVal SpatialReportName As String, _
                   ByVal oReportDefinition As ReportDefinition, _
                   ByVal SpatialReportInfo As DataSet)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = SpatialReportName
        _ReportDefinition = oReportDefinition
        _SpatialReportInfo = SpatialReportInfo
        _Invalid = False

    End Sub


    Public Sub Initialize()
        ' Each handler added here has a matching RemoveHandler in RemoveEventHandlers. Calling
        ' Initialize twice would attach every handler twice, so each broadcast would then be
        ' handled twice.
        AddHandler g_AppState.EFTEventSynchronizeSpatialReportsExtent, AddressOf OnSynchronizeSpatialReportsExtent
        AddHandler g_AppState.EFTEventSynchronizeSpatialReportsDate, AddressOf OnSynchronizeSpatialReportsDate
        AddHandler g_AppState.EFTEventPreferencesChanged, AddressOf OnPreferencesChanged
        AddHandler g_AppState.EFTEventSynchronizePopup, AddressOf OnSynchronizePopup
        Me.ColorTitle()
    End Sub

    Private Sub ColorTitle()
        ' Only annual spatial reports can show an icon; every other report type hides it.
        If Me.ReportDefinition.ReportType = XLReportType.AnnualSpatialReport Then

            'The overall annual value colored PM must be colored on the title bar
            Dim sFilter As String = _
                String.Format("RunID = {0} AND PMID = {1} AND Year = {2}", Me.ReportDefinition.RunID, Me.ReportDefinition.IndicatorID, Me.ReportDefinition.YearStart)
            ' The filter picks the row for this run, indicator and starting year from the
            ' application's annual raw data. When no row matches, the icon is left as it was.
            Dim oRows() As DataRow = g_AppState.AnnualRawData.Select(sFilter)
            If oRows.Length > 0 Then
                'There's one row
                Dim oRow As DataRow = oRows(0)
                Dim iAnnualColorID As Integer = CInt(oRow.Item("AnnualColorID"))

                ' Colour codes 1, 2 and 3 choose the green, yellow and red icons; any other code
                ' hides the icon, leaving the title bar plain.
                Select Case iAnnualColorID
                    Case 1
                        Me.Icon = My.Resources.Green_Icon
                        Me.ShowIcon = True
                    Case 2
                        Me.Icon = My.Resources.Yellow_Icon
                        Me.ShowIcon = True
                    Case 3
                        Me.Icon = My.Resources.Red_Icon
                        Me.ShowIcon = True
                    Case Else
                        Me.ShowIcon = False
                End Select
            End If
        Else
            Me.ShowIcon = False
        End If


    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' WM_NCRBUTTONDOWN is the Windows message for a right-button press outside the client
        ' area, such as on the title bar. The form is activated first so the report being acted on
        ' becomes the active window.
        If m.Msg = WM_NCRBUTTONDOWN Then
            Me.Activate()
            'The user right clicked on the spatial reports title bar
            Me.CtxMenuTitleBar.Show(Cursor.Position.X, Cursor.Position.Y) 'this shows the context menu where the cursor is
        End If
        ' The base call runs for every message, including the right click, so normal title-bar
        ' handling still happens after the menu is shown.
        MyBase.WndProc(m)
    End Sub

    Private Sub RenameReport()
        Dim oDlg As New RenameSpatialReportDialog
        Dim sOldName As String = Me.Text
        oDlg.Initialize(sOldName)

        Dim eDlgRes As DialogResult = oDlg.ShowDialog()

        ' Any result other than OK, such as cancelling, keeps the old title; the dialog is
        ' disposed in both cases.
        If eDlgRes = Windows.Forms.DialogResult.OK Then
            Me.Text = oDlg.txtReportName.Text
        End If
        oDlg.Dispose()

    End Sub

    Private Sub ShowScenarioDetails()
        Dim oScenarioDetailsAndReviewsDialog As New ScenarioDetailsForm
        Dim bInited As Boolean

        bInited = oScenarioDetailsAndReviewsDialog.Initialize(Me.ReportDefinition.RunID, Me.ReportDefinition.ScenarioID, Me.ReportDefinition.IndicatorID)
        ' The details dialog is shown only when it could initialize for this run, scenario and
        ' indicator; otherwise it is closed without being shown.
        If bInited Then
            oScenarioDetailsAndReviewsDialog.ShowDialog()
            oScenarioDetailsAndReviewsDialog.Dispose()
        Else
            oScenarioDetailsAndReviewsDialog.Close()
            oScenarioDetailsAndReviewsDialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Detaches this form from the application-wide events so the shared state no longer holds
    ''' delegates pointing at it and cannot call into a closed form. The map control's extent
    ''' handler is removed here too, so this must run while MapControl is still set.
    ''' </summary>
    Public Sub RemoveEventHandlers()
        RemoveHandler g_AppState.EFTEventSynchronizeSpatialReportsExtent, AddressOf OnSynchronizeSpatialReportsExtent
        RemoveHandler g_AppState.EFTEventSynchronizeSpatialReportsDate, AddressOf OnSynchronizeSpatialReportsDate
        RemoveHandler g_AppState.EFTEventPreferencesChanged, AddressOf OnPreferencesChanged
        RemoveHandler g_AppState.EFTEventSynchronizePopup, AddressOf OnSynchronizePopup
        RemoveHandler MapControl.MapControlEventExtentsChanged, AddressOf MapControl_MapControlEventExtentsChanged
    End Sub

    Public Sub SetupTiledBasemap()
        Try

            ' The basemap name chooses both the tile service path and a cache subfolder of the
            ' same name, so each basemap keeps its own tiles.
            Dim sBasemapType As String = g_AppState.Basemap
            Dim sTileServerURL As String 'Set based on basemap type
            Dim sCacheFolder As String
            Select Case sBasemapType
                Case "Imagery"
                    sTileServerURL = My.Settings.BasemapServiceUrl & "World_Imagery/MapServer/"
                Case "National Geographic"
                    sTileServerURL = My.Settings.BasemapServiceUrl & "NatGeo_World_Map/MapServer/"
            End Select
            sCacheFolder = IO.Path.Combine(g_AppState.BasemapCacheFolder, sBasemapType)

            'Create the cache directory if it doesn't exist.
            If Not IO.Directory.Exists(sCacheFolder) Then
                IO.Directory.CreateDirectory(sCacheFolder)
            End If

            ' The first call creates and adds the tiled layer. Later calls, made when preferences
            ' change, repoint the same layer at the new service and folder and reinitialize it
            ' rather than adding a second layer.
            If _TiledBasemapLayer Is Nothing Then
                If _CacheManager Is Nothing Then
                    ' Built from the root cache folder, so it covers every basemap subfolder. The
                    ' cleaning interval preference is multiplied by 60, so a setting of 5 is
                    ' passed as 300.
                    _CacheManager = New CacheManager(g_AppState.BasemapCacheFolder, g_AppState.BasemapCacheSize, 60 * g_AppState.CleanCacheInterval, -1)
                    AddHandler _CacheManager.SpatialVisualizationExceptionThrown, AddressOf OnSpatialVisualizationExceptionThrown
                End If
                _TiledBasemapLayer = New TiledBasemapLayer(sTileServerURL, sCacheFolder, _CacheManager)
                AddHandler _TiledBasemapLayer.SpatialVisualizationExceptionThrown, AddressOf OnSpatialVisualizationExceptionThrown
                _TiledBasemapLayer.Transparency = g_AppState.BasemapTransparency
                Me.MapControl.AddLayer(_TiledBasemapLayer)
            Else
                _TiledBasemapLayer.TileServerURL = sTileServerURL
                _TiledBasemapLayer.CacheFolder = sCacheFolder
                _TiledBasemapLayer.Transparency = g_AppState.BasemapTransparency
                _TiledBasemapLayer.InitializeTileServer()
            End If

        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub
    ''' <summary>
    ''' Called when preferences change: refreshes the basemap in place and re-reads the animation
    ''' speed.
    ''' </summary>
    Public Sub UpdateMapFromPreferences()
        Me.SetupTiledBasemap()
        Me.TimeControl.AnimationInterval = GetAnimationInterval()
    End Sub

    Public Sub InitializePopup()
        'Gather data from tables
        Dim PopupInfoTable As DataTable = _SpatialReportInfo.Tables("Spatial_Popup")
        Dim oRow As DataRow
        Dim PopupTimeSeriesPopupID As Integer = -1
        Dim PopupTableDataPopupID As Integer = -1
        Dim PopupTableDataType As OBSARIA.map.enumChartType
        ' A Spatial_Popup row with no date field name describes the time-series popup; any other
        ' row describes the tabular popup and its chart type. If several rows of one kind exist,
        ' the last one read wins. A kind with no row keeps ID -1, so no field can match it.
        For Each oRow In PopupInfoTable.Rows
            If IsDBNull(oRow.Item("PopupDateFieldName")) Then
                PopupTimeSeriesPopupID = oRow.Item("PopupID")
            Else
                PopupTableDataPopupID = oRow.Item("PopupID")
                PopupTableDataType = oRow.Item("PopupType")
            End If
        Next oRow

        Dim PopupData As DataTable = _SpatialReportInfo.Tables("PopupData")

        'PopupTimeSeries table doesn't exist if no data exists
        Dim PopupTimeSeries As DataTable = Nothing
        If _SpatialReportInfo.Tables.Contains("PopupTimeSeries") Then
            PopupTimeSeries = _SpatialReportInfo.Tables("PopupTimeSeries")
        End If

        Dim PopupFieldInfo As DataTable = _SpatialReportInfo.Tables("Spatial_PopupFields")

        'The popupfields have a table type (i.e. chart, time series, table)
        Dim PopupTimeSeriesPopupFields As New List(Of OBSARIA.map.cPopupFields)
        Dim PopupTableData As New List(Of OBSARIA.map.cPopupFields)

        Dim popupID As Integer
        Dim popupFieldName As String
        Dim popupDataLabel As String

        ' Fields are sorted by PopupID into the two lists. Time-series fields are always drawn as
        ' line charts, table fields take the chart type from their popup row, and fields of any
        ' other popup are ignored.
        For Each oRow In PopupFieldInfo.Rows
            popupID = oRow.Item("PopupID")
            popupFieldName = oRow.Item("PopupValueFieldName")
            popupDataLabel = oRow.Item("PopupDataLabel")
            If popupID = PopupTimeSeriesPopupID Then
                PopupTimeSeriesPopupFields.Add(New OBSARIA.map.cPopupFields(popupDataLabel, popupFieldName, enumChartType.eChartLine))
            ElseIf popupID = PopupTableDataPopupID Then
                PopupTableData.Add(New OBSARIA.map.cPopupFields(popupDataLabel, popupFieldName, PopupTableDataType))
            End If

        Next oRow

        'Create the new popup data
        Dim TitleFont As New Font("Arial", 10, FontStyle.Bold)
        Dim PopupDataFont As New Font("Arial", 10, FontStyle.Regular)
        ' Relies on _shapefilepath having been set by the Load handler. PopupTimeSeries may be
        ' Nothing here when the dataset had no time-series data.
        _PopupLayer = New cPopupLayer(_shapefilepath, PopupData, PopupTimeSeriesPopupFields, PopupTimeSeries, PopupTableData, TitleFont, PopupDataFont)

        AddHandler _PopupLayer.SpatialVisualizationExceptionThrown, AddressOf OnSpatialVisualizationExceptionThrown

        'Record previous popup state
        _PopupLayer.PopupWidth = g_AppState.PopupWidth
        ' Size and chart font sizes come from the shared application state, so every report's
        ' popup starts with the same values.
        _PopupLayer.PopupHeight = g_AppState.PopupHeight
        _PopupLayer.ChartTitleFontSize = g_AppState.ChartTitleFontSize
        _PopupLayer.ChartAxisFontSize = g_AppState.ChartAxisFontSize

        'Add the layer control
        Me.MapControl.AddLayer(_PopupLayer)

        ' Attached last, after the layer is configured and added, so nothing done during setup
        ' reaches PopupLayer_MapControlPopupChanged.
        AddHandler _PopupLayer.MapControlPopupChanged, AddressOf PopupLayer_MapControlPopupChanged
    End Sub

    ''' <summary>
    ''' Must run after _ReportData is loaded, because the time-series case reads its rows.
    ''' RendererTypeID in the first Spatial_Report row picks the renderer: 1 for class, 2 for pie
    ''' chart, and 3 for class with the time control shown. Each Spatial_SymbologyRules row then
    ''' becomes one rule, in table order, with its symbology and criteria attached.
    ''' </summary>
    Public Function SetupRenderer() As IRenderer
        'Reads data from the SpatialReportInfo dataset and creates a renderer based on this data

        '
        'Gather data from tables
        '
        Dim oRows() As DataRow
        Dim oRow As DataRow

        Dim SpatialSymbologyTable As DataTable = _SpatialReportInfo.Tables("Spatial_Symbology")
        Dim SymbologyCriteriaTable As DataTable = _SpatialReportInfo.Tables("Spatial_SymbologyCriteria")
        Dim SymbologyRulesTable As DataTable = _SpatialReportInfo.Tables("Spatial_SymbologyRules")
        Dim ReportTable As DataTable = _SpatialReportInfo.Tables("Spatial_Report")
        oRow = ReportTable.Rows(0)

        Dim iRendererTypeID As Integer = oRow.Item("RendererTypeID")


        Dim oRenderer As IRenderer
        Select Case iRendererTypeID
            Case 1
                'Class
                oRenderer = New cClassRenderer
                Me.TimeControl.Visible = False
                Me.lblMessage.Visible = False
            Case 2
                'Pie Chart
                oRenderer = New cPiechartRenderer
                Me.TimeControl.Visible = False
                Me.lblMessage.Visible = False
            Case 3
                'Time series (i.e. there's dates)
                oRenderer = New cClassRenderer
                Me.TimeControl.Visible = True
                ' With no rows there are no dates, so the empty-data message is shown and the date
                ' handler is not attached; the time control stays visible.
                If _ReportData.Rows.Count = 0 Then
                    'No data
                    Me.lblMessage.Visible = True
                Else
                    Me.lblMessage.Visible = False
                    ' Compute scans the Date column of every row. For rows dated 2010-03-01 to
                    ' 2012-11-30, the control spans exactly those two dates and opens on the
                    ' first.
                    _StartDate = _ReportData.Compute("Min(Date)", Nothing)
                    _EndDate = _ReportData.Compute("Max(Date)", Nothing)
                    _InitialDate = _StartDate
                    Me.TimeControl.StartDate = _StartDate
                    Me.TimeControl.EndDate = _EndDate
                    Me.TimeControl.InitialDate = _InitialDate
                    Me.TimeControl.AnimationInterval = GetAnimationInterval()
                    ' OnDateChanged is hooked only here, so only time-series reports with data
                    ' move their layer when the time control's date changes.
                    AddHandler Me.TimeControl.DateChanged, AddressOf OnDateChanged
                End If
        End Select

        '
        'Iterate through each symbology rule
        '
        For Each oRow In SymbologyRulesTable.Rows

            Dim iSymbologyRuleID As Integer = oRow.Item("SymbologyRuleID")
            Dim iSymbologyID As Integer = oRow.Item("SymbologyID")

            'Get the SymbologyRow
            Dim oSymbologyRow As DataRow
            ' Looks up the rule's symbology by ID and uses the first matching row.
            oRows = SpatialSymbologyTable.Select("SymbologyID = " & iSymbologyID.ToString)
            oSymbologyRow = oRows(0)

            'Color
            Dim sSymbologyName As String = oSymbologyRow.Item("SymbologyName")
            Dim iFillRed As Integer = oSymbologyRow.Item("FillRed")
            Dim iFillGreen As Integer = oSymbologyRow.Item("FillGreen")
            Dim iFillBlue As Integer = oSymbologyRow.Item("FillBlue")
            Dim iFillAlpha As Integer = oSymbologyRow.Item("FillAlpha")

            Dim iBorderRed As Integer = oSymbologyRow.Item("BorderRed")
            Dim iBorderGreen As Integer = oSymbologyRow.Item("BorderGreen")
            Dim iBorderBlue As Integer = oSymbologyRow.Item("BorderBlue")
            Dim iBorderAlpha As Integer = oSymbologyRow.Item("BorderAlpha")

            'Size Range
            Dim dSizeMin As Double = oSymbologyRow.Item("SizeMin")
            Dim dSizeMinScale As Double = oSymbologyRow.Item("SizeMinScale")
            Dim dSizeMax As Double = oSymbologyRow.Item("SizeMax")
            Dim dSizeMaxScale As Double = oSymbologyRow.Item("SizeMaxScale")

            'Drop Shadow
            Dim bDisplayDropShadow As Boolean = oSymbologyRow.Item("DisplayDropShadow")

            'Now that we have all the symbology properties, create the symbology object
            Dim oSymbology As New OBSARIA.map.cSpatialSymbology(sSymbologyName)
            oSymbology.FillRed = iFillRed
            oSymbology.FillGreen = iFillGreen
            oSymbology.FillBlue = iFillBlue
            oSymbology.FillAlpha = iFillAlpha
            oSymbology.BorderRed = iBorderRed
            oSymbology.BorderGreen = iBorderGreen
            oSymbology.BorderBlue = iBorderBlue
            oSymbology.BorderAlpha = iBorderAlpha
            oSymbology.SizeMin = dSizeMin
            oSymbology.SizeMinScale = dSizeMinScale
            oSymbology.SizeMax = dSizeMax
            oSymbology.SizeMaxScale = dSizeMaxScale
            oSymbology.DisplayDropShadow = bDisplayDropShadow

            'now that we have the symbology object, create the rule.
            Dim oRule As New OBSARIA.map.cSymbologyRule(oSymbology)
            ' A rollup field is optional; when the column is null the rule keeps its default.
            If Not IsDBNull(oRow.Item("RollupValueFieldname")) Then
                oRule.RollupValueField = oRow.Item("RollupValueFieldname")
            End If

            'Now, find all the criteria associated with this guy, an add it to the rule
            Dim oCriteriaRows() As DataRow
            ' Every criteria row for this rule adds one field-and-value test to it; a rule with no
            ' criteria rows is added with none.
            oCriteriaRows = SymbologyCriteriaTable.Select("SymbologyRuleID = " & iSymbologyRuleID.ToString)

            Dim sReportValueFieldName As String
            Dim dComparisonValue As Double
            Dim oCriteriaDatarow As DataRow
            Dim oCriteria As cSymbologyCriteria
            For Each oCriteriaDatarow In oCriteriaRows
                sReportValueFieldName = oCriteriaDatarow.Item("ReportValueFieldName")
                dComparisonValue = oCriteriaDatarow.Item("ComparisonValue")
                oCriteria = New cSymbologyCriteria(sReportValueFieldName, dComparisonValue)
                oRule.AddCriteria(oCriteria)
            Next oCriteriaDatarow

            oRenderer.AddRule(oRule)
        Next

        Return oRenderer

    End Function
    ''' <summary>
    ''' Maps the speed level to an interval that shrinks as the level rises, from 4000 at level 0 to
    ''' 5 at level 10. A level outside 0 to 10 gets 100, the same as level 6.
    ''' </summary>
    Private Function GetAnimationInterval() As Integer
        Select Case g_AppState.AnimationSpeedLevel
            Case 0
                Return 4000
            Case 1
                Return 3000
            Case 2
                Return 2000
            Case 3
                Return 1000
            Case 4
                Return 500
            Case 5
                Return 200
            Case 6
                Return 100
            Case 7
                Return 50
            Case 8
                Return 20
            Case 9
                Return 10
            Case 10
                Return 5
            Case Else
                Return 100
        End Select
    End Function
    
    ''' <summary>
    ''' Runs from the Load handler before the extent-changed handler is attached, so the starting
    ''' extent is not broadcast to other reports.
    ''' </summary>
    Private Sub InitializeExtent()
        Dim oRow As DataRow

        Dim ReportTable As DataTable = _SpatialReportInfo.Tables("Spatial_Report")
        oRow = ReportTable.Rows(0)


        'Set Extent
        Dim ExtentMinX As Double = oRow.Item("ExtentMinX")
        Dim ExtentMinY As Double = oRow.Item("ExtentMinY")
        Dim ExtentMaxX As Double = oRow.Item("ExtentMaxX")
        Dim ExtentMaxY As Double = oRow.Item("ExtentMaxY")
        Dim SRID As Integer = 4326 'Hardcode data is always in WGS84

        MapControl.SetExtent(ExtentMinX, ExtentMinY, ExtentMaxX, ExtentMaxY, SRID)

    End Sub


#Region "Event Handlers"

    ' Shared, because the shared cache manager would otherwise keep the first form alive.
    Private Shared Sub OnSpatialVisualizationExceptionThrown(ByVal spex As SpatialVisualizationException)
        ErrorHandling.UIHandleExceptionThreadSafe(spex.exception, spex.ModuleName, spex.MethodName, False)

    End Sub

    ''' <summary>
    ''' The order of steps matters: ReportData must be read before SetupRenderer, the renderer must
    ''' exist before the layer is created, and _shapefilepath must be set before InitializePopup.
    ''' The shapefile is found in the application's shapefile folder by name plus .shp. Its layer
    ''' links report rows to map features through the two location ID field names.
    ''' </summary>
    Private Sub SpatialReportForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim oRow As DataRow

            'Setup report definition stuff
            Dim ReportTable As DataTable = _SpatialReportInfo.Tables("Spatial_Report")
            oRow = ReportTable.Rows(0)
            Dim BasemapURL As String = oRow.Item("BasemapURL")
            Dim ReportLocationIDFieldname As String = oRow.Item("ReportLocationIDFieldName")

            'read in report data
            _ReportData = _SpatialReportInfo.Tables("ReportData")

            AddHandler Me.TimeControl.SpatialVisualizationExceptionThrown, AddressOf OnSpatialVisualizationExceptionThrown

            'Setup renderer
            Dim oRenderer As IRenderer = Me.SetupRenderer()

            'Add the layer to the map
            Dim sShapefileName As String = oRow.Item("SpatialShapefileName")
            Dim SpatialFeaturesLocationIDFieldname As String = oRow.Item("SpatialFeaturesLocationIDFieldName")

            _shapefilepath = Path.Combine(g_AppState.ShapefileFolder, sShapefileName & ".shp")
            Dim sf As OBSARIA.map.Shapefile = New OBSARIA.map.Shapefile(_shapefilepath)
            _ReportLayer = sf.CreateLayer(_ReportData, oRenderer)
            AddHandler _ReportLayer.SpatialVisualizationExceptionThrown, AddressOf OnSpatialVisualizationExceptionThrown

            _ReportLayer.ReportLocationIDFieldName = ReportLocationIDFieldname
            _ReportLayer.SpatialFeaturesLocationIDFieldName = SpatialFeaturesLocationIDFieldname
            Me.MapControl.AddLayer(_ReportLayer)

            ' Only time-series reports show the time control, so only they start the layer at the
            ' first date.
            If Me.TimeControl.Visible Then
                _ReportLayer.CurrentDate = _InitialDate
            End If

            Me.InitializeExtent()
            Me.SetupTiledBasemap()

            ' Popups are built only when the dataset has a PopupData table.
            If _SpatialReportInfo.Tables.Contains("PopupData") Then
                Me.InitializePopup()
            End If
            ' Attached last so the extent set during loading is not broadcast; from here on, every
            ' extent change is.
            AddHandler MapControl.MapControlEventExtentsChanged, AddressOf MapControl_MapControlEventExtentsChanged

        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try

    End Sub
    ''' <summary>
    ''' Under Mono the time line, set visible while the window loads, is not painted until it is
    ''' raised once the window shows.
    ''' </summary>
    Private Sub SpatialReportForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.TimeControl.SendToBack()
        Me.TimeControl.BringToFront()
    End Sub

    Private Sub SpatialReportForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'user closed form using 'X' in upper right hand corner
        Try
            ' Handlers are removed before MapControl is cleared, because RemoveEventHandlers
            ' detaches from MapControl's extent event.
            Me.RemoveEventHandlers()
            Me._BasemapLayer = Nothing 'ehh, this doesn't seem to hurt.  Will help
            'renderers reference OBSARIA.map.cSpatialSymbology, which are referenced by the Sharedobjects form. This compels
            'the GC to not dispose of the OBSARIA.map.cSpatialSymbologies (or renderers)  when the spatial report is closed.
            Me.MapControl = Nothing 'hopefully this will make a difference for GC
            'file is still locked.  I don't think the garbage collecter is decommitting
            'the renderer for some reason, even though there are no other references to it.
            ' 1) With a spatial report open and with 0 File locking "stuff" in my reffernce list
            '2) I closed the spatial frame and confirmed the file was unlocked (which confirmed no 
            '   action was taken.)
            '3) I Added System.Gc.Collect to my control and the file got unlocked.
            System.GC.Collect()
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Private Sub MapControl_MapControlEventExtentsChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Passes this form as the reference, so each other report copies this extent and this
            ' form ignores its own broadcast.
            g_AppState.BroadcastSynchronizeSpatialReportsExtent(Me)
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Private Sub PopupLayer_MapControlPopupChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Passes this form as the reference so other forms showing the same report copy this
            ' popup's state.
            g_AppState.BroadcastSynchronizePopup(Me)
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Private Sub TitleBarCtxMenuRenameReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TitleBarCtxMenuRenameReport.Click
        Try
            Me.RenameReport()
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Private Sub CtxMenuScenarioDetails_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtxMenuScenarioDetails.Click
        Try
            Me.ShowScenarioDetails()
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

#Region " Event Handlers for Synchronization "
    ''' <summary>
    ''' Moves the layer to the time control's date, then asks the other reports to follow.
    ''' </summary>
    Private Sub OnDateChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            'Assume model results, rapid assessment (and more types in the future) have time data
            _ReportLayer.CurrentDate = Me.TimeControl.CurrentDate
            g_AppState.BroadcastSynchronizeSpatialReportsDate(Me)
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Private Sub OnPreferencesChanged(ByVal s As Object, ByVal e As EventArgs)
        Try
            Me.UpdateMapFromPreferences()
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Public Sub OnSynchronizeSpatialReportsExtent(ByVal s As Object, ByVal e As SynchronizeSpatialReportsEventArgs)
        Try
            ' Every subscribed form receives the broadcast, including the one that sent it, so the
            ' sender skips it.
            If e.ReferenceForm Is Me Then
                Exit Sub
            End If
            ' The local extent handler is detached while the reference extent is applied, so this
            ' change is not broadcast again. Without that, each open report would keep
            ' re-broadcasting to the others.
            RemoveHandler MapControl.MapControlEventExtentsChanged, AddressOf MapControl_MapControlEventExtentsChanged
            Dim ext As OBSARIA.map.Extent = e.ReferenceForm.MapControl.Extent
            MapControl.SetExtent(ext.MinX, ext.MinY, ext.MaxX, ext.MaxY, -1)
            AddHandler MapControl.MapControlEventExtentsChanged, AddressOf MapControl_MapControlEventExtentsChanged
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Public Sub OnSynchronizePopup(ByVal s As Object, ByVal e As SynchronizeSpatialReportsEventArgs)
        Try
            If e.ReferenceForm Is Me Then
                Exit Sub
            End If
            ' Popups are copied only between forms showing the same report ID; reports with
            ' different IDs keep their own popups.
            If e.ReferenceForm._ReportDefinition.ReportID <> Me._ReportDefinition.ReportID Then
                Exit Sub
            End If
            ' Detached while the state is copied and the popup reinitialized, so the copy is not
            ' broadcast back.
            RemoveHandler _PopupLayer.MapControlPopupChanged, AddressOf PopupLayer_MapControlPopupChanged

            With e.ReferenceForm._PopupLayer
                _PopupLayer.Visible = .Visible
                _PopupLayer.ProjectedX = .ProjectedX
                _PopupLayer.ProjectedY = .ProjectedY
                _PopupLayer.SelectedLocationID = .SelectedLocationID
                _PopupLayer.SelectedPopup = .SelectedPopup
                _PopupLayer.InitializePopup()
            End With

            AddHandler _PopupLayer.MapControlPopupChanged, AddressOf PopupLayer_MapControlPopupChanged
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

    Public Sub OnSynchronizeSpatialReportsDate(ByVal s As Object, ByVal e As SynchronizeSpatialReportsEventArgs)
        Try
            If e.ReferenceForm Is Me Then
                Exit Sub
            End If
            ' Reports without a visible time control have no dates to follow.
            If Not Me.TimeControl.Visible Then
                'The spatial reports date is incompatible with the current form
                'so, don't sync it
                Exit Sub
            End If

            ' Detached so setting CurrentDate below does not raise OnDateChanged and re-broadcast.
            RemoveHandler Me.TimeControl.DateChanged, AddressOf OnDateChanged '111

            'This is ugly. But since invalid dates can exist (i.e. 2/29) we have to make a valid date for displat
            Dim dateIN As DateTime = e.ReferenceForm.TimeControl.CurrentDate
            Dim validdate As DateTime
            ' A date outside this report's range is moved to the same month and day in the first
            ' year of the range where it falls inside. For a range of 2010-06-01 to 2012-05-31 and
            ' an incoming 2015-03-15, 2010-03-15 is too early, so 2011-03-15 is used.
            If dateIN < Me.TimeControl.StartDate Or dateIN > Me.TimeControl.EndDate Then
                Dim validDateFound As Boolean = False
                For i As Integer = Me.TimeControl.StartDate.Year To Me.TimeControl.EndDate.Year
                    ' 29 February cannot be built in a non-leap year, so the search ends unmatched
                    ' as soon as such a year is reached.
                    If (DateTime.IsLeapYear(i) = False) AndAlso dateIN.Month = 2 AndAlso dateIN.Day = 29 Then
                        validDateFound = False
                        Exit For
                    End If
                    validdate = New DateTime(i, dateIN.Month, dateIN.Day)
                    If validdate >= Me.TimeControl.StartDate And validdate <= Me.TimeControl.EndDate Then
                        validDateFound = True
                        Exit For
                    End If
                Next
                ' When no year fits, the handler is reattached and this report's date is left
                ' unchanged.
                If Not validDateFound Then
                    AddHandler Me.TimeControl.DateChanged, AddressOf OnDateChanged
                    Exit Sub
                End If  'it most odd circumstance
            Else
                validdate = dateIN
            End If
            ' Both the control and the layer are set here because OnDateChanged, which normally
            ' moves the layer, is detached.
            Me.TimeControl.CurrentDate = validdate
            _ReportLayer.CurrentDate = validdate

            AddHandler Me.TimeControl.DateChanged, AddressOf OnDateChanged '111
        Catch ex As Exception
            ErrorHandling.UIHandleException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, False)
        End Try
    End Sub

#End Region

#End Region

End Class
