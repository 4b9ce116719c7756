Imports System.Threading
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports DataMaster.DatasourceMaster
Imports DataMaster.DataTypeMaster

Public Class ReportGenerator
    Private m_DataMaster As DataMaster.DataMaster
    Private m_lstReportDefs As List(Of ReportDefinition)

    'Excel instance that does all the work
    Private m_ExcelBase As XLApplication

    Public Sub New()
    End Sub

    Private Sub StartReportsThread()
        'stat waiting thread
        Dim t As New Thread(AddressOf ReportGeneratorThread)
        ' A background thread does not keep the application alive after the main form closes.
        t.IsBackground = True
        t.Name = "ReportThread"
        t.Start()
    End Sub

    Private Sub InitializeThread()
        'setup thread
        Try
            'create datamaster and excelbase on this thread since these are both not thread-safe
            m_DataMaster = New DataMaster.DataMaster()
            m_ExcelBase = New XLApplication
            m_ExcelBase.StartExcelInstance()

            'notify that we're starting
            g_AppState.OnReportsThreadStarted(m_ExcelBase.GetExcelPID, m_lstReportDefs.Count)
        Catch ex As Exception
            UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try
    End Sub

    Private Sub ShutdownThread()
        g_AppState.OnReportThreadEnded(My.Resources.S_UI_REPORTS_FINISHED)
    End Sub

    Private Sub StartReport(ByVal nReportNum As Int32)
        g_AppState.OnTaskStarted("Generating Report " & nReportNum.ToString() & "...")
    End Sub

    Private Sub FinishReport(ByVal nReportNum As Int32)
        g_AppState.OnTaskFinished("Report " & nReportNum.ToString() & " Finished.")
    End Sub

    Private Sub TryCloseExcel()
        Try
            ' Errors are ignored so that the thread shutdown notification still runs.
            m_ExcelBase.CloseExcelInstance()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TryShutdownReportsThread()
        Try
            ShutdownThread()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GenerateReports()
        'iterate over reports
        Try
            Dim nReportCount As Int32 = 1
            For Each rd As ReportDefinition In m_lstReportDefs
                ' Cancellation is checked only between reports, so a report already started runs
                ' to completion.
                If g_AppState.ReportRunCancelled() Then
                    Exit Sub
                End If

                StartReport(nReportCount)

                'init report
                rd.Initialize(m_DataMaster, m_ExcelBase)

                'do template tests for excel sheets
                Dim bInvalidTemplate As Boolean = True
                ' Only these four types are checked and kept when they exist with a current
                ' template (TemplateIsCurrent returns 0). All other types are always recreated.
                If rd.ReportType = XLReportType.AnnualIndicator Or rd.ReportType = XLReportType.RollupIndicator Or rd.ReportType = XLReportType.AnnualDiagnostic Or rd.ReportType = XLReportType.RollupDiagnostic Then
                    ' m_ExcelBase is Nothing when starting the instance failed, because
                    ' InitializeThread swallows the error and generation still runs.
                    If Not m_ExcelBase Is Nothing Then
                        If rd.ReportExists() Then
                            If rd.TemplateIsCurrent(rd.ReportFileName) = 0 Then
                                bInvalidTemplate = False
                            End If
                        End If
                    Else
                        bInvalidTemplate = False
                    End If
                End If

                If bInvalidTemplate = True Then
                    rd.CreateReport()
                End If

                'register that we're done with this report
                FinishReport(nReportCount)
                nReportCount += 1
            Next
        Catch ex As Exception
            UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try

        'NOTE: TryCloseExcel is done in ReportGeneratorThread() after LoadFinishedReportsIntoExcel
    End Sub

    Private Sub LoadFinishedReportsIntoExcel()
        'load all reports for each indicator at once.
        'remove spatial reports - these will be pulled into OBSARIA.map reports instead
        Dim rDef As ReportDefinition
        ' Walk backwards so RemoveAt does not shift entries that are still to be visited.
        For i As Int32 = m_lstReportDefs.Count - 1 To 0 Step -1
            rDef = m_lstReportDefs.Item(i)
            If rDef.ReportType = XLReportType.AnnualSpatialReport Or _
               rDef.ReportType = XLReportType.RollupSpatialReport Or _
               rDef.ReportType = XLReportType.AnnualDiagnosticSpatial Then
                m_lstReportDefs.RemoveAt(i)
            End If
        Next

        Dim nRemoveIndicID As Int32
        Dim rDef2 As ReportDefinition
        Dim xlApp As XLApplication
        Dim rDefTemp As ReportDefinition

        ' Each pass removes at least the first entry, since its IndicatorID matches itself, so the
        ' loop always ends. Each indicator gets its own spreadsheet instance.
        Do While (m_lstReportDefs.Count > 0)
            'load all the next Indicator ID's lists
            rDef2 = m_lstReportDefs.Item(0) 'first report definition as reference
            nRemoveIndicID = rDef2.IndicatorID

            xlApp = New XLApplication()
            xlApp.StartExcelInstance()

            Try
                For Each rDefTemp In m_lstReportDefs
                    If rDefTemp.IndicatorID = nRemoveIndicID Then
                        ' Reports that were never written, for example after a cancel, are skipped.
                        If System.IO.File.Exists(rDefTemp.ReportFileName) Then
                            XLApplication.LoadExcelFile(rDefTemp.ReportFileName, xlApp.GetExcelInstance())
                        End If
                    End If
                Next
            Catch
                xlApp.CloseExcelInstance()
                Throw
            End Try

            'clean up
            '-loop and remove the indicators once we are done
            For i As Int32 = m_lstReportDefs.Count - 1 To 0 Step -1
                rDefTemp = m_lstReportDefs.Item(i)
                If rDefTemp.IndicatorID = nRemoveIndicID Then
                    m_lstReportDefs.RemoveAt(i)
                End If
            Next
            xlApp.SetExcelVisible() 'Set the latest loaded workbook into the foreground
            xlApp.ReleaseExcelInstance()
        Loop
        GC.Collect() 'Cleanup COM+ excel objects
    End Sub

    Private Sub ReportGeneratorThread()
        'create report for each scenario
        Try
            InitializeThread()

            ' Stale spatial reports are invalidated before generation so they get rebuilt, and
            ' their registration is cleared only afterwards.
            InvalidateSpatialReports()
            GenerateReports()
            RemoveInvalidSpatialReports()

            'load in reports
            If g_AppState.ShowRepsInXL = True Then
                LoadFinishedReportsIntoExcel()
            End If
        Catch ex As Exception
            UIHandleExceptionThreadSafe(ex, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.FullName, System.Reflection.MethodBase.GetCurrentMethod.Name, False)
        End Try

        'always close excel in case of early return
        TryCloseExcel()

        'always cleanup thread
        TryShutdownReportsThread()
    End Sub

    Private Sub InvalidateSpatialReports()
        'spatial reports that need updating need to be deleted
        g_AppState.InvalidateSpatialReports()
    End Sub

    Private Sub RemoveInvalidSpatialReports()
        'by the time we get here, spatial reports have already been remade and the outputs folder flushed.  we are simply flushing the registration of file obsolescence in our database
        g_AppState.RemoveInvalidSpatialReportsThreadsafe()
    End Sub

    Public Shared Sub AutocleanOldReports()
        If g_AppState.AutoDeleteReps = True Then
            Dim filePath As String = g_AppState.ReportsOutputFolder
            Dim pDirectorySelected As New DirectoryInfo(filePath)

            ' Only files directly in the folder are checked, not subfolders.
            Dim fil As FileInfo() = pDirectorySelected.GetFiles("*.*")
            For i As Int32 = 0 To fil.Length - 1
                Dim fileCreationTime As DateTime = File.GetCreationTime(fil(i).FullName).Date
                Dim dDelta As TimeSpan = New TimeSpan(g_AppState.AutoDeleteDays, 0, 0, 0)

                ' Only dates are compared, so times are ignored. With AutoDeleteDays = 7 on day
                ' 10, files created on day 3 or earlier are deleted. With 0, every file created
                ' today or earlier is deleted.
                If (fileCreationTime <= Now.Date.Subtract(dDelta)) Then
                    fil(i).Delete()
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The list is kept by reference and emptied later when reports are opened in the spreadsheet
    ''' program, so the caller's list is changed and should not be reused.
    ''' </summary>
    Public Sub CreateReports(ByVal lstReportDefs As List(Of ReportDefinition))
        'thread out the output productions
        m_lstReportDefs = lstReportDefs

        'launch new thread/doesn't update currently running thread status
        StartReportsThread()
    End Sub
End Class
