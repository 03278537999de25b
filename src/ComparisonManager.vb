Public Class ComparisonManager

    Private ReadOnly _conditionsEvaluation As ConditionsEvaluation

    Private ReadOnly _comparisonItems As List(Of IComparisonItem)

    'コンストラクタ
    Public Sub New(ByVal conditionsEvaluation As ConditionsEvaluation)
        _comparisonItems = New List(Of IComparisonItem)
        _conditionsEvaluation = conditionsEvaluation
    End Sub

    ''' <summary>
    ''' Dates are checked first, so a Date or date box on either side wins over a TimeSpan
    ''' destination. The source always reads row 0; only the destination uses destinationIndex.
    ''' </summary>
    Public Sub AddCondition(ByVal source As Object, ByVal destination As Object, ByVal destinationIndex As Integer, ByVal judgeKind As JudgeKind, ByVal calculationType As OperationKind, ByVal calculationTarget As OperationUnit, ByVal calculationValue As Integer)
        '日付が絡む場合は日付判定を行う
        If TypeOf source Is BtInputDateBox OrElse TypeOf source Is Date OrElse
              TypeOf destination Is BtInputDateBox OrElse TypeOf destination Is Date Then

            Dim sourceDate As Date
            Dim sourceDatePattern As DatePattern
            Dim destinationDate As Date
            Dim destinationDatePattern As DatePattern

            ' Conversion failures become an always-false item rather than propagating to the
            ' caller.
            Try
                sourceDate = GetDateForComparison(source)
                destinationDate = GetDateForComparison(destination, destinationIndex)
            Catch ex As Exception
                _comparisonItems.Add(New ComparisonInvalidItem)

                Return
            End Try

            If TypeOf source Is BtInputDateBox Then
                Dim sourceInputDateBox As BtInputDateBox = DirectCast(source, BtInputDateBox)
                sourceDatePattern = sourceInputDateBox.OutputPattern
            Else
                ' YYYYMMDD matches the format GetDateForComparison uses when it parses plain text.
                sourceDatePattern = DatePattern.YYYYMMDD
            End If

            If TypeOf destination Is BtInputDateBox Then
                Dim destinationInputDateBox As BtInputDateBox = DirectCast(destination, BtInputDateBox)
                destinationDatePattern = destinationInputDateBox.OutputPattern
            Else
                destinationDatePattern = DatePattern.YYYYMMDD
            End If

            _comparisonItems.Add(New ComparisonDateItem(judgeKind, sourceDate, sourceDatePattern, destinationDate, destinationDatePattern, calculationType, calculationTarget, calculationValue))

        ElseIf TypeOf destination Is TimeSpan Then
            '時刻数値を判定に用いる

            Dim sourceTime As TimeSpan
            Dim isCompareIncludeSeconds As Boolean

            Dim sourceStr As String
            Dim destinationTime As TimeSpan = CType(destination, TimeSpan)

            sourceStr = GetStringForComparison(source)
            ' isCompareIncludeSeconds is set by parsing the source text only.
            sourceTime = TimeUtility.ToTimeForJudge(sourceStr, isCompareIncludeSeconds)


            ' This branch reports conversion errors through ErrorManager rather than through
            ' exceptions.
            If ErrorManager.GetError() <> Nothing Then
                _comparisonItems.Add(New ComparisonInvalidItem)
                Return
            End If

            _comparisonItems.Add(New ComparisonTimeItem(judgeKind, sourceTime, destinationTime, isCompareIncludeSeconds))
        Else
            Dim sourceStr As String
            Dim destinationStr As String
            'Date, TimeSpan以外のパターン
            Try
                sourceStr = GetStringForComparison(source)
                destinationStr = GetStringForComparison(destination, destinationIndex)
            Catch ex As Exception
                _comparisonItems.Add(New ComparisonInvalidItem)
                Return
            End Try

            _comparisonItems.Add(New ComparisonStringItem(judgeKind, sourceStr, destinationStr, calculationType, calculationValue))
        End If
    End Sub

    ''' <summary>
    ''' Text is parsed as year, month and day separated by slashes.
    ''' </summary>
    Private Function GetDateForComparison(ByVal target As Object, Optional ByVal index As Integer = 0) As Date
        If (TypeOf target Is BtInputDateBox) Then
            Dim inputDateBox As BtInputDateBox = DirectCast(target, BtInputDateBox)
            Return inputDateBox.DisplayDate
        End If
        If (TypeOf target Is Date) Then
            Return CDate(target)
        End If
        Dim targetStr As String = GetStringForComparison(target, index)
        Dim result As Date = DateUtility.ToDate(targetStr, DatePattern.YYYYMMDD, DateSeparator.Slash)
        ' Turns the reported parse error into an exception, so the caller's Catch records an
        ' invalid item.
        If ErrorManager.GetError() <> Nothing Then
            Throw New InvalidCastException()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Only look-up boxes and table views use index. Every other control always reads row 0.
    ''' </summary>
    Private Function GetStringForComparison(ByVal target As Object, Optional ByVal index As Integer = 0) As String
        If (TypeOf target Is BtLabelBase) Then
            Dim label As BtLabelBase = DirectCast(target, BtLabelBase)
            Return label.GetLogData(0)
        End If
        If (TypeOf target Is BtTextBox) Then
            Dim textBox As BtTextBox = DirectCast(target, BtTextBox)
            Return textBox.GetLogData(0)
        End If
        If (TypeOf target Is BtDropDownBox) Then
            Dim dropdown As BtDropDownBox = DirectCast(target, BtDropDownBox)
            Return dropdown.GetLogData(0)
        End If
        If (TypeOf target Is BtCheckBox) Then
            Dim checkBox As BtCheckBox = DirectCast(target, BtCheckBox)
            Return checkBox.GetLogData(0)
        End If
        If (TypeOf target Is BtRadioButtonGroup) Then
            Dim radioGroup As BtRadioButtonGroup = DirectCast(target, BtRadioButtonGroup)
            Return radioGroup.GetLogData(0)
        End If
        If (TypeOf target Is BtLookUpBox) Then
            Dim lookup As BtLookUpBox = DirectCast(target, BtLookUpBox)
            Return lookup.GetLogData(index)
        End If
        If (TypeOf target Is BtTableView) Then
            Dim tableView As BtTableView = DirectCast(target, BtTableView)
            Return tableView.GetLogData(index)
        End If
        If (TypeOf target Is String) Then
            Return CStr(target)
        End If
        If (TypeOf target Is Integer) Then
            ' The invariant culture keeps the output independent of the device locale. Example:
            ' decimal 1.5 always becomes "1.5".
            Return CInt(target).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        If (TypeOf target Is Decimal) Then
            Return CDec(target).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        ' Unsupported types reach here. AddCondition's date and string branches catch this
        ' exception.
        Throw New InvalidCastException()
    End Function

    ''' <summary>
    ''' Items are evaluated in the order they were added. Evaluation stops at the first failure
    ''' under All, or at the first success otherwise.
    ''' </summary>
    Public Function DoJudge() As Boolean
        ' With no conditions the result is False, even under All.
        If _comparisonItems Is Nothing OrElse _comparisonItems.Count = 0 Then
            Return False
        Else
            If _conditionsEvaluation = ConditionsEvaluation.All Then
                For Each comparisonItem In _comparisonItems
                    If Not comparisonItem.DoJudgement() Then
                        Return False
                    End If
                Next
                Return True
            Else
                For Each comparisonItem In _comparisonItems
                    If comparisonItem.DoJudgement() Then
                        Return True
                    End If
                Next
                Return False
            End If
        End If
    End Function


End Class
