' Runs database inserts and queries against a remote server through the CommLib.RQMgr request API
' over wireless LAN, showing a modal TransmittingForm while each request runs. Each public
' operation (SendJobData, SelectCount, SelectOne, SelectMultiple) first claims a transmitting flag
' shared by all instances. It then hands the form a lambda for its matching Core method, copies
' the form's error state into ErrorManager after the dialog closes, and releases the flag. Each
' Core method flushes rows buffered in a local log database through SendLocalJobData before its
' own request. It then connects, describes the request with btRQDBSetInfo and btRQDBSetPropData,
' executes it with retries and reads the results. Failures are reported by setting ErrorManager's
' message or communication-error flag and returning False or Nothing.
Imports Bt
Imports Bt.LibDef

''' <summary>
''' Instances share one transmitting flag, so only one public operation of any instance runs at a
''' time; an instance built without a log format never flushes local data.
''' </summary>
Public Class RealTimeConnectionController
    Implements IConnectionCanceller

#Region "定数"

    ''' <summary>1 回のトランザクションで転送するレコード数</summary>
    Private Const MAX_TRANFER_RECORD_COUNT As Integer = 36
    ''' <summary>1 回のトランザクションで転送するバイト数</summary>
    Private Const MAX_TRANFER_BYTE_COUNT As Integer = 30000
    ''' <summary>フィールド インデックスのプレフィックス</summary>
    Private Const FIELD_NAME_PREFIX As String = "field"

    ' データ出力の実行際に BT_RQ_OPTION.buff(0) に設定する文字列
    Private Const REQUEST_OPT_INSERT_DATA As String = "INSERT_DATA"

    ' データ取得の実行際に BT_RQ_OPTION.buff(0) に設定する文字列
    Private Const REQUEST_OPT_SELECT_COUNT As String = "SELECT_COUNT"
    Private Const REQUEST_OPT_SELECT_ONE As String = "SELECT_ONE"
    Private Const REQUEST_OPT_SELECT_MULTIPLE As String = "SELECT_MULTIPLE"

    ' btRQDBSetPropData() に渡す BT_RQ_DBPROP.ope に設定する値
    Private Const OPERATION_EXACT_MATCH As Byte = 0 ' 完全一致
    Private Const OPERATION_FORWARD_MATCH As Byte = 20 ' 前方一致
    Private Const OPERATION_BACKWARD_MATCH As Byte = 21 ' 後方一致
    Private Const OPERATION_PARTICAL_MATCH As Byte = 22 ' 部分一致
    ''' <summary>
    ''' The OR group markers are written as separate condition entries around each OR collection in
    ''' PrepareSelect, which is why keyFieldNum counts two extra entries per OR group.
    ''' </summary>
    Private Const OPERATION_OR_GROUP_START As Byte = 90 ' OR グループ開始
    Private Const OPERATION_OR_GROUP_END As Byte = 91 ' OR グループ終了

#End Region

#Region "フィールド"

    ''' <summary>
    ''' Set only by the instance whose StartTransmitting call succeeded, so FinishTransmitting on
    ''' any other instance leaves the shared flag alone.
    ''' </summary>
    Private _isEnabled As Boolean

    ''' <summary>
    ''' Lock object guarding _isTransmitting; _isEnabled is also written under it.
    ''' </summary>
    Private Shared ReadOnly _connectSyncObject As New Object
    ''' <summary>
    ''' Shared across all instances: True while any instance is inside one of the public operations.
    ''' </summary>
    Private Shared _isTransmitting As Boolean
    ''' <summary>
    ''' Nothing when the parameterless constructor is used; SendLocalJobData then sends nothing.
    ''' </summary>
    Private ReadOnly _logFormat As BtDataFormatControl
    ''' <summary>
    ''' -1 means no batch of local rows was sent during the last flush; otherwise it is the ROWID of
    ''' the last row in the last batch that was sent successfully.
    ''' </summary>
    Private _sentLocalDataMaxRowId As Integer

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' Readable from any thread; the lock keeps the read consistent with the check-and-set in
    ''' StartTransmitting.
    ''' </summary>
    Public Shared ReadOnly Property IsTransmitting As Boolean
        Get
            SyncLock _connectSyncObject
                Return _isTransmitting
            End SyncLock
        End Get
    End Property

    ''' <summary>前回に送信したローカル データの最新データの ID</summary>
    Public ReadOnly Property SentLocalDataMaxRowId As Integer
        Get
            Return _sentLocalDataMaxRowId
        End Get
    End Property

#End Region

#Region "コンストラクタ"

    ''' <summary>
    ''' Leaves _logFormat as Nothing, so no buffered local data is flushed before requests.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(logFormat As BtDataFormatControl)
        _logFormat = logFormat
    End Sub

#End Region

#Region "無線通信開始/完了"

    ''' <summary>無線通信を開始します。</summary>
    ''' <returns>無線通信を開始した場合、True。（既に開始済みの場合、False）</returns>
    Private Function StartTransmitting() As Boolean
        ' The check and the set happen inside one lock, so two callers cannot both see False and
        ' both start.
        SyncLock _connectSyncObject
            If _isTransmitting Then
                Return False
            End If

            _isTransmitting = True
            _isEnabled = True
            Return True
        End SyncLock
    End Function

    ''' <summary>無線通信が完了したことを通知します。</summary>
    Private Sub FinishTransmitting()
        ' Only the instance that set the flag clears it; any other instance returns without
        ' touching shared state.
        If _isEnabled = False Then
            Return
        End If

        SyncLock _connectSyncObject
            _isTransmitting = False
            _isEnabled = False
        End SyncLock
    End Sub

