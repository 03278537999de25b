''' <summary>
''' Both strings are captured at construction. The calculation has no unit, unlike the date
''' comparison.
''' </summary>
Public Class ComparisonStringItem
    Implements IComparisonItem

    '============================================================
    ' コンストラクタ
    '============================================================
    Private ReadOnly _judgeKind As JudgeKind
    ''' <summary>
    ''' Source string passed as the second argument to StringUtility.Judge, with the destination
    ''' string as the third.
    ''' </summary>
    Private ReadOnly _sourceStr As String
    Private ReadOnly _destinationStr As String
    ''' <summary>
    ''' The calculation type and value are forwarded unchanged to StringUtility.Judge, which decides
    ''' how they apply.
    ''' </summary>
    Private ReadOnly _calculationType As OperationKind
    Private ReadOnly _calculationValue As Integer

    ''' <summary>
    ''' Arguments are stored as given without null or range checks, so null strings reach
    ''' StringUtility.Judge.
    ''' </summary>
    Public Sub New(ByVal judgeKind As JudgeKind, ByVal sourceStr As String, ByVal destinationStr As String, ByVal calculationType As OperationKind, ByVal calculationValue As Integer)
        _judgeKind = judgeKind
        _sourceStr = sourceStr
        _destinationStr = destinationStr
        _calculationType = calculationType
        _calculationValue = calculationValue
    End Sub

    ''' <summary>
    ''' Fields are read-only, so every call passes the same five arguments to StringUtility.Judge.
    ''' </summary>
    Public Function DoJudgement() As Boolean Implements IComparisonItem.DoJudgement
        Return StringUtility.Judge(_judgeKind, _sourceStr, _destinationStr, _calculationType, _calculationValue)
    End Function

End Class
