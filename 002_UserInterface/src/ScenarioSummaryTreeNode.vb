''' <summary>
''' Fixed top-level node with preset name, display text, description and image; it builds no
''' children.
''' </summary>
Friend Class ScenarioSummaryTreeNode
    Inherits BaseScenarioDetailsTreeNode

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer)
        MyBase.New(runID, scenarioID, "ScenarioSummaryNode", "Scenario Summary", "General information about this scenario")
        Me.SetImagesByKey("ScenarioSummaryNodeKey")
    End Sub

End Class
