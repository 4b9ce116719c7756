''' <summary>
''' The "Indicators" group of an eco region. It has one child per focal species group that has
''' indicator rows in this run.
''' </summary>
Friend Class GeneralIndicatorGroupTreeNode
    Inherits BaseEcoRegionTreeNode

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal ecoRegionID As Integer, ByVal groupingNodeDisplayName As String, ByVal groupingNodeDescription As String)
        MyBase.New(runID, scenarioID, ecoRegionID, "IndicatorsTreeNode", groupingNodeDisplayName, groupingNodeDescription)
        Me.SetImagesByKey("IndicatorGroupNodeKey")
    End Sub

    Public Overrides Sub RefreshChildren()

        Try

            'Get the core IndicatorGroupInfo rows for this group and add a grouping node for each
            Dim filter As String = String.Format(
            "{0}={1} AND {2}={3}",
            "EcoRegionDisplayID", Me.EcoRegionID,
            "IndicatorGroupCategoryID", CInt(InternalGlobals.IndicatorGroupClass.Indicator)
        )
            ' Only groups in the Indicators category for this region are read, in SortOrder,
            ' which sets the order of the species groups.
            Dim dRows() As DataRow = g_AppState.IndicatorGroupInfo.Select(filter, "SortOrder")

            Dim focalSpeciesGroupID As Integer
            Dim name As String
            Dim node As FocalSpeciesGroupTreeNode
            For Each dRow As DataRow In dRows
                'Get the key values
                focalSpeciesGroupID = CInt(dRow("IndicatorGroupID"))
                name = CStr(dRow("IndicatorGroupName"))
                'Create and add the node
                node = New FocalSpeciesGroupTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, focalSpeciesGroupID, name, Nothing)
                ' The subtree is built before the emptiness check, so a species group with no
                ' matching indicators is dropped. An exception ends the loop silently and
                ' keeps the groups already added.
                node.RefreshChildren()
                'Only add the Focal Species subtree if there is data in it.
                If node.Nodes.Count > 0 Then
                    Me.Nodes.Add(node)
                End If
            Next

        Catch ex As Exception
            'Skip it
        End Try

    End Sub

End Class
