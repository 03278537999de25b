''' <summary>
''' Keeps a local realtime master table in step with records fetched over wireless from a remote
''' master, and checks whether a log table still holds rows for vouchers in that master. A shared
''' constructor builds a fixed eight-column schema, field1 to field8. OpenDatabase uses that schema
''' to create or rebuild the "pkdat" table, indexing the voucher and item-key columns.
''' UpdateMasterFileByRealTime maps the configured source field indexes to positions in the fetched
''' table, fetches through GetMasterFileByRealTime, opens the log and master databases, deletes old
''' rows and inserts one record per fetched row. Errors pass through ErrorManager checks after each
''' DbAccess call, plus a communication flag, and HasUnsentData reuses the same open step before
''' counting log rows.
''' </summary>
Public Class BtMasterCheckUtility
  ''' <summary>
  ''' Prefix for generated column names: a column at position n is named prefix plus n+1, so
  ''' position 0 becomes "field1" and position 7 becomes "field8".
  ''' </summary>
  Private Const FIELD_NAME_PREFIX As String = "field"

  ''' <summary>
  ''' The loops in UpdateMasterFileByRealTime run 0 To MAX_ITEM_KEY_NUM - 1.
  ''' </summary>
  Public Const MAX_ITEM_KEY_NUM As Integer = 4
  ''キー返り値インデックス
  Public Const VOUCHER_COLUMN_NUMBER As Integer = 0
  ''' <summary>
  ''' Type names are compared case-insensitively with the existing table's field types in
  ''' IsValidMasterFileField, so changing one forces the table to be dropped and recreated on the
  ''' next open.
  ''' </summary>
  Public Const VOUCHER_COLUMN_TYPE As String = "text"
  ''' <summary>
  ''' Must stay in step with MAX_ITEM_KEY_NUM, which bounds the item-key loops.
  ''' </summary>
  Public Shared ReadOnly ITEMKEYS_COLUMN_NUMBER As Integer() = New Integer() {1, 2, 3, 4}
  Public Const ITEMKEYS_COLUMN_TYPE As String = "text"
  ''支持数返り返しインデックス
  Public Const ORDERCOUNT_COLUMN_NUMBER As Integer = 5
  ''' <summary>
  ''' The count columns are integer-typed, but UpdateMasterFileByRealTime inserts them as text taken
  ''' from the fetched row, or as an empty string when the source field is not configured.
  ''' </summary>
  Public Const ORDERCOUNT_COLUMN_TYPE As String = "integer"
  ''処理数返り返しインデックス
  Public Const PROCESSEDCOUNT_COLUMN_NUMBER As Integer = 6
  Public Const PROCESSEDCOUNT_COLUMN_TYPE As String = "integer"
  ''送信数返り返しインデックス
  Public Const SENTCOUNT_COLUMN_NUMBER As Integer = 7
  ''' <summary>
  ''' The sent count is never fetched; every inserted row sets it to "0".
  ''' </summary>
  Public Const SENTCOUNT_COLUMN_TYPE As String = "integer"

  ''' <summary>
  ''' 例外を出さずにDB操作するためにALIASのみをコード化
  ''' </summary>
  ''' <remarks></remarks>
  Public Const SUB_DATABASE_ALIAS As String = "SUBDB"
  ''' <summary>
  ''' リアルタイム連携用 マスターファイル名
  ''' </summary>
  ''' <remarks></remarks>
  Private Const REALTIME_USERMASTER_FILENAME = "__RealTimeMasterFile.pkdat"
  ''' <summary>
  ''' リアルタイム連携用 マスターファイル保存先
  ''' </summary>
  ''' <remarks></remarks>
  Private Const REALTIME_STRAGE_DESTINATION As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive2

  ''' <summary>
  ''' Union実行の際に使用する;フィールド名生成用
  ''' </summary>
  ''' <remarks></remarks>
  Private Const COUNT_FIELD_NAME As String = "0"

  ''' <summary>
  ''' リアルタイム連携用マスタのフィールドの名前と型
  ''' </summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly MASTER_FILE_FIELDS_INFORMATION As FieldTypePair() = New FieldTypePair(7) {}
  ''' <summary>
  ''' Runs once before the class is first used and fills all eight slots of the schema array. For
  ''' example, item keys at positions 1 to 4 become field2 to field5, and the order count at
  ''' position 5 becomes field6. A new column needs a larger array and an entry here, or its slot
  ''' stays Nothing.
  ''' </summary>
  Shared Sub New()
    ''この位置では例外を発生させない(ソースコード解析上)
    MASTER_FILE_FIELDS_INFORMATION(VOUCHER_COLUMN_NUMBER) = New FieldTypePair(FIELD_NAME_PREFIX + (VOUCHER_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), VOUCHER_COLUMN_TYPE)
    ''(Loop時はインデックス)
    For keyCount As Integer = 0 To ITEMKEYS_COLUMN_NUMBER.Length - 1
      ' The name comes from the column position, not the loop counter: keyCount 0 maps to position
      ' 1 and the name "field2".
      Dim fieldName As String = FIELD_NAME_PREFIX + (ITEMKEYS_COLUMN_NUMBER(keyCount) + 1).ToString(Globalization.CultureInfo.InvariantCulture)
      MASTER_FILE_FIELDS_INFORMATION(ITEMKEYS_COLUMN_NUMBER(keyCount)) = New FieldTypePair(fieldName, ITEMKEYS_COLUMN_TYPE)
    Next
    MASTER_FILE_FIELDS_INFORMATION(ORDERCOUNT_COLUMN_NUMBER) = New FieldTypePair(FIELD_NAME_PREFIX + (ORDERCOUNT_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), ORDERCOUNT_COLUMN_TYPE)
    MASTER_FILE_FIELDS_INFORMATION(PROCESSEDCOUNT_COLUMN_NUMBER) = New FieldTypePair(FIELD_NAME_PREFIX + (PROCESSEDCOUNT_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), PROCESSEDCOUNT_COLUMN_TYPE)
    MASTER_FILE_FIELDS_INFORMATION(SENTCOUNT_COLUMN_NUMBER) = New FieldTypePair(FIELD_NAME_PREFIX + (SENTCOUNT_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), SENTCOUNT_COLUMN_TYPE)
  End Sub

  ''' <summary>
  ''' DBのオープン
  ''' </summary>
  ''' <param name="logFilePath"></param>
  ''' <param name="masterFilePath"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function OpenDatabase(ByVal logFilePath As String, ByVal masterFilePath As String) As Boolean
    ''' このメソッドでは例外をthrowしません
    DbAccess.Open(logFilePath, masterFilePath, SUB_DATABASE_ALIAS)
    ' A GetError result of Nothing or an empty string both count as success, because VB string
    ' equality treats Nothing as an empty string.
    Dim dbErr As String = ErrorManager.GetError()
    If Not dbErr = Nothing Then
      ''エラーが発生した。
      MessageUtility.ShowMessage(dbErr)
      Return False
    End If

    ' This check runs on every open, so a master file whose schema differs from the shared field
    ' list is replaced before use.
    If Not CreateMasterFileWhenNotExistFile(logFilePath, masterFilePath) Then
      ''エラーが発生した。
      MessageUtility.ShowMessage("データベースの作成に失敗しました。")
      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' リアルタイム連携用マスタのの保存先ファイルパスを返す
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetRealTimeMasterFilePath() As String
    ' The path is fixed: the storage root mapped from the constant destination joined with a
    ' constant file name, so every caller shares one realtime master file.
    Return System.IO.Path.Combine(PathUtility.StorageTypeToWindowsPath(REALTIME_STRAGE_DESTINATION), REALTIME_USERMASTER_FILENAME)
  End Function

  ''' <summary>
  ''' リアルタイム連携用マスタのフィールドの名前と型を返す
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function GetMasterFileFieldsInformation() As FieldTypePair()
    ' Returns the shared array itself, not a copy, so writing to an element changes the schema for
    ' every later caller.
    Return MASTER_FILE_FIELDS_INFORMATION
  End Function

  ''' <summary>
  ''' マスタファイルが存在しない場合作成する
  ''' </summary>
  ''' <param name="logFilePath"></param>
  ''' <param name="masterFilePath"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Shared Function CreateMasterFileWhenNotExistFile(ByVal logFilePath As String, ByVal masterFilePath As String) As Boolean
    ''' このメソッドでは例外をthrowしません

    If (PathUtility.IsFileExist(masterFilePath)) Then
      ''ファイルは存在する。DB構成を確認
      If IsValidMasterFileField(logFilePath, masterFilePath) Then
        ''正常なスキーマ
        Return True
      End If
      ''異常なスキーマ。ファイルを削除し再度作成
      DbAccess.DropTable(masterFilePath, "pkdat")
      ' Only a drop error stops the rebuild; on success, control falls through to recreate the
      ' table with the current schema.
      If Not ErrorManager.GetError() = Nothing Then
        ''エラーが発生した。
        Return False
      End If
    End If

    ''クリア実行のためのテーブル作成
    Dim itemFields As FieldTypePair() = GetMasterFileFieldsInformation()
    ''インデックスのためのカラム名作成
    Dim createdTableIndexFields As New Generic.List(Of String)
    ' The indexed columns are the voucher plus the four item keys, giving five indexes; the count
    ' columns get none.
    createdTableIndexFields.Add(itemFields(VOUCHER_COLUMN_NUMBER).Field)
    For i As Integer = 0 To ITEMKEYS_COLUMN_NUMBER.Length - 1
      createdTableIndexFields.Add(itemFields(ITEMKEYS_COLUMN_NUMBER(i)).Field)
    Next

    ''テーブル作成
    DbAccess.CreateTable(masterFilePath, "pkdat", itemFields)
    ' A failed table creation returns before any index is attempted.
    If Not ErrorManager.GetError() = Nothing Then
      ''エラーが発生した。
      Return False
    End If
    ''インデックス作成
    For fieldIndex As Integer = 0 To createdTableIndexFields.Count - 1
      ' Each index is named after its column and covers only that column.
      DbAccess.CreateIndex(masterFilePath, "pkdat", createdTableIndexFields(fieldIndex), New Generic.List(Of String)(New String() {createdTableIndexFields(fieldIndex)}))
      If Not ErrorManager.GetError() = Nothing Then
        ''エラーが発生した。
        Return False
      End If
    Next

    Return True
  End Function

  ''' <summary>
  ''' リアルタイム連携用マスタのフィールドが有効かを調べる
  ''' </summary>
  ''' <param name="logFilePath"></param>
  ''' <param name="masterFilePath"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Shared Function IsValidMasterFileField(ByVal logFilePath As String, ByVal masterFilePath As String) As Boolean
    ''マスタファイルのカラム数とFieldTypePair[]の配列の大きさが異なれば異常
    Dim itemFields As FieldTypePair() = GetMasterFileFieldsInformation()
    ' Field info is read through the log file path by table name and compared position by
    ' position, so reordered columns count as a schema mismatch.
    Dim existingFields As List(Of DbFieldInfo) = DbAccess.GetFieldInfo(logFilePath, "pkdat")
    If Not itemFields.Length = existingFields.Count Then
      ''カラム数が異なる
      Return False
    End If

    For index As Integer = 0 To itemFields.Length - 1
      ' Names must match exactly and in the same order; the type check below ignores case, so
      ' "TEXT" equals "text".
      If Not itemFields(index).Field = existingFields.Item(index).FieldName Then
        ''カラム名が異なる
        Return False
      End If
      If Not itemFields(index).Type.Equals(existingFields.Item(index).FieldType, StringComparison.OrdinalIgnoreCase) Then
        ''カラム型名が異なる
        Return False
      End If
    Next
    ''異常なし
    Return True
  End Function

  ''' <summary>
  ''' リアルタイム連携によりマスタファイルをローカル追記により更新する
  ''' </summary>
  ''' <param name="commErrorDisplayMode"></param>
  ''' <param name="vouchers"></param>
  ''' <param name="userMasterDataInfo"></param>
  ''' <param name="logFilePath"></param>
  ''' <param name="clearExistingList">True:リストをクリア</param>
  ''' <remarks></remarks>
  Public Shared Sub UpdateMasterFileByRealTime(ByVal commErrorDisplayMode As App.Enums.CommunicationErrorDisplayMode, ByVal vouchers As Generic.List(Of String), ByVal userMasterDataInfo As UserMasterDataInformation, ByVal logFilePath As String, ByVal clearExistingList As Boolean)
    ' A value of -1 means "not selected": reads from the fetched table are skipped for that
    ' column, and it is filled with an empty string.
    Dim voucherIndex = -1
    Dim itemIndex(MAX_ITEM_KEY_NUM - 1) As Integer
    For index As Integer = 0 To MAX_ITEM_KEY_NUM - 1
      itemIndex(index) = -1
    Next index
    Dim orderCountIndex = -1
    Dim processedCountIndex = -1

    ''接続情報作成
    Dim selectFieldIndexes As Generic.List(Of Integer) = New Generic.List(Of Integer)

    ' Worked example: voucher 3, item keys {5,-1,7,-1}, order 9 and processed -1 give
    ' selectFieldIndexes {3,5,7,9}. That yields voucherIndex 0, itemIndex {1,-1,2,-1},
    ' orderCountIndex 3 and processedCountIndex -1. These are positions in the fetched table, so
    ' the code relies on its columns arriving in selection order.
    If 0 <= userMasterDataInfo.VoucherFieldIndex Then
      selectFieldIndexes.Add(userMasterDataInfo.VoucherFieldIndex)
      voucherIndex = selectFieldIndexes.Count - 1
    End If

    For keyCount As Integer = 0 To MAX_ITEM_KEY_NUM - 1
      If 0 <= userMasterDataInfo.ItemKeysFieldIndex(keyCount) Then
        ''マスタディフェクト内のフィールドインデックスを戻すのではなく、返り値フィールドのインデックスを有効とする
        selectFieldIndexes.Add(userMasterDataInfo.ItemKeysFieldIndex(keyCount))
        itemIndex(keyCount) = selectFieldIndexes.Count - 1
      End If
    Next

    If 0 <= userMasterDataInfo.OrderNumFieldIndex Then
      selectFieldIndexes.Add(userMasterDataInfo.OrderNumFieldIndex)
      orderCountIndex = selectFieldIndexes.Count - 1
    End If

    If 0 <= userMasterDataInfo.ProcessedNumFieldIndex Then
      selectFieldIndexes.Add(userMasterDataInfo.ProcessedNumFieldIndex)
      processedCountIndex = selectFieldIndexes.Count - 1
    End If

    ''インターネット接続
    Dim masterData As DataTable = GetMasterFileByRealTime(commErrorDisplayMode, vouchers, userMasterDataInfo.UserMasterTableName, selectFieldIndexes, userMasterDataInfo.VoucherFieldIndex)

    ' On a communication problem the flag is set again and the method returns before the local
    ' file is opened, so the existing master rows stay as they were.
    If ErrorManager.GetCommunicationError() Then
      If Not IsNothing(masterData) Then
        ''エラー時、通信に成功していた場合は切断
        masterData.Dispose()
      End If
      ErrorManager.SetCommunicationError()
      Exit Sub
    End If
    ' Nothing without the flag means the fetch gave up quietly, for example on a blocked wireless
    ' status outside Always mode; the local file is left unchanged.
    If IsNothing(masterData) Then
      Exit Sub
    End If

    ''データ更新
    Try
      Dim realTimeMasterFilePath As String = GetRealTimeMasterFilePath()

      '' REALTIMEマスタファイルが既にある場合でも Open処理をすること
      If Not OpenDatabase(logFilePath, realTimeMasterFilePath) Then
        ''エラーが発生した。
        MessageUtility.ShowMessage("データベースのオープンに失敗しました。")
        Exit Sub
      End If

      ' True deletes with an empty condition list. False deletes only rows whose field1 equals one
      ' of the requested vouchers, keeping records for other vouchers before the new rows are
      ' appended.
      If clearExistingList Then
        DbAccess.DeleteRecord(logFilePath, "pkdat", New Generic.List(Of FieldValuePair), True)
      Else
        Dim delFieldValues As New Generic.List(Of FieldValuePair)
        For voucherIdx As Integer = 0 To vouchers.Count - 1
          delFieldValues.Clear()
          delFieldValues.Add(New FieldValuePair(FIELD_NAME_PREFIX + (VOUCHER_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), vouchers(voucherIdx)))
          DbAccess.DeleteRecord(logFilePath, "pkdat", delFieldValues, True)
        Next
      End If
      ' A delete error shows the message and stops before any insert; the Finally block still
      ' disposes the fetched table.
      Dim errorMessage As String = ErrorManager.GetError()
      If Not errorMessage = Nothing Then
        ''エラーが発生した。
        MessageUtility.ShowMessage(errorMessage)
        Return
      End If
      ''REALTIME検索結果を一行ずつ取得し、MasterUtility型に変換
      Dim insertedData As FieldValuePair() = New FieldValuePair(7) {}
      ' The same eight-slot array is reused for every row, and each slot is overwritten on each
      ' pass, so no value carries over from the previous row.
      For i As Integer = 0 To masterData.Rows.Count - 1
        ''null目視確認:時にexcelのヘッダーデータが取れてくることがある。ヘッダの取得有無は動的に変更になる
        Dim existingData As String
        ''マスターデータ伝票番号
        existingData = String.Empty
        ' A DBNull cell passes the IsNothing test, but its ToString gives an empty string, so null
        ' source values also end up as String.Empty.
        If 0 <= voucherIndex AndAlso Not IsNothing(masterData.Rows(i)(voucherIndex)) Then
          existingData = masterData.Rows(i)(voucherIndex).ToString()
        End If
        insertedData(VOUCHER_COLUMN_NUMBER) = New FieldValuePair(FIELD_NAME_PREFIX + (VOUCHER_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), existingData)
        ''マスターデータキー#1～#4
        For keyCount As Integer = 0 To MAX_ITEM_KEY_NUM - 1
          existingData = String.Empty
          If 0 <= itemIndex(keyCount) AndAlso Not IsNothing(masterData.Rows(i)(itemIndex(keyCount))) Then
            existingData = masterData.Rows(i)(itemIndex(keyCount)).ToString()
          End If
          ''保持するカラムインデックスは返り値Tableに依存する
          insertedData(ITEMKEYS_COLUMN_NUMBER(keyCount)) = (New FieldValuePair(FIELD_NAME_PREFIX + (ITEMKEYS_COLUMN_NUMBER(keyCount) + 1).ToString(Globalization.CultureInfo.InvariantCulture), existingData))
        Next

        existingData = String.Empty
        If 0 <= orderCountIndex AndAlso Not IsNothing(masterData.Rows(i)(orderCountIndex)) Then
          existingData = masterData.Rows(i)(orderCountIndex).ToString()
        End If
        ''マスターデータ支持数
        insertedData(ORDERCOUNT_COLUMN_NUMBER) = (New FieldValuePair(FIELD_NAME_PREFIX + (ORDERCOUNT_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), existingData))

        existingData = String.Empty
        If 0 <= processedCountIndex AndAlso Not IsNothing(masterData.Rows(i)(processedCountIndex)) Then
          existingData = masterData.Rows(i)(processedCountIndex).ToString()
        End If
        ''マスターデータ処理数
        insertedData(PROCESSEDCOUNT_COLUMN_NUMBER) = (New FieldValuePair(FIELD_NAME_PREFIX + (PROCESSEDCOUNT_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), existingData))
        ''マスターデータ送信数
        insertedData(SENTCOUNT_COLUMN_NUMBER) = (New FieldValuePair(FIELD_NAME_PREFIX + (SENTCOUNT_COLUMN_NUMBER + 1).ToString(Globalization.CultureInfo.InvariantCulture), "0"))

        ''データをDBに挿入
        DbAccess.InsertRecord(logFilePath, "pkdat", insertedData, True)

        ' An insert error stops at the failing row; rows inserted before it stay in the table.
        Dim dbErr As String = ErrorManager.GetError()
        If Not dbErr = Nothing Then
          ''エラーが発生した。
          MessageUtility.ShowMessage(dbErr)
          Return
        End If
      Next
      ''正常な場合、REALTIME、LOGのDB接続を保ったまま終了する
    Finally
      ' Runs on every exit from the Try, including the early Exit Sub and Return paths.
      If Not IsNothing(masterData) Then
        masterData.Dispose()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' インターネットからデータを取得する
  ''' </summary>
  ''' <param name="commErrorDisplayMode"></param>
  ''' <param name="vouchers"></param>
  ''' <param name="userMasterTableName"></param>
  ''' <param name="selectFieldIndexes">UserMasterRealTime_xxxxx.dllをコールする場合、0を含まない</param>
  ''' <param name="voucherFieldIndex"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Shared Function GetMasterFileByRealTime(ByVal commErrorDisplayMode As App.Enums.CommunicationErrorDisplayMode, ByVal vouchers As Generic.List(Of String), ByVal userMasterTableName As String, ByVal selectFieldIndexes As Generic.List(Of Integer), ByVal voucherFieldIndex As Integer) As DataTable
    ''非通信時はANY加味なし
    Dim effectiveCommErrDispMode As App.Enums.CommunicationErrorDisplayMode = commErrorDisplayMode
    ' TerminalSetting is treated exactly like Always, both for the offline check and for the query
    ' failure below.
    If commErrorDisplayMode = App.Enums.CommunicationErrorDisplayMode.TerminalSetting Then
      effectiveCommErrDispMode = App.Enums.CommunicationErrorDisplayMode.Always
    End If

    ''非通信状態時処理
    Dim iStatus As UInt32
    ' The status is read before any query; only the three listed values abort, and any other value
    ' goes on to the query.
    Bt.CommLib.Wlan.btWLANGetStatus(iStatus)
    Select Case iStatus
      ' Status 2, 4 or 5 gives up before querying, as in BtDataFormatControl and
      ' BtSearchViewMasterControl. The flag is raised only in Always mode.
      Case 2UI, 4UI, 5UI
        ''通信不可
        If effectiveCommErrDispMode = App.Enums.CommunicationErrorDisplayMode.Always Then
          ''ダイアログ表示は行わない
          ErrorManager.SetCommunicationError()
        End If
        Return Nothing
    End Select

    ''リアルタイム連携用検索条件を作成
    ''マスターから該当商品を検索
    Dim condition As Generic.List(Of ConditionCollection) = New Generic.List(Of ConditionCollection)
    ' If the voucher index is negative, no conditions are added and the query is sent with the
    ' collection as it is.
    Dim data As ConditionCollection = New ConditionCollection(True)

    ''伝票番号が取得されていればその値で絞り込む
    If 0 <= voucherFieldIndex Then
      ' Adds one exact-match condition per requested voucher on the remote voucher field; an empty
      ' voucher list adds none.
      For iVouch As Integer = 0 To vouchers.Count - 1
        data.AddCondition(voucherFieldIndex, vouchers(iVouch), App.Enums.FilteringMatchType.ExactMatch)
      Next
    End If
    condition.Add(data)
    ''取得対象フィールドをカレントマスタから取得と作成するマスタとで異なる模様
    Dim realTimeConnectionCtrl As New RealTimeConnectionController
    Dim result As DataTable = realTimeConnectionCtrl.SelectMultiple(String.Empty, userMasterTableName, selectFieldIndexes, condition, -1)
    ' After a failed query, Always and TerminalSetting raise the flag and Never does not. In every
    ' case any partial result is disposed and Nothing is returned, so no table comes back together
    ' with the flag.
    If ErrorManager.GetCommunicationError() Then
      ''報告済みのため不要
      ''ダイアログ表示は行わない
      If Not effectiveCommErrDispMode = App.Enums.CommunicationErrorDisplayMode.Never Then
        ErrorManager.SetCommunicationError()
      End If
      If Not IsNothing(result) Then
        result.Dispose()
      End If
      Return Nothing
    End If

    ''成功
    Return result
  End Function

  ''' <summary>
  ''' 一時ファイルに未送信のデータが残っているか否かを返す
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function HasUnsentData(ByVal logFilePath As String, ByVal logTableName As String, ByVal logVoucherFieldName As String, ByVal masterFilePath As String, ByVal useVoucher As Boolean) As Boolean
    ''一時データが存在せねば操作不要
    If Not DbAccess.HasTable(logFilePath, logTableName) Then
      ''エラーが発生した。
      Return False
    End If

    ''この辺は使い回しできない
    If Not OpenDatabase(logFilePath, masterFilePath) Then
      ''エラーが発生した。
      Return False
    End If

    ' The Catch turns any exception into an ErrorManager message and a False result.
    Try
      ' useVoucher limits the check to vouchers still present in the master; without it, any row
      ' in the log table counts.
      If useVoucher Then
        ''伝票番号を基本とする
        Dim itemFields As FieldTypePair() = GetMasterFileFieldsInformation()
        ''マスタファイルに現存するレコードを取得
        Dim vouchers As Generic.List(Of String) = GetVouchersInMasterFile(logFilePath, itemFields(VOUCHER_COLUMN_NUMBER).Field)

        ' GetVouchersInMasterFile has already set any error it saw, so the same message is set
        ' again here before returning False.
        Dim dbErr As String = ErrorManager.GetError()
        If Not dbErr = Nothing Then
          ''エラーが発生した。
          ErrorManager.SetError(dbErr)
          Return False
        End If

        For index As Integer = 0 To vouchers.Count - 1
          ' The value is passed through ToSqlStringLiteral and the field name through DbAccess
          ' quoting; a voucher AB'1 becomes the literal 'AB''1'.
          Dim condition As String = String.Format("WHERE {0} = {1}", DbAccess.EncloseDoubleQuotations(logVoucherFieldName), ToSqlStringLiteral(vouchers(index)))
          ' The first voucher with at least one log row ends the search with True; an empty
          ' voucher list gives False.
          If HasJobData(logFilePath, logTableName, condition) Then
            Return True
          End If
        Next
        Return False
      Else

        ''マスタに残っているデータ有無に関わらず伝票指定なしの場合有でよい
        Return HasJobData(logFilePath, logTableName, String.Empty)

      End If

    Catch ex As Exception
      ErrorManager.SetError(ex.Message)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' マスタファイルに残された未送信のデータ伝票番号一覧を返す
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Shared Function GetVouchersInMasterFile(ByVal logFilePath As String, ByVal masterVoucherFieldName As String) As Generic.List(Of String)
    Dim resultVouchers As New Generic.List(Of String)
    Try
      ''マスタに残されている伝票番号を取得するSQL作成
      Dim sql As String = String.Format("SELECT DISTINCT {0} FROM {1}", DbAccess.EncloseDoubleQuotations(masterVoucherFieldName), SUB_DATABASE_ALIAS & "." & DbAccess.EncloseDoubleQuotations("pkdat"))
      Dim fieldTypeVouchers As New Generic.List(Of FieldTypePair)
      fieldTypeVouchers.Add(New FieldTypePair(masterVoucherFieldName, VOUCHER_COLUMN_TYPE))

      ' Using disposes the result table on every path, including the early error return.
      Using masterVouchers As DataTable = DbAccess.ExecuteQueryTypeSql(logFilePath, sql, fieldTypeVouchers)
        Dim dbErr As String = ErrorManager.GetError()
        If Not dbErr = Nothing Then
          ''エラーが発生した。
          ErrorManager.SetError(dbErr)
          Return Nothing
        End If

        ' Only the first column is read, and DISTINCT means each voucher appears once in the
        ' returned list.
        For i As Integer = 0 To masterVouchers.Rows.Count - 1
          ''伝票番号
          resultVouchers.Add(masterVouchers.Rows(i)(0).ToString())
        Next

        Return resultVouchers
      End Using
    Catch ex As Exception
      ErrorManager.SetError(ex.Message)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' DBに未送信のデータが存在するか否かを返す
  ''' </summary>
  ''' <param name="logFilePath"></param>
  ''' <param name="logTableName"></param>
  ''' <param name="condition"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Shared Function ToSqlStringLiteral(ByVal value As String) As String
    ' Nothing is treated as an empty string, which gives the literal ''.
    If value Is Nothing Then
      value = String.Empty
    End If
    ' Doubling each single quote keeps the value inside one SQL string literal: AB'1 becomes
    ' 'AB''1'.
    Return "'" & value.Replace("'", "''") & "'"
  End Function

  Private Shared Function HasJobData(ByVal logFilePath As String, ByVal logTableName As String, ByVal condition As String) As Boolean
    ' The condition is appended verbatim after the table name; an empty string counts all rows in
    ' the table.
    Dim sql As String = String.Format("SELECT COUNT(*) FROM {0} {1}", DbAccess.EncloseDoubleQuotations(logTableName), condition)
    Dim fieldsType As New Generic.List(Of FieldTypePair)
    ' The single result column is declared as an integer named "0", matching the one value
    ' COUNT(*) returns.
    fieldsType.Add(New FieldTypePair(COUNT_FIELD_NAME, "integer"))

    ''未Close分の伝票番号を取得する処理
    Using jobCount As DataTable = DbAccess.ExecuteQueryTypeSql(logFilePath, sql, fieldsType)
      Dim dbErr As String = ErrorManager.GetError()
      If Not dbErr = Nothing Then
        ''エラーが発生した。
        ErrorManager.SetError(dbErr)
        Return False
      End If
      ' COUNT(*) returns one row, so row 0, column 0 holds the count; it is parsed with the
      ' invariant culture, and any value above zero means data remains.
      Dim jobCnt As Integer = Integer.Parse(jobCount.Rows(0)(0).ToString(), Globalization.CultureInfo.InvariantCulture)
      Return 0 < jobCnt
    End Using
  End Function

End Class
