' Keeps a WMS base map image beneath the other layers of a map control and refreshes it whenever
' the map's extents or size change. Each refresh builds a GetMap request for the current view and
' writes a matching world file at once. It then starts a background download into a uniquely named
' PNG. When a download ends, its callback marshals to the UI thread, where the image is shown only
' if it is still the newest request; older or unreadable files are deleted. The handle, image and
' file currently shown are kept so the next refresh can swap them out.
Imports System.IO


Public Class BasemapLayer
    Implements ILayer

    Private _map As MapControl = Nothing
    Private _axMap As AxMapWinGIS.AxMap
    Private _outputfile As String
    Private _outputfolder As String
    Private _url As String
    Private _outputworldfile As String
    Private _image As MapWinGIS.Image
    Private _shownfile As String
    Private Delegate Sub AddBackgroundImageAsyncDelegate(outputfile As String)
    ''' <summary>
    ''' -1 means no base map image has been added yet; AddBackgroundImageAsync checks it before
    ''' removing a previous layer.
    ''' </summary>
    Private _handle As Integer = -1

    Public Property ReportLocationIDFieldName As String = "LocationID" Implements ILayer.ReportLocationIDFieldName
    Public Property SpatialFeaturesLocationIDFieldName As String = "LocationID" Implements ILayer.SpatialFeaturesLocationIDFieldName
    Public Property DateFieldName As String = "Date" Implements ILayer.DateFieldName
    Public Event SpatialVisualizationExceptionThrown(ByVal exception As SpatialVisualizationException) Implements ILayer.SpatialVisualizationExceptionThrown

    Public Property map As MapControl Implements ILayer.map
        Get
            Return Me._map
        End Get
        Set(value As MapControl)
            ' Only the first assignment takes effect, so handlers are attached and the first
            ' request is sent once; later assignments are ignored.
            If Me._map Is Nothing Then
                Me._map = value
                Me._axMap = Me._map.AxMap
                Me.Initialize()
            End If
        End Set
    End Property

    Public Property CurrentDate As Date Implements ILayer.CurrentDate

    Public ReadOnly Property OutputFile() As String
        Get
            Return Me._outputfile
        End Get
    End Property

    Public Sub New(url As String, folder As String)
        Me._url = url
        Me._outputfolder = folder
        ' Placeholder names; UpdateWMS replaces both with timestamped names on the first refresh.
        Me._outputfile = Path.Combine(folder, "basemap.png")
        Me._outputworldfile = Path.Combine(folder, "basemap.pgw")

    End Sub

    Private Sub Initialize()
        Me.UpdateWMS()
        AddHandler Me._axMap.ExtentsChanged, AddressOf Me.OnExtentsChanged
        AddHandler Me._axMap.SizeChanged, AddressOf Me.OnSizeChanged
    End Sub

    Private Sub OnExtentsChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.UpdateWMS()
    End Sub

    Private Sub OnSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.UpdateWMS()
    End Sub

    Private Sub UpdateWMS()
        'get extents for request
        Dim oExtent As MapWinGIS.Extents = Me._axMap.Extents
        Dim request = New WMSRequest()
        request.Server = Me._url
        request.Request = "GetMap"
        request.Service = "WMS"
        request.Format = "image/png"
        request.Width = Me._axMap.Width
        request.Height = Me._axMap.Height
        request.Srs = "EPSG:3310"
        request.Styles = "default"
        request.Layers = "0"
        request.Version = "1.1.1"

        ' Invariant culture keeps a period as the decimal separator, so a locale's decimal comma
        ' cannot blur the comma-separated values; e.g. 1234.5 stays "1234.5".
        request.BoundingBox = oExtent.xMin.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + oExtent.yMin.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + oExtent.xMax.ToString(System.Globalization.CultureInfo.InvariantCulture) + ", " + oExtent.yMax.ToString(System.Globalization.CultureInfo.InvariantCulture)

        ' The tick count makes each request's file name distinct, and storing it in _outputfile
        ' marks it as the newest request; downloads that finish for older names are then
        ' discarded.
        Dim strName = "basemap" & Now.Ticks
        Me._outputfile = Path.Combine(Me._outputfolder, strName & ".png")
        Me._outputworldfile = Path.Combine(Me._outputfolder, strName & ".pgw")
        Dim strRequest = request.GetRequest()
        Dim oDownload = New cWMSDownload(strRequest, Me._outputfile)
        AddHandler oDownload.WMSDownloadDone, AddressOf Me.OnWMSDownloadDone

        ' Written now from the same extents, so the world file already sits beside the PNG, with
        ' the same base name, before the download finishes.
        Me.WriteWorldFile(oExtent)
    End Sub

    Public Sub AddBackgroundImageAsync(outputfile As String)
        ' A download whose name is no longer the newest (the view changed after the request) is
        ' deleted rather than shown.
        If outputfile <> Me._outputfile Then
            Me.DeleteImageFiles(outputfile)
            Return
        End If
        Dim oImage As New MapWinGIS.Image()
        Dim opened As Boolean = oImage.Open(outputfile, MapWinGIS.ImageType.USE_FILE_EXTENSION, False, Nothing)
        If Not opened Then
            Me.DeleteImageFiles(outputfile)
            Return
        End If
        Dim handle As Integer = _axMap.AddLayer(oImage, True)
        ' Bottom position keeps the base map beneath every other layer.
        _axMap.MoveLayerBottom(handle)
        oImage.TransparencyPercent = 1
        ' The previous image is removed only after the new one is added, so a base map stays
        ' visible between refreshes.
        If Me._handle > -1 Then
            Me._axMap.RemoveLayer(Me._handle)
            Me._image.Close()
            Me.DeleteImageFiles(Me._shownfile)
        End If
        Me._image = oImage
        Me._shownfile = outputfile
        Me._handle = handle
    End Sub

    Private Sub DeleteImageFiles(imagefile As String)
        Try
            ' Removes the PNG and then its world file; if the first delete throws, the second is
            ' not attempted, and any error is ignored.
            File.Delete(imagefile)
            File.Delete(Path.ChangeExtension(imagefile, ".pgw"))
        Catch ex As Exception
        End Try
    End Sub

    Public Sub OnWMSDownloadDone(sender As Object, e As EventArgs)
        Try
            Dim download As cWMSDownload = DirectCast(sender, cWMSDownload)
            Dim outputfile = download.outputfile
            Dim triggeraddbackground = New AddBackgroundImageAsyncDelegate(AddressOf AddBackgroundImageAsync)
            ' Runs on the download thread; BeginInvoke hands the work to the control's UI thread,
            ' and nothing is queued once the map is disposed.
            If Not Me.map.IsDisposed Then
                Me.map.BeginInvoke(triggeraddbackground, outputfile)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub WriteWorldFile(oExtents As MapWinGIS.Extents)
        ' Names are timestamped, so an existing file normally belongs to this same request and is
        ' kept.
        If File.Exists(Me._outputworldfile) Then
            Return
        End If
        Dim strFormat = "0.00000000000000000"
        'get resolutions from the extents
        Dim resx As Double = (oExtents.xMax - oExtents.xMin) / Me._axMap.Width
        Dim left As Double = oExtents.xMin
        Dim top As Double = oExtents.yMax

        Dim writer As StreamWriter = New StreamWriter(Me._outputworldfile)
        With writer
            .WriteLine(resx.ToString(strFormat, System.Globalization.CultureInfo.InvariantCulture))
            ' Rotation terms; the format string itself is written, which reads as zero.
            .WriteLine(strFormat)
            .WriteLine(strFormat)
            .WriteLine((-resx).ToString(strFormat, System.Globalization.CultureInfo.InvariantCulture))
            .WriteLine(left.ToString(strFormat, System.Globalization.CultureInfo.InvariantCulture))
            .WriteLine(top.ToString(strFormat, System.Globalization.CultureInfo.InvariantCulture))
            .Close()
        End With
    End Sub

End Class
