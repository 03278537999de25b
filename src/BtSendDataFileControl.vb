''' <summary>
''' 送信データファイル関連業務制御クラス
''' </summary>
Public Class BtSendDataFileControl

#Region "フィールド"

    ''' <summary>リトライ回数</summary>
    Private ReadOnly _retryCount As Integer

    ''' <summary>通信ルート</summary>
    Private ReadOnly _transmissionRoute As TransmissionRouteType

    ''' <summary>タイムアウト</summary>
    Private ReadOnly _timeout As Integer

    ''' <summary>通信処理制御</summary>
    Private ReadOnly _controller As TransmissionController

    ''' <summary>通信中画面</summary>
    Private _transmittingForm As TransmittingForm

#End Region 'フィールド

#Region "コンストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="transmissionRoute">通信ルート</param>
    ''' <param name="numberOfRetry">リトライ回数</param>
    ''' <param name="timeout">タイムアウト時間(ms)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal transmissionRoute As TransmissionRouteType, ByVal numberOfRetry As Integer, ByVal timeout As Integer)
        ' The route, retry count and timeout are fixed for the object's lifetime and passed
        ' unchanged to every Connect, PutFile and Disconnect call.
        _transmissionRoute = transmissionRoute
        _retryCount = numberOfRetry
        _timeout = timeout

        ' Execute starts transmission on this controller, and only Close finishes it, so Close has
        ' to follow Execute even when Execute returned Nothing.
        _controller = New TransmissionController()
    End Sub

#End Region 'コンストラクタ

