' Implements a date entry text box with two modes: tab-transition mode, where keys move focus or
' commit, and edit mode, where the date is typed on the numeric keypad or stepped with the arrow
' keys. The committed value lives in _fixedDate, and the visible text is always rebuilt from it
' through SetDateText using the output pattern and separator. Commits, whether by Enter or by a
' successful OCR scan, follow one path: validate and reformat the text, store _fixedDate, register
' the shared parameter, raise DataInput, then move focus. GotFocus and LostFocus set up and tear
' down the scanner, OCR settings, IME mode and scan handler, so those resources belong to
' whichever box has focus. Collation values, log output and search results all read the date by
' parsing Text back through StringToDate.
Imports App

''' <summary>
''' 日付入力ボックス
''' </summary>
Public Class BtInputDateBox
    Inherits TextBox
    Implements IBtInputControl _
             , IFocusTransitionTarget _
             , ILogItemControl _
             , ICollationTarget _
             , ISearchViewDisplayControl _
             , ISharedParameterInputTool
#Region "constant"
    ''' <summary>キーの番号</summary>
    Private Const CHAR_KEY As Integer = 151
    ''' <summary>OCR読み取りスキャンデータのうち、日付を表す部分の末尾が不正な値である場合がある（G-2）際の値</summary>
    Private Const OCR_SCANDATA_INVALID_DAY As String = "00"
    ''' <summary>OCR読み取りスキャンデータのうち、日付を表す部分の末尾が不正な値である場合の置き換え値</summary>
    Private Const OCR_SCANDATA_REPLACE_DAY As String = "01"
    ''' <summary>デフォルトの文字列色を決定するカラーコード</summary>
    Private Shared ReadOnly DEFAULT_FORE_COLOR As Color = Color.FromArgb(&HFF, &H0, &H0, &H0) ' 黒
    ''' <summary>デフォルトの背景色を決定するカラーコード</summary>
    Private Shared ReadOnly DEFAULT_BACK_COLOR As Color = Color.FromArgb(&HFF, &HC0, &HC0, &HFF)
    ''' <summary>デフォルトのフォーカス時の文字列色を決定するカラーコード</summary>
    Private Shared ReadOnly DEFAULT_FORE_COLOR_ON_FOCUS As Color = Color.FromArgb(&HFF, &H0, &H0, &H0) ' 黒
    ''' <summary>デフォルトのフォーカス時の背景色を決定するカラーコード</summary>
    Private Shared ReadOnly DEFAULT_BACK_COLOR_ON_FOCUS As Color = Color.FromArgb(&HFF, &HFF, &HFF, &HFF) ' 白
    ''' <summary>日付入力ボックスに入力可能な日付の最小値</summary>
    Private Shared ReadOnly MIN_DATE As DateTime = New DateTime(1899, 12, 30)
    ''' <summary>日付入力ボックスに入力可能な日付の最大値</summary>
    Private Shared ReadOnly MAX_DATE As DateTime = DateTime.MaxValue
    ''' <summary>OCR読取で受け付ける日付出力フォーマット</summary>
    Private Const OCR_OUTPUT_DATE_FORMAT As Enums.OcrDateOutputPattern = Enums.OcrDateOutputPattern.YYYYMMDD
    ''' <summary>OCR読取で受け付ける日付出力区切り文字</summary>
    Private Const OCR_OUTPUT_DATE_SEPARATOR As Enums.DateSeparator = Enums.DateSeparator.None
    ''' <summary>キャレット表示リトライ回数</summary>
    Private Const SHOW_CARET_RETRY_MAX As Integer = 5
#End Region
#Region "private parameter"
    ''' <summary>タブ遷移時のフォーカス取得に関する制御が完了済みかを表すかを表す</summary>
    ''' <remarks>マウス操作では遷移時制御が行われない（通常通りの動作）</remarks>
    Private _isPartOfControl As Boolean
    ''' <summary>確定状態において保持している日付</summary>
    Private _fixedDate As DateTime
    ''' <summary>キーボード操作モード</summary>
    Private _keyOperationType As Enums.KeyOperationType
    ''' <summary>照合用の値のコレクション</summary>
    Private _collationValues As List(Of Object)
    ''' <summary>通常色の設定値</summary>
    Dim _foreColor As Color
    ''' <summary>背景色の設定値</summary>
    Dim _backColor As Color
    ''' <summary>フォーカス色の設定値</summary>
    Dim _focusedForeColor As Color
    ''' <summary>背景色のフォーカス色の設定値</summary>
    Dim _focusedBackColor As Color
#End Region
#Region "private parameter:ShareParameter"
    ''' <summary>共有パラメーターとして扱う場合 True</summary>
    Private _isShared As Boolean
    ''' <summary>共有パラメータのキー</summary>
    Private _sharedParameterKey As String
    ''' <summary>共有パラメーターの消去タイミング</summary>
    ''' <remarks></remarks>
    Private _sharedParameterClearTiming As Enums.SharedParameterClearTiming
#End Region
#Region "private parameter:Output Settings"
    ''' <summary>出力日付パターン（日付関数用）</summary>
    ''' <remarks></remarks>
    Private _outputPattern As Enums.DatePattern
    ''' <summary>出力日付区切り文字（日付関数用）</summary>
    ''' <remarks></remarks>
    Private _outputSeparator As Enums.DateSeparator
#End Region
#Region "private parameter:Operation settings"
    ''' <summary>日付入力タイプ</summary>
    ''' <remarks></remarks>
    Private _dateInputType As Enums.DateInputType
#End Region
#Region "private parameter:additional settings"
    ''' <summary>確定状態でF2キーを押下しても値変更を許可するか</summary>
    ''' <remarks></remarks>
    Private _isEditOnF2 As Boolean
#End Region
#Region "private parameter:OCR reader"
    ''' <summary>西暦下2桁以降を読み取るか</summary>
    ''' <remarks></remarks>
    Private _annoDominiDigit As Enums.OcrDateScanAnnoDominiDigit
    ''' <summary>月・日の左詰め位置の「0」印字有無</summary>
    ''' <remarks></remarks>
    Private _dateNotation As Enums.OcrDateScanNotation
    ''' <summary>月・日を1桁読み取りするか</summary>
    ''' <remarks></remarks>
    Private _isScanSingleDigitMonthAndDay As Boolean
