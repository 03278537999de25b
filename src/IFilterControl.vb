''' <summary>
''' 絞込・検索共通のインプットコントロールが実装するインターフェースです
''' </summary>
Public Interface IFilterControl

	''' <summary>
	''' 値が入力された際に発生します
	''' </summary>
	Event DataInput As EventHandler(Of DataInputEventArgs)

	''' <summary>
	''' 設定された値をクリアされた際に発生します
	''' </summary>
	Event AfterReset As EventHandler

	''' <summary>
	''' 全てのコントロールの設定を反映した後に発生します
	''' </summary>
	Event DataUpdated As EventHandler

	''' <summary>
	''' 入力値を取得します
	''' </summary>
	'''<returns>取得した入力値</returns>
	ReadOnly Property InputValue() As String

End Interface
