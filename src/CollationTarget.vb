'==========================================
' 照合対象データクラス
'==========================================
Public Class CollationComparisonItem

    Public Property ComparisonTarget As ICollationTarget
    ''' <summary>
    ''' Always overwritten by the constructor, so the initializer value 1 never survives
    ''' construction.
    ''' </summary>
    Private ReadOnly _columnNumber As Integer = 1
    Public ReadOnly Property ColumnNumber As Integer
        Get
            Return _columnNumber
        End Get
    End Property
    Public Property InputTarget As ICollationTarget
    Public Property ConditionSetting As CollationConditionSetting
    Public ReadOnly Property ComparisonRangeSettings As RangeSettings
    Public ReadOnly Property InputRangeSettings As RangeSettings

    Public Property InputExclusionCharacters As ExclusionCharacters = ExclusionCharacters.None

    Public Property ComparisonExclusionCharacters As ExclusionCharacters = ExclusionCharacters.None

    Public Sub New(ByVal comparison As ICollationTarget, ByVal columnNumber As Integer, ByVal input As ICollationTarget, ByVal setting As CollationConditionSetting, ByVal comparisonRangeSettings As RangeSettings, ByVal inputRangeSettings As RangeSettings, ByVal comparisonExclusionCharacters As ExclusionCharacters, ByVal inputExclusionCharacters As ExclusionCharacters)
        ComparisonTarget = comparison
        InputTarget = input
        ConditionSetting = setting
        ' Assigned through the backing fields because the two range-setting properties are
        ' read-only.
        _comparisonRangeSettings = comparisonRangeSettings
        _inputRangeSettings = inputRangeSettings
        Me.ComparisonExclusionCharacters = comparisonExclusionCharacters
        Me.InputExclusionCharacters = inputExclusionCharacters
        _columnNumber = columnNumber
    End Sub

    ''' <summary>
    ''' Only string values get the exclusion characters and range extraction applied. Any other
    ''' value, such as a Date, is returned as it is.
    ''' </summary>
    Public Function GetInputRangedValue() As Object
        Dim targetValue = InputTarget.GetCollationValue(ColumnNumber)

        Dim strInputTarget = TryCast(targetValue, String)

        If IsNothing(strInputTarget) Then
            Return targetValue
        End If

        Return StringUtility.GetRangeExtractedString(strInputTarget, InputExclusionCharacters,
                                            InputRangeSettings.RangeType, InputRangeSettings.RangeStart,
                                            InputRangeSettings.RangeEnd, InputRangeSettings.AiType)

    End Function

    ''' <summary>
    ''' Reads the single value at ColumnNumber for display. GetComparisonRangedInternalValue is the
    ''' per-row variant.
    ''' </summary>
    Public Function GetComparisonRangedDispValue() As Object

        Dim targetValue = ComparisonTarget.GetCollationValue(ColumnNumber)

        Dim strComparisonTarget = TryCast(targetValue, String)

        If IsNothing(strComparisonTarget) Then
            Return targetValue
        End If

        Return StringUtility.GetRangeExtractedString(strComparisonTarget, ComparisonExclusionCharacters,
                                            ComparisonRangeSettings.RangeType, ComparisonRangeSettings.RangeStart,
                                            ComparisonRangeSettings.RangeEnd, ComparisonRangeSettings.AiType)


    End Function

    ''' <summary>
    ''' Current date and time targets hold one value, so every row gets the same value at index 0.
    ''' </summary>
    Public Function GetComparisonRangedInternalValue(ByVal rowIndex As Integer) As Object

        If (TypeOf ComparisonTarget Is CurrentDateCollationTarget) Or (TypeOf ComparisonTarget Is CurrentTimeCollationTarget) Then
            Return ComparisonTarget.GetCollationValue(0)
        End If

        Dim targetValues = ComparisonTarget.GetAllCollationValues(ColumnNumber)

        Dim targetValue As Object

        ' When rowIndex is past the end, a label falls back to its single value and so matches
        ' every row. Other targets give an empty string. Example: with 2 values, rowIndex 2 takes
        ' this path.
        If IsNothing(targetValues) OrElse targetValues.Count <= rowIndex Then
            If TypeOf ComparisonTarget Is BtLabelBase Then
                targetValue = ComparisonTarget.GetCollationValue(0)
            Else
                Return String.Empty
            End If
        Else
            targetValue = targetValues.Item(rowIndex)
        End If

        Dim strTargetValue = TryCast(targetValue, String)

        If IsNothing(strTargetValue) Then
            Return targetValue
        End If

        Return StringUtility.GetRangeExtractedString(strTargetValue, ComparisonExclusionCharacters,
                                            ComparisonRangeSettings.RangeType, ComparisonRangeSettings.RangeStart,
                                            ComparisonRangeSettings.RangeEnd, ComparisonRangeSettings.AiType)

    End Function

End Class

''' <summary>
''' Defaults are Match, no operation, 0 and Day.
''' </summary>
Public Class CollationConditionSetting

    Public Property JudgeKind As JudgeKind = JudgeKind.Match

    Public Property CalculationKind As OperationKind = OperationKind.None

    Public Property CalculationValue As Integer = 0

    Public Property CalculationTarget As OperationUnit = OperationUnit.Day

    Public Sub New()

    End Sub

    Public Sub New(ByVal judgeKind As JudgeKind)
        Me.New(judgeKind, OperationKind.None, 0)
    End Sub

    ''' <summary>
    ''' Leaves CalculationTarget at its Day default.
    ''' </summary>
    Public Sub New(ByVal judgeKind As JudgeKind, ByVal calculationKind As OperationKind, ByVal calculationValue As Integer)
        Me.JudgeKind = judgeKind
        Me.CalculationKind = calculationKind
        Me.CalculationValue = calculationValue
    End Sub

    Public Sub New(ByVal judgeKind As JudgeKind, ByVal calculationKind As OperationKind, ByVal calculationValue As Integer, ByVal calculationTarget As OperationUnit)
        Me.New(judgeKind, calculationKind, calculationValue)
        Me.CalculationTarget = calculationTarget
    End Sub

End Class
