''' <summary>
''' チェックボックス
''' </summary>
Public Class BtCheckBox
    Inherits CheckBox

    ''' <summary>
    ''' ログ出力データを取得します。チェック時は "1"、未チェック時は "0" を返します。
    ''' </summary>
    Public Function GetLogData(ByVal index As Integer) As String
        Return If(Checked, "1", "0")
    End Function

End Class
