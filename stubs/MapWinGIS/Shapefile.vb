' Stands in for the MapWinGIS ActiveX map control: a shapefile layer. Reading is handed on to
' NetTopologySuite.IO.Esri.Shapefile, reprojection to ProjNET, shape repair to NetTopologySuite.
Imports System.Drawing.Drawing2D
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.Geometries.Utilities
Imports ProjNet.CoordinateSystems.Transformations

Namespace MapWinGIS

    Public Class Shapefile
        Private _shapes As New List(Of Shape)
        Private _projection As GeoProjection
        Private _type As ShpfileType
        Private _undoShapes As List(Of Shape)
        Private _undoRows As List(Of Object())

        Public ReadOnly Property Table As New Table
        Public ReadOnly Property Categories As ShapefileCategories

        Public Sub New()
            Categories = New ShapefileCategories(Me)
        End Sub

        Public ReadOnly Property ShapefileType As ShpfileType
            Get
                Return _type
            End Get
        End Property

        Public ReadOnly Property NumShapes As Integer
            Get
                Return _shapes.Count
            End Get
        End Property

        Public ReadOnly Property Shape(ShapeIndex As Integer) As Shape
            Get
                Return _shapes(ShapeIndex)
            End Get
        End Property

        Public ReadOnly Property CellValue(FieldIndex As Integer, ShapeIndex As Integer) As Object
            Get
                Return Table.Rows(ShapeIndex)(FieldIndex)
            End Get
        End Property

        ''' <summary>Reads the .shp, .dbf and (when there is one) the .prj; False when the files can't be read.</summary>
        Public Function Open(ShapefileFilename As String, Optional cb As Object = Nothing) As Boolean
            Close()
            Try
                Using reader = Global.NetTopologySuite.IO.Esri.Shapefile.OpenRead(ShapefileFilename)
                    _type = CType(CInt(reader.ShapeType), ShpfileType)
                    For Each field In reader.Fields
                        Table.FieldNames.Add(field.Name)
                    Next
                    While reader.Read()
                        _shapes.Add(New Shape(reader.Geometry, _type))
                        Table.Rows.Add(reader.Fields.Select(Function(field) field.Value).ToArray())
                    End While
                    If Not String.IsNullOrEmpty(reader.Projection) Then
                        Dim prj As New GeoProjection
                        If prj.ImportFromWKT(reader.Projection) Then _projection = prj
                    End If
                End Using
                Return True
            Catch ex As Exception
                Close()
                Return False
            End Try
        End Function

        Public Function Close() As Boolean
            _shapes.Clear()
            Table.FieldNames.Clear()
            Table.Rows.Clear()
            Categories.Clear()
            _projection = Nothing
            Return True
        End Function

        ''' <summary>A copy in the given projection; Nothing when either projection is unknown (no .prj).</summary>
        Public Function Reproject(newProjection As GeoProjection, ByRef reprojectedCount As Integer) As Shapefile
            If _projection Is Nothing OrElse newProjection Is Nothing OrElse newProjection.CoordinateSystem Is Nothing Then Return Nothing
            Dim filter As New ProjectionFilter(_projection.TransformTo(newProjection))
            Dim result As Shapefile = CopyWith(Function(g)
                                                   Dim copy As Geometry = g.Copy()
                                                   copy.Apply(filter)
                                                   copy.GeometryChanged()
                                                   Return copy
                                               End Function)
            result._projection = newProjection
            reprojectedCount = result.NumShapes
            Return result
        End Function

        ''' <summary>A copy whose invalid shapes are repaired.</summary>
        Public Function FixUpShapes(ByRef retVal As Shapefile) As Boolean
            retVal = CopyWith(Function(g) GeometryFixer.Fix(g))
            retVal._projection = _projection
            Return True
        End Function

        Private Function CopyWith(change As Func(Of Geometry, Geometry)) As Shapefile
            Dim result As New Shapefile
            result._type = _type
            result.Table.FieldNames.AddRange(Table.FieldNames)
            For i As Integer = 0 To _shapes.Count - 1
                Dim g As Geometry = _shapes(i).Geometry
                result._shapes.Add(New Shape(If(g Is Nothing, Nothing, change(g)), _type))
                result.Table.Rows.Add(CType(Table.Rows(i).Clone(), Object()))
            Next
            Return result
        End Function

        Public Function StartEditingShapes(Optional StartEditTable As Boolean = True, Optional cb As Object = Nothing) As Boolean
            _undoShapes = New List(Of Shape)(_shapes)
            _undoRows = New List(Of Object())(Table.Rows)
            Return True
        End Function

        ''' <summary>Only while editing; the shape's row goes with it.</summary>
        Public Function EditDeleteShape(ShapeIndex As Integer) As Boolean
            If _undoShapes Is Nothing OrElse ShapeIndex < 0 OrElse ShapeIndex >= _shapes.Count Then Return False
            _shapes.RemoveAt(ShapeIndex)
            Table.Rows.RemoveAt(ShapeIndex)
            Return True
        End Function

        ''' <summary>With ApplyChanges False the shapes and rows go back to what they were at StartEditingShapes.</summary>
        Public Function StopEditingShapes(Optional ApplyChanges As Boolean = True, Optional StopEditTable As Boolean = True, Optional cb As Object = Nothing) As Boolean
            ' With ApplyChanges True this stub only keeps the edits in memory, while MapWinGIS's
            ' StopEditingShapes also saves them to the shapefile on disk.
            If _undoShapes Is Nothing Then Return False
            If Not ApplyChanges Then
                _shapes = _undoShapes
                Table.Rows.Clear()
                Table.Rows.AddRange(_undoRows)
            End If
            _undoShapes = Nothing
            _undoRows = Nothing
            Return True
        End Function

        ''' <summary>Paints every shape with its category's drawing options (the defaults without one).</summary>
        Friend Sub Draw(g As Graphics, toPixel As Func(Of Coordinate, PointF))
            Dim defaults As New ShapeDrawingOptions
            For Each shp As Shape In _shapes
                If shp.Geometry Is Nothing Then Continue For
                Dim opt As ShapeDrawingOptions = defaults
                If shp.CategoryIndex >= 0 AndAlso shp.CategoryIndex < Categories.Count Then opt = Categories.Item(shp.CategoryIndex).DrawingOptions
                Using fill As New SolidBrush(ShapeDrawingOptions.ToColor(opt.FillColor, opt.FillTransparency)),
                      line As New Pen(ShapeDrawingOptions.ToColor(opt.LineColor, opt.LineTransparency), CSng(opt.LineWidth))
                    For i As Integer = 0 To shp.Geometry.NumGeometries - 1
                        DrawPart(g, shp.Geometry.GetGeometryN(i), toPixel, fill, line)
                    Next
                End Using
            Next
        End Sub

        Private Shared Sub DrawPart(g As Graphics, part As Geometry, toPixel As Func(Of Coordinate, PointF), fill As Brush, line As Pen)
            Dim pixels = Function(cs As Coordinate()) cs.Select(toPixel).ToArray()
            If TypeOf part Is Polygon Then
                Dim poly As Polygon = DirectCast(part, Polygon)
                Using path As New GraphicsPath(FillMode.Alternate)
                    path.AddPolygon(pixels(poly.Shell.Coordinates))
                    For Each hole In poly.Holes
                        path.AddPolygon(pixels(hole.Coordinates))
                    Next
                    g.FillPath(fill, path)
                    g.DrawPath(line, path)
                End Using
            ElseIf TypeOf part Is LineString Then
                If part.NumPoints > 1 Then g.DrawLines(line, pixels(part.Coordinates))
            ElseIf Not part.IsEmpty Then
                Dim p As PointF = toPixel(part.Coordinate)
                g.FillEllipse(fill, p.X - 3, p.Y - 3, 6, 6)
                g.DrawEllipse(line, p.X - 3, p.Y - 3, 6, 6)
            End If
        End Sub

        Private Class ProjectionFilter
            Implements ICoordinateSequenceFilter
            Private ReadOnly _transform As MathTransform

            Public Sub New(transform As MathTransform)
                _transform = transform
            End Sub

            Public Sub Filter(seq As CoordinateSequence, i As Integer) Implements ICoordinateSequenceFilter.Filter
                Dim p As Double() = _transform.Transform(New Double() {seq.GetX(i), seq.GetY(i)})
                seq.SetX(i, p(0))
                seq.SetY(i, p(1))
            End Sub

            Public ReadOnly Property Done As Boolean Implements ICoordinateSequenceFilter.Done
                Get
                    Return False
                End Get
            End Property

            Public ReadOnly Property GeometryChanged As Boolean Implements ICoordinateSequenceFilter.GeometryChanged
                Get
                    Return True
                End Get
            End Property
        End Class
    End Class

    ''' <summary>Stands in for MapWinGIS's ShapefileClass (the COM class behind Shapefile).</summary>
    Public Class ShapefileClass
        Inherits Shapefile
    End Class

    ''' <summary>The shapefile's attribute table: one row per shape.</summary>
    Public Class Table
        Friend ReadOnly FieldNames As New List(Of String)
        Friend ReadOnly Rows As New List(Of Object())

        ''' <summary>-1 when no field has that name (compared without regard to case, as dBASE does).</summary>
        Public Function FieldIndexByName(FieldName As String) As Integer
            Return FieldNames.FindIndex(Function(n) String.Equals(n, FieldName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class ShapefileCategories
        Private ReadOnly _owner As Shapefile
        Private ReadOnly _items As New List(Of ShapefileCategory)
        Private _fieldIndex As Integer = -1

        Friend Sub New(owner As Shapefile)
            _owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public ReadOnly Property Item(Index As Integer) As ShapefileCategory
            Get
                Return _items(Index)
            End Get
        End Property

        Friend Sub Clear()
            _items.Clear()
            _fieldIndex = -1
        End Sub

        ''' <summary>One category per distinct value of the field, in the order the shapes first show it, named by the value as text.</summary>
        Public Function Generate(FieldIndex As Integer, ClassificationType As tkClassificationType, numClasses As Integer) As Boolean
            ' This stub ignores ClassificationType and numClasses, so every call makes
            ' unique-value categories; MapWinGIS can also classify into value ranges, such as
            ' equal intervals or natural breaks.
            Clear()
            _fieldIndex = FieldIndex
            For i As Integer = 0 To _owner.NumShapes - 1
                Dim text As String = Convert.ToString(_owner.CellValue(FieldIndex, i), Globalization.CultureInfo.InvariantCulture)
                If Not _items.Exists(Function(c) c.Name = text) Then _items.Add(New ShapefileCategory With {.Name = text})
            Next
            Return True
        End Function

        ''' <summary>Puts each shape in the category whose value its field holds.</summary>
        Public Sub ApplyExpressions()
            ' This stub matches shapes to categories by Name, while MapWinGIS evaluates each
            ' category's Expression instead.
            For i As Integer = 0 To _owner.NumShapes - 1
                Dim text As String = If(_fieldIndex < 0, Nothing, Convert.ToString(_owner.CellValue(_fieldIndex, i), Globalization.CultureInfo.InvariantCulture))
                _owner.Shape(i).CategoryIndex = _items.FindIndex(Function(c) c.Name = text)
            Next
        End Sub
    End Class

    Public Class ShapefileCategory
        Public Property Name As String
        Public ReadOnly Property DrawingOptions As New ShapeDrawingOptions
    End Class

    ''' <summary>Colours are VB RGB() values (red in the low byte); transparency 0-255 is the alpha.</summary>
    Public Class ShapeDrawingOptions
        Public Property FillColor As UInteger = &HC8C8C8UI
        Public Property FillTransparency As Single = 255
        Public Property LineColor As UInteger = 0
        Public Property LineTransparency As Single = 255
        Public Property LineWidth As Single = 1

        Friend Shared Function ToColor(rgb As UInteger, alpha As Single) As Color
            Dim a As Integer = CInt(Math.Max(0, Math.Min(255, alpha)))
            Return Color.FromArgb(a, CInt(rgb And &HFFUI), CInt((rgb >> 8) And &HFFUI), CInt((rgb >> 16) And &HFFUI))
        End Function
    End Class

End Namespace
