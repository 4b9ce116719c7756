''' <summary>
''' Node for one indicator group in an eco-region, shown with the documents icon. FillChildren
''' builds up to four report-type folders in a fixed order (annual, rollup, annual spatial, rollup
''' spatial) and fills each from the report table. Only folders that received at least one report
''' are attached, so a group that has no reports ends up with no children.
''' </summary>
Friend Class SRIndicatorGroupNode
    Inherits SRGroupedIndicatorBaseNode

    Public Sub New(ByVal ecoRegionID As Integer, ByVal groupID As Integer, ByVal groupClass As InternalGlobals.IndicatorGroupClass, ByVal groupDisplayName As String, ByVal groupDescription As String)

        MyBase.New(ecoRegionID, groupID, groupClass, groupDisplayName, groupDescription)

        SetImagesByKey("DocumentsImageKey")
    End Sub

    Public Sub FillChildren()

        ' Each folder is filled before the decision to attach it, and the tree view in turn
        ' discards this whole group node when all four folders come out empty.
        Dim annualReportNode As SRIndicatorAnnualOrRollupNode = New SRIndicatorAnnualOrRollupNode(EcoRegionID, GroupID, GroupClass, InternalGlobals.XLReportType.AnnualIndicator, "Annual Reports", Nothing)
        annualReportNode.FillChildren()
        If (annualReportNode.Nodes.Count > 0) Then
            Me.Nodes.Add(annualReportNode)

        End If

        Dim indRollUpReportNode As SRIndicatorAnnualOrRollupNode = New SRIndicatorAnnualOrRollupNode(EcoRegionID, GroupID, GroupClass, InternalGlobals.XLReportType.RollupIndicator, "Rollup Reports", Nothing)
        indRollUpReportNode.FillChildren()

        If (indRollUpReportNode.Nodes.Count > 0) Then
            Me.Nodes.Add(indRollUpReportNode)

        End If

        Dim annualSpatialNode As SRIndicatorAnnualOrRollupNode = New SRIndicatorAnnualOrRollupNode(EcoRegionID, GroupID, GroupClass, InternalGlobals.XLReportType.AnnualSpatialReport, "Annual Spatial Reports", Nothing)
        annualSpatialNode.FillChildren()

        If (annualSpatialNode.Nodes.Count > 0) Then
            Me.Nodes.Add(annualSpatialNode)

        End If

        Dim rollupSpatialNode As SRIndicatorAnnualOrRollupNode = New SRIndicatorAnnualOrRollupNode(EcoRegionID, GroupID, GroupClass, InternalGlobals.XLReportType.RollupSpatialReport, "Rollup Spatial Reports", Nothing)
        rollupSpatialNode.FillChildren()

        If (rollupSpatialNode.Nodes.Count > 0) Then
            Me.Nodes.Add(rollupSpatialNode)

        End If


    End Sub
End Class
