''' <summary>
''' Enumerates the various visualization types
''' </summary>
Public Enum enumChartType
    ''' <summary>
    ''' Visualize the chart as a one series per row. 
    ''' </summary>
    TIMESERIES = 2

    ''' <summary>
    ''' Visualize the chart as one series per category
    ''' </summary>
    SCATTER = 3

    ''' <summary>
    ''' A line chart over time: the same as TIMESERIES.
    ''' </summary>
    eChartLine = TIMESERIES
End Enum
