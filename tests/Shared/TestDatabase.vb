' Linked into the database test projects: the connection to the database behind the SQL Server stand-in
' (scripts/db.sh start; EFT_TDS_PORT, EFT_DB_NAME, EFT_DB_USER, EFT_DB_PASSWORD as there), Query/Scalar on it,
' and the model runs' callback (left out where DATA_ONLY is defined, for projects without RunController).
Friend Module TestDatabase

    Friend Function Env(name As String, def As String) As String
        Dim v As String = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), def, v)
    End Function

    Friend Function DbServer() As String
        Return "127.0.0.1," & Env("EFT_TDS_PORT", "1433")
    End Function

    ''' <summary>As the program sets them from its DB_FullMode_* settings.</summary>
    Friend Sub UseTestDatabase()
        DataMaster.MDataConstants.sDB_SERVER = DbServer()
        DataMaster.MDataConstants.sDB_DBNAME = Env("EFT_DB_NAME", "EFT")
        DataMaster.MDataConstants.sDB_USERNAME = Env("EFT_DB_USER", "eft")
        DataMaster.MDataConstants.sDB_PASSWORD = Env("EFT_DB_PASSWORD", "eft")
    End Sub

    ''' <summary>Points the program's settings (UserInterface's My.Settings) at the database; returns them.</summary>
    Friend Function UseTestSettings() As Object
        Dim settings As Object = Type.GetType("UserInterface.My.MySettings, UserInterface").GetProperty("Default").GetValue(Nothing)
        settings("DB_UseHosted") = False
        settings("DB_FullMode_Server") = DbServer()
        settings("DB_FullMode_Database") = Env("EFT_DB_NAME", "EFT")
        settings("DB_FullMode_UserName") = Env("EFT_DB_USER", "eft")
        settings("DB_FullMode_Password") = Env("EFT_DB_PASSWORD", "eft")
        Return settings
    End Function

    Friend Function Query(sql As String) As DataTable
        Return New DataMaster.DataMaster().oSQL.MakeDataTable(CommandType.Text, sql, "T", "")
    End Function

    Friend Function Scalar(sql As String) As String
        Return Query(sql).Rows(0)(0).ToString()
    End Function

#If Not DATA_ONLY Then
    ''' <summary>Keeps the message the run's thread finished with.</summary>
    Friend Class Recorder
        Implements Global.RunController.IRunControllerCallback
        Public LastMessage As String
        Public Sub ModelTaskThreadStarted(sMessage As String, nMaxTasks As Integer) Implements Global.RunController.IRunControllerCallback.ModelTaskThreadStarted
        End Sub
        Public Sub ModelTaskThreadFinished(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskThreadFinished
            LastMessage = sMessage
        End Sub
        Public Sub ModelTaskStarted(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskStarted
        End Sub
        Public Sub ModelTaskFinished(sMessage As String) Implements Global.RunController.IRunControllerCallback.ModelTaskFinished
        End Sub
        Public Function IsModelRunCancelled() As Boolean Implements Global.RunController.IRunControllerCallback.IsModelRunCancelled
            Return False
        End Function
        Public Sub SetStatusMessage(sMessage As String) Implements Global.RunController.IRunControllerCallback.SetStatusMessage
        End Sub
    End Class
#End If

End Module
