' Stand-in for Microsoft SQL Server (see README.md): one client connection. Answers pre-login
' and login, then hands SQL batches, RPC calls (stored procedures, sp_executesql), transaction
' manager requests and bulk loads on to PostgreSQL and returns the results as TDS tokens.

Friend Class RpcParam
    Public Name As String
    Public Value As Object
End Class

''' <summary>Base table of a result, for browse mode (SqlCommandBuilder's key information).</summary>
Friend Class BrowseInfo
    Public Table As String
    Public Columns As List(Of TdsColumn)
End Class

Friend Class TdsSession

    Private ReadOnly m_client As TcpClient
    Private m_io As TdsStream
    Private m_pgConnString As String
    Private m_user As String = ""

    ' client transaction (BeginTransaction): one PostgreSQL connection held until commit/rollback
    Private m_txConn As NpgsqlConnection
    Private m_tx As NpgsqlTransaction
    Private m_txDescriptor() As Byte = {}
    Private Shared s_nextTx As Long = 0

    ' session options
    Private m_fmtOnly As Boolean
    Private m_browse As Boolean

    ' pending "insert bulk"
    Private m_bulkTable As String

    ' attention (cancel) while a request runs: a timer watches the socket and cancels the command
    Private ReadOnly m_attnLock As New Object
    Private m_attention As Boolean
    Private m_watching As Boolean
    Private m_currentCmd As NpgsqlCommand

    Private Const MSG_BATCH As Integer = 1
    Private Const MSG_RPC As Integer = 3
    Private Const MSG_REPLY As Integer = 4
    Private Const MSG_ATTENTION As Integer = 6
    Private Const MSG_BULK As Integer = 7
    Private Const MSG_TRANSMGR As Integer = 14
    Private Const MSG_LOGIN7 As Integer = 16
    Private Const MSG_PRELOGIN As Integer = 18

    Private Shared ReadOnly s_setStmt As New Regex("^\s*SET\s+(\w+)\s+(ON|OFF)\s*;?", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_bulkMeta As New Regex("^\s*select\s+@@trancount\s*;?\s*SET\s+FMTONLY\s+ON\s+select\s+\*\s+from\s+(?<t>.+?)\s+SET\s+FMTONLY\s+OFF", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly s_insertBulk As New Regex("^\s*insert\s+bulk\s+(?<t>(?:\[(?:[^\]]|\]\])*\]|""[^""]*""|[^\s(\[""])+?)\s*\(", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly s_baseTable As New Regex("basetable\s*[=:]\s*([A-Za-z_][A-Za-z0-9_.]*)", RegexOptions.IgnoreCase)

    Public Sub New(client As TcpClient)
        m_client = client
    End Sub

    Public Sub Run()
        Try
            m_io = New TdsStream(m_client.GetStream())
            Do
                Dim type As Integer, status As Integer
                Dim msg() As Byte = m_io.ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                ' RESETCONNECTION (0x08) / RESETCONNECTIONSKIPTRAN (0x10): a pooled connection is reused
                If (status And &H18) <> 0 Then ResetSession((status And &H8) <> 0)
                Select Case type
                    Case MSG_PRELOGIN : SendPrelogin()
                    Case MSG_LOGIN7 : If Not Login(msg) Then Exit Do
                    Case MSG_BATCH : Watched(Sub() HandleBatch(msg))
                    Case MSG_RPC : Watched(Sub() HandleRpc(msg))
                    Case MSG_TRANSMGR : HandleTransaction(msg)
                    Case MSG_BULK : Watched(Sub() HandleBulkLoad(msg))
                    Case MSG_ATTENTION
                        Dim w As New TdsWriter
                        w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_ATTN, 0, 0)
                        Send(w)
                    Case Else
                        Dim w As New TdsWriter
                        w.ErrorToken(50000, 16, "The SQL Server stand-in does not handle TDS message type " & type & ".", "")
                        w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_ERROR, 0, 0)
                        Send(w)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Log("session error: " & ex.ToString())
        Finally
            ResetSession(True)
            m_client.Close()
        End Try
    End Sub

    Private Sub Send(w As TdsWriter)
        SyncLock m_attnLock
            ' from here on the main loop reads the socket again (a later attention is answered there)
            m_watching = False
            If m_attention Then
                ' the client cancelled: it skips everything up to the acknowledgement
                w = New TdsWriter
                w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_ATTN, 0, 0)
            End If
        End SyncLock
        m_io.WriteMessage(MSG_REPLY, w.ToArray())
    End Sub

    ''' <summary>Runs a request while watching the socket for an attention packet (the client's
    ''' Cancel or timeout); one cancels the running PostgreSQL command.</summary>
    Private Sub Watched(handler As Action)
        m_attention = False
        m_watching = True
        Dim timer As New Timer(Sub(state)
                                   SyncLock m_attnLock
                                       If Not m_watching OrElse m_attention OrElse m_client.Available < 8 Then Return
                                       Dim type As Integer, status As Integer
                                       m_io.ReadMessage(type, status)
                                       If Config.Trace Then Log("attention (message type " & type & ")")
                                       m_attention = True
                                       If m_currentCmd IsNot Nothing Then
                                           Try
                                               m_currentCmd.Cancel()
                                           Catch
                                           End Try
                                       End If
                                   End SyncLock
                               End Sub, Nothing, 100, 100)
        Try
            handler()
        Finally
            timer.Dispose()
            SyncLock m_attnLock
                m_currentCmd = Nothing
                m_attention = False
                m_watching = False
            End SyncLock
        End Try
    End Sub

    Private Sub SetCurrent(cmd As NpgsqlCommand)
        SyncLock m_attnLock
            m_currentCmd = cmd
        End SyncLock
    End Sub

    Private Sub ResetSession(rollback As Boolean)
        m_fmtOnly = False
        m_browse = False
        m_bulkTable = Nothing
        If rollback AndAlso m_txConn IsNot Nothing Then EndTransaction(False)
    End Sub

#Region "pre-login and login"

    Private Sub SendPrelogin()
        ' options: VERSION, ENCRYPTION (2 = not supported: no TLS at all), INSTOPT, THREADID, MARS
        Dim data()() As Byte = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim w As New TdsWriter
        Dim offset As Integer = data.Length * 5 + 1
        For i As Integer = 0 To data.Length - 1
            w.U8(i)
            w.U8(offset >> 8) : w.U8(offset)          ' big-endian offset and length
            w.U8(data(i).Length >> 8) : w.U8(data(i).Length)
            offset += data(i).Length
        Next
        w.U8(&HFF)
        For Each d In data
            w.Bytes(d)
        Next
        Send(w)
    End Sub

    Private Shared Function LoginString(msg() As Byte, at As Integer, Optional password As Boolean = False) As String
        Dim ib As Integer = BitConverter.ToUInt16(msg, at)
        Dim cch As Integer = BitConverter.ToUInt16(msg, at + 2)
        If cch = 0 Then Return ""
        Dim b(cch * 2 - 1) As Byte
        Array.Copy(msg, ib, b, 0, b.Length)
        If password Then
            For i As Integer = 0 To b.Length - 1
                Dim x As Integer = b(i) Xor &HA5
                b(i) = CByte(((x << 4) Or (x >> 4)) And &HFF)
            Next
        End If
        Return Encoding.Unicode.GetString(b)
    End Function

    Private Function Login(msg() As Byte) As Boolean
        Dim packetSize As Integer = BitConverter.ToInt32(msg, 8)
        m_user = LoginString(msg, 40)
        Dim password As String = LoginString(msg, 44, True)
        Dim database As String = LoginString(msg, 68)
        ' An empty database name falls back to a database named after the user, not to the login's
        ' default database as in SQL Server. The user and password are checked only by PostgreSQL,
        ' when the trial connection below opens.
        If database = "" Then database = m_user
        Dim csb As New NpgsqlConnectionStringBuilder With {
            .Host = Config.PgHost, .Port = Config.PgPort, .Database = database,
            .Username = m_user, .Password = password, .Pooling = True, .MaxPoolSize = 100,
            .CommandTimeout = 0, .IncludeErrorDetail = True, .ApplicationName = "tds-stand-in"}
        m_pgConnString = csb.ConnectionString
        Dim w As New TdsWriter
        Try
            Using c = OpenPg()
            End Using
        Catch ex As Exception
            w.ErrorToken(18456, 14, "Login failed for user '" & m_user & "'. " & ex.Message, "")
            w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_ERROR, 0, 0)
            Send(w)
            Return False
        End Try
        w.EnvChange(1, database, "master")
        w.EnvChangeBinary(7, TdsColumn.Collation, New Byte() {})
        w.EnvChange(2, "us_english", "")
        ' LOGINACK: interface 1 (T-SQL), TDS 7.4, program name and version 11.0
        Dim ack As New TdsWriter
        ack.U8(1)
        ' TDS 7.4 and version 11.0 are sent whatever TDS version the client's LOGIN7 asked for,
        ' where SQL Server answers with the version it negotiated.
        ack.Bytes(New Byte() {&H74, 0, 0, 4})
        ack.BVarchar("EFT SQL Server stand-in")
        ack.Bytes(New Byte() {11, 0, 0, 0})
        w.U8(&HAD)
        w.U16(ack.Length)
        w.Append(ack)
        If packetSize < 512 OrElse packetSize > 32767 Then packetSize = 4096
        w.EnvChange(4, packetSize.ToString(CultureInfo.InvariantCulture), "4096")
        w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_FINAL, 0, 0)
        Send(w)
        m_io.PacketSize = packetSize
        Return True
    End Function

#End Region

#Region "PostgreSQL plumbing"

    Private Function OpenPg() As NpgsqlConnection
        Dim c As New NpgsqlConnection(m_pgConnString)
        c.Open()
        Return c
    End Function

    Private Shared Sub Exec(conn As NpgsqlConnection, sql As String)
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs work on PostgreSQL: inside the client's transaction under a savepoint (so a
    ''' failed statement leaves the transaction usable, as SQL Server's statement rollback does),
    ''' otherwise in a transaction of its own. rollback discards the work (FMTONLY requests).</summary>
    Private Sub Execute(work As Action(Of NpgsqlConnection), rollback As Boolean)
        If m_txConn IsNot Nothing Then
            Exec(m_txConn, "SAVEPOINT tds_request")
            Try
                work(m_txConn)
            Catch
                Try
                    Exec(m_txConn, "ROLLBACK TO SAVEPOINT tds_request")
                Catch
                End Try
                Throw
            End Try
            Exec(m_txConn, If(rollback, "ROLLBACK TO SAVEPOINT tds_request", "RELEASE SAVEPOINT tds_request"))
        Else
            ' With no client transaction, the whole request runs in one PostgreSQL transaction. An
            ' error in any statement therefore undoes the earlier ones too, unlike SQL Server's
            ' autocommit mode, which commits each statement on its own.
            Using conn = OpenPg()
                Using tx = conn.BeginTransaction()
                    work(conn)
                    ' Under FMTONLY the statements really run and are then rolled back, where SQL
                    ' Server does not execute them and returns only metadata. Effects PostgreSQL
                    ' does not roll back, such as sequence advances, remain.
                    If rollback Then tx.Rollback() Else tx.Commit()
                End Using
            End Using
        End If
    End Sub

    Private Shared Function AddParam(cmd As NpgsqlCommand, name As String, value As Object) As NpgsqlParameter
        Dim p As New NpgsqlParameter(name, NpgsqlDbType.Unknown)
        p.Value = TdsTypeInfo.ToPgText(value)
        cmd.Parameters.Add(p)
        Return p
    End Function

    ''' <summary>Maps a PostgreSQL error to SQL Server's error number where the program checks one.</summary>
    Private Function ErrorNumber(ex As Exception, procName As String, pars As List(Of RpcParam)) As Integer
        Dim pg = TryCast(ex, PostgresException)
        ' Only foreign key, unique key and missing-function errors get SQL Server numbers. Every
        ' other failure, PostgreSQL or not, is reported as 50000.
        If pg Is Nothing Then Return 50000
        Select Case pg.SqlState
            Case "23503" : Return 547        ' foreign key violation (UserManager checks it)
            Case "23505" : Return 2627       ' unique key violation
            Case "42883"
                If procName IsNot Nothing Then
                    If pars IsNot Nothing AndAlso pars.Count > 0 AndAlso FunctionArgCounts(procName).Contains(0) Then Return 8146
                    Return 2812
                End If
        End Select
        Return 50000
    End Function

    Private Function ErrorText(ex As Exception, procName As String, number As Integer) As String
        If number = 8146 Then Return "Procedure " & procName & " has no parameters and arguments were supplied."
        Dim pg = TryCast(ex, PostgresException)
        If pg Is Nothing Then Return ex.Message
        Dim s As String = pg.MessageText
        If Not String.IsNullOrEmpty(pg.Detail) Then s &= " " & pg.Detail
        Return s
    End Function

    Private Function FunctionArgCounts(procName As String) As List(Of Integer)
        Dim result As New List(Of Integer)
        Using conn = OpenPg()
            Using cmd As New NpgsqlCommand("SELECT pronargs::int FROM pg_proc WHERE proname = lower(@n)", conn)
                AddParam(cmd, "n", procName)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        result.Add(rdr.GetInt32(0))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>The base table a function's result comes from, named in its comment
    ''' ("basetable=User_Users"), for SqlCommandBuilder's key information.</summary>
    Private Shared Function BaseTableOf(conn As NpgsqlConnection, procName As String) As String
        Using cmd As New NpgsqlCommand("SELECT d.description FROM pg_proc p JOIN pg_description d ON d.objoid = p.oid AND d.classoid = 'pg_proc'::regclass WHERE p.proname = lower(@n)", conn)
            AddParam(cmd, "n", procName)
            Dim o As Object = cmd.ExecuteScalar()
            If o Is Nothing OrElse TypeOf o Is DBNull Then Return Nothing
            Dim m As Match = s_baseTable.Match(CStr(o))
            Return If(m.Success, m.Groups(1).Value, Nothing)
        End Using
    End Function

    ''' <summary>A table's columns with keys, identity and nullability (PostgreSQL's catalog via Npgsql).</summary>
    Private Shared Function DescribeTable(conn As NpgsqlConnection, table As String) As List(Of TdsColumn)
        Dim cols As New List(Of TdsColumn)
        Using cmd As New NpgsqlCommand("SELECT * FROM " & table & " LIMIT 0", conn)
            Using rdr = cmd.ExecuteReader(CommandBehavior.KeyInfo)
                Dim schema = rdr.GetColumnSchema()
                For i As Integer = 0 To rdr.FieldCount - 1
                    Dim c As TdsColumn = TdsColumn.FromPgType(rdr.GetName(i), rdr.GetDataTypeName(i))
                    c.IsKey = schema(i).IsKey.GetValueOrDefault()
                    c.Identity = schema(i).IsAutoIncrement.GetValueOrDefault()
                    c.Nullable = schema(i).AllowDBNull.GetValueOrDefault(True)
                    cols.Add(c)
                Next
            End Using
        End Using
        Return cols
    End Function

