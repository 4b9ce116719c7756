''' <summary>
''' Lets a run report task-thread and task progress and status text to its host, and poll whether
''' the run was cancelled.
''' </summary>
Public Interface IRunControllerCallback
    Sub ModelTaskThreadStarted(ByVal sMessage As String, ByVal nMaxTasks As Integer)
    Sub ModelTaskThreadFinished(ByVal sMessage As String)
    Sub ModelTaskStarted(ByVal sMessage As String)
    Sub ModelTaskFinished(ByVal sMessage As String)
    Function IsModelRunCancelled() As Boolean
    Sub SetStatusMessage(ByVal sMessage As String)
End Interface
