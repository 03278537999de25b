''' <summary>
''' グリッドセルの背景色
''' </summary>
Public Enum GridBoxCellBackColor
	''' <summary>
	''' LightGray = 0 is the colour an unassigned variable holds by default.
	''' </summary>
	LightGray = 0
	DarkGray = 1
	Blue = 2
	Red = 3
	Green = 4
	Orange = 5
End Enum
