''' <summary>
''' Tree node for a single data file. Its text is the file name, and it keeps the file's ID
''' alongside the inherited run, scenario, eco-region, indicator and data instance IDs.
''' </summary>
Friend Class DataFileTreeNode
    Inherits BaseIndicatorTreeNode
    Private m_FileID As Integer

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal ecoRegionID As Integer, ByVal indicatorID As Integer, ByVal dataInstanceID As Integer, ByVal fileName As String, ByVal fileID As Integer)
        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, fileName, Nothing)
        m_FileID = fileID

        Me.SetImagesByKey("DataFileNodeKey")
    End Sub

    Public ReadOnly Property FileID() As Integer
        Get
            Return m_FileID
        End Get
    End Property
End Class
