''' <summary>
''' The "Reviews" folder. The flag set at construction decides which association table is read,
''' and it does not change afterwards.
''' </summary>
Friend Class ReviewGroupTreeNode
    Inherits BaseGroupTreeNode

    Private m_IsHazardThresholdsNode As Boolean = False

    Public Sub New(
        ByVal runID As Integer,
        ByVal scenarioID As Integer,
        ByVal ecoRegionID As Integer,
        ByVal indicatorID As Integer,
        ByVal dataInstanceID As Integer,
        ByVal isHazardThresholdsNode As Boolean
    )
        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, "Reviews", "Reviews for this indicator")
        m_IsHazardThresholdsNode = isHazardThresholdsNode
    End Sub

    ''' <summary>
    ''' Replaces the base refresh, so a review group never gets nested review or data file
    ''' groups of its own.
    ''' </summary>
    Public Overrides Sub RefreshChildren()

        'Remove all child nodes, then add the 'required' child nodes
        Nodes.Clear()

        'Set up filter based on if this is for a hazard thresholds node and process accordingly.
        Dim rRows() As DataRow
        Dim filter As String

        ' In threshold mode the data instance ID is matched against
        ' ThresholdReviewAssociations.ThresholdID; otherwise it is matched against
        ' DataReviewAssociations.DataInstanceID. Both lists are sorted by Subject.
        If m_IsHazardThresholdsNode Then
            filter = String.Format("ThresholdID={0}", DataInstanceID)
            rRows = g_AppState.ThresholdReviewAssociations.Select(
                filter,
                "Subject"
            )

            Dim reviewID As Integer
            Dim subject As String
            Dim node As ReviewTreeNode
            For Each rRow As DataRow In rRows
                'Get the key values
                reviewID = CInt(rRow("ReviewID"))
                subject = CStr(rRow("Subject"))
                'Create and add the node
                node = New ReviewTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, Me.IndicatorID, Me.DataInstanceID, subject, reviewID, True)
                Me.Nodes.Add(node)
            Next
        Else
            filter = String.Format("DataInstanceID={0}", DataInstanceID)
            rRows = g_AppState.DataReviewAssociations.Select(
                filter,
                "Subject"
            )

            Dim reviewID As Integer
            Dim subject As String
            Dim node As ReviewTreeNode
            For Each rRow As DataRow In rRows
                'Get the key values
                reviewID = CInt(rRow("ReviewID"))
                subject = CStr(rRow("Subject"))
                'Create and add the node
                node = New ReviewTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, Me.IndicatorID, Me.DataInstanceID, subject, reviewID, False)
                Me.Nodes.Add(node)
            Next
        End If

    End Sub

End Class
