'==========================================
' 複数項目設定用コレクション
'==========================================
Public Class ConditionCollection

    ''' <summary>
    ''' Fixed at construction; it applies to every added condition alike.
    ''' </summary>
    Private ReadOnly _isOrCondition As Boolean

    ''' <summary>
    ''' Keeps conditions in the order they were added. The same index may be added more than once.
    ''' </summary>
    Private ReadOnly _indexValueList As List(Of IndexValuePair)

    Public ReadOnly Property IsOrCondition As Boolean
        Get
            Return _isOrCondition
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _indexValueList.Count
        End Get
    End Property

    ''' <summary>
    ''' The default indexer returns the stored index, not the value. Use Values or MatchTypes for
    ''' the other fields. Out-of-range positions throw, as List does.
    ''' </summary>
    Default Public ReadOnly Property Indexes(index As Integer) As Integer
        Get
            Return _indexValueList(index).Index
        End Get
    End Property

    Public ReadOnly Property Values(index As Integer) As String
        Get
            Return _indexValueList(index).Value
        End Get
    End Property

    Public ReadOnly Property MatchTypes(index As Integer) As FilteringMatchType
        Get
            Return _indexValueList(index).MatchType
        End Get
    End Property

    '============================================================
    ' コンストラクタ
    '============================================================
    Public Sub New(ByVal isOrCondition As Boolean)
        _indexValueList = New List(Of IndexValuePair)
        _isOrCondition = isOrCondition
    End Sub

    '============================================================
    ' 値設定
    '============================================================
    Public Sub AddCondition(ByVal index As Integer, ByVal value As String, ByVal matchType As FilteringMatchType)
        _indexValueList.Add(New IndexValuePair(index, value, matchType))
    End Sub

    '============================================================
    ' Index/Valueペアクラス
    '============================================================
    Private Class IndexValuePair
        Private ReadOnly _index As Integer
        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        Private ReadOnly _value As String
        Public ReadOnly Property Value As String
            Get
                Return _value
            End Get
        End Property

        Private ReadOnly _matchType As FilteringMatchType
        Public ReadOnly Property MatchType As FilteringMatchType
            Get
                Return _matchType
            End Get
        End Property

        '============================================================
        ' コンストラクタ
        '============================================================
        Public Sub New(ByVal index As Integer, ByVal value As String, ByVal matchType As FilteringMatchType)
            _index = index
            _value = value
            _matchType = matchType
        End Sub
    End Class
End Class
