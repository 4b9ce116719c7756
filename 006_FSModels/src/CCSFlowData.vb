' Loads a run's flow rows for one reach location and caches them per reach so later requests skip
' the data source. FlowsForReach checks the cache first and on a miss fetches a DataSet through
' m_DataMaster, keeps its FlowData table and returns its row count.
Option Explicit On
Imports System.Data
Imports DataMaster.MSQLDatabaseUtilities
Imports DataMaster.MUtilitiesGeneral
Imports DataMaster.DataMaster
Imports PhysicalModels.MPhysicalModels

Public Class CCSFlowData
    Inherits CFSBase

    Private Const mk_sTblFlowData = "FlowData"
    Public Const mk_sTblColLoc = "ReachLocationID"
    Public Const mk_sTblColDate = "Date"
    Public Const mk_sTblColFlow = "FlowAvg"
    Public Const mk_sTblColPropLost = "ProportionLost"

    ''' <summary>
    ''' Keyed only by reach location ID, so the tolerance given on the first request for a reach
    ''' decides the table returned for all later requests.
    ''' </summary>
    Private m_dictDataTables As Dictionary(Of Integer, DataTable)

    Public Structure SFSOutWUARearing
        Public RunID As Integer
        Public LocationID As Integer
        Public SpeciesID As Integer
        Public DateOut As Date
        Public IsLifeHistoryRollup As Boolean
        Public WaterYear As Integer
        Public Weight As Single
        Public WUA_SqFt As Single
        Public ColorID As enumSummaryOut_ThresholdColors
    End Structure

    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As Date, dateSimEnd As Date, ByRef dtScenarioDetails As DataTable)
        ' The run ID, simulation dates and scenario details go straight to the base, with -1
        ' converted to enumPMID as the model identifier.
        MyBase.New(nRunID, dateSimStart, dateSimEnd, CType(-1, enumPMID), dtScenarioDetails)

        m_dictDataTables = New Dictionary(Of Integer, DataTable)
        Try

        Catch exError As Exception
            ProcessException(exError, _
            System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
            System.Reflection.MethodBase.GetCurrentMethod.Name, _
            EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the of number of rows in data table
    ''' </summary>
    ''' <param name="nReachLocationID"></param>
    ''' <param name="fReachRMTolerance"></param>
    ''' <param name="dtFlowData"></param>
    ''' <returns>-1 for error</returns>
    ''' <remarks>Returns all the data in the FlowData table for the reach</remarks>
    Public Function FlowsForReach(ByVal nReachLocationID As Integer, ByVal fReachRMTolerance As Single, ByRef dtFlowData As DataTable) As Integer

        Try
            ' On a hit the ByRef table is the cached instance itself, so rows changed by one
            ' caller are seen by later callers.
            If m_dictDataTables.TryGetValue(nReachLocationID, dtFlowData) Then
                Return dtFlowData.Rows.Count
            End If

            Dim dsFlowData As DataSet = m_DataMaster.CSFlowData(RunID, nReachLocationID, fReachRMTolerance, mk_sTblFlowData)
            dtFlowData = dsFlowData.Tables(mk_sTblFlowData)

            ' Add cannot meet a duplicate key here, because the lookup above just missed.
            m_dictDataTables.Add(nReachLocationID, dtFlowData)

            Return dtFlowData.Rows.Count
        Catch ExceptionError As Exception
            ProcessException(ExceptionError, _
                                System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                                System.Reflection.MethodBase.GetCurrentMethod.Name, _
                                EventLogEntryType.Error, True)
        End Try
        ' Reached only after ProcessException has handled a failure, so -1 stands apart from any
        ' real count, including 0 for an empty table.
        Return -1

    End Function

End Class
