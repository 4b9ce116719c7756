''' <summary>
''' Picks symbology for a data row by testing rules in the order they were added and returning the
''' first match's symbology, or Nothing when no rule matches or none exist.
''' </summary>
Public Class cClassRenderer
    Implements IRenderer

    Private _Rules As New List(Of cSymbologyRule)

    Public Sub AddRule(ByVal oRule As cSymbologyRule) Implements IRenderer.AddRule
        _Rules.Add(oRule)
    End Sub

    Public Function GetSymbology(ByVal dr As System.Data.DataRow) As cSpatialSymbology Implements IRenderer.GetSymbology

        For Each rule In _Rules
            If rule.Evaluate(dr) Then Return rule.Symbology
        Next

        Return Nothing

    End Function

    Public ReadOnly Property Rules() As List(Of cSymbologyRule) Implements IRenderer.Rules
        Get
            Return _Rules
        End Get
    End Property

End Class
