''' <summary>
''' Builds the submodel object, implementing FSModels.IFSModel, that matches a performance-measure
''' ID, handing it the run ID, the simulation date range and the scenario data series it needs. The
''' constructor captures the run settings and the scenario objects once, and every later GetFSModel
''' call reads them, so one factory serves all the models of a single run. GetFSModel chooses a
''' class by grouping related IDs, such as the base, NSS, no-safeguards and future variants, and
''' forwards the ID itself to most constructors. It returns Nothing for IDs with no model, and also
''' when building the model throws.
''' </summary>
Public Class SubmodelFactory
    ''' <summary>
    ''' Run identifier, passed unchanged as the first argument to every model built here.
    ''' </summary>
    Private m_nRunID As Integer
    ''' <summary>
    ''' Start of the simulation range. Together with m_dateSimEnd it is given to every model and to
    ''' GetCSFlowData.
    ''' </summary>
    Private m_dateSimStart As Date
    Private m_dateSimEnd As Date
    Private m_DataMaster As DataMasterRunController
    ''' <summary>
    ''' Supplies ScenarioDetails to every model, plus the per-species IDs (GSturgeonID,
    ''' FremontCottonID, DeltaSmeltID, TidalWetlandsID, LongfinSmeltID) that some constructors take
    ''' instead of, or beside, the PMID.
    ''' </summary>
    Private m_oScen As Scenario
    ''' <summary>
    ''' Source of the Flows, WaterTemperature, EC and Stage series; each Case passes a model only
    ''' the series its constructor takes.
    ''' </summary>
    Private m_oScenData As ScenarioData

#Region "Constructors"
    ''' <summary>
    ''' Only stores its arguments and validates nothing. A Nothing scenario or scenario data object
    ''' therefore shows up later, as an exception inside GetFSModel that is caught there and turns
    ''' into a Nothing result.
    ''' </summary>
    Public Sub New(ByVal nRunID As Integer, _
                    ByVal dateSimStart As Date, ByVal dateSimEnd As Date, _
                        ByRef oScenario As Scenario, ByRef oScenariodata As ScenarioData)
        m_nRunID = nRunID
        m_dateSimStart = dateSimStart
        m_dateSimEnd = dateSimEnd
        m_oScen = oScenario
        m_oScenData = oScenariodata
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Creates a new model instance on every call, so calling twice with the same ID gives two
    ''' separate objects. The result is Nothing in three ways: an ID whose Case is empty, an
    ''' explicit Return Nothing, or any exception. Callers must check for Nothing before use.
    ''' </summary>
    Public Function GetFSModel(ByVal PMID As DataMaster.DataMaster.enumPMID) As FSModels.IFSModel
        Try
            ' In Visual Basic a Case with no statements does not fall through to the next Case; it
            ' ends the Select, and the function then returns Nothing by default. For example,
            ' DCC_Iterative or FMWT yields Nothing rather than a GreenSturgeon model.
            Select Case PMID
                Case DataMaster.DataMaster.enumPMID.BankSwallow, _
                     DataMaster.DataMaster.enumPMID.BankSwallow_NoESTSafeguards
                    ' Both bank swallow IDs build the same class. The chosen PMID is forwarded, so
                    ' the variant reaches the model, along with flows but no temperature.
                    Return New FSModels.BankSwallow(m_nRunID, _
                                                   m_dateSimStart, m_dateSimEnd, _
                                                   PMID, _
                                                   m_oScenData.Flows, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.DCC_Iterative
                Case DataMaster.DataMaster.enumPMID.FMWT
                Case DataMaster.DataMaster.enumPMID.GreenSturgeon
                    ' Takes the scenario's GSturgeonID in place of a PMID, and water temperature
                    ' but no flows.
                    Return New FSModels.GreenSturgeon(m_nRunID, _
                                                   m_dateSimStart, m_dateSimEnd, _
                                                   m_oScen.GSturgeonID, _
                                                   m_oScenData.WaterTemperature, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CWUASpawning, _
                     DataMaster.DataMaster.enumPMID.CWUASpawning_NSS, _
                     DataMaster.DataMaster.enumPMID.CWUASpawning_NoESTSafeguards, _
                     DataMaster.DataMaster.enumPMID.CWUASpawning_Future, _
                     DataMaster.DataMaster.enumPMID.CWUASpawning_NoESTSafeguards_Future
                    ' The five spawning IDs share one class and each receives flows, water
                    ' temperature and its own PMID.
                    Return New FSModels.CWUASpawning(m_nRunID, _
                                                   m_dateSimStart, m_dateSimEnd, _
                                                   PMID, _
                                                   m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                   m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CWUARearing, _
                      DataMaster.DataMaster.enumPMID.CWUARearing_NSS, _
                      DataMaster.DataMaster.enumPMID.CWUARearing_NoESTSafeguards, _
                      DataMaster.DataMaster.enumPMID.CWUARearing_Future, _
                      DataMaster.DataMaster.enumPMID.CWUARearing_NoESTSafeguards_Future
                    ' Built the same way as the spawning models above: same arguments, with the
                    ' rearing PMID forwarded.
                    Return New FSModels.CWUARearing(m_nRunID, _
                                                   m_dateSimStart, m_dateSimEnd, _
                                                   PMID, _
                                                   m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                   m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CEggSurvival, _
                    DataMaster.DataMaster.enumPMID.CEggSurvival_NSS, _
                    DataMaster.DataMaster.enumPMID.CEggSurvival_NoESTSafeguards, _
                    DataMaster.DataMaster.enumPMID.CEggSurvival_Future, _
                    DataMaster.DataMaster.enumPMID.CEggSurvival_NoESTSafeguards_Future
                    ' Same argument pattern as the spawning and rearing cases; only the class and
                    ' the PMID group differ.
                    Return New FSModels.CEggSurvival(m_nRunID, _
                                                    m_dateSimStart, m_dateSimEnd, _
                                                    PMID, _
                                                    m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                    m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CJuvStranding, _
                       DataMaster.DataMaster.enumPMID.CJuvStranding_NSS, _
                       DataMaster.DataMaster.enumPMID.CJuvStranding_NoESTSafeguards, _
                       DataMaster.DataMaster.enumPMID.CJuvStranding_Future, _
                       DataMaster.DataMaster.enumPMID.CJuvStranding_NoESTSafeguards_Future
                    ' The cross-section flow data is fetched again on every call for the run's
                    ' date range and is not kept in a field. Building the stranding, scour and
                    ' dewater models therefore triggers three separate GetCSFlowData calls.
                    Dim oCSFlowData As FSModels.CCSFlowData = _
                        m_oScenData.GetCSFlowData(m_nRunID, m_dateSimStart, m_dateSimEnd, m_oScen.ScenarioDetails)
                    Return New FSModels.CJuvStranding(m_nRunID, _
                                                      m_dateSimStart, m_dateSimEnd, _
                                                      PMID, _
                                                      m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                      oCSFlowData, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CReddScour, _
                       DataMaster.DataMaster.enumPMID.CReddScour_NSS, _
                       DataMaster.DataMaster.enumPMID.CReddScour_NoESTSafeguards, _
                       DataMaster.DataMaster.enumPMID.CReddScour_Future, _
                       DataMaster.DataMaster.enumPMID.CReddScour_NoESTSafeguards_Future
                    ' Same fresh fetch as the stranding case, for this call only.
                    Dim oCSFlowData As FSModels.CCSFlowData = _
                        m_oScenData.GetCSFlowData(m_nRunID, m_dateSimStart, m_dateSimEnd, m_oScen.ScenarioDetails)
                    Return New FSModels.CReddScour(m_nRunID, _
                                                    m_dateSimStart, m_dateSimEnd, _
                                                    PMID, _
                                                    m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                    oCSFlowData, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CReddDewater, _
                         DataMaster.DataMaster.enumPMID.CReddDewater_NSS, _
                         DataMaster.DataMaster.enumPMID.CReddDewater_NoESTSafeguards, _
                         DataMaster.DataMaster.enumPMID.CReddDewater_Future, _
                         DataMaster.DataMaster.enumPMID.CReddDewater_NoESTSafeguards_Future
                    ' Again fetched per call. The dewater model receives it alongside flows and
                    ' temperature, exactly as the scour model does.
                    Dim oCSFlowData As FSModels.CCSFlowData = _
                        m_oScenData.GetCSFlowData(m_nRunID, m_dateSimStart, m_dateSimEnd, m_oScen.ScenarioDetails)
                    Return New FSModels.CReddDewater(m_nRunID, _
                                                    m_dateSimStart, m_dateSimEnd, _
                                                    PMID, _
                                                    m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                    oCSFlowData, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.DSM2Hydro
                Case DataMaster.DataMaster.enumPMID.DSM2QUAL
                Case DataMaster.DataMaster.enumPMID.FPTDelta
                Case DataMaster.DataMaster.enumPMID.DSM2Particle
                ' Only RiparianInitiation reaches this body. DSM2Hydro, DSM2QUAL, FPTDelta and
                ' DSM2Particle above have empty Cases and return Nothing.
                Case DataMaster.DataMaster.enumPMID.RiparianInitiation
                    ' Gets FremontCottonID and flows, with no PMID and no temperature.
                    Return New FSModels.RiparianInitiation(m_nRunID, _
                                                           m_dateSimStart, m_dateSimEnd, _
                                                           m_oScen.FremontCottonID, _
                                                           m_oScenData.Flows, m_oScen.ScenarioDetails)
                ' Every ID from here through LSJRM_OptimMay_MedWY has an empty Case, so each one
                ' returns Nothing.
                Case DataMaster.DataMaster.enumPMID.RBDDInitialConditions
                Case DataMaster.DataMaster.enumPMID.CWQMProjectedDMs
                Case DataMaster.DataMaster.enumPMID.Dayflow
                Case DataMaster.DataMaster.enumPMID.FPTDeltaExpCntrl
                Case DataMaster.DataMaster.enumPMID.FPTDeltaExpExist
                Case DataMaster.DataMaster.enumPMID.FPTDeltaExpFuture
                Case DataMaster.DataMaster.enumPMID.RBDD
                Case DataMaster.DataMaster.enumPMID.LSJRM
                Case DataMaster.DataMaster.enumPMID.SacRiverRegionalizedAspCurve
                Case DataMaster.DataMaster.enumPMID.StgIncreaseUnmetDMs
                Case DataMaster.DataMaster.enumPMID.RiparianInitiationHighPulse
                Case DataMaster.DataMaster.enumPMID.StaticSacFlow
                Case DataMaster.DataMaster.enumPMID.StaticDeltExportFlow
                Case DataMaster.DataMaster.enumPMID.StaticSanJoaquinFlow
                Case DataMaster.DataMaster.enumPMID.LSJRM_MedWY
                Case DataMaster.DataMaster.enumPMID.LSJRM_Orig_MedWY
                Case DataMaster.DataMaster.enumPMID.LSJRM_OptimApril_MedWY
                Case DataMaster.DataMaster.enumPMID.LSJRM_OptimMay_MedWY
                ' All three listed IDs build a DeltaSmelt model with the forwarded PMID and
                ' DeltaSmeltID. It is fed temperature, EC and flows, the same trio LongfinSmelt
                ' gets below.
                Case DataMaster.DataMaster.enumPMID.WBR_TJBR_DO, _
                     DataMaster.DataMaster.enumPMID.DeltaSmelt, _
                     DataMaster.DataMaster.enumPMID.DeltaSmeltExportCurve
                    Return New FSModels.DeltaSmelt(m_nRunID, _
                                                  m_dateSimStart, m_dateSimEnd, _
                                                  PMID, _
                                                  m_oScen.DeltaSmeltID, _
                                                  m_oScenData.WaterTemperature, m_oScenData.EC, m_oScenData.Flows, _
                                                  m_oScen.ScenarioDetails)
                ' Empty Case: unlike WBR_TJBR_DO above, which builds a DeltaSmelt model, this ID
                ' yields Nothing.
                Case DataMaster.DataMaster.enumPMID.WBR_TJBR_Juv_DO
                Case DataMaster.DataMaster.enumPMID.SplittailSpawningHabExtent
                    Return New FSModels.SplittailSpawningExtent(m_nRunID, _
                                                                m_dateSimStart, m_dateSimEnd, _
                                                                PMID, _
                                                                m_oScenData.Flows, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.WBR_TJBR_SalmonSurv
                Case DataMaster.DataMaster.enumPMID.CTidalWetlands, _
                      DataMaster.DataMaster.enumPMID.CTidalWetlands_NSS
                    ' The only model here fed Stage. It takes EC instead of flows, plus
                    ' TidalWetlandsID, and both listed IDs share the class.
                    Return New FSModels.CTidalWetlands(m_nRunID, _
                                               m_dateSimStart, m_dateSimEnd, _
                                               PMID, _
                                               m_oScen.TidalWetlandsID, _
                                               m_oScenData.Stage, m_oScenData.EC, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CWQMFuture
                Case DataMaster.DataMaster.enumPMID.RiparianInitiationMoveSTS
                Case DataMaster.DataMaster.enumPMID.Riparian
                    ' Needs no scenario data series and no PMID, only the run settings and
                    ' ScenarioDetails.
                    Return New FSModels.Riparian(m_nRunID, m_dateSimStart, m_dateSimEnd, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.RiparianMoveSTS
                Case DataMaster.DataMaster.enumPMID.RiparianHighPulse
                Case DataMaster.DataMaster.enumPMID.CWQMExist
                ' These three CWQM IDs build a CInvasiveSpDeterrence model fed only EC. The other
                ' CWQM IDs, above and below, have empty Cases and return Nothing.
                Case DataMaster.DataMaster.enumPMID.CWQMFutureMinRelease8000TAF, _
                     DataMaster.DataMaster.enumPMID.CWQMFutureSWPDMIN07, _
                     DataMaster.DataMaster.enumPMID.CWQMFutureSWPDMAX07
                    Return New FSModels.CInvasiveSpDeterrence(m_nRunID, m_dateSimStart, m_dateSimEnd, PMID, _
                                               m_oScenData.EC, m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CWQMExistCPPMIN07
                Case DataMaster.DataMaster.enumPMID.CWQMFutureCPPMIN07_401
                Case DataMaster.DataMaster.enumPMID.CWQMFutureCPPMIN07_4011500
                Case DataMaster.DataMaster.enumPMID.CWQMFutureCPPMIN07_8000TAF
                Case DataMaster.DataMaster.enumPMID.CSDeltaSmolt, _
                      DataMaster.DataMaster.enumPMID.CSDeltaSmolt_NSS, _
                      DataMaster.DataMaster.enumPMID.CSDeltaSmolt_NoESTSafeguards, _
                      DataMaster.DataMaster.enumPMID.CSDeltaSmolt_Future, _
                      DataMaster.DataMaster.enumPMID.CSDeltaSmolt_NoESTSafeguards_Future
                    ' The parentheses make each date an expression rather than a variable. If the
                    ' constructor parameter were ByRef, the model would receive a copy and could
                    ' not write back to m_dateSimStart or m_dateSimEnd.
                    Return New FSModels.CSDeltaSmolt(m_nRunID, _
                                                (m_dateSimStart), (m_dateSimEnd), _
                                                PMID, _
                                                m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CSDeltaSmolt_Iterative, _
                    DataMaster.DataMaster.enumPMID.CSDeltaSmolt_NSS_Iterative, _
                    DataMaster.DataMaster.enumPMID.CSDeltaSmolt_NoESTSafeguards_Iterative, _
                    DataMaster.DataMaster.enumPMID.CSDeltaSmolt_Future_Iterative, _
                    DataMaster.DataMaster.enumPMID.CSDeltaSmolt_NoESTSafeguards_Future_Iterative
                    ' The iterative IDs are built exactly like the base CSDeltaSmolt IDs above;
                    ' only the forwarded PMID differs.
                    Return New FSModels.CSDeltaSmolt(m_nRunID, _
                                                (m_dateSimStart), (m_dateSimEnd), _
                                                PMID, _
                                                m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                m_oScen.ScenarioDetails)
                Case DataMaster.DataMaster.enumPMID.CSDeltaSmolt_Sens01, _
                       DataMaster.DataMaster.enumPMID.CSDeltaSmolt_Sens02, _
                       DataMaster.DataMaster.enumPMID.CSDeltaSmolt_Sens05, _
                       DataMaster.DataMaster.enumPMID.CSDeltaSmolt_Sens03, _
                       DataMaster.DataMaster.enumPMID.CSDeltaSmolt_Sens04
                    ' Select Case does not depend on the listing order, so Sens05 placed before
                    ' Sens03 changes nothing. Here the dates are passed as plain fields without
                    ' parentheses.
                    Return New FSModels.CSDeltaSmolt(m_nRunID, _
                                                   m_dateSimStart, m_dateSimEnd, _
                                                   PMID, _
                                                   m_oScenData.Flows, m_oScenData.WaterTemperature, _
                                                   m_oScen.ScenarioDetails)
                ' DailyTrucking, TidalWetlands (distinct from CTidalWetlands above) and
                ' AltWhisperMoS have empty Cases, and Granular returns Nothing explicitly; the
                ' result is Nothing for all four.
                Case DataMaster.DataMaster.enumPMID.DailyTrucking
                Case DataMaster.DataMaster.enumPMID.TidalWetlands
                Case DataMaster.DataMaster.enumPMID.AltWhisperMoS
                Case DataMaster.DataMaster.enumPMID.Granular
                    Return Nothing
                Case DataMaster.DataMaster.enumPMID.LongFinSmelt
                    ' Built like DeltaSmelt: PMID, the scenario's LongfinSmeltID, then
                    ' temperature, EC and flows, in that order.
                    Return New FSModels.LongfinSmelt(m_nRunID, _
                                                  m_dateSimStart, m_dateSimEnd, _
                                                  PMID, _
                                                  m_oScen.LongfinSmeltID, _
                                                   m_oScenData.WaterTemperature, m_oScenData.EC, m_oScenData.Flows, _
                                                  m_oScen.ScenarioDetails)
                ' Reached by any enumPMID member not listed above, and by an integer cast to
                ' enumPMID that matches no member.
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            ' Reports the exception with the declaring type's full name and this method's name,
            ' both taken by reflection, so no names are hard-coded.
            DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            ' The exception is not rethrown. The caller gets the same Nothing as for an ID without
            ' a model and cannot tell the two cases apart from the return value.
            Return Nothing
        End Try
    End Function
#End Region

End Class
