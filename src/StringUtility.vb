' Provides shared string helpers: byte-based substring extraction in Shift_JIS, removal of
' selected separators, range extraction built from those helpers and the AI lookup, numeric and
' text judgement, wildcard matching, password byte inversion and control-byte replacement.
' Failures are reported through ErrorManager.SetError instead of exceptions. Callers such as
' GetRangeExtractedString and Judge read ErrorManager.GetError right after each helper call to
' decide whether to stop. Byte positions and lengths are counted in Shift_JIS, where full-width
' characters take two bytes, so the substring logic has to map byte offsets back onto whole
' characters.
Imports System.Text.RegularExpressions

Imports System.Text
''' <summary>
''' 文字列ユーティリティクラス
''' </summary>
Public Class StringUtility

#Region " 定数 "

    '''<summary>消去文字（コンマ）</summary>
    Private Const SEPARATOR_COMMA As String = ","
    '''<summary>消去文字（ハイフン）</summary>
    Private Const SEPARATOR_HYPHEN As String = "-"
    '''<summary>消去文字（半角スペース）</summary>
    Private Const SEPARATOR_SPACE As String = " "
    '''<summary>消去文字（スラッシュ）</summary>
    Private Const SEPARATOR_SLASH As String = "/"

    ''' <summary>ワイルドカード(1文字何でも)</summary>
    Private Const WILDCARD As Char = "?"c
    ''' <summary>ワイルドカード(0文字以上の何でも)</summary>
    Private Const TRUNCATION As Char = "!"c
    ''' <summary>左ブロック</summary>
    Private Const LEFT_BLOCK As Char = "["c
    ''' <summary>右ブロック</summary>
    Private Const RIGHT_BLOCK As Char = "]"c
    ''' <summary>ハイフン</summary>
    Private Const MINUS As Char = "-"c

    ''' <summary>代体文字（64="@"）</summary>
    Private Const ALTERNATE_CHARACTER As Byte = &H40

#End Region

    ''' <summary>
    ''' 指定した長さのバイト数の文字列を返す（範囲外の場合は文字列の最後まで返す）
    ''' </summary>
    ''' <param name="source">文字列</param>
    ''' <param name="startIndex">開始バイト数</param>
    ''' <param name="byteCount">バイト数</param>
    ''' <returns>文字列</returns>
    Public Shared Function SubstringByte(ByVal source As String, ByVal startIndex As Integer, ByVal byteCount As Integer) As String

        ' エラー確認
        If byteCount <= 0 Then
            ' A zero or negative length is reported as an error rather than treated as an empty
            ' result.
            ErrorManager.SetError("抽出するバイト数が不正です。")
            Return String.Empty
        End If

        ' An empty source returns empty without setting an error, unlike a start offset that is
        ' out of range.
        If source = String.Empty Then
            Return String.Empty
        End If


        Dim sjisEncoding As Encoding = Encoding.GetEncoding("shift_jis")
        Dim sourceByte As Byte() = sjisEncoding.GetBytes(source)

        ' startIndex is a 0-based byte offset. When it is at or past the end, the message asks for
        ' one byte more than the value's length; for example, a 4-byte value with startIndex 4
        ' reports 5.
        If sourceByte.Length <= startIndex Then
            ErrorManager.SetError(String.Format("{0}バイト以上の値を入力してください。", (sourceByte.Length + 1)))
            Return String.Empty
        End If

        ' A length that runs past the end is clamped. Example: with 6 bytes, start 2 and count 10,
        ' the count becomes 4.
        If sourceByte.Length < startIndex + byteCount Then
            byteCount = sourceByte.Length - startIndex
        End If

        Try
            ' Decoding the raw byte slice may split a two-byte character at either edge. The
            ' decoded text is used only to detect that split, by comparing its first and last
            ' characters with the source.
            Dim substringString As String = sjisEncoding.GetString(sourceByte, startIndex, byteCount)
            ' Despite their names, these two values remain byte offsets. Each is moved inward by
            ' one byte when its edge falls inside a two-byte character.
            Dim startIndexInString As Integer = startIndex
            Dim lastIndexInString As Integer = startIndex + byteCount - 1

            ' 隣に全角が入っているかの判定
            If 0 < startIndex Then
                ' Decoding the prefix up to and including byte startIndex, and taking the source
                ' character at the decoded length, gives the character that holds the start byte.
                ' When it differs from the slice's first character, the start byte is skipped.
                Dim prevString As String = sjisEncoding.GetString(sourceByte, 0, startIndex + 1)
                Dim prevString_RemoveChar As Char = source.Chars(prevString.Length - 1)
                If substringString <> String.Empty AndAlso prevString_RemoveChar <> substringString.Chars(0) Then
                    startIndexInString = startIndexInString + 1
                End If
            End If

            If startIndex + byteCount < sourceByte.Length Then
                ' The same test is applied at the end. The character that holds the last byte of
                ' the range is compared with the slice's last character, and when they differ, the
                ' final byte is dropped.
                Dim nextString As String = sjisEncoding.GetString(sourceByte, 0, startIndex + byteCount)
                Dim nextString_RemoveChar As Char = source.Chars(nextString.Length - 1)
                If substringString <> String.Empty AndAlso nextString_RemoveChar <> substringString.Chars(substringString.Length - 1) Then
                    lastIndexInString = lastIndexInString - 1
                End If
            End If

            ' When both edges are trimmed from a range of only one or two bytes, nothing is left,
            ' and the result is empty.
            If lastIndexInString < startIndexInString Then
                Return String.Empty
            End If

            Return sjisEncoding.GetString(sourceByte, startIndexInString, lastIndexInString - startIndexInString + 1)

        Catch exp As Exception
            ' Any decoding or indexing exception yields an empty string without setting an error,
            ' so callers that check ErrorManager see success.
            Return String.Empty

        End Try


    End Function

    ''' <summary>
    ''' 指定された文字列を消去する
    ''' </summary>
    ''' <param name="value">元の文字列</param>
    ''' <param name="exclusionCharacters">消去される文字列</param>
    ''' <returns>消去後の文字列</returns>
    Public Shared Function DeleteCharacters(ByVal value As String, ByVal exclusionCharacters As App.Enums.ExclusionCharacters) As String
        ' 最初に元の文字列を設定
        Dim retVal As String = value

        ' ハイフン消去
        If (exclusionCharacters And App.Enums.ExclusionCharacters.Hyphen) = App.Enums.ExclusionCharacters.Hyphen Then
            ' Each flag is tested on its own, so any combination of the four separators can be
            ' removed. None leaves the value unchanged.
            retVal = retVal.Replace(SEPARATOR_HYPHEN, String.Empty)
        End If

        ' スペース消去
        If (exclusionCharacters And App.Enums.ExclusionCharacters.Space) = App.Enums.ExclusionCharacters.Space Then
            retVal = retVal.Replace(SEPARATOR_SPACE, String.Empty)
        End If

        ' スラッシュ消去
        If (exclusionCharacters And App.Enums.ExclusionCharacters.Slash) = App.Enums.ExclusionCharacters.Slash Then
            retVal = retVal.Replace(SEPARATOR_SLASH, String.Empty)
        End If

        ' コンマ消去
        If (exclusionCharacters And App.Enums.ExclusionCharacters.Comma) = App.Enums.ExclusionCharacters.Comma Then
            retVal = retVal.Replace(SEPARATOR_COMMA, String.Empty)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' パスワードのデコードを行う
    ''' </summary>
    ''' <param name="encryptedPassword">エンコード済みパスワード</param>
    ''' <returns>パスワード</returns>
    Public Shared Function DecodePassword(ByVal encryptedPassword() As Byte) As String

        Dim retVal As String = String.Empty

        ' パスワードのエンコード・デコード処理
        ' パスワードの各バイトに対してFFのXORをかける
        Dim decordedList As New List(Of Byte)

        Dim i As Integer
        For i = 0 To encryptedPassword.Length - 1
            ' Only the low byte of the XOR result is kept; for example, 9E becomes 61.
            Dim xorValues() As Byte = BitConverter.GetBytes(CInt(encryptedPassword(i)) Xor &HFF)
            decordedList.Add(xorValues(0))
        Next
        ' The inverted bytes are decoded as Shift_JIS, and an empty input array gives an empty
        ' string.
        retVal &= Encoding.GetEncoding("shift_jis").GetString(decordedList.ToArray(), 0, decordedList.Count)

        Return retVal
    End Function

    ''' <summary>
    ''' 文字列を比較する
    ''' </summary>
    ''' <param name="judgeKind">比較方法</param>
    ''' <param name="sourceStr">演算する文字列の値</param>
    ''' <param name="destinationStr">比較する文字列の値</param>
    ''' <param name="calculationType">計算方法（加算・減算・乗算・除算）</param>
    ''' <param name="calculationValue">計算する値</param>
    ''' <returns>True/False（True＝比較結果一致）</returns>
    ''' <remarks></remarks>
    Public Shared Function Judge(ByVal judgeKind As App.Enums.JudgeKind, ByVal sourceStr As String, ByVal destinationStr As String, ByVal calculationType As App.Enums.OperationKind, ByVal calculationValue As Integer) As Boolean

        ' These values stay zero for Match, Mismatch and Included, which compare the original
        ' strings directly.
        Dim sourceValue As Decimal = 0
        Dim calculatedValue As Decimal = 0

        ' The numeric kinds parse both strings and apply the operation to the destination value
        ' before comparing. Any parse or calculation error makes the judgement False.
        If judgeKind <> App.Enums.JudgeKind.Match _
        AndAlso judgeKind <> App.Enums.JudgeKind.Mismatch _
        AndAlso judgeKind <> App.Enums.JudgeKind.Included Then
            '値から計算した値を取得する
            ' 数値ではない場合は失敗
            sourceValue = MathUtility.ParseToDecimal(sourceStr)
            If ErrorManager.GetError() <> Nothing Then
                Return False
            End If
            Dim destinationValue As Decimal = MathUtility.ParseToDecimal(destinationStr)
            If ErrorManager.GetError() <> Nothing Then
                Return False
            End If
            ' Example: with destination "10" and an operation that adds 5, the source value is
            ' compared against 15.
            calculatedValue = MathUtility.CalculateByOperator(destinationValue, calculationType, calculationValue)
            Dim calcResult As Boolean = ErrorManager.GetError() = Nothing
            If calcResult = False Then
                Return False
            End If
        End If

        Try
            Select Case judgeKind

                Case App.Enums.JudgeKind.Match '1：一致

                    ' Object.Equals compares ordinally and accepts Nothing: two Nothing strings
                    ' match, while Nothing and an empty string do not.
                    Return Object.Equals(sourceStr, destinationStr)

                Case App.Enums.JudgeKind.Mismatch '2：一致しない

                    Return Not Object.Equals(sourceStr, destinationStr)

                Case App.Enums.JudgeKind.Equal '3：等しい（=値）

                    Return MathUtility.DecimalCompare(sourceValue, calculatedValue) = 0

                Case App.Enums.JudgeKind.NotEqual '4：等しくない

                    Return Not MathUtility.DecimalCompare(sourceValue, calculatedValue) = 0

                Case App.Enums.JudgeKind.Included '5：含んでいる

                    ' An empty source matches only an empty destination, even though
                    ' String.Contains would accept any destination for it.
                    If sourceStr.Equals(String.Empty) Then
                        Return destinationStr.Equals(String.Empty)
                    Else
                        Return destinationStr.Contains(sourceStr)
                    End If

                ' The ordered kinds read only the sign of DecimalCompare(sourceValue,
                ' calculatedValue): Greater accepts a negative result and Less a positive one, and
                ' the OrEqual kinds also accept zero.
                Case App.Enums.JudgeKind.Greater '6：より大きい

                    Return MathUtility.DecimalCompare(sourceValue, calculatedValue) < 0

                Case App.Enums.JudgeKind.Less '7：より小さい

                    Return MathUtility.DecimalCompare(sourceValue, calculatedValue) > 0

                Case App.Enums.JudgeKind.GreaterOrEqual '8：以上（>=値）

                    Return MathUtility.DecimalCompare(sourceValue, calculatedValue) <= 0

                Case App.Enums.JudgeKind.LessOrEqual '9：以下（<=値）

                    Return MathUtility.DecimalCompare(sourceValue, calculatedValue) >= 0

                ' Unknown kinds, and any exception raised in the cases above, fall through to the
                ' end of the function, which then returns the Boolean default of False.
                Case Else

                    '最終無処理
            End Select

        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' 選択された文字列を返す
    ''' </summary>
    ''' <param name="exclusionCaracters">指定範囲外の文字列</param>
    ''' <param name="outputRangeType">出力範囲（0:なし 1:数値型範囲指定 2:文字型範囲指定 ）</param>
    ''' <param name="outputRangeStart">出力開始位置（バイト数）</param>
    ''' <param name="outputRangeEnd">出力終了位置（バイト数）</param>
    ''' <param name="outputAiType">アルファベット後の数字値の型</param>
    ''' <returns>選択された文字列（選択範囲の文字列）</returns>
    Public Shared Function GetRangeExtractedString(ByVal value As String, ByVal exclusionCaracters As App.Enums.ExclusionCharacters, ByVal outputRangeType As App.Enums.OutputRangeType, ByVal outputRangeStart As Integer, ByVal outputRangeEnd As Integer, ByVal outputAiType As String) As String

        ' 返す選択された文字列
        Dim retVal As String = value

        ' 範囲名称が 2：文字型範囲指定 ではない場合、指定範囲外の文字列を消去
        If outputRangeType <> App.Enums.OutputRangeType.Ai Then
            ' Except for Ai, excluded characters are removed before extraction, so byte positions
            ' count the cleaned value. Example: "12-34" with hyphens excluded becomes "1234", and
            ' range 2 to 3 then gives "23".
            retVal = DeleteCharacters(retVal, exclusionCaracters)
        End If

        '範囲名称が 1：数値型範囲指定 の場合
        If outputRangeType = App.Enums.OutputRangeType.Range Then
            ' 読み込ませた文字列（retVal）中の開始位置(outputRangeStart)～結合終了バイト数(outputRangeEnd)までを取り出す
            Dim cutOutStr As String = SubstringByte(retVal, outputRangeStart - 1, outputRangeEnd - outputRangeStart + 1)
            ' Any SubstringByte error, such as a start beyond the cleaned value, makes the whole
            ' extraction return empty.
            Dim errorValue As String = ErrorManager.GetError()
            If errorValue <> Nothing Then
                Return String.Empty
            End If
            ' すでに変数が宣言してあるため、そこへ格納
            retVal = cutOutStr
        ElseIf outputRangeType = App.Enums.OutputRangeType.Ai Then
            ' 範囲名称が 2：文字型範囲指定 の場合
            ' アルファベット後の数字値の型の数値に応じて、アルファベット後の数字を取り出す
            retVal = AiUtility.GetAi(retVal, outputAiType, TerminalSetting.SEPARATOR_EAN128, TerminalSetting.SEPARATOR_FULLDETECTION, TerminalSetting.SEPARATOR_COMPOSITE)
            ' 指定範囲外の文字列を消去
            retVal = DeleteCharacters(retVal, exclusionCaracters)
        End If

        ' 選択された文字列を返す
        Return retVal
    End Function

    ''' <summary>
    ''' 全て同じ数字かどうか
    ''' </summary>
    ''' <param name="targetNumber">対象番号</param>
    ''' <returns>真偽値（真:すべて同じ数値である、偽:すべて同じ数値ではない）</returns>
    ''' <remarks></remarks>
    Public Shared Function ValidateNumericRepdigit(ByVal targetNumber As String) As Boolean

        ' Only the current culture's decimal separator is removed, so under a culture that uses a
        ' period, "1.11" counts as a single repeated digit.
        Dim removeDecimalPointTargetNumber As String = targetNumber.Replace(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, "")

        ' Fewer than two characters remaining never counts as a repdigit, so both "7" and an empty
        ' string return False.
        If removeDecimalPointTargetNumber.Length < 2 Then Return False

        Dim firstChar As Char = removeDecimalPointTargetNumber(0)

        Dim i As Integer
        For i = 1 To removeDecimalPointTargetNumber.Length - 1
            ' Every character is compared, not only digits, so "aaa" also returns True.
            If removeDecimalPointTargetNumber(i) <> firstChar Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' バイト数を取得する
    ''' </summary>
    ''' <param name="text">判定するテキスト</param>
    ''' <returns>文字列のバイト数</returns>
    Public Shared Function GetByteCount(ByVal text As String) As Integer
        ' 文字列のバイト数
        Dim byteCount As Integer

        ' shift_jisの変換オブジェクトを生成する
        Dim sjisEncoding As Encoding = Encoding.GetEncoding("shift_jis")

        ' 文字列の長さを取得する
        byteCount = sjisEncoding.GetByteCount(text)

        ' Full-width characters count as two bytes, so "Aあ" gives 3.
        Return byteCount
    End Function


#Region "ワイルド判定"

    ''' <summary>
    ''' [ワイルド文字列]を判定した結果を返す　True:マッチしている場合/False:マッチしていない場合
    ''' </summary>
    ''' <param name="data">受信データ</param>
    ''' <param name="pattern">マッチさせたい文字列</param>
    ''' <returns>True/False　True:マッチした場合/False:マッチしなかった場合</returns>
    ''' <remarks></remarks>
    Public Shared Function IsEqualWildString(ByVal data As String, ByVal pattern As String) As Boolean
        '再帰呼び出しするため
        Dim dataIndex As Integer = 0
        ' Both indexes start at 0, and only the core method advances them.
        Dim patternIndex As Integer = 0
        Return CoreIsEqualWildString(data, dataIndex, pattern, patternIndex)
    End Function

    ''' <summary>
    ''' [ワイルド文字列]を判定した結果を返す　True:マッチしている場合/False:マッチしていない場合
    ''' </summary>
    ''' <param name="data">受信データ</param>
    ''' <param name="dataIndex">データに対する次の抽出インデックス</param>
    ''' <param name="pattern">マッチさせたい文字列（次のマッチさせたい文字列）</param>
    ''' <param name="patternIndex">パターンに対する次のマッチ文字列位置</param>
    ''' <returns>True/False　True:マッチした場合/False:マッチしなかった場合</returns>
    ''' <remarks></remarks>
    Private Shared Function CoreIsEqualWildString(ByVal data As String, ByVal dataIndex As Integer, ByVal pattern As String, ByVal patternIndex As Integer) As Boolean
        ' An empty or Nothing pattern matches nothing, not even empty data.
        If String.IsNullOrEmpty(pattern) Then Return False
        While True
            '終端
            If pattern.Length <= patternIndex Then
                'データが残っていればマッチせず
                Return data.Length <= dataIndex

            ElseIf pattern(patternIndex) = WILDCARD Then
                'データが終端であればマッチせず
                If data.Length <= dataIndex Then Return False
                'ワイルドカードは1文字一致
                dataIndex += 1
                ' "?" consumes exactly one data character, never zero.
                patternIndex += 1

            ElseIf pattern(patternIndex) = TRUNCATION Then
                'ワイルド指定があり、それがパターンの最後であればここまで一致
                If pattern.Length <= patternIndex + 1 Then
                    ' A trailing "!" accepts whatever data remains, including none.
                    Return True
                End If
                'それ以外の場合、残りの位置から末尾までマッチング
                While dataIndex < data.Length
                    ' Otherwise, each remaining data position is tried as the start of the rest of
                    ' the pattern. Example: pattern "A!C" against "ABBC" tries indexes 1, 2 and 3,
                    ' and succeeds at 3.
                    If CoreIsEqualWildString(data, dataIndex, pattern, patternIndex + 1) Then
                        Return True
                    End If
                    dataIndex += 1
                End While
                'すべての位置においてマッチしなければマッチせず
                Return False

            ElseIf pattern(patternIndex) = LEFT_BLOCK Then
                'データが終端であればマッチせず
                If data.Length <= dataIndex Then Return False
                '範囲指定の書式が不正であればマッチせず
                If pattern.Length <= patternIndex + 4 OrElse _
                    IsAscii(pattern(patternIndex + 1)) = False OrElse _
                    pattern(patternIndex + 2) <> MINUS OrElse _
                    IsAscii(pattern(patternIndex + 3)) = False OrElse _
                    pattern(patternIndex + 4) <> RIGHT_BLOCK Then
                    ' A range must be exactly the five characters "[x-y]" with ASCII bounds. Any
                    ' other form, such as "[a]", fails the whole match.
                    Return False
                End If
                '左ブラケットの次の文字からハイフンの次の文字までの間の文字であればマッチ
                If pattern(patternIndex + 1) <= data(dataIndex) AndAlso data(dataIndex) <= pattern(patternIndex + 3) Then
                    dataIndex += 1
                    patternIndex += 5
                Else
                    '不一致
                    Return False
                End If

            ElseIf pattern(patternIndex) = RIGHT_BLOCK Then
                '右ブロック単独はマッチせず
                Return False

            Else
                'データが終端であればマッチせず
                If data.Length <= dataIndex Then Return False
                'パターンが終端であればマッチせず
                If pattern.Length <= patternIndex Then Return False
                '不一致の場合、一致せず
                If data(dataIndex) <> pattern(patternIndex) Then Return False
                '1文字一致したので次の文字へ
                dataIndex += 1
                patternIndex += 1
            End If
        End While
    End Function

    ''' <summary>
    ''' 文字がAsciiであるか判定した結果を返す　True:Asciiである場合/False:Asciiでない場合
    ''' </summary>
    ''' <param name="c">判定させたい文字</param>
    ''' <returns>True/False　True:文字がAsciiである場合/False:文字がAsciiでない場合</returns>
    ''' <remarks></remarks>
    Private Shared Function IsAscii(ByVal c As Char) As Boolean
        ' Char.MinValue is code 0, so this accepts codes 0 through 7F.
        Return Char.MinValue <= c And c <= ChrW(&H7F)
    End Function


#End Region


    ''' <summary>
    ''' データバイト配列内で、制御文字を”@”に変換する
    ''' </summary>
    ''' <param name="data">変換対象のデータバイト配列</param>
    ''' <returns>変換後のデータバイト配列</returns>
    Public Shared Function ConvertControlCharacter(ByVal data() As Byte) As Byte()
        ' データバイト配列の存在確認
        If IsNothing(data) = True Then Return Nothing

        ' データサイズチェック
        If data.Length = 0 Then Return Nothing

        ' A new array is returned and the input is left unchanged. A Nothing input and an empty
        ' input both give Nothing.
        Dim retData(data.Length - 1) As Byte

        For count As Integer = 0 To data.Length - 1
            If IsControl(data(count)) = True Then
                ' Bytes 0 to 1F and 7F are replaced with 40h, and all other bytes, including those
                ' above 7F, are copied as they are. Example: {41, 0D, 0A} becomes {41, 40, 40}.
                retData(count) = ALTERNATE_CHARACTER
            Else
                retData(count) = data(count)
            End If
        Next

        Return retData

    End Function

    ''' <summary>
    ''' 指定されたバイトコードの内容が、制御文字に当たるか調べる
    ''' </summary>
    ''' <param name="data">調べるバイトコード</param>
    ''' <returns>判定結果</returns>
    Private Shared Function IsControl(ByVal data As Byte) As Boolean

        ' 0～31・・・制御文字
        ' 127・・・制御文字（DEL）

        Return (data >= &H0 And data <= &H1F) Or (data = &H7F)

    End Function

End Class
