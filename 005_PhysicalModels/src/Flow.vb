' Loads one data instance's flow records and flow locations into a single DataSet and exposes them
' along with their date span and flow units. The constructor does all the work: it fetches the
' data through DataMasterPhysicalModels, reads the first and last flow rows to fill the date and
' water-year fields, then reads the instance's units record to classify the data as cfs or metric.
' The date, year and unit fields are assigned only during construction, so they describe the data
' as loaded, not a DataSet later assigned through Flows. Dispose releases the DataSet and drops
' the data-access object.
Option Explicit On

Imports DataMaster


Public Class Flow
    Implements IDisposable

#Region "Constants"
    ''' <summary>
    ''' Table positions inside dsQ: flow rows at 0, locations at 1, the same order in which the
    ''' constructor passes the two source names to LoadFlows.
    ''' </summary>
    Private Const mk_nTblFlows As Integer = 0
    Private Const mk_nTblLocations As Integer = 1

    ''' <summary>
    ''' Cubic feet per second to cubic metres per second, and its reciprocal below; for example 100
    ''' cfs × 0.0283168466 = 2.83168466 m³/s, and 2.83168466 × 35.3146667 ≈ 100 cfs.
    ''' </summary>
    Public Const convertCFS_to_CMetersSec As Double = 0.0283168466
    Public Const convertCMetersSec_to_CFS As Double = 35.314666711511585

    ''' <summary>
    ''' Sentinel written to FirstYear and LastYear when the flow table has no rows.
    ''' </summary>
    Public Const NO_DATA As Integer = -9999

#End Region

#Region "Variables"
    'Dispose tracker
    Private disposed As Boolean = False

    Private m_DataMaster As DataMasterPhysicalModels
    Private dsQ As DataSet 'Single dataset for storing all the flows

    Private m_iDataInstance As Integer

    Private m_MyUnitsAre As enumFLOW_UNITS
    ''' <summary>
    ''' Raw units text from the instance's units record; MyUnitsAre is derived from it by substring
    ''' matching.
    ''' </summary>
    Private m_MyUnitsName As String

    ''' <summary>
    ''' Filled from the first and last flow rows in the order returned, so they are true bounds only
    ''' if that order is by date.
    ''' </summary>
    Private dFirstDate As Date
    Private dLastDate As Date
    Private iFirstYear As Integer
    Private iLastYear As Integer

#End Region

#Region "Properties"

    Private ReadOnly Property DataMaster() As DataMasterPhysicalModels
        Get
            Return m_DataMaster
        End Get
    End Property

    Public Property DataInstanceID() As Integer
        Get
            Return m_iDataInstance
        End Get
        Set(ByVal value As Integer)
            m_iDataInstance = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a new DataSet here does not refresh the dates, years or units, and Dispose will
    ''' dispose whichever DataSet is held at that time.
    ''' </summary>
    Public Property Flows() As DataSet
        Get
            Return dsQ
        End Get
        Set(ByVal value As DataSet)
            dsQ = value
        End Set
    End Property

    Public ReadOnly Property FlowsTable() As DataTable
        Get
            Return dsQ.Tables(mk_nTblFlows)
        End Get
    End Property

    Public ReadOnly Property Locations() As DataTable
        Get
            Return dsQ.Tables(mk_nTblLocations)
        End Get
    End Property

    Public ReadOnly Property MyUnitsAre() As enumFLOW_UNITS
        Get
            Return m_MyUnitsAre
        End Get
    End Property

    Public ReadOnly Property MyUnitsName() As String
        Get
            Return m_MyUnitsName
        End Get
    End Property

    Public ReadOnly Property FirstDate() As Date
        Get
            Return dFirstDate
        End Get
    End Property

    Public ReadOnly Property LastDate() As Date
        Get
            Return dLastDate
        End Get
    End Property

    Public ReadOnly Property FirstYear() As Integer
        Get
            Return iFirstYear
        End Get
    End Property

    Public ReadOnly Property LastYear() As Integer
        Get
            Return iLastYear
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' dtStart and dtEnd default to Date.MinValue and are passed unchanged to LoadFlows. If any
    ''' step throws, the rest are skipped and their fields keep defaults, so the instance can exist
    ''' with missing data.
    ''' </summary>
    Sub New(ByVal DataInstanceID As Integer, Optional ByVal dtStart As Date = Nothing, Optional ByVal dtEnd As Date = Nothing)
        MyBase.New()

        Try
            'Initialize
            m_DataMaster = New DataMasterPhysicalModels

            'Load FLOW Data
            dsQ = Me.DataMaster.LoadFlows(DataInstanceID, dtStart, dtEnd, "DataImport_Flow", "UniqueFlowLocationIDs")

            'Resolve dates
            ResolveAvailableFlowDateRange(dFirstDate, dLastDate, iFirstYear, iLastYear)

            ' Must run before ResolveFlowUnits, which reads the instance id back through
            ' DataInstanceID; the date-range step only needs dsQ, so it can come first.
            m_iDataInstance = DataInstanceID

            'Resolve units
            m_MyUnitsAre = ResolveFlowUnits()

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub


