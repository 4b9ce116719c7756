''' <summary>
''' Bank swallow model. Its two measures share this class and the PMID picks one:
''' BankSwallow runs BASW1 over the run window; BankSwallow_NoESTSafeguards runs BASW2, for which
''' this class places each colony of the run between the scenario's flow locations and hands the
''' colonies to the database mk_nBASW2MaxLocations at a time. Each then rolls its output up to
''' annual colours with its own rollup procedure, as the salmon models do.
'''
''' Database columns and rules this class relies on (the database functions agree with them):
''' - spFSOutBASW2Locations (@RunID): one row per colony of the run's scenario (its BASWID):
'''   LocationID (int, the colony), RM (single, its river mile), RMTolerance (single, how far a
'''   flow location may lie from the colony and still count as at the colony).
''' - Flow.Locations (spPhysical_LoadUniqueFlowLocations): LocationID, PointRM, RMStart, RMEnd.
''' - spFSOutBASW1 (@RunID, @dtSimStart, @dtSimEnd): deletes the run's earlier BASW1 output, then
'''   computes it from the run's scenario flows between the two dates.
''' - spFSOutBASW2 (@RunID, @dtSimStart, @dtSimEnd, then @BASWLocIDn, @UpLocIDn, @DownLocIDn,
'''   @PerDiffn for n = 1 to 4): deletes the run's earlier BASW2 output for the colonies in its
'''   slots, then computes each colony's daily flow as Q(UpLocID) + PerDiff * (Q(DownLocID) -
'''   Q(UpLocID)) from the run's scenario flows between the two dates. A flow location at the colony
'''   comes as UpLocID = DownLocID with PerDiff 0. A slot with BASWLocID 0 is empty.
''' - spFSOutBASW1Rollup / spFSOutBASW2Rollup (@RunID): write the run's annual colours to
'''   FSOut_ARollColor (RunID, Year, PMID, AnnualColorID) under the measure's PMID.
''' </summary>
Public Class BankSwallow
    Inherits CFSBase
    Implements IFSModel

    Private Const mk_sTblColonies As String = "BASW2Locations"
    Private Const mk_sColColonyRM As String = "RM"

    Private m_oFlows As PhysicalModels.Flow

    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As Date, ByVal dateSimEnd As Date, _
                   ByVal nPMID As Global.DataMaster.DataMaster.enumPMID, ByRef oFlowsIn As PhysicalModels.Flow, _
                   ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, nPMID, dtScenarioDetails)
        m_oFlows = oFlowsIn
    End Sub

    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running Bank Swallow Model for PMID = " & Me.PMID.ToString & "..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Bank Swallow Model Finished for PMID = " & Me.PMID.ToString
        End Get
    End Property

    ''' <summary>
    ''' Runs the measure the PMID names and its rollup. FAILURE when the scenario has no flows in
    ''' the run window, when BASW2 finds no colony between flow locations, or when a procedure
    ''' reports failure; an exception is logged and passed on, as in the other models.
    ''' </summary>
    Public Function Run() As CFSBase.eRUN_OUTCOME Implements IFSModel.Run
        Try
            If m_oFlows Is Nothing OrElse m_oFlows.FirstYear = PhysicalModels.Flow.NO_DATA Then Return eRUN_OUTCOME.FAILURE

            If m_nPMID <> Global.DataMaster.DataMaster.enumPMID.BankSwallow_NoESTSafeguards Then
                If m_DataMaster.BASW1Run(RunID, SimStart, SimEnd) <> eRUN_OUTCOME.SUCCESS Then Return eRUN_OUTCOME.FAILURE
                Return m_DataMaster.BASW1Rollup(RunID)
            End If

            Dim dtColonies As DataTable = m_DataMaster.BASW2GetLocations(RunID, mk_sTblColonies).Tables(mk_sTblColonies)
            Dim nMax As Integer = DataMasterFSModels.mk_nBASW2MaxLocations
            Dim nColoniesRun As Integer = 0

            For nFirstRow As Integer = 0 To dtColonies.Rows.Count - 1 Step nMax
                Dim anBASWLocID(nMax - 1), anUpLocID(nMax - 1), anDownLocID(nMax - 1) As Integer
                Dim afLocPer(nMax - 1) As Single
                Dim nFilled As Integer = FillBASW2Slots(dtColonies, nFirstRow, m_oFlows.Locations, anBASWLocID, anUpLocID, anDownLocID, afLocPer)
                If nFilled = 0 Then Continue For
                If m_DataMaster.BASW2Run(RunID, SimStart, SimEnd, anBASWLocID, anUpLocID, anDownLocID, afLocPer) <> 0 Then Return eRUN_OUTCOME.FAILURE
                nColoniesRun += nFilled
            Next

            If nColoniesRun = 0 Then Return eRUN_OUTCOME.FAILURE
            If m_DataMaster.BASW2Rollup(RunID) <> 0 Then Return eRUN_OUTCOME.FAILURE
            Return eRUN_OUTCOME.SUCCESS

        Catch ex As Exception
            Global.DataMaster.MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
        Return eRUN_OUTCOME.FAILURE
    End Function

    ''' <summary>
    ''' Fills the BASW2 slots from the colonies starting at nFirstRow, one slot per array entry, and
    ''' returns how many were filled; the rest stay 0. A colony within RMTolerance of a flow location
    ''' takes that location up and down with PerDiff 0. Otherwise it takes the nearest flow
    ''' locations above and below it, and PerDiff is its share of the way from the upper to the lower
    ''' one: a colony at RM 10 between locations at RM 20 and RM 5 gets 10 / 15. A colony without a
    ''' flow location on both sides is left out.
    ''' </summary>
    Private Shared Function FillBASW2Slots(ByVal dtColonies As DataTable, ByVal nFirstRow As Integer, ByVal dtFlowLocations As DataTable, _
                                          ByVal anBASWLocID() As Integer, ByVal anUpLocID() As Integer, ByVal anDownLocID() As Integer, _
                                          ByVal afLocPer() As Single) As Integer
        Dim nSlot As Integer = 0
        Dim nLastRow As Integer = Math.Min(nFirstRow + anBASWLocID.Length, dtColonies.Rows.Count) - 1

        For nRow As Integer = nFirstRow To nLastRow
            Dim rowColony As DataRow = dtColonies.Rows(nRow)
            Dim fRM As Single = Convert.ToSingle(rowColony(mk_sColColonyRM))
            Dim fTolerance As Single = Convert.ToSingle(rowColony(mk_sColRMTolerance))
            Dim oLoc As Global.DataMaster.MLocation.Location = Global.DataMaster.MLocation.BestLocationForFS( _
                Global.DataMaster.MLocation.enumLookDirection.BOTH, fRM, fRM, dtFlowLocations, fTolerance)

            If oLoc.BestLocID > 0 Then
                anUpLocID(nSlot) = oLoc.BestLocID
                anDownLocID(nSlot) = oLoc.BestLocID
                afLocPer(nSlot) = 0.0F
            ElseIf oLoc.UpstrLocID > 0 AndAlso oLoc.DownstrLocID > 0 Then
                anUpLocID(nSlot) = oLoc.UpstrLocID
                anDownLocID(nSlot) = oLoc.DownstrLocID
                afLocPer(nSlot) = (oLoc.UpstrRM - fRM) / (oLoc.UpstrRM - oLoc.DownstrRM)
            Else
                Continue For
            End If
            anBASWLocID(nSlot) = Convert.ToInt32(rowColony(mk_sColLocationID))
            nSlot += 1
        Next

        Return nSlot
    End Function

End Class