#End Region

#Region "データ更新"

    ''' <summary>
    ''' 指定のテーブルにデータを追加します。
    ''' </summary>
    ''' <param name="tableName">データを追加するテーブル名。</param>
    ''' <param name="tableFieldValuePairs">追加する各フィールドの値。</param>
    Public Sub SendJobData(tableName As String, tableFieldValuePairs As List(Of FieldValuePair))
        ' A request made while another is running is dropped, with no error set.
        If StartTransmitting() = False Then
            Return
        End If

        ' The form receives the work as a lambda together with this instance; the outcome comes
        ' back through the form's ErrorMessage and CommunicationError properties, not through the
        ' lambda's return value.
        Using form As New TransmittingForm(
                Sub() SendJobDataCore(tableName, tableFieldValuePairs), Me)

            form.Location = LayoutUtility.CalculateDisplayLocation(form.Size)
            form.Text = "無線データ通信"
            form.InfomationLabelText = "通信中"
            form.EnableCancel = False
            form.ShowDialog()

            ' Errors the form captured are copied into ErrorManager so callers still see them
            ' after the dialog is disposed.
            If IsNothing(form.ErrorMessage) = False Then
                ErrorManager.SetError(form.ErrorMessage)
            End If
            If form.CommunicationError Then
                ErrorManager.SetCommunicationError()
            End If
        End Using

        ' Releases the shared flag so the next request can start.
        FinishTransmitting()
    End Sub

    Private Function SendJobDataCore(tableName As String, tableFieldValuePairs As List(Of FieldValuePair)) As Boolean
        ' Set before the flush so that the batches sent by SendLocalJobData also run under
        ' REALTIME_TIMEOUT; ExecuteSendJobData does not set a timeout itself.
        If CommLib.RQMgr.btRQSetTimeout(TerminalSetting.REALTIME_TIMEOUT) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' ローカル ディレクトリのデータを送信
        SendLocalJobData()
        ' SendLocalJobData signals failure only through ErrorManager, so its communication flag
        ' and message are checked here and set again before giving up; the caller's record is then
        ' not sent.
        If ErrorManager.GetCommunicationError() Then
            ErrorManager.SetCommunicationError()
            Return False
        End If
        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            ErrorManager.SetError(errorMessage)
            Return False
        End If

        ' The caller's record goes out as a one-element batch through the same path the flush
        ' uses.
        Dim sendDataString As String = CreateSendDataString(tableFieldValuePairs)
        Return ExecuteSendJobData(tableName, New List(Of String)({sendDataString}))
    End Function

    ''' <summary>
    ''' Sends each string in sendDataStrings as one record of tableName in a single insert request;
    ''' it connects on every call and returns True only when the server reports a non-negative
    ''' status.
    ''' </summary>
    Private Function ExecuteSendJobData(tableName As String, sendDataStrings As List(Of String)) As Boolean
        ' 接続
        If Connect() = False Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' 送信データの情報を設定
        Dim dbInfo As New BT_RQ_DBINFO() With {
            .dbName = String.Empty,
            .tblName = tableName,
            .keyFieldNum = 0,
            .newFieldNum = CUInt(sendDataStrings.Count)
        }
        ' newFieldNum carries the record count, one property per record string, with no key
        ' fields.
        If CommLib.RQMgr.btRQDBSetInfo(dbInfo) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' データ出力の実行形式を設定
        CommLib.RQMgr.btRQSetOption(1, 0, New System.Text.StringBuilder(REQUEST_OPT_INSERT_DATA))

        ' 送信データの各項目のデータを設定
        For i = 0 To sendDataStrings.Count - 1
            ' Property i carries the whole comma-joined record i under kind 1, the same slot
            ' PrepareSelect uses for selected fields.
            Dim prop As New BT_RQ_DBPROP()
            prop.index = CUInt(i)
            prop.data = sendDataStrings(i)
            If CommLib.RQMgr.btRQDBSetPropData(1, CUInt(i), prop) <> 0 Then
                ErrorManager.SetCommunicationError()
                Return False
            End If
        Next

        ' データ出力の実行
        If DbExec(5) = False Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' 実行ステータスを取得
        Dim stateNumber As Integer
        If CommLib.RQMgr.btRQDBGetResult(stateNumber) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return False
        End If
        ' A negative status means the insert failed even though the transport succeeded, so it is
        ' reported as an ordinary error rather than a communication error.
        If stateNumber < 0 Then
            ErrorManager.SetError("データ出力に失敗しました。")
            Return False
        End If

        Return True
    End Function

#End Region

