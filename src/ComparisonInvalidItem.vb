''' <summary>
''' Always fails. Under All this makes the whole judgement false, and under Any it never makes it
''' true.
''' </summary>
Public Class ComparisonInvalidItem
    Implements IComparisonItem

    Public Function DoJudgement() As Boolean Implements IComparisonItem.DoJudgement
        Return False
    End Function
End Class
