''' <summary>
''' マスタチェックデータツールコントロールのクラスです。
''' </summary>
Public Class BtMasterCheckControl
    Inherits System.ComponentModel.Component
    Implements IMasterCheckDataOwnerControl
#Region " メンバー定数 "
    ''' <summary>
    ''' 処理済み件数/未処理件数表示ラベルの書式文字列
    ''' </summary>
    Private Const PROGRESS_LABEL_FORMAT As String = "{0}/{1}"
#End Region ' メンバー定数

#Region " メンバー変数 "
#Region " フィールド変数 "
    ' ログデータフォーマットコントロール
    Private _btDataFormatControl As BtDataFormatControl

    ' 現在の作業No.
    Private _currentVoucher As String = String.Empty

    ''' <summary>
    ''' Number of entries in _remainingOfItems whose remaining quantity is above zero.
    ''' UpdateTotalRemainingOfItems recounts it after each successful load, and ResetVoucherInfo
    ''' sets it to zero. The progress label derives the processed count as the list size minus this
    ''' value.
    ''' </summary>
    Private _incompleteItemsCount As Integer

    ''' <summary>
    ''' Four key slots, one per item-key input. UpdateCurrentItemInfo fills them by copying the
    ''' entered keys, and ResetItemInfo resets them to empty strings. Slots at or beyond
    ''' ItemKeysCount stay empty, so the array compares equal to the four-slot keys stored in
    ''' _remainingOfItems.
    ''' </summary>
    Private ReadOnly _currentItemKeys(3) As String
    ''' <summary>
    ''' One entry per master key combination of the current voucher, in master ROWID order. Each key
    ''' array always has four slots, padded with empty strings. The value is the remaining quantity,
    ''' which can be zero or negative. The sequence check in UpdateCurrentItemInfo depends on this
    ''' order.
    ''' </summary>
    Private ReadOnly _remainingOfItems As New List(Of KeyValuePair(Of String(), Integer))

    ''' <summary>
    ''' Remaining quantity for _currentItemKeys, taken from _remainingOfItems by GetRemaining. It is
    ''' zero when no item is selected or the keys are not found.
    ''' </summary>
    Private _currentItemRemaining As Integer

    ''' <summary>
    ''' Cached log-table column names for the voucher, item keys and quantity. It stays Nothing
    ''' until UpdateDataTableFieldNameInfo finds every required binding. Most SQL builders try to
    ''' load it lazily and return an empty string if it is still Nothing.
    ''' </summary>
    Private _dataTableFieldNameInfo As DataTableFieldNameInformation

    ' 翻訳処理が存在する場合に作業No.入力チェックイベントが発生してしまうため、作業No.入力チェックの制御用にアイテムNo.最終項目のリセットが開始されているか示すフラグ
    Private _isVoucherResetting As Boolean = False
#End Region  ' フィールド変数

#Region " メンバーコンポーネント "
    ' 名称
    Private _name As String = String.Empty
    '　マスター・品名ファイル名称
    Private _masterFileName As String = String.Empty
    '　保存先
    Private _storageDestination As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1
    '　アイテムNo数
    Private _itemKeysCount As Integer = 1
    ' 作業No.情報取得コントロール
    Private WithEvents _inputVoucher As BtTextBox = Nothing
    ' アイテムNo.情報コントロール
    Private ReadOnly _inputItemKeys(3) As BtTextBox
    ' 数量入力ツール
    Private WithEvents _inputQuantityTool As IBtInputControl = Nothing
    ' 残りラベル情報
    Private _remainingLabelSettings As BtLabel = Nothing
    ' 済/未処理ラベル情報
    Private _processedItemLabelSettings As BtLabel = Nothing
    ' 順次入力チェック
    Private _isSequence As Boolean = False
    ' 照合実施
    Private _isEnableReconciliation As Boolean = False
    ' 完了データクリア
    Private _isClearCompleteState As Boolean = False
#End Region ' メンバーコンポーネント

#Region " リスト部品変数 "
    ' 作業No.紐付けログフィールド項目番号
    Private _logVoucherColumnNumber As Integer = Integer.MinValue
    ' アイテムNo.～付加情報紐付けログフィールド項目番号
    Private ReadOnly _logItemKeysColumnNumbers(3) As Integer
    ' 数量紐付けログフィールド項目番号
    Private _logQuantityColumnNumber As Integer = Integer.MinValue
    ' 再実行時の対応
    Private _restartMode As App.Enums.RestartMode = App.Enums.RestartMode.ContinueInput
    ' 再実行時の選択項目に表示されるメッセージ
    Private _restartOperationsMessage As String = String.Empty
    ' 作業No.転記時抽出設定
    Private _voucherExtraction As New ExtractionSettings
    ' アイテムNo.～付加情報転記時抽出設定
    Private ReadOnly _itemKeysExtraction(3) As ExtractionSettings
    ' アイテム探索済フラグ
    Private _isItemSearched As Boolean = False

#End Region ' リスト部品変数

#Region " マスタデータ情報 "
    ' マスタデータ取得先
    Private _referenceSource As App.Enums.DataLocation = App.Enums.DataLocation.Local
    ' リアルタイム照会用の登録データ情報
    Private _userMasterDataInfo As UserMasterDataInformation = Nothing
#End Region ' マスタデータ情報

#Region " データバインド用メンバプロパティ変数 "
    ' 通信エラー時の動作
    Private _communicationErrorDisplayMode As App.Enums.CommunicationErrorDisplayMode = _
            App.Enums.CommunicationErrorDisplayMode.TerminalSetting
#End Region  ' データバインド用メンバプロパティ変数
#End Region ' メンバー変数

#Region " メンバープロパティ "
    ''' <summary>
    ''' フォーマットコントロールを取得します。(読み取り専用)
    ''' </summary>
    Public ReadOnly Property DataFormatControl() As BtDataFormatControl
        Get
            Return _btDataFormatControl
        End Get
    End Property

    ''' <summary>
    ''' 現在の作業No.を取得します。(読み取り専用)
    ''' </summary>
    Public ReadOnly Property CurrentVoucher() As String
        Get
            ' Set only at the end of a successful UpdateTotalRemainingOfItems or reset by
            ' ResetVoucherInfo, so it can differ from the text currently typed in the voucher box.
            Return _currentVoucher
        End Get
    End Property

    ''' <summary>
    ''' 未処理アイテム数を取得します。(読み取り専用)
    ''' </summary>
    Public ReadOnly Property IncompleteItemsCount() As Integer
        Get
            ' Computed from the last load of _remainingOfItems, not queried live.
            Return _incompleteItemsCount
        End Get
    End Property

    ''' <summary>
    ''' 現在のアイテムNo.の残数を取得します。(読み取り専用)
    ''' </summary>
    Public ReadOnly Property CurrentItemRemaining() As Integer
        Get
            ' Zero while no item lookup has succeeded since the last ResetItemInfo.
            Return _currentItemRemaining
        End Get
    End Property

#Region " メンバーコンポーネント "
    ''' <summary>
    ''' データ名称を取得または設定します。
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' マスターデータ（管理ファイル名）を取得または設定します。
    ''' </summary>
    Public Property MasterFileName() As String
        Get
            Return _masterFileName
        End Get
        Set(ByVal value As String)
            _masterFileName = value
        End Set
    End Property

    ''' <summary>
    ''' マスターデータファイルの保存先を取得または設定します。
    ''' </summary>
    Public Property StorageDestination() As App.Enums.StorageDestination
        Get
            Return _storageDestination
        End Get
        Set(ByVal value As App.Enums.StorageDestination)
            _storageDestination = value
        End Set
    End Property

    ''' <summary>
    ''' アイテムNo数を取得または設定します。
    ''' </summary>
    Public Property ItemKeysCount() As Integer
        Get
            ' Used as the loop bound for every key column in the SQL builders and key arrays. Only
            ' slots 0 to ItemKeysCount-1 take part in matching.
            Return _itemKeysCount
        End Get
        Set(ByVal value As Integer)
            ' 0以下の設定は最小値である1に変換する
            _itemKeysCount = System.Math.Max(1, value)

            ' アイテムNo.最終項目がリセットされた時点で完了データクリア、アイテムNo.更新、
            ' 再転記処理を行うため、アイテムNo.最終項目にはリセットイベントハンドラを定義し直す
            Dim index As Integer

            ' Handlers are removed from every assigned slot first, so that exactly one box carries
            ' them after the re-attach below.
            For index = 0 To 3
                If Not IsNothing(_inputItemKeys(index)) Then
                    RemoveHandler _inputItemKeys(index).AfterReset, _
                        AddressOf _inputLastItemKeys_AfterReset
                    RemoveHandler _inputItemKeys(index).DataInput, AddressOf _inputLastItemKeys_DataInput
                End If
            Next

            ' GetLastItemKeyInput chooses among all assigned slots by TabIndex without looking at
            ' ItemKeysCount. Changing the count alone therefore re-attaches to the same box as
            ' before.
            Dim lastInput As BtTextBox = GetLastItemKeyInput()

            ' With no item boxes assigned, the handlers stay detached until the indexer assigns
            ' one.
            If Not IsNothing(lastInput) Then
                AddHandler lastInput.AfterReset, _
                    AddressOf _inputLastItemKeys_AfterReset
                AddHandler lastInput.DataInput, AddressOf _inputLastItemKeys_DataInput
            End If
        End Set
    End Property

    ''' <summary>
    ''' 作業No.入力を取得または設定します。
    ''' </summary>
    Public Property InputVoucher() As BtTextBox
        Get
            ' The field is declared WithEvents, but its events are wired by hand in the setter
            ' below.
            Return _inputVoucher
        End Get
        Set(ByVal value As BtTextBox)
            ' イベントハンドラは破棄する
            If Not IsNothing(_inputVoucher) Then
                ' Detaching before the swap means the previous box no longer triggers voucher
                ' resets or lookups on this control.
                RemoveHandler _inputVoucher.AfterReset, _
                    AddressOf _inputVoucher_AfterReset

                RemoveHandler _inputVoucher.DataInput, _
                    AddressOf _inputVoucher_DataInput
            End If

            ' A Nothing value is allowed. From then on every SQL builder and
            ' UpdateCurrentVoucherInfo treat the job as having no voucher input, leave out the
            ' voucher column and work on the whole master.
            _inputVoucher = value

            ' イベントハンドラを定義する
            If Not IsNothing(_inputVoucher) Then
                ' After a reset of the voucher box, ResetVoucherInfo clears the item state. After
                ' data entry, _inputVoucher_DataInput loads the remaining quantities for the
                ' entered voucher.
                AddHandler _inputVoucher.AfterReset, _
                    AddressOf _inputVoucher_AfterReset

                AddHandler _inputVoucher.DataInput, _
                    AddressOf _inputVoucher_DataInput
            End If
        End Set
    End Property

    ''' <summary>
    ''' アイテムNo.コントロールを取得または設定します。
    ''' </summary>
    ''' <param name="index">インデックスを指定します。</param>
    Default Public Property InputItemKeys(ByVal index As Integer) As BtTextBox
        Get
            ' Valid indices are 0 to 3. No bounds check is made beyond the array's own check.
            Return _inputItemKeys(index)
        End Get
        Set(ByVal value As BtTextBox)
            ' アイテムNo.最終項目がリセットされた時点で完了データクリア、アイテムNo.更新、
            ' 再転記処理を行うため、アイテムNo.最終項目にはリセットイベントハンドラを定義し直す
            ' ※ このタイミングで付加情報にイベントハンドラを定義し直す必要は無い
            Dim i As Integer

            ' Every slot is cleared of the last-item handlers, not only the one being replaced,
            ' because assigning a box can change which slot has the highest TabIndex.
            For i = 0 To 3
                If Not IsNothing(_inputItemKeys(i)) Then
                    RemoveHandler _inputItemKeys(i).AfterReset, _
                        AddressOf _inputLastItemKeys_AfterReset
                    RemoveHandler _inputItemKeys(i).DataInput, AddressOf _inputLastItemKeys_DataInput
                End If
            Next

            ' Assigning Nothing empties the slot. The handler search below then skips that slot.
            _inputItemKeys(index) = value

            Dim lastInput As BtTextBox = GetLastItemKeyInput()

            ' The handlers go to the last box by TabIndex, whichever box was just assigned.
            If Not IsNothing(lastInput) Then
                AddHandler lastInput.AfterReset, _
                    AddressOf _inputLastItemKeys_AfterReset
                AddHandler lastInput.DataInput, AddressOf _inputLastItemKeys_DataInput
            End If
        End Set
    End Property

    ''' <summary>
    ''' 数量入力ツールを取得または設定します。
    ''' </summary>
    Public Property InputQuantityTool() As IBtInputControl
        Get
            ' Any IBtInputControl may be stored. Only BtTextBox tools get the input check, while
            ' GetInputQuantity can also read a BtLabel.
            Return _inputQuantityTool
        End Get
        Set(ByVal value As IBtInputControl)
            ' イベントハンドラは破棄する
            Dim oldTextBox As BtTextBox = TryCast(_inputQuantityTool, BtTextBox)
            ' TryCast yields Nothing for non-textbox tools, so those tools never had a handler to
            ' remove.
            If Not oldTextBox Is Nothing Then
                RemoveHandler oldTextBox.DataInputCheck, _
                    AddressOf _inputQuantityTool_DataInputCheck
            End If

            _inputQuantityTool = value

            ' イベントハンドラを定義する
            Dim newTextBox As BtTextBox = TryCast(_inputQuantityTool, BtTextBox)
            If Not newTextBox Is Nothing Then
                ' On data-input check, the quantity must parse through GetInputQuantity. Otherwise
                ' the entry is marked failed.
                AddHandler newTextBox.DataInputCheck, _
                    AddressOf _inputQuantityTool_DataInputCheck
            End If
        End Set
    End Property

    ''' <summary>
    ''' 残りラベル情報を取得または設定します。
    ''' </summary>
    Public Property RemainingLabelSettings() As BtLabel
        Get
            Return _remainingLabelSettings
        End Get
        Set(ByVal value As BtLabel)
            ' コントロールに属していた情報の場合、属性情報を更新
            If Not IsNothing(_remainingLabelSettings) Then
                ' The outgoing label is marked as no longer belonging to this control before the
                ' reference is dropped.
                _remainingLabelSettings.IsPartOfControl = False
            End If

            _remainingLabelSettings = value

            ' コントロールに属している情報の場合、属性情報を更新
            If Not IsNothing(_remainingLabelSettings) Then
                ' UpdateRemainingLabel writes _currentItemRemaining into this label's Text
                ' whenever the item state changes.
                _remainingLabelSettings.IsPartOfControl = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' 処理済み件数/未処理件数ラベル情報を取得または設定します。
    ''' </summary>
    Public Property ProcessedItemLabelSettings() As BtLabel
        Get
            Return _processedItemLabelSettings
        End Get
        Set(ByVal value As BtLabel)
            ' コントロールに属していた情報の場合、属性情報を更新
            If Not IsNothing(_processedItemLabelSettings) Then
                ' Same ownership hand-over as for the remaining label.
                _processedItemLabelSettings.IsPartOfControl = False
            End If

            _processedItemLabelSettings = value

            ' コントロールに属している情報の場合、属性情報を更新
            If Not IsNothing(_processedItemLabelSettings) Then
                ' UpdateProgressOfItemsLabel writes "processed/total" here.
                _processedItemLabelSettings.IsPartOfControl = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' 順次入力チェックを取得または設定します。
    ''' </summary>
    Public Property IsSequence() As Boolean
        Get
            Return _isSequence
        End Get
        Set(ByVal value As Boolean)
            ' When True, UpdateCurrentItemInfo rejects a key whose list entry has no remaining
            ' quantity. It also rejects a key that comes after an earlier entry that still has
            ' some remaining.
            _isSequence = value
        End Set
    End Property

    ''' <summary>
    ''' 照合実施を取得または設定します。
    ''' </summary>
    Public Property IsEnableReconciliation() As Boolean
        Get
            Return _isEnableReconciliation
        End Get
        Set(ByVal value As Boolean)
            ' When True, a key whose remaining quantity is zero or below is reported as not
            ' existing.
            _isEnableReconciliation = value
        End Set
    End Property

    ''' <summary>
    ''' 完了データクリアを取得または設定します。
    ''' </summary>
    Public Property IsClearCompleteState() As Boolean
        Get
            Return _isClearCompleteState
        End Get
        Set(ByVal value As Boolean)
            _isClearCompleteState = value
        End Set
    End Property

#End Region ' メンバーコンポーネント

#Region " リスト部品変数 "

    ''' <summary>
    ''' 作業No.紐付けログフィールド項目番号を取得または設定します。
    ''' </summary>
    Public Property LogVoucherColumnNumber() As Integer
        Get
            ' Integer.MinValue marks the column as unbound. Any negative value makes
            ' CheckFlawedSettings and UpdateDataTableFieldNameInfo fail while a voucher box is
            ' assigned.
            Return _logVoucherColumnNumber
        End Get
        Set(ByVal value As Integer)
            _logVoucherColumnNumber = value
        End Set
    End Property

    ''' <summary>
    ''' アイテムNo.～付加情報紐付けログフィールド項目番号を取得または設定します。
    ''' </summary>
    Public Property LogItemKeysColumnNumbers(ByVal index As Integer) As Integer
        Get
            ' Index 0 is the item number and indices 1 to 3 are the additional-information fields,
            ' matching the labels used by CheckFlawedSettings. The constructor starts each one at
            ' Integer.MinValue.
            Return _logItemKeysColumnNumbers(index)
        End Get
        Set(ByVal value As Integer)
            _logItemKeysColumnNumbers(index) = value
        End Set
    End Property

    ''' <summary>
    ''' 数量紐付けログフィールド項目番号を取得または設定します。
    ''' </summary>
    Public Property LogQuantityColumnNumber() As Integer
        Get
            ' Must be non-negative for UpdateDataTableFieldNameInfo to succeed and for
            ' CheckInputAllKeys to name the quantity field in its message.
            Return _logQuantityColumnNumber
        End Get
        Set(ByVal value As Integer)
            _logQuantityColumnNumber = value
        End Set
    End Property

    ''' <summary>
    ''' 再実行時の対応を取得または設定します。
    ''' </summary>
    Public Property RestartMode() As App.Enums.RestartMode
        Get
            ' ConfirmRestart reads this value. ContinueInput skips every check and deletion.
            Return _restartMode
        End Get
        Set(ByVal value As App.Enums.RestartMode)
            _restartMode = value
        End Set
    End Property

    ''' <summary>
    ''' 再実行時の選択項目に表示されるメッセージを取得または設定します。
    ''' </summary>
    Public Property RestartOperationsMessage() As String
        Get
            ' Text of the Yes/No prompt in ConfirmRestart. Answering Yes keeps the existing data.
            Return _restartOperationsMessage
        End Get
        Set(ByVal value As String)
            _restartOperationsMessage = value
        End Set
    End Property

    ''' <summary>
    ''' 作業No.転記時抽出設定を取得または設定します。
    ''' </summary>
    Public Property VoucherExtraction() As ExtractionSettings
        Get
            Return _voucherExtraction
        End Get
        Set(ByVal value As ExtractionSettings)
            _voucherExtraction = value
        End Set
    End Property

    ''' <summary>
    ''' アイテムNo.～付加情報転記時抽出設定を取得または設定します。
    ''' </summary>
    Public Property ItemKeysExtraction(ByVal index As Integer) As ExtractionSettings
        Get
            Return _itemKeysExtraction(index)
        End Get
        Set(ByVal value As ExtractionSettings)
            _itemKeysExtraction(index) = value
        End Set
    End Property

