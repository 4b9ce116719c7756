''' <summary>
''' Tests one numeric row field against an inclusive upper breakpoint: with breakpoint 10, values 10
''' and 3 pass and 10.5 fails; rows lacking the column fail.
''' </summary>
Public Class cSymbologyCriteria

    Private _Fieldname As String
    Private _Breakpoint As Double

    Public Sub New(ByVal sFieldname As String, ByVal dBreakpoint As Double)
        _Fieldname = sFieldname
        _Breakpoint = dBreakpoint
    End Sub

    Public Function Evaluate(ByVal dr As System.Data.DataRow) As Boolean
        If dr.Table.Columns.Contains(_Fieldname) = False Then Return False
        ' CDbl raises an exception for DBNull or non-numeric values rather than returning False.
        Dim dValue As Double = CDbl(dr.Item(_Fieldname))
        If dValue <= _Breakpoint Then Return True Else Return False
    End Function

End Class
