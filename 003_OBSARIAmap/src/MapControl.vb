''' <summary>
''' The map of a spatial report: a UserControl that hosts the map control (AxMap), which fills it
''' from 0,0, so controls added to Controls (the popups) are placed in map pixel coordinates.
''' Layers are added through AddLayer. The map is shown in Web Mercator, the projection of the
''' basemap tiles. Pan, zoom in, zoom out and zoom to extent follow CursorMode.
''' </summary>
Public Class MapControl
    Inherits System.Windows.Forms.UserControl

    Public Enum enumCursorMode
        [DEFAULT] = 0
        MapSelect = 1
        ''' <summary>The Select button's name for MapSelect: clicks open popups.</summary>
        CursorModeInfoAllLayers = MapSelect
        CursorModePan = 2
        CursorModeZoomIn = 3
        CursorModeZoomOut = 4
        CursorModeZoomToExtent = 5
    End Enum

    Private Const EarthRadius As Double = 6378137.0

    Private WithEvents _axMap As New AxMapWinGIS.AxMap
    Private _CursorMode As enumCursorMode = enumCursorMode.DEFAULT
    Private _HomeExtent As Extent = Nothing
    Private _DragStart As Point? = Nothing

    ''' <summary>
    ''' Raised by SetExtent and by the user's pan and zoom.
    ''' </summary>
    Public Event MapControlEventExtentsChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        _axMap.Location = New Point(0, 0)
        _axMap.Dock = DockStyle.Fill
        Controls.Add(_axMap)
    End Sub

    Public ReadOnly Property AxMap As AxMapWinGIS.AxMap
        Get
            Return _axMap
        End Get
    End Property

    Public ReadOnly Property ProjectionEPSG As Integer
        Get
            Return 3857
        End Get
    End Property

    Public ReadOnly Property ProjectionWKT As String
        Get
            Return "PROJCS[""WGS 84 / Pseudo-Mercator"",GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563,AUTHORITY[""EPSG"",""7030""]],AUTHORITY[""EPSG"",""6326""]]," &
                "PRIMEM[""Greenwich"",0,AUTHORITY[""EPSG"",""8901""]],UNIT[""degree"",0.0174532925199433,AUTHORITY[""EPSG"",""9122""]],AUTHORITY[""EPSG"",""4326""]]," &
                "PROJECTION[""Popular Visualisation Pseudo-Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian"",0],PARAMETER[""false_easting"",0],PARAMETER[""false_northing"",0]," &
                "UNIT[""metre"",1,AUTHORITY[""EPSG"",""9001""]],AXIS[""X"",EAST],AXIS[""Y"",NORTH],AUTHORITY[""EPSG"",""3857""]]"
        End Get
    End Property

    ''' <summary>
    ''' Setting CursorModeZoomToExtent zooms to the report's own extent at once.
    ''' </summary>
    Public Property CursorMode As enumCursorMode
        Get
            Return _CursorMode
        End Get
        Set(ByVal value As enumCursorMode)
            _CursorMode = value
            Select Case value
                Case enumCursorMode.CursorModePan : _axMap.Cursor = Cursors.Hand
                Case enumCursorMode.CursorModeZoomIn, enumCursorMode.CursorModeZoomOut : _axMap.Cursor = Cursors.Cross
                Case Else : _axMap.Cursor = Cursors.Default
            End Select
            If value = enumCursorMode.CursorModeZoomToExtent Then ZoomToExtent()
        End Set
    End Property

    Public ReadOnly Property Extent As Extent
        Get
            Dim ext As MapWinGIS.Extents = _axMap.Extents
            Return New Extent(ext.xMin, ext.yMin, ext.xMax, ext.yMax)
        End Get
    End Property

    ''' <summary>
    ''' Setting the layer's map starts its Initialize.
    ''' </summary>
    Public Sub AddLayer(ByVal layer As ILayer)
        layer.map = Me
    End Sub

    ''' <summary>
    ''' srid 4326: the corners are longitude/latitude and are projected, and this becomes the
    ''' extent that zoom to extent returns to. Any other srid (-1): the corners are map units.
    ''' </summary>
    Public Sub SetExtent(ByVal minX As Double, ByVal minY As Double, ByVal maxX As Double, ByVal maxY As Double, ByVal srid As Integer)
        If srid = 4326 Then
            LonLatToMap(minX, minY)
            LonLatToMap(maxX, maxY)
            _HomeExtent = New Extent(minX, minY, maxX, maxY)
        End If
        ZoomTo(minX, minY, maxX, maxY)
    End Sub

    Private Shared Sub LonLatToMap(ByRef x As Double, ByRef y As Double)
        x = EarthRadius * x * Math.PI / 180
        y = EarthRadius * Math.Log(Math.Tan(Math.PI / 4 + y * Math.PI / 360))
    End Sub

    Private Sub ZoomTo(ByVal minX As Double, ByVal minY As Double, ByVal maxX As Double, ByVal maxY As Double)
        Dim ext As New MapWinGIS.Extents
        ext.SetBounds(minX, minY, maxX, maxY)
        _axMap.Extents = ext
        RaiseEvent MapControlEventExtentsChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub ZoomToExtent()
        If _HomeExtent IsNot Nothing Then ZoomTo(_HomeExtent.MinX, _HomeExtent.MinY, _HomeExtent.MaxX, _HomeExtent.MaxY)
    End Sub

    ''' <summary>
    ''' The extent scaled by factor around a map point, which becomes the centre.
    ''' </summary>
    Private Sub ZoomAround(ByVal x As Double, ByVal y As Double, ByVal factor As Double)
        Dim ext As Extent = Extent
        Dim halfWidth As Double = (ext.MaxX - ext.MinX) * factor / 2
        Dim halfHeight As Double = (ext.MaxY - ext.MinY) * factor / 2
        ZoomTo(x - halfWidth, y - halfHeight, x + halfWidth, y + halfHeight)
    End Sub

    Private Sub OnMapMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _axMap.MouseDown
        If e.Button = MouseButtons.Left Then _DragStart = e.Location
    End Sub

    ''' <summary>
    ''' Pan moves the map by the drag; zoom in and out halve or double the extent around the
    ''' clicked point.
    ''' </summary>
    Private Sub OnMapMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _axMap.MouseUp
        If _DragStart Is Nothing OrElse e.Button <> MouseButtons.Left Then Exit Sub
        Dim start As Point = _DragStart.Value
        _DragStart = Nothing
        Dim x, y, startX, startY As Double
        _axMap.PixelToProj(e.X, e.Y, x, y)
        _axMap.PixelToProj(start.X, start.Y, startX, startY)
        Select Case _CursorMode
            Case enumCursorMode.CursorModePan
                Dim ext As Extent = Extent
                ZoomTo(ext.MinX - (x - startX), ext.MinY - (y - startY), ext.MaxX - (x - startX), ext.MaxY - (y - startY))
            Case enumCursorMode.CursorModeZoomIn
                ZoomAround(x, y, 0.5)
            Case enumCursorMode.CursorModeZoomOut
                ZoomAround(x, y, 2)
            Case enumCursorMode.CursorModeZoomToExtent
                ZoomToExtent()
        End Select
    End Sub

End Class
