''' <summary>
''' Pairs one symbology with a set of criteria that must all pass; renderers call Evaluate for each
''' row and use Symbology from the first rule that returns True.
''' </summary>
Public Class cSymbologyRule

    Private _Criteria As New List(Of cSymbologyCriteria)
    Private _Symbology As cSpatialSymbology
    Private _RollupValueField As String

    Public Property RollupValueField() As String
        Get
            Return _RollupValueField
        End Get
        Set(ByVal value As String)
            _RollupValueField = value
        End Set
    End Property

    ReadOnly Property Symbology() As cSpatialSymbology
        Get
            Return _Symbology
        End Get
    End Property

    Public Sub New(ByVal oSymbology As cSpatialSymbology)
        _Symbology = oSymbology
    End Sub

    Public Function AddCriteria(ByVal oCriteria As cSymbologyCriteria)
        _Criteria.Add(oCriteria)
    End Function

    Public Function Evaluate(ByVal dr As System.Data.DataRow) As Boolean

        Dim bOK As Boolean = False

        ' Criteria combine with AND and stop at the first failure; a rule with no criteria returns
        ' True for every row, so it matches anything.
        For Each cr In _Criteria
            If cr.Evaluate(dr) = False Then Return False
        Next

        Return True

    End Function

End Class
