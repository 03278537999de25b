''' <summary>
''' ログ削除の種類
''' </summary>
Public Enum LogDeleteType
	''' <summary>
	''' Cancel = 0 is the default, so an unassigned value deletes nothing.
	''' </summary>
	Cancel = 0
	OneRecord = 1
	AllRecords = 2
End Enum
