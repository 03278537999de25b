''' <summary>
''' Holds application-wide fixed settings as Public constants and Shared ReadOnly values. They cover
''' the transmission route, language and encoding names, numbered drive prefixes with their matching
''' Windows folders, the log location, window size, focus and grid colors, and the OCR settings
''' file. They also cover separators, master table names, connection caching, communication error
''' logging, date formats and realtime and Bluetooth communication. Nothing here changes at run
''' time; OS_LANGUAGE_NAME is captured from CurrentUICulture once, when the type initializes, so a
''' later culture change is not reflected. Each "N:" drive prefix is paired with a folder that ends
''' in "drvN", so the two lists must be edited together.
''' </summary>
Public Class TerminalSetting

#Region "CONSTS"

    ''' <summary>
    ''' 配信要求コマンドの送信経路 - USB接続モード
    ''' </summary>
    Public Const DEFAULT_ROUTE_TYPE As App.Enums.TransmissionRouteType = App.Enums.TransmissionRouteType.UsbCom

    ''' <summary>OSの言語名</summary>
    Public Shared ReadOnly OS_LANGUAGE_NAME As String = Globalization.CultureInfo.CurrentUICulture.Name

    ''' <summary>アプリの言語名</summary>
    Public Const APP_LANGUAGE_NAME As String = "ja"

    ''' <summary>エンコード名</summary>
    Public Const ENCODE_NAME As String = "shift_jis"

    ''' <summary>読み込みエンコード名</summary>
    Public Const SCAN_ENCODE_NAME As String = "shift_jis"

    ''' <summary>Windowsパス(ドライブNo0)</summary>
    Public Const PATH_WINDOWS_DRIVE_NO_0 As String = "\FlashDisk\BT_FILES\drv0\"

    ''' <summary>Windowsパス(ドライブNo1)</summary>
    Public Const PATH_WINDOWS_DRIVE_NO_1 As String = "\FlashDisk\BT_FILES\drv1\"

    ''' <summary>Windowsパス(ドライブNo2)</summary>
    Public Const PATH_WINDOWS_DRIVE_NO_2 As String = "\RamDisk\BT_FILES\drv2\"

    ''' <summary>Windowsパス(ドライブNo3)</summary>
    Public Const PATH_WINDOWS_DRIVE_NO_3 As String = "\FlashDisk\BT_FILES\drv3\"

    ''' <summary>Windowsパス(ドライブNo5)</summary>
    Public Const PATH_WINDOWS_DRIVE_NO_5 As String = "\SDCard\BT_FILES\drv5\"

    ''' <summary>パス-ドライブNo0</summary>
    Public Const PATH_DRIVE_NO_0 As String = "0:"

    ''' <summary>パス-ドライブNo1</summary>
    Public Const PATH_DRIVE_NO_1 As String = "1:"

    ''' <summary>パス-ドライブNo2</summary>
    Public Const PATH_DRIVE_NO_2 As String = "2:"

    ''' <summary>パス-ドライブNo3</summary>
    Public Const PATH_DRIVE_NO_3 As String = "3:"

    ''' <summary>パス-ドライブNo5</summary>
    Public Const PATH_DRIVE_NO_5 As String = "5:"
    ''' ログ格納先ドライブNo
    Public Const PATH_LOG_WINDOWS_FOLDER As String = "\FlashDisk\BT_FILES\drv1\"
    ''' <summary>
    ''' Must stay consistent with PATH_LOG_WINDOWS_FOLDER, which ends in drv1, and with
    ''' PATH_LOG_DRIVE_NO_FOLDER, which is "1:". Moving the log drive means changing all three
    ''' together.
    ''' </summary>
    Public Const PATH_LOG_DRIVE_NO As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1
    ''' ログ格納先ドライブNoパス
    Public Const PATH_LOG_DRIVE_NO_FOLDER As String = PATH_DRIVE_NO_1

    ''' アプリの画面サイズ
    Public Shared ReadOnly WINDOW_SIZE As Drawing.Size = New Drawing.Size(240, 320)

    ''' パッシブモード状態
    Public Const IS_PASSIVE_MODE As Boolean = True

    ''' フォーカス時の枠線色
    Public Shared ReadOnly FRAME_COLOR As Drawing.Color = Drawing.Color.Blue

    ''' フォーカス時の枠線幅
    Public Const FOCUS_BORDER_WIDTH As Integer = 2

    ''' グリッドの明るいグレーのタイトル前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_TITLE_LIGHT_GRAY As Drawing.Color = Drawing.Color.Black
    ''' グリッドの明るいグレーのタイトル背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_TITLE_LIGHT_GRAY As Drawing.Color = Drawing.Color.LightGray
    ''' グリッドの明るいグレーのデータ前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_DATA_LIGHT_GRAY As Drawing.Color = Drawing.Color.Black
    ''' グリッドの明るいグレーのデータ背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_DATA_LIGHT_GRAY As Drawing.Color = Drawing.Color.WhiteSmoke

    ''' グリッドの青のタイトル前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_TITLE_BLUE As Drawing.Color = Drawing.Color.White
    ''' グリッドの青のタイトル背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_TITLE_BLUE As Drawing.Color = Drawing.Color.Blue
    ''' グリッドの青のデータ前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_DATA_BLUE As Drawing.Color = Drawing.Color.Black
    ''' グリッドの青のデータ背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_DATA_BLUE As Drawing.Color = Drawing.Color.LightCyan

    ''' グリッドの赤のタイトル前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_TITLE_RED As Drawing.Color = Drawing.Color.White
    ''' グリッドの赤のタイトル背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_TITLE_RED As Drawing.Color = Drawing.Color.Red
    ''' グリッドの赤のデータ前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_DATA_RED As Drawing.Color = Drawing.Color.Black
    ''' グリッドの赤のデータ背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_DATA_RED As Drawing.Color = Drawing.Color.MistyRose

    ''' グリッドの緑のタイトル前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_TITLE_GREEN As Drawing.Color = Drawing.Color.White
    ''' グリッドの緑のタイトル背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_TITLE_GREEN As Drawing.Color = Drawing.Color.Green
    ''' グリッドの緑のデータ前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_DATA_GREEN As Drawing.Color = Drawing.Color.Black
    ''' グリッドの緑のデータ背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_DATA_GREEN As Drawing.Color = Drawing.Color.Honeydew

    ''' グリッドの橙のタイトル前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_TITLE_ORANGE As Drawing.Color = Drawing.Color.White
    ''' グリッドの橙のタイトル背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_TITLE_ORANGE As Drawing.Color = Drawing.Color.DarkOrange
    ''' グリッドの橙のデータ前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_DATA_ORANGE As Drawing.Color = Drawing.Color.Black
    ''' グリッドの橙のデータ背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_DATA_ORANGE As Drawing.Color = Drawing.Color.PapayaWhip

    ''' グリッドの暗いグレーのタイトル前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_TITLE_DARK_GRAY As Drawing.Color = Drawing.Color.White
    ''' グリッドの暗いグレーのタイトル背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_TITLE_DARK_GRAY As Drawing.Color = Drawing.Color.DimGray
    ''' グリッドの暗いグレーのデータ前景色
    Public Shared ReadOnly FORE_COLOR_GRID_BOX_DATA_DARK_GRAY As Drawing.Color = Drawing.Color.Black
    ''' グリッドの暗いグレーのデータ背景色
    Public Shared ReadOnly BACK_COLOR_GRID_BOX_DATA_DARK_GRAY As Drawing.Color = Drawing.Color.Gainsboro

    ''' OCR設定ファイル
    Public Const DEFAULT_OCR_SETTING_INI_FILE As String = "\FlashDisk\Windows\OCRSetting.ini"

#Region "composite transaction"
    ''' <summary>
    ''' EAN128 and composite data use the same separator byte, while full detection uses a different
    ''' one. They are typed as Byte rather than Char.
    ''' </summary>
    Public Const SEPARATOR_EAN128 As Byte = &H20
    Public Const SEPARATOR_FULLDETECTION As Byte = &H0
    Public Const SEPARATOR_COMPOSITE As Byte = &H20
#End Region

#Region "Upload Data"
    ''' <summary>
    ''' 製品マスタデータのテーブル名
    ''' </summary>
    ''' <remarks>SQLiteで扱われる sqlスクリプトは小文字を扱われる</remarks>
    Public Const MASTER_TABLE_NAME As String = "htdat"
    ''' <summary>
    ''' 品名チェックマスタデータのテーブル名
    ''' </summary>
    ''' <remarks>SQLiteで扱われる sqlスクリプトは小文字を扱われる</remarks>
    Public Const MASTER_CHECK_TABLE_NAME As String = "pkdat"
#End Region

#Region "Cache Connection"
    ''' <summary>
    ''' キャッシュする接続の最大数を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MAX_CACHED_CONNECTION As Integer = 7
#End Region

#Region "Communication With Server"
    ''' <summary>
    ''' Enable Communication Error Log
    ''' </summary>
    ''' <remarks>Save Error Log when Communicate With Server</remarks>
    Public Const ENABLE_COMMUNICATION_ERROR_LOG As Boolean = True
    ''' <summary>
    ''' Max row count in Communication Error Log file
    ''' </summary>
    ''' <remarks>When a Error Log file reachs this row count, start saving Error Log to another file</remarks>
    Public Const MAX_COMMUNICATION_ERROR_LOG_ROW_COUNT As Integer = 100
    ''' <summary>
    ''' Logging Result Max Byte
    ''' The maximum amount of characters allowed to record before the data must be wrapped
    ''' When the error text exceeds, the first half of it will be displayed
    ''' and the remaining will be displayed on the next right 12 screen.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MAX_RECORED_BYTES As Integer = 7680
