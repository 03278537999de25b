Public Class MessageResources
    ''' <summary>
    ''' バックライトのリストアイテム
    ''' </summary>
    Public Shared ReadOnly BACK_LIGHT_SELECTION_ITEM As List(Of List(Of String)) = New List(Of List(Of String))(New List(Of String)() { _
                                                                                                New List(Of String)(New String() {"1", "普通"}), _
                                                                                                New List(Of String)(New String() {"6", "明るい"}), _
                                                                                                New List(Of String)(New String() {"8", "最も明るい"}) _
                                                                                                })
    ''' <summary>
    ''' 操作音のリストアイイテム
    ''' </summary>
    Public Shared ReadOnly OPERATION_SOUND_SELECTION_ITEM As List(Of List(Of String)) = New List(Of List(Of String))(New List(Of String)() { _
                                                                                                New List(Of String)(New String() {"0", "オフ"}), _
                                                                                                New List(Of String)(New String() {"1", "小"}), _
                                                                                                New List(Of String)(New String() {"2", "中"}), _
                                                                                                New List(Of String)(New String() {"3", "大"}) _
                                                                                                })
    ''' <summary>
    ''' 読み取り時操作音のリストアイテム
    ''' </summary>
    Public Shared ReadOnly SCAN_SOUND_SELECTION_ITEM As List(Of List(Of String)) = New List(Of List(Of String))(New List(Of String)() { _
                                                                                                New List(Of String)(New String() {"0", "オフ"}), _
                                                                                                New List(Of String)(New String() {"1", "小"}), _
                                                                                                New List(Of String)(New String() {"2", "中"}), _
                                                                                                New List(Of String)(New String() {"3", "大"}) _
                                                                                                })

#Region "重大エラー(システムエラー)"
    ''' <summary>
    ''' 多重起動発生時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_MULTIPLE_RUN As String = "多重起動できません。"
    ''' <summary>
    ''' 異常エラー発生時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_INVALID As String = "不明なエラーが発生しました。アプリを再起動します。"
    ''' <summary>
    ''' アプリケーション起動に失敗した場合に表示するエラーメッセージ
    ''' </summary>
    Public Const ERROR_FAILED_TO_START As String = "アプリの起動に失敗しました。終了します。"
	''' <summary>
    ''' デザインツールで新規作成した設定ファイルが読み込めない場合に表示するエラーメッセージ
    ''' </summary>
    Public Const ERROR_NOT_SUPPORT_DESIGNTOOL As String = "現在のバージョンは、BT-H1Aに対応していません。"

    ''' <summary>
    ''' 試用版警告メッセージ
    ''' </summary>
    Public Const WARNING_TRIAL_EDITION As String = "このアプリケーションは試用版です。"

    ''' <summary>
    ''' アプリケーション終了確認メッセージ
    ''' </summary>
    Public Const QUESTION_APPLICATION_EXIT As String = "終了しますか？"
#End Region

#Region "システム(システム設定)"
    ''' <summary>
    ''' WakeUp通信できない場合のエラー
    ''' </summary>
    Public Const CANNOT_WAKEUP_RESET As String = "ファイルの送受信中、もしくはダイアログ表示時はWakeUp通信ができません。"
	''' <summary>
    ''' クレードル接続時エラー
    ''' </summary>
    Public Const ERROR_CRADLE_TRANSMISSION As String = "データ通信中は他の通信ができません。データ通信の終了後、再度操作をしてください。"

    ''' <summary>
    ''' データベースに既に同じデータが入っている場合表示するエラーメッセージ
    ''' </summary>
    Public Const ERROR_DUPLICATE_DATA As String = "同じデータが存在します。入力データを確認してください。"

    ''' <summary>
    ''' エラー無しの時にメッセージを表示したくないケースのエラーメッセージ
    ''' </summary>
    Public Const ERROR_NONE As String = Nothing

    ''' <summary>
    ''' 文字列から日付への変換に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_CONVERT_STRING_TO_DATE As String = "日付への変換に失敗しました。"
    ''' <summary>
    ''' 文字列から時刻への変換に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_CONVERT_STRING_TO_TIME As String = "時間への変換に失敗しました。"
    ''' <summary>
    ''' 日付型から書式付日付型への変換に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_FORMAT_DATE As String = "日付フォーマットへの変換に失敗しました。"
    ''' <summary>
    ''' 時刻型から書式付時刻型への変換に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_FORMAT_TIME As String = "時間フォーマットへの変換に失敗しました。"

    ''' <summary>
    ''' テーブルの作成に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_CREATE_TABLE As String = "データベースの作成に失敗しました。"
    ''' <summary>
    ''' テーブルの削除に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_DROP_TABLE As String = "データベースの削除に失敗しました。"

    ''' <summary>
    ''' 行の追加に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_INSERT_RECORD As String = "行の追加に失敗しました。"
    ''' <summary>
    ''' 行の削除に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_DELETE_RECORD As String = "行の削除に失敗しました。"
    ''' <summary>
    ''' 行数の取得に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_SELECT_COUNT As String = "行数の取得に失敗しました。"
    ''' <summary>
    ''' 行の取得に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_SELECT_VALUES As String = "行の取得に失敗しました。"
    ''' <summary>
    ''' 行の更新に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_UPDATE_VALUE As String = "行の更新に失敗しました。"
    ''' <summary>
    ''' テーブル情報の取得に失敗した時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_GET_COLUMN_INFO As String = "データベース情報の取得に失敗しました。"
    ''' <summary>
    ''' データベースのオープンに失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_OPEN_DB As String = "データベースのオープンに失敗しました。"
    ''' <summary>
    ''' データベースのクローズに失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_CLOSE_DB As String = "データベースのクローズに失敗しました。"

    ''' <summary>
    ''' 出力データに不正なデータが含まれていた場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_OUTPUT_INVALID_VALUE As String = "出力データに不正なデータが含まれています。"
    ''' <summary>
    ''' LR1へのデータ出力に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_WRITE_LOG As String = "データ出力に失敗しました。"
    ''' <summary>
    ''' LR1へのデータ出力に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_WRITE_LOG_DUPLICATED As String = "同じデータが存在します。入力データを確認してください。"
    ''' <summary>
    ''' 出力データフォーマットのセットに失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_CREATE_LOG_FORMAT_INFO As String = "出力データのフォーマット情報の作成に失敗しました。"
    ''' <summary>
    ''' バックアップデータ作成に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_BACKUP_DATA As String = "送信済みデータのバックアップに失敗しました。"
    ''' <summary>
    ''' バックアップデータ削除に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_DELETE_BACKUP_DATA As String = "1週間経過したバックアップデータの削除に失敗しました。"
    ''' <summary>
    ''' 出力データが最大長を超えた時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_WRITE_LOG_SIZEOVER As String = "出力データの最大サイズを超えています。"
    ''' <summary>
    ''' 入力値が不正な場合表示するメッセージ
    ''' </summary>
    Public Const ERROR_INVALID_INPUT As String = "データが不正です。入力データを確認してください。"
    ''' <summary>
    ''' {0}入力値が不正な場合表示するメッセージ
    ''' </summary>
    Public Const ERROR_INVALID_INPUT_TARGET As String = "{0}のデータが不正です。入力データを確認してください。"
    ''' <summary>
    ''' 出力データ中に存在しないデータが含まれていた場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_NOFIELD_IN_DATAFORMAT As String = "{0}が出力データに存在しません。データ出力フォーマットの設定を確認してください。"
    ''' <summary>
    ''' 出力データの生成に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_GET_FORMATTED_LOG_DATA As String = "出力データの作成に失敗しました。"

    ''' <summary>
    ''' 四則演算かつ数値に変換できない場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_ABNORMAL_CALCULATION As String = "データ出力時の演算処理に失敗しました。"

#End Region

#Region "システム(スキャナー設定ファイル)"

#Region "OCRフォーマット"
    ''' <summary>
    ''' OCR読み取り有効/無効を設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_ENABLE As String = "OCR読取組合せの設定に失敗しました。"
    ''' <summary>
    ''' OCR認識パターンを設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_PATTERN As String = "OCR認識パターンの設定に失敗しました。"
    ''' <summary>
    ''' OCR読取確認画面表示を設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_OUT_DISP_CHECK As String = "OCR読取確認画面表示の設定に失敗しました。"
    ''' <summary>
    ''' OCR西暦年を設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_DIGIT_AD_TYPE As String = "OCR西暦年の設定に失敗しました。"
    ''' <summary>
    ''' OCR日にち表記の有・無を設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_DAY_EXIST_TYPE As String = "OCR日にち表記の設定に失敗しました。"
    ''' <summary>
    ''' OCRの1桁の月・日を読み取りフラグを設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_READ_ONE_DEGIT_MONTH_AND_DAY As String = "OCRの1桁の月・日の読み取りフラグの設定に失敗しました。"
    ''' <summary>
    ''' OCR出力パターンを設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_OUTPUT_DATE_PATTERN As String = "OCR出力パターンの設定に失敗しました。"
    ''' <summary>
    ''' OCR出力セパレーターを設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_OUTPUT_DATE_SEPARATOR As String = "OCR出力セパレーターの設定に失敗しました。"
    ''' <summary>
    ''' OCR設定ファイルの読み込みに失敗した場合のエラーメッセージ
    ''' </summary>
    Public Const ERROR_LOAD_OCR_CONFIG_FILE As String = "OCR設定ファイルの読み込みに失敗しました。"
    ''' <summary>
    ''' OCRのフォーマットの有効/無効を設定する際のエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_OCR_ENABLE_FORMAT As String = "OCRフォーマットの有効/無効の設定に失敗しました。"
