' Builds and updates a popup chart in a GraphControl that plots one date column against one value
' column of a DataTable. DrawGraph creates the control on its first call and styles the area named
' ChartArea1 and the first series from the stored size, labels and font sizes. UpdateData then
' binds the table's rows as points, and UpdateAxis, SetTitle and UpdateChartType change the
' labels, title and series type in place. Those four methods read _GraphControl.Chart, so
' DrawGraph must run before any of them. UpdateData reads each row by the field names currently
' held, which are set by the constructors or by UpdateAxis.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization

Public Class PopupChart
    ''' <summary>
    ''' Is the popup chart visible
    ''' </summary>
    Public visible As Boolean

    Private _graphTable As DataTable = Nothing
    Private _graphWidth As Integer = 400
    Private _graphHeight As Integer = 300
    Private _xLocation As Integer = 0
    Private _yLocation As Integer = 0
    ''' <summary>
    ''' Column names that UpdateData reads from each row; the shorter constructor keeps these
    ''' defaults, so its table needs Date and Value columns.
    ''' </summary>
    Private _sDateField As String = "Date"
    Private _sValueField As String = "Value"
    Private _xAxisLabel As String = "Date"
    Private _yAxisLabel As String = "Temperature (C)"
    ''' <summary>
    ''' Stays Nothing until DrawGraph runs, and every method that changes the chart goes through it.
    ''' </summary>
    Private _GraphControl As GraphControl = Nothing
    ''' <summary>
    ''' Read only when DrawGraph builds the axis fonts or SetTitle adds the first title, so a later
    ''' change shows only when those run again.
    ''' </summary>
    Private _ChartTitleFontSize As Integer = 16
    Private _ChartAxisFontSize As Integer = 12

    ''' <summary>
    ''' Get the graph control
    ''' </summary>
    ReadOnly Property GraphControl As GraphControl
        Get
            Return _GraphControl
        End Get
    End Property

    ''' <summary>
    ''' Set and get the font size of the chart title
    ''' </summary>
    Public Property ChartTitleFontSize As Integer
        Get
            Return _ChartTitleFontSize
        End Get
        Set(value As Integer)
            _ChartTitleFontSize = value
        End Set
    End Property

    ''' <summary>
    ''' Get and set the font size of the chart axis
    ''' </summary>
    Public Property ChartAxisFontSize As Integer
        Get
            Return _ChartAxisFontSize
        End Get
        Set(value As Integer)
            _ChartAxisFontSize = value
        End Set
    End Property
    ''' <summary>
    ''' Constructor for the popup object (assuming TIMESERIES with default values)
    ''' TIMESERIES: Temperature v. time with default labels
    ''' </summary>
    Public Sub New(ByVal graphTable As DataTable, ByVal xLocation As Integer, ByVal yLocation As Integer)
        ' Only the table and the anchor point are taken; the size stays 400 by 300 and the fields
        ' and labels keep their defaults.
        _graphTable = graphTable
        _xLocation = xLocation
        _yLocation = yLocation
        Me.visible = True
    End Sub 'New
    ''' <summary>
    ''' Constructor for the PopupChart object
    ''' </summary>
    ''' <param name="graphTable">Table containing the subset of data for the popup</param>
    ''' <param name="xLocation">The location of the arrow head "tip"</param>
    Public Sub New(ByVal graphTable As DataTable, ByVal xLocation As Integer, ByVal yLocation As Integer, _
                   ByVal graphWidth As Integer, ByVal graphHeight As Integer, _
                   ByVal dateField As String, ByVal valueField As String, _
                   ByVal xAxisLabel As String, ByVal yAxisLabel As String)
        _graphTable = graphTable
        _xLocation = xLocation
        _yLocation = yLocation
        _graphWidth = graphWidth
        _graphHeight = graphHeight
        _sDateField = dateField
        _sValueField = valueField
        _xAxisLabel = xAxisLabel
        _yAxisLabel = yAxisLabel
        visible = True
    End Sub

    ''' <summary>
    ''' Update the data fields and the axis labels
    ''' </summary>
    Public Sub UpdateAxis(ByVal dateField As String, ByVal valueField As String, _
                          ByVal xAxisLabel As String, ByVal yAxisLabel As String)
        ' New field names take effect at the next UpdateData, and points already bound keep their
        ' values, while the axis titles below change at once.
        _sDateField = dateField
        _sValueField = valueField
        _xAxisLabel = xAxisLabel
        _yAxisLabel = yAxisLabel

        ' The chart must already hold an area named ChartArea1.
        With _GraphControl.Chart
            Dim chartArea As Windows.Forms.DataVisualization.Charting.ChartArea = .ChartAreas("ChartArea1")
            chartArea.AxisY.Title = _yAxisLabel
            chartArea.AxisX.Title = _xAxisLabel
        End With
    End Sub

    ''' <summary>
    ''' Update the chart
    ''' </summary>
    Public Sub UpdateData(ByVal graphTable As DataTable)
        _graphTable = graphTable

        Dim dte As Date
        Dim asessmentDate As New List(Of Date)
        Dim doubleVal As Double
        Dim dataVal As New List(Of Double)
        ' Each row gives one point; the cells are converted implicitly to Date and Double, so a
        ' null or non-numeric cell throws.
        For Each dataRow As DataRow In _graphTable.Rows
            dte = dataRow.Item(_sDateField)
            asessmentDate.Add(dte)
            doubleVal = dataRow.Item(_sValueField)
            dataVal.Add(doubleVal)
        Next

        Dim oSeries As Windows.Forms.DataVisualization.Charting.Series = _GraphControl.Chart.Series(0)

        ' The Y list is wrapped in a one-element array because DataBindXY takes one sequence per Y
        ' value, which gives one Y per point; the binding replaces the series' existing points,
        ' and an empty table leaves the series empty.
        oSeries.Points.DataBindXY(asessmentDate, {dataVal})

    End Sub

    ''' <summary>
    ''' Draw the graph
    ''' </summary>
    Public Sub DrawGraph()
        ' Creating the control only once lets later DrawGraph calls restyle the same control
        ' instead of replacing it.
        If (_GraphControl Is Nothing) Then
            _GraphControl = New GraphControl
        End If

        With _GraphControl.Chart
            ' The chart and its host control get the same width and height.
            .Size = New Size(_graphWidth, _graphHeight)

            .BackColor = Color.LemonChiffon

            _GraphControl.Size = New Size(_graphWidth, _graphHeight)
            Const name As String = "ChartArea1"
            Dim chartArea As Windows.Forms.DataVisualization.Charting.ChartArea = .ChartAreas(name)
            chartArea.BorderColor = Color.DarkGray
            chartArea.BorderWidth = 2
            chartArea.BorderDashStyle = DataVisualization.Charting.ChartDashStyle.Solid
            chartArea.ShadowOffset = 3

            chartArea.AxisY.Title = _yAxisLabel
            ' A new font is built on each call from the current axis font size.
            chartArea.AxisY.TitleFont = New Font("Arial", _ChartAxisFontSize, FontStyle.Bold)
            chartArea.AxisY.TitleForeColor = Color.SlateGray
            chartArea.AxisX.Title = _xAxisLabel
            chartArea.AxisX.TitleFont = New Font("Arial", _ChartAxisFontSize, FontStyle.Bold)
            chartArea.AxisX.TitleForeColor = Color.SlateGray

            chartArea.AxisY.TitleForeColor = Drawing.Color.SlateGray

            'set the color of the grid lines
            chartArea.AxisX.MajorGrid.LineColor = Color.LightGray
            chartArea.AxisY.MajorGrid.LineColor = Color.LightGray

            Dim oSeries As Windows.Forms.DataVisualization.Charting.Series = _GraphControl.Chart.Series(0)
            oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line
            oSeries.BorderWidth = 3
            oSeries.ShadowOffset = 2
            ' DateTime X values match the Date list that UpdateData binds.
            oSeries.XValueType = DataVisualization.Charting.ChartValueType.DateTime 'Date
            oSeries.YValueType = DataVisualization.Charting.ChartValueType.Double 'Number
            oSeries.IsVisibleInLegend = False

        End With

    End Sub ' Draw

    Public Sub SetTitle(ByVal title As String)
        With _GraphControl.Chart
            ' The title font is set only when the first title is added, and later calls change
            ' only the text, so the title keeps the size it had at the first call.
            If (.Titles.Count = 0) Then
                .Titles.Add(title)
                .Titles(0).Font = New Font("Arial", _ChartTitleFontSize, FontStyle.Bold)
            Else
                .Titles(0).Text = title
            End If
        End With

    End Sub

    ''' <summary>
    ''' Set the chart type (timeseries for line, scatter)
    ''' </summary>
    Public Sub UpdateChartType(ByVal ChartType As enumChartType)

        ' This is the same series that DrawGraph sets to Line; enum values other than these two
        ' leave its type unchanged.
        Dim oSeries As Windows.Forms.DataVisualization.Charting.Series = _GraphControl.Chart.Series(0)
        Select Case ChartType
            Case enumChartType.TIMESERIES
                oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line
            Case enumChartType.SCATTER
                oSeries.ChartType = DataVisualization.Charting.SeriesChartType.Point
        End Select
    End Sub


End Class
