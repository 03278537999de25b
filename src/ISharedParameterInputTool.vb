Imports App

''' <summary>
''' 共有パラメータとの関わりを保持する、パラメータ入力を行うコントロールが実装するインターフェース
''' </summary>
Public Interface ISharedParameterInputTool

	''' <summary>
	''' 共有パラメータ化されているかを示す
	''' </summary>
	Property IsShared As Boolean

	''' <summary>
	''' 共有パラメータのキーを取得または設定する
	''' </summary>
	Property SharedParameterKey As String

	''' <summary>
	''' クリアするタイミング
	''' </summary>
	Property SharedParameterClearTiming As Enums.SharedParameterClearTiming

	''' <summary>
	''' 共有パラメータに登録します
	''' </summary>
	Sub RegisterSharedParameter()

	''' <summary>
	''' 共有パラメータを展開します
	''' </summary>
	Sub RestoreSharedParameter()

End Interface
