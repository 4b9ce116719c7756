''' <summary>
''' An EFT indicator. Its children come in this order: input assumptions group, hazard
''' thresholds, reviews, data files, each only when it has content.
''' </summary>
Friend Class GeneralIndicatorTreeNode
    Inherits BaseIndicatorTreeNode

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

    ''' <summary>
    ''' The call order here sets the order of the child nodes.
    ''' </summary>
    Public Overrides Sub RefreshChildren()

        AddInputAssumptionsNodes()
        AddHazardThresholdsNode()
        MyBase.RefreshDataReviewNodes()
        MyBase.RefreshDataFileNodes()

    End Sub

    Private Sub AddInputAssumptionsNodes()

        'See if there are any input assumptions associated with this indicator.
        'For this scenario, add a grouping node with children for each one. If
        'None, just skip it.
        'Add a grouping node for input assumptions.
        Dim iaGroupNode As InputAssumptionsGroupTreeNode = New InputAssumptionsGroupTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, Me.IndicatorID, Me.DataInstanceID)
        iaGroupNode.RefreshChildren()
        If iaGroupNode.Nodes.Count > 0 Then
            Me.Nodes.Add(iaGroupNode)
        End If

    End Sub

    Private Sub AddHazardThresholdsNode()

        'See if there is a hazard thresholds for this indicator.If so, add a node for it.
        Try

            ' The filter has no eco region term, so the same thresholds row is found for this
            ' indicator under every region.
            Dim filter As String = String.Format(
                "{0}={1} AND {2}={3} AND {4}={5}",
                "RunID", Me.RunID,
                "IndicatorID", Me.IndicatorID,
                "MetaDataTypeID", CInt(InternalGlobals.MetaDataType.HazardThresholds)
            )

            Dim dRows() As DataRow = g_AppState.ScenarioDetails.Select(
                filter
                )

            'If none, do nothing
            'If there is any other than 1, don't know what's wrong, but ignore your job and get outta here.
            If dRows.Length <> 1 Then Exit Try

            'If there is one, process it.
            Dim dRow As DataRow = dRows(0)
            Dim dataInstanceID As Integer
            Dim thresholdsName, thresholdsDescription As String
            dataInstanceID = CInt(dRow("DataInst_ThreshID"))
            thresholdsName = g_AppState.GetIndicatorNameByDataInstanceID(dataInstanceID)
            thresholdsDescription = g_AppState.GetIndicatorDescriptionByDataInstanceID(dataInstanceID)
            'Add the node.
            Dim tNode As New HazardThresholdsTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, Me.DataInstanceID, dataInstanceID)
            ' The thresholds node builds its own children before it is added.
            tNode.RefreshChildren()
            Me.Nodes.Add(tNode)

        Catch ex As Exception
            'Skip it
        End Try

    End Sub

End Class
