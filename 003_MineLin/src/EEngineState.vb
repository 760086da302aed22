''' <summary>
''' Enumerates the states an engine can report, from initializing to disposing.
''' </summary>
Public Enum EEngineState
	EInicializing
	EReady
	EWaitingForData
	EError
	EExternalSetedToIdle
	EBusy
	EDisposing
End Enum
