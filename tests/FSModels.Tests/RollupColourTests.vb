' The models' constructors read their settings from the database; these rules need none of it.
Public Class RollupColourTests
    Private Const Green = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
    Private Const Yellow = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
    Private Const Red = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
    Private Const NotApplicable = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorNone_NotApplicable
    Private Const Invalid = Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGrey_Invalid

    ''' <summary>
    ''' Creates an instance without running any constructor, so nothing is read from the database
    ''' and every field starts at its default; each test sets only the fields its rule reads.
    ''' </summary>
    Private Shared Function Bare(Of T)() As T
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
    End Function

    <Fact>
    Public Sub InvasiveDeterrenceRegionMeanGivesRedYellowGreenOrInvalid()
        Dim o = Bare(Of FSModels.CInvasiveSpDeterrence)()
        Assert.Equal(Red, o.AssignAnnualCategory(3.0F, 2.0F, False))      ' mean 1.5
        Assert.Equal(Yellow, o.AssignAnnualCategory(1.0F, 2.0F, False))   ' mean 0.5
        Assert.Equal(Green, o.AssignAnnualCategory(0.9F, 2.0F, False))
        ' With the third argument True the values that otherwise rate green give Invalid.
        Assert.Equal(Invalid, o.AssignAnnualCategory(0.9F, 2.0F, True))
    End Sub

    <Fact>
    Public Sub SplittailCumulativeExtentAgainstTwoThresholds()
        Dim o = Bare(Of FSModels.SplittailSpawningExtent)()
        ' With these thresholds 0.6 rates green, 0.5 (exactly the upper one) yellow, 0.2 (exactly
        ' the lower one) red, and a negative extent not applicable, so a value on a threshold
        ' takes the worse colour.
        o.ARollGoodOkTransValue = 0.5F
        o.ARollOkBadTransValue = 0.2F
        Assert.Equal(Green, o.AssignAnnualCategory(0.6F))
        Assert.Equal(Yellow, o.AssignAnnualCategory(0.5F))
        Assert.Equal(Red, o.AssignAnnualCategory(0.2F))
        Assert.Equal(NotApplicable, o.AssignAnnualCategory(-1.0F))
    End Sub

    <Fact>
    Public Sub TidalWetlandAreaRatedPerIndicator()
        Dim o = Bare(Of FSModels.CTidalWetlands)()
        ' The rule depends on the PM ID, held in CFSBase's non-public field m_nPMID, which is set
        ' here by reflection because Bare skipped the constructor.
        Dim fPMID = GetType(FSModels.CFSBase).GetField("m_nPMID", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        o.GoodYearThreshold = 1000
        o.BadYearThreshold = 500
        fPMID.SetValue(o, 71)  ' TW1
        Assert.Equal(Green, o.AssignAnnualCategory(1200.0F))
        Assert.Equal(Yellow, o.AssignAnnualCategory(700.0F))
        Assert.Equal(Red, o.AssignAnnualCategory(100.0F))
        ' Under TW1 an area of zero gives not applicable rather than red, though 100 is red.
        Assert.Equal(NotApplicable, o.AssignAnnualCategory(0.0F))
        fPMID.SetValue(o, 73)  ' TW3: no area data is invalid
        Assert.Equal(Invalid, o.AssignAnnualCategory(Single.NaN))
    End Sub

End Class
