' Loads one data instance's water-temperature records into a DataSet and exposes their date span
' and temperature units, with Fahrenheit/Celsius conversions. The constructor fetches the data
' through DataMasterPhysicalModels, reads the first and last rows of table 0 for the date and
' water-year range, then reads the instance's units record and classifies it by the letters F or
' C. The range and unit fields are set only there. Unlike Flow and Stage, no table accessors are
' offered; callers reach the tables through WaterTemperatures. Dispose releases the DataSet and
' drops the data-access object.
Option Explicit On
Imports DataMaster

Public Class WaterTemperature
    Implements IDisposable

#Region "Constants"
    ''' <summary>
    ''' Sentinel written to FirstYear and LastYear when the temperature table has no rows.
    ''' </summary>
    Public Const NO_DATA As Integer = -9999

#End Region

#Region "Variables"
    'Dispose tracker
    Private disposed As Boolean = False

    Private m_DataMaster As DataMasterPhysicalModels
    ''' <summary>
    ''' Only table 0 is read here, by ResolveAvailableTempDateRange.
    ''' </summary>
    Private dsWT As DataSet 'Single dataset for storing all the temps

    Private m_iDataInstance As Integer

    Private m_MyUnitsAre As enumTEMPERATURE_UNITS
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
    ''' A DataSet assigned here is not re-scanned for dates or units, and Dispose disposes whichever
    ''' DataSet is held.
    ''' </summary>
    Public Property WaterTemperatures() As DataSet
        Get
            Return dsWT
        End Get
        Set(ByVal value As DataSet)
            dsWT = value
        End Set
    End Property

    Public ReadOnly Property MyUnitsAre() As enumTEMPERATURE_UNITS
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
    ''' If any step throws, the remaining ones are skipped and their fields keep defaults.
    ''' </summary>
    Sub New(ByVal DataInstanceID As Integer, Optional ByVal dtStart As Date = Nothing, Optional ByVal dtEnd As Date = Nothing)
        MyBase.New()

        Try
            'Initialize
            m_DataMaster = New DataMasterPhysicalModels

            'Load Temperatures Data
            dsWT = Me.DataMaster.LoadTemperatures(DataInstanceID, dtStart, dtEnd, "DataImport_Temperature", "UniqueTempLocationIDs")

            'Resolve dates
            ResolveAvailableTempDateRange(dFirstDate, dLastDate, iFirstYear, iLastYear)

            ' Set before ResolveTempUnits, which reads it back through DataInstanceID.
            m_iDataInstance = DataInstanceID
            'Resolve units
            m_MyUnitsAre = ResolveTempUnits()

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub


#End Region

#Region "Enums"
    ''' <summary>
    ''' Only the names carry meaning in this code; the numbers are never used in arithmetic.
    ''' </summary>
    Public Enum enumTEMPERATURE_UNITS
        C_CELSIUS = 7
        F_FAHRENHEIT = 2
    End Enum

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Uses the Units column of the first row of the first returned table. If the text has neither
    ''' "F" nor "C", m stays 0, which is neither member.
    ''' </summary>
    Private Function ResolveTempUnits() As enumTEMPERATURE_UNITS
        Dim dsGetUnits As DataSet = New DataSet
        Dim m As enumTEMPERATURE_UNITS

        Try
            dsGetUnits = Me.DataMaster.ResolveTempUnits(DataInstanceID, "DataInstance_UnitsEtc")

            Dim strUnits As String = dsGetUnits.Tables(0).Rows(0).Item("Units")

            m_MyUnitsName = strUnits
            ' Tested before "C" and case-sensitive, so a text containing both letters resolves to
            ' Fahrenheit, and a lowercase "f" or "c" matches neither.
            If strUnits.Contains("F") Then
                m = enumTEMPERATURE_UNITS.F_FAHRENHEIT
            ElseIf strUnits.Contains("C") Then
                m = enumTEMPERATURE_UNITS.C_CELSIUS
            End If

            dsGetUnits = Nothing

            ResolveTempUnits = m

        Catch ex As Exception
            ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Function
    ''' <summary>
    ''' Example: (212 - 32) × 5 / 9 = 100. The / operator gives Double, which is narrowed to Single
    ''' on return.
    ''' </summary>
    Public Function FahrenheitToCELSIUS(ByVal sngDegreesF As Single) As Single

        Return (sngDegreesF - 32) * 5 / 9

    End Function
    Public Function CelsiusToFAHRENHEIT(ByVal sngDegreesC As Single) As Single

        ' 9 / 5 is floating division in VB (1.8), so 100 °C → 212 °F.
        Return (9 / 5 * sngDegreesC) + 32

    End Function

    ''' <summary>
    ''' Same approach as in Flow: row 0 and row Count - 1 of table 0 give the bounds, so they are
    ''' correct only if the rows come ordered by date.
    ''' </summary>
    Private Sub ResolveAvailableTempDateRange(ByRef dFirstDate As Date, ByRef dLastDate As Date, ByRef iFirstYear As Integer, ByRef iLastYear As Integer)
        Try
            Dim nLastRecord As Integer = dsWT.Tables(0).Rows.Count - 1
            dFirstDate = dsWT.Tables(0).Rows(0).Item("Date")
            iFirstYear = dsWT.Tables(0).Rows(0).Item("WaterYear")
            dLastDate = dsWT.Tables(0).Rows(nLastRecord).Item("Date")
            iLastYear = dsWT.Tables(0).Rows(nLastRecord).Item("WaterYear")

        Catch ex As Exception
            ' An empty table throws on Rows(0) with "There is no row at position 0."; only the
            ' years become NO_DATA, and the dates remain Date.MinValue.
            If ex.Message Like "*no row at position*" Then
                iFirstYear = WaterTemperature.NO_DATA 'No temperatures for this WaterShed
                iLastYear = WaterTemperature.NO_DATA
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
    ''' Guarded by disposed so repeat calls do nothing; the flag is set even when disposing is
    ''' False.
    ''' </summary>
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Add code here to release the unmanaged resource.
                If dsWT IsNot Nothing Then dsWT.Dispose()
                dsWT = Nothing
                m_DataMaster = Nothing

            End If
        End If
        Me.disposed = True
    End Sub

#End Region
End Class
