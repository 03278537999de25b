' Measures elapsed time across one or more start/stop runs and publishes start time, stop time and
' elapsed time as three text log items. Its buttons and labels are not created here; they are
' assigned through the properties, and every update checks for Nothing. Start toggles between
' measuring and stopped, each stop adds the finished run to _totalSpan so later runs accumulate,
' and Clear zeroes that total and the labels. While running, a 100 ms timer refreshes the
' stop-time and elapsed labels. Elapsed time is capped at 23:59:59, and reaching the cap on a tick
' stops measurement.
Imports System.ComponentModel

''' <summary>
''' BtStopWatch
''' </summary>
Public Class BtStopWatch
    Inherits Component
    Implements ILogItemControl

#Region "フィールド"

    ''' <summary>タイマー処理間隔[ms]</summary>
    Private Const TIMER_INTERVAL As Integer = 100

    ''' <summary>区切り文字</summary>
    Private Const STR_TIME_DELIMITER As String = ":"

    ''' <summary>初期表示時間文字列</summary>
    Private Const STR_INITIAL_TIME As String = "00:00:00"

    ''' <summary>時刻フォーマット文字列</summary>
    Private Const FORMAT_TIME As String = "H:mm:ss"

    ''' <summary>時間フォーマット文字列</summary>
    Private Const FORMAT_HOUR As String = "D2"

    ''' <summary>分フォーマット文字列</summary>
    Private Const FORMAT_MINUTE As String = "D2"

    ''' <summary>秒フォーマット文字列</summary>
    Private Const FORMAT_SECOND As String = "D2"

    ''' <summary>上限値</summary>
    Private ReadOnly _elapsedTimeUpperLimit As TimeSpan


    ''' <summary>動作中</summary>
    Private _isStarted As Boolean

    ''' <summary>計測開始時間</summary>
    Private _startTime As Date

    ''' <summary>計測終了時間</summary>
    Private _stopTime As Date

    ''' <summary>時間加算値</summary>
    Private _totalSpan As TimeSpan


    ''' <summary>初回計測開始時間</summary>
    Private _startTimeFirst As Date

    ''' <summary>更新タイマー(インスタンス)</summary>
    Private ReadOnly _timerUpdateElapsedTime As Timer

    ''' <summary>名称</summary>
    Private _name As String

    ''' <summary>位置</summary>
    Private _location As Point

    ''' <summary>サイズ</summary>
    Private _size As Size

    ''' <summary>スタート/ストップボタン</summary>
    Private _buttonStopWatchStart As BtButton

    ''' <summary>クリアボタン</summary>
    Private _buttonStopWatchClear As BtButton


    ''' <summary>開始時刻(項目名)</summary>
    Private _labelStartTimeTitle As BtLabel

    ''' <summary>開始時刻(値)</summary>
    Private _labelStartTime As BtLabel

    ''' <summary>終了時刻(項目名)</summary>
    Private _labelStopTimeTitle As BtLabel

    ''' <summary>終了時刻(値)</summary>
    Private _labelStopTime As BtLabel

    ''' <summary>経過時間(項目名)</summary>
    Private _labelElapsedTimeTitle As BtLabel

    ''' <summary>経過時間(値)</summary>
    Private _labelElapsedTime As BtLabel

#End Region 'フィールド

