''' <summary>
''' 参照系画面の検索条件入力コントロールが実装するインターフェースです
''' </summary>
Public Interface ISearchViewConditionControl

	''' <summary>
	''' 値が入力された際に発生します
	''' </summary>
	Event AfterReset As EventHandler

	''' <summary>
	''' 入力値を取得します
	''' </summary>
	''' <returns>取得した入力値</returns>
	ReadOnly Property InputValue() As String

End Interface
