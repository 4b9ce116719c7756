''' <summary>
''' Abstract tree node that adds a read-only eco region ID to the run and scenario IDs its base
''' class already holds. The eco region ID is set once in the constructor.
''' </summary>
Friend MustInherit Class BaseEcoRegionTreeNode
    Inherits BaseScenarioDetailsTreeNode

    Private m_EcoRegionID As Integer

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ecoRegionID As Integer, ByVal nodeName As String, ByVal displayName As String, ByVal description As String)
        MyBase.New(runID, scenarioID, nodeName, displayName, description)
        m_EcoRegionID = ecoRegionID
    End Sub

    Public ReadOnly Property EcoRegionID() As Integer
        Get
            Return m_EcoRegionID
        End Get
    End Property

End Class
