''' <summary>
''' 入力対象を持つ各種ユーザーコントロール（タブ遷移を行う必要のあるユーザーコントロール）が実装するインターフェースです。
''' </summary>
Public Interface IBtInputControl

	''' <summary>
	''' タブ順を取得または設定する
	''' </summary>
	''' <value></value>
	''' <returns>タブ順</returns>
	''' <remarks></remarks>
	Property TabIndex() As Integer

	''' <summary>
	''' 表示状態を取得または設定する
	''' </summary>
	''' <value></value>
	''' <returns>表示状態</returns>
	''' <remarks></remarks>
	Property Visible() As Boolean

	''' <summary>
	''' 集合コントロールの一部分であるか
	''' </summary>
	Property IsPartOfControl() As Boolean

	''' <summary>
	''' 入力内容をクリアする
	''' </summary>
	''' <remarks></remarks>
	Sub Reset()

End Interface
