' Holds the physical-model data objects a run loads for one scenario, and supplies per-kind status
' messages and dataset IDs. Callers pass an enumData value and the Scenario. LoadData builds the
' matching PhysicalModels object from the scenario's ID and the simulation dates, and the
' properties expose what was loaded. The CS flow data is built lazily on first request and reused
' afterwards.
Imports DataMaster
Imports DataMaster.MUtilitiesGeneral
Imports PhysicalModels
Imports FSModels
Imports RunController.RunController

Public Class ScenarioData
    Private m_oFlows As PhysicalModels.Flow
    Private m_oWatTemps As PhysicalModels.WaterTemperature
    Private m_oEC As PhysicalModels.EC
    Private m_oStage As PhysicalModels.Stage
    ''' <summary>
    ''' Stays Nothing until GetCSFlowData first runs; no property exposes it, so that method is the
    ''' only way to reach it.
    ''' </summary>
    Private m_oCSFlowData As FSModels.CCSFlowData
    Public Property WaterTemperature() As PhysicalModels.WaterTemperature
        Get
            Return m_oWatTemps
        End Get
        Set(ByVal value As PhysicalModels.WaterTemperature)
            m_oWatTemps = value
        End Set
    End Property
    Public Property Flows() As PhysicalModels.Flow
        Get
            Return m_oFlows
        End Get
        Set(ByVal value As PhysicalModels.Flow)
            m_oFlows = value
        End Set
    End Property
    Public Property EC() As PhysicalModels.EC
        Get
            Return m_oEC
        End Get
        Set(ByVal value As PhysicalModels.EC)
            m_oEC = value
        End Set
    End Property

    Public Property Stage() As PhysicalModels.Stage
        Get
            Return m_oStage
        End Get
        Set(ByVal value As PhysicalModels.Stage)
            m_oStage = value
        End Set
    End Property
    ''' <summary>
    ''' Each call builds a new model for one kind and replaces any earlier object of that kind;
    ''' enumData values not listed leave every field unchanged. Scenario is only read here, despite
    ''' being passed ByRef.
    ''' </summary>
    Public Sub LoadData(ByVal PhysicalData As enumData, ByRef Scenario As Scenario, ByVal SimStartDate As DateTime, ByVal SimEndDate As DateTime)
        Select Case PhysicalData
            Case enumData.FLOW
                m_oFlows = New PhysicalModels.Flow(Scenario.FlowID, SimStartDate, SimEndDate)
            Case enumData.TEMPERATURE
                m_oWatTemps = New PhysicalModels.WaterTemperature(Scenario.WaterTemperatureID, SimStartDate, SimEndDate)
            Case enumData.EC
                ' EC is loaded through the end of the simulation's last calendar year, not to
                ' SimEndDate: an end date in June of year Y gives a range ending 31 December of Y.
                ' EC is also the only model given the RunID.
                Dim dateToCapture As Date = New DateTime(Year(SimEndDate), 12, 31)
                m_oEC = New PhysicalModels.EC(Scenario.ECID, Scenario.RunID, SimStartDate, dateToCapture) 'Get EC Model for the date range
            Case enumData.STAGE
                m_oStage = New PhysicalModels.Stage(Scenario.StageID, SimStartDate, SimEndDate)
        End Select
    End Sub

    ''' <summary>
    ''' For enumData values other than these four, this and GetEndMessage return Nothing.
    ''' </summary>
    Public Function GetStartMessage(ByVal PhysicalData As enumData) As String
        Select Case PhysicalData
            Case enumData.FLOW
                Return "Retrieving Flow Data..."

            Case enumData.TEMPERATURE
                Return "Retrieving Water Temperature Data..."

            Case enumData.EC
                Return "Retrieving EC Data..."
            Case enumData.STAGE
                Return "Retrieving Stage Data..."
        End Select
    End Function
    Public Function GetEndMessage(ByVal PhysicalData As enumData) As String
        Select Case PhysicalData
            Case enumData.FLOW
                Return "Flow Data Retrieved."
            Case enumData.TEMPERATURE
                Return "Water Temperature Data Retrieved."
            Case enumData.EC
                Return "EC Data Retrieved."
            Case enumData.STAGE
                Return "Stage Data Retrieved."
        End Select
    End Function
    ''' <summary>
    ''' Returns the same ID that LoadData passes to the model for each kind. ECID and StageID are
    ''' nullable and are converted to Integer on return; unlisted kinds return 0.
    ''' </summary>
    Public Function GetDataKindID(ByVal PhysicalData As enumData, ByRef Scenario As Scenario) As Integer
        Select Case PhysicalData
            Case enumData.FLOW
                Return Scenario.FlowID
            Case enumData.TEMPERATURE
                Return Scenario.WaterTemperatureID
            Case enumData.EC
                Return Scenario.ECID
            Case enumData.STAGE
                Return Scenario.StageID
        End Select
    End Function

    ''' <summary>
    ''' The object is built only on the first call; later calls return the cached object and ignore
    ''' their arguments, so a different RunID or date range needs a new ScenarioData.
    ''' </summary>
    Public Function GetCSFlowData(ByVal RunID As Integer, ByVal dateSimStart As Date, ByVal dateSimEnd As Date, ByRef dtScenarioDetails As DataTable) As FSModels.CCSFlowData
        If m_oCSFlowData Is Nothing Then
            m_oCSFlowData = New FSModels.CCSFlowData(RunID, dateSimStart, dateSimEnd, dtScenarioDetails)
        End If
        Return m_oCSFlowData
    End Function
    ''' <summary>
    ''' Starts with no CS flow data, so the first GetCSFlowData call builds it.
    ''' </summary>
    Public Sub New()
        m_oCSFlowData = Nothing
    End Sub
End Class
