' Drop-down list control that loads display texts and matching log values from a master data file.
' It serves those values to logging, shared-parameter and collation code through the interfaces it
' implements. UpdateListData fills Items and _logOutputData in step, so one selected index
' addresses both lists, and GetLogData, RegisterSharedParameter and RestoreSharedParameter all
' rely on that pairing. Key handling runs a two-mode cycle. In tab-transition mode, arrows move
' focus and Enter switches to edit mode. In edit mode, Enter closes the list, stores the shared
' parameter, raises DataInput and, if accepted, returns to tab mode and moves focus.
Imports Bt.ScanLib


Public Class BtDropDownBox
    Inherits ComboBox
    Implements IBtInputControl, IFocusTransitionTarget, ILogItemControl, IMasterDataOwnerControl, ICollationTarget, ISharedParameterInputTool

#Region "定数宣言"

    ''' <summary> 表示項目インデックス </summary>
    Private Const DISPLAY_ITEM_INDEX As Integer = 1
    ''' <summary> ログ出力項目インデックス </summary>
    Private Const LOG_OUTPUT_ITEM_INDEX As Integer = 0

    ''' <summary> フォアカラー規定値 </summary>
    Private Shared ReadOnly DEFAULT_FORE_COLOR As Color = Color.Black
    ''' <summary> バックカラー規定値 </summary>
    Private Shared ReadOnly DEFAULT_BACK_COLOR As Color = Color.White
    ''' <summary> フォーカス時のフォアカラー規定値 </summary>
    Private Shared ReadOnly DEFAULT_FORE_COLOR_ON_FOCUS As Color = Color.Black
    ''' <summary> フォーカス時のバックカラー規定値 </summary>
    Private Shared ReadOnly DEFAULT_BACK_COLOR_ON_FOCUS As Color = Color.FromArgb(&HA2, &HFF, &HFF)

    ''' <summary> 最大データリスト数 </summary>
    Private Const MAX_LIST_ITEM_COUNT As Integer = 1024

#End Region

#Region "メンバー変数"

    ''' <summary> コントロール要素か否か </summary>
    Private _isPartOfControl As Boolean = False
    ''' <summary> 初期値インデックス </summary>
    Private _initialValueIndex As Integer = 0

    ''' <summary> 通常時のフォアカラー </summary>
    Private _foreColor As Color = DEFAULT_FORE_COLOR
    ''' <summary> 通常時のバックカラー </summary>
    Private _backColor As Color = DEFAULT_BACK_COLOR
    ''' <summary> フォーカス時のフォアカラー </summary>
    Private _focusedForeColor As Color = DEFAULT_FORE_COLOR_ON_FOCUS
    ''' <summary> フォーカス時のバックカラー </summary>
    Private _focusedBackColor As Color = DEFAULT_BACK_COLOR_ON_FOCUS

    ''' <summary> ログ格納用データ </summary>
    Private ReadOnly _logOutputData As New List(Of String)
    ''' <summary> マスタファイル名 </summary>
    Private _masterFileName As String = String.Empty
    ''' <summary> マスタファイル格納先 </summary>
    Private _storageDestination As StorageDestination = StorageDestination.Drive1

#End Region

#Region "プロパティ定義"

#Region "IBtInputControlインターフェース"

    ''' <summary>
    ''' These Shadows properties exist only to bind the base members to the interfaces; each getter
    ''' and setter passes straight through to MyBase and keeps no state of its own.
    ''' </summary>
    Public Shadows Property TabStop() As Boolean Implements ICollationTarget.TabStop
        Get
            Return MyBase.TabStop
        End Get
        Set(ByVal value As Boolean)
            MyBase.TabStop = value
        End Set
    End Property

    Public Shadows Property TabIndex() As Integer Implements IBtInputControl.TabIndex
        Get
            Return MyBase.TabIndex
        End Get
        Set(ByVal value As Integer)
            MyBase.TabIndex = value
        End Set
    End Property

    Public Shadows Property Visible() As Boolean Implements IBtInputControl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored only; nothing in this class reads it, so its effect comes from code that
    ''' reads it through IBtInputControl.
    ''' </summary>
    Public Property IsPartOfControl() As Boolean Implements IBtInputControl.IsPartOfControl
        Get
            Return _isPartOfControl
        End Get
        Set(ByVal value As Boolean)
            _isPartOfControl = value
        End Set
    End Property

