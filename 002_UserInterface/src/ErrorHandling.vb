' Reports UI exceptions by showing the ErrorDialog and then passing the exception to
' ProcessException with an error entry type and the caller's rethrow flag. Any failure while
' showing the dialog is caught, so ProcessException still runs.
Imports DataMaster

Friend Module ErrorHandling
    Public Sub ShowExceptionDataDialog(ByVal ex As System.Exception, ByVal sModuleName As String, ByVal sMethodName As String)
        Try
            ' Using disposes the form once the modal ShowDialog call returns.
            Using exDataDialog As New ErrorDialog
                exDataDialog.TheException = ex
                exDataDialog.ModuleName = sModuleName
                exDataDialog.MethodName = sMethodName

                ' The main window becomes the owner only when it exists and is not disposed;
                ' otherwise the dialog is shown without an owner.
                If g_AppState Is Nothing OrElse g_AppState.MainWindow Is Nothing OrElse g_AppState.MainWindow.IsDisposed = True Then
                    exDataDialog.ShowDialog()
                Else
                    exDataDialog.ShowDialog(g_AppState.MainWindow)
                End If
            End Using
        Catch exShowDialogError As Exception

        End Try
    End Sub

    Public Sub UIHandleException(ByVal ex As System.Exception, ByVal sModuleName As String, ByVal sMethodName As String, Optional ByVal bReThrowException As Boolean = False)
        ShowExceptionDataDialog(ex, sModuleName, sMethodName)

        ' The dialog is shown first, so the user sees it before ProcessException acts on the
        ' rethrow flag.
        ProcessException(ex, sModuleName, sMethodName, EventLogEntryType.Error, bReThrowException)
    End Sub

    Public Sub UIHandleExceptionThreadSafe(ByVal ex As System.Exception, ByVal sModuleName As String, ByVal sMethodName As String, Optional ByVal bReThrowException As Boolean = False)
        Try
            ' Display goes through g_AppState's thread-safe method rather than creating the form
            ' on the calling thread. Errors, including a Nothing g_AppState, are caught so
            ' processing continues.
            g_AppState.ShowExceptionDataDialogThreadSafe(ex, sModuleName, sMethodName)
        Catch exShowDialogError As Exception

        End Try

        ProcessException(ex, sModuleName, sMethodName, EventLogEntryType.Error, bReThrowException)
    End Sub

End Module
