''' <summary>
''' One review leaf. SelectReview matches on ReviewID, and the flag records which association
''' table the review came from.
''' </summary>
Friend Class ReviewTreeNode
    Inherits BaseIndicatorTreeNode

    Private m_ReviewID As Integer
    ''' <summary>
    ''' The False default never survives construction, because the constructor always assigns this
    ''' field from its argument.
    ''' </summary>
    Private m_IsHazardThresholdsReview As Boolean = False

    Public Sub New(
        ByVal runID As Integer,
        ByVal scenarioID As Integer,
        ByVal ecoRegionID As Integer,
        ByVal indicatorID As Integer,
        ByVal dataInstanceID As Integer,
        ByVal reviewName As String,
        ByVal reviewID As Integer,
        ByVal isHazardThresholdsReview As Boolean
    )
        ' reviewName goes to the base constructor in the same position as the other indicator
        ' nodes' names, and the final base argument is Nothing.
        MyBase.New(runID, scenarioID, ecoRegionID, indicatorID, dataInstanceID, reviewName, Nothing)
        m_ReviewID = reviewID
        m_IsHazardThresholdsReview = isHazardThresholdsReview
        ' Every review node gets the same fixed image key, whichever association table the review
        ' came from.
        SetImagesByKey("DataReviewNodeKey")
    End Sub

    ''' <summary>
    ''' Read-only, so the ID matched by SelectReview can't change after construction.
    ''' </summary>
    Public ReadOnly Property ReviewID() As Integer
        Get
            Return m_ReviewID
        End Get
    End Property

    Public ReadOnly Property IsHazardThresholdsReview() As Boolean
        Get
            Return m_IsHazardThresholdsReview
        End Get
    End Property
End Class
