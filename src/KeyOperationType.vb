''' <summary>
''' キー操作の種類
''' </summary>
Public Enum KeyOperationType
	''' <summary>
	''' TabTransition = 0 is the default for an unassigned key operation.
	''' </summary>
	TabTransition = 0
	EditMode = 1
End Enum
