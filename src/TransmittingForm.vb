''' <summary>
''' Shows a progress dialog while a supplied action runs on a separate thread. OnShown starts the
''' thread, and DoAction runs the action and then closes the form through Invoke. The Closed handler
''' copies the error state from ErrorManager into ErrorMessage and CommunicationError, for the
''' caller to read after the dialog ends. The Back key calls the canceller only while the cancel
''' hint label is visible.
''' </summary>
Public Class TransmittingForm

    ''' <summary>処理の本体</summary>
    Private ReadOnly _action As System.Action

    ''' <summary>キャンセラ</summary>
    Private ReadOnly _canceller As IConnectionCanceller

    ''' <summary>エラーメッセージ</summary>
    Private _errorMessage As String

    ''' <summary>通信エラーフラグ</summary>
    Private _communicationError As Boolean

    ''' <summary>
    ''' 表示する情報を取得または設定します。
    ''' </summary>
    ''' <value>表示する情報</value>
    ''' <returns>設定されている情報</returns>
    Public Property InfomationLabelText() As String
        Get
            Return _infomationLabel.Text
        End Get
        Set(ByVal value As String)
            _infomationLabel.Text = value
        End Set
    End Property

    ''' <summary>キャンセル案内が表示されているか取得または設定します。</summary>
    ''' <value>キャンセル案内が表示される場合はTrue、表示されない場合False</value>
    ''' <returns>キャンセル案内が表示されている場合はTrue、表示されていない場合False</returns>
    Public Property EnableCancel() As Boolean
        Get
            Return _cancelInfomationLabel.Visible
        End Get
        Set(ByVal value As Boolean)
            _cancelInfomationLabel.Visible = value
        End Set
    End Property

    ''' <summary>処理が失敗した場合のエラーメッセージを取得します。</summary>
    ''' <returns>エラーメッセージ</returns>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
    End Property

    ''' <summary>通信エラーが発生したかを取得します。</summary>
    ''' <returns>通信エラーが発生した場合はTrue、発生していない場合False</returns>
    Public ReadOnly Property CommunicationError() As Boolean
        Get
            Return _communicationError
        End Get
    End Property

    ''' <summary>
    ''' TransmittingFormクラスの新しいインスタンスを初期化します。
    ''' </summary>
    ''' <param name="action">処理の本体</param>
    ''' <param name="controller">キャンセラ(キャンセルを行わない場合は空オブジェクト)</param>
    Public Sub New(ByVal action As System.Action, ByVal controller As IConnectionCanceller)
        Me.InitializeComponent()

        _action = action
        _canceller = controller

    End Sub

    ''' <summary>処理を行います。</summary>
    Private Sub DoAction()
        ' Runs on the worker thread, so the action must not touch this form's controls directly.
        _action()

        ' Close is marshalled to the UI thread because the form was created there.
        Me.Invoke(New System.Action(AddressOf Me.Close))
    End Sub

    ''' <summary>
    ''' OnShown時に処理を行います。
    ''' </summary>
    ''' <param name="e">イベントで渡される情報</param>
    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        MyBase.OnShown(e)

        ' Started after the base OnShown, so the dialog is on screen before the action runs; the
        ' thread is not joined.
        Dim thread As New System.Threading.Thread(AddressOf Me.DoAction)
        thread.Start()
    End Sub

    ''' <summary>キーが押された時の処理を行います。</summary>
    ''' <param name="sender">このイベントを生成した送信元。</param>
    ''' <param name="e">キーイベントのデータを格納している、KeyEventArgsオブジェクト。</param>
    Private Sub TransmittingForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.Handled) Then
            Return  ' 既に処理済のため無視
        End If

        If (e.KeyCode = System.Windows.Forms.Keys.Back) Then
            ' EnableCancel controls this label, so Back does nothing unless cancelling was
            ' enabled.
            If (_cancelInfomationLabel.Visible = False) Then
                Return
            End If
            _canceller.Cancel()
        End If
    End Sub


    ''' <summary>フォームクローズ時の処理を行います。</summary>
    ''' <param name="sender">このイベントを生成した送信元。</param>
    ''' <param name="e">イベントで渡される情報</param>
    Private Sub TransmittingForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Read when the form closes, which DoAction triggers after the action returns, so the
        ' properties hold the state the action left.
        _communicationError = ErrorManager.GetCommunicationError()
        _errorMessage = ErrorManager.GetError()
    End Sub
End Class
