' Stands in for Microsoft.Office.Interop.Excel's Workbook, Sheets and Worksheet: a workbook held in
' memory by ClosedXML and saved as a real workbook file.
Imports ClosedXML.Excel

Public Class Workbook
    Private ReadOnly m_App As Application
    Private ReadOnly m_Sheets As Sheets
    Private m_sFullName As String

    Friend ReadOnly XL As XLWorkbook
    Friend ActiveSheetInternal As Worksheet

    Friend Sub New(ByVal app As Application, ByVal xl As XLWorkbook, ByVal sFullName As String)
        m_App = app
        Me.XL = xl
        m_sFullName = sFullName
        m_Sheets = New Sheets(Me)
        ' The first sheet becomes active whatever the file recorded; Excel opens a workbook on the
        ' sheet that was active when it was saved.
        If xl.Worksheets.Count > 0 Then ActiveSheetInternal = New Worksheet(Me, xl.Worksheet(1))
    End Sub

    Friend ReadOnly Property App As Application
        Get
            Return m_App
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            ' For a workbook made by Add this is Nothing until SaveAs; Excel gives a new workbook
            ' a name such as Book1.
            Return m_sFullName
        End Get
    End Property

    Public ReadOnly Property Worksheets As Sheets
        Get
            Return m_Sheets
        End Get
    End Property

    Public ReadOnly Property Sheets As Sheets
        Get
            Return m_Sheets
        End Get
    End Property

    Public ReadOnly Property ActiveSheet As Worksheet
        Get
            Return ActiveSheetInternal
        End Get
    End Property

    ''' <summary>
    ''' Saves the workbook under Filename as an Open XML workbook whose package type follows
    ''' FileFormat 52 or the extension (.xlsm macro-enabled, .xltx/.xltm templates; anything else,
    ''' .xls too, a plain workbook).
    ''' </summary>
    Public Sub SaveAs(ByVal Filename As Object, Optional ByVal FileFormat As Object = Nothing)
        Dim sFile As String = CStr(Filename)
        Using ms As New IO.MemoryStream()
            XL.SaveAs(ms)
            Using doc As SpreadsheetDocument = SpreadsheetDocument.Open(ms, True)
                Dim docType As SpreadsheetDocumentType = PackageType(sFile, FileFormat)
                If doc.DocumentType <> docType Then doc.ChangeDocumentType(docType)
            End Using
            IO.File.WriteAllBytes(sFile, ms.ToArray())
        End Using
        m_sFullName = IO.Path.GetFullPath(sFile)
    End Sub

    ''' <summary>52 is Excel's xlOpenXMLWorkbookMacroEnabled.</summary>
    Private Shared Function PackageType(ByVal sFile As String, ByVal FileFormat As Object) As SpreadsheetDocumentType
        If FileFormat IsNot Nothing AndAlso CInt(FileFormat) = 52 Then Return SpreadsheetDocumentType.MacroEnabledWorkbook
        Select Case IO.Path.GetExtension(sFile).ToLowerInvariant()
            Case ".xlsm" : Return SpreadsheetDocumentType.MacroEnabledWorkbook
            Case ".xltx" : Return SpreadsheetDocumentType.Template
            Case ".xltm" : Return SpreadsheetDocumentType.MacroEnabledTemplate
            Case Else : Return SpreadsheetDocumentType.Workbook
        End Select
    End Function

    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
        ' SaveChanges is ignored and nothing is saved; Excel saves first when it is True.
        m_App.Workbooks.Remove(Me)
        XL.Dispose()
    End Sub
End Class

