''' <summary>
''' Tree node labelled "Hazard Thresholds". Its refresh empties its children and rebuilds them with
''' the inherited data review routine.
''' </summary>
Friend Class HazardThresholdsTreeNode
    Inherits BaseIndicatorTreeNode

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal ecoRegionID As Integer, ByVal indicatorID As Integer, ByVal dataInstanceID As Integer)
        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, "Hazard Thresholds", Nothing)

        Me.SetImagesByKey("HazardThresholdsNodeKey")
    End Sub

    Public Overrides Sub RefreshChildren()
        Me.Nodes.Clear()
        Me.RefreshDataReviewNodes()
    End Sub
End Class
