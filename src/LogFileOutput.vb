''' <summary>
''' Exports log tables from databases into CSV files, one file per BtDataFormatControl. WriteCsv
''' hands WriteCsvCore to a BackGroundActionForm, shows it as a modal dialog and returns the paths
''' collected. WriteCsvCore checks the SD card and creates the folder. It then appends each format's
''' rows, read from the database in pages of MAX_SELECT_ROW_COUNT and formatted by
''' WriteDataTableToCsv. On a failure it cuts the file back to its size before the run, deletes the
''' file if it was new, and reports through ErrorManager; GetFileNameDate picks the optional date
''' prefix from a configured cutoff time.
''' </summary>
Public Class LogFileOutput

    ''' <summary>デフォルトの出力先パス:デバイス内</summary>
    Private Const DEFAULT_OUTPUT_FOLDER As String = "\SDCard\BT_FILES\drv5\"

    ''' <summary>データベースからの取得最大行数</summary>
    Private Const MAX_SELECT_ROW_COUNT As Integer = 1000

    ''' <summary>
    ''' BtDataFormatControlリストを元にCSVファイルを出力します。
    ''' </summary>
    ''' <param name="logFormats">対象のデータフォーマットリスト</param>
    ''' <param name="outputFolderPath">出力先パス(任意指定)</param>
    ''' <returns>出力されたファイルパスリスト</returns>
    Public Shared Function WriteCsv(ByVal logFormats As List(Of BtDataFormatControl), _
                                    Optional ByVal outputFolderPath As String = LogFileOutput.DEFAULT_OUTPUT_FOLDER) As List(Of String)
        Dim outputFiles As New List(Of String)
        ' The lambda captures outputFiles, so paths that WriteCsvCore adds land in the list this
        ' method returns.
        Dim backgroundForm As New BackGroundActionForm(Sub() LogFileOutput.WriteCsvCore(logFormats, outputFolderPath, outputFiles))
        backgroundForm.Location = LayoutUtility.CalculateDisplayLocation(backgroundForm.Size)
        backgroundForm.Text = "データファイル出力"
        backgroundForm.InfomationLabelText = "ファイル出力中"
        backgroundForm.ShowDialog()

        ' An error message reported by the dialog is passed on to ErrorManager before the form is
        ' disposed.
        If Not IsNothing(backgroundForm.ErrorMessage) Then
            ErrorManager.SetError(backgroundForm.ErrorMessage)
        End If

        backgroundForm.Dispose()

        Return outputFiles
    End Function

    ''' <summary>
    ''' CSV出力のコア処理を行います。(BackGroundActionFormから呼ばれます)
    ''' </summary>
    ''' <param name="logFormats">対象のデータフォーマットリスト</param>
    ''' <param name="outputFolderPath">出力先パス</param>
    ''' <param name="outputFiles">出力されたファイルパスリスト</param>
    Private Shared Function WriteCsvCore(ByVal logFormats As List(Of BtDataFormatControl), _
                                         ByVal outputFolderPath As String, _
                                         ByRef outputFiles As List(Of String))
        ' Always returns Nothing; results go only into outputFiles and errors only into
        ' ErrorManager.
        Try
            ' SDカードが書き込み可能の場合のみ処理を行う。
            Dim sdCardDetect As Integer
            Dim ret As Integer = Bt.SysLib.Device.btGetSDCardDetect(sdCardDetect)
            ' Work continues only when the device call returns 0 and reports the card state as 1;
            ' otherwise no format is written.
            If (ret <> 0 OrElse sdCardDetect <> 1) Then
                ErrorManager.SetError("ファイルの書き込みに失敗しました。")
                Return Nothing
            End If

            ' 出力先フォルダがない場合は作成
            Dim exists As Boolean = System.IO.Directory.Exists(outputFolderPath)
            If (exists = False) Then
                Try
                    System.IO.Directory.CreateDirectory(outputFolderPath)
                Catch ex As Exception
                    ErrorManager.SetError("ファイルの書き込みに失敗しました。")
                    Return Nothing
                End Try
            End If

            For Each logFormat In logFormats
                ' Paging restarts at row 0 for each format.
                Dim currentSelectStartIndex As Integer = 0

                Dim outputFileName As String = logFormat.OutputTargetName

                ' ファイル名に日付を付与する場合
                If (logFormat.AddDateForFileName = True) Then
                    Dim fileNameDate As Date = LogFileOutput.GetFileNameDate(logFormat)
                    ' The date is written as eight digits (year, month, day) in the invariant
                    ' culture, so the prefix does not depend on the device locale.
                    outputFileName = fileNameDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "_" & outputFileName
                End If


                ' 既存のフォルダを使用している場合、ファイルの状態を記録
                Dim outputFilePath As String = PathUtility.Combine(outputFolderPath, outputFileName)
                ' Recorded before opening, because opening in Append mode creates a missing file
                ' and the later cleanup must know whether to delete it.
                Dim outputFileExists As Boolean = System.IO.File.Exists(outputFilePath)
                Dim writeError As Boolean = False
                Dim fileStream As System.IO.FileStream
                Try
                    fileStream = New System.IO.FileStream(outputFilePath, System.IO.FileMode.Append, IO.FileAccess.Write)
                Catch ex As Exception
                    ErrorManager.SetError("ファイルの作成またはオープンに失敗しました。")
                    ' A file that cannot be opened ends the whole run; formats already written
                    ' stay in outputFiles.
                    Return Nothing
                End Try
                ' Append mode opens at the end, so this is the file's earlier size, for example
                ' 500 for a 500-byte file and 0 for a new one; error handling truncates back to
                ' it.
                Dim fileOffset As Long = fileStream.Position

                Try
                    Using fileStream
                        Using writer As New System.IO.StreamWriter(fileStream, System.Text.Encoding.GetEncoding("shift_jis"))
                            While True
                                ' Reads at most MAX_SELECT_ROW_COUNT rows starting at
                                ' currentSelectStartIndex; for 2,350 rows the starts are 0, 1000,
                                ' 2000 and 2350, and the empty fourth page ends the loop.
                                Dim data As System.Data.DataTable = DbAccess.SelectValues( _
                                                                              logFormat.PathWindowsLogDataBase, _
                                                                              logFormat.TableName, _
                                                                              Nothing, _
                                                                              Nothing, _
                                                                              False, _
                                                                              FilteringMatchType.ExactMatch, _
                                                                              False, _
                                                                              Nothing, _
                                                                              MAX_SELECT_ROW_COUNT, _
                                                                              currentSelectStartIndex)
                                Using data
                                    ' The error check comes before data.Rows is read, so a failed
                                    ' select stops this format without touching the table.
                                    Dim errorMessage As String = ErrorManager.GetError
                                    If (errorMessage <> Nothing) Then
                                        ErrorManager.SetError(errorMessage)
                                        writeError = True
                                        ' Drops the text this format has written so far and keeps
                                        ' the content that existed before the run. The writer's
                                        ' buffer goes out first, so disposing it writes nothing more.
                                        writer.Flush()
                                        fileStream.SetLength(fileOffset)
                                        Exit While
                                    End If
                                    If (data.Rows.Count = 0) Then
                                        Exit While
                                    End If

                                    ' データテーブルの内容を1行ずつバッファに書き込む
                                    WriteDataTableToCsv(data, logFormat, writer)

                                    ' 次の出力開始行を指定
                                    currentSelectStartIndex += data.Rows.Count
                                End Using
                            End While
                        End Using
                    End Using
                Catch ex As Exception
                    ' The Using blocks have already disposed the writer and stream, so the file is
                    ' reopened to truncate it.
                    writeError = True
                    Try
                        ' ファイル書き込みエラー発生時に途中までの書き込み内容を破棄するため、FileStream再生成によりファイル位置を先頭に移動する
                        ' (Append mode would refuse to cut below the length the file has now)
                        Using fs As New System.IO.FileStream(outputFilePath, System.IO.FileMode.Open, IO.FileAccess.Write)
                            fs.SetLength(fileOffset)
                        End Using
                    Catch
                        ' 対象ファイルが存在しなかった場合のエラーは無視
                    End Try
                    ErrorManager.SetError("ファイルの書き込みに失敗しました。")
                End Try

                ' 追記対象ファイルが存在しなかったのにエラーが発生している場合、ファイルを消す
                If (writeError AndAlso (outputFileExists = False)) Then
                    Try
                        System.IO.File.Delete(outputFilePath)
                    Catch ex As Exception
                        ' ファイル削除に失敗しているが特に対応はしない
                    End Try
                End If

                ' 書き込みが終了している場合(書き込みエラーが発生していない場合)は、結果(出力ファイルパス)を設定
                If (writeError = False) Then
                    ' Only formats written without any error are reported.
                    outputFiles.Add(outputFilePath)
                End If
            Next
        Catch ex As Exception
            ' An unexpected exception stops the remaining formats; paths already added are kept.
            ErrorManager.SetError("ファイルの書き込みに失敗しました。")
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' ログ出力対象の日付を算出します。
    ''' </summary>
    ''' <returns>ログ出力対象の日付</returns>
    ''' <remarks>システムの日付と時刻を元に算出します。</remarks>
    Private Shared Function GetFileNameDate(ByVal btDataFormatControl As BtDataFormatControl) As Date

        ' Example with a 05:00 cutoff: at 03:30 the previous day is used and at 06:00 the current
        ' day; with a 22:00 cutoff, 23:15 gives the next day and 21:59 the current day.
        Dim outputDate As Date = Now
        Dim currentDateOnly As Date = outputDate.Date
        ' Seconds are dropped, so the comparison with the cutoff is to the minute.
        Dim currentTimeOnly As TimeSpan = New TimeSpan(outputDate.Hour, outputDate.Minute, 0)
        Dim limitTime As TimeSpan = New TimeSpan(btDataFormatControl.UpdateDateLimitTimeHour, btDataFormatControl.UpdateDateLimitTimeMinute, 0)

        ' A cutoff of exactly 12:00 takes the second branch.
        If (limitTime < New TimeSpan(12, 0, 0)) Then
            ' 締め時間が12時より早い場合

            If (currentTimeOnly < limitTime) Then
                ' すでに前日になっている
                currentDateOnly = currentDateOnly.AddDays(-1)
            End If

        Else
            ' 締め時間が12時より遅い場合

            If (currentTimeOnly >= limitTime) Then
                ' すでに翌日になっている
                currentDateOnly = currentDateOnly.AddDays(1)
            End If

        End If

        Return currentDateOnly
    End Function


    ''' <summary>
    ''' データテーブルの内容をCSV形式でバッファに書き出します。
    ''' </summary>
    ''' <param name="Data">データテーブル</param>
    ''' <param name="btDataFormatControl">データフォーマットコントロール</param>
    ''' <param name="writer">書き込み用のStreamWriterオブジェクト</param>
    Private Shared Sub WriteDataTableToCsv( _
                ByVal Data As System.Data.DataTable, _
                ByVal btDataFormatControl As BtDataFormatControl, _
                ByVal writer As System.IO.StreamWriter)
        Dim separator As String = OutputDataUtility.GetSeparatorString(btDataFormatControl.SeparatorType)
        Dim builder As System.Text.StringBuilder = New System.Text.StringBuilder
        For RowIndex As Integer = 0 To Data.Rows.Count - 1
            ' Counts only output columns, so it selects the log item at the same position among
            ' output fields rather than by table column index.
            Dim logItemIndex As Integer = 0 ' ログの項目のインデックス(セパレータ処理などのため必要)
            For ColumnIndex As Integer = 0 To Data.Columns.Count - 1 ' データテーブルの各列に対応。
                ' CSV出力対象の項目でない場合は無視
                If (IsNotOutputField(Data.Columns(ColumnIndex).Caption) = True) Then
                    Continue For
                End If

                ' セパレータを書き込み
                If (btDataFormatControl.RecordType = DataLength.Variable AndAlso logItemIndex <> 0) Then '可変長かつ最初の項目ではない場合
                    builder.Append(separator)
                End If

                Dim itemValue As String
                ' DBNull values are formatted as an empty string.
                If TypeOf Data.Rows(RowIndex).Item(ColumnIndex) Is DBNull Then
                    itemValue = String.Empty
                Else
                    itemValue = Data.Rows(RowIndex).Item(ColumnIndex).ToString
                End If
                Dim transLine As String = btDataFormatControl.GetLogItem(logItemIndex).GetFormattedLogDataCsv(btDataFormatControl.RecordType, itemValue)

                builder.Append(transLine)

                logItemIndex = logItemIndex + 1
            Next
            builder.AppendLine()
        Next

        ' ストリームに書き込む
        writer.Write(builder.ToString)
    End Sub

    ''' <summary>
    ''' 指定されたフィールドがファイル出力対象外かチェックします。
    ''' </summary>
    ''' <param name="fieldName">対象のフィールド</param>
    ''' <returns>フィールド名が出力対象外の場合True、出力対象の場合False</returns>
    Private Shared Function IsNotOutputField(ByVal fieldName As String) As Boolean

        ' Matches the column caption exactly, case included, against the NotOutputFields array.
        Return (0 <= Array.IndexOf(BtDataFormatControl.NotOutputFields, fieldName))
    End Function
End Class
