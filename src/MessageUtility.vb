''' <summary>
''' Shows message boxes unless a process-wide switch suppresses them. DisableMessage sets one shared
''' flag that both ShowMessage overloads read. When the flag is set, the plain overload does nothing
''' and the full overload returns the result of the default button instead of showing a dialog. When
''' a dialog is shown, scanning is first switched off through the device library.
''' </summary>
Public Class MessageUtility
    ''' <summary>
    ''' Shared, so one setting affects every caller in the process.
    ''' </summary>
    Private Shared _disableMessage As Boolean

    ''' <summary>
    ''' メッセージ表示機能を無効にするかを取得または設定します。
    ''' </summary>
    ''' <value>無効にする場合はTrue、無効にしない場合Falseを設定します。</value>
    ''' <returns>無効に設定されている場合はTrue、無効ではない場合Falseを返します。</returns>
    Public Shared Property DisableMessage() As Boolean
        Get
            Return _disableMessage
        End Get
        Set(ByVal value As Boolean)
            _disableMessage = value
        End Set
    End Property

    ''' <summary>
    ''' メッセージを出力します。
    ''' </summary>
    ''' <param name="message">出力するメッセージ</param>
    Public Shared Sub ShowMessage(ByVal message As String)
        If (_disableMessage) Then
            ' A suppressed message also skips the scanner call below.
            Return
        End If

        Bt.ScanLib.Control.btScanDisable()
        ' Shows an OK-only box with no title.
        Windows.Forms.MessageBox.Show(message)
    End Sub

    ''' <summary>
    ''' メッセージを出力します。
    ''' </summary>
    ''' <param name="message">出力するメッセージ</param>
    ''' <param name="title">タイトル</param>
    ''' <param name="buttonType">ボタン種類</param>
    ''' <param name="icon">表示アイコン</param>
    ''' <param name="defaultButton">初期選択ボタン</param>
    ''' <returns>ダイアログの戻り値</returns>
    Public Shared Function ShowMessage(ByVal message As String, ByVal title As String, ByVal buttonType As System.Windows.Forms.MessageBoxButtons, ByVal icon As System.Windows.Forms.MessageBoxIcon, ByVal defaultButton As System.Windows.Forms.MessageBoxDefaultButton) As System.Windows.Forms.DialogResult
        If (_disableMessage) Then
            ' The default button maps to the button at that position: YesNoCancel with Button3
            ' gives Cancel and with Button2 gives No, while Button1 or any other value gives the
            ' first button.
            Select Case buttonType
                Case Windows.Forms.MessageBoxButtons.OK
                    Return Windows.Forms.DialogResult.OK
                Case Windows.Forms.MessageBoxButtons.OKCancel
                    ' デフォルトボタン判定
                    If (defaultButton = Windows.Forms.MessageBoxDefaultButton.Button2) Then
                        Return Windows.Forms.DialogResult.Cancel
                    Else
                        Return Windows.Forms.DialogResult.OK
                    End If
                Case Windows.Forms.MessageBoxButtons.YesNo
                    ' デフォルトボタン判定
                    If (defaultButton = Windows.Forms.MessageBoxDefaultButton.Button2) Then
                        Return Windows.Forms.DialogResult.No
                    Else
                        Return Windows.Forms.DialogResult.Yes
                    End If
                Case Windows.Forms.MessageBoxButtons.YesNoCancel
                    ' デフォルトボタン判定
                    If (defaultButton = Windows.Forms.MessageBoxDefaultButton.Button3) Then
                        Return Windows.Forms.DialogResult.Cancel
                    ElseIf (defaultButton = Windows.Forms.MessageBoxDefaultButton.Button2) Then
                        Return Windows.Forms.DialogResult.No
                    Else
                        Return Windows.Forms.DialogResult.Yes
                    End If
                Case Windows.Forms.MessageBoxButtons.RetryCancel
                    ' デフォルトボタン判定
                    If (defaultButton = Windows.Forms.MessageBoxDefaultButton.Button2) Then
                        Return Windows.Forms.DialogResult.Cancel
                    Else
                        Return Windows.Forms.DialogResult.Retry
                    End If
                Case Windows.Forms.MessageBoxButtons.AbortRetryIgnore
                    ' デフォルトボタン判定
                    If (defaultButton = Windows.Forms.MessageBoxDefaultButton.Button3) Then
                        Return Windows.Forms.DialogResult.Ignore
                    ElseIf (defaultButton = Windows.Forms.MessageBoxDefaultButton.Button2) Then
                        Return Windows.Forms.DialogResult.Retry
                    Else
                        Return Windows.Forms.DialogResult.Abort
                    End If
            End Select
        End If

        ' Reached when messages are enabled, or when they are suppressed but buttonType is outside
        ' the six handled cases.
        Bt.ScanLib.Control.btScanDisable()
        ' The dialog blocks until it is closed, and its result is returned unchanged.
        Return Windows.Forms.MessageBox.Show(message, title, buttonType, icon, defaultButton)
    End Function
End Class
