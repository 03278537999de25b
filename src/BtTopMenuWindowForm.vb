''' <summary>
''' Main window of the terminal application: it hosts the top menu screen, saves terminal settings
''' on start and restores them on shutdown, and routes key input to whichever screen is visible.
''' Initialize backs up the code-read and key-enable settings, clears shared state, links the menu
''' screen back to this form and subscribes to the wake-up reset event. ExitTerminal is the exit
''' path used by the menu, the key sequence and wake-up reset. It clears EntryPoint.IsContinue so
''' Main does not relaunch, then runs Finalized to disconnect and restore the backed-up settings.
''' </summary>
Public Class BtTopMenuWindowForm

    Public Sub New()
        Me.InitializeComponent()
        ' ShowBtTopMenuWindow passes ScreenList to ScreenManager.ShowScreen, so the menu screen
        ' must be registered here.
        Me.ScreenList.Add(Me.BtTopMenuWindow1)
    End Sub

    Private _isInitialized As Boolean = False
    Private _activeJobForm As BtForm = Nothing

    ''' <summary>
    ''' 初期化処理を行います
    ''' </summary>
    Public Sub Initialize()
        ' Finalized restores what is backed up here, so the backups must be taken before any
        ' setting changes, including the service disabling further down.
        BackupTerminalSettings.BackupCodeReadSettings()
        BackupTerminalSettings.BackupKeyEnableSettings()
        Me.ClearSharedParameterWhenJobClose()
        Me.InitializeChildren()
        Me.BtTopMenuWindow1.Initialize(Me)
        Me.ShowBtTopMenuWindow(Me.BtTopMenuWindow1)
        ' 前画面でステータスバーにエラーが残っていた時、電源ボタンの遷移でこの画面に
        ' 隠蔽された場合、先に消しておく。
        Using dialog = New BtCommunicationErrorDialog_1()
            dialog.ClearSharedParameterWhenJobClose()
        End Using

        'メニュートップでは全てGY（可・不明はGX）
        ReadableCodeSettings.SetServiceEnable(False)
        ' The wake-up handler is registered only after every earlier step has succeeded; if one
        ' throws, Main skips the message loop and no handler is attached.
        Me.AddEvent()
        Me._isInitialized = True
    End Sub

    Public Sub Finalized()
        '子画面の終了処理
        Me.BtTopMenuWindow1.Finalized()
        ' Shutdown order is menu finalization, then real-time connection teardown, then restoring
        ' the settings backed up in Initialize.
        RealTimeConnectionController.Disconnect()
        ' 設定情報の一括戻し
        BackupTerminalSettings.RestoreCodeReadSettings(True)
        BackupTerminalSettings.RestoreKeyEnableSettings()

        ' OCR設定情報が変更されていた場合は元に戻す
        OcrSettings.LoadConfigFile("\FlashDisk\Windows\OCRSetting.ini")
    End Sub

    ''' <summary>
    ''' 起動時に最初から表示されている場合の処理
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
    End Sub

    ''' <summary>
    ''' WakeUp時のリセットイベント
    ''' </summary>
    Private Sub OnWakeUpReset()
        ' A running external application is told to exit, and the reset then proceeds. Otherwise
        ' the reset is refused while the active job form, or this form when there is none, is
        ' disabled, which the message ties to a file transfer or an open dialog.
        If Not IsNothing(BtExecuteApplicationForm.CurrentExecuteApplicationForm) Then
            BtExecuteApplicationForm.CurrentExecuteApplicationForm.ExitExternalApplication()
        Else
            Dim isEnabled As Boolean
            If IsNothing(Me._activeJobForm) Then
                isEnabled = NativeMethods.IsWindowEnabled(Me.Handle)
            Else
                isEnabled = NativeMethods.IsWindowEnabled(Me._activeJobForm.Handle)
            End If
            If Not isEnabled Then
                MessageBox.Show("ファイルの送受信中、もしくはダイアログ表示時はWakeUp通信ができません。")
                Return
            End If
        End If

        ' リセット処理
        ExitTerminal()
    End Sub

    ''' <summary>
    ''' アプリ終了
    ''' </summary>
    Public Sub ExitTerminal()
        ' Cleared first so that Main does not relaunch the program once Application.Run returns.
        EntryPoint.IsContinue = False
        Me.Close()
        '終了処理
        Me.Finalized()
        '通信切断
        DbAccess.CloseAll()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' イベントの登録
    ''' </summary>
    Private Sub AddEvent()
        'WakeUpリセット
        AddHandler Dispatcher.MESSAGE_LOOP_INSTANCE.WakeUpResetEvent, AddressOf Me.OnWakeUpReset
    End Sub

    Public Sub ShowBtTopMenuWindow(ByVal screen As BtScreen)
        ScreenManager.ShowScreen(Me.BtTopMenuWindow1, Me.ScreenList)
        Me.BtTopMenuWindow1.Focus()
        Me.FocusMenuItem(screen)
    End Sub

    Public Sub FocusMenuItem(ByVal screen As BtScreen)
        Me.BtTopMenuWindow1.BtExecuteApplicationButton_1.Focus()
    End Sub

    Public Sub ShowConfiguration()
        Using configuration = New BtEnvironmentSettingsForm()
            configuration.ShowDialog()
        End Using
        ' Brings this form back to the front after the modal configuration dialog has been
        ' disposed.
        Me.Activate()
    End Sub

    ''' <summary>
    ''' ロックの設定をします。
    ''' </summary>
    Public Sub SetPasswordLock()
        LockUtility.Lock("HTApplication_BtTopMenuWindowForm")
    End Sub

    ''' <summary>
    ''' ロックを解除します。
    ''' </summary>
    Public Sub ResetPasswordLock()
        LockUtility.Unlock("HTApplication_BtTopMenuWindowForm")
    End Sub

    ''' <summary>
    ''' ロックの状態を確認し、ロックされていれば続行パスワードの入力を促します。
    ''' </summary>
    Public Sub CheckPasswordLock()
        ' パスワードでロックされていた場合
        If LockUtility.IsLocked("HTApplication_BtTopMenuWindowForm") Then
            ' パスワードの入力を行う
            BtPasswordWindow.ShowScreen(New Byte() {})
            ' ロックの解除
            LockUtility.Unlock("HTApplication_BtTopMenuWindowForm")
        End If
    End Sub

    ''' <summary>
    ''' マスタのファイル名ペアリストを取得する
    ''' </summary>
    ''' <returns>ファイル名ペアリスト</returns>
    Public Shared Function GetAllMasterFileNamePairs() As List(Of TransferFileNamePair)
        Return New List(Of TransferFileNamePair)()
    End Function


    Private Sub BtTopMenuWindowForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' If the lock is set when the form loads, password entry is requested and the lock is then
        ' released.
        Me.CheckPasswordLock()
    End Sub

    ''' <summary>
    ''' Typing F1, F2, F3, Enter in that order exits the application.
    ''' </summary>
    Private Shared ReadOnly EndKeyList As List(Of Keys) = New List(Of Keys)(New Keys() {Keys.F1, Keys.F2, Keys.F3, Keys.Enter})
    Private ReadOnly _inputKeysList As List(Of Keys) = New List(Of Keys)()

    Private Sub BtTopMenuWindowForm_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Only the last four keys are kept. After A, F1, F2, F3, Enter, the A is dropped and the
        ' list matches EndKeyList exactly.
        Me._inputKeysList.Add(e.KeyCode)
        While 4 < Me._inputKeysList.Count
            Me._inputKeysList.RemoveAt(0)
        End While
        If Me._inputKeysList.Count = 4 AndAlso _
        Me._inputKeysList(0) = EndKeyList(0) AndAlso _
        Me._inputKeysList(1) = EndKeyList(1) AndAlso _
        Me._inputKeysList(2) = EndKeyList(2) AndAlso _
        Me._inputKeysList(3) = EndKeyList(3) Then
            e.Handled = True
            Me.ExitTerminal()
            Return
        Else
            ' Any other key goes to the first visible BtScreen among the form's controls, after
            ' ConvertUnrecognizedKey adjusts it; nothing happens if no screen is visible.
            Dim showedScreen As BtScreen = Nothing
            For Each control As Control In Me.Controls
                Dim screen = TryCast(control, BtScreen)
                If screen IsNot Nothing AndAlso screen.Visible Then
                    showedScreen = screen
                    Exit For
                End If
            Next
            If showedScreen IsNot Nothing Then
                ConvertUnrecognizedKey(e)
                showedScreen.KeyAssignedAction(e)
            End If
        End If
    End Sub

End Class
