''' <summary>
''' Grouping node that lists an indicator's input assumptions for one run. RefreshChildren filters
''' the shared scenario details table by run, input-assumption metadata type and indicator. It then
''' builds one child per matching row in IndicatorSortOrder, each child carrying that row's own data
''' instance ID. The indicator node that owns this group attaches it only when the group ends up
''' with children.
''' </summary>
Friend Class InputAssumptionsGroupTreeNode
    Inherits BaseIndicatorTreeNode

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal ecoRegionID As Integer, ByVal indicatorID As Integer, ByVal dataInstanceID As Integer)
        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, "Input Assumptions", "Input assumptions for this indicator")
        Me.SetImagesByKey("DocumentFolderNodeKey")
    End Sub

    ''' <summary>
    ''' Existing children are not cleared here; the callers shown build a fresh group node and call
    ''' this once on it.
    ''' </summary>
    Public Overrides Sub RefreshChildren()

        Try

            'Get the IndicatorInstance info for each input assumption for this indicator
            Dim filter As String = String.Format(
            "{0}={1} AND {2}={3} AND {4}={5}",
            "RunID", Me.RunID,
            "MetaDataTypeID", CInt(InternalGlobals.MetaDataType.InputAssumption),
            "IndicatorID", Me.IndicatorID
        )
            Dim vw As New DataView(
                g_AppState.ScenarioDetails,
                filter,
                "IndicatorSortOrder",
                DataViewRowState.CurrentRows
            )
            Dim indicatorName As String
            Dim indicatorDescription As String
            Dim dataInstanceID As Integer
            Dim rowIndicatorID As Integer
            Dim node As InputAssumptionsTreeNode
            For Each drv As DataRowView In vw
                'Get the key values
                rowIndicatorID = CInt(drv.Row("IndicatorID"))
                ' Each child keeps this group's indicator ID but takes its own row's data instance
                ' ID. Its reviews and data files are therefore looked up per assumption, not per
                ' indicator.
                dataInstanceID = CInt(drv.Row("DataInst_ThreshID"))
                'Use the AppState lookups to ensure we get the proper [Derived] Indicator Name.
                indicatorName = g_AppState.GetIndicatorNameByDataInstanceID(dataInstanceID)
                indicatorDescription = g_AppState.GetIndicatorDescriptionByDataInstanceID(dataInstanceID)

                'Create and add the node
                node = New InputAssumptionsTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, Me.IndicatorID, dataInstanceID, indicatorName, indicatorDescription)
                ' The child has no override, so this runs the indicator base refresh, which clears
                ' the child and rebuilds its review and data file groups before it is attached.
                node.RefreshChildren()
                Me.Nodes.Add(node)
            Next

        Catch ex As Exception
            ' A failure, for example CInt or CStr on a null column, ends the loop. Children added
            ' before the failure stay, and the error goes to the shared UI handler with this class
            ' and method name.
            Call ErrorHandling.UIHandleException(
                ex,
                System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName,
                System.Reflection.MethodBase.GetCurrentMethod().Name,
                False
            )
        End Try

    End Sub

End Class
