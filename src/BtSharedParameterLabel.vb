''' <summary>
''' BtLabel系コントロール(共有パラメータ)
''' </summary>
Public Class BtSharedParameterLabel
    Inherits BtLabelBase

#Region "フィールド"

    ''' <summary>共有パラメータキー</summary>
    Private _sharedParameterKey As String

#End Region 'フィールド

#Region "プロパティ"

    ''' <summary>共有パラメータキー</summary>
    Public Property SharedParameterKey() As String
        Get
            Return _sharedParameterKey
        End Get
        Set(ByVal value As String)
            _sharedParameterKey = value
        End Set
    End Property

#End Region 'プロパティ

#Region "メソッド"

    ''' <summary>
    ''' リセット
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Reset()
        ' The value is restored before the after-reset and comparison-count events, so their
        ' handlers see the restored text.
        RestoreSharedParameter()

        Me.OnAfterReset(EventArgs.Empty)

        Me.OnComparisonValueCountUpdated(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 共有パラメータの復元
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RestoreSharedParameter()
        Dim restoredValue As String = SharedParameterUtility.GetSharedParameter(_sharedParameterKey)

        ' Both a null and an empty stored value fall back to the placeholder, so the label is
        ' never blank.
        If String.IsNullOrEmpty(restoredValue) = True Then
            ' ラベルの文字列は空文字ではなく、初期表示時に設定される文字列を設定
            restoredValue = "（未設定）"
        End If

        Me.Text = restoredValue

        ' DataUpdated is raised on every restore, even when the text did not change.
        Me.OnDataUpdated(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' ログデータ取得
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <returns>ログデータ</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetLogData(ByVal index As Integer) As String
        ' The raw stored value is logged, so an unset parameter logs its empty value, not the
        ' placeholder shown on the label.
        Return SharedParameterUtility.GetSharedParameter(_sharedParameterKey)
    End Function

#End Region 'メソッド

End Class
