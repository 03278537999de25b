Imports System.IO
Imports JobExample

''' <summary>
''' Checking jobs: collation, conditions, master check with its item list and receive
''' list, search view.
''' </summary>
Public Class CheckingTests
    Implements IDisposable

    ''' <summary>Message boxes answer with their default button unless a test answers them.</summary>
    Public Sub New()
        ' xUnit builds a new instance of this class for each test and disposes it afterwards, so
        ' the flag is on for the whole of every test; Answering turns it off only while its action
        ' runs.
        MessageUtility.DisableMessage = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Turned back off after each test, so code that runs once the tests are done shows its
        ' message boxes again.
        MessageUtility.DisableMessage = False
    End Sub

#Region " Collation "

    ''' <summary>
    ''' Builds a collation with a single item, at index 0. The comparison side always gets a default
    ''' RangeSettings; only the input side's range can be chosen, and Nothing gives it a default one
    ''' too. The judge defaults to Match.
    ''' </summary>
    Private Shared Function NewCollation(pattern As CollationPattern, comparison As ICollationTarget, input As ICollationTarget,
                                         Optional judge As JudgeKind = JudgeKind.Match,
                                         Optional inputRange As RangeSettings = Nothing) As BtCollationControl
        Dim collation As New BtCollationControl With {.Name = "Collation", .CollationPattern = pattern}
        ' The two-argument If returns inputRange unless it is Nothing.
        collation.AddItem(comparison, 0, input, New CollationConditionSetting(judge), ExclusionCharacters.None, ExclusionCharacters.None,
                          New RangeSettings(), If(inputRange, New RangeSettings()))
        Return collation
    End Function

    ''' <summary>
    ''' Each row gives the reference text, the entered text, the judge and the expected result. For
    ''' example "12" against "10" passes with Greater and fails with Less, and "ABC" with "B" passes
    ''' with Included.
    ''' </summary>
    <Theory>
    <InlineData("A-001", "A-001", JudgeKind.Match, True)>
    <InlineData("A-001", "A-002", JudgeKind.Match, False)>
    <InlineData("A-001", "A-002", JudgeKind.Mismatch, True)>
    <InlineData("12", "10", JudgeKind.Greater, True)>
    <InlineData("12", "10", JudgeKind.Less, False)>
    <InlineData("ABC", "B", JudgeKind.Included, True)>
    Public Sub OneToOneJudgesAndLogsOkOrNg(reference As String, entered As String, judge As JudgeKind, expected As Boolean)
        Using comparison As New BtTextBox With {.Text = reference}, input As New BtTextBox With {.Text = entered}
            Dim collation = NewCollation(CollationPattern.OneToOne, comparison, input, judge)
            collation.Initialize()
            ' The test expects the log value to read "NG" straight after Initialize, before any
            ' judgment, and to follow the result once Judge has run.
            Assert.Equal("NG", collation.GetLogData(0))
            Assert.Equal(expected, collation.Judge())
            Assert.Equal(If(expected, "OK", "NG"), collation.GetLogData(0))
        End Using
    End Sub

    <Fact>
    Public Sub InputRangeCutsTheEnteredCodeBeforeComparing()
        Using comparison As New BtTextBox With {.Text = "123"}, input As New BtTextBox With {.Text = "XX123YY"}
            ' The positions count from 1, so in "XX123YY" characters 3 to 5 are "123", which then
            ' equals the reference.
            Dim range As New RangeSettings() With {.RangeType = OutputRangeType.Range, .RangeStart = 3, .RangeEnd = 5}
            Assert.True(NewCollation(CollationPattern.OneToOne, comparison, input, , range).Judge())
        End Using
    End Sub

    <Fact>
    Public Sub CurrentDateAndTimeTargetsCompareWithTheClock()
        ' The date box uses the yyyy/MM/dd form that the current-date target is expected to match.
        ' Tomorrow's date must fail.
        Using dateBox As New BtTextBox With {.Text = Today.ToString("yyyy/MM/dd")}, timeBox As New BtTextBox With {.Text = "23:59:59"}
            Assert.True(NewCollation(CollationPattern.OneToOne, CurrentDateCollationTarget.GetInstance(), dateBox).Judge())
            dateBox.Text = Today.AddDays(1).ToString("yyyy/MM/dd")
            Assert.False(NewCollation(CollationPattern.OneToOne, CurrentDateCollationTarget.GetInstance(), dateBox).Judge())
            ' LessOrEqual: the clock is at or before the entered time; Less: strictly before.
            Assert.True(NewCollation(CollationPattern.OneToOne, CurrentTimeCollationTarget.GetInstance(), timeBox, JudgeKind.LessOrEqual).Judge())
            ' Under Less the clock would have to be strictly before 00:00, which no time of day
            ' is, so this fails whenever it runs.
            timeBox.Text = "00:00"
            Assert.False(NewCollation(CollationPattern.OneToOne, CurrentTimeCollationTarget.GetInstance(), timeBox, JudgeKind.Less).Judge())
        End Using
    End Sub

    <Fact>
    Public Sub OneToNCountsUpToItsLimit()
        Using comparison As New BtTextBox With {.Text = "P1"}, input As New BtTextBox With {.Text = "P1"}, countLabel As New BtLabel()
            Dim collation = NewCollation(CollationPattern.OneToN, comparison, input)
            ' A one-to-N collation with a limit of 2. The count label shows "0" only after
            ' Initialize, rises with each match, and goes back to "0" on Reset.
            collation.IsEnableCollationCount = True
            collation.CollationCount = 2
            collation.CollationCountLabel = countLabel
            collation.Initialize()
            Assert.Equal("0", countLabel.Text)
            Assert.True(collation.Judge())
            Assert.True(collation.Judge())
            Assert.Equal("2", countLabel.Text)
            input.Text = "P2"
            ' "P2" no longer matches "P1", so this judgment fails.
            Assert.False(collation.Judge())
            collation.Reset()
            Assert.Equal("0", countLabel.Text)
        End Using
    End Sub

    ''' <summary>N:N values entered in the comparison box, then matched by the input box.</summary>
    Private Shared Function NToN(inOrder As Boolean, reconcile As Boolean, ParamArray values As String()) As Tuple(Of BtCollationControl, BtTextBox, BtTextBox)
        ' The boxes are created here but owned by the caller, which disposes them. Each value is
        ' put in the comparison box and passed to EnterData, which registers it as a comparison
        ' value before the input box is judged.
        Dim comparison As New BtTextBox(), input As New BtTextBox()
        Dim collation = NewCollation(CollationPattern.NToN, comparison, input)
        collation.IsEnableCollationOrder = inOrder
        collation.IsEnableReconciliation = reconcile
        collation.Initialize()
        For Each value In values
            comparison.Text = value
            comparison.EnterData()
        Next
        Return Tuple.Create(collation, comparison, input)
    End Function

    ''' <summary>
    ''' A and B are registered. With neither flag set, any registered value matches every time
    ''' (B,A,B gives TTT). Reconciliation uses a value up once it matches, so the second B fails. In
    ''' order, the values must come as A then B: C after them fails, and B first fails while the A
    ''' after it passes.
    ''' </summary>
    <Theory>
    <InlineData(False, False, "B,A,B", "TTT")>
    <InlineData(False, True, "B,A,B", "TTF")>
    <InlineData(True, False, "A,B,C", "TTF")>
    <InlineData(True, False, "B,A", "FT")>
    <InlineData(True, True, "A,B,A", "TTF")>
    <InlineData(True, True, "B", "F")>
    Public Sub NToNMatchesInOrderOrNotAndReconciles(inOrder As Boolean, reconcile As Boolean, entries As String, expected As String)
        Dim t = NToN(inOrder, reconcile, "A", "B")
        Dim results As String = String.Empty
        For Each entry In entries.Split(","c)
            t.Item3.Text = entry
            results &= If(t.Item1.Judge(), "T", "F")
        Next
        Assert.Equal(expected, results)
        ' With reconciliation, each match removes one of the two comparison values. The row
        ' "B,A,B" / "TTF" leaves 2 - 2 = 0, and "B" / "F" leaves 2. Without reconciliation both
        ' values stay.
        Assert.Equal(If(reconcile, 2 - expected.Count(Function(c) c = "T"c), 2), t.Item2.GetAllCollationValues(0).Count)
        ' The boxes from NToN are not in a Using block, so the test disposes them here.
        t.Item2.Dispose()
        t.Item3.Dispose()
    End Sub

    <Fact>
    Public Sub CollationJobLogsOkAndNgAndMovesFocusAsTheCodeSays()
        Using form As New ExampleJobForm()
            Dim screen = form.Screens.OfType(Of CheckScreen)().Single()
            ' Connections are closed before the log file is deleted. The fresh log lets the query
            ' at the end see only this test's four judgments.
            DbAccess.CloseAll()
            File.Delete(screen.DataFormat.PathWindowsLogDataBase)
            form.Initialize()
            form.Show()
            ' The check screen is picked by its index among the form's screens. DoEvents then lets
            ' pending messages run, so the focus is settled before the first key.
            form.ShowJobScreen(form.Screens.IndexOf(screen))
            Application.DoEvents()
            ' Calls the box's KeyDown handler directly with Enter, as a real key press would. The
            ' DoEvents that follows lets any focus move made by the handler take effect before the
            ' assertions.
            Dim press = Sub(box As BtTextBox, text As String)
                            box.Focus()
                            box.Text = text
                            box.BaseTextBox_KeyDown(box, New KeyEventArgs(Keys.Enter))
                            Application.DoEvents()
                        End Sub
            ' Entering the reference moves focus to the input box.
            press(screen.RefBox, "A100")
            Assert.True(screen.InputBox.Focused)
            press(screen.InputBox, "A100")
            ' A match shows OK, counts 1, and clears the input box for the next code while keeping
            ' focus on it.
            Assert.Equal({"OK", "1"}, {screen.ResultLabel.Text, screen.CountLabel.Text})
            Assert.True(screen.InputBox.Focused)
            Assert.Equal("", screen.InputBox.Text)
            press(screen.InputBox, "A101")
            ' A mismatch shows NG but leaves the count at 1, so the count tracks matches only.
            Assert.Equal({"NG", "1"}, {screen.ResultLabel.Text, screen.CountLabel.Text})
            Assert.True(screen.InputBox.Focused)
            press(screen.InputBox, "A100")
            press(screen.InputBox, "A100")
            ' Two more matches bring the count to 3.
            Assert.Equal({"OK", "3"}, {screen.ResultLabel.Text, screen.CountLabel.Text})
            ' The third of three leaves the collation: focus goes on.
            Assert.False(screen.InputBox.Focused)
            ' Reads field2 (the entered code) and field3 (the result) of the log. The expected
            ' array holds every judgment in entry order, mismatch included.
            Dim log = DbAccess.SelectValues(screen.DataFormat.PathWindowsLogDataBase, screen.DataFormat.TableName, New List(Of String) From {"field2", "field3"}, New List(Of FieldValuePair))
            Assert.Equal({"A100 OK", "A101 NG", "A100 OK", "A100 OK"}, log.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString() & " " & r(1).ToString()).ToArray())
        End Using
    End Sub

