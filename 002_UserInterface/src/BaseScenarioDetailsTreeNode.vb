''' <summary>
''' Root of the scenario details node hierarchy. It stores the run and scenario IDs that descendant
''' nodes use to filter shared application data, and passes name, display text and description on to
''' the base tree node.
''' </summary>
Friend MustInherit Class BaseScenarioDetailsTreeNode
    Inherits BaseTreeNode

    Private m_RunID As Integer
    Private m_ScenarioID As Integer

    Public Sub New(ByVal runID As Integer, ByVal scenarioID As Integer, ByVal Name As String, ByVal displayName As String, ByVal Description As String)
        MyBase.New(Name, displayName, Description, Nothing)
        m_RunID = runID
        m_ScenarioID = scenarioID
    End Sub

#Region "Properties"

    Public ReadOnly Property RunID() As Integer
        Get
            Return m_RunID
        End Get
    End Property

    Public ReadOnly Property ScenarioID() As Integer
        Get
            Return m_ScenarioID
        End Get
    End Property

#End Region

#Region "Class methods to be overridden in descendent(s)"

    ''' <summary>
    ''' Default is a no-op, so nodes that build no children, such as the scenario summary, need no
    ''' override.
    ''' </summary>
    Public Overridable Sub RefreshChildren()

    End Sub

#End Region

End Class
