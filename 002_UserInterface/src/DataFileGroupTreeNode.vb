''' <summary>
''' Groups one data instance's files under a folder-style tree node. On refresh, it rebuilds one
''' DataFileTreeNode child for each file associated with that data instance.
''' </summary>
Friend Class DataFileGroupTreeNode
    Inherits BaseGroupTreeNode

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal ecoRegionID As Integer, ByVal indicatorID As Integer, ByVal dataInstanceID As Integer)
        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, "Data Files", "Data files for this indicator")

        Me.SetImagesByKey("DocumentFolderNodeKey")
    End Sub

    Public Overrides Sub RefreshChildren()
        Me.Nodes.Clear()
        Dim selection As String = [String].Format("DataInstanceID={0}", Me.DataInstanceID)
        ' Keeps only the shared association rows for this node's data instance, sorted by file
        ' name so the children appear alphabetically. If no rows match, the node is left empty
        ' after the Clear above.
        Dim dataFiles As DataRow() = g_AppState.DataFileAssociations.[Select](selection, "FileName")
        Dim row As DataRow
        Dim fileID As Integer
        Dim filename As String
        Dim child As DataFileTreeNode
        For Each row In dataFiles
            fileID = CInt(row("FileID"))
            filename = CStr(row("FileName"))
            child = New DataFileTreeNode(Me.RunID, Me.ScenarioID, Me.EcoRegionID, Me.IndicatorID, Me.DataInstanceID, filename, fileID)
            Me.Nodes.Add(child)
        Next
    End Sub
End Class
