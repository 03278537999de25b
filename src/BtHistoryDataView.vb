' Shows one record at a time from a data format's log table as field/value rows in a two-column
' table view, and lets the user page, edit and delete records. Rows come either from the local log
' database or from a server through RealTimeConnectionController. The host calls SetLogFormat
' first, since it stores the format and wires table and timer events; then BeforeShow to choose
' the data source; then SetCurrentLogData to mark gray rows, count records and show the current
' one. _recordNo, _allRecordCount and _realTimeMaxRecordId are shared by the paging, label and
' fetch code. The field and value lists that ConvertDisplayFormat fills are what edit and delete
' later read back. A short Left/Right press steps one record; held for a second, timers keep
' moving the label's number and the record is fetched only on release.
Option Strict On
''' <summary>
''' 指定したデータフォーマットのファイルの履歴データを表示するコントロール
''' </summary>
Partial Public Class BtHistoryDataView
    Inherits BtScreen

    ''' <summary>現在表示中のログhのﾅﾝﾊﾞﾘﾝｸﾞﾌｨｰﾙﾄﾞだけのデータが格納されたラベルのフォーマット</summary>
    Private Const LOG_NO_LABEL_FORMAT As String = "({0}/{1})"

    ''' <summary>長押しを検知するために必要な押下秒数 ms</summary>
    Private Const TIME_DETECTING_PRESS_AND_HOLD As Integer = 1000

    ''' <summary>長押し時のカウント間隔を決めるタイマーの間隔 ms</summary>
    Private Const COUNT_INTERVAL_TIME As Integer = 100

    ''' <summary>データテーブルの項目名(ID列)</summary>
    Private Const ID_COLUMN As String = "id"


#Region "コンストラクタ・デストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "フィールドプロパティ"

    ''' <summary>ログディスプレイ表示用テーブルビュー</summary>
    Private WithEvents _logDisplayTableView As BtTableView = Nothing
    ''' <summary>
    ''' Must be assigned before SetLogFormat, which sets up this view and attaches its key, scroll
    ''' and focus-transition handlers without checking it for Nothing.
    ''' </summary>
    Public Property LogDisplayTableView() As BtTableView
        Get
            Return _logDisplayTableView
        End Get
        Set(ByVal value As BtTableView)
            _logDisplayTableView = value
        End Set
    End Property

    ''' <summary>レコードナンバーが一つ前のレコードへ移行するボタン</summary>
    Private WithEvents _pageBackwardButton As BtButton = Nothing
    Public Property PageBackwardButton() As BtButton
        Get
            Return _pageBackwardButton
        End Get
        Set(ByVal value As BtButton)
            _pageBackwardButton = value
        End Set
    End Property

    ''' <summary>レコードナンバーが一つ後のレコードへ移行するボタン</summary>
    Private WithEvents _pageForwardButton As BtButton = Nothing
    Public Property PageForwardButton() As BtButton
        Get
            Return _pageForwardButton
        End Get
        Set(ByVal value As BtButton)
            _pageForwardButton = value
        End Set
    End Property

    ''' <summary>ﾚｺｰﾄﾞ削除を行うボタン</summary>
    Private WithEvents _deleteButton As BtButton = Nothing
    ''' <summary>
    ''' Its visibility is overwritten by BeforeShow: it is shown only when records are read from the
    ''' local database.
    ''' </summary>
    Public Property DeleteButton() As BtButton
        Get
            Return _deleteButton
        End Get
        Set(ByVal value As BtButton)
            _deleteButton = value
        End Set
    End Property

    ''' <summary>レコードナンバーとトータルのレコード数を表示するラベル</summary>
    ''' <remarks>例：(0/0)</remarks>
    Private _recordNoLabel As BtLabel = Nothing
    ''' <summary>
    ''' Optional; UpdateLabel does nothing while this is Nothing.
    ''' </summary>
    Public Property RecordNoLabel() As BtLabel
        Get
            Return _recordNoLabel
        End Get
        Set(ByVal value As BtLabel)
            _recordNoLabel = value
        End Set
    End Property

    ''' <summary>レコードを消去するかどうかの判定値</summary>
    Private _dataRemovingEnabled As Boolean = True
    ''' <summary>
    ''' Checked by DeleteButton_Click; when False the delete button does nothing, though F4 still
    ''' clicks it if it is visible.
    ''' </summary>
    Public Property DataRemovingEnabled() As Boolean
        Get
            Return _dataRemovingEnabled
        End Get
        Set(ByVal value As Boolean)
            _dataRemovingEnabled = value
        End Set
    End Property

    ''' <summary>データを修正するかどうかの判定値</summary>
    Private _dataEditingEnabled As Boolean = True
    ''' <summary>
    ''' Checked on Enter in edit mode; when False the table returns to tab-transition mode without
    ''' opening the edit dialog.
    ''' </summary>
    Public Property DataEditingEnabled() As Boolean
        Get
            Return _dataEditingEnabled
        End Get
        Set(ByVal value As Boolean)
            _dataEditingEnabled = value
        End Set
    End Property

