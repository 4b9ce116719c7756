' Loads one data instance's stage records and stage locations into a single DataSet and offers
' feet/metre conversions. The constructor fetches the data through DataMasterPhysicalModels and
' fixes the units as feet without reading a units record or a date range, so FirstDate and
' LastDate stay Date.MinValue, FirstYear and LastYear stay 0, and MyUnitsName stays Nothing. The
' conversion functions do not touch the loaded data; callers apply them to values they read from
' STTable.
Option Explicit On

Imports DataMaster

Public Class Stage
    Implements IDisposable

#Region "Constants"
    ''' <summary>
    ''' Positions inside dsST: stage rows at 0, locations at 1, matching the order of the source
    ''' names passed to LoadStage.
    ''' </summary>
    Private Const mk_nTblStage As Integer = 0
    Private Const mk_nTblLocations As Integer = 1
    Public Const NO_DATA As Integer = -9999


#End Region

#Region "Variables"
    'Dispose tracker
    Private disposed As Boolean = False

    Private m_DataMaster As DataMasterPhysicalModels
    Private dsST As DataSet 'Single dataset for storing all the stage

    Private m_iDataInstance As Integer

    Private m_MyUnitsAre As enumST_UNITS
    Private m_MyUnitsName As String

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
    ''' Replacing the DataSet here changes what STTable and Locations read; no other field is
    ''' updated.
    ''' </summary>
    Public Property ST() As DataSet
        Get
            Return dsST
        End Get
        Set(ByVal value As DataSet)
            dsST = value
        End Set
    End Property

    Public ReadOnly Property STTable() As DataTable
        Get
            Return dsST.Tables(mk_nTblStage)
        End Get
    End Property

    Public ReadOnly Property Locations() As DataTable
        Get
            Return dsST.Tables(mk_nTblLocations)
        End Get
    End Property

    Public ReadOnly Property MyUnitsAre() As enumST_UNITS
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
    ''' dtStart and dtEnd default to Date.MinValue and go straight to LoadStage. If loading throws,
    ''' the instance id and units assignments are skipped and stay 0.
    ''' </summary>
    Sub New(ByVal DataInstanceID As Integer, Optional ByVal dtStart As Date = Nothing, Optional ByVal dtEnd As Date = Nothing)
        MyBase.New()

        Try
            'Initialize
            m_DataMaster = New DataMasterPhysicalModels

            'Load STAGE Data
            dsST = Me.DataMaster.LoadStage(DataInstanceID, dtStart, dtEnd, "DataImport_Stage", "UniqueSTLocationIDs")

            m_iDataInstance = DataInstanceID

            'Stage in feet...will be converted to metric as necessary when the data is 
            'entered into the project
            m_MyUnitsAre = enumST_UNITS.ST_FEET

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Has a single member, so MyUnitsAre is ST_FEET after a successful construction.
    ''' </summary>
    Public Enum enumST_UNITS

        ST_FEET = 1
    End Enum

#Region "Methods"

    ''' <summary>
    ''' Multiplies by 0.3048 metres per foot, e.g. 10 ft → 3.048 m; the product is computed as
    ''' Double and narrowed to Single on return.
    ''' </summary>
    Public Function StageFTtoM(ByVal ST_FEET As Single) As Single
        'Convert FEET to METRES

        Return ST_FEET * 0.3048

    End Function

    ''' <summary>
    ''' Inverse of StageFTtoM: 3.048 m / 0.3048 = 10 ft, subject to Single rounding.
    ''' </summary>
    Public Function StageMtoFT(ByVal ST_METRES As Single) As Single
        'Convert METRES to FEET

        Return ST_METRES / 0.3048

    End Function


    'IDisposable

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue is the flag this path checks and sets, so a second Dispose call changes
        ' nothing.
        If Not Me.disposedValue Then
            If disposing Then

            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " Clean Up"
    ''' <summary>
    ''' Calls the Boolean overload with True, then suppresses finalization; the overload is
    ''' Protected Overridable so a subclass can add its own release logic.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region

#End Region
End Class
