''' <summary>
''' Abstract node for an indicator group within one eco-region. It adds a read-only group ID and
''' group class to the eco-region base, and SRIndicatorAnnualOrRollupNode combines the group ID with
''' the region ID to filter report rows.
''' </summary>
Friend MustInherit Class SRGroupedIndicatorBaseNode
    Inherits SREcoRegionBaseNode

    Public Sub New(ByVal ecoRegionID As Integer, ByVal groupID As Integer, ByVal groupClass As InternalGlobals.IndicatorGroupClass, ByVal displayName As String, ByVal description As String)
        MyBase.New(ecoRegionID, displayName, description)
        m_GroupID = groupID
        m_GroupClass = groupClass

    End Sub

    Public ReadOnly Property GroupID As Integer
        Get
            Return Me.m_GroupID
        End Get
    End Property
    Private ReadOnly m_GroupID As Integer

    Public ReadOnly Property GroupClass As InternalGlobals.IndicatorGroupClass
        Get
            Return Me.m_GroupClass
        End Get
    End Property
    Private ReadOnly m_GroupClass As InternalGlobals.IndicatorGroupClass

End Class
