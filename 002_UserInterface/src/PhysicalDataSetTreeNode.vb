''' <summary>
''' Indicator node for one physical data set. All state and child building come from the indicator
''' base, which gives it review and data file groups when refreshed.
''' </summary>
Friend Class PhysicalDataSetTreeNode
    Inherits BaseIndicatorTreeNode

    ''' <summary>
    ''' Constructor for PhysicalDataSetTreeNode.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal ecoRegionID As Integer, ByVal indicatorID As Integer, ByVal dataInstanceID As Integer, ByVal metaDataDisplayName As String, ByVal metaDataDescription As String)
        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, metaDataDisplayName, metaDataDescription)
    End Sub

End Class
