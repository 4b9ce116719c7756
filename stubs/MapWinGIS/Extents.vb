' Stands in for the MapWinGIS ActiveX map control: a rectangle in map coordinates.
Namespace MapWinGIS

    Public Class Extents
        Private _xMin, _yMin, _xMax, _yMax As Double

        Public ReadOnly Property xMin As Double
            Get
                Return _xMin
            End Get
        End Property

        Public ReadOnly Property yMin As Double
            Get
                Return _yMin
            End Get
        End Property

        Public ReadOnly Property xMax As Double
            Get
                Return _xMax
            End Get
        End Property

        Public ReadOnly Property yMax As Double
            Get
                Return _yMax
            End Get
        End Property

        ''' <summary>
        ''' This stub takes four bounds; MapWinGIS's SetBounds also takes zMin and zMax.
        ''' </summary>
        Public Sub SetBounds(xMin As Double, yMin As Double, xMax As Double, yMax As Double)
            _xMin = xMin : _yMin = yMin : _xMax = xMax : _yMax = yMax
        End Sub
    End Class

End Namespace
