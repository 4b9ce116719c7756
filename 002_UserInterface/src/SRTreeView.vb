''' <summary>
''' Base checkbox tree view for report selection. BaseInitialize turns on checkboxes and tooltips
''' and binds the EFTDocument; this must happen before RefreshSelectedNodeState or
''' BaseSaveSelectedNodeState, since both read through Document. The report methods walk
''' GetCheckboxNodeCollection, casting each item to SRReportNode, and match nodes by report type,
''' report ID and indicator ID.
''' </summary>
Public Class SRTreeView
    Inherits BaseTreeView

    Public Sub New()
        ' A new view counts as initializing until a subclass's Initialize clears the flag.
        Me.m_IsInitializing = True
    End Sub

    Public Sub BaseInitialize(ByVal Document As EFTDocument)
        Me.CheckBoxes = True
        Me.ShowNodeToolTips = True
        Me.m_Document = Document
    End Sub

    Public ReadOnly Property Document As EFTDocument
        Get
            Return Me.m_Document
        End Get
    End Property

    Private m_Document As EFTDocument

    Public Property Initializing As Boolean
        Get
            Return Me.m_IsInitializing
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsInitializing = value
        End Set
    End Property

    Private m_IsInitializing As Boolean

    Public Sub ExpandTopLevelNodes()

        For Each topLevelNode As TreeNode In Nodes
            topLevelNode.Expand()
        Next

    End Sub

    ' Mono draws a checkbox on every node (HideUnwantedCheckboxes' state-image message does nothing
    ' there): a node without a report can't be ticked, as where its checkbox is hidden.
    Protected Overrides Sub OnBeforeCheck(ByVal e As TreeViewCancelEventArgs)
        If Not TypeOf e.Node Is CheckboxTreeNode Then e.Cancel = True
        MyBase.OnBeforeCheck(e)
    End Sub

    Public Sub ClearEmptyTopLevelNodes()

        If (Me.Nodes.Count = 0) Then
            Return
        End If

        ' Iterates backward so that removing a node does not shift the indexes still to be
        ' visited.
        For i As Integer = Me.Nodes.Count - 1 To 0 Step -1
            Dim node = Me.Nodes(i)
            If node.Nodes.Count = 0 Then
                Me.Nodes.Remove(node)
            End If
        Next

    End Sub

    Public Sub ShowSelectedReports()
        Dim reportNodes As List(Of BaseTreeNode) = Me.GetCheckboxNodeCollection

        ' EnsureVisible expands the parents and scrolls, so each checked report can be seen.
        For Each node As SRReportNode In reportNodes
            If node.Checked Then
                node.EnsureVisible()
            End If
        Next
    End Sub

    Public Sub ClearSelectedReports()
        Dim allNodes As List(Of BaseTreeNode) = Me.GetAllNodesCollection
        ' Unchecks every checkbox node and collapses every node, whether or not it has a checkbox.
        For Each node In allNodes
            If TypeOf node Is CheckboxTreeNode Then
                node.Checked = False
            End If
            node.Collapse()
        Next

    End Sub

    Public Sub SelectReport(ByVal ReportType As InternalGlobals.XLReportType, ByVal nReportID As Integer, ByVal nIndicatorID As Integer, ByVal bSelected As Boolean)

        Dim reportNodes As List(Of BaseTreeNode) = Me.GetCheckboxNodeCollection
        For Each node As SRReportNode In reportNodes
            ' All three keys must match, and every node that matches, not just the first, is set.
            If node.ReportType = ReportType And node.ReportID = nReportID And node.IndicatorID = nIndicatorID Then
                node.Checked = bSelected
            End If
        Next

    End Sub

    Public Sub BaseSaveSelectedNodeState()
        Dim reportNodes As List(Of BaseTreeNode) = Me.GetCheckboxNodeCollection
        For Each node As SRReportNode In reportNodes
            ' Only checked nodes are written as selected; unchecked nodes are not cleared in the
            ' document here.
            If node.Checked Then
                Me.Document.SetReportSelected(node.ReportType, node.IndicatorID, node.ReportID, True)
            End If
        Next
    End Sub

    Public Sub RefreshSelectedNodeState()
        Dim reportNodes As List(Of BaseTreeNode) = Me.GetCheckboxNodeCollection
        For Each node As SRReportNode In reportNodes
            ' Each node's check state is overwritten from the document, so any node the document
            ' does not report as selected becomes unchecked.
            node.Checked = Me.Document.IsReportSelected(node.ReportType, node.IndicatorID, node.ReportID)
        Next
    End Sub

    Public Sub AddEcoRegionNodes()
        ' Only rows with IsImplemented=1 become eco-region nodes, added in SortOrder; the view
        ' shows current rows only, so deleted rows are left out.
        Dim view As New Data.DataView(g_AppState.EcoRegions, "IsImplemented=1", "SortOrder", Data.DataViewRowState.CurrentRows)

        For Each rowView As DataRowView In view

            Dim row As DataRow = rowView.Row
            Dim ecoRegionDisplayID As Integer = CInt(row("EcoRegionDisplayID"))
            Dim ecoRegionDisplayName As String = CStr(row("EcoRegionDisplayName"))
            Dim ecoRegionDescription As String = DatabaseUtils.DBStr(row, "EcoRegionDescription")

            Dim ecoRegionNode As New SREcoRegionNode(ecoRegionDisplayID, ecoRegionDisplayName, ecoRegionDescription)

            Me.Nodes.Add(ecoRegionNode)
        Next rowView

    End Sub

End Class
