''' <summary>
''' 日付の区切り文字
''' </summary>
Public Enum DateSeparator
	''' <summary>
	''' None = 0 is the unassigned default, meaning no separator at all.
	''' </summary>
	None = 0
	Slash = 1
	Period = 2
	Hyphen = 3
	Space = 4
End Enum
