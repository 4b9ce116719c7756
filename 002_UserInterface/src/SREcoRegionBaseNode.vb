''' <summary>
''' Abstract tree node for one eco-region: the region ID goes to the BaseTreeNode constructor, along
''' with a fixed "EcoRegionBaseNode" key and the display name as text, and is also kept for the
''' read-only EcoRegionID.
''' </summary>
Friend MustInherit Class SREcoRegionBaseNode
    Inherits BaseTreeNode

    Public Sub New(ByVal ecoRegionID As Integer, ByVal ecoRegionDisplayName As String, ByVal ecoRegionDescription As String)
        MyBase.New("EcoRegionBaseNode", ecoRegionDisplayName, Nothing, ecoRegionID)
        m_EcoRegionID = ecoRegionID

    End Sub

    Public ReadOnly Property EcoRegionID As Integer
        Get
            Return m_EcoRegionID
        End Get
    End Property
    Private ReadOnly m_EcoRegionID As Integer


End Class
