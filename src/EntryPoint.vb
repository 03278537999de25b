' Program entry point: it guards against a second instance with a named mutex, builds and
' initializes the main menu form, and runs the message loop. An exception that escapes the loop is
' logged to a file and reported to the user. _isContinue is set True before the loop and is
' cleared by ExitTerminal, so Main relaunches the executable whenever the loop ends without that
' deliberate exit.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Text
Imports System.IO

Public Class EntryPoint

    Public Sub New()
    End Sub

    ''' <summary>
    ''' 多重起動防止に使うエラーコード
    ''' </summary>
    Private Const ERROR_ALREADY_EXISTS As Integer = 183

    ''' <summary>
    ''' 続行するかどうか。
    ''' </summary>
    Private Shared _isContinue As Boolean = False

    ''' <summary>
    ''' 続行するかどうかを取得するか、設定します。
    ''' </summary>
    Public Shared Property IsContinue() As Boolean
        Get
            Return _isContinue
        End Get
        Set(value As Boolean)
            _isContinue = value
        End Set
    End Property

    Public Shared Sub Main()
        ' The mutex is named after the assembly, so a second launch of the same program finds it
        ' already present and reports error 183.
        Dim mutex = NativeMethods.CreateMutex(IntPtr.Zero, False, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name)
        If Marshal.GetLastWin32Error() = ERROR_ALREADY_EXISTS Then
            MessageUtility.ShowMessage("多重起動できません。")
        Else
            Dim isSupportBtDesigntool = SystemParameterUtility.IsSupportBtDesignTool()
            If Not isSupportBtDesigntool Then
                MessageUtility.ShowMessage("現在のバージョンは、BT-H1Aに対応していません。")
            End If
            ' isSucceed stays False if the version check fails or if construction or Initialize
            ' throws, so the message loop is skipped in either case.
            Dim isSucceed As Boolean = False
            Dim btTopMenuForm As BtTopMenuWindowForm = Nothing
            If isSupportBtDesigntool Then
                Try
                    btTopMenuForm = New BtTopMenuWindowForm()

                    btTopMenuForm.Initialize()
                    isSucceed = True
                Catch
                    DbAccess.CloseAll()
                    MessageUtility.ShowMessage("アプリの起動に失敗しました。終了します。")
                End Try
            End If
            ' アプリケーション起動
            If Not IsNothing(btTopMenuForm) Then
                ' メイン画面が正常に初期化されている場合はメッセージループ開始
                If isSucceed Then
                    If isSupportBtDesigntool Then
                        Try
                            ' UnhandledExceptionをフック
                            AddHandler System.AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomain_UnhandledException
                            ' The desktop message loop catches an event handler's exception itself; handing it
                            ' on lets it leave Application.Run to the Catch below, as on the device.
                            AddHandler Application.ThreadException, Sub(sender, e) System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.Exception).Throw()
                            ' フラグを立てて
                            _isContinue = True
                            ' メッセージループに入る
                            Application.Run(btTopMenuForm)
                        Catch ex As Exception
                            ' 例外について記録する
                            WriteExceptionLog(ex)
                            DbAccess.CloseAll()
                            MessageUtility.ShowMessage("不明なエラーが発生しました。アプリを再起動します。")
                        End Try
                    End If
                End If
            End If
        End If

        ' The mutex is released and closed before relaunching, so the new process does not see
        ' ERROR_ALREADY_EXISTS.
        NativeMethods.ReleaseMutex(mutex)
        NativeMethods.CloseHandle(mutex)
        If _isContinue Then
            ' CodeBase is a file URI, and Uri.LocalPath turns it into the executable's file system
            ' path for the relaunch.
            System.Diagnostics.Process.Start(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' ハンドルされていないアプリケーションレベルの例外を取得して記録する
    ''' </summary>
    ''' <param name="sender">コールバック時に渡される</param>
    ''' <param name="e">コールバック時に渡される。</param>
    Private Shared Sub AppDomain_UnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim exception = DirectCast(e.ExceptionObject, Exception)

        WriteExceptionLog(exception)
    End Sub

    ''' <summary>
    ''' 例外のログを書く
    ''' </summary>
    Private Shared Sub WriteExceptionLog(ByVal exception As Exception)
        Dim now = DateTime.Now
        Dim message = now.ToShortDateString() & vbTab & now.ToLongTimeString() & vbNewLine & exception.GetType().ToString() & vbNewLine & exception.Message & vbNewLine & exception.StackTrace
        Try
            Dim logFileName = PathUtility.Combine(PathUtility.GetApplicationDirectory(), "_log_LastException.txt")
            ' The file is opened without append, so it holds only the most recent exception.
            Using writer = New StreamWriter(logFileName, False, Encoding.Default)
                writer.Write(message)
            End Using
        Catch ex As Exception
            ' If the log cannot be written, the connections are closed and the user sees the
            ' restart message instead.
            DbAccess.CloseAll()
            MessageUtility.ShowMessage("不明なエラーが発生しました。アプリを再起動します。")
        End Try
    End Sub
End Class
