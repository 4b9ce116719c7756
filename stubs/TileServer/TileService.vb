' Stand-in for the online basemap tile service (a Web Mercator tiled map service). Under any base path it
' answers "<base>?f=json" with the tiling scheme (origin and the list of levels with their resolution and
' scale, invariant decimals) and "<base>tile/{level}/{row}/{col}" with a 256 x 256 PNG drawn from the tile's
' position: a colour from its longitude and latitude (shifted per base path, so two services differ), a grid,
' and its level, row and column written on it. Listens on 127.0.0.1 only.
Public Class TileService
    Public Const TileSize As Integer = 256
    Public Const LevelCount As Integer = 20
    ''' <summary>Half the Web Mercator world width in metres (pi times the WGS 84 semi-major axis).</summary>
    Public Const OriginY As Double = Math.PI * 6378137.0
    Public Const OriginX As Double = -OriginY

    Private ReadOnly _listener As New HttpListener()
    Private Shared ReadOnly _drawing As New Object()
    Private _thread As Thread

    Public Sub New(port As Integer)
        _listener.Prefixes.Add("http://127.0.0.1:" & port.ToString(CultureInfo.InvariantCulture) & "/")
    End Sub

    Public Sub Start()
        _listener.Start()
        _thread = New Thread(AddressOf Listen) With {.IsBackground = True}
        _thread.Start()
    End Sub

    Public Sub [Stop]()
        _listener.Close()
    End Sub

    Private Sub Listen()
        While _listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = _listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            ThreadPool.QueueUserWorkItem(Sub(state) Handle(ctx))
        End While
    End Sub

    Private Shared Sub Handle(ctx As HttpListenerContext)
        Try
            Dim path As String = ctx.Request.Url.AbsolutePath
            Dim m As Match = Regex.Match(path, "^(.*/)tile/(\d+)/(\d+)/(\d+)/?$")
            If m.Success Then
                Dim png As Byte()
                ' One tile drawn at a time: Mono's GDI+ (libgdiplus) aborts the process when requests draw at once.
                SyncLock _drawing
                    png = TilePng(m.Groups(1).Value, Integer.Parse(m.Groups(2).Value),
                                  Integer.Parse(m.Groups(3).Value), Integer.Parse(m.Groups(4).Value))
                End SyncLock
                If png Is Nothing Then
                    Reply(ctx, 404, "text/plain", Encoding.UTF8.GetBytes("no such tile"))
                Else
                    Reply(ctx, 200, "image/png", png)
                End If
            ElseIf String.Equals(ctx.Request.QueryString("f"), "json", StringComparison.OrdinalIgnoreCase) Then
                Reply(ctx, 200, "application/json", Encoding.UTF8.GetBytes(ServiceJson()))
            Else
                Reply(ctx, 404, "text/plain", Encoding.UTF8.GetBytes("ask <base>?f=json or <base>tile/{level}/{row}/{col}"))
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Try
                ctx.Response.Abort()
            Catch
            End Try
        End Try
    End Sub

    Private Shared Sub Reply(ctx As HttpListenerContext, status As Integer, contentType As String, body As Byte())
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = contentType
        ctx.Response.ContentLength64 = body.Length
        ctx.Response.OutputStream.Write(body, 0, body.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>Metres per pixel at a level: the world width over the level's pixel count.</summary>
    Public Shared Function Resolution(level As Integer) As Double
        Return 2 * OriginY / TileSize / Math.Pow(2, level)
    End Function

    ''' <summary>The tiling scheme: each level's map scale is its resolution at 96 dots per inch.</summary>
    Public Shared Function ServiceJson() As String
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim lods As New List(Of String)
        For level As Integer = 0 To LevelCount - 1
            Dim res As Double = Resolution(level)
            lods.Add("{""level"":" & level.ToString(inv) & ",""resolution"":" & res.ToString("R", inv) &
                     ",""scale"":" & (res * 96 / 0.0254).ToString("R", inv) & "}")
        Next
        Return "{""serviceDescription"":""Local stand-in tile service"",""tileInfo"":{""rows"":" & TileSize & ",""cols"":" & TileSize &
               ",""dpi"":96,""format"":""PNG"",""origin"":{""x"":" & OriginX.ToString("R", inv) & ",""y"":" & OriginY.ToString("R", inv) &
               "},""spatialReference"":{""wkid"":102100},""lods"":[" & String.Join(",", lods) & "]}}"
    End Function

    ''' <summary>The tile's picture, or Nothing when the level, row or column lies outside the scheme.</summary>
    Public Shared Function TilePng(basePath As String, level As Integer, row As Integer, col As Integer) As Byte()
        If level >= LevelCount Then Return Nothing
        Dim n As Double = Math.Pow(2, level)
        If row >= n OrElse col >= n Then Return Nothing

        ' Centre of the tile in longitude and latitude.
        Dim span As Double = TileSize * Resolution(level)
        Dim x As Double = OriginX + (col + 0.5) * span
        Dim y As Double = OriginY - (row + 0.5) * span
        Dim lon As Double = x / 6378137.0 * 180 / Math.PI
        Dim lat As Double = Math.Atan(Math.Sinh(y / 6378137.0)) * 180 / Math.PI

        Dim hueShift As Integer = basePath.Sum(Function(c) AscW(c)) Mod 360
        Dim fill As Color = FromHsl((lon + 180 + hueShift) Mod 360, 0.45, 0.55 + 0.3 * Math.Abs(lat) / 90)
        Dim line As Color = FromHsl((lon + 180 + hueShift) Mod 360, 0.45, 0.4)

        Using bmp As New Bitmap(TileSize, TileSize), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(fill)
            Using p As New Pen(Color.FromArgb(90, line))
                For i As Integer = 32 To TileSize - 1 Step 32
                    g.DrawLine(p, i, 0, i, TileSize)
                    g.DrawLine(p, 0, i, TileSize, i)
                Next
            End Using
            Using p As New Pen(line, 2)
                g.DrawRectangle(p, 1, 1, TileSize - 2, TileSize - 2)
            End Using
            Using f As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold), b As New SolidBrush(line),
                  fmt As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(String.Format(CultureInfo.InvariantCulture, "level {0}{3}row {1}  col {2}{3}{4:0.00}°, {5:0.00}°",
                                           level, row, col, vbLf, lat, lon), f, b, New RectangleF(0, 0, TileSize, TileSize), fmt)
            End Using
            Using ms As New MemoryStream()
                bmp.Save(ms, Imaging.ImageFormat.Png)
                Return ms.ToArray()
            End Using
        End Using
    End Function

    Private Shared Function FromHsl(h As Double, s As Double, l As Double) As Color
        Dim c As Double = (1 - Math.Abs(2 * l - 1)) * s
        Dim hp As Double = h / 60
        Dim xx As Double = c * (1 - Math.Abs(hp Mod 2 - 1))
        Dim r, g, b As Double
        Select Case CInt(Math.Floor(hp))
            Case 0 : r = c : g = xx
            Case 1 : r = xx : g = c
            Case 2 : g = c : b = xx
            Case 3 : g = xx : b = c
            Case 4 : r = xx : b = c
            Case Else : r = c : b = xx
        End Select
        Dim m As Double = l - c / 2
        Return Color.FromArgb(CInt((r + m) * 255), CInt((g + m) * 255), CInt((b + m) * 255))
    End Function
End Class
