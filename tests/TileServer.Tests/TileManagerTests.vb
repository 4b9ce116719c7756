Imports System.Net.Sockets
Imports System.Threading
Imports OBSARIA.map
Imports TileServerStub

''' <summary>TileManager against the local tile service started on a free loopback port.</summary>
Public Class TileManagerTests
    Implements IDisposable

    Private ReadOnly _service As TileService
    Private ReadOnly _url As String
    Private ReadOnly _cache As String = IO.Path.Combine(IO.Path.GetTempPath(), "tiles_" & Guid.NewGuid().ToString("N"))
    ' Web Mercator metres per pixel at level 7 and that level's scale at 96 dpi.
    Private Shared ReadOnly Res7 As Double = 2 * Math.PI * 6378137.0 / 256 / 128
    Private Shared ReadOnly Scale7 As Double = Res7 * 96 / 0.0254
    ' 200 km square around Sacramento (lon -121.5, lat 38.5): two columns and two rows of level 7 tiles.
    Private Shared ReadOnly Sacramento As New Extent(-13625318, 4550301, -13425318, 4750301)

    Public Sub New()
        Dim probe As New TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        _service = New TileService(port)
        _service.Start()
        _url = "http://127.0.0.1:" & port & "/ArcGIS/rest/services/World_Imagery/MapServer/"
        IO.Directory.CreateDirectory(_cache)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _service.Stop()
        IO.Directory.Delete(_cache, True)
    End Sub

    ''' <summary>Requests the tiles and waits for TileRequestDone.</summary>
    Private Shared Function Fetch(manager As TileManager, tiles As List(Of cTile)) As Boolean
        Using done As New ManualResetEventSlim(False)
            Dim handler As EventHandler = Sub(s, e) done.Set()
            AddHandler manager.TileRequestDone, handler
            manager.RequestAllTiles(tiles)
            Dim ok As Boolean = done.Wait(20000)
            RemoveHandler manager.TileRequestDone, handler
            Return ok
        End Using
    End Function

    <Fact>
    Public Sub LevelsAreReadAndTilesAreFetchedIntoTheCacheWithWorldFiles()
        Dim manager As New TileManager(_url, _cache)
        Assert.Equal(Scale7, manager.GetNearestScale(4600000), 3)

        Dim tiles As List(Of cTile) = manager.GetTileList(4600000, Sacramento)
        Assert.Equal({"7_48_20", "7_49_20", "7_48_21", "7_49_21"}, tiles.Select(Function(t) t.ZoomLevel & "_" & t.TileY & "_" & t.TileX))
        Assert.True(Fetch(manager, tiles), "tile request not done")

        For Each t As cTile In tiles
            Using img As Image = Image.FromFile(t.ImageFile)
                Assert.Equal(New Size(256, 256), img.Size)
            End Using
            Dim pgw As String() = IO.File.ReadAllLines(t.WorldFile)
            Assert.Equal(Res7, Double.Parse(pgw(0)), 6)
            Assert.Equal(-Math.PI * 6378137.0 + t.TileX * 256 * Res7, Double.Parse(pgw(4)), 3)
            Assert.Equal(Math.PI * 6378137.0 - t.TileY * 256 * Res7, Double.Parse(pgw(5)), 3)
        Next
    End Sub

    <Fact>
    Public Sub CachedTilesAreDoneWithoutTheService()
        Dim manager As New TileManager(_url, _cache)
        Assert.True(Fetch(manager, manager.GetTileList(Scale7, Sacramento)))
        _service.Stop()
        Assert.True(Fetch(manager, manager.GetTileList(Scale7, Sacramento)))
    End Sub

    <Fact>
    Public Sub LevelsAreReadUnderACultureWithADecimalComma()
        Dim culture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal(Scale7, New TileManager(_url, _cache).GetNearestScale(4600000), 3)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub ATileThatFailedOrLeftTheCacheIsFetchedAgain()
        Dim manager As New TileManager(_url, _cache)
        ' Level 8, which no other test fetches (the in-progress list is the process's).
        Dim tiles As List(Of cTile) = manager.GetTileList(Scale7 / 2, Sacramento)
        ' An address the service doesn't know: every download fails with "not found".
        manager.ServerURL = _url & "x"
        manager.RequestAllTiles(tiles)
        Thread.Sleep(3000)
        manager.ServerURL = _url
        Assert.True(Fetch(manager, tiles), "failed tiles not fetched again")

        ' The same list again, one image gone from the cache: done once it is downloaded again.
        IO.File.Delete(tiles(0).ImageFile)
        Assert.True(Fetch(manager, tiles))
        Assert.True(IO.File.Exists(tiles(0).ImageFile))
    End Sub
End Class
