' Spatial reports through the program's classes: ReportDefinition.CreateSpatialReport with
' DataMaster against the example database behind the SQL Server stand-in (EFT_TDS_PORT), the report
' windows it opens (SpatialReportForm with OBSARIA.map's layers) over the tile stand-in, and the
' basemap cache. Needs scripts/db.sh start and a display (xvfb-run).
Imports OBSARIA.map
Imports UserInterface
Imports UserInterface.InternalGlobals

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit makes a new instance for each test, so each test gets its own tile service on a free port
''' and its own temp folder, and Dispose removes both.
''' </summary>
Public Class SpatialReportTests
    Implements IDisposable

    ''' <summary>
    ''' The "N" format gives 32 hex digits without hyphens, a new folder name per instance.
    ''' </summary>
    Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), "eft-spatial-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_Tiles As TileServerStub.TileService
    Private ReadOnly m_sTileUrl As String
    Private m_Main As MainWindowForm

    Public Sub New()
        ' Port 0 lets the system pick a free loopback port. The listener is stopped so the tile
        ' service can bind that port.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        m_Tiles = New TileServerStub.TileService(port)
        m_Tiles.Start()
        m_sTileUrl = "http://127.0.0.1:" & port & "/ArcGIS/rest/services/"
        Directory.CreateDirectory(m_sDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' m_Main is only set once OpenReport has run, and the cache test never calls it.
        If m_Main IsNot Nothing Then m_Main.Dispose()
        m_Tiles.Stop()
        Try
            ' An IOException, for example from a file still open, leaves the folder in place
            ' instead of failing the test.
            Directory.Delete(m_sDir, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>Opens report nReportID (run 1, 2002) as Reports > Create does; returns its window.</summary>
    Private Function OpenReport(ByVal nReportID As Integer, ByVal nPMID As Integer, ByVal sPM As String) As SpatialReportForm
        ' The settings object returned by UseTestSettings takes the tile URL before the new
        ' AppState is created.
        UseTestSettings()("BasemapServiceUrl") = m_sTileUrl
        g_AppState = New AppState()
        m_Main = New MainWindowForm()
        g_AppState.MainWindow = m_Main
        ' Reading Handle creates the main window's handle.
        Assert.NotEqual(IntPtr.Zero, m_Main.Handle)
        g_AppState.ConnectToDatabase()
        g_AppState.QueryAnnualRawData()
        g_AppState.ShapefileFolder = Directory.CreateDirectory(Path.Combine(m_sDir, "Shapefiles")).FullName
        ' Only the tile path is set here; the folder itself isn't created.
        g_AppState.BasemapCacheFolder = Path.Combine(m_sDir, "Tiles")

        ' The year range 2002 to 2002 gives a single-year report.
        Dim rd As New ReportDefinition(XLReportType.AnnualSpatialReport, nReportID, 1, 1, "Example base case", nPMID, sPM, 2002, 2002)
        rd.Initialize(New DataMaster.DataMaster(), Nothing)
        Dim errors As New List(Of String)
        Using t As New Timer() With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' Any modal form that opens while the report is created, such
                                   ' as an error box, is closed and its title recorded, so the
                                   ' test fails with the titles instead of hanging.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                       errors.Add(f.Text)
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            rd.CreateReport()
            Application.DoEvents()
        End Using
        Assert.Empty(errors)
        ' The report must have opened exactly one window in the spatial reports window.
        Return CType(g_AppState.MainSpatialReportsWindow.MdiChildren.Single(), SpatialReportForm)
    End Function

    Private Shared Function Member(Of T)(ByVal o As Object, ByVal sName As String) As T
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
        Dim p = o.GetType().GetProperty(sName, flags)
        Return CType(If(p IsNot Nothing, p.GetValue(o), o.GetType().GetField(sName, flags).GetValue(o)), T)
    End Function

    ''' <summary>The map's pixel at a longitude/latitude and its colour as drawn.</summary>
    Private Shared Function Pixel(ByVal map As MapControl, ByVal lon As Double, ByVal lat As Double, ByRef colour As Color) As Point
        Dim px, py As Double
        ' Degrees are turned into Web Mercator metres on radius 6378137 before ProjToPixel. For
        ' example, longitude -122.38 gives about -13 623 000 m, inside the extent used by the
        ' cache test.
        map.AxMap.ProjToPixel(6378137.0 * lon * Math.PI / 180, 6378137.0 * Math.Log(Math.Tan(Math.PI / 4 + lat * Math.PI / 360)), px, py)
        Using bmp As New Bitmap(map.AxMap.Width, map.AxMap.Height)
            map.AxMap.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
            ' The control is drawn to a bitmap, and the pixel is read at the rounded point.
            colour = bmp.GetPixel(CInt(px), CInt(py))
        End Using
        Return New Point(CInt(px), CInt(py))
    End Function

    <Fact>
    Public Sub CreateSpatialReportColoursEachReachByItsStoredColour()
        Dim form As SpatialReportForm = OpenReport(11, 14, "CH1 fall-run Chinook")
        Dim map As MapControl = Member(Of MapControl)(form, "MapControl")
        ' Run 1's CH1 colours in 2002 for reaches 11-16: 3, 1, 2, 3, 1, 2; a vertex inside each reach.
        Dim red = Color.FromArgb(210, 0, 0), green = Color.FromArgb(0, 160, 0), yellow = Color.FromArgb(240, 200, 0)
        Dim vertices = {(-122.38, 40.52), (-122.19, 40.29), (-121.99, 39.75), (-121.82, 39.01), (-121.6, 38.78), (-121.58, 38.24)}
        Dim seen = vertices.Select(Function(v)
                                       Dim c As Color
                                       Pixel(map, v.Item1, v.Item2, c)
                                       Return c.ToArgb()
                                   End Function).ToArray()
        ' ARGB integers are compared, in the order of the vertices.
        Assert.Equal({red, green, yellow, red, green, yellow}.Select(Function(c) c.ToArgb()), seen)
        Assert.True(form.ShowIcon)
    End Sub

    <Fact>
    Public Sub TimeControlStepsADayAndThePointTakesThatDaysColour()
        Dim form As SpatialReportForm = OpenReport(13, 13, "GS1 green sturgeon")
        Dim map As MapControl = Member(Of MapControl)(form, "MapControl")
        Dim time As TimeControl = Member(Of TimeControl)(form, "TimeControl")
        ' Report 13's time window runs from 1 April to 30 June 2002.
        Assert.Equal({#4/1/2002#, #6/30/2002#}, {time.StartDate, time.EndDate})
        ' The symbols are drawn slightly see-through over the tiles, so their hue is compared.
        Dim c As Color
        Pixel(map, -121.99, 39.75, c)
        Assert.True(c.G > 150 AndAlso c.R < 60 AndAlso c.B < 60, c.ToString())

        ' A tick of the animation steps one day.
        GetType(TimeControl).GetMethod("OnElapsedAsync", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(time, Nothing)
        ' One direct call of OnElapsedAsync must move the date by exactly one day.
        Assert.Equal(#4/2/2002#, time.CurrentDate)
        ' Setting CurrentDate jumps straight to the window's last day before the pixel is read
        ' again.
        time.CurrentDate = #6/30/2002#
        ' Hamilton City on 30 June 2002: 18.6 C, red.
        Pixel(map, -121.99, 39.75, c)
        Assert.True(c.R > 190 AndAlso c.G < 60 AndAlso c.B < 60, c.ToString())
    End Sub

    <Fact>
    Public Sub ClickOnAPointInSelectModeOpensItsPopup()
        Dim form As SpatialReportForm = OpenReport(13, 13, "GS1 green sturgeon")
        Dim map As MapControl = Member(Of MapControl)(form, "MapControl")
        Dim popup As cPopupLayer = Member(Of cPopupLayer)(form, "_PopupLayer")
        ' The map must open in select mode, or clicks wouldn't open the popup.
        Assert.Equal(MapControl.enumCursorMode.MapSelect, map.CursorMode)
        Dim c As Color
        Dim onSite As Point = Pixel(map, -121.99, 39.75, c)
        ' OnMouseDown is protected, so it is invoked through reflection on the map control.
        Dim down = GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

        ' A click 3 pixels to the right of the site must still select location 22.
        down.Invoke(map.AxMap, {New MouseEventArgs(MouseButtons.Left, 1, onSite.X + 3, onSite.Y, 0)})
        Assert.True(popup.Visible)
        Assert.Equal(22, popup.SelectedLocationID)

        ' A click near the corner, away from every site, must hide the popup.
        down.Invoke(map.AxMap, {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)})
        Assert.False(popup.Visible)
    End Sub

    <Fact>
    Public Sub CacheManagerTrimsTheHighestLevelsButKeepsTilesInUse()
        ' Fill the cache from the tile stand-in at two levels, as the basemap layer does.
        Dim cache As String = Directory.CreateDirectory(Path.Combine(m_sDir, "Tiles")).FullName
        Dim manager As New TileManager(m_sTileUrl & "World_Imagery/MapServer/", cache)
        ' The extent is given in Web Mercator metres.
        Dim sacramento As New Extent(-13625318, 4550301, -13425318, 4750301)
        Dim tiles As New List(Of cTile)
        For Each scale As Double In {4600000, 2300000}
            Dim lst As List(Of cTile) = manager.GetTileList(scale, sacramento)
            ' Not disposed: the manager may report a finished list more than once.
            Dim done As New Threading.ManualResetEventSlim(False)
            ' The handler is added again in each pass. The first pass's event stays set, so later
            ' signals to it change nothing.
            AddHandler manager.TileRequestDone, Sub(s, e) done.Set()
            manager.RequestAllTiles(lst)
            ' Fails if a level's tiles haven't all arrived within 20 seconds.
            Assert.True(done.Wait(20000))
            tiles.AddRange(lst)
        Next
        Dim levels = tiles.Select(Function(t) t.ZoomLevel).Distinct().OrderBy(Function(z) z).ToArray()
        ' The two scales must fall on two distinct zoom levels.
        Assert.Equal(2, levels.Length)
        Assert.All(tiles, Sub(t) Assert.True(File.Exists(t.ImageFile)))

        ' A limit of 0 MB: everything not in use goes, the highest level first.
        Dim inUse As List(Of String) = tiles.Where(Function(t) t.ZoomLevel = levels(0)).Select(Function(t) t.ImageFile).Take(1).ToList()
        Dim trimmer As New CacheManager(cache, 0, 3600, 3600)
        ' The in-use list holds a single tile of the lowest level.
        trimmer.SetTilesInUse(inUse)
        trimmer.CleanCache()
        ' Only that tile may remain. GetFiles' full paths must match ImageFile exactly.
        Assert.Equal(inUse, Directory.GetFiles(cache, "*.png", SearchOption.AllDirectories))
    End Sub
End Class
