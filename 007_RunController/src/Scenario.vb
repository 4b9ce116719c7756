' Loads one scenario row for a run and records, in a scenario-details table, which flow, water
' temperature, EC, stage, sediment and meander migration datasets the run uses, then exposes the
' scenario's IDs through read-only properties. All of the work happens in the constructor. It
' loads the row through a DataMasterRunController and builds an empty details table from the
' stored structure. For each data kind it clears that kind's metadata for the run and then
' documents the chosen ID. The observed-data flag read from the row decides which metadata type
' each flow, temperature, EC and stage entry is filed under. Dispose only marks the instance as
' disposed.
Imports DataMaster
Imports DataMaster.MUtilitiesGeneral

Imports PhysicalModels
Imports FSModels

''' <summary>
''' Fields are filled once by the constructor; apart from ScenarioDetails, every public property is
''' read-only, so the IDs cannot change after construction.
''' </summary>
Public Class Scenario
    Implements IDisposable
    Private disposed As Boolean = False
    ''' <summary>
    ''' The controller created in the constructor carries out every load, delete and document call
    ''' made for this scenario.
    ''' </summary>
    Private m_DataMaster As DataMasterRunController
    Private m_dtScenarioDetails As DataTable
    Private m_iRunID As Integer 'Parent RunID
    Private m_iScenID As Integer
    Private m_strScenName As String
    Private m_strScenDescription As String
    Private m_dtCreatedDate As Nullable(Of Date)
    Private m_iReviewID As Nullable(Of Integer)
    Private m_strUserName As String
    Private m_iUserID As Nullable(Of Integer)
    Private m_bIsObservedData As Boolean 'Determine if we are using Observed or Environmental Change Data
    Private m_iFlowID As Integer
    Private m_iWaterTemperatureID As Integer
    Private m_iSedimentID As Integer
    ''' <summary>
    ''' Nullable IDs keep Nothing when their column is DBNull or when no scenario row was found.
    ''' </summary>
    Private m_iMeanderMigrationID As Nullable(Of Integer)
    Private m_iSoilID As Nullable(Of Integer)
    Private m_iECID As Nullable(Of Integer)
    Private m_iStageID As Nullable(Of Integer)
    Private m_iCSID As Nullable(Of Integer) 'A Flow. Can be NULL
    Private m_iGSturgeonID As Nullable(Of Integer)
    Private m_iFremontCottonID As Nullable(Of Integer)
    Private m_iBASWID As Nullable(Of Integer)
    Private m_iLWDID As Nullable(Of Integer)
    Private m_iDeltaSmeltID As Nullable(Of Integer)
    Private m_iTidalWetlandsID As Nullable(Of Integer)
    Private m_iInvDetID As Nullable(Of Integer)
    Private m_iLongfinSmeltID As Nullable(Of Integer)

    ''' <summary>
    ''' RunID names the run whose metadata is rewritten, and ScenarioID selects the row in
    ''' ModelRun_Scenario. dtScenarioDetails is ByRef: whatever the caller passed is replaced by a
    ''' copy of the details structure. DocumentScenDetails fills that copy, and it is also kept for
    ''' ScenarioDetails. If any step throws, the exception goes to ProcessException and the object
    ''' keeps only the fields set so far.
    ''' </summary>
    Public Sub New(ByVal RunID As Integer, ByVal ScenarioID As Integer, ByRef dtScenarioDetails As DataTable)
        Dim dsScenDetails As DataSet = New DataSet
        Try
            'Initialize a DataMaster Object
            m_DataMaster = New DataMasterRunController

            dsScenDetails = m_DataMaster.LoadScenario(ScenarioID, "ModelRun_Scenario")
            m_iScenID = ScenarioID

            'Create Structure for Scenario Details
            dtScenarioDetails = m_DataMaster.GetScenarioDetailsDSstructure("DataOut_MetaData_ScenDetails").Tables(0).Copy
            m_iRunID = RunID

            ' With no matching row, nothing is deleted or documented and every ID keeps its
            ' default (0 or Nothing), but the empty details table is still stored.
            If dsScenDetails.Tables(0).Rows.Count > 0 Then
                m_strScenName = dsScenDetails.Tables(0).Rows(0).Item("ScenName").ToString
                m_strScenDescription = dsScenDetails.Tables(0).Rows(0).Item("ScenDescription").ToString
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("CreatedDate")) Then
                    m_dtCreatedDate = Convert.ToDateTime(NullSafetyWrap(dsScenDetails.Tables(0).Rows(0).Item("CreatedDate"), enumTYPES.DateVB))
                End If
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("UserName")) Then m_strUserName = dsScenDetails.Tables(0).Rows(0).Item("UserName").ToString
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("UserID")) Then m_iUserID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("UserID"))
                ' The flag must be read before any documenting below, because each IIf chooses
                ' between observed and environmental-change or estimated types from it; a DBNull
                ' value leaves it False.
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("IsUsingObservedData")) Then m_bIsObservedData = Convert.ToBoolean(dsScenDetails.Tables(0).Rows(0).Item("IsUsingObservedData"))

                ' Flow, water temperature and sediment IDs are read without a DBNull check, so a
                ' DBNull there makes Convert.ToInt32 throw and sends the constructor to its Catch
                ' block.
                m_iFlowID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("FlowID"))
                'Before entering any data in DataOut_MetaData_ScenDetails, make sure everything related to flow is deleted
                DataMaster.oSQL.DoDelete(CommandType.Text, "DELETE FROM DataOut_MetaData_ScenDetails WHERE RunID = " & Me.RunID.ToString & " AND MetaDataTypeID = " & Convert.ToInt32(enumMetaDataType.Flow).ToString, "", False, Nothing, False)
                'Then Document the flow
                Me.DataMaster.DeleteScenDetails(Me.RunID, Convert.ToInt32(IIf(m_bIsObservedData = True, enumMetaDataType.ObservedData_Flow, enumMetaDataType.EnvironmentalChange_Flow)))
                ' IIf returns Object, hence the Convert.ToInt32 around it. With the flag True, the
                ' flow ID is documented under ObservedData_Flow together with the general Flow
                ' type; with False, it goes under EnvironmentalChange_Flow.
                m_DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(IIf(m_bIsObservedData = True, enumMetaDataType.ObservedData_Flow, enumMetaDataType.EnvironmentalChange_Flow)), DataMaster.enumMetaDataType.Flow, m_iFlowID, True, False)

                m_iWaterTemperatureID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("WaterTemperatureID"))
                ' Each kind follows the same order: DeleteScenDetails is called for the run and
                ' the type about to be written, and only then does DocumentScenDetails record the
                ' current ID.
                Me.DataMaster.DeleteScenDetails(Me.RunID, Convert.ToInt32(IIf(m_bIsObservedData = True, enumMetaDataType.ObservedData_WaterTemperature, enumMetaDataType.EnvironmentalChange_WaterTemperature)))
                m_DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(IIf(m_bIsObservedData = True, enumMetaDataType.ObservedData_WaterTemperature, enumMetaDataType.EnvironmentalChange_WaterTemperature)), DataMaster.enumMetaDataType.WaterTemperature, m_iWaterTemperatureID, True, False)

                ' Sediment is documented only when CSID is non-null, and then under the CSF
                ' metadata type with the Sediment type and m_iSedimentID. Without a CSID, the
                ' sediment ID is still read, but no CSF rows are deleted or written.
                m_iSedimentID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("SedimentID"))
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("CSID")) Then
                    Me.DataMaster.DeleteScenDetails(Me.RunID, Convert.ToInt32(enumMetaDataType.CSF)) 'Delete all CS Flows
                    m_DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(enumMetaDataType.CSF), DataMaster.enumMetaDataType.Sediment, m_iSedimentID, True, False)
                End If
                ' The delete runs before the DBNull check, so it happens whether or not a new
                ' meander migration ID is documented.
                Me.DataMaster.DeleteScenDetails(Me.RunID, Convert.ToInt32(enumMetaDataType.MeanderMigration))
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("MeanderMigrationID")) Then
                    m_iMeanderMigrationID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("MeanderMigrationID"))
                    m_DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(enumMetaDataType.MeanderMigration), DataMaster.enumMetaDataType.MeanderMigration, m_iMeanderMigrationID, True, False)
                End If

                ' Both EC types are cleared, but only the one matching the observed-data flag is
                ' written, so a run switched between observed and estimated EC gets a delete call
                ' for the other kind too.
                Me.DataMaster.DeleteScenDetails(Me.RunID, Convert.ToInt32(enumMetaDataType.EC_ObservedData)) 'Delete all Observed Electrical Conductivities
                Me.DataMaster.DeleteScenDetails(Me.RunID, Convert.ToInt32(enumMetaDataType.EC_Estimated)) 'Delete all Estimated Electrical Conductivities
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("ECID")) Then
                    m_iECID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("ECID"))
                    m_DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(IIf(m_bIsObservedData = True, enumMetaDataType.EC_ObservedData, enumMetaDataType.EC_Estimated)), DataMaster.enumMetaDataType.EC, m_iECID, True, False)
                End If

                ' Stage follows the EC pattern: both kinds are cleared, and one is documented only
                ' when StageID is present.
                Me.DataMaster.DeleteScenDetails(Me.RunID, Convert.ToInt32(enumMetaDataType.Stage_Estimated)) 'Delete all Stage Forecasts
                Me.DataMaster.DeleteScenDetails(Me.RunID, Convert.ToInt32(enumMetaDataType.Stage_ObservedData)) 'Delete all Observed Stage
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("StageID")) Then
                    m_iStageID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("StageID"))
                    m_DataMaster.DocumentScenDetails(dtScenarioDetails, RunID, Convert.ToInt32(IIf(m_bIsObservedData = True, enumMetaDataType.Stage_ObservedData, enumMetaDataType.Stage_Estimated)), DataMaster.enumMetaDataType.Stage, m_iStageID, True, False)
                End If

                ' The IDs read from here on are only stored for their properties; none of them is
                ' deleted from or documented in the details table.
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("FreemontCottonID")) Then
                    m_iFremontCottonID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("FreemontCottonID"))
                End If

                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("BASWID")) Then
                    m_iBASWID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("BASWID"))
                    'Not currently using BASW in any functional capacity. Future Consideration
                End If

                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("LWDID")) Then
                    m_iLWDID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("LWDID"))
                    'Not currently using LWD in any functional capacity. Future Consideration
                End If



                ' CSID is read a second time here. Only this block stores it; the earlier check
                ' used the column just to decide whether to document sediment.
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("CSID")) Then
                    m_iCSID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("CSID"))
                    'Not currently using CS real flows. We will be using the existing CS Flow Model

                End If

                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("GSturgeonID")) Then
                    m_iGSturgeonID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("GSturgeonID"))
                    'Not currently using GSturgeon in any functional capacity. Future Consideration
                End If

                ' The TWID column feeds TidalWetlandsID, and LSID below feeds LongfinSmeltID.
                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("TWID")) Then
                    m_iTidalWetlandsID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("TWID"))
                    'Not currently using a Tidal Wetlands Model
                End If

                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("DeltaSmeltID")) Then
                    m_iDeltaSmeltID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("DeltaSmeltID"))
                    'Not currently using Delta Smelt in any functional capacity. Future Consideration
                End If

                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("InvDetID")) Then
                    m_iInvDetID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("InvDetID"))
                    'Not using an Invasive Detection Model. Future Consideration.
                End If

                If Not IsDBNull(dsScenDetails.Tables(0).Rows(0).Item("LSID")) Then
                    m_iLongfinSmeltID = Convert.ToInt32(dsScenDetails.Tables(0).Rows(0).Item("LSID"))
                    'Not using a Longfin Smelt in any functional capacity. Future Consideration. 
                End If

            End If

            ' ScenarioDetails now returns the same table the caller received through the ByRef
            ' parameter, already holding the documented rows. If an exception occurred earlier,
            ' this line is skipped and ScenarioDetails stays Nothing.
            m_dtScenarioDetails = dtScenarioDetails ' And the structure

            ' The loaded DataSet is needed only during construction; on an exception this disposal
            ' is skipped.
            dsScenDetails.Dispose()
            dsScenDetails = Nothing
        Catch ex As Exception
            ' Passes the declaring type's full name and the method name to ProcessException with
            ' Error severity; the constructor then returns normally with whatever fields were
            ' already set.
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub
    ''' <summary>
    ''' Used by the constructor's DeleteScenDetails calls; it returns the same controller held in
    ''' m_DataMaster.
    ''' </summary>
    Private ReadOnly Property DataMaster() As DataMasterRunController
        Get
            Return m_DataMaster
        End Get
    End Property
    Public ReadOnly Property RunID() As Integer
        Get
            Return m_iRunID
        End Get
    End Property
    Public ReadOnly Property ScenID() As Integer
        Get
            Return m_iScenID
        End Get
    End Property
    ''' <summary>
    ''' The only settable property; assigning a new table does not undo or repeat what the
    ''' constructor already documented.
    ''' </summary>
    Public Property ScenarioDetails() As DataTable
        Get
            Return m_dtScenarioDetails
        End Get
        Set(ByVal value As DataTable)
            m_dtScenarioDetails = value
        End Set
    End Property
    Public ReadOnly Property ScenName() As String
        Get
            Return m_strScenName
        End Get
    End Property
    Public ReadOnly Property ScenDescription() As String
        Get
            Return m_strScenDescription
        End Get
    End Property
    ''' <summary>
    ''' True means flow, temperature, EC and stage were filed under their observed-data types; False
    ''' means environmental-change or estimated types.
    ''' </summary>
    Public ReadOnly Property ScenIsObservedData() As Boolean
        Get
            Return m_bIsObservedData
        End Get
    End Property
    Public ReadOnly Property FlowID() As Integer
        Get
            Return m_iFlowID
        End Get
    End Property
    Public ReadOnly Property WaterTemperatureID() As Integer
        Get
            Return m_iWaterTemperatureID
        End Get
    End Property
    Public ReadOnly Property ECID() As Nullable(Of Integer)
        Get
            Return m_iECID
        End Get
    End Property
    Public ReadOnly Property StageID() As Nullable(Of Integer)
        Get
            Return m_iStageID
        End Get
    End Property
    Public ReadOnly Property SedimentID() As Integer
        Get
            Return m_iSedimentID
        End Get
    End Property
    Public ReadOnly Property SoilID() As Nullable(Of Integer)
        Get
            Return m_iSoilID
        End Get
    End Property
    Public ReadOnly Property MeanderMigrationID() As Nullable(Of Integer)
        Get
            Return m_iMeanderMigrationID
        End Get
    End Property
    Public ReadOnly Property CSID() As Nullable(Of Integer)
        Get
            Return m_iCSID
        End Get
    End Property
    Public ReadOnly Property GSturgeonID() As Nullable(Of Integer)
        Get
            Return m_iGSturgeonID
        End Get
    End Property
    Public ReadOnly Property FremontCottonID() As Nullable(Of Integer)
        Get
            Return m_iFremontCottonID
        End Get
    End Property
    Public ReadOnly Property BASWID() As Nullable(Of Integer)
        Get
            Return m_iBASWID
        End Get
    End Property
    Public ReadOnly Property LWDID() As Nullable(Of Integer)
        Get
            Return m_iLWDID
        End Get
    End Property
    Public ReadOnly Property DeltaSmeltID() As Nullable(Of Integer)
        Get
            Return m_iDeltaSmeltID
        End Get
    End Property
    Public ReadOnly Property TidalWetlandsID() As Nullable(Of Integer)
        Get
            Return m_iTidalWetlandsID
        End Get
    End Property
    Public ReadOnly Property InvasiveDetID() As Nullable(Of Integer)
        Get
            Return m_iInvDetID
        End Get
    End Property
    Public ReadOnly Property LongfinSmeltID() As Nullable(Of Integer)
        Get
            Return m_iLongfinSmeltID
        End Get
    End Property
    Public ReadOnly Property ReviewID() As Nullable(Of Integer)
        Get
            Return m_iReviewID
        End Get
    End Property
    Public ReadOnly Property UserName() As String
        Get
            Return m_strUserName
        End Get
    End Property
    Public ReadOnly Property UserID() As Nullable(Of Integer)
        Get
            Return m_iUserID
        End Get
    End Property
    Public ReadOnly Property CreatedDate() As Nullable(Of Date)
        Get
            Return m_dtCreatedDate
        End Get
    End Property

    Private Function DoSomething() As Integer
        Try

            Return Nothing
        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
            Return Nothing
        End Try
    End Function




#Region "IDisposable Support"
    ''' <summary>
    ''' Calls CleanUp with disposing True, which only sets the disposed flag.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        CleanUp(True)
        ' Use SupressFinalize in case a subclass
        ' of this type implements a finalizer.
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Overridable so a subclass can add its own release logic; repeated calls just set disposed to
    ''' True again.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        If Not Me.disposed Then

        End If
        Me.disposed = True
    End Sub


#End Region
End Class
