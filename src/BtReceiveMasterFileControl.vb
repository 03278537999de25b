''' <summary>
''' Receives a list of master files over a configured transmission route and shows a modal progress
''' dialog meanwhile. Execute starts the TransmissionController, checks the file list and gives
''' ExecuteCore to TransmittingForm as an Action along with the controller; Execute waits on
''' ShowDialog. ExecuteCore calls ReceiveFile, which connects, fetches each pair in order and
''' disconnects, updating the dialog label through Invoke. Failures are reported through
''' ErrorManager rather than thrown, and after the dialog closes its ErrorMessage and
''' CommunicationError are copied there too. Close calls FinishTransmitting, which Execute never
''' does.
''' </summary>
Public Class BtReceiveMasterFileControl
    Private ReadOnly _transmissionRoute As App.Enums.TransmissionRouteType
    Private ReadOnly _retryCount As Integer
    Private ReadOnly _timeout As Integer
    Private ReadOnly _controller As TransmissionController

    Private _transmittingForm As TransmittingForm

#Region "コンストラクタ"
    ''' <summary>
    ''' The retry count and timeout are passed on to Connect, GetFile and Disconnect.
    ''' </summary>
    Public Sub New(transmissionRoute As App.Enums.TransmissionRouteType, numberOfRetry As Integer, timeout As Integer)
        _transmissionRoute = transmissionRoute
        _retryCount = numberOfRetry
        _timeout = timeout
        _controller = New TransmissionController()
    End Sub
#End Region

    ''' <summary>
    ''' Returns Nothing when transmission cannot start or the list is empty. Otherwise it returns
    ''' the local names actually received, in request order, which may be fewer than requested.
    ''' </summary>
    Public Function Execute(receiveFileNamePairs As List(Of TransferFileNamePair), checkNoReceivingFileError As Boolean) As List(Of String)

        '受信したファイル名一覧を受け取る用の変数
        Dim receivedFiles = New List(Of String)
        ' This runs before the list check, so transmission has already started when an empty list
        ' returns Nothing.
        If _controller.StartTransmitting() = False Then
            Return Nothing
        End If

        '受信ファイル名が設定されていない場合(ファイル転送定義uを読み込ませていない場合などに発生)
        If IsNothing(receiveFileNamePairs) = True _
            OrElse receiveFileNamePairs.Count = 0 Then
            If checkNoReceivingFileError = True Then
                ErrorManager.SetError("取得するマスターファイルがありません。")
            End If
            Return Nothing
        End If


        ' receivedFiles is captured by the lambda and passed ByRef, so the list ReceiveFile builds
        ' replaces the empty one and is what Execute returns.
        Dim action = New Action(Sub() Me.ExecuteCore(receiveFileNamePairs, receivedFiles))
        _transmittingForm = New TransmittingForm(action, _controller)
        _transmittingForm.Location = LayoutUtility.CalculateDisplayLocation(_transmittingForm.Size)
        _transmittingForm.Text = "マスターファイル受信"

        Me.UpdateTransmittingFormLabel("接続中")
        _transmittingForm.ShowDialog()

        If IsNothing(_transmittingForm.ErrorMessage) = False Then
            ErrorManager.SetError(_transmittingForm.ErrorMessage)
        End If

        If _transmittingForm.CommunicationError = True Then
            ErrorManager.SetCommunicationError()
        End If

        ' Clearing the field turns later UpdateTransmittingFormLabel calls into no-ops.
        _transmittingForm.Dispose()
        _transmittingForm = Nothing

        Return receivedFiles
    End Function
    Public Sub Close()
        _controller.FinishTransmitting()
    End Sub


    Private Sub UpdateTransmittingFormLabel(text As String)
        If IsNothing(_transmittingForm) = True Then
            Return
        End If

        _transmittingForm.InfomationLabelText = text
    End Sub

    Private Function ExecuteCore(receiveFileNamePairs As List(Of TransferFileNamePair), ByRef receivedFiles As List(Of String)) As Object
        Try
            receivedFiles = Me.ReceiveFile(receiveFileNamePairs)

            '必要なファイルがすべて受信できていない場合
            If TransmissionController.IsCancelled = False AndAlso receiveFileNamePairs.Count <> receivedFiles.Count Then
                ErrorManager.SetCommunicationError()
            End If

        Catch ex As Exception
            ' If ReceiveFile threw, receivedFiles is still the empty list it was given.
            ErrorManager.SetCommunicationError()
        End Try
        Return Nothing
    End Function

#Region "接続関連"

    Private Function ReceiveFile(receiveFileNamePairs As List(Of TransferFileNamePair)) As List(Of String)
        '受信したファイル名一覧を受け取る用の変数
        Dim receivedFiles = New List(Of String)

        '接続を試み、失敗した場合は空の一覧を返す
        If _controller.Connect(_transmissionRoute, _timeout, _retryCount) = False Then
            ' The empty result makes ExecuteCore report a communication error unless the transfer
            ' was cancelled.
            Return receivedFiles
        End If

        '接続中ダイアログを「ファイル受信中」に切り替える
        _transmittingForm.Invoke(New Action(Of String)(AddressOf UpdateTransmittingFormLabel), New Object() {"ファイル受信中"})

        '受信するファイル名のリスト分処理を繰り返す
        For Each fileNamePair In receiveFileNamePairs

            'デフォルトではファイルを開いた状態でのままになっていることが確認されている。
            'ここでは閉じてからでないとファイルを受信できないため、ファイルを閉じる
            DbAccess.Close(fileNamePair.LocalFileName.ToString)
            ' The file is closed in DbAccess first so it can be overwritten. The first failure
            ' ends the loop; files already received stay in the list and the rest are skipped.
            If _controller.GetFile(fileNamePair, _timeout, _retryCount) = False Then
                ' リトライしてもダメならあきらめる
                Exit For
            End If

            'ファイルが受信できた場合、受信したファイル一覧に追加する
            receivedFiles.Add(fileNamePair.LocalFileName.ToString)
        Next

        ' Reached after a normal loop or an early exit, but not when an exception escapes from the
        ' loop.
        _controller.Disconnect(_timeout, _retryCount)
        Return receivedFiles
    End Function

#End Region
End Class
