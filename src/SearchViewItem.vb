''' <summary>
''' 詳細入力欄検索条件情報(画面デザイン)
''' </summary>
Public Class SearchViewItem

#Region " 定数 "

    ''' <summary>出力範囲：終了位置（デフォルト）</summary>
    Private Const DEFAULT_OUTPUT_RANGE_END As Integer = 8192

#End Region

#Region " メンバー変数 "

    ''' <summary>テーブル名</summary>
    Private ReadOnly _tableFieldName As String

    ''' <summary>出力範囲</summary>
    Private _outputRangeType As App.Enums.OutputRangeType = App.Enums.OutputRangeType.None

    ''' <summary>出力範囲 開始位置</summary>
    Private _outputRangeStart As Integer = 1

    ''' <summary>出力範囲 終了位置</summary>
    Private _outputRangeEnd As Integer = DEFAULT_OUTPUT_RANGE_END

    ''' <summary>アルファベット後の数字値の型</summary>
    Private _outputAiType As String = String.Empty

    ''' <summary>指定範囲外の文字列</summary>
    Private _exclusionCharacters As App.Enums.ExclusionCharacters = App.Enums.ExclusionCharacters.None


#End Region

#Region " プロパティ "

    ''' <summary>
    ''' フィールド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property TableFieldName() As String
        Get
            ' This is set once in the constructor and never changed; it identifies the field this
            ' item reads from.
            Return _tableFieldName
        End Get
    End Property

    ''' <summary>
    ''' 出力範囲
    ''' </summary>
    ''' <remarks>　0:なし 1:数値型範囲指定 2:文字型範囲指定</remarks>
    Public Property OutputRangeType() As App.Enums.OutputRangeType
        Get
            ' The default is None, in which case GetRangeExtractedString only deletes excluded
            ' characters and returns the rest.
            Return _outputRangeType
        End Get
        Set(ByVal value As App.Enums.OutputRangeType)
            _outputRangeType = value
        End Set
    End Property

    ''' <summary>
    ''' 出力範囲 開始位置（バイト数）
    ''' </summary>
    Public Property OutputRangeStart() As Integer
        Get
            Return _outputRangeStart
        End Get
        Set(ByVal value As Integer)
            ' The start position is 1-based. GetRangeExtractedString subtracts 1 before passing it
            ' to SubstringByte as a byte offset.
            _outputRangeStart = value
        End Set
    End Property

    ''' <summary>
    ''' 出力範囲 終了位置（バイト数）
    ''' </summary>
    Public Property OutputRangeEnd() As Integer
        Get
            Return _outputRangeEnd
        End Get
        Set(ByVal value As Integer)
            ' The end position is inclusive. The default of 8192 keeps whole values up to that
            ' many bytes, because SubstringByte clamps any end that lies past the value's length.
            _outputRangeEnd = value
        End Set
    End Property

    ''' <summary>
    ''' アルファベット後の数字値の型
    ''' </summary>
    Public Property OutputAiType() As String
        Get
            Return _outputAiType
        End Get
        Set(ByVal value As String)
            ' This value is used only when OutputRangeType is Ai, where it is handed to
            ' AiUtility.GetAi.
            _outputAiType = value
        End Set
    End Property

    ''' <summary>
    ''' 指定範囲外の文字列
    ''' </summary>
    ''' <returns></returns>
    Public Property ExclusionCharacters() As App.Enums.ExclusionCharacters
        Get
            Return _exclusionCharacters
        End Get
        Set(ByVal value As App.Enums.ExclusionCharacters)
            _exclusionCharacters = value
        End Set
    End Property


#End Region

#Region " コンストラクタ "

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="tableFieldName">フィールド名</param>
    Protected Sub New(ByVal tableFieldName As String)

        ' テーブル名
        _tableFieldName = tableFieldName

    End Sub

#End Region

#Region " メソッド "

    ''' <summary>
    ''' 根拠となるカラム情報より取出結果を返却します
    ''' </summary>
    ''' <returns>取出結果</returns>
    Public Function GetRangeExtractedString(ByVal value As String) As String
        ' The current property values are read on every call, so anything changed through the
        ' setters takes effect immediately. Example: start 3 and end 5 become byte offset 2 with
        ' length 3, which yields the third to fifth bytes.
        Return StringUtility.GetRangeExtractedString(value, _
                                ExclusionCharacters, _
                                OutputRangeType, _
                                OutputRangeStart, _
                                OutputRangeEnd, _
                                OutputAiType)
    End Function

#End Region
End Class
