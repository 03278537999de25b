''' <summary>
'''  ログ件数表示ラベルコントロール
''' </summary>
Public Class BtLogCountLabel
    Inherits BtLabelBase

    ''' <summary>ログフォーマットコントロール</summary>
    Private _btDataFormatControl As BtDataFormatControl = Nothing

    ''' <summary>
    '''  ログフォーマット設定
    ''' </summary>
    ''' <param name="btDataFormatControl">ログフォーマットコントロール</param>
    Public Sub SetLogFormat(btDataFormatControl As BtDataFormatControl)
        ' Storing the format control alone does not refresh the count; it changes only on the next
        ' Reset or UpdateLogCount.
        _btDataFormatControl = btDataFormatControl
    End Sub

    ''' <summary>
    '''  表示値初期化
    ''' </summary>
    Public Overrides Sub Reset()
        ' The base Reset is not called, so AfterReset and ComparisonValueCountUpdated are not
        ' raised. The label is refreshed with the current row count instead.
        UpdateLogCount()
    End Sub

    ''' <summary>
    '''  ログ件数更新
    ''' </summary>
    Public Sub UpdateLogCount()
        ' With no format control set, the current text is left as it is. Otherwise InitialText is
        ' set, which also updates Text.
        If IsNothing(_btDataFormatControl) Then
            Return
        End If

        ' 初期表示値にログ件数を設定
        InitialText = CStr(DbAccess.SelectCount(_btDataFormatControl.PathWindowsLogDataBase, _btDataFormatControl.TableName, New List(Of FieldValuePair), False, App.Enums.FilteringMatchType.ExactMatch))
    End Sub
End Class
