' Stand-in for System.Windows.Forms.DataVisualization.Charting.Chart (Mono ships only an empty shell of it):
' the members OBSARIA.map's GraphControl and PopupChart use, drawn plainly with GDI+ from the series' points:
' background, titles, a legend, one plot area with grid, axes, axis labels and titles, and each series as a
' line or as points.

Public Class Chart
    Inherits Control
    Implements Global.System.ComponentModel.ISupportInitialize

    Private _backGradientStyle As GradientStyle = GradientStyle.None

    Public ReadOnly Property ChartAreas As ChartAreaCollection
    Public ReadOnly Property Legends As LegendCollection
    Public ReadOnly Property Series As SeriesCollection
    Public ReadOnly Property Titles As TitleCollection

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                 ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        BackColor = Color.White
        ChartAreas = New ChartAreaCollection(Me)
        Legends = New LegendCollection(Me)
        Series = New SeriesCollection(Me)
        Titles = New TitleCollection(Me)
    End Sub

    ''' <summary>TopBottom shades the background from BackColor at the top to white at the bottom.</summary>
    Public Property BackGradientStyle As GradientStyle
        Get
            Return _backGradientStyle
        End Get
        Set(value As GradientStyle)
            _backGradientStyle = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ChartPainter.Paint(Me, e.Graphics, ClientRectangle)
    End Sub

    Public Sub BeginInit() Implements Global.System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements Global.System.ComponentModel.ISupportInitialize.EndInit
        Invalidate()
    End Sub
End Class

''' <summary>Draws a chart into a rectangle of a Graphics.</summary>
Friend NotInheritable Class ChartPainter
    Private Shared ReadOnly Palette As Color() = {Color.FromArgb(31, 88, 196), Color.FromArgb(214, 96, 24),
        Color.FromArgb(46, 139, 60), Color.FromArgb(150, 40, 160), Color.FromArgb(200, 30, 50)}

    Friend Shared Sub Paint(chart As Chart, g As Graphics, bounds As Rectangle)
        If bounds.Width <= 0 OrElse bounds.Height <= 0 Then Return
        g.SmoothingMode = SmoothingMode.AntiAlias
        If chart.BackGradientStyle = GradientStyle.TopBottom Then
            Using b As New LinearGradientBrush(bounds, chart.BackColor, Color.White, LinearGradientMode.Vertical)
                g.FillRectangle(b, bounds)
            End Using
        Else
            Using b As New SolidBrush(chart.BackColor)
                g.FillRectangle(b, bounds)
            End Using
        End If

        Dim r As New RectangleF(bounds.X + 6, bounds.Y + 6, bounds.Width - 12, bounds.Height - 12)
        Dim center As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

        For Each t As Title In chart.Titles
            If String.IsNullOrEmpty(t.Text) Then Continue For
            Dim f As Font = If(t.Font, chart.Font)
            Dim h As Single = g.MeasureString(t.Text, f, CInt(Math.Max(1, r.Width))).Height
            g.DrawString(t.Text, f, Brushes.Black, New RectangleF(r.X, r.Y, r.Width, h), center)
            r.Y += h + 4
            r.Height -= h + 4
        Next

        Dim allSeries As List(Of Series) = chart.Series.ToList()
        Dim entries As List(Of Series) = allSeries.Where(Function(s) s.IsVisibleInLegend AndAlso chart.Legends.Count > 0).ToList()
        If entries.Count > 0 Then
            Dim lh As Single = chart.Font.GetHeight(g) + 4
            Dim w As Single = entries.Max(Function(s) g.MeasureString(s.Name, chart.Font).Width) + 32
            Dim box As New RectangleF(r.Right - w, r.Y + (r.Height - entries.Count * lh - 8) / 2, w, entries.Count * lh + 8)
            g.FillRectangle(Brushes.White, box)
            g.DrawRectangle(Pens.Gray, box.X, box.Y, box.Width, box.Height)
            For i As Integer = 0 To entries.Count - 1
                Dim y As Single = box.Y + 4 + i * lh
                Using b As New SolidBrush(SeriesColor(allSeries, entries(i)))
                    g.FillRectangle(b, box.X + 6, y + lh / 2 - 4, 16, 8)
                End Using
                g.DrawString(entries(i).Name, chart.Font, Brushes.Black, box.X + 26, y + 2)
            Next
            r.Width -= w + 6
        End If

        If chart.ChartAreas.Count = 0 Then Return
        ' Only the first chart area is drawn, and every series goes into it, unlike the framework
        ' Chart, which lays out and draws each chart area in the collection.
        Dim area As ChartArea = chart.ChartAreas(0)
        ' A series whose ChartArea names no area in the collection is still plotted here, in the
        ' first area.
        Dim inArea As List(Of Series) = allSeries.Where(Function(s) String.IsNullOrEmpty(s.ChartArea) OrElse s.ChartArea = area.Name OrElse
                                                             Not chart.ChartAreas.Any(Function(a) a.Name = s.ChartArea)).ToList()
        Dim points As List(Of DataPoint) = inArea.SelectMany(Function(s) s.Points).ToList()
        Dim xs As AxisScale = AxisScale.Make(points.Select(Function(p) p.XValue),
                                             inArea.Any(Function(s) s.XValueType = ChartValueType.DateTime))
        ' Only the first Y value of each point is scaled and plotted; any further Y values are
        ' ignored.
        Dim ys As AxisScale = AxisScale.Make(points.Where(Function(p) p.YValues.Length > 0).Select(Function(p) p.YValues(0)), False)

        Dim lf As Font = chart.Font
        Dim lh2 As Single = lf.GetHeight(g)
        Dim xTitleFont As Font = If(area.AxisX.TitleFont, chart.Font)
        Dim yTitleFont As Font = If(area.AxisY.TitleFont, chart.Font)
        Dim left As Single = ys.Ticks.Select(Function(v) g.MeasureString(ys.Label(v), lf).Width).DefaultIfEmpty(0).Max() + 6
        If Not String.IsNullOrEmpty(area.AxisY.Title) Then left += yTitleFont.GetHeight(g) + 4
        Dim bottom As Single = lh2 + 6
        If Not String.IsNullOrEmpty(area.AxisX.Title) Then bottom += xTitleFont.GetHeight(g) + 4
        Dim right As Single = xs.Ticks.Select(Function(v) g.MeasureString(xs.Label(v), lf).Width / 2).DefaultIfEmpty(0).Max() + 2
        Dim plot As New RectangleF(r.X + left, r.Y + lh2 / 2, r.Width - left - right, r.Height - lh2 / 2 - bottom)
        If plot.Width < 4 OrElse plot.Height < 4 Then Return

        If area.ShadowOffset > 0 Then
            Dim o As Single = area.ShadowOffset
            Using b As New SolidBrush(Color.FromArgb(80, Color.Black))
                g.FillRectangle(b, plot.Right, plot.Y + o, o, plot.Height)
                g.FillRectangle(b, plot.X + o, plot.Bottom, plot.Width - o, o)
            End Using
        End If

        Dim right2 As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
        Using gp As New Pen(area.AxisY.MajorGrid.LineColor)
            For Each v As Double In ys.Ticks
                Dim y As Single = plot.Bottom - CSng(ys.Fraction(v)) * plot.Height
                g.DrawLine(gp, plot.Left, y, plot.Right, y)
                g.DrawString(ys.Label(v), lf, Brushes.Black, plot.Left - 4, y, right2)
            Next
        End Using
        Using gp As New Pen(area.AxisX.MajorGrid.LineColor)
            For Each v As Double In xs.Ticks
                Dim x As Single = plot.Left + CSng(xs.Fraction(v)) * plot.Width
                g.DrawLine(gp, x, plot.Top, x, plot.Bottom)
                g.DrawString(xs.Label(v), lf, Brushes.Black, x, plot.Bottom + 3 + lh2 / 2, center)
            Next
        End Using
        g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
        g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom)
        ' The border is always drawn as a solid line, whatever dash style is set, unlike the
        ' framework Chart, which draws it in the chosen ChartDashStyle.
        If area.BorderDashStyle <> ChartDashStyle.NotSet AndAlso area.BorderWidth > 0 Then
            Using bp As New Pen(area.BorderColor, area.BorderWidth)
                g.DrawRectangle(bp, plot.X, plot.Y, plot.Width, plot.Height)
            End Using
        End If

        If Not String.IsNullOrEmpty(area.AxisX.Title) Then
            Using b As New SolidBrush(area.AxisX.TitleForeColor)
                Dim h As Single = xTitleFont.GetHeight(g)
                g.DrawString(area.AxisX.Title, xTitleFont, b, New RectangleF(plot.X, r.Bottom - h, plot.Width, h), center)
            End Using
        End If
        If Not String.IsNullOrEmpty(area.AxisY.Title) Then
            Using b As New SolidBrush(area.AxisY.TitleForeColor)
                Dim h As Single = yTitleFont.GetHeight(g)
                Dim state As GraphicsState = g.Save()
                g.TranslateTransform(r.X + h / 2, plot.Y + plot.Height / 2)
                g.RotateTransform(-90)
                g.DrawString(area.AxisY.Title, yTitleFont, b, New RectangleF(-plot.Height / 2, -h / 2, plot.Height, h), center)
                g.Restore(state)
            End Using
        End If

        Dim clip As RectangleF = plot
        clip.Inflate(4, 4)
        g.SetClip(clip)
        For Each s As Series In inArea
            Dim pts As PointF() = s.Points.Where(Function(p) p.YValues.Length > 0).Select(
                Function(p) New PointF(plot.Left + CSng(xs.Fraction(p.XValue)) * plot.Width,
                                       plot.Bottom - CSng(ys.Fraction(p.YValues(0))) * plot.Height)).ToArray()
            Dim c As Color = SeriesColor(allSeries, s)
            ' Only SeriesChartType.Line is drawn as a line, and only when it has at least two
            ' points. Every other chart type, such as Column, Bar or Area, falls through to round
            ' markers, whereas the framework Chart draws each type in its own form.
            If s.ChartType = SeriesChartType.Line AndAlso pts.Length >= 2 Then
                If s.ShadowOffset > 0 Then
                    Using sp As New Pen(Color.FromArgb(80, Color.Black), Math.Max(1, s.BorderWidth))
                        g.DrawLines(sp, pts.Select(Function(p) New PointF(p.X + s.ShadowOffset, p.Y + s.ShadowOffset)).ToArray())
                    End Using
                End If
                Using lp As New Pen(c, Math.Max(1, s.BorderWidth)) With {.LineJoin = LineJoin.Round}
                    g.DrawLines(lp, pts)
                End Using
            Else
                Dim m As Single = 3 + Math.Max(1, s.BorderWidth)
                Using b As New SolidBrush(c)
                    For Each p As PointF In pts
                        g.FillEllipse(b, p.X - m, p.Y - m, 2 * m, 2 * m)
                    Next
                End Using
            End If
        Next
        g.ResetClip()
    End Sub

    Private Shared Function SeriesColor(all As List(Of Series), s As Series) As Color
        ' Colours come from this fixed list of five, by the series' index, so the sixth series
        ' reuses the first colour. A series' own Color setting is not read here.
        Return Palette(Math.Max(0, all.IndexOf(s)) Mod Palette.Length)
    End Function
