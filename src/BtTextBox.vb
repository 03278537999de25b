' Provides a text box that takes input by keypad or by barcode/OCR scan, checks and formats it,
' and hands it to the form through events. On GotFocus it pushes its own scanner, OCR and key
' settings to the device and attaches a scan handler; LostFocus validates the text, restores the
' backed-up device settings and detaches the handler. The Enter key and a successful scan follow
' the same path: CheckAndFixDisplayText, then EnterData (shared parameter plus the DataInput
' event), then TransitFocus. _lastInputText holds the last committed text, and ChangeMode reverts
' to it when the box leaves edit mode with invalid input. ShowMessageBox sets _warningDisplay so
' that the focus loss caused by its own dialog is ignored.
Imports System.Globalization
Imports Bt.SysLib
Imports App

Public Class BtTextBox
    Inherits TextBox
    Implements IBtInputControl,
               IFocusTransitionTarget,
               ILogItemControl,
               ISearchViewDisplayControl,
               ISearchViewConditionControl,
               ICollationTarget,
               ISharedParameterInputTool,
               IFilterControl

#Region "Define constants"

    ''' <summary>
    ''' Key code that the KeyUp handler compares against to switch the key character mode.
    ''' </summary>
    Private Const CHAR_KEY As Integer = 151

    ''' <summary>
    ''' 文字列の上限値
    ''' </summary>
    Private Const MAX_SINGLE_BYTE_CHARACTER_LIMIT As Integer = 8192

    ''' <summary>
    ''' 下限値
    ''' </summary>
    Private Const MIN_NUMBER_LIMIT As Integer = -2000000

    ''' <summary>
    ''' 上限値
    ''' </summary>
    Private Const MAX_NUMBER_LIMIT As Integer = 2000000

    ''' <summary>
    ''' 下限値
    ''' </summary>
    Private Const MIN_DECIMAL_LIMIT As Integer = 0

    ''' <summary>
    ''' 上限値
    ''' </summary>
    Private Const MAX_DECIMAL_LIMIT As Integer = 3

    ''' <summary>
    ''' オーバーエラーを表示フラグ
    ''' </summary>
    Private Const SHOW_ERROR As Boolean = True

    ''' <summary>
    ''' キャレット表示制御の最大試行回数
    ''' </summary>
    Private Const SHOW_CARET_RETRY_MAX As Integer = 5

    ''' <summary>
    ''' デフォルトの前景色
    ''' </summary>
    Private Shared ReadOnly DEFAULT_FORE_COLOR As Color = Color.Black

    ''' <summary>
    ''' デフォルトの背景色
    ''' </summary>
    Private Shared ReadOnly DEFAULT_BACK_COLOR As Color = Color.White

    ''' <summary>
    ''' デフォルトのフォーカス時の前景色
    ''' </summary>
    Private Shared ReadOnly DEFAULT_FORE_COLOR_ON_FOCUS As Color = Color.Black

    ''' <summary>
    ''' デフォルトのフォーカス時の背景色
    ''' </summary>
    Private Shared ReadOnly DEFAULT_BACK_COLOR_ON_FOCUS As Color = Color.FromArgb(162, 255, 255)

#End Region

