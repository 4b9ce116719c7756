' Draws data-driven point symbols over a MapWinGIS map by matching each shapefile feature to a
' DataTable row through a location ID field and, optionally, a date. Assigning the map opens and
' reprojects the shapefile, checks the ID field, adds it as a layer, and subscribes to the
' control's back-buffer event. Each redraw, including the one that setting CurrentDate triggers,
' runs DrawPoints. DrawPoints filters the table per feature and paints either a shadowed circle or
' a pie chart, each sized by the current map scale through GetPointSize. Errors during drawing
' surface through the SpatialVisualizationExceptionThrown event instead of propagating.
Imports System.Reflection

Public Class PointLayer
    Implements ILayer

    '----------------------------------------------------------------------
    ' CONSTANTS
    '----------------------------------------------------------------------
    Private Const constLocationID As String = "LocationID"
    Private Const constDate As String = "Date"

    '----------------------------------------------------------------------
    ' VARIABLES
    '----------------------------------------------------------------------
    Private _map As MapControl = Nothing
    ''' <summary>
    ''' Cached from the MapControl's AxMap when the map is assigned; every projection, scale and
    ''' redraw call goes through it.
    ''' </summary>
    Private _axMap As AxMapWinGIS.AxMap
    Private _sShapefile As String
    Private _dt As DataTable
    Private _pRenderer As IRenderer

    Private _handle As Integer
    ''' <summary>
    ''' Reprojected copy of the shapefile that stays open for the layer's lifetime; the original
    ''' file is closed right after reprojection.
    ''' </summary>
    Private _ReprojectedShapefile As MapWinGIS.Shapefile = Nothing

    Private _ReportLocation As String = constLocationID
    Private _SpatialFeaturesLocationIDFieldName As String = constLocationID
    Private _DateFieldName As String = constDate
    ''' <summary>
    ''' While this has no value, DrawPoints matches rows on location ID alone and ignores the date
    ''' column.
    ''' </summary>
    Private _CurrentDate As Nullable(Of DateTime) = Nothing

    ''' <summary>
    ''' Column index of the spatial location ID field, resolved once in Initialize and reused for
    ''' every feature on every redraw.
    ''' </summary>
    Private _fldIndex As Integer

    '----------------------------------------------------------------------
    ' PROPERTIES
    '----------------------------------------------------------------------
    Public Property ReportLocationIDFieldName() As String Implements ILayer.ReportLocationIDFieldName
        Get
            Return _ReportLocation
        End Get
        Set(ByVal value As String)
            _ReportLocation = value
        End Set
    End Property

    Public Property SpatialFeaturesLocationIDFieldName() As String Implements ILayer.SpatialFeaturesLocationIDFieldName
        Get
            Return _SpatialFeaturesLocationIDFieldName
        End Get
        Set(ByVal value As String)
            _SpatialFeaturesLocationIDFieldName = value
        End Set
    End Property

    Public Property DateFieldName() As String Implements ILayer.DateFieldName
        Get
            Return _DateFieldName
        End Get
        Set(ByVal value As String)
            _DateFieldName = value
        End Set
    End Property

    Public Property map() As MapControl Implements ILayer.map
        Get
            Return _map
        End Get
        Set(ByVal value As MapControl)
            ' Only the first assignment takes effect, so Initialize and the event subscription run
            ' once. The field-name properties must already be set, because Initialize reads
            ' SpatialFeaturesLocationIDFieldName.
            If _map Is Nothing Then
                _map = value
                _axMap = _map.AxMap
                Initialize()
            End If
        End Set
    End Property

    Public Property CurrentDate() As DateTime Implements ILayer.CurrentDate
        Get
            Return _CurrentDate
        End Get
        Set(ByVal value As DateTime)
            ' Any exception here is swallowed. If the map is Nothing, IsDisposed throws before the
            ' date is stored, so the value is dropped silently. Redraw raises OnDrawBackBuffer,
            ' which repaints the points for the new date.
            Try
                If Not (Me.map.IsDisposed) Then
                    _CurrentDate = value
                    _axMap.Redraw()
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    '----------------------------------------------------------------------
    ' CONSTRUCTOR
    '----------------------------------------------------------------------
    Public Sub New(ByVal sShapefile As String, ByVal dt As DataTable, ByVal pRenderer As IRenderer)
        _sShapefile = sShapefile
        _dt = dt
        _pRenderer = pRenderer
    End Sub

    '----------------------------------------------------------------------
    ' METHODS
    '----------------------------------------------------------------------
    Private Sub Initialize()
        Dim pShapefile As New MapWinGIS.Shapefile()
        ' Open returns False on failure, which falls through to the exception in the Else branch.
        If (pShapefile.Open(_sShapefile)) Then
            Dim pGeoProjection As New MapWinGIS.GeoProjection
            pGeoProjection.ImportFromEPSG(_map.ProjectionEPSG)
            pGeoProjection.ImportFromWKT(_map.ProjectionWKT)
            Dim nReprojectedCount As Integer = 0

            ' Reproject returns a new shapefile in the map's projection; Nothing means
            ' reprojection failed and is turned into an exception below.
            _ReprojectedShapefile = pShapefile.Reproject(pGeoProjection, nReprojectedCount)
            pShapefile.Close()
            If (_ReprojectedShapefile Is Nothing) Then
                Throw New Exception("The shapefile could not be reprojected to EPSG:" & _map.ProjectionEPSG)
            End If

            ' FieldIndexByName returns -1 when the field is absent; the reprojected file is closed
            ' before throwing so it is not left open.
            _fldIndex = _ReprojectedShapefile.Table.FieldIndexByName(_SpatialFeaturesLocationIDFieldName)

            If (_fldIndex = -1) Then
                _ReprojectedShapefile.Close()
                Throw New Exception("The requested field does not exist in the shapefile")
            End If

            ' The layer handle is kept in _handle; the points themselves are painted by
            ' OnDrawBackBuffer.
            _handle = _axMap.AddLayer(_ReprojectedShapefile, False) 'Do not draw yet
        Else
            Throw New Exception("The shapefile could not be opened: " & _sShapefile)
        End If

        ' Without this flag the control does not raise OnDrawBackBuffer, and no points would be
        ' drawn.
        _axMap.SendOnDrawBackBuffer = True
        AddHandler _axMap.OnDrawBackBuffer, AddressOf OnDrawBackBuffer
    End Sub

    Private Sub DrawPoints(ByRef g As Graphics)
        Dim ShapeX As Double = 0.0
        Dim ShapeY As Double = 0.0
        Dim i As Integer = 0

        For i = 0 To _ReprojectedShapefile.NumShapes - 1
            'Find the data row for the location
            Dim LocationID As String = _ReprojectedShapefile.CellValue(_fldIndex, i)
            ' Quotes in the ID are doubled for the DataTable expression syntax, e.g. ID A'1 gives
            ' LocationID = 'A''1'.
            Dim sFilter As String = Me.ReportLocationIDFieldName & " = '" & LocationID.Replace("'", "''") & "'"

            If (_CurrentDate.HasValue) Then
                ' Dates in a DataTable expression sit between # signs; invariant formatting keeps
                ' Select parsing independent of the current culture.
                sFilter &= " AND " & Me.DateFieldName & " = #" & Me.CurrentDate.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#"
            End If

            Dim drs() As DataRow = _dt.Select(sFilter)

            ' A feature is drawn only when exactly one row matches; zero or several matches leave
            ' it blank for this redraw.
            If (drs.Length = 1) Then
                'Point X,Y
                Dim shp As MapWinGIS.Shape = _ReprojectedShapefile.Shape(i)
                ' Only the first vertex is used, so each shape is treated as a single point.
                ShapeX = shp.Point(0).x
                ShapeY = shp.Point(0).y

                'Alter the point's style
                If TypeOf (_pRenderer) Is cClassRenderer Then
                    Dim oSymbology As cSpatialSymbology = _pRenderer.GetSymbology(drs(0))
                    DrawPoint(g, ShapeX, ShapeY, oSymbology)
                End If

                If TypeOf (_pRenderer) Is cPiechartRenderer Then

                    ' GDI+ measures angles clockwise from the positive x-axis, so -90 starts the
                    ' first slice at twelve o'clock.
                    Dim TotalAngle As Double = -90
                    Dim drCurrent As DataRow = drs(0)
                    Dim iTotalValueForDate As Double = 0

                    ' The first pass totals all rule values so that the second pass can turn each
                    ' value into a share of 360 degrees.
                    For Each oRule As cSymbologyRule In _pRenderer.Rules
                        Dim dValue As Double = drCurrent(oRule.RollupValueField)
                        iTotalValueForDate += dValue
                    Next

                    For Each oRule As cSymbologyRule In _pRenderer.Rules
                        Dim dValue As Double = drCurrent(oRule.RollupValueField)
                        ' With values 1 and 3, the total is 4: the first slice sweeps 90 degrees
                        ' from -90, and the second sweeps 270 degrees from 0.
                        Dim dPercent As Double = dValue / iTotalValueForDate
                        Dim ArcAngle As Double = dPercent * 360
                        DrawPieSlice(g, ShapeX, ShapeY, TotalAngle, ArcAngle, oRule.Symbology)
                        TotalAngle += ArcAngle
                    Next

                End If
            End If
        Next
    End Sub

    Private Sub DrawPieSlice(ByRef g As Graphics, ByVal PointX As Double, ByVal PointY As Double, _
                  ByVal StartAngle As Double, ByVal SweepAngle As Double, ByVal oSymbology As cSpatialSymbology)
        Dim oBrush As SolidBrush
        Dim clrFill As Color
        Dim PointSize As Double
        Dim CurrentScale As Double
        Dim pixX As Double
        Dim pixY As Double
        Dim pointSizeInt As Int32

        ' Converts map coordinates to pixel coordinates of the control, which match the back
        ' buffer's device context.
        _axMap.ProjToPixel(PointX, PointY, pixX, pixY)
        ' Implicit Double to Int32 conversion rounds to the nearest integer, with ties going to
        ' even.
        Dim centerX As Int32 = pixX
        Dim centerY As Int32 = pixY

        'The point size based on the MapScale
        CurrentScale = _axMap.CurrentScale
        PointSize = Me.GetPointSize(CurrentScale, oSymbology)
        pointSizeInt = PointSize

        'Draw the point
        centerX -= pointSizeInt / 2
        centerY -= pointSizeInt / 2

        'Do some drawing
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        clrFill = Color.FromArgb(oSymbology.FillAlpha, oSymbology.FillRed, oSymbology.FillGreen, oSymbology.FillBlue)
        oBrush = New SolidBrush(clrFill)
        g.FillPie(oBrush, New Rectangle(centerX, centerY, pointSizeInt, pointSizeInt), StartAngle, SweepAngle)
        oBrush.Dispose()
        Using oPen As New Pen(Color.Black, 1)
            g.DrawPie(oPen, New Rectangle(centerX, centerY, pointSizeInt, pointSizeInt), CSng(StartAngle), CSng(SweepAngle))
        End Using
    End Sub

    ''' <summary>
    ''' Sizes a symbol by scale: at or below SizeMaxScale (zoomed in) it gets SizeMax, above
    ''' SizeMinScale it gets SizeMin, and in between it interpolates linearly. For example, SizeMin
    ''' 4, SizeMax 12, SizeMinScale 100000, SizeMaxScale 10000 and scale 55000 give 4 +
    ''' (45000/90000)*8 = 8.
    ''' </summary>
    Public Function GetPointSize(ByVal MapScale As Double, ByVal oSymbology As cSpatialSymbology) As Double
        If MapScale < oSymbology.SizeMaxScale Then
            Return oSymbology.SizeMax
        ElseIf MapScale > oSymbology.SizeMinScale Then
            Return oSymbology.SizeMin
        Else
            Return oSymbology.SizeMin + _
            ((oSymbology.SizeMinScale - MapScale) / (oSymbology.SizeMinScale - oSymbology.SizeMaxScale)) * (oSymbology.SizeMax - oSymbology.SizeMin)
        End If
    End Function

    Private Sub DrawPoint(ByRef g As Graphics, ByVal PointX As Double, ByVal PointY As Double, ByVal oSymbology As cSpatialSymbology)
        Dim oBrush As SolidBrush

        Dim CurrentScale As Double
        Dim PointSize As Double
        Dim pointSizeInt As Integer
        Dim pixX As Double
        Dim pixY As Double

        _axMap.ProjToPixel(PointX, PointY, pixX, pixY)

        'The point size based on the MapScale
        CurrentScale = _axMap.CurrentScale
        PointSize = Me.GetPointSize(CurrentScale, oSymbology)
        ' Convert.ToInt32 rounds half to even, so a size of 8.5 becomes 8.
        pointSizeInt = Convert.ToInt32(PointSize)

        'Draw the point
        pixX = pixX - (pointSizeInt / 2)
        pixY = pixY - (pointSizeInt / 2)

        'Do some drawing
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        'Translucent black shadow
        Dim oTransBlack As Color
        Dim iAlpha As Integer = oSymbology.FillAlpha
        oTransBlack = Color.FromArgb(40, Color.Black)
        Using oShadowBrush As New SolidBrush(oTransBlack)
            ' The shadow is offset 4 pixels right and down and painted first, so the symbol fill
            ' covers most of it.
            g.FillEllipse(oShadowBrush, New Rectangle(pixX + 4, pixY + 4, pointSizeInt, pointSizeInt))
        End Using

        'Draw the symbol
        Dim clrFill As Color
        clrFill = Color.FromArgb(iAlpha, oSymbology.FillRed, oSymbology.FillGreen, oSymbology.FillBlue)
        oBrush = New SolidBrush(clrFill)
        g.FillEllipse(oBrush, New Rectangle(pixX, pixY, pointSizeInt, pointSizeInt))
        oBrush.Dispose()
        Using oPen As New Pen(Color.Black)
            g.DrawEllipse(oPen, New Rectangle(pixX, pixY, pointSizeInt, pointSizeInt))
        End Using
    End Sub

    Public Event SpatialVisualizationExceptionThrown As ILayer.SpatialVisualizationExceptionThrownEventHandler Implements ILayer.SpatialVisualizationExceptionThrown

    Private Sub OnDrawBackBuffer(ByVal sender As Object, ByVal e As AxMapWinGIS._DMapEvents_OnDrawBackBufferEvent)
        Dim g As Graphics = Nothing
        Try
            ' Wraps the control's back-buffer device context; the Finally block disposes the
            ' wrapper on every redraw, even after an error.
            g = Graphics.FromHdc(e.backBuffer)
            DrawPoints(g)
        Catch ex As Exception
            ' The first failing point stops drawing for this redraw; the exception is wrapped with
            ' this class and method name and handed to subscribers.
            Dim soSVE As New SpatialVisualizationException(ex, MethodBase.GetCurrentMethod().DeclaringType.FullName, MethodBase.GetCurrentMethod().Name)
            RaiseEvent SpatialVisualizationExceptionThrown(soSVE)
        Finally
            If g IsNot Nothing Then g.Dispose()
        End Try
    End Sub
End Class
