''' <summary>
''' Pairs a search key with the value that replaces it in a lookup table.
''' </summary>
Public Class LookUpValuePair
    ' LookUpテーブル
    Private _searchKey As String
    Private _replacementValue As String

#Region " プロパティー "

    ''' <summary>
    ''' 検索キー の取得/設定をする。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SearchKey() As String
        Get
            Return _searchKey
        End Get
        Set(ByVal value As String)
            _searchKey = value
        End Set
    End Property

    ''' <summary>
    ''' 置換値 の取得/設定をする。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ReplacementValue() As String
        Get
            Return _replacementValue
        End Get
        Set(ByVal value As String)
            _replacementValue = value
        End Set
    End Property

#End Region

#Region " コンストラクタ "

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The parameterless constructor starts both values as empty strings rather than Nothing.
        ' The other constructor stores whatever it is given, including Nothing.
        _searchKey = String.Empty
        _replacementValue = String.Empty
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="searchKey"></param>
    ''' <param name="replacementValue"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal searchKey As String, ByVal replacementValue As String)
        _searchKey = searchKey
        _replacementValue = replacementValue
    End Sub

#End Region

End Class
