''' <summary>
''' ログ編集コントロールの種類
''' </summary>
Public Enum LogEditType
	''' <summary>
	''' TextBox = 0 is the value an unassigned edit type takes.
	''' </summary>
	TextBox = 0
	DateBox = 1
End Enum
