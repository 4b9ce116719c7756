' Stands in for the MapWinGIS ActiveX map control: a point in map coordinates.
Namespace MapWinGIS

    Public Class Point
        Public Property x As Double
        Public Property y As Double
    End Class

End Namespace