End Class

''' <summary>Range, ticks and labels of one axis. Date values are OLE automation dates.</summary>
Friend Class AxisScale
    Public Min, Max As Double
    Public ReadOnly Ticks As New List(Of Double)
    Private _isDate As Boolean
    Private _format As String

    Public Shared Function Make(values As IEnumerable(Of Double), isDate As Boolean) As AxisScale
        Dim v As List(Of Double) = values.Where(Function(d) Not Double.IsNaN(d) AndAlso Not Double.IsInfinity(d)).ToList()
        Dim lo As Double = If(v.Count > 0, v.Min(), 0.0)
        Dim hi As Double = If(v.Count > 0, v.Max(), 1.0)
        If hi = lo Then
            Dim d As Double = If(isDate OrElse lo = 0, 1.0, Math.Abs(lo) * 0.1)
            lo -= d
            hi += d
        End If
        Dim a As New AxisScale With {._isDate = isDate, .Min = lo, .Max = hi}
        If isDate AndAlso hi - lo >= 3 * 365.25 Then
            ' Yearly ticks on the first of January.
            Dim y0 As Integer = Date.FromOADate(lo).Year, y1 As Integer = Date.FromOADate(hi).Year
            Dim stp As Integer = CInt(Math.Max(1, NiceStep((y1 - y0) / 5.0)))
            For y As Integer = CInt(Math.Ceiling(y0 / stp)) * stp To y1 Step stp
                Dim t As Double = New Date(y, 1, 1).ToOADate()
                If t >= lo AndAlso t <= hi Then a.Ticks.Add(t)
            Next
            a._format = "yyyy"
        ElseIf isDate Then
            Dim stp As Double = Math.Max(1, NiceStep((hi - lo) / 5))
            For i As Integer = CInt(Math.Ceiling(lo / stp)) To CInt(Math.Floor(hi / stp))
                a.Ticks.Add(i * stp)
            Next
            a._format = "d"
        Else
            Dim stp As Double = NiceStep((hi - lo) / 5)
            a.Min = Math.Floor(lo / stp) * stp
            a.Max = Math.Ceiling(hi / stp) * stp
            For i As Integer = 0 To CInt(Math.Round((a.Max - a.Min) / stp))
                a.Ticks.Add(a.Min + i * stp)
            Next
            a._format = "F" & Math.Max(0, -CInt(Math.Floor(Math.Log10(stp))))
        End If
        Return a
    End Function

    Public Function Label(v As Double) As String
        Return If(_isDate, Date.FromOADate(v).ToString(_format), v.ToString(_format))
    End Function

    Public Function Fraction(v As Double) As Double
        Return (v - Min) / (Max - Min)
    End Function

    Private Shared Function NiceStep(raw As Double) As Double
        If raw <= 0 Then Return 1
        Dim p As Double = 10 ^ Math.Floor(Math.Log10(raw))
        Dim f As Double = raw / p
        Return If(f <= 1, 1, If(f <= 2, 2, If(f <= 5, 5, 10))) * p
    End Function
End Class
