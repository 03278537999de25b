''' <summary>
''' Collects voucher numbers typed by the user (at most 30, newest first, no duplicates), shows them
''' in a one-column table view and uses them to receive and check a master list. ReceiveCheck
''' returns False when settings are invalid, when the data file still holds unsent data, or when the
''' master holds unfinished rows and the user declines. ReceiveListByRealTime passes the vouchers to
''' the real-time update and then checks that each one appears in the "pkdat" table.
''' DeleteUnnecessaryVoucher removes master rows for other vouchers and checks again. SetLogFormat
''' fills the data file path, table name and voucher field that these checks read. Errors travel
''' through ErrorManager rather than exceptions.
''' </summary>
Public Class BtMasterCheckReceiveListWindow
    Inherits BtScreen
    Implements IMasterCheckDataOwnerControl

#Region " 定数 "
    ''' <summary>
    ''' Column name given to the single COUNT(*) result column in HasUnfinishedData.
    ''' </summary>
    Private Const COUNT_FIELD_NAME As String = "0"
    ''' <summary>
    ''' Terminal ids are left-padded with CHAR_PADDING_TERMINAL_ID to this width, e.g. "12" becomes
    ''' "00012"; PadLeft leaves longer ids unchanged.
    ''' </summary>
    Private Const MAX_DIGIT_TERMINAL_ID As Integer = 5
    Private Const CHAR_PADDING_TERMINAL_ID As Char = "0"c
    ''' <summary>
    ''' AddVoucher rejects input once the list holds this many entries.
    ''' </summary>
    Private Const MAX_VOUCHERS_COUNT As Integer = 30
#End Region

