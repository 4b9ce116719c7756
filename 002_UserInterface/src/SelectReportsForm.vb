''' <summary>
''' Modal dialog in which the user picks reports on three tree views (species, indicator,
''' diagnostic) and then writes those picks back into an EFTDocument. ShowForm creates the form,
''' fills the trees from the document and reopens the tab last used. While the dialog is open,
''' checking a report in the species tree mirrors the check in the indicator tree and the reverse,
''' with handlers briefly detached so the two trees do not echo each other. On OK, the document's
''' selected reports are cleared and rebuilt from all three trees, and the current tab is stored.
''' Other parts of the app are notified only when the dialog ends with OK.
''' </summary>
Public Class SelectReportsForm

    Private m_Document As EFTDocument

    Public ReadOnly Property Document() As EFTDocument
        Get
            Return m_Document
        End Get
    End Property

    ''' <summary>
    ''' Trees are filled inside a wait state because initialisation runs before the dialog appears.
    ''' The selection broadcast is sent only for an OK result, and the form is disposed explicitly
    ''' because a form shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    Public Shared Sub ShowForm(ByVal Document As EFTDocument)
        Dim f As New SelectReportsForm
        f.m_Document = Document

        g_AppState.SetWaitState(True)
        f.InitializeTrees()
        f.RestoreCurrentTab()
        g_AppState.SetWaitState(False)

        If f.ShowDialog(g_AppState.MainWindow) = Windows.Forms.DialogResult.OK Then
            g_AppState.BroadcastReportSelectionsChanged()
        End If
        f.Dispose()

    End Sub

    ''' <summary>
    ''' Any tab other than the species or indicator tab is stored as Diagnostic.
    ''' </summary>
    Private Sub SaveCurrentTab()
        If ReportsTabControl.SelectedTab Is SpeciesTab Then
            Document.CurrentXLReportsCategory = XLReportCategory.Species
        ElseIf ReportsTabControl.SelectedTab Is IndicatorTab Then
            Document.CurrentXLReportsCategory = XLReportCategory.Indicator
        Else
            Document.CurrentXLReportsCategory = XLReportCategory.Diagnostic
        End If
    End Sub

    ''' <summary>
    ''' Does the reverse of SaveCurrentTab. Any category other than Species or Indicator opens the
    ''' diagnostic tab.
    ''' </summary>
    Public Sub RestoreCurrentTab()
        If Document.CurrentXLReportsCategory = XLReportCategory.Species Then
            ReportsTabControl.SelectedTab = SpeciesTab
        ElseIf Document.CurrentXLReportsCategory = XLReportCategory.Indicator Then
            ReportsTabControl.SelectedTab = IndicatorTab
        Else
            ReportsTabControl.SelectedTab = DiagnosticTab
        End If
    End Sub

    ''' <summary>
    ''' Must run after m_Document is set, because each tree is built from Document. The diagnostic
    ''' tree takes no indicator group class.
    ''' </summary>
    Public Sub InitializeTrees()
        'initialize the three tree views
        Me.TreeViewSpeciesReports.Initialize(Document, IndicatorGroupClass.Species)
        Me.TreeViewIndicatorReports.Initialize(Document, IndicatorGroupClass.Indicator)
        Me.TreeViewDiagnosticReports.Initialize(Document)
    End Sub

    ''' <summary>
    ''' DialogResult is set before the trees save, so ShowForm sees OK once Close returns.
    ''' </summary>
    Private Sub OnOKButtonClicked()
        DialogResult = Windows.Forms.DialogResult.OK

        ' Clearing first means the document's selection ends up holding only what the three trees
        ' save now.
        Document.ClearSelectedReports()
        Me.TreeViewSpeciesReports.BaseSaveSelectedNodeState()
        Me.TreeViewIndicatorReports.BaseSaveSelectedNodeState()
        Me.TreeViewDiagnosticReports.BaseSaveSelectedNodeState()

        'record some stuff on the document like tab index
        SaveCurrentTab()
        ' Marked as changed even if the user altered nothing.
        Document.HasChanges = True

        Me.Close()
    End Sub

    Private Sub OnCancelButtonClicked()
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Repeated for all three trees on every tab switch, not only the tab that just became visible.
    ''' </summary>
    Private Sub OnReportsTabIndexChanged()
        TreeViewSpeciesReports.HideUnwantedCheckboxes()
        TreeViewIndicatorReports.HideUnwantedCheckboxes()
        TreeViewDiagnosticReports.HideUnwantedCheckboxes()
    End Sub


    ''' <summary>
    ''' Also runs when the form is first shown, because the tab-change handler does not fire for the
    ''' tab that is already selected.
    ''' </summary>
    Private Sub OnSelectReportsFormShown()
        TreeViewSpeciesReports.HideUnwantedCheckboxes()
        TreeViewIndicatorReports.HideUnwantedCheckboxes()
        TreeViewDiagnosticReports.HideUnwantedCheckboxes()
    End Sub


    ''' <summary>
    ''' Unchecks and collapses every node in the species tree. For each checkbox node, the same
    ''' report is also unchecked in the indicator tree, matched by report type, report ID and
    ''' indicator ID.
    ''' </summary>
    Private Sub OnSpeciesClearAll()

        Dim aAllNodes As List(Of BaseTreeNode)
        Dim node As BaseTreeNode
        Dim reportNode As SRReportNode

        aAllNodes = TreeViewSpeciesReports.GetAllNodesCollection()


        For Each node In aAllNodes
            If TypeOf node Is CheckboxTreeNode Then
                reportNode = DirectCast(node, SRReportNode)
                reportNode.Checked = False
                TreeViewIndicatorReports.SelectReport(reportNode.ReportType, reportNode.ReportID, reportNode.IndicatorID, False)
            End If
            node.Collapse()
        Next
        
    End Sub

    Private Sub OnSpeciesShowSelected()
        TreeViewSpeciesReports.ShowSelectedReports()
    End Sub

    ''' <summary>
    ''' Does the same as OnSpeciesClearAll with the two trees swapped: it empties the indicator tree
    ''' and unchecks the matching reports in the species tree.
    ''' </summary>
    Private Sub OnIndicatorsClearAll()
        Dim aAllNodes As List(Of BaseTreeNode)
        Dim node As BaseTreeNode
        Dim reportNode As SRReportNode

        aAllNodes = TreeViewIndicatorReports.GetAllNodesCollection()

        For Each node In aAllNodes
            If TypeOf node Is CheckboxTreeNode Then
                reportNode = DirectCast(node, SRReportNode)
                reportNode.Checked = False
                TreeViewSpeciesReports.SelectReport(reportNode.ReportType, reportNode.ReportID, reportNode.IndicatorID, False)
            End If
            node.Collapse()
        Next
    End Sub

    Private Sub OnIndicatorsShowSelected()
        TreeViewIndicatorReports.ShowSelectedReports()
    End Sub


    ''' <summary>
    ''' The diagnostic tree has no partner tree, so clearing is left to the tree itself.
    ''' </summary>
    Private Sub OnDiagnosticClearAll()
        Me.TreeViewDiagnosticReports.ClearSelectedReports()
    End Sub

    Private Sub OnDiagnosticShowSelected()
        Me.TreeViewDiagnosticReports.ShowSelectedReports()
    End Sub

    ''' <summary>
    ''' Copies a species check or uncheck onto the matching report in the indicator tree.
    ''' </summary>
    Private Sub OnAfterSpeciesCheckboxCheck(ByVal e As TreeViewEventArgs)

        'don't do this if just initializing
        If TreeViewSpeciesReports.Initializing Then Exit Sub

        Dim SRTreeNode = DirectCast(e.Node, SRReportNode)

        ' The indicator tree's AfterCheck handler is detached during the call. Otherwise
        ' SelectReport would raise it, which would call back into the species tree and bounce
        ' between the two trees.
        RemoveHandler Me.TreeViewIndicatorReports.AfterCheck, AddressOf Me.TVIndicatorReports_AfterCheck
        Me.TreeViewIndicatorReports.SelectReport(SRTreeNode.ReportType, SRTreeNode.ReportID, SRTreeNode.IndicatorID, SRTreeNode.Checked)
        AddHandler Me.TreeViewIndicatorReports.AfterCheck, AddressOf Me.TVIndicatorReports_AfterCheck

    End Sub

    ''' <summary>
    ''' Mirror of OnAfterSpeciesCheckboxCheck: an indicator check is copied to the species tree,
    ''' with the species AfterCheck handler detached during the call.
    ''' </summary>
    Private Sub OnAfterIndicatorCheckboxCheck(ByVal e As TreeViewEventArgs)

        'don't do this if just initializing
        If TreeViewIndicatorReports.Initializing Then Exit Sub
        Dim SRTreeNode = DirectCast(e.Node, SRReportNode)
        ' The handler must be the same delegate that the Handles clause wired up, so that
        ' AddHandler restores exactly one subscription.
        RemoveHandler Me.TreeViewSpeciesReports.AfterCheck, AddressOf Me.TVSpeciesReports_AfterCheck
        Me.TreeViewSpeciesReports.SelectReport(SRTreeNode.ReportType, SRTreeNode.ReportID, SRTreeNode.IndicatorID, SRTreeNode.Checked)
        AddHandler Me.TreeViewSpeciesReports.AfterCheck, AddressOf Me.TVSpeciesReports_AfterCheck


    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnOKButtonClicked()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OnCancelButtonClicked()
    End Sub

    Private Sub ReportsTabControl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportsTabControl.SelectedIndexChanged
        OnReportsTabIndexChanged()
    End Sub

    Private Sub ReportChoices_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        OnSelectReportsFormShown()
    End Sub

    Private Sub CtxMenuSpeciesClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuSpeciesClearAll.Click
        OnSpeciesClearAll()
    End Sub

    Private Sub CtxMenuSpeciesShowSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuSpeciesShowSelected.Click
        OnSpeciesShowSelected()
    End Sub

    Private Sub CtxMenuIndicatorsClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuIndicatorsClearAll.Click
        OnIndicatorsClearAll()
    End Sub

    Private Sub CtxMenuIndicatorsShowSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuIndicatorsShowSelected.Click
        OnIndicatorsShowSelected()
    End Sub

    Private Sub CtxMenuDiagnosticClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuDiagnosticClearAll.Click
        OnDiagnosticClearAll()
    End Sub

    Private Sub CtxMenuDiagnosticShowSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CtxMenuDiagnosticShowSelected.Click
        OnDiagnosticShowSelected()
    End Sub

    ''' <summary>
    ''' The event handlers below only forward to the On* methods, which hold the logic.
    ''' </summary>
    Private Sub TVSpeciesReports_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewSpeciesReports.AfterCheck
        OnAfterSpeciesCheckboxCheck(e)
    End Sub

    Private Sub TVIndicatorReports_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewIndicatorReports.AfterCheck
        OnAfterIndicatorCheckboxCheck(e)
    End Sub


End Class
