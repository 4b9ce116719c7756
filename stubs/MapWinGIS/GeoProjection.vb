' Stands in for the MapWinGIS ActiveX map control: a coordinate system, handed on to ProjNET.
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace MapWinGIS

    Public Class GeoProjection
        Friend Property CoordinateSystem As CoordinateSystem

        ''' <summary>Knows the codes ProjNET carries itself: 4326, 3857 and the WGS 84 UTM zones (326zz, 327zz).</summary>
        Public Function ImportFromEPSG(code As Integer) As Boolean
            Dim cs As CoordinateSystem = Nothing
            Select Case code
                Case 4326 : cs = GeographicCoordinateSystem.WGS84
                Case 3857 : cs = ProjectedCoordinateSystem.WebMercator
                Case 32601 To 32660 : cs = ProjectedCoordinateSystem.WGS84_UTM(code - 32600, True)
                Case 32701 To 32760 : cs = ProjectedCoordinateSystem.WGS84_UTM(code - 32700, False)
            End Select
            If cs Is Nothing Then Return False
            CoordinateSystem = cs
            Return True
        End Function

        ''' <summary>On failure the projection imported before stays.</summary>
        Public Function ImportFromWKT(wkt As String) As Boolean
            Try
                CoordinateSystem = New CoordinateSystemFactory().CreateFromWkt(wkt)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Friend Function TransformTo(target As GeoProjection) As MathTransform
            Return New CoordinateTransformationFactory().CreateFromCoordinateSystems(CoordinateSystem, target.CoordinateSystem).MathTransform
        End Function
    End Class

End Namespace
