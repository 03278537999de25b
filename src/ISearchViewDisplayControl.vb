''' <summary>
''' 参照系画面表示コントロールが実装するインターフェースです
''' </summary>
Public Interface ISearchViewDisplayControl

	''' <summary>
	''' 検索機能の結果を表示します
	''' </summary>
	''' <param name="searchResult">検索結果一覧</param>
	''' <param name="columnIndex">検索結果表示対象名称</param>
	Sub SetSearchResult(ByVal searchResult As DataTable, ByVal columnIndex As Integer)

End Interface