#Region " メンバー変数 "
    ''' <summary>
    ''' Entered voucher numbers, newest at index 0 and never duplicated. Only the reference is
    ''' ReadOnly; AddVoucher and ClearVoucher change the contents.
    ''' </summary>
    Private ReadOnly _receiveVouchers As New List(Of String)
    ''' <summary>
    ''' Set by SetDataTableInfo from the column at LogVoucherColumnNumber; left empty when that
    ''' column is out of range, which IsInvalidParameter then reports as invalid while voucher
    ''' numbers are in use.
    ''' </summary>
    Private _logVoucherFieldName As String = String.Empty
    Private _logVoucherFieldType As String = String.Empty
#End Region

#Region " プロパティ "
    ''' <summary>
    ''' Optional view; UpdateVoucherListTableView does nothing while it is Nothing.
    ''' </summary>
    Private WithEvents _voucherListTableView As BtTableView = Nothing
    Public Property VoucherListTableView() As BtTableView
        Get
            Return (Me._voucherListTableView)
        End Get
        Set(ByVal value As BtTableView)
            Me._voucherListTableView = value
        End Set
    End Property
    ''' <summary>
    ''' When True, voucher numbers are ignored: AddVoucher drops input, ReceiveListByRealTime sends
    ''' an empty title list, and CheckReceivedList and DeleteUnnecessaryVoucher do nothing.
    ''' </summary>
    Private _disableVoucherNo As Boolean
    Public Property DisableVoucherNo() As Boolean
        Get
            Return (Me._disableVoucherNo)
        End Get
        Set(ByVal value As Boolean)
            Me._disableVoucherNo = value
        End Set
    End Property
    Private WithEvents _inputVoucherTextBox As BtTextBox = Nothing
    Public Property InputVoucherTextBox() As BtTextBox
        Get
            Return (Me._inputVoucherTextBox)
        End Get
        Set(ByVal value As BtTextBox)
            '' 機能の入力項目の取得
            If (Not IsNothing(Me._inputVoucherTextBox)) Then
                ' The handler is detached from the previous box first, so swapping boxes leaves
                ' only the current one adding vouchers; the handler has no Handles clause, so this
                ' is its only wiring.
                RemoveHandler Me._inputVoucherTextBox.DataInput, AddressOf Me._inputVoucherTextBox_DataInput
            End If
            Me._inputVoucherTextBox = value
            If (Not IsNothing(Me._inputVoucherTextBox)) Then
                AddHandler Me._inputVoucherTextBox.DataInput, AddressOf Me._inputVoucherTextBox_DataInput
            End If
        End Set
    End Property
    Private WithEvents _clearButton As BtButton = Nothing
    Public Property ClearButton() As BtButton
        Get
            Return (Me._clearButton)
        End Get
        Set(ByVal value As BtButton)
            '' 機能の入力項目の取得
            If (Not IsNothing(Me._clearButton)) Then
                ' Detached from the previous button before attaching to the new one, so only the
                ' current button clears the list.
                RemoveHandler Me._clearButton.DataInput, AddressOf Me._clearButton_DataInput
            End If
            Me._clearButton = value
            If (Not IsNothing(Me._clearButton)) Then
                AddHandler Me._clearButton.DataInput, AddressOf Me._clearButton_DataInput
            End If
        End Set
    End Property
    ''' <summary>
    ''' When True, RemoteMasterFileName prefixes the padded terminal id to the master file name.
    ''' </summary>
    Private _isReceiveUniqueList As Boolean = False
    Public Property IsReceiveUniqueList() As Boolean
        Get
            Return (Me._isReceiveUniqueList)
        End Get
        Set(ByVal value As Boolean)
            Me._isReceiveUniqueList = value
        End Set
    End Property
    Private _masterFileName As String = String.Empty
    Public Property MasterFileName() As String
        Get
            Return (Me._masterFileName)
        End Get
        Set(ByVal value As String)
            Me._masterFileName = value
        End Set
    End Property
    Public ReadOnly Property RemoteMasterFileName() As String
        Get
            Dim fileName As String = Me._masterFileName
            '一意にリストを受信する場合
            If Me._isReceiveUniqueList = True Then
                '端末番号の取得
                Dim terminalId As String = SystemParameterUtility.GetSystemParameter(App.Enums.SystemParameterType.TerminalId)
                '先頭ゼロ埋め
                terminalId = terminalId.PadLeft(MAX_DIGIT_TERMINAL_ID, CHAR_PADDING_TERMINAL_ID)

                ' For example, terminal id "7" and master file "list.db" give "00007list.db".
                ' GetMasterFilePath does not use this name.
                fileName = terminalId & fileName
            End If

            Return (fileName)
        End Get
    End Property

    ''' <summary>
    ''' Used by GetMasterFilePath only while UserMasterDataInfo is Nothing.
    ''' </summary>
    Private _storageDestination As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1
    Public Property StorageDestination() As App.Enums.StorageDestination
        Get
            Return (Me._storageDestination)
        End Get
        Set(ByVal value As App.Enums.StorageDestination)
            Me._storageDestination = value
        End Set
    End Property

    ''' <summary>
    ''' Set only by SetDataTableInfo; while it is empty, IsInvalidParameter reports the settings as
    ''' invalid.
    ''' </summary>
    Private _pathDataFile As String = String.Empty

    Private _dataTableName As String = String.Empty
    Public Property DataTableName() As String
        Get
            Return (Me._dataTableName)
        End Get
        Set(ByVal value As String)
            Me._dataTableName = value
        End Set
    End Property

    ''' <summary>
    ''' Integer.MinValue marks "not set" and fails the range test in SetDataTableInfo. SetLogFormat
    ''' reads it, so it has to be set before that call.
    ''' </summary>
    Private _logVoucherColumnNumber As Integer = Integer.MinValue
    Public Property LogVoucherColumnNumber() As Integer
        Get
            Return (Me._logVoucherColumnNumber)
        End Get
        Set(ByVal value As Integer)
            Me._logVoucherColumnNumber = value
        End Set
    End Property

    ''' <summary>
    ''' When set, GetMasterFilePath takes the real-time master path and ignores MasterFileName and
    ''' StorageDestination; when Nothing, MasterFileName becomes required.
    ''' </summary>
    Private _userMasterDataInfo As UserMasterDataInformation = Nothing
    Public Property UserMasterDataInfo() As UserMasterDataInformation
        Get
            Return (Me._userMasterDataInfo)
        End Get
        Set(ByVal value As UserMasterDataInformation)
            Me._userMasterDataInfo = value
        End Set
    End Property
