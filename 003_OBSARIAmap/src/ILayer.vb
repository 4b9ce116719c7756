''' <summary>
''' Map layer contract: its MapControl, an error event, and data-binding field names linking report
''' rows to spatial features by location and date.
''' </summary>
Public Interface ILayer
    Property map() As MapControl
    Event SpatialVisualizationExceptionThrown(ByVal exception As SpatialVisualizationException)

    'Databinding-only Properties
    Property ReportLocationIDFieldName() As String
    Property SpatialFeaturesLocationIDFieldName() As String
    Property DateFieldName() As String
    Property CurrentDate() As Date

End Interface