#End Region ' リスト部品変数

#Region " マスタデータ情報 "
    ''' <summary>
    ''' データ参照先を取得または設定します
    ''' </summary>
    Public Property ReferenceSource() As App.Enums.DataLocation
        Get
            Return _referenceSource
        End Get
        Set(ByVal value As App.Enums.DataLocation)
            _referenceSource = value
        End Set
    End Property

    ''' <summary>
    ''' リアルタイム照会用の登録データ情報を取得または設定します
    ''' </summary>
    Public Property UserMasterDataInfo() As UserMasterDataInformation
        Get
            ' When not Nothing, GetMasterFilePath switches to the real-time master path, and
            ' voucher entry first fetches master data from the server.
            Return _userMasterDataInfo
        End Get
        Set(ByVal value As UserMasterDataInformation)
            _userMasterDataInfo = value
        End Set
    End Property
#End Region ' マスタデータ情報

#Region " データバインド用メンバープロパティ "

    ''' <summary>
    ''' 通信エラー時の動作を取得または設定します。
    ''' </summary>
    Public Property CommunicationErrorDisplayMode() As App.Enums.CommunicationErrorDisplayMode
        Get
            ' Passed through to BtMasterCheckUtility.UpdateMasterFileByRealTime.
            Return _communicationErrorDisplayMode
        End Get
        Set(ByVal value As App.Enums.CommunicationErrorDisplayMode)
            _communicationErrorDisplayMode = value
        End Set
    End Property

#End Region  ' データバインド用メンバプロパティ
#End Region ' メンバープロパティ

#Region " コンストラクタ "
    ''' <summary>
    ''' データツールコントロールを初期化します。
    ''' </summary>
    Public Sub New()
        ' The ReadOnly arrays are allocated with four Nothing slots. The loop below gives each
        ' slot a usable starting value.
        MyBase.New()

        Dim i As Integer

        For i = 0 To 3
            ' Empty strings rather than Nothing, so the Equals calls in IsEqualStringArray and
            ' CheckInputAllKeys do not meet a null element.
            _currentItemKeys(i) = String.Empty
            ' Starts every key binding as unbound until the designer or caller assigns a column.
            _logItemKeysColumnNumbers(i) = Integer.MinValue
            ' Goes through the indexer, which only stores the new object in the slot.
            Me.ItemKeysExtraction(i) = New ExtractionSettings
        Next
    End Sub
#End Region  ' コンストラクタ

