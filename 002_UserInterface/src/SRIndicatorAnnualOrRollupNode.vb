''' <summary>
''' Folder node that lists the reports of one indicator group, eco-region and report type. The
''' constructor stores the report type and picks the icon from it. FillChildren must then be called:
''' it queries the shared IndicatorReports table and adds one SRReportNode for each matching row.
''' Callers such as SRIndicatorGroupNode check Nodes.Count afterwards and drop the folder if it is
''' still empty.
''' </summary>
Friend Class SRIndicatorAnnualOrRollupNode
    Inherits SRGroupedIndicatorBaseNode

    Public Sub New(ByVal ecoRegionID As Integer, ByVal groupID As Integer, ByVal groupClass As InternalGlobals.IndicatorGroupClass, ByVal reportType As InternalGlobals.XLReportType, ByVal displayName As String, ByVal description As String)
        MyBase.New(ecoRegionID, groupID, groupClass, displayName, description)
        ' reportType may be AnnualIndicator, AnnualSpatialReport, RollupIndicator, or RollupSpatialReport
        m_ReportType = reportType
        ' Annual and annual-spatial types share one icon, and rollup and rollup-spatial share
        ' another; any other type sets no image here.
        Select Case reportType
            Case InternalGlobals.XLReportType.AnnualIndicator
                SetImagesByKey("AnnualImageKey")
            Case InternalGlobals.XLReportType.RollupIndicator
                SetImagesByKey("RollupImageKey")
            Case InternalGlobals.XLReportType.AnnualSpatialReport
                SetImagesByKey("AnnualImageKey")
            Case InternalGlobals.XLReportType.RollupSpatialReport
                SetImagesByKey("RollupImageKey")
        End Select

    End Sub

    Private ReadOnly m_ReportType As InternalGlobals.XLReportType

    Public Sub FillChildren()
        ' For example, group 3 and region 2 give "IndicatorGroupID=3 AND XLReportTypeID=<the
        ' report type's integer value> AND EcoRegionDisplayID=2", and the matching rows come back
        ' sorted by XLReportName.
        Dim indicatorFilterExpr As String = String.Format("{0}={1} AND {2}={3} AND {4}={5}", "IndicatorGroupID", GroupID, "XLReportTypeID", CInt(m_ReportType), "EcoRegionDisplayID", EcoRegionID)
        Dim rowArr As DataRow() = g_AppState.IndicatorReports.Select(indicatorFilterExpr, "XLReportName")

        For Each dataRow As DataRow In rowArr
            Dim indicatorID As Integer = CInt(dataRow("IndicatorID"))
            Dim xlReportID As Integer = CInt(dataRow("XLReportID"))
            Dim reportName As String = CStr(dataRow("XLReportName"))
            Dim reportDescription As String = Nothing
            ' A null description is left as Nothing rather than converted, since CStr on
            ' DBNull.Value throws.
            If dataRow("XLReportDescription") IsNot DBNull.Value Then
                reportDescription = CStr(dataRow("XLReportDescription"))
            End If

            Dim reportNode = New SRReportNode(reportName, reportDescription, indicatorID, xlReportID, m_ReportType)
            Me.Nodes.Add(reportNode)
        Next dataRow

    End Sub

End Class
