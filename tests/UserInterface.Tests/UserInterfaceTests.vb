Imports UserInterface

''' <summary>
''' Covers colour lookups and the version check with objects built in memory, with no database
''' connection and no window shown.
''' </summary>
Public Class UserInterfaceTests

    <Fact>
    Public Sub ThresholdCodesTakeTheirPreferenceColours()
        ' Each property gets a different colour, so every assertion below shows which property the
        ' grid read for that code.
        Dim cp As New ColorProvider()
        cp.ColorThresholdGood = Color.LimeGreen
        cp.ColorThresholdWorrisome = Color.Yellow
        cp.ColorThresholdBad = Color.Red
        cp.ColorPredictionNotPossible = Color.Gray
        cp.ColorIndicatorDoesNotApply = Color.Pink
        cp.ColorNoDataAvailable = Color.Cyan
        Using grid As New BaseViewerGrid()
            ' The grid takes its colours from the provider given here; the lookups below go
            ' through the grid, not the provider.
            grid.BaseInitialize(cp, Nothing)
            Assert.Equal(Color.LimeGreen, grid.GetColorByThresholdValue(1))
            Assert.Equal(Color.Yellow, grid.GetColorByThresholdValue(2))
            Assert.Equal(Color.Red, grid.GetColorByThresholdValue(3))
            ' The three negative codes each map to their own property, so none of them falls back
            ' to a threshold colour.
            Assert.Equal(Color.Gray, grid.GetColorByThresholdValue(-9999))
            Assert.Equal(Color.Pink, grid.GetColorByThresholdValue(-1111))
            Assert.Equal(Color.Cyan, grid.GetColorByThresholdValue(-2222))
            ' The brushes must be solid brushes of the same colours, so brush and colour lookups
            ' stay in step.
            Assert.Equal(Color.Red, CType(grid.GetBrushByThresholdValue(3), SolidBrush).Color)
            Assert.Equal(Color.Cyan, CType(grid.GetBrushByThresholdValue(-2222), SolidBrush).Color)
        End Using
    End Sub

    <Fact>
    Public Sub ACopiedColourSetChangesApartFromItsSource()
        Dim cp As New ColorProvider()
        cp.ColorHeaderCellBackground = Color.LightSkyBlue
        cp.ColorThresholdBad = Color.Red
        ' Only the copy is changed. The assertions on the source show that its colour and its
        ' brush are untouched.
        Dim copy As ColorProvider = cp.Copy()
        copy.ColorThresholdBad = Color.Orange
        Assert.Equal(Color.Red, cp.ColorThresholdBad)
        Assert.Equal(Color.Red, CType(cp.BrushThresholdBad, SolidBrush).Color)
        Assert.Equal(Color.Orange, CType(copy.BrushThresholdBad, SolidBrush).Color)
        ' A property not changed after Copy keeps the source's value in the copy's brush.
        Assert.Equal(Color.LightSkyBlue, CType(copy.BrushCellHeaders, SolidBrush).Color)
    End Sub

    ''' <summary>
    ''' The check Startup makes before loading data: a database asking for a newer program (build or
    ''' minor version) is incompatible (-1); one asking for an older major version is compatible.
    ''' </summary>
    <Theory>
    <InlineData(9, 1, 0, 19, False, -1)>
    <InlineData(9, 1, 1, 0, False, -1)>
    <InlineData(9, 0, 99, 9999, True, 0)>
    Public Sub VersionCheck(nSchema As Integer, nMajor As Integer, nMinor As Integer, nBuild As Integer, bExpected As Boolean, nExpected As Integer)
        ' GetUninitializedObject builds a CDT without running its constructor. The four fields are
        ' then set by reflection by name, so renaming any of them makes GetField return Nothing
        ' and the test fail.
        Dim cdt = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(DataMaster.CDT)), DataMaster.CDT)
        For Each f In {("m_nVersionSchema", nSchema), ("m_nEXEVersionMajorRequired", nMajor), ("m_nEXEVersionMinorRequired", nMinor), ("m_nEXEVersionBuildRequired", nBuild)}
            GetType(DataMaster.CDT).GetField(f.Item1, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(cdt, f.Item2)
        Next
        ' 42 is neither -1 nor 0, so the assertion shows that IsCompatible writes its argument in
        ' both outcomes.
        Dim n As Integer = 42
        Assert.Equal(bExpected, cdt.IsCompatible(n))
        Assert.Equal(nExpected, n)
    End Sub

End Class
