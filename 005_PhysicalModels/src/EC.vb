' Loads EC readings for one data instance into a DataSet, converts them to salinity, and computes
' a daily X2 position along a route of locations, saved under a RunID. The constructor loads the
' data, works out the date and water-year span, and seeds a cache keyed by location and day with
' every measured EC value. MakeSalinitygraph builds a gap-free daily series for one location. It
' fills missing days through GetMissingEcValue, which reads the cache or estimates from another
' location by regression and caches the result. CalculateX2 combines GetX2RouteInformation and
' GetSalinity into a day-by-location salinity grid, finds where salinity crosses 2 along the
' route, and writes the rows through X2Output after deleting older rows for the RunID.
' GetAverageX2 runs CalculateX2 on first use and averages its cached output.
Imports DataMaster

Public Class EC
    Implements IDisposable

#Region "New Generated Code Template 4/22/2014 12:21:17 PM"

    ''' <summary>
    ''' Positions of tables inside dsEC: table 0 holds the readings (LocationID, Date, WaterYear,
    ''' EC_UMHOS_CM, SortOrder) and table 1 is exposed as Locations; other methods read tables 2, 3
    ''' and 4 by literal index.
    ''' </summary>
    Private Const mk_nTblEC As Integer = 0
    Private Const mk_nTblLocations As Integer = 1

    ''' <summary>
    ''' Sentinel written to FirstYear and LastYear when the EC table has no rows.
    ''' </summary>
    Public Const NO_DATA As Integer = -9999
    ''' <summary>
    ''' Default linear conversion used by ECToSalinity: salinity = INTERCEPT + EC_COFF × EC, so
    ''' 10000 gives 6.4.
    ''' </summary>
    Private Const INTERCEPT As Single = 0.0
    Private Const EC_COFF As Single = 0.00064
    Private Const MinR2 As Single = 0.6 'Minimum regression R2 value allowed to obtain and use in a calculation
    ''' <summary>
    ''' Returned by GetEcFromLocationRegression when the exponential overflows to infinity.
    ''' </summary>
    Private Const MaxEC As Single = 45000.0

    ''' <summary>
    ''' Only one unit exists, and the constructor always assigns it, so GetSalinity always takes its
    ''' conversion branch.
    ''' </summary>
    Public Enum enumEC_UNITS
        EC_UMHOS_CM = 1
    End Enum

#Region "Class Members"

    Private disposed As Boolean = False
    Private m_DataMaster As DataMasterPhysicalModels
    Private dsEC As DataSet
    Private m_iDataInstance As Integer
    Private m_iRunID As Integer
    Private m_MyUnitsAre As enumEC_UNITS
    Private m_MyUnitsName As String
    Private dFirstDate As DateTime
    Private dLastDate As DateTime
    Private iFirstYear As Integer
    Private iLastYear As Integer
    ''' <summary>
    ''' Backing store for LocationDateDictionary: key from CreateLocationDateKey, value a measured
    ''' or estimated EC; NaN entries record days where no estimate could be made, so the regression
    ''' is not repeated.
    ''' </summary>
    Private m_locationDateDictionary As Generic.Dictionary(Of String, Single)
    ''' <summary>
    ''' Stays Nothing until CalculateX2 runs; GetAverageX2 tests this to compute on demand.
    ''' </summary>
    Private dsX2 As DataSet = Nothing

#End Region

#Region "New Class Code - Constructors Destructors"
    ''' <summary>
    ''' Order matters: dsEC must be loaded before ResolveAvailableFlowDateRange and
    ''' PopulateLocationDateDictionary read it. An exception is passed to ProcessException, so the
    ''' object can be left partly initialised.
    ''' </summary>
    Public Sub New(ByVal DataInstanceID As Integer, ByVal RunID As Integer, Optional ByVal dtStart As DateTime = Nothing, Optional ByVal dtEnd As DateTime = Nothing)
        Try
            m_DataMaster = New DataMasterPhysicalModels

            dsEC = DataMaster.LoadEC(DataInstanceID, dtStart, dtEnd, "DataImport_EC", "UniqueECLocationIDs")

            ' The fields themselves are passed ByRef, so the method writes straight into them; on
            ' an empty table the dates keep their default values.
            ResolveAvailableFlowDateRange(dFirstDate, dLastDate, iFirstYear, iLastYear)
            m_iDataInstance = DataInstanceID
            m_iRunID = RunID
            m_MyUnitsAre = enumEC_UNITS.EC_UMHOS_CM
            m_locationDateDictionary = New Generic.Dictionary(Of String, Single)
            ' Dictionary.Add throws on a repeated key, so two readings for the same location and
            ' day stop construction here.
            PopulateLocationDateDictionary()
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub

#End Region

#Region "New Class Code - Public Properties"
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
    Public Property RunID() As Integer
        Get
            Return m_iRunID
        End Get
        Set(ByVal value As Integer)
            m_iRunID = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing the DataSet does not recompute the dates, years or cache, which were derived from
    ''' the one loaded at construction.
    ''' </summary>
    Public Property ECDataSet() As DataSet
        Get
            Return dsEC
        End Get
        Set(ByVal value As DataSet)
            dsEC = value
        End Set
    End Property
    ''' <summary>
    ''' Both this and Locations dereference dsEC, which CleanUp sets to Nothing.
    ''' </summary>
    Public ReadOnly Property ECTable() As DataTable
        Get
            Return dsEC.Tables(mk_nTblEC)
        End Get
    End Property
    Public ReadOnly Property Locations() As DataTable
        Get
            Return dsEC.Tables(mk_nTblLocations)
        End Get
    End Property
    Public ReadOnly Property MyUnitsAre() As enumEC_UNITS
        Get
            Return Me.m_MyUnitsAre
        End Get
    End Property
    Public ReadOnly Property MyUnitsName() As String
        Get
            Return Me.m_MyUnitsName
        End Get
    End Property
    Public ReadOnly Property FirstDate() As DateTime
        Get
            Return dFirstDate
        End Get
    End Property
    Public ReadOnly Property LastDate() As DateTime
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
    ''' <summary>
    ''' GetMissingEcValue reads and adds to whatever dictionary is assigned here.
    ''' </summary>
    Public Property LocationDateDictionary() As Generic.Dictionary(Of String, Single)
        Get
            Return m_locationDateDictionary
        End Get
        Set(ByVal value As Generic.Dictionary(Of String, Single))
            m_locationDateDictionary = value
        End Set
    End Property
#End Region

#Region "New Class Code - Public Methods"

    ''' <summary>
    ''' Uses DataTable.Compute aggregates. The year bounds come from the WaterYear column
    ''' independently of the Date bounds, so FirstYear is the smallest water year and not
    ''' necessarily the calendar year of FirstDate.
    ''' </summary>
    Private Sub ResolveAvailableFlowDateRange(ByRef dFirstDate As Date, ByRef dLastDate As Date, ByRef iFirstYear As Integer, ByRef iLastYear As Integer)
        Try
            ' Empty table: years become NO_DATA and the dates are left untouched.
            If dsEC.Tables(mk_nTblEC).Rows.Count = 0 Then
                iFirstYear = NO_DATA
                iLastYear = NO_DATA
                Return
            End If
            dFirstDate = CType(dsEC.Tables(mk_nTblEC).Compute("min(Date)", ""), Date)
            iFirstYear = CType(dsEC.Tables(mk_nTblEC).Compute("min(WaterYear)", ""), Integer)
            dLastDate = CType(dsEC.Tables(mk_nTblEC).Compute("max(Date)", ""), Date)
            iLastYear = CType(dsEC.Tables(mk_nTblEC).Compute("max(WaterYear)", ""), Integer)
        Catch ex As Exception
            ' An empty table, or an exception whose message matches this pattern, is treated as
            ' "no data". In that case the years become NO_DATA and the dates keep their incoming values.
            If ex.Message Like "*no row at position*" Then
                iFirstYear = NO_DATA
                iLastYear = NO_DATA
            Else
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Unclamped default conversion, e.g. 5000 gives 0.00064 × 5000 = 3.2; a NaN input gives NaN.
    ''' </summary>
    Public Function ECToSalinity(ByVal EC_UMHOS_CM As Single) As Single
        ECToSalinity = INTERCEPT + (EC_COFF * EC_UMHOS_CM)
        Return ECToSalinity
    End Function

    ''' <summary>
    ''' Result is always clamped to 0..35. Only the regression path divides by 1000, e.g. Intercept
    ''' 100, Coefficient 0.6 and EC 10000 give (100 + 6000) / 1000 = 6.1, while the default path
    ''' gives 6.4 for the same EC.
    ''' </summary>
    Public Function ECToSalinity(ByVal EC_UMHOS_CM As Single, ByVal location As Integer, ByVal waterType As Integer) As Single
        ' Uses the regression coefficients for the location and water year type when they are available.
        ' Otherwise, applies the default coefficient.

        Dim Salinity As Single
        Dim Coefficient As Single = EC_COFF
        Dim RegIntercept As Single = 0
        Dim dtEC As DataTable
        Dim dvEC As DataView

        dtEC = dsEC.Tables(2)

        ' Codes 1 and 5 are remapped to 2 and 4 before the lookup, so rows for codes 1 and 5 are
        ' never matched.
        If waterType = 1 Then waterType = 2 ' represents a code for equivalent conditions in the table of coefficients
        If waterType = 5 Then waterType = 4 ' represents a code for equivalent conditions in the table of coefficients

        dvEC = New DataView
        With dvEC
            .Table = dtEC
            .RowFilter = "LocationID = '" & location.ToString & _
                                "' AND WaterYearTypeID = '" & waterType.ToString & "'"
        End With

        ' Exactly one matching row is required; zero or several matches fall back to EC_COFF with
        ' RegIntercept still 0.
        If dvEC.Count = 1 Then
            Coefficient = CType(dvEC(0)("Coefficient"), Single)
            RegIntercept = CType(dvEC(0)("Intercept"), Single)

            Salinity = RegIntercept + (Coefficient * EC_UMHOS_CM)
            Salinity /= 1000
        Else
            Salinity = RegIntercept + (Coefficient * EC_UMHOS_CM)
        End If

        If Salinity > 35 Then Salinity = 35
        If Salinity < 0 Then Salinity = 0

        Return Salinity
    End Function

    ''' <summary>
    ''' Falls back to type 3 when the year is missing from table 3 or appears in more than one row.
    ''' </summary>
    Public Function GetWaterYearType(ByVal waterYear As Integer) As Integer
        Dim iWaterYearTypeID As Integer = 3
        Dim dtYrType As DataTable = dsEC.Tables(3)
        Dim dvYrType As New DataView(dtYrType, "WaterYear = '" & waterYear.ToString & "'", "WaterYear DESC", DataViewRowState.CurrentRows)
        If dvYrType.Count = 1 Then
            iWaterYearTypeID = Convert.ToInt16(dvYrType(0).Item("WaterYrTypeID"))
        End If
        Return iWaterYearTypeID
    End Function

    ''' <summary>
    ''' Returns one EC value per calendar day from dtStart to dtEnd inclusive, reading the table in
    ''' oEC (GetSalinity passes ECDataSet). arrDatesReturned2 receives the matching list of days, so
    ''' both arrays share indexes.
    ''' </summary>
    Public Function MakeSalinitygraph(ByVal iLocation As Integer, _
                                      ByVal dtStart As DateTime, _
                                      ByVal dtEnd As DateTime, _
                                      ByRef oEC As DataSet, _
                                      ByRef arrDatesReturned2 As Date()) As Single()

        Dim arrEC As Single() = Nothing
        Dim arrECReturned As Single() = Nothing
        Dim arrDatesReturned1 As Date()
        Dim DataRows As DataRow()
        Dim dr As DataRow
        Dim intIndex, intLenEC As Integer
        Dim intIndex1 As Integer

        Try
            ' Dates are written with InvariantInfo inside # delimiters so DataTable expressions
            ' parse them the same way under any culture.
            Dim strSelect As String = "LocationID = '" & iLocation.ToString & _
                                      "' AND Date >= #" & dtStart.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & _
                                      "# AND Date <= #" & dtEnd.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "#"
            ' When several rows share a date, the first in SortOrder wins, because the matching
            ' loop below exits on the first equal date.
            DataRows = oEC.Tables(0).Select(strSelect, "SortOrder ASC")

            arrEC = New Single(DataRows.Length - 1) {}
            arrDatesReturned1 = New Date(DataRows.Length - 1) {}

            intIndex = 0
            For Each dr In DataRows
                arrEC(intIndex) = Convert.ToSingle(dr.Item("EC_UMHOS_CM"))
                arrDatesReturned1(intIndex) = Convert.ToDateTime(dr.Item("Date"))
                intIndex += +1
            Next

            ' Inclusive day count: 1 Jan to 3 Jan gives DateDiff 2, plus 1 = 3 slots.
            intLenEC = Convert.ToInt16(DateDiff(DateInterval.Day, dtStart, dtEnd)) + 1
            arrECReturned = New Single(intLenEC - 1) {}

            arrDatesReturned2 = New Date(intLenEC - 1) {}
            ' NaN marks a day with no reading so the fill pass can detect it.
            For intIndex = 0 To intLenEC - 1
                arrECReturned(intIndex) = Single.NaN
                arrDatesReturned2(intIndex) = DateAdd(DateInterval.Day, intIndex, dtStart)
            Next

            ' Each day is compared with every reading (days × readings); a match needs exact
            ' DateTime equality, time of day included.
            For intIndex = 0 To intLenEC - 1
                For intIndex1 = 0 To arrDatesReturned1.Length - 1
                    If arrDatesReturned2(intIndex) = arrDatesReturned1(intIndex1) Then
                        arrECReturned(intIndex) = arrEC(intIndex1)
                        Exit For
                    End If
                Next
                'fill all remaining missing EC values
                If Single.IsNaN(arrECReturned(intIndex)) Then
                    ' Missing days go through the cache or the regression, so a day can still end
                    ' up NaN when no other location helps.
                    arrECReturned(intIndex) = GetMissingEcValue(iLocation, arrDatesReturned2(intIndex))
                End If
            Next
            Return arrECReturned
        Catch ex As Exception
            ' On failure the caller receives Nothing rather than an empty array.
            arrEC = Nothing
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            Return arrEC
        End Try

    End Function

    ''' <summary>
    ''' Tries regressions that predict this location from another location. It takes candidate X
    ''' locations in descending AdjR2, uses the first with a reading on Day, and returns NaN when
    ''' none qualifies.
    ''' </summary>
    Public Function GetEcFromLocationRegression(ByVal LocationId As Integer, ByVal Day As DateTime) As Single

        ' To create an equivalent EC from another location, the EC values used at that location
        ' are assumed to occur at the same time.

        Dim dvRegression As DataView
        Dim dvEcDay As DataView
        Dim drvRegression As DataRowView
        Dim iXLocationID As Integer
        Dim dEcFromRegression As Single
        ' This local shadows the class constant, so regressions here need AdjR2 above 0.8.
        Dim MinR2 As Single = 0.8
        Dim RegIntercept As Single
        Dim Coeff1 As Single
        Dim YEc_UMHOS_CM As Single
        Dim Coeff2 As Single

        'Get the regressions where the y location is the same as LocationID
        'and AdjR2 is > MinR2
        dvRegression = New DataView(dsEC.Tables(4), "YLocationID = '" & LocationId.ToString & _
                                    "' AND AdjR2 > '" & MinR2.ToString & "'", "AdjR2 DESC", DataViewRowState.CurrentRows)

        'Go through the X locations in order of max AdjR2
        For Each drvRegression In dvRegression

            ' The regression input comes from this X location, not from LocationId.
            iXLocationID = CType(drvRegression("XLocationID"), Integer)
            'Find the EC at the x location on the desired day
            dvEcDay = New DataView(dsEC.Tables(0), "LocationID = '" & iXLocationID.ToString & _
                                                     "' AND Date = '" & Day.ToString & "'", "Date DESC", DataViewRowState.CurrentRows)

            If dvEcDay.Count > 0 Then

                ' Despite its name, this holds the reading at the X location.
                YEc_UMHOS_CM = CType(dvEcDay.Item(0)("EC_UMHOS_CM"), Single)

                RegIntercept = Convert.ToSingle(drvRegression("Intercept"))
                Coeff1 = Convert.ToSingle(drvRegression("x1Coefficient"))
                Coeff2 = Convert.ToSingle(drvRegression("x2Coefficient"))

                'EC= EXP( A + (Coeff1*@ln(YEC)) + (Cooeff2@^2(@Ln(YEC)) )
                dEcFromRegression = CType((RegIntercept + (Coeff1 * Math.Log(YEc_UMHOS_CM)) + (Coeff2 * (Math.Log(YEc_UMHOS_CM)) ^ 2)), Single)
                ' Back-transform from log space, e.g. Intercept 1, Coeff1 0.9, Coeff2 0 and a
                ' reading of 1000: 1 + 0.9 × ln 1000 ≈ 7.217, and exp(7.217) ≈ 1362.
                dEcFromRegression = CType(Math.Exp(dEcFromRegression), Single)
                If dEcFromRegression < 0 Then
                    dEcFromRegression = 0
                ElseIf Single.IsPositiveInfinity(dEcFromRegression) Then
                    Return MaxEC
                End If
                Return dEcFromRegression
            End If 'Found X location EC on day
        Next
        Return Single.NaN
    End Function

    ''' <summary>
    ''' Builds keys such as "Loc12Day" plus the day's ToString text; both the seeding and the lookup
    ''' use this one builder, so their keys agree.
    ''' </summary>
    Private Function CreateLocationDateKey(ByVal LocationID As Integer, ByVal Day As DateTime) As Object
        Dim strKey As String = "Loc" & LocationID.ToString & "Day" & Day.ToString
        Return strKey
    End Function
    ''' <summary>
    ''' Measured values were seeded by the constructor, so a cache hit can be a real reading as well
    ''' as an earlier estimate.
    ''' </summary>
    Public Function GetMissingEcValue(ByVal LocationId As Integer, ByVal Day As DateTime) As Single
        Dim strKey As String = CType(CreateLocationDateKey(LocationId, Day), String)
        Dim dECFromElsewhere As Single = Single.NaN
        If Me.LocationDateDictionary.TryGetValue(strKey, dECFromElsewhere) Then
            'value already known or previously estimated
            Return dECFromElsewhere
        End If
        'Get the EC from another location on same day via regression
        dECFromElsewhere = GetEcFromLocationRegression(LocationId, Day)
        ' The key was just reported missing by TryGetValue, so Add cannot collide; NaN results are
        ' stored too.
        Me.LocationDateDictionary.Add(strKey, dECFromElsewhere)
        Return dECFromElsewhere
    End Function
    ''' <summary>
    ''' Called once from the constructor, before any estimate is added, so every measured reading is
    ''' in the cache ahead of the regression fallback.
    ''' </summary>
    Private Sub PopulateLocationDateDictionary()
        Dim Row As DataRow
        For Each Row In dsEC.Tables(0).Rows
            Dim iLocationId As Integer = CType(Row("LocationID"), Integer)
            Dim dtDay As Date = CType(Row("Date"), Date)
            Dim ECvalue As Single = CType(Row("EC_UMHOS_CM"), Single)
            Dim strKey As String = CType(CreateLocationDateKey(iLocationId, dtDay), String)
            Me.LocationDateDictionary.Add(strKey, ECvalue)
        Next
    End Sub
    ''' <summary>
    ''' Averages X2 only when every day from StartDate to EndDate has a non-null X2 row; any gap
    ''' returns NaN, e.g. 1–10 Jan needs exactly 10 rows.
    ''' </summary>
    Public Function GetAverageX2(ByVal StartDate As Date, ByVal EndDate As Date) As Single
        'Get the X2 average for a specified set of dates

        Dim sX2 As Double
        Dim iRows As Integer = 0
        Dim dvX2 As DataView
        Dim strSelect As String

        ' On first use the full FirstDate–LastDate series is computed and written to the database.
        If dsX2 Is Nothing Then CalculateX2()

        iRows = Convert.ToInt16(DateDiff(DateInterval.Day, StartDate, EndDate)) + 1
        strSelect = "Date >= #" & StartDate.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & _
                     "# AND Date <= #" & EndDate.ToString(System.Globalization.DateTimeFormatInfo.InvariantInfo) & "# AND X2 IS NOT NULL"
        dvX2 = New DataView(dsX2.Tables(0), strSelect, "Date ASC", DataViewRowState.CurrentRows)
        ' A count short of the inclusive day total means at least one day lacks X2.
        If dvX2.Count = iRows Then
            sX2 = CType(dsX2.Tables(0).Compute("Avg(X2)", strSelect), Double)
        Else
            sX2 = Double.NaN
        End If
        Return CType(sX2, Single)
    End Function
    ''' <summary>
    ''' For every day between FirstDate and LastDate, it scans the route's salinities, interpolates
    ''' the river position where salinity falls to 2, and buffers one output row. The rows are then
    ''' written in a single save.
    ''' </summary>
    Public Sub CalculateX2()
        Dim arrDates As Date() = Nothing
        Dim arrLocationID As Integer() = Nothing
        Dim arrRKI As Single()
        Dim iRows As Integer = 0
        Dim fX2 As Single = 0.0
        Dim f_thisRowExclMiss As Single = 0.0
        Dim fRightSalinity As Single = 0.0
        Dim out As X2Output
        Dim arrSalinity As Single(,)
        Dim fLeftRKI As Single = 0.0
        Dim fLeftSalinity As Single = 0.0
        Dim fRightRKI As Single
        arrRKI = Nothing
        Dim X2() As Single
        Dim iRow As Integer
        Dim fsOutX2 As FSOut_X2
        Dim CalcDate As Date
        Dim iOutIndex As Integer
        Dim iLeftIndex As Integer
        Dim iRightIndex As Integer
        Dim fInLoopSalinity As Single

        out = New X2Output(Me.DataMaster)

        GetX2RouteInformation(arrLocationID, arrRKI) 'RKI is River Kilometer
        ' arrDates is overwritten for each route location, and every pass produces the same list
        ' of days starting at FirstDate.
        arrSalinity = GetSalinity(FirstDate, LastDate, arrLocationID, arrDates)

        ' Rows already stored for this RunID are deleted before the new values are written, so a
        ' rerun replaces them instead of adding to them.
        Me.DataMaster.X2Delete(Me.RunID) 'Remove any previous values with this same RunID

        ' Same inclusive day count as GetSalinity, so the row indexes line up with arrSalinity and
        ' arrDates.
        iRows = Convert.ToInt16(DateDiff(DateInterval.Day, FirstDate, LastDate)) + 1
        ReDim X2(0 To iRows - 1)

        For iRow = 0 To iRows - 1

            iLeftIndex = 0
            iRightIndex = 0

            ' When the first or last route location has no salinity that day, every output field
            ' becomes NaN and is later stored as null.
            If Double.IsNaN(arrSalinity(iRow, 0)) Or Double.IsNaN(arrSalinity(iRow, arrLocationID.Length - 1)) Then
                fX2 = Single.NaN
                fLeftRKI = Single.NaN
                fLeftSalinity = Single.NaN
                fRightRKI = Single.NaN
                fRightSalinity = Single.NaN
            Else
                ' Walks the route in array order, skipping NaN and non-positive values. Values of
                ' 2 or more move the left index forward; the first value below 2 sets the right
                ' index and ends the scan. If every value is 2 or more, the right index ends on
                ' the last location.
                For iOutIndex = 0 To arrLocationID.Length - 1
                    fInLoopSalinity = arrSalinity(iRow, iOutIndex)
                    If Not Single.IsNaN(fInLoopSalinity) And fInLoopSalinity > 0 Then
                        If fInLoopSalinity < 2 Then
                            iRightIndex = iOutIndex
                            Exit For
                        Else
                            iLeftIndex = iOutIndex
                            If iOutIndex = arrLocationID.Length - 1 Then
                                iRightIndex = iOutIndex
                            End If
                        End If
                    End If
                Next

                fLeftRKI = arrRKI(iLeftIndex)
                fLeftSalinity = arrSalinity(iRow, iLeftIndex)
                fRightRKI = arrRKI(iRightIndex)
                fRightSalinity = arrSalinity(iRow, iRightIndex)

                ' Interpolates only when left salinity ≥ 2 ≥ right salinity, e.g. left RKI 60 at 4
                ' and right RKI 70 at 1 give 60 + 10 × (4 − 2) / (4 − 1) ≈ 66.67; otherwise X2 is
                ' the left RKI, as when the first usable value is already below 2.
                If fLeftSalinity < 2 Or fRightSalinity > 2 Then
                    fX2 = fLeftRKI 'Default to left index
                Else
                    fX2 = fLeftRKI + (fRightRKI - fLeftRKI) * (fLeftSalinity - 2) / (fLeftSalinity - fRightSalinity)
                End If
            End If

            X2(iRow) = fX2

            CalcDate = arrDates(iRow)
            ' One structure is reused for every row, and each field is reassigned on every pass,
            ' so no value carries over from the previous day.
            fsOutX2.RunID = Me.RunID
            fsOutX2.Date = arrDates(iRow)

            ' NaN becomes an empty nullable, which X2Output.Add stores as DBNull.
            If Single.IsNaN(X2(iRow)) Then
                fsOutX2.X2 = Nothing
            Else
                fsOutX2.X2 = X2(iRow)
            End If

            If Single.IsNaN(fLeftRKI) Then
                fsOutX2.FromRKI = Nothing
            Else
                fsOutX2.FromRKI = fLeftRKI
            End If

            If Single.IsNaN(fLeftSalinity) Then
                fsOutX2.FromSalinity = Nothing
            Else
                fsOutX2.FromSalinity = fLeftSalinity
            End If

            If Single.IsNaN(fRightRKI) Then
                fsOutX2.ToRKI = Nothing
            Else
                fsOutX2.ToRKI = fRightRKI
            End If

            If Single.IsNaN(fRightSalinity) Then
                fsOutX2.ToSalinity = Nothing
            Else
                fsOutX2.ToSalinity = fRightSalinity
            End If

            out.Add(fsOutX2)

        Next

        ' dsX2 is kept in memory before the write, and a failed write raises an error here.
        dsX2 = out.DataSet
        ' dsX2 is assigned first, so GetAverageX2 will not call CalculateX2 again even when the
        ' save fails.
        If out.WriteToDB() = Global.DataMaster.DataMaster.enumOutputWriteStatus.FAILURE Then
            Throw New InvalidOperationException("X2 output could not be saved for RunID " & Me.RunID.ToString & ".")
        End If
    End Sub
    ''' <summary>
    ''' One output row per day; empty nullable fields are written as DBNull.
    ''' </summary>
    Public Structure FSOut_X2
        Public RunID As Integer
        Public [Date] As DateTime
        Public X2 As Single?
        Public FromRKI As Single?
        Public FromSalinity As Single?
        Public ToRKI As Single?
        Public ToSalinity As Single?
    End Structure
    ''' <summary>
    ''' Buffers output rows in a DataSet whose layout comes from GetX2OutputDSstructure, then saves
    ''' them all in one SaveX2Output call.
    ''' </summary>
    Private Class X2Output
        Private m_DM As DataMasterPhysicalModels
        Private m_dsX2 As DataSet

        Public Sub New(ByRef myDM As DataMasterPhysicalModels)
            Try
                m_DM = myDM
                ' Here DataMaster is this class's own property returning m_DM, so it depends on
                ' the assignment on the line before.
                m_dsX2 = DataMaster.GetX2OutputDSstructure("FSOut_X2")
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub
        Public ReadOnly Property DataMaster() As DataMasterPhysicalModels
            Get
                Return m_DM
            End Get
        End Property
        Public ReadOnly Property DataSet() As DataSet
            Get
                Return m_dsX2
            End Get
        End Property
        Public Sub Add(ByVal outItem As FSOut_X2)
            Try
                Dim row As DataRow
                row = m_dsX2.Tables(0).NewRow()
                row("RunID") = outItem.RunID
                row("Date") = outItem.Date
                If outItem.X2.HasValue Then
                    row("X2") = outItem.X2
                Else
                    row("X2") = DBNull.Value
                End If
                If outItem.FromRKI.HasValue Then
                    row("FromRKI") = outItem.FromRKI
                Else
                    row("FromRKI") = DBNull.Value
                End If
                If outItem.FromSalinity.HasValue Then
                    row("FromSalinity") = outItem.FromSalinity
                Else
                    row("FromSalinity") = DBNull.Value
                End If
                If outItem.ToRKI.HasValue Then
                    row("ToRKI") = outItem.ToRKI
                Else
                    row("ToRKI") = DBNull.Value
                End If
                If outItem.ToSalinity.HasValue Then
                    row("ToSalinity") = outItem.ToSalinity
                Else
                    row("ToSalinity") = DBNull.Value
                End If
                m_dsX2.Tables(0).Rows.Add(row)

            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End Try
        End Sub
        Public Function WriteToDB() As Global.DataMaster.DataMaster.enumOutputWriteStatus
            Try
                ' Any exception during the save is logged and reported as FAILURE, which
                ' CalculateX2 turns into an InvalidOperationException.
                WriteToDB = Global.DataMaster.DataMaster.enumOutputWriteStatus.FAILURE
                WriteToDB = m_DM.SaveX2Output(m_dsX2)
            Catch ex As Exception
                MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
                Return Global.DataMaster.DataMaster.enumOutputWriteStatus.FAILURE
            End Try

        End Function
    End Class
    ''' <summary>
    ''' Fills two parallel arrays in the row order returned by GetX2Route. CalculateX2 scans in that
    ''' order, so this row order sets the direction of its search. An empty route yields zero-length
    ''' arrays.
    ''' </summary>
    Private Sub GetX2RouteInformation(ByRef arrLocationID As Integer(), ByRef arrRKI As Single())
        Dim iCount As Integer
        Dim dsXLocRki As DataSet
        Dim dr As DataRow
        Dim i As Integer

        Try
            dsXLocRki = DataMaster.GetX2Route()
            iCount = dsXLocRki.Tables(0).Rows.Count
            ReDim arrLocationID(0 To iCount - 1)
            ReDim arrRKI(0 To iCount - 1)

            For i = 0 To dsXLocRki.Tables(0).Rows.Count - 1
                dr = dsXLocRki.Tables(0).Rows(i)
                arrLocationID(i) = Convert.ToInt32(dr("LocationID"))
                arrRKI(i) = Convert.ToSingle(dr("RKI"))
            Next
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a days × route-locations grid of salinity, with row 0 at FirstDate and column i
    ''' matching arrLocationID(i). arrDatesReturned ends up holding the day list from the last
    ''' MakeSalinitygraph call.
    ''' </summary>
    Private Function GetSalinity(ByVal FirstDate As Date, _
                                 ByVal LastDate As Date, _
                                 ByVal arrLocationID As Integer(), _
                                 ByRef arrDatesReturned As Date()) As Single(,)
        Try
            Dim arrSALReturned(,) As Single = Nothing
            Dim arrSal As Single() = Nothing
            Dim indexSal As Integer = 0
            Dim lenOfArrDates As Integer = 0
            Dim index As Integer
            Dim idx As Integer
            lenOfArrDates = Convert.ToInt16(DateDiff(DateInterval.Day, FirstDate, LastDate)) + 1
            arrSALReturned = New Single(lenOfArrDates - 1, arrLocationID.Length - 1) {}

            For index = 0 To arrLocationID.Length - 1
                indexSal = arrLocationID(index)
                arrSal = MakeSalinitygraph(indexSal, FirstDate, LastDate, Me.ECDataSet, arrDatesReturned)
                For idx = 0 To arrSal.Length - 1
                    If Me.MyUnitsAre = enumEC_UNITS.EC_UMHOS_CM Then
                        ' Uses the unclamped default conversion, so NaN days stay NaN for the
                        ' checks in CalculateX2.
                        arrSALReturned(idx, index) = ECToSalinity(arrSal(idx)) 'Could improve upon by using regression
                    Else
                        arrSALReturned(idx, index) = arrSal(idx)
                    End If
                Next
            Next
            Return arrSALReturned
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            Return Nothing
        End Try
    End Function
#End Region

#Region "IDisposable Implementation"
    ''' <summary>
    ''' Releases the loaded DataSet and drops the DataMaster reference; the object cannot compute
    ''' further afterwards.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        CleanUp(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Sub CleanUp(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                If dsEC IsNot Nothing Then dsEC.Dispose()
                dsEC = Nothing
                m_DataMaster = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later Dispose call skips the release.
        Me.disposed = True
    End Sub
#End Region

#End Region

End Class
