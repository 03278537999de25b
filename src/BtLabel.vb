''' <summary>
''' Label that can copy its text into a shared parameter store under SharedParameterKey and restore
''' it from there, but only while IsShared is True. RegisterSharedParameter runs whenever a search
''' result with rows and columns is applied, and RestoreSharedParameter runs during Reset after the
''' initial text is put back, so a stored shared value overrides the initial text. After-reset
''' handlers then see that final text.
''' </summary>
Public Class BtLabel
    Inherits BtLabelBase
    Implements ISharedParameterInputTool

    Private _isShared As Boolean

    ''' <summary>
    ''' 共有パラメーター設定可否を設定、若しくは取得する
    ''' </summary>
    Public Property IsShared() As Boolean Implements ISharedParameterInputTool.IsShared
        Get
            Return _isShared
        End Get
        Set(value As Boolean)
            _isShared = value
        End Set
    End Property

    Private _sharedParameterKey As String
    Public Property SharedParameterKey() As String Implements ISharedParameterInputTool.SharedParameterKey
        Get
            Return _sharedParameterKey
        End Get
        Set(value As String)
            _sharedParameterKey = value
        End Set
    End Property

    Private _sharedParameterClearTiming As App.Enums.SharedParameterClearTiming

    Public Property SharedParameterClearTiming() As App.Enums.SharedParameterClearTiming Implements ISharedParameterInputTool.SharedParameterClearTiming
        Get
            Return _sharedParameterClearTiming
        End Get
        Set(value As App.Enums.SharedParameterClearTiming)
            _sharedParameterClearTiming = value
        End Set
    End Property

    '' リセット時の処理
    Public Overrides Sub Reset()
        '' 文字列を毎回エクスプレッションで解析するのは無駄なので設定に戻す（初期値が数式で設定されていても、上書きされる）
        Me.Text = Me.InitialText
        '' 処理の順序に注意
        '' 先にイベントを呼んでセットされたらそれを退避する
        RestoreSharedParameter()
        ' After-reset handlers run after the restore, so they see the shared value rather than the
        ' initial text.
        OnAfterReset(EventArgs.Empty)
        '' イベント（初期設定後のセット）のイベント
        OnComparisonValueCountUpdated(EventArgs.Empty) '' 初期値のセット前に呼ばない

    End Sub
    ''' <summary>
    ''' 共有パラメーターの登録処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RegisterSharedParameter() Implements ISharedParameterInputTool.RegisterSharedParameter

        '' 共有パラメーターに設定可能で無い場合は処理を行わない
        If Not Me._isShared Then
            Return
        End If

        '' 共有パラメーターの更新を行なう
        SharedParameterUtility.UpdateSharedParameter(Me._sharedParameterKey, MyBase.Text, MyBase.Text)
        '' 共有パラメーター更新処理に失敗した場合、エラーメッセージを表示する
        If Not ErrorManager.GetError() = Nothing Then
            ' A pending ErrorManager error after the update is only shown as a message; the label
            ' text is kept.
            MessageUtility.ShowMessage("共有パラメーターの更新に失敗しました。")
        End If

    End Sub
    ''' <summary>
    ''' 共有パラメーターの復元を行う
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RestoreSharedParameter() Implements ISharedParameterInputTool.RestoreSharedParameter

        '' 共有パラメーターに設定可能で無い場合は処理を行わない
        If Not Me._isShared Then
            Return
        End If

        '' キーに該当する共有パラメーターが存在しない場合
        If Not SharedParameterUtility.IsExistKey(Me._sharedParameterKey) Then
            ' A missing key leaves the current text as it is, which during Reset is the initial
            ' text.
            Return
        End If
        '' 共有パラメーターを取得する
        Dim cacheText As String = SharedParameterUtility.GetSharedParameter(Me._sharedParameterKey)
        '' テキストを復元する
        Me.Text = cacheText

    End Sub
    ''' <summary>
    ''' 比較値の設定を行なう
    ''' </summary>
    ''' <param name="searchResult">値を設定する比較値データセット</param>
    ''' <param name="columnIndex">比較値データセットに設定するカラムID</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetSearchResult(searchResult As DataTable, columnIndex As Integer)

        '' 値を設定するデータセットが null の場合
        If searchResult Is Nothing Then
            ' Null tables and tables without rows or columns are ignored, so neither the base
            ' value nor the shared parameter changes.
            Return
        End If
        '' データセットに取得した件数が 0件の場合
        If searchResult.Rows.Count <= 0 Then
            Return
        End If
        If searchResult.Columns.Count <= 0 Then
            Return
        End If

        '' 基準値の設定
        MyBase.SetSearchResult(searchResult, columnIndex)
        '' 共有パラメーターの登録処理を行なう
        RegisterSharedParameter()

    End Sub

End Class
