''' <summary>
''' 入力対象を持つ各種ユーザーコントロール（日付入力コントロール等）が継承する組み合わせインターフェースです。
''' </summary>
Public Interface IBtCombinationComponent

	''' <summary>
	''' ユーザーコントロールに設定された最小タブ順を取得する
	''' </summary>
	''' <value></value>
	''' <returns>最小タブ順</returns>
	''' <remarks></remarks>
	ReadOnly Property MinTabIndex() As Integer

	''' <summary>
	''' ユーザーコントロールに設定された最大タブ順を取得する
	''' </summary>
	''' <value></value>
	''' <returns>最大タブ順</returns>
	''' <remarks></remarks>
	ReadOnly Property MaxTabIndex() As Integer

	''' <summary>
	''' ユーザーコントロールの表示状態を取得する
	''' </summary>
	''' <value></value>
	''' <returns>表示状態</returns>
	''' <remarks></remarks>
	ReadOnly Property Visible() As Boolean

	''' <summary>
	''' ユーザーコントロールに設定された全ての入力情報をクリアする
	''' </summary>
	''' <remarks></remarks>
	Sub Reset()

End Interface