#End Region

#Region " コンストラクタ "
    Public Sub New()
        MyBase.New()

        '' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
#End Region

#Region " オーバーライドメソッド "
    ''' <summary>
    ''' Draws the table on show, so the view starts with whatever the list holds, empty by default.
    ''' </summary>
    Public Overrides Sub OnFormShown()
        '' 機能を初期化して処理を開始します。
        Me.UpdateVoucherListTableView()

    End Sub
#End Region

#Region " インターフェース実装 "
    ''' <summary>
    ''' Copies the data table settings from the given format control. Nothing leaves the earlier
    ''' values in place.
    ''' </summary>
    Public Sub SetLogFormat(ByVal dataFormatControl As BtDataFormatControl)

        '' ログ枠の情報を設定します。
        Me.SetDataTableInfo(dataFormatControl)

    End Sub

    ''' <summary>
    ''' Closes the master database at the path GetMasterFilePath resolves.
    ''' </summary>
    Public Sub CloseMasterCheckData() Implements IMasterCheckDataOwnerControl.CloseMasterCheckData
        DbAccess.Close(Me.GetMasterFilePath())

    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: settings, unsent data in the data file, then unfinished master
    ''' rows. Only the last can be overridden, by answering Yes to the warning.
    ''' </summary>
    Public Function ReceiveCheck() As Boolean
        '' 設定値が不正な場合
        If (Me.IsInvalidParameter()) Then
            MessageUtility.ShowMessage("設定値が不正です。リスト受信が実行できません。")

            Return (False)
        End If

        '' マスタ情報フィールドを取得します。
        Dim masterFields As FieldTypePair() = BtMasterCheckUtility.GetMasterFileFieldsInformation()

        '' 未送信のデータが存在するかチェックします。
        Dim hasUnsentData As Boolean = BtMasterCheckUtility.HasUnsentData(Me._pathDataFile, Me.DataTableName, Me._logVoucherFieldName, Me.GetMasterFilePath(), (Not Me._disableVoucherNo))
        If (ErrorManager.GetError() <> Nothing) Then
            MessageUtility.ShowMessage("未送信のデータの確認に失敗しました。")

            Return (False)
        End If
        '' 未送信のデータがある場合
        If (hasUnsentData) Then
            MessageUtility.ShowMessage("入力中のデータが存在します。データファイルを送信してください。")

            Return (False)
        End If

        ''未完了のデータの確認
        Dim hasUnfinishedData As Boolean = Me.HasUnfinishedData()
        ' HasUnfinishedData returns False on failure, so without this error check a failed query
        ' would pass as "nothing unfinished".
        If (ErrorManager.GetError() <> Nothing) Then
            MessageUtility.ShowMessage("未完了のデータの確認に失敗しました。")

            Return (False)
        End If

        '' 入力中のデータが存在する場合
        If (hasUnfinishedData) Then
            ' The default button is No, so confirming without choosing does not start the receive.
            Dim result As DialogResult = MessageUtility.ShowMessage("入力中のデータが存在します。リストを受信しますか？", "警告", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
            If (result = DialogResult.No) Then
                Return (False)
            End If
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Voucher numbers are sent as list titles only while they are enabled; otherwise an empty list
    ''' is passed.
    ''' </summary>
    Public Sub ReceiveListByRealTime()
        Dim listTitles As New List(Of String)

        '伝票確認が必要な場合
        If Me._disableVoucherNo = False Then
            listTitles.AddRange(Me._receiveVouchers)
        End If

        'リスト受信
        BtMasterCheckUtility.UpdateMasterFileByRealTime(App.Enums.CommunicationErrorDisplayMode.Always, listTitles, Me._userMasterDataInfo, Me._pathDataFile, True)
        ' The error is read once here, so the branches below can set it again in ErrorManager
        ' before returning.
        Dim errorMessage As String = ErrorManager.GetError()

        '通信エラーの場合
        If (ErrorManager.GetCommunicationError() = True) Then
            '通信エラーを復元する
            ErrorManager.SetCommunicationError()

        ElseIf (errorMessage <> Nothing) Then '通信エラーではないが、リスト受信処理にてエラーが発生している場合
            'エラーを設定し直す
            ErrorManager.SetError(errorMessage)
        Else
            ' Reports through ErrorManager, not a message box, when a requested voucher is missing
            ' from the received master.
            CheckReceivedList()
        End If

    End Sub

#Region " 内部関数 "
    ' データデフォルトテーブルの存在チェック
    Private Function HasValidDataFile() As Boolean

        '' データデフォルトのテーブル具備チェックをします。
        Return (DbAccess.HasTable(Me._pathDataFile, Me.DataTableName))

    End Function

    ' リアルタイムマスタチェックのチェック
    Private Function HasValidMasterCheckFile() As Boolean

        '' マスタファイルのパスにマスタファイル具備チェックをします。
        Return (DbAccess.HasTable(Me.GetMasterFilePath(), "pkdat"))

    End Function

    ''' <summary>
    ''' Returns True when the data file path or table name is empty; when voucher numbers are used,
    ''' the data table exists and the voucher field name or type is empty; or when there is neither
    ''' a master file name nor user master info. The voucher field is checked only when
    ''' HasValidDataFile finds the table.
    ''' </summary>
    Private Function IsInvalidParameter() As Boolean

        '' データデフォルトファイルが不正な場合
        'データデフォルトのパスが不正な場合
        If (String.IsNullOrEmpty(Me._pathDataFile)) Then
            Return (True)
        End If
        ' データデフォルトのテーブル名が不正な場合
        If (String.IsNullOrEmpty(Me._dataTableName)) Then
            Return (True)
        End If

        '' 伝票Noを使う場合かつデータデフォルトファイルが有効な場合
        If (Not Me._disableVoucherNo) AndAlso HasValidDataFile() Then
            'データデフォルトのフィールド名が不正な場合
            If (String.IsNullOrEmpty(Me._logVoucherFieldName) OrElse String.IsNullOrEmpty(Me._logVoucherFieldType)) Then
                Return (True)
            End If
        End If

        '' マスタファイル名が無いかつユーザーマスタがnullの場合
        If (String.IsNullOrEmpty(Me._masterFileName)) AndAlso IsNothing(Me._userMasterDataInfo) Then
            Return (True)
        End If

        '' 上記以外は設定に問題ないとみなす
        Return (False)
    End Function

    '' 対象の伝票の状態を示す条件式を取得します。
    Private Function GetTargetVouchersCondition(ByVal voucherFieldType As String, ByVal targetVouchers As List(Of String)) As String

        '' 初期処理
        Dim isFirstCondition As Boolean = True
        ' Joins the formatted values with ", " for use inside IN (...), e.g. vouchers A1 and B2
        ' give "<A1>, <B2>" in whatever form FormatSqlValue gives for the field type. An empty
        ' list yields an empty string.
        Dim targetVouchersCondition As String = String.Empty

        '' 対象の伝票が複数枚存在する場合、複数枚分の条件式を生成します。
        For Each targetVoucher As String In targetVouchers
            '' 対象の伝票が2枚目以降の場合
            If Not isFirstCondition Then
                targetVouchersCondition += ", "
            Else
                isFirstCondition = False
            End If

            '' 伝票の条件を追加します。
            targetVouchersCondition += DbAccess.FormatSqlValue(voucherFieldType, targetVoucher)
        Next

        '' リストを返します。
        Return (targetVouchersCondition)

    End Function

    ''' <summary>
    ''' Does nothing when voucher numbers are disabled, none were entered, or the master has no
    ''' "pkdat" table. Otherwise it reads the distinct values of the first master field and sets an
    ''' error at the first entered voucher that is missing. Exceptions are turned into ErrorManager
    ''' errors.
    ''' </summary>
    Private Sub CheckReceivedList()
        Try
            If (Me._disableVoucherNo) OrElse (Me._receiveVouchers.Count <= 0) Then
                Return
            End If

            '=================================================================
            ' マスタ内のデータ確認
            '=================================================================

            '' マスタ情報が存在しない場合
            If Not Me.HasValidMasterCheckFile() Then
                Return
            End If
            '' マスタ情報フィールドを取得します。
            Dim masterFields As FieldTypePair() = BtMasterCheckUtility.GetMasterFileFieldsInformation()

            '' マスタ内の伝票Noの一覧を取得します。
            Dim vouchersSql As String = String.Format("SELECT {1} FROM {0} GROUP BY {1}", _
                                                           DbAccess.EncloseDoubleQuotations("pkdat"), _
                                                           DbAccess.EncloseDoubleQuotations(masterFields(0).Field))
            Dim vouchersFields As New List(Of FieldTypePair)
            vouchersFields.Add(masterFields(0))
            ' The one-element field list gives the result column its type.
            Using vouchersDataTable As DataTable = DbAccess.ExecuteQueryTypeSql(Me.GetMasterFilePath(), vouchersSql, vouchersFields)
                ''エラーチェック
                Dim errorMessage As String = ErrorManager.GetError()
                If (errorMessage <> Nothing) Then
                    ErrorManager.SetError(errorMessage)
                    Return
                End If
                Dim vouchers As New List(Of String)
                ' Values are compared as strings, so an entered voucher matches only when its text
                ' equals the ToString of the stored value.
                For i As Integer = 0 To vouchersDataTable.Rows.Count - 1
                    vouchers.Add(vouchersDataTable.Rows(i)(0).ToString())
                Next

                '' 伝票を走査します。
                For Each receiveVoucherNo As String In Me._receiveVouchers
                    '' 伝票Noが含まれていない場合
                    If Not vouchers.Contains(receiveVoucherNo) Then
                        ''エラーを設定する
                        ErrorManager.SetError("受信できなかったリストがあります。")
                        Return
                    End If
                Next
            End Using
        Catch ex As Exception
            ErrorManager.SetError(ex.Message)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every "pkdat" row whose first master field is not one of the entered vouchers, then
    ''' runs CheckReceivedList. Unlike ReceiveListByRealTime, it shows any error to the user itself.
    ''' </summary>
    Public Sub DeleteUnnecessaryVoucher()

        '伝票確認が必要な場合
        If Me._disableVoucherNo = False Then
            '入力伝票がない場合
            If Me._receiveVouchers.Count <= 0 Then
                Return
            End If

            '' マスタ情報フィールドを取得します。
            Dim masterFields As FieldTypePair() = BtMasterCheckUtility.GetMasterFileFieldsInformation()

            ' An empty condition would turn the statement into an unfiltered DELETE of all rows;
            ' the early return above on an empty list keeps the condition filled.
            Dim deleteSqlCondition As String = String.Empty
            '' 受信した伝票が存在する場合
            If 0 <> Me._receiveVouchers.Count Then
                '' 受信した伝票Noに一致しない場合のWHERE句を生成します。
                Dim checkedVoucherCondition As String = GetTargetVouchersCondition(masterFields(0).Type, Me._receiveVouchers)
                ' For example, vouchers A1 and B2 give WHERE <first field> NOT IN (<A1>, <B2>).
                deleteSqlCondition = String.Format("WHERE {0} NOT IN ({1})", _
                                                   DbAccess.EncloseDoubleQuotations(masterFields(0).Field), _
                                                   checkedVoucherCondition)
            End If
            '' 削除SQLを生成します。
            Dim deleteSql As String = String.Format("DELETE FROM {0} {1}", _
                                                       DbAccess.EncloseDoubleQuotations("pkdat"), _
                                                       deleteSqlCondition)
            '' 削除SQLを実行します。
            DbAccess.ExecuteUpdateTypeSql(Me.GetMasterFilePath(), deleteSql, False)
            ' ExecuteUpdateTypeSql reports failure through ErrorManager, and an error here stops
            ' before the recheck.
            Dim errorMessage As String = ErrorManager.GetError()
            If (errorMessage <> Nothing) Then
                MessageUtility.ShowMessage(errorMessage)

                Return
            End If

            ' Confirms that each entered voucher is still present after the delete.
            Me.CheckReceivedList()
            errorMessage = ErrorManager.GetError()
            If (errorMessage <> Nothing) Then
                MessageUtility.ShowMessage(errorMessage)

                Return
            End If
        End If
    End Sub
#End Region
#End Region

#Region " privete関数 "

    '' 未完了のデータが存在するかを返します。
    Private Function HasUnfinishedData() As Boolean
        ' Counts "pkdat" rows where master field 5 minus field 6 minus field 7 is above zero, e.g.
        ' 10 - 4 - 3 = 3 counts and 10 - 6 - 4 = 0 does not. A missing table, a query error or an
        ' exception all return False, so callers must check ErrorManager to tell these apart.
        Try
            '' マスタファイルが存在しない場合
            If Not Me.HasValidMasterCheckFile Then
                Return (False)
            End If

            ''マスタフィールドを取得
            Dim masterFields As FieldTypePair() = BtMasterCheckUtility.GetMasterFileFieldsInformation()
            ''未作成のデータを抽出する条件を作成
            Dim unfinishedDataCondition As String = String.Format("WHERE 0 < ({0} - {1} - {2})", _
                                                              DbAccess.EncloseDoubleQuotations(masterFields(5).Field), _
                                                              DbAccess.EncloseDoubleQuotations(masterFields(6).Field), _
                                                              DbAccess.EncloseDoubleQuotations(masterFields(7).Field))

            ''カウントSQLを作成
            Dim countSql As String = String.Format("SELECT COUNT(*) FROM {0} {1}", _
                                                   DbAccess.EncloseDoubleQuotations("pkdat"), _
                                                   unfinishedDataCondition)
            ''取得フィールドを作成
            Dim countFields As New List(Of FieldTypePair)
            ' Declared as integer so the single COUNT(*) value comes back in the first row and
            ' column.
            countFields.Add(New FieldTypePair(COUNT_FIELD_NAME, "integer"))
            ''SQL実行
            Using countDataTable As DataTable = DbAccess.ExecuteQueryTypeSql(Me.GetMasterFilePath, countSql, countFields)
                ''エラーチェック
                Dim errorMessage As String = ErrorManager.GetError()
                If (errorMessage <> Nothing) Then
                    ErrorManager.SetError(errorMessage)
                    Return (False)
                End If
                ''結果を返す
                Dim count As Integer = Integer.Parse(countDataTable.Rows(0).Item(0).ToString(), System.Globalization.CultureInfo.InvariantCulture())
                Return (0 < count)
            End Using
        Catch ex As Exception
            ErrorManager.SetError(ex.Message)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' User master info takes precedence and returns the real-time master path. Otherwise the
    ''' storage folder is combined with MasterFileName, and an empty name gives an empty path.
    ''' </summary>
    Private Function GetMasterFilePath() As String
        '' マスタ一覧の設定がない場合
        If (IsNothing(Me._userMasterDataInfo)) Then
            If String.IsNullOrEmpty(Me._masterFileName) Then
                Return String.Empty
            End If

            '' リスト受信先を返します。
            Return (System.IO.Path.Combine(PathUtility.StorageTypeToWindowsPath(Me._storageDestination), Me._masterFileName))
        End If
        Return BtMasterCheckUtility.GetRealTimeMasterFilePath()
    End Function

    ''' <summary>
    ''' Nothing returns early and keeps the earlier path, table and voucher field.
    ''' </summary>
    Private Sub SetDataTableInfo(ByVal dataFormatControl As BtDataFormatControl)
        '' デフォルト枠の情報が存在しない場合
        If IsNothing(dataFormatControl) Then
            Return
        End If

        '' デフォルト枠の情報を設定します。
        Me._pathDataFile = dataFormatControl.PathWindowsLogDataBase
        Me._dataTableName = dataFormatControl.TableName

        '' データ内の項目位置が入力されている場合
        If (0 <= Me._logVoucherColumnNumber) AndAlso (Me._logVoucherColumnNumber < dataFormatControl.Count) Then
            '' データ内のフィールド名を設定します。(見積No)
            Me._logVoucherFieldName = dataFormatControl.GetLogItem(Me._logVoucherColumnNumber).TableItemName
            '' データ内のフィールド型を設定します。(見積No)
            Me._logVoucherFieldType = dataFormatControl.GetLogItem(Me._logVoucherColumnNumber).TableItemTypes
        Else
            '' 何れかが無効な値の場合       
            '' データ内のフィールド名を初期化します。 (見積No)
            Me._logVoucherFieldName = String.Empty

            '' データ内のフィールド型を初期化します。(見積No)
            Me._logVoucherFieldType = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Input is dropped silently when voucher numbers are disabled or the number is already listed;
    ''' when the list is full, a message shows the limit.
    ''' </summary>
    Private Sub AddVoucher(ByVal voucherNo As String)
        '' 伝票確認を行わない場合
        If Me._disableVoucherNo Then
            Return
        End If
        '' 伝票Noが存在する場合
        If Me._receiveVouchers.Contains(voucherNo) Then
            Return
        End If

        '' 伝票の最大件数を超える場合
        If MAX_VOUCHERS_COUNT <= Me._receiveVouchers.Count Then
            MessageUtility.ShowMessage(String.Format("登録できる最大件数は{0}です。", MAX_VOUCHERS_COUNT.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            Return
        End If

        '' 伝票を追加します。
        Me._receiveVouchers.Insert(0, voucherNo)

        '' 伝票の一覧を更新します。
        Me.UpdateVoucherListTableView()

    End Sub

    ''' <summary>
    ''' Empties the list and redraws the table; master data is not touched.
    ''' </summary>
    Private Sub ClearVoucher()
        '' 伝票を削除します。
        Me._receiveVouchers.Clear()

        '' 伝票の一覧を更新します。
        Me.UpdateVoucherListTableView()

    End Sub

    ''' <summary>
    ''' Rebuilds a one-column string table from the list each time and hands it to the view, so the
    ''' view always mirrors _receiveVouchers in order.
    ''' </summary>
    Private Sub UpdateVoucherListTableView()
        '' 伝票一覧表示が設定されていない場合
        If IsNothing(Me._voucherListTableView) Then
            Return
        End If

        '' 伝票一覧表示を生成します。
        Dim dataSource As New DataTable
        dataSource.Columns.Add()

        '' データ型を設定します。
        For i As Integer = 0 To dataSource.Columns.Count - 1 Step 1
            dataSource.Columns(i).DataType = GetType(String)
        Next

        '' 伝票No一覧を走査します。
        For Each voucherNo As String In Me._receiveVouchers
            dataSource.Rows.Add(New Object() {voucherNo})
        Next

        '' 伝票一覧を設定します。
        Me._voucherListTableView.OriginalDataSource = dataSource
        Me._voucherListTableView.UpdateData(True)
    End Sub
#End Region

#Region " イベントハンドラ "
    ''' <summary>
    ''' 伝票Noを入力します。
    ''' </summary>
    Private Sub _inputVoucherTextBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs)

        '' 伝票を追加します。
        Me.AddVoucher(Me._inputVoucherTextBox.GetLogData(0))

    End Sub

    ''' <summary>
    ''' クリアボタンを押下します。
    ''' </summary>
    Private Sub _clearButton_DataInput(ByVal sender As Object, ByVal e As System.EventArgs)

        '' 伝票を削除します。
        Me.ClearVoucher()

    End Sub
#End Region

End Class
