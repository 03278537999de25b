Imports System.IO
Imports JobExample

''' <summary>
''' Checking jobs (PLAN L7-L9): collation, conditions, master check with its item list and receive
''' list, search view.
''' </summary>
Public Class CheckingTests

#Region " Collation "

    Private Shared Function NewCollation(pattern As CollationPattern, comparison As ICollationTarget, input As ICollationTarget,
                                         Optional judge As JudgeKind = JudgeKind.Match,
                                         Optional inputRange As RangeSettings = Nothing) As BtCollationControl
        Dim collation As New BtCollationControl With {.Name = "Collation", .CollationPattern = pattern}
        collation.AddItem(comparison, 0, input, New CollationConditionSetting(judge), ExclusionCharacters.None, ExclusionCharacters.None,
                          New RangeSettings(), If(inputRange, New RangeSettings()))
        Return collation
    End Function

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
            Assert.Equal("NG", collation.GetLogData(0))
            Assert.Equal(expected, collation.Judge())
            Assert.Equal(If(expected, "OK", "NG"), collation.GetLogData(0))
        End Using
    End Sub

    <Fact>
    Public Sub InputRangeCutsTheEnteredCodeBeforeComparing()
        Using comparison As New BtTextBox With {.Text = "123"}, input As New BtTextBox With {.Text = "XX123YY"}
            Dim range As New RangeSettings() With {.RangeType = OutputRangeType.Range, .RangeStart = 3, .RangeEnd = 5}
            Assert.True(NewCollation(CollationPattern.OneToOne, comparison, input, , range).Judge())
        End Using
    End Sub

    <Fact>
    Public Sub CurrentDateAndTimeTargetsCompareWithTheClock()
        Using dateBox As New BtTextBox With {.Text = Date.Today.ToString("yyyy/MM/dd")}, timeBox As New BtTextBox With {.Text = Date.Now.AddHours(1).ToString("HH:mm")}
            Assert.True(NewCollation(CollationPattern.OneToOne, CurrentDateCollationTarget.GetInstance(), dateBox).Judge())
            dateBox.Text = Date.Today.AddDays(1).ToString("yyyy/MM/dd")
            Assert.False(NewCollation(CollationPattern.OneToOne, CurrentDateCollationTarget.GetInstance(), dateBox).Judge())
            ' Less: the entered time is later than the clock.
            Assert.True(NewCollation(CollationPattern.OneToOne, CurrentTimeCollationTarget.GetInstance(), timeBox, JudgeKind.Less).Judge() OrElse Date.Now.Hour = 23)
        End Using
    End Sub

    <Fact>
    Public Sub OneToNCountsUpToItsLimit()
        Using comparison As New BtTextBox With {.Text = "P1"}, input As New BtTextBox With {.Text = "P1"}, countLabel As New BtLabel()
            Dim collation = NewCollation(CollationPattern.OneToN, comparison, input)
            collation.IsEnableCollationCount = True
            collation.CollationCount = 2
            collation.CollationCountLabel = countLabel
            collation.Initialize()
            Assert.Equal("0", countLabel.Text)
            Assert.True(collation.Judge())
            Assert.True(collation.Judge())
            Assert.Equal("2", countLabel.Text)
            input.Text = "P2"
            Assert.False(collation.Judge())
            collation.Reset()
            Assert.Equal("0", countLabel.Text)
        End Using
    End Sub

    ''' <summary>N:N values entered in the comparison box, then matched by the input box.</summary>
    Private Shared Function NToN(inOrder As Boolean, reconcile As Boolean, ParamArray values As String()) As Tuple(Of BtCollationControl, BtTextBox, BtTextBox)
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
        Assert.Equal(If(reconcile, 2 - expected.Count(Function(c) c = "T"c), 2), t.Item2.GetAllCollationValues(0).Count)
        t.Item2.Dispose()
        t.Item3.Dispose()
    End Sub

#End Region

#Region " Conditions "

    <Fact>
    Public Sub ConditionsAllAndAnyOverControlsDatesTimesAndStrings()
        Using box As New BtTextBox With {.Text = "15"}, check As New BtCheckBox With {.Checked = True}
            Dim all As New ComparisonManager(ConditionsEvaluation.All)
            all.AddCondition(box, "10", 0, JudgeKind.Less, OperationKind.Addition, OperationUnit.Day, 3)   ' 15 > 10 + 3
            all.AddCondition(check, "1", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            all.AddCondition(New Date(2024, 3, 1), "2024/02/28", 0, JudgeKind.Less, OperationKind.Addition, OperationUnit.Day, 1)
            all.AddCondition("10:30", New TimeSpan(10, 30, 59), 0, JudgeKind.Equal, OperationKind.None, OperationUnit.Day, 0)
            Assert.True(all.DoJudge())
            check.Checked = False
            all.AddCondition(check, "1", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            Assert.False(all.DoJudge())

            Dim any As New ComparisonManager(ConditionsEvaluation.Any)
            Assert.False(any.DoJudge())
            any.AddCondition("2024/13/40", Date.Today, 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            any.AddCondition(New Object(), "x", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            Assert.False(any.DoJudge())
            any.AddCondition(check, "0", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
            Assert.True(any.DoJudge())
        End Using
    End Sub

    <Fact>
    Public Sub ConditionItemsJudgeAsTheirKind()
        Assert.False(New ComparisonInvalidItem().DoJudgement())
        Assert.True(New ComparisonStringItem(JudgeKind.GreaterOrEqual, "5", "4", OperationKind.Addition, 1).DoJudgement())
        Assert.False(New ComparisonStringItem(JudgeKind.Equal, "abc", "abc", OperationKind.None, 0).DoJudgement())
        Assert.True(New ComparisonDateItem(JudgeKind.Equal, New Date(2024, 3, 9), DatePattern.YYYYMM, New Date(2024, 3, 1), DatePattern.YYYYMMDD, OperationKind.None, OperationUnit.Day, 0).DoJudgement())
        Assert.False(New ComparisonDateItem(JudgeKind.Equal, New Date(2024, 3, 9), DatePattern.YYYYMMDD, New Date(2024, 3, 1), DatePattern.YYYYMMDD, OperationKind.None, OperationUnit.Day, 0).DoJudgement())
        Assert.False(New ComparisonTimeItem(JudgeKind.Equal, New TimeSpan(9, 0, 1), New TimeSpan(9, 0, 0), True).DoJudgement())
        Assert.True(New ComparisonTimeItem(JudgeKind.Equal, New TimeSpan(9, 0, 1), New TimeSpan(9, 0, 0), False).DoJudgement())
    End Sub

#End Region

#Region " Master check "

    Private Const DRIVE1 As String = "\FlashDisk\BT_FILES\drv1\"

    ''' <summary>
    ''' A fresh log database and master file on drive 1; the master's pkdat is made by
    ''' BtMasterCheckUtility, then filled with rows of voucher, item keys, ordered, processed.
    ''' </summary>
    Friend Shared Sub MakeMaster(format As BtDataFormatControl, masterName As String, ParamArray rows As String())
        Dim master As String = DRIVE1 & masterName
        DbAccess.CloseAll()
        File.Delete(format.PathWindowsLogDataBase)
        File.Delete(master)
        ErrorManager.GetError()
        Assert.True(BtMasterCheckUtility.OpenDatabase(format.PathWindowsLogDataBase, master))
        DbAccess.CloseAll()
        Dim fields = BtMasterCheckUtility.GetMasterFileFieldsInformation()
        For Each row In rows
            Dim values = row.Split(","c)
            Dim pairs As New List(Of FieldValuePair)
            For i As Integer = 0 To fields.Length - 1
                pairs.Add(New FieldValuePair(fields(i).Field, If(i < values.Length, values(i), "0")))
            Next
            DbAccess.InsertRecord(master, "pkdat", pairs)
        Next
        DbAccess.CloseAll()
        Assert.Null(ErrorManager.GetError())
    End Sub

    ''' <summary>The example's job form with the master check's master made, shown, messages off.</summary>
    Private Shared Function ShowMasterCheck(ParamArray rows As String()) As ExampleJobForm
        MessageUtility.DisableMessage = True
        Dim form As New ExampleJobForm()
        MakeMaster(form.Screens.OfType(Of MasterCheckScreen)().Single().DataFormat, "check.pkdat", rows)
        form.Initialize()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Enter(box As BtTextBox, text As String) As Boolean
        box.Text = text
        Return box.CheckAndFixDisplayText() AndAlso box.EnterData()
    End Function

    <Fact>
    Public Sub MasterCheckJobCountsDownEachVoucherItem()
        Using form = ShowMasterCheck("V1,4901,,,,3,0", "V1,4902,,,,2,1", "V2,4901,,,,9,0")
            Dim screen = form.Screens.OfType(Of MasterCheckScreen)().Single()
            Assert.Equal("0/0", screen.ProgressLabel.Text)
            Assert.False(Enter(screen.VoucherBox, "V9"))
            Assert.True(Enter(screen.VoucherBox, "V1"))
            Assert.Equal("0/2", screen.ProgressLabel.Text)
            Assert.True(Enter(screen.ItemBox, "4902"))
            Assert.Equal("1", screen.RemainingLabel.Text)
            Assert.True(Enter(screen.QuantityBox, "1"))
            Assert.Equal("1/2", screen.ProgressLabel.Text)
            Assert.False(Enter(screen.ItemBox, "4902"))
            Assert.False(Enter(screen.ItemBox, "4999"))
            Assert.True(Enter(screen.ItemBox, "4901"))
            Assert.Equal("3", screen.RemainingLabel.Text)
            Assert.True(Enter(screen.QuantityBox, "2"))
            Assert.True(Enter(screen.ItemBox, "4901"))
            Assert.Equal("1", screen.RemainingLabel.Text)
            Assert.Equal(2, DbAccess.SelectCount(screen.DataFormat.PathWindowsLogDataBase, screen.DataFormat.TableName, New List(Of FieldValuePair), False, FilteringMatchType.ExactMatch))
            screen.MasterCheck.ResetCurrentVoucherData()
            Assert.Equal("0/2", screen.ProgressLabel.Text)
        End Using
    End Sub

#End Region

End Class
