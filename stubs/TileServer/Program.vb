' Stand-in for the online basemap tile service: starts TileService on 127.0.0.1 at the port given on the
' command line and serves until the process is stopped.
Public Module Program
    Public Function Main(args As String()) As Integer
        Dim port As Integer
        If args.Length < 1 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: mono TileServer.exe <port>")
            Return 2
        End If
        Dim service As New TileService(port)
        service.Start()
        Console.WriteLine("Tile service on http://127.0.0.1:" & port & "/ (any base path; <base>?f=json, <base>tile/{level}/{row}/{col})")
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function
End Module