#Region " 初期処理 "
    ''' <summary>
    ''' フォームが開かれた時に実施する初期化処理を行います。
    ''' </summary>
    Public Sub OnFormShown()
        ' Without a voucher box, the master is treated as one job. ResetVoucherInfo empties
        ' _currentVoucher, and UpdateCurrentVoucherInfo with that empty string then loads every
        ' master row, because the empty-voucher case is allowed when no box exists.
        If IsNothing(_inputVoucher) Then
            ' 作業No.入力項目が無い時は自動作成項目に対する操作として、
            ' 現在の作業No.の残りを取得する処理を実施する
            ResetVoucherInfo()
            ' _currentVoucher is empty at this point because ResetVoucherInfo has just cleared it.
            UpdateCurrentVoucherInfo(_currentVoucher)
        Else
            ' 作業No.入力項目がある時はリセットを実行して、
            ' 未処理件数を取得する処理を実施する
            _inputVoucher.Reset()
        End If

        ' 設定不備チェックを行う
        If Not CheckFlawedSettings() Then
            ' Only the message shown by CheckFlawedSettings has an effect here. The method ends
            ' either way.
            Return
        End If
    End Sub
#End Region  ' 初期処理

#Region " 再実行確認メソッド "
    ''' <summary>
    ''' 再実行を確認します。
    ''' </summary>
    ''' <returns>再実行を無効にする場合、Trueを返す。</returns>
    Public Function ConfirmRestart() As Boolean
        ' Returns True when nothing was cleared and False after a clear ran. ContinueInput returns
        ' True at once without opening the database.
        If Me._restartMode = App.Enums.RestartMode.ContinueInput Then
            Return True
        End If

        ' If the databases cannot be opened, restart handling is skipped and the data is left
        ' unchanged.
        If Not OpenDatabase() Then
            Return True
        End If

        ' ClearVoucher with no voucher box acts like ClearAll, because the log then has no voucher
        ' column to group by. There must be a master row joined to some log row, and also a master
        ' row that still has remaining quantity, before the prompt is shown.
        If Me._restartMode = App.Enums.RestartMode.ClearAll OrElse _
                (Me._restartMode = App.Enums.RestartMode.ClearVoucher AndAlso _
                IsNothing(_inputVoucher)) Then
            If Not ExistRelationData(String.Empty) Then
                Return True
            End If

            If Not ExistIncompleteData() Then
                Return True
            End If
        ElseIf Me._restartMode = App.Enums.RestartMode.ClearVoucher Then
            ' ClearVoucher looks for a voucher that still has remaining quantity and also has at
            ' least one logged row.
            If Not ExistHalfwayVouchers() Then
                Return True
            End If
        ElseIf Me._restartMode = App.Enums.RestartMode.ClearItem Then
            ' ClearItem looks for a key combination that has log rows and whose master remaining
            ' quantity is still above zero.
            If Not ExistHalfwayItem() Then
                Return True
            End If
        End If

        ' 再実行は可能であるがユーザーの再実行は実施しない確認を行う
        If MessageUtility.ShowMessage(_restartOperationsMessage, _
                       String.Empty, _
                       MessageBoxButtons.YesNo, _
                       MessageBoxIcon.None, _
                       MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            ' Yes keeps the logged data, and the result reports that no clear took place.
            Return True
        End If

        If Me._restartMode = App.Enums.RestartMode.ClearAll OrElse _
                (Me._restartMode = App.Enums.RestartMode.ClearVoucher AndAlso _
                IsNothing(_inputVoucher)) Then
            ' The clear used here mirrors the mode tests above, so the checked condition and the
            ' deleted scope agree.
            ClearAllData()
        ElseIf Me._restartMode = App.Enums.RestartMode.ClearVoucher Then
            ClearIncompleteVoucherData()
        ElseIf Me._restartMode = App.Enums.RestartMode.ClearItem Then
            ClearHalfwayItemData()
        End If

        ' False tells the caller that data was cleared.
        Return False
    End Function

    ''' <summary>
    ''' 完了してないデータ件数があればTrueを返します。
    ''' </summary>
    ''' <returns>完了してないデータ件数があればTrue</returns>
    Private Function ExistRelationData(ByVal voucher As String) As Boolean
        ' マスタ、ログを結合して、それぞれのデータ件数を取得する
        Dim resultFieldTypes As New List(Of FieldTypePair)
        ' The single result column is read only to count rows, so a text type is enough.
        resultFieldTypes.Add(New FieldTypePair("field1", "text"))

        ' 検索用のSQLを作成する
        Dim execSql As String = CreateExistRelationDataSql(voucher)
        ' An empty SQL string means the log column names could not be resolved. This counts as
        ' having no related data.
        If String.IsNullOrEmpty(execSql) Then
            Return False
        End If

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        ' The query layer reports failures through ErrorManager rather than by throwing, so the
        ' error is read right after the call.
        Using dt As DataTable = DbAccess.ExecuteQueryTypeSql(dataBaseFilePath, execSql, resultFieldTypes)
            Dim errorMessage As String = ErrorManager.GetError()
            If errorMessage <> Nothing Then
                MessageUtility.ShowMessage(errorMessage)
                Return False
            End If

            ' With LIMIT 1 the row count is either 0 or 1.
            If dt.Rows.Count = 0 Then
                Return False
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' マスタ、ログを結合して、それぞれのデータ件数を取得するSQLを作成します
    ''' </summary>
    ''' <returns>SQL</returns>
    Private Function CreateExistRelationDataSql(ByVal voucher As String) As String
        ' Lazily resolves the log column names. Without them, no join conditions can be written.
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()

            If IsNothing(_dataTableFieldNameInfo) Then
                Return String.Empty
            End If
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim sb As New System.Text.StringBuilder

        ' Builds an inner join through a comma list and WHERE. For example, with a voucher box and
        ' two keys, the result is SELECT MASTERTABLE.field1 FROM SUBDB."pkdat" AS MASTERTABLE ,
        ' "log" AS LOGTABLE WHERE voucher = voucher AND key0 = key0 AND key1 = key1 LIMIT 1.
        sb.Append("SELECT MASTERTABLE.field1")
        sb.Append(" FROM SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat") & " AS MASTERTABLE")
        sb.Append(" , " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName) & " AS LOGTABLE")
        sb.Append(" WHERE ")

        ' 作業No.を結合してデータ件数を取得する
        If existsVoucher Then
            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))

            ' The voucher filter is added only when a voucher box exists and the argument is
            ' non-empty. An empty argument matches any voucher.
            If Not String.IsNullOrEmpty(voucher) Then
                sb.Append(" AND MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
                sb.Append(" = " & DbAccess.FormatSqlValue("text", voucher))
            End If
        End If

        Dim i As Integer
        For i = 0 To _itemKeysCount - 1
            ' The first key condition gets no leading AND only when no voucher condition came
            ' before it.
            If existsVoucher Or i <> 0 Then
                sb.Append(" AND ")
            End If

            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field))
            sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(i)))
        Next

        ' Only existence matters, so the scan stops at the first match.
        sb.Append(" LIMIT 1")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' 未完了データ件数があればTrueを返します。
    ''' </summary>
    ''' <returns>未完了データ件数があればTrue</returns>
    Public Function ExistIncompleteData() As Boolean
        ' マスタ、ログを結合して、未完了データの件数、上記を出力時件数でグループ化して、
        ' 未完了データの件数を取得する
        Dim resultFieldTypes As New List(Of FieldTypePair)
        ' Same row-existence pattern as ExistRelationData, but over master rows whose remaining
        ' quantity is still above zero.
        resultFieldTypes.Add(New FieldTypePair("field1", "text"))

        ' 検索用のSQLを作成する
        Dim execSql As String = CreateExistIncompleteDataSql()
        ' An empty condition means the log exists but its column names could not be resolved.
        If String.IsNullOrEmpty(execSql) Then
            Return False
        End If

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        Using dt As DataTable = DbAccess.ExecuteQueryTypeSql(dataBaseFilePath, execSql, resultFieldTypes)
            Dim errorMessage As String = ErrorManager.GetError()
            If errorMessage <> Nothing Then
                MessageUtility.ShowMessage(errorMessage)
                Return False
            End If

            If dt.Rows.Count = 0 Then
                Return False
            End If
        End Using

        Return True
    End Function

    ''' <summary>
    ''' マスタ、ログを結合して、未完了データの件数、上記を出力時件数でグループ化して、
    ''' 未完了データの件数を取得するSQLを作成します
    ''' </summary>
    ''' <returns>SQL</returns>
    Private Function CreateExistIncompleteDataSql() As String

        ' マスタ、ログを結合してデータ取得条件を取得する
        Dim conditionSql As String = CreateExistIncompleteDataSqlCondition()
        ' The shared FROM/JOIN/WHERE tail is reused by CreateSelectIncompleteVouchersSql, so both
        ' queries use the same definition of incomplete.
        If String.IsNullOrEmpty(conditionSql) Then
            Return String.Empty
        End If

        Dim sb As New System.Text.StringBuilder

        sb.Append("SELECT MASTERTABLE.field1")
        ' 取得条件と繋がるSQLを次に作成
        sb.Append(conditionSql)
        ' 取得件数の制限を行う
        sb.Append(" LIMIT 1")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Finds a voucher that is both incomplete and already started. It lists the incomplete
    ''' vouchers, then calls ExistRelationData for each one and stops at the first voucher that has
    ''' log rows.
    ''' </summary>
    Private Function ExistHalfwayVouchers() As Boolean
        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim resultFieldTypes As New List(Of FieldTypePair)
        ' The voucher column pair from the master field list describes the single result column.
        resultFieldTypes.Add(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER))

        Dim s As String = CreateSelectIncompleteVouchersSql()
        If String.IsNullOrEmpty(s) Then
            Return False
        End If

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        ' Each row holds one distinct incomplete voucher.
        Using vouchers As DataTable = DbAccess.ExecuteQueryTypeSql(dataBaseFilePath, s, resultFieldTypes)
            Dim errorMessage As String = ErrorManager.GetError()

            If errorMessage <> Nothing Then
                MessageUtility.ShowMessage(errorMessage)
                Return False
            End If

            Dim i As Integer
            Dim voucher As String

            For i = 0 To vouchers.Rows.Count - 1
                voucher = vouchers.Rows(i).Item(0).ToString()

                ' Each call runs its own query, so the cost grows with the number of incomplete
                ' vouchers.
                If ExistRelationData(voucher) Then
                    Return True
                End If
            Next i
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Builds SELECT DISTINCT on the master voucher column over the incomplete-row condition. It
    ''' yields each incomplete voucher once.
    ''' </summary>
    Private Function CreateSelectIncompleteVouchersSql() As String
        ' マスタ、ログを結合してデータ取得条件を取得する
        Dim conditionSql As String = CreateExistIncompleteDataSqlCondition()
        If String.IsNullOrEmpty(conditionSql) Then
            Return String.Empty
        End If

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = _
            BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim sb As New System.Text.StringBuilder

        sb.Append("SELECT DISTINCT")
        ' No LIMIT here, because callers walk every voucher returned.
        sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
        ' 取得条件と繋がるSQLを次に作成
        sb.Append(conditionSql)

        Return sb.ToString
    End Function


    ''' <summary>
    ''' マスタ、ログを結合してデータ取得条件を取得します
    ''' </summary>
    ''' <returns>SQL条件</returns>
    Private Function CreateExistIncompleteDataSqlCondition() As String
        ' This method does not return early when the field info stays Nothing. It continues so
        ' that the no-log-table case can still be served from the master alone.
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = _
            BtMasterCheckUtility.GetMasterFileFieldsInformation()

        ' ログデータが存在するか示すフラグ
        Dim existsLogData As Boolean

        ' The log database path is the fixed base folder combined with the format control's
        ' DataBaseName. SetLogFormat must have run first.
        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        ' ログテーブルが存在するか確認する
        existsLogData = DbAccess.HasTable(dataBaseFilePath, _btDataFormatControl.TableName)

        ' ログデータが存在する場合、テーブルフィールド名称情報は取得できている必要がある
        If existsLogData AndAlso IsNothing(_dataTableFieldNameInfo) Then
            ' The log table exists but its bindings are incomplete, so no join can be built.
            Return String.Empty
        End If

        Dim sb As New System.Text.StringBuilder

        ' Without a log table the condition compares master counts only. For example, order 10,
        ' processed 3 and sent 2 leave 5, so the row is incomplete.
        sb.Append(" FROM SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat") & " AS MASTERTABLE")

        ' ログテーブルが無い場合、マスターデータのみとして、SQLを返す
        If existsLogData Then
            ' A LEFT OUTER JOIN keeps master rows with no log rows. Their missing quantity becomes
            ' 0 through IFNULL below.
            sb.Append(" LEFT OUTER JOIN ")
            ' The subquery sums log quantities per voucher and key combination, so each master row
            ' joins at most one aggregated row.
            sb.Append("(SELECT ")

            ' 作業No.が存在するか否か
            If existsVoucher Then
                sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
            End If

            Dim i As Integer
            For i = 0 To _itemKeysCount - 1
                If existsVoucher Or i <> 0 Then
                    sb.Append(" ,")
                End If

                sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(i)))
            Next

            sb.Append(" ,SUM(" & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.QuantityFieldName) & ") AS Quantity")
            sb.Append(" FROM " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName))
            sb.Append(" GROUP BY ")

            ' 作業No.が存在するか否か
            If existsVoucher Then
                sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
            End If

            Dim j As Integer
            For j = 0 To _itemKeysCount - 1
                If existsVoucher Or j <> 0 Then
                    sb.Append(" ,")
                End If

                sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(j)))
            Next

            sb.Append(") AS LOGTABLE")
            sb.Append(" ON")

            ' 作業No.が存在するか否か
            If existsVoucher Then
                sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
                sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
            End If

            Dim k As Integer

            For k = 0 To _itemKeysCount - 1
                If existsVoucher Or k <> 0 Then
                    sb.Append(" AND")
                End If

                sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                    BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(k)).Field))
                sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(k)))
            Next
        End If

        ' Remaining quantity is order minus processed minus sent minus logged. With order 10,
        ' processed 3, sent 2 and logged 4 the result is 1, and the row counts as incomplete.
        ' Logged 5 gives 0, and the row does not count.
        sb.Append(" WHERE 0 < (MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.ORDERCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.PROCESSEDCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-IFNULL(LOGTABLE.Quantity, 0)")
        sb.Append(")")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' True when at least one item is partway done: it has log rows and master remaining quantity
    ''' above zero.
    ''' </summary>
    Public Function ExistHalfwayItem() As Boolean
        Dim resultFieldTypes As New List(Of FieldTypePair)
        resultFieldTypes.Add(New FieldTypePair("field1", "text"))

        ' 検索用のSQLを作成する
        Dim execSql As String = CreateExistHalfwayItemSql()
        ' An empty SQL string means the log bindings are missing, which is reported as no halfway
        ' item.
        If String.IsNullOrEmpty(execSql) Then
            Return False
        End If

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        Using dt As DataTable = DbAccess.ExecuteQueryTypeSql(dataBaseFilePath, execSql, resultFieldTypes)
            Dim errorMessage As String = ErrorManager.GetError()
            If errorMessage <> Nothing Then
                MessageUtility.ShowMessage(errorMessage)
                Return False
            End If

            If dt.Rows.Count = 0 Then
                Return False
            End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Shares its condition with no other builder. CreateDeleteHalfwayItemsSql repeats the same
    ''' logic in its own nested form.
    ''' </summary>
    Private Function CreateExistHalfwayItemSql() As String
        ' マスタ、ログを結合して途中データの件数を取得する
        ' 呼び出しSQL作成
        Dim conditionSql As String = CreateSelectHalfwayItemSqlCondition()
        If String.IsNullOrEmpty(conditionSql) Then
            Return String.Empty
        End If

        Dim sb As New System.Text.StringBuilder
        sb.Append("SELECT MASTERTABLE.field1")
        ' 取得条件と繋がるSQLを次に作成
        sb.Append(conditionSql)
        ' 取得件数の制限を行う
        sb.Append(" LIMIT 1")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Unlike the incomplete condition, this one requires the log bindings. Its inner join needs
    ''' log columns.
    ''' </summary>
    Private Function CreateSelectHalfwayItemSqlCondition() As String
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()
            If IsNothing(_dataTableFieldNameInfo) Then
                Return String.Empty
            End If
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = _
            BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim sb As New System.Text.StringBuilder
        ' The comma join with the aggregated log subquery is an inner join, so only master rows
        ' with logged quantity can match.
        sb.Append(" FROM SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat") & " AS MASTERTABLE")
        sb.Append(" ,(SELECT ")

        ' 作業No.が存在するか否か
        If existsVoucher Then
            sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            If existsVoucher Or i <> 0 Then
                sb.Append(" ,")
            End If

            sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(i)))
        Next

        sb.Append(" ,SUM(" & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.QuantityFieldName) & ") AS Quantity")
        sb.Append(" FROM " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName))
        sb.Append(" GROUP BY ")

        ' 作業No.が存在するか否か
        If existsVoucher Then
            sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim j As Integer
        For j = 0 To _itemKeysCount - 1
            If existsVoucher Or j <> 0 Then
                sb.Append(" ,")
            End If

            sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(j)))
        Next

        sb.Append(") AS LOGTABLE")
        sb.Append(" WHERE ")

        ' 作業No.が存在するか否か
        If existsVoucher Then
            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim k As Integer
        For k = 0 To _itemKeysCount - 1
            If existsVoucher Or k <> 0 Then
                sb.Append(" AND")
            End If

            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(k)).Field))
            sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(k)))
        Next

        ' Keeps key combinations that are started but not finished. For example, order 5 with 2
        ' logged leaves 3, so the row matches. With 5 logged it leaves 0, and the row is excluded.
        sb.Append(" AND 0 < (MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.ORDERCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.PROCESSEDCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-IFNULL(LOGTABLE.Quantity, 0)")
        sb.Append(")")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' マスタ、ログを結合して条件を満たす行IDを取得してから行を削除するSQLを作成します。
    ''' </summary>
    ''' <returns>SQL</returns>
    Private Function CreateDeleteHalfwayItemsSql() As String
        ' Deletes individual log rows through the log table's "id" column. The log table must have
        ' such a column.
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()

            If IsNothing(_dataTableFieldNameInfo) Then
                Return String.Empty
            End If
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = _
            BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim sb As New System.Text.StringBuilder

        ' The nesting is built in three layers. SUMDATA sums logged quantity per key combination.
        ' TARGET keeps the combinations whose master remaining quantity is still above zero. The
        ' outer DELETE removes every log row whose keys match a TARGET row.
        sb.Append("DELETE FROM " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName))
        sb.Append(" WHERE ""id"" IN")
        sb.Append(" (SELECT LOGTABLE.id")
        sb.Append(" FROM " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName) & " AS LOGTABLE")
        sb.Append(" ,(SELECT ")

        ' TARGET's columns come from SUMDATA, so the outer match below can refer to them by the
        ' log column names.
        If existsVoucher Then
            sb.Append("SUMDATA." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim i As Integer
        For i = 0 To _itemKeysCount - 1
            If existsVoucher Or i <> 0 Then
                sb.Append(" ,")
            End If

            sb.Append("SUMDATA." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(i)))
        Next

        sb.Append(" FROM SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat") & " AS MASTERTABLE")
        sb.Append(" ,(SELECT ")

        ' 作業No.が存在するか否か
        If existsVoucher Then
            sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim j As Integer
        For j = 0 To _itemKeysCount - 1
            If existsVoucher Or j <> 0 Then
                sb.Append(" ,")
            End If

            sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(j)))
        Next

        sb.Append(" ,SUM(" & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.QuantityFieldName) & ") AS Quantity")
        sb.Append(" FROM " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName))
        sb.Append(" GROUP BY ")

        ' 作業No.が存在するか否か
        If existsVoucher Then
            sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim k As Integer

        For k = 0 To _itemKeysCount - 1
            If existsVoucher Or k <> 0 Then
                sb.Append(" ,")
            End If

            sb.Append(DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(k)))
        Next

        sb.Append(") AS SUMDATA")
        sb.Append(" WHERE")

        ' 作業No.が存在するか否か
        If existsVoucher Then
            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = SUMDATA." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim m As Integer

        For m = 0 To _itemKeysCount - 1
            If existsVoucher Or m <> 0 Then
                sb.Append(" AND")
            End If

            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(m)).Field))
            sb.Append(" = SUMDATA." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(m)))
        Next

        ' Log rows of items whose remaining quantity has reached zero or below are not selected
        ' and stay in the log.
        sb.Append(" AND 0 < (MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.ORDERCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.PROCESSEDCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-IFNULL(SUMDATA.Quantity, 0)")
        sb.Append(")) AS TARGET")
        sb.Append(" WHERE")

        ' The outer match compares log rows with TARGET on the same voucher and key columns used
        ' for grouping.
        If existsVoucher Then
            sb.Append(" LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
            sb.Append(" = TARGET." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim n As Integer
        For n = 0 To _itemKeysCount - 1
            If existsVoucher Or n <> 0 Then
                sb.Append(" AND")
            End If

            sb.Append(" LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(n)))
            sb.Append(" = TARGET." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(n)))
        Next

        sb.Append(")")

        Return sb.ToString()
    End Function
#End Region  ' 再実行確認メソッド

#Region " 削除処理 "
    ''' <summary>
    ''' 全てのデータを削除します。
    ''' </summary>
    Private Sub ClearAllData()
        ' The connection is opened before the delete so the attached master and the log database
        ' are both available.
        If Not OpenDatabase() Then
            Return
        End If

        ' An empty voucher leaves out the WHERE clause, so every row of the log table is deleted.
        Dim execSql As String = CreateDeleteJobDataSql(String.Empty)

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        ' The third argument is passed as False to the update call. Failures are read from
        ' ErrorManager right after it.
        DbAccess.ExecuteUpdateTypeSql(dataBaseFilePath, execSql, False)

        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            Return
        End If
        ' With a voucher box present, an empty voucher makes UpdateCurrentVoucherInfo return False
        ' without querying. In that case only the box-less setup reloads the totals.
        UpdateCurrentVoucherInfo(String.Empty)
    End Sub

    ''' <summary>
    ''' 未完了データを削除します。
    ''' </summary>
    Private Sub ClearIncompleteVoucherData()
        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = _
            BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim resultFieldTypes As New List(Of FieldTypePair)
        ' The result column is described with a text type under the master voucher field name.
        resultFieldTypes.Add(New FieldTypePair(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field, "text"))

        ' The incomplete vouchers are computed before any delete. Log rows of completed vouchers
        ' are therefore never removed here.
        Dim s As String = CreateSelectIncompleteVouchersSql()
        If String.IsNullOrEmpty(s) Then
            Return
        End If

        If Not OpenDatabase() Then
            Return
        End If

        Dim dataBaseFilePath As String = _
           PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        Using vouchers As DataTable = DbAccess.ExecuteQueryTypeSql(dataBaseFilePath, s, resultFieldTypes)
            Dim errorMessage As String = ErrorManager.GetError()
            If errorMessage <> Nothing Then
                MessageUtility.ShowMessage(errorMessage)
                Return
            End If

            Dim execSql As String
            Dim i As Integer
            Dim voucher As String

            ' Vouchers are deleted one by one. The first failure stops the loop and leaves the
            ' remaining vouchers untouched.
            For i = 0 To vouchers.Rows.Count - 1
                voucher = vouchers.Rows(i).Item(0).ToString()

                execSql = CreateDeleteJobDataSql(voucher)

                DbAccess.ExecuteUpdateTypeSql(dataBaseFilePath, execSql, False)

                errorMessage = ErrorManager.GetError()
                If errorMessage <> Nothing Then
                    MessageUtility.ShowMessage(errorMessage)
                    Return
                End If
            Next i
        End Using
        ' Refreshes the displayed state only when every voucher was deleted without error.
        UpdateCurrentVoucherInfo(String.Empty)
    End Sub

    ''' <summary>
    ''' 途中アイテムデータを削除します。
    ''' </summary>
    Private Sub ClearHalfwayItemData()
        ' The SQL is built before opening the database. Building it already needs the log bindings
        ' and may open the database on its own.
        Dim execSql As String = CreateDeleteHalfwayItemsSql()
        If String.IsNullOrEmpty(execSql) Then
            Return
        End If

        If Not OpenDatabase() Then
            Return
        End If

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        ' Removes only the log rows of halfway items. The master counts are not changed.
        DbAccess.ExecuteUpdateTypeSql(dataBaseFilePath, execSql, False)

        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            Return
        End If
        ' Reloading with an empty voucher succeeds only when no voucher box exists.
        UpdateCurrentVoucherInfo(String.Empty)
    End Sub
