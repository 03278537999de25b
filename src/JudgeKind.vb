''' <summary>
''' 判定の種類
''' </summary>
Public Enum JudgeKind
	''' 一致
	Match
	''' 不一致
	Mismatch
	''' 等しい
	Equal
	''' 等しくない
	NotEqual
	''' 含む
	Included
	''' より大きい
	Greater
	''' より小さい
	Less
	''' 以上
	GreaterOrEqual
	''' 以下
	LessOrEqual
End Enum
