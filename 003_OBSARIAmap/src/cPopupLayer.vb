' Shows a clickable popup on a MapWinGIS map: in select mode a click finds the feature under the
' cursor, reads its LocationID, filters that location's time-series rows, and a callout box is
' painted on the map's back buffer with a combo box, a chart and a metadata grid placed inside it.
' Assigning map once runs Initialize, which opens, repairs, reprojects and prunes the shapefile,
' hooks the map's mouse-down and back-buffer events, and creates the child controls.
' InitializePopup can show a popup from code once ProjectedX/ProjectedY, SelectedLocationID and
' Visible are set. The fields _visible, _projX/_projY, _SelectedLocationID, _SelectedPopup and
' _ChartData carry state between the click handler, the draw handler and the combo box handler.
' Errors in these handlers are raised as SpatialVisualizationExceptionThrown events rather than
' thrown; PopupTable fills the grid, cPopupFields describes one field, and Shapefile picks a layer
' class from the geometry type.
Option Explicit On

Imports System.Drawing.Drawing2D
Imports MapWinGIS

Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports OBSARIA.OBSARIAEvents

Public Class cPopupLayer
    Implements ILayer

    ''' <summary>
    ''' GetLocationName looks for the metadata field whose Label matches this text exactly and uses
    ''' that field's value as the chart title.
    ''' </summary>
    Private Const constLocationNameLabel As String = "Location Name:"

    Private _map As MapControl = Nothing
    Private _axMap As AxMapWinGIS.AxMap
    Private _sShapefile As String
    Private _dtMetadata As DataTable
    Private _MetadatafieldList As List(Of cPopupFields) = Nothing
    Private _dtTimeSeries As DataTable
    Private _TimeSeriesfieldList As List(Of cPopupFields) = Nothing
    Private _pRenderer As IRenderer
    Private _handle As Integer
    Private _projX As Double
    Private _projY As Double
    Private _screenX As Double
    Private _screenY As Double
    ''' <summary>
    ''' In-memory copy of the shapefile in the map's projection, holding only shapes whose
    ''' LocationID has a metadata row; all hit testing runs on it, and it stays Nothing if the file
    ''' could not be opened.
    ''' </summary>
    Private _ReprojectedShapefile As MapWinGIS.Shapefile = Nothing
    ''' <summary>
    ''' Set by the mouse-down handler when a click hits a shape; the draw handler and
    ''' SetControlsVisibility show or hide the popup based on it.
    ''' </summary>
    Private _visible As Boolean = False
    Private _ShapeIndex As Integer = -1
    Private _labelFont As Font = Nothing
    Private _valueFont As Font = Nothing
    Private _ReportLocation As String = "LocationID"
    Private _SpatialFeaturesLocationIDFieldName As String = "LocationID"
    Private _DateFieldName As String = "Date"
    Private _CurrentDate As DateTime
    Private _SelectedLocationID As Integer
    ''' <summary>
    ''' Holds either My.Resources.ChartTableTitle, which selects the grid view, or the Label of a
    ''' time-series field, which selects the chart view; it is always matched by text.
    ''' </summary>
    Private _SelectedPopup As String = "Temperature"
    Private _cbPopup As System.Windows.Forms.ComboBox = Nothing
    Private _label As Label = Nothing
    Private _popupChart As PopupChart = Nothing
    Private _PopupWidth As Integer = 300
    Private _PopupHeight As Integer = 300
    Private _ChartTitleFontSize As Integer = 16
    Private _ChartAxisFontSize As Integer = 12
    ''' <summary>
    ''' Time-series rows for the selected location only, rebuilt on each hit click and in
    ''' InitializePopup, and passed to the chart on update.
    ''' </summary>
    Private _ChartData As DataTable

    Private _dgvPopupTable As System.Windows.Forms.DataGridView = Nothing
    Private _PopupTable As PopupTable = Nothing

    Public Property ReportLocationIDFieldName As String Implements ILayer.ReportLocationIDFieldName
        Get
            Return _ReportLocation
        End Get
        Set(ByVal value As String)
            _ReportLocation = value
        End Set
    End Property

    Public Property map() As MapControl Implements ILayer.map
        Get
            Return _map
        End Get
        Set(ByVal value As MapControl)
            ' Only the first assignment takes effect; later ones are ignored so Initialize, which
            ' adds event handlers and child controls, never runs a second time.
            If Not _map Is Nothing Then
                Exit Property
            End If

            _map = value
            _axMap = _map.AxMap
            Initialize()
        End Set
    End Property

    Public Property SpatialFeaturesLocationIDFieldName As String Implements ILayer.SpatialFeaturesLocationIDFieldName
        Get
            Return _SpatialFeaturesLocationIDFieldName
        End Get
        Set(ByVal value As String)
            _SpatialFeaturesLocationIDFieldName = value
        End Set
    End Property

    Public Property DateFieldName As String Implements ILayer.DateFieldName
        Get
            Return _DateFieldName
        End Get
        Set(ByVal value As String)
            _DateFieldName = value
        End Set
    End Property

    Public Property CurrentDate As Date Implements ILayer.CurrentDate
        Get
            Return _CurrentDate
        End Get
        Set(ByVal value As Date)
            _CurrentDate = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
        End Set
    End Property

    Public Property ProjectedX As Double
        Get
            Return _projX
        End Get
        Set(ByVal value As Double)
            _projX = value
        End Set
    End Property

    Public Property ProjectedY As Double
        Get
            Return _projY
        End Get
        Set(ByVal value As Double)
            _projY = value
        End Set
    End Property


    Public Property SelectedLocationID() As Integer
        Get
            Return _SelectedLocationID
        End Get
        Set(ByVal value As Integer)
            _SelectedLocationID = value
        End Set
    End Property

    Public Property PopupWidth As Integer
        Get
            Return _PopupWidth
        End Get
        Set(ByVal value As Integer)
            _PopupWidth = value
        End Set
    End Property

    Public Property PopupHeight As Integer
        Get
            Return _PopupHeight
        End Get
        Set(ByVal value As Integer)
            _PopupHeight = value
        End Set
    End Property

    Public Property ChartTitleFontSize As Integer
        Get
            Return _ChartTitleFontSize
        End Get
        Set(ByVal value As Integer)
            _ChartTitleFontSize = value
        End Set
    End Property

    Public Property ChartAxisFontSize As Integer
        Get
            Return _ChartAxisFontSize
        End Get
        Set(ByVal value As Integer)
            _ChartAxisFontSize = value
        End Set
    End Property

    Public Property SelectedPopup() As String
        Get
            Return _SelectedPopup
        End Get
        Set(ByVal value As String)
            _SelectedPopup = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores its arguments; nothing is opened or created until map is assigned.
    ''' </summary>
    Public Sub New(ByVal sShapefile As String, ByVal dtMetadata As DataTable, ByVal MetadatafieldList As List(Of cPopupFields), ByVal dtTimeSeries As DataTable, ByVal TimeSeriesfieldList As List(Of cPopupFields), ByVal labelFont As Font, ByVal valueFont As Font)

        _sShapefile = sShapefile
        _dtMetadata = dtMetadata
        _MetadatafieldList = MetadatafieldList
        _dtTimeSeries = dtTimeSeries
        _TimeSeriesfieldList = TimeSeriesfieldList
        _labelFont = labelFont
        _valueFont = valueFont

    End Sub

    ''' <summary>
    ''' Needs _map and _axMap set, so it is reached only from the map setter.
    ''' </summary>
    Private Sub Initialize()
        'Delete unnecessary shapes from shapefile
        'Read Shapefile into memory and fix up all shapes
        Dim pShapefile As MapWinGIS.Shapefile = New MapWinGIS.Shapefile
        Dim pShapefileReset As MapWinGIS.Shapefile = New MapWinGIS.Shapefile

        Dim bSuccess As Boolean
        ' If opening fails, _ReprojectedShapefile stays Nothing and clicks do no hit testing, but
        ' the event handlers and controls below are still set up.
        Dim blnOpenOK As Boolean = pShapefile.Open(_sShapefile, Nothing)
        If blnOpenOK Then
            ' FixUpShapes writes repaired copies of the shapes into pShapefileReset, which is what
            ' gets reprojected.
            bSuccess = pShapefile.FixUpShapes(pShapefileReset)
            Dim pGeoProjection As GeoProjection
            pGeoProjection = New GeoProjection
            ' Reprojecting into the map's own projection makes shape coordinates comparable with
            ' the PixelToProj results used in the click handler.
            pGeoProjection.ImportFromWKT(Me.map.ProjectionWKT)
            Dim nReprojectedCount As Integer = 0
            _ReprojectedShapefile = pShapefileReset.Reproject(pGeoProjection, nReprojectedCount)
            ' The source file is closed here; from now on only the reprojected copy is used.
            pShapefile.Close()
            DeleteUnnecessaryShapes()
        End If
        'Handle map events
        _axMap.SendOnDrawBackBuffer = True
        AddHandler _axMap.OnDrawBackBuffer, AddressOf OnDrawBackBuffer
        _axMap.SendMouseDown = True
        AddHandler _axMap.MouseDownEvent, AddressOf OnMouseDownEvent

        'Popup Chart and table
        InitializePopupChart()
        InitializePopupTable()

        'Populate Combobox
        If _cbPopup Is Nothing Then
            _label = New Label
            _label.Text = "Display:"
            _label.Size = New System.Drawing.Size(50, 21)
            _label.Name = "lbDisplay"
            _label.BackColor = System.Drawing.Color.LemonChiffon
            _label.Font = New System.Drawing.Font("Arial", 8.25F, FontStyle.Bold)
            _label.Visible = False

            _cbPopup = New ComboBox
            _cbPopup.Name = "cbPopup"
            _cbPopup.Size = New System.Drawing.Size(121, 21)
            _cbPopup.Visible = False
            _cbPopup.DropDownStyle = ComboBoxStyle.DropDownList

            AddHandler _cbPopup.SelectedValueChanged, AddressOf OnComboboxChanged

            ' Because the handler is attached above, setting SelectedIndex to 0 fires
            ' OnComboboxChanged, which replaces the initial "Temperature" value of _SelectedPopup
            ' with the table title.
            _cbPopup.Items.Add(My.Resources.ChartTableTitle)
            _cbPopup.SelectedIndex = 0

            ' Items are field Labels; UpdateChart and the draw handler map a selected item back to
            ' its field by Label, taking the first match, so labels should differ.
            For Each field As cPopupFields In _TimeSeriesfieldList
                _cbPopup.Items.Add(field.Label)
            Next

            map.Controls.Add(_cbPopup)
            ' BringToFront keeps each control above the map surface so it can receive clicks.
            map.Controls(_cbPopup.Name).BringToFront()

            map.Controls.Add(_label)
            map.Controls(_label.Name).BringToFront()

        End If

    End Sub


    ''' <summary>
    ''' Converts the stored map coordinates to screen pixels, refreshes the chart data and metadata
    ''' for _SelectedLocationID, and applies the visibility rules; the caller sets position,
    ''' location and Visible first.
    ''' </summary>
    Public Sub InitializePopup()
        Try
            If map.IsDisposed Then
                Exit Sub
            End If

            _axMap.ProjToPixel(_projX, _projY, _screenX, _screenY)
            _axMap.Redraw()

            If Not _dtTimeSeries Is Nothing Then
                ' Get rows which correspond to the selected locationID

                Dim timeSeriesView As DataView = _dtTimeSeries.DefaultView
                ' The filter is set on the table's DefaultView and stays there after this call;
                ' ToTable copies only the matching rows, so for LocationID 12 the filter is
                ' "LocationID = 12".
                timeSeriesView.RowFilter = "LocationID = " & _SelectedLocationID
                _ChartData = timeSeriesView.ToTable()
            End If

            Dim metadataList As List(Of String)

            UpdateChart()

            metadataList = GetMetadata()
            _PopupTable.UpdateData(_MetadatafieldList, metadataList)

            SetControlsVisibility()
            _cbPopup.SelectedItem = _SelectedPopup
        Catch ex As Exception
            ' Report the exception to the listeners
            Dim sPopupException As New SpatialVisualizationException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            RaiseEvent SpatialVisualizationExceptionThrown(sPopupException)
        End Try

    End Sub

    Private Sub InitializePopupChart()
        ' The initial size comes from PopupWidth and PopupHeight at this moment; the draw handler
        ' later resizes the chart to 20 pixels narrower and 40 pixels shorter than the popup.
        _popupChart = New PopupChart(_ChartData, 0, 0, PopupWidth, PopupHeight, "Date", "Value", "Date", "Value")
        _popupChart.ChartTitleFontSize = _ChartTitleFontSize
        _popupChart.ChartAxisFontSize = _ChartAxisFontSize
        _popupChart.DrawGraph()
        Dim chart As GraphControl = _popupChart.GraphControl
        chart.Name = "popupChart"

        'Add chart to the map
        map.Controls.Add(chart)
        map.Controls(chart.Name).BringToFront()
    End Sub

    ''' <summary>
    ''' The grid starts hidden and is shown only when a popup is open in table mode.
    ''' </summary>
    Private Sub InitializePopupTable()
        _dgvPopupTable = New DataGridView
        _dgvPopupTable.Name = "PopupTable"
        _dgvPopupTable.Visible = False
        map.Controls.Add(_dgvPopupTable)
        map.Controls(_dgvPopupTable.Name).BringToFront()

        _PopupTable = New PopupTable(_dgvPopupTable)
    End Sub

    ''' <summary>
    ''' Removes shapes whose LocationID has no metadata row, so a click can only select a location
    ''' that has a description.
    ''' </summary>
    Private Sub DeleteUnnecessaryShapes()
        Dim iLocationIDIndex As Integer = _ReprojectedShapefile.Table.FieldIndexByName("LocationID")
        Dim LocationID As Integer


        ' Without a LocationID field nothing is pruned; the user gets a message and the
        ' reprojected shapefile is closed.
        If iLocationIDIndex = -1 Then
            MsgBox("The requested field does not exist in the shapefile")
            _ReprojectedShapefile.Close()
            Exit Sub
        End If

        _ReprojectedShapefile.StartEditingShapes(True, Nothing)
        ' Walks from the last index down to 0 because deleting shape i shifts every later index
        ' down by one, while indexes below i stay valid for the iterations still to come.
        For i As Integer = _ReprojectedShapefile.NumShapes - 1 To 0 Step -1

            ' CInt throws if a LocationID cell is not numeric, and the exception leaves Initialize
            ' and the map setter.
            LocationID = CInt(_ReprojectedShapefile.CellValue(iLocationIDIndex, i))
            Dim foundRows() As DataRow
            foundRows = _dtMetadata.Select("LocationID = " & LocationID.ToString)
            If foundRows.Length = 0 Then
                _ReprojectedShapefile.EditDeleteShape(i)
            End If
        Next
        ' Ends the editing session opened before the loop so the deletions take effect.
        _ReprojectedShapefile.StopEditingShapes(True, True, Nothing)

    End Sub

    ''' <summary>
    ''' Returns one string per entry of _MetadatafieldList, in the same order, so index i pairs with
    ''' field i in PopupTable.UpdateData and GetLocationName. If no metadata row or more than one
    ''' row matches the selected location, the list is empty.
    ''' </summary>
    Private Function GetMetadata() As List(Of String)
        ' Returns list of metadata properties

        Dim foundRows() As DataRow = _dtMetadata.Select("LocationID = " & _SelectedLocationID)
        Dim fieldValue As String = Nothing
        Dim fieldName As String = Nothing
        Dim metadataList As New List(Of String)

        If (foundRows.Length = 1) Then
            With foundRows(0)
                For i = 0 To _MetadatafieldList.Count - 1
                    fieldName = _MetadatafieldList(i).ValueFieldname
                    ' Item throws if ValueFieldname does not name a column of the metadata table.
                    fieldValue = Convert.ToString(.Item(fieldName))

                    ' Numeric values are rounded to one decimal through Single, so "12.345" shows
                    ' as "12.3" and "7" stays "7"; other text passes through unchanged.
                    If IsNumeric(fieldValue) Then
                        Dim dValue As Single = CSng(fieldValue)
                        Dim dRounded As Single = CSng(Math.Round(dValue, 1))
                        fieldValue = dRounded.ToString
                    End If

                    metadataList.Add(fieldValue)
                Next
            End With
        End If

        Return metadataList
    End Function

    ''' <summary>
    ''' Finds the position of the field labelled constLocationNameLabel and returns the metadata
    ''' value at that position; returns "" when no field has that label or no single metadata row
    ''' exists.
    ''' </summary>
    Private Function GetLocationName() As String
        ' Returns the location name of the selected location
        Dim fieldLabel As String

        For i As Integer = 0 To _MetadatafieldList.Count - 1
            fieldLabel = _MetadatafieldList(i).Label

            If fieldLabel = constLocationNameLabel Then
                ' Get metadata
                Dim MetadataList As List(Of String)
                MetadataList = GetMetadata()
                If MetadataList.Count > i Then
                    Return MetadataList.Item(i)
                Else
                    Return ""
                End If
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Applies _SelectedPopup to the chart: for a time-series field it sets the chart type from
    ''' PopupType, binds X to _DateFieldName and Y to the field, and reloads _ChartData; for the
    ''' table title no field matches and only the title is refreshed.
    ''' </summary>
    Private Sub UpdateChart()
        ' Does nothing until Initialize has created the combo box.
        If _cbPopup Is Nothing Then
            Exit Sub
        End If

        Dim chartLabel As String = ""
        Dim dataFieldName As String = ""
        Dim chartType As enumChartType
        Dim bFound As Boolean = False

        ' Get the chart's label from the list of fields of the chart for the selected popup
        For Each field As cPopupFields In _TimeSeriesfieldList
            If field.Label = _SelectedPopup Then
                chartLabel = field.Label
                dataFieldName = field.ValueFieldname
                ' PopupType is an Integer in cPopupFields and is converted to the chart's type
                ' enumeration here.
                chartType = CType(field.PopupType, enumChartType)

                bFound = True
                Exit For
            End If
        Next

        If bFound Then
            ' Update chart type and labels
            _popupChart.UpdateChartType(chartType)
            _popupChart.UpdateAxis(_DateFieldName, dataFieldName, "Date", chartLabel)
            _popupChart.UpdateData(_ChartData)
        End If

        ' Update the title with the location name
        Dim locationName As String
        locationName = GetLocationName()

        ' An empty name leaves the chart's previous title in place.
        If locationName.Length > 0 Then
            _popupChart.SetTitle(locationName)
        End If

    End Sub


    Public Event SpatialVisualizationExceptionThrown(ByVal ex As SpatialVisualizationException) Implements ILayer.SpatialVisualizationExceptionThrown
    ''' <summary>
    ''' Raised with Nothing as its EventArgs after every select-mode click, hit or miss, and after
    ''' every combo box change.
    ''' </summary>
    Public Event MapControlPopupChanged As EventHandler


    ''' <summary>
    ''' Runs on every map redraw: it draws the callout straight onto the back buffer through GDI+
    ''' and moves the child controls into the box. Because _projX/_projY are stored in map units and
    ''' converted each time, the popup follows pans and zooms.
    ''' </summary>
    Private Sub OnDrawBackBuffer(ByVal sender As Object, ByVal e As AxMapWinGIS._DMapEvents_OnDrawBackBufferEvent)
        Try

            If _visible Then
                _axMap.ProjToPixel(_projX, _projY, _screenX, _screenY)
                Using g As Drawing.Graphics = Drawing.Graphics.FromHdc(New IntPtr(e.backBuffer))

                    Dim valueList As List(Of String)

                    valueList = GetMetadata()

                    ' The anchor is the clicked point on screen; cPopupGraphics draws the box and
                    ' its arrow relative to it.
                    Dim boxLocation As Drawing.Point = New Drawing.Point(CInt(_screenX), CInt(_screenY))
                    Dim popupGraphics As cPopupGraphics

                    ' With the default 300 x 300 popup, this gives an arrow length of 180 and an arrow
                    ' width of 90.
                    Dim arrowLength As Integer = CInt(_PopupHeight * 0.6)
                    Dim arrowWidth As Integer = CInt(_PopupWidth * 0.3)
                    popupGraphics = New cPopupGraphics(boxLocation, _PopupWidth, _PopupHeight, arrowLength, arrowWidth)
                    popupGraphics.DrawPopup(g)

                    ' Offsets are measured from the point (screenX - width/2, screenY -
                    ' arrowLength - height/2). For a click at (500, 600) with the 300 x 300
                    ' default, that point is (350, 270): the combo box goes to (410, 280), the
                    ' label to (360, 283), and the grid and chart to (360, 305) at 280 x 260.
                    Dim xPos As Integer = CInt(_screenX - _PopupWidth / 2 + 60) 'indicates the distance from the left side of the popup
                    Dim yPos As Integer = CInt(_screenY - arrowLength - _PopupHeight / 2 + 10) 'indicates the distance from the top of the popup

                    _cbPopup.Location = New Drawing.Point(xPos, yPos)
                    _cbPopup.Visible = True
                    _label.Location = New Drawing.Point(CInt(_screenX - _PopupWidth / 2 + 10), CInt(_screenY - arrowLength - _PopupHeight / 2 + 13))
                    _label.Visible = True

                    ' The grid and the chart share the same rectangle; the branch below makes only
                    ' one of them visible.
                    _dgvPopupTable.Location = New Drawing.Point(CInt(_screenX - _PopupWidth / 2 + 10), CInt(_screenY - arrowLength - _PopupHeight / 2 + 35))
                    Dim chartWidth As Integer
                    chartWidth = _PopupWidth - 20
                    Dim chartHeight As Integer
                    chartHeight = _PopupHeight - 40
                    _dgvPopupTable.Size = New Size(chartWidth, chartHeight)

                    Dim chart As GraphControl = _popupChart.GraphControl

                    chart = _popupChart.GraphControl
                    chart.Location = New Drawing.Point(CInt(_screenX - _PopupWidth / 2 + 10), CInt(_screenY - arrowLength - _PopupHeight / 2 + 35))
                    chart.Size = New Size(chartWidth, chartHeight)

                    ' In table mode the grid is refilled on every redraw from the metadata read
                    ' above.
                    If _SelectedPopup = My.Resources.ChartTableTitle Then
                        _dgvPopupTable.Visible = True
                        _PopupTable.UpdateData(_MetadatafieldList, valueList)
                    Else
                        _dgvPopupTable.Visible = False

                        If Not _popupChart Is Nothing Then
                            Dim chartLabel As String = ""
                            Dim dataFieldName As String = ""

                            ' Get the chart's data field name and its label from the list of fields of the chart for the selected popup
                            For Each field As cPopupFields In _TimeSeriesfieldList
                                If field.Label = _SelectedPopup Then
                                    chartLabel = field.Label
                                    dataFieldName = field.ValueFieldname
                                    Exit For
                                End If
                            Next

                            ' Update axes data
                            _popupChart.UpdateAxis(_DateFieldName, dataFieldName, "Date", chartLabel)
                            _popupChart.UpdateData(_ChartData)
                        End If

                        ' Update the title with the location name
                        Dim locationName As String
                        locationName = GetLocationName()

                        If locationName.Length > 0 Then
                            _popupChart.SetTitle(locationName)
                        End If

                        chart.Visible = True
                    End If

                End Using
            Else
                ' With no popup open, the overlay controls are hidden; each is checked for Nothing
                ' because a redraw can happen before Initialize has created them.
                If Not _cbPopup Is Nothing Then
                    _cbPopup.Visible = False
                End If

                If Not _label Is Nothing Then
                    _label.Visible = False
                End If

                If Not _popupChart Is Nothing Then
                    _popupChart.GraphControl.Visible = False
                End If
            End If

        Catch ex As Exception
            ' Report the exception to the listeners
            Dim sPopupException As New SpatialVisualizationException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            RaiseEvent SpatialVisualizationExceptionThrown(sPopupException)
        End Try
    End Sub

    ''' <summary>
    ''' Every click first closes the popup. Outside MapSelect mode it only hides the controls and
    ''' redraws; in select mode it tests shapes against the clicked point and reopens the popup on a
    ''' hit.
    ''' </summary>
    Private Sub OnMouseDownEvent(ByVal sender As Object, ByVal e As AxMapWinGIS._DMapEvents_MouseDownEvent)
        Try
            Dim tolerance As Double

            _visible = False

            _screenX = e.x
            _screenY = e.y

            If Not Me.map.CursorMode = MapControl.enumCursorMode.MapSelect Then
                SetControlsVisibility()

                Me._axMap.Redraw()
                Me._axMap.Refresh()

                Exit Sub
            End If

            If Not _ReprojectedShapefile Is Nothing Then
                ' _projX/_projY keep the clicked position, not the shape's, so the popup is
                ' anchored where the user clicked.
                _axMap.PixelToProj(_screenX, _screenY, _projX, _projY)

                Dim geomPoint As MapWinGIS.Point
                geomPoint = New MapWinGIS.Point()
                geomPoint.x = _projX
                geomPoint.y = _projY

                Dim pShape As Shape
                pShape = New Shape
                pShape.Create(MapWinGIS.ShpfileType.SHP_POINT)
                pShape.InsertPoint(geomPoint, 0)

                tolerance = 0

                Dim Extent As Extents
                Extent = _axMap.Extents

                ' Map units per screen pixel across the width; with an extent 10000 units wide
                ' shown in a 1000 pixel control this is 10, so point and line shapes get a
                ' tolerance of 100 units.
                Dim perPixel As Double = (Extent.xMax - Extent.xMin) / _axMap.Width

                ' Set tolerance based on shape type

                Select Case _ReprojectedShapefile.ShapefileType

                    Case ShpfileType.SHP_POINT, ShpfileType.SHP_POINTM, ShpfileType.SHP_POINTZ
                        tolerance = 10 * perPixel

                    Case ShpfileType.SHP_POLYLINE, ShpfileType.SHP_POLYLINEM, ShpfileType.SHP_POLYLINEZ
                        tolerance = 10 * perPixel

                    Case ShpfileType.SHP_POLYGON, ShpfileType.SHP_POLYGONM, ShpfileType.SHP_POLYGONZ
                        ' A zero tolerance means a polygon is hit only when its distance to the
                        ' click is 0, that is, when the click lies inside it or on its edge.
                        tolerance = 0

                End Select

                Dim iLocationIDIndex As Integer
                Dim iLocationID As Integer

                ' The first shape in index order that is within tolerance is taken, not
                ' necessarily the nearest one.
                For n As Integer = 0 To _ReprojectedShapefile.NumShapes - 1
                    Dim pTestShape As Shape
                    pTestShape = _ReprojectedShapefile.Shape(n)


                    If pTestShape.Distance(pShape) <= tolerance Then
                        _visible = True
                        _ShapeIndex = n
                        iLocationIDIndex = _ReprojectedShapefile.Table.FieldIndexByName("LocationID")

                        If iLocationIDIndex = -1 Then
                            MsgBox("The requested field does not exist in the shapefile")
                            _ReprojectedShapefile.Close()
                        End If

                        ' This LocationID keys both the metadata lookup in GetMetadata and the
                        ' time-series filter below.
                        _SelectedLocationID = CInt(_ReprojectedShapefile.CellValue(iLocationIDIndex, _ShapeIndex))

                        ' Without time-series data the shape is still selected, but _ChartData
                        ' keeps its previous contents.
                        If Me._dtTimeSeries Is Nothing Then
                            Exit For
                        End If

                        ' Get rows which correspond to the selected locationID

                        Dim timeSeriesView As DataView = _dtTimeSeries.DefaultView
                        timeSeriesView.RowFilter = "LocationID = " & _SelectedLocationID
                        _ChartData = timeSeriesView.ToTable()

                        Exit For ' We got the shape clicked
                    End If
                Next
            End If

            ' Redraw triggers OnDrawBackBuffer, which draws the popup when _visible is True and
            ' otherwise hides the controls.
            RaiseEvent MapControlPopupChanged(Me, Nothing)
            SetControlsVisibility()

            Me._axMap.Redraw()
            Me._axMap.Refresh()

        Catch ex As Exception
            ' Report the exception to the listeners
            Dim sPopupException As New SpatialVisualizationException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            RaiseEvent SpatialVisualizationExceptionThrown(sPopupException)
        End Try

    End Sub

    ''' <summary>
    ''' Makes the chosen item the current view and refreshes the chart before switching which
    ''' control is visible.
    ''' </summary>
    Private Sub OnComboboxChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Shows the selected popup according to the selected item of the combo box
        Try
            _SelectedPopup = CStr(_cbPopup.SelectedItem)
            UpdateChart()

            SetControlsVisibility()
            RaiseEvent MapControlPopupChanged(Me, Nothing)
        Catch ex As Exception
            ' Report the exception to the listeners
            Dim sPopupException As New SpatialVisualizationException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            RaiseEvent SpatialVisualizationExceptionThrown(sPopupException)
        End Try
    End Sub

    ''' <summary>
    ''' A closed popup hides all four controls; an open one shows the combo box and label plus the
    ''' grid for the table title, or the chart for any other choice.
    ''' </summary>
    Private Sub SetControlsVisibility()
        If _visible = False Then
            _popupChart.GraphControl.Visible = False
            _dgvPopupTable.Visible = False
            _cbPopup.Visible = False
            _label.Visible = False
            Exit Sub
        End If

        _cbPopup.Visible = True
        _label.Visible = True
        If _SelectedPopup = My.Resources.ChartTableTitle Then
            _popupChart.GraphControl.Visible = False
            _dgvPopupTable.Visible = True
        Else
            _popupChart.GraphControl.Visible = True
            _dgvPopupTable.Visible = False
        End If
    End Sub
