''' <summary>
''' Delta smolt model for Chinook salmon. Smolts leave through the Delta along routes; each day of
''' the smolt timing, every route's flow and water temperature from the scenario give its velocity,
''' travel time and warming, and from those three measures: rearing (suitable rearing acres,
''' higher is better, thresholds _7), predation (share of smolts lost on the way, lower is better,
''' thresholds _9) and thermal (share lost to warm water, lower is better, thresholds _10). The
''' routes' values are averaged by the share of smolts taking each route. Daily values are graded
''' with the day thresholds; each water year's values, averaged with the timing's daily weights,
''' are graded with the annual thresholds, saved as rollup rows and rolled up to annual colours
''' under the measure's own PMID (the delta CH7, CH9 and CH10 indicators of the run).
'''
''' Database columns this class relies on (the database functions agree with them):
''' - spCSSmoltDeltaRearingThresholds / spCSSmoltDeltaPredationThresholds /
'''   spCSSmoltDeltaThermalThresholds (@RunID, @PMID): one row each: ThresholdID (int, a
'''   SummaryOut_PMThresholds ID whose PMID is the measure's), PMID (int, the measure's PMID),
'''   DayGoodOk, DayOkBad, AnnualGoodOk, AnnualOkBad (single).
''' - spCSTimeDefs (@LifeHistoryID 4, smolt): StartDate, EndDate (month and day of a window),
'''   PropDaily (single, each day's share of the year's smolts), DataInstanceID.
''' - spCSSmoltDeltaRoutes: RouteID, LocationID (flow location at the route, also the key of its
'''   velocity and warming curves), TempLocationID (water temperature location), Proportion (share of
'''   smolts taking the route).
''' - spCSSmoltDeltaRearingData: RouteID, RearingAcres, MaxRearingVelocity (ft/s), LengthMiles,
'''   PredationRate (share lost per day of travel), ThermalLimitC (°C), ThermalRate (share lost per
'''   day and °C above the limit).
''' - spPhysical_LoadRearingArea (velocity 152, temperature 252): LocationID, Flow (cfs), Value
'''   (velocity in ft/s, or warming in °C along the route), one curve per location.
''' - spFS_CopyFSOut_CSSmoltDeltaPMs / FSOut_CSSmoltDeltaPMs: RunID, PMID (this model's), MeasurePMID,
'''   Date, WaterYear, IsLifeHistRollup, Weight, Value, ColorID; filled by name.
''' - spCSSmoltDeltaPMsDelete (@RunID, @PMID): deletes the rows of that RunID and PMID.
''' </summary>
Public Class CSDeltaSmolt
    Inherits CFSBase
    Implements IFSModel

    Private Const mk_sTblTiming As String = "Timing"
    Private Const mk_sTblRoutes As String = "Routes"
    Private Const mk_sTblData As String = "RearingData"
    Private Const mk_sTblVelocity As String = "Velocity"
    Private Const mk_sTblTemperature As String = "Temperature"
    Private Const mk_sTblOutput As String = "FSOut_CSSmoltDeltaPMs"
    Private Const mk_fFeetPerMile As Double = 5280.0
    Private Const mk_fSecondsPerDay As Double = 86400.0

    ''' <summary>
    ''' The threshold tables in SmoltDeltaData's order, and whether a higher value is better.
    ''' </summary>
    Private Shared ReadOnly mk_asTblThresholds() As String = {"Thresholds_7", "Thresholds_9", "Thresholds_10"}
    Private Shared ReadOnly mk_abHigherIsBetter() As Boolean = {True, False, False}

    Private m_oFlows As PhysicalModels.Flow
    Private m_oWaterTemps As PhysicalModels.WaterTemperature
    Private m_dsInputs As DataSet

    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As Date, ByVal dateSimEnd As Date, _
                   ByVal nPMID As Global.DataMaster.DataMaster.enumPMID, ByRef oFlowsIn As PhysicalModels.Flow, _
                   ByRef oWaterTempsIn As PhysicalModels.WaterTemperature, ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, dtScenarioDetails)
        Try
            m_oFlows = oFlowsIn
            m_oWaterTemps = oWaterTempsIn
            m_dsInputs = m_DataMaster.SmoltDeltaData(nRunID, CInt(nPMID), mk_asTblThresholds(0), mk_asTblThresholds(1), mk_asTblThresholds(2), _
                                                     mk_sTblTiming, mk_sTblRoutes, mk_sTblData, mk_sTblVelocity, mk_sTblTemperature)

            ' Records the thresholds and the timing used, as the other models do.
            For Each sTbl As String In mk_asTblThresholds
                m_DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, CInt(nPMID), Global.DataMaster.DataMaster.enumMetaDataType.eHazardThresholds, _
                                                 Convert.ToInt32(m_dsInputs.Tables(sTbl).Rows(0)("ThresholdID")), False, True)
            Next
            m_DataMaster.DocumentScenDetails(dtScenarioDetails, nRunID, CInt(nPMID), Global.DataMaster.DataMaster.enumMetaDataType.eInputAssumptions, _
                                             Convert.ToInt32(m_dsInputs.Tables(mk_sTblTiming).Rows(0)("DataInstanceID")), True, False)
        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running Delta Smolt Model for PMID = " & Me.PMID.ToString & "..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Delta Smolt Model Finished for PMID = " & Me.PMID.ToString
        End Get
    End Property

    ''' <summary>
    ''' Deletes the run's earlier rows for this PMID, computes and saves the daily and annual rows
    ''' of the three measures over the run window, and rolls each water year up to a colour per
    ''' measure. FAILURE when timing, routes or thresholds are missing, no day has data or a rollup
    ''' fails; an exception is logged and passed on, as in the other models.
    ''' </summary>
    Public Function Run() As CFSBase.eRUN_OUTCOME Implements IFSModel.Run
        Try
            m_DataMaster.SmoltDeltaPMsDelete(RunID, PMID)

            Dim dtTiming As DataTable = m_dsInputs.Tables(mk_sTblTiming)
            Dim dtRoutes As DataTable = m_dsInputs.Tables(mk_sTblRoutes)
            If dtTiming.Rows.Count <= 0 OrElse dtRoutes.Rows.Count <= 0 Then Return eRUN_OUTCOME.FAILURE
            Dim nMeasures As Integer = mk_asTblThresholds.Length
            Dim arowThresholds(nMeasures - 1) As DataRow
            For m As Integer = 0 To nMeasures - 1
                If m_dsInputs.Tables(mk_asTblThresholds(m)).Rows.Count <= 0 Then Return eRUN_OUTCOME.FAILURE
                arowThresholds(m) = m_dsInputs.Tables(mk_asTblThresholds(m)).Rows(0)
            Next

            ' Each route's daily flow (cfs) and temperature (°C), and its rearing data row.
            Dim nRoutes As Integer = dtRoutes.Rows.Count
            Dim adictFlow(nRoutes - 1), adictTemp(nRoutes - 1) As Dictionary(Of Date, Double)
            Dim arowData(nRoutes - 1) As DataRow
            Dim fFlowFactor As Double = If(m_oFlows.MyUnitsAre = PhysicalModels.Flow.enumFLOW_UNITS.M3SEC_METRIC, PhysicalModels.Flow.convertCMetersSec_to_CFS, 1.0)
            Dim bFahrenheit As Boolean = (m_oWaterTemps.MyUnitsAre = PhysicalModels.WaterTemperature.enumTEMPERATURE_UNITS.F_FAHRENHEIT)
            For r As Integer = 0 To nRoutes - 1
                Dim rowRoute As DataRow = dtRoutes.Rows(r)
                adictFlow(r) = DailyMeans(m_oFlows.FlowsTable, Convert.ToInt32(rowRoute(mk_sColLocationID)), "Discharge")
                adictTemp(r) = DailyMeans(m_oWaterTemps.WaterTemperatures.Tables(0), Convert.ToInt32(rowRoute("TempLocationID")), "WaterTemperature")
                Dim arowFound() As DataRow = m_dsInputs.Tables(mk_sTblData).Select("RouteID = " & Convert.ToInt32(rowRoute("RouteID")).ToString)
                If arowFound.Length > 0 Then arowData(r) = arowFound(0)
            Next

            Dim dtOut As DataTable = m_DataMaster.GetCSSmoltDeltaOutputDSstructure(mk_sTblOutput).Tables(mk_sTblOutput)
            ' Per measure and water year: the weighted sum of daily values, the sum of weights and
            ' the first day.
            Dim adictSum(nMeasures - 1), adictWeight(nMeasures - 1) As Dictionary(Of Integer, Double)
            Dim dictFirstDay As New Dictionary(Of Integer, Date)
            For m As Integer = 0 To nMeasures - 1
                adictSum(m) = New Dictionary(Of Integer, Double) : adictWeight(m) = New Dictionary(Of Integer, Double)
            Next

            Dim dateDay As Date = SimStart.Date
            While dateDay <= SimEnd.Date
                Dim fWeight As Double = DayWeight(dtTiming, dateDay)
                Dim afDay(nMeasures - 1) As Double
                Dim fShare As Double = 0.0
                If fWeight > 0.0 Then
                    For r As Integer = 0 To nRoutes - 1
                        Dim fFlow, fTemp As Double
                        If arowData(r) Is Nothing OrElse Not adictFlow(r).TryGetValue(dateDay, fFlow) OrElse Not adictTemp(r).TryGetValue(dateDay, fTemp) Then Continue For
                        fFlow *= fFlowFactor
                        If bFahrenheit Then fTemp = m_oWaterTemps.FahrenheitToCELSIUS(CSng(fTemp))
                        Dim nLocationID As Integer = Convert.ToInt32(dtRoutes.Rows(r)(mk_sColLocationID))
                        Dim fVelocity As Double = CurveValue(m_dsInputs.Tables(mk_sTblVelocity), nLocationID, fFlow)
                        Dim fWarming As Double = CurveValue(m_dsInputs.Tables(mk_sTblTemperature), nLocationID, fFlow)
                        If Double.IsNaN(fVelocity) OrElse Double.IsNaN(fWarming) Then Continue For

                        Dim rowData As DataRow = arowData(r)
                        Dim afRoute() As Double = RouteMeasures(Convert.ToDouble(rowData("RearingAcres")), Convert.ToDouble(rowData("MaxRearingVelocity")), _
                                                                Convert.ToDouble(rowData("LengthMiles")), Convert.ToDouble(rowData("PredationRate")), _
                                                                Convert.ToDouble(rowData("ThermalLimitC")), Convert.ToDouble(rowData("ThermalRate")), _
                                                                fVelocity, fTemp + fWarming)
                        Dim fProportion As Double = Convert.ToDouble(dtRoutes.Rows(r)("Proportion"))
                        For m As Integer = 0 To nMeasures - 1
                            afDay(m) += fProportion * afRoute(m)
                        Next
                        fShare += fProportion
                    Next
                End If

                If fShare > 0.0 Then
                    Dim nWaterYear As Integer = Global.DataMaster.MUtilitiesGeneral.WaterYearFromDate(dateDay)
                    If Not dictFirstDay.ContainsKey(nWaterYear) Then dictFirstDay(nWaterYear) = dateDay
                    For m As Integer = 0 To nMeasures - 1
                        Dim fValue As Double = afDay(m) / fShare
                        Dim rowT As DataRow = arowThresholds(m)
                        AddOutputRow(dtOut, rowT, dateDay, nWaterYear, False, fWeight, fValue, _
                                     Grade(fValue, Convert.ToDouble(rowT("DayGoodOk")), Convert.ToDouble(rowT("DayOkBad")), mk_abHigherIsBetter(m)))
                        If Not adictSum(m).ContainsKey(nWaterYear) Then adictSum(m)(nWaterYear) = 0.0 : adictWeight(m)(nWaterYear) = 0.0
                        adictSum(m)(nWaterYear) += fWeight * fValue
                        adictWeight(m)(nWaterYear) += fWeight
                    Next
                End If
                dateDay = dateDay.AddDays(1.0)
            End While

            If dictFirstDay.Count = 0 Then Return eRUN_OUTCOME.FAILURE

            ' Annual rows, each rolled up to the measure's colour for its water year.
            For m As Integer = 0 To nMeasures - 1
                Dim rowT As DataRow = arowThresholds(m)
                Dim oRollup As New Threshold_RollupMgr(Convert.ToInt32(rowT("ThresholdID")), m_DataMaster)
                For Each nWaterYear As Integer In adictSum(m).Keys
                    Dim fValue As Double = adictSum(m)(nWaterYear) / adictWeight(m)(nWaterYear)
                    Dim eColor As Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors = _
                        Grade(fValue, Convert.ToDouble(rowT("AnnualGoodOk")), Convert.ToDouble(rowT("AnnualOkBad")), mk_abHigherIsBetter(m))
                    AddOutputRow(dtOut, rowT, dictFirstDay(nWaterYear), nWaterYear, True, 1.0, fValue, eColor)
                    If oRollup.AnnualRollup(RunID, Threshold_RollupMgr.enumFSModelIs.ChinookSteelhead, eColor, nWaterYear) <> Threshold_RollupMgr.enumOUTCOME.SUCCESS Then
                        Return eRUN_OUTCOME.FAILURE
                    End If
                Next
            Next

            m_DataMaster.SmoltDeltaPMsSave(mk_sTblOutput, dtOut)

            Return eRUN_OUTCOME.SUCCESS

        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return eRUN_OUTCOME.FAILURE
    End Function

    ''' <summary>
    ''' One route's day: returns {rearing, predation, thermal}. Travel takes LengthMiles at the
    ''' velocity, in days. Rearing is RearingAcres, scaled down by MaxRearingVelocity / velocity when
    ''' the water runs faster than that. Predation is 1 - (1 - PredationRate) ^ days. Thermal is
    ''' 1 - (1 - r) ^ days, where r = ThermalRate per °C above ThermalLimitC, at most 1. A velocity of
    ''' 0 never arrives: every positive rate loses all.
    ''' </summary>
    Private Shared Function RouteMeasures(ByVal fRearingAcres As Double, ByVal fMaxRearingVelocity As Double, ByVal fLengthMiles As Double, _
                                         ByVal fPredationRate As Double, ByVal fThermalLimitC As Double, ByVal fThermalRate As Double, _
                                         ByVal fVelocity As Double, ByVal fTempC As Double) As Double()
        Dim fDays As Double = If(fVelocity > 0.0, fLengthMiles * mk_fFeetPerMile / (fVelocity * mk_fSecondsPerDay), Double.PositiveInfinity)
        Dim fRearing As Double = If(fVelocity <= fMaxRearingVelocity, fRearingAcres, fRearingAcres * fMaxRearingVelocity / fVelocity)
        Dim fThermalDaily As Double = Math.Min(1.0, Math.Max(0.0, fTempC - fThermalLimitC) * fThermalRate)
        Return New Double() {fRearing, 1.0 - Math.Pow(1.0 - fPredationRate, fDays), 1.0 - Math.Pow(1.0 - fThermalDaily, fDays)}
    End Function

    ''' <summary>
    ''' Grades as the salmon models do: a value equal to a threshold gets the better colour.
    ''' </summary>
    Private Shared Function Grade(ByVal fValue As Double, ByVal fGoodOk As Double, ByVal fOkBad As Double, ByVal bHigherIsBetter As Boolean) As Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        If Not bHigherIsBetter Then fValue = -fValue : fGoodOk = -fGoodOk : fOkBad = -fOkBad
        If fValue >= fGoodOk Then Return Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorGreen
        If fValue >= fOkBad Then Return Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorYellow
        Return Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors.colorRed
    End Function

    ''' <summary>
    ''' The timing's PropDaily for the first window whose month and day span holds the day; 0 outside
    ''' every window.
    ''' </summary>
    Private Shared Function DayWeight(ByVal dtTiming As DataTable, ByVal dateDay As Date) As Double
        For Each rowT As DataRow In dtTiming.Rows
            Dim dateStart As Date = Convert.ToDateTime(rowT("StartDate"))
            Dim dateEnd As Date = Convert.ToDateTime(rowT("EndDate"))
            If Global.DataMaster.MUtilitiesGeneral.IsWithinPeriodMonthDay(dateStart.Month, dateStart.Day, dateEnd.Month, dateEnd.Day, dateDay.Month, dateDay.Day) Then
                Return Convert.ToDouble(rowT("PropDaily"))
            End If
        Next
        Return 0.0
    End Function

    ''' <summary>
    ''' The mean of a location's values per date (a series may hold several rows a day).
    ''' </summary>
    Private Shared Function DailyMeans(ByVal dtSeries As DataTable, ByVal nLocationID As Integer, ByVal sColValue As String) As Dictionary(Of Date, Double)
        Dim dictSum As New Dictionary(Of Date, Double)
        Dim dictCount As New Dictionary(Of Date, Integer)
        For Each rowS As DataRow In dtSeries.Select(mk_sColLocationID & " = " & nLocationID.ToString)
            If IsDBNull(rowS(sColValue)) Then Continue For
            Dim dateS As Date = Convert.ToDateTime(rowS("Date")).Date
            If dictSum.ContainsKey(dateS) Then
                dictSum(dateS) += Convert.ToDouble(rowS(sColValue)) : dictCount(dateS) += 1
            Else
                dictSum(dateS) = Convert.ToDouble(rowS(sColValue)) : dictCount(dateS) = 1
            End If
        Next
        Dim dictMean As New Dictionary(Of Date, Double)
        For Each dateS As Date In dictSum.Keys
            dictMean(dateS) = dictSum(dateS) / dictCount(dateS)
        Next
        Return dictMean
    End Function

    ''' <summary>
    ''' A location's curve at fFlow, interpolated between the nearest points and held at the end
    ''' values beyond them; NaN when the location has no curve.
    ''' </summary>
    Private Shared Function CurveValue(ByVal dtCurve As DataTable, ByVal nLocationID As Integer, ByVal fFlow As Double) As Double
        Dim arowCurve() As DataRow = dtCurve.Select(mk_sColLocationID & " = " & nLocationID.ToString, "Flow ASC")
        If arowCurve.Length = 0 Then Return Double.NaN
        Dim nUp As Integer = 0
        While nUp < arowCurve.Length - 1 AndAlso Convert.ToDouble(arowCurve(nUp)("Flow")) < fFlow
            nUp += 1
        End While
        Dim nDown As Integer = Math.Max(0, nUp - 1)
        Return Global.DataMaster.MUtilitiesGeneral.Interpolate(Convert.ToSingle(arowCurve(nUp)("Value")), Convert.ToSingle(arowCurve(nDown)("Value")), _
                                                                Convert.ToSingle(arowCurve(nUp)("Flow")), Convert.ToSingle(arowCurve(nDown)("Flow")), CSng(fFlow))
    End Function

    Private Sub AddOutputRow(ByVal dtOut As DataTable, ByVal rowThreshold As DataRow, ByVal dateOut As Date, ByVal nWaterYear As Integer, _
                             ByVal bIsRollup As Boolean, ByVal fWeight As Double, ByVal fValue As Double, _
                             ByVal eColor As Global.DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors)
        Dim rowOut As DataRow = dtOut.NewRow
        rowOut("RunID") = RunID
        rowOut(mk_sColPMID) = PMID
        rowOut("MeasurePMID") = rowThreshold(mk_sColPMID)
        rowOut("Date") = dateOut
        rowOut("WaterYear") = nWaterYear
        rowOut("IsLifeHistRollup") = bIsRollup
        rowOut("Weight") = fWeight
        rowOut("Value") = fValue
        rowOut("ColorID") = CInt(eColor)
        dtOut.Rows.Add(rowOut)
    End Sub

End Class
