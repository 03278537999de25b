''' <summary>
''' Pulls the value of one AI out of scanned barcode text. The public GetAi splits the text on the
''' full-detection, composite and FNC1 separators, then walks each piece from left to right. For
''' each position, the private GetAi finds a known AI prefix in AI_LIST, and ExtractData cuts out
''' its value, using CalculateExtractionLength for variable-length entries. The walk then either
''' returns that value or skips past it to the next AI. A piece with an unknown prefix, an
''' unreadable value or an exception is abandoned, and the next piece is tried.
''' </summary>
Public Class AiUtility
    ''' <summary>
    ''' FNC1識別子
    ''' </summary>
    Private Const FNC1 As Char = "@"c

    ''' <summary>
    ''' AI番号などの情報一覧
    ''' </summary>
    Private Shared ReadOnly AI_LIST As Ai() = {New Ai("01", "商品番号", AiDataLengthFormat.FixedLength, 14), _
                                              New Ai("10", "ロットナンバー", AiDataLengthFormat.VariableLength, 20), _
                                              New Ai("17", "有効期限", AiDataLengthFormat.FixedLength, 6), _
                                              New Ai("30", "数量", AiDataLengthFormat.VariableLength, 8)}

    ''' <summary>
    ''' AIを抜き出します。
    ''' </summary>
    ''' <param name="extractionTarget">AIを抜き出す対象</param>
    ''' <param name="extractionAiNumber">抜き出すAI番号</param>
    ''' <param name="separatorEan128">EAN128のデータ間のセパレーター</param>
    ''' <param name="separatorFulldetection">総当たりバーコードのデータ間のセパレーター</param>
    ''' <param name="separatorComposite">複合バーコードのデータ間のセパレーター</param>
    ''' <returns>抜き出した結果;抜き出せなかった場合は空文字列</returns>
    Public Shared Function GetAi(ByVal extractionTarget As String, ByVal extractionAiNumber As String,
                                 ByVal separatorEan128 As Byte, ByVal separatorFulldetection As Byte, ByVal separatorComposite As Byte) As String
        If extractionTarget.Length = 0 Then
            Return String.Empty
        End If

        Dim aiData As New List(Of String)

        ' Full-detection pieces are split first and each is then split on the composite separator,
        ' so both separators act as plain boundaries.
        For Each eachExtractionTarget As String In extractionTarget.Split(Chr(separatorFulldetection))
            aiData.AddRange(eachExtractionTarget.Split(Chr(separatorComposite)))
        Next

        Dim aiValues As New List(Of String)
        For Each d As String In aiData
            aiValues.AddRange(d.Split(FNC1))
        Next

        Dim sepr As Char = Chr(separatorEan128)
        For Each data As String In aiValues
            If data.Length = 0 Then
                Continue For
            End If

            ' Any exception, such as a fixed-length value running past the end of the piece, is
            ' swallowed and the next piece is tried.
            Try
                ' Example with extractionAiNumber "10" and input "0104912345678904@10LOT5": the
                ' piece "0104912345678904" matches "01", yields the 14 characters "04912345678904"
                ' and is shortened by 16 to empty; the piece "10LOT5" then matches "10" and "LOT5"
                ' is returned.
                Do While data.Length <> 0
                    ' 先頭のセパレーターは削除
                    data = data.TrimStart(sepr)

                    Dim aiInfo As Ai = GetAi(data)
                    ' Continue For here leaves the Do loop and moves on to the next piece, so the
                    ' rest of this piece is never examined.
                    If IsNothing(aiInfo) Then
                        ' AI化けやEAN128でないとき
                        Continue For
                    End If

                    Dim extractedValue As String = ExtractData(sepr, data, aiInfo)
                    If extractedValue = String.Empty Then
                        ' データが読み取れなかったら終了
                        Continue For
                    End If

                    ' Only the first match is returned; a repeated AI later in the text is
                    ' ignored.
                    If aiInfo.Number = extractionAiNumber Then
                        Return extractedValue
                    Else
                        ' 読み取ったデータを無視
                        data = data.Substring(extractedValue.Length + aiInfo.Number.Length)
                    End If
                Loop
            Catch
            End Try
        Next

        ' 抜き出せなかった
        Return String.Empty
    End Function

    ''' <summary>
    ''' AIのデータを抜き出します。
    ''' </summary>
    ''' <param name="separatorAi">セパレーター</param>
    ''' <param name="extractionSource">抜き出し元</param>
    ''' <param name="aiInfo">抜き出すデータの情報</param>
    ''' <returns>抜き出した結果;抜き出せなかった場合は空文字列</returns>
    Private Shared Function ExtractData(ByVal separatorAi As Char, ByVal extractionSource As String, ByVal aiInfo As Ai) As String
        Select Case aiInfo.DataLengthType
            Case AiDataLengthFormat.FixedLength
                Return extractionSource.Substring(aiInfo.Number.Length, aiInfo.Digit)

            Case AiDataLengthFormat.VariableLength
                Dim exractLength As Integer = CalculateExtractionLength(separatorAi, extractionSource, aiInfo.Number.Length)
                ' A length of zero or less, as when a separator follows the AI number directly, or
                ' a length above Digit gives an empty result.
                If (aiInfo.Digit >= exractLength AndAlso exractLength > 0) Then
                    Return extractionSource.Substring(aiInfo.Number.Length, exractLength)
                End If
        End Select

        Return String.Empty
    End Function

    ''' <summary>
    ''' 抜き出すデータの長さを計算します。
    ''' </summary>
    ''' <param name="separatorAi">セパレーター</param>
    ''' <param name="extractionSource">抜き出し元</param>
    ''' <param name="length">抜き出すAI番号の長さ</param>
    ''' <returns>抜き出すデータの長さ</returns>
    Private Shared Function CalculateExtractionLength(ByVal separatorAi As Char, _
                                                      ByVal extractionSource As String, _
                                                      ByVal length As Integer) As Integer
        ' The value ends at the first separator in the remaining text: "10AB", then a separator,
        ' then "17..." gives 4 - 2 = 2, so "AB"; with no separator the value runs to the end.
        If extractionSource.Contains(separatorAi) Then
            Return extractionSource.IndexOf(separatorAi) - length
        Else
            Return extractionSource.Length - length
        End If
    End Function

    ''' <summary>
    ''' <para>指定されたデータ内のAI番号を探します。</para>
    ''' </summary>
    ''' <param name="data">検索する文字列</param>
    ''' <returns>見つかったAI番号;見つからなかった場合はNothing</returns>
    Private Shared Function GetAi(ByVal data As String) As Ai
        For Each aiEntry As Ai In AI_LIST
            If data.StartsWith(aiEntry.Number) Then
                Return aiEntry
            End If
        Next

        Return Nothing
    End Function
End Class