#Region "金額データ登録のためのデータ送信関連"

    ''' <summary>蓄積されたデータを送信</summary>
    Private Sub SendLocalJobData()
        ' 一応、初期化
        _sentLocalDataMaxRowId = -1

        ' Without a log format there is nothing to flush, and _sentLocalDataMaxRowId stays -1.
        If IsNothing(_logFormat) Then
            Return
        End If

        ' The columns are the log format's items in order, with ROWID appended last;
        ' CreateSendDataString(DataTable) drops that last column and the row ID is read from it.
        Dim fields As New List(Of String)
        ' ログ フォーマット の項目を追加
        For i = 0 To _logFormat.Count - 1
            fields.Add(_logFormat.GetLogItem(i).TableItemName)
        Next
        fields.Add("ROWID")

        Dim sendDataStrings As New List(Of String)
        ' ROWID of the newest row added to the buffer; it is copied to _sentLocalDataMaxRowId only
        ' after the batch holding it is sent.
        Dim previousInsertedRowId As Integer = -1
        Dim sendByteCount As Integer = 0

        ' Only the first row of each query result is used, and the offset moves on by one after
        ' each row is buffered.
        Dim offset As Integer = 0
        While True
            ' 最古の未送信データを取得する
            Using local As DataTable = DbAccess.SelectValues(
                    _logFormat.PathWindowsLogDataBase,
                    _logFormat.TableName,
                    fields,
                    Nothing,
                    False,
                    App.Enums.FilteringMatchType.ExactMatch,
                    False,
                    Nothing,
                    1,
                    offset)

                ' A failed local read leaves earlier batches sent and the remaining rows unsent.
                Dim errorMessage As String = ErrorManager.GetError()
                If errorMessage <> Nothing Then
                    ErrorManager.SetError(errorMessage)
                    Return
                End If

                ' 送信すべきレコードが残っていない場合、未送信バッファを送信して完了
                If local.Rows.Count = 0 Then
                    ' At end of data, the partial buffer, if any, goes out as the last batch. With
                    ' 50 rows and the byte limit never reached, rows 1-36 are sent when row 37 is
                    ' read, and rows 37-50 are sent here.
                    If 0 < sendDataStrings.Count Then
                        If ExecuteSendJobData(_logFormat.OutputTargetName, sendDataStrings) = False Then
                            ErrorManager.SetCommunicationError()
                            Return
                        End If
                        _sentLocalDataMaxRowId = previousInsertedRowId
                    End If
                    Return
                End If

                Dim sendDataString As String = CreateSendDataString(local)
                ' The buffer is sent before this record is added when it already holds 36 records
                ' or the new record would push it past 30000 bytes. With 29000 bytes buffered, a
                ' 1500-byte record gives 30500 > 30000, so the buffered 29000 bytes go first and
                ' the new record starts the next batch; exactly 30000 still fits.
                Dim recordByteCount = StringUtility.GetByteCount(sendDataString)

                ' 規定数（回数 or サイズ）に達していたら蓄積分を転送
                If MAX_TRANFER_RECORD_COUNT <= sendDataStrings.Count OrElse
                        MAX_TRANFER_BYTE_COUNT < sendByteCount + recordByteCount Then
                    If ExecuteSendJobData(_logFormat.OutputTargetName, sendDataStrings) = False Then
                        ErrorManager.SetCommunicationError()
                        Return
                    End If
                    ' Updated after every successful batch, so after a failure partway through the
                    ' flush it still names the last row that reached the server.
                    _sentLocalDataMaxRowId = previousInsertedRowId
                    sendDataStrings.Clear()
                    sendByteCount = 0
                End If

                sendDataStrings.Add(sendDataString)
                ' The last column is ROWID because it was appended to fields above.
                previousInsertedRowId = CInt(local.Rows(0).Item(local.Columns.Count - 1))
                sendByteCount += recordByteCount
                offset += 1
            End Using
        End While
    End Sub

    ''' <summary>
    ''' Joins the values in list order, each passed through DbAccess.EncloseDoubleQuotations, with a
    ''' comma between neighbours; an empty list gives an empty string.
    ''' </summary>
    Private Function CreateSendDataString(tableFieldValuePairs As List(Of FieldValuePair)) As String
        Dim builder As New Text.StringBuilder
        For i = 0 To tableFieldValuePairs.Count - 1
            If i <> 0 Then
                ' 2 件目以降は前に区切り文字を挿入
                builder.Append(",")
            End If
            builder.Append(DbAccess.EncloseDoubleQuotations(tableFieldValuePairs(i).Value))
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Builds one record from the first row of dataTable, skipping the last column (the ROWID added
    ''' by SendLocalJobData); DBNull values become empty strings before quoting.
    ''' </summary>
    Private Function CreateSendDataString(dataTable As DataTable) As String
        ' ID 部分を除いた値をカンマ区切りで連結
        Dim builder As New Text.StringBuilder
        For i = 0 To dataTable.Columns.Count - 2
            If i <> 0 Then
                ' 2 件目以降は前に区切り文字を挿入
                builder.Append(",")
            End If

            Dim value As String
            If TypeOf dataTable.Rows(0).Item(i) Is DBNull Then
                value = String.Empty
            Else
                value = dataTable.Rows(0).Item(i).ToString()
            End If
            builder.Append(DbAccess.EncloseDoubleQuotations(value))
        Next
        Return builder.ToString()
    End Function

#End Region

#Region "データ参照"

    ''' <summary>指定のテーブル、条件で一致するレコード数を取得します。</summary>
    ''' <param name="dbName">データベース名。</param>
    ''' <param name="tableName">レコード数を取得するテーブル名。</param>
    ''' <param name="selectFieldIndexes">選択するフィールドのインデックス。</param>
    ''' <param name="conditions">データの絞り込み条件を表す <see cref="FieldValuePair" /> のリスト。コレクション内は AND 条件。</param>
    Public Function SelectCount(
            dbName As String,
            tableName As String,
            selectFieldIndexes As List(Of Integer),
            conditions As List(Of ConditionCollection)
        ) As SelectCountResult

        ' Returns Nothing with no error set when another request is already running.
        If StartTransmitting() = False Then
            Return Nothing
        End If

        ' Filled by the lambda through the ByRef parameter of SelectCountCore, and left as Nothing
        ' on any failure.
        Dim result As SelectCountResult = Nothing
        Using form As New TransmittingForm(
                Sub() SelectCountCore(dbName, tableName, selectFieldIndexes, conditions, result), Me)

            form.Location = LayoutUtility.CalculateDisplayLocation(form.Size)
            form.Text = "無線データ通信"
            form.InfomationLabelText = "通信中"
            form.EnableCancel = False
            form.ShowDialog()

            If IsNothing(form.ErrorMessage) = False Then
                ErrorManager.SetError(form.ErrorMessage)
            End If
            If form.CommunicationError Then
                ErrorManager.SetCommunicationError()
            End If
        End Using

        FinishTransmitting()

        Return result
    End Function

    ''' <summary>
    ''' Runs a count request and expects exactly one record with one field holding the hit count;
    ''' the highest matching ID is read afterwards from option (1, 2, 0).
    ''' </summary>
    Private Function SelectCountCore(
            dbName As String,
            tableName As String,
            selectFieldIndexes As List(Of Integer),
            conditions As List(Of ConditionCollection),
            ByRef resultData As SelectCountResult
        ) As Boolean

        ' ローカル ディレクトリのデータを送信
        SendLocalJobData()
        ' Same flush check as in SendJobDataCore; a failed flush stops the query before anything
        ' is prepared.
        If ErrorManager.GetCommunicationError() Then
            ErrorManager.SetCommunicationError()
            Return False
        End If
        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            ErrorManager.SetError(errorMessage)
            Return False
        End If

        ' PrepareSelect sets its own errors, so nothing more is recorded here.
        If PrepareSelect(dbName, tableName, selectFieldIndexes, conditions) = False Then
            Return False
        End If

        ' データ取得の実行形式を設定
        CommLib.RQMgr.btRQSetOption(1, 0, New System.Text.StringBuilder(REQUEST_OPT_SELECT_COUNT))

        ' データの実行
        If DbExec(1) = False Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' ヒットしたレコード数を取得する
        Dim recordCount As Integer
        ' For this request the result is the number of returned records, which must be exactly 1.
        If CommLib.RQMgr.btRQDBGetResult(recordCount) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' 取得データは 1 レコードであるべき。
        If recordCount <> 1 Then
            ErrorManager.SetError("行の取得に失敗しました。")
            Return False
        End If

        ' フィールド数を取得する。
        Dim recordFieldCount As UInt32
        If CommLib.RQMgr.btRQDBGetResultFieldNum(recordFieldCount) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' 取得データは 1 フィールドであるべき。
        If recordFieldCount <> 1 Then
            ErrorManager.SetError("取得したデータが不正です。")
            Return False
        End If

        ' 先頭のフィールドのデータを取得する。
        Dim resultProp As New BT_RQ_DBPROP()
        ' Kind 3 is read for results, and index 0 is the only field.
        If CommLib.RQMgr.btRQDBGetPropData(3, 0, resultProp) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' 取得データを Integer に変換する
        Dim countString As String = resultProp.data
        Dim count As Integer
        Try
            ' Text such as 42 converts; anything non-numeric is reported as bad data instead of
            ' escaping as an exception.
            count = CInt(countString)
        Catch ex As Exception
            ' 変換できない場合、不正データ
            ErrorManager.SetError("取得したデータが不正です。")
            Return False
        End Try

        ' MAX の ID を取得する
        Dim builder As New Text.StringBuilder
        ' After a count request this option slot holds the maximum ID, whereas ExecuteSelect reads
        ' the same slot as a field count. An empty value leaves maxId at -1; the text 120 gives
        ' maxId 120, which is the kind of value SelectOne takes as maxRecordId.
        If CommLib.RQMgr.btRQGetOption(1, 2, 0, builder) <> 0 Then
            ErrorManager.SetError("取得したデータが不正です。")
            Return False
        End If
        Dim maxId As Integer = -1
        If String.IsNullOrEmpty(builder.ToString()) = False Then
            Try
                maxId = CInt(builder.ToString())
            Catch ex As Exception
                ErrorManager.SetError("取得したデータが不正です。")
                Return False
            End Try
        End If

        ' 結果を作成する
        resultData = New SelectCountResult(count, maxId)
        Return True
    End Function

    ''' <summary>指定のテーブル、条件で 1 件検索を行い、結果をデータ テーブルにして返します。</summary>
    ''' <param name="dbName">データベース名。</param>
    ''' <param name="tableName">検索を行うテーブル名。</param>
    ''' <param name="selectFieldIndexes">選択するフィールドのインデックス。</param>
    ''' <param name="conditions">データの絞り込み条件を表す <see cref="FieldValuePair" /> のリスト。コレクション内は AND 条件。</param>
    ''' <param name="maxRecordId">ヒットした最終の行の ID。この値以下の ID の行を取得する。</param>
    ''' <param name="offset">取得する行の位置。maxRecordId が指定されている場合、相対位置。</param>
    ''' <returns>検索結果を表す <see cref="System.Data.DataTable" />。所有権は呼び出し側に移ります。</returns>
    Public Function SelectOne(
            dbName As String,
            tableName As String,
            selectFieldIndexes As List(Of Integer),
            conditions As List(Of ConditionCollection),
            Optional maxRecordId As Integer = -1,
            Optional offset As Integer = -1
        ) As DataTable

        If StartTransmitting() = False Then
            Return Nothing
        End If

        Dim result As DataTable = Nothing
        Using form As New TransmittingForm(
                Sub() SelectOneCore(dbName, tableName, selectFieldIndexes, conditions, maxRecordId, offset, result), Me)

            form.Location = LayoutUtility.CalculateDisplayLocation(form.Size)
            form.Text = "無線データ通信"
            form.InfomationLabelText = "通信中"
            form.EnableCancel = False
            form.ShowDialog()

            If IsNothing(form.ErrorMessage) = False Then
                ErrorManager.SetError(form.ErrorMessage)
            End If
            If form.CommunicationError Then
                ErrorManager.SetCommunicationError()
            End If
        End Using

        FinishTransmitting()

        Return result
    End Function

    Private Function SelectOneCore(
            dbName As String,
            tableName As String,
            selectFieldIndexes As List(Of Integer),
            conditions As List(Of ConditionCollection),
            maxRecordId As Integer,
            offset As Integer,
            ByRef resultData As DataTable
        ) As Boolean

        ' ローカル ディレクトリのデータを送信
        SendLocalJobData()
        ' As in SelectCountCore, a failed flush ends the query before PrepareSelect runs.
        If ErrorManager.GetCommunicationError() Then
            ErrorManager.SetCommunicationError()
            Return False
        End If
        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            ErrorManager.SetError(errorMessage)
            Return False
        End If

        If PrepareSelect(dbName, tableName, selectFieldIndexes, conditions) = False Then
            Return False
        End If

        CommLib.RQMgr.btRQSetOption(1, 0, New System.Text.StringBuilder(REQUEST_OPT_SELECT_ONE))
        ' データの実行位置を設定
        If 0 <= maxRecordId AndAlso 0 <= offset Then
            ' The position is sent only when both values are non-negative, as maxRecordId and
            ' offset joined by a comma: 120 and 3 give 120,3. With the default -1 for either
            ' value, no position option is set.
            CommLib.RQMgr.btRQSetOption(1, 1, New System.Text.StringBuilder(
                maxRecordId.ToString(Globalization.CultureInfo.InvariantCulture) & "," & offset.ToString(Globalization.CultureInfo.InvariantCulture)))
        End If

        ' ExecuteSelect returns Nothing on every failure path, so the Boolean result mirrors
        ' whether a table came back.
        resultData = ExecuteSelect()
        Return IsNothing(resultData) = False
    End Function

    ''' <summary>指定のテーブル、条件で検索を行い、結果をデータ テーブルにして返します。</summary>
    ''' <param name="dbName">データベース名。</param>
    ''' <param name="tableName">検索を行うテーブル名。</param>
    ''' <param name="selectFieldIndexes">選択するフィールドのインデックス。</param>
    ''' <param name="conditions">データの絞り込み条件を表す <see cref="FieldValuePair" /> のリスト。コレクション内は AND 条件。</param>
    ''' <param name="limit">取得レコード数。</param>
    ''' <returns>検索結果を表す <see cref="System.Data.DataTable" />。所有権は呼び出し側に移ります。</returns>
    Public Function SelectMultiple(
            dbName As String,
            tableName As String,
            selectFieldIndexes As List(Of Integer),
            conditions As List(Of ConditionCollection),
            limit As Integer
        ) As DataTable

        If StartTransmitting() = False Then
            Return Nothing
        End If

        Dim result As DataTable = Nothing
        Using form As New TransmittingForm(
                Sub() SelectMultipleCore(dbName, tableName, selectFieldIndexes, conditions, limit, result), Me)

            form.Location = LayoutUtility.CalculateDisplayLocation(form.Size)
            form.Text = "無線データ通信"
            form.InfomationLabelText = "通信中"
            form.EnableCancel = False
            form.ShowDialog()

            If IsNothing(form.ErrorMessage) = False Then
                ErrorManager.SetError(form.ErrorMessage)
            End If
            If form.CommunicationError Then
                ErrorManager.SetCommunicationError()
            End If
        End Using

        FinishTransmitting()

        Return result
    End Function

    Private Function SelectMultipleCore(
            dbName As String,
            tableName As String,
            selectFieldIndexes As List(Of Integer),
            conditions As List(Of ConditionCollection),
            limit As Integer,
            ByRef resultData As DataTable
        ) As Boolean

        ' ローカル ディレクトリのデータを送信
        SendLocalJobData()
        ' As in SelectCountCore, a failed flush ends the query before PrepareSelect runs.
        If ErrorManager.GetCommunicationError() Then
            ErrorManager.SetCommunicationError()
            Return False
        End If
        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            ErrorManager.SetError(errorMessage)
            Return False
        End If

        If PrepareSelect(dbName, tableName, selectFieldIndexes, conditions) = False Then
            Return False
        End If

        ' データ取得の実行形式を設定
        CommLib.RQMgr.btRQSetOption(1, 0, New System.Text.StringBuilder(REQUEST_OPT_SELECT_MULTIPLE))
        ' 取得レコード数の設定
        If 0 <= limit Then
            ' A negative limit sends no limit option; 50 is sent as the text 50, formatted with
            ' the invariant culture so the digits do not depend on the current culture.
            CommLib.RQMgr.btRQSetOption(1, 1, New System.Text.StringBuilder(
                limit.ToString(Globalization.CultureInfo.InvariantCulture)))
        End If

        resultData = ExecuteSelect()
        Return IsNothing(resultData) = False
    End Function

    ''' <summary>
    ''' Sets the timeout, connects and describes a query. Selected fields go to property kind 1 and
    ''' filter conditions to kind 2, and keyFieldNum equals the number of kind-2 entries written
    ''' below.
    ''' </summary>
    Private Function PrepareSelect(
            dbName As String,
            tableName As String,
            selectFieldIndexes As List(Of Integer),
            conditions As List(Of ConditionCollection)
        ) As Boolean

        If CommLib.RQMgr.btRQSetTimeout(TerminalSetting.REALTIME_TIMEOUT) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' 接続
        If Connect() = False Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' 取得したいデータの情報を設定
        Dim dbInfo As New BT_RQ_DBINFO()
        dbInfo.dbName = dbName
        dbInfo.tblName = tableName
        ' Nothing and an empty list both send newFieldNum 0 and no field properties.
        If selectFieldIndexes IsNot Nothing AndAlso selectFieldIndexes.Count <> 0 Then
            ' 取得するフィールドのインデックスが指定されている場合
            dbInfo.newFieldNum = CUInt(selectFieldIndexes.Count)
        Else
            ' 指定されていない場合は、フィールド数に 0 を設定する
            dbInfo.newFieldNum = 0
        End If
        ' 検索キーの数を調べる
        Dim keyFieldCount As Integer = 0
        ' Each collection contributes its own condition count, plus 2 for the start and end
        ' markers when it is an OR group. An AND collection of 2 and an OR collection of 3 give 2
        ' + 3 + 2 = 7.
        If IsNothing(conditions) = False Then
            For i = 0 To conditions.Count - 1
                keyFieldCount += conditions(i).Count
                If conditions(i).IsOrCondition Then
                    keyFieldCount += 2
                End If
            Next
        End If
        dbInfo.keyFieldNum = CUInt(keyFieldCount)

        If CommLib.RQMgr.btRQDBSetInfo(dbInfo) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return False
        End If

        ' 取得するフィールドのインデックスが指定されている場合、フィールドを指定
        If selectFieldIndexes IsNot Nothing AndAlso selectFieldIndexes.Count <> 0 Then
            For i = 0 To selectFieldIndexes.Count - 1
                Dim fieldProp As New BT_RQ_DBPROP()
                fieldProp.index = CUInt(selectFieldIndexes(i))
                If CommLib.RQMgr.btRQDBSetPropData(1, CUInt(i), fieldProp) <> 0 Then
                    ErrorManager.SetCommunicationError()
                    Return False
                End If
            Next
        End If

        ' 絞り込み条件が指定されている場合、条件を指定
        If IsNothing(conditions) = False AndAlso 0 < conditions.Count Then
            ' Running position across all collections: in the example above, indices 0-1 hold the
            ' AND conditions, 2 the OR start, 3-5 the OR conditions and 6 the OR end.
            Dim conditionIndex As Integer = 0
            For i = 0 To conditions.Count - 1
                If conditions(i).IsOrCondition Then
                    Dim orGroupStart As New BT_RQ_DBPROP()
                    ' Marker entries carry only ope, with no field index or value.
                    orGroupStart.ope = OPERATION_OR_GROUP_START
                    If CommLib.RQMgr.btRQDBSetPropData(2, CUInt(conditionIndex), orGroupStart) <> 0 Then
                        ErrorManager.SetCommunicationError()
                        Return False
                    End If
                    conditionIndex += 1
                End If

                For j = 0 To conditions(i).Count - 1
                    Dim condition As New BT_RQ_DBPROP()
                    ' The collection's indexer gives the field index, and Values and MatchTypes
                    ' are read at the same position j.
                    condition.index = CUInt(conditions(i)(j))
                    condition.data = conditions(i).Values(j)
                    ' MatchType を変換
                    Select Case conditions(i).MatchTypes(j)
                        Case App.Enums.FilteringMatchType.ExactMatch
                            condition.ope = OPERATION_EXACT_MATCH
                        Case App.Enums.FilteringMatchType.ForwardMatch
                            condition.ope = OPERATION_FORWARD_MATCH
                        Case App.Enums.FilteringMatchType.BackwardMatch
                            condition.ope = OPERATION_BACKWARD_MATCH
                        Case App.Enums.FilteringMatchType.PartialMatch
                            condition.ope = OPERATION_PARTICAL_MATCH
                    End Select
                    If CommLib.RQMgr.btRQDBSetPropData(2, CUInt(conditionIndex), condition) <> 0 Then
                        ErrorManager.SetCommunicationError()
                        Return False
                    End If
                    conditionIndex += 1
                Next

                If conditions(i).IsOrCondition Then
                    Dim orGroupEnd As New BT_RQ_DBPROP()
                    orGroupEnd.ope = OPERATION_OR_GROUP_END
                    If CommLib.RQMgr.btRQDBSetPropData(2, CUInt(conditionIndex), orGroupEnd) <> 0 Then
                        ErrorManager.SetCommunicationError()
                        Return False
                    End If
                    conditionIndex += 1
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs the prepared query and collects every hit into a new DataTable of String columns named
    ''' field1, field2 and so on. Results arrive in batches: the first with the execute, and each
    ''' later one after a further request.
    ''' </summary>
    Private Function ExecuteSelect() As DataTable
        ' データ取得の実行
        If DbExec(1) = False Then
            ErrorManager.SetCommunicationError()
            Return Nothing
        End If

        ' ヒットしたレコード数を取得する
        Dim recordCount As Integer
        ' recordCount is the total number of hits, not the size of the first batch.
        If CommLib.RQMgr.btRQDBGetResult(recordCount) <> 0 Then
            ErrorManager.SetCommunicationError()
            Return Nothing
        End If
        If recordCount < 0 Then
            ErrorManager.SetError("行の取得に失敗しました。")
            Return Nothing
        End If

        ' フィールド数を取得する
        Dim builder As New Text.StringBuilder
        ' After a select, option (1, 2, 0) holds the number of fields per record; a value that is
        ' not an integer fails the call.
        If CommLib.RQMgr.btRQGetOption(1, 2, 0, builder) <> 0 Then
            ErrorManager.SetError("取得したデータが不正です。")
            Return Nothing
        End If
        Dim recordFieldCount As Integer
        Try
            recordFieldCount = CInt(builder.ToString())
        Catch ex As Exception
            ErrorManager.SetError("取得したデータが不正です。")
            Return Nothing
        End Try

        ' データ テーブルを作成する
        Dim table As New DataTable()
        ' With 3 fields, the columns are field1, field2 and field3.
        For i = 0 To recordFieldCount - 1
            table.Columns.Add(FIELD_NAME_PREFIX & (i + 1).ToString(Globalization.CultureInfo.InvariantCulture), GetType(String))
        Next

        ' 取得した行をデータ テーブルに設定する
        Dim currentRecordOrder As Integer = recordCount
        ' currentRecordOrder counts the hits still to read. With 80 hits arriving as 36, 36 and 8,
        ' it goes from 80 to 44 to 8 to 0, and the loop ends; with zero hits and an empty first
        ' batch, a table with columns but no rows is returned.
        Dim addedRecordCount As Integer = AddRecordToTable(recordFieldCount, currentRecordOrder, table)
        If addedRecordCount < 0 Then
            table.Dispose()
            Return Nothing
        End If

        currentRecordOrder -= addedRecordCount

        ' 全レコードを取得していない場合
        While 0 < currentRecordOrder
            ' 次のレコード群を取得
            Dim nextTransactionRecordCount As Integer
            ' Each pass asks for the next batch. The count returned here is only checked for a
            ' negative value, and the rows actually added come from AddRecordToTable.
            If DbExec(9) = False Then
                ErrorManager.SetCommunicationError()
                Return Nothing
            End If
            If CommLib.RQMgr.btRQDBGetResult(nextTransactionRecordCount) <> 0 Then
                ErrorManager.SetCommunicationError()
                Return Nothing
            End If
            If nextTransactionRecordCount < 0 Then
                ErrorManager.SetError("行の取得に失敗しました。")
                Return Nothing
            End If

            addedRecordCount = AddRecordToTable(recordFieldCount, currentRecordOrder, table)
            If addedRecordCount < 0 Then
                table.Dispose()
                Return Nothing
            End If

            currentRecordOrder -= addedRecordCount
        End While

        Return table
    End Function

    ''' <summary>
    ''' Appends the records of the current batch to resultData and returns how many were added, or
    ''' -1 after setting an error. Here btRQDBGetResultFieldNum supplies the batch size, while
    ''' SelectCountCore uses the same call for a field count.
    ''' </summary>
    Private Function AddRecordToTable(resultFieldNum As Integer, restRecordNum As Integer, resultData As DataTable) As Integer
        ' デバイスが取得したトランザクション数を取得する
        Dim transactionRecordNum As UInt32
        If CommLib.RQMgr.btRQDBGetResultFieldNum(transactionRecordNum) <> 0 Then
            resultData.Dispose()
            ErrorManager.SetCommunicationError()
            Return -1
        End If

        ' トランザクション分のデータがない場合
        If transactionRecordNum = 0 Then
            ' An empty batch is an error only while hits remain, which stops ExecuteSelect's loop
            ' from repeating with no progress.
            If 0 < restRecordNum Then
                resultData.Dispose()
                ErrorManager.SetError("取得したデータが不正です。")
                Return -1
            End If
            Return CInt(transactionRecordNum)
        End If

        ' データ取得結果を取得する
        For i = 0 To CInt(transactionRecordNum) - 1
            Dim resultProp As New BT_RQ_DBPROP()
            If CommLib.RQMgr.btRQDBGetPropData(3, CUInt(i), resultProp) <> 0 Then
                ErrorManager.SetCommunicationError()
                Return -1
            End If

            ' 取得データをパース
            Dim items As String() = GetSelectResultRecord(resultProp.data)
            If IsNothing(items) Then
                ErrorManager.SetError("取得したデータが不正です。")
                Return -1
            End If
            ' Each record must split into exactly the number of fields announced for the result;
            ' otherwise the whole select fails.
            If items.Length <> resultFieldNum Then
                ErrorManager.SetError("取得したデータが不正です。")
                Return -1
            End If

            Dim row As DataRow = resultData.NewRow()
            For j = 0 To items.Length - 1
                ' Values are stored as strings, matching the String columns.
                row(j) = items(j)
            Next
            resultData.Rows.Add(row)
        Next

        Return CInt(transactionRecordNum)
    End Function

    ''' <summary>
    ''' Splits one record of the form "v1","v2",... into its values, returning Nothing if anything
    ''' breaks that format. Tracing "ab","c""d": the first quote is at 0, ab closes at 3, the comma
    ''' is at 4, and the next value runs from 6 to the quote at 10, because 7 and 8 form a doubled
    ''' quote. The result is ab and c"d.
    ''' </summary>
    Private Function GetSelectResultRecord(recordString As String) As String()
        Dim values As New List(Of String)

        ' 取得データの形式は ""（値）","（値）","（値）"... が想定されている。
        Dim nextStartIndex, nextEndIndex As Integer
        nextStartIndex = 0
        nextEndIndex = 0
        While True
            ' 前の区切り文字の '"' を探す
            ' 項目の間隔を空けることがないため、この順に存在すると仮定する。
            nextEndIndex = recordString.IndexOf(""""c, nextStartIndex)

            ' 既定の書式である限り存在するため、存在しない場合データ異常である
            If nextEndIndex < 0 Then
                ' A missing opening quote fails the record; this covers an empty input and a
                ' trailing comma.
                Return Nothing
            End If

            ' '"' と '"' の間に存在する文字は書式に反する
            If String.IsNullOrEmpty(recordString.Substring(nextStartIndex, nextEndIndex - nextStartIndex)) = False Then
                ' Characters before the opening quote, such as a leading space, also fail the
                ' record.
                Return Nothing
            End If

            ' 項目の開始位置は dobule quotation (") の次文字なので 1 足す
            nextStartIndex = nextEndIndex + 1

            ' ダブル クォーテーションで囲むように文字列置換する関係で、
            ' 2 連続してダブル クォーテーションを使うことがあって、
            ' そうなった箇所はエスケープ文字として単なるダブル クォーテーション（文字列区切り記号ではない）とする。
            nextEndIndex = GetNextEndDoubleQuoteString(recordString, nextStartIndex)

            ' ダブル クォーテーションが見つからないのはデータ異常
            If nextEndIndex < 0 Then
                ' An unterminated value fails the record.
                Return Nothing
            End If

            ' ダブルクォーテーション間の文字列が該当の項目の文字列
            values.Add(recordString.Substring(nextStartIndex, nextEndIndex - nextStartIndex).Replace("""""", """"))

            ' 次の項目の「直前の区切り文字の '"' を探す」操作のための Index にする
            nextStartIndex = nextEndIndex + 1

            ' ',' が存在する場合、次の項目が継続する。
            ' 存在しない場合、データが終了してる。
            nextEndIndex = recordString.IndexOf(","c, nextStartIndex)
            ' After a closing quote, either nothing remains, which ends the record, or only a
            ' comma may follow; "a" x fails here and "a" ,"b" fails just below.
            If nextEndIndex < 0 Then
                ' データ終了は nextStartIndex 以降に残りがない場合、データ終了とみなす。
                Dim leftRecord As String = recordString.Substring(nextStartIndex)
                If String.IsNullOrEmpty(leftRecord) Then
                    Exit While
                Else
                    ' データが終了していない場合（nextStartIndex 以降に文字がある場合）、
                    ' データ異常とする
                    Return Nothing
                End If
            End If

            If String.IsNullOrEmpty(recordString.Substring(nextStartIndex, nextEndIndex - nextStartIndex)) = False Then
                ' 存在する場合、閉じの '"' と ',' の間に他の文字が存在することになり、
                ' データ異常である。
                Return Nothing
            End If

            ' 次の項目の先頭にする
            nextStartIndex = nextEndIndex + 1
        End While
        ' A record with one value gives a one-element array.
        Return values.ToArray()
    End Function

    ''' <summary>
    ''' Finds the closing quote of a value that starts at startIndex, stepping over doubled quotes;
    ''' a quote that is the last character always closes. For c""d" searched from the c, the quotes
    ''' at 1 and 2 are skipped together and the one at 4 is returned.
    ''' </summary>
    Private Function GetNextEndDoubleQuoteString(recordString As String, startIndex As Integer) As Integer
        Dim index As Integer
        index = startIndex
        While True
            ' 閉じ文字を検索
            index = recordString.IndexOf(""""c, index) ' 見つかった index は必ず " を指すことになる
            If index < 0 Then
                Return -1
            End If

            ' A quote followed by another quote is an escaped quote, so the search resumes two
            ' characters on.
            If index = recordString.Length - 1 OrElse recordString(index + 1) <> """"c Then
                Return index
            End If
            ' "" のとき、エスケープされた " なので終了文字ではない
            index += 2
        End While
    End Function

#End Region

#Region "通信制御"

    ''' <summary>
    ''' Opens the wireless LAN only when its status reads 0, then makes up to three attempts to
    ''' enable the request manager. An already-enabled status of 1 or a successful enable both count
    ''' as connected, and the option value read is passed back unchanged when enabling.
    ''' </summary>
    Private Shared Function Connect() As Boolean

        Dim wlanStatus As UInt32
        CommLib.Wlan.btWLANGetStatus(wlanStatus)
        If wlanStatus = 0 Then
            If CommLib.Wlan.btWLANOpen() <> 0 Then
                Return False
            End If
        End If

        For retryCount = 0 To 2
            Dim RQStatus As Integer
            Dim RQOption As Integer
            If CommLib.RQMgr.btRQGetEnable(RQStatus, RQOption) = 0 Then
                If RQStatus = 1 Then
                    Return True
                End If

                If CommLib.RQMgr.btRQSetEnable(1, RQOption) = 0 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' 無線通信を切断します。
    ''' </summary>
    Public Shared Sub Disconnect()
        ' 切断
        For i = 0 To 2
            Dim RQStatus As Integer
            Dim RQOption As Integer
            ' Up to three attempts; it stops as soon as the manager is already disabled or
            ' disabling succeeds, and reports nothing if every attempt fails.
            If CommLib.RQMgr.btRQGetEnable(RQStatus, RQOption) = 0 Then
                If RQStatus = 0 OrElse CommLib.RQMgr.btRQSetEnable(0, RQOption) = 0 Then
                    ' 次のコマンドに移る
                    Exit For
                End If
            End If
        Next
    End Sub

#End Region

#Region "コマンド実行"

    ''' <summary>
    ''' Tries btRQDBExec with the caller's request code up to three times in a row, returning True
    ''' on the first call that returns 0.
    ''' </summary>
    Private Function DbExec(request As UInt32) As Boolean
        For i = 0 To 2
            If CommLib.RQMgr.btRQDBExec(request) = 0 Then
                Return True
            End If
        Next i
        Return False
    End Function

#End Region

#Region "IConnectionCanceller 実装"

    ''' <summary>
    ''' The body is empty, so a cancel request has no effect; each form created in this class also
    ''' has EnableCancel set to False.
    ''' </summary>
    Public Sub Cancel() Implements IConnectionCanceller.Cancel
    End Sub

#End Region
End Class