#End Region  ' 削除処理

#Region " メンバーコントロール参照設定メソッド "
    ''' <summary>
    ''' 参照するログフォーマットコントロールを設定します。
    ''' </summary>
    ''' <param name="btDataFormatControl">ログフォーマットコントロール。</param>
    Public Sub SetLogFormat(ByVal btDataFormatControl As BtDataFormatControl)
        ' Almost every database method reads DataBaseName or TableName from this control, so it
        ' must be set before OnFormShown or any query.
        _btDataFormatControl = btDataFormatControl
    End Sub
#End Region  ' メンバーコントロール参照設定メソッド

#Region " 終了処理 "
    ''' <summary>
    ''' マスタチェックデータを閉じます。
    ''' </summary>
    Public Sub CloseMasterCheckData() Implements IMasterCheckDataOwnerControl.CloseMasterCheckData
        ' マスタファイルが無いなら、クローズする必要無し
        Dim masterFilePath As String = GetMasterFilePath()
        ' An empty path means there is no master file name and no real-time setting.
        If String.IsNullOrEmpty(masterFilePath) Then
            Return
        End If

        ' Skipped when no master file path is available.
        DbAccess.Close(masterFilePath)
    End Sub
#End Region  '  終了処理

#Region " 処理状況データ更新メソッド "

    ''' <summary>
    ''' ログデータを更新します。
    ''' </summary>
    Public Sub UpdateLogData()
        ' Reloads the remaining list first, so that GetRemaining reads fresh values for the
        ' current keys before the label is redrawn.
        UpdateCurrentVoucherInfo(_currentVoucher)
        ' 現在のアイテムNo.の残数を取得する
        _currentItemRemaining = GetRemaining()
        ' ユーザーに表示する残数を更新する
        UpdateRemainingLabel()
    End Sub

    ''' <summary>
    ''' Adds summed logged quantity to the master sent count for every key combination that has log
    ''' rows. A non-negative logDataMaxRowId limits the sum to log rows whose ROWID is at or below
    ''' it. The default -1 includes all rows.
    ''' </summary>
    Public Sub RefrectSentNum(Optional ByVal logDataMaxRowId As Integer = -1)
        ' 作業No.を入力している且つ、アイテムNo.入力に全ての値が入力されている
        ' 場合にマスターの出荷数に更新を行う
        Dim execSql As String
        ' The result columns, in order, are the voucher (only when a voucher box exists) followed
        ' by one column per item key. The reading loop below indexes them positionally.
        Dim paramFieldTypes As New List(Of FieldTypePair)

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = _
            BtMasterCheckUtility.GetMasterFileFieldsInformation()

        If existsVoucher Then
            paramFieldTypes.Add(New FieldTypePair(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field, "text"))
        End If

        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            paramFieldTypes.Add(New FieldTypePair(masterFieldName(BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field, "text"))
        Next

        ' マスタとログデータを結合して、一致する行を取得するSQL文
        execSql = CreateSelectExistLogItemssSql()
        ' An empty SQL string means the log bindings are unavailable, and nothing is updated.
        If String.IsNullOrEmpty(execSql) Then
            Return
        End If

        If Not OpenDatabase() Then
            Return
        End If

        ' 結合したデータを取得してから、対象データすべての出荷数を更新する
        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        ' Each row is one distinct key combination present in both the master and the log.
        Using dt As DataTable = DbAccess.ExecuteQueryTypeSql(dataBaseFilePath, execSql, paramFieldTypes)
            Dim errorMessage As String = ErrorManager.GetError()
            If errorMessage <> Nothing Then
                MessageUtility.ShowMessage(errorMessage)
                Return
            End If

            Dim j As Integer

            Dim voucher As String
            Dim itemKeys() As String
            Dim s As String

            ' アイテムNo.が複数存在する可能性がある
            For i = 0 To dt.Rows.Count - 1
                ' j walks the columns of the row. For example, with a voucher box and two keys,
                ' the row (V1, A, B) gives voucher V1 and keys A and B.
                j = 0
                voucher = String.Empty

                If existsVoucher Then
                    voucher = dt.Rows(i)(j).ToString()

                    j += 1
                End If

                ' Sized by ItemKeysCount. CreateUpdateSentNumSql reads only indices below the
                ' count.
                ReDim itemKeys(_itemKeysCount)

                For k As Integer = 0 To _itemKeysCount - 1
                    itemKeys(k) = dt.Rows(i)(j).ToString()

                    j += 1
                Next

                ' One UPDATE per key combination, each recomputing sent count as the current sent
                ' count plus that combination's logged sum.
                s = CreateUpdateSentNumSql(voucher, itemKeys, logDataMaxRowId)

                DbAccess.ExecuteUpdateTypeSql(dataBaseFilePath, s, False)

                errorMessage = ErrorManager.GetError()
                ' The first failed UPDATE stops the loop. Earlier combinations keep their new sent
                ' counts.
                If errorMessage <> Nothing Then
                    MessageUtility.ShowMessage(errorMessage)
                    Return
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Real-time variant. Instead of summing the log, it adds the quantity just entered to the sent
    ''' count of the currently selected voucher and keys.
    ''' </summary>
    Public Sub RefrectSentNumByRealTime()
        If _btDataFormatControl.OutputDestination <> App.Enums.DataLocation.Remote Then
            ' リアルタイム出力の場合のみ実施
            Return
        End If

        ' 出荷数を更新するSQL文
        Dim execSql As String
        Dim paramFieldTypes As New List(Of FieldTypePair)

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)
        Dim masterFieldName() As FieldTypePair = BtMasterCheckUtility.GetMasterFileFieldsInformation()

        If existsVoucher Then
            ' 作業No.を入力している場合、WHERE句に作業No.の条件を入れる必要がある
            paramFieldTypes.Add(New FieldTypePair(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field, "text"))
        End If

        For i As Integer = 0 To _itemKeysCount - 1
            ' WHERE句にアイテムNo.の条件
            paramFieldTypes.Add(New FieldTypePair(masterFieldName(BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field, "text"))
        Next

        ' マスタとログデータを結合して、一致する行を取得するSQL文
        execSql = CreateSelectExistLogItemssSql()
        ' The built query is only checked for emptiness here. The variable is overwritten below
        ' before anything runs.
        If String.IsNullOrEmpty(execSql) Then
            Return
        End If

        If Not OpenDatabase() Then
            Return
        End If

        ' 入力された数量を取得する
        Dim quantity As Integer = GetInputQuantity()

        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            Return
        End If

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        ' 出荷数を更新する
        execSql = CreateAddSentNumSql(_currentVoucher, _currentItemKeys, quantity)

        DbAccess.ExecuteUpdateTypeSql(dataBaseFilePath, execSql, False)

        errorMessage = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            Return
        End If

        ' ユーザーに表示する残数を更新する
        UpdateCurrentVoucherInfo(_currentVoucher)
    End Sub

    ''' <summary>
    ''' 現在の作業No.に該当するデータを初期化します。
    ''' </summary>
    Public Sub ResetCurrentVoucherData()
        ' The three statements run in a fixed order. The log rows are copied to the saved table,
        ' then deleted from the log, then the voucher's sent counts are set to zero. Copying first
        ' keeps the rows from being lost.
        If Not OpenDatabase() Then
            Return
        End If

        ' With an empty _currentVoucher, none of the three statements has a WHERE clause, so they
        ' apply to every row.
        Dim saveDataSql As String = CreateSaveJobDataSql(_currentVoucher)

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        DbAccess.ExecuteUpdateTypeSql(dataBaseFilePath, saveDataSql, False)

        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            Return
        End If

        ' Runs only after the copy succeeded, because an error returns earlier.
        Dim deleteDataSql As String = CreateDeleteJobDataSql(_currentVoucher)

        DbAccess.ExecuteUpdateTypeSql(dataBaseFilePath, deleteDataSql, False)

        errorMessage = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            Return
        End If

        ' Only master columns are involved, so this step does not need the log bindings.
        Dim clearSentNumSql As String = CreateClearSentNumSql(_currentVoucher)

        DbAccess.ExecuteUpdateTypeSql(dataBaseFilePath, clearSentNumSql, False)

        errorMessage = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            Return
        End If

        ' 残数を更新する
        UpdateCurrentVoucherInfo(_currentVoucher)
    End Sub

    ''' <summary>
    ''' 指定された作業No.に該当するデータのアイテムごとの残りを取得するSQL文を作成します
    ''' </summary>
    ''' <param name="voucher">作業No.</param>
    Private Function CreateSelectRemainingOfItemsSql(ByVal voucher As String) As String
        ' A missing field info is tolerated here as long as no log table exists. In that case the
        ' query uses master counts only.
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' ログテーブルが存在するか確認する
        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        ' The table check decides whether the log join and the subtraction of logged quantity
        ' appear at all.
        Dim existsLogData As Boolean = DbAccess.HasTable(dataBaseFilePath, _btDataFormatControl.TableName)

        ' ログデータが存在する場合、テーブルフィールド名称情報は取得できている必要がある
        If existsLogData AndAlso IsNothing(_dataTableFieldNameInfo) Then
            Return String.Empty
        End If

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = _
            BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim sb As New System.Text.StringBuilder

        ' The result columns are one column per item key, followed by REMAINING.
        ' UpdateTotalRemainingOfItems reads REMAINING at index ItemKeysCount.
        sb.Append("SELECT")

        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            If i <> 0 Then
                sb.Append(",")
            End If

            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                 BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field))
        Next

        ' Remaining is order minus processed minus sent, minus the summed logged quantity when a
        ' log exists. For example, order 10, sent 4 and log rows of 1 and 2 give 10-0-4-3 = 3.
        sb.Append(", (MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.ORDERCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.PROCESSEDCOUNT_COLUMN_NUMBER).Field))
        sb.Append("-MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field))

        If existsLogData Then
            sb.Append("-SUM(IFNULL(LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.QuantityFieldName) & ",0))")
        End If

        sb.Append(") AS REMAINING")
        sb.Append(" FROM SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat") & " AS MASTERTABLE")

        ' ログテーブルが存在する場合テーブル結合を行う
        If existsLogData Then
            ' The outer join keeps master items that have no log rows yet. IFNULL turns their
            ' missing quantity into 0.
            sb.Append(" LEFT OUTER JOIN " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName) & " AS LOGTABLE")
            sb.Append(" ON")

            If existsVoucher Then
                sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
                sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
            End If

            Dim j As Integer

            For j = 0 To _itemKeysCount - 1
                If existsVoucher Or j <> 0 Then
                    sb.Append(" AND")
                End If

                sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                    BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(j)).Field))
                sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(j)))
            Next
        End If

        ' 作業No.が空ではない場合のみWhere文を作成
        If Not String.IsNullOrEmpty(voucher) Then
            ' The voucher filter is applied only for a non-empty voucher. An empty one loads every
            ' master row.
            sb.Append(" WHERE MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", voucher))
        End If

        ' Grouping on the voucher and keys collapses the several joined log rows of one item into
        ' a single result row.
        sb.Append(" GROUP BY ")

        Dim isFirst As Boolean = True

        ' 作業No.が存在するか否か
        If existsVoucher Then
            sb.Append("MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            isFirst = False
        End If

        Dim k As Integer

        For k = 0 To _itemKeysCount - 1
            If Not isFirst Then
                sb.Append(", ")
            End If

            sb.Append("MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                        BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(k)).Field))
            isFirst = False
        Next

        ' Master ROWID order gives _remainingOfItems the master file's order, which the sequence
        ' check relies on.
        sb.Append(" ORDER BY MASTERTABLE.ROWID")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' 該当する作業No.、アイテムNo.に該当するデータの出荷数を更新するSQL文を作成します
    ''' </summary>
    ''' <param name="voucher">作業No.</param>
    ''' <param name="itemKeys">アイテムNo.の配列</param>
    ''' <param name="logDataMaxRowId">ログデータ内の行数の上限値。無効にしたい場合、0未満を指定してください。</param>
    ''' <returns>SQL文</returns>
    Private Function CreateUpdateSentNumSql(ByVal voucher As String, ByVal itemKeys() As String, ByVal logDataMaxRowId As Integer) As String
        ' Builds UPDATE pkdat SET sent = (subquery) WHERE voucher and keys equal the given values.
        ' The subquery computes the current sent count plus the summed log quantity for that one
        ' key combination.
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()

            If IsNothing(_dataTableFieldNameInfo) Then
                Return String.Empty
            End If
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' マスタファイルフィールドデータを取得する
        Dim masterFieldName() As FieldTypePair = BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim sb As New System.Text.StringBuilder

        sb.Append("UPDATE SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat"))
        sb.Append(" SET " & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field) & "= ")
        sb.Append(" (")
        sb.Append("SELECT")
        sb.Append(" (MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field))
        ' For example, a current sent count of 2 with matching log quantities of 3 and 1 gives
        ' NEWSENTNUM 6.
        sb.Append(" +SUM(IFNULL(LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.QuantityFieldName) & ",0))) AS NEWSENTNUM")
        sb.Append(" FROM SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat") & " AS MASTERTABLE")
        sb.Append(" , " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName) & " AS LOGTABLE")
        sb.Append(" WHERE ")

        ' 作業No.を入力している場合、作業No.の条件が存在する
        If existsVoucher Then
            sb.Append("MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", voucher))
            sb.Append(" AND MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            If existsVoucher Or i <> 0 Then
                sb.Append(" AND ")
            End If

            sb.Append("MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                        BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", itemKeys(i)))
            sb.Append(" AND MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                        BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field))
            sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(i)))
        Next

        ' A negative limit leaves out the ROWID bound. The number is written with invariant
        ' culture so no digit grouping appears in the SQL.
        If 0 <= logDataMaxRowId Then
            sb.Append(" AND ")
            sb.Append("LOGTABLE.ROWID <= " & logDataMaxRowId.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End If

        sb.Append(" GROUP BY ")

        Dim isFirst As Boolean = True

        ' 作業No.が存在するか否か
        If existsVoucher Then
            sb.Append("MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            isFirst = False
        End If

        Dim j As Integer

        For j = 0 To _itemKeysCount - 1
            If Not isFirst Then
                sb.Append(", ")
            End If

            sb.Append("MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                        BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(j)).Field))
            isFirst = False
        Next

        sb.Append(")")

        ' The outer WHERE restricts the UPDATE to the same combination the subquery summed.
        sb.Append(" WHERE ")

        ' 作業No.を入力している場合、作業No.の条件が存在する
        If existsVoucher Then
            sb.Append(DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", voucher))
        End If

        Dim k As Integer

        For k = 0 To _itemKeysCount - 1
            If existsVoucher Or k <> 0 Then
                sb.Append(" AND ")
            End If

            sb.Append(DbAccess.EncloseDoubleQuotations(masterFieldName( _
                        BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(k)).Field))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", itemKeys(k)))
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' 入力された数量を既存の出荷数に加算するSQL文を作成します
    ''' </summary>
    ''' <param name="voucher">作業No.</param>
    ''' <param name="itemKeys">アイテムNo.</param>
    ''' <param name="quantity">数量</param>
    Private Function CreateAddSentNumSql(ByVal voucher As String, ByVal itemKeys() As String, ByVal quantity As Integer) As String
        ' Builds UPDATE pkdat SET sent = sent + quantity for one voucher and key combination.
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()

            If IsNothing(_dataTableFieldNameInfo) Then
                Return String.Empty
            End If
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim sb As New System.Text.StringBuilder

        sb.Append("UPDATE SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat"))
        sb.Append(" SET " & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field) & "= ")
        ' The quantity is written literally. For example, 4 gives sent+4, and -3 gives sent+-3,
        ' which subtracts 3.
        sb.Append(DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field) & "+" & quantity.ToString())
        sb.Append(" WHERE ")

        ' 作業No.を入力している場合、作業No.の条件が存在する
        If existsVoucher Then
            sb.Append(DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", voucher))
        End If

        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            If existsVoucher Or i <> 0 Then
                sb.Append(" AND ")
            End If

            sb.Append(DbAccess.EncloseDoubleQuotations(masterFieldName( _
                        BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", itemKeys(i)))
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' マスタ、ログデータ結合して、該当するデータを出荷数更新のために取得するSQLを作成します
    ''' </summary>
    ''' <returns>SQL</returns>
    Private Function CreateSelectExistLogItemssSql() As String
        ' Builds SELECT DISTINCT on the voucher (when a box exists) and key columns over the inner
        ' join of master and log. Only combinations with at least one log row come back.
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()

            If IsNothing(_dataTableFieldNameInfo) Then
                Return String.Empty
            End If
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = BtMasterCheckUtility.GetMasterFileFieldsInformation()

        Dim sb As New System.Text.StringBuilder

        sb.Append("SELECT DISTINCT")

        If existsVoucher Then
            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
        End If

        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            If existsVoucher Or i <> 0 Then
                sb.Append(" ,")
            End If

            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                        BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field))
        Next

        sb.Append(" FROM SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat") & " AS MASTERTABLE")
        sb.Append(" , " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName) & " AS LOGTABLE")
        sb.Append(" WHERE ")

        ' 作業No.を結合して更新データを取得する
        If existsVoucher Then
            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
        End If

        Dim j As Integer

        For j = 0 To _itemKeysCount - 1
            If existsVoucher Or j <> 0 Then
                sb.Append(" AND")
            End If

            sb.Append(" MASTERTABLE." & DbAccess.EncloseDoubleQuotations(masterFieldName( _
                BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(j)).Field))
            sb.Append(" = LOGTABLE." & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.ItemKeysFieldName(j)))
        Next

        Return sb.ToString()
    End Function

#End Region  ' 処理状況データ更新メソッド

#Region " 処理状況反映メソッド "

    ''' <summary>
    ''' 現在の作業No.の状況を初期化します。
    ''' </summary>
    Private Sub ResetVoucherInfo()
        ' The flag suppresses ResetItemInfo while the item boxes are reset below, so the item
        ' state is cleared once after the voucher state rather than once per box.
        _isVoucherResetting = True

        Try
            Dim inputItemKey As BtTextBox

            ' Resetting each item box lets the boxes clear their own input. The last box's
            ' AfterReset handler returns early because of the flag.
            For Each inputItemKey In _inputItemKeys
                If Not IsNothing(inputItemKey) Then
                    ' アイテムNo.をリセットすることでアイテム入力に対する反映を行う
                    ' この時_isVoucherResettingフラグのため、イベントハンドラは無効である
                    inputItemKey.Reset()
                End If
            Next

            _currentVoucher = String.Empty

            _remainingOfItems.Clear()

            _incompleteItemsCount = 0

            ' Shows 0/0, because the list was just emptied.
            UpdateProgressOfItemsLabel()
        Finally
            ' Cleared in Finally, so an exception from a box reset cannot leave item resets
            ' suppressed.
            _isVoucherResetting = False
        End Try

        ' 作業No.を空にすることで残数を表示の反映を行う
        ResetItemInfo()
    End Sub

    ''' <summary>
    ''' 現在のアイテムNo,の状況を初期化します
    ''' </summary>
    Private Sub ResetItemInfo()
        ' Skipped during a voucher reset. ResetVoucherInfo calls this method itself once the flag
        ' is cleared.
        If _isVoucherResetting Then
            Return
        End If

        If Not IsNothing(_inputQuantityTool) Then
            ' 数量入力項目をリセット
            _inputQuantityTool.Reset()
        End If

        Dim i As Integer

        ' All four slots are emptied, including those beyond ItemKeysCount.
        For i = 0 To 3
            _currentItemKeys(i) = String.Empty
        Next

        ' CheckInputAllKeys rejects the entry until a new lookup succeeds.
        _isItemSearched = False

        _currentItemRemaining = 0

        UpdateRemainingLabel()
    End Sub

    ''' <summary>
    ''' 現在の作業No.の残りを反映します
    ''' </summary>
    ''' <param name="newCurrentVoucher">作業No.</param>
    ''' <returns>残り情報の取得に失敗した場合、Falseを返します</returns>
    Private Function UpdateCurrentVoucherInfo(ByVal newCurrentVoucher As String) As Boolean
        ' 現在の作業No.で作業内の全てのアイテムの残り数量を更新
        If Not String.IsNullOrEmpty(newCurrentVoucher) OrElse _
                IsNothing(_inputVoucher) Then
            ' Loads data when a voucher was entered, or when no voucher box exists, in which case
            ' the empty voucher means the whole master. An empty voucher with a box present
            ' returns False, which the voucher handler reports as an unknown voucher.
            If Not UpdateTotalRemainingOfItems(newCurrentVoucher) Then
                ' 残り情報の更新に失敗した場合
                Return False
            End If
        Else
            ' 作業No.入力項目があるのに作業No.が未入力の場合
            Return False
        End If

        ' Updated only on success.
        UpdateProgressOfItemsLabel()

        Return True
    End Function

    ''' <summary>
    ''' Walks _remainingOfItems in master order, looking for the entered keys. For example, with the
    ''' list [(A,0),(B,2),(C,5)] and sequence checking on, entering C fails because B came earlier
    ''' with 2 remaining. Entering B succeeds.
    ''' </summary>
    Private Function UpdateCurrentItemInfo(ByVal newItemKeys() As String) As InputItemResult
        Dim flatExist As Boolean = False
        Dim flatSequence As Boolean = False

        ' 現在の作業No.のアイテム情報に該当するデータがあるか検索する
        For Each pair As KeyValuePair(Of String(), Integer) In _remainingOfItems
            ' アイテムNo.が一致した場合
            If IsEqualStringArray(pair.Key, newItemKeys) Then
                ' With reconciliation on, an item that has nothing left is treated like an unknown
                ' item.
                If _isEnableReconciliation AndAlso pair.Value <= 0 Then
                    ' 照合実施且つ、残数が０の場合
                    ' もしくは照合実施且つ、残数がマイナスの場合
                    Return InputItemResult.NotExist
                End If

                If _isSequence Then
                    ' Sequence checking also rejects a matched item with nothing left, even when
                    ' reconciliation is off.
                    If flatSequence OrElse pair.Value <= 0 Then
                        ' 順次入力チェックが行われる且つ、この前に残数が0より大きい行がある場合もしくは残数が０以下の場合
                        Return InputItemResult.IvalidSequence
                    End If
                End If

                flatExist = True

                Exit For
            ElseIf _isSequence AndAlso pair.Value > 0 Then
                ' アイテムNo.が一致してないが残数が存在する場合、フラグを作成
                flatSequence = True
            End If
        Next

        ' Zeroed before the outcome is known, so a failed lookup leaves the remaining quantity at
        ' zero.
        _currentItemRemaining = 0
        If flatExist Then
            ' Copying all four slots keeps the empty padding, so GetRemaining's array comparison
            ' matches the same list entry.
            newItemKeys.CopyTo(_currentItemKeys, 0)

            _isItemSearched = True

            ' 現在のアイテムNo.の残数を取得する
            _currentItemRemaining = GetRemaining()
        Else
            ' アイテムNo.が存在していない場合
            Return InputItemResult.NotExist
        End If

        ' Reached only on success. Failed lookups return before the label is redrawn.
        UpdateRemainingLabel()

        Return InputItemResult.Success
    End Function

    ''' <summary>
    ''' 現在のアイテムNo.の残りを取得します
    ''' </summary>
    ''' <returns>取得結果。現在のアイテムが存在しない場合は0</returns>
    Private Function GetRemaining() As Integer
        ' 現在の作業No.のアイテム情報に該当するデータがあるか検索する
        For Each pair As KeyValuePair(Of String(), Integer) In _remainingOfItems
            ' アイテムNo.が一致した場合
            If IsEqualStringArray(pair.Key, _currentItemKeys) Then
                ' Returns the first entry whose four keys match exactly. A real remaining quantity
                ' of zero looks the same as a missing item.
                Return pair.Value
            End If
        Next

        ' 現在のアイテムが存在しない場合
        Return 0
    End Function

    ''' <summary>
    ''' 作業No.内の全アイテムのデータの残り数量を更新します
    ''' </summary>
    ''' <param name="newCurrentVoucher">新しい作業No.</param>
    ''' <returns>残り情報の取得に成功した場合True、取得に失敗した場合Falseを返します</returns>
    Private Function UpdateTotalRemainingOfItems(ByVal newCurrentVoucher As String) As Boolean
        ' Cleared before anything else, so any failure below leaves an empty list.
        _remainingOfItems.Clear()

        Dim execSql As String = CreateSelectRemainingOfItemsSql(newCurrentVoucher)
        If String.IsNullOrEmpty(execSql) Then
            Return False
        End If

        If Not OpenDatabase() Then
            Return False
        End If

        ' アイテムごとの残り計算の実行
        Dim remainingOfItemsFieldTypes As New List(Of FieldTypePair)
        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            ' The names Item0, Item1, and so on only describe the columns. The rows are read by
            ' position below.
            remainingOfItemsFieldTypes.Add(New FieldTypePair("Item" & i.ToString(System.Globalization.CultureInfo.InvariantCulture), "text"))
        Next

        remainingOfItemsFieldTypes.Add(New FieldTypePair("Remaining", "integer"))

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        Using dt As DataTable = DbAccess.ExecuteQueryTypeSql(dataBaseFilePath, execSql, remainingOfItemsFieldTypes)
            Dim errorMessage As String = ErrorManager.GetError()
            If errorMessage <> Nothing Then
                MessageUtility.ShowMessage(errorMessage)
                Return False
            End If

            ' No rows means the voucher has no master data. _currentVoucher keeps its previous
            ' value.
            If dt.Rows.Count = 0 Then
                Return False
            End If

            _incompleteItemsCount = 0

            Dim j As Integer
            Dim itemKeys() As String

            Dim remainingOfItems As Integer

            For i = 0 To dt.Rows.Count - 1
                ' A fresh array for each row, because the list keeps a reference to each key
                ' array.
                ReDim itemKeys(3)

                For j = 0 To 3
                    If j < _itemKeysCount Then
                        itemKeys(j) = dt.Rows(i)(j).ToString()
                    Else
                        itemKeys(j) = String.Empty
                    End If
                Next

                Try
                    ' The REMAINING column sits right after the key columns. A value that cannot
                    ' be converted, such as a null, counts as 0.
                    remainingOfItems = CInt(dt.Rows(i)(_itemKeysCount))
                Catch ex As Exception
                    remainingOfItems = 0
                End Try

                ' アイテムコードごとに条件を保持する
                _remainingOfItems.Add(New KeyValuePair(Of String(), Integer)(itemKeys, remainingOfItems))

                ' Only quantities above zero count as incomplete, so negative remaining quantities
                ' count as processed.
                If 0 < remainingOfItems Then
                    _incompleteItemsCount += 1
                End If
            Next
        End Using
        ' Set only after a complete load, so a failed lookup does not change the current voucher.
        _currentVoucher = newCurrentVoucher
        Return True
    End Function

    ''' <summary>
    ''' 作業データの退避処理を行うSQLを作成します。
    ''' </summary>
    ''' <param name="voucher">作業番号</param>
    ''' <returns>SQL</returns>
    Private Function CreateSaveJobDataSql(ByVal voucher As String) As String
        ' INSERT ... SELECT * copies whole rows, so the saved table must have the same columns, in
        ' the same order, as the log table.
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()
            If IsNothing(_dataTableFieldNameInfo) Then
                Return String.Empty
            End If
        End If

        ' ログデータを退避テーブルに保存する
        Dim sb As New System.Text.StringBuilder()
        sb.Append("INSERT INTO " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.SavedTableName))
        sb.Append(" SELECT * FROM " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName))

        ' 作業No.が空ではない場合、Where文を作成する
        If Not String.IsNullOrEmpty(voucher) Then
            sb.Append(" WHERE " & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", voucher))
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' 作業データの削除処理を行うSQLを作成します。
    ''' </summary>
    ''' <param name="voucher">作業番号</param>
    ''' <returns>SQL</returns>
    Private Function CreateDeleteJobDataSql(ByVal voucher As String) As String
        If IsNothing(_dataTableFieldNameInfo) Then
            UpdateDataTableFieldNameInfo()
            If IsNothing(_dataTableFieldNameInfo) Then
                Return String.Empty
            End If
        End If

        ' ログデータの内、該当データを全てを削除する
        Dim sb As New System.Text.StringBuilder()
        ' Without a voucher the statement has no WHERE clause and empties the whole log table.
        sb.Append("DELETE FROM " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName))

        ' 作業No.が空ではない場合、Where文を作成する
        If Not String.IsNullOrEmpty(voucher) Then
            sb.Append(" WHERE " & DbAccess.EncloseDoubleQuotations(_dataTableFieldNameInfo.VoucherFieldName))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", voucher))
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' 出荷数を初期化するSQLを作成します。
    ''' </summary>
    ''' <returns>SQL</returns>
    Private Function CreateClearSentNumSql(ByVal voucher As String) As String
        ' マスターデータフィールド名称情報一覧を取得する
        Dim masterFieldName() As FieldTypePair = _
            BtMasterCheckUtility.GetMasterFileFieldsInformation()

        ' 該当する値の出荷数を0に更新
        Dim sb As New System.Text.StringBuilder

        ' Needs only master field names, so no log bindings are checked.
        sb.Append("UPDATE SUBDB." & DbAccess.EncloseDoubleQuotations("pkdat"))
        sb.Append(" SET " & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field) & "= 0")

        ' 作業No.が空ではない場合、Where文を作成する
        If Not String.IsNullOrEmpty(voucher) Then
            sb.Append(" WHERE " & DbAccess.EncloseDoubleQuotations(masterFieldName(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field))
            sb.Append(" = " & DbAccess.FormatSqlValue("text", voucher))
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' ユーザーに表示する現在のアイテムNo.の残りを更新します
    ''' </summary>
    Private Sub UpdateRemainingLabel()
        ' Invariant culture keeps the label free of culture-specific digit formatting.
        If Not IsNothing(_remainingLabelSettings) Then
            _remainingLabelSettings.Text = _
                _currentItemRemaining.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' ユーザーに表示する処理済み件数/未処理件数を更新します
    ''' </summary>
    Private Sub UpdateProgressOfItemsLabel()
        If Not IsNothing(_processedItemLabelSettings) Then
            ' For example, 5 items with 2 still incomplete show 3/5.
            Dim processedItemsCount As Integer = _remainingOfItems.Count - _incompleteItemsCount

            _processedItemLabelSettings.Text = _
                String.Format(PROGRESS_LABEL_FORMAT, _
                              processedItemsCount.ToString(System.Globalization.CultureInfo.InvariantCulture), _
                              _remainingOfItems.Count.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End If
    End Sub

    ''' <summary>
    ''' Checks that the on-screen inputs still equal the voucher and keys that were last looked up,
    ''' and that the quantity parses. This catches edits made after the lookup.
    ''' </summary>
    Public Function CheckInputAllKeys() As Boolean
        ' 作業No.が確定している場合、入力コントロールの値はコピーされたデータと同一である必要がある
        ' 同一でない場合、不正データがあるとして、チェックは行わない
        If Not _isItemSearched Then
            ' _isItemSearched is set only by a successful UpdateCurrentItemInfo and cleared by
            ' ResetItemInfo.
            MessageUtility.ShowMessage("入力されたデータが作業リストに存在しません。入力データを確認してください。")
            Return False
        End If

        ' Case-insensitive ordinal comparison, so V01 and v01 count as the same voucher here.
        If Not IsNothing(_inputVoucher) AndAlso Not _currentVoucher.Equals(_inputVoucher.Text, StringComparison.OrdinalIgnoreCase) Then
            MessageUtility.ShowMessage("入力されたデータが作業リストに存在しません。入力データを確認してください。")
            Return False
        End If

        Dim inputItemKey As BtTextBox
        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            inputItemKey = _inputItemKeys(i)

            ' Unassigned key boxes are skipped rather than treated as a mismatch.
            If Not IsNothing(inputItemKey) AndAlso Not _currentItemKeys(i).Equals(inputItemKey.Text, StringComparison.OrdinalIgnoreCase) Then
                MessageUtility.ShowMessage("入力されたデータが作業リストに存在しません。入力データを確認してください。")
                Return False
            End If
        Next

        If Not CheckInputQuantity() Then
            ' The field's display name is shown only when a quantity column is bound. Otherwise
            ' the entry fails without a message.
            If 0 <= _logQuantityColumnNumber Then
                MessageUtility.ShowMessage(String.Format("{0}のデータが不正です。入力データを確認してください。", _btDataFormatControl.GetLogItem(_logQuantityColumnNumber).DisplayName))
            End If

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Called before nearly every query. It passes the log database path and the master path, which
    ''' may be empty, to the utility.
    ''' </summary>
    Private Function OpenDatabase() As Boolean
        Dim masterFilePath As String = GetMasterFilePath()

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _
                                _btDataFormatControl.DataBaseName)

        Return BtMasterCheckUtility.OpenDatabase(dataBaseFilePath, masterFilePath)
    End Function

    ''' <summary>
    ''' A real-time setting takes priority over the local file name and storage destination.
    ''' </summary>
    Private Function GetMasterFilePath() As String
        If IsNothing(_userMasterDataInfo) Then
            If String.IsNullOrEmpty(_masterFileName) Then
                ' An empty result also makes CloseMasterCheckData skip closing.
                Return String.Empty
            End If

            Return System.IO.Path.Combine( _
                PathUtility.StorageTypeToWindowsPath(_storageDestination), _
                _masterFileName)
        Else
            Return BtMasterCheckUtility.GetRealTimeMasterFilePath()
        End If
    End Function

    ''' <summary>
    ''' ログデータ内の各フィールドの列名称を取得し、保持します。
    ''' </summary>
    Private Sub UpdateDataTableFieldNameInfo()
        ' Cleared first, so any early return below leaves the cache empty and callers retry on
        ' their next use.
        _dataTableFieldNameInfo = Nothing

        Dim info As New DataTableFieldNameInformation

        ' フィールドの設定不備チェックにて、不正な値が存在するならNothingを返すため、
        ' この時点ではチェックを行っていない
        If Not OpenDatabase() Then
            Return
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _
                                _btDataFormatControl.DataBaseName)

        ' ログテーブルが存在するか確認する
        If Not DbAccess.HasTable(dataBaseFilePath, _btDataFormatControl.TableName) Then
            Return
        End If

        ' 作業No.入力項目が必要な項目である場合、入力コントロールと結び付けられている
        ' フィールド項目名称を取得する
        If existsVoucher Then
            ' 作業No.が入っていなかった場合、不正データがあるとして取得は行わない
            If _logVoucherColumnNumber < 0 Then
                Return
            End If

            info.VoucherFieldName = _btDataFormatControl.GetLogItem(_logVoucherColumnNumber).TableItemName
        End If

        Dim i As Integer

        ' For example, with ItemKeysCount 2, only slots 0 and 1 need bindings. Slots 2 and 3 keep
        ' empty names.
        For i = 0 To _itemKeysCount - 1
            ' アイテムNo.が入っていなかった場合、不正データがあるとして取得は行わない
            If _logItemKeysColumnNumbers(i) < 0 Then
                Return
            End If

            ' Uses the default indexer of DataTableFieldNameInformation to store the key column
            ' name.
            info(i) = _btDataFormatControl.GetLogItem(_logItemKeysColumnNumbers(i)).TableItemName
        Next

        ' 数量が入っていなかった場合、不正データがあるとして取得は行わない
        If _logQuantityColumnNumber < 0 Then
            Return
        End If

        info.QuantityFieldName = _btDataFormatControl.GetLogItem(_logQuantityColumnNumber).TableItemName

        ' The cache is published only once every required binding has been resolved.
        _dataTableFieldNameInfo = info
    End Sub

    ''' <summary>
    ''' 設定不備が無いかチェックします。
    ''' </summary>
    ''' <returns>設定不備が無い場合、Trueを返します。</returns>
    Private Function CheckFlawedSettings() As Boolean
        ' Reports only the first missing binding, in this order: voucher, item keys by index, then
        ' quantity.
        If Not OpenDatabase() Then
            Return False
        End If

        ' 作業No.入力項目が存在するか否か
        Dim existsVoucher As Boolean = Not IsNothing(_inputVoucher)

        If existsVoucher AndAlso _logVoucherColumnNumber < 0 Then
            MessageUtility.ShowMessage(String.Format("{0}が出力データに存在しません。" & _
                        "データ出力フォーマットの設定を確認してください。", _
                        "作業No."))
            Return False
        End If

        Dim i As Integer

        For i = 0 To _itemKeysCount - 1
            If _logItemKeysColumnNumbers(i) < 0 Then
                ' Slot 0 is labelled as the item number and later slots as additional information
                ' with their index. For example, slot 2 gives 付加情報2.
                If i = 0 Then
                    MessageUtility.ShowMessage(String.Format("{0}が出力データに存在しません。" & _
                        "データ出力フォーマットの設定を確認してください。", _
                        "アイテムNo."))
                Else
                    MessageUtility.ShowMessage(String.Format("{0}が出力データに存在しません。" & _
                        "データ出力フォーマットの設定を確認してください。", _
                        "付加情報" & i.ToString(System.Globalization.CultureInfo.InvariantCulture)))
                End If

                Return False
            End If
        Next

        If _logQuantityColumnNumber < 0 Then
            MessageUtility.ShowMessage(String.Format("{0}が出力データに存在しません。" & _
                        "データ出力フォーマットの設定を確認してください。", _
                        "数量"))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 入力された数量が正しく取得できるかチェックします。
    ''' </summary>
    ''' <returns>取得できる場合、Trueを返します。</returns>
    Private Function CheckInputQuantity() As Boolean
        ' The returned value is not used. Only whether ErrorManager holds an error after parsing
        ' matters.
        Dim quantity As Integer = GetInputQuantity()

        Dim errorMessage As String = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 入力された数量を取得します
    ''' </summary>
    ''' <returns>数量。エラーが発生した場合にはInteger.MinValueを返す。</returns>
    Private Function GetInputQuantity() As Integer
        ' Returns 0 when no tool is assigned or the tool is neither a BtTextBox nor a BtLabel, so
        ' a missing quantity input counts as a valid zero.
        If Not IsNothing(_inputQuantityTool) Then
            Dim quantityStr As String = Nothing

            Dim inputTextBox As BtTextBox = TryCast(_inputQuantityTool, BtTextBox)
            If Not inputTextBox Is Nothing Then
                quantityStr = inputTextBox.GetLogData(0)
            End If

            Dim inoutLabel As BtLabel = TryCast(_inputQuantityTool, BtLabel)
            If Not inoutLabel Is Nothing Then
                quantityStr = inoutLabel.GetLogData(0)
            End If

            If Not IsNothing(quantityStr) Then
                ' MathUtility reports a parse failure through ErrorManager rather than by
                ' throwing.
                Dim quantity As Integer = MathUtility.ParseToInteger(quantityStr)
                Dim errorMessage As String = ErrorManager.GetError()

                If errorMessage <> Nothing Then
                    ' The message just read is stored back for callers that check
                    ' ErrorManager.GetError next.
                    ErrorManager.SetError(errorMessage)
                    Return Integer.MinValue
                End If

                Return quantity
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' 作業員入力制御内で最上位にあるアイテムNo.以下の入力項目コントロールを取得します。
    ''' </summary>
    ''' <returns>取得に失敗した場合、Nothingを返します。</returns>
    Public Function GetFirstInputWithoutVoucher() As BtTextBox
        ' Returns the visible input with the lowest TabIndex among item-key slots 1 to 3 and the
        ' quantity textbox. Slot 0 is the starting candidate without a visibility check. For
        ' example, slot 0 at TabIndex 5 and a visible slot 1 at TabIndex 3 give slot 1.
        Dim firstInput As BtTextBox

        ' 一先ず、アイテムNo.を格納
        firstInput = _inputItemKeys(0)

        ' インデックスが最も若い入力項目を取得する
        For i As Integer = 1 To 3
            If IsNothing(_inputItemKeys(i)) Then
                Continue For
            End If

            ' Visible状態ではない場合、フォーカスが移動する事は無いため、
            ' 処理対象から外す
            If Not _inputItemKeys(i).Visible Then
                Continue For
            End If

            ' A Nothing slot 0 lets the first visible later slot become the candidate.
            If IsNothing(firstInput) Then
                firstInput = _inputItemKeys(i)
            ElseIf _inputItemKeys(i).TabIndex < firstInput.TabIndex Then
                firstInput = _inputItemKeys(i)
            End If
        Next i

        ' 入力項目かは不明であるが取得を行う
        Dim quantityInput As BtTextBox = TryCast(_inputQuantityTool, BtTextBox)

        ' 数量入力項目が存在するか否かをまず確認する
        If Not IsNothing(_inputQuantityTool) Then
            ' 数量入力項目がBtTextBoxの場合の更なる確認
            If Not IsNothing(quantityInput) Then
                ' Visible状態ではない場合、フォーカスが移動する事は無いため、
                ' 処理対象から外す
                If quantityInput.Visible Then
                    ' The quantity tool is considered only when it is a visible BtTextBox, and it
                    ' wins only with a strictly lower TabIndex.
                    If IsNothing(firstInput) Then
                        firstInput = quantityInput
                    ElseIf _inputQuantityTool.TabIndex < firstInput.TabIndex Then
                        firstInput = quantityInput
                    End If
                End If
            End If
        End If
        Return firstInput
    End Function

    ''' <summary>
    '''　作業No.を除いて一番最後にくるアイテムNo.入力を取得します。
    ''' </summary>
    ''' <returns>取得できた場合、該当する入力項目。取得できない場合、Nothing。</returns>
    Private Function GetLastItemKeyInput() As BtTextBox
        ' Picks the assigned slot with the highest TabIndex, with no visibility check. On equal
        ' TabIndex the earlier slot is kept, because the comparison is strict.
        Dim lastInputItem As BtTextBox

        ' 一先ず、アイテムNo.を格納
        lastInputItem = _inputItemKeys(0)

        For i As Integer = 1 To 3
            If IsNothing(_inputItemKeys(i)) Then
                Continue For
            End If

            If IsNothing(lastInputItem) Then
                lastInputItem = _inputItemKeys(i)
            ElseIf lastInputItem.TabIndex < _inputItemKeys(i).TabIndex Then
                lastInputItem = _inputItemKeys(i)
            End If
        Next i

        Return lastInputItem
    End Function

    ''' <summary>すべての要素が一致しているか調べる
    ''' </summary>
    Private Shared Function IsEqualStringArray(ByVal array1 As String(), ByVal array2 As String()) As Boolean
        ' Ordinal, case-sensitive, element by element. A Nothing element in the first array would
        ' fail, which is why key arrays are padded with empty strings.
        If array1.Length <> array2.Length Then
            Return False
        End If

        For i As Integer = 0 To array1.Length - 1
            If Not array1(i).Equals(array2(i)) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' リアルタイムでマスターデータを取得します。
    ''' </summary>
    ''' <param name="newCurrentVoucher">作業NOコントロールの入力データ</param>
    ''' <returns>取得に成功した場合Trueを返す</returns>
    Private Function GetVoucherMasterDataByRealTime(ByVal newCurrentVoucher As String) As Boolean
        ' Fetches master data for one voucher from the server into the local database before the
        ' local lookup runs.
        Dim dataBaseFilePath As String = _
            PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        BtMasterCheckUtility.UpdateMasterFileByRealTime( _
                _communicationErrorDisplayMode, _
                New List(Of String)(New String() {newCurrentVoucher}), _
                _userMasterDataInfo, dataBaseFilePath, False)

        Dim errorMessage As String = ErrorManager.GetError()
        ' On a communication error the event is raised and True is still returned, so the caller
        ' continues with whatever master data is already stored locally.
        If ErrorManager.GetCommunicationError() Then
            RaiseEvent CommunicationErrorOccurred(Me, EventArgs.Empty)
        ElseIf errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            ' Any other error stops the voucher entry.
            Return False
        End If

        Return True
    End Function
#End Region ' 処理状況反映メソッド

#Region " イベントハンドラ "
    ''' <summary>
    ''' Resetting the voucher box clears the voucher state, the item boxes and the item state in one
    ''' pass.
    ''' </summary>
    Private Sub _inputVoucher_AfterReset(ByVal sender As Object, ByVal e As EventArgs)
        ResetVoucherInfo()
    End Sub

    ''' <summary>
    ''' Handles a completed voucher entry by resolving the bindings, clearing the old state,
    ''' optionally fetching real-time master data, then loading the remaining quantities. Setting
    ''' e.Result to False marks the entry as failed.
    ''' </summary>
    Private Sub _inputVoucher_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs)

        ' アイテムNo.～付加情報紐付けログフィールド項目番号をメンバ変数に格納した後に、
        ' メソッドの隠蔽を行うためメソッド内でチェックは行っていない
        If IsNothing(_dataTableFieldNameInfo) Then
            ' Without resolved log column names none of the later queries can be built, so the
            ' entry fails here.
            UpdateDataTableFieldNameInfo()
            If IsNothing(_dataTableFieldNameInfo) Then
                e.Result = False
                Return
            End If
        End If

        ' 作業No.を取得する
        Dim newCurrentVoucher As String = _inputVoucher.Text

        ' 初期化を実施
        ResetVoucherInfo()

        ' サーバーに問い合わせてマスター情報を取得する
        If Not IsNothing(UserMasterDataInfo) Then
            ' Runs only when real-time master settings exist. A failed fetch stops before any
            ' local query.
            If Not GetVoucherMasterDataByRealTime(newCurrentVoucher) Then
                e.Result = False
                Return
            End If
        End If

        ' 作業No.の残りを表示する
        Dim updateResult As Boolean = UpdateCurrentVoucherInfo(newCurrentVoucher)

        ' Also covers an empty voucher with a box present, and a voucher with no master rows.
        If updateResult = False Then
            RaiseEvent NotExistVoucherInputed(Me, EventArgs.Empty)
            e.Result = False
        End If
    End Sub

    ''' <summary>
    ''' Attached only to the item-key box with the highest TabIndex, so the lookup runs once all
    ''' keys are expected to be entered.
    ''' </summary>
    Private Sub _inputLastItemKeys_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs)
        OnInputLastItemKeysDataInput(e)
    End Sub

    Private Sub _inputLastItemKeys_AfterReset(ByVal sender As Object, ByVal e As EventArgs)

        ' ResetItemInfo does nothing during a voucher reset. The progress label is still redrawn.
        ResetItemInfo()

        ' 未処理件数に変更があるので処理済み件数/未処理件数を更新する
        UpdateProgressOfItemsLabel()
    End Sub

    ''' <summary>
    ''' アイテムNo.入力欄の一番最後のコントロールのデータが入力された場合の処理を行います。
    ''' </summary>
    ''' <param name="e">イベントデータ。</param>
    Public Sub OnInputLastItemKeysDataInput(ByVal e As DataInputEventArgs)
        ' 入力されたアイテムNo.の値を取得する
        Dim newItemKeys(3) As String
        ' Reads the text of each slot below ItemKeysCount, so each of those slots must hold a box.
        ' The array is padded to four slots to match the stored keys.
        Dim result As InputItemResult

        For i As Integer = 0 To 3
            If i < _itemKeysCount Then
                newItemKeys(i) = _inputItemKeys(i).Text
            Else
                newItemKeys(i) = String.Empty
            End If
        Next i

        ' アイテム情報をリセットしてから検索を行う
        ResetItemInfo()

        ' The item state is reset first, so a failed lookup leaves no previous item selected.
        result = UpdateCurrentItemInfo(newItemKeys)

        If result = InputItemResult.NotExist Then
            RaiseEvent NotExistItemInputed(Me, EventArgs.Empty)
        End If

        If result = InputItemResult.IvalidSequence Then
            RaiseEvent InvalidSequenceInputed(Me, EventArgs.Empty)
        End If

        ' Any outcome other than Success, whether an unknown item or an out-of-sequence item,
        ' marks the entry as failed.
        If result <> InputItemResult.Success Then
            e.Result = False
        End If
    End Sub

    Private Sub _inputQuantityTool_DataInputCheck(ByVal sender As Object, ByVal e As DataInputEventArgs)
        ' 数量の入力値が不正な場合
        If Not CheckInputQuantity() Then
            e.Result = False
            Return
        End If
    End Sub

