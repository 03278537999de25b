''' <summary>
''' InputControlの種類
''' </summary>
Public Enum InputControl
	''' <summary>
	''' 文字列入力制御
	''' </summary>
	StringTextBox

	''' <summary>
	''' 数値入力制御
	''' </summary>
	IntegerTextBox

	''' <summary>
	''' 実数入力制御
	''' </summary>
	RealTextBox

	''' <summary>
	''' ラジオボタン制御
	''' </summary>
	RadioButton

	''' <summary>
	''' チェックボックス制御
	''' </summary>
	CheckBox

	''' <summary>
	''' 日付入力制御
	''' </summary>
	''' <remarks></remarks>
	DateBox
End Enum