#Region "プロパティ"

    ''' <summary>名称</summary>
    Public Overloads Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>位置</summary>
    Public Property Location() As Point
        Get
            Return _location
        End Get
        Set(ByVal value As Point)
            _location = value
        End Set
    End Property

    ''' <summary>サイズ</summary>
    Public Property Size() As Size
        Get
            Return _size
        End Get
        Set(ByVal value As Size)
            _size = value
        End Set
    End Property


    ''' <summary>スタート/ストップボタン</summary>
    Public Property BtButtonStopWatchStart() As BtButton
        Get
            Return _buttonStopWatchStart
        End Get
        Set(ByVal value As BtButton)
            ' Unlike the label setters, assigning a button does not change any ownership flag on
            ' it.
            _buttonStopWatchStart = value
        End Set
    End Property

    ''' <summary>クリアボタン</summary>
    Public Property BtButtonStopWatchClear() As BtButton
        Get
            Return _buttonStopWatchClear
        End Get
        Set(ByVal value As BtButton)
            _buttonStopWatchClear = value
        End Set
    End Property


    ''' <summary>開始時刻(項目名)</summary>
    Public Property BtLabelStartTimeTitle() As BtLabel
        Get
            Return _labelStartTimeTitle
        End Get
        Set(ByVal value As BtLabel)
            ' Releasing the old label before flagging the new one means only the current label
            ' stays marked; reassigning the same label sets False and then True, so it ends up
            ' True.
            If Not (_labelStartTimeTitle Is Nothing) Then
                ' 紐付いているコントロールの所有を解除する
                _labelStartTimeTitle.IsPartOfControl = False
            End If

            _labelStartTimeTitle = value

            If Not (_labelStartTimeTitle Is Nothing) Then
                ' コントロールの所有を設定する
                _labelStartTimeTitle.IsPartOfControl = True
            End If
        End Set
    End Property

    ''' <summary>開始時刻(値)</summary>
    Public Property BtLabelStartTime() As BtLabel
        Get
            Return _labelStartTime
        End Get
        Set(ByVal value As BtLabel)
            ' Same release-then-claim order as the other label setters.
            If Not (_labelStartTime Is Nothing) Then
                ' 紐付いているコントロールの所有を解除する
                _labelStartTime.IsPartOfControl = False
            End If

            _labelStartTime = value

            If Not (_labelStartTime Is Nothing) Then
                ' コントロールの所有を設定する
                _labelStartTime.IsPartOfControl = True
            End If
        End Set
    End Property

    ''' <summary>終了時刻(項目名)</summary>
    Public Property BtLabelStopTimeTitle() As BtLabel
        Get
            Return _labelStopTimeTitle
        End Get
        Set(ByVal value As BtLabel)
            ' Same release-then-claim order as the other label setters.
            If Not (_labelStopTimeTitle Is Nothing) Then
                ' 紐付いているコントロールの所有を解除する
                _labelStopTimeTitle.IsPartOfControl = False
            End If

            _labelStopTimeTitle = value

            If Not (_labelStopTimeTitle Is Nothing) Then
                ' コントロールの所有を設定する
                _labelStopTimeTitle.IsPartOfControl = True
            End If
        End Set
    End Property


    ''' <summary>終了時刻(値)</summary>
    Public Property BtLabelStopTime() As BtLabel
        Get
            Return _labelStopTime
        End Get
        Set(ByVal value As BtLabel)
            ' Same release-then-claim order as the other label setters.
            If Not (_labelStopTime Is Nothing) Then
                ' 紐付いているコントロールの所有を解除する
                _labelStopTime.IsPartOfControl = False
            End If

            _labelStopTime = value

            If Not (_labelStopTime Is Nothing) Then
                ' コントロールの所有を設定する
                _labelStopTime.IsPartOfControl = True
            End If
        End Set
    End Property


    ''' <summary>経過時間(項目名)</summary>
    Public Property BtLabelElapsedTimeTitle() As BtLabel
        Get
            Return _labelElapsedTimeTitle
        End Get
        Set(ByVal value As BtLabel)
            ' Same release-then-claim order as the other label setters.
            If Not (_labelElapsedTimeTitle Is Nothing) Then
                ' 紐付いているコントロールの所有を解除する
                _labelElapsedTimeTitle.IsPartOfControl = False
            End If

            _labelElapsedTimeTitle = value

            If Not (_labelElapsedTimeTitle Is Nothing) Then
                ' コントロールの所有を設定する
                _labelElapsedTimeTitle.IsPartOfControl = True
            End If
        End Set
    End Property

    ''' <summary>経過時間(値)</summary>
    Public Property BtLabelElapsedTime() As BtLabel
        Get
            Return _labelElapsedTime
        End Get
        Set(ByVal value As BtLabel)
            ' Same release-then-claim order as the other label setters.
            If Not (_labelElapsedTime Is Nothing) Then
                ' 紐付いているコントロールの所有を解除する
                _labelElapsedTime.IsPartOfControl = False
            End If

            _labelElapsedTime = value

            If Not (_labelElapsedTime Is Nothing) Then
                ' コントロールの所有を設定する
                _labelElapsedTime.IsPartOfControl = True
            End If
        End Set
    End Property

#End Region 'プロパティ

#Region "コンストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        ' 最大値
        _elapsedTimeUpperLimit = New TimeSpan(23, 59, 59)

        ' インスタンスの生成
        _timerUpdateElapsedTime = New Timer()
        ' The Tick handler is attached once, here; StartTimer and StopTimer only toggle Enabled,
        ' so restarting never adds a second handler.
        AddHandler _timerUpdateElapsedTime.Tick, AddressOf _timerUpdateElapsedTime_Tick
    End Sub