#End Region

    '''<summary>
    '''常駐スキャン設定の失敗時エラーメッセージ
    '''</summary>
    Public Const ERROR_SET_SERVICE_ENABLE As String = "常駐スキャン機能の設定に失敗しました。"
    '''<summary>
    '''常駐スキャン設定取得の失敗時エラーメッセージ
    '''</summary>
    Public Const ERROR_GET_SERVICE_ENABLE As String = "常駐スキャン機能の取得に失敗しました。"
    ''' <summary>
    ''' 読取コード種別の設定失敗時エラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_ENABLE_SYMBOLS As String = "読取コード種別の設定に失敗しました。"
    ''' <summary>
    ''' 読取コード種別の取得失敗時エラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_ENABLE_SYMBOLS As String = "読取コード種別の取得に失敗しました。"
    ''' <summary>
    ''' スキャンモード設定失敗時エラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_SCANMODE As String = "読取モードの設定に失敗しました。"
    ''' <summary>
    ''' スキャンモード設定取得失敗時エラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_SCANMODE As String = "読取モードの取得に失敗しました。"

    ''' <summary>
    ''' 共有パラメーター情報が見つからない場合表示するメッセージ
    ''' </summary>
    Public Const MESSAGE_NOT_FOUND_SHARED_PARAMETER As String = "（未設定）"
    ''' <summary>
    ''' 共有パラメータ情報の更新に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_UPDATE_SHARED_PARAMETER As String = "共有パラメーターの更新に失敗しました。"

    ''' <summary>
    '''システム設定画面で、システムパラメーターメニューの取得失敗時エラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_SYSTEM_PARAMETER As String = "システム設定の取得に失敗しました。"
    ''' <summary>
    ''' システム設定画面で、システムパラメーターメニューのバックライト設定の設定時に発生するエラーメッセージ 
    ''' </summary>
    Public Const ERROR_SET_BACKLIGHT_SETTINGS As String = "バックライト設定の反映に失敗しました。"
    ''' <summary>
    ''' システム設定画面で、バックライト設定の取得時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_BACKLIGHT_SETTINGS As String = "バックライト設定の取得に失敗しました。"
    ''' <summary>
    ''' システム設定画面で、システムパラメーターメニューの点灯時間設定の設定時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_BACKLIGHT_TIME As String = "点灯時間の反映に失敗しました。"
    ''' <summary>
    ''' システム設定画面で、システムパラメーターメニューの点灯時間設定の取得時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_BACKLIGHT_TIME As String = "点灯時間の取得に失敗しました。"

    ''' <summary>
    ''' システム設定画面で、システムパラメーターメニューのレジューム動作設定の設定時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_RESUME As String = "レジューム動作の反映に失敗しました。"

    ''' <summary>
    ''' システム設定画面で、システムパラメーターのオートパワーオフ設定の設定時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_AUTOPOWEROFF As String = "オートパワーオフ時間の反映に失敗しました。"
    ''' <summary>
    ''' システム設定画面で、システムパラメーターのオートパワーオフ設定の取得時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_AUTOPOWEROFF As String = "オートパワーオフ時間の取得に失敗しました。"
    ''' <summary>
    ''' システム設定画面で、システムパラメーターメニューの読取時操作音設定の設定時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_SET_BUZZER_SETTINGS As String = "読取時の音量設定の反映に失敗しました。"
    ''' <summary>
    ''' システム設定画面で、読取時操作音設定の取得時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_BUZZER_SETTINGS As String = "読取時の音量設定の取得に失敗しました。"

    ''' <summary>
    ''' システム設定画面で、システムパラメーター画面を開いた時にキー操作音時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_KEY_SOUND_SETTINGS As String = "キー操作音の設定の取得に失敗しました。"
    ''' <summary>
    ''' システム設定画面で、システムパラメーター画面を開いた時にタッチパネル操作音時に発生するエラーメッセージ
    ''' </summary>
    Public Const ERROR_GET_TOUCHPANEL_SOUND_SETTINGS As String = "タッチパネル操作音の設定の取得に失敗しました。"
    ''' <summary>
    ''' システム設定画面でキータッチ操作音の設定エラー
    ''' </summary>
    Public Const ERROR_SET_KEY_TOUCHPANEL_SOUND_SETTINGS As String = "キータッチ操作音の設定に失敗しました。"

