' Turns window messages received by a Windows CE message window into .NET events for barcode read
' completion, cradle connection changes, standby wake-up and power-state changes.
' MESSAGE_LOOP_INSTANCE is one shared instance created when the type is first used, so every
' subscriber to its events listens on the same window. After any event is raised, the message goes
' on to the base handler, except a repeated cradle message that arrives while a cradle event is
' still running.
Option Explicit On
Option Strict On

Imports Bt.LibDef
Imports Microsoft.WindowsCE.Forms

'''<summary>
'''メッセージキューを構成するウィンドウ.
'''</summary>
Public Class Dispatcher
    Inherits MessageWindow

    Public Shared ReadOnly MESSAGE_LOOP_INSTANCE As New Dispatcher

    ' クレードルの状態を通知するメッセージの受信処理中に同一メッセージを受信したときの無限ループを防ぐフラグ
    Private _isCradleProcessing As Boolean = False

    ''' <summary>
    ''' バーコード読取完了を通知するイベント.
    ''' </summary>
    Public Event ScannedEvent(ByVal result As Integer)

    ''' <summary>
    ''' クレードルの状態変化を通知するイベント.
    ''' </summary>
    Public Event CradleEvent(ByVal isConnected As Boolean)

    ''' <summary>
    ''' スタンバイの復帰を通知するイベント.
    ''' </summary>
    Public Event WakeUpResetEvent()

    ''' <summary>
    ''' 電源の消去を通知するイベント.
    ''' </summary>
    Public Event PowerOffEvent()

    ''' <summary>
    ''' 受信したメッセージをイベントハンドラに振り分ける.
    ''' </summary>
    ''' <param name="m">受信メッセージ.</param>
    ''' <remarks>スリープからの復帰時は PowerBroadcast で省電力Powerステータス が検知されます.</remarks>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case 848                ' バーコード読取完了
                Dim result As Int32 = m.WParam.ToInt32()
                RaiseEvent ScannedEvent(result)

            Case 835                ' クレードル状態変化
                Dim param As Int32 = m.WParam.ToInt32()
                ' A WParam of exactly 5 is reported as connected; every other value is reported as
                ' disconnected.
                Dim isConnected = (param = 5)

                ' CradleEvent の処理中にさらに同一メッセージを受信した場合は無限ループになる.
                ' 上記理由で, 同一メッセージを受信した場合は何もしない.
                If _isCradleProcessing Then
                    ' Returning here also skips MyBase.WndProc for the repeated message.
                    Return
                End If

                _isCradleProcessing = True
                RaiseEvent CradleEvent(isConnected)
                _isCradleProcessing = False

            Case 854                ' スタンバイ復帰
                RaiseEvent WakeUpResetEvent()

            Case 833                ' 電源状態通知
                Dim param As Int32 = m.WParam.ToInt32()

                ' Only values 1 and 2 raise PowerOffEvent; other power notifications pass on
                ' without an event.
                Select Case param
                    Case 1, 2       ' 1: 省電力状態遷移, 2: 電源状態変更
                        RaiseEvent PowerOffEvent()
                End Select
        End Select

        MyBase.WndProc(m)
    End Sub

End Class