Public Class Sheets
    Private ReadOnly m_Book As Workbook

    Friend Sub New(ByVal book As Workbook)
        m_Book = book
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return m_Book.XL.Worksheets.Count
        End Get
    End Property

    ''' <summary>A sheet by its 1-based position or by its name.</summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
        Get
            Dim ws As IXLWorksheet = Nothing
            If TypeOf Index Is String Then
                If Not m_Book.XL.Worksheets.TryGetWorksheet(CStr(Index), ws) Then Throw Application.BadIndex("sheet " & CStr(Index))
            Else
                Dim n As Integer = CInt(Index)
                If n < 1 OrElse n > Count Then Throw Application.BadIndex("sheet " & n.ToString())
                ws = m_Book.XL.Worksheet(n)
            End If
            Return New Worksheet(m_Book, ws)
        End Get
    End Property

    ''' <summary>Adds a sheet before Before (or before the active sheet) and activates it.</summary>
    Public Function Add(Optional ByVal Before As Object = Nothing) As Worksheet
        Dim nPos As Integer = 1
        Dim wsBefore As Worksheet = TryCast(Before, Worksheet)
        If wsBefore Is Nothing Then wsBefore = m_Book.ActiveSheet
        If wsBefore IsNot Nothing Then nPos = wsBefore.XL.Position
        Dim n As Integer = Count + 1
        Do While m_Book.XL.Worksheets.Contains("Sheet" & n.ToString())
            n += 1
        Loop
        Dim ws As New Worksheet(m_Book, m_Book.XL.Worksheets.Add("Sheet" & n.ToString(), nPos))
        ws.Activate()
        Return ws
    End Function
End Class

Public Class Worksheet
    Private ReadOnly m_Book As Workbook
    Friend ReadOnly XL As IXLWorksheet

    Friend Sub New(ByVal book As Workbook, ByVal ws As IXLWorksheet)
        m_Book = book
        XL = ws
    End Sub

    Public Property Name As String
        Get
            Return XL.Name
        End Get
        Set(ByVal value As String)
            XL.Name = value
        End Set
    End Property

    Public Sub Activate()
        m_Book.ActiveSheetInternal = Me
        m_Book.App.ActiveWorkbookInternal = m_Book
    End Sub

    Public Sub [Select]()
        Activate()
    End Sub

    ''' <summary>All cells of the sheet; Cells(row, column) is one cell.</summary>
    Public ReadOnly Property Cells As Range
        Get
            Return New Range(XL, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber)
        End Get
    End Property

    ''' <summary>
    ''' A named range: "'Sheet'!Name" looks in that sheet's names first, then the workbook's;
    ''' a plain name looks in the workbook's names, then this sheet's.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Name As Object) As Range
        Get
            Dim sName As String = CStr(Name)
            Dim wsScope As IXLWorksheet = XL
            Dim nBang As Integer = sName.LastIndexOf("!"c)
            If nBang >= 0 Then
                Dim sSheet As String = sName.Substring(0, nBang).Trim("'"c)
                sName = sName.Substring(nBang + 1)
                If Not m_Book.XL.Worksheets.TryGetWorksheet(sSheet, wsScope) Then Throw Application.BadIndex("sheet " & sSheet)
            End If
            Dim nr As IXLNamedRange = Nothing
            If nBang >= 0 AndAlso wsScope.NamedRanges.Contains(sName) Then
                nr = wsScope.NamedRanges.NamedRange(sName)
            ElseIf m_Book.XL.NamedRanges.Contains(sName) Then
                nr = m_Book.XL.NamedRanges.NamedRange(sName)
            ElseIf wsScope.NamedRanges.Contains(sName) Then
                nr = wsScope.NamedRanges.NamedRange(sName)
            End If
            If nr Is Nothing OrElse Not nr.Ranges.Any() Then Throw Application.BadIndex("name " & sName)
            Dim rng As IXLRange = nr.Ranges.First()
            Return New Range(rng.Worksheet, rng.FirstCell().Address.RowNumber, rng.FirstCell().Address.ColumnNumber, rng.RowCount(), rng.ColumnCount())
        End Get
    End Property

    Public Sub Protect(Optional ByVal Password As Object = Nothing, Optional ByVal DrawingObjects As Object = Nothing, Optional ByVal Contents As Object = Nothing, Optional ByVal Scenarios As Object = Nothing)
        ' The password and the other arguments are ignored, so the sheet is protected with
        ' ClosedXML's defaults and no password, while Excel applies them.
        XL.Protect()
    End Sub
End Class