#End Region

#Region "警告 (読取設定)"
    ''' <summary>
    ''' マスター検索失敗時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_REFERENCE_ACTION As String = "検索/表示に失敗しました。"
    ''' <summary>
    ''' マスター検索時に検索条件が入力されていない場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_NOT_INPUT_SEARCH_KEY As String = "データを入力してください。"
    ''' <summary>
    ''' マスター検索時に検索条件に一致するデータが見つからない場合表示するメッセージ
    ''' </summary>
    Public Const ERROR_REFERENCE_NOTFOUND As String = "一致するデータが見つかりませんでした。"
	'''<summary>
    '''読取設定画面で、反転コード読み取りの設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_SCAN_INVERSE As String = "反転コード読み取りの設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、反転コード読み取りの設定取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_SCAN_INVERSE As String = "反転コード読み取りの取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、読取範囲の設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_SCAN_RANGE As String = "読取範囲の設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、読取範囲の設定取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_SCAN_RANGE As String = "読取範囲の取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、多段読みの設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_FULL_DETECTION As String = "多段読みの設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、多段読みの設定取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_FULL_DETECTION As String = "多段読みの取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、読み取り時照明制御の設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_ILLUMINATION As String = "読み取り時照明制御の設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、読み取り時照明制御の設定取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_ILLUMINATION As String = "読み取り時照明制御の取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、多段読みセパレーター設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_FULLDETECT_SEPARATOR As String = "多段読みのセパレーターの設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、多段読みセパレーター取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_FULLDETECT_SEPARATOR As String = "多段読みのセパレーターの取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、GS1-128セパレーター設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_GS1128_SEPARATOR As String = "GS1-128のセパレーターの設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、GS1-128セパレーター取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_GS1128_SEPARATOR As String = "GS1-128のセパレーターの取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、コンポジットコードセパレーター設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_COMPOSITE_SEPARATOR As String = "コンポジットコードのセパレーターの設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、コンポジットコードセパレーター取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_COMPOSITE_SEPARATOR As String = "コンポジットコードのセパレーターの取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、外部照明有効無効設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_EXTERNAL_ILLUMINATION As String = "外部照明の設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、外部照明有効無効取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_EXTERNAL_ILLUMINATION As String = "外部照明の取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、照明ターゲット輝度値設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_TARGET_VALUE As String = "照明ターゲット輝度値の設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、照明ターゲット輝度値取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_TARGET_VALUE As String = "照明ターゲット輝度値の取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、3D設定設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_SCAN_3D As String = "3D設定の設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、3D設定取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_SCAN_3D As String = "3D設定の取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、照明拡張アタッチメント接続有無設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_EXTENDED_ATTACHMENT_ENABLED As String = "照明拡張アタッチメント接続有無の設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、照明拡張アタッチメント接続有無設定取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_EXTENDED_ATTACHMENT_ENABLED As String = "照明拡張アタッチメント接続有無の取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、読み取り中ライブビュー制御設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_LIVE_VIEW_ENABLED As String = "読み取り中ライブビュー制御の設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、読み取り中ライブビュー制御設定取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_LIVE_VIEW_ENABLED As String = "読み取り中ライブビュー制御の取得に失敗しました。"

    '''<summary>
    '''読取設定画面で、読み取り中読取距離LED制御設定時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_SET_DISTANCE_LED_ENABLED As String = "読み取り中読取距離LED制御の設定に失敗しました。"
    '''<summary>
    '''読取設定画面で、読み取り中読取距離LED制御設定取得時に発生するエラーメッセージ
    '''</summary>
    Public Const ERROR_GET_DISTANCE_LED_ENABLED As String = "読み取り中読取距離LED制御の取得に失敗しました。"



