''' <summary>
''' Indicator node for a single input assumption. It adds nothing to the indicator base, so its
''' children are the review and data file groups built by the inherited refresh.
''' </summary>
Friend Class InputAssumptionsTreeNode
    Inherits BaseIndicatorTreeNode

    ''' <summary>
    ''' Constructor for InputAssumptionsTreeNode.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(
        ByVal runID As Integer,
        ByVal scenarioID As Integer,
        ByVal ecoRegionID As Integer,
        ByVal indicatorID As Integer,
        ByVal dataInstanceID As Integer,
        ByVal metaDataDisplayName As String,
        ByVal metaDataDescription As String
    )
        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, metaDataDisplayName, metaDataDescription)
    End Sub

End Class
