''' <summary>
''' フォーカス移動要求を行うコントロールが実装するインターフェースです。
''' </summary>
Public Interface IFocusTransitionTarget
	''' <summary>
	''' フォカーカス遷移依頼時に発生します
	''' </summary>
	Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs)

End Interface
