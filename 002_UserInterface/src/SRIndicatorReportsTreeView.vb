''' <summary>
''' Builds the checkbox report trees, grouped by eco-region: one tree for the indicator reports of a
''' chosen group class and one for diagnostic reports. Each Initialize raises the Initializing flag,
''' binds the document, adds the eco-region nodes and fills each region with folder nodes that query
''' shared report tables. It then prunes empty regions, restores check states from the document and
''' expands the top level, and only after all of that clears the flag.
''' </summary>
Friend Class SRIndicatorReportsTreeView
    Inherits SRTreeView

    Public Sub New()

    End Sub

    Public Sub Initialize(ByVal Document As EFTDocument, ByVal groupClass As InternalGlobals.IndicatorGroupClass)
        ' The flag stays True through the whole rebuild, including the check-state refresh near
        ' the end.
        Me.Initializing = True

        BaseInitialize(Document)

        AddEcoRegionNodes()

        For Each node As SREcoRegionBaseNode In Me.Nodes
            ' For example, group class value k and region 2 give "IndicatorGroupCategoryID=k AND
            ' EcoRegionDisplayID=2", and the groups come back in SortOrder.
            Dim qualifiedIndicatorGroupFilterExpr As String = String.Format("{0}={1} AND {2}={3}", "IndicatorGroupCategoryID", CInt(groupClass), "EcoRegionDisplayID", node.EcoRegionID)
            Dim rowArr As DataRow() = g_AppState.IndicatorGroupInfo.Select(qualifiedIndicatorGroupFilterExpr, "SortOrder")

            For Each row As DataRow In rowArr
                Dim indicatorGroupID As Integer = CInt(row("IndicatorGroupID"))
                Dim indicatorGroupName As String = CStr(row("IndicatorGroupName"))

                Dim indicatorGroupNode = New SRIndicatorGroupNode(node.EcoRegionID, indicatorGroupID, groupClass, indicatorGroupName, Nothing)

                indicatorGroupNode.FillChildren()

                ' A group with no reports of any type is skipped, so a region can be left with no
                ' children; ClearEmptyTopLevelNodes then removes that region.
                If indicatorGroupNode.Nodes.Count > 0 Then
                    node.Nodes.Add(indicatorGroupNode)
                End If
            Next row
        Next node

        ClearEmptyTopLevelNodes()
        RefreshSelectedNodeState()
        ExpandTopLevelNodes()
        Me.Initializing = False
    End Sub

End Class

''' <summary>
''' Diagnostic counterpart of the indicator folder node: it is keyed only by eco-region and report
''' type, with no group, and it reads the AllReports table.
''' </summary>
Friend Class SRDiagnosticAnnualOrRollupNode
    Inherits SREcoRegionBaseNode

    Public Sub New(ByVal ecoRegionID As Integer, ByVal reportType As InternalGlobals.XLReportType, ByVal displayName As String, ByVal description As String)
        MyBase.New(ecoRegionID, displayName, description)
        ' reportType may be AnnualDiagnostic or RollupDiagnostic
        m_ReportType = reportType
        SetImagesByKey("DocumentsImageKey")
    End Sub

    Private ReadOnly m_ReportType As InternalGlobals.XLReportType

    Public Sub FillChildren()

        ' For example, "XLReportTypeID=<type value> AND EcoRegionDisplayID=2", sorted by
        ' XLReportName.
        Dim reportFilterExpr As String = String.Format("{0}={1} AND {2}={3}", "XLReportTypeID", CInt(m_ReportType), "EcoRegionDisplayID", EcoRegionID)
        Dim rowArr As DataRow() = g_AppState.AllReports.Select(reportFilterExpr, "XLReportName")
        Dim reportNode As SRReportNode

        For Each row As DataRow In rowArr

            Dim xlReportID As Integer = CInt(row("XLReportID"))
            Dim reportName As String = CStr(row("XLReportName"))
            Dim reportDescription As String = Nothing
            If row("XLReportDescription") IsNot DBNull.Value Then
                reportDescription = CStr(row("XLReportDescription"))
            End If
            ' Diagnostic reports carry INDICATOR_NOT_APPLICABLE as their indicator ID, and that
            ' value still takes part in SelectReport matching and in the document lookups.
            reportNode = New SRReportNode(reportName, reportDescription, INDICATOR_NOT_APPLICABLE, xlReportID, m_ReportType)

            Me.Nodes.Add(reportNode)
        Next row

    End Sub

End Class

''' <summary>
''' Each eco-region gets up to three diagnostic folders (annual, rollup and annual spatial) and has
''' no rollup-spatial folder.
''' </summary>
Public Class SRDiagnosticReportsTreeView
    Inherits SRTreeView

    Public Sub New()

    End Sub

    Public Sub Initialize(ByVal Document As EFTDocument)
        Me.Initializing = True

        BaseInitialize(Document)

        AddEcoRegionNodes()

        Dim annualReportNode As SRDiagnosticAnnualOrRollupNode
        Dim rollupReportNode As SRDiagnosticAnnualOrRollupNode
        Dim annualSpatialReportNode As SRDiagnosticAnnualOrRollupNode
        ' Every top-level node is cast to SREcoRegionNode, which holds because AddEcoRegionNodes
        ' added only nodes of that type just before.
        For Each ecoRegionNode As SREcoRegionNode In Me.Nodes

            annualReportNode = New SRDiagnosticAnnualOrRollupNode(ecoRegionNode.EcoRegionID, InternalGlobals.XLReportType.AnnualDiagnostic, "Annual Reports", Nothing)
            annualReportNode.FillChildren()

            If (annualReportNode.Nodes.Count > 0) Then
                ecoRegionNode.Nodes.Add(annualReportNode)
            End If

            rollupReportNode = New SRDiagnosticAnnualOrRollupNode(ecoRegionNode.EcoRegionID, InternalGlobals.XLReportType.RollupDiagnostic, "Rollup Reports", Nothing)
            rollupReportNode.FillChildren()

            If (rollupReportNode.Nodes.Count > 0) Then
                ecoRegionNode.Nodes.Add(rollupReportNode)
            End If

            annualSpatialReportNode = New SRDiagnosticAnnualOrRollupNode(ecoRegionNode.EcoRegionID, InternalGlobals.XLReportType.AnnualDiagnosticSpatial, "Annual Spatial Reports", Nothing)
            annualSpatialReportNode.FillChildren()

            If (annualSpatialReportNode.Nodes.Count > 0) Then
                ecoRegionNode.Nodes.Add(annualSpatialReportNode)
            End If

        Next ecoRegionNode

        ClearEmptyTopLevelNodes()
        RefreshSelectedNodeState()
        ExpandTopLevelNodes()
        Me.Initializing = False
    End Sub

End Class
