' Downloads map tiles from a tiled map server into a disk cache and reports when each requested
' set of tiles is ready. TileManager reads the server's level-of-detail table and tile origin. It
' turns a map scale and extent into a grid of cTile addresses and hands tiles not yet cached to
' one TileServer shared by all managers. The server starts a background TileDownloadRequest for
' each tile position and level not already in progress, and forwards each finished download as a
' TileDownloaded event. Each manager then marks matching tiles in its pending lists as available
' and raises TileRequestDone for every list whose tiles are all available.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading


Public Class TileManager
    Private _ServerURL As String
    Private _CacheFolder As String
    ''' <summary>
    ''' Levels in the order the server lists them; GetNearestZoomLevel expects them ordered by
    ''' decreasing scale.
    ''' </summary>
    Private _Zoomlevels As New List(Of Zoomlevels)
    ''' <summary>
    ''' Map coordinates of the top-left corner of the tile grid; columns count rightward and rows
    ''' downward from it.
    ''' </summary>
    Private _OriginX As Double
    Private _OriginY As Double

    ''' <summary>
    ''' Tile lists handed to RequestAllTiles that still have unavailable tiles; also the lock object
    ''' shared with the download callbacks.
    ''' </summary>
    Private _TileListRequests As New List(Of List(Of cTile))
    ''' <summary>
    ''' Shared by every TileManager, so the in-progress check in TileServer spans all managers.
    ''' </summary>
    Private Shared _TileServer As TileServer

    ''' <summary>
    ''' Raised with the cTile as sender: on the caller's thread for a cached tile, on a download
    ''' thread for a fetched one.
    ''' </summary>
    Public Event TileDownloaded As EventHandler
    ''' <summary>
    ''' Raised with the completed List(Of cTile) as sender, while the pending-list lock is held.
    ''' </summary>
    Public Event TileRequestDone As EventHandler
    Public Event SpatialVisualizationExceptionThrown(ByVal exception As SpatialVisualizationException)

    Public Property ServerURL() As String
        Get
            Return _ServerURL
        End Get
        Set(ByVal value As String)
            _ServerURL = value
        End Set
    End Property

    Public Property CacheFolder() As String
        Get
            Return _CacheFolder
        End Get
        Set(ByVal value As String)
            _CacheFolder = value
        End Set
    End Property

    Public Sub New(ByVal serverurl As String, ByVal CacheFolder As String)

        _ServerURL = serverurl
        _CacheFolder = CacheFolder

        ' Only the manager that creates the server forwards its exception events. Every manager
        ' subscribes to TileDownloaded below, so each one hears every finished download.
        If (_TileServer Is Nothing) Then
            _TileServer = New TileServer
            AddHandler _TileServer.SpatialVisualizationExceptionThrown, AddressOf OnSpatialVisualizationExceptionThrown
        End If
        AddHandler _TileServer.TileDownloaded, AddressOf OnTileDownloaded

        ' The settings request runs synchronously, so a network or HTTP failure propagates out of
        ' the constructor.
        GetServerSettings()

    End Sub

    Public Sub Initialize()
        GetServerSettings()
    End Sub

    Private Sub GetServerSettings()
        ParseServerSettings(Me.RequestServerSettings())

    End Sub

    Private Function RequestServerSettings() As String
        Dim sr As StreamReader = Nothing
        Dim req As HttpWebRequest
        Dim resp As WebResponse = Nothing

        Const f As String = "?f=json"
        ' The query is appended directly to ServerURL, and the server is expected to answer with
        ' its description as JSON text.
        Dim url As String = _ServerURL & f

        req = CType(WebRequest.Create(url), HttpWebRequest)
        ' Setting no proxy makes the request skip the system default proxy and go straight to the
        ' server.
        req.Proxy = Nothing

        resp = req.GetResponse()
        sr = New StreamReader(resp.GetResponseStream)
        Dim s As String = sr.ReadToEnd
        ' Closing the response hands its connection back; an open one holds one of the few
        ' connections allowed to the tile server, and later requests wait for it.
        resp.Close()
        Return s
    End Function

    Private Sub ParseServerSettings(ByVal ServerSettingsString As String)

        ' The greedy pattern spans from the "lods" key to the last closing bracket in the text,
        ' which takes in the whole level array.
        Dim rgx As New Regex("""lods"":.*\[.*\]", RegexOptions.Singleline)
        Dim m As Match = rgx.Match(ServerSettingsString)
        Dim lods As String = m.Value

        ' Each match is one level object whose keys appear in the order level, resolution, scale;
        ' objects with another key order are skipped.
        Dim rgx2 As New Regex("{.*?""level"":.*?,.*?""resolution"":.*?,.*?""scale"":.*?}", RegexOptions.Singleline)
        Dim m2 As MatchCollection = rgx2.Matches(lods)

        For i As Integer = 0 To m2.Count - 1
            Dim lodstr As String = m2(i).Value
            ' Each lazy group stops at the next comma or brace, so
            ' {"level":2,"resolution":0.5,"scale":1000} yields 2, 0.5 and 1000.
            Dim rgx5 As New Regex("{.*?""level"":(.*?),.*?""resolution"":(.*?),.*?""scale"":(.*?)}", RegexOptions.Singleline)
            Dim m5 As Match = rgx5.Match(lodstr)

            Dim level As Integer = CType(m5.Groups(1).Value, Integer)
            ' The invariant culture reads a period as the decimal separator whatever the machine's
            ' locale.
            Dim resolution As Double = Double.Parse(m5.Groups(2).Value, System.Globalization.CultureInfo.InvariantCulture)
            Dim scale As Double = Double.Parse(m5.Groups(3).Value, System.Globalization.CultureInfo.InvariantCulture)

            Dim zl As New Zoomlevels(level, resolution, scale)
            _Zoomlevels.Add(zl)

        Next

        ' Reads x and y from the origin object, x first; "origin":{"x":-100,"y":100} gives -100
        ' and 100.
        Dim rgx3 As New Regex("""origin"":.*?""x"":(.*?),.*?""y"":(.*?)}", RegexOptions.Singleline)
        Dim m3 As Match = rgx3.Match(ServerSettingsString)

        _OriginX = Double.Parse(m3.Groups(1).Value, System.Globalization.CultureInfo.InvariantCulture)
        _OriginY = Double.Parse(m3.Groups(2).Value, System.Globalization.CultureInfo.InvariantCulture)

    End Sub

    Public Sub RequestAllTiles(ByVal TileList As List(Of cTile))
        ' Download threads mark tiles and complete lists under the same lock, so none finishes
        ' unheard between its start and its list's registration below.
        SyncLock _TileListRequests

            For Each tile As cTile In TileList

                ' The URL path is level/row/column, appended to ServerURL with no separator added.
                Dim turl As String = _ServerURL & "tile/" &
                    CType(tile.ZoomLevel, String) & "/" & CType(tile.TileY, String) & "/" & CType(tile.TileX, String)

                ' Cache names use the same level_row_column key, so every manager with the same
                ' cache folder shares the files.
                Dim ttilef As String = Path.Combine(_CacheFolder,
                                                    CType(tile.ZoomLevel, String) & "_" & CType(tile.TileY, String) & "_" & CType(tile.TileX, String) & ".png")

                Dim twf As String = Path.Combine(_CacheFolder,
                                                 CType(tile.ZoomLevel, String) & "_" & CType(tile.TileY, String) & "_" & CType(tile.TileX, String) & ".pgw")

                tile.ImageFile = ttilef
                tile.WorldFile = twf
                tile.TileRequest = turl

                ' A tile counts as cached only when both the image and its world file exist.
                If File.Exists(tile.ImageFile) And File.Exists(tile.WorldFile) Then
                    RaiseEvent TileDownloaded(tile, Nothing)
                    tile.Available = True
                Else
                    ' Not available until downloaded, also when a list comes back for a missing file.
                    tile.Available = False
                    ' The download runs on another thread; the world file is written here at once,
                    ' since it depends only on the tile address and the origin.
                    _TileServer.DownloadTileAsync(tile)
                    WriteWorldFile(tile)
                End If

            Next

            ' Registering the list and checking it at once reports a list whose tiles were all
            ' cached, or an empty list, without waiting for a download.
            _TileListRequests.Add(TileList)
            CheckForCompletedTileRequests()

        End SyncLock

    End Sub

    Public Function GetTileList(ByVal MapScale As Double, ByVal oExtent As Extent) As List(Of cTile)

        ' Both corners use the same MapScale, so they resolve to the same level and resolution.
        Dim topleft As cTile = CalculateTile(MapScale, oExtent.MinX, oExtent.MaxY)
        Dim bottomright As cTile = CalculateTile(MapScale, oExtent.MaxX, oExtent.MinY)

        Dim TileList As New List(Of cTile)


        ' Columns form the outer loop and rows the inner one; corners at (2,1) and (3,2) give
        ' (2,1), (2,2), (3,1), (3,2). If a corner index is below the other, that range yields no
        ' tiles.
        For x As Integer = topleft.TileX To bottomright.TileX
            For y As Integer = topleft.TileY To bottomright.TileY

                Dim newtile As New cTile(topleft.Resolution, topleft.ZoomLevel, x, y)
                TileList.Add(newtile)

            Next
        Next

        Return TileList

    End Function

    Public Function GetNearestScale(ByVal MapScale As Double) As Double

        Dim oZoomlevel As Zoomlevels = Me.GetNearestZoomLevel(MapScale)
        Return oZoomlevel.Scale

    End Function

    ''' <summary>
    ''' Picks the level whose scale is closest to MapScale. It returns Nothing when no levels were
    ''' read.
    ''' </summary>
    Public Function GetNearestZoomLevel(ByVal MapScale As Double) As Zoomlevels

        Dim oZoomlevel As Zoomlevels = Nothing
        Dim i As Integer
        ' Stops at the first level whose scale is not above MapScale. When none qualifies, the
        ' loop ends with i equal to Count and the last level is compared with itself.
        For i = 0 To _Zoomlevels.Count - 1
            oZoomlevel = _Zoomlevels(i)
            If oZoomlevel.Scale <= MapScale Then Exit For
        Next

        ' A MapScale at or above the first, largest scale maps to that first level; with scales
        ' 8000, 4000, 2000 a MapScale of 9000 gives 8000.
        If i = 0 Then Return oZoomlevel

        ' Compares the level found with the next larger one: MapScale 2500 gives 2000, while 3000
        ' ties between 2000 and 4000 and takes 4000.
        If Math.Abs(MapScale - oZoomlevel.Scale) < Math.Abs(MapScale - _Zoomlevels(i - 1).Scale) Then
            Return oZoomlevel
        Else
            Return _Zoomlevels(i - 1)
        End If

    End Function

    Private Function CalculateTile(ByVal MapScale, ByVal ProjX, ByVal ProjY) As cTile

        Dim zoomlevel As Zoomlevels = GetNearestZoomLevel(MapScale)
        Dim resolution As Double = zoomlevel.Resolution

        ' A tile is 256 pixels square, so at resolution 2 it spans 512 map units.
        Dim dxGrid0 As Double = 256.0 * resolution
        Dim dyGrid0 As Double = 256.0 * resolution

        Dim IntX As Integer = Math.Floor((ProjX - _OriginX) / dxGrid0)
        ' Rows count down from the origin. With origin (-100, 100) and span 512, point (1000,
        ' -500) gives column floor(1100/512) = 2 and row floor(600/512) = 1.
        Dim IntY As Integer = Math.Floor((_OriginY - ProjY) / dyGrid0)

        Return New cTile(zoomlevel.Resolution, zoomlevel.level, IntX, IntY)

    End Function

    Private Sub CheckForCompletedTileRequests()

        ' Walks backward so removing a completed list does not shift lists not yet visited.
        For i As Integer = _TileListRequests.Count - 1 To 0 Step -1
            Dim TileRequestList As List(Of cTile) = _TileListRequests(i)
            Dim Completed As Boolean = True
            For Each Tile As cTile In TileRequestList
                If Not Tile.Available Then
                    Completed = False
                    Exit For
                End If
            Next
            ' A list is complete when every tile is available, and it is reported once because it
            ' is removed first.
            If Completed Then
                _TileListRequests.Remove(TileRequestList)
                RaiseEvent TileRequestDone(TileRequestList, Nothing)
            End If
        Next

    End Sub

    Public Sub WriteWorldFile(ByVal oTile As cTile)

        Dim wf As String = Path.Combine(_CacheFolder,
                                        CType(oTile.ZoomLevel, String) & "_" & CType(oTile.TileY, String) & "_" & CType(oTile.TileX, String) & ".pgw")

        ' An existing world file is kept as it is, so the same tile address always reuses it.
        If File.Exists(wf) Then Exit Sub

        Const sFormat As String = "0.00000000000000000"
        Dim resolution As Double = oTile.Resolution
        ' Top-left corner of the tile: with origin (-100, 100), resolution 2, column 3 and row 1,
        ' dX = -100 + 1536 = 1436 and dY = 100 - 512 = -412.
        Dim dX As Double = _OriginX + oTile.TileX * 256 * resolution
        Dim dY As Double = _OriginY - oTile.TileY * 256 * resolution

        Dim SW As StreamWriter = New StreamWriter(wf)
        If SW IsNot Nothing Then
            With SW
                ' Write to file
                .WriteLine(resolution.ToString(sFormat, System.Globalization.CultureInfo.InvariantCulture))
                ' The pattern text itself reads as zero, so it serves as each rotation term.
                .WriteLine(sFormat)
                .WriteLine(sFormat)
                .WriteLine((-resolution).ToString(sFormat, System.Globalization.CultureInfo.InvariantCulture))
                .WriteLine(dX.ToString(sFormat, System.Globalization.CultureInfo.InvariantCulture))
                .WriteLine(dY.ToString(sFormat, System.Globalization.CultureInfo.InvariantCulture))
                ' Close stream
                .Close()
            End With
        End If

    End Sub

    Private Sub OnSpatialVisualizationExceptionThrown(ByVal spex As SpatialVisualizationException)
        RaiseEvent SpatialVisualizationExceptionThrown(spex)
    End Sub

    ''' <summary>
    ''' Matches by position and level rather than by object, because the downloaded cTile may be a
    ''' copy from another list or another manager.
    ''' </summary>
    Public Sub OnTileDownloaded(ByVal sender As Object, ByVal e As EventArgs)

        Try
            Dim Tile As cTile = CType(sender, cTile)

            SyncLock _TileListRequests
                For Each ff In _TileListRequests
                    For Each t In ff
                        If t.TileX = Tile.TileX And t.TileY = Tile.TileY And t.ZoomLevel = Tile.ZoomLevel Then
                            t.Available = True
                        End If
                    Next
                Next

                ' Raised for every tile the shared server finishes, including tiles from other
                ' managers' requests.
                RaiseEvent TileDownloaded(Tile, Nothing)
                CheckForCompletedTileRequests()
            End SyncLock

        Catch ex As Exception
            Dim spatialVisEx As New SpatialVisualizationException(ex, MethodBase.GetCurrentMethod().DeclaringType.FullName, MethodBase.GetCurrentMethod().Name)
            RaiseEvent SpatialVisualizationExceptionThrown(spatialVisEx)
        End Try

    End Sub

