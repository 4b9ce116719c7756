Imports MapWinGIS
Imports System.Windows.Forms

''' <summary>
''' Creates layers
''' </summary>
''' <remarks>A layer is a container for categories.  </remarks>
Public Class PolygonLayer
    Implements ILayer

    'These may be manipulated based on the locations in the sPointLocationShapefile
    ''' <summary>
    ''' The name of the Location ID field in the polygon shapefile
    ''' </summary>
    Private Const constLocationID As String = "LocationID"

    ''' <summary>
    ''' The name of the Date field in the CSV file
    ''' </summary>
    Private Const constDate As String = "Date"

    Private _map As MapControl = Nothing
    Private _axMap As AxMapWinGIS.AxMap
    Private _sShapefile As String
    Private _dt As DataTable
    Private _pRenderer As IRenderer
    Private _handle As Integer
    Private _ReportLocation As String = constLocationID
    Private _SpatialFeaturesLocationIDFieldName As String = constLocationID
    Private _DateFieldName As String = constDate
    Private _CurrentDate As DateTime
    Private _fldIndex As Integer
    Private _ReprojectedShapefile As MapWinGIS.Shapefile = Nothing

    ''' <summary>
    ''' This is the field in the data table (reported data) which defines the location
    ''' </summary>
    Property ReportLocationIDFieldName As String Implements ILayer.ReportLocationIDFieldName
        Get
            Return _ReportLocation
        End Get
        Set(value As String)
            _ReportLocation = value
        End Set
    End Property

    ''' <summary>
    ''' This is the field in the LOCATION Shapefile which defines a Location
    ''' </summary>
    Property SpatialFeaturesLocationIDFieldName As String Implements ILayer.SpatialFeaturesLocationIDFieldName
        Get
            Return _SpatialFeaturesLocationIDFieldName
        End Get
        Set(value As String)
            _SpatialFeaturesLocationIDFieldName = value
        End Set
    End Property

    ''' <summary>
    ''' This is the field in the DATA CSV file which defines the date
    ''' </summary>
    Property DateFieldName As String Implements ILayer.DateFieldName
        Get
            Return _DateFieldName
        End Get
        Set(value As String)
            _DateFieldName = value
        End Set
    End Property


    ''' <summary>
    ''' Only the first assignment takes effect. It captures the AxMap and runs Initialize once, so
    ''' later assignments are ignored and the shapefile is never loaded twice.
    ''' </summary>
    Public Property map As MapControl Implements ILayer.map
        Get
            Return _map
        End Get
        Set(value As MapControl)
            If _map Is Nothing Then
                _map = value
                _axMap = _map.AxMap

                Initialize()
            End If
        End Set
    End Property

    Public Property CurrentDate As Date Implements ILayer.CurrentDate
        Get
            Return _CurrentDate
        End Get
        Set(value As Date)
            _CurrentDate = value
            ' The colours are those of the rows of the new date.
            If _ReprojectedShapefile IsNot Nothing Then SetSymbology(_ReprojectedShapefile)
        End Set
    End Property

    ''' <summary>
    ''' Contstuctor for a Polygon Layer
    ''' The layer will contain a set of categories, each with a unique color, for a unique value in the data
    ''' </summary>
    ''' <param name="sShapefile">The shapefile containing the polygons</param>
    ''' <param name="dt">The datatable containing values for each observation collected on the phenomena</param>
    ''' <param name="pRenderer">The renderer - assigns colors</param>
    Public Sub New(ByVal sShapefile As String, ByVal dt As DataTable, ByVal pRenderer As IRenderer)
        _sShapefile = sShapefile
        _dt = dt
        _pRenderer = pRenderer
    End Sub

    ''' <summary>
    ''' Open the shapefile, reproject if necessary (this is necessary so that we can use LatLons to set properties of the shape).
    ''' Delete unneeded shapes
    ''' Then set the colors given the value of the relevant data field
    ''' </summary>
    Private Sub Initialize()
        ' Receives the number of shapes reprojected; nothing reads it afterwards.
        Dim cnt As Integer = 0

        Dim shapefile As New MapWinGIS.Shapefile

        ' When the file cannot be opened, no map layer is added and no exception is raised.
        If Not shapefile.Open(_sShapefile) Then
            Exit Sub
        End If

        'Reproject if necessary
        Dim projection As New GeoProjection
        projection.ImportFromEPSG(_map.ProjectionEPSG)
        projection.ImportFromWKT(_map.ProjectionWKT)
        ' Reproject returns Nothing when it fails, and that case is turned into an exception
        ' below.
        _ReprojectedShapefile = shapefile.Reproject(projection, cnt)
        shapefile.Close()
        If _ReprojectedShapefile Is Nothing Then
            Throw New System.Exception("The shapefile could not be reprojected to EPSG:" & _map.ProjectionEPSG)
        End If

        ' The layer is added before shapes are deleted and categories are generated. The map is
        ' refreshed once, at the end of SetSymbology.
        _handle = _axMap.AddLayer(_ReprojectedShapefile, True)

        'THERE SHOULD BE NO DATA TABLE JOIN AS WE ARE ONLY VISUALIZING WHAT IS IN THE DATA TABLE, and the LocationIDs in the
        'data table correspond to the LocationIDs in the polygon table. We do not need ALL the individual locations, right?

        'Find the index of the LocationID field
        _fldIndex = _ReprojectedShapefile.Table.FieldIndexByName(_SpatialFeaturesLocationIDFieldName)
        ' FieldIndexByName returns -1 when no field has that name.
        If _fldIndex = -1 Then
            Throw New System.Exception("The requested field does not exist in the shapefile")
        End If

        'Now that we know the tabular data corresponds to the spatial data, we can delete
        'all locations that are not in the datatable
        DeleteUnnecessaryShapes()

        'Set colors
        SetSymbology(_ReprojectedShapefile)

    End Sub

    ''' <summary>
    ''' Loop through all the shapes and delete the ones that do not correspond to an observed location in the data table
    ''' </summary>
    Private Sub DeleteUnnecessaryShapes()

        _ReprojectedShapefile.StartEditingShapes()
        Dim iShp As Integer
        ' Walking from the last index down keeps the indices of the shapes not yet visited valid
        ' after EditDeleteShape removes one.
        For iShp = _ReprojectedShapefile.NumShapes - 1 To 0 Step -1
            ' Location IDs must be numeric. An empty or non-numeric cell throws
            ' InvalidCastException here.
            Dim CurrentLocationID As Integer = CType(_ReprojectedShapefile.CellValue(_fldIndex, iShp), Integer)
            'check if this location ID is in the data table
            Dim arrRows As DataRow() = _dt.Select(_ReportLocation & " = " & CurrentLocationID.ToString)
            ' The filter reads like "LocationID = 42", so the data table must have the column
            ' named by ReportLocationIDFieldName. A shape is removed only when no row matches.
            If arrRows.Length = 0 Then
                'this location ID is NOT in the data table
                _ReprojectedShapefile.EditDeleteShape(iShp)
            End If
        Next
        _ReprojectedShapefile.StopEditingShapes()

    End Sub

    ''' <summary>
    ''' Visual data exploration via categories, each with a unique color for ordinal values in the data
    ''' </summary>
    Sub SetSymbology(ByVal shapefile As MapWinGIS.Shapefile)

        Dim CurrentLocationID As Integer
        Dim iShp As Integer

        'generate categories based on the unique values in the LocationID field
        shapefile.Categories.Generate(_fldIndex, tkClassificationType.ctUniqueValues, 0)
        ' Generate makes one category per distinct location ID, named by the value as text.
        ' ApplyExpressions then assigns each shape to its category.
        shapefile.Categories.ApplyExpressions()

        'Loop through the categories, get the LocationID from the category name.
        'Set the color based on this LocationID
        For iShp = 0 To shapefile.Categories.Count - 1
            ' The category name must convert to Integer, which holds only while location IDs are
            ' numeric.
            CurrentLocationID = CType(shapefile.Categories.Item(iShp).Name, Integer)
            Dim sFilter As String = _ReportLocation & " = " & CurrentLocationID.ToString
            ' Once a date is set (a time series), only the rows of that date count.
            If _CurrentDate <> Nothing Then sFilter &= " AND " & _DateFieldName & " = #" & _CurrentDate.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#"
            Dim arrRows As DataRow() = _dt.Select(sFilter)
            ' Only a location with exactly one data row (of the current date, once one is set) is
            ' coloured. With several rows its category keeps the generated style.
            If arrRows.Length = 1 Then
                Dim oSpatialSymbology As cSpatialSymbology = _pRenderer.GetSymbology(arrRows(0))
                ' RGB packs red + green*256 + blue*65536, so RGB(255, 128, 0) = 33023. Components
                ' are expected in 0 to 255.
                Dim FillColor As Integer = RGB(oSpatialSymbology.FillRed, oSpatialSymbology.FillGreen, oSpatialSymbology.FillBlue)
                Dim BorderColor As Integer = RGB(oSpatialSymbology.BorderRed, oSpatialSymbology.BorderGreen, oSpatialSymbology.BorderBlue)

                Dim shape As MapWinGIS.Shape = shapefile.Shape(iShp)
                shapefile.Categories.Item(iShp).DrawingOptions.FillColor = Convert.ToUInt32(FillColor)
                ' Convert.ToUInt32 throws OverflowException on a negative value, so the renderer
                ' must return non-negative alpha and size values.
                shapefile.Categories.Item(iShp).DrawingOptions.FillTransparency = Convert.ToUInt32(oSpatialSymbology.FillAlpha)
                shapefile.Categories.Item(iShp).DrawingOptions.LineColor = Convert.ToUInt32(BorderColor)
                shapefile.Categories.Item(iShp).DrawingOptions.LineTransparency = Convert.ToUInt32(oSpatialSymbology.BorderAlpha)
                shapefile.Categories.Item(iShp).DrawingOptions.LineWidth = Convert.ToUInt32(oSpatialSymbology.SizeMin)
            End If
        Next

        ' One refresh after all categories are styled, rather than one per category.
        _axMap.Refresh()

    End Sub

    Public Event SpatialVisualizationExceptionThrown As ILayer.SpatialVisualizationExceptionThrownEventHandler Implements ILayer.SpatialVisualizationExceptionThrown
End Class