#End Region

#Region "Enums"
    Public Enum enumFLOW_UNITS
        CFS_IMPERIAL = 1
        M3SEC_METRIC = 2
    End Enum

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Reads the Units column of the first row of the first table returned for this instance. If
    ''' the text contains neither "cfs" nor "met", m stays 0, which matches no enumFLOW_UNITS
    ''' member.
    ''' </summary>
    Private Function ResolveFlowUnits() As enumFLOW_UNITS
        Dim dsGetUnits As DataSet = New DataSet
        Dim m As enumFLOW_UNITS

        Try

            dsGetUnits = Me.DataMaster.ResolveFlowUnits(DataInstanceID, "DataInstance_UnitsEtc")


            Dim strUnits As String = dsGetUnits.Tables(0).Rows(0).Item("Units")

            m_MyUnitsName = strUnits

            ' String.Contains is case-sensitive, so "CFS" would not match; "cfs" is tested first,
            ' so text containing both picks CFS_IMPERIAL.
            If strUnits.Contains("cfs") Then
                m = enumFLOW_UNITS.CFS_IMPERIAL
            ElseIf strUnits.Contains("met") Then
                m = enumFLOW_UNITS.M3SEC_METRIC
            End If

            dsGetUnits = Nothing

            ResolveFlowUnits = m

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Function

    ''' <summary>
    ''' Takes the Date and WaterYear of row 0 and of row Count - 1; with a single row both ends come
    ''' from that one row.
    ''' </summary>
    Private Sub ResolveAvailableFlowDateRange(ByRef dFirstDate As Date, ByRef dLastDate As Date, ByRef iFirstYear As Integer, ByRef iLastYear As Integer)
        Try
            Dim nLastRecord As Integer = dsQ.Tables(mk_nTblFlows).Rows.Count - 1

            dFirstDate = dsQ.Tables(mk_nTblFlows).Rows(0).Item("Date")
            iFirstYear = dsQ.Tables(mk_nTblFlows).Rows(0).Item("WaterYear")
            dLastDate = dsQ.Tables(mk_nTblFlows).Rows(nLastRecord).Item("Date")
            iLastYear = dsQ.Tables(mk_nTblFlows).Rows(nLastRecord).Item("WaterYear")

        Catch ex As Exception
            ' An empty table makes Rows(0) throw with ADO.NET's "There is no row at position 0."
            ' message. Only the years get NO_DATA; the dates keep Date.MinValue. The pattern is
            ' case-sensitive, so other failures go to ProcessException.
            If ex.Message Like "*no row at position*" Then
                iFirstYear = Flow.NO_DATA 'No Flow for this WaterShed
                iLastYear = Flow.NO_DATA
            Else
                ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End If

        End Try
    End Sub

#End Region


#Region "Clean Up"
    Public Sub Dispose() Implements IDisposable.Dispose
        CleanUp(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' The disposed flag makes repeat calls no-ops; it is set even when disposing is False, in
    ''' which case nothing is released.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Add code here to release the unmanaged resource.
                If dsQ IsNot Nothing Then dsQ.Dispose()
                dsQ = Nothing
                m_DataMaster = Nothing

            End If
        End If
        Me.disposed = True
    End Sub

#End Region
End Class