#End Region ' イベントハンドラ

#Region " データフィールド名称管理クラス "

    ''' <summary>
    ''' Holds the log table's column names for the voucher, the four key slots and the quantity.
    ''' Unset names stay empty strings.
    ''' </summary>
    Private Class DataTableFieldNameInformation
        Private _voucherFieldName As String = String.Empty
        Private ReadOnly _itemKeysFieldName(3) As String
        Private _quantityFieldName As String = String.Empty

        Public Property VoucherFieldName() As String
            Get
                Return _voucherFieldName
            End Get
            Set(ByVal value As String)
                _voucherFieldName = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexer over slots 0 to 3, used as info(i) when the cache is built.
        ''' </summary>
        Default Public Property ItemKeysFieldName(ByVal index As Integer) As String
            Get
                Return _itemKeysFieldName(index)
            End Get
            Set(ByVal value As String)
                _itemKeysFieldName(index) = value
            End Set
        End Property

        Public Property QuantityFieldName() As String
            Get
                Return _quantityFieldName
            End Get
            Set(ByVal value As String)
                _quantityFieldName = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()

            Dim i As Integer

            ' Empty strings rather than Nothing for slots beyond ItemKeysCount.
            For i = 0 To 3
                _itemKeysFieldName(i) = String.Empty
            Next
        End Sub
    End Class

#End Region  ' データフィールド名称管理クラス

#Region " 定型情報 "
    'アイテムNo.入力結果定型
    Private Enum InputItemResult
        ''' <summary>
        ''' Result of UpdateCurrentItemInfo. Each value other than Success leads to its own event.
        ''' </summary>
        Success = 0
        ''' <summary>
        ''' Raised as NotExistItemInputed. It covers unknown keys and, with reconciliation on, items
        ''' with nothing left.
        ''' </summary>
        NotExist
        ''' <summary>
        ''' Raised as InvalidSequenceInputed when sequence checking rejects the entry.
        ''' </summary>
        IvalidSequence
    End Enum
#End Region

#Region " イベント "

    ''' <summary>
    ''' 入力された作業No.がデータに無い場合に発生します。
    ''' </summary>
    ''' <param name="sender">イベントソース。</param>
    ''' <param name="e">イベントデータ。</param>
    Public Event NotExistVoucherInputed( _
        ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' 入力されたアイテムNo.がデータに無い場合に発生します。
    ''' </summary>
    ''' <param name="sender">イベントソース。</param>
    ''' <param name="e">イベントデータ。</param>
    Public Event NotExistItemInputed( _
        ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised when sequence checking rejects an item. The item was either entered ahead of an
    ''' earlier item that still has remaining quantity, or it has nothing left.
    ''' </summary>
    Public Event InvalidSequenceInputed( _
        ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' 通信エラーが発生した場合に発生します。
    ''' </summary>
    Public Event CommunicationErrorOccurred As EventHandler

#End Region ' イベント

End Class
