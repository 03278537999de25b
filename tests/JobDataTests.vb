Imports System.IO
Imports System.Text
Imports JobExample

''' <summary>
''' Job data: records written by BtDataFormatControl, counted, refused, exported as CSV,
''' and the formatting rules of OutputDataUtility and the log items.
''' </summary>
Public Class JobDataTests

    ''' <summary>
    ''' Shift_JIS encoding that ReadCsvLines uses to read exported CSV files back as text before
    ''' they are compared line by line.
    ''' </summary>
    Private Shared ReadOnly SJIS As Encoding = Encoding.GetEncoding("shift_jis")

    ''' <summary>A format with a fresh database file on drive 1.</summary>
    Private Shared Function NewFormat(name As String, csvName As String, Optional addDate As Boolean = False) As BtDataFormatControl
        ' The third argument is the addDate flag; CsvFileIsNamedWithDateAndHoldsFixedRecords shows
        ' that it puts a yyyyMMdd_ prefix on the CSV file name. The two zeros are passed as they
        ' stand.
        Dim format As New BtDataFormatControl(name, csvName, addDate, 0, 0)
        ' The database file is created in this drive-1 folder (the path checked after
        ' CreateLogFormatInfo), so the folder must exist before any format builds its file.
        Directory.CreateDirectory("\FlashDisk\BT_FILES\drv1\")
        ' Releases any connection DbAccess still holds on this file from an earlier test, so the
        ' Delete that follows can remove it and every test starts from an empty database.
        DbAccess.Close(format.PathWindowsLogDataBase)
        File.Delete(format.PathWindowsLogDataBase)
        ' ErrorManager.GetError is used throughout as read-and-clear: calling it here discards
        ' errors left by earlier tests or by the close and delete, so later Assert.Null checks see
        ' only this test's errors.
        ErrorManager.GetError()
        Return format
    End Function

    Private Shared Function ReadCsvLines(path As String) As String()
        ' Splitting on CRLF or LF and dropping empty entries means a trailing newline adds no
        ' element, so the result is exactly the file's non-empty lines in order.
        Return File.ReadAllText(path, SJIS).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub JobWritesCountsRefusesDuplicateAndExportsCsv()
        ' The format name gives the database file __data_JobDataTest.dat checked below, and the
        ' CSV name gives the export target on drive 5.
        Dim format = NewFormat("JobDataTest", "jobdata.csv")
        ' PreventDuplicateReading on the code box is what makes a second write of the same code
        ' fail. The quantity box is numeric with no decimals, which gives the second column the
        ' integer field type that the table reports.
        Using box As New BtTextBox With {.Name = "Code", .Text = "A-001", .PreventDuplicateReading = True},
              quantity As New BtTextBox With {.Name = "Quantity", .InputMode = InputMode.KeyNumeric, .DecimalPlaces = 0, .Text = "5"},
              label As New BtLogCountLabel(), table As New BtTableView With {.IsDisplayLog = True},
              filter As New BtTextBox With {.Name = "Filter"}
            ' The order of the AddLogItem calls sets the column order: field1 is the code, field2
            ' the quantity and field3 the fixed value, as the raw SQL inserts and the CSV lines
            ' below rely on.
            format.AddLogItem(New LogItemScreenData("コード", "Job", "Screen1", box, False, False, 0))
            format.AddLogItem(New LogItemScreenData("数量", "Job", "Screen1", quantity, False, False, 0))
            ' A fixed-string item is tied to no control and adds the same value "IN" to every
            ' record.
            format.AddLogItem(New LogItemFixedString("区分", "K", "IN"))
            ' Builds the record layout and creates the database file. It must follow all
            ' AddLogItem calls and come before any WriteJobData.
            format.CreateLogFormatInfo()
            Assert.Null(ErrorManager.GetError())
            Assert.True(File.Exists("\FlashDisk\BT_FILES\drv1\__data_JobDataTest.dat"))

            Assert.True(format.WriteJobData().IsSuccess)
            ' The code box still holds "A-001", so the duplicate check refuses this write and
            ' leaves the duplicate message as the pending error.
            Assert.False(format.WriteJobData().IsSuccess)
            Assert.Equal("同じデータが存在します。入力データを確認してください。", ErrorManager.GetError())
            ' A new code makes the third write a distinct record, so the table ends with two rows
            ' and the refused write adds none.
            box.Text = "A-002"
            Assert.True(format.WriteJobData().IsSuccess)

            ' The label reads the count from the format's database only once SetLogFormat is
            ' called and UpdateLogCount runs: two accepted writes give "2".
            label.SetLogFormat(format)
            label.UpdateLogCount()
            Assert.Equal("2", label.Text)

            ' The log table lists the records newest first, keeps the number column's type, and filters.
            table.SetLogFormat(format)
            ' Reset loads the rows from the database; the collation values of column 0 come back
            ' in the order A-002, A-001.
            table.Reset()
            Assert.Equal({"A-002", "A-001"}, table.GetAllCollationValues(0).Cast(Of String)().ToArray())
            ' Column 1 takes its type from the numeric quantity box, so the table holds it as an
            ' integer and not as text.
            Assert.Equal(SqLiteFieldType.IntegerNumber, table.GetLogTableFieldType(1))
            Assert.Equal("5", table.GetLogData(1))
            ' With forward matching, the filter text keeps only rows whose value starts with
            ' "A-001". Reset is called again so the table reloads with the filter in force.
            table.FilterControl1 = filter
            table.FilteringMatchType = FilteringMatchType.ForwardMatch
            filter.Text = "A-001"
            table.Reset()
            Assert.Equal({"A-001"}, table.GetAllCollationValues(0).Cast(Of String)().ToArray())

            ' Columns wider than the table: in edit mode Left at the leftmost position stays there.
            Using form As New Form()
                ' Three columns of 150 pixels add up to 450 against a table 200 wide, so the grid
                ' must scroll horizontally and has a scroll bar to check.
                table.Size = New Size(200, 150)
                table.DisplayColumnCount = 3
                table(0) = 150 : table(1) = 150 : table(2) = 150
                ' The table is hosted on a shown form before Reset so that the layout the scroll
                ' assertion reads is in place.
                form.Controls.Add(table)
                form.Show()
                table.Reset()
                ' In edit mode, a Left key at the leftmost position must leave the scroll value at
                ' 0. Single() also asserts that there is exactly one horizontal scroll bar.
                table.ChangeMode(KeyOperationType.EditMode)
                table.BaseDataGrid_OnHScroll(New KeyEventArgs(Keys.Left))
                Assert.Equal(0, table.Controls.OfType(Of HScrollBar)().Single().Value)
                ' The table is taken off the form before the form's Using ends, so disposing the
                ' form does not dispose the table, which the outer Using still owns.
                form.Controls.Remove(table)
            End Using

            ' The export writes to the SD card's drive-5 folder under the format's CSV name. The
            ' file is deleted first so the lines read back come from this export alone.
            Dim target As String = "\SDCard\BT_FILES\drv5\jobdata.csv"
            File.Delete(target)
            ' WriteCsv returns the paths it wrote: one format gives one path. The file lists
            ' records oldest first, unlike the table, with comma-separated fields in item order.
            Dim written = LogFileOutput.WriteCsv(New List(Of BtDataFormatControl) From {format})
            Assert.Null(ErrorManager.GetError())
            Assert.Equal({target}, written)
            Assert.Equal({"A-001,5,IN", "A-002,5,IN"}, ReadCsvLines(target))

            ' A later page that cannot be read fails the export and leaves the file as it was.
            DbAccess.ExecuteUpdateTypeSql(format.PathWindowsLogDataBase, "WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 1000) " &
                                          "INSERT INTO JobData (field1, field2, field3) SELECT 'B-' || i, 1, 'IN' FROM n")
            ' The recursive CTE above counts i from 1 while i < 1000, adding 1000 good rows B-1 to
            ' B-1000. This insert then puts 'x' into the integer quantity column. SQLite keeps it
            ' as text, and reading that row as a number fails well after the first rows have been
            ' read.
            DbAccess.ExecuteUpdateTypeSql(format.PathWindowsLogDataBase, "INSERT INTO JobData (field1, field2, field3) VALUES ('C-001', 'x', 'IN')")
            ' The failed export returns an empty list and leaves the row-fetch error. The target
            ' still holds exactly its two earlier lines, so none of the rows read before the
            ' failure reached it.
            Assert.Empty(LogFileOutput.WriteCsv(New List(Of BtDataFormatControl) From {format}))
            Assert.Equal("行の取得に失敗しました。", ErrorManager.GetError())
            Assert.Equal({"A-001,5,IN", "A-002,5,IN"}, ReadCsvLines(target))
        End Using
    End Sub

    ''' <summary>The example job's history screen: F4 deletes all records, after which Enter has no row to edit.</summary>
    <Fact>
    Public Sub HistoryDeletesAllRecordsAndThenHasNoRowToEdit()
        ' MessageCatcher answers Yes to confirmation messages. The 50 ms timer handles the modal
        ' dialogs, because PerformClick does not return until they close.
        Using form = ShowForm(), catcher As New MessageCatcher(DialogResult.Yes), dialogs As New Timer With {.Interval = 50}
            Dim format = JobDataScreen.DataFormat
            ' An empty condition list deletes every record, so the history starts from exactly the
            ' one record written below.
            DbAccess.DeleteRecord(format.PathWindowsLogDataBase, format.TableName, New List(Of FieldValuePair), False)
            Dim jobScreen = form.Screens.OfType(Of JobDataScreen)().Single()
            ' The job screen's boxes are filled and then written through the screen's shared
            ' format, giving the single record that the history label shows as (1/1).
            Find(Of BtTextBox)(jobScreen, "BtTextBox_Code").Text = "A1"
            Find(Of BtTextBox)(jobScreen, "BtTextBox_Quantity").Text = "3"
            Assert.True(format.WriteJobData().IsSuccess)
            Dim history = form.Screens.OfType(Of JobHistoryScreen)().Single()
            ' ShowJobScreen takes the index of the history screen in the form's screen list.
            form.ShowJobScreen(form.Screens.IndexOf(history))
            Assert.Equal("(1/1)", history.RecordNoLabel.Text)

            Dim editDialogs As Integer = 0
            ' On each tick, the handler clicks delete-all on any open confirmation dialog and
            ' closes and counts any edit dialog. ToList takes a snapshot of OpenForms, because
            ' clicking or closing changes that collection during the loop.
            AddHandler dialogs.Tick, Sub()
                                         For Each dialog In Application.OpenForms.OfType(Of DeleteConfirmationDialog)().ToList()
                                             Find(Of BtButton)(dialog, "_deletionAllRecordsButton").PerformClick()
                                         Next
                                         For Each dialog In Application.OpenForms.OfType(Of HistoryDataEditDialog)().ToList()
                                             editDialogs += 1
                                             dialog.Close()
                                         Next
                                     End Sub
            dialogs.Start()
            ' The delete button opens the confirmation. The timer picks "all records", the catcher
            ' answers Yes, and the label falls to (0/0).
            history.DeleteButton.PerformClick()
            Assert.Equal("(0/0)", history.RecordNoLabel.Text)
            ' The timer is still running, so any edit dialog that Enter opened would be closed and
            ' counted. A count of 0 shows that none opened on the empty table.
            Press(history.LogDisplayTableView, Keys.Enter)
            Assert.Equal(0, editDialogs)
        End Using
    End Sub

    <Fact>
    Public Sub FormattingErrorInDuplicateCheckRefusesTheInput()
        Dim format = NewFormat("JobDataDuplicate", "duplicate.csv")
        Using box As New BtTextBox With {.Name = "Day", .Text = "not a date", .PreventDuplicateReading = True}
            ' Unlike the other screen items here, this one passes True as its first flag. With
            ' text that is not a date, formatting the value for the duplicate check fails.
            format.AddLogItem(New LogItemScreenData("日付", "Job", "Screen1", box, True, False, 0))
            format.CreateLogFormatInfo()
            ' The global DisableMessage flag is saved, set so the failure shows no message box,
            ' and restored in Finally, so later tests get the previous value even if an assertion
            ' throws.
            Dim disabled As Boolean = MessageUtility.DisableMessage
            MessageUtility.DisableMessage = True
            Try
                ' A formatting error during the duplicate check counts as a duplicate, so the
                ' input is refused instead of written.
                Assert.True(box.IsExistDuplicateData(format))
                Assert.False(format.WriteJobData().IsSuccess)
                ' The pending error is the general output failure, not the duplicate message seen
                ' in the first test.
                Assert.Equal("データ出力に失敗しました。", ErrorManager.GetError())
            Finally
                MessageUtility.DisableMessage = disabled
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FormatChangeKeepsTheRecordsWhenTheBackupCopyFails()
        ' The original one-item format gets one record, which the failed format change below must
        ' not lose.
        Dim format = NewFormat("JobDataBackup", "backup.csv")
        Using box As New BtTextBox With {.Name = "Code", .Text = "A-001"}, quantity As New BtTextBox With {.Name = "Quantity", .Text = "5"},
              label As New BtLogCountLabel()
            format.AddLogItem(New LogItemScreenData("コード", "Job", "Screen1", box, False, False, 0))
            format.CreateLogFormatInfo()
            Assert.True(format.WriteJobData().IsSuccess)

            ' A backup of the same name already stands for each second the change may run in.
            Dim takenNames As New List(Of String)
            ' Thirty-two backup names cover the second before TerminalClock.Now and the 30 seconds
            ' after it. InvariantCulture keeps the yyyyMMddHHmmss stamp in fixed Gregorian digits
            ' whatever the current culture is.
            For second As Integer = -1 To 30
                Dim stamp As String = TerminalClock.Now.AddSeconds(second).ToString("yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
                takenNames.Add("\FlashDisk\BT_FILES\drv1\_other__data_JobDataBackup_" & stamp & ".dat")
                ' An empty file is enough, because only the name has to be taken.
                File.WriteAllText(takenNames.Last(), "")
            Next
            Try
                ' A format with the same name but an added quantity item no longer matches the
                ' stored layout, so creating it calls for a backup. With every backup name taken,
                ' CreateLogFormatInfo returns False and sets the format-info error.
                Dim changed As New BtDataFormatControl("JobDataBackup", "backup.csv", False, 0, 0)
                changed.AddLogItem(New LogItemScreenData("コード", "Job", "Screen1", box, False, False, 0))
                changed.AddLogItem(New LogItemScreenData("数量", "Job", "Screen1", quantity, False, False, 0))
                Assert.False(changed.CreateLogFormatInfo())
                Assert.Equal("出力データのフォーマット情報の作成に失敗しました。", ErrorManager.GetError())
                ' The label, reading through the original format, still counts the one record, so
                ' the failed change left the stored data in place.
                label.SetLogFormat(format)
                label.UpdateLogCount()
                Assert.Equal("1", label.Text)
            Finally
                ' Removing every placeholder in Finally keeps the drive-1 folder free of them for
                ' later tests even when an assertion fails.
                takenNames.ForEach(Sub(name) File.Delete(name))
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DateBoxIsWrittenAndItsLogValueLeavesNoError()
        Dim format = NewFormat("JobDataDate", "date.csv")
        Using box As New BtInputDateBox With {.Name = "Day", .Text = "2025/01/31"}
            format.AddLogItem(New LogItemScreenData("日付", "Job", "Screen1", box, False, False, 0))
            format.CreateLogFormatInfo()
            ' A full date in the date box is written with no error pending afterwards.
            Assert.True(format.WriteJobData().IsSuccess)
            Assert.Null(ErrorManager.GetError())

            ' Half-typed text logs today, with no error left behind for the next check.
            CType(box, Control).Text = "2025/1"
            ' For text that is not a full date, GetLogData(0) falls back to the terminal clock's
            ' today, formatted by FormatCommonDate, and leaves no error behind.
            Assert.Equal(DateUtility.FormatCommonDate(TerminalClock.Today), box.GetLogData(0))
            Assert.Null(ErrorManager.GetError())
        End Using
    End Sub

    <Theory>
    <InlineData(LogSeparatorType.Comma, ",")>
    <InlineData(LogSeparatorType.Tab, vbTab)>
    <InlineData(LogSeparatorType.Space, " ")>
    Public Sub SeparatorFollowsType(type As LogSeparatorType, expected As String)
        ' Each separator type maps to its single character: comma, tab or space.
        Assert.Equal(expected, OutputDataUtility.GetSeparatorString(type))
    End Sub

    <Theory>
    <InlineData("12", DataLength.Fixed, False, 5, DataAlign.Right, LogPaddingType.Zero, False, "00012")>
    <InlineData("12", DataLength.Fixed, False, 5, DataAlign.Left, LogPaddingType.Space, False, "12   ")>
    <InlineData("ABCDEFG", DataLength.Fixed, False, 4, DataAlign.Right, LogPaddingType.Zero, False, "ABCD")>
    <InlineData("2024/03/15", DataLength.Fixed, True, 4, DataAlign.Right, LogPaddingType.Zero, False, "2024/03/15")>
    <InlineData("12", DataLength.Variable, False, 5, DataAlign.Right, LogPaddingType.Zero, False, "12")>
    <InlineData("12", DataLength.Variable, False, 5, DataAlign.Right, LogPaddingType.Zero, True, """12""")>
    <InlineData("a""b", DataLength.Variable, False, 5, DataAlign.Right, LogPaddingType.Zero, True, """a""""b""")>
    <InlineData("12", DataLength.Fixed, False, 5, DataAlign.Right, LogPaddingType.Zero, True, "00012")>
    Public Sub RecordFormattingPadsFixedAndQuotesVariable(value As String, length As DataLength, isDate As Boolean, digit As Integer,
                                                         align As DataAlign, padding As LogPaddingType, quote As Boolean, expected As String)
        ' Worked cases: "12" fixed to 5 is "00012" right-aligned with zeros or "12   "
        ' left-aligned with spaces; "ABCDEFG" fixed to 4 is cut to "ABCD"; a date value is not cut
        ' to 4; variable length ignores the digit count; quoting wraps the value and doubles inner
        ' quotes; fixed length ignores quoting ("00012").
        Assert.Equal(expected, OutputDataUtility.GetFormattedData(value, length, isDate, False, quote, digit, align, padding))
        If Not quote Then
            ' GetFixedFormattedData has no quote parameter, so it is compared only on the rows
            ' where quote is False.
            Assert.Equal(expected, OutputDataUtility.GetFixedFormattedData(value, length, isDate, False, digit, align, padding))
        End If
    End Sub

    <Theory>
    <InlineData("2024-03-15", "text", True, False, ExclusionCharacters.None, OutputRangeType.None, 1, 8192, OperationKind.Addition, 1, OperationUnit.Month, DatePattern.DDMMYY, DateSeparator.Slash, TimeFormat.HoursColonMinutesColonSeconds, "15/04/24")>
    <InlineData("2024-03-15", "text", True, False, ExclusionCharacters.None, OutputRangeType.None, 1, 8192, OperationKind.None, 0, OperationUnit.Day, DatePattern.YYYYMMDD, DateSeparator.None, TimeFormat.HoursColonMinutesColonSeconds, "20240315")>
    <InlineData("09:05:07", "text", False, True, ExclusionCharacters.None, OutputRangeType.None, 1, 8192, OperationKind.None, 0, OperationUnit.Day, DatePattern.YYYYMMDD, DateSeparator.None, TimeFormat.HoursMinutesSeconds, "090507")>
    <InlineData("1,234.5", "real", False, False, ExclusionCharacters.None, OutputRangeType.None, 1, 8192, OperationKind.Multiplication, 2, OperationUnit.Day, DatePattern.YYYYMMDD, DateSeparator.None, TimeFormat.HoursColonMinutesColonSeconds, "2469.00")>
    <InlineData("7", "integer", False, False, ExclusionCharacters.None, OutputRangeType.None, 1, 8192, OperationKind.Division, 2, OperationUnit.Day, DatePattern.YYYYMMDD, DateSeparator.None, TimeFormat.HoursColonMinutesColonSeconds, "4")>
    <InlineData("AB-CD EF", "text", False, False, ExclusionCharacters.Hyphen Or ExclusionCharacters.Space, OutputRangeType.Range, 2, 4, OperationKind.None, 0, OperationUnit.Day, DatePattern.YYYYMMDD, DateSeparator.None, TimeFormat.HoursColonMinutesColonSeconds, "BCD")>
    Public Sub OutputDataAppliesRangeCalculationAndDateTimeFormat(value As String, sqlType As String, isDate As Boolean, isTime As Boolean,
                                                                 exclusion As ExclusionCharacters, range As OutputRangeType, rangeStart As Integer, rangeEnd As Integer,
                                                                 operation As OperationKind, parameter As Integer, unit As OperationUnit,
                                                                 pattern As DatePattern, separator As DateSeparator, time As TimeFormat, expected As String)
        ' Clears any pending error so the Assert.Null after the call checks this conversion alone.
        ErrorManager.GetError()
        ' A log item is built with the same settings so its own formatting can be compared with
        ' the utility's result.
        Dim item As New LogItemFixedString("項目", "X", value) With {
            .ExclusionCharacters = exclusion, .OutputRangeType = range, .OutputRangeStart = rangeStart, .OutputRangeEnd = rangeEnd,
            .CalculationType = operation, .CalculationParameter = parameter, .DateCalculationUnitType = unit,
            .DateFormatType = pattern, .DateSeparatorType = separator, .TimeFormatType = time}
        ' Worked cases: 2024-03-15 plus one month is 15/04/24 in DDMMYY with slashes; "1,234.5"
        ' read as a real number, times 2, is "2469.00"; 7 divided by 2 is 3.5, shown as "4";
        ' "AB-CD EF" without hyphen and space is "ABCDEF", and characters 2 to 4 of that are
        ' "BCD".
        Assert.Equal(expected, OutputDataUtility.GetOutputData(value, DataLength.Variable, sqlType, isDate, isTime, exclusion, range, rangeStart, rangeEnd,
                                                               operation, parameter, unit, 2, pattern, separator, time))
        Assert.Null(ErrorManager.GetError())
        ' GetFormattedLogDataDb is given only the value, so it is compared only on the rows that
        ' are plain text with no date or time flag.
        If sqlType = "text" AndAlso Not isDate AndAlso Not isTime Then
            Assert.Equal(expected, item.GetFormattedLogDataDb(DataLength.Variable, value))
        End If
    End Sub

    <Fact>
    Public Sub OutputDataLeavesErrorForNonNumber()
        ErrorManager.GetError()
        ' "x" cannot be read as an integer: the result is an empty string, and the failure is left
        ' as a pending error instead of being thrown.
        Assert.Equal(String.Empty, OutputDataUtility.GetOutputData("x", DataLength.Variable, "integer", False, False, ExclusionCharacters.None, OutputRangeType.None, 1, 8192,
                                                                   OperationKind.None, 0, OperationUnit.Day, 0, DatePattern.YYYYMMDD, DateSeparator.None, TimeFormat.HoursMinutesSeconds))
        Assert.NotNull(ErrorManager.GetError())
    End Sub

    <Theory>
    <InlineData(3840, True)>
    <InlineData(3841, False)>
    Public Sub FixedRecordLongerThan7680BytesIsRefused(digit As Integer, accepted As Boolean)
        Dim format = NewFormat("JobDataLength", "length.csv")
        format.RecordType = DataLength.Fixed
        ' Two fixed items of digit bytes each make the record 2 × digit long: 3840 gives 7680
        ' bytes and is accepted, 3841 gives 7682 and is refused.
        format.AddLogItem(New LogItemFixedString("A", "A", "1") With {.OutputDigit = digit})
        format.AddLogItem(New LogItemFixedString("B", "B", "2") With {.OutputDigit = digit})
        ' Creating the format succeeds at either width, because the length limit is enforced only
        ' when a record is written.
        format.CreateLogFormatInfo()
        Assert.Null(ErrorManager.GetError())

        Assert.Equal(accepted, format.WriteJobData().IsSuccess)
        If accepted Then
            Assert.Null(ErrorManager.GetError())
        Else
            ' The refused write leaves the maximum-size error as the pending error.
            Assert.Equal("出力データの最大サイズを超えています。", ErrorManager.GetError())
        End If
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub CsvFileIsNamedWithDateAndHoldsFixedRecords(addDate As Boolean)
        Dim format = NewFormat("JobDataCsv", "fixed.csv", addDate)
        format.RecordType = DataLength.Fixed
        ' "A1" right-aligned to 4 with zeros is "00A1", and "IN" left-aligned to 3 with spaces is
        ' "IN ". A fixed record joins its fields with no separator, giving the single line "00A1IN
        ' ".
        format.AddLogItem(New LogItemFixedString("A", "A", "A1") With {.OutputDigit = 4, .DataAlignType = DataAlign.Right, .PaddingType = LogPaddingType.Zero})
        format.AddLogItem(New LogItemFixedString("B", "B", "IN") With {.OutputDigit = 3, .DataAlignType = DataAlign.Left, .PaddingType = LogPaddingType.Space})
        format.CreateLogFormatInfo()
        Assert.True(format.WriteJobData().IsSuccess)

        Dim expectedName As String = "fixed.csv"
        If addDate Then
            ' With addDate, the expected name is today's yyyyMMdd stamp, an underscore, and then
            ' the CSV name.
            expectedName = Date.Now.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "_fixed.csv"
        End If
        Dim target As String = "\SDCard\BT_FILES\drv5\" & expectedName
        ' The target is deleted first so the single line read back comes from this export.
        File.Delete(target)
        Dim written = LogFileOutput.WriteCsv(New List(Of BtDataFormatControl) From {format})
        Assert.Equal({target}, written)
        Assert.Equal({"00A1IN "}, ReadCsvLines(target))
    End Sub

End Class
