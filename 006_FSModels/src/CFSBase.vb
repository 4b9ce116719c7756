' Base for the fish-survival models: each instance holds the run ID, PMID, simulation window and
' scenario-details table. It also loads the run's FSLocations table through one DataMasterFSModels
' that all instances share and that the first constructor creates.
Imports DataMaster
Imports DataMaster.DBCommon
Imports DataMaster.MUtilitiesGeneral
Imports DataMaster.FishStates
Imports DataMaster.DataMaster


Public Class CFSBase

#Region "Constants"

    Private Const mk_sTblLocations As String = "FSLocations"

    Public Const mk_sColPMID As String = "PMID"
    Public Const mk_sColLocationID As String = "LocationID"
    Public Const mk_sColRMPoint As String = "RMPoint"
    Public Const mk_sColRMDown As String = "RMDown"
    Public Const mk_sColRMUp As String = "RMUp"
    Public Const mk_sColRMTolerance As String = "RMTolerance"

#End Region

    ''' <summary>
    ''' NONE and NO_INPUT_TO_USE share the value of SUCCESS, so a caller cannot tell them apart from
    ''' a completed run.
    ''' </summary>
    Public Enum eRUN_OUTCOME
        SUCCESS = 765 ' run was completed
        FAILURE = 234 ' run terminated without completion
        NONE = SUCCESS ' no locations to model: nothing to do
        NO_INPUT_TO_USE = SUCCESS
    End Enum

#Region "Fields"

    Protected m_nRunID As Integer
    Protected m_nPMID As enumPMID

    Protected Shared m_DataMaster As DataMasterFSModels 'shared so the DB connection is only opened once
    Protected m_dateSimStart As DateTime
    Protected m_dateSimEnd As DateTime

    Public m_dtScenarioDetails As DataTable

    Private m_dtLocations As DataTable

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Errors are reported through ProcessException and swallowed, so an instance can exist without
    ''' a locations table.
    ''' </summary>
    Public Sub New(ByVal nRunID As Integer, ByVal dateSimStart As DateTime, ByVal dateSimEnd As DateTime,
                   ByVal nPMID As enumPMID, ByRef dtScenarioDetails As DataTable)
        Try

            m_nRunID = nRunID
            m_nPMID = nPMID

            If Not IsDBNull(dtScenarioDetails) Then m_dtScenarioDetails = dtScenarioDetails

            If m_DataMaster Is Nothing Then m_DataMaster = New DataMasterFSModels()

            m_dateSimStart = dateSimStart
            m_dateSimEnd = dateSimEnd

            ' This must come after the assignments above, because RunID and PMID read m_nRunID and
            ' m_nPMID.
            m_dtLocations = m_DataMaster.FSDataSet(RunID, PMID, mk_sTblLocations).Tables(mk_sTblLocations)

        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#Region "Properties"

    Protected ReadOnly Property DataMaster As DataMasterFSModels
        Get
            Return m_DataMaster
        End Get
    End Property

    Protected ReadOnly Property RunID As Integer
        Get
            Return m_nRunID
        End Get
    End Property

    Protected ReadOnly Property SimStart As DateTime
        Get
            Return m_dateSimStart
        End Get
    End Property

    Protected ReadOnly Property SimEnd As DateTime
        Get
            Return m_dateSimEnd
        End Get
    End Property

    ''' <summary>
    ''' Returns the enum member as its integer value.
    ''' </summary>
    Protected ReadOnly Property PMID As Integer
        Get
            Return m_nPMID
        End Get
    End Property

    Protected ReadOnly Property FSLocations() As DataTable
        Get
            Return m_dtLocations
        End Get
    End Property

#End Region

End Class