#End Region

#Region "LR1読取メニュー"
    ''' <summary>
    ''' 外部アプリ起動失敗時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_START_EXTERNAL_APPLICATION As String = "外部アプリの実行に失敗しました。"
    ''' <summary>
    ''' OCR読み取り有効属性をもつデータアイテムにてOCR読み取りに失敗した時表示するメッセージ
    ''' </summary>
    Public Const ERROR_CODE_READ_FAILED As String = "コードの読取に失敗しました。"
    ''' <summary>
    ''' 入力値が不正な場合表示するメッセージ
    ''' </summary>
    Public Const ERROR_INVALID_DATE As String = "日付・時刻の設定に失敗しました。"
    ''' <summary>
    ''' 表示データの作成に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_FAILED_CREATING_DISPLAY_DATA As String = "データの表示に失敗しました。"
    ''' <summary>
    ''' 置き換え部品用マスタに該当レコードがなかった場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_UNREGISTERED_REPLACEMENT_MASTER As String = "一致するデータが見つかりませんでした。"
#End Region

#Region "警告"
    ''' <summary>
    ''' Title for warning dialogs, not a message body.
    ''' </summary>
    Public Const WARNING As String = "警告"
    ''' <summary>
    ''' Asks whether to keep a number whose digits are all the same; the user may accept it.
    ''' </summary>
    Public Const WARNING_REPDIGIT_CHECK As String = "数値がゾロ目になっています。そのまま入力しますか？"
    ''' <summary>
    ''' Plain notice with no placeholder, so the allowed range is not included in the text.
    ''' </summary>
    Public Const WARNING_INPUT_NUMBER_OUT_OF_RANGE As String = "範囲外の数値です。"
#End Region

#Region "データ項目 書式"
    ''' <summary>
    ''' 参照データの抽出に失敗した場合表示するメッセージ
    ''' </summary>
    Public Const ERROR_SUBSTRING_BYTE_COUNT As String = "抽出するバイト数が不正です。"
    ''' <summary>
    ''' 参照データが指定位置より後にあり抽出できない場合表示するメッセージ
    ''' </summary>
    Public Const ERROR_SUBSTRING_POSITION_OUT_OF_RANGE As String = "{0}バイト以上の値を入力してください。"
    ''' <summary>
    ''' 参照データを抽出できなかった場合表示するメッセージ
    ''' </summary>
    Public Const ERROR_FAILED_GET_LOG_COUNT As String = "データ件数の取得に失敗しました。"

    ''' <summary>
    ''' 演算処理に失敗した時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_CALCULATION As String = "演算処理に失敗しました。"

    ''' <summary>
    ''' 文字列から数値への変換に失敗した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_CONVERTSTRINGTONUMERIC As String = "文字列から数値への変換に失敗しました。"

    ''' <summary>
    ''' パスワードが異なる場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_NOT_MATCH_PASSWORD As String = "パスワードが違います。"
