''' <summary>
''' A rectangle in map units (the map's projection), as MapControl.Extent gives it.
''' </summary>
Public Class Extent
    Public ReadOnly Property MinX As Double
    Public ReadOnly Property MinY As Double
    Public ReadOnly Property MaxX As Double
    Public ReadOnly Property MaxY As Double

    Public Sub New(ByVal minX As Double, ByVal minY As Double, ByVal maxX As Double, ByVal maxY As Double)
        Me.MinX = minX
        Me.MinY = minY
        Me.MaxX = maxX
        Me.MaxY = maxY
    End Sub
End Class