#End Region

#Region "その他"

    ''' <summary>
    ''' Index selected after each reload and used as the fallback in RestoreSharedParameter;
    ''' GetInitialIndex turns it into -1 (no selection) when the list has no row at that position.
    ''' </summary>
    Public Property InitialValueIndex() As Integer
        Get
            Return _initialValueIndex
        End Get
        Set(ByVal value As Integer)
            _initialValueIndex = value
        End Set
    End Property

    Public Overloads Overrides Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            ' Keeping the value in _foreColor as well lets UpdateFocusStatus restore it when focus
            ' leaves, because that method writes colours to MyBase directly and never through this
            ' setter.
            MyBase.ForeColor = value

            ' フォアカラー更新
            _foreColor = value
        End Set
    End Property

    Public Overloads Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            ' Same pairing as ForeColor: _backColor is the colour restored on LostFocus, so a
            ' value set here while focused only shows after focus leaves.
            MyBase.BackColor = value

            ' バックカラー更新
            _backColor = value
        End Set
    End Property

    ''' <summary>
    ''' Applied only by UpdateFocusStatus when focus arrives, so a change made while the control
    ''' already has focus shows from the next GotFocus.
    ''' </summary>
    Public Property FocusedForeColor() As Color
        Get
            Return _focusedForeColor
        End Get
        Set(ByVal value As Color)
            _focusedForeColor = value
        End Set
    End Property

    Public Property FocusedBackColor() As Color
        Get
            Return _focusedBackColor
        End Get
        Set(ByVal value As Color)
            _focusedBackColor = value
        End Set
    End Property

#Region "BtLabel.vbより移植"

    ''' <summary>
    ''' フォントを取得/設定する
    ''' </summary>
    ''' <value>フォント</value>
    ''' <returns>フォント</returns>
    ''' <remarks>プロパティにアクセスして、フォントを取得/設定する。WindowsCE上で呼ぶと、文字化けするので、注意が必要</remarks>
    Public Overloads Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As Drawing.Font)
            ' On Windows CE the font is rebuilt from the given value's name, size and style
            ' through LayoutUtility.CreateFont rather than assigned as is; on other platforms the
            ' value is assigned unchanged.
            If System.Environment.OSVersion.Platform = PlatformID.WinCE Then
                MyBase.Font = LayoutUtility.CreateFont(value.Name, value.Size, value.Style)
            Else
                MyBase.Font = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' サイズを規定する
    ''' </summary>
    ''' <value>コントロールサイズ</value>
    ''' <returns>コントロールサイズ</returns>
    ''' <remarks></remarks>
    Public Overloads Property Size() As Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As Drawing.Size)
            MyBase.Size = value
        End Set
    End Property

#End Region

#End Region

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' マスタファイル名を取得もしくは設定します。
    ''' </summary>
    ''' <value>マスタファイル名</value>
    ''' <returns>マスタファイル名</returns>
    ''' <remarks></remarks>
    Public Property MasterFileName() As String
        Get
            ' UpdateListData and CloseMasterData both build the file path from the current value,
            ' so CloseMasterData closes the file of whatever name is set at the moment it runs.
            Return _masterFileName
        End Get
        Set(ByVal value As String)
            _masterFileName = value
        End Set
    End Property

    ''' <summary>
    ''' 格納先を取得もしくは設定します。
    ''' </summary>
    ''' <value>格納先</value>
    ''' <returns>格納先</returns>
    ''' <remarks></remarks>
    Public Property StorageDestination() As StorageDestination
        Get
            Return _storageDestination
        End Get
        Set(ByVal value As StorageDestination)
            _storageDestination = value
        End Set
    End Property

#End Region

