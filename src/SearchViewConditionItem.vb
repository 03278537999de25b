''' <summary>
''' 詳細入力欄検索条件情報(項目画面表示)
''' </summary>
Public Class SearchViewConditionItem
    Inherits SearchViewItem
#Region " メンバー変数 "
    ''' <summary>入力欄</summary>
    Private ReadOnly _inputControl As ISearchViewConditionControl
#End Region

#Region " プロパティ "

    ''' <summary>
    ''' 入力されている値
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property InputValue() As String
        Get
            ' The value is read from the control on every call, so it always reflects the current
            ' entry. Nothing is cached.
            Return _inputControl.InputValue
        End Get
    End Property

    ''' <summary>
    ''' 入力欄コントロール
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property InputControl() As ISearchViewConditionControl
        Get
            Return _inputControl
        End Get
    End Property

#End Region

#Region " コンストラクタ "

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="tableFieldName">フィールド名</param>
    ''' <param name="searchViewControl">デザイン上の画面項目</param>
    Public Sub New(ByVal tableFieldName As String, ByVal searchViewControl As ISearchViewConditionControl)

        ' The field name goes to the base item, which also holds the range and exclusion settings
        ' applied to this field's values.
        MyBase.New(tableFieldName)

        ' 入力欄
        _inputControl = searchViewControl
    End Sub

#End Region
End Class
