''' <summary>
''' Checks that the values typed into input targets match the values held by comparison targets,
''' under a one-to-one, one-to-N or N-to-N pattern, and logs the outcome as an "OK"/"NG" text item.
''' Callers register comparison/input pairs with AddItem or AddItemRange and then call Initialize,
''' which subscribes to the targets' events and resets the counters. Judge later tests every
''' registered pair; on success it advances the match counter that feeds the count label and the
''' collation-limit flag. In N-to-N, each successful data input on a comparison target calls its
''' AddCollationValue, and Judge searches the stored rows, optionally removing the matched one. The
''' two FocusTransitionRequested handlers walk the visible targets in TabIndex order to pick the
''' next control, cycling between comparison and input targets according to the pattern and the
''' limit.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class BtCollationControl
    Inherits System.ComponentModel.Component
    Implements ILogItemControl, IBtCombinationComponent

#Region "定数"

    ''' <summary>
    ''' 現在の照合回数の初期値
    ''' </summary>
    Private Const CURRENT_ITERATION_DEFAULT As Integer = 1

    ''' <summary>
    ''' 比較項目の値の個数の初期値
    ''' </summary>
    Private Const COMPARISON_ITERATION_DEFAULT As Integer = 1

#End Region

#Region "フィールド"

    ''' <summary>
    ''' 名前
    ''' </summary>
    Private _name As String

    ''' <summary>
    ''' 照合する内容
    ''' </summary>
    Private ReadOnly _comparisonItemList As List(Of CollationComparisonItem) = New List(Of CollationComparisonItem)

    ''' <summary>
    ''' 現在の照合回数
    ''' </summary>
    Private _currentIteration As Integer = CURRENT_ITERATION_DEFAULT

    ''' <summary>
    ''' 比較項目の値の個数
    ''' </summary>
    Private _comparisonIteration As Integer = COMPARISON_ITERATION_DEFAULT

    ''' <summary>
    ''' 照合上限回数を超えたどうか
    ''' </summary>
    Private _isOverCollationCount As Boolean = False

    ''' <summary>
    ''' 照合パターン
    ''' </summary>
    Private _collationPattern As CollationPattern = CollationPattern.OneToOne

    ''' <summary>
    ''' 照合可能回数を有効にしているか
    ''' </summary>
    Private _isEnableCollationCount As Boolean = False

    ''' <summary>
    ''' 照合回数
    ''' </summary>
    Private _collationCount As Integer = 10

    ''' <summary>
    ''' 照合順を有効にしているか
    ''' </summary>
    Private _isEnableCollationOrder As Boolean = False

    ''' <summary>
    ''' 消し込みを有効にしているか
    ''' </summary>
    Private _isEnableReconciliation As Boolean = False

    ''' <summary>
    ''' 判定結果
    ''' </summary>
    Private _judgeResult As Boolean = False

    ''' <summary>
    ''' 照合回数ラベル
    ''' </summary>
    Private _collationCountLabel As BtLabel

    ''' <summary>
    ''' 比較値出力数ラベル
    ''' </summary>
    Private _comparisonValueCountLabel As BtLabel

    ''' <summary>
    ''' 最小のTabIndex
    ''' </summary>
    Private _minTabIndex As Integer = Integer.MaxValue

    ''' <summary>
    ''' 最大のTabIndex
    ''' </summary>
    Private _maxTabIndex As Integer = -1

#End Region

