''' <summary>
''' データの格納場所
''' </summary>
Public Enum DataLocation
	''' <summary>
	''' Local = 0 matches the location the one-argument WriteJobDataResult constructor sets.
	''' </summary>
	Local = 0
	Remote = 1
End Enum