#End Region

#Region "results"

    ''' <summary>Writes every result set of cmd as COLMETADATA/ROW/DONE(INPROC) tokens. A result whose
    ''' columns are all refcursors stands for the result sets those cursors hold (fetched in order).
    ''' Returns the rows affected by data-changing statements (-1 when none).</summary>
    Private Function WriteResults(cmd As NpgsqlCommand, conn As NpgsqlConnection, w As TdsWriter, doneToken As Integer, browse As BrowseInfo) As Integer
        Dim cursors As New List(Of String)
        Dim affected As Integer
        SetCurrent(cmd)
        Using rdr = cmd.ExecuteReader()
            Do
                If rdr.FieldCount > 0 Then
                    Dim cols As New List(Of TdsColumn)
                    For i As Integer = 0 To rdr.FieldCount - 1
                        cols.Add(TdsColumn.FromPgType(rdr.GetName(i), rdr.GetDataTypeName(i)))
                    Next
                    If cols.All(Function(c) c.PgType = "refcursor") Then
                        While rdr.Read()
                            For i As Integer = 0 To rdr.FieldCount - 1
                                If Not rdr.IsDBNull(i) Then cursors.Add(rdr.GetString(i))
                            Next
                        End While
                    ElseIf cols.Count = 1 AndAlso cols(0).PgType = "void" Then
                        While rdr.Read()
                        End While
                    Else
                        WriteResultSet(rdr, cols, w, doneToken, browse)
                    End If
                End If
            Loop While rdr.NextResult()
            affected = rdr.RecordsAffected
        End Using
        For Each cur In cursors
            Using fetch As New NpgsqlCommand("FETCH ALL FROM """ & cur.Replace("""", """""") & """", conn)
                WriteResults(fetch, conn, w, doneToken, Nothing)
            End Using
        Next
        Return affected
    End Function

    Private Sub WriteResultSet(rdr As NpgsqlDataReader, cols As List(Of TdsColumn), w As TdsWriter, doneToken As Integer, browse As BrowseInfo)
        If browse IsNot Nothing Then
            ' which result columns are the base table's, and which of those are its key
            For Each c In cols
                Dim tc = browse.Columns.FirstOrDefault(Function(x) String.Equals(x.Name, c.Name, StringComparison.OrdinalIgnoreCase))
                If tc Is Nothing Then
                    c.IsExpression = True
                Else
                    c.TableNum = 1
                    c.IsKey = tc.IsKey
                    c.Identity = tc.Identity
                    c.Nullable = tc.Nullable
                End If
            Next
        End If
        TdsColumn.WriteColMetadata(w, cols)
        If browse IsNot Nothing Then
            Dim tab As New TdsWriter
            tab.U8(1)
            tab.UsVarchar(browse.Table)
            w.U8(&HA4) : w.U16(tab.Length) : w.Append(tab)
            Dim info As New TdsWriter
            For i As Integer = 0 To cols.Count - 1
                info.U8(i + 1)
                info.U8(cols(i).TableNum)
                info.U8(If(cols(i).IsExpression, 4, 0) Or If(cols(i).IsKey, 8, 0))
            Next
            w.U8(&HA5) : w.U16(info.Length) : w.Append(info)
        End If
        Dim n As Long = 0
        If Not m_fmtOnly Then
            While rdr.Read()
                w.U8(&HD1)
                For i As Integer = 0 To cols.Count - 1
                    cols(i).WriteValue(w, rdr.GetValue(i))
                Next
                n += 1
            End While
        End If
        w.Done(doneToken, TdsWriter.DONE_MORE Or TdsWriter.DONE_COUNT, TdsWriter.CMD_SELECT, n)
    End Sub

#End Region

#Region "RPC"

    Private Sub HandleRpc(msg() As Byte)
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Dim w As New TdsWriter
        While Not r.AtEnd
            Dim procName As String
            Dim nameLen As Integer = r.U16()
            If nameLen = &HFFFF Then
                Dim procId As Integer = r.U16()
                procName = If(procId = 10, "sp_executesql", "#proc" & procId)
            Else
                procName = r.Ucs2(nameLen)
            End If
            r.U16()     ' option flags
            Dim pars As New List(Of RpcParam)
            While Not r.AtEnd
                Dim b As Integer = r.Peek()
                If b = &H80 OrElse b = &HFF OrElse b = &HFE Then r.U8() : Exit While
                Dim p As New RpcParam With {.Name = r.BVarchar()}
                r.U8()  ' status flags
                Dim ti = TdsTypeInfo.Read(r, False)
                p.Value = ti.ReadValue(r, False)
                pars.Add(p)
            End While
            ExecuteRpc(procName, pars, w, Not r.AtEnd)
        End While
        Send(w)
    End Sub

    Private Sub ExecuteRpc(procName As String, pars As List(Of RpcParam), w As TdsWriter, more As Boolean)
        Dim moreFlag As Integer = If(more, TdsWriter.DONE_MORE, 0)
        If Config.Trace Then Log("rpc " & procName & "(" & String.Join(", ", pars.Select(Function(p) p.Name & "=" & Convert.ToString(p.Value))) & ")" & If(m_fmtOnly, " fmtonly", "") & If(m_browse, " browse", ""))
        If String.Equals(procName, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim text As String = If(pars.Count > 0, Convert.ToString(pars(0).Value), "")
            ExecuteText(text, pars.Skip(2).ToList(), w, True, moreFlag)
            Return
        End If
        Dim fn As String = SqlText.PgObjectName(procName)
        Dim args As New List(Of String)
        For Each p In pars
            args.Add(SqlText.PgIdent(p.Name.TrimStart("@"c)) & " => @p" & args.Count)
        Next
        Dim sql As String = "SELECT * FROM " & fn & "(" & String.Join(", ", args) & ")"
        Dim body As New TdsWriter
        Try
            Execute(Sub(conn)
                        Dim browse As BrowseInfo = Nothing
                        If m_browse Then
                            Dim baseTable As String = BaseTableOf(conn, fn.Trim(""""c))
                            If baseTable IsNot Nothing Then browse = New BrowseInfo With {.Table = baseTable, .Columns = DescribeTable(conn, baseTable)}
                        End If
                        Using cmd As New NpgsqlCommand(sql, conn)
                            For i As Integer = 0 To pars.Count - 1
                                AddParam(cmd, "p" & i, pars(i).Value)
                            Next
                            WriteResults(cmd, conn, body, TdsWriter.TOKEN_DONEINPROC, browse)
                        End Using
                    End Sub, m_fmtOnly)
            w.Append(body)
            ' The return status is always 0 on success and -6 on failure, never the procedure's
            ' own RETURN value as SQL Server would send.
            w.ReturnStatus(0)
            w.Done(TdsWriter.TOKEN_DONEPROC, moreFlag, 0, 0)
        Catch ex As Exception
            Dim num As Integer = ErrorNumber(ex, fn.Trim(""""c), pars)
            If Config.Trace OrElse Not TypeOf ex Is PostgresException Then Log("rpc " & procName & " failed: " & ex.Message)
            ' Severity is always 16, whatever the PostgreSQL error was.
            w.ErrorToken(num, 16, ErrorText(ex, procName, num), procName)
            w.ReturnStatus(-6)
            w.Done(TdsWriter.TOKEN_DONEPROC, moreFlag Or TdsWriter.DONE_ERROR, 0, 0)
        End Try
    End Sub

#End Region

#Region "SQL text (batches and sp_executesql)"

    Private Sub HandleBatch(msg() As Byte)
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Dim text As String = r.Ucs2((r.Length - r.Pos) \ 2)
        Dim w As New TdsWriter
        ExecuteText(text, New List(Of RpcParam), w, False, 0)
        Send(w)
    End Sub

    ''' <summary>Applies leading SET statements (FMTONLY, NO_BROWSETABLE; others are accepted and
    ''' ignored) and returns the rest of the text.</summary>
    Private Function TakeSets(ByRef text As String) As Integer
        Dim n As Integer = 0
        Do
            Dim m As Match = s_setStmt.Match(text)
            If Not m.Success Then Exit Do
            Dim isOn As Boolean = String.Equals(m.Groups(2).Value, "ON", StringComparison.OrdinalIgnoreCase)
            Select Case m.Groups(1).Value.ToUpperInvariant()
                Case "FMTONLY" : m_fmtOnly = isOn
                Case "NO_BROWSETABLE" : m_browse = isOn
            End Select
            text = text.Substring(m.Length)
            n += 1
        Loop
        Return n
    End Function

    Private Sub ExecuteText(text As String, pars As List(Of RpcParam), w As TdsWriter, isRpc As Boolean, moreFlag As Integer)
        Dim doneToken As Integer = If(isRpc, TdsWriter.TOKEN_DONEINPROC, TdsWriter.TOKEN_DONE)
        If Config.Trace Then Log("sql " & text.Replace(vbCr, " ").Replace(vbLf, " ") & If(pars.Count > 0, " [" & String.Join(", ", pars.Select(Function(p) p.Name & "=" & Convert.ToString(p.Value))) & "]", ""))
        Dim rest As String = text
        TakeSets(rest)
        ' trailing SET statements (after the query) apply after it
        Dim trailing As String = ""
        Dim tm As Match = Regex.Match(rest, "((?:\s*SET\s+\w+\s+(?:ON|OFF)\s*;?)+)\s*$", RegexOptions.IgnoreCase)
        If tm.Success AndAlso tm.Index > 0 Then
            trailing = tm.Value
            rest = rest.Substring(0, tm.Index)
        End If
        Dim ok As Boolean = True
        Dim finalWritten As Boolean = False
        Try
            If rest.Trim().TrimEnd(";"c) = "" Then
                ' options only
            ElseIf s_bulkMeta.IsMatch(rest) Then
                BulkMetadata(s_bulkMeta.Match(rest).Groups("t").Value, rest, w)
                TakeSets(trailing)
                Return
            ElseIf s_insertBulk.IsMatch(rest) Then
                m_bulkTable = SqlText.PgObjectName(s_insertBulk.Match(rest).Groups("t").Value)
            Else
                Dim sql As String = SqlText.Translate(rest)
                Dim body As New TdsWriter
                Dim affected As Integer = -1
                Execute(Sub(conn)
                            Using cmd As New NpgsqlCommand(sql, conn)
                                For Each p In pars
                                    AddParam(cmd, p.Name.TrimStart("@"c), p.Value)
                                Next
                                affected = WriteResults(cmd, conn, body, doneToken, Nothing)
                            End Using
                        End Sub, m_fmtOnly)
                w.Append(body)
                If affected >= 0 Then
                    ' One DONE carries the reader's RecordsAffected for the whole text, where SQL
                    ' Server sends a DONE for each statement.
                    w.Done(doneToken, If(isRpc, TdsWriter.DONE_MORE, 0) Or TdsWriter.DONE_COUNT, &HC5, affected)
                    finalWritten = Not isRpc
                End If
            End If
        Catch ex As Exception
            ok = False
            Dim num As Integer = ErrorNumber(ex, Nothing, Nothing)
            Log("sql failed: " & ex.Message & " -- " & rest.Trim())
            w.ErrorToken(num, 16, ErrorText(ex, "", num), "")
        End Try
        TakeSets(trailing)
        If isRpc Then
            w.ReturnStatus(If(ok, 0, -6))
            w.Done(TdsWriter.TOKEN_DONEPROC, moreFlag Or If(ok, 0, TdsWriter.DONE_ERROR), 0, 0)
        ElseIf Not finalWritten Then
            w.Done(TdsWriter.TOKEN_DONE, If(ok, 0, TdsWriter.DONE_ERROR), 0, 0)
        End If
    End Sub

#End Region

#Region "bulk copy"

    ''' <summary>SqlBulkCopy's first question: the transaction count, the target table's columns
    ''' (FMTONLY) and the table's collations (sp_tablecollations_100).</summary>
    Private Sub BulkMetadata(tableText As String, text As String, w As TdsWriter)
        Dim table As String = SqlText.PgObjectName(tableText)
        Dim body As New TdsWriter
        Try
            Execute(Sub(conn)
                        Dim one As New TdsColumn With {.Name = "", .Kind = ColKind.Int, .Size = 4}
                        TdsColumn.WriteColMetadata(body, {one})
                        body.U8(&HD1)
                        one.WriteValue(body, If(m_txConn Is Nothing, 0, 1))
                        body.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_MORE Or TdsWriter.DONE_COUNT, TdsWriter.CMD_SELECT, 1)
                        Dim cols = DescribeTable(conn, table)
                        TdsColumn.WriteColMetadata(body, cols)
                        body.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_MORE, TdsWriter.CMD_SELECT, 0)
                        Dim meta As New List(Of TdsColumn) From {
                            New TdsColumn With {.Name = "colid", .Kind = ColKind.Int, .Size = 4},
                            New TdsColumn With {.Name = "name", .Kind = ColKind.NVarChar, .Size = 128},
                            New TdsColumn With {.Name = "tds_collation_100", .Kind = ColKind.VarBinary, .Size = 5},
                            New TdsColumn With {.Name = "collation_name", .Kind = ColKind.NVarChar, .Size = 128}}
                        TdsColumn.WriteColMetadata(body, meta)
                        For i As Integer = 0 To cols.Count - 1
                            Dim isText As Boolean = cols(i).Kind = ColKind.NVarChar
                            body.U8(&HD1)
                            meta(0).WriteValue(body, i + 1)
                            meta(1).WriteValue(body, cols(i).Name)
                            meta(2).WriteValue(body, If(isText, CObj(TdsColumn.Collation), DBNull.Value))
                            ' Every text column is reported with the same fixed collation name,
                            ' not the column's own.
                            meta(3).WriteValue(body, If(isText, CObj("Latin1_General_CI_AS"), DBNull.Value))
                        Next
                        body.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_COUNT, TdsWriter.CMD_SELECT, cols.Count)
                    End Sub, True)
            w.Append(body)
        Catch ex As Exception
            Log("bulk metadata failed: " & ex.Message)
            w.ErrorToken(ErrorNumber(ex, Nothing, Nothing), 16, ErrorText(ex, "", 0), "")
            w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_ERROR, 0, 0)
        End Try
    End Sub

    ''' <summary>The bulk-load message after "insert bulk": COLMETADATA, ROW tokens, DONE.</summary>
    Private Sub HandleBulkLoad(msg() As Byte)
        Dim r As New TdsReader(msg)
        Dim w As New TdsWriter
        Try
            If m_bulkTable Is Nothing Then Throw New InvalidOperationException("bulk load without insert bulk")
            Dim names As New List(Of String)
            Dim types As New List(Of TdsTypeInfo)
            Dim rows As New List(Of Object())
            While Not r.AtEnd
                Dim token As Integer = r.U8()
                If token = &H81 Then
                    Dim count As Integer = r.U16()
                    If count = &HFFFF Then count = 0
                    For i As Integer = 1 To count
                        r.I32() : r.U16()
                        types.Add(TdsTypeInfo.Read(r, True))
                        names.Add(r.BVarchar())
                    Next
                ElseIf token = &HD1 Then
                    Dim row(types.Count - 1) As Object
                    For i As Integer = 0 To types.Count - 1
                        row(i) = types(i).ReadValue(r, True)
                    Next
                    rows.Add(row)
                ElseIf token = &HFD Then
                    Exit While
                Else
                    Throw New NotSupportedException("bulk load token 0x" & token.ToString("X2"))
                End If
            End While
            Dim table As String = m_bulkTable
            Dim sql As String = "INSERT INTO " & table & " (" & String.Join(", ", names.Select(Function(n) SqlText.PgIdent(n))) & ") VALUES (" &
                                String.Join(", ", Enumerable.Range(0, names.Count).Select(Function(i) "@c" & i)) & ")"
            Execute(Sub(conn)
                        Using cmd As New NpgsqlCommand(sql, conn)
                            For i As Integer = 0 To names.Count - 1
                                AddParam(cmd, "c" & i, DBNull.Value)
                            Next
                            For Each row In rows
                                If m_attention Then Exit For
                                For i As Integer = 0 To names.Count - 1
                                    cmd.Parameters(i).Value = TdsTypeInfo.ToPgText(row(i))
                                Next
                                cmd.ExecuteNonQuery()
                            Next
                        End Using
                    End Sub, False)
            w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_COUNT, &HF0, rows.Count)
        Catch ex As Exception
            Log("bulk load failed: " & ex.Message)
            w.ErrorToken(ErrorNumber(ex, Nothing, Nothing), 16, ErrorText(ex, "", 0), "")
            w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_ERROR, 0, 0)
        End Try
        m_bulkTable = Nothing
        Send(w)
    End Sub