#End Region

#Region "Date Format"
    ''' <summary>
    ''' The default and system formats are currently identical. GetSystemDate in
    ''' SystemParameterUtility passes the enum values directly instead of these constants, so
    ''' changing them does not alter that output.
    ''' </summary>
    Public Const DEFAULT_DATE_PATTERN As App.Enums.DatePattern = App.Enums.DatePattern.YYYYMMDD
    Public Const DEFAULT_DATE_SEPARATOR As App.Enums.DateSeparator = App.Enums.DateSeparator.Slash
    Public Const SYSTEM_DATE_PATTERN As App.Enums.DatePattern = App.Enums.DatePattern.YYYYMMDD
    Public Const SYSTEM_DATE_SEPARATOR As App.Enums.DateSeparator = App.Enums.DateSeparator.Slash
#Region "Send_Data_AcceptanceAndShipping"
    ''' <summary>
    ''' A .NET custom format string giving a four-digit year followed by a two-digit month and day,
    ''' with no separators: always eight digits. Uppercase MM is the month; lowercase mm would be
    ''' minutes.
    ''' </summary>
    Public Const CSV_APPEND_DATE_FORMAT As String = "yyyyMMdd"
#End Region
#End Region

#Region "REALTIME COMMUNICATION SETTING"

    Public Const BLUETOOTH_BD_ADDRESS As String = ""
    ''' <summary>
    ''' The Bluetooth retry count and timeout are kept separate from the realtime ones below, so
    ''' each route can be tuned on its own.
    ''' </summary>
    Public Const BLUETOOTH_RETRY_COUNT As Integer = 2
    Public Const BLUETOOTH_TIMEOUT As Integer = 10
    ''' <summary>
    ''' When False, the try-connect-and-disconnect behavior named by this constant is turned off for
    ''' Bluetooth sends.
    ''' </summary>
    Public Const BLUETOOTH_SEND_TRY_CONNECT_AND_DISCONNECT As Boolean = False
    ''' <summary>
    ''' The realtime retry count matches the Bluetooth retry count, but the timeout is shorter at 7
    ''' against 10.
    ''' </summary>
    Public Const REALTIME_RETRY_COUNT As Integer = 2
    Public Const REALTIME_TIMEOUT As Integer = 7
    ''' <summary>
    ''' Selects the Always mode for showing the communication error screen during realtime
    ''' communication.
    ''' </summary>
    Public Const REALTIME_DISPLAY_ERROR_SCREEN As App.Enums.CommunicationErrorDisplayMode = App.Enums.CommunicationErrorDisplayMode.Always
#End Region

#End Region

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

#End Region

End Class
