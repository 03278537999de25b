Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports JobExample

''' <summary>
''' Input controls as the example's InputScreen joins them: text boxes with their
''' checks, the scanner profile they push, several codes read together, GS1 AI extraction, and the
''' date box by keypad, arrow keys and scan; then the rules they rest on.
''' </summary>
Public Class InputControlTests

    ''' <summary>
    ''' Scanner property ids read back through ScanProperty to check the OCR mode and OCR pattern
    ''' the controls pushed.
    ''' </summary>
    Private Const OCR_ENABLE As UInteger = &H3100UI
    Private Const OCR_PATTERN As UInteger = &H3101UI
    ''' <summary>
    ''' The message ErrorManager holds after a multi-code read that no step settings accept.
    ''' </summary>
    Private Const READ_FAILED As String = "コードの読取に失敗しました。"

#Region " Helpers "

    ''' <summary>A read of several codes landed in the scanner stand-in (scanning enabled).</summary>
    Private Shared Sub Land(line As String)
        ' The handler records that the Dispatcher raised ScannedEvent, which Scan is told to wait
        ' for, so the read has fully arrived before the caller goes on.
        Dim scanned As Boolean = False
        Dim handler As Dispatcher.ScannedEventEventHandler = Sub(result) scanned = True
        AddHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, handler
        Try
            ' Scanning is enabled first so the read is delivered even when no control has turned
            ' it on.
            Bt.ScanLib.Control.btScanEnable()
            Scan(line, Function() scanned)
        Finally
            ' Removing the handler in Finally keeps it from catching reads made by later tests,
            ' even when the wait fails.
            RemoveHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, handler
        End Try
    End Sub

    ''' <summary>An integer scanner property as the stand-in holds it.</summary>
    Private Shared Function ScanProperty(id As UInteger) As Integer
        ' Four bytes of unmanaged memory hold the one Int32 the scanner library writes; they are
        ' freed in Finally even if the assert throws.
        Dim buffer As IntPtr = Marshal.AllocCoTaskMem(4)
        Try
            ' A return value of 0 is required before the buffer is trusted to hold the property.
            Assert.Equal(0, Bt.ScanLib.Setting.btScanGetProperty(id, buffer))
            Return Marshal.ReadInt32(buffer)
        Finally
            Marshal.FreeCoTaskMem(buffer)
        End Try
    End Function

    ''' <summary>A box on a shown form of its own, focused.</summary>
    Private Shared Function ShowOnForm(box As Control) As Form
        Dim form As New Form()
        form.Controls.Add(box)
        ' The second box, named Next, lets tests check that entry moved the focus on.
        form.Controls.Add(New TextBox() With {.Name = "Next", .Top = 40})
        form.Show()
        box.Focus()
        ' DoEvents lets the form handle its show and focus messages before any key is pressed.
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Setting(type As FullDetectionCodeType, ParamArray steps As String()) As FullDetectionSetting()
        ' Four settings are built but only the first is configured; the rest keep their defaults.
        Dim settings(3) As FullDetectionSetting
        For i As Integer = 0 To 3
            settings(i) = New FullDetectionSetting()
        Next
        settings(0).CodeType = type
        settings(0).StepCount = steps.Length
        For i As Integer = 0 To steps.Length - 1
            ' "min-max restriction", any part may be empty
            Dim parts As String() = steps(i).Split(" "c)
            Dim range As String() = parts(0).Split("-"c)
            If range(0) <> "" Then settings(0).GetStepSetting(i).MinDigit = CInt(range(0))
            If range.Length > 1 AndAlso range(1) <> "" Then settings(0).GetStepSetting(i).MaxDigit = CInt(range(1))
            If parts.Length > 1 Then settings(0).GetStepSetting(i).Restriction = parts(1)
        Next
        Return settings
    End Function

#End Region

#Region " The job through the example's InputScreen "

    <Fact>
    Public Sub JobTypesScansAndDatesThroughTheInputScreen()
        ' MessageCatcher collects every message shown, so the final assert proves the whole job
        ' ran without one.
        Using catcher As New MessageCatcher(), form As New ExampleJobForm()
            form.Initialize()
            form.Show()
            Dim screen As InputScreen = form.Screens.OfType(Of InputScreen)().Single()
            ' The job screen is shown by its index in Screens, found through the screen's single
            ' InputScreen.
            form.ShowJobScreen(form.Screens.IndexOf(screen))
            Application.DoEvents()
            Dim quantity = Find(Of BtTextBox)(screen, "BtTextBox_Quantity")
            Dim lot = Find(Of BtTextBox)(screen, "BtTextBox_Lot")
            Dim shelf = Find(Of BtTextBox)(screen, "BtTextBox_Shelf")
            Dim label = Find(Of BtTextBox)(screen, "BtTextBox_Label")
            Dim labelLot = Find(Of BtLabel)(screen, "BtLabel_LabelLot")
            Dim dateBox = Find(Of BtInputDateBox)(screen, "BtInputDateBox_Date")
            Dim status = Find(Of BtLabel)(screen, "BtLabel_Status")

            ' Quantity: typed, entered, shown, and the lot is next.
            Assert.True(quantity.Focused)
            quantity.Text = "12"
            Press(quantity, Keys.Enter)
            Assert.Equal("Quantity: 12", status.Text)
            Assert.True(lot.Focused)

            ' Lot: empty is refused; a scanned lot goes on to the shelf, which refuses what misses
            ' its pattern.
            Press(lot, Keys.Enter)
            Assert.True(lot.Focused)
            ' Scan waits until the shelf box has the focus, which only happens once the lot was
            ' accepted.
            Scan("LOT123", Function() shelf.Focused)
            Assert.Equal("Lot: LOT123", status.Text)
            ' B12 misses the shelf's pattern, so Enter keeps the focus on the shelf.
            shelf.Text = "B12"
            Press(shelf, Keys.Enter)
            Assert.True(shelf.Focused)
            shelf.Text = "A12"
            Press(shelf, Keys.Enter)
            Assert.Equal("Shelf: A12", status.Text)

            ' Label: its scanner profile is in the scanner (GS1-128 only, whole-area reading, one
            ' full-detection code set, OCR with codes).
            Assert.True(label.Focused)
            Assert.Equal(ScanEnableCodeType.Gs128, ReadableCodeSettings.GetReadingParameter())
            Assert.Equal(ScanRangeType.Full, CodeReadDetailSettings.GetScanRange())
            Dim pushed As FullDetectionSetting() = CodeReadDetailSettings.GetFullDetectionSetting()
            Assert.Equal(FullDetectionCodeType.Gs128, pushed(0).CodeType)
            ' Two steps, the first exactly 16 characters: AI 01 followed by its 14-digit value.
            Assert.Equal({2, 16, 16}, {pushed(0).StepCount, pushed(0).GetStepSetting(0).MinDigit, pushed(0).GetStepSetting(0).MaxDigit})
            Assert.Equal(CInt(OcrEnableType.BothOcrAndCode), ScanProperty(OCR_ENABLE))
            Assert.Null(ErrorManager.GetError())

            ' Two codes read at once, lot first: put in order, the lot (AI 10) shown, the date next.
            Scan("GS1128:10LOT9" & vbTab & "GS1128:0104912345678904", Function() dateBox.Focused)
            ' GS1 codes are joined in step order with a space between them; the theory below shows
            ' Code 128 codes joined with nothing.
            Assert.Equal("0104912345678904 10LOT9", label.Text)
            Assert.Equal("LOT9", labelLot.Text)
            ' Leaving put the scanner's settings back; the date box reads dates by OCR.
            Assert.Equal(ScanEnableCodeType.All, ReadableCodeSettings.GetReadingParameter())
            Assert.Equal(ScanRangeType.First, CodeReadDetailSettings.GetScanRange())
            Assert.Equal(CInt(OcrPatternType.DateMode), ScanProperty(OCR_PATTERN))

            ' Date by keypad: a bad date is refused (today shown for retyping), a good one entered.
            Press(dateBox, Keys.D2)
            ' An impossible day is refused: the focus stays and the box shows today as yyyyMMdd
            ' for retyping.
            DirectCast(dateBox, TextBox).Text = "20250230"
            Press(dateBox, Keys.Enter)
            Assert.True(dateBox.Focused)
            Assert.Equal(Date.Today.ToString("yyyyMMdd"), dateBox.Text)
            DirectCast(dateBox, TextBox).Text = "20250228"
            Press(dateBox, Keys.Enter)
            ' The entered date is shown with slashes, while GetLogData gives it hyphenated.
            Assert.Equal("2025/02/28", dateBox.Text)
            Assert.Equal("Date: 2025/02/28", status.Text)
            Assert.Equal("2025-02-28", dateBox.GetLogData(0))
            ' After the last box, the focus returns to the quantity box.
            Assert.True(quantity.Focused)
            Assert.Empty(catcher.Messages)
        End Using
    End Sub

#End Region

#Region " Text box checks "

    ''' <summary>The example's boxes' settings together: 1 to 500, 10 bytes, not empty.</summary>
    Private Shared Function NewCheckedBox(mode As InputMode, restriction As String) As BtTextBox
        ' MaxLength counts bytes: ten ASCII letters pass and eleven fail, and five kana pass while
        ' six fail, so each kana counts as two.
        Return New BtTextBox With {.InputMode = mode, .Minimum = 1D, .Maximum = 500D, .IsShowOutOfRangeError = True,
                                   .MaxLength = 10, .IsEmptyProhibited = True, .InputRestriction = restriction}
    End Function

    <Theory>
    <InlineData(InputMode.KeyNumeric, "", "500", True, "500", Nothing)>
    <InlineData(InputMode.KeyNumeric, "", "1", True, "1", Nothing)>
    <InlineData(InputMode.KeyNumeric, "", "501", False, "501", "範囲外の数値です。")>
    <InlineData(InputMode.KeyNumeric, "", "0", False, "0", "範囲外の数値です。")>
    <InlineData(InputMode.KeyNumeric, "", "12a", False, "12a", Nothing)>
    <InlineData(InputMode.KeyNumeric, "", "", False, "", Nothing)>
    <InlineData(InputMode.ScanAndKeyNumeric, "", "12.7", True, "12", Nothing)>
    <InlineData(InputMode.KeyAlphanumeric, "", "ABCDEFGHIJ", True, "ABCDEFGHIJ", Nothing)>
    <InlineData(InputMode.KeyAlphanumeric, "", "ABCDEFGHIJK", False, "ABCDEFGHIJK", Nothing)>
    <InlineData(InputMode.KeyAlphanumeric, "", "あいうえお", True, "あいうえお", Nothing)>
    <InlineData(InputMode.KeyAlphanumeric, "", "あいうえおか", False, "あいうえおか", Nothing)>
    <InlineData(InputMode.ScanAndKeyAlphanumeric, "", "", False, "", Nothing)>
    <InlineData(InputMode.ScanAndKeyAlphanumeric, "A[0-9][0-9]", "A07", True, "A07", Nothing)>
    <InlineData(InputMode.ScanAndKeyAlphanumeric, "A[0-9][0-9]", "A7", False, "A7", Nothing)>
    <InlineData(InputMode.ScanAndKeyAlphanumeric, "A[0-9][0-9]", "B07", False, "B07", Nothing)>
    <InlineData(InputMode.ScanAndKeyNumeric, "4!", "45", True, "45", Nothing)>
    <InlineData(InputMode.ScanAndKeyNumeric, "4!", "54", False, "54", Nothing)>
    Public Sub TextBoxRefusesWhatItsChecksRefuse(mode As InputMode, restriction As String, text As String,
                                                 accepted As Boolean, shown As String, message As String)
        Using catcher As New MessageCatcher(), box As BtTextBox = NewCheckedBox(mode, restriction)
            box.Text = text
            ' Only the out-of-range cases show a message, since IsShowOutOfRangeError is set;
            ' "12a" and an empty box are refused silently. "12.7" is accepted as "12" because
            ' there are no decimal places, and restriction "4!" passes "45" but not "54".
            Assert.Equal(accepted, box.CheckAndFixDisplayText())
            Assert.Equal(shown, box.Text)
            Assert.Equal(If(message, ""), String.Join("|", catcher.Messages))
        End Using
    End Sub

    ''' <summary>A record's value is checked itself, not the box's text: empty is refused while the box shows a code.</summary>
    <Fact>
    Public Sub EmptyValueIsRefusedWhateverTheBoxShows()
        Using box As BtTextBox = NewCheckedBox(InputMode.KeyAlphanumeric, "")
            box.Text = "4902"
            ' CheckValidInput judges the value it is given, not the box's Text, so "" fails while
            ' the box shows 4902.
            Assert.False(box.CheckValidInput(""))
            Assert.True(box.CheckValidInput("4902"))
        End Using
    End Sub

    <Theory>
    <InlineData("111", DialogResult.Yes, True, True)>
    <InlineData("111", DialogResult.No, True, False)>
    <InlineData("1.11", DialogResult.No, True, False)>
    <InlineData("112", DialogResult.No, False, True)>
    Public Sub RepeatedDigitsAreAskedAbout(text As String, answer As DialogResult, asked As Boolean, accepted As Boolean)
        ' MessageCatcher answers the repeated-digit question with the given result: Yes accepts
        ' "111", and No refuses it.
        Using catcher As New MessageCatcher(answer),
              box As New BtTextBox With {.InputMode = InputMode.KeyNumeric, .DecimalPlaces = 2, .IsCheckRepdigit = True, .Text = text}
            Assert.Equal(accepted, box.CheckAndFixDisplayText())
            ' "1.11" is asked about too, because the check ignores the decimal point; "112" is
            ' accepted without a question.
            Assert.Equal(If(asked, "数値がゾロ目になっています。そのまま入力しますか？", ""), String.Join("|", catcher.Messages))
        End Using
    End Sub

    <Theory>
    <InlineData(0, "12.9", "12")>
    <InlineData(2, "5", "5.00")>
    <InlineData(2, "1.999", "1.99")>
    <InlineData(3, "-0.5", "-0.500")>
    Public Sub NumbersAreShownWithTheirDecimalPlaces(places As Integer, text As String, shown As String)
        ' Minimum -10 keeps -0.5 in range. Extra decimals are cut, not rounded (1.999 gives 1.99,
        ' 12.9 gives 12), and missing ones are padded (5 gives 5.00).
        Using box As New BtTextBox With {.InputMode = InputMode.KeyNumeric, .DecimalPlaces = places, .Minimum = -10D, .Text = text}
            Assert.True(box.CheckAndFixDisplayText())
            Assert.Equal(shown, box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DataInputHandlerCanKeepTheFocus()
        Using box As New BtTextBox With {.Name = "Code", .Text = "A1"}, form As Form = ShowOnForm(box)
            Dim seen As New List(Of String)
            AddHandler box.DataInput, Sub(sender, e)
                                          seen.Add(box.Text)
                                          ' Setting e.Result to False keeps the focus: with A1 the
                                          ' first Enter stays, with A2 the second moves to Next,
                                          ' and the handler sees the text both times.
                                          e.Result = (box.Text <> "A1")
                                      End Sub
            Press(box, Keys.Enter)
            Assert.True(box.Focused)
            box.Text = "A2"
            Press(box, Keys.Enter)
            Assert.Equal({"A1", "A2"}, seen)
            Assert.True(form.Controls("Next").Focused)
        End Using
    End Sub

#End Region

#Region " Several codes in one read "

    <Theory>
    <InlineData("GS1128:10LOT9|GS1128:0104912345678904", "16-16 01!|", "0104912345678904 10LOT9")>
    <InlineData("GS1128:0104912345678904|GS1128:10LOT9", " 10!| 01!", "10LOT9 0104912345678904")>
    <InlineData("CODE128:AAA|CODE128:BBBBB", "5-|1-3", "BBBBBAAA")>
    <InlineData("CODE128:AAA|CODE128:BBBBB", "4-|4-", "")>
    <InlineData("GS1128:10LOT9|GS1128:0104912345678904", "20-|", "")>
    <InlineData("CODE128:AAA", "5-", "AAA")>
    Public Sub CodesReadTogetherAreOrderedByTheirSteps(read As String, steps As String, expected As String)
        ' The code type of the settings follows the prefix of the read, so these settings fit the
        ' codes read.
        Dim type As FullDetectionCodeType = If(read.StartsWith("GS1128"), FullDetectionCodeType.Gs128, FullDetectionCodeType.C128)
        ' Any earlier error is cleared so the assert below sees only this read's outcome.
        ErrorManager.GetError()
        Land(read.Replace("|", vbTab))
        ' Exec returns the codes ordered by the step each one fits, or "" with READ_FAILED when
        ' one fits none: with "5-|1-3", BBBBB fills step 0 and AAA step 1, giving "BBBBBAAA",
        ' while "4-|4-" fits AAA nowhere.
        Assert.Equal(expected, New ReadResultProcessor(1, Setting(type, steps.Split("|"c))).Exec())
        Assert.Equal(If(expected = "", READ_FAILED, Nothing), ErrorManager.GetError())
    End Sub

    <Fact>
    Public Sub CodesOfATypeWithoutSettingsAreRefused()
        Land("CODE128:AAA" & vbTab & "CODE128:BBB")
        ' Code 128 codes are refused by GS1-128 settings even though their lengths fit the steps.
        Assert.Equal("", New ReadResultProcessor(1, Setting(FullDetectionCodeType.Gs128, "1-", "1-")).Exec())
        Assert.Equal(READ_FAILED, ErrorManager.GetError())
    End Sub

#End Region

#Region " GS1 AI extraction "

    <Theory>
    <InlineData("0104912345678904 10LOT9", "10", "LOT9")>
    <InlineData("0104912345678904 10LOT9", "01", "04912345678904")>
    <InlineData("01049123456789041725033110ABC", "17", "250331")>
    <InlineData("01049123456789041725033110ABC", "10", "ABC")>
    <InlineData("0104912345678904@10ABC@3012", "30", "12")>
    <InlineData("10ABC 10XYZ", "10", "ABC")>
    <InlineData("9912345", "10", "")>
    <InlineData("10ABCDEFGHIJKLMNOPQRSTU", "10", "")>
    <InlineData("0104912", "01", "")>
    <InlineData("", "10", "")>
    Public Sub AiValueIsTakenFromTheRead(read As String, ai As String, expected As String)
        ' A space ends a variable-length AI such as 10, and "@" acts as a separator as well.
        ' Fixed-length AIs need no separator: 01 takes 14 digits and 17 takes 6. The first AI 10
        ' wins, and a value longer than AI 10's 20 characters or too short for AI 01 gives "".
        Assert.Equal(expected, AiUtility.GetAi(read, ai, CByte(&H20), CByte(0), CByte(&H20)))
    End Sub

    <Theory>
    <InlineData(OutputRangeType.Ai, ExclusionCharacters.Hyphen, "0104912345678904 10AB-12", "AB12")>
    <InlineData(OutputRangeType.Range, ExclusionCharacters.None, "0104912345678904", "0491")>
    <InlineData(OutputRangeType.None, ExclusionCharacters.Space, "01 02", "0102")>
    Public Sub RangeExtractionCutsAiOrBytes(type As OutputRangeType, exclusion As ExclusionCharacters, value As String, expected As String)
        ' Ai takes AI 10's value "AB-12" and drops the hyphen; Range keeps characters 3 to 6
        ' counted from 1, so "0104912345678904" gives "0491"; None keeps the whole value, minus
        ' spaces here.
        Assert.Equal(expected, StringUtility.GetRangeExtractedString(value, exclusion, type, 3, 6, "10"))
    End Sub

    <Fact>
    Public Sub ControlCharactersOfAReadBecomeFnc1()
        ' Both 0x1D and 0x7F become 0x40, the "@" that GetAi reads as a separator; an empty read
        ' gives Nothing.
        Assert.Equal(New Byte() {&H41, &H40, &H42, &H40}, StringUtility.ConvertControlCharacter(New Byte() {&H41, &H1D, &H42, &H7F}))
        Assert.Null(StringUtility.ConvertControlCharacter(New Byte() {}))
    End Sub

#End Region

#Region " Patterns and repeated digits "

    <Theory>
    <InlineData("A12", "A[0-9][0-9]", True)>
    <InlineData("A1", "A[0-9][0-9]", False)>
    <InlineData("10LOT", "10!", True)>
    <InlineData("LOT", "?O?", True)>
    <InlineData("AB", "A", False)>
    <InlineData("A", "[A-", False)>
    <InlineData("", "", False)>
    Public Sub RestrictionPatternsMatch(data As String, pattern As String, expected As Boolean)
        ' "?" matches one character and "!" the rest of the text; the unclosed "[A-" gives False
        ' instead of throwing, and an empty pattern matches nothing, not even "".
        Assert.Equal(expected, StringUtility.IsEqualWildString(data, pattern))
    End Sub

    <Theory>
    <InlineData("111", True)>
    <InlineData("1.11", True)>
    <InlineData("112", False)>
    <InlineData("7", False)>
    Public Sub RepeatedDigitsAreFound(number As String, expected As Boolean)
        ' The decimal point is ignored, so "1.11" counts as repeated digits, while a single digit
        ' does not.
        Assert.Equal(expected, StringUtility.ValidateNumericRepdigit(number))
    End Sub

#End Region

#Region " Dates "

    <Theory>
    <InlineData("20250228", DatePattern.YYYYMMDD, DateSeparator.None, "2025-02-28")>
    <InlineData("2025/02/28", DatePattern.YYYYMMDD, DateSeparator.Slash, "2025-02-28")>
    <InlineData("250228", DatePattern.YYMMDD, DateSeparator.None, "2025-02-28")>
    <InlineData("800101", DatePattern.YYMMDD, DateSeparator.None, "1980-01-01")>
    <InlineData("2025-02", DatePattern.YYYYMM, DateSeparator.Hyphen, "2025-02-01")>
    <InlineData("28.02.2025", DatePattern.DDMMYYYY, DateSeparator.Period, "2025-02-28")>
    <InlineData("02 28 25", DatePattern.MMDDYY, DateSeparator.Space, "2025-02-28")>
    <InlineData("20250230", DatePattern.YYYYMMDD, DateSeparator.None, Nothing)>
    <InlineData("2025/02/28", DatePattern.YYYYMMDD, DateSeparator.None, Nothing)>
    Public Sub DatesAreReadInTheirPattern(text As String, pattern As DatePattern, separator As DateSeparator, expected As String)
        Dim value As Date = DateUtility.ToDate(text, pattern, separator)
        ' ToDate reports failure through ErrorManager, so the date value is only checked when no
        ' error was left.
        Dim failure As String = ErrorManager.GetError()
        If expected Is Nothing Then
            Assert.Equal("日付への変換に失敗しました。", failure)
        Else
            Assert.Null(failure)
            Assert.Equal(expected, DateUtility.FormatCommonDate(value))
        End If
    End Sub

    ''' <summary>
    ''' Down and Up step a day and Right and Left a month. A day back from the first lands on the
    ''' previous month's last day, and a month step keeps the day unless the target month is
    ''' shorter. The first Enter raises no DataInput, since only one entered text is collected.
    ''' </summary>
    <Fact>
    Public Sub DateBoxStepsByArrowKeys()
        Using box As New BtInputDateBox With {.DateInputType = DateInputType.ArrowKey, .Text = "2025/01/31"}, form As Form = ShowOnForm(box)
            Dim entered As New List(Of String)
            AddHandler box.DataInput, Sub(sender, e) entered.Add(box.Text)
            Press(box, Keys.Enter)
            Press(box, Keys.Down)
            Assert.Equal("2025/02/01", box.Text)
            Press(box, Keys.Right)
            Assert.Equal("2025/03/01", box.Text)
            Press(box, Keys.Up)
            Assert.Equal("2025/02/28", box.Text)
            Press(box, Keys.Left)
            Assert.Equal("2025/01/28", box.Text)
            Press(box, Keys.Enter)
            Assert.Equal({"2025/01/28"}, entered)
            Assert.True(form.Controls("Next").Focused)
        End Using
    End Sub

    <Theory>
    <InlineData("20250315", "2025/03/15", True)>
    <InlineData("20250300", "2025/03/01", True)>
    <InlineData("20251315", Nothing, False)>
    Public Sub DateBoxTakesScannedDates(read As String, shown As String, entered As Boolean)
        ' A scanned day of 00 is read as the month's first day; a scan with an impossible month
        ' raises no DataInput, leaves the text as it was and keeps the focus.
        Using box As New BtInputDateBox With {.DateInputType = DateInputType.NumericKeypadAndRead}, form As Form = ShowOnForm(box)
            Dim before As String = box.Text
            Dim inputs As Integer = 0
            AddHandler box.DataInput, Sub(sender, e) inputs += 1
            If entered Then
                Scan(read, Function() inputs = 1)
                Assert.Equal(shown, box.Text)
                Assert.True(form.Controls("Next").Focused)
            Else
                ' Land is used because no DataInput ever comes to wait for; DoEvents then lets the
                ' box handle the read before the asserts.
                Land(read)
                Application.DoEvents()
                Assert.Equal(0, inputs)
                Assert.Equal(before, box.Text)
                Assert.True(box.Focused)
            End If
        End Using
    End Sub

#End Region

End Class
