''' <summary>
''' フォーカス枠の描画を行う画面が実装するインターフェースです
''' </summary>
Public Interface IFocusFrameScreen

	''' <summary>
	''' 指定されたコントロールにフォーカス枠を表示する
	''' </summary>
	''' <param name="control">フォーカスの描画対象となるコントロール</param>
	Sub ShowFocusFrame(ByVal control As Control)

	''' <summary>
	''' フォーカス枠を非表示にする
	''' </summary>
	Sub HideFocusFrame(ByVal control As Control)
End Interface
