Option Strict On
Option Explicit On

Imports System.Threading
Imports btSysLibNet

''' <summary>
''' 外部アプリケーション実行画面
''' </summary>
''' <remarks></remarks>
Public Class BtExecuteApplicationForm

    ''' <summary>
    ''' プロセス終了キーの判定間隔
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PROCESS_CLOSE_TIMER_INTERVAL As Integer = 1000

    ''' <summary>
    ''' プロセス終了キー
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PROCESS_CLOSE_KEY As Integer = 8388608

    ''' <summary>
    ''' プロセス終了キーの押下回数
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PROCESS_CLOSE_COUNT As Integer = 2

    ''' <summary>
    ''' 強制終了キーの押下回数
    ''' </summary>
    ''' <remarks></remarks>
    Private Const FORCE_CLOSE_COUNT As Integer = 10

    ''' <summary>
    ''' プロセス終了キーの強制終了判定時間
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PROCESS_CLOSE_FOR_FORCE_CLOSE_TIME As Integer = 2000

    ''' <summary>
    ''' プロセス終了待ち時間
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PROCESS_EXIT_WAIT_TIME As Integer = 200

    ''' <summary>
    ''' プロセス終了待ち回数
    ''' </summary>
    ''' <remarks></remarks>
    Private Const PROCESS_EXIT_WAIT_COUNT As Integer = 10

    ''' <summary>
    ''' KScript実行ファイルの拡張子
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KSCRIPT_EXT As String = ".sb3"

    ''' <summary>
    ''' KSxxx起動用Windows CE実行ファイル
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KSCRIPT_SIMULATOR_APPLICATION As String = "SimApp.exe"

    ''' <summary>
    ''' KScriptシュミレータ実行時のコマンドライン
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KSCRIPT_ARGUMENT_FORMAT As String = """{0}"" -r {1}"

    ''' <summary>
    ''' プロセス終了キーの押下回数
    ''' </summary>
    ''' <remarks></remarks>
    Private _processCloseKeyCount As Integer

    ''' <summary>
    ''' プロセス終了キー監視用タイマー
    ''' </summary>
    ''' <remarks></remarks>
    Private _processCloseTimer As System.Threading.Timer

    ''' <summary>
    ''' ロックにするオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Private _lockObject As New Object

    ''' <summary>
    ''' 実行中プロセス
    ''' </summary>
    ''' <remarks></remarks>
    Private _runningProcess As System.Diagnostics.Process

    ''' <summary>
    ''' 実行ファイル格納先ストレージ
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _applicationStorageDestination As App.Enums.StorageDestination

    ''' <summary>
    ''' 実行ファイル名
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _applicationFileName As String

    ''' <summary>
    ''' 実行ファイル名起動引数
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _applicationArguments As String

    ''' <summary>
    ''' プロセス終了キーが押されたかどうか
    ''' </summary>
    ''' <remarks></remarks>
    Private _processCloseKeyPushed As Boolean

    ''' <summary>
    ''' ボタン押下中の実行ウィンドウのインスタンス
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _currentExecuteApplicationForm As BtExecuteApplicationForm

    ''' <summary>
    ''' ボタン押下中の実行ウィンドウのインスタンスを取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property CurrentExecuteApplicationForm() As BtExecuteApplicationForm
        Get
            Return _currentExecuteApplicationForm
        End Get
    End Property

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="storage"></param>
    ''' <param name="fileName"></param>
    ''' <param name="arguments"></param>
    ''' <remarks></remarks>
    Private Sub New(ByVal storage As App.Enums.StorageDestination, ByVal fileName As String, ByVal arguments As String)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        _applicationStorageDestination = storage
        _applicationFileName = fileName
        _applicationArguments = arguments

    End Sub

    ''' <summary>
    ''' 実行ウィンドウを表示する
    ''' </summary>
    ''' <param name="storage"></param>
    ''' <param name="fileName"></param>
    ''' <param name="arguments"></param>
    ''' <remarks></remarks>
    Public Shared Sub ShowExecuteApplicationForm(ByVal storage As App.Enums.StorageDestination, ByVal fileName As String, ByVal arguments As String)

        ' Only one runner is open at a time. A press while one is open, an empty name or a missing
        ' file all end in the failure message.
        If IsNothing(_currentExecuteApplicationForm) Then
            If String.IsNullOrEmpty(fileName) OrElse Not IO.File.Exists(PathUtility.Combine(PathUtility.StorageTypeToWindowsPath(storage), fileName)) Then
                GoTo ERROR_HANDLER
            End If
            _currentExecuteApplicationForm = New BtExecuteApplicationForm(storage, fileName, arguments)
            _currentExecuteApplicationForm.Location = LayoutUtility.CalculateDisplayLocation(_currentExecuteApplicationForm.Size)
            ' This is modal, so the caller is blocked until the form closes. The Closed handler
            ' then clears the shared instance so the next press can open one.
            _currentExecuteApplicationForm.ShowDialog()
            ' A wake-up reset while this window was open exited the program inside this modal loop.
            ' Under Mono that ends only this loop and leaves the menu's loop waiting for ever, so the
            ' program ends here as it does on the device.
            If Not EntryPoint.IsContinue Then Environment.Exit(0)
            Return
        End If

ERROR_HANDLER:
        MessageUtility.ShowMessage("外部アプリの実行に失敗しました。")
    End Sub

    ''' <summary>
    ''' 外部アプリを終了する（CloseMainWindowを実行する）
    ''' </summary>
    Public Sub ExitExternalApplication()
        If Not IsNothing(_runningProcess) Then
            ' The Exited handler is removed first, so this exit does not reach ResetTerminal and
            ' power the device off.
            RemoveHandler _runningProcess.Exited, AddressOf Process_Exited
            _runningProcess.CloseMainWindow()
            ' Example: CloseMainWindow gets up to 10 polls of 200 ms, about 2 s, before Kill. The
            ' second loop waits up to about 2 s more for the process to end.
            Dim count As Integer = 0
            While Not _runningProcess.HasExited
                count += 1
                If (PROCESS_EXIT_WAIT_COUNT < count) Then
                    _runningProcess.Kill()
                    Exit While
                End If
                Thread.Sleep(PROCESS_EXIT_WAIT_TIME)
            End While
            count = 0
            While Not _runningProcess.HasExited
                count += 1
                If (PROCESS_EXIT_WAIT_COUNT < count) Then
                    Exit While
                End If
                Thread.Sleep(PROCESS_EXIT_WAIT_TIME)
            End While
            _runningProcess.Dispose()
            _runningProcess = Nothing
        End If

        Close()
    End Sub

    ''' <summary>
    ''' 指定キーの感知
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SenseProcessCloseKey(ByVal state As Object)
        ' This runs on a thread-pool thread every 1000 ms and shares the lock with Process_Exited,
        ' so a tick and the exit handling never overlap.
        SyncLock _lockObject
            If IsNothing(_runningProcess) Then
                Exit Sub
            End If

            Dim keyStatus As UInt32
            Dim result As UInt32 = Bt.SysLib.Device.btKeySense(PROCESS_CLOSE_KEY, keyStatus)
            If Bt.ReturnValue.NORMAL <> result Then
                ' A failed read counts as not held, so the hold count starts over.
                _processCloseKeyCount = 0
                Exit Sub
            End If

            If keyStatus = PROCESS_CLOSE_KEY Then
                _processCloseKeyCount += 1
            Else
                _processCloseKeyCount = 0
                Exit Sub
            End If

            ' Counts are consecutive ticks held. From the 2nd tick (about 2 s), a close request is
            ' sent on every tick. At the 10th tick (about 10 s), the device is powered off.
            If PROCESS_CLOSE_COUNT <= _processCloseKeyCount Then
                _processCloseKeyPushed = True
                CloseProcess()
            End If

            If FORCE_CLOSE_COUNT <= _processCloseKeyCount Then
                ResetTerminal()
            End If

        End SyncLock
    End Sub

    ''' <summary>
    ''' プロセスを閉じる
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CloseProcess()
        If Not IsNothing(_runningProcess) Then
            _runningProcess.CloseMainWindow()
        End If
    End Sub

    ''' <summary>
    ''' 端末をリセットする
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetTerminal()
        ' The timer is stopped first, so no further tick runs while the device shuts down.
        If Not IsNothing(_processCloseTimer) Then
            _processCloseTimer.Dispose()
            _processCloseTimer = Nothing
        End If

        If Not IsNothing(_runningProcess) Then
            RemoveHandler _runningProcess.Exited, AddressOf Process_Exited
            _runningProcess.Dispose()
            _runningProcess = Nothing
        End If

        EntryPoint.IsContinue = False

        ' Databases are closed before the power-off call, which is the last step.
        DbAccess.CloseAll()
        ErrorManager.GetError()

        ' リセットを行った場合もログが残るように強制シャットダウン仕様変更
        Bt.SysLib.Power.btManualPowerOFF(1)
    End Sub

    ''' <summary>
    ''' アプリケーションを実行する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Excecute()
        Try
            Dim startInfo As New ProcessStartInfo
            startInfo.FileName = CreateExecutePath()
            startInfo.Arguments = CreateArguments()
            startInfo.UseShellExecute = True

            _runningProcess = New Diagnostics.Process
            _runningProcess.StartInfo = startInfo
            ' EnableRaisingEvents is required for Exited to fire. The handler is attached before
            ' Start so a fast exit is not missed.
            _runningProcess.EnableRaisingEvents = True

            AddHandler _runningProcess.Exited, AddressOf Process_Exited

            _runningProcess.Start()

            ' Scripts get no close-key watch. Only a program started directly can be closed with
            ' the key.
            If Not IsKScript() Then
                _processCloseTimer = New System.Threading.Timer(New TimerCallback(AddressOf SenseProcessCloseKey), Nothing, PROCESS_CLOSE_TIMER_INTERVAL, PROCESS_CLOSE_TIMER_INTERVAL)
            End If

        Catch ex As Exception
            ' This undoes the scanner enabling done in OnShown before the form closes.
            ReadableCodeSettings.SetServiceEnable(False)
            Bt.ScanLib.Control.btScanDisable()
            MessageUtility.ShowMessage("外部アプリの実行に失敗しました。")
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' 実行ファイルがKScriptか調べる
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsKScript() As Boolean
        ' The check is case-sensitive, so ".SB3" is not treated as a script.
        Return _applicationFileName.EndsWith(KSCRIPT_EXT)
    End Function

    ''' <summary>
    ''' 実行ファイルの実行パスを生成する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateExecutePath() As String
        If IsKScript() Then
            ' Scripts run through the interpreter, always taken from Drive1, whatever storage was
            ' chosen.
            Return PathUtility.Combine(PathUtility.StorageTypeToWindowsPath(App.Enums.StorageDestination.Drive1), KSCRIPT_SIMULATOR_APPLICATION)
        End If

        Return PathUtility.Combine(PathUtility.StorageTypeToWindowsPath(_applicationStorageDestination), _applicationFileName)
    End Function

    ''' <summary>
    ''' 起動引数を生成する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateArguments() As String
        If IsKScript() Then
            Dim scriptFilePath As String = PathUtility.Combine(PathUtility.StorageTypeToWindowsPath(_applicationStorageDestination), _applicationFileName)
            ' Example: "a.sb3" becomes the storage path joined with "a.sb3" in double quotes, so
            ' its backslashes reach the interpreter as they are, then " -r ", then this assembly's
            ' CodeBase. ApplicationArguments are not used.
            Return String.Format(KSCRIPT_ARGUMENT_FORMAT, scriptFilePath, Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
        End If
        Return _applicationArguments
    End Function

#Region "Shown イベントハンドラ"

    ''' <summary>
    ''' Shown イベントハンドラ
    ''' </summary>
    ''' <param name="e">イベント情報</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        ' Settings and the scanner are restored before the program starts. Starting from Shown
        ' lets this form appear first.
        MyBase.OnShown(e)

        '解析設定を復元する
        BackupTerminalSettings.RestoreCodeReadSettings(True)
        ErrorManager.GetError()

        'キー状態を復元する
        BackupTerminalSettings.RestoreKeyEnableSettings()

        'バーコードスキャン開始
        Bt.ScanLib.Control.btScanEnable()

        'OCR設定ファイルを読み込む
        OcrSettings.LoadConfigFile("\FlashDisk\Windows\OCRSetting.ini")

        '実行
        Excecute()

    End Sub

#End Region 'Shown イベントハンドラ

#Region "Process_Exited イベントハンドラ"

    ''' <summary>
    ''' Process_Exited イベントハンドラ
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Process_Exited(ByVal sender As Object, ByVal e As EventArgs)
        SyncLock _lockObject

            ' プロセス連続終了時の暴走ロックを防ぐためのスリープ
            If _processCloseKeyPushed Then
                ' The 2000 ms pause applies only when the close key ended the program.
                Thread.Sleep(PROCESS_CLOSE_FOR_FORCE_CLOSE_TIME)
            End If

            ' Any exit of the program that is not preceded by ExitExternalApplication ends with
            ' the device powered off.
            ResetTerminal()
        End SyncLock
    End Sub

#End Region 'Process_Exited イベントハンドラ

#Region "BtExecuteApplicationForm_Closed イベントハンドラ"

    ''' <summary>
    ''' BtExecuteApplicationForm_Closed イベントハンドラ
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BtExecuteApplicationForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        ' This clears the single-instance guard checked in ShowExecuteApplicationForm.
        _currentExecuteApplicationForm = Nothing
    End Sub

#End Region 'BtExecuteApplicationForm_Closed イベントハンドラ

End Class
