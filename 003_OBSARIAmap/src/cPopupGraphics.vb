Imports System.Drawing.Drawing2D

''' <summary>
''' The popup graphics (rectangle and arrow)
''' </summary>
Public Class cPopupGraphics
    ''' <summary>
    ''' Is the popup visible
    ''' </summary>
    Private _visible As Boolean = True
    ''' <summary>
    ''' The point on the map, corresponding to lat-lon or pixel location, to which the popup is attached
    ''' </summary>
    Private _FixedPoint As Point
    ''' <summary>
    ''' The center of the recttangle (which will be moved away from the fixed point along the arrow angle, by the arrow length
    ''' </summary>
    Private _popupcenter As Point
    ''' <summary>
    ''' The length of the triangular arrow from the FixedPoint to the popup
    ''' </summary>
    Private _trianglelength As Double = 50
    ''' <summary>
    ''' The angle of the triangular arrow
    ''' </summary>
    Private _triangleangle As Double = -90
    ''' <summary>
    ''' The width of the triangular arrow
    ''' </summary>
    Private _trianglewidth As Double = 20
    Private _rectanglewidth As Integer = 60 ' the width of the rectangular popup
    Private _rectangleheight As Integer = 40 ' the height of the rectangular popup
    ''' <summary>
    ''' Constructor for the popup object
    ''' </summary>
    ''' <param name="FixedPoint">The lat-lon / pixel location to which the popup will be attached (where the tip of the arrow is)</param>
    ''' <param name="rectanglewidth">The width of the rectangular popup</param>
    ''' <param name="rectangleheight">The height of the rectangular popup</param>
    ''' <param name="trianglelength">The length of the arrow (line between the fixed point and the center of the recttangular popup)</param>
    ''' <param name="trianglewidth">The width of the arrow head</param>
    Public Sub New(ByVal FixedPoint As Point, ByVal rectanglewidth As Integer, ByVal rectangleheight As Integer, _
                    ByVal trianglelength As Integer, ByVal trianglewidth As Integer)
        _FixedPoint = FixedPoint
        _rectanglewidth = rectanglewidth
        _rectangleheight = rectangleheight
        _trianglelength = trianglelength
        _trianglewidth = trianglewidth
    End Sub
    ''' <summary>
    ''' Draw the popup (arrow and rectangle)
    ''' </summary>
    ''' <remarks>http://www.java2s.com/Tutorial/VB/0261__2D-Graphics/Rotation.htm</remarks>
    Public Sub DrawPopup(ByRef g As System.Drawing.Graphics)
        'Calculate the center of the popup
        _popupcenter = New Point
        ' The constructor never sets the angle, so it stays at -90 degrees. There cos is 0 and sin
        ' is -1, placing the centre straight above the fixed point because screen Y grows
        ' downward. FixedPoint (100, 200) with length 50 gives (100, 150).
        _popupcenter.X = CType(_FixedPoint.X + Math.Cos(_triangleangle * Math.PI / 180) * _trianglelength, Integer)
        _popupcenter.Y = CType(_FixedPoint.Y + Math.Sin(_triangleangle * Math.PI / 180) * _trianglelength, Integer)

        g.SmoothingMode = SmoothingMode.AntiAlias

        Dim pen As Pen

        ' Math.Round rounds .5 to even. Width 61 around centre x 100 gives 100 - 30.5 = 69.5,
        ' rounded to 70.
        Dim topleftX As Integer = CType(Math.Round(_popupcenter.X - _rectanglewidth / 2), Integer)
        Dim topleftY As Integer = CType(Math.Round(_popupcenter.Y - _rectangleheight / 2), Integer)

        Dim radius As Integer = 25
        ' Passed as the tail's base width. Width 400 gives 400*0.1 - 5 = 35; width 60 gives 1.
        Dim tailWidth As Integer = CType(_rectanglewidth * 0.1, Integer) - 5
        ' Passed as how far the tail tip lies below the body, so the tip reaches the fixed point.
        Dim tailHeight As Integer = _FixedPoint.Y - (topleftY + _rectangleheight - 20)

        ' The body is inset 20 pixels on each side, and the corner arcs bulge out by radius 25.
        ' The outline therefore spans from topleftX - 5 to topleftX + rectanglewidth + 5.
        Dim oGraphicsPath As Drawing2D.GraphicsPath = CreateRoundedRectanglePath(topleftX + 20, topleftY + 20, _
                                                                                 _rectanglewidth - 40, _rectangleheight - 40, _
                                                                                 tailWidth, tailHeight, radius)
        ' The same shape shifted 15 pixels right and down serves as the drop shadow.
        Dim ShadowGrPath As Drawing2D.GraphicsPath = CreateRoundedRectanglePath(topleftX + 35, topleftY + 35, _
                                                                                _rectanglewidth - 40, _rectangleheight - 40, _
                                                                                tailWidth, tailHeight, radius)

        Dim shadowRegion As New Region(ShadowGrPath)


        Dim shadowColor As Color = Color.FromArgb(40, Color.Black)
        ' The shadow is filled first so the body paints over it. Alpha 40 of 255 keeps it faint.
        Using shadowBrush As New SolidBrush(shadowColor)
            g.FillRegion(shadowBrush, shadowRegion)
        End Using

        pen = New Pen(System.Drawing.Color.FromArgb(235, 226, 100), 3)
        Dim rgn As New Region(oGraphicsPath)
        g.FillRegion(Brushes.LemonChiffon, rgn)
        g.DrawPath(pen, oGraphicsPath)
        pen.Dispose()
        rgn.Dispose()
        shadowRegion.Dispose()
        oGraphicsPath.Dispose()
        ShadowGrPath.Dispose()


    End Sub ' DrawPopup

    ''' <summary>
    ''' Builds a closed outline around the box x, y, width, height. Corners of radius edgesize lie
    ''' outside the box, and a tail hangs from the middle of the bottom edge.
    ''' </summary>
    Private Function CreateRoundedRectanglePath(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, _
                                                ByVal trianglewidth As Integer, ByVal triangleheight As Integer, ByVal edgesize As Integer) _
                                                    As System.Drawing.Drawing2D.GraphicsPath

        Dim oGraphicsPath As New Drawing2D.GraphicsPath
        oGraphicsPath.StartFigure()
        ' Each arc's bounding square is 2*edgesize wide and centred on a box corner, so the arcs
        ' meet edges drawn edgesize outside the box.
        Dim TopLeft As New Rectangle(x - edgesize, y - edgesize, edgesize * 2, edgesize * 2)
        Dim TopRight As New Rectangle(x + width - edgesize, y - edgesize, edgesize * 2, edgesize * 2)
        Dim BottomRight As New Rectangle(x + width - edgesize, y + height - edgesize, edgesize * 2, edgesize * 2)
        Dim BottomLeft As New Rectangle(x - edgesize, y + height - edgesize, edgesize * 2, edgesize * 2)

        ' The path starts at the tail tip and runs left along the bottom, up the left side, across
        ' the top and down the right side. The tip only shows below the bottom edge when
        ' triangleheight exceeds edgesize.
        oGraphicsPath.AddLine(CInt(x + width / 2), CInt(y + height + triangleheight), _
                              CInt(x + width / 2 - trianglewidth / 2), CInt(y + height + edgesize))
        oGraphicsPath.AddLine(CInt(x + width / 2 - trianglewidth / 2), CInt(y + height + edgesize), _
                              x, CInt(y + height + edgesize))
        oGraphicsPath.AddArc(BottomLeft, 90, 90)
        oGraphicsPath.AddLine(CInt(x - edgesize), CInt(y + height), _
                              CInt(x - edgesize), CInt(y + edgesize))

        oGraphicsPath.AddArc(TopLeft, 180, 90)
        oGraphicsPath.AddLine(CInt(x + 0), CInt(y - edgesize), _
                              CInt(x + width), CInt(y - edgesize))
        oGraphicsPath.AddArc(TopRight, 270, 90)
        oGraphicsPath.AddLine(CInt(x + width + edgesize), y, _
                              CInt(x + width + edgesize), CInt(y + height))
        oGraphicsPath.AddArc(BottomRight, 0, 90)
        oGraphicsPath.AddLine(CInt(x + width), CInt(y + height + edgesize), _
                              CInt(x + width / 2 + trianglewidth / 2), CInt(y + height + edgesize))
        ' CloseFigure adds the last side, from the right base of the tail back to the tip.
        oGraphicsPath.CloseFigure()

        Return oGraphicsPath

    End Function

End Class 'cPopupGraphics
