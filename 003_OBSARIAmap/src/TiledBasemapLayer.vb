Imports MapWinGIS

''' <summary>
''' This class is a normal layer enabled with the web tile plugin to enable fast rendering with minimal bandwidth
''' </summary>
Public Class TiledBasemapLayer : Implements ILayer

    Private _map As MapControl = Nothing
    Private _axMap As AxMapWinGIS.AxMap
    Private _CacheFolder As String
    Public Property ReportLocationIDFieldName() As String = "LocationID" Implements ILayer.ReportLocationIDFieldName
    Public Property SpatialFeaturesLocationIDFieldName As String = "LocationID" Implements ILayer.SpatialFeaturesLocationIDFieldName
    Public Property DateFieldName As String = "Date" Implements ILayer.DateFieldName
    Private _CurrentDate As Date
    Private _ServerUrl As String
    Private _TileManager As TileManager
    Private _HandleList As New List(Of Integer)
    Private _Transparency As Integer = 0
    Private _TilesInUse As New List(Of String)
    Private _CacheManager As CacheManager

    Public Property map() As MapControl Implements ILayer.map
        Get
            Return _map
        End Get
        Set(ByVal value As MapControl)
            ' Only the first map assigned is kept and initialized; later assignments are
            ' ignored, so handlers are never attached twice.
            If _map Is Nothing Then
                _map = value
                _axMap = _map.AxMap
                Initialize()
            End If
        End Set
    End Property

    Public Property CurrentDate() As Date Implements ILayer.CurrentDate
        Get
            Return _CurrentDate
        End Get
        Set(ByVal value As Date)
            _CurrentDate = value
        End Set
    End Property

    ''' <summary>
    ''' The URL of the tile server (WCSMapServer)
    ''' </summary>
    Public Property TileServerURL() As String
        Get
            Return _ServerUrl
        End Get
        Set(ByVal value As String)
            _ServerUrl = value
        End Set
    End Property

    ''' <summary>
    ''' The destination map service cache folder where tiles will be stored
    ''' </summary>
    Public Property CacheFolder() As String
        Get
            Return _CacheFolder
        End Get
        Set(ByVal value As String)
            _CacheFolder = value
        End Set
    End Property

    Public Property Transparency() As Integer
        Get
            Return _Transparency
        End Get
        Set(ByVal value As Integer)
            _Transparency = value
        End Set
    End Property

    Public Sub New(ByVal serverurl As String, ByVal folder As String, ByRef CacheManager As CacheManager)
        _ServerUrl = serverurl
        _CacheFolder = folder
        _CacheManager = CacheManager
        ' This is the same list that RemoveAllTiles clears and AddTile fills as tiles are
        ' shown.
        _CacheManager.SetTilesInUse(_TilesInUse)
    End Sub

    ''' <summary>
    ''' Initializes the tile server connection and the map event handlers
    ''' </summary>
    Public Sub Initialize()
        ' The tile manager must exist before its TileRequestDone handler can be attached
        ' below.
        InitializeTileServer()
        AddHandler _TileManager.TileRequestDone, AddressOf OnTileRequestDoneThreadsafe
        _axMap.ZoomPercent = 0.6 'for search tile size
        RequestAllVisibleTiles()
        'Must add movement handler after request to limit calls
        AddHandler _axMap.ExtentsChanged, AddressOf OnExtentsChanged
        AddHandler _axMap.SizeChanged, AddressOf OnSizeChanged
    End Sub

    ''' <summary>
    ''' Initializes the connection to the web tile server
    ''' </summary>
    Public Sub InitializeTileServer()
        ' The first call creates the manager, and Initialize then requests tiles. Later calls
        ' reuse it with the current URL and folder and request the visible tiles themselves.
        If _TileManager Is Nothing Then
            _TileManager = New TileManager(_ServerUrl, _CacheFolder)
            AddHandler _TileManager.SpatialVisualizationExceptionThrown, AddressOf OnSpatialVisualizationExceptionThrown
        Else
            _TileManager.ServerURL = _ServerUrl
            _TileManager.CacheFolder = _CacheFolder
            _TileManager.Initialize()
            'Refresh the extents
            RequestAllVisibleTiles()
        End If
    End Sub

    Private Sub RequestAllVisibleTiles()

        ' Map events and tile completions can arrive after the map is disposed, so no request
        ' is made then.
        If map.IsDisposed Then Exit Sub

        Dim extents As MapWinGIS.Extents = _axMap.Extents
        ' The map extents are copied into the Extent type that GetTileList takes.
        Dim bounds As New Extent(extents.xMin, extents.yMin, extents.xMax, extents.yMax)

        'get tile list in current bounds
        Dim oTiles As List(Of cTile) = _TileManager.GetTileList(_axMap.CurrentScale, bounds)

        _TileManager.RequestAllTiles(oTiles)

    End Sub

    Private Sub RemoveAllTiles()

        ' The handler is detached while layers are removed so the removal cannot start a new
        ' tile request. Finally reattaches it even if RemoveLayer throws.
        RemoveHandler _axMap.ExtentsChanged, AddressOf OnExtentsChanged
        Try

            For Each h In _HandleList
                _axMap.RemoveLayer(h)
            Next
            _HandleList.Clear()
            _TilesInUse.Clear()

        Finally

            AddHandler _axMap.ExtentsChanged, AddressOf OnExtentsChanged

        End Try

    End Sub

    Private Sub AddTile(ByVal oTile As cTile)

        Dim Image As New MapWinGIS.Image
        Dim bOK As Boolean
        Dim layerhandle As Integer

        bOK = Image.Open(oTile.ImageFile, ImageType.USE_FILE_EXTENSION, False, Nothing)
        If Not bOK Then Exit Sub

        'add the image to the map
        layerhandle = _axMap.AddLayer(Image, True)
        ' Tiles are moved to the bottom so data layers stay drawn above the basemap.
        _axMap.MoveLayerBottom(layerhandle)

        ' VB "/" gives a Double, so Transparency 30 yields 1 - 0.3 = 0.7, and Transparency 0
        ' yields 1.
        Image.TransparencyPercent = 1 - (Transparency / 100)
        ' The handle and the file are recorded together so RemoveAllTiles can take both away.
        _HandleList.Add(layerhandle)
        _TilesInUse.Add(oTile.ImageFile)

    End Sub

    ''' <summary>
    ''' Raised when an error occurs while requesting or displaying tiles.
    ''' </summary>
    Public Event SpatialVisualizationExceptionThrown(ByVal spex As SpatialVisualizationException) Implements ILayer.SpatialVisualizationExceptionThrown

    Private Sub OnSpatialVisualizationExceptionThrown(ByVal spex As SpatialVisualizationException)
        RaiseEvent SpatialVisualizationExceptionThrown(spex)
    End Sub

    Private Sub OnExtentsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim tileScale As Double = _TileManager.GetNearestScale(_axMap.CurrentScale)
            ' Scales within 0.001 count as equal, so rounding drift after snapping does not
            ' snap the scale again.
            If Not Math.Abs(_axMap.CurrentScale - tileScale) < 0.001 Then
                'need to refresh map, letting next Map scroll event refresh to a new tile
                'prevent extraneous tile requests
                _axMap.CurrentScale = tileScale
            Else
                RequestAllVisibleTiles()
            End If
        Catch ex As Exception
            ' Errors go out through the event instead of being thrown, because this runs
            ' inside a map event handler.
            RaiseEvent SpatialVisualizationExceptionThrown(New SpatialVisualizationException(ex, _
                    System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                    System.Reflection.MethodBase.GetCurrentMethod().Name))
        End Try
    End Sub

    Private Sub OnSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            RequestAllVisibleTiles()
        Catch ex As Exception
            RaiseEvent SpatialVisualizationExceptionThrown(New SpatialVisualizationException(ex, _
                    System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                    System.Reflection.MethodBase.GetCurrentMethod().Name))
        End Try
    End Sub

    Private Delegate Sub OnTileDownloadedAsyncDelegate(ByVal oTile As cTile)
    Private Delegate Sub OnTileRequestDoneAsyncDelegate(ByVal oTileRequest As List(Of cTile))

    Private Sub OnTileRequestDoneThreadsafe(ByVal sender As Object, ByVal e As EventArgs)

        'This is the TileManager firing the event
        Try
            ' The TileManager passes the finished tile list as the sender, not in e.
            Dim oTileRequest As List(Of cTile) = sender
            Dim onTileRequestDone As New OnTileRequestDoneAsyncDelegate(AddressOf OnTileRequestDoneAsync)

            'Hand the request over to the map's UI thread, as this may be called from a download thread.
            'Skipped once the map has been disposed.
            If map.IsDisposed = False Then map.BeginInvoke(onTileRequestDone, New Object() {oTileRequest})

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Each completed request rebuilds every tile layer from scratch instead of adding only new
    ''' tiles.
    ''' </summary>
    Public Sub OnTileRequestDoneAsync(ByVal oTileRequest As List(Of cTile))

        'checks if any tiles were missed
        Try

            Dim doRetry As Boolean = False
            Dim oTile As cTile

            RemoveAllTiles()
            'RemoveAllTiles re-adds this handler, so remove it again in case an extents changed event comes in during the Tile adding process
            RemoveHandler _axMap.ExtentsChanged, AddressOf OnExtentsChanged
            'add all existing tiles to the map
            For Each oTile In oTileRequest
                ' A tile is shown only when both its image and its world file exist; a tile
                ' with just one of them counts as missing.
                If System.IO.File.Exists(oTile.ImageFile) And System.IO.File.Exists(oTile.WorldFile) Then
                    AddTile(oTile)
                Else
                    'not all tiles are available yet, so request them again
                    doRetry = True
                End If
            Next

            ' The refresh comes before any retry so the tiles already present are drawn
            ' immediately.
            _axMap.Refresh()

            If doRetry Then
                ' The whole list is requested again, tiles already shown included, and each
                ' completion rebuilds the layers until every tile has both files.
                _TileManager.RequestAllTiles(oTileRequest)
            End If

            AddHandler _axMap.ExtentsChanged, AddressOf OnExtentsChanged

        Catch ex As Exception
            RemoveHandler _axMap.ExtentsChanged, AddressOf OnExtentsChanged
            AddHandler _axMap.ExtentsChanged, AddressOf OnExtentsChanged
            RaiseEvent SpatialVisualizationExceptionThrown(New SpatialVisualizationException(ex, _
                    System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, _
                    System.Reflection.MethodBase.GetCurrentMethod().Name))
        End Try

    End Sub

End Class
