''' <summary>
''' 除外文字
''' </summary>
<Flags()>
Public Enum ExclusionCharacters
	''' <summary>
	''' Values are powers of two for Or; for example, Hyphen Or Comma = 9.
	''' </summary>
	None = 0
	Hyphen = 1
	Space = 2
	Slash = 4
	Comma = 8
End Enum
