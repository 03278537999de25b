Imports App

''' <summary>
''' ログ項目を表すインターフェースです
''' </summary>
Public Interface ILogItemControl

	''' <summary>
	''' 入力コントロール型を取得します
	''' </summary>
	''' <param name="index">ログデータのインデックス</param>
	''' <returns>取得した入力コントロール型</returns>
	Default ReadOnly Property LogEditType(ByVal index As Integer) As Enums.InputControl

	''' <summary>
	''' 小数点表示桁数を取得します
	''' </summary>
	''' <param name="index">ログデータのインデックス</param>
	''' <returns>取得した小数点表示桁数</returns>
	ReadOnly Property DecimalPlaces(ByVal index As Integer) As Integer

	''' <summary>
	''' 重複入力判定を行うかを取得します
	''' </summary>
	''' <param name="index">ログデータのインデックス</param>
	''' <returns>取得した重複入力判定設定</returns>
	ReadOnly Property CheckDuplicateReading(ByVal index As Integer) As Boolean

	''' <summary>
	''' 指定された項目が指定されたログ項目と同一の項目であるかを判定します
	''' </summary>
	''' <param name="index">ログデータのインデックス</param>
	''' <returns>判定結果</returns>
	ReadOnly Property IsSameLogItem(ByVal index As Integer, ByVal targetLogItemControl As ILogItemControl) As Boolean

	''' <summary>
	''' 指定されたインデックスのコントロール名を取得します
	''' </summary>
	''' <returns>取得したコントロール名</returns>
	Function GetControlName(ByVal index As Integer) As String

	''' <summary>
	''' 指定されたインデックスのログテーブル内フィールド型を取得します
	''' </summary>
	''' <returns>取得した型名</returns>
	Function GetLogTableFieldType(ByVal index As Integer) As Enums.SqLiteFieldType

	''' <summary>
	''' 指定されたインデックスの入力値を取得します
	''' </summary>
	''' <returns>取得した入力コントロール型</returns>
	Function GetLogData(ByVal index As Integer) As String

	''' <summary>
	''' 検品対象配列の中に指定された文字列が存在するかを取得します
	''' </summary>
	''' <param name="checkTarget">検品対象文字列</param>
	''' <param name="index">判定対象のログインデックス</param>
	''' <returns>判定結果</returns>
	Function CheckValidInput(ByVal checkTarget As String, Optional ByVal index As Integer = 0) As Boolean

End Interface
