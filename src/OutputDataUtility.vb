Imports System.Globalization

''' <summary>
''' 出力データ(ログ・送信データ)の整形処理クラス
''' </summary>
''' <remarks>
''' GetOutputData は格納用の値(範囲・除外文字・演算・日付時刻書式)を作り、
''' GetFixedFormattedData / GetFormattedData はその値を出力レコード用(桁・寄せ・パディング・引用符)に整える。
''' </remarks>
Public Class OutputDataUtility

    ''' <summary>ダブルクォーテーション</summary>
    Private Const DOUBLE_QUOTATION As String = """"
    ''' <summary>パディング文字(ゼロ)</summary>
    Private Const PADDING_ZERO As Char = "0"c
    ''' <summary>パディング文字(スペース)</summary>
    Private Const PADDING_SPACE As Char = " "c

    ''' <summary>
    ''' 区切り文字の種類に応じた区切り文字列を取得する。
    ''' </summary>
    ''' <param name="separatorType">区切り文字の種類</param>
    ''' <returns>区切り文字列(カンマ・タブ・スペース)</returns>
    Public Shared Function GetSeparatorString(ByVal separatorType As App.Enums.LogSeparatorType) As String
        ' Only Tab and Space are matched. Comma, and any other value including one outside the
        ' enum, falls to Case Else and gives ",".
        Select Case separatorType
            Case App.Enums.LogSeparatorType.Tab
                Return vbTab
            Case App.Enums.LogSeparatorType.Space
                Return " "
            Case Else
                Return ","
        End Select
    End Function

    ''' <summary>
    ''' 出力レコード用に値を整形する(固定長の桁合わせに加え、可変長では両端ダブルクォーテーション)。
    ''' </summary>
    ''' <param name="value">整形対象の値</param>
    ''' <param name="dataLength">レコード形式</param>
    ''' <param name="isDate">日付項目か</param>
    ''' <param name="isTime">時刻項目か</param>
    ''' <param name="outputDoubleQuotation">両端をダブルクォーテーションで囲むか(可変長のみ)</param>
    ''' <param name="outputDigit">固定長での出力桁数(バイト数)</param>
    ''' <param name="dataAlign">固定長での寄せ方向</param>
    ''' <param name="paddingType">固定長でのパディング文字</param>
    ''' <returns>整形後の値</returns>
    ''' <remarks>値中のダブルクォーテーションは囲む場合に二重にする。</remarks>
    Public Shared Function GetFormattedData(ByVal value As String, ByVal dataLength As App.Enums.DataLength, ByVal isDate As Boolean, ByVal isTime As Boolean, _
                                            ByVal outputDoubleQuotation As Boolean, ByVal outputDigit As Integer, _
                                            ByVal dataAlign As App.Enums.DataAlign, ByVal paddingType As App.Enums.LogPaddingType) As String
        ' Fixed-length padding is applied first. GetFixedFormattedData returns variable-length
        ' values unchanged, so the quoting step below always sees the raw value.
        Dim result As String = GetFixedFormattedData(value, dataLength, isDate, isTime, outputDigit, dataAlign, paddingType)
        ' Quotes are added only for variable-length records. With Fixed, outputDoubleQuotation has
        ' no effect, so a padded field never gains quote characters that would change its byte
        ' width.
        If outputDoubleQuotation AndAlso dataLength = App.Enums.DataLength.Variable Then
            ' Embedded quotes are doubled before wrapping. For example, ab"c becomes "ab""c",
            ' which a CSV reader splits back to ab"c.
            result = DOUBLE_QUOTATION & result.Replace(DOUBLE_QUOTATION, DOUBLE_QUOTATION & DOUBLE_QUOTATION) & DOUBLE_QUOTATION
        End If
        Return result
    End Function

    ''' <summary>
    ''' 固定長レコードの桁合わせを行う(ダブルクォーテーションは付けない)。
    ''' </summary>
    ''' <param name="value">整形対象の値</param>
    ''' <param name="dataLength">レコード形式</param>
    ''' <param name="isDate">日付項目か</param>
    ''' <param name="isTime">時刻項目か</param>
    ''' <param name="outputDigit">出力桁数(Shift_JISのバイト数)</param>
    ''' <param name="dataAlign">寄せ方向</param>
    ''' <param name="paddingType">パディング文字</param>
    ''' <returns>整形後の値</returns>
    ''' <remarks>
    ''' 可変長、および書式で長さが決まる日付・時刻の項目はそのまま返す。
    ''' 固定長では outputDigit バイトを超える分を切り捨て、不足分を寄せ方向の反対側にパディングする。
    ''' 例: "12"、5桁、右寄せ、ゼロ → "00012"。
    ''' </remarks>
    Public Shared Function GetFixedFormattedData(ByVal value As String, ByVal dataLength As App.Enums.DataLength, ByVal isDate As Boolean, ByVal isTime As Boolean, _
                                                 ByVal outputDigit As Integer, ByVal dataAlign As App.Enums.DataAlign, _
                                                 ByVal paddingType As App.Enums.LogPaddingType) As String
        ' Nothing becomes "" here, so even the early returns below hand back an empty string
        ' rather than Nothing.
        If IsNothing(value) Then
            value = String.Empty
        End If
        ' Date and time items keep their formatted length even in fixed records, so outputDigit
        ' and padding never apply to them.
        If dataLength <> App.Enums.DataLength.Fixed OrElse isDate OrElse isTime Then
            Return value
        End If
        ' A zero or negative width gives "". This also keeps the padding count below from going
        ' negative, which would make New String throw.
        If outputDigit <= 0 Then
            Return String.Empty
        End If

        Dim result As String = value
        ' Widths are counted in bytes (via StringUtility), not characters, so a double-byte
        ' character uses two of the outputDigit bytes.
        If outputDigit < StringUtility.GetByteCount(result) Then
            result = StringUtility.SubstringByte(result, 0, outputDigit)
        End If

        ' 全角文字の途中で切れた場合も含め、不足バイト数だけパディングする
        Dim paddingChar As Char = PADDING_SPACE
        If paddingType = App.Enums.LogPaddingType.Zero Then
            paddingChar = PADDING_ZERO
        End If
        ' The padding count is taken after any truncation. For example, "ABCDEFG" at 5 bytes is
        ' cut to "ABCDE" and gets no padding, while "AB" at 5 bytes gets 3 padding characters.
        Dim padding As New String(paddingChar, outputDigit - StringUtility.GetByteCount(result))
        ' Only Right puts the padding in front. Every other alignment value pads at the end, so
        ' "12" at 5 bytes, left-aligned with zero padding, becomes "12000".
        If dataAlign = App.Enums.DataAlign.Right Then
            Return padding & result
        End If
        Return result & padding
    End Function

    ''' <summary>
    ''' 格納・送信用の値を取得する(範囲指定・除外文字・演算・小数桁・日付時刻書式を適用)。
    ''' </summary>
    ''' <param name="value">元の値(日付は共通書式 yyyy-MM-dd、時刻は HH:mm:ss)</param>
    ''' <param name="dataLength">レコード形式(格納値には影響しない)</param>
    ''' <param name="tableItemTypes">SQL型名称("integer"・"real"・"text")</param>
    ''' <param name="isDate">日付項目か</param>
    ''' <param name="isTime">時刻項目か</param>
    ''' <param name="exclusionCharacters">除外文字</param>
    ''' <param name="outputRangeType">出力範囲タイプ</param>
    ''' <param name="rangeStart">出力範囲開始(バイト位置、1から)。Ai の場合はAI番号</param>
    ''' <param name="rangeEnd">出力範囲終了(バイト位置)</param>
    ''' <param name="operationKind">演算種別</param>
    ''' <param name="calcParam">演算パラメータ</param>
    ''' <param name="operationUnit">日付演算の単位</param>
    ''' <param name="decimalPlaces">real型の小数桁数</param>
    ''' <param name="datePattern">日付パターン</param>
    ''' <param name="dateSeparator">日付区切り文字</param>
    ''' <param name="timeFormat">時刻フォーマット</param>
    ''' <returns>変換後の値。変換に失敗した場合はErrorManagerにエラーを設定し空文字列を返す。</returns>
    ''' <remarks>
    ''' 日付: 演算(加算・減算)後に指定パターンへ。時刻: 指定フォーマットへ。
    ''' それ以外: 除外文字・出力範囲を適用し、数値型は演算・四捨五入して小数桁数で出力する(integer型は0桁)。
    ''' 空の値は空のまま返す。
    ''' </remarks>
    Public Shared Function GetOutputData(ByVal value As String, ByVal dataLength As App.Enums.DataLength, ByVal tableItemTypes As String, _
                                         ByVal isDate As Boolean, ByVal isTime As Boolean, _
                                         ByVal exclusionCharacters As App.Enums.ExclusionCharacters, _
                                         ByVal outputRangeType As App.Enums.OutputRangeType, ByVal rangeStart As Integer, ByVal rangeEnd As Integer, _
                                         ByVal operationKind As App.Enums.OperationKind, ByVal calcParam As Decimal, ByVal operationUnit As App.Enums.OperationUnit, _
                                         ByVal decimalPlaces As Integer, ByVal datePattern As App.Enums.DatePattern, _
                                         ByVal dateSeparator As App.Enums.DateSeparator, ByVal timeFormat As App.Enums.TimeFormat) As String
        ' An empty or Nothing value returns before any parsing, so it never sets an error and
        ' comes back as "" whatever the item type.
        If String.IsNullOrEmpty(value) Then
            Return String.Empty
        End If

        Dim result As String
        If isDate Then
            Dim dateValue As Date = DateUtility.ToDateFromCommonFormat(value)
            ' Parse failures are reported through ErrorManager rather than by exceptions, so the
            ' error must be checked before the invalid Date is used in the calculation.
            If HasError() Then Return String.Empty
            ' CInt rounds the Decimal parameter to the nearest whole number, with halves going to
            ' even. For example, 1.5 gives 2 and 2.5 gives 2, so fractional date offsets are never
            ' applied as fractions.
            dateValue = DateUtility.CalculateDate(dateValue, operationKind, operationUnit, CInt(calcParam))
            ' No error check follows CalculateDate or FormatDate here. Errors from them are caught
            ' by the final check before the return.
            result = DateUtility.FormatDate(dateValue, datePattern, dateSeparator)
        ElseIf isTime Then
            Dim timeValue As Date = TimeUtility.ToTimeFromCommonFormat(value)
            If HasError() Then Return String.Empty
            result = TimeUtility.FormatTime(timeValue, timeFormat)
        Else
            ' The last argument is rangeStart as at least two digits, with a leading zero if
            ' needed. For example, 1 gives "01" and 12 gives "12". This corresponds to the AI
            ' number that rangeStart holds for the Ai range type.
            result = StringUtility.GetRangeExtractedString(value, exclusionCharacters, outputRangeType, rangeStart, rangeEnd, _
                                                           rangeStart.ToString("00", CultureInfo.InvariantCulture))
            If HasError() Then Return String.Empty

            ' The type names are compared exactly and case-sensitively. Text, or any other name,
            ' keeps the extracted string unchanged. An extraction that leaves "" skips parsing, so
            ' it does not raise a parse error.
            If (tableItemTypes = "integer" OrElse tableItemTypes = "real") AndAlso result <> String.Empty Then
                Dim places As Integer = decimalPlaces
                ' Integer columns always use 0 places, whatever decimalPlaces says. A negative
                ' setting is also treated as 0, so the "F" format string below is always valid.
                If tableItemTypes = "integer" OrElse places < 0 Then
                    places = 0
                End If
                Dim number As Decimal = MathUtility.ParseToDecimal(result)
                If HasError() Then Return String.Empty
                ' The operation is applied before rounding, so the stored value is rounded only
                ' once, after the arithmetic.
                number = MathUtility.CalculateByOperator(number, operationKind, calcParam)
                If HasError() Then Return String.Empty
                number = MathUtility.Round(number, places)
                ' "F" plus the place count always writes exactly that many decimals, padding with
                ' zeros. For example, 12.3 with 2 places gives "12.30". InvariantCulture keeps "."
                ' as the decimal point on any device locale.
                result = number.ToString("F" & places.ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
            End If
        End If

        ' This catches errors from the calls above that have no check of their own, such as
        ' CalculateDate, FormatDate, FormatTime and Round.
        If HasError() Then Return String.Empty
        Return result
    End Function

    ''' <summary>
    ''' ErrorManagerにエラーがあるかを返す(エラーは読み取り後に再設定し、呼び出し元へ残す)。
    ''' </summary>
    Private Shared Function HasError() As Boolean
        Dim errorMessage As String = ErrorManager.GetError()
        ' In VB, comparing a String with = Nothing is also True for "", so an empty message counts
        ' as no error.
        If errorMessage = Nothing Then
            Return False
        End If
        ' Setting the message again keeps it visible to the caller, which reads ErrorManager after
        ' GetOutputData returns.
        ErrorManager.SetError(errorMessage)
        Return True
    End Function

End Class
