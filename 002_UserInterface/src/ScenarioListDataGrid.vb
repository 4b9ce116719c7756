' Shows a table of runs in a grid with fixed-height headers and only the columns already added to
' the grid.
Imports System.Windows.Forms
Partial Friend Class ScenarioListDataGrid
    Inherits RowSelectDataGrid

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub InitializeScenariosGrid(ByVal dtRuns As System.Data.DataTable)
        InitializeDoubleBufferedGrid()
        ' This must come before DataSource, or binding adds a column for each table field.
        AutoGenerateColumns = False
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataSource = dtRuns
    End Sub
End Class
