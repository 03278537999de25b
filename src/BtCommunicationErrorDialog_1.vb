''' <summary>
''' Shows a communication error dialog that, on load, starts a red indicator, buzzer and vibration
''' pattern and refreshes the shared key-input and parameter settings. It closes on the exit
''' button's data input, and its Closing handler stops the pattern started on load, so the Load and
''' Closing handlers must stay paired.
''' </summary>
Public Class BtCommunicationErrorDialog_1

    ''' <summary>
    ''' 初期化済みフラグ
    ''' </summary>
    ''' <remarks></remarks>
    Private _isInitialized As Boolean = False

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' フォームの初期化（InitializeComponent時にコールしたいものはここに書く）
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Initialize()
        ' Initialize only delegates to InitializeChildren, and the constructor does not call it,
        ' so callers must invoke it themselves.
        InitializeChildren()
    End Sub

    ''' <summary>
    ''' フォームの終了処理(Closing、Closed等)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Finalized()
    End Sub

    ''' <summary>
    ''' Load runs on the UI thread, which is why the indicator pattern starts here rather than in
    ''' the constructor.
    ''' </summary>
    Private Sub BtCommunicationErrorDialog_1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'バイブレーションのスタートはUIスレッドでないと動かない
        IndicatorUtility.StartBVLAction(100, 2, App.Enums.BuzzerVolume.Big, _
                        App.Enums.MusicalScale.Low, True, App.Enums.IndicatorColor.Red)

        'キー入力ツール更新
        UpdateSharedParameterInputTool(True)

        'パラメータ制御更新
        UpdateSharedParameter(True)
    End Sub

    '================================================================================
    'イベント処理
    '================================================================================

    Private Sub BtButton_Exit_DataInput(ByVal sender As System.Object, ByVal e As DataInputEventArgs) Handles BtButton_Exit.DataInput
        ' Closing the form raises Closing, which stops the pattern started in Load.
        Me.Close()
    End Sub


    Private Sub BtCommunicationErrorDialog_1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Every key press goes to KeyAssignedAction without any filtering here.
        KeyAssignedAction(e)
    End Sub

    Private Sub BtCommunicationErrorDialog_1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'バイブレーションのストップ
        IndicatorUtility.StopBVLAction()
    End Sub

End Class
