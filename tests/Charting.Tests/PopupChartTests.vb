Imports OBSARIA.map

Public Class PopupChartTests
    ''' <summary>Rising values over six years, drawn by the popup chart, as a picture.</summary>
    Private Shared Function Draw(chartType As enumChartType) As Bitmap
        Dim dt As New DataTable
        dt.Columns.Add("Date", GetType(Date))
        dt.Columns.Add("Temp", GetType(Double))
        For i As Integer = 0 To 5
            dt.Rows.Add(New Date(2000 + i, 6, 1), 10.0 + 2 * i)
        Next
        Dim popup As New PopupChart(dt, 0, 0, 400, 300, "Date", "Temp", "Date", "Temperature (C)")
        popup.DrawGraph()
        popup.UpdateChartType(chartType)
        popup.UpdateAxis("Date", "Temp", "Date", "Temperature (C)")
        popup.UpdateData(dt)
        popup.SetTitle("Keswick")
        Dim chart As Control = popup.GraphControl.Controls(0)
        Dim bmp As New Bitmap(chart.Width, chart.Height)
        chart.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        bmp.Save(IO.Path.Combine(IO.Path.GetTempPath(), "popupchart_" & CInt(chartType) & ".png"))
        Return bmp
    End Function

    ''' <summary>Rows (top to bottom) of the series' strongly blue pixels in column x.</summary>
    Private Shared Function SeriesRows(bmp As Bitmap, x As Integer) As List(Of Integer)
        Return Enumerable.Range(0, bmp.Height).Where(
            Function(y)
                Dim c As Color = bmp.GetPixel(x, y)
                Return CInt(c.B) - c.R > 100 AndAlso CInt(c.B) - c.G > 60
            End Function).ToList()
    End Function

    <Fact>
    Public Sub TimeSeriesDrawsARisingLineAcrossThePlot()
        Using bmp As Bitmap = Draw(enumChartType.TIMESERIES)
            Dim columns = Enumerable.Range(0, bmp.Width).Where(Function(x) SeriesRows(bmp, x).Count > 0).ToList()
            Assert.True(columns.Count > 150, "line covers " & columns.Count & " columns")
            ' Rising values: the line's left end sits lower in the picture than its right end.
            Assert.True(SeriesRows(bmp, columns.First() + 3).Average() > SeriesRows(bmp, columns.Last() - 3).Average() + 100)
        End Using
    End Sub

    <Fact>
    Public Sub ScatterDrawsSeparatePoints()
        Using bmp As Bitmap = Draw(enumChartType.SCATTER)
            Dim columns = Enumerable.Range(0, bmp.Width).Where(Function(x) SeriesRows(bmp, x).Count > 0).ToList()
            ' Six markers of about ten pixels each, with gaps between them.
            Assert.InRange(columns.Count, 30, 90)
            Assert.Equal(6, columns.Where(Function(x, i) i = 0 OrElse columns(i - 1) <> x - 1).Count())
        End Using
    End Sub
End Class