#End Region 'コンストラクタ

#Region "デストラクタ"

    ''' <summary>
    ''' デストラクタ
    ''' </summary>
    ''' <param name="disposing">マネージオブジェクトの破棄フラグ</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The timer is released only on an explicit dispose, not from finalization.
        If disposing Then
            '「.Net Compact Framework」3.5のTimerクラスは、System.Windows.Forms.Formの破棄メソッド(Dispose)を経由する処理が必要
            _timerUpdateElapsedTime.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

#End Region 'デストラクタ

#Region "プロパティ"

    ''' <summary>初期表示時間文字列</summary>
    Private ReadOnly Property InitialTime() As String
        Get
            Return STR_INITIAL_TIME
        End Get
    End Property

    ''' <summary>ログ編集種別</summary>
    Public ReadOnly Property LogEditType(ByVal index As Integer) As InputControl Implements ILogItemControl.LogEditType
        Get
            ' Every index logs as a plain string, because all three values are formatted text.
            Return InputControl.StringTextBox
        End Get
    End Property

    ''' <summary>小数点以下桁数</summary>
    Public ReadOnly Property DecimalPlaces(ByVal index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            Return 0
        End Get
    End Property

    ''' <summary>重複読取チェック</summary>
    Public ReadOnly Property CheckDuplicateReading(ByVal index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            ' Duplicate-read checking never applies to this component.
            Return False
        End Get
    End Property

    ''' <summary>同一ログ項目判定</summary>
    Public ReadOnly Property IsSameLogItem(ByVal index As Integer, ByVal targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get
            ' Reference equality only, so the index is ignored and every index of this stopwatch
            ' counts as the same log item.
            Return Me Is targetLogItemControl
        End Get
    End Property

#End Region 'プロパティ

#Region "メソッド"

    ''' <summary>
    ''' タイマー開始
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartTimer()
        ' タイマー処理間隔設定
        _timerUpdateElapsedTime.Interval = TIMER_INTERVAL

        ' タイマー開始
        _timerUpdateElapsedTime.Enabled = True
    End Sub

    ''' <summary>
    ''' タイマー停止
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StopTimer()

        ' タイマー停止
        _timerUpdateElapsedTime.Enabled = False
    End Sub

    ''' <summary>
    ''' 経過時間文字列取得
    ''' </summary>
    ''' <param name="stopTime">終了時間</param>
    ''' <param name="stopUpperLimit">上限値で停止する場合、true</param>
    ''' <returns>時間文字列</returns>
    ''' <remarks></remarks>
    Private Function GetElapsedTimeString(ByVal stopTime As Date, ByVal stopUpperLimit As Boolean) As String
        ' Elapsed time is the current run plus all earlier runs. Example: 10 minutes accumulated,
        ' this run started at 09:00:00, stopTime 09:05:30 gives 0:15:30.
        Dim elapsedSpan As TimeSpan = stopTime - _startTime + _totalSpan

        ' Days of 1 or more means 24 hours or more. The display is pinned to 23:59:59, and only
        ' the tick path passes True. StopMeasurement calls back in with False, so it cannot loop.
        If 1 <= elapsedSpan.Days Then
            ' 上限に達する場合
            elapsedSpan = _elapsedTimeUpperLimit

            If stopUpperLimit = True Then
                ' 停止処理実行
                StopMeasurement()
            End If
        End If

        ' Only the Hours, Minutes and Seconds components are used, so days would be dropped; the
        ' cap above prevents that. Invariant culture with D2 turns 5 into "05".
        Return elapsedSpan.Hours.ToString(FORMAT_HOUR, Globalization.CultureInfo.InvariantCulture) _
                        & STR_TIME_DELIMITER _
                        & elapsedSpan.Minutes.ToString(FORMAT_MINUTE, Globalization.CultureInfo.InvariantCulture) _
                        & STR_TIME_DELIMITER _
                        & elapsedSpan.Seconds.ToString(FORMAT_SECOND, Globalization.CultureInfo.InvariantCulture)

    End Function

    ''' <summary>
    ''' 計測開始処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartMeasurement()
        ' Set first, so Start and Clear see the running state even while the rest of this method
        ' is still updating labels.
        _isStarted = True

        ' A zero total means no time has been accumulated since construction or Clear. A start
        ' followed by a stop with no measurable duration also leaves it zero, so the next start
        ' again counts as the first.
        If _totalSpan = TimeSpan.Zero Then
            ' 加算された時間がない場合、計測開始時間を初期化
            _startTimeFirst = Now
        End If

        _startTime = Now

        ' Starting _stopTime equal to _startTime makes the stop-time label show the start time
        ' until the first tick moves it forward.
        _stopTime = Now

        ' 計測(タイマー)開始
        StartTimer()

        ' クリアボタン無効
        If _buttonStopWatchClear IsNot Nothing Then
            ' The clear button stays disabled while measuring. Clear itself still works when
            ' running, because it stops first.
            _buttonStopWatchClear.Enabled = False
        End If

        ' 開始時刻
        If _labelStartTime IsNot Nothing AndAlso _totalSpan = TimeSpan.Zero Then
            ' 初回開始のタイミングでのみ表示を更新
            _labelStartTime.Text = Format(_startTimeFirst, FORMAT_TIME)
        End If

        ' 終了時刻
        If _labelStopTime IsNot Nothing Then
            ' Shows the current time at each start, including restarts, whereas the start-time
            ' label keeps the first start.
            _labelStopTime.Text = Format(_stopTime, FORMAT_TIME)
        End If
    End Sub

    ''' <summary>
    ''' 計測停止処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StopMeasurement()

        ' 計測終了
        StopTimer()

        ' The timer is stopped before _stopTime is captured, so no later tick can overwrite the
        ' value that the labels and the total below are built from.
        _isStarted = False

        _stopTime = Now

        ' 終了時刻
        If _labelStopTime IsNot Nothing Then
            _labelStopTime.Text = Format(_stopTime, FORMAT_TIME)
        End If

        ' 経過時間
        If _labelElapsedTime IsNot Nothing Then
            ' This is computed before _totalSpan is updated at the end of this method, because
            ' GetElapsedTimeString adds the current run to the old total itself; updating first
            ' would count the run twice. False avoids calling back into this method.
            _labelElapsedTime.Text = GetElapsedTimeString(_stopTime, False)
        End If

        ' クリアボタン有効
        If _buttonStopWatchClear IsNot Nothing Then
            ' The total updated after this step is not capped, so it can pass 24 hours even though
            ' the label shows 23:59:59.
            _buttonStopWatchClear.Enabled = True
        End If

        ' 差分を加算
        _totalSpan = _stopTime - _startTime + _totalSpan

    End Sub

    ''' <summary>
    ''' 計測クリア処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearMeasurement()
        ' 差分値をクリア
        _totalSpan = TimeSpan.Zero

        ' 初回計測開始時刻を初期表示時間文字列で初期化
        _startTimeFirst = CDate(InitialTime)

        ' 開始時刻
        If _labelStartTime IsNot Nothing Then
            ' The _startTimeFirst value set above is never shown. GetLogData reads it only while
            ' running or with a non-zero total, and by then a new first start has overwritten it.
            _labelStartTime.Text = InitialTime
        End If

        ' 終了時刻
        If _labelStopTime IsNot Nothing Then
            _labelStopTime.Text = InitialTime
        End If

        ' 経過時間
        If _labelElapsedTime IsNot Nothing Then
            ' All three labels return to the same initial string after a clear.
            _labelElapsedTime.Text = InitialTime
        End If
    End Sub

    ''' <summary>
    ''' スタート/ストップ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Start()
        ' A single entry point toggles between running and stopped, so a caller needs no state of
        ' its own.
        If _isStarted = True Then
            ' 計測中はストップ
            StopMeasurement()
        Else
            ' 計測を開始する
            StartMeasurement()
        End If
    End Sub

    ''' <summary>
    ''' クリア
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ' Stopping first turns the timer off, so no later tick can overwrite the labels this
        ' method resets. The run it adds to _totalSpan is then discarded.
        If _isStarted = True Then
            ' 計測中はストップ処理を優先して実行
            StopMeasurement()
        End If

        ' クリア
        ClearMeasurement()
    End Sub

    ''' <summary>
    ''' コントロール名の取得
    ''' </summary>
    ''' <param name="index">配列のインデックス</param>
    ''' <returns>コントロール名</returns>
    ''' <remarks></remarks>
    Public Function GetControlName(ByVal index As Integer) As String Implements ILogItemControl.GetControlName
        ' An index outside the three values gets no suffix, so the bare Name is returned.
        Dim controlNameSuffix As String = String.Empty

        Select Case index
            Case StopwatchData.StartTime
                ' The "G" format gives the enum member name; for example Name "Watch1" with
                ' StartTime yields "Watch1_StartTime".
                controlNameSuffix = "_" & StopwatchData.StartTime.ToString("G")
            Case StopwatchData.EndTime
                controlNameSuffix = "_" & StopwatchData.EndTime.ToString("G")
            Case StopwatchData.DifferentialTime
                controlNameSuffix = "_" & StopwatchData.DifferentialTime.ToString("G")
        End Select

        Return Name & controlNameSuffix
    End Function

    ''' <summary>
    ''' ログテーブル項目種別の取得
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <returns>項目種別</returns>
    ''' <remarks></remarks>
    Public Function GetLogTableFieldType(ByVal index As Integer) As SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType
        ' Every index is stored as text, which matches LogEditType.
        Return SqLiteFieldType.Text
    End Function

    ''' <summary>
    ''' ログデータ取得
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <returns>ログデータ</returns>
    ''' <remarks></remarks>
    Public Function GetLogData(ByVal index As Integer) As String Implements ILogItemControl.GetLogData
        ' An unknown index returns the empty string.
        Dim stopWatchValue As String = String.Empty

        Select Case index
            Case StopwatchData.StartTime
                ' 開始時刻

                If _isStarted = True OrElse _
                    _totalSpan <> TimeSpan.Zero Then

                    ' This is the first start since the last clear, not the latest restart, so it
                    ' matches the start-time label.
                    stopWatchValue = TimeUtility.FormatCommonTime(_startTimeFirst)
                Else
                    stopWatchValue = InitialTime
                End If

            Case StopwatchData.EndTime
                ' 終了時刻

                If _isStarted = True OrElse _
                   _totalSpan <> TimeSpan.Zero Then

                    ' While running, _stopTime advances only on each tick, so this value can lag
                    ' Now by up to one timer interval.
                    stopWatchValue = TimeUtility.FormatCommonTime(_stopTime)
                Else
                    stopWatchValue = InitialTime
                End If

            Case StopwatchData.DifferentialTime
                ' 経過時間
                Dim differentialTime As TimeSpan = _totalSpan

                ' While running, the value is computed live from Now rather than from the last
                ' tick, unlike the end time above.
                If _isStarted = True Then
                    ' 計測中の場合、加算
                    differentialTime = Now - _startTime + differentialTime
                End If

                ' A negative span occurs only if Now is earlier than _startTime; it is logged as
                ' zero.
                If differentialTime.TotalSeconds < 0 Then
                    '0未満の場合、0で表示
                    differentialTime = TimeSpan.Zero
                End If

                ' The same cap as the display, but this only limits the logged value and does not
                ' stop measurement.
                If 1 <= differentialTime.Days Then
                    ' 上限に達する場合
                    differentialTime = _elapsedTimeUpperLimit
                End If

                ' The span is placed on today's date so that the common time formatter can be
                ' reused; only hours, minutes and seconds carry over, for example 1:02:03 becomes
                ' today at 01:02:03.
                Dim fixedDifferentialTime As Date = New Date(Now.Year, Now.Month, Now.Day, differentialTime.Hours, differentialTime.Minutes, differentialTime.Seconds)
                stopWatchValue = TimeUtility.FormatCommonTime(fixedDifferentialTime)

        End Select

        Return stopWatchValue
    End Function

    ''' <summary>
    ''' "範囲内チェック"
    ''' </summary>
    ''' <param name="checkTarget">入力値</param>
    ''' <param name="index">インデックス</param>
    ''' <remarks></remarks>
    Public Function CheckValidInput(ByVal checkTarget As String, Optional ByVal index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput
        ' Any input is accepted for every index.
        Return True
    End Function

#End Region 'メソッド

#Region "イベントハンドラー"

    ''' <summary>
    ''' 更新Tickイベント
    ''' </summary>
    ''' <param name="sender">イベントのソース</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub _timerUpdateElapsedTime_Tick(ByVal sender As Object, ByVal e As EventArgs)

        ' The running stop time is kept in the field so that StopMeasurement, GetLogData and both
        ' labels share one value.
        _stopTime = Now

        ' 経過時間
        If _labelElapsedTime IsNot Nothing Then
            ' True lets the cap stop measurement from inside the tick. StopMeasurement then resets
            ' _stopTime, and the line below displays that newer value.
            _labelElapsedTime.Text = GetElapsedTimeString(_stopTime, True)
        End If

        ' 終了時刻
        If _labelStopTime IsNot Nothing Then
            _labelStopTime.Text = Format(_stopTime, FORMAT_TIME)
        End If

    End Sub

#End Region 'イベントハンドラー

End Class