#Region "Define Variables"

    ''' <summary>
    ''' コントロールの一部かどうか
    ''' </summary>
    Private _isPartOfControl As Boolean = False
    ''' <summary>
    ''' Values collected by AddCollationValue. The list is Nothing until the first add, and
    ''' ClearCollationValue sets it back to Nothing, so GetAllCollationValues can return Nothing.
    ''' </summary>
    Private _collationValues As List(Of Object) = Nothing

    ''' <summary>
    ''' 初期表示テキスト
    ''' </summary>
    Private _initialText As String = String.Empty

    ''' <summary>
    ''' フォーカス外れ時の前景色
    ''' </summary>
    Private _foreColor As Color = DEFAULT_FORE_COLOR


    ''' <summary>
    ''' フォーカス外れ時の背景色
    ''' </summary>
    Private _backColor As Color = DEFAULT_BACK_COLOR

    ''' <summary>
    ''' フォーカス時の前景色
    ''' </summary>
    Private _focusedForeColor As Color = DEFAULT_FORE_COLOR_ON_FOCUS

    ''' <summary>
    ''' フォーカス時の背景色
    ''' </summary>
    Private _focusedBackColor As Color = DEFAULT_BACK_COLOR_ON_FOCUS

    ''' <summary>
    ''' 入力モード
    ''' </summary>
    Private _inputMode As Enums.InputMode = Enums.InputMode.ScanAndKeyAlphanumeric

    ''' <summary>
    ''' 空入力の禁止
    ''' </summary>
    Private _isEmptyProhibited As Boolean = False

    ''' <summary>
    ''' 入力データの最大長
    ''' </summary>
    Private _maxLength As Integer = MAX_SINGLE_BYTE_CHARACTER_LIMIT

    ''' <summary>
    ''' 最小値
    ''' </summary>
    Private _minimum As Decimal = MIN_NUMBER_LIMIT

    ''' <summary>
    ''' 最大値
    ''' </summary>
    Private _maximum As Decimal = MAX_NUMBER_LIMIT

    ''' <summary>
    ''' 小数点以下の桁数
    ''' </summary>
    Private _decimalPlaces As Integer = MIN_DECIMAL_LIMIT

    ''' <summary>
    ''' ゾロ目チェック
    ''' </summary>
    Private _isCheckRepdigit As Boolean = False

    ''' <summary>
    ''' 重複チェック
    ''' </summary>
    Private _preventDuplicateReading As Boolean = False

    ''' <summary>
    ''' 範囲外エラーを表示するかどうか
    ''' </summary>
    Private _isShowOutOfRangeError As Boolean = False

    ''' <summary>
    ''' 補助照明
    ''' </summary>
    Private _lightingEnabled As Boolean = True

    ''' <summary>
    ''' バーコード読取タイプ
    ''' </summary>
    Private _scanEnableCodeType As Enums.ScanEnableCodeType = Enums.ScanEnableCodeType.All

    ''' <summary>
    ''' バーコード読取設定
    ''' </summary>
    Private _triggerMode As Enums.TriggerMode = Enums.TriggerMode.AutoOff

    ''' <summary>
    ''' 反転読取設定
    ''' </summary>
    Private _scanInverseType As Enums.ScanInverseType = Enums.ScanInverseType.Positive

    ''' <summary>
    ''' 鏡像設定
    ''' </summary>
    Private _scanMirrorType As Enums.ScanMirrorType = Enums.ScanMirrorType.UnMirror

    ''' <summary>
    ''' Full Detectionを使用するかどうか
    ''' </summary>
    Private _scanRangeType As Enums.ScanRangeType = Enums.ScanRangeType.First

    ''' <summary>
    ''' OCR設定ファイルを使用するか
    ''' </summary>
    Private _enableOcrSettingsFile As Boolean = False

    ''' <summary>
    ''' OCR設定ファイル記憶先
    ''' </summary>
    Private _storageDestination As Enums.StorageDestination = Enums.StorageDestination.Drive1

    ''' <summary>
    ''' OCR設定ファイル名
    ''' </summary>
    Private _ocrSettingsFileName As String = String.Empty

    ''' <summary>
    ''' OCR形式は登録数を使用するか
    ''' </summary>
    Private _enableOcrFormatRegistrationNumbers As Boolean = False
    ''' <summary>
    ''' OCR形式は登録数
    ''' </summary>
    Private ReadOnly _ocrFormatRegistrationNumbers(49) As Boolean

    ''' <summary>
    ''' OCR読み取り設定
    ''' </summary>
    Private _ocrEnableType As Enums.OcrEnableType = Enums.OcrEnableType.BothOcrAndCode

    ''' <summary>
    ''' 共有パラメーターかどうか
    ''' </summary>
    Private _isShared As Boolean = False

    ''' <summary>
    ''' 共有パラメーターのキー
    ''' </summary>
    Private _sharedParameterKey As String = String.Empty

    ''' <summary>
    ''' 共有パラメーターのクリアタイミング
    ''' </summary>
    Private _sharedParameterClearTiming As Enums.SharedParameterClearTiming = Enums.SharedParameterClearTiming.None

    ''' <summary>
    ''' バーコードイベントを登録済みかどうか
    ''' </summary>
    Private _scannedEventAttatched As Boolean = False

    ''' <summary>
    ''' キー操作関連
    ''' </summary>
    Private _keyOperationType As Enums.KeyOperationType = Enums.KeyOperationType.TabTransition
    ''' <summary>
    ''' Last committed text. InitialText, Reset, RestoreSharedParameter, PreprocessEnterData and
    ''' UpdateData set it. ChangeMode writes it back into Text when the box leaves edit mode with
    ''' invalid input while no dialog is showing.
    ''' </summary>
    Private _lastInputText As String = String.Empty

    ''' <summary>
    ''' キーによる入力禁止かどうか
    ''' </summary>
    Private _warningDisplay As Boolean

    ''' <summary>
    ''' フルディテクション項目
    ''' </summary>
    Private ReadOnly _fullDetectionSettings(3) As FullDetectionSetting
    ''' <summary>
    ''' Number of full detection entries. It is passed with _fullDetectionSettings to the device in
    ''' SetCodeReadSettings and to ReadResultProcessor in ReadScanData, and only matters when
    ''' ScanRangeType is Full.
    ''' </summary>
    Private _fullDetectionCount As Integer = 0

    ''' <summary>
    ''' 集計タブの機能を使用した場合、検索条件画面でF2キーが有効か
    ''' </summary>
    Private _isEditOnF2 As Boolean = False

    ''' <summary>
    ''' 現在の表示モード
    ''' </summary>
    Private _currentImeSetting As UInteger

    ''' <summary>
    ''' Wildcard pattern that CheckValidInput tests with StringUtility.IsEqualWildString. Nothing or
    ''' empty means no restriction.
    ''' </summary>
    Private _inputRestriction As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' 続行しないが移動しても問題のない特殊なフォーカス移動かどうか
    ''' </summary>
    Private _controlledFocus As Boolean = False

#Region "Optical system"

    ''' <summary>
    ''' SetCodeReadSettings sends the optical settings below to the device only when
    ''' SystemParameterUtility.IsTerminalBtw370 is true. Otherwise they are kept but not applied.
    ''' </summary>
    Private _targetArea As Enums.TargetArea = Enums.TargetArea.Middle
    Private _liveViewEnabled As Boolean = True
    Private _coaxialLightingEnabled As Boolean = True
    ''' <summary>
    ''' The lighting target values and the target area are converted with CShort for
    ''' SetExtLightBrightness, so they have to fit the Short range.
    ''' </summary>
    Private _coaxialLightingTargetValue As Integer = 128
    Private _multiAngleLightingEnabled As Boolean = True
    Private _multiAngleLightingTargetValue As Integer = 128
    Private _lowAngleLightingEnabled As Boolean = True
    Private _lowAngleLightingTargetValue As Integer = 180
    Private _threeDCharacterLightingEnabled As Boolean = True
    Private _threeDCharacterLightingTargetValue As Integer = 80
    Private _scan3D As Enums.Scan3D = Enums.Scan3D.ConcaveAndConvex
    Private _distanceLedEnabled As Boolean = True

#End Region

    ''' <summary>
    ''' 初期表示テキスト
    ''' </summary>
    Public Property InitialText As String
        Get
            Return _initialText
        End Get
        Set(value As String)
            ' Setting the initial text also resets the committed baseline and the shown text, so a
            ' later revert in ChangeMode returns to this value.
            _initialText = value
            _lastInputText = _initialText
            Text = value
        End Set
    End Property

    Public Overrides Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As Color)
            ' A copy of the unfocused color is kept because focus handling and EnabledChanged
            ' write MyBase.ForeColor directly and later restore it from _foreColor.
            MyBase.ForeColor = value
            _foreColor = value
        End Set
    End Property

    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            ' Stored for the same reason as ForeColor: GotFocus, LostFocus and EnabledChanged
            ' restore the unfocused background from _backColor.
            MyBase.BackColor = value
            _backColor = value
        End Set
    End Property

    Public Property FocusedForeColor As Color
        Get
            Return _focusedForeColor
        End Get
        Set(value As Color)
            ' Only GotFocus reads the focus colors, so a change made while the box is focused
            ' shows on the next focus.
            _focusedForeColor = value
        End Set
    End Property

    Public Property FocusedBackColor As Color
        Get
            Return _focusedBackColor
        End Get
        Set(value As Color)
            _focusedBackColor = value
        End Set
    End Property

    Public Overrides Property Font As Font
        Get
            Return MyBase.Font
        End Get
        Set(value As Font)
            ' On Windows CE the font is rebuilt through LayoutUtility.CreateFont from its name,
            ' size and style instead of being assigned directly.
            If Environment.OSVersion.Platform = PlatformID.WinCE Then
                MyBase.Font = LayoutUtility.CreateFont(value.Name, value.Size, value.Style)
            Else
                MyBase.Font = value
            End If
            ' The height follows the font: the width is kept and the height comes from
            ' LayoutUtility.CalculateMargin for the new font.
            Me.Size = New Size(Size.Width, LayoutUtility.CalculateMargin(value))
        End Set
    End Property

    Public Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(value As String)
            ' The constructor makes the box Multiline, so line breaks are removed here to keep the
            ' value on one line. For example, "AB" & NewLine & "C" becomes "ABC".
            MyBase.Text = value.Replace(Environment.NewLine, String.Empty)
        End Set
    End Property

    Public Shadows Property BorderStyle As BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(value As BorderStyle)
            MyBase.BorderStyle = value
        End Set
    End Property

    Public Shadows Property Size As Size
        Get
            Return MyBase.Size
        End Get
        Set(value As Size)
            MyBase.Size = value
        End Set
    End Property

    Public Property Alignment As StringAlignment
        Get
            ' LayoutUtility converts between the TextBox's HorizontalAlignment and StringAlignment
            ' in both directions.
            Return LayoutUtility.HorizontalAlignmentToStringAlignment(TextAlign)
        End Get
        Set(value As StringAlignment)
            TextAlign = LayoutUtility.StringAlignmentToHorizontalAlignment(value)
        End Set
    End Property

    Public Property InputMode As Enums.InputMode
        Get
            Return _inputMode
        End Get
        Set(value As Enums.InputMode)
            ' The mode decides numeric or text validation through IsInputModeNumeric, and whether
            ' GotFocus turns the scanner off through IsInputModeKey.
            _inputMode = value
        End Set
    End Property

    Public Property IsEmptyProhibited As Boolean
        Get
            Return _isEmptyProhibited
        End Get
        Set(value As Boolean)
            ' CheckValidInput applies this only to non-numeric input. Empty numeric input is
            ' rejected anyway by IsValidNumeric.
            _isEmptyProhibited = value
        End Set
    End Property

    Public Overrides Property MaxLength As Integer
        Get
            Return _maxLength
        End Get
        Set(value As Integer)
            ' Clamped only from above: 10000 becomes 8192, while smaller values, including zero or
            ' negatives, are kept as given. The value is not passed to the base TextBox;
            ' CheckValidInput compares it with the byte count of the text.
            If MAX_SINGLE_BYTE_CHARACTER_LIMIT < value Then
                _maxLength = MAX_SINGLE_BYTE_CHARACTER_LIMIT
                Return
            End If
            _maxLength = value
        End Set
    End Property

    Public Property Minimum As Decimal
        Get
            Return _minimum
        End Get
        Set(value As Decimal)
            ' Clamped from below at -2,000,000, so setting -3,000,000 stores -2,000,000. Nothing
            ' here compares it with Maximum.
            If value < MIN_NUMBER_LIMIT Then
                _minimum = MIN_NUMBER_LIMIT
                Return
            End If
            _minimum = value
        End Set
    End Property

    Public Property Maximum As Decimal
        Get
            Return _maximum
        End Get
        Set(value As Decimal)
            ' Clamped from above at 2,000,000. CheckRange passes both bounds to
            ' MathUtility.InRange.
            If MAX_NUMBER_LIMIT < value Then
                _maximum = MAX_NUMBER_LIMIT
                Return
            End If
            _maximum = value
        End Set
    End Property

    Public Property DecimalPlaces As Integer
        Get
            Return _decimalPlaces
        End Get
        Set(value As Integer)
            ' Kept between 0 and 3, so -1 becomes 0 and 5 becomes 3. The value drives the display
            ' format and whether the log field is an integer or a real.
            If value < MIN_DECIMAL_LIMIT Then
                _decimalPlaces = MIN_DECIMAL_LIMIT
            ElseIf MAX_DECIMAL_LIMIT < value Then
                _decimalPlaces = MAX_DECIMAL_LIMIT
            Else
                _decimalPlaces = value
            End If
        End Set
    End Property

    Public Property IsCheckRepdigit As Boolean
        Get
            Return _isCheckRepdigit
        End Get
        Set(value As Boolean)
            ' When set, CheckRepdigit asks the user to confirm numeric text that
            ' StringUtility.ValidateNumericRepdigit flags.
            _isCheckRepdigit = value
        End Set
    End Property

    Public Property PreventDuplicateReading As Boolean
        Get
            Return _preventDuplicateReading
        End Get
        Set(value As Boolean)
            ' Read by IsExistDuplicateData and reported to the log through CheckDuplicateReading.
            _preventDuplicateReading = value
        End Set
    End Property

    Public Property IsShowOutOfRangeError As Boolean
        Get
            Return _isShowOutOfRangeError
        End Get
        Set(value As Boolean)
            ' Decides only whether CheckRange shows its warning. Out-of-range values are rejected
            ' either way.
            _isShowOutOfRangeError = value
        End Set
    End Property

    Public Property LightingEnabled As Boolean
        Get
            Return _lightingEnabled
        End Get
        Set(value As Boolean)
            ' Passed to CodeReadDetailSettings.SetIllumination on every focus.
            _lightingEnabled = value
        End Set
    End Property

    Public Property ScanEnableCodeType As Enums.ScanEnableCodeType
        Get
            Return _scanEnableCodeType
        End Get
        Set(value As Enums.ScanEnableCodeType)
            _scanEnableCodeType = value
        End Set
    End Property

    Public Property TriggerMode As Enums.TriggerMode
        Get
            Return _triggerMode
        End Get
        Set(value As Enums.TriggerMode)
            ' Sent with SetTriggerMode in SetCodeReadSettings. A device error at that step stops
            ' the remaining settings and is shown to the user.
            _triggerMode = value
        End Set
    End Property

    Public Property ScanInverseType As Enums.ScanInverseType
        Get
            Return _scanInverseType
        End Get
        Set(value As Enums.ScanInverseType)
            _scanInverseType = value
        End Set
    End Property

    Public Property ScanMirrorType As Enums.ScanMirrorType
        Get
            Return _scanMirrorType
        End Get
        Set(value As Enums.ScanMirrorType)
            _scanMirrorType = value
        End Set
    End Property

    Public Property ScanRangeType As Enums.ScanRangeType
        Get
            Return _scanRangeType
        End Get
        Set(value As Enums.ScanRangeType)
            ' Full switches both the settings pushed on focus (full detection entries and
            ' separator) and the reading path in ReadScanData.
            _scanRangeType = value
        End Set
    End Property

    Public Property EnableOcrSettingsFile As Boolean
        Get
            Return _enableOcrSettingsFile
        End Get
        Set(value As Boolean)
            ' When true, SetOcrSettings loads the file built from StorageDestination and
            ' OcrSettingsFileName if it exists, and ResetOcrSettings later reloads the fixed
            ' default file.
            _enableOcrSettingsFile = value
        End Set
    End Property

    Public Property StorageDestination As Enums.StorageDestination
        Get
            Return _storageDestination
        End Get
        Set(value As Enums.StorageDestination)
            _storageDestination = value
        End Set
    End Property

    Public Property OcrSettingsFileName As String
        Get
            Return _ocrSettingsFileName
        End Get
        Set(value As String)
            _ocrSettingsFileName = value
        End Set
    End Property

    Public Property EnableOcrFormatRegistrationNumbers As Boolean
        Get
            Return _enableOcrFormatRegistrationNumbers
        End Get
        Set(value As Boolean)
            _enableOcrFormatRegistrationNumbers = value
        End Set
    End Property

    Default Public Property OcrFormatRegistrationNumbers(index As Integer) As Boolean
        Get
            ' Default indexed property over the 50 OCR format flags (indexes 0 to 49). The
            ' constructor sets all of them to True.
            Return _ocrFormatRegistrationNumbers(index)
        End Get
        Set(value As Boolean)
            _ocrFormatRegistrationNumbers(index) = value
        End Set
    End Property

    Public Property OcrEnableType As Enums.OcrEnableType
        Get
            Return _ocrEnableType
        End Get
        Set(value As Enums.OcrEnableType)
            ' Sent with OcrSettings.SetOcrEnable on every focus. The Disable value also makes
            ' LostFocus turn the scanner off.
            _ocrEnableType = value
        End Set
    End Property

    Public Property IsShared As Boolean Implements ISharedParameterInputTool.IsShared
        Get
            Return _isShared
        End Get
        Set(value As Boolean)
            ' When true, Reset and RestoreSharedParameter load the text from the shared parameter
            ' under SharedParameterKey, and RegisterSharedParameter writes it back.
            _isShared = value
        End Set
    End Property

    Public Property SharedParameterKey As String Implements ISharedParameterInputTool.SharedParameterKey
        Get
            Return _sharedParameterKey
        End Get
        Set(value As String)
            _sharedParameterKey = value
        End Set
    End Property

    Public Property SharedParameterClearTiming As Enums.SharedParameterClearTiming Implements ISharedParameterInputTool.SharedParameterClearTiming
        Get
            Return _sharedParameterClearTiming
        End Get
        Set(value As Enums.SharedParameterClearTiming)
            _sharedParameterClearTiming = value
        End Set
    End Property

    Public ReadOnly Property KeyOperationType As Enums.KeyOperationType
        Get
            ' Read-only from outside; ChangeMode is the only place the operation type changes.
            Return _keyOperationType
        End Get
    End Property

    Public Property FullDetectionSettings(index As Integer) As FullDetectionSetting
        Get
            Return _fullDetectionSettings(index)
        End Get
        Set(value As FullDetectionSetting)
            ' Holds the four entries created in the constructor. SetFullDetectionSetting is the
            ' variant that ignores indexes past the end.
            _fullDetectionSettings(index) = value
        End Set
    End Property

    Public Property FullDetectionCount As Integer
        Get
            Return _fullDetectionCount
        End Get
        Set(value As Integer)
            ' Passed together with the settings array wherever full detection is used.
            _fullDetectionCount = value
        End Set
    End Property

    Public Property IsEditOnF2 As Boolean
        Get
            Return _isEditOnF2
        End Get
        Set(value As Boolean)
            ' Enables the F2 toggle between edit mode and tab transition in BaseTextBox_KeyDown.
            ' When false, F2 does nothing.
            _isEditOnF2 = value
        End Set
    End Property

    Public ReadOnly Property InputValue As String Implements ISearchViewConditionControl.InputValue, IFilterControl.InputValue
        Get
            ' Search and filter consumers read the current Text, not the committed _lastInputText.
            Return Text
        End Get
    End Property

    Public ReadOnly Property LogEditType(index As Integer) As Enums.InputControl Implements ILogItemControl.LogEditType
        Get
            ' The index is ignored because the box is a single log item. The type depends on the
            ' input mode and DecimalPlaces.
            Return GetLogTableInputControl()
        End Get
    End Property

    Public ReadOnly Property DecimalPlaces(index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            Return _decimalPlaces
        End Get
    End Property

    Public ReadOnly Property CheckDuplicateReading(index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            Return PreventDuplicateReading
        End Get
    End Property

    Public ReadOnly Property IsSameLogItem(index As Integer, targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get
            ' Uses reference equality, so only this same instance counts as the same log item.
            Return Me Is targetLogItemControl
        End Get
    End Property

    Public Property InputRestriction As String
        Get
            Return _inputRestriction
        End Get
        Set(value As String)
            _inputRestriction = value
        End Set
    End Property

    Public Property ControlledFocus As Boolean
        Get
            Return _controlledFocus
        End Get
        Set(value As Boolean)
            ' TransitFocus and the arrow-key moves set this before focus leaves. LostFocus reads
            ' it to decide whether to turn scanning off and then clears it, and GotFocus clears it
            ' again.
            _controlledFocus = value
        End Set
    End Property

    Public Property TargetArea As Enums.TargetArea
        Get
            Return _targetArea
        End Get
        Set(value As Enums.TargetArea)
            _targetArea = value
        End Set
    End Property

    Public Property LiveViewEnabled As Boolean
        Get
            Return _liveViewEnabled
        End Get
        Set(value As Boolean)
            _liveViewEnabled = value
        End Set
    End Property

    Public Property CoaxialLightingEnabled As Boolean
        Get
            Return _coaxialLightingEnabled
        End Get
        Set(value As Boolean)
            _coaxialLightingEnabled = value
        End Set
    End Property

    Public Property CoaxialLightingTargetValue As Integer
        Get
            Return _coaxialLightingTargetValue
        End Get
        Set(value As Integer)
            _coaxialLightingTargetValue = value
        End Set
    End Property

    Public Property MultiAngleLightingEnabled As Boolean
        Get
            Return _multiAngleLightingEnabled
        End Get
        Set(value As Boolean)
            _multiAngleLightingEnabled = value
        End Set
    End Property

    Public Property MultiAngleLightingTargetValue As Integer
        Get
            Return _multiAngleLightingTargetValue
        End Get
        Set(value As Integer)
            _multiAngleLightingTargetValue = value
        End Set
    End Property

    Public Property LowAngleLightingEnabled As Boolean
        Get
            Return _lowAngleLightingEnabled
        End Get
        Set(value As Boolean)
            _lowAngleLightingEnabled = value
        End Set
    End Property

    Public Property LowAngleLightingTargetValue As Integer
        Get
            Return _lowAngleLightingTargetValue
        End Get
        Set(value As Integer)
            _lowAngleLightingTargetValue = value
        End Set
    End Property

    Public Property ThreeDCharacterLightingEnabled As Boolean
        Get
            Return _threeDCharacterLightingEnabled
        End Get
        Set(value As Boolean)
            _threeDCharacterLightingEnabled = value
        End Set
    End Property

    Public Property ThreeDCharacterLightingTargetValue As Integer
        Get
            Return _threeDCharacterLightingTargetValue
        End Get
        Set(value As Integer)
            _threeDCharacterLightingTargetValue = value
        End Set
    End Property

    Public Property Scan3D As Enums.Scan3D
        Get
            Return _scan3D
        End Get
        Set(value As Enums.Scan3D)
            _scan3D = value
        End Set
    End Property

    Public Property DistanceLedEnabled As Boolean
        Get
            Return _distanceLedEnabled
        End Get
        Set(value As Boolean)
            _distanceLedEnabled = value
        End Set
    End Property

#End Region


#Region "Event of IBtDataInputControl"

    ''' <summary>
    ''' バーコード読取の試行直前
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AttachScanEvent(sender As Object, e As EventArgs)

    ''' <summary>
    ''' バーコード読取の試行直後
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DetachScanEvent(sender As Object, e As EventArgs)

#End Region

    ''' <summary>
    ''' データ入力処理の前処理のイベント
    ''' </summary>
    ''' <remarks>データ入力処理の前に発生します。</remarks>
    Public Event DataInput As EventHandler(Of DataInputEventArgs) Implements IFilterControl.DataInput, ICollationTarget.DataInput

    ''' <summary>
    ''' データ入力処理を行うかどうか決定するイベント
    ''' </summary>
    ''' <remarks>DataInputEventArgs.Resultにはイベント発生元がキャンセルかコミットか決定します。デフォルトではコミットに設定されています。</remarks>
    Public Event DataInputCheck As EventHandler(Of DataInputEventArgs)

#Region "Implementation of IFocusTransitionTarget"

    ''' <summary>
    ''' フォーカス移動時に発生するイベント
    ''' </summary>
    ''' <remarks>FocusCancelEventArgs.Canceled にキャンセルするかを設定します。Trueの場合キャンセルです。デフォルトではTrueに設定されています。</remarks>
    Public Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs) Implements IFocusTransitionTarget.FocusTransitionRequested, ICollationTarget.FocusTransitionRequested

#End Region

#Region "Event of ISearchViewConditionControl & IDataFilterControl"

    ''' <summary>
    ''' リセット時に発生するイベント
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AfterReset As EventHandler Implements ISearchViewConditionControl.AfterReset, IFilterControl.AfterReset

#End Region

#Region "Implementation of IComparisonValueCollection"

    ''' <summary>
    ''' 比較値の数が更新されたときに発生するイベント
    ''' </summary>
    ''' <remarks>比較値を追加、削除、クリアした場合に発生します。</remarks>
    Public Event ComparisonValueCountUpdated As EventHandler Implements ICollationTarget.ComparisonValueCountUpdated

#End Region

#Region "Implementation of ICollationTarget"

    ''' <summary>
    ''' 比較値の総数が初期化された際に発生するイベント
    ''' </summary>
    ''' <remarks></remarks>
    Private Event CollationCountUpdated As EventHandler Implements ICollationTarget.CollationCountInitialized

#End Region

#Region "Event Declarations"

    ''' <summary>
    ''' データが更新されたときに発生するイベントです。
    ''' </summary>
    ''' <remarks></remarks>
    Public Event DataUpdated As EventHandler Implements IFilterControl.DataUpdated

#End Region

    Sub New()

        Me.Multiline = True
        Me.WordWrap = False
        ' Fills the array with four new FullDetectionSetting objects so no entry is Nothing when
        ' settings are pushed or read.
        _fullDetectionSettings = New FullDetectionSetting(3) {}
        For index = 0 To 3
            _fullDetectionSettings(index) = New FullDetectionSetting
        Next

        ' All 50 OCR format flags start enabled.
        For index = 0 To _ocrFormatRegistrationNumbers.Length - 1
            OcrFormatRegistrationNumbers(index) = True
        Next

        ' Assigned through the overridden properties so the unfocused colors are also recorded in
        ' _foreColor and _backColor.
        BackColor = DEFAULT_BACK_COLOR
        ForeColor = DEFAULT_FORE_COLOR

        ' The box subscribes to its own events: AttachScanEvent, raised in GotFocus, adds the scan
        ' handler, and DetachScanEvent, raised in LostFocus, removes it. The handler is therefore
        ' attached only while this box holds focus.
        AddHandler AttachScanEvent, AddressOf AttachEvent
        AddHandler DetachScanEvent, AddressOf DetachEvent

        ' Shows or hides the frame according to the starting mode and focus state.
        DrawFocusFrame()

    End Sub

    ''' <summary>
    ''' 初期化メソッド
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Reset() Implements IBtInputControl.Reset
        ' Leaves edit mode first. Passing True marks the input as valid, so ChangeMode does not
        ' put the old baseline into Text before the new value replaces it below.
        ChangeMode(Enums.KeyOperationType.TabTransition, True)

        Dim newText As String = _initialText

        ' The shared value replaces the initial text only when sharing is on and the key exists.
        If (_isShared AndAlso SharedParameterUtility.IsExistKey(_sharedParameterKey)) Then
            newText = SharedParameterUtility.GetSharedParameter(_sharedParameterKey)
        End If
        ' Numeric text is normalized to DecimalPlaces; for example "3" becomes "3.00" with two
        ' places. Other text is shown unchanged.
        If (IsInputModeNumeric() AndAlso MathUtility.IsNumeric(newText)) Then
            newText = ConvertToDisplayFormat(newText)
        End If

        Text = newText
        ' The loaded value becomes the committed baseline for later reverts.
        _lastInputText = newText

        ' Notifies reset listeners and both collation count listeners. _collationValues itself is
        ' left as it is.
        RaiseEvent AfterReset(Me, EventArgs.Empty)
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
        RaiseEvent CollationCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Loads the text the same way as Reset but does not leave edit mode, and raises DataUpdated
    ''' instead of the reset events.
    ''' </summary>
    Public Sub RestoreSharedParameter() Implements ISharedParameterInputTool.RestoreSharedParameter
        Dim newText As String = _initialText

        If (_isShared AndAlso SharedParameterUtility.IsExistKey(_sharedParameterKey)) Then
            newText = SharedParameterUtility.GetSharedParameter(_sharedParameterKey)
        End If
        If (IsInputModeNumeric() AndAlso MathUtility.IsNumeric(newText)) Then
            newText = ConvertToDisplayFormat(newText)
        End If

        Text = newText
        _lastInputText = newText

        RaiseEvent DataUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' エラーが発生した場合メッセージを表示するかを設定し、エラーが発生しているか返す
    ''' </summary>
    ''' <param name="isShownMessage">エラーメッセージを表示するか</param>
    ''' <returns>エラーの発生を返す</returns>
    ''' <remarks></remarks>
    Private Function OccuredError(isShownMessage As Boolean) As Boolean
        ' ErrorManager holds the outcome of the last library call; no message means the call
        ' succeeded.
        Dim errorMessage = ErrorManager.GetError()
        If (errorMessage = Nothing) Then
            Return False
        End If
        ' The error is reported either way; isShownMessage decides only whether the user sees it.
        If (isShownMessage) Then
            ShowMessageBox(errorMessage)
        End If
        Return True
    End Function

#Region "Define Property Handler"

    ''' <summary>
    ''' 1次元コード読取時のフルディテクション項目の設定
    ''' </summary>
    ''' <param name="index">インデックス(0～3)</param>
    ''' <param name="newSetting">1次元コード読取でのフルディテクション項目設定</param>
    ''' <remarks></remarks>
    Public Sub SetFullDetectionSetting(index As Integer, newSetting As FullDetectionSetting)
        ' Indexes past the end of the four-entry array are ignored.
        If (_fullDetectionSettings.Length <= index) Then
            Return
        End If
        _fullDetectionSettings(index) = newSetting
    End Sub

#End Region

    ''' <summary>
    ''' Pushes this box's reading settings to the device on focus. Each step checks for an error and
    ''' returns at the first failure, so later settings keep their previous device values. Only
    ''' failures of the first two steps are shown; the rest stay silent.
    ''' </summary>
    Private Sub SetCodeReadSettings()
        ReadableCodeSettings.SetReadingParameter(ScanEnableCodeType)
        If (OccuredError(SHOW_ERROR)) Then
            Return
        End If

        ReadableCodeSettings.SetTriggerMode(TriggerMode)
        If (OccuredError(SHOW_ERROR)) Then
            Return
        End If

        CodeReadDetailSettings.SetScanInverse(ScanInverseType, ScanMirrorType)
        If (OccuredError(Not SHOW_ERROR)) Then
            Return
        End If

        CodeReadDetailSettings.SetScanRange(ScanRangeType)
        If (OccuredError(Not SHOW_ERROR)) Then
            Return
        End If

        ' The full detection entries and their separator are sent only in Full range mode.
        If (ScanRangeType = Enums.ScanRangeType.Full) Then
            CodeReadDetailSettings.SetFullDetectionSetting(_fullDetectionCount, _fullDetectionSettings)
            If (OccuredError(Not SHOW_ERROR)) Then
                Return
            End If

            CodeReadDetailSettings.SetFullDetectionSeparator(TerminalSetting.SEPARATOR_FULLDETECTION)
            If (OccuredError(Not SHOW_ERROR)) Then
                Return
            End If
        End If

        CodeReadDetailSettings.SetGS1128Separator(TerminalSetting.SEPARATOR_EAN128)
        If (OccuredError(Not SHOW_ERROR)) Then
            Return
        End If

        CodeReadDetailSettings.SetCompositeSeparator(TerminalSetting.SEPARATOR_COMPOSITE)
        If (OccuredError(Not SHOW_ERROR)) Then
            Return
        End If

        CodeReadDetailSettings.SetIllumination(_lightingEnabled)
        If (OccuredError(Not SHOW_ERROR)) Then
            Return
        End If
        If (SystemParameterUtility.IsTerminalBtw370) Then

            ' Each enabled lighting type sets its own bit: coaxial 1, multi-angle 2, low-angle 4,
            ' 3D character 8. With coaxial and low-angle on, the mask is 1 Or 4 = 5; with all on
            ' it is 15.
            Dim lightingBits = 0

            If (_coaxialLightingEnabled) Then
                lightingBits = lightingBits Or 1
            End If
            If (_multiAngleLightingEnabled) Then
                lightingBits = lightingBits Or 2
            End If
            If (_lowAngleLightingEnabled) Then
                lightingBits = lightingBits Or 4
            End If
            If (_threeDCharacterLightingEnabled) Then
                lightingBits = lightingBits Or 8
            End If


            CodeReadDetailSettings.SetExternalIllumination(lightingBits)
            If (OccuredError(Not SHOW_ERROR)) Then
                Return
            End If

            CodeReadDetailSettings.SetScan3D(_scan3D)
            If (OccuredError(Not SHOW_ERROR)) Then
                Return
            End If

            ' The four brightness targets and the area enum are converted to Short for the device
            ' call.
            CodeReadDetailSettings.SetExtLightBrightness(CShort(_coaxialLightingTargetValue), CShort(_multiAngleLightingTargetValue),
                                                        CShort(_lowAngleLightingTargetValue), CShort(_threeDCharacterLightingTargetValue), CShort(_targetArea))
            CodeReadDetailSettings.SetDistanceLedEnabled(_distanceLedEnabled)
            If (OccuredError(Not SHOW_ERROR)) Then
                Return
            End If

            CodeReadDetailSettings.SetLiveViewEnabled(_liveViewEnabled)
            If (OccuredError(Not SHOW_ERROR)) Then
                Return
            End If

        End If

    End Sub

    ''' <summary>
    ''' Called from LostFocus to put back the device settings saved by BackupTerminalSettings, with
    ''' errors kept silent.
    ''' </summary>
    Private Sub ResetCodeReadSettings()
        BackupTerminalSettings.RestoreCodeReadSettings(Not SHOW_ERROR)
        If (OccuredError(Not SHOW_ERROR)) Then
            Return
        End If
    End Sub

    ''' <summary>
    ''' Errors from the file load and the format flags are shown but don't stop the method, so
    ''' SetOcrEnable is always attempted.
    ''' </summary>
    Private Sub SetOcrSettings()
        If (EnableOcrSettingsFile) Then
            ' The path joins the storage destination's Windows path with the configured file name.
            ' A missing file is skipped without a message.
            Dim storageFullPath As String = PathUtility.StorageTypeToWindowsPath(_storageDestination)
            Dim ocrSettingsFileFullPath As String = PathUtility.Combine(storageFullPath, OcrSettingsFileName)
            If (IO.File.Exists(ocrSettingsFileFullPath)) Then
                OcrSettings.LoadConfigFile(ocrSettingsFileFullPath)
                OccuredError(SHOW_ERROR)
            End If
        End If

        If (EnableOcrFormatRegistrationNumbers) Then
            OcrSettings.SetOcrEnableFormat(_ocrFormatRegistrationNumbers)
            OccuredError(SHOW_ERROR)
        End If

        OcrSettings.SetOcrEnable(_ocrEnableType)
        If (OccuredError(SHOW_ERROR)) Then
            Return
        End If
    End Sub

    ''' <summary>
    ''' On focus loss, reloads a fixed settings file only when the file exists and this box changed
    ''' OCR settings through a file or through format flags.
    ''' </summary>
    Private Sub ResetOcrSettings()
        If (IO.File.Exists("\FlashDisk\Windows\OCRSetting.ini")) Then
            If (EnableOcrSettingsFile OrElse _enableOcrFormatRegistrationNumbers) Then
                OcrSettings.LoadConfigFile("\FlashDisk\Windows\OCRSetting.ini")
                If (OccuredError(SHOW_ERROR)) Then
                    Return
                End If
            End If
        End If
    End Sub

#Region "Implementation of ILogItemControl"

    ''' <summary>
    ''' Log用テーブルへ保存するコントロール名を取得します。 
    ''' </summary>
    ''' <param name="index">要素が複数ある場合に指定する添字</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetControlName(index As Integer) As String Implements ILogItemControl.GetControlName
        Return Name
    End Function

    ''' <summary>
    ''' LOGテーブルへ保存する時のデータ型を取得します。 
    ''' </summary>
    ''' <param name="index">要素が複数ある場合に指定する添字</param>
    ''' <returns>LOGテーブルへ保存するデータ型</returns>
    ''' <remarks>初期値で失敗時ダイアログがでるため注意</remarks>
    Public Function GetLogTableFieldType(index As Integer) As Enums.SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType
        ' Returns Text for non-numeric modes, IntegerNumber for zero decimal places, and
        ' RealNumber otherwise. For example, ScanAndKeyNumeric with two places gives RealNumber.
        If (Not IsInputModeNumeric()) Then
            Return Enums.SqLiteFieldType.Text
        End If
        If (DecimalPlaces = MIN_DECIMAL_LIMIT) Then
            Return Enums.SqLiteFieldType.IntegerNumber
        End If
        Return Enums.SqLiteFieldType.RealNumber
    End Function

    ''' <summary>
    ''' LOGテーブルに保存するデータを取得します。 
    ''' </summary>
    ''' <param name="index">要素が複数ある場合に指定する添字</param>
    ''' <returns>保存するデータ</returns>
    ''' <remarks></remarks>
    Public Function GetLogData(index As Integer) As String Implements ILogItemControl.GetLogData
        ' The index is ignored. The log receives the shown text, which CheckAndFixDisplayText has
        ' already formatted when the input was committed.
        Return Text
    End Function

#End Region

    ''' <summary>
    ''' 表示されているテキストの正当性を確認し、必要な修正を施します。
    ''' </summary>
    ''' <returns>入力データの有効性を返します。</returns>
    Public Function CheckAndFixDisplayText() As Boolean
        ' The order matters: numeric syntax first, then the repdigit confirmation, then formatting
        ' that rewrites Text, and only then the full check, so the range and restriction checks
        ' see the formatted value.
        If (IsInputModeNumeric() AndAlso Not IsValidNumeric(Text)) Then
            Return False
        End If

        If (Not CheckRepdigit()) Then
            Return False
        End If

        If (IsInputModeNumeric()) Then
            Dim fixedText As String = ConvertToDisplayFormat(Text)
            ' ConvertToDisplayFormat parses through MathUtility, which reports failure through
            ' ErrorManager. On failure Text stays as typed.
            If (ErrorManager.GetError() <> Nothing) Then
                Return False
            End If
            Text = fixedText
        End If

        If (Not CheckValidInput(Text)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 文字列が有効な入力であるか確認
    ''' </summary>
    ''' <param name="checkTarget">確認する文字列 未入力の場合はNothing</param>
    ''' <param name="index">ロググリッドコントロールの場合に指定する添字</param>
    ''' <returns>入力データの有効性を返します。</returns>
    ''' <remarks></remarks>
    Public Function CheckValidInput(checkTarget As String, Optional index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput
        ' Nothing stands for no input and is always rejected.
        If (IsNothing(checkTarget)) Then
            Return False
        End If

        ' The wildcard restriction applies in every mode, before the numeric or byte checks.
        If (Not String.IsNullOrEmpty(InputRestriction) AndAlso Not StringUtility.IsEqualWildString(checkTarget, InputRestriction)) Then
            Return False
        End If

        If (IsInputModeNumeric()) Then
            If Not IsValidNumeric(checkTarget) Then
                Return False
            End If

            ' The text is parsed again after IsValidNumeric because the range check needs a
            ' Decimal. A parse error reported through ErrorManager rejects the input.
            Dim parsedValue As Decimal = MathUtility.ParseToDecimal(checkTarget)
            If ErrorManager.GetError() <> Nothing Then
                Return False
            End If

            If (Not CheckRange(parsedValue)) Then
                Return False
            End If
        Else
            ' Byte数チェック
            If _maxLength < StringUtility.GetByteCount(checkTarget) Then
                Return False
            End If

            ' 空禁止チェック
            If _isEmptyProhibited AndAlso checkTarget = String.Empty Then
                Return False
            End If
        End If

        ' イベントハンドラへの委譲
        Dim eventArgs = New DataInputEventArgs
        ' Subscribers have the final say: a DataInputCheck handler can reject otherwise valid
        ' input by setting Result to False.
        RaiseEvent DataInputCheck(Me, eventArgs)
        If Not eventArgs.Result Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 数値型に変換可能で、空白でない文字列かどうかを返す
    ''' </summary>
    ''' <param name="checkTarget"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsValidNumeric(checkTarget As String) As Boolean
        ' Null and empty text are rejected before MathUtility.IsNumeric is called.
        If String.IsNullOrEmpty(checkTarget) Then
            Return False
        End If
        If (Not MathUtility.IsNumeric(checkTarget)) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' 数値が範囲内に収まっているか確認します。
    ''' </summary>
    ''' <param name="checkTarget">確認したい数値</param>
    ''' <returns>収まっていればTrue</returns>
    ''' <remarks></remarks>
    Private Function CheckRange(checkTarget As Decimal) As Boolean
        ' The bounds come from Minimum and Maximum. The message appears only when
        ' IsShowOutOfRangeError is set, but the result is False either way.
        If (Not MathUtility.InRange(checkTarget, _minimum, _maximum)) Then
            If (_isShowOutOfRangeError) Then
                ShowMessageBox("範囲外の数値です。",
                               "警告",
                               MessageBoxButtons.OK,
                               MessageBoxIcon.Warning,
                               MessageBoxDefaultButton.Button1)
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Textに格納されている数値がゾロ目である場合、チェック対象か否かをチェック対象でない場合、確認ダイアログを表示してどちらであっても検出した旨を返します。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckRepdigit() As Boolean
        ' Returns True (accept) unless the mode is numeric, the check is on and the text is a
        ' repdigit. In that case the user's answer decides, and No is the default button.
        If (Not IsInputModeNumeric()) Then
            Return True
        End If
        If (Not _isCheckRepdigit) Then
            Return True
        End If
        If (Not StringUtility.ValidateNumericRepdigit(Text)) Then
            Return True
        End If
        If (ShowMessageBox("数値がゾロ目になっています。そのまま入力しますか？",
                           "警告",
                           MessageBoxButtons.YesNo,
                           MessageBoxIcon.Warning,
                           MessageBoxDefaultButton.Button2) = DialogResult.No) Then
            Return False
        End If
        Return True
    End Function

    Private Function ConvertToDisplayFormat(displayText As String) As String
        Dim decimalDigit As Integer
        ' Converting through Decimal with the invariant culture normalizes the text, then the
        ' digits after the point are padded or cut to DecimalPlaces. With two places, "12.5" has
        ' one digit, so ComplementDecimalDigit gives "12.50". With zero places, "12.345" has
        ' three, so TruncateDecimalDigit gives "12".
        Dim formattedText As String = MathUtility.ParseToDecimal(displayText).ToString(CultureInfo.InvariantCulture)
        decimalDigit = MathUtility.GetDecimalDigit(formattedText)

        If (decimalDigit < _decimalPlaces) Then
            Return ComplementDecimalDigit(formattedText, decimalDigit)
        End If
        If (_decimalPlaces < decimalDigit) Then
            Return TruncateDecimalDigit(formattedText, decimalDigit)
        End If
        Return formattedText
    End Function

    ''' <summary>
    ''' 小数点以下を修正します。（切り捨て）
    ''' </summary>
    ''' <param name="truncatingTarget">修正の対象となる文字列</param>
    ''' <param name="decimalDigit">修正の対象となる文字列の小数点以下の桁数</param>
    ''' <returns>修正された文字列</returns>
    ''' <remarks></remarks>
    Private Function TruncateDecimalDigit(truncatingTarget As String, decimalDigit As Integer) As String
        If (_decimalPlaces < decimalDigit) Then
            ' Removes the extra digits from the end without rounding. For example, "12.345" with
            ' one place loses two characters and becomes "12.3".
            truncatingTarget = truncatingTarget.Substring(0, truncatingTarget.Length - (decimalDigit - _decimalPlaces))
            ' With zero places the trailing separator is removed as well, so "12." becomes "12".
            If _decimalPlaces = MIN_DECIMAL_LIMIT Then
                truncatingTarget = truncatingTarget.Substring(0, truncatingTarget.Length - 1)
            End If
        End If
        Return truncatingTarget
    End Function

    ''' <summary>
    ''' 小数点以下を補完します。（0で補完）
    ''' </summary>
    ''' <param name="displayText">補完の対象となる文字列</param>
    ''' <param name="decimalDigit">補完の対象となる文字列の小数点以下の桁数</param>
    ''' <returns>補完された文字列</returns>
    ''' <remarks></remarks>
    Private Function ComplementDecimalDigit(displayText As String, decimalDigit As Integer) As String
        ' Integer text gets a separator first: "12" with two places becomes "12." and is then
        ' padded with two zeros to "12.00".
        If (decimalDigit = MIN_DECIMAL_LIMIT And Not CStr(displayText(displayText.Length - 1)) = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) Then
            displayText += CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        End If
        ' Pads with as many zeros as digits are missing. For example, "12.5" with three places
        ' gets two zeros and becomes "12.500".
        Return displayText.PadRight(displayText.Length + _decimalPlaces - decimalDigit, "0"c)
    End Function

    Private Function GetLogTableInputControl() As Enums.InputControl
        ' Uses the same conditions as GetLogTableFieldType, so the editor type matches the stored
        ' field type.
        If Not IsInputModeNumeric() Then
            Return Enums.InputControl.StringTextBox
        End If
        If (DecimalPlaces = MIN_DECIMAL_LIMIT) Then
            Return Enums.InputControl.IntegerTextBox
        End If
        Return Enums.InputControl.RealTextBox
    End Function

#Region "Implementation of ISharedParameterInputTool"

    Public Sub RegisterSharedParameter() Implements ISharedParameterInputTool.RegisterSharedParameter
        ' Does nothing unless IsShared. PreprocessEnterData calls it, so every commit stores the
        ' current Text under the key.
        If (Not _isShared) Then
            Return
        End If

        SharedParameterUtility.UpdateSharedParameter(_sharedParameterKey, Text, Text)

        ' A failure shows a message but doesn't block the commit that follows.
        If (ErrorManager.GetError() <> Nothing) Then
            ShowMessageBox("共有パラメーターの更新に失敗しました。")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' 警告ダイアログの表示
    ''' </summary>
    ''' <param name="message">メッセージ</param>
    ''' <remarks></remarks>
    Public Sub ShowMessageBox(message As String)
        ' Shorthand for a dialog with only an OK button, no title and no icon.
        ShowMessageBox(message, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>
    ''' 警告ダイアログの表示
    ''' </summary>
    ''' <returns>DialogResult</returns>
    ''' <remarks>ダイアログの表示中はキー入力操作が無効になります。</remarks>
    Public Function ShowMessageBox(message As String, title As String, buttonType As MessageBoxButtons,
                          icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
        ' While the dialog is up, _warningDisplay makes LostFocus return early and stops
        ' ChangeMode from reverting Text, because the dialog takes focus away from the box.
        _warningDisplay = True

        Dim beforeImeSetting As UInteger
        ' The mode and the key character setting are saved before the dialog and restored after
        ' it. GotFocus, which can run when focus returns, switches to tab transition and
        ' alphanumeric characters, so restoring here brings back the state from before the dialog.
        Dim beforeType = _keyOperationType
        beforeImeSetting = _currentImeSetting
        Dim dialogResult As DialogResult = MessageUtility.ShowMessage(message, title, buttonType, icon, defaultButton)
        ChangeMode(beforeType, True)
        SetKeyCharacter(beforeImeSetting)
        _warningDisplay = False

        Return dialogResult
    End Function

    ''' <summary>
    ''' キー操作の変更
    ''' </summary>
    ''' <param name="changedType">変更後のモードまたは状態</param>
    ''' <param name="isValidInput">キー操作の状態変更前に、有効なデータが入力されていたか<br />
    ''' このメソッドを手動で実行されるときは通常True、EditTextBox・ToolTipTextBoxのほか、<br />
    ''' 通常キー入力コントロールがOn/Offを切り替える際に編集中の値で共有パラメーターを更新する必要がある場合はFalse。</param>
    ''' <remarks></remarks>
    Public Sub ChangeMode(changedType As Enums.KeyOperationType, isValidInput As Boolean, Optional isDirectInput As Boolean = False)
        ' EditMode shows the caret, trying ShowCaret up to five times and stopping at the first
        ' success, then either selects the text or puts the caret at the end.
        If changedType = Enums.KeyOperationType.EditMode Then
            For index = 1 To SHOW_CARET_RETRY_MAX
                If NativeMethods.ShowCaret(Handle) Then Exit For
            Next

            SelectText(isDirectInput)
        Else
            '入力チェックに引っかかった時にキーロック状態になったら元に戻す
            If Not (_warningDisplay OrElse isValidInput) Then
                ' Reverts to the committed text only when the input was invalid and no dialog is
                ' showing. For example, leaving a numeric box that holds "abc" puts back the last
                ' accepted value.
                Text = _lastInputText
            End If

            ' Leaving edit mode always returns the keypad to alphanumeric characters; the call is
            ' skipped when that mode is already set.
            If _currentImeSetting <> NativeConstants.KEY_CHARACTER_ALPHANUMERIC Then
                SetKeyCharacter(NativeConstants.KEY_CHARACTER_ALPHANUMERIC)
            End If

            NativeMethods.HideCaret(Handle)
            SelectionLength = 0
        End If

        ' Stored after the caret work so DrawFocusFrame sees the new mode, and it shows no frame
        ' in edit mode.
        _keyOperationType = changedType
        DrawFocusFrame()
    End Sub

    Private Sub SelectText(isDirectInput As Boolean)
        ' Direct input puts the caret after the last character so typing appends. Otherwise all
        ' text is selected so typing overwrites it.
        If isDirectInput Then
            Me.Select(TextLength, 0)
        Else
            Me.SelectAll()
        End If
    End Sub

    Public Function EnterData() As Boolean
        ' Commits before asking listeners, so the shared parameter and _lastInputText are updated
        ' even if a DataInput handler then sets Result to False.
        PreprocessEnterData()
        Dim eventArgs = New DataInputEventArgs
        RaiseEvent DataInput(Me, eventArgs)
        ' The Enter and scan paths return without calling TransitFocus when this is False, so
        ' focus stays on this box.
        Return eventArgs.Result
    End Function

    Public Sub PreprocessEnterData()
        RegisterSharedParameter()

        _lastInputText = Text
    End Sub

    Private Function ExecuteIrregularFocusTransition() As Boolean
        Dim eventArgs = New FocusCancelEventArgs()

        RaiseEvent FocusTransitionRequested(Me, eventArgs)

        ' True means a handler moved focus itself, so TransitFocus skips the default move.
        Return eventArgs.Executed
    End Function

    ''' <summary>
    ''' 移動先を探してフォーカスを移します。
    ''' </summary>
    Public Sub TransitFocus()
        ' Leaves edit mode before moving. _controlledFocus tells LostFocus that code caused this
        ' departure.
        ChangeMode(Enums.KeyOperationType.TabTransition, True)

        _controlledFocus = True

        If Not ExecuteIrregularFocusTransition() Then
            FocusTransitionUtility.MoveNextControl(Me)
        End If
    End Sub

    ''' <summary>
    ''' 前のロジカルコントロールへフォーカスを移します。
    ''' </summary>
    Private Sub MovePreviousControl()
        _controlledFocus = True
        FocusTransitionUtility.MovePreviousControl(Me)
    End Sub

    ''' <summary>
    ''' 後ろのロジカルコントロールへフォーカスを移します。
    ''' </summary>
    Private Sub MoveNextControl()
        _controlledFocus = True
        FocusTransitionUtility.MoveNextControl(Me)
    End Sub

    ''' <summary>
    ''' 重複するデータがあるか
    ''' </summary>
    ''' <param name="btDataFormatControl">重複するデータがあるかチェックするコントロール</param>
    ''' <returns>重複するデータがあればTrue</returns>
    ''' <remarks></remarks>
    Public Function IsExistDuplicateData(btDataFormatControl As BtDataFormatControl) As Boolean
        If (Not PreventDuplicateReading) Then
            Return False
        End If
        ' HasSameControlValue reports errors through ErrorManager. An error and a duplicate both
        ' return True, each with its own warning.
        Dim existDuplicateData As Boolean = btDataFormatControl.HasSameControlValue(Me)
        Dim errorMessage = ErrorManager.GetError()
        If (errorMessage = Nothing AndAlso Not existDuplicateData) Then
            Return False
        End If
        If (errorMessage <> Nothing) Then
            ShowMessageBox(errorMessage,
                           "警告",
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Warning,
                           MessageBoxDefaultButton.Button1)
        ElseIf (existDuplicateData) Then
            ShowMessageBox("同じデータが存在します。入力データを確認してください。",
                           "警告",
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Warning,
                           MessageBoxDefaultButton.Button1)
        End If
        Return True
    End Function

#Region "Implementation of ICollationTarget"

    ''' <summary>
    ''' 集計の比較対象となる値を取得します。   
    ''' </summary>
    ''' <param name="index">要素が複数ある場合に指定する添字</param>
    ''' <returns>集計の比較対象</returns>
    ''' <remarks></remarks>
    Public Function GetCollationValue(index As Integer) As Object Implements ICollationTarget.GetCollationValue
        ' Collation compares the current shown text, the same value that goes to the log.
        Return GetLogData(index)
    End Function

    ''' <summary>
    ''' 集計の比較対象として保持している値の一覧を取得します。
    ''' </summary>
    ''' <param name="index">要素が複数ある場合に指定する添字</param>
    ''' <returns>集計の比較対象</returns>
    ''' <remarks></remarks>
    Public Function GetAllCollationValues(index As Integer) As List(Of Object) Implements ICollationTarget.GetAllCollationValues
        Return _collationValues
    End Function

    ''' <summary>
    ''' 集計の比較対象を追加します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddCollationValue() Implements ICollationTarget.AddCollationValue
        ' The list is created on the first add.
        If IsNothing(_collationValues) Then
            _collationValues = New List(Of Object)
        End If
        _collationValues.Add(GetCollationValue(0))
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 集計の比較対象を削除します。
    ''' </summary>
    ''' <param name="rowIndex">削除する行インデックス</param>
    ''' <remarks></remarks>
    Public Sub RemoveCollationValue(rowIndex As Integer) Implements ICollationTarget.RemoveCollationValue
        If (IsNothing(_collationValues)) Then
            Return
        End If
        ' Indexes at or past the count are ignored, and no count event is raised.
        If (_collationValues.Count <= rowIndex) Then
            Return
        End If

        _collationValues.RemoveAt(rowIndex)
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 集計の比較対象となる値をクリアします。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearCollationValue() Implements ICollationTarget.ClearCollationValue
        ' Clearing drops the list itself, so GetAllCollationValues returns Nothing until the next
        ' add.
        _collationValues = Nothing
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 集計処理が実行される際に一時的に有効化する業務ロジックコントロールを取得します。  
    ''' </summary>
    ''' <param name="index">要素が複数ある場合に指定する添字</param>
    ''' <returns>一時的に有効化するコントロール</returns>
    ''' <remarks></remarks>
    Public Function GetCollationInputControl(index As Integer) As Control Implements ICollationTarget.GetCollationInputControl
        ' The box serves as its own collation input control.
        Return Me
    End Function

#End Region

    Public Sub SetSearchResult(searchResult As DataTable, columnIndex As Integer) Implements ISearchViewDisplayControl.SetSearchResult
        If (searchResult Is Nothing) Then
            Return
        End If
        ' Only the first cell (row 0, column 0) is used, and an empty result leaves Text
        ' unchanged. The shown value is then appended to the collation values, so each non-empty
        ' result adds one entry.
        If (0 < searchResult.Rows.Count) Then
            If (searchResult.Columns.Count <= 0) Then
                Return
            End If
            Dim displayText As String = CStr(searchResult.Rows(0).Item(0))
            If (IsInputModeNumeric() AndAlso MathUtility.IsNumeric(displayText)) Then
                Text = ConvertToDisplayFormat(displayText)
            Else
                Text = displayText
            End If
            AddCollationValue()
        End If
    End Sub

#Region "Privateの入力制御に関するメソッド群"

    Private Function IsInputModeNumeric() As Boolean
        ' These two numeric modes share the numeric validation, formatting and log types.
        If _inputMode = Enums.InputMode.KeyNumeric OrElse _inputMode = Enums.InputMode.ScanAndKeyNumeric Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsInputModeKey() As Boolean
        ' Key-only modes. GotFocus turns the scanner off for them.
        If _inputMode = Enums.InputMode.KeyAlphanumeric OrElse _inputMode = Enums.InputMode.KeyNumeric Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function SetKeyCharacter(mode As UInteger) As Integer
        Dim returnValue As Integer
        returnValue = Display.btSetKeyCharacter(mode)
        ' _currentImeSetting is updated only when the native call returns 0, so it tracks the last
        ' mode that was actually applied.
        If (returnValue = 0) Then
            _currentImeSetting = mode
        End If
        Return returnValue
    End Function

    Private Sub DrawFocusFrame()
        ' The frame appears only when the box is focused and not editing. In edit mode ChangeMode
        ' shows the caret instead.
        If _keyOperationType = Enums.KeyOperationType.EditMode Then
            FocusFrameUtility.HideFocusFrame(Me)
        ElseIf (Focused) Then
            FocusFrameUtility.ShowFocusFrame(Me)
        Else
            FocusFrameUtility.HideFocusFrame(Me)
        End If
    End Sub

#End Region

#Region "Implementation of IDataFormatControl"

    ''' <summary>
    ''' 指定されたデータをコントロールに設定します。
    ''' </summary>
    ''' <param name="data">指定するデータ</param>
    ''' <remarks></remarks>
    Public Sub UpdateData(data As String)
        ' Sets both Text and the baseline, with no validation and no events.
        Text = data
        _lastInputText = data
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' フォーカス取得時のイベントハンドラ
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BaseTextBox_GotFocus(sender As Object, e As EventArgs) Handles MyBase.GotFocus
        ' Message display is turned off during the setup steps, and the previous value is restored
        ' in Finally even if a step throws.
        Dim savedDisableMessage As Boolean = MessageUtility.DisableMessage
        Try
            MessageUtility.DisableMessage = True

            ' Clears any flag left by an earlier move so this focus starts as not code-driven.
            _controlledFocus = False

            ' Attaches OnScanned to the dispatcher's scan event through the handler wired in the
            ' constructor.
            RaiseEvent AttachScanEvent(Me, e)

            ChangeMode(Enums.KeyOperationType.TabTransition, True)

            ' Device settings are pushed on every focus and undone in LostFocus.
            SetCodeReadSettings()
            SetOcrSettings()

            Dim flag As UInteger = 0
            If IsInputModeKey() Then
                Bt.ScanLib.Control.btScanDisable()
            Else
                Bt.ScanLib.Control.btScanEnable()
            End If

            If _inputMode = Enums.InputMode.ScanAlphanumeric Then
                ' Only ScanAlphanumeric builds a non-zero mask from these fixed bits; all other
                ' modes leave it at 0.
                flag = flag Or 512UI Or 1UI Or 2UI Or 4UI Or 8UI Or 16UI Or 32UI Or 64UI Or 128UI Or 256UI Or 131072UI Or 65536UI
            End If

            ' Xor with all bits set enables every key except those in the mask. With a mask of 0,
            ' all keys are enabled.
            Device.btSetKeyEnable(UInteger.MaxValue Xor flag)

            SetKeyCharacter(NativeConstants.KEY_CHARACTER_ALPHANUMERIC)
            _warningDisplay = False
            ' Focus colors go straight to the base properties so the stored unfocused colors stay
            ' intact.
            MyBase.ForeColor = _focusedForeColor
            MyBase.BackColor = _focusedBackColor
        Finally
            MessageUtility.DisableMessage = savedDisableMessage
        End Try
    End Sub

    Private Sub BaseTextBox_LostFocus(sender As Object, e As EventArgs) Handles MyBase.LostFocus
        Dim savedDisableMessage As Boolean = MessageUtility.DisableMessage
        Try
            ' When the focus loss comes from this box's own dialog, validation and restoring are
            ' skipped. The Finally block still redraws the frame and detaches the scan handler.
            If _warningDisplay Then
                Return
            End If
            MessageUtility.DisableMessage = True
            ' The validation result decides whether ChangeMode keeps the text or reverts it to
            ' _lastInputText.
            ChangeMode(Enums.KeyOperationType.TabTransition, CheckAndFixDisplayText())

            ' Scanning stays on after leaving only in scan modes where OCR is not disabled and
            ' focus left without a code-driven move.
            If InputMode = Enums.InputMode.KeyNumeric OrElse InputMode = Enums.InputMode.KeyAlphanumeric Then
                Bt.ScanLib.Control.btScanDisable()
            ElseIf OcrEnableType = Enums.OcrEnableType.Disable Then
                Bt.ScanLib.Control.btScanDisable()
            Else
                If _controlledFocus Then
                    Bt.ScanLib.Control.btScanDisable()
                Else
                    Bt.ScanLib.Control.btScanEnable()
                End If
            End If

            _controlledFocus = False

            ' Puts back the device settings that GotFocus changed.
            ResetCodeReadSettings()
            ResetOcrSettings()

            MyBase.ForeColor = _foreColor
            MyBase.BackColor = _backColor
        Finally
            DrawFocusFrame()
            RaiseEvent DetachScanEvent(Me, e)
            MessageUtility.DisableMessage = savedDisableMessage
        End Try
    End Sub

    Private Sub BaseTextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp

        ' The language check tests the prefix of TerminalSetting.OS_LANGUAGE_NAME, ignoring case.
        If CInt(e.KeyCode) = CHAR_KEY Then  ' CHAR_KEY = &H97
            If (TerminalSetting.OS_LANGUAGE_NAME.StartsWith("ja", StringComparison.OrdinalIgnoreCase)) Then
                ' 日本語は2種類♬
                If (_currentImeSetting = NativeConstants.KEY_CHARACTER_ALPHANUMERIC) Then
                    ' 6→5へ
                    SetKeyCharacter(5)
                Else
                    ' 5(名称未定) →6へ
                    SetKeyCharacter(NativeConstants.KEY_CHARACTER_ALPHANUMERIC)
                End If
            Else
                ' 中国語は5種類
                Display.btGetKeyCharacter(_currentImeSetting)
            End If
        End If
    End Sub

    Public Sub BaseTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Dim changeModeAction As Action(Of Enums.KeyOperationType, Boolean, Boolean)

        ' Keys already marked handled are ignored.
        If e.Handled Then
            Return
        End If

        Select Case e.KeyCode
            Case Keys.Enter
                ' Invalid input keeps the user in edit mode with all text selected for retyping.
                If (Not CheckAndFixDisplayText()) Then
                    ChangeMode(Enums.KeyOperationType.EditMode, True)
                    SelectAll()
                    Return
                End If

                ' If a DataInput handler sets Result to False, focus stays here; otherwise it
                ' moves on.
                If (Not EnterData()) Then
                    Return
                End If

                TransitFocus()
            Case Keys.Up
                ' Up and Down always move focus, even in edit mode. Left and Right move focus only
                ' outside edit mode, so while editing they move the caret.
                e.Handled = True
                MovePreviousControl()
            Case Keys.Down
                e.Handled = True
                MoveNextControl()
            Case Keys.Left
                If (_keyOperationType <> Enums.KeyOperationType.EditMode) Then
                    e.Handled = True
                    MovePreviousControl()
                End If
            Case Keys.Right
                If (_keyOperationType <> Enums.KeyOperationType.EditMode) Then
                    e.Handled = True
                    MoveNextControl()
                End If
            ' F1, F3 and F4 do nothing in this handler.
            Case Keys.F1, Keys.F3, Keys.F4
            Case Keys.F2
                If (IsEditOnF2) Then    '標準部品に対するF2キーの挙動
                    If (_keyOperationType = Enums.KeyOperationType.TabTransition) Then
                        ChangeMode(Enums.KeyOperationType.EditMode, True)

                    Else
                        ChangeMode(Enums.KeyOperationType.TabTransition, True)
                    End If
                End If

            Case Else
                ' The first key outside edit mode selects all text so the typed character replaces
                ' it. BeginInvoke then enters edit mode after this event finishes, with direct
                ' input, so the caret ends up after the new text.
                If (_keyOperationType <> Enums.KeyOperationType.EditMode) Then
                    SelectAll()
                    changeModeAction = AddressOf ChangeMode
                    BeginInvoke(changeModeAction, Enums.KeyOperationType.EditMode, True, True)
                End If
        End Select
    End Sub

    Private Sub BaseTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' Swallows the carriage return so the Multiline box doesn't insert a line break; KeyDown
        ' handles Enter.
        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region "IBtBarCodeScanable Members"

    ''' <summary>
    ''' 対象コントロールが参照するバーコードイベントを有効にします。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AttachEvent(sender As Object, e As EventArgs)
        ' The flag keeps the dispatcher to at most one OnScanned subscription from this box, even
        ' if focus events repeat.
        If Not _scannedEventAttatched Then
            AddHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, AddressOf OnScanned
        End If

        _scannedEventAttatched = True
    End Sub

    ''' <summary>
    ''' 対象コントロールが参照するバーコードイベントを無効にします。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DetachEvent(sender As Object, e As EventArgs)
        If _scannedEventAttatched Then
            RemoveHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, AddressOf OnScanned
        End If

        _scannedEventAttatched = False
    End Sub

    Public Sub OnScanned(result As Integer)
        Dim readData As String = ReadScanData()
        ' Same path as Enter: validate, commit through EnterData, then move on. Invalid data
        ' leaves the box in edit mode with all text selected.
        If Not ValidateScanning(result, readData) Then
            Return
        End If

        Text = readData

        ' The ErrorManager check catches an error from reading or setting the data before
        ' validation runs.
        If ErrorManager.GetError() <> Nothing OrElse Not CheckAndFixDisplayText() Then
            ChangeMode(Enums.KeyOperationType.EditMode, True)
            SelectAll()
            Return
        End If

        If (Not EnterData()) Then
            Return
        End If

        TransitFocus()
    End Sub

    Public Function ReadScanData() As String
        Dim readData As String
        ' Full range reads through ReadResultProcessor using the full detection settings; other
        ' ranges read directly.
        If ScanRangeType = Enums.ScanRangeType.Full Then
            Dim processor = New ReadResultProcessor(_fullDetectionCount, _fullDetectionSettings)
            readData = processor.Exec()
        Else
            readData = ReadableCodeSettings.ReadScanData()
        End If

        ' ExtractScanData is the override point for reshaping the read data; the base version
        ' returns it unchanged.
        Return ExtractScanData(readData)
    End Function

    Protected Overridable Function ExtractScanData(data As String) As String
        Return data
    End Function

    Public Function ValidateScanning(result As Integer, readData As String) As Boolean
        Dim bResult As Boolean
        ' Result 0 accepts only non-empty data; 1 or 2 show a read-failure warning; 3 and any
        ' other code reject silently.
        Select Case result
            Case 0
                bResult = Not String.IsNullOrEmpty(readData)
            Case 3
                bResult = False
            Case 1, 2
                ShowMessageBox("コードの読取に失敗しました。", "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                bResult = False
            Case Else
                bResult = False
        End Select
        Return bResult
    End Function

#End Region

    ''' <summary>
    ''' Enabledの変更時、Disableならグレーアウトする処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BaseTextBox_EnabledChanged(sender As Object, e As EventArgs) Handles MyBase.EnabledChanged
        ' A disabled box uses the system gray colors, and enabling restores the stored unfocused
        ' colors.
        If Enabled Then
            MyBase.ForeColor = _foreColor
            MyBase.BackColor = _backColor
        Else
            MyBase.ForeColor = SystemColors.GrayText
            MyBase.BackColor = SystemColors.Control
        End If
    End Sub

    ''' <summary>
    ''' TabStopプロパティ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows Property TabStop As Boolean Implements ICollationTarget.TabStop
        Get
            ' TabStop, TabIndex and Visible are shadowed only so the interfaces can expose the
            ' base properties.
            Return MyBase.TabStop
        End Get
        Set(value As Boolean)
            MyBase.TabStop = value
        End Set
    End Property

    ''' <summary>
    ''' TabIndex (変更してはいけないプロパティ)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows Property TabIndex As Integer Implements IBtInputControl.TabIndex
        Get
            Return MyBase.TabIndex
        End Get
        Set(value As Integer)
            MyBase.TabIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Visible プロパティ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows Property Visible As Boolean Implements IBtInputControl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
        End Set
    End Property


    Public Property IsPartOfControl As Boolean Implements IBtInputControl.IsPartOfControl
        Get
            Return _isPartOfControl
        End Get
        Set(value As Boolean)
            _isPartOfControl = value
        End Set
    End Property


End Class
