''' <summary>
''' コード種別
''' </summary>
Public Enum FullDetectionCodeType
	''' <summary>
	''' There is no 0 member, and values 8 and 9 are skipped.
	''' </summary>
	Jan = 1
	C39 = 2
	Gs128 = 3
	C128 = 4
	Itf = 5
	Nw7 = 6
	C93 = 7
	GsDb = 10
	Qr = 11
End Enum
