''' <summary>
''' 日付パターン
''' </summary>
Public Enum DatePattern
	''' <summary>
	''' Numbering starts at 1, so the enum default 0 matches no named pattern.
	''' </summary>
	YYYYMMDD = 1
	YYYYMM = 2
	YYMMDD = 3
	YYMM = 4
	MMDDYYYY = 5
	MMYYYY = 6
	MMDDYY = 7
	MMYY = 8
	DDMMYYYY = 9
	DDMMYY = 10
End Enum
