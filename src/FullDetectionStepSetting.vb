''' <summary>
''' Per-step digit limits for full detection, a minimum defaulting to 1 and a maximum defaulting to
''' 7089, plus a restriction string that starts as Nothing. All three are plain read-write
''' properties without validation, so a minimum above the maximum is stored as given.
''' </summary>
Public Class FullDetectionStepSetting

    Private Const MIN_VALUE_DIGIT As Integer = 1
    Private Const MAX_VALUE_DIGIT As Integer = 7089

    Private _minDigit As Integer = MIN_VALUE_DIGIT
    Private _maxDigit As Integer = MAX_VALUE_DIGIT
    Private _restriction As String

    ''' <summary>
    ''' 全選択時の段階毎の最小桁数.
    ''' </summary>
    Public Property MinDigit() As Integer
        Get
            Return _minDigit
        End Get
        Set(ByVal value As Integer)
            _minDigit = value
        End Set
    End Property

    ''' <summary>
    ''' 全選択時の段階毎の最大桁数.
    ''' </summary>
    Public Property MaxDigit() As Integer
        Get
            Return _maxDigit
        End Get
        Set(ByVal value As Integer)
            _maxDigit = value
        End Set
    End Property

    Public Property Restriction() As String
        Get
            Return _restriction
        End Get
        Set(ByVal value As String)
            _restriction = value
        End Set
    End Property
End Class
