''' <summary>
''' ログデータ処理の優先種別
''' </summary>
Public Enum LogDataProcessPriorityType
	''' <summary>
	''' Speed = 0 is the unassigned default; Size must be chosen explicitly.
	''' </summary>
	Speed = 0
	Size = 1
End Enum