#End Region

#Region " Conditions "

    <Fact>
    Public Sub ConditionsAllAndAnyOverControlsDatesTimesAndStrings()
        Using box As New BtTextBox With {.Text = "15"}, check As New BtCheckBox With {.Checked = True}
            ' Under All, every condition must hold. The first argument is the value being judged
            ' and the second the value it is compared with, changed by the operation; the date row
            ' shows this, since 2024/02/28 plus one day is 2024/02/29 (a leap year), and
            ' 2024/03/01 is after it.
            Dim all As New ComparisonManager(ConditionsEvaluation.All)
            all.AddCondition(box, "10", 0, JudgeKind.Less, OperationKind.Addition, OperationUnit.Day, 3)   ' 15 > 10 + 3
            all.AddCondition(check, "1", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            all.AddCondition(New Date(2024, 3, 1), "2024/02/28", 0, JudgeKind.Less, OperationKind.Addition, OperationUnit.Day, 1)
            ' The test expects "10:30" to equal 10:30:59 even though the seconds differ.
            all.AddCondition("10:30", New TimeSpan(10, 30, 59), 0, JudgeKind.Equal, OperationKind.None, OperationUnit.Day, 0)
            Assert.True(all.DoJudge())
            ' With the box unchecked, a condition comparing it with "1" can't hold, so All fails.
            check.Checked = False
            all.AddCondition(check, "1", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            Assert.False(all.DoJudge())

            Dim any As New ComparisonManager(ConditionsEvaluation.Any)
            ' Any with no conditions yet is False.
            Assert.False(any.DoJudge())
            ' An impossible date ("2024/13/40") and a plain Object are each expected to judge
            ' False without an exception, so Any is still False until the unchecked box matches
            ' "0".
            any.AddCondition("2024/13/40", Today, 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            any.AddCondition(New Object(), "x", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            Assert.False(any.DoJudge())
            any.AddCondition(check, "0", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            Assert.True(any.DoJudge())
        End Using
    End Sub

    <Fact>
    Public Sub ConditionItemsJudgeAsTheirKind()
        ' An invalid item never passes. For the string item, 4 + 1 = 5 meets GreaterOrEqual with
        ' 5. Equal text "abc" and "abc" is expected to fail.
        Assert.False(New ComparisonInvalidItem().DoJudgement())
        Assert.True(New ComparisonStringItem(JudgeKind.GreaterOrEqual, "5", "4", OperationKind.Addition, 1).DoJudgement())
        Assert.False(New ComparisonStringItem(JudgeKind.Equal, "abc", "abc", OperationKind.None, 0).DoJudgement())
        ' With YYYYMM on the first date, only year and month count, so the 9th and the 1st of
        ' March 2024 are equal. With YYYYMMDD on both, they differ.
        Assert.True(New ComparisonDateItem(JudgeKind.Equal, New Date(2024, 3, 9), DatePattern.YYYYMM, New Date(2024, 3, 1), DatePattern.YYYYMMDD, OperationKind.None, OperationUnit.Day, 0).DoJudgement())
        Assert.False(New ComparisonDateItem(JudgeKind.Equal, New Date(2024, 3, 9), DatePattern.YYYYMMDD, New Date(2024, 3, 1), DatePattern.YYYYMMDD, OperationKind.None, OperationUnit.Day, 0).DoJudgement())
        ' With True as the last argument, the one-second gap makes 9:00:01 and 9:00:00 unequal.
        ' With False they are equal.
        Assert.False(New ComparisonTimeItem(JudgeKind.Equal, New TimeSpan(9, 0, 1), New TimeSpan(9, 0, 0), True).DoJudgement())
        Assert.True(New ComparisonTimeItem(JudgeKind.Equal, New TimeSpan(9, 0, 1), New TimeSpan(9, 0, 0), False).DoJudgement())
    End Sub

#End Region

#Region " Master check "

    ''' <summary>
    ''' The folder that MakeMaster writes master files into. Tests give master names without it.
    ''' </summary>
    Private Const DRIVE1 As String = "\FlashDisk\BT_FILES\drv1\"

    ''' <summary>
    ''' A fresh log database and master file on drive 1; the master's pkdat is made by
    ''' BtMasterCheckUtility, then filled with rows of voucher, item keys, ordered, processed.
    ''' </summary>
    Friend Shared Sub MakeMaster(format As BtDataFormatControl, masterName As String, ParamArray rows As String())
        ' The master's row values go by position: voucher, then item keys 1 to 4, then ordered and
        ' processed. A row with one value more also fills the next field, which the remaining
        ' arithmetic below treats as the sent count.
        Dim master As String = DRIVE1 & masterName
        DbAccess.CloseAll()
        File.Delete(format.PathWindowsLogDataBase)
        File.Delete(master)
        ' Any earlier error is read and dropped, so the Null check at the end concerns only these
        ' steps.
        ErrorManager.GetError()
        ' OpenDatabase creates the master with its pkdat table. Connections are then closed so the
        ' inserts below start on closed files.
        Assert.True(BtMasterCheckUtility.OpenDatabase(format.PathWindowsLogDataBase, master))
        DbAccess.CloseAll()
        Dim fields = BtMasterCheckUtility.GetMasterFileFieldsInformation()
        For Each row In rows
            Dim values = row.Split(","c)
            Dim pairs As New List(Of FieldValuePair)
            For i As Integer = 0 To fields.Length - 1
                ' Empty values stay empty. Only fields beyond the end of the row get "0":
                ' "V1,4901,,,,3,0" fills seven fields, and any more are set to "0".
                pairs.Add(New FieldValuePair(fields(i).Field, If(i < values.Length, values(i), "0")))
            Next
            DbAccess.InsertRecord(master, "pkdat", pairs)
        Next
        DbAccess.CloseAll()
        Assert.Null(ErrorManager.GetError())
    End Sub

    ''' <summary>The example's job form with the master check's master made, shown, messages off.</summary>
    Private Shared Function ShowMasterCheck(ParamArray rows As String()) As ExampleJobForm
        Dim form As New ExampleJobForm()
        ' The master is written before Initialize and Show, so the form starts over this test's
        ' rows.
        MakeMaster(form.Screens.OfType(Of MasterCheckScreen)().Single().DataFormat, "check.pkdat", rows)
        form.Initialize()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Enter(box As BtTextBox, text As String) As Boolean
        box.Text = text
        ' AndAlso runs EnterData only when the box accepts its text. False means either step
        ' refused.
        Return box.CheckAndFixDisplayText() AndAlso box.EnterData()
    End Function

    <Fact>
    Public Sub MasterCheckJobCountsDownEachVoucherItem()
        ' V1 holds 4901 (3 ordered, none processed) and 4902 (2 ordered, 1 processed). V2 holds
        ' 4901 with 9 ordered.
        Using form = ShowMasterCheck("V1,4901,,,,3,0", "V1,4902,,,,2,1", "V2,4901,,,,9,0")
            Dim screen = form.Screens.OfType(Of MasterCheckScreen)().Single()
            ' Progress reads done/total items of the current voucher: "0/0" before one is entered.
            Assert.Equal("0/0", screen.ProgressLabel.Text)
            ' V9 is not in the master, so the box refuses it.
            Assert.False(Enter(screen.VoucherBox, "V9"))
            Assert.True(Enter(screen.VoucherBox, "V1"))
            Assert.Equal("0/2", screen.ProgressLabel.Text)
            Assert.True(Enter(screen.ItemBox, "4902"))
            ' 4902 has 2 - 1 = 1 left, so entering a quantity of 1 completes it and progress
            ' becomes 1/2.
            Assert.Equal("1", screen.RemainingLabel.Text)
            Assert.True(Enter(screen.QuantityBox, "1"))
            Assert.Equal("1/2", screen.ProgressLabel.Text)
            ' A completed item is refused, as is a code that the master lacks.
            Assert.False(Enter(screen.ItemBox, "4902"))
            Assert.False(Enter(screen.ItemBox, "4999"))
            Assert.True(Enter(screen.ItemBox, "4901"))
            Assert.Equal("3", screen.RemainingLabel.Text)
            ' 2 of 4901's 3 are entered, so looking it up again shows 3 - 2 = 1.
            Assert.True(Enter(screen.QuantityBox, "2"))
            Assert.True(Enter(screen.ItemBox, "4901"))
            Assert.Equal("1", screen.RemainingLabel.Text)
            ' Each entered quantity wrote one log row: two in all.
            Assert.Equal(2, DbAccess.SelectCount(screen.DataFormat.PathWindowsLogDataBase, screen.DataFormat.TableName, New List(Of FieldValuePair), False, FilteringMatchType.ExactMatch))
            ' Resetting the voucher takes both scans out of its progress.
            screen.MasterCheck.ResetCurrentVoucherData()
            Assert.Equal("0/2", screen.ProgressLabel.Text)
        End Using
    End Sub

    ''' <summary>A master check over its own boxes (keys 1 to 4, voucher optional) and a fresh master.</summary>
    Private Class MasterCheckJob
        Implements IDisposable
        ''' <summary>
        ''' Each key gets a log column. Its number is Format.Count read before the item is added,
        ''' which is the index the item takes. With a voucher and two keys: voucher 0, Key0 1, Key1
        ''' 2, quantity 3.
        ''' </summary>
        Public ReadOnly Format As New BtDataFormatControl("CheckRules", "checkrules.csv", False, 0, 0)
        Public ReadOnly Control As New BtMasterCheckControl()
        Public ReadOnly Voucher As BtTextBox
        Public ReadOnly Keys As New List(Of BtTextBox)
        Public ReadOnly Quantity As New BtTextBox With {.InputMode = InputMode.KeyNumeric}
        Public ReadOnly Remaining As New BtLabel()
        Public ReadOnly Progress As New BtLabel()
        Public ReadOnly Events As New List(Of String)

        ''' <param name="keyTabIndexes">TabIndex of each item key box, in slot order.</param>
        Public Sub New(withVoucher As Boolean, keyTabIndexes As Integer(), ParamArray rows As String())
            If withVoucher Then
                Voucher = New BtTextBox With {.TabIndex = 0}
                Format.AddLogItem(New LogItemScreenData("作業No.", "Job", "Screen", Voucher, False, False, 0))
                Control.InputVoucher = Voucher
                Control.LogVoucherColumnNumber = 0
            End If
            Control.ItemKeysCount = keyTabIndexes.Length
            For i As Integer = 0 To keyTabIndexes.Length - 1
                Dim box As New BtTextBox With {.TabIndex = keyTabIndexes(i)}
                Keys.Add(box)
                ' The control's default indexer takes the box for key slot i.
                Control(i) = box
                Control.LogItemKeysColumnNumbers(i) = Format.Count
                Format.AddLogItem(New LogItemScreenData("Key" & i, "Job", "Screen", box, False, False, 0))
            Next
            Control.InputQuantityTool = Quantity
            Control.LogQuantityColumnNumber = Format.Count
            Format.AddLogItem(New LogItemScreenData("数量", "Job", "Screen", Quantity, False, False, 0))
            Control.MasterFileName = "checkrules.pkdat"
            Control.RemainingLabelSettings = Remaining
            Control.ProcessedItemLabelSettings = Progress
            Control.SetLogFormat(Format)
            ' Events records the refusal events in the order they fire, for the tests to compare.
            AddHandler Control.NotExistVoucherInputed, Sub(s, e) Events.Add("voucher")
            AddHandler Control.NotExistItemInputed, Sub(s, e) Events.Add("item")
            AddHandler Control.InvalidSequenceInputed, Sub(s, e) Events.Add("sequence")
            ' The master is made once the log format holds every item. OnFormShown then loads the
            ' items: with no voucher, the rows in SequenceAndReconciliationRefuseItems show 1/3 at
            ' once, because A's 0 ordered counts as done.
            MakeMaster(Format, "checkrules.pkdat", rows)
            Format.CreateLogFormatInfo()
            Control.OnFormShown()
        End Sub

        ''' <summary>Enters the item keys (the last one fires the lookup), then the quantity is written.</summary>
        Public Function Scan(quantityText As String, ParamArray keyTexts As String()) As Boolean
            For i As Integer = 0 To keyTexts.Length - 1
                ' A refused key fails the scan only if it is the last one, which fires the lookup.
                ' Refusals of earlier keys are ignored.
                If Not Enter(Keys(i), keyTexts(i)) AndAlso i = keyTexts.Length - 1 Then Return False
            Next
            ' With no quantity, only the lookup runs. The remaining label then shows the item's
            ' count.
            If quantityText Is Nothing Then Return True
            Quantity.Text = quantityText
            ' The log row is written only when all keys check out. UpdateLogData runs only after a
            ' successful write.
            If Not Control.CheckInputAllKeys() OrElse Not Format.WriteJobData().IsSuccess Then Return False
            Control.UpdateLogData()
            Return True
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Closes the connections first, so the next test can delete the database files.
            DbAccess.CloseAll()
            For Each box In Keys
                box.Dispose()
            Next
            If Voucher IsNot Nothing Then Voucher.Dispose()
            Quantity.Dispose()
            Remaining.Dispose()
            Progress.Dispose()
        End Sub
    End Class

    <Fact>
    Public Sub RemainingIsOrderedLessProcessedSentAndLogged()
        ' A has 10 ordered, 2 processed and 3 sent, leaving 5. Scans of 1 and 3 log 4, so 1
        ' remains.
        Using job As New MasterCheckJob(True, {1}, "V1,A,,,,10,2,3", "V1,B,,,,1,0,0")
            Assert.True(Enter(job.Voucher, "V1"))
            Assert.Equal("0/2", job.Progress.Text)
            Assert.True(job.Scan("1", "A"))
            Assert.True(job.Scan("3", "A"))
            Assert.True(job.Scan(Nothing, "A"))
            Assert.Equal("1", job.Remaining.Text)
            Assert.Equal(1, job.Control.CurrentItemRemaining)
            ' The log sent: its quantities go to the master's sent count, the log rows go away.
            job.Control.RefrectSentNum()
            DbAccess.DeleteRecord(job.Format.PathWindowsLogDataBase, job.Format.TableName, New List(Of FieldValuePair))
            job.Control.UpdateLogData()
            Assert.Equal("1", job.Remaining.Text)
            ' The last unit completes A, leaving only B (1 ordered) incomplete.
            Assert.True(job.Scan("1", "A"))
            Assert.Equal("1/2", job.Progress.Text)
            Assert.Equal(1, job.Control.IncompleteItemsCount)
        End Using
    End Sub

    <Fact>
    Public Sub SequenceAndReconciliationRefuseItems()
        ' A has 0 ordered and so is done from the start. Under sequence, C before B raises
        ' "sequence". The done A and the unknown X each raise "item".
        Using job As New MasterCheckJob(False, {1}, ",A,,,,0,0", ",B,,,,2,0", ",C,,,,1,0")
            job.Control.IsSequence = True
            job.Control.IsEnableReconciliation = True
            Assert.Equal("1/3", job.Progress.Text)
            Assert.False(job.Scan(Nothing, "C"))
            Assert.False(job.Scan(Nothing, "A"))
            Assert.False(job.Scan(Nothing, "X"))
            Assert.Equal({"sequence", "item", "item"}, job.Events)
            Assert.True(job.Scan("2", "B"))
            Assert.True(job.Scan("1", "C"))
            Assert.Equal("3/3", job.Progress.Text)
            Assert.False(job.Control.ExistIncompleteData())
        End Using
    End Sub

    <Fact>
    Public Sub CodesEqualToColumnNamesAreValues()
        ' "field2" is a column name of the master, yet used as a voucher and as an item code it
        ' must be read as data: voucher field2 has A (2 ordered), and voucher X has item field2 (1
        ' ordered).
        Using job As New MasterCheckJob(True, {1}, "field2,A,,,,2,0", "X,field2,,,,1,0")
            Assert.True(Enter(job.Voucher, "field2"))
            Assert.Equal("0/1", job.Progress.Text)
            Assert.True(job.Scan("1", "A"))
            Assert.True(Enter(job.Voucher, "X"))
            Assert.True(job.Scan("1", "field2"))
            Assert.Equal("1/1", job.Progress.Text)
            ' Resetting voucher X undoes its completed item. Voucher field2 keeps its logged 1 of
            ' A, so 2 - 1 = 1 remains.
            job.Control.ResetCurrentVoucherData()
            Assert.Equal("0/1", job.Progress.Text)
            Assert.True(Enter(job.Voucher, "field2"))
            Assert.Equal(1, job.Control.IncompleteItemsCount)
            Assert.True(job.Scan(Nothing, "A"))
            Assert.Equal("1", job.Remaining.Text)
        End Using
    End Sub

    <Fact>
    Public Sub LastItemKeyByTabIndexLooksUpAndItemListKeepsItsColumns()
        ' Slot 1 comes first on the screen, so slot 0 is the last key entered.
        Using job As New MasterCheckJob(True, {5, 3}, "V1,A,a1,,,4,0", "V1,A,a2,,,2,0"),
              list As New ItemListScreen()
            Assert.True(Enter(job.Voucher, "V1"))
            ' Slot 1 (TabIndex 3) comes before slot 0 (TabIndex 5), so the entry in slot 0 does
            ' the lookup of A with a2, whose 2 remain.
            Assert.True(Enter(job.Keys(1), "a2"))
            Assert.True(Enter(job.Keys(0), "A"))
            Assert.Equal("2", job.Remaining.Text)
            ' Code B with a2 is not in the master, so the item event fires and the box refuses it.
            Assert.False(Enter(job.Keys(0), "B"))
            Assert.Equal({"item"}, job.Events)
            job.Keys(0).Text = "A"
            ' Scan enters only slot 0. Slot 1 still holds a2, so the quantity of 1 goes to A with
            ' a2.
            Assert.True(job.Scan("1", "A"))
            list.SetMasterCheckInfo(job.Format, job.Control)
            list.SetCurrentItemList("V1")
            Dim rows = list.ItemTable.OriginalDataSource.Rows
            Assert.Equal(2, rows.Count)
            ' Each list row holds the voucher, four keys, ordered and remaining: a1 has 4 of 4
            ' left, and a2 has 2 - 1 = 1.
            Assert.Equal({"V1", "A", "a1", "", "", "4", "4"}, rows(0).ItemArray.Select(Function(v) v.ToString()).ToArray())
            Assert.Equal({"V1", "A", "a2", "", "", "2", "1"}, rows(1).ItemArray.Select(Function(v) v.ToString()).ToArray())
            Assert.Equal("0/2", list.ItemProgressLabel.Text)
            Assert.Equal("0/1", list.VoucherProgressLabel.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Runs action with messages on, answering each modal message box with the given result;
    ''' returns how many were shown.
    ''' </summary>
    Private Shared Function Answering(result As DialogResult, action As Action) As Integer
        Dim shown As Integer = 0
        MessageUtility.DisableMessage = False
        Try
            ' The Forms timer ticks on this thread's message loop, and a modal message box runs
            ' its own loop, so ticks fire while the box is open. Setting DialogResult closes the
            ' box.
            Using timer As New Timer With {.Interval = 100}
                AddHandler timer.Tick, Sub(s, e)
                                           ' ToList takes a copy, because closing a box changes
                                           ' Application.OpenForms during the loop.
                                           For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                               shown += 1
                                               box.DialogResult = result
                                           Next
                                       End Sub
                timer.Start()
                action()
            End Using
        Finally
            ' Finally puts the flag back even when the action throws. Leaving the Using block
            ' disposes the timer, which stops it.
            MessageUtility.DisableMessage = True
        End Try
        Return shown
    End Function

    <Fact>
    Public Sub RestartQuestionKeepsOrClearsHalfwayItems()
        Using job As New MasterCheckJob(True, {1}, "V1,A,,,,3,0", "V1,B,,,,2,0")
            job.Control.RestartMode = RestartMode.ClearItem
            job.Control.RestartOperationsMessage = "前回の続きから入力しますか？"
            ' Before anything is entered, there is nothing halfway and ConfirmRestart returns
            ' True.
            Assert.True(job.Control.ConfirmRestart())
            Assert.True(Enter(job.Voucher, "V1"))
            ' B is completed (2 of 2) and A is left halfway (1 of 3).
            Assert.True(job.Scan("2", "B"))
            Assert.True(job.Scan("1", "A"))
            Assert.True(job.Control.ExistHalfwayItem())
            Dim kept As Boolean
            ' Yes keeps the halfway rows. No returns False and, under ClearItem, clears them. Each
            ' call shows exactly one box.
            Assert.Equal(1, Answering(DialogResult.Yes, Sub() kept = job.Control.ConfirmRestart()))
            Assert.True(kept)
            Assert.Equal(1, Answering(DialogResult.No, Sub() kept = job.Control.ConfirmRestart()))
            Assert.False(kept)
            Assert.False(job.Control.ExistHalfwayItem())
            ' Only the halfway item's rows went: B stays done.
            Assert.True(Enter(job.Voucher, "V1"))
            Assert.Equal("1/2", job.Progress.Text)
            Assert.True(job.Scan(Nothing, "A"))
            Assert.Equal("3", job.Remaining.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ReceiveListTakesThirtyVouchersAndClears()
        Using screen As New ReceiveListScreen()
            For i As Integer = 1 To 30
                ' Fills the list with V1 to V30, its limit.
                Assert.True(Enter(screen.VoucherBox, "V" & i))
            Next
            ' Entering V30 again is accepted but adds no row.
            Assert.True(Enter(screen.VoucherBox, "V30"))
            Assert.Equal(30, screen.VoucherTable.OriginalDataSource.Rows.Count)
            ' The 31st voucher brings up one message and is refused, and the list keeps its 30
            ' rows.
            Assert.Equal(1, Answering(DialogResult.OK, Sub() Enter(screen.VoucherBox, "V31")))
            Assert.Equal(30, screen.VoucherTable.OriginalDataSource.Rows.Count)
            Assert.Equal("V30", screen.VoucherTable.OriginalDataSource.Rows(0)(0))
            ' Clearing the list makes room again, so V31 is now taken.
            screen.ClearListButton.PerformClick()
            Assert.Equal(0, screen.VoucherTable.OriginalDataSource.Rows.Count)
            Assert.True(Enter(screen.VoucherBox, "V31"))
            Assert.Equal(1, screen.VoucherTable.OriginalDataSource.Rows.Count)
        End Using
    End Sub

#End Region

#Region " Search view "

    <Fact>
    Public Sub SearchViewShowsFoundValuesOrSaysNotFound()
        Dim master As String = DRIVE1 & "searchtest.db"
        DbAccess.CloseAll()
        File.Delete(master)
        ' field3 is an integer column, yet the empty price of 4902 is expected to show as empty
        ' text.
        DbAccess.CreateTable(master, "htdat", {New FieldTypePair("field1", "text"), New FieldTypePair("field2", "text"), New FieldTypePair("field3", "integer")})
        DbAccess.InsertRecord(master, "htdat", {New FieldValuePair("field1", "4901"), New FieldValuePair("field2", "ボールペン"), New FieldValuePair("field3", "120")})
        DbAccess.InsertRecord(master, "htdat", {New FieldValuePair("field1", "4902"), New FieldValuePair("field2", "ノート"), New FieldValuePair("field3", "")})
        DbAccess.CloseAll()
        Assert.Null(ErrorManager.GetError())
        Using screen As New SearchScreen()
            screen.MasterSearch.MasterDataName = "searchtest.db"
            Assert.True(Enter(screen.CodeBox, "4901"))
            Assert.Equal({"ボールペン", "120"}, {screen.NameLabel.Text, screen.PriceLabel.Text})
            Assert.True(Enter(screen.CodeBox, "4902"))
            Assert.Equal({"ノート", ""}, {screen.NameLabel.Text, screen.PriceLabel.Text})
            ' An unknown code is refused and both labels are cleared.
            Assert.False(Enter(screen.CodeBox, "4999"))
            Assert.Equal({"", ""}, {screen.NameLabel.Text, screen.PriceLabel.Text})
            ' Executing with 4999 still in the box leaves the not-found message as the error.
            screen.MasterSearch.Execute()
            Assert.Equal("一致するデータが見つかりませんでした。", ErrorManager.GetError())
            ' Closes the master before the screen is disposed.
            screen.MasterSearch.CloseMasterData()
        End Using
    End Sub

    <Fact>
    Public Sub ExtractSplitsTheInputByRangeAndAi()
        Using screen As New SearchScreen()
            ' The maker is characters 4 to 10 ("4901234"). The product follows GS1 AI 01 (14
            ' digits: 04901234567894), and the lot follows AI 10 ("LOT42").
            Assert.True(Enter(screen.LabelCodeBox, "010490123456789410LOT42"))
            Assert.Equal({"4901234", "04901234567894", "LOT42"}, {screen.MakerLabel.Text, screen.ProductLabel.Text, screen.LotLabel.Text})
            ' A code without the AI leaves that part empty.
            Assert.True(Enter(screen.LabelCodeBox, "4900000000000"))
            ' Characters 4 to 10 of "4900000000000" are "0000000". The code does not begin with AI
            ' 01, so product and lot stay empty.
            Assert.Equal({"0000000", "", ""}, {screen.MakerLabel.Text, screen.ProductLabel.Text, screen.LotLabel.Text})
            screen.LabelCodeBox.Text = String.Empty
            ' With the box empty, Execute reports the enter-data message and clears all three
            ' labels.
            screen.Extract.Execute()
            Assert.Equal("データを入力してください。", ErrorManager.GetError())
            Assert.Equal({"", "", ""}, {screen.MakerLabel.Text, screen.ProductLabel.Text, screen.LotLabel.Text})
            ' Too short for the range and the AI: each part is empty, with no message.
            Assert.True(Enter(screen.LabelCodeBox, "010"))
            Assert.Equal({"", "", ""}, {screen.MakerLabel.Text, screen.ProductLabel.Text, screen.LotLabel.Text})
        End Using
    End Sub

#End Region

End Class
