' Wraps stored-procedure calls for the run controller. Each method builds a parameter string of
' "@Name^value" pairs, calls the inherited oSQL helper, and returns a DataSet, DataTable or list.
' RunController uses GetIndicators and GetPMsAvailable together: an indicator runs only when it is
' both ticked and listed by GetPMsAvailable for the scenario. The enum at the end reuses the
' numeric values of the DataMaster enums, so its members can be cast to those enums without any
' translation.
Imports DataMaster

Public Class DataMasterRunController
    Inherits DataMaster.DataMaster

#Region " ModelRun_Scenario Table "
    Public Function LoadScenario(ByVal ScenarioID As Integer, Optional ByVal sTblName1 As String = "ModelRun_Scenario") As DataSet
        Dim sSpName As String = "spRunController_LoadScenario"
        Dim sParams As String = ""
        Dim dsScenario As DataSet
        Try
            ' A parameter name and its value are joined with ^, so ScenarioID 42 becomes
            ' "@ScenID^42".
            sParams = "@ScenID^" & Convert.ToString(ScenarioID)
            dsScenario = oSQL.CreateDataSet(CommandType.StoredProcedure, sSpName, sTblName1, sParams)
            Return dsScenario
        Catch ex As Exception
            dsScenario = Nothing
            ' After ProcessException the function leaves the Try without a Return, so callers get
            ' Nothing and must check for it.
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Function
#End Region

#Region " DataOut_MetaData_ScenDetails Table "

    Public Function GetPMsAvailable(ByVal ScenarioID As Integer) As List(Of Integer)
        Dim dtPMsAvailable As DataTable
        Dim dRow As DataRow
        Dim lPMsAvailable As New List(Of Integer)
        Dim nPMID As Integer

        Dim sSpName As String = "spUIGetPMsAvailable"
        Dim sParams As String = "@ScenarioID^" & Convert.ToString(ScenarioID)
        Dim sTblName1 As String = "PMsAvailable"

        ' There is no Try here, so a failed query reaches the caller as an exception rather than
        ' as an empty list.
        dtPMsAvailable = oSQL.MakeDataTable(CommandType.StoredProcedure, sSpName, sTblName1, sParams)
        For Each dRow In dtPMsAvailable.Rows
            ' Get PMs that have available details
            nPMID = CType(dRow("IndicatorID"), Integer) ' DataMaster.PMID
            ' Each row adds one entry, and duplicate IndicatorIDs are kept. The caller only uses
            ' Contains on this list, so duplicates do not change its result.
            lPMsAvailable.Add(nPMID)
        Next

        Return lPMsAvailable
    End Function
    Public Function GetIndicators() As DataTable
        Dim dtInd As DataTable

        ' load list of indicators
        Try
            dtInd = oSQL.MakeDataTable(CommandType.StoredProcedure, "spUIGetIndicators", "Indicators", "")
            Return dtInd
        Catch ex As Exception
            dtInd = Nothing
            ' As in LoadScenario, a failure returns Nothing, and RunController would then fail
            ' when it reads the indicator rows.
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Function

#End Region

#Region " Output_MetaData_ScenDetails "

    ''' <summary>
    ''' Returns dataset encapsulating base structures (without content) for scenario details.
    ''' </summary>
    ''' <remarks>This method hooks to the stored procedure because its columns are the same as
    ''' the non-prepopulated version in PhysicalModels.  In both cases the table is filled in code.</remarks>
    Public Function GetScenarioDetailsDSstructure(Optional ByVal sTblName1 As String = "DataOut_MetaData_ScenDetails") As DataSet
        Dim dtsMetaData As DataSet
        Dim sSpName As String = "spUI_CopyDataOutMetaDataScenDetails"
        Dim sParams As String = ""

        Try
            dtsMetaData = oSQL.CreateDataSet(CommandType.StoredProcedure, sSpName, sTblName1, sParams)
            ' Clear removes only the rows and keeps the columns, leaving an empty table for code
            ' to fill. If no table has the name sTblName1, Tables returns Nothing, the Clear call
            ' throws, and the method returns Nothing.
            dtsMetaData.Tables(sTblName1).Clear()
            Return dtsMetaData
        Catch ex As Exception
            dtsMetaData = Nothing
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Function

#End Region

End Class

''' <summary>
''' Scenario's names for what it documents of a run's physical data: their metadata type (Flow) and
''' their data kinds, observed or estimated (the values of DataMaster.enumPMID's eDATA_ names).
''' </summary>
Public Enum enumMetaDataType
    ''' <summary>
    ''' Flow takes its value from enumMetaDataType, while every other member takes its value from
    ''' enumPMID. Any conversion of Flow must therefore target the metadata-type enum.
    ''' </summary>
    Flow = DataMaster.DataMaster.enumMetaDataType.ePhysicalData
    ObservedData_Flow = DataMaster.DataMaster.enumPMID.eDATA_ZionFlow
    EnvironmentalChange_Flow = DataMaster.DataMaster.enumPMID.eDATA_MatrixFlow
    ObservedData_WaterTemperature = DataMaster.DataMaster.enumPMID.eDATA_ZionWatTemp
    EnvironmentalChange_WaterTemperature = DataMaster.DataMaster.enumPMID.eDATA_MatrixWatTemp
    CSF = DataMaster.DataMaster.enumPMID.eDATA_Sediment
    MeanderMigration = DataMaster.DataMaster.enumPMID.eDATA_MeanderBankErosion
    EC_ObservedData = DataMaster.DataMaster.enumPMID.eDATA_ZionEC
    EC_Estimated = DataMaster.DataMaster.enumPMID.eDATA_MatrixEC
    Stage_ObservedData = DataMaster.DataMaster.enumPMID.eDATA_ZionStage
    Stage_Estimated = DataMaster.DataMaster.enumPMID.eDATA_MatrixStage
End Enum
