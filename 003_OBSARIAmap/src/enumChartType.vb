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
End Enum