#End Region

#Region "外部とのデータ通信(通信中ダイアログタイトル)"
    '''<summary>
    '''ケーブル通信（ファイル送信）中のダイアログタイトル 
    '''</summary>
    Public Const LABEL_TRANSMIT_DATA_FILE_SEND As String = "データファイル送信"
    '''<summary>
    '''ケーブル通信（マスター受信）中のダイアログタイトル 
    '''</summary>
    Public Const LABEL_TRANSMIT_MASTER_RECEIVE As String = "マスターファイル受信"
    '''<summary>
    '''接続中 
    '''</summary>
    Public Const LABEL_TRANSMIT_CONNECTING As String = "接続中"
    '''<summary>
    '''ファイル送信中 
    '''</summary>
    Public Const LABEL_TRANSMIT_SENDING As String = "ファイル送信中"
    '''<summary>
    '''ファイル受信中 
    '''</summary>
    Public Const LABEL_TRANSMIT_RECEIVING As String = "ファイル受信中"

    ''' <summary>
    ''' 送信データがない場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_NOT_EXIST_SENDING_DATA As String = "送信するデータがありません。"

    ''' <summary>
    ''' Result labels for a collation check, displayed as they are.
    ''' </summary>
    Public Const COLLATION_OK As String = "OK"
    Public Const COLLATION_NG As String = "NG"
    ''' <summary>
    ''' 取得データがない場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_NOT_EXIST_RECEIVING_DATA As String = "取得するマスターファイルがありません。"
    Public Const COMPLETE_TRANSMITTING As String = "ファイル転送が完了しました。"
