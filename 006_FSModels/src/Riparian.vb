' Fits the LWD waterway model into the model framework through IFSModel. The constructor sets up
' the base run window and records scenario overrides. Run then does its work with a single
' LWDRollup call for this run ID.
Imports DataMaster

Public Class Riparian
    Inherits CFSBase
    Implements IFSModel
    ''' <summary>
    ''' Passed to DocumentScenDetails as the model ID; the base constructor gets
    ''' the same enumPMID.pmidLwdWaterway.
    ''' </summary>
    Const nPMID As Integer = Global.DataMaster.DataMaster.enumPMID.pmidLwdWaterway

    ''' <summary>
    ''' The base constructor runs first and fills RunID, so the override call after it can use that
    ''' run's ID.
    ''' </summary>
    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As Date, ByVal dateSimEnd As Date, ByRef dtScenarioDetails As DataTable)
        MyBase.New(nRunID, dateSimStart, dateSimEnd, Global.DataMaster.DataMaster.enumPMID.pmidLwdWaterway, dtScenarioDetails)

        'get scenario overrides
        DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, nPMID, DataMaster.enumMetaDataType.mdtDouble, 107, True, False)

    End Sub
    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            Return "Running LWD Model..."
        End Get
    End Property

    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "LWD Model Finished."
        End Get
    End Property
    Public Function Run() As CFSBase.eRUN_OUTCOME Implements IFSModel.Run
        'roll up to cells
        Dim o As Integer = m_DataMaster.LWDRollup(m_nRunID)
        ' Only a zero result from LWDRollup counts as success; any other value, negative or
        ' positive, is reported as FAILURE.
        If o = 0 Then Return CFSBase.eRUN_OUTCOME.SUCCESS
        Return CFSBase.eRUN_OUTCOME.FAILURE
    End Function


End Class
