''' <summary>
''' Modal password prompt. ShowScreen uses a shared flag to ignore calls while a prompt is already
''' open. On load, the stored bytes are decoded into text. Each entry is compared with that text: a
''' mismatch shows a message and clears the box, and a match closes the window.
''' </summary>
Public Class BtPasswordWindow
    Inherits BtForm

    Private Shared _isShow As Boolean = False
    Private ReadOnly _password As Byte()
    Private _planeText As String = String.Empty
    Private Sub New(ByVal password As Byte())
        '' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me._password = password
    End Sub
    Public Shared Sub ShowScreen(ByVal password As Byte())
        If _isShow Then
            Return
        End If
        _isShow = True
        Using frm As New BtPasswordWindow(password)
            frm.ShowDialog()
        End Using
        _isShow = False
    End Sub

    Private Sub AuthenticatePassword(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles _textBoxInput.DataInput

        '' 入力完了
        e.Result = True

        If _planeText <> _textBoxInput.Text Then
            MessageUtility.ShowMessage("パスワードが違います。")
            _textBoxInput.Text = String.Empty
            Return
        End If

        '' 画面を終了
        Me.Close()

    End Sub

    Private Sub BtPasswordScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ''Planeデータに変換
        _planeText = StringUtility.DecodePassword(_password)

    End Sub
End Class
