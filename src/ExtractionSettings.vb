' Mutable settings describing which part of a value to extract: an output range type with start
' and end positions, an AI type string and a choice of characters to exclude. The parameterless
' constructor keeps the field defaults, while the five-argument constructor replaces all of them
' at once. Setters and constructor store values unchecked, so a start after the end or a negative
' position is kept as given.
Imports App

Public Class ExtractionSettings
    ''' <summary>
    ''' Upper bound the range ends at until RangeEnd is set or the five-argument constructor
    ''' supplies one.
    ''' </summary>
    Private Const DEFAULT_RANGE_END As Integer = 8192
    Private _rangeType As Enums.OutputRangeType = Enums.OutputRangeType.None
    ''' <summary>
    ''' With the default end, a new instance covers the range 1 to 8192.
    ''' </summary>
    Private _rangeStart As Integer = 1
    Private _rangeEnd As Integer = DEFAULT_RANGE_END

    ''' <summary>
    ''' Starts empty rather than Nothing, though the five-argument constructor can still store
    ''' Nothing.
    ''' </summary>
    Private _aiType As String = String.Empty

    Private _exclusionCharacters As Enums.ExclusionCharacters = Enums.ExclusionCharacters.None

    Public Property RangeType() As Enums.OutputRangeType
        Get
            Return _rangeType
        End Get
        Set(ByVal value As Enums.OutputRangeType)
            _rangeType = value
        End Set
    End Property
    Public Property RangeStart() As Integer
        Get
            Return _rangeStart
        End Get
        Set(ByVal value As Integer)
            _rangeStart = value
        End Set
    End Property
    Public Property RangeEnd() As Integer
        Get
            Return _rangeEnd
        End Get
        Set(ByVal value As Integer)
            _rangeEnd = value
        End Set
    End Property

    Public Property AiType() As String
        Get
            Return _aiType
        End Get
        Set(ByVal value As String)
            _aiType = value
        End Set
    End Property

    Public Property ExclusionCharacters() As Enums.ExclusionCharacters
        Get
            Return _exclusionCharacters
        End Get
        Set(ByVal value As Enums.ExclusionCharacters)
            _exclusionCharacters = value
        End Set
    End Property

    ''' <summary>
    ''' コンストラクタです.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' コンストラクタです.
    ''' </summary>
    ''' <param name="outputRangeType">出力範囲タイプ.</param>
    ''' <param name="rangeStart">範囲開始.</param>
    ''' <param name="rangeEnd">範囲終端.</param>
    ''' <param name="aiType">AIタイプ</param>
    ''' <param name="exclusionCharacters">除外文字タイプ.</param>
    Public Sub New(ByVal outputRangeType As Enums.OutputRangeType, ByVal rangeStart As Integer, ByVal rangeEnd As Integer, ByVal aiType As String, ByVal exclusionCharacters As Enums.ExclusionCharacters)
        _rangeType = outputRangeType
        _rangeStart = rangeStart
        _rangeEnd = rangeEnd
        _aiType = aiType
        _exclusionCharacters = exclusionCharacters
    End Sub
End Class
