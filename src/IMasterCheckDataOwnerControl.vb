''' <summary>
''' マスタチェック用データ参照を保持するコントロール
''' </summary>
Public Interface IMasterCheckDataOwnerControl


	''' <summary>
	''' マスタチェック用データの参照を解除する
	''' </summary>
	Sub CloseMasterCheckData()

End Interface
