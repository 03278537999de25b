' Converts between date strings and Date values using pattern and separator enums, clamps dates to
' a range, shifts dates by years, months or days, and compares them at day or month precision.
' Parsing builds an exact format string from GetDateSeparator and GetDateFormatString, then parses
' it in the private ToDate with a widened two-digit-year window. Formatting first turns every
' input into a yyyy/MM/dd string, then reparses and re-emits it in the requested pattern. Failed
' conversions call ErrorManager.SetError and return a default Date or a Nothing string instead of
' throwing, so callers must check the error state. Judge shifts the destination date with
' CalculateDate and tests the source against it with Compare; the class holds only constants, so
' no call order is required.
Imports System.Globalization

''' <summary>
''' 日付操作クラス
''' </summary>
''' <remarks></remarks>
Public Class DateUtility

    ''' <summary>ハイフン</summary>
    Private Const SEPARATOR_HYPHEN As String = "-"
    ''' <summary>ドット</summary>
    Private Const SEPARATOR_DOT As String = "."
    ''' <summary>スラッシュ</summary>
    Private Const SEPARATOR_SLASH As String = "/"
    ''' <summary>スペース</summary>
    Private Const SEPARATOR_SPACE As String = " "

    ''' <summary>共通日付フォーマット</summary>
    Private Const COMMON_DATE_FORMAT As App.Enums.DatePattern = App.Enums.DatePattern.YYYYMMDD

    ''' <summary>共通区切り文字</summary>
    Private Const COMMON_DATE_SEPARATOR As App.Enums.DateSeparator = App.Enums.DateSeparator.Hyphen

    ''' <summary>和暦対応の為の設定</summary>
    Private Const SHORT_YEAR_MAX As Integer = 2079

    ''' <summary>
    ''' 指定された共通フォーマットの日付文字列をDateに変換します。
    ''' </summary>
    ''' <param name="dateText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToDateFromCommonFormat(dateText As String) As Date
        ' The common pattern is YYYYMMDD with hyphens, so only text shaped like yyyy-MM-dd parses;
        ' slash-separated input fails and yields the default Date.
        Return ToDate(dateText, COMMON_DATE_FORMAT, COMMON_DATE_SEPARATOR)
    End Function

    ''' <summary>
    ''' 指定されたパターンの日付文字列をDateに変換します。
    ''' </summary>
    ''' <param name="dateText"></param>
    ''' <param name="dateFormat"></param>
    ''' <param name="dateSeparator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToDate(ByVal dateText As String, ByVal dateFormat As App.Enums.DatePattern, ByVal dateSeparator As App.Enums.DateSeparator) As Date

        ' The separator is resolved first because the format string embeds it. An unrecognised
        ' DateSeparator gives an empty string, so for YYYYMMDD the text must then be yyyyMMdd with
        ' the parts adjacent.
        Dim separatorText As String = GetDateSeparator(dateSeparator)
        Dim formatText As String = GetDateFormatString(dateFormat, separatorText)

        Return ToDate(dateText, formatText)

    End Function

    ''' <summary>
    ''' 指定されたパターンの日付文字列をDateに変換します。
    ''' </summary>
    ''' <param name="dateText"></param>
    ''' <param name="dateFormat"></param>
    ''' <param name="dateSeparator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ToDate(ByVal dateText As String, ByVal dateFormat As App.Enums.OcrDateOutputPattern, ByVal dateSeparator As App.Enums.DateSeparator) As Date

        Dim separatorText As String = GetDateSeparator(dateSeparator)
        ' The OCR pattern has its own format lookup, which maps every OCR pattern onto a
        ' DatePattern format string.
        Dim formatText As String = GetOcrDateFormatString(dateFormat, separatorText)

        Return ToDate(dateText, formatText)

    End Function

    ''' <summary>
    ''' 指定されたフォーマットの日付文字列をDateに変換します。
    ''' </summary>
    ''' <param name="dateText"></param>
    ''' <param name="formatString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ToDate(ByVal dateText As String, ByVal formatString As String) As Date
        Try
            ' InvariantCulture's format info is read-only, so a cloned, writable copy is needed
            ' before the calendar setting below can be changed.
            Dim provider = DirectCast(CultureInfo.InvariantCulture.DateTimeFormat.Clone(), DateTimeFormatInfo)
            ' With the maximum at 2079, a two-digit year 00–79 parses into 2000–2079 and 80–99
            ' into 1980–1999. For example, yy "79" gives 2079 and "80" gives 1980.
            provider.Calendar.TwoDigitYearMax = SHORT_YEAR_MAX

            ' ParseExact requires the whole text to match the format, including the literal
            ' separators, with no extra characters.
            Return Date.ParseExact(dateText, formatString, provider)
        Catch ex As System.ArgumentNullException

        Catch ex As System.FormatException

        Catch ex As System.Exception

        End Try
        ' Reached only after one of the catches above, because a successful parse returns inside
        ' the Try.
        ErrorManager.SetError("日付への変換に失敗しました。")
        ' Nothing for a Date is Date.MinValue, so a failed parse cannot be told apart from that
        ' value except through the error set by ErrorManager.
        Return Nothing
    End Function

    ''' <summary>
    ''' 日付書式文字列を取得します。
    ''' </summary>
    ''' <param name="dateFormat"></param>
    ''' <param name="separator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetDateFormatString(ByVal dateFormat As App.Enums.DatePattern, ByVal separator As String) As String

        ' Each case places the separator between the parts through {0}; for example, YYMMDD with
        ' "." gives "yy.MM.dd" and MMYYYY with "-" gives "MM-yyyy".
        Select Case dateFormat
            Case App.Enums.DatePattern.YYYYMMDD
                Return String.Format("yyyy{0}MM{0}dd", separator)
            Case App.Enums.DatePattern.YYYYMM
                Return String.Format("yyyy{0}MM", separator)
            Case App.Enums.DatePattern.YYMMDD
                Return String.Format("yy{0}MM{0}dd", separator)
            Case App.Enums.DatePattern.YYMM
                Return String.Format("yy{0}MM", separator)
            Case App.Enums.DatePattern.MMDDYYYY
                Return String.Format("MM{0}dd{0}yyyy", separator)
            Case App.Enums.DatePattern.MMYYYY
                Return String.Format("MM{0}yyyy", separator)
            Case App.Enums.DatePattern.MMDDYY
                Return String.Format("MM{0}dd{0}yy", separator)
            Case App.Enums.DatePattern.MMYY
                Return String.Format("MM{0}yy", separator)
            Case App.Enums.DatePattern.DDMMYYYY
                Return String.Format("dd{0}MM{0}yyyy", separator)
            Case App.Enums.DatePattern.DDMMYY
                Return String.Format("dd{0}MM{0}yy", separator)
        End Select

        ' Any pattern not listed falls back to slash-separated year-month-day, and the requested
        ' separator is ignored here.
        Return "yyyy/MM/dd"

    End Function

    ''' <summary>
    ''' 日付書式文字列を取得します。
    ''' </summary>
    ''' <param name="dateFormat"></param>
    ''' <param name="separator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetOcrDateFormatString(ByVal dateFormat As App.Enums.OcrDateOutputPattern, ByVal separator As String) As String

        Select Case dateFormat
            Case App.Enums.OcrDateOutputPattern.Format
                ' CType reinterprets the numeric value of Format as a DatePattern. If that value
                ' matches no case in GetDateFormatString, its yyyy/MM/dd fallback applies.
                Return GetDateFormatString(CType(dateFormat, App.Enums.DatePattern), separator)
            Case Else
                ' Every other OCR pattern is read as four-digit year, month and day with the
                ' requested separator.
                Return GetDateFormatString(App.Enums.DatePattern.YYYYMMDD, separator)
        End Select

    End Function

    ''' <summary>
    ''' Dateの値を共通フォーマットの日付文字列に変換します。
    ''' </summary>
    ''' <param name="formatTarget"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatCommonDate(formatTarget As Date) As String
        ' Produces the yyyy-MM-dd shape that ToDateFromCommonFormat parses back.
        Return FormatDate(formatTarget, COMMON_DATE_FORMAT, COMMON_DATE_SEPARATOR)
    End Function

    ''' <summary>
    ''' Dateの値を指定パターンの日付文字列に変換します。
    ''' </summary>
    ''' <param name="formatTarget"></param>
    ''' <param name="dateFormat"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FormatDate(ByVal formatTarget As Date, ByVal dateFormat As App.Enums.DatePattern, ByVal dateSeparator As App.Enums.DateSeparator) As String
        ' The value is turned into the slash string that the string overload requires; the time of
        ' day is dropped here.
        Dim tempDateString As String = formatTarget.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)

        Return FormatDate(tempDateString, dateFormat, dateSeparator)
    End Function

    ''' <summary>
    ''' 日付文字列を指定パターンの文字列に変換します。
    ''' </summary>
    ''' <param name="formatTarget">変換対象文字列</param>
    ''' <param name="dateFormat">日付のパターン</param>
    ''' <returns>変換後文字列</returns>
    ''' <remarks>日付文字列は 「yyyy/MM/dd」の形式で扱われます。</remarks>
    Public Shared Function FormatDate(ByVal formatTarget As String, ByVal dateFormat As App.Enums.DatePattern, ByVal dateSeparator As App.Enums.DateSeparator) As String

        ' An unknown separator value becomes an empty string, so the formatted parts run together.
        Dim separatorText As String = GetDateSeparator(dateSeparator)

        Return FormatDate(formatTarget, dateFormat, separatorText)

    End Function

    ''' <summary>
    ''' 日付区切り文字を変換します。
    ''' </summary>
    ''' <param name="dateSeparator"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetDateSeparator(ByVal dateSeparator As App.Enums.DateSeparator) As String

        ' Starts empty so that an enum value with no case returns an empty separator, not Nothing.
        Dim separatorText As String = String.Empty

        Select Case dateSeparator
            Case App.Enums.DateSeparator.Slash
                separatorText = SEPARATOR_SLASH
            Case App.Enums.DateSeparator.Period
                separatorText = SEPARATOR_DOT
            Case App.Enums.DateSeparator.Hyphen
                separatorText = SEPARATOR_HYPHEN
            Case App.Enums.DateSeparator.Space
                separatorText = SEPARATOR_SPACE
        End Select

        Return separatorText

    End Function

    ''' <summary>
    ''' 日付文字列を指定パターンの文字列に変換します。
    ''' </summary>
    ''' <param name="formatTarget">変換対象文字列</param>
    ''' <param name="dateFormat">日付のパターン</param>
    ''' <param name="dateSeparator">区切り文字</param>
    ''' <returns>変換後文字列</returns>
    ''' <remarks>日付文字列は「yyyy/MM/dd」の形式で扱われます。</remarks>
    Public Shared Function FormatDate(ByVal formatTarget As String, ByVal dateFormat As App.Enums.DatePattern, ByVal dateSeparator As String) As String

        Dim targetDateString As String
        Dim provider As IFormatProvider = CultureInfo.InvariantCulture

        Try

            ' The input must be exactly four-digit year, two-digit month and day joined by
            ' slashes; any other shape goes to the catch.
            Dim tempDate As Date = Date.ParseExact(formatTarget, "yyyy/MM/dd", provider)

            Dim formatString As String = GetDateFormatString(dateFormat, dateSeparator)

            ' yy output keeps only the last two year digits; for example, year 2024 with DDMMYY
            ' and "." gives "dd.MM.24". That text reads back through ToDate only within the
            ' 1980–2079 window.
            targetDateString = tempDate.ToString(formatString, provider)

        Catch ex As Exception
            ErrorManager.SetError("日付フォーマットへの変換に失敗しました。")
            ' A Nothing string, not an empty one, signals failure alongside the error recorded by
            ' ErrorManager.
            targetDateString = Nothing
        End Try

        Return targetDateString

    End Function

    ''' <summary>
    ''' Dateの値を指定された範囲内の値に丸めます。
    ''' </summary>
    ''' <param name="targetDate">丸め処理対象</param>
    ''' <param name="minDateTime">下限値</param>
    ''' <param name="maxDateTime">上限値</param>
    ''' <returns>丸め処理後</returns>
    ''' <remarks></remarks>
    Public Shared Function RoundDate(ByVal targetDate As Date, ByVal minDateTime As Date, ByVal maxDateTime As Date) As Date

        ' Both bounds are inclusive. The lower bound is tested first, so if min exceeds max, a
        ' target below min returns min.
        If targetDate < minDateTime Then
            Return minDateTime
        ElseIf maxDateTime < targetDate Then
            Return maxDateTime
        End If

        Return targetDate

    End Function

    ''' <summary>
    ''' 日付比較を行います。
    ''' </summary>
    ''' <param name="judgeKind">判定種別</param>
    ''' <param name="sourceDate">比較元Date</param>
    ''' <param name="destinationDate">比較先Date</param>
    ''' <param name="calculationType">計算種別</param>
    ''' <param name="calculationUnit">計算単位</param>
    ''' <param name="calculationValue">計算値</param>
    ''' <param name="isCompareIncludeDay">「日」まで比較するか否か?</param>
    ''' <returns>比較結果</returns>
    ''' <remarks></remarks>
    Public Shared Function Judge(ByVal judgeKind As App.Enums.JudgeKind, ByVal sourceDate As Date, ByVal destinationDate As Date, ByVal calculationType As App.Enums.OperationKind, _
                                 ByVal calculationUnit As App.Enums.OperationUnit, ByVal calculationValue As Integer, ByVal isCompareIncludeDay As Boolean) As Boolean

        If IsNothing(sourceDate) OrElse IsNothing(destinationDate) Then
            Return False
        End If

        ' Only additive operations shift a date, so these two kinds make the judgement false
        ' before any calculation.
        If calculationType = App.Enums.OperationKind.Division Or calculationType = App.Enums.OperationKind.Multiplication Then
            Return False
        End If

        ' The time of day is discarded, so the comparison works on whole days.
        Dim sourceDateValue As Date = sourceDate.Date

        ' The destination is truncated to its date, then shifted by the requested amount. Any
        ' operation other than add or subtract leaves it unchanged.
        Dim destinationDateValue As Date = CalculateDate(destinationDate.Date, calculationType, calculationUnit, calculationValue)

        Try
            ' Select Case True runs the first case whose condition holds. Compare returns negative
            ' when the source is earlier, so Greater is true when the source is before the shifted
            ' destination. For example, with the source on day 10 and the destination on day 1
            ' plus 10 days (day 11), Compare is negative and Greater returns True.
            Select Case True
                Case judgeKind = App.Enums.JudgeKind.Match OrElse judgeKind = App.Enums.JudgeKind.Equal
                    Return (0 = DateUtility.Compare(sourceDateValue, destinationDateValue, isCompareIncludeDay))
                Case judgeKind = App.Enums.JudgeKind.Mismatch OrElse judgeKind = App.Enums.JudgeKind.NotEqual
                    Return (0 <> DateUtility.Compare(sourceDateValue, destinationDateValue, isCompareIncludeDay))
                Case judgeKind = App.Enums.JudgeKind.Greater
                    Return (0 > DateUtility.Compare(sourceDateValue, destinationDateValue, isCompareIncludeDay))
                Case judgeKind = App.Enums.JudgeKind.Less
                    ' Less is true when the source is after the shifted destination.
                    Return (0 < DateUtility.Compare(sourceDateValue, destinationDateValue, isCompareIncludeDay))
                Case judgeKind = App.Enums.JudgeKind.GreaterOrEqual
                    Return (0 >= DateUtility.Compare(sourceDateValue, destinationDateValue, isCompareIncludeDay))
                ' Included shares the LessOrEqual rule: the source is on or after the shifted
                ' destination.
                Case judgeKind = App.Enums.JudgeKind.LessOrEqual OrElse judgeKind = App.Enums.JudgeKind.Included
                    Return (0 <= DateUtility.Compare(sourceDateValue, destinationDateValue, isCompareIncludeDay))
            End Select
        Catch ex As Exception
            ' Nothing converts to False for a Boolean return.
            Return Nothing
        End Try

        ' A JudgeKind with no case above yields False.
        Return False
    End Function

    ''' <summary>
    ''' 日付演算を行います。
    ''' </summary>
    ''' <param name="targetDate">計算対象日付</param>
    ''' <param name="calculationType">計算種別</param>
    ''' <param name="calculationTarget">計算単位</param>
    ''' <param name="value">計算値</param>
    ''' <returns>計算結果値</returns>
    ''' <remarks></remarks>
    Public Shared Function CalculateDate(targetDate As Date, calculationType As App.Enums.OperationKind, calculationTarget As App.Enums.OperationUnit, value As Integer) As Date
        Dim signedValue As Integer = value

        If calculationType = App.Enums.OperationKind.Subtraction Then
            ' Subtraction is applied as a negative amount, so a single Add call covers both
            ' directions.
            signedValue = 0 - value
        End If

        Try

            ' Other operation kinds, and units other than year, month or day, return targetDate
            ' unchanged.
            If calculationType = App.Enums.OperationKind.Addition OrElse calculationType = App.Enums.OperationKind.Subtraction Then
                Select Case calculationTarget
                    Case App.Enums.OperationUnit.Year
                        Return targetDate.AddYears(signedValue)
                    Case App.Enums.OperationUnit.Month
                        Return targetDate.AddMonths(signedValue)
                    Case App.Enums.OperationUnit.Day
                        ' AddMonths and AddYears keep the day within the target month; for
                        ' example, day 31 plus one month into a 30-day month gives day 30.
                        Return targetDate.AddDays(signedValue)
                End Select
            End If
        Catch ex As ArgumentOutOfRangeException
            ' When the shift leaves the Date range, the result is clamped to the end it overflowed
            ' toward, chosen by the sign of the shift.
            If signedValue < 0 Then
                targetDate = Date.MinValue
            Else
                targetDate = Date.MaxValue
            End If
        End Try

        Return targetDate
    End Function

    ''' <summary>
    ''' 入力内容から「日」まで含む判定かチェックします。
    ''' </summary>
    ''' <param name="datePattern">入力パターン</param>
    ''' <returns>「日」まで含む判定</returns>
    ''' <remarks></remarks>
    Public Shared Function IsIncludeDay(ByVal datePattern As App.Enums.DatePattern) As Boolean

        ' The four month-only patterns carry no day, so comparisons for them should use year and
        ' month only.
        Select Case datePattern
            Case App.Enums.DatePattern.YYYYMM, _
                 App.Enums.DatePattern.MMYYYY, _
                 App.Enums.DatePattern.YYMM, _
                 App.Enums.DatePattern.MMYY

                Return False

        End Select

        ' Every other value, including one not listed, is treated as including the day.
        Return True

    End Function

    ''' <summary>
    ''' 日付比較を行います。
    ''' </summary>
    ''' <param name="sourceDate">比較元</param>
    ''' <param name="destinationDate">比較先</param>
    ''' <param name="compareIncludeDay">「日」を比較対象に含めるか否か</param>
    ''' <returns>比較結果</returns>
    ''' <remarks>
    ''' 比較結果は以下の通りです。<br/>
    ''' ・結果が0の場合、比較元と比較先が等しいです。<br/>
    ''' ・結果が0より大きい場合、比較元は比較先より大きいです。<br/>
    ''' ・結果が0より小さい場合、比較元は比較先より小さいです。<br/>
    ''' </remarks>
    Public Shared Function Compare(sourceDate As Date, destinationDate As Date, compareIncludeDay As Boolean) As Integer

        If compareIncludeDay Then
            ' With the day included, the full values are compared, so any time of day also affects
            ' the result.
            Return DateTime.Compare(sourceDate, destinationDate)
        End If

        ' Both dates are moved to the first of their month, so only year and month decide the
        ' result and time of day is dropped.
        Dim tempSourceDate As Date = New Date(sourceDate.Year, sourceDate.Month, 1)
        Dim tempDestinationDate As Date = New Date(destinationDate.Year, destinationDate.Month, 1)

        Return DateTime.Compare(tempSourceDate, tempDestinationDate)

    End Function

End Class
