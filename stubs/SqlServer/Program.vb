' Stand-in for Microsoft SQL Server (see README.md): the program's entry point. Listens on
' loopback for TDS clients (Mono's System.Data.SqlClient) and serves each on its own thread,
' handing every request on to PostgreSQL through Npgsql.
'
'   mono SqlServer.exe [--port 1433] [--pg-host 127.0.0.1] [--pg-port 5432] [--trace]

Friend Class ServerConfig
    Public Port As Integer = 1433
    Public PgHost As String = "127.0.0.1"
    Public PgPort As Integer = 5432
    Public Trace As Boolean
End Class

Friend Module Program

    Public Config As New ServerConfig

    Public Sub Log(msg As String)
        Console.Error.WriteLine(Date.Now.ToString("HH:mm:ss.fff", CultureInfo.InvariantCulture) & " " & msg)
    End Sub

    Public Function Main(args() As String) As Integer
        For i As Integer = 0 To args.Length - 1
            Select Case args(i)
                Case "--port" : i += 1 : Config.Port = CInt(args(i))
                Case "--pg-host" : i += 1 : Config.PgHost = args(i)
                Case "--pg-port" : i += 1 : Config.PgPort = CInt(args(i))
                Case "--trace" : Config.Trace = True
                Case Else
                    If IsNumeric(args(i)) Then
                        Config.Port = CInt(args(i))
                    Else
                        Console.Error.WriteLine("usage: SqlServer.exe [--port N] [--pg-host H] [--pg-port N] [--trace]")
                        Return 2
                    End If
            End Select
        Next

        Dim listener As New TcpListener(IPAddress.Loopback, Config.Port)
        listener.Start()
        Log("SQL Server stand-in listening on 127.0.0.1:" & Config.Port & ", PostgreSQL at " & Config.PgHost & ":" & Config.PgPort)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim session As New TdsSession(client)
            Dim t As New Thread(AddressOf session.Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Function

End Module
