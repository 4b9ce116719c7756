''' <summary>
''' Groups the physical data set indicators of one run and eco region.
''' </summary>
Friend Class PhysicalDataSetGroupTreeNode
    Inherits BaseEcoRegionTreeNode

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal ecoRegionID As Integer, ByVal groupingNodeDisplayName As String, ByVal groupingNodeDescription As String)
        MyBase.New(runID, scenarioID, ecoRegionID, "PhyscialDataNode", groupingNodeDisplayName, groupingNodeDescription)
        Me.SetImagesByKey("PhysicalDataGroupNodeKey")
    End Sub

    ''' <summary>
    ''' Any failure is swallowed and the nodes added so far stay. If none were added, the eco
    ''' region node leaves this group out.
    ''' </summary>
    Public Overrides Sub RefreshChildren()

        Try

            'Add one Type-specific node for each physical data indicator.
            ' NOTE: This is pretty much ugly hard code for now (3/11/09).
            '       We want to limit the user to a single physical-data per indicator
            '       ASt his presents (requirements as understood at this time) we would only need a single datainstance/threshold per indicator
            '       (basically no hazard threhsolds for physical data as it exists - or some such thing).
            '       The dataview is set up to sort by SortOrder rather than named order to ensure proper arrangement (flow down with indicator order) 
            '       in the tree.
            Dim filter As String = String.Format(
                "{0}={1} AND {2}={3} AND {4}={5}",
                "RunID", Me.RunID,
                "EcoRegionDisplayID", Me.EcoRegionID,
                "MetaDataTypeID", CInt(InternalGlobals.MetaDataType.PhysicalDataSet)
            )
            ' Sorting by IndicatorSortOrder makes physical data follow the same order as the
            ' indicators. The filter matches on RunID; ScenarioID plays no part.
            Dim vw As DataView = New DataView(
                g_AppState.ScenarioDetails,
                filter,
                "IndicatorSortOrder",
                DataViewRowState.CurrentRows
            )

            Dim indicatorName As String
            Dim indicatorDescription As String
            Dim dataInstanceID As Integer
            Dim indicatorID As Integer
            Dim node As PhysicalDataSetTreeNode

            For Each drv As DataRowView In vw
                'Get the key values
                indicatorID = CInt(drv.Row("IndicatorID"))
                indicatorName = CStr(drv.Row("IndicatorName"))
                indicatorDescription = CStr(drv.Row("IndicatorDescription"))
                ' DataInst_ThreshID becomes the node's data instance ID, which its review
                ' group matches against DataInstanceID.
                dataInstanceID = CInt(drv.Row("DataInst_ThreshID"))
                'Create and add the node
                node = New PhysicalDataSetTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, indicatorID, dataInstanceID, indicatorName, indicatorDescription)
                ' Each node builds its reviews and data files before it is added.
                node.RefreshChildren()
                Me.Nodes.Add(node)
            Next

        Catch ex As Exception
            'skip it
        End Try

    End Sub

End Class
