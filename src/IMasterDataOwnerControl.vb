''' <summary>
''' マスタデータを保持するコントロール
''' </summary>
Public Interface IMasterDataOwnerControl
	''' <summary>
	''' 保持するマスタデータの更新を行う
	''' </summary>
	Sub UpdateMasterData()

	''' <summary>
	''' マスタデータの参照を解除する
	''' </summary>
	Sub CloseMasterData()

End Interface