#Region "メソッド"

    ''' <summary>
    ''' 送信データファイル送信実行
    ''' </summary>
    ''' <param name="sendFileNamePairs">送信データファイル</param>
    ''' <param name="checkNoSendingDataError">送信データがないことを確認する場合、true</param>
    ''' <returns>送信ファイル名</returns>
    ''' <remarks></remarks>
    Public Function Execute(ByVal sendFileNamePairs As List(Of TransferFileNamePair), ByVal checkNoSendingDataError As Boolean) As List(Of String)
        ' 送信ファイル名
        Dim sentFiles As New List(Of String)

        ' 通信開始状態問い合わせ
        If _controller.StartTransmitting() = False Then
            ' 通信を開始できなかった場合、処理終了
            Return Nothing
        End If

        ' The empty check runs only after StartTransmitting has succeeded, so an empty or null
        ' list still leaves transmission started. Nothing is returned here and on a failed start,
        ' while an empty list means the send ran but nothing was sent.
        If sendFileNamePairs Is Nothing OrElse sendFileNamePairs.Count = 0 Then
            ' 送信するデータファイルがない場合はエラーとする

            If checkNoSendingDataError = True Then
                ' The error is reported only when requested; otherwise an empty list returns
                ' Nothing silently.
                ErrorManager.SetError("送信するデータがありません。")
            End If

            Return Nothing
        End If

        ' BT送信処理
        Dim actionExecution As Action = Sub() ExecuteCore(sendFileNamePairs, sentFiles)

        ' 通信中画面
        _transmittingForm = New TransmittingForm(actionExecution, _controller)

        With _transmittingForm
            ' The form's own size is used to compute its position, so this must follow
            ' construction.
            .Location = LayoutUtility.CalculateDisplayLocation(.Size)
            .Text = "データファイル送信"
        End With

        ' 「接続中」表示
        UpdateTransmittingFormLabel("接続中")

        ' 通信中画面 表示
        _transmittingForm.ShowDialog()

        ' The error message and the communication flag are read after the dialog closes and before
        ' disposal. They are independent checks, so both can be reported.
        If Not IsNothing(_transmittingForm.ErrorMessage) Then
            ' エラーメッセージを表示する場合
            ErrorManager.SetError(_transmittingForm.ErrorMessage)
        End If

        If _transmittingForm.CommunicationError Then
            ' 通信関連のエラーとみなす場合はエラーフラグ ON
            ErrorManager.SetCommunicationError()
        End If

        ' 通信中画面 解放
        _transmittingForm.Dispose()
        ' Clearing the field turns later UpdateTransmittingFormLabel calls into no-ops.
        _transmittingForm = Nothing

        ' ExecuteCore replaces this captured variable through its ByRef parameter. If it never
        ' ran, or it threw before assigning, the empty list created at the top is returned.
        Return sentFiles
    End Function

    ''' <summary>
    ''' クローズ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        _controller.FinishTransmitting()
    End Sub

    ''' <summary>
    ''' 通信中画面ラベルテキスト更新
    ''' </summary>
    ''' <param name="text">表示する文字列</param>
    ''' <remarks></remarks>
    Private Sub UpdateTransmittingFormLabel(ByVal text As String)
        ' This guard lets the method run before the form exists or after Execute cleared it;
        ' SendFile reaches it through Invoke on the form.
        If _transmittingForm Is Nothing Then
            Return
        End If

        _transmittingForm.InfomationLabelText = text
    End Sub

    ''' <summary>
    ''' BT送信処理実行
    ''' </summary>
    ''' <param name="sendFileNamePairs">送信データファイル</param>
    ''' <param name="sentFiles">送信ファイル名</param>
    ''' <remarks></remarks>
    Private Function ExecuteCore(ByVal sendFileNamePairs As List(Of TransferFileNamePair), ByRef sentFiles As List(Of String)) As Object
        ' Exceptions never escape to the form; each one becomes the communication error flag.
        Try
            ' データファイルをBTで送信する
            sentFiles = SendFile(sendFileNamePairs)

            ' A short result means Connect or a PutFile failed. Example: 3 pairs with PutFile
            ' failing on the second leaves 1 sent, 1 <> 3, so an error is flagged unless the
            ' controller reports a cancel.
            If TransmissionController.IsCancelled = False AndAlso sendFileNamePairs.Count <> sentFiles.Count Then
                ' 通信をキャンセルしていない、かつ送信していない場合、通信関連のエラーとする
                ErrorManager.SetCommunicationError()
            End If

        Catch ex As Exception
            ' 通信関連のエラーとみなしエラーフラグ ON
            ErrorManager.SetCommunicationError()

        End Try

        ' The return value is discarded by the Action; the result travels through sentFiles.
        Return Nothing
    End Function

    ''' <summary>
    ''' データファイル送信
    ''' </summary>
    ''' <param name="sendFileNamePairs">送信データファイル</param>
    ''' <remarks></remarks>
    Private Function SendFile(ByVal sendFileNamePairs As List(Of TransferFileNamePair)) As List(Of String)
        ' 送信データファイルリストを初期化
        Dim sentFiles As New List(Of String)

        ' dctモードに移行
        If Me._controller.Connect(Me._transmissionRoute, Me._timeout, Me._retryCount) = False Then
            ' 接続失敗の場合、送信データファイルリストは空の状態
            Return sentFiles
        End If

        ' 「ファイル送信中」表示
        _transmittingForm.Invoke(New Action(Of String)(AddressOf UpdateTransmittingFormLabel), New Object() {"ファイル送信中"})

        ' データファイルを送信する
        For Each fileNamePair As TransferFileNamePair In sendFileNamePairs
            ' ドライブ情報を削除
            Dim windowsPath As String = PathUtility.ConvertDriveNoToWindowsPath(fileNamePair.LocalFileName.ToString)

            ' データファイルに対応したデータベースをクローズする
            DbAccess.Close(windowsPath)

            ' ファイル転送を継続するか確認する
            If Me._controller.PutFile(fileNamePair, Me._timeout, Me._retryCount) = False Then
                ' The loop stops at the first failed PutFile, and later files are not attempted,
                ' but Disconnect below still runs. After a failed Connect, Disconnect is never
                ' called.
                Exit For
            End If

            ' 送信したデータファイルを記録する
            sentFiles.Add(fileNamePair.LocalFileName.ToString)
        Next

        ' dctモードを解除する
        Me._controller.Disconnect(Me._timeout, Me._retryCount)

        ' The list holds the local file names whose PutFile succeeded, in input order.
        Return sentFiles
    End Function

#End Region 'メソッド

End Class
