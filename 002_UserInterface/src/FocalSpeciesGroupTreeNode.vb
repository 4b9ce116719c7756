''' <summary>
''' One focal species group. Its children are member indicators that have EFT indicator rows for
''' this run and region.
''' </summary>
Friend Class FocalSpeciesGroupTreeNode
    Inherits BaseEcoRegionTreeNode

    Private m_FocalSpeciesGroupID As Integer

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal ecoRegionID As Integer, ByVal focalSpeciesGroupID As Integer, ByVal focalSpeciesDisplayName As String, ByVal focalSpeciesDescription As String)
        MyBase.New(runID, scenarioID, ecoRegionID, "FocalSpeciesNode", focalSpeciesDisplayName, focalSpeciesDescription)
        m_FocalSpeciesGroupID = focalSpeciesGroupID
        Me.SetImagesByKey("DocumentFolderNodeKey")
    End Sub

    Public Overrides Sub RefreshChildren()

        Try

            'Get the IndicatorGroupMembershipInfo rows members of this focal species group.
            'Sort the final list by IndicatorSortOrder, which was established to get the indicators
            'in their proper sequence in the tables (allows project-defined indicator order.
            Dim filter As String

            ' Members come from IndicatorGroupMembershipInfo in its SortOrder, which sets the
            ' indicator order under the group.
            filter = String.Format("IndicatorGroupID={0} AND EcoRegionDisplayID={1}", m_FocalSpeciesGroupID, Me.EcoRegionID)
            Dim mRows() As DataRow = g_AppState.IndicatorGroupMembershipInfo.Select(
                filter,
                "SortOrder"
            )
            Dim indicatorID As Integer
            For Each mRow As DataRow In mRows
                indicatorID = CInt(mRow("IndicatorID"))

                'Now get the indicatorinstance info for that indicator
                Dim indicatorInfoFilter As String = String.Format(
                    "{0}={1} AND {2}={3} AND {4}={5} AND {6}={7}",
                    "RunID", Me.RunID,
                    "EcoRegionDisplayID", Me.EcoRegionID,
                    "MetaDataTypeID", CInt(InternalGlobals.MetaDataType.EFTIndicator),
                    "IndicatorID", indicatorID
                )
                Dim iiRows() As DataRow = g_AppState.ScenarioDetails.Select(
                    indicatorInfoFilter
                )
                'Will return with 1 child max... working with EFT_IndicatorEco view, which only shows the IndicatorDataSets
                'that actually exist for a scenario (so 0 or 1 row for any given indicator ecoRegionID combo).
                If iiRows.Length > 0 Then
                    Dim iiRow As DataRow = iiRows(0)
                    Dim indicatorName As String = CStr(iiRow("IndicatorName"))
                    Dim indicatorDescription As String = CStr(iiRow("IndicatorDescription"))
                    Dim dataInstanceID As Integer = CInt(iiRow("DataInst_ThreshID"))
                    Dim iNode As New GeneralIndicatorTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, indicatorID, dataInstanceID, indicatorName, indicatorDescription)
                    iNode.RefreshChildren()
                    Me.Nodes.Add(iNode)
                End If

            Next

        Catch ex As Exception
            'Skip it
        End Try

    End Sub

End Class
