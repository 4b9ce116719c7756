''' <summary>
''' One eco region. Its children are the physical data group, then the indicator group, each
''' added only if it ended up non-empty.
''' </summary>
Friend Class EcoRegionTreeNode
    Inherits BaseEcoRegionTreeNode

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ecoRegionID As Integer, ByVal ecoRegionName As String, ByVal ecoRegionDescription As String)
        'No description is provided to the base node.
        MyBase.New(runID, scenarioID, ecoRegionID, "EcoRegionNode", ecoRegionName, Nothing)
        SetEcoRegionImageKeyName()
    End Sub

    Private Sub SetEcoRegionImageKeyName()

        ' The region ID is cast to EcoRegionType only to pick the icon. IDs matching no listed
        ' member get the Sac image.
        Select Case CType(Me.EcoRegionID, InternalGlobals.EcoRegionType)
            Case InternalGlobals.EcoRegionType.SacEFTOnly
                SetImagesByKey("SacEFTNodeKey")
            Case InternalGlobals.EcoRegionType.DeltaEFTOnly
                SetImagesByKey("DeltaEFTNodeKey")
            Case InternalGlobals.EcoRegionType.SacDeltaEFT
                SetImagesByKey("SacDeltaEFTNodeKey")
            Case Else
                SetImagesByKey("SacEFTNodeKey")
        End Select

    End Sub

    Public Overrides Sub RefreshChildren()

        'Remove all child nodes, then add the 'required' child nodes
        Nodes.Clear()

        'At this time, we only reports on Physical Data and Indicators.
        ' THere are no other type-specific nodes under the eco region nodes, 
        ' so I set up a grouping node to handle the set of type-specific data instance/indicator instance nodes
        ' and nothing else(because we know we won't need anything else here. If we end up making more detailed
        ' nodes for children of the eco region node, out of some logical grouping, that new set of nodes would be
        ' sibluings of the Metadata group node and sibblings of other new group nodes).

        'Start with physical data
        Dim dstGroupNode As PhysicalDataSetGroupTreeNode = New PhysicalDataSetGroupTreeNode(
        Me.RunID,
        Me.ScenarioID,
        Me.EcoRegionID,
        "Physical Data",
        Nothing
        )
        ' Building before the check keeps empty groups out, so a region can end with no
        ' children and then be left out by the tree view.
        dstGroupNode.RefreshChildren()
        If dstGroupNode.Nodes.Count > 0 Then
            Me.Nodes.Add(dstGroupNode)
        End If

        'Now add indicators.
        Dim indGroupNode As GeneralIndicatorGroupTreeNode = New GeneralIndicatorGroupTreeNode(
        Me.RunID,
        Me.ScenarioID,
        Me.EcoRegionID,
        "Indicators",
        Nothing
        )
        indGroupNode.RefreshChildren()
        If indGroupNode.Nodes.Count > 0 Then
            Me.Nodes.Add(indGroupNode)
        End If

    End Sub

End Class
