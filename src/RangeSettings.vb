''' <summary> 出力範囲設定クラス </summary>
Public Class RangeSettings

    ''' <summary>
    ''' Shared by the field initializer and by the constructors that take no range, so both give the
    ''' same default end.
    ''' </summary>
    Private Const DEFAULT_RANGE_END As Integer = 8192

    ' 出力形式
    Private _rangeType As OutputRangeType = OutputRangeType.None

    ' 開始位置
    Private _rangeStart As Integer = 1

    ' 終了位置
    Private _rangeEnd As Integer = DEFAULT_RANGE_END

    ' RangeSettingを特定するためのコード種別
    Private _aiType As String = String.Empty

    Public Property RangeType() As OutputRangeType
        Set(ByVal value As OutputRangeType)
            _rangeType = value
        End Set
        Get
            Return _rangeType
        End Get
    End Property

    Public Property RangeStart() As Integer
        Set(ByVal value As Integer)
            _rangeStart = value
        End Set
        Get
            Return _rangeStart
        End Get
    End Property

    Public Property RangeEnd() As Integer
        Set(ByVal value As Integer)
            _rangeEnd = value
        End Set
        Get
            Return _rangeEnd
        End Get
    End Property

    Public Property AiType() As String
        Set(ByVal value As String)
            _aiType = value
        End Set
        Get
            Return _aiType
        End Get
    End Property

    ''' <summary>
    ''' Gives type None, range 1 to 8192 and an empty AiType, which are the same values as the field
    ''' initializers.
    ''' </summary>
    Public Sub New()
        MyClass.New(OutputRangeType.None, 1, DEFAULT_RANGE_END, String.Empty)
    End Sub

    ''' <summary>
    ''' Every public constructor forwards here, so all four fields are always set from the
    ''' arguments.
    ''' </summary>
    Private Sub New(ByVal outputRangeType As OutputRangeType, ByVal rangeStart As Integer, ByVal rangeEnd As Integer, _
                    ByVal aiType As String)
        MyBase.new()
        _rangeType = outputRangeType
        _rangeStart = rangeStart
        _rangeEnd = rangeEnd
        _aiType = aiType
    End Sub

    ''' <summary>
    ''' The range is stored as given, with no check that start lies before end or within 1 to 8192.
    ''' </summary>
    Public Sub New(ByVal outputRangeType As OutputRangeType, ByVal rangeStart As Integer, ByVal rangeEnd As Integer)
        MyClass.New(outputRangeType, rangeStart, rangeEnd, String.Empty)
    End Sub

    ''' <summary>
    ''' Keeps the default range 1 to 8192 but tags the setting with a code type string, which is
    ''' what identifies it.
    ''' </summary>
    Public Sub New(ByVal outputRangeType As OutputRangeType, ByVal aiType As String)
        MyClass.New(outputRangeType, 1, DEFAULT_RANGE_END, aiType)
    End Sub
End Class
