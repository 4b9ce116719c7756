' Stands in for Microsoft Excel's automation server ("Excel.Application") and the types of
' Microsoft.Office.Interop.Excel that the program calls. Workbooks are kept in memory and saved as
' real workbook files through ClosedXML. Excel macros can't run here: Run records nothing.
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

<ProgId("Excel.Application")>
Public Class Application
    ''' <summary>The version the automation server reports (Excel 2016).</summary>
    Public Const VERSION_NUMBER As String = "16.0"

    Private ReadOnly m_Workbooks As Workbooks

    Public Sub New()
        m_Workbooks = New Workbooks(Me)
    End Sub

    Public Property Visible As Boolean
    Friend Property ActiveWorkbookInternal As Workbook

    Public ReadOnly Property Version As String
        Get
            Return VERSION_NUMBER
        End Get
    End Property

    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return m_Workbooks
        End Get
    End Property

    Public ReadOnly Property ActiveSheet As Worksheet
        Get
            Return RequireWorkbook().ActiveSheet
        End Get
    End Property

    Public ReadOnly Property Worksheets As Sheets
        Get
            Return RequireWorkbook().Worksheets
        End Get
    End Property

    Public ReadOnly Property Sheets As Sheets
        Get
            Return RequireWorkbook().Sheets
        End Get
    End Property

    ''' <summary>Macros can't run without Excel: the call is accepted and does nothing.</summary>
    Public Function Run(ByVal Macro As Object) As Object
        Return Nothing
    End Function

    Public Sub Quit()
        For Each wb As Workbook In m_Workbooks.ToList()
            wb.Close()
        Next
        Visible = False
    End Sub

    Private Function RequireWorkbook() As Workbook
        If ActiveWorkbookInternal Is Nothing Then Throw BadIndex("no workbook is open")
        Return ActiveWorkbookInternal
    End Function

    ''' <summary>The error Excel raises for a missing sheet, name or workbook (DISP_E_BADINDEX).</summary>
    Friend Shared Function BadIndex(ByVal sWhat As String) As COMException
        Return New COMException("Invalid index: " & sWhat, &H8002000B)
    End Function
End Class

Public Class Workbooks
    Implements IEnumerable(Of Workbook)

    Private ReadOnly m_App As Application
    Private ReadOnly m_List As New List(Of Workbook)

    Friend Sub New(ByVal app As Application)
        m_App = app
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return m_List.Count
        End Get
    End Property

    ''' <summary>A new workbook, made from the workbook file Template when one is given.</summary>
    Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
        Dim xl As XLWorkbook
        If Template Is Nothing OrElse TypeOf Template IsNot String Then
            xl = New XLWorkbook()
            xl.Worksheets.Add("Sheet1")
        Else
            xl = Load(CStr(Template))
        End If
        Return Register(New Workbook(m_App, xl, Nothing))
    End Function

    Public Function Open(ByVal Filename As String) As Workbook
        Return Register(New Workbook(m_App, Load(Filename), IO.Path.GetFullPath(Filename)))
    End Function

    ''' <summary>
    ''' The file's bytes read as an Open XML package whatever its extension (the report templates
    ''' are named .xlt). ClosedXML keeps the stream and copies it again when the workbook is saved.
    ''' </summary>
    Private Shared Function Load(ByVal sFile As String) As XLWorkbook
        Return New XLWorkbook(New IO.MemoryStream(IO.File.ReadAllBytes(sFile)))
    End Function

    Private Function Register(ByVal wb As Workbook) As Workbook
        m_List.Add(wb)
        m_App.ActiveWorkbookInternal = wb
        Return wb
    End Function

    Friend Sub Remove(ByVal wb As Workbook)
        m_List.Remove(wb)
        If m_App.ActiveWorkbookInternal Is wb Then
            m_App.ActiveWorkbookInternal = m_List.LastOrDefault()
        End If
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Workbook) Implements IEnumerable(Of Workbook).GetEnumerator
        Return m_List.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
        Return m_List.GetEnumerator()
    End Function
End Class
