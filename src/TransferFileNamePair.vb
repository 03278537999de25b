''' <summary>
''' 送受信時に使用するローカルファイルとホストファイルの組み合わせ情報を表すクラス
''' </summary>
Public Class TransferFileNamePair

	''' <summary>
	''' ローカルファイル名
	''' </summary>
	Private ReadOnly _localFileName As System.Text.StringBuilder

	''' <summary>
	''' ローカルファイル名を取得する
	''' </summary>
	Public ReadOnly Property LocalFileName() As System.Text.StringBuilder
		Get
			' The stored builder itself is returned, so any change made by a caller or by the
			' transfer call is seen by every holder.
			Return _localFileName
		End Get
	End Property

	''' <summary>
	''' ホストファイル名
	''' </summary>
	Private ReadOnly _remoteFileName As System.Text.StringBuilder

	''' <summary>
	''' ホストファイル名を取得する
	''' </summary>
	Public ReadOnly Property RemoteFileName() As System.Text.StringBuilder
		Get
			Return _remoteFileName
		End Get
	End Property

	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="localFileName">ローカルファイル名</param>
	''' <param name="remoteFileName">ホストファイル名</param>
	Public Sub New(ByVal localFileName As String, ByVal remoteFileName As String)
		' A Nothing name leaves the matching property Nothing; no empty builder is put in its
		' place.
		_localFileName = Nothing
		If Not IsNothing(localFileName) Then
			_localFileName = New System.Text.StringBuilder(localFileName)
		End If
		_remoteFileName = Nothing
		If Not IsNothing(remoteFileName) Then
			_remoteFileName = New System.Text.StringBuilder(remoteFileName)
		End If
	End Sub

End Class
