''' <summary>
''' Holds symbology rules and picks a cSpatialSymbology for a given DataRow.
''' </summary>
Public Interface IRenderer
    Sub AddRule(ByVal oRule As cSymbologyRule)
    Function GetSymbology(ByVal dr As DataRow) As cSpatialSymbology
    ReadOnly Property Rules() As List(Of cSymbologyRule)
End Interface