#Region "Public プロパティ"

    ''' <summary>
    ''' 名前
    ''' </summary>
    Public Property Name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            ' GetControlName returns this same name for every index, so it becomes the control
            ' name of the single logged column.
            Me._name = value
        End Set
    End Property

    ''' <summary>
    ''' 照合パターン
    ''' </summary>
    Public Property CollationPattern() As CollationPattern
        Get
            Return Me._collationPattern
        End Get
        Set(ByVal value As CollationPattern)
            ' Initialize reads the pattern when it subscribes to events, so changing it afterwards
            ' changes how Judge and the focus handlers behave but not which events are subscribed.
            Me._collationPattern = value
        End Set
    End Property

    ''' <summary>
    ''' 照合可能回数を有効にしているか
    ''' </summary>
    Public Property IsEnableCollationCount() As Boolean
        Get
            Return Me._isEnableCollationCount
        End Get
        Set(ByVal value As Boolean)
            Me._isEnableCollationCount = value
        End Set
    End Property

    ''' <summary>
    ''' 照合回数
    ''' </summary>
    Public Property CollationCount() As Integer
        Get
            Return Me._collationCount
        End Get
        Set(ByVal value As Integer)
            ' The limit is checked against _currentIteration in Judge and against
            ' _comparisonIteration in the comparison focus handler, and only while
            ' IsEnableCollationCount is True; the default is 10.
            Me._collationCount = value
        End Set
    End Property

    ''' <summary>
    ''' 照合順を有効にしているか
    ''' </summary>
    Public Property IsEnableCollationOrder() As Boolean
        Get
            Return Me._isEnableCollationOrder
        End Get
        Set(ByVal value As Boolean)
            ' Read only on the N-to-N path of Judge, where True makes Judge test a single row
            ' chosen from the iteration count instead of searching every row.
            Me._isEnableCollationOrder = value
        End Set
    End Property

    ''' <summary>
    ''' 消し込みを有効にしているか
    ''' </summary>
    Public Property IsEnableReconciliation() As Boolean
        Get
            Return Me._isEnableReconciliation
        End Get
        Set(ByVal value As Boolean)
            ' In N-to-N a matched row is removed from every comparison target; combined with
            ' collation order, Judge then always tests row 0, because the previous head row has
            ' been removed.
            Me._isEnableReconciliation = value
        End Set
    End Property

    ''' <summary>
    ''' 判定結果
    ''' </summary>
    Public ReadOnly Property JudgeResult() As Boolean
        Get
            ' Judge sets this to False before comparing, so an exception inside a comparison
            ' leaves it False; Reset also clears it, and GetLogData turns it into "OK" or "NG".
            Return _judgeResult
        End Get
    End Property

    ''' <summary>
    ''' ログテーブル登録時の入力コントロールの種類を取得します。
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <value>ログテーブル登録時の入力コントロールの種類</value>
    Public ReadOnly Property LogEditType(ByVal index As Integer) As InputControl Implements ILogItemControl.LogEditType
        Get
            ' The index is ignored; the logged value is always the text produced by GetLogData,
            ' matching the Text field type returned by GetLogTableFieldType.
            Return InputControl.StringTextBox
        End Get
    End Property

    ''' <summary>
    ''' 小数点以下が有効な場合、小数点以下の桁数を取得します。
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <value>小数点以下の桁数</value>
    Public ReadOnly Property DecimalPlaces(ByVal index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            ' Always 0, because the logged value is text and never a number.
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' ユーザへの注意表示機能(二人検収機能)の有効/無効を取得します。
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <value>ユーザへの注意表示機能(二人検収機能)の有効/無効</value>
    Public ReadOnly Property CheckDuplicateReading(ByVal index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' 同一であるかを取得する
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <param name="targetLogItemControl">比較対象のコントロール</param>
    ''' <returns>同一であればTrue</returns>
    Public ReadOnly Property IsSameLogItem(ByVal index As Integer, ByVal targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get
            ' Reference identity only, and the index is ignored, so a separate instance with
            ' identical settings counts as a different log item.
            Return Me Is targetLogItemControl
        End Get
    End Property

    ''' <summary>
    ''' 照合回数ラベル
    ''' </summary>
    Public Property CollationCountLabel() As BtLabel
        Get
            Return _collationCountLabel
        End Get
        Set(ByVal value As BtLabel)
            ' May stay Nothing; UpdateCollationCountLabel then skips the display and only the
            ' counters change.
            _collationCountLabel = value
        End Set
    End Property

    ''' <summary>
    ''' 比較値出力数ラベル
    ''' </summary>
    Public Property ComparisonValueCountLabel() As BtLabel
        Get
            Return _comparisonValueCountLabel
        End Get
        Set(ByVal value As BtLabel)
            ' May stay Nothing; UpdateComparisonValueCountLabel then skips the display.
            _comparisonValueCountLabel = value
        End Set
    End Property

    ''' <summary>
    ''' 照合対象の最小のTabIndex
    ''' </summary>
    Public ReadOnly Property MinTabIndex() As Integer Implements IBtCombinationComponent.MinTabIndex
        Get
            ' Integer.MaxValue marks "not yet computed". Once a real TabIndex is found it is kept
            ' and reused, so later changes to visibility or TabIndex are not reflected; while no
            ' target is visible the sentinel comes back and the scan repeats on every read.
            If _minTabIndex = Integer.MaxValue Then
                _minTabIndex = GetMinTabIndex()
            End If

            Return _minTabIndex
        End Get
    End Property

    ''' <summary>
    ''' 照合対象の最大のTabIndex
    ''' </summary>
    Public ReadOnly Property MaxTabIndex() As Integer Implements IBtCombinationComponent.MaxTabIndex
        Get
            ' -1 marks "not yet computed" and also the result when no target is visible, so the
            ' scan repeats on each read until a visible target exists.
            If _maxTabIndex = -1 Then
                _maxTabIndex = GetMaxTabIndex()
            End If

            Return _maxTabIndex
        End Get
    End Property

    ''' <summary>
    ''' 操作対象とするテキストボックスはIsVisible属性がTrueとなっているか否か
    ''' </summary>
    Public ReadOnly Property Visible() As Boolean Implements IBtCombinationComponent.Visible
        Get
            ' True once at least one comparison or input target was visible when MaxTabIndex was
            ' first computed with a result.
            Return MaxTabIndex <> -1
        End Get
    End Property

#End Region

#Region "Public メソッド"

    ''' <summary>
    ''' [STEP-01]照合内容の設定が完了した時の処理
    ''' </summary>
    Public Sub Initialize()

        ' Order matters: handlers are attached only to targets of items registered so far, so
        ' every AddItem/AddItemRange call must come first. Each extra call to Initialize attaches
        ' the handlers again, because AddHandler adds a second subscription. Reset runs last so
        ' both labels show the starting counts.
        SetComparisonTargetEvent()     '照合対象のイベント設定
        SetInputTargetEvent()          '入力コントロールのイベント設定
        Reset()                'パラメータの初期化

    End Sub

    ''' <summary>
    ''' MinTabIndexを取得する
    ''' </summary>
    Private Function GetMinTabIndex() As Integer

        ' 戻り値初期化
        Dim result As Integer = Integer.MaxValue
        ' Both start at Integer.MaxValue so an empty list drops out of Math.Min; e.g. comparison
        ' keys {5, 7} and input keys {3} give Min(5, 3) = 3, and two empty lists give
        ' Integer.MaxValue.
        Dim resultComp As Integer = Integer.MaxValue

        Dim comparisonTargetList As SortedList(Of Integer, ICollationTarget) _
             = Me.GetSortedComparisonTargets()
        Dim inputTargetList As SortedList(Of Integer, ICollationTarget) _
             = Me.GetSortedInputTargets()

        If comparisonTargetList.Count <> 0 Then
            ' SortedList keeps its keys ascending, so element 0 holds the smallest visible
            ' TabIndex.
            result = comparisonTargetList.ElementAt(0).Key
        End If

        If inputTargetList.Count <> 0 Then
            resultComp = inputTargetList.ElementAt(0).Key
        End If

        ' 戻り値を返す
        Return Math.Min(result, resultComp)

    End Function

    ''' <summary>
    ''' MaxTabIndexを取得する
    ''' </summary>
    Private Function GetMaxTabIndex() As Integer

        ' 戻り値初期化
        Dim result As Integer = -1
        ' Both start at -1 so an empty list drops out of Math.Max; comparison keys {5, 7} and
        ' input keys {3} give 7, and two empty lists give -1, which Visible reads as not visible.
        Dim resultComp As Integer = -1

        Dim comparisonTargetList As SortedList(Of Integer, ICollationTarget) _
             = Me.GetSortedComparisonTargets()
        Dim inputTargetList As SortedList(Of Integer, ICollationTarget) _
             = Me.GetSortedInputTargets()

        If comparisonTargetList.Count <> 0 Then
            ' The last element of the ascending SortedList holds the largest visible TabIndex.
            result = comparisonTargetList.ElementAt(comparisonTargetList.Count - 1).Key
        End If

        If inputTargetList.Count <> 0 Then
            resultComp = inputTargetList.ElementAt(inputTargetList.Count - 1).Key
        End If

        ' 戻り値を返す
        Return Math.Max(result, resultComp)

    End Function

    ''' <summary>
    ''' 照合内容を設定します。
    ''' </summary>
    ''' <param name="comparison">参照先</param>
    ''' <param name="columnNumber">参照先の項目No.</param>
    ''' <param name="input">入力先</param>
    ''' <param name="setting">設定</param>
    ''' <param name="comparisonExclusionCharacters">比較項目で除外する文字列の設定</param>
    ''' <param name="inputExclusionCharacters">入力項目で除外する文字列の設定</param>
    ''' <param name="comparisonRangeSettings">比較項目での値範囲処理</param>
    ''' <param name="inputRangeSettings">入力項目での値範囲処理</param>
    Public Sub AddItem(ByVal comparison As ICollationTarget, ByVal columnNumber As Integer, _
                       ByVal input As ICollationTarget, ByVal setting As CollationConditionSetting, _
                       ByVal comparisonExclusionCharacters As ExclusionCharacters, _
                       ByVal inputExclusionCharacters As ExclusionCharacters, _
                       ByVal comparisonRangeSettings As RangeSettings, ByVal inputRangeSettings As RangeSettings)

        ' The constructor takes the range settings before the exclusion characters, so the
        ' arguments are passed in a different order than this method receives them. Items are only
        ' appended; duplicates are allowed, and an item added after Initialize gets no event
        ' subscriptions.
        Me._comparisonItemList.Add(New CollationComparisonItem(comparison, columnNumber, input, setting, _
                   comparisonRangeSettings, inputRangeSettings, comparisonExclusionCharacters, inputExclusionCharacters))

    End Sub

    ''' <summary>
    ''' 照合対象のイベント設定を行います。
    ''' </summary>
    Private Sub SetComparisonTargetEvent()

        ' Working on distinct targets means a target shared by several items is subscribed only
        ' once.
        Dim comparisonItemList As List(Of ICollationTarget) = Me.GetDistinctComparisonTargets()

        For Each comparisonItem As ICollationTarget In comparisonItemList
            If comparisonItem.TabStop Then
                ' Only tab-stop targets route their focus requests through this component.
                AddHandler comparisonItem.FocusTransitionRequested, AddressOf ComparisonTarget_FocusTransitionRequested
            End If

            ' Every distinct comparison target feeds DataInput to ComparisonDataInputForCollation,
            ' which refreshes the count label and, in N-to-N, stores the entered value.
            AddHandler comparisonItem.DataInput, AddressOf ComparisonDataInputForCollation
            If Me.CollationPattern = CollationPattern.NToN Then
                ' The value-count label tracks stored comparison values, which are added only in
                ' N-to-N.
                AddHandler comparisonItem.ComparisonValueCountUpdated, AddressOf UpdateComparisonValueCountLabel
            End If
        Next

    End Sub

    ''' <summary>
    ''' 入力コントロールのイベント設定を行います。
    ''' </summary>
    Private Sub SetInputTargetEvent()

        Dim inputItemList As List(Of ICollationTarget) = Me.GetDistinctInputTargets()

        For Each inputItem As ICollationTarget In inputItemList
            If inputItem.TabStop Then
                AddHandler inputItem.FocusTransitionRequested, AddressOf InputTarget_FocusTransitionRequested
            End If

            If Me.CollationPattern <> CollationPattern.OneToOne Then
                ' In one-to-one the count label is refreshed only by Judge, Reset and comparison
                ' data input, never by input targets.
                AddHandler inputItem.CollationCountInitialized, AddressOf UpdateCollationCountLabel
            End If
        Next

    End Sub

    ''' <summary>
    ''' 入力項目の重複しない要素を取得します。
    ''' </summary>
    ''' <returns>入力項目の重複しない要素のリスト</returns>
    Private Function GetDistinctInputTargets() As List(Of ICollationTarget)

        Dim result As New List(Of ICollationTarget)
        For Each comparisonItem As CollationComparisonItem In Me._comparisonItemList
            ' Contains compares with Equals; the list keeps the order of first registration and
            ' drops repeats.
            If result.Contains(comparisonItem.InputTarget) Then
                Continue For
            End If

            result.Add(comparisonItem.InputTarget)
        Next

        Return result

    End Function

    ''' <summary>
    ''' 比較項目の重複しない要素を取得します。
    ''' </summary>
    ''' <returns>比較項目の重複しない要素のリスト</returns>
    Private Function GetDistinctComparisonTargets() As List(Of ICollationTarget)

        Dim result As New List(Of ICollationTarget)
        For Each comparisonItem As CollationComparisonItem In Me._comparisonItemList
            ' Each comparison target appears once, which lets RemoveMatchedValues remove a row
            ' from each target exactly once.
            If result.Contains(comparisonItem.ComparisonTarget) Then
                Continue For
            End If

            result.Add(comparisonItem.ComparisonTarget)
        Next

        Return result

    End Function

    ''' <summary>
    ''' [STEP-02]照合処理時の処理
    ''' </summary>
    ''' <returns>照合結果</returns>
    Public Function Judge() As Boolean

        ' Cleared first so that any exception inside the comparisons leaves False, and the Finally
        ' block then skips counting a match.
        _judgeResult = False
        Try
            '照合パターンが「N:N」でない場合
            If Me._collationPattern <> CollationPattern.NToN Then
                '比較対象と入力対象のコレクション項目の名前やカラム番号などが一致しているか確認する
                _judgeResult = Me.CompareItem(True, 0)
                ' Outside N-to-N the displayed, range-applied comparison value is compared once
                ' and the row index is unused. The Return still passes through Finally, so a
                ' success is counted there.
                Return _judgeResult
            End If

            '比較対象と入力対象のコレクションが取得できない場合、Falseを返す
            Dim rowCount As Integer = Me.GetValuesCount()
            ' GetValuesCount returns 0 when no comparison target holds any value, and -1 when no
            ' items are registered; -1 passes this test but then matches nothing below, since no
            ' row index qualifies.
            If rowCount = 0 Then
                Return _judgeResult
            End If

            '照合順を有効にしている場合
            If Me._isEnableCollationOrder Then
                '消し込みを有効にしている場合は、比較対象と入力対象のコレクションの一行目からデータを比較する
                Dim rowIndex As Integer = CInt(IIf(Me._isEnableReconciliation, 0, _currentIteration - 1))
                ' With reconciliation row 0 is always tested; otherwise the row follows the match
                ' count, e.g. after two successes _currentIteration is 3 and row 2 is tested. A
                ' row past the end leaves the result False.
                If rowIndex < rowCount Then
                    '比較対象と入力対象のコレクション項目の名前やカラム番号などが一致しているか確認する
                    _judgeResult = Me.CompareItem(False, rowIndex)
                End If

                If _judgeResult Then
                    ' RemoveMatchedValues does nothing unless reconciliation is on; without it
                    ' rows stay in place and the next Judge moves to the next row through the
                    ' iteration count.
                    Me.RemoveMatchedValues(rowIndex)
                End If

                Return _judgeResult
            End If

            '上記以外の場合は、上から順にデータを比較する
            For rowIndex As Integer = 0 To rowCount - 1
                '比較対象と入力対象のコレクション項目の名前やカラム番号などが一致しているか確認する
                _judgeResult = Me.CompareItem(False, rowIndex)
                ' Rows are searched from 0 and the first full match wins; e.g. if rows 0 and 2
                ' both match, only row 0 is used and, with reconciliation, removed.
                If _judgeResult Then
                    Me.RemoveMatchedValues(rowIndex)
                    Return _judgeResult
                End If
            Next
        Finally
            '照合に成功した場合
            If _judgeResult Then
                '照合可能回数で照合上限回数を超えているか確認する
                If Me._isEnableCollationCount AndAlso (Me._collationCount <= Me._currentIteration) Then
                    ' The test runs before the increment: with CollationCount 3, the third success
                    ' sees _currentIteration 3, 3 <= 3 sets the flag, then the counter becomes 4
                    ' and the label shows 3. InputTarget_FocusTransitionRequested reads this flag
                    ' to end the round.
                    Me._isOverCollationCount = True
                End If

                '現在の照合回数をインクリメント
                UpdateIteration()
            End If

        End Try

        ' Reached only when the N-to-N search finds no matching row, so the value is False here.
        Return _judgeResult

    End Function

    ''' <summary>
    ''' 消し込みを有効にしている場合、その行と同じ値を消す
    ''' </summary>
    ''' <param name="rowIndex">照合していた行</param>
    Private Sub RemoveMatchedValues(ByVal rowIndex As Integer)

        '消し込みを有効にしていない場合は処理を抜ける
        If Me._isEnableReconciliation = False Then
            Return
        End If

        Dim comparisonTargets As List(Of ICollationTarget) = Me.GetDistinctComparisonTargets()
        For Each comparisonTarget As ICollationTarget In comparisonTargets
            ' The same row index is removed from every distinct comparison target so the remaining
            ' rows stay aligned across targets.
            comparisonTarget.RemoveCollationValue(rowIndex)
        Next

    End Sub

    ''' <summary>
    ''' 照合対象の値数を取得します。
    ''' </summary>
    ''' <returns>値数</returns>
    Private Function GetValuesCount() As Integer

        Dim targets As List(Of Object)

        Dim rowCount As Integer = -1
        Dim tmpRowCount As Integer

        For Each item As CollationComparisonItem In Me._comparisonItemList
            ' Values are read per item using that item's column number, so one target can report
            ' different counts for different columns.
            targets = item.ComparisonTarget.GetAllCollationValues(item.ColumnNumber)
            If IsNothing(targets) Then
                If TypeOf item.ComparisonTarget Is BtLabelBase Then
                    ' A label with no stored values still counts as one row, so its fixed value
                    ' can be matched; other targets with no values count as zero rows.
                    tmpRowCount = 1
                Else
                    tmpRowCount = 0
                End If
            Else
                If (TypeOf item.ComparisonTarget Is BtLabelBase) AndAlso (targets.Count = 0) Then
                    tmpRowCount = 1
                Else
                    tmpRowCount = targets.Count
                End If
            End If

            If rowCount < tmpRowCount Then
                ' The largest count across items wins; e.g. item counts 2, 0 and 3 give 3.
                ' Starting at -1 means no items yields -1.
                rowCount = tmpRowCount
            End If
        Next

        Return rowCount

    End Function

    ''' <summary>
    ''' 比較項目と入力項目の名前やカラム番号などが一致しているか否か
    ''' </summary>
    ''' <param name="isDispValue">範囲処理適用後の表示データと照合する場合はTrue</param>
    ''' <param name="rowIndex">照合する行</param>
    ''' <returns>照合結果</returns>
    Private Function CompareItem(ByVal isDispValue As Boolean, ByVal rowIndex As Integer) As Boolean

        ' Every item must pass; the first failure stops the loop, and an empty item list returns
        ' True.
        For Each comparisonItem As CollationComparisonItem In Me._comparisonItemList
            Dim compareResult As Boolean

            ' The date test comes first and looks at both sides, while the time test looks only at
            ' the comparison side, so an item whose input is a date box always takes the date path
            ' even if its comparison side is a current-time target.
            If Me.IsDateComparisonItem(comparisonItem) Then
                compareResult = CompareDateValue(comparisonItem, isDispValue, rowIndex)
            ElseIf Me.IsTimeComparisonItem(comparisonItem) Then
                compareResult = CompareTimeValue(comparisonItem, isDispValue, rowIndex)
            Else
                compareResult = Me.CompareStringValue(comparisonItem, isDispValue, rowIndex)
            End If

            If compareResult = False Then
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' 比較する項目が日付コントロールであるか否か
    ''' </summary>
    ''' <param name="item">比較項目</param>
    ''' <returns>比較する項目が日付コントロール場合 True</returns>
    Private Function IsDateComparisonItem(ByVal item As CollationComparisonItem) As Boolean

        If (TypeOf item.ComparisonTarget Is BtInputDateBox) OrElse _
           (TypeOf item.ComparisonTarget Is CurrentDateCollationTarget) OrElse _
           (TypeOf item.InputTarget Is BtInputDateBox) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' 比較する項目が時間コントロールであるか否か
    ''' </summary>
    ''' <param name="item">比較項目</param>
    ''' <returns>比較する項目が時間コントロール場合 True</returns>
    Private Function IsTimeComparisonItem(ByVal item As CollationComparisonItem) As Boolean

        If (TypeOf item.ComparisonTarget Is CurrentTimeCollationTarget) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' 比較項目から取得した文字列と入力項目から取得した文字列を比較する
    ''' </summary>
    ''' <param name="item">比較対象が含まれるCollationComparisonItem</param>
    ''' <param name="isDispValue">範囲処理適用後の表示データと照合する場合はTrue</param>
    ''' <param name="rowIndex">照合する行</param>
    ''' <returns>照合結果</returns>
    Private Function CompareStringValue(ByVal item As CollationComparisonItem, _
                                        ByVal isDispValue As Boolean, _
                                        ByVal rowIndex As Integer) As Boolean

        ' The input side always supplies its single range-applied value; the comparison side
        ' supplies either its displayed value or the stored value of the given row, depending on
        ' isDispValue.
        Dim targetItemString As Object = item.GetInputRangedValue()
        Dim comparisonItemString As Object
        If isDispValue Then
            comparisonItemString = item.GetComparisonRangedDispValue()
        Else
            comparisonItemString = item.GetComparisonRangedInternalValue(rowIndex)
        End If

        '入力項目でアイテムが空の場合
        If item.InputRangeSettings.RangeType = App.Enums.OutputRangeType.Ai AndAlso _
            targetItemString.Equals(String.Empty) Then
            ' With the Ai range type an empty value never matches, even when both sides are empty.
            Return False
        End If

        '比較項目でアイテムが空の場合
        If item.ComparisonRangeSettings.RangeType = App.Enums.OutputRangeType.Ai AndAlso _
            comparisonItemString.Equals(String.Empty) Then
            ' The same empty-value rule applied to the comparison side.
            Return False
        End If

        ' Input value first, comparison value second; the judge kind and the calculation kind and
        ' value from the condition setting are passed on unchanged.
        Return StringUtility.Judge(item.ConditionSetting.JudgeKind, CStr(targetItemString), _
                                   CStr(comparisonItemString), _
                                   item.ConditionSetting.CalculationKind, item.ConditionSetting.CalculationValue)

    End Function

    ''' <summary>
    ''' 比較項目から取得した日付データと入力項目から取得した日付データを比較する
    ''' </summary>
    ''' <param name="item">比較対象が含まれるCollationComparisonItem</param>
    ''' <param name="isDispValue">範囲処理適用後の表示データと照合する場合はTrue</param>
    ''' <param name="rowIndex">照合する行</param>
    ''' <returns>照合結果</returns>
    Private Function CompareDateValue(ByVal item As CollationComparisonItem, _
                                      ByVal isDispValue As Boolean, _
                                      ByVal rowIndex As Integer) As Boolean

        Dim targetItemString As Object = item.GetInputRangedValue()
        Dim comparisonItemString As Object
        If isDispValue Then
            comparisonItemString = item.GetComparisonRangedDispValue()
        Else
            comparisonItemString = item.GetComparisonRangedInternalValue(rowIndex)
        End If

        ' The day part is compared only when the output patterns of both sides include a day.
        Dim isCompareIncludeDay As Boolean = Me.ConfirmIncludeDay(item)

        Try
            Dim targetDate As Date = TryCastDateTime(targetItemString)
            ' TryCastDateTime reports failure through ErrorManager rather than its return value,
            ' so the error check follows each conversion.
            If Not (ErrorManager.GetError = Nothing) Then
                Return False
            End If

            Dim comparisonDate As Date = TryCastDateTime(comparisonItemString)
            If Not (ErrorManager.GetError = Nothing) Then
                Return False
            End If

            ' Unlike the string and time paths, the date judge also receives CalculationTarget and
            ' the include-day flag.
            Return (DateUtility.Judge(item.ConditionSetting.JudgeKind, _
                                    targetDate, comparisonDate, _
                                    item.ConditionSetting.CalculationKind, item.ConditionSetting.CalculationTarget, item.ConditionSetting.CalculationValue, _
                                    isCompareIncludeDay))

        Catch ex As Exception
            ' Any exception during conversion or judging counts as a mismatch.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' 比較項目から取得した時間データと入力項目から取得した時間データを比較する
    ''' </summary>
    ''' <param name="item">比較対象が含まれるCollationComparisonItem</param>
    ''' <param name="isDispValue">範囲処理適用後の表示データと照合する場合はTrue</param>
    ''' <param name="rowIndex">照合する行</param>
    ''' <returns>照合結果</returns>
    Private Function CompareTimeValue(ByVal item As CollationComparisonItem, _
                                      ByVal isDispValue As Boolean, _
                                      ByVal rowIndex As Integer) As Boolean

        Dim targetItemString As Object = item.GetInputRangedValue()
        Dim comparisonItemString As Object
        If isDispValue Then
            comparisonItemString = item.GetComparisonRangedDispValue()
        Else
            comparisonItemString = item.GetComparisonRangedInternalValue(rowIndex)
        End If

        Try
            Dim targetIsCompareIncludeSeconds As Boolean
            ' Each side reports through the ByRef flag whether its value carries seconds.
            Dim targetTime As TimeSpan = TryCastTimeSpan(targetItemString, targetIsCompareIncludeSeconds)
            If Not (ErrorManager.GetError = Nothing) Then
                Return False
            End If

            Dim comparisonIsCompareIncludeSeconds As Boolean
            Dim comparisonTime As TimeSpan = TryCastTimeSpan(comparisonItemString, comparisonIsCompareIncludeSeconds)
            If Not (ErrorManager.GetError = Nothing) Then
                Return False
            End If

            ' Seconds are compared only when both sides carry them; if either side lacks seconds
            ' the comparison works without them.
            Return (TimeUtility.Judge(item.ConditionSetting.JudgeKind, _
                                    targetTime, comparisonTime, _
                                    targetIsCompareIncludeSeconds AndAlso comparisonIsCompareIncludeSeconds))

        Catch ex As Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' 任意のオブジェクトを日付にキャストする
    ''' </summary>
    ''' <param name="target">キャスト対象</param>
    ''' <returns>キャスト後の値</returns>
    Private Function TryCastDateTime(ByVal target As Object) As Date

        Try
            ' Date values pass through unchanged; anything else goes through ToString and is
            ' parsed with DatePattern.YYYYMMDD and DateSeparator.Slash.
            If TypeOf target Is Date Then
                Return CType(target, Date)
            End If

            Dim targetString As String = target.ToString()
            Dim targetDate As Date = DateUtility.ToDate(targetString, _
                                                        DatePattern.YYYYMMDD, DateSeparator.Slash)

            ' ToDate signals failure through ErrorManager; the error message is replaced with the
            ' conversion-failure message and Date.MinValue is returned. A Nothing target takes the
            ' Catch path, because ToString on Nothing throws.
            If Not (ErrorManager.GetError = Nothing) Then
                ErrorManager.SetError("日付への変換に失敗しました。")
                Return Date.MinValue
            End If

            Return targetDate

        Catch ex As Exception
            ErrorManager.SetError("日付への変換に失敗しました。")
            Return Date.MinValue

        End Try

    End Function

    ''' <summary>
    ''' 任意のオブジェクトをTimeSpanにキャストする
    ''' </summary>
    ''' <param name="target">キャスト対象</param>
    ''' <param name="isCompareIncludeSeconds">照合対象が秒数を含む場合はTrue（含まない場合はFalse）</param>
    ''' <returns>キャスト後の値</returns>
    Private Function TryCastTimeSpan(ByVal target As Object, ByRef isCompareIncludeSeconds As Boolean) As TimeSpan

        Try
            If TypeOf target Is TimeSpan Then
                Dim result As TimeSpan = CType(target, TimeSpan)
                ' A value that is already a TimeSpan is treated as carrying seconds.
                isCompareIncludeSeconds = True
                Return result
            End If

            Dim targetString As String = target.ToString()
            ' ToTimeForJudge sets isCompareIncludeSeconds through the ByRef argument.
            Dim targetTimeSpan As TimeSpan = TimeUtility.ToTimeForJudge(targetString, isCompareIncludeSeconds)

            If Not (ErrorManager.GetError = Nothing) Then
                ErrorManager.SetError("時間への変換に失敗しました。")
                ' The return value is TimeSpan.Zero on failure, and callers detect failure only
                ' through ErrorManager.
                Return TimeSpan.Zero
            End If

            Return targetTimeSpan

        Catch ex As Exception
            ErrorManager.SetError("時間への変換に失敗しました。")
            Return TimeSpan.Zero

        End Try

    End Function

    ''' <summary>
    ''' 比較対象両方ともに日付を含むか
    ''' </summary>
    ''' <param name="item">比較対象が含まれる項目</param>
    ''' <returns>比較対象両方ともに日付を含む場合True</returns>
    Private Function ConfirmIncludeDay(ByVal item As CollationComparisonItem) As Boolean

        Dim comparisonItemDateBox As BtInputDateBox = TryCast(item.ComparisonTarget, BtInputDateBox)
        Dim comparisonDatePattern As DatePattern
        If IsNothing(comparisonItemDateBox) Then
            ' A target that is not a date box is treated as a full year-month-day pattern, so only
            ' a date box's OutputPattern can remove the day from the comparison.
            comparisonDatePattern = DatePattern.YYYYMMDD
        Else
            comparisonDatePattern = comparisonItemDateBox.OutputPattern
        End If

        Dim targetItemDateBox As BtInputDateBox = TryCast(item.InputTarget, BtInputDateBox)
        Dim targetDatePattern As DatePattern
        If IsNothing(targetItemDateBox) Then
            targetDatePattern = DatePattern.YYYYMMDD
        Else
            targetDatePattern = targetItemDateBox.OutputPattern
        End If

        ' And rather than AndAlso evaluates both sides; the result is the same, True only when
        ' both patterns include a day.
        Return (DateUtility.IsIncludeDay(comparisonDatePattern) And DateUtility.IsIncludeDay(targetDatePattern))

    End Function

    ''' <summary>
    ''' 次に遷移する比較対象を取得する。
    ''' </summary>
    ''' <param name="index">現在のインデックス</param>
    ''' <param name="sortedComparisonTargetList">ソートされた比較対象リスト</param>
    ''' <returns>次に遷移する比較対象</returns>
    Private Function GetNextComparisonControl(ByVal index As Integer, ByVal sortedComparisonTargetList As SortedList(Of Integer, ICollationTarget)) As Control

        Dim result As Control
        Dim currentIndex As Integer = index
        While (True)
            If sortedComparisonTargetList.Count <= currentIndex Then
                ' Past the end of the list, Nothing is returned and the caller chooses a fallback.
                Return Nothing
            End If

            Dim target As ICollationTarget = sortedComparisonTargetList.ElementAt(currentIndex).Value
            Dim item As CollationComparisonItem = GetComparisonCollationItem(target)
            ' A target with no item naming it as the comparison side is skipped.
            If IsNothing(item) Then
                currentIndex += 1
                Continue While
            Else
                ' The column number of the first item naming this target decides which of its
                ' input controls is returned.
                result = target.GetCollationInputControl(item.ColumnNumber)
            End If

            ' The index advances before the checks, so an invisible control, a non-tab-stop
            ' control or Nothing all move on to the next target; e.g. starting at 1 with the
            ' control at position 1 invisible, the control at position 2 is returned if it is
            ' visible and a tab stop.
            currentIndex += 1
            If IsNothing(result) = False Then
                If result.Visible = False Then
                    Continue While
                End If

                ' The loop ends only on a visible tab-stop control; otherwise it keeps scanning
                ' until the list runs out.
                If result.TabStop Then
                    Exit While
                End If
            End If
        End While

        Return result

    End Function

    ''' <summary>
    ''' 照合内容を取得する
    ''' </summary>
    ''' <param name="target">取得対象の比較内容</param>
    ''' <returns>照合内容</returns>
    Private Function GetComparisonCollationItem(ByVal target As ICollationTarget) As CollationComparisonItem

        For Each item As CollationComparisonItem In Me._comparisonItemList

            ' The first item naming this target as its comparison side is returned.
            If target.Equals(item.ComparisonTarget) = False Then
                Continue For
            End If

            Return item
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' 次に遷移する入力対象を取得する。
    ''' </summary>
    ''' <param name="index">現在のインデックス</param>
    ''' <param name="sortedInputTargetList">ソートされた入力対象リスト</param>
    ''' <returns>次に遷移する入力対象</returns>
    Private Function GetNextInputControl(ByVal index As Integer, ByVal sortedInputTargetList As SortedList(Of Integer, ICollationTarget)) As Control

        Dim result As Control
        Dim currentIndex As Integer = index
        While (True)
            If sortedInputTargetList.Count <= currentIndex Then
                Return Nothing
            End If

            Dim target As ICollationTarget = sortedInputTargetList.ElementAt(currentIndex).Value
            Dim item As CollationComparisonItem = GetInputCollationItem(target)
            If IsNothing(item) Then
                currentIndex += 1
                Continue While
            Else
                ' Input targets are always asked for control 0, while comparison targets use the
                ' item's column number.
                result = target.GetCollationInputControl(0)
            End If

            currentIndex += 1
            If IsNothing(result) = False Then
                If result.Visible = False Then
                    Continue While
                End If

                If result.TabStop Then
                    Exit While
                End If
            End If
        End While

        Return result

    End Function

    ''' <summary>
    ''' 照合内容を取得する
    ''' </summary>
    ''' <param name="target">取得対象の入力内容</param>
    ''' <returns>照合内容</returns>
    Private Function GetInputCollationItem(ByVal target As ICollationTarget) As CollationComparisonItem

        For Each item As CollationComparisonItem In Me._comparisonItemList

            If target.Equals(item.InputTarget) = False Then
                Continue For
            End If

            Return item
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' すべてのコンポーネントをリセットします。
    ''' </summary>
    Private Sub ResetAllControl()

        ' Comparison controls are reset before input controls.
        Me.ResetComparison()
        Me.ResetInput()

    End Sub

    ''' <summary>
    ''' 比較項目のコントロールをリセットする
    ''' </summary>
    Private Sub ResetComparison()

        For Each comparisonItem As CollationComparisonItem In Me._comparisonItemList
            ' On the comparison side, look-up boxes and table views keep their values; ResetInput
            ' skips only look-up boxes.
            If TypeOf comparisonItem.ComparisonTarget Is BtLookUpBox Then
                Continue For
            End If

            If TypeOf comparisonItem.ComparisonTarget Is BtTableView Then
                Continue For
            End If

            Dim targetControl As IBtInputControl = TryCast(comparisonItem.ComparisonTarget, IBtInputControl)
            ' Invisible controls keep their values. A target shared by several items is reset once
            ' per item, and a target that implements both interfaces is reset through each of
            ' them.
            If IsNothing(targetControl) = False AndAlso targetControl.Visible Then
                targetControl.Reset()
            End If

            Dim targetComponent As IBtInputComponent = TryCast(comparisonItem.ComparisonTarget, IBtInputComponent)
            If IsNothing(targetComponent) = False AndAlso targetComponent.Visible Then
                targetComponent.Reset()
            End If

        Next

    End Sub

    ''' <summary>
    ''' 入力項目のコントロールをリセットする
    ''' </summary>
    Private Sub ResetInput()

        For Each comparisonItem As CollationComparisonItem In Me._comparisonItemList
            If TypeOf comparisonItem.InputTarget Is BtLookUpBox Then
                Continue For
            End If

            Dim targetControl As IBtInputControl = TryCast(comparisonItem.InputTarget, IBtInputControl)
            ' The same visibility rule and repeated resets as on the comparison side apply here.
            If IsNothing(targetControl) = False AndAlso targetControl.Visible Then
                targetControl.Reset()
            End If

            Dim targetComponent As IBtInputComponent = TryCast(comparisonItem.InputTarget, IBtInputComponent)
            If IsNothing(targetComponent) = False AndAlso targetComponent.Visible Then
                targetComponent.Reset()
            End If

        Next

    End Sub

    ''' <summary>
    ''' 照合内容を追加します。
    ''' </summary>
    ''' <param name="item">照合内容</param>
    Public Sub AddItem(ByVal item As CollationComparisonItem)

        ' Appended without a duplicate check; an item added after Initialize gets no event
        ' subscriptions.
        Me._comparisonItemList.Add(item)

    End Sub

    ''' <summary>
    ''' 照合内容を追加します。
    ''' </summary>
    ''' <param name="items">照合内容のリスト</param>
    Public Sub AddItemRange(ByVal items As IEnumerable(Of CollationComparisonItem))

        ' Same rules as AddItem: appended in order, no duplicate check, and no subscriptions when
        ' added after Initialize.
        Me._comparisonItemList.AddRange(items)

    End Sub

#End Region

#Region "ILogItemControl メンバー"

    ''' <summary>
    ''' ログテーブルに登録する項目のコントロール名を取得します。
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <returns>ログテーブル登録時の入力コントロールのコントロール名</returns>
    Public Function GetControlName(ByVal index As Integer) As String Implements ILogItemControl.GetControlName
        ' The same name is returned for every index.
        Return Me.Name
    End Function

    ''' <summary>
    ''' ログテーブルに登録する項目のデータ型を取得します。
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <returns>ログテーブルに登録する項目のデータ型</returns>
    Public Function GetLogTableFieldType(ByVal index As Integer) As SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType

        ' Always Text, because the logged value is the "OK"/"NG" string.
        Return SqLiteFieldType.Text

    End Function

    ''' <summary>
    ''' 入力されたデータを取得します。
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <returns>入力されたデータ</returns>
    Public Function GetLogData(ByVal index As Integer) As String Implements ILogItemControl.GetLogData

        ' Reflects the last Judge call; before any Judge, or after Reset, it is "NG".
        Return CStr(IIf(Me._judgeResult, "OK", "NG"))

    End Function

    ''' <summary>
    ''' データが有効かどうかチェックします。
    ''' </summary>
    ''' <param name="checkTarget">チェック対象</param>
    ''' <param name="index">インデックス</param>
    ''' <returns>チェック結果</returns>
    Public Function CheckValidInput(ByVal checkTarget As String, Optional ByVal index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput

        ' Every value and index is accepted.
        Return True

    End Function

#End Region

#Region "Private"

    ''' <summary>
    ''' 照合回数ラベルを更新するイベント。
    ''' </summary>
    ''' <param name="sender">イベント発生元のコントロール</param>
    ''' <param name="e">イベント発生時の引数</param>
    Private Sub UpdateCollationCountLabel(ByVal sender As Object, ByVal e As EventArgs)

        'ラベルが設定されていない場合、処理を終了する
        If IsNothing(Me.CollationCountLabel) Then
            ' The counters still change when no label is set; only the display is skipped.
            ' Otherwise the label shows _currentIteration - 1, the number of successful matches
            ' since the last reset, e.g. 0 right after Reset and 2 after two successes.
            Return
        End If

        '現在の照合回数-1を設定する。
        Me.CollationCountLabel.Text = (Me._currentIteration - 1).ToString(System.Globalization.CultureInfo.InvariantCulture)

    End Sub

    ''' <summary>
    ''' 比較値数ラベルを更新するイベント。
    ''' </summary>
    ''' <param name="sender">イベント発生元のコントロール</param>
    ''' <param name="e">イベント発生時の引数</param>
    Private Sub UpdateComparisonValueCountLabel(ByVal sender As Object, ByVal e As EventArgs)

        'ラベルが設定されていない場合、処理を終了する
        If IsNothing(Me.ComparisonValueCountLabel) Then
            ' Shows GetValuesCount, so it reads -1 when no items are registered and counts a label
            ' with no values as one.
            Return
        End If

        '比較対象の値数を設定する。
        Me.ComparisonValueCountLabel.Text = Me.GetValuesCount().ToString(System.Globalization.CultureInfo.InvariantCulture)

    End Sub

    ''' <summary>
    ''' 現在の照合回数を更新する
    ''' </summary>
    Private Sub UpdateIteration()

        ' Called only from Judge's Finally block after a successful match.
        Me._currentIteration += 1

        ' Refreshes the label at once so it shows the new match count.
        Me.UpdateCollationCountLabel(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' 現在の照合回数を初期状態に戻す
    ''' </summary>
    Private Sub ResetCurrentIteration()

        ' The limit flag is cleared together with the counter so the next round can count from the
        ' start; _comparisonIteration is not touched here.
        Me._currentIteration = CURRENT_ITERATION_DEFAULT

        Me._isOverCollationCount = False

    End Sub

    ''' <summary>
    ''' 判定をリセットする
    ''' </summary>
    Public Sub Reset() Implements IBtCombinationComponent.Reset

        ' Clears the result and the match counter and refreshes both labels; the target controls
        ' themselves are not cleared here.
        _judgeResult = False

        Me.ResetCurrentIteration()
        Me.UpdateCollationCountLabel(Me, EventArgs.Empty)
        Me.UpdateComparisonValueCountLabel(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' データ入力した時に自動的に照合を行う場合の、比較項目のコントロールのイベント管理。
    ''' </summary>
    ''' <param name="sender">入力が発生したコントロール</param>
    ''' <param name="e">イベント発生時の引数</param>
    Private Sub ComparisonDataInputForCollation(ByVal sender As Object, ByVal e As DataInputEventArgs)

        If e.Result = False Then
            ' A failed input stores no value and leaves the label unchanged.
            Return
        End If

        If CollationPattern.NToN = Me._collationPattern Then
            Dim target As ICollationTarget = TryCast(sender, ICollationTarget)
            If IsNothing(target) Then
                Return
            End If

            ' The value is stored on the target that raised the event; a sender that is not an
            ' ICollationTarget is ignored.
            target.AddCollationValue()
        End If

        ' Also reached outside N-to-N, so the count label is refreshed on every successful
        ' comparison input.
        Me.UpdateCollationCountLabel(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' 比較対象がフォーカスを持つ前のイベントで、次にフォーカスを遷移させるコントロールを決定する。
    ''' </summary>
    ''' <param name="sender">取得対象のコンポーネントと同コントロール内にあるコントロール</param>
    ''' <param name="e">セットするフォーカスのキャンセルを行うかを管理するクラス</param>
    Private Sub ComparisonTarget_FocusTransitionRequested(ByVal sender As Object, ByVal e As FocusCancelEventArgs)

        If e.Executed Then
            ' Executed already True means focus was routed elsewhere, so this handler steps aside.
            Return
        End If
        Dim target As ICollationTarget = TryCast(sender, ICollationTarget)
        If IsNothing(target) Then
            Return
        End If

        Dim sortedComparisonTargetList As SortedList(Of Integer, ICollationTarget) = Me.GetSortedComparisonTargets()
        Dim sortedInputTargetList As SortedList(Of Integer, ICollationTarget) = Me.GetSortedInputTargets()

        ' IndexOfValue returns -1 when the sender is not in the visible sorted list, so the search
        ' then starts at position 0.
        Dim index As Integer = sortedComparisonTargetList.IndexOfValue(target)
        ' In every pattern, the next comparison target after the sender takes priority over any
        ' fallback.
        Dim result As Control = Me.GetNextComparisonControl(index + 1, sortedComparisonTargetList)
        If IsNothing(result) = False Then
            result.Focus()
            e.Executed = True
            Return
        End If

        Select Case Me._collationPattern
            Case CollationPattern.OneToOne, CollationPattern.OneToN
                '入力項目にフォーカスをセット
                result = Me.GetNextInputControl(0, sortedInputTargetList)
                ' Without a usable input control, focus wraps back to the first comparison
                ' control.
                If IsNothing(result) Then
                    result = Me.GetNextComparisonControl(0, sortedComparisonTargetList)
                End If

            Case CollationPattern.NToN
                '比較値の入力回数が照合可能回数を超えている場合は、入力項目にフォーカスをセット
                If Me._isEnableCollationCount AndAlso (Me._collationCount <= Me._comparisonIteration) Then
                    ' Example with the limit enabled and CollationCount 3: after entries 1 and 2
                    ' the comparison side is cleared and focus returns to the first comparison
                    ' control while the counter becomes 2 and then 3; after entry 3, 3 <= 3 sends
                    ' focus to the input side and the counter returns to 1. With the limit
                    ' disabled this branch is never taken.
                    result = Me.GetNextInputControl(0, sortedInputTargetList)
                    ' 比較値の入力回数を初期化
                    Me._comparisonIteration = COMPARISON_ITERATION_DEFAULT
                Else
                    ' The comparison controls are cleared before refocusing so the next value
                    ' starts from empty controls.
                    Me.ResetComparison()
                    result = Me.GetNextComparisonControl(0, sortedComparisonTargetList)
                    ' 比較値の入力回数をインクリメント
                    Me._comparisonIteration += 1
                End If

        End Select

        If IsNothing(result) Then
            ' No control was found: the request is marked handled and focus does not move.
            e.Executed = True
            Return
        End If

        '次にフォーカスをセットするコントロールがTextBoxの場合に
        '前回保持されていた文字の再セットを行わないようにする。
        ResetTextBoxState(target, result)

        ' ResetTextBoxState has already run, so the flag it clears is off before the focus
        ' arrives.
        result.Focus()
        e.Executed = True
    End Sub

    ''' <summary>
    ''' 入力項目にフォーカスがある時に、Enterキー押下時のイベント設定
    ''' </summary>
    Private Sub InputTarget_FocusTransitionRequested(ByVal sender As Object, ByVal e As FocusCancelEventArgs)

        If e.Executed Then
            ' Executed already True means focus was routed elsewhere, so this handler steps aside.
            Return
        End If
        Dim target As ICollationTarget = TryCast(sender, ICollationTarget)
        If IsNothing(target) Then
            Return
        End If

        Dim sortedComparisonTargetList As SortedList(Of Integer, ICollationTarget) = Me.GetSortedComparisonTargets()
        Dim sortedInputTargetList As SortedList(Of Integer, ICollationTarget) = Me.GetSortedInputTargets()

        ' As on the comparison side, a sender missing from the visible list gives -1, so the
        ' search starts at position 0.
        Dim index As Integer = sortedInputTargetList.IndexOfValue(target)
        Dim result As Control = Me.GetNextInputControl(index + 1, sortedInputTargetList)
        If IsNothing(result) = False Then
            result.Focus()
            e.Executed = True
            Return
        End If

        Select Case Me._collationPattern
            Case CollationPattern.OneToOne
                '入力データの照合が1:1の場合はすべての入力が完了しているためフォーカスセットは行わない
                e.Executed = False
                ' In one-to-one, the last input means every input is done, so Executed stays False
                ' and the request passes on unhandled.
                Return

            Case CollationPattern.NToN, CollationPattern.OneToN
                ' 照合回数上限に達しているかを確認
                If Me._isOverCollationCount Then
                    ' 照合回数上限に達している場合は次の照合処理に移る
                    e.Executed = False
                    ' When the limit is reached, the match counter and the flag are reset for the
                    ' next round and the request passes on; the input controls are not cleared in
                    ' this case.
                    Me.ResetCurrentIteration()

                    Return
                End If

                ' Below the limit, the inputs are cleared and focus returns to the first input for
                ' the next match.
                Me.ResetInput()
                result = Me.GetNextInputControl(0, sortedInputTargetList)

        End Select

        If IsNothing(result) Then
            ' No control was found: the request is marked handled and focus does not move.
            e.Executed = True
            Return
        End If
        '次にフォーカスをセットするコントロールがTextBoxの場合に
        '前回保持されていた文字の再セットを行わないようにする。
        ResetTextBoxState(target, result)

        ' ResetTextBoxState runs before Focus, as in the comparison handler.
        result.Focus()
        e.Executed = True

    End Sub


    ''' <summary>
    ''' 次にフォーカスをセットするコントロールがTextBoxの場合に
    ''' 前回保持されていた文字の再セットを行わないようにする。
    ''' </summary>
    ''' <param name="collationTarget">照合対象のコントロール</param>
    ''' <param name="nextControl">次にフォーカスをセットするコントロール</param>
    ''' <remarks>フォーカスをセットする対象がTextBoxであり、照合対象TextBoxと同一のコントロールであった場合
    ''' 次にフォーカスをセットする際にテキストがクリアされるであろう事が想定されるため本対応を行う</remarks>
    Private Sub ResetTextBoxState(ByVal collationTarget As ICollationTarget, ByVal nextControl As Control)

        ' Acts only when the sender is a BtTextBox and focus is about to return to that same box,
        ' e.g. a single input text box that loops back to itself after a match; every other case
        ' leaves the box untouched.
        Dim targetTextBox As BtTextBox = TryCast(collationTarget, BtTextBox)
        If targetTextBox Is Nothing Then
            Exit Sub
        End If

        Dim nextTextBox As BtTextBox = TryCast(nextControl, BtTextBox)
        If nextTextBox Is Nothing Then
            Exit Sub
        End If

        If targetTextBox IsNot nextTextBox Then
            Exit Sub
        End If

        ' Clearing ControlledFocus is the only change made, and only to the box that is about to
        ' receive focus again.
        nextTextBox.ControlledFocus = False

    End Sub

    ''' <summary>
    ''' TabIndexによってソートされた比較リストを取得する。
    ''' </summary>
    ''' <returns>読み込み値Index・対象を組にしたソート済みリスト</returns>
    Private Function GetSortedComparisonTargets() As SortedList(Of Integer, ICollationTarget)

        ' Keyed by TabIndex so that iteration order matches the tab order; only visible targets
        ' are included.
        Dim result As New SortedList(Of Integer, ICollationTarget)

        Dim comparisonItemList As List(Of ICollationTarget) = Me.GetDistinctComparisonTargets()
        For Each comparisonItem As ICollationTarget In comparisonItemList
            Dim control As IBtInputControl = TryCast(comparisonItem, IBtInputControl)
            If IsNothing(control) = False AndAlso control.Visible Then
                ' SortedList.Add throws ArgumentException on a duplicate key, so visible
                ' comparison targets need distinct TabIndex values; a target that is visible
                ' through both interfaces reaches the same key twice.
                result.Add(control.TabIndex, comparisonItem)
            End If

            Dim component As IBtInputComponent = TryCast(comparisonItem, IBtInputComponent)
            If IsNothing(component) = False AndAlso component.Visible Then
                result.Add(component.TabIndex, comparisonItem)
            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' TabIndexによってソートされた入力リストを取得する。
    ''' </summary>
    ''' <returns>読み込み値Index・対象を組にしたソート済みリスト</returns>
    Private Function GetSortedInputTargets() As SortedList(Of Integer, ICollationTarget)

        Dim result As New SortedList(Of Integer, ICollationTarget)

        Dim inputItemList As List(Of ICollationTarget) = Me.GetDistinctInputTargets()
        For Each inputItem As ICollationTarget In inputItemList
            Dim control As IBtInputControl = TryCast(inputItem, IBtInputControl)
            If IsNothing(control) = False AndAlso control.Visible Then
                ' The same unique-TabIndex rule applies to visible input targets.
                result.Add(control.TabIndex, inputItem)
            End If

            Dim component As IBtInputComponent = TryCast(inputItem, IBtInputComponent)
            If IsNothing(component) = False AndAlso component.Visible Then
                result.Add(component.TabIndex, inputItem)
            End If
        Next

        Return result

    End Function

#End Region

End Class
