' Stands in for the MapWinGIS ActiveX map control: a raster layer placed by its world file.
Imports System.Drawing.Imaging
Imports System.IO

Namespace MapWinGIS

    Public Class Image
        Friend Bitmap As System.Drawing.Bitmap
        ' World file terms: pixel size in x and y (y negative) and the centre of the top-left pixel.
        Friend PixelX As Double = 1, PixelY As Double = -1, OriginX As Double, OriginY As Double

        ''' <summary>Opacity from 0 (invisible) to 1 (opaque).</summary>
        Public Property TransparencyPercent As Double = 1

        ''' <summary>The format is read from the bytes; the world file beside it (.pgw for .png, .jgw for .jpg, or .wld) places it.</summary>
        Public Function Open(ImageFileName As String, Optional fileType As ImageType = ImageType.USE_FILE_EXTENSION, Optional InRam As Boolean = False, Optional cb As Object = Nothing) As Boolean
            Try
                Using ms As New MemoryStream(File.ReadAllBytes(ImageFileName)), img = System.Drawing.Image.FromStream(ms)
                    Bitmap = New System.Drawing.Bitmap(img)
                End Using
            Catch ex As Exception
                Bitmap = Nothing
                Return False
            End Try
            Dim ext As String = Path.GetExtension(ImageFileName)
            Dim world As String = If(ext.Length >= 3, Path.ChangeExtension(ImageFileName, ext.Substring(1, 1) & ext.Substring(ext.Length - 1) & "w"), "")
            If Not File.Exists(world) Then world = Path.ChangeExtension(ImageFileName, ".wld")
            If File.Exists(world) Then
                Dim terms = File.ReadAllLines(world).Where(Function(l) l.Trim() <> "").Select(Function(l) Double.Parse(l, Globalization.CultureInfo.InvariantCulture)).ToArray()
                PixelX = terms(0) : PixelY = terms(3) : OriginX = terms(4) : OriginY = terms(5)
            End If
            Return True
        End Function

        ''' <summary>Releases the opened image.</summary>
        Public Sub Close()
            If Bitmap IsNot Nothing Then Bitmap.Dispose()
            Bitmap = Nothing
        End Sub

        Friend Sub Draw(g As Graphics, toPixel As Func(Of Double, Double, PointF))
            If Bitmap Is Nothing Then Return
            Dim topLeft As PointF = toPixel(OriginX - PixelX / 2, OriginY - PixelY / 2)
            Dim bottomRight As PointF = toPixel(OriginX + PixelX * (Bitmap.Width - 0.5), OriginY + PixelY * (Bitmap.Height - 0.5))
            Dim dest As New RectangleF(topLeft.X, topLeft.Y, bottomRight.X - topLeft.X, bottomRight.Y - topLeft.Y)
            Using attributes As New ImageAttributes
                attributes.SetColorMatrix(New ColorMatrix With {.Matrix33 = CSng(Math.Max(0, Math.Min(1, TransparencyPercent)))})
                g.DrawImage(Bitmap, Rectangle.Round(dest), 0, 0, Bitmap.Width, Bitmap.Height, GraphicsUnit.Pixel, attributes)
            End Using
        End Sub
    End Class

End Namespace
