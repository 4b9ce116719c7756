' Wraps one SQL Server connection for the rest of the program. The parameterized constructor
' builds or accepts a connection string, opens it, and reads the database's schema version, data
' version and minimum executable version; IsCompatible later checks these against the running
' assembly. Every data method runs on m_DBServer: it reopens the connection when closed, builds a
' command from a type and text, turns a "name^value|name^value" string into SqlParameters, and
' runs it. CreateDataSet and MakeDataTable close the connection when done, GetReadOnlySQLDR hands
' closing to the reader, and the three Do* methods keep it open between commands of a caller's
' transaction until the last one commits. Errors caught in the class go to
' MUtilitiesGeneral.ProcessException.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class CDT

    ''' <summary>
    ''' Backed by Integer, so True converts to -1 and False to 0; the constructor's Optional
    ''' AuthType default of True therefore selects WinIntegratedSecurity.
    ''' </summary>
    Public Enum enumSQLConnectionType
        WinIntegratedSecurity = True
        StandardLogin = False
    End Enum

    ''' <summary>
    ''' Picks how the constructor gets its connection string: NO_PassInfoDynamic assembles one from
    ''' the separate arguments, and YES_HaveCompletedString uses sPreBuiltConnString as given.
    ''' </summary>
    Public Enum enumSQLConnectionForced
        NO_PassInfoDynamic = 9
        YES_HaveCompletedString = 99
    End Enum

#Region " -=Private=-"

    ''' <summary>
    ''' Minimum schema version the database must report; IsCompatible returns 1 when
    ''' m_nVersionSchema is below it.
    ''' </summary>
    Private Const mk_nVersionSchemaRequired As Integer = 8

    ''' <summary>
    ''' Shared by every data method. It stays Nothing after the parameterless constructor or a
    ''' failed Open, and the data methods read its State before anything else.
    ''' </summary>
    Private m_DBServer As SqlConnection
    ''' <summary>
    ''' Kept so ReEstablishSQLConnection can open a new connection; the constructor sets it only
    ''' after Open succeeds.
    ''' </summary>
    Private m_ConnectionString As String

    ''' <summary>
    ''' Stays 0 unless the constructor reads the version procedures, so after the parameterless
    ''' constructor IsCompatible reports 1 (8 &gt; 0).
    ''' </summary>
    Private m_nVersionSchema As Integer = 0
    Private m_nVersionData As Integer = 0
    ''' <summary>
    ''' The defaults of 1.0.18 apply only until the constructor replaces them with the BinaryMajor,
    ''' BinaryMinor and BinaryBuild columns.
    ''' </summary>
    Private m_nEXEVersionMajorRequired As Integer = 1
    Private m_nEXEVersionMinorRequired As Integer = 0
    Private m_nEXEVersionBuildRequired As Integer = 18

