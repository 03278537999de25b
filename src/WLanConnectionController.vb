''' <summary>
''' 無線LAN通信へのコネクションを制御するクラスです
''' </summary>
''' <remarks></remarks>
Public Class WLanConnectionController
	Implements IConnectionCanceller

	''' <summary>
	''' 無線LAN通信へのコネクションを接続します
	''' </summary>
	''' <returns>True:正常終了 False:異常終了</returns>
	''' <remarks></remarks>
	Public Function Connect() As Boolean

		' Captured by the lambda below; it stays False unless ConnectCore runs and succeeds.
		Dim isSuccess As Boolean

		Dim wlanStatus As UInt32
		Bt.CommLib.Wlan.btWLANGetStatus(wlanStatus)
		' A nonzero status returns True at once, skipping the dialog and btWLANOpen.
		If wlanStatus <> 0UI Then
			Return True
		End If
		Dim connectAction As New System.Action(Sub()
												   ' The ByRef argument is the captured local, so the
												   ' result written by ConnectCore reaches the Return
												   ' below.
												   ConnectCore(isSuccess)
											   End Sub)
		Using transmitting As New TransmittingForm(connectAction, Me)
			transmitting.Location = LayoutUtility.CalculateDisplayLocation(transmitting.Size)
			transmitting.Text = "無線LAN"
			transmitting.InfomationLabelText = "無線LAN接続中"
			' Cancelling is disabled, and the Cancel method of this class does nothing anyway.
			transmitting.EnableCancel = False
			transmitting.ShowDialog()
			' Errors recorded by the form are passed on to ErrorManager after the dialog closes.
			If IsNothing(transmitting.ErrorMessage) = False Then
				ErrorManager.SetError(transmitting.ErrorMessage)

			End If
			If transmitting.CommunicationError Then
				ErrorManager.SetCommunicationError()
			End If
		End Using
		Return isSuccess

	End Function

	''' <summary>
	''' 無線LAN通信へのコネクションを接続します
	''' </summary>
	''' <param name="isSuccess">処理の成否</param>
	''' <returns>True:処理継続 False:処理中断</returns>
	''' <remarks></remarks>
	Private Function ConnectCore(ByRef isSuccess As Boolean) As Boolean

		'WLAN通信を行う前に実行しておく
		If Bt.CommLib.Wlan.btWLANOpen() <> 0 Then
			' isSuccess always mirrors the return value: a nonzero result from btWLANOpen counts
			' as failure.
			isSuccess = False

			Return False
		End If

		isSuccess = True

		Return True
	End Function

	''' <summary>
	''' 通信の中止が要求された場合の処理
	''' </summary>
	Public Sub Cancel() Implements IConnectionCanceller.Cancel
	End Sub

End Class
