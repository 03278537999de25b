''' <summary>
''' 照合対象パラメータに関わる機能を実装するインターフェースです
''' </summary>
Public Interface ICollationTarget
	''' <summary>
	''' 照合回数が初期化された際に発生します
	''' </summary>
	Event CollationCountInitialized As EventHandler

	''' <summary>
	''' 照合値を取得します
	''' </summary>
	''' <param name="index">取得対象のインデックス</param>
	''' <returns>取得した照合値</returns>
	Function GetCollationValue(ByVal index As Integer) As Object

	''' <summary>
	''' 照合値をすべて取得します。
	''' </summary>
	''' <param name="index">取得対象のインデックス</param>
	''' <returns>取得した照合値一覧</returns>
	Function GetAllCollationValues(ByVal index As Integer) As List(Of Object)

	''' <summary>
	''' 照合値を追加します。
	''' </summary>
	Sub AddCollationValue()

	''' <summary>
	''' 中身を指定された番号で選択し、その番号の照合値を削除します。
	''' </summary>
	''' <param name="rowIndex"></param>
	Sub RemoveCollationValue(ByVal rowIndex As Integer)

	''' <summary>
	''' ユーザーが追加した照合値をすべてクリアする
	''' </summary>
	Sub ClearCollationValue()

	''' <summary>
	''' 指定されたインデックスに該当する照合対象コントロールを取得する
	''' </summary>
	''' <param name="index">照合対象のインデックス</param>
	Function GetCollationInputControl(ByVal index As Integer) As Control
	''' <summary>
	''' タブ遷移の対象かどうか
	''' </summary>
	Property TabStop As Boolean

	''' <summary>
	''' フォーカス遷移が要求された際に発生します
	''' </summary>
	Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs)

	''' <summary>
	''' データが入力された際に発生します
	''' </summary>
	Event DataInput As EventHandler(Of DataInputEventArgs)

	''' <summary>
	''' 照合値の件数が変化した際に発生します
	''' </summary>
	Event ComparisonValueCountUpdated As EventHandler
End Interface
