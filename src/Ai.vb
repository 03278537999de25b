''' <summary>AIデータ情報クラス</summary>
Public Class Ai
    ''' <summary>
    ''' Compared by AiUtility as a prefix of the scanned text; its length is also skipped to reach
    ''' the value that follows.
    ''' </summary>
    Private _number As String
    Private _text As String
    ''' <summary>
    ''' With FixedLength, AiUtility takes exactly Digit characters after the number; with
    ''' VariableLength it takes the characters up to the next separator or the end of the text.
    ''' </summary>
    Private _dataLengthType As AiDataLengthFormat
    ''' <summary>
    ''' An exact length for FixedLength, but an upper limit for VariableLength, where a longer value
    ''' makes the extraction return nothing.
    ''' </summary>
    Private _digit As Integer

    ''' <summary>AI番号</summary>
    Public Property Number() As String
        Get
            Return Me._number
        End Get
        Set(ByVal value As String)
            Me._number = value
        End Set
    End Property

    ''' <summary>AIの説明文</summary>
    Public Property Text() As String
        Get
            Return Me._text
        End Get
        Set(ByVal value As String)
            Me._text = value
        End Set
    End Property

    ''' <summary>データ長種類</summary>
    Public Property DataLengthType() As AiDataLengthFormat
        Get
            Return Me._dataLengthType
        End Get
        Set(ByVal value As AiDataLengthFormat)
            Me._dataLengthType = value
        End Set
    End Property

    ''' <summary>データ桁数</summary>
    Public Property Digit() As Integer
        Get
            Return Me._digit
        End Get
        Set(ByVal value As Integer)
            Me._digit = value
        End Set
    End Property

    ''' <summary>
    ''' Aiクラスの新しいインスタンスを初期化します。
    ''' </summary>
    ''' <param name="number">AI番号</param>
    ''' <param name="text">AIの説明文</param>
    ''' <param name="dataLengthType">データ長</param>
    ''' <param name="digit">桁数</param>
    Public Sub New(ByVal number As String, ByVal text As String, ByVal dataLengthType As AiDataLengthFormat, ByVal digit As Integer)
        ' The values are stored as given, without checks.
        Me._number = number
        Me._text = text
        Me._dataLengthType = dataLengthType
        Me._digit = digit
    End Sub
End Class
