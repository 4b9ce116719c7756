''' <summary>
''' Adds the eco region ID, which descendants match against the EcoRegionDisplayID column when
''' filtering.
''' </summary>
Friend MustInherit Class BaseEcoRegionTreeNode
    Inherits BaseScenarioDetailsTreeNode

    Private m_EcoRegionID As Integer

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ecoRegionID As Integer, ByVal ecoRegionName As String, ByVal ecoRegionDisplayName As String, ByVal ecoRegionDescription As String)
        MyBase.New(runID, scenarioID, ecoRegionName, ecoRegionDisplayName, ecoRegionDescription)
        m_EcoRegionID = ecoRegionID
    End Sub

    Public ReadOnly Property EcoRegionID() As Integer
        Get
            Return m_EcoRegionID
        End Get
    End Property

End Class