End Class

''' <summary>
''' One level of detail from the server: its level number, its resolution in map units per pixel
''' (the unit used for the tile span) and its scale.
''' </summary>
Public Class Zoomlevels
    Private _level As Integer
    Private _resolution As Double
    Private _scale As Double

    Public Sub New(ByVal level As Integer, ByVal resolution As Double, ByVal scale As Double)
        _level = level
        _resolution = resolution
        _scale = scale
    End Sub

    Public Property level() As Integer
        Get
            Return _level
        End Get
        Set(ByVal value As Integer)
            _level = value
        End Set
    End Property

    Public Property Resolution() As Double
        Get
            Return _resolution
        End Get
        Set(ByVal value As Double)
            _resolution = value
        End Set
    End Property

    Public Property Scale() As Double
        Get
            Return _scale
        End Get
        Set(ByVal value As Double)
            _scale = value
        End Set
    End Property

End Class

''' <summary>
''' One tile address (column, row, level) with its resolution, its cache file paths, its request URL
''' and an availability flag.
''' </summary>
Public Class cTile

    Private _TileX, _TileY As Integer
    Private _zoomlevel As Integer
    Private _resolution As Double
    Private _imagefile As String
    Private _worldfile As String
    Private _TileRequest As String
    ''' <summary>
    ''' Set by RequestAllTiles for cached tiles and by OnTileDownloaded on a download thread.
    ''' </summary>
    Private _Available As Boolean = False

    Public Property Available() As Boolean
        Get
            Return _Available
        End Get
        Set(ByVal value As Boolean)
            _Available = value
        End Set
    End Property

    Public Property ImageFile() As String
        Get
            Return _imagefile
        End Get
        Set(ByVal value As String)
            _imagefile = value
        End Set
    End Property

    Public Property WorldFile() As String
        Get
            Return _worldfile
        End Get
        Set(ByVal value As String)
            _worldfile = value
        End Set
    End Property

    Public Property TileRequest() As String
        Get
            Return _TileRequest
        End Get
        Set(ByVal value As String)
            _TileRequest = value
        End Set
    End Property

    Public ReadOnly Property TileX() As Integer
        Get
            Return _TileX
        End Get
    End Property

    Public ReadOnly Property TileY() As Integer
        Get
            Return _TileY
        End Get
    End Property

    Public ReadOnly Property ZoomLevel() As Integer
        Get
            Return _zoomlevel
        End Get
    End Property

    Public ReadOnly Property Resolution() As Double
        Get
            Return _resolution
        End Get
    End Property

    Public Sub New(ByVal resolution As Double, ByVal zoomlevel As Integer, ByVal TileX As Integer, ByVal TileY As Integer)

        _resolution = resolution
        _zoomlevel = zoomlevel
        _TileX = TileX
        _TileY = TileY

    End Sub

End Class


''' <summary>
''' Downloads one tile's image on its own thread and raises TileDownloadDone, or the exception event
''' if anything fails.
''' </summary>
Public Class TileDownloadRequest

    Private _outputfile As String
    Private _url As String
    Private _Tile As cTile
    Public Event TileDownloadDone As EventHandler
    Public Event SpatialVisualizationExceptionThrown(ByVal exception As SpatialVisualizationException)

    Public Property outputfile() As String
        Get
            Return _outputfile
        End Get
        Set(ByVal value As String)
            _outputfile = value
        End Set
    End Property

    Public ReadOnly Property Tile() As cTile
        Get
            Return _Tile
        End Get
    End Property

    Public Sub New(ByVal oTile As cTile)

        ' The output path and URL are taken from the tile as it is now, so RequestAllTiles must
        ' set them before the download is created.
        Me._outputfile = oTile.ImageFile
        Me._url = oTile.TileRequest
        Me._Tile = oTile

    End Sub

    ''' <summary>
    ''' Starts the download thread, once the caller has attached its handlers (a download started
    ''' earlier could finish unheard). It is a background thread, so it does not keep the process alive.
    ''' </summary>
    Public Sub Start()
        Dim oThread As New Thread(AddressOf DownloadThread)
        oThread.IsBackground = True
        oThread.Start()
    End Sub

    Private Sub OnDownloadFinished()

        RaiseEvent TileDownloadDone(Me, Nothing)

    End Sub

    Public Sub DownloadThread()

        Try
            Dim responseStream As System.IO.Stream = Nothing
            Dim outStream As FileStream = Nothing
            Dim response As WebResponse = Nothing

            ' The buffer caps the size of each read, not of the file; the loop below keeps reading
            ' until the stream ends.
            Const BUFFER_SIZE As Long = 128 * 1024 'Max size
            Dim buffer As Byte() = New Byte(BUFFER_SIZE - 1) {} 'Buffer

            Dim req As HttpWebRequest = CType(WebRequest.Create(_Tile.TileRequest), HttpWebRequest)
            req.Proxy = Nothing
            response = req.GetResponse()
            responseStream = response.GetResponseStream

            If responseStream IsNot Nothing Then

                'Check if file exists (if not: download)
                If File.Exists(_Tile.ImageFile) = False Then

                    ' Create replaces any partial file, because the existence check above only
                    ' lets the download through when no file is there.
                    outStream = New FileStream(_Tile.ImageFile, FileMode.Create)

                    If outStream IsNot Nothing Then

                        'Download to disk, buffer per buffer
                        While (True)
                            ' A read of zero bytes marks the end of the response stream.
                            Dim bytesRead As Long = responseStream.Read(buffer, 0, BUFFER_SIZE)
                            If bytesRead = 0 Then Exit While
                            outStream.Write(buffer, 0, bytesRead)
                        End While

                    End If

                End If

            End If

            If responseStream IsNot Nothing = True Then
                Try
                    responseStream.Close()
                Catch ex As Exception
                End Try
            End If
            If outStream IsNot Nothing = True Then
                Try
                    outStream.Close()
                Catch ex As Exception
                End Try
            End If
            If response IsNot Nothing = True Then
                Try
                    response.Close()
                Catch ex As Exception
                End Try
            End If

            ' Reached only when no exception occurred. After a failure only the exception event is
            ' raised, and the server's handler takes the tile off the shared in-progress list.
            OnDownloadFinished()

        Catch ex As Exception
            Dim spatialVisEx As New SpatialVisualizationException(ex, MethodBase.GetCurrentMethod().DeclaringType.FullName, MethodBase.GetCurrentMethod().Name)
            RaiseEvent SpatialVisualizationExceptionThrown(spatialVisEx)
        End Try

    End Sub

End Class

Public Class TileRequest
    'Class contains request for a list of tiles. 
    Private _TileList As List(Of cTile)
    Public Property TileList() As List(Of cTile)
        Get
            Return Me._TileList
        End Get
        Set(ByVal value As List(Of cTile))
            Me._TileList = value
        End Set
    End Property

    Public Sub New(ByVal TileList As List(Of cTile))
        Me._TileList = TileList
    End Sub

End Class

''' <summary>
''' Starts tile downloads without duplicating work that is already in progress and forwards each
''' finished download as TileDownloaded.
''' </summary>
Public Class TileServer
    Public Event SpatialVisualizationExceptionThrown(ByVal exception As SpatialVisualizationException)
    Public Event TileDownloaded As EventHandler

    ''' <summary>
    ''' Shared by every server instance and every download thread; the first constructor creates it.
    ''' </summary>
    Private Shared _TilesProcessing As List(Of cTile) = Nothing

    Private Sub OnSpatialVisualizationExceptionThrown(ByVal spex As SpatialVisualizationException)
        RaiseEvent SpatialVisualizationExceptionThrown(spex)
    End Sub

    Public Sub New()
        If _TilesProcessing Is Nothing Then
            _TilesProcessing = New List(Of cTile)
        End If
    End Sub

    Public Sub DownloadTileAsync(ByRef oTile As cTile)

        ' While a tile with the same position and level is in progress, no second download starts.
        ' The caller's copy is marked when the first one finishes. The list is shared with the
        ' download threads, hence the lock.
        SyncLock _TilesProcessing
            For i As Integer = _TilesProcessing.Count - 1 To 0 Step -1
                Dim cT As cTile = _TilesProcessing(i)
                If cT.TileX = oTile.TileX And cT.TileY = oTile.TileY And cT.ZoomLevel = oTile.ZoomLevel Then
                    Exit Sub
                End If
            Next

            _TilesProcessing.Add(oTile)
        End SyncLock
        Dim cr As New TileDownloadRequest(oTile)
        AddHandler cr.SpatialVisualizationExceptionThrown, AddressOf OnSpatialVisualizationExceptionThrown
        AddHandler cr.TileDownloadDone, AddressOf OnTileDownloaded
        ' A failed download leaves the in-progress list, so a later request fetches the tile again.
        AddHandler cr.SpatialVisualizationExceptionThrown, Sub(spex)
                                                             SyncLock _TilesProcessing
                                                                 _TilesProcessing.Remove(cr.Tile)
                                                             End SyncLock
                                                         End Sub
        cr.Start()

    End Sub

    Public Sub OnTileDownloaded(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Dim cr As TileDownloadRequest = CType(sender, TileDownloadRequest)
            Dim ImageFile As String = cr.outputfile

            Dim Tile = cr.Tile

            SyncLock _TilesProcessing
                ' Walks backward so removals do not skip entries, and removes every entry with the
                ' same position and level.
                For cTiled As Integer = _TilesProcessing.Count - 1 To 0 Step -1

                    Dim t As cTile = _TilesProcessing(cTiled)

                    If t.TileX = Tile.TileX And t.TileY = Tile.TileY And t.ZoomLevel = Tile.ZoomLevel Then
                        _TilesProcessing.Remove(t)
                    End If

                Next
            End SyncLock

            ' The in-progress lock is released before raising, so a manager taking its own lock in
            ' the handler never holds the two locks in the reverse of RequestAllTiles' order.
            RaiseEvent TileDownloaded(Tile, Nothing)

        Catch ex As Exception
            Dim spatialVisEx As New SpatialVisualizationException(ex, MethodBase.GetCurrentMethod().DeclaringType.FullName, MethodBase.GetCurrentMethod().Name)
            RaiseEvent SpatialVisualizationExceptionThrown(spatialVisEx)
        End Try

    End Sub

End Class
