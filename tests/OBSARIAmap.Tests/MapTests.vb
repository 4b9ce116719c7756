Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports OBSARIA.map

''' <summary>
''' Each test writes a temporary WGS84 shapefile and builds a layer from it with a DataTable and a
''' cClassRenderer. It then draws the map into a bitmap and checks the pixel colours at chosen
''' longitudes.
''' </summary>
Public Class MapTests
    Private Const WGS84 As String = "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137,298.257223563]],PRIMEM[""Greenwich"",0],UNIT[""Degree"",0.0174532925199433]]"

    ''' <summary>
    ''' Spherical Mercator x on the WGS84 equatorial radius: -121.5° is about -2.1206 rad, so x ≈
    ''' -13,525,000 m. The tests compare the map's extent and its pixel lookups in these units.
    ''' </summary>
    Private Shared Function MercatorX(lon As Double) As Double
        Return 6378137.0 * lon * Math.PI / 180
    End Function

    ''' <summary>
    ''' A line rule with the given border colour and one criterion on Value. The tests expect 5 to
    ''' pass a rule of 10, and 50 to fail it but pass a rule of 100.
    ''' </summary>
    Private Shared Function LineRule(r As Integer, g As Integer, b As Integer, maxValue As Double) As cSymbologyRule
        Dim rule As New cSymbologyRule(New cSpatialSymbology("line") With {.BorderRed = r, .BorderGreen = g, .BorderBlue = b, .BorderAlpha = 255, .SizeMin = 6})
        rule.AddCriteria(New cSymbologyCriteria("Value", maxValue))
        Return rule
    End Function

    ''' <summary>Draws the 200 x 200 map and returns the colours at the longitudes, halfway up.</summary>
    Private Shared Function PixelColours(map As MapControl, lons As Double()) As Integer()
        Dim bmp As New Bitmap(200, 200)
        map.AxMap.DrawToBitmap(bmp, New Rectangle(0, 0, 200, 200))
        Return lons.Select(Function(lon)
                               Dim px, py As Double
                               ' The y value is the middle of the extent, and every test shape
                               ' spans that height, so this row crosses each shape.
                               map.AxMap.ProjToPixel(MercatorX(lon), (map.Extent.MinY + map.Extent.MaxY) / 2, px, py)
                               Return bmp.GetPixel(CInt(px), CInt(py)).ToArgb()
                           End Function).ToArray()
    End Function

    <Fact>
    Public Sub PolylineLayerDrawsEachLocationWithTheFirstRuleItPasses()
        ' Four north-south lines in lon/lat; location 2 has two of them, and location 3 has no data
        ' row and is not drawn.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "obsaria_lines_" & Guid.NewGuid().ToString("N") & ".shp")
        ' Index i gives LocationID i + 1, except the fourth line, which reuses 2, so the IDs are
        ' 1, 2, 3, 2.
        Dim features = {-121.8, -121.5, -121.2, -121.35}.Select(Function(lon, i) New Feature(
            New LineString({New Coordinate(lon, 37.0), New Coordinate(lon, 38.5)}),
            New AttributesTable(New Dictionary(Of String, Object) From {{"LocationID", If(i = 3, 2, i + 1)}}))).ToArray()
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures(features, path, WGS84)

        Dim dt As New DataTable
        dt.Columns.Add("LocationID", GetType(Integer))
        dt.Columns.Add("Value", GetType(Double))
        dt.Rows.Add(1, 5.0)
        dt.Rows.Add(2, 50.0)
        Dim renderer As New cClassRenderer
        ' Order matters: a value of 5 passes both rules and is drawn with the first one, red.
        renderer.AddRule(LineRule(255, 0, 0, 10))
        renderer.AddRule(LineRule(0, 0, 255, 100))

        Dim map As New MapControl With {.Size = New Size(200, 200)}
        map.SetExtent(-122.0, 37.0, -121.0, 38.5, 4326)
        Dim layer As ILayer = New OBSARIA.map.Shapefile(path).CreateLayer(dt, renderer)
        Assert.IsType(Of PolylineLayer)(layer)
        map.AddLayer(layer)

        ' Traced: -121.8 is location 1 (5, red), and -121.5 and -121.35 are location 2 (50, blue).
        ' -121.2 is location 3, which has no row, so the pixel is left as the white background.
        Assert.Equal({Color.Red.ToArgb(), Color.Blue.ToArgb(), Color.White.ToArgb(), Color.Blue.ToArgb()}, PixelColours(map, {-121.8, -121.5, -121.2, -121.35}))
    End Sub

    <Fact>
    Public Sub PolygonLayerColoursEachLocationByTheRowsOfTheCurrentDate()
        ' Two squares side by side, one row per location and date, the values swapped on the second date.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "obsaria_areas_" & Guid.NewGuid().ToString("N") & ".shp")
        ' Squares 0.3° wide, from -121.9 to -121.6 and from -121.4 to -121.1; the probes at
        ' -121.75 and -121.25 each sit inside one.
        Dim features = {-121.9, -121.4}.Select(Function(lon, i) New Feature(
            New Polygon(New LinearRing({New Coordinate(lon, 37.2), New Coordinate(lon + 0.3, 37.2), New Coordinate(lon + 0.3, 38.2), New Coordinate(lon, 38.2), New Coordinate(lon, 37.2)})),
            New AttributesTable(New Dictionary(Of String, Object) From {{"LocationID", i + 1}}))).ToArray()
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures(features, path, WGS84)

        Dim dt As New DataTable
        dt.Columns.Add("LocationID", GetType(Integer))
        dt.Columns.Add("Date", GetType(Date))
        dt.Columns.Add("Value", GetType(Double))
        dt.Rows.Add(1, #4/1/2001#, 5.0)
        dt.Rows.Add(2, #4/1/2001#, 50.0)
        dt.Rows.Add(1, #4/2/2001#, 50.0)
        dt.Rows.Add(2, #4/2/2001#, 5.0)
        Dim renderer As New cClassRenderer
        ' Each triple is fill red, fill blue and the Value limit, giving a red rule up to 10 and
        ' then a blue rule up to 100.
        For Each r In {({255, 0, 10}), ({0, 255, 100})}
            Dim rule As New cSymbologyRule(New cSpatialSymbology("area") With {.FillRed = r(0), .FillBlue = r(1), .FillAlpha = 255, .BorderAlpha = 255, .SizeMin = 1})
            rule.AddCriteria(New cSymbologyCriteria("Value", r(2)))
            renderer.AddRule(rule)
        Next

        Dim map As New MapControl With {.Size = New Size(200, 200)}
        map.SetExtent(-122.0, 37.0, -121.0, 38.5, 4326)
        Dim layer As ILayer = New OBSARIA.map.Shapefile(path).CreateLayer(dt, renderer)
        Assert.IsType(Of PolygonLayer)(layer)
        map.AddLayer(layer)
        For Each d In {(#4/1/2001#, Color.Red, Color.Blue), (#4/2/2001#, Color.Blue, Color.Red)}
            ' Changing CurrentDate alone recolours the layer, and PixelColours redraws the map on
            ' each call.
            layer.CurrentDate = d.Item1
            Assert.Equal({d.Item2.ToArgb(), d.Item3.ToArgb()}, PixelColours(map, {-121.75, -121.25}))
        Next
    End Sub

    <Fact>
    Public Sub SetExtentAndZoomChangeTheExtentAndRaiseTheEvent()
        Dim map As New MapControl With {.Size = New Size(200, 100)}
        Dim raised As Integer = 0
        AddHandler map.MapControlEventExtentsChanged, Sub(s, e) raised += 1

        map.SetExtent(-122.0, 37.0, -121.0, 38.0, 4326)
        Assert.Equal(MercatorX(-121.5), (map.Extent.MinX + map.Extent.MaxX) / 2, 3)

        ' With -1 the bounds are taken as map units unchanged, which the next assertion checks.
        map.SetExtent(0, 0, 2000, 1000, -1)
        Assert.Equal({0.0, 0.0, 2000.0, 1000.0}, {map.Extent.MinX, map.Extent.MinY, map.Extent.MaxX, map.Extent.MaxY})

        ' A zoom-in click at pixel (50, 50), map point (500, 500), halves the extent around it.
        map.CursorMode = MapControl.enumCursorMode.CursorModeZoomIn
        ' The control is 200 x 100 over 2000 x 1000 units, 10 per pixel, so pixel (50, 50) is x =
        ' 500 and y = 1000 - 500 = 500.
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, 50, 50, 0)
        For Each handler In {"OnMouseDown", "OnMouseUp"}
            ' OnMouseDown and OnMouseUp are protected members of Control, so reflection drives the
            ' click as a real press and release would.
            GetType(Control).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(map.AxMap, {args})
        Next
        Assert.Equal({0.0, 250.0, 1000.0, 750.0}, {map.Extent.MinX, map.Extent.MinY, map.Extent.MaxX, map.Extent.MaxY})

        map.CursorMode = MapControl.enumCursorMode.CursorModeZoomToExtent
        Assert.Equal(MercatorX(-121.5), (map.Extent.MinX + map.Extent.MaxX) / 2, 3)
        ' Four changes each raise the event once: the two SetExtent calls, the zoom-in click, and
        ' the switch to zoom-to-extent, which restores the first extent centred on -121.5.
        Assert.Equal(4, raised)
    End Sub
End Class
