' Runs a cancellable file transfer session through the Bt.CommLib protocol library: claim the
' session, connect, put or get files, disconnect, then release it. StartTransmitting must succeed
' first, because every other public member does nothing and returns False until this instance is
' enabled. The transmitting and cancelled flags are shared by all instances, so only one session
' can be active at a time, and a Cancel stops that session's retry loops. Each public operation
' retries its private core call. Each core call returns False on a nonzero result code or on any
' exception, and logs the nonzero codes to a fixed error file.
Imports App

''' <summary>
''' 中止機能を持つ通信のコントロールクラス
''' </summary>
Public Class TransmissionController
	Implements IConnectionCanceller

	''' <summary>
	''' 中止機能の制御が有効かどうか
	''' </summary>
	Private _isEnabled As Boolean

	''' <summary>
	''' 通信中かどうか
	''' </summary>
	Private Shared _isTransmitting As Boolean

	''' <summary>
	''' 接続を行ったかどうか
	''' </summary>
	Private _isConnected As Boolean

	''' <summary>
	''' 中止されたかどうか
	''' </summary>
	Private Shared _isCancelled As Boolean


	''' <summary>
	''' 中止されたかどうか
	''' </summary>
	Public Shared ReadOnly Property IsCancelled() As Boolean
		Get
			' Reads the shared flag, so it shows a Cancel made since the last Connect of whichever
			' instance is transmitting.
			Return _isCancelled
		End Get
	End Property

	''' <summary>
	''' 同期用オブジェクト
	''' </summary>
	Private Shared ReadOnly _connectSyncObject As New Object

	''' <summary>
	''' 通信開始の宣言を行う
	''' </summary>
	''' <returns>この呼び出しで通信開始の宣言を行った場合はtrueを、それ以外の場合はfalseを返す</returns>
	Public Function StartTransmitting() As Boolean
		' The lock makes the check and the set of the shared _isTransmitting flag one step, so two
		' callers cannot both claim the session.
		SyncLock _connectSyncObject
			' 既に他のパラメータで通信中の場合
			If _isTransmitting Then
				' A losing instance stays disabled, so its Connect, PutFile, GetFile, Disconnect
				' and Cancel all return at once.
				Return False
			End If

			_isTransmitting = True
			_isEnabled = True

			Return True
		End SyncLock
	End Function

	''' <summary>
	''' 通信終了の宣言を行う
	''' </summary>
	Public Sub FinishTransmitting()
		' Only the instance that claimed the session may release it. Any other instance exits here
		' and leaves the claim intact.
		If _isEnabled = False Then Exit Sub

		SyncLock _connectSyncObject
			_isTransmitting = False
			_isEnabled = False
		End SyncLock
	End Sub

	''' <summary>
	''' 対象機器へ接続する
	''' </summary>
	''' <param name="transmissionRoute">通信経路</param>
	''' <param name="timeout">通信タイムアウト[msec]</param>
	''' <param name="retryCount">リトライ回数</param>
	''' <returns>成否</returns>
	Public Function Connect(ByVal transmissionRoute As Enums.TransmissionRouteType, ByVal timeout As Integer, ByVal retryCount As Integer) As Boolean
		If Not _isEnabled Then
			Return False
		End If

		' Only Connect clears the shared cancel flag. After a Cancel, PutFile and GetFile exit
		' without any attempt and Disconnect makes only one attempt until the next Connect.
		_isCancelled = False

		' 接続処理
		Dim isConnectSuccessful As Boolean = False
		' 0 To retryCount makes retryCount + 1 attempts: 2 gives up to three tries, and a negative
		' count makes none and returns False.
		For i As Integer = 0 To retryCount
			If _isCancelled Then
				Exit For
			End If
			' _isConnected is set only on success; Cancel reads it to decide whether to cancel the
			' library call itself.
			If ConnectCore(transmissionRoute, timeout) Then
				_isConnected = True
				isConnectSuccessful = True
				Exit For
			End If
		Next

		Return isConnectSuccessful

	End Function

	''' <summary>
	''' 対象機器へ接続する
	''' </summary>
	''' <param name="transmissionRoute">通信経路</param>
	''' <param name="timeout">通信タイムアウト[msec]</param>
	''' <returns>判定結果</returns>
	Private Shared Function ConnectCore(ByVal transmissionRoute As Enums.TransmissionRouteType, ByVal timeout As Integer) As Boolean
		Try
			Dim protocolDevice As UInt32
			' 通信経路に応じてプロトコルデバイスを選択しUSBポートの再設定を行う
			Dim effectiveRoute As Enums.TransmissionRouteType = transmissionRoute

			' 電源ボタンオフ復帰時にユーザーカスタムプログラミングによらない遠隔制御を開始する場合のみ発生するケース
			If transmissionRoute = Enums.TransmissionRouteType.TerminalSetting Then
				' TerminalSetting is handled exactly as UsbCom.
				effectiveRoute = Enums.TransmissionRouteType.UsbCom
			End If

			Select Case effectiveRoute
				Case Enums.TransmissionRouteType.UsbCom
					' Lan and WirelessLan share the same protocol device value; only UsbCom
					' differs.
					protocolDevice = 6UI
				Case Enums.TransmissionRouteType.Lan
					protocolDevice = 5UI
				Case Enums.TransmissionRouteType.WirelessLan
					protocolDevice = 5UI
			End Select

			' Check the present network
			Dim usbType As Integer
			Dim usbMode As UInteger
			Dim usbSpeed As UInteger
			' The current USB settings are read so that the port is reopened only when it is not
			' already in the mode this route needs.
			Bt.CommLib.Usb.btUSBGetSetting(usbType, usbMode, usbSpeed)

			' Change the network to the requested one
			Select Case effectiveRoute
				Case Enums.TransmissionRouteType.UsbCom
					' Change the network to the serial, if the network has not been changed
					If usbType <> 1 OrElse usbMode <> 3UI Then
						Bt.CommLib.Usb.btUSBOpen(3UI, 0UI)
					End If

				Case Enums.TransmissionRouteType.Lan
					If usbType <> 1 OrElse usbMode <> 2UI Then
						Bt.CommLib.Usb.btUSBOpen(2UI, 0UI)
					End If
			End Select

			Dim ret As Integer
			' A failure to select the device returns False without writing a log entry, unlike the
			' connect call below.
			ret = Bt.CommLib.KProtocol2.btComm2SetDev(protocolDevice)
			If ret <> 0 Then
				Return False
			End If

			ret = Bt.CommLib.KProtocol2.btComm2Connect(CUInt(timeout))
			If ret <> 0 Then
				WriteErrorLog("Connect(" & ret.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
				Return False
			Else
				Return True
			End If
		Catch
			' Exceptions count as a failed attempt, so the retry loop in Connect moves on instead
			' of stopping.
			Return False
		End Try
	End Function

	''' <summary>
	''' 対象機器への接続を切断する
	''' </summary>
	''' <param name="timeout">通信タイムアウト[msec]</param>
	''' <param name="retryCount">リトライ回数</param>
	Public Function Disconnect(ByVal timeout As Integer, ByVal retryCount As Integer) As Boolean
		If Not _isEnabled Then
			Return False
		End If

		Dim isDisconnectSuccessful As Boolean = False
		For i As Integer = 0 To retryCount
			' The i > 0 test makes the first attempt even after a Cancel, so a cancelled session
			' still tries once to drop the link.
			If _isCancelled AndAlso i > 0 Then
				Exit For
			End If
			If DisconnectCore(timeout) Then
				' Clearing this means a later Cancel will call btComm2Cancel itself.
				_isConnected = False
				isDisconnectSuccessful = True
				Exit For
			End If
		Next

		Return isDisconnectSuccessful
	End Function

	''' <summary>
	''' 対象機器への接続を切断する
	''' </summary>
	''' <param name="timeout">通信タイムアウト[msec]</param>
	Private Shared Function DisconnectCore(ByVal timeout As Integer) As Boolean
		Try
			Dim ret As Integer
			ret = Bt.CommLib.KProtocol2.btComm2Disconnect(CUInt(timeout))
			If ret <> 0 Then
				WriteErrorLog("Disconnect(" & ret.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
				Return False
			Else
				Return True
			End If
		Catch
			Return False

		End Try
	End Function

	''' <summary>
	''' 中止する
	''' </summary>
	Public Sub Cancel() Implements IConnectionCanceller.Cancel
		' Only the instance holding the session can set the shared cancel flag.
		If Not _isEnabled Then
			Return
		End If

		' The retry loops and the two file core methods check this flag before each attempt.
		_isCancelled = True

		'接続を行っていない場合にキャンセルを要求すると戻らなくなるため、
		'接続を行っていない場合は自分でキャンセルを行う必要がある
		If Not _isConnected Then
			Try
				' Exceptions are ignored here, because the flag above is already set and still
				' stops the loops.
				Bt.CommLib.KProtocol2.btComm2Cancel()
			Catch
			End Try
		End If

	End Sub

	''' <summary>
	''' 指定されたフルパスのファイルを送信する
	''' </summary>
	''' <param name="transferFileNamePair">送受信時に使用するローカルファイルとホストファイルの組み合わせ情報</param>
	''' <param name="timeout">通信タイムアウト[msec]</param>
	''' <param name="retryCount">リトライ回数</param>
	''' <returns>成否</returns>
	Public Function PutFile(ByVal transferFileNamePair As TransferFileNamePair, ByVal timeout As Integer, ByVal retryCount As Integer) As Boolean
		If Not _isEnabled Then
			Return False
		End If

		Dim isPutFileSuccessful As Boolean = False
		' Retries follow the same rule as Connect: retryCount + 1 attempts, each skipped once
		' cancelled.
		For i As Integer = 0 To retryCount
			If _isCancelled Then
				Exit For
			End If
			If PutFileCore(transferFileNamePair, timeout) Then
				isPutFileSuccessful = True
				Exit For
			End If
		Next

		Return isPutFileSuccessful

	End Function

	''' <summary>
	''' 指定されたフルパスのファイルを送信する
	''' </summary>
	''' <param name="transferFileNamePair">送受信時に使用するローカルファイルとホストファイルの組み合わせ情報</param>
	''' <param name="timeout">通信タイムアウト[msec]</param>
	''' <returns>成否</returns>
	Private Shared Function PutFileCore(ByVal transferFileNamePair As TransferFileNamePair, ByVal timeout As Integer) As Boolean
		' Checked again here, so a Cancel that lands between the loop test and this call still
		' prevents the transfer.
		If _isCancelled Then
			Return False
		End If

		Try
			' Local name goes first and remote name second; GetFileCore passes them in the
			' opposite order.
			Dim ret As Integer = Bt.CommLib.KProtocol2.btComm2PutFile(transferFileNamePair.LocalFileName, transferFileNamePair.RemoteFileName, CUInt(timeout))
			If ret <> 0 Then
				WriteErrorLog("PutFile(" & ret.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
				Return False
			Else
				Return True
			End If
		Catch
			Return False
		End Try
	End Function

	''' <summary>
	''' 指定されたフルパスにファイル受信を行う
	''' </summary>
	''' <param name="transferFileNamePair">送受信時に使用するローカルファイルとホストファイルの組み合わせ情報</param>
	''' <param name="timeout">通信タイムアウト[msec]</param>
	''' <param name="retryCount">リトライ回数</param>
	''' <returns>成否</returns>
	Public Function GetFile(ByVal transferFileNamePair As TransferFileNamePair, ByVal timeout As Integer, ByVal retryCount As Integer) As Boolean
		If Not _isEnabled Then
			Return False
		End If

		Dim isGetFileSuccessful As Boolean = False
		For i As Integer = 0 To retryCount
			If _isCancelled Then
				Exit For
			End If
			If GetFileCore(transferFileNamePair, timeout) Then
				isGetFileSuccessful = True
				Exit For
			End If
		Next

		Return isGetFileSuccessful

	End Function

	''' <summary>
	''' 指定されたフルパスにファイル受信を行う
	''' </summary>
	''' <param name="transferFileNamePair">送受信時に使用するローカルファイルとホストファイルの組み合わせ情報</param>
	''' <param name="timeout">通信タイムアウト[msec]</param>
	''' <returns>成否</returns>
	Private Shared Function GetFileCore(ByVal transferFileNamePair As TransferFileNamePair, ByVal timeout As Integer) As Boolean
		If _isCancelled Then
			Return False
		End If

		Try
			' The remote name comes first for a receive. If either StringBuilder is Nothing,
			' whatever the library does is handled by the catch.
			Dim ret As Integer = Bt.CommLib.KProtocol2.btComm2GetFile(transferFileNamePair.RemoteFileName, transferFileNamePair.LocalFileName, CUInt(timeout))
			If ret <> 0 Then
				WriteErrorLog("GetFile(" & ret.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")
				Return False
			Else
				Return True
			End If
		Catch
			Return False
		End Try

	End Function

	''' <summary>
	''' 通信に失敗した旨のログを出力する
	''' </summary>
	''' <param name="log">ログメッセージ</param>
	Private Shared Sub WriteErrorLog(ByVal log As String)
		' Every failure goes to the same file in the application directory, which WriteLog trims
		' to its newest lines.
		TransmissionLogUtility.WriteLog("_log_CommunicationError.txt", log)
	End Sub


End Class
