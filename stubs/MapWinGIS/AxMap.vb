' Stands in for the MapWinGIS ActiveX map control (AxMapWinGIS.AxMap): a WinForms control that
' keeps a view (centre and map units per pixel), draws its layers with GDI+ in the order added
' and lets callers paint on its back buffer.
Namespace AxMapWinGIS

    Public Class _DMapEvents_OnDrawBackBufferEvent
        ''' <summary>Device context of the back buffer (Graphics.FromHdc); Long so that a 64-bit handle fits.</summary>
        Public backBuffer As Long

        Public Sub New(backBuffer As Long)
            Me.backBuffer = backBuffer
        End Sub
    End Class

    ''' <summary>
    ''' This stub carries only the pointer position, while the MapWinGIS event also carries the
    ''' pressed mouse button and the shift-key state.
    ''' </summary>
    Public Class _DMapEvents_MouseDownEvent
        Public x As Integer
        Public y As Integer

        Public Sub New(x As Integer, y As Integer)
            Me.x = x
            Me.y = y
        End Sub
    End Class

    Public Delegate Sub _DMapEvents_OnDrawBackBufferEventHandler(sender As Object, e As _DMapEvents_OnDrawBackBufferEvent)
    Public Delegate Sub _DMapEvents_MouseDownEventHandler(sender As Object, e As _DMapEvents_MouseDownEvent)

    Public Class AxMap
        Inherits Control

        Private Class Layer
            Public Handle As Integer
            Public Content As Object
            Public Visible As Boolean
        End Class

        ' Drawing order: the first layer is drawn first (at the bottom).
        Private ReadOnly _layers As New List(Of Layer)
        Private _nextHandle As Integer
        Private _centerX As Double, _centerY As Double
        Private _unitsPerPixel As Double = 1

        Public Event ExtentsChanged As EventHandler
        Public Event OnDrawBackBuffer As _DMapEvents_OnDrawBackBufferEventHandler
        Public Event MouseDownEvent As _DMapEvents_MouseDownEventHandler

        Public Property SendOnDrawBackBuffer As Boolean
        Public Property SendMouseDown As Boolean
        ''' <summary>Only kept: the zoom tools are MapControl's own.</summary>
        Public Property ZoomPercent As Double = 0.3

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Private ReadOnly Property PixelWidth As Integer
            Get
                Return Math.Max(Width, 1)
            End Get
        End Property

        Private ReadOnly Property PixelHeight As Integer
            Get
                Return Math.Max(Height, 1)
            End Get
        End Property

        ''' <summary>The visible rectangle; setting it fits the given rectangle into the control, centred.</summary>
        Public Property Extents As MapWinGIS.Extents
            Get
                Dim e As New MapWinGIS.Extents
                e.SetBounds(_centerX - PixelWidth / 2 * _unitsPerPixel, _centerY - PixelHeight / 2 * _unitsPerPixel,
                            _centerX + PixelWidth / 2 * _unitsPerPixel, _centerY + PixelHeight / 2 * _unitsPerPixel)
                Return e
            End Get
            Set(value As MapWinGIS.Extents)
                Dim upp As Double = Math.Max((value.xMax - value.xMin) / PixelWidth, (value.yMax - value.yMin) / PixelHeight)
                If upp > 0 Then _unitsPerPixel = upp
                _centerX = (value.xMin + value.xMax) / 2
                _centerY = (value.yMin + value.yMax) / 2
                ViewChanged()
            End Set
        End Property

        ''' <summary>Scale denominator at 96 pixels per inch: map units per pixel x 96 / 0.0254. Setting it keeps the centre.</summary>
        Public Property CurrentScale As Double
            Get
                Return _unitsPerPixel * 96 / 0.0254
            End Get
            Set(value As Double)
                If value <= 0 Then Return
                _unitsPerPixel = value * 0.0254 / 96
                ViewChanged()
            End Set
        End Property

        Private Sub ViewChanged()
            Invalidate()
            RaiseEvent ExtentsChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub ProjToPixel(projX As Double, projY As Double, ByRef pixelX As Double, ByRef pixelY As Double)
            pixelX = (projX - _centerX) / _unitsPerPixel + PixelWidth / 2
            pixelY = (_centerY - projY) / _unitsPerPixel + PixelHeight / 2
        End Sub

        Public Sub PixelToProj(pixelX As Double, pixelY As Double, ByRef projX As Double, ByRef projY As Double)
            projX = _centerX + (pixelX - PixelWidth / 2) * _unitsPerPixel
            projY = _centerY - (pixelY - PixelHeight / 2) * _unitsPerPixel
        End Sub

        ''' <summary>Takes a MapWinGIS.Shapefile or MapWinGIS.Image; returns the layer's handle, or -1 for anything else.</summary>
        Public Function AddLayer(Obj As Object, Visible As Boolean) As Integer
            If Not (TypeOf Obj Is MapWinGIS.Shapefile OrElse TypeOf Obj Is MapWinGIS.Image) Then Return -1
            _nextHandle += 1
            _layers.Add(New Layer With {.Handle = _nextHandle, .Content = Obj, .Visible = Visible})
            Invalidate()
            Return _nextHandle
        End Function

        Public Sub RemoveLayer(LayerHandle As Integer)
            _layers.RemoveAll(Function(l) l.Handle = LayerHandle)
            Invalidate()
        End Sub

        ''' <summary>Puts the layer under all others.</summary>
        Public Function MoveLayerBottom(LayerHandle As Integer) As Boolean
            Dim layer As Layer = _layers.Find(Function(l) l.Handle = LayerHandle)
            If layer Is Nothing Then Return False
            _layers.Remove(layer)
            _layers.Insert(0, layer)
            Invalidate()
            Return True
        End Function

        Public Property LayerVisible(LayerHandle As Integer) As Boolean
            Get
                Dim layer As Layer = _layers.Find(Function(l) l.Handle = LayerHandle)
                Return layer IsNot Nothing AndAlso layer.Visible
            End Get
            Set(value As Boolean)
                Dim layer As Layer = _layers.Find(Function(l) l.Handle = LayerHandle)
                If layer IsNot Nothing Then layer.Visible = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Repaints the map; the paint raises OnDrawBackBuffer while SendOnDrawBackBuffer is on.</summary>
        Public Sub Redraw()
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Using buffer As New Bitmap(PixelWidth, PixelHeight)
                Using g As Graphics = Graphics.FromImage(buffer)
                    g.Clear(BackColor)
                    g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                    For Each layer As Layer In _layers.ToArray()
                        If Not layer.Visible Then Continue For
                        If TypeOf layer.Content Is MapWinGIS.Shapefile Then
                            DirectCast(layer.Content, MapWinGIS.Shapefile).Draw(g, Function(c) ToPixel(c.X, c.Y))
                        Else
                            DirectCast(layer.Content, MapWinGIS.Image).Draw(g, AddressOf ToPixel)
                        End If
                    Next
                    If SendOnDrawBackBuffer Then
                        Dim hdc As IntPtr = g.GetHdc()
                        Try
                            RaiseEvent OnDrawBackBuffer(Me, New _DMapEvents_OnDrawBackBufferEvent(hdc.ToInt64()))
                        Finally
                            g.ReleaseHdc(hdc)
                        End Try
                    End If
                End Using
                e.Graphics.DrawImageUnscaled(buffer, 0, 0)
            End Using
            MyBase.OnPaint(e)
        End Sub

        Private Function ToPixel(x As Double, y As Double) As PointF
            Dim px, py As Double
            ProjToPixel(x, y, px, py)
            Return New PointF(CSng(px), CSng(py))
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If SendMouseDown Then RaiseEvent MouseDownEvent(Me, New _DMapEvents_MouseDownEvent(e.X, e.Y))
        End Sub
    End Class

End Namespace
