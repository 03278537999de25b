''' <summary>
''' 入力対象を持つ各種ユーザーコントロール（日付入力コントロール等）が継承するインターフェースです。
''' </summary>
''' <remarks>
''' 本インターフェースを実装する各種ユーザーコントロールは同内部に入力対象を持つため、
''' 本来のTabIndexプロパティに頼らない独自のタブ遷移を構築するためのTabIndexを持つことを要求します。
''' </remarks>
Public Interface IBtInputComponent

	''' <summary>
	''' ユーザーコントロールに設定されたタブ順を取得する
	''' </summary>
	''' <value></value>
	''' <returns>タブ順</returns>
	''' <remarks></remarks>
	ReadOnly Property TabIndex() As Integer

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
