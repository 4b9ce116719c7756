' Stands in for the MapWinGIS ActiveX map control: one shape, held as a NetTopologySuite geometry.
Imports NetTopologySuite.Geometries

Namespace MapWinGIS

    Public Class Shape
        Private _type As ShpfileType
        Private _coords As New List(Of Coordinate)

        ''' <summary>The shape's geometry (Nothing until it has enough points).</summary>
        Friend Property Geometry As Geometry

        ''' <summary>Index of the shapefile category the shape was assigned to by ApplyExpressions; -1 for none.</summary>
        Friend Property CategoryIndex As Integer = -1

        Public Sub New()
        End Sub

        Friend Sub New(geometry As Geometry, type As ShpfileType)
            Me.Geometry = geometry
            _type = type
        End Sub

        Public Function Create(ShpType As ShpfileType) As Boolean
            _type = ShpType
            _coords.Clear()
            Geometry = Nothing
            Return True
        End Function

        Public Function InsertPoint(NewPoint As Global.MapWinGIS.Point, ByRef PointIndex As Integer) As Boolean
            If PointIndex < 0 OrElse PointIndex > _coords.Count Then PointIndex = _coords.Count
            _coords.Insert(PointIndex, New Coordinate(NewPoint.x, NewPoint.y))
            Dim f As GeometryFactory = GeometryFactory.Default
            Select Case _type
                Case ShpfileType.SHP_POINT, ShpfileType.SHP_POINTM, ShpfileType.SHP_POINTZ
                    Geometry = f.CreatePoint(_coords(0))
                Case ShpfileType.SHP_POLYLINE, ShpfileType.SHP_POLYLINEM, ShpfileType.SHP_POLYLINEZ
                    Geometry = If(_coords.Count > 1, f.CreateLineString(_coords.ToArray()), Nothing)
                Case Else
                    Geometry = If(_coords.Count > 2, f.CreatePolygon(_coords.Concat({_coords(0)}).ToArray()), Nothing)
            End Select
            Return True
        End Function

        Public ReadOnly Property Point(PointIndex As Integer) As Global.MapWinGIS.Point
            Get
                Dim c As Coordinate = Geometry.Coordinates(PointIndex)
                Return New Global.MapWinGIS.Point With {.x = c.X, .y = c.Y}
            End Get
        End Property

        ''' <summary>Shortest distance between the two shapes; 0 when one lies inside a polygon of the other.</summary>
        Public Function Distance(shp As Shape) As Double
            Return Geometry.Distance(shp.Geometry)
        End Function
    End Class

End Namespace
