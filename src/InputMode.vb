''' <summary>
''' 入力モード
''' </summary>
Public Enum InputMode
	''' <summary>
	''' The default value 0 of this enum selects ScanAndKeyAlphanumeric.
	''' </summary>
	ScanAndKeyAlphanumeric = 0
	ScanAndKeyNumeric = 1
	ScanAlphanumeric = 2
	KeyAlphanumeric = 3
	KeyNumeric = 4
End Enum
