' Contract for these models: start and end status messages, and a Run returning an outcome.
Imports FSModels.CFSBase

Public Interface IFSModel

#Region "Properties"
	ReadOnly Property StartMessage As String
	ReadOnly Property EndMessage As String
#End Region 'Properties

#Region "Public Methods"
	''' <summary>
	''' CWUASpawning returns SUCCESS, FAILURE or NO_INPUT_TO_USE here.
	''' </summary>
	Function Run() As FSModels.CFSBase.eRUN_OUTCOME

#End Region

End Interface
