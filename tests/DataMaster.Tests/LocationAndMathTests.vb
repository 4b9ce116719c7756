Imports DataMaster

Public Class LocationAndMathTests

    ''' <summary>
    ''' Four point locations at RM 5, 9.8, 11 and 14, each with RMStart and RMEnd at zero, so a
    ''' reach and tolerance can take in one point, several or none.
    ''' </summary>
    Private Shared Function PickList() As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("LocationID", GetType(Integer))
        dt.Columns.Add("PointRM", GetType(Single))
        dt.Columns.Add("RMStart", GetType(Single))
        dt.Columns.Add("RMEnd", GetType(Single))
        dt.Rows.Add(1, 5.0F, 0.0F, 0.0F)
        dt.Rows.Add(2, 9.8F, 0.0F, 0.0F)
        dt.Rows.Add(3, 11.0F, 0.0F, 0.0F)
        dt.Rows.Add(4, 14.0F, 0.0F, 0.0F)
        Return dt
    End Function

    <Fact>
    Public Sub NearestLocationFollowsTheLookDirection()
        Dim dt = PickList()
        ' Upstream from RM 10 with tolerance 2 takes the lowest point in 9.5..12.
        Assert.Equal(2, MLocation.BestLocationForFS(MLocation.enumLookDirection.UPSTREAM, 10.0F, 10.0F, dt, 2.0F).BestLocID)
        ' Downstream from RM 12 takes the highest point in 10..12.5.
        Assert.Equal(3, MLocation.BestLocationForFS(MLocation.enumLookDirection.DOWNSTREAM, 12.0F, 12.0F, dt, 2.0F).BestLocID)
        ' Both directions take the closest point: 14 is nearer to 13.2 than 11.
        Assert.Equal(4, MLocation.BestLocationForFS(MLocation.enumLookDirection.BOTH, 13.2F, 13.2F, dt, 2.0F).BestLocID)
    End Sub

    <Fact>
    Public Sub WithNoPointInReachTheNeighboursUpAndDownAreGiven()
        ' A tolerance of 0.5 around RM 12.5 spans 12 to 13, which holds no point; the test expects
        ' BestLocID -991199, the nearest point above as ID 4 and the nearest below as ID 3 at RM
        ' 11.
        Dim loc = MLocation.BestLocationForFS(MLocation.enumLookDirection.BOTH, 12.5F, 12.5F, PickList(), 0.5F)
        Assert.Equal(-991199, loc.BestLocID)
        Assert.Equal(4, loc.UpstrLocID)
        Assert.Equal(3, loc.DownstrLocID)
        Assert.Equal(11.0F, loc.DownstrRM)
    End Sub

    <Fact>
    Public Sub InterpolationAndNormalDistribution()
        ' The last argument of each Assert.Equal is the decimal places compared, so 0.6827 is
        ' checked only to three places.
        Assert.Equal(15.0, EMath.LinearInterpolation(0, 10, 10, 20, 5), 6)
        Assert.Equal(4.0, EMath.LinearInterpolation(2, 3, 2, 5, 7), 6)
        ' At the centre (0.5, 0.5) bilinear interpolation weighs the four corners alike, so it
        ' gives their mean: (1 + 2 + 3 + 4) / 4 = 2.5.
        Assert.Equal(2.5, EMath.BilinearInterpolation(0, 1, 0, 1, 1, 2, 3, 4, 0.5, 0.5), 6)
        ' 0.6827 is the share of a standard normal distribution between one standard deviation
        ' below and above the mean.
        Assert.Equal(0.6827, EMath.NormalCdfInterval(-1, 1, 0, 1), 3)
    End Sub

End Class
