''' <summary>
''' BtStartForm(TransmittingForm)使用時に中断処理を実行するためのインターフェース
''' </summary>
Public Interface IConnectionCanceller

	''' <summary>
	''' 通信の中止が要求された場合の処理
	''' </summary>
	Sub Cancel()

End Interface
