' Draws the example report templates when scripts/db.sh loads the database. Reads one line per
' report (tab-separated: XLReportID, XLReportName, XLTemplateVersion, schema version, program
' version, the other sheets its queries write to, comma-separated) and writes for each an
' UPDATE storing its template workbook in XLReports.XLTemplate. A template has the sheet
' "Report" (title in A1) first, the other named sheets, and "_Revisions" with the named cells
' that ReportDefinition.TemplateIsCurrent reads.
Public Module Program

    Public Sub Main()
        Dim sLine As String = Console.In.ReadLine()
        Do While sLine IsNot Nothing
            If sLine.Trim().Length > 0 Then
                Dim f() As String = sLine.Split(ControlChars.Tab)
                Dim bytes() As Byte = DrawTemplate(f(1), CInt(f(2)), CInt(f(3)), f(4), If(f.Length > 5, f(5), ""))
                Console.WriteLine("UPDATE XLReports SET XLTemplate = decode('{0}', 'hex') WHERE XLReportID = {1};",
                                  BitConverter.ToString(bytes).Replace("-", ""), CInt(f(0)))
            End If
            sLine = Console.In.ReadLine()
        Loop
    End Sub

    Private Function DrawTemplate(ByVal sName As String, ByVal nRevision As Integer, ByVal nSchema As Integer,
                                  ByVal sExeVersion As String, ByVal sSheets As String) As Byte()
        Using wb As New XLWorkbook()
            Dim ws As IXLWorksheet = wb.Worksheets.Add("Report")
            ws.Cell(1, 1).Value = sName
            ws.Cell(1, 1).Style.Font.Bold = True
            ws.Cell(1, 1).Style.Font.FontSize = 14
            For Each s As String In sSheets.Split(","c).Select(Function(x) x.Trim()).Where(Function(x) x.Length > 0 AndAlso x <> "Report")
                wb.Worksheets.Add(s)
            Next
            Dim rev As IXLWorksheet = wb.Worksheets.Add("_Revisions")
            AddNamedCell(rev, 1, "TemplateRevision", nRevision)
            AddNamedCell(rev, 2, "TemplateDate", Date.Today.ToString("yyyy-MM-dd"))
            AddNamedCell(rev, 3, "DBVersionSchema", nSchema)
            AddNamedCell(rev, 4, "EXEVersion", sExeVersion)
            Using ms As New MemoryStream()
                wb.SaveAs(ms)
                Return ms.ToArray()
            End Using
        End Using
    End Function

    Private Sub AddNamedCell(ByVal ws As IXLWorksheet, ByVal nRow As Integer, ByVal sName As String, ByVal oValue As Object)
        ws.Cell(nRow, 1).Value = sName
        ws.Cell(nRow, 2).SetValue(oValue)
        ws.NamedRanges.Add(sName, ws.Range(nRow, 2, nRow, 2))
    End Sub

End Module
