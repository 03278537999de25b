''' <summary>
''' AI読取時のデータ長パターン
''' </summary>
Public Enum AiDataLengthFormat

	''' <summary>
	''' 統合ファイルに登録された固定長情報を適用する
	''' </summary>
	FixedLength

	''' <summary>
	''' ユーザーが入力した可変長情報を適用する
	''' </summary>
	VariableLength

End Enum
