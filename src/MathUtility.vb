''' <summary>
''' Provides shared numeric helpers that report failure through ErrorManager instead of throwing. On
''' failure they set ERROR_CONVERTSTRINGTONUMERIC or ERROR_CALCULATION and return a fallback value.
''' IsNumeric reads that error back after calling ParseToDecimal, and GetDegitGroupingText uses both
''' methods to validate and normalise text before grouping digits.
''' </summary>
Public Class MathUtility
    Private Const SIGNIFICANT_DIGITS As Integer = 12
    Private Const FORMAT_THOUSANDS_SEPARATOR As String = "{0:#,##0}"

    ''' <summary>
    ''' 四捨五入する。
    ''' </summary>
    ''' <param name="value">四捨五入する値</param>
    ''' <param name="numberofDecimals">小数部の桁数</param>
    ''' <returns>四捨五入した値</returns>
    ''' <remarks>ヒットD2000の四捨五入を移植</remarks>
    Public Shared Function Round(ByVal value As Decimal, ByVal numberofDecimals As Integer) As Decimal
        ' 結果
        Dim result As Decimal
        ' 計算中結果
        Dim calculatingResult As Decimal
        ' 循環カウンタ1
        Dim counter As Integer
        ' 循環カウンタ2
        Dim counter2 As Integer
        ' ボーダー値
        Dim borderValue As Decimal

        ' 小数部を整数部へ
        calculatingResult = value
        ' Shifts the wanted decimals into the integer part by repeated multiplication; when
        ' numberofDecimals is zero or negative, neither loop runs and the value is rounded to a
        ' whole number.
        For counter = 0 To numberofDecimals - 1
            calculatingResult = calculatingResult * 10
        Next
        ' 四捨五入
        borderValue = 0.5D
        If calculatingResult < 0 Then
            borderValue = -borderValue
        End If
        ' Adding 0.5 away from zero and then truncating with Fix rounds halves away from zero.
        ' With two decimals, 2.345 becomes 234.5 + 0.5 = 235, giving 2.35, and -2.345 becomes
        ' -235, giving -2.35.
        result = Fix(calculatingResult + borderValue)
        ' 再び小数部へ
        calculatingResult = result
        For counter2 = 0 To numberofDecimals - 1
            calculatingResult = calculatingResult / 10
        Next
        Return calculatingResult
    End Function

    ''' <summary>
    ''' 第2オペランドにより指定された演算を、第1オペランドに対して行う。
    ''' </summary>
    ''' <param name="targetValue">第1オペランド</param>
    ''' <param name="calculationType">演算種別</param>
    ''' <param name="value">第2オペランド</param>
    ''' <returns>演算後の値</returns>
    ''' <remarks>演算に失敗した場合はエラーを設定し、第1オペランドを返す</remarks>
    Public Shared Function CalculateByOperator(ByVal targetValue As Decimal, ByVal calculationType As App.Enums.OperationKind, ByVal value As Decimal) As Decimal
        Try
            ' An OperationKind not listed here reaches the final Return, so targetValue comes back
            ' unchanged and no error is set.
            Select Case calculationType
                Case App.Enums.OperationKind.None
                    Return targetValue
                Case App.Enums.OperationKind.Addition
                    Return targetValue + value
                Case App.Enums.OperationKind.Subtraction
                    Return targetValue - value
                Case App.Enums.OperationKind.Multiplication
                    Return targetValue * value
                Case App.Enums.OperationKind.Division
                    If value = 0 Then
                        ErrorManager.SetError(MessageResources.ERROR_CALCULATION)
                        Return targetValue
                    End If
                    Return targetValue / value
            End Select
        Catch ex As Exception
            ' Exceptions from the arithmetic, such as a Decimal overflow, are reported as
            ' ERROR_CALCULATION, and the first operand is returned.
            ErrorManager.SetError(MessageResources.ERROR_CALCULATION)
        End Try
        Return targetValue
    End Function

    ''' <summary>
    ''' 文字列の数値を通常表記の10進数に変換する。
    ''' </summary>
    ''' <param name="targetString">通常10進表記の数値を表す文字列(console型)</param>
    ''' <returns>指定された文字列と同じ数値を持つ、Decimal型の値</returns>
    Public Shared Function ParseToDecimal(ByVal targetString As String) As Decimal
        If String.IsNullOrEmpty(targetString) Then
            ErrorManager.SetError(MessageResources.ERROR_CONVERTSTRINGTONUMERIC)
            Return Decimal.Zero
        End If

        Try
            ' Decimal.Parse's default number style accepts surrounding white space, a leading or
            ' trailing sign, a decimal point and comma group separators, so "1,234.5" gives 1234.5
            ' and "12-" gives -12.
            Return Decimal.Parse(targetString, Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            ErrorManager.SetError(MessageResources.ERROR_CONVERTSTRINGTONUMERIC)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 文字列の数値を通常表記の10進数(整数)に変換する。
    ''' </summary>
    ''' <param name="targetString">通常10進表記の数値を表す文字列(console型)</param>
    ''' <returns>指定された文字列と同じ数値を持つ、整数の値</returns>
    ''' <remarks>小数を指定した場合小数部を無視した整数に変換する</remarks>
    Public Shared Function ParseToInteger(ByVal targetString As String) As Integer
        If String.IsNullOrEmpty(targetString) Then
            ErrorManager.SetError(MessageResources.ERROR_CONVERTSTRINGTONUMERIC)
            Return 0
        End If

        Try
            ' Fix truncates toward zero, so "-3.7" gives -3; a value outside the Integer range
            ' makes CInt throw, which is caught below and returns 0.
            Return CInt(Fix(Decimal.Parse(targetString, Globalization.CultureInfo.InvariantCulture)))
        Catch ex As Exception
            ErrorManager.SetError(MessageResources.ERROR_CONVERTSTRINGTONUMERIC)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' 文字列の数値が通常表記の10進数かを返す
    ''' </summary>
    ''' <param name="targetString">数値かどうかを判断する文字列</param>
    ''' <returns>数値ならtrue</returns>
    Public Shared Function IsNumeric(ByVal targetString As String) As Boolean
        ' The parsed value is discarded; the first check depends only on whether ErrorManager then
        ' holds ERROR_CONVERTSTRINGTONUMERIC, so null or empty input returns False before IndexOf
        ' is reached.
        ParseToDecimal(targetString)
        If ErrorManager.GetError = MessageResources.ERROR_CONVERTSTRINGTONUMERIC Then
            Return False
        End If
        'Decimalパース時に末尾の"+"、"-"も許容されてしまうため当メソッド内で対応する。
        Dim index As Integer
        index = targetString.IndexOf("-"c)
        ' A sign is accepted only at index 0: "-12" passes, while "12-", which Decimal.Parse
        ' accepted, is rejected.
        If 0 < index Then Return False
        index = targetString.IndexOf("+"c)
        If 0 < index Then Return False
        Return True
    End Function

    ''' <summary>
    ''' 小数を含む数値を比較する。
    ''' </summary>
    ''' <param name="leftValue">左辺</param>
    ''' <param name="rightValue">右辺</param>
    ''' <returns>左辺がより小さい場合-1、同一の場合0、左辺がより大きい場合1</returns>
    ''' <remarks>12桁の有効桁数を考慮した場合に同一の値とみなす。</remarks>
    Public Shared Function DecimalCompare(ByVal leftValue As Decimal, ByVal rightValue As Decimal) As Integer
        'decimalの有効桁数は28桁で負数を考慮する必要もないため以降の処理に符号は考慮しない
        Dim absValue As Decimal = Fix(Math.Max(Math.Abs(leftValue), Math.Abs(rightValue)))
        Dim significantDigits As Integer
        '整数部の桁数を求める(0の場合最低1とする)
        If absValue = 0 Then
            significantDigits = 1
        Else
            'expressionがdoubleのため取り扱い方には注意
            significantDigits = CInt(Fix(Math.Log10(absValue)) + 1)
        End If
        '仮数部(1.XX,42)で考える為12桁中の最上位桁を除く11桁で精度を考える。
        Dim standard As Decimal = Math.Pow(10, significantDigits - SIGNIFICANT_DIGITS - 1)
        If standard > Math.Abs(leftValue - rightValue) Then Return 0
        '精度誤差を考慮し0とされた場合を除く大小比較値を返す
        Return leftValue.CompareTo(rightValue)
    End Function

    ''' <summary>
    ''' 数値の文字列に3桁毎にカンマを入れる。
    ''' </summary>
    ''' <param name="inputText">数値の文字列</param>
    ''' <returns>3桁毎にカンマが入っている文字列</returns>
    ''' <remarks>符号が指定されている場合文字列で揃える</remarks>
    Public Shared Function GetDegitGroupingText(ByVal inputText As String) As String
        Dim result As String

        '数値でない場合処理を行わない。
        If Not IsNumeric(inputText) Then Return inputText
        '小数部は丸め込みを防ぐ為文字列で処理する
        Dim decimalText As String = ParseToDecimal(inputText).ToString(Globalization.CultureInfo.InvariantCulture)
        Dim decimalIndex As Integer = decimalText.IndexOf("."c)

        Dim decimalPart As String = String.Empty
        If decimalIndex <> -1 Then
            ' String.Format uses the invariant culture, so the thousands separator is always a
            ' comma.
            result = String.Format(Globalization.CultureInfo.InvariantCulture, FORMAT_THOUSANDS_SEPARATOR, ParseToDecimal(decimalText.Substring(0, decimalIndex)))
            decimalPart = decimalText.Substring(decimalIndex)
        Else
            result = String.Format(Globalization.CultureInfo.InvariantCulture, FORMAT_THOUSANDS_SEPARATOR, ParseToDecimal(decimalText))
        End If

        '符号が指定されていた場合は数値が0でも符号を付加する。
        If inputText(0) = "+"c Then
            If result(0) <> "+"c Then result = "+"c & result
        ElseIf inputText(0) = "-"c Then
            If result(0) <> "-"c Then result = "-"c & result
        End If

        Return result & decimalPart
    End Function

    ''' <summary>
    ''' 数値が閾値の範囲内かを表す。
    ''' </summary>
    ''' <param name="targetNumber">チェックする数値</param>
    ''' <param name="lower">下限</param>
    ''' <param name="upper">上限</param>
    ''' <returns>範囲内ならTrueを返す。</returns>
    Public Shared Function InRange(ByVal targetNumber As Decimal, ByVal lower As Decimal, ByVal upper As Decimal) As Boolean
        ' Both bounds are inclusive; if lower is greater than upper, no value is in range.
        If targetNumber < lower Or upper < targetNumber Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' 文字列形式の数値から小数部の桁数を取得する。
    ''' </summary>
    ''' <param name="number">数値を表す文字列</param>
    ''' <returns>少数部がある場合小数部の桁数、ない場合0を返す。</returns>
    ''' <remarks>不正な値が指定された場合実害はないが"0"を返す</remarks>
    Public Shared Function GetDecimalDigit(ByVal number As String) As Integer
        ' Unlike the parsers, this uses the current culture's decimal separator; it counts the
        ' characters after the separator's first occurrence, so "12.345" gives 6 - 1 - 2 = 3.
        Dim separatorIndex As Integer = number.IndexOf(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.Chars(0))
        If separatorIndex = -1 Then Return 0
        Return number.Length - 1 - separatorIndex
    End Function

End Class
