' Presents a dialog where the user picks performance measures by checking nodes in tree views, one
' tab per parent menu, each arranged as eco-region, then indicator group, then indicator. The
' selection lives only in _IndicatorList. A check on any node is widened to the indicators below
' it, and through GetDependencies to every PM sharing a dependency ID. UpdateUI then redraws every
' checkbox from that list and recomputes which physical data kinds the selection needs. The Load
' handler must run first, because it fills _PMDependencies and _PMPhysicalData, which the
' selection and data methods read.
Imports System.Windows.Forms

Public Class ModelSettingsTreeView

    ''' <summary>
    ''' These values are matched against the NeedsDataKindID and ModelVariantID columns of the PM
    ''' physical-needs table in UpdateRequiredData.
    ''' </summary>
    Private Const HistoricalECDataKindID As Integer = 500
    Private Const HistoricalStageDataKindID As Integer = 503
    Private Const HistoricalFlowDataKindID As Integer = 1
    Private Const HistoricalTemperatureDataKindID As Integer = 2
    Private Const HistoricalModelVariantID As Integer = 1
    ''' <summary>
    ''' Holds the selected PMIDs with no duplicates, because IncludeIndicator adds only absent IDs.
    ''' IncludedPMs returns this same live list.
    ''' </summary>
    Private _IndicatorList As New List(Of Integer)
    ''' <summary>
    ''' Holds one tree per parent-menu tab, in creation order, so UpdateCheckedIndicators can redraw
    ''' every tab from the shared selection.
    ''' </summary>
    Private _TreeViewList As New List(Of TreeView)
    Private _PMPhysicalData As DataTable
    Private _PMDependencies As DataTable
    ''' <summary>
    ''' Rebuilt from scratch by each UpdateRequiredData call, with at most one entry per data kind.
    ''' </summary>
    Private _PhysicalDataList As New List(Of RunController.RunController.enumData)
    Private _RunInfo As RunInfo

    Public ReadOnly Property IncludedPMs() As List(Of Integer)
        Get
            Return _IndicatorList
        End Get
    End Property

    Public ReadOnly Property IncludedData() As List(Of RunController.RunController.enumData)
        Get
            Return _PhysicalDataList
        End Get
    End Property

    ''' <summary>
    ''' _RunInfo supplies the scenario ID that GetPMsAvailable passes to the run controller during
    ''' Load.
    ''' </summary>
    Public Sub New(ByVal ri As RunInfo, ByVal IncludedPMs As List(Of Integer))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _RunInfo = ri
    End Sub

    Public Class BaseTreeView
        Inherits TreeView
        ''' <summary>
        ''' Double-click messages are answered with a zero result and never reach the base TreeView,
        ''' so a double-click does nothing in these trees. Every other message gets default
        ''' handling.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            If m.Msg = WM_LBUTTONDBLCLK Then
                m.Result = IntPtr.Zero
                Return
            End If
            MyBase.WndProc(m)
        End Sub
    End Class

    ''' <summary>
    ''' Leaf node carrying the PMID that the check handlers add to or remove from the selection.
    ''' </summary>
    Private Class IndicatorNodeClass
        Inherits TreeNode

        Public ReadOnly Property PMID() As Integer
        Public ReadOnly Property IndicatorName() As String

        Public Sub New(ByVal IndicatorName As String, ByVal PMID As Integer)
            MyBase.New(IndicatorName)
            _PMID = PMID
            _IndicatorName = IndicatorName
            SelectedImageKey = "IndicatorGroupNodeKey"
            ImageKey = "IndicatorGroupNodeKey"
        End Sub
    End Class

    Private Class EcoRegionNodeClass
        Inherits TreeNode
        ''' <summary>
        ''' Chooses the node image from the display ID. An ID matching none of the three cases
        ''' leaves both image keys unset.
        ''' </summary>
        Public Sub New(ByVal EcoRegionDisplayID As Integer, ByVal EcoRegionName As String)

            MyBase.New(EcoRegionName)
            Select Case EcoRegionDisplayID
                Case EcoRegionType.SacEFTOnly
                    SelectedImageKey = "SacEFTNodeKey"
                    ImageKey = "SacEFTNodeKey"
                Case EcoRegionType.DeltaEFTOnly
                    SelectedImageKey = "DeltaEFTNodeKey"
                    ImageKey = "DeltaEFTNodeKey"
                Case EcoRegionType.SacDeltaEFT
                    SelectedImageKey = "SacDeltaEFTNodeKey"
                    ImageKey = "SacDeltaEFTNodeKey"
            End Select
        End Sub
    End Class
    Private Class GroupNodeClass
        Inherits TreeNode

        Public Sub New(ByVal GroupName As String)
            MyBase.New(GroupName)
            SelectedImageKey = "DocumentFolderNodeKey"
            ImageKey = "DocumentFolderNodeKey"
        End Sub
    End Class

    ''' <summary>
    ''' The node's own Checked value is not stored. Only the PMID's dependency group is added to or
    ''' removed from the selection, and UpdateCheckedIndicators later draws the checkboxes from
    ''' that.
    ''' </summary>
    Private Sub CheckIndicatorNode(ByVal IndicatorNode As IndicatorNodeClass, ByVal checked As Boolean)
        If checked Then
            IncludeIndicator(IndicatorNode.PMID)
        Else
            ExcludeIndicator(IndicatorNode.PMID)
        End If
    End Sub

    Private Sub CheckGroupNode(ByVal GroupNode As GroupNodeClass, ByVal checked As Boolean)
        ' Every child is converted to an indicator node, so this method relies on a group holding
        ' only indicator nodes. Any other child type would throw, and OnCheckChanged would report
        ' it.
        For Each n As TreeNode In GroupNode.Nodes
            Dim IndicatorNode As IndicatorNodeClass = n
            CheckIndicatorNode(IndicatorNode, checked)
        Next
    End Sub

    Private Sub CheckEcoRegionNode(ByVal EcoRegionNode As EcoRegionNodeClass, ByVal checked As Boolean)
        ' Every child is treated as a group node, which matches how Load builds the tree.
        For Each n As TreeNode In EcoRegionNode.Nodes
            Dim GroupNode As GroupNodeClass = n
            CheckGroupNode(GroupNode, checked)
        Next
    End Sub


    ''' <summary>
    ''' Checking PM 7, when 7, 8 and 9 share a dependency ID, adds all three. Any of them already
    ''' present is skipped, so the list never holds duplicates.
    ''' </summary>
    Private Sub IncludeIndicator(ByVal PMID As Integer)
        Dim DependantPMs As List(Of Integer) = GetDependencies(PMID)
        For Each PMID In DependantPMs
            If Not _IndicatorList.Contains(PMID) Then
                _IndicatorList.Add(PMID)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes the whole dependency group, so unchecking 8 in the example above also drops 7 and 9.
    ''' A single Remove per ID is enough because IncludeIndicator never adds duplicates.
    ''' </summary>
    Private Sub ExcludeIndicator(ByVal PMID As Integer)
        Dim DependantPMs As List(Of Integer) = GetDependencies(PMID)
        For Each PMID In DependantPMs
            If _IndicatorList.Contains(PMID) Then
                _IndicatorList.Remove(PMID)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Returns the PMs to be selected or deselected together with PMID. The result always includes
    ''' PMID itself: either it has no dependency row, or it appears among the rows sharing its own
    ''' dependency ID.
    ''' </summary>
    Private Function GetDependencies(ByVal PMID As Integer) As List(Of Integer)
        Dim pmid_result As Integer
        Dim dependantPMs As New List(Of Integer)
        Dim filter As String = "PMID = " & PMID
        ' See if this indicator is dependent on any other indicator
        Dim rows() As DataRow = _PMDependencies.Select(filter)

        ' If no rows found, that means this is the only PM with this ID.
        ' If we find a row here, it means this PM is dependant on another PM, 
        ' so get the dependency ID
        If rows.Length = 0 Then
            dependantPMs.Add(PMID)
            Return dependantPMs
        End If

        ' If PMID has several dependency rows, only the first one's dependency ID is used.
        Dim row As DataRow = rows(0)
        Dim dependencyID As Integer
        dependencyID = row.Item("PMDepencencyID")

        ' Now find all PMs with the same dependency    
        filter = "PMDepencencyID = " & dependencyID
        rows = _PMDependencies.Select(filter)
        For Each row In rows
            pmid_result = row.Item("PMID")
            dependantPMs.Add(pmid_result)
        Next
        Return dependantPMs
    End Function

    ''' <summary>
    ''' The tree is redrawn before the required data is recomputed. Both steps read only
    ''' _IndicatorList.
    ''' </summary>
    Private Sub UpdateUI()
        UpdateCheckedIndicators()
        UpdateRequiredData()
    End Sub

    Private Sub UpdateCheckedIndicators()
        ' Setting Checked from code raises AfterCheck with TreeViewAction.Unknown, which
        ' OnCheckChanged ignores, so this redraw does not feed back into the selection.
        For Each TreeView As TreeView In _TreeViewList
            For Each eco As TreeNode In TreeView.Nodes
                Dim ChildGroupIsChecked As Boolean = False
                For Each groupnode As TreeNode In eco.Nodes
                    Dim ChildIndicatorIsChecked As Boolean = False
                    For Each indicatornode As TreeNode In groupnode.Nodes
                        Dim myTreeNode As IndicatorNodeClass = indicatornode
                        ' A group is shown checked when any of its indicators is selected, and an
                        ' eco-region when any indicator beneath it is selected. A partly selected
                        ' group therefore appears fully checked.
                        myTreeNode.Checked = _IndicatorList.Contains(myTreeNode.PMID)
                        If _IndicatorList.Contains(myTreeNode.PMID) Then
                            ChildIndicatorIsChecked = True
                            ChildGroupIsChecked = True
                        End If
                    Next
                    groupnode.Checked = ChildIndicatorIsChecked
                Next
                eco.Checked = ChildGroupIsChecked
            Next
        Next

    End Sub

    Private Sub UpdateRequiredData()
        ' For each of the four data kinds, the data kind is added once, through Exit For, when at
        ' least one selected indicator needs it under the fixed model variant. The list order is
        ' EC, temperature, flow, stage.
        _PhysicalDataList.Clear()

        Dim filter As String = "ModelVariantID = " & HistoricalModelVariantID.ToString & " and NeedsDataKindID = " & HistoricalECDataKindID
        For Each row As DataRow In _PMPhysicalData.Select(filter)
            Dim PMID As Integer = row.Item("IndicatorID")
            If _IndicatorList.Contains(PMID) Then
                'Need ec data
                _PhysicalDataList.Add(RunController.RunController.enumData.EC)
                Exit For
            End If

        Next

        filter = "ModelVariantID = " & HistoricalModelVariantID.ToString & " and NeedsDataKindID = " & HistoricalTemperatureDataKindID
        For Each row As DataRow In _PMPhysicalData.Select(filter)
            Dim PMID As Integer = row.Item("IndicatorID")
            If _IndicatorList.Contains(PMID) Then
                'Need temperature data
                _PhysicalDataList.Add(RunController.RunController.enumData.TEMPERATURE)
                Exit For
            End If
        Next
        filter = "ModelVariantID = " & HistoricalModelVariantID.ToString & " and NeedsDataKindID = " & HistoricalFlowDataKindID
        For Each row As DataRow In _PMPhysicalData.Select(filter)
            Dim PMID As Integer = row.Item("IndicatorID")
            If _IndicatorList.Contains(PMID) Then
                'Need flow data
                _PhysicalDataList.Add(RunController.RunController.enumData.FLOW)
                Exit For
            End If
        Next

        filter = "ModelVariantID = " & HistoricalModelVariantID.ToString & " and NeedsDataKindID = " & HistoricalStageDataKindID
        For Each row As DataRow In _PMPhysicalData.Select(filter)
            Dim PMID As Integer = row.Item("IndicatorID")
            If _IndicatorList.Contains(PMID) Then
                'Need stage data
                _PhysicalDataList.Add(RunController.RunController.enumData.STAGE)
                Exit For
            End If
        Next

        ' The four data checkboxes only mirror the computed list and have no handlers here.
        chkEC.Checked = _PhysicalDataList.Contains(RunController.RunController.enumData.EC)
        chkFlow.Checked = _PhysicalDataList.Contains(RunController.RunController.enumData.FLOW)
        chkStage.Checked = _PhysicalDataList.Contains(RunController.RunController.enumData.STAGE)
        chkTemperature.Checked = _PhysicalDataList.Contains(RunController.RunController.enumData.TEMPERATURE)

    End Sub

    Private Function GetPMsAvailable() As List(Of Integer)
        Dim rc As RunController.DataMasterRunController = New RunController.DataMasterRunController()
        Dim pmList As New List(Of Integer)
        pmList = rc.GetPMsAvailable(_RunInfo.m_nScenarioID)
        Return pmList
    End Function

    ''' <summary>
    ''' Loads the lookup tables, seeds the selection from saved settings, and builds one tab and
    ''' tree per parent menu. Any exception, including a non-numeric saved entry failing CInt, stops
    ''' the rest of the build and is shown in a message box.
    ''' </summary>
    Private Sub ModelSettingsTreeView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim dt_ParentMenus As DataTable = InternalGlobals.g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetFilterParentMenuData", "MenuData", "")
            _PMPhysicalData = InternalGlobals.g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "[spUIGetPMPhysicalNeeds]", "PMPhysicalNeeds", "")
            Dim dt_IndicatorGroup As DataTable = InternalGlobals.g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetIndicatorGroups", "IndicatorGroups", "")
            _PMDependencies = InternalGlobals.g_AppState.DataMaster.oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetPMDependencies", "PMDependencies", "")
            Dim pmAvailable As List(Of Integer) = GetPMsAvailable()

            ' Initialize to saved data
            Dim pmList_ As String = My.Settings.IncludedPMs
            ' My.Settings.IncludedPMs is a comma-separated PMID list. Each saved PM is expanded
            ' through its dependency group, so a saved "7" also selects 8 and 9 in the earlier
            ' example.
            If pmList_.Length > 0 Then
                Dim pmlist As String() = pmList_.Split(",")
                For Each pm As String In pmlist
                    ' The pm variable will contain a PMID, so add it.
                    Dim i As Integer = CInt(pm)
                    IncludeIndicator(i)
                Next
            End If

            ' Create the tree views on each tab, one for each parent menu
            For Each ParentMenu As DataRow In dt_ParentMenus.Rows
                Dim MenuName As String = ParentMenu("MenuName")
                Dim MenuID As Integer = ParentMenu("ID")
                Dim tabPage As New TabPage()

                tabPage.Text = MenuName
                TabControl.TabPages.Add(tabPage)

                ' Each tab gets its own tree inside an auto-scrolling panel sized to the tab.
                ' Anchoring on all four sides makes the tree resize with the dialog.
                Dim myTreeView As New BaseTreeView()
                myTreeView.Width = tabPage.Width
                myTreeView.Height = tabPage.Height
                myTreeView.CheckBoxes = True
                myTreeView.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                myTreeView.ImageList = ImageListIndicatorsTree
                AddHandler myTreeView.AfterCheck, AddressOf OnCheckChanged
                _TreeViewList.Add(myTreeView)
                ' Make the tree view scrollable
                Dim pnl As New Panel()
                pnl.AutoScroll = True
                pnl.Width = tabPage.Width
                pnl.Height = tabPage.Height
                pnl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                pnl.Controls.Add(myTreeView)
                tabPage.Controls.Add(pnl)

                ' Create a pseudo-node for each eco-region
                Dim EcoRegionNodes As New Dictionary(Of Integer, EcoRegionNodeClass)
                For Each EcoRegion As DataRow In InternalGlobals.g_AppState.EcoRegions.Rows
                    Dim EcoRegionName As String = EcoRegion("EcoRegionDisplayName")
                    Dim EcoRegionID As Integer = EcoRegion("EcoRegionDisplayID")
                    Dim EcoRegionNode As New EcoRegionNodeClass(EcoRegionID, EcoRegionName)
                    EcoRegionNodes.Add(EcoRegionID, EcoRegionNode)
                Next

                ' Loop through each indicator group for the selected parent menu
                Dim filter As String = "IndicatorGroupCategoryID = " & CStr(MenuID)
                For Each IndicatorGroupRow As DataRow In InternalGlobals.g_AppState.IndicatorGroupInfo.Select(filter)
                    Dim arrEcoRegionIDs As New List(Of Integer)
                    Dim GroupID As Integer
                    Dim GroupName As String
                    GroupName = IndicatorGroupRow("IndicatorGroupName")
                    GroupID = IndicatorGroupRow("IndicatorGroupID")

                    ' Create a node for each indicator group
                    Dim GroupNode As New GroupNodeClass(GroupName)
                    ' Loop though the indicators for this group
                    Dim IndicatorGroupFilter As String = "IndicatorGroupID = " & CStr(GroupID)
                    For Each IndicatorRow As DataRow In dt_IndicatorGroup.Select(IndicatorGroupFilter)
                        Dim IndicatorName As String
                        Dim AlternateName As String
                        Dim IndicatorID As Integer
                        IndicatorName = IndicatorRow("IndicatorName")
                        AlternateName = IndicatorRow("AlternateName")
                        IndicatorID = IndicatorRow("IndicatorID")

                        ' Only PMs returned for the current scenario get a node. Unavailable ones
                        ' are removed from the selection along with their dependency group, which
                        ' can also drop an available PM that shares that group.
                        If pmAvailable.Contains(IndicatorID) Then
                            Dim CombinedIndicatorName As String = AlternateName & " - " & IndicatorName
                            Dim IndicatorNode As New IndicatorNodeClass(CombinedIndicatorName, IndicatorID)
                            GroupNode.Nodes.Add(IndicatorNode)

                            ' For coloring
                            Dim EcoRegionID As Integer = CInt(IndicatorRow.Item("EcoRegionDisplayID"))
                            ' Don't add the same EcoRegionID more than once
                            If Not arrEcoRegionIDs.Contains(EcoRegionID) Then
                                arrEcoRegionIDs.Add(EcoRegionID)
                            End If
                        Else
                            ExcludeIndicator(IndicatorID)
                        End If
                    Next

                    ' Determine which category to place the node.
                    If GroupNode.Nodes.Count > 0 Then
                        ' A group whose visible indicators all share one eco-region goes under
                        ' that region. For example, indicators in two different regions put the
                        ' group under the SacDeltaEFT node. An empty group is never added, and an
                        ' eco-region ID missing from the dictionary makes Item throw.
                        If (arrEcoRegionIDs.Count = 1) Then
                            Dim EcoRegionID As Integer = arrEcoRegionIDs.Item(0)
                            Dim EcoRegionNode As EcoRegionNodeClass = EcoRegionNodes.Item(EcoRegionID)
                            EcoRegionNode.Nodes.Add(GroupNode)
                        Else
                            'Add to "Both"
                            Dim EcoRegionNode As EcoRegionNodeClass = EcoRegionNodes.Item(EcoRegionType.SacDeltaEFT)
                            EcoRegionNode.Nodes.Add(GroupNode)
                        End If

                    End If
                Next

                ' Eco-regions that have no child nodes are not added
                For Each EcoRegionNode As EcoRegionNodeClass In EcoRegionNodes.Values
                    ' Nodes are added in the order the dictionary yields them, and regions with no
                    ' groups are skipped, so a tab can end up with an empty tree.
                    If EcoRegionNode.Nodes.Count > 0 Then
                        myTreeView.Nodes.Add(EcoRegionNode)
                    End If

                Next


            Next
            ' Draws the checkboxes from the seeded and filtered selection and computes the
            ' required data before the dialog is shown.
            UpdateUI()
            UpdateRequiredData()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Only closes the dialog with OK. The caller reads IncludedPMs and IncludedData from this
        ' instance afterwards.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


    Private Sub OnCheckChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        ' Only user actions by mouse or keyboard reach the selection logic.
        If e.Action = TreeViewAction.Unknown Then
            'A parent node caused a child to be checked/unchecked.  We only pay attention to events where the user actually clicks a checkbox.
            Exit Sub
        End If
        Try
            ' The three node types are distinct, so exactly one branch runs for a given node.
            If TypeOf e.Node Is IndicatorNodeClass Then
                Dim node As IndicatorNodeClass = e.Node
                CheckIndicatorNode(node, e.Node.Checked)
            End If
            If TypeOf e.Node Is GroupNodeClass Then
                Dim node As GroupNodeClass = e.Node
                CheckGroupNode(node, e.Node.Checked)
            End If
            If TypeOf e.Node Is EcoRegionNodeClass Then
                Dim node As EcoRegionNodeClass = e.Node
                CheckEcoRegionNode(node, e.Node.Checked)
            End If
            ' Redraws everything from the selection, so the tree can differ from the raw click.
            ' For example, unchecking one indicator also unchecks its dependency siblings and
            ' possibly their group and region.
            UpdateUI()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
