''' <summary>
''' ログのパディング種別
''' </summary>
Public Enum LogPaddingType
	''' <summary>
	''' Zero = 0 is the unassigned default; Space padding needs explicit setting.
	''' </summary>
	Zero = 0
	Space = 1
End Enum
