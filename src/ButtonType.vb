''' <summary>
''' ボタンの種類
''' </summary>
Public Enum ButtonType
	''' <summary>
	''' Text = 0 is the value an unassigned ButtonType variable takes.
	''' </summary>
	Text = 0
	Image = 1
End Enum
