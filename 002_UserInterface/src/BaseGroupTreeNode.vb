''' <summary>
''' Abstract grouping node under an indicator. It passes every ID and its display text straight to
''' the indicator base, then replaces the image that base set with the folder image key.
''' </summary>
Friend MustInherit Class BaseGroupTreeNode
    Inherits BaseIndicatorTreeNode

    Public Sub New(
    ByVal runID As Integer,
    ByVal scenarioID As Integer,
    ByVal ecoRegionID As Integer,
    ByVal indicatorID As Integer,
    ByVal dataInstanceID As Integer,
    ByVal groupDisplayName As String,
    ByVal groupDescription As String)

        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, groupDisplayName, groupDescription)
        Me.SetImagesByKey("DocumentFolderNodeKey")
    End Sub

End Class