#End Region
    ''' <summary>警告表示中か否か</summary>
    Private _warningDisplay As Boolean
    ''' <summary>キー入力用IMEフラグ</summary>
    Private _currentImeSetting As UInteger
    ''' <summary>リーダー読取完了後のフォーカス遷移実行中（フォーカス遷移中）か否か</summary>
    Private _controlledFocus As Boolean

#Region "property"
    ''' <summary>タブ遷移の対象とするか</summary>
    Public Shadows Property TabStop As Boolean Implements ICollationTarget.TabStop
        Get
            Return MyBase.TabStop
        End Get
        Set(value As Boolean)
            MyBase.TabStop = value
        End Set
    End Property

    ''' <summary>タブインデックス</summary>
    Public Shadows Property TabIndex As Integer Implements IBtInputControl.TabIndex
        Get
            Return MyBase.TabIndex
        End Get
        Set(value As Integer)
            MyBase.TabIndex = value
        End Set
    End Property

    ''' <summary>表示状態</summary>
    Public Shadows Property Visible As Boolean Implements IBtInputControl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    ''' <summary>タブ遷移時のフォーカス取得に関する制御が完了済みか</summary>
    Public Property IsPartOfControl As Boolean Implements IBtInputControl.IsPartOfControl
        Get
            Return _isPartOfControl
        End Get
        Set(value As Boolean)
            _isPartOfControl = value
        End Set
    End Property

    ''' <summary>表示中の日付</summary>
    Public ReadOnly Property DisplayDate As DateTime
        Get
            ' Parses the current text. If it cannot be read as a date, StringToDate falls back to
            ' today's date, so this property always returns a date and never fails.
            Dim displayedDate As DateTime = StringToDate(Text)
            ErrorManager.GetError()
            Return displayedDate
        End Get
    End Property

    ''' <summary>表示テキスト</summary>
    ''' <remarks>日付として解釈できた場合のみ確定日付を更新する</remarks>
    Public Shadows Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            Dim isSuccess As Boolean
            ' The setter never writes value to the base text itself. Only a parsable value changes
            ' _fixedDate, and SetDateText then shows _fixedDate in the output format, so text that
            ' cannot be parsed is never displayed.
            Dim convertedDate As DateTime = StringToDate(value)
            isSuccess = ErrorManager.GetError() = Nothing
            If isSuccess Then
                ' Clamps to MIN_DATE..MAX_DATE so arrow stepping and range checks always start
                ' from an in-range date.
                _fixedDate = DateUtility.RoundDate(convertedDate, MIN_DATE, MAX_DATE)
            End If
            ' Runs even when parsing failed, so the display is rebuilt from whichever _fixedDate
            ' is current.
            SetDateText()
        End Set
    End Property

    ''' <summary>文字列色</summary>
    Public Overrides Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As Color)
            MyBase.ForeColor = value
            ' Keeps the unfocused color so LostFocus can restore it after GotFocus switches the
            ' base color to the focused color.
            _foreColor = value
        End Set
    End Property

    ''' <summary>背景色</summary>
    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            MyBase.BackColor = value
            _backColor = value
        End Set
    End Property

    ''' <summary>フォーカス時の文字列色</summary>
    Public Property FocusedForeColor As Color
        Get
            Return _focusedForeColor
        End Get
        Set(value As Color)
            ' Applied only in GotFocus, so a change made while the box already has focus shows on
            ' the next focus.
            _focusedForeColor = value
        End Set
    End Property

    ''' <summary>フォーカス時の背景色</summary>
    Public Property FocusedBackColor As Color
        Get
            Return _focusedBackColor
        End Get
        Set(value As Color)
            _focusedBackColor = value
        End Set
    End Property

    ''' <summary>文字列の配置</summary>
    Public Property Alignment As StringAlignment
        Get
            Return LayoutUtility.HorizontalAlignmentToStringAlignment(TextAlign)
        End Get
        Set(value As StringAlignment)
            TextAlign = LayoutUtility.StringAlignmentToHorizontalAlignment(value)
        End Set
    End Property

    ''' <summary>枠線の種類</summary>
    Public Shadows Property BorderStyle As BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(value As BorderStyle)
            MyBase.BorderStyle = value
        End Set
    End Property

    ''' <summary>フォント</summary>
    ''' <remarks>フォントに合わせて高さを調整する</remarks>
    Public Overrides Property Font As Font
        Get
            Return MyBase.Font
        End Get
        Set(value As Font)
            ' On Windows CE the font is rebuilt through LayoutUtility.CreateFont from its name,
            ' size and style; other platforms use the passed font as is.
            If Environment.OSVersion.Platform = PlatformID.WinCE Then
                MyBase.Font = LayoutUtility.CreateFont(value.Name, value.Size, value.Style)
            Else
                MyBase.Font = value
            End If
            ' The height always follows the new font, so a Size set before Font is overridden
            ' here; the width is kept.
            Me.Size = New Size(Me.Size.Width, LayoutUtility.CalculateMargin(value))
        End Set
    End Property

    ''' <summary>サイズ</summary>
    Public Shadows Property Size As Size
        Get
            Return MyBase.Size
        End Get
        Set(value As Size)
            MyBase.Size = value
        End Set
    End Property

    ''' <summary>配置座標</summary>
    Public Shadows Property Location As Point
        Get
            Return MyBase.Location
        End Get
        Set(value As Point)
            MyBase.Location = value
        End Set
    End Property

    ''' <summary>共有パラメーターとして扱うか</summary>
    Public Property IsShared As Boolean Implements ISharedParameterInputTool.IsShared
        Get
            Return _isShared
        End Get
        Set(value As Boolean)
            _isShared = value
        End Set
    End Property

    ''' <summary>共有パラメータのキー</summary>
    Public Property SharedParameterKey As String Implements ISharedParameterInputTool.SharedParameterKey
        Get
            Return _sharedParameterKey
        End Get
        Set(value As String)
            _sharedParameterKey = value
        End Set
    End Property

    ''' <summary>共有パラメーターの消去タイミング</summary>
    Public Property SharedParameterClearTiming As Enums.SharedParameterClearTiming Implements ISharedParameterInputTool.SharedParameterClearTiming
        Get
            Return _sharedParameterClearTiming
        End Get
        Set(value As Enums.SharedParameterClearTiming)
            _sharedParameterClearTiming = value
        End Set
    End Property

    ''' <summary>出力日付パターン</summary>
    Public Property OutputPattern As Enums.DatePattern
        Get
            Return _outputPattern
        End Get
        Set(value As Enums.DatePattern)
            _outputPattern = value
            ' Re-renders the text immediately, so the display switches to the new pattern without
            ' a new commit.
            SetDateText()
        End Set
    End Property

    ''' <summary>出力日付区切り文字</summary>
    Public Property OutputSeparator As Enums.DateSeparator
        Get
            Return _outputSeparator
        End Get
        Set(value As Enums.DateSeparator)
            _outputSeparator = value
            ' Same immediate re-render as OutputPattern, using the new separator.
            SetDateText()
        End Set
    End Property

    ''' <summary>日付入力タイプ</summary>
    Public Property DateInputType As Enums.DateInputType
        Get
            Return _dateInputType
        End Get
        Set(value As Enums.DateInputType)
            _dateInputType = value
        End Set
    End Property

    ''' <summary>確定状態でF2キーを押下しても値変更を許可するか</summary>
    Public Property IsEditOnF2 As Boolean
        Get
            Return _isEditOnF2
        End Get
        Set(value As Boolean)
            _isEditOnF2 = value
        End Set
    End Property

    ''' <summary>西暦下2桁以降を読み取るか</summary>
    Public Property AnnoDominiDigit As Enums.OcrDateScanAnnoDominiDigit
        Get
            Return _annoDominiDigit
        End Get
        Set(value As Enums.OcrDateScanAnnoDominiDigit)
            _annoDominiDigit = value
        End Set
    End Property

    ''' <summary>月・日の左詰め位置の「0」印字有無</summary>
    Public Property DateNotation As Enums.OcrDateScanNotation
        Get
            Return _dateNotation
        End Get
        Set(value As Enums.OcrDateScanNotation)
            _dateNotation = value
        End Set
    End Property

    ''' <summary>月・日を1桁読み取りするか</summary>
    Public Property IsScanSingleDigitMonthAndDay As Boolean
        Get
            Return _isScanSingleDigitMonthAndDay
        End Get
        Set(value As Boolean)
            _isScanSingleDigitMonthAndDay = value
        End Set
    End Property

    ''' <summary>ログ上の入力コントロール種別</summary>
    Public ReadOnly Property LogEditType(index As Integer) As Enums.InputControl Implements ILogItemControl.LogEditType
        Get
            Return Enums.InputControl.DateBox
        End Get
    End Property

    ''' <summary>小数点以下桁数</summary>
    Public ReadOnly Property DecimalPlaces(index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            Return 0
        End Get
    End Property

    ''' <summary>二重読取チェックを行うか</summary>
    Public ReadOnly Property CheckDuplicateReading(index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            Return False
        End Get
    End Property

    ''' <summary>同一のログ項目であるか</summary>
    Public ReadOnly Property IsSameLogItem(index As Integer, targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get
            ' Reference equality: a date box matches only itself, whatever index is passed.
            Return Me Is targetLogItemControl
        End Get
    End Property

    ''' <summary>リーダー読取完了後のフォーカス遷移実行中か</summary>
    Public Property ControlledFocus As Boolean
        Get
            Return _controlledFocus
        End Get
        Set(value As Boolean)
            _controlledFocus = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' 入力確定されたときに発生するイベント
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DataInput As EventHandler(Of DataInputEventArgs) Implements ICollationTarget.DataInput
    ''' <summary>
    ''' フォーカス移動が要求された際に発生するイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' Executedをイベントハンドラ内でTrueに設定することで基本遷移処理をキャンセル出来る
    ''' </remarks>
    Public Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs) Implements IFocusTransitionTarget.FocusTransitionRequested, ICollationTarget.FocusTransitionRequested
    ''' <summary>
    ''' 照合値の件数が更新された際に発生する
    ''' </summary>
    ''' <remarks>
    ''' 追加・削除・クリア時に発生する。
    ''' </remarks>
    Public Event ComparisonValueCountUpdated As EventHandler Implements ICollationTarget.ComparisonValueCountUpdated
    ''' <summary>
    ''' 照合値総数が初期化された際に発生する
    ''' </summary>
    Private Event CollationCountInitialized As EventHandler Implements ICollationTarget.CollationCountInitialized
    ''' <summary>日付入力ボックスのコンストラクタ</summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' 既定値の設定
        _isPartOfControl = False
        ' _fixedDate is initialised to today (through GetToday), and SetDateText at the end
        ' renders it once all format fields are set.
        _fixedDate = GetToday()
        _keyOperationType = Enums.KeyOperationType.TabTransition
        _collationValues = Nothing
        _foreColor = DEFAULT_FORE_COLOR
        _backColor = DEFAULT_BACK_COLOR

        _focusedForeColor = DEFAULT_FORE_COLOR_ON_FOCUS
        _focusedBackColor = DEFAULT_BACK_COLOR_ON_FOCUS

        ' 共有パラメーターに関するメンバー
        _isShared = False
        _sharedParameterClearTiming = Enums.SharedParameterClearTiming.None
        ' 出力設定関連
        _outputPattern = Enums.DatePattern.YYYYMMDD
        _outputSeparator = Enums.DateSeparator.Slash
        ' 動作設定
        _dateInputType = Enums.DateInputType.NumericKeypad
        _isEditOnF2 = False
        ' OCR読取設定関連
        _annoDominiDigit = Enums.OcrDateScanAnnoDominiDigit.DoubleOrFourDigits
        _dateNotation = Enums.OcrDateScanNotation.DateExistOrNotExist
        _isScanSingleDigitMonthAndDay = True

        ' フォーカス制御無効化
        _warningDisplay = False
        _controlledFocus = False

        Me.Multiline = True
        Me.WordWrap = False
        ' 全て既定値を設定した後に呼び出し
        SetDateText()
    End Sub

    ''' <summary>コントロールをリセットする</summary>
    ''' <remarks></remarks>
    Public Sub Reset() Implements IBtInputControl.Reset
        ' Forces tab-transition mode with isInputCheckOk True, so ChangeMode does not rewrite the
        ' text before the value below replaces it.
        Try
            ' タブ遷移か編集にかかわらず、タブ遷移に移る
            ChangeMode(Enums.KeyOperationType.TabTransition, True)
            ' Non-shared boxes go back to today; shared boxes reload their stored parameter, which
            ' itself falls back to today when missing or invalid.
            If Not _isShared Then
                ' 非共有要素の場合は既定値に戻す
                Text = DateUtility.FormatDate(GetToday(), _outputPattern, _outputSeparator)
            Else
                ' 共有要素の場合は共有パラメーターを反映
                RestoreSharedParameter()
            End If
        Finally
            ' Raised in Finally, so listeners learn of the reset even if restoring the value
            ' throws.
            RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
            ' CollationCountInitializedイベントの代理として発行する
            RaiseEvent CollationCountInitialized(Me, EventArgs.Empty)
        End Try
    End Sub
    ''' <summary>共有パラメーターを処理に反映する</summary>
    ''' <remarks></remarks>
    Public Sub RestoreSharedParameter() Implements ISharedParameterInputTool.RestoreSharedParameter
        ' Does nothing for non-shared boxes, so it is safe to call on any box.
        If Not _isShared Then
            Return
        End If
        If Not SharedParameterUtility.IsExistKey(_sharedParameterKey) Then
            ' 値が設定されていない場合、通常のリセットと同じ動作にする
            Text = DateUtility.FormatDate(GetToday(), _outputPattern, _outputSeparator)
            Return
        End If
        ' The stored string is parsed and reformatted in the current output format before use, so
        ' a value saved under another separator is still accepted when StringToDate can read it.
        Dim param As String = SharedParameterUtility.GetSharedParameter(_sharedParameterKey)
        Dim receiveDate As DateTime = StringToDate(param)
        Dim formatedParam As String = DateUtility.FormatDate(receiveDate, _outputPattern, _outputSeparator)
        Dim err As String = ErrorManager.GetError()
        ' Accepted only when it formats to a non-empty string, parsing raised no error and the
        ' date lies within MIN_DATE..MAX_DATE; otherwise the fallback below shows today.
        If Not String.IsNullOrEmpty(formatedParam) _
            AndAlso (err = Nothing _
                     AndAlso IsInRange(DateUtility.ToDate(formatedParam, _outputPattern, _outputSeparator))) Then
            Text = formatedParam
            Return
        End If
        ' Reached when the stored value is empty, unparsable or out of range.
        Text = DateUtility.FormatDate(GetToday(), _outputPattern, _outputSeparator)
    End Sub
    ''' <summary>制御名をDBに登録する際の制御名を返す</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetControlName(index As Integer) As String Implements ILogItemControl.GetControlName
        Return Name
    End Function

    ''' <summary>DBに登録するFieldTypeを返す</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLogTableFieldType(index As Integer) As Enums.SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType
        ' Dates are logged as text, which matches the formatted string GetLogData returns.
        Return Enums.SqLiteFieldType.Text
    End Function

    ''' <summary>ログアイテムとして取得すべき内容を返す</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLogData(index As Integer) As String Implements ILogItemControl.GetLogData
        ' The log always uses the common date format, whatever the output pattern. Text that does
        ' not parse logs today, and DisplayDate leaves no conversion error behind.
        Return DateUtility.FormatCommonDate(DisplayDate)
    End Function
    ''' <summary>
    ''' コントロールに設定されている値をチェックし、不正な状態であれば値を矯正する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckAndFixDisplayText() As Boolean
        ' Fails without touching the text, so callers decide the fallback (today in edit mode, or
        ' a revert in ChangeMode).
        If Not CheckValidInput(Text) Then
            Return False
        End If
        ' Writes the base text directly, adding the output separator; for example, digits typed
        ' without separators in edit mode come back in the separated display form.
        MyBase.Text = DateUtility.FormatDate(StringToDate(Text), _outputPattern, _outputSeparator)
        Return True
    End Function
    ''' <summary>入力内容が正しい状態であるかをチェックする</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckValidInput(checkTarget As String, Optional index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput
        ' 日付として解釈する
        Dim dateData As DateTime = StringToDate(Text)
        ' Parses the box's current Text, not checkTarget; a parse error or an out-of-range date
        ' both make the input invalid.
        Dim err As String = ErrorManager.GetError()
        If err <> Nothing Then
            Return False
        End If
        ' 範囲を外れた値が設定されている
        If Not IsInRange(dateData) Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>与えられた日付が範囲内に含まれているか</summary>
    ''' <param name="dateData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsInRange(dateData As DateTime) As Boolean
        ' Fails only when Compare reports a negative result, so dates equal to MIN_DATE or
        ' MAX_DATE are in range.
        If DateUtility.Compare(dateData, MIN_DATE, True) < 0 OrElse
                DateUtility.Compare(MAX_DATE, dateData, True) < 0 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>現在セットされた日付に応じた文字列を表示テキストにセットする</summary>
    Private Sub SetDateText()
        ' Formats the committed date. The base text is written only when it differs and
        ' ErrorManager reports no pending error, which avoids redundant TextChanged updates.
        Dim formattedDate As String = DateUtility.FormatDate(_fixedDate, _outputPattern, _outputSeparator)
        If (formattedDate <> MyBase.Text) And (ErrorManager.GetError() = Nothing) Then
            MyBase.Text = formattedDate
        End If
    End Sub

    ''' <summary>エラーが発生しているか</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function OccuredError() As Boolean
        ' Reads the pending error; if there is one, it shows it through ShowMessageBox, which also
        ' restores mode and IME afterwards.
        Dim err As String = ErrorManager.GetError()
        If err = Nothing Then
            Return False
        Else
            ShowMessageBox(err)
            Return True
        End If
    End Function
    ''' <summary>OCR設定を行う</summary>
    ''' <remarks></remarks>
    Private Sub SetOcrSettings()
        ' Applies the OCR settings one at a time and stops at the first failure after showing its
        ' error, so later settings and the final enable are skipped and OCR stays off.
        OcrSettings.SetOcrPattern(Enums.OcrPatternType.DateMode)
        If OccuredError() Then
            Return
        End If
        OcrSettings.SetOcrDigitAdType(AnnoDominiDigit)
        If OccuredError() Then
            Return
        End If
        OcrSettings.SetOcrDayExistType(DateNotation)
        If OccuredError() Then
            Return
        End If
        OcrSettings.SetOcrReadOneDegitMonthAndDay(IsScanSingleDigitMonthAndDay)
        If OccuredError() Then
            Return
        End If
        ' The output pattern and separator are fixed constants rather than the box's own settings,
        ' because OnScanned parses the scan data only as YYYYMMDD without separators.
        OcrSettings.SetOcrOutputDatePattern(OCR_OUTPUT_DATE_FORMAT)
        If OccuredError() Then
            Return
        End If
        OcrSettings.SetOcrOutputDateSeparator(OCR_OUTPUT_DATE_SEPARATOR)
        If OccuredError() Then
            Return
        End If
        OcrSettings.SetOcrEnable(Enums.OcrEnableType.OnlyOcr)
        If OccuredError() Then
            Return
        End If
    End Sub
    ''' <summary>OCR設定を元に戻す</summary>
    ''' <remarks></remarks>
    Private Sub ResetOcrSettings()
        ' Reloads the OCR configuration from the device file when it exists, undoing
        ' SetOcrSettings when focus leaves; when the file is absent the date-mode settings stay in
        ' effect.
        If Not IO.File.Exists("\FlashDisk\Windows\OCRSetting.ini") Then
            Return
        End If
        OcrSettings.LoadConfigFile("\FlashDisk\Windows\OCRSetting.ini")
        If OccuredError() Then
            Return
        End If
        Return
    End Sub
    ''' <summary>日付入力ボックスのモード（タブ遷移/編集）を切り替える</summary>
    ''' <param name="keyOperationType">操作モード</param>
    ''' <param name="isInputCheckOk"></param>
    ''' <remarks></remarks>
    Private Sub ChangeMode(keyOperationType As Enums.KeyOperationType, isInputCheckOk As Boolean, Optional isDirectInput As Boolean = False)
        ' Edit mode prepares the text and selection for input; any other mode reverts the text
        ' when the check failed and hides the caret.
        If keyOperationType = Enums.KeyOperationType.EditMode Then
            ' 編集モードならテキスト全選択
            If Not isDirectInput Then
                ConvertEditFormat()
            End If
            ' Arrow-key modes step from _fixedDate, so it is reloaded from the visible text before
            ' editing; a parse failure yields today here.
            If IsInputArrowKey() Then
                _fixedDate = StringToDate(Text)
                ErrorManager.GetError()
            End If
            ' With everything selected, the first typed digit replaces the whole text.
            Me.SelectAll()
            ' 一定回数キャレットの表示を試行する
            For tries As Integer = 1 To SHOW_CARET_RETRY_MAX
                ' Stops at the first success; if all SHOW_CARET_RETRY_MAX attempts fail, editing
                ' goes on without a visible caret and no error is raised.
                If NativeMethods.ShowCaret(Me.Handle) Then
                    Exit For
                End If
            Next
        Else
            ' タブ遷移モードなら入力値をリセットし、選択を解除
            If Not isInputCheckOk Then
                ' An invalid edit is discarded by showing the last committed date again.
                MyBase.Text = DateUtility.FormatDate(_fixedDate, _outputPattern, _outputSeparator)
            End If
            NativeMethods.HideCaret(Me.Handle)
            Me.SelectionLength = 0
        End If
        ' The mode must be stored before DrawFocusFrame, which reads it to decide whether to hide
        ' the frame.
        _keyOperationType = keyOperationType
        DrawFocusFrame()
    End Sub
    ''' <summary>編集モードに遷移する際の編集用フォーマットに切り替える</summary>
    Private Sub ConvertEditFormat()
        ' Arrow-key modes keep the separated display text; only keypad modes strip separators so
        ' digits can be typed straight through.
        If IsInputArrowKey() Then
            Return
        End If
        Dim convertedDate As DateTime = StringToDate(Text)
        ErrorManager.GetError()
        ' A parse failure here leaves today's date without separators as the starting edit text.
        MyBase.Text = DateUtility.FormatDate(convertedDate, _outputPattern, Enums.DateSeparator.None)
    End Sub
    ''' <summary>文字列をDate型に変換</summary>
    ''' <param name="dateText">変換対象文字列</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function StringToDate(dateText As String) As DateTime
        ' The first attempt uses the configured separator; if that fails, the second reads the
        ' same pattern without separators, so both display text and raw keypad digits parse.
        Dim result1 As DateTime = DateUtility.ToDate(dateText, _outputPattern, _outputSeparator)
        If ErrorManager.GetError() = Nothing Then
            Return result1
        End If
        Dim result2 = DateUtility.ToDate(dateText, _outputPattern, Enums.DateSeparator.None)
        If ErrorManager.GetError() = Nothing Then
            Return result2
        End If
        ' Both attempts failed: a single conversion error is set, and today (not the range-clamped
        ' GetToday) is returned so callers always get a date.
        ErrorManager.SetError("日付への変換に失敗しました。")
        Return Today
    End Function

    ''' <summary>共有パラメーターへの登録を行う</summary>
    ''' <remarks></remarks>
    Public Sub RegisterSharedParameter() Implements ISharedParameterInputTool.RegisterSharedParameter
        ' Only shared boxes register; the current text is stored as both arguments.
        If Not _isShared Then
            Return
        End If
        SharedParameterUtility.UpdateSharedParameter(_sharedParameterKey, Text, Text)
        If ErrorManager.GetError() <> Nothing Then
            ShowMessageBox("共有パラメーターの更新に失敗しました。")
        End If
    End Sub

    ''' <summary>データ入力イベントを発生させる</summary>
    ''' <remarks></remarks>
    Private Function EnterData() As Boolean
        ' 共有パラメーターにデータ入力
        RegisterSharedParameter()
        ' The shared parameter is stored before DataInput is raised, so handlers see the shared
        ' value already updated.
        Dim args As New DataInputEventArgs
        RaiseEvent DataInput(Me, args)
        ' Callers move focus only when a handler leaves Result True; False keeps focus on this
        ' box.
        Return args.Result
    End Function

    ''' <summary>イレギュラーなフォーカス遷移を実行</summary>
    Private Function ExecuteIrregularFocusTransition() As Boolean
        ' Subscribers can take over the move by setting Executed; when none do, TransitFocus falls
        ' back to the default next-control move.
        Dim args As New FocusCancelEventArgs
        RaiseEvent FocusTransitionRequested(Me, args)
        Return args.Executed
    End Function

#Region "MessageBox"
    ''' <summary>
    ''' MessageBox表示処理
    ''' </summary>
    ''' <param name="message"></param>
    ''' <remarks></remarks>
    Private Sub ShowMessageBox(message As String)
        ShowMessageBox(message, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
    End Sub
    ''' <summary>MessageBoxの表示前後に座標取得・復元処理を行う</summary>
    ''' <param name="message">表示するメッセージ</param>
    ''' <param name="title">タイトル</param>
    ''' <param name="buttonType">ボタン種別</param>
    ''' <param name="icon">アイコン種別</param>
    ''' <param name="defaultButton">デフォルトフォーカス</param>
    ''' <returns>押下されたボタン種別</returns>
    ''' <remarks>
    ''' WindowsCE.Forms.MessageBoxはFormModalであるため、別プロセスから強制終了・OKとみなされる入力が行われない限りは
    ''' ユーザー入力があるまでメソッドが終了しない資質を持っている。このため、MessageBox表示処理を行う前に現在入力されているモードや
    ''' キー設定及び配置座標を退避して置く必要がある。またOCRはMessageBox表示が要求された時点でトラップされるため、内部処理や直接入力処理を
    ''' 受け付けなくなってしまうため、MessageBox表示時点で行われるOCR読み取りイベントに対するトラップを一時的に解除する必要が発生する。
    ''' </remarks>
    Private Sub ShowMessageBox(message As String, title As String, buttonType As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton)
        ' 警告表示を行っている状態とする
        _warningDisplay = True
        ' _warningDisplay stays True while the modal box is up, so the LostFocus it may trigger
        ' skips its teardown; mode and IME are saved to be restored afterwards.
        Dim savedMode As Enums.KeyOperationType = _keyOperationType
        Dim savedIme As UInteger = _currentImeSetting
        ' 必要な情報を退避した後にMessageBoxを表示する
        MessageUtility.ShowMessage(message, title, buttonType, icon, defaultButton)
        ' MessageBox終了後、モードの復元処理を行う
        ChangeMode(savedMode, True)
        ' Restores the IME mode saved before the dialog; SetKeyCharacter records it again only if
        ' the native call succeeds.
        SetKeyCharacter(savedIme)
        ' 警告表示終了を通知する
        _warningDisplay = False
    End Sub
#End Region

#Region "key event"
    ''' <summary>編集モード時の方向キーの押下に伴う動作</summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub KeyDownArrowKeyInEditMode(e As KeyEventArgs)
        ' Arrow-key edit mode changes the date by steps from _fixedDate rather than by typing,
        ' since GotFocus makes the box read-only in these modes.
        If Not e.Handled Then
            ' 日付を加算または減算する
            Dim addedDate As New DateTime
            ' addedDate starts as the default DateTime, which equals Nothing, so any key not
            ' listed below leaves it unset and exits at the check further down.
            Select Case e.KeyCode
                Case Keys.Up
                    ' 上矢印キー : 1日減算
                    addedDate = _fixedDate.AddDays(-1)
                    e.Handled = True
                Case Keys.Down
                    ' 下矢印キー : 1日加算
                    addedDate = _fixedDate.AddDays(1)
                    e.Handled = True
                ' AddMonths keeps the day when it can and clamps it otherwise, so the 31st plus
                ' one month lands on the last day of a shorter month.
                Case Keys.Right
                    ' 右矢印キー : 1月加算
                    addedDate = _fixedDate.AddMonths(1)
                    e.Handled = True
                Case Keys.Left
                    ' 左矢印キー : 1月減算
                    addedDate = _fixedDate.AddMonths(-1)
                    e.Handled = True
                ' Enter commits _fixedDate as it stands. addedDate stays unset, so the step code
                ' below returns after the commit.
                Case Keys.Enter
                    e.Handled = True
                    ChangeMode(Enums.KeyOperationType.TabTransition, True)
                    If Not EnterData() Then
                        Return
                    End If
                    TransitFocus()
            End Select
            ' 日付が算出されていない場合は何もしない
            If addedDate = Nothing Then
                Return
            End If
            ' Clamping keeps repeated stepping from going past MIN_DATE or MAX_DATE. SelectAll
            ' then keeps the whole date highlighted after each step.
            _fixedDate = DateUtility.RoundDate(addedDate, MIN_DATE, MAX_DATE)
            SetDateText()
            Me.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' テンキーイベント 編集モード
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub KeyDownNumericKeypadInEditMode(e As KeyEventArgs)
        ' Keypad edit mode: digits go to the text box as normal, and only Up, Down, Enter and the
        ' function keys are intercepted here.
        If e.Handled Then
            Return
        End If
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                MovePreviousControl()
                Return
            Case Keys.Down
                e.Handled = True
                MoveNextControl()
                Return
            Case Keys.Enter
                e.Handled = True
                ' An invalid entry is replaced by today without separators and selected, so the
                ' user can retype at once; the box stays in edit mode.
                If Not CheckAndFixDisplayText() Then
                    MyBase.Text = DateUtility.FormatDate(Today, _outputPattern, Enums.DateSeparator.None)
                    Me.SelectAll()
                    Return
                End If
                ' Reformats with the separator and then stores the same parsed date, so the
                ' display and _fixedDate agree before DataInput.
                MyBase.Text = DateUtility.FormatDate(StringToDate(Text), _outputPattern, _outputSeparator)
                _fixedDate = StringToDate(Text)
                If Not EnterData() Then
                    Return
                End If
                TransitFocus()
                Return
            ' F1, F3 and F4 are left unhandled and ignored here.
            Case Keys.F1, Keys.F3, Keys.F4
                Return
            Case Keys.F2
                If Not IsEditOnF2 Then
                    Return
                End If
                ' F2 returns to tab-transition mode only when IsEditOnF2 allows it; isInputCheckOk
                ' is True, so the text typed so far is kept and not reverted.
                ChangeMode(Enums.KeyOperationType.TabTransition, True, True)
            Case Else
                ' nop
        End Select
    End Sub

    ''' <summary>タブ遷移モード時 方向キーイベント</summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub KeyDownArrowKeyInTabtransition(e As KeyEventArgs)
        ' In tab-transition mode with arrow-key input, arrows only move focus; Enter starts
        ' editing, and every other key is marked handled so it cannot alter the text.
        Select Case e.KeyCode
            Case Keys.Left, Keys.Up
                e.Handled = True
                MovePreviousControl()
            Case Keys.Right, Keys.Down
                e.Handled = True
                MoveNextControl()
            Case Keys.Enter
                If _keyOperationType = Enums.KeyOperationType.TabTransition Then
                    e.Handled = True
                    ChangeMode(Enums.KeyOperationType.EditMode, True)
                End If
            Case Else
                ' 該当するものは全て
                If _keyOperationType = Enums.KeyOperationType.TabTransition Then
                    e.Handled = True
                End If
        End Select
    End Sub

    ''' <summary>タブ遷移 テンキーイベント</summary>
    ''' <param name="e"></param>
    ''' <remarks>誤入力がわかっているため、「確定」にはEnterのみ</remarks>
    Private Sub KeyDownNumericKeypadInTabtransition(e As KeyEventArgs)
        ' Tab-transition mode with keypad input: arrows move focus, Enter validates and commits
        ' the shown date, and other keys start an edit.
        Select Case e.KeyCode
            Case Keys.Up, Keys.Left
                e.Handled = True
                MovePreviousControl()
            Case Keys.Down, Keys.Right
                e.Handled = True
                MoveNextControl()
            Case Keys.Enter
                ' An invalid entry shows today and goes into edit mode; ChangeMode then strips the
                ' separators for retyping.
                If Not CheckAndFixDisplayText() Then
                    MyBase.Text = DateUtility.FormatDate(Today, _outputPattern, _outputSeparator)
                    ChangeMode(Enums.KeyOperationType.EditMode, True)
                    Return
                End If
                ' The text was already reformatted by CheckAndFixDisplayText, so parsing it gives
                ' the date to commit.
                _fixedDate = StringToDate(Text)

                If Not EnterData() Then
                    Return
                End If
                TransitFocus()
            Case Keys.F1, Keys.F3, Keys.F4
                Return
            Case Keys.F2
                If Not IsEditOnF2 Then
                    Return
                End If
                ChangeMode(Enums.KeyOperationType.EditMode, True)
            ' The key is left unhandled. After ChangeMode selects all text, the base TextBox
            ' receives the key and it replaces the selection as the first typed character.
            Case Else
                If _keyOperationType = Enums.KeyOperationType.EditMode Then
                    Return
                End If
                ' テンキーの入力で編集モードに遷移
                ChangeMode(Enums.KeyOperationType.EditMode, True, True)
        End Select
    End Sub
#End Region

#Region "collation target"
    ''' <summary>
    ''' Returns the parsed date as a boxed DateTime; unparsable text yields today.
    ''' </summary>
    Public Function GetCollationValue(index As Integer) As Object Implements ICollationTarget.GetCollationValue
        Return StringToDate(Text)
    End Function

    ''' <summary>
    ''' Returns Nothing until the first AddCollationValue and after ClearCollationValue.
    ''' </summary>
    Public Function GetAllCollationValues(index As Integer) As System.Collections.Generic.List(Of Object) Implements ICollationTarget.GetAllCollationValues
        Return _collationValues
    End Function

    ''' <summary>
    ''' Creates the list on first use and appends the current date, then notifies listeners of the
    ''' new count.
    ''' </summary>
    Public Sub AddCollationValue() Implements ICollationTarget.AddCollationValue
        If IsNothing(_collationValues) Then
            _collationValues = New Generic.List(Of Object)()
        End If
        _collationValues.Add(GetCollationValue(0))
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    Public Sub RemoveCollationValue(rowIndex As Integer) Implements ICollationTarget.RemoveCollationValue
        If IsNothing(_collationValues) Then
            Return
        End If
        ' Out-of-range rows are ignored with no event. For example, with 3 values, rowIndex 3
        ' returns and rowIndex 2 removes the last value.
        If _collationValues.Count <= rowIndex Then
            Return
        End If
        _collationValues.RemoveAt(rowIndex)
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Drops the list itself instead of emptying it, so GetAllCollationValues returns Nothing
    ''' afterwards.
    ''' </summary>
    Public Sub ClearCollationValue() Implements ICollationTarget.ClearCollationValue
        _collationValues = Nothing
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    Public Function GetCollationInputControl(index As Integer) As Control Implements ICollationTarget.GetCollationInputControl
        Return Me
    End Function
#End Region

#Region "search view display target"
    ''' <summary>検索結果をForm上で表示する実装は行わない、文字列として表示するのみ</summary>
    Public Sub SetSearchResult(searchResult As DataTable, columnIndex As Integer) Implements ISearchViewDisplayControl.SetSearchResult
        Dim value As String
        If searchResult Is Nothing Then
            Return
        End If
        ' 検索結果が取得できない場合、無処理とする
        If searchResult.Rows.Count <= 0 Then
            Return
        End If
        ' 結果以外のカラムのない場合、無処理とする
        If searchResult.Columns.Count <= 0 Then
            Return
        End If
        ' Only the first cell of the first row is used.
        value = CStr(searchResult.Rows(0)(0))
        Dim err As String
        ' GetSearchResultDate sets an error for unparsable or out-of-range values, which the
        ' branch below turns into today plus a message.
        Dim convertedDate As DateTime = GetSearchResultDate(value)
        err = ErrorManager.GetError()
        If err <> Nothing Then
            MyBase.Text = DateUtility.FormatDate(Today, _outputPattern, _outputSeparator)
            MessageUtility.ShowMessage(err)
            Return
        End If
        ' Written to the base text directly, so _fixedDate is not changed by a search result; the
        ' displayed date is also added as a collation value.
        MyBase.Text = DateUtility.FormatDate(convertedDate, _outputPattern, _outputSeparator)
        AddCollationValue()
    End Sub

    Private Function GetSearchResultDate(resultString As String) As DateTime
        ' Tries the fixed YYYYMMDD form with slashes first, then the box's own pattern through
        ' StringToDate.
        Dim searchResultDate As DateTime = DateUtility.ToDate(resultString, Enums.DatePattern.YYYYMMDD, Enums.DateSeparator.Slash)
        If ErrorManager.GetError() <> Nothing Then
            searchResultDate = StringToDate(resultString)
            If ErrorManager.GetError() <> Nothing Then
                ErrorManager.SetError("日付への変換に失敗しました。")
                Return DateTime.MinValue
            End If
        End If
        ' Parsable but out-of-range dates are rejected with the same error, and MinValue is
        ' returned as the failure value.
        If Not IsInRange(searchResultDate) Then
            ErrorManager.SetError("日付への変換に失敗しました。")
            Return DateTime.MinValue
        End If
        Return searchResultDate
    End Function
#End Region
    ''' <summary>文字入力用IMEをセットする</summary>
    ''' <param name="mode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetKeyCharacter(mode As UInteger) As Integer
        ' _currentImeSetting is updated only on a zero result, so it always holds the last mode
        ' that was applied successfully; ShowMessageBox restores from it.
        Dim result As Integer = Bt.SysLib.Display.btSetKeyCharacter(mode)
        If result = 0 Then
            ' 正常に反映されたものは記録を行う
            _currentImeSetting = mode
        End If
        Return result
    End Function
    ''' <summary>フォーカスフレームの描画を行う</summary>
    ''' <remarks></remarks>
    Private Sub DrawFocusFrame()
        ' The frame is shown only in tab-transition mode while focused; edit mode and unfocused
        ' states both hide it.
        If _keyOperationType = Enums.KeyOperationType.EditMode Then
            ' 編集中はフォーカスフレームを描画しない
            FocusFrameUtility.HideFocusFrame(Me)
        ElseIf Me.Focused Then
            FocusFrameUtility.ShowFocusFrame(Me)
        Else
            FocusFrameUtility.HideFocusFrame(Me)
        End If
    End Sub
    ''' <summary>比較用の当日を返す</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetToday() As DateTime
        ' Clamps today into range, then formats and re-parses it with the current pattern, so the
        ' result is a date the current format can represent.
        Dim dateToday = DateUtility.RoundDate(Today, MIN_DATE, MAX_DATE)
        Dim dateTodayString = DateUtility.FormatDate(dateToday, _outputPattern, _outputSeparator)
        Return StringToDate(dateTodayString)
    End Function
    ''' <summary>入力モードがテンキーであるか</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsInputNumericKey() As Boolean
        ' True for the two keypad types; KeyDown sends every other type to the arrow-key handlers.
        If _dateInputType <> Enums.DateInputType.NumericKeypad AndAlso
                _dateInputType <> Enums.DateInputType.NumericKeypadAndRead Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>入力モードが方向キーであるか</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsInputArrowKey() As Boolean
        ' True for the two arrow-key types; these make the box read-only and step _fixedDate
        ' instead of typing.
        If _dateInputType <> Enums.DateInputType.ArrowKey AndAlso
                _dateInputType <> Enums.DateInputType.ArrowKeyAndRead Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>リーダーが有効にされる入力モードであるか</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsEnableReader() As Boolean
        ' True only for the two types ending in AndRead; these enable the scanner and OCR on focus
        ' and let OnScanned act.
        If _dateInputType <> Enums.DateInputType.ArrowKeyAndRead AndAlso
                _dateInputType <> Enums.DateInputType.NumericKeypadAndRead Then
            Return False
        End If
        Return True
    End Function
#Region "focus control"
    ''' <summary>次コントロールへの遷移を行う</summary>
    ''' <remarks></remarks>
    Private Sub TransitFocus()
        ' _controlledFocus is set before moving, so the LostFocus that follows disables the
        ' scanner instead of re-enabling it.
        _controlledFocus = True
        If Not ExecuteIrregularFocusTransition() Then
            FocusTransitionUtility.MoveNextControl(Me)
        End If
    End Sub
    ''' <summary>前コントロールへの遷移</summary>
    ''' <remarks></remarks>
    Private Sub MovePreviousControl()
        ' Also sets _controlledFocus, so arrow-driven moves are handled by LostFocus like commits.
        _controlledFocus = True
        FocusTransitionUtility.MovePreviousControl(Me)
    End Sub
    ''' <summary>次コントロールへの遷移</summary>
    ''' <remarks></remarks>
    Private Sub MoveNextControl()
        _controlledFocus = True
        FocusTransitionUtility.MoveNextControl(Me)
    End Sub
#End Region
    ''' <summary>キープレスイベント（SystemSound制御）</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BaseTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            ' エンターキーではビープ音を発生させない
            e.Handled = True
        End If
    End Sub

    ''' <summary>キーアップイベント（キー入力用IMEの設定復旧）</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BaseTextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp
        Select Case e.KeyCode
            ' CHAR_KEY switches the key input back to the alphanumeric IME when the OS language
            ' starts with "ja"; otherwise btGetKeyCharacter is called with the stored setting.
            Case CHAR_KEY
                If TerminalSetting.OS_LANGUAGE_NAME.StartsWith("ja", StringComparison.CurrentCultureIgnoreCase) Then
                    e.Handled = True
                    ' 入力用キーを半角テキスト入力用IMEに変更
                    SetKeyCharacter(NativeConstants.KEY_CHARACTER_ALPHANUMERIC)
                Else
                    Bt.SysLib.Display.btGetKeyCharacter(_currentImeSetting)
                End If
        End Select
    End Sub
    ''' <summary>キーダウン（KeyOperation制御）</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>イベントを発生させない</remarks>
    Private Sub BaseTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Routes each key by mode and input type: keypad types use the numeric handlers, and all
        ' other types use the arrow-key handlers.
        Select Case _keyOperationType
            Case Enums.KeyOperationType.TabTransition
                If IsInputNumericKey() Then
                    KeyDownNumericKeypadInTabtransition(e)
                Else
                    KeyDownArrowKeyInTabtransition(e)
                End If
            Case Enums.KeyOperationType.EditMode
                If IsInputNumericKey() Then
                    KeyDownNumericKeypadInEditMode(e)
                Else
                    KeyDownArrowKeyInEditMode(e)
                End If
        End Select
    End Sub

    ''' <summary>フォーカス取得時に入力モードをタブ遷移モードに変更</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BaseTextBox_GotFocus(sender As Object, e As EventArgs) Handles MyBase.GotFocus
        ' DisableMessage is saved and then set True for the setup below; Finally puts it back even
        ' if setup throws.
        Dim savedDisableMessage As Boolean = MessageUtility.DisableMessage
        Try
            ' 警告表示を無効化
            _warningDisplay = False
            _controlledFocus = False
            ' メッセージボックスの表示を無効にし、OCR・キー入力・コントロールの解除を行ってから
            MessageUtility.DisableMessage = True

            ' OCR settings are applied before the scanner is enabled; non-reader modes turn the
            ' scanner off.
            If IsEnableReader() Then
                SetOcrSettings()
                Bt.ScanLib.Control.btScanEnable()
            Else
                Bt.ScanLib.Control.btScanDisable()
            End If
            ' Arrow-key modes are read-only, so only the arrow handlers can change the value.
            If IsInputArrowKey() Then
                MyBase.ReadOnly = True
            Else
                MyBase.ReadOnly = False
            End If
            ' 入力用キーを半角英数入力用IMEに変更
            SetKeyCharacter(NativeConstants.KEY_CHARACTER_ALPHANUMERIC)
            ' Enables keys for every bit set in UInteger.MaxValue.
            Bt.SysLib.Device.btSetKeyEnable(UInteger.MaxValue)
            ' Added here and removed in LostFocus's Finally, so scans are routed to the focused
            ' box.
            AddHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, AddressOf OnScanned

            ' その上で処理を行う
            ChangeMode(Enums.KeyOperationType.TabTransition, True)
            ' フォーカス時の色に設定する
            MyBase.ForeColor = _focusedForeColor
            MyBase.BackColor = _focusedBackColor
        Finally
            ' Runs in Finally, so the frame matches the mode set above even if setup throws.
            DrawFocusFrame()
            MessageUtility.DisableMessage = savedDisableMessage
        End Try
    End Sub
    ''' <summary> フォーカスを失った時に入力モードをタブ遷移モードに変更</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BaseTextBox_LostFocus(sender As Object, e As EventArgs) Handles MyBase.LostFocus
        Dim savedDisableMessage As Boolean = MessageUtility.DisableMessage
        Try
            ' 警告表示中でない場合のみ終了処理を行う
            If _warningDisplay Then
                ' A Return inside Try still runs Finally, so the frame redraw, handler removal and
                ' DisableMessage restore happen even while a warning is shown.
                Return
            End If
            MessageUtility.DisableMessage = True
            ' The scanner is left on only for reader modes when focus leaves without a move by
            ' this box; moves after a commit or arrow key turn it off.
            If Not IsEnableReader() Then
                Bt.ScanLib.Control.btScanDisable()
            ElseIf Not _controlledFocus Then
                Bt.ScanLib.Control.btScanEnable()
            Else
                Bt.ScanLib.Control.btScanDisable()
            End If
            ' Cleared so the next focus change starts without a pending controlled move.
            _controlledFocus = False
            If IsEnableReader() Then
                ResetOcrSettings()
            End If
            ' If the text is valid, it is normalised and kept; if not, ChangeMode restores the
            ' last committed date.
            ChangeMode(Enums.KeyOperationType.TabTransition, CheckAndFixDisplayText())
            ' 既定の設定色に戻す
            MyBase.ForeColor = _foreColor
            MyBase.BackColor = _backColor
        Finally
            DrawFocusFrame()
            ' Paired with the AddHandler in GotFocus; doing it in Finally means a box without
            ' focus stops receiving scans.
            RemoveHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, AddressOf OnScanned
            MessageUtility.DisableMessage = savedDisableMessage
        End Try
    End Sub

    Private Sub OnScanned(result As Integer)
        ' Scans are ignored outside reader modes, even though the handler stays attached while
        ' focused.
        If Not IsEnableReader() Then
            Return
        End If
        ' The scan data is read before validation, and ValidateScanning needs both the result code
        ' and this data.
        Dim readBarcode As String = ReadableCodeSettings.ReadScanData()
        If Not ValidateScanning(result, readBarcode) Then
            Return
        End If
        ' OCR読み取りデータのうち、日付を表す部分が「00」であるパターンの場合（G-2）
        If readBarcode.EndsWith(OCR_SCANDATA_INVALID_DAY) Then
            ' 末尾の「00」部分を「01」に置き換え、以降の処理を行う
            Dim prefixLength As Integer = readBarcode.Length - OCR_SCANDATA_INVALID_DAY.Length
            ' Keeps all but the last two characters and appends the replacement day. For example,
            ' an 8-character read gives prefixLength 8 - 2 = 6, so the first 6 characters are kept
            ' and "01" follows.
            readBarcode = readBarcode.Substring(0, prefixLength) & OCR_SCANDATA_REPLACE_DAY
        End If
        ' 文字列をDate形式として取得
        Dim numberDate As DateTime = DateUtility.ToDate(readBarcode, Enums.OcrDateOutputPattern.YYYYMMDD, Enums.DateSeparator.None)
        ' Scan data that cannot be parsed is dropped silently, leaving the text and _fixedDate
        ' unchanged.
        If ErrorManager.GetError() <> Nothing Then
            Return
        End If
        ' The scanned date is shown in the box's own format before validation, so
        ' CheckAndFixDisplayText checks it exactly as typed input would be checked.
        MyBase.Text = DateUtility.FormatDate(numberDate, _outputPattern, _outputSeparator)
        If Not CheckAndFixDisplayText() Then
            ' OCR読取が行われた上でエラーとなるケースは入力可能なフォーマットが違う場合のみであるため、確定状態へ遷移させる必要がない
            MyBase.Text = DateUtility.FormatDate(Today, _outputPattern, _outputSeparator)
            ' Only the arrow-and-read type also resets _fixedDate, because arrow editing steps
            ' from it; keypad editing uses the text shown.
            If DateInputType = Enums.DateInputType.ArrowKeyAndRead Then
                _fixedDate = GetToday()
            End If
            ' 入力不能な値を設定されてしまったケースである
            ChangeMode(Enums.KeyOperationType.EditMode, True)
            Return
        End If
        ' Stores the parsed scan date instead of reparsing the display text, then re-renders
        ' through SetDateText before the commit.
        _fixedDate = numberDate
        SetDateText()
        ' A successful scan commits and moves focus like Enter; a handler returning False keeps
        ' focus here.
        If Not EnterData() Then
            Return
        End If
        TransitFocus()
    End Sub

    Public Function ValidateScanning(result As Integer, readData As String) As Boolean
        ' A result of 0 with non-empty data is the only success. Results 1 and 2 show a warning,
        ' while 3 and any other code fail silently.
        Select Case result
            Case 0
                If String.IsNullOrEmpty(readData) Then
                    Return False
                End If
                Return True
            Case 3
                Return False
            Case 1, 2
                ShowMessageBox("コードの読取に失敗しました。", "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Return False
            Case Else
                Return False
        End Select
    End Function
End Class