#End Region
    ''' <summary>
    ''' For a ConnString value other than the two enum members, sConnString stays Nothing and the
    ''' connection gets no string. Failures from Open or from the version reads are caught below, so
    ''' the object is still created, and any field not yet reached keeps its default.
    ''' </summary>
    Sub New(ByVal ConnString As enumSQLConnectionForced, _
            Optional ByVal sPreBuiltConnString As String = "", _
                Optional ByVal AuthType As enumSQLConnectionType = True, _
                    Optional ByVal sDBName As String = "", _
                        Optional ByVal sUserName As String = "", _
                            Optional ByVal sPassword As String = "", _
                                Optional ByVal sServer As String = "", _
                                    Optional ByVal sIntegratedSecurity As String = "SSPI", _
                                        Optional ByVal sPersistSecurityInfo As String = "False")

        Dim conserver As SqlConnection
        Dim sConnString As String = Nothing
        If (ConnString = enumSQLConnectionForced.NO_PassInfoDynamic) Then
            If (AuthType = enumSQLConnectionType.WinIntegratedSecurity) Then

                ' Server and database are trimmed, integrated security is SSPI, and Persist
                ' Security Info takes sPersistSecurityInfo untrimmed. For example, sServer " SRV "
                ' and sDBName "Main" give "Server=SRV;database=Main;integrated
                ' security=SSPI;Persist Security Info=False;Max Pool Size=400; Min Pool Size=25".
                sConnString = "Server=" & Trim(sServer) & ";" & _
                                "database=" & Trim(sDBName) & ";" & _
                                    "integrated security=" & Trim("SSPI") & ";" & _
                                        "Persist Security Info=" & sPersistSecurityInfo & ";" & _
                                            "Max Pool Size=400; Min Pool Size=25"
            Else

                ' Standard login puts the trimmed user and password in the string itself, with the
                ' same pool sizes.
                sConnString = "Server=" & Trim(sServer) & ";" & _
                                "database=" & Trim(sDBName) & ";" & _
                                    "user ID=" & Trim(sUserName) & ";" & _
                                        "password=" & Trim(sPassword) & ";" & _
                                            "Max Pool Size=400; Min Pool Size=25"
            End If
        ElseIf (ConnString = enumSQLConnectionForced.YES_HaveCompletedString) Then
            ' The prebuilt string is used verbatim, pool settings included or not.
            sConnString = sPreBuiltConnString
        End If

        conserver = New SqlConnection(sConnString)
        Try
            ' Open is inside the Try, so a bad server or login goes to ProcessException and leaves
            ' m_DBServer and m_ConnectionString unset.
            conserver.Open()
            ' m_DBServer must be assigned before CreateDataSet below, which runs on it.
            ' CreateDataSet also closes the connection in its Finally, so the constructor leaves
            ' it closed and later methods reopen it.
            m_DBServer = conserver
            m_ConnectionString = sConnString
            Dim dsPI As DataSet
            Dim drWork As DataRow
            Dim sSQL As String = "spUIVersionSchemaGet"

            dsPI = CreateDataSet(CommandType.StoredProcedure, sSQL, "VersionSchema")
            ' Only the first row is read. An empty result raises IndexOutOfRangeException, which
            ' the Catch below takes, leaving the version fields at their defaults.
            drWork = dsPI.Tables(0).Rows(0)
            m_nVersionSchema = Convert.ToInt32(IIf(drWork("Version") Is DBNull.Value, 0, drWork("Version")))

            ' All three tests look at the Version column, so each binary value becomes 0 when
            ' Version is DBNull. IIf evaluates both branches, so the Binary columns are read in
            ' either case.
            m_nEXEVersionMajorRequired = Convert.ToInt32(IIf(drWork("Version") Is DBNull.Value, 0, drWork("BinaryMajor")))
            m_nEXEVersionMinorRequired = Convert.ToInt32(IIf(drWork("Version") Is DBNull.Value, 0, drWork("BinaryMinor")))
            m_nEXEVersionBuildRequired = Convert.ToInt32(IIf(drWork("Version") Is DBNull.Value, 0, drWork("BinaryBuild")))

            sSQL = "spUIVersionDataGet"
            ' A second procedure supplies the data version, read the same way from its first row.
            dsPI = CreateDataSet(CommandType.StoredProcedure, sSQL, "VersionData")
            drWork = dsPI.Tables(0).Rows(0)
            m_nVersionData = Convert.ToInt32(IIf(drWork("Version") Is DBNull.Value, 0, drWork("Version")))

        Catch ex As Exception
            ' Inside a constructor GetCurrentMethod reports the name .ctor, and that is what
            ' ProcessException receives.
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                                    Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Sub

    ''' <summary>
    ''' Leaves m_DBServer Nothing. Set ConnectionString and call ReEstablishSQLConnection before any
    ''' data method; otherwise reading m_DBServer.State fails.
    ''' </summary>
    Public Sub New()
    End Sub

#Region " -=Public=-"

    ''' <summary>
    ''' This is the same object the Do* methods run their commands on, so a SqlTransaction passed to
    ''' them as trnName has to be begun on this connection.
    ''' </summary>
    Public ReadOnly Property DBServer() As SqlConnection
        Get
            Return m_DBServer
        End Get
    End Property

    ''' <summary>
    ''' Setting it does not affect the current m_DBServer; only ReEstablishSQLConnection reads it.
    ''' </summary>
    Public Property ConnectionString() As String

        Get
            Return m_ConnectionString
        End Get
        Set(ByVal Value As String)
            m_ConnectionString = Value
        End Set
    End Property

    Public ReadOnly Property VersionSchema() As Integer
        Get
            Return m_nVersionSchema
        End Get
    End Property

    Public ReadOnly Property VersionSchemaRequired() As Integer
        Get
            Return mk_nVersionSchemaRequired
        End Get
    End Property

    Public ReadOnly Property VersionData() As Integer
        Get
            Return m_nVersionData
        End Get
    End Property
    ''' <summary>
    ''' Set from BinaryMajor and compared in IsCompatible with My.Application.Info.Version.Major,
    ''' then Minor and Build.
    ''' </summary>
    Public ReadOnly Property EXEVersionMajorRequired() As Integer
        Get
            Return m_nEXEVersionMajorRequired
        End Get
    End Property
    Public ReadOnly Property EXEVersionMinorRequired() As Integer
        Get
            Return m_nEXEVersionMinorRequired
        End Get
    End Property
    Public ReadOnly Property EXEVersionBuildRequired() As Integer
        Get
            Return m_nEXEVersionBuildRequired
        End Get
    End Property

    ''' <summary>
    ''' Reports through nCompatible: 1 when the database schema is older than
    ''' mk_nVersionSchemaRequired, -1 when the running assembly is older than the required
    ''' major.minor.build, and 0 with True otherwise. The schema test comes first, so an old schema
    ''' yields 1 even when the executable is also too old.
    ''' </summary>
    Public Function IsCompatible(ByRef nCompatible As Integer) As Boolean

        If (mk_nVersionSchemaRequired > m_nVersionSchema) Then
            nCompatible = 1
            Return False
        End If
        ' Versions compare field by field, and a lower field counts only when the higher ones are
        ' equal. With 1.0.18 required, assembly 1.0.17 fails on build, 1.1.0 passes because its
        ' minor is larger, and 2.0.0 passes on major alone.
        If (m_nEXEVersionMajorRequired > My.Application.Info.Version.Major) Then
            nCompatible = -1
            Return False
        Else
            If (m_nEXEVersionMajorRequired = My.Application.Info.Version.Major) Then
                If (m_nEXEVersionMinorRequired > My.Application.Info.Version.Minor) Then
                    nCompatible = -1
                    Return False
                Else
                    If (m_nEXEVersionMinorRequired = My.Application.Info.Version.Minor) Then
                        If (m_nEXEVersionBuildRequired > My.Application.Info.Version.Build) Then
                            nCompatible = -1
                            Return False
                        End If
                    End If
                End If
            End If
        End If
        nCompatible = 0
        Return True
    End Function
    ''' <summary>
    ''' Builds a fresh connection from ConnectionString and puts it in m_DBServer only after Open
    ''' succeeds, leaving it open for the next data method. On failure m_DBServer keeps its previous
    ''' value.
    ''' </summary>
    Public Sub ReEstablishSQLConnection()

        Dim conserver As SqlConnection
        conserver = New SqlConnection(ConnectionString)
        Try
            conserver.Open()
            m_DBServer = conserver
        Catch ex As Exception
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                                        Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
        End Try

    End Sub
    '*
    '*      For direct record collections implementation only
    '*      Usage: best for lovely combo-boxes that look up xref ID names
    '*      Returns: loaded "Readonly" SQLDataReader object 
    '*
    Public Function GetReadOnlySQLDR(ByVal iCommandType As CommandType, _
                        ByVal sSQLdef As String, _
                            Optional ByVal sParamList As String = "") As SqlDataReader

        ' Returns an open reader bound to m_DBServer. The caller closes the reader to release the
        ' connection, and until then that shared connection is occupied by the reader.
        Dim cmd_default As New SqlCommand
        ' Reopens the shared connection, which the previous CreateDataSet, MakeDataTable or
        ' non-transaction Do* call left closed.
        If (m_DBServer.State = ConnectionState.Closed) Then
            m_DBServer.Open()
        End If
        cmd_default = m_DBServer.CreateCommand
        ' The timeout is in seconds, so 900 is fifteen minutes.
        cmd_default.CommandTimeout = 900
        cmd_default.CommandType = iCommandType
        cmd_default.CommandText = sSQLdef
        '
        'check for unsupported use
        If (cmd_default.CommandType = CommandType.TableDirect) Then
            Throw New System.Exception("TableDirect not a valid SQL2K command type")
        End If
        '
        'execute the command
        Dim bReaderReturned As Boolean = False
        ' Finally runs even after a Return. bReaderReturned is set just before each Return, and
        ' that is what keeps the connection open for the reader.
        Try
            ' Entries are split on "|" and each entry on "^" into a name and a value. For
            ' "@ID^42|@Active^ True", @ID goes in as the string "42" and @Active as "1". An entry
            ' with an empty name is skipped. An entry without "^" has no element 1 and raises
            ' IndexOutOfRangeException, which the SqlException Catch does not take.
            If (Len(Trim(sParamList)) <> 0) Then
                Dim objParamList As Object, objParamSet As Object, dtDate As Date
                objParamList = Split(sParamList, "|", , CompareMethod.Binary)
                For Each objParamSet In objParamList
                    Dim sRecList() As String = Split(CType(objParamSet, String), "^", , CompareMethod.Binary)
                    If (Len(sRecList(0)) > 0) Then
                        ' A value IsDate accepts goes in as a Date only when it is longer than
                        ' four characters, so a short string such as "1/2" stays a string.
                        If (IsDate(sRecList(1)) And (Len(sRecList(1)) > 4)) Then
                            dtDate = CDate(sRecList(1))
                            cmd_default.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                        Else
                            ' IsBool rewrites the element through ByRef. A trimmed value equal
                            ' to "True" or "False" becomes "True" or "False" and then "1" or
                            ' "0".
                            If (IsBool(sRecList(1))) Then
                                If (sRecList(1) = "True") Then
                                    sRecList(1) = "1"
                                ElseIf (sRecList(1) = "False") Then
                                    sRecList(1) = "0"
                                End If
                                cmd_default.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                            Else
                                cmd_default.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                            End If
                        End If
                    End If
                Next
            End If
            Dim dr_result As SqlDataReader = cmd_default.ExecuteReader(CommandBehavior.CloseConnection)
            bReaderReturned = True
            Return dr_result
        Catch ex As SqlException
            ' For SQL error number 8146, the command is rebuilt with the same type, text and
            ' timeout but none of the parsed parameters, and run once. An error from the retry is
            ' not caught here.
            If (ex.Number = 8146) Then
                Dim cmd_nocursor_default As New SqlCommand
                cmd_nocursor_default = m_DBServer.CreateCommand
                cmd_nocursor_default.CommandTimeout = 900
                cmd_nocursor_default.CommandType = iCommandType
                cmd_nocursor_default.CommandText = sSQLdef
                Dim dr_result As SqlDataReader = cmd_nocursor_default.ExecuteReader(CommandBehavior.CloseConnection)
                bReaderReturned = True
                Return dr_result
            Else
                ' For other SqlExceptions, if ProcessException returns, the function ends without
                ' a Return and so yields Nothing.
                MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                                        Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End If
        Finally
            ' A returned reader closes the connection itself when the caller closes it.
            If (Not bReaderReturned) Then
                m_DBServer.Close()
            End If
        End Try
    End Function
    '*
    '*      Usage: data manager class and override method
    '*      Alternate entry: used to collect data sets to store locally and give data conditioning and
    '*      other operatings to objects that constitute analysis, reports, etc.
    '*      Returns: loaded view or populated data set
    '*
    Public Function CreateDataSet(ByVal iCommandType As CommandType, _
                        ByVal sSQLdef As String, _
                            ByVal sRefNameForTableObj As String, _
                                Optional ByVal sParamList As String = "") As DataSet

        ' Fills a new DataSet with one table named sRefNameForTableObj. Its parameter parsing has
        ' no IsBool step, so "True" and "False" are sent as those strings rather than "1" and "0".
        Dim cmd_default As New SqlCommand
        If (m_DBServer.State = ConnectionState.Closed) Then
            m_DBServer.Open()
        End If
        cmd_default = m_DBServer.CreateCommand
        cmd_default.CommandTimeout = 900
        cmd_default.CommandType = iCommandType
        cmd_default.CommandText = sSQLdef
        '
        'check for unsupported use
        If (cmd_default.CommandType = CommandType.TableDirect) Then
            Throw New System.Exception("TableDirect not a valid SQL2K command type")
        End If
        Try
            If (Len(Trim(sParamList)) <> 0) Then
                Dim objParamList As Object, objParamSet As Object, dtDate As Date
                objParamList = Split(sParamList, "|", , CompareMethod.Binary)
                For Each objParamSet In objParamList
                    Dim sRecList() As String = Split(CType(objParamSet, String), "^", , CompareMethod.Binary)
                    If (Len(sRecList(0)) > 0) Then
                        If (IsDate(sRecList(1)) And (Len(sRecList(1)) > 4)) Then
                            dtDate = CDate(sRecList(1))
                            cmd_default.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                        Else
                            cmd_default.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                        End If
                    End If
                Next
            End If
            Dim dsValHolder As New DataSet
            Dim daAdapter As New SqlDataAdapter
            daAdapter.SelectCommand = cmd_default
            ' Fill creates the table under sRefNameForTableObj; the constructor then reads it as
            ' Tables(0).
            daAdapter.Fill(dsValHolder, sRefNameForTableObj)
            Return dsValHolder
        Catch ex As SqlException
            ' The same parameterless retry as GetReadOnlySQLDR. Other SqlExceptions go to
            ' ProcessException, and the function then yields Nothing.
            If (ex.Number = 8146) Then
                Dim cmd_nocursor_default As New SqlCommand
                cmd_nocursor_default = m_DBServer.CreateCommand
                cmd_nocursor_default.CommandTimeout = 900
                cmd_nocursor_default.CommandType = iCommandType
                cmd_nocursor_default.CommandText = sSQLdef
                Dim dsValHolder As New DataSet
                Dim daAdapter As New SqlDataAdapter
                daAdapter.SelectCommand = cmd_nocursor_default
                daAdapter.Fill(dsValHolder, sRefNameForTableObj)
                Return dsValHolder
            Else
                MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                                        Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End If

        Finally
            ' Closes on every path, the retry included, because the returned DataSet holds its
            ' rows without an open connection.
            m_DBServer.Close()
        End Try

    End Function
    ''' <summary>
    ''' Follows the same flow as CreateDataSet, but returns only the first table of the filled
    ''' DataSet and maps "True" and "False" values to "1" and "0" the way GetReadOnlySQLDR does.
    ''' </summary>
    Public Function MakeDataTable(ByVal iCommandType As CommandType, _
                        ByVal sSelectSQLCode As String, _
                            ByVal sRefNameForTableObj As String, _
                                Optional ByVal sParamList As String = "") As DataTable

        Dim cmd_default As New SqlCommand
        If (m_DBServer.State = ConnectionState.Closed) Then
            m_DBServer.Open()
        End If
        cmd_default = m_DBServer.CreateCommand
        ' The first attempt gets 1800 seconds; the retry below uses 900.
        cmd_default.CommandTimeout = 1800
        cmd_default.CommandType = iCommandType
        cmd_default.CommandText = sSelectSQLCode
        '
        'check for unsupported use
        If (cmd_default.CommandType = CommandType.TableDirect) Then
            Throw New System.Exception("TableDirect not a valid SQL2K command type")
        End If
        Try
            If (Len(Trim(sParamList)) <> 0) Then
                Dim objParamList As Object, objParamSet As Object, dtDate As Date
                objParamList = Split(sParamList, "|", , CompareMethod.Binary)
                For Each objParamSet In objParamList
                    Dim sRecList() As String = Split(CType(objParamSet, String), "^", , CompareMethod.Binary)
                    If (Len(sRecList(0)) > 0) Then
                        If (IsDate(sRecList(1)) And (Len(sRecList(1)) > 4)) Then
                            dtDate = CDate(sRecList(1))
                            cmd_default.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                        Else
                            If (IsBool(sRecList(1))) Then
                                If (sRecList(1) = "True") Then
                                    sRecList(1) = "1"
                                ElseIf (sRecList(1) = "False") Then
                                    sRecList(1) = "0"
                                End If
                                cmd_default.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                            Else
                                cmd_default.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                            End If
                        End If
                    End If
                Next
            End If
            Dim dsValHolder As New DataSet
            Dim daAdapter As New SqlDataAdapter
            daAdapter.SelectCommand = cmd_default
            daAdapter.Fill(dsValHolder, sRefNameForTableObj)

            Dim dt_result As New DataTable
            ' Tables(0) is the first table Fill created. With several result sets Fill adds more
            ' tables, and only the first is returned.
            dt_result = dsValHolder.Tables(0)
            Return dt_result
        Catch ex As SqlException
            If (ex.Number = 8146) Then
                Dim cmd_nocursor_default As New SqlCommand
                cmd_nocursor_default = m_DBServer.CreateCommand
                cmd_nocursor_default.CommandTimeout = 900
                cmd_nocursor_default.CommandType = iCommandType
                cmd_nocursor_default.CommandText = sSelectSQLCode
                Dim dsValHolder As New DataSet
                Dim daAdapter As New SqlDataAdapter
                daAdapter.SelectCommand = cmd_nocursor_default
                daAdapter.Fill(dsValHolder, sRefNameForTableObj)
                Dim dt_result As New DataTable
                dt_result = dsValHolder.Tables(0)
                Return dt_result
            Else
                MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                                        Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            End If
        Finally
            m_DBServer.Close()
        End Try

    End Function
    '*
    '*      Usage: data manager class and override method
    '*      Alternate entry: used for super types that are selecting sub types
    '*
    Public Function DoInsertCommand(ByVal iCommandType As CommandType, _
                ByVal sInsertSQLdef As String, _
                    ByVal sParamList As String, _
                        Optional ByVal bWantIdentity As Boolean = False, _
                            Optional ByVal IsInTransaction As Boolean = False, _
                                Optional ByRef trnName As SqlTransaction = Nothing, _
                                        Optional ByVal bLastCommandInTransBatch As Boolean = False) As Integer

        ' Runs an insert-type command. It returns the first column of the first row as an Integer
        ' when bWantIdentity is set, and -9999 otherwise. With IsInTransaction the command joins
        ' trnName, and both the commit and the connection close wait for the call flagged
        ' bLastCommandInTransBatch.
        Dim cmd_execute As SqlCommand = New SqlCommand
        If (m_DBServer.State = ConnectionState.Closed) Then
            m_DBServer.Open()
        End If
        cmd_execute = m_DBServer.CreateCommand
        cmd_execute.CommandTimeout = 900
        cmd_execute.CommandType = iCommandType
        cmd_execute.CommandText = sInsertSQLdef
        ' A SqlCommand must carry the transaction pending on its connection, so each command of a
        ' batch passes the same trnName.
        If (IsInTransaction) Then
            cmd_execute.Connection = m_DBServer
            cmd_execute.Transaction = trnName
        End If
        '
        'check for unsupported use
        If (cmd_execute.CommandType = CommandType.TableDirect) Then
            Throw New System.Exception("TableDirect commands not permitted in SQL2K")
        End If
        '
        If (Len(Trim(sParamList))) Then
            Dim objParamList As Object, objParamSet As Object, dtDate As Date
            ' Parsing uses the same "name^value|name^value" form as the other methods, with a
            ' longer path for date-like values.
            objParamList = Split(sParamList, "|", , CompareMethod.Binary)
            For Each objParamSet In objParamList
                Dim sRecList() As String = Split(CType(objParamSet, String), "^", , CompareMethod.Binary)
                If (Len(sRecList(0)) > 0) Then
                    ' A date-like value that also parses as a Single, other than the literal
                    ' compared below, is sent as its original string, and Continue For moves to
                    ' the next entry. A value that does not parse as a Single falls to CDate. The
                    ' second CSng then throws, and the outer Catch adds the Date when its year is
                    ' below 6000 and otherwise adds no parameter.
                    If (IsDate(sRecList(1)) And (Len(sRecList(1)) > 4)) Then
                        Try
                            Try
                                If (CSng(sRecList(1)) <> 0.11999446378478) Then
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                                    Continue For
                                End If
                            Catch ex As Exception
                            End Try
                            ' For a plain date string in year-month-day form, the inner CSng
                            ' throws, CDate succeeds, the CSng on the next line throws again, and
                            ' the Catch adds the value as a Date.
                            dtDate = CDate(sRecList(1))
                            ' Reached without an exception only when CSng produced the compared
                            ' literal. A negative number is sent as a string; otherwise the Date
                            ' is used when its year is below 6000.
                            If (CSng(sRecList(1)) < 0) Then
                                cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                            Else
                                If (dtDate.Year < 6000) Then
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                                Else
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                                End If
                            End If
                        Catch exDate As Exception
                            dtDate = CDate(sRecList(1))
                            If (dtDate.Year < 6000) Then
                                cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                            End If
                        End Try

                    Else
                        ' IsBool normalizes the element through ByRef before the True/False
                        ' mapping to "1" and "0".
                        If (IsBool(sRecList(1))) Then
                            If (sRecList(1) = "True") Then
                                sRecList(1) = "1"
                            ElseIf (sRecList(1) = "False") Then
                                sRecList(1) = "0"
                            End If
                            cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                        Else
                            cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                        End If
                    End If
                End If
            Next
        End If
        Try
            Dim nIdentityValue As Integer
            If (bWantIdentity) Then
                ' The first column of the first row is converted to Integer as the identity. The
                ' Commit follows only on the last command of a transaction batch.
                nIdentityValue = cmd_execute.ExecuteScalar()
                If (IsInTransaction And bLastCommandInTransBatch) Then
                    trnName.Commit()
                End If
                Return nIdentityValue
            Else
                cmd_execute.ExecuteNonQuery()
                If (IsInTransaction And bLastCommandInTransBatch) Then
                    trnName.Commit()
                End If
                ' -9999 signals that no identity was requested.
                Return -9999
            End If

        Catch ex As SqlException

            ' Any SqlException rolls back the whole transaction, including the commands run by
            ' earlier calls of the batch.
            If (IsInTransaction) Then
                trnName.Rollback()
            End If
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            ' Nothing returned from an Integer function becomes 0.
            Return Nothing
        Finally
            ' Inside a transaction the connection is closed only on the call flagged as last,
            ' whether that call committed or rolled back. Outside a transaction it is closed on
            ' every call.
            If (IsInTransaction) Then
                If (bLastCommandInTransBatch) Then
                    m_DBServer.Close()
                End If
            Else
                m_DBServer.Close()
            End If
        End Try

    End Function
    '*
    '*          Purpose: Added on 11/21/08 to give the 'return value output parameterized 'typical Get::ExecuteScalar return
    '*          was an SQL statement as opposed to the 'identity flavor return at the end of the procedure
    '*          the return code can be any number of flavors and needs to be able to set a world of property types independent
    '*          of what is the type declaration of the deriving class as an object
    '*
    Public Function DoGeneralCommand(ByVal iCommandType As CommandType, _
                ByVal sGenericSQLdef As String, _
                    ByVal sParamList As String, _
                        Optional ByVal bWantScalarIdentity As Boolean = True, _
                            Optional ByVal IsInTransaction As Boolean = False, _
                                Optional ByRef trnName As SqlTransaction = Nothing, _
                                        Optional ByVal bLastCommandInTransBatch As Boolean = False) As Object

        ' Works like DoInsertCommand, but the result is an Object. It is the raw ExecuteScalar
        ' value when bWantScalarIdentity is True, which is the default, or the ExecuteNonQuery row
        ' count when False. ExecuteScalar gives Nothing when there is no row and DBNull.Value for
        ' a null first column.
        Dim cmd_execute As SqlCommand = New SqlCommand
        If (m_DBServer.State = ConnectionState.Closed) Then
            m_DBServer.Open()
        End If
        cmd_execute = m_DBServer.CreateCommand
        cmd_execute.CommandTimeout = 900
        cmd_execute.CommandType = iCommandType
        cmd_execute.CommandText = sGenericSQLdef
        If (IsInTransaction) Then
            cmd_execute.Connection = m_DBServer
            cmd_execute.Transaction = trnName
        End If
        '
        'check for unsupported use
        If (cmd_execute.CommandType = CommandType.TableDirect) Then
            Throw New System.Exception("TableDirect commands not permitted in SQL2K")
        End If
        '
        If (Len(Trim(sParamList))) Then
            Dim objParamList As Object, objParamSet As Object, dtDate As Date
            objParamList = Split(sParamList, "|", , CompareMethod.Binary)
            For Each objParamSet In objParamList
                Dim sRecList() As String = Split(CType(objParamSet, String), "^", , CompareMethod.Binary)
                If (Len(sRecList(0)) > 0) Then
                    If (IsDate(sRecList(1)) And (Len(sRecList(1)) > 4)) Then
                        Try
                            Try
                                ' Numeric and date-like values follow the same CSng and CDate path
                                ' as in DoInsertCommand.
                                If (CSng(sRecList(1)) <> 0.11999446378478) Then
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                                    Continue For
                                End If
                            Catch ex As Exception
                            End Try
                            dtDate = CDate(sRecList(1))
                            If (CSng(sRecList(1)) < 0) Then
                                cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                            Else
                                If (dtDate.Year < 6000) Then
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                                Else
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                                End If
                            End If
                        Catch exDate As Exception
                            dtDate = CDate(sRecList(1))
                            If (dtDate.Year < 6000) Then
                                cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                            End If
                        End Try
                    Else
                        If (IsBool(sRecList(1))) Then
                            If (sRecList(1) = "True") Then
                                sRecList(1) = "1"
                            ElseIf (sRecList(1) = "False") Then
                                sRecList(1) = "0"
                            End If
                            cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                        Else
                            cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                        End If
                    End If
                End If
            Next
        End If
        Try
            Dim nDetermineReturn As Object
            If (bWantScalarIdentity) Then
                nDetermineReturn = cmd_execute.ExecuteScalar()
                If (IsInTransaction And bLastCommandInTransBatch) Then
                    trnName.Commit()
                End If
                Return nDetermineReturn
            Else
                ' The row count comes back boxed as an Integer; ExecuteNonQuery gives -1 when the
                ' statement reports no count.
                nDetermineReturn = cmd_execute.ExecuteNonQuery()
                If (IsInTransaction And bLastCommandInTransBatch) Then
                    trnName.Commit()
                End If
                Return nDetermineReturn
            End If

        Catch ex As SqlException

            If (IsInTransaction) Then
                trnName.Rollback()
            End If
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            ' As an Object return, Nothing stays Nothing, so a failure differs from a result of 0
            ' here.
            Return Nothing
        Finally
            If (IsInTransaction) Then
                If (bLastCommandInTransBatch) Then
                    m_DBServer.Close()
                End If
            Else
                m_DBServer.Close()
            End If
        End Try

    End Function
    '*
    '*      Usage: data manager class and override method
    '*
    Public Function DoDelete(ByVal iCommandType As CommandType, _
                ByVal sDeleteSQLCode As String, _
                    ByVal sParamList As String, _
                        Optional ByVal IsInTransaction As Boolean = False, _
                            Optional ByRef trnName As SqlTransaction = Nothing, _
                                    Optional ByVal bLastCommandInTransBatch As Boolean = False) As Integer

        ' Runs a command with ExecuteNonQuery and returns the rows affected. Commit, rollback and
        ' close follow the same batch rules as DoInsertCommand.
        Dim cmd_execute As SqlCommand = New SqlCommand
        If (m_DBServer.State = ConnectionState.Closed) Then
            m_DBServer.Open()
        End If
        cmd_execute = m_DBServer.CreateCommand
        cmd_execute.CommandTimeout = 900
        cmd_execute.CommandType = iCommandType
        cmd_execute.CommandText = sDeleteSQLCode
        If (IsInTransaction) Then
            cmd_execute.Connection = m_DBServer
            cmd_execute.Transaction = trnName
        End If
        '
        'check for unsupported use
        If (cmd_execute.CommandType = CommandType.TableDirect) Then
            Throw New System.Exception("TableDirect commands not permitted in SQL2K")
        End If
        '
        If (Len(Trim(sParamList))) Then
            Dim objParamList As Object, objParamSet As Object, dtDate As Date
            objParamList = Split(sParamList, "|", , CompareMethod.Binary)
            For Each objParamSet In objParamList
                Dim sRecList() As String = Split(CType(objParamSet, String), "^", , CompareMethod.Binary)
                If (Len(sRecList(0)) > 0) Then
                    ' Date-like values go through the same CSng and CDate path as in
                    ' DoInsertCommand.
                    If (IsDate(sRecList(1)) And (Len(sRecList(1)) > 4)) Then
                        Try
                            Try
                                If (CSng(sRecList(1)) <> 0.11999446378478) Then
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                                    Continue For
                                End If
                            Catch ex As Exception
                            End Try
                            dtDate = CDate(sRecList(1))
                            If (CSng(sRecList(1)) < 0) Then
                                cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                            Else
                                If (dtDate.Year < 6000) Then
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                                Else
                                    cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                                End If
                            End If
                        Catch exDate As Exception
                            dtDate = CDate(sRecList(1))
                            If (dtDate.Year < 6000) Then
                                cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), dtDate))
                            End If
                        End Try
                    Else
                        If (IsBool(sRecList(1))) Then
                            If (sRecList(1) = "True") Then
                                sRecList(1) = "1"
                            ElseIf (sRecList(1) = "False") Then
                                sRecList(1) = "0"
                            End If
                            cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                        Else
                            cmd_execute.Parameters.Add(New SqlParameter(sRecList(0), sRecList(1)))
                        End If
                    End If
                End If
            Next
        End If
        Try
            Dim nRowsAffected As Integer
            ' ExecuteNonQuery returns -1 when the statement reports no row count.
            nRowsAffected = cmd_execute.ExecuteNonQuery()

            If (IsInTransaction And bLastCommandInTransBatch) Then
                trnName.Commit()
            End If
            Return nRowsAffected

        Catch ex As SqlException
            If (IsInTransaction) Then
                trnName.Rollback()
            End If
            MUtilitiesGeneral.ProcessException(ex, Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, _
                Reflection.MethodBase.GetCurrentMethod.Name, EventLogEntryType.Error, True)
            ' As an Integer return, Nothing becomes 0, the same value as a delete that matched no
            ' rows.
            Return Nothing

        Finally
            If (IsInTransaction) Then
                If (bLastCommandInTransBatch) Then
                    m_DBServer.Close()
                End If
            Else
                m_DBServer.Close()
            End If
        End Try


    End Function

#End Region

#Region " -=Support Methods=-"

    ''' <summary>
    ''' Compares the trimmed text with "True" and "False" using String.Equals, which is ordinal and
    ''' case-sensitive, so "true" or "FALSE" return False and pass through unchanged. On a match it
    ''' writes the trimmed form back through ByRef, so " True " reaches the caller's comparison as
    ''' "True".
    ''' </summary>
    Private Function IsBool(ByRef iob As Object) As Boolean

        Dim bReturn As Boolean = False
        '
        If (String.Equals(Trim(CType(iob, String)), "True")) Then
            ' This write-back is what the caller's later comparisons depend on.
            iob = "True"
            Return True
        End If
        If (String.Equals(Trim(CType(iob, String)), "False")) Then
            iob = "False"
            Return True
        End If
        Return False
    End Function

#End Region
    ''' <summary>
    ''' Leaves m_DBServer assigned, so a later data method reopens it because its State is Closed.
    ''' </summary>
    Public Sub Close()
        'close the DB Server connection and release all conn obj resources

        On Error Resume Next
        ' On Error Resume Next swallows the error when m_DBServer is Nothing, as it is after the
        ' parameterless constructor.
        m_DBServer.Close()

    End Sub
End Class
