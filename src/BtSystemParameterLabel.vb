''' <summary>
''' BtLabel系コントロール(システムパラメータ)
''' </summary>
Public Class BtSystemParameterLabel
    Inherits BtLabelBase

#Region "フィールド"

    ''' <summary>日付表示・更新間隔</summary>
    Private Const DATE_AND_TIME_UPDATING_INTERVAL As Integer = 100

    ''' <summary>更新タイマー(共有)</summary>
    Private Shared ReadOnly UPDATE_TIMER As New Timer

    ''' <summary>更新タイマー(共有)_Tickイベント</summary>
    Private ReadOnly _updateDateAndTimeEventHandler As New EventHandler(AddressOf OnTimer_Tick)

    ''' <summary>システムパラメータ種別</summary>
    Private _systemParameterType As SystemParameterType = SystemParameterType.ApplicationVersion

#End Region 'フィールド

#Region "プロパティ"

    ''' <summary>システムパラメータ種別</summary>
    Public Property SystemParameterType() As SystemParameterType
        Get
            Return _systemParameterType
        End Get
        Set(ByVal value As SystemParameterType)
            ' Assigning a type re-reads the value right away, so the text always matches the
            ' current type.
            _systemParameterType = value

            ' データ更新
            UpdateData()
        End Set
    End Property

    ''' <summary>照合値</summary>
    Public ReadOnly Property CollationValue As Object
        Get
            ' The comparison value is whatever text is currently displayed.
            Return Me.Text
        End Get
    End Property

#End Region 'プロパティ

#Region "コンストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        ' All instances share one timer, and each adds its own handler. Every constructor
        ' re-applies the interval and enables the timer, so the timer runs once any instance
        ' exists.
        AddHandler UPDATE_TIMER.Tick, _updateDateAndTimeEventHandler
        UPDATE_TIMER.Interval = DATE_AND_TIME_UPDATING_INTERVAL
        UPDATE_TIMER.Enabled = True
    End Sub

#End Region 'コンストラクタ

#Region "デストラクタ"

    ''' <summary>
    ''' デストラクタ
    ''' </summary>
    ''' <param name="disposing">マネージドオブジェクトの破棄フラグ</param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        ' Removing this instance's handler stops updates to a disposed label. The shared timer
        ' itself stays enabled for the other instances.
        RemoveHandler UPDATE_TIMER.Tick, _updateDateAndTimeEventHandler
    End Sub

#End Region 'デストラクタ

#Region "メソッド"

    ''' <summary>
    ''' データ更新
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateData()
        ' 更新処理中にエラーが発生した場合、エラーマネージャにエラーが設定されるため、クリアを行う
        Me.Text = SystemParameterUtility.GetSystemParameter(_systemParameterType)
        ' The returned error is ignored; the call only discards it.
        ErrorManager.GetError()
    End Sub

    ''' <summary>
    ''' リセット
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Reset()
        ' データ更新
        UpdateData()

        ' The value is re-read before the reset events are raised, so their handlers see the
        ' current value.
        Me.OnAfterReset(EventArgs.Empty)

        Me.OnComparisonValueCountUpdated(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Tickイベントハンドラー(日付更新処理)
    ''' </summary>
    ''' <param name="sender">イベントのソース</param>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks></remarks>
    Private Sub OnTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the date and time types are re-read on every 100 ms tick; all other types keep the
        ' text set when the type was assigned or on Reset.
        Select Case Me.SystemParameterType
            Case SystemParameterType.SystemDate, _
                SystemParameterType.SystemTime

                ' データ更新
                UpdateData()
        End Select
    End Sub

#End Region 'メソッド

End Class
