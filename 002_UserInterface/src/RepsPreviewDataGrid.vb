''' <summary>
''' A row-selecting grid that turns on double buffering, binds to a report table's default view and
''' locks the header height.
''' </summary>
Friend Class RepsPreviewDataGrid
    Inherits UserInterface.RowSelectDataGrid

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub InitializePreviewGrid(ByVal dtReports As System.Data.DataTable)
        InitializeDoubleBufferedGrid()
        DataSource = dtReports.DefaultView
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
    End Sub

End Class
