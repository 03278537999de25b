' Shows an item list and two done/total progress labels for master-based receiving checks,
' computing each item's remaining quantity from a master table joined with a receiving log table.
' SetMasterCheckInfo must run first: it copies the data format, voucher usage, key and log column
' numbers and master location from a BtMasterCheckControl, then clears the display.
' SetCurrentItemList then checks that setup, opens the log database with the master, and refreshes
' the table view, the voucher label and the item label in that order. All three build on one base
' query from CreateSelectRemainingOfItemsSql. ModifyCondition wraps that query as a subquery to
' keep only items with stock left, to reduce it to voucher numbers, or to count distinct vouchers.
Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Implements IMasterCheckDataOwnerControl so that an owner can close the master file through
''' CloseMasterCheckData without knowing where the master is stored.
''' </summary>
Public Class BtMasterCheckItemListView
    Implements IMasterCheckDataOwnerControl

    ''' <summary>
    ''' Schema prefix under which the base query reads the master table "pkdat", while the log table
    ''' is named without a prefix.
    ''' </summary>
    Private Const SUB_DATABASE_ALIAS As String = "SUBDB"

    ''' <summary>
    ''' Shared by the reset text "0/0" and by CreateProgressDisplayFormat, which fills it as done
    ''' count / total count.
    ''' </summary>
    Private Const PROGRESS_LABEL_FORMAT As String = "{0}/{1}"
    ''' <summary>
    ''' Every generated query is compared against this length before it runs. A query that is too
    ''' long is skipped rather than cut short.
    ''' </summary>
    Private Const SQL_MAX_LENGTH As Int32 = 8192

    ''' <summary>
    ''' テーブルビュー
    ''' </summary>
    ''' <remarks></remarks>
    Private _itemListTableView As BtTableView = Nothing

    ''' <summary>
    ''' 伝票数進捗状況ラベル
    ''' </summary>
    ''' <remarks></remarks>
    Private _progressOfVoucherLabel As BtLabel = Nothing

    ''' <summary>
    ''' 商品数進捗状況ラベル
    ''' </summary>
    ''' <remarks></remarks>
    Private _progressOfItemLabel As BtLabel = Nothing

    ''' <summary>
    ''' データ形式(メニューやExcel等で使われているやつ)
    ''' </summary>
    ''' <remarks></remarks>
    Private _btDataFormatControl As BtDataFormatControl = Nothing

    ''' <summary>
    ''' 表示モード
    ''' </summary>
    ''' <remarks></remarks>
    Private _displayMode As App.Enums.MasterCheckItemListDisplayMode = _
        App.Enums.MasterCheckItemListDisplayMode.ItemsInVoucher

    ''' <summary>
    ''' 処理済みアイテムを表示するかどうか
    ''' </summary>
    ''' <remarks></remarks>
    Private _showProcessedItem As Boolean = True

    ''' <summary>
    ''' 参照先パス
    ''' </summary>
    ''' <remarks></remarks>
    Private _referenceLocation As App.Enums.DataLocation = App.Enums.DataLocation.Local

    ''' <summary>
    ''' マスタファイル名
    ''' </summary>
    ''' <remarks></remarks>
    Private _masterFileName As String = String.Empty

    ''' <summary>
    ''' 保存先
    ''' </summary>
    ''' <remarks></remarks>
    Private _storageDestination As App.Enums.StorageDestination = _
        App.Enums.StorageDestination.Drive1

    ''' <summary>
    ''' <c>True</c> : 伝票を使用(伝票単位で検収)<br/>
    ''' <c>False</c> : 伝票を使用しない(マスタ全体で検収)
    ''' </summary>
    ''' <remarks></remarks>
    Private _useVoucher As Boolean = True

    ''' <summary>
    ''' 商品キーの数
    ''' </summary>
    ''' <remarks></remarks>
    Private _itemKeysCount As Integer = 1

    ''' <summary>
    ''' 伝票列番号
    ''' </summary>
    ''' <remarks></remarks>
    Private _logVoucherColumnNumber As Integer = Integer.MinValue

    ''' <summary>
    ''' 商品列番号{商品キー0列番号, 商品キー1列番号, ..., 商品キー列最大値-1列番号}
    ''' </summary>
    ''' <remarks></remarks>
    Private _logItemKeysColumnNumbers() As Integer

    ''' <summary>
    ''' 数量列番号
    ''' </summary>
    ''' <remarks></remarks>
    Private _logQuantityColumnNumber As Integer = Integer.MinValue

    ''' <summary>
    ''' 現在処理中の伝票番号
    ''' </summary>
    ''' <remarks></remarks>
    Private _currentVoucherNo As String = String.Empty

    ''' <summary>
    ''' テーブルビュー
    ''' </summary>
    ''' <remarks></remarks>
    Protected Property ItemListTableView() As BtTableView
        Get
            Return _itemListTableView
        End Get
        Set(ByVal value As BtTableView)
            _itemListTableView = value
        End Set
    End Property

    ''' <summary>
    ''' 伝票数進捗状況ラベル
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ProgressOfVoucherLabel() As BtLabel
        Get
            Return _progressOfVoucherLabel
        End Get
        Set(ByVal value As BtLabel)
            _progressOfVoucherLabel = value
        End Set
    End Property

    ''' <summary>
    ''' 商品数進捗状況ラベル
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ProgressOfItemLabel() As BtLabel
        Get
            Return _progressOfItemLabel
        End Get
        Set(ByVal value As BtLabel)
            _progressOfItemLabel = value
        End Set
    End Property

    ''' <summary>
    ''' データ形式(メニューやExcel等で使われているやつ)
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property BtDataFormatControl() As BtDataFormatControl
        Get
            Return _btDataFormatControl
        End Get
    End Property

    ''' <summary>
    ''' 表示モード
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DisplayMode() As App.Enums.MasterCheckItemListDisplayMode
        Get
            Return _displayMode
        End Get
        Set(ByVal value As App.Enums.MasterCheckItemListDisplayMode)
            _displayMode = value
        End Set
    End Property

    ''' <summary>
    ''' 処理済みアイテムを表示するかどうか
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShowProcessedItem() As Boolean
        Get
            Return _showProcessedItem
        End Get
        Set(ByVal value As Boolean)
            _showProcessedItem = value
        End Set
    End Property

    ''' <summary>
    ''' 検収マスタのデータであることを容易にするため名称を変更しています
    ''' </summary>
    ''' <param name="dataFormatControl"></param>
    ''' <param name="masterCheckControl"></param>
    ''' <remarks></remarks>
    Public Sub SetMasterCheckInfo(ByVal dataFormatControl As BtDataFormatControl, ByVal masterCheckControl As BtMasterCheckControl)
        '' データ形式
        _btDataFormatControl = dataFormatControl

        ' 伝票を使用するかのチェック
        _useVoucher = Not IsNothing(masterCheckControl.InputVoucher)

        '' 参照先パス
        If IsNothing(masterCheckControl.UserMasterDataInfo) Then
            ' With no user master data info the master is a local file at storage destination plus
            ' file name. Otherwise GetMasterFilePath asks BtMasterCheckUtility for the real-time
            ' master path.
            _referenceLocation = App.Enums.DataLocation.Local
        Else
            _referenceLocation = App.Enums.DataLocation.Remote
        End If

        '' 保存先
        _storageDestination = masterCheckControl.StorageDestination
        '' マスタファイル名
        _masterFileName = masterCheckControl.MasterFileName

        '' 商品キーの数
        _itemKeysCount = masterCheckControl.ItemKeysCount
        '' 商品列番号{商品キー0列番号, 商品キー1列番号, ..., 商品キー列最大値-1列番号}
        ReDim _logItemKeysColumnNumbers(_itemKeysCount - 1)
        '' 伝票列番号
        _logVoucherColumnNumber = masterCheckControl.LogVoucherColumnNumber
        ' Only the first _itemKeysCount entries are copied, so the control's
        ' LogItemKeysColumnNumbers must hold at least that many. A count of zero leaves an empty
        ' array and skips the loop.
        For i As Integer = 0 To _itemKeysCount - 1
            _logItemKeysColumnNumbers(i) = masterCheckControl.LogItemKeysColumnNumbers(i)
        Next
        '' 数量列番号
        _logQuantityColumnNumber = masterCheckControl.LogQuantityColumnNumber

        ' Settings may now point at a different master or different columns, so rows and counts
        ' from the previous setup are removed before any new query runs.
        Call ClearListAndProgressLabel()
    End Sub

    ''' <summary>
    ''' Resets the display to its empty state. Each of the three controls is optional and is touched
    ''' only if it was assigned, so the view or either label may be absent.
    ''' </summary>
    Private Sub ClearListAndProgressLabel()
        If Not IsNothing(_itemListTableView) Then
            ' Clearing the data source and then calling UpdateData(True) is the same pattern
            ' UpdateItemList uses to show new rows. Here it shows no rows.
            _itemListTableView.OriginalDataSource = Nothing
            _itemListTableView.UpdateData(True)
        End If
        If Not IsNothing(_progressOfItemLabel) Then
            ' Only InitialText is reset here; the refresh methods later write Text.
            _progressOfItemLabel.InitialText = String.Format(PROGRESS_LABEL_FORMAT, 0, 0)
        End If
        If Not IsNothing(_progressOfVoucherLabel) Then
            _progressOfVoucherLabel.InitialText = String.Format(PROGRESS_LABEL_FORMAT, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' マスタファイルを閉じます
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseMasterCheckData() Implements IMasterCheckDataOwnerControl.CloseMasterCheckData
        ' The path is recomputed from the current settings, so it matches what OpenDatabase opened
        ' only while SetMasterCheckInfo has not been called again in between. For a local master
        ' with no file name the path is empty.
        DbAccess.Close(GetMasterFilePath())
    End Sub

    ''' <summary>
    ''' 現在の伝票番号に応じたアイテムリストをセットします
    ''' </summary>
    ''' <param name="currentVoucherNo"></param>
    ''' <remarks></remarks>
    Public Sub SetCurrentItemList(ByVal currentVoucherNo As String)
        ' _btDataFormatControl is assigned only in SetMasterCheckInfo. A null here therefore means
        ' setup never ran, and the column number arrays used below have not been sized.
        If IsNothing(_btDataFormatControl) Then
            Exit Sub
        End If
        ' Column numbers default to Integer.MinValue, so this fails until SetMasterCheckInfo
        ' supplies non-negative numbers.
        If Not IsValidDataFormatSetting() Then
            '' データ形式の設定が不正な場合は更新不可能
            Exit Sub
        End If

        '' 現在の伝票番号
        _currentVoucherNo = currentVoucherNo

        '' データベース接続
        If Not OpenDatabase() Then
            ' When the database cannot be opened nothing is cleared, so the previous list and
            ' counts stay on screen.
            Exit Sub
        End If

        '' 表示対象が不正な場合は表示をクリア
        If Not IsValidVoucherNo() Then
            ' Reached only when the voucher is required but empty. The list and both labels drop
            ' to 0/0 instead of showing items from another voucher.
            Call ClearListAndProgressLabel()
            Exit Sub
        End If

        '' 商品リストを設定する
        Call UpdateItemList()

        '' 伝票数の進捗状況を表示
        Call UpdateProgressOfVoucher()

        '' 商品数の進捗状況を表示
        Call UpdateProgressOfItem()
    End Sub

    ''' <summary>
    ''' データ形式の設定が妥当かをチェックします
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsValidDataFormatSetting() As Boolean
        ' The voucher column is needed only when vouchers are in use; without vouchers the join
        ' never references it.
        If _useVoucher Then
            If _logVoucherColumnNumber < 0 Then
                '' 伝票列番号が不正な場合は処理中断
                Return False
            End If
        End If
        ' Every configured item key must map to a log column, since each key becomes one equality
        ' in the join's ON clause.
        For i As Integer = 0 To _itemKeysCount - 1
            If _logItemKeysColumnNumbers(i) < 0 Then
                '' 商品列番号が不正な場合は処理中断
                Return False
            End If
        Next
        ' The quantity column is always required because it feeds the SUM that is subtracted from
        ' REMAINING.
        If _logQuantityColumnNumber < 0 Then
            '' 数量列番号が不正な場合は処理中断
            Return False
        End If

        '' データ形式は正常
        Return True
    End Function

    ''' <summary>
    ''' 商品リストビューアイテムを更新します
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateItemList()
        '' テーブルビューがなければ処理中断
        If IsNothing(_itemListTableView) Then
            ' With no view assigned, no list query runs. The labels are still refreshed by the
            ' caller.
            Exit Sub
        End If

        '' 伝票内商品一覧
        Dim itemList As DataTable = CreateItemList(GetDisplayTarget())
        '' データ表示
        _itemListTableView.OriginalDataSource = itemList
        ' UpdateData(True) runs even when CreateItemList returned Nothing, which leaves the view
        ' empty in the same way ClearListAndProgressLabel does.
        _itemListTableView.UpdateData(True)
    End Sub

    ''' <summary>
    ''' 表示する対象が正しいか判定します
    ''' </summary>
    ''' <returns>表示する対象が正しい場合に <c>True</c></returns>
    ''' <remarks></remarks>
    Private Function IsValidVoucherNo() As Boolean
        ' All three conditions must hold to fail. With vouchers in use, ItemsInVoucher mode and an
        ' empty voucher the check returns False; in AllItems mode the same empty voucher passes.
        If _useVoucher AndAlso _
            String.IsNullOrEmpty(_currentVoucherNo) AndAlso _
            _displayMode = App.Enums.MasterCheckItemListDisplayMode.ItemsInVoucher Then
            '' 伝票カラムを使用している場合、現在の伝票番号がなければ処理中断
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' 表示モードや現在のデータから、取得対象セットとなる伝票番号を取得します
    ''' </summary>
    ''' <returns>取得対象セットとなる伝票番号。すべて対象の場合は空文字列</returns>
    ''' <remarks></remarks>
    Private Function GetDisplayTarget() As String
        ' The result is passed as currentVoucherNo to CreateSelectRemainingOfItemsSql. An empty
        ' string adds no WHERE clause, so every master row is included.
        Select Case _displayMode
            Case App.Enums.MasterCheckItemListDisplayMode.ItemsInVoucher
                Return _currentVoucherNo

            Case App.Enums.MasterCheckItemListDisplayMode.AllItems
                Return String.Empty

            ' Any other mode value falls back to the all-items behavior.
            Case Else '' ない想定
                Return String.Empty

        End Select
    End Function

    ''' <summary>
    ''' 商品数進捗状況を更新します
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateProgressOfItem()
        '' ラベルが設定されていない場合は処理中断
        If IsNothing(_progressOfItemLabel) Then
            ' The item label is optional. Without it, neither count query is run.
            Exit Sub
        End If

        '' 商品取得用SQL
        Dim selectRemainingOfItemsSql As String = CreateSelectRemainingOfItemsSql(GetDisplayTarget())
        '' 商品取得用SQL(未完了商品)
        Dim selectRemainingOfIncompleteItemsSql As String = _
            ModifyCondition(selectRemainingOfItemsSql, False, True, True)
        '' 商品取得用SQL(完了商品を含む)
        Dim selectRemainingOfEnabledItemsSql As String = _
            ModifyCondition(selectRemainingOfItemsSql, False, True, False)

        ' If either query is too long the method returns before counting, and the label keeps its
        ' previous text.
        If SQL_MAX_LENGTH < selectRemainingOfIncompleteItemsSql.Length Then
            Exit Sub
        End If
        If SQL_MAX_LENGTH < selectRemainingOfEnabledItemsSql.Length Then
            Exit Sub
        End If

        ' Neither query uses DISTINCT, so each item row of the subquery returns one voucher value
        ' and the row count equals the number of item rows. allCount counts every row;
        ' incompleteCount counts only rows with REMAINING above zero.
        Dim allCount As Integer = CountSqlData(selectRemainingOfEnabledItemsSql)
        Dim incompleteCount As Integer = CountSqlData(selectRemainingOfIncompleteItemsSql)

        ' 商品の数を更新する
        _progressOfItemLabel.Text = _
            CreateProgressDisplayFormat(allCount, incompleteCount)
    End Sub

    ''' <summary>
    ''' 伝票数進捗状況を更新します
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateProgressOfVoucher()
        '' ラベルが設定されていない場合は処理中断
        If IsNothing(_progressOfVoucherLabel) Then
            ' The voucher label is optional. Without it, no voucher count query is run.
            Exit Sub
        End If

        '' 商品取得用SQL
        Dim selectRemainingOfItemsSql As String = CreateSelectRemainingOfItemsSql(String.Empty)
        ' 商品取得用SQLに伝票数カウントの条件式を取り付けて、カウントする
        '' 残数のある商品を持つ伝票のみ
        Dim selectRemainingOfIncompleteVoucherSql As String = _
            ModifyCondition(selectRemainingOfItemsSql, True, True, True)
        '' すべての伝票
        Dim selectRemainingOfEnabledVoucherSql As String = _
            ModifyCondition(selectRemainingOfItemsSql, True, True, False)

        ' An oversized query leaves the voucher label unchanged.
        If SQL_MAX_LENGTH < selectRemainingOfIncompleteVoucherSql.Length Then
            Exit Sub
        End If
        If SQL_MAX_LENGTH < selectRemainingOfEnabledVoucherSql.Length Then
            Exit Sub
        End If

        ' DISTINCT on the voucher column makes these counts of vouchers. A voucher counts as
        ' incomplete if any of its items still has stock left.
        Dim allCount As Integer = CountSqlData(selectRemainingOfEnabledVoucherSql)
        Dim incompleteCount As Integer = CountSqlData(selectRemainingOfIncompleteVoucherSql)

        '' 伝票数ラベルの更新
        _progressOfVoucherLabel.Text = _
            CreateProgressDisplayFormat(allCount, incompleteCount)
    End Sub

    ''' <summary>
    ''' 全体数と未完了数の差分表示形式文字列を作成します
    ''' </summary>
    ''' <param name="allCount">全体数</param>
    ''' <param name="incompleteCount">未完了数</param>
    ''' <returns>進捗状況の表示に使う文字列</returns>
    ''' <remarks></remarks>
    Private Function CreateProgressDisplayFormat(ByVal allCount As Integer, ByVal incompleteCount As Integer) As String
        ' The label shows the completed count first. With allCount 10 and incompleteCount 3 it
        ' reads "7/10"; with both 0, as after a failed query, it reads "0/0".
        Return String.Format( _
            PROGRESS_LABEL_FORMAT, _
            (allCount - incompleteCount).ToString(System.Globalization.CultureInfo.InvariantCulture), _
            allCount.ToString(System.Globalization.CultureInfo.InvariantCulture) _
        )
    End Function

    ''' <summary>
    ''' SQLを実行して行数をカウントします
    ''' </summary>
    ''' <param name="executeSql">結果が単一伝票コードのSQL</param>
    ''' <returns>結果数</returns>
    ''' <remarks></remarks>
    Private Function CountSqlData(ByVal executeSql As String) As Integer
        '' 単一伝票コードとして設定
        Dim fieldTypePairs As List(Of FieldTypePair) = GetVoucherFieldTypePairs()
        '' 単一伝票コードリストの取得
        Dim result As DataTable = DbAccess.ExecuteQueryTypeSql( _
            _btDataFormatControl.PathWindowsLogDataBase, executeSql, fieldTypePairs)
        '' データ行数を取得
        Dim resultCount As Integer = result.Rows.Count

        '' データを捨てる
        For i As Integer = 0 To result.Columns.Count - 1
            ' Only the row count is needed, so the columns and the table are disposed straight
            ' away.
            result.Columns(i).Dispose()
        Next
        result.Dispose()

        ' The error is read after the count has been taken. If one is pending it is shown and 0 is
        ' returned in place of the count.
        Dim errString As String = ErrorManager.GetError()
        If errString <> Nothing Then
            MessageUtility.ShowMessage(errString)
            Return 0
        End If

        '' 長さ = 件数
        Return resultCount
    End Function

    ''' <summary>
    ''' 伝票を示す列に対するフィールドタイプペアを作成します
    ''' </summary>
    ''' <returns>セットリスト</returns>
    ''' <remarks></remarks>
    Private Function GetVoucherFieldTypePairs() As List(Of FieldTypePair)
        ' A single text column matches the single voucher column that ModifyCondition selects when
        ' isGotOnlyVoucher is True.
        Dim fieldTypePairs As New List(Of FieldTypePair)
        fieldTypePairs.Add(New FieldTypePair("VoucherNo", "text"))
        Return fieldTypePairs
    End Function

    ''' <summary>
    ''' 伝票使用可否から伝票使用状況別商品一覧を行う
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks></remarks>
    Private Function CreateItemList(ByVal displayTarget As String) As DataTable
        ' The list query follows the current display target and, when processed items are hidden,
        ' is already wrapped by ModifyCondition.
        Dim selectSql As String = CreateSelectDisplayItemsSql(displayTarget)
        '' Sqlが長すぎる場合は処理中断
        If SQL_MAX_LENGTH < selectSql.Length Then
            ' Returning Nothing makes UpdateItemList show an empty list rather than stale rows.
            Return Nothing
        End If

        '' 商品リストのフィールドタイプペア設定
        Dim fieldTypePairs As New List(Of FieldTypePair)
        ' Pairs are added in the same order as the columns of the base query's SELECT: voucher,
        ' all master key columns, order count, then the REMAINING alias.
        fieldTypePairs.Add(New FieldTypePair("VoucherNo", "text"))
        ' The query selects all four master key columns, so the configured keys (Item0, Item1 ...)
        ' and the additional info columns after them make four fields together. With two keys:
        ' Item0, Item1, AdditionalInfo2, AdditionalInfo3.
        For i As Integer = 0 To _itemKeysCount - 1
            ' The first _itemKeysCount master key columns are the keys that join to the log, and
            ' they are named Item0, Item1 and so on.
            fieldTypePairs.Add(New FieldTypePair("Item" & i.ToString(System.Globalization.CultureInfo.InvariantCulture), "text"))
        Next
        For i As Integer = _itemKeysCount To BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER.Length - 1
            fieldTypePairs.Add(New FieldTypePair("AdditionalInfo" & i.ToString(System.Globalization.CultureInfo.InvariantCulture), "text"))
        Next
        ' OrderNum receives the master's receiving quantity column and Remaining the computed
        ' REMAINING alias, both read as integers.
        fieldTypePairs.Add(New FieldTypePair("OrderNum", "integer"))
        fieldTypePairs.Add(New FieldTypePair("Remaining", "integer"))
        '' 商品リストの取得
        Dim itemList As DataTable = DbAccess.ExecuteQueryTypeSql(_btDataFormatControl.PathWindowsLogDataBase, selectSql, fieldTypePairs)

        ' On a pending error the message is shown and the list is dropped.
        Dim errString As String = ErrorManager.GetError()
        If errString <> Nothing Then
            MessageUtility.ShowMessage(errString)
            Return Nothing
        End If

        Return itemList
    End Function

    ''' <summary>
    ''' データ表示用の商品情報取得SQLを作成します
    ''' </summary>
    ''' <param name="currentVoucherNo">現在の伝票番号(すべて対象の場合は空文字列)</param>
    ''' <returns>データ表示用の商品情報取得SQL</returns>
    ''' <remarks></remarks>
    Private Function CreateSelectDisplayItemsSql(ByVal currentVoucherNo As String) As String
        '' 商品取得用SQL
        Dim selectRemainingOfItemsSql As String = CreateSelectRemainingOfItemsSql(currentVoucherNo)

        ' With ShowProcessedItem False the base query is wrapped as "SELECT * FROM (base) AS
        ' SUBQUERY WHERE 0 < SUBQUERY.REMAINING". Every column is kept, but rows with nothing left
        ' are dropped.
        If Not (_showProcessedItem) Then
            '' 処理済みアイテムを表示しないように設定している場合
            '' 商品取得用SQLから未完了商品取得用SQL作成
            selectRemainingOfItemsSql = ModifyCondition(selectRemainingOfItemsSql, False, False, True)
        End If

        ' With ShowProcessedItem True the base query is returned unchanged, including fully
        ' processed rows.
        Return selectRemainingOfItemsSql
    End Function

    ''' <summary>
    ''' SQLに抽出条件を加えて返します
    ''' </summary>
    ''' <param name="selectRemainingSql">商品残数量を計算して選択するSQL</param>
    ''' <param name="isDistinct">伝票列に対して一意であることの条件を付加するかどうか</param>
    ''' <param name="isGotOnlyVoucher">伝票列のみを取得するかどうか</param>
    ''' <param name="isGotRemainingItem">残数量があるもののみを対象とするかどうか</param>
    ''' <returns>条件を加えたSQL</returns>
    ''' <remarks></remarks>
    Private Function ModifyCondition( _
        ByVal selectRemainingSql As String, _
        ByVal isDistinct As Boolean, _
        ByVal isGotOnlyVoucher As Boolean, _
        ByVal isGotRemainingItem As Boolean _
    ) As String
        ' Uses the same master field that CreateSelectRemainingOfItemsSql selects first, so
        ' SUBQUERY plus this name resolves to the subquery's voucher column.
        Dim voucherNoField As String = BtMasterCheckUtility.GetMasterFileFieldsInformation()(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field

        Dim stb As New System.Text.StringBuilder()

        ' Builds an outer SELECT over the base query. The base query is never edited; the flags
        ' only change the outer projection and filter.
        stb.Append("SELECT")

        ' DISTINCT is used only for voucher counting, where one voucher with several items must
        ' count once.
        If isDistinct Then
            '' 繰り返し出現する伝票を切り捨てる
            stb.Append(" DISTINCT")
        End If

        ' Qualifying with SUBQUERY avoids ambiguity, since the inner query selects columns from
        ' more than one table.
        If isGotOnlyVoucher Then
            '' 複数項目設定されているため同一名称の回避が必要
            stb.Append(" SUBQUERY." & DbAccess.EncloseDoubleQuotations(voucherNoField))
        Else
            '' すべての項目取得
            stb.Append(" *")
        End If

        '' Add query string.
        stb.Append(" FROM (" & selectRemainingSql & ") AS SUBQUERY")

        ' REMAINING is the alias the base query gives its computed remainder. Zero or negative
        ' values count as done.
        If isGotRemainingItem Then
            '' 残数のある商品のみに絞る
            stb.Append(" WHERE 0 < SUBQUERY.REMAINING")
        End If

        ' With flags True, True, True the result is "SELECT DISTINCT SUBQUERY.<voucher> FROM
        ' (base) AS SUBQUERY WHERE 0 < SUBQUERY.REMAINING", which UpdateProgressOfVoucher counts
        ' as incomplete vouchers.
        Return stb.ToString()
    End Function

    ''' <summary>
    ''' 商品の残数量を計算して選択するSQL文を作成します
    ''' </summary>
    ''' <param name="currentVoucherNo">現在の伝票番号(すべて対象の場合は空文字列)</param>
    ''' <returns>商品の残数量を計算して選択するSQL文</returns>
    ''' <remarks></remarks>
    Private Function CreateSelectRemainingOfItemsSql(ByVal currentVoucherNo As String) As String

        '' ログテーブルがあるかどうか
        Dim HasTableInSql As Boolean

        Dim voucherNoField As String
        Dim itemsField() As String
        Dim receivingQuantityField As String
        Dim reservationQuantityField As String
        Dim incompleteQuantityField As String

        '' ログテーブル側の列名
        Dim logVoucherNoField As String
        Dim logQuantityField As String

        '' マスタとログテーブル分離用
        Const ItemsMasterTable As String = "MASTERTABLE"
        Const ItemsLogTable As String = "LOGTABLE"

        ' Master column names come from BtMasterCheckUtility's field table, indexed by its column
        ' number constants. Log column names come from the data format control.
        Dim fieldsInfo() As FieldTypePair = BtMasterCheckUtility.GetMasterFileFieldsInformation()

        '' マスタ側の列名
        voucherNoField = fieldsInfo(BtMasterCheckUtility.VOUCHER_COLUMN_NUMBER).Field
        ' All master key columns are selected, however many keys are configured. The extras after
        ' _itemKeysCount become the AdditionalInfo columns in CreateItemList.
        ReDim itemsField(BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER.Length - 1)
        For i As Integer = 0 To BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER.Length - 1
            itemsField(i) = fieldsInfo(BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER(i)).Field
        Next
        ' The three master quantity columns come from the order, processed and sent count
        ' positions, and each is subtracted in the REMAINING expression below.
        receivingQuantityField = fieldsInfo(BtMasterCheckUtility.ORDERCOUNT_COLUMN_NUMBER).Field
        reservationQuantityField = fieldsInfo(BtMasterCheckUtility.PROCESSEDCOUNT_COLUMN_NUMBER).Field
        incompleteQuantityField = fieldsInfo(BtMasterCheckUtility.SENTCOUNT_COLUMN_NUMBER).Field

        '' ログテーブル側の商品キー列名
        Dim logItemKeyFields() As String

        ' Starts empty so that, without vouchers, the variable is defined but never used in the
        ' join.
        logVoucherNoField = String.Empty
        ReDim logItemKeyFields(_itemKeysCount)
        ' The voucher log column is resolved only when vouchers are used. Otherwise logVoucherNoField
        ' stays empty and the join never references it.
        If _useVoucher Then
            '' 伝票番号の設定
            logVoucherNoField = _btDataFormatControl.GetLogItem(_logVoucherColumnNumber).TableItemName
        End If

        '' 読み込む商品項目列の取得
        For i As Integer = 0 To _itemKeysCount - 1
            ' Each configured key index is turned into the log table's column name, matching
            ' master key i to log key i in the ON clause.
            logItemKeyFields(i) = _btDataFormatControl.GetLogItem(_logItemKeysColumnNumbers(i)).TableItemName
        Next
        '' 読み込む数量列の取得
        logQuantityField = _btDataFormatControl.GetLogItem(_logQuantityColumnNumber).TableItemName

        '' ログテーブルがあるかどうか
        HasTableInSql = DbAccess.HasTable(_btDataFormatControl.PathWindowsLogDataBase, _btDataFormatControl.TableName)

        '' 商品ごとに数量を残す(伝票No指定を含む)
        ' SQL文の構成(Case2：データに送り数があるタイプの場合)
        Dim selectSql As New System.Text.StringBuilder()

        ' 個々の商品(バーコード)の送り数の合計を計算/返却する
        selectSql.Append("SELECT")

        '' 伝票No
        selectSql.Append(" " & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(voucherNoField) & ",")

        '' アイテムキー
        For i As Integer = 0 To BtMasterCheckUtility.ITEMKEYS_COLUMN_NUMBER.Length - 1
            ' A comma is written before every key column except the first, because the voucher
            ' column already ends with its own comma.
            If i <> 0 Then
                selectSql.Append(",")
            End If
            selectSql.Append(" " & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(itemsField(i)))
        Next

        '' 納品数
        selectSql.Append(", " & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(receivingQuantityField))
        '' 残数 = 納品数 - (検収数 + 仮押さえ数)
        selectSql.Append(", (" & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(receivingQuantityField))
        ' REMAINING = order count - processed count - sent count. For example 10 - 2 - 1 gives 7
        ' before log quantities are taken off.
        selectSql.Append("-" & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(reservationQuantityField))
        selectSql.Append("-" & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(incompleteQuantityField))
        ' Logged quantities are subtracted only when the log table exists. IFNULL turns master
        ' rows with no matching log row into a subtraction of 0. For example, with the master at 7
        ' and log rows of 3 and 2, REMAINING is 2.
        If HasTableInSql Then
            '' ログテーブルがある場合はログの数量も差し引く
            selectSql.Append("-" & "SUM(IFNULL(" & ItemsLogTable & "." & DbAccess.EncloseDoubleQuotations(logQuantityField) & ",0))")
        End If
        '' エイリアスにしなければ実残数がとれない
        selectSql.Append(") AS REMAINING")

        '' 参照先はSubdatabaseから参照されるデータベースからすべてからのデータであり、
        '' Drive1やその他SD等に格納されたエクセルファイル以外を指しています
        '' 理由は、マスターファイルをアップデートした場合、
        '' SD等に格納されたエクセルファイルを更新することは必須条件であること、
        '' 従って、セレクトクエリの構成にある両テーブル間に指定されるOn-statementにて指定されるフィールドが
        '' 異なった場合、正しい連結クエリを形成することは難しいからです。
        selectSql.Append(" FROM " & SUB_DATABASE_ALIAS & "." & DbAccess.EncloseDoubleQuotations("pkdat") & " AS " & ItemsMasterTable)
        ' A LEFT OUTER JOIN keeps master items that have no log rows yet, so they still appear
        ' with their full remaining quantity.
        If HasTableInSql Then
            selectSql.Append(" LEFT OUTER JOIN " & DbAccess.EncloseDoubleQuotations(_btDataFormatControl.TableName) & " AS " & ItemsLogTable)

            '' ログテーブル結合文
            Dim isFirstOnCondition As Boolean = True
            ' With vouchers the voucher equality opens the ON clause, and each item key is then
            ' added with AND.
            If _useVoucher Then
                selectSql.Append(" ON " & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(voucherNoField))
                selectSql.Append(" = " & ItemsLogTable & "." & DbAccess.EncloseDoubleQuotations(logVoucherNoField))
                '' 初回分を消化
                isFirstOnCondition = False
            End If
            ' Without vouchers the first key writes ON and later keys write AND. With two keys
            ' this gives " ON MASTERTABLE.k0 = LOGTABLE.l0 AND MASTERTABLE.k1 = LOGTABLE.l1".
            For i As Integer = 0 To _itemKeysCount - 1
                If isFirstOnCondition Then
                    selectSql.Append(" ON")
                Else
                    selectSql.Append(" AND")
                End If
                selectSql.Append(" " & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(itemsField(i)))
                selectSql.Append(" = " & ItemsLogTable & "." & DbAccess.EncloseDoubleQuotations(logItemKeyFields(i)))
                '' 初回分を消化
                isFirstOnCondition = False
            Next
        End If

        ' 伝票Noが指定されいたら伝票を限定
        If Not (String.IsNullOrEmpty(currentVoucherNo)) Then
            '' 単一伝票に対するもの
            selectSql.Append(" WHERE " & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(voucherNoField))
            ' The voucher is written as a literal with each single quote doubled, so "A'1" becomes
            ' 'A''1'.
            selectSql.Append(" = '" & currentVoucherNo.Replace("'", "''") & "'")
        End If

        ' Rows are grouped by voucher and the configured keys only, so SUM adds up all log rows
        ' matched to one master item.
        selectSql.Append(" GROUP BY " & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(voucherNoField))
        For i As Integer = 0 To _itemKeysCount - 1
            selectSql.Append(", " & ItemsMasterTable & "." & DbAccess.EncloseDoubleQuotations(itemsField(i)))
        Next
        ' Orders the result by the master's ROWID, which keeps the list in master file order.
        selectSql.Append(" ORDER BY " & ItemsMasterTable & ".ROWID")

        Return selectSql.ToString()
    End Function

    ''' <summary>
    ''' データベースを開きます
    ''' </summary>
    ''' <returns>データベースが開けた場合に <c>True</c>を返す</returns>
    ''' <remarks></remarks>
    Private Function OpenDatabase() As Boolean
        '' マスタファイルパス
        Dim masterFilePath As String = GetMasterFilePath()

        '' MasterCheck用に作成した検収受領テーブルのデータベースパス
        Dim pathWindowsLogDataBase As String = PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", _btDataFormatControl.DataBaseName)

        '' データベースを開く
        Return BtMasterCheckUtility.OpenDatabase(pathWindowsLogDataBase, masterFilePath)
    End Function


    ''' <summary>
    ''' Resolves the master location for opening and for closing. A remote reference ignores the
    ''' storage destination and the file name.
    ''' </summary>
    Private Function GetMasterFilePath() As String
        '' 参照先
        If _referenceLocation = App.Enums.DataLocation.Local Then
            ' A local master with no file name gives an empty path; no exception is thrown here.
            If String.IsNullOrEmpty(_masterFileName) Then
                Return String.Empty
            End If
            '' 検収マスタ
            Return System.IO.Path.Combine( _
                PathUtility.StorageTypeToWindowsPath(_storageDestination), _
                _masterFileName _
            )
        Else
            '' サーバマスタファイル
            Return BtMasterCheckUtility.GetRealTimeMasterFilePath()
        End If
    End Function

End Class
