''' <summary>
''' Runs a supplied action on a worker thread while this form is on screen, then closes the form
''' once the action returns. The thread starts in OnShown, so the action begins only after the form
''' is visible. When the form closes, the Closed handler stores ErrorManager's result in
''' ErrorMessage for the caller to read afterwards.
''' </summary>
Public Class BackGroundActionForm
    Private ReadOnly _action As Action
    Private _errorMessage As String

    Public Property InfomationLabelText As String
        Get
            Return Me._infomationLabel.Text
        End Get
        Set(value As String)
            Me._infomationLabel.Text = value
        End Set
    End Property

    Public ReadOnly Property ErrorMessage As String
        Get
            Return Me._errorMessage
        End Get
    End Property

    Public Sub New(ByVal action As Action)
        InitializeComponent()
        Me._action = action
    End Sub

    Private Sub DoAction()
        Me._action.Invoke()

        ' The worker thread does not own the form, so Close is marshalled to the UI thread with
        ' Invoke rather than called directly.
        Me.Invoke(New Action(AddressOf Me.Close))
    End Sub

    ''' <summary>
    ''' 処理開始
    ''' </summary>
    ''' <param name="e">イベント情報</param>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        ' 処理開始
        Dim thread As New Threading.Thread(AddressOf Me.DoAction)
        thread.Start()
    End Sub

    Private Sub TransmittingForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        ' アクション実行結果取得
        Me._errorMessage = ErrorManager.GetError()
    End Sub


End Class