#End Region

#Region "外部とのデータ通信(通信中ダイアログタイトル)"
    ''' <summary>
    ''' ケーブル通信（出力データ出力）中のダイアログタイトル
    ''' </summary>
    Public Const LABEL_TRANSMIT_DATA_OUTPUT = "LR1データ出力"
#End Region

#Region "データファイル出力(出力データの出力)"
    ''' <summary>
    ''' 出力完了メッセージ(Log出力画面)
    ''' </summary>
    Public Const COMPLETE_OUTPUT As String = "データ出力が完了しました。"

    ''' <summary>
    ''' ログデータの削除確認メッセージ
    ''' </summary>
    Public Const WARNING_DELETE_LOG_DATA As String = "削除しても良いですか？"

    ''' <summary>
    ''' ログデータ表示ダイアログ
    ''' </summary>
    Public Const LOG_DISPLAY_GRID_FIELD_COLUMN_NAME As String = "フィールド"
    Public Const LOG_DISPLAY_GRID_VALUE_COLUMN_NAME As String = "データ"

#End Region

#Region "データファイル出力(LR1データ出力)"
    ''' <summary>
    ''' 表示する出力データ種別を選択するメッセージ
    ''' </summary>
    Public Const QUESTION_DISPLAY_LOCAL_OR_REMOTE As String = _
        "未送信のデータが存在します。未送信データを表示しますか？" & vbCrLf & _
        "はい：未送信データ" & vbCrLf & _
        "いいえ：送信済みデータ"

#End Region

#Region "CSV出力"
    ''' <summary>
    ''' CSVのファイルエラー時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_CSV_FILE_OPEN As String = "ファイルの作成またはオープンに失敗しました。"
    Public Const ERROR_CSV_FILE_WRITE As String = "ファイルの書き込みに失敗しました。"
    ''' <summary>
    ''' 未送信のデータがない場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_NOT_EXIST_OUTPUT_DATA As String = "出力するデータがありません。"
    ''' <summary>
    ''' CSV出力完了時に表示するメッセージ
    ''' </summary>
    Public Const COMPLETE_LOG_OUTPUT As String = "データ出力が完了しました。"
    ''' <summary>
    ''' ケーブル通信（CSVファイル出力）中のダイアログタイトル 
    ''' </summary>
    Public Const LABEL_CSV_OUTPUT As String = "データファイル出力"
    ''' <summary>
    ''' ファイル出力中
    ''' </summary>
    Public Const LABEL_CSV_IN_THE_OUTPUT As String = "ファイル出力中"
#End Region

