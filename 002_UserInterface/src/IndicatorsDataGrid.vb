Class IndicatorsDataGrid
    Inherits RowSelectDataGrid

#Region "Construction"
    Public Sub New()
        MyBase.New()

    End Sub
#End Region

    Public Sub InitializeIndicatorsGrid(ByVal dtIndicators As DataTable)

        Me.InitializeDoubleBufferedGrid()

        ' Set before binding so the DataTable's columns are not copied into the grid
        ' automatically.
        Me.AutoGenerateColumns = False
        Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataSource = dtIndicators

    End Sub

End Class
