''' <summary>
''' Node tied to one indicator and one data instance. Its Name is always "IndicatorNode", and
''' reviews and data files hang below it as group nodes.
''' </summary>
Friend MustInherit Class BaseIndicatorTreeNode
    Inherits BaseEcoRegionTreeNode

    Private m_IndicatorID As Integer
    Private m_DataInstanceID As Integer

    Public Sub New(
        ByVal runID As Integer,
        ByVal scenarioID As Integer,
        ecoRegionID As Integer,
        ByVal indicatorID As Integer,
        ByVal dataInstanceID As Integer,
        ByVal indicatorDisplayName As String,
        ByVal indicatorDescription As String
    )
        MyBase.New(runID, scenarioID, ecoRegionID, "IndicatorNode", indicatorDisplayName, indicatorDescription)
        m_IndicatorID = indicatorID
        m_DataInstanceID = dataInstanceID
        ' Default image. Subclasses that call SetImagesByKey after MyBase.New replace it.
        Me.SetImagesByKey("MetaDataNodeKey")
    End Sub

    Public ReadOnly Property IndicatorID() As Integer
        Get
            Return m_IndicatorID
        End Get
    End Property

    Public ReadOnly Property DataInstanceID() As Integer
        Get
            Return m_DataInstanceID
        End Get
    End Property

    ''' <summary>
    ''' Does nothing when there is no data file group child, as happens when the last refresh
    ''' found no files.
    ''' </summary>
    Public Sub ShowDataFiles()

        'Get the datafile group node if it exists, and make it visible & expand it if so.
        Dim datafileGroupNode As DataFileGroupTreeNode = GetDataFileGroupNode()
        If datafileGroupNode IsNot Nothing Then
            datafileGroupNode.EnsureVisible()
            datafileGroupNode.Expand()
        End If

    End Sub

    ''' <summary>
    ''' Only direct children of the data file group are compared, and if several match, the last
    ''' one stays selected. The node must already be in a TreeView, since this sets
    ''' TreeView.SelectedNode.
    ''' </summary>
    Public Sub SelectDataFile(ByVal fileID As Integer)

        'Get the datafile group node if it exists, then expand it, and check for a match.
        Dim datafileGroupNode As DataFileGroupTreeNode = GetDataFileGroupNode()

        If datafileGroupNode IsNot Nothing Then

            'check each node and select the matching node
            Dim dfTreeNode As DataFileTreeNode
            For Each dfTreeNode In datafileGroupNode.Nodes
                If dfTreeNode.FileID = fileID Then
                    Me.TreeView.SelectedNode = dfTreeNode
                    dfTreeNode.EnsureVisible()
                End If
            Next

        End If

    End Sub

    Public Sub ShowDataReviews()

        'Make the review group node visible, then expand it.
        Dim reviewGroupNode As ReviewGroupTreeNode = GetDataReviewGroupNode()
        If reviewGroupNode IsNot Nothing Then
            reviewGroupNode.EnsureVisible()
            reviewGroupNode.Expand()
        End If

    End Sub

    ''' <summary>
    ''' Same rules as SelectDataFile: only direct children of the review group are compared, and
    ''' the last match wins.
    ''' </summary>
    Public Sub SelectReview(ByVal reviewID As Integer)

        'Get the review group node if it exists, then expand it, and check for a match.
        Dim reviewGroupNode As ReviewGroupTreeNode = GetDataReviewGroupNode()

        If reviewGroupNode IsNot Nothing Then

            'check each node and select the matching node
            Dim rvTreeNode As ReviewTreeNode
            For Each rvTreeNode In reviewGroupNode.Nodes
                If rvTreeNode.ReviewID = reviewID Then
                    Me.TreeView.SelectedNode = rvTreeNode
                    rvTreeNode.EnsureVisible()
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' A group is added only when newly created and non-empty, and removed only when it already
    ''' existed and its refresh left it empty. An existing non-empty group stays where it is
    ''' with its new children.
    ''' </summary>
    Private Sub RefreshForGroupNodeChanges(ByVal gn As BaseGroupTreeNode, ByVal isNew As Boolean)

        'Do a refresh in either case.
        gn.RefreshChildren()

        If gn.Nodes.Count > 0 Then
            If isNew Then
                Me.Nodes.Add(gn)
            End If
        Else
            If Not isNew Then
                gn.Remove()
            End If
        End If

    End Sub

    Public Sub RefreshDataFileNodes()

        'Get the datafile group node if it exists, otherwise create it.
        'See if the node exists, and create it if it doesn't.
        Dim datafileGroupNode As DataFileGroupTreeNode
        Dim isNew As Boolean = False
        datafileGroupNode = GetDataFileGroupNode()
        If datafileGroupNode Is Nothing Then
            datafileGroupNode = New DataFileGroupTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, Me.IndicatorID, Me.DataInstanceID)
            isNew = True
        End If

        RefreshForGroupNodeChanges(datafileGroupNode, isNew)

    End Sub

    ''' <summary>
    ''' The review group built here filters by threshold when the flag below is set.
    ''' </summary>
    Public Overridable Sub RefreshDataReviewNodes()

        'Get the datareview group node if it exists, otherwise create it.
        'See if the node exists, and create it if it doesn't.
        Dim reviewGroupNode As ReviewGroupTreeNode
        Dim isNew As Boolean = False
        Dim hasHazardThresholds As Boolean

        reviewGroupNode = GetDataReviewGroupNode()
        ' The flag reaches the review group only when the group is created here. An existing
        ' group keeps the flag it was built with.
        hasHazardThresholds = DescendsFromType(GetType(HazardThresholdsTreeNode))

        If reviewGroupNode Is Nothing Then
            reviewGroupNode = New ReviewGroupTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, Me.IndicatorID, Me.DataInstanceID, hasHazardThresholds)
            isNew = True
        End If

        RefreshForGroupNodeChanges(reviewGroupNode, isNew)

    End Sub

    ''' <summary>
    ''' Returns the first direct child of that type, or Nothing. Grandchildren are not searched.
    ''' </summary>
    Public Function GetDataFileGroupNode() As DataFileGroupTreeNode

        'See if the datafile group node exists, and return if so.
        For Each tn As TreeNode In Me.Nodes
            If TypeOf (tn) Is DataFileGroupTreeNode Then
                Return CType(tn, DataFileGroupTreeNode)
            End If
        Next

        Return Nothing

    End Function

    Public Function GetDataReviewGroupNode() As ReviewGroupTreeNode

        'See if the datareview group node exists, and return if so.
        For Each tn As TreeNode In Me.Nodes
            If TypeOf (tn) Is ReviewGroupTreeNode Then
                Return CType(tn, ReviewGroupTreeNode)
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Clearing first means both group lookups find nothing, so fresh groups are always built.
    ''' Reviews are added before data files, which fixes their order under the node.
    ''' </summary>
    Public Overrides Sub RefreshChildren()

        'Remove all child nodes, then add the 'required' child nodes
        Me.Nodes.Clear()
        RefreshDataReviewNodes()
        RefreshDataFileNodes()

    End Sub

End Class
