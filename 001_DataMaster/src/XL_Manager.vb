Namespace XL_Manager

    ''' <summary>
    ''' The program's Excel wrapper: starts one Excel instance through automation, hands it to the
    ''' report code, and closes or releases it. All calls on Excel are late bound.
    ''' </summary>
    Public Class XLApplication

        Private Const EXCEL_PROGID As String = "Excel.Application"
        Private Const EXCEL_PROCESS_NAME As String = "EXCEL"
        ' Excel 2007 is version 12.
        Private Const EXCEL_2007_VERSION As Double = 12

        Private m_oExcel As Object = Nothing
        ''' <summary>
        ''' -1 when no Excel process of its own could be told apart (for example an in-process
        ''' automation server), so a caller that kills by this ID finds no process.
        ''' </summary>
        Private m_nExcelPID As Integer = -1

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Starts Excel. Its process is the EXCEL process that was not running before the call.
        ''' </summary>
        Public Sub StartExcelInstance()
            Dim lstBefore As List(Of Integer) = GetExcelProcessIDs()
            m_oExcel = CreateObject(EXCEL_PROGID)
            m_nExcelPID = -1
            For Each nPID As Integer In GetExcelProcessIDs()
                If Not lstBefore.Contains(nPID) AndAlso nPID <> Process.GetCurrentProcess().Id Then
                    m_nExcelPID = nPID
                    Exit For
                End If
            Next
        End Sub

        Public Function GetExcelInstance() As Object
            Return m_oExcel
        End Function

        Public Function GetExcelPID() As Integer
            Return m_nExcelPID
        End Function

        Public Function ExcelIs2007OrLater() As Boolean
            If m_oExcel Is Nothing Then Return False
            Return Val(CStr(m_oExcel.Version)) >= EXCEL_2007_VERSION
        End Function

        ''' <summary>
        ''' A new workbook made from the template (or file) at sFilePath.
        ''' </summary>
        Public Function CreateNewWorkbook(ByVal sFilePath As String) As Object
            Return m_oExcel.Workbooks.Add(sFilePath)
        End Function

        Public Sub SetExcelVisible()
            m_oExcel.Visible = True
        End Sub

        ''' <summary>
        ''' Lets go of the instance and leaves Excel running, for the user to work in.
        ''' </summary>
        Public Sub ReleaseExcelInstance()
            m_oExcel = Nothing
            m_nExcelPID = -1
        End Sub

        Public Sub CloseExcelInstance()
            If m_oExcel IsNot Nothing Then
                m_oExcel.Quit()
            End If
            ReleaseExcelInstance()
        End Sub

        Public Shared Sub LoadExcelFile(ByVal sFilePath As String, ByVal oExcel As Object)
            oExcel.Workbooks.Open(sFilePath)
        End Sub

        Private Shared Function GetExcelProcessIDs() As List(Of Integer)
            Dim lst As New List(Of Integer)
            For Each p As Process In Process.GetProcessesByName(EXCEL_PROCESS_NAME)
                lst.Add(p.Id)
            Next
            Return lst
        End Function

    End Class

End Namespace
