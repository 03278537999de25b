''' <summary>
''' Both times are captured at construction. Whether seconds take part depends on how the source
''' text was parsed.
''' </summary>
Public Class ComparisonTimeItem
    Implements IComparisonItem

    '============================================================
    ' コンストラクタ
    '============================================================
    Private ReadOnly _judgeKind As JudgeKind
    Private ReadOnly _sourceTime As TimeSpan
    Private ReadOnly _destinationTime As TimeSpan
    Private ReadOnly _isCompareIncludeSeconds As Boolean

    Public Sub New(ByVal judgeKind As JudgeKind, ByVal sourceTime As TimeSpan, ByVal destinationTime As TimeSpan, ByVal isCompareIncludeSeconds As Boolean)
        _judgeKind = judgeKind
        _sourceTime = sourceTime
        _destinationTime = destinationTime
        _isCompareIncludeSeconds = isCompareIncludeSeconds
    End Sub

    Public Function DoJudgement() As Boolean Implements IComparisonItem.DoJudgement
        Return TimeUtility.Judge(_judgeKind, _sourceTime, _destinationTime, _isCompareIncludeSeconds)
    End Function

End Class
