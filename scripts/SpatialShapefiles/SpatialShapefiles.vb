Imports NetTopologySuite.Features
Imports NetTopologySuite.IO

''' <summary>
''' Reads the features of the spatial reports, one a line (SpatialReportID, SpatialShapefileName,
''' ShapefileVersion, LocationID, LocationName, geometry as WKT in longitude/latitude, tab separated),
''' and writes for each report the SQL that stores its zipped shapefile in Spatial_Report.Shapefile:
''' name.shp/.shx/.dbf (fields LocationID and Name), name.prj (WGS 84) and name.xml (the shapefile
''' version the program compares with Spatial_Report.ShapefileVersion).
''' </summary>
Module Program
    Private Const WGS84 As String = "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137,298.257223563]],PRIMEM[""Greenwich"",0],UNIT[""Degree"",0.0174532925199433]]"

    Sub Main()
        Dim rows = New List(Of String())
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            If line.Trim().Length > 0 Then rows.Add(line.Split(ControlChars.Tab))
            line = Console.ReadLine()
        End While

        Dim wkt As New WKTReader()
        For Each report In rows.GroupBy(Function(r) r(0))
            Dim first As String() = report.First()
            Dim name As String = first(1)
            Dim dir As String = Path.Combine(Path.GetTempPath(), "eft_shp_" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Try
                Dim features = report.Select(Function(r) New Feature(wkt.Read(r(5)),
                    New AttributesTable(New Dictionary(Of String, Object) From {{"LocationID", Integer.Parse(r(3))}, {"Name", r(4)}}))).ToArray()
                NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures(features, Path.Combine(dir, name & ".shp"), WGS84)
                File.WriteAllText(Path.Combine(dir, name & ".xml"),
                    "<Shapefile><Metadata><Name>" & name & "</Name><Version>" & first(2) & "</Version></Metadata></Shapefile>")
                Dim zip As String = dir & ".zip"
                Call New ICSharpCode.SharpZipLib.Zip.FastZip().CreateZip(zip, dir, False, "")
                Console.WriteLine("UPDATE Spatial_Report SET Shapefile = decode('" & Convert.ToBase64String(File.ReadAllBytes(zip)) &
                                  "', 'base64') WHERE SpatialReportID = " & Integer.Parse(report.Key) & ";")
                File.Delete(zip)
            Finally
                Directory.Delete(dir, True)
            End Try
        Next
    End Sub
End Module
