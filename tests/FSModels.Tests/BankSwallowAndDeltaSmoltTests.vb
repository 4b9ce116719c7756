Public Class BankSwallowAndDeltaSmoltTests

    <Fact>
    Public Sub BankSwallowColoniesTakeTheFlowLocationsAroundThem()
        Dim dtFlowLocs As New DataTable()
        dtFlowLocs.Columns.Add("LocationID", GetType(Integer))
        dtFlowLocs.Columns.Add("PointRM", GetType(Single))
        dtFlowLocs.Columns.Add("RMStart", GetType(Single))
        dtFlowLocs.Columns.Add("RMEnd", GetType(Single))
        dtFlowLocs.Rows.Add(101, 20.0F, DBNull.Value, DBNull.Value)
        dtFlowLocs.Rows.Add(102, 5.0F, DBNull.Value, DBNull.Value)
        dtFlowLocs.Rows.Add(103, 30.0F, DBNull.Value, DBNull.Value)
        Dim dtColonies As New DataTable()
        dtColonies.Columns.Add("LocationID", GetType(Integer))
        dtColonies.Columns.Add("RM", GetType(Single))
        dtColonies.Columns.Add("RMTolerance", GetType(Single))
        dtColonies.Rows.Add(1, 10.0F, 0.5F)   ' between 20 and 5
        dtColonies.Rows.Add(2, 40.0F, 0.5F)   ' nothing upstream: left out
        dtColonies.Rows.Add(3, 30.2F, 0.5F)   ' at 103

        Dim anBASW(3), anUp(3), anDown(3) As Integer
        Dim afPer(3) As Single
        Assert.Equal(2, FSModels.BankSwallow.FillBASW2Slots(dtColonies, 0, dtFlowLocs, anBASW, anUp, anDown, afPer))
        Assert.Equal({1, 3, 0, 0}, anBASW)
        Assert.Equal({101, 103, 0, 0}, anUp)
        Assert.Equal({102, 103, 0, 0}, anDown)
        Assert.Equal(10.0F / 15.0F, afPer(0), 5)
        Assert.Equal(0.0F, afPer(1))
    End Sub

    <Fact>
    Public Sub DeltaSmoltRouteLossesGrowWithTravelTime()
        ' 16.3636 miles at 1 ft/s take one day; at 0.5 ft/s two days.
        Dim afOneDay() As Double = FSModels.CSDeltaSmolt.RouteMeasures(100.0, 0.5, 16.363636, 0.1, 15.0, 0.05, 1.0, 17.0)
        Assert.Equal(50.0, afOneDay(0), 6)      ' twice the rearing velocity halves the acres
        Assert.Equal(0.1, afOneDay(1), 6)       ' predation 10 % a day
        Assert.Equal(0.1, afOneDay(2), 6)       ' 2 °C over the limit at 5 % per °C
        Dim afTwoDays() As Double = FSModels.CSDeltaSmolt.RouteMeasures(100.0, 0.5, 16.363636, 0.1, 15.0, 0.05, 0.5, 14.0)
        Assert.Equal(100.0, afTwoDays(0), 6)
        Assert.Equal(0.19, afTwoDays(1), 6)
        Assert.Equal(0.0, afTwoDays(2), 6)      ' below the thermal limit
        Assert.Equal(1.0, FSModels.CSDeltaSmolt.RouteMeasures(100.0, 0.5, 10.0, 0.1, 15.0, 0.05, 0.0, 14.0)(1))
    End Sub

End Class
