' Provides a lookup input that takes a search key in a BtTextBox and shows the matching value from
' a master database file, either in a separate BtLabel or by overwriting the text box. When the
' text box raises DataInput, the event is forwarded under this component, and the current
' key/replacement pair is then stored as a shared parameter. A DataInput listener can call
' ReplaceInput, which queries table "htdat" and updates both the display and the pair. The pair in
' _keyAndReplacementValue is the single source for logging (index 0 is the key, index 1 is the
' replacement) and for the collation list. Reset clears the pair and the display, then restores
' any shared value.
Imports app.ApplicationUtility
Imports App.DbAccess

''' <summary>
''' BtLookUpBoxクラス
''' </summary>
''' <remarks></remarks>
Public Class BtLookUpBox
    Inherits System.ComponentModel.Component
    Implements ICollationTarget
    Implements IMasterDataOwnerControl
    Implements ILogItemControl
    Implements IBtInputComponent
    Implements ISharedParameterInputTool

    ''' <summary>
    ''' Appended to Name by GetControlName to form the two log column names, e.g. Name "Item" gives
    ''' "Item_SearchKey" for index 0 and "Item_SearchResult" for index 1.
    ''' </summary>
    Private Const KEY_SUFFIX As String = "_SearchKey"
    Private Const RESULT_SUFFIX As String = "_SearchResult"

    Private _name As String
    ''' <summary>
    ''' Event handlers are attached with AddHandler in the InputTextBoxToolSettings setter, so
    ''' assign the box through that property rather than this field.
    ''' </summary>
    Private WithEvents _inputTextBoxToolSettings As BtTextBox = Nothing
    Private WithEvents _replacementLabelSettings As BtLabel = Nothing
    ''' <summary>
    ''' When True, the key stays in the text box and the replacement goes to the label as a second
    ''' log item; when False, Replace overwrites the text box text with the replacement and the
    ''' label is never touched.
    ''' </summary>
    Private _isDisplayedSeparatelyInputAndReplacement As Boolean = True
    ''' <summary>
    ''' Controls whether a failed lookup shows the error message and rejects the input (False
    ''' result) or is accepted silently with an empty replacement.
    ''' </summary>
    Private _showNotFoundMasterDataError As Boolean = True
    Private _masterFileName As String = String.Empty
    Private _storageDestination As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1
    ''' <summary>
    ''' Stays Nothing until the first AddCollationValue, and ClearCollationValue sets it back to
    ''' Nothing; readers treat Nothing as an empty list.
    ''' </summary>
    Private _collationValues As List(Of LookUpValuePair) = Nothing
    ''' <summary>
    ''' The one live key/replacement pair; the reference is fixed and only its two values change,
    ''' and AddCollationValue copies them into a new pair.
    ''' </summary>
    Private ReadOnly _keyAndReplacementValue As New LookUpValuePair
    Private _isShared As Boolean = False
    Private _sharedParameterKey As String = String.Empty
    Private _sharedParameterClearTiming As App.Enums.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None

    ''' <summary>
    ''' コントロールの名称を取得or設定します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    ''' <summary>
    ''' コントロール自身のタブインデックスを取得します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TabIndex() As Integer Implements IBtInputComponent.TabIndex
        Get
            ' Falls back to 0 when no text box is assigned.
            Return GetTabIndex(_inputTextBoxToolSettings)
        End Get
    End Property
    ''' <summary>
    ''' 表示状態を取得します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Visible() As Boolean Implements IBtInputComponent.Visible
        Get
            ' Reports hidden when no text box is assigned.
            Return GetVisible(_inputTextBoxToolSettings)
        End Get
    End Property
    ''' <summary>
    ''' コントロール設定情報(Key用)を設定します
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property InputTextBoxToolSettings() As BtTextBox
        Get
            Return _inputTextBoxToolSettings
        End Get
        Set(ByVal value As BtTextBox)
            ' Detaching clears IsPartOfControl and removes both handlers, so a replaced box no
            ' longer raises input or focus events into this component; without this, old and new
            ' boxes would both feed it.
            If Not IsNothing(_inputTextBoxToolSettings) Then
                _inputTextBoxToolSettings.IsPartOfControl = False
                RemoveHandler _inputTextBoxToolSettings.DataInput, AddressOf InputTextBoxInputted
                RemoveHandler _inputTextBoxToolSettings.FocusTransitionRequested, AddressOf InputTextBoxFocusTransitionRequested
            End If
            _inputTextBoxToolSettings = value
            If Not IsNothing(_inputTextBoxToolSettings) Then
                _inputTextBoxToolSettings.IsPartOfControl = True
                AddHandler _inputTextBoxToolSettings.DataInput, AddressOf InputTextBoxInputted
                AddHandler _inputTextBoxToolSettings.FocusTransitionRequested, AddressOf InputTextBoxFocusTransitionRequested
            End If
        End Set
    End Property
    ''' <summary>
    ''' コントロール設定情報(Replacement用)を設定します
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ReplacementLabelSettings() As BtLabel
        Get
            Return _replacementLabelSettings
        End Get
        Set(ByVal value As BtLabel)
            ' The label only receives the IsPartOfControl flag; it has no events to wire.
            If Not IsNothing(_replacementLabelSettings) Then
                _replacementLabelSettings.IsPartOfControl = False
            End If
            _replacementLabelSettings = value
            If Not IsNothing(_replacementLabelSettings) Then
                _replacementLabelSettings.IsPartOfControl = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' コントロールにはKeyとReplacementを表示し、どちらの項目もLogにはログを出力する場合、Trueを、
    ''' コントロールにはKeyのみが表示され、Replacementも含めてログをKeyとして出力したい場合、Falseを設定します
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property IsDisplayedSeparatelyInputAndReplacement() As Boolean
        Get
            Return _isDisplayedSeparatelyInputAndReplacement
        End Get
        Set(ByVal value As Boolean)
            _isDisplayedSeparatelyInputAndReplacement = value
        End Set
    End Property

    ''' <summary>
    ''' マスタデータが見つからなかった場合にシステムエラーを出すかどうか
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ShowNotFoundMasterDataError() As Boolean
        Get
            Return _showNotFoundMasterDataError
        End Get
        Set(ByVal value As Boolean)
            _showNotFoundMasterDataError = value
        End Set
    End Property
    ''' <summary>
    ''' マスタファイル名
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property MasterFileName() As String
        Get
            Return _masterFileName
        End Get
        Set(ByVal value As String)
            _masterFileName = value
        End Set
    End Property
    ''' <summary>
    ''' マスタファイルの格納先
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property StorageDestination() As App.Enums.StorageDestination
        Get
            Return _storageDestination
        End Get
        Set(ByVal value As App.Enums.StorageDestination)
            _storageDestination = value
        End Set
    End Property

    ''' <summary>
    ''' ログアウトプットする際のコントロールの種別を取得します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LogEditType(ByVal index As Integer) As InputControl Implements ILogItemControl.LogEditType
        Get
            ' Only the key column takes its edit type from the text box; any other index is
            ' treated as a plain string box.
            If index = 0 Then
                Return GetLogEditType(_inputTextBoxToolSettings)
            Else
                Return InputControl.StringTextBox
            End If

        End Get

    End Property
    ''' <summary>
    ''' 小数点位置を取得します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DecimalPlaces(ByVal index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            ' In combined mode the replacement is written into the text box, so index 1 uses the
            ' text box's decimal places instead of the label's.
            If index = 0 Then
                Return GetDecimalPlaces(_inputTextBoxToolSettings)
            Else
                If IsDisplayedSeparatelyInputAndReplacement Then
                    Return GetDecimalPlaces(_replacementLabelSettings)
                Else
                    Return GetDecimalPlaces(_inputTextBoxToolSettings)
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' 重複読み込みチェックを行うかどうか
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property CheckDuplicateReading(ByVal index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            ' Duplicate-reading checks apply only to the key column; every other index reports no
            ' check.
            If index <> 0 Then
                Return False
            End If
            Return GetDuplicateReadingResult(_inputTextBoxToolSettings)
        End Get
    End Property

    ''' <summary>
    ''' 指定されたコントロールが同じログ項目かどうかを取得します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsSameLogItem(ByVal index As Integer, ByVal targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get

            ' Matching is by reference identity with the child control, not by name.
            If index = 0 Then
                Return _inputTextBoxToolSettings Is targetLogItemControl
            Else
                ' Replacement値が表示制御を行わず、常に表示される場合にはIsSameLogItemメソッドは対象が単一コントロールとなる
                If IsDisplayedSeparatelyInputAndReplacement Then
                    Return _replacementLabelSettings Is targetLogItemControl
                Else
                    Return _inputTextBoxToolSettings Is targetLogItemControl
                End If
            End If

        End Get

    End Property

    ''' <summary>
    ''' 共有可能なパラメーターとして定義するかどうか
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property IsShared() As Boolean Implements ISharedParameterInputTool.IsShared
        Get
            Return _isShared
        End Get
        Set(ByVal value As Boolean)
            _isShared = value
        End Set
    End Property
    ''' <summary>
    ''' 共有パラメータを設定、取得します
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SharedParameterKey() As String Implements ISharedParameterInputTool.SharedParameterKey
        Get
            Return _sharedParameterKey
        End Get
        Set(ByVal value As String)
            _sharedParameterKey = value
        End Set
    End Property
    ''' <summary>
    ''' 共有パラメータのクリア方法
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SharedParameterClearTiming() As App.Enums.SharedParameterClearTiming _
    Implements ISharedParameterInputTool.SharedParameterClearTiming
        Get
            Return _sharedParameterClearTiming
        End Get
        Set(ByVal value As App.Enums.SharedParameterClearTiming)
            _sharedParameterClearTiming = value
        End Set
    End Property


    ''' <summary>
    ''' コントロール値が入力されたときに発生します
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DataInput As EventHandler(Of DataInputEventArgs) Implements ICollationTarget.DataInput
    ''' <summary>
    ''' フォーカスの移動が要求された時に発生します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs) Implements ICollationTarget.FocusTransitionRequested

    ''' <summary>
    ''' Raised after every add, remove or clear of the collation list and at the end of Reset, so
    ''' listeners can refresh their counts.
    ''' </summary>
    Public Event ComparisonValueCountUpdated As EventHandler Implements ICollationTarget.ComparisonValueCountUpdated

    Private Event CollationCountUpdated As EventHandler Implements ICollationTarget.CollationCountInitialized

    ''' <summary>
    ''' キーと置換後の値をクリアして制御を初期化します
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset() Implements IBtInputComponent.Reset
        '値をリセット
        _keyAndReplacementValue.SearchKey = String.Empty
        _keyAndReplacementValue.ReplacementValue = String.Empty

        'コントロールをリセット
        ResetDisplayControl()
        ' ResetDisplayControl runs before this check, so the value and label are cleared even with
        ' no text box; in that case shared restore and the count event are skipped.
        If IsNothing(_inputTextBoxToolSettings) Then
            Return
        End If
        _inputTextBoxToolSettings.Reset()
        '共有パラメータが設定されている場合には初期値をセット
        RestoreSharedParameter()

        ' Raised even though the collation list itself is unchanged by Reset.
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' 共有パラメータをコントロールに復帰させます
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RestoreSharedParameter() Implements ISharedParameterInputTool.RestoreSharedParameter

        ' Does nothing unless the component is marked as shared.
        If Not _isShared Then
            Return
        End If

        ' Each shared key carries two values: the log parameter holds the search key and the plain
        ' parameter holds the replacement, the same order RegisterSharedParameter writes them.
        If SharedParameterUtility.IsExistKey(_sharedParameterKey) Then
            ' 共有されたパラメータが存在する場合
            _keyAndReplacementValue.SearchKey = SharedParameterUtility.GetSharedLogParameter(_sharedParameterKey)
            _keyAndReplacementValue.ReplacementValue = SharedParameterUtility.GetSharedParameter(_sharedParameterKey)
            ' Requires the text box, and in separate mode the label, to be assigned, since neither
            ' is null-checked here.
            If _isDisplayedSeparatelyInputAndReplacement Then
                _inputTextBoxToolSettings.UpdateData(_keyAndReplacementValue.SearchKey)
                _replacementLabelSettings.Text = _keyAndReplacementValue.ReplacementValue
            Else
                ' In combined mode the text box shows the replacement, matching what a successful
                ' Replace leaves on screen.
                _inputTextBoxToolSettings.UpdateData(_keyAndReplacementValue.ReplacementValue)
            End If
        Else
            ' 共有されたパラメータが存在しない場合
            _inputTextBoxToolSettings.Text = _inputTextBoxToolSettings.InitialText
            If _isDisplayedSeparatelyInputAndReplacement Then
                _replacementLabelSettings.Text = _replacementLabelSettings.InitialText
            End If
        End If

    End Sub

    ''' <summary>
    ''' 置換表示用コントロールをリセットします
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetDisplayControl()
        ' The replacement value is cleared in every mode, but the label is reset only in separate
        ' mode and only when one is assigned.
        _keyAndReplacementValue.ReplacementValue = String.Empty

        If Not _isDisplayedSeparatelyInputAndReplacement Then
            Return
        End If
        If IsNothing(_replacementLabelSettings) Then
            Return
        End If
        _replacementLabelSettings.Reset()
        _replacementLabelSettings.ClearCollationValue()
    End Sub
    ''' <summary>
    ''' Looks up keyValue by the table's first field and returns the second column of the first
    ''' matching row. For example, with fields (Code, Name) and key "A01", it selects rows where
    ''' Code = "A01" and returns that row's Name. Each failure sets the same not-found error and
    ''' returns Nothing, so callers detect it through ErrorManager.GetError.
    ''' </summary>
    Private Shared Function Replace(ByVal dbName As String, _
                                    ByVal tableName As String, _
                                    ByVal keyValue As String) As String

        '-データベースの存在チェック
        If Not System.IO.File.Exists(dbName) Then
            ' A missing database file is reported with the same not-found message as a missing
            ' row.
            ErrorManager.SetError("一致するデータが見つかりませんでした。")
            Return Nothing
        End If

        '-フィールド情報の取得 
        Dim fieldInfo As List(Of DbFieldInfo) = DbAccess.GetFieldInfo(dbName, tableName)
        ' Errors from DbAccess are read through ErrorManager rather than by exception; in VB,
        ' comparing a String with Nothing treats an empty string as no error.
        Dim errMsg As String = ErrorManager.GetError
        ' At least two fields are required, because the second field is the replacement column.
        If fieldInfo.Count < 2 OrElse errMsg <> Nothing Then
            ErrorManager.SetError("一致するデータが見つかりませんでした。")
            Return Nothing
        End If

        '-フィールド・値の組み合わせの生成
        Dim fieldValuePairs As New List(Of FieldValuePair)
        ' Only the first field is used as a filter, so it acts as the lookup key.
        fieldValuePairs.Add(New FieldValuePair(fieldInfo(0).FieldName, keyValue))

        Dim resultTable As DataTable = DbAccess.SelectValues(dbName, tableName, Nothing, fieldValuePairs)
        ' The same checks are repeated on the result: no rows, fewer than two columns, or a
        ' pending error all count as not found.
        If resultTable.Rows.Count = 0 OrElse resultTable.Columns.Count < 2 OrElse ErrorManager.GetError <> Nothing Then
            ErrorManager.SetError("一致するデータが見つかりませんでした。")
            Return Nothing
        End If

        ' If several rows share the key, the first returned row wins.
        Return resultTable.Rows(0)(1).ToString

    End Function
    ''' <summary>
    ''' 名称置換処理を行います
    ''' </summary>
    ''' <param name="e">イベント引数</param>
    ''' <remarks></remarks>
    Public Sub ReplaceInput(ByVal e As DataInputEventArgs)
        ' The outcome is passed back through e.Result, so the code that raised DataInput sees
        ' whether the lookup was accepted.
        e.Result = Replace()
    End Sub

    ''' <summary>
    ''' Returns True to accept the input, or False only when a lookup fails and
    ''' ShowNotFoundMasterDataError is set. When a required control is missing, the lookup is
    ''' skipped and the input accepted.
    ''' </summary>
    Private Function Replace() As Boolean
        If IsNothing(_inputTextBoxToolSettings) Then
            Return True
        End If
        If _isDisplayedSeparatelyInputAndReplacement AndAlso IsNothing(_replacementLabelSettings) Then
            Return True
        End If

        Dim replaceValue As String
        Dim errorMessage As String

        Dim keyValue As String = _inputTextBoxToolSettings.Text
        ' The path is built the same way as in CloseMasterData, so both work on the same database
        ' file.
        Dim windowsPath As String = PathUtility.StorageTypeToWindowsPath(_storageDestination)
        ' The table name is fixed as "htdat"; the key is whatever text the box holds at this
        ' moment.
        replaceValue = Replace(PathUtility.Combine(windowsPath, _masterFileName), "htdat", keyValue)
        errorMessage = ErrorManager.GetError()
        ' On failure, the replacement is cleared but the key is still recorded, so logging gets
        ' the key with an empty result.
        If errorMessage <> Nothing Then
            ResetDisplayControl()
            ErrorManager.GetError()
            _keyAndReplacementValue.SearchKey = _inputTextBoxToolSettings.Text
            ' Only here does the lookup reject input; otherwise a miss is accepted with an empty
            ' replacement.
            If _showNotFoundMasterDataError Then
                _inputTextBoxToolSettings.ShowMessageBox(errorMessage)
                Return False
            Else
                Return True
            End If
        End If

        '検索成功の場合
        _keyAndReplacementValue.SearchKey = _inputTextBoxToolSettings.Text
        _keyAndReplacementValue.ReplacementValue = replaceValue

        If _isDisplayedSeparatelyInputAndReplacement Then
            If IsNothing(_replacementLabelSettings) Then
                Return True
            End If

            If Not IsNothing(_replacementLabelSettings) Then
                _replacementLabelSettings.Text = _keyAndReplacementValue.ReplacementValue
            End If
        Else
            ' Combined mode replaces the key on screen, so the key survives only in
            ' _keyAndReplacementValue; e.g. key "A01" found as "Widget" leaves the box showing
            ' "Widget" while log index 0 still reads "A01".
            _inputTextBoxToolSettings.Text = _keyAndReplacementValue.ReplacementValue
        End If
        Return True
    End Function

    ''' <summary>
    ''' ログアウトプット用のコントロール名を取得します
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetControlName(ByVal index As Integer) As String Implements ILogItemControl.GetControlName
        ' Any index other than 0 or 1 returns the bare Name.
        Select Case index
            Case 0
                Return Name & KEY_SUFFIX
            Case 1
                Return Name & RESULT_SUFFIX
            Case Else
                Return Name
        End Select
    End Function

    ''' <summary>
    ''' ログアウトプット用のフィールドタイプを取得します
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLogTableFieldType(ByVal index As Integer) As SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType
        ' In separate mode the replacement column is always Text; in combined mode it takes the
        ' text box's type, since the replacement sits in that box.
        Select Case index
            Case 0
                Return GetSqLiteFieldType(_inputTextBoxToolSettings)
            Case 1
                If _isDisplayedSeparatelyInputAndReplacement Then
                    Return SqLiteFieldType.Text
                End If
                Return GetSqLiteFieldType(_inputTextBoxToolSettings)
            Case Else
                Return SqLiteFieldType.Text
        End Select
    End Function

    ''' <summary>
    ''' ログアウトプットデータを取得します
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLogData(ByVal index As Integer) As String Implements ILogItemControl.GetLogData

        ' Log data comes from the stored pair, not from control text, which is why the original
        ' key is still available after a combined-mode replacement.
        Select Case index

            Case 0
                Return _keyAndReplacementValue.SearchKey

            Case 1
                Return _keyAndReplacementValue.ReplacementValue

            Case Else
                Return String.Empty

        End Select

    End Function

    ''' <summary>
    ''' 入力値のチェックを行います
    ''' </summary>
    ''' <returns>Boolean 入力値が正しい場合有効となります</returns>
    ''' <remarks></remarks>
    Public Function CheckValidInput(ByVal checkTarget As String, Optional ByVal index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput
        ' Only the key is validated, by the text box; index 1 always passes and any other index
        ' fails.
        Select Case index
            Case 0
                ' With no text box assigned, any input is accepted.
                Return GetCheckResult(index, checkTarget)
            Case 1
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' 照合に使用する各コントロールの値を取得します
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCollationValue(ByVal index As Integer) As Object Implements ICollationTarget.GetCollationValue
        ' Collation values are the same strings as the log data for each index.
        Return GetLogData(index)
    End Function

    ''' <summary>
    ''' 照合に使用する各コントロールの値をリストで取得します
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetAllCollationValues(ByVal index As Integer) As List(Of Object) Implements ICollationTarget.GetAllCollationValues
        Dim list As New List(Of Object)
        If IsNothing(_collationValues) Then
            Return list
        End If
        ' Any index other than 0 or 1 yields an empty list.
        Select Case index
            Case 0
                For Each key As LookUpValuePair In _collationValues
                    list.Add(key.SearchKey)
                Next
            Case 1
                For Each key As LookUpValuePair In _collationValues
                    list.Add(key.ReplacementValue)
                Next
        End Select
        Return list
    End Function

    ''' <summary>
    ''' 照合に使用する値を追加します
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddCollationValue() Implements ICollationTarget.AddCollationValue
        If IsNothing(_collationValues) Then
            _collationValues = New List(Of LookUpValuePair)
        End If
        ' Snapshots the current pair into a new object, so later lookups do not change entries
        ' already in the list.
        _collationValues.Add(New LookUpValuePair(GetCollationValue(0).ToString, GetCollationValue(1).ToString))
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 照合に使用する値を選択した行インデックスから削除します
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveCollationValue(ByVal rowIndex As Integer) Implements ICollationTarget.RemoveCollationValue
        If IsNothing(_collationValues) Then
            Return
        End If
        ' A rowIndex at or beyond the list size is ignored and raises no event.
        If _collationValues.Count <= rowIndex Then
            Return
        End If
        _collationValues.RemoveAt(rowIndex)
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 照合に使用している値をすべて削除します
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearCollationValue() Implements ICollationTarget.ClearCollationValue
        ' The list is dropped rather than emptied; AddCollationValue creates a new one on next
        ' use.
        _collationValues = Nothing
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' データ取得に使用する値を入力するコントロールを取得します
    ''' </summary>
    ''' <param name="index">呼び出し元コントロールインデックス</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCollationInputControl(ByVal index As Integer) As Control Implements ICollationTarget.GetCollationInputControl
        ' The same key text box is returned for every index, including the replacement column.
        Return _inputTextBoxToolSettings
    End Function

    ''' <summary>
    ''' マスターデータを更新します
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateMasterData() Implements IMasterDataOwnerControl.UpdateMasterData
        '同時実行化において本メソッドを削除
    End Sub

    ''' <summary>
    ''' マスターデータをクローズします
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseMasterData() Implements IMasterDataOwnerControl.CloseMasterData
        ' Closes the master file at the same combined path that Replace opens.
        Dim rootPath As String = PathUtility.StorageTypeToWindowsPath(_storageDestination)
        DbAccess.Close(PathUtility.Combine(rootPath, _masterFileName))
    End Sub

    ''' <summary>
    ''' 内部のテキストボックスがデータの入力を受け付けた際の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InputTextBoxInputted(ByVal sender As Object, ByVal e As DataInputEventArgs)
        ' DataInput is forwarded first, so the key and result that a listener's lookup sets are
        ' the ones written to the shared parameter.
        RaiseEvent DataInput(Me, e)
        ' Registration runs whatever e.Result the listeners set, so with sharing on, a failed
        ' lookup still stores the key with an empty replacement.
        RegisterSharedParameter()
    End Sub

    ''' <summary>
    ''' 共有パラメータへの格納を行います
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RegisterSharedParameter() Implements ISharedParameterInputTool.RegisterSharedParameter
        If Not _isShared Then
            Return
        End If

        ' The replacement is stored as the parameter value and the key as the log value, the pair
        ' RestoreSharedParameter reads back.
        SharedParameterUtility.UpdateSharedParameter(_sharedParameterKey, _keyAndReplacementValue.ReplacementValue, _keyAndReplacementValue.SearchKey)
        ' A failed update is only reported to the user; the input is not rejected.
        If ErrorManager.GetError <> Nothing Then
            MessageUtility.ShowMessage("共有パラメーターの更新に失敗しました。")
        End If

    End Sub

    '---　このコントロールが有するinputTextBoxのプロパティを取得するメソッド --------------------------------------
    ''' <summary>tabStopを取得します</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TabStop() As Boolean Implements ICollationTarget.TabStop
        Get
            ' Without a text box, the getter reports False and the setter is ignored.
            If IsNothing(_inputTextBoxToolSettings) Then
                Return False
            Else
                Return _inputTextBoxToolSettings.TabStop
            End If
        End Get

        Set(ByVal value As Boolean)
            If IsNothing(_inputTextBoxToolSettings) Then
                Return
            Else
                _inputTextBoxToolSettings.TabStop = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each of these helpers returns a fixed default when the child control is missing, and
    ''' otherwise asks the child for its own index 0 item.
    ''' </summary>
    Private Function GetLogEditType(ByVal btTextBox As BtTextBox) As InputControl
        If IsNothing(btTextBox) Then
            Return InputControl.StringTextBox
        End If
        Return btTextBox.LogEditType(0)
    End Function

    Private Function GetDecimalPlaces(ByVal logItemControl As ILogItemControl) As Integer
        If IsNothing(logItemControl) Then
            Return 0
        Else
            Return logItemControl.DecimalPlaces(0)
        End If
    End Function

    Private Function GetSqLiteFieldType(ByVal logItemControl As ILogItemControl) As SqLiteFieldType
        If IsNothing(logItemControl) Then
            Return SqLiteFieldType.Text
        End If
        Return logItemControl.GetLogTableFieldType(0)
    End Function

    ''' <summary>
    ''' The caller passes index 0, so the text box validates the key as its own first item.
    ''' </summary>
    Private Function GetCheckResult(ByVal index As Integer, ByVal checkTarget As String) As Boolean
        If IsNothing(_inputTextBoxToolSettings) Then
            Return True
        Else
            Return _inputTextBoxToolSettings.CheckValidInput(checkTarget, index)

        End If
    End Function

    Private Function GetDuplicateReadingResult(ByVal btTextBox As BtTextBox) As Boolean
        If IsNothing(btTextBox) Then
            Return False
        Else
            Return btTextBox.CheckDuplicateReading(0)
        End If

    End Function

    Private Function GetTabIndex(ByVal btTextBox As BtTextBox) As Integer
        If IsNothing(btTextBox) Then
            Return 0
        Else
            Return btTextBox.TabIndex
        End If
    End Function

    Private Function GetVisible(ByVal btTextBox As BtTextBox) As Boolean
        If IsNothing(btTextBox) Then
            Return False
        Else
            Return btTextBox.Visible
        End If
    End Function

    ''' <summary>
    ''' フォーカス遷移要求のイベントをバブリングさせます
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InputTextBoxFocusTransitionRequested(ByVal sender As Object, ByVal e As FocusCancelEventArgs)

        ' Re-raised with this component as sender but with the same arguments object, so a
        ' cancellation set by listeners is seen by the text box that asked.
        RaiseEvent FocusTransitionRequested(Me, e)

    End Sub
End Class
