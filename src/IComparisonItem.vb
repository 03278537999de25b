''' <summary>
''' 判定オブジェクト機能を実装するインターフェースです
''' </summary>
Public Interface IComparisonItem
	''' <summary>
	''' 判定処理を行います
	''' </summary>
	''' <returns>判定結果</returns>
	Function DoJudgement() As Boolean

End Interface
