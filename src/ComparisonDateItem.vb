''' <summary>
''' Holds both dates at construction, so later edits to the source controls do not change the
''' result.
''' </summary>
Public Class ComparisonDateItem
    Implements IComparisonItem

    Private ReadOnly _judgeKind As JudgeKind
    Private ReadOnly _sourceDate As Date
    Private ReadOnly _destinationDate As Date
    Private ReadOnly _calculationType As OperationKind
    Private ReadOnly _calculationTarget As OperationUnit
    Private ReadOnly _calculationValue As Integer
    Private ReadOnly _isCompareIncludeDay As Boolean

    Public Sub New(ByVal judgeKind As JudgeKind, ByVal sourceDate As Date, ByVal sourceDatePattern As DatePattern, ByVal destinationDate As Date, ByVal destinationDatePattern As DatePattern, ByVal calculationType As OperationKind, ByVal calculationTarget As OperationUnit, ByVal calculationValue As Integer)
        _judgeKind = judgeKind
        _sourceDate = sourceDate
        _destinationDate = destinationDate
        _calculationType = calculationType
        _calculationTarget = calculationTarget
        _calculationValue = calculationValue

        ' The day is compared only when both patterns include one. If either side lacks a day,
        ' only the remaining parts take part.
        _isCompareIncludeDay = DateUtility.IsIncludeDay(sourceDatePattern) And DateUtility.IsIncludeDay(destinationDatePattern)
    End Sub

    Public Function DoJudgement() As Boolean Implements IComparisonItem.DoJudgement
        Return DateUtility.Judge(_judgeKind, _sourceDate, _destinationDate, _calculationType, _calculationTarget, _calculationValue, _isCompareIncludeDay)
    End Function
End Class
