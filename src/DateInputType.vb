''' <summary>
''' 日付入力方法
''' </summary>
Public Enum DateInputType
	''' <summary>
	''' テンキー入力
	''' </summary>
	NumericKeypad

	''' <summary>
	''' テンキー入力 + バーコード読込
	''' </summary>
	NumericKeypadAndRead

	''' <summary>
	''' 矢印キー入力
	''' </summary>
	ArrowKey

	''' <summary>
	''' 矢印キー入力 + バーコード読込
	''' </summary>
	ArrowKeyAndRead
End Enum