#End Region

    ''' <summary>使用するデータフォーマット</summary>
    Private _btDataFormatControl As BtDataFormatControl = Nothing

    ''' <summary>リードしたデータが通信由来かどうか</summary>
    Private _referenceSource As App.Enums.DataLocation = App.Enums.DataLocation.Local

    ''' <summary>対象データベース名</summary>
    Private _logDbName As String = String.Empty

    ''' <summary>対象テーブル名</summary>
    Private _logTableName As String = String.Empty

    ''' <summary>現在表示中のログのレコード番号</summary>
    Private _recordNo As Integer = 0

    ''' <summary>データ件数（DBから取得した直近の件数）</summary>
    Private _allRecordCount As Integer = 0

    ''' <summary>通信の場合の表示中データの最大データＩＤ（オフライン中はデータ件数と一致しない場合がある）</summary>
    Private _realTimeMaxRecordId As Integer = 0

    ''' <summary>長押し検知用のタイマー</summary>
    Private ReadOnly _pressAndHoldDetectionTimer As New Timer

    ''' <summary>長押し中のレコードナンバーカウントをコントロールするタイマー</summary>
    Private ReadOnly _countRecordNoTimer As New Timer

    ''' <summary>現在処理中のキーの種類</summary>
    Private _pressedKey As App.Enums.PressKeyType

    ''' <summary>現在処理中のフィールドタイトル</summary>
    Private ReadOnly _currentRecordField As New List(Of String)

    ''' <summary>現在処理中のフィールドの実値</summary>
    Private ReadOnly _currentRecordValue As New List(Of String)

    ''' <summary>表示前にデータの参照先を決定する</summary>
    Public Sub BeforeShow()
        ' Needs _btDataFormatControl, so SetLogFormat must run first. Only a Remote output
        ' destination can make the source Remote; any other destination reads locally.
        If _btDataFormatControl.OutputDestination = App.Enums.DataLocation.Remote Then
            _referenceSource = App.Enums.DataLocation.Remote
            ' Counts rows still in the format's Windows log database; a non-zero count is what
            ' triggers the question below.
            Dim recordCount As Integer = DbAccess.SelectCount(_btDataFormatControl.PathWindowsLogDataBase, _
                                                              _btDataFormatControl.TableName, _
                                                              Nothing, False, App.Enums.FilteringMatchType.ExactMatch)
            Dim errorString As String = ErrorManager.GetError()
            If errorString <> Nothing Then
                MessageUtility.ShowMessage(errorString)
            End If
            ' When no rows are pending, or the user answers No, the source stays Remote and
            ' records come from the server.
            If 0 < recordCount Then
                If MessageUtility.ShowMessage("未送信のデータが存在します。未送信データを表示しますか？" & vbNewLine & _
                                              "はい：未送信データ" & vbNewLine & _
                                              "いいえ：送信済みデータ", _
                                              String.Empty, _
                                              MessageBoxButtons.YesNo, _
                                              MessageBoxIcon.None, _
                                              MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    _referenceSource = App.Enums.DataLocation.Local
                End If
            End If
        Else
            _referenceSource = App.Enums.DataLocation.Local
        End If
        ' Deleting is only offered for local data; DeleteButton_Click also returns early for
        ' Remote.
        If Not IsNothing(_deleteButton) Then
            _deleteButton.Visible = _referenceSource = App.Enums.DataLocation.Local
        End If
    End Sub

    ''' <summary>データフォーマットを設定して初期化</summary>
    Public Sub SetLogFormat(ByVal btDataFormatControl As BtDataFormatControl)
        ' The display and delete paths use this fixed folder plus the format's database name,
        ' while BeforeShow counts pending rows through PathWindowsLogDataBase.
        _logDbName = PathUtility.Combine("\FlashDisk\BT_FILES\drv1\", btDataFormatControl.DataBaseName)
        _logTableName = btDataFormatControl.TableName
        _btDataFormatControl = btDataFormatControl
        _logDisplayTableView.RowNumberVisible = False      'テーブルビュー表示時は行番号を非表示にする
        _logDisplayTableView.DisplayColumnCount = 2        'フィールドとデータを表示させるカラム数

        ' The default indexed property is set per column, splitting the table width in half and
        ' rounding down. For example, a TableWidth of 235 gives 117 to each column.
        _logDisplayTableView(0) = CInt(Math.Floor(_logDisplayTableView.TableWidth * 50 / 100)) 'フィールドカラム
        _logDisplayTableView.ColumnName(0) = "フィールド"
        _logDisplayTableView(1) = CInt(Math.Floor(_logDisplayTableView.TableWidth * 50 / 100)) 'データカラム
        _logDisplayTableView.ColumnName(1) = "データ"

        'タイマーイベントの設定
        AddHandler _pressAndHoldDetectionTimer.Tick, AddressOf StartPressAndHold
        ' The detection timer is only enabled by StartTimer; its Tick handler StartPressAndHold
        ' then starts the 100 ms counting timer.
        _pressAndHoldDetectionTimer.Interval = TIME_DETECTING_PRESS_AND_HOLD
        _countRecordNoTimer.Interval = COUNT_INTERVAL_TIME
        ' Each call attaches the handlers again, so extra calls to SetLogFormat add more handlers.
        ' The Enabled check at the start of StartPressAndHold makes a repeated Tick invocation
        ' return.
        SetEventHandler()
    End Sub

    ''' <summary>現在のログデータを表示する</summary>
    Public Sub SetCurrentLogData()
        ' The order matters: DisplayRecord clamps _recordNo against the count that
        ' UpdateAllRecordCount has just fetched.
        SetGrayOutInfo()
        UpdateAllRecordCount()
        DisplayRecord()
    End Sub

#Region "処理"

    ''' <summary>
    ''' レコードを表示する
    ''' </summary>
    Private Sub DisplayRecord()
        'テーブルビューが設定されていない場合処理を抜ける
        If IsNothing(_logDisplayTableView) Then
            Return
        End If
        ' With no records, the label shows (0/0) and the view is cleared. Fetching is skipped, so
        ' ValidateRecordNo is never used with a count of 0 here.
        If _allRecordCount <= 0 Then
            UpdateLabel()
            _logDisplayTableView.OriginalDataSource = Nothing
            _logDisplayTableView.UpdateData(True)
            Return
        End If

        ' Clamps to 0 .. _allRecordCount - 1, because the count may have shrunk since the number
        ' was set. For example, with _recordNo 7 and 5 records, record index 4 is shown.
        _recordNo = ValidateRecordNo(_recordNo)
        UpdateLabel()

        'ログデータを抽出してビューに渡す
        Dim convertedDataTable As DataTable
        If _referenceSource = App.Enums.DataLocation.Local Then
            ' Passes 1 and the zero-based _recordNo; the table is disposed after conversion
            ' because ConvertDisplayFormat copies what it needs.
            Using currentData As DataTable = DbAccess.SelectValues(_logDbName, _
                                                                   _logTableName, _
                                                                   Nothing, _
                                                                   Nothing, _
                                                                   False, _
                                                                   App.Enums.FilteringMatchType.ExactMatch, _
                                                                   True, _
                                                                   Nothing, _
                                                                   1, _
                                                                   _recordNo)
                'テーブルビューに適した形に加工する
                convertedDataTable = ConvertDisplayFormat(currentData)
            End Using
        Else
            Dim communicationController As New RealTimeConnectionController

            'リクエストリストに現在のフォーマットが持つフィールドを設定する
            Dim requestFieldList As New List(Of Integer)
            ' Requests every field of the format by index; a format with 4 items sends {0, 1, 2,
            ' 3}.
            For i As Integer = 0 To _btDataFormatControl.Count - 1
                requestFieldList.Add(i)
            Next

            'リクエストをサーバー側に投げる
            Dim conditionList As New List(Of ConditionCollection)
            ' A negative index means the format has no serial-number item, so no condition is sent
            ' and the server applies no serial filter.
            Dim serialNumberItemIndex As Integer = _btDataFormatControl.GetSerialNumberItemIndex
            If 0 <= serialNumberItemIndex Then
                Dim condition As New ConditionCollection(False)
                condition.AddCondition(serialNumberItemIndex, _
                                       SystemParameterUtility.GetSystemParameter(App.Enums.SystemParameterType.SerialNumber), _
                                       App.Enums.FilteringMatchType.ExactMatch)
                conditionList.Add(condition)
            End If
            ' Saved before the server call so the view's mode can be restored after it.
            Dim keyOperationType As App.Enums.KeyOperationType = _logDisplayTableView.KeyOperationType
            ' _realTimeMaxRecordId, from the last count, is passed along with the record number,
            ' so UpdateAllRecordCount must have run for the same server data.
            Using currentData As DataTable = communicationController.SelectOne(String.Empty, _
                                                                               _btDataFormatControl.OutputTargetName, _
                                                                               requestFieldList, _
                                                                               conditionList, _
                                                                               _realTimeMaxRecordId, _
                                                                               _recordNo)
                ' On a communication error, the subclass hook runs and the view is emptied instead
                ' of showing stale rows.
                If ErrorManager.GetCommunicationError Then
                    OnCommunicationErrorOccurred()
                    _logDisplayTableView.OriginalDataSource = Nothing
                    _logDisplayTableView.UpdateData(True)
                    Return
                End If

                'テーブルビューに適した形に加工する
                convertedDataTable = ConvertDisplayFormat(currentData)
            End Using

            ' データ取得処理でKeyOperationTypeが勝手に変わってしまうので、退避していた値で上書きする
            _logDisplayTableView.ChangeMode(keyOperationType)
        End If

        'データをセットしてビューの更新
        _logDisplayTableView.OriginalDataSource = convertedDataTable
        ' The True argument is passed on every path that changes OriginalDataSource in this
        ' method.
        _logDisplayTableView.UpdateData(True)
    End Sub

    ''' <summary>
    ''' グレーアウト表示する項目の配列番号をリストに登録
    ''' </summary>
    ''' <remarks>親にグレーアウト指定項目のリストを投げる時に使用</remarks>
    Private Sub SetGrayOutInfo()
        'テーブルビューが設定されていない場合処理を抜ける
        If IsNothing(_logDisplayTableView) Then
            Return
        End If
        ' Replaced with a fresh list each time, so gray rows from a previous format are not
        ' carried over.
        _logDisplayTableView.GrayoutRowList = New List(Of Integer)
        For i As Integer = 0 To _btDataFormatControl.Count - 1
            Dim currentLogItem As LogItem = _btDataFormatControl.GetLogItem(i)
            ' Display rows follow log item order, so the item index is also the row index. Items
            ' [text, SystemDate, text] give a gray list of {1}.
            If TypeOf (currentLogItem) Is LogItemSystemParameter Then
                _logDisplayTableView.GrayoutRowList.Add(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' テーブルビューで色々表示するために加工する
    ''' </summary>
    ''' <param name="data">変換前のDataTable</param>
    ''' <remarks>レコード数は必ず1になる</remarks>
    Private Function ConvertDisplayFormat(ByVal data As DataTable) As DataTable
        'カラムは2で固定
        Dim convertedRecord As New DataTable
        ' Two untyped columns are added and then set to String: column 0 holds the display name
        ' and column 1 holds the value.
        convertedRecord.Columns.Add()
        convertedRecord.Columns.Add()
        For i As Integer = 0 To convertedRecord.Columns.Count - 1
            convertedRecord.Columns(i).DataType = GetType(String)
        Next
        ' With no rows, the lists from the previous record are left unchanged and the view gets an
        ' empty two-column table.
        If data.Rows.Count <= 0 Then
            Return convertedRecord
        End If
        ' These lists keep every column, hidden ones included, so they are one-to-one with the
        ' fetched table. Edit and delete read them later by position or by the id column name.
        _currentRecordField.Clear()
        _currentRecordValue.Clear()
        Try
            Dim index As Integer = 0
            ' Only row 0 is read; any further rows in the input are ignored.
            For i As Integer = 0 To data.Columns.Count - 1
                _currentRecordField.Add(data.Columns(i).Caption)
                ' DBNull is kept as an empty string in the value list, while the display row gets
                ' the raw cell.
                If TypeOf (data.Rows(0)(i)) Is DBNull Then
                    _currentRecordValue.Add(String.Empty)
                Else
                    _currentRecordValue.Add(CStr(data.Rows(0)(i)))
                End If
                '表示しないフィールドかどうか
                If IsHiddenColumn(data.Columns(i).Caption) Then
                    Continue For
                End If
                ' index counts only visible columns, so display row n is labelled with log item n.
                ' This only holds if the visible columns arrive in the format's item order.
                convertedRecord.Rows.Add(_btDataFormatControl.GetLogItem(index).DisplayName, _
                                         data.Rows(0)(i))
                index += 1
            Next
        Catch ex As Exception
            MessageUtility.ShowMessage("データの表示に失敗しました。")
        End Try
        Return convertedRecord
    End Function

    ''' <summary>
    ''' 指定されたフィールドが隠し属性かどうか判定
    ''' </summary>
    ''' <param name="caption">判定するフィールドタイトル</param>
    ''' <remarks>隠し属性ならTrue、そうでなければFalse</remarks>
    Private Function IsHiddenColumn(ByVal caption As String) As Boolean
        ' True when the caption appears in BtDataFormatControl.NotOutputFields; the match is exact
        ' and case-sensitive.
        Return 0 <= Array.IndexOf(BtDataFormatControl.NotOutputFields, caption)
    End Function

    ''' <summary>
    ''' データ件数を取得、更新する
    ''' </summary>
    Private Sub UpdateAllRecordCount()
        ' Local reads count rows in the table at _logDbName; _realTimeMaxRecordId is only
        ' maintained for the Remote source.
        If _referenceSource = App.Enums.DataLocation.Local Then
            _allRecordCount = DbAccess.SelectCount(_logDbName, _logTableName, Nothing, False, App.Enums.FilteringMatchType.ExactMatch)
            If ErrorManager.GetError() <> Nothing Then
                MessageUtility.ShowMessage("データ件数の取得に失敗しました。")
                _allRecordCount = 0
            End If
        Else
            Dim communicationController As New RealTimeConnectionController

            'フィルタ条件をサーバー側に投げる
            Dim conditionList As New List(Of ConditionCollection)
            Dim serialNumberItemIndex As Integer = _btDataFormatControl.GetSerialNumberItemIndex
            If 0 <= serialNumberItemIndex Then
                Dim condition As New ConditionCollection(False)
                condition.AddCondition(serialNumberItemIndex, _
                                       SystemParameterUtility.GetSystemParameter(App.Enums.SystemParameterType.SerialNumber), _
                                       App.Enums.FilteringMatchType.ExactMatch)
                conditionList.Add(condition)
            End If
            Dim keyOperationType As App.Enums.KeyOperationType = _logDisplayTableView.KeyOperationType
            ' Passes the same serial-number condition as DisplayRecord, so the count and the
            ' fetched records cover the same set.
            Dim selectCountResult As SelectCountResult = communicationController.SelectCount(String.Empty, _btDataFormatControl.OutputTargetName, Nothing, conditionList)
            ' データ取得処理でKeyOperationTypeが勝手に変わってしまうので、退避していた値で上書きする
            _logDisplayTableView.ChangeMode(keyOperationType)

            ' The communication error is checked first, so the subclass hook runs instead of the
            ' generic message. On every failure path, the count and the max id are both reset to
            ' 0, which makes DisplayRecord clear the view.
            If ErrorManager.GetCommunicationError Then
                OnCommunicationErrorOccurred()
                _allRecordCount = 0
                _realTimeMaxRecordId = 0
            ElseIf IsNothing(selectCountResult) Then
                MessageUtility.ShowMessage("データ件数の取得に失敗しました。")
                _allRecordCount = 0
                _realTimeMaxRecordId = 0
            ElseIf ErrorManager.GetError() <> Nothing Then
                MessageUtility.ShowMessage("データ件数の取得に失敗しました。")
                _allRecordCount = 0
                _realTimeMaxRecordId = 0
            Else
                ' MaxRecordId is kept for DisplayRecord's SelectOne call; while offline it can
                ' differ from Count.
                _allRecordCount = selectCountResult.Count
                _realTimeMaxRecordId = selectCountResult.MaxRecordId
            End If
        End If
    End Sub

    ''' <summary>
    ''' レコードラベルを更新
    ''' </summary>
    Private Sub UpdateLabel()
        ' Can run on every counting-timer tick, so it only changes the label text and does not
        ' touch the table view.
        If IsNothing(_recordNoLabel) Then
            Return
        End If
        ' The number is shown one-based; for example, _recordNo 2 with 10 records gives (3/10).
        If _allRecordCount = 0 Then
            _recordNoLabel.Text = String.Format(LOG_NO_LABEL_FORMAT, 0, 0)
        Else
            _recordNoLabel.Text = String.Format(LOG_NO_LABEL_FORMAT, _recordNo + 1, _allRecordCount)
        End If
    End Sub

    ''' <summary>
    ''' 編集ダイアログの作成
    ''' </summary>
    ''' <returns>編集ダイアログ</returns>
    ''' <param name="logItem">編集するフィールドのログアイテム</param>
    Private Function CreateEditDialog(ByVal logItem As LogItem, _
                                      displayField As String, _
                                      value As String) As HistoryDataEditDialog
        ' Screen-data items get an edit area built from their LogItemScreenData; every other item
        ' type gets a plain text area.
        If TypeOf logItem Is LogItemScreenData Then
            Return SetDialogConfig(displayField, value, CType(logItem, LogItemScreenData))
        End If
        Return SetDialogConfig(displayField, value)
    End Function

    ''' <summary>
    ''' 編集ダイアログのテキスト設定
    ''' </summary>
    Private Function SetDialogConfig(ByVal field As String, value As String, screenData As LogItemScreenData) As HistoryDataEditDialog
        ' Builds the dialog with the screen-data edit area and places it at the position that
        ' LayoutUtility computes from the dialog's size.
        Dim historyDataEditDialog As New HistoryDataEditDialog
        'タイトル設定
        historyDataEditDialog.FieldNameText = field
        'データ部分設定
        historyDataEditDialog.CreateEditArea(value, screenData)
        '表示位置を調整
        historyDataEditDialog.Location = LayoutUtility.CalculateDisplayLocation(historyDataEditDialog.Size)
        Return historyDataEditDialog
    End Function

    ''' <summary>
    ''' Text-only variant for items that are not screen data; it is laid out the same way as the
    ''' overload above.
    ''' </summary>
    Private Function SetDialogConfig(ByVal field As String, value As String) As HistoryDataEditDialog
        Dim historyDataEditDialog As New HistoryDataEditDialog
        'タイトル設定
        historyDataEditDialog.FieldNameText = field
        'データ部分設定
        historyDataEditDialog.CreateTextEditArea(value)
        '表示位置を調整
        historyDataEditDialog.Location = LayoutUtility.CalculateDisplayLocation(historyDataEditDialog.Size)
        Return historyDataEditDialog
    End Function

    ''' <summary>
    ''' 新しいデータを設定
    ''' </summary>
    ''' <param name="field">対象のフィールド</param>
    ''' <param name="value">設定するデータの値</param>
    Private Sub SetNewData(ByVal field As String, value As String)
        Dim errorString As String
        ' Relies on the last converted record having an id column. IndexOf returns -1 otherwise,
        ' and reading _currentRecordValue(-1) below would throw.
        Dim idIndex As Integer = _currentRecordField.IndexOf(ID_COLUMN)

        '更新するデータのリストを設定するリスト作成
        Dim newData As New List(Of FieldValuePair)
        ' The update carries the edited field plus the refreshed date and time fields added in the
        ' loop, not the whole row.
        newData.Add(New FieldValuePair(field, value))
        'タイトルと実際の値を作成
        For index As Integer = 0 To _btDataFormatControl.Count - 1
            Dim currentLogItem As LogItem = _btDataFormatControl.GetLogItem(index)
            If Not TypeOf (currentLogItem) Is LogItemSystemParameter Then
                Continue For
            End If
            Dim currentLogItemSP As LogItemSystemParameter = CType(currentLogItem, LogItemSystemParameter)
            If (currentLogItemSP.SystemParameter() = App.Enums.SystemParameterType.SystemDate) Then
                ' Converts the item's LogData from the common date format and writes it back in
                ' this item's own date format and separator. If the conversion reports an error,
                ' nothing is written.
                Dim targetDate As Date = DateUtility.ToDateFromCommonFormat(currentLogItemSP.LogData)
                newData.Add(New FieldValuePair(_currentRecordField(index + 1), DateUtility.FormatDate(targetDate, currentLogItem.DateFormatType, currentLogItem.DateSeparatorType)))
                errorString = ErrorManager.GetError()
                If errorString <> Nothing Then
                    MessageUtility.ShowMessage(errorString)
                    Return
                End If
            End If
            If (currentLogItemSP.SystemParameter() = App.Enums.SystemParameterType.SystemTime) Then
                ' Same as the date case but uses the item's time format. An error here also aborts
                ' before the database is touched.
                Dim targetTime As Date = TimeUtility.ToTimeFromCommonFormat(currentLogItemSP.LogData)
                newData.Add(New FieldValuePair(_currentRecordField(index + 1), TimeUtility.FormatTime(targetTime, currentLogItem.TimeFormatType)))
                errorString = ErrorManager.GetError()
                If errorString <> Nothing Then
                    MessageUtility.ShowMessage(errorString)
                    Return
                End If
            End If
        Next

        'IDカラムの設定
        Dim conditionList As New List(Of FieldValuePair)
        ' The update condition matches the current record by its id value.
        conditionList.Add(New FieldValuePair(ID_COLUMN, _currentRecordValue(idIndex)))

        Dim currentRowData As New List(Of FieldValuePair)
        ' Builds the full row as it would look after the edit, for the size check only. Each field
        ' keeps its current value except the edited one, which takes the new value.
        For i As Integer = 0 To _btDataFormatControl.Count - 1
            Dim rowField As String = _currentRecordField(i + 1)
            Dim rowValue As String = _currentRecordValue(i + 1)
            If field = _currentRecordField(i + 1) Then
                rowValue = value
            End If
            currentRowData.Add(New FieldValuePair(rowField, rowValue))
        Next

        '更新予定データがバッファサイズを超えていないか確認
        If _btDataFormatControl.IsRecordDataSizeOver(currentRowData) Then
            MessageUtility.ShowMessage("出力データの最大サイズを超えています。")
            Return
        End If

        'データの更新
        DbAccess.UpdateValue(_logDbName, _logTableName, newData, conditionList, False)
        errorString = ErrorManager.GetError()
        If errorString <> Nothing Then
            MessageUtility.ShowMessage(errorString)
        Else
            ' ログデータ更新
            UpdateLogData()
        End If
    End Sub

    ''' <summary>
    ''' 次のレコードへ移る
    ''' </summary>
    Public Sub ShowNextRecord()
        ' Clamps before fetching, so pressing Next on the last record shows that same record
        ' again. With no records the number becomes -1, and DisplayRecord only shows (0/0).
        _recordNo = ValidateRecordNo(_recordNo + 1)
        DisplayRecord()
    End Sub

    ''' <summary>
    ''' 前のレコードへ移る
    ''' </summary>
    Public Sub ShowPreviousRecord()
        ' On the first record, 0 - 1 is clamped back to 0, so the same record is shown again.
        _recordNo = ValidateRecordNo(_recordNo - 1)
        DisplayRecord()
    End Sub

    ''' <summary>
    ''' 渡されたレコードナンバーがデータベース内のレコード数を超えていないか確認、超えていれば最後のレコードの値を返す
    ''' </summary>
    ''' <param name="currentRecordNo">現在のレコード数</param>
    ''' <returns>利用可能なレコードナンバー</returns>
    Private Function ValidateRecordNo(ByVal currentRecordNo As Integer) As Integer
        ' The upper bound is checked first, so a count of 0 returns -1 rather than 0. With 5
        ' records, an input of 7 gives 4 and an input of -1 gives 0.
        If _allRecordCount - 1 < currentRecordNo Then
            Return _allRecordCount - 1
        Else
            Dim returnValue As Integer = currentRecordNo
            If returnValue < 0 Then
                returnValue = 0
            End If
            Return returnValue
        End If
    End Function

    ''' <summary>
    ''' 押下を検知するためのタイマーを起動
    ''' </summary>
    ''' <param name="keyType">押されているキーの種類</param>
    Private Sub StartTimer(ByVal keyType As App.Enums.PressKeyType)
        ' Ignores repeated scroll events while either timer runs. This keeps the 1000 ms wait from
        ' restarting and stops counting from resetting mid-hold.
        If _pressAndHoldDetectionTimer.Enabled Then
            Return
        End If
        If _countRecordNoTimer.Enabled Then
            Return
        End If
        ' The key is recorded here so that StartPressAndHold and StopTimer know which direction to
        ' use.
        _pressedKey = keyType
        _pressAndHoldDetectionTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' タイマーをオフにして、レコードナンバーのカウントを停止する
    ''' </summary>
    Private Sub StopTimer()
        ' Checked before the timers are switched off: it tells a long press, where counting ran,
        ' from a short one.
        Dim isTickEventFired As Boolean = _countRecordNoTimer.Enabled
        _pressAndHoldDetectionTimer.Enabled = False
        _countRecordNoTimer.Enabled = False
        ' Both handlers are removed, whichever was attached; removing one that is not attached has
        ' no effect. Without this, each hold would add another handler, and one tick would move
        ' the number more than once.
        RemoveHandler _countRecordNoTimer.Tick, AddressOf CountUp
        RemoveHandler _countRecordNoTimer.Tick, AddressOf CountDown

        ' After a hold, the label already shows the target number, so only the fetch is needed.
        ' After a short press, a single step is taken in the pressed direction.
        If isTickEventFired Then
            DisplayRecord()
        Else
            Select Case _pressedKey
                Case App.Enums.PressKeyType.Right
                    ShowNextRecord()
                Case App.Enums.PressKeyType.Left
                    ShowPreviousRecord()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' 編集されたデータを親に格納
    ''' </summary>
    Protected Overridable Sub UpdateOwnerLogData()
    End Sub

    ''' <summary>
    ''' 通信処理中にエラーが発生した場合に行う処理
    ''' </summary>
    Protected Overridable Sub OnCommunicationErrorOccurred()
    End Sub

#End Region

#Region "F2ファンクションキーのアクション"

    ''' <summary>
    ''' Forwards F2 to the backward button only while it is visible; it takes focus and is then
    ''' clicked.
    ''' </summary>
    Protected Overrides Sub F2KeyAction(ByVal eventArgs As EventArgs)
        If Not IsNothing(_pageBackwardButton) Then
            If Not _pageBackwardButton.Visible Then
                Return
            End If
            _pageBackwardButton.Focus()
            _pageBackwardButton.PerformClick()
        End If
    End Sub

#End Region

#Region "F3ファンクションキーのアクション"

    ''' <summary>
    ''' Forwards F3 to the forward button only while it is visible, in the same way as F2.
    ''' </summary>
    Protected Overrides Sub F3KeyAction(ByVal eventArgs As EventArgs)

        If Not IsNothing(_pageForwardButton) Then
            If Not _pageForwardButton.Visible Then
                Return
            End If
            _pageForwardButton.Focus()
            _pageForwardButton.PerformClick()
        End If
    End Sub

#End Region

#Region "F4ファンクションキーのアクション"

    ''' <summary>
    ''' Forwards F4 to the delete button, which BeforeShow hides for Remote data, so F4 does nothing
    ''' there.
    ''' </summary>
    Protected Overrides Sub F4KeyAction(ByVal eventArgs As EventArgs)

        If Not IsNothing(_deleteButton) Then
            If Not _deleteButton.Visible Then
                Return
            End If
            _deleteButton.Focus()
            _deleteButton.PerformClick()
        End If
    End Sub

#End Region

#Region "クリティカルロジック"

    ''' <summary>入力値フォーマット変更後、テーブルビューの内容を更新する</summary>
    Private Sub ExecuteTableViewIrregularFocusTransition()
        ' Redisplays only when the table reports that it carried out the transition.
        If _logDisplayTableView.ExecuteIrregularFocusTransition() Then
            DisplayRecord()
        End If
    End Sub

    ''' <summary>
    ''' 通常処理時のキーアップイベントの処理
    ''' </summary>
    ''' <remarks>レコードナンバーカウント中にキーが上がったら停止する</remarks>
    Private Sub LogDisplayGirdBoxInTabTransition_KeyUp(ByVal sender As Object, _
                                                       ByVal e As KeyEventArgs)
        ' Releasing Left or Right ends a press. Via StopTimer this shows either a single step or
        ' the record reached by counting.
        Select Case e.KeyCode
            ' 右キーか左キーならばタイマーを停止する
            Case Keys.Left, Keys.Right
                If (_countRecordNoTimer.Enabled OrElse _pressAndHoldDetectionTimer.Enabled) Then
                    StopTimer()
                End If

        End Select
    End Sub

    ''' <summary>
    ''' 通常処理時のキーダウンイベントの処理
    ''' </summary>
    ''' <remarks>レコードナンバーカウント中にキーが押されたら停止する</remarks>
    Private Sub LogDisplayGridBoxInTabTransition_KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter in tab mode switches to edit mode unless the table is already in edit mode
                ' or there are no records. Counting is stopped first so the record being edited is
                ' the one on screen.
                If _logDisplayTableView.KeyOperationType = App.Enums.KeyOperationType.EditMode Then
                    Return
                End If
                If _allRecordCount = 0 Then
                    Return
                End If
                If _countRecordNoTimer.Enabled Then
                    StopTimer()
                End If
                _logDisplayTableView.ChangeMode(App.Enums.KeyOperationType.EditMode)
            Case Else
                ' Any other key stops the counting as well; StopTimer then fetches the record
                ' currently shown on the label.
                If _countRecordNoTimer.Enabled Then
                    StopTimer()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' ログディスプレイの右左キー押下時にタイマー処理をキック
    ''' </summary>
    Private Sub LogDisplayTableView_OnScroll(ByVal e As KeyEventArgs)
        ' Only Left and Right start press detection; other scroll keys are ignored here.
        Select Case e.KeyCode
            Case Keys.Right
                StartTimer(App.Enums.PressKeyType.Right)
            Case Keys.Left
                StartTimer(App.Enums.PressKeyType.Left)
        End Select
    End Sub

    ''' <summary>
    ''' フォーカス移動用のキーダウンイベント
    ''' 前後のコントロールにフォーカスを移す
    ''' </summary>
    ''' <remarks>レコードナンバーカウント中なら処理を停止する</remarks>
    Private Sub LogDisplayTableView_OnFocusTransition(ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Up
                ' Up and Down are consumed here, so they move focus to the neighbouring control
                ' instead of scrolling the table. Any running count is committed first.
                e.Handled = True
                If _countRecordNoTimer.Enabled Then
                    StopTimer()
                End If
                FocusTransitionUtility.MovePreviousControl(LogDisplayTableView)
            Case Keys.Down
                e.Handled = True
                If _countRecordNoTimer.Enabled Then
                    StopTimer()
                End If
                FocusTransitionUtility.MoveNextControl(LogDisplayTableView)
        End Select
    End Sub

    ''' <summary>
    ''' 編集処理時のキーダウンイベントの処理
    ''' </summary>
    Private Sub LogDisplayGridBoxInEditMode_KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode
            Case Keys.Enter
                ' Remote records cannot be edited, so Enter just returns to tab mode.
                If _referenceSource = App.Enums.DataLocation.Remote Then
                    _logDisplayTableView.ChangeMode(App.Enums.KeyOperationType.TabTransition)
                    ExecuteTableViewIrregularFocusTransition()
                    Return
                End If

                If Not _dataEditingEnabled Then
                    _logDisplayTableView.ChangeMode(App.Enums.KeyOperationType.TabTransition)
                    ExecuteTableViewIrregularFocusTransition()
                    Return
                End If

                ' The table switches itself to edit mode on Enter before this handler runs, so the
                ' tab-transition check is not reached: with no records there is no row to edit.
                If _allRecordCount = 0 Then
                    _logDisplayTableView.ChangeMode(App.Enums.KeyOperationType.TabTransition)
                    Return
                End If

                Dim displayField As String
                Dim targetField As String
                Dim value As String
                Try
                    '選択中のセルの表示名と実際のフィールド名・値を取得する
                    Dim currentRowIndex As Integer = _logDisplayTableView.CurrentRowIndex
                    ' Column 0 holds the display name. The real field name and value are read at
                    ' row + 1, because the first fetched column has no display row.
                    displayField = CStr(_logDisplayTableView.GetCellData(0, currentRowIndex))
                    targetField = _currentRecordField(currentRowIndex + 1)
                    value = _currentRecordValue(currentRowIndex + 1)

                Catch ex As Exception
                    ' If the row cannot be mapped, for example when the index is past the end of
                    ' the lists, Enter is ignored without a message.
                    Return
                End Try

                ' Row index equals log item index, because ConvertDisplayFormat labels rows in
                ' item order.
                Dim logItem As LogItem = _btDataFormatControl.GetLogItem(_logDisplayTableView.CurrentRowIndex)

                ' システムパラメータ項目(グレーアウト項目)の場合は編集しない
                If TypeOf logItem Is LogItemSystemParameter Then
                    'グレーアウト
                    _logDisplayTableView.ChangeMode(App.Enums.KeyOperationType.TabTransition)
                    ' These are the rows that SetGrayOutInfo marked gray, so Enter on them never
                    ' opens a dialog.
                    ExecuteTableViewIrregularFocusTransition()
                    Return
                End If

                ' 編集ダイアログのインスタンス生成
                Dim historyDataEditDialog As HistoryDataEditDialog = CreateEditDialog(logItem, displayField, value)
                ' 編集ダイアログの表示
                If historyDataEditDialog.ShowDialog = DialogResult.OK Then
                    ' データの更新
                    SetNewData(targetField, historyDataEditDialog.GetNewValue)
                End If
                ' データの再表示
                DisplayRecord()
                ' 親に編集結果を渡す
                UpdateOwnerLogData()

                'ログディスプレイの編集が終わったのでインスタンスを破棄
                historyDataEditDialog.Dispose()
                ' Redisplay and the owner update run whether or not the dialog returned OK.
                ' Marking the key handled keeps the table from handling this Enter again.
                e.Handled = True
                _logDisplayTableView.ChangeMode(App.Enums.KeyOperationType.TabTransition)
                ExecuteTableViewIrregularFocusTransition()
        End Select
    End Sub


    ''' <summary>テーブルビューのキー・スクロール・フォーカス遷移イベントを登録する</summary>
    Private Sub SetEventHandler()
        ' KeyDown goes through a dispatcher that checks the table's current mode. KeyUp always
        ' uses the tab-transition handler, because releasing Left or Right must stop the timers in
        ' either mode.
        AddHandler _logDisplayTableView.KeyDown, AddressOf LogDisplayTableView_KeyDown
        AddHandler _logDisplayTableView.KeyUp, AddressOf LogDisplayGirdBoxInTabTransition_KeyUp
        AddHandler _logDisplayTableView.VScroll, AddressOf LogDisplayTableView_OnScroll
        AddHandler _logDisplayTableView.FocusTransition, AddressOf LogDisplayTableView_OnFocusTransition
    End Sub

    ''' <summary>
    ''' Dispatches on the mode at the moment of the key press, so the Enter that switches to edit
    ''' mode is not also handled as an edit-mode Enter.
    ''' </summary>
    Private Sub LogDisplayTableView_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        '選択中のモードによって処理を振り分け
        If LogDisplayTableView.KeyOperationType = App.Enums.KeyOperationType.TabTransition Then
            LogDisplayGridBoxInTabTransition_KeyDown(e)
        Else
            LogDisplayGridBoxInEditMode_KeyDown(e)
        End If

    End Sub

#End Region

#Region "イベントハンドラ"

    ''' <summary>
    ''' Button clicks step immediately with no timers. F2 and F3 reach these through PerformClick.
    ''' </summary>
    Private Sub PreviousRecordButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _pageBackwardButton.Click
        ShowPreviousRecord()
    End Sub

    Private Sub NextRecordButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _pageForwardButton.Click
        ShowNextRecord()
    End Sub

    ''' <summary>
    ''' Remote data and DataRemovingEnabled = False make the button do nothing, even when F4
    ''' forwards to it.
    ''' </summary>
    Private Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _deleteButton.Click
        If _referenceSource = App.Enums.DataLocation.Remote Then
            Return
        End If
        If Not _dataRemovingEnabled Then
            Return
        End If

        '削除方式を選択するダイアログを表示
        Dim deleteConfirmationDialog As New DeleteConfirmationDialog
        '表示位置を調整
        deleteConfirmationDialog.Location = LayoutUtility.CalculateDisplayLocation(deleteConfirmationDialog.Size)
        ' The deletion type is read after the dialog closes and before it is disposed. The dialog
        ' is shown even when there are no records; the count is only checked afterwards.
        deleteConfirmationDialog.ShowDialog()
        Dim logDeleteType As App.Enums.LogDeleteType = deleteConfirmationDialog.GetLogDeleteType
        deleteConfirmationDialog.Dispose()
        If _allRecordCount = 0 Then
            Return
        End If
        If logDeleteType = App.Enums.LogDeleteType.Cancel Then
            Return
        End If
        'レコードを削除してもいい？
        Dim res As DialogResult = MessageUtility.ShowMessage("削除しても良いですか？", _
                                        "警告", _
                                        MessageBoxButtons.YesNo, _
                                        MessageBoxIcon.Exclamation, _
                                        MessageBoxDefaultButton.Button2)
        If res = Windows.Forms.DialogResult.No Then
            Return
        End If

        'レコードを削除
        Dim errorString As String
        Select Case logDeleteType
            Case App.Enums.LogDeleteType.OneRecord
                ' Deletes the current record by its id, taken from the lists of the last converted
                ' record. An empty condition list in the other case removes every row in the
                ' table.
                Dim idIndex As Integer = _currentRecordField.IndexOf(ID_COLUMN)
                Dim conditionList As New List(Of FieldValuePair)
                conditionList.Add(New FieldValuePair(ID_COLUMN, _currentRecordValue(idIndex)))
                DbAccess.DeleteRecord(_logDbName, _logTableName, conditionList, False)
            Case App.Enums.LogDeleteType.AllRecords
                DbAccess.DeleteRecord(_logDbName, _logTableName, New List(Of FieldValuePair), False)
        End Select
        ' An error is shown, but the count and view are refreshed anyway. Deleting the last of 5
        ' records at index 4 leaves 4 records, and the index is clamped to 3.
        errorString = ErrorManager.GetError()
        If errorString <> Nothing Then
            MessageUtility.ShowMessage(errorString)
        End If
        ' データ件数を再取得
        UpdateAllRecordCount()
        'レコードの再表示
        DisplayRecord()
        ' 親に編集結果を渡す
        UpdateOwnerLogData()
    End Sub

#Region "長押し検知のタイマーイベント"

    ''' <summary>
    ''' 長押しを検知した場合の連続カウントの発生
    ''' </summary>
    ''' <remarks>レコードナンバーのカウントをするタイマーを起動させて、そのためのイベントハンドラを設定する</remarks>
    Private Sub StartPressAndHold(ByVal sender As Object, ByVal e As EventArgs)
        ' Returns once the timer is off, which happens when StopTimer has already run or an
        ' earlier handler for the same tick has acted. Disabling it next makes this a one-shot
        ' detection.
        If Not _pressAndHoldDetectionTimer.Enabled Then
            Return
        End If
        _pressAndHoldDetectionTimer.Enabled = False
        ' Attaches exactly one counting handler for the recorded direction; StopTimer removes it.
        ' Holding about 1.5 s gives the detection at 1000 ms and then about 5 ticks of 100 ms.
        If _pressedKey = App.Enums.PressKeyType.Right Then
            AddHandler _countRecordNoTimer.Tick, AddressOf CountUp
        ElseIf _pressedKey = App.Enums.PressKeyType.Left Then
            AddHandler _countRecordNoTimer.Tick, AddressOf CountDown
        Else
            Return
        End If
        _countRecordNoTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' 1つずつ値を増やすイベントハンドラ
    ''' </summary>
    Private Sub CountUp(ByVal sender As Object, ByVal e As EventArgs)
        ' Skips ticks once counting has stopped. Each tick only moves the number and updates the
        ' label; the record itself is fetched when StopTimer runs.
        If Not _countRecordNoTimer.Enabled Then Return

        ' Clamped at the last record, so holding Right on the last record leaves the number there.
        _recordNo = ValidateRecordNo(_recordNo + 1)
        UpdateLabel()
    End Sub

    ''' <summary>
    ''' 1つずつ値を減らすイベントハンドラ
    ''' </summary>
    Private Sub CountDown(ByVal sender As Object, ByVal e As EventArgs)
        If Not _countRecordNoTimer.Enabled Then Return

        ' Clamped at 0, so holding Left stops at the first record.
        _recordNo = ValidateRecordNo(_recordNo - 1)
        UpdateLabel()
    End Sub

#End Region

#End Region

End Class
