''' <summary>
''' Top menu screen hosted by BtTopMenuWindowForm. The owner passes itself in through Initialize,
''' and the menu handlers call back into it to open configuration or to exit. Initialize must run
''' before any input arrives, because both handlers dereference _owner, which stays Nothing until
''' then.
''' </summary>
Public Class BtTopMenuWindow

    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        BtSystemParameter_Version.UpdateData()
    End Sub

    Private _owner As BtTopMenuWindowForm = Nothing

    ''' <summary>
    ''' 初期化処理を行います
    ''' </summary>
    Public Sub Initialize(owner As BtTopMenuWindowForm)
        Me._owner = owner
        Me.InitializeChildren()
        ' 前画面でステータスバーにエラーが残っていた時、電源ボタンの遷移でこの画面に
        ' 隠蔽された場合、先に消しておく。
        Using dialog = New BtCommunicationErrorDialog_1()
            dialog.ClearSharedParameterWhenJobClose()
        End Using
        Me._isInitialized = True
    End Sub

    Public Sub Finalized()

    End Sub

    Private _isInitialized As Boolean = False

    Private Sub BtMenuItem_Configuration_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtMenuItem_Configuration.DataInput
        _owner.ShowConfiguration()
        Me.BtMenuItem_Configuration.Focus()
    End Sub

    Private Sub BtButton_Exit_DataInput(sender As Object, e As DataInputEventArgs) Handles BtButton_Exit.DataInput
        ' Result is set to False before the prompt, whatever the user answers.
        e.Result = False
        Dim result = MessageUtility.ShowMessage("終了しますか？", String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        If result = System.Windows.Forms.DialogResult.Yes Then
            _owner.ExitTerminal()
        End If
    End Sub
End Class
