''' <summary>
''' 詳細検索表示項目情報(項目画面表示)
''' </summary>
Public Class SearchViewDisplayItem
    Inherits SearchViewItem
#Region " メンバー変数 "

    ''' <summary>表示コントロール</summary>
    Private ReadOnly _searchViewDisplayControl As ISearchViewDisplayControl

    ''' <summary>カラムインデックス</summary>
    Private ReadOnly _columnIndex As Integer

#End Region

#Region " コンストラクタ "

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="tableFieldName">フィールド名</param>
    ''' <param name="searchViewDisplayControl">表示コントロール</param>
    ''' <param name="columnIndex">カラムインデックス</param>
    Public Sub New(ByVal tableFieldName As String, ByVal searchViewDisplayControl As ISearchViewDisplayControl, ByVal columnIndex As Integer)

        ' The base class keeps the field name together with the output range settings that are
        ' used when values are extracted.
        MyBase.New(tableFieldName)

        ' 表示コントロール
        _searchViewDisplayControl = searchViewDisplayControl

        ' カラムインデックス
        _columnIndex = columnIndex
    End Sub

#End Region

#Region " メソッド "

    ''' <summary>
    ''' フィルタ済みデータをセットする
    ''' </summary>
    ''' <param name="searchResult">フィルタ済みデータ</param>
    Public Sub SetSearchResult(ByVal searchResult As DataTable)
        ' The stored column index is passed along, so the display control knows which column of
        ' the filtered table belongs to this item.
        _searchViewDisplayControl.SetSearchResult(searchResult, _columnIndex)
    End Sub

    ''' <summary>
    ''' 値をクリアする</summary>
    Public Sub Reset()
        Dim control As IBtInputControl
        control = TryCast(_searchViewDisplayControl, IBtInputControl)
        ' Only display controls that also implement IBtInputControl can be cleared; for any other
        ' control, Reset returns without doing anything.
        If (control Is Nothing) Then
            Return
        End If
        control.Reset()
    End Sub

#End Region

End Class