#End Region

#Region "transactions"

    Private Sub HandleTransaction(msg() As Byte)
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Dim request As Integer = r.U16()
        Dim w As New TdsWriter
        Try
            Select Case request
                Case 5      ' TM_BEGIN_XACT
                    Dim iso As Integer = r.U8()
                    ' A BEGIN while a transaction is open keeps that transaction and only issues a
                    ' new descriptor. SQL Server would nest it, but here the next commit or
                    ' rollback ends the whole transaction at once.
                    If m_txConn Is Nothing Then
                        Dim level As IsolationLevel = IsolationLevel.ReadCommitted
                        Select Case iso
                            ' Read uncommitted is passed on to PostgreSQL, which runs it as read
                            ' committed, so the dirty reads SQL Server allows at this level never
                            ' happen.
                            Case 1 : level = IsolationLevel.ReadUncommitted
                            Case 3, 5 : level = IsolationLevel.RepeatableRead
                            Case 4 : level = IsolationLevel.Serializable
                        End Select
                        m_txConn = OpenPg()
                        m_tx = m_txConn.BeginTransaction(level)
                    End If
                    m_txDescriptor = BitConverter.GetBytes(Interlocked.Increment(s_nextTx))
                    w.EnvChangeBinary(8, m_txDescriptor, New Byte() {})
                Case 7, 8   ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
                    Dim old() As Byte = m_txDescriptor
                    ' The optional transaction name and begin-new-transaction flag that commit and
                    ' rollback requests can carry are not read. A rollback always ends the whole
                    ' transaction rather than returning to a savepoint, and no new transaction is
                    ' started after either.
                    EndTransaction(request = 7)
                    w.EnvChangeBinary(If(request = 7, 9, 10), New Byte() {}, old)
                Case 9      ' TM_SAVE_XACT
                    Dim name As String = r.BVarchar()
                    ' A save request with no open transaction is silently ignored, where SQL
                    ' Server reports an error.
                    If m_txConn IsNot Nothing Then Exec(m_txConn, "SAVEPOINT " & SqlText.PgIdent(name))
                Case Else
                    Throw New NotSupportedException("transaction request " & request)
            End Select
            w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_FINAL, 0, 0)
        Catch ex As Exception
            Log("transaction request failed: " & ex.Message)
            w.ErrorToken(ErrorNumber(ex, Nothing, Nothing), 16, ErrorText(ex, "", 0), "")
            w.Done(TdsWriter.TOKEN_DONE, TdsWriter.DONE_ERROR, 0, 0)
        End Try
        Send(w)
    End Sub

    Private Sub EndTransaction(commit As Boolean)
        If m_txConn Is Nothing Then Return
        Try
            If commit Then m_tx.Commit() Else m_tx.Rollback()
        Finally
            m_tx.Dispose()
            m_txConn.Dispose()
            m_tx = Nothing
            m_txConn = Nothing
            m_txDescriptor = New Byte() {}
        End Try
    End Sub

#End Region

End Class
