''' <summary>
''' インジケータの色
''' </summary>
Public Enum IndicatorColor
	''' <summary>
	''' Off = 0 is the unassigned default, so the indicator stays dark.
	''' </summary>
	Off = 0
	Red = 1
	Green = 2
End Enum