#Region "リスト機能"

    ''' <summary>
    ''' パラメータ設定関連で発生するエラー
    ''' </summary>
    Public Const ERROR_INVALID_PARAMETER As String = "設定値が不正です。リスト受信が実行できません。"

    ''' <summary>
    ''' 未送信のデータが存在した場合表示するエラー
    ''' </summary>
    Public Const ERROR_EXIST_UNSENTDATA As String = "入力中のデータが存在します。データファイルを送信してください。"

    ''' <summary>
    ''' 未完了のデータが存在した場合に表示する警告
    ''' </summary>
    Public Const WARNING_EXIST_UNFINISHEDDATA_CHECK As String = "入力中のデータが存在します。リストを受信しますか？"

    ''' <summary>
    ''' 未送信のデータ確認失敗時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_UNSENTDATA_CHECK As String = "未送信のデータの確認に失敗しました。"

    ''' <summary>
    ''' 未完了のデータ確認失敗時に表示するメッセージ
    ''' </summary>
    Public Const ERROR_UNFINISHEDDATA_CHECK As String = "未完了のデータの確認に失敗しました。"

    ''' <summary>
    ''' マスタ受信でエラーが発生した場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_NOVOUCHERDATA_IN_MASTER As String = "受信できなかったリストがあります。"

    ''' <summary>
    ''' 作業一覧項目で未入力
    ''' </summary>
    Public Const LABEL_NOTINPUT_VOUCHER As String = "未入力"

    ''' <summary>
    ''' 伝票番号機能名
    ''' </summary>
    Public Const LABEL_VOUCHER_NO As String = "作業No."

    ''' <summary>
    ''' アイテムTag/品番機能名
    ''' </summary>
    Public Const LABEL_ITEM_NO As String = "アイテムNo."

    ''' <summary>
    ''' アイテム機能名
    ''' </summary>
    Public Const LABEL_SUBITEM_NO As String = "付加情報"

    ''' <summary>
    ''' 数量関数名
    ''' </summary>
    Public Const LABEL_QUANTITY As String = "数量"

    ''' <summary>
    ''' マスタ上に登録がない場合に表示するメッセージ
    ''' </summary>
    Public Const ERROR_NOT_EXIST_IN_MASTER As String = "入力されたデータが作業リストに存在しません。入力データを確認してください。"

    ''' <summary>
    ''' 履歴件数が超えた場合に発生するメッセージ
    ''' </summary>
    Public Const ERROR_MAX_VOUCHERS_COUNT As String = "登録できる最大件数は{0}です。"

#End Region

#Region "Bluetooth LR1接続"
    '''<summary>
    '''接続最終確認に成功 
    '''</summary>
    Public Const BTLR1_CONNECTION_CONFIRM_SUCCEEDED As String = "接続中"
    '''<summary>
    '''接続最終確認に失敗 
    '''</summary>
    Public Const BTLR1_CONNECTION_CONFIRM_FAILED As String = "未接続"
    '''<summary>
    '''接続最終確認で接続先の変化を確認 
    '''</summary>
    Public Const QUESTION_BTLR1_UPDATE_BD_ADDRESS As String = "接続先が変更されています。保存しますか？"
    '''<summary>
    '''BT接続最終確認画面タイトル
    '''</summary>
    Public Const LABEL_BTLR1_CONNECTION_CONFIRM_TITLE = "LR1接続"
    '''<summary>
    '''接続失敗 
    '''</summary>
    Public Const ERROR_BTLR1_CONNECT_FAIL As String = "LR1との接続に失敗しました。"
    '''<summary>
    '''見つからない
    '''</summary>
    Public Const ERROR_BTLR1_SEARCHED_NOT_FIND As String = "見つかりませんでした。"

    '''<summary>
    '''検索中
    '''</summary>
    Public Const LABEL_BTLR1_SEARCHING As String = "検索中"
    '''<summary>
    '''接続中
    '''</summary>
    Public Const LABEL_BTLR1_CONNECTING As String = "接続中"
    '''<summary>
    '''送信中
    '''</summary>
    Public Const LABEL_BTLR1_SENDING As String = "送信中"
#End Region

#Region "ネットワーク設定/無線LAN"
    ''' <summary>
    ''' 無線LAN
    '''</summary>
    Public Const LABEL_WLAN As String = "無線LAN"
    ''' <summary>
    ''' 無線LAN接続中
    '''</summary>
    Public Const LABEL_WLAN_CONNECTING As String = "無線LAN接続中"
    ''' <summary>
    ''' WLANへの接続失敗
    ''' </summary>
    Public Const ERROR_WLAN_CONNECT_FAILED As String = "無線LANの接続に失敗しました。"

    '''<summary>
    ''' Bluetooth/上位無線LAN接続中
    '''</summary>
    Public Const LABEL_REALTIME_TRANSMISSION As String = "無線データ通信"
    '''<summary>
    ''' Bluetooth/上位無線LAN通信中
    '''</summary>
    Public Const LABEL_REALTIME_TRANSMITTING As String = "通信中"

    '''<summary>
    ''' Bluetooth/上位無線LANで取得したデータが不正
    '''</summary>
    Public Const ERROR_REALTIME_INVALID_DATA As String = "取得したデータが不正です。"

#End Region

End Class
