' Runs three Delta Smelt suitability calculations, chosen by the performance-measure ID. The first
' scores daily spawning at each location from water temperature and salinity. The second turns the
' average X2 into an annual habitat index by interpolation. The third turns temporally weighted
' flows into annual entrainment through an exponential regression and then a logistic regression.
' The constructor binds the temperature, EC and flow sub-models and copies settings from row 0 of
' three settings tables; Run then sends control to RunDS1, RunDS2 or RunDS4. Each run deletes the
' run's earlier output, loops over years from SimStart.Year + 1 to SimEnd.Year, buffers rows in a
' private output class and reports a Good, OK or Bad color per year to a Threshold_RollupMgr.
' Missing daily inputs travel as NaN and reach the tables as -9999 or DBNull.
Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization
Imports DataMaster.MUtilitiesGeneral
Imports DataMaster.DataMaster.enumPMID

Imports PhysicalModels
Imports FSModels.CFSBase
Imports FSModels.CFSBase.eRUN_OUTCOME

Imports System.Math

''' <summary>
''' One instance serves one PMID. The constructor reads the settings for all three calculations, but
''' only the branch that matches iPMID records scenario details. Run executes only the matching
''' calculation.
''' </summary>
Public Class DeltaSmelt
    Inherits CFSBase
    Implements IFSModel
    Implements IDisposable

    ''' <summary>
    ''' Column name used both to read location IDs from FSLocations and to fill the LocationID
    ''' column of the spawning and entrainment output rows.
    ''' </summary>
    Private Const LOCATIONID As String = "LocationID"
    ''' <summary>
    ''' Missing-data marker. RunDS4 casts it to the color enum and passes it to the annual rollup
    ''' for a year whose flows fail validation. CalculateAnnualSurvival returns it from its Catch.
    ''' </summary>
    Private Const NODATA As Single = -9999

    ''' <summary>
    ''' Set by CleanUp, so a second Dispose call skips the release block.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Cleared in CleanUp. The run methods reach the database through the DataMaster property and
    ''' CFSBase.m_DataMaster.
    ''' </summary>
    Private m_DM As DataMasterFSModels
    ''' <summary>
    ''' The caller passes in these sub-models and keeps using them. RunDS1 reads temperatures and EC
    ''' from them, RunDS2 reads the average X2 from the EC model, and RunDS4 reads the flow table.
    ''' </summary>
    Private o_WaterTemp As WaterTemperature
    Private o_EC As EC
    Private o_Flows As Flow

    ''' <summary>
    ''' Rows of FS_DS4_PTM. Each row gives one location with its two logistic coefficients and a
    ''' spatial weight, and RunDS4 loops over these rows once per year.
    ''' </summary>
    Private m_dtPTM As DataTable
    ''' <summary>
    ''' Rows of FS_DS4_Temporal_Weights. The earliest and latest dates with a positive weight set
    ''' RunDS4's yearly window, and each date's weight scales that day's flow in the weighted mean.
    ''' </summary>
    Private m_dtTemporalWeights As DataTable

    'Low Temp Threshold
    Private m_lowTempThresholdUnsuitable As Single
    ''' <summary>
    ''' The two low temperature thresholds bound the rising ramp. Below the unsuitable value the
    ''' index is 0, and it climbs linearly to 1 at the suitable value.
    ''' </summary>
    Private m_lowTempThresholdSuitable As Single

    'High Temp Threshold
    Private m_highTempThresholdSuitable As Single
    ''' <summary>
    ''' The two high thresholds bound the falling ramp. The index stays 1 up to the suitable value
    ''' and drops linearly to 0 at the unsuitable value, so the four temperature values are expected
    ''' in rising order.
    ''' </summary>
    Private m_highTempThresholdUnsuitable As Single

    'Low Salinity Threshold 
    Private m_lowSalinityThresholdUnsuitable As Single
    Private m_lowSalinityThresholdSuitable As Single

    'High Salinity Threshold
    Private m_highSalinityThresholdSuitable As Single
    ''' <summary>
    ''' The four salinity thresholds form the same trapezoid, applied to the daily salinity in
    ''' CalculateDailySalinitySuitabilityIndex.
    ''' </summary>
    Private m_highSalinityThresholdUnsuitable As Single

    'The first day that Delta Smelt may spawn based on the Public Resources Code
    Private m_spawningStart As Date

    'The last day that Delta Smelt may spawn based on the Public Resources Code
    Private m_spawningEnd As Date

    'Annual End date will be identified when the daily temperature is greater than the value set by this property
    Private m_spawningEndTemperatureThreshold As Single

    'Temperature Weight in DS1 Formula
    Private m_temperatureWeight As Single

    'Salinity in DS1 Formula
    Private m_salinityWeight As Single

    'FKs for DataMartLkups.
    Private m_DS1SpawningThresholdID As Integer
    Private m_DS2HabitatThresholdID As Integer
    ''' <summary>
    ''' Each threshold ID picks the Threshold_RollupMgr that a run reports its yearly colors to. The
    ''' ID for the running calculation is also recorded in the scenario details.
    ''' </summary>
    Private m_DS4HazardThresholdID As Integer

    'Threshold values for DS1 that controls the thresholds for categorising Daily and Annual Spawing Success
    Private m_DS1ARollGoodOkTransValue As Single
    ''' <summary>
    ''' DS1 bands are higher-is-better. A value above GoodOk is Good, a value above OkBad is OK, and
    ''' anything else is Bad, so GoodOk is expected to exceed OkBad.
    ''' </summary>
    Private m_DS1ARollOkBadTransValue As Single

    'Threshold values for DS4 that controls the thresholds for categorising Entrainment values
    Private m_DS4ARollGoodOkTransValue As Single
    ''' <summary>
    ''' DS4 bands run the other way. A value below GoodOk is Good, a value below OkBad is OK, and
    ''' anything else is Bad, so GoodOk is expected to be the smaller value. These bands apply to
    ''' the spatially weighted sum across locations.
    ''' </summary>
    Private m_DS4ARollOkBadTransValue As Single

    'Threshold values for DS4 that controls the thresholds for categorising Spatial Entrainment values
    Private m_DS4ARollGoodOkTransValueSpatial As Single
    ''' <summary>
    ''' The same lower-is-better bands, applied to each location's own entrainment value before it
    ''' is saved as a spatial color.
    ''' </summary>
    Private m_DS4ARollOkBadTransValueSpatial As Single

    'Variables for DS2

    'START and END Dates for Habitat Spawning
    Private m_iHabitatFirstDay As Integer
    Private m_iHabitatFirstMonth As Integer
    Private m_iHabitatLastDay As Integer
    ''' <summary>
    ''' RunDS2 joins these day and month values with each year to form its X2 averaging window. A
    ''' pair that is not a real date in that year, such as day 29 of month 2 in a common year, makes
    ''' New Date throw and ends RunDS2 with FAILURE.
    ''' </summary>
    Private m_iHabitatLastMonth As Integer

    'FK from DataMartLkups for X2/Habitat pairs.
    Private m_iX2HabitatIndexRelationShipDI As Integer

    'Threshold values for DS2 that controls the thresholds for categorising Habitat Index values
    Private m_DS2ARollGoodOkTransValue As Single
    ''' <summary>
    ''' DS2 bands are higher-is-better, like DS1, and are applied to the interpolated annual habitat
    ''' index.
    ''' </summary>
    Private m_DS2ARollOkBadTransValue As Single

    'Ceofficients for the Logistic Regressing for DS4-Entrainment
    Private m_OMRFlowEIRegressionIntercept As Single
    ''' <summary>
    ''' RunDS4 computes EIRatio = intercept * Exp(slope * weighted mean flow) from these two
    ''' coefficients.
    ''' </summary>
    Private m_OMRFlowEIRegressionSlope As Single

    'DataInstanceIDs for Flow Inputs.

    'Flow inputs for DS1.
    Private m_DS1DataInstanceID As Integer

    'Flow Inputs for DS2.
    Private m_DS2DataInstanceID As Integer

    'Flow Inputs DS4.
    Private m_DS4DataInstanceID As Integer

    'Constructor.
    Public Sub New(ByVal nRunID As Integer, _
                   ByVal dateSimStart As DateTime, _
                   ByVal dateSimEnd As DateTime, _
                   ByVal iPMID As DataMaster.DataMaster.enumPMID, _
                   ByVal iDeltaSmeltID As Integer, _
                   ByRef oWaterTempsIn As WaterTemperature, _
                   ByRef oECIn As EC, _
                   ByRef oFlowsIn As Flow, _
                   ByRef dtScenarioDetails As DataTable)

        ' Must stay first. The code below reads RunID and DataMaster through the base class.
        MyBase.New(nRunID, dateSimStart, dateSimEnd, iPMID, dtScenarioDetails)


        ' A failure anywhere in this block goes to ProcessException, and the object keeps whatever
        ' settings were read before it. A settings table with no rows is one such failure, because
        ' Rows(0) throws.
        Try

            '--
            'Bind to the Water Temp SubModel.
            Me.o_WaterTemp = oWaterTempsIn
            'Bind to the EC Submodel.
            Me.o_EC = oECIn
            'Bind to the Flows SubModel.
            Me.o_Flows = oFlowsIn

            '--
            'Retrieve the required metadataand setup the Properties.
            Dim dsDS As DataSet = Me.DataMaster.GetDSSettings(iDeltaSmeltID)

            Dim bCheckValue As Boolean = False
            If dsDS.Tables(0).Rows.Count < 1 Then
                bCheckValue = True
            End If

            ' All spawning settings come from row 0 of FS_DSSpawningSettings, and any further rows
            ' are ignored.
            Me.LowTempThresholdUnsuitable = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("LowTempThresholdUnsuitable"))
            Me.LowTempThresholdSuitable = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("LowTempThresholdSuitable"))
            Me.HighTempThresholdSuitable = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("HighTempThresholdSuitable"))
            Me.HighTempThresholdUnsuitable = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("HighTempThresholdUnsuitable"))
            Me.LowSalinityThresholdUnsuitable = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("LowSalinityThresholdUnsuitable"))
            Me.LowSalinityThresholdSuitable = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("LowSalinityThresholdSuitable"))
            Me.HighSalinityThresholdSuitable = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("HighSalinityThresholdSuitable"))
            Me.HighSalinityThresholdUnsuitable = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("HighSalinityThresholdUnsuitable"))

            Me.SpawningStart = Convert.ToDateTime(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("SpawningStart"))
            Me.SpawningEnd = Convert.ToDateTime(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("SpawningEnd"))
            Me.SpawningEndTemperatureThreshold = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("SpawningEndTemperatureThreshold"))

            Me.TemperatureWeight = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("TemperatureWeight"))
            Me.SalinityWeight = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("SalinityWeight"))


            ' Each of the three settings tables has its own DataInstanceID column, and each value
            ' goes to a separate property.
            Me.DS1DataInstanceID = Convert.ToInt32(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("DataInstanceID"))

            Me.DS1SpawningThresholdID1 = Convert.ToInt32(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("DS1SpawningThresholdID"))


            'Threshold values for DS1 that controls the thresholds for categorising Daily and Annual Spawing Success
            Me.DS1ARollGoodOkTransValue = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("ARollGoodOkTransValue"))
            Me.DS1ARollOkBadTransValue = Convert.ToSingle(dsDS.Tables("FS_DSSpawningSettings").Rows(0)("ARollOkBadTransValue"))

            ' Scenario details are recorded only for the calculation this instance will run. The
            ' trailing flags differ between the data-instance entry and the threshold entry.
            Select Case iPMID
                Case DS1_DeltaSmelt ' 65
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, DS1_DeltaSmelt, Global.DataMaster.DataMaster.enumMetaDataType.DataInstance, DS1DataInstanceID, True, False)
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, DS1_DeltaSmelt, Global.DataMaster.DataMaster.enumMetaDataType.Threshold, DS1SpawningThresholdID1, False, True)
            End Select


            ' Habitat settings come from row 0 of FS_DS2HabitatSettings.
            Me.DS2HabitatThresholdID = Convert.ToInt32(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("DS2HabitatThresholdID"))
            Me.DS2DataInstanceID = Convert.ToInt32(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("DataInstanceID"))

            ' Convert.ToInt16 limits these values to the Int16 range before they widen into the
            ' Integer properties.
            Me.HabitatFirstDay = Convert.ToInt16(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("HabitatFirstDay"))
            Me.HabitatFirstMonth = Convert.ToInt16(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("HabitatFirstMonth"))
            Me.HabitatLastDay = Convert.ToInt16(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("HabitatLastDay"))
            Me.HabitatLastMonth = Convert.ToInt16(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("HabitatLastMonth"))

            ' The data-instance ID used later by GetX2HabitatIndexRelationship to load the X2 and
            ' habitat index pairs.
            Me.X2HabitatIndexRelationshipDI = Convert.ToInt32(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("X2HabitatIndexRelationShipDI"))

            Me.DS2ARollGoodOkTransValue = Convert.ToSingle(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("ARollGoodOkTransValue"))
            Me.DS2ARollOkBadTransValue = Convert.ToSingle(dsDS.Tables("FS_DS2HabitatSettings").Rows(0)("ARollOkBadTransValue"))

            Select Case iPMID
                Case DS2_DeltaSmelt ' 66
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, DS2_DeltaSmelt, Global.DataMaster.DataMaster.enumMetaDataType.DataInstance, DS2DataInstanceID, True, False)
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, DS2_DeltaSmelt, Global.DataMaster.DataMaster.enumMetaDataType.Threshold, DS2HabitatThresholdID, False, True)
            End Select

            ' Entrainment settings come from row 0 of FS_DS4EntrainmentSettings.
            Me.DS4HazardThresholdID = Convert.ToInt32(dsDS.Tables("FS_DS4EntrainmentSettings").Rows(0)("DS4HazardThresholdID"))

            Me.DS4ARollGoodOkTransValue = Convert.ToSingle(dsDS.Tables("FS_DS4EntrainmentSettings").Rows(0)("ARollGoodOkTransValue"))
            Me.DS4ARollOkBadTransValue = Convert.ToSingle(dsDS.Tables("FS_DS4EntrainmentSettings").Rows(0)("ARollOkBadTransValue"))

            Me.DS4ARollGoodOkTransValueSpatial = Convert.ToSingle(dsDS.Tables("FS_DS4EntrainmentSettings").Rows(0)("ARollGoodOkTransValueSpatial"))
            Me.DS4ARollOkBadTransValueSpatial = Convert.ToSingle(dsDS.Tables("FS_DS4EntrainmentSettings").Rows(0)("ARollOkBadTransValueSpatial"))

            Me.OMRFlowEIRegressionIntercept = Convert.ToSingle(dsDS.Tables("FS_DS4EntrainmentSettings").Rows(0)("OMRFlowEIRegressionIntercept"))
            Me.OMRFlowEIRegressionSlope = Convert.ToSingle(dsDS.Tables("FS_DS4EntrainmentSettings").Rows(0)("OMRFlowEIRegressionSlope"))

            Me.DS4DataInstanceID = Convert.ToInt32(dsDS.Tables("FS_DS4EntrainmentSettings").Rows(0)("DataInstanceID"))


            ' Both tables are kept as DataTable references rather than copied into properties.
            ' RunDS4 loops over the PTM rows and runs Compute and date lookups over the weights.
            m_dtPTM = dsDS.Tables("FS_DS4_PTM")
            m_dtTemporalWeights = dsDS.Tables("FS_DS4_Temporal_Weights")

            Select Case iPMID
                Case DS4_DeltaSmelt ' 68
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, DS4_DeltaSmelt, Global.DataMaster.DataMaster.enumMetaDataType.DataInstance, DS4DataInstanceID, True, False)
                    Me.DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, DS4_DeltaSmelt, Global.DataMaster.DataMaster.enumMetaDataType.Threshold, DS4HazardThresholdID, False, True)


            End Select
        Catch ex As Exception
            ' Logs the error with the declaring type and method name.
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try




    End Sub

    'Properties

    '**********Definition of thresholds for assessing LAND suitability based on water temperature.
    Public Property LowTempThresholdUnsuitable() As Single
        Get
            Return m_lowTempThresholdUnsuitable
        End Get
        Set(ByVal Value As Single)
            m_lowTempThresholdUnsuitable = Value
        End Set
    End Property


    Public Property LowTempThresholdSuitable() As Single
        Get
            Return m_lowTempThresholdSuitable
        End Get
        Set(ByVal Value As Single)
            m_lowTempThresholdSuitable = Value
        End Set
    End Property

    '**********High Temp Threshold
    Public Property HighTempThresholdSuitable() As Single
        Get
            Return m_highTempThresholdSuitable
        End Get
        Set(ByVal Value As Single)
            m_highTempThresholdSuitable = Value
        End Set
    End Property

    Public Property HighTempThresholdUnsuitable() As Single
        Get
            Return m_highTempThresholdUnsuitable
        End Get
        Set(ByVal Value As Single)
            m_highTempThresholdUnsuitable = Value
        End Set
    End Property

    '**********Low Salinity Threshold
    Public Property LowSalinityThresholdUnsuitable() As Single
        Get
            Return m_lowSalinityThresholdUnsuitable
        End Get
        Set(ByVal Value As Single)
            m_lowSalinityThresholdUnsuitable = Value
        End Set
    End Property

    Public Property LowSalinityThresholdSuitable() As Single
        Get
            Return m_lowSalinityThresholdSuitable
        End Get
        Set(ByVal Value As Single)
            m_lowSalinityThresholdSuitable = Value
        End Set
    End Property

    '*********High Salinity Threshold
    Public Property HighSalinityThresholdSuitable() As Single
        Get
            Return m_highSalinityThresholdSuitable
        End Get
        Set(ByVal Value As Single)
            m_highSalinityThresholdSuitable = Value
        End Set
    End Property

    Public Property HighSalinityThresholdUnsuitable() As Single
        Get
            Return m_highSalinityThresholdUnsuitable
        End Get
        Set(ByVal Value As Single)
            m_highSalinityThresholdUnsuitable = Value
        End Set
    End Property

    '*********The first day that Delta Smelt may spawn based on the Public Resources Code
    Public Property SpawningStart() As Date
        Get
            Return m_spawningStart
        End Get
        Set(ByVal Value As Date)
            m_spawningStart = Value
        End Set
    End Property

    '*********The last day that Delta Smelt may spawn based on the Public Resources Code
    Public Property SpawningEnd() As Date
        Get
            Return m_spawningEnd
        End Get
        Set(ByVal Value As Date)
            m_spawningEnd = Value
        End Set
    End Property

    '*********Annual End date will be identified when the daily temperature is greater than the value set by this property
    Public Property SpawningEndTemperatureThreshold() As Single
        Get
            Return m_spawningEndTemperatureThreshold
        End Get
        Set(ByVal Value As Single)
            m_spawningEndTemperatureThreshold = Value
        End Set
    End Property

    '*********Temperature Weight in DS1 Formula
    Public Property TemperatureWeight() As Single
        Get
            Return m_temperatureWeight
        End Get
        Set(ByVal Value As Single)
            m_temperatureWeight = Value
        End Set
    End Property

    '*********Salinity in DS1 Formula
    Public Property SalinityWeight() As Single
        Get
            Return m_salinityWeight
        End Get
        Set(ByVal Value As Single)
            m_salinityWeight = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name ends in 1 but backs m_DS1SpawningThresholdID. RunDS1 uses it to build its
    ''' rollup manager.
    ''' </summary>
    Public Property DS1SpawningThresholdID1() As Integer
        Get
            Return m_DS1SpawningThresholdID
        End Get
        Set(ByVal Value As Integer)
            m_DS1SpawningThresholdID = Value
        End Set
    End Property

    Public Property DS2HabitatThresholdID() As Integer
        Get
            Return m_DS2HabitatThresholdID
        End Get
        Set(ByVal Value As Integer)
            m_DS2HabitatThresholdID = Value
        End Set
    End Property

    Public Property DS4HazardThresholdID() As Integer
        Get
            Return m_DS4HazardThresholdID
        End Get
        Set(ByVal Value As Integer)
            m_DS4HazardThresholdID = Value
        End Set
    End Property

    '*********Threshold values for DS1 that controls the thresholds for categorising Daily and Annual Spawing Success
    Public Property DS1ARollGoodOkTransValue() As Single
        Get
            Return m_DS1ARollGoodOkTransValue
        End Get
        Set(ByVal Value As Single)
            m_DS1ARollGoodOkTransValue = Value
        End Set
    End Property

    Public Property DS1ARollOkBadTransValue() As Single
        Get
            Return m_DS1ARollOkBadTransValue
        End Get
        Set(ByVal Value As Single)
            m_DS1ARollOkBadTransValue = Value
        End Set
    End Property

    '*********Start Message
    Public ReadOnly Property StartMessage() As String Implements IFSModel.StartMessage
        Get
            ' Fixed status text returned through IFSModel; EndMessage below supplies the closing
            ' text.
            Return "Running Delta Smelt Model..."
        End Get
    End Property

    '*********End Message
    Public ReadOnly Property EndMessage() As String Implements IFSModel.EndMessage
        Get
            Return "Delta Smelt Model finished"
        End Get
    End Property

    '*********END and START dates for Habitat Spawning
    Public Property HabitatFirstDay() As Integer
        Get
            ' HabitatFirstDay and HabitatFirstMonth give the start of RunDS2's window;
            ' HabitatLastDay and HabitatLastMonth give its end.
            Return m_iHabitatFirstDay
        End Get
        Set(ByVal Value As Integer)
            m_iHabitatFirstDay = Value
        End Set
    End Property

    Public Property HabitatFirstMonth() As Integer
        Get
            Return m_iHabitatFirstMonth
        End Get
        Set(ByVal Value As Integer)
            m_iHabitatFirstMonth = Value
        End Set
    End Property

    Public Property HabitatLastDay() As Integer
        Get
            Return m_iHabitatLastDay
        End Get
        Set(ByVal Value As Integer)
            m_iHabitatLastDay = Value
        End Set
    End Property

    Public Property HabitatLastMonth() As Integer
        Get
            Return m_iHabitatLastMonth
        End Get
        Set(ByVal Value As Integer)
            m_iHabitatLastMonth = Value
        End Set
    End Property


    '*********FK from DataMartLkups for X2/Habitat pairs.
    Public Property X2HabitatIndexRelationshipDI() As Integer
        Get
            Return m_iX2HabitatIndexRelationShipDI
        End Get
        Set(ByVal Value As Integer)
            m_iX2HabitatIndexRelationShipDI = Value
        End Set
    End Property

    Public Property DS2ARollGoodOkTransValue() As Single
        Get
            Return m_DS2ARollGoodOkTransValue
        End Get
        Set(ByVal Value As Single)
            m_DS2ARollGoodOkTransValue = Value
        End Set
    End Property

    Public Property DS2ARollOkBadTransValue() As Single
        Get
            Return m_DS2ARollOkBadTransValue
        End Get
        Set(ByVal Value As Single)
            m_DS2ARollOkBadTransValue = Value
        End Set
    End Property

    Public Property DS4ARollGoodOkTransValue() As Single
        Get
            Return m_DS4ARollGoodOkTransValue
        End Get
        Set(ByVal Value As Single)
            m_DS4ARollGoodOkTransValue = Value
        End Set
    End Property


    Public Property DS4ARollOkBadTransValue() As Single
        Get
            Return m_DS4ARollOkBadTransValue
        End Get
        Set(ByVal Value As Single)
            m_DS4ARollOkBadTransValue = Value
        End Set
    End Property

    Public Property DS4ARollGoodOkTransValueSpatial() As Single
        Get
            Return m_DS4ARollGoodOkTransValueSpatial
        End Get
        Set(ByVal Value As Single)
            m_DS4ARollGoodOkTransValueSpatial = Value
        End Set
    End Property


    Public Property DS4ARollOkBadTransValueSpatial() As Single
        Get
            Return m_DS4ARollOkBadTransValueSpatial
        End Get
        Set(ByVal Value As Single)
            m_DS4ARollOkBadTransValueSpatial = Value
        End Set
    End Property

    '*********Ceofficients for the Logistic Regressing for DS4-Entrainment
    Public Property OMRFlowEIRegressionIntercept() As Single
        Get
            Return m_OMRFlowEIRegressionIntercept
        End Get
        Set(ByVal Value As Single)
            m_OMRFlowEIRegressionIntercept = Value
        End Set
    End Property

    Public Property OMRFlowEIRegressionSlope() As Single
        Get
            Return m_OMRFlowEIRegressionSlope
        End Get
        Set(ByVal Value As Single)
            m_OMRFlowEIRegressionSlope = Value
        End Set
    End Property

    '*********DataInstanceIDs for Flow Inputs: Flow inputs for DS1
    Public Property DS1DataInstanceID() As Integer
        Get
            Return m_DS1DataInstanceID
        End Get
        Set(ByVal Value As Integer)
            m_DS1DataInstanceID = Value
        End Set
    End Property

    Public Property DS2DataInstanceID() As Integer
        Get
            Return m_DS2DataInstanceID
        End Get
        Set(ByVal Value As Integer)
            m_DS2DataInstanceID = Value
        End Set
    End Property

    Public Property DS4DataInstanceID() As Integer
        Get
            Return m_DS4DataInstanceID
        End Get
        Set(ByVal Value As Integer)
            m_DS4DataInstanceID = Value
        End Set
    End Property

    ''' <summary>
    ''' Dispatches on the PMID passed to the constructor. Any other PMID reaches End Function
    ''' without a Return and yields eRUN_OUTCOME's default value.
    ''' </summary>
    Public Function Run() As CFSBase.eRUN_OUTCOME Implements IFSModel.Run


        Select Case PMID
            Case DS1_DeltaSmelt  ' 65
                ' Each branch returns that calculation's own outcome, and only one of the three
                ' runs per call.
                Return RunDS1()
            Case DS2_DeltaSmelt  ' 66
                Return RunDS2()
            Case DS4_DeltaSmelt  ' 68
                Return RunDS4()
        End Select

    End Function

    'Invoke yearly sub-functions for running the Delta Smelt Simulations.
    Public Function RunDS1() As eRUN_OUTCOME

        ' Result_OUT holds the day's temperature index and myDS1 the day's salinity index. Either
        ' can keep the previous day's value when today's input is NaN, but the two are combined
        ' only on days where both inputs are present.
        Dim currentFrequency As Single
        Dim currentHasFrequency As Boolean = False
        Dim currentFlows() As Single = Nothing
        Dim lastFlows() As Single = Nothing
        Dim Result_OUT As Single

        Dim StartSpawning As Date
        Dim EndSpawning As Date
        Dim iYear As Integer

        Dim SpawningDateStart As Date
        Dim SpawningDateEnd As Date
        Dim tempDocumentDates() As Date = Nothing
        Dim SalinityDocumentDates() As Date = Nothing


        Dim outDS1SpawningRecord As FSOut_DS1Spawning

        Dim currentTemperature() As Single = Nothing
        Dim currentSalinity() As Single = Nothing
        Dim End_Year As Integer
        Dim Start_Year As Integer

        Dim EndActivity2 As Date

        ' Number of days in the 1 Feb to 1 Jun window, counting both ends; it sizes the daily
        ' arrays and bounds the daily loop.
        Dim Num_Annual_SpawningDateEndActivity2 As Integer
        Dim Start_SpawningDate As Integer


        Dim i, j, k As Integer
        Dim iLOCATION As Integer
        Dim DailySpawningSuccess As Single
        Dim myDS1 As Single
        Dim cumDS1Spawning(,) As Single = Nothing
        Dim dailyDS1Spawning(,) As Single = Nothing

        Dim Summarized_ARollDS1 As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors = enumSummaryOut_ThresholdColors.Undefined

        Dim arRollupManager As Threshold_RollupMgr

        '______________
        'Initialize variables
        Dim consecOKDays As Integer = 0
        ' maxOKDays is the longest run so far of fully suitable days, and consecOKDays is the
        ' current run. Both restart for each location.
        Dim maxOKDays As Integer = 0
        Dim oOutput As DeltaSmeltSpawningOutput
        Dim fLocationSA As Single = 0
        Dim totalSA As Single = 0

        ' Starts as FAILURE, so the early exit and any caught exception both report failure.
        Dim bSuccess As eRUN_OUTCOME = FAILURE

        'These years are with respect to the water year.
        Start_Year = SimStart.Year + 1
        ' Years run from SimStart.Year + 1 to SimEnd.Year. For a simulation from 1 Oct 2000 to 30
        ' Sep 2005 that is 2001 through 2005, and each year then sets a calendar window.
        End_Year = SimEnd.Year

        ' One output buffer serves every year. Its table is cleared at the start of each year and
        ' written once after all locations.
        oOutput = New DeltaSmeltSpawningOutput(Me.DataMaster)

        ' Each year's overall color goes to the threshold set named by DS1SpawningThresholdID1.
        arRollupManager = New Threshold_RollupMgr(Me.DS1SpawningThresholdID1, DataMaster)

        Try

            'clear out all days in these months for all years for all locations.
            CFSBase.m_DataMaster.DS1SpawningDelete(RunID, PMID)

            ' The run ends with FAILURE if there are no locations or the end year comes before the
            ' start year. The delete above has already removed this run's earlier rows by then.
            If FSLocations.Rows.Count < 1 Or (End_Year - Start_Year) < 0 Then
                bSuccess = FAILURE
                Return bSuccess
            End If


            For iYear = Start_Year To End_Year

                'clear the datatable
                oOutput.OutputData.Tables(0).Clear()

                'These values are with respect to the calendar year
                StartSpawning = New Date(iYear, 2, 1)
                ' MakeThermograph and MakeSalinitygraph both receive these two dates, so their
                ' arrays line up day by day with the loops below.
                EndSpawning = New Date(iYear, 6, 1)


                ' DateDiff counts the days between the two dates, and + 1 includes 1 Jun. That
                ' gives 28 + 31 + 30 + 31 + 1 = 121 days in a common year and 122 in a leap year.
                Num_Annual_SpawningDateEndActivity2 = System.Convert.ToInt16(DateAndTime.DateDiff(DateInterval.Day, StartSpawning, EndSpawning)) + 1

                ' Rows are days and columns are positions in FSLocations, so column k matches
                ' location row k in every later loop.
                ReDim cumDS1Spawning(Num_Annual_SpawningDateEndActivity2 - 1, FSLocations.Rows.Count - 1)
                ReDim dailyDS1Spawning(Num_Annual_SpawningDateEndActivity2 - 1, FSLocations.Rows.Count - 1)

                ' Every cell starts as NaN, so a day without both inputs stays marked as missing
                ' and later becomes DBNull.
                For i = 0 To Num_Annual_SpawningDateEndActivity2 - 1
                    For j = 0 To FSLocations.Rows.Count - 1
                        dailyDS1Spawning(i, j) = System.Single.NaN
                        cumDS1Spawning(i, j) = System.Single.NaN
                    Next j
                Next i

                For k = 0 To FSLocations.Rows.Count - 1
                    iLOCATION = System.Convert.ToInt32(FSLocations.Rows(k)(LOCATIONID))

                    ' Returns one value per day of the window, with NaN where no temperature row
                    ' matched. It also fills tempDocumentDates with the window's dates, which
                    ' become the output rows' dates.
                    currentTemperature = MakeThermograph(iLOCATION, iYear, StartSpawning, EndSpawning, o_WaterTemp.WaterTemperatures, tempDocumentDates)

                    ' Salinity graph from the EC sub-model for the same location and window.
                    ' SalinityDocumentDates is filled too, but the output rows take their dates
                    ' from the temperature call.
                    currentSalinity = o_EC.MakeSalinitygraph(iLOCATION, StartSpawning, EndSpawning, o_EC.ECDataSet, SalinityDocumentDates)


                    ' When the EC sub-model holds conductance in umhos/cm, each value that is not
                    ' NaN is converted to salinity before the thresholds apply. The conversion
                    ' uses the location and the water-year type of iYear; NaN entries stay NaN.
                    If o_EC.MyUnitsAre = EC.enumEC_UNITS.EC_UMHOS_CM Then

                        For i = 0 To currentSalinity.Length - 1
                            'find the wateryear type.

                            If Not Single.IsNaN(currentSalinity(i)) Then
                                Dim currentYearT As Integer = o_EC.GetWaterYearType(iYear)
                                currentSalinity(i) = o_EC.ECToSalinity(currentSalinity(i), iLOCATION, currentYearT)
                            End If

                        Next
                    End If


                    ' The streak counters restart here, so one location's run of suitable days
                    ' never carries into the next location.
                    maxOKDays = 0
                    consecOKDays = 0

                    ' Indexes both graphs up to Num_Annual_SpawningDateEndActivity2 - 1, so each
                    ' graph must have that many entries.
                    For i = 0 To Num_Annual_SpawningDateEndActivity2 - 1

                        'Calculate individual daily Indexes.
                        If Not Single.IsNaN(currentTemperature(i)) Then
                            Result_OUT = CalculateDailyTemperatureSuitabilityIndex(currentTemperature(i))

                        End If

                        If Not Single.IsNaN(currentSalinity(i)) Then
                            myDS1 = CalculateDailySalinitySuitabilityIndex(currentSalinity(i))

                        End If

                        'Calculate the Daily OKR for DS1.
                        If Not Single.IsNaN(currentTemperature(i)) And Not Single.IsNaN(currentSalinity(i)) Then
                            ' Weighted sum of the two indices. With both weights at 0.5, a
                            ' temperature index of 1 and a salinity index of 0.6 give 0.8.
                            DailySpawningSuccess = TemperatureWeight * Result_OUT + SalinityWeight * myDS1
                            dailyDS1Spawning(i, k) = DailySpawningSuccess


                            'Count the consecutive OKs of DSS = 1.
                            If (DailySpawningSuccess = 1) Then
                                consecOKDays += 1
                                If (consecOKDays > maxOKDays) Then
                                    maxOKDays = consecOKDays
                                End If
                            Else
                                consecOKDays = 0
                            End If

                            dailyDS1Spawning(i, k) = DailySpawningSuccess
                            ' The cumulative value is the longest streak so far, not the current
                            ' streak. Days scoring 1, 1, 0.8, 1 give cumulative values 1, 2, 2, 2.
                            cumDS1Spawning(i, k) = maxOKDays

                        Else
                            ' A day missing either input breaks the streak and leaves both cells
                            ' for that day as NaN.
                            consecOKDays = 0
                        End If

                    Next i


                    'If there is no valid data for this year, skip this station.
                    If Not Single.IsNaN(cumDS1Spawning(Num_Annual_SpawningDateEndActivity2 - 1, k)) Then

                        'Save the daily values for this location.

                        Dim outRecord As FSOut_DS1Spawning

                        ' The same structure value is reused for every day. Add receives a copy
                        ' and builds a new DataRow from it, so later changes here do not touch
                        ' rows already added.
                        With outRecord
                            .RunID = RunID
                            .LocationID = iLOCATION

                            For i = 0 To (Num_Annual_SpawningDateEndActivity2 - 1)

                                ' Dates come from the temperature graph, which covers every day of
                                ' the window whether or not data was found.
                                .Date = tempDocumentDates(i)
                                .Temperature = currentTemperature(i)
                                .Salinity = currentSalinity(i)

                                If System.Single.IsNaN(dailyDS1Spawning(i, k)) Then
                                    ' Assigning Nothing leaves the Nullable without a value, and
                                    ' Add then stores DBNull.
                                    .DailyDS1 = Nothing
                                Else
                                    .DailyDS1 = dailyDS1Spawning(i, k)
                                End If

                                If System.Single.IsNaN(cumDS1Spawning(i, k)) Then
                                    .CumulativeDS1 = Nothing
                                Else
                                    .CumulativeDS1 = cumDS1Spawning(i, k)
                                End If

                                ' Adds one row per day of the window for this location, including
                                ' days whose indices are missing.
                                oOutput.Add(outRecord)

                            Next
                        End With

                    End If

                Next k

                'Commit this years work to the database.
                oOutput.WriteToDB()


                ' Reset each year before averaging the final-day streak lengths across locations.
                totalSA = 0
                Dim tempTotal As Integer = FSLocations.Rows.Count

                'Find the number of DS1s 
                Dim iCountValid As Integer = 0

                For k = 0 To FSLocations.Rows.Count - 1

                    'Print colours to FSOut_ARollColor table.

                    'We had to perform with a for loop, because even though the System.Single.NaN values are copied into the array.
                    'A Sum function will addthem up.  After adding all values then, we get a System.Single.NaN result instead of an Average.
                    'We shoulod create a total SA value using all elements of the array where elements SA is valid. 

                    'We need to count the number of valid Spawning Activity 2 Cummulative Cells.
                    'Find the value for the last day of the spawning period on each year.
                    If Not Single.IsNaN(cumDS1Spawning(Num_Annual_SpawningDateEndActivity2 - 1, k)) Then
                        ' A location's annual value is its longest streak of fully suitable days
                        ' in the window, for example 14. It is colored with the DS1 bands and
                        ' saved per location with a spatial weight of -1.
                        fLocationSA = cumDS1Spawning(Num_Annual_SpawningDateEndActivity2 - 1, k)
                        totalSA = totalSA + fLocationSA
                        iCountValid = iCountValid + 1
                        Summarized_ARollDS1 = AssignAnnualDS1SpawningCategory(fLocationSA)

                        iLOCATION = System.Convert.ToInt32(FSLocations.Rows(k)(LOCATIONID))
                        m_DataMaster.SaveFSOut_ARollColorSpatial(RunID, iYear, PMID, iLOCATION, Summarized_ARollDS1, -1)
                    End If
                Next

                ' The Integer count is promoted, so this is Single division. Streaks of 10 and 20
                ' average to 15. If no location had a valid final day, 0 / 0 gives NaN and the
                ' category below becomes Undefined.
                totalSA = totalSA / iCountValid

                Summarized_ARollDS1 = AssignAnnualDS1SpawningCategory(totalSA)


                ' One overall color per year goes to the rollup manager, after that year's
                ' per-location colors.
                arRollupManager.AnnualRollup(RunID, Threshold_RollupMgr.enumFSModelIs.DeltaSmelt, Summarized_ARollDS1, iYear, Nothing)

            Next iYear

            ' Reached only after every year has been written and rolled up.
            bSuccess = SUCCESS

        Catch ex As Exception
            ' Any exception in any year ends the whole run with FAILURE. Rows and colors already
            ' saved for earlier years stay in place.
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            bSuccess = FAILURE
        End Try

        Return bSuccess

    End Function

    ''' <summary>
    ''' Buffers daily spawning rows in a DataSet whose structure DataMasterFSModels supplies for
    ''' FSOut_DS1Spawning, then passes the whole DataSet to the save call. RunDS1 clears Tables(0)
    ''' between yearly writes.
    ''' </summary>
    Private Class DeltaSmeltSpawningOutput

        Private m_DM As DataMasterFSModels
        Private m_dsDeltaSmeltSpawning As DataSet
        Public ReadOnly Property OutputData() As DataSet
            Get
                Return m_dsDeltaSmeltSpawning
            End Get
        End Property

        Public Sub New(ByRef myDM As DataMasterFSModels)

            Try
                Me.m_DM = myDM
                ' Fetches the table structure by name. Add expects the columns RunID, LocationID,
                ' Date, Temperature, Salinity, DailyDS1 and CumulativeDS1.
                m_dsDeltaSmeltSpawning = Me.DataMaster.GetDeltaSmeltSpawningOutputDSstructure("FSOut_DS1Spawning")

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return Me.m_DM
            End Get
        End Property

        ''' <summary>
        ''' outItem is passed ByVal, so it is a copy. Replacing its NaN fields with -9999 here does
        ''' not change the caller's structure.
        ''' </summary>
        Public Sub Add(ByVal outItem As FSOut_DS1Spawning)

            Dim outRecord As DataRow
            Try
                outRecord = m_dsDeltaSmeltSpawning.Tables(0).NewRow()
                outRecord("RunID") = outItem.RunID
                outRecord(LOCATIONID) = outItem.LocationID
                outRecord("Date") = outItem.Date
                ' NaN temperature or salinity is stored as -9999, the same value as NODATA, rather
                ' than as DBNull.
                If System.Single.IsNaN(outItem.Temperature) Then
                    outItem.Temperature = -9999
                End If
                outRecord("Temperature") = outItem.Temperature
                If System.Single.IsNaN(outItem.Salinity) Then
                    outItem.Salinity = -9999
                End If
                outRecord("Salinity") = outItem.Salinity

                ' A Nullable without a value becomes DBNull, so the daily and cumulative scores
                ' are stored as missing rather than as a number.
                If outItem.DailyDS1.HasValue Then
                    outRecord("DailyDS1") = outItem.DailyDS1
                Else
                    outRecord("DailyDS1") = System.DBNull.Value ' DailySpawning activity
                End If

                If outItem.CumulativeDS1.HasValue Then
                    outRecord("CumulativeDS1") = outItem.CumulativeDS1
                Else
                    outRecord("CumulativeDS1") = System.DBNull.Value ' DailySpawning activity
                End If
                m_dsDeltaSmeltSpawning.Tables(0).Rows.Add(outRecord)

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        ''' <summary>
        ''' Status starts as ERR_UPDATING_DB, so an exception thrown by the save call still returns
        ''' that error status.
        ''' </summary>
        Public Function WriteToDB() As DataMaster.DataMaster.enumOutputWriteStatus
            Dim iStatus As DataMaster.DataMaster.enumOutputWriteStatus
            Try
                iStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.ERR_UPDATING_DB

                iStatus = DataMaster.SaveDeltaSmeltSpawningModelOutput(m_dsDeltaSmeltSpawning)

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
                iStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.ERR_UPDATING_DB
            End Try
            Return iStatus
        End Function
    End Class

    ''' <summary>
    ''' Buffers RunDS4's combined daily flow, one row per date in each year's weighted window, for
    ''' FSOut_OMRFlow.
    ''' </summary>
    Private Class OMRFlowOutput
        Private m_DM As DataMasterFSModels

        Public ReadOnly Property OutputData() As DataSet
            Get
                Return m_dsOMRFlow
            End Get
        End Property

        Private m_dsOMRFlow As DataSet

        Public Sub New(ByRef myDM As DataMasterFSModels)

            Try
                Me.m_DM = myDM
                ' The table structure is fetched by name, and Add fills only its RunID, Date and
                ' OMRFlow columns.
                m_dsOMRFlow = Me.DataMaster.GetOMRFlowOutputDSstructure("FSOut_OMRFlow")

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return Me.m_DM
            End Get
        End Property

        Public Sub Add(ByVal outItem As FSOut_OMRFlow)

            Dim outRecord As DataRow
            Try
                outRecord = m_dsOMRFlow.Tables(0).NewRow()
                outRecord("RunID") = outItem.RunID
                outRecord("Date") = outItem.Date
                outRecord("OMRFlow") = outItem.OMRFlow
                m_dsOMRFlow.Tables(0).Rows.Add(outRecord)

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try

        End Sub

        ''' <summary>
        ''' Same status rule as the other writers: the error status stands unless the save call
        ''' returns normally.
        ''' </summary>
        Public Function WriteToDB() As DataMaster.DataMaster.enumOutputWriteStatus
            Dim iStatus As DataMaster.DataMaster.enumOutputWriteStatus
            Try
                iStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.ERR_UPDATING_DB

                iStatus = DataMaster.SaveOMRFlowOutput(m_dsOMRFlow)

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
                iStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.ERR_UPDATING_DB
            End Try
            Return iStatus
        End Function
    End Class


    ''' <summary>
    ''' Buffers one row per year for DS2 with the average X2 and the interpolated habitat index.
    ''' Either value is stored as DBNull when it is missing.
    ''' </summary>
    Private Class DeltaSmeltHabitatOutput
        Private m_DM As DataMasterFSModels

        Public ReadOnly Property OutputData() As DataSet
            Get
                Return m_dsDeltaSmeltHabitat
            End Get
        End Property

        Private m_dsDeltaSmeltHabitat As DataSet

        Public Sub New(ByRef myDM As DataMasterFSModels)

            Try
                Me.m_DM = myDM
                m_dsDeltaSmeltHabitat = Me.DataMaster.GetDS2HabitatOutputDSstructure("FSOut_DS2Habitat")

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return Me.m_DM
            End Get
        End Property

        ''' <summary>
        ''' Unlike the spawning writer, this one stores missing values as DBNull through the
        ''' Nullable fields and never as -9999.
        ''' </summary>
        Public Sub Add(ByVal outItem As FSOut_DeltaSmeltHabitat)

            Dim outRecord As DataRow
            Try
                outRecord = m_dsDeltaSmeltHabitat.Tables(0).NewRow()
                outRecord("RunID") = outItem.RunID
                outRecord("WaterYear") = outItem.WaterYear
                If outItem.AverageX2.HasValue Then
                    outRecord("AverageX2") = outItem.AverageX2
                Else
                    outRecord("AverageX2") = System.DBNull.Value
                End If

                If outItem.HabitatIndex.HasValue Then
                    outRecord("HabitatIndex") = outItem.HabitatIndex
                Else
                    outRecord("HabitatIndex") = System.DBNull.Value
                End If

                m_dsDeltaSmeltHabitat.Tables(0).Rows.Add(outRecord)

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        Public Function WriteToDB() As DataMaster.DataMaster.enumOutputWriteStatus
            Dim iStatus As DataMaster.DataMaster.enumOutputWriteStatus
            Try
                iStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.ERR_UPDATING_DB

                iStatus = DataMaster.SaveDS2HabitatOutput(m_dsDeltaSmeltHabitat)

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
                iStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.ERR_UPDATING_DB
            End Try
            Return iStatus
        End Function
    End Class

    ''' <summary>
    ''' Buffers per-location entrainment rows for DS4. Within a year, WeightedOMRFlow and EIRatio
    ''' are the same on every row; only LocationID, Entrainment and SpatialWeight change.
    ''' </summary>
    Private Class DeltaSmeltEntrainmentOutput


        Private m_DM As DataMasterFSModels

        Public ReadOnly Property OutputData() As DataSet
            Get
                Return m_dsDeltaSmeltEntrainment
            End Get
        End Property
        Private m_dsDeltaSmeltEntrainment As DataSet

        Public Sub New(ByRef myDM As DataMasterFSModels)

            Try
                Me.m_DM = myDM
                m_dsDeltaSmeltEntrainment = Me.DataMaster.GetDeltaSmeltEntrainmentOutputDSstructure("FSOut_DS4Entrainment")

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub

        Public ReadOnly Property DataMaster() As DataMasterFSModels
            Get
                Return Me.m_DM
            End Get
        End Property

        Public Sub Add(ByVal outItem As FSOut_DS4Entrainment)

            Dim outRecord As DataRow
            Try
                outRecord = m_dsDeltaSmeltEntrainment.Tables(0).NewRow()
                outRecord("RunID") = outItem.RunID
                outRecord(LOCATIONID) = outItem.LocationID

                outRecord("Date") = outItem.Date

                ' NaN numeric fields are stored as -9999. Only SpatialWeight uses DBNull when it
                ' has no value.
                If System.Single.IsNaN(outItem.WeightedOMRFlow) Then
                    outItem.WeightedOMRFlow = -9999
                End If

                outRecord("WeightedOMRFlow") = outItem.WeightedOMRFlow

                If System.Single.IsNaN(outItem.EIRatio) Then
                    outItem.EIRatio = -9999
                End If
                outRecord("EIRatio") = outItem.EIRatio

                If System.Single.IsNaN(outItem.Entrainment) Then
                    outItem.Entrainment = -9999
                End If

                outRecord("Entrainment") = outItem.Entrainment


                If outItem.SpatialWeight.HasValue Then
                    outRecord("SpatialWeight") = outItem.SpatialWeight
                Else
                    outRecord("SpatialWeight") = System.DBNull.Value
                End If


                m_dsDeltaSmeltEntrainment.Tables(0).Rows.Add(outRecord)

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try

        End Sub

        ''' <summary>
        ''' The error status stands unless SaveDeltaSmeltEntrainmentModelOutput returns normally.
        ''' </summary>
        Public Function WriteToDB() As DataMaster.DataMaster.enumOutputWriteStatus
            Dim iStatus As DataMaster.DataMaster.enumOutputWriteStatus
            Try
                iStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.ERR_UPDATING_DB

                iStatus = DataMaster.SaveDeltaSmeltEntrainmentModelOutput(m_dsDeltaSmeltEntrainment)

            Catch ex As Exception
                ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
                iStatus = Global.DataMaster.DataMaster.enumOutputWriteStatus.ERR_UPDATING_DB
            End Try
            Return iStatus
        End Function
    End Class

    ''' <summary>
    ''' Carries one daily spawning row. DailyDS1 and CumulativeDS1 are Nullable so missing days can
    ''' become DBNull, while Temperature and Salinity carry NaN, which Add turns into -9999.
    ''' </summary>
    Public Structure FSOut_DS1Spawning
        Public RunID As Integer
        Public LocationID As Integer
        Public [Date] As Date
        Public Temperature As Single
        Public Salinity As Single
        Public DailyDS1 As Nullable(Of Single)
        Public CumulativeDS1 As Nullable(Of Single)
    End Structure

    ''' <summary>
    ''' One entrainment row per location and year, dated 1 Oct of the year before the loop year.
    ''' </summary>
    Public Structure FSOut_DS4Entrainment
        Public RunID As Integer
        Public LocationID As Integer
        Public [Date] As Date
        Public WeightedOMRFlow As Single
        Public EIRatio As Single
        Public Entrainment As Single
        Public SpatialWeight As Nullable(Of Single)
    End Structure

    ''' <summary>
    ''' One habitat row per year. Both values are Nullable because a year without X2 data has
    ''' neither.
    ''' </summary>
    Public Structure FSOut_DeltaSmeltHabitat
        Public RunID As Integer
        Public WaterYear As Integer
        Public AverageX2 As Nullable(Of Single)
        Public HabitatIndex As Nullable(Of Single)
    End Structure

    ''' <summary>
    ''' One combined flow value per date. RunID is set once and Date and OMRFlow change for each
    ''' day.
    ''' </summary>
    Public Structure FSOut_OMRFlow
        Public RunID As Integer
        Public [Date] As Date
        Public OMRFlow As Single
    End Structure


    Public Enum enumNeedsInterpolation
        NO = 1
        YES = 2
    End Enum


    ''' <summary>
    ''' For each year, averages X2 over the habitat window, maps the average to a habitat index
    ''' through the X2/habitat table, buffers one row and reports one color. All rows are written
    ''' once after the loop.
    ''' </summary>
    Public Function RunDS2() As CFSBase.eRUN_OUTCOME

        '   RunDS2using yearly loop
        Dim dataDates() As Date = Nothing
        Dim dailyFlows() As Single = Nothing
        Dim temporalWeights() As Single

        Dim AnnualEntrainmentIndex() As Single
        Dim Annual_OMRFlow_DS4() As Single
        Dim outDS2HabitatRecord As FSOut_DeltaSmeltHabitat

        Dim StartSpawning As Date
        Dim EndSpawning As Date
        Dim iYear As Integer
        Dim End_Year As Integer
        Dim Start_Year As Integer

        Dim HabitatDateStart As Date
        Dim HabitatDateEnd As Date

        Dim iARecordCounter As Integer


        Dim Summarized_ARollDS2 As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors

        Dim TotalAnnual_OMRFlow_DS4 As Single
        Dim counter As Integer

        Dim AnnualX2Average As Single
        Dim AnnualHabitatIndex As Single

        Dim oOutput As DeltaSmeltHabitatOutput
        Dim iCount As Integer = 0

        'Number of time blocks
        Dim numTimeBlocks As Integer
        Dim iCumulativeSpawningCheck As Integer

        Dim arRollupManager As Threshold_RollupMgr

        Dim bSuccess As eRUN_OUTCOME


        Start_Year = SimStart.Year + 1
        ' Same year range as RunDS1: SimStart.Year + 1 through SimEnd.Year.
        End_Year = SimEnd.Year

        iARecordCounter = 0
        oOutput = New DeltaSmeltHabitatOutput(Me.DataMaster)

        'define array size for the number of annual average X2 value.
        ReDim Annual_OMRFlow_DS4(End_Year - Start_Year)
        ' Both arrays have one slot per year. counter starts at -1 and is incremented before use,
        ' so the first year lands in slot 0. Despite their names, they store the annual X2 average
        ' and the habitat index.
        ReDim AnnualEntrainmentIndex(End_Year - Start_Year)

        counter = -1 'When dealing with arrays.

        temporalWeights = Nothing
        dailyFlows = Nothing

        Summarized_ARollDS2 = enumSummaryOut_ThresholdColors.Undefined

        ' Each year's color goes to the threshold set named by DS2HabitatThresholdID.
        arRollupManager = New Threshold_RollupMgr(Me.DS2HabitatThresholdID, DataMaster)

        HabitatDateStart = Nothing
        HabitatDateEnd = Nothing

        ' The delete and the relationship load run once before the loop. The relationship arrays
        ' are passed ByRef and filled in place: temporalWeights receives the X2 column and
        ' dailyFlows the habitat index column.
        Try
            'Clean out target table.
            CFSBase.m_DataMaster.DS2HabitatDelete(RunID, PMID)
            'Get X2 and Habitat Index relationships to be used for the entire run.
            GetX2HabitatIndexRelationship(temporalWeights, dailyFlows)

            For iYear = Start_Year To End_Year
                'DS2 Habitat only consid.calendar Year here.
                HabitatDateStart = New Date(iYear, HabitatFirstMonth, HabitatFirstDay)
                ' Both ends use iYear, so the settings must place the first day before the last
                ' day within one calendar year.
                HabitatDateEnd = New Date(iYear, HabitatLastMonth, HabitatLastDay)

                counter = counter + 1
                AnnualX2Average = 0
                AnnualHabitatIndex = 0

                'Find Average X2 for each water year.
                AnnualX2Average = o_EC.GetAverageX2(HabitatDateStart, HabitatDateEnd)

                ' A NaN average skips interpolation. The NaN then becomes DBNull in the output row
                ' and Undefined in the color.
                If Single.IsNaN(AnnualX2Average) Then
                    AnnualHabitatIndex = Single.NaN
                Else
                    'Find Annual HSI from X2 for given year.
                    AnnualHabitatIndex = CalculateHabitatIndex(AnnualX2Average, temporalWeights, dailyFlows)
                End If

                ' Filled by counter for each year.
                Annual_OMRFlow_DS4(counter) = AnnualX2Average
                AnnualEntrainmentIndex(counter) = AnnualHabitatIndex


                'Print to FSOut_DS2Habitat table.

                outDS2HabitatRecord.RunID = RunID
                ' The same structure is reused across years, and every field is reassigned before
                ' each Add.
                outDS2HabitatRecord.WaterYear = iYear
                If Single.IsNaN(AnnualX2Average) Then
                    outDS2HabitatRecord.AverageX2 = Nothing
                Else
                    outDS2HabitatRecord.AverageX2 = AnnualX2Average
                End If

                If Single.IsNaN(AnnualHabitatIndex) Then
                    outDS2HabitatRecord.HabitatIndex = Nothing
                Else
                    outDS2HabitatRecord.HabitatIndex = AnnualHabitatIndex
                End If

                oOutput.Add(outDS2HabitatRecord)


                'Perform AnnualRollup for each each water year
                Summarized_ARollDS2 = AssignAnnualDS2HabitatCategory(AnnualHabitatIndex)

                ' One color per year, taken from the habitat index with the DS2 bands.
                arRollupManager.AnnualRollup(RunID, Threshold_RollupMgr.enumFSModelIs.DeltaSmelt, Summarized_ARollDS2, iYear, Nothing)

            Next iYear

            ' Rows for all years are written in a single call after the loop. An exception in any
            ' year leaves no DS2 rows for the run, although rollup calls for earlier years have
            ' already been made.
            oOutput.WriteToDB()
            bSuccess = SUCCESS

        Catch ex As Exception
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            bSuccess = FAILURE
        End Try

        Return bSuccess

    End Function

    ''' <summary>
    ''' For each year, takes a weight-weighted mean of two summed flow series over the weighted
    ''' window and turns it into EIRatio. Each PTM location then gets a logistic entrainment value
    ''' from EIRatio, and the spatially weighted sum gives the year's color.
    ''' </summary>
    Public Function RunDS4() As eRUN_OUTCOME

        'Manage annual entrainmen thresholds.
        Dim arRollupManager As Threshold_RollupMgr


        Dim oOMRFlowRecord As OMRFlowOutput
        Dim oEntrainmentRecord As DeltaSmeltEntrainmentOutput
        Dim outOMRFlowRecord As FSOut_OMRFlow
        Dim outDS4EntrainmentRecord As FSOut_DS4Entrainment

        Dim Summarized_ARollDS4 As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors = enumSummaryOut_ThresholdColors.Undefined
        Dim Summarized_ARollDS4_Spatial As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors = enumSummaryOut_ThresholdColors.Undefined

        Dim startCY_TempWeights_DS4 As Date
        Dim endCY_TempWeights_DS4 As Date

        Dim startCY_wateryear As Date
        Dim endCY_wateryear As Date

        Dim end_Year As Integer
        Dim start_Year As Integer
        Dim iYear As Integer

        Dim Temp_dtOMRFlows As DataTable
        Dim Temp_dtQTidallyFiltered As DataTable

        Dim bFlowValid As Boolean
        Dim bQTidallyFilteredValid As Boolean

        Dim current_EI As Single
        Dim EIRatio As Single

        Dim dictQTidallyFiltered As Dictionary(Of Date, Single)
        Dim dictOMRFlows As Dictionary(Of Date, Single)
        Dim dictTemporalWeights As Dictionary(Of Date, Single)

        Dim EntrainmentOMRFlowNumerator As Single
        Dim EntrainmentOMRFlowDenominator As Single
        Dim CurrentOMRFlow As Single
        Dim CurrentQTidallyFiltered As Single
        Dim CurrentTemporalWeight As Single
        Dim iDateSet As Integer
        Dim iNumDaysInSet As Integer
        Dim currDay As DateTime

        Dim iLOCATION As Integer
        Dim arv As DeltaSmeltEntrainmentOutput
        Dim ptm_LOGB0 As Single
        Dim ptm_LOGB1 As Single
        Dim ptmSpatialWeight As Single

        Dim oDS4EI As DeltaSmeltEntrainmentOutput
        Dim ResultEI As Single

        Dim tempArollout_Entrainment As Single
        Dim tempRollupManager As Threshold_RollupMgr
        Dim dateTransientStart As DateTime
        Dim dateTransientEnd As DateTime


        start_Year = SimStart.Year + 1
        ' Same year range as the other two calculations.
        end_Year = SimEnd.Year

        'Get a predefined Annual Rollup for DS4
        arRollupManager = New Threshold_RollupMgr(Me.DS4HazardThresholdID, DataMaster)


        Summarized_ARollDS4 = enumSummaryOut_ThresholdColors.Undefined
        Summarized_ARollDS4_Spatial = enumSummaryOut_ThresholdColors.Undefined

        ' RunDS4 has no Try block. An exception, such as a missing dictionary key, propagates to
        ' the caller instead of producing FAILURE.
        oEntrainmentRecord = New DeltaSmeltEntrainmentOutput(DataMaster)
        oOMRFlowRecord = New OMRFlowOutput(DataMaster)


        '*********Since Annual OMRFlow / EI is outside particular Location we will handle this outside the SpatialLoop


        'Clean out target table.
        CFSBase.m_DataMaster.DS4EntrainmentDelete(RunID, PMID)
        ' RunID is set once; Date and OMRFlow are overwritten for each day before Add.
        outOMRFlowRecord.RunID = RunID
        'read from data instance.
        Dim StartCY_Temp As Date = CDate(Me.m_dtTemporalWeights.Compute("Min(Date)", "TemporalWeight > 0"))

        Dim EndCY_Temp As Date
        ' The earliest and latest dates with a positive weight define the seasonal window, and
        ' only their month and day are reused each year. If no row has a positive weight, Compute
        ' yields DBNull and CDate throws.
        EndCY_Temp = CDate(Me.m_dtTemporalWeights.Compute("Max(Date)", "TemporalWeight > 0"))



        For iYear = start_Year To end_Year
            '****this is all OMR EI Season
            startCY_wateryear = New Date(iYear - 1, 10, 1)

            ' The window uses iYear at both ends, so the weighted dates are expected to fall in
            ' order within one calendar year.
            startCY_TempWeights_DS4 = New Date(iYear, StartCY_Temp.Month, StartCY_Temp.Day)
            endCY_TempWeights_DS4 = New Date(iYear, EndCY_Temp.Month, EndCY_Temp.Day)

            ' Pulls two flow series over the window, for location IDs 305 and 309. Both read the
            ' QTidallyFiltered column, and rows where it is null are dropped.
            Temp_dtOMRFlows = GetFlowDataTable(Me.o_Flows.Flows.Tables(0), 305, startCY_TempWeights_DS4, endCY_TempWeights_DS4)
            Temp_dtQTidallyFiltered = GetFlowDataTable(Me.o_Flows.Flows.Tables(0), 309, startCY_TempWeights_DS4, endCY_TempWeights_DS4)

            ' A series passes only with exactly one row per day of the window and no time-of-day
            ' part, so the lookups below can find each day.
            bFlowValid = ValidateFlowData(Temp_dtOMRFlows, startCY_TempWeights_DS4, endCY_TempWeights_DS4)
            bQTidallyFilteredValid = ValidateFlowData(Temp_dtQTidallyFiltered, startCY_TempWeights_DS4, endCY_TempWeights_DS4)

            ' If either series fails, the year gets a no-data rollup and no flow or entrainment
            ' rows.
            If Not (bFlowValid) Or Not (bQTidallyFilteredValid) Then
                'No valid flow data for this year.
                arRollupManager.AnnualRollup(RunID, CType(7, Threshold_RollupMgr.enumFSModelIs), CType(NODATA, enumSummaryOut_ThresholdColors), iYear, Nothing)
            Else
                'These objedcts are date lookups
                dictOMRFlows = CreateDateLookup(Temp_dtOMRFlows, "Date", "QTidallyFiltered", -1)
                ' Both flow lookups read QTidallyFiltered and keep their own dates because they
                ' pass -1. Passing iYear for the weights moves each weight's month and day into
                ' the current year and drops 29 Feb when iYear is not a leap year.
                dictQTidallyFiltered = CreateDateLookup(Temp_dtQTidallyFiltered, "Date", "QTidallyFiltered", -1)
                dictTemporalWeights = CreateDateLookup(Me.m_dtTemporalWeights, "Date", "TemporalWeight", iYear)

                EntrainmentOMRFlowNumerator = 0  ' Sum of OMRFlow * TemporalWeight
                EntrainmentOMRFlowDenominator = 0 ' Sum of TemporalWeight


                ' Inclusive day count, the same count ValidateFlowData expects.
                iNumDaysInSet = CInt(DateAndTime.DateDiff(DateInterval.Day, startCY_TempWeights_DS4, endCY_TempWeights_DS4) + 1)
                For iDateSet = 0 To iNumDaysInSet - 1

                    currDay = DateAndTime.DateAdd(DateInterval.Day, iDateSet, startCY_TempWeights_DS4)
                    ' The day's flow is the sum of the two series. A date absent from any of the
                    ' three lookups throws KeyNotFoundException.
                    CurrentOMRFlow = dictOMRFlows(currDay) + dictQTidallyFiltered(currDay)
                    CurrentTemporalWeight = dictTemporalWeights(currDay)
                    EntrainmentOMRFlowNumerator = EntrainmentOMRFlowNumerator + CurrentOMRFlow * CurrentTemporalWeight
                    EntrainmentOMRFlowDenominator = EntrainmentOMRFlowDenominator + CurrentTemporalWeight

                    With outOMRFlowRecord
                        .Date = currDay
                        .OMRFlow = CurrentOMRFlow
                    End With
                    ' One combined-flow row per day of the window. Rows for all years are buffered
                    ' and written once at the end.
                    oOMRFlowRecord.Add(outOMRFlowRecord)
                Next

                'Determine Annual OMRFlow/EI Season
                'Estimate the Entrainment Index for this year's OMR Flow Season
                EIRatio = OMRFlowEIRegressionIntercept * Exp(OMRFlowEIRegressionSlope * (EntrainmentOMRFlowNumerator / EntrainmentOMRFlowDenominator))


                ' The weighted mean is sum(flow * weight) / sum(weight). Flows 100, 200 and 400
                ' with weights 1, 1 and 2 give 1100 / 4 = 275, and EIRatio is then intercept *
                ' Exp(slope * 275).
                outDS4EntrainmentRecord.RunID = RunID

                ' Dated 1 Oct of the year before iYear, so all of a year's entrainment rows share
                ' that date.
                outDS4EntrainmentRecord.Date = startCY_wateryear
                outDS4EntrainmentRecord.WeightedOMRFlow = EntrainmentOMRFlowNumerator / EntrainmentOMRFlowDenominator
                outDS4EntrainmentRecord.EIRatio = EIRatio

                ' Collects the spatially weighted sum of the per-location entrainment values for
                ' the annual color.
                tempArollout_Entrainment = 0

                ' Each PTM row is one location. Its coefficients turn the year's single EIRatio
                ' into that location's entrainment.
                For Each ptmRow As DataRow In Me.m_dtPTM.Rows
                    iLOCATION = CInt(ptmRow("LocationID"))

                    ' CSng and CInt throw on a DBNull cell, and RunDS4 has no handler to catch it.
                    ptm_LOGB0 = CSng(ptmRow("LogisticRegressionB0"))
                    ptm_LOGB1 = CSng(ptmRow("LogisticRegressionB1"))
                    ptmSpatialWeight = CSng(ptmRow("SpatialWeight"))

                    'Determine the Daily Entrainment Index 

                    current_EI = (Exp(ptm_LOGB0 + ptm_LOGB1 * EIRatio)) / (1 + Exp(ptm_LOGB0 + ptm_LOGB1 * EIRatio))


                    'Save the Entrainment Index

                    tempArollout_Entrainment = tempArollout_Entrainment + current_EI * ptmSpatialWeight

                    ' current_EI is the logistic function of B0 + B1 * EIRatio, so it always lies
                    ' between 0 and 1. A linear term of 0 gives 0.5, and a term of 2 gives about
                    ' 0.88.
                    outDS4EntrainmentRecord.LocationID = iLOCATION
                    outDS4EntrainmentRecord.Entrainment = current_EI
                    outDS4EntrainmentRecord.SpatialWeight = ptmSpatialWeight

                    ' The record keeps the year's WeightedOMRFlow and EIRatio; only the location
                    ' fields change before each Add.
                    oEntrainmentRecord.Add(outDS4EntrainmentRecord)


                    'Save the Spatial Roll out value at a location for that year.
                    Summarized_ARollDS4_Spatial = AssignAnnualSpatialDS4EntrainmentCategory(current_EI)
                    ' Each location is colored by its own entrainment with the spatial bands and
                    ' saved together with its spatial weight.
                    Me.DataMaster.SaveFSOut_ARollColorSpatial(RunID, iYear, PMID, iLOCATION, Summarized_ARollDS4_Spatial, ptmSpatialWeight)

                Next


                ' The annual color uses the weighted sum and the non-spatial bands. Entrainment
                ' values of 0.4 and 0.6 with weights of 0.5 each give 0.5.
                Summarized_ARollDS4 = AssignAnnualDS4EntrainmentCategory(tempArollout_Entrainment)


                arRollupManager.AnnualRollup(RunID, Threshold_RollupMgr.enumFSModelIs.DeltaSmelt, Summarized_ARollDS4, iYear, Nothing)

            End If
        Next iYear


        'Commit data.
        oEntrainmentRecord.WriteToDB()
        ' Both buffers are written only after all years. The method returns SUCCESS whenever it
        ' reaches this point.
        oOMRFlowRecord.WriteToDB()
        Return SUCCESS
    End Function


    'Validates a Flow DataTable that is from a DataInstance.
    Private Function ValidateFlowData(ByRef dtFlows As DataTable, ByVal StartDate As Date, ByVal EndData As Date) As Boolean

        ' The expected count is the inclusive day span. For example, 1 Jan to 31 Mar 2001 expects
        ' 90 rows.
        Dim iExpectedDates As Integer = CInt(DateAndTime.DateDiff(DateInterval.Day, StartDate, EndData) + 1)
        Dim iActualDates As Integer = dtFlows.Rows.Count

        If iExpectedDates <> iActualDates Then
            Return False
        End If

        ' Without a Date column, the row loop below could not read dates, so the table is rejected
        ' first.
        If Not dtFlows.Columns.Contains("Date") Then
            Return False
        End If

        For Each oRow As DataRow In dtFlows.Rows
            Dim flowDate As Date = CType(oRow("Date"), Date)
            ' A time-of-day part would keep the date from matching the midnight keys that RunDS4
            ' builds with DateAdd.
            If (flowDate.Hour > 0) Or (flowDate.Minute > 0) Or (flowDate.Second > 0) Then
                Return False
            End If
        Next

        Return True


    End Function


    'Orginally Created for OMRFlows and TidallyFlitered on DS4
    Private Function CreateDateLookup(ByRef dtFlows As DataTable, ByVal DateColumnName As String, ByVal ValueColumnName As String, Optional ByVal iYR As Integer = -1) As Dictionary(Of Date, Single)

        ' Builds a date-to-value map from the two named columns. Dictionary.Add throws on a
        ' repeated date, so the table needs one row per date.
        Dim myDate As Date
        Dim myVal As Single
        Dim myRow As DataRow

        Dim result As New Dictionary(Of Date, Single)

        For Each myRow In dtFlows.Rows
            ' Implicit conversions from the row's objects; a DBNull value throws here.
            myDate = myRow(DateColumnName)
            myVal = myRow(ValueColumnName)

            ' A positive iYR moves every date into that year, so 15 Jan 2000 with iYR 2003 becomes
            ' 15 Jan 2003. 29 Feb is skipped when iYR is not a leap year, because New Date would
            ' throw. Rows from different years with the same month and day would then share a key,
            ' and Add would throw.
            If iYR > 0 Then
                If Not Date.IsLeapYear(iYR) Then
                    If myDate.Month = 2 And myDate.Day = 29 Then
                        'Skip this
                        Continue For
                    End If
                End If
                myDate = New Date(iYR, myDate.Month, myDate.Day)
            End If

            result.Add(myDate, myVal)
        Next

        Return result

    End Function

    Private Function GetFlowDataTable(ByRef dtFlows As DataTable, ByVal iLocationID As Integer, _
                                 ByVal StartDate As DateTime, ByVal EndData As DateTime) As DataTable

        ' Selects one location, an inclusive date range and non-null QTidallyFiltered values.
        ' Dates are written with the invariant culture inside # delimiters, the date-literal form
        ' of DataColumn expressions.
        Dim sFilter As String = "LocationID = " & iLocationID & " AND Date >= #" & StartDate.ToString(DateTimeFormatInfo.InvariantInfo) & "# AND " & _
                                                                "Date <= #" & EndData.ToString(DateTimeFormatInfo.InvariantInfo) & "# AND QTidallyFiltered IS NOT NULL"
        ' The view reads o_Flows.Flows.Tables(0), and RunDS4 passes that same table as dtFlows.
        ' Sorting by Date and calling ToTable gives a separate table in date order.
        Dim oDV As DataView = New DataView(o_Flows.Flows.Tables(0), sFilter, "Date ASC", DataViewRowState.CurrentRows)
        Dim result As DataTable = oDV.ToTable()

        Return result

    End Function


    ''' <summary>
    ''' NaN maps to Undefined. With bands of 0.3 and 0.6, 0.2 is Good, 0.45 is OK and 0.6 is Bad,
    ''' because the comparisons are strict less-than.
    ''' </summary>
    Private Function AssignAnnualDS4EntrainmentCategory(ByRef sEntrainment As Single) As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors

        If Single.IsNaN(sEntrainment) Then
            Return enumSummaryOut_ThresholdColors.Undefined
        End If


        Dim sAnnualEntrainment As Single = sEntrainment

        If sAnnualEntrainment < Me.DS4ARollGoodOkTransValue Then
            Return enumSummaryOut_ThresholdColors.Good
        ElseIf sAnnualEntrainment < Me.DS4ARollOkBadTransValue Then
            Return enumSummaryOut_ThresholdColors.OK
        Else
            Return enumSummaryOut_ThresholdColors.Bad
        End If

    End Function

    ''' <summary>
    ''' Same lower-is-better test as above, but against the spatial bands, for a single location's
    ''' entrainment.
    ''' </summary>
    Private Function AssignAnnualSpatialDS4EntrainmentCategory(ByRef sEntrainment As Single) As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors

        If Single.IsNaN(sEntrainment) Then
            Return enumSummaryOut_ThresholdColors.Undefined
        End If


        Dim sAnnualEntrainment As Single = sEntrainment

        If sAnnualEntrainment < Me.DS4ARollGoodOkTransValueSpatial Then
            Return enumSummaryOut_ThresholdColors.Good
        ElseIf sAnnualEntrainment < Me.DS4ARollOkBadTransValueSpatial Then
            Return enumSummaryOut_ThresholdColors.OK
        Else
            Return enumSummaryOut_ThresholdColors.Bad
        End If

    End Function


    ''' <summary>
    ''' Trapezoid index. With thresholds 5, 10, 20 and 25: 7.5 gives (7.5 - 5) / 5 = 0.5, 15 gives
    ''' 1, and 22 gives 1 - 2 / 5 = 0.6. A value exactly equal to the high unsuitable threshold
    ''' matches no branch and returns the default 0.
    ''' </summary>
    Private Function CalculateDailyTemperatureSuitabilityIndex(ByRef Temperature As Single) As Single

        Dim Result_Temp As Single

        If Temperature < LowTempThresholdUnsuitable Then
            Result_Temp = 0
        ElseIf Temperature < LowTempThresholdSuitable Then
            ' When the two low thresholds are equal, this branch cannot be reached, so it never
            ' divides by zero there. The same holds for the falling ramp below.
            Result_Temp = (Temperature - LowTempThresholdUnsuitable) / (LowTempThresholdSuitable - LowTempThresholdUnsuitable)
        ElseIf Temperature < HighTempThresholdSuitable Then
            Result_Temp = 1
        ElseIf Temperature < HighTempThresholdUnsuitable Then
            Result_Temp = 1 - (Temperature - HighTempThresholdSuitable) / (HighTempThresholdUnsuitable - HighTempThresholdSuitable)
        ElseIf Temperature > HighTempThresholdUnsuitable Then
            Result_Temp = 0
        End If

        Return Result_Temp


    End Function
    ''' <summary>
    ''' Same trapezoid on salinity. With thresholds 0.5, 1, 6 and 10: 0.75 gives 0.5, 3 gives 1, and
    ''' 8 gives 1 - 2 / 4 = 0.5.
    ''' </summary>
    Private Function CalculateDailySalinitySuitabilityIndex(ByRef Salinity As Single) As Single

        Dim Result_Temp As Single

        If Salinity < LowSalinityThresholdUnsuitable Then
            Result_Temp = 0
        ElseIf Salinity < LowSalinityThresholdSuitable Then
            Result_Temp = (Salinity - LowSalinityThresholdUnsuitable) / (LowSalinityThresholdSuitable - LowSalinityThresholdUnsuitable)
        ElseIf Salinity < HighSalinityThresholdSuitable Then
            Result_Temp = 1
        ElseIf Salinity < HighSalinityThresholdUnsuitable Then
            Result_Temp = 1 - (Salinity - HighSalinityThresholdSuitable) / (HighSalinityThresholdUnsuitable - HighSalinityThresholdSuitable)
        ElseIf Salinity > HighSalinityThresholdUnsuitable Then
            Result_Temp = 0
        End If

        Return Result_Temp

    End Function

    'Assign a color to an Annual Spawning Success.
    Private Function AssignAnnualDS1SpawningCategory(ByRef sAnnualSurvival As Single) As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors
        ' Higher is better here. In RunDS1 the input is a streak length in days; with bands of 20
        ' and 10, a 15-day average is OK and exactly 10 is Bad.
        If Single.IsNaN(sAnnualSurvival) Then
            Return enumSummaryOut_ThresholdColors.Undefined
        End If

        If sAnnualSurvival > DS1ARollGoodOkTransValue Then
            Return enumSummaryOut_ThresholdColors.Good

        ElseIf sAnnualSurvival > DS1ARollOkBadTransValue Then
            Return enumSummaryOut_ThresholdColors.OK

        Else
            Return enumSummaryOut_ThresholdColors.Bad

        End If
    End Function

    Private Function CalculateAnnualSurvival(ByRef CumulativeDS1 As Single(,)) As Single
        Try
        Catch ex As Exception
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            Return NODATA
        End Try
    End Function


    'Deprcated.
    'Assign a color to a Daily Cumulative Spawning Success.
    Private Function AssignDailyCategory(ByVal dCumulativeDailySurvival As Double) As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors

        'Arbitary cutoffs just to test the concept
        If dCumulativeDailySurvival > 0.95 Then
            'GREEN.
            Return enumSummaryOut_ThresholdColors.Good '1
        ElseIf dCumulativeDailySurvival > 0.9 Then
            'Yellow
            Return enumSummaryOut_ThresholdColors.OK
        Else
            'RED.
            Return enumSummaryOut_ThresholdColors.Bad
        End If

    End Function

    'Create a single array of temperatures given the location, and start and end dates from a
    'Ds generated datatable.
    Private Function MakeThermograph(ByVal iLocation As Integer, _
                                     ByVal WaterYr As Integer, _
                                     ByVal dtStart As Date, _
                                     ByVal dtEnd As Date, _
                                     ByRef oTemps As DataSet, _
                                     ByRef arrDatesReturned2() As Date) As Single()

        '--
        'The orginiaan DataDaya Can contan duplicate temperatures for he same day.
        'Filtering is requrid on DProcing object of this Functon Algornm needs a condderaon of temperatures per data.
        'There are nulls in the tempertutre data.  Probably occurrng due to ChangResult in Scenrio dataInStance.

        Dim dates() As Date = Nothing

        Dim oDataSet_Temps As DataSet

        Dim Temperature() As Single = Nothing
        Dim ThermographTemperature() As Single = Nothing
        Dim counter As Integer
        Dim counter2 As Integer
        Dim intNumDays As Integer


        Dim oTempRecord As DataRow
        Dim sFilter As String
        Dim oRows() As DataRow

        Try
            ' LocationID and WaterYear are compared as quoted strings, and dates as invariant #
            ' literals. RunDS1 passes the same iYear as both the water year and the window's year.
            sFilter = "LocationID = '" & iLocation.ToString() & "' AND " & _
                               "WaterYear = '" & WaterYr.ToString() & "' AND " & _
                               "Date >= #" & dtStart.ToString(DateTimeFormatInfo.InvariantInfo) & "# AND " & _
                               "Date <= #" & dtEnd.ToString(DateTimeFormatInfo.InvariantInfo) & "#"


            ' SortOrder decides which row wins when a day has several temperatures, because the
            ' per-day search below stops at the first match.
            oRows = oTemps.Tables(0).Select(sFilter, "SortOrder ASC")

            'Fill Temperatures,
            ReDim Temperature(oRows.Length - 1)
            ReDim dates(oRows.Length - 1)
            counter = 0
            For Each oTempRecord In oRows
                ' Convert.ToSingle throws on a DBNull temperature, and the Catch then returns
                ' Nothing.
                Temperature(counter) = Convert.ToSingle(oTempRecord("WaterTempC"))
                dates(counter) = Convert.ToDateTime(oTempRecord("Date"))
                counter += 1
            Next

            ' Same inclusive day count as RunDS1, so the returned array matches the caller's loop
            ' length.
            intNumDays = System.Convert.ToInt16(DateAndTime.DateDiff(DateInterval.Day, dtStart, dtEnd)) + 1

            ReDim ThermographTemperature(intNumDays - 1)

            ReDim arrDatesReturned2(intNumDays - 1)

            For counter = 0 To (intNumDays - 1)

                ThermographTemperature(counter) = Single.NaN

                ' Window dates at midnight counted from dtStart. A source row with a time-of-day
                ' part never equals them, so its temperature is ignored.
                arrDatesReturned2(counter) = DateAdd(DateInterval.Day, counter, dtStart)

            Next

            ' The nested search costs days times rows; days with no matching row stay NaN.
            For counter = 0 To intNumDays - 1
                For counter2 = 0 To dates.Length() - 1
                    If arrDatesReturned2(counter) = dates(counter2) Then
                        ThermographTemperature(counter) = Temperature(counter2)
                        Exit For
                    End If

                Next
            Next
            Return ThermographTemperature
        Catch ex As Exception
            Temperature = Nothing
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            ' Temperature was set to Nothing, so the caller receives Nothing instead of an array.
            Return Temperature
        End Try

    End Function


    'GetX2Habitat Index generates the X2-Habitat pairs.


    Private Sub GetX2HabitatIndexRelationship(ByRef arrX2() As Single, _
                                              ByRef arrHabitatIndex() As Single)
        '----
        'Create arrays of x2 and habitatindex pairs for use in dealing with an x2 value that's inbetween two pairs in this array.
        'This application is used to determine habitat quality for Spawning.

        Dim oRow As DataRow
        Dim iRows As Integer
        Dim iCounter As Integer

        ' The arrays are resized to the row count and filled in table order.
        ' CalculateHabitatIndex's search and interpolation need X2 in ascending order.
        Try

            'Be aware that the dataset is getting data for all three model (DS2, Striper, White catfish)
            Dim oDataSet As DataSet = Me.DataMaster.GetX2HabitatIndexRelationship(X2HabitatIndexRelationshipDI)


            ' With zero rows, ReDim to -1 gives empty arrays, and the first index in
            ' CalculateHabitatIndex then throws.
            iRows = oDataSet.Tables(0).Rows.Count


            ReDim arrX2(iRows - 1)
            ReDim arrHabitatIndex(iRows - 1)

            For iCounter = 0 To iRows - 1
                oRow = oDataSet.Tables(0).Rows(iCounter)

                'Save Values in the two Arrays here.
                arrX2(iCounter) = Convert.ToSingle(oRow("X2"))
                arrHabitatIndex(iCounter) = Convert.ToSingle(oRow("HabitatIndex"))

            Next


        Catch ex As Exception
            ' A failure here leaves the caller's arrays unchanged; in RunDS2 they start as
            ' Nothing.
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Sub


    'Calculating Habitat Index 
    Private Function CalculateHabitatIndex(ByVal AnnualX2Average As Single, ByRef arrX2() As Single, ByRef arrHabitatIndex() As Single) As Single
        Try

            Dim HabitatQuality As Single
            Dim outCounter As Integer
            Dim iNumTimeBlocks As Integer
            Dim iNumTemp As Integer
            Dim r2 As Single
            Dim r1 As Single
            Dim y2 As Single
            Dim y1 As Single

            ' Index of the last pair, used both for clamping and as the search bound.
            iNumTemp = arrX2.Length - 1


            ' Values at or beyond either end are clamped to the end habitat index, not
            ' extrapolated.
            If AnnualX2Average <= arrX2(0) Then
                'If first x2 value in the array is greater than the avaerage X2 value for the year 
                Return arrHabitatIndex(0)
            ElseIf AnnualX2Average >= arrX2(iNumTemp) Then
                'If annual X2 average is higher than the last X2 value in the relationship;
                'return the last HI value
                Return arrHabitatIndex(iNumTemp)

            End If

            ' Finds the first X2 strictly greater than the average. The clamping above makes the
            ' search stop at index 1 or later, so outCounter - 1 is a valid index.
            For outCounter = 0 To iNumTemp
                If (AnnualX2Average < arrX2(outCounter)) Then
                    Exit For
                End If
            Next

            '**** r is the Annual Average X2
            'NOW WE HAVE ESTABLISHED TWO SEPARATE VARS TO SHOW WHICH POSITION IN ARRAYS, X2 AND Y2 ARE
            r2 = arrX2(outCounter)

            '**** r1 is the lower X2 of the pair
            r1 = arrX2(outCounter - 1)

            'Habitat Index for the upper X2 of the pair
            y2 = arrHabitatIndex(outCounter)

            'Habitat Index for the lower X2 of the pair
            y1 = arrHabitatIndex(outCounter - 1)

            ' Linear interpolation between the two bracketing pairs. Pairs (50, 0.2) and (60, 0.6)
            ' with an average of 55 give 0.2 + 0.4 * 5 / 10 = 0.4.
            HabitatQuality = y1 + (y2 - y1) * (AnnualX2Average - r1) / (r2 - r1)


            Return HabitatQuality

        Catch ex As Exception
            ' Exceptions, such as indexing empty arrays, end here, and the function returns
            ' Single's default of 0.
            ProcessException(ex, Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Function

    'Categorzes the Delta Smelt Habitat Value.
    Private Function AssignAnnualDS2HabitatCategory(ByRef sHabitatIndex As Single) As DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors

        ' NaN from a year without X2 data maps to Undefined. Otherwise, with bands of 0.6 and 0.3,
        ' an index of 0.45 is OK.
        If Single.IsNaN(sHabitatIndex) Then
            Return enumSummaryOut_ThresholdColors.Undefined
        End If

        Dim sAnnualHabitatIndex As Single = sHabitatIndex

        If sAnnualHabitatIndex > DS2ARollGoodOkTransValue Then
            Return enumSummaryOut_ThresholdColors.Good
        ElseIf sAnnualHabitatIndex > DS2ARollOkBadTransValue Then
            Return enumSummaryOut_ThresholdColors.OK
        Else
            Return enumSummaryOut_ThresholdColors.Bad
        End If

    End Function

#Region "IDisposable Support"

    ''' <summary>
    ''' CleanUp(True) releases the references, and SuppressFinalize tells the runtime to skip
    ''' finalization for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Only m_DM is released here; the sub-model references and the stored tables remain assigned.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then

                m_DM = Nothing
            End If
        End If
        ' Set even when disposing is False, so later calls skip the release block.
        disposed = True
    End Sub
#End Region
End Class
