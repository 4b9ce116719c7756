''' <summary>
''' Tree view for one scenario of one run, with a summary node first and then one node per
''' implemented eco region that has scenario data and at least one child. Initialize must be called
''' after construction to store the IDs and build the tree. It then either opens one indicator's
''' path or expands the first two levels. Each node fills its own children from shared application
''' data before its parent decides whether to keep it.
''' </summary>
Friend Class ScenarioDetailsTreeView
    Inherits BaseTreeView

    Private m_RunID As Integer
    Private m_ScenarioID As Integer

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub Initialize(ByVal runID As Integer, ByVal scenarioID As Integer, Optional ByVal indicatorID As Integer = -1)

        Try
            ' Wait state is set first and cleared in Finally, so it is reset even if building or
            ' expanding throws.
            g_AppState.SetWaitState(True)
            m_RunID = runID
            m_ScenarioID = scenarioID
            RefreshTopLevelNodes()
            ' The default of -1 means no indicator was requested; any ID of 0 or more opens that
            ' indicator's path instead of the top levels.
            If indicatorID > -1 Then
                ExpandIndicatorNode(indicatorID)
            Else
                ExpandTopLevelNodes()
            End If
            Me.ShowNodeToolTips = True
        Finally
            g_AppState.SetWaitState(False)
        End Try

    End Sub

    Private Sub RefreshTopLevelNodes()

        Try
            'Clear the nodes, then add the static child nodes
            Nodes.Clear()
            ' The summary node is added before any data lookup, so it stays even if the eco region
            ' loop fails.
            Nodes.Add(New ScenarioSummaryTreeNode(m_RunID, m_ScenarioID))

            'Add group nodes for each eco region
            Dim vw As New DataView(
                g_AppState.EcoRegions,
                "IsImplemented=1",
                "SortOrder",
                DataViewRowState.CurrentRows
            )
            For Each drv As DataRowView In vw

                Dim ecoRegionDisplayID As Integer = CType(drv.Row("EcoRegionDisplayID"), Integer)

                'If this scenario includes data for the ecoregion, add it to the tree.
                Dim existsFilter As String = String.Format("{0}={1}", "EcoRegionDisplayID", ecoRegionDisplayID)
                Dim ecoRegionDetail() As DataRow = g_AppState.ScenarioDetails.Select(existsFilter)
                ' An eco region is built only if the scenario details table has at least one row
                ' with its display ID.
                If ecoRegionDetail.Length > 0 Then
                    Dim ecoRegionName As String = CType(drv.Row("EcoRegionDisplayName"), String)
                    Dim ecoRegionDescription As String = CType(drv.Row("EcoRegionDescription"), String)

                    Dim ecoRegionNode As New EcoRegionTreeNode(m_RunID, m_ScenarioID, ecoRegionDisplayID, ecoRegionName, ecoRegionDescription)
                    ecoRegionNode.RefreshChildren()
                    ' A region whose physical data and indicator groups both came out empty is
                    ' dropped, so no empty region is shown.
                    If ecoRegionNode.Nodes.Count > 0 Then
                        Nodes.Add(ecoRegionNode)
                    End If
                End If

            Next

        Catch ex As Exception
            Call ErrorHandling.UIHandleException(
                ex,
                System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName,
                System.Reflection.MethodBase.GetCurrentMethod().Name,
                False
            )
        End Try

    End Sub

    Private Sub ExpandTopLevelNodes()

        ' Only two levels open: each top node and its direct children, such as the physical data
        ' and indicator groups.
        For Each tln As TreeNode In Nodes
            tln.Expand()
            For Each sln As TreeNode In tln.Nodes
                sln.Expand()
            Next
        Next

    End Sub

    ''' <summary>
    ''' Searches only the path eco region, indicator group, focal species group, indicator. An
    ''' indicator under physical data is never matched.
    ''' </summary>
    Private Sub ExpandIndicatorNode(ByVal indicatorID As Integer)

        Dim foundMatch As Boolean = False
        Dim matchingNode As TreeNode
        Dim iNode As GeneralIndicatorTreeNode
        For Each tNode As TreeNode In Nodes

            If TypeOf tNode Is EcoRegionTreeNode Then

                For Each topChild As TreeNode In tNode.Nodes()
                    If TypeOf topChild Is GeneralIndicatorGroupTreeNode Then
                        For Each secondChild As TreeNode In topChild.Nodes()
                            If TypeOf secondChild Is FocalSpeciesGroupTreeNode Then
                                For Each thirdChild As TreeNode In secondChild.Nodes()
                                    If TypeOf thirdChild Is GeneralIndicatorTreeNode Then
                                        iNode = CType(thirdChild, GeneralIndicatorTreeNode)
                                        If iNode.IndicatorID = indicatorID Then
                                            matchingNode = iNode
                                            foundMatch = True
                                            ' On a match, each level leaves its loop and expands
                                            ' its own node on the way out. The whole path opens,
                                            ' and the search stops at the first region holding the
                                            ' ID.
                                            Exit For
                                        End If
                                    End If
                                Next
                                If foundMatch Then
                                    secondChild.Expand()
                                    Exit For
                                End If
                            End If
                        Next
                        If foundMatch Then
                            topChild.Expand()
                            Exit For
                        End If
                    End If
                Next
                If foundMatch Then
                    tNode.Expand()
                    Exit For
                End If
            End If
        Next

        ' With no match, nothing is expanded and the selection is left as it was.
        If foundMatch Then
            Me.SelectedNode = matchingNode
            Me.Select()
        End If

    End Sub

End Class