#Region "共有パラメーターの取得・登録"

    ''' <summary> コントロールを共有パラメータ入力に使用するか否か </summary>
    Private _isShared As Boolean = False

    ''' <summary> 
    ''' コントロールを共有パラメータ入力に使用するか否か
    ''' </summary>
    ''' <value></value>
    ''' <returns>共有パラメータ入力に使用するならTrue、そうでないならFalseを返す</returns>
    ''' <remarks></remarks>
    Public Property IsShared() As Boolean Implements ISharedParameterInputTool.IsShared
        Get
            ' When False, RestoreSharedParameter and RegisterSharedParameter return at once
            ' without touching the selection or the stored parameter.
            Return _isShared
        End Get
        Set(ByVal value As Boolean)
            _isShared = value
        End Set
    End Property

    ''' <summary> 共有パラメータのKey </summary>
    Private _sharedParameterKey As String = String.Empty

    ''' <summary> 
    ''' 共有パラメータのKey
    ''' </summary>
    ''' <value></value>
    ''' <returns>共有パラメータのKey</returns>
    ''' <remarks></remarks>
    Public Property SharedParameterKey() As String Implements ISharedParameterInputTool.SharedParameterKey
        Get
            ' Key under which RegisterSharedParameter stores the display text and log value, and
            ' under which RestoreSharedParameter looks both up again.
            Return _sharedParameterKey
        End Get
        Set(ByVal value As String)
            _sharedParameterKey = value
        End Set
    End Property

    ''' <summary> 共有パラメーターをクリアするタイミング </summary>
    Private _sharedParameterClearTiming As SharedParameterClearTiming = SharedParameterClearTiming.None

    ''' <summary> 
    ''' 共有パラメーターをクリアするタイミング
    ''' </summary>
    ''' <value></value>
    ''' <returns>共有パラメーターをクリアするタイミング</returns>
    ''' <remarks></remarks>
    Public Property SharedParameterClearTiming() As SharedParameterClearTiming Implements ISharedParameterInputTool.SharedParameterClearTiming
        Get
            ' Only stored and returned here; nothing in this class acts on the timing.
            Return _sharedParameterClearTiming
        End Get
        Set(ByVal value As SharedParameterClearTiming)
            _sharedParameterClearTiming = value
        End Set
    End Property

#End Region

#Region "ILogItemControlインターフェース"

    ''' <summary>
    ''' The control supplies a single log item, so index is ignored by these ILogItemControl
    ''' members: values are logged as plain strings with no decimal places and no duplicate-read
    ''' check.
    ''' </summary>
    Public ReadOnly Property LogEditType(ByVal index As Integer) As InputControl Implements ILogItemControl.LogEditType
        Get
            Return InputControl.StringTextBox
        End Get
    End Property

    Public ReadOnly Property DecimalPlaces(ByVal index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property CheckDuplicateReading(ByVal index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsSameLogItem(ByVal index As Integer, ByVal targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get
            ' Reference equality: only this same instance counts as the same log item, whatever
            ' index is passed.
            Return Me Is targetLogItemControl
        End Get
    End Property

#End Region

#Region "イベント"

    ''' <summary>
    ''' Raised from EnterData after Enter in edit mode; handlers report acceptance through
    ''' DataInputEventArgs.Result, which decides whether focus moves on.
    ''' </summary>
    Public Event DataInput As EventHandler(Of DataInputEventArgs) Implements ICollationTarget.DataInput
    ''' <summary>
    ''' One event serves both interfaces; a handler sets Executed when it has moved focus itself,
    ''' which suppresses the default move to the next control.
    ''' </summary>
    Public Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs) Implements IFocusTransitionTarget.FocusTransitionRequested, ICollationTarget.FocusTransitionRequested
    ''' <summary>
    ''' Raised after Reset and after every change to the stored collation values, so listeners can
    ''' re-read the count.
    ''' </summary>
    Public Event ComparisonValueCountUpdated As EventHandler Implements ICollationTarget.ComparisonValueCountUpdated

#End Region

#Region "イベントハンドラ"

#Region "Reset"

    ''' <summary>初期化処理を実施します</summary>
    Private Function GetInitialIndex(ByVal maxDataCount As Integer) As Integer
        ' Returns _initialValueIndex only when the list has more entries than that index, else -1
        ' for no selection; with 3 rows an initial index of 2 gives 2, while 3, or an empty list,
        ' gives -1.
        If maxDataCount <= _initialValueIndex Then
            Return (-1)

        Else
            Return (_initialValueIndex)
        End If
    End Function

    ''' <summary>初期化処理を実施します</summary>
    Public Sub Reset() Implements IBtInputControl.Reset
        ' Order matters: the reload selects the initial index, the restore may replace that
        ' selection with the shared value, and ChangeMode then puts the control in tab-transition
        ' mode, whatever mode the selection handler set during the first two steps.
        UpdateListData()
        RestoreSharedParameter()

        ChangeMode(KeyOperationType.TabTransition)
        ' 比較値カウントの更新
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "RestoreSharedParameter"

    ''' <summary>共有パラメーターから入力値を復元します。</summary>
    Public Sub RestoreSharedParameter() Implements ISharedParameterInputTool.RestoreSharedParameter
        If Not _isShared Then
            Return
        End If

        ' If the key is absent nothing is changed, so the selection made by the last reload stays.
        If SharedParameterUtility.IsExistKey(_sharedParameterKey) Then
            Dim sharedLogParameter As String = SharedParameterUtility.GetSharedLogParameter(_sharedParameterKey)
            Dim sharedParameter As String = SharedParameterUtility.GetSharedParameter(_sharedParameterKey)

            ' 復元先インデックスを取得
            Dim restoreIndex As Integer = GetInitialIndex(_logOutputData.Count)

            ' ログと値が一致する場合には復元
            If _logOutputData.Contains(sharedLogParameter) Then
                ' IndexOf yields the first matching log value; a later duplicate of the same log
                ' value is never considered.
                Dim index As Integer = _logOutputData.IndexOf(sharedLogParameter)
                ' Both halves must match: with log values A01,B02 and items Apple,Banana, a stored
                ' pair B02/Banana selects index 1, while B02/Berry falls back to the initial
                ' index.
                If CStr(Me.Items(index)) = sharedParameter Then
                    restoreIndex = index
                End If
            End If

            ' Assigned even without a match, so a missing or changed master entry resets the
            ' selection to the initial index or to -1.
            Me.SelectedIndex = restoreIndex
        End If
    End Sub

#End Region

#Region "リスト背景データ更新"

    ''' <summary>リスト背景データを更新します。</summary>
    Private Sub UpdateListData()
        ' BeginUpdate and EndUpdate bracket the rebuild; the Finally block runs EndUpdate on every
        ' exit, including the early Exit Sub and caught exceptions.
        Me.BeginUpdate()

        Try
            ' 格納元をセット
            Me.Items.Clear()
            ' Items and _logOutputData are cleared together and later appended together, so
            ' position i in both lists belongs to the same row; every index-based lookup in this
            ' class depends on this.
            _logOutputData.Clear() ' ログ格納用データクリア
            ' Same path composition as CloseMasterData, so both address the same file.
            Dim storageDestString As String = PathUtility.StorageTypeToWindowsPath(_storageDestination)
            Dim filePath As String = PathUtility.Combine(storageDestString, _masterFileName)

            ' 取得可能な件数（MAX_LIST_ITEM_COUNT件）を取得し、背景リストに格納
            Dim selectedDataTable As DataTable = _
                DbAccess.SelectValues(filePath, _
                                      "htdat", Nothing, Nothing, False, FilteringMatchType.ExactMatch, False, Nothing, MAX_LIST_ITEM_COUNT, 0)

            ' エラーの場合は終了
            Dim errorString As String = ErrorManager.GetError
            ' On a reported error the lists stay cleared and the initial index is not applied.
            If errorString <> Nothing Then
                Exit Sub
            End If

            ' データリストを更新
            For Each selectedRow As DataRow In selectedDataTable.Rows

                ' 表示用データを格納
                Dim displayData As [String] = [String].Empty
                ' A table without the display column, or a DBNull in it, yields an empty display
                ' text instead of aborting, and the row is still added.
                Try
                    If Not TypeOf selectedRow(DISPLAY_ITEM_INDEX) Is DBNull Then
                        displayData = CStr(selectedRow(DISPLAY_ITEM_INDEX))
                    End If
                Catch ex As IndexOutOfRangeException
                    ' Do Nothing（空で処理を続行）
                End Try
                Me.Items.Add(displayData)

                ' ログ出力用データを格納
                Dim logOutputData As String = String.Empty
                ' Unlike the display column, this access has no IndexOutOfRangeException guard;
                ' such an exception goes to the outer Catch, which ends the loading with whatever
                ' rows were already added.
                If Not TypeOf selectedRow(LOG_OUTPUT_ITEM_INDEX) Is DBNull Then
                    logOutputData = CStr(selectedRow(LOG_OUTPUT_ITEM_INDEX))
                End If
                _logOutputData.Add(logOutputData)
            Next

            ' Uses the row count, which equals the number of entries just added to both lists when
            ' the loop completes.
            Me.SelectedIndex = GetInitialIndex(selectedDataTable.Rows.Count)

        Catch ex As Exception
            ' ignore
        Finally
            Me.EndUpdate()
        End Try
    End Sub

#End Region

#Region "UpdateSharedParameter"

    ''' <summary>共有パラメータを更新します。</summary>
    Public Sub RegisterSharedParameter() Implements ISharedParameterInputTool.RegisterSharedParameter
        If Not _isShared Then
            Exit Sub
        End If

        ' -1 means nothing is selected, so there is no log value to pair with the text.
        Dim selectedIndex As Integer = Me.SelectedIndex
        If selectedIndex < 0 Then
            MessageUtility.ShowMessage("共有パラメーターの更新に失敗しました。")
            Exit Sub
        End If

        ' Stores the shown text together with the log value at the same index, the pair that
        ' RestoreSharedParameter later compares.
        SharedParameterUtility.UpdateSharedParameter(_sharedParameterKey, Me.Text, _logOutputData(selectedIndex))

        ' A failed update is detected by querying ErrorManager after the call, not by an
        ' exception.
        Dim errorString As String = ErrorManager.GetError
        If errorString <> Nothing Then
            MessageUtility.ShowMessage("共有パラメーターの更新に失敗しました。")
        End If
    End Sub

#End Region

#Region "GetControlName"

    ''' <summary>コントロール名を取得します。</summary>
    Public Function GetControlName(ByVal index As Integer) As String Implements ILogItemControl.GetControlName
        ' Index is ignored; the single log item is named after the control.
        Return Me.Name
    End Function

#End Region

#Region "ILogItemControl.GetLogTableFieldType"

    ''' <summary>入力データの格納形式を取得します。</summary>
    Public Function GetLogTableFieldType(ByVal index As Integer) As App.Enums.SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType
        ' Text, matching the string values GetLogData returns.
        Return (SqLiteFieldType.Text)
    End Function

#End Region

#Region "ILogItemControl.GetLogData"

    ''' <summary>ログ格納用データを取得します。</summary>
    Public Function GetLogData(ByVal index As Integer) As String Implements ILogItemControl.GetLogData
        Dim returnValue As String

        ' Any failure, such as a selection beyond the log list, yields an empty string instead of
        ' an exception, just as no selection does.
        Try
            Dim selectedIndex As Integer = Me.SelectedIndex
            If selectedIndex < 0 Then
                returnValue = String.Empty
            Else
                returnValue = _logOutputData(selectedIndex)
            End If
        Catch ex As Exception
            returnValue = String.Empty
        End Try

        Return (returnValue)
    End Function

#End Region

#Region "ILogItemControl.CheckValidInput"

    ''' <summary>入力された値が妥当か否かを調べる</summary>
    Public Overloads Function CheckValidInput(ByVal checkTarget As String, _
                              Optional ByVal index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput

        ' DropDownListでは何もしない（アルファベットの入力制限は別の手段で行う）
        Return (True)
    End Function

#End Region

#Region "EnterData"

    ''' <summary>Enter入力を検出したときの処理（フォーカス遷移、イベント発生、フォーカス遷移要求）を規定の順序で実施します。</summary>
    Private Function EnterData() As Boolean
        ' The shared parameter is stored before DataInput is raised, and it stays stored even if a
        ' handler then rejects the input.
        RegisterSharedParameter()

        Dim e As New DataInputEventArgs
        RaiseEvent DataInput(Me, e)

        ' False keeps the control focused and in edit mode in the Enter handler; True lets focus
        ' move on.
        Return (e.Result)
    End Function

#End Region

#Region "ExecuteIrregularFocusTransition"

    ''' <summary>イレギュラーな遷移が必要であればそれを行います。</summary>
    Private Function ExecuteIrregularFocusTransition() As Boolean
        Dim e As New FocusCancelEventArgs
        RaiseEvent FocusTransitionRequested(Me, e)

        ' True means a handler already moved focus, so the caller skips
        ' FocusTransitionUtility.MoveNextControl.
        Return (e.Executed)
    End Function

#End Region

#End Region

#Region "ICollationControl実装"

#Region "GetCollationValue"

    ''' <summary>照合対象値を取得します。</summary>
    Public Function GetCollationValue(ByVal index As Integer) As Object Implements ICollationTarget.GetCollationValue
        ' The collation value is the current log value, never the display text; index is passed
        ' on, but GetLogData ignores it.
        Return GetLogData(index)
    End Function

#End Region

#Region "GetAllCollationValues"

    ''' <summary> 照合対象値を格納しておく入れ物 </summary>
    Private _collationValues As List(Of Object) = Nothing

    ''' <summary>照合対象値のリストを取得します。</summary>
    Public Function GetAllCollationValues(ByVal index As Integer) As System.Collections.Generic.List(Of Object) Implements ICollationTarget.GetAllCollationValues
        ' Returns Nothing until the first AddCollationValue and again after ClearCollationValue,
        ' so callers must allow for that.
        Return _collationValues
    End Function

#End Region

#Region "AddCollationValue"

    ''' <summary>照合対象値を追加します。</summary>
    Public Sub AddCollationValue() Implements ICollationTarget.AddCollationValue
        If IsNothing(_collationValues) Then
            _collationValues = New List(Of Object)
        End If

        ' Captures the log value at this moment, so later selection changes do not alter entries
        ' already stored.
        _collationValues.Add(GetCollationValue(0))

        ' 比較値カウントの更新
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "RemoveCollationValue"

    ''' <summary>照合値が既に存在している場合にはそれを削除します。</summary>
    Public Sub RemoveCollationValue(ByVal rowIndex As Integer) Implements ICollationTarget.RemoveCollationValue
        ' With nothing stored there is nothing to remove, and no count event is raised.
        If IsNothing(_collationValues) Then
            Exit Sub
        End If

        ' Indices at or past the end are ignored without raising the event; with 2 stored values,
        ' rowIndex 2 does nothing.
        If _collationValues.Count <= rowIndex Then
            Exit Sub
        End If

        ' 削除を実施
        _collationValues.RemoveAt(rowIndex)

        ' 比較値カウントの更新
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "ClearCollationValue"

    ''' <summary>格納している照合対象値をすべてクリアします。</summary>
    Public Sub ClearCollationValue() Implements ICollationTarget.ClearCollationValue
        '  クリア執行
        _collationValues = Nothing

        ' 比較値カウントの更新
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "GetCollationInputControl"

    ''' <summary>照合作業の実作業対象となるコントロールを取得します。</summary>
    Public Function GetCollationInputControl(ByVal index As Integer) As System.Windows.Forms.Control Implements ICollationTarget.GetCollationInputControl
        ' The control itself is the input control for collation, whatever index is passed.
        Return (Me)
    End Function

#End Region

#Region "CollationCountInitialized"

    ''' <summary>
    ''' Declared privately to satisfy ICollationTarget.CollationCountInitialized; nothing in this
    ''' class raises it.
    ''' </summary>
    Private Event CollationCountUpdated As EventHandler Implements ICollationTarget.CollationCountInitialized

#End Region

#End Region

#Region "IMasterDataOwnerControl実装"

#Region "UpdateMasterData"

    ''' <summary>マスタデータを更新します。</summary>
    Public Sub UpdateMasterData() Implements IMasterDataOwnerControl.UpdateMasterData
        ' Reloads only the list; unlike Reset it does not restore the shared parameter, reset the
        ' key mode or raise ComparisonValueCountUpdated.
        UpdateListData()
    End Sub

#End Region

#Region "CloseMasterData"

    ''' <summary>マスタデータを閉じます。</summary>
    Public Sub CloseMasterData() Implements IMasterDataOwnerControl.CloseMasterData
        ' Must compose the path exactly as UpdateListData does, so that the same file is closed.
        Dim storageDestString As String = PathUtility.StorageTypeToWindowsPath(_storageDestination)
        Dim filePath As String = PathUtility.Combine(storageDestString, _masterFileName)

        DbAccess.Close(filePath)
    End Sub

#End Region

#End Region

#Region "メソッド"

#Region "ステータス関連"

    ''' <summary>
    ''' フォーカスの有無に応じて外観を変更し、必要なイベントを発生させます。
    ''' </summary>
    ''' <param name="newFocusStatus">新しいフォーカス状態</param>
    ''' <remarks></remarks>
    Private Sub UpdateFocusStatus(ByVal newFocusStatus As Boolean)
        ' フォーカスの有無によって色を変える
        Dim foreColorTemp As Color
        Dim backColorTemp As Color
        ' btScanDisable is called each time focus arrives; nothing in this class re-enables it.
        If newFocusStatus Then
            Bt.ScanLib.Control.btScanDisable()

            foreColorTemp = _focusedForeColor
            backColorTemp = _focusedBackColor
        Else
            foreColorTemp = _foreColor
            backColorTemp = _backColor
        End If

        ' Writes to MyBase so the overriding ForeColor and BackColor setters are bypassed, and
        ' _foreColor and _backColor keep the normal colours for restoring.
        MyBase.ForeColor = foreColorTemp
        MyBase.BackColor = backColorTemp

        DrawFocusFrame()
    End Sub

    ''' <summary>コントロールのフォーカス入力状態を取得もしくは設定します。この値は外部入力とコントロール内部の状態に依存します。</summary>
    Dim _keyOperationType As KeyOperationType = KeyOperationType.TabTransition

    ''' <summary>コントロールのフォーカス入力状態を設定します。この変更は内部要素のみで行ってください。</summary>
    Private Sub ChangeMode(ByVal operationType As KeyOperationType)
        ' The key handler branches on this mode: TabTransition moves focus with the arrows, while
        ' EditMode leaves the arrows to the combo box and treats Enter as confirmation.
        _keyOperationType = operationType

        ' Redrawn here because frame visibility depends on the mode as well as on focus.
        DrawFocusFrame()
    End Sub

#End Region

#Region "DropDown制御"

    ''' <summary>ドロップダウンの開閉状況を変更します。</summary>
    ''' <param name="isExpand">trueならドロップダウンの展開、falseならドロップダウンの閉じる処理を行います。</param>
    ''' <remarks>Onアクティブとは内容が異なるため、Expand処理とCollapse処理を切り替えるようにしてください。</remarks>
    Private Sub ChangeDroppedDown(ByVal isExpand As Boolean)
        ' ドロップダウン制御

        ' 開閉状況に応じてmodeを設定する
        Dim mode As Integer = CInt(IIf(isExpand, 1, 0))
        ' The flag is 1 to open and 0 to close, carried as the message's first parameter and sent
        ' synchronously to this control's handle.
        Dim modePtr As IntPtr = New IntPtr(mode)
        Dim msg As Microsoft.WindowsCE.Forms.Message = Microsoft.WindowsCE.Forms.Message.Create(Me.Handle, &H14F, modePtr, IntPtr.Zero)
        Microsoft.WindowsCE.Forms.MessageWindow.SendMessage(msg)
    End Sub

#End Region

#Region "DrawFocusFrame"

    ''' <summary>フォーカス枠を描画します。</summary>
    Private Sub DrawFocusFrame()
        ' Edit mode hides the frame even while focused; in tab-transition mode the frame follows
        ' Focused.
        If _keyOperationType = KeyOperationType.EditMode Then
            FocusFrameUtility.HideFocusFrame(Me)
        Else
            If Me.Focused Then
                FocusFrameUtility.ShowFocusFrame(Me)
            Else
                FocusFrameUtility.HideFocusFrame(Me)
            End If
        End If
    End Sub

#End Region

#End Region

#Region "イベント処理"

    ''' <summary>フォーカスを受け取った際の処理を行います。</summary>
    Private Sub BaseDropDownList_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        ' The previous DisableMessage value is saved and restored in Finally, so this handler
        ' changes it only for its own duration, even if a step throws.
        Dim preMessageUtilityDisableMessage As Boolean = MessageUtility.DisableMessage
        Try
            MessageUtility.DisableMessage = True

            ' Defaultの変換設定を行う
            Bt.SysLib.Device.btSetKeyEnable(UInt32.MaxValue)

            ' 状態を変更
            UpdateFocusStatus(True)
            ' Each focus arrival starts in tab-transition mode, whatever mode was left from
            ' before.
            ChangeMode(KeyOperationType.TabTransition)

        Finally
            ' Drawn again in Finally, so the frame state is refreshed even when an earlier step
            ' fails.
            DrawFocusFrame()
            MessageUtility.DisableMessage = preMessageUtilityDisableMessage
        End Try
    End Sub

    ''' <summary>フォーカスを失った際の処理を行います。</summary>
    Private Sub BaseDropDownList_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Same save-and-restore of DisableMessage as in the GotFocus handler.
        Dim preMessageUtilityDisableMessage As Boolean = MessageUtility.DisableMessage
        Try
            MessageUtility.DisableMessage = True

            ' 状態を変更
            UpdateFocusStatus(False)
            ' Losing focus also ends edit mode, so leaving mid-edit does not carry edit mode into
            ' the next visit.
            ChangeMode(KeyOperationType.TabTransition)

        Finally
            DrawFocusFrame()
            MessageUtility.DisableMessage = preMessageUtilityDisableMessage
        End Try
    End Sub

    ''' <summary>
    ''' The key handling below runs first; the desktop combo box's own arrow handling (which would
    ''' change the selection in tab-transition mode) only gets the keys it leaves unhandled.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        BtDropDownList_KeyDown(Me, e)
        ' Only keys left unhandled reach ComboBox; in edit mode the arrow cases return without
        ' setting Handled, so the base selection handling applies to them.
        If Not e.Handled Then
            MyBase.OnKeyDown(e)
        End If
    End Sub

    ''' <summary>キーを押した瞬間の処理を行います</summary>
    Private Sub BtDropDownList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' 何らかの理由でTabStopがTrueになることがあるため、TabStopの変更処理はEnter入力の処理に移動
        Select Case e.KeyCode
            Case Keys.Enter
                ' First Enter: switch to edit mode, then inject synthetic key input. The four
                ' calls send two key codes in order, and the last two repeat those codes in
                ' reverse order with a different third argument.
                If _keyOperationType = KeyOperationType.TabTransition Then
                    e.Handled = True
                    ChangeMode(KeyOperationType.EditMode)

                    ' 入力の受付とプルダウンへの移動を実行する
                    NativeMethods.keybd_event(&H12, 0&, 0&, 0&)
                    NativeMethods.keybd_event(&H28, 0&, 0&, 0&)
                    NativeMethods.keybd_event(&H28, 0&, &H2, 0&)
                    NativeMethods.keybd_event(&H12, 0&, &H2, 0&)

                Else
                    ' Second Enter, in edit mode: the list is closed first, then the input goes to
                    ' EnterData.
                    e.Handled = True

                    ' ドロップダウン制御
                    ChangeDroppedDown(False)

                    ' Rejected input leaves the control focused and still in edit mode, so another
                    ' choice can be confirmed.
                    If EnterData() = False Then
                        Exit Sub
                    End If

                    ' The mode goes back to tab transition before focus moves, so the frame is
                    ' hidden correctly as focus leaves.
                    ChangeMode(KeyOperationType.TabTransition)

                    If ExecuteIrregularFocusTransition() = False Then
                        FocusTransitionUtility.MoveNextControl(Me)
                    End If

                End If

            ' In edit mode these keys fall through to the combo box to change the selection; in
            ' tab mode Up and Left move focus backwards, and Down and Right move it forwards.
            Case Keys.Up, Keys.Left
                If _keyOperationType = KeyOperationType.EditMode Then
                    Exit Sub
                End If
                e.Handled = True

                FocusTransitionUtility.MovePreviousControl(Me)

            Case Keys.Down, Keys.Right
                If _keyOperationType = KeyOperationType.EditMode Then
                    Exit Sub
                End If
                e.Handled = True

                FocusTransitionUtility.MoveNextControl(Me)

            ' F4 is swallowed in both modes, so the base combo box never handles it.
            Case Keys.F4
                ' ここで防止をしないと、Trueになってしまう…
                e.Handled = True
        End Select
    End Sub

    ''' <summary>キーを入力した瞬間の処理を行います</summary>
    Private Sub BaseDropDownList_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' KeyDownからKeyPressへの流れでエンターキーが入力されるので、それの防止策
        If e.KeyChar = ControlChars.Cr Then
            ' Swallowed in every mode, regardless of which branch the KeyDown handler took for the
            ' same Enter.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Every SelectedValueChanged puts the control in edit mode, so the next Enter confirms the
    ''' choice instead of starting edit mode; focus changes and Reset bring it back to
    ''' tab-transition mode.
    ''' </summary>
    Private Sub BtDropDownList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedValueChanged
        ' NOTE：ドロップダウンで下ボタンを押すと時のDownキーの挙動をインターセプトする
        '       その関係上DropDownListから送られるDownキーによるフォーカス処理が死んでいるので強制的に処理を行う
        ChangeMode(KeyOperationType.EditMode)
    End Sub

#End Region

End Class
