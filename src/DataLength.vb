''' <summary>
''' データ長の種類
''' </summary>
Public Enum DataLength
	''' <summary>
	''' Fixed = 0 is the value an unassigned DataLength variable holds.
	''' </summary>
	Fixed = 0
	Variable = 1
End Enum
