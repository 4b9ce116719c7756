' Example data for the meander visualization: reads MeanderImage rows as
' "DataInstanceID|LocationID|yyyy-MM-dd HH:mm:ss|t/f" (psql -tA) and writes, for each, an SQL
' UPDATE storing a JPEG of a river channel whose bends grow and move downstream year by year.
' The reference image (t) shows the channel of its own date; a frame shows that channel in grey
' under the channel of the frame's date.
Module Program

    Private Const W As Integer = 320
    Private Const H As Integer = 240

    ''' <summary>The channel t years after the reference image's date.</summary>
    Private Function Channel(nLocationID As Integer, t As Double) As PointF()
        Dim dWave As Double = 130 + (nLocationID Mod 7) * 12
        Dim pts As New List(Of PointF)
        For x As Integer = -10 To W + 10 Step 4
            Dim dAmp As Double = 25 + 9 * t + 6 * Math.Sin(x / 90.0 + nLocationID)
            pts.Add(New PointF(x, CSng(H / 2 + dAmp * Math.Sin(2 * Math.PI * (x - 14 * t) / dWave))))
        Next
        Return pts.ToArray()
    End Function

    Private Function Draw(nLocationID As Integer, dDate As Date, bReference As Boolean, dRef As Date) As Byte()
        Using bmp As New Bitmap(W, H), g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = SmoothingMode.AntiAlias
            g.Clear(Color.FromArgb(196, 222, 160))
            Using pen As New Pen(Color.FromArgb(150, 150, 150), 16)
                If Not bReference Then g.DrawCurve(pen, Channel(nLocationID, 0))
            End Using
            Using pen As New Pen(Color.FromArgb(40, 100, 200), 12)
                g.DrawCurve(pen, Channel(nLocationID, (dDate - dRef).TotalDays / 365.25))
            End Using
            Using f As New Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold)
                Dim sCaption As String = If(bReference, "Reference ", "") & "location " & nLocationID & ", " & dDate.ToString("yyyy-MM-dd")
                g.DrawString(sCaption, f, Brushes.Black, 6, 6)
            End Using
            Using ms As New MemoryStream()
                bmp.Save(ms, ImageFormat.Jpeg)
                Return ms.ToArray()
            End Using
        End Using
    End Function

    Sub Main()
        Dim rows As New List(Of String())
        Dim sLine As String = Console.In.ReadLine()
        While sLine IsNot Nothing
            If sLine.Trim().Length > 0 Then rows.Add(sLine.Trim().Split("|"c))
            sLine = Console.In.ReadLine()
        End While
        For Each r In rows
            Dim nInstance As Integer = CInt(r(0)), nLocation As Integer = CInt(r(1))
            Dim dDate As Date = Date.ParseExact(r(2), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Dim bReference As Boolean = (r(3) = "t")
            ' A frame is drawn over the channel of its location's reference image.
            Dim dRef As Date = dDate
            For Each o In rows
                If o(0) = r(0) AndAlso o(1) = r(1) AndAlso o(3) = "t" Then dRef = Date.ParseExact(o(2), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Next
            Dim sHex As String = BitConverter.ToString(Draw(nLocation, dDate, bReference, dRef)).Replace("-", "")
            Console.WriteLine("UPDATE MeanderImage SET Image = decode('{0}', 'hex') WHERE DataInstanceID = {1} AND LocationID = {2} AND Date = '{3}';",
                              sHex, nInstance, nLocation, r(2))
        Next
    End Sub

End Module