End Class

''' <summary>
''' Shows the metadata of one location in a two-column Label/Value grid, binding a new DataTable on
''' each update.
''' </summary>
Public Class PopupTable
    Private _dvgTable As DataGridView = Nothing

    Public Sub New(ByRef dvgTable As DataGridView)
        _dvgTable = dvgTable
        Dim dt As New DataTable
        dt.Columns.Add("Label", Type.GetType("System.String"))
        dt.Columns.Add("Value", Type.GetType("System.String"))
        ' An empty two-column table is bound first so that Columns(0) and Columns(1) exist when
        ' FormatTable sets their sizing.
        _dvgTable.DataSource = dt
        Me.FormatTable()
    End Sub

    Public Sub FormatTable()
        'Cosmetic adjustments for the table
        _dvgTable.BackgroundColor = Color.White
        _dvgTable.BorderStyle = BorderStyle.Fixed3D
        _dvgTable.RowHeadersVisible = False
        _dvgTable.ReadOnly = True

        _dvgTable.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Sunken
        _dvgTable.AllowUserToAddRows = False
        _dvgTable.AllowUserToDeleteRows = False

        'make table's both column widths adjust to fill the available table width
        _dvgTable.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _dvgTable.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
    End Sub

    ''' <summary>
    ''' valueList is paired with the fields by index; a missing value shows as an empty cell.
    ''' </summary>
    Public Sub UpdateData(ByVal fieldList As List(Of cPopupFields), valueList As List(Of String))
        Dim dt As New DataTable
        dt.Columns.Add("Label", Type.GetType("System.String"))
        dt.Columns.Add("Value", Type.GetType("System.String"))
        Dim fieldName As String
        Dim fieldValue As String
        Dim r As DataRow = Nothing

        For index As Integer = 0 To fieldList.Count - 1
            r = dt.NewRow()
            fieldName = fieldList(index).Label
            ' With three fields and an empty value list, which GetMetadata returns when no
            ' metadata row matches, the grid shows the three labels with blank values.
            fieldValue = If(index < valueList.Count, valueList(index), "")
            r.Item("Label") = fieldName
            r.Item("Value") = fieldValue
            dt.Rows.Add(r)
        Next

        ' Binding a new table replaces all rows from the previous location in one step.
        _dvgTable.DataSource = dt
    End Sub
End Class

''' <summary>
''' Describes one popup field: the text shown to the user, the data column it reads, and for
''' time-series fields the chart type as an integer.
''' </summary>
Public Class cPopupFields
    Private _label As String
    Private _valueFieldname As String
    Private _popuptype As Integer = -1

    Public Property Label As String
        Get
            Return _label
        End Get
        Set(ByVal value As String)
            ' Label is write-once: the constructor sets it, and this setter only assigns while it
            ' is still Nothing, so a label given at construction cannot be replaced.
            If _label Is Nothing Then
                _label = value
            End If
        End Set
    End Property

    Public Property ValueFieldname As String
        Get
            Return _valueFieldname
        End Get
        Set(ByVal value As String)
            ' Follows the same write-once rule as Label.
            If _valueFieldname Is Nothing Then
                _valueFieldname = value
            End If
        End Set
    End Property

    Public Property PopupType As Integer
        Get
            Return _popuptype
        End Get
        Set(ByVal value As Integer)
            _popuptype = value
        End Set
    End Property

    Public Sub New(ByVal sLabel As String, ByVal svalueFieldName As String, ByVal iPopupType As Integer)
        _label = sLabel
        _valueFieldname = svalueFieldName
        _popuptype = iPopupType
    End Sub

End Class


''' <summary>
''' Code in this file writes MapWinGIS.Shapefile in full wherever it means the library type rather
''' than this class.
''' </summary>
Public Class Shapefile
    Private _ShapefilePath As String

    Public Sub New(ByVal ShapefilePath As String)
        _ShapefilePath = ShapefilePath
    End Sub

    ' Creates the appropiate ILayer class depending of the data type of the shapefile
    Public Function CreateLayer(ByVal dt As DataTable, ByVal pRenderer As IRenderer) As ILayer
        Dim pShapefile As ShapefileClass = New MapWinGIS.ShapefileClass

        pShapefile.Open(_ShapefilePath, Nothing)
        Dim shpType As ShpfileType = pShapefile.ShapefileType
        pShapefile.Close()

        Select Case shpType
            Case ShpfileType.SHP_POINT, ShpfileType.SHP_POINTM, ShpfileType.SHP_POINTZ
                Return New PointLayer(_ShapefilePath, dt, pRenderer)
            Case ShpfileType.SHP_POLYLINE, ShpfileType.SHP_POLYLINEM, ShpfileType.SHP_POLYLINEZ
                Return New PolylineLayer(_ShapefilePath, dt, pRenderer)
            Case ShpfileType.SHP_POLYGON, ShpfileType.SHP_POLYGONM, ShpfileType.SHP_POLYGONZ
                Return New PolygonLayer(_ShapefilePath, dt, pRenderer)
        End Select

        Return Nothing
    End Function

End Class
